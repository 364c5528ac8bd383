/*
 * Exports one generated measuring project through each postprocessor's IPP.export into a temporary
 * folder and checks the written program, side tables, INI or XML files read back from disk. Each
 * test instance gets its own folder, and Dispose deletes it recursively once that test ends.
 * Several tests set static configuration fields or the thread culture before exporting, and that
 * shared state is why parallel execution is switched off for the whole assembly. Helpers strip
 * block numbers and search for contiguous runs of lines, so assertions do not depend on numbering
 * or on unrelated lines around them.
 */
using System;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Text.RegularExpressions;
using System.Threading;
using System.Xml.Linq;
using DatenModell;
using MessenPP.CalypsoZeiss;
using MessenPP.Hexagon;
using MessenPP.ZK;
using VISICAD;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace MessenPP.Tests
{
    /// <summary>
    /// Jeder Postprozessor über IPP.export mit dem Projekt aus Projekt.Erzeugen: die Punkte stehen relativ zur
    /// Arbeitsebene in der Ausgabe, mit Taster, Anfahrlänge (3.5 mm = 2 + Radius 1.5), Sicherheitsebene Z13 und Toleranz -0.02/+0.03.
    /// Punkt 2 liegt auf X20 Y-4 Z1.5 mit der Normalen +X.
    /// </summary>
    public class PostprozessorTests : IDisposable
    {
        /// <summary>
        /// xUnit builds a new instance for every test, so each test writes into its own folder.
        /// </summary>
        private readonly string ordner = Projekt.Ordner();

        public void Dispose() { Directory.Delete(ordner, true); }

        /// <summary>
        /// Uses a freshly built project on each call, so one export cannot affect the next through
        /// the project.
        /// </summary>
        private string[] exportiere(IPP pp, string dateiname) { return exportiere(Projekt.Erzeugen(), pp, dateiname); }

        private string[] exportiere(MessProjekt projekt, IPP pp, string dateiname)
        {
            string datei = Path.Combine(ordner, dateiname);
            // Some postprocessors write further files next to the given path; these are read
            // afterwards through lies.
            pp.export(datei, projekt);
            return File.ReadAllLines(datei);
        }

        private string[] lies(string dateiname) { return File.ReadAllLines(Path.Combine(ordner, dateiname)); }

        /// <summary>
        /// Removes a leading block number, with or without N, plus its space: "12 L X1" becomes "L
        /// X1" and "N3 G0 Z13" becomes "G0 Z13". A lone "0" stays, since no space follows it.
        /// </summary>
        private static string[] ohneNummer(string[] zeilen) { return zeilen.Select(z => Regex.Replace(z, @"^N?\d+ ", "")).ToArray(); }

        private static void enthältFolge(string[] zeilen, params string[] folge)
        {
            // Slides a window over every start index and passes if the lines there equal the whole
            // sequence in order; the failure message joins the sequence with " | ".
            Assert.True(Enumerable.Range(0, zeilen.Length).Any(i => zeilen.Skip(i).Take(folge.Length).SequenceEqual(folge)), "fehlt: " + string.Join(" | ", folge));
        }

        [Fact]
        public void Heidenhain530_ProgrammUndBeideTabellen()
        {
            string[] zeilen = exportiere(new HeidenhainPP530(), "P530.h");

            // Every line must start with its zero-based index and a space.
            Assert.All(zeilen, (z, i) => Assert.StartsWith(i + " ", z));
            string[] programm = ohneNummer(zeilen);
            Assert.Equal(" BEGIN PGM P530 MM", programm[0]);
            Assert.Contains("; MESSKUGEL DURCHMESSER= 3.0000", programm);
            Assert.Contains("TOOL CALL T3MM Z S100", programm);
            // This point is numbered NR1 here but NR2 in the 640 program, so each test pins its
            // own output's numbering.
            enthältFolge(programm, "; MESSPUNKT NR1 X20.0000 Y-4.0000 Z1.5000", "; MESSDISTANZ= 3.5000",
                "FN0: Q780=-0.0200 ; ToleranzMin", "FN0: Q781=0.0300 ; ToleranzMax");
            // The approach point is X20 plus 3.5 along the +X normal, giving X23.5: first at
            // safety Z13, then down to the point's Z1.5.
            enthältFolge(programm, "L X23.5000 Y-4.0000 Z13.0000 R0 FMAX", "L X23.5000 Y-4.0000 Z1.5000 FMAX");
            // The X component is -1 while the normal is +X, so this value is the negated normal.
            enthältFolge(programm, "FN0: Q1110=-1.0000 ; X-Vektor");
            enthältFolge(programm, "FN0: Q1013=20.0000 ; X", "FN0: Q1014=-4.0000 ; Y", "FN0: Q1015=1.5000 ; Z");
            // Results go to a table opened under the program's base name; the same name is used
            // for the table file on disk.
            enthältFolge(programm, "FN 26: TABOPEN P530.tab", "FN 27: TABWRITE 1/ \"XI YI ZI XS YS ZS TOL \"= Q1010");
            Assert.Equal("END PGM P530 MM", programm.Last());

            string[] tab = lies("P530.Tab");
            Assert.Equal("BEGIN P530.tab", tab[0]);
            // One row per project point, numbered from 0, then the end marker.
            enthältFolge(tab, "NR XI YI ZI XS YS ZS TOL ", "0", "1", "2", "[END]");
            enthältFolge(lies("P530_calc.Tab"), "NR XV YV ZV XK YK ZK TR TOL- TOL+ ", "0", "1", "2", "[END]");
        }

        [Fact]
        public void Heidenhain530_ErgebnisAlsText_SchreibtKeineTabellen()
        {
            // Static switch for text output; the finally block sets it back to false so later
            // tests export tables again.
            globalConfigHeidenhain.ErgebnissAusgabeInTabOderText = true;
            try
            {
                string[] programm = ohneNummer(exportiere(new HeidenhainPP530(), "P530.h"));
                Assert.Contains("FN 16: F-PRINT TNC:\\MESSEN\\MESSEN.A / P530.txt", programm);
                Assert.DoesNotContain(programm, z => z.Contains("TABOPEN"));
                // In text mode neither table file is written.
                Assert.False(File.Exists(Path.Combine(ordner, "P530.Tab")));
                Assert.False(File.Exists(Path.Combine(ordner, "P530_calc.Tab")));
            }
            finally
            {
                globalConfigHeidenhain.ErgebnissAusgabeInTabOderText = false;
            }
        }

        [Fact]
        public void Heidenhain640_ProgrammUndTabellenImTnc640Format()
        {
            string[] programm = ohneNummer(exportiere(new HeidenhainPP640(), "P640.h"));
            // The tool call is followed directly by selecting and calling the cycle file.
            enthältFolge(programm, "TOOL CALL T3MM Z S100", "SEL CYCLE \"TNC:\\MESSEN\\201.cyc\"", "CYCL CALL");
            enthältFolge(programm, "; MESSPUNKT NR2 X20.0000 Y-4.0000 Z1.5000", "; MESSDISTANZ= 3.5000",
                "FN0: Q780=-0.0200 ; ToleranzMin", "FN0: Q781=0.0300 ; ToleranzMax");
            // After the rapid approach the probe moves incrementally by Q1003/Q1004 at feed Q1440.
            enthältFolge(programm, "L X23.5000 Y-4.0000 Z13.0000 R0 FMAX", "L X23.5000 Y-4.0000 Z1.5000 FMAX", "L IXQ1003 IYQ1004 FQ1440");
            enthältFolge(programm, "FN 27: TABWRITE 2 / \"XS\" = Q1013");
            Assert.Equal("END PGM P640 MM", programm.Last());

            string[] tab = lies("P640.Tab");
            Assert.Equal("BEGIN P640.tab MM", tab[0]);
            Assert.Contains("      key:=\"XI\",", tab);
            // Here rows are numbered from 1, unlike the zero-based rows of the 530 table; TrimEnd
            // strips padding after the numbers.
            Assert.Equal(new[] { "1", "2", "3", "[END]" }, tab.Skip(tab.Length - 4).Select(z => z.TrimEnd()));
            string[] calc = lies("P640_calc.Tab");
            Assert.Contains("      key:=\"TOL-\",", calc);
            Assert.Equal("[END]", calc.Last());
        }

        [Fact]
        public void HeidenhainKalibrierungMitKugel_KalibriertEntlangDerNormalenUndMisstDann()
        {
            string[] zeilen = exportiere(new HeidenHainKalibrierenMitKugel530(), "K530.h");

            // die Zeile nach einer mit "~" endenden bleibt ohne Nummer
            int i = Array.FindIndex(zeilen, z => z.EndsWith("CYCL DEF 247 BEZUGSPUNKT SETZEN ~"));
            // The continuation line is written with leading spaces and no number.
            Assert.Equal("     Q339=+61;BEZUGSPUNKT-NUMMER", zeilen[i + 1]);
            // Numbering resumes at the "~" line's number plus one, so continuation lines use up no
            // number.
            Assert.StartsWith((int.Parse(zeilen[i].Split(' ')[0]) + 1) + " ", zeilen[i + 2]);

            // Kalibrierkugel (Radius 12.5) in Richtung der Normalen von Punkt 2, dann Punkt 2 am Werkstück
            string[] programm = ohneNummer(zeilen);
            enthältFolge(programm, "; MESSPUNKT NR1 X12.5000 Y0.0000 Z0.0000");
            // X16 is the sphere point X12.5 plus the 3.5 mm approach along +X.
            enthältFolge(programm, "L X16.0000 Y0.0000 Z0.0000 FMAX");
            // The sphere table is copied into the control's folder before the calibration uses it.
            Assert.Contains("FUNCTION FILECOPY \"KugelTab.TAB\" TO \"TNC:\\MESSEN\\\"", programm);
            enthältFolge(programm, "; MESSPUNKT NR1 X20.0000 Y-4.0000 Z1.5000", "; MESSDISTANZ= 3.5000",
                "FN0: Q780=-0.0200 ; ToleranzMin", "FN0: Q781=0.0300 ; ToleranzMax");
            Assert.Contains("CALL PGM TNC:\\MESSEN\\401.cyc ; BERECHNUNG", programm);

            // Both tables carry one zero-based row per point.
            enthältFolge(lies("KugelTab.Tab"), "NR XS YS ZS XV YV ZV XI YI ZI TR TL XX ", "0", "1", "2", "[END]");
            enthältFolge(lies("K530.Tab"), "NR XI YI ZI XS YS ZS TOL ", "0", "1", "2", "[END]");
        }

        [Fact]
        public void HeidenhainKalibrierungMitKugel640_TabellenzeilenWieDieTabwriteNummern()
        {
            string[] programm = ohneNummer(exportiere(new HeidenHainKalibrierenMitKugel640(), "K640.h"));
            // Table writes start at row 1, matching the one-based rows of the 640 tables.
            Assert.DoesNotContain(programm, z => z.StartsWith("FN 27: TABWRITE 0 "));
            // Row 3 is written exactly twice with the same field and parameter.
            Assert.Equal(2, programm.Count(z => z == "FN 27: TABWRITE 3 / \"XS\" = Q1013"));
            // Every table file the export produced must end with rows 1 to 3 and the end marker.
            foreach (string datei in Directory.GetFiles(ordner, "*.Tab"))
            {
                string[] tab = lies(Path.GetFileName(datei));
                Assert.Equal(new[] { "1", "2", "3", "[END]" }, tab.Skip(tab.Length - 4).Select(z => z.TrimEnd()));
            }
        }

        [Theory]
        [InlineData(typeof(HeidenhainPP430), "CALL LBL200 ; BERECHNUNG DER ABWEICHUNG")]
        [InlineData(typeof(HeidenhainPP530Zyklus3), "FN 12: IF +Q812 LT +0 GOTO LBL 714 ")]
        public void HeidenhainJePunktAbweichungBerechnenUndRichtungsSprung(Type pp, string zeile)
        {
            // Activator uses the parameterless constructor; the expected line must appear
            // somewhere once numbers are stripped.
            Assert.Contains(zeile, ohneNummer(exportiere((IPP)Activator.CreateInstance(pp), "H.h")));
        }

        [Fact]
        public void Heidenhain640Cyc444_TastetJedenPunktMitZyklus444An()
        {
            // The cycle receives the point X20 Y-4 Z1.5, the +X normal, the 3.5 approach and
            // safety height 13, with the tolerance string giving upper then lower limit; the
            // result is then copied from Q151 into Q1010.
            enthältFolge(ohneNummer(exportiere(new HeidenhainPP640Cyc444(), "C444.h")), "; MESSZYKLUS 3D PROBE 444", "TCH PROBE 444 ANTASTEN 3D ~",
                "  Q263=20.0000 ;1. PUNKT 1. ACHSE ~", "  Q264=-4.0000 ;1. PUNKT 2. ACHSE ~", "  Q294=1.5000 ;1. PUNKT 3. ACHSE ~",
                "  Q581=1.0000 ;NORMALE HAUPTACHSE ~", "  Q582=0.0000 ;NORMALE NEBENACHSE ~", "  Q583=0.0000 ;NORMALE WKZ-ACHSE ~",
                "  Q320=3.5000 ;SICHERHEITSABSTAND? ~", "  Q260=13.0000 ;SICHERE HÖHE? ~", "  QS400=\"0.0300 -0.0200\" ;TOLERANZ ~",
                "  Q309=0 ;FEHLERREAKTION", "Q1010=Q151");
        }

        /// <summary>
        /// The property builds new postprocessor instances each time xUnit enumerates it.
        /// </summary>
        public static TheoryData<IPP, string> NcProgramme => new TheoryData<IPP, string>
        {
            { new HeidenhainPP430(), "H430.h" }, { new HeidenhainPP530Zyklus3(), "Z3.h" }, { new HeidenhainPP640Cyc444(), "C444.h" },
            { new AndronicPP(), "A.PRB" }, { new SinumericMatrixGenerator(), "M.mpf" },
        };

        [Theory, MemberData(nameof(NcProgramme))]
        public void NcProgrammeSchreibenZahlenMitPunktAuchInDeutscherKultur(IPP pp, string dateiname)
        {
            CultureInfo kultur = CultureInfo.CurrentCulture;
            // The original values are saved so the finally block can restore both.
            double kugelradius = globalConfigAndronic.KalibrierkugelRadius;
            globalConfigAndronic.KalibrierkugelRadius = 12.5;
            try
            {
                Thread.CurrentThread.CurrentCulture = CultureInfo.InvariantCulture;
                // Only the text before the first ';' is kept, so comment text is left out of the
                // comparison.
                string[] mitPunkt = exportiere(pp, dateiname).Select(z => z.Split(';')[0]).ToArray();
                // de-DE uses a comma as decimal separator, so any culture-dependent number
                // formatting would change a line and fail the comparison; the second export
                // overwrites the first file.
                Thread.CurrentThread.CurrentCulture = new CultureInfo("de-DE");
                Assert.Equal(mitPunkt, exportiere(pp, dateiname).Select(z => z.Split(';')[0]));
            }
            finally
            {
                Thread.CurrentThread.CurrentCulture = kultur;
                globalConfigAndronic.KalibrierkugelRadius = kugelradius;
            }
        }

        [Fact]
        public void Sinumerik_DurchnummeriertMitSollwertenUndToleranz()
        {
            string[] zeilen = exportiere(new SinumericPP(), "S.mpf");

            // Block numbers here are one-based with an N prefix: N1, N2, and so on.
            Assert.All(zeilen, (z, i) => Assert.StartsWith("N" + (i + 1) + " ", z));
            string[] programm = ohneNummer(zeilen);
            Assert.Contains("T=\"T3MM\"", programm);
            // 23.5 = 20 + 3.5 along +X; numbers in this output drop trailing zeros.
            enthältFolge(programm, "G0 X23.5 Y-4", "G0 Z13");
            enthältFolge(programm, "_sollX=20", "_sollY=-4", "_sollZ=1.5", "_vecX=1", "_vecY=0", "_vecZ=0", "_tolMinus=-0.02", "_tolPlus=0.03");
            Assert.Equal("M30", programm.Last());
        }

        [Fact]
        public void RoedersNc_KalibriertAnDerKugelUndTastetJedenPunktAn()
        {
            string[] programm = exportiere(new RoedersNcPP(), "R.tab");

            // The init file takes the output's base name with a .dat extension.
            Assert.Equal("INITFILE= \"R.dat\"", programm[0]);
            Assert.Contains("Getprobe=T3MM -NoCal", programm);
            Assert.Contains("TOUCH X9.5000 Y0.0000 Z0.0000 -CNo=2 -C=\"Cal point no2\"", programm);
            // Up to Z13, over the approach point, down to Z1.5, touch point 2 on the surface, then
            // back out to the approach point.
            enthältFolge(programm, "MOVE Z13.0000", "MOVE X23.5000 Y-4.0000", "MOVE X23.5000 Y-4.0000 Z1.5000",
                "TOUCH X20.0000 Y-4.0000 Z1.5000 -MNo=2 -CNo=2 -C=\"MESSPUNKT NR2\"", "MOVE X23.5000 Y-4.0000 Z1.5000");
            Assert.Equal("M30", programm.Last());
        }

        [Fact]
        public void RoedersNc_FährtVorDemAblegenJedesTastersAufDieSicherheitsebene()
        {
            // Built with the T2MM argument, the project uses a second probe, as the probe-change
            // test below also relies on.
            string[] programm = exportiere(Projekt.Erzeugen("T2MM"), new RoedersNcPP(), "R.tab");
            string[] ablegen = { "MOVE Z13.0000", "TOUCHOFF", "SP", "SH", "Putprobe" };
            // Counts every start index where the five put-away lines follow one another; they must
            // occur exactly twice, each beginning with the move to Z13.
            Assert.Equal(2, Enumerable.Range(0, programm.Length).Count(i => programm.Skip(i).Take(ablegen.Length).SequenceEqual(ablegen)));
        }

        [Fact]
        public void RoedersXml_ProjektdatenFürDieMessmaschine()
        {
            // The .xml file is written next to the given .tab path, and the CAD name joins the
            // base name with the first constructor argument.
            new RoedersXMLPP(".stp", "CALYPSO").export(Path.Combine(ordner, "RX.tab"), Projekt.Erzeugen());

            XElement xml = XElement.Load(Path.Combine(ordner, "RX.xml"));
            Assert.Equal("T3MM", (string)xml.Element("probe_name"));
            Assert.Equal(3m, (decimal)xml.Element("probe_diameter"));
            Assert.Equal(-0.02m, (decimal)xml.Element("lower_tolerance"));
            Assert.Equal(0.03m, (decimal)xml.Element("upper_tolerance"));
            // Approach distance is 2 here, the value before the 1.5 mm radius is added.
            Assert.Equal(2m, (decimal)xml.Element("approach_distance"));
            Assert.Equal("CALYPSO", (string)xml.Element("cmm_type"));
            Assert.Equal("RX.stp", (string)xml.Element("files").Element("cad_file"));
        }

        [Fact]
        public void Andronic_KalibriertUndProtokolliertSollwerteMalZehntausend()
        {
            string[] programm = exportiere(new AndronicPP(), "A.PRB");

            Assert.Equal("%PROGRAM:A", programm[0]);
            Assert.Contains("TT3MMM06", programm);
            enthältFolge(programm, ";Probing Calibrate beginn Point Nr. 2", "G01X20.000Y0.000F4000");
            // Set values are scaled by 10000: 15 becomes 150000.
            enthältFolge(programm, "IKV[100]=150000", "IKV[101]=0", "IKV[102]=0");
            enthältFolge(programm, ";Probing beginn Point Nr. 2", "G01X25.000Y-4.000F4000");
            // Point 2's set values 20, -4 and 1.5 give 200000, -40000 and 15000.
            enthältFolge(programm, "G487X-4.500Y0.000Z0.000 E300 D0 H0 R1", "G79", ";Probing Move Composite End", ";Probing Move Safe",
                "IKV[100]=200000", "IKV[101]=-40000", "IKV[102]=15000", "G23 P5 N=\"C:\\Andron\\A.log\" I100");
            Assert.Equal("M30", programm.Last());
        }

        [Fact]
        public void ZimmerKreim_ProgrammUndNdfDatei()
        {
            string[] programm = exportiere(new ZK_EDM_MH_Taktil(), "ZK.txt");

            Assert.Equal(new[] { "VALIDITY 0815", "REQUEST_PALETTE Kal_Kugel" }, programm.Take(2));
            enthältFolge(programm, "RELEASE_PALETTE ", "REQUEST_WORKPIECE WKST_Null");
            // Tasterspitze: Z um den Radius tiefer
            enthältFolge(programm, "MOVE X23.500 Y-4.000", "MEASURE X23.500 Y-4.000 Z0.000 C0 X16.500 Y-4.000 Z0.000 C0 Z13.000");
            Assert.Equal("RELEASE_TOOL", programm.Last());

            string[] ndf = lies("ZK.ndf");
            // One line per project point; line index 1 holds point 2, with the calibration point,
            // the measuring point with Z lowered to 0, then probe, tolerances and radius.
            Assert.Equal(3, ndf.Length);
            Assert.Equal("2;C2;15.0000;0.0000;-1.5000;1.0000;0.0000;0.0000;M2;20.0000;-4.0000;0.0000;1.0000;0.0000;0.0000;T;T3MM;-0.0200;0.0300;1.5000", ndf[1]);
        }

        [Fact]
        public void TasterwechselIstBeiZimmerKreimUndAndronicEinFehler()
        {
            foreach (IPP pp in new IPP[] { new ZK_EDM_MH_Taktil(), new AndronicPP() })
            {
                string datei = Path.Combine(ordner, pp.GetType().Name + ".txt");
                // Exporting a project with a second probe must throw with "Tasterwechsel" in the
                // message and leave no output file.
                Exception fehler = Assert.ThrowsAny<Exception>(() => pp.export(datei, Projekt.Erzeugen("T2MM")));
                Assert.Contains("Tasterwechsel", fehler.Message);
                Assert.False(File.Exists(datei));
            }
        }

        [Fact]
        public void Calypso_MessungAlsXml()
        {
            // These static values are copied into the report and import sections of the XML.
            CalypsoDaten.PartName = "Elektrode";
            CalypsoDaten.FullCADFileName = "C:\\Projekte\\E1.wkf";
            new CalypsoZeiss_PP().export(Path.Combine(ordner, "C.xml"), Projekt.Erzeugen());

            XElement xml = XElement.Load(Path.Combine(ordner, "C.xml"));
            Assert.Equal("IT_ConverterTemplates", (string)xml.Element("Template").Element("Name"));
            Assert.Equal("Elektrode", (string)xml.Element("Report").Element("Part"));
            Assert.Equal("C:\\Projekte\\E1.wkf", (string)xml.Element("ImportFiles").Element("CADFile"));
            XElement pointSet = xml.Element("PointSets").Element("PointSet");
            Assert.Equal("Contact", (string)pointSet.Attribute("Assignment"));
            // ElementAt(1) is the second point, named with a four-digit number.
            XElement punkt = pointSet.Element("MeasuringPoints").Elements("MeasuringPoint").ElementAt(1);
            Assert.Equal("P0002", (string)punkt.Attribute("Name"));
            Assert.Equal("T3MM", (string)punkt.Attribute("ProbeName"));
            Assert.Equal(-0.02, (double)punkt.Attribute("LowerTol"));
            Assert.Equal(0.03, (double)punkt.Attribute("UpperTol"));
            Assert.Equal(3.5, (double)punkt.Attribute("ApproachDistance"));
            XElement touch = punkt.Element("TouchPoints").Element("TouchPoint");
            // X, Y, Z hold the point and U, V, W its normal.
            Assert.Equal(new[] { 20, -4, 1.5, 1, 0, 0 }, new[] { "X", "Y", "Z", "U", "V", "W" }.Select(a => (double)touch.Attribute(a)));
        }

        [Fact]
        public void WenzelDmis_PunktmessungenMitTaster()
        {
            string[] programm = exportiere(new Wenzel_Messen_Dmis(), "W.dmi");

            Assert.Equal("DMISMN/'W.dmi'", programm[0]);
            Assert.Contains("SNSLCT/SA(T3MM),1", programm);
            Assert.Contains("SNSET/APPRCH,3.5000", programm);
            // The "$" line is continued by the normal on the next line.
            enthältFolge(programm, "F(L9002)=FEAT/POINT,CART,20.0000,-4.0000,1.5000$", "1.0000,0.0000,0.0000",
                "MEAS/POINT,F(L9002),1", "PTMEAS/CART,20.0000,-4.0000,1.5000,1.0000,0.0000,0.0000", "ENDMES");
            Assert.Equal("ENDFIL", programm.Last());
        }

        [Fact]
        public void Mitutoyo_PunktlisteMitKopf()
        {
            string[] liste = exportiere(new Mitutoyo_Messen(), "M.txt");

            Assert.Contains("*  Taster Namen   : T3MM TD:3", liste);
            // The last three lines hold one point each: four-digit number with S, coordinates,
            // normal.
            Assert.Equal(new[] { "0001S,10.0000,5.0000,3.0000,0.0000,0.0000,1.0000", "0002S,20.0000,-4.0000,1.5000,1.0000,0.0000,0.0000",
                "0003S,-6.2500,8.0000,2.0000,0.0000,-1.0000,0.0000" }, liste.Skip(liste.Length - 3));
        }

        [Fact]
        public void HexagonPreset_NurNachBestätigtemDialog()
        {
            HexagonDaten.prüfeEingabe = false;
            // With the input flag false the export writes no file.
            new Hexagon_Preset().export(Path.Combine(ordner, "H.txt"), Projekt.Erzeugen());
            Assert.False(File.Exists(Path.Combine(ordner, "H.txt")));

            HexagonDaten.prüfeEingabe = true;
            HexagonDaten.gewähltesUntermass = "0.15";
            HexagonDaten.Rectangle_X_mm = 30;
            HexagonDaten.Rectangle_Y_mm = 18;
            HexagonDaten.ChukRefX = "1.5";
            HexagonDaten.ChukRefY = "2";
            HexagonDaten.ChukRefZ = "0";
            // The undersize 0.15 becomes SPARKGAP -0.1500, only the upper tolerance is written,
            // the help values keep their text unformatted, and MOVE values use three decimals.
            Assert.Equal(new[]
            {
                "PROBE=T3MM", "TIP=Tip1", "SAFETY_PLANE=13.0000", "MOVE_SAFETY=1", "PREHIT_DISTANCE=2.0000", "SPARKGAP=-0.1500",
                "TOLERANCE=0.0300", "HELP_X=1.5", "HELP_Y=2", "HELP_Z=0",
                "POINT_Z1_X=10.0000", "POINT_Z1_Y=5.0000", "POINT_Z1_Z=3.0000", "POINT_Z2_X=20.0000", "POINT_Z2_Y=-4.0000", "POINT_Z2_Z=1.5000",
                "POINT_Z3_X=-6.2500", "POINT_Z3_Y=8.0000", "POINT_Z3_Z=2.0000", "RECTANGLE_X=30.0000", "RECTANGLE_Y=18.0000",
                "MOVE_X=0.000", "MOVE_Y=0.000", "MOVE_Z=0.000"
            }, exportiere(new Hexagon_Preset(), "H.txt"));
        }

        [Fact]
        public void Erowa_VierNachkommastellenMitPunkt()
        {
            // Each line: two-digit number, point, normal, radius and probe, with four decimals.
            Assert.Equal(new[]
            {
                "01 10.0000 5.0000 3.0000 0.0000 0.0000 1.0000 1.5000 T3MM",
                "02 20.0000 -4.0000 1.5000 1.0000 0.0000 0.0000 1.5000 T3MM",
                "03 -6.2500 8.0000 2.0000 0.0000 -1.0000 0.0000 1.5000 T3MM"
            }, exportiere(new ErowaPP(), "E.txt"));
        }

        [Fact]
        public void Csv_EinePunktzeileMitTaster()
        {
            // Point numbers here start at 0.
            Assert.Equal(new[]
            {
                "0;10.0000;5.0000;3.0000;0.0000;0.0000;1.0000;1.5000;T3MM",
                "1;20.0000;-4.0000;1.5000;1.0000;0.0000;0.0000;1.5000;T3MM",
                "2;-6.2500;8.0000;2.0000;0.0000;-1.0000;0.0000;1.5000;T3MM"
            }, exportiere(new CSVPP(), "CSV.csv"));
        }

        [Fact]
        public void Makino_G31TastwegEntlangDerNormalen()
        {
            string[] programm = exportiere(new MakinoPP(), "MK.nc");

            Assert.Equal(new[] { "%", "O0001", "N10 (MESSEN 3D MK)" }, programm.Take(3));
            Assert.Equal("%", programm.Last());
            // Drops "%", "O0001" and the final "%", leaving only the numbered blocks.
            string[] sätze = programm.Skip(2).Take(programm.Length - 3).ToArray();
            // Blocks are numbered N10, N20 and so on in steps of 10.
            Assert.All(sätze, (z, i) => Assert.StartsWith("N" + (10 * i + 10) + " ", z));
            enthältFolge(ohneNummer(sätze), "(TASTER T3MM RADIUS 1.5000)", "TT3MM M06", "G43 HT3MM G00 Z13.0000");
            // Start 3.5 vor der Fläche, Ende so weit hinter dem Berührpunkt (Zentrum 1.5 vor der Fläche)
            enthältFolge(ohneNummer(sätze), "(MESSPUNKT NR2 X20.0000 Y-4.0000 Z1.5000 TOL-0.0200/0.0300)",
                "G00 X23.5000 Y-4.0000", "G00 Z1.5000", "G31 X19.5000 Y-4.0000 Z1.5000 F100",
                "DPRNT[MP2*X#5061[44]*Y#5062[44]*Z#5063[44]]", "G00 X23.5000 Y-4.0000 Z1.5000", "G00 Z13.0000");
            // The program closes the print channel and ends.
            Assert.Equal(new[] { "PCLOS", "M30" }, ohneNummer(sätze).Skip(sätze.Length - 2));
        }

        [Fact]
        public void VisiStep_ElektrodeRelativZurArbeitsebeneOhneAnfahrlinien()
        {
            MessProjekt projekt = Projekt.Erzeugen();
            // Quader absolut X 95..105, Y 55..75, Z 20..23 mm = in der Arbeitsebene X 5..25, Y -5..5, Z 0..3 mm
            VISIPoint min = new VISIPoint(), max = new VISIPoint();
            min.Put(0.095, 0.055, 0.02);
            max.Put(0.105, 0.075, 0.023);
            projekt.Elektrodenbody = VisiHost.AddBox(min, max);
            MesspunktVisi punkt = (MesspunktVisi)projekt.MesspunktListe[1];
            foreach (MesspunktVisi mp in projekt.MesspunktListe)
                DatenModell.Utility.TasterFactory.erzeugeTasterGeo(mp);

            string[] datei = exportiere(projekt, new VisiStep(), "V.stp");

            Assert.Equal("VISI stand-in export VEP_STEP", datei[0]);
            // Parses every number after " min " in the second line with the invariant culture,
            // giving the box minimum then maximum.
            double[] box = Regex.Matches(datei[1].Substring(datei[1].IndexOf(" min ")), @"-?[\d.E-]+").Cast<Match>().Select(m => double.Parse(m.Value, System.Globalization.CultureInfo.InvariantCulture)).ToArray();
            // Rounding to 9 decimals absorbs floating error; values are in metres.
            Assert.Equal(new[] { 0.005, -0.005, 0, 0.025, 0.005, 0.003 }, box.Select(w => Math.Round(w, 9)));

            // Anfahr- und Eilganglinien sind gelöscht, der Messpunkt steht wieder an seinem Platz
            VISIDatabase db = new VISIDatabase();
            db.WorkDBKey = punkt.dbKeyAnfahrLinie;
            db.GetElement();
            // The approach line's key no longer resolves, and GetElement leaves LastError 200.
            Assert.Equal(200, db.LastError);
            db.WorkDBKey = punkt.dbKeyMesspunkt;
            db.GetElement();
            VISIPoint p = (VISIPoint)db.WorkElement.Data;
            // Point 2 is back at its absolute position in metres, Z 0.0215.
            Assert.Equal(new[] { 0.104, 0.07, 0.0215 }, new[] { p.X, p.Y, p.Z }.Select(w => Math.Round(w, 9)));
        }

        [Fact]
        public void ZimmerKreimPreset_GeniusXmlMitDialogdatenUndPresetpunkt()
        {
            MessProjekt projekt = Projekt.Erzeugen();
            projekt.Elektrodenbody = VisiHost.AddBox(new VISIPoint(), new VISIPoint());
            ZKDaten.prüfeEingabe = true;
            ZKDaten.ProjektName = ZKDaten.OrderName = "Auftrag";
            ZKDaten.Name = "E1";
            ZKDaten.AnzahlSchlicht = 2;
            // Comma decimal strings here come out with a point in the XML, as "1.5" and 0.1 show.
            ZKDaten.UntermassSchlicht = "0,1";
            ZKDaten.gewählteTasterTip = "Tip2";
            ZKDaten.EdgeDistance = "1,5";
            ZKDaten.IsElektrode = true;
            ZKDaten.PresetPunkteListe.Clear();
            ZKDaten.PresetPunkteListe.Add((MesspunktVisi)projekt.MesspunktListe[0]);
            new ZK_GeniusDB_PP().export(Path.Combine(ordner, "ZK.xml"), projekt);

            XElement logEle = XElement.Load(Path.Combine(ordner, "ZK.xml")).Element("Data").Element("Project").Element("Order").Element("LogEle");
            Assert.Equal("E1", (string)logEle.Element("Name"));
            Assert.Equal("1.5", (string)logEle.Element("EdgeDistance"));
            // Taken from the preset point, the first project point at 10, 5, 3.
            Assert.Equal(new[] { "10.0000", "5.0000", "3.0000" }, new[] { "X", "Y", "Z" }.Select(a => (string)logEle.Element("MeasZPoint" + a)));
            Assert.Equal("E1_F", (string)logEle.Element("Finishing").Element("Name"));
            Assert.Equal(0.1, (double)logEle.Element("Finishing").Element("UnderSize"));
            Assert.Null(logEle.Element("Roughing"));
            // ElementAt(1) is point 2.
            XElement qmPoint = logEle.Elements("QMPoint").ElementAt(1);
            Assert.Equal(new[] { 20, -4, 1.5, 1, 0, 0, -0.02, 0.03 },
                new[] { "PointX", "PointY", "PointZ", "VectorX", "VectorY", "VectorZ", "TolMin", "TolMax" }.Select(e => (double)qmPoint.Element(e)));
            Assert.Equal("T3MM", (string)qmPoint.Element("Stylus"));
            Assert.Equal("Tip2", (string)qmPoint.Element("Tip"));
        }

        [Fact]
        public void HexagonMessen_IniMitKopfUndAbschnittJePunkt()
        {
            HexagonDaten.prüfeEingabe = true;
            HexagonDaten.Name = "E1";
            HexagonDaten.IsElektrodenWerkstück = true;
            HexagonDaten.CadFilePfad = "E1.stp";
            HexagonDaten.gewählteTasterTip = "Tip3";
            HexagonDaten.gewähltesUntermass = "0.15";
            HexagonDaten.zNominal_PresetPlane = 2.85;
            string[] ini = exportiere(new Hexagon_Messen(), "HM.ini");

            // The header ends with the point count; each point then gets its own section.
            Assert.Equal(new[] { "[INSPECTION]", "NAME=E1", "TYPE=ELECTRODE", "CAD_FILE=E1.stp", "PROBE=T3MM", "TIP=Tip3", "SAFETY_PLANE=13.0000",
                "PREHIT_DISTANCE=2.0000", "SPARKGAP=-0.1500", "Z_NOMINAL=2.8500", "POINTS=3" }, ini.Take(11));
            // Point 2's section ends where the next section starts.
            enthältFolge(ini, "[POINT_2]", "X=20.0000", "Y=-4.0000", "Z=1.5000", "I=1.0000", "J=0.0000", "K=0.0000", "TOL_MIN=-0.0200", "TOL_MAX=0.0300", "[POINT_3]");
        }
    }
}
