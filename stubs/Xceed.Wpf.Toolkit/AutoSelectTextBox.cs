// Stand-in for the Xceed WPF toolkit's AutoSelectTextBox (not served by any registry here):
// a TextBox that selects its whole text when it gets the focus, as 025's ToleranzWindow.xaml uses it.
using System.Windows.Controls;
using System.Windows.Input;

namespace Xceed.Wpf.Toolkit
{
    public enum AutoSelectBehavior { Never, OnFocus }

    public class AutoSelectTextBox : TextBox
    {
        public AutoSelectBehavior AutoSelectBehavior { get; set; }

        protected override void OnGotKeyboardFocus(KeyboardFocusChangedEventArgs e)
        {
            base.OnGotKeyboardFocus(e);
            if (AutoSelectBehavior == AutoSelectBehavior.OnFocus)
                SelectAll();
        }

        // A click that gives the focus would otherwise put the caret where it lands and drop the selection.
        protected override void OnPreviewMouseLeftButtonDown(MouseButtonEventArgs e)
        {
            if (AutoSelectBehavior == AutoSelectBehavior.OnFocus && !IsKeyboardFocusWithin)
            {
                Focus();
                e.Handled = true;
            }
            base.OnPreviewMouseLeftButtonDown(e);
        }
    }
}
