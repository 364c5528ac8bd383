/*
 * Turns a project's electrodes into a spreadsheet with one row for each physical electrode copy,
 * numbered consecutively. Both exportierePP overloads store the project in currentP and pass an
 * electrode list to exportiereElektrodenListe. That method builds a table with a "Nummer" column
 * followed by the configured Spalten headers. For each distinct electrode name, createBasicZeile
 * fills a base row once. createExemplarLine then clones it for every roughing, semi-finishing,
 * finishing and polishing copy, adding the running number, a suffixed name, the stage's undersize
 * and the workpiece name. The static rowCount is shared state: createExemplarLine reads it while
 * the export loops advance it.
 */
using EDM_Datenmodell;
using GemeinsamePP_Klassen;
using ZENLELIN.BaseGeo;
using ReportFunktionen;
using System;
using System.Collections.Generic;
using System.Data;
using System.Globalization;
using System.IO;
using System.Linq;
using VisiElektrodeData;
using static edmLink_Configuration.ConfigReport;

namespace EDM_PostProcessoren
{
    public class Report_PP : EDM_PP_V2
    {
        /// <summary>
        /// Running row number written into column 0. It is static, so it is shared by all
        /// instances, and each export resets it to 1.
        /// </summary>
        private static int rowCount;
        /// <summary>
        /// Suffixes appended to the electrode name for each stage; createExemplarLine also compares
        /// against them to choose which oversize value to write.
        /// </summary>
        private const string schruppID = "-R";
        private const string vorSchlID = "-SF";
        private const string schlID = "-F";
        private const string polishID = "-P";
        /// <summary>
        /// Parses and prints with "." as the decimal separator regardless of the current culture,
        /// so "0.15" reads as 0.15 even where the culture uses a comma.
        /// </summary>
        private static NumberFormatInfo nbfiDecimalPoint;
        private Projekt currentP;
        static Report_PP()
        {
            rowCount = 0;
            nbfiDecimalPoint = new NumberFormatInfo();
            nbfiDecimalPoint.NumberDecimalSeparator = ".";
            nbfiDecimalPoint.NumberGroupSeparator = ",";
        }

        public List<FileInfo> exportierePP(Projekt p, string FileNameforExport, string[] SelectedElektrodeNames)
        {
            // Keeps the project electrodes whose name occurs in SelectedElektrodeNames; selected
            // names that match no electrode add nothing.
            List<Electrode> aq = p.getAlleElektroden.Where(ele => SelectedElektrodeNames.Contains(ele.myRohdaten.name)).ToList();
            // Must be set before the export, since createBasicZeile and createExemplarLine read
            // the project name and workpieces from it.
            currentP = p;

            exportiereElektrodenListe(FileNameforExport, aq);

            return new List<FileInfo>() { new FileInfo(FileNameforExport) };
        }

        public List<FileInfo> exportierePP(Projekt p, string FileNameforExport)
        {
            List<Electrode> e = p.getAlleElektroden;
            currentP = p;
            exportiereElektrodenListe(FileNameforExport, e);

            return new List<FileInfo>() { new FileInfo(FileNameforExport) };
        }

        private void exportiereElektrodenListe(string FileNameforExport, List<Electrode> elektrodenListe)
        {
            DataTable e = getBasicDatable();

            rowCount = 1;

            var doppelteEliminiert = new List<Electrode>();

            // Keeps only the first electrode for each name, so an electrode listed several times
            // produces its rows only once.
            foreach (var ele in elektrodenListe)
            {
                if (!doppelteEliminiert.Exists(E => E.myRohdaten.name.Equals(ele.myRohdaten.name)))
                {
                    doppelteEliminiert.Add(ele);
                }
            }

            foreach (Electrode ele in doppelteEliminiert)
            {
                // The base row is built once per electrode and cloned for each copy, so
                // stage-specific edits never leak between rows.
                string[] at = createBasicZeile(ele);
                // Example: "E1" with 2 roughing copies and 1 finishing copy yields "E1-R-1",
                // "E1-R-2" and "E1-F-1", numbered 1 to 3 if they are the first rows. An electrode
                // whose counts are all zero yields no row.
                for (int au = 0; au < ele.AnzahlSchruppelektroden; au++)
                {
                    var av = createExemplarLine(ele, at, au, schruppID);
                    e.Rows.Add(av);
                    rowCount++;
                }
                for (int aw = 0; aw < ele.AnzahlVorschlichtelektroden; aw++)
                {
                    var ax = createExemplarLine(ele, at, aw, vorSchlID);
                    e.Rows.Add(ax);
                    rowCount++;
                }
                for (int ay = 0; ay < ele.AnzahlSchlichtelektroden; ay++)
                {
                    var az = createExemplarLine(ele, at, ay, schlID);
                    e.Rows.Add(az);
                    rowCount++;
                }
                for (int ba = 0; ba < ele.AnzahlPolierelektroden; ba++)
                {
                    var bb = createExemplarLine(ele, at, ba, polishID);
                    e.Rows.Add(bb);
                    rowCount++;
                }
            }

            try
            {
                e.ExportToExcel(FileNameforExport);
            }
            catch (Exception bc)
            {
                // Any export failure is rethrown as a plain Exception with the same message, with
                // the original kept as InnerException.
                throw new Exception(bc.Message,bc);
            }
        }

