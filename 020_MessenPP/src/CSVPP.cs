/*
 * Writes one semicolon-separated line per measuring point: a zero-based index, the surface point,
 * the normal, the tip radius and the probe name, with all numbers at four decimals.
 */
using DatenModell;
using System.Collections.Generic;
using System.IO;
using System.Linq;


namespace MessenPP
{
    public class CSVPP : IPP
    {
       
               

        public void export(string filename, MessProjekt data)
        {
            List<string> output = new List<string>();
            // Numbering starts at 0 here, while the other exports start at 1.
            int iCounter = 0;
            foreach (Messpunkt P in data.MesspunktListe)
            {
                string outputstring = iCounter.ToString();
                // F4 uses the current culture, so the decimal separator follows the system
                // settings, e.g. 12.5 gives 12.5000 or 12,5000.
                outputstring += ";" + P.X_FlächenPunktRelInMillimeter.ToString("F4");
                outputstring += ";" + P.Y_FlächenPunktRelInMillimeter.ToString("F4");
                outputstring += ";" + P.Z_FlächenPunktRelInMillimeter.ToString("F4");


                outputstring += ";" + P.X_NormVector_Rel.ToString("F4");
                outputstring += ";" + P.Y_NormVector_Rel.ToString("F4");
                outputstring += ";" + P.Z_NormVector_Rel.ToString("F4");
                outputstring += ";" + P.CurrentTaster.Tasterradius_in_mm.ToString("F4");
                outputstring += ";" + P.CurrentTaster.TasterName.ToString();

                output.Add(outputstring);
                iCounter++;
            }

            File.WriteAllLines(filename, output.ToArray());
        }
    }

  
}
