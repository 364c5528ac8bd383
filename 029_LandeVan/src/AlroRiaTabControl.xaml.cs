/*
 * Hosts a WPF tab for editing an NC milling program with probing operations: the tree view
 * TV_FräsProgramm mirrors a Projekt, and the Scintilla editor shows the renumbered NC code of the
 * selected node. initTab must run before the other handlers, because it reads configs, loads the
 * probe magazine, sets up the keyboard hook, creates the Projekt and subscribes updateTreeView to
 * its DataChanged event, so every model change rebuilds the tree. Selecting a node first writes
 * pending editor edits back to the previously selected operation or workplane, then refills the
 * editor and picks the context menu that fits the node type. Several menus list VISI workplanes
 * fetched through VISICam, which are matched to model workplanes by their axis and origin values.
 * The fields fileIsSaved, isTextChanged and startSearchPos are shared by the file, editor, tree
 * and search handlers.
 */
using DatenModell;
using ZENLELIN.BaseGeo;
using ZENLELIN.Utility;
using ZENLELIN.Utility.WindowsControlExtensions;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Media;
using System.Windows.Media.Imaging;
using ToolManager;
using VISICAD;
using LandeVan.Config;
using LandeVan.Modell;
using LandeVan.VorlagenTexte;
using Color = System.Drawing.Color;

namespace LandeVan
{
    /// <summary>
    /// Interaktionslogik für AlroRiaTabControl.xaml
    /// </summary>
    public partial class AlroRiaTabControl : UserControl
    {
        /// <summary>
        /// Registered under the name "AktuellerTasterAlroRia" with a null default, so
        /// AktuellerTaster returns null until a binding or caller sets a probe. The Projekt is
        /// created with whatever value it holds at that moment, and
        /// CBbox_Messtaster_SelectionChanged passes later values on to the project.
        /// </summary>
        internal static readonly DependencyProperty aktuellerTasterProperty
    = DependencyProperty.Register("AktuellerTasterAlroRia", typeof(ITaster), typeof(AlroRiaTabControl),
                                  new FrameworkPropertyMetadata(null));

        /// <summary>
        /// The project behind the tree and editor. It stays null until initTab or
        /// btn_ResetToStandard_Click creates it, which is why several handlers check it for null
        /// before use.
        /// </summary>
        private Projekt myProjekt = null;
        /// <summary>
        /// Cleared by updateTreeView and by editor edits, set again after loading, saving or
        /// resetting. While it is false, leseFräsDateiEin and btn_ResetToStandard_Click ask for
        /// confirmation before discarding the program.
        /// </summary>
        private bool fileIsSaved = true;
        /// <summary>
        /// The last file that was loaded successfully. btn_SaveFile_Click uses it to pre-fill the
        /// save dialog's folder and file name; it stays null until the first successful load.
        /// </summary>
        private FileInfo openFile = null;

        // Stellt nur bei gültiger Suche die aktuelle Suchposition für die folgende Suche dar, sonst 0 
        private int startSearchPos = 0;
        //Diese Variable wird true wenn der scintilla Text geändert wird
        private bool isTextChanged = false;

        /// <summary>
        /// The probe magazine loaded in initTab. It serves as data context for the probe combo box
        /// and is searched by name when a measuring node is selected.
        /// </summary>
        private TasterMagazin myTasterMagazin;
        /// <summary>
        /// Filled in initTab from the shared template list; this file only stores it.
        /// </summary>
        private VorlagenListe myVorlagen;
        /// <summary>
        /// Built in InitKeyboardHooker. The hook is set while an input element has keyboard focus
        /// and released when focus leaves, and keyHooker_GlobalKeyUp also releases it when none of
        /// the watched inputs is focused.
        /// </summary>
        private KeyBoardHooker myKeyHooker;

        /// <summary>
        /// Only loads the XAML; the project, editor styles and hook are set up later in initTab.
        /// </summary>
        public AlroRiaTabControl()
        {
            //XAML laden
            this.InitializeComponent();
        }

        /// <summary>
        /// Sets the control up in a fixed order: configs, templates, settings, editor styles, probe
        /// magazine, keyboard hook, then the project. The project has to exist before
        /// ladeContextMenu_MessWerkzeug and updateTreeView run, because both read myProjekt.
        /// fileIsSaved is set to true only after the first updateTreeView, since that call clears
        /// the flag.
        /// </summary>
        public void initTab()
        {
            //alle configs lesen 
            readConfigs();

            //Vorlagen erstellen
            myVorlagen = VorlagenTexte.VorlagenListe.Liste;

            //neu laden, ansonsten aktuelle Einstelungen überschrieben
            alroRiaSettings.Default.Reload();






            // Styles are applied once here; updateScintilla applies them again after each document
            // swap.
            setScintillaSettings();

            //Tastermagazin aus scope holen, wird für messen benötigt
            this.myTasterMagazin = TasterMagazin.LoadAndGet;
            // Binding the combo box to the magazine is what lets a probe selection reach the
            // AktuellerTaster property.
            this.CBbox_Messtaster.DataContext = this.myTasterMagazin;

            //keyboard hook initialisieren
            this.InitKeyboardHooker();

            //Projekt erstellen
            this.myProjekt = new Modell.Projekt(this.AktuellerTaster as ITaster,
                                                true, this.TV_FräsProgramm, this.DNUD_TasterAnfahrweg, this.DNUD_Sicherheitsabstand_ZRel);
            // Gives the measuring-cycle manager a callback into this control, so the model can
            // activate the matching VISI workplane without knowing about VISI lookups itself.
            this.myProjekt.myMessZyklusVerwaltung.MyAktiviereVisiWorkplane
                                                 = new AktiviereVisiWorkplane(this.AktivierePassendeVisiWorkplane);

            // From here on, any change in the project rebuilds the whole tree and marks the
            // program as unsaved.
            this.myProjekt.DataChanged += this.updateTreeView;

            // The measuring-tool menus depend on the project's current control, so they are filled
            // only after the project exists.
            this.ladeContextMenu_MessWerkzeug();

            // Builds the first tree by hand; DataChanged only fires on later changes.
            this.updateTreeView(this.myProjekt, null);

            // Undoes the false that updateTreeView just set, so a freshly set-up empty project
            // does not count as unsaved.
            this.fileIsSaved = true;

            // The numeric boxes were handed to the Projekt constructor above; setting their
            // default values here happens after the project already holds them.
            this.DNUD_TasterAnfahrweg.Value = globalConfigSystem.defaultAnfahrlaenge;
            this.DNUD_Sicherheitsabstand_ZRel.Value = globalConfigSystem.ZueberWerkstueck;
        }

        /// <summary>
        /// Watches alphanumeric and naming keys through KeyUpReceived, and only Return and Escape
        /// through FunctionKeyUpReceived.
        /// </summary>
        private void InitKeyboardHooker()
        {
            // Only these two function keys are passed on; keyHooker_GlobalFunctionKeyUp maps
            // Return to a search and Escape to clearing focus.
            List<Key> functionKeysHooked = new List<Key>() { Key.Return, Key.Escape };
            this.myKeyHooker = new KeyBoardHooker(KeyToCharConverter.alphaNumericAndNamingCharKeys, functionKeysHooked);
            this.myKeyHooker.KeyUpReceived += this.keyHooker_GlobalKeyUp;
            this.myKeyHooker.FunctionKeyUpReceived += this.keyHooker_GlobalFunctionKeyUp;
        }

        /// <summary>
        /// Meant to be called when the tab closes. It empties the project through löscheAlles and
        /// does nothing if initTab never ran.
        /// </summary>
        public void OnCloseOperations()
        {
            if (this.myProjekt != null)
            {
                this.myProjekt.löscheAlles();
            }
        }

        /// <summary>
        /// Dependency Property, der entsprechend mit TaserMagazin gebunden ist.
        /// </summary>
        internal ITaster AktuellerTaster
        {
            // Reads the dependency property, so the value can come from a WPF binding as well as
            // from code.
            get { return (ITaster)this.GetValue(aktuellerTasterProperty); }
            set { this.SetValue(aktuellerTasterProperty, value); }
        }

        /// <summary>
        /// Calls readConfig once for each key of probeXmlFileNameDict, so every probe config file
        /// known to that dictionary is read; an empty dictionary reads nothing.
        /// </summary>
        private void readConfigs()
        {
            foreach (var t in ConfigReaderWriterProbe.probeXmlFileNameDict.Keys)
            {
                ConfigReaderWriterProbe.readConfig(t);
            }
        }

        /// <summary>
        /// StyleResetDefault followed by StyleClearAll first copies the Default style (Consolas,
        /// size 10) into every style, and only then are the lexer colours set on top. Changing the
        /// order would make StyleClearAll wipe the colours again.
        /// </summary>
        private void setScintillaSettings()
        {
            //Scintilla Settings 
            //Initiales Style Reset
            this.myScintilla.StyleResetDefault();
            // The font and size are set on Default before StyleClearAll, so that every style
            // inherits them.
            this.myScintilla.Styles[ScintillaNET.Style.Default].Font = "Consolas";
            this.myScintilla.Styles[ScintillaNET.Style.Default].Size = 10;
            this.myScintilla.StyleClearAll();

            //Standardschriftfarbe auf grau setzen
            //Diese Einstellungen beeinflussen alles Text das nicht 
            //Kommentarzeichen, Schlüsselwörter, Namen, Zahlen, 
            //Strings(String) oder Operatoren ist.
            this.myScintilla.Styles[ScintillaNET.Style.Cpp.Default].ForeColor = Color.Silver;

            //Kommentarfarbe setzen
            this.myScintilla.Styles[ScintillaNET.Style.Cpp.Comment].ForeColor = Color.FromArgb(0, 128, 0);
            // Block and line comments share the same green, and doc-line comments are drawn grey.
            this.myScintilla.Styles[ScintillaNET.Style.Cpp.CommentLine].ForeColor = Color.FromArgb(0, 128, 0);
            this.myScintilla.Styles[ScintillaNET.Style.Cpp.CommentLineDoc].ForeColor = Color.FromArgb(128, 128, 128);

            //Number Farbe setzen
            this.myScintilla.Styles[ScintillaNET.Style.Cpp.Number].ForeColor = Color.Olive;
            //Wort Farbe setzen
            this.myScintilla.Styles[ScintillaNET.Style.Cpp.Word].ForeColor = Color.Blue;
            //Word2 Farbe setzen
            this.myScintilla.Styles[ScintillaNET.Style.Cpp.Word2].ForeColor = Color.DarkBlue;
            //String Farbe setzen
            this.myScintilla.Styles[ScintillaNET.Style.Cpp.String].ForeColor = Color.FromArgb(163, 21, 21);
            // Strings, character literals and verbatim strings all share one colour.
            this.myScintilla.Styles[ScintillaNET.Style.Cpp.Character].ForeColor = Color.FromArgb(163, 21, 21);
            this.myScintilla.Styles[ScintillaNET.Style.Cpp.Verbatim].ForeColor = Color.FromArgb(163, 21, 21);
            //End of Line where string is not closed
            this.myScintilla.Styles[ScintillaNET.Style.Cpp.StringEol].BackColor = Color.Pink;
            //Operator Farbe setzen
            this.myScintilla.Styles[ScintillaNET.Style.Cpp.Operator].ForeColor = Color.Purple;
            // With the C++ lexer, operators and preprocessor lines get their own colours even
            // though the content is NC code.
            this.myScintilla.Styles[ScintillaNET.Style.Cpp.Preprocessor].ForeColor = Color.Maroon;

            // Lexer auswählen (wichtig!)
            this.myScintilla.Lexer = ScintillaNET.Lexer.Cpp;

            // Anzuzeigende Schlüsselwörter in Scintilla editor setzen
            this.myScintilla.SetKeywords(0, "L CALL FMAX FQ CYCL DEF TOOL BEGIN F TCH PROBE");
            // With the C++ lexer, keyword set 0 is drawn in the Word style (blue) and set 1 in the
            // Word2 style (dark blue). The lists are space-separated, so axis letters such as X or
            // Z are highlighted only when they stand alone as words.
            this.myScintilla.SetKeywords(1, "X Y Z B C ");
        }

