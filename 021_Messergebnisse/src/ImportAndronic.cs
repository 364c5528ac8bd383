/*
 * Reads a text export of measurements in two passes. lesePunkteAusTextFile scans the file for
 * records starting with "487" and "482" and turns them into tagged strings. Each is either an
 * "istPunkt" entry with coordinates and a diameter, a "sollPunkt" entry with three scaled values,
 * or the marker "mitZentrumAufnehemen". LadeDatenAusAndronicDatei then parses those strings
 * pairwise, keeping actual points, nominal points, derived offset points and normal vectors in
 * parallel lists, and wraps any failure in one exception.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using ZENLELIN.BaseGeo;

namespace Messergebnisse
{
    internal static class ImportAndronic
    {
        internal static ErgebnisListe LadeDatenAusAndronicDatei(String loadFile)
        {
            NumberFormatInfo nf = new NumberFormatInfo();
            nf.NumberDecimalSeparator = ".";


            List<String> Punkteliste = lesePunkteAusTextFile(loadFile);

            List<Vektor> NormVektoren = new List<Vektor>();
            List<Punkt3D> ErzeugtePunkte = new List<Punkt3D>();
            List<Punkt3D> IstPunkte = new List<Punkt3D>();
            List<Punkt3D> SollPunkte = new List<Punkt3D>();


            // Half of field 4 of the latest istPunkt entry. It is not reset, so it carries over to
            // later records.
            double taster_radius = 0;

            Vektor curVektor;
            Punkt3D korrekturPunkt = new Punkt3D();
            Punkt3D sollPunkt = new Punkt3D();
            Punkt3D curPunkt = new Punkt3D();
            Punkt3D istPunkt = new Punkt3D();


            Punkt3D mittel = new Punkt3D();
            mittel.X = 0;
            mittel.Y = 0;
            mittel.Z = 0;

            // The number of entries, less one for a leading marker, halved: 9 entries with the
            // marker give 4, and 8 without it also give 4.
            int AnzahlDrüberGehen = Punkteliste.Count;

            // Assumes a non-empty list, since Punkteliste[0] is read before the try block.
            if (Punkteliste[0] == "mitZentrumAufnehemen") AnzahlDrüberGehen--;

            AnzahlDrüberGehen /= 2;

            int counterPos = 0;

            try
            {
                for (int counterZeile = 0; counterZeile < Punkteliste.Count; counterZeile++)
                {
                    String curZeile = Punkteliste[counterZeile];

                    String[] curParts = curZeile.Split(',');

                    // Only entries whose first comma field is exactly "istPunkt" match. This
                    // requires the prefix line that the reader puts in front of it to be empty.
                    if (curParts[0] == "istPunkt")
                    {
                        istPunkt.X = double.Parse(curParts[1], nf);
                        istPunkt.Y = double.Parse(curParts[2], nf);
                        istPunkt.Z = double.Parse(curParts[3], nf);

                        taster_radius = double.Parse(curParts[4], nf) * 0.5;
                    }

                    if (curParts[0] == "sollPunkt")
                    {
                        sollPunkt.X = double.Parse(curParts[1], nf);
                        sollPunkt.Y = double.Parse(curParts[2], nf);
                        sollPunkt.Z = double.Parse(curParts[3], nf);

                        // Compares the limit with the entry index, not a pair count. For 8
                        // entries, sollPunkt sits at 1, 3, 5 and 7, so 1 and 3 are computed while
                        // 5 and 7 reuse the results of the first and second pair via counterPos.
                        // With a leading marker the indices are 2, 4, 6 and 8, and the split is
                        // the same.
                        if (AnzahlDrüberGehen >= counterZeile)
                        {
                            Vektor vektor = new Vektor(sollPunkt, mittel);
                            curVektor = vektor.getNormVector();
                            // The Z offset gets the probe radius once more on top of the vector
                            // term.
                            double z2 = istPunkt.Z + taster_radius;

                            // Offset point = actual + radius * normal - nominal, per axis.
                            curPunkt.X = istPunkt.X + taster_radius * curVektor.CX - sollPunkt.X;
                            curPunkt.Y = istPunkt.Y + taster_radius * curVektor.CY - sollPunkt.Y;
                            curPunkt.Z = z2 + taster_radius * curVektor.CZ - sollPunkt.Z;
                        }
                        else
                        {
                            curVektor = NormVektoren[counterPos];
                            curPunkt = ErzeugtePunkte[counterPos];
                            counterPos++;
                        }

                        ErzeugtePunkte.Add(curPunkt);
                        IstPunkte.Add(istPunkt);
                        SollPunkte.Add(sollPunkt);

                        NormVektoren.Add(curVektor);

                        // init
                        korrekturPunkt = new Punkt3D();
                        // New points for the next record, so the next istPunkt/sollPunkt pair
                        // starts from zero coordinates.
                        sollPunkt = new Punkt3D();
                        curPunkt = new Punkt3D();
                        istPunkt = new Punkt3D();
                    }
                }

                //ganzen Vektorraum einmal parsen!!
                for (int counter = 0; counter < SollPunkte.Count; counter++)
                {
                    istPunkt = IstPunkte[counter];
                    sollPunkt = SollPunkte[counter];
                    curPunkt = ErzeugtePunkte[counter];
                    curVektor = NormVektoren[counter];
                    double z2 = istPunkt.Z + taster_radius;

                    korrekturPunkt.X = istPunkt.X + taster_radius * curVektor.CX - curPunkt.X;
                    korrekturPunkt.Y = istPunkt.Y + taster_radius * curVektor.CY - curPunkt.Y;
                    korrekturPunkt.Z = z2 + taster_radius * curVektor.CZ - curPunkt.Z;

                    // init
                    korrekturPunkt = new Punkt3D();
                    sollPunkt = new Punkt3D();
                    curPunkt = new Punkt3D();
                    istPunkt = new Punkt3D();

                }
            }
            catch (Exception ex)
            {
                throw new Exception("Das Format war nicht lesbar!", ex);
            }

            return null;
        }

        private static List<String> lesePunkteAusTextFile(String fileName)
        {
            System.IO.StreamReader file = new System.IO.StreamReader(fileName);
            String line;

            List<String> TxtList = new List<String>();

            do
            {
                line = file.ReadLine();

                if (line != null)
                {
                    // A "487" record: the next line holds the actual measurement text, and the
                    // line after it becomes the prefix of the istPunkt entry. Nominal values then
                    // follow, each on the line after a "1, 1" line.
                    if (line.StartsWith("487"))
                    {
                        String curMessung = "";
                        //neue nächste Zeile
                        line = file.ReadLine();
                        curMessung = line;

                        line = file.ReadLine();
                        TxtList.Add(line + "istPunkt," + curMessung);

                        int count = 1;
                        curMessung = "";
                        do
                        {
                            line = file.ReadLine();

                            if (line.StartsWith("1, 1"))
                            {
                                line = file.ReadLine();
                                // Parsed with the current culture and scaled by the configured
                                // multiplier. The comma-to-dot replace keeps the stored text
                                // parseable with '.' later.
                                double hilfswert = double.Parse(line);

                                hilfswert *= DatenModell.globalConfigAndronic.NachkommastellenMultiplikator;

                                curMessung = curMessung + "," + hilfswert.ToString().Replace(",", ".");
                                count++;
                            }

                            // count starts at 1, so the third value brings it to 4 and closes the
                            // entry as "sollPunkt,x,y,z".
                            if (count == 4)
                            {
                                TxtList.Add("sollPunkt" + curMessung);
                                break;
                            }
                        }
                        while (line != null);
                    }
                    else if (line.StartsWith("482"))
                    {
                        // A "482" record adds only the marker and skips the next nine lines.
                        TxtList.Add("mitZentrumAufnehemen");
                        for (int i = 0; i <= 8; i++)
                        { line = file.ReadLine(); }
                    }
                }
            }
            while (line != null);
            file.Close();

            return TxtList;
        }

    }
}
