/*
 * Reads a Typ2 point file of semicolon-separated nominal and actual coordinates into an
 * ErgebnisListe. The file must have an even number of non-blank lines. The first half are
 * calibration records, each yielding a probe radius, a normal and an offset vector. The second
 * half are measurements paired with those records by position: each is moved by its radius along
 * the normal, shifted by the offset, and stored with the reversed normal and the radius.
 */
using System;
using System.Globalization;
using System.Collections.Generic;
using System.IO;
using ZENLELIN.BaseGeo;



namespace Messergebnisse
{
    internal static class RoedersTyp2ToErgebnisListParser
    {




        internal static ErgebnisListe LadeDatenAusRoedersDatTyp2Datei(String fileToLoad)
        {

            NumberFormatInfo nf = new NumberFormatInfo();
            nf.NumberDecimalSeparator = ".";


            ErgebnisListe ergebnisse = new ErgebnisListe();

            List<String> Punkteliste = lesePunkteAusTextFile(fileToLoad);
            // Runs before the try block, so its odd-count exception is not wrapped; an empty file
            // passes and gives an empty list.
            PrüfeAufGeradeAnzahl(Punkteliste);

            List<double> calibrierRadien = new List<double>();
            List<Vektor> IstZuSollVektoren = new List<Vektor>();
            List<Vektor> TasterNormVektoren = new List<Vektor>();

            try
            {

                short halfCount = 0;
                for (int counter = 0; counter < Punkteliste.Count; counter++)
                {
                    String curLine = Punkteliste[counter].Replace("-", " -").Replace("+", " +").Replace(",", ".");
                    String[] curParts = curLine.Split(new char[] { ';' });
                    Punkt3D curPunkt = new Punkt3D();

                    Punkt3D sollPunkt = new Punkt3D();
                    Punkt3D istPunkt = new Punkt3D();

                    sollPunkt.X = double.Parse(curParts[0], nf);
                    sollPunkt.Y = double.Parse(curParts[1], nf);
                    sollPunkt.Z = double.Parse(curParts[2], nf);

                    istPunkt.X = double.Parse(curParts[3], nf);
                    istPunkt.Y = double.Parse(curParts[4], nf);
                    istPunkt.Z = double.Parse(curParts[5], nf);

                    // halfCount stays 0 for the first half and then counts the lines of the
                    // second. With 6 lines, indices 0-2 are calibration, and indices 3, 4 and 5
                    // give halfCount 1, 2 and 3, pairing with calibrations 0, 1 and 2.
                    if (counter >= Punkteliste.Count / 2)
                        halfCount++;

                    //istInKalibrierwerten?
                    if (halfCount == 0)
                    {
                        double RadiusMeasured = erzeugeTasterRadiusAusKalibrierDaten(sollPunkt, istPunkt);

                        // The normal is built from the actual point and the origin, then
                        // normalised, so the origin serves as the reference centre for every
                        // calibration line.
                        Vektor sollZuKalibrierZentrum = new Vektor(istPunkt, new Punkt3D(0, 0, 0));
                        Vektor tasterNormVektor = sollZuKalibrierZentrum.getNormVector();
                        Vektor calibrierVektor = new Vektor(RadiusMeasured * tasterNormVektor.CX, RadiusMeasured * tasterNormVektor.CY, RadiusMeasured * tasterNormVektor.CZ);
                        curPunkt.X = calibrierVektor.CX + istPunkt.X;
                        curPunkt.Y = calibrierVektor.CY + istPunkt.Y;
                        curPunkt.Z = calibrierVektor.CZ + istPunkt.Z;

                        // The three lists grow together, so index k holds the radius, offset and
                        // normal of the k-th calibration line.
                        calibrierRadien.Add(RadiusMeasured);
                        IstZuSollVektoren.Add(new Vektor(curPunkt, sollPunkt));
                        TasterNormVektoren.Add(tasterNormVektor);
                    }
                    else if (halfCount > 0)
                    {
                        double radius = calibrierRadien[halfCount - 1];
                        Vektor normVektor = TasterNormVektoren[halfCount - 1];

                        Punkt3D curPunktTaster = new Punkt3D();
                        curPunktTaster.X = istPunkt.X + radius * normVektor.CX;
                        curPunktTaster.Y = istPunkt.Y + radius * normVektor.CY;
                        curPunktTaster.Z = istPunkt.Z + radius * normVektor.CZ;

                        // The offset from the matching calibration is added component-wise to the
                        // probe point.
                        Punkt3D mod_curPunkt = modifiziereIstPunktMitKalibrierwerten(curPunktTaster, IstZuSollVektoren[halfCount - 1]);

                        // The stored normal is reversed for the result, and the calibration radius
                        // is passed as the last argument.
                        Ergebnis curErgebnis = new Ergebnis(mod_curPunkt, sollPunkt, false, DatenModell.globalConfigAuswertung.ToleranzMax, DatenModell.globalConfigAuswertung.ToleranzMin, normVektor.getReverted(), radius);
                        ergebnisse.Add(curErgebnis);
                    }
                }
            }
            catch (IndexOutOfRangeException)
            {
                // Raised when a line has fewer than six fields.
                throw new IndexOutOfRangeException("Die Anzahl an Kalibrierpunkten stimmt nicht mit der Anzahl an Messpunkten überein. Bitte Datei prüfen!");
            }
            catch (Exception ex)
            {
                throw new Exception("Fehler beim einlesen des Roeders-Dat-Files.", ex);
            }
            return ergebnisse;
        }

