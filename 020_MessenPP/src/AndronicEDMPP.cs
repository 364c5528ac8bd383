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
            NumberFormatInfo provider = new NumberFormatInfo();
            provider.NumberDecimalSeparator = ".";
            string fileNameWithoutExtension = Path.GetFileNameWithoutExtension(filename);
            string path = fileNameWithoutExtension + "_cal";
            string directoryName = Path.GetDirectoryName(filename);
            string formatstring = "0.000";
            string str5 = "0.";
            Messpunkt messpunkt = data.MesspunktListe[0];
            string tasterName = messpunkt.CurrentTaster.TasterName;
            double num3 = globalConfigAndronic.KalibrierkugelRadius + messpunkt.Anfahrlaenge_mm;
            List<string> lines = new List<string>();
            List<string> list2 = new List<string>();
            lines.Add("%PROGRAM:" + fileNameWithoutExtension);
            lines.Add(";Postprozessor für OPS Andron 3060 EDM");
            lines.Add(";Probing Move Speed: F" + globalConfigAndronic.VorschubEilgang.ToString(str5, provider) + ".");
            lines.Add(";Probing Safe Move Speed: F" + globalConfigAndronic.VorschubAnfahren.ToString(str5, provider) + ".");
            lines.Add(";Probing Touch Speed: F" + globalConfigAndronic.VorschubMessen.ToString(str5, provider) + ".");
            lines.Add("G71");
            lines.Add("G90");
            lines.Add("G181D1; Empty Log File");
            lines.Add(string.Concat(new object[] { "G23 N=\"", globalConfigAndronic.FesterAusgabePfad, fileNameWithoutExtension, ".log\" P4" }));
            lines.Add("G79");
            lines.Add("G53");
            lines.Add("G01 Z-120.0 F" + globalConfigAndronic.VorschubEilgang.ToString(str5, provider) + ".");
            lines.Add("G01 X0.0Y0.0");
            lines.Add(";WorkPiece Coordinate System Setup");
            lines.Add("G17");
            lines.Add("G53; Move to Z=0 in machine coordinate system");
            lines.Add("G" + globalConfigAndronic.KalibrierkugelNP_G + "P" + globalConfigAndronic.Kalibrierkugel_P);
            bool flag = false;
            int num4 = 1;
            foreach (Messpunkt messpunkt2 in data.MesspunktListe)
            {
                double num5 = messpunkt2.CurrentTaster.Tasterradius_in_mm * 2.0;
                double anfahrlaenge_mm = messpunkt2.Anfahrlaenge_mm;
                double zmax = messpunkt2.Werkstueck.Zmax;
                double sicherheitsEbene = messpunkt2.SicherheitsEbene;
                double x_FlächenPunktRelInMillimeter = messpunkt2.X_FlächenPunktRelInMillimeter;
                double x_NormVector_Rel = messpunkt2.X_NormVector_Rel;
                double y_FlächenPunktRelInMillimeter = messpunkt2.Y_FlächenPunktRelInMillimeter;
                double y_NormVector_Rel = messpunkt2.Y_NormVector_Rel;
                double z_FlächenPunktRelInMillimeter = messpunkt2.Z_FlächenPunktRelInMillimeter;
                double z_NormVector_Rel = messpunkt2.Z_NormVector_Rel;
                double num15 = messpunkt2.X_FlächenPunktRelInMillimeter + (messpunkt2.X_NormVector_Rel * anfahrlaenge_mm) + ((messpunkt2.X_NormVector_Rel * num5) * 0.5);
                double num16 = messpunkt2.Y_FlächenPunktRelInMillimeter + (messpunkt2.Y_NormVector_Rel * anfahrlaenge_mm) + ((messpunkt2.Y_NormVector_Rel * num5) * 0.5);
                double num17 = (messpunkt2.Z_FlächenPunktRelInMillimeter + (messpunkt2.Z_NormVector_Rel * anfahrlaenge_mm)) + ((messpunkt2.Z_NormVector_Rel * num5) * 0.5);
                double num18 = num17 - (num5 * 0.5);
                double num19 = messpunkt2.X_FlächenPunktRelInMillimeter;
                double num20 = messpunkt2.Y_FlächenPunktRelInMillimeter;
                double num21 = messpunkt2.Z_FlächenPunktRelInMillimeter;
                double num22 = messpunkt2.X_FlächenPunktRelInMillimeter + (messpunkt2.X_NormVector_Rel * anfahrlaenge_mm);
                double num23 = messpunkt2.Y_FlächenPunktRelInMillimeter + (messpunkt2.Y_NormVector_Rel * anfahrlaenge_mm);
                double num24 = messpunkt2.Z_FlächenPunktRelInMillimeter + (messpunkt2.Z_NormVector_Rel * anfahrlaenge_mm);
                num3 = sicherheitsEbene + zmax;
                anfahrlaenge_mm.ToString(formatstring, provider);
                double num25 = messpunkt2.X_NormVector_Rel;
                double num26 = messpunkt2.Y_NormVector_Rel;
                double num27 = messpunkt2.Z_NormVector_Rel;
                num25 = messpunkt2.X_NormVector_Rel;
                num26 = messpunkt2.Y_NormVector_Rel;
                num27 = messpunkt2.Z_NormVector_Rel;
                double num28 = messpunkt2.X_NormVector_Rel * (anfahrlaenge_mm + globalConfigAndronic.MessSuchWeg);
                double num29 = messpunkt2.Y_NormVector_Rel * (anfahrlaenge_mm + globalConfigAndronic.MessSuchWeg);
                double num30 = messpunkt2.Z_NormVector_Rel * (anfahrlaenge_mm + globalConfigAndronic.MessSuchWeg);
                num28 *= -1.0;
                num29 *= -1.0;
                num30 *= -1.0;
                if (!flag)
                {
                    lines.Add(";Probing Cycle Start - SequenceItem Electrode Measure");
                    lines.Add(";Probing Move Rapid");
                    lines.Add(string.Concat(new object[] { "G01X", num22.ToString(formatstring, provider), "Y", num23.ToString(formatstring, provider), "F", globalConfigAndronic.VorschubEilgang.ToString(str5, provider), "." }));
                    lines.Add("G01Z" + num3.ToString(formatstring, provider));
                    flag = true;
                }
                lines.Add(";Probing beginn Point Nr. " + num4);
                lines.Add(string.Concat(new object[] { "G01X", num15.ToString(formatstring, provider), "Y", num16.ToString(formatstring, provider), "F", globalConfigAndronic.VorschubEilgang.ToString(str5, provider), "." }));
                lines.Add(string.Concat(new object[] { "G01Z", num17.ToString(formatstring, provider), "F", globalConfigAndronic.VorschubAnfahren.ToString(str5, provider), "." }));
                lines.Add(string.Concat(new object[] { "G01Z", num18.ToString(formatstring, provider), "F", globalConfigAndronic.VorschubAnfahren.ToString(str5, provider), "." }));
                lines.Add(";switch collision detection off");
                lines.Add("M762");
                lines.Add("M800");
                lines.Add(string.Concat(new object[] { "G488 A914X", num28.ToString(formatstring, provider), "Y", num29.ToString(formatstring, provider), "Z", num30.ToString(formatstring, provider), " E", globalConfigAndronic.VorschubMessen.ToString(provider), " C2 D0 H0 R1" }));
                lines.Add(string.Concat(new object[] { "G79X", num15.ToString(formatstring, provider), "Y", num16.ToString(formatstring, provider), "Z", num18.ToString(formatstring, provider) }));
                lines.Add(";Probing Move Composite End");
                lines.Add(";switch collision detection off");
                lines.Add("M761");
                lines.Add("M801");
                lines.Add("IKV[100]=" + (10000.0 * num19).ToString(provider));
                lines.Add("IKV[101]=" + (10000.0 * num20).ToString(provider));
                lines.Add("IKV[102]=" + (10000.0 * num21).ToString(provider));
                lines.Add(string.Concat(new object[] { "G23 N=\"", globalConfigAndronic.FesterAusgabePfad, fileNameWithoutExtension, ".log\" P5 I100" }));
                lines.Add(string.Concat(new object[] { "G23 N=\"", globalConfigAndronic.FesterAusgabePfad, fileNameWithoutExtension, ".log\" P5 I101" }));
                lines.Add(string.Concat(new object[] { "G23 N=\"", globalConfigAndronic.FesterAusgabePfad, fileNameWithoutExtension, ".log\" P5 I102" }));
                lines.Add(string.Concat(new object[] { "G01Z", num3.ToString(formatstring, provider), "F", globalConfigAndronic.VorschubEilgang.ToString(str5, provider), "." }));
                lines.Add(";end Point Nr:" + num4);
                num4++;
            }
            lines.Add(";Probing Cycle End");
            lines.Add(";Program End");
            lines.Add(";Trigger Datei schreiben");
            lines.Add("IKV[103]=" + 0.ToString(provider));
            lines.Add(string.Concat(new object[] { "G23 N=\"", globalConfigAndronic.FesterAusgabePfad, fileNameWithoutExtension, "_trigger.log\" P4" }));
            lines.Add(string.Concat(new object[] { "G23 N=\"", globalConfigAndronic.FesterAusgabePfad, fileNameWithoutExtension, "_trigger.log\" P5 I103" }));
            lines.Add("M30");
            File.WriteAllLines(filename, lines.ToArray());
        }
    }
}
