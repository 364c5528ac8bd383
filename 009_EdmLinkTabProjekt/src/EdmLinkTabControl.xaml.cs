/*
 * Hosts a WPF tab that loads an electrode XML file, lists its electrodes and exports a chosen
 * subset through post-processors. initTab must run first: it stores the shared tab data, hands
 * both callback events to it, reads the configurations and binds the list box to eleNeutralListe.
 * A file can be opened by button, by drag and drop, or silently on load from the last selected
 * mould plate. Every route goes through öffneXml, which parses into currentDaten, refreshes the
 * list and, when a Multiaxes.xml sits in the same folder, adjusts the workpiece angles. Export
 * passes the selected list items, the workpieces and the source path to ElektrodenExporter, can
 * open the results in an editor and then raises the new-files event; bereinigeDaten resets all of
 * this state.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.IO;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Documents;
using System.Windows.Input;
using System.Windows.Shapes;

using EDM_Datenmodell;
using static EDM_Datenmodell.VisiXML;

using System.Reflection;

namespace EdmLinkTabProjekt
{
    /// <summary>
    /// Interaktionslogik für EdmLinkTabControl.xaml
    /// </summary>
    public partial class EdmLinkTabControl : UserControl
    {
        #region Felder

        /// <summary>
        /// Set true after a successful parse and false on a parse failure, a drop or a reset. While
        /// true, the open dialog offers a second Multiaxes filter, and opening a file named exactly
        /// Multiaxes.xml only adjusts the angles of the data already loaded instead of parsing it.
        /// </summary>
        private bool fuenfAchsImportEnabled;
        /// <summary>
        /// Replaced as a whole on each successful parse and by an empty instance on reset; the list
        /// box only reflects it after updateElektrodenDaten has run.
        /// </summary>
        private DatenAusVisi currentDaten = new DatenAusVisi();
        /// <summary>
        /// The list box's ItemsSource from initTab onward; it stays one instance that is cleared
        /// and refilled, so the binding survives every reload.
        /// </summary>
        private ObservableCollection<ElektrodenDaten> eleNeutralListe = new ObservableCollection<ElektrodenDaten>();
        /// <summary>
        /// Passed to the exporter on export, where some post-processors reparse the source file; it
        /// is set before parsing, so it also holds the name of a file that failed to parse.
        /// </summary>
        private string FullFileNameVisiXML = "";
        /// <summary>
        /// Null until initTab runs; the export dialog reads its program folder, so export needs
        /// initTab to have been called.
        /// </summary>
        private TabDatenSynchronisierer.TabDaten globalTabDaten;
        #endregion

        #region Ctor

        public EdmLinkTabControl()
        {
            InitializeComponent();
        }
        #endregion

        #region öffentliche Methoden

        #region Registrieren der Callbacks
        /// <summary>
        /// Handed by reference to the shared tab data in initTab; raised after an export produced
        /// files and after a file was parsed.
        /// </summary>
        public event TabDatenSynchronisierer.NeueDateiErstelltHandler OnNeueDateiErstelltCallback;
        public event TabDatenSynchronisierer.XmlInEdmLinkGeöffnetHandler OnXmlGeöffnetCallback;

        #endregion



        /// <summary>
        /// Must run before the tab is used: it wires the events, reads the configurations, fills
        /// the shared environment and binds the list.
        /// </summary>
        public void initTab(TabDatenSynchronisierer.TabDaten globalTabDaten)
        {
            this.globalTabDaten = globalTabDaten;
            globalTabDaten.registerNeueDateiCallback(ref this.OnNeueDateiErstelltCallback);
            globalTabDaten.registerXmlGeöffnetCallback(ref this.OnXmlGeöffnetCallback);

            //Pfad des Programm-Ordners
            string prgPfad = System.IO.Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location);

            //Datum des Tages im gewünschtem Format
            DateTime tmp = DateTime.Now;
            // The ToString result contains no braces, so String.Format with no arguments returns
            // it unchanged; the dashes then become slashes, so year, month and day end up
            // separated by slashes and the time part stays as it is.
            String datum = String.Format(tmp.ToString("yyyy-MM-dd HH:mm:ss"), new object[0]).Replace("-", "/");

            // Reads every configuration type registered as a key in the reader's file-name
            // dictionary before the environment values below are set.
            readAllConfigs();

            //Diverse Zuweisungen für Ausgabe aushilfsweise in Environment
            Functions.myEnvrionment.EinheitMulti = 1000;
            Functions.myEnvrionment.Datum = datum;
            Functions.myEnvrionment.ProgrammOrdner = prgPfad;
            // The five-axis flag starts off here; MultiAchsImporter clears it again whenever the
            // Multiaxes file it is given does not exist.
            Functions.myEnvrionment.fuenfAchsenJaNein = false;
            // Binding happens last, so the list shows the empty collection until a file is opened.
            LBox_Elektroden.ItemsSource = eleNeutralListe;
        }

        #endregion

        #region private Methoden
        private void readAllConfigs()
        {
            foreach(Type eType in edmLink_Configuration.ConfigReaderWirterEdmLink.edmConfigXmlFileNameDict.Keys)
                edmLink_Configuration.ConfigReaderWirterEdmLink.readConfig(eType);
        }

        #endregion

        #region Events
        /// <summary>
        /// Reopens the file of the last selected mould plate with suppressWarnings, and the empty
        /// catch drops any other exception, so a failing file leaves the tab without a message.
        /// </summary>
        private void UserControl_Loaded(object sender, RoutedEventArgs e)
        {
            //Falls es eine Formplatte gibt und ein Eintrag in das TabDaten-Objekt alles öffnen
            if (globalTabDaten != null && globalTabDaten.XMLAusZuletztSelektrierterFormplatte != null && globalTabDaten.XMLAusZuletztSelektrierterFormplatte.Exists)
                try
                {
                    öffneXml(globalTabDaten.XMLAusZuletztSelektrierterFormplatte.FullName, true);
                }
                catch { }

        }

        /// <summary>
        /// Unloading clears the loaded file, so the tab starts empty again the next time it loads
        /// unless the mould plate file is reopened.
        /// </summary>
        private void UserControl_Unloaded(object sender, RoutedEventArgs e)
        {
            bereinigeDaten();
        }

        #region Methoden

        /// <summary>
        /// Copies currentDaten's electrodes into the bound collection, then selects all of them so
        /// a following export takes every electrode, and focuses the list so keyboard shortcuts
        /// work at once.
        /// </summary>
        private void updateElektrodenDaten()
        {
            eleNeutralListe.Clear();

            foreach (ElektrodenDaten ele in currentDaten.myElektrodenNeutralListe)
            {
                eleNeutralListe.Add(ele);
            }
            LBox_Elektroden.SelectAll();
            LBox_Elektroden.Focus();
        }

        #endregion


        /// <summary>
        /// The dialog's filters depend on fuenfAchsImportEnabled, so after a successful parse the
        /// user can also choose a Multiaxes file.
        /// </summary>
        private void btn_OpenDokument_Click(object sender, RoutedEventArgs e)
        {
            System.Windows.Forms.OpenFileDialog ofd = erstelleImportOpenFileDialog();

            if (ofd.ShowDialog() == System.Windows.Forms.DialogResult.OK)
            {
                öffneXml(ofd.FileName);
            }
        }


        private void LBox_Elektroden_Drop(object sender, DragEventArgs e)
        {

            // Clearing the flag first makes a dropped Multiaxes.xml go through the normal parser
            // rather than through the angle-only import.
            fuenfAchsImportEnabled = false;

            if (e.Data.GetDataPresent(DataFormats.FileDrop, true) == true)
            {
                // Only the first dropped path is used; any further files are ignored.
                string[] filenames = (string[])e.Data.GetData(System.Windows.Forms.DataFormats.FileDrop);

                //nur erste Datei wird ausgewertet
                string filename = filenames[0];
                öffneXml(filename);
            }
        }

        /// <summary>
        /// Refuses to export without a selection, then lets the user pick the target file and
        /// format in one save dialog.
        /// </summary>
        private void btn_Export_Click(object sender, RoutedEventArgs e)
        {
            if (LBox_Elektroden.SelectedItems.Count == 0)
            {
                MessageBox.Show("Bitte zuerst Elektroden auswählen.", "Hinweis");
                return;
            }

            System.Windows.Forms.SaveFileDialog sfd = erstelleExportSaveFileDialog();

            if (sfd.ShowDialog() == System.Windows.Forms.DialogResult.OK)
            {
                // The description text of the chosen filter is what the exporter uses to pick the
                // post-processor.
                string ausgewählterFilter = holeSelektiertenFilterString(sfd);
                exportiereSelektionAusListbox(sfd.FileName, ausgewählterFilter);
            }
        }

        /// <summary>
        /// Integer division decides the toggle: with 10 items and 5 or fewer selected everything is
        /// selected, with 6 or more the selection is cleared; with 5 items the threshold is 2.
        /// </summary>
        private void Btn_SetzeReset_Click(object sender, RoutedEventArgs e)
        {
            if ((LBox_Elektroden.Items.Count / 2) >= LBox_Elektroden.SelectedItems.Count)
                LBox_Elektroden.SelectAll();
            else
                LBox_Elektroden.SelectedItems.Clear();
        }


        private void Btn_ClearLoadedXML_Click(object sender, RoutedEventArgs e)
        {
            bereinigeDaten();
        }

        /// <summary>
        /// Finds the list entry the context menu was opened on through its PlacementTarget, opens
        /// the detail dialog on the matching element of currentDaten and, on OK, stores the
        /// dialog's value at the same index before refreshing the list.
        /// </summary>
        private void MI_ElektrodeBearb_Click(object sender, RoutedEventArgs e)
        {
            ListBoxItem targetLBI = (((sender as MenuItem).Parent as ContextMenu).PlacementTarget as ListBoxItem);
            // The index is taken in currentDaten's list because the bound collection is filled
            // from it element by element in the same order.
            int selIndex = currentDaten.myElektrodenNeutralListe.IndexOf((ElektrodenDaten)targetLBI.Content);
            ElektrodenDetailWindow edw = new ElektrodenDetailWindow(currentDaten.myElektrodenNeutralListe[selIndex]);
            if (edw.ShowDialog() == true)
            {
                currentDaten.myElektrodenNeutralListe[selIndex] = edw.MyEleData;
                updateElektrodenDaten();
            }
        }


        #region private Methoden
        /// <summary>
        /// Central open path: sets the shared environment from the path, then either does the
        /// angle-only import or parses, refreshes, applies a neighbouring Multiaxes file and raises
        /// the opened event.
        /// </summary>
        private void öffneXml(string xmlFullFileName, bool suppressWarnings = false)
        {
            //interne Dateinamensvariable bestücken
            FullFileNameVisiXML = xmlFullFileName;

            //Anzeige "5-Achsen-Import" setzen
            CB_5AchsImported.IsChecked = false;

            //Umgebungsvariable setzen
            Functions.myEnvrionment.EingabeDatei = System.IO.Path.GetFileNameWithoutExtension(xmlFullFileName);
            Functions.myEnvrionment.AusgabeOrdner = System.IO.Path.GetDirectoryName(xmlFullFileName);
            // Input and output folder are both the file's folder; the Multiaxes lookup further
            // down searches the input folder.
            Functions.myEnvrionment.EingangOrdner = System.IO.Path.GetDirectoryName(xmlFullFileName);


            VisiXMLParser parser = new VisiXMLParser();
            //Abfangen, ob es sich um eine Multiaxes-Datei handelt und der 5-Achsen-Import vorher aktiviert wurde.
            if (fuenfAchsImportEnabled && System.IO.Path.GetFileName(xmlFullFileName).Equals("Multiaxes.xml"))
            {
                // Returns early, so the electrode list is not refreshed and the opened event is
                // not raised; only the workpiece angles of the data already loaded change.
                CB_5AchsImported.IsChecked = MultiAchsImporter.erzeuge5Achsen(xmlFullFileName, currentDaten);
                return;
            }

            try
            {
                // On an exception currentDaten is not assigned, so the previously loaded data
                // stays in place and the list keeps showing it.
                currentDaten = parser.Parse(xmlFullFileName);
                // From now on a Multiaxes.xml chosen in the open dialog counts as an angle import
                // for this data.
                fuenfAchsImportEnabled = true;
            }
            catch (Exception ex)
            {
                fuenfAchsImportEnabled = false;
                if (!suppressWarnings)
                    MessageBox.Show("Das Einlesen der Xml-Datei ist fehlgeschlagen.\n" + ex.Message, "Fehlerbericht", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.DefaultDesktopOnly);
                // Leaves before the list refresh and the opened event, so a failed parse changes
                // nothing visible apart from the checkbox.
                return;
            }

            // The refresh runs before the angle step, so the list shows the electrodes even if no
            // Multiaxes file exists.
            updateElektrodenDaten();

            //falls multiaccesXML vorhanden ist, wird dadurch im Anschluss die 5-Achsen-Recherche gestartet. Anpassung der Winkel
            if(File.Exists(Functions.myEnvrionment.EingangOrdner + "\\Multiaxes.xml"))
                CB_5AchsImported.IsChecked = MultiAchsImporter.erzeuge5Achsen(Functions.myEnvrionment.EingangOrdner + "\\Multiaxes.xml", currentDaten);
            else
                CB_5AchsImported.IsChecked = false;
          

            //sende Callback an TabSteuerung, dass eine XML-Datei geöffnet wurde - für Nutzung bei AnwenderProgrammen
            OnXmlGeöffnet(xmlFullFileName);
        }

        private void OnXmlGeöffnet(string xmlFullFileName)
        {
            // Does nothing when nobody subscribed to the event.
            OnXmlGeöffnetCallback?.Invoke(xmlFullFileName);
        }

        /// <summary>
        /// Exports the current selection, then optionally opens every produced file in an editor,
        /// reports success and raises the new-files event.
        /// </summary>
        private void exportiereSelektionAusListbox(string fileName, string filterName)
        {
            List<ElektrodenDaten> eleListe = new List<ElektrodenDaten>();
            foreach (ElektrodenDaten ele in LBox_Elektroden.SelectedItems)
                eleListe.Add(ele);

            List<FileInfo> erzeugteDateien = new List<FileInfo>();
            try
            {
                // If the exporter throws, erzeugteDateien stays the empty list created above, so
                // no editor, no success message and no event follow.
                erzeugteDateien = ElektrodenExporter.exportiereElektrodenListe(fileName, filterName, eleListe, currentDaten.myWerkstueckNeutralListe, FullFileNameVisiXML);
            }
            catch (Exception ex) {
                MessageBox.Show("Der Export hat nicht richtig funktioniert:\n" + ex.Message, "Fehlerbericht", MessageBoxButton.OK, MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.DefaultDesktopOnly);
            }

            // Also skips the success message when the exporter returned no files, as it does for
            // an undefined format.
            if (erzeugteDateien.Count != 0)
            {
                try
                {
                    if (CB_ÖffneEditor.IsChecked == true)
                        foreach (FileInfo file in erzeugteDateien)
                        {
                            // Quotes the path so a path containing spaces arrives as a single
                            // argument.
                            string dateiArgument = "\"" + file.ToString() + "\"";
                            //Abfangen, ob N++ im Environment verankert ist
                            System.Diagnostics.Process editor = null;
                            try
                            {
                                // Process.Start throws Win32Exception when the program cannot be
                                // found and can return null when no new process is started; both
                                // cases fall through to the second editor.
                                editor = System.Diagnostics.Process.Start("Notepad++.exe", dateiArgument);
                            }
                            catch (System.ComponentModel.Win32Exception) { }
                            if (editor == null)
                                System.Diagnostics.Process.Start("Notepad.exe", dateiArgument);
                        }
                }
                finally
                {
                    // Being in finally, the message and the event also run when starting an editor
                    // throws; that exception still propagates afterwards.
                    MessageBox.Show("Der Export war erfolgreich!", "Hinweis", MessageBoxButton.OK, MessageBoxImage.Information, MessageBoxResult.OK, MessageBoxOptions.DefaultDesktopOnly);
                    //sende Callback an TabSteuerung, dass neueDateien (FileInfo) erstellt wurden
                    //siehe fire an den in TabDatenSynchronisierer angelegten Callback
                    OnNeueDateiErstellt(erzeugteDateien);
                }
            }
        }

        private void OnNeueDateiErstellt(List<FileInfo> neueFiles)
        {
            // The tab identifier tells the subscribers which tab created the files.
            OnNeueDateiErstelltCallback?.Invoke(TabDatenSynchronisierer.SoftwareTabs.AgieModDigi, neueFiles);
        }

        private System.Windows.Forms.OpenFileDialog erstelleImportOpenFileDialog()
        {
            System.Windows.Forms.OpenFileDialog ofd = new System.Windows.Forms.OpenFileDialog();

            //abhängig, ob 5-Achsen finetuning aktiv ist oder nicht
            string filter = "Xml-Elektrodenmanager Dateien (*.xml)|*.xml";
            // Both filters use *.xml; the code never reads the chosen FilterIndex and decides by
            // file name in öffneXml instead.
            if (fuenfAchsImportEnabled)
                filter += "|Xml-Multiaxes Datei (*.xml)|*.xml";
            ofd.Filter = filter;

            ofd.FilterIndex = 1;
            ofd.Multiselect = false;
            ofd.AddExtension = true;
            ofd.CheckFileExists = true;
            ofd.CheckPathExists = true;
            // Starts in the configured watch folder, not in the folder of the last opened file.
            ofd.InitialDirectory = GlobalConfiguration.ConfigPfade.OrdnerZurÜberwachung;

            return ofd;
        }

        private System.Windows.Forms.SaveFileDialog erstelleExportSaveFileDialog()
        {
            // FilterIndex is 1-based over the order built in createFilterString, so the configured
            // SpeicherIndex must follow that order.
            string exportFilter = ElektrodenExporter.createFilterString();
            System.Windows.Forms.SaveFileDialog sfd = new System.Windows.Forms.SaveFileDialog
            {
                Filter = exportFilter,
                FilterIndex = edmLink_Configuration.globalConfigSystem.SpeicherIndex,
                AddExtension = true,
                InitialDirectory = globalTabDaten.CurrentPfadErodierprogramme,
                FileName = Functions.myEnvrionment.EingabeDatei
            };
            return sfd;
        }

        /// <summary>
        /// Filter entries come in description|pattern pairs, so the 1-based index n maps to element
        /// (n-1)*2. Example: "A (*.sbc)|*.sbc|B (*.sbc)|*.sbc" with index 2 gives element 2, "B
        /// (*.sbc)".
        /// </summary>
        private string holeSelektiertenFilterString(System.Windows.Forms.SaveFileDialog mySFD)
        {
            string[] filterStrings = mySFD.Filter.Split(new[] { "|" }, StringSplitOptions.RemoveEmptyEntries);
            return filterStrings[(mySFD.FilterIndex - 1)*2];
        }

        /// <summary>
        /// Resets to the state before any file: clears the path, replaces the data with an empty
        /// instance, empties the list and turns the five-axis import off.
        /// </summary>
        private void bereinigeDaten()
        {
            FullFileNameVisiXML = "";
            currentDaten = new DatenAusVisi();
            updateElektrodenDaten();

            fuenfAchsImportEnabled = false;
            CB_5AchsImported.IsChecked = false;
        }


        #endregion

        private void LBox_Elektroden_KeyDown(object sender, KeyEventArgs e)
        {
            // Either Ctrl key counts; the check runs in KeyDown on the list box itself.
            if((e.KeyboardDevice.IsKeyDown(Key.LeftCtrl) || e.KeyboardDevice.IsKeyDown(Key.RightCtrl))
                && e.Key == Key.A)
                    LBox_Elektroden.SelectAll();
        }
        #endregion






    }
}
