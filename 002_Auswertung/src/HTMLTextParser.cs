/*
 * Builds the lines of an HTML measurement report by filling placeholders in a template file. Both
 * public overloads set the template path in a shared static field and hand off to
 * BaueHtmlFileZeilen. That method reads the template into the static line array, then replaces the
 * file name, date and time, overall status, result table and optional image, in that order. The
 * filled lines are returned, not written to disk, and the target path only supplies the displayed
 * name.
 */
using Messergebnisse;
using System;
using System.Linq;
using System.Text;
using System.IO;
using System.Reflection;

namespace Auswertung
{
    public static class HtmlTextParser
    {
        private static string[] ergebnisHtmlFile;
        private static string fullFileName_Vorlage = System.IO.Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location) + "\\Template.htm";
        private static int digitsNumber = DatenModell.globalConfigAuswertung.AnzahlNachkommastellenFürReport;


        public static String[] createHtmlResultFile(ErgebnisListe results, String ziel_FullFileName, String image_FullFileName = null)
        {
            // Resets the path to Template.htm beside the executing assembly, because the other
            // overload may have left a custom template path in the shared static field.
            fullFileName_Vorlage = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location) + "\\Template.htm";
            return BaueHtmlFileZeilen(results, ziel_FullFileName, image_FullFileName);
        }

        private static string[] BaueHtmlFileZeilen(ErgebnisListe results, string ziel_FullFileName, string image_FullFileName)
        {
            // Rereads the template on every call into a fresh array, so placeholders filled for an
            // earlier report are not carried over and arrays returned earlier stay unchanged.
            ergebnisHtmlFile = File.ReadAllLines(fullFileName_Vorlage);

            ersetzeFilename(ziel_FullFileName);
            ersetzeDateTime();
            ersetzeStatus(results.sindAllePunkteGrün());
            ersetzeErgebnisse(results);
            ersetzeBild(image_FullFileName);

            return ergebnisHtmlFile;
        }

        public static String[] createHtmlResultFile(String FilenameVorlage, ErgebnisListe results, String ziel_FullFileName, String image_FullFileName = null)
        {
            fullFileName_Vorlage = FilenameVorlage;
            return BaueHtmlFileZeilen(results, ziel_FullFileName, image_FullFileName);
        }

        private static void ersetzeFilename(string ziel_FullFileName)
        {
            for (int i = 0; i < ergebnisHtmlFile.Length; i++)
            {
                if (ergebnisHtmlFile[i].Contains(ReplaceStrings._zenlelin_filename.ToString()))
                {
                    ergebnisHtmlFile[i] = ergebnisHtmlFile[i].Replace(ReplaceStrings._zenlelin_filename.ToString(), Path.GetFileNameWithoutExtension(ziel_FullFileName));
                    break;
                }
            }
        }
        private static void ersetzeDateTime()
        {
            DateTime now = DateTime.Now;
            for (int i = 0; i < ergebnisHtmlFile.Length; i++)
            {
                if (ergebnisHtmlFile[i].Contains(ReplaceStrings._zenlelin_datetime.ToString()))
                {
                    // Uses local time, formatted as the long date and long time of the current
                    // culture, joined with " - ".
                    ergebnisHtmlFile[i] = ergebnisHtmlFile[i].Replace(ReplaceStrings._zenlelin_datetime.ToString(), now.ToLongDateString() + " - " + now.ToLongTimeString());
                    break;
                }
            }
        }

        private static void ersetzeStatus(bool allesGrün)
        {
            for (int i = 0; i < ergebnisHtmlFile.Length; i++)
            {
                if (ergebnisHtmlFile[i].Contains(ReplaceStrings._zenlelin_status.ToString()))
                {
                    // A true result from sindAllePunkteGrün inserts the OK block; otherwise the
                    // NOK block is inserted. The div ids statusgruen and statusrot tell the two
                    // apart.
                    if (allesGrün)
                    {
                        ergebnisHtmlFile[i] = ergebnisHtmlFile[i].Replace(ReplaceStrings._zenlelin_status.ToString(), "<div id=\"statusgruen\"><h2>Status OK</h2></div>");
                    }
                    else
                    {
                        ergebnisHtmlFile[i] = ergebnisHtmlFile[i].Replace(ReplaceStrings._zenlelin_status.ToString(), "<div id=\"statusrot\"><h2>Status NOK</h2></div>");
                    }
                    break;
                }
            }
        }

        private static void ersetzeErgebnisse(ErgebnisListe results)
        {
            StringBuilder sb = new StringBuilder();
            // The format is F plus the configured decimal count, so 3 gives F3, and every cell
            // shows exactly that many decimals, padded with zeros.
            string format = "F" + DatenModell.globalConfigAuswertung.AnzahlNachkommastellenFürReport.ToString();
            for (int i = 1; i <= results.Ergebnisse.Length; i++)
            {
                Ergebnis einErgebnis = results.Ergebnisse[i - 1];
                string testpunktnummer = "";
                // Pads row numbers below 10 to two digits: 3 becomes 03, while 12 and 100 stay
                // unchanged.
                if (i < 10)
                {
                    testpunktnummer = "0" + i.ToString();
                }
                else
                {
                    testpunktnummer = i.ToString();
                }
                string color = "green";
                if (!einErgebnis.IstInToleranz)
                {
                    color = "red";
                }
                sb.AppendLine();
                sb.AppendLine("                     <tr>");
                sb.AppendLine("                         <td> " + testpunktnummer + "</td>");

                // With four or more configured decimals, if any nominal coordinate has magnitude
                // 1000 or more, all three nominal coordinates switch to three decimals. For
                // example, with 4 decimals, X = 1234.56789 prints as 1234.568 instead of
                // 1234.5679. The deviation columns keep the configured count.
                if (DatenModell.globalConfigAuswertung.AnzahlNachkommastellenFürReport >= 4 && (Math.Abs(einErgebnis.SollPunkt.X) >= 1000 || Math.Abs(einErgebnis.SollPunkt.Y) >= 1000 || (Math.Abs(einErgebnis.SollPunkt.Z) >= 1000)))
                {
                    sb.AppendLine("                         <td> " + Math.Round(einErgebnis.SollPunkt.X, 3, MidpointRounding.AwayFromZero).ToString("F3") + "</td>");
                    sb.AppendLine("                         <td> " + Math.Round(einErgebnis.SollPunkt.Y, 3, MidpointRounding.AwayFromZero).ToString("F3") + "</td>");
                    sb.AppendLine("                         <td> " + Math.Round(einErgebnis.SollPunkt.Z, 3, MidpointRounding.AwayFromZero).ToString("F3") + "</td>");
                }
                else
                {
                    // AwayFromZero rounds exact halves outward: with 0 decimals, 2.5 gives 3 and
                    // -2.5 gives -3, where the default rounding would give 2 and -2.
                    sb.AppendLine("                         <td> " + Math.Round(einErgebnis.SollPunkt.X, digitsNumber, MidpointRounding.AwayFromZero).ToString(format) + "</td>");
                    sb.AppendLine("                         <td> " + Math.Round(einErgebnis.SollPunkt.Y, digitsNumber, MidpointRounding.AwayFromZero).ToString(format) + "</td>");
                    sb.AppendLine("                         <td> " + Math.Round(einErgebnis.SollPunkt.Z, digitsNumber, MidpointRounding.AwayFromZero).ToString(format) + "</td>");
                }
                sb.AppendLine("                         <td> " + Math.Round(einErgebnis.VektorIstPunktFlächeZuSollpunkt.CX, digitsNumber, MidpointRounding.AwayFromZero).ToString(format) + "</td>");
                sb.AppendLine("                         <td> " + Math.Round(einErgebnis.VektorIstPunktFlächeZuSollpunkt.CY, digitsNumber, MidpointRounding.AwayFromZero).ToString(format) + "</td>");
                sb.AppendLine("                         <td> " + Math.Round(einErgebnis.VektorIstPunktFlächeZuSollpunkt.CZ, digitsNumber, MidpointRounding.AwayFromZero).ToString(format) + "</td>");
                // Tolerances are printed with plain ToString and are neither rounded nor padded to
                // the configured decimals.
                sb.AppendLine("                         <td> " + einErgebnis.ToleranzUnten.ToString() + "</td>");
                sb.AppendLine("                         <td> " + einErgebnis.ToleranzOben.ToString() + "</td>");
                sb.AppendLine("                         <td style=\"color: " + color + "; \"> " + Math.Round(einErgebnis.AbweichungIstPunktFlächeZumSollPunktMitVorzeichen, digitsNumber, MidpointRounding.AwayFromZero).ToString(format) + "</td>");
                sb.AppendLine("                     </tr>");
            }
            for (int i = 0; i < ergebnisHtmlFile.Length; i++)
            {
                if (ergebnisHtmlFile[i].Contains(ReplaceStrings._zenlelin_ergebnistabelle.ToString()))
                {
                    // All rows go in at once. With an empty result list, the placeholder is
                    // replaced by an empty string.
                    ergebnisHtmlFile[i] = ergebnisHtmlFile[i].Replace(ReplaceStrings._zenlelin_ergebnistabelle.ToString(), sb.ToString());
                    break;
                }
            }
        }

        private static void ersetzeBild(string imageFile)
        {
            for (int i = 0; i < ergebnisHtmlFile.Length; i++)
            {
                if (ergebnisHtmlFile[i].Contains(ReplaceStrings._zenlelin_bild.ToString()))
                {
                    // A null or empty image path removes the placeholder, so the report has no
                    // picture.
                    if (String.IsNullOrEmpty(imageFile))
                    {
                        ergebnisHtmlFile[i] = ergebnisHtmlFile[i].Replace(ReplaceStrings._zenlelin_bild.ToString(), "");
                    }
                    else
                    {
                        // Embeds the image bytes as a base64 data URI and takes the MIME subtype
                        // from the extension without its dot, so bild.png gives data:image/png. A
                        // missing image file makes File.ReadAllBytes throw out of the whole build.
                        ergebnisHtmlFile[i] = ergebnisHtmlFile[i].Replace(ReplaceStrings._zenlelin_bild.ToString(), "<img class=\"cl_picture\" alt=\"Screenshot Bauteil\" src=\"data:image/" + Path.GetExtension(imageFile).Replace(".", "") + ";base64," + Convert.ToBase64String(File.ReadAllBytes(imageFile)) + "\" />");
                    }
                    break;
                }
            }
        }
    }
}
