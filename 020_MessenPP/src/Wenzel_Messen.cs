using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Windows.Forms;
using DatenModell;
using GemeinsamePP_Klassen;

namespace MessenPP
{
    public class Wenzel_Messen : IPP
    {
        /// <summary>
        /// Filled by ermitteleParameter from the first measuring point, so at least one point is
        /// needed; with none, indexing the point list fails before any output is built.
        /// </summary>
        string clearplane;
        string prehit;
        string retract;
        string preset_plane;
        string untermass;
        string tasterName;

        /// <summary>
        /// Name prefixes joined with the group number, e.g. prefix "TG" and group 100 give "TG100".
        /// </summary>
        string tol;
        string tg;
        string txt;
        string mst;
        /// <summary>
        /// Element name of the point being written, rebuilt in each loop pass from the configured
        /// prefix and the running point number.
        /// </summary>
        string ID;
        string dateTimeNow;
        string teileName;
        string userName;

        #region IPP-Methoden

        public void export(string filename, MessProjekt data)
        {

            ermitteleParameter(filename, data);

            List<string> ausgabe = new List<string>();

            // The first ten lines form the fixed header; the part name fills MODEL and NAME, the
            // date comes from ermitteleParameter, and the last six lines only hold "(reserved)".
            ausgabe.Add("MAP: vCheck for QUARTIS");
            ausgabe.Add("MODEL: " + teileName);
            ausgabe.Add("USER:"+ userName+ " NAME:"+ teileName + " DATUM:"+ dateTimeNow);
            ausgabe.Add("SNR: QMF123456789 DZNR: 0");
            ausgabe.Add("(reserved)");
            ausgabe.Add("(reserved)");
            ausgabe.Add("(reserved)");
            ausgabe.Add("(reserved)");
            ausgabe.Add("(reserved)");
            ausgabe.Add("(reserved)");
            ausgabe.Add("");
            ausgabe.Add("$$ All lines beginning with \"$$\" are comments");
            ausgabe.Add("$$");
            ausgabe.Add("$$ Structure of Daimler/Audi Excel-Ascii-Format:");
            ausgabe.Add("$$===================================================================");
            ausgabe.Add("$$ Definition of elements:");
            ausgabe.Add("$$===================================================================");
            ausgabe.Add("$$ Contents of lines regarding elements:");
            ausgabe.Add("$$ Typ,name,X,Y,Z,i,j,k,Attr1 (ROUND | FLAT),Var1 (M1, diameter|width),Var2 (M2, length),i2,j2,k2,Orient (INNER | OUTER),TOLname,Layer,Thick,ZGS,Rad,TXTname,MSTname,Flange Radius,Flange Height");
            ausgabe.Add("$$ name is the elements ID");
            ausgabe.Add("$$ \"Typ\" is the identifier which is used to decide which element has to be measured and evaluated.");
            ausgabe.Add("$$ The following types are supported:");
            ausgabe.Add("$$ Typ=PT:                Point"); 
            ausgabe.Add("$$ Typ=BPT & Attr1=ROUND: Borderpoint with calculation method Rounded");
            ausgabe.Add("$$ Typ=BPT & Attr1=FLAT:  Borderpoint with calculation method Perpendicular");
            ausgabe.Add("$$ Typ=SLT & Attr1=ROUND: Slot");
            ausgabe.Add("$$ Typ=SLT & Attr1=FLAT:  Rectangle");
            ausgabe.Add("$$ Typ=CIR:               Circle");
            ausgabe.Add("$$ Information \"Thick\" (material thickness) will be imported but the checkbox to activate the material thickness has to be set manually");
            ausgabe.Add("$$ Information about Layer,,Rad,TXTname,MSTname,Flange Radius,Flange Height are ignored");
            ausgabe.Add("$$ Element types \"Typ\" = SPH, CON, PLN or LIN are not supported and will be inserted as comments");
            ausgabe.Add("$$ \"TOLname\" can be the name of a tolerance (\"name_of_tolerance\") or the name of a tolerance group (\"name_of_tolerancegroup\").");
            ausgabe.Add("");
            ausgabe.Add("$$===================================================================");
            ausgabe.Add("$$ Definition of tolerance groups:");
            ausgabe.Add("$$===================================================================");
            ausgabe.Add("$$ TG, groupname, number_of_tolerances, name_of_tolerance1 [, name_of_tolerance2[,...]]");
            ausgabe.Add("");
            ausgabe.Add("$$===================================================================");
            ausgabe.Add("$$ Definition of tolerances");
            ausgabe.Add("$$===================================================================");
            ausgabe.Add("$$ TOL,name,type,lower_value,upper_value[, name_of_reference_system [, name_of_linked_tolerance]],[outputflag]");
            ausgabe.Add("$$ \"name\" is the tolerances name but it will not be the tolerances ID as the feature will be created as AUTO feature with containing the ID of the element (e. g. CIR_1_X)");
            ausgabe.Add("$$ \"type\" is the identifier which is used to decide which feature has to be evaluated.");
            ausgabe.Add("$$ \"name_of_reference system\", \"name_of_linked_ tolerance\" and \"outputflag\" are ignored when creating the program");                                                      
            ausgabe.Add("$$ \"1\":   Position (A)");
            ausgabe.Add("$$ \"2\":   Position (B) (when evaluating other elements then Borderpoints, with \"2\" the Position (A) will be evalutated)");
            ausgabe.Add("$$ \"4\":   Circle: Diameter / Rectangle : Width");
            ausgabe.Add("$$ \"13\":  Rectangle : Length");
            ausgabe.Add("$$ \"10\":  Position (x)");
            ausgabe.Add("$$ \"11\":  Position (y)");
            ausgabe.Add("$$ \"12\":  Position (z)");
            ausgabe.Add("");
            ausgabe.Add("$$ All other tolerance types are ignored!");
            ausgabe.Add("");
            ausgabe.Add("$$===================================================================");
            ausgabe.Add("$$ Example Data:");
            ausgabe.Add("$$===================================================================");
            ausgabe.Add("");

            // The starting group number increases by one after each point, so with a start of 100
            // the first point uses TG100 and TOL100_X to TOL100_P, the second TG101, and so on.
            int gruppierung = globalConfigWenzel.MesspunktToleranzErweiterung;  // Toleranzbereich, in welchem die Tol- und Tg-Nr. erstellt wird

            // Running point number from 1, appended to the ID prefix, so a prefix "P" yields P1,
            // P2 and so on.
            int _zeile = 1;
            foreach (Messpunkt pkt in data.getMesspunkte())
            {
                string X_Pos = ToDot(pkt.X_FlächenPunktRelInMillimeter.ToString("F" + globalConfigSystem.AnzahlKommastellenBeiMilimeter));
                string Y_Pos = ToDot(pkt.Y_FlächenPunktRelInMillimeter.ToString("F" + globalConfigSystem.AnzahlKommastellenBeiMilimeter));
                string Z_Pos = ToDot(pkt.Z_FlächenPunktRelInMillimeter.ToString("F" + globalConfigSystem.AnzahlKommastellenBeiMilimeter));
                string i = ToDot(pkt.X_NormVector_Rel.ToString("F" + globalConfigSystem.AnzahlKommastellenBeiMilimeter));
                string j = ToDot(pkt.Y_NormVector_Rel.ToString("F" + globalConfigSystem.AnzahlKommastellenBeiMilimeter));
                string k = ToDot(pkt.Z_NormVector_Rel.ToString("F" + globalConfigSystem.AnzahlKommastellenBeiMilimeter));
                // The same lower and upper limit from the point's tolerance are written for all
                // four tolerances of its group.
                string untereToleranz = ToDot(pkt.MyTolerance.ToleranzMin.ToString("F" + globalConfigSystem.AnzahlKommastellenBeiMilimeter));
                string obereToleranz = ToDot(pkt.MyTolerance.ToleranzMax.ToString("F" + globalConfigSystem.AnzahlKommastellenBeiMilimeter));

                ID = globalConfigWenzel.MesspunktIDErweiterung + _zeile;

                ausgabe.Add("$$ Point ID \"" + ID + "\" and Material thickness 0.7."
                    + "Tolerance group " + gruppierung
                    + " is defined as group of 4 tolerances: Position(xyz) und A.");

                // After k come seven empty columns (Attr1 to Orient), then the group name in the
                // TOLname column, Layer 0, Thick from untermass (empty here), empty ZGS and Rad,
                // then the TXT and MST names and trailing empty columns.
                ausgabe.Add("PT," + ID + "," + X_Pos + "," + Y_Pos + "," + Z_Pos + "," + i + "," + j + "," + k + ",,,,,,,,"
                    + tg + gruppierung + ",0," + untermass + ",,,"
                    + txt + gruppierung + "," + mst + gruppierung + ",,,,,");


                // The group line declares four member tolerances, matching the four TOL lines that
                // define those names below.
                ausgabe.Add("TG," + tg + gruppierung + ",4," + tol + gruppierung + "_X," + tol + gruppierung + "_Y," + tol + gruppierung + "_Z," + tol + gruppierung + "_P");
                // Types 10, 11 and 12 check the x, y and z position, and type 2 a position as
                // listed in the header legend; the trailing 1 or 0 lands in the outputflag column
                // after two empty reference columns.
                ausgabe.Add("TOL," + tol + gruppierung + "_X,10,"
                    + untereToleranz + "," + obereToleranz + ",,,1");
                ausgabe.Add("TOL," + tol + gruppierung + "_Y,11,"
                        + untereToleranz + "," + obereToleranz + ",,,1");
                ausgabe.Add("TOL," + tol + gruppierung + "_Z,12,"
                        + untereToleranz + "," + obereToleranz + ",,,1");
                ausgabe.Add("TOL," + tol + gruppierung + "_P,2,"
                        + untereToleranz + "," + obereToleranz + ",,,0");
                ausgabe.Add("");
                // Both counters advance together, so the group number always stays the configured
                // start plus the point number minus one.
                gruppierung++;
                _zeile++;
            }


            // Write failures only show a message box and are not passed on to the caller.
            try
            {
                File.WriteAllLines(filename, ausgabe.ToArray());
            }
            catch (Exception)
            {
                MessageBox.Show("Der Export ist fehlgeschlagen!");
            }
        }

