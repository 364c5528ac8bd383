/*
 * Builds an Excel report of electrode exemplars, either for every project in a new DB or for a
 * single project. Each call first reloads the column list from the config file into the shared
 * Spalten field. It then builds the header and every row from that same list, so columns and
 * values follow the config order. Rows get a running number from 1, and the finished table goes to
 * ExportToExcel.
 */
using Datenmodell_EdmManager;
using System.Linq;
using System.Collections.Generic;
using System.IO;
using System.Data;
using System;
using GlobalConfiguration;

namespace ReportFunktionen
{
    public static class ExemplarReporter
    {
        static string filename = "ReportExemplare.cfg";
        /// <summary>
        /// Resolved once, when the class is first used; the file itself is read again on every
        /// report call by readSpalten.
        /// </summary>
        static string fullNameToConfig = ConfigPfade.configsDirectoryPath + @"\" + filename;

        /// <summary>
        /// Column tokens such as "&lt;Name&gt;", in config file order; replaced on each readSpalten
        /// call and read by both getBasicDatable and getBasicZeileFürEinExemplar.
        /// </summary>
        static List<string> Spalten;

        public static void erstelleReportBasicAlleExemplare(string filename = null)
        {
            // Must run before the table is built, because both the header and each row are derived
            // from Spalten.
            readSpalten();
            DataTable tbl = getBasicDatable();// füge spalten in datatabelle ein
            EleExemplar[] alleExemplare = Reporter.getAlleEleExemplare(new DB());
            // Counts from 1: the first exemplar gets "1" in the Nummer column.
            int zeile = 0;
            foreach (EleExemplar oneExemplar in alleExemplare)
            {
                zeile++;
                string nummer = zeile.ToString();
                List<string> neueDatatableZeile = new List<string>();
                neueDatatableZeile.Add(nummer);
                neueDatatableZeile.AddRange(getBasicZeileFürEinExemplar(oneExemplar));
                tbl.Rows.Add(neueDatatableZeile.ToArray());
            }

            try
            {                
                // A null or empty filename leaves the workbook open in Excel without saving it.
                tbl.ExportToExcel(filename);
            }
            catch (Exception ex)
            {
                throw new Exception(ex.Message, ex);
            }
        }

        public static void erstelleReportBasicFürEinProjekt (Projekt dasProjekt, string filename = null)
        {
            // Same flow as the all-exemplars report, but the exemplars come from the given project
            // only.
            readSpalten();
            DataTable tbl = getBasicDatable();// füge spalten in datatabelle ein
            EleExemplar[] alleExemplare = Reporter.getAlleEleExemplareFürEinProjekt(dasProjekt);
            int zeile = 0;
            foreach (EleExemplar oneExemplar in alleExemplare)
            {
                zeile++;
                string nummer = zeile.ToString();
                List<string> neueDatatableZeile = new List<string>();
                neueDatatableZeile.Add(nummer);
                neueDatatableZeile.AddRange(getBasicZeileFürEinExemplar(oneExemplar));
                tbl.Rows.Add(neueDatatableZeile.ToArray());
            }

            try
            {
                tbl.ExportToExcel(filename);
            }
            catch (Exception ex)
            {
                throw new Exception(ex.Message, ex);
            }
        }

        private static DataTable getBasicDatable()
        {
            DataTable tbl = new DataTable();

            // Nummer is always the first column, ahead of the configured ones, matching the
            // running number that each row starts with.
            tbl.Columns.Add("Nummer");
            foreach (string name in Spalten)
            {
                string oneColumn = entferneKlammern(name);
                tbl.Columns.Add(oneColumn);
            }
            return tbl;
        }
        private static string[] getBasicZeileFürEinExemplar(EleExemplar dasExemplar)
        {            
            List<string> basicSachen = new List<string>();
            foreach (string oneSpalte in Spalten)
            {                
                // Each token is compared exactly, case included, and values are appended in
                // Spalten order so they follow the Nummer value in the same order as the headers.
                if (oneSpalte == "<Name>")             { basicSachen.Add(dasExemplar.Benennung); }
                if (oneSpalte == "<Status>")           { basicSachen.Add(((IHaveStatus)dasExemplar).Status.ToString()); }
                if (oneSpalte == "<ElektrodenName>")   { basicSachen.Add(dasExemplar.getPhysElektrode().Benennung);}
                if (oneSpalte == "<FormplattenName>")  { basicSachen.Add(dasExemplar.getPhysElektrode().getFormPlatte().Benennung);}
                if (oneSpalte == "<ProjektName>")      { basicSachen.Add(dasExemplar.getProjekt().Benennung);}
                // Untermass is multiplied by 1000 before formatting, e.g. 0.15 becomes "150".
                if (oneSpalte == "<Untermass>")        { basicSachen.Add((dasExemplar.Untermass*1000).ToString());}
                if (oneSpalte == "<Material>")         { basicSachen.Add(dasExemplar.Material);}
                // The four dimensions come from the Rohling values of the logical electrode, not
                // from the exemplar itself.
                if (oneSpalte == "<Laenge>")           { basicSachen.Add(dasExemplar.getLogischeElektrode().Rohling_Laenge.ToString()); }
                if (oneSpalte == "<Breite>")           { basicSachen.Add(dasExemplar.getLogischeElektrode().Rohling_Breite.ToString()); }
                if (oneSpalte == "<Hoehe>")            { basicSachen.Add(dasExemplar.getLogischeElektrode().Rohling_Hoehe.ToString()); }
                if (oneSpalte == "<Gesamthoehe>")      { basicSachen.Add(dasExemplar.getLogischeElektrode().Rohling_Gesamthoehe.ToString()); }
            }
            return basicSachen.ToArray();
        }

        private static void readSpalten()
        {
            Spalten = new List<string>();

            // Only lines starting with "<" become columns and other lines are ignored;
            // ReadAllLines throws if the config file is missing or unreadable.
            var result = from lines
                         in File.ReadAllLines(fullNameToConfig)
                         where lines.StartsWith("<")
                         select lines;

            Spalten.AddRange(result.ToArray());
        }
        private static string entferneKlammern(string ZeileMitKlammern)
        {

            if (ZeileMitKlammern.StartsWith("<") && ZeileMitKlammern.EndsWith(">"))
            {
                int Laenge = ZeileMitKlammern.Length;
                // Drops the first and last character, e.g. "<Laenge>" (length 8) gives
                // Substring(1, 6) = "Laenge"; text without both brackets is returned unchanged.
                return ZeileMitKlammern.Substring(1, Laenge-2);
            }
            return ZeileMitKlammern;
        }
    }
}
