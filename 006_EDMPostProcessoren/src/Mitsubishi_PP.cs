/*
 * Exports the chosen electrodes of an EDM project into a folder of machine files: an .edm file
 * that lists tool and workpiece model names, a Main.nc program with positions, tool numbers and
 * workpieces, and Parasolid .x_t models taken from a running VISI session. The three-argument
 * exportierePP first prunes the project tree down to the selected electrodes and then hands over
 * to the two-argument overload, which runs the steps in a fixed order: derive paths, create
 * folders, build logical electrodes with consecutive tool numbers, write both text files, then
 * export geometry. The logical electrode list and the tool counter are instance state that the
 * first steps fill and the later steps read. Each written text file is recorded in erzeugteFiles,
 * which is returned.
 */
using ZENLELIN.BaseGeo;
using ZENLELIN.Utility.Datenmodell_VISI;
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using VisiElektrodeData;
using EDM_PostProcessoren.Mitsubishi;

namespace EDM_PostProcessoren
{
    public class Mitsubishi_PP : EDM_PP_V2
    {
        #region deklarationen

        /// <summary>
        /// Set by ermittlePfade; every folder and file path below is built from it, so it must be
        /// filled before any other step runs.
        /// </summary>
        private string pfadZuEDMProjekt;
        /// <summary>
        /// Export file name without extension, used both as the project folder name and as the .edm
        /// file name.
        /// </summary>
        private string nameEDMProjekt;
        private static string workpieceDirName = "workpiece";
        private static string elektrodenDirName = "electrodes";
        private static string mainProgrammDirName = "Program";
        private static string mainProgrammFilename = "Main.nc";
        /// <summary>
        /// Collects the .edm and Main.nc files as they are written; the .x_t models are not added
        /// here.
        /// </summary>
        private List<FileInfo> erzeugteFiles;

        /// <summary>
        /// One entry per non-empty EDM set, filled by erstelleLogEleAusWerkstueck and read by both
        /// file writers in the same order, so tool numbers agree between the .edm file and Main.nc.
        /// </summary>
        private List<LogEle> logischeElektroden;

        /// <summary>
        /// The folder paths join parts with a backslash and are only valid after ermittlePfade has
        /// run.
        /// </summary>
        internal string VollerPfadZuElektrodenModelle => pfadZuEDMProjekt + "\\" + elektrodenDirName;
        internal string VollerPfadZuWerkstueckModelle => pfadZuEDMProjekt + "\\" + workpieceDirName;
        internal string VollerPfadZuMainProgramm => pfadZuEDMProjekt + "\\" + mainProgrammDirName;


        #endregion deklarationen

        /// <summary>
        /// Legt fest in welchem Tool die Elektrode beginnt
        /// </summary>
        private int nextFreeToolnumber = 11;

        public Mitsubishi_PP()
        {
            erzeugteFiles = new List<FileInfo>();
            logischeElektroden = new List<LogEle>();
        }

