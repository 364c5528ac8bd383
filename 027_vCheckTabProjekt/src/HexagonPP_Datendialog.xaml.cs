/*
 * A modal window that collects measurement setup values and writes them into the static fields of
 * HexagonDaten when OK is pressed. The constructor chooses preset or non-preset mode; in
 * non-preset mode a picked face is highlighted and its point later becomes a nominal plane height.
 * Window_Loaded fills the combo boxes and text boxes from HexagonDaten, and btn_OK_Click writes
 * them back, so the two methods act as a load/save pair over that shared state. Path and numeric
 * text boxes check each typed or pasted string against a regex of forbidden characters.
 */
using System;
using System.Globalization;
using System.Text.RegularExpressions;
using System.Windows;
using System.Windows.Input;
using ZENLELIN.Utility.Datenmodell_VISI;
using MessenPP.Hexagon;

namespace vCheckTabProjekt
{
    public partial class HexagonPP_Datendialog : Window
    {
        /// <summary>
        /// A match means the text holds a character outside the allowed set, so the text is
        /// rejected.
        /// </summary>
        private static readonly Regex pathRestrictions = new Regex("[^\\w-_&+/\\\\.: ]");
        /// <summary>
        /// Only single characters are checked, so a value such as "1-.2" still gets through.
        /// </summary>
        private static readonly Regex numericRestrictions = new Regex("[^0-9.-]+");

        private bool isPreset;
        private Picker.FaceAndPoint presetFaceWithPoint;

        public HexagonPP_Datendialog(bool IsPreset, Picker.FaceAndPoint facePoint = default(Picker.FaceAndPoint))
        {
            InitializeComponent();
            presetFaceWithPoint = facePoint;
            isPreset = IsPreset;

            // With no picked face, the label shows the missing choice and the highlight step is
            // skipped.
            if (!isPreset && presetFaceWithPoint.face == null)
            {
                lbl_NominalflächeHinterlegt.Content = "Keine Presetfläche gewählt";
                return;
            }

            if (!isPreset)
            {
                // btn_OK_Click later calls HighLight(0) on the same face.
                presetFaceWithPoint.face.HighLight(1);
            }
        }

        private void btn_OK_Click(object sender, RoutedEventArgs e)
        {
            NumberFormatInfo format = new NumberFormatInfo();
            format.NumberDecimalSeparator = ".";
            double untermass = 0d;
            // Only a plain decimal point is accepted, so "-0.1" or "0,05" fails and untermass
            // stays 0.
            double.TryParse(coB_Untermaß.Text, NumberStyles.AllowDecimalPoint, format, out untermass);

            if (!isPreset && presetFaceWithPoint.point != null)
            {
                // The picked point is moved into the current workplane and its Z is scaled by
                // 1000. For example, Z 0.0125 becomes 12.5; with "0.05" in the combo box the next
                // line stores 12.45, rounded to 6 decimals.
                HexagonDaten.zNominal_PresetPlane = WorkplaneTransformations.transformPunktFromAbsToAktuell(presetFaceWithPoint.point).Z * 1000d;
                HexagonDaten.zNominal_PresetPlane = Math.Round(HexagonDaten.zNominal_PresetPlane - untermass, 6);
                presetFaceWithPoint.face.HighLight(0);
            }

            HexagonDaten.prüfeEingabe = true;

            // An empty entry is stored as "0". Otherwise the raw text is stored, not the parsed
            // number.
            if (string.IsNullOrEmpty(coB_Untermaß.Text))
            {
                HexagonDaten.gewähltesUntermass = "0";
            }
            else
            {
                HexagonDaten.gewähltesUntermass = coB_Untermaß.Text;
            }

            // An empty name leaves the previously stored name in place.
            if (tB_Name.Text != string.Empty)
            {
                HexagonDaten.Name = tB_Name.Text;
            }

            HexagonDaten.CadFilePfad = tB_CADFile.Text;
            HexagonDaten.gewählteTasterTip = coB_TasterTip.Text;
            HexagonDaten.ChukRefX = tB_Versatz_X.Text;
            HexagonDaten.ChukRefY = tB_Versatz_Y.Text;
            HexagonDaten.ChukRefZ = tB_Versatz_Z.Text;

            // Any type text other than these two exact strings keeps the previous flag.
            if (coB_Werkstücktyp.Text == "Elektrode")
            {
                HexagonDaten.IsElektrodenWerkstück = true;
            }
            if (coB_Werkstücktyp.Text == "Werkstück")
            {
                HexagonDaten.IsElektrodenWerkstück = false;
            }

            // For a window shown with ShowDialog, setting DialogResult closes it and returns true
            // to the caller.
            DialogResult = true;
        }

