using System;
using System.IO;
using DatenModell.Utility;
using ToleranzManager;
using VISICAD;
using Xunit;

namespace DatenModell.Tests
{
    public class MessProjektTests
    {
        /// <summary>
        /// Zwei Punkte: auf der Deckfläche in WP1 und auf der Seitenfläche x = 100 mm in einer unbenannten, geschwenkten Ebene
        /// </summary>
        private static MessProjekt ProjektMitZweiPunkten()
        {
            VISIBody body = Szene.Werkstück();
            var projekt = new MessProjekt { Elektrodenbody = body };
            projekt.addMesspunkt(Szene.Messpunkt(body, 6, Szene.Punkt(0.04, 0.05, 0.03), Szene.Taster("T1", 1.5)));
            VISIWorkPlane geschwenkt = Szene.Arbeitsebene(Szene.Punkt(0.1, 0, 0), Szene.Punkt(0.1, 1, 0), Szene.Punkt(0.1, 0, 1));
            MesspunktVisi seite = Szene.Messpunkt(body, 2, Szene.Punkt(0.1, 0.04, 0.015), Szene.Taster("T2", 3), geschwenkt);
            seite.MyTolerance = new Toleranzfeld { ToleranzPrefix = "eng", ToleranzMin = -0.005, ToleranzMax = 0.005 };
            projekt.addMesspunkt(seite);
            return projekt;
        }

        [Fact]
        public void Projekt_als_nmp_gespeichert_und_für_die_PPs_geladen()
        {
            MessProjekt projekt = ProjektMitZweiPunkten();
            string datei = Path.Combine(Szene.Ordner, "Projekt.nmp");

            MessProjektSerialisierer.Serialize(projekt, Path.Combine(Szene.Ordner, "Projekt.txt"));
            Assert.True(MessProjektSerialisierer.CanDeserialize_MessprojektFromNmp(datei));
            MessProjekt geladen = MessProjektSerialisierer.Deserialize_Minimum_ForPPs(datei);

            Assert.Equal(2, geladen.AnzahlMesspunkte);
            for (int i = 0; i < 2; i++)
            {
                Messpunkt vorher = projekt.MesspunktListe[i], nachher = geladen.MesspunktListe[i];
                Assert.Equal(
                    new object[] { vorher.X_FlächenPunktRelInMillimeter, vorher.Y_FlächenPunktRelInMillimeter, vorher.Z_FlächenPunktRelInMillimeter,
                        vorher.X_NormVector_Rel, vorher.Y_NormVector_Rel, vorher.Z_NormVector_Rel, vorher.Anfahrlaenge_mm, vorher.SicherheitsEbene,
                        vorher.CurrentTaster.TasterName, vorher.CurrentTaster.Tasterradius_in_mm, vorher.MyTolerance.ToleranzPrefix, vorher.MyTolerance.ToleranzMin },
                    new object[] { nachher.X_FlächenPunktRelInMillimeter, nachher.Y_FlächenPunktRelInMillimeter, nachher.Z_FlächenPunktRelInMillimeter,
                        nachher.X_NormVector_Rel, nachher.Y_NormVector_Rel, nachher.Z_NormVector_Rel, nachher.Anfahrlaenge_mm, nachher.SicherheitsEbene,
                        nachher.CurrentTaster.TasterName, nachher.CurrentTaster.Tasterradius_in_mm, nachher.MyTolerance.ToleranzPrefix, nachher.MyTolerance.ToleranzMin });
            }
            // Seitenpunkt in der geschwenkten Ebene: (0, 40, 15) mm vom Ursprung, Normale = Z der Ebene
            Assert.Equal(new[] { 40.0, 15.0, 0.0, 1.0 }, new[] { geladen.MesspunktListe[1].X_FlächenPunktRelInMillimeter,
                geladen.MesspunktListe[1].Y_FlächenPunktRelInMillimeter, geladen.MesspunktListe[1].Z_FlächenPunktRelInMillimeter, geladen.MesspunktListe[1].Z_NormVector_Rel });
            Assert.Equal(projekt.MesspunktListe[0].Werkstueck.Zmax, geladen.MesspunktListe[1].Werkstueck.Zmax);
        }

        [Fact]
        public void Fehlt_die_benannte_Arbeitsebene_in_der_Datei_wird_sie_aus_dem_Projekt_neu_erzeugt()
        {
            MessProjekt projekt = ProjektMitZweiPunkten();
            MessProjektSerialisierer.Serialize(projekt, Path.Combine(Szene.Ordner, "Projekt.txt"));
            VisiHost.Reset();

            Messpunkt vorher = projekt.MesspunktListe[0];
            Messpunkt nachher = MessProjektSerialisierer.Deserialize_Minimum_ForPPs(Path.Combine(Szene.Ordner, "Projekt.nmp")).MesspunktListe[0];
            Assert.Equal(new[] { vorher.X_FlächenPunktRelInMillimeter, vorher.Y_FlächenPunktRelInMillimeter, vorher.Z_FlächenPunktRelInMillimeter },
                new[] { nachher.X_FlächenPunktRelInMillimeter, nachher.Y_FlächenPunktRelInMillimeter, nachher.Z_FlächenPunktRelInMillimeter });
        }

        [Fact]
        public void Projekt_ohne_Messpunkte_wird_nicht_gespeichert()
        {
            Szene.Werkstück();
            Assert.Throws<ArgumentException>(() => MessProjektSerialisierer.Serialize(new MessProjekt(), Path.Combine(Szene.Ordner, "leer.nmp")));
        }

        [Fact]
        public void Untermaß_verschiebt_die_Flächenpunkte_gegen_die_Normale()
        {
            MessProjekt nullmaß = ProjektMitZweiPunkten();
            nullmaß.Nullpunktname = "G54";

            MessProjekt untermaß = UntermassCalculator_MessProjekt.passeUntermassAn(nullmaß, 0.0002);

            Assert.Equal(0.0002, untermaß.Berechnetes_Untermaß);
            Assert.Equal("G54", untermaß.Nullpunktname);
            Assert.Equal(-0.2, untermaß.MesspunktListe[0].Z_FlächenPunktRelInMillimeter, 9);
            Assert.Equal(-0.2, untermaß.MesspunktListe[1].Z_FlächenPunktRelInMillimeter, 9);
            Assert.Equal(40.0, untermaß.MesspunktListe[1].X_FlächenPunktRelInMillimeter);
            Assert.Equal("eng", untermaß.MesspunktListe[1].MyTolerance.ToleranzPrefix);
            Assert.Equal(0.0, nullmaß.MesspunktListe[0].Z_FlächenPunktRelInMillimeter);
        }
    }
}