        /// <summary>
        /// Führt den eigentlichen Export durch
        /// Als erstes wird das EDM-File geschrieben
        /// Danach wird das Verfahrensprogramm geschrieben
        /// Nach beendigung des PP-Exports wird eine Liste der Erstellten Files zurückgegeben.
        /// </summary>
        /// <param name="p">Projekt welches exportiert werden soll</param>
        /// <param name="FileNameforExport">Filename von dem export</param>
        /// <returns>Liste der Erstellten Files</returns>
        public List<FileInfo> exportierePP(Projekt p, string FileNameforExport, string[] SelectedElektrodeNames)
        {
            // The pruning below works bottom-up: electrodes are dropped from sets, then emptied
            // sets from groups, then emptied groups from workpieces, then emptied workpieces from
            // the project.
            Projekt currentProject = p;
            List<Werkstueck> itemsNotExportet = new List<Werkstueck>();
            foreach (Werkstueck ws in currentProject.Werkstuecke)
            {
                List<EDM_Group> groupsNotExported = new List<EDM_Group>();
                foreach (EDM_Group group in ws.EdmGruppen)
                {
                    List<EDM_Set> setNotExported = new List<EDM_Set>();
                    foreach (EDM_Set set in group.Edm_Sets)
                    {
                        // An electrode stays only if its myRohdaten.name exactly matches one of
                        // the selected names; Contains on the array uses default, case-sensitive
                        // string equality.
                        set.Elektroden.RemoveAll(ele => { return !SelectedElektrodeNames.Contains(ele.myRohdaten.name); });
                        if (set.Elektroden.Count == 0)
                            setNotExported.Add(set);
                    }
                    // Empty sets are removed after the loop rather than inside it, because
                    // changing Edm_Sets while it is being enumerated would make the foreach throw.
                    group.Edm_Sets.RemoveAll(set => setNotExported.Contains(set));
                    if (group.Edm_Sets.Count == 0)
                        groupsNotExported.Add(group);
                }
                ws.EdmGruppen.RemoveAll(group => groupsNotExported.Contains(group));
                if (ws.EdmGruppen.Count == 0)
                    itemsNotExportet.Add(ws);
            }
            // Example: a workpiece with one group of two sets, neither holding a selected
            // electrode, loses both sets and the group, and is then removed here, so it gets no W
            // entry and no .x_t model.
            currentProject.Werkstuecke.RemoveAll(item => itemsNotExportet.Contains(item));
            return exportierePP(currentProject, FileNameforExport);
        }

        /// <summary>
        /// The step order matters: paths must exist before folders, logical electrodes and tool
        /// numbers before either text file, and both text files are written even if the later
        /// geometry export is skipped or fails.
        /// </summary>
        public List<FileInfo> exportierePP(Projekt p, string FileNameforExport)
        {
            // Example: "C:\Export\Job1.edm" gives nameEDMProjekt "Job1" and the project folder
            // "C:\Export\Job1".
            ermittlePfade(FileNameforExport);
            erzeugeDirectorys();
            erstelleLogEleAusProjekt(p);
            erstelleEDMFile(p);
            erstelleEsperFile(p);
            erzeugeParasolids(p);
            return erzeugteFiles;
        }

        private void ermittlePfade(string fullFileNameExport)
        {
            nameEDMProjekt = Path.GetFileNameWithoutExtension(fullFileNameExport);
            pfadZuEDMProjekt = Path.GetDirectoryName(fullFileNameExport) + "\\" + nameEDMProjekt;
        }

        /// <summary>
        /// Creates the project folder and its electrodes, workpiece and Program subfolders;
        /// CreateDirectory leaves folders that already exist untouched.
        /// </summary>
        private void erzeugeDirectorys()
        {
            if (!Directory.Exists(pfadZuEDMProjekt))
            {
                Directory.CreateDirectory(pfadZuEDMProjekt);
            }
            Directory.CreateDirectory(VollerPfadZuElektrodenModelle);
            Directory.CreateDirectory(VollerPfadZuWerkstueckModelle);
            Directory.CreateDirectory(VollerPfadZuMainProgramm);
        }

        private void erstelleLogEleAusProjekt(Projekt p)
        {
            foreach (Werkstueck w in p.Werkstuecke)
            {
                erstelleLogEleAusWerkstueck(w);
            }
        }

