/*
 * Stores the tolerance list as XML and reads it back, at a path under the configured configs
 * directory. The extension method speichereToleranzenInXml saves only while
 * ToleranzenListe.speichern_NotAus is false. The serializer class also makes a backup copy of the
 * file and checks whether the file exists. Any I/O or XML error is rethrown as an Exception with a
 * German prefix, with the cause kept as the inner exception.
 */
using GlobalConfiguration;
using System;
using System.IO;
using System.Xml.Serialization;

namespace ToleranzManager
{

    public static class ToleranzenVerwaltung
    {
        public static void speichereToleranzenInXml(this ToleranzenListe toleranzen)
        {
            // When speichern_NotAus is true, the call does nothing and nothing is written.
            if(ToleranzenListe.speichern_NotAus == false)
                ToleranzenSerialisierer.Serialize(toleranzen);
        }
    }

    public static class ToleranzenSerialisierer
    {
        private static String startupDir = ConfigPfade.configsDirectoryPath;
        private static String folderToSave = "\\vCheckConfigs";
        /// <summary>
        /// The path is fixed once, when the class is initialised. With configsDirectoryPath set to
        /// D, it resolves to D\vCheckConfigs\ToleranzenListe.xml.
        /// </summary>
        private static String fullFilename = startupDir + folderToSave + "\\ToleranzenListe.xml";

        /// <summary>
        /// Speichert Toleranzen in Datei
        /// </summary>
        /// <param name="tolList"></param>
        internal static void Serialize(ToleranzenListe tolList)
        {
            XmlSerializer writer = new XmlSerializer(typeof(ToleranzenListe));
            TextWriter textwriter = null;
            try
            {
                // The folder is created first so that opening the StreamWriter cannot fail on a
                // missing directory.
                if (!Directory.Exists(startupDir + folderToSave))
                {
                    Directory.CreateDirectory(startupDir + folderToSave);
                }
                // The StreamWriter replaces any existing file content.
                textwriter = new StreamWriter(fullFilename);
                writer.Serialize(textwriter, tolList);
            }
            catch (Exception e)
            {
                throw new Exception("Serialisierungsfehler:\n" + e.Message, e);
            }
            finally
            {
                // The writer is closed in every case, including after a failure.
                if (textwriter != null)
                    textwriter.Close();
            }
        }

        internal static void createToleranzenBackUp()
        {
            if (File.Exists(fullFilename))
            {
                // Passing true overwrites an earlier backup, so only one backup exists at a time.
                File.Copy(fullFilename, startupDir + folderToSave + "\\ToleranzenListe_Backup.xml", true);
            }
        }


        /// <summary>
        /// Zeigt, ob Datei ToleranzenListe.xml existiert oder nicht.
        /// </summary>
        /// <returns>True / false</returns>
        internal static bool Tol_File_Exists()
        {
            return File.Exists(fullFilename);
        }

        /// <summary>
        /// Deserialisiert Daten von Datei ToleranzenListe.xml
        /// </summary>
        /// <returns></returns>
        internal static ToleranzenListe Deserialize()
        {
            FileStream xmlFileStream = null;
            try
            {
                XmlSerializer reader = new XmlSerializer(typeof(ToleranzenListe));
                // FileMode.Open throws if the file is absent. Callers can check Tol_File_Exists
                // first.
                xmlFileStream = new FileStream(fullFilename, FileMode.Open);

                // The object is returned first, and the finally block still closes the stream
                // afterwards.
                return (ToleranzenListe)reader.Deserialize(xmlFileStream);
            }
            catch (Exception e)
            {
                throw new Exception("Deserialisierungsfehler:\n" + e.Message, e);
            }
            finally
            {
                if (xmlFileStream != null)
                    xmlFileStream.Close();
            }
        }
    }
}
