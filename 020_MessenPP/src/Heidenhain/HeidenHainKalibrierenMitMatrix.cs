/*
 * Generates a 3D matrix probing program for a machine controller from a measuring project, in one
 * of two dialects selected by the strings "tnc530" and "tnc640", and writes it beside two result
 * tables. First the empty main table and the _calc table are written for the chosen dialect. Then
 * the program is built line by line in a list: header, tool and cycle calls, one approach, probe,
 * retract, calculation and table-write block per measuring point, then cleanup and optional
 * automation copies. The table rows and the row index of every TABWRITE share one starting number,
 * 0 for "tnc530" and 1 for "tnc640", so the two must change together. Settings come from the
 * static globalConfigHeidenhain and globalConfigSystem, and every number is formatted with a point
 * as decimal separator.
 */
using DatenModell;
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;

namespace MessenPP.Heidenhain
{
    /// <summary>
    /// Static class whose only state is the debug switch below. Every method either appends to a
    /// line list passed in or builds its own list. Files are written with File.WriteAllLines, which
    /// replaces any existing file at the same path.
    /// </summary>
    static class HeidenHainKalibrierenMitMatrix
    {
        /// <summary>
        /// When true, aufrufCYC301 calls the 301 cycle as a .h program instead of the .cyc file.
        /// With the initial value false, the .cyc forms are emitted. aufrufCYC201 does not read
        /// this switch.
        /// </summary>
        static bool zyklenDebug = false;
        /// <summary>
        /// Entry point for the "tnc530" dialect. It writes the program to filename and, unless text
        /// output is configured, the two .Tab files beside it in the #STRUCTBEGIN layout with rows
        /// numbered from 0.
        /// </summary>
        internal static void exportTNC530(string filename, DatenModell.MessProjekt data)
        {
            HeidenHainKalibrierenMitMatrix.export(filename, data, "tnc530");
        }
        /// <summary>
        /// Entry point for the "tnc640" dialect. It uses the TableDescription layout of
        /// erzeugeTabTnc640_abHeidenhainVersion09, with rows and point numbers counted from 1.
        /// </summary>
        internal static void exportTNC640(string filename, DatenModell.MessProjekt data)
        {
            HeidenHainKalibrierenMitMatrix.export(filename, data, "tnc640");
        }
        /// <summary>
        /// Builds and writes all output for one dialect; hhFormat is compared after ToLower. A
        /// value matching neither dialect writes no tables, counts points from 0 and emits no TCH
        /// PROBE 4.3 line. The tables are written before the first point is read, so an empty
        /// MesspunktListe yields two tables without data rows, and then MesspunktListe[0] throws
        /// ArgumentOutOfRangeException before the program file is written.
        /// </summary>
        private static void export(string filename, DatenModell.MessProjekt data, string hhFormat)
        {
            // Every ToString below gets this fresh NumberFormatInfo with "." as separator. For
            // example, 12.5 with three decimals becomes "12.500" even when the current culture
            // uses a comma.
            NumberFormatInfo dezimalseparator = new NumberFormatInfo();
            dezimalseparator.NumberDecimalSeparator = ".";
            // PRGName is the file name without folder and extension, so "C:\nc\ring.h" gives
            // "ring". It names the program, both tables and every file copied for automation.
            string PRGName = Path.GetFileNameWithoutExtension(filename);
            // savePath is the folder of filename; both tables are written there, joined with a
            // backslash to "ring.Tab" and "ring_calc.Tab" in the example above.
            string savePath = Path.GetDirectoryName(filename);
            string TABName = Path.GetFileNameWithoutExtension(filename) + ".Tab";
            string TABNameBerechnung = Path.GetFileNameWithoutExtension(filename) + "_calc.Tab";
            // Both headers start empty because the table builders append column names to them
            // through ref instead of assigning them.
            string TABHeader = "";
            string TABHeaderBerechnen = "";
            // Passed by value to the "tnc640" table builder, which uses its own copy for the
            // padded row width; the variable here stays 0.
            int anzalhLeerzeichen = 0;
            // The table files are produced before any program line, in the layout of the chosen
            // dialect.
            if (hhFormat.ToLower() == "tnc530")
            {
                erzeugeTabTnc530(data, PRGName, savePath, TABName, TABNameBerechnung, ref TABHeader, ref TABHeaderBerechnen);
            }
            if (hhFormat.ToLower() == "tnc640")
            {
                erzeugeTabTnc640_abHeidenhainVersion09(data, PRGName, savePath, TABName, TABNameBerechnung, ref TABHeader, ref TABHeaderBerechnen, anzalhLeerzeichen);
            }

            // Collects the program lines in output order; nothing is written to filename until the
            // list is complete and renumbered at the end.
            List<string> heidenhain = new List<string>();
            // countsave is the table row of the current point and must start at the same number as
            // the rows pre-written by the table builders. That is 0 for the #STRUCTBEGIN tables
            // and 1 for the TableDescription tables; otherwise each TABWRITE would fill the row of
            // a different point.
            int countsave = 0;
            if (hhFormat.ToLower() == "tnc530")
            {
                countsave = 0;
            }
            if (hhFormat.ToLower() == "tnc640")
            {
                countsave = 1;
            }
            // The first point supplies the header values and the workpiece Z top. That Z top is
            // the base of the safety plane for every point; the loop below reloads probe and
            // lengths per point but keeps this Z.
            Messpunkt messpunktVorlage = data.MesspunktListe[0];
            // The radius is doubled; for example, radius 1.5 prints as diameter 3.000 with three
            // decimals.
            double TasterDurchmesser = messpunktVorlage.CurrentTaster.Tasterradius_in_mm * 2;
            double Anfahrlaenge = messpunktVorlage.Anfahrlaenge_mm;
            double ZWerteDesKalibrierringes = messpunktVorlage.Werkstueck.Zmax;
            double SicherheitsEbene = messpunktVorlage.SicherheitsEbene;
            // The probe name from the first point is used in both tool calls before the loop.
            string Tastsystem = messpunktVorlage.CurrentTaster.TasterName;

            // tncPfad is put directly in front of cycle and form names such as "201.cyc" and
            // "MESSEN.A", so it has to end with the separator the controller expects.
            string tncPfad = DatenModell.globalConfigHeidenhain.FesterTncOrdnerDerZyklen;
            // When this setting is the empty string, no orientation line follows CYCL DEF 13 in a
            // point block.
            string orientierungMitM19oderM20 = DatenModell.globalConfigHeidenhain.TasterOrientierungM19oderM20;

            // The begin line carries its own "0", and the later lines carry no number before the
            // list goes through ReNumber.reNumber at the end.
            heidenhain.Add("0  BEGIN PGM " + PRGName + " MM");
            heidenhain.Add("; MESSEN 3D MATRIX");
            // These header lines are program comments. Their values use
            // AnzahlKommastellenBeiMilimeter decimals, like every coordinate below.
            heidenhain.Add("; MESSKUGEL DURCHMESSER= " + TasterDurchmesser.ToString("F" + DatenModell.globalConfigSystem.AnzahlKommastellenBeiMilimeter, dezimalseparator));
            heidenhain.Add("; MESSDISTANZ= " + Anfahrlaenge.ToString("F" + DatenModell.globalConfigSystem.AnzahlKommastellenBeiMilimeter, dezimalseparator));
            heidenhain.Add("; WERKSTUECK_OBERS_Z= " + ZWerteDesKalibrierringes.ToString("F" + DatenModell.globalConfigSystem.AnzahlKommastellenBeiMilimeter, dezimalseparator));

            // A nonzero ErzeugeDrezahl adds an S word with that value, so 500 gives "S500"; zero
            // omits the S word.
            if (DatenModell.globalConfigHeidenhain.ErzeugeDrezahl != 0)
                heidenhain.Add("TOOL CALL " + Tastsystem + " Z S" + DatenModell.globalConfigHeidenhain.ErzeugeDrezahl.ToString());
            else
                heidenhain.Add("TOOL CALL " + Tastsystem + " Z");
            // Only in "tnc530", this SYSWRITE to ID 210 NR6 with -1 is paired with a write of 0
            // after the last point, so both lines frame the whole point loop.
            if (hhFormat.ToLower() == "tnc530")
            {
                heidenhain.Add("; 3D ROT HANDLING");
                heidenhain.Add("FN 17: SYSWRITE ID 210 NR6 =-1");
            }

            // The 201 cycle runs once before any point. aufrufWerkzeug then emits a second tool
            // call whose DL reads Q1116 as it stands after that cycle.
            aufrufCYC201(heidenhain, tncPfad, hhFormat);
            aufrufWerkzeug(heidenhain, Tastsystem);
            //Benutze Preset
            if (DatenModell.globalConfigHeidenhain.VerwendePreset)
                heidenhain.Add(" ");
            // Together with the checks around it, VerwendePreset adds a blank line, CYCL DEF 247
            // and another blank line. The "~" continues the definition onto the next line, whose
            // Q339 gets PresetNummer, so preset 3 gives "Q339=+3".
            if (DatenModell.globalConfigHeidenhain.VerwendePreset)
                heidenhain.Add("CYCL DEF 247 BEZUGSPUNKT SETZEN ~");
            if (DatenModell.globalConfigHeidenhain.VerwendePreset)
                heidenhain.Add("     Q339=+" + DatenModell.globalConfigHeidenhain.PresetNummer.ToString() + ";BEZUGSPUNKT-NUMMER");
            if (DatenModell.globalConfigHeidenhain.VerwendePreset)
                heidenhain.Add(" ");
            //0 nullen
            if (DatenModell.globalConfigHeidenhain.PpAusgabeAchsenNullstellen)
                heidenhain.Add("PLANE SPATIAL SPA+0 SPB+0 SPC+0 STAY");
            // PpAusgabeAchsenNullstellen, checked just above, emits PLANE SPATIAL with all angles
            // 0 before the points and PLANE RESET STAY after them. PpAusgabePlanResetTurn emits
            // the same PLANE RESET TURN line at both places, and the two settings are independent.
            if (DatenModell.globalConfigHeidenhain.PpAusgabePlanResetTurn)
                heidenhain.Add("PLANE RESET TURN MB MAX FMAX");

            // Emits one block per measuring point in list order. Each block ends by writing that
            // point's results to row countsave and then increasing it.
            foreach (Messpunkt item in data.MesspunktListe)
            {
                // Probe diameter, approach length, safety plane and probe name are reread here, so
                // points may differ in them; only the workpiece Z top stays that of the first
                // point.
                TasterDurchmesser = item.CurrentTaster.Tasterradius_in_mm * 2;
                Anfahrlaenge = item.Anfahrlaenge_mm;
                SicherheitsEbene = item.SicherheitsEbene;
                Tastsystem = item.CurrentTaster.TasterName;
                // The approach point lies Anfahrlaenge along the point's normal from the surface
                // point. For example, surface point (10, 0, -5), normal (1, 0, 0) and length 2
                // give (12, 0, -5).
                double X_Anfahrpunkt = item.X_FlächenPunktRelInMillimeter + item.X_NormVector_Rel * Anfahrlaenge;
                double Y_Anfahrpunkt = item.Y_FlächenPunktRelInMillimeter + item.Y_NormVector_Rel * Anfahrlaenge;
                double Z_Anfahrpunkt = item.Z_FlächenPunktRelInMillimeter + item.Z_NormVector_Rel * Anfahrlaenge;
                // The nominal surface point appears in the point comment and as Q1013 to Q1015,
                // which later fill the XS, YS and ZS columns.
                double X_Messpunkt = item.X_FlächenPunktRelInMillimeter;
                double X_PunktsollVector = item.X_NormVector_Rel;
                double Y_Messpunkt = item.Y_FlächenPunktRelInMillimeter;
                double Y_PunktsollVector = item.Y_NormVector_Rel;
                double Z_Messpunkt = item.Z_FlächenPunktRelInMillimeter;
                double Z_PunktsollVector = item.Z_NormVector_Rel;
                double X_Anfahrpunkt_calc = item.X_FlächenPunktRelInMillimeter;
                double Y_Anfahrpunkt_calc = item.Y_FlächenPunktRelInMillimeter;
                double Z_Anfahrpunkt_calc = item.Z_FlächenPunktRelInMillimeter;
                // These values repeat the approach-point formula above; their X and Y are used for
                // the rapid move at safety height.
                double X_Anfahrpunkt_calc2 = item.X_FlächenPunktRelInMillimeter + (item.X_NormVector_Rel) * Anfahrlaenge;
                double Y_Anfahrpunkt_calc2 = item.Y_FlächenPunktRelInMillimeter + (item.Y_NormVector_Rel) * Anfahrlaenge;
                double Z_Anfahrpunkt_calc2 = item.Z_FlächenPunktRelInMillimeter + (item.Z_NormVector_Rel) * Anfahrlaenge;
                //erlaubte Abweichung setzen
                double SicherheitsEbeneImWerkstueksSystem = SicherheitsEbene + ZWerteDesKalibrierringes;
                // The safety plane computed above is SicherheitsEbene plus the first point's Zmax,
                // so 20 + 5 gives Z 25. It is the Z of the first approach move and of the retract
                // after probing.
                double AnfahrlaengeImWerkstueksSystem = Anfahrlaenge;
                // The approach length as text, used as the ABST value of TCH PROBE 4.3; the
                // point's own tolerance comes from MyTolerance.
                string ToleranzMax = Anfahrlaenge.ToString("F" + DatenModell.globalConfigSystem.AnzahlKommastellenBeiMilimeter, dezimalseparator);
                // Vektor für Cyc//nach oben gerichtet
                double nx = item.X_NormVector_Rel * -1;
                // The probing direction is the negated normal, as for nx just above, so the probe
                // moves from the approach point back toward the surface. Normal (1, 0, 0) gives
                // direction (-1, 0, 0), from x 12 toward x 10.
                double ny = item.Y_NormVector_Rel * -1;
                double nz = item.Z_NormVector_Rel * -1;



                // ux to uz copy the normal. The angle below uses only its XY projection, held in
                // uxKoord and uyKoord with Z forced to 0.
                double ux = item.X_NormVector_Rel;
                double uy = item.Y_NormVector_Rel;
                double uz = item.Z_NormVector_Rel;
                double uxKoord = item.X_NormVector_Rel;
                double uyKoord = item.Y_NormVector_Rel;
                double uzKoord = 0;
                //Winkel bestimmen in dem der Vektor zeigt
                if (uxKoord == 0 & uyKoord == 0)
                {
                    // A normal along Z has no XY projection, and its zero length would make the
                    // Acos below compute 0/0 and return NaN. The projection is replaced by (1, 0,
                    // 0), so such points get angle 0.
                    uzKoord = 0;
                    uxKoord = 1;
                }
                // v is the +X axis, so the expression below is the angle between the XY projection
                // and +X. It is in degrees from 0 to 180, since Acos returns 0 to π.
                double vx = 1;
                double vy = 0;
                double vz = 0;
                // For example, projection (0.6, 0.8) gives Acos(0.6 / 1) = 53.13°, and (-1, 0)
                // gives 180°.
                double winkelImUhrzeigersinn =
                      Math.Acos((uxKoord * vx + uyKoord * vy + uzKoord * vz) /
                      (Math.Sqrt(Math.Pow(uxKoord, 2) + Math.Pow(uyKoord, 2) + Math.Pow(uzKoord, 2)) * Math.Sqrt(Math.Pow(vx, 2) + Math.Pow(vy, 2) + Math.Pow(vz, 2)))) * 180 / Math.PI;
                // For projections with positive Y, the Acos angle stays as it is. For negative Y
                // it becomes 360 minus the angle, which turns the 0 to 180 result into a full 0 to
                // 360 angle counted from +X. For example, (0.6, -0.8) gives 53.13° and then
                // 306.87°.
                if (uxKoord > 0 & uyKoord > 0)
                    winkelImUhrzeigersinn = winkelImUhrzeigersinn - 0;
                if (uxKoord < 0 & uyKoord > 0)
                    winkelImUhrzeigersinn = winkelImUhrzeigersinn - 0;
                // Both negative-Y quadrants take the mirror, so (-0.6, -0.8) gives Acos(-0.6) =
                // 126.87°, then 233.13°.
                if (uxKoord < 0 & uyKoord < 0)
                    winkelImUhrzeigersinn = 360 - winkelImUhrzeigersinn;
                if (uxKoord > 0 & uyKoord < 0)
                    winkelImUhrzeigersinn = 360 - winkelImUhrzeigersinn;

                // Axis cases: (1, 0) stays 0°, (0, 1) stays 90°, (-1, 0) stays 180°, and (0, -1)
                // becomes 360 - 90 = 270°. All eight tests exclude each other, and (0, 0) was
                // replaced above, so exactly one branch applies per point.
                if (uxKoord > 0 & uyKoord == 0)
                    winkelImUhrzeigersinn = winkelImUhrzeigersinn - 0;
                if (uxKoord == 0 & uyKoord > 0)
                    winkelImUhrzeigersinn = winkelImUhrzeigersinn - 0;
                if (uxKoord < 0 & uyKoord == 0)
                    winkelImUhrzeigersinn = winkelImUhrzeigersinn - 0;
                if (uxKoord == 0 & uyKoord < 0)
                    winkelImUhrzeigersinn = 360 - winkelImUhrzeigersinn;
                // Rounded to two decimals before it is written, so 306.8699 becomes 306.87.
                winkelImUhrzeigersinn = Math.Round(winkelImUhrzeigersinn, 2);


                // The point comment numbers points with countsave. It reads NR0 upward in "tnc530"
                // and NR1 upward in "tnc640", matching the table row of the same point.
                heidenhain.Add("; MESSPUNKT NR" + countsave.ToString() + " X" + (X_Messpunkt).ToString("F" + DatenModell.globalConfigSystem.AnzahlKommastellenBeiMilimeter, dezimalseparator) + " Y" + (Y_Messpunkt).ToString("F" + DatenModell.globalConfigSystem.AnzahlKommastellenBeiMilimeter, dezimalseparator) + " Z" + (Z_Messpunkt).ToString("F" + DatenModell.globalConfigSystem.AnzahlKommastellenBeiMilimeter, dezimalseparator));
                // The per-point approach length is repeated here because it may differ from the
                // first point's value in the header.
                heidenhain.Add("; MESSDISTANZ= " + Anfahrlaenge.ToString("F" + DatenModell.globalConfigSystem.AnzahlKommastellenBeiMilimeter, dezimalseparator));
                // Q780 and Q781 hold this point's lower and upper tolerance. They go to the TOL-
                // and TOL columns of the _calc table at the end of the block.
                heidenhain.Add("FN0: Q780=" + item.MyTolerance.ToleranzMin.ToString("F" + DatenModell.globalConfigSystem.AnzahlKommastellenBeiMilimeter, dezimalseparator) + " ; ToleranzMin");
                heidenhain.Add("FN0: Q781=" + item.MyTolerance.ToleranzMax.ToString("F" + DatenModell.globalConfigSystem.AnzahlKommastellenBeiMilimeter, dezimalseparator) + " ; ToleranzMax");
                // Q43 gets Q42 minus the computed angle, so angle 306.87 emits "Q43 = Q42 -
                // 306.87". Q42 must already hold a value on the machine, because no line emitted
                // here assigns it.
                heidenhain.Add("Q43 = Q42 - " + Math.Abs(winkelImUhrzeigersinn).ToString("F" + DatenModell.globalConfigSystem.AnzahlKommastellenBeiMilimeter, dezimalseparator));
                // Ausrichten auf PunktNormale für Rundtischmessung
                heidenhain.Add("CYCL DEF 13.0 ORIENTIERUNG");
                heidenhain.Add("CYCL DEF 13.1 WINKELQ43");
                // The orientation setting is emitted verbatim after the cycle definition, and only
                // when it is not the empty string.
                if (orientierungMitM19oderM20 != "")
                    heidenhain.Add(orientierungMitM19oderM20);
                // Approach in two moves.
                heidenhain.Add("; ANFAHREN");
                // The first move goes at rapid feed to the approach point's X and Y at safety Z,
                // with radius compensation off. The next line descends straight to the full
                // approach point, so the sideways travel stays at safety height.
                heidenhain.Add("L X" + (X_Anfahrpunkt_calc2).ToString("F" + DatenModell.globalConfigSystem.AnzahlKommastellenBeiMilimeter, dezimalseparator) + " Y" + (Y_Anfahrpunkt_calc2).ToString("F" + DatenModell.globalConfigSystem.AnzahlKommastellenBeiMilimeter, dezimalseparator) + " Z" + (SicherheitsEbeneImWerkstueksSystem).ToString("F" + DatenModell.globalConfigSystem.AnzahlKommastellenBeiMilimeter, dezimalseparator) + " R0 FMAX");
                heidenhain.Add("L X" + (X_Anfahrpunkt).ToString("F" + DatenModell.globalConfigSystem.AnzahlKommastellenBeiMilimeter, dezimalseparator) + " Y" + (Y_Anfahrpunkt).ToString("F" + DatenModell.globalConfigSystem.AnzahlKommastellenBeiMilimeter, dezimalseparator) + " Z" + (Z_Anfahrpunkt).ToString("F" + DatenModell.globalConfigSystem.AnzahlKommastellenBeiMilimeter, dezimalseparator) + " FMAX");
                // Cycle parameters for this point.
                heidenhain.Add("; ZYKLUSPARAMETER");
                // Q1110 to Q1112 get the probing direction, later also written to the XV, YV and
                // ZV columns. Q1013 to Q1015 get the nominal surface point.
                heidenhain.Add("FN0: Q1110=" + (nx).ToString("F" + DatenModell.globalConfigSystem.AnzahlKommastellenBeiMilimeter, dezimalseparator) + " ; X-Vektor");
                heidenhain.Add("FN0: Q1111=" + (ny).ToString("F" + DatenModell.globalConfigSystem.AnzahlKommastellenBeiMilimeter, dezimalseparator) + " ; Y-Vektor");
                heidenhain.Add("FN0: Q1112=" + (nz).ToString("F" + DatenModell.globalConfigSystem.AnzahlKommastellenBeiMilimeter, dezimalseparator) + " ; Z-vektor");
                heidenhain.Add("FN0: Q1013=" + (X_Messpunkt).ToString("F" + DatenModell.globalConfigSystem.AnzahlKommastellenBeiMilimeter, dezimalseparator) + " ; X");
                heidenhain.Add("FN0: Q1014=" + (Y_Messpunkt).ToString("F" + DatenModell.globalConfigSystem.AnzahlKommastellenBeiMilimeter, dezimalseparator) + " ; Y");
                heidenhain.Add("FN0: Q1015=" + (Z_Messpunkt).ToString("F" + DatenModell.globalConfigSystem.AnzahlKommastellenBeiMilimeter, dezimalseparator) + " ; Z");
                // The 3D probing block.
                heidenhain.Add("; MESSZYKLUS 3D");
                // Q1013 is saved to Q700 before the probe and copied back after it. This way the
                // XS column written later holds the nominal X set above, even if the probe block
                // changes Q1013.
                heidenhain.Add("FN0: Q700=Q1013 ; Q1013 SICHERN");
                // The probe block names Q1010 in 4.1 and the direction parameters in 4.2. Q1010 to
                // Q1012 are later written to the XI, YI and ZI columns.
                heidenhain.Add("TCH PROBE 4.0 MESSEN 3D");
                heidenhain.Add("TCH PROBE 4.1 Q1010");
                heidenhain.Add("TCH PROBE 4.2 IXQ1110 IYQ1111 IZQ1112");
                // The 4.3 line differs between dialects only in the feed word, FQ40 or FQ1440.
                // Both use the approach length for ABST and MB, so length 2 with three decimals
                // gives "ABST2.000" and "MB2.000".
                if (hhFormat.ToLower() == "tnc530")
                {
                    heidenhain.Add("TCH PROBE 4.3 ABST" + ToleranzMax + " FQ40 MB" + AnfahrlaengeImWerkstueksSystem.ToString("F" + DatenModell.globalConfigSystem.AnzahlKommastellenBeiMilimeter, dezimalseparator) + " BEZUGSSYSTEM:0");
                }
                if (hhFormat.ToLower() == "tnc640")
                {
                    heidenhain.Add("TCH PROBE 4.3 ABST" + ToleranzMax + " FQ1440 MB" + AnfahrlaengeImWerkstueksSystem.ToString("F" + DatenModell.globalConfigSystem.AnzahlKommastellenBeiMilimeter, dezimalseparator) + " BEZUGSSYSTEM:0");
                }
                // This restore must stay between the probe block and the table writes, or XS would
                // record whatever Q1013 holds after probing.
                heidenhain.Add("FN0: Q1013=Q700 ; Q1013 SICHERN");
                heidenhain.Add("; ANFAHREN SICHERHEITSEBENE");
                // Retracts to the safety plane at the point's X and Y before the next point's
                // sideways move.
                heidenhain.Add("L Z" + (SicherheitsEbeneImWerkstueksSystem).ToString("F" + DatenModell.globalConfigSystem.AnzahlKommastellenBeiMilimeter, dezimalseparator) + " R0 FMAX");
                heidenhain.Add("; BERECHNUNG");
                // The calculation cycle runs after the retract and before the table writes, so the
                // TABWRITE lines store the Q parameters as they stand after it.
                aufrufCYC301(heidenhain, tncPfad, hhFormat);
                // The table row is countsave before the increment; the increment moves the next
                // point to the next pre-written row.
                schreibeTabellenAufrufe(PRGName, heidenhain, countsave);
                countsave = countsave + 1;
            }

            //0 nullen
            if (DatenModell.globalConfigHeidenhain.PpAusgabeAchsenNullstellen)
                heidenhain.Add("PLANE RESET STAY");
            // After the last point, the reset lines mirror the ones emitted before the loop, each
            // under the same setting.
            if (DatenModell.globalConfigHeidenhain.PpAusgabePlanResetTurn)
                heidenhain.Add("PLANE RESET TURN MB MAX FMAX");

            if (hhFormat.ToLower() == "tnc530")
            {
                heidenhain.Add("; 3D ROT HANDLING");
                // Restores ID 210 NR6 to 0, closing the pair opened by the -1 written before the
                // first point.
                heidenhain.Add("FN 17: SYSWRITE ID 210 NR6 =0");
            }
            // The automation copies come after all points, so the tables are copied only once
            // every row has been written.
            schreibeAufrufFuerAutomation(PRGName, heidenhain);
            // M30 and END PGM close the program after the optional automation block.
            heidenhain.Add("M30");
            heidenhain.Add("END PGM " + PRGName + " MM");

            string[] heidenhainReNumber;
            // The lines go through ReNumber.reNumber with arguments 0 and 1. The returned array,
            // not the list, is written to filename and replaces any existing file.
            heidenhainReNumber = ReNumber.reNumber(heidenhain.ToArray(), 0, 1);
            File.WriteAllLines(filename, heidenhainReNumber);
        }
        /// <summary>
        /// Only when MessergebnisseSendenFuerAutomation is set, emits lines that copy both result
        /// tables to FileWatcherPfad and then create, copy and delete a trigger file. With the
        /// setting off, nothing is added.
        /// </summary>
        private static void schreibeAufrufFuerAutomation(string PRGName, List<string> heidenhain)
        {
            if (DatenModell.globalConfigHeidenhain.MessergebnisseSendenFuerAutomation)
            {
                heidenhain.Add("; Automation");
                // Declares QS10 to QS12 with the table names and a .png name of the same base,
                // such as "ring.tab", "ring_calc.tab" and "ring.png".
                heidenhain.Add("DECLARE STRING QS10 = \"" + PRGName + ".tab\"");
                heidenhain.Add("DECLARE STRING QS11 = \"" + PRGName + "_calc.tab\"");
                heidenhain.Add("DECLARE STRING QS12 = \"" + PRGName + ".png\"");
                // Each FILECOPY line ends with "~", and the quoted target folder follows on its
                // own line.
                heidenhain.Add("FUNCTION FILECOPY \"" + PRGName + ".tab\" TO ~");
                heidenhain.Add("\"" + DatenModell.globalConfigHeidenhain.FileWatcherPfad + "\"");
                heidenhain.Add("FUNCTION FILECOPY \"" + PRGName + "_calc.tab\" TO ~");
                // This line holds two statements; the second prints the Trigger.a form from the
                // cycle folder into PRGName + "Trigger.a", such as "ringTrigger.a". The trigger is
                // copied only after both tables, so it reaches the watched folder last.
                heidenhain.Add("\"" + DatenModell.globalConfigHeidenhain.FileWatcherPfad + "\""); heidenhain.Add("FN 16:  F-PRINT " + DatenModell.globalConfigHeidenhain.FesterTncOrdnerDerZyklen + "Trigger.a / " + PRGName + "Trigger.a");
                heidenhain.Add("FUNCTION FILECOPY \"" + PRGName + "Trigger.a\" TO ~");
                heidenhain.Add("\"" + DatenModell.globalConfigHeidenhain.FileWatcherPfad + "\"");
                // Deletes the local trigger file after its copy, so only the copy in
                // FileWatcherPfad remains.
                heidenhain.Add("FUNCTION FILEDELETE \"" + PRGName + "Trigger.a\"");
            }
        }
        /// <summary>
        /// Emits the result output for one point. With ErgebnissAusgabeInTabOderText false, it
        /// emits TABWRITE lines into row countsave of both tables; with it true, it emits F-PRINT
        /// lines to a text file and optionally to the screen. The same setting decides in the table
        /// builders whether the tables are written, so TABWRITE lines appear only when their files
        /// exist.
        /// </summary>
        private static void schreibeTabellenAufrufe(string PRGName, List<string> heidenhain, int countsave)
        {
            //TABELLE
            if (!DatenModell.globalConfigHeidenhain.ErgebnissAusgabeInTabOderText)
                heidenhain.Add("FN 26: TABOPEN " + PRGName + ".tab");
            // Each line checks the same setting separately. The quoted names must match the keys
            // written by the table builders: Q1010 to Q1012 fill XI to ZI, Q1013 to Q1015 fill XS
            // to ZS, and Q1016 fills TOL.
            if (!DatenModell.globalConfigHeidenhain.ErgebnissAusgabeInTabOderText)
                heidenhain.Add("FN 27: TABWRITE " + countsave.ToString() + " / \"XI\" = Q1010");
            if (!DatenModell.globalConfigHeidenhain.ErgebnissAusgabeInTabOderText)
                heidenhain.Add("FN 27: TABWRITE " + countsave.ToString() + " / \"YI\" = Q1011");
            if (!DatenModell.globalConfigHeidenhain.ErgebnissAusgabeInTabOderText)
                heidenhain.Add("FN 27: TABWRITE " + countsave.ToString() + " / \"ZI\" = Q1012");
            if (!DatenModell.globalConfigHeidenhain.ErgebnissAusgabeInTabOderText)
                heidenhain.Add("FN 27: TABWRITE " + countsave.ToString() + " / \"XS\" = Q1013");
            if (!DatenModell.globalConfigHeidenhain.ErgebnissAusgabeInTabOderText)
                heidenhain.Add("FN 27: TABWRITE " + countsave.ToString() + " / \"YS\" = Q1014");
            if (!DatenModell.globalConfigHeidenhain.ErgebnissAusgabeInTabOderText)
                heidenhain.Add("FN 27: TABWRITE " + countsave.ToString() + " / \"ZS\" = Q1015");
            if (!DatenModell.globalConfigHeidenhain.ErgebnissAusgabeInTabOderText)
                heidenhain.Add("FN 27: TABWRITE " + countsave.ToString() + " / \"TOL\" = Q1016");
            // The _calc table is opened after the main table's writes, and the TABWRITE lines
            // after each TABOPEN target the table it opened, so this order has to be kept.
            if (!DatenModell.globalConfigHeidenhain.ErgebnissAusgabeInTabOderText)
                heidenhain.Add("; TABELLE_2 SCHREIBEN");
            if (!DatenModell.globalConfigHeidenhain.ErgebnissAusgabeInTabOderText)
                heidenhain.Add("FN 26: TABOPEN " + PRGName + "_calc.tab");
            // XV to ZV receive the probing direction Q1110 to Q1112 set in the point block, XK to
            // ZK receive Q1113 to Q1115, and TR receives Q1116.
            if (!DatenModell.globalConfigHeidenhain.ErgebnissAusgabeInTabOderText)
                heidenhain.Add("FN 27: TABWRITE " + countsave.ToString() + " / \"XV\" = Q1110");
            if (!DatenModell.globalConfigHeidenhain.ErgebnissAusgabeInTabOderText)
                heidenhain.Add("FN 27: TABWRITE " + countsave.ToString() + " / \"YV\" = Q1111");
            if (!DatenModell.globalConfigHeidenhain.ErgebnissAusgabeInTabOderText)
                heidenhain.Add("FN 27: TABWRITE " + countsave.ToString() + " / \"ZV\" = Q1112");
            if (!DatenModell.globalConfigHeidenhain.ErgebnissAusgabeInTabOderText)
                heidenhain.Add("FN 27: TABWRITE " + countsave.ToString() + " / \"XK\" = Q1113");
            if (!DatenModell.globalConfigHeidenhain.ErgebnissAusgabeInTabOderText)
                heidenhain.Add("FN 27: TABWRITE " + countsave.ToString() + " / \"YK\" = Q1114");
            if (!DatenModell.globalConfigHeidenhain.ErgebnissAusgabeInTabOderText)
                heidenhain.Add("FN 27: TABWRITE " + countsave.ToString() + " / \"ZK\" = Q1115");
            if (!DatenModell.globalConfigHeidenhain.ErgebnissAusgabeInTabOderText)
                heidenhain.Add("FN 27: TABWRITE " + countsave.ToString() + " / \"TR\" = Q1116");
            // TOL- and TOL receive Q780 and Q781, the point's tolerance bounds. This TOL is a
            // column of the _calc table, separate from the TOL column of the main table.
            if (!DatenModell.globalConfigHeidenhain.ErgebnissAusgabeInTabOderText)
                heidenhain.Add("FN 27: TABWRITE " + countsave.ToString() + " / \"TOL-\" = Q780");
            if (!DatenModell.globalConfigHeidenhain.ErgebnissAusgabeInTabOderText)
                heidenhain.Add("FN 27: TABWRITE " + countsave.ToString() + " / \"TOL\" = Q781");
            // Text output prints the MESSEN.A form from the cycle folder into PRGName.txt, such as
            // "ring.txt". The screen print needs both settings true, since & on two bools is a
            // plain logical AND.
            if (DatenModell.globalConfigHeidenhain.ErgebnissAusgabeInTabOderText)
                heidenhain.Add("FN 16: F-PRINT " + DatenModell.globalConfigHeidenhain.FesterTncOrdnerDerZyklen + "MESSEN.A / " + PRGName + ".txt");
            if (DatenModell.globalConfigHeidenhain.ErgebnissAusgabeInTabOderText & DatenModell.globalConfigHeidenhain.ErgebnissausgabeAufMaschinenMonitor)
                heidenhain.Add("FN 16: F-PRINT " + DatenModell.globalConfigHeidenhain.FesterTncOrdnerDerZyklen + "MESSEN.A / SCREEN:");

        }
        /// <summary>
        /// Writes one point's results with one TABWRITE per header string. TABHeader is used with
        /// Q1010 in the main table, headerFuerHHAusgabe with Q1110 and TABHeaderBerechnenZusatz
        /// with Q780 in the _calc table, and a closing comment with the point number follows.
        /// </summary>
        private static void erzeugeAlteTabellenaufruf(int countsave, List<string> heidenhain, string PRGName, string TABHeader, string headerFuerHHAusgabe, string TABHeaderBerechnenZusatz)
        {
            heidenhain.Add("; TABELLE SCHREIBEN");
            heidenhain.Add("FN 26: TABOPEN " + PRGName + ".tab");
            // The column name is the whole header string in quotes, including any spaces it
            // contains, such as "XI YI ZI XS YS ZS TOL " with its trailing space.
            heidenhain.Add("FN 27: TABWRITE " + countsave.ToString() + "/ \"" + TABHeader + "\"= Q1010");
            heidenhain.Add("FN 26: TABOPEN " + PRGName + "_calc.tab");
            // Both writes to the _calc table follow its TABOPEN, so they reach that table and not
            // the main one.
            heidenhain.Add("FN 27: TABWRITE " + countsave.ToString() + "/ \"" + headerFuerHHAusgabe + "\"= Q1110");
            heidenhain.Add("FN 27: TABWRITE " + countsave.ToString() + "/ \"" + TABHeaderBerechnenZusatz + "\"= Q780");
            // The closing comment uses the same countsave as the row, so it reads "ENDE PUNKT NR0"
            // for the first point when counting from 0.
            heidenhain.Add("; ENDE PUNKT NR" + countsave.ToString());
        }
        /// <summary>
        /// Emits the call of the 301 calculation cycle. "tnc530" uses CALL PGM with tncPfad; other
        /// dialects use SEL CYCLE plus CYCL CALL with the configured folder, which export also
        /// passes as tncPfad. With zyklenDebug set, the .h program is called instead, and no CYCL
        /// CALL follows for other dialects.
        /// </summary>
        private static void aufrufCYC301(List<string> heidenhain, string tncPfad, string hhFormat)
        {
            if (hhFormat.ToLower() == "tnc530")
            {
                // The debug form quotes the path and the .h name; the normal form below passes the
                // .cyc path without quotes.
                if (zyklenDebug)
                    heidenhain.Add("CALL PGM \"" + tncPfad + "301.h \"; BERECHNUNG");
                if (!zyklenDebug)
                    heidenhain.Add("CALL PGM " + tncPfad + "301.cyc ; BERECHNUNG DER ABWEICHUNG MATRIX");
            }
            else
            {
                // In debug mode, CALL PGM runs the .h program directly, so neither SEL CYCLE nor
                // CYCL CALL is emitted.
                if (zyklenDebug)
                    heidenhain.Add("CALL PGM \"" + DatenModell.globalConfigHeidenhain.FesterTncOrdnerDerZyklen + "301.h\"");
                // SEL CYCLE only selects the cycle, and the CYCL CALL on the next check runs it;
                // both depend on the same switch so they stay paired.
                if (!zyklenDebug)
                    heidenhain.Add("SEL CYCLE \"" + DatenModell.globalConfigHeidenhain.FesterTncOrdnerDerZyklen + "301.cyc\"");
                if (!zyklenDebug)
                    heidenhain.Add("CYCL CALL");
            }
        }
        /// <summary>
        /// Emits the second tool call, whose DL word subtracts Q1116 from the tool length.
        /// WerkzeugNameBeiDoppeltemToolCall decides whether the probe name is repeated; without it
        /// the line has only the axis, with two spaces after TOOL CALL.
        /// </summary>
        private static void aufrufWerkzeug(List<string> heidenhain, string tastsystem)
        {
            if (DatenModell.globalConfigHeidenhain.WerkzeugNameBeiDoppeltemToolCall)
            {
                // As in the first tool call, a nonzero ErzeugeDrezahl adds the S word, so 500
                // gives "S500"; this variant also ends with a program comment.
                if (DatenModell.globalConfigHeidenhain.ErzeugeDrezahl != 0)
                    heidenhain.Add("TOOL CALL " + tastsystem + " Z S" + DatenModell.globalConfigHeidenhain.ErzeugeDrezahl.ToString() + " DL-Q1116 ; MESSTASTER");
                else
                    heidenhain.Add("TOOL CALL " + tastsystem + " Z DL-Q1116");
            }
            else
            {
                // Without the probe name, the speed word still follows the axis when
                // ErzeugeDrezahl is nonzero.
                if (DatenModell.globalConfigHeidenhain.ErzeugeDrezahl != 0)
                    heidenhain.Add("TOOL CALL  Z S" + DatenModell.globalConfigHeidenhain.ErzeugeDrezahl.ToString() + " DL -Q1116");
                else
                    heidenhain.Add("TOOL CALL  Z DL-Q1116");
            }
        }
        /// <summary>
        /// Emits the call of the 201 cycle, once per program before the points. "tnc530" uses CALL
        /// PGM with tncPfad; other dialects use SEL CYCLE with the configured folder followed by
        /// CYCL CALL.
        /// </summary>
        private static void aufrufCYC201(List<string> heidenhain, string tncPfad, string hhFormat)
        {

            // In "tnc530" the path and file name form one unquoted word, such as tncPfad +
            // "201.cyc".
            if (hhFormat.ToLower() == "tnc530")
                heidenhain.Add("CALL PGM " + tncPfad + "201.cyc ; MESSTASTER ");
            else
            {
                // SEL CYCLE quotes the full path. The CYCL CALL on the next line is what runs the
                // selected cycle, so the two lines have to stay together.
                heidenhain.Add(("SEL CYCLE \"" + DatenModell.globalConfigHeidenhain.FesterTncOrdnerDerZyklen + "201.cyc\""));
                heidenhain.Add("CYCL CALL");
            }
        }
        /// <summary>
        /// Builds the two tables in the #STRUCTBEGIN layout used for "tnc530". Each table has a
        /// structure block per column, a header line starting with NR and one row per point
        /// numbered from 0. Both files are written only when ErgebnissAusgabeInTabOderText is
        /// false. TABHeader and TABHeaderBerechnen are appended to rather than reset, and export
        /// passes empty strings. Returns the _calc names XV to TR joined by spaces.
        /// </summary>
        private static string erzeugeTabTnc530(DatenModell.MessProjekt data, string PRGName, string savePath, string TABName, string TABNameBerechnung, ref string TABHeader, ref string TABHeaderBerechnen)
        {
            // headerSollOderWerkstueckSystem gives the returned string "XV YV ZV XK YK ZK TR". The
            // next list adds TOL- and TOL and defines the nine _calc columns.
            List<string> headerSollOderWerkstueckSystem = new List<string> { "XV", "YV", "ZV", "XK", "YK", "ZK", "TR" };
            List<string> headerFuerTNCInputParameterRueckgabe = new List<string>
                {
              "XV", "YV", "ZV", "XK", "YK", "ZK", "TR", "TOL-", "TOL"
                };
            string headerFuerHHAusgabe = string.Join(" ", headerSollOderWerkstueckSystem.ToArray()); ;
            //header erzeugen
            List<string> headerFuerMessergebnisse = new List<string>
                {
                    "XI", "YI", "ZI", "XS", "YS", "ZS","TOL"
                };
            // The German dialog texts are taken by position: headerGermanInHeidenhain[i] labels
            // _calc column i, and columnTextInHeidenhain[i] labels main-table column i. Each text
            // list must be at least as long as its column list, 9 and 7 entries here, or the
            // indexing throws.
            List<string> headerGermanInHeidenhain = new List<string>
                {
                    "ANFAHRVEKTOR IN X", "ANFAHRVEKTOR IN Y", "ANFAHRVEKTOR IN Z", "ABWEICHUNG IN X", "ABWEICHUNG IN Y", "ABWEICHUNG IN Z","TASTER RADIUS",
                     "TOL-","TOL+"
                };
            List<string> columnTextInHeidenhain = new List<string>
                {
                    "IST X", "IST Y", "IST Z", "SOLL X", "SOLL Y", "SOLL Z","ABWEICHUNG VEKTOR"
                };
            //das TAB erzeugen bzw füllen
            List<string> heidenhainTab = new List<string>();
            // The table starts with BEGIN and its own file name and ends with [END]. The column
            // definitions sit between #STRUCTBEGIN and #STRUCTEND.
            heidenhainTab.Add("BEGIN " + PRGName + ".tab");
            heidenhainTab.Add("#STRUCTBEGIN");

            // count indexes the German text list in step with the column being written.
            int count = 0;
            // Each column is numeric, width 10 with 5 decimals, with one dialog line per language;
            // only the German line varies between columns.
            foreach (var spalte in headerFuerMessergebnisse)
            {
                heidenhainTab.Add("NAME = " + spalte);
                heidenhainTab.Add("  TYPE = N");
                heidenhainTab.Add("  WIDTH = 10");
                heidenhainTab.Add("  DEC = 5");
                heidenhainTab.Add("      DIA-ENGLISH = Name ?");
                // The German dialog text for this column comes from the position-matched list
                // above.
                heidenhainTab.Add("      DIA-GERMAN = " + columnTextInHeidenhain[count]);
                heidenhainTab.Add("      DIA-CZECH = Jmeno ?");
                heidenhainTab.Add("      DIA-FRENCH = Nom ?");
                heidenhainTab.Add("      DIA-ITALIAN = Nome ?");
                heidenhainTab.Add("      DIA-SPANISH = ¿ Nombre ?");
                heidenhainTab.Add("      DIA-PORTUGUE = Nome ?");
                heidenhainTab.Add("      DIA-SWEDISH = Namn ?");
                heidenhainTab.Add("      DIA-DANISH = Nimi ?");
                heidenhainTab.Add("      DIA-FINNISH = Nimi ?");
                heidenhainTab.Add("      DIA-DUTCH = Naam ?");
                heidenhainTab.Add("      DIA-POLISH = Nazwa ?");
                heidenhainTab.Add("      DIA-HUNGARIA = Neve ? ");
                // Each name is followed by a space, so TABHeader becomes "XI YI ZI XS YS ZS TOL "
                // for the NR line.
                TABHeader = TABHeader + spalte + " ";
                count = count + 1;
            }
            heidenhainTab.Add("#STRUCTEND");
            // The header line lists NR and then the collected names in the order of their
            // structure blocks.
            heidenhainTab.Add("NR " + TABHeader);

            // count is reset here to number the rows.
            count = 0;
            foreach (var item in data.MesspunktListe)
            {
                // Rows are just the row number, 0 up to the point count minus 1, matching
                // countsave starting at 0 in export; three points give rows 0, 1 and 2.
                heidenhainTab.Add(count.ToString());
                count = count + 1;
            }
            // [END] closes the table after the last row.
            heidenhainTab.Add("[END]");
            // Written to savePath joined with a backslash and TABName, such as "C:\nc\ring.Tab".
            if (!DatenModell.globalConfigHeidenhain.ErgebnissAusgabeInTabOderText)
                File.WriteAllLines(savePath + "\\" + TABName, heidenhainTab.ToArray());

            /////TABELLE MIT DEN TOLERANZBERECHNUNGEN
            List<string> heidenhainTabBerechnen = new List<string>();
            // The _calc table repeats the same structure with the nine columns XV to TR, TOL- and
            // TOL, and the same row numbering from 0.
            heidenhainTabBerechnen.Add("BEGIN " + PRGName + "_calc.tab");
            heidenhainTabBerechnen.Add("#STRUCTBEGIN");

            count = 0;
            // count indexes headerGermanInHeidenhain here, which has exactly as many entries as
            // these columns.
            foreach (var spalte in headerFuerTNCInputParameterRueckgabe)
            {
                heidenhainTabBerechnen.Add("NAME = " + spalte);
                heidenhainTabBerechnen.Add("  TYPE = N");
                heidenhainTabBerechnen.Add("  WIDTH = 10");
                heidenhainTabBerechnen.Add("  DEC = 5");
                heidenhainTabBerechnen.Add("      DIA-ENGLISH = Name ?");
                // The German texts run from the approach vector components to the tolerance
                // bounds, in column order.
                heidenhainTabBerechnen.Add("      DIA-GERMAN = " + headerGermanInHeidenhain[count]);
                heidenhainTabBerechnen.Add("      DIA-CZECH = Jmeno ?");
                heidenhainTabBerechnen.Add("      DIA-FRENCH = Nom ?");
                heidenhainTabBerechnen.Add("      DIA-ITALIAN = Nome ?");
                heidenhainTabBerechnen.Add("      DIA-SPANISH = ¿ Nombre ?");
                heidenhainTabBerechnen.Add("      DIA-PORTUGUE = Nome ?");
                heidenhainTabBerechnen.Add("      DIA-SWEDISH = Namn ?");
                heidenhainTabBerechnen.Add("      DIA-DANISH = Nimi ?");
                heidenhainTabBerechnen.Add("      DIA-FINNISH = Nimi ?");
                heidenhainTabBerechnen.Add("      DIA-DUTCH = Naam ?");
                heidenhainTabBerechnen.Add("      DIA-POLISH = Nazwa ?");
                heidenhainTabBerechnen.Add("      DIA-HUNGARIA = Neve ? ");
                // TABHeaderBerechnen becomes "XV YV ZV XK YK ZK TR TOL- TOL ".
                TABHeaderBerechnen = TABHeaderBerechnen + spalte + " ";
                count = count + 1;
            }
            heidenhainTabBerechnen.Add("#STRUCTEND");
            // The header line of the _calc table lists NR followed by the nine collected names.
            heidenhainTabBerechnen.Add("NR " + TABHeaderBerechnen);

            count = 0;
            foreach (var item in data.MesspunktListe)
            {
                // One numbered row per point, from 0, so TABWRITE row countsave always exists.
                heidenhainTabBerechnen.Add(count.ToString());
                count = count + 1;
            }
            // [END] closes the _calc table after its last row.
            heidenhainTabBerechnen.Add("[END]");
            if (!DatenModell.globalConfigHeidenhain.ErgebnissAusgabeInTabOderText)
                File.WriteAllLines(savePath + "\\" + TABNameBerechnung, heidenhainTabBerechnen.ToArray());
            // Only the XV to TR names are returned, without TOL- and TOL.
            return headerFuerHHAusgabe;
        }
        /// <summary>
        /// Builds the two tables in the TableDescription layout used for "tnc640". Each has a fixed
        /// NR key column, one CfgColumnDescription per data column, a fixed columnText block, a
        /// header padded to fixed widths and one padded row per point numbered from 1. Files are
        /// written only when ErgebnissAusgabeInTabOderText is false. anzalhLeerzeichen arrives by
        /// value and serves only as a local for the row width.
        /// </summary>
        private static void erzeugeTabTnc640_abHeidenhainVersion09(DatenModell.MessProjekt data, string PRGName, string savePath, string TABName, string TABNameBerechnung, ref string TABHeader, ref string TABHeaderBerechnen, int anzalhLeerzeichen)
        {
            // Column keys of the _calc table. They must match the names in the TABWRITE lines of
            // schreibeTabellenAufrufe, where TOL- and TOL receive the tolerance bounds.
            List<string> headerFuerMessergebnisseBerechnung = new List<string>
                {
                    "XV", "YV", "ZV", "XK", "YK", "ZK", "TR", "TOL-","TOL"
                };

            // Column keys of the main table, matching the TABWRITE names XI to ZS and TOL.
            List<string> headerFuerMessergebnisse = new List<string>()
        {
          "XI", "YI", "ZI", "XS", "YS", "ZS","TOL"
        };
            List<string> headerGermanInHeidenhain = new List<string>();
            headerGermanInHeidenhain.Add("ANFAHRVEKTOR IN X");
            headerGermanInHeidenhain.Add("ANFAHRVEKTOR IN Y");
            headerGermanInHeidenhain.Add("ANFAHRVEKTOR IN Z");
            headerGermanInHeidenhain.Add("ABWEICHUNG IN X");
            headerGermanInHeidenhain.Add("ABWEICHUNG IN Y");
            headerGermanInHeidenhain.Add("ABWEICHUNG IN Z");
            headerGermanInHeidenhain.Add("TASTER RADIUS");
            headerGermanInHeidenhain.Add("TOL-");
            headerGermanInHeidenhain.Add("TOL+");

            List<string> columnTextInHeidenhain = new List<string>();
            columnTextInHeidenhain.Add("IST X");
            columnTextInHeidenhain.Add("IST Y");
            columnTextInHeidenhain.Add("IST Z");
            columnTextInHeidenhain.Add("SOLL X");
            columnTextInHeidenhain.Add("SOLL Y");
            columnTextInHeidenhain.Add("SOLL Z");
            columnTextInHeidenhain.Add("ABWEICHUNG VEKTOR");
            //das TAB erzeugen bzw füllen
            List<string> heidenhainTab = new List<string>();
            // BEGIN names the file and the unit MM.
            heidenhainTab.Add("BEGIN " + PRGName + ".tab MM");
            // The first column declared is NR, a read-only unique key holding 0 to 999999999 with
            // initial value 0.
            heidenhainTab.Add("TableDescription (");
            heidenhainTab.Add("  columns:= [");
            heidenhainTab.Add("    CfgColumnDescription (");
            heidenhainTab.Add("      key:=\"NR\",");
            heidenhainTab.Add("      width:=10,");
            heidenhainTab.Add("      unit:=DEC,");
            heidenhainTab.Add("      initial:=\"0\",");
            heidenhainTab.Add("      minimum:=\"0\",");
            heidenhainTab.Add("      maximum:=\"999999999\",");
            heidenhainTab.Add("      unique:=TRUE,");
            heidenhainTab.Add("      readonly:=TRUE");
            // NR always has more columns after it, so its block closes with a comma.
            heidenhainTab.Add("    ),");

            int count = 0;
            // maxIndex is the index of the last column, 6 for seven columns. Columns 0 to 5 close
            // with "),", and column 6 closes with ")", so the list inside "columns:= [" has no
            // comma after its last entry.
            int maxIndex = headerFuerMessergebnisse.Count() - 1;
            foreach (var spalte in headerFuerMessergebnisse)
            {
                // Each data column is a length with width 13, range -99999.99999 to +99999.99999,
                // not unique and not in inches.
                heidenhainTab.Add("    CfgColumnDescription (");
                heidenhainTab.Add("      key:=\"" + spalte + "\",");
                heidenhainTab.Add("      width:=13,");
                heidenhainTab.Add("      unit:=LENGTH,");
                heidenhainTab.Add("      minimum:=\"-99999.99999\",");
                heidenhainTab.Add("      maximum:=\"+99999.99999\",");
                heidenhainTab.Add("      unique:=FALSE,");
                heidenhainTab.Add("      unitIsInch:=FALSE");
                string kommaNachDiePrimaryKeyDefiniertWurde = "    ),";
                string KommaNachDiePrimaryKeyKonfigurationIsteZuEnde = "    )";
                if (count < maxIndex)
                    heidenhainTab.Add(kommaNachDiePrimaryKeyDefiniertWurde);
                else if (count == maxIndex)
                    heidenhainTab.Add(KommaNachDiePrimaryKeyKonfigurationIsteZuEnde);
                // Each name is padded to 13 characters, the declared width, so "XI" becomes "XI"
                // plus 11 spaces and TABHeader reaches 7 × 13 = 91 characters.
                TABHeader = TABHeader + spalte.PadRight(13, ' ');
                count = count + 1;
            }
                        // After the column list come the primary key and a fixed columnText block
                        // with texts per language for keys X, Y, Z, A, C and DOC. The block is the
                        // same for both tables and does not depend on the columns above.
                        heidenhainTab.Add("  ],");
            heidenhainTab.Add("  primaryKey:=\"NR\",");
            heidenhainTab.Add("  columnText:= [");
            heidenhainTab.Add("    \"X de 'Koordinate?'\",");
            heidenhainTab.Add("    \"X en 'Coordinate?'\",");
            heidenhainTab.Add("    \"X cs 'SOURADNICE?'\",");
            heidenhainTab.Add("    \"X fr 'CoordonnÃ©e?'\",");
            heidenhainTab.Add("    \"X da 'KOORDINAT ?'\",");
            heidenhainTab.Add("    \"X es 'Â¿Coordenada?'\",");
            heidenhainTab.Add("    \"X fi 'KOORDINAATIT?'\",");
            heidenhainTab.Add("    \"X hu 'KoordinÃ¡ta?'\",");
            heidenhainTab.Add("    \"X it 'Coordinate?'\",");
            heidenhainTab.Add("    \"X nl 'CoÃ¶rdinaat?'\",");
            heidenhainTab.Add("    \"X pl 'Wspolrzedne?'\",");
            heidenhainTab.Add("    \"X pt 'Coordenada?'\",");
            heidenhainTab.Add("    \"X sv 'KOORDINAT ?'\",");
            heidenhainTab.Add("    \"Y de 'Koordinate?'\",");
            heidenhainTab.Add("    \"Y en 'Coordinate?'\",");
            heidenhainTab.Add("    \"Y cs 'SOURADNICE?'\",");
            heidenhainTab.Add("    \"Y fr 'CoordonnÃ©e?'\",");
            heidenhainTab.Add("    \"Y da 'KOORDINAT ?'\",");
            heidenhainTab.Add("    \"Y es 'Â¿Coordenada?'\",");
            heidenhainTab.Add("    \"Y fi 'KOORDINAATIT?'\",");
            heidenhainTab.Add("    \"Y hu 'KoordinÃ¡ta?'\",");
            heidenhainTab.Add("    \"Y it 'Coordinate?'\",");
            heidenhainTab.Add("    \"Y nl 'CoÃ¶rdinaat?'\",");
            heidenhainTab.Add("    \"Y pl 'Wspolrzedne?'\",");
            heidenhainTab.Add("    \"Y pt 'Coordenada?'\",");
            heidenhainTab.Add("    \"Y sv 'KOORDINAT ?'\",");
            heidenhainTab.Add("    \"Z de 'Koordinate?'\",");
            heidenhainTab.Add("    \"Z en 'Coordinate?'\",");
            heidenhainTab.Add("    \"Z cs 'SOURADNICE?'\",");
            heidenhainTab.Add("    \"Z fr 'CoordonnÃ©e?'\",");
            heidenhainTab.Add("    \"Z da 'KOORDINAT ?'\",");
            heidenhainTab.Add("    \"Z es 'Â¿Coordenada?'\",");
            heidenhainTab.Add("    \"Z fi 'KOORDINAATIT?'\",");
            heidenhainTab.Add("    \"Z hu 'KoordinÃ¡ta?'\",");
            heidenhainTab.Add("    \"Z it 'Coordinate?'\",");
            heidenhainTab.Add("    \"Z nl 'CoÃ¶rdinaat?'\",");
            heidenhainTab.Add("    \"Z pl 'Wspolrzedne?'\",");
            heidenhainTab.Add("    \"Z pt 'Coordenada?'\",");
            heidenhainTab.Add("    \"Z sv 'KOORDINAT ?'\",");
            heidenhainTab.Add("    \"A de 'Koordinate?'\",");
            heidenhainTab.Add("    \"A en 'Coordinate?'\",");
            heidenhainTab.Add("    \"A cs 'SOURADNICE?'\",");
            heidenhainTab.Add("    \"A fr 'CoordonnÃ©e?'\",");
            heidenhainTab.Add("    \"A da 'KOORDINAT ?'\",");
            heidenhainTab.Add("    \"A es 'Â¿Coordenada?'\",");
            heidenhainTab.Add("    \"A fi 'KOORDINAATIT?'\",");
            heidenhainTab.Add("    \"A hu 'KoordinÃ¡ta?'\",");
            heidenhainTab.Add("    \"A it 'Coordinate?'\",");
            heidenhainTab.Add("    \"A nl 'CoÃ¶rdinaat?'\",");
            heidenhainTab.Add("    \"A pl 'Wspolrzedne?'\",");
            heidenhainTab.Add("    \"A pt 'Coordenada?'\",");
            heidenhainTab.Add("    \"A sv 'KOORDINAT ?'\",");
            heidenhainTab.Add("    \"C de 'Koordinate?'\",");
            heidenhainTab.Add("    \"C en 'Coordinate?'\",");
            heidenhainTab.Add("    \"C cs 'SOURADNICE?'\",");
            heidenhainTab.Add("    \"C fr 'CoordonnÃ©e?'\",");
            heidenhainTab.Add("    \"C da 'KOORDINAT ?'\",");
            heidenhainTab.Add("    \"C es 'Â¿Coordenada?'\",");
            heidenhainTab.Add("    \"C fi 'KOORDINAATIT?'\",");
            heidenhainTab.Add("    \"C hu 'KoordinÃ¡ta?'\",");
            heidenhainTab.Add("    \"C it 'Coordinate?'\",");
            heidenhainTab.Add("    \"C nl 'CoÃ¶rdinaat?'\",");
            heidenhainTab.Add("    \"C pl 'Wspolrzedne?'\",");
            heidenhainTab.Add("    \"C pt 'Coordenada?'\",");
            heidenhainTab.Add("    \"C sv 'KOORDINAT ?'\",");
            // The DOC entries carry the remark texts, with German and English differing and the
            // other languages repeating the English one. The last entry has no trailing comma
            // before the closing bracket.
            heidenhainTab.Add("    \"DOC de 'Bemerkung'\",");
            heidenhainTab.Add("    \"DOC en 'Remark'\",");
            heidenhainTab.Add("    \"DOC cs 'Remark'\",");
            heidenhainTab.Add("    \"DOC fr 'Remark'\",");
            heidenhainTab.Add("    \"DOC da 'Remark'\",");
            heidenhainTab.Add("    \"DOC es 'Remark'\",");
            heidenhainTab.Add("    \"DOC fi 'Remark'\",");
            heidenhainTab.Add("    \"DOC hu 'Remark'\",");
            heidenhainTab.Add("    \"DOC it 'Remark'\",");
            heidenhainTab.Add("    \"DOC nl 'Remark'\",");
            heidenhainTab.Add("    \"DOC pl 'Remark'\",");
            heidenhainTab.Add("    \"DOC pt 'Remark'\",");
            heidenhainTab.Add("    \"DOC sv 'Remark'\"");
            // The "]" and ")" close columnText and TableDescription, and the header line follows
            // directly.
            heidenhainTab.Add("  ]");
            heidenhainTab.Add(")");

            // The header pads NR to 10 characters, the width of the NR column, then adds the
            // padded names: 10 + 91 = 101 characters for the main table.
            heidenhainTab.Add("NR".PadRight(10, ' ') + TABHeader);

            // Rows here start at 1, matching countsave starting at 1 in export for this dialect.
            count = 1;
            foreach (var item in data.MesspunktListe)
            {
                // The width is recomputed on each pass but does not change inside the loop; each
                // row is its number padded to the header length, so "1" is followed by 100 spaces.
                anzalhLeerzeichen = ("NR".PadRight(10, ' ') + TABHeader).Length;
                heidenhainTab.Add(count.ToString().PadRight(anzalhLeerzeichen, ' '));
                count = count + 1;
            }
            // [END] closes the main table after its last padded row.
            heidenhainTab.Add("[END]");
            // Written only when table output is chosen, the same condition under which
            // schreibeTabellenAufrufe emits TABWRITE lines.
            if (!DatenModell.globalConfigHeidenhain.ErgebnissAusgabeInTabOderText)
                File.WriteAllLines(savePath + "\\" + TABName, heidenhainTab.ToArray());

            /////TABELLE MIT DEN TOLERANZBERECHNUNGEN
            List<string> heidenhainTabBerechnen = new List<string>();
            // The _calc table repeats the layout with the nine columns above, starting with the
            // same NR key column.
            heidenhainTabBerechnen.Add("BEGIN " + PRGName + "_calc.tab MM");
            heidenhainTabBerechnen.Add("TableDescription (");
            heidenhainTabBerechnen.Add("  columns:= [");
            heidenhainTabBerechnen.Add("    CfgColumnDescription (");
            heidenhainTabBerechnen.Add("      key:=\"NR\",");
            heidenhainTabBerechnen.Add("      width:=10,");
            heidenhainTabBerechnen.Add("      unit:=DEC,");
            heidenhainTabBerechnen.Add("      initial:=\"0\",");
            heidenhainTabBerechnen.Add("      minimum:=\"0\",");
            heidenhainTabBerechnen.Add("      maximum:=\"999999999\",");
            heidenhainTabBerechnen.Add("      unique:=TRUE,");
            heidenhainTabBerechnen.Add("      readonly:=TRUE");
            heidenhainTabBerechnen.Add("    ),");
            // maxIndex becomes 8 for nine columns, so only TOL closes without a comma.
            maxIndex = headerFuerMessergebnisseBerechnung.Count() - 1;
            count = 0;
            foreach (var spalte in headerFuerMessergebnisseBerechnung)
            {
                heidenhainTabBerechnen.Add("    CfgColumnDescription (");
                heidenhainTabBerechnen.Add("      key:=\"" + spalte + "\",");
                heidenhainTabBerechnen.Add("      width:=13,");
                heidenhainTabBerechnen.Add("      unit:=LENGTH,");
                heidenhainTabBerechnen.Add("      minimum:=\"-99999.99999\",");
                heidenhainTabBerechnen.Add("      maximum:=\"+99999.99999\",");
                heidenhainTabBerechnen.Add("      unique:=FALSE,");
                heidenhainTabBerechnen.Add("      unitIsInch:=FALSE");
                // The closing choice follows the same rule as in the main table: a comma after
                // every column but the last.
                string kommaNachDiePrimaryKeyDefiniertWurde = "    ),";
                string KommaNachDiePrimaryKeyKonfigurationIsteZuEnde = "    )";
                if (count < maxIndex)
                {
                    heidenhainTabBerechnen.Add(kommaNachDiePrimaryKeyDefiniertWurde);
                }
                else if (count == maxIndex)
                {
                    heidenhainTabBerechnen.Add(KommaNachDiePrimaryKeyKonfigurationIsteZuEnde);
                }
                // TABHeaderBerechnen grows by 13 characters per name, 9 × 13 = 117, so the header
                // and each row are 10 + 117 = 127 characters.
                TABHeaderBerechnen = TABHeaderBerechnen + spalte.PadRight(13, ' ');
                count = count + 1;
            }
            // The column list, primary key and the same fixed columnText block follow, as in the
            // main table.
            heidenhainTabBerechnen.Add("  ],");
            heidenhainTabBerechnen.Add("  primaryKey:=\"NR\",");
            heidenhainTabBerechnen.Add("  columnText:= [");
            heidenhainTabBerechnen.Add("    \"X de 'Koordinate?'\",");
            heidenhainTabBerechnen.Add("    \"X en 'Coordinate?'\",");
            heidenhainTabBerechnen.Add("    \"X cs 'SOURADNICE?'\",");
            heidenhainTabBerechnen.Add("    \"X fr 'CoordonnÃ©e?'\",");
            heidenhainTabBerechnen.Add("    \"X da 'KOORDINAT ?'\",");
            heidenhainTabBerechnen.Add("    \"X es 'Â¿Coordenada?'\",");
            heidenhainTabBerechnen.Add("    \"X fi 'KOORDINAATIT?'\",");
            heidenhainTabBerechnen.Add("    \"X hu 'KoordinÃ¡ta?'\",");
            heidenhainTabBerechnen.Add("    \"X it 'Coordinate?'\",");
            heidenhainTabBerechnen.Add("    \"X nl 'CoÃ¶rdinaat?'\",");
            heidenhainTabBerechnen.Add("    \"X pl 'Wspolrzedne?'\",");
            heidenhainTabBerechnen.Add("    \"X pt 'Coordenada?'\",");
            heidenhainTabBerechnen.Add("    \"X sv 'KOORDINAT ?'\",");
            heidenhainTabBerechnen.Add("    \"Y de 'Koordinate?'\",");
            heidenhainTabBerechnen.Add("    \"Y en 'Coordinate?'\",");
            heidenhainTabBerechnen.Add("    \"Y cs 'SOURADNICE?'\",");
            heidenhainTabBerechnen.Add("    \"Y fr 'CoordonnÃ©e?'\",");
            heidenhainTabBerechnen.Add("    \"Y da 'KOORDINAT ?'\",");
            heidenhainTabBerechnen.Add("    \"Y es 'Â¿Coordenada?'\",");
            heidenhainTabBerechnen.Add("    \"Y fi 'KOORDINAATIT?'\",");
            heidenhainTabBerechnen.Add("    \"Y hu 'KoordinÃ¡ta?'\",");
            heidenhainTabBerechnen.Add("    \"Y it 'Coordinate?'\",");
            heidenhainTabBerechnen.Add("    \"Y nl 'CoÃ¶rdinaat?'\",");
            heidenhainTabBerechnen.Add("    \"Y pl 'Wspolrzedne?'\",");
            heidenhainTabBerechnen.Add("    \"Y pt 'Coordenada?'\",");
            heidenhainTabBerechnen.Add("    \"Y sv 'KOORDINAT ?'\",");
            heidenhainTabBerechnen.Add("    \"Z de 'Koordinate?'\",");
            heidenhainTabBerechnen.Add("    \"Z en 'Coordinate?'\",");
            heidenhainTabBerechnen.Add("    \"Z cs 'SOURADNICE?'\",");
            heidenhainTabBerechnen.Add("    \"Z fr 'CoordonnÃ©e?'\",");
            heidenhainTabBerechnen.Add("    \"Z da 'KOORDINAT ?'\",");
            heidenhainTabBerechnen.Add("    \"Z es 'Â¿Coordenada?'\",");
            heidenhainTabBerechnen.Add("    \"Z fi 'KOORDINAATIT?'\",");
            heidenhainTabBerechnen.Add("    \"Z hu 'KoordinÃ¡ta?'\",");
            heidenhainTabBerechnen.Add("    \"Z it 'Coordinate?'\",");
            heidenhainTabBerechnen.Add("    \"Z nl 'CoÃ¶rdinaat?'\",");
            heidenhainTabBerechnen.Add("    \"Z pl 'Wspolrzedne?'\",");
            heidenhainTabBerechnen.Add("    \"Z pt 'Coordenada?'\",");
            heidenhainTabBerechnen.Add("    \"Z sv 'KOORDINAT ?'\",");
            heidenhainTabBerechnen.Add("    \"A de 'Koordinate?'\",");
            heidenhainTabBerechnen.Add("    \"A en 'Coordinate?'\",");
            heidenhainTabBerechnen.Add("    \"A cs 'SOURADNICE?'\",");
            heidenhainTabBerechnen.Add("    \"A fr 'CoordonnÃ©e?'\",");
            heidenhainTabBerechnen.Add("    \"A da 'KOORDINAT ?'\",");
            heidenhainTabBerechnen.Add("    \"A es 'Â¿Coordenada?'\",");
            heidenhainTabBerechnen.Add("    \"A fi 'KOORDINAATIT?'\",");
            heidenhainTabBerechnen.Add("    \"A hu 'KoordinÃ¡ta?'\",");
            heidenhainTabBerechnen.Add("    \"A it 'Coordinate?'\",");
            heidenhainTabBerechnen.Add("    \"A nl 'CoÃ¶rdinaat?'\",");
            heidenhainTabBerechnen.Add("    \"A pl 'Wspolrzedne?'\",");
            heidenhainTabBerechnen.Add("    \"A pt 'Coordenada?'\",");
            heidenhainTabBerechnen.Add("    \"A sv 'KOORDINAT ?'\",");
            heidenhainTabBerechnen.Add("    \"C de 'Koordinate?'\",");
            heidenhainTabBerechnen.Add("    \"C en 'Coordinate?'\",");
            heidenhainTabBerechnen.Add("    \"C cs 'SOURADNICE?'\",");
            heidenhainTabBerechnen.Add("    \"C fr 'CoordonnÃ©e?'\",");
            heidenhainTabBerechnen.Add("    \"C da 'KOORDINAT ?'\",");
            heidenhainTabBerechnen.Add("    \"C es 'Â¿Coordenada?'\",");
            heidenhainTabBerechnen.Add("    \"C fi 'KOORDINAATIT?'\",");
            heidenhainTabBerechnen.Add("    \"C hu 'KoordinÃ¡ta?'\",");
            heidenhainTabBerechnen.Add("    \"C it 'Coordinate?'\",");
            heidenhainTabBerechnen.Add("    \"C nl 'CoÃ¶rdinaat?'\",");
            heidenhainTabBerechnen.Add("    \"C pl 'Wspolrzedne?'\",");
            heidenhainTabBerechnen.Add("    \"C pt 'Coordenada?'\",");
            heidenhainTabBerechnen.Add("    \"C sv 'KOORDINAT ?'\",");
            heidenhainTabBerechnen.Add("    \"DOC de 'Bemerkung'\",");
            heidenhainTabBerechnen.Add("    \"DOC en 'Remark'\",");
            heidenhainTabBerechnen.Add("    \"DOC cs 'Remark'\",");
            heidenhainTabBerechnen.Add("    \"DOC fr 'Remark'\",");
            heidenhainTabBerechnen.Add("    \"DOC da 'Remark'\",");
            heidenhainTabBerechnen.Add("    \"DOC es 'Remark'\",");
            heidenhainTabBerechnen.Add("    \"DOC fi 'Remark'\",");
            heidenhainTabBerechnen.Add("    \"DOC hu 'Remark'\",");
            heidenhainTabBerechnen.Add("    \"DOC it 'Remark'\",");
            heidenhainTabBerechnen.Add("    \"DOC nl 'Remark'\",");
            heidenhainTabBerechnen.Add("    \"DOC pl 'Remark'\",");
            heidenhainTabBerechnen.Add("    \"DOC pt 'Remark'\",");
            heidenhainTabBerechnen.Add("    \"DOC sv 'Remark'\"");
            heidenhainTabBerechnen.Add("  ]");
            heidenhainTabBerechnen.Add(")");
            // The header line of the _calc table: NR padded to 10, then the nine padded names.
            heidenhainTabBerechnen.Add("NR".PadRight(10, ' ') + TABHeaderBerechnen);
            // _calc rows also start at 1, so both tables hold the same row numbers for the same
            // point.
            count = 1;
            foreach (var item in data.MesspunktListe)
            {
                // Each row is its number padded to 127 characters, so "1" is followed by 126
                // spaces.
                anzalhLeerzeichen = ("NR".PadRight(10, ' ') + TABHeaderBerechnen).Length;
                heidenhainTabBerechnen.Add(count.ToString().PadRight(anzalhLeerzeichen, ' '));
                count = count + 1;
            }
            // [END] closes the _calc table.
            heidenhainTabBerechnen.Add("[END]");
            // Written under the same condition as the main table, replacing any existing file at
            // savePath joined with TABNameBerechnung.
            if (!DatenModell.globalConfigHeidenhain.ErgebnissAusgabeInTabOderText)
                File.WriteAllLines(savePath + "\\" + TABNameBerechnung, heidenhainTabBerechnen.ToArray());
        }