        /// <summary>
        /// Builds one LogEle per set that has electrodes; the exemplar counts, names and oversizes
        /// all come from the first electrode of the set.
        /// </summary>
        private void erstelleLogEleAusWerkstueck(Werkstueck ws)
        {
            foreach (EDM_Group g in ws.EdmGruppen)
            {
                foreach (EDM_Set s in g.Edm_Sets)
                {
                    if (s.Elektroden.Count >= 1)
                    {
                        LogEle tmpLogEle = new LogEle(s, ws);
                        Electrode e = s.Elektroden.First();
                        // Tool numbers are handed out from the shared counter in the stage order
                        // roughing, semifinishing, finishing, polishing. Example: with the counter
                        // at 11 and counts 2, 0, 1, 1, roughing gets 11 and 12, finishing 13,
                        // polishing 14, and the next set starts at 15.
                        for (int i = 0; i < e.AnzahlSchruppelektroden; i++)
                        {
                            // Each exemplar carries the oversize of its own stage from the
                            // electrode's technology data.
                            var tmpEleEx = new EleExemplar(TechTyp.Schruppen, nextFreeToolnumber.ToString(), e.myRohdaten.name, e.myTechnologiedaten.roughing_oversize);
                            nextFreeToolnumber++;
                            tmpLogEle.Schruppelektroden.Add(tmpEleEx);
                        }
                        for (int i = 0; i < e.AnzahlVorschlichtelektroden; i++)
                        {
                            var tmpEleEx = new EleExemplar(TechTyp.Vorschlichten, nextFreeToolnumber.ToString(), e.myRohdaten.name, e.myTechnologiedaten.semifinishing_oversize);
                            nextFreeToolnumber++;
                            tmpLogEle.Vorschlichtelektroden.Add(tmpEleEx);
                        }
                        for (int i = 0; i < e.AnzahlSchlichtelektroden; i++)
                        {
                            var tmpEleEx = new EleExemplar(TechTyp.Schlichten, nextFreeToolnumber.ToString(), e.myRohdaten.name, e.myTechnologiedaten.finishing_oversize);
                            nextFreeToolnumber++;
                            tmpLogEle.SchlichtElektroden.Add(tmpEleEx);
                        }
                        for (int i = 0; i < e.AnzahlPolierelektroden; i++)
                        {
                            var tmpEleEx = new EleExemplar(TechTyp.Polieren, nextFreeToolnumber.ToString(), e.myRohdaten.name, e.myTechnologiedaten.polishing_oversize);
                            nextFreeToolnumber++;
                            tmpLogEle.Polierelektroden.Add(tmpEleEx);
                        }
                        // Every electrode of the set adds its position, so a set with three
                        // electrodes gives three position lines in Main.nc that all share the same
                        // tool exemplars.
                        foreach (Electrode ee in s.Elektroden)
                        {
                            tmpLogEle.Positionsdaten.Add(ee.myPositionsdaten);
                        }
                        logischeElektroden.Add(tmpLogEle);
                    }
                }
            }
        }

        //Methoden
        private void erstelleEDMFile(Projekt p)
        {
            // Each entry in the .edm file is a block of four lines: a bracketed key, the model
            // file name, and fixed SET and TYPE lines.
            List<string> myZeilen = new List<string>();

            // A fixed T01 block pointing to dummy.x_t is written before the real tool blocks.
            myZeilen.Add("[T01]");
            myZeilen.Add("MODELNAME=dummy.x_t");
            myZeilen.Add("SET = 1");
            myZeilen.Add("TYPE=2");

            // Each exemplar gets its own [T<number>] block, so a stage with two exemplars appears
            // twice, with different tool numbers.
            foreach (LogEle loglele in logischeElektroden)
            {
                foreach (EleExemplar ele in loglele.AlleExemplare)
                {
                    ErstelleZeilenfuerEinEleExemplar(myZeilen, ele);
                }
            }

            // Workpieces are numbered from 1 in project order, the same numbering used for /DEF-W
            // and by bestimmeWerkstücknummer, so W keys match across both files.
            int indexW = 1;
            foreach (Werkstueck w in p.Werkstuecke)
            {
                string Zeile1 = "[W" + indexW + "]";
                // The model name is built from the workpiece name, the same name
                // exportiereWerkstücke uses for the .x_t file it writes.
                string Zeile2 = "MODELNAME=" + w.Name + ".x_t";
                string Zeile3 = "SET = 1";
                string Zeile4 = "TYPE=2";

                myZeilen.Add(Zeile1);
                myZeilen.Add(Zeile2);
                myZeilen.Add(Zeile3);
                myZeilen.Add(Zeile4);
                indexW++;
            }

            // The .edm file sits inside the project folder under the project name; WriteAllLines
            // replaces any earlier file of that name.
            var edmFilename = pfadZuEDMProjekt + "\\" + nameEDMProjekt + ".edm";
            System.IO.File.WriteAllLines(edmFilename, myZeilen.ToArray());
            erzeugteFiles.Add(new FileInfo(edmFilename));
        }