        #region Update Methoden
        /// <summary>
        /// Rebuilds the editor for the tree selection. A Projekt node shows the full program
        /// read-only, an INCKomponent node shows its own renumbered lines, and anything else shows
        /// an empty editor. The search position and the edit flag are reset at the end, after the
        /// text has been loaded, so only the user's later edits mark the text as changed.
        /// </summary>
        private void updateScintilla()
        {
            // A new document drops the previous node's text before any new text is loaded.
            this.myScintilla.Document = new ScintillaNET.Document();
            // Styles are applied again, because they are set up before new text is loaded into the
            // fresh document.
            setScintillaSettings();
            // Read-only is cleared first, so that only the Projekt branch below leaves the editor
            // locked.
            this.myScintilla.ReadOnly = false;

            // If nothing is selected, the editor keeps the empty new document and the search and
            // edit state below is not reset.
            TreeViewItem selected_TreeViewItem = this.TV_FräsProgramm.SelectedItem as TreeViewItem;
            if (selected_TreeViewItem == null)
            {
                // Early return: the editor stays empty and editable.
                return;
            }

            //aktuelle operation drawen falls eine operation ausgewählt ist
            if (selected_TreeViewItem.Tag is Modell.INCKomponent)
            {
                // The INCKomponent check comes before the Projekt check, so a tag matching both is
                // shown as a single component.
                this.myScintilla.Text = getNC_Code_Operation(selected_TreeViewItem);
            }

            //falls projekt ausgewählt ist, alles drawen
            else if (selected_TreeViewItem.Tag is Modell.Projekt)
            {
                // Shows the same text that btn_SaveFile_Click writes to disk.
                this.myScintilla.Text = getFullNC_Code_Projekt();

                //Damit an der Projekt stelle keine Änderungen am Programm vorgenommen werden,
                //welche die Ausführung der nachfolgemnden Programmteile beeinflussen
                this.myScintilla.ReadOnly = true;
            }

            else
            {
                // Tags that are neither components nor the project, for example a Machine, get an
                // empty editor.
                this.myScintilla.ResetText();
            }
            // The search starts from the top again, because the text has changed.
            startSearchPos = 0;
            // Cleared after the text is set, so that loading the text does not count as a user
            // edit that TV_FräsProgramm_SelectedItemChanged would write back into the model.
            this.isTextChanged = false;
        }

        /// <summary>
        /// Löscht existierende Tree view nodes und erzeugt ganz neu
        /// </summary>
        private void updateTreeView(object sender, EventArgs e)
        {
            // BeginInit and EndInit bracket the rebuild. EndInit sits in finally, so the tree
            // leaves init mode even if building the nodes throws.
            this.TV_FräsProgramm.BeginInit();
            try
            {
                // All old nodes are dropped and a single root built by Projekt2Nodes from
                // myProjekt is added. Any previous selection and expansion is not carried over.
                this.TV_FräsProgramm.Items.Clear();
                // Always reads the field myProjekt; the sender argument is not used.
                TreeViewItem project = Modell.Projekt2Nodes.getNodesFromProject(myProjekt);
                // The tree always has exactly one top-level item after a successful rebuild.
                this.TV_FräsProgramm.Items.Add(project);
            }
            finally
            {
                // Runs even when getNodesFromProject throws; the exception still propagates to the
                // caller.
                this.TV_FräsProgramm.EndInit();
            }
            // Every rebuild counts as an unsaved change. Callers that rebuild after loading
            // (initTab, leseFräsDateiEin) set fileIsSaved back to true afterwards.
            this.fileIsSaved = false;
        }

        #endregion

        #region Buttons

        /// <summary>
        /// Lets the user pick an NC file, with the filter pre-set to the project's current control,
        /// then loads it through leseFräsDateiEin. The path label and openFile are updated only
        /// when loading returns true.
        /// </summary>
        private void btn_OpenFile_Click(object sender, RoutedEventArgs e)
        {
            var filePath = "";
            System.Windows.Forms.OpenFileDialog openFileDialog = new System.Windows.Forms.OpenFileDialog();
            //Select Filter
            openFileDialog.Filter = $"Heidenhain (*.h)|*.h|" +
                                    $"Sinumerik 840 (*.mpf)|*.mpf|" +
                                    $"MillPlus (*.pm)|*.pm|" +
                                    "All files (*.*)|*.*";

            // FilterIndex is 1-based and follows the order of the filter string above: 1
            // Heidenhain .h, 2 Sinumerik .mpf, 3 MillPlus .pm, 4 all files. For example, a
            // Sinumerik project opens on the *.mpf filter.
            switch (this.myProjekt.MachineCurrentControl)
            {
                case Modell.PPS.Heidenhain:
                    openFileDialog.FilterIndex = 1;
                    break;
                case Modell.PPS.Sinumerik:
                    openFileDialog.FilterIndex = 2;
                    break;
                case Modell.PPS.MillPlus:
                    openFileDialog.FilterIndex = 3;
                    break;
                default:
                    openFileDialog.FilterIndex = 4;
                    break;
            }
            openFileDialog.RestoreDirectory = true;
            // Nothing happens if the dialog is cancelled.
            if (openFileDialog.ShowDialog() == System.Windows.Forms.DialogResult.OK)
            {
                try
                {
                    // If this throws, filePath stays "" and the load below is still attempted with
                    // that empty path.
                    filePath = openFileDialog.FileName;
                }
                catch (Exception ee)
                {
                    MessageBox.Show("Error: Could not read file from disk. Original error: " + ee.Message);
                }
                try
                {
                    // leseFräsDateiEin returns false both when the user declines to discard
                    // unsaved changes and when parsing fails; in both cases the label and openFile
                    // keep their old values.
                    if (this.leseFräsDateiEin(filePath))
                    {
                        this.tBl_OpenedFile.Text = filePath;
                        this.openFile = new FileInfo(filePath);
                    }
                }
                catch (Exception ex)
                {
                    // Catches exceptions that escape leseFräsDateiEin's own try block, such as
                    // errors while rebuilding the tree or menus.
                    MessageBox.Show("Beim Einlesen der Datei ist ein Fehler aufgetreten:\n" + ex.Message, "Fehlerbericht");
                }
            }
        }

        /// <summary>
        /// Writes the full renumbered project program, built the same way as the read-only project
        /// view, to a file the user picks. fileIsSaved becomes true only when the write succeeds.
        /// </summary>
        private void btn_SaveFile_Click(object sender, RoutedEventArgs e)
        {
            System.Windows.Forms.SaveFileDialog saveFileDialog = new System.Windows.Forms.SaveFileDialog();

            // The filter offers only the extension of the current control; controls not listed
            // fall back to all files.
            switch (this.myProjekt.MachineCurrentControl)
            {
                case Modell.PPS.Heidenhain:
                    saveFileDialog.Filter = "Heidenhain (*.h)|*.h";
                    break;
                case Modell.PPS.MillPlus:
                    saveFileDialog.Filter = "MillPlus (*.pm)|*.pm";
                    break;
                case Modell.PPS.Sinumerik:
                    saveFileDialog.Filter = "Sinumerik 840 (*.mpf)|*.mpf";
                    break;
                default:
                    saveFileDialog.Filter = "All files (*.*)|*.*";
                    break;
            }
            // Each filter has just one entry, so index 1 always selects it.
            saveFileDialog.FilterIndex = 1;
            // After a previous load, the dialog starts in that file's folder with its name filled
            // in, so a plain OK overwrites the loaded file.
            if (this.openFile != null)
            {
                saveFileDialog.InitialDirectory = openFile.DirectoryName;
                saveFileDialog.FileName = openFile.FullName;
            }
            saveFileDialog.RestoreDirectory = true;
            // Cancelling leaves fileIsSaved unchanged.
            if (saveFileDialog.ShowDialog() == System.Windows.Forms.DialogResult.OK)
            {
                try
                {
                    //Aktuellen CNC code zusammenstellen
                    var output = this.getFullNC_Code_Projekt();

                    //Code in die Datei speichern
                    System.IO.File.WriteAllText(saveFileDialog.FileName, output, Encoding.Default);

                    //Meldung anzeigen ...
                    MessageBox.Show("Datei erfolgreich gespeichert!", "Bericht");
                    // Set only after WriteAllText has returned without an exception.
                    this.fileIsSaved = true;
                }
                catch (Exception ex)
                {
                    // On failure fileIsSaved stays as it was, so the unsaved-changes prompts still
                    // appear.
                    MessageBox.Show("Das Speichern ist leider fehlgeschlagen:\n" + ex.Message, "Fehlermeldung");
                }
            }
        }

