/*
 * Shows a save dialog listing the export formats allowed by three feature flags, stores the chosen
 * filter index in the configuration, and dispatches the measuring project to the writer for that
 * format. Each writer takes the chosen path, derives sibling file names from it with ChangeSuffix,
 * runs one or more MessenPP.IPP exporters, and returns a FileInfo for every path it produced, so
 * the caller gets the full set of outputs. Several writers first fill static data holders
 * (HexagonDaten, ZKDaten, CalypsoDaten) from the project's solid body and from configuration, and
 * then show dialogs and call the exporter. Those values must be set before the dialogs and
 * exporters run. Validation failures and user cancellations are thrown as exceptions, which pass
 * up through ExportKomplettFrei to its caller. Optional extra outputs such as STEP copies,
 * screenshots and the project file are controlled by global configuration flags.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using VISICAD;

namespace vCheckTabProjekt
{
    /// <summary>
    /// Static entry point for free export; all state beyond the shared save dialog lives in the
    /// global configuration classes and the static export data holders.
    /// </summary>
    public static class vCheckExportManager
    {
        /// <summary>
        /// One dialog instance is reused for every call, so any property not set again below keeps
        /// its value from the previous export.
        /// </summary>
        private static System.Windows.Forms.SaveFileDialog currentSaveDialog = new System.Windows.Forms.SaveFileDialog();

        /// <summary>
        /// Returns the files written for the format the user picked, or an empty list if the dialog
        /// is not confirmed with OK. The three flags only decide which formats
        /// getCompleteFilterString offers; the order of formatListe must match the filter entries,
        /// because the selected filter index is used to index that list.
        /// </summary>
        public static List<System.IO.FileInfo> ExportKomplettFrei(bool hatVCheck_I, bool hatVCheck_II, bool hatVCheck_III, DatenModell.MessProjekt MessP)
        {
            List<Formate.Formattyp> formatListe = new List<Formate.Formattyp>();
            List<System.IO.FileInfo> neueFiles = new List<System.IO.FileInfo>();

            // The last storage path serves twice: its directory becomes the dialog's start folder,
            // and its bare file name is the core of the suggested export name.
            string lastSpeicherungsPfad = DatenModell.globalConfigSystem.Speicherort;
            int lastSaveIndex = DatenModell.globalConfigSystem.SpeicherIndex;
            // A negative stored index is clamped to 0 before it is given to the dialog's
            // FilterIndex.
            if (lastSaveIndex < 0)
                lastSaveIndex = 0;

            // Fills formatListe through the ref parameter in the same order as the entries in the
            // returned filter string; the index lookup after the dialog depends on that shared
            // order.
            string formatFilter = Formate.FormatFilter.getCompleteFilterString(hatVCheck_I, hatVCheck_II, hatVCheck_III, ref formatListe);

            //Initialvorgabe für den Pfad
            if (lastSpeicherungsPfad != string.Empty)
                currentSaveDialog.InitialDirectory = System.IO.Path.GetDirectoryName(lastSpeicherungsPfad);


            // If building the suggested name throws, for example when the prefix or postfix is
            // null and Trim fails, the exception is swallowed and the dialog keeps whatever
            // FileName it held before. With prefix "PP_", last path "Teil.vcp" and postfix "_A",
            // the suggestion is "PP_Teil_A".
            try    //evtl. leer
            {
                currentSaveDialog.FileName = DatenModell.globalConfigSystem.PP_Export_NamingPrefix.Trim() +
                                             System.IO.Path.GetFileNameWithoutExtension(lastSpeicherungsPfad) +
                                             DatenModell.globalConfigSystem.PP_Export_NamingPostfix.Trim();
            }
            catch
            { }
            // The filter and index are set after the name so that the dialog opens with the
            // remembered format selected.
            currentSaveDialog.Filter = formatFilter;
            currentSaveDialog.FilterIndex = lastSaveIndex;
            // RestoreDirectory puts the process working directory back after the dialog closes,
            // and AddExtension appends the selected filter's extension when the user types a name
            // without one.
            currentSaveDialog.RestoreDirectory = true;
            currentSaveDialog.AddExtension = true;

            // Cancelling leaves the configuration untouched and falls through to return the still
            // empty list.
            if (currentSaveDialog.ShowDialog() == System.Windows.Forms.DialogResult.OK)
            {
                // SaveFileDialog.FilterIndex is 1-based, so the value read here is one higher than
                // the position of the format in formatListe.
                int gewaehlterFormatIndex = currentSaveDialog.FilterIndex;
                DatenModell.globalConfigSystem.SpeicherIndex = gewaehlterFormatIndex;
                // The chosen index is persisted right away, before the export runs, so it is
                // remembered even if the export then throws.
                DatenModell.ConfigReaderWriterVCheck.writeConfig(typeof(DatenModell.globalConfigSystem));

                Formate.Formattyp[] formatArray = formatListe.ToArray();
                string gewaehlterPfad = currentSaveDialog.FileName;

                // Subtracts 1 to turn the 1-based filter index into a 0-based array position;
                // choosing the third filter entry selects formatArray[2].
                neueFiles = speichereInFormat(formatArray[gewaehlterFormatIndex - 1], gewaehlterPfad, MessP);
                return neueFiles;
            }

            // Reached only when the dialog was not confirmed with OK.
            return neueFiles;
        }

        /// <summary>
        /// Maps a format value to its writer and collects the files that writer reports. An
        /// unmatched format returns an empty list and skips the automatic project export below.
        /// </summary>
        private static List<System.IO.FileInfo> speichereInFormat(Formate.Formattyp format, string fullFileNameWithExtension, DatenModell.MessProjekt MessP)
        {
            List<System.IO.FileInfo> neueFiles = new List<System.IO.FileInfo>();

            // The project export format returns directly from its branch. This keeps the automatic
            // project export after the chain from writing the same .nmp file a second time.
            if (format == Formate.Formattyp.HeidenHain530)
                neueFiles.AddRange(speichereHeidehain530(fullFileNameWithExtension, MessP));
            else if (format == Formate.Formattyp.HeidenHain530Zyklus3)
                neueFiles.AddRange(speichereHeidehain530Zyklus3(fullFileNameWithExtension, MessP));
            else if (format == Formate.Formattyp.HeidenHain640)
                neueFiles.AddRange(speichereHeidehain640(fullFileNameWithExtension, MessP));
            else if (format == Formate.Formattyp.HeidenHain640CYC444)
                neueFiles.AddRange(speichereHeidehain640C444(fullFileNameWithExtension, MessP));
            else if (format == Formate.Formattyp.VisiIges)
                neueFiles.AddRange(speichereIGES(fullFileNameWithExtension, MessP));
            else if (format == Formate.Formattyp.VisiStep)
                neueFiles.AddRange(speichereSTEP(fullFileNameWithExtension, MessP));
            else if (format == Formate.Formattyp.VisiSat)
                neueFiles.AddRange(speichereSAT(fullFileNameWithExtension, MessP));
            else if (format == Formate.Formattyp.Calypso)
                neueFiles.AddRange(speichereCalypso_alt(fullFileNameWithExtension, MessP));
            else if (format == Formate.Formattyp.Calypso2019)
                neueFiles.AddRange(speichereCalypso2019(fullFileNameWithExtension, MessP));
            else if (format == Formate.Formattyp.RoedersUSOFT)
                neueFiles.AddRange(speichereRoedersUsoftProjekt(fullFileNameWithExtension, MessP));
            else if (format == Formate.Formattyp.RoedersText)
                neueFiles.AddRange(speichereRoedersText(fullFileNameWithExtension, MessP));
            else if (format == Formate.Formattyp.RoedersNCTyp4)
                neueFiles.AddRange(speichereRoedersNCTyp4(fullFileNameWithExtension, MessP));
            else if (format == Formate.Formattyp.RoedersNCTyp2)
                neueFiles.AddRange(speichereRoedersNCTyp2(fullFileNameWithExtension, MessP));
            else if (format == Formate.Formattyp.RoedersCALYPSO)
                neueFiles.AddRange(speichereRoedersCalypsoProjekt(fullFileNameWithExtension, MessP));
            else if (format == Formate.Formattyp.Csv)
                neueFiles.AddRange(speichereCSV(fullFileNameWithExtension, MessP));
            else if (format == Formate.Formattyp.Erowa)
                neueFiles.AddRange(speichereErowa(fullFileNameWithExtension, MessP));
            else if (format == Formate.Formattyp.Andronic)
                neueFiles.AddRange(speichereAndronic(fullFileNameWithExtension, MessP));
            else if (format == Formate.Formattyp.AndronicEDM)
                neueFiles.AddRange(speichereAndronicEDM(fullFileNameWithExtension, MessP));
            else if (format == Formate.Formattyp.AndronicSplit)
                neueFiles.AddRange(speichereAndronicSplit(fullFileNameWithExtension, MessP));
            else if (format == Formate.Formattyp.Makino)
                neueFiles.AddRange(speichereMakino(fullFileNameWithExtension, MessP));
            else if (format == Formate.Formattyp.Hexagon)
                neueFiles.AddRange(speichereHexagon(fullFileNameWithExtension, MessP));
            else if (format == Formate.Formattyp.HexagonPreset)
                neueFiles.AddRange(speichereHexagonPreset(fullFileNameWithExtension, MessP));
            else if (format == Formate.Formattyp.Wenzel)
                neueFiles.AddRange(speichereWenzel(fullFileNameWithExtension, MessP));
            else if (format == Formate.Formattyp.WenzelDmis)
                neueFiles.AddRange(speichereWenzelDmis(fullFileNameWithExtension, MessP));
            else if (format == Formate.Formattyp.Mitutoyo)
                neueFiles.AddRange(speichereMitutoyo(fullFileNameWithExtension, MessP));
            else if (format == Formate.Formattyp.Zimmer_Welrelin)
                neueFiles.AddRange(speichereZimmer_Welrelin(fullFileNameWithExtension, MessP));
            else if (format == Formate.Formattyp.Zimmer_Welrelin_Preset)
                neueFiles.AddRange(speichereZKPreset(fullFileNameWithExtension, MessP));
            else if (format == Formate.Formattyp.Quindos)
                neueFiles.AddRange(speichereQuindos(fullFileNameWithExtension, MessP));
            else if (format == Formate.Formattyp.HHMatrixGenerator530)
                neueFiles.AddRange(speichereHHMatrixGenerator530(fullFileNameWithExtension, MessP));
            else if (format == Formate.Formattyp.HHMatrixGenerator640)
                neueFiles.AddRange(speichereHHMatrixGenerator640(fullFileNameWithExtension, MessP));
            else if (format == Formate.Formattyp.HeidenHainKalibrierKugel530)
                neueFiles.AddRange(speichereHeidenHainKalibrierKugel530(fullFileNameWithExtension, MessP));
            else if (format == Formate.Formattyp.HeidenHainKalibrierKugel640)
                neueFiles.AddRange(speichereHeidenHainKalibrierKugel640(fullFileNameWithExtension, MessP));
            else if (format == Formate.Formattyp.HeidenHainMatrixPP530)
                neueFiles.AddRange(speichereHeidenHainMatrixPP530(fullFileNameWithExtension, MessP));
            else if (format == Formate.Formattyp.HeidenHainMatrixPP640)
                neueFiles.AddRange(speichereHeidenHainMatrixPP640(fullFileNameWithExtension, MessP));
            else if (format == Formate.Formattyp.Sinumeric)
                neueFiles.AddRange(speichereSinumericPP(fullFileNameWithExtension, MessP));
            else if (format == Formate.Formattyp.SinumericMatrixGenerator)
                neueFiles.AddRange(speichereSinumericMatrixGenerator(fullFileNameWithExtension, MessP));
            else if (format == Formate.Formattyp.MessProjektExport)
                return speichereMessProjektNMP(fullFileNameWithExtension, MessP);
            else
                return new List<System.IO.FileInfo>();

            // With automatic project export enabled, every format matched in the chain except the
            // project export itself also serializes the measuring project beside the main output
            // and appends that file to the list.
            if (DatenModell.globalConfigSystem.MessprojektAutomatischExportieren)
                neueFiles.AddRange(speichereMessProjektNMP(fullFileNameWithExtension, MessP));

            return neueFiles;
        }

        /// <summary>
        /// Writes the measuring project itself and returns the .nmp file entry. If the project
        /// carries a calculated undersize, the user is asked first, and cancelling writes nothing
        /// and returns an empty list.
        /// </summary>
        private static List<System.IO.FileInfo> speichereMessProjektNMP(string fullFileNameWithExtension, DatenModell.MessProjekt MessP)
        {
            // A zero undersize skips the prompt and serializes the project unchanged.
            if (MessP.Berechnetes_Untermaß != 0)
            {
                if (System.Windows.Forms.MessageBox.Show("Beim MessProjektExport ist keine Untermaß-Berechnung möglich, der Export wird ohne Untermaß durchgeführt!",
                    "Hinweis", System.Windows.Forms.MessageBoxButtons.OKCancel, System.Windows.Forms.MessageBoxIcon.Information) == System.Windows.Forms.DialogResult.OK)
                {
                    // Passes the negated undersize to passeUntermassAn, so a project with
                    // Berechnetes_Untermaß 0.2 is serialized after an adjustment of -0.2, as the
                    // message to the user announces.
                    DatenModell.Utility.MessProjektSerialisierer.Serialize(DatenModell.Utility.UntermassCalculator_MessProjekt.passeUntermassAn(MessP, -1 * MessP.Berechnetes_Untermaß), fullFileNameWithExtension);
                    // The serializer receives the full chosen name, while the returned entry uses
                    // the same name with the .nmp suffix.
                    return new List<System.IO.FileInfo>() { new System.IO.FileInfo(DatenModell.Utility.StringHelper.ChangeSuffix(fullFileNameWithExtension, ".nmp")) };
                }
                else
                    return new List<System.IO.FileInfo>();
            }
            else
            {
                // Returns the same .nmp-suffixed entry as the undersize branch, so callers see one
                // file in both cases.
                DatenModell.Utility.MessProjektSerialisierer.Serialize(MessP, fullFileNameWithExtension);
                return new List<System.IO.FileInfo>() { new System.IO.FileInfo(DatenModell.Utility.StringHelper.ChangeSuffix(fullFileNameWithExtension, ".nmp")) };
            }
        }

        /// <summary>
        /// Requires measuring points; the ArgumentException passes up to the caller of
        /// ExportKomplettFrei.
        /// </summary>
        private static List<System.IO.FileInfo> speichereSinumericPP(string fullFileNameWithExtension, DatenModell.MessProjekt MessP)
        {
            if (!MessP.HatMesspunkte)
                throw new ArgumentException("Es müssen zuvor Messpunkte gesetzt sein.");

            List<System.IO.FileInfo> neueFiles = new List<System.IO.FileInfo>();
            MessenPP.IPP exportPP = new MessenPP.SinumericPP();
            // The entry is added before the export runs, but because an exception from export
            // leaves the method, the list only reaches the caller if export returns normally.
            neueFiles.Add(new System.IO.FileInfo(fullFileNameWithExtension));
            exportPP.export(fullFileNameWithExtension, MessP);

            return neueFiles;
        }

        /// <summary>
        /// Unlike the other measuring-program writers, this one does not check for measuring points
        /// before exporting to the chosen name.
        /// </summary>
        private static List<System.IO.FileInfo> speichereSinumericMatrixGenerator(string fullFileNameWithExtension, DatenModell.MessProjekt MessP)
        {
            List<System.IO.FileInfo> neueFiles = new List<System.IO.FileInfo>();
            MessenPP.IPP exportPP = new MessenPP.SinumericMatrixGenerator();
            neueFiles.Add(new System.IO.FileInfo(fullFileNameWithExtension));
            exportPP.export(fullFileNameWithExtension, MessP);

            return neueFiles;
        }

        /// <summary>
        /// Writes a program file with a fixed .dmi suffix, plus any CAD models enabled in the
        /// configuration.
        /// </summary>
        private static List<System.IO.FileInfo> speichereWenzelDmis(string filename, DatenModell.MessProjekt MessP)
        {
            if (!MessP.HatMesspunkte)
                throw new ArgumentException("Es müssen zuvor Messpunkte gesetzt sein.");

            List<System.IO.FileInfo> neueFiles = new List<System.IO.FileInfo>();
            // The fixed .dmi suffix here differs from speichereWenzel, which takes its program
            // suffix from the configuration.
            string fullFilenameWenzelCenter = DatenModell.Utility.StringHelper.ChangeSuffix(filename, ".dmi");
            MessenPP.IPP exportPP = new MessenPP.Wenzel_Messen_Dmis();
            // The three CAD flags are checked independently, so one, two or all three models can
            // be written next to the program. The CAD files come before the program file in the
            // returned list.
            if (DatenModell.globalConfigWenzel.CADModelSchreibenIGES)
            {
                string cadFilename = DatenModell.Utility.StringHelper.ChangeSuffix(filename, ".igs");
                speichereIGES(cadFilename, MessP);
                neueFiles.Add(new System.IO.FileInfo(cadFilename));
            }
            if (DatenModell.globalConfigWenzel.CADModelSchreibenStep)
            {
                string cadFilename = DatenModell.Utility.StringHelper.ChangeSuffix(filename, ".stp");
                speichereSTEP(cadFilename, MessP);
                neueFiles.Add(new System.IO.FileInfo(cadFilename));
            }
            if (DatenModell.globalConfigWenzel.CADModelSchreibenSat)
            {
                string cadFilename = DatenModell.Utility.StringHelper.ChangeSuffix(filename, ".sat");
                speichereSAT(cadFilename, MessP);
                neueFiles.Add(new System.IO.FileInfo(cadFilename));
            }
            // The program is exported after the CAD files exist, and it is listed last.
            exportPP.export(fullFilenameWenzelCenter, MessP);
            neueFiles.Add(new System.IO.FileInfo(fullFilenameWenzelCenter));
            return neueFiles;
        }

        /// <summary>
        /// Writes only the generator file at the chosen name; there is no measuring-point check and
        /// there are no optional extras.
        /// </summary>
        private static List<System.IO.FileInfo> speichereHHMatrixGenerator530(string filename, DatenModell.MessProjekt MessP)
        {
            MessenPP.IPP exportPP = new MessenPP.HeidenHainMatrixGenerator530();
            exportPP.export(filename, MessP);

            return new List<System.IO.FileInfo>() { new System.IO.FileInfo(filename) };
        }

        private static List<System.IO.FileInfo> speichereHHMatrixGenerator640(string filename, DatenModell.MessProjekt MessP)
        {
            MessenPP.IPP exportPP = new MessenPP.HeidenHainMatrixGenerator640();
            exportPP.export(filename, MessP);

            return new List<System.IO.FileInfo>() { new System.IO.FileInfo(filename) };
        }

        /// <summary>
        /// Exports the calibration program and, if the shared STEP flag is set, a STEP model
        /// derived from the same name.
        /// </summary>
        private static List<System.IO.FileInfo> speichereHeidenHainKalibrierKugel530(string filename, DatenModell.MessProjekt MessP)
        {
            var neueFiles = new List<System.IO.FileInfo>();

            MessenPP.IPP exportPP = new MessenPP.HeidenHainKalibrierenMitKugel530();
            exportPP.export(filename, MessP);
            neueFiles.Add(new System.IO.FileInfo(filename));

            // speichereSTEP applies the .stp suffix itself, so the program file name can be passed
            // in unchanged.
            if (DatenModell.globalConfigHeidenhain.SchreibeStepZusätzlich)
                neueFiles.AddRange(speichereSTEP(filename, MessP));

            return neueFiles;
        }

        private static List<System.IO.FileInfo> speichereHeidenHainKalibrierKugel640(string filename, DatenModell.MessProjekt MessP)
        {
            var neueFiles = new List<System.IO.FileInfo>();

            MessenPP.IPP exportPP = new MessenPP.HeidenHainKalibrierenMitKugel640();
            exportPP.export(filename, MessP);
            neueFiles.Add(new System.IO.FileInfo(filename));

            if (DatenModell.globalConfigHeidenhain.SchreibeStepZusätzlich)
                neueFiles.AddRange(speichereSTEP(filename, MessP));

            return neueFiles;
        }

        /// <summary>
        /// Same layout as the ball calibration writers, but it uses the matrix calibration exporter
        /// for the 530 variant.
        /// </summary>
        private static List<System.IO.FileInfo> speichereHeidenHainMatrixPP530(string filename, DatenModell.MessProjekt MessP)
        {
            var neueFiles = new List<System.IO.FileInfo>();

            MessenPP.IPP exportPP = new MessenPP.HeidenHainKalibrierenMitMatrix530();
            exportPP.export(filename, MessP);
            neueFiles.Add(new System.IO.FileInfo(filename));
            if (DatenModell.globalConfigHeidenhain.SchreibeStepZusätzlich)
                neueFiles.AddRange(speichereSTEP(filename, MessP));

            return neueFiles;
        }

        private static List<System.IO.FileInfo> speichereHeidenHainMatrixPP640(string filename, DatenModell.MessProjekt MessP)
        {
            var neueFiles = new List<System.IO.FileInfo>();

            MessenPP.IPP exportPP = new MessenPP.HeidenHainKalibrierenMitMatrix640();
            exportPP.export(filename, MessP);
            neueFiles.Add(new System.IO.FileInfo(filename));
            if (DatenModell.globalConfigHeidenhain.SchreibeStepZusätzlich)
                neueFiles.AddRange(speichereSTEP(filename, MessP));

            return neueFiles;
        }

        /// <summary>
        /// Exports the program with the ZK_EDM_MH_Taktil exporter and adds a STEP model when this
        /// format's own configuration asks for it.
        /// </summary>
        private static List<System.IO.FileInfo> speichereZimmer_Welrelin(string filename, DatenModell.MessProjekt MessP)
        {
            var neueFiles = new List<System.IO.FileInfo>();

            MessenPP.IPP exportPP = new MessenPP.ZK_EDM_MH_Taktil();
            exportPP.export(filename, MessP);
            neueFiles.Add(new System.IO.FileInfo(filename));

            // This format reads SchreibeStepZusätzlich from its own configuration class, not from
            // the one shared by the 530/640 writers.
            if (DatenModell.globalConfigZimmer_Welrelin.SchreibeStepZusätzlich)
                neueFiles.AddRange(speichereSTEP(filename, MessP));

            return neueFiles;
        }

        /// <summary>
        /// Single-file writer: one export to the chosen name, with no precondition or extras.
        /// </summary>
        private static List<System.IO.FileInfo> speichereQuindos(string filename, DatenModell.MessProjekt MessP)
        {
            MessenPP.IPP exportPP = new MessenPP.QuindosPP();
            exportPP.export(filename, MessP);
            return new List<System.IO.FileInfo>() { new System.IO.FileInfo(filename) };
        }

        /// <summary>
        /// Single-file writer with the same layout as speichereQuindos.
        /// </summary>
        private static List<System.IO.FileInfo> speichereErowa(string filename, DatenModell.MessProjekt MessP)
        {
            MessenPP.IPP exportPP = new MessenPP.ErowaPP();
            exportPP.export(filename, MessP);
            return new List<System.IO.FileInfo>() { new System.IO.FileInfo(filename) };
        }

        /// <summary>
        /// Writes the 530 program and lists the two derived table files, the program, a PNG
        /// screenshot and, if configured, a STEP model. Every 530/640 variant below follows this
        /// layout.
        /// </summary>
        private static List<System.IO.FileInfo> speichereHeidehain530(string filename, DatenModell.MessProjekt MessP)
        {
            // Rejects a project without measuring points before anything is written.
            if (!MessP.HatMesspunkte)
                throw new ArgumentException("Es müssen zuvor Messpunkte gesetzt sein.");

            var neueFiles = new List<System.IO.FileInfo>();

            MessenPP.IPP exportPP = new MessenPP.HeidenhainPP530();
            exportPP.export(filename, MessP);

            // The list order is: table file, calc table file, program, screenshot, then the
            // optional STEP model.
            neueFiles.Add(new System.IO.FileInfo(DatenModell.Utility.StringHelper.ChangeSuffix(filename, ".Tab")));
            neueFiles.Add(new System.IO.FileInfo(DatenModell.Utility.StringHelper.ChangeSuffix(filename, "_calc.Tab")));
            neueFiles.Add(new System.IO.FileInfo(filename));

            // Saves a PNG of the current CAD view next to the export; ChangeSuffix on the same
            // name gives the path listed for it.
            Auswertung.VISIScreenShotCreator.SavePngFileFromVISI(filename);
            neueFiles.Add(new System.IO.FileInfo(DatenModell.Utility.StringHelper.ChangeSuffix(filename, ".png")));

            // The STEP flag is read from the configuration class shared by all 530/640 writers.
            if (DatenModell.globalConfigHeidenhain.SchreibeStepZusätzlich)
                neueFiles.AddRange(speichereSTEP(filename, MessP));

            return neueFiles;
        }

        /// <summary>
        /// Same steps as speichereHeidehain530, with the cycle 3 exporter in place of the plain 530
        /// one.
        /// </summary>
        private static List<System.IO.FileInfo> speichereHeidehain530Zyklus3(string filename, DatenModell.MessProjekt MessP)
        {
            if (!MessP.HatMesspunkte)
                throw new ArgumentException("Es müssen zuvor Messpunkte gesetzt sein.");

            var neueFiles = new List<System.IO.FileInfo>();

            MessenPP.IPP exportPP = new MessenPP.HeidenhainPP530Zyklus3();
            exportPP.export(filename, MessP);

            neueFiles.Add(new System.IO.FileInfo(DatenModell.Utility.StringHelper.ChangeSuffix(filename, ".Tab")));
            neueFiles.Add(new System.IO.FileInfo(DatenModell.Utility.StringHelper.ChangeSuffix(filename, "_calc.Tab")));
            neueFiles.Add(new System.IO.FileInfo(filename));

            Auswertung.VISIScreenShotCreator.SavePngFileFromVISI(filename);
            neueFiles.Add(new System.IO.FileInfo(DatenModell.Utility.StringHelper.ChangeSuffix(filename, ".png")));

            if (DatenModell.globalConfigHeidenhain.SchreibeStepZusätzlich)
                neueFiles.AddRange(speichereSTEP(filename, MessP));

            return neueFiles;
        }

        /// <summary>
        /// Same steps as speichereHeidehain530, using the 640 exporter.
        /// </summary>
        private static List<System.IO.FileInfo> speichereHeidehain640(string filename, DatenModell.MessProjekt MessP)
        {
            if (!MessP.HatMesspunkte)
                throw new ArgumentException("Es müssen zuvor Messpunkte gesetzt sein.");

            var neueFiles = new List<System.IO.FileInfo>();

            MessenPP.IPP exportPP = new MessenPP.HeidenhainPP640();
            exportPP.export(filename, MessP);

            neueFiles.Add(new System.IO.FileInfo(DatenModell.Utility.StringHelper.ChangeSuffix(filename, ".Tab")));
            neueFiles.Add(new System.IO.FileInfo(DatenModell.Utility.StringHelper.ChangeSuffix(filename, "_calc.Tab")));
            neueFiles.Add(new System.IO.FileInfo(filename));

            Auswertung.VISIScreenShotCreator.SavePngFileFromVISI(filename);
            neueFiles.Add(new System.IO.FileInfo(DatenModell.Utility.StringHelper.ChangeSuffix(filename, ".png")));

            if (DatenModell.globalConfigHeidenhain.SchreibeStepZusätzlich)
                neueFiles.AddRange(speichereSTEP(filename, MessP));

            return neueFiles;
        }

        /// <summary>
        /// Same steps as speichereHeidehain640, using the exporter for cycle 444.
        /// </summary>
        private static List<System.IO.FileInfo> speichereHeidehain640C444(string filename, DatenModell.MessProjekt MessP)
        {
            if (!MessP.HatMesspunkte)
                throw new ArgumentException("Es müssen zuvor Messpunkte gesetzt sein.");

            var neueFiles = new List<System.IO.FileInfo>();

            MessenPP.IPP exportPP = new MessenPP.HeidenhainPP640Cyc444();
            exportPP.export(filename, MessP);

            neueFiles.Add(new System.IO.FileInfo(DatenModell.Utility.StringHelper.ChangeSuffix(filename, ".Tab")));
            neueFiles.Add(new System.IO.FileInfo(DatenModell.Utility.StringHelper.ChangeSuffix(filename, "_calc.Tab")));
            neueFiles.Add(new System.IO.FileInfo(filename));

            Auswertung.VISIScreenShotCreator.SavePngFileFromVISI(filename);
            neueFiles.Add(new System.IO.FileInfo(DatenModell.Utility.StringHelper.ChangeSuffix(filename, ".png")));

            if (DatenModell.globalConfigHeidenhain.SchreibeStepZusätzlich)
                neueFiles.AddRange(speichereSTEP(filename, MessP));

            return neueFiles;
        }

        /// <summary>
        /// Exports a CAD model in IGES format. The suffix is always forced to .igs, so callers can
        /// pass any related file name.
        /// </summary>
        private static List<System.IO.FileInfo> speichereIGES(string filename, DatenModell.MessProjekt MessP)
        {
            MessenPP.IPP exportPP = new MessenPP.VisiIges();
            // Reassigning the parameter means both the export and the returned FileInfo use the
            // .igs name.
            filename = DatenModell.Utility.StringHelper.ChangeSuffix(filename, ".igs");
            exportPP.export(filename, MessP);
            return new List<System.IO.FileInfo>() { new System.IO.FileInfo(filename) };
        }

        /// <summary>
        /// STEP counterpart of speichereIGES; the many writers that append an optional STEP copy
        /// rely on this forced .stp suffix.
        /// </summary>
        private static List<System.IO.FileInfo> speichereSTEP(string filename, DatenModell.MessProjekt MessP)
        {
            MessenPP.IPP exportPP = new MessenPP.VisiStep();
            filename = DatenModell.Utility.StringHelper.ChangeSuffix(filename, ".stp");
            exportPP.export(filename, MessP);
            return new List<System.IO.FileInfo>() { new System.IO.FileInfo(filename) };
        }

        /// <summary>
        /// SAT counterpart of speichereIGES, forcing the .sat suffix.
        /// </summary>
        private static List<System.IO.FileInfo> speichereSAT(string filename, DatenModell.MessProjekt MessP)
        {
            MessenPP.IPP exportPP = new MessenPP.VisiSat();
            filename = DatenModell.Utility.StringHelper.ChangeSuffix(filename, ".sat");
            exportPP.export(filename, MessP);
            return new List<System.IO.FileInfo>() { new System.IO.FileInfo(filename) };
        }

        /// <summary>
        /// Older layout: writes a SAT model and a CSV point list, both derived from the chosen
        /// name, with the SAT file listed first.
        /// </summary>
        private static List<System.IO.FileInfo> speichereCalypso_alt(string filename, DatenModell.MessProjekt MessP)
        {
            if (!MessP.HatMesspunkte)
                throw new ArgumentException("Es müssen zuvor Messpunkte gesetzt sein.");

            var neueFiles = new List<System.IO.FileInfo>();

            // The SAT exporter is called directly instead of through speichereSAT, with the suffix
            // applied here in the same way.
            string fullfilenameSAT = DatenModell.Utility.StringHelper.ChangeSuffix(filename, ".sat");
            MessenPP.IPP exportPP = new MessenPP.VisiSat();
            exportPP.export(fullfilenameSAT, MessP);
            neueFiles.Add(new System.IO.FileInfo(fullfilenameSAT));

            // The CSV is written to the chosen name as it stands, so its extension is whatever the
            // dialog produced.
            MessenPP.IPP exportCSV = new MessenPP.CSVPP();
            exportCSV.export(filename, MessP);
            neueFiles.Add(new System.IO.FileInfo(filename));

            return neueFiles;
        }

        /// <summary>
        /// Fills the static part name and CAD file name first, then writes at most one CAD model
        /// and the XML measuring program.
        /// </summary>
        private static List<System.IO.FileInfo> speichereCalypso2019(string filename, DatenModell.MessProjekt MessP)
        {
            if (!MessP.HatMesspunkte)
                throw new ArgumentException("Es müssen zuvor Messpunkte gesetzt sein.");

            // This call must come before the export, because it sets CalypsoDaten.PartName and
            // FullCADFileName for this run.
            ermittleDatenFuerCalypso(MessP);

            List<System.IO.FileInfo> neueFiles = new List<System.IO.FileInfo>();

            // STEP takes priority: if both flags are set, only the STEP model is written. If
            // neither is set, no CAD model is written.
            if (DatenModell.globalConfigCalypso.SchreibeStepDatei)
            {
                string cadFilename = DatenModell.Utility.StringHelper.ChangeSuffix(filename, ".stp");
                speichereSTEP(cadFilename, MessP);
                neueFiles.Add(new System.IO.FileInfo(cadFilename));
            }
            else if (DatenModell.globalConfigCalypso.SchreibeSATDatei)
            {
                string cadFilename = DatenModell.Utility.StringHelper.ChangeSuffix(filename, ".sat");
                speichereSAT(cadFilename, MessP);
                neueFiles.Add(new System.IO.FileInfo(cadFilename));
            }

            // The measuring program always gets the .xml suffix, whatever extension the dialog
            // added.
            string msFilename = DatenModell.Utility.StringHelper.ChangeSuffix(filename, ".xml");
            MessenPP.IPP exportPP = new MessenPP.CalypsoZeiss_PP();
            exportPP.export(msFilename, MessP);
            neueFiles.Add(new System.IO.FileInfo(msFilename));

            return neueFiles;
        }

        /// <summary>
        /// Writes the NC program as a .tab file, with an optional screenshot and STEP model.
        /// </summary>
        private static List<System.IO.FileInfo> speichereRoedersNCTyp4(string fullFileName, DatenModell.MessProjekt MessP)
        {
            if (!MessP.HatMesspunkte)
                throw new ArgumentException("Es müssen zuvor Messpunkte gesetzt sein.");

            // Only the program uses the .tab name; the screenshot and STEP model below are derived
            // from the original full name.
            string filename = DatenModell.Utility.StringHelper.ChangeSuffix(fullFileName, ".tab");
            List<System.IO.FileInfo> neueFiles = new List<System.IO.FileInfo>();
            MessenPP.IPP exportPP = new MessenPP.RoedersNcPP();
            exportPP.export(filename, MessP);
            neueFiles.Add(new System.IO.FileInfo(filename));

            if (DatenModell.globalConfigRoeders.ErzeugeBildbeiPp)
            {
                // The PNG is saved from the original name, so it ends up beside the .tab file with
                // the .png suffix.
                Auswertung.VISIScreenShotCreator.SavePngFileFromVISI(fullFileName);
                neueFiles.Add(new System.IO.FileInfo(DatenModell.Utility.StringHelper.ChangeSuffix(fullFileName, ".png")));
            }
            // The STEP model also starts from the original name and gets the .stp suffix inside
            // speichereSTEP.
            if (DatenModell.globalConfigRoeders.SchreibeStepZusätzlich)
                neueFiles.AddRange(speichereSTEP(fullFileName, MessP));

            return neueFiles;
        }

        /// <summary>
        /// Same layout as speichereRoedersNCTyp4, using the exporter for the older controller.
        /// </summary>
        private static List<System.IO.FileInfo> speichereRoedersNCTyp2(string fullFileName, DatenModell.MessProjekt MessP)
        {
            if (!MessP.HatMesspunkte)
                throw new ArgumentException("Es müssen zuvor Messpunkte gesetzt sein.");

            string filename = DatenModell.Utility.StringHelper.ChangeSuffix(fullFileName, ".tab");
            List<System.IO.FileInfo> neueFiles = new List<System.IO.FileInfo>();
            MessenPP.IPP exportPP = new MessenPP.RoedersNcPPAeltereSteuerung();
            exportPP.export(filename, MessP);
            neueFiles.Add(new System.IO.FileInfo(filename));

            if (DatenModell.globalConfigRoeders.ErzeugeBildbeiPp)
            {
                Auswertung.VISIScreenShotCreator.SavePngFileFromVISI(fullFileName);
                neueFiles.Add(new System.IO.FileInfo(DatenModell.Utility.StringHelper.ChangeSuffix(fullFileName, ".png")));
            }
            if (DatenModell.globalConfigRoeders.SchreibeStepZusätzlich)
                neueFiles.AddRange(speichereSTEP(fullFileName, MessP));

            return neueFiles;
        }

        /// <summary>
        /// Writes a text result file whose name gets the "_P.txt" ending in place of the original
        /// suffix.
        /// </summary>
        private static List<System.IO.FileInfo> speichereRoedersText(string fullFileName, DatenModell.MessProjekt MessP)
        {
            // Because ChangeSuffix is given "_P.txt", the marker and the extension are added in
            // one step. This writer is also called from speichereRoedersProjekt with the project's
            // file name.
            string filename = DatenModell.Utility.StringHelper.ChangeSuffix(fullFileName, "_P.txt");
            MessenPP.IPP exportPP = new MessenPP.RoedersExportText();
            exportPP.export(filename, MessP);
            return new List<System.IO.FileInfo>() { new System.IO.FileInfo(filename) };
        }

        /// <summary>
        /// Thin wrapper that selects the "USOFT" machine string for the shared project writer.
        /// </summary>
        private static List<System.IO.FileInfo> speichereRoedersUsoftProjekt(string filename, DatenModell.MessProjekt MessP)
        {
            return speichereRoedersProjekt(filename, "USOFT", MessP);
        }

        private static List<System.IO.FileInfo> speichereRoedersCalypsoProjekt(string filename, DatenModell.MessProjekt MessP)
        {
            return speichereRoedersProjekt(filename, "CALYPSO", MessP);
        }

        /// <summary>
        /// Writes the XML project for the given machine string, then adds optional outputs: the
        /// text result file, a STEP model and a screenshot, in that order.
        /// </summary>
        private static List<System.IO.FileInfo> speichereRoedersProjekt(string filename, string Maschine, DatenModell.MessProjekt MessP)
        {
            if (!MessP.HatMesspunkte)
                throw new ArgumentException("Es müssen zuvor Messpunkte gesetzt sein.");

            List<System.IO.FileInfo> neueFiles = new List<System.IO.FileInfo>();
            // The exporter is built with ".stp" and the machine string; the XML is written to the
            // chosen name as it stands.
            MessenPP.IPP exportPP = new MessenPP.RoedersXMLPP(".stp", Maschine);
            exportPP.export(filename, MessP);
            neueFiles.Add(new System.IO.FileInfo(filename));

            // When on-machine result output is enabled, the text writer adds a "_P.txt" file
            // beside the project.
            if (DatenModell.globalConfigRoeders.ErgebnissausgabeAufMaschinenMonitor)
                neueFiles.AddRange(speichereRoedersText(filename, MessP));

            if (DatenModell.globalConfigRoeders.SchreibeStepZusätzlich)
                neueFiles.AddRange(speichereSTEP(filename, MessP));

            // The screenshot is taken last, after any STEP file has been written.
            if (DatenModell.globalConfigRoeders.ErzeugeBildbeiPp)
            {
                Auswertung.VISIScreenShotCreator.SavePngFileFromVISI(filename);
                neueFiles.Add(new System.IO.FileInfo(DatenModell.Utility.StringHelper.ChangeSuffix(filename, ".png")));
            }

            return neueFiles;
        }

        /// <summary>
        /// Plain CSV export to the chosen name; the same exporter class also serves the older
        /// SAT-plus-CSV writer.
        /// </summary>
        private static List<System.IO.FileInfo> speichereCSV(string filename, DatenModell.MessProjekt MessP)
        {
            MessenPP.IPP exportCSV = new MessenPP.CSVPP();
            exportCSV.export(filename, MessP);
            return new List<System.IO.FileInfo>() { new System.IO.FileInfo(filename) };
        }

        /// <summary>
        /// Exports the EDM program, then adds a STEP model and a screenshot when the configuration
        /// shared by the three Andronic-named writers asks for them.
        /// </summary>
        private static List<System.IO.FileInfo> speichereAndronicEDM(string filename, DatenModell.MessProjekt MessP)
        {
            MessenPP.IPP exportPP = new MessenPP.AndronicEDMPP();
            exportPP.export(filename, MessP);
            List<System.IO.FileInfo> neueFiles = new List<System.IO.FileInfo>() { new System.IO.FileInfo(filename) };

            // Here the STEP model comes before the screenshot, the reverse of the order used by
            // the NC .tab writers.
            if (DatenModell.globalConfigAndronic.SchreibeStepZusätzlich)
                neueFiles.AddRange(speichereSTEP(filename, MessP));

            if (DatenModell.globalConfigAndronic.ErzeugeBildbeiPp)
            {
                Auswertung.VISIScreenShotCreator.SavePngFileFromVISI(filename);
                neueFiles.Add(new System.IO.FileInfo(DatenModell.Utility.StringHelper.ChangeSuffix(filename, ".png")));
            }
            return neueFiles;
        }

        /// <summary>
        /// Same layout as speichereAndronicEDM, using the standard exporter.
        /// </summary>
        private static List<System.IO.FileInfo> speichereAndronic(string filename, DatenModell.MessProjekt MessP)
        {
            MessenPP.IPP exportPP = new MessenPP.AndronicPP();
            exportPP.export(filename, MessP);
            List<System.IO.FileInfo> neueFiles = new List<System.IO.FileInfo>() { new System.IO.FileInfo(filename) };

            if (DatenModell.globalConfigAndronic.SchreibeStepZusätzlich)
                neueFiles.AddRange(speichereSTEP(filename, MessP));

            if (DatenModell.globalConfigAndronic.ErzeugeBildbeiPp)
            {
                Auswertung.VISIScreenShotCreator.SavePngFileFromVISI(filename);
                neueFiles.Add(new System.IO.FileInfo(DatenModell.Utility.StringHelper.ChangeSuffix(filename, ".png")));
            }
            return neueFiles;
        }

        /// <summary>
        /// Same layout as speichereAndronicEDM, using the split exporter.
        /// </summary>
        private static List<System.IO.FileInfo> speichereAndronicSplit(string filename, DatenModell.MessProjekt MessP)
        {
            MessenPP.IPP exportPP = new MessenPP.AndronicPPsplit();
            exportPP.export(filename, MessP);
            List<System.IO.FileInfo> neueFiles = new List<System.IO.FileInfo>() { new System.IO.FileInfo(filename) };

            if (DatenModell.globalConfigAndronic.SchreibeStepZusätzlich)
                neueFiles.AddRange(speichereSTEP(filename, MessP));

            if (DatenModell.globalConfigAndronic.ErzeugeBildbeiPp)
            {
                Auswertung.VISIScreenShotCreator.SavePngFileFromVISI(filename);
                neueFiles.Add(new System.IO.FileInfo(DatenModell.Utility.StringHelper.ChangeSuffix(filename, ".png")));
            }
            return neueFiles;
        }

        /// <summary>
        /// Single-file writer with no measuring-point check.
        /// </summary>
        private static List<System.IO.FileInfo> speichereMakino(string filename, DatenModell.MessProjekt MessP)
        {
            MessenPP.IPP exportPP = new MessenPP.MakinoPP();
            exportPP.export(filename, MessP);
            return new List<System.IO.FileInfo>() { new System.IO.FileInfo(filename) };
        }

        /// <summary>
        /// Builds a measuring program with a configurable suffix. Before the data dialog, the user
        /// may pick a nominal face; after a confirmed export, at most one CAD model is written.
        /// Cancellation at any stage is reported by throwing.
        /// </summary>
        private static List<System.IO.FileInfo> speichereHexagon(string filename, DatenModell.MessProjekt MessP)
        {
            if (!MessP.HatMesspunkte)
                throw new ArgumentException("Es müssen zuvor Messpunkte gesetzt sein.");

            List<System.IO.FileInfo> neueFiles = new List<System.IO.FileInfo>();
            // The program suffix comes from the configuration, for example ".prg" would give
            // "Teil.prg" for "Teil.xyz".
            string inspNamingFilename = DatenModell.Utility.StringHelper.ChangeSuffix(filename, DatenModell.globalConfigHexagon.DateiendungMessen);
            MessenPP.IPP exportInspectionPP = new MessenPP.Hexagon_Messen();

            // True whenever any two of the three CAD flags are set, which also covers all three.
            // Only zero or one CAD format is allowed, because a single CadFilePfad can hold only
            // one path.
            if (DatenModell.globalConfigHexagon.CADModelSchreibenIGES && DatenModell.globalConfigHexagon.CADModelSchreibenStep ||
               (DatenModell.globalConfigHexagon.CADModelSchreibenStep && DatenModell.globalConfigHexagon.CADModelSchreibenSat ||
                DatenModell.globalConfigHexagon.CADModelSchreibenIGES && DatenModell.globalConfigHexagon.CADModelSchreibenSat))
                throw new Exception("Es darf nur ein CAD-Exporttyp auf True eingestellt sein! Bitte ConfigHexagon.xml anpassen.");

            // The planned CAD path is stored before the dialog and the export, so both see it. "-"
            // marks that no CAD model will be written.
            if (DatenModell.globalConfigHexagon.CADModelSchreibenIGES)
                MessenPP.Hexagon.HexagonDaten.CadFilePfad = DatenModell.Utility.StringHelper.ChangeSuffix(filename, ".igs");
            else if (DatenModell.globalConfigHexagon.CADModelSchreibenStep)
                MessenPP.Hexagon.HexagonDaten.CadFilePfad = DatenModell.Utility.StringHelper.ChangeSuffix(filename, ".stp");
            else if (DatenModell.globalConfigHexagon.CADModelSchreibenSat)
                MessenPP.Hexagon.HexagonDaten.CadFilePfad = DatenModell.Utility.StringHelper.ChangeSuffix(filename, ".sat");
            else
                MessenPP.Hexagon.HexagonDaten.CadFilePfad = "-";

            // Fills the undersize list, name, element type and probe tip list in HexagonDaten
            // before the dialog reads them.
            ermittleDatenFuerHexagon(MessP);

            // Starts from an empty face/point pair, which stays empty if the user declines the
            // pick or picking fails.
            ZENLELIN.Utility.Datenmodell_VISI.Picker.FaceAndPoint nominalData = new ZENLELIN.Utility.Datenmodell_VISI.Picker.FaceAndPoint();

            PickPresetFaceDialog setupDialog = new PickPresetFaceDialog();

            // Only an explicit true from the first dialog starts the face pick.
            if (setupDialog.ShowDialog() == true)
            {
                // Exceptions from picking are swallowed, so the export continues without a nominal
                // face.
                try
                {
                    nominalData = ZENLELIN.Utility.Datenmodell_VISI.Picker.pickFaceAndPointAbsolut("Bitte Nominalfläche an Werkstück wählen");
                }
                catch { }
            }

            //Datendialog einblenden
            HexagonPP_Datendialog dlg = new HexagonPP_Datendialog(false, nominalData);
            // Only an explicit false counts as cancel; a null dialog result lets the export
            // continue.
            if (dlg.ShowDialog() == false)
            {
                // A picked face was highlighted during selection, so HighLight(0) resets it before
                // the cancel exception is thrown.
                if (nominalData.face != null)
                {
                    nominalData.face.HighLight(0);
                }
                throw new Exception(" Abbruch durch Benutzer");
            }

            // The program file is written before prüfeEingabe is checked. If the check fails, that
            // file is on disk but not in the returned list.
            exportInspectionPP.export(inspNamingFilename, MessP);

            // prüfeEingabe is read from the shared data holder, so its value comes from the data
            // dialog or the exporter rather than from this method.
            if (MessenPP.Hexagon.HexagonDaten.prüfeEingabe)
            {
                neueFiles.Add(new System.IO.FileInfo(inspNamingFilename));

                // The CAD model is written only after the program file is listed. Its failure is
                // rethrown with the inner message and exception kept.
                try
                {
                    schreibeHexagon3D(MessenPP.Hexagon.HexagonDaten.CadFilePfad, MessP, neueFiles);
                }
                catch (Exception ex)
                {
                    throw new Exception("Das Speichern der 3D-Datei ist fehlgeschlagen:\n" + ex.Message, ex);
                }
            }
            else
            {
                // Uses the same text as the dialog cancel, so the caller cannot tell the two cases
                // apart.
                throw new Exception(" Abbruch durch Benutzer");
            }

            return neueFiles;
        }

        /// <summary>
        /// Builds a preset program, optionally based on probe points the user picks on one face. It
        /// checks each point for probe collision, collects data into ZKDaten, asks for input in a
        /// form, writes the chosen CAD model and then the program. Temporary probe geometry of the
        /// preset points is deleted in every case.
        /// </summary>
        private static List<System.IO.FileInfo> speichereZKPreset(string filename, DatenModell.MessProjekt MessP)
        {
            var neueFiles = new List<System.IO.FileInfo>();
            MessenPP.IPP exportPP = new MessenPP.ZK_GeniusDB_PP();

            // Order and project name are both set to the chosen file name without its extension.
            MessenPP.ZK.ZKDaten.OrderName = System.IO.Path.GetFileNameWithoutExtension(filename);
            MessenPP.ZK.ZKDaten.ProjektName = System.IO.Path.GetFileNameWithoutExtension(filename);

            // presetUsed stays false unless every pick and collision check succeeds, and that
            // choice selects the ermittleDatenFuerZK overload below.
            bool presetUsed = false;
            List<DatenModell.MesspunktVisi> presetPunkteListe = new List<DatenModell.MesspunktVisi>();
            VISIFace presetFace = new VISIFace();

            //Messdialog einblenden
            PickPresetFaceDialog dlg = new PickPresetFaceDialog();
            if (dlg.ShowDialog() == true)
            {
                try
                {
                    // Runs max(AnzahlPresetPunkte_Ebene, 3) times: a configured count of 5 gives
                    // five picks, and a count of 1 still gives three.
                    for (int i = 0; i < DatenModell.globalConfigZK_Preset.AnzahlPresetPunkte_Ebene || i < 3; i++)
                    {
                        ZENLELIN.Utility.Datenmodell_VISI.Picker.FaceAndPoint nominalData = ZENLELIN.Utility.Datenmodell_VISI.Picker.pickFaceAndPointAbsolut("Bitte Punkte auf Nominalfläche an Werkstück wählen");
                        // The first pick fixes the preset face, and every later pick must lie on
                        // the same face or the whole preset is dropped.
                        if (i == 0)
                            presetFace = nominalData.face;
                        else if (i > 0 && !ZENLELIN.Utility.Datenmodell_VISI.VISIObjectComparer.IsEqual(nominalData.face, presetFace))
                            throw new Exception("Falsche Fläche gewählt. Für alle Preset-Punkte muss die gleiche Fläche verwendet werden.");

                        // The probing vector for the point is derived from the picked face and
                        // point in absolute coordinates.
                        VISIVector vec = DatenModell.GeoFactory.berechneVektorAbs(nominalData);
                        VISIWorkPlane VISIWP = new VISIWorkPlane();
                        VISIWP.GetDefault();

                        // The approach length is the first measuring point's approach plus the
                        // probe radius; 2 mm plus a 1.5 mm radius gives 3.5 mm. This reads
                        // MesspunktListe[0], so an empty list throws here and ends up in the outer
                        // catch.
                        var anfahrLaenge = MessP.MesspunktListe[0].Anfahrlaenge_mm + MessP.CurrentTaster.Tasterradius_in_mm;

                        // Tolerance is cloned, while the safety plane and workpiece are taken from
                        // the first measuring point, so every preset point shares those settings.
                        DatenModell.MesspunktVisi presetPunkt = new DatenModell.MesspunktVisi(nominalData.point, vec, MessP.CurrentTaster, VISIWP, anfahrLaenge);
                        presetPunkt.MyTolerance = MessP.MesspunktListe[0].MyTolerance.CloneThis();
                        presetPunkt.SicherheitsEbene = MessP.MesspunktListe[0].SicherheitsEbene;
                        presetPunkt.Werkstueck = MessP.MesspunktListe[0].Werkstueck;

                        //Grundtaster erzeugen
                        try
                        {
                            // Creates the probe and its geometry in the CAD model. On failure the
                            // user sees a message, and the rethrow reaches the outer catch, which
                            // removes earlier points.
                            DatenModell.Utility.TasterFactory.erzeugeTaster(presetPunkt);
                            DatenModell.Utility.TasterFactory.erzeugeTasterGeo(presetPunkt);
                        }
                        catch (Exception ex)
                        {
                            System.Windows.Forms.MessageBox.Show("Beim Erzeugen der Taster im VISI ist ein Fehler aufgetreten:\n" + ex.Message, "Fehlerbericht");
                            throw;
                        }

                        //Taster auf Kollision prüfen
                        if (DatenModell.VisiMessPSimulation.prüfeTasterAufKeineKollision(MessP.Elektrodenbody, presetPunkt))
                        {
                            // Only points whose probe is free of collision with the electrode body
                            // are kept.
                            presetPunkteListe.Add(presetPunkt);
                        }
                        else
                        {
                            // A single collision throws, which drops every preset point picked so
                            // far.
                            throw new Exception("Kollision erkannt, Vorgang abgebrochen.");
                        }
                    }
                    // Reached only when every required point was picked and accepted.
                    presetUsed = true;
                }
                catch
                {
                    // Any failure while picking deletes the probes already created and empties the
                    // list, so the export falls back to the variant without a preset.
                    foreach (var item in presetPunkteListe)
                    {
                        item.deleteTaster();
                    }
                    presetPunkteListe.Clear();
                }
            }
            else
            {
                presetUsed = false;
            }

            // The finally block below runs on success, on cancel and on error, removing probe
            // geometry for any preset points still listed.
            try
            {
                // With a preset, the face bounding box, roundness and points are added to ZKDaten;
                // without one, only the body and configuration data are set.
                if (presetUsed)
                    ermittleDatenFuerZK(MessP, presetFace, presetPunkteListe);
                else
                    ermittleDatenFuerZK(MessP);

                // The CAD path is built from the export folder and ZKDaten.Name, which comes from
                // the solid's description, not from the chosen file name.
                string cadFilename = System.IO.Path.GetDirectoryName(filename) + "\\" + MessenPP.ZK.ZKDaten.Name;
                if (DatenModell.globalConfigZK_Preset.CADModelSchreibenIGES)
                    MessenPP.ZK.ZKDaten.CadFilePfad = DatenModell.Utility.StringHelper.ChangeSuffix(cadFilename, ".igs");
                else if (DatenModell.globalConfigZK_Preset.CADModelSchreibenStep)
                    MessenPP.ZK.ZKDaten.CadFilePfad = DatenModell.Utility.StringHelper.ChangeSuffix(cadFilename, ".stp");
                else if (DatenModell.globalConfigZK_Preset.CADModelSchreibenSat)
                    MessenPP.ZK.ZKDaten.CadFilePfad = DatenModell.Utility.StringHelper.ChangeSuffix(cadFilename, ".sat");
                else
                    MessenPP.ZK.ZKDaten.CadFilePfad = "CAD-Export deaktiviert";

                // Any result other than OK throws, so no CAD or program file is written after a
                // cancelled form.
                MessenPP.ZK.MessformZK messForm = new MessenPP.ZK.MessformZK();
                if (messForm.ShowDialog() != System.Windows.Forms.DialogResult.OK)
                    throw new Exception("Die Eingabe der Daten wurde abgebrochen, der Export konnte nicht ausgeführt werden");

                // The CAD model is written only after the form is confirmed. The suffix is applied
                // again to the path that may have changed while the form was open, and the final
                // name is stored back in ZKDaten.
                if (DatenModell.globalConfigZK_Preset.CADModelSchreibenIGES)
                {
                    string fname = DatenModell.Utility.StringHelper.ChangeSuffix(MessenPP.ZK.ZKDaten.CadFilePfad, ".igs");
                    speichereIGES(fname, MessP);
                    neueFiles.Add(new System.IO.FileInfo(fname));
                    MessenPP.ZK.ZKDaten.CadFilePfad = fname;
                }
                else if (DatenModell.globalConfigZK_Preset.CADModelSchreibenStep)
                {
                    string stepFilename = DatenModell.Utility.StringHelper.ChangeSuffix(MessenPP.ZK.ZKDaten.CadFilePfad, ".stp");
                    speichereSTEP(stepFilename, MessP);
                    neueFiles.Add(new System.IO.FileInfo(stepFilename));

                    MessenPP.ZK.ZKDaten.CadFilePfad = stepFilename;
                }
                else if (DatenModell.globalConfigZK_Preset.CADModelSchreibenSat)
                {
                    string fname = DatenModell.Utility.StringHelper.ChangeSuffix(MessenPP.ZK.ZKDaten.CadFilePfad, ".sat");
                    speichereSAT(fname, MessP);
                    neueFiles.Add(new System.IO.FileInfo(fname));
                    MessenPP.ZK.ZKDaten.CadFilePfad = fname;
                }

                // The program is written last, so CadFilePfad already holds the final CAD file
                // name.
                exportPP.export(filename, MessP);
                neueFiles.Add(new System.IO.FileInfo(filename));
                return neueFiles;
            }
            catch (Exception)
            {
                // Rethrows unchanged; the catch only exists so the finally block runs before the
                // exception leaves the method.
                throw;
            }
            finally
            {
                // In the fallback case the list was cleared in the catch above, so nothing is
                // deleted twice.
                foreach (var item in presetPunkteListe)
                {
                    item.deleteTaster();
                }
            }
        }

        /// <summary>
        /// Builds a preset measuring program from the project's own points; it needs at least nine
        /// of them, and there is no face pick.
        /// </summary>
        private static List<System.IO.FileInfo> speichereHexagonPreset(string filename, DatenModell.MessProjekt MessP)
        {
            if (!MessP.HatMesspunkte)
                throw new ArgumentException("Es müssen zuvor Messpunkte gesetzt sein.");

            // The minimum is 9 measuring points; a project with 8 is rejected before any dialog is
            // shown.
            if (MessP.AnzahlMesspunkte < 9)
                throw new ArgumentException("Es müssen mindestens 9, normalerweise aber 15 Messpunkte gesetzt sein.");

            List<System.IO.FileInfo> neueFiles = new List<System.IO.FileInfo>();

            // The preset suffix comes from its own configuration entry, separate from the
            // measuring program suffix.
            string presetNamingFilename = DatenModell.Utility.StringHelper.ChangeSuffix(filename, DatenModell.globalConfigHexagon.DateiendungPreset);
            MessenPP.IPP exportPresetPP = new MessenPP.Hexagon_Preset();

            // Same one-CAD-format rule as speichereHexagon, since both write the path into the
            // same shared CadFilePfad.
            if (DatenModell.globalConfigHexagon.CADModelSchreibenIGES && DatenModell.globalConfigHexagon.CADModelSchreibenStep ||
               (DatenModell.globalConfigHexagon.CADModelSchreibenStep && DatenModell.globalConfigHexagon.CADModelSchreibenSat ||
                DatenModell.globalConfigHexagon.CADModelSchreibenIGES && DatenModell.globalConfigHexagon.CADModelSchreibenSat))
                throw new Exception("Es darf nur ein CAD-Exporttyp auf True eingestellt sein! Bitte ConfigHexagon.xml anpassen.");

            if (DatenModell.globalConfigHexagon.CADModelSchreibenIGES)
                MessenPP.Hexagon.HexagonDaten.CadFilePfad = DatenModell.Utility.StringHelper.ChangeSuffix(filename, ".igs");
            else if (DatenModell.globalConfigHexagon.CADModelSchreibenStep)
                MessenPP.Hexagon.HexagonDaten.CadFilePfad = DatenModell.Utility.StringHelper.ChangeSuffix(filename, ".stp");
            else if (DatenModell.globalConfigHexagon.CADModelSchreibenSat)
                MessenPP.Hexagon.HexagonDaten.CadFilePfad = DatenModell.Utility.StringHelper.ChangeSuffix(filename, ".sat");
            else
                MessenPP.Hexagon.HexagonDaten.CadFilePfad = "-";

            // Shared data must be filled before the data dialog, which opens in preset mode with
            // an empty face/point pair.
            ermittleDatenFuerHexagon(MessP);

            //Datendialog einblenden
            HexagonPP_Datendialog dlg = new HexagonPP_Datendialog(true, new ZENLELIN.Utility.Datenmodell_VISI.Picker.FaceAndPoint());
            // Only an explicit false cancels, as in speichereHexagon.
            if (dlg.ShowDialog() == false)
                throw new Exception(" Abbruch durch Benutzer");

            // As in speichereHexagon, the file is written before the input check and is only
            // listed if prüfeEingabe is true.
            exportPresetPP.export(presetNamingFilename, MessP);

            // prüfeEingabe decides between listing the preset file and throwing the cancel
            // message.
            if (MessenPP.Hexagon.HexagonDaten.prüfeEingabe)
            {
                neueFiles.Add(new System.IO.FileInfo(presetNamingFilename));

                try
                {
                    schreibeHexagon3D(MessenPP.Hexagon.HexagonDaten.CadFilePfad, MessP, neueFiles);
                }
                catch (Exception ex)
                {
                    throw new Exception("Das Speichern der 3D-Datei ist fehlgeschlagen:\n" + ex.Message, ex);
                }
            }
            else
            {
                throw new Exception(" Abbruch durch Benutzer");
            }

            return neueFiles;
        }

        /// <summary>
        /// Writes the single enabled CAD model for the measuring and preset writers, appends it to
        /// the caller's list, and stores its final name in CadFilePfad. With no CAD flag set it
        /// writes nothing.
        /// </summary>
        private static void schreibeHexagon3D(string filename, DatenModell.MessProjekt MessP, List<System.IO.FileInfo> neueFiles)
        {
            // The else-if chain checks IGES first; the caller's earlier check ensures at most one
            // flag is set.
            if (DatenModell.globalConfigHexagon.CADModelSchreibenIGES)
            {
                string cadFilename = DatenModell.Utility.StringHelper.ChangeSuffix(filename, ".igs");
                speichereIGES(cadFilename, MessP);
                neueFiles.Add(new System.IO.FileInfo(cadFilename));
                // Writing back the suffixed name keeps CadFilePfad equal to the file actually
                // written.
                MessenPP.Hexagon.HexagonDaten.CadFilePfad = cadFilename;
            }
            else if (DatenModell.globalConfigHexagon.CADModelSchreibenStep)
            {
                string cadFilename = DatenModell.Utility.StringHelper.ChangeSuffix(filename, ".stp");
                speichereSTEP(cadFilename, MessP);
                neueFiles.Add(new System.IO.FileInfo(cadFilename));
                MessenPP.Hexagon.HexagonDaten.CadFilePfad = cadFilename;
            }
            else if (DatenModell.globalConfigHexagon.CADModelSchreibenSat)
            {
                string cadFilename = DatenModell.Utility.StringHelper.ChangeSuffix(filename, ".sat");
                speichereSAT(cadFilename, MessP);
                neueFiles.Add(new System.IO.FileInfo(cadFilename));
                MessenPP.Hexagon.HexagonDaten.CadFilePfad = cadFilename;
            }
        }

        /// <summary>
        /// Copies undersizes, element name, the electrode flag and the configured probe tips into
        /// the shared static data for the measuring and preset exports.
        /// </summary>
        private static void ermittleDatenFuerHexagon(DatenModell.MessProjekt data)
        {
            MessenPP.Hexagon.HexagonDaten.UntermassListe = ermittleUntermass(data);
            MessenPP.Hexagon.HexagonDaten.Name = ermittleElementName(data);
            MessenPP.Hexagon.HexagonDaten.IsElektrodenWerkstück = ermittleElemtTyp(data);

            // ToList makes a new list from the configured tips.
            MessenPP.Hexagon.HexagonDaten.TasterTipListe = DatenModell.globalConfigHexagon.ListeTasterTip.ToList();
        }

        /// <summary>
        /// Preset variant: besides the body and configuration data, it stores the preset face's
        /// extent in millimetres, whether that face is round, the picked points and the material
        /// name.
        /// </summary>
        private static void ermittleDatenFuerZK(DatenModell.MessProjekt data, VISIFace presetFace, List<DatenModell.MesspunktVisi> presetPunkteListe)
        {
            MessenPP.ZK.ZKDaten.UntermassListe = ermittleUntermass(data);
            MessenPP.ZK.ZKDaten.Name = ermittleElementName(data);
            MessenPP.ZK.ZKDaten.IsElektrode = ermittleElemtTyp(data);

            MessenPP.ZK.ZKDaten.TasterTipListe = DatenModell.globalConfigZK_Preset.ListeTasterTip.ToList();
            MessenPP.ZK.ZKDaten.MeasureProgListe = DatenModell.globalConfigZK_Preset.ListeMeasureProg.ToList();

            // ermittleUntermass always returns at least one entry, so index 0 exists. When that
            // entry is empty or "0", the configured undersizes are appended after it: ["0"]
            // becomes ["0", configured values...].
            if (string.IsNullOrEmpty(MessenPP.ZK.ZKDaten.UntermassListe[0]) || MessenPP.ZK.ZKDaten.UntermassListe[0] == "0")
                MessenPP.ZK.ZKDaten.UntermassListe.AddRange(DatenModell.globalConfigZK_Preset.ListeUntermasse.ToList());

            VISIPoint vMin;
            VISIPoint vMax;
            VISIWorkPlane presetClampVWP = new VISIWorkPlane();

            //default workPlane entspricht VISI-Clamp
            presetClampVWP.GetDefault();

            // The face's bounding box is taken in the default workplane and then converted from
            // absolute into current workplane coordinates.
            presetFace.GetBoundingBox(presetClampVWP, out vMin, out vMax);

            VISIPoint vMinConverted = ZENLELIN.Utility.Datenmodell_VISI.WorkplaneTransformations.transformPunktFromAbsToAktuell(vMin);
            VISIPoint vMaxConverted = ZENLELIN.Utility.Datenmodell_VISI.WorkplaneTransformations.transformPunktFromAbsToAktuell(vMax);

            // Extents are multiplied by 1000 and rounded to 6 decimals; an extent of 0.025 gives
            // 25 for Rectangle_X_mm.
            MessenPP.ZK.ZKDaten.Rectangle_X_mm = Math.Round((vMaxConverted.X - vMinConverted.X) * 1000, 6);
            MessenPP.ZK.ZKDaten.Rectangle_Y_mm = Math.Round((vMaxConverted.Y - vMinConverted.Y) * 1000, 6);
            // The larger side is passed as the size the circle must reach: for a 25 × 10 face, a
            // maximum arc radius of 0.0125 gives 25 and counts as round.
            MessenPP.ZK.ZKDaten.topFaceIstRund = prüfeAufRund(presetFace, Math.Max(MessenPP.ZK.ZKDaten.Rectangle_X_mm, MessenPP.ZK.ZKDaten.Rectangle_Y_mm));

            // The points are appended to the shared PresetPunkteListe; the list is not cleared
            // here.
            foreach (var item in presetPunkteListe)
            {
                MessenPP.ZK.ZKDaten.PresetPunkteListe.Add(item);
            }

            // The material is read from the same solid as the other fields.
            MessenPP.ZK.ZKDaten.gewähltesMaterial = ermittleElementMaterialName(data);
        }

        /// <summary>
        /// Variant used when no preset was picked: it sets the same body and configuration fields,
        /// with the same undersize fallback, but no face extent, roundness or preset points.
        /// </summary>
        private static void ermittleDatenFuerZK(DatenModell.MessProjekt data)
        {
            MessenPP.ZK.ZKDaten.UntermassListe = ermittleUntermass(data);
            MessenPP.ZK.ZKDaten.Name = ermittleElementName(data);
            MessenPP.ZK.ZKDaten.IsElektrode = ermittleElemtTyp(data);

            MessenPP.ZK.ZKDaten.TasterTipListe = DatenModell.globalConfigZK_Preset.ListeTasterTip.ToList();
            MessenPP.ZK.ZKDaten.MeasureProgListe = DatenModell.globalConfigZK_Preset.ListeMeasureProg.ToList();

            // Same empty-or-"0" rule as the preset overload, which appends the configured
            // undersizes.
            if (string.IsNullOrEmpty(MessenPP.ZK.ZKDaten.UntermassListe[0]) || MessenPP.ZK.ZKDaten.UntermassListe[0] == "0")
                MessenPP.ZK.ZKDaten.UntermassListe.AddRange(DatenModell.globalConfigZK_Preset.ListeUntermasse.ToList());

            VISIWorkPlane presetClampVWP = new VISIWorkPlane();
            presetClampVWP.GetDefault();

            MessenPP.ZK.ZKDaten.gewähltesMaterial = ermittleElementMaterialName(data);
        }

        /// <summary>
        /// Stores the electrode's description as the part name and the open workfile's path as the
        /// CAD file name, with fixed fallback texts when either is missing.
        /// </summary>
        private static void ermittleDatenFuerCalypso(DatenModell.MessProjekt data)
        {
            int id = 0;
            // id starts at 0 and keeps that value if GetBodyID does not set it.
            data.Elektrodenbody.GetBodyID(ref id);
            string name = string.Empty;
            // A failed description lookup is ignored, and the empty name then leads to the
            // fallback below.
            try
            {
                ZENLELIN.Utility.Datenmodell_VISI.MyVisiObjects.MyAsm.GetValueBySolidEntity(id, VDC_AM_FIELDS.AM_DESCRIPTION, out name);
            }
            catch
            {
            }
            // An empty description falls back to the fixed part name "Elektrode".
            if (string.IsNullOrEmpty(name))
                MessenPP.CalypsoZeiss.CalypsoDaten.PartName = "Elektrode";
            else
                MessenPP.CalypsoZeiss.CalypsoDaten.PartName = name;

            // Refreshes the current workfile information before its VisiFile is checked.
            ZENLELIN.Utility.Datenmodell_VISI.MyCurrentVisiFile.getFileNameAndDirFromOpenedWkf();
            if (ZENLELIN.Utility.Datenmodell_VISI.MyCurrentVisiFile.VisiFile == null)
                MessenPP.CalypsoZeiss.CalypsoDaten.FullCADFileName = "Kein_CADFile";
            else
                MessenPP.CalypsoZeiss.CalypsoDaten.FullCADFileName = ZENLELIN.Utility.Datenmodell_VISI.MyCurrentVisiFile.VisiFile.FullName;
        }

        /// <summary>
        /// Decides whether the face counts as round: it takes the largest arc or circle radius on
        /// the outer loop, converts it to a scaled diameter and compares that with the given
        /// largest side.
        /// </summary>
        private static bool prüfeAufRund(VISIFace topFace, double maxDimension)
        {
            // Radii are rounded to 10 decimals before comparing, which smooths out tiny numeric
            // differences.
            int rundung = 10;
            VISIList lstOuterLoopEdges = null;

            // The loop collection is read from index 1 to Count; if more than one loop is marked
            // outer, the last one wins.
            for (int i = 1; i <= topFace.Loops.Count; i++)
            {
                VISILoop currentLoop = topFace.Loops.Item(i);

                if (currentLoop.Type == VLOOP_TYPES.LT_OUTER)
                    lstOuterLoopEdges = currentLoop.Edges;
            }

            // A face without an outer loop cannot be classified and raises an exception.
            if (lstOuterLoopEdges == null)
                throw new Exception("Es konnten keine Aussenkanten zur Topfläche gefunden werden");

            // Edges that are neither of the two handled types do not change the maximum; a face
            // with only straight edges keeps 0 and is not round.
            double radiusMax = 0.0;
            for (int i = 1; i <= lstOuterLoopEdges.Count; i++)
            {
                VISIEdge currentEdge = lstOuterLoopEdges.Item(i) as VISIEdge;

                // Type 5 edges are read as VISIArc and type 4 edges as VISICircle; only their
                // radii are used.
                if (currentEdge.WireElement.Type == 5)
                {
                    VISIArc currentArc = currentEdge.WireElement.Data as VISIArc;
                    if (Math.Round(currentArc.Radius, rundung) > radiusMax)
                        radiusMax = Math.Round(currentArc.Radius, rundung);
                }
                else if (currentEdge.WireElement.Type == 4)
                {
                    VISICircle currentCircle = currentEdge.WireElement.Data as VISICircle;
                    if (Math.Round(currentCircle.Radius, rundung) > radiusMax)
                        radiusMax = Math.Round(currentCircle.Radius, rundung);
                }
            }

            // Uses the same ×1000 scale and 6-decimal rounding as the extents. Radius 0.005 gives
            // 10, which is below a 25 mm side and returns false.
            if (Math.Round(2 * radiusMax * 1000, 6) >= maxDimension)
                return true;

            return false;
        }

        /// <summary>
        /// Returns true only when the assembly manager reports the body as an electrode; every
        /// other body type returns false.
        /// </summary>
        private static bool ermittleElemtTyp(DatenModell.MessProjekt data)
        {
            int solidID = -1;
            data.Elektrodenbody.GetBodyID(ref solidID);
            // A body ID still at -1 means no solid was found, and an exception with no message is
            // thrown.
            if (solidID == -1) { throw new Exception(); }

            VISIAssemblyManager VISIAsmMgr = new VISIAssemblyManager();
            VDC_AM_BODYTYPES element = VDC_AM_BODYTYPES.AM_BODY_OTHER;
            VISIAsmMgr.GetTypeBySolidEntity1(solidID, out element);

            // element starts as AM_BODY_OTHER, so if no type is written out the result is false.
            if (element != VDC_AM_BODYTYPES.AM_BODY_ELECTRODE)
                return false;

            return true;
        }

        /// <summary>
        /// Collects the finish, semi-finish and rough undersize texts of the solid in that order,
        /// skipping empty ones. It returns ["0"] when all three are empty, so the result always has
        /// at least one entry.
        /// </summary>
        private static List<string> ermittleUntermass(DatenModell.MessProjekt data)
        {
            int solidID = -1;
            data.Elektrodenbody.GetBodyID(ref solidID);
            if (solidID == -1) { throw new Exception(); }

            VISIAssemblyManager VISIAsmMgr = new VISIAssemblyManager();
            List<string> uMaßListe = new List<string>();

            // Each field is read into its own string, and only non-empty values are kept, so the
            // list can hold one, two or three entries.
            string finish = string.Empty;
            VISIAsmMgr.GetValueBySolidEntity(solidID, VDC_AM_FIELDS.AM_FINISH, out finish);
            if (!string.IsNullOrEmpty(finish))
                uMaßListe.Add(finish);

            string semi = string.Empty;
            VISIAsmMgr.GetValueBySolidEntity(solidID, VDC_AM_FIELDS.AM_SEMIFINISH, out semi);
            if (!string.IsNullOrEmpty(semi))
                uMaßListe.Add(semi);

            string rough = string.Empty;
            VISIAsmMgr.GetValueBySolidEntity(solidID, VDC_AM_FIELDS.AM_ROUGH, out rough);
            if (!string.IsNullOrEmpty(rough))
                uMaßListe.Add(rough);

            // The "0" placeholder is what ermittleDatenFuerZK tests for when deciding to append
            // the configured undersizes.
            if (uMaßListe.Count == 0)
            {
                string nullVal = Convert.ToString(0);
                uMaßListe.Add(nullVal);
            }

            return uMaßListe;
        }

        /// <summary>
        /// Returns the solid's description field, which may be empty; the ZK and measuring writers
        /// use it as the element name.
        /// </summary>
        private static string ermittleElementName(DatenModell.MessProjekt data)
        {
            int solidID = -1;
            data.Elektrodenbody.GetBodyID(ref solidID);
            if (solidID == -1) { throw new Exception(); }

            VISIAssemblyManager VISIAsmMgr = new VISIAssemblyManager();
            string name = "";
            VISIAsmMgr.GetValueBySolidEntity(solidID, VDC_AM_FIELDS.AM_DESCRIPTION, out name);

            return name;
        }

        /// <summary>
        /// Returns the solid's material field, used only for ZKDaten.gewähltesMaterial.
        /// </summary>
        private static string ermittleElementMaterialName(DatenModell.MessProjekt data)
        {
            int solidID = -1;
            data.Elektrodenbody.GetBodyID(ref solidID);
            if (solidID == -1) { throw new Exception(); }

            VISIAssemblyManager VISIAsmMgr = new VISIAssemblyManager();
            string name = "";
            VISIAsmMgr.GetValueBySolidEntity(solidID, VDC_AM_FIELDS.AM_MATERIAL, out name);

            return name;
        }

        /// <summary>
        /// Writes any enabled CAD models and then the measuring program, whose suffix comes from
        /// the configuration. Several CAD formats may be written at once.
        /// </summary>
        private static List<System.IO.FileInfo> speichereWenzel(string filename, DatenModell.MessProjekt MessP)
        {
            if (!MessP.HatMesspunkte)
                throw new ArgumentException("Es müssen zuvor Messpunkte gesetzt sein.");

            List<System.IO.FileInfo> neueFiles = new List<System.IO.FileInfo>();
            string fullFilenameWenzelCenter = DatenModell.Utility.StringHelper.ChangeSuffix(filename, DatenModell.globalConfigWenzel.DateiendungMessen);
            MessenPP.IPP exportPP = new MessenPP.Wenzel_Messen();
            // The three flags are checked independently, just as in speichereWenzelDmis.
            if (DatenModell.globalConfigWenzel.CADModelSchreibenIGES)
            {
                string cadFilename = DatenModell.Utility.StringHelper.ChangeSuffix(filename, ".igs");
                speichereIGES(cadFilename, MessP);
                neueFiles.Add(new System.IO.FileInfo(cadFilename));
            }
            if (DatenModell.globalConfigWenzel.CADModelSchreibenStep)
            {
                string cadFilename = DatenModell.Utility.StringHelper.ChangeSuffix(filename, ".stp");
                speichereSTEP(cadFilename, MessP);
                neueFiles.Add(new System.IO.FileInfo(cadFilename));
            }
            if (DatenModell.globalConfigWenzel.CADModelSchreibenSat)
            {
                string cadFilename = DatenModell.Utility.StringHelper.ChangeSuffix(filename, ".sat");
                speichereSAT(cadFilename, MessP);
                neueFiles.Add(new System.IO.FileInfo(cadFilename));
            }
            // The program file is exported last and listed after all CAD files.
            exportPP.export(fullFilenameWenzelCenter, MessP);
            neueFiles.Add(new System.IO.FileInfo(fullFilenameWenzelCenter));
            return neueFiles;
        }

        /// <summary>
        /// Same layout as speichereWenzel, with the measuring exporter and configuration of this
        /// format.
        /// </summary>
        private static List<System.IO.FileInfo> speichereMitutoyo(string filename, DatenModell.MessProjekt MessP)
        {
            if (!MessP.HatMesspunkte)
                throw new ArgumentException("Es müssen zuvor Messpunkte gesetzt sein.");

            List<System.IO.FileInfo> neueFiles = new List<System.IO.FileInfo>();
            // The program suffix is read from this format's configuration; the CAD files below use
            // fixed suffixes.
            string fullFilenameMitutoyo = DatenModell.Utility.StringHelper.ChangeSuffix(filename, DatenModell.globalConfigMitutoyo.DateiendungMessen);
            MessenPP.IPP exportPP = new MessenPP.Mitutoyo_Messen();

            if (DatenModell.globalConfigMitutoyo.CADModelSchreibenIGES)
            {
                string cadFilename = DatenModell.Utility.StringHelper.ChangeSuffix(filename, ".igs");
                speichereIGES(cadFilename, MessP);
                neueFiles.Add(new System.IO.FileInfo(cadFilename));
            }
            if (DatenModell.globalConfigMitutoyo.CADModelSchreibenStep)
            {
                string cadFilename = DatenModell.Utility.StringHelper.ChangeSuffix(filename, ".stp");
                speichereSTEP(cadFilename, MessP);
                neueFiles.Add(new System.IO.FileInfo(cadFilename));
            }
            if (DatenModell.globalConfigMitutoyo.CADModelSchreibenSat)
            {
                string cadFilename = DatenModell.Utility.StringHelper.ChangeSuffix(filename, ".sat");
                speichereSAT(cadFilename, MessP);
                neueFiles.Add(new System.IO.FileInfo(cadFilename));
            }
            exportPP.export(fullFilenameMitutoyo, MessP);
            neueFiles.Add(new System.IO.FileInfo(fullFilenameMitutoyo));
            return neueFiles;
        }
    }
}