        /// <summary>
        /// Appends the four-line block for one exemplar, keyed by its tool number.
        /// </summary>
        private static void ErstelleZeilenfuerEinEleExemplar(List<string> Zeilen, EleExemplar exemplar)
        {
            string Zeile1 = "[T" + exemplar.Toolnummer + "]";
            string Zeile2 = "MODELNAME=" + exemplar.NameVisiElektrode + ".x_t";
            string Zeile3 = "SET = 1";
            string Zeile4 = "TYPE=2";

            Zeilen.Add(Zeile1);
            Zeilen.Add(Zeile2);
            Zeilen.Add(Zeile3);
            Zeilen.Add(Zeile4);
        }


        /// <summary>
        /// Writes Main.nc as three definition blocks in order, /DEF-P2 with one line per electrode
        /// position, /DEF-T with one line per tool exemplar, /DEF-W with one line per workpiece,
        /// and ends the program with "%".
        /// </summary>
        private void erstelleEsperFile(Projekt p)
        {
            List<string> myZeilen = new List<string>();
            myZeilen.Add("PTN=C");
            myZeilen.Add("/DEF-P2");

            foreach (LogEle loglele in logischeElektroden)
            {
                //jetzt die Ptn- Positionen erstellen
                string[] ptn = erstelleEsperPositionenAusLogEle(loglele, p);
                myZeilen.AddRange(ptn);
            }

            myZeilen.Add("/DEF-T");
            string tElement = "T";
            // Suffix appended to every T and W entry; for example tool 11 becomes "T11Q0N0P6" and
            // the second workpiece "W2Q0N0P6".
            string fixFollowFrame = "Q0N0P6";
            foreach (LogEle loglele in logischeElektroden)
            {
                foreach (EleExemplar ele in loglele.AlleExemplare)
                {
                    string Toolnummer = tElement + ele.Toolnummer + fixFollowFrame;
                    myZeilen.Add(Toolnummer);
                }
            }

            myZeilen.Add("/DEF-W");
            int indexW = 1;
            foreach (Werkstueck w in p.Werkstuecke)
            {
                string workplaneProduct = "W" + indexW + fixFollowFrame;
                indexW++;
                myZeilen.Add(workplaneProduct);
            }
            myZeilen.Add("%");

            var mainProgramFilename = VollerPfadZuMainProgramm + "\\" + mainProgrammFilename;
            System.IO.File.WriteAllLines(mainProgramFilename, myZeilen.ToArray());
            erzeugteFiles.Add(new FileInfo(mainProgramFilename));
        }

