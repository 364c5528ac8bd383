using System.Windows;

namespace vCheckTabProjekt
{
    /// <summary>
    /// Fragt vor dem Picken, ob eine Nominal- bzw. Presetfläche gewählt werden soll (ShowDialog() == true).
    /// </summary>
    public partial class PickPresetFaceDialog : Window
    {
        public PickPresetFaceDialog()
        {
            InitializeComponent();
        }

        private void btn_Waehlen_Click(object sender, RoutedEventArgs e)
        {
            DialogResult = true;
        }

        private void btn_Ohne_Click(object sender, RoutedEventArgs e)
        {
            DialogResult = false;
        }
    }
}