        private string[] createBasicZeile(Electrode ele)
        {
            // Slot 0 is reserved for the row number, so table column i matches Spalten[i - 1].
            // Columns without a case below stay null.
            string[] basicZeile = new string[Spalten.Length + 1];

            for (int i = 0; i <= Spalten.Length; i++)
            {
                if (i != 0)
                {
                    if (Spalten[i - 1] == "Benennung")
                    {
                        basicZeile[i] = ele.myRohdaten.name;
                    }
                    else if (Spalten[i - 1] == "Abmessung")
                    {
                        // Convert.ToInt32 rounds to the nearest integer, with ties going to even,
                        // so 20.4 x 30.6 x 50.0 mm becomes "20x31x50".
                        basicZeile[i] = Convert.ToInt32(ele.myGeometriedaten.widthInMillimeter).ToString() + "x" + Convert.ToInt32(ele.myGeometriedaten.depthInMillimeter).ToString() + "x" + Convert.ToInt32(ele.myGeometriedaten.totalheigthInMillimeter).ToString();
                    }
                    else if (Spalten[i - 1] == "Material")
                    {
                        basicZeile[i] = ele.myRohdaten.material;
                    }
                    else if (Spalten[i - 1] == "Ref Ursprung")
                    {
                        basicZeile[i] = ele.myWorkplanedaten.reference_workplane;
                    }
                    else if (Spalten[i - 1] == "Notiz")
                    {
                        basicZeile[i] = ele.myRohdaten.comment;
                    }
                    else if (Spalten[i - 1] == "ProjektName")
                    {
                        basicZeile[i] = currentP.Name;
                    }
                }
            }

            return basicZeile;
        }

        private string[] createExemplarLine(Electrode ele, string[] basicZeile, int outerIndex, string typID)
        {
            string[] d = (string[])basicZeile.Clone();

            for (int i = 0; i <= Spalten.Length; i++)
            {
                if (i == 0)
                {
                    d[i] = rowCount.ToString();
                }
                else
                {
                    if (Spalten[i - 1] == "Benennung")
                    {
                        // Appends to the name already copied from the base row; outerIndex is
                        // zero-based, hence the + 1.
                        d[i] += typID + "-" + (outerIndex + 1);
                    }
                    else if (Spalten[i - 1] == "Untermaß")
                    {
                        if (typID == schruppID)
                        {
                            // The oversize string is parsed with "." as separator, multiplied by
                            // 1000 and rounded to three decimals, so "0.15" becomes "150". Text
                            // that cannot be parsed throws and stops the whole export.
                            d[i] = Math.Round(double.Parse(ele.myTechnologiedaten.roughing_oversize, nbfiDecimalPoint) * 1000, 3).ToString(nbfiDecimalPoint);
                        }
                        else if (typID == vorSchlID)
                        {
                            d[i] = Math.Round(double.Parse(ele.myTechnologiedaten.semifinishing_oversize, nbfiDecimalPoint) * 1000, 3).ToString(nbfiDecimalPoint);
                        }
                        else if (typID == schlID)
                        {
                            d[i] = Math.Round(double.Parse(ele.myTechnologiedaten.finishing_oversize, nbfiDecimalPoint) * 1000, 3).ToString(nbfiDecimalPoint);
                        }
                        else if (typID == polishID)
                        {
                            d[i] = Math.Round(double.Parse(ele.myTechnologiedaten.polishing_oversize, nbfiDecimalPoint) * 1000, 3).ToString(nbfiDecimalPoint);
                        }
                    }
                    else if (Spalten[i - 1] == "FormplattenName")
                    {
                        // Takes the first workpiece whose groups and sets contain an electrode
                        // with the same name. If several match, only the first counts; if none
                        // match, the cell is left empty.
                        Werkstueck w = currentP.Werkstuecke.FirstOrDefault(
                            werk => werk.EdmGruppen.Exists(group =>
                            group.Edm_Sets.Exists(set =>
                            set.Elektroden.Exists(elek => elek.myRohdaten.name.Equals(ele.myRohdaten.name)))));

                        if (w == null)
                        {
                            d[i] = string.Empty;
                        }
                        else
                        {
                            d[i] = w.Name;
                        }
                    }
                }
            }

            return d;
        }

        private static DataTable getBasicDatable()
        {
            DataTable d = new DataTable();

            d.Columns.Add("Nummer");

            foreach (var column in Spalten)
            {
                d.Columns.Add(column);
            }

            return d;
        }
    }
}