        /// <summary>
        /// Builds one program line per position of the logical electrode, each starting with the
        /// workpiece key, followed by start point, rotation, end point, tool list, undersize list
        /// and the fixed trailing commands.
        /// </summary>
        private string[] erstelleEsperPositionenAusLogEle(LogEle mylogele, Projekt p)
        {
            // A dedicated NumberFormatInfo forces "." as decimal separator whatever the current
            // culture, and "F3" always writes three decimals.
            System.Globalization.NumberFormatInfo nfi = new System.Globalization.NumberFormatInfo();
            nfi.NumberDecimalSeparator = ".";

            //feste Esper-Befehle die hinter jeder Zeile eingefügt werden
            string fixed3 = "";
            string fixed4 = "M55(20)";
            string fixed6 = "NB1";

            //alle PTN-Zeilen werden hier gesammelt
            List<string> aktuelleZeilen = new List<string>();

            //bestimmte das Werkstück zur logischen Elektrode
            string Werkstückabhängig = bestimmeWerkstücknummer(mylogele, p);

            //zeilenweise durch den ELE-Sting wandern und in NC Code umsetzen
            foreach (ElePositionsdaten elepos in mylogele.Positionsdaten)
            {
                string ptnZeile = "";
                ptnZeile += Werkstückabhängig;

                // Example line: start (10, 5, 20) mm, rotation 90°, end (10, 5, 0) mm gives
                // "W1SX10.000SY5.000SZ20.000SC-90.000X10.000Y5.000Z0.000" before the T part; the
                // rotation is written with its sign flipped.
                var tmpTupel = elepos.getStart2PunktInMM();
                ptnZeile += "SX" + tmpTupel.Item1.ToString("F3", nfi);
                ptnZeile += "SY" + tmpTupel.Item2.ToString("F3", nfi);
                ptnZeile += "SZ" + tmpTupel.Item3.ToString("F3", nfi);
                ptnZeile += "SC" + (-elepos.RotationswinkelInGrad).ToString("F3", nfi);

                tmpTupel = elepos.getEndPunktInMM();
                ptnZeile += "X" + tmpTupel.Item1.ToString("F3", nfi);
                ptnZeile += "Y" + tmpTupel.Item2.ToString("F3", nfi);
                ptnZeile += "Z" + tmpTupel.Item3.ToString("F3", nfi);
                ptnZeile += fixed3;
                // Tracks whether a tool number has already been written, so that a comma goes only
                // between entries and never before the first.
                bool schonElektrode = false;
                //für das T
                ptnZeile += "T";
                // Only the first exemplar of each stage is named here, so the extra exemplars
                // counted for a stage appear in the .edm file and in /DEF-T but not in the
                // position lines.
                if (mylogele.Schruppelektroden.Count > 0)
                {
                    var tmp = mylogele.Schruppelektroden.First();
                    ptnZeile += tmp.Toolnummer;
                    schonElektrode = true;
                }
                if (mylogele.Vorschlichtelektroden.Count > 0)
                {
                    var tmp = mylogele.Vorschlichtelektroden.First();
                    if (schonElektrode) ptnZeile += ",";
                    ptnZeile += tmp.Toolnummer;
                    schonElektrode = true;
                }
                if (mylogele.SchlichtElektroden.Count > 0)
                {
                    var tmp = mylogele.SchlichtElektroden.First();
                    if (schonElektrode) ptnZeile += ",";
                    ptnZeile += tmp.Toolnummer;
                    schonElektrode = true;
                }
                if (mylogele.Polierelektroden.Count > 0)
                {
                    var tmp = mylogele.Polierelektroden.First();
                    if (schonElektrode) ptnZeile += ",";
                    ptnZeile += tmp.Toolnummer;
                    schonElektrode = true;
                }
                //für das R
                schonElektrode = false;
                ptnZeile += "R";
                if (mylogele.Schruppelektroden.Count > 0)
                {
                    var tmp = mylogele.Schruppelektroden.First();
                    ptnZeile += tmp.getUndersizeInMM().ToString("F3", nfi);
                    schonElektrode = true;
                }
                if (mylogele.Vorschlichtelektroden.Count > 0)
                {
                    var tmp = mylogele.Vorschlichtelektroden.First();
                    if (schonElektrode) ptnZeile += ",";
                    ptnZeile += tmp.getUndersizeInMM().ToString("F3", nfi);
                    schonElektrode = true;
                }
                if (mylogele.SchlichtElektroden.Count > 0)
                {
                    var tmp = mylogele.SchlichtElektroden.First();
                    if (schonElektrode) ptnZeile += ",";
                    ptnZeile += tmp.getUndersizeInMM().ToString("F3", nfi);
                    schonElektrode = true;
                }
                if (mylogele.Polierelektroden.Count > 0)
                {
                    var tmp = mylogele.Polierelektroden.First();
                    if (schonElektrode) ptnZeile += ",";
                    ptnZeile += tmp.getUndersizeInMM().ToString("F3", nfi);
                    schonElektrode = true;
                }

                // If the electrode has no exemplars at all, the line still contains a bare "T" and
                // "R" before these fixed commands.
                ptnZeile += fixed4;
                ptnZeile += fixed6;
                aktuelleZeilen.Add(ptnZeile);
            }
            return aktuelleZeilen.ToArray();
        }

