using System.Collections.Generic;
using System.IO;
using DatenModell;
using System.Globalization;

namespace MessenPP
{
    /// <summary>
    /// PP für Quindos: schreibt je Messpunkt eine Zeile mit Flächenpunkt und Normvektor.
    /// </summary>
    public class QuindosPP : IPP
    {
        /// <summary>
        /// Exportiert die Messpunkte als kommagetrennte Liste
        /// </summary>
        /// <param name="filename"></param>
        /// <param name="data"></param>
        public void export(string filename, MessProjekt data)
        {
           // Culture für Subfunktion und für Exportfunktion set
            NumberFormatInfo format1 = new NumberFormatInfo();

            // Set decimal separator to .
            format1.NumberDecimalSeparator = ".";

            char separator = ',';

            List<string> allLines = new List<string>();

            // Nun jeden Messpunkt ausgeben
            foreach (Messpunkt p in data.getMesspunkte()  )
            {
                string outString;

                outString = p.X_FlächenPunktRelInMillimeter.ToString(format1) + separator.ToString();
                outString += p.Y_FlächenPunktRelInMillimeter.ToString(format1) + separator.ToString();
                outString += p.Z_FlächenPunktRelInMillimeter.ToString(format1) + separator.ToString();
                outString += p.X_NormVector_Rel.ToString(format1) + separator.ToString();
                outString += p.Y_NormVector_Rel.ToString(format1) + separator.ToString();
                outString += p.Z_NormVector_Rel.ToString(format1);
                allLines.Add(outString);
            }
            File.WriteAllLines(filename, allLines);
        }
    }

}
