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
            string str = fileNameWithoutExtension + "_cal";
            string directoryName = Path.GetDirectoryName(filename);
            string extension = Path.GetExtension(filename);
            string path = directoryName + @"\" + str + extension;
            string formatstring = "0.000";
            Messpunkt messpunkt = data.MesspunktListe[0];
            string tasterName = messpunkt.CurrentTaster.TasterName;
            double num2 = globalConfigAndronic.KalibrierkugelRadius + messpunkt.Anfahrlaenge_mm;
            List<string> lines = new List<string>();
            List<string> list2 = new List<string>();
            list2.Add("%PROGRAM:" + str);
            list2.Add("#Para_expr");
            list2.Add(";Probing Move Speed: F" + globalConfigAndronic.VorschubEilgang.ToString());
            list2.Add(";Probing Safe Move Speed: F" + globalConfigAndronic.VorschubAnfahren.ToString());
            list2.Add(";Probing Touch Speed: F" + globalConfigAndronic.VorschubMessen.ToString());
            list2.Add("G71");
            list2.Add("G90");
            list2.Add("G181D1; Empty Log File");
            list2.Add(string.Concat(new object[] { "G23 N=\"", globalConfigAndronic.FesterAusgabePfad, fileNameWithoutExtension, ".log\" P4" }));
            list2.Add("G79");
            list2.Add("G" + globalConfigAndronic.KalibrierkugelNP_G + "P" + globalConfigAndronic.Kalibrierkugel_P);
            list2.Add(";Load Tool First");
            list2.Add("T" + tasterName + "M06");
            list2.Add(";Orientate Spindle");
            list2.Add("M19S0");
            list2.Add("G0G25H0");
            list2.Add("G282 A1");
            list2.Add("D0Z0");
            list2.Add("X-200Y0");
            list2.Add("D1");
            list2.Add("G282 A0");
            if (globalConfigAndronic.AutomatischeNullpunktaufnahmeKalibrierKugel)
            {
                list2.Add(";#################################################");
                list2.Add("Q1=" + (-1.0 * (globalConfigAndronic.MessSuchWeg + globalConfigAndronic.KalibrierkugelRadius)).ToString(provider) + "  ;Suchweg pos/neg");
                list2.Add("Q10=" + globalConfigAndronic.KalibrierkugelRadius.ToString(provider) + "     ;Nullpunktwert pos/neg");
                list2.Add("Q20=" + globalConfigAndronic.KalibrierkugelNP_G + "  ;Nullpunkt");
                list2.Add("Q21=" + globalConfigAndronic.Kalibrierkugel_P + "    ;Seite");
                list2.Add(";#########################################################");
                list2.Add("G" + globalConfigAndronic.KalibrierkugelNP_G + "P" + globalConfigAndronic.Kalibrierkugel_P);
                list2.Add("G1 B0 C0 F3000");
                list2.Add("G1X0Y0F2500");
                list2.Add(string.Concat(new object[] { "G01Z", num2.ToString(formatstring, provider), "F", globalConfigAndronic.VorschubEilgang.ToString(provider) }));
                list2.Add("G53");
                list2.Add("G482B0.0000Z-" + (((globalConfigAndronic.KalibrierkugelRadius + messpunkt.Anfahrlaenge_mm) + messpunkt.CurrentTaster.Tasterradius_in_mm)).ToString(provider) + "D40.0000A0. R2.I270.J4.O54N5E150.");
                list2.Add("G79");
                list2.Add("G" + globalConfigAndronic.KalibrierkugelNP_G + "P" + globalConfigAndronic.Kalibrierkugel_P);
                list2.Add(string.Concat(new object[] { "G01Z", num2.ToString(formatstring, provider), "F", globalConfigAndronic.VorschubEilgang.ToString(provider) }));
                list2.Add("G1X0Y0F2500");
                list2.Add("G53");
                list2.Add(";Z-Nullpunkt");
                list2.Add("G487 X0.000 Y0.000 Z=Q1 E150.000 O=Q20 N=Q21 A0 B0 C1 D0 R1");
                list2.Add("G79");
                list2.Add("G783,0 D9 O=Q20 N=Q21 K2 R2005");
                list2.Add("G1 Z=FKV[2005]+50");
                list2.Add("Q30=FKV[2005]-Q10");
                list2.Add("G783,0 D5 O=Q20 N=Q21 K2 L=Q30");
                list2.Add("G" + globalConfigAndronic.KalibrierkugelNP_G + "P" + globalConfigAndronic.Kalibrierkugel_P);
                list2.Add(";#########################################################");
            }
            else
            {
                list2.Add("G" + globalConfigAndronic.KalibrierkugelNP_G + "P" + globalConfigAndronic.Kalibrierkugel_P);
            }
            int num3 = 1;
            bool flag = false;
            foreach (Messpunkt messpunkt2 in data.MesspunktListe)
            {
                double num4 = messpunkt2.X_NormVector_Rel * globalConfigAndronic.KalibrierkugelRadius;
                double num5 = messpunkt2.Y_NormVector_Rel * globalConfigAndronic.KalibrierkugelRadius;
                double num6 = messpunkt2.Z_NormVector_Rel * globalConfigAndronic.KalibrierkugelRadius;
                num2 = globalConfigAndronic.KalibrierkugelRadius + messpunkt2.SicherheitsEbene;
                double anfahrlaenge_mm = messpunkt2.Anfahrlaenge_mm;
                double zmax = messpunkt2.Werkstueck.Zmax;
                double sicherheitsEbene = messpunkt2.SicherheitsEbene;
                double num11 = messpunkt2.CurrentTaster.Tasterradius_in_mm * 2.0;
                double x_NormVector_Rel = messpunkt2.X_NormVector_Rel;
                double y_NormVector_Rel = messpunkt2.Y_NormVector_Rel;
                double z_NormVector_Rel = messpunkt2.Z_NormVector_Rel;
                double num15 = num4 + (messpunkt2.X_NormVector_Rel * anfahrlaenge_mm) + ((messpunkt2.X_NormVector_Rel * num11) * 0.5);
                double num16 = num5 + (messpunkt2.Y_NormVector_Rel * anfahrlaenge_mm) + ((messpunkt2.Y_NormVector_Rel * num11) * 0.5);
                double num17 = (num6 + (messpunkt2.Z_NormVector_Rel * anfahrlaenge_mm)) + ((messpunkt2.Z_NormVector_Rel * num11) * 0.5);
                double num18 = num17 - (num11 * 0.5);
                double num19 = num4;
                double num20 = num5;
                double num21 = num6;
                double num22 = num4 + (messpunkt2.X_NormVector_Rel * anfahrlaenge_mm);
                double num23 = num5 + (messpunkt2.Y_NormVector_Rel * anfahrlaenge_mm);
                double z_NormVector_Rel1 = messpunkt2.Z_NormVector_Rel;
                double num26 = messpunkt2.X_NormVector_Rel * (anfahrlaenge_mm + globalConfigAndronic.MessSuchWeg);
                double num27 = messpunkt2.Y_NormVector_Rel * (anfahrlaenge_mm + globalConfigAndronic.MessSuchWeg);
                double num28 = messpunkt2.Z_NormVector_Rel * (anfahrlaenge_mm + globalConfigAndronic.MessSuchWeg);
                num26 *= -1.0;
                num27 *= -1.0;
                num28 *= -1.0;
                string str2 = messpunkt2.CurrentTaster.TasterName;
                if (tasterName != str2)
                {
                    throw new Exception("Tasterwechsel bei diesem Postprozessor nicht erlaubt");
                }
                if (!flag)
                {
                    list2.Add(string.Concat(new object[] { "G01X", num22.ToString(formatstring, provider), "Y", num23.ToString(formatstring, provider), "F", globalConfigAndronic.VorschubEilgang.ToString(provider) }));
                    list2.Add(string.Concat(new object[] { "G01Z", num2.ToString(formatstring, provider), "F", globalConfigAndronic.VorschubEilgang.ToString(provider) }));
                    if (globalConfigAndronic.PpAusgabeAchsenNullstellen)
                    {
                        list2.Add("G01B0C0F1000");
                    }
                    flag = true;
                }
                list2.Add(";Probing Calibrate beginn Point Nr. " + num3.ToString());
                list2.Add(string.Concat(new object[] { "G01X", num15.ToString(formatstring, provider), "Y", num16.ToString(formatstring, provider), "F", globalConfigAndronic.VorschubEilgang.ToString(provider) }));
                list2.Add(string.Concat(new object[] { "G01Z", num17.ToString(formatstring, provider), "F", globalConfigAndronic.VorschubAnfahren.ToString(provider) }));
                list2.Add(string.Concat(new object[] { "G01Z", num18.ToString(formatstring, provider), "F", globalConfigAndronic.VorschubAnfahren.ToString(provider) }));
                list2.Add(string.Concat(new object[] { "G487X", num26.ToString(formatstring, provider), "Y", num27.ToString(formatstring, provider), "Z", num28.ToString(formatstring, provider), " E", globalConfigAndronic.VorschubMessen.ToString(provider), " D0 H0 R1" }));
                list2.Add("G79");
                list2.Add("IKV[100]=" + (10000.0 * num19).ToString(provider));
                list2.Add("IKV[101]=" + (10000.0 * num20).ToString(provider));
                list2.Add("IKV[102]=" + (10000.0 * num21).ToString(provider));
                list2.Add(string.Concat(new object[] { "G23 P5 N=\"", globalConfigAndronic.FesterAusgabePfad, fileNameWithoutExtension, ".log\" I100" }));
                list2.Add(string.Concat(new object[] { "G23 P5 N=\"", globalConfigAndronic.FesterAusgabePfad, fileNameWithoutExtension, ".log\" I101" }));
                list2.Add(string.Concat(new object[] { "G23 P5 N=\"", globalConfigAndronic.FesterAusgabePfad, fileNameWithoutExtension, ".log\" I102" }));
                list2.Add(string.Concat(new object[] { "G01Z", num2.ToString(formatstring, provider), "F", globalConfigAndronic.VorschubEilgang.ToString(provider) }));
                list2.Add(";Probing Calibrate end Point Nr. " + num3.ToString());
                num3++;
            }
            list2.Add(";Probing Calibrate end");
            list2.Add(";Program End");
            list2.Add("G0G25H0");
            list2.Add("G282 A1");
            list2.Add("D0Z0");
            list2.Add("X-200Y0");
            list2.Add("D1");
            list2.Add("G282 A0");
            list2.Add("M30");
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
            lines.Add("G" + globalConfigAndronic.KalibrierkugelNP_G + "P" + globalConfigAndronic.Kalibrierkugel_P);
            flag = false;
            num3 = 1;
            foreach (Messpunkt messpunkt3 in data.MesspunktListe)
            {
                double num29 = messpunkt3.CurrentTaster.Tasterradius_in_mm * 2.0;
                double anfahrlaenge_mm = messpunkt3.Anfahrlaenge_mm;
                double zmax = messpunkt3.Werkstueck.Zmax;
                double sicherheitsEbene = messpunkt3.SicherheitsEbene;
                double x_FlächenPunktRelInMillimeter = messpunkt3.X_FlächenPunktRelInMillimeter;
                double x_NormVector_Rel = messpunkt3.X_NormVector_Rel;
                double y_FlächenPunktRelInMillimeter = messpunkt3.Y_FlächenPunktRelInMillimeter;
                double y_NormVector_Rel = messpunkt3.Y_NormVector_Rel;
                double z_FlächenPunktRelInMillimeter = messpunkt3.Z_FlächenPunktRelInMillimeter;
                double z_NormVector_Rel = messpunkt3.Z_NormVector_Rel;
                double num37 = messpunkt3.X_FlächenPunktRelInMillimeter + (messpunkt3.X_NormVector_Rel * anfahrlaenge_mm) + ((messpunkt3.X_NormVector_Rel * num29) * 0.5);
                double num38 = messpunkt3.Y_FlächenPunktRelInMillimeter + (messpunkt3.Y_NormVector_Rel * anfahrlaenge_mm) + ((messpunkt3.Y_NormVector_Rel * num29) * 0.5);
                double num39 = (messpunkt3.Z_FlächenPunktRelInMillimeter + (messpunkt3.Z_NormVector_Rel * anfahrlaenge_mm)) + ((messpunkt3.Z_NormVector_Rel * num29) * 0.5);
                double num40 = num39 - (num29 * 0.5);
                double num41 = messpunkt3.X_FlächenPunktRelInMillimeter;
                double num42 = messpunkt3.Y_FlächenPunktRelInMillimeter;
                double num43 = messpunkt3.Z_FlächenPunktRelInMillimeter;
                double num44 = messpunkt3.X_FlächenPunktRelInMillimeter + (messpunkt3.X_NormVector_Rel * anfahrlaenge_mm);
                double num45 = messpunkt3.Y_FlächenPunktRelInMillimeter + (messpunkt3.Y_NormVector_Rel * anfahrlaenge_mm);
                double num46 = (messpunkt3.Z_FlächenPunktRelInMillimeter + sicherheitsEbene) + (messpunkt3.Z_NormVector_Rel * anfahrlaenge_mm);
                num2 = sicherheitsEbene + zmax;
                anfahrlaenge_mm.ToString(formatstring, provider);
                double x_NormVector_Rel2 = messpunkt3.X_NormVector_Rel;
                double y_NormVector_Rel2 = messpunkt3.Y_NormVector_Rel;
                double z_NormVector_Rel2 = messpunkt3.Z_NormVector_Rel;
                x_NormVector_Rel2 = messpunkt3.X_NormVector_Rel;
                y_NormVector_Rel2 = messpunkt3.Y_NormVector_Rel;
                z_NormVector_Rel2 = messpunkt3.Z_NormVector_Rel;
                double num52 = messpunkt3.X_NormVector_Rel * (anfahrlaenge_mm + globalConfigAndronic.MessSuchWeg);
                double num53 = messpunkt3.Y_NormVector_Rel * (anfahrlaenge_mm + globalConfigAndronic.MessSuchWeg);
                double num54 = messpunkt3.Z_NormVector_Rel * (anfahrlaenge_mm + globalConfigAndronic.MessSuchWeg);
                num52 *= -1.0;
                num53 *= -1.0;
                num54 *= -1.0;
                if (!flag)
                {
                    lines.Add("G0G25H0");
                    lines.Add("G282 A1");
                    lines.Add("D0Z0");
                    lines.Add("X-200Y0");
                    lines.Add("D1");
                    lines.Add("G282 A0");
                    lines.Add("G" + globalConfigAndronic.WerkstueckNP_G + "P" + globalConfigAndronic.WerkstueckNP_P);
                    lines.Add(string.Concat(new object[] { "G01X", num44.ToString(formatstring, provider), "Y", num45.ToString(formatstring, provider), "F", globalConfigAndronic.VorschubEilgang.ToString(provider) }));
                    lines.Add(string.Concat(new object[] { "G01Z", num46.ToString(formatstring, provider), "F", globalConfigAndronic.VorschubEilgang.ToString(provider) }));
                    if (globalConfigAndronic.PpAusgabeAchsenNullstellen)
                    {
                        lines.Add("G01B0C0F1000");
                    }
                    lines.Add(";Probing Cycle Start");
                    flag = true;
                }
                lines.Add(";Probing beginn Point Nr. " + num3.ToString());
                lines.Add(string.Concat(new object[] { "G01X", num37.ToString(formatstring, provider), "Y", num38.ToString(formatstring, provider), "F", globalConfigAndronic.VorschubEilgang.ToString(provider) }));
                lines.Add(string.Concat(new object[] { "G01Z", num39.ToString(formatstring, provider), "F", globalConfigAndronic.VorschubAnfahren.ToString(provider) }));
                lines.Add(string.Concat(new object[] { "G01Z", num40.ToString(formatstring, provider), "F", globalConfigAndronic.VorschubAnfahren.ToString(provider) }));
                lines.Add(string.Concat(new object[] { "G487X", num52.ToString(formatstring, provider), "Y", num53.ToString(formatstring, provider), "Z", num54.ToString(formatstring, provider), " E", globalConfigAndronic.VorschubMessen.ToString(provider), " D0 H0 R1" }));
                lines.Add("G79");
                lines.Add(";Probing Move Composite End");
                lines.Add(";Probing Move Safe");
                lines.Add("IKV[100]=" + (10000.0 * num41).ToString(provider));
                lines.Add("IKV[101]=" + (10000.0 * num42).ToString(provider));
                lines.Add("IKV[102]=" + (10000.0 * num43).ToString(provider));
                lines.Add(string.Concat(new object[] { "G23 P5 N=\"", globalConfigAndronic.FesterAusgabePfad, fileNameWithoutExtension, ".log\" I100" }));
                lines.Add(string.Concat(new object[] { "G23 P5 N=\"", globalConfigAndronic.FesterAusgabePfad, fileNameWithoutExtension, ".log\" I101" }));
                lines.Add(string.Concat(new object[] { "G23 P5 N=\"", globalConfigAndronic.FesterAusgabePfad, fileNameWithoutExtension, ".log\" I102" }));
                lines.Add(string.Concat(new object[] { "G01Z", num2.ToString(formatstring, provider), "F", globalConfigAndronic.VorschubEilgang.ToString(provider) }));
                lines.Add(";end Point Nr:" + num3.ToString());
                num3++;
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
            File.WriteAllLines(filename, lines.ToArray());
            File.WriteAllLines(path, list2.ToArray());
        }
    }
}
