/*
 * Loads and saves the static configuration classes as XML files, one file per type, with the file
 * name taken from configXmlFileNameDict. readConfig and writeConfig each start with setFileName,
 * which looks up the name, builds the path under ConfigPfade.configsDirectoryPath and creates the
 * folder. Both then hand the type and that path to SerializeStatic. The path lives in shared
 * static fields that every call overwrites. Serialization errors are caught and shown in a
 * MessageBox, except when rewriting a file that was just read successfully, where they are
 * ignored.
 */
using System;
using System.Collections.Generic;
using System.IO;
using ZENLELIN.Utility;
using System.Windows.Forms; 
using System.Xml.Serialization;
using GlobalConfiguration;
/*
  In dieser Klasse steht die Deserialzation und die Serialisation von den globalen Configurationen.
 * 
 * */

namespace DatenModell
{
    public static class ConfigReaderWriterVCheck
    {
        /// <summary>
        /// Set by setFileName at the start of each read or write and used right after by the same
        /// call; nothing else resets them.
        /// </summary>
        private static String filename;
        private static String fullNameToConfig; 
        /// <summary>
        /// Starts with a backslash because it is appended directly to
        /// ConfigPfade.configsDirectoryPath with no separator added.
        /// </summary>
        private static String folderToSave = @"\vCheckConfigs";
        /// <summary>
        /// Queertabelle, welche welches xml-Config-File welchem Typ zuordnen 
        /// </summary>
        public static Dictionary<Type, String> configXmlFileNameDict = new Dictionary<Type, String>
        {
            {typeof (globalConfigSystem), "ConfigSystem.xml"},
            {typeof (globalConfigAndronic), "ConfigAndronic.xml"},
            {typeof (globalConfigAuswertung), "ConfigAuswertung.xml"},
            {typeof (globalConfigHeidenhain), "ConfigHeidenhain.xml"},

            {typeof (globalConfigHexagon), "ConfigHexagon.xml"},
            {typeof (globalConfigMitutoyo), "ConfigMitutoyo.xml"},
            {typeof (globalConfigPreset), "ConfigPreset.xml"},
            {typeof (globalConfigRoeders), "ConfigRoeders.xml"},
            {typeof (globalConfigWenzel), "ConfigWenzel.xml"},
            {typeof (globalConfigZimmer_Welrelin), "ConfigZimmer_Welrelin.xml"},

            {typeof (globalConfigZK_Preset), "ConfigZimmer_Welrelin_Preset.xml"},
            {typeof (globalConfigSinumeric), "ConfigSinumeric.xml"}
        }; 

        /// <summary>
        /// For a type that is not in configXmlFileNameDict, setFileName throws KeyNotFoundException
        /// before any try block, so the exception reaches the caller.
        /// </summary>
        public static void readConfig(Type globalConfigProbeType)
        {
            setFileName(globalConfigProbeType); 
            //wenn Datei vorhanden, öffne sie
            if (File.Exists(fullNameToConfig))
            {
                try
                {
                    SerializeStatic.Deserialize(globalConfigProbeType, fullNameToConfig);
                    //update Config-File, falls neue Felder in der Konfiguration dazu gekommen sind
                    try
                    {
                        // A failure here is swallowed so that a file that was read successfully is
                        // not reported as damaged by the outer catch.
                        SerializeStatic.Serialize(globalConfigProbeType, fullNameToConfig);
                    }                     
                    catch{}
                }
                catch (Exception)
                {
                    // Reached when reading fails. writeConfig then overwrites the file with the
                    // current static values, so the unreadable file's contents are lost.
                    MessageBox.Show(configXmlFileNameDict[globalConfigProbeType] + " ist beschädigt. Standard wird neu erstellt", "Fehlerbericht");
                    //schreibe neues Standard-File an definierten Ordner
                    writeConfig(globalConfigProbeType);             
                }
            }
            //wenn Datei nicht vorhanden, erstelle auch diese. Verwende aktuelle Standard-Einstellungen
            else
            {
                writeConfig(globalConfigProbeType);                
            }

        }

        /// <summary>
        /// Writes the type's current static field values. Failures are only shown to the user and
        /// not rethrown, so callers cannot tell whether the file was written.
        /// </summary>
        public static void writeConfig(Type globalConfigProbeType)
        {
            setFileName(globalConfigProbeType);
            try
            {
                SerializeStatic.Serialize(globalConfigProbeType, fullNameToConfig);
            }
            catch (Exception ex)
            {
                MessageBox.Show(configXmlFileNameDict[globalConfigProbeType] + " konnte nicht geschrieben werden: \n" +  ex.Message, "Fehlerbericht");
            }
        }
        private static void setFileName(Type globalConfigProbeType)
        {
            filename = configXmlFileNameDict[globalConfigProbeType];
            String fullPath = ConfigPfade.configsDirectoryPath + folderToSave;
            // For example, with configsDirectoryPath X and globalConfigPreset this gives
            // X\vCheckConfigs\ConfigPreset.xml.
            fullNameToConfig = fullPath + "\\" + filename;
            //create Directory if not existing
            if (!Directory.Exists(fullPath))
            {
                // Runs on reads as well, so the folder exists before readConfig falls back to
                // writeConfig for a missing file.
                Directory.CreateDirectory(fullPath);
            }
        }
    }
}
