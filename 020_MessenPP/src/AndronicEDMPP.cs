/*
 * Generates a probing NC program for an Andron 3060 EDM machine from a MessProjekt and writes it
 * to the given file. export builds the program as a list of text lines: a header with feeds and
 * log setup, one block per Messpunkt in list order, then a trigger-file block and M30. Every
 * number in a coordinate is formatted with a '.' decimal separator and three decimals, whatever
 * the current culture. Positions and feeds come from each Messpunkt and from the static
 * globalConfigAndronic settings, which have to be set before the call.
 */
namespace MessenPP
{
    using DatenModell;
    using System.Collections.Generic;
    using System.Globalization;
    using System.IO;

    public class AndronicEDMPP : IPP
    {
        public void export(string filename, MessProjekt data)
        {
            // A fresh NumberFormatInfo with only the decimal separator set keeps coordinates like
            // 12.500 from becoming 12,500 under a German culture.
            NumberFormatInfo provider = new NumberFormatInfo();
            provider.NumberDecimalSeparator = ".";
            string fileNameWithoutExtension = Path.GetFileNameWithoutExtension(filename);
            string formatstring = "0.000";
            // vorschubFormat writes feeds with no fractional digits, and each use below appends a
            // literal '.' after the value.
            string vorschubFormat = "0.";
            // The first point is read before the loop, so an empty MesspunktListe throws here and
            // no file is written.
            Messpunkt messpunkt = data.MesspunktListe[0];
            string tasterName = messpunkt.CurrentTaster.TasterName;
            double sicherheitsHoeheZ = globalConfigAndronic.KalibrierkugelRadius + messpunkt.Anfahrlaenge_mm;
            List<string> lines = new List<string>();
            lines.Add("%PROGRAM:" + fileNameWithoutExtension);
            lines.Add(";Postprozessor für OPS Andron 3060 EDM");
            lines.Add(";Probing Move Speed: F" + globalConfigAndronic.VorschubEilgang.ToString(vorschubFormat, provider) + ".");
            lines.Add(";Probing Safe Move Speed: F" + globalConfigAndronic.VorschubAnfahren.ToString(vorschubFormat, provider) + ".");
            lines.Add(";Probing Touch Speed: F" + globalConfigAndronic.VorschubMessen.ToString(vorschubFormat, provider) + ".");
            lines.Add("G71");
            lines.Add("G90");
            lines.Add("G181D1; Empty Log File");
            // The log path is joined from FesterAusgabePfad and the program name with no separator
            // added, so the configured path has to end in its own separator.
            lines.Add(string.Concat(new object[] { "G23 N=\"", globalConfigAndronic.FesterAusgabePfad, fileNameWithoutExtension, ".log\" P4" }));
            lines.Add("G79");
            lines.Add("G53");
            lines.Add("G01 Z-120.0 F" + globalConfigAndronic.VorschubEilgang.ToString(vorschubFormat, provider) + ".");
            lines.Add("G01 X0.0Y0.0");
            lines.Add(";WorkPiece Coordinate System Setup");
            lines.Add("G17");
            lines.Add("G53; Move to Z=0 in machine coordinate system");
            // Selects the zero point given by KalibrierkugelNP_G and Kalibrierkugel_P; all point
            // coordinates below are emitted relative to it.
            lines.Add("G" + globalConfigAndronic.KalibrierkugelNP_G + "P" + globalConfigAndronic.Kalibrierkugel_P);
            // Set after the first point, so the approach-and-descend block is emitted once, before
            // point 1.
            bool anfahrenAnKalibrierpunktSchonWegBenutzt = false;
            int iPointCounter = 1;
            foreach (Messpunkt messpunkt2 in data.MesspunktListe)
            {
                double toolDurchmesser = messpunkt2.CurrentTaster.Tasterradius_in_mm * 2.0;
                double anfahrlaenge_mm = messpunkt2.Anfahrlaenge_mm;
                double zmax = messpunkt2.Werkstueck.Zmax;
                double sicherheitsEbene = messpunkt2.SicherheitsEbene;
                double x_FlächenPunktRelInMillimeter = messpunkt2.X_FlächenPunktRelInMillimeter;
                double y_FlächenPunktRelInMillimeter = messpunkt2.Y_FlächenPunktRelInMillimeter;
                double z_FlächenPunktRelInMillimeter = messpunkt2.Z_FlächenPunktRelInMillimeter;
                // The sphere centre lies on the surface normal, offset by the approach length plus
                // the tool radius: surface X 10, normal X 1, Anfahrlaenge 2, Tasterradius 1.5
                // gives 10 + 2 + 1.5 = 13.5.
                double kugelMittelpunktX = messpunkt2.X_FlächenPunktRelInMillimeter + (messpunkt2.X_NormVector_Rel * anfahrlaenge_mm) + ((messpunkt2.X_NormVector_Rel * toolDurchmesser) * 0.5);
                double kugelMittelpunktY = messpunkt2.Y_FlächenPunktRelInMillimeter + (messpunkt2.Y_NormVector_Rel * anfahrlaenge_mm) + ((messpunkt2.Y_NormVector_Rel * toolDurchmesser) * 0.5);
                double kugelMittelpunktZ = (messpunkt2.Z_FlächenPunktRelInMillimeter + (messpunkt2.Z_NormVector_Rel * anfahrlaenge_mm)) + ((messpunkt2.Z_NormVector_Rel * toolDurchmesser) * 0.5);
                // One tool radius below the sphere centre in Z; with centre Z 13.5 and radius 1.5
                // this is 12.0.
                double toolAbtastPunktZ = kugelMittelpunktZ - (toolDurchmesser * 0.5);
                // anfahrX/anfahrY omit the tool radius and are used only for the first point's XY
                // approach.
                double anfahrX = messpunkt2.X_FlächenPunktRelInMillimeter + (messpunkt2.X_NormVector_Rel * anfahrlaenge_mm);
                double anfahrY = messpunkt2.Y_FlächenPunktRelInMillimeter + (messpunkt2.Y_NormVector_Rel * anfahrlaenge_mm);
                // The safety height is recomputed for each point as SicherheitsEbene plus the
                // workpiece Zmax, for example 5 + 40 = 45. It is the Z the tool returns to after
                // that point.
                sicherheitsHoeheZ = sicherheitsEbene + zmax;
                double antastX = messpunkt2.X_NormVector_Rel * (anfahrlaenge_mm + globalConfigAndronic.MessSuchWeg);
                double antastY = messpunkt2.Y_NormVector_Rel * (anfahrlaenge_mm + globalConfigAndronic.MessSuchWeg);
                double antastZ = messpunkt2.Z_NormVector_Rel * (anfahrlaenge_mm + globalConfigAndronic.MessSuchWeg);
                // Negating makes the probe vector point against the surface normal, back toward
                // the surface. Its length is the approach length plus MessSuchWeg: normal Z 1,
                // Anfahrlaenge 2, MessSuchWeg 3 gives Z -5.
                antastX *= -1.0;
                antastY *= -1.0;
                antastZ *= -1.0;
                if (!anfahrenAnKalibrierpunktSchonWegBenutzt)
                {
                    lines.Add(";Probing Cycle Start - SequenceItem Electrode Measure");
                    lines.Add(";Probing Move Rapid");
                    lines.Add(string.Concat(new object[] { "G01X", anfahrX.ToString(formatstring, provider), "Y", anfahrY.ToString(formatstring, provider), "F", globalConfigAndronic.VorschubEilgang.ToString(vorschubFormat, provider), "." }));
                    // This Z move comes after the XY move, so the first descent to the safety
                    // height happens above the approach point.
                    lines.Add("G01Z" + sicherheitsHoeheZ.ToString(formatstring, provider));
                    anfahrenAnKalibrierpunktSchonWegBenutzt = true;
                }
                lines.Add(";Probing beginn Point Nr. " + iPointCounter);
                // Each point follows the same order: XY at the rapid feed, then Z to the sphere
                // centre, then down to the probing Z, both at the approach feed. Only after that
                // does the probe move start.
                lines.Add(string.Concat(new object[] { "G01X", kugelMittelpunktX.ToString(formatstring, provider), "Y", kugelMittelpunktY.ToString(formatstring, provider), "F", globalConfigAndronic.VorschubEilgang.ToString(vorschubFormat, provider), "." }));
                lines.Add(string.Concat(new object[] { "G01Z", kugelMittelpunktZ.ToString(formatstring, provider), "F", globalConfigAndronic.VorschubAnfahren.ToString(vorschubFormat, provider), "." }));
                lines.Add(string.Concat(new object[] { "G01Z", toolAbtastPunktZ.ToString(formatstring, provider), "F", globalConfigAndronic.VorschubAnfahren.ToString(vorschubFormat, provider), "." }));
                lines.Add(";switch collision detection off");
                lines.Add("M762");
                lines.Add("M800");
                // The E value uses the default numeric format rather than vorschubFormat, so
                // fractional digits of VorschubMessen appear as they are.
                lines.Add(string.Concat(new object[] { "G488 A914X", antastX.ToString(formatstring, provider), "Y", antastY.ToString(formatstring, provider), "Z", antastZ.ToString(formatstring, provider), " E", globalConfigAndronic.VorschubMessen.ToString(provider), " C2 D0 H0 R1" }));
                lines.Add(string.Concat(new object[] { "G79X", kugelMittelpunktX.ToString(formatstring, provider), "Y", kugelMittelpunktY.ToString(formatstring, provider), "Z", toolAbtastPunktZ.ToString(formatstring, provider) }));
                lines.Add(";Probing Move Composite End");
                lines.Add(";switch collision detection off");
                lines.Add("M761");
                lines.Add("M801");
                // The nominal surface point is stored in integer variables scaled by 10000, so
                // 1.2345 mm becomes 12345. The following G23 lines log each variable to the
                // program's .log file.
                lines.Add("IKV[100]=" + (10000.0 * x_FlächenPunktRelInMillimeter).ToString(provider));
                lines.Add("IKV[101]=" + (10000.0 * y_FlächenPunktRelInMillimeter).ToString(provider));
                lines.Add("IKV[102]=" + (10000.0 * z_FlächenPunktRelInMillimeter).ToString(provider));
                lines.Add(string.Concat(new object[] { "G23 N=\"", globalConfigAndronic.FesterAusgabePfad, fileNameWithoutExtension, ".log\" P5 I100" }));
                lines.Add(string.Concat(new object[] { "G23 N=\"", globalConfigAndronic.FesterAusgabePfad, fileNameWithoutExtension, ".log\" P5 I101" }));
                lines.Add(string.Concat(new object[] { "G23 N=\"", globalConfigAndronic.FesterAusgabePfad, fileNameWithoutExtension, ".log\" P5 I102" }));
                // The retract happens after logging, at the rapid feed, to the safety height
                // computed for this point.
                lines.Add(string.Concat(new object[] { "G01Z", sicherheitsHoeheZ.ToString(formatstring, provider), "F", globalConfigAndronic.VorschubEilgang.ToString(vorschubFormat, provider), "." }));
                lines.Add(";end Point Nr:" + iPointCounter);
                iPointCounter++;
            }
            lines.Add(";Probing Cycle End");
            lines.Add(";Program End");
            lines.Add(";Trigger Datei schreiben");
            // After all points, a separate _trigger.log is started with P4 and written with
            // IKV[103] = 0.
            lines.Add("IKV[103]=" + 0.ToString(provider));
            lines.Add(string.Concat(new object[] { "G23 N=\"", globalConfigAndronic.FesterAusgabePfad, fileNameWithoutExtension, "_trigger.log\" P4" }));
            lines.Add(string.Concat(new object[] { "G23 N=\"", globalConfigAndronic.FesterAusgabePfad, fileNameWithoutExtension, "_trigger.log\" P5 I103" }));
            lines.Add("M30");
            // WriteAllLines replaces any existing file of that name.
            File.WriteAllLines(filename, lines.ToArray());
        }
    }
}
