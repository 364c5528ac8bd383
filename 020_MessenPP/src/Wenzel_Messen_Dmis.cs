using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.IO;
using DatenModell;

    namespace MessenPP
    {
        // DMIS Erzeugung (in Anlehnung an die TUT_WIZArt_Micro_Hard.PRG
        //---------------------------------------------------------------
        public class Wenzel_Messen_Dmis : IPP
        {
            string clearplane;
            string prehit;
            string retract;
            string preset_plane;
            string untermass;
            /// <summary>
            /// Name of the probe most recently selected in the emitted program. export compares
            /// each point's probe against it to decide whether another SNSLCT line is needed.
            /// </summary>
            string tasterName;
            string tasterNameVergleicher;

            string tol;      // externe plugin unterstuetzung
            string tg;       // externe plugin unterstuetzung
            string txt;      // externe plugin unterstuetzung
            string mst;      // externe plugin unterstuetzung

            /// <summary>
            /// Feature label of the point currently being written; it is overwritten on each loop
            /// pass.
            /// </summary>
            string ID;
            /// <summary>
            /// Set by ermitteleParameter: the export time in German date format, the file name
            /// without extension, and the logged-on user name.
            /// </summary>
            string dateTimeNow;
            string teileName;
            string userName;

            /// <summary>
            /// Builds the whole program in the list Zeilen and writes it only at the end. The first
            /// entry of MesspunktListe is read directly for the approach, retract and probe values,
            /// so the project needs at least one measuring point.
            /// </summary>
            public void export(string filename, MessProjekt data)
            {
                // This call must come first. It sets teileName for the DMISMN line and resets
                // tasterName to the first point's probe, which the loop below relies on. Without
                // the reset, a probe name left over from an earlier export call would decide the
                // first probe change.
                ermitteleParameter(filename, data);
                // --------------------------------------------------------------
                List<string> Zeilen = new List<string>();

                // DMISMN names the program after the target file; a file name Teil1.txt gives
                // DMISMN/'Teil1.dmi', since only the name without extension is kept.
                Zeilen.Add("DMISMN/'" + teileName + ".dmi'");
                Zeilen.Add("");
                Zeilen.Add("$$ *******************************************************************");
                Zeilen.Add("$$");
                Zeilen.Add("$$        WM QUARTIS");
                Zeilen.Add("$$        Example for DMIS Interpreter");
                Zeilen.Add("$$");
                Zeilen.Add("$$        (c) 2011-2013 Wenzel Metromec AG, CH-7007 Chur");
                Zeilen.Add("$$");
                Zeilen.Add("$$ *******************************************************************");
                Zeilen.Add("");
                Zeilen.Add("");
                Zeilen.Add("");
                Zeilen.Add("$$ *******************************************************************");
                Zeilen.Add("$$ Allgemeine Initialisierungen");
                Zeilen.Add("$$ *******************************************************************");
                // General setup: millimetres and decimal degrees, manual mode, and a declared
                // one-character variable ch.
                Zeilen.Add("DISPLY/TERM, DMIS");
                Zeilen.Add("");
                Zeilen.Add("UNITS/MM,ANGDEC");
                Zeilen.Add("MODE/MAN");
                Zeilen.Add("DECL/CHAR, 1, ch");
                Zeilen.Add("");
                Zeilen.Add("");
                Zeilen.Add("$$ *******************************************************************");
                Zeilen.Add("$$ Messgeräte Einstellungen (KMG Parameter)");
                Zeilen.Add("$$ *******************************************************************");
                Zeilen.Add("SNSET/APPRCH," + ToDot(data.MesspunktListe[0].Anfahrlaenge_mm.ToString("F" + globalConfigSystem.AnzahlKommastellenBeiMilimeter)));
                Zeilen.Add("SNSET/RETRCT," + ToDot(data.MesspunktListe[0].Anfahrlaenge_mm.ToString("F" + globalConfigSystem.AnzahlKommastellenBeiMilimeter)));
                Zeilen.Add("SNSET/SEARCH,2.00000");
                Zeilen.Add("ACLRAT/MESACL,PCENT,1.00");
                Zeilen.Add("ACLRAT/POSACL,PCENT,0.80");
                Zeilen.Add("FEDRAT/MESVEL,PCENT,0.60");
                Zeilen.Add("FEDRAT/POSVEL,PCENT,0.50");
                Zeilen.Add("");
                Zeilen.Add("");
                Zeilen.Add("");

                Zeilen.Add("$$ *******************************************************************");
                Zeilen.Add("$$                             NDN Teil");
                Zeilen.Add("$$ *******************************************************************");
                Zeilen.Add("(NDN)");
                // Selects the probe of the first point before any measurement. This matches the
                // tasterName value set in ermitteleParameter, so the first loop pass does not
                // select it again.
                tasterWechsel(data, Zeilen, 0);

                Zeilen.Add("");
                Zeilen.Add("$$ Mess- und Suchdistanz, Rückzugsdistanz");
                // The same approach and retract distances are written again for the measuring
                // section, this time with a larger fixed search distance of 6.000.
                Zeilen.Add("SNSET/APPRCH," + ToDot(data.MesspunktListe[0].Anfahrlaenge_mm.ToString("F" + globalConfigSystem.AnzahlKommastellenBeiMilimeter)));
                Zeilen.Add("SNSET/RETRCT," + ToDot(data.MesspunktListe[0].Anfahrlaenge_mm.ToString("F" + globalConfigSystem.AnzahlKommastellenBeiMilimeter)));
                Zeilen.Add("SNSET/SEARCH,6.000");
                Zeilen.Add("");
                Zeilen.Add("TEXT/OPER,' '");
                Zeilen.Add("TEXT/OPER,'Es werden geometrische Elemente erfasst.'");
                Zeilen.Add("TEXT/OPER,'Anschliessend werden die Volumen der gemessenen Körper berechnet.'");
                Zeilen.Add("TEXT/OPER,' '");
                Zeilen.Add("");
                Zeilen.Add("");
                // Switches to program mode and recalls the stored coordinate system D(WLAGE). The
                // point coordinates below are taken from the X/Y/Z_FlächenPunktRelInMillimeter
                // properties and measured in whatever system is active after this RECALL.
                Zeilen.Add("MODE/PROG,MAN");
                Zeilen.Add("");
                Zeilen.Add("$$ Koordinatensystem laden");
                Zeilen.Add("RECALL/D(WLAGE)");
                Zeilen.Add("");
                Zeilen.Add("");
                Zeilen.Add("");

                int pktNr = globalConfigWenzel.MesspunktToleranzErweiterung;
                // point_counter numbers the feature labels starting at 1.
                int point_counter = 1;
                // taster counts loop passes and is used as an index into MesspunktListe. The loop
                // therefore relies on getMesspunkte returning the points in the same order as that
                // list.
                int taster = 0;
                foreach (Messpunkt mp in data.getMesspunkte())
                {
                    // Nominal surface point and its normal vector. Each component is formatted
                    // with the millimetre decimal count and made dot-separated.
                    string X = ToDot(mp.X_FlächenPunktRelInMillimeter.ToString("F" + globalConfigSystem.AnzahlKommastellenBeiMilimeter));
                    string Y = ToDot(mp.Y_FlächenPunktRelInMillimeter.ToString("F" + globalConfigSystem.AnzahlKommastellenBeiMilimeter));
                    string Z = ToDot(mp.Z_FlächenPunktRelInMillimeter.ToString("F" + globalConfigSystem.AnzahlKommastellenBeiMilimeter));
                    string I = ToDot(mp.X_NormVector_Rel.ToString("F" + globalConfigSystem.AnzahlKommastellenBeiMilimeter));
                    string J = ToDot(mp.Y_NormVector_Rel.ToString("F" + globalConfigSystem.AnzahlKommastellenBeiMilimeter));
                    string K = ToDot(mp.Z_NormVector_Rel.ToString("F" + globalConfigSystem.AnzahlKommastellenBeiMilimeter));

                    string ToleranzMin = ToDot(mp.MyTolerance.ToleranzMin.ToString("F" + globalConfigSystem.AnzahlKommastellenBeiMilimeter));
                    string ToleranzMax = ToDot(mp.MyTolerance.ToleranzMax.ToString("F" + globalConfigSystem.AnzahlKommastellenBeiMilimeter));

                    // A probe change is written only when the name differs from the one last
                    // selected. For example, probes A, A, B give one SNSLCT for A before the first
                    // point and one for B before the third point.
                    if (tasterName != data.MesspunktListe[taster].CurrentTaster.TasterName)
                    {
                        tasterWechsel(data, Zeilen, taster);
                        tasterName = data.MesspunktListe[taster].CurrentTaster.TasterName;
                    }

                    // Labels run L9001, L9002 and so on in point order; the third point gets ID
                    // L9003.
                    ID = "L" + (9000 + point_counter);

                    Zeilen.Add("$$ Punkt messen");
                    // The trailing $ continues the FEAT/POINT statement onto the next line, which
                    // carries the I,J,K normal. The feature declaration precedes MEAS, which takes
                    // one point via PTMEAS at the nominal position and direction and closes with
                    // ENDMES.
                    Zeilen.Add("F(" + ID + ")=FEAT/POINT,CART," + X + "," + Y + "," + Z + "$");
                    Zeilen.Add(I + "," + J + "," + K);
                    Zeilen.Add("MEAS/POINT,F(" + ID + "),1");
                    Zeilen.Add("PTMEAS/CART," + X + "," + Y + "," + Z + "," + I + "," + J + "," + K);
                    Zeilen.Add("ENDMES");
                    Zeilen.Add("");

                    pktNr++;
                    point_counter++;
                    // taster advances together with the foreach, so on each pass it indexes the
                    // entry matching the current point.
                    taster++;
                }
                Zeilen.Add("");
                Zeilen.Add("");
                Zeilen.Add("");
                // From here on the text is fixed and does not depend on the project data. It
                // constructs features from actual features referenced by name, such as Zylinder,
                // Ebene_unten, Ebene_Zylinder_oben, Kugel, Klotz_S1 to Klotz_S4 and Klotz_oben.
                Zeilen.Add("$$ Verarbeitungsfunktionen");
                Zeilen.Add("$$ -----------------------");
                Zeilen.Add("");
                // Cylinder end points: each nominal FEAT/POINT is followed by CONST/POINT INTOF.
                // This defines the point as the intersection of the cylinder with the lower plane
                // or with its top plane.
                Zeilen.Add("F(Zyl_Pt_u)=FEAT/POINT,CART,186.30400,111.88000,0.09100,0.00300,0.00000,    $");
                Zeilen.Add("          1.00000");
                Zeilen.Add("CONST/POINT,F(Zyl_Pt_u),INTOF,FA(Zylinder),FA(Ebene_unten)");
                Zeilen.Add("F(Zyl_Pt_o)=FEAT/POINT,CART,186.91200,112.05300,20.34400,0.02999,0.00900,   $");
                Zeilen.Add("          0.99951");
                Zeilen.Add("CONST/POINT,F(Zyl_Pt_o),INTOF,FA(Zylinder),FA(Ebene_Zylinder_oben)");
                Zeilen.Add("");
                // The four edge lines of the block are intersections of each side face with the
                // top face. Klo_Pt_1 to Klo_Pt_4 are then the corners, each made by intersecting
                // two neighbouring edges.
                Zeilen.Add("F(Klotz_L1)=FEAT/LINE,UNBND,CART,250.22615,13.53471,24.79038,0.69863,       $");
                Zeilen.Add("          0.71542,-0.00944,0.00000,0.00000,0.00000");
                Zeilen.Add("CONST/LINE,F(Klotz_L1),INTOF,FA(Klotz_S1),FA(Klotz_oben)");
                Zeilen.Add("F(Klotz_L2)=FEAT/LINE,UNBND,CART,269.57342,-5.60242,24.63388,-0.69498,      $");
                Zeilen.Add("          -0.71897,0.00941,0.00000,0.00000,0.00000");
                Zeilen.Add("CONST/LINE,F(Klotz_L2),INTOF,FA(Klotz_S2),FA(Klotz_oben)");
                Zeilen.Add("F(Klotz_L3)=FEAT/LINE,UNBND,CART,251.00608,-6.43699,24.83582,-0.71115,      $");
                Zeilen.Add("          0.70302,0.00575,0.00000,0.00000,0.00000");
                Zeilen.Add("CONST/LINE,F(Klotz_L3),INTOF,FA(Klotz_S3),FA(Klotz_oben)");
                Zeilen.Add("F(Klotz_L4)=FEAT/LINE,UNBND,CART,269.06683,13.92706,24.58670,0.71306,       $");
                Zeilen.Add("          -0.70108,-0.00578,0.00000,0.00000,0.00000");
                Zeilen.Add("CONST/LINE,F(Klotz_L4),INTOF,FA(Klotz_S4),FA(Klotz_oben)");
                Zeilen.Add("");
                Zeilen.Add("F(Klo_Pt_1)=FEAT/POINT,CART,-124.57100,406.03100,55.31800,-0.02000,         $");
                Zeilen.Add("          -0.00300,0.99980");
                Zeilen.Add("CONST/POINT,F(Klo_Pt_1),INTOF,FA(Klotz_L3),FA(Klotz_L2)");
                Zeilen.Add("F(Klo_Pt_2)=FEAT/POINT,CART,-143.52000,386.49000,54.89600,-0.02000,         $");
                Zeilen.Add("          -0.00300,0.99980");
                Zeilen.Add("CONST/POINT,F(Klo_Pt_2),INTOF,FA(Klotz_L2),FA(Klotz_L4)");
                Zeilen.Add("F(Klo_Pt_3)=FEAT/POINT,CART,-124.19800,367.42700,55.22500,-0.02000,         $");
                Zeilen.Add("          -0.00300,0.99980");
                Zeilen.Add("CONST/POINT,F(Klo_Pt_3),INTOF,FA(Klotz_L4),FA(Klotz_L1)");
                Zeilen.Add("F(Klo_Pt_4)=FEAT/POINT,CART,-105.20300,386.81700,55.64800,0.02000,0.00300,  $");
                Zeilen.Add("          -0.99980");
                Zeilen.Add("CONST/POINT,F(Klo_Pt_4),INTOF,FA(Klotz_L1),FA(Klotz_L3)");
                // The corners are projected onto the lower plane with PROJPT. Klo_Pt_o is the
                // midpoint of corners 1 and 3 and is projected down to Klo_Pt_u; the distance
                // between those two later gives the block height.
                Zeilen.Add("F(Klo_Pt_1u)=FEAT/POINT,CART,-124.29000,406.03300,30.50000,0.00000,0.00000, $");
                Zeilen.Add("          0.00000");
                Zeilen.Add("CONST/POINT,F(Klo_Pt_1u),PROJPT,FA(Klo_Pt_1),FA(Ebene_unten)");
                Zeilen.Add("F(Klo_Pt_2u)=FEAT/POINT,CART,-143.24100,386.49200,30.28300,0.00000,0.00000, $");
                Zeilen.Add("          0.00000");
                Zeilen.Add("CONST/POINT,F(Klo_Pt_2u),PROJPT,FA(Klo_Pt_2),FA(Ebene_unten)");
                Zeilen.Add("F(Klo_Pt_3u)=FEAT/POINT,CART,-123.91700,367.42900,30.50100,0.00000,0.00000, $");
                Zeilen.Add("          0.00000");
                Zeilen.Add("CONST/POINT,F(Klo_Pt_3u),PROJPT,FA(Klo_Pt_3),FA(Ebene_unten)");
                Zeilen.Add("F(Klo_Pl_4u)=FEAT/POINT,CART,-104.92000,386.81900,30.71800,0.00000,0.00000, $");
                Zeilen.Add("          0.00000");
                Zeilen.Add("CONST/POINT,F(Klo_Pl_4u),PROJPT,FA(Klo_Pt_4),FA(Ebene_unten)");
                Zeilen.Add("F(Klo_Pt_o)=FEAT/POINT,CART,-124.38400,386.72900,55.27200,0.00000,0.00000,  $");
                Zeilen.Add("          0.00000");
                Zeilen.Add("CONST/POINT,F(Klo_Pt_o),MIDPT,FA(Klo_Pt_1),FA(Klo_Pt_3)");
                Zeilen.Add("F(Klo_Pt_u)=FEAT/POINT,CART,-124.10300,386.73100,30.50000,0.00000,0.00000,  $");
                Zeilen.Add("          0.00000");
                Zeilen.Add("CONST/POINT,F(Klo_Pt_u),PROJPT,FA(Klo_Pt_o),FA(Ebene_unten)");
                Zeilen.Add("");
                Zeilen.Add("");
                Zeilen.Add("$$ Merkmale bestimmen");
                Zeilen.Add("$$ ------------------");
                Zeilen.Add("");

                // Each characteristic gets a tolerance T(...) and two OUTPUT lines, one for the
                // nominal features and one for the actual ones (FA/TA). DISTB NOMINL gives a
                // nominal distance with lower and upper limits; for example, 20 with -0.5/+0.5
                // accepts 19.5 to 20.5.
                Zeilen.Add("T(Zylinder_Hoehe)=TOL/DISTB,NOMINL,20.000000,-0.500000,0.500000,PT2PT");
                Zeilen.Add("OUTPUT/F(Ebene_Zylinder_oben),F(Ebene_unten),T(Zylinder_Hoehe)");
                Zeilen.Add("OUTPUT/FA(Ebene_Zylinder_oben),FA(Ebene_unten),TA(Zylinder_Hoehe)");
                Zeilen.Add("T(Zylinder_Durchmesser)=TOL/DIAM,-0.100000,0.100000");
                Zeilen.Add("OUTPUT/F(Zylinder),T(Zylinder_Durchmesser)");
                Zeilen.Add("OUTPUT/FA(Zylinder),TA(Zylinder_Durchmesser)");
                Zeilen.Add("T(Kugel_Radius)=TOL/RAD,-0.100000,0.100000");
                Zeilen.Add("OUTPUT/F(Kugel),T(Kugel_Radius)");
                Zeilen.Add("OUTPUT/FA(Kugel),TA(Kugel_Radius)");
                Zeilen.Add("T(Klotz_Hoehe)=TOL/DISTB,NOMINL,25.000000,-0.500000,0.500000,PT2PT");
                Zeilen.Add("OUTPUT/F(Klotz_oben),F(Ebene_unten),T(Klotz_Hoehe)");
                Zeilen.Add("OUTPUT/FA(Klotz_oben),FA(Ebene_unten),TA(Klotz_Hoehe)");
                Zeilen.Add("T(Klotz_Breite)=TOL/DISTB,NOMINL,27.000000,-0.500000,0.500000,PT2PT");
                Zeilen.Add("OUTPUT/F(Klotz_L1),F(Klo_Pt_1),T(Klotz_Breite)");
                Zeilen.Add("OUTPUT/FA(Klotz_L1),FA(Klo_Pt_1),TA(Klotz_Breite)");
                Zeilen.Add("T(Klotz_Tiefe)=TOL/DISTB,NOMINL,27.000000,-0.500000,0.500000,PT2PT");
                Zeilen.Add("OUTPUT/F(Klotz_L3),F(Klo_Pt_2),T(Klotz_Tiefe)");
                Zeilen.Add("OUTPUT/FA(Klotz_L3),FA(Klo_Pt_2),TA(Klotz_Tiefe)");
                Zeilen.Add("");
                Zeilen.Add("");
                Zeilen.Add("$$ ZylinderVolumen berechnen");
                Zeilen.Add("$$ -------------------------");
                // Variables are declared before use. p1 to p4 are reused by the block calculation
                // further down.
                Zeilen.Add("DECL/REAL, zylVolumen, zylHoehe, zylRadius");
                Zeilen.Add("DECL/REAL, p1x, p1y, p1z, p2x, p2y, p2z,                                     $");
                Zeilen.Add("           p3x, p3y, p3z, p4x, p4y, p4z, vx, vy, vz");
                Zeilen.Add("DECL/VECTOR, v");
                Zeilen.Add("");
                // OBTAIN reads the values at positions 3, 4 and 5 of the actual point features.
                // They are used here as the coordinates of the two cylinder end points.
                Zeilen.Add("p1x = OBTAIN/ FA(Zyl_Pt_u), 3");
                Zeilen.Add("p1y = OBTAIN/ FA(Zyl_Pt_u), 4");
                Zeilen.Add("p1z = OBTAIN/ FA(Zyl_Pt_u), 5");
                Zeilen.Add("");
                Zeilen.Add("p2x = OBTAIN/ FA(Zyl_Pt_o), 3");
                Zeilen.Add("p2y = OBTAIN/ FA(Zyl_Pt_o), 4");
                Zeilen.Add("p2z = OBTAIN/ FA(Zyl_Pt_o), 5");
                Zeilen.Add("");
                Zeilen.Add("vx  = ASSIGN/ p1x - p2x");
                Zeilen.Add("vy  = ASSIGN/ p1y - p2y");
                Zeilen.Add("vz  = ASSIGN/ p1z - p2z");
                Zeilen.Add("");
                Zeilen.Add("v   = ASSIGN/ VCART(vx, vy, vz)");
                Zeilen.Add("");
                // Height is the length of the vector between the end points. The cylinder value at
                // position 10 is halved to a radius, so the volume is h·r²·π. For example,
                // diameter 20 and height 20 give r = 10 and about 6283.185 mm3.
                Zeilen.Add("zylHoehe   = ASSIGN/ VMAG(v)");
                Zeilen.Add("zylRadius  = OBTAIN/ FA(Zylinder), 10");
                Zeilen.Add("zylRadius  = ASSIGN/ zylRadius / 2");
                Zeilen.Add("zylVolumen = ASSIGN/ zylHoehe * zylRadius * zylRadius * 3.141592654");
                Zeilen.Add("");
                Zeilen.Add("TEXT/OPER,'Berechnung des Zylindervolumens :'");
                Zeilen.Add("TEXT/OPER,'---------------------------------'");
                // STR(value,10:3) prints with width 10 and 3 decimals. The diameter is shown as
                // twice the halved radius.
                Zeilen.Add("TEXT/OPER,'Durchmesser    = ' + STR(zylRadius * 2,10:3)");
                Zeilen.Add("TEXT/OPER,'Höhe           = ' + STR(zylHoehe,10:3)");
                Zeilen.Add("TEXT/OPER,' '");
                Zeilen.Add("TEXT/OPER,'Volumen        = ' + STR(zylVolumen,10:3) + ' mm3'");
                Zeilen.Add("TEXT/OPER,'                  ============='");
                Zeilen.Add("TEXT/OPER,' '");
                Zeilen.Add("");
                Zeilen.Add("$$ KugelVolumen berechnen");
                Zeilen.Add("$$ ----------------------");
                Zeilen.Add("DECL/REAL, kugelVolumen, kugelRadius");
                // The sphere value at position 7 is halved to a radius, and the volume is written
                // as 4 / 3 * r * r * r * π.
                Zeilen.Add("kugelRadius  = OBTAIN/ FA(Kugel), 7");
                Zeilen.Add("kugelRadius  = ASSIGN/ kugelRadius / 2");
                Zeilen.Add("kugelVolumen = ASSIGN/ 4 / 3 * kugelRadius * kugelRadius                     $");
                Zeilen.Add("                      * kugelRadius * 3.141592654");
                Zeilen.Add("TEXT/OPER,'Berechnung des Kugelvolumens :'");
                Zeilen.Add("TEXT/OPER,'------------------------------'");
                Zeilen.Add("TEXT/OPER,'Radius         = ' + STR(kugelRadius,10:3)");
                Zeilen.Add("TEXT/OPER,' '");
                Zeilen.Add("TEXT/OPER,'Volumen        = ' + STR(kugelVolumen,10:3) + ' mm3'");
                Zeilen.Add("TEXT/OPER,'                  ============='");
                Zeilen.Add("TEXT/OPER,' '");
                Zeilen.Add("");
                Zeilen.Add("$$ KlotzVolumen berechnen");
                Zeilen.Add("$$ ----------------------");
                Zeilen.Add("DECL/REAL, klotzVolumen, klotzHoehe, klotzBreite, klotzTiefe");
                Zeilen.Add("");
                Zeilen.Add("p1x = OBTAIN/ FA(Klo_Pt_1), 3");
                Zeilen.Add("p1y = OBTAIN/ FA(Klo_Pt_1), 4");
                Zeilen.Add("p1z = OBTAIN/ FA(Klo_Pt_1), 5");
                Zeilen.Add("");
                Zeilen.Add("p2x = OBTAIN/ FA(Klo_Pt_2), 3");
                Zeilen.Add("p2y = OBTAIN/ FA(Klo_Pt_2), 4");
                Zeilen.Add("p2z = OBTAIN/ FA(Klo_Pt_2), 5");
                Zeilen.Add("");
                Zeilen.Add("p3x = OBTAIN/ FA(Klo_Pt_3), 3");
                Zeilen.Add("p3y = OBTAIN/ FA(Klo_Pt_3), 4");
                Zeilen.Add("p3z = OBTAIN/ FA(Klo_Pt_3), 5");
                Zeilen.Add("");
                Zeilen.Add("p4x = OBTAIN/ FA(Klo_Pt_4), 3");
                Zeilen.Add("p4y = OBTAIN/ FA(Klo_Pt_4), 4");
                Zeilen.Add("p4z = OBTAIN/ FA(Klo_Pt_4), 5");
                Zeilen.Add("");
                // Width and depth are each the mean of two opposite edge lengths between the
                // corner points, so both opposite edges contribute equally. For example, edges of
                // 27.0 and 27.2 give 27.1.
                Zeilen.Add("klotzBreite  = ASSIGN/ (VMAG(VCART(p1x - p2x, p1y - p2y, p1z - p2z)) +       $");
                Zeilen.Add("                       VMAG(VCART(p4x - p3x, p4y - p3y, p4z - p3z))) / 2");
                Zeilen.Add("");
                Zeilen.Add("klotzTiefe   = ASSIGN/ (VMAG(VCART(p1x - p4x, p1y - p4y, p1z - p4z)) +       $");
                Zeilen.Add("                       VMAG(VCART(p2x - p3x, p2y - p3y, p2z - p3z))) / 2");
                Zeilen.Add("");
                // p1 and p2 are reused for the top centre point and its projection on the lower
                // plane, whose distance is the block height. The volume is then height × width ×
                // depth.
                Zeilen.Add("p1x = OBTAIN/ FA(Klo_Pt_o), 3");
                Zeilen.Add("p1y = OBTAIN/ FA(Klo_Pt_o), 4");
                Zeilen.Add("p1z = OBTAIN/ FA(Klo_Pt_o), 5");
                Zeilen.Add("");
                Zeilen.Add("p2x = OBTAIN/ FA(Klo_Pt_u), 3");
                Zeilen.Add("p2y = OBTAIN/ FA(Klo_Pt_u), 4");
                Zeilen.Add("p2z = OBTAIN/ FA(Klo_Pt_u), 5");
                Zeilen.Add("");
                Zeilen.Add("klotzHoehe   = ASSIGN/ VMAG(VCART(p1x - p2x, p1y - p2y, p1z - p2z))");
                Zeilen.Add("");
                Zeilen.Add("klotzVolumen = ASSIGN/ klotzHoehe * klotzBreite * klotzTiefe");
                Zeilen.Add("");
                Zeilen.Add("");
                Zeilen.Add("TEXT/OPER,'Berechnung des Klotzvolumens :'");
                Zeilen.Add("TEXT/OPER,'------------------------------'");
                Zeilen.Add("TEXT/OPER,'Hoehe          = ' + STR(klotzHoehe,10:3)");
                Zeilen.Add("TEXT/OPER,'Breite         = ' + STR(klotzBreite,10:3)");
                Zeilen.Add("TEXT/OPER,'Tiefe          = ' + STR(klotzTiefe,10:3)");
                Zeilen.Add("TEXT/OPER,' '");
                Zeilen.Add("TEXT/OPER,'Volumen        = ' + STR(klotzVolumen,10:3) + ' mm3'");
                Zeilen.Add("TEXT/OPER,'                  ============='");
                Zeilen.Add("TEXT/OPER,' '");
                Zeilen.Add("");
                Zeilen.Add("");
                Zeilen.Add("");
                Zeilen.Add("$$ *******************************************************************");
                Zeilen.Add("$$                             Ende");
                Zeilen.Add("$$ *******************************************************************");
                // Closing section: operator messages, then ENDFIL, which ends the DMIS program as
                // its last statement.
                Zeilen.Add("(Ende)");
                Zeilen.Add("TEXT/OPER,' '");
                Zeilen.Add("TEXT/OPER,' '");
                Zeilen.Add("TEXT/OPER,'                              _=======_                  '");
                Zeilen.Add("TEXT/OPER,'                             =         =                 '");
                Zeilen.Add("TEXT/OPER,'                            I   O   O   I                '");
                Zeilen.Add("TEXT/OPER,'                            I           I                '");
                Zeilen.Add("TEXT/OPER,'                            I   I___I   I                '");
                Zeilen.Add("TEXT/OPER,'                             =_       _=                 '");
                Zeilen.Add("TEXT/OPER,'                               =======                   '");
                Zeilen.Add("TEXT/OPER,'        ------------------------------------------------------ '");
                Zeilen.Add("TEXT/OPER,'          Vielen Dank für Ihr Interesse an WM QUARTIS'");
                Zeilen.Add("TEXT/OPER,'        ------------------------------------------------------ '");
                Zeilen.Add("");
                Zeilen.Add("");
                Zeilen.Add("");
                Zeilen.Add("");
                Zeilen.Add("ENDFIL");

                // The file is written in one step after all lines are built. Any exception, such
                // as a missing directory or a locked file, only shows a message box and is not
                // passed on, so the caller cannot tell that the export failed.
                try
                {
                    System.IO.File.WriteAllLines(filename, Zeilen.ToArray());
                }
                catch (Exception)
                {
                    MessageBox.Show("Der Export ist fehlgeschlagen!");
                }
            }
        
            /// <summary>
            /// Appends a probe selection for the point at index taster. It writes a DMIS comment
            /// line, an SNSLCT of the sensor named after that point's CurrentTaster.TasterName with
            /// the fixed parameter 1, and a blank line. The caller updates tasterName itself; this
            /// method does not.
            /// </summary>
            private void tasterWechsel(MessProjekt data, List<string> Zeilen, int taster)
            {
                // EXPORT:  Tastersystem ID XXXX, Stift X
                Zeilen.Add("$$ Tastersystem laden - Tastersystem ID XXXX, Stift X");
                Zeilen.Add("SNSLCT/SA(" + data.MesspunktListe[taster].CurrentTaster.TasterName + "),1");
                Zeilen.Add("");
            }
            

            /// <summary>
            /// Fills the shared fields before export writes anything. The values come from the
            /// first measuring point, so the first entry must exist.
            /// </summary>
            private void ermitteleParameter(string filename, MessProjekt data)
            {
                DateTime Zeitpunkt = DateTime.Now;
                // The date string uses the German culture explicitly, so its format does not
                // depend on the machine. The numbers below use the current culture.
                System.Globalization.CultureInfo MyCultureInfo = new System.Globalization.CultureInfo("de-DE");
                dateTimeNow = Zeitpunkt.ToString(MyCultureInfo);
                // Only the name without directory and extension is kept, so Teil1.txt becomes
                // Teil1.
                teileName = Path.GetFileNameWithoutExtension(filename);

                clearplane = data.MesspunktListe[0].SicherheitsEbene.ToString("F" + globalConfigSystem.AnzahlKommastellenBeiMilimeter);
                prehit = data.MesspunktListe[0].Anfahrlaenge_mm.ToString("F" + globalConfigSystem.AnzahlKommastellenBeiMilimeter);
                retract = data.MesspunktListe[0].Anfahrlaenge_mm.ToString("F" + globalConfigSystem.AnzahlKommastellenBeiMilimeter);
                preset_plane = data.MesspunktListe[0].Werkstueck.Zmax.ToString("F" + globalConfigSystem.AnzahlKommastellenBeiMilimeter);
                untermass = "";
                // Resetting the probe name on every call keeps the comparison in the export loop
                // in step with the SNSLCT written before the first point.
                tasterName = data.MesspunktListe[0].CurrentTaster.TasterName;

                tol = "TOL";                 // externe plugin unterstuetzung
                tg = "TG";                   // externe plugin unterstuetzung
                txt = "TXT";                 // externe plugin unterstuetzung
                mst = "MST";                 // externe plugin unterstuetzung

                // Name of the account running the process.
                userName = Environment.UserName;

            }


            private void exportGeometrieFallsNötig()
            {
            
            }
        
            /// <summary>
            /// Replaces every comma with a dot, so "12,345" becomes "12.345". F-formatted numbers
            /// have no group separators, so only the decimal comma of a culture such as de-DE is
            /// affected.
            /// </summary>
            string ToDot(string ZahlMitKomma)
            {
                return ZahlMitKomma.Replace(",", ".");
            }

        }
    }
