/*
 * Loads the static ConfigPfade fields from ConfigPfade.xml in the Einstellungen folder beside the
 * assembly, and saves them there. readConfig reads the file into those fields and then writes it
 * back. If the file is missing or cannot be read, writeConfig stores the current field values
 * instead.
 */
using System;
using ZENLELIN.Utility;
using System.IO;
using System.Windows.Forms;


namespace GlobalConfiguration
{
    public static class ConfigReaderWriterPfade
    {
        public static void readConfig()
        {
            if (File.Exists(fullNameToConfig))
            {
                try
                {
                    SerializeStatic.Deserialize(typeof(ConfigPfade), fullNameToConfig);
                    try
                    {
                        // Writes the loaded values back; any failure here is ignored and the load
                        // still counts.
                        SerializeStatic.Serialize(typeof(ConfigPfade), fullNameToConfig);
                    }
                    catch
                    {
                    }
                }
                catch (Exception)
                {
                    // After a failed read, the current ConfigPfade values are written over the
                    // file.
                    MessageBox.Show(@"ConfigPfade ist beschädigt. Standard wird neu erstellt", "Fehlerbericht");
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
                // testen ob der Ordner Einstellungen existiert
                if (!Directory.Exists(ConfigPfade.configsDirectoryPath))
                {
                    Directory.CreateDirectory(ConfigPfade.configsDirectoryPath);
                }
                SerializeStatic.Serialize(typeof(ConfigPfade), fullNameToConfig);
            }
            catch (Exception ex)
            {
                MessageBox.Show("ConfigPfade konnte nicht geschrieben werden: \n" + ex.Message, "Fehlerbericht");
            }
        }

        private static string filename = "ConfigPfade.xml";
        /// <summary>
        /// Computed once when the type initializes, so later changes to configsDirectoryPath do not
        /// move the file.
        /// </summary>
        private static string fullNameToConfig = ConfigPfade.configsDirectoryPath + @"\" + filename;
    }
}