        /// <summary>
        /// Gives "W" plus the 1-based index of the electrode's workpiece in the project list; a
        /// workpiece that is not in the list yields "W0", since IndexOf returns -1.
        /// </summary>
        private string bestimmeWerkstücknummer(LogEle mylogele, Projekt p)
        {
            Werkstueck myWS = mylogele.MyWerkstück;
            int position = p.Werkstuecke.IndexOf(myWS);
            return "W" + (position + 1).ToString();
        }
        /// <summary>
        /// Erzeugt die benötigten Parasolids-Dateien für die Elektroden und für die Werkstücke
        /// </summary>
        /// <param name="p">Projekt aus welchem die Dateien erzeugt werden sollen.</param>
        private void erzeugeParasolids(Projekt p)
        {
            // If no VISI process runs or any needed body cannot be found, the geometry export is
            // skipped without a message, while the text files already written stay in place.
            if (VisiOffen() == false) { return; }
            if (richtigeDateiGeladen(p) == false) { return; }


            // Electrodes and workpieces are tried separately, so a failure in one still lets the
            // other export; errors are shown in a message box and not rethrown, so exportierePP
            // returns normally.
            try
            {
                exportiereElektroden(p);
            }
            catch (Exception e)
            {
                MessageBox.Show("Fehler beim ParasolidExport für die Elektroden\n" + e.Message);
            }

            try
            {
                exportiereWerkstücke(p);
            }
            catch (Exception e)
            {
                MessageBox.Show("Fehler beim ParasolidExport für das Werkstück\n" + e.Message);
            }

        }

        /// <summary>
        /// Exports one model per set, taken from the set's first electrode; an empty set would make
        /// First throw, which the caller's catch turns into a message.
        /// </summary>
        private void exportiereElektroden(Projekt p)
        {
            foreach (var we in p.Werkstuecke)
            {
                foreach (var group in we.EdmGruppen)
                {
                    foreach (var set in group.Edm_Sets)
                    {

                        Electrode ele = set.Elektroden.First();
                        exportiereEineElektrode(ele);
                    }
                }
            }
        }

