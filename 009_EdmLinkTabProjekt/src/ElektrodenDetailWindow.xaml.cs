/*
 * Edits the three electrode counts and the three Untermass values of one ElektrodenDaten.
 * Window_Loaded fills six text boxes from it; btn_OK_Click parses them back, recomputes the total
 * and the Jobkennung, and closes with DialogResult true, after which the caller reads MyEleData.
 * The two preview handlers block typed input that contains none of the allowed characters.
 */
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using EDM_Datenmodell;
using static EDM_Datenmodell.VisiXML;
using System.Text.RegularExpressions;

namespace EdmLinkTabProjekt
{
    /// <summary>
    /// Interaktionslogik für ElektrodenDetailWindow.xaml
    /// </summary>
    public partial class ElektrodenDetailWindow : Window
    {
        
        /// <summary>
        /// Holds the edited electrode; the caller should only read it through MyEleData after the
        /// dialog returned true.
        /// </summary>
        private ElektrodenDaten myEleData;
        public ElektrodenDaten MyEleData => myEleData;

        /// <summary>
        /// Matches text that has no digit at all; such input is blocked, so any typed chunk
        /// containing a digit gets through.
        /// </summary>
        private static Regex integerRestrictions = new Regex("^[^0-9]*$");
        /// <summary>
        /// The character class excludes digits, the comma and the caret; typed text made only of
        /// other characters, such as a dot, is blocked, while digits and commas pass.
        /// </summary>
        private static Regex doubleRestrictions = new Regex("^[^0-9^,]*$");


        public ElektrodenDetailWindow()
        {
            InitializeComponent();
            myEleData = default(ElektrodenDaten);
        }

        /// <param name="elektrodenDaten"></param>
        public ElektrodenDetailWindow(ElektrodenDaten elektrodenDaten)
        {
            InitializeComponent();
            myEleData = elektrodenDaten;
        }
        /// <summary>
        /// Six boxes are filled: one count and one Untermass box each for vorschlichten, schlichten
        /// and schruppen.
        /// </summary>
        private void Window_Loaded(object sender, RoutedEventArgs e)
        {
            TBl_EleName.Text = "Eigenschaften " + myEleData.Name;

            TBox_AnzVorSchlEle.Text = myEleData.WorkTyp.AnzahlvorschlichtElektroden.ToString();
            TBox_UntermVorSchlEle.Text = myEleData.Untermass.vorschlichten.ToString();
            TBox_AnzSchlEle.Text = myEleData.WorkTyp.AnzahlschlichtElektroden.ToString();
            TBox_UntermSchlEle.Text = myEleData.Untermass.schlichten.ToString();
            TBox_AnzSchruEle.Text = myEleData.WorkTyp.AnzahlschruppElektroden.ToString();
            TBox_UntermSchruEle.Text = myEleData.Untermass.schruppen.ToString();
        }

        /// <summary>
        /// Each field is parsed on its own with the current culture, and a field that fails to
        /// parse keeps its old value, so OK closes with true even when some input was rejected.
        /// </summary>
        private void btn_OK_Click(object sender, RoutedEventArgs e)
        {
            try { myEleData.WorkTyp.AnzahlvorschlichtElektroden = int.Parse(TBox_AnzVorSchlEle.Text, System.Globalization.NumberStyles.Integer); }
            catch { }
            try { myEleData.WorkTyp.AnzahlschlichtElektroden    = int.Parse(TBox_AnzSchlEle.Text, System.Globalization.NumberStyles.Integer); }
            catch { }
            try { myEleData.WorkTyp.AnzahlschruppElektroden     = int.Parse(TBox_AnzSchruEle.Text, System.Globalization.NumberStyles.Integer); }
            catch { }

            try { myEleData.Untermass.vorschlichten             = double.Parse(TBox_UntermVorSchlEle.Text, System.Globalization.NumberStyles.Float); }
            catch { }
            try { myEleData.Untermass.schlichten                = double.Parse(TBox_UntermSchlEle.Text, System.Globalization.NumberStyles.Float); }
            catch { }
            try { myEleData.Untermass.schruppen                 = double.Parse(TBox_UntermSchruEle.Text, System.Globalization.NumberStyles.Float); }
            catch { }

            //Neu generieren der Jobkennung für weitere Verwendung
            myEleData.gesamtElektrodenMenge = myEleData.WorkTyp.AnzahlschruppElektroden
                                              + myEleData.WorkTyp.AnzahlvorschlichtElektroden
                                              + myEleData.WorkTyp.AnzahlschlichtElektroden;
            // Uses the counts as parsed above; for example schrupp 2, vorschlicht 1 and schlicht 1
            // give a total of 4. The arguments go in the order schlicht, vorschlicht, schrupp.
            myEleData.Jobkennung = Functions.generierejobbeschreibung(myEleData.WorkTyp.AnzahlschlichtElektroden,
                                                                          myEleData.WorkTyp.AnzahlvorschlichtElektroden,
                                                                          myEleData.WorkTyp.AnzahlschruppElektroden);

            // Setting DialogResult closes the dialog and makes ShowDialog return true.
            this.DialogResult = true;
        }

        /// <summary>
        /// Setting Handled stops the typed text from reaching the box.
        /// </summary>
        private void TBox_PreviewIntTextInput(object sender, TextCompositionEventArgs e)
        {
            if (integerRestrictions.IsMatch(e.Text))
                e.Handled = true;
        }


        /// <summary>
        /// Same mechanism as the integer handler, but commas also pass.
        /// </summary>
        private void TBox_PreviewDoubleTextInput(object sender, TextCompositionEventArgs e)
        {
            if (doubleRestrictions.IsMatch(e.Text))
                e.Handled = true;
        }
    }
}
