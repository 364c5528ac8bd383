/*
 * Loads and saves the settings of globalConfigAuswertung as the XML file ConfigAuswertung.xml in
 * the vCheckConfigs folder. readConfig falls back to writeConfig when the file is missing or
 * cannot be read. After a read, the file therefore exists unless writing also failed.
 */
namespace DatenModell
{
    public static class ConfigReaderWriterAuswertung
    {
        static string startupDir = GlobalConfiguration.ConfigPfade.configsDirectoryPath + @"\vCheckConfigs";
        static private string filename = "ConfigAuswertung.xml";

        /// <summary>
        /// Static initializers run in text order, so startupDir must stay above this line. If it
        /// did not, it would still be null here and the path would shrink to a bare
        /// \ConfigAuswertung.xml.
        /// </summary>
        static string fullNameToConfig = startupDir + "\\" + filename;

        public static void readConfig()
        {
            if (System.IO.File.Exists(fullNameToConfig))
            {
                try
                {
                    ZENLELIN.Utility.SerializeStatic.Deserialize(typeof(DatenModell.globalConfigAuswertung), fullNameToConfig);
                }
                catch (System.Exception)
                {
                    // Any deserialization error ends up here, and the file is then replaced with
                    // the values the type currently holds.
                    System.Windows.Forms.MessageBox.Show("ConfigAuswertung ist beschädigt. Standard wird neu erstellt", "Fehlerbericht");
                    writeConfig();
                }
            }
            else
            {
                writeConfig();
            }
        }

        public static void writeConfig()
        {
            try
            {
                if (!System.IO.Directory.Exists(startupDir))
                    System.IO.Directory.CreateDirectory(startupDir);
                ZENLELIN.Utility.SerializeStatic.Serialize(typeof(DatenModell.globalConfigAuswertung), fullNameToConfig);
            }
            catch (System.Exception userException)
            {
                // Write errors are only shown to the user and not rethrown, so the caller
                // continues normally.
                System.Windows.Forms.MessageBox.Show("ConfigAuswertung konnte nicht geschrieben werden: \n" + userException.Message, "Fehlerbericht");
            }
        }
    }
}