        /// <summary>
        /// Copies the electrode body, moves the copy from the reference workplane origin to the
        /// electrode end point, applies the workplane matrix unless the reference is "Absolut",
        /// exports it as Parasolid and deletes the copy, so the body in the open model is not
        /// moved.
        /// </summary>
        private void exportiereEineElektrode(Electrode ele)
        {
            VISICAD.VISIExport exportSteuerung = new VISICAD.VISIExport();
            VISICAD.VISIList List = new VISICAD.VISIList();
            var solidFac = new VISICAD.VISISolidFactory();

            var myVisiWorkPlaneShift = new VISICAD.VISIWorkPlane();
            var myVisiWorkPlane = new VISICAD.VISIWorkPlane();
            VISICAD.VISIMatrix matA = new VISICAD.VISIMatrix();
            VISICAD.VISIMatrix matB = new VISICAD.VISIMatrix();

            myVisiWorkPlaneShift.GetByName(ele.myWorkplanedaten.reference_workplane);
            myVisiWorkPlaneShift.WorkPlaneWorld(out matA, out matB);

            myVisiWorkPlane.GetByName(ele.myWorkplanedaten.wpl_name);
            var tupel = ele.myPositionsdaten.getEndPunktInMM();
            var workplaneShift = myVisiWorkPlaneShift.Origin;

            // The end point comes in millimetres and is scaled by 0.001 before subtracting.
            // Example: origin X 0.1 and end point X 20 mm give tmpX = 0.1 - 0.02 = 0.08.
            double tmpX = workplaneShift.X - tupel.Item1 * 0.001;
            double tmpY = workplaneShift.Y - tupel.Item2 * 0.001;
            double tmpZ = workplaneShift.Z - tupel.Item3 * 0.001;

            VISICAD.VISIBody gib = new VISICAD.VISIBody();
            gib.GetBodyFromID(int.Parse(ele.myGeometriedaten.FK_BODYID));

            VISICAD.VISIBody orgKörper = new VISICAD.VISIBody();
            solidFac.Copy(gib);
            orgKörper = solidFac.Result;
            solidFac.ManualUndo = 1;

            List.Init(1, 7);
            List.AddItem(orgKörper);

            VISICAD.VISIVector transVector = new VISICAD.VISIVector();
            // TranslateBodies takes a direction and a distance, so the offset vector is split into
            // its length and its normalised direction.
            Vektor v = new Vektor(tmpX, tmpY, tmpZ);
            var laenge = v.Betrag;
            var vector = v.getNormVector();
            transVector.Put(vector.CX, vector.CY, vector.CZ);

            solidFac.TranslateBodies(List, transVector, laenge);
            if (ele.myWorkplanedaten.reference_workplane != "Absolut")
            {
                solidFac.WorkMatrix = matA;
                solidFac.ApplyMatrix(List);
            }

            // The model file is named after the electrode's myRohdaten.name and written to the
            // electrodes folder.
            var fileNameEle = VollerPfadZuElektrodenModelle + "\\" + ele.myRohdaten.name + ".x_t";
            exportSteuerung.TopolList = List;
            exportSteuerung.FileName = fileNameEle;
            exportSteuerung.FileType = VISICAD.VEP_TYPES.VEP_PARASOLID;
            exportSteuerung.Export();

            // The copy is deleted and undo mode reset before the error check, so the copy is
            // removed even when the export reported an error.
            solidFac.Delete(orgKörper);
            solidFac.ManualUndo = 0;
            MyVisiObjects.MyAppl.UpdateSolidsOnScreen();
            // A non-zero LastError is turned into an exception that erzeugeParasolids catches and
            // reports.
            if (exportSteuerung.LastError != 0)
            {
                throw new Exception("Die CAD-Datei für die Elektrode wurde nicht exportiert");
            }
        }

        /// <summary>
        /// Writes one .x_t per workpiece, named after the workpiece like its MODELNAME line in the
        /// .edm file, using the workpiece's own reference workplane.
        /// </summary>
        private void exportiereWerkstücke(Projekt p)
        {
            //Export der Werkstücke als X_T
            foreach (var we in p.Werkstuecke)
            {
                var fileNameWerkstück = VollerPfadZuWerkstueckModelle + "\\" + we.Name + ".x_t";
                var workPlaneName = we.Reference_Workplane;
                exportiereEinWerkstück(we, fileNameWerkstück, workPlaneName);
            }
        }

