using System;
using System.Collections.Generic;
using DatenModell;
using System.IO;
using System.Globalization;

namespace MessenPP
{
    /// <summary>
    /// Implemetiert den IPP zum Erstellen des Erowa-Mess-Programms
    /// Ein Erowa-Messprogramm ist immer in einem Bogen (BOW) gezeichnet.
    /// 
    /// </summary>
    public class ErowaPP : IPP
    {

        //80.0 11.8 26.800 0.000 0.000 1.000 0.8
        /*---------------------------------
        01 5.4641 77.1939 2.8050 0.0087 0.0484 -0.9988 0.8
        Index X Y Z I X I Y  I Z Durchmesser
        ---------------------------------*/
        public void export(string filename, MessProjekt data)
        {
            List<string> allLines = new List<string>();

            int pointIndex = 1;

            NumberFormatInfo format = new NumberFormatInfo();
            format.NumberGroupSeparator = "";
            format.NumberDecimalSeparator = ".";

            // Nun jeden Messpunkt ausgeben
            foreach (Messpunkt p in data.MesspunktListe)
            {

                // Indexausgabe
                string zeile = pointIndex.ToString("D2");

                // X-Ausgabe
                zeile += " " + string.Format(format, "{0:0.0000}", p.X_FlächenPunktRelInMillimeter);

                // Y-Ausgabe
                zeile += " " + string.Format(format, "{0:0.0000}", p.Y_FlächenPunktRelInMillimeter);

                // Z-Ausgabe
                zeile += " " + string.Format(format, "{0:0.0000}", p.Z_FlächenPunktRelInMillimeter);

                // I-X-Ausgabe
                zeile += " " + string.Format(format, "{0:0.0000}", p.X_NormVector_Rel);

                // I-Y-Ausgabe
                zeile += " " + string.Format(format, "{0:0.0000}", p.Y_NormVector_Rel);

                // I-Z-Ausgabe
                zeile += " " + string.Format(format, "{0:0.0000}", p.Z_NormVector_Rel);

                // TaserRadius-Ausgabe
                zeile += " " + string.Format(format, "{0:0.0000}", p.CurrentTaster.Tasterradius_in_mm);

                // Aktiver Taster-Ausgabe
                zeile += " " + p.CurrentTaster.TasterName.ToString();

                allLines.Add(zeile);

                pointIndex++;
            }
            File.WriteAllLines(filename, allLines.ToArray());
        }

    }
}