        /// <summary>
        /// Finds the next occurrence of the search box text in the editor, starting at
        /// startSearchPos, and wraps to the start once the end is reached. Example: in "L X+10
        /// FMAX" a search for "X+" is found at position 2, the caret goes there, startSearchPos
        /// becomes 4, and the next click searches from 4 onward.
        /// </summary>
        private void btn_Search_Click(object sender, RoutedEventArgs e)
        {
            string searchText = this.TBox_Search.Text;
            if (searchText == string.Empty)
            {
                // An empty search term does nothing and leaves the old highlight in place.
                return;
            }

            #region Ergebnis markieren
            // Alle existierende Markierungen entfernen
            const int searchIndicator = 8;
            // Indicator slot 8 is used for search highlights. Clearing the whole text length with
            // this slot removes the previous match highlight before a new one is drawn.
            this.myScintilla.IndicatorCurrent = searchIndicator;
            this.myScintilla.IndicatorClearRange(0,
                        this.myScintilla.TextLength);

            //Stil für den Text einstellen und hinzufügen
            this.myScintilla.Indicators[searchIndicator].Style
                                                        = ScintillaNET.IndicatorStyle.StraightBox;
            // Under = true draws the box beneath the text, so the match stays readable.
            this.myScintilla.Indicators[searchIndicator].Under = true;
            this.myScintilla.Indicators[searchIndicator].ForeColor = Color.Green;
            this.myScintilla.Indicators[searchIndicator].OutlineAlpha = 50;
            // Alpha sets the fill and OutlineAlpha the border, so the box is a translucent green
            // with a slightly stronger outline.
            this.myScintilla.Indicators[searchIndicator].Alpha = 30;
            #endregion

            //Suchpositionswert zurücksetzen und erneut suchen from start
            if (startSearchPos >= this.myScintilla.TextLength - 1)
            {
                startSearchPos = 0;
            }
            // The target runs from the resume position to the end of the text. SearchInTarget
            // searches only inside this range and, on a match, narrows the target to the matched
            // text.
            this.myScintilla.TargetStart = startSearchPos;
            this.myScintilla.TargetEnd = this.myScintilla.TextLength;
            // SearchFlags.None searches without flags such as match-case or whole-word.
            this.myScintilla.SearchFlags = ScintillaNET.SearchFlags.None;
            // -1 stands for "not found" until the search succeeds.
            int newDisplayPosition = -1;
            try
            {
                // SearchInTarget returns -1 when nothing is found.
                newDisplayPosition = this.myScintilla.SearchInTarget(searchText);
                // A miss, or a position outside the text, is sent to the catch block below, which
                // handles every failed search the same way.
                if (newDisplayPosition < 0 || newDisplayPosition >= this.myScintilla.TextLength)
                {
                    // Thrown only to reach the shared not-found handling.
                    throw new Exception();
                }
            }
            catch (Exception)
            {
                // After a miss, the next search starts from the top again. The search text is
                // selected with a red selection brush to show that nothing was found;
                // keyHooker_GlobalKeyUp sets the brush back to the normal highlight on the next
                // keystroke.
                startSearchPos = 0;
                this.TBox_Search.SelectAll();
                this.TBox_Search.SelectionBrush = Brushes.Red;
                return;
            }
            // GotoPosition moves the caret to the match and scrolls it into view.
            this.myScintilla.GotoPosition(newDisplayPosition);
            this.myScintilla.Focus();
            // The next search resumes right after this match, so the same occurrence is not found
            // twice in a row.
            startSearchPos = newDisplayPosition + searchText.Length;

            //Mit der Indikatorfunktion wird ein Highlight um den gefundenen Text erstellt.
            this.myScintilla.IndicatorFillRange(this.myScintilla.TargetStart, this.myScintilla.TargetEnd
                                                                            - this.myScintilla.TargetStart);
        }

        /// <summary>
        /// With a project, asks before discarding unsaved changes, then empties it and clears the
        /// file label. Without a project, creates and wires one the same way initTab does,
        /// including the DataChanged subscription. In both branches fileIsSaved ends as true.
        /// </summary>
        private void btn_ResetToStandard_Click(object sender, RoutedEventArgs e)
        {
            if (this.myProjekt != null)
            {
                // The prompt appears only when there are unsaved changes; Cancel leaves everything
                // as it was.
                if (!this.fileIsSaved)
                {
                    if (MessageBox.Show("Ungespeicherte Änderungen gehen verloren. Trotzdem fortfahren?", "Hinweis"
                                                            , MessageBoxButton.OKCancel, MessageBoxImage.Warning)
                                != MessageBoxResult.OK)
                    {
                        return;
                    }
                }
                // löscheAlles changes the project's data; the project object itself is kept, so
                // its event subscriptions stay in place.
                this.myProjekt.löscheAlles();
                // openFile is not cleared here, so a later save dialog still suggests the
                // previously loaded file.
                this.tBl_OpenedFile.Text = "";
                this.fileIsSaved = true;
            }
            else
            { 
                // Uses the same arguments as in initTab: the current probe, the tree and the two
                // numeric boxes.
                this.myProjekt = new Modell.Projekt(this.AktuellerTaster as ITaster, true,
                    this.TV_FräsProgramm, this.DNUD_TasterAnfahrweg, this.DNUD_Sicherheitsabstand_ZRel);
                // Same workplane-activation callback as in initTab.
                this.myProjekt.myMessZyklusVerwaltung.MyAktiviereVisiWorkplane = new AktiviereVisiWorkplane(this.AktivierePassendeVisiWorkplane);

                // Without this subscription, changes to the new project would not rebuild the
                // tree.
                this.myProjekt.DataChanged += this.updateTreeView;
                this.fileIsSaved = true;
            }
        }

        /// <summary>
        /// Enter in the search box runs the same search as the button, then focus goes back to the
        /// box so Enter can be pressed again for the next match.
        /// </summary>
        private void TBox_Search_KeyDown(object sender, KeyEventArgs e)
        {
            // Only Return is handled; every other key reaches the text box unchanged.
            if (e.Key == Key.Return)//enter
            {
                // A fresh RoutedEventArgs is passed only because btn_Search_Click expects one; it
                // does not read it.
                this.btn_Search_Click(sender, new RoutedEventArgs());
                this.TBox_Search.Focus();
            }
        }

        #endregion

        #region TreeView Methoden

        /// <summary>
        /// Opens the info window without owner or modal blocking; each click creates a new window.
        /// </summary>
        private void btn_InfoWindow_Click(object sender, RoutedEventArgs e)
        {
            InfoForm myInfo = new InfoForm();
            myInfo.Show();
        }

        /// <summary>
        /// Deletes the operation of the selected tree node through the project. Milling operations
        /// are refused with a message and stay in place.
        /// </summary>
        private void MI_DeleteOperation_Click(object sender, RoutedEventArgs e)
        {
            if (this.TV_FräsProgramm.SelectedItem != null)
            {
                //hole operation an der aktuellen Selektion
                Operation op = (this.TV_FräsProgramm.SelectedItem as TreeViewItem).Tag as Operation;
                // Assumes the selected node's tag is an Operation.
                if (op.IstFräsOperation)
                {
                    System.Windows.Forms.MessageBox.Show("Fräsoperationen können nicht gelöscht werden.");
                    return;
                }
                // The project removes the operation; DataChanged then rebuilds the tree.
                this.myProjekt.löscheOperation(op);
            }
        }

        /// <summary>
        /// Handles both Checked and Unchecked (see MaschinenKontextErzeugen) by passing the item's
        /// current IsChecked state to the project. If the project refuses the switch, only a
        /// message is shown.
        /// </summary>
        private void MI_Multiaxis_Checked(object sender, RoutedEventArgs e)
        {
            try
            {
                // The sender's IsChecked reflects the new state at the time the event is raised.
                this.myProjekt.MachineSetMultiAxis((sender as System.Windows.Controls.MenuItem).IsChecked);
            }
            catch (Exception ee)
            {
                // The menu item's check mark is not reset here after a failure.
                System.Windows.Forms.MessageBox.Show("Wechsel zwischen 3 Achsen und Multiachsen ist nicht möglich" + Environment.NewLine + ee.Message);
            }
        }

        /// <summary>
        /// Moves the selected operation one place up in the project; other node types, or no
        /// selection, are ignored.
        /// </summary>
        private void MI_Hochschieben_Click(object sender, RoutedEventArgs e)
        {
            if (TV_FräsProgramm.SelectedItem == null)
            {
                return;
            }
            TreeViewItem tvi = this.TV_FräsProgramm.SelectedItem as TreeViewItem;
            // Only Operation tags can be moved; workplanes or the project node are ignored.
            if (tvi.Tag is Modell.Operation)
            {
                Modell.Operation op = tvi.Tag as Modell.Operation;
                this.myProjekt.verschiebeOPnachOben(op);
            }
        }

        /// <summary>
        /// Counterpart of MI_Hochschieben_Click: moves the selected operation one place down.
        /// </summary>
        private void MI_Runterschieben_Click(object sender, RoutedEventArgs e)
        {
            if (TV_FräsProgramm.SelectedItem == null)
            {
                return;
            }
            TreeViewItem tvi = this.TV_FräsProgramm.SelectedItem as TreeViewItem;
            // Same type check as for moving up.
            if (tvi.Tag is Modell.Operation)
            {
                Modell.Operation op = tvi.Tag as Modell.Operation;
                this.myProjekt.verschiebeOPnachUnten(op);
            }
        }

        /// <summary>
        /// Opens a menu listing "Absolut" and all VISI workplanes; the chosen entry goes to
        /// Mi_ClickNullpunktAusTabelle.
        /// </summary>
        private void MI_AddNullpunktAusTabelle_Click(object sender, RoutedEventArgs e)
        {
            // Every call builds a new menu, so the list reflects the workplanes in VISI at the
            // moment it opens.
            ContextMenu visiWorkplaneMenu = this.getContextMenuForWorkplanes(this.Mi_ClickNullpunktAusTabelle);
            visiWorkplaneMenu.PlacementTarget = sender as ContextMenu;
            visiWorkplaneMenu.IsOpen = true;
        }

        /// <summary>
        /// Opens the workplane menu for choosing the project zero point, but only while the project
        /// still allows a change; otherwise only a warning is shown.
        /// </summary>
        private void MI_WähleProjektNullpunkt(object sender, RoutedEventArgs e)
        {
            // ProjeltNullPunktIsChangeable decides this; the message below says the project is no
            // longer empty.
            if (this.myProjekt.ProjeltNullPunktIsChangeable)
            {
                ContextMenu visiWorkplaneMenu = this.getContextMenuForWorkplanes(this.Mi_ClickProjektNullpunkt);
                visiWorkplaneMenu.PlacementTarget = sender as ContextMenu;
                visiWorkplaneMenu.IsOpen = true;
            }
            else
            {
                MessageBox.Show($"Das Projekt ist nicht mehr leer!\n" +
                                $"Ein Wechsel des ProjektNullPunktes ist nicht mehr möglich!",
                   "Warnung");
            }
        }