        private void btn_Cancel_Click(object sender, RoutedEventArgs e)
        {
            HexagonDaten.prüfeEingabe = false;
            DialogResult = false;
        }

        private void Window_Loaded(object sender, RoutedEventArgs e)
        {
            // Items are added on every load from the shared lists, so the lists must be filled
            // before the dialog opens.
            foreach (string untermass in HexagonDaten.UntermassListe)
            {
                coB_Untermaß.Items.Add(untermass);
            }
            foreach (string tasterTip in HexagonDaten.TasterTipListe)
            {
                coB_TasterTip.Items.Add(tasterTip);
            }

            if (coB_TasterTip.Items.Count != 0)
            {
                if (!string.IsNullOrEmpty(HexagonDaten.gewählteTasterTip))
                {
                    // If the stored tip is not in the list, IndexOf returns -1 and nothing is
                    // selected.
                    coB_TasterTip.SelectedIndex = HexagonDaten.TasterTipListe.IndexOf(HexagonDaten.gewählteTasterTip);
                }
                else
                {
                    coB_TasterTip.SelectedIndex = 0;
                }
            }

            // In preset mode the name field is never filled, so btn_OK_Click sees empty text and
            // leaves the stored name as it is.
            if (isPreset)
            {
                tB_Name.Visibility = Visibility.Collapsed;
                lbl_Name.Visibility = Visibility.Collapsed;
                coB_Werkstücktyp.Visibility = Visibility.Collapsed;
                lbl_Werkstücktyp.Visibility = Visibility.Collapsed;
                coB_TasterTip.Visibility = Visibility.Collapsed;
                lbl_TasterTip.Visibility = Visibility.Collapsed;
                lbl_NominalflächeHinterlegt.Visibility = Visibility.Collapsed;
                lbl_Nominalfläche.Visibility = Visibility.Collapsed;
            }
            else
            {
                tB_Name.Text = HexagonDaten.Name;
                if (!HexagonDaten.IsElektrodenWerkstück)
                {
                    // Index 1 marks a normal workpiece; for an electrode the selection from the
                    // XAML stays.
                    coB_Werkstücktyp.SelectedIndex = 1;
                }
            }

            tB_CADFile.Text = HexagonDaten.CadFilePfad;
            tB_Versatz_X.Text = HexagonDaten.ChukRefX;
            tB_Versatz_Y.Text = HexagonDaten.ChukRefY;
            tB_Versatz_Z.Text = HexagonDaten.ChukRefZ;
        }

        private void tB_PathRestricted_PreviewTextInput(object sender, TextCompositionEventArgs e)
        {
            if (!IsTextAllowed(e.Text, pathRestrictions))
            {
                // Marking the event handled stops the typed text from reaching the text box.
                e.Handled = true;
            }
        }

        private void tB_numericalRestricted_PreviewTextInput(object sender, TextCompositionEventArgs e)
        {
            if (!IsTextAllowed(e.Text, numericRestrictions))
            {
                e.Handled = true;
            }
        }

        private void tB_PathRestricted_Pasting(object sender, DataObjectPastingEventArgs e)
        {
            if (e.DataObject.GetDataPresent(typeof(string)))
            {
                string text = (string)e.DataObject.GetData(typeof(string));
                if (!IsTextAllowed(text, pathRestrictions))
                {
                    e.CancelCommand();
                }
            }
            else
            {
                // Paste data that is not a string is also refused.
                e.CancelCommand();
            }
        }

        private void tB_numericalRestricted_Pasting(object sender, DataObjectPastingEventArgs e)
        {
            if (e.DataObject.GetDataPresent(typeof(string)))
            {
                string text = (string)e.DataObject.GetData(typeof(string));
                if (!IsTextAllowed(text, numericRestrictions))
                {
                    e.CancelCommand();
                }
            }
            else
            {
                e.CancelCommand();
            }
        }

        private bool IsTextAllowed(string text, Regex restriction)
        {
            // An empty string has no forbidden character, so it is allowed.
            return !restriction.IsMatch(text);
        }
    }
}
