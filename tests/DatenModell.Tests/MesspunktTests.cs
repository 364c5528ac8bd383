using DatenModell.Utility;
using ToolManager;
using VISICAD;
using Xunit;
using ZENLELIN.Utility.Datenmodell_VISI;

namespace DatenModell.Tests
{
    public class MesspunktTests
    {
        [Fact]
        public void Messpunkt_auf_Deckfläche_mit_Taster_und_Anfahrweg()
        {
            VISIBody body = Szene.Werkstück();
            MesspunktVisi mp = Szene.Messpunkt(body, 6, Szene.Punkt(0.04, 0.05, 0.03), Szene.Taster("T1", 1.5));
            TasterFactory.erzeugeTaster(mp);
            TasterFactory.erzeugeTasterGeo(mp);

            // in WP1 (Ursprung 10/20/30 mm, X = absolut Y, Y = absolut -X): (40, 50, 30) - Ursprung = (30, 30, 0)
            Assert.Equal(new[] { 30.0, -30.0, 0.0 }, new[] { mp.X_FlächenPunktRelInMillimeter, mp.Y_FlächenPunktRelInMillimeter, mp.Z_FlächenPunktRelInMillimeter });
            Assert.Equal(new[] { 0.0, 0.0, 1.0 }, new[] { mp.X_NormVector_Rel, mp.Y_NormVector_Rel, mp.Z_NormVector_Rel });
            Assert.Equal(new[] { 30.0, -30.0, 1.5 }, new[] { mp.X_TasterZentrumRelinMillimeter, mp.Y_TasterZentrumRelinMillimeter, mp.Z_TasterZentrumRelinMillimeter });
            // Anfahren 5 mm über der Kugel, Eilgang 10 mm über dem Werkstück (Zmax = 0 in WP1)
            Assert.Equal(0.0365, mp.EckpunktAnfahren.Z, 9);
            Assert.Equal(0.04, mp.StartpunktEilgang.Z, 9);
            Assert.Equal(0.04, mp.StartpunktEilgang.X, 9);
            Assert.True(VisiMessPSimulation.prüfeTasterAufKeineKollision(body, mp));

            Assert.Single(mp.TasterBodyList);
            mp.deleteTaster();
            MyVisiObjects.MySolidFactory.ReadAllSolids();
            Assert.Equal(1, MyVisiObjects.MySolidFactory.ResultList.Count);
            mp.deleteTaster();
        }

        [Fact]
        public void Anfahrpunkt_ohne_gezeichnete_Geometrie_und_Tasterpunkt_als_Kopie()
        {
            VISIBody body = Szene.Werkstück();
            MesspunktVisi mp = Szene.Messpunkt(body, 2, Szene.Punkt(0.1, 0.04, 0.015), Szene.Taster("T2", 2));

            VISIPoint kugel = mp.Tasterpunkt;
            kugel.X += 1;
            Assert.Equal(0.102, mp.Tasterpunkt.X, 9);
            Assert.Equal(0.107, mp.EckpunktAnfahren.X, 9);
        }

        [Fact]
        public void CAD_Taster_besteht_aus_den_eingefügten_Körpern_seiner_Datei()
        {
            VISIBody body = Szene.Werkstück();
            string wkf = System.IO.Path.Combine(System.IO.Path.GetTempPath(), "Taster_CAD_Test.wkf");
            System.IO.File.WriteAllText(wkf, "");
            VisiHost.WkfModels[wkf] = new System.Collections.Generic.List<VISIBody>
            {
                VisiHost.AddBox(Szene.Punkt(-0.001, -0.001, 0), Szene.Punkt(0.001, 0.001, 0.04)),
                VisiHost.AddBox(Szene.Punkt(-0.01, -0.01, 0.04), Szene.Punkt(0.01, 0.01, 0.05)),
            };
            var taster = new Taster_MitCAD { TasterName = "CAD", Tasterradius_in_mm = 1, FullNameToTasterWkf = wkf };
            MesspunktVisi mp = Szene.Messpunkt(body, 6, Szene.Punkt(0.04, 0.05, 0.03), taster);

            TasterFactory.erzeugeTaster(mp);

            Assert.Equal(2, mp.TasterBodyList.Count);
            Assert.DoesNotContain(body, mp.TasterBodyList);
            Assert.True(VisiMessPSimulation.prüfeTasterAufKeineKollision(body, mp));
        }
    
        // Eine 50 mm lange Linie wird in 4 Abschnitte geteilt: je ein eigener Punkt an den 3 inneren Teilungen
        [Fact]
        public void Linie_wird_in_Abschnitte_mit_eigenen_Punkten_geteilt()
        {
            var segment = new VISISegment();
            segment.P2.Put(0.05, 0, 0);
            var linie = new VISIElement { Type = 2, Data = segment };

            var punkte = new PunkteAufteilenAlgemein().punkteAufteilen(new System.Collections.Generic.List<VISIElement> { linie });

            Assert.Equal(new[] { 0.0125, 0.025, 0.0375 }, punkte.ConvertAll(p => System.Math.Round(p.X, 9)));
        }
}
}
