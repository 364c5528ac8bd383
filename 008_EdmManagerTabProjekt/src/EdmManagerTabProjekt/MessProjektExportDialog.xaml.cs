/*
 * Exports a node's measurement project into a chosen file format and writes one output file for
 * the node or one for each of its child nodes. The constructor fills two combo boxes: one lists
 * the node's project files that can be deserialized, and the other lists the allowed target
 * formats. It also hides or disables options depending on the node type. On export, the project is
 * loaded once and each target file is saved through Speichere_PPFiles, with an undersize
 * adjustment when that option is set. Every outcome is written as a line to the result text box,
 * and each successful write is passed to OnNeueDateiErstelltCallback.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;

using Datenmodell_EdmManager;
using Datenmodell_EdmManager.UnterSchnittstellen;

using DatenModell;
using DatenModell.Utility;

using vCheckTabProjekt.Formate;

namespace EdmManagerTabProjekt
{
    /// <summary>
    /// Interaction logic for MessProjektExportDialog.xaml
    /// </summary>
    public partial class MessProjektExportDialog : Window
    {
        /// <summary>
        /// The node whose project files are offered and whose folder or children receive the
        /// exported files; it is set once in the constructor.
        /// </summary>
        private Node myNodeToExportPPs;
        private IUserDefinedOperations myUserDefinedOPs;
        /// <summary>
        /// Filled by reference in Fülle_ComboBoxen and then filtered; it supplies the items of the
        /// target format box.
        /// </summary>
        private List<Formattyp> validFormatList = new List<Formattyp>();

        /// <summary>
        /// Optional hook invoked with the owning node and the files written, but only when at least
        /// one file was written.
        /// </summary>
        internal Action<Node, List<System.IO.FileInfo>> OnNeueDateiErstelltCallback;

        internal MessProjektExportDialog(Node nodeWithMessProjekt, IUserDefinedOperations userDefinedOPs, bool hatVCheckI, bool hatVCheckII, bool hatVCheckIII)
        {
            this.InitializeComponent();
            myNodeToExportPPs = nodeWithMessProjekt;
            this.Title += myNodeToExportPPs;
            myUserDefinedOPs = userDefinedOPs;
            Fülle_ComboBoxen(hatVCheckI, hatVCheckII, hatVCheckIII);

            if(nodeWithMessProjekt is Formplatte)
            {
                CheckB_Untermass.Visibility = System.Windows.Visibility.Hidden;
                CheckB_ChildrenPhys.Visibility = System.Windows.Visibility.Hidden;
                CheckB_ChildrenEleEx.Visibility = System.Windows.Visibility.Hidden;
            }
            else if (nodeWithMessProjekt is LogElektrode)
            {
                CheckB_Untermass.IsEnabled = false;
            }
            else if(nodeWithMessProjekt is PhysElektrode)
            {
                CheckB_ChildrenPhys.Visibility = System.Windows.Visibility.Collapsed;
            }
        }
        /// <summary>
        /// The node must implement IHaveMessProgramme; otherwise the cast yields null and the
        /// foreach throws.
        /// </summary>
        private void Fülle_ComboBoxen(bool hatVCheckI, bool hatVCheckII, bool hatVCheckIII)
        {
            foreach(DateiImpl nmpFile in (myNodeToExportPPs as IHaveMessProgramme).MessProgramme)
            {
                // A file qualifies only if its lower-cased extension equals the Messzyklus
                // extension and it can be deserialized as a Messprojekt.
                if(nmpFile.DateiExtension.ToLower().Equals(FormatFilter.GetExtension(Formattyp.Messzyklus)) && MessProjektSerialisierer.CanDeserialize_MessprojektFromNmp(nmpFile.VollerNameMitPfad))
                {
                    ComBo_MessProNmps.Items.Add(nmpFile);
                }
            }
            // Auto-selects the source only when exactly one candidate exists; with several, the
            // user must choose, and with none, export stays blocked by the guard in
            // btn_Export_Click.
            if(ComBo_MessProNmps.Items.Count == 1)
            {
                ComBo_MessProNmps.SelectedIndex = 0;
            }

            // Collects every format allowed for the given vCheck flags; the removals below then
            // strip the project formats themselves and further codes given only as numbers, and
            // List.Remove ignores codes that are absent.
            FormatFilter.getCompleteFilterString(hatVCheckI, hatVCheckII, hatVCheckIII, ref validFormatList);
            validFormatList.Remove(Formattyp.Messzyklus);
            validFormatList.Remove(Formattyp.MessProjekt);
            validFormatList.Remove(Formattyp.V5MessProjekt);
            validFormatList.Remove((Formattyp)105);
            validFormatList.Remove((Formattyp)109);
            validFormatList.Remove((Formattyp)107);
            validFormatList.Remove((Formattyp)106);
            validFormatList.Remove((Formattyp)110);
            validFormatList.Remove((Formattyp)108);
            validFormatList.Remove((Formattyp)404);
            validFormatList.Remove((Formattyp)403);
            validFormatList.Remove((Formattyp)401);
            validFormatList.Remove((Formattyp)603);
            validFormatList.Remove((Formattyp)502);
            validFormatList.Remove((Formattyp)701);
            validFormatList.Remove((Formattyp)201);
            validFormatList.Remove((Formattyp)203);
            validFormatList.Remove((Formattyp)202);
            validFormatList.Remove((Formattyp)301);
            validFormatList.Remove((Formattyp)302);
            validFormatList.Remove((Formattyp)602);
            validFormatList.Remove((Formattyp)1101);
            validFormatList.Remove((Formattyp)1102);

            // Sorts by the enum's underlying value, so the first entry selected below is the
            // lowest code left.
            validFormatList.Sort();
            foreach (Formattyp mountfähigesFormat in validFormatList)
            {
                ComBo_PPs.Items.Add(mountfähigesFormat);
            }
            if(ComBo_PPs.Items.Count >= 1)
            {
                ComBo_PPs.SelectedIndex = 0;
            }
        }

        private void btn_Export_Click(object sender, RoutedEventArgs e)
        {
            // Both a source file and a target format must be chosen, or the click does nothing.
            if (ComBo_MessProNmps.SelectedIndex == -1 || ComBo_PPs.SelectedIndex == -1)
            {
                return;
            }
            // Restored after the try/catch; because every exception is caught there, the cursor is
            // reset even after a failure.
            this.Cursor = Cursors.Wait;
            DateiImpl source_nmpFile = ComBo_MessProNmps.SelectedItem as DateiImpl;
            try
            {// 1. Messprojekt nur aus nmp laden, bis alle PP-Einträge berechnet sind
                // Loaded only once per click and reused for every target file; the undersize
                // calculation derives new projects from it.
                MessProjekt loadedMessProj = MessProjektSerialisierer.Deserialize_Minimum_ForPPs(source_nmpFile.VollerNameMitPfad);
                Formattyp zielFormat = (Formattyp)ComBo_PPs.SelectedItem;
                string fileExt = FormatFilter.GetExtension(zielFormat);

                // Runs only when both child boxes are explicitly false; an indeterminate (null)
                // state skips this branch. If both child boxes are checked, both child branches
                // below run.
                if (CheckB_ChildrenPhys.IsChecked == false && CheckB_ChildrenEleEx.IsChecked == false)
                {//  a) Fall 1 = alles ist normal gleich, der User will die Änderung nicht auf das child anwenden
                    //      speicher im angeklickten node-Ordner ab
                    string formfolderpath = source_nmpFile.Pfad.TrimEnd('\\');
                    // For example, prefix "A_", node "X1" and an empty postfix with extension
                    // ".ext" give "<node folder>\A_X1.ext".
                    string fileName = globalConfigSystem.PP_Export_NamingPrefix.Trim() + myNodeToExportPPs.ToString() + globalConfigSystem.PP_Export_NamingPostfix.Trim();
                    string fullName = formfolderpath + "\\" + fileName + fileExt;
                    Speichere_PPFiles(loadedMessProj, zielFormat, fullName);
                }

                if (CheckB_ChildrenPhys.IsChecked == true)
                {// b) es dürfen nur die direkten children exportiert werden - falls mind. ein uM drin steht, dann das berechnete speichern
                    // Casts the node to LogElektrode and each child to PhysElektrode, so other
                    // node types throw here, and the outer catch reports the error.
                    foreach (PhysElektrode child in (myNodeToExportPPs as LogElektrode).Children)
                    {
                        // fullName erstellen
                        string childFolderPath = myUserDefinedOPs.getLinkZuMessOrdner(child).TrimEnd('\\');
                        string fileName = globalConfigSystem.PP_Export_NamingPrefix.Trim() + child.ToString() + globalConfigSystem.PP_Export_NamingPostfix.Trim();
                        string fullName = childFolderPath + "\\" + fileName + fileExt;

                        // Unter-MASS anpassen
                        if (CheckB_Untermass.IsChecked == true && zielFormat != Formattyp.Messzyklus)
                        {
                            MessProjekt calc_messProj = UntermassCalculator_MessProjekt.passeUntermassAn(loadedMessProj, child.Untermass);
                            // The value is scaled by 1000 for display, so an undersize of 0.05
                            // shows as 50.
                            string toDisplay = "Untermaß " + (child.Untermass*1000) + " berechnet";
                            ShowText_InTB(toDisplay);
                            Speichere_PPFiles(calc_messProj, zielFormat, fullName, child);
                        }
                        else if(CheckB_Untermass.IsChecked == true && zielFormat == Formattyp.Messzyklus)
                        {
                            string errorText = String.Format("Beim Messprojektexport ist keine Untermaß-Berechnung möglich, der Export wird ohne Untermaß durchgeführt!");
                            ShowText_InTB(errorText);
                            Speichere_PPFiles(loadedMessProj, zielFormat, fullName);
                        }
                        else
                        { // ohne Untermaß anpassung
                            Speichere_PPFiles(loadedMessProj, zielFormat, fullName);
                        }
                    }
                }

                if (CheckB_ChildrenEleEx.IsChecked == true)
                { // d) Alle Children, Physikalisch und Elektroden solo, sollen gespeichert werden - DIE PP-SEITE SAEGT DIE UMLAUTE ASB! -> da müssen wir denen helfen, bleibt uns nur das change-file-naming zu verwenden
                    List<Node> childElements = new List<Node>();
                    // For a LogElektrode, the exported items are its grandchildren, collected
                    // through each PhysElektrode; for any other node, they are its direct
                    // children.
                    if (myNodeToExportPPs is LogElektrode)
                    {
                        foreach (PhysElektrode child in myNodeToExportPPs.Children)
                        {
                            childElements.AddRange(child.Children);
                        }
                    }
                    else
                    {
                        childElements = myNodeToExportPPs.Children.ToList<Node>();
                    }
                    
                    // Caches the last computed undersize so that consecutive children sharing a
                    // value reuse one calculation. Example: values 0.1, 0.1, 0.2 trigger
                    // calculations at the first and third child. A first child with 0 uses the
                    // unadjusted project.
                    double untermassVomVorgänger = 0;
                    MessProjekt untermasspasser_messProjekt = loadedMessProj;
                    // The foreach casts each element to EleExemplar; an element of another type
                    // throws, and the outer catch reports it.
                    foreach (EleExemplar child in childElements)
                    {
                        // fullName erstellen
                        //      speicher im child-node-Ordner ab
                        string childFolderPath = myUserDefinedOPs.getLinkZuMessOrdner(child).TrimEnd('\\');
                        string fileName = globalConfigSystem.PP_Export_NamingPrefix.Trim() + child.ToString() + globalConfigSystem.PP_Export_NamingPostfix.Trim();
                        string fullName = childFolderPath + "\\" + fileName + fileExt;

                        // Unter-MASS anpassen - aber nur, falls noch nicht geschehen
                        if (CheckB_Untermass.IsChecked == true && child.Untermass != untermassVomVorgänger)
                        {// neu berechnung nötig, weil nächste E-Ele hat anderes uM
                            untermasspasser_messProjekt = UntermassCalculator_MessProjekt.passeUntermassAn(loadedMessProj, child.Untermass);
                            untermassVomVorgänger = child.Untermass;
                            string toDisplay = "Untermaß " + (child.Untermass * 1000) + " berechnet";
                            ShowText_InTB(toDisplay);
                        }
                        else if (CheckB_Untermass.IsChecked == true && zielFormat == Formattyp.Messzyklus)
                        {
                            string errorText = String.Format("Beim Messprojektexport ist keine Untermaß-Berechnung möglich, der Export wird ohne Untermaß durchgeführt!");
                            ShowText_InTB(errorText);
                            Speichere_PPFiles(loadedMessProj, zielFormat, fullName);
                        }
                        Speichere_PPFiles(untermasspasser_messProjekt, zielFormat, fullName, child);
                    }
                }
            }
            catch (Exception ex)
            {
                string errorText = "- Beim Export ist ein Fehler aufgetreten:\n" + ex.Message;
                ShowText_InTB(errorText);
            }
            this.Cursor = Cursors.Arrow;
            this.BringIntoView();
        }

        /// <summary>
        /// Catches its own exceptions, so one failed file is reported without stopping the loop
        /// over the remaining children.
        /// </summary>
        private void Speichere_PPFiles(MessProjekt loadedMessProj, Formattyp zielFormat, String fullFileName, Node childNode = null)
        {
            try
            {
                // Can return several files for one target name; each file is reported separately.
                List<System.IO.FileInfo> writtenFiles = ProzessViewExportManager.speichereInFormat(zielFormat, fullFileName, loadedMessProj);
                foreach (System.IO.FileInfo writtenFile in writtenFiles)
                {
                    string toDisplay = "- " + writtenFile.Name + " erfolgreich geschrieben.";
                    ShowText_InTB(toDisplay);
                }
                if (writtenFiles.Count > 0)
                {
                    // The callback receives the child only when a child was passed in; calls
                    // without it attribute the files to the dialog's node.
                    if (childNode != null)
                    {
                        OnNeueDateiErstelltCallback?.Invoke(childNode, writtenFiles);
                    }
                    else
                    {
                        OnNeueDateiErstelltCallback?.Invoke(myNodeToExportPPs, writtenFiles);
                    }
                    
                }
            }
            catch (Exception ex)
            {
                string errorText = "- Beim Export von \"" + System.IO.Path.GetFileName(fullFileName) + "\" ist ein Fehler aufgetreten:\n" + ex.Message;
                ShowText_InTB(errorText);
            }
            this.BringIntoView();
        }

        /// <summary>
        /// Appends synchronously on the dialog's dispatcher at Render priority, so each line is
        /// drawn before the long export continues. Each call adds a newline first, so the text
        /// starts with an empty line.
        /// </summary>
        private void ShowText_InTB(string neueZeile)
        {
            Dispatcher.Invoke(new System.Threading.ThreadStart(() =>
            {//  sorgt für Auskommunikation der "Warte-Icon"-Signale
                TBox_ExportResults.Text += Environment.NewLine;
                TBox_ExportResults.Text += neueZeile;
                // Scrolls one line down so the newest line stays visible.
                TBox_ExportResults.LineDown();
                TBox_ExportResults.UpdateLayout();
            }), System.Windows.Threading.DispatcherPriority.Render);

        }

        /// <summary>
        /// Applies only to LogElektrode nodes, for which the constructor starts the undersize box
        /// disabled.
        /// </summary>
        private void CheckB_CheckedChanged(object sender, RoutedEventArgs e)
        {// dieses eine CheckB_CheckedChanged wird sowohl für CheckB_ChildrenPhys als auch CheckB_ChildrenEleEx benutzt
            if(myNodeToExportPPs is LogElektrode)
            { // nur LogEle-Nodes können selbst als physele thematisiert werden
                if (CheckB_ChildrenPhys.IsChecked == true || CheckB_ChildrenEleEx.IsChecked == true)
                {
                    CheckB_Untermass.IsEnabled = true;
                }
                else
                {
                    // Clears the undersize box before disabling it, so a stale check cannot affect
                    // an export that no longer targets children.
                    CheckB_Untermass.IsChecked = false;
                    CheckB_Untermass.IsEnabled = false;
                }
            }
        }

        private void btn_Close_Click(object sender, RoutedEventArgs e)
        {
            this.Close();
        }
    }
}
