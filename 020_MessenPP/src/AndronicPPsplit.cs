/*
 * Produces two Andron probing programs from one MessProjekt: a calibration program probing a
 * calibration sphere, saved as '<name>_cal<ext>' next to the target, and the workpiece measuring
 * program itself. The calibration loop runs first and reuses each Messpunkt's normal to probe the
 * matching point on the sphere. The workpiece loop then probes the real surface points in the same
 * order and with the same approach and probe-vector math. Both programs log to the same
 * '<name>.log' under FesterAusgabePfad. A single probe is required: a Messpunkt with a different
 * TasterName throws before either file is written.
 */
namespace MessenPP
{
    using DatenModell;
    using System;
    using System.Collections.Generic;
    using System.Globalization;
    using System.IO;

    public class AndronicPPsplit : IPP
    {
        public void export(string filename, MessProjekt data)
        {
            NumberFormatInfo provider = new NumberFormatInfo();
            provider.NumberDecimalSeparator = ".";
            string fileNameWithoutExtension = Path.GetFileNameWithoutExtension(filename);
            // For 'C:\p\part.nc' this yields program name 'part_cal' and, below, the path
            // 'C:\p\part_cal.nc'. The backslash is joined by hand rather than with Path.Combine.
            string kalibrierProgrammName = fileNameWithoutExtension + "_cal";
            string directoryName = Path.GetDirectoryName(filename);
            string extension = Path.GetExtension(filename);
            string kalibrierDateiPfad = directoryName + @"\" + kalibrierProgrammName + extension;
            string formatstring = "0.000";
            // Indexing the first point throws on an empty list before anything is written. Its
            // TasterName is the single probe that every other point has to match.
            Messpunkt messpunkt = data.MesspunktListe[0];
            string tasterName = messpunkt.CurrentTaster.TasterName;
            // This initial safety height is only used by the automatic sphere-zeroing block. The
            // calibration loop overwrites it per point before its own moves.
            double sicherheitsHoeheZ = globalConfigAndronic.KalibrierkugelRadius + messpunkt.Anfahrlaenge_mm;
            List<string> lines = new List<string>();
            List<string> kalibrierLines = new List<string>();
            kalibrierLines.Add("%PROGRAM:" + kalibrierProgrammName);
            kalibrierLines.Add("#Para_expr");
            kalibrierLines.Add(";Probing Move Speed: F" + globalConfigAndronic.VorschubEilgang.ToString());
            kalibrierLines.Add(";Probing Safe Move Speed: F" + globalConfigAndronic.VorschubAnfahren.ToString());
            kalibrierLines.Add(";Probing Touch Speed: F" + globalConfigAndronic.VorschubMessen.ToString());
            kalibrierLines.Add("G71");
            kalibrierLines.Add("G90");
            kalibrierLines.Add("G181D1; Empty Log File");
            kalibrierLines.Add(string.Concat(new object[] { "G23 N=\"", globalConfigAndronic.FesterAusgabePfad, fileNameWithoutExtension, ".log\" P4" }));
            kalibrierLines.Add("G79");
            // The calibration program selects the sphere zero point before loading the tool. The
            // same header block, with an extra G181D1, opens the workpiece program.
            kalibrierLines.Add("G" + globalConfigAndronic.KalibrierkugelNP_G + "P" + globalConfigAndronic.Kalibrierkugel_P);
            kalibrierLines.Add(";Load Tool First");
            // The tool is loaded by the first point's probe name, such as 'T' + name + 'M06'.
            kalibrierLines.Add("T" + tasterName + "M06");
            kalibrierLines.Add(";Orientate Spindle");
            kalibrierLines.Add("M19S0");
            kalibrierLines.Add("G0G25H0");
            kalibrierLines.Add("G282 A1");
            kalibrierLines.Add("D0Z0");
            kalibrierLines.Add("X-200Y0");
            kalibrierLines.Add("D1");
            kalibrierLines.Add("G282 A0");
            // With AutomatischeNullpunktaufnahmeKalibrierKugel set, the program first measures the
            // sphere in Z and rewrites the zero point before any calibration points. Otherwise it
            // only reselects that zero point.
            if (globalConfigAndronic.AutomatischeNullpunktaufnahmeKalibrierKugel)
            {
                kalibrierLines.Add(";#################################################");
                // The Z search distance is the negated sum of MessSuchWeg and the sphere radius:
                // MessSuchWeg 3 and radius 10 give Q1=-13. It is used below as Z=Q1 in G487.
                kalibrierLines.Add("Q1=" + (-1.0 * (globalConfigAndronic.MessSuchWeg + globalConfigAndronic.KalibrierkugelRadius)).ToString(provider) + "  ;Suchweg pos/neg");
                kalibrierLines.Add("Q10=" + globalConfigAndronic.KalibrierkugelRadius.ToString(provider) + "     ;Nullpunktwert pos/neg");
                kalibrierLines.Add("Q20=" + globalConfigAndronic.KalibrierkugelNP_G + "  ;Nullpunkt");
                kalibrierLines.Add("Q21=" + globalConfigAndronic.Kalibrierkugel_P + "    ;Seite");
                kalibrierLines.Add(";#########################################################");
                kalibrierLines.Add("G" + globalConfigAndronic.KalibrierkugelNP_G + "P" + globalConfigAndronic.Kalibrierkugel_P);
                kalibrierLines.Add("G1 B0 C0 F3000");
                kalibrierLines.Add("G1X0Y0F2500");
                kalibrierLines.Add(string.Concat(new object[] { "G01Z", sicherheitsHoeheZ.ToString(formatstring, provider), "F", globalConfigAndronic.VorschubEilgang.ToString(provider) }));
                kalibrierLines.Add("G53");
                // The Z depth is the sphere radius plus the first point's approach length plus the
                // probe radius, written after 'Z-'. Radius 10, Anfahrlaenge 2, Tasterradius 1.5
                // gives Z-13.5.
                kalibrierLines.Add("G482B0.0000Z-" + (((globalConfigAndronic.KalibrierkugelRadius + messpunkt.Anfahrlaenge_mm) + messpunkt.CurrentTaster.Tasterradius_in_mm)).ToString(provider) + "D40.0000A0. R2.I270.J4.O54N5E150.");
                kalibrierLines.Add("G79");
                kalibrierLines.Add("G" + globalConfigAndronic.KalibrierkugelNP_G + "P" + globalConfigAndronic.Kalibrierkugel_P);
                kalibrierLines.Add(string.Concat(new object[] { "G01Z", sicherheitsHoeheZ.ToString(formatstring, provider), "F", globalConfigAndronic.VorschubEilgang.ToString(provider) }));
                kalibrierLines.Add("G1X0Y0F2500");
                kalibrierLines.Add("G53");
                kalibrierLines.Add(";Z-Nullpunkt");
                // The measuring move reads its distance and zero-point selection from the Q
                // variables set above, so those Q lines have to come before it.
                kalibrierLines.Add("G487 X0.000 Y0.000 Z=Q1 E150.000 O=Q20 N=Q21 A0 B0 C1 D0 R1");
                kalibrierLines.Add("G79");
                kalibrierLines.Add("G783,0 D9 O=Q20 N=Q21 K2 R2005");
                // The line before names register 2005 with R2005, and this and the next line read
                // it back as FKV[2005]. Q30 is that value minus the sphere radius from Q10, and it
                // is passed to the following G783 as L=Q30.
                kalibrierLines.Add("G1 Z=FKV[2005]+50");
                kalibrierLines.Add("Q30=FKV[2005]-Q10");
                kalibrierLines.Add("G783,0 D5 O=Q20 N=Q21 K2 L=Q30");
                // The zero point is reselected after it is rewritten so the calibration points use
                // the updated value.
                kalibrierLines.Add("G" + globalConfigAndronic.KalibrierkugelNP_G + "P" + globalConfigAndronic.Kalibrierkugel_P);
                kalibrierLines.Add(";#########################################################");
            }
            else
            {
                kalibrierLines.Add("G" + globalConfigAndronic.KalibrierkugelNP_G + "P" + globalConfigAndronic.Kalibrierkugel_P);
            }
            int iPointCounter = 1;
            bool anfahrenAnKalibrierpunktSchonWegBenutzt = false;
            foreach (Messpunkt messpunkt2 in data.MesspunktListe)
            {
                // The calibration target lies on the sphere surface in the direction of the
                // point's normal. With normal (0,0,1) and radius 10 it is (0,0,10) relative to the
                // sphere zero point.
                double kalibrierX = messpunkt2.X_NormVector_Rel * globalConfigAndronic.KalibrierkugelRadius;
                double kalibrierY = messpunkt2.Y_NormVector_Rel * globalConfigAndronic.KalibrierkugelRadius;
                double kalibrierZ = messpunkt2.Z_NormVector_Rel * globalConfigAndronic.KalibrierkugelRadius;
                // The per-point safety height on the sphere is the sphere radius plus the point's
                // SicherheitsEbene, for example 10 + 5 = 15.
                sicherheitsHoeheZ = globalConfigAndronic.KalibrierkugelRadius + messpunkt2.SicherheitsEbene;
                double anfahrlaenge_mm = messpunkt2.Anfahrlaenge_mm;
                double toolDurchmesser = messpunkt2.CurrentTaster.Tasterradius_in_mm * 2.0;
                // Same offset rule as for the workpiece, starting from the sphere point. With
                // kalibrierX 10, normal X 1, Anfahrlaenge 2 and Tasterradius 1.5 the centre X is
                // 13.5.
                double kugelMittelpunktX = kalibrierX + (messpunkt2.X_NormVector_Rel * anfahrlaenge_mm) + ((messpunkt2.X_NormVector_Rel * toolDurchmesser) * 0.5);
                double kugelMittelpunktY = kalibrierY + (messpunkt2.Y_NormVector_Rel * anfahrlaenge_mm) + ((messpunkt2.Y_NormVector_Rel * toolDurchmesser) * 0.5);
                double kugelMittelpunktZ = (kalibrierZ + (messpunkt2.Z_NormVector_Rel * anfahrlaenge_mm)) + ((messpunkt2.Z_NormVector_Rel * toolDurchmesser) * 0.5);
                double toolAbtastPunktZ = kugelMittelpunktZ - (toolDurchmesser * 0.5);
                double kalibrierPunktX = kalibrierX + (messpunkt2.X_NormVector_Rel * anfahrlaenge_mm);
                double kalibrierPunktY = kalibrierY + (messpunkt2.Y_NormVector_Rel * anfahrlaenge_mm);
                // The probe vector is identical to the workpiece loop's: against the normal, with
                // length approach length plus MessSuchWeg.
                double antastX = messpunkt2.X_NormVector_Rel * (anfahrlaenge_mm + globalConfigAndronic.MessSuchWeg);
                double antastY = messpunkt2.Y_NormVector_Rel * (anfahrlaenge_mm + globalConfigAndronic.MessSuchWeg);
                double antastZ = messpunkt2.Z_NormVector_Rel * (anfahrlaenge_mm + globalConfigAndronic.MessSuchWeg);
                antastX *= -1.0;
                antastY *= -1.0;
                antastZ *= -1.0;
                string aktuellerTasterName = messpunkt2.CurrentTaster.TasterName;
                // The check runs while the calibration lines are still in memory, so a probe
                // change aborts before either file is written.
                if (tasterName != aktuellerTasterName)
                {
                    throw new Exception("Tasterwechsel bei diesem Postprozessor nicht erlaubt");
                }
                // Only the first calibration point gets the approach to its start point and the
                // descent to the safety height. It also gets the optional B/C axis zeroing when
                // PpAusgabeAchsenNullstellen is set.
                if (!anfahrenAnKalibrierpunktSchonWegBenutzt)
                {
                    kalibrierLines.Add(string.Concat(new object[] { "G01X", kalibrierPunktX.ToString(formatstring, provider), "Y", kalibrierPunktY.ToString(formatstring, provider), "F", globalConfigAndronic.VorschubEilgang.ToString(provider) }));
                    kalibrierLines.Add(string.Concat(new object[] { "G01Z", sicherheitsHoeheZ.ToString(formatstring, provider), "F", globalConfigAndronic.VorschubEilgang.ToString(provider) }));
                    if (globalConfigAndronic.PpAusgabeAchsenNullstellen)
                    {
                        kalibrierLines.Add("G01B0C0F1000");
                    }
                    anfahrenAnKalibrierpunktSchonWegBenutzt = true;
                }
                kalibrierLines.Add(";Probing Calibrate beginn Point Nr. " + iPointCounter.ToString());
                kalibrierLines.Add(string.Concat(new object[] { "G01X", kugelMittelpunktX.ToString(formatstring, provider), "Y", kugelMittelpunktY.ToString(formatstring, provider), "F", globalConfigAndronic.VorschubEilgang.ToString(provider) }));
                kalibrierLines.Add(string.Concat(new object[] { "G01Z", kugelMittelpunktZ.ToString(formatstring, provider), "F", globalConfigAndronic.VorschubAnfahren.ToString(provider) }));
                kalibrierLines.Add(string.Concat(new object[] { "G01Z", toolAbtastPunktZ.ToString(formatstring, provider), "F", globalConfigAndronic.VorschubAnfahren.ToString(provider) }));
                kalibrierLines.Add(string.Concat(new object[] { "G487X", antastX.ToString(formatstring, provider), "Y", antastY.ToString(formatstring, provider), "Z", antastZ.ToString(formatstring, provider), " E", globalConfigAndronic.VorschubMessen.ToString(provider), " D0 H0 R1" }));
                kalibrierLines.Add("G79");
                // The logged values are the nominal sphere points scaled by 10000: 10 mm becomes
                // 100000. They are written to the same .log the workpiece program uses.
                kalibrierLines.Add("IKV[100]=" + (10000.0 * kalibrierX).ToString(provider));
                kalibrierLines.Add("IKV[101]=" + (10000.0 * kalibrierY).ToString(provider));
                kalibrierLines.Add("IKV[102]=" + (10000.0 * kalibrierZ).ToString(provider));
                kalibrierLines.Add(string.Concat(new object[] { "G23 P5 N=\"", globalConfigAndronic.FesterAusgabePfad, fileNameWithoutExtension, ".log\" I100" }));
                kalibrierLines.Add(string.Concat(new object[] { "G23 P5 N=\"", globalConfigAndronic.FesterAusgabePfad, fileNameWithoutExtension, ".log\" I101" }));
                kalibrierLines.Add(string.Concat(new object[] { "G23 P5 N=\"", globalConfigAndronic.FesterAusgabePfad, fileNameWithoutExtension, ".log\" I102" }));
                kalibrierLines.Add(string.Concat(new object[] { "G01Z", sicherheitsHoeheZ.ToString(formatstring, provider), "F", globalConfigAndronic.VorschubEilgang.ToString(provider) }));
                kalibrierLines.Add(";Probing Calibrate end Point Nr. " + iPointCounter.ToString());
                iPointCounter++;
            }
            kalibrierLines.Add(";Probing Calibrate end");
            kalibrierLines.Add(";Program End");
            // The calibration program ends with the same block used in both headers before its
            // M30.
            kalibrierLines.Add("G0G25H0");
            kalibrierLines.Add("G282 A1");
            kalibrierLines.Add("D0Z0");
            kalibrierLines.Add("X-200Y0");
            kalibrierLines.Add("D1");
            kalibrierLines.Add("G282 A0");
            kalibrierLines.Add("M30");
            // The workpiece program is built only after the calibration lines are complete. It is
            // still written first at the end of the method.
            lines.Add("%PROGRAM:" + fileNameWithoutExtension);
            lines.Add("#Para_expr");
            lines.Add(";Probing Move Speed: F" + globalConfigAndronic.VorschubEilgang.ToString());
            lines.Add(";Probing Safe Move Speed: F" + globalConfigAndronic.VorschubAnfahren.ToString());
            lines.Add(";Probing Touch Speed: F" + globalConfigAndronic.VorschubMessen.ToString());
            lines.Add("G71");
            lines.Add("G90");
            lines.Add(string.Concat(new object[] { "G23 N=\"", globalConfigAndronic.FesterAusgabePfad, fileNameWithoutExtension, ".log\" P4" }));
            lines.Add("G" + globalConfigAndronic.KalibrierkugelNP_G + "P" + globalConfigAndronic.Kalibrierkugel_P);
            lines.Add(";Load Tool First");
            lines.Add("T" + tasterName + "M06");
            lines.Add(";Orientate Spindle");
            lines.Add("M19S0");
            lines.Add("G0G25H0");
            lines.Add("G282 A1");
            lines.Add("D0Z0");
            lines.Add("X-200Y0");
            lines.Add("D1");
            lines.Add("G282 A0");
            // The sphere zero point is active first. The workpiece zero point from
            // WerkstueckNP_G/WerkstueckNP_P is switched to only inside the first-point block
            // below.
            lines.Add("G" + globalConfigAndronic.KalibrierkugelNP_G + "P" + globalConfigAndronic.Kalibrierkugel_P);
            // The flag and counter are reset, so the workpiece loop again treats its first point
            // as the one needing the approach block and numbers points from 1.
            anfahrenAnKalibrierpunktSchonWegBenutzt = false;
            iPointCounter = 1;
            foreach (Messpunkt messpunkt3 in data.MesspunktListe)
            {
                double toolDurchmesser = messpunkt3.CurrentTaster.Tasterradius_in_mm * 2.0;
                double anfahrlaenge_mm = messpunkt3.Anfahrlaenge_mm;
                double zmax = messpunkt3.Werkstueck.Zmax;
                double sicherheitsEbene = messpunkt3.SicherheitsEbene;
                double x_FlächenPunktRelInMillimeter = messpunkt3.X_FlächenPunktRelInMillimeter;
                double y_FlächenPunktRelInMillimeter = messpunkt3.Y_FlächenPunktRelInMillimeter;
                double z_FlächenPunktRelInMillimeter = messpunkt3.Z_FlächenPunktRelInMillimeter;
                double kugelMittelpunktX = messpunkt3.X_FlächenPunktRelInMillimeter + (messpunkt3.X_NormVector_Rel * anfahrlaenge_mm) + ((messpunkt3.X_NormVector_Rel * toolDurchmesser) * 0.5);
                double kugelMittelpunktY = messpunkt3.Y_FlächenPunktRelInMillimeter + (messpunkt3.Y_NormVector_Rel * anfahrlaenge_mm) + ((messpunkt3.Y_NormVector_Rel * toolDurchmesser) * 0.5);
                double kugelMittelpunktZ = (messpunkt3.Z_FlächenPunktRelInMillimeter + (messpunkt3.Z_NormVector_Rel * anfahrlaenge_mm)) + ((messpunkt3.Z_NormVector_Rel * toolDurchmesser) * 0.5);
                double toolAbtastPunktZ = kugelMittelpunktZ - (toolDurchmesser * 0.5);
                double anfahrX = messpunkt3.X_FlächenPunktRelInMillimeter + (messpunkt3.X_NormVector_Rel * anfahrlaenge_mm);
                double anfahrY = messpunkt3.Y_FlächenPunktRelInMillimeter + (messpunkt3.Y_NormVector_Rel * anfahrlaenge_mm);
                // The first descent targets the surface Z plus SicherheitsEbene plus the Z part of
                // the approach offset. With surface Z 0, SicherheitsEbene 5, normal Z 1 and
                // Anfahrlaenge 2 this is 7.0, and it is used only for point 1.
                double anfahrZ = (messpunkt3.Z_FlächenPunktRelInMillimeter + sicherheitsEbene) + (messpunkt3.Z_NormVector_Rel * anfahrlaenge_mm);
                // From here on the retract height per point is SicherheitsEbene plus the workpiece
                // Zmax, not the value used for the first descent.
                sicherheitsHoeheZ = sicherheitsEbene + zmax;
                double antastX = messpunkt3.X_NormVector_Rel * (anfahrlaenge_mm + globalConfigAndronic.MessSuchWeg);
                double antastY = messpunkt3.Y_NormVector_Rel * (anfahrlaenge_mm + globalConfigAndronic.MessSuchWeg);
                double antastZ = messpunkt3.Z_NormVector_Rel * (anfahrlaenge_mm + globalConfigAndronic.MessSuchWeg);
                antastX *= -1.0;
                antastY *= -1.0;
                antastZ *= -1.0;
                if (!anfahrenAnKalibrierpunktSchonWegBenutzt)
                {
                    lines.Add("G0G25H0");
                    lines.Add("G282 A1");
                    lines.Add("D0Z0");
                    lines.Add("X-200Y0");
                    lines.Add("D1");
                    lines.Add("G282 A0");
                    lines.Add("G" + globalConfigAndronic.WerkstueckNP_G + "P" + globalConfigAndronic.WerkstueckNP_P);
                    lines.Add(string.Concat(new object[] { "G01X", anfahrX.ToString(formatstring, provider), "Y", anfahrY.ToString(formatstring, provider), "F", globalConfigAndronic.VorschubEilgang.ToString(provider) }));
                    lines.Add(string.Concat(new object[] { "G01Z", anfahrZ.ToString(formatstring, provider), "F", globalConfigAndronic.VorschubEilgang.ToString(provider) }));
                    if (globalConfigAndronic.PpAusgabeAchsenNullstellen)
                    {
                        lines.Add("G01B0C0F1000");
                    }
                    lines.Add(";Probing Cycle Start");
                    anfahrenAnKalibrierpunktSchonWegBenutzt = true;
                }
                lines.Add(";Probing beginn Point Nr. " + iPointCounter.ToString());
                lines.Add(string.Concat(new object[] { "G01X", kugelMittelpunktX.ToString(formatstring, provider), "Y", kugelMittelpunktY.ToString(formatstring, provider), "F", globalConfigAndronic.VorschubEilgang.ToString(provider) }));
                lines.Add(string.Concat(new object[] { "G01Z", kugelMittelpunktZ.ToString(formatstring, provider), "F", globalConfigAndronic.VorschubAnfahren.ToString(provider) }));
                lines.Add(string.Concat(new object[] { "G01Z", toolAbtastPunktZ.ToString(formatstring, provider), "F", globalConfigAndronic.VorschubAnfahren.ToString(provider) }));
                lines.Add(string.Concat(new object[] { "G487X", antastX.ToString(formatstring, provider), "Y", antastY.ToString(formatstring, provider), "Z", antastZ.ToString(formatstring, provider), " E", globalConfigAndronic.VorschubMessen.ToString(provider), " D0 H0 R1" }));
                lines.Add("G79");
                lines.Add(";Probing Move Composite End");
                lines.Add(";Probing Move Safe");
                // Nominal workpiece surface coordinates are scaled by 10000 and logged through
                // IKV[100]–IKV[102], as in the calibration program.
                lines.Add("IKV[100]=" + (10000.0 * x_FlächenPunktRelInMillimeter).ToString(provider));
                lines.Add("IKV[101]=" + (10000.0 * y_FlächenPunktRelInMillimeter).ToString(provider));
                lines.Add("IKV[102]=" + (10000.0 * z_FlächenPunktRelInMillimeter).ToString(provider));
                lines.Add(string.Concat(new object[] { "G23 P5 N=\"", globalConfigAndronic.FesterAusgabePfad, fileNameWithoutExtension, ".log\" I100" }));
                lines.Add(string.Concat(new object[] { "G23 P5 N=\"", globalConfigAndronic.FesterAusgabePfad, fileNameWithoutExtension, ".log\" I101" }));
                lines.Add(string.Concat(new object[] { "G23 P5 N=\"", globalConfigAndronic.FesterAusgabePfad, fileNameWithoutExtension, ".log\" I102" }));
                lines.Add(string.Concat(new object[] { "G01Z", sicherheitsHoeheZ.ToString(formatstring, provider), "F", globalConfigAndronic.VorschubEilgang.ToString(provider) }));
                lines.Add(";end Point Nr:" + iPointCounter.ToString());
                iPointCounter++;
            }
            lines.Add(";Probing Cycle End");
            lines.Add(";Program End");
            lines.Add(string.Concat(new object[] { "G23 N=\"", globalConfigAndronic.FesterAusgabePfad, fileNameWithoutExtension, ".log\" P5" }));
            lines.Add("G0G25H0");
            lines.Add("G282 A1");
            lines.Add("D0Z0");
            lines.Add("X-200Y0");
            lines.Add("D1");
            lines.Add("G282 A0");
            lines.Add("M30");
            // Both files are written only here, the workpiece program first, and existing files
            // are replaced. If the first write fails, the calibration file is not written.
            File.WriteAllLines(filename, lines.ToArray());
            File.WriteAllLines(kalibrierDateiPfad, kalibrierLines.ToArray());
        }
    }
}
