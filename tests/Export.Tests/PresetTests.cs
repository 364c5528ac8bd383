using System;
using System.Collections.Generic;
using System.Linq;
using DatenModell;
using MessenPP.Hexagon;
using PresetMessen;
using ToleranzManager;
using ToolManager;
using VISICAD;
using Xunit;

namespace Export.Tests
{
    /// <summary>
    /// Preset-Messpunkte (023) am Schaft einer Elektrode im VISI-Stand-in: der Anwender wählt die Oberseite des Schafts
    /// </summary>
    public class PresetTests
    {
        private static MessProjekt erzeuge(VISIBody schaft, int oberseite)
        {
            VisiHost.Picks.Enqueue(new VisiHost.PickAnswer { Face = (VISIFace)schaft.Faces.Item(oberseite) });
            var projekt = new MessProjekt() { Elektrodenbody = schaft, CurrentTaster = new Taster_Userdefined() { TasterName = "T3MM", Tasterradius_in_mm = 1.5 } };
            new PresetMesspunktCreator(projekt).erzeugeMesspunkte_PresetWerkstück(2, 10, new Toleranzfeld { ToleranzMin = -0.01, ToleranzMax = 0.01 });
            return projekt;
        }

        private static double[] lage(Messpunkt mp)
        {
            return new[] { mp.X_FlächenPunktRelInMillimeter, mp.Y_FlächenPunktRelInMillimeter, mp.Z_FlächenPunktRelInMillimeter,
                mp.X_NormVector_Rel, mp.Y_NormVector_Rel, mp.Z_NormVector_Rel }.Select(w => Math.Round(w, 4) + 0).ToArray();
        }

        private static void prüfe(double[][] erwartet, List<Messpunkt> punkte)
        {
            Assert.Equal(erwartet.Select(e => string.Join(" ", e)), punkte.Select(mp => string.Join(" ", lage(mp))));
            Assert.All(punkte, mp => Assert.Equal(new[] { 3.5, 10, 0.01 }, new[] { mp.Anfahrlaenge_mm, mp.SicherheitsEbene, mp.MyTolerance.ToleranzMax }));
        }

        // Schaft 30 x 20 x 40 mm um die Z-Achse: drei Punkte auf der Oberseite (1.5 mm = Tasterradius vom Rand),
        // je drei auf den vier Seiten in halber Höhe (1 mm von den Kanten), entgegen dem Uhrzeigersinn ab links unten
        [Fact]
        public void Rechteckiger_Schaft()
        {
            VisiHost.Reset();
            VISIBody schaft = VisiHost.AddBox(SpeichernTests.Punkt(-0.015, -0.01, 0), SpeichernTests.Punkt(0.015, 0.01, 0.04));

            MessProjekt projekt = erzeuge(schaft, 6);

            prüfe(new[] {
                new double[] { 13.5, -8.5, 40, 0, 0, 1 }, new double[] { 13.5, 8.5, 40, 0, 0, 1 }, new double[] { -13.5, 8.5, 40, 0, 0, 1 },
                new double[] { -14, -10, 20, 0, -1, 0 }, new double[] { 0, -10, 20, 0, -1, 0 }, new double[] { 14, -10, 20, 0, -1, 0 },
                new double[] { 15, -9, 20, 1, 0, 0 }, new double[] { 15, 0, 20, 1, 0, 0 }, new double[] { 15, 9, 20, 1, 0, 0 },
                new double[] { 14, 10, 20, 0, 1, 0 }, new double[] { 0, 10, 20, 0, 1, 0 }, new double[] { -14, 10, 20, 0, 1, 0 },
                new double[] { -15, 9, 20, -1, 0, 0 }, new double[] { -15, 0, 20, -1, 0, 0 }, new double[] { -15, -9, 20, -1, 0, 0 } }, projekt.MesspunktListe);
            Assert.Equal(new[] { 30.0, 20.0 }, new[] { HexagonDaten.Rectangle_X_mm, HexagonDaten.Rectangle_Y_mm }.Select(w => Math.Round(w, 6)));
        }

        // Zylinder r = 10 mm, 40 mm hoch: drei Punkte auf der Oberseite (auf r - Tasterradius unter 45°), die Punkte am Umfang in halber Höhe.
        // Vier Umfangspunkte, weil der Stand-in Kollisionen nur über umschließende Quader findet.
        [Fact]
        public void Runder_Schaft()
        {
            VisiHost.Reset();
            var fabrik = new VISISolidFactory();
            var x = new VISIVector();
            x.Put(1, 0, 0);
            var z = new VISIVector();
            z.Put(0, 0, 1);
            fabrik.CreateCylinder(0.01, 0.04, SpeichernTests.Punkt(0, 0, 0), x, z);
            int anzahl = globalConfigPreset.noMP_cylindricFace;
            globalConfigPreset.noMP_cylindricFace = 4;
            try
            {
                MessProjekt projekt = erzeuge(fabrik.Result, 2);

                double d = Math.Round(8.5 * Math.Sin(Math.PI / 4), 4);
                prüfe(new[] {
                    new double[] { d, -d, 40, 0, 0, 1 }, new double[] { d, d, 40, 0, 0, 1 }, new double[] { -d, d, 40, 0, 0, 1 },
                    new double[] { 10, 0, 20, 1, 0, 0 }, new double[] { 0, 10, 20, 0, 1, 0 }, new double[] { -10, 0, 20, -1, 0, 0 }, new double[] { 0, -10, 20, 0, -1, 0 } }, projekt.MesspunktListe);
            }
            finally
            {
                globalConfigPreset.noMP_cylindricFace = anzahl;
            }
        }
    }
}
