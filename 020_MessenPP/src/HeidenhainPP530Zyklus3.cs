/*
 * Turns a measuring project into a CNC probing program plus two companion table files, all written
 * into the folder of the given file name. export first writes the ".Tab" and "_calc.Tab" tables,
 * each holding column definitions and one numbered row per measuring point. While doing so it
 * collects the column-name strings Nr2 and Nr22, so the tables must be built before the program
 * text that reuses them in its TABWRITE lines. It then appends a header, system reads, one probing
 * block per point and an optional automation section. Last it adds the program end, passes the
 * lines through ReNumber.reNumber and writes them to the given file name.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.IO;
using System.Globalization;

using ZENLELIN;

using DatenModell;


namespace MessenPP
{
    /// <summary>
    /// Export target selected through the IPP interface; it keeps no state between calls, and all
    /// settings come from globalConfigHeidenhain and globalConfigSystem.
    /// </summary>
    public class HeidenhainPP530Zyklus3 : IPP
    {
        /// <summary>
        /// Builds three files from one call: the program at filename and the two tables next to it.
        /// The point list must hold at least one point, because the header reads
        /// data.MesspunktListe[0] after both tables are already on disk.
        /// </summary>
        public void export(string filename, DatenModell.MessProjekt data)
        {

            // The base name without extension names the program, both tables and, in the
            // automation section, the trigger file. The TABOPEN lines refer to the tables by this
            // name, so the program and its tables stay linked only while this name is shared.
            string pathName = Path.GetFileNameWithoutExtension(filename);
            string pathDir = Path.GetDirectoryName(filename);

            // The table files are named from the base name, e.g. "Part7.h" gives "Part7.Tab" and
            // "Part7_calc.Tab", written into pathDir.
            string pathtab1 = Path.GetFileNameWithoutExtension(filename) + ".Tab";
            string pathtab2 = Path.GetFileNameWithoutExtension(filename) + "_calc.Tab";

            List<string> liste1 = new List<string>() { "XV", "YV", "ZV", "XK", "YK", "ZK", "TR" };
            // Column names of the "_calc" table; the nine entries are paired by index with the
            // nine German labels in resultListetemp2.
            List<string> liste2 = new List<string>() { "XV", "YV", "ZV", "XK", "YK", "ZK", "TR", "TOL-", "TOL+" };

            string Nr1 = String.Join(" ", liste1.ToArray());
            


            // Column names of the first table, in the order XI YI ZI XS YS ZS TOL. This order
            // matches Q710 to Q716 of each probing block: measured X, Y, Z, nominal X, Y, Z and
            // the length of the deviation vector.
            List<string> resultListetemp = new List<string>();
            resultListetemp.Add("XI");
            resultListetemp.Add("YI");
            resultListetemp.Add("ZI");
            resultListetemp.Add("XS");
            resultListetemp.Add("YS");
            resultListetemp.Add("ZS");
            resultListetemp.Add("TOL");

                

                // German dialog labels for liste2, read by the same index i, so both lists must
                // keep the same length and order.
                List<string> resultListetemp2 = new List<string>() {
                    "ANFAHRVEKTOR IN X", "ANFAHRVEKTOR IN Y", "ANFAHRVEKTOR IN Z",
                    "ABWEICHUNG IN X", "ABWEICHUNG IN Y", "ABWEICHUNG IN Z",
                    "TASTER RADIUS","TOL-", "TOL+"};

                // German dialog labels for resultListetemp; the loop reads resultListetempNNN[i]
                // for each column, so this list needs at least seven entries.
                List<string> resultListetempNNN = new List<string>() { "IST X", "IST Y", "IST Z", "SOLL X", "SOLL Y", "SOLL Z", "ABWEICHUNG VEKTOR" };

                // Both strings collect the column names with a trailing space, e.g. "XI YI ZI XS
                // YS ZS TOL ", and are reused later in the FN 27 TABWRITE lines as the quoted
                // column list.
                string Nr2 = "";
                string Nr22 = "";


                // Column pair written by a separate TABWRITE in each point block, from Q780
                // onward.
                string NrSecond = "TOL- TOL+";

                List<string> resultListetablle1 = new List<string>();
                {
                    // The table starts with a BEGIN line carrying its own lower-case ".tab" name,
                    // followed by the structure block of column definitions.
                    resultListetablle1.Add("BEGIN " + pathName + ".tab");
                    resultListetablle1.Add("#STRUCTBEGIN");

                    int i = 0;
                    foreach (string tempname in resultListetemp)
                    {
                        // Every column is numeric, 10 wide with 5 decimals. Only the German dialog
                        // text changes per column; the other languages get fixed placeholder text.
                        resultListetablle1.Add("NAME = " + tempname);

                        resultListetablle1.Add("  TYPE = N");
                        resultListetablle1.Add("  WIDTH = 10");
                        resultListetablle1.Add("  DEC = 5");
                        resultListetablle1.Add("      DIA-ENGLISH = Name ?");
                        resultListetablle1.Add("      DIA-GERMAN = " + resultListetempNNN[i]);
                        resultListetablle1.Add("      DIA-CZECH = Jmeno ?");
                        resultListetablle1.Add("      DIA-FRENCH = Nom ?");
                        resultListetablle1.Add("      DIA-ITALIAN = Nome ?");
                        resultListetablle1.Add("      DIA-SPANISH = ¿ Nombre ?");
                        resultListetablle1.Add("      DIA-PORTUGUE = Nome ?");
                        resultListetablle1.Add("      DIA-SWEDISH = Namn ?");
                        resultListetablle1.Add("      DIA-DANISH = Nimi ?");
                        resultListetablle1.Add("      DIA-FINNISH = Nimi ?");
                        resultListetablle1.Add("      DIA-DUTCH = Naam ?");
                        resultListetablle1.Add("      DIA-POLISH = Nazwa ?");
                        resultListetablle1.Add("      DIA-HUNGARIA = Neve ? ");
                        Nr2 = Nr2 + tempname + " ";

                        i++;
                    }

                    resultListetablle1.Add("#STRUCTEND");
                    // The NR line lists the column names after the row-number column, in the same
                    // order as the definitions above.
                    resultListetablle1.Add("NR " + Nr2);
                    i = 0;
                    // Writes one row number per measuring point, 0 to n-1, and no values. These
                    // numbers match the counter j used in the program's TABWRITE lines, so the row
                    // count must equal the number of points.
                    foreach (Messpunkt temp in data.MesspunktListe)
                    {
                        resultListetablle1.Add(i.ToString());
                        i++;
                    }
                    resultListetablle1.Add("[END]");
                    // The path is joined with a backslash, so the tables land in the same folder
                    // as the program file.
                    File.WriteAllLines(pathDir + "\\" + pathtab1, resultListetablle1.ToArray());
                }


                List<string> resultListetablle2 = new List<string>();
                {
                    // Second table, same layout as the first, with the nine columns of liste2 and
                    // labels from resultListetemp2.
                    resultListetablle2.Add("BEGIN " + pathName + "_calc.tab");

                    resultListetablle2.Add("#STRUCTBEGIN");

                    int i = 0;
                    foreach (string tempname in liste2)
                    {
                        resultListetablle2.Add("NAME = " + tempname);

                        resultListetablle2.Add("  TYPE = N");
                        resultListetablle2.Add("  WIDTH = 10");
                        resultListetablle2.Add("  DEC = 5");
                        resultListetablle2.Add("      DIA-ENGLISH = Name ?");
                        resultListetablle2.Add("      DIA-GERMAN = " + resultListetemp2[i]);
                        resultListetablle2.Add("      DIA-CZECH = Jmeno ?");
                        resultListetablle2.Add("      DIA-FRENCH = Nom ?");
                        resultListetablle2.Add("      DIA-ITALIAN = Nome ?");
                        resultListetablle2.Add("      DIA-SPANISH = ¿ Nombre ?");
                        resultListetablle2.Add("      DIA-PORTUGUE = Nome ?");
                        resultListetablle2.Add("      DIA-SWEDISH = Namn ?");
                        resultListetablle2.Add("      DIA-DANISH = Nimi ?");
                        resultListetablle2.Add("      DIA-FINNISH = Nimi ?");
                        resultListetablle2.Add("      DIA-DUTCH = Naam ?");
                        resultListetablle2.Add("      DIA-POLISH = Nazwa ?");
                        resultListetablle2.Add("      DIA-HUNGARIA = Neve ? ");
                        Nr22 = Nr22 + tempname + " ";

                        i++;
                    }
                    resultListetablle2.Add("#STRUCTEND");
                    resultListetablle2.Add("NR " + Nr22);
                    i = 0;
                    foreach (Messpunkt temp in data.MesspunktListe)
                    {
                        // Same 0-based rows as the first table, one per point, so TABWRITE row j
                        // exists in both tables.
                        resultListetablle2.Add(i.ToString());
                        i++;
                    }
                    resultListetablle2.Add("[END]");
                    File.WriteAllLines(pathDir + "\\" + pathtab2, resultListetablle2.ToArray());



                }



                List<string> resultListe = new List<string>();

                #region Part1
                {
                        // j numbers the points in the program's comments and selects the table
                        // row; it advances once per point, in the same order as the table rows.
                        int j = 0;

                        // Header values, the workpiece top Zmax and the probe name for the first
                        // TOOL CALL come from the first point only. Ebene1 keeps this value for
                        // every point, while the ball diameter, approach distance and safety plane
                        // are refreshed per point in the loop.
                        Messpunkt firstMesspunkt = data.MesspunktListe[0];
                        double MessKugelDurchmesser_in_MM_X = firstMesspunkt.CurrentTaster.Tasterradius_in_mm * 2;
                        double MessDistanz_in_MM = firstMesspunkt.Anfahrlaenge_mm;
                        double Ebene1 = firstMesspunkt.Werkstueck.Zmax;
                        double Ebene2 = firstMesspunkt.SicherheitsEbene;
                        string CurrentTaster = firstMesspunkt.CurrentTaster.TasterName;
                        string ZyklusOrdner = globalConfigHeidenhain.FesterTncOrdnerDerZyklen;
                        bool ausgabeachsennullsetten = globalConfigHeidenhain.PpAusgabeAchsenNullstellen;
                        string ausgabeOrientierung = globalConfigHeidenhain.TasterOrientierungM19oderM20;

                        // The header comment lines use current-culture number formatting, while
                        // the motion and Q-parameter lines below use InvariantCulture so the
                        // decimal separator is always a period.
                        resultListe.Add("0  BEGIN PGM " + pathName + " MM");
                        resultListe.Add("; MESSEN 2D");
                        resultListe.Add("; MESSKUGEL DURCHMESSER= " + MessKugelDurchmesser_in_MM_X.ToString());
                        resultListe.Add("; MESSDISTANZ= " + MessDistanz_in_MM.ToString());
                        resultListe.Add("; WERKSTUECK_OBERS_Z= " + Ebene1.ToString("F" + globalConfigSystem.AnzahlKommastellenBeiMilimeter));
                       // The probe is called first so that the SYSREAD lines below read data for
                       // the active tool: Q717 length, Q816 ball radius, Q740 probing feed and
                       // Q742 spindle angle.
                       resultListe.Add("TOOL CALL " + CurrentTaster + " Z S100");
                       resultListe.Add(";");
                        resultListe.Add("FN 18: SYSREAD Q700 = ID20 NR1 ;Aktive Werkezu-Nummer ");
                       resultListe.Add("FN 18: SYSREAD Q701 = ID350 NR14 IDX1 ;TS: Mittenversatz Hauptachse X ");
                        resultListe.Add("FN 18: SYSREAD Q702 = ID350 NR14 IDX2 ;TS: Mittenversatz Nebenachse Y  ");
                       resultListe.Add("FN 18: SYSREAD Q717 = ID350 NR12 ;Wirksame Laenge");
                       resultListe.Add("FN 18: SYSREAD Q816 = ID350 NR11 ;Wirksamer Kugelradius");
                       resultListe.Add("FN 18: SYSREAD Q740 = ID1000 NR6120 ;Vorschub antasten");
                        resultListe.Add("FN 18: SYSREAD Q742 = ID1000 NR6162 ;Spindel Winkel");
                        // Q742 is shifted by 180 degrees; each point later derives its orientation
                        // angle Q743 from it.
                        resultListe.Add("Q742 = Q742 + 180");


                        // The second TOOL CALL applies a length delta of minus Q816, the ball
                        // radius just read, so it must come after the SYSREAD lines. The config
                        // flag only decides whether the probe name is repeated.
                        if (globalConfigHeidenhain.WerkzeugNameBeiDoppeltemToolCall)
                        {
                            resultListe.Add("TOOL CALL " + CurrentTaster + " Z S100 DL-Q816");
                        }
                        else
                        {
                            resultListe.Add("TOOL CALL  Z S100 DL-Q816");
                        }


                        foreach (Messpunkt temp in data.MesspunktListe)
                        {



                            MessKugelDurchmesser_in_MM_X = temp.CurrentTaster.Tasterradius_in_mm * 2;
                            MessDistanz_in_MM = temp.Anfahrlaenge_mm;
                            Ebene2 = temp.SicherheitsEbene;

                            string CurrentTaster1 = temp.CurrentTaster.TasterName;



                            // Approach point: the surface point moved out along the normal by the
                            // approach distance. With surface X 10, normal X 1 and distance 5, _x2
                            // is 15.
                            double _x2 = temp.X_FlächenPunktRelInMillimeter + temp.X_NormVector_Rel * MessDistanz_in_MM;
                            double _y2 = temp.Y_FlächenPunktRelInMillimeter + (temp.Y_NormVector_Rel * MessDistanz_in_MM);
                            double _z2 = temp.Z_FlächenPunktRelInMillimeter + (temp.Z_NormVector_Rel * MessDistanz_in_MM);

                            // Nominal surface point, written to Q713 to Q715 and later subtracted
                            // from the measured values to give the deviation.
                            double normABweichungRelX = temp.X_FlächenPunktRelInMillimeter;
                            double normABweichungRelXNORM = temp.X_NormVector_Rel;
                            double normABweichungRelY = temp.Y_FlächenPunktRelInMillimeter;
                            double normABweichungRelYNORM = temp.Y_NormVector_Rel;
                            double normABweichungRelZ = temp.Z_FlächenPunktRelInMillimeter;
                            double normABweichungRelZNORM = temp.Z_NormVector_Rel;


                            double _xANFAHREN = temp.X_FlächenPunktRelInMillimeter;
                            double _yANFAHREN = temp.Y_FlächenPunktRelInMillimeter;
                            double _zANFAHREN = temp.Z_FlächenPunktRelInMillimeter;

                            // Same X and Y as _x2 and _y2; used for the first XY move at the
                            // current height before the drop to Offset1.
                            double _x2NEU = temp.X_FlächenPunktRelInMillimeter + temp.X_NormVector_Rel * MessDistanz_in_MM;
                            double _y2NEU = temp.Y_FlächenPunktRelInMillimeter + temp.Y_NormVector_Rel * MessDistanz_in_MM;

                            double _z2NEU = temp.Z_FlächenPunktRelInMillimeter;
                            double _z2NEUNORM = temp.Z_NormVector_Rel;


                            // Clearance height = this point's safety plane plus the first point's
                            // workpiece top, e.g. 20 + 50 gives L Z70. The same height is used to
                            // approach and, after probing, to leave the point.
                            double Offset1 = Ebene2 + Ebene1;
                            MessDistanz_in_MM.ToString();


                            // The reversed normal is the probing direction into the surface,
                            // written to Q810 to Q812. For a normal of (0, 0, 1) this gives Q812 =
                            // -1.
                            double _x2NEGNORM = temp.X_NormVector_Rel * -1;
                            double _y2NEGNORM = temp.Y_NormVector_Rel * -1;
                            double _z2NEGNORM = temp.Z_NormVector_Rel * -1;






                            double xn = temp.X_NormVector_Rel;
                            double yn = temp.Y_NormVector_Rel;
                            double zn = temp.Z_NormVector_Rel;


                            double dreigroesseY = 0.0;

                            
                            {
                                double nennervektorX = temp.X_NormVector_Rel;


                                double dreigroesseX = 0.0;
                                // A normal with no X and no Y component, for example straight up,
                                // would give 0/0 in the cosine below. Setting the X part to 1
                                // makes the result 1, so the angle becomes 0 degrees.
                                if (nennervektorX.Equals(0.0) && yn.Equals(0.0))
                                {
                                    dreigroesseX = 0f;
                                    nennervektorX = 1.0;
                                }

                                double Xx1Neu = 1;
                                double Xy1Neu = 0;
                                double Xz1Neu = 0;

                                // Cosine of the angle between the normal's XY projection and the X
                                // axis, the dot product with (1, 0, 0) over both lengths. Because
                                // dreigroesseX stays 0 and the reference is a unit vector, this
                                // reduces to x / sqrt(x² + y²).
                                double winkelGradRadNEU2 = ((nennervektorX * Xx1Neu) + (yn * Xy1Neu) + (dreigroesseX * Xz1Neu)) / (Math.Sqrt(Math.Pow(nennervektorX, 2) + Math.Pow(yn, 2) + Math.Pow(dreigroesseX, 2)) * Math.Sqrt(Math.Pow(Xx1Neu, 2) + Math.Pow(Xy1Neu, 2) + Math.Pow(Xz1Neu, 2)));

                                // Acos returns 0 to 180 degrees only, so the cases below map
                                // normals with negative Y into the 180 to 360 range.
                                var winkel_bogenMassNEU1 = Math.Acos(winkelGradRadNEU2);

                                var winkel_gradNEU1 = winkel_bogenMassNEU1 / (Math.PI / 180);


                                if (nennervektorX > 0 && yn > 0)
                                {
                                    winkel_gradNEU1 = winkel_gradNEU1 - 0;
                                }

                                if (nennervektorX < 0 && yn > 0)
                                {
                                    winkel_gradNEU1 = winkel_gradNEU1 - 0;
                                }

                                // Only the cases with negative Y change the value, to 360 minus
                                // the angle. For a normal (-0.6, -0.8), acos(-0.6) is about 126.87
                                // and the result is 233.13. For (0, -1) it is 360 - 90 = 270. The
                                // cases with Y >= 0 keep the acos result.
                                if (nennervektorX < 0 && yn < 0)
                                {
                                    winkel_gradNEU1 = 360 - winkel_gradNEU1;
                                }

                                if (nennervektorX > 0 && yn < 0)
                                {
                                    winkel_gradNEU1 = 360 - winkel_gradNEU1;
                                }

                                if (nennervektorX > 0 && yn == 0)
                                {
                                    winkel_gradNEU1 = winkel_gradNEU1 - 0;
                                }

                                if (nennervektorX == 0 && yn > 0)
                                {
                                    winkel_gradNEU1 = winkel_gradNEU1 - 0;
                                }

                                if (nennervektorX < 0 && yn == 0)
                                {
                                    winkel_gradNEU1 = winkel_gradNEU1 - 0;
                                }

                                if (nennervektorX == 0 && yn < 0)
                                {
                                    winkel_gradNEU1 = 360 - winkel_gradNEU1;
                                }


                                // Rounded to two decimals because the value is written as a
                                // literal into the Q743 and Q600 lines.
                                winkel_gradNEU1 = Math.Round(winkel_gradNEU1, 2);

                                double spindelwinkel;
                                double nennervektorX2 = temp.X_NormVector_Rel;
                                double nennervektorY2 = temp.Y_NormVector_Rel;

                                dreigroesseY = 0.0;
                                double normV = temp.Z_NormVector_Rel;
                                spindelwinkel = 0.0;
                                if (nennervektorY2 >= 0)
                                {
                                    spindelwinkel = 0.0;
                                    double Y1 = 0.0;
                                    double Y2 = 1.0;
                                    double Y3 = -0.0;
                                    spindelwinkel = ((nennervektorX2 * Y1) + (nennervektorY2 * Y2) + (dreigroesseY * Y3)) / (Math.Sqrt(Math.Pow(nennervektorX2, 2) + Math.Pow(nennervektorY2, 2) + Math.Pow(dreigroesseY, 2)) * Math.Sqrt(Math.Pow(Y1, 2) + Math.Pow(Y2, 2) + Math.Pow(Y3, 2)));
                                    spindelwinkel = Math.Round(Math.Acos(winkelGradRadNEU2) * 180 / Math.PI, 2);


                                }
                                else
                                {
                                    double X1 = 0;
                                    double X2 = -1;
                                    double X3 = 0;
                                    spindelwinkel = ((nennervektorX2 * X1) + (nennervektorY2 * X2) + (dreigroesseY * X3)) / (Math.Sqrt(Math.Pow(nennervektorX2, 2) + Math.Pow(nennervektorY2, 2) + Math.Pow(dreigroesseY, 2)) * Math.Sqrt(Math.Pow(X1, 2) + Math.Pow(X2, 2) + Math.Pow(X3, 2)));
                                    spindelwinkel = Math.Round(Math.Acos(winkelGradRadNEU2) * 180 / Math.PI, 2);

                                    spindelwinkel = 180 - spindelwinkel;


                                }

                                if (normV >= 0.707)
                                {
                                    spindelwinkel = 0;
                                }




                                // A comment line in the program marks the start of point j with
                                // its nominal coordinates.
                                resultListe.Add("; MESSPUNKT NR" + j.ToString() + " X" +
                         _xANFAHREN.ToString("F" + globalConfigSystem.AnzahlKommastellenBeiMilimeter) + " Y"
                         + _yANFAHREN.ToString("F" + globalConfigSystem.AnzahlKommastellenBeiMilimeter) + " Z"
                         + _zANFAHREN.ToString("F" + globalConfigSystem.AnzahlKommastellenBeiMilimeter));




                                resultListe.Add("; MESSDISTANZ= " + MessDistanz_in_MM.ToString());
                                // With the config flag set, each point block is framed by PLANE
                                // SPATIAL with all angles 0 and a PLANE RESET STAY at its end.
                                if (ausgabeachsennullsetten)
                                {
                                    resultListe.Add("PLANE SPATIAL SPA+0 SPB+0 SPC+0 STAY");
                                }



                                // Orientation angle = shifted spindle angle minus the surface
                                // angle. For 233.13 this emits "Q743 = Q742 - 233.13", and cycle
                                // 13 then orients the spindle to Q743.
                                resultListe.Add("Q743 = Q742 - " + Math.Abs(winkel_gradNEU1).ToString(CultureInfo.InvariantCulture));






                                resultListe.Add("CYCL DEF 13.0 ORIENTIERUNG");
                                resultListe.Add("CYCL DEF 13.1 WINKEL" + "Q743");
                                // The configured M19 or M20 line is copied verbatim after the
                                // orientation cycle.
                                resultListe.Add(ausgabeOrientierung);
                                resultListe.Add("Q600=180+" + winkel_gradNEU1.ToString(CultureInfo.InvariantCulture) + " ; FLAECHENWINKEL");
                                resultListe.Add("; ANFAHREN");
                                // Approach order: first XY at the current height, then down to the
                                // clearance height Offset1, then in a straight line to the full 3D
                                // approach point.
                                resultListe.Add("L X" + _x2NEU.ToString("F" + globalConfigSystem.AnzahlKommastellenBeiMilimeter, CultureInfo.InvariantCulture) + " Y"
                                    + _y2NEU.ToString("F" + globalConfigSystem.AnzahlKommastellenBeiMilimeter, CultureInfo.InvariantCulture) + " R0 FMAX");
                                resultListe.Add("L Z"
                                    + (Offset1).ToString("F" + globalConfigSystem.AnzahlKommastellenBeiMilimeter, CultureInfo.InvariantCulture) + " R0 FMAX");
                                resultListe.Add("L X" + _x2.ToString("F" + globalConfigSystem.AnzahlKommastellenBeiMilimeter, CultureInfo.InvariantCulture) + " Y"
                                    + _y2.ToString("F" + globalConfigSystem.AnzahlKommastellenBeiMilimeter, CultureInfo.InvariantCulture) + " Z"
                                    + _z2.ToString("F" + globalConfigSystem.AnzahlKommastellenBeiMilimeter, CultureInfo.InvariantCulture) + " FMAX");
                                resultListe.Add("; ZYKLUSPARAMETER");
                                resultListe.Add("FN0: Q810=" + _x2NEGNORM.ToString("F" + globalConfigSystem.AnzahlKommastellenBeiMilimeter, CultureInfo.InvariantCulture) + " ; X-Vektor");
                                resultListe.Add("FN0: Q811=" + _y2NEGNORM.ToString("F" + globalConfigSystem.AnzahlKommastellenBeiMilimeter, CultureInfo.InvariantCulture) + " ; Y-Vektor");
                                resultListe.Add("FN0: Q812=" + _z2NEGNORM.ToString("F" + globalConfigSystem.AnzahlKommastellenBeiMilimeter, CultureInfo.InvariantCulture) + " ; Z-vektor");
                                // Nominal point in Q713 to Q715. The control then computes Q703 to
                                // Q705 as this point plus the ball radius along the outward
                                // normal, i.e. the ball centre when the ball touches the nominal
                                // surface.
                                resultListe.Add("FN0: Q713=" + normABweichungRelX.ToString("F" + globalConfigSystem.AnzahlKommastellenBeiMilimeter, CultureInfo.InvariantCulture) + " ; X");
                                resultListe.Add("FN0: Q714=" + normABweichungRelY.ToString("F" + globalConfigSystem.AnzahlKommastellenBeiMilimeter, CultureInfo.InvariantCulture) + " ; Y");
                                resultListe.Add("FN0: Q715=" + normABweichungRelZ.ToString("F" + globalConfigSystem.AnzahlKommastellenBeiMilimeter, CultureInfo.InvariantCulture) + " ; Z");
                                resultListe.Add("; MESSZYKLUS 2D");
                                resultListe.Add("Q703=Q713+(Q816*(Q810*-1))");
                                resultListe.Add("Q704=Q714+(Q816*(Q811*-1))");
                                resultListe.Add("Q705=Q715+(Q816*(Q812*-1))");
                                // Moves at the probing feed Q740 to the computed target before the
                                // direction tests choose a probing axis.
                                resultListe.Add("L XQ703 YQ704 ZQ705 FQ740");
                                // The sign tests pick one axis in order X, then Y, then Z. With
                                // Q810 negative the block at LBL 710 probes X- and stores into
                                // Q710. For a normal of (0, 0, 1), Q810 and Q811 are 0, so neither
                                // X nor Y matches, Q812 = -1 sends control to LBL 714, and Z- is
                                // probed into Q712.
                                resultListe.Add("FN 12: IF +Q810 LT +0 GOTO LBL 710 ");
                                resultListe.Add("LBL 200)");
                                resultListe.Add("FN 11: IF +Q810 GT +0 GOTO LBL 711 ");
                                resultListe.Add("LBL 200)");
                                resultListe.Add("FN 12: IF +Q811 LT +0 GOTO LBL 712 ");
                                resultListe.Add("LBL 200)");
                                resultListe.Add("FN 11: IF +Q811 GT +0 GOTO LBL 713 ");
                                resultListe.Add("LBL 200)");
                                resultListe.Add("FN 12: IF +Q812 LT +0 GOTO LBL 714 ");
                                resultListe.Add("LBL 200)");
                                resultListe.Add("CALL LBL 715)");
                                resultListe.Add("LBL 710)");
                                resultListe.Add("; Von X+)");
                                resultListe.Add("TCH PROBE 0.0 BEZUGSEBENE Q710 X-");
                                resultListe.Add("TCH PROBE 0.1  XQ703 YQ704 ZQ705");
                                resultListe.Add("LBL0");
                                resultListe.Add("CALL LBL 200)");
                                resultListe.Add("LBL 711)");
                                resultListe.Add("; Von X-)");
                                resultListe.Add("TCH PROBE 0.0 BEZUGSEBENE Q710 X");
                                resultListe.Add("TCH PROBE 0.1  XQ703 YQ704 ZQ705");
                                resultListe.Add("LBL0");
                                resultListe.Add("CALL LBL 200)");
                                resultListe.Add("LBL 712)");
                                resultListe.Add("; Von Y+)");
                                resultListe.Add("TCH PROBE 0.0 BEZUGSEBENE Q711 Y-");
                                resultListe.Add("TCH PROBE 0.1  XQ703 YQ704 ZQ705");
                                resultListe.Add("LBL0");
                                resultListe.Add("CALL LBL 200)");
                                resultListe.Add("LBL 713)");
                                resultListe.Add("; Von Y-)");
                                resultListe.Add("TCH PROBE 0.0 BEZUGSEBENE Q711 Y");
                                resultListe.Add("TCH PROBE 0.1  XQ703 YQ704 ZQ705");
                                resultListe.Add("LBL0");
                                resultListe.Add("CALL LBL 200)");
                                resultListe.Add("LBL 714)");
                                resultListe.Add("; Von Z)");
                                resultListe.Add("TCH PROBE 0.0 BEZUGSEBENE Q712 Z-");
                                resultListe.Add("TCH PROBE 0.1  XQ703 YQ704 ZQ705");
                                resultListe.Add("LBL0");
                                resultListe.Add("CALL LBL 200)");
                                resultListe.Add("LBL 715)");
                                // After probing, returns to the approach point and then to the
                                // clearance height along the same path in reverse.
                                resultListe.Add("L X" + _x2.ToString("F" + globalConfigSystem.AnzahlKommastellenBeiMilimeter, CultureInfo.InvariantCulture) + " Y"
                                    + _y2.ToString("F" + globalConfigSystem.AnzahlKommastellenBeiMilimeter, CultureInfo.InvariantCulture) + " Z"
                                    + _z2.ToString("F" + globalConfigSystem.AnzahlKommastellenBeiMilimeter, CultureInfo.InvariantCulture) + " FMAX");
                                resultListe.Add("; ANFAHREN SICHERHEITSEBENE");
                                resultListe.Add("L Z"
                                    + (Offset1).ToString("F" + globalConfigSystem.AnzahlKommastellenBeiMilimeter, CultureInfo.InvariantCulture) + " R0 FMAX");
                                resultListe.Add("; Q PARAMETER SOLL WERTE");
                                resultListe.Add("; BERECHNUNG DER ABWEICHUNG");
                                // Corrects the measured values using the probe data read at the
                                // start: the Z value loses Q717 and gains Q816. Each axis is then
                                // shifted back by the ball radius along the normal, giving surface
                                // coordinates comparable with Q713 to Q715.
                                resultListe.Add("Q712=Q712-Q717+Q816");
                                resultListe.Add("Q710=Q710-(Q816*(Q810*-1))");
                                resultListe.Add("Q711=Q711-(Q816*(Q811*-1))");
                                resultListe.Add("Q712=Q712-(Q816*(Q812*-1))");
                                // Deviation per axis = measured minus nominal; Q813 to Q815 repeat
                                // it for the "_calc" table, and Q716 is its vector length.
                                resultListe.Add("Q910=Q710-Q713");
                                resultListe.Add("Q911=Q711-Q714");
                                resultListe.Add("Q912=Q712-Q715");
                                resultListe.Add("Q813=Q910");
                                resultListe.Add("Q814=Q911");
                                resultListe.Add("Q815=Q912");
                                resultListe.Add("Q716=SQRT(SQ Q910 + SQ Q911 + SQ Q912)");

                                resultListe.Add("; TABELLE SCHREIBEN");
                                // FN 27 writes row j of each table, filling the listed columns
                                // from consecutive Q parameters. In the first table that is Q710
                                // onward for XI to TOL. In "_calc" it is Q810 onward, and a second
                                // write fills TOL- and TOL+ from Q780 onward.
                                resultListe.Add("FN 26: TABOPEN " + pathName + ".tab");
                                resultListe.Add("FN 27: TABWRITE " + j.ToString() + "/ \"" + Nr2 + "\"= Q710");

                                resultListe.Add("FN 26: TABOPEN " + pathName + "_calc.tab");
                                resultListe.Add("FN 27: TABWRITE " + j.ToString() + "/ \"" + Nr22 + "\"= Q810");
                                resultListe.Add("FN 27: TABWRITE " + j.ToString() + "/ \"" + NrSecond + "\"= Q780");



                                if (ausgabeachsennullsetten)
                                {
                                    resultListe.Add("PLANE RESET STAY");
                                }
                                resultListe.Add("; ENDE PUNKT NR" + j.ToString());
                                j++;

                            }
                        }
                }
                #endregion
            #region Automation
            // Optional automation block after all points: it copies both tables to the watched
            // folder FileWatcherPfad. It then prints a trigger file from a template in the cycle
            // folder, copies it there as well and deletes the local copy.
            if (globalConfigHeidenhain.MessergebnisseSendenFuerAutomation)
            {
                
                    resultListe.Add("; Automation");
                    resultListe.Add("DECLARE STRING QS10 = \"" + pathName + ".tab\"");
                    resultListe.Add("DECLARE STRING QS11 = \"" + pathName + "_calc.tab\"");
                    resultListe.Add("DECLARE STRING QS12 = \"" + pathName + ".png\"");
                    // The trailing ~ continues the FILECOPY command on the next line, where the
                    // quoted target folder follows.
                    resultListe.Add("FUNCTION FILECOPY \"" + pathName + ".tab\" TO ~");
                    resultListe.Add("\"" + globalConfigHeidenhain.FileWatcherPfad + "\"");
                    resultListe.Add("FUNCTION FILECOPY \"" + pathName + "_calc.tab\" TO ~");
                    resultListe.Add("\"" + globalConfigHeidenhain.FileWatcherPfad + "\"");

                    // Writes the trigger file named after the program, using Trigger.a in the
                    // configured cycle folder as the output template.
                    resultListe.Add("FN 16:  F-PRINT " + globalConfigHeidenhain.FesterTncOrdnerDerZyklen + "Trigger.a / " + pathName + "Trigger.a");

                    resultListe.Add("FUNCTION FILECOPY \"" + pathName + "Trigger.a\" TO ~");
                    resultListe.Add("\"" + globalConfigHeidenhain.FileWatcherPfad + "\"");
                    resultListe.Add("FUNCTION FILEDELETE \"" + pathName + "Trigger.a\"");
                



            }
            #endregion
#region part2

            // M30 and the END PGM line close the program; END PGM must repeat the name and unit
            // given in the BEGIN PGM line.
            resultListe.Add("M30");
                resultListe.Add("END PGM " + pathName + " MM");



                

                // Only the line array returned by ReNumber.reNumber, called with 0 and 1, is
                // written to the program file; the collected lines are not written unchanged.
                string[] result = ReNumber.reNumber(resultListe.ToArray(), 0, 1);

                File.WriteAllLines(filename, result);
            #endregion
        }

    }
}