        private void ermitteleParameter(string filename, MessProjekt data)
        {
            // Date and time are formatted with German culture settings, whatever the machine
            // culture is.
            DateTime dTimenow = DateTime.Now;
            System.Globalization.CultureInfo ci = new System.Globalization.CultureInfo("de-DE");
            dateTimeNow = dTimenow.ToString(ci);

            // The part name is the target file name without directory and extension, e.g.
            // "Teil7.txt" gives "Teil7".
            teileName = Path.GetFileNameWithoutExtension(filename);
            clearplane = (data.MesspunktListe[0].SicherheitsEbene)
                .ToString("F" + globalConfigSystem.AnzahlKommastellenBeiMilimeter);
            prehit = (data.MesspunktListe[0].Anfahrlaenge_mm).ToString("F" + globalConfigSystem.AnzahlKommastellenBeiMilimeter);
            retract = (data.MesspunktListe[0].Anfahrlaenge_mm).ToString("F" + globalConfigSystem.AnzahlKommastellenBeiMilimeter);
            preset_plane = (data.MesspunktListe[0].Werkstueck.Zmax).ToString("F" + globalConfigSystem.AnzahlKommastellenBeiMilimeter);
            // An empty string leaves the Thick column of each PT line empty.
            untermass = "";
            tasterName = data.CurrentTaster.TasterName;

            tol = "TOL";
            tg = "TG";
            txt = "TXT";
            mst = "MST";

            // Name of the account running the program, written into the header's USER field.
            userName = Environment.UserName;
        }
        private void exportGeometrieFallsNötig()
        {
        }

        #endregion

        /// <summary>
        /// Replaces decimal commas from culture-dependent formatting with periods, e.g. "0,050"
        /// becomes "0.050".
        /// </summary>
        private string ToDot(string ZahlMitKomma)
        {
            return ZahlMitKomma.Replace(",", ".");
        }
    }
}