        /// <summary>
        /// Opens the workplane menu; the chosen entry goes to Mi_ClickAchseHinzufügen, which
        /// appends a new workplane node at the end.
        /// </summary>
        private void MI_AddAchseAmEnde_Click(object sender, RoutedEventArgs e)
        {

            ContextMenu visiWorkplaneMenu = this.getContextMenuForWorkplanes(this.Mi_ClickAchseHinzufügen);
            visiWorkplaneMenu.PlacementTarget = sender as ContextMenu;
            visiWorkplaneMenu.IsOpen = true;
        }

        /// <summary>
        /// Finds the selected tree node by going from the clicked MenuItem to its ContextMenu, then
        /// to that menu's placement target TreeView, and deletes that workplane. If the node has
        /// children, their operations are collected and deleted along with it.
        /// </summary>
        private void MI_DeleteWorkplane_Click(object sender, RoutedEventArgs e)
        {
            TreeViewItem op
                = (((sender as MenuItem).Parent as ContextMenu).PlacementTarget as TreeView).SelectedItem
                as TreeViewItem;

            // The workplane object is taken from the node's Tag and passed to the project together
            // with the list of operations.
            WorkPlaneKomponente wpl = op.Tag as WorkPlaneKomponente;
            // A workplane without child nodes is deleted with a null operation list.
            if(!op.HasItems)
            {
                myProjekt.löscheEinerWorkplane(wpl, null);
            }
            else
            {
                ItemCollection operationItems = op.Items;
                List<Operation> operationenDieGelöscht_werden_sollen = new List<Operation>();

                // Every child node's Tag is taken as an Operation, in tree order.
                foreach(TreeViewItem opNode in operationItems.Cast<TreeViewItem>())
                {
                    operationenDieGelöscht_werden_sollen.Add(opNode.Tag as Operation);
                }
                // The project receives the workplane together with all operations that hang under
                // it in the tree.
                myProjekt.löscheEinerWorkplane(wpl, operationenDieGelöscht_werden_sollen);

            }
        }

        /// <summary>
        /// Diese Methode wird bei klick auf einen Workplane aus einer Liste von Workplanes im
        /// Visi ausgeführt, wenn man damit einen Workplane neu auswählen kann.
        /// </summary>
        private void Mi_ClickProjektNullpunkt(object sender, RoutedEventArgs e)
        {
            // The header text decides the branch: the "Absolut" item created by
            // getContextMenuForWorkplanes has a null Tag, and all other items carry their
            // VISIWorkPlane in Tag.
            MenuItem mi = sender as MenuItem;

            //Für absoluten Nullpunkt (Leere Workplane)
            if (mi.Header.ToString() == "Absolut")
            {
                // The absolute zero point is a ProjektNullPunkt built with no workplane data and
                // named "Absolut".
                var newProjNullPunkt = new ProjektNullPunkt();
                newProjNullPunkt.workPlaneName = "Absolut";
                // Assigning the property hands the new zero point to the project.
                myProjekt.ProjektNullpunkt = newProjNullPunkt;
            }

            //für aktuell ausgewählte Workplane
            else
            {
                // Builds the zero point from the VISI workplane stored in the menu item's Tag.
                ProjektNullPunkt myOriginProjNullpunkt
                    = new ProjektNullPunkt(mi.Tag as VISICAD.VISIWorkPlane);
                myProjekt.ProjektNullpunkt = myOriginProjNullpunkt;
            }
        }

        /// <summary>
        /// Creates a table-zero-point operation for the chosen workplane and puts it in front of
        /// the program as the first node. The workplane is first moved out of project-zero
        /// coordinates into absolute coordinates, so it is stored independent of the project zero
        /// point.
        /// </summary>
        private void Mi_ClickNullpunktAusTabelle(object sender, RoutedEventArgs e)
        {
            MenuItem mi = sender as MenuItem;

            // Holds either the absolute placeholder or the chosen VISI workplane until it is
            // transformed below.
            WorkplaneAusTabelle testWorkplane;

            //für absoluten Nullpunkt (leere Workplane)
            if (mi.Header.ToString() == "Absolut")
            {
                // The "Absolut" entry gives an empty workplane named "Absolut".
                testWorkplane = new WorkplaneAusTabelle();
                testWorkplane.workPlaneName = "Absolut";
            }
            //für aktuell ausgewählte Workplane
            else
            {
                testWorkplane = new WorkplaneAusTabelle(mi.Tag as VISICAD.VISIWorkPlane);
            }

            // Transforms from project zero point to absolute coordinates. Mi_ClickAchseHinzufügen
            // uses the Matrix4 property of the same zero point for the same direction.
            VISIMatrix myTestMatrix = this.myProjekt.ProjektNullpunkt.MatVonProjektNullpunktZuAbsolut;
            // CloneAndTransform leaves testWorkplane itself unchanged and returns a transformed
            // copy.
            var transf_testPlane = testWorkplane.CloneAndTransform(myTestMatrix) as WorkplaneAusTabelle;

            // The operation comes from the measuring-cycle manager, so its NC lines match the
            // current control.
            var tableOp = myProjekt.myMessZyklusVerwaltung.holeNullPunktAusTabelle();
            // A dummy tool is assigned because this operation does not use a real tool.
            tableOp.WerkzeugDerOP = new Werkzeugdummy();
            //Workplane zuweisen
            tableOp.WorkplaneDerOP = transf_testPlane;
            // The workplane's table start line is inserted at index 1, right after the operation's
            // first data line; this needs the list to already hold at least one line.
            tableOp.ListeOperationsDaten.Insert(1, transf_testPlane.TableBeginnZeile());
            // Added as the first node, unlike Mi_ClickAchseHinzufügen, which appends at the end.
            this.myProjekt.AddErsterNode(tableOp);
        }

        /// <summary>
        /// Appends a placeholder operation with a dummy tool that carries the chosen workplane at
        /// the end of the program. The workplane is moved into absolute coordinates and updated for
        /// the current control and axis mode first.
        /// </summary>
        private void Mi_ClickAchseHinzufügen(object sender, RoutedEventArgs e)
        {
            //Workplane für die Operation Auswählen
            MenuItem mi = sender as MenuItem;

            // Holds either the absolute placeholder or the chosen VISI workplane before it is
            // transformed.
            WorkPlaneKomponente workplane;

            //für absoluten Nullpunkt (leere Workplane)
            if (mi.Header.ToString() == "Absolut")
            {
                // The "Absolut" entry gives an empty workplane named "Absolut".
                workplane = new WorkPlaneKomponente();
                workplane.workPlaneName = "Absolut";
            }
            //für aktuell ausgewählte Workplane
            else
            {
                workplane = new WorkPlaneKomponente(mi.Tag as VISICAD.VISIWorkPlane);
            }

            // Transforms the project zero point's coordinates into absolute coordinates.
            Matrix4 moveMachine2Absolut = this.myProjekt.ProjektNullpunkt.MatrixVerschiebeMeineKoordinatenZuAbsolut;
            // Works on a transformed copy; the workplane built above is not changed.
            var myNewWorkplaneAbsolut = workplane.CloneAndTransform(moveMachine2Absolut) as WorkPlaneKomponente;
            // Updates the copy for the current control and the multi-axis flag, so the node
            // matches the machine setup at this moment.
            myNewWorkplaneAbsolut.aktualisiereDich(this.myProjekt.MachineCurrentControl, myProjekt.MachineIsMultiAxsis);
            // OperationsDummy only carries the workplane; it uses no real tool.
            Modell.OperationsDummy op = new OperationsDummy();
            op.WerkzeugDerOP = new Werkzeugdummy();
            op.WorkplaneDerOP = myNewWorkplaneAbsolut;
            // Added at the end, which matches the menu entry's name "AchseAmEnde".
            this.myProjekt.AddLetzerNode(op);
        }

        #region Contextmenu Steuerung

        /// <summary>
        /// Goes through all PPS names and switches the project's control to the one whose name
        /// equals the clicked header. After a successful switch, the workplane callback is set
        /// again and the measuring menus are rebuilt, since they depend on the control.
        /// </summary>
        private void SteuerungWechseln_Click(object sender, RoutedEventArgs e)
        {
            // MaschinenKontextErzeugen uses the plain enum name as the header, which is what makes
            // the comparison below work.
            MenuItem mi = sender as MenuItem;

            foreach (string steuerung in Enum.GetNames(typeof(PPS)))
            {
                // Every name is parsed, even those that do not match the header.
                PPS neuePPS = (PPS)Enum.Parse(typeof(PPS), steuerung);
                if (mi.Header.ToString() == steuerung)
                {
                    try
                    {
                        // The project receives the tree and numeric boxes again, as it does when
                        // it is created.
                        this.myProjekt.MachineSetNewControl(neuePPS, this.TV_FräsProgramm,
                                        this.DNUD_TasterAnfahrweg, this.DNUD_Sicherheitsabstand_ZRel);
                        // Set again after the switch, so the measuring-cycle manager in use
                        // afterwards also calls back into this control.
                        this.myProjekt.myMessZyklusVerwaltung.MyAktiviereVisiWorkplane
                                                             = new AktiviereVisiWorkplane(this.AktivierePassendeVisiWorkplane);
                        // The measuring menus are rebuilt for the new control's cycles.
                        this.ladeContextMenu_MessWerkzeug();
                    }
                    catch (Exception ee)
                    {
                        // On failure the project keeps its previous control and only this message
                        // is shown.
                        System.Windows.Forms.MessageBox.Show("Änderung der Steuerung nicht möglich" + Environment.NewLine + ee.Message);
                    }
                }
            }
        }




        #endregion


        /// <summary>
        /// Opens the tool manager as a modal dialog and returns once it is closed.
        /// </summary>
        private void btn_ToolWindow_Click(object sender, RoutedEventArgs e)
        {
            new ToolManager.ToolsWindow().ShowDialog();
        }
        #region Vorlagen Editor

        /// <summary>
        /// Opens the template editor for the current control as a modal dialog. The warning
        /// afterwards is shown every time, whether or not anything was changed.
        /// </summary>
        private void btn_VorlagenEditor_Click(object sender, RoutedEventArgs e)
        {
            // The editor gets the project's current control.
            var vorlagenEditor = new VorlagenForm(this.myProjekt.MachineCurrentControl);
            vorlagenEditor.ShowDialog();
            // As the message says, elements that already exist keep their template text.
            MessageBox.Show("Geänderte Vorlagen werden nur für neu erzeugte Elemente wirksam.", "Hinweis"
                                                        , MessageBoxButton.OK, MessageBoxImage.Warning);
        }