        /// <summary>
        /// Builds the same two TableDescription tables as erzeugeTabTnc640_abHeidenhainVersion09
        /// and differs only in header and row width. Each name gets eight trailing spaces instead
        /// of padding to 13, and the NR part is "NR " with two or three spaces added at the end.
        /// Rows are numbered from 1, and the files are written under the same condition.
        /// </summary>
        private static void erzeugeTabTnc640_bisHeidenhainVersion08(DatenModell.MessProjekt data, string PRGName, string savePath, string TABName, string TABNameBerechnung, ref string TABHeader, ref string TABHeaderBerechnen, int anzalhLeerzeichen)
        {
            List<string> headerFuerMessergebnisseBerechnung = new List<string>
                {
                    "XV", "YV", "ZV", "XK", "YK", "ZK", "TR", "TOL-","TOL"
                };

            List<string> headerFuerMessergebnisse = new List<string>()
        {
          "XI", "YI", "ZI", "XS", "YS", "ZS","TOL"
        };
            List<string> headerGermanInHeidenhain = new List<string>();
            headerGermanInHeidenhain.Add("ANFAHRVEKTOR IN X");
            headerGermanInHeidenhain.Add("ANFAHRVEKTOR IN Y");
            headerGermanInHeidenhain.Add("ANFAHRVEKTOR IN Z");
            headerGermanInHeidenhain.Add("ABWEICHUNG IN X");
            headerGermanInHeidenhain.Add("ABWEICHUNG IN Y");
            headerGermanInHeidenhain.Add("ABWEICHUNG IN Z");
            headerGermanInHeidenhain.Add("TASTER RADIUS");
            headerGermanInHeidenhain.Add("TOL-");
            headerGermanInHeidenhain.Add("TOL+");

            List<string> columnTextInHeidenhain = new List<string>();
            columnTextInHeidenhain.Add("IST X");
            columnTextInHeidenhain.Add("IST Y");
            columnTextInHeidenhain.Add("IST Z");
            columnTextInHeidenhain.Add("SOLL X");
            columnTextInHeidenhain.Add("SOLL Y");
            columnTextInHeidenhain.Add("SOLL Z");
            columnTextInHeidenhain.Add("ABWEICHUNG VEKTOR");
            //das TAB erzeugen bzw füllen
            List<string> heidenhainTab = new List<string>();
            // The file starts with BEGIN, the file name and unit MM, then the same read-only NR
            // key column as in the other builder.
            heidenhainTab.Add("BEGIN " + PRGName + ".tab MM");
            heidenhainTab.Add("TableDescription (");
            heidenhainTab.Add("  columns:= [");
            heidenhainTab.Add("    CfgColumnDescription (");
            heidenhainTab.Add("      key:=\"NR\",");
            heidenhainTab.Add("      width:=10,");
            heidenhainTab.Add("      unit:=DEC,");
            heidenhainTab.Add("      initial:=\"0\",");
            heidenhainTab.Add("      minimum:=\"0\",");
            heidenhainTab.Add("      maximum:=\"999999999\",");
            heidenhainTab.Add("      unique:=TRUE,");
            heidenhainTab.Add("      readonly:=TRUE");
            heidenhainTab.Add("    ),");

            int count = 0;
            // maxIndex is 6 for seven columns, so only TOL closes with ")" and the others with
            // "),".
            int maxIndex = headerFuerMessergebnisse.Count() - 1;
            foreach (var spalte in headerFuerMessergebnisse)
            {
                // The column blocks match those of the other builder: width 13, LENGTH unit and
                // range ±99999.99999.
                heidenhainTab.Add("    CfgColumnDescription (");
                heidenhainTab.Add("      key:=\"" + spalte + "\",");
                heidenhainTab.Add("      width:=13,");
                heidenhainTab.Add("      unit:=LENGTH,");
                heidenhainTab.Add("      minimum:=\"-99999.99999\",");
                heidenhainTab.Add("      maximum:=\"+99999.99999\",");
                heidenhainTab.Add("      unique:=FALSE,");
                heidenhainTab.Add("      unitIsInch:=FALSE");
                string kommaNachDiePrimaryKeyDefiniertWurde = "    ),";
                string KommaNachDiePrimaryKeyKonfigurationIsteZuEnde = "    )";
                if (count < maxIndex)
                    heidenhainTab.Add(kommaNachDiePrimaryKeyDefiniertWurde);
                else if (count == maxIndex)
                    heidenhainTab.Add(KommaNachDiePrimaryKeyKonfigurationIsteZuEnde);
                // Each name is followed by eight spaces whatever its length, so "XI" takes 10
                // characters and "TOL" 11. The seven names give 6 × 10 + 11 = 71 characters.
                TABHeader = TABHeader + spalte + "        ";
                count = count + 1;
            }
            // The primary key and the same fixed columnText block follow the column list.
            heidenhainTab.Add("  ],");
            heidenhainTab.Add("  primaryKey:=\"NR\",");
            heidenhainTab.Add("  columnText:= [");
            heidenhainTab.Add("    \"X de 'Koordinate?'\",");
            heidenhainTab.Add("    \"X en 'Coordinate?'\",");
            heidenhainTab.Add("    \"X cs 'SOURADNICE?'\",");
            heidenhainTab.Add("    \"X fr 'CoordonnÃ©e?'\",");
            heidenhainTab.Add("    \"X da 'KOORDINAT ?'\",");
            heidenhainTab.Add("    \"X es 'Â¿Coordenada?'\",");
            heidenhainTab.Add("    \"X fi 'KOORDINAATIT?'\",");
            heidenhainTab.Add("    \"X hu 'KoordinÃ¡ta?'\",");
            heidenhainTab.Add("    \"X it 'Coordinate?'\",");
            heidenhainTab.Add("    \"X nl 'CoÃ¶rdinaat?'\",");
            heidenhainTab.Add("    \"X pl 'Wspolrzedne?'\",");
            heidenhainTab.Add("    \"X pt 'Coordenada?'\",");
            heidenhainTab.Add("    \"X sv 'KOORDINAT ?'\",");
            heidenhainTab.Add("    \"Y de 'Koordinate?'\",");
            heidenhainTab.Add("    \"Y en 'Coordinate?'\",");
            heidenhainTab.Add("    \"Y cs 'SOURADNICE?'\",");
            heidenhainTab.Add("    \"Y fr 'CoordonnÃ©e?'\",");
            heidenhainTab.Add("    \"Y da 'KOORDINAT ?'\",");
            heidenhainTab.Add("    \"Y es 'Â¿Coordenada?'\",");
            heidenhainTab.Add("    \"Y fi 'KOORDINAATIT?'\",");
            heidenhainTab.Add("    \"Y hu 'KoordinÃ¡ta?'\",");
            heidenhainTab.Add("    \"Y it 'Coordinate?'\",");
            heidenhainTab.Add("    \"Y nl 'CoÃ¶rdinaat?'\",");
            heidenhainTab.Add("    \"Y pl 'Wspolrzedne?'\",");
            heidenhainTab.Add("    \"Y pt 'Coordenada?'\",");
            heidenhainTab.Add("    \"Y sv 'KOORDINAT ?'\",");
            heidenhainTab.Add("    \"Z de 'Koordinate?'\",");
            heidenhainTab.Add("    \"Z en 'Coordinate?'\",");
            heidenhainTab.Add("    \"Z cs 'SOURADNICE?'\",");
            heidenhainTab.Add("    \"Z fr 'CoordonnÃ©e?'\",");
            heidenhainTab.Add("    \"Z da 'KOORDINAT ?'\",");
            heidenhainTab.Add("    \"Z es 'Â¿Coordenada?'\",");
            heidenhainTab.Add("    \"Z fi 'KOORDINAATIT?'\",");
            heidenhainTab.Add("    \"Z hu 'KoordinÃ¡ta?'\",");
            heidenhainTab.Add("    \"Z it 'Coordinate?'\",");
            heidenhainTab.Add("    \"Z nl 'CoÃ¶rdinaat?'\",");
            heidenhainTab.Add("    \"Z pl 'Wspolrzedne?'\",");
            heidenhainTab.Add("    \"Z pt 'Coordenada?'\",");
            heidenhainTab.Add("    \"Z sv 'KOORDINAT ?'\",");
            heidenhainTab.Add("    \"A de 'Koordinate?'\",");
            heidenhainTab.Add("    \"A en 'Coordinate?'\",");
            heidenhainTab.Add("    \"A cs 'SOURADNICE?'\",");
            heidenhainTab.Add("    \"A fr 'CoordonnÃ©e?'\",");
            heidenhainTab.Add("    \"A da 'KOORDINAT ?'\",");
            heidenhainTab.Add("    \"A es 'Â¿Coordenada?'\",");
            heidenhainTab.Add("    \"A fi 'KOORDINAATIT?'\",");
            heidenhainTab.Add("    \"A hu 'KoordinÃ¡ta?'\",");
            heidenhainTab.Add("    \"A it 'Coordinate?'\",");
            heidenhainTab.Add("    \"A nl 'CoÃ¶rdinaat?'\",");
            heidenhainTab.Add("    \"A pl 'Wspolrzedne?'\",");
            heidenhainTab.Add("    \"A pt 'Coordenada?'\",");
            heidenhainTab.Add("    \"A sv 'KOORDINAT ?'\",");
            heidenhainTab.Add("    \"C de 'Koordinate?'\",");
            heidenhainTab.Add("    \"C en 'Coordinate?'\",");
            heidenhainTab.Add("    \"C cs 'SOURADNICE?'\",");
            heidenhainTab.Add("    \"C fr 'CoordonnÃ©e?'\",");
            heidenhainTab.Add("    \"C da 'KOORDINAT ?'\",");
            heidenhainTab.Add("    \"C es 'Â¿Coordenada?'\",");
            heidenhainTab.Add("    \"C fi 'KOORDINAATIT?'\",");
            heidenhainTab.Add("    \"C hu 'KoordinÃ¡ta?'\",");
            heidenhainTab.Add("    \"C it 'Coordinate?'\",");
            heidenhainTab.Add("    \"C nl 'CoÃ¶rdinaat?'\",");
            heidenhainTab.Add("    \"C pl 'Wspolrzedne?'\",");
            heidenhainTab.Add("    \"C pt 'Coordenada?'\",");
            heidenhainTab.Add("    \"C sv 'KOORDINAT ?'\",");
            heidenhainTab.Add("    \"DOC de 'Bemerkung'\",");
            heidenhainTab.Add("    \"DOC en 'Remark'\",");
            heidenhainTab.Add("    \"DOC cs 'Remark'\",");
            heidenhainTab.Add("    \"DOC fr 'Remark'\",");
            heidenhainTab.Add("    \"DOC da 'Remark'\",");
            heidenhainTab.Add("    \"DOC es 'Remark'\",");
            heidenhainTab.Add("    \"DOC fi 'Remark'\",");
            heidenhainTab.Add("    \"DOC hu 'Remark'\",");
            heidenhainTab.Add("    \"DOC it 'Remark'\",");
            heidenhainTab.Add("    \"DOC nl 'Remark'\",");
            heidenhainTab.Add("    \"DOC pl 'Remark'\",");
            heidenhainTab.Add("    \"DOC pt 'Remark'\",");
            heidenhainTab.Add("    \"DOC sv 'Remark'\"");
            heidenhainTab.Add("  ]");
            heidenhainTab.Add(")");

            // The header is "NR " plus 71 characters plus two spaces, 76 characters in all; each
            // row below is padded to that length.
            heidenhainTab.Add("NR " + TABHeader + "  ");

            count = 1;
            // Rows start at 1, matching countsave in export for this layout.
            foreach (var item in data.MesspunktListe)
            {
                // The row width matches the header line, so "1" is followed by 75 spaces.
                anzalhLeerzeichen = ("NR " + TABHeader + "  ").Length;
                heidenhainTab.Add(count.ToString().PadRight(anzalhLeerzeichen, ' '));
                count = count + 1;
            }
            heidenhainTab.Add("[END]");
            // Written only when table output is chosen, to savePath joined with TABName.
            if (!DatenModell.globalConfigHeidenhain.ErgebnissAusgabeInTabOderText)
                File.WriteAllLines(savePath + "\\" + TABName, heidenhainTab.ToArray());

            /////TABELLE MIT DEN TOLERANZBERECHNUNGEN
            List<string> heidenhainTabBerechnen = new List<string>();
            // The _calc table uses the same layout with the nine _calc columns.
            heidenhainTabBerechnen.Add("BEGIN " + PRGName + "_calc.tab MM");
            heidenhainTabBerechnen.Add("TableDescription (");
            heidenhainTabBerechnen.Add("  columns:= [");
            heidenhainTabBerechnen.Add("    CfgColumnDescription (");
            heidenhainTabBerechnen.Add("      key:=\"NR\",");
            heidenhainTabBerechnen.Add("      width:=10,");
            heidenhainTabBerechnen.Add("      unit:=DEC,");
            heidenhainTabBerechnen.Add("      initial:=\"0\",");
            heidenhainTabBerechnen.Add("      minimum:=\"0\",");
            heidenhainTabBerechnen.Add("      maximum:=\"999999999\",");
            heidenhainTabBerechnen.Add("      unique:=TRUE,");
            heidenhainTabBerechnen.Add("      readonly:=TRUE");
            heidenhainTabBerechnen.Add("    ),");
            // maxIndex is 8 for nine columns, so only the TOL column closes without a comma.
            maxIndex = headerFuerMessergebnisseBerechnung.Count() - 1;
            count = 0;
            foreach (var spalte in headerFuerMessergebnisseBerechnung)
            {
                heidenhainTabBerechnen.Add("    CfgColumnDescription (");
                heidenhainTabBerechnen.Add("      key:=\"" + spalte + "\",");
                heidenhainTabBerechnen.Add("      width:=13,");
                heidenhainTabBerechnen.Add("      unit:=LENGTH,");
                heidenhainTabBerechnen.Add("      minimum:=\"-99999.99999\",");
                heidenhainTabBerechnen.Add("      maximum:=\"+99999.99999\",");
                heidenhainTabBerechnen.Add("      unique:=FALSE,");
                heidenhainTabBerechnen.Add("      unitIsInch:=FALSE");
                string kommaNachDiePrimaryKeyDefiniertWurde = "    ),";
                string KommaNachDiePrimaryKeyKonfigurationIsteZuEnde = "    )";
                if (count < maxIndex)
                {
                    heidenhainTabBerechnen.Add(kommaNachDiePrimaryKeyDefiniertWurde);
                }
                else if (count == maxIndex)
                {
                    heidenhainTabBerechnen.Add(KommaNachDiePrimaryKeyKonfigurationIsteZuEnde);
                }
                // With eight spaces after each name, XV to TR take 10 characters each, TOL- takes
                // 12 and TOL 11, so TABHeaderBerechnen is 70 + 12 + 11 = 93 characters.
                TABHeaderBerechnen = TABHeaderBerechnen + spalte + "        ";
                count = count + 1;
            }
            heidenhainTabBerechnen.Add("  ],");
            heidenhainTabBerechnen.Add("  primaryKey:=\"NR\",");
            heidenhainTabBerechnen.Add("  columnText:= [");
            heidenhainTabBerechnen.Add("    \"X de 'Koordinate?'\",");
            heidenhainTabBerechnen.Add("    \"X en 'Coordinate?'\",");
            heidenhainTabBerechnen.Add("    \"X cs 'SOURADNICE?'\",");
            heidenhainTabBerechnen.Add("    \"X fr 'CoordonnÃ©e?'\",");
            heidenhainTabBerechnen.Add("    \"X da 'KOORDINAT ?'\",");
            heidenhainTabBerechnen.Add("    \"X es 'Â¿Coordenada?'\",");
            heidenhainTabBerechnen.Add("    \"X fi 'KOORDINAATIT?'\",");
            heidenhainTabBerechnen.Add("    \"X hu 'KoordinÃ¡ta?'\",");
            heidenhainTabBerechnen.Add("    \"X it 'Coordinate?'\",");
            heidenhainTabBerechnen.Add("    \"X nl 'CoÃ¶rdinaat?'\",");
            heidenhainTabBerechnen.Add("    \"X pl 'Wspolrzedne?'\",");
            heidenhainTabBerechnen.Add("    \"X pt 'Coordenada?'\",");
            heidenhainTabBerechnen.Add("    \"X sv 'KOORDINAT ?'\",");
            heidenhainTabBerechnen.Add("    \"Y de 'Koordinate?'\",");
            heidenhainTabBerechnen.Add("    \"Y en 'Coordinate?'\",");
            heidenhainTabBerechnen.Add("    \"Y cs 'SOURADNICE?'\",");
            heidenhainTabBerechnen.Add("    \"Y fr 'CoordonnÃ©e?'\",");
            heidenhainTabBerechnen.Add("    \"Y da 'KOORDINAT ?'\",");
            heidenhainTabBerechnen.Add("    \"Y es 'Â¿Coordenada?'\",");
            heidenhainTabBerechnen.Add("    \"Y fi 'KOORDINAATIT?'\",");
            heidenhainTabBerechnen.Add("    \"Y hu 'KoordinÃ¡ta?'\",");
            heidenhainTabBerechnen.Add("    \"Y it 'Coordinate?'\",");
            heidenhainTabBerechnen.Add("    \"Y nl 'CoÃ¶rdinaat?'\",");
            heidenhainTabBerechnen.Add("    \"Y pl 'Wspolrzedne?'\",");
            heidenhainTabBerechnen.Add("    \"Y pt 'Coordenada?'\",");
            heidenhainTabBerechnen.Add("    \"Y sv 'KOORDINAT ?'\",");
            heidenhainTabBerechnen.Add("    \"Z de 'Koordinate?'\",");
            heidenhainTabBerechnen.Add("    \"Z en 'Coordinate?'\",");
            heidenhainTabBerechnen.Add("    \"Z cs 'SOURADNICE?'\",");
            heidenhainTabBerechnen.Add("    \"Z fr 'CoordonnÃ©e?'\",");
            heidenhainTabBerechnen.Add("    \"Z da 'KOORDINAT ?'\",");
            heidenhainTabBerechnen.Add("    \"Z es 'Â¿Coordenada?'\",");
            heidenhainTabBerechnen.Add("    \"Z fi 'KOORDINAATIT?'\",");
            heidenhainTabBerechnen.Add("    \"Z hu 'KoordinÃ¡ta?'\",");
            heidenhainTabBerechnen.Add("    \"Z it 'Coordinate?'\",");
            heidenhainTabBerechnen.Add("    \"Z nl 'CoÃ¶rdinaat?'\",");
            heidenhainTabBerechnen.Add("    \"Z pl 'Wspolrzedne?'\",");
            heidenhainTabBerechnen.Add("    \"Z pt 'Coordenada?'\",");
            heidenhainTabBerechnen.Add("    \"Z sv 'KOORDINAT ?'\",");
            heidenhainTabBerechnen.Add("    \"A de 'Koordinate?'\",");
            heidenhainTabBerechnen.Add("    \"A en 'Coordinate?'\",");
            heidenhainTabBerechnen.Add("    \"A cs 'SOURADNICE?'\",");
            heidenhainTabBerechnen.Add("    \"A fr 'CoordonnÃ©e?'\",");
            heidenhainTabBerechnen.Add("    \"A da 'KOORDINAT ?'\",");
            heidenhainTabBerechnen.Add("    \"A es 'Â¿Coordenada?'\",");
            heidenhainTabBerechnen.Add("    \"A fi 'KOORDINAATIT?'\",");
            heidenhainTabBerechnen.Add("    \"A hu 'KoordinÃ¡ta?'\",");
            heidenhainTabBerechnen.Add("    \"A it 'Coordinate?'\",");
            heidenhainTabBerechnen.Add("    \"A nl 'CoÃ¶rdinaat?'\",");
            heidenhainTabBerechnen.Add("    \"A pl 'Wspolrzedne?'\",");
            heidenhainTabBerechnen.Add("    \"A pt 'Coordenada?'\",");
            heidenhainTabBerechnen.Add("    \"A sv 'KOORDINAT ?'\",");
            heidenhainTabBerechnen.Add("    \"C de 'Koordinate?'\",");
            heidenhainTabBerechnen.Add("    \"C en 'Coordinate?'\",");
            heidenhainTabBerechnen.Add("    \"C cs 'SOURADNICE?'\",");
            heidenhainTabBerechnen.Add("    \"C fr 'CoordonnÃ©e?'\",");
            heidenhainTabBerechnen.Add("    \"C da 'KOORDINAT ?'\",");
            heidenhainTabBerechnen.Add("    \"C es 'Â¿Coordenada?'\",");
            heidenhainTabBerechnen.Add("    \"C fi 'KOORDINAATIT?'\",");
            heidenhainTabBerechnen.Add("    \"C hu 'KoordinÃ¡ta?'\",");
            heidenhainTabBerechnen.Add("    \"C it 'Coordinate?'\",");
            heidenhainTabBerechnen.Add("    \"C nl 'CoÃ¶rdinaat?'\",");
            heidenhainTabBerechnen.Add("    \"C pl 'Wspolrzedne?'\",");
            heidenhainTabBerechnen.Add("    \"C pt 'Coordenada?'\",");
            heidenhainTabBerechnen.Add("    \"C sv 'KOORDINAT ?'\",");
            heidenhainTabBerechnen.Add("    \"DOC de 'Bemerkung'\",");
            heidenhainTabBerechnen.Add("    \"DOC en 'Remark'\",");
            heidenhainTabBerechnen.Add("    \"DOC cs 'Remark'\",");
            heidenhainTabBerechnen.Add("    \"DOC fr 'Remark'\",");
            heidenhainTabBerechnen.Add("    \"DOC da 'Remark'\",");
            heidenhainTabBerechnen.Add("    \"DOC es 'Remark'\",");
            heidenhainTabBerechnen.Add("    \"DOC fi 'Remark'\",");
            heidenhainTabBerechnen.Add("    \"DOC hu 'Remark'\",");
            heidenhainTabBerechnen.Add("    \"DOC it 'Remark'\",");
            heidenhainTabBerechnen.Add("    \"DOC nl 'Remark'\",");
            heidenhainTabBerechnen.Add("    \"DOC pl 'Remark'\",");
            heidenhainTabBerechnen.Add("    \"DOC pt 'Remark'\",");
            heidenhainTabBerechnen.Add("    \"DOC sv 'Remark'\"");
            heidenhainTabBerechnen.Add("  ]");
            heidenhainTabBerechnen.Add(")");
            // The _calc header is "NR " plus 93 characters plus three spaces, 99 in all.
            heidenhainTabBerechnen.Add("NR " + TABHeaderBerechnen + "   ");
            count = 1;
            foreach (var item in data.MesspunktListe)
            {
                // Each row is its number padded to 99 characters, numbered 1 to the point count.
                anzalhLeerzeichen = ("NR " + TABHeaderBerechnen + "   ").Length;
                heidenhainTabBerechnen.Add(count.ToString().PadRight(anzalhLeerzeichen, ' '));
                count = count + 1;
            }
            // [END] closes the _calc table.
            heidenhainTabBerechnen.Add("[END]");
            // Written only when table output is chosen, replacing any existing file at savePath
            // joined with TABNameBerechnung.
            if (!DatenModell.globalConfigHeidenhain.ErgebnissAusgabeInTabOderText)
                File.WriteAllLines(savePath + "\\" + TABNameBerechnung, heidenhainTabBerechnen.ToArray());
        }
    }
}
