// Stand-in for the Xceed WPF toolkit's DoubleUpDown (not served by any registry here): a box for a
// nullable double, with only what BetterDoubleUpDown and its callers use (Value, Text, the protected TextBox).
using System.Globalization;
using System.Windows.Controls;

namespace Xceed.Wpf.Toolkit
{
    public class DoubleUpDown : ContentControl
    {
        private double? value;

        public DoubleUpDown()
        {
            TextBox = new TextBox();
            TextBox.TextChanged += TextBox_TextChanged;
            Content = TextBox;
        }

        protected TextBox TextBox { get; private set; }

        public string Text
        {
            get { return TextBox.Text; }
            set { TextBox.Text = value; }
        }

        public double? Value
        {
            get { return value; }
            set
            {
                Text = value.HasValue ? value.Value.ToString(CultureInfo.CurrentCulture) : "";
                this.value = value;
            }
        }

        // Empty text clears the value; text that is no number keeps the last valid one.
        private void TextBox_TextChanged(object sender, TextChangedEventArgs e)
        {
            double parsed;
            if (Text.Length == 0)
                value = null;
            else if (double.TryParse(Text, NumberStyles.Float, CultureInfo.CurrentCulture, out parsed))
                value = parsed;
        }
    }
}
