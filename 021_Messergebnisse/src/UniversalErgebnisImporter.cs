/*
 * Chooses a result parser from a report's file extension and returns the parsed ErgebnisListe.
 * Extensions are tested in a fixed order with a case-insensitive EndsWith on the extension
 * including its dot, so any extension ending in a tested suffix also matches. For example, ".data"
 * falls through to the "a" branch. Heidenhain and Zimmer/Welrelin reports come as file pairs. The
 * two helper methods derive the partner file's path from the given name and throw
 * FileNotFoundException when it is missing, before any parsing starts.
 */
using System;
using System.IO;

using ZENLELIN.BaseGeo;

namespace Messergebnisse
{
    public static class UniversalErgebnisImporter
    {
        public static ErgebnisListe parseBerichtsFile(String fullFileName)
        {
            // Heidenhain Datei
            if (Path.GetExtension(fullFileName).EndsWith("tab", StringComparison.CurrentCultureIgnoreCase))
            {
                // Either Heidenhain file may be the one chosen. The branch below orders the pair
                // so that HHToErgebnisListParser.parse always receives the plain .tab file first
                // and the _calc.tab file second.
                String FullFileNameSecondRohTabFile = getFullFileName_ZweiteTabDatei(fullFileName);

                if (FullFileNameSecondRohTabFile.EndsWith("_calc.tab", StringComparison.CurrentCultureIgnoreCase))
                {
                    return HHToErgebnisListParser.parse(fullFileName, FullFileNameSecondRohTabFile);
                }
                else
                {
                    return HHToErgebnisListParser.parse(FullFileNameSecondRohTabFile, fullFileName);
                }
            }
            // Roeders
            else if (Path.GetExtension(fullFileName).EndsWith("dat", StringComparison.CurrentCultureIgnoreCase))
            {
                return RoedersToErgebnisListParser.LadeDatenAusRoedersDatDatei(fullFileName);
            }
            // Zimmer und Welrelin
            else if (Path.GetExtension(fullFileName).EndsWith("txt", StringComparison.CurrentCultureIgnoreCase))
            {
                // The .txt report needs its .ndf partner. The txt path is passed first and the ndf
                // path second.
                String FullFileNameSecondRohZimmerWelrelinFile = getFullFileName_NdfDatei(fullFileName);

                if (FullFileNameSecondRohZimmerWelrelinFile.EndsWith("ndf", StringComparison.CurrentCultureIgnoreCase))
                {
                    return Zimmer_WelrelinToErgebnisListParser.LadeDatenAusZimmer_WelrelinDatTyp2Datei(fullFileName, FullFileNameSecondRohZimmerWelrelinFile);
                }
                else
                {
                    return Zimmer_WelrelinToErgebnisListParser.LadeDatenAusZimmer_WelrelinDatTyp2Datei(fullFileName, FullFileNameSecondRohZimmerWelrelinFile);
                }
            }
            //xml-Datei
            else if (Path.GetExtension(fullFileName).EndsWith("xml", StringComparison.CurrentCultureIgnoreCase))
            {
                return ErgebnisReaderWriter.read(fullFileName);
            }
            //Andronic Datei
            else if (Path.GetExtension(fullFileName).EndsWith("a", StringComparison.CurrentCultureIgnoreCase))
            {
                Double AndronicTasterMittelVersatzKorrekturVektorInMM = 0.25; // 380N Andronic Taster
                // The whole file is read into memory as lines and handed over together with the
                // fixed value above.
                return HHAusPowerInspectToErgListParser.parse(File.ReadAllLines(fullFileName), AndronicTasterMittelVersatzKorrekturVektorInMM);
            }
            //Power Inspect Datei
            else if (Path.GetExtension(fullFileName).EndsWith("log", StringComparison.CurrentCultureIgnoreCase))
            {
                // Files ending in "log" are rejected with NotImplementedException, as is any
                // extension that matched none of the tests.
                throw new NotImplementedException("Andronic ist noch nicht implementiert!");
            }
            else
            {
                throw new NotImplementedException("Eingelesene Datei kann von keiner Schnittstelle verarbeitet werden!");
            }
        }

        /// <summary>
        /// Given either Heidenhain file, this returns the path of the other one in the same folder:
        /// part_calc.tab yields part.tab, and part.tab yields part_calc.tab. Folder and name are
        /// joined with a backslash, and a missing partner raises FileNotFoundException.
        /// </summary>
        private static String getFullFileName_ZweiteTabDatei(String fullFileName)
        {
            String FileName = Path.GetFileNameWithoutExtension(fullFileName);
            String FilePath = Path.GetDirectoryName(fullFileName);

            if (FileName.EndsWith("_calc", StringComparison.CurrentCultureIgnoreCase))
            {
                String FoundNameCalc = fullFileName;
                FileName = FileName.Replace("_calc", ""); // Eine zweite normale tab-Datei mit dem selben Namen kann existieren
                fullFileName = FilePath + "\\" + FileName + ".tab";
                if (!File.Exists(fullFileName))
                {
                    throw new FileNotFoundException("Die Heidenhain *.tab-Datei konnte nicht bei der *_calc.tab-Datei gefunden werden.\nEs werden aber beide Dateien benötigt!");
                }
                return fullFileName;
            }
            else
            {
                String FoundNameRoh = FilePath + "\\" + FileName + "_calc.tab";
                if (!File.Exists(FoundNameRoh))
                {
                    throw new FileNotFoundException("Die Heidenhain *_calc.tab-Datei konnte nicht bei der *.tab-Datei gefunden werden.\nEs werden aber beide Dateien benötigt!");
                }
                return FoundNameRoh;
            }
        }
        /// <summary>
        /// Returns the .ndf file in the same folder as the .txt report, dropping an Out_ prefix
        /// from the name first: Out_P1.txt and P1.txt both map to P1.ndf. Either path throws
        /// FileNotFoundException if that file does not exist, so any returned name ends in .ndf.
        /// </summary>
        private static String getFullFileName_NdfDatei(String fullFileName)
        {
            String FileName = Path.GetFileNameWithoutExtension(fullFileName);
            String FilePath = Path.GetDirectoryName(fullFileName);

            if (FileName.StartsWith("Out_", StringComparison.CurrentCultureIgnoreCase))
            {
                String FoundNameNdf = fullFileName;
                FileName = FileName.Replace("Out_", ""); // Wird für Welrelin-Format Datei noch verändert. Gleicher Nmae sofern der Kunde die .Ndf-Datei bereit vorher richtig gespeichert hat
                fullFileName = FilePath + "\\" + FileName + ".ndf";
                if (!File.Exists(fullFileName))
                {
                    throw new FileNotFoundException("Die Neutraldaten *.ndf-Datei konnte nicht bei der *Txt-Datei gefunden werden.\nEs werden aber beide Dateien benötigt!");
                }
                return fullFileName;
            }
            else
            {
                String FoundNameNdf = FilePath + "\\" + FileName + ".ndf";
                if (!File.Exists(FoundNameNdf))
                {
                    throw new FileNotFoundException("Die Neutraldaten *.ndf-Datei konnte nicht bei der *Txt-Datei gefunden werden.\nEs werden aber beide Dateien benötigt!");
                }
                return FoundNameNdf;
            }
        }
    }
}
