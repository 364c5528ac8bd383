/*
 * Turns a measuring project into a Heidenhain plain-text NC program that probes each measuring
 * point along its surface normal, plus two point tables that the program fills when it runs.
 * export first writes the .Tab and _calc.Tab table definitions with one empty numbered row per
 * point. It then builds the program: header, probe-data call, optional preset, one probe block per
 * point, and the label subprograms appended by SetzeLable. Each point block loads Q parameters,
 * probes, calls LBL200 and writes the values from Q600 and from Q610 into the row whose number is
 * the point's index, so the order of MesspunktListe ties program and tables together.
 * erzeugeNullpunkt and erzeugeKalibrierung append lines to a list owned by the caller.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using DatenModell;
using System.IO;
using System.Globalization;

namespace MessenPP
{
    /// <summary>
    /// Output target behind the IPP interface; it holds no fields, so every setting comes from the
    /// project's first point and from globalConfigHeidenhain and globalConfigSystem on each call.
    /// </summary>
    public class HeidenhainPP430 : IPP
    {
        /// <summary>
        /// exportiert in einen Heidenhain PostProzessor nach meinen Standard
        /// </summary>
        public void export(String filename, DatenModell.MessProjekt data)
        {
            // The bare program name is used in BEGIN/END PGM and in every TABOPEN, and the tables
            // are written into the same directory as the program.
            string PRGName = System.IO.Path.GetFileNameWithoutExtension(filename);
            string PRGPath = System.IO.Path.GetDirectoryName(filename);
            string TABFileName = System.IO.Path.GetFileNameWithoutExtension(filename) + ".Tab";
            string TABFileNameCalc = System.IO.Path.GetFileNameWithoutExtension(filename) + "_calc.Tab";
            string TABFileNameKal = System.IO.Path.GetFileNameWithoutExtension(filename) + "_kal.Tab";

            // Each short column list pairs by index with a German label list (TABHeader with
            // TABCalcHeader, TABHeaderIST with TABHeaderISTRealit, TABHeaderKal with
            // TABHeaderKalRealit); the loops read the label at the same index, so both lists of a
            // pair must keep the same length and order.
            List<String> TABHeader = new List<String>() { "XV", "YV", "ZV", "XK", "YK", "ZK", "TR" };
            List<String> TABHeaderIST = new List<String>() { "XI", "YI", "ZI", "XS", "YS", "ZS", "TOL" };
            List<String> TABCalcHeader = new List<String>() { "ANFAHRVEKTOR IN X", "ANFAHRVEKTOR IN Y", "ANFAHRVEKTOR IN Z", "ABWEICHUNG IN X", "ABWEICHUNG IN Y", "ABWEICHUNG IN Z", "TASTER RADIUS" };
            List<String> TABHeaderISTRealit = new List<String>() { "IST X", "IST Y", "IST Z", "SOLL X", "SOLL Y", "SOLL Z", "ABWEICHUNG VEKTOR" };
            // These strings collect the column names, each followed by a space, for example "XI YI
            // ZI XS YS ZS TOL ", and are reused both for the NR header line and as the column list
            // of every FN 27 TABWRITE.
            string strTABHeader = "";
            string strTABHeaderCalc = "";
            List<String> TABHeaderKal = new List<String>() { "DX", "DY", "DZ" };
            List<String> TABHeaderKalRealit = new List<String>() { "Delta X", "Delta Y", "Delta Z" };
            string strTABHeaderKal = "";
            List<String> strErgebnisDefinition = new List<String>();//Liste des HeidenhainPäsentant

            // Layout of the _kal table with columns DX, DY, DZ; its column string strTABHeaderKal
            // is filled in the same way as the other two tables.
            strErgebnisDefinition.Add("BEGIN " + PRGName + "_kal.tab" + "KalKal");
            strErgebnisDefinition.Add("#STRUCTBEGIN");
            int i = 0;
            // Every column gets the same numeric format block (TYPE N, width 10, 5 decimals) and
            // one dialog text per language, where only the German text changes per column.
            foreach (String strHeaderTitle in TABHeaderKal)
            {
                strErgebnisDefinition.Add("NAME = " + strHeaderTitle);
                strErgebnisDefinition.Add("  TYPE = N");
                strErgebnisDefinition.Add("  WIDTH = 10");
                strErgebnisDefinition.Add("  DEC = 5");
                strErgebnisDefinition.Add("      DIA-ENGLISH = Name ?");
                strErgebnisDefinition.Add("      DIA-GERMAN = " + TABHeaderKalRealit[i]);
                strErgebnisDefinition.Add("      DIA-CZECH = Jmeno ?");
                strErgebnisDefinition.Add("      DIA-FRENCH = Nom ?");
                strErgebnisDefinition.Add("      DIA-ITALIAN = Nome ?");
                strErgebnisDefinition.Add("      DIA-SPANISH = ¿ Nombre ?");
                strErgebnisDefinition.Add("      DIA-PORTUGUE = Nome ?");
                strErgebnisDefinition.Add("      DIA-SWEDISH = Namn ?");
                strErgebnisDefinition.Add("      DIA-DANISH = Nimi ?");
                strErgebnisDefinition.Add("      DIA-FINNISH = Nimi ?");
                strErgebnisDefinition.Add("      DIA-DUTCH = Naam ?");
                strErgebnisDefinition.Add("      DIA-POLISH = Nazwa ?");
                strErgebnisDefinition.Add("      DIA-HUNGARIA = Neve ? ");
                strTABHeaderKal += strHeaderTitle + " ";
                i++;
            }
            strErgebnisDefinition.Add("#STRUCTEND");
            // The NR line names the row-number column followed by the collected column string.
            strErgebnisDefinition.Add("NR " + strTABHeaderKal);
            i = 0;
            // One row per measuring point holding only its index 0..n-1, so that the program's
            // TABWRITE for point n finds row n already present.
            foreach (DatenModell.Messpunkt tempPunkt in data.MesspunktListe)
            {
                strErgebnisDefinition.Add(i.ToString());
                i++;
            }
            strErgebnisDefinition.Add("[END]");

            List<String> strErgebnisDefinitionIst = new List<String>();//Liste des HeidenhainPäsentant
            strErgebnisDefinitionIst.Add("BEGIN " + PRGName + ".tab");
            strErgebnisDefinitionIst.Add("#STRUCTBEGIN");
            i = 0;
            // The .tab columns follow the order in which the program fills Q600 to Q606: the
            // positions read after probing in Q600-Q602, the nominal surface point in Q603-Q605
            // and the deviation length in Q606.
            foreach (String strHeaderTitle in TABHeaderIST)
            {
                strErgebnisDefinitionIst.Add("NAME = " + strHeaderTitle);
                strErgebnisDefinitionIst.Add("  TYPE = N");
                strErgebnisDefinitionIst.Add("  WIDTH = 10");
                strErgebnisDefinitionIst.Add("  DEC = 5");
                strErgebnisDefinitionIst.Add("      DIA-ENGLISH = Name ?");
                strErgebnisDefinitionIst.Add("      DIA-GERMAN = " + TABHeaderISTRealit[i]);
                strErgebnisDefinitionIst.Add("      DIA-CZECH = Jmeno ?");
                strErgebnisDefinitionIst.Add("      DIA-FRENCH = Nom ?");
                strErgebnisDefinitionIst.Add("      DIA-ITALIAN = Nome ?");
                strErgebnisDefinitionIst.Add("      DIA-SPANISH = ¿ Nombre ?");
                strErgebnisDefinitionIst.Add("      DIA-PORTUGUE = Nome ?");
                strErgebnisDefinitionIst.Add("      DIA-SWEDISH = Namn ?");
                strErgebnisDefinitionIst.Add("      DIA-DANISH = Nimi ?");
                strErgebnisDefinitionIst.Add("      DIA-FINNISH = Nimi ?");
                strErgebnisDefinitionIst.Add("      DIA-DUTCH = Naam ?");
                strErgebnisDefinitionIst.Add("      DIA-POLISH = Nazwa ?");
                strErgebnisDefinitionIst.Add("      DIA-HUNGARIA = Neve ? ");
                strTABHeader += strHeaderTitle + " ";
                i++;
            }
            strErgebnisDefinitionIst.Add("#STRUCTEND");
            strErgebnisDefinitionIst.Add("NR " + strTABHeader);
            i = 0;
            foreach (DatenModell.Messpunkt tempPunkt in data.MesspunktListe)
            {
                strErgebnisDefinitionIst.Add(i.ToString());
                i++;
            }
            strErgebnisDefinitionIst.Add("[END]");

            // File.WriteAllLines replaces any existing table of that name, and this happens before
            // the program itself is assembled.
            System.IO.File.WriteAllLines(PRGPath + "\\" + TABFileName, strErgebnisDefinitionIst.ToArray());

            List<String> strErgebnisDefinitionCalc = new List<String>();//Liste des HeidenhainPäsentant
            strErgebnisDefinitionCalc.Add("BEGIN " + PRGName + "_calc.tab");
            strErgebnisDefinitionCalc.Add("#STRUCTBEGIN");
            i = 0;
            // The _calc columns line up with Q610-Q616 written by one TABWRITE: the approach
            // vector Q610-Q612, the differences copied to Q613-Q615 by LBL200, and the ball radius
            // Q616 read by LBL201.
            foreach (String strHeaderTitle in TABHeader)
            {
                strErgebnisDefinitionCalc.Add("NAME = " + strHeaderTitle);
                strErgebnisDefinitionCalc.Add("  TYPE = N");
                strErgebnisDefinitionCalc.Add("  WIDTH = 10");
                strErgebnisDefinitionCalc.Add("  DEC = 5");
                strErgebnisDefinitionCalc.Add("      DIA-ENGLISH = Name ?");
                strErgebnisDefinitionCalc.Add("      DIA-GERMAN = " + TABCalcHeader[i]);
                strErgebnisDefinitionCalc.Add("      DIA-CZECH = Jmeno ?");
                strErgebnisDefinitionCalc.Add("      DIA-FRENCH = Nom ?");
                strErgebnisDefinitionCalc.Add("      DIA-ITALIAN = Nome ?");
                strErgebnisDefinitionCalc.Add("      DIA-SPANISH = ¿ Nombre ?");
                strErgebnisDefinitionCalc.Add("      DIA-PORTUGUE = Nome ?");
                strErgebnisDefinitionCalc.Add("      DIA-SWEDISH = Namn ?");
                strErgebnisDefinitionCalc.Add("      DIA-DANISH = Nimi ?");
                strErgebnisDefinitionCalc.Add("      DIA-FINNISH = Nimi ?");
                strErgebnisDefinitionCalc.Add("      DIA-DUTCH = Naam ?");
                strErgebnisDefinitionCalc.Add("      DIA-POLISH = Nazwa ?");
                strErgebnisDefinitionCalc.Add("      DIA-HUNGARIA = Neve ? ");
                strTABHeaderCalc += strHeaderTitle + " ";
                i++;
            }
            strErgebnisDefinitionCalc.Add("#STRUCTEND");
            strErgebnisDefinitionCalc.Add("NR " + strTABHeaderCalc);
            i = 0;
            foreach (DatenModell.Messpunkt tempPunkt in data.MesspunktListe)
            {
                strErgebnisDefinitionCalc.Add(i.ToString());
                i++;
            }
            strErgebnisDefinitionCalc.Add("[END]");

            System.IO.File.WriteAllLines(PRGPath + "\\" + TABFileNameCalc, strErgebnisDefinitionCalc.ToArray());

            List<String> heidenhain = new List<String>();
            int punktezähler = 0;
            // The first point alone supplies probe, approach length, workpiece top and safety
            // plane for the whole program, so MesspunktListe must hold at least one point;
            // coordinates and normals below still come from each point.
            DatenModell.Messpunkt myPunkt = data.MesspunktListe[0];
            // Doubling the probe radius gives the ball diameter printed in the header comment,
            // e.g. radius 1.5 gives 3.
            double Tasterkugelradius_in_mm = myPunkt.CurrentTaster.Tasterradius_in_mm * 2;
            double Anfahrlaenge_mm = myPunkt.Anfahrlaenge_mm;
            double Messtiefe_KORRgrösserNull_mm = myPunkt.Werkstueck.Zmax;
            double Sicherheitshöhe_mm = myPunkt.SicherheitsEbene;
            string Taster = myPunkt.CurrentTaster.TasterName;
            string PfadFestinstallierterZyklus = globalConfigHeidenhain.FesterTncOrdnerDerZyklen;
            bool AchsenNullenNach2Dzyklus = globalConfigHeidenhain.PpAusgabeAchsenNullstellen;
            string TasterOrientierung = globalConfigHeidenhain.TasterOrientierungM19oderM20;

            // Fixed at 1, so the program calls the probe-reading subprogram LBL201 appended by
            // SetzeLable instead of the external 201.cyc from the configured folder.
            int TastPGM_FestinstalierterZyklus = 1;

            //Programmkopf
            heidenhain.Add("0  BEGIN PGM " + PRGName + " MM");

            //Beschreibung                                                                                                                                                                                                                                        
            heidenhain.Add("; MESSEN 3D");
            // These header comment lines are formatted without InvariantCulture, unlike the NC
            // values further down.
            heidenhain.Add("; MESSKUGEL DURCHMESSER= " + Tasterkugelradius_in_mm);
            heidenhain.Add("; MESSDISTANZ= " + Anfahrlaenge_mm);
            heidenhain.Add("; WERKSTUECK_OBERS_Z= " + Messtiefe_KORRgrösserNull_mm.ToString("F" + globalConfigSystem.AnzahlKommastellenBeiMilimeter));

            //Werkzeugdefinition
            heidenhain.Add("TOOL CALL " + Taster + " Z S100");


            //3DTastsystemzyklus 
            if (TastPGM_FestinstalierterZyklus == 0)
            {
                heidenhain.Add("CALL PGM " + PfadFestinstallierterZyklus + "201.cyc ; MESSTASTER ");
            }
            if (TastPGM_FestinstalierterZyklus != 0)
            {
                heidenhain.Add("CALL LBL201 ; MESSTASTER ");
            }

            // The second TOOL CALL uses Q616, the effective ball radius LBL201 has just read, as
            // the DL length delta, so it must come after the LBL201 call; the configuration flag
            // only decides whether the tool name is repeated.
            if (globalConfigHeidenhain.WerkzeugNameBeiDoppeltemToolCall)
            { heidenhain.Add("TOOL CALL " + Taster + " Z S100 DL-Q616"); }
            else
            { heidenhain.Add("TOOL CALL  Z S100 DL-Q616"); }
            //Kommentar
            heidenhain.Add("; START MESSEN");

            // With a preset enabled, cycle 247 activates the configured reference point before the
            // first point is probed.
            if (globalConfigHeidenhain.VerwendePreset)
            {
                erzeugeNullpunkt(heidenhain);
            }

            // Each point yields one self-contained block; punktezähler counts from 0 and becomes
            // the table row, matching the rows created above from the same list in the same order.
            foreach (DatenModell.Messpunkt tempPunkt in data.MesspunktListe)
            {
                //Ermittlung der Daten des Messpunktes und des Normvektors
                //Anfahrpunkt X,Y,Z
                //a+b				XYZ
                //a-b				XYZ
                //b					XYZ
                //b+3mmNormVector	XYZ
                double Anfahrpunkt_X = tempPunkt.X_FlächenPunktRelInMillimeter + tempPunkt.X_NormVector_Rel * Anfahrlaenge_mm;
                double Anfahrpunkt_Y = tempPunkt.Y_FlächenPunktRelInMillimeter + tempPunkt.Y_NormVector_Rel * Anfahrlaenge_mm;
                double Anfahrpunkt_Z = tempPunkt.Z_FlächenPunktRelInMillimeter + tempPunkt.Z_NormVector_Rel * Anfahrlaenge_mm;
                double Surface_X = tempPunkt.X_FlächenPunktRelInMillimeter;
                double Surface_Vector_X = tempPunkt.X_NormVector_Rel;
                double Surface_Y = tempPunkt.Y_FlächenPunktRelInMillimeter;
                double Surface_Vector_Y = tempPunkt.Y_NormVector_Rel;
                double Surface_Z = tempPunkt.Z_FlächenPunktRelInMillimeter;
                double Surface_Vector_Z = tempPunkt.Z_NormVector_Rel;
                double Surface_x = tempPunkt.X_FlächenPunktRelInMillimeter;
                double Surface_y = tempPunkt.Y_FlächenPunktRelInMillimeter;
                double Surface_z = tempPunkt.Z_FlächenPunktRelInMillimeter;
                // Clearance X/Y equal the approach X/Y; the first move pairs them with the safety
                // height instead of Clearance_Z, so the probe arrives above the approach point
                // before it descends.
                double Clearance_X = tempPunkt.X_FlächenPunktRelInMillimeter + tempPunkt.X_NormVector_Rel * Anfahrlaenge_mm;
                double Clearance_Y = tempPunkt.Y_FlächenPunktRelInMillimeter + tempPunkt.Y_NormVector_Rel * Anfahrlaenge_mm;
                double Clearance_Z = tempPunkt.Z_FlächenPunktRelInMillimeter;
                // Safety height is measured from the workpiece top, e.g. SicherheitsEbene 20 and
                // Zmax 35 give retract moves to Z55.
                double Sichershöh_ge = Sicherheitshöhe_mm + Messtiefe_KORRgrösserNull_mm;
                double normdiff = Anfahrlaenge_mm;
                string normdiff2 = Anfahrlaenge_mm.ToString();
                double Surface_Vector_X_negativ = tempPunkt.X_NormVector_Rel * -1;
                double Surface_Vector_Y_negativ = tempPunkt.Y_NormVector_Rel * -1;
                double Surface_Vector_Z_negativ = tempPunkt.Z_NormVector_Rel * -1;
                double sx = tempPunkt.X_NormVector_Rel;
                double sy = tempPunkt.Y_NormVector_Rel;
                double sz = tempPunkt.Z_NormVector_Rel;
                double Surface_Vector_x = tempPunkt.X_NormVector_Rel;
                double Surface_Vector_y = tempPunkt.Y_NormVector_Rel;
                double Surface_Vector_z = 0;
                // A normal with no XY part would give a zero-length projection and a NaN angle
                // from the division, so X is set to 1, which yields angle 0.
                if (Surface_Vector_x == 0 & Surface_Vector_y == 0)
                {
                    Surface_Vector_z = 0;
                    Surface_Vector_x = 1;
                }
                double Surface_vector_x = 1;
                double Surface_vector_y = 0;
                double Surface_vector_z = 0;
                // Angle in degrees between the XY projection of the normal and the +X axis; Acos
                // alone yields only 0 to 180.
                double winkel = Math.Acos((Surface_Vector_x * Surface_vector_x + Surface_Vector_y * Surface_vector_y + Surface_Vector_z * Surface_vector_z) / (Math.Sqrt(Math.Pow(Surface_Vector_x, 2) + Math.Pow(Surface_Vector_y, 2) + Math.Pow(Surface_Vector_z, 2)) * Math.Sqrt(Math.Pow(Surface_vector_x, 2) + Math.Pow(Surface_vector_y, 2) + Math.Pow(Surface_vector_z, 2)))) * 180 / Math.PI;
                // Cases with negative Y mirror the angle to 360 minus it, giving a full 0 to 360
                // direction, while the other cases subtract 0 and keep it. Example: normal (0.6,
                // -0.8) gives Acos(0.6) = 53.13 and, as Y < 0, 306.87; normal (-1, 0) stays 180.
                if (Surface_Vector_x > 0 & Surface_Vector_y > 0)
                { winkel = winkel - 0; }
                if (Surface_Vector_x < 0 & Surface_Vector_y > 0)
                { winkel = winkel - 0; }
                if (Surface_Vector_x < 0 & Surface_Vector_y < 0)
                { winkel = 360 - winkel; }
                if (Surface_Vector_x > 0 & Surface_Vector_y < 0)
                { winkel = 360 - winkel; }
                if (Surface_Vector_x > 0 & Surface_Vector_y == 0)
                { winkel = winkel - 0; }
                if (Surface_Vector_x == 0 & Surface_Vector_y > 0)
                { winkel = winkel - 0; }
                if (Surface_Vector_x < 0 & Surface_Vector_y == 0)
                { winkel = winkel - 0; }
                if (Surface_Vector_x == 0 & Surface_Vector_y < 0)
                { winkel = 360 - winkel; }
                // Rounding to two decimals fixes the angle text written into Q43 and Q900.
                winkel = Math.Round(winkel, 2);

                //Kommentar
                heidenhain.Add("; MESSPUNKT NR" + punktezähler + " X" + Surface_X.ToString("F" + globalConfigSystem.AnzahlKommastellenBeiMilimeter) + " Y" + Surface_Y.ToString("F" + globalConfigSystem.AnzahlKommastellenBeiMilimeter) + " Z" + Surface_Z.ToString("F" + globalConfigSystem.AnzahlKommastellenBeiMilimeter));

                // Controlled by the same flag as the PLANE RESET at the end of the block, so every
                // point starts with all spatial angles at zero.
                if (AchsenNullenNach2Dzyklus)
                {
                    heidenhain.Add("PLANE SPATIAL SPA+0 SPB+0 SPC+0 STAY");
                }
                // Q42 holds the spindle angle plus 180 from LBL201; subtracting the surface angle
                // gives Q43 for orientation cycle 13, followed by the configured orientation line.
                // InvariantCulture keeps a decimal point in the angle.
                heidenhain.Add("Q43 = Q42 - " + Math.Abs(winkel).ToString(CultureInfo.InvariantCulture));
                heidenhain.Add("CYCL DEF 13.0 ORIENTIERUNG");
                heidenhain.Add("CYCL DEF 13.1 WINKELQ43");
                heidenhain.Add(TasterOrientierung);
                // Q900 is the surface angle turned by 180, e.g. 180+306.87, and is the input angle
                // for the offset rotation in LBL202.
                heidenhain.Add("Q900=180+" + winkel.ToString(CultureInfo.InvariantCulture) + " ; FLAECHENWINKEL");

                //3dAnfahrsequenz:
                heidenhain.Add("; ANFAHREN");
                // The first rapid move reaches the clearance XY at safety height, and the second
                // descends to the approach point; both use the configured number of decimals and a
                // decimal point regardless of culture.
                heidenhain.Add("L X" + Clearance_X.ToString("F" + globalConfigSystem.AnzahlKommastellenBeiMilimeter, CultureInfo.InvariantCulture) + " Y" + Clearance_Y.ToString("F" + globalConfigSystem.AnzahlKommastellenBeiMilimeter, CultureInfo.InvariantCulture) + " Z" + Sichershöh_ge.ToString("F" + globalConfigSystem.AnzahlKommastellenBeiMilimeter, CultureInfo.InvariantCulture) + " R0 FMAX");
                heidenhain.Add("L X" + Anfahrpunkt_X.ToString("F" + globalConfigSystem.AnzahlKommastellenBeiMilimeter, CultureInfo.InvariantCulture) + " Y" + Anfahrpunkt_Y.ToString("F" + globalConfigSystem.AnzahlKommastellenBeiMilimeter, CultureInfo.InvariantCulture) + " Z" + Anfahrpunkt_Z.ToString("F" + globalConfigSystem.AnzahlKommastellenBeiMilimeter, CultureInfo.InvariantCulture) + " FMAX");

                //Zyklusparameter für heidenhain
                heidenhain.Add("; ZYKLUSPARAMETER");
                heidenhain.Add("FN0: Q610=" + Surface_Vector_X_negativ.ToString("F" + globalConfigSystem.AnzahlKommastellenBeiMilimeter, CultureInfo.InvariantCulture) + " ; X-Vektor");//Normvektor ist von Fläche weg. wir fahren auf Fläche zu. also negativ
                heidenhain.Add("FN0: Q611=" + Surface_Vector_Y_negativ.ToString("F" + globalConfigSystem.AnzahlKommastellenBeiMilimeter, CultureInfo.InvariantCulture) + " ; Y-Vektor");//Normvektor ist von Fläche weg. wir fahren auf Fläche zu. also negativ
                heidenhain.Add("FN0: Q612=" + Surface_Vector_Z_negativ.ToString("F" + globalConfigSystem.AnzahlKommastellenBeiMilimeter, CultureInfo.InvariantCulture) + " ; Z-vektor");//Normvektor ist von Fläche weg. wir fahren auf Fläche zu. also negativ
                // Q603-Q605 hold the nominal surface point that TCH PROBE aims at and that LBL200
                // compares against.
                heidenhain.Add("FN0: Q603=" + Surface_X.ToString("F" + globalConfigSystem.AnzahlKommastellenBeiMilimeter, CultureInfo.InvariantCulture) + " ; X");
                heidenhain.Add("FN0: Q604=" + Surface_Y.ToString("F" + globalConfigSystem.AnzahlKommastellenBeiMilimeter, CultureInfo.InvariantCulture) + " ; Y");
                heidenhain.Add("FN0: Q605=" + Surface_Z.ToString("F" + globalConfigSystem.AnzahlKommastellenBeiMilimeter, CultureInfo.InvariantCulture) + " ; Z");

                //3dMesszyklus:
                heidenhain.Add("; MESSZYKLUS 3D");
                // Q603 is parked in Q700 around the probing and restored afterwards, so LBL200 and
                // the table row see the nominal value again.
                heidenhain.Add("FN0: Q700=Q603 ; Q603 SICHERN");
                heidenhain.Add("TCH PROBE 0.0 BEZUGSEBENE Q600 Z-");//kann auch jede andere Achse sein - aber wir taste ja Normal an!
                heidenhain.Add("TCH PROBE 0.1 XQ603 YQ604 ZQ605");
                // SYSREAD ID270 reads the current position after probing into Q600-Q602, the first
                // three values of the .tab row.
                heidenhain.Add("FN 18: SYSREAD Q600 = ID270 NR1 IDX1; akt.X - Position");//Gemessenen Wert Q600 ermitteln
                heidenhain.Add("FN 18: SYSREAD Q601 = ID270 NR1 IDX2; akt.Y - Position");//Gemessenen Wert Q601 ermitteln
                heidenhain.Add("FN 18: SYSREAD Q602 = ID270 NR1 IDX3; akt.Z - Position");//Gemessenen Wert Q602 ermitteln
                heidenhain.Add("FN0: Q603=Q700 ; Q603 SICHERN");

                //3dAnfahrsequenz: Vertikal#################################
                heidenhain.Add("; ANFAHREN SICHERHEITSEBENE");
                // Only Z moves, back to the safety height, before the next point's rapid XY move.
                heidenhain.Add("L Z" + Sichershöh_ge.ToString("F" + globalConfigSystem.AnzahlKommastellenBeiMilimeter, CultureInfo.InvariantCulture) + " R0 FMAX");

                //3dMesszyklus_Berechnungen:
                heidenhain.Add("; BERECHNUNG DER ABWEICHUNG");
                // LBL200 corrects the read position by length and ball radius and fills Q606 and
                // Q613-Q615 before the two table writes need them.
                heidenhain.Add("CALL LBL200 ; BERECHNUNG DER ABWEICHUNG");

                //3dMesszyklus_Ausgabeanweisungen:
                heidenhain.Add("; TABELLE SCHREIBEN");
                // FN 26 opens the table and FN 27 writes row punktezähler, taking one value per
                // listed column from Q600 onward; for point 3 the line reads TABWRITE 3/"XI YI ZI
                // XS YS ZS TOL "= Q600.
                heidenhain.Add("FN 26: TABOPEN " + PRGName + ".tab");
                heidenhain.Add("FN 27: TABWRITE " + punktezähler + "/ \"" + strTABHeader + "\"= Q600");

                heidenhain.Add("FN 26: TABOPEN " + PRGName + "_calc.tab");
                // The same row number goes into the _calc table, with values starting at Q610.
                heidenhain.Add("FN 27: TABWRITE " + punktezähler + "/ \"" + strTABHeaderCalc + "\"= Q610");

                if (AchsenNullenNach2Dzyklus)
                {
                    heidenhain.Add("PLANE RESET STAY");
                }
                heidenhain.Add("; ENDE PUNKT NR" + punktezähler);
                punktezähler++;
            }
            heidenhain.Add("; ENDE MESSEN");
            #region Festeroberteil

            //Festeroberteil
            SetzeLable(heidenhain);
            // SetzeLable has just appended the subprograms behind an unconditional jump to LBL249,
            // which sits directly before this M30, so the main flow skips the label bodies and
            // ends here.
            heidenhain.Add("M30");
            heidenhain.Add("END PGM " + PRGName + " MM");
            #endregion
            // The whole list passes through ReNumber.reNumber with 0 and 1 and is then written
            // over filename itself.
            string[] sourceHeidenhain = ReNumber.reNumber(heidenhain.ToArray(), 0, 1);
            System.IO.File.WriteAllLines(filename, sourceHeidenhain);
        }

        /// <summary>
        /// Appends cycle 247 with Q339 set to the configured preset number, framed by blank lines;
        /// the caller's list decides where in the program it lands.
        /// </summary>
        private static void erzeugeNullpunkt(List<String> heidenhain)
        {
            heidenhain.Add(" ");
            heidenhain.Add("CYCL DEF 247 BEZUGSPUNKT SETZEN ~");
            heidenhain.Add("     Q339=" + globalConfigHeidenhain.PresetNummer.ToString() + "   ;BEZUGSPUNKT-NUMMER");
            heidenhain.Add(" ");
        }

        /// <summary>
        /// Appends one calibration probe block per point to the caller's list and writes results
        /// into PRGName_kal.tab under the column string TABHeaderKal. It uses the probe radius
        /// without doubling, and row numbers restart at 0 to match the _kal rows laid out in
        /// export.
        /// </summary>
        private void erzeugeKalibrierung(string PRGName, string TABHeaderKal, List<String> heidenhain, DatenModell.MessProjekt data)
        {
            int punktezähler = 0;
            DatenModell.Messpunkt myPunkt = data.MesspunktListe[0];
            double Tasterkugelradius_in_mm = myPunkt.CurrentTaster.Tasterradius_in_mm;
            double Anfahrlaenge_mm = myPunkt.Anfahrlaenge_mm;
            double Messtiefe_KORRgrösserNull_mm = myPunkt.Werkstueck.Zmax;
            double Sicherheitshöhe_mm = myPunkt.SicherheitsEbene;
            string Taster = myPunkt.CurrentTaster.TasterName;
            string PfadFestinstallierterZyklus = globalConfigHeidenhain.FesterTncOrdnerDerZyklen;
            bool AchsenNullenNach2Dzyklus = globalConfigHeidenhain.PpAusgabeAchsenNullstellen;
            string TasterOrientierung = globalConfigHeidenhain.TasterOrientierungM19oderM20;
            // true selects CALL LBL205 below instead of the external 205.cyc.
            bool TastPGM_FestinstalierterZyklus = true;

            heidenhain.Add("; NULLPUNKT KALIBRIERKUGEL");
            heidenhain.Add("CYCL DEF 247 BEZUGSPUNKT SETZEN ~");
            foreach (DatenModell.Messpunkt tempPunkt in data.MesspunktListe)
            {
                //Anfahrpunkt X,Y,Z
                //a+b				XYZ
                //a-b				XYZ
                //b					XYZ
                //b+3mmNormVector	XYZ
                double Anfahrpunkt_X = tempPunkt.X_FlächenPunktRelInMillimeter + tempPunkt.X_NormVector_Rel * Anfahrlaenge_mm;
                double Anfahrpunkt_Y = tempPunkt.Y_FlächenPunktRelInMillimeter + tempPunkt.Y_NormVector_Rel * Anfahrlaenge_mm;
                double Anfahrpunkt_Z = tempPunkt.Z_FlächenPunktRelInMillimeter + tempPunkt.Z_NormVector_Rel * Anfahrlaenge_mm;
                double Surface_X = tempPunkt.X_FlächenPunktRelInMillimeter;
                double Surface_Vector_X = tempPunkt.X_NormVector_Rel;
                double Surface_Y = tempPunkt.Y_FlächenPunktRelInMillimeter;
                double Surface_Vector_Y = tempPunkt.Y_NormVector_Rel;
                double Surface_Z = tempPunkt.Z_FlächenPunktRelInMillimeter;
                double Surface_Vector_Z = tempPunkt.Z_NormVector_Rel;
                double Surface_x = tempPunkt.X_FlächenPunktRelInMillimeter + tempPunkt.X_NormVector_Rel * Anfahrlaenge_mm;
                double Surface_y = tempPunkt.Y_FlächenPunktRelInMillimeter + tempPunkt.Y_NormVector_Rel * Anfahrlaenge_mm;
                double Surface_z = tempPunkt.Z_FlächenPunktRelInMillimeter;
                double Clearance_X = tempPunkt.X_FlächenPunktRelInMillimeter + tempPunkt.X_NormVector_Rel * Anfahrlaenge_mm;
                double Clearance_Y = tempPunkt.Y_FlächenPunktRelInMillimeter + tempPunkt.Y_NormVector_Rel * Anfahrlaenge_mm;
                double Clearance_Z = tempPunkt.Z_FlächenPunktRelInMillimeter;
                double Sichershöh_ge = Sicherheitshöhe_mm + Messtiefe_KORRgrösserNull_mm;

                //Berechnung der Verfahrlänge        
                double normdiff = Anfahrlaenge_mm;
                string normdiff2 = Anfahrlaenge_mm.ToString();
                double Surface_Vector_X_negativ = tempPunkt.X_NormVector_Rel * -1;
                double Surface_Vector_Y_negativ = tempPunkt.Y_NormVector_Rel * -1;
                double Surface_Vector_Z_negativ = tempPunkt.Z_NormVector_Rel * -1;

                double sx = tempPunkt.X_NormVector_Rel;
                double sy = tempPunkt.Y_NormVector_Rel;
                double sz = tempPunkt.Z_NormVector_Rel;
                double Surface_Vector_x = tempPunkt.X_NormVector_Rel;
                double Surface_Vector_y = tempPunkt.Y_NormVector_Rel;
                double Surface_Vector_z = 0;
                if (Surface_Vector_x == 0 & Surface_Vector_y == 0)
                {
                    Surface_Vector_z = 0;
                    Surface_Vector_x = 1;
                }

                double Surface_vector_x = 1;
                double Surface_vector_y = 0;
                double Surface_vector_z = 0;
                // Same 0 to 360 surface angle as in export, e.g. normal (0, -1) gives Acos(0) = 90
                // and then 270.
                double winkel = Math.Acos((Surface_Vector_x * Surface_vector_x + Surface_Vector_y * Surface_vector_y + Surface_Vector_z * Surface_vector_z) / (Math.Sqrt(Math.Pow(Surface_Vector_x, 2) + Math.Pow(Surface_Vector_y, 2) + Math.Pow(Surface_Vector_z, 2)) * Math.Sqrt(Math.Pow(Surface_vector_x, 2) + Math.Pow(Surface_vector_y, 2) + Math.Pow(Surface_vector_z, 2)))) * 180 / Math.PI;
                if (Surface_Vector_x > 0 & Surface_Vector_y > 0)
                { winkel = winkel - 0; }
                if (Surface_Vector_x < 0 & Surface_Vector_y > 0)
                { winkel = winkel - 0; }
                if (Surface_Vector_x < 0 & Surface_Vector_y < 0)
                { winkel = 360 - winkel; }
                if (Surface_Vector_x > 0 & Surface_Vector_y < 0)
                { winkel = 360 - winkel; }
                if (Surface_Vector_x > 0 & Surface_Vector_y == 0)
                { winkel = winkel - 0; }
                if (Surface_Vector_x == 0 & Surface_Vector_y > 0)
                { winkel = winkel - 0; }
                if (Surface_Vector_x < 0 & Surface_Vector_y == 0)
                { winkel = winkel - 0; }
                if (Surface_Vector_x == 0 & Surface_Vector_y < 0)
                { winkel = 360 - winkel; }

                winkel = Math.Round(winkel, 2);

                if (AchsenNullenNach2Dzyklus)
                {
                    heidenhain.Add("PLANE SPATIAL SPA+0 SPB+0 SPC+0 STAY");
                }
                // Orientation and surface angle are emitted exactly as in export, so LBL201 data
                // in Q42 must already be present.
                heidenhain.Add("Q43 = Q42 - " + Math.Abs(winkel).ToString(CultureInfo.InvariantCulture));
                heidenhain.Add("CYCL DEF 13.0 ORIENTIERUNG");
                heidenhain.Add("CYCL DEF 13.1 WINKELQ43");
                heidenhain.Add(TasterOrientierung);
                heidenhain.Add("Q900=180+" + winkel.ToString(CultureInfo.InvariantCulture) + " ; FLAECHENWINKEL");
                heidenhain.Add("; ANFAHREN");

                //Zyklusparameter für heidenhain
                heidenhain.Add("; ZYKLUSPARAMETER");

                //3dMesszyklus:
                heidenhain.Add("; MESSZYKLUS 3D");
                // Here the nominal target is Q604-Q606 and the read position goes to Q601-Q603,
                // one parameter higher than in export, so Q604 is the value parked in Q700.
                heidenhain.Add("FN0: Q700=Q604 ; Q603 SICHERN");
                heidenhain.Add("TCH PROBE 0.0 BEZUGSEBENE Q601 Z-");//kann auch jede andere Achse sein - aber wir taste ja Normal an!
                heidenhain.Add("TCH PROBE 0.1 XQ604 YQ605 ZQ606");
                heidenhain.Add("FN 18: SYSREAD Q601 = ID270 NR1 IDX1; akt.X - Position");//Gemessenen Wert Q601 ermitteln
                heidenhain.Add("FN 18: SYSREAD Q602 = ID270 NR1 IDX2; akt.Y - Position");//Gemessenen Wert Q602 ermitteln
                heidenhain.Add("FN 18: SYSREAD Q603 = ID270 NR1 IDX3; akt.Z - Position");//Gemessenen Wert Q603 ermitteln
                heidenhain.Add("FN0: Q604=Q700 ; Q604 SICHERN");
                //3dAnfahrsequenz: Vertikal#################################
                heidenhain.Add("; ANFAHREN SICHERHEITSEBENE");

                //3dMesszyklus_Berechnungen:
                heidenhain.Add("; BERECHNUNG DER ABWEICHUNG");
                if (!TastPGM_FestinstalierterZyklus)
                { heidenhain.Add("CALL PGM " + PfadFestinstallierterZyklus + "205.cyc ; BERECHNUNG DER ABWEICHUNG"); }
                // LBL205 turns Q601-Q603 into nominal minus measured, which the TABWRITE below
                // stores from Q601 into DX, DY and DZ.
                if (TastPGM_FestinstalierterZyklus)
                { heidenhain.Add("CALL LBL205 ; BERECHNUNG DER ABWEICHUNG"); }
                //3dMesszyklus_Ausgabeanweisungen:
                heidenhain.Add("; TABELLE SCHREIBEN");
                heidenhain.Add("FN 26: TABOPEN " + PRGName + "_kal.tab");
                heidenhain.Add("FN 27: TABWRITE " + punktezähler + "/ \"" + TABHeaderKal + "\"= Q601");

                if (AchsenNullenNach2Dzyklus)
                {
                    heidenhain.Add("PLANE RESET STAY");
                }
                heidenhain.Add("; ENDE PUNKT NR" + punktezähler);
                punktezähler++;
            }
        }

        /// <summary>
        /// Appends the subprograms reached by CALL LBL: LBL200 deviation, LBL201 probe data, LBL202
        /// offset rotation, LBL203 a variant of the deviation, LBL205 calibration deltas. Each ends
        /// with LBL0, and the leading FN 9 jump (10 equals 10 always holds) skips over them to
        /// LBL249.
        /// </summary>
        private static void SetzeLable(List<string> heidenhain)
        {
            heidenhain.Add("FN 9: IF +10 EQU +10 GOTO LBL 249 ");

            heidenhain.Add("; LABEL SET");
            heidenhain.Add("LBL200 ; BERECHNUNG DER ABWEICHUNG");
            // LBL200 first corrects the read parameters by effective length Q607 and ball radius
            // Q616 along the approach vector Q610-Q612, then forms the differences Q710-Q712 to
            // the nominal values, copies them to Q613-Q615 for the _calc row, and takes their
            // length as Q606; differences 0.03, 0.04 and 0 give 0.05.
            heidenhain.Add("Q602=Q602-Q607+Q616");
            heidenhain.Add("Q601=Q601-(Q616*(Q610*-1))");
            heidenhain.Add("Q602=Q602-(Q616*(Q611*-1))");
            heidenhain.Add("Q602=Q602-(Q616*(Q612*-1))");
            heidenhain.Add("Q710=Q601-Q603");
            heidenhain.Add("Q711=Q602-Q604");
            heidenhain.Add("Q712=Q602-Q605");
            heidenhain.Add("Q613=Q710");
            heidenhain.Add("Q614=Q711");
            heidenhain.Add("Q615=Q712");
            heidenhain.Add("Q606=SQRT(SQ Q710 + SQ Q711 + SQ Q712)");
            heidenhain.Add("Q606=Q606");
            heidenhain.Add("LBL0");

            // LBL201 reads tool number, probe centre offsets, effective length, ball radius,
            // probing feed and spindle angle; 180 is added to the spindle angle before each point
            // derives Q43 from it.
            heidenhain.Add("LBL201 ; AUSLESN MESSTASTER");

            heidenhain.Add("FN 18: SYSREAD Q660 = ID20 NR1 ;Aktive Werkezu-Nummer ");
            heidenhain.Add("FN 18: SYSREAD Q661 = ID350 NR14 IDX1 ;TS: Mittenversatz Hauptachse X ");
            heidenhain.Add("FN 18: SYSREAD Q662 = ID350 NR14 IDX2 ;TS: Mittenversatz Nebenachse Y  ");
            heidenhain.Add("FN 18: SYSREAD Q607 = ID350 NR12 ;Wirksame Laenge");
            heidenhain.Add("FN 18: SYSREAD Q616 = ID350 NR11 ;Wirksamer Kugelradius");
            heidenhain.Add("FN 18: SYSREAD Q40 = ID1000 NR6120 ;Vorschub antasten");
            heidenhain.Add("FN 18: SYSREAD Q42 = ID1000 NR6162 ;Spindel Winkel");
            heidenhain.Add("Q42 = Q42 + 180");
            heidenhain.Add("LBL0");

            heidenhain.Add("LBL202 ; BERECHNUNG VERSATZ");
            // LBL202 splits Q661 along angle Q900 and Q662 along Q900+90 into X/Y parts and stores
            // the negated sums in Q663/Q664; Q661 0.01, Q662 0 and Q900 180 give Q803 -0.01, so
            // Q663 0.01 and Q664 0.
            heidenhain.Add("Q803 = Q661 * COS Q900 ");
            heidenhain.Add("Q804 = Q661 * SIN Q900 ");
            heidenhain.Add("Q800 = Q900 + 90");
            heidenhain.Add("Q833 = Q662 * COS Q800 ");
            heidenhain.Add("Q844 = Q662 * SIN Q800 ");
            heidenhain.Add("Q663 = Q803 + Q833");
            heidenhain.Add("Q664 = Q804 + Q844");
            heidenhain.Add("Q663 = Q663 * -1");
            heidenhain.Add("Q664 = Q664 * -1");
            heidenhain.Add("LBL0");

            heidenhain.Add("LBL203 ; BERECHNUNG DER ABWEICHUNG");
            // LBL203 subtracts Q900-Q902 from Q600-Q602 and then builds the same differences and
            // length Q606 as LBL200.
            heidenhain.Add("Q600=Q600-Q900");
            heidenhain.Add("Q601=Q601-Q901");
            heidenhain.Add("Q602=Q602-Q902");
            heidenhain.Add("Q710=Q600-Q603");
            heidenhain.Add("Q711=Q601-Q604");
            heidenhain.Add("Q712=Q602-Q605");
            heidenhain.Add("Q606=SQRT(SQ Q710 + SQ Q711 + SQ Q712)");
            heidenhain.Add("Q606=Q606");
            heidenhain.Add("LBL0");

            heidenhain.Add("LBL205 ; BERECHNUNG KALIBRIERWERTE");
            // LBL205 overwrites Q601-Q603 with nominal minus measured, e.g. nominal 10 and
            // measured 9.98 give 0.02.
            heidenhain.Add("Q601 = Q604 - Q601 ");
            heidenhain.Add("Q602 = Q605 - Q602 ");
            heidenhain.Add("Q603 = Q606 - Q603 ");
            heidenhain.Add("LBL0");
            // Jump target of the FN 9 at the start of this block; export appends M30 right after
            // it.
            heidenhain.Add("LBL249");
        }
    }
}
