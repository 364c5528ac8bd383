/*
 * Produces a Heidenhain probing program that touches a calibration sphere at a grid of points and
 * records, for each point, the nominal position, the probing vector and the measured result in a
 * matrix table on the control. Two entry points choose the TNC 530 or TNC 640 dialect and share
 * one private export routine. That routine first writes the empty .tab file with numbered rows,
 * then builds the sphere points as position-plus-normal tuples, then emits the NC program, whose
 * FN 27 TABWRITE lines fill those rows when it runs. The program's row numbers must stay in step
 * with the rows created in the table, and both counts come from the same horizontal and vertical
 * point settings in globalConfigHeidenhain.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Windows.Forms; 

namespace MessenPP.Heidenhain
{
    using DatenModell;
    /// <summary>
    /// Static generator whose only own state is the debug switch below; the rest of its input comes
    /// from method arguments and the globalConfigHeidenhain and globalConfigSystem settings, and
    /// its output goes straight to files.
    /// </summary>
    static internal class HeidenhainMatrixGenerator
    {
        #region Verschiedenesa
        /// <summary>
        /// When true, the calculation step after each probe calls the 351.h program in place of the
        /// 351.cyc cycle, in both dialects.
        /// </summary>
        static bool zyklenDebug = false;
        #endregion

        #region Hauptablauf zum Exportieren des Heidenhain Formates

        /// <summary>
        /// TNC 530 dialect: old #STRUCTBEGIN table with rows from 0, CALL PGM for cycles, and probe
        /// feed FQ40.
        /// </summary>
        internal static void exportTNC530(string filename, MessProjekt data)
        {
            export(filename, data, "tnc530");
        }
        /// <summary>
        /// TNC 640 dialect: TableDescription table with rows from 1, SEL CYCLE plus CYCL CALL for
        /// cycles, and probe feed FQ1440.
        /// </summary>
        internal static void exportTNC640(string filename, MessProjekt data)
        {
            export(filename, data, "tnc640");
        }

        /// <summary>
        /// The table is written before the program, and the program's TABWRITE row numbers assume
        /// that table exists with enough rows. The table and the program land in the folder of
        /// filename; the table is named after the configured matrix table, not after filename.
        /// </summary>
        private static void export(string filename, MessProjekt data, string hhFormat)
        {

            NumberFormatInfo nbfi = new NumberFormatInfo();
            nbfi.NumberDecimalSeparator = ".";
            string DateiName = Path.GetFileNameWithoutExtension(filename);
            String savePath = Path.GetDirectoryName(filename);


            //nötige einstellung für die matrix erstellung
            String MatrixTabellenName = globalConfigHeidenhain.MatrixKalibrierenTabellenName;
            int calSphereHstep = globalConfigHeidenhain.KalibrierKugelHorizontalePunkte; // anzahl der punkte auf der horizontalen Ebene
            int calSphereVstep = globalConfigHeidenhain.KalibrierKugelVertikalePunkte;// anzahl der Messpunkt Zeilen auf der kugel



            // Two rows more than the ring points: one for the header row that holds point count
            // and sphere radius, one for the top point. Example: 8 horizontal and 3 vertical
            // points give 2 + 24 = 26 rows, for 25 sphere points.
            int mengeKalPunkte = 2 + calSphereHstep * calSphereVstep;
            // Writes savePath\<table name>.tab, replacing an existing file; the hhFormat value
            // selects the table layout.
            createTab_abHeidenhainVersion09(data, savePath, MatrixTabellenName, hhFormat, mengeKalPunkte);


            //punkte berechung 
            double calSphereBaseRadius = globalConfigHeidenhain.KalibrierKugelRadius;
            List<Tuple<double, double, double, double, double, double>> pointList = new List<Tuple<double, double, double, double, double, double>>();
            // Each tuple is X, Y, Z on the sphere relative to its centre, followed by the unit
            // outward normal Vx, Vy, Vz.
            pointList = creatPointList(calSphereBaseRadius, calSphereHstep, calSphereVstep); // table of points
            // The two entry points only pass "tnc530" or "tnc640", so the program is written in
            // both cases; any other format string would leave only the table behind.
            if (hhFormat.ToLower() == "tnc530" || hhFormat.ToLower() == "tnc640") saveMatrixHHTncFile(filename, pointList, data, hhFormat);

        }

        /// <summary>
        /// Builds the program as a list of lines in three parts: header with tool calls, datum and
        /// the table header row; one block per sphere point that orients, approaches, probes,
        /// retracts, calls the calculation cycle and writes a table row; and a footer. countsave is
        /// the table row written next and moves forward by one per row.
        /// </summary>
        private static void saveMatrixHHTncFile(string filename, List<Tuple<double, double, double, double, double, double>> pointList, MessProjekt data, string hhFormat)
        {
            // schreiben der heideneham cnc datei


            NumberFormatInfo nbfi = new NumberFormatInfo();
            nbfi.NumberDecimalSeparator = ".";
            List<string> heidenhain = new List<string>();
            string tempDateiName = Path.GetFileNameWithoutExtension(filename);
            String savePath = Path.GetDirectoryName(filename);
            string heidenhainProjectFilename = Path.GetFileNameWithoutExtension(filename) + globalConfigHeidenhain.DateiendungHeidenhain;

            int countsave = 0;
            // The first row number must match the table layout: the TNC 530 table is numbered from
            // 0, the TNC 640 table from 1. Example with 25 points: TNC 640 writes rows 1 to 26,
            // which is exactly the 26 rows created.
            if (hhFormat.ToLower() == "tnc640") countsave = 1;

            // Einträge der Schleifen:
            // hole Taster und Nennradius aus der ersten Tasternennradius muss gleich sein.
            var tempmp = data.MesspunktListe[0];
            // Probe, approach length and safety plane come from the first measuring point only, so
            // the project needs at least one. TastererRadius holds twice the probe radius, the
            // diameter printed in the header.
            double TastererRadius = tempmp.CurrentTaster.Tasterradius_in_mm * 2;
            double distance = tempmp.Anfahrlaenge_mm;
            double calSphereBaseRadius = globalConfigHeidenhain.KalibrierKugelRadius;
            // The safe Z used in the loop is this safety plane plus the sphere radius, i.e.
            // measured above the top of the sphere.
            double secureZHeight = tempmp.SicherheitsEbene;
            string ToolCallName = tempmp.CurrentTaster.TasterName;
            // Optional spindle orientation M line, emitted after each orientation cycle only when
            // not empty.
            string heidenhainMDelimitter = globalConfigHeidenhain.TasterOrientierungM19oderM20;
            // Folder on the control that holds the cycles and the matrix table.
            string tncPfad = globalConfigHeidenhain.FesterTncOrdnerDerZyklen;

            // Kopf des Programms 
            heidenhain.Add("0  BEGIN PGM " + tempDateiName + " MM");
            // Comment header; WERKSTUECK_OBERS_Z shows the sphere radius because the top point of
            // the list lies at Z = radius.
            heidenhain.Add("; KUGELMATRIX 3D");
            heidenhain.Add("; MESSKUGEL DURCHMESSER= " + TastererRadius.ToString("F" + globalConfigSystem.AnzahlKommastellenBeiMilimeter, (System.IFormatProvider)nbfi));
            heidenhain.Add("; MESSDISTANZ= " + distance.ToString("F" + globalConfigSystem.AnzahlKommastellenBeiMilimeter, (System.IFormatProvider)nbfi));
            heidenhain.Add("; WERKSTUECK_OBERS_Z= " + calSphereBaseRadius.ToString("F" + globalConfigSystem.AnzahlKommastellenBeiMilimeter, (System.IFormatProvider)nbfi));
            heidenhain.Add(" ; WICHTIGE DATEN ");
            // Q1010 to Q1012 start at zero; TCH PROBE 4.1 below names Q1010 as its result
            // parameter, and the XI, YI, ZI columns copy Q1010 to Q1012 into each row.
            heidenhain.Add("FN0: Q1010=" + 0);
            heidenhain.Add("FN0: Q1011=" + 0);
            heidenhain.Add("FN0: Q1012=" + 0);
            heidenhain.Add(" ;");

            // wenn eine Drehzahl angegeben wurde
            if (globalConfigHeidenhain.ErzeugeDrezahl != 0)
            {
                // First tool call, with a spindle speed only when ErzeugeDrezahl is non-zero, e.g.
                // "TOOL CALL <name> Z S500".
                heidenhain.Add("TOOL CALL " + ToolCallName + " Z S" + globalConfigHeidenhain.ErzeugeDrezahl.ToString());

            }
            else
            {
                heidenhain.Add("TOOL CALL " + ToolCallName + " Z");
            }

            // Cycle 201 runs once before the points; TNC 530 calls it as a program, TNC 640
            // selects and calls it as a cycle.
            if (hhFormat.ToLower() == "tnc530")
            {
                heidenhain.Add("CALL PGM " + tncPfad + "201.cyc ; MESSTASTER ");
            }
            else
            {
                heidenhain.Add("SEL CYCLE \"" + globalConfigHeidenhain.FesterTncOrdnerDerZyklen + "201.cyc\"");
                heidenhain.Add("CYCL CALL");
            }

            // Second tool call applies a length delta of minus Q1116; Q1116 is also stored in the
            // TR column of each row. WerkzeugNameBeiDoppeltemToolCall decides whether the tool
            // name is repeated in this call.
            if (globalConfigHeidenhain.WerkzeugNameBeiDoppeltemToolCall)
            {
                if (globalConfigHeidenhain.ErzeugeDrezahl != 0)
                {
                    heidenhain.Add("TOOL CALL " + ToolCallName + " Z S" + globalConfigHeidenhain.ErzeugeDrezahl.ToString() + " DL-Q1116 ; MESSTASTER");

                }
                else
                {
                    heidenhain.Add("TOOL CALL " + ToolCallName + " Z DL-Q1116");
                }
            }
            else
            {
                if (globalConfigHeidenhain.ErzeugeDrezahl != 0)
                {
                    heidenhain.Add("TOOL CALL  Z S" + globalConfigHeidenhain.ErzeugeDrezahl.ToString() + " DL -Q1116");
                }
                else
                {
                    heidenhain.Add("TOOL CALL  Z DL-Q1116");
                }
            }

            heidenhain.Add(" ;");
            heidenhain.Add(" ; NULLPUNKT DER KALIBRIERKUGEL");
            // Cycle 247 activates the datum with the configured number; the point coordinates are
            // relative to the sphere centre, so this datum has to sit at that centre.
            heidenhain.Add("CYCL DEF 247 BEZUGSPUNKT SETZEN ~");
            heidenhain.Add("     Q339=+" + globalConfigHeidenhain.KalibrierKugelMitteNullpunktNr.ToString() + ";BEZUGSPUNKT-NUMMER");
            heidenhain.Add(" ;");

            // Header row: XX gets the point count (the same 2 + horizontal × vertical formula as
            // the table size) and TL the sphere radius. Q1013 and Q1014 are reused for point
            // coordinates later.
            heidenhain.Add("FN 26: TABOPEN " + globalConfigHeidenhain.FesterTncOrdnerDerZyklen + globalConfigHeidenhain.MatrixKalibrierenTabellenName + ".tab");

            heidenhain.Add("Q1013=" + (2 + globalConfigHeidenhain.KalibrierKugelHorizontalePunkte * globalConfigHeidenhain.KalibrierKugelVertikalePunkte));
            heidenhain.Add("Q1014=" + globalConfigHeidenhain.KalibrierKugelRadius.ToString("F" + globalConfigSystem.AnzahlKommastellenBeiMilimeter, (System.IFormatProvider)nbfi));
            heidenhain.Add("FN 27: TABWRITE " + countsave + " / \"XX\" = Q1013");
            heidenhain.Add("FN 27: TABWRITE " + countsave + " / \"TL\" = Q1014");
            // Moves to the next row so the first sphere point does not overwrite the header row.
            countsave++;



            // Achsen Nullen
            if (globalConfigHeidenhain.PpAusgabeAchsenNullstellen)
            {
                // Optional reset of the working plane before probing, and the matching resets in
                // the footer.
                heidenhain.Add("PLANE SPATIAL SPA+0 SPB+0 SPC+0 STAY");
            }
            // Drehachsen Nullen
            if (globalConfigHeidenhain.PpAusgabePlanResetTurn)
            {
                heidenhain.Add("PLANE RESET TURN MB MAX FMAX");
            }



            // One program block per sphere point, in list order: top point first, then ring by
            // ring.
            foreach (var item in pointList)
            {
                //änderung item 1 x
                string tempToolCallName = ToolCallName;
                // Start position outside the sphere: point plus normal times approach distance.
                // Example: radius 10, normal (0, 0, 1), distance 5 gives (0, 0, 15).
                double calx = item.Item1 + item.Item4 * distance;
                //änderung item 2 y
                double caly = item.Item2 + item.Item5 * distance;
                //änderung item 3 z
                double calz = item.Item3 + item.Item6 * distance;

                // Nominal point on the sphere, printed in the comment line and passed as Q1013 to
                // Q1015. HPX and HPY equal the start X and Y and are used for the move at safe
                // height.
                double punktx = item.Item1;
                double punkty = item.Item2;
                double punktz = item.Item3;

                //x ebene
                double HPX = item.Item1 + item.Item4 * distance;
                //y ebene 
                double HPY = item.Item2 + item.Item5 * distance;
                //z ebene 
                double HPZ = item.Item3;

                //sicherheitebene
                double safeZ = secureZHeight + calSphereBaseRadius;

                // The approach distance serves both as measuring path (ABST) and retract distance
                // (MB) in the probe cycle.
                double Zabstand = distance;
                string heiDenMesBereich = distance.ToString("F" + globalConfigSystem.AnzahlKommastellenBeiMilimeter, (System.IFormatProvider)nbfi);
                // änderun vektoren die richtun angeben 
                double Xv = item.Item4 * -1;
                // Xv, Yv and Zv negate the outward normal, so the probing vector points from the
                // start position toward the sphere centre.
                double Yv = item.Item5 * -1;
                double Zv = item.Item6 * -1;


                // neu Winkel berechnung 

                double aa = item.Item4;
                // Only the horizontal part of the normal enters the angle; cc stays 0, so the
                // angle is the direction of the normal in the XY plane.
                double bb = item.Item5;
                double cc = 0;


                // The top point has no horizontal part; setting aa to 1 gives an angle of 0 and
                // keeps the division below away from zero length.
                if (aa == 0 & bb == 0)
                {
                    cc = 0;
                    aa = 1;
                }

                // Reference direction for the angle: the positive X axis.
                double E1 = 1;
                double E2 = 0;
                double E3 = 0;







                // acos of the normalised dot product with the X axis, in degrees, so 0 to 180 with
                // no sign. Example: normal (0.5, 0.5) gives acos(0.707) = 45.
                double winkel = (Math.Acos((aa * E1 + bb * E2 + cc * E3) /
                    (Math.Sqrt(Math.Pow(aa, 2) + Math.Pow(bb, 2) + Math.Pow(cc, 2)) * Math.Sqrt((Math.Pow(E1, 2) + Math.Pow(E2, 2) + Math.Pow(E3, 2)))))) * 180.0 / Math.PI;


                // Normals with bb > 0 or bb == 0 keep the 0 to 180 value; those with bb < 0 are
                // mirrored to 360 − angle for a full turn. Example: (−0.5, −0.5) gives 135,
                // mirrored to 225; (0, −1) gives 90, mirrored to 270.
                if (aa > 0 && bb > 0)
                {
                    winkel = winkel - 0;
                }

                if (aa < 0 && bb > 0)
                {
                    winkel = winkel - 0;
                }

                if (aa < 0 && bb < 0)
                {
                    winkel = 360 - winkel;
                }

                if (aa > 0 && bb < 0)
                {
                    winkel = 360 - winkel;
                }

                if (aa > 0 && bb == 0)
                {
                    winkel = winkel - 0;
                }
                if (aa == 0 && bb > 0)
                {
                    winkel = winkel - 0;
                }
                if (aa < 0 && bb == 0)
                {
                    winkel = winkel - 0;
                }
                if (aa == 0 && bb < 0)
                {
                    winkel = 360 - winkel;
                }


                // Rounded to two decimals before it is printed.
                winkel = Math.Round(winkel, 2);


                if (ToolCallName != tempToolCallName)
                {
                    heidenhain.Add("TOOL CALL " + ToolCallName + " Z S100");
                    if (globalConfigHeidenhain.WerkzeugNameBeiDoppeltemToolCall)
                    {
                        heidenhain.Add("TOOL CALL " + tempToolCallName + " Z S100 DL-Q1116");
                    }
                    else
                    {
                        heidenhain.Add("TOOL CALL  Z S100 DL-Q1116");
                    }

                    MessageBox.Show("Achtung Messtaster wurde gewechselt bitte prüfen");
                }

                // Comment line with the table row number and the nominal point, formatted like all
                // values with the configured number of decimals and a dot separator.
                heidenhain.Add("; MESSPUNKT NR" + countsave + " X" + punktx.ToString("F" + globalConfigSystem.AnzahlKommastellenBeiMilimeter, (System.IFormatProvider)nbfi) + " Y" + punkty.ToString("F" + globalConfigSystem.AnzahlKommastellenBeiMilimeter, (System.IFormatProvider)nbfi) + " Z" + punktz.ToString("F" + globalConfigSystem.AnzahlKommastellenBeiMilimeter, (System.IFormatProvider)nbfi));
                heidenhain.Add("; MESSDISTANZ= " + heiDenMesBereich);
                // At run time Q43 becomes Q42 minus the angle, and cycle 13 orients the spindle to
                // Q43. The angle is already between 0 and 360 here, so Math.Abs leaves it
                // unchanged.
                heidenhain.Add("Q43 = Q42 - " + Math.Abs(winkel).ToString("F" + globalConfigSystem.AnzahlKommastellenBeiMilimeter, (System.IFormatProvider)nbfi));
                // berechnung der winkel
                heidenhain.Add("CYCL DEF 13.0 ORIENTIERUNG");
                heidenhain.Add("CYCL DEF 13.1 WINKELQ43");
                if (heidenhainMDelimitter != "")
                {
                    heidenhain.Add(heidenhainMDelimitter);
                }




                // Two rapid moves: first to the start X and Y at safe height, then to the full
                // start point, which lies the approach distance outside the sphere along the
                // normal.
                heidenhain.Add("; ANFAHREN");


                // Anfahren
                heidenhain.Add("L X" + HPX.ToString("F" + globalConfigSystem.AnzahlKommastellenBeiMilimeter, (System.IFormatProvider)nbfi) + " Y" + HPY.ToString("F" + globalConfigSystem.AnzahlKommastellenBeiMilimeter, (System.IFormatProvider)nbfi) + " Z" + safeZ.ToString("F" + globalConfigSystem.AnzahlKommastellenBeiMilimeter, (System.IFormatProvider)nbfi) + " R0 FMAX");
                heidenhain.Add("L X" + calx.ToString("F" + globalConfigSystem.AnzahlKommastellenBeiMilimeter, (System.IFormatProvider)nbfi) + " Y" + caly.ToString("F" + globalConfigSystem.AnzahlKommastellenBeiMilimeter, (System.IFormatProvider)nbfi) + " Z" + calz.ToString("F" + globalConfigSystem.AnzahlKommastellenBeiMilimeter, (System.IFormatProvider)nbfi) + " FMAX");


                heidenhain.Add("; ZYKLUSPARAMETER");
                // Probing vector and nominal point go into Q parameters that the probe cycle and
                // the later table row read.
                heidenhain.Add("FN0: Q1110=" + Xv.ToString("F" + globalConfigSystem.AnzahlKommastellenBeiMilimeter, (System.IFormatProvider)nbfi) + " ; X-Vektor");
                heidenhain.Add("FN0: Q1111=" + Yv.ToString("F" + globalConfigSystem.AnzahlKommastellenBeiMilimeter, (System.IFormatProvider)nbfi) + " ; Y-Vektor");
                heidenhain.Add("FN0: Q1112=" + Zv.ToString("F" + globalConfigSystem.AnzahlKommastellenBeiMilimeter, (System.IFormatProvider)nbfi) + " ; Z-vektor");
                heidenhain.Add("FN0: Q1013=" + punktx.ToString("F" + globalConfigSystem.AnzahlKommastellenBeiMilimeter, (System.IFormatProvider)nbfi) + " ; X");
                heidenhain.Add("FN0: Q1014=" + punkty.ToString("F" + globalConfigSystem.AnzahlKommastellenBeiMilimeter, (System.IFormatProvider)nbfi) + " ; Y");
                heidenhain.Add("FN0: Q1015=" + punktz.ToString("F" + globalConfigSystem.AnzahlKommastellenBeiMilimeter, (System.IFormatProvider)nbfi) + " ; Z");


                heidenhain.Add("; MESSZYKLUS 3D");

                // Q1013 is copied to Q700 before the probe and restored from it afterwards, so the
                // nominal X survives the probe cycle whatever that cycle writes.
                heidenhain.Add("FN0: Q700=Q1013 ; Q1013 SICHERN");
                heidenhain.Add("TCH PROBE 4.0 MESSEN 3D");
                heidenhain.Add("TCH PROBE 4.1 Q1010");
                // Probe cycle 4 with results from Q1010 on and direction vector IX, IY, IZ from
                // Q1110 to Q1112.
                heidenhain.Add("TCH PROBE 4.2 IXQ1110 IYQ1111 IZQ1112");
                // The two dialects differ only in the Q parameter named for the feed.
                if (hhFormat.ToLower() == "tnc530")
                {
                    heidenhain.Add("TCH PROBE 4.3 ABST" + heiDenMesBereich + " FQ40 MB" + Zabstand.ToString("F" + globalConfigSystem.AnzahlKommastellenBeiMilimeter, (System.IFormatProvider)nbfi) + " BEZUGSSYSTEM:0");
                }
                if (hhFormat.ToLower() == "tnc640")
                {
                    heidenhain.Add("TCH PROBE 4.3 ABST" + heiDenMesBereich + " FQ1440 MB" + Zabstand.ToString("F" + globalConfigSystem.AnzahlKommastellenBeiMilimeter, (System.IFormatProvider)nbfi) + " BEZUGSSYSTEM:0");
                }
                heidenhain.Add("FN0: Q1013=Q700 ; Q1013 SICHERN");


                // schreibung im table

                heidenhain.Add("; ANFAHREN SICHERHEITSEBENE");

                // Retract straight up to the safe height before the next orientation and approach.
                heidenhain.Add("L Z" + safeZ.ToString("F" + globalConfigSystem.AnzahlKommastellenBeiMilimeter, (System.IFormatProvider)nbfi) + " R0 FMAX");

                heidenhain.Add("; TABELLE SCHREIBEN PUNKTE BERECHNEN");

                // Calculation step runs after the retract and before the row is written.
                schreibeAufrufBerechnungszyklus(hhFormat, heidenhain, tncPfad);

                // table einträge erstellen


                schreibeTabellenEintraegeMatrix(heidenhain, countsave);



                // Advances after each point's row, so the last point writes to first row + number
                // of points.
                countsave++;
            }

            // Achsen Nullen
            if (globalConfigHeidenhain.PpAusgabeAchsenNullstellen)
            {
                // Footer resets: PLANE RESET STAY here, reset turn below, mirroring the header
                // options.
                heidenhain.Add("PLANE RESET STAY");
            }
            // Drehachse Nullen
            if (globalConfigHeidenhain.PpAusgabePlanResetTurn)
            {
                heidenhain.Add("PLANE RESET TURN MB MAX FMAX");
            }


            // Program end and closing line with the same name as the BEGIN PGM line.
            heidenhain.Add("M30");
            heidenhain.Add("END PGM " + tempDateiName + " MM");


            // The finished line list goes through ReNumber.reNumber with 0 and 1 as arguments, and
            // its result is what gets written.
            string[] hha = ReNumber.reNumber(heidenhain.ToArray(), 0, 1);


            // Writes the program to filename itself, replacing an existing file.
            File.WriteAllLines(filename, hha);
        }




        /// <summary>
        /// Appends the lines that write one table row at row countsave: nominal point (XS, YS, ZS),
        /// probing vector (XV, YV, ZV), probe results Q1010 to Q1012 (XI, YI, ZI), and Q1116,
        /// Q1017, Q1118 into TR, TL, XX. The column names must match the twelve columns created by
        /// the createTab methods. The table is opened again right before each row, after the
        /// calculation cycle call.
        /// </summary>
        private static void schreibeTabellenEintraegeMatrix(List<string> heidenhain, int countsave)
        {

            //schreiben des tabellen eintreags für die matrix berechnung 
            //Eintrag schreiben 

            heidenhain.Add("FN 26: TABOPEN " + globalConfigHeidenhain.FesterTncOrdnerDerZyklen + globalConfigHeidenhain.MatrixKalibrierenTabellenName + ".tab");

            heidenhain.Add("FN 27: TABWRITE " + countsave + " / \"XS\" = Q1013");
            heidenhain.Add("FN 27: TABWRITE " + countsave + " / \"YS\" = Q1014");
            heidenhain.Add("FN 27: TABWRITE " + countsave + " / \"ZS\" = Q1015");
            heidenhain.Add("FN 27: TABWRITE " + countsave + " / \"XV\" = Q1110");
            heidenhain.Add("FN 27: TABWRITE " + countsave + " / \"YV\" = Q1111");
            heidenhain.Add("FN 27: TABWRITE " + countsave + " / \"ZV\" = Q1112");
            heidenhain.Add("FN 27: TABWRITE " + countsave + " / \"XI\" = Q1010");
            heidenhain.Add("FN 27: TABWRITE " + countsave + " / \"YI\" = Q1011");
            heidenhain.Add("FN 27: TABWRITE " + countsave + " / \"ZI\" = Q1012");
            heidenhain.Add("FN 27: TABWRITE " + countsave + " / \"TR\" = Q1116");
            heidenhain.Add("FN 27: TABWRITE " + countsave + " / \"TL\" = Q1017");
            heidenhain.Add("FN 27: TABWRITE " + countsave + " / \"XX\" = Q1118");

            // Closing comment line carries the same row number.
            heidenhain.Add("; ENDE PUNKT NR" + countsave);

        }

        /// <summary>
        /// Adds the per-point calculation call: on TNC 530 as CALL PGM, on TNC 640 as SEL CYCLE
        /// plus CYCL CALL; with zyklenDebug set, both call the 351.h program and TNC 640 emits no
        /// CYCL CALL.
        /// </summary>
        private static void schreibeAufrufBerechnungszyklus(string hhFormat, List<string> heidenhain, string tncPfad)
        {
            // call vectormatrix calculation
            if (hhFormat.ToLower() == "tnc530")
            {
                if (zyklenDebug)
                {
                    heidenhain.Add("CALL PGM \"" + tncPfad + "351.h \" ; BERECHNUNG");
                }
                if (zyklenDebug == false)
                {
                    heidenhain.Add("CALL PGM " + tncPfad + "351.cyc ; BERECHNUNG DER ABWEICHUNG MATRIX");
                }

            }
            else
            {
                if (zyklenDebug)
                {
                    heidenhain.Add("CALL PGM \"" + globalConfigHeidenhain.FesterTncOrdnerDerZyklen + "351.h\"");
                }
                if (zyklenDebug == false)
                {
                    heidenhain.Add("SEL CYCLE \"" + globalConfigHeidenhain.FesterTncOrdnerDerZyklen + "351.cyc\"");
                }
                if (zyklenDebug == false)
                {
                    heidenhain.Add("CYCL CALL");
                }

            }
        }

        /// <summary>
        /// Writes the nominal sphere points to a text file: per point a line "1" and a
        /// tab-separated X Y Z line with general number format and a dot separator.
        /// </summary>
        private static void schreibePunkteInDateiFuerVisi(NumberFormatInfo nbfi, string savePath, string MatrixTabellenName, List<Tuple<double, double, double, double, double, double>> pointList)
        {
            List<string> outputPointlist = new List<string>();
            foreach (var item in pointList)
            {
                // Each entry already ends in Environment.NewLine and WriteAllLines adds another
                // line break, so a blank line follows every entry.
                outputPointlist.Add("1" + Environment.NewLine);
                string temppoint = item.Item1.ToString(nbfi) + "\t" + item.Item2.ToString(nbfi) + "\t" + item.Item3.ToString(nbfi) + Environment.NewLine;

                outputPointlist.Add(temppoint);
            }
            // File name is "m" plus the matrix table name, with no extension, in savePath.
            File.WriteAllLines(savePath + @"\" + "m" + MatrixTabellenName, outputPointlist.ToArray());
        }

        /// <summary>
        /// Builds the top point plus calSphereVstep rings of calSphereHstep points on the upper
        /// half of a sphere with the given radius; each tuple holds the position and the unit
        /// outward normal, which is the position divided by the radius.
        /// </summary>
        private static List<Tuple<double, double, double, double, double, double>> creatPointList(
            double calSphereBaseRadius, int calSphereHstep, int calSphereVstep)
        {
            List<Tuple<double, double, double, double, double, double>> pointList = new List<Tuple<double, double, double, double, double, double>>();// list of kal points
            Tuple<double, double, double, double, double, double> eintrag = new Tuple<double, double, double, double, double, double>(0, 0, 0, 0, 0, 0); //x  y  z  Vx Vy Vz

            double tx = 0.0d;
            double ty = 0.0d;
            double iz = 0.0d;
            // Azimuth step splits a full turn, zenith step splits a quarter turn. Example: 8
            // horizontal points give 45°, 3 vertical points give 30°.
            double azimutstep = (2 * Math.PI) / calSphereHstep;
            double zenithstep = (1 * Math.PI / 2) / calSphereVstep;
            double sinTheta = 0;
            //Erster Punkt oben
            eintrag = new Tuple<double, double, double, double, double, double>(0 * calSphereBaseRadius,
                0 * calSphereBaseRadius, 1 * calSphereBaseRadius, (0), (0), 1);
            // Top point (0, 0, R) with normal (0, 0, 1), added once and always first.
            pointList.Add(eintrag);

            //Genz zenith steps
            for (int i = 0; i < calSphereVstep; i++)
            {
                // Zenith runs from one step up to 90°: the last ring is at V × step = 90°, the
                // equator, so no point lies below it. Example with 3 rings: 30°, 60°, 90°.
                iz = Math.Cos(zenithstep);
                sinTheta = Math.Sin(zenithstep);
                for (int j = 0; j < calSphereHstep; j++)
                {
                    // azimutstep is not reset between rings, but each ring adds exactly one full
                    // turn, so every ring repeats the angles 1 × step to H × step up to rounding.
                    // Example with 4 points: 90°, 180°, 270°, 360°.
                    tx = Math.Cos(azimutstep) * sinTheta;
                    ty = Math.Sin(azimutstep) * sinTheta;
                    eintrag = new Tuple<double, double, double, double, double, double>(tx * calSphereBaseRadius,
                        ty * calSphereBaseRadius, iz * calSphereBaseRadius,
                        (tx), (ty), (iz));
                    azimutstep += (2 * Math.PI) / calSphereHstep;
                    pointList.Add(eintrag);
                }
                zenithstep += (1 * Math.PI / 2) / calSphereVstep;
            }

            // List length is 1 + horizontal × vertical, one less than the table size from export.
            return pointList;
        }

        /// <summary>
        /// Writes the same matrix table as createTab_abHeidenhainVersion09; the TNC 530 branch is
        /// identical and the TNC 640 branch differs only in how the column header and row lines are
        /// spaced.
        /// </summary>
        private static void createTab_bisHeidenhainVer08(MessProjekt data, String savePath, String MatrixTabellenName, string hhFormat, int mengeKalPunkte)
        {
            List<string> Spaltennamen = new List<string>() { "XS", "YS", "ZS", "XV", "YV", "ZV", "XI", "YI", "ZI", "TR", "TL", "XX" };
            List<string> deutscheBeschreibug = new List<string>() { "X", "Y", "Z", "VX", "VY", "VZ", "RX", "RY", "RZ", "TRAD", "TLEN", "XX" };
            String nameString = String.Join(" ", Spaltennamen.ToArray());
            String spaltenrückgabe = "";
            int spaltenbreite = 0;
            // TNC 530: #STRUCTBEGIN block with twelve numeric columns, width 10 and 5 decimals,
            // with a German label from deutscheBeschreibug at the same index.
            if (hhFormat.ToLower() == "tnc530")
            {
                List<string> tabFile = new List<string>();

                tabFile.Add("BEGIN " + MatrixTabellenName + ".tab");
                tabFile.Add("#STRUCTBEGIN");
                int i = 0;
                foreach (var item in Spaltennamen)
                {
                    tabFile.Add("NAME = " + item);
                    tabFile.Add("  TYPE = N");
                    tabFile.Add("  WIDTH = 10");
                    tabFile.Add("  DEC = 5");
                    tabFile.Add("      DIA-ENGLISH = Name ?");
                    tabFile.Add("      DIA-GERMAN = " + deutscheBeschreibug[i]);
                    tabFile.Add("      DIA-CZECH = Jmeno ?");
                    tabFile.Add("      DIA-FRENCH = Nom ?");
                    tabFile.Add("      DIA-ITALIAN = Nome ?");
                    tabFile.Add("      DIA-SPANISH = ¿ Nombre ?");
                    tabFile.Add("      DIA-PORTUGUE = Nome ?");
                    tabFile.Add("      DIA-SWEDISH = Namn ?");
                    tabFile.Add("      DIA-DANISH = Nimi ?");
                    tabFile.Add("      DIA-FINNISH = Nimi ?");
                    tabFile.Add("      DIA-DUTCH = Naam ?");
                    tabFile.Add("      DIA-POLISH = Nazwa ?");
                    tabFile.Add("      DIA-HUNGARIA = Neve ? ");
                    // Collects the column names for the header line, each followed by one space.
                    spaltenrückgabe = spaltenrückgabe + item + " ";
                    i++;
                }


                tabFile.Add("#STRUCTEND");
                tabFile.Add("NR " + spaltenrückgabe);

                i = 0;
                // Rows numbered 0 to mengeKalPunkte − 1 with empty values, which TABWRITE fills at
                // run time.
                for (int nrForPoints = 0; nrForPoints < mengeKalPunkte; nrForPoints++)
                {

                    tabFile.Add(i.ToString());
                    i++;


                }


                tabFile.Add("[END]");


                // Written to savePath\<table name>.tab, replacing an existing file.
                File.WriteAllLines(savePath + @"\" + MatrixTabellenName + ".tab", tabFile.ToArray());
            }

            else
            {
                // TNC 640: TableDescription with a read-only unique NR key column, then the twelve
                // length columns.
                List<string> tabFile = new List<string>();
                tabFile.Add("BEGIN " + MatrixTabellenName + ".tab MM");
                tabFile.Add("TableDescription (");
                tabFile.Add("  columns:= [");
                tabFile.Add("    CfgColumnDescription (");
                tabFile.Add("      key:=\"NR\",");
                tabFile.Add("      width:=10,");
                tabFile.Add("      unit:=DEC,");
                tabFile.Add("      initial:=\"0\",");
                tabFile.Add("      minimum:=\"0\",");
                tabFile.Add("      maximum:=\"999999999\",");
                tabFile.Add("      unique:=TRUE,");
                tabFile.Add("      readonly:=TRUE");
                tabFile.Add("    ),");


                int i = 0;
                // max is 11 for twelve columns; all but the last column close with "),", the last
                // with ")" so the list ends without a comma.
                int max = (Spaltennamen.Count()) - 1;
                foreach (var item in Spaltennamen)
                {
                    tabFile.Add("    CfgColumnDescription (");
                    tabFile.Add("      key:=\"" + item + "\",");
                    tabFile.Add("      width:=13,");
                    tabFile.Add("      unit:=LENGTH,");
                    tabFile.Add("      minimum:=\"-99999.99999\",");
                    tabFile.Add("      maximum:=\"+99999.99999\",");
                    tabFile.Add("      unique:=FALSE,");
                    tabFile.Add("      unitIsInch:=FALSE");
                    string trennzeile1 = "    ),";
                    string trennzeile2 = "    )";
                    if (i < max)
                    {
                        tabFile.Add(trennzeile1);
                    }
                    else if (i == max)
                    {
                        tabFile.Add(trennzeile2);
                    }

                    // Each header name here is followed by eight spaces.
                    spaltenrückgabe = spaltenrückgabe + item + "        ";
                    i++;
                }
                tabFile.Add("  ],");
                tabFile.Add("  primaryKey:=\"NR\",");

                // Fixed block of column texts in several languages for the keys X, Y, Z, A, C and
                // DOC.
                tabFile.Add("  columnText:= [");
                tabFile.Add("    \"X de 'Koordinate?'\",");
                tabFile.Add("    \"X en 'Coordinate?'\",");
                tabFile.Add("    \"X cs 'SOURADNICE?'\",");
                tabFile.Add("    \"X fr 'CoordonnÃ©e?'\",");
                tabFile.Add("    \"X da 'KOORDINAT ?'\",");
                tabFile.Add("    \"X es 'Â¿Coordenada?'\",");
                tabFile.Add("    \"X fi 'KOORDINAATIT?'\",");
                tabFile.Add("    \"X hu 'KoordinÃ¡ta?'\",");


                tabFile.Add("    \"X it 'Coordinate?'\",");
                tabFile.Add("    \"X nl 'CoÃ¶rdinaat?'\",");
                tabFile.Add("    \"X pl 'Wspolrzedne?'\",");
                tabFile.Add("    \"X pt 'Coordenada?'\",");
                tabFile.Add("    \"X sv 'KOORDINAT ?'\",");
                tabFile.Add("    \"Y de 'Koordinate?'\",");
                tabFile.Add("    \"Y en 'Coordinate?'\",");
                tabFile.Add("    \"Y cs 'SOURADNICE?'\",");
                tabFile.Add("    \"Y fr 'CoordonnÃ©e?'\",");
                tabFile.Add("    \"Y da 'KOORDINAT ?'\",");
                tabFile.Add("    \"Y es 'Â¿Coordenada?'\",");
                tabFile.Add("    \"Y fi 'KOORDINAATIT?'\",");
                tabFile.Add("    \"Y hu 'KoordinÃ¡ta?'\",");


                tabFile.Add("    \"Y it 'Coordinate?'\",");
                tabFile.Add("    \"Y nl 'CoÃ¶rdinaat?'\",");
                tabFile.Add("    \"Y pl 'Wspolrzedne?'\",");
                tabFile.Add("    \"Y pt 'Coordenada?'\",");
                tabFile.Add("    \"Y sv 'KOORDINAT ?'\",");
                tabFile.Add("    \"Z de 'Koordinate?'\",");
                tabFile.Add("    \"Z en 'Coordinate?'\",");
                tabFile.Add("    \"Z cs 'SOURADNICE?'\",");
                tabFile.Add("    \"Z fr 'CoordonnÃ©e?'\",");
                tabFile.Add("    \"Z da 'KOORDINAT ?'\",");
                tabFile.Add("    \"Z es 'Â¿Coordenada?'\",");
                tabFile.Add("    \"Z fi 'KOORDINAATIT?'\",");
                tabFile.Add("    \"Z hu 'KoordinÃ¡ta?'\",");


                tabFile.Add("    \"Z it 'Coordinate?'\",");
                tabFile.Add("    \"Z nl 'CoÃ¶rdinaat?'\",");
                tabFile.Add("    \"Z pl 'Wspolrzedne?'\",");
                tabFile.Add("    \"Z pt 'Coordenada?'\",");
                tabFile.Add("    \"Z sv 'KOORDINAT ?'\",");
                tabFile.Add("    \"A de 'Koordinate?'\",");
                tabFile.Add("    \"A en 'Coordinate?'\",");
                tabFile.Add("    \"A cs 'SOURADNICE?'\",");
                tabFile.Add("    \"A fr 'CoordonnÃ©e?'\",");
                tabFile.Add("    \"A da 'KOORDINAT ?'\",");
                tabFile.Add("    \"A es 'Â¿Coordenada?'\",");
                tabFile.Add("    \"A fi 'KOORDINAATIT?'\",");
                tabFile.Add("    \"A hu 'KoordinÃ¡ta?'\",");


                tabFile.Add("    \"A it 'Coordinate?'\",");
                tabFile.Add("    \"A nl 'CoÃ¶rdinaat?'\",");
                tabFile.Add("    \"A pl 'Wspolrzedne?'\",");
                tabFile.Add("    \"A pt 'Coordenada?'\",");
                tabFile.Add("    \"A sv 'KOORDINAT ?'\",");
                tabFile.Add("    \"C de 'Koordinate?'\",");
                tabFile.Add("    \"C en 'Coordinate?'\",");
                tabFile.Add("    \"C cs 'SOURADNICE?'\",");
                tabFile.Add("    \"C fr 'CoordonnÃ©e?'\",");
                tabFile.Add("    \"C da 'KOORDINAT ?'\",");
                tabFile.Add("    \"C es 'Â¿Coordenada?'\",");
                tabFile.Add("    \"C fi 'KOORDINAATIT?'\",");
                tabFile.Add("    \"C hu 'KoordinÃ¡ta?'\",");


                tabFile.Add("    \"C it 'Coordinate?'\",");
                tabFile.Add("    \"C nl 'CoÃ¶rdinaat?'\",");
                tabFile.Add("    \"C pl 'Wspolrzedne?'\",");
                tabFile.Add("    \"C pt 'Coordenada?'\",");
                tabFile.Add("    \"C sv 'KOORDINAT ?'\",");
                tabFile.Add("    \"DOC de 'Bemerkung'\",");
                tabFile.Add("    \"DOC en 'Remark'\",");
                tabFile.Add("    \"DOC cs 'Remark'\",");
                tabFile.Add("    \"DOC fr 'Remark'\",");
                tabFile.Add("    \"DOC da 'Remark'\",");
                tabFile.Add("    \"DOC es 'Remark'\",");
                tabFile.Add("    \"DOC fi 'Remark'\",");
                tabFile.Add("    \"DOC hu 'Remark'\",");




                tabFile.Add("    \"DOC it 'Remark'\",");
                tabFile.Add("    \"DOC nl 'Remark'\",");
                tabFile.Add("    \"DOC pl 'Remark'\",");
                tabFile.Add("    \"DOC pt 'Remark'\",");
                tabFile.Add("    \"DOC sv 'Remark'\"");
                tabFile.Add("  ]");
                tabFile.Add(")");
                // Header line "NR " + names + two spaces; with twelve two-letter names it is 3 +
                // 12 × 10 + 2 = 125 characters long.
                tabFile.Add("NR " + spaltenrückgabe + "  ");

                i = 1;
                for (int nrForPoints = 0; nrForPoints < mengeKalPunkte; nrForPoints++)
                {
                    // Each row is its number padded with spaces to the header length, rows 1 to
                    // mengeKalPunkte.
                    spaltenbreite = ("NR " + spaltenrückgabe + "  ").Length;
                    tabFile.Add(i.ToString().PadRight(spaltenbreite, ' '));
                    i++;


                }

                tabFile.Add("[END]");


                // Same target path as the TNC 530 branch.
                File.WriteAllLines(savePath + @"\" + MatrixTabellenName + ".tab", tabFile.ToArray());


            }
        }



        /// <summary>
        /// Writes the empty matrix table used by the program: twelve data columns XS to XX plus the
        /// NR key, and mengeKalPunkte numbered rows for the TABWRITE lines to fill.
        /// </summary>
        private static void createTab_abHeidenhainVersion09(MessProjekt data, String savePath, String MatrixTabellenName, string hhFormat, int mengeKalPunkte)
        {
            List<string> Spaltennamen = new List<string>() { "XS", "YS", "ZS", "XV", "YV", "ZV", "XI", "YI", "ZI", "TR", "TL", "XX" };
            List<string> deutscheBeschreibug = new List<string>() { "X", "Y", "Z", "VX", "VY", "VZ", "RX", "RY", "RZ", "TRAD", "TLEN", "XX" };
            String nameString = String.Join(" ", Spaltennamen.ToArray());
            String spaltenrückgabe = "";

            int spaltenbreite = 0;
            // TNC 530 branch: same #STRUCTBEGIN layout and 0-based rows as the older method.
            if (hhFormat.ToLower() == "tnc530")
            {
                List<string> tabFile = new List<string>();

                tabFile.Add("BEGIN " + MatrixTabellenName + ".tab");
                tabFile.Add("#STRUCTBEGIN");
                int i = 0;
                foreach (var item in Spaltennamen)
                {
                    tabFile.Add("NAME = " + item);
                    tabFile.Add("  TYPE = N");
                    tabFile.Add("  WIDTH = 10");
                    tabFile.Add("  DEC = 5");
                    tabFile.Add("      DIA-ENGLISH = Name ?");
                    tabFile.Add("      DIA-GERMAN = " + deutscheBeschreibug[i]);
                    tabFile.Add("      DIA-CZECH = Jmeno ?");
                    tabFile.Add("      DIA-FRENCH = Nom ?");
                    tabFile.Add("      DIA-ITALIAN = Nome ?");
                    tabFile.Add("      DIA-SPANISH = ¿ Nombre ?");
                    tabFile.Add("      DIA-PORTUGUE = Nome ?");
                    tabFile.Add("      DIA-SWEDISH = Namn ?");
                    tabFile.Add("      DIA-DANISH = Nimi ?");
                    tabFile.Add("      DIA-FINNISH = Nimi ?");
                    tabFile.Add("      DIA-DUTCH = Naam ?");
                    tabFile.Add("      DIA-POLISH = Nazwa ?");
                    tabFile.Add("      DIA-HUNGARIA = Neve ? ");
                    spaltenrückgabe = spaltenrückgabe + item + " ";
                    i++;
                }


                tabFile.Add("#STRUCTEND");
                tabFile.Add("NR " + spaltenrückgabe);

                i = 0;
                // Rows 0 to mengeKalPunkte − 1, matching countsave starting at 0 for TNC 530.
                for (int nrForPoints = 0; nrForPoints < mengeKalPunkte; nrForPoints++)
                {

                    tabFile.Add(i.ToString());
                    i++;


                }


                tabFile.Add("[END]");


                File.WriteAllLines(savePath + @"\" + MatrixTabellenName + ".tab", tabFile.ToArray());
            }

            else
            {
                // TNC 640 branch: TableDescription with the NR key column of width 10 and twelve
                // length columns of width 13.
                List<string> tabFile = new List<string>();
                tabFile.Add("BEGIN " + MatrixTabellenName + ".tab MM");
                tabFile.Add("TableDescription (");
                tabFile.Add("  columns:= [");
                tabFile.Add("    CfgColumnDescription (");
                tabFile.Add("      key:=\"NR\",");
                tabFile.Add("      width:=10,");
                tabFile.Add("      unit:=DEC,");
                tabFile.Add("      initial:=\"0\",");
                tabFile.Add("      minimum:=\"0\",");
                tabFile.Add("      maximum:=\"999999999\",");
                tabFile.Add("      unique:=TRUE,");
                tabFile.Add("      readonly:=TRUE");
                tabFile.Add("    ),");


                int i = 0;
                // Comma on every column closing except the last one (index 11).
                int max = (Spaltennamen.Count()) - 1;
                foreach (var item in Spaltennamen)
                {
                    tabFile.Add("    CfgColumnDescription (");
                    tabFile.Add("      key:=\"" + item + "\",");
                    tabFile.Add("      width:=13,");
                    tabFile.Add("      unit:=LENGTH,");
                    tabFile.Add("      minimum:=\"-99999.99999\",");
                    tabFile.Add("      maximum:=\"+99999.99999\",");
                    tabFile.Add("      unique:=FALSE,");
                    tabFile.Add("      unitIsInch:=FALSE");
                    string trennzeile1 = "    ),";
                    string trennzeile2 = "    )";
                    if (i < max)
                    {
                        tabFile.Add(trennzeile1);
                    }
                    else if (i == max)
                    {
                        tabFile.Add(trennzeile2);
                    }


                    // Each header name is padded to 13 characters, the same as the column width
                    // declared above.
                    spaltenrückgabe += item.PadRight(13, ' ');
                    i++;
                }
                tabFile.Add("  ],");
                tabFile.Add("  primaryKey:=\"NR\",");

                tabFile.Add("  columnText:= [");

                tabFile.Add("    \"X de 'Koordinate?'\",");
                tabFile.Add("    \"X en 'Coordinate?'\",");
                tabFile.Add("    \"X cs 'SOURADNICE?'\",");
                tabFile.Add("    \"X fr 'CoordonnÃ©e?'\",");
                tabFile.Add("    \"X da 'KOORDINAT ?'\",");
                tabFile.Add("    \"X es 'Â¿Coordenada?'\",");
                tabFile.Add("    \"X fi 'KOORDINAATIT?'\",");
                tabFile.Add("    \"X hu 'KoordinÃ¡ta?'\",");


                tabFile.Add("    \"X it 'Coordinate?'\",");
                tabFile.Add("    \"X nl 'CoÃ¶rdinaat?'\",");
                tabFile.Add("    \"X pl 'Wspolrzedne?'\",");
                tabFile.Add("    \"X pt 'Coordenada?'\",");
                tabFile.Add("    \"X sv 'KOORDINAT ?'\",");
                tabFile.Add("    \"Y de 'Koordinate?'\",");
                tabFile.Add("    \"Y en 'Coordinate?'\",");
                tabFile.Add("    \"Y cs 'SOURADNICE?'\",");
                tabFile.Add("    \"Y fr 'CoordonnÃ©e?'\",");
                tabFile.Add("    \"Y da 'KOORDINAT ?'\",");
                tabFile.Add("    \"Y es 'Â¿Coordenada?'\",");
                tabFile.Add("    \"Y fi 'KOORDINAATIT?'\",");
                tabFile.Add("    \"Y hu 'KoordinÃ¡ta?'\",");


                tabFile.Add("    \"Y it 'Coordinate?'\",");
                tabFile.Add("    \"Y nl 'CoÃ¶rdinaat?'\",");
                tabFile.Add("    \"Y pl 'Wspolrzedne?'\",");
                tabFile.Add("    \"Y pt 'Coordenada?'\",");
                tabFile.Add("    \"Y sv 'KOORDINAT ?'\",");
                tabFile.Add("    \"Z de 'Koordinate?'\",");
                tabFile.Add("    \"Z en 'Coordinate?'\",");
                tabFile.Add("    \"Z cs 'SOURADNICE?'\",");
                tabFile.Add("    \"Z fr 'CoordonnÃ©e?'\",");
                tabFile.Add("    \"Z da 'KOORDINAT ?'\",");
                tabFile.Add("    \"Z es 'Â¿Coordenada?'\",");
                tabFile.Add("    \"Z fi 'KOORDINAATIT?'\",");
                tabFile.Add("    \"Z hu 'KoordinÃ¡ta?'\",");


                tabFile.Add("    \"Z it 'Coordinate?'\",");
                tabFile.Add("    \"Z nl 'CoÃ¶rdinaat?'\",");
                tabFile.Add("    \"Z pl 'Wspolrzedne?'\",");
                tabFile.Add("    \"Z pt 'Coordenada?'\",");
                tabFile.Add("    \"Z sv 'KOORDINAT ?'\",");
                tabFile.Add("    \"A de 'Koordinate?'\",");
                tabFile.Add("    \"A en 'Coordinate?'\",");
                tabFile.Add("    \"A cs 'SOURADNICE?'\",");
                tabFile.Add("    \"A fr 'CoordonnÃ©e?'\",");
                tabFile.Add("    \"A da 'KOORDINAT ?'\",");
                tabFile.Add("    \"A es 'Â¿Coordenada?'\",");
                tabFile.Add("    \"A fi 'KOORDINAATIT?'\",");
                tabFile.Add("    \"A hu 'KoordinÃ¡ta?'\",");


                tabFile.Add("    \"A it 'Coordinate?'\",");
                tabFile.Add("    \"A nl 'CoÃ¶rdinaat?'\",");
                tabFile.Add("    \"A pl 'Wspolrzedne?'\",");
                tabFile.Add("    \"A pt 'Coordenada?'\",");
                tabFile.Add("    \"A sv 'KOORDINAT ?'\",");
                tabFile.Add("    \"C de 'Koordinate?'\",");
                tabFile.Add("    \"C en 'Coordinate?'\",");
                tabFile.Add("    \"C cs 'SOURADNICE?'\",");
                tabFile.Add("    \"C fr 'CoordonnÃ©e?'\",");
                tabFile.Add("    \"C da 'KOORDINAT ?'\",");
                tabFile.Add("    \"C es 'Â¿Coordenada?'\",");
                tabFile.Add("    \"C fi 'KOORDINAATIT?'\",");
                tabFile.Add("    \"C hu 'KoordinÃ¡ta?'\",");


                tabFile.Add("    \"C it 'Coordinate?'\",");
                tabFile.Add("    \"C nl 'CoÃ¶rdinaat?'\",");
                tabFile.Add("    \"C pl 'Wspolrzedne?'\",");
                tabFile.Add("    \"C pt 'Coordenada?'\",");
                tabFile.Add("    \"C sv 'KOORDINAT ?'\",");
                tabFile.Add("    \"DOC de 'Bemerkung'\",");
                tabFile.Add("    \"DOC en 'Remark'\",");
                tabFile.Add("    \"DOC cs 'Remark'\",");
                tabFile.Add("    \"DOC fr 'Remark'\",");
                tabFile.Add("    \"DOC da 'Remark'\",");
                tabFile.Add("    \"DOC es 'Remark'\",");
                tabFile.Add("    \"DOC fi 'Remark'\",");
                tabFile.Add("    \"DOC hu 'Remark'\",");




                tabFile.Add("    \"DOC it 'Remark'\",");
                tabFile.Add("    \"DOC nl 'Remark'\",");
                tabFile.Add("    \"DOC pl 'Remark'\",");
                tabFile.Add("    \"DOC pt 'Remark'\",");
                tabFile.Add("    \"DOC sv 'Remark'\"");
                tabFile.Add("  ]");
                tabFile.Add(")");
                // NR is padded to 10, its declared width, so the header is 10 + 12 × 13 = 166
                // characters long.
                tabFile.Add("NR".PadRight(10, ' ') + spaltenrückgabe);

                // Rows start at 1 for TNC 640, matching countsave starting at 1 in the program.
                i = 1;
                for (int nrForPoints = 0; nrForPoints < mengeKalPunkte; nrForPoints++)
                {

                    // Each row is only its number, padded to the 166-character header width.
                    spaltenbreite = ("NR".PadRight(10, ' ') + spaltenrückgabe + "").Length;
                    tabFile.Add(i.ToString().PadRight(spaltenbreite, ' '));
                    i++;


                }

                tabFile.Add("[END]");


                // Written to savePath\<table name>.tab, replacing an existing file.
                File.WriteAllLines(savePath + @"\" + MatrixTabellenName + ".tab", tabFile.ToArray());


            }
        }


    }
    #endregion

}