        #endregion


        #endregion

        #region Events Treeview und Scintilla
        /// <summary>
        /// Plus expands the whole subtree of the selected node, minus collapses only that node, and
        /// the A key opens a debug window on the project. All exceptions from these actions are
        /// caught and ignored.
        /// </summary>
        private void TV_FräsProgramm_KeyDown(object sender, KeyEventArgs e)
        {
            try
            {
                // Both numpad and main-keyboard plus/minus keys count.
                if (e.Key == Key.Add || e.Key == Key.Subtract || e.Key == Key.OemPlus || e.Key == Key.OemMinus)
                {
                    TreeViewItem item = TV_FräsProgramm.SelectedItem as TreeViewItem;
                    // Without a selection the handler returns, so the A check below is skipped for
                    // that key press as well.
                    if (item == null)
                    {
                        return;
                    }
                    //Plus Taste zum aufklappe
                    if (e.Key == Key.Add || e.Key == Key.OemPlus)
                    {
                        // ExpandSubtree opens all levels below the node, not just the first one.
                        item.ExpandSubtree();
                    }
                    //Minus Taste zum Zuklappen
                    else
                    {
                        // Only the node itself is collapsed; its children keep their own expanded
                        // state.
                        item.IsExpanded = false;
                    }
                }
                // Opens a new debug window on every press of A while the tree has focus.
                if (e.Key == Key.A)
                {
                    // The debug window gets the live project object.
                    DebugForm myDebugForm = new DebugForm(this.myProjekt);
                    myDebugForm.Show();
                }
            }
            catch (Exception)
            {
            }

        }

        /// <summary>
        /// Runs on every selection change. It first writes pending editor edits back into the
        /// previously selected node's Operation or WorkPlaneKomponente, which has to happen before
        /// updateScintilla replaces the editor text. It then removes the old operation's probe
        /// highlight, activates the matching VISI workplane for a newly selected workplane, selects
        /// the matching probe in the magazine, and finally refreshes the editor and the context
        /// menu.
        /// </summary>
        private void TV_FräsProgramm_SelectedItemChanged(object sender, RoutedPropertyChangedEventArgs<object> e)
        {
            // Stays null on the very first selection, when there is no previous item.
            TreeViewItem old_TreeViewItem = null;
            // The new selection is read from the tree, not from e.NewValue.
            TreeViewItem selected_TreeViewItem = (sender as TreeView).SelectedItem as TreeViewItem;

            // für OldValue hole alten TreeViewItem
            if (e.OldValue != null)
            {
                // The old item is needed both for writing edits back and for removing the probe
                // highlight.
                old_TreeViewItem = e.OldValue as TreeViewItem;
            }



            //falls Scintilla getextest wurde: alte Operation mit deren Text überschreiben
            if (isTextChanged && old_TreeViewItem != null)
            {
                //Falls eine Operation ausgewählt ist, setze die Daten der Operation
                if (old_TreeViewItem.Tag is Operation)
                {
                    // The editor text is split on '\n', the same separator the getNC_Code helpers
                    // use when joining the lines.
                    string[] scintillaText = this.myScintilla.Text.Split('\n');
                    (old_TreeViewItem.Tag as Operation).OperationsdatenAustauschen(scintillaText);
                    // The flag is cleared only after the data has been handed to the model, so the
                    // edit is not written a second time.
                    this.isTextChanged = false;
                }
                //Falls eine Workplane ausgewählt ist, setze die Daten der Workplane
                if (old_TreeViewItem.Tag is WorkPlaneKomponente)
                {
                    // Same write-back as for operations, but through the workplane's own data
                    // exchange method.
                    string[] scintillaText = this.myScintilla.Text.Split('\n');
                    (old_TreeViewItem.Tag as WorkPlaneKomponente).WorkplanedatenAustauschen(scintillaText);
                    // Same reset as above.
                    this.isTextChanged = false;
                }
            }

            // Probe solids of the old operation are hidden whether or not its text was edited.
            if (old_TreeViewItem != null && old_TreeViewItem.Tag is Operation)
            {
                //taster verstecken in 3D
                (old_TreeViewItem.Tag as Operation).dehighlightTasterSolids();
            }

            // Selecting a workplane node activates the matching VISI workplane, or the absolute
            // system if none matches, and rebuilds the measuring menus.
            if (selected_TreeViewItem != null && selected_TreeViewItem.Tag is WorkPlaneKomponente)
            {

                // The new instance is replaced in the next line by the node's own tag.
                WorkPlaneKomponente workplane = new WorkPlaneKomponente();
                workplane = selected_TreeViewItem.Tag as WorkPlaneKomponente;


                // The same callback the measuring-cycle manager receives.
                AktivierePassendeVisiWorkplane(workplane);

                // Rebuilt so that the menus reflect the current project when this workplane node
                // is right-clicked.
                ladeContextMenu_MessWerkzeug();

            }



            //neues TreeViewItem auswerten
            if (e.NewValue != null)
            {
                // The probe is matched only by name: each magazine probe whose name is contained
                // in the tool name is selected in turn, and there is no break. So the last match
                // in list order wins; for example, with probes "T1" and "T10" and the tool name
                // "Taster T10", "T10" ends up selected.
                TreeViewItem newItem = e.NewValue as TreeViewItem;

                // Only operations whose tool is a MessWerkzeug change the probe selection.
                if (newItem.Tag is Operation)
                {
                    //Operation mit einem Messwerkzeug (im Baum hängt sie unter ihrer Workplane)
                    if ((newItem.Tag as Operation).WerkzeugDerOP is MessWerkzeug)
                    {
                        // Goes through the whole magazine for each selection; an empty magazine
                        // changes nothing.
                        foreach (var taster in this.myTasterMagazin.TasterListe)
                        {
                            //Taster auswählen, dessen Name im Werkzeugnamen enthalten ist
                            if ((newItem.Tag as Operation).WerkzeugDerOP.WerkzeugName != null)
                            {
                                // A null tool name is skipped by the check above, so Contains is
                                // never called on null.
                                if ((newItem.Tag as Operation).WerkzeugDerOP.WerkzeugName.Contains(taster.TasterName))
                                {
                                    // Setting this index on the magazine changes the probe
                                    // selection and, through the binding, AktuellerTaster.
                                    this.myTasterMagazin.SelectedTasterIndexAlroRia = this.myTasterMagazin.TasterListe.IndexOf(taster);

                                }
                            }
                        }
                    }
                }
                //Falls ein Messwerkzeug ausgewählt ist, entsprechenden Taster im Magazin aktiv setzen
                else if (newItem.Tag is MessWerkzeug)
                {
                    // Same name matching as for operations; here the tool name is used directly
                    // without a null check.
                    foreach (var taster in this.myTasterMagazin.TasterListe)
                    {
                        //Taster auswählen, dessen Name im Werkzeugnamen enthalten ist
                        if ((newItem.Tag as MessWerkzeug).WerkzeugName.Contains(taster.TasterName))
                        {
                            // Here too, the last matching probe in the list wins.
                            this.myTasterMagazin.SelectedTasterIndexAlroRia = this.myTasterMagazin.TasterListe.IndexOf(taster);

                        }
                    }
                }
            }
            // Refreshes the editor only after the old text has been written back above, so the new
            // text cannot overwrite pending edits.
            this.updateScintilla();
            // The context menu is chosen last, after the editor has been refreshed for the new
            // node.
            this.InitializeContextMenuTreeNode();



        }

        /// <summary>
        /// Passes every probe selection to the project, so new measuring operations use it. The
        /// null check covers selection changes that happen before a project exists.
        /// </summary>
        private void CBbox_Messtaster_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            if (this.myProjekt != null)
            {
                // Passes the dependency property's value, not the combo box's selected item.
                this.myProjekt.setzeAktuellenTaster(this.AktuellerTaster as ITaster);
            }
        }

        #region Bring Item into view/Select item, mit rechtsklick

        //Prevent that the treeview window always shows the selceted operation on top
        private void OnRequestBringIntoView(object sender, RequestBringIntoViewEventArgs e)
        {
            // Marking the event handled stops WPF from scrolling the tree to the selected item.
            e.Handled = true;
        }

        /// <summary>
        /// Left empty; selecting a node is handled in TV_FräsProgramm_SelectedItemChanged.
        /// </summary>
        private void OnSelected(object sender, RoutedEventArgs e)
        {
        }

        /// <summary>
        /// Selects the right-clicked node and focuses the tree before the context menu opens. This
        /// makes SelectedItemChanged choose the menu that fits this node instead of the previously
        /// selected one.
        /// </summary>
        private void treeViewItem_PreviewMouseRightButtonDown(object sender, MouseButtonEventArgs e)
        {
            // Get the TreeViewItem associated with the sender (which should be a TreeViewItem)
            TreeViewItem treeViewItem = e.Source as TreeViewItem;
            // Setting IsSelected on an already selected node would change nothing, so the
            // assignment is skipped.
            if (!treeViewItem.IsSelected)
            {
                treeViewItem.IsSelected = true;
                // Focus goes to the tree, so the menu and keyboard handling act on the tree.
                this.TV_FräsProgramm.Focus();
            }
        }

        #endregion

        //Drag and drop feature, eingelesen werden kann eine existierende NC-Datei
        private void TV_FräsProgramm_Drop(object sender, DragEventArgs e)
        {
            // A FileDrop holds an array of full file paths; each one goes through the same load
            // routine as the open dialog.
            var files = (string[])e.Data.GetData(DataFormats.FileDrop);
            // Files are loaded one after another into the same project. Each successful load
            // updates the label and openFile, so the last successful file is the one shown.
            foreach (string file in files)
            {
                try
                {
                    // Each file may ask about discarding unsaved changes; after a successful load
                    // fileIsSaved is true, so the next file is not asked about again unless
                    // something changed in between.
                    if (this.leseFräsDateiEin(file))
                    {
                        this.tBl_OpenedFile.Text = file;
                        this.openFile = new FileInfo(file);
                    }
                }
                catch (Exception ex)
                {
                    // An error only skips this file; the remaining dropped files are still loaded.
                    MessageBox.Show("Beim Einlesen der Datei ist ein Fehler aufgetreten:\n" + ex.Message, "Fehlerbericht");
                }
            }
        }

