/*
 * Reads a semicolon-separated point file into an ErgebnisListe. Files whose first line has seven
 * fields or fewer are handed to RoedersTyp2ToErgebnisListParser. Otherwise each line carries
 * nominal and actual coordinates, a control number and a radius. Lines with control number 0 are
 * calibration records whose offset and normal are stored in order, and lines with a positive
 * number n are corrected with the n-th calibration record and added as results.
 */
using System;
using System.Globalization;
using System.Collections.Generic;
using System.IO;
using ZENLELIN.BaseGeo;



namespace Messergebnisse
{
    internal static class RoedersToErgebnisListParser
    {
        
        /// <summary>
        /// Röders Typ1 Dateien lesbar machen!
        /// </summary>
        internal static ErgebnisListe LadeDatenAusRoedersDatDatei(String loadFile)
        {
            ErgebnisListe ergebnisse = new ErgebnisListe();

            NumberFormatInfo nf = new NumberFormatInfo();
            nf.NumberDecimalSeparator = ".";

            List<String> Punkteliste = lesePunkteAusTextFile(loadFile);
            // Assumes at least one non-blank line; an empty file fails here on index 0.
            String[] curParts = Punkteliste[0].Split(new char[] { ';' });
            if (curParts.Length <= 7)
                //this is a Typ2 input!
                return RoedersTyp2ToErgebnisListParser.LadeDatenAusRoedersDatTyp2Datei(loadFile);


            List<Vektor> IstZuSollVektoren = new List<Vektor>();
            List<Vektor> TasterNormVektoren = new List<Vektor>();

            try
            {
                for (int counter = 0; counter < Punkteliste.Count; counter++)
                {
                    // The spaces inserted before signs are accepted by double.Parse and
                    // short.Parse, whose default number styles allow leading white space.
                    String curLine = Punkteliste[counter].Replace("-", " -").Replace("+", " +").Replace(",", ".");
                    curParts = curLine.Split(new char[] { ';' });
                    Punkt3D curPunkt = new Punkt3D();

                    Punkt3D sollPunkt = new Punkt3D();
                    Punkt3D istPunkt = new Punkt3D();

                    sollPunkt.X = double.Parse(curParts[0], nf);
                    sollPunkt.Y = double.Parse(curParts[1], nf);
                    sollPunkt.Z = double.Parse(curParts[2], nf);

                    istPunkt.X = double.Parse(curParts[3], nf);
                    istPunkt.Y = double.Parse(curParts[4], nf);
                    istPunkt.Z = double.Parse(curParts[5], nf);

                    short ControlMeasurement = short.Parse(curParts[10], nf);
                    double RadiusMeasured = double.Parse(curParts[11], nf);

                    // The probe point curPunkt is the actual point moved by the measured radius
                    // along the normalised vector built from the actual and nominal points.
                    Vektor soll_ZU_ist = new Vektor(istPunkt, sollPunkt);
                    Vektor tasterNormVektor = soll_ZU_ist.getNormVector();
                    Vektor calibrierVektor = new Vektor(RadiusMeasured * tasterNormVektor.CX, RadiusMeasured * tasterNormVektor.CY, RadiusMeasured * tasterNormVektor.CZ);
                    curPunkt.X = calibrierVektor.CX + istPunkt.X;
                    curPunkt.Y = calibrierVektor.CY + istPunkt.Y;
                    curPunkt.Z = calibrierVektor.CZ + istPunkt.Z;

                    // Calibration record: the vector built from curPunkt and the nominal point is
                    // stored at the next list position together with the reversed normal. Later
                    // lines refer to these positions as 1, 2, 3 and so on.
                    if (ControlMeasurement == 0)
                    {
                        Vektor sollZuIstKalibrier = new Vektor(curPunkt, sollPunkt);
                        IstZuSollVektoren.Add(sollZuIstKalibrier);
                        TasterNormVektoren.Add(tasterNormVektor.getReverted()); // invertieren für die erste Norm, damit der erste Tasterwert positiv ist. 
                    }
                    else
                    {
                        // Measurement line n adds the components of list entry n - 1 to curPunkt,
                        // so control number 2 uses the second calibration line. Negative numbers
                        // produce no result.
                        if (ControlMeasurement > 0)
                        {
                            Punkt3D modifiziertICurPunkt = curPunkt;
                            modifiziertICurPunkt.X += IstZuSollVektoren[ControlMeasurement - 1].CX;
                            modifiziertICurPunkt.Y += IstZuSollVektoren[ControlMeasurement - 1].CY;
                            modifiziertICurPunkt.Z += IstZuSollVektoren[ControlMeasurement - 1].CZ;

                            Ergebnis curErgebnis = new Ergebnis(modifiziertICurPunkt, sollPunkt, false, DatenModell.globalConfigAuswertung.ToleranzMax, DatenModell.globalConfigAuswertung.ToleranzMin, TasterNormVektoren[ControlMeasurement - 1], RadiusMeasured);
                            ergebnisse.Add(curErgebnis);
                        }
                    }
                }
            }
            catch (IndexOutOfRangeException)
            {
                // Thrown by array indexing when a line has fewer than 12 fields. A control number
                // beyond the stored calibrations raises ArgumentOutOfRangeException from the list
                // instead, which lands in the general catch.
                throw new IndexOutOfRangeException("Die Anzahl an Kalibrierpunkten stimmt nicht mit der Anzahl an Messpunkten überein. Bitte Datei prüfen!");
            }
            catch (Exception ex)
            {
                throw new Exception("Fehler beim einlesen des Roeders-Dat-Files.", ex);
            }
            return ergebnisse;
        }
        

        static private List<String> lesePunkteAusTextFile(String fileName)
        {
            System.IO.StreamReader file = new System.IO.StreamReader(fileName);
            String line;

            List<String> TxtList = new List<String>();

            do
            {
                line = file.ReadLine();

                if (line != null)
                {
                    // Blank or white-space-only lines are dropped, so list positions refer to
                    // non-blank lines only.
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
