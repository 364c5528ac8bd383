using System.IO;
using edmLink_Configuration;
using GlobalConfiguration;
using Xunit;

namespace Base.Tests
{
    public class ConfigTests
    {
        [Fact]
        public void PfadeWerdenAusDerDateiGelesen()
        {
            Directory.CreateDirectory(ConfigPfade.configsDirectoryPath);
            File.WriteAllText(Path.Combine(ConfigPfade.configsDirectoryPath, "ConfigPfade.xml"),
                "<?xml version=\"1.0\"?>\n<ConfigPfade>\n  <OrdnerZurÜberwachung>/tmp/ueberwacht</OrdnerZurÜberwachung>\n  <aktuellerAnwender>LANROVIA</aktuellerAnwender>\n</ConfigPfade>");
            ConfigReaderWriterPfade.readConfig();
            Assert.Equal("/tmp/ueberwacht", ConfigPfade.OrdnerZurÜberwachung);
            Assert.Equal(User.LANROVIA, ConfigPfade.aktuellerAnwender);
        }

        [Fact]
        public void EdmLinkEinstellungenWerdenGeschriebenUndGelesen()
        {
            string datei = Path.Combine(ConfigPfade.configsDirectoryPath, "edmLinkConfigs", "ConfigOps.xml");
            if (File.Exists(datei)) File.Delete(datei);
            ConfigReaderWirterEdmLink.readConfig(typeof(globalConfigOps));
            string text = File.ReadAllText(datei);
            Assert.Contains("<NamenZusatzFuerEle_Schruppen>-R-</NamenZusatzFuerEle_Schruppen>", text);

            File.WriteAllText(datei, text.Replace("<ZaehlerFuerElektrode>0<", "<ZaehlerFuerElektrode>7<").Replace(">-R-<", ">-S-<"));
            ConfigReaderWirterEdmLink.readConfig(typeof(globalConfigOps));
            Assert.Equal(7, globalConfigOps.ZaehlerFuerElektrode);
            Assert.Equal("-S-", globalConfigOps.NamenZusatzFuerEle_Schruppen);
        }
    }
}