        /// <summary>
        /// File drops are shown with the copy cursor; for other data types Effects is left
        /// unchanged.
        /// </summary>
        private void TV_FräsProgramm_DragEnter(object sender, DragEventArgs e)
        {
            if (e.Data.GetDataPresent(DataFormats.FileDrop))
            {
                e.Effects = DragDropEffects.Copy;
            }
        }

        /// <summary>
        /// Marks both the file and the current node as edited. updateScintilla clears isTextChanged
        /// again after filling the editor, so only edits made after a node is shown are written
        /// back on the next selection change.
        /// </summary>
        private void myScintilla_TextChanged(object sender, EventArgs e)
        {
            //falls im Scintilla Editor gecheckt wird fileis nicht mehr saved
            this.fileIsSaved = false;

            //Variable, die in SelectedItemChanged event geprüft wird,
            //wichtig damit nur die editierten sachen übergeben werden an den treeview
            this.isTextChanged = true;
        }
        #endregion

        //Digit-Button für numeric Input
        private void NumericInput_PreviewKeyDown(object sender, KeyEventArgs e)
        {
            // Lets digits, decimal point, comma, Backspace, Delete, Enter and Escape through;
            // marking any other key as handled stops it from reaching the input. Example: pressing
            // "a" is swallowed, while "," is allowed as a decimal separator.
            if (!KeyToCharConverter.numericCharKeys.Contains(e.Key) && e.Key != Key.Decimal && e.Key != Key.OemComma
                && e.Key != Key.Back && e.Key != Key.Delete && e.Key != Key.Return && e.Key != Key.Escape)
            {
                e.Handled = true;
            }
        }

        //Tastatur hook, wird deaktiviert sobald ein Input-Element den Fokus verliert,
        //wird nur benötigt für globale Keyboardeingaben in manch bestimmte Bereiche des Programms
        private void InputElement_GotKeyboardFocus(object sender, KeyboardFocusChangedEventArgs e)
        {
            // The hook is set whenever an input element that uses this handler gets keyboard
            // focus.
            this.myKeyHooker.SetKeyboardHook();
        }

        private void InputElement_LostKeyboardFocus(object sender, KeyboardFocusChangedEventArgs e)
        {
            // Released as soon as focus leaves, so global key handling does not outlast the input
            // element.
            this.myKeyHooker.ReleaseKeyboardHook();
        }

        /// <summary>
        /// Types each hooked key into the focused input by hand: the search box, or one of the two
        /// numeric boxes. If none of them has focus, the hook is released and nothing is typed.
        /// </summary>
        private void keyHooker_GlobalKeyUp(object sender, KeyEventArgs e)
        {
            
            // Exactly one of tBox and dnBox is set, depending on where the focus is.
            TextBox tBox = null;
            WPFGlobalResources.BetterDoubleUpDown dnBox = null;


            // The search box is checked first, then the approach distance, then the safety
            // distance.
            if (this.TBox_Search.IsKeyboardFocused || this.TBox_Search.IsKeyboardFocusWithin)
            {
                tBox = this.TBox_Search;
            }
            else if (this.DNUD_TasterAnfahrweg.IsKeyboardFocusWithin)
            {
                dnBox = this.DNUD_TasterAnfahrweg;
            }
            else if (this.DNUD_Sicherheitsabstand_ZRel.IsKeyboardFocusWithin)
            {
                dnBox = this.DNUD_Sicherheitsabstand_ZRel;
            }
            else
            {
                // Focus is outside the watched inputs, so the hook is no longer needed.
                this.myKeyHooker.ReleaseKeyboardHook();
                return;
            }
            Key key = e.Key;
            bool shiftKeyPressed = false;
            if (e.KeyboardDevice.IsKeyDown(Key.LeftShift) || e.KeyboardDevice.IsKeyDown(Key.RightShift))
                shiftKeyPressed = true;
            // Shift changes the produced character, for example a letter's case.
            string input = KeyToCharConverter.ConvertWPFKeyToChar(key, shiftKeyPressed);

            if (tBox != null)
            {
                // Sets the selection colour back to normal after a failed search turned it red.
                tBox.SelectionBrush = SystemColors.HighlightBrush;
                // The non-short-circuit & evaluates both comparisons; a selection is present when
                // SelectedText is neither null nor empty.
                if (tBox.SelectedText != null & tBox.SelectedText != string.Empty)
                {
                    // Replace removes every occurrence of the selected text in the box, not only
                    // the selected range.
                    tBox.Text = tBox.Text.Replace(tBox.SelectedText, "");
                }
                // Puts the caret back to 0 if it lies outside the current text, for example after
                // the text above got shorter.
                if (tBox.CaretIndex < 0 || tBox.CaretIndex > tBox.Text.Length)
                {
                    tBox.CaretIndex = 0;
                }
                // The caret position is saved because assigning Text moves the caret.
                int tmpCaretPos = tBox.CaretIndex;
                // The converted input is inserted at the caret.
                tBox.Text = tBox.Text.Insert(tBox.CaretIndex, input);
                // A changed search term starts the next search from the top.
                this.startSearchPos = 0;
                // The caret is placed one position after the old caret; for example, typing "5" at
                // caret 2 in "ab" gives "ab5" with the caret at 3.
                tBox.CaretIndex = tmpCaretPos + 1;

                // Layout is updated right away, so the new text is shown at once.
                tBox.UpdateLayout();
            }
            else if (dnBox != null)
            {
                // Same deletion of the selected text as for the search box, applied to the numeric
                // box's text.
                if (dnBox.SelectedText != null & dnBox.SelectedText != string.Empty)
                {
                    dnBox.Text = dnBox.Text.Replace(dnBox.SelectedText, "");
                }
                // Same caret clamping as above.
                if (dnBox.CaretIndex < 0 || dnBox.CaretIndex > dnBox.Text.Length)
                {
                    dnBox.CaretIndex = 0;
                }
                // The caret position is saved before the Text assignment moves it.
                int tmpCaretPos = dnBox.CaretIndex;
                dnBox.Text = dnBox.Text.Insert(dnBox.CaretIndex, input);
                // The caret moves one position past the insert point, as for the search box.
                dnBox.CaretIndex = tmpCaretPos + 1;

                dnBox.UpdateLayout();
            }
        }

        /// <summary>
        /// Return runs the search and gives focus back to the search box; Escape removes keyboard
        /// focus from the input.
        /// </summary>
        private void keyHooker_GlobalFunctionKeyUp(object sender, KeyEventArgs e)
        {
            if (e.Key == Key.Return)
            {
                // Return always starts a search, even if a numeric box had focus when it was
                // pressed.
                this.btn_Search_Click(sender, new RoutedEventArgs());
                this.TBox_Search.Focus();
            }
            else if (e.Key == Key.Escape)
            {
                // Clears keyboard focus, so the input's LostKeyboardFocus handler can release the
                // hook.
                Keyboard.ClearFocus();
            }
        }

        /// <summary>
        /// Switches the quick-selection icon and the picker setting in the measuring-cycle manager,
        /// but only after the control has loaded.
        /// </summary>
        private void CB_Schnellselektion_Checked(object sender, RoutedEventArgs e)
        {
            if (this.IsLoaded)
            {
                //Image Source also ändern
                //URI ist im aktuellen Projekt, codet wird in Bitmap umgerechnet und zurück gegeben
                BitmapImage uriSource = new BitmapImage(new Uri(@"pack://application:,,,/LandeVan;component/IMG/Schnellselektion_an.png", UriKind.Absolute));
                // The pack URI loads the image from the LandeVan assembly's resources.
                this.CB_Schnellsel_Image.Source = uriSource;
                // Turns quick selection on in the measuring-cycle manager.
                this.myProjekt.myMessZyklusVerwaltung.setPickerDF_Schnellselektion(true);
            }
        }

        /// <summary>
        /// Counterpart of CB_Schnellselektion_Checked: sets the "off" icon and turns quick
        /// selection off.
        /// </summary>
        private void CB_Schnellselektion_Unchecked(object sender, RoutedEventArgs e)
        {
            if (this.IsLoaded)
            {
                // Loads the "off" image from the same resource folder.
                BitmapImage uriSource = new BitmapImage(new Uri(@"pack://application:,,,/LandeVan;component/IMG/Schnellselektion_aus.png", UriKind.Absolute));
                this.CB_Schnellsel_Image.Source = uriSource;
                // Turns quick selection off in the measuring-cycle manager.
                this.myProjekt.myMessZyklusVerwaltung.setPickerDF_Schnellselektion(false);
            }
        }

        #region Methoden-Helfer

