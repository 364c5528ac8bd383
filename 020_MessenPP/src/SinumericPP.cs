/*
 * Generates a Sinumerik measuring program for the project's measuring points. Each point gets a
 * probing cycle whose measured, nominal and direction values are passed to L_Matrix_Berechnung and
 * logged to PROTOKOLL. export first calls ermittleParameter, which reads the probe, approach
 * length and safety plane from the first measuring point. It then appends one cycle per point from
 * createLines_MesspunktZyklus, whose spindle angle comes from berechneWinkel. The blocks are
 * numbered last and then written to the file, and counter is the only field that changes from one
 * cycle to the next.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Windows.Forms;
using System.IO;

using ToolManager;
using DatenModell;
using ZENLELIN.Utility;  

namespace MessenPP
{
    public class SinumericPP : IPP
    {
        private NumberFormatInfo nbfi;
        private string variablenName = "_FEHLER";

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
        /// The name is _tasterR; each cycle sets it from $P_TOOLR and uses it as a radius offset.
        /// </summary>
        private string tasterDm = "_tasterR";
        private string tasterF = "_tasterF";
        private bool istTasterZentrum;
        /// <summary>
        /// Numbers the PROTOKOLL entries as [1], [2] and so on; export does not reset it, so a
        /// second export on the same instance continues the count.
        /// </summary>
        private double counter = 1f;
        private string tastsystem;
        private double überfahrlänge;
        private double sicherheitsebene;
        private double lichteWeite;
        private double anfahrLänge;



        public void export(string filename, MessProjekt data)
        {
            // Forces "." as decimal separator for every number formatted with nbfi, whatever the
            // system culture.
            nbfi = new NumberFormatInfo();
            nbfi.NumberDecimalSeparator = ".";

            // Must run before the cycles, which read anfahrLänge, überfahrlänge, sicherheitsebene
            // and istTasterZentrum from the fields it sets.
            ermittleParameter(filename, data);

            List<string> sinumericLines = new List<string>();
            sinumericLines.Add(String.Format("N DEF INT {0}", variablenName));

            sinumericLines.Add(String.Format("N DEF REAL {0}, {1}, {2}", istX, istY, istZ));
            sinumericLines.Add(String.Format("N DEF REAL {0}, {1}, {2}", sollX, sollY, sollZ));
            sinumericLines.Add(String.Format("N DEF REAL {0}, {1}, {2}", vecX, vecY, vecZ));
            sinumericLines.Add(String.Format("N DEF REAL {0}, {1}, {2}", korVecX, korVecY, korVecZ));
            sinumericLines.Add(String.Format("N DEF REAL {0}, {1}", tolMinus, tolPlus));

            sinumericLines.Add(String.Format("N DEF REAL {0}, {1}", tasterF, tasterDm));
            sinumericLines.Add(String.Format("N DEF REAL {0}, {1}", startKoordinateZ, koordinateZ));






            //Initialisieren der SINUMERIK Umgebung
            sinumericLines.Add(String.Format(nbfi, "N T=\"{0}\"", tastsystem));
            sinumericLines.Add(("N M6 D1"));
            sinumericLines.Add(("N G54"));
            // Here M27 and M23 stand before the semicolon, so they are executed; only the text
            // after ";" is comment.
            sinumericLines.Add((String.Format(nbfi, "N M27; Messtaster aktivieren (OEM spezifischer M-Code)")));
            sinumericLines.Add((String.Format(nbfi, "N M23; G1 ohne Spindeldrehung")));
            sinumericLines.Add((String.Format(nbfi, "N G4 F1; Verweilzeit")));

            // One cycle per measuring point, in the order getMesspunkte returns them.
            foreach (Messpunkt eachPoint in data.getMesspunkte())
            {
                sinumericLines.AddRange(createLines_MesspunktZyklus(eachPoint));
            }

            // Final retract to the safety plane, emitted after the last cycle.
            sinumericLines.Add(String.Format(nbfi, "N G1 Z{0}", sicherheitsebene));


            //Ende Sinumeric Programm
            sinumericLines.Add(("N M30"));
            // Numbering runs last, because each block number depends on the block's final position
            // in the list.
            alleZeilenDurchnummerieren(ref sinumericLines);
            // Only the file write is guarded; a failure there shows a message box, while earlier
            // exceptions reach the caller.
            try
            {
                File.WriteAllLines(filename, sinumericLines.ToArray());
            }
            catch (Exception)
            {
                MessageBox.Show("Der Export ist fehlgeschlagen!");
            }
        }

        /// <summary>
        /// Probing cycle for one measuring point: the probe descends with a measuring move at the
        /// approach point, which lies anfahrLänge out from the surface point along its normal. A
        /// second measuring move aims lengthMävp past the stored probe-centre position, against the
        /// normal. Then the probe returns to the approach point and the safety plane. Example:
        /// surface Z 0, normal (0, 0, 1) and anfahrLänge 5 give an approach Z of 5.
        /// </summary>
        private IEnumerable<string> createLines_MesspunktZyklus(Messpunkt currentMP)
        {
            List<string> lines = new List<string>();

            

            lines.Add(("N ; " + "Messpunkt"));

            var lengthMävp = this.anfahrLänge + überfahrlänge;
            var anfahrL = anfahrLänge;

            // These hold the rounded approach point, surface plus normal × anfahrLänge, and serve
            // as start XY, start height and return position.
            double x_FlächenPunktRelInMillimeter = Math.Round(currentMP.X_FlächenPunktRelInMillimeter + currentMP.X_NormVector_Rel * anfahrL, globalConfigSinumeric.anzahlDezimalStellen);
            double y_FlächenPunktRelInMillimeter = Math.Round(currentMP.Y_FlächenPunktRelInMillimeter + currentMP.Y_NormVector_Rel * anfahrL, globalConfigSinumeric.anzahlDezimalStellen);
            double z_FlächenPunktRelInMillimeter = Math.Round(currentMP.Z_FlächenPunktRelInMillimeter + currentMP.Z_NormVector_Rel * anfahrL, globalConfigSinumeric.anzahlDezimalStellen);


            double winkel_CircularSpindelPositioning = berechneWinkel(currentMP);

            lines.Add(String.Format(nbfi, "N " + tasterF + "=100"));
            lines.Add(String.Format(nbfi, "N " + tasterDm + "=$P_TOOLR"));
            lines.Add(String.Format(nbfi, "N SPOS[1]={0}", winkel_CircularSpindelPositioning));
            lines.Add(String.Format(nbfi, "N G0 X{0} Y{1}", x_FlächenPunktRelInMillimeter, y_FlächenPunktRelInMillimeter));
            lines.Add(String.Format(nbfi, "N G0 Z{0}", sicherheitsebene));
            // ermittleParameter sets istTasterZentrum to false, so the start height is emitted
            // with _tasterR subtracted.
            if (istTasterZentrum == false)
            {
                lines.Add(String.Format(nbfi, "N " + startKoordinateZ + "={0}-" + tasterDm, z_FlächenPunktRelInMillimeter));
            }
            if (istTasterZentrum == true)
            {
                lines.Add(String.Format(nbfi, "N " + startKoordinateZ + "={0}", z_FlächenPunktRelInMillimeter));
            }
            lines.Add(String.Format(nbfi, "N MEAS=1 G1 Z=" + startKoordinateZ + " F1000"));
            lines.Add(("N STOPRE"));

            // The target lies lengthMävp past the stored probe-centre position, against the
            // normal, and is not rounded; for example, centre Z 3, normal (0, 0, 1) and lengths 5
            // + 2 give target Z −4.
            double x_TasterZentrumRelinMillimeterX = currentMP.X_TasterZentrumRelinMillimeter - (currentMP.X_NormVector_Rel) * lengthMävp;
            double y_TasterZentrumRelinMillimeterY = currentMP.Y_TasterZentrumRelinMillimeter - (currentMP.Y_NormVector_Rel) * lengthMävp;
            double z_TasterZentrumRelinMillimeterZ = currentMP.Z_TasterZentrumRelinMillimeter - (currentMP.Z_NormVector_Rel) * lengthMävp;

            if (istTasterZentrum == false)
            {
                lines.Add(String.Format(nbfi, "N " + koordinateZ + "={0}-" + tasterDm, z_TasterZentrumRelinMillimeterZ));
            }
            if (istTasterZentrum == true)
            {
                lines.Add(String.Format(nbfi, "N " + koordinateZ + "={0}", z_TasterZentrumRelinMillimeterZ));
            }
            lines.Add(String.Format(nbfi, "N MEAS=1 G1 G90 X{0} Y{1} Z=" + koordinateZ + " F=_tasterF", x_TasterZentrumRelinMillimeterX, y_TasterZentrumRelinMillimeterY));
            lines.Add(("N STOPRE"));

            // Nominal values are the unrounded surface point; the tolerance bounds come from the
            // point's MyTolerance.
            lines.Add(String.Format(nbfi, "N " + sollX + "={0}", currentMP.X_FlächenPunktRelInMillimeter));
            lines.Add(String.Format(nbfi, "N " + sollY + "={0}", currentMP.Y_FlächenPunktRelInMillimeter));
            lines.Add(String.Format(nbfi, "N " + sollZ + "={0}", currentMP.Z_FlächenPunktRelInMillimeter));


            lines.Add(String.Format(nbfi, "N " + vecX + "={0}", currentMP.X_NormVector_Rel));
            lines.Add(String.Format(nbfi, "N " + vecY + "={0}", currentMP.Y_NormVector_Rel));
            lines.Add(String.Format(nbfi, "N " + vecZ + "={0}", currentMP.Z_NormVector_Rel));

            lines.Add(String.Format(nbfi, "N " + tolMinus + "={0}", currentMP.MyTolerance.ToleranzMin));
            lines.Add(String.Format(nbfi, "N " + tolPlus + "={0}", currentMP.MyTolerance.ToleranzMax));
            // Measured values are the trigger position minus one probe radius along the normal; Z
            // uses the same form as X and Y here.
            lines.Add(("N " + istX + "=$AA_MW[X]-" + tasterDm + "*" + vecX + ""));
            lines.Add(("N " + istY + "=$AA_MW[Y]-" + tasterDm + "*" + vecY + ""));
            lines.Add(("N " + istZ + "=$AA_MW[Z]-" + tasterDm + "*" + vecZ + ""));
            // Passes the nominal, direction and measured variables to L_Matrix_Berechnung in that
            // order, after all nine are set.
            lines.Add(("N L_Matrix_Berechnung("+this.sollX+", "+this.sollY+", "+this.sollZ+", "+this.vecX+", "+this.vecY+", "+this.vecZ+", "+this.istX+", "+this.istY+", "+this.istZ+")"));

            lines.Add(("N STOPRE"));

            lines.Add(String.Format(nbfi, "N G1 G90 X{0} Y{1} Z{2} F1000", x_FlächenPunktRelInMillimeter, y_FlächenPunktRelInMillimeter, z_FlächenPunktRelInMillimeter)); //sowohl als startposition für nächsten Punkt ins auch zurückfahren in Ausgangsposition
            lines.Add(String.Format(nbfi, "N G0 Z{0}", sicherheitsebene));
            lines.Add(("N STOPRE"));


            // Seven PROTOKOLL entries per point, each prefixed with [counter]; counter is
            // whole-numbered, so it prints as plain digits.
            lines.Add(String.Format("N WRITE({0},\"PROTOKOLL\", \"[" + counter.ToString() + "]istWerte XYZ = \" << " + istX + "<<\"; \"  << " + istY + "<<\"; \"  << " + istZ + ")", variablenName));
            lines.Add(String.Format("N WRITE({0},\"PROTOKOLL\", \"[" + counter.ToString() + "]sollWerte XYZ = \" << " + sollX + "<<\"; \"  << " + sollY + "<<\"; \"  << " + sollZ + ")", variablenName));
            lines.Add(String.Format("N WRITE({0},\"PROTOKOLL\", \"[" + counter.ToString() + "]vektor XYZ = \" << " + vecX + "<<\"; \"  << " + vecY + "<<\"; \"  << " + vecZ + ")", variablenName));
            lines.Add(String.Format("N WRITE({0},\"PROTOKOLL\", \"[" + counter.ToString() + "]TASTERF = \" << " + tasterF + ")", variablenName));
            lines.Add(String.Format("N WRITE({0},\"PROTOKOLL\", \"[" + counter.ToString() + "]TASTERR = \" << " + tasterDm + ")", variablenName));
            lines.Add(String.Format("N WRITE({0},\"PROTOKOLL\", \"[" + counter.ToString() + "]TOLLERANZMINUS = \" << " + tolMinus + ")", variablenName));
            lines.Add(String.Format("N WRITE({0},\"PROTOKOLL\", \"[" + counter.ToString() + "]TOLLERANZPLUS = \" << " + tolPlus + ")", variablenName));

            counter++;

            return lines;
        }

        /// <summary>
        /// Returns the spindle angle in degrees of the normal's XY projection, counted
        /// counter-clockwise from +X; a vertical normal gives 0. Example: normal (0, −1, 0) gives
        /// acos(0) = 90°, which is mirrored to 270°.
        /// </summary>
        private double berechneWinkel(Messpunkt currentMP)
        {
            double x_NormVector_Rel = currentMP.X_NormVector_Rel;
            double y_NormVector_Rel = currentMP.Y_NormVector_Rel;
            double z_NormVector_Rel = 0;

            // A zero XY projection would make the division below 0/0, so it is replaced by (1, 0).
            if (x_NormVector_Rel == 0 & y_NormVector_Rel == 0)
            {
                z_NormVector_Rel = 0;
                x_NormVector_Rel = 1;
            }

            double x_Vector = 1;
            double y_Vector = 0;
            double z_Vector = 0;

            double winkel = (Math.Acos((x_NormVector_Rel * x_Vector + y_NormVector_Rel * y_Vector + z_NormVector_Rel * z_Vector) / (Math.Sqrt(Math.Pow(x_NormVector_Rel, 2) + Math.Pow(y_NormVector_Rel, 2) + Math.Pow(z_NormVector_Rel, 2)) * Math.Sqrt(Math.Pow(x_Vector, 2) + Math.Pow(y_Vector, 2) + Math.Pow(z_Vector, 2))))) * 180.0 / Math.PI;

            // Only directions with negative Y change, to 360 minus the acos result, which itself
            // lies in 0..180; the other branches keep the value.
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

            // Only an exact 360 is mapped to 0, and this check runs before rounding to two
            // decimals.
            if (winkel == 360)
            {
                winkel = 0;
            }
            winkel = Math.Round(winkel, 2);

            return winkel;
        }


        /// <summary>
        /// Inserts a running number from 1 after the leading "N" of each line that starts with it;
        /// other lines keep their text.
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
        /// Reads the global values from the first measuring point; here the safety plane is that
        /// point's SicherheitsEbene plus the workpiece's Zmax, and the probe-centre flag is fixed
        /// to false.
        /// </summary>
        private void ermittleParameter(string filename, MessProjekt data)
        {
            Messpunkt firstMp = data.MesspunktListe[0];

            tastsystem = firstMp.CurrentTaster.TasterName;
            lichteWeite = firstMp.Anfahrlaenge_mm - firstMp.CurrentTaster.Tasterradius_in_mm;
            anfahrLänge = firstMp.Anfahrlaenge_mm;
            sicherheitsebene = firstMp.SicherheitsEbene + firstMp.Werkstueck.Zmax;
            istTasterZentrum = false;
            überfahrlänge = globalConfigSinumeric.Überfahrlänge;
        }
      }
}