        private static void PrüfeAufGeradeAnzahl(List<String> PunkteListe)
        {
            if (!AnzahlPunkteIstGerade(PunkteListe))
                throw new Exception("Ungerade Anzahl an Punkten, kann keinen Report erstellen.");
        }

        /// <summary>
        /// Returns a new point and leaves the input point's fields unchanged.
        /// </summary>
        private static Punkt3D modifiziereIstPunktMitKalibrierwerten(Punkt3D istPunkt, Vektor kalibrier_IStZuSoll)
        {
            Vektor curVektor = kalibrier_IStZuSoll;

            Punkt3D modPunkt = new Punkt3D();
            modPunkt.X = istPunkt.X + curVektor.CX;
            modPunkt.Y = istPunkt.Y + curVektor.CY;
            modPunkt.Z = istPunkt.Z + curVektor.CZ;
            return modPunkt;
        }

        private static double erzeugeTasterRadiusAusKalibrierDaten(Punkt3D curSollPunkt, Punkt3D mittelPunktTaster)
        {
            // Both values are distances from the origin: nominal (3, 4, 0) gives 5 and actual (6,
            // 8, 0) gives 10, so the radius is 5.
            double kugelmittelpunkt = Math.Sqrt(Math.Pow(curSollPunkt.X, 2) + Math.Pow(curSollPunkt.Y, 2) + Math.Pow(curSollPunkt.Z, 2));
            double tasterMittelPunkt = Math.Sqrt(Math.Pow(mittelPunktTaster.X, 2) + Math.Pow(mittelPunktTaster.Y, 2) + Math.Pow(mittelPunktTaster.Z, 2));

            double RadiusMeasured = tasterMittelPunkt - kugelmittelpunkt;

            // Rounded to the configured number of decimals with midpoints going away from zero, so
            // 0.125 to two places gives 0.13.
            return Math.Round(RadiusMeasured, DatenModell.globalConfigRoeders.TasterRadiusRundung_DezimalstellenTyp2, MidpointRounding.AwayFromZero);
        }

        private static bool AnzahlPunkteIstGerade(List<String> punkteListe)
        {
            int count = punkteListe.Count;
            if (count % 2 == 0)
                return true;
            else
                return false;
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
                    // Blank lines are dropped before the even-count check and the split into
                    // halves.
                    if (line.Trim() != string.Empty)
                    {
                        TxtList.Add(line);
                    }

                }
            }
            while (line != null);
            file.Close();

            return TxtList;
        }

    }
}