        /// <summary>
        /// Liest eine NC-Datei ein und fügt deren Operationen dem Projekt hinzu
        /// </summary>
        private bool leseFräsDateiEin(string file)
        {
            // With a project that has unsaved changes, the user has to confirm first; declining
            // returns false without reading the file.
            if (this.myProjekt != null)
            {
                if (!this.fileIsSaved)
                {
                    // The same prompt text as in btn_ResetToStandard_Click.
                    if (MessageBox.Show("Ungespeicherte Änderungen gehen verloren. Trotzdem fortfahren?"
                     , "Hinweis", MessageBoxButton.OKCancel, MessageBoxImage.Warning) != MessageBoxResult.OK)
                    {
                        // Declining returns false, so the caller keeps its label and openFile
                        // unchanged.
                        return false;
                    }
                }
            }
            // Parsing and adding happen in one try block; a parse error returns false before
            // anything is added to the project.
            try
            {
                // The parser reads the file at this path and returns its data as a
                // DatenAusNCProgramm.
                DatenAusNCProgramm myDatenAusNCProg = NC_Parser.parseNCCode(file);
                // The parsed operations are added to the existing project; the project is not
                // cleared first.
                this.myProjekt.AddOperationenAusNCCode(myDatenAusNCProg);
            }
            catch (Exception e)
            {
                // Errors are shown right here, so the caller's own catch only sees errors from the
                // steps after this block.
                System.Windows.Forms.MessageBox.Show(e.Message);
                return false;
            }
            // The menus are rebuilt because the loaded program may have changed the project's
            // control.
            this.ladeContextMenu_MessWerkzeug();
            // The tree is rebuilt by hand, then the file is marked as saved, because
            // updateTreeView clears that flag.
            this.updateTreeView(this.myProjekt, null);
            this.fileIsSaved = true;
            // True tells the caller to record the file as the opened file.
            return true;
        }
        /// <summary>
        /// Lädt in die Ressourcen des UserControl das Contextmenu Messwerkzeug neu, 
        /// wird benötigt wenn zwischen verschiedenen Steuerungen gewechselt wird.
        /// </summary>
        private void ladeContextMenu_MessWerkzeug()
        {
            //Contextmenü für Säule updaten
            ContextMenu cm_MessWkz = this.TV_FräsProgramm.Resources["MessWerkzeugContext"] as ContextMenu;
            // The workplane menu is cleared and then filled with the measuring-cycle items of the
            // current control.
            cm_MessWkz.Items.Clear();
            myProjekt.myMessZyklusVerwaltung.erzeugeContextMenuItems(cm_MessWkz);

            //Contextmenü für Operationen updaten
            ContextMenu cm_OP = this.TV_FräsProgramm.Resources["OperationContext"] as ContextMenu;
            // Items 2 and 3 of OperationContext are the add and insert submenus; both get the same
            // measuring-cycle items. Changing the item order in the XAML would send the items to
            // the wrong entries.
            MenuItem mi_op_add = cm_OP.Items.GetItemAt(2) as MenuItem;
            MenuItem mi_op_ins = cm_OP.Items.GetItemAt(3) as MenuItem;
            // Clearing first keeps repeated calls from adding the entries twice.
            mi_op_add.Items.Clear();
            mi_op_ins.Items.Clear();
            // The same items are created once for each submenu, since a WPF MenuItem can have only
            // one parent.
            myProjekt.myMessZyklusVerwaltung.erzeugeContextMenuItems(mi_op_add);
            myProjekt.myMessZyklusVerwaltung.erzeugeContextMenuItems(mi_op_ins);

            //Contextmenü für Messoperationen updaten
            ContextMenu cm_MOP = this.TV_FräsProgramm.Resources["MessOperationContext"] as ContextMenu;
            // In MessOperationContext the add and insert submenus sit at positions 4 and 5.
            MenuItem mi_mop_add = cm_MOP.Items.GetItemAt(4) as MenuItem;
            MenuItem mi_mop_ins = cm_MOP.Items.GetItemAt(5) as MenuItem;
            // Cleared for the same reason as the operation menus.
            mi_mop_add.Items.Clear();
            mi_mop_ins.Items.Clear();
            // Filled with the same measuring-cycle items as the operation menus.
            myProjekt.myMessZyklusVerwaltung.erzeugeContextMenuItems(mi_mop_add);
            myProjekt.myMessZyklusVerwaltung.erzeugeContextMenuItems(mi_mop_ins);

            //Contextmunü für Workplanes updaten
            cm_MessWkz.Items.Add(this.TV_FräsProgramm.Resources["MI_DeleteWorkplane"] as MenuItem);
        }


        /// <summary>
        /// Initialisiert die passenden Context Menus für die ausgewählten treeview nodes
        /// </summary>
        private void InitializeContextMenuTreeNode()
        {
            // Chooses the tree's context menu from the type of the selected node's Tag. For
            // operations it also highlights the probe solids, which
            // TV_FräsProgramm_SelectedItemChanged hides again when the selection moves on.
            TreeViewItem targetTV = this.TV_FräsProgramm.SelectedItem as TreeViewItem;

            //Falls nichts ausgewählt ist kein Context Menu zuweisen
            if (targetTV == null)
            {
                // Without a selection, right-clicking the tree opens no menu.
                this.TV_FräsProgramm.ContextMenu = null;
                return;
            }
            //abhängig vom Type des Komponente wird ein entsprechendes Contextmenu herausgesucht
            //Projektnullpunkt Context
            if (targetTV.Tag is Modell.ProjektNullPunkt)
            {
                // ProjektNullPunkt is checked before the other types.
                this.TV_FräsProgramm.ContextMenu = this.TV_FräsProgramm.Resources["ProjektNullPunktContext"]
                                                                        as System.Windows.Controls.ContextMenu;
                // Returns right away, so a ProjektNullPunkt tag never reaches the
                // WorkPlaneKomponente branch further down.
                return;
            }
            //Operation, Messoperation Context, Operation Context
            else if (targetTV.Tag is Operation)
            {
                //falls das Werkzeug der Operation ein Messwerkzeug ist Contextmenu für MessOp
                if ((targetTV.Tag as Operation).WerkzeugDerOP is MessWerkzeug)
                {
                    // Measuring operations get the menu whose add and insert submenus sit at
                    // positions 4 and 5.
                    this.TV_FräsProgramm.ContextMenu = this.TV_FräsProgramm.Resources["MessOperationContext"]
                                            as System.Windows.Controls.ContextMenu;
                    (targetTV.Tag as Operation).highlightTasterSolids();
                }
                //ansonsten Contextmenu für normale OP
                else
                {
                    // Both operation branches highlight the probe solids the same way.
                    this.TV_FräsProgramm.ContextMenu = this.TV_FräsProgramm.Resources["OperationContext"]
                                            as System.Windows.Controls.ContextMenu;
                    (targetTV.Tag as Operation).highlightTasterSolids();
                }
            }
            //Projektcontext
            else if (targetTV.Tag is Modell.Projekt)
            {
                // The project node gets its own menu.
                this.TV_FräsProgramm.ContextMenu = this.TV_FräsProgramm.Resources["ProjektContext"]
                                        as System.Windows.Controls.ContextMenu;
            }
            //Machinecontext
            else if (targetTV.Tag is Modell.Machine)
            {
                //Initialisierung MaschinenContextmenu wegen Checked-Control Menüpunkt 
                this.MaschinenKontextErzeugen();

                // The machine menu is rebuilt right before it is assigned, so the multi-axis check
                // mark and the checked control match the project.
                this.TV_FräsProgramm.ContextMenu = this.TV_FräsProgramm.Resources["MaschinenContext"]
                                        as System.Windows.Controls.ContextMenu;

            }
            //Workplane Context
            else if (targetTV.Tag is WorkPlaneKomponente)
            {
                // Workplanes share the MessWerkzeugContext menu, which
                // ladeContextMenu_MessWerkzeug fills with measuring cycles plus the delete entry.
                this.TV_FräsProgramm.ContextMenu = this.TV_FräsProgramm.Resources["MessWerkzeugContext"]
                                                        as System.Windows.Controls.ContextMenu;
            }
        }

        /// <summary>
        /// Erzeugt neue Context Menu Items für die Machine
        /// </summary>
        private void MaschinenKontextErzeugen()
        {
            // The current control is read once to set the check mark in the loop below.
            Modell.PPS steuerung = this.myProjekt.MachineCurrentControl;

            //Clear Items
            ContextMenu cm = this.TV_FräsProgramm.Resources["MaschinenContext"]
                                        as System.Windows.Controls.ContextMenu;
            // The menu is rebuilt from scratch each time, so old items and their handlers are
            // discarded.
            cm.Items.Clear();
            // StaysOpen keeps the menu open instead of closing it on its own.
            cm.StaysOpen = true;


            // The check mark is set before the handlers are attached, so building the menu does
            // not itself call MachineSetMultiAxis.
            var mi_Multi = new MenuItem();
            mi_Multi.Header = "MultiAxis";
            mi_Multi.IsCheckable = true;
            if (this.myProjekt.MachineIsMultiAxsis)
            {
                mi_Multi.IsChecked = true;
            }
            // The same handler serves checking and unchecking; it reads IsChecked to know the new
            // state.
            mi_Multi.Checked += this.MI_Multiaxis_Checked;
            mi_Multi.Unchecked += this.MI_Multiaxis_Checked;
            cm.Items.Add(mi_Multi);
            // A separator divides the multi-axis switch from the list of controls.
            var mi_Seperator = new Separator();
            cm.Items.Add(mi_Seperator);
            foreach (string steuerung_der_aufzählung in Enum.GetNames(typeof(PPS)))
            {
                // One entry per PPS value except Alle; the current control is shown checked.
                PPS neuePPS = (PPS)Enum.Parse(typeof(PPS), steuerung_der_aufzählung);
                //PPS.Alle ist keine wählbare Steuerung
                if (neuePPS == PPS.Alle) continue;

                //Contextmenü für Baugruppe erzeugen
                var mi = new MenuItem();
                // The header is the plain enum name, which SteuerungWechseln_Click compares
                // against the PPS names.
                mi.Header = steuerung_der_aufzählung;
                // Clicking an entry switches the control through SteuerungWechseln_Click.
                mi.Click += this.SteuerungWechseln_Click;

                //Machine kommponente liefert  default control, eine menuitem header ist dann checked
                if (steuerung == neuePPS)
                {
                    // Checked only for display; the entry is not checkable, so clicking it does
                    // not toggle the mark.
                    mi.IsChecked = true;
                }
                cm.Items.Add(mi);

            }



        }
        #region getNC-Code für Textbox
        /// <summary>
        /// Gibt für das node (einer Operation) den passenden NC_Code zurück
        /// </summary>
        /// <param name="node"></param>
        private static string getNC_Code_Operation(TreeViewItem node)
        {
            //für den von der Maschine entsprechenden Control
            Modell.Machine tmpMachine = new Modell.Machine();
            // The control type comes from a new Machine instance, not from the project.
            Modell.PPS controlTyp = tmpMachine.CurrentControl;
            // Lines are joined with "\n", the separator that TV_FräsProgramm_SelectedItemChanged
            // splits on when writing edits back.
            string newLine = "\n";

            // For a control other than the three handled below, the result stays "".
            var text = "";

            //falls aktuell die Steuerung auf Heidenhain eingestellt ist
            if (controlTyp == Modell.PPS.Heidenhain)
            {
                // Zeilen für Heidenhain neu nummerieren
                text = String.Join(newLine, ReNumber.reNumber(((INCKomponent)node.Tag).AlleZeilen(), 1, 2));

            }
            //falls aktuel Steuerung Sinumerik oder MillPlus gewählt ist
            if (controlTyp == Modell.PPS.Sinumerik || controlTyp == Modell.PPS.MillPlus)
            {
                // Sinumerik and MillPlus use the same call as Heidenhain plus an extra "N"
                // argument.
                text = String.Join(newLine, ReNumber.reNumber(((INCKomponent)node.Tag).AlleZeilen(), 1, 2, "N"));
            }
            return text;
        }
        /// <summary>
        /// Gibt den gesamten NC-Code aktuelle für das gesamte Projekt zurück
        /// </summary>
        private string getFullNC_Code_Projekt()
        {
            //Programmcode vom Projekt holen
            Modell.Machine tmpMachine = new Modell.Machine();
            // As in getNC_Code_Operation, the control type comes from a new Machine instance.
            Modell.PPS controlTyp = tmpMachine.CurrentControl;

            // Only the Heidenhain or the Sinumerik/MillPlus branch below assigns this array.
            string[] renumberedProg = null;
            string newLine = "\n";
            //für heidenhain
            if (controlTyp == Modell.PPS.Heidenhain)
            {
                // createCompleteNC_Code builds the whole program; the renumbered lines are what
                // both the read-only project view and the saved file contain.
                renumberedProg = ReNumber.reNumber(this.myProjekt.createCompleteNC_Code(), 1, 2);
            }
            //für Sinumerik und MillPlus
            if (controlTyp == Modell.PPS.Sinumerik || controlTyp == Modell.PPS.MillPlus)
            {
                // Same as the Heidenhain call plus the extra "N" argument.
                renumberedProg = ReNumber.reNumber(this.myProjekt.createCompleteNC_Code(), 1, 2, "N");
            }

            // Joined with "\n", as in getNC_Code_Operation.
            var output = String.Join(newLine, renumberedProg);
            return output;
        }

