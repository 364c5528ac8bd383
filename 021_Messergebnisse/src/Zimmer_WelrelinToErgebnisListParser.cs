/*
 * Turns a Zimmer/Welrelin report pair into an ErgebnisListe. The .txt file supplies calibration
 * points after 11 non-blank header lines. Their count must be even, and the first half is paired
 * index by index with the second half. The .ndf file supplies one semicolon-separated record per
 * measured point. Each record's measured point is shifted by its calibration pair and becomes an
 * Ergebnis, using the record's reversed surface vector, its probe offset as radius, and the
 * tolerances from DatenModell.globalConfigAuswertung.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Globalization;

using ZENLELIN.BaseGeo;

using DatenModell;

namespace Messergebnisse
{
    internal static class Zimmer_WelrelinToErgebnisListParser
    {
        internal static ErgebnisListe LadeDatenAusZimmer_WelrelinDatTyp2Datei(string fileToLoad, string fileToLoadNdf)
        {
            // All numbers are parsed with this culture-independent format using "." as decimal
            // separator, so results do not depend on the machine's regional settings.
            NumberFormatInfo CNumberFormatInfo = new NumberFormatInfo();
            CNumberFormatInfo.NumberDecimalSeparator = ".";

            ErgebnisListe ergListe = new ErgebnisListe();
            List<string> pDataList = lesePunkteAusTextFile(fileToLoad);
            List<string> pNdfDataList = lesePunkteAusTextFile(fileToLoadNdf);

            // Blank lines were already dropped, so the skipped 11 are the first non-blank ones.
            // With fewer than 11 lines GetRange throws, and because this runs outside the try,
            // neither that error nor the odd-count error is rewrapped.
            PrüfeAufGeradeAnzahl(pDataList.GetRange(11, pDataList.Count - 11));

            List<double> pKalibrierungTasterRadien = new List<double>();
            List<Vektor> pMesswertFlächenVektoren = new List<Vektor>();
            List<Vektor> pKalibrier_SollInIstUpere = new List<Vektor>();
            List<Punkt3D> pKalibrier_SollPunkte = new List<Punkt3D>();

            try
            {
                short cntKalibriersätze = 0;
                for (int i = 11; i < pDataList.Count; i++)
                {
                    // The net effect of the replacements is that commas become dots and all spaces
                    // vanish, because the spaces inserted before signs are removed again. "1,5"
                    // becomes "1.5", and tabs survive for the split.
                    String curLine = pDataList[i].Replace("-", " -").Replace("+", " +").Replace(",", ".").Replace(" ", "");
                    String[] splittedLine = curLine.Split('\t');
                    Punkt3D kaliSoll = new Punkt3D();
                    // Only the first three tab-separated fields are read, and any further columns
                    // are ignored.
                    kaliSoll.X = double.Parse(splittedLine[0], CNumberFormatInfo);
                    kaliSoll.Y = double.Parse(splittedLine[1], CNumberFormatInfo);
                    kaliSoll.Z = double.Parse(splittedLine[2], CNumberFormatInfo);
                    pKalibrier_SollPunkte.Add(kaliSoll);
                }

                for (int i = 0; i < pNdfDataList.Count; i++)
                {
                    // Same normalisation, split on ';'. A record needs at least 21 fields. Columns
                    // 2–4, 5–7, 9–11 and 19 feed the calculation, but 12–14, 17 and 18 are parsed
                    // too, so they must also be numeric.
                    String curLine = pNdfDataList[i].Replace("-", " -").Replace("+", " +").Replace(",", ".").Replace(" ", "");
                    String[] splittedLine = curLine.Split(';');

                    Punkt3D curIstPunkt = new Punkt3D(double.Parse(splittedLine[2], CNumberFormatInfo),
                                                      double.Parse(splittedLine[3], CNumberFormatInfo),
                                                      double.Parse(splittedLine[4], CNumberFormatInfo));
                    Vektor curEbene = new Vektor(double.Parse(splittedLine[5], CNumberFormatInfo),
                                                double.Parse(splittedLine[6], CNumberFormatInfo),
                                                double.Parse(splittedLine[7], CNumberFormatInfo));
                    Punkt3D curSollPunkt = new Punkt3D(double.Parse(splittedLine[9], CNumberFormatInfo),
                                                      double.Parse(splittedLine[10], CNumberFormatInfo),
                                                      double.Parse(splittedLine[11], CNumberFormatInfo));
                    Vektor curSollEbene = new Vektor(double.Parse(splittedLine[12], CNumberFormatInfo),
                                                double.Parse(splittedLine[13], CNumberFormatInfo),
                                                double.Parse(splittedLine[14], CNumberFormatInfo));

                    double curVMWert = double.Parse(splittedLine[17], CNumberFormatInfo);
                    double curTasterRadius = double.Parse(splittedLine[18], CNumberFormatInfo);
                    double curKalibrierTasterversatz = double.Parse(splittedLine[19], CNumberFormatInfo);
                    String curTasterID = splittedLine[20];

                    //berechne Kalibrierwerte
                    Vektor curKalibrier_IstZuSoll = new Vektor(curKalibrierTasterversatz * curEbene.CX,
                                                               curKalibrierTasterversatz * curEbene.CY, 
                                                               curKalibrierTasterversatz * curEbene.CZ);

                    // Record i pairs calibration point i with point i + n/2, where n is the txt
                    // point count. For example, n = 4 pairs 0 with 2 and 1 with 3. Both points get
                    // the same offset along the surface vector. A record beyond n/2 indexes past
                    // the list, and the resulting ArgumentOutOfRangeException lands in the generic
                    // catch.
                    Punkt3D curKalibrier_SollPunkt = new Punkt3D(curKalibrier_IstZuSoll.CX + pKalibrier_SollPunkte[i].X, curKalibrier_IstZuSoll.CY + pKalibrier_SollPunkte[i].Y, curKalibrier_IstZuSoll.CZ + pKalibrier_SollPunkte[i].Z);
                    Punkt3D curKalibrier_IstPunkt = new Punkt3D();
                    curKalibrier_IstPunkt.X = pKalibrier_SollPunkte[i+(pKalibrier_SollPunkte.Count/2)].X + (curKalibrierTasterversatz * curEbene.CX);
                    curKalibrier_IstPunkt.Y = pKalibrier_SollPunkte[i+(pKalibrier_SollPunkte.Count/2)].Y + (curKalibrierTasterversatz * curEbene.CY);
                    curKalibrier_IstPunkt.Z = pKalibrier_SollPunkte[i+(pKalibrier_SollPunkte.Count/2)].Z + (curKalibrierTasterversatz * curEbene.CZ);

                    // Taking Vektor(a, b) as pointing from a to b, the offset terms cancel in the
                    // next step. The point passed to Ergebnis is then the measured point plus
                    // (point[i + n/2] − point[i]).
                    pMesswertFlächenVektoren.Add(new Vektor(curKalibrier_SollPunkt, curIstPunkt));
                    // cntKalibriersätze stays equal to i + 1, so index cntKalibriersätze − 1 is
                    // the vector just added. Being a short, it wraps negative after 32767 records.
                    cntKalibriersätze++;

                    Punkt3D curKalibrier_IstPunktModifiziert = modifiziereIstPunktMitKalibrierwerten(curKalibrier_IstPunkt,
                                                                                                    pMesswertFlächenVektoren[cntKalibriersätze - 1]);

                    // Passing false marks the point as lying on the surface. Ergebnis throws
                    // ArgumentException for a zero vector or for ToleranzMax below ToleranzMin,
                    // and the generic catch wraps that.
                    Ergebnis curErg = new Ergebnis(curKalibrier_IstPunktModifiziert,  
                                                    curSollPunkt,
                                                    false,
                                                    DatenModell.globalConfigAuswertung.ToleranzMax,
                                                    DatenModell.globalConfigAuswertung.ToleranzMin,
                                                    curEbene.getReverted(), 
                                                    curKalibrierTasterversatz);

                    ergListe.Add(curErg);
                }
            }
            catch (IndexOutOfRangeException)
            {
                // Only a split line with too few fields reaches this catch, since List indexing
                // throws ArgumentOutOfRangeException instead. The original exception is not kept
                // as InnerException.
                throw new IndexOutOfRangeException("Die Anzahl an Kalibrierpunkten stimmt nicht mit der Anzahl an Messpunkten überein. Bitte Datei prüfen!");
            }
            catch(Exception ex)
            {
                // Every other failure, such as a FormatException from double.Parse or an Ergebnis
                // check, is wrapped with the original exception as InnerException.
                throw new Exception("Fehler beim einlesen der Z&K Daten.", ex);
            }

            return ergListe;
        }

        private static void PrüfeAufGeradeAnzahl(List<String> PunkteListe)
        {
            if(!AnzahlPunkteIstGerade(PunkteListe)) throw new Exception("Ungerade Anzahl an Punkten, kann keinen Report erstellen.");
        }

        /// <summary>
        /// Returns a new point offset by the vector's components; istPunkt is only read, never
        /// written.
        /// </summary>
        private static Punkt3D modifiziereIstPunktMitKalibrierwerten(Punkt3D istPunkt, Vektor kalibrier_IStZuSoll)
        {
            Vektor zurechtgerückterVektor = kalibrier_IStZuSoll;
            Punkt3D curKalibrier_IstPunktModifiziert = new Punkt3D();
            curKalibrier_IstPunktModifiziert.X = (istPunkt.X + zurechtgerückterVektor.CX);
            curKalibrier_IstPunktModifiziert.Y = (istPunkt.Y + zurechtgerückterVektor.CY);
            curKalibrier_IstPunktModifiziert.Z = (istPunkt.Z + zurechtgerückterVektor.CZ);
            return curKalibrier_IstPunktModifiziert;
        }

        private static double erzeugeTasterRadiusAusKalibrierDaten(Punkt3D curSollPunkt, Punkt3D mittelPunktTaster)
        {
            double einfacheDistanzOhneManipulationSoll = Math.Sqrt(Math.Pow(curSollPunkt.X, 2) + Math.Pow(curSollPunkt.Y, 2) + Math.Pow(curSollPunkt.Z, 2));
            double einfacheDistanzOhneManipulationIstTasterMitte = Math.Sqrt(Math.Pow(mittelPunktTaster.X, 2) + Math.Pow(mittelPunktTaster.Y, 2) + Math.Pow(mittelPunktTaster.Z, 2));

            double diff = einfacheDistanzOhneManipulationIstTasterMitte - einfacheDistanzOhneManipulationSoll;

            return Math.Round(diff, DatenModell.globalConfigRoeders.TasterRadiusRundung_DezimalstellenTyp2, MidpointRounding.AwayFromZero);
        }

        /// <summary>
        /// An empty list counts as even, so a txt file with nothing after the header passes the
        /// check.
        /// </summary>
        private static Boolean AnzahlPunkteIstGerade(List<string> punkteListe)
        {
            int anzahl = punkteListe.Count;
            if (anzahl % 2 == 0)
                return true;
            else
                return false;
        }

        /// <summary>
        /// Reads the whole file with StreamReader's default encoding detection. Lines are kept
        /// untrimmed, and those that are empty or whitespace only are dropped.
        /// </summary>
        private static List<string> lesePunkteAusTextFile(string fileName)
        {
            StreamReader sr = new StreamReader(fileName);
            string line = String.Empty;
            List<string> data = new List<string>();

            do
            {
                line = sr.ReadLine();

                if (line != null && line.Trim() != String.Empty)
                {
                    data.Add(line);
                }

            } while (line != null);

            sr.Close();
            return data;
        }
    }
}
