/*
 * Reads values out of program text lines: it finds the project zero point by matching a header
 * entry against the origins known to VISICam, turns a '#'-separated line into a
 * WorkPlaneKomponente, and cuts tool and operation names out of space-separated lines.
 * BestimmeProjektNullpunkt chains two helpers: it reads the name from the header, looks up the
 * workplane, and stores the result or a default zero point on the project. The class is static, so
 * its public fields are shared by every caller.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using LandeVan.Modell;
using VISICAD;
using ZENLELIN.Utility;
using ZENLELIN.BaseGeo;

namespace LandeVan
{
    static class ParseHh
    {
        public static Werkzeug myCurrentWkzg = new Werkzeug();
        static NumberFormatInfo nbfiDecimalPoint = new NumberFormatInfo();

        public static string[] alleDaten;
        public static int zaehler;

        /// <summary>
        /// Falls back to a parameterless ProjektNullPunkt when no origin carries the header's name,
        /// so the project always gets a zero point.
        /// </summary>
        private static void BestimmeProjektNullpunkt(Projekt myProjekt)
        {
            VISIWorkPlane vwp0 = findeVisiWorkplaneNachName(findeNameVomProjektNullpunktImHeader(myProjekt.Header));
            ProjektNullPunkt vonHeaderGEfundeneProjektnullpunkt;
            if (vwp0 != null)
            {
                vonHeaderGEfundeneProjektnullpunkt = new ProjektNullPunkt(vwp0);
            }
            else
            {
                vonHeaderGEfundeneProjektnullpunkt = new ProjektNullPunkt();
            }


            myProjekt.ProjektNullpunkt = vonHeaderGEfundeneProjektnullpunkt;
        }

        /// <summary>
        /// GetOrigins yields only database keys, so each VISIWorkPlane needs its DBKey set and
        /// UpdateData called before its Name can be compared. The list items are 1-based, which is
        /// why n runs from 1 to Count. The first exact name match wins, and null means no origin
        /// matched.
        /// </summary>
        private static VISIWorkPlane findeVisiWorkplaneNachName(string nameProjektNullpunkt)
        {
            List<VISIWorkPlane> liste = new List<VISIWorkPlane>();
            var vl = new VISIList(); // alle origin Punkte
            VISICam visiCam = new VISICam();
            visiCam.GetOrigins(out vl);

            for (int n = 1; n <= vl.Count; n++)
            {
                int idKomponente = (int)vl.Item(n);
                VISIWorkPlane vwp = new VISIWorkPlane();
                vwp.DBKey = idKomponente;
                vwp.UpdateData();
                liste.Add(vwp);
            }


            foreach (VISIWorkPlane item in liste)
            {
                if (item.Name == nameProjektNullpunkt)
                {
                    return item;
                }
            }

            return null;
        }

        /// <summary>
        /// Returns the text after the last '#' of the first header line containing
        /// ';PROJEKTNULLPUNKT', e.g. 'x#y#Basis' gives 'Basis'. A line without '#' is returned
        /// whole.
        /// </summary>
        private static String findeNameVomProjektNullpunktImHeader(List<String> header)
        {
            foreach (String line in header)
            {
                if (line.Contains(";PROJEKTNULLPUNKT"))
                {
                    String[] werte = line.Split('#');
                    int length = werte.Count();
                    return werte[length - 1];
                }
            }
            return "";
        }


        /// <summary>
        /// Needs at least 14 '#'-separated fields, and fewer throw IndexOutOfRangeException. Field
        /// 1 holds the name, fields 2 to 10 the axis components behind labels such as XCX: or ZCZ:,
        /// and fields 11 to 13 the origin behind XOR:, YOR: and ZOR:. Each label is stripped before
        /// parsing.
        /// </summary>
        private static WorkPlaneKomponente getWorkplaneDaten(string nextLine)
        {
            String name;

            string[] werte = nextLine.Split('#');
            name = werte[1].Replace("#", "");
            name = name.Trim();
            Punkt3D ursprung = new Punkt3D();
            Vektor
                xAchse = new Vektor(DoubleThings.parseStringToDouble_SeparatorUnabhängig(werte[2].Replace("XCX:", "")),
                                     DoubleThings.parseStringToDouble_SeparatorUnabhängig(werte[3].Replace("XCY:", "")),
                                    DoubleThings.parseStringToDouble_SeparatorUnabhängig(werte[4].Replace("XCZ:", ""))),
                yAchse = new Vektor(DoubleThings.parseStringToDouble_SeparatorUnabhängig(werte[5].Replace("YCX:", "")),
                                     DoubleThings.parseStringToDouble_SeparatorUnabhängig(werte[6].Replace("YCY:", "")),
                                     DoubleThings.parseStringToDouble_SeparatorUnabhängig(werte[7].Replace("YCZ:", ""))),
                zAchse = new Vektor(DoubleThings.parseStringToDouble_SeparatorUnabhängig(werte[8].Replace("ZCX:", "")),
                                     DoubleThings.parseStringToDouble_SeparatorUnabhängig(werte[9].Replace("ZCY:", "")),
                                    DoubleThings.parseStringToDouble_SeparatorUnabhängig(werte[10].Replace("ZCZ:", "")));
            ursprung.X = DoubleThings.parseStringToDouble_SeparatorUnabhängig(werte[11].Replace("XOR:", ""));
            ursprung.Y = DoubleThings.parseStringToDouble_SeparatorUnabhängig(werte[12].Replace("YOR:", ""));
            ursprung.Z = DoubleThings.parseStringToDouble_SeparatorUnabhängig(werte[13].Replace("ZOR:", ""));
            return new WorkPlaneKomponente(ursprung, xAchse, yAchse, zAchse, name);
        }

        /// <summary>
        /// Splits on single spaces, so a run of spaces yields empty fields that still count. The
        /// 0-based fields 4 and 5 form the name, e.g. 'a b c d 12 Fraeser' gives 'T:12 Fraeser'.
        /// </summary>
        private static string parseWkzgName(string nextLine)
        {
            string[] zeilenWerte = nextLine.Split(' ');
            return ("T:" + zeilenWerte[4] + " " + zeilenWerte[5]).Trim();
        }

        /// <summary>
        /// Joins every token after ';OPERATION_BEGINN' with single spaces, e.g. 'N5
        /// ;OPERATION_BEGINN Schlichten Boden' gives 'Schlichten Boden'. Without that marker, index
        /// becomes 1, so the name starts at the third token.
        /// </summary>
        private static string getOperationsNameAusZeile(string nextLine)
        {
            string[] splittet = nextLine.Split(new char[] { ' ' }, StringSplitOptions.RemoveEmptyEntries);
            string name = "";
            int index = Array.IndexOf(splittet, ";OPERATION_BEGINN");
            if (index < 0 || index >= splittet.Length)
            {
                index = 1;
            }
            for (int i = index + 1; i <= splittet.Length - 1; i++)
            {
                name = name + splittet[i] + " ";
            }
            return name.Trim();
        }
    }
}
