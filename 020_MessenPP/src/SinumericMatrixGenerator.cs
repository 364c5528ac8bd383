/*
 * Generates a Sinumerik part program that probes a calibration sphere at a grid of points and
 * writes each point's nominal position, direction and measured position to the control table
 * MATRIXTAB. export reads the probe name and the clearance values from the project's first
 * measuring point through ermittleParameter. It builds the point grid with creatPointList and
 * appends one probing cycle per point from createLines_MesspunktZyklus. Finally
 * alleZeilenDurchnummerieren gives every block its number. ermittleParameter must run before any
 * cycle is built, because the cycles read the approach, overshoot and safety-plane fields it
 * fills, and every number formatted with the shared nbfi uses "." as decimal separator.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Windows.Forms;

using ToolManager;
using DatenModell;

namespace MessenPP
{
    public class SinumericMatrixGenerator : IPP
    {
        private NumberFormatInfo nbfi;
        /// <summary>
        /// Control variable passed as the first argument of every generated WRITE block, where the
        /// control stores that write's result code.
        /// </summary>
        private string variablenName = "_FEHLER";

        /// <summary>
        /// Names of the REAL variables declared in the program header; each cycle fills them with
        /// nominal (soll), measured (ist) and direction (vec) values for its point.
        /// </summary>
        private string istX = "_istX";
        private string istY = "_istY";
        private string istZ = "_istZ";
        private string sollX = "_sollX";
        private string sollY = "_sollY";
        private string sollZ = "_sollZ";
        private string vecX = "_vecX";
        private string vecY = "_vecY";
        private string vecZ = "_vecZ";
        private string korVecX = "_korVecX";
        private string korVecY = "_korVecY";
        private string korVecZ = "_korVecZ";
        private string startKoordinateZ = "_startKoordinateZ";
        private string koordinateZ = "_koordinateZ";
        private string tolMinus = "_tolMinus";
        private string tolPlus = "_tolPlus";

        /// <summary>
        /// _tasterR is set from $P_TOOLR inside each cycle and is used to offset the measured axis
        /// values along the direction vector.
        /// </summary>
        private string tasterRad = "_tasterR";
        private string tasterF = "_tasterF";
        /// <summary>
        /// Chooses whether the Z targets are emitted as plain numbers or with _tasterR subtracted
        /// on the control; see the paired branches in createLines_MesspunktZyklus.
        /// </summary>
        private bool istTasterZentrum;
        private string tastsystem;
        /// <summary>
        /// Filled by ermittleParameter before any cycle lines are built; the cycle reads
        /// überfahrlänge, sicherheitsebene and anfahrLänge.
        /// </summary>
        private double überfahrlänge;
        private double sicherheitsebene;
        private double lichteWeite;
        private double anfahrLänge;



        public void export(string filename, MessProjekt data)
        {
            // A fresh NumberFormatInfo with "." as decimal separator, so a value such as 12.5 is
            // never written as 12,5 under a German system culture.
            nbfi = new NumberFormatInfo();
            nbfi.NumberDecimalSeparator = ".";

            // Must run first: it sets sicherheitsebene, anfahrLänge and überfahrlänge, which every
            // cycle and the final retract read. It also throws if the project has no first
            // measuring point.
            ermittleParameter(filename, data);

            List<string> matrixLines = new List<string>();

            //Parameter werden aus globalConfig geholt
            int calSphereHstep = globalConfigSinumeric.KalibrierKugelHorizontalePunkte;
            int calSphereVstep = globalConfigSinumeric.KalibrierKugelVertikalePunkte;
            double calSphereBaseRadius = globalConfigSinumeric.KalibrierKugelRadius;

            List<Tuple<double, double, double, double, double, double>> pointList = new List<Tuple<double, double, double, double, double, double>>();
            // Yields the pole point followed by calSphereHstep × calSphereVstep ring points, each
            // as surface position plus unit direction.
            pointList = creatPointList(calSphereBaseRadius, calSphereHstep, calSphereVstep);

            //Vars für Ergebnis Matrix im Entscheidungsbaum   
            matrixLines.Add(string.Format("N DEF INT {0}", variablenName));

            // Sinumerik requires DEF statements at the start of the program, so all declarations
            // come before the first tool or motion block.
            matrixLines.Add(string.Format("N DEF REAL {0}, {1}, {2}", istX, istY, istZ));
            matrixLines.Add(string.Format("N DEF REAL {0}, {1}, {2}", sollX, sollY, sollZ));
            matrixLines.Add(string.Format("N DEF REAL {0}, {1}, {2}", vecX, vecY, vecZ));
            matrixLines.Add(string.Format("N DEF REAL {0}, {1}, {2}", korVecX, korVecY, korVecZ));
            matrixLines.Add(string.Format("N DEF REAL {0}, {1}", tolMinus, tolPlus));

            matrixLines.Add(string.Format("N DEF REAL {0}, {1}", tasterF, tasterRad));
            matrixLines.Add(string.Format("N DEF REAL {0}, {1}", startKoordinateZ, koordinateZ));




            //Initialisieren der SINUMERIK Umgebung
            matrixLines.Add(string.Format(nbfi, "N T=\"{0}\"", tastsystem));
            // Changes to the probe named in the T block, activates its offset D1, then selects
            // work offset G54 for all coordinates that follow.
            matrixLines.Add(("N M6 D1"));
            matrixLines.Add(("N G54"));
            // The semicolon right after N turns the rest of the block into comment text, so
            // neither M27 nor M23 is executed in this program.
            matrixLines.Add((string.Format(nbfi, "N ;M27; Messtaster aktivieren (OEM spezifischer M-Code)")));
            matrixLines.Add((string.Format(nbfi, "N ;M23; G1 ohne Spindeldrehung")));
            matrixLines.Add((string.Format(nbfi, "N G4 F1; Verweilzeit")));



            //Kreiert Tabelle vor Beginn der Messung
            double matrixSize = (calSphereHstep * calSphereVstep + 2);
            // The count is concatenated into the format string instead of being passed as an
            // argument; it is whole-numbered, so no decimal separator appears in it.
            matrixLines.Add(string.Format("N WRITE({0},\"MATRIXTAB\", \"\" << \"" + matrixSize + "\")", variablenName));
            matrixLines.Add(string.Format("N WRITE({0},\"MATRIXTAB\", \"\" << \"" + calSphereBaseRadius.ToString(nbfi) + "\")", variablenName));

            matrixLines.Add(("N ; Header End"));


            // pointNumber only labels the comment block before each cycle; number 1 is the pole
            // point.
            int pointNumber = 1;
            foreach (var point in pointList)
            {
                matrixLines.Add(("N ; " + "Kalibrierpunkt Nr" + pointNumber));
                matrixLines.AddRange(createLines_MesspunktZyklus(point));
                pointNumber++;
            }


            //Ende Sinumeric Programm
            matrixLines.Add(string.Format(nbfi, "N G1 Z{0}", sicherheitsebene));
            matrixLines.Add(("N M30"));
            
            // Numbering runs only after all lines are collected, because each block number depends
            // on the block's position in the finished list.
            alleZeilenDurchnummerieren(ref matrixLines);
            // Only the file write is guarded: exceptions from ermittleParameter or from the line
            // building reach the caller, while a failed write only shows a message box.
            try
            {
                File.WriteAllLines(filename, matrixLines.ToArray());
            }
            catch (Exception)
            {
                MessageBox.Show("Der Export ist fehlgeschlagen!");
            }
        }

        /// <summary>
        /// Returns tuples (surface X, Y, Z, unit direction X, Y, Z) on a hemisphere of radius
        /// calSphereBaseRadius centred at the origin. The first tuple is the pole (0, 0, R) with
        /// direction (0, 0, 1), followed by calSphereVstep rings of calSphereHstep points. Ring i,
        /// counting from 1, lies at polar angle i·90°/calSphereVstep, so the last ring is on the
        /// equator. Point k of a ring lies at azimuth k·360°/calSphereHstep. If either count is
        /// zero, only the pole is returned.
        /// </summary>
        private List<Tuple<double, double, double, double, double, double>>  creatPointList(double calSphereBaseRadius, int calSphereHstep, int calSphereVstep)
        {
            

            //Tuple: Pozitions X,Y,Z, Vector X,Y,Z
            List <Tuple<double,double,double,double,double,double>> pointList = new List<Tuple<double, double, double,double,double,double>>();
            Tuple<double, double, double, double, double, double> point = new Tuple<double, double, double, double, double, double>(0, 0, 0, 0, 0, 0);

            double x = 0;
            double y = 0;
            double z = 0;

            // The running azimuth is not reset between rings but grows by whole turns, so every
            // ring repeats the same azimuths; with 4 steps these are 90°, 180°, 270° and 360°.
            double pointSizeBetweenH =(2*Math.PI ) / calSphereHstep; 
            double pointSizeBetweenV = ( Math.PI / 2) / calSphereVstep;

            double RadxyPlane = 0;
            


            point = new Tuple<double, double, double, double, double, double>(0 * calSphereBaseRadius,
                0 * calSphereBaseRadius,
                1 * calSphereBaseRadius,
                0,
                0,
                1);

            pointList.Add(point);

            for (int y_ = 0; y_ < calSphereVstep; y_++)
            {
                 // z and RadxyPlane are the direction's Z component and its length in the XY plane
                 // at the current polar angle; with 2 rings the angles are 45° and 90°, so z is
                 // about 0.707 and then about 0.
                 z = Math.Cos(pointSizeBetweenV);
                 RadxyPlane = Math.Sin(pointSizeBetweenV);

                for (int x_ = 0; x_ < calSphereHstep; x_++)
                {
                    x = Math.Cos(pointSizeBetweenH) * RadxyPlane;
                    y = Math.Sin(pointSizeBetweenH) * RadxyPlane;

                    // The position is the unit direction scaled by the radius, so the direction is
                    // the outward normal at that point; for example, R = 10, polar angle 45° and
                    // azimuth 180° give about (−7.071, 0, 7.071) with direction (−0.707, 0,
                    // 0.707).
                    point = new Tuple<double, double, double, double, double, double>(x* calSphereBaseRadius,
                        y* calSphereBaseRadius,
                        z* calSphereBaseRadius,
                        x,
                        y,
                        z);
                    pointSizeBetweenH = pointSizeBetweenH + (2 * Math.PI) / calSphereHstep;

                    pointList.Add(point);
                }
                pointSizeBetweenV = pointSizeBetweenV + (Math.PI/2) / calSphereVstep;
            }


            return pointList;
        }

        /// <summary>
        /// Emits one probing cycle for a sphere point. It turns the spindle towards the direction's
        /// XY projection and moves above the approach point. It descends with a measuring move to
        /// the start height, then makes a measuring move to the nominal surface point. Last it
        /// computes the measured values, retracts and appends soll, vec, ist and the radius to
        /// MATRIXTAB.
        /// </summary>
        private IEnumerable<string> createLines_MesspunktZyklus(Tuple<double, double, double, double, double, double> currentMP)
        {
            List<string> lines = new List<string>();

            // overbufferedAnfPkt lies lengthMävp out along the direction, while the Ret points and
            // x/y_Ref_Anfwinkel lie anfahrLänge out, all rounded to anzahlDezimalStellen. Example:
            // R = 10 at the pole, anfahrLänge 5 and überfahrlänge 2 give an outer point at Z 17,
            // approach and return at Z 15, and a probing target at Z 10.
            var lengthMävp = this.anfahrLänge + überfahrlänge;
            var anfahrL = this.anfahrLänge;



            double overbufferedAnfPktX = Math.Round(currentMP.Item1 + currentMP.Item4* lengthMävp, globalConfigSinumeric.anzahlDezimalStellen);
            double overbufferedAnfPktY = Math.Round(currentMP.Item2 + currentMP.Item5 * lengthMävp, globalConfigSinumeric.anzahlDezimalStellen);
            double overbufferedAnfPktZ = Math.Round(currentMP.Item3 + currentMP.Item6 * lengthMävp, globalConfigSinumeric.anzahlDezimalStellen);
            double x_FlächenPunktRelInMillimeter = Math.Round(currentMP.Item1, globalConfigSinumeric.anzahlDezimalStellen);
            double y_FlächenPunktRelInMillimeter = Math.Round(currentMP.Item2, globalConfigSinumeric.anzahlDezimalStellen);
            double z_FlächenPunktRelInMillimeter = Math.Round(currentMP.Item3, globalConfigSinumeric.anzahlDezimalStellen);
            double x_Ref_Anfwinkel = Math.Round(currentMP.Item1 + currentMP.Item4 * anfahrL, globalConfigSinumeric.anzahlDezimalStellen);
            double y_Ref_Anfwinkel = Math.Round(currentMP.Item2 + currentMP.Item5 * anfahrL, globalConfigSinumeric.anzahlDezimalStellen);
            double z_Sicherheit = Math.Round(sicherheitsebene, globalConfigSinumeric.anzahlDezimalStellen);
            double overbufferedRetPktX = Math.Round(currentMP.Item1 + currentMP.Item4 * anfahrL, globalConfigSinumeric.anzahlDezimalStellen);
            double overbufferedRetPktY = Math.Round(currentMP.Item2 + currentMP.Item5 * anfahrL, globalConfigSinumeric.anzahlDezimalStellen);
            double overbufferedRetPktZ = Math.Round(currentMP.Item3 + currentMP.Item6 * anfahrL, globalConfigSinumeric.anzahlDezimalStellen);
            double x_NormVector_Rel = currentMP.Item4;
            double y_NormVector_Rel = currentMP.Item5;
            // Only the XY projection of the direction sets the spindle angle; a vertical direction
            // such as the pole has no projection and is replaced by (1, 0), which gives 0°.
            double z_NormVector_Rel = 0;

            if (x_NormVector_Rel == 0 & y_NormVector_Rel == 0)
            {
                z_NormVector_Rel = 0;
                x_NormVector_Rel = 1;
            }

            double x_Vector = 1;
            double y_Vector = 0;
            double z_Vector = 0;

            // Takes the angle between the projection and the +X axis from the normalised dot
            // product and converts it to degrees; acos returns 0..180 whatever the sign of Y.
            double winkel = (Math.Acos((x_NormVector_Rel * x_Vector + y_NormVector_Rel * y_Vector + z_NormVector_Rel * z_Vector) / (Math.Sqrt(Math.Pow(x_NormVector_Rel, 2) + Math.Pow(y_NormVector_Rel, 2) + Math.Pow(z_NormVector_Rel, 2)) * Math.Sqrt(Math.Pow(x_Vector, 2) + Math.Pow(y_Vector, 2) + Math.Pow(z_Vector, 2))))) * 180.0 / Math.PI;

            // Directions with negative Y are mirrored to 360 minus the angle, and the other
            // branches leave it unchanged, so the angle runs counter-clockwise from +X. Example:
            // (−0.5, −0.5) gives acos(−0.707) = 135°, which becomes 225°.
            if ((x_NormVector_Rel > 0) & (y_NormVector_Rel > 0))
            {
                winkel = winkel - 0;
            }
            if ((x_NormVector_Rel < 0) & (y_NormVector_Rel > 0))
            {
                winkel = winkel - 0;
            }
            if ((x_NormVector_Rel < 0) & (y_NormVector_Rel < 0))
            {
                winkel = 360 - winkel;
            }
            if ((x_NormVector_Rel > 0) & (y_NormVector_Rel < 0))
            {
                winkel = 360 - winkel;
            }
            if ((x_NormVector_Rel > 0) & (y_NormVector_Rel == 0))
            {
                winkel = winkel - 0;
            }
            if ((x_NormVector_Rel == 0) & (y_NormVector_Rel > 0))
            {
                winkel = winkel - 0;
            }
            if ((x_NormVector_Rel < 0) & (y_NormVector_Rel == 0))
            {
                winkel = winkel - 0;
            }
            if ((x_NormVector_Rel == 0) & (y_NormVector_Rel < 0))
            {
                winkel = 360 - winkel;
            }

            // Rounding comes before the 360 check, so a value that rounds to 360.00 is written as
            // 0.
            winkel = Math.Round(winkel, 2);
            if (winkel == 360)
            {
                winkel = 0;
            }
            double winkel_CircularSpindelPositioning = winkel;


            // _tasterF is set to 100 and becomes the feed of the second measuring move; _tasterR
            // takes the active tool radius $P_TOOLR at run time.
            lines.Add(string.Format(nbfi, "N " + tasterF + "=100"));
            lines.Add(string.Format(nbfi, "N " + tasterRad + "=$P_TOOLR"));
            // SPOS[1] turns spindle 1 to the computed angle before M19 and the approach moves.
            lines.Add(string.Format(nbfi, "N SPOS[1]={0}", winkel_CircularSpindelPositioning));
            lines.Add(string.Format(nbfi, "N M19"));
            // Rapid move in XY, then in Z to the safety plane; each cycle ends at the safety
            // plane, so from the second point on the XY move starts at that height.
            lines.Add(string.Format(nbfi, "N G0 X{0} Y{1}", x_Ref_Anfwinkel, y_Ref_Anfwinkel));
            lines.Add(string.Format(nbfi, "N G0 Z{0}", z_Sicherheit));

            // The start height is the return point's Z; in the non-centre form, _tasterR is
            // subtracted on the control, for example "_startKoordinateZ=15-_tasterR".
            if (istTasterZentrum == false)
            {
                lines.Add(string.Format(nbfi, "N " + startKoordinateZ + "={0}-" + tasterRad, overbufferedRetPktZ));
            }
            if (istTasterZentrum == true)
            {
                lines.Add(string.Format(nbfi, "N " + startKoordinateZ + "={0}", overbufferedRetPktZ));
            }
            // MEAS=1 makes the descent a measuring move that ends at probe contact; STOPRE halts
            // block preprocessing, so the later blocks use the position actually reached.
            lines.Add(string.Format(nbfi, "N MEAS=1 G1 Z=" + startKoordinateZ + " F1000"));
            lines.Add(("N STOPRE"));

            // Subtracting lengthMävp from the outer point lands back on the surface point, up to
            // rounding; this is both the measuring target and the nominal value written below.
            double x_TasterZentrumRelinMillimeterX = Math.Round(overbufferedAnfPktX - (currentMP.Item4) * lengthMävp, globalConfigSinumeric.anzahlDezimalStellen);
            double y_TasterZentrumRelinMillimeterY = Math.Round(overbufferedAnfPktY - (currentMP.Item5) * lengthMävp, globalConfigSinumeric.anzahlDezimalStellen);
            double z_TasterZentrumRelinMillimeterZ = Math.Round(overbufferedAnfPktZ - (currentMP.Item6) * lengthMävp, globalConfigSinumeric.anzahlDezimalStellen);

            if (istTasterZentrum == false)
            {
                lines.Add(string.Format(nbfi, "N " + koordinateZ + "={0}-" + tasterRad, z_TasterZentrumRelinMillimeterZ));
            }
            if (istTasterZentrum == true)
            {
                lines.Add(string.Format(nbfi, "N " + koordinateZ + "={0}", z_TasterZentrumRelinMillimeterZ));
            }
            // Measuring move in absolute coordinates at the _tasterF feed; afterwards $AA_MW holds
            // the position where the probe triggered.
            lines.Add(string.Format(nbfi, "N MEAS=1 G1 G90 X{0} Y{1} Z=" + koordinateZ + " F=_tasterF", x_TasterZentrumRelinMillimeterX, y_TasterZentrumRelinMillimeterY));
            lines.Add(("N STOPRE"));

            lines.Add(string.Format(nbfi, "N " + sollX + "={0}", x_TasterZentrumRelinMillimeterX));
            lines.Add(string.Format(nbfi, "N " + sollY + "={0}", y_TasterZentrumRelinMillimeterY));
            lines.Add(string.Format(nbfi, "N " + sollZ + "={0}", z_TasterZentrumRelinMillimeterZ));


            lines.Add(string.Format(nbfi, "N " + vecX + "={0}", Math.Round(currentMP.Item4, globalConfigSinumeric.anzahlDezimalStellen)));
            lines.Add(string.Format(nbfi, "N " + vecY + "={0}", Math.Round(currentMP.Item5, globalConfigSinumeric.anzahlDezimalStellen)));
            lines.Add(string.Format(nbfi, "N " + vecZ + "={0}", Math.Round(currentMP.Item6, globalConfigSinumeric.anzahlDezimalStellen)));

            // Measured values are the trigger position minus one probe radius along the rounded
            // direction; in the non-centre form, Z also gets one radius added back, matching the
            // radius subtracted from the Z targets.
            lines.Add(("N " + istX + "=$AA_MW[X]-" + tasterRad + "*" + vecX + ""));
            lines.Add(("N " + istY + "=$AA_MW[Y]-" + tasterRad + "*" + vecY + ""));
            if (istTasterZentrum == true)
            {
                lines.Add(("N " + istZ + "=$AA_MW[Z]-" + tasterRad + "*" + vecZ + ""));
            }
            if (istTasterZentrum == false)
            {
                lines.Add(("N " + istZ + "="+ tasterRad+"+$AA_MW[Z]-" + tasterRad + "*" + vecZ + ""));
            }



            lines.Add(string.Format(nbfi, "N G1 G90 X{0} Y{1} Z=" + startKoordinateZ + " F1000", overbufferedRetPktX, overbufferedRetPktY)); //sowohl als startposition für nächsten Punkt, als auch zurückfahren in Ausgangsposition
            lines.Add(string.Format(nbfi, "N G0 Z{0}", sicherheitsebene));
            lines.Add(("N STOPRE"));


            // Ten values per point go to MATRIXTAB in this order: soll X, Y, Z, then vec X, Y, Z,
            // then ist X, Y, Z, then the probe radius; together with the two header values this
            // order defines the table layout.
            lines.Add(string.Format("N WRITE({0},\"MATRIXTAB\", \"\" << "+sollX+")", variablenName));
            lines.Add(string.Format("N WRITE({0},\"MATRIXTAB\", \"\" << " + sollY + ")", variablenName));
            lines.Add(string.Format("N WRITE({0},\"MATRIXTAB\", \"\" << " + sollZ + ")", variablenName));

            lines.Add(string.Format("N WRITE({0},\"MATRIXTAB\", \"\" << " + vecX + ")", variablenName));
            lines.Add(string.Format("N WRITE({0},\"MATRIXTAB\", \"\" << " + vecY + ")", variablenName));
            lines.Add(string.Format("N WRITE({0},\"MATRIXTAB\", \"\" << " + vecZ + ")", variablenName));

            lines.Add(string.Format("N WRITE({0},\"MATRIXTAB\", \"\" << " + istX + ")", variablenName));
            lines.Add(string.Format("N WRITE({0},\"MATRIXTAB\", \"\" << " + istY + ")", variablenName));
            lines.Add(string.Format("N WRITE({0},\"MATRIXTAB\", \"\" << " + istZ + ")", variablenName));



            lines.Add(string.Format("N WRITE({0},\"MATRIXTAB\", \"\" << " + tasterRad + ")", variablenName));

            return lines;
        }    

        /// <summary>
        /// Inserts a running number after the leading "N" of every line that starts with "N", so "N
        /// G54" becomes for example "N7 G54". Lines without a leading N keep their text and use no
        /// number. Numbers start at 1 and follow list order.
        /// </summary>
        private void alleZeilenDurchnummerieren(ref List<string> sinumericLines)
        {
            int lineNr = 1;
            for (int i = 0; i < sinumericLines.Count; i++)
            {
                if (sinumericLines[i].StartsWith("N"))
                {
                    sinumericLines[i] = sinumericLines[i].Insert(1, lineNr.ToString());
                    lineNr++;
                }
            }
        }

        /// <summary>
        /// Takes all global parameters from the first measuring point, so the project needs at
        /// least one. The safety plane is that point's SicherheitsEbene raised by the calibration
        /// sphere radius, and the overshoot comes from the global configuration.
        /// </summary>
        private void ermittleParameter(string filename, MessProjekt data)
        {
            Messpunkt firstMp = data.MesspunktListe[0];

            tastsystem = firstMp.CurrentTaster.TasterName;
            lichteWeite = firstMp.Anfahrlaenge_mm - firstMp.CurrentTaster.Tasterradius_in_mm;
            sicherheitsebene = firstMp.SicherheitsEbene + globalConfigSinumeric.KalibrierKugelRadius;
            anfahrLänge = firstMp.Anfahrlaenge_mm;
            überfahrlänge = globalConfigSinumeric.Überfahrlänge;

        }
    }
}
