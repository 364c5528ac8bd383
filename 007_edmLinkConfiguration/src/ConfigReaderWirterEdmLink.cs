/*
 * Loads and saves the static configuration classes as XML files in an edmLinkConfigs subfolder of
 * the configuration directory, one file per class. readConfig first calls setFileName, which fills
 * the shared static path fields and creates the folder; it then reads the existing file and writes
 * it back, or writes a new file when none exists or reading throws. writeConfig uses that stored
 * path, so it must run after setFileName for the same type.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Windows.Forms;
using GlobalConfiguration;
using ZENLELIN.Utility;

namespace edmLink_Configuration
{
    /// <summary>
    /// Functionen zum Laden uns speichern der EDM-Link Konfigurationsdaten
    /// </summary>
    public class ConfigReaderWirterEdmLink
    {
        private static string filename;
        private static string folderToSave = "\\edmLinkConfigs";
        private static string fullNameToConfig;

        /// <summary>
        /// Maps each configuration class to its file name; passing any other type makes the lookup
        /// in setFileName throw KeyNotFoundException before any file is touched.
        /// </summary>
        public static Dictionary<Type, string> edmConfigXmlFileNameDict = new Dictionary<Type, string>()
        {
            {typeof(globalConfigSystem), "ConfigSystem.xml"},
            {typeof(globalConfigExeron), "ConfigExeron.xml"},
            {typeof(globalConfigHmi), "ConfigHmi.xml"},
            {typeof(globalConfigOps), "ConfigOps.xml"},
            {typeof(globalConfigVision), "ConfigVision.xml"},
            {typeof(globalConfigVisionOs2), "ConfigVisionOs2.xml"},
            {typeof(globalConfigZKGenius), "ConfigZKGenius.xml"},
            {typeof(ConfigReport), "ConfigReport.xml"}
        };

        public static void readConfig(Type globalConfigEdmLink)
        {
            setFileName(globalConfigEdmLink);

            if (File.Exists(fullNameToConfig))
            {
                try
                {
                    // If this read throws, the catch below reports the file as damaged and
                    // overwrites it with the current in-memory values.
                    SerializeStatic.Deserialize(globalConfigEdmLink, fullNameToConfig);
                    try
                    {
                        // Writes the file straight back after a successful read; a failure here is
                        // swallowed so that it is not mistaken for a damaged file.
                        SerializeStatic.Serialize(globalConfigEdmLink, fullNameToConfig);
                    }
                    catch
                    {
                    }
                }
                catch (Exception)
                {
                    MessageBox.Show(edmConfigXmlFileNameDict[globalConfigEdmLink] + " ist beschädigt. Standard wird neu erstellt", "Fehlerbericht");
                    writeConfig(globalConfigEdmLink);
                }
            }
            else
            {
                writeConfig(globalConfigEdmLink);
            }
        }

        /// <summary>
        /// Reports write errors in a message box instead of throwing, so startup continues without
        /// a saved file.
        /// </summary>
        private static void writeConfig(Type globalConfigEdmLink)
        {
            try
            {
                SerializeStatic.Serialize(globalConfigEdmLink, fullNameToConfig);
            }
            catch (Exception e)
            {
                MessageBox.Show(edmConfigXmlFileNameDict[globalConfigEdmLink] + " konnte nicht geschrieben werden: \n" + e.Message, "Fehlerbericht");
            }
        }

        private static void setFileName(Type globalConfigProbeType)
        {
            filename = edmConfigXmlFileNameDict[globalConfigProbeType];
            var pathToConfig = ConfigPfade.configsDirectoryPath + folderToSave;
            // Example: for a base directory D and globalConfigHmi this gives
            // D\edmLinkConfigs\ConfigHmi.xml.
            fullNameToConfig = pathToConfig + @"\" + filename;

            if (!Directory.Exists(pathToConfig))
            {
                Directory.CreateDirectory(pathToConfig);
            }
        }
    }
}
