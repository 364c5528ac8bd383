/*
 * Renumbers program lines. Each line loses its leading number, and in the prefixed overload also
 * the prefix. The code then ensures a space at the front and writes the next number before it,
 * starting at startNumber and rising by step. A line ending in '~', ignoring trailing whitespace,
 * marks the following line as a continuation: that line gets no number and the counter does not
 * advance. Both overloads run the same loop and differ only in how the old number is removed and
 * whether the prefix is written.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace LandeVan
{
    static class ReNumber
    {

        public static String[] reNumber(String[] linesToRenumber, int startNumber, int step)
        {

            List<String> linesRenumbered = new List<string>();
            Boolean letztZeileMitTilde = false;
            int NNummer = startNumber;

            foreach (string line in linesToRenumber)
            {
                if (letztZeileMitTilde)
                {
                    String lineNewRenumbered = entferneNummerAmStart(line);
                    fügeLeerzeichenEinWennNötig(ref lineNewRenumbered);
                    linesRenumbered.Add(lineNewRenumbered);
                    letztZeileMitTilde = prüfeAufTilde(line); // kein inkrementieren (step), wenn Zeile davor mit Tilde endete!
                }
                else {
                    String lineOhneNummer = entferneNummerAmStart(line);
                    fügeLeerzeichenEinWennNötig(ref lineOhneNummer);
                    String lineRenumbered = NNummer.ToString() + lineOhneNummer;
                    linesRenumbered.Add(lineRenumbered);
                    NNummer = NNummer + step;
                    letztZeileMitTilde = prüfeAufTilde(lineRenumbered);
                }
            }
            return linesRenumbered.ToArray();
        }

        /// <summary>
        /// With prefix 'N', start 10 and step 10, the lines 'N5 G0', 'X1~', 'Y2', 'G1' become 'N10
        /// G0', 'N20 X1~', ' Y2', 'N30 G1'.
        /// </summary>
        public static String[] reNumber(String[] linesToRenumber, int startNumber, int step, String NPrefix)
        {

            List<String> linesRenumbered = new List<string>();
            Boolean letztZeileMitTilde = false;
            int NNummer = startNumber;

            foreach (string line in linesToRenumber)
            {
                if (letztZeileMitTilde)
                {
                    String lineNewRenumbered = entferneNamStart(line, NPrefix);
                    fügeLeerzeichenEinWennNötig(ref lineNewRenumbered);
                    linesRenumbered.Add(lineNewRenumbered);
                    letztZeileMitTilde = prüfeAufTilde(line); // kein inkrementieren (step), wenn Zeile davor mit Tilde endete!
                }
                else {
                    String lineOhneNummer = entferneNamStart(line, NPrefix);
                    fügeLeerzeichenEinWennNötig(ref lineOhneNummer);
                    String lineRenumbered = NPrefix + NNummer.ToString() + lineOhneNummer;
                    linesRenumbered.Add(lineRenumbered);
                    NNummer = NNummer + step;
                    letztZeileMitTilde = prüfeAufTilde(lineRenumbered);
                }
            }
            return linesRenumbered.ToArray();
        }

        /// <summary>
        /// An empty line becomes a single space, so its renumbered form is just the number and a
        /// space, e.g. '10 '.
        /// </summary>
        private static void fügeLeerzeichenEinWennNötig(ref String lineOhneNummer)
        {
            // falls die neue Zeile nicht mit einem Leerzeichen beginnt, ist an der 1. Position eines einzufügen, am Ende des
            // Programms wird wieder aufgeräumt.
            if (lineOhneNummer.StartsWith(" "))
                return;

            lineOhneNummer = " " + lineOhneNummer;
        }

        /// <summary>
        /// Removes leading digits one at a time, e.g. '120 G1' gives ' G1'. A line made only of
        /// digits becomes empty.
        /// </summary>
        internal static String entferneNummerAmStart(string line)
        {
            while (ZeileStartetMitZiffer(line))
            {
                line = entferneErsteZiffer(line);
            }
            return line;
        }

        /// <summary>
        /// Strips repeated prefixes first and digits after them, so 'NN12 X' gives ' X'. A prefix
        /// that follows the digits stays, e.g. 'N12N5' gives 'N5'.
        /// </summary>
        internal static String entferneNamStart(string line, String prefix)
        {
            while (ZeileStartetMitPrefix(line, prefix))
            {
                line = line.Remove(0, prefix.Length);
            }
            while (ZeileStartetMitZiffer(line))
            {
                line = entferneErsteZiffer(line);
            }
            return line;
        }

        private static String entferneErsteZiffer(string line)
        {
            if (line.Length <= 1)
                return "";
            return line.Substring(1);
        }

        private static Boolean ZeileStartetMitZiffer(string line)
        {
            if (string.IsNullOrEmpty(line))
                return false;

            // Char.IsNumber also accepts Unicode numeric characters beyond 0 to 9, such as
            // superscript digits, so those are stripped as well.
            if (Char.IsNumber(line, 0))
                return true;
            return false;
        }

        private static Boolean ZeileStartetMitPrefix(String line, String prefix)
        {
            if (string.IsNullOrEmpty(line) || string.IsNullOrEmpty(prefix))
                return false;

            if (line.StartsWith(prefix))
                return true;
            return false;
        }

        /// <summary>
        /// Trailing whitespace is ignored, so 'X1~  ' counts as ending in a tilde. Null, empty or
        /// blank lines never mark a continuation.
        /// </summary>
        internal static Boolean prüfeAufTilde(String line)
        {
            if (string.IsNullOrWhiteSpace(line))
                return false;

            line = line.TrimEnd();
            return line.EndsWith("~");
        }
    }
}
