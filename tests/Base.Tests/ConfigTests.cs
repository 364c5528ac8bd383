/*
 * Round-trip tests for settings kept as XML files. SerializeStatic writes the public static fields
 * of a class to a file and reads them back. ConfigReaderWriterPfade fills ConfigPfade from a file
 * the test writes by hand. ConfigReaderWirterEdmLink is expected to write globalConfigOps with its
 * defaults when the file is missing and to take edited values when it reads again. The tests
 * change static fields and files shared on disk, so each sets its own values before it reads.
 */
using System.Collections.Generic;
using System.IO;
using edmLink_Configuration;
using GlobalConfiguration;
using Xunit;

namespace Base.Tests
{
    /// <summary>
    /// The dictionary, the list and the int after them give the serializer one field of each of
    /// these kinds to write and read back.
    /// </summary>
    public static class EinstellungenMitTabelle
    {
        public static Dictionary<string, int> Zaehler = new Dictionary<string, int>();
        public static List<string> Namen = new List<string>();
        public static int Danach;
    }

    public class ConfigTests
    {
        [Fact]
        public void StatischeKlasseMitDictionaryWirdGeschriebenUndGelesen()
        {
            string datei = Path.Combine(Path.GetTempPath(), "EinstellungenMitTabelle.xml");
            EinstellungenMitTabelle.Zaehler = new Dictionary<string, int> { { "a", 1 }, { "b", 2 } };
            EinstellungenMitTabelle.Namen = new List<string> { "x" };
            EinstellungenMitTabelle.Danach = 5;
            ZENLELIN.Utility.SerializeStatic.Serialize(typeof(EinstellungenMitTabelle), datei);
            // The fields are reset to empty values, so the asserts can only pass if Deserialize
            // restored them from the file.
            EinstellungenMitTabelle.Zaehler = new Dictionary<string, int>();
            EinstellungenMitTabelle.Namen = new List<string>();
            EinstellungenMitTabelle.Danach = 0;
            ZENLELIN.Utility.SerializeStatic.Deserialize(typeof(EinstellungenMitTabelle), datei);
            Assert.Equal(new Dictionary<string, int> { { "a", 1 }, { "b", 2 } }, EinstellungenMitTabelle.Zaehler);
            Assert.Equal(new[] { "x" }, EinstellungenMitTabelle.Namen);
            Assert.Equal(5, EinstellungenMitTabelle.Danach);
        }

        [Fact]
        public void PfadeWerdenAusDerDateiGelesen()
        {
            Directory.CreateDirectory(ConfigPfade.configsDirectoryPath);
            // The file sets only two settings; the asserts check that the folder text is taken as
            // written and that the user element becomes User.LANROVIA.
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
            // Deleting the file first makes readConfig run without one; the next line expects it
            // to have written the file with the default suffix -R-.
            if (File.Exists(datei)) File.Delete(datei);
            ConfigReaderWirterEdmLink.readConfig(typeof(globalConfigOps));
            string text = File.ReadAllText(datei);
            Assert.Contains("<NamenZusatzFuerEle_Schruppen>-R-</NamenZusatzFuerEle_Schruppen>", text);

            // The test edits the written XML and reads it again, to check that values on disk win
            // over the defaults: the counter goes from 0 to 7 and the suffix from -R- to -S-.
            File.WriteAllText(datei, text.Replace("<ZaehlerFuerElektrode>0<", "<ZaehlerFuerElektrode>7<").Replace(">-R-<", ">-S-<"));
            ConfigReaderWirterEdmLink.readConfig(typeof(globalConfigOps));
            Assert.Equal(7, globalConfigOps.ZaehlerFuerElektrode);
            Assert.Equal("-S-", globalConfigOps.NamenZusatzFuerEle_Schruppen);
        }
    }
}