        /// <summary>
        /// Fetches the current VISI workplanes, finds the one that matches the model workplane, and
        /// activates it. If nothing matches, findePassendeWorkplane returns an absolute workplane,
        /// so some workplane is always activated.
        /// </summary>
        private void AktivierePassendeVisiWorkplane(WorkPlaneKomponente myWpl)
        {
            var allePlanes = this.GetWorkplanes();

            var passendeWpl = this.findePassendeWorkplane(allePlanes, myWpl);
            passendeWpl.Activate();
        }

        private List<VISIWorkPlane> GetWorkplanes()
        {
            List<VISIWorkPlane> returnList = new List<VISIWorkPlane>();
            // GetOrigins fills this list with the database keys of all workplanes.
            VISIList planesList = new VISIList();

            // Hole die Liste der WorkPlane Keys aus VISI
            VISICam visiCam = new VISICam();
            visiCam.GetOrigins(out planesList);

            // The VISI list is read with 1-based indexes from 1 to Count inclusive.
            for (int i = 1; i <= planesList.Count; i++)
            {
                // Erzeuge WorkPlane-Objekt
                int listenElement = (int)planesList.Item(i);
                // A new VISIWorkPlane per key; UpdateData loads its data, such as name, axes and
                // origin, for that key.
                VISIWorkPlane wpl = new VISIWorkPlane();
                wpl.DBKey = listenElement;
                wpl.UpdateData();

                returnList.Add(wpl);
            }
            // Workplanes without a name get one here, and the list order changes so that named
            // workplanes come first.
            returnList = this.CheckAndCorrectWorplaneNames(returnList);

            return returnList;
        }
        
        /// <summary>
        /// Example with equal counts: named "A", "B" and two unnamed become "A (gesp)" and "B
        /// (gesp)", matched by position. Example with unequal counts: one named and two unnamed
        /// gives "Workplane(gesp)-1" and "Workplane(gesp)-2". The objects are renamed in place and
        /// then returned named first, unnamed second.
        /// </summary>
        private List<VISIWorkPlane> CheckAndCorrectWorplaneNames(List<VISIWorkPlane> WkplListe)
        {
            //Workplanes ohne Namen erhalten einen Namen: bei gleicher Anzahl den Namen der
            //entsprechenden benannten Workplane mit dem Zusatz " (gesp)", sonst eine fortlaufende Nummer.
            //Die benannten Workplanes stehen in der Rückgabe zuerst.

            List<VISIWorkPlane> returnList = new List<VISIWorkPlane>();

            // A workplane counts as unnamed only when its Name is null; an empty string counts as
            // a name.
            var wpl_mit_errorsName = WkplListe.FindAll(x => x.Name == null);
            var wpl_mit_correctName = WkplListe.FindAll(x => x.Name != null);


            // With equal counts, unnamed workplane i takes the name of named workplane i.
            if (wpl_mit_errorsName.Count == wpl_mit_correctName.Count)
            {
                int i = 0;
                foreach (var item in wpl_mit_errorsName)
                {
                    // The i-th unnamed workplane takes the i-th named one's name with " (gesp)"
                    // added.
                    wpl_mit_errorsName[i].Name = wpl_mit_correctName[i].Name + " (gesp)";
                    i++;
                }

                // Named workplanes first, then the newly named ones.
                returnList.AddRange(wpl_mit_correctName);
                returnList.AddRange(wpl_mit_errorsName);
            }
            else
            {
                // With unequal counts, numbering starts at 1.
                int i = 0;
                foreach (var item in wpl_mit_errorsName)
                {
                    // The number is i + 1, so the first unnamed workplane gets "-1".
                    wpl_mit_errorsName[i].Name = "Workplane(gesp)-" + (i + 1).ToString();
                    i++;
                }
                // The same named-first order as in the other branch.
                returnList.AddRange(wpl_mit_correctName);
                returnList.AddRange(wpl_mit_errorsName);
            }

            return returnList;
        }

        /// <summary>
        /// Goes through the VISI workplanes in list order and returns the first one whose axes and
        /// origin equal the model workplane. A ProjektNullPunkt is compared as it is; any other
        /// workplane is first transformed by the project zero point's matrix.
        /// </summary>
        private VISIWorkPlane findePassendeWorkplane(List<VISIWorkPlane> alleWorkplanes, WorkPlaneKomponente myWpl)
        {
            WorkPlaneKomponente suchWorkplane;

            // The project zero point is compared without transformation.
            if (myWpl is ProjektNullPunkt)
            {
                suchWorkplane = myWpl;
            }
            else
            {
                // Other workplanes are moved out of project-zero coordinates with
                // MatrixAbfrageMeineKoordinatenInAbsolut before the comparison; the model
                // workplane itself is not changed.
                var moveVisi2Machine = this.myProjekt.ProjektNullpunkt.MatrixAbfrageMeineKoordinatenInAbsolut;
                suchWorkplane = myWpl.CloneAndTransform(moveVisi2Machine);
            }


            // Named workplanes come first in the list from GetWorkplanes, so among equal matches a
            // named one wins over a renamed "(gesp)" one.
            foreach (var item in alleWorkplanes)
            {
                if (this.VisiWorkplaneEqualsModellWorkplane(item, suchWorkplane))
                {
                    return item;
                }
            }
            //falls nichts passendes gefunden wurde, Abbruch mit der einstellung, dass wir uns im absoluten system befinden
            var absWpl = new VISIWorkPlane();
            // SetAbsolute makes this new object the absolute system, which
            // AktivierePassendeVisiWorkplane then activates.
            absWpl.SetAbsolute();
            return absWpl;
        }

        /// <summary>
        /// Compares the direction components of the X and Z axes, then the origin, each with the
        /// tolerance argument 3, and returns false at the first difference. The VISI origin is
        /// multiplied by 1000 before the comparison, so a VISI origin X of 0.05 is compared against
        /// a model xor of 50.
        /// </summary>
        private bool VisiWorkplaneEqualsModellWorkplane(VISIWorkPlane item, WorkPlaneKomponente myWpl)
        {
            //eigentlich 0.01 als Toleranz ?! aber dann bekommt man buggy workplanes, seltsamerweise ist der Ursprung shcon auf 2 Stellen gerundet, X,Y nicht.  
            if (!item.XAxis.CX.sindDoubleGleichMitToleranz(myWpl.xcx, 3)) { return false; }
            // The Y component of the X axis.
            if (!item.XAxis.CY.sindDoubleGleichMitToleranz(myWpl.xcy, 3)) { return false; }
            // The Z component of the X axis.
            if (!item.XAxis.CZ.sindDoubleGleichMitToleranz(myWpl.xcz, 3)) { return false; }
            // The Z axis components follow; the Y axis is not compared.
            if (!item.ZAxis.CX.sindDoubleGleichMitToleranz(myWpl.zcx, 3)) { return false; }
            // The Y component of the Z axis.
            if (!item.ZAxis.CY.sindDoubleGleichMitToleranz(myWpl.zcy, 3)) { return false; }
            // The Z component of the Z axis.
            if (!item.ZAxis.CZ.sindDoubleGleichMitToleranz(myWpl.zcz, 3)) { return false; }
            // Origin check: the VISI origin value is multiplied by 1000 to match the model's
            // units.
            if ((!(item.Origin.X * 1000).sindDoubleGleichMitToleranz(myWpl.xor, 3))) { return false; }
            // Origin Y, scaled by 1000 like X.
            if ((!(item.Origin.Y * 1000).sindDoubleGleichMitToleranz(myWpl.yor, 3))) { return false; }
            // Origin Z, scaled by 1000 like X.
            if ((!(item.Origin.Z * 1000).sindDoubleGleichMitToleranz(myWpl.zor, 3))) { return false; }

            // All nine values agree within the tolerance.
            return true;
        }

        /// <summary>
        /// The menu item shows the workplane's name and carries the workplane in Tag, where the
        /// click handlers read it back.
        /// </summary>
        private MenuItem getMenuItemFromVisiWorkplane(VISIWorkPlane wpl)
        {
            // Not checkable, so clicking only raises Click.
            var newMenuItem = new MenuItem()
            {
                Header = wpl.Name,
                Tag = wpl,
                IsCheckable = false
            };

            return newMenuItem;
        }

        /// <summary>
        /// Builds a menu with "Absolut" first, followed by all VISI workplanes in GetWorkplanes
        /// order (named first). All items share the handler passed in, which decides what a click
        /// does.
        /// </summary>
        private ContextMenu getContextMenuForWorkplanes(RoutedEventHandler myMethod)
        {
            //Workplanes aus VISI holen
            List<VISIWorkPlane> allWorkplanes = this.GetWorkplanes();

            // A new menu on every call, so no old items or handlers are carried over.
            ContextMenu myContextMenu = new ContextMenu();
            //absolutes KS wird extra behandelt, kann ausgewählt werden
            var absMenuItem = new MenuItem()
            {
                Header = "Absolut",
                Tag = null,
                IsCheckable = false,
            };
            // The "Absolut" item has a null Tag; the handlers recognise it by its header text.
            absMenuItem.Click += myMethod;
            // Added first, so "Absolut" is always the top entry.
            myContextMenu.Items.Add(absMenuItem);

            //alle anderen werden als kontextmenüs zurückgegeben
            foreach (var item in allWorkplanes)
            {
                // Each VISI workplane gets its own item whose Tag holds the workplane.
                var mi = this.getMenuItemFromVisiWorkplane(item);
                // Every item is wired to the same handler.
                mi.Click += myMethod;
                myContextMenu.Items.Add(mi);
            }
            // The caller sets the placement target and opens the menu.
            return myContextMenu;
        }

        #endregion
        #endregion

    }
}
