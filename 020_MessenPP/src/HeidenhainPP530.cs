/*
 * Builds a Heidenhain measuring program for the points of a MessProjekt and writes it to filename.
 * Unless the global flag ErgebnissAusgabeInTabOderText is set, it first writes two result tables
 * next to it: the base name plus ".Tab" and plus "_calc.Tab". Each table gets a column header
 * block and one empty row per point, numbered 0 to n-1. The program then emits a header, one
 * probing block per point and a footer, and each block writes into the table row with the same
 * index. Settings come from the static globalConfigHeidenhain and globalConfigSystem, and the
 * finished lines go through ReNumber.reNumber before being written.
 */
using System;
using System.Collections.Generic;

using DatenModell;
using System.Runtime.CompilerServices;
using System.Windows.Forms;

namespace MessenPP
{
    public class HeidenhainPP530:IPP
    {
        public void export(string filename, MessProjekt data)
        {
            // Numbers are formatted with this NumberFormatInfo so the decimal separator is always
            // a dot, whatever the current culture.
            System.Globalization.NumberFormatInfo format= new System.Globalization.NumberFormatInfo();
            format.NumberDecimalSeparator = ".";
            // BaseFilename appears in the table BEGIN lines, the program name, TABOPEN and the
            // automation file names, so all of them follow the chosen output file name.
            var BaseFilename =System.IO.Path.GetFileNameWithoutExtension(filename);
            var path = System.IO.Path.GetDirectoryName(filename);

            // Both table files go into the same directory as filename (see path).
            var ergebnisFilenameTAB = System.IO.Path.GetFileNameWithoutExtension(filename) + ".Tab"; ;
            var ergebnisFilenameCalcTAB = System.IO.Path.GetFileNameWithoutExtension(filename) + "_calc.Tab";

            // These seven names are the column list that each point's TABWRITE into the _calc
            // table fills, starting at Q1110.
            var resutColumnU_calc = new List<string>(){ "XV", "YV", "ZV", "XK", "YK", "ZK", "TR" };
            // Header columns of the _calc table: the seven above plus TOL- and TOL+, which are
            // written separately from Q780.
            var CalcResultHeaderColumnMesseabweichung = new List<string>() { "XV", "YV", "ZV", "XK", "YK", "ZK", "TR", "TOL-", "TOL+" };

            // Joins the names with single spaces, e.g. "XV YV ZV XK YK ZK TR", the quoted column
            // list in the _calc TABWRITE.
            var resultHeaderLineAll_calc = string.Join(" ", resutColumnU_calc.ToArray());
            var stringoffsetY_calc = "";
            var stringToleranz = "TOL- TOL+";

            // Paired by index with resultHeaderIstSollColumn in the loop below, so that list must
            // hold at least as many entries (both have seven).
            var resultcolumnU = new List<string>() { "XI","YI","ZI","XS","YS","ZS","TOL"};

            // Paired by index with CalcResultHeaderColumnMesseabweichung; both hold nine entries.
            var resultcolumnUlang = new List<string>() { "ANFAHRVEKTOR IN X", "ANFAHRVEKTOR IN Y", "ANFAHRVEKTOR IN Z", "ABWEICHUNG IN X", "ABWEICHUNG IN Y", "ABWEICHUNG IN Z", "TASTER RADIUS", "TOL-", "TOL+" };
            var resultHeaderIstSollColumn = new List<string>() { "IST X", "IST Y", "IST Z", "SOLL X", "SOLL Y", "SOLL Z", "ABWEICHUNG VEKTOR" };
            var stringoffsetY = "";

            // Lines of the main result table: BEGIN, the #STRUCTBEGIN/#STRUCTEND column block, the
            // NR column line, one row per point, then [END].
            List<String> zeilen = new List<string>();
            zeilen.Add("BEGIN " + BaseFilename + ".tab");
            zeilen.Add("#STRUCTBEGIN");
            // counter picks the German caption for the column with the same index.
            var counter = 0;
            foreach (var item in resultcolumnU)
            {
                zeilen.Add("NAME = " + item);
                zeilen.Add("  TYPE = N");
                zeilen.Add("  WIDTH = 10");
                zeilen.Add("  DEC = 5");
                zeilen.Add("      DIA-ENGLISH = Name ?");
                zeilen.Add("      DIA-GERMAN = " + resultHeaderIstSollColumn[counter]);
                zeilen.Add("      DIA-CZECH = Jmeno ?");
                zeilen.Add("      DIA-FRENCH = Nom ?");
                zeilen.Add("      DIA-ITALIAN = Nome ?");
                zeilen.Add("      DIA-SPANISH = ¿ Nombre ?");
                zeilen.Add("      DIA-PORTUGUE = Nome ?");
                zeilen.Add("      DIA-SWEDISH = Namn ?");
                zeilen.Add("      DIA-DANISH = Nimi ?");
                zeilen.Add("      DIA-FINNISH = Nimi ?");
                zeilen.Add("      DIA-DUTCH = Naam ?");
                zeilen.Add("      DIA-POLISH = Nazwa ?");
                zeilen.Add("      DIA-HUNGARIA = Neve ? ");

                // Builds "XI YI ZI XS YS ZS TOL " with a trailing space; it is reused in the NR
                // line and as the column list of each point's TABWRITE.
                stringoffsetY = stringoffsetY + item+" ";

                counter++;
            }
            zeilen.Add("#STRUCTEND");
            // The header line lists NR followed by every column name.
            zeilen.Add("NR "+stringoffsetY);
            
            // One row per point, numbered 0, 1, 2 ...; these are the row numbers the per-point
            // TABWRITE uses through zeilenCounter.
            counter = 0;
            foreach (var item in data.MesspunktListe)
            {
                zeilen.Add(counter.ToString());
                counter++;
            }
            zeilen.Add("[END]");
            // Table files are only written in table mode; in text mode the program prints results
            // with F-PRINT instead (see the point loop).
            if (!DatenModell.globalConfigHeidenhain.ErgebnissAusgabeInTabOderText)
            {
                System.IO.File.WriteAllLines(path+"\\"+ergebnisFilenameTAB, zeilen.ToArray());
            }

            //Header und Ergebnisse für die Verrechnung schreiben

            List<String> zeilenShCalcResult = new List<string>();
            // The _calc table repeats the same layout with its nine columns and the longer German
            // captions.
            zeilenShCalcResult.Add("BEGIN " + BaseFilename + "_calc.tab");
            zeilenShCalcResult.Add("#STRUCTBEGIN");
            counter = 0;
            foreach (var item in CalcResultHeaderColumnMesseabweichung)
            {
                zeilenShCalcResult.Add("NAME = " + item);
                zeilenShCalcResult.Add("  TYPE = N");
                zeilenShCalcResult.Add("  WIDTH = 10");
                zeilenShCalcResult.Add("  DEC = 5");
                zeilenShCalcResult.Add("      DIA-ENGLISH = Name ?");
                zeilenShCalcResult.Add("      DIA-GERMAN = " + resultcolumnUlang[counter]);
                zeilenShCalcResult.Add("      DIA-CZECH = Jmeno ?");
                zeilenShCalcResult.Add("      DIA-FRENCH = Nom ?");
                zeilenShCalcResult.Add("      DIA-ITALIAN = Nome ?");
                zeilenShCalcResult.Add("      DIA-SPANISH = ¿ Nombre ?");
                zeilenShCalcResult.Add("      DIA-PORTUGUE = Nome ?");
                zeilenShCalcResult.Add("      DIA-SWEDISH = Namn ?");
                zeilenShCalcResult.Add("      DIA-DANISH = Nimi ?");
                zeilenShCalcResult.Add("      DIA-FINNISH = Nimi ?");
                zeilenShCalcResult.Add("      DIA-DUTCH = Naam ?");
                zeilenShCalcResult.Add("      DIA-POLISH = Nazwa ?");
                zeilenShCalcResult.Add("      DIA-HUNGARIA = Neve ? ");

                stringoffsetY_calc = stringoffsetY_calc + item + " ";

                counter++;
            }
            zeilenShCalcResult.Add("#STRUCTEND");
            zeilenShCalcResult.Add("NR " + stringoffsetY_calc);

            // Same row numbering from 0 as the main table, so a point's index addresses the same
            // row in both files.
            counter = 0;
            foreach (var item in data.MesspunktListe)
            {
                zeilenShCalcResult.Add(counter.ToString());
                counter++;
            }

            zeilenShCalcResult.Add("[END]");
            if (!DatenModell.globalConfigHeidenhain.ErgebnissAusgabeInTabOderText)
            {
                System.IO.File.WriteAllLines(path + "\\" + ergebnisFilenameCalcTAB, zeilenShCalcResult.ToArray());
            }

            // --------------------------- Messprogramm schreiben  jetzt beginnen ------------------------------------

            var ZeileGenerieren = new List<string>();

            // Index of the current point: used in the point comments and as the table row for
            // TABWRITE, starting at 0 to match the rows written above.
            var zeilenCounter = 0;

            // The first point supplies the header values and the starting probe name, so the
            // project needs at least one point.
            var messpunktObjekt = data.MesspunktListe[0];
            // The probe radius is doubled here and printed as the ball diameter in the header.
            var Toolradius = messpunktObjekt.CurrentTaster.Tasterradius_in_mm * 2;
            var AnfahrlaengeFixierung = messpunktObjekt.Anfahrlaenge_mm;
            // ZMax is taken once from the first point and is used for every point's safety height.
            var ZMax = messpunktObjekt.Werkstueck.Zmax;
            var Sicherheitsebene = messpunktObjekt.SicherheitsEbene; //z in mm relative
            var ToolName = messpunktObjekt.CurrentTaster.TasterName;
            var FesterTncOrdnerDerZyklen = DatenModell.globalConfigHeidenhain.FesterTncOrdnerDerZyklen;
            // Optional machine line placed after the orientation cycle; an empty string means it
            // is left out.
            var TasterOrientierungM19M20=DatenModell.globalConfigHeidenhain.TasterOrientierungM19oderM20;

            //Header (Kopfbereich, Beschreibender Bereich)
            ZeileGenerieren.Add("0  BEGIN PGM " + BaseFilename + " MM");
            // The header comments record the diameter, approach distance and workpiece top, all
            // formatted with the configured number of millimetre decimals.
            ZeileGenerieren.Add("; MESSEN 3D");
            ZeileGenerieren.Add("; MESSKUGEL DURCHMESSER= " + Toolradius.ToString("F" + DatenModell.globalConfigSystem.AnzahlKommastellenBeiMilimeter, format));
            ZeileGenerieren.Add("; MESSDISTANZ= " + AnfahrlaengeFixierung.ToString("F" + DatenModell.globalConfigSystem.AnzahlKommastellenBeiMilimeter, format));
            ZeileGenerieren.Add("; WERKSTUECK_OBERS_Z= " + ZMax.ToString("F" + DatenModell.globalConfigSystem.AnzahlKommastellenBeiMilimeter, format));

            // A nonzero ErzeugeDrezahl adds a spindle speed word, e.g. 500 gives "TOOL CALL name Z
            // S500".
            if (DatenModell.globalConfigHeidenhain.ErzeugeDrezahl != 0)
            {
                ZeileGenerieren.Add("TOOL CALL " + ToolName + " Z S" + DatenModell.globalConfigHeidenhain.ErzeugeDrezahl.ToString());
            }
            else
            {
                ZeileGenerieren.Add("TOOL CALL " + ToolName + " Z");
            }

            // The probe cycle program is called between the two TOOL CALLs, and it is taken from
            // the configured cycle folder.
            ZeileGenerieren.Add("CALL PGM " + FesterTncOrdnerDerZyklen + "201.cyc ; MESSTASTER ");

        
            // The second TOOL CALL adds DL-Q1116 and names the probe only when
            // WerkzeugNameBeiDoppeltemToolCall is set; otherwise the name is left empty.
            if (DatenModell.globalConfigHeidenhain.WerkzeugNameBeiDoppeltemToolCall)
            {
                if (DatenModell.globalConfigHeidenhain.ErzeugeDrezahl != 0)
                {
                    ZeileGenerieren.Add("TOOL CALL " + ToolName + " Z S" + DatenModell.globalConfigHeidenhain.ErzeugeDrezahl.ToString() + " DL-Q1116 ; MESSTASTER");
                }
                else
                {
                    ZeileGenerieren.Add("TOOL CALL " + ToolName + " Z DL-Q1116");
                }
            }
            else
            {
                if (DatenModell.globalConfigHeidenhain.ErzeugeDrezahl != 0)
                {
                    ZeileGenerieren.Add("TOOL CALL  Z S" + DatenModell.globalConfigHeidenhain.ErzeugeDrezahl.ToString() + " DL -Q1116");
                }
                else
                {
                    ZeileGenerieren.Add("TOOL CALL  Z DL-Q1116");
                }       
            }


            ZeileGenerieren.Add("; 3D ROT HANDLING");
            // Sets this system value to -1 here, and the footer sets it back to 0 after all
            // points.
            ZeileGenerieren.Add("FN 17: SYSWRITE ID 210 NR6 =-1");

            // When VerwendePreset is set, these four checks together emit a blank line, cycle 247
            // with Q339 set to PresetNummer, and another blank line.
            if (globalConfigHeidenhain.VerwendePreset)
            {
                ZeileGenerieren.Add(" ");
            }
            if (globalConfigHeidenhain.VerwendePreset)
            {
                ZeileGenerieren.Add("CYCL DEF 247 BEZUGSPUNKT SETZEN ~");
            }

            if (globalConfigHeidenhain.VerwendePreset)
            {
                ZeileGenerieren.Add("     Q339=+" + globalConfigHeidenhain.PresetNummer.ToString() + ";BEZUGSPUNKT-NUMMER");
            }
            
            
            if (globalConfigHeidenhain.VerwendePreset)
            {
                ZeileGenerieren.Add(" ");
            }

            // Each of these PLANE lines is matched by a footer line under the same flag.
            if (DatenModell.globalConfigHeidenhain.PpAusgabeAchsenNullstellen)
            {
                ZeileGenerieren.Add("PLANE SPATIAL SPA+0 SPB+0 SPC+0 STAY");
            }
            if (DatenModell.globalConfigHeidenhain.PpAusgabePlanResetTurn)
            {
                ZeileGenerieren.Add("PLANE RESET TURN MB MAX FMAX");
            }

            //Body
            foreach (var item in data.MesspunktListe)
            {
                // Probe size, approach length and safety plane are read again for each point,
                // because they can differ from the first point's values.
                Toolradius = item.CurrentTaster.Tasterradius_in_mm * 2;
                AnfahrlaengeFixierung = item.Anfahrlaenge_mm;
                Sicherheitsebene = item.SicherheitsEbene; //z in mm relative
                var ToolName_Anpassen = item.CurrentTaster.TasterName;

                // Approach point: the surface point moved out along its normal by the approach
                // length. For example, surface (10, 20, 5), normal (0, 0, 1) and length 3 give
                // (10, 20, 8).
                var x1 = item.X_FlächenPunktRelInMillimeter + item.X_NormVector_Rel * AnfahrlaengeFixierung;
                var y1 = item.Y_FlächenPunktRelInMillimeter + item.Y_NormVector_Rel * AnfahrlaengeFixierung;
                var z1 = item.Z_FlächenPunktRelInMillimeter + item.Z_NormVector_Rel * AnfahrlaengeFixierung;

                var xAnfahrPunkt = item.X_FlächenPunktRelInMillimeter;
                var yAnfahrPunkt = item.Y_FlächenPunktRelInMillimeter;
                var zAnfahrPunkt = item.Z_FlächenPunktRelInMillimeter ;

                // Same X and Y as x1 and y1, used for the first rapid move above the point at the
                // safety height.
                var xAnfahrPunkt1 = item.X_FlächenPunktRelInMillimeter + item.X_NormVector_Rel * AnfahrlaengeFixierung;
                var yAnfahrPunkt1 = item.Y_FlächenPunktRelInMillimeter + item.Y_NormVector_Rel * AnfahrlaengeFixierung;

                // Absolute safety height, e.g. SicherheitsEbene 50 above ZMax 10 gives Z60.
                var zSecurityPlane = Sicherheitsebene + ZMax;
                var distancx4to4 = AnfahrlaengeFixierung;
                var Messdistanz4 = AnfahrlaengeFixierung.ToString("F" + DatenModell.globalConfigSystem.AnzahlKommastellenBeiMilimeter, format);

                // The reversed normal points into the surface and is passed to the probe cycle as
                // its direction (Q1110 to Q1112).
                var xNormVectorUmgedreht = item.X_NormVector_Rel * (-1);
                var yNormVectorUmgedreht = item.Y_NormVector_Rel * (-1);
                var zNormVectorUmgedreht = item.Z_NormVector_Rel * (-1);

                // Only the XY part of the normal is used for the angle; Z is held at 0. A vertical
                // normal, with X and Y both 0, is treated as (1, 0), which gives an angle of 0.
                var xVektor = item.X_NormVector_Rel;
                var yVektor = item.Y_NormVector_Rel;
                var zVektor = 0;

                if (xVektor == 0 && yVektor == 0)
                {
                    zVektor = 0;
                    xVektor = 1;
                }
                var x8_2 = 1;
                var y8_2 = 0;
                var z8_2 = 0;

                // The angle to the X axis (1, 0, 0) comes from the cosine formula. For example,
                // (0, -1) gives cos 0, which is 90 degrees.
                var zaehler = (((xVektor * x8_2) + (yVektor * y8_2) + (zVektor * z8_2)));
                var nenner = (Math.Sqrt(Math.Pow(xVektor, 2) + Math.Pow(yVektor, 2) + Math.Pow(zVektor, 2)) * Math.Sqrt(Math.Pow(x8_2, 2) + Math.Pow(y8_2, 2) + Math.Pow(z8_2, 2)));  //sqrt(x^2+y^2+z^2)*sqrt(x8^2+y8^2+z8^2)
                var bruch = zaehler / nenner;
                var winkelMitVorzeichen = Math.Acos(bruch) * (180 / Math.PI);

                // Acos only yields 0 to 180 degrees, so when Y is negative the angle is mirrored
                // to 360 minus it. (0, -1) becomes 270, and (-0.7071, -0.7071) goes from 135 to
                // 225. Cases with Y of 0 or above keep the Acos value.
                if(xVektor>0 && yVektor>0)
                {winkelMitVorzeichen = winkelMitVorzeichen - 0;}    //1 +
                if (xVektor < 0 && yVektor > 0)
                { winkelMitVorzeichen = winkelMitVorzeichen - 0;}    //2 +
                if (xVektor < 0 && yVektor < 0)
                {winkelMitVorzeichen = 360 - winkelMitVorzeichen; }   //4 -
                if (xVektor > 0 && yVektor < 0)
                { winkelMitVorzeichen = 360 - winkelMitVorzeichen; }   //3 -
                if (xVektor > 0 && yVektor == 0)
                {winkelMitVorzeichen = winkelMitVorzeichen - 0;}    //2 +
                if (xVektor == 0 && yVektor > 0)
                {winkelMitVorzeichen = winkelMitVorzeichen - 0;}    //1 +
                if (xVektor < 0 && yVektor == 0)
                {winkelMitVorzeichen = winkelMitVorzeichen - 0;  } //3 +
                if (xVektor == 0 && yVektor < 0)
                { winkelMitVorzeichen = 360 - winkelMitVorzeichen;}  //4 -

                winkelMitVorzeichen = Math.Round(winkelMitVorzeichen, 2);

                // When this point uses a different probe than the previous one, it emits the probe
                // change sequence with a fixed S100 and shows a modal message box that stops the
                // export until it is closed. ToolName is then updated, so later points with the
                // same probe do not repeat the change.
                if (ToolName != ToolName_Anpassen)
                {
                    ZeileGenerieren.Add("TOOL CALL " + ToolName_Anpassen + " Z S100");
                    ZeileGenerieren.Add("CALL PGM " + FesterTncOrdnerDerZyklen + "201.cyc ; MESSTASTER ");

                    if (DatenModell.globalConfigHeidenhain.WerkzeugNameBeiDoppeltemToolCall)
                    {
                        ZeileGenerieren.Add("TOOL CALL " + ToolName_Anpassen + " Z S100 DL-Q1116");
                    }
                    else
                    {
                        ZeileGenerieren.Add("TOOL CALL  Z S100 DL-Q1116");
                    }

                    System.Windows.Forms.MessageBox.Show("Achtung Messtaster wurde gewechselt bitte prüfen");
                    ToolName = ToolName_Anpassen;
                }

                // Comment line with the point index and its surface coordinates.
                ZeileGenerieren.Add("; MESSPUNKT NR" + zeilenCounter.ToString() + " X" + xAnfahrPunkt.ToString("F" + DatenModell.globalConfigSystem.AnzahlKommastellenBeiMilimeter, format) + " Y" + yAnfahrPunkt.ToString("F" + DatenModell.globalConfigSystem.AnzahlKommastellenBeiMilimeter, format) + " Z" + zAnfahrPunkt.ToString("F" + DatenModell.globalConfigSystem.AnzahlKommastellenBeiMilimeter, format));
                ZeileGenerieren.Add("; MESSDISTANZ= " + AnfahrlaengeFixierung.ToString("F" + DatenModell.globalConfigSystem.AnzahlKommastellenBeiMilimeter, format));
                // The minimum and maximum tolerance go into Q780 and Q781; the TABWRITE for the
                // TOL- and TOL+ columns later starts at Q780.
                ZeileGenerieren.Add("FN0: Q780=" + item.MyTolerance.ToleranzMin.ToString("F" + DatenModell.globalConfigSystem.AnzahlKommastellenBeiMilimeter, format) + " ; ToleranzMin");
                ZeileGenerieren.Add("FN0: Q781=" + item.MyTolerance.ToleranzMax.ToString("F" + DatenModell.globalConfigSystem.AnzahlKommastellenBeiMilimeter, format) + " ; ToleranzMax");
                // Q43 becomes Q42 minus the computed angle. Cycle 13 then orients with Q43.
                ZeileGenerieren.Add("Q43 = Q42 - " + Math.Abs(winkelMitVorzeichen).ToString("F" + DatenModell.globalConfigSystem.AnzahlKommastellenBeiMilimeter, format));
                ZeileGenerieren.Add("CYCL DEF 13.0 ORIENTIERUNG");
                ZeileGenerieren.Add("CYCL DEF 13.1 WINKELQ43");
                if (TasterOrientierungM19M20 != "")
                {
                    ZeileGenerieren.Add(TasterOrientierungM19M20);
                }
                // Emits the surface angle as the expression 180+angle, e.g. "Q900=180+270.00" for
                // a normal of (0, -1).
                ZeileGenerieren.Add("Q900=180+" + winkelMitVorzeichen.ToString("F" + DatenModell.globalConfigSystem.AnzahlKommastellenBeiMilimeter, format) + " ; FLAECHENWINKEL"); //+

                ZeileGenerieren.Add("CALL PGM " + FesterTncOrdnerDerZyklen + "202.cyc ; BERECHNUNG VERSATZ");

                // Two moves follow: a rapid to the approach XY at the safety height, then a rapid
                // down to the full approach point (x1, y1, z1).
                ZeileGenerieren.Add("; ANFAHREN");

                //Erstanfahrt
                ZeileGenerieren.Add("L X" + xAnfahrPunkt1.ToString("F" + DatenModell.globalConfigSystem.AnzahlKommastellenBeiMilimeter, format) + " Y" +
                                     yAnfahrPunkt1.ToString("F" + DatenModell.globalConfigSystem.AnzahlKommastellenBeiMilimeter, format) + " Z" +
                                     zSecurityPlane.ToString("F" + DatenModell.globalConfigSystem.AnzahlKommastellenBeiMilimeter, format) + " R0 FMAX");

                //Anfahrt auf den Messpunkt
                ZeileGenerieren.Add("L X" + x1.ToString("F" + DatenModell.globalConfigSystem.AnzahlKommastellenBeiMilimeter, format) + " Y" +
                                    y1.ToString("F" + DatenModell.globalConfigSystem.AnzahlKommastellenBeiMilimeter, format) + " Z" +
                                    z1.ToString("F" + DatenModell.globalConfigSystem.AnzahlKommastellenBeiMilimeter, format) + " FMAX");


                // An incremental move by Q1003 and Q1004 at feed Q40; none of these three are set
                // by lines this method emits.
                ZeileGenerieren.Add("L IXQ1003 IYQ1004 FQ40");

                ZeileGenerieren.Add("; ZYKLUSPARAMETER");
                // The cycle parameters are the reversed normal (Q1110 to Q1112) and the surface
                // point (Q1013 to Q1015).
                ZeileGenerieren.Add("FN0: Q1110=" + xNormVectorUmgedreht.ToString("F" + DatenModell.globalConfigSystem.AnzahlKommastellenBeiMilimeter, format) + " ; X-Vektor");
                ZeileGenerieren.Add("FN0: Q1111=" + yNormVectorUmgedreht.ToString("F" + DatenModell.globalConfigSystem.AnzahlKommastellenBeiMilimeter, format) + " ; Y-Vektor");
                ZeileGenerieren.Add("FN0: Q1112=" + zNormVectorUmgedreht.ToString("F" + DatenModell.globalConfigSystem.AnzahlKommastellenBeiMilimeter, format) + " ; Z-vektor");
                ZeileGenerieren.Add("FN0: Q1013=" + xAnfahrPunkt.ToString("F" + DatenModell.globalConfigSystem.AnzahlKommastellenBeiMilimeter, format) + " ; X");
                ZeileGenerieren.Add("FN0: Q1014=" + yAnfahrPunkt.ToString("F" + DatenModell.globalConfigSystem.AnzahlKommastellenBeiMilimeter, format) + " ; Y");
                ZeileGenerieren.Add("FN0: Q1015=" + zAnfahrPunkt.ToString("F" + DatenModell.globalConfigSystem.AnzahlKommastellenBeiMilimeter, format) + " ; Z");

                ZeileGenerieren.Add("; MESSZYKLUS 3D");
                // Q1013 is copied to Q700 before the probe cycle and copied back after it, so the
                // X target set above holds again when cycle 200 runs.
                ZeileGenerieren.Add("FN0: Q700=Q1013 ; Q1013 SICHERN");
                ZeileGenerieren.Add("TCH PROBE 4.0 MESSEN 3D");
                ZeileGenerieren.Add("TCH PROBE 4.1 Q1010");
                ZeileGenerieren.Add("TCH PROBE 4.2 IXQ1110 IYQ1111 IZQ1112");
                // Both ABST and MB use the approach length, so the probe searches over, and backs
                // off by, the same distance it was placed away from the surface.
                ZeileGenerieren.Add("TCH PROBE 4.3 ABST" + Messdistanz4 + " FQ40 MB" + distancx4to4.ToString("F" + DatenModell.globalConfigSystem.AnzahlKommastellenBeiMilimeter, format) + " BEZUGSSYSTEM:0");
                ZeileGenerieren.Add("FN0: Q1013=Q700 ; Q1013 SICHERN");


                ZeileGenerieren.Add("; ANFAHREN SICHERHEITSEBENE");
                // After probing, the probe retracts straight up to the safety height before the
                // deviation cycle is called.
                ZeileGenerieren.Add("L Z" + zSecurityPlane.ToString("F" + DatenModell.globalConfigSystem.AnzahlKommastellenBeiMilimeter, format) + " R0 FMAX");

                ZeileGenerieren.Add("; Q PARAMETER SOLL WERTE");
                ZeileGenerieren.Add("; BERECHNUNG DER ABWEICHUNG");

                ZeileGenerieren.Add("CALL PGM " + FesterTncOrdnerDerZyklen + "200.cyc ; BERECHNUNG DER ABWEICHUNG");//Programm zur Ermittlung und schreibrn von reg Parametern

                // In table mode, each point opens both tables and writes row zeilenCounter: the
                // main table from Q1010, then the _calc table from Q1110 and from Q780 for the
                // tolerances.
                if (!DatenModell.globalConfigHeidenhain.ErgebnissAusgabeInTabOderText)
                {
                    ZeileGenerieren.Add("; TABELLE SCHREIBEN");
                }
                if (!DatenModell.globalConfigHeidenhain.ErgebnissAusgabeInTabOderText)
                {
                    ZeileGenerieren.Add("FN 26: TABOPEN " + BaseFilename + ".tab");
                }
                if (!DatenModell.globalConfigHeidenhain.ErgebnissAusgabeInTabOderText)
                {
                    // The quoted column list is stringoffsetY, so the main table columns are
                    // filled starting at Q1010, the same parameter the probe cycle gets in TCH
                    // PROBE 4.1.
                    ZeileGenerieren.Add("FN 27: TABWRITE " + zeilenCounter + "/ \"" + stringoffsetY + "\"= Q1010");
                }
                if (!DatenModell.globalConfigHeidenhain.ErgebnissAusgabeInTabOderText)
                {
                    ZeileGenerieren.Add("FN 26: TABOPEN " + BaseFilename + "_calc.tab");
                }
                if (!DatenModell.globalConfigHeidenhain.ErgebnissAusgabeInTabOderText)
                {
                    ZeileGenerieren.Add("FN 27: TABWRITE " + zeilenCounter + "/ \"" + resultHeaderLineAll_calc + "\"= Q1110");
                }
                if (!DatenModell.globalConfigHeidenhain.ErgebnissAusgabeInTabOderText)
                {
                    ZeileGenerieren.Add("FN 27: TABWRITE " + zeilenCounter + "/ \"" + stringToleranz + "\"= Q780");
                }
                // In text mode, results are printed through the MESSEN.A format file in the cycle
                // folder into BaseFilename.txt.
                if (DatenModell.globalConfigHeidenhain.ErgebnissAusgabeInTabOderText)
                {
                    ZeileGenerieren.Add("FN 16: F-PRINT " + FesterTncOrdnerDerZyklen + "MESSEN.A / " + BaseFilename + ".txt");
                }


                // Printing to the machine screen as well needs both text mode and
                // ErgebnissausgabeAufMaschinenMonitor.
                if (DatenModell.globalConfigHeidenhain.ErgebnissAusgabeInTabOderText & DatenModell.globalConfigHeidenhain.ErgebnissausgabeAufMaschinenMonitor)
                {
                    ZeileGenerieren.Add("FN 16: F-PRINT " + FesterTncOrdnerDerZyklen + "MESSEN.A / SCREEN:");
                }
                ZeileGenerieren.Add("; ENDE PUNKT NR" + zeilenCounter.ToString());
                // Incremented only at the end of the block, so the first point writes row 0.
                zeilenCounter++;


            }

            //Footer 
            if (DatenModell.globalConfigHeidenhain.PpAusgabeAchsenNullstellen)
            {
                // The footer mirrors the header PLANE options, resetting the plane after the last
                // point.
                ZeileGenerieren.Add("PLANE RESET STAY");
            }
            if (DatenModell.globalConfigHeidenhain.PpAusgabePlanResetTurn)
            {
                ZeileGenerieren.Add("PLANE RESET TURN MB MAX FMAX");
            }
            ZeileGenerieren.Add("; 3D ROT HANDLING");
            // Returns the system value set to -1 in the header to 0.
            ZeileGenerieren.Add("FN 17: SYSWRITE ID 210 NR6 =0");

            #region MessergebnisseFürAutomatinSenden

            // For automation, the program copies both tables to FileWatcherPfad. It then prints a
            // trigger file from Trigger.a, copies it to the same folder and deletes the local
            // copy. These lines are emitted whenever MessergebnisseSendenFuerAutomation is set,
            // independent of the table or text mode.
            if (DatenModell.globalConfigHeidenhain.MessergebnisseSendenFuerAutomation)
            {
                ZeileGenerieren.Add("; Automation");
                ZeileGenerieren.Add("DECLARE STRING QS10 = \"" + BaseFilename + ".tab\"");
                ZeileGenerieren.Add("DECLARE STRING QS11 = \"" + BaseFilename + "_calc.tab\"");
                ZeileGenerieren.Add("DECLARE STRING QS12 = \"" + BaseFilename + ".png\"");
                ZeileGenerieren.Add("FUNCTION FILECOPY \"" + BaseFilename + ".tab\" TO ~");
                ZeileGenerieren.Add("\"" + DatenModell.globalConfigHeidenhain.FileWatcherPfad + "\"");
                ZeileGenerieren.Add("FUNCTION FILECOPY \"" + BaseFilename + "_calc.tab\" TO ~");
                ZeileGenerieren.Add("\"" + DatenModell.globalConfigHeidenhain.FileWatcherPfad + "\"");

                ZeileGenerieren.Add("FN 16:  F-PRINT " + DatenModell.globalConfigHeidenhain.FesterTncOrdnerDerZyklen + "Trigger.a / " + BaseFilename + "Trigger.a");
                ZeileGenerieren.Add("FUNCTION FILECOPY \"" + BaseFilename + "Trigger.a\" TO ~");
                ZeileGenerieren.Add("\"" + DatenModell.globalConfigHeidenhain.FileWatcherPfad + "\"");
                ZeileGenerieren.Add("FUNCTION FILEDELETE \"" + BaseFilename + "Trigger.a\"");
            }


            #endregion

            // M30 has to come before END PGM, which closes the program with the same name and unit
            // as BEGIN PGM.
            ZeileGenerieren.Add("M30");



            ZeileGenerieren.Add("END PGM " + BaseFilename + " MM");
            // The assembled lines pass through ReNumber.reNumber with arguments 0 and 1, and its
            // result, not ZeileGenerieren itself, is written to filename.
            var NumberpointToNumberlines = ReNumber.reNumber(ZeileGenerieren.ToArray(), 0, 1);
            System.IO.File.WriteAllLines(filename, NumberpointToNumberlines);

        }

    }
}
