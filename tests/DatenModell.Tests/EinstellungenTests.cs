using System.IO;
using System.Linq;
using System.Xml.Serialization;
using ToleranzManager;
using ToolManager;
using Xunit;

namespace DatenModell.Tests
{
    public class EinstellungenTests
    {
        [Fact]
        public void Formateinstellungen_geschrieben_und_zurückgelesen()
        {
            string ordner = Szene.Ordner;
            string[] tips = globalConfigHexagon.ListeTasterTip;
            globalConfigHexagon.DateiendungMessen = ".dmi";
            globalConfigHexagon.ListeTasterTip = new[] { "A1", "B2" };
            ConfigReaderWriterVCheck.writeConfig(typeof(globalConfigHexagon));
            globalConfigHexagon.DateiendungMessen = ".ini";
            globalConfigHexagon.ListeTasterTip = tips;

            ConfigReaderWriterVCheck.readConfig(typeof(globalConfigHexagon));

            Assert.True(File.Exists(Path.Combine(ordner, "vCheckConfigs", "ConfigHexagon.xml")));
            Assert.Equal(".dmi", globalConfigHexagon.DateiendungMessen);
            Assert.Equal(new[] { "A1", "B2" }, globalConfigHexagon.ListeTasterTip);
            globalConfigHexagon.DateiendungMessen = ".ini";
            globalConfigHexagon.ListeTasterTip = tips;
        }

        [Fact]
        public void Toleranzenliste_geladen_ergänzt_und_gespeichert()
        {
            string datei = Path.Combine(Szene.Ordner, "vCheckConfigs", "ToleranzenListe.xml");
            Directory.CreateDirectory(Path.GetDirectoryName(datei));
            var serializer = new XmlSerializer(typeof(ToleranzenListe));
            var gespeichert = new ToleranzenListe();
            gespeichert.AddToleranz(new Toleranzfeld { ToleranzPrefix = "grob", ToleranzMin = -0.1, ToleranzMax = 0.1 });
            using (var writer = new StreamWriter(datei))
            {
                serializer.Serialize(writer, gespeichert);
            }

            ToleranzenListe liste = ToleranzenListe.LoadAndGet;
            liste.AddToleranz(new Toleranzfeld { ToleranzPrefix = "fein", ToleranzMin = 0.002, ToleranzMax = 0.001 });
            liste.speichereToleranzenInXml();

            Assert.True(liste.Toleranzen.Last().MaxMin_Ungültig);
            using (var reader = new StreamReader(datei))
            {
                var gelesen = (ToleranzenListe)serializer.Deserialize(reader);
                Assert.Equal(new[] { "grob -0.1 0.1", "fein 0.002 0.001" }, gelesen.Toleranzen.Select(t => t.ToleranzPrefix + " " + t.ToleranzMin + " " + t.ToleranzMax));
            }
        }

        [Fact]
        public void Ohne_Taster_gilt_der_Standardtaster_und_das_neue_Magazin_hält_ihn()
        {
            string ordner = Szene.Ordner;
            var projekt = new MessProjekt();
            ITaster standard = projekt.CurrentTaster;
            standard.TasterName = "geändert";

            Assert.IsType<Taster_Userdefined>(projekt.CurrentTaster);
            Assert.Equal("Standard", projekt.CurrentTaster.TasterName);
            ITaster imMagazin = TasterMagazin.LoadAndGet.TasterListe.Single();
            Assert.Equal("Standard", imMagazin.TasterName);
            Assert.Contains("Standard", File.ReadAllText(Path.Combine(ordner, "TasterMagazin.xml")));
        }
    }
}
