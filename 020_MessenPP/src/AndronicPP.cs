/*
 * Generates a touch-probe NC program that first checks against the calibration sphere and then
 * probes the workpiece. Every line is collected in one list, and the list is written to the target
 * file only at the end. The header sets up the log file, loads the probe of the first point and
 * orients the spindle. An optional block then probes the sphere top in Z and recomputes the zero
 * point from it. Two passes over the same point list follow: the first touches the sphere along
 * each point's normal, the second touches the workpiece surface points. Both passes log the
 * nominal point scaled by 10000 and share the point counter, the first-approach flag and the
 * safety height variable.
 */
using DatenModell;
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;

namespace MessenPP
{
    /// <summary>
    /// Holds no state of its own; apart from the filename and the project, every value comes from
    /// globalConfigAndronic.
    /// </summary>
    public class AndronicPP : IPP
    {
        /// <summary>
        /// Walks data.MesspunktListe twice in the same order, so point numbers in the calibration
        /// and probing sections refer to the same list entry. The filename is both the output path
        /// and the source of the program and log names.
        /// </summary>
        public void export(string filename, MessProjekt data)
        {
            // Sets only the decimal separator, so values formatted with nrFormat read e.g. 12.5
            // and not 12,5 under a German system culture.
            NumberFormatInfo nrFormat = new NumberFormatInfo();
            nrFormat.NumberDecimalSeparator = ".";

            // For an output file named teil1.nc this gives teil1, which is used in the %PROGRAM
            // header and in every log file name.
            string fileNameOhneExtension = Path.GetFileNameWithoutExtension(filename);
            string NCdateiInput = fileNameOhneExtension + "_cal";
            string relativerPfad = System.IO.Path.GetDirectoryName(filename);



            // Fixed three decimals for coordinates, e.g. 12.34567 becomes 12.346 and 5 becomes
            // 5.000. Feeds and Q values are written with nrFormat alone and keep their shortest
            // form.
            string numberFormat = "0.000";

            // messpunkt und Taster
            Messpunkt firstMessPunkt = data.MesspunktListe[0];
            // The probe of the first point is loaded once, and the calibration loop rejects any
            // point with another probe name. Indexing element 0 needs at least one point in the
            // list.
            string toolname = firstMessPunkt.CurrentTaster.TasterName;
            // Only the automatic zero-point block uses this first value, e.g. sphere radius 12.5
            // plus approach length 5 gives Z17.500. Both loops overwrite it per point.
            double sicherheitsHoeheZ =   
                globalConfigAndronic.KalibrierkugelRadius  // Gemesene punkte sind min 2 x Kugelradius entfernt von Kalibrierkugelmittelpunkt
                + firstMessPunkt.Anfahrlaenge_mm;

            // start
            List<string> output = new List<string>();
            List<string> spanPpaFile = new List<string>();
            output.Add("%PROGRAM:" + fileNameOhneExtension);

            output.Add("#Para_expr");
            output.Add(";Probing Move Speed: F" + globalConfigAndronic.VorschubEilgang);
            output.Add(";Probing Safe Move Speed: F" + globalConfigAndronic.VorschubAnfahren);
            output.Add(";Probing Touch Speed: F" + globalConfigAndronic.VorschubMessen);

            output.Add("G71");
            output.Add("G90");
            output.Add("G181D1; Empty Log File");
            // FesterAusgabePfad is joined to the base name with no separator in between, so it
            // must end with one. Every later G23 line builds the same log path in the same way.
            output.Add("G23 N=\"" + globalConfigAndronic.FesterAusgabePfad + fileNameOhneExtension + ".log\" P4");
            output.Add("G79");
            // Selects the calibration sphere zero point from the configured G number and P value,
            // e.g. 54 and 2 give G54P2.
            output.Add("G" + globalConfigAndronic.KalibrierkugelNP_G + "P" + globalConfigAndronic.Kalibrierkugel_P);

            //load tool
            output.Add(";Load Tool First");
            // The tool word is the probe name exactly as stored, e.g. a name 5 gives T5M06.
            output.Add("T" + toolname + "M06");

            // kalibrieren und Orientate Spindle
            output.Add(";Orientate Spindle");
            output.Add("M19S0");
            //probeInitial
            output.Add("G0G25H0");
            output.Add("G282 A1");
            output.Add("D0Z0");
            output.Add("X-200Y0");
            output.Add("D1");
            output.Add("G282 A0");






            // When enabled, the sphere top is probed in Z and the zero point is recomputed from it
            // through Q variables. Q1 holds the negative search distance, e.g. search path 5 and
            // radius 12.5 give Q1=-17.5. When disabled, only the sphere zero point is selected.
            if(globalConfigAndronic.AutomatischeNullpunktaufnahmeKalibrierKugel)
            {
                // Messung durchführen aufgrund der Kalibrierung werden die Mittelpunktskoordinaten zurückgegeben mit der Funktion
                //"G783, “3”, D9, O = Q51, N = Q52, K2, R2005, L=Q12" da die Kalibrierkugel mit dem Tool gefast ist

                output.Add(";#################################################");
                // variablen aus Messprogramm bzhw. PP-Editor
                output.Add("Q1=" + ((globalConfigAndronic.MessSuchWeg + globalConfigAndronic.KalibrierkugelRadius) * -1).ToString(nrFormat) + "  ;Suchweg pos/neg");
                output.Add("Q10=" + globalConfigAndronic.KalibrierkugelRadius.ToString(nrFormat) + "     ;Nullpunktwert pos/neg");
                output.Add("Q20=" + globalConfigAndronic.KalibrierkugelNP_G + "  ;Nullpunkt");
                output.Add("Q21=" + globalConfigAndronic.Kalibrierkugel_P + "    ;Seite");
                output.Add(";#########################################################");
                // Messung
                //Z-Antasten
                // erste Bewegung im Vorschub-Eilgang
                output.Add("G" + globalConfigAndronic.KalibrierkugelNP_G + "P" + globalConfigAndronic.Kalibrierkugel_P);          // Nullpunkt
                output.Add("G1 B0 C0 F3000");                                   // Tischplatte in 0Grad Stellung schwenken
                output.Add("G1X0Y0F2500");                                      // mittig auf Platte fahren (ist aber keine gesonderte Bewegung sondern geht in die Werkzeugachsenausrichtung rein)
                output.Add("G01Z" + sicherheitsHoeheZ.ToString(numberFormat, nrFormat) + "F" + globalConfigAndronic.VorschubEilgang.ToString(nrFormat)); //mit Anfahrlänge(kugelradius) x mm oberhalb der Kugelhalterung

                output.Add("G53");                                              // Programmierte APSolute-Koordinaten sind Maschinenkoordinaten
                // The target depth is the sphere radius plus the approach length plus the probe
                // tip radius, e.g. 12.5 + 5 + 1 gives Z-18.5. It is written in shortest form
                // because no pattern is passed.
                output.Add("G482B0.0000Z-" + (globalConfigAndronic.KalibrierkugelRadius + firstMessPunkt.Anfahrlaenge_mm + firstMessPunkt.CurrentTaster.Tasterradius_in_mm ).ToString(nrFormat) +
                                    "D40.0000A0. R2.I270.J4.O54N5E150.");       // Z- Antastung bis eine Messabtastabweichung vom Ende des Antastweges der Taststiftspitze festgestellt wird
                                                                                // oder bis dieser Abstand erreicht ist
                output.Add("G79");
                // Restores the sphere zero point before retracting to the safety height and
                // recentring over the table for the Z cycle.
                output.Add("G" + globalConfigAndronic.KalibrierkugelNP_G + "P" + globalConfigAndronic.Kalibrierkugel_P);
                output.Add("G01Z" + sicherheitsHoeheZ.ToString(numberFormat, nrFormat) + "F" + globalConfigAndronic.VorschubEilgang.ToString(nrFormat));
                output.Add("G1X0Y0F2500");
                output.Add("G53");
                //Z-Nullpunkt
                output.Add(";Z-Nullpunkt");
                // Reads Q1, Q20 and Q21, so the Q assignments at the top of this block must stay
                // ahead of it.
                output.Add("G487 X0.000 Y0.000 Z=Q1 E150.000 O=Q20 N=Q21 A0 B0 C1 D0 R1");
                output.Add("G79");
                output.Add("G783,0 D9 O=Q20 N=Q21 K2 R2005");
                output.Add("G1 Z=FKV[2005]+50");                        //  Ist unbedingt notwendig um Zugriff auf den Messwert des Hochpunktes zu bekommen.
                                                                        //  der von der PAL Funktion G783 zurückgegeben wird gültig immer nur die verwendete Nullpunkttabellenzeile gespeichert wird
                output.Add("Q30=FKV[2005]-Q10");
                // L=Q30 passes the value computed on the previous line, so these two lines must
                // keep this order.
                output.Add("G783,0 D5 O=Q20 N=Q21 K2 L=Q30");            //    <<<< 'ZERO' Punkt Berechnung

                //X-Y-Anfahren
                output.Add("G" + globalConfigAndronic.KalibrierkugelNP_G + "P" + globalConfigAndronic.Kalibrierkugel_P);
                output.Add(";#########################################################");

            }
            else
            {
                // Without the automatic measurement, the configured sphere zero point is taken as
                // it is.
                output.Add("G" + globalConfigAndronic.KalibrierkugelNP_G + "P" + globalConfigAndronic.Kalibrierkugel_P);

            }




            // Kalibrieren am Polpunkt
            int iPointCounter = 1;
            // Limits the rapid approach to the sphere to the first calibration point; later points
            // start from the retract height of the previous one.
            bool anfahrenAnKalibrierpunktSchonWegBenutzt = false;
            foreach (Messpunkt P in data.MesspunktListe)
            {
                // Nominal point on the calibration sphere along the point's normal, e.g. normal
                // (0.6, 0, 0.8) and radius 10 give (6, 0, 8). For a unit normal this point is one
                // radius from the origin.
                double kalibrierX = P.X_NormVector_Rel * globalConfigAndronic.KalibrierkugelRadius;
                double kalibrierY = P.Y_NormVector_Rel * globalConfigAndronic.KalibrierkugelRadius;
                double kalibrierZ = P.Z_NormVector_Rel * globalConfigAndronic.KalibrierkugelRadius;

                //Anfahren auf Kalibrierkokon:
                //Bei  Kalibrieren des Tasters: Auf abseits gelegenen Punkt auf "D17: Sicherheitsebene außerhalb" fahren
                sicherheitsHoeheZ = globalConfigAndronic.KalibrierkugelRadius + P.SicherheitsEbene;






                double anfahrAbstand = P.Anfahrlaenge_mm;
                double m_halteflaecheZ = P.Werkstueck.Zmax;
                double sicherheitsEbene = P.SicherheitsEbene;
                // Only half of this value, the tip radius, is used in the positions below.
                double toolDurchmesser = P.CurrentTaster.Tasterradius_in_mm * 2;

                double norrnVectorX = P.X_NormVector_Rel;
                double norrnVectorY = P.Y_NormVector_Rel;
                double norrnVectorZ = P.Z_NormVector_Rel;




                //  erster PUnkt,  anfahrpunkt  vor P+N*Anfahrlänge
                double kugelMittelpunktX =  kalibrierX + P.X_NormVector_Rel * anfahrAbstand + P.X_NormVector_Rel * toolDurchmesser * 0.5;
                // The tip centre sits on the normal, at the approach length plus the tip radius
                // beyond the sphere point.
                double kugelMittelpunktY =  kalibrierY + P.Y_NormVector_Rel * anfahrAbstand + P.Y_NormVector_Rel * toolDurchmesser * 0.5;
                double kugelMittelpunktZ = kalibrierZ + P.Z_NormVector_Rel * anfahrAbstand + P.Z_NormVector_Rel * toolDurchmesser * 0.5;

                //  zweiter PUnkt, antastpunkt     Kugelmittelpunkt -0,5mm
                double toolAbtastPunktX = kugelMittelpunktX;
                double toolAbtastPunktY = kugelMittelpunktY;
                // Only Z is lowered by the tip radius; X and Y stay at the centre. With radius 10,
                // normal (0,0,1), approach 5 and tip radius 1: sphere point Z 10, centre Z 16,
                // this point Z 15, first-approach point Z 15.
                double toolAbtastPunktZ = kugelMittelpunktZ - toolDurchmesser * 0.5f;


                //  dritter PUnkt, antastweg     P+N*Antastweg
                double kalibrierPunktX = kalibrierX + P.X_NormVector_Rel * anfahrAbstand;
                // Used only for the XY of the rapid move before the first point.
                double kalibrierPunktY = kalibrierY + P.Y_NormVector_Rel * anfahrAbstand;
                double kalibrierPunktZ = kalibrierZ + P.Z_NormVector_Rel * anfahrAbstand;

                //-------------- Punkt 4.5 bis 5 für Antastbewegung --------------------------------------
                double antastX = P.X_NormVector_Rel * (anfahrAbstand + globalConfigAndronic.MessSuchWeg);
                double antastY = P.Y_NormVector_Rel * (anfahrAbstand + globalConfigAndronic.MessSuchWeg);
                double antastZ = P.Z_NormVector_Rel * (anfahrAbstand + globalConfigAndronic.MessSuchWeg);

                // Reversed so the probing vector points back along the normal, e.g. normal
                // (0,0,1), approach 5 and search path 3 give Z-8.000.
                antastX *= -1;
                antastY *= -1;
                antastZ *= -1;


                string tastername = P.CurrentTaster.TasterName;
                // A point whose probe differs from the first one aborts the export. Since the file
                // is written only at the end, no file is produced in that case.
                if (toolname != tastername)
                    throw new Exception("Tasterwechsel bei diesem Postprozessor nicht erlaubt");

                // First point only: XY rapid at the current height, then Z to the safety height,
                // then the B/C reset when PpAusgabeAchsenNullstellen is set.
                if (!anfahrenAnKalibrierpunktSchonWegBenutzt)
                {
                    output.Add("G00X" + kalibrierPunktX.ToString(numberFormat, nrFormat) + "Y" + kalibrierPunktY.ToString(numberFormat, nrFormat) );
                    output.Add("G00Z" + sicherheitsHoeheZ.ToString(numberFormat, nrFormat));
                    if (globalConfigAndronic.PpAusgabeAchsenNullstellen)
                        output.Add("G01B0C0F1000"); // Probetilt wieder auf null fahren
                    anfahrenAnKalibrierpunktSchonWegBenutzt = true;
                }


                // Point numbers start at 1 and restart at 1 in the probing pass, so the
                // calibration and probing markers of the same list entry carry the same number.
                output.Add(";Probing Calibrate beginn Point Nr. " + iPointCounter);


                // For each point: XY at the rapid feed, then Z down to the tip centre and on to
                // the touch point at the approach feed. Then comes the G487 probing move at the
                // measuring feed, followed by G79.
                output.Add("G01X" + kugelMittelpunktX.ToString(numberFormat, nrFormat) + "Y" + kugelMittelpunktY.ToString(numberFormat, nrFormat) + "F" + globalConfigAndronic.VorschubEilgang.ToString(nrFormat));
                output.Add("G01Z" + kugelMittelpunktZ.ToString(numberFormat, nrFormat) + "F" + globalConfigAndronic.VorschubAnfahren.ToString(nrFormat));
                output.Add("G01Z" + toolAbtastPunktZ.ToString(numberFormat, nrFormat) + "F" + globalConfigAndronic.VorschubAnfahren.ToString(nrFormat));
                output.Add("G487X" + antastX.ToString(numberFormat, nrFormat) + "Y" + antastY.ToString(numberFormat, nrFormat) + "Z" + antastZ.ToString(numberFormat, nrFormat) + " E" + globalConfigAndronic.VorschubMessen.ToString(nrFormat) + " D0 H0 R1");
                output.Add("G79");


                // Logs the nominal sphere point, not the touched position, scaled by 10000, e.g. 6
                // mm gives 60000 and 0.25 mm gives 2500.
                output.Add("IKV[100]=" + (10000 * kalibrierX).ToString(nrFormat));
                output.Add("IKV[101]=" + (10000 * kalibrierY).ToString(nrFormat));
                output.Add("IKV[102]=" + (10000 * kalibrierZ).ToString(nrFormat));
                // The three G23 lines name the same log file and refer to IKV[100] to IKV[102]
                // through I100 to I102, so the assignments above must come first.
                output.Add ("G23 P5 N=\"" + globalConfigAndronic.FesterAusgabePfad + fileNameOhneExtension + ".log\" I100");
                output.Add ("G23 P5 N=\"" + globalConfigAndronic.FesterAusgabePfad + fileNameOhneExtension + ".log\" I101");
                output.Add ("G23 P5 N=\"" + globalConfigAndronic.FesterAusgabePfad + fileNameOhneExtension + ".log\" I102");


                // Retracts to this point's safety height, so the next point's XY move starts from
                // there.
                output.Add("G01Z" + sicherheitsHoeheZ.ToString(numberFormat, nrFormat) + "F" + globalConfigAndronic.VorschubEilgang.ToString(nrFormat));
              

                output.Add(";Probing Calibrate end Point Nr. " + iPointCounter);

                iPointCounter++;
            }
            output.Add(";Probing Calibrate end");










            // Antasten ---------------------------------------------------------------

            anfahrenAnKalibrierpunktSchonWegBenutzt = false;
            // The counter and the approach flag start over, so the probing pass numbers its points
            // from 1 and emits its own first approach.
            iPointCounter = 1;
            foreach (Messpunkt P in data.MesspunktListe)
            {
                double toolDurchmesser = P.CurrentTaster.Tasterradius_in_mm * 2;
                double anfahrAbstand = P.Anfahrlaenge_mm;
                double m_halteflaecheZ = P.Werkstueck.Zmax;
                double sicherheitsEbene = P.SicherheitsEbene;

                // Workpiece surface point in millimetres; the probing pass uses it where the
                // calibration pass used the sphere point.
                double antastpunktX = P.X_FlächenPunktRelInMillimeter;
                double norrnVectorX = P.X_NormVector_Rel;
                double antastpunktY = P.Y_FlächenPunktRelInMillimeter;
                double norrnVectorY = P.Y_NormVector_Rel;
                double antastpunktZ = P.Z_FlächenPunktRelInMillimeter;
                double norrnVectorZ = P.Z_NormVector_Rel;


                //  erster PUnkt,  anfahrpunkt  vor P+N*Anfahrlänge
                double kugelMittelpunktX = P.X_FlächenPunktRelInMillimeter + P.X_NormVector_Rel * anfahrAbstand + P.X_NormVector_Rel * toolDurchmesser * 0.5;
                double kugelMittelpunktY = P.Y_FlächenPunktRelInMillimeter + P.Y_NormVector_Rel * anfahrAbstand + P.Y_NormVector_Rel * toolDurchmesser * 0.5;
                double kugelMittelpunktZ = P.Z_FlächenPunktRelInMillimeter + P.Z_NormVector_Rel * anfahrAbstand + P.Z_NormVector_Rel * toolDurchmesser * 0.5;

                //  zweiter PUnkt, antastpunkt     Kugelmittelpunkt -0,5mm
                double toolAbtastPunktX = kugelMittelpunktX;
                double toolAbtastPunktY = kugelMittelpunktY;
                // Same geometry as in the calibration pass, but taken from the surface point:
                // surface Z 5, normal (0,0,1), approach 5 and tip radius 1 give centre Z 11 and
                // touch point Z 10.
                double toolAbtastPunktZ = kugelMittelpunktZ - toolDurchmesser * 0.5f;


                //  dritter PUnkt, anfahrpunkt     P+N*Anfahrlänge
                double anfahrX = P.X_FlächenPunktRelInMillimeter + P.X_NormVector_Rel * anfahrAbstand;
                double anfahrY = P.Y_FlächenPunktRelInMillimeter + P.Y_NormVector_Rel * anfahrAbstand;
                // Unlike X and Y, Z also adds SicherheitsEbene, e.g. surface Z 5, SicherheitsEbene
                // 30, normal (0,0,1) and approach 5 give 40. This is the height of the first rapid
                // approach.
                double anfahrZ = P.Z_FlächenPunktRelInMillimeter + sicherheitsEbene + (P.Z_NormVector_Rel * anfahrAbstand);

                // Retract height for every probing point, e.g. SicherheitsEbene 30 above workpiece
                // top Zmax 20 gives 50.
                sicherheitsHoeheZ = sicherheitsEbene + m_halteflaecheZ;

                string tempAnfahrStr = anfahrAbstand.ToString(numberFormat, nrFormat);
                double i = P.X_NormVector_Rel;
                double j = P.Y_NormVector_Rel;
                double k = P.Z_NormVector_Rel;
                double h = P.X_NormVector_Rel;
                double l = P.Y_NormVector_Rel;
                double m = P.Z_NormVector_Rel;





                //-------------- Punkt 4.5 bis 5 für Antastbewegung --------------------------------------
                double antastX = P.X_NormVector_Rel * (anfahrAbstand + globalConfigAndronic.MessSuchWeg);   // Anfahrlänge plus Messweg
                // Same search vector as in calibration: the negated normal scaled by the approach
                // length plus the search path.
                double antastY = P.Y_NormVector_Rel * (anfahrAbstand + globalConfigAndronic.MessSuchWeg);
                double antastZ = P.Z_NormVector_Rel * (anfahrAbstand + globalConfigAndronic.MessSuchWeg);

                antastX *= -1;
                antastY *= -1;
                antastZ *= -1;

                // Before the first surface point, the header retract sequence is repeated and the
                // workpiece zero point replaces the sphere zero point.
                if (!anfahrenAnKalibrierpunktSchonWegBenutzt)
                {
                    output.Add("G0G25H0");
                    output.Add("G282 A1");
                    output.Add("D0Z0");
                    output.Add("X-200Y0");
                    output.Add("D1");
                    output.Add("G282 A0");
                    output.Add("G" + globalConfigAndronic.WerkstueckNP_G + "P" + globalConfigAndronic.WerkstueckNP_P);
                    output.Add("G00X" + anfahrX.ToString(numberFormat, nrFormat) + "Y" + anfahrY.ToString(numberFormat, nrFormat));
                    output.Add("G00Z" + anfahrZ.ToString(numberFormat, nrFormat));
                    if (globalConfigAndronic.PpAusgabeAchsenNullstellen)
                        output.Add("G01B0C0F1000"); // Probetilt wieder auf null fahren
                    output.Add(";Probing Cycle Start");
                    anfahrenAnKalibrierpunktSchonWegBenutzt = true;

                }


                output.Add(";Probing beginn Point Nr. " + iPointCounter);


                // Same move sequence as in the calibration pass, only from the surface-based
                // positions.
                output.Add("G01X" + kugelMittelpunktX.ToString(numberFormat, nrFormat) + "Y" + kugelMittelpunktY.ToString(numberFormat, nrFormat) + "F" + globalConfigAndronic.VorschubEilgang.ToString(nrFormat));
                output.Add("G01Z" + kugelMittelpunktZ.ToString(numberFormat, nrFormat) + "F" + globalConfigAndronic.VorschubAnfahren.ToString(nrFormat));
                output.Add("G01Z" + toolAbtastPunktZ.ToString(numberFormat, nrFormat) + "F" + globalConfigAndronic.VorschubAnfahren.ToString(nrFormat));
                output.Add("G487X" + antastX.ToString(numberFormat, nrFormat) + "Y" + antastY.ToString(numberFormat, nrFormat) + "Z" + antastZ.ToString(numberFormat, nrFormat) + " E" + globalConfigAndronic.VorschubMessen.ToString(nrFormat) + " D0 H0 R1");
                output.Add("G79");
                output.Add(";Probing Move Composite End");
                output.Add(";Probing Move Safe" );
                // Logs the nominal surface point scaled by 10000, reusing the same three IKV slots
                // for every point.
                output.Add("IKV[100]=" + (10000 * antastpunktX).ToString(nrFormat));
                output.Add("IKV[101]=" + (10000 * antastpunktY).ToString(nrFormat));
                output.Add("IKV[102]=" + (10000 * antastpunktZ).ToString(nrFormat));
                output.Add("G23 P5 N=\"" + globalConfigAndronic.FesterAusgabePfad + fileNameOhneExtension + ".log\" I100");
                output.Add("G23 P5 N=\"" + globalConfigAndronic.FesterAusgabePfad + fileNameOhneExtension + ".log\" I101");
                output.Add("G23 P5 N=\"" + globalConfigAndronic.FesterAusgabePfad + fileNameOhneExtension + ".log\" I102");


                // Retracts to Zmax plus SicherheitsEbene before the next point.
                output.Add("G01Z" + sicherheitsHoeheZ.ToString(numberFormat, nrFormat) + "F" + globalConfigAndronic.VorschubEilgang.ToString(nrFormat));
               


                output.Add(";end Point Nr:" + iPointCounter);
                iPointCounter++;
            }

            output.Add(";Probing Cycle End");


            //File End
            output.Add(";Program End");
            output.Add("G23 N=\"" + globalConfigAndronic.FesterAusgabePfad + fileNameOhneExtension + ".log\" P5");
            // Repeats the header retract sequence before M30.
            output.Add("G0G25H0");
            output.Add("G282 A1");
            output.Add("D0Z0");
            output.Add("X-200Y0");
            output.Add("D1");
            output.Add("G282 A0");
            output.Add("M30");

            // Written in one step at the end, replacing any existing file. An exception anywhere
            // above leaves the target file untouched.
            File.WriteAllLines(filename, output.ToArray());

        }
    }
}
