/*
 * Renumbers NC lines: each line loses its leading digits, gets a leading space if it lacks one,
 * and is prefixed with a running number that starts at startNumber and grows by step. A line whose
 * trimmed end is '~' turns the following lines into continuation lines. These are copied unchanged
 * and unnumbered until one of them no longer ends in '~'.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace MessenPP
{
    public static class ReNumber
    {
        public static string[] reNumber(string[] linesToRenumber, int startNumber, int step)
        {
            List<string> returnlist = new List<string>();

            bool isPartOfMultilineMessage = false;
            int currentNr = startNumber;

            // Example with start 10 and step 5: "G0X1", "5 G1 ~", "text", "G79" become "10 G0X1",
            // "15 G1 ~", "text", "20 G79".
            foreach (string line in linesToRenumber)
            {
                if (isPartOfMultilineMessage)
                {
                    returnlist.Add(line);
                    isPartOfMultilineMessage = prüfeAufTilde(line);
                }
                else
                {
                    // Only leading digits are stripped, so "N10 G0" becomes "10 N10 G0", and an
                    // empty line becomes the number followed by a space. Lines must not be null.
                    string lineOhneNummer = entferneNummerAmStart(line);
                    fügeLeerzeichenEinWennNötig(ref lineOhneNummer);
                    string newLine = (currentNr).ToString() + lineOhneNummer;
                    returnlist.Add(newLine);
                    currentNr += step;
                    isPartOfMultilineMessage = prüfeAufTilde(newLine);
                }

            }

            return returnlist.ToArray();
        }

        private static void fügeLeerzeichenEinWennNötig(ref string lineOhneNummer)
        {
            if (lineOhneNummer.StartsWith(" "))
                return;

            lineOhneNummer = " " + lineOhneNummer;
        }

        internal static string entferneNummerAmStart(string line)
        {
                while (ZeileStartetMitZiffer(line))
            {
                line = entferneErsteZiffer(line);
            }
            return line;
        }

        private static string entferneErsteZiffer(string line)
        {
            if (line.Length <= 1)
                return "";

            return line.Substring(1);
        }

        private static bool ZeileStartetMitZiffer(string line)
        {
            if (string.IsNullOrEmpty(line))
                return false;

            if(Char.IsNumber(line, 0))
                return true;

            return false;
        }

        internal static bool prüfeAufTilde(string line)
        {
            if (string.IsNullOrWhiteSpace(line))
                return false;

            line = line.TrimEnd();
            return line.EndsWith("~");
            
        }
    }
}
