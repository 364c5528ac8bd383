/*
 * Writes a Heidenhain NC program that first probes a calibration sphere and then the project's
 * measuring points, together with the .Tab files that this program fills at run time. export is
 * reached through exportTNC530 or exportTNC640. It first writes the sphere table via createTab,
 * then the project's two result tables in either the #STRUCTBEGIN layout or the TableDescription
 * layout, and only then builds the program text in one list. Two loops over MesspunktListe emit,
 * for each point, an orientation, two approach moves, a 3D probe, a cycle call and table-writing
 * lines. The helper methods append to that same list. TABWRITE row numbers come from a counter
 * that starts at 0 for "tnc530" and at 1 for "tnc640", the same numbers the table writers put into
 * the files.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using DatenModell;
using System.IO;

namespace MessenPP.Heidenhain
{
    /// <summary>
    /// Static helper with no instance state apart from the debug switch; every method takes the
    /// project and the lists it appends to as parameters.
    /// </summary>
    static class HeidenHainKalibrierenMitKugel
    {
        /// <summary>
        /// Chooses the file suffix for the called cycles. When false, the 351 and 401 calls use
        /// ".cyc" files and, for "tnc640", SEL CYCLE plus CYCL CALL. When true, they use ".h" files
        /// through CALL PGM. Nothing in this class assigns it.
        /// </summary>
        private static bool zyklenDebug = false;

        /// <summary>
        /// Entry point for the older control format. The "tnc530" string selects the #STRUCTBEGIN
        /// table layout, zero-based table rows and CALL PGM cycle calls inside export and its
        /// helpers.
        /// </summary>
        internal static void exportTNC530(string filename, DatenModell.MessProjekt data)
        {
            export(filename, data, "tnc530");
        }

        /// <summary>
        /// Entry point for the newer control format. The "tnc640" string selects the
        /// TableDescription table layout, rows numbered from 1 and SEL CYCLE / CYCL CALL cycle
        /// calls.
        /// </summary>
        internal static void exportTNC640(string filename, DatenModell.MessProjekt data)
        {
            export(filename, data, "tnc640");
        }

        /// <summary>
        /// Writes every table first and the program last, so the .Tab files exist before the
        /// program that opens them. hhFormat is lower-cased at each comparison, so "TNC640" behaves
        /// like "tnc640". A value that is neither format writes no result tables. createTab,
        /// aufrufZyklus201 and the 401 call then take their non-"tnc530" branches, and the row
        /// counter starts at 0.
        /// </summary>
        private static void export(string filename, DatenModell.MessProjekt data, string hhFormat)
        {
            // Forces "." as decimal separator for every number printed with this provider,
            // whatever the machine culture. With three decimals, 12.5 becomes "12.500" and never
            // "12,500".
            System.Globalization.NumberFormatInfo provider = new System.Globalization.NumberFormatInfo();
            provider.NumberDecimalSeparator = ".";

            // All names derive from the target file. For "K1.h", PRGName and TabellenName are
            // "K1", TABName is "K1.Tab" and TABNameBerechnung is "K1_calc.Tab", all in the same
            // folder as the program.
            string PRGName = Path.GetFileNameWithoutExtension(filename);
            string savePath = Path.GetDirectoryName(filename);
            string TABName = Path.GetFileNameWithoutExtension(filename) + ".Tab";
            string TABNameBerechnung = Path.GetFileNameWithoutExtension(filename) + "_calc.Tab";
            
            List<string> TABEintraegeKalibrieren = new List<string>() { "XV", "YV", "ZV", "XK", "YK", "ZK", "TR"};
            List<string> TABEintraegeBerechnung = new List<string>() { "XV", "YV", "ZV", "XK", "YK", "ZK", "TR", "TOL-", "TOL" };
            string TABHeaderKalibrieren = string.Join(" ", TABEintraegeKalibrieren.ToArray());
            // Column lists and their German dialog texts are paired by position in the table
            // writers. The seven "Messen" columns go with the seven texts at
            // TABEintraegeBerechnungTabellenText. The nine "Berechnung" columns go with the nine
            // texts at TABEintraegeKalibrierenTabellenText. Each text list must be at least as
            // long as the column list it is paired with.
            List<string> TABEintraegeMessen = new List<string>() { "XI", "YI", "ZI", "XS", "YS", "ZS", "TOL" };
            List<string> TABEintraegeKalibrierenTabellenText = new List<string>() { "ANFAHRVEKTOR IN X", "ANFAHRVEKTOR IN Y", "ANFAHRVEKTOR IN Z", "ABWEICHUNG IN X", "ABWEICHUNG IN Y", "ABWEICHUNG IN Z", "TASTER RADIUS", "TOL-", "TOL+" };
            List<string> TABEintraegeBerechnungTabellenText = new List<string>() { "IST X", "IST Y", "IST Z", "SOLL X", "SOLL Y", "SOLL Z", "ABWEICHUNG VEKTOR" };
            // Both headers start empty and are passed by ref; each table writer appends its column
            // names to one of them. Passing the same non-empty string again would repeat the names
            // in that header row.
            string TABHeaderBerechnen = "";
            string TABHeaderMessen = "";
            // Passed by value to erzeugeTabTnc640, which recomputes it per row, so this local
            // stays 0.
            int anzalhLeerzeichen = 0;
            string TabellenName = Path.GetFileNameWithoutExtension(filename);
            // The sphere table name comes from configuration, not from the program name.
            // schreibeTabellenaufruf opens this same name for writing, and the FILECOPY after the
            // calibration loop copies it.
            string Kugel201Name = DatenModell.globalConfigHeidenhain.KugelKalibrierenTabellenName + ".Tab";
            double rKugel = DatenModell.globalConfigHeidenhain.KalibrierKugelRadius;
            // The sphere table is always written, for either format, before the project tables.
            createTab(data, savePath, Kugel201Name, hhFormat);
            // The older format uses two separate writers; their int return values (the point
            // count) are not used here.
            if (hhFormat.ToLower() == "tnc530")
            {
                schreibeTabelle1FuerMessen530(data, TabellenName, savePath, TABName, TABEintraegeMessen, TABEintraegeBerechnungTabellenText, ref TABHeaderBerechnen, hhFormat);
                schreibeTabelle2FuerMessen530(data, TabellenName, savePath, TABNameBerechnung, TABEintraegeBerechnung, TABEintraegeKalibrierenTabellenText, ref TABHeaderMessen, hhFormat);
            }
            if (hhFormat.ToLower() == "tnc640")
            {
                // The newer format writes both project tables in one call. Inside, both writes are
                // skipped when ErgebnissAusgabeInTabOderText is true.
                erzeugeTabTnc640(data, TabellenName, savePath, TABName, TABNameBerechnung, ref TABHeaderBerechnen, ref TABHeaderMessen, anzalhLeerzeichen);
            }

            // Every program line is collected here and only written at the very end, so a failure
            // while building leaves any existing program file untouched.
            List<string> heidenhain = new List<string>();
            int countsave = 0;
            // Row numbers in the TABWRITE lines must match the rows pre-created in the tables. The
            // TNC 640 writers number rows from 1, the TNC 530 writers from 0.
            if (hhFormat.ToLower() == "tnc640") countsave = 1;

            // Needs at least one point, since the header values are taken from the first point.
            // The tables above are already written when this line runs.
            Messpunkt pMitDaten = data.MesspunktListe[0];
            // Holds twice Tasterradius_in_mm (a radius of 1.5 gives 3.0) and is printed after
            // "TASTERMESSKUGEL DURCHMESSER".
            double HalbmesserAusDatei = (pMitDaten.CurrentTaster.Tasterradius_in_mm * 2);
            double Anfahrlaenge = pMitDaten.Anfahrlaenge_mm;
            // The workpiece Zmax of the first point, printed in the header and later added to each
            // point's SicherheitsEbene to get the retract height of the measuring loop.
            double Ablageebene = pMitDaten.Werkstueck.Zmax;
            double SafteyDistanceD = pMitDaten.SicherheitsEbene;
            string TasterName = pMitDaten.CurrentTaster.TasterName;
            // Folder prefix put in front of the 201, 351 and 401 cycle names and used as the
            // FILECOPY target for the sphere table.
            string tncPfad = DatenModell.globalConfigHeidenhain.FesterTncOrdnerDerZyklen;
            // An optional extra line emitted after each orientation; an empty string suppresses
            // it.
            string abchsenRotationsSchreiber = DatenModell.globalConfigHeidenhain.TasterOrientierungM19oderM20;

            // Only this line carries a leading block number; the whole list passes through
            // ReNumber.reNumber before it is written.
            heidenhain.Add("0  BEGIN PGM " + PRGName + " MM");
            heidenhain.Add("; MESSEN 3D KALIBRIERKUGEL");
            // Numbers use "F" plus the configured decimal count. With
            // AnzahlKommastellenBeiMilimeter = 3, a diameter of 3 prints as "3.000". The sphere
            // radius from configuration is printed as stored.
            heidenhain.Add("; TASTERMESSKUGEL DURCHMESSER= " + HalbmesserAusDatei.ToString("F" + DatenModell.globalConfigSystem.AnzahlKommastellenBeiMilimeter.ToString(), provider));
            heidenhain.Add("; KALIBRIERMESSKUGEL DURCHMESSER= " + rKugel.ToString("F" + DatenModell.globalConfigSystem.AnzahlKommastellenBeiMilimeter.ToString(), provider));
            heidenhain.Add("; MESSDISTANZ= " + Anfahrlaenge.ToString("F" + DatenModell.globalConfigSystem.AnzahlKommastellenBeiMilimeter.ToString(), provider));
            heidenhain.Add("; WERKSTUECK_OBERS_Z= " + Ablageebene.ToString("F" + DatenModell.globalConfigSystem.AnzahlKommastellenBeiMilimeter.ToString(), provider));
            // A non-zero ErzeugeDrezahl adds a spindle speed, e.g. "TOOL CALL T1 Z S500"; zero
            // gives a plain tool call.
            if (DatenModell.globalConfigHeidenhain.ErzeugeDrezahl!=0)
            {
                heidenhain.Add("TOOL CALL " + TasterName + " Z S" + DatenModell.globalConfigHeidenhain.ErzeugeDrezahl);
            }
            else
            {
                heidenhain.Add("TOOL CALL " + TasterName + " Z");
            }
            // Order matters: cycle 201 runs right after the first tool call, and aufrufWerkzeug
            // then issues a second tool call with DL-Q1116 as length delta.
            aufrufZyklus201(heidenhain, tncPfad, hhFormat);

            aufrufWerkzeug(heidenhain, TasterName);

            heidenhain.Add(" ; Bezugspunkt Kalibrierkugel");
            // Activates the preset numbered KalibrierKugelMitteNullpunktNr. All coordinates in the
            // calibration loop are relative to it and are computed around (0,0,0). The "+" sign
            // before the number is fixed text.
            heidenhain.Add("CYCL DEF 247 BEZUGSPUNKT SETZEN ~");
            heidenhain.Add("     Q339=+" + DatenModell.globalConfigHeidenhain.KalibrierKugelMitteNullpunktNr.ToString() + ";BEZUGSPUNKT-NUMMER");
            // Optional tilting resets. PLANE SPATIAL with zero angles and STAY is paired with the
            // PLANE RESET STAY after the loop; the TURN variant is emitted both before and after.
            if(DatenModell.globalConfigHeidenhain.PpAusgabeAchsenNullstellen){ heidenhain.Add("PLANE SPATIAL SPA+0 SPB+0 SPC+0 STAY"); }
            if(DatenModell.globalConfigHeidenhain.PpAusgabePlanResetTurn){ heidenhain.Add("PLANE RESET TURN MB MAX FMAX"); }

            //Alle punkt anfahren und schreiben
            foreach (Messpunkt mp in data.MesspunktListe)
            {
                // These variables are overwritten for every point. After the loop they hold the
                // last point's values, which the measuring header below prints.
                HalbmesserAusDatei = (mp.CurrentTaster.Tasterradius_in_mm * 2);
                Anfahrlaenge = mp.Anfahrlaenge_mm;
                SafteyDistanceD = mp.SicherheitsEbene;

                // The sphere centre is the origin, so the approach point lies on the point's
                // normal at sphere radius plus approach length. With normal (0,0,1), rKugel 12.5
                // and Anfahrlaenge 5, it is X0 Y0 Z17.5. anfahrPunkt below is computed
                // identically.
                double roundX = mp.X_NormVector_Rel * rKugel + mp.X_NormVector_Rel * Anfahrlaenge;
                double roundY = mp.Y_NormVector_Rel * rKugel + mp.Y_NormVector_Rel * Anfahrlaenge;
                double roundZ = mp.Z_NormVector_Rel * rKugel + mp.Z_NormVector_Rel * Anfahrlaenge;
                double XPositiv = mp.X_NormVector_Rel;
                double YPositiv = mp.Y_NormVector_Rel;
                double ZPositiv = mp.Z_NormVector_Rel;

                // Nominal contact point on the sphere surface: the normal scaled by the radius
                // only. The example above gives Z12.5. These values become Q1013 to Q1015 and the
                // comment line.
                double roundXOhne = mp.X_NormVector_Rel * rKugel;
                double roundYOhne = mp.Y_NormVector_Rel * rKugel;
                double roundZOhne = mp.Z_NormVector_Rel * rKugel;

                double anfahrPunktX = mp.X_NormVector_Rel * rKugel + mp.X_NormVector_Rel * Anfahrlaenge;
                double anfahrPunktY = mp.Y_NormVector_Rel * rKugel + mp.Y_NormVector_Rel * Anfahrlaenge;
                double anfahrPunktZ = mp.Z_NormVector_Rel * rKugel + mp.Z_NormVector_Rel * Anfahrlaenge;

                // Retract height for the calibration loop: the point's SicherheitsEbene above the
                // sphere radius. A SicherheitsEbene of 20 with rKugel 12.5 gives Z32.5.
                double siherheitsEbene = (SafteyDistanceD + rKugel);
                double Messdistanz = Anfahrlaenge;
                // Same value as Messdistanz, formatted once here; both end up in the TCH PROBE 4.3
                // line.
                string messdistanz = (Anfahrlaenge).ToString("F" + DatenModell.globalConfigSystem.AnzahlKommastellenBeiMilimeter.ToString(), provider);

                // The probe direction is the negated surface normal, pointing from the approach
                // point into the sphere. A normal of (0,0,1) probes along (0,0,-1).
                double xm = XPositiv * -1;
                double ym = YPositiv * -1;
                double zm = ZPositiv * -1;
                double nvx = XPositiv;
                double nvy = YPositiv;
                // flipper stays 0, so only the XY part of the normal counts. A vertical normal
                // with zero X and Y gets nvx = 1, which makes the angle 0 instead of dividing by
                // zero.
                double flipper = 0;
                if ((nvx == 0) & (nvy == 0))
                {
                    flipper = 0;
                    nvx = 1;
                }

                double b1x = 1;
                double b1y = 0;
                double b1z = 0;

                // Against b1 = (1,0,0) this reduces to acos(nvx / sqrt(nvx² + nvy²)) in degrees,
                // which lies between 0 and 180. Example: normal (0.6, -0.8, 0) gives acos(0.6) =
                // 53.13.
                double arccosi = Math.Acos((((nvx * b1x) + (nvy * b1y) + (flipper * b1z)) / ((Math.Sqrt(Math.Pow(nvx, 2) + Math.Pow(nvy, 2) + Math.Pow(flipper, 2)) * (Math.Sqrt(Math.Pow(b1x, 2) + Math.Pow(b1y, 2) + Math.Pow(b1z, 2)))))))*180/Math.PI;

                if (nvx > 0 & nvy > 0)
                {
                    arccosi = arccosi - 0;
                }
                if (nvx < 0 & nvy > 0)
                {
                    arccosi = arccosi - 0;
                }
                // Every case with negative Y is mirrored to 360 minus the angle, so the result
                // covers 0 to 360 around Z. (0.6, -0.8) becomes 306.87, (0, -1) becomes 270 and
                // (-1, 0) stays 180. Branches that subtract 0 leave the value unchanged.
                if (nvx < 0 & nvy < 0)
                {
                    arccosi = 360 - arccosi;
                }
                if (nvx > 0 & nvy < 0)
                {
                    arccosi = 360 - arccosi;
                }

                if (nvx > 0 & nvy == 0)
                {
                    arccosi = arccosi - 0;
                }
                if (nvx == 0 & nvy > 0)
                {
                    arccosi = arccosi - 0;
                }
                if (nvx < 0 & nvy == 0)
                {
                    arccosi = arccosi - 0;
                }
                if (nvx == 0 & nvy < 0)
                {
                    arccosi = 360 - arccosi;
                }
                // Rounded to two decimals before printing, so the orientation line carries at most
                // two meaningful decimals even if more are configured.
                arccosi = Math.Round(arccosi, 2);

                // Comment line in the program with the row number and the nominal sphere point,
                // e.g. "; MESSPUNKT NR0 X0.000 Y0.000 Z12.500".
                heidenhain.Add("; MESSPUNKT NR" + countsave.ToString() + " X" + roundXOhne.ToString("F" + DatenModell.globalConfigSystem.AnzahlKommastellenBeiMilimeter.ToString(), provider) + " Y" + roundYOhne.ToString("F" + DatenModell.globalConfigSystem.AnzahlKommastellenBeiMilimeter.ToString(), provider) + " Z" + roundZOhne.ToString("F" + DatenModell.globalConfigSystem.AnzahlKommastellenBeiMilimeter.ToString(), provider));
                heidenhain.Add("; MESSDISTANZ= " + mp.Anfahrlaenge_mm.ToString("F" + DatenModell.globalConfigSystem.AnzahlKommastellenBeiMilimeter.ToString(), provider));
                // Emits "Q43 = Q42 - angle", so the orientation angle is taken relative to Q42,
                // which this program does not set. Math.Abs has no effect, since the angle is
                // already between 0 and 360.
                heidenhain.Add("Q43 = Q42 - " + Math.Abs(arccosi).ToString("F" + DatenModell.globalConfigSystem.AnzahlKommastellenBeiMilimeter.ToString(), provider));
                // Cycle 13 orients the probe to Q43 before the approach moves, so each point is
                // probed with the spindle turned to its XY direction.
                heidenhain.Add("CYCL DEF 13.0 ORIENTIERUNG");
                heidenhain.Add("CYCL DEF 13.1 WINKELQ43");
                if (abchsenRotationsSchreiber != "")
                {
                    heidenhain.Add(abchsenRotationsSchreiber);
                }
                heidenhain.Add("; ANFAHREN");

                // First a rapid move to the approach X/Y at the retract height, then a rapid move
                // down to the full approach point, so the move to the sphere starts from above.
                heidenhain.Add("L X" + roundX.ToString("F" + DatenModell.globalConfigSystem.AnzahlKommastellenBeiMilimeter.ToString(), provider) + " Y" + roundY.ToString("F" + DatenModell.globalConfigSystem.AnzahlKommastellenBeiMilimeter.ToString(), provider) + " Z" + siherheitsEbene.ToString("F" + DatenModell.globalConfigSystem.AnzahlKommastellenBeiMilimeter.ToString(), provider) + " R0 FMAX");
                heidenhain.Add("L X" + anfahrPunktX.ToString("F" + DatenModell.globalConfigSystem.AnzahlKommastellenBeiMilimeter.ToString(), provider) + " Y" + anfahrPunktY.ToString("F" + DatenModell.globalConfigSystem.AnzahlKommastellenBeiMilimeter.ToString(), provider) + " Z" + anfahrPunktZ.ToString("F" + DatenModell.globalConfigSystem.AnzahlKommastellenBeiMilimeter.ToString(), provider) + " FMAX");

                heidenhain.Add("; ZYKLUSPARAMETER");
                // Probe direction and nominal point go into fixed Q parameters: Q1110 to Q1112 for
                // the vector, Q1013 to Q1015 for the point. Later lines and the table-writing
                // helpers read them by these numbers.
                heidenhain.Add("FN0: Q1110=" + xm.ToString("F" + DatenModell.globalConfigSystem.AnzahlKommastellenBeiMilimeter.ToString(), provider) + " ; X-Vektor");
                heidenhain.Add("FN0: Q1111=" + ym.ToString("F" + DatenModell.globalConfigSystem.AnzahlKommastellenBeiMilimeter.ToString(), provider) + " ; Y-Vektor");
                heidenhain.Add("FN0: Q1112=" + zm.ToString("F" + DatenModell.globalConfigSystem.AnzahlKommastellenBeiMilimeter.ToString(), provider) + " ; Z-vektor");
                heidenhain.Add("FN0: Q1013=" + roundXOhne.ToString("F" + DatenModell.globalConfigSystem.AnzahlKommastellenBeiMilimeter.ToString(), provider) + " ; X");
                heidenhain.Add("FN0: Q1014=" + roundYOhne.ToString("F" + DatenModell.globalConfigSystem.AnzahlKommastellenBeiMilimeter.ToString(), provider) + " ; Y");
                heidenhain.Add("FN0: Q1015=" + roundZOhne.ToString("F" + DatenModell.globalConfigSystem.AnzahlKommastellenBeiMilimeter.ToString(), provider) + " ; Z");
                heidenhain.Add("; MESSZYKLUS 3D");
                // Q1013 is copied to Q700 before the probe and copied back afterwards, so Q1013
                // again holds the nominal X whatever the probe call leaves there.
                heidenhain.Add("FN0: Q700=Q1013 ; Q1013 SICHERN");
                // Touch probe cycle 4 in 3D: the measured point goes to Q1010 onward along the
                // incremental direction IX/IY/IZ taken from Q1110 to Q1112. Q1010 to Q1012 are
                // later written as XI, YI and ZI.
                heidenhain.Add("TCH PROBE 4.0 MESSEN 3D");
                heidenhain.Add("TCH PROBE 4.1 Q1010");
                heidenhain.Add("TCH PROBE 4.2 IXQ1110 IYQ1111 IZQ1112");
                // ABST and MB both receive the approach length, so probing distance and retract
                // match it. Feed is taken from Q40.
                heidenhain.Add("TCH PROBE 4.3 ABST" + messdistanz + " FQ40 MB" + Messdistanz.ToString("F" + DatenModell.globalConfigSystem.AnzahlKommastellenBeiMilimeter.ToString(), provider) + " BEZUGSSYSTEM:0");
                heidenhain.Add("FN0: Q1013=Q700 ; Q1013 SICHERN");
                heidenhain.Add("; ANFAHREN SICHERHEITSEBENE");
                // Retracts only in Z to the height used at the start of this point, before the
                // calculation call.
                heidenhain.Add("L Z" + siherheitsEbene.ToString("F" + DatenModell.globalConfigSystem.AnzahlKommastellenBeiMilimeter.ToString(), provider) + " R0 FMAX");

                heidenhain.Add("; TABELLE SCHREIBEN PUNKTE BERECHNEN");
                // Calls the 351 calculation program from the cycle folder; zyklenDebug chooses
                // between its ".h" and ".cyc" forms.
                if (zyklenDebug == true)
                {
                    heidenhain.Add("CALL PGM " + tncPfad + "351.h ; BERECHNUNG");
                }
                if (zyklenDebug == false)
                {
                    heidenhain.Add("CALL PGM " + tncPfad + "351.cyc ; BERECHNUNG");
                }
                // Writes this point's Q values into the sphere table row countsave and receives
                // countsave + 1 for the next point.
                countsave = schreibeTabellenaufruf(heidenhain, countsave);
            }
            // Closing resets, matching the optional PLANE lines emitted before the loop.
            if (DatenModell.globalConfigHeidenhain.PpAusgabeAchsenNullstellen) { heidenhain.Add("PLANE RESET STAY"); }
            if (DatenModell.globalConfigHeidenhain.PpAusgabePlanResetTurn) { heidenhain.Add("PLANE RESET TURN MB MAX FMAX"); }
            // Copies the filled sphere table into the same folder the 201, 351 and 401 cycles are
            // called from.
            heidenhain.Add("FUNCTION FILECOPY \"" + DatenModell.globalConfigHeidenhain.KugelKalibrierenTabellenName + ".TAB\" TO \"" + tncPfad + "\"");
            heidenhain.Add(" ; ENDE KALIBRIERUNG");

            //schreibe Messung
            heidenhain.Add(" ; START MESSEN");
            // The measuring header reuses the variables last set in the calibration loop, so it
            // prints the last point's probe diameter and approach length.
            heidenhain.Add("; MESSEN 3D KALIBRIERKUGEL");
            heidenhain.Add("; MESSKUGEL DURCHMESSER= " + HalbmesserAusDatei.ToString("F" + DatenModell.globalConfigSystem.AnzahlKommastellenBeiMilimeter.ToString(), provider));
            heidenhain.Add("; MESSDISTANZ= " + Anfahrlaenge.ToString("F" + DatenModell.globalConfigSystem.AnzahlKommastellenBeiMilimeter.ToString(), provider));
            heidenhain.Add("; WERKSTUECK_OBERS_Z= " + Ablageebene.ToString("F" + DatenModell.globalConfigSystem.AnzahlKommastellenBeiMilimeter.ToString(), provider));
            if (DatenModell.globalConfigHeidenhain.ErzeugeDrezahl!=0)
            {
                heidenhain.Add("TOOL CALL " + TasterName + " Z S" + DatenModell.globalConfigHeidenhain.ErzeugeDrezahl);
            }
            else
            {
                heidenhain.Add("TOOL CALL " + TasterName + " Z");
            }
            // Same tool and cycle 201 sequence as the calibration part, so the measuring run again
            // has the delta length from Q1116 applied.
            aufrufZyklus201(heidenhain, tncPfad, hhFormat);

            aufrufWerkzeug(heidenhain, TasterName);

            heidenhain.Add(" ; Bezugspunkt Werkstueck");
            // Switches to the workpiece preset PresetNummer. From here on, coordinates are the
            // points' relative surface coordinates and no longer refer to the sphere centre.
            heidenhain.Add("CYCL DEF 247 BEZUGSPUNKT SETZEN ~");
            heidenhain.Add("     Q339=+" + DatenModell.globalConfigHeidenhain.PresetNummer.ToString() + ";BEZUGSPUNKT-NUMMER");
            if(DatenModell.globalConfigHeidenhain.PpAusgabeAchsenNullstellen){ heidenhain.Add("PLANE SPATIAL SPA+0 SPB+0 SPC+0 STAY"); }
            if(DatenModell.globalConfigHeidenhain.PpAusgabePlanResetTurn){ heidenhain.Add("PLANE RESET TURN MB MAX FMAX"); }

            //Alle punkt anfahren und schreiben
            countsave = 0;
            // The counter is reset to the first row number of the result tables, which are
            // separate from the sphere table filled above.
            if (hhFormat.ToLower() == "tnc640") countsave = 1;
            foreach (Messpunkt mp in data.MesspunktListe)
            {
                // Per-point values again. The header above has already been printed, so these only
                // feed this loop.
                HalbmesserAusDatei = (mp.CurrentTaster.Tasterradius_in_mm * 2);
                Anfahrlaenge = mp.Anfahrlaenge_mm;
                SafteyDistanceD = mp.SicherheitsEbene;

                // The approach point lies on the normal from the surface point. Surface point (10,
                // 0, 5), normal (1, 0, 0) and Anfahrlaenge 3 give X13 Y0 Z5.
                double roundX = mp.X_FlächenPunktRelInMillimeter + mp.X_NormVector_Rel * Anfahrlaenge;
                double roundY = mp.Y_FlächenPunktRelInMillimeter + mp.Y_NormVector_Rel * Anfahrlaenge;
                double roundZ = mp.Z_FlächenPunktRelInMillimeter + mp.Z_NormVector_Rel * Anfahrlaenge;
                double XPositiv = mp.X_NormVector_Rel;
                double YPositiv = mp.Y_NormVector_Rel;
                double ZPositiv = mp.Z_NormVector_Rel;

                // The nominal surface point itself becomes Q1013 to Q1015 and the comment line.
                double roundXOhne = mp.X_FlächenPunktRelInMillimeter;
                double roundYOhne = mp.Y_FlächenPunktRelInMillimeter;
                double roundZOhne = mp.Z_FlächenPunktRelInMillimeter;

                double anfahrPunktX = mp.X_FlächenPunktRelInMillimeter + mp.X_NormVector_Rel * Anfahrlaenge;
                double anfahrPunktY = mp.Y_FlächenPunktRelInMillimeter + mp.Y_NormVector_Rel * Anfahrlaenge;
                double anfahrPunktZ = mp.Z_FlächenPunktRelInMillimeter + mp.Z_NormVector_Rel * Anfahrlaenge;

                // Retract height here is the point's SicherheitsEbene above Ablageebene, the first
                // point's workpiece Zmax. A value of 10 over Zmax 40 gives Z50.
                double siherheitsEbene = (SafteyDistanceD + Ablageebene);
                double Messdistanz = Anfahrlaenge;
                string messdistanz = (Anfahrlaenge).ToString("F" + DatenModell.globalConfigSystem.AnzahlKommastellenBeiMilimeter.ToString(), provider);

                double xm = XPositiv * -1;
                double ym = YPositiv * -1;
                double zm = ZPositiv * -1;
                double nvx = XPositiv;
                double nvy = YPositiv;
                double flipper = 0;
                // Same XY azimuth computation as in the calibration loop: a vertical normal gives
                // 0, and any negative Y is mirrored to 360 minus the angle.
                if ((nvx == 0) & (nvy == 0))
                {
                    flipper = 0;
                    nvx = 1;
                }


                double b1x = 1;
                double b1y = 0;
                double b1z = 0;

                double arccosi = Math.Acos((((nvx * b1x) + (nvy * b1y) + (flipper * b1z)) / ((Math.Sqrt(Math.Pow(nvx, 2) + Math.Pow(nvy, 2) + Math.Pow(flipper, 2)) * (Math.Sqrt(Math.Pow(b1x, 2) + Math.Pow(b1y, 2) + Math.Pow(b1z, 2)))))))*180/Math.PI;

                if (nvx > 0 & nvy > 0)
                {
                    arccosi = arccosi - 0;
                }
                if (nvx < 0 & nvy > 0)
                {
                    arccosi = arccosi - 0;
                }
                if (nvx < 0 & nvy < 0)
                {
                    arccosi = 360 - arccosi;
                }
                if (nvx > 0 & nvy < 0)
                {
                    arccosi = 360 - arccosi;
                }

                if (nvx > 0 & nvy == 0)
                {
                    arccosi = arccosi - 0;
                }
                if (nvx == 0 & nvy > 0)
                {
                    arccosi = arccosi - 0;
                }
                if (nvx < 0 & nvy == 0)
                {
                    arccosi = arccosi - 0;
                }
                if (nvx == 0 & nvy < 0)
                {
                    arccosi = 360 - arccosi;
                }
                arccosi = Math.Round(arccosi, 2);

                heidenhain.Add("; MESSPUNKT NR" + countsave + " X" + roundXOhne.ToString("F" + DatenModell.globalConfigSystem.AnzahlKommastellenBeiMilimeter.ToString(), provider) + " Y" + roundYOhne.ToString("F" + DatenModell.globalConfigSystem.AnzahlKommastellenBeiMilimeter.ToString(), provider) + " Z" + roundZOhne.ToString("F" + DatenModell.globalConfigSystem.AnzahlKommastellenBeiMilimeter.ToString(), provider));
                heidenhain.Add("; MESSDISTANZ= " + mp.Anfahrlaenge_mm.ToString("F" + DatenModell.globalConfigSystem.AnzahlKommastellenBeiMilimeter.ToString(), provider));
                // Lower and upper tolerance go to Q780 and Q781. The result writer copies them
                // into the TOL- and TOL columns of the _calc table.
                heidenhain.Add("FN0: Q780=" + mp.MyTolerance.ToleranzMin.ToString("F" + DatenModell.globalConfigSystem.AnzahlKommastellenBeiMilimeter.ToString(), provider) + " ; ToleranzMin");
                heidenhain.Add("FN0: Q781=" + mp.MyTolerance.ToleranzMax.ToString("F" + DatenModell.globalConfigSystem.AnzahlKommastellenBeiMilimeter.ToString(), provider) + " ; ToleranzMax");

                // Orientation, approach and probing repeat the calibration sequence line for line,
                // only with the surface point and the workpiece retract height.
                heidenhain.Add("Q43 = Q42 - " + Math.Abs(arccosi).ToString("F" + DatenModell.globalConfigSystem.AnzahlKommastellenBeiMilimeter.ToString(), provider));
                heidenhain.Add("CYCL DEF 13.0 ORIENTIERUNG");
                heidenhain.Add("CYCL DEF 13.1 WINKELQ43");
                if (abchsenRotationsSchreiber != "")
                {
                    heidenhain.Add(abchsenRotationsSchreiber);
                }
                heidenhain.Add("; ANFAHREN");
                heidenhain.Add("L X" + roundX.ToString("F" + DatenModell.globalConfigSystem.AnzahlKommastellenBeiMilimeter.ToString(), provider) + " Y" + roundY.ToString("F" + DatenModell.globalConfigSystem.AnzahlKommastellenBeiMilimeter.ToString(), provider) + " Z" + siherheitsEbene.ToString("F" + DatenModell.globalConfigSystem.AnzahlKommastellenBeiMilimeter.ToString(), provider) + " R0 FMAX");
                heidenhain.Add("L X" + anfahrPunktX.ToString("F" + DatenModell.globalConfigSystem.AnzahlKommastellenBeiMilimeter.ToString(), provider) + " Y" + anfahrPunktY.ToString("F" + DatenModell.globalConfigSystem.AnzahlKommastellenBeiMilimeter.ToString(), provider) + " Z" + anfahrPunktZ.ToString("F" + DatenModell.globalConfigSystem.AnzahlKommastellenBeiMilimeter.ToString(), provider) + " FMAX");

                heidenhain.Add("; ZYKLUSPARAMETER");
                heidenhain.Add("FN0: Q1110=" + xm.ToString("F" + DatenModell.globalConfigSystem.AnzahlKommastellenBeiMilimeter.ToString(), provider) + " ; X-Vektor");
                heidenhain.Add("FN0: Q1111=" + ym.ToString("F" + DatenModell.globalConfigSystem.AnzahlKommastellenBeiMilimeter.ToString(), provider) + " ; Y-Vektor");
                heidenhain.Add("FN0: Q1112=" + zm.ToString("F" + DatenModell.globalConfigSystem.AnzahlKommastellenBeiMilimeter.ToString(), provider) + " ; Z-vektor");
                heidenhain.Add("FN0: Q1013=" + roundXOhne.ToString("F" + DatenModell.globalConfigSystem.AnzahlKommastellenBeiMilimeter.ToString(), provider) + " ; X");
                heidenhain.Add("FN0: Q1014=" + roundYOhne.ToString("F" + DatenModell.globalConfigSystem.AnzahlKommastellenBeiMilimeter.ToString(), provider) + " ; Y");
                heidenhain.Add("FN0: Q1015=" + roundZOhne.ToString("F" + DatenModell.globalConfigSystem.AnzahlKommastellenBeiMilimeter.ToString(), provider) + " ; Z");
                heidenhain.Add("; MESSZYKLUS 3D");
                heidenhain.Add("FN0: Q700=Q1013 ; Q1013 SICHERN");
                heidenhain.Add("TCH PROBE 4.0 MESSEN 3D");
                heidenhain.Add("TCH PROBE 4.1 Q1010");
                heidenhain.Add("TCH PROBE 4.2 IXQ1110 IYQ1111 IZQ1112");
                // Again ABST and MB both equal the point's approach length.
                heidenhain.Add("TCH PROBE 4.3 ABST" + messdistanz + " FQ40 MB" + Messdistanz.ToString("F" + DatenModell.globalConfigSystem.AnzahlKommastellenBeiMilimeter.ToString(), provider) + " BEZUGSSYSTEM:0");
                heidenhain.Add("FN0: Q1013=Q700 ; Q1013 SICHERN");
                heidenhain.Add("; ANFAHREN SICHERHEITSEBENE");
                heidenhain.Add("L Z" + siherheitsEbene.ToString("F" + DatenModell.globalConfigSystem.AnzahlKommastellenBeiMilimeter.ToString(), provider) + " R0 FMAX");

                // Hands the current row number to the program in Q1916 before the 401 call.
                heidenhain.Add("FN0: Q1916=" + countsave);

                heidenhain.Add("; BERECHNUNG DER ABWEICHUNG");
                // "tnc530" calls 401 through CALL PGM with an unquoted path. Every other format
                // uses SEL CYCLE with a quoted path followed by CYCL CALL, or, in debug, CALL PGM
                // of the quoted ".h" file.
                if (hhFormat.ToLower() == "tnc530")
                {
                    if (zyklenDebug == true)
                    {
                        heidenhain.Add("CALL PGM " + tncPfad + "401.h ; BERECHNUNG");
                    }
                    if (zyklenDebug == false)
                    {
                        heidenhain.Add("CALL PGM " + tncPfad + "401.cyc ; BERECHNUNG");
                    }
                }
                else
                {
                    if (zyklenDebug == true)
                    {
                        heidenhain.Add("CALL PGM \"" + DatenModell.globalConfigHeidenhain.FesterTncOrdnerDerZyklen + "401.h\"");
                    }
                    if (zyklenDebug == false)
                    {
                        heidenhain.Add("SEL CYCLE \"" + DatenModell.globalConfigHeidenhain.FesterTncOrdnerDerZyklen + "401.cyc\"");
                    }
                    if (zyklenDebug == false)
                    {
                        heidenhain.Add("CYCL CALL");
                    }
                }
                // Writes this point's results (table rows or text output, depending on
                // configuration) and advances the row counter.
                countsave = schreibeTabellenaufrufFuerErgebnisse(TabellenName, heidenhain, countsave);
            }
            if (DatenModell.globalConfigHeidenhain.PpAusgabeAchsenNullstellen) { heidenhain.Add("PLANE RESET STAY"); }
            if (DatenModell.globalConfigHeidenhain.PpAusgabePlanResetTurn) { heidenhain.Add("PLANE RESET TURN MB MAX FMAX"); }

            // Receives TabellenName, so the copied files and the trigger are named after the
            // program file.
            schreibeFuerAutomationsAufrufe(TabellenName, heidenhain);

            // Program end; the END PGM line repeats the name from BEGIN PGM.
            heidenhain.Add("M30");
            heidenhain.Add("END PGM " + PRGName + " MM");


            //Inhalt umwandeln
            string[] ausgabe = ReNumber.reNumber(heidenhain.ToArray(), 0, 1);
            //Ausgeben
            System.IO.File.WriteAllLines(filename, ausgabe);
        }

        /// <summary>
        /// Appends the transfer lines only when MessergebnisseSendenFuerAutomation is set;
        /// otherwise the list is unchanged. The parameter receives the table base name.
        /// </summary>
        private static void schreibeFuerAutomationsAufrufe(string PRGName, List<string> heidenhain)
        {
            if (DatenModell.globalConfigHeidenhain.MessergebnisseSendenFuerAutomation)
            {
                heidenhain.Add("; Automation");
                // Declares the table names and a ".png" name as string parameters QS10 to QS12
                // before the copies.
                heidenhain.Add("DECLARE STRING QS10 = \"" + PRGName + ".tab\"");
                heidenhain.Add("DECLARE STRING QS11 = \"" + PRGName + "_calc.tab\"");
                heidenhain.Add("DECLARE STRING QS12 = \"" + PRGName + ".png\"");
                // Each FILECOPY line ends with "~", so the target folder continues on the next
                // list entry. The two entries form one NC block.
                heidenhain.Add("FUNCTION FILECOPY \"" + PRGName + ".tab\" TO ~");
                heidenhain.Add("\"" + DatenModell.globalConfigHeidenhain.FileWatcherPfad + "\"");
                heidenhain.Add("FUNCTION FILECOPY \"" + PRGName + "_calc.tab\" TO ~");
                heidenhain.Add("\"" + DatenModell.globalConfigHeidenhain.FileWatcherPfad + "\"");
                // FN 16 prints with the Trigger.a format file from the cycle folder into
                // "<name>Trigger.a". That file is copied after both tables, so it reaches
                // FileWatcherPfad only after them.
                heidenhain.Add("FN 16:  F-PRINT " + DatenModell.globalConfigHeidenhain.FesterTncOrdnerDerZyklen + "Trigger.a / " + PRGName + "Trigger.a");
                heidenhain.Add("FUNCTION FILECOPY \"" + PRGName + "Trigger.a\" TO ~");
                heidenhain.Add("\"" + DatenModell.globalConfigHeidenhain.FileWatcherPfad + "\"");
                // The local trigger file is deleted once copied, so the next run prints it anew.
                heidenhain.Add("FUNCTION FILEDELETE \"" + PRGName + "Trigger.a\"");

            }
        }

        /// <summary>
        /// Emits the lines that store one point's results at row countsave and returns countsave +
        /// 1 in every configuration. When ErgebnissAusgabeInTabOderText is false, the results go to
        /// two tables. When it is true, they go to a text file and optionally to the screen.
        /// </summary>
        private static int schreibeTabellenaufrufFuerErgebnisse(string PRGName, List<string> heidenhain, int countsave)
        {
            // The .tab receives measured (Q1010 to Q1012), nominal (Q1013 to Q1015) and Q1016. The
            // column names must match the keys XI, YI, ZI, XS, YS, ZS and TOL created by the table
            // writers.
            if (DatenModell.globalConfigHeidenhain.ErgebnissAusgabeInTabOderText == false)
            {
                heidenhain.Add("FN 26: TABOPEN " + PRGName + ".tab");
            }
            if (DatenModell.globalConfigHeidenhain.ErgebnissAusgabeInTabOderText == false)
            {
                heidenhain.Add("FN 27: TABWRITE " + countsave + " / \"XI\" = Q1010");
            }
            if (DatenModell.globalConfigHeidenhain.ErgebnissAusgabeInTabOderText == false)
            {
                heidenhain.Add("FN 27: TABWRITE " + countsave + " / \"YI\" = Q1011");
            }
            if (DatenModell.globalConfigHeidenhain.ErgebnissAusgabeInTabOderText == false)
            {
                heidenhain.Add("FN 27: TABWRITE " + countsave + " / \"ZI\" = Q1012");
            }
            if (DatenModell.globalConfigHeidenhain.ErgebnissAusgabeInTabOderText == false)
            {
                heidenhain.Add("FN 27: TABWRITE " + countsave + " / \"XS\" = Q1013");
            }
            if (DatenModell.globalConfigHeidenhain.ErgebnissAusgabeInTabOderText == false)
            {
                heidenhain.Add("FN 27: TABWRITE " + countsave + " / \"YS\" = Q1014");
            }
            if (DatenModell.globalConfigHeidenhain.ErgebnissAusgabeInTabOderText == false)
            {
                heidenhain.Add("FN 27: TABWRITE " + countsave + " / \"ZS\" = Q1015");
            }
            if (DatenModell.globalConfigHeidenhain.ErgebnissAusgabeInTabOderText == false)
            {
                heidenhain.Add("FN 27: TABWRITE " + countsave + " / \"TOL\" = Q1016");
            }
            if (DatenModell.globalConfigHeidenhain.ErgebnissAusgabeInTabOderText == false)
            {
                heidenhain.Add("; TABELLE_2 SCHREIBEN");
            }
            if (DatenModell.globalConfigHeidenhain.ErgebnissAusgabeInTabOderText == false)
            {
                // The _calc table receives the probe vector Q1110 to Q1112, Q1113 to Q1116 under
                // XK, YK, ZK and TR, and the tolerances. These names match both the 530 list
                // TABEintraegeBerechnung and the 640 list in erzeugeTabTnc640.
                heidenhain.Add("FN 26: TABOPEN " + PRGName + "_calc.tab");
            }
            if (DatenModell.globalConfigHeidenhain.ErgebnissAusgabeInTabOderText == false)
            {
                heidenhain.Add("FN 27: TABWRITE " + countsave + " / \"XV\" = Q1110");
            }
            if (DatenModell.globalConfigHeidenhain.ErgebnissAusgabeInTabOderText == false)
            {
                heidenhain.Add("FN 27: TABWRITE " + countsave + " / \"YV\" = Q1111");
            }
            if (DatenModell.globalConfigHeidenhain.ErgebnissAusgabeInTabOderText == false)
            {
                heidenhain.Add("FN 27: TABWRITE " + countsave + " / \"ZV\" = Q1112");
            }
            if (DatenModell.globalConfigHeidenhain.ErgebnissAusgabeInTabOderText == false)
            {
                heidenhain.Add("FN 27: TABWRITE " + countsave + " / \"XK\" = Q1113");
            }
            if (DatenModell.globalConfigHeidenhain.ErgebnissAusgabeInTabOderText == false)
            {
                heidenhain.Add("FN 27: TABWRITE " + countsave + " / \"YK\" = Q1114");
            }
            if (DatenModell.globalConfigHeidenhain.ErgebnissAusgabeInTabOderText == false)
            {
                heidenhain.Add("FN 27: TABWRITE " + countsave + " / \"ZK\" = Q1115");
            }
            if (DatenModell.globalConfigHeidenhain.ErgebnissAusgabeInTabOderText == false)
            {
                heidenhain.Add("FN 27: TABWRITE " + countsave + " / \"TR\" = Q1116");
            }
            if (DatenModell.globalConfigHeidenhain.ErgebnissAusgabeInTabOderText == false)
            {
                // Q780 and Q781 were set from the point's ToleranzMin and ToleranzMax just before
                // the probe.
                heidenhain.Add("FN 27: TABWRITE " + countsave + " / \"TOL-\" = Q780");
            }
            if (DatenModell.globalConfigHeidenhain.ErgebnissAusgabeInTabOderText == false)
            {
                heidenhain.Add("FN 27: TABWRITE " + countsave + " / \"TOL\" = Q781");
            }
            // Text mode prints through the MESSEN.A format into "<name>.txt" instead of writing
            // tables.
            if (DatenModell.globalConfigHeidenhain.ErgebnissAusgabeInTabOderText == true)
            {
                heidenhain.Add("FN 16:  F-PRINT MESSEN.A/" + PRGName + ".txt");
            }
            // The screen print needs both flags; with text output off, the monitor flag alone has
            // no effect.
            if (DatenModell.globalConfigHeidenhain.ErgebnissAusgabeInTabOderText == true & DatenModell.globalConfigHeidenhain.ErgebnissausgabeAufMaschinenMonitor)
            {
                heidenhain.Add("FN 16:  F-PRINT MESSEN.A/ SCREEN:");
            }
            // Incremented unconditionally, so row numbers advance even in text mode.
            countsave++;
            return countsave;
        }

        /// <summary>
        /// Writes one row of the sphere table from the Q parameters of the current calibration
        /// point and returns countsave + 1. The twelve column names match those created in
        /// createTab.
        /// </summary>
        private static int schreibeTabellenaufruf(List<string> heidenhain, int countsave)
        {
            // Opens the sphere table by its configured name with a lower-case ".tab".
            heidenhain.Add("FN 26: TABOPEN " + DatenModell.globalConfigHeidenhain.KugelKalibrierenTabellenName + ".tab");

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
            // TL and XX both receive Q1117.
            heidenhain.Add("FN 27: TABWRITE " + countsave + " / \"TL\" = Q1117");
            heidenhain.Add("FN 27: TABWRITE " + countsave + " / \"XX\" = Q1117");
            // End-of-point marker in the program text, carrying the same row number as the
            // TABWRITE lines above.
            heidenhain.Add("; ENDE PUNKT NR" + countsave);
            countsave++;
            return countsave;
        }


        /// <summary>
        /// Emits the second tool call, which applies DL-Q1116 as length delta and optionally a
        /// spindle speed. The flag chooses whether the tool name is repeated.
        /// </summary>
        private static void aufrufWerkzeug(List<string> heidenhain, string tastsystem)
        {
            // With the name: "TOOL CALL T1 Z S500 DL-Q1116 ; MESSTASTER", or without speed "TOOL
            // CALL T1 Z DL-Q1116".
            if (DatenModell.globalConfigHeidenhain.WerkzeugNameBeiDoppeltemToolCall)
            {
                if (DatenModell.globalConfigHeidenhain.ErzeugeDrezahl!=0)
                {
                    heidenhain.Add("TOOL CALL " + tastsystem + " Z S" + DatenModell.globalConfigHeidenhain.ErzeugeDrezahl + " DL-Q1116".ToString() + " ; MESSTASTER");
                }
                else
                {
                    heidenhain.Add("TOOL CALL " + tastsystem + " Z DL-Q1116");
                }
                    
                    
            }
            else
            {
                // Without the name, the line reads "TOOL CALL  Z" followed by the same speed and
                // delta parts.
                if (DatenModell.globalConfigHeidenhain.ErzeugeDrezahl!=0)
                {
                    heidenhain.Add("TOOL CALL  Z S" + DatenModell.globalConfigHeidenhain.ErzeugeDrezahl + " DL -Q1116".ToString());
                }
                else
                {
                    heidenhain.Add("TOOL CALL  Z DL-Q1116");
                }
            }

        }

        /// <summary>
        /// Calls cycle 201 from the cycle folder. "tnc530" uses CALL PGM with an unquoted path;
        /// every other format uses SEL CYCLE with a quoted path and a separate CYCL CALL.
        /// </summary>
        private static void aufrufZyklus201(List<string> heidenhain, string tncPfad, string hhFormat)
        {
            if (hhFormat.ToLower() == "tnc530")
            {
                heidenhain.Add("CALL PGM " + tncPfad + "201.cyc" + " ; MESSTASTER ");
            }
            else
            {
                heidenhain.Add("SEL CYCLE \"" + DatenModell.globalConfigHeidenhain.FesterTncOrdnerDerZyklen + "201.cyc" + "\"");
                heidenhain.Add("CYCL CALL");
            }

        }
        /// <summary>
        /// Writes the _calc table in the older #STRUCTBEGIN layout and returns the number of
        /// points. In export it is given the nine columns XV to TOL, and the header ref it receives
        /// starts empty. hhFormat is not read.
        /// </summary>
        private static int schreibeTabelle2FuerMessen530(DatenModell.MessProjekt data, string PRGName, string savePath, string TABNameBerechnung, List<string> TABEintraegeBerechnungZusatz, List<string> TABEintraegeBerechnungTabellenText, ref string TABHeaderBerechnen, string hhFormat)
        {
            int count;

            List<string> TABMessungenBerechnen = new List<string>();
            // The BEGIN line names "<name>_calc.tab", while export writes the file under
            // TABNameBerechnung.
            TABMessungenBerechnen.Add("BEGIN " + PRGName + "_calc.tab");
            TABMessungenBerechnen.Add("#STRUCTBEGIN");
            count = 0;
            // Each column is numeric, 10 wide with 5 decimals. Its German dialog text is taken
            // from the text list at the same position, so count must stay in step with the column
            // order.
            foreach (string Eingabe in TABEintraegeBerechnungZusatz)
            {
                TABMessungenBerechnen.Add("NAME = " + Eingabe);
                TABMessungenBerechnen.Add("  TYPE = N");
                TABMessungenBerechnen.Add("  WIDTH = 10");
                TABMessungenBerechnen.Add("  DEC = 5");
                TABMessungenBerechnen.Add("      DIA-ENGLISH = Name ?");
                TABMessungenBerechnen.Add("      DIA-GERMAN = " + TABEintraegeBerechnungTabellenText[count]);
                TABMessungenBerechnen.Add("      DIA-CZECH = Jmeno ?");
                TABMessungenBerechnen.Add("      DIA-FRENCH = Nom ?");
                TABMessungenBerechnen.Add("      DIA-ITALIAN = Nome ?");
                TABMessungenBerechnen.Add("      DIA-SPANISH = ¿ Nombre ?");
                TABMessungenBerechnen.Add("      DIA-PORTUGUE = Nome ?");
                TABMessungenBerechnen.Add("      DIA-SWEDISH = Namn ?");
                TABMessungenBerechnen.Add("      DIA-DANISH = Nimi ?");
                TABMessungenBerechnen.Add("      DIA-FINNISH = Nimi ?");
                TABMessungenBerechnen.Add("      DIA-DUTCH = Naam ?");
                TABMessungenBerechnen.Add("      DIA-POLISH = Nazwa ?");
                TABMessungenBerechnen.Add("      DIA-HUNGARIA = Neve ? ");
                // Builds a space-separated header with a trailing space; with the nine columns
                // this gives "XV YV ZV XK YK ZK TR TOL- TOL ".
                TABHeaderBerechnen = TABHeaderBerechnen + Eingabe + " ";
                count++;
            }
            TABMessungenBerechnen.Add("#STRUCTEND");
            // The header row puts NR in front of the column names.
            TABMessungenBerechnen.Add("NR " + TABHeaderBerechnen);
            count = 0;
            // Creates one empty row per point, numbered 0 to n−1, matching the counter that export
            // starts at 0 for "tnc530".
            foreach (Messpunkt p in data.MesspunktListe)
            {
                TABMessungenBerechnen.Add("" + count);
                count++;
            }
            TABMessungenBerechnen.Add("[END]");
            // The path is joined with a backslash, and WriteAllLines replaces any existing file of
            // that name.
            File.WriteAllLines(savePath + "\\" + TABNameBerechnung, TABMessungenBerechnen.ToArray());

            // Returns the point count, since count was reset before the row loop.
            return count;
        }

        /// <summary>
        /// Writes the main result table in the older layout, with the same structure as the _calc
        /// writer. In export it receives the seven columns XI to TOL with the seven "IST"/"SOLL"
        /// texts, and an empty header ref. Returns the point count.
        /// </summary>
        private static int schreibeTabelle1FuerMessen530(DatenModell.MessProjekt data, string PRGName, string savePath, string TABName, List<string> TABEintraege, List<string> TABEintraegeTabellenText, ref string TABHeader, string hhFormat)
        {
            List<string> TABMessungen = new List<string>();
            TABMessungen.Add("BEGIN " + PRGName + ".tab");
            TABMessungen.Add("#STRUCTBEGIN");
            int count = 0;

            foreach (string Eingabe in TABEintraege)
            {
                TABMessungen.Add("NAME = " + Eingabe);
                TABMessungen.Add("  TYPE = N");
                TABMessungen.Add("  WIDTH = 10");
                TABMessungen.Add("  DEC = 5");
                TABMessungen.Add("      DIA-ENGLISH = Name ?");
                TABMessungen.Add("      DIA-GERMAN = " + TABEintraegeTabellenText[count]);
                TABMessungen.Add("      DIA-CZECH = Jmeno ?");
                TABMessungen.Add("      DIA-FRENCH = Nom ?");
                TABMessungen.Add("      DIA-ITALIAN = Nome ?");
                TABMessungen.Add("      DIA-SPANISH = ¿ Nombre ?");
                TABMessungen.Add("      DIA-PORTUGUE = Nome ?");
                TABMessungen.Add("      DIA-SWEDISH = Namn ?");
                TABMessungen.Add("      DIA-DANISH = Nimi ?");
                TABMessungen.Add("      DIA-FINNISH = Nimi ?");
                TABMessungen.Add("      DIA-DUTCH = Naam ?");
                TABMessungen.Add("      DIA-POLISH = Nazwa ?");
                TABMessungen.Add("      DIA-HUNGARIA = Neve ? ");
                TABHeader = TABHeader + Eingabe + " ";
                count++;
            }

            TABMessungen.Add("#STRUCTEND");
            TABMessungen.Add("NR " + TABHeader);
            count = 0;
            foreach (DatenModell.Messpunkt Messpunkte in data.MesspunktListe)
            {
                TABMessungen.Add("" + count);
                count++;
            }

            TABMessungen.Add("[END]");

            File.WriteAllLines(savePath + "\\" + TABName, TABMessungen.ToArray());
            return count;
        }

        /// <summary>
        /// Writes both result tables in the TableDescription layout, using its own column lists
        /// instead of those built in export. The headers passed by ref receive the padded column
        /// names. Both files are written only when ErgebnissAusgabeInTabOderText is false.
        /// </summary>
        private static void erzeugeTabTnc640(DatenModell.MessProjekt data, string PRGName, string savePath, string TABName, string TABNameBerechnung, ref string TABHeader, ref string TABHeaderBerechnen, int anzalhLeerzeichen)
        {
            // The nine _calc columns and the seven main columns; their names must equal those used
            // by schreibeTabellenaufrufFuerErgebnisse.
            List<string> TABEintraegeKalibrieren = new List<string>() { "XV", "YV", "ZV", "XK", "YK", "ZK", "TR", "TOL-", "TOL" };
            List<string> TABEintraegeMessen = new List<string>() { "XI", "YI", "ZI", "XS", "YS", "ZS", "TOL" };
            List<string> TABEintraegeKalibrierenTabellenText = new List<string>();
            TABEintraegeKalibrierenTabellenText.Add("ANFAHRVEKTOR IN X");
            TABEintraegeKalibrierenTabellenText.Add("ANFAHRVEKTOR IN Y");
            TABEintraegeKalibrierenTabellenText.Add("ANFAHRVEKTOR IN Z");
            TABEintraegeKalibrierenTabellenText.Add("ABWEICHUNG IN X");
            TABEintraegeKalibrierenTabellenText.Add("ABWEICHUNG IN Y");
            TABEintraegeKalibrierenTabellenText.Add("ABWEICHUNG IN Z");
            TABEintraegeKalibrierenTabellenText.Add("TASTER RADIUS");
            TABEintraegeKalibrierenTabellenText.Add("TOL-");
            TABEintraegeKalibrierenTabellenText.Add("TOL+");

            List<string> TABEintraegeBerechnungTabellenText = new List<string>();
            TABEintraegeBerechnungTabellenText.Add("IST X");
            TABEintraegeBerechnungTabellenText.Add("IST Y");
            TABEintraegeBerechnungTabellenText.Add("IST Z");
            TABEintraegeBerechnungTabellenText.Add("SOLL X");
            TABEintraegeBerechnungTabellenText.Add("SOLL Y");
            TABEintraegeBerechnungTabellenText.Add("SOLL Z");
            TABEintraegeBerechnungTabellenText.Add("ABWEICHUNG VEKTOR");

            // Every table starts with a read-only, unique NR column of width 10, which is the
            // primary key.
            List<string> TABMessungenBerechnen = new List<string>();
            TABMessungenBerechnen.Add("BEGIN " + PRGName + ".tab MM");
            TABMessungenBerechnen.Add("TableDescription (");
            TABMessungenBerechnen.Add("  columns:= [");
            TABMessungenBerechnen.Add("    CfgColumnDescription (");
            TABMessungenBerechnen.Add("      key:=\"NR\",");
            TABMessungenBerechnen.Add("      width:=10,");
            TABMessungenBerechnen.Add("      unit:=DEC,");
            TABMessungenBerechnen.Add("      initial:=\"0\",");
            TABMessungenBerechnen.Add("      minimum:=\"0\",");
            TABMessungenBerechnen.Add("      maximum:=\"999999999\",");
            TABMessungenBerechnen.Add("      unique:=TRUE,");
            TABMessungenBerechnen.Add("      readonly:=TRUE");
            TABMessungenBerechnen.Add("    ),");

            int count = 0;
            // Position of the last column. Only that column's description is closed without a
            // comma, which keeps the columns list well formed.
            int index = TABEintraegeMessen.Count() - 1;

            foreach (string Eingabe in TABEintraegeMessen)
            {
                TABMessungenBerechnen.Add("    CfgColumnDescription (");
                TABMessungenBerechnen.Add("      key:=\"" + Eingabe + "\",");
                TABMessungenBerechnen.Add("      width:=13,");
                TABMessungenBerechnen.Add("      unit:=LENGTH,");
                TABMessungenBerechnen.Add("      minimum:=\"-99999.99999\",");
                TABMessungenBerechnen.Add("      maximum:=\"+99999.99999\",");
                TABMessungenBerechnen.Add("      unique:=FALSE,");
                TABMessungenBerechnen.Add("      unitIsInch:=FALSE");

                string Zwischenstring = "    ),";
                string Zwischenstringige = "    )"; // hier das letzte Element ohne komma

                // Every column but the last closes with "),". With seven columns, counts 0 to 5
                // add the comma and count 6 adds the bare ")".
                if (count < index)
                {
                    TABMessungenBerechnen.Add(Zwischenstring);
                }
                else if (count == index)
                {
                    TABMessungenBerechnen.Add(Zwischenstringige);
                }
                // Each name is padded to 13 characters, the declared column width, so header and
                // rows line up in fixed columns.
                TABHeader = TABHeader + Eingabe.PadRight(13, ' ');
                count++;
            }

            TABMessungenBerechnen.Add("  ],");
            TABMessungenBerechnen.Add("  primaryKey:=\"NR\",");
            // The column texts are a fixed block for X, Y, Z, A, C and DOC, written the same
            // whatever columns were declared above.
            TABMessungenBerechnen.Add("  columnText:= [");
            TABMessungenBerechnen.Add("    \"X de 'Koordinate?'\",");
            TABMessungenBerechnen.Add("    \"X en 'Coordinate?'\",");
            TABMessungenBerechnen.Add("    \"X cs 'SOURADNICE?'\",");
            TABMessungenBerechnen.Add("    \"X fr 'CoordonnÃ©e?'\",");
            TABMessungenBerechnen.Add("    \"X da 'KOORDINAT ?'\",");
            TABMessungenBerechnen.Add("    \"X es 'Â¿Coordenada?'\",");
            TABMessungenBerechnen.Add("    \"X fi 'KOORDINAATIT?'\",");
            TABMessungenBerechnen.Add("    \"X hu 'KoordinÃ¡ta?'\",");
            TABMessungenBerechnen.Add("    \"X it 'Coordinate?'\",");
            TABMessungenBerechnen.Add("    \"X nl 'CoÃ¶rdinaat?'\",");
            TABMessungenBerechnen.Add("    \"X pl 'Wspolrzedne?'\",");
            TABMessungenBerechnen.Add("    \"X pt 'Coordenada?'\",");
            TABMessungenBerechnen.Add("    \"X sv 'KOORDINAT ?'\",");
            TABMessungenBerechnen.Add("    \"Y de 'Koordinate?'\",");
            TABMessungenBerechnen.Add("    \"Y en 'Coordinate?'\",");
            TABMessungenBerechnen.Add("    \"Y cs 'SOURADNICE?'\",");
            TABMessungenBerechnen.Add("    \"Y fr 'CoordonnÃ©e?'\",");
            TABMessungenBerechnen.Add("    \"Y da 'KOORDINAT ?'\",");
            TABMessungenBerechnen.Add("    \"Y es 'Â¿Coordenada?'\",");
            TABMessungenBerechnen.Add("    \"Y fi 'KOORDINAATIT?'\",");
            TABMessungenBerechnen.Add("    \"Y hu 'KoordinÃ¡ta?'\",");
            TABMessungenBerechnen.Add("    \"Y it 'Coordinate?'\",");
            TABMessungenBerechnen.Add("    \"Y nl 'CoÃ¶rdinaat?'\",");
            TABMessungenBerechnen.Add("    \"Y pl 'Wspolrzedne?'\",");
            TABMessungenBerechnen.Add("    \"Y pt 'Coordenada?'\",");
            TABMessungenBerechnen.Add("    \"Y sv 'KOORDINAT ?'\",");
            TABMessungenBerechnen.Add("    \"Z de 'Koordinate?'\",");
            TABMessungenBerechnen.Add("    \"Z en 'Coordinate?'\",");
            TABMessungenBerechnen.Add("    \"Z cs 'SOURADNICE?'\",");
            TABMessungenBerechnen.Add("    \"Z fr 'CoordonnÃ©e?'\",");
            TABMessungenBerechnen.Add("    \"Z da 'KOORDINAT ?'\",");
            TABMessungenBerechnen.Add("    \"Z es 'Â¿Coordenada?'\",");
            TABMessungenBerechnen.Add("    \"Z fi 'KOORDINAATIT?'\",");
            TABMessungenBerechnen.Add("    \"Z hu 'KoordinÃ¡ta?'\",");
            TABMessungenBerechnen.Add("    \"Z it 'Coordinate?'\",");
            TABMessungenBerechnen.Add("    \"Z nl 'CoÃ¶rdinaat?'\",");
            TABMessungenBerechnen.Add("    \"Z pl 'Wspolrzedne?'\",");
            TABMessungenBerechnen.Add("    \"Z pt 'Coordenada?'\",");
            TABMessungenBerechnen.Add("    \"Z sv 'KOORDINAT ?'\",");
            TABMessungenBerechnen.Add("    \"A de 'Koordinate?'\",");
            TABMessungenBerechnen.Add("    \"A en 'Coordinate?'\",");
            TABMessungenBerechnen.Add("    \"A cs 'SOURADNICE?'\",");
            TABMessungenBerechnen.Add("    \"A fr 'CoordonnÃ©e?'\",");
            TABMessungenBerechnen.Add("    \"A da 'KOORDINAT ?'\",");
            TABMessungenBerechnen.Add("    \"A es 'Â¿Coordenada?'\",");
            TABMessungenBerechnen.Add("    \"A fi 'KOORDINAATIT?'\",");
            TABMessungenBerechnen.Add("    \"A hu 'KoordinÃ¡ta?'\",");
            TABMessungenBerechnen.Add("    \"A it 'Coordinate?'\",");
            TABMessungenBerechnen.Add("    \"A nl 'CoÃ¶rdinaat?'\",");
            TABMessungenBerechnen.Add("    \"A pl 'Wspolrzedne?'\",");
            TABMessungenBerechnen.Add("    \"A pt 'Coordenada?'\",");
            TABMessungenBerechnen.Add("    \"A sv 'KOORDINAT ?'\",");
            TABMessungenBerechnen.Add("    \"C de 'Koordinate?'\",");
            TABMessungenBerechnen.Add("    \"C en 'Coordinate?'\",");
            TABMessungenBerechnen.Add("    \"C cs 'SOURADNICE?'\",");
            TABMessungenBerechnen.Add("    \"C fr 'CoordonnÃ©e?'\",");
            TABMessungenBerechnen.Add("    \"C da 'KOORDINAT ?'\",");
            TABMessungenBerechnen.Add("    \"C es 'Â¿Coordenada?'\",");
            TABMessungenBerechnen.Add("    \"C fi 'KOORDINAATIT?'\",");
            TABMessungenBerechnen.Add("    \"C hu 'KoordinÃ¡ta?'\",");
            TABMessungenBerechnen.Add("    \"C it 'Coordinate?'\",");
            TABMessungenBerechnen.Add("    \"C nl 'CoÃ¶rdinaat?'\",");
            TABMessungenBerechnen.Add("    \"C pl 'Wspolrzedne?'\",");
            TABMessungenBerechnen.Add("    \"C pt 'Coordenada?'\",");
            TABMessungenBerechnen.Add("    \"C sv 'KOORDINAT ?'\",");
            TABMessungenBerechnen.Add("    \"DOC de 'Bemerkung'\",");
            TABMessungenBerechnen.Add("    \"DOC en 'Remark'\",");
            TABMessungenBerechnen.Add("    \"DOC cs 'Remark'\",");
            TABMessungenBerechnen.Add("    \"DOC fr 'Remark'\",");
            TABMessungenBerechnen.Add("    \"DOC da 'Remark'\",");
            TABMessungenBerechnen.Add("    \"DOC es 'Remark'\",");
            TABMessungenBerechnen.Add("    \"DOC fi 'Remark'\",");
            TABMessungenBerechnen.Add("    \"DOC hu 'Remark'\",");
            TABMessungenBerechnen.Add("    \"DOC it 'Remark'\",");
            TABMessungenBerechnen.Add("    \"DOC nl 'Remark'\",");
            TABMessungenBerechnen.Add("    \"DOC pl 'Remark'\",");
            TABMessungenBerechnen.Add("    \"DOC pt 'Remark'\",");
            TABMessungenBerechnen.Add("    \"DOC sv 'Remark'\"");
            TABMessungenBerechnen.Add("  ]");
            TABMessungenBerechnen.Add(")");
            // The header row pads "NR" to 10 characters, the width of the NR column, before the
            // padded column names.
            TABMessungenBerechnen.Add(("NR").PadRight(10, ' ') + TABHeader);

            count = 1;
            foreach (DatenModell.Messpunkt Messpunkte in data.MesspunktListe)
            {
                // Each row is the point number padded with spaces to the full header width. With
                // seven columns this is 10 + 7 × 13 = 101, so row "1" is followed by 100 spaces.
                anzalhLeerzeichen = ("NR".PadRight(10, ' ') + TABHeader).Length;
                TABMessungenBerechnen.Add(("" + count).PadRight(anzalhLeerzeichen, ' '));
                count++;
            }
            TABMessungenBerechnen.Add("[END]");
            // In text mode the main table is built but not written.
            if (DatenModell.globalConfigHeidenhain.ErgebnissAusgabeInTabOderText == false)
            {
                File.WriteAllLines(savePath + "\\" + TABName, TABMessungenBerechnen.ToArray());
            }

            // Second table, built in the same way under "<name>_calc.tab".
            List<string> TABMessungenBerechnen1 = new List<string>();
            TABMessungenBerechnen1.Add("BEGIN " + PRGName + "_calc.tab MM");
            TABMessungenBerechnen1.Add("TableDescription (");
            TABMessungenBerechnen1.Add("  columns:= [");
            TABMessungenBerechnen1.Add("    CfgColumnDescription (");
            TABMessungenBerechnen1.Add("      key:=\"NR\",");
            TABMessungenBerechnen1.Add("      width:=10,");
            TABMessungenBerechnen1.Add("      unit:=DEC,");
            TABMessungenBerechnen1.Add("      initial:=\"0\",");
            TABMessungenBerechnen1.Add("      minimum:=\"0\",");
            TABMessungenBerechnen1.Add("      maximum:=\"999999999\",");
            TABMessungenBerechnen1.Add("      unique:=TRUE,");
            TABMessungenBerechnen1.Add("      readonly:=TRUE");
            TABMessungenBerechnen1.Add("    ),");

            // The _calc list has nine columns, so the last comma is dropped at count 8.
            index = TABEintraegeKalibrieren.Count() - 1;
            count = 0;
            foreach (string Eingabe in TABEintraegeKalibrieren)
            {
                TABMessungenBerechnen1.Add("    CfgColumnDescription (");
                TABMessungenBerechnen1.Add("      key:=\"" + Eingabe + "\",");
                TABMessungenBerechnen1.Add("      width:=13,");
                TABMessungenBerechnen1.Add("      unit:=LENGTH,");
                TABMessungenBerechnen1.Add("      minimum:=\"-99999.99999\",");
                TABMessungenBerechnen1.Add("      maximum:=\"+99999.99999\",");
                TABMessungenBerechnen1.Add("      unique:=FALSE,");
                TABMessungenBerechnen1.Add("      unitIsInch:=FALSE");

                string Zwischenstring = "    ),";
                string Zwischenstringige = "    )"; // hier das letzte Element ohne komma

                if (count < index)
                {
                    TABMessungenBerechnen1.Add(Zwischenstring);
                }
                else if (count == index)
                {
                    TABMessungenBerechnen1.Add(Zwischenstringige);
                }
                // Appends to the second header ref, which export passes as TABHeaderMessen.
                TABHeaderBerechnen = TABHeaderBerechnen + Eingabe.PadRight(13, ' ');
                count++;
            }


            TABMessungenBerechnen1.Add("  ],");
            TABMessungenBerechnen1.Add("  primaryKey:=\"NR\",");
            TABMessungenBerechnen1.Add("  columnText:= [");
            TABMessungenBerechnen1.Add("    \"X de 'Koordinate?'\",");
            TABMessungenBerechnen1.Add("    \"X en 'Coordinate?'\",");
            TABMessungenBerechnen1.Add("    \"X cs 'SOURADNICE?'\",");
            TABMessungenBerechnen1.Add("    \"X fr 'CoordonnÃ©e?'\",");
            TABMessungenBerechnen1.Add("    \"X da 'KOORDINAT ?'\",");
            TABMessungenBerechnen1.Add("    \"X es 'Â¿Coordenada?'\",");
            TABMessungenBerechnen1.Add("    \"X fi 'KOORDINAATIT?'\",");
            TABMessungenBerechnen1.Add("    \"X hu 'KoordinÃ¡ta?'\",");
            TABMessungenBerechnen1.Add("    \"X it 'Coordinate?'\",");
            TABMessungenBerechnen1.Add("    \"X nl 'CoÃ¶rdinaat?'\",");
            TABMessungenBerechnen1.Add("    \"X pl 'Wspolrzedne?'\",");
            TABMessungenBerechnen1.Add("    \"X pt 'Coordenada?'\",");
            TABMessungenBerechnen1.Add("    \"X sv 'KOORDINAT ?'\",");
            TABMessungenBerechnen1.Add("    \"Y de 'Koordinate?'\",");
            TABMessungenBerechnen1.Add("    \"Y en 'Coordinate?'\",");
            TABMessungenBerechnen1.Add("    \"Y cs 'SOURADNICE?'\",");
            TABMessungenBerechnen1.Add("    \"Y fr 'CoordonnÃ©e?'\",");
            TABMessungenBerechnen1.Add("    \"Y da 'KOORDINAT ?'\",");
            TABMessungenBerechnen1.Add("    \"Y es 'Â¿Coordenada?'\",");
            TABMessungenBerechnen1.Add("    \"Y fi 'KOORDINAATIT?'\",");
            TABMessungenBerechnen1.Add("    \"Y hu 'KoordinÃ¡ta?'\",");
            TABMessungenBerechnen1.Add("    \"Y it 'Coordinate?'\",");
            TABMessungenBerechnen1.Add("    \"Y nl 'CoÃ¶rdinaat?'\",");
            TABMessungenBerechnen1.Add("    \"Y pl 'Wspolrzedne?'\",");
            TABMessungenBerechnen1.Add("    \"Y pt 'Coordenada?'\",");
            TABMessungenBerechnen1.Add("    \"Y sv 'KOORDINAT ?'\",");
            TABMessungenBerechnen1.Add("    \"Z de 'Koordinate?'\",");
            TABMessungenBerechnen1.Add("    \"Z en 'Coordinate?'\",");
            TABMessungenBerechnen1.Add("    \"Z cs 'SOURADNICE?'\",");
            TABMessungenBerechnen1.Add("    \"Z fr 'CoordonnÃ©e?'\",");
            TABMessungenBerechnen1.Add("    \"Z da 'KOORDINAT ?'\",");
            TABMessungenBerechnen1.Add("    \"Z es 'Â¿Coordenada?'\",");
            TABMessungenBerechnen1.Add("    \"Z fi 'KOORDINAATIT?'\",");
            TABMessungenBerechnen1.Add("    \"Z hu 'KoordinÃ¡ta?'\",");
            TABMessungenBerechnen1.Add("    \"Z it 'Coordinate?'\",");
            TABMessungenBerechnen1.Add("    \"Z nl 'CoÃ¶rdinaat?'\",");
            TABMessungenBerechnen1.Add("    \"Z pl 'Wspolrzedne?'\",");
            TABMessungenBerechnen1.Add("    \"Z pt 'Coordenada?'\",");
            TABMessungenBerechnen1.Add("    \"Z sv 'KOORDINAT ?'\",");
            TABMessungenBerechnen1.Add("    \"A de 'Koordinate?'\",");
            TABMessungenBerechnen1.Add("    \"A en 'Coordinate?'\",");
            TABMessungenBerechnen1.Add("    \"A cs 'SOURADNICE?'\",");
            TABMessungenBerechnen1.Add("    \"A fr 'CoordonnÃ©e?'\",");
            TABMessungenBerechnen1.Add("    \"A da 'KOORDINAT ?'\",");
            TABMessungenBerechnen1.Add("    \"A es 'Â¿Coordenada?'\",");
            TABMessungenBerechnen1.Add("    \"A fi 'KOORDINAATIT?'\",");
            TABMessungenBerechnen1.Add("    \"A hu 'KoordinÃ¡ta?'\",");
            TABMessungenBerechnen1.Add("    \"A it 'Coordinate?'\",");
            TABMessungenBerechnen1.Add("    \"A nl 'CoÃ¶rdinaat?'\",");
            TABMessungenBerechnen1.Add("    \"A pl 'Wspolrzedne?'\",");
            TABMessungenBerechnen1.Add("    \"A pt 'Coordenada?'\",");
            TABMessungenBerechnen1.Add("    \"A sv 'KOORDINAT ?'\",");
            TABMessungenBerechnen1.Add("    \"C de 'Koordinate?'\",");
            TABMessungenBerechnen1.Add("    \"C en 'Coordinate?'\",");
            TABMessungenBerechnen1.Add("    \"C cs 'SOURADNICE?'\",");
            TABMessungenBerechnen1.Add("    \"C fr 'CoordonnÃ©e?'\",");
            TABMessungenBerechnen1.Add("    \"C da 'KOORDINAT ?'\",");
            TABMessungenBerechnen1.Add("    \"C es 'Â¿Coordenada?'\",");
            TABMessungenBerechnen1.Add("    \"C fi 'KOORDINAATIT?'\",");
            TABMessungenBerechnen1.Add("    \"C hu 'KoordinÃ¡ta?'\",");
            TABMessungenBerechnen1.Add("    \"C it 'Coordinate?'\",");
            TABMessungenBerechnen1.Add("    \"C nl 'CoÃ¶rdinaat?'\",");
            TABMessungenBerechnen1.Add("    \"C pl 'Wspolrzedne?'\",");
            TABMessungenBerechnen1.Add("    \"C pt 'Coordenada?'\",");
            TABMessungenBerechnen1.Add("    \"C sv 'KOORDINAT ?'\",");
            TABMessungenBerechnen1.Add("    \"DOC de 'Bemerkung'\",");
            TABMessungenBerechnen1.Add("    \"DOC en 'Remark'\",");
            TABMessungenBerechnen1.Add("    \"DOC cs 'Remark'\",");
            TABMessungenBerechnen1.Add("    \"DOC fr 'Remark'\",");
            TABMessungenBerechnen1.Add("    \"DOC da 'Remark'\",");
            TABMessungenBerechnen1.Add("    \"DOC es 'Remark'\",");
            TABMessungenBerechnen1.Add("    \"DOC fi 'Remark'\",");
            TABMessungenBerechnen1.Add("    \"DOC hu 'Remark'\",");
            TABMessungenBerechnen1.Add("    \"DOC it 'Remark'\",");
            TABMessungenBerechnen1.Add("    \"DOC nl 'Remark'\",");
            TABMessungenBerechnen1.Add("    \"DOC pl 'Remark'\",");
            TABMessungenBerechnen1.Add("    \"DOC pt 'Remark'\",");
            TABMessungenBerechnen1.Add("    \"DOC sv 'Remark'\"");
            TABMessungenBerechnen1.Add("  ]");
            TABMessungenBerechnen1.Add(")");
            // Header row for the nine _calc columns.
            TABMessungenBerechnen1.Add(("NR").PadRight(10, ' ') + TABHeaderBerechnen);

            count = 1;
            foreach (DatenModell.Messpunkt Messpunkte in data.MesspunktListe)
            {
                // Rows are padded to 10 + 9 × 13 = 127 characters and numbered from 1, matching
                // the counter that export starts at 1 for "tnc640".
                anzalhLeerzeichen = ("NR".PadRight(10, ' ') + TABHeaderBerechnen).Length;
                TABMessungenBerechnen1.Add(("" + count).PadRight(anzalhLeerzeichen, ' '));
                count++;
            }
            TABMessungenBerechnen1.Add("[END]");
            // Same condition as the main table: both files are written, or neither is.
            if (DatenModell.globalConfigHeidenhain.ErgebnissAusgabeInTabOderText == false)
            {
                File.WriteAllLines(savePath + "\\" + TABNameBerechnung, TABMessungenBerechnen1.ToArray());
            }
        }

        /// <summary>
        /// Writes the sphere table that the calibration loop fills through schreibeTabellenaufruf.
        /// Unlike the result tables it is written regardless of ErgebnissAusgabeInTabOderText. Rows
        /// are 0-based for "tnc530" and 1-based otherwise.
        /// </summary>
        private static void createTab(DatenModell.MessProjekt data, string savePath, string MatrixTabellenName, string hhFormat)
        {
            // Twelve column keys, matching the TABWRITE names in schreibeTabellenaufruf. The
            // second list supplies, position by position, the German dialog texts for the older
            // layout.
            List<string> TABEintraegeKalibrieren = new List<string>() { "XS", "YS", "ZS", "XV", "YV", "ZV", "XI", "YI", "ZI", "TR", "TL", "XX" };
            List<string> TABEintraegeMessen = new List<string>() { "X", "Y", "Z", "VX", "VY", "VZ", "RX", "RY", "RZ", "TRAD", "TLEN", "XX" };
            string TABHeaderKalibrieren = string.Join(" ", TABEintraegeKalibrieren.ToArray());

            string TABHeaderMessen = "";

            // Older layout: same per-column block as the two 530 result writers, under the
            // configured table name.
            if (hhFormat.ToLower() == "tnc530")
            {
                List<string> heidenhain = new List<string>();
                heidenhain.Add("BEGIN " + MatrixTabellenName);
                heidenhain.Add("#STRUCTBEGIN");
                int count = 0;
                foreach (string Eingabe in TABEintraegeKalibrieren)
                {
                    heidenhain.Add("NAME = " + Eingabe);
                    heidenhain.Add("  TYPE = N");
                    heidenhain.Add("  WIDTH = 10");
                    heidenhain.Add("  DEC = 5");
                    heidenhain.Add("      DIA-ENGLISH = Name ?");
                    // Reads the second list at the column's position, so both lists must have the
                    // same length or the lookup runs past its end.
                    heidenhain.Add("      DIA-GERMAN = " + TABEintraegeMessen[count]);
                    heidenhain.Add("      DIA-CZECH = Jmeno ?");
                    heidenhain.Add("      DIA-FRENCH = Nom ?");
                    heidenhain.Add("      DIA-ITALIAN = Nome ?");
                    heidenhain.Add("      DIA-SPANISH = ¿ Nombre ?");
                    heidenhain.Add("      DIA-PORTUGUE = Nome ?");
                    heidenhain.Add("      DIA-SWEDISH = Namn ?");
                    heidenhain.Add("      DIA-DANISH = Nimi ?");
                    heidenhain.Add("      DIA-FINNISH = Nimi ?");
                    heidenhain.Add("      DIA-DUTCH = Naam ?");
                    heidenhain.Add("      DIA-POLISH = Nazwa ?");
                    heidenhain.Add("      DIA-HUNGARIA = Neve ? ");
                    TABHeaderMessen = TABHeaderMessen + Eingabe + " ";
                    count++;
                }
                heidenhain.Add("#STRUCTEND");
                // Header "NR" followed by the space-separated keys with a trailing space.
                heidenhain.Add("NR " + TABHeaderMessen);
                count = 0;
                // Rows 0 to n−1, one per point, matching the calibration counter that starts at 0
                // for "tnc530".
                foreach (DatenModell.Messpunkt Messpunkte in data.MesspunktListe)
                {
                    heidenhain.Add("" + count);
                    count++;
                }

                heidenhain.Add("[END]");


                // Written under MatrixTabellenName, the configured name plus ".Tab", in the
                // program's folder.
                File.WriteAllLines(savePath + "\\" + MatrixTabellenName, heidenhain.ToArray());
            }
            else
            {
                // Every format other than "tnc530" gets the TableDescription layout with padded,
                // 1-based rows.
                List<string> TABMessungenBerechnen = new List<string>();
                TABMessungenBerechnen.Add("BEGIN " + MatrixTabellenName + " MM");
                TABMessungenBerechnen.Add("TableDescription (");
                TABMessungenBerechnen.Add("  columns:= [");
                TABMessungenBerechnen.Add("    CfgColumnDescription (");
                TABMessungenBerechnen.Add("      key:=\"NR\",");
                TABMessungenBerechnen.Add("      width:=10,");
                TABMessungenBerechnen.Add("      unit:=DEC,");
                TABMessungenBerechnen.Add("      initial:=\"0\",");
                TABMessungenBerechnen.Add("      minimum:=\"0\",");
                TABMessungenBerechnen.Add("      maximum:=\"999999999\",");
                TABMessungenBerechnen.Add("      unique:=TRUE,");
                TABMessungenBerechnen.Add("      readonly:=TRUE");
                TABMessungenBerechnen.Add("    ),");

                int count = 0;
                // The comma logic counts over the second list while iterating the first. Both hold
                // twelve names, so the last key still closes without a comma.
                int index = TABEintraegeMessen.Count() - 1;

                foreach (string Eingabe in TABEintraegeKalibrieren)
                {
                    TABMessungenBerechnen.Add("    CfgColumnDescription (");
                    TABMessungenBerechnen.Add("      key:=\"" + Eingabe + "\",");
                    TABMessungenBerechnen.Add("      width:=13,");
                    TABMessungenBerechnen.Add("      unit:=LENGTH,");
                    TABMessungenBerechnen.Add("      minimum:=\"-99999.99999\",");
                    TABMessungenBerechnen.Add("      maximum:=\"+99999.99999\",");
                    TABMessungenBerechnen.Add("      unique:=FALSE,");
                    TABMessungenBerechnen.Add("      unitIsInch:=FALSE");

                    string Zwischenstring = "    ),";
                    string Zwischenstringige = "    )"; // hier das letzte Element ohne komma

                    if (count < index)
                    {
                        TABMessungenBerechnen.Add(Zwischenstring);
                    }
                    else if (count == index)
                    {
                        TABMessungenBerechnen.Add(Zwischenstringige);
                    }
                    // Keys padded to 13 characters; twelve columns give a row width of 10 + 12 ×
                    // 13 = 166.
                    TABHeaderMessen = TABHeaderMessen + Eingabe.PadRight(13, ' ');
                    count++;
                }

                TABMessungenBerechnen.Add("  ],");
                TABMessungenBerechnen.Add("  primaryKey:=\"NR\",");
                TABMessungenBerechnen.Add("  columnText:= [");
                TABMessungenBerechnen.Add("    \"X de 'Koordinate?'\",");
                TABMessungenBerechnen.Add("    \"X en 'Coordinate?'\",");
                TABMessungenBerechnen.Add("    \"X cs 'SOURADNICE?'\",");
                TABMessungenBerechnen.Add("    \"X fr 'CoordonnÃ©e?'\",");
                TABMessungenBerechnen.Add("    \"X da 'KOORDINAT ?'\",");
                TABMessungenBerechnen.Add("    \"X es 'Â¿Coordenada?'\",");
                TABMessungenBerechnen.Add("    \"X fi 'KOORDINAATIT?'\",");
                TABMessungenBerechnen.Add("    \"X hu 'KoordinÃ¡ta?'\",");
                TABMessungenBerechnen.Add("    \"X it 'Coordinate?'\",");
                TABMessungenBerechnen.Add("    \"X nl 'CoÃ¶rdinaat?'\",");
                TABMessungenBerechnen.Add("    \"X pl 'Wspolrzedne?'\",");
                TABMessungenBerechnen.Add("    \"X pt 'Coordenada?'\",");
                TABMessungenBerechnen.Add("    \"X sv 'KOORDINAT ?'\",");
                TABMessungenBerechnen.Add("    \"Y de 'Koordinate?'\",");
                TABMessungenBerechnen.Add("    \"Y en 'Coordinate?'\",");
                TABMessungenBerechnen.Add("    \"Y cs 'SOURADNICE?'\",");
                TABMessungenBerechnen.Add("    \"Y fr 'CoordonnÃ©e?'\",");
                TABMessungenBerechnen.Add("    \"Y da 'KOORDINAT ?'\",");
                TABMessungenBerechnen.Add("    \"Y es 'Â¿Coordenada?'\",");
                TABMessungenBerechnen.Add("    \"Y fi 'KOORDINAATIT?'\",");
                TABMessungenBerechnen.Add("    \"Y hu 'KoordinÃ¡ta?'\",");
                TABMessungenBerechnen.Add("    \"Y it 'Coordinate?'\",");
                TABMessungenBerechnen.Add("    \"Y nl 'CoÃ¶rdinaat?'\",");
                TABMessungenBerechnen.Add("    \"Y pl 'Wspolrzedne?'\",");
                TABMessungenBerechnen.Add("    \"Y pt 'Coordenada?'\",");
                TABMessungenBerechnen.Add("    \"Y sv 'KOORDINAT ?'\",");
                TABMessungenBerechnen.Add("    \"Z de 'Koordinate?'\",");
                TABMessungenBerechnen.Add("    \"Z en 'Coordinate?'\",");
                TABMessungenBerechnen.Add("    \"Z cs 'SOURADNICE?'\",");
                TABMessungenBerechnen.Add("    \"Z fr 'CoordonnÃ©e?'\",");
                TABMessungenBerechnen.Add("    \"Z da 'KOORDINAT ?'\",");
                TABMessungenBerechnen.Add("    \"Z es 'Â¿Coordenada?'\",");
                TABMessungenBerechnen.Add("    \"Z fi 'KOORDINAATIT?'\",");
                TABMessungenBerechnen.Add("    \"Z hu 'KoordinÃ¡ta?'\",");
                TABMessungenBerechnen.Add("    \"Z it 'Coordinate?'\",");
                TABMessungenBerechnen.Add("    \"Z nl 'CoÃ¶rdinaat?'\",");
                TABMessungenBerechnen.Add("    \"Z pl 'Wspolrzedne?'\",");
                TABMessungenBerechnen.Add("    \"Z pt 'Coordenada?'\",");
                TABMessungenBerechnen.Add("    \"Z sv 'KOORDINAT ?'\",");
                TABMessungenBerechnen.Add("    \"A de 'Koordinate?'\",");
                TABMessungenBerechnen.Add("    \"A en 'Coordinate?'\",");
                TABMessungenBerechnen.Add("    \"A cs 'SOURADNICE?'\",");
                TABMessungenBerechnen.Add("    \"A fr 'CoordonnÃ©e?'\",");
                TABMessungenBerechnen.Add("    \"A da 'KOORDINAT ?'\",");
                TABMessungenBerechnen.Add("    \"A es 'Â¿Coordenada?'\",");
                TABMessungenBerechnen.Add("    \"A fi 'KOORDINAATIT?'\",");
                TABMessungenBerechnen.Add("    \"A hu 'KoordinÃ¡ta?'\",");
                TABMessungenBerechnen.Add("    \"A it 'Coordinate?'\",");
                TABMessungenBerechnen.Add("    \"A nl 'CoÃ¶rdinaat?'\",");
                TABMessungenBerechnen.Add("    \"A pl 'Wspolrzedne?'\",");
                TABMessungenBerechnen.Add("    \"A pt 'Coordenada?'\",");
                TABMessungenBerechnen.Add("    \"A sv 'KOORDINAT ?'\",");
                TABMessungenBerechnen.Add("    \"C de 'Koordinate?'\",");
                TABMessungenBerechnen.Add("    \"C en 'Coordinate?'\",");
                TABMessungenBerechnen.Add("    \"C cs 'SOURADNICE?'\",");
                TABMessungenBerechnen.Add("    \"C fr 'CoordonnÃ©e?'\",");
                TABMessungenBerechnen.Add("    \"C da 'KOORDINAT ?'\",");
                TABMessungenBerechnen.Add("    \"C es 'Â¿Coordenada?'\",");
                TABMessungenBerechnen.Add("    \"C fi 'KOORDINAATIT?'\",");
                TABMessungenBerechnen.Add("    \"C hu 'KoordinÃ¡ta?'\",");
                TABMessungenBerechnen.Add("    \"C it 'Coordinate?'\",");
                TABMessungenBerechnen.Add("    \"C nl 'CoÃ¶rdinaat?'\",");
                TABMessungenBerechnen.Add("    \"C pl 'Wspolrzedne?'\",");
                TABMessungenBerechnen.Add("    \"C pt 'Coordenada?'\",");
                TABMessungenBerechnen.Add("    \"C sv 'KOORDINAT ?'\",");
                TABMessungenBerechnen.Add("    \"DOC de 'Bemerkung'\",");
                TABMessungenBerechnen.Add("    \"DOC en 'Remark'\",");
                TABMessungenBerechnen.Add("    \"DOC cs 'Remark'\",");
                TABMessungenBerechnen.Add("    \"DOC fr 'Remark'\",");
                TABMessungenBerechnen.Add("    \"DOC da 'Remark'\",");
                TABMessungenBerechnen.Add("    \"DOC es 'Remark'\",");
                TABMessungenBerechnen.Add("    \"DOC fi 'Remark'\",");
                TABMessungenBerechnen.Add("    \"DOC hu 'Remark'\",");
                TABMessungenBerechnen.Add("    \"DOC it 'Remark'\",");
                TABMessungenBerechnen.Add("    \"DOC nl 'Remark'\",");
                TABMessungenBerechnen.Add("    \"DOC pl 'Remark'\",");
                TABMessungenBerechnen.Add("    \"DOC pt 'Remark'\",");
                TABMessungenBerechnen.Add("    \"DOC sv 'Remark'\"");
                TABMessungenBerechnen.Add("  ]");
                TABMessungenBerechnen.Add(")");
                // Header row: "NR" padded to 10, then the padded keys.
                TABMessungenBerechnen.Add(("NR").PadRight(10, ' ') + TABHeaderMessen);

                // Rows numbered 1 to n, matching the calibration counter that starts at 1 for
                // "tnc640".
                count = 1;
                int anzalhLeerzeichen = 0;
                foreach (DatenModell.Messpunkt Messpunkte in data.MesspunktListe)
                {
                    anzalhLeerzeichen = ("NR".PadRight(10, ' ') + TABHeaderMessen).Length;
                    TABMessungenBerechnen.Add(("" + count).PadRight(anzalhLeerzeichen, ' '));
                    count++;
                }
                TABMessungenBerechnen.Add("[END]");
                // Written unconditionally, replacing any earlier sphere table of the same name in
                // the program's folder.
                File.WriteAllLines(savePath + "\\" + MatrixTabellenName, TABMessungenBerechnen.ToArray());
            }
        }


    }
}
