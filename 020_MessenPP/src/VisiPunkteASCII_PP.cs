/*
 * Writes one tab-separated text line per measuring point, holding the relative surface X, Y and Z
 * in millimetres and the probe name.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using DatenModell;
using ZENLELIN.Utility;
using System.IO;

namespace MessenPP
{
    public class VisiPunkteASCII_PP : IPP
    {
        public void export(string filename, MessProjekt data)
        {
            List<string> liste = new List<string>();

            foreach (Messpunkt m in data.MesspunktListe)
            {
                string aktuelleZeile = "";

                aktuelleZeile += m.X_FlächenPunktRelInMillimeter.ToString() + "\t";
                aktuelleZeile += m.Y_FlächenPunktRelInMillimeter.ToString() + "\t";
                aktuelleZeile += m.Z_FlächenPunktRelInMillimeter.ToString() + "\t";
                aktuelleZeile += m.CurrentTaster.TasterName.ToString();

                //nimmt das falsche .-Zeichen
                aktuelleZeile = aktuelleZeile.Replace(",", ".");
                // The numbers use the current culture's default format; the comma replacement
                // covers the whole line, so a comma in a probe name also becomes a point.
                liste.Add(aktuelleZeile);
            }

            File.WriteAllLines(filename, liste.ToArray());
        }
    }
}