        /// <summary>
        /// Copies every body of the workpiece into one list and exports them together as a single
        /// Parasolid file; unlike the electrode export, the copies are not translated, only
        /// transformed by the workplane matrix when it is not "Absolut".
        /// </summary>
        private void exportiereEinWerkstück(Werkstueck ws, string fileNameWerkstück, string workPlaneName)
        {
            //Workplane setzen
            VISICAD.VISIExport exportSteuerung = new VISICAD.VISIExport();
            VISICAD.VISIList List = new VISICAD.VISIList();
            var solidFac = new VISICAD.VISISolidFactory();

            VISICAD.VISIWorkPlane myVisiWorkPlaneShift = new VISICAD.VISIWorkPlane();
            VISICAD.VISIMatrix matA = new VISICAD.VISIMatrix();
            VISICAD.VISIMatrix matB = new VISICAD.VISIMatrix();

            myVisiWorkPlaneShift.GetByName(workPlaneName);
            myVisiWorkPlaneShift.WorkPlaneWorld(out matA, out matB);

            solidFac.ManualUndo = 1;
            List.Init(1, 7);
            foreach (string bodyStrID in ws.BodyIDs)
            {
                int BodyID = int.Parse(bodyStrID);
                VISICAD.VISIBody körper = new VISICAD.VISIBody();
                körper.GetBodyFromID(BodyID);
                VISICAD.VISIBody orgKörper = new VISICAD.VISIBody();
                solidFac.Copy(körper);
                orgKörper = solidFac.Result;
                List.AddItem(orgKörper);
            }
            if (workPlaneName != "Absolut")
            {
                solidFac.WorkMatrix = matA;
                solidFac.ApplyMatrix(List);
            }
            exportSteuerung.TopolList = List;
            exportSteuerung.FileName = fileNameWerkstück;
            exportSteuerung.FileType = VISICAD.VEP_TYPES.VEP_PARASOLID;
            exportSteuerung.Export();
            // VISIList is indexed from 1 here, so the loop runs from 1 to Count to delete every
            // copy made above.
            for (int i = 1; i <= List.Count; i++)
            {
                solidFac.Delete(List.Item(i));
            }
            solidFac.ManualUndo = 0;
            MyVisiObjects.MyAppl.UpdateSolidsOnScreen();
            // As with electrodes, cleanup happens before the error check, and the exception is
            // caught and shown by erzeugeParasolids.
            if (exportSteuerung.LastError != 0)
            {
                throw new Exception("Das Werkstück wurde nicht exportiert");
            }
        }

        /// <summary>
        /// Returns false at the first body ID of a workpiece or electrode that cannot be found in
        /// VISI; a project with no IDs at all passes.
        /// </summary>
        private bool richtigeDateiGeladen(Projekt p)
        {
            bool alleGeladen = true;

            //erst einmal alle Dinge sammeln die geladen sein müssen

            List<string> allBodyIDs = getAlleBodyIDsAusProjekt(p);

            //jetzt prüfen ob die Dinge auch geladen sind

            foreach (var id in allBodyIDs)
            {
                if (EsExistiertEinBodyZurGegebenenID(id) == false)
                {
                    alleGeladen = false;
                    return alleGeladen;
                }
            }
            return alleGeladen;
        }

        /// <summary>
        /// A body only counts as present when it has at least one face; any exception, such as a
        /// non-numeric ID that int.Parse rejects, also yields false.
        /// </summary>
        private bool EsExistiertEinBodyZurGegebenenID(string bodyID)
        {
            try
            {
                VISICAD.VISIBody körper = new VISICAD.VISIBody();
                körper.GetBodyFromID(int.Parse(bodyID));

                if (körper.Faces.Count > 0)
                    return true; //Body existiert

                return false;
            }
            catch (Exception)
            {
                return false;
            }
        }

        /// <summary>
        /// Gathers all workpiece body IDs plus the body ID of each electrode from
        /// getAlleElektroden, which are the IDs the later export steps look up.
        /// </summary>
        private List<string> getAlleBodyIDsAusProjekt(Projekt p)
        {
            List<string> allBodyID = new List<string>();
            foreach (var ws in p.Werkstuecke)
            {
                allBodyID.AddRange(ws.BodyIDs.ToArray());
            }
            foreach (var ele in p.getAlleElektroden)
            {
                allBodyID.Add(ele.myGeometriedaten.FK_BODYID);
            }
            return allBodyID;
        }

        /// <summary>
        /// Checks only process names: any running process whose name starts with "visi", ignoring
        /// case, counts as an open VISI.
        /// </summary>
        private bool VisiOffen()
        {
            //Prozess finden
            Process visiProcess = Process.GetProcesses().FirstOrDefault(proc => proc.ProcessName.StartsWith("visi", StringComparison.CurrentCultureIgnoreCase));

            if (visiProcess == null)
            {
                return false;
            }
            else { return true; }
        }

    }
}
