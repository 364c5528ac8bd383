/*
 * Tests the LandeVan NC model against the TEST.h fixture. NC_Parser.parseNCCode splits a program
 * into header, footer and components, Projekt takes over the operations, and createCompleteNC_Code
 * writes them back. After ReNumber the output must equal the input file line for line. Further
 * tests read back a Sinumerik work plane, insert measuring operations, reject a wrong controller
 * or a tilted plane, and renumber lines. Every Projekt comes from NeuesProjekt, so its constructor
 * never runs here.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Runtime.Serialization;
using LandeVan;
using LandeVan.Modell;
using LandeVan.VorlagenTexte;
using ToolManager;
using ZENLELIN.BaseGeo;
using Xunit;

namespace LandeVan.Tests
{
    public class NCProgrammTests
    {
        /// <summary>
        /// The fixture is resolved from the Daten folder under the test binaries.
        /// </summary>
        static readonly string Testprogramm = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Daten", "TEST.h");

        /// <summary>
        /// Der Konstruktor von Projekt nimmt WPF-Controls (TreeView, BetterDoubleUpDown), die unter Mono nicht laden;
        /// das Projekt wird daher ohne ihn angelegt und bekommt die Felder, die sein Konstruktor setzt.
        /// </summary>
        internal static Projekt NeuesProjekt()
        {
            // No constructor or field initialiser runs, so every field starts as null or zero
            // until set below.
            var p = (Projekt)FormatterServices.GetUninitializedObject(typeof(Projekt));
            // Looks up a private instance field by name; if the field is renamed, GetField returns
            // null and the call throws.
            void setze(string feld, object wert) => typeof(Projekt).GetField(feld, System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance).SetValue(p, wert);
            setze("ListeKomponentenAusNCCode", new List<INCKomponent>());
            setze("Operationsliste", new List<Operation>());
            setze("myMaschine", new Machine());
            setze("myVorlagen", VorlagenListe.Liste);
            p.löscheAlles();
            return p;
        }

        [Fact]
        public void ProgrammEinlesenUndWiederSchreiben()
        {
            // TEST.h is a Heidenhain program with four header lines, three footer lines, and one
            // work plane, tool and milling operation in that order.
            DatenAusNCProgramm daten = NC_Parser.parseNCCode(Testprogramm);

            Assert.Equal(PPS.Heidenhain, daten.Steuerung);
            Assert.Equal(4, daten.ProjektHeader.Count);
            Assert.Equal(3, daten.ProjektFooter.Count);
            var wp = Assert.IsType<WorkPlaneKomponente>(daten.Komponentenliste[0]);
            var tool = Assert.IsType<Werkzeug>(daten.Komponentenliste[1]);
            var op = Assert.IsType<Operation>(daten.Komponentenliste[2]);
            Assert.Equal("WP1", wp.workPlaneName);
            Assert.Equal(2, wp.AlleZeilen().Length);
            Assert.Equal("5 S8000", tool.WerkzeugName);
            Assert.Equal("SCHRUPPEN", op.OperationsName);
            // The operation must reference the very tool and work plane objects parsed before it,
            // not equal copies.
            Assert.Same(tool, op.WerkzeugDerOP);
            Assert.Same(wp, op.WorkplaneDerOP);
            Assert.True(op.IstFräsOperation);

            Projekt p = NeuesProjekt();
            p.AddOperationenAusNCCode(daten);

            Assert.Equal("TEST", p.ProjektName);
            // Renumbering from 0 in steps of 1 restores the line numbers, so the rebuilt program
            // must match the file exactly.
            Assert.Equal(File.ReadAllLines(Testprogramm), ReNumber.reNumber(p.createCompleteNC_Code(), 0, 1));
        }

        // Die Tag-Zeile einer Sinumerik-Arbeitsebene behält ihre Schlüssel, das gespeicherte Programm wird wieder gelesen
        [Fact]
        public void SinumerikArbeitsebeneWirdWiederGelesen()
        {
            // A work plane at X 10 whose X and Y vectors are turned 90° about Z; aktualisiereDich
            // generates its Sinumerik lines.
            var wp = new WorkPlaneKomponente(new Punkt3D(10, 0, 0), new Vektor(0, 1, 0), new Vektor(-1, 0, 0), new Vektor(0, 0, 1), "WP2");
            wp.aktualisiereDich(PPS.Sinumerik, true);
            string datei = Path.Combine(Path.GetTempPath(), "WP2.mpf");
            File.WriteAllLines(datei, new[] { ";HEADER_END" }.Concat(wp.AlleZeilen()));

            // Reading back must yield exactly one component equal to the original plane.
            Assert.Equal(wp, NC_Parser.parseNCCode(datei).Komponentenliste.Single());
        }

        [Fact]
        public void MessoperationBekommtArbeitsebeneTasterUndRückstellung()
        {
            Projekt p = NeuesProjekt();
            p.AddOperationenAusNCCode(NC_Parser.parseNCCode(Testprogramm));
            Operation fräsen = p.AlleOperationen[0];
            var taster = new Taster_Userdefined { TasterName = "TS1", Tasterradius_in_mm = 2 };
            // Each measuring operation gets a MessWerkzeug for probe TS1, shares the milling work
            // plane and carries only its begin and end markers.
            Operation messen(string name) => new Operation
            {
                OperationsName = name,
                WerkzeugDerOP = new MessWerkzeug(taster, PPS.Heidenhain),
                WorkplaneDerOP = fräsen.WorkplaneDerOP,
                ListeOperationsDaten = { " ;OPERATION_BEGINN " + name, " ;OPERATION_END" }
            };
            // One measuring operation goes before the milling operation and one is appended at the
            // end.
            p.fügeOPvorEinerOPein(fräsen, messen("TCH PROBE 400"));
            p.AddLetzerNode(messen("TCH PROBE 420"));

            var komponenten = p.KomponentenlisteAktuellMitMessOperationen;
            // Expected order: a work plane before each of the first two tools but none before the
            // last, and a Rückstellung between the milling operation and the second probe tool.
            Assert.Equal(new[] { "WorkPlaneKomponente", "MessWerkzeug", "Operation", "WorkPlaneKomponente", "Werkzeug", "Operation", "Rückstellung", "MessWerkzeug", "Operation" },
                komponenten.Select(k => k.GetType().Name));

            string[] code = p.createCompleteNC_Code();
            Assert.Contains(" ;STARTTOOL TOOL CALL TS1 MESSTASTER", code);
            // D=4 is twice the 2 mm probe radius.
            Assert.Contains(" ;TS1 #Typ=MESSTASTER #D=4 #R=2 #OFFSH=0 #OFFSV=0 #NBTETH=1", code);
            Assert.Contains(" TOOL CALL \"TS1\" Z S0", code);
            // Index 6 in the list above is the Rückstellung.
            Assert.Equal(new[] { ";RESETPOSITION_BEGIN", " L Z+0 R0 FMAX M91" }, komponenten[6].AlleZeilen());
        }

        [Fact]
        public void ProgrammDerFalschenSteuerungOderMitSchwenkebeneWirdAbgewiesen()
        {
            string datei = Path.Combine(Path.GetTempPath(), "LandeVanTest.h");
            string[] zeilen = File.ReadAllLines(Testprogramm);

            // Changing only the controller tag makes the parsed program a Sinumerik one, which
            // AddOperationenAusNCCode rejects with a message naming that controller.
            File.WriteAllLines(datei, zeilen.Select(z => z.Replace("STEUERUNG=Heidenhain", "STEUERUNG=Sinumerik")));
            var ex = Assert.Throws<Exception>(() => NeuesProjekt().AddOperationenAusNCCode(NC_Parser.parseNCCode(datei)));
            Assert.Contains("Steuerung aus NC Code: Sinumerik", ex.Message);

            // The new Y and Z vectors tilt the plane 90° about X, which a project that is not
            // multi-axis capable refuses.
            File.WriteAllLines(datei, zeilen.Select(z => z.Replace("#YCY:1 #YCZ:0 #ZCX:0 #ZCY:0 #ZCZ:1", "#YCY:0 #YCZ:1 #ZCX:0 #ZCY:-1 #ZCZ:0")));
            ex = Assert.Throws<Exception>(() => NeuesProjekt().AddOperationenAusNCCode(NC_Parser.parseNCCode(datei)));
            Assert.Contains("nicht Multi-Achsenfähig", ex.Message);
        }

        [Fact]
        public void NeuNummerierenMitUndOhneNPrefix()
        {
            // Start 1, step 2: the unnumbered Q339 continuation line is left as it is and does not
            // use up a number, giving 1, 3, 5.
            Assert.Equal(new[]
            {
                "1 ;OPERATION_BEGINN CYCL DEF 247 BEZUGSPUNKT SETZEN",
                "3 CYCL DEF 247 BEZUGSPUNKT SETZEN ~",
                " Q339=336        ;BEZUGSPUNKT-NUMMER",
                "5 ;OPERATION_END"
            }, ReNumber.reNumber(HeidenHainZyklen.CyclDef247("336"), 1, 2));

            // With prefix N, each existing number after N is replaced and a bare N gets one; start
            // 10, step 10 gives 10, 20, 30.
            Assert.Equal(new[] { "N10 G54", "N20 G0 X1", "N30 M30" },
                ReNumber.reNumber(new[] { "N G54", "N5 G0 X1", "N7 M30" }, 10, 10, "N"));
        }
    }
}
