/*
 * Saves an ErgebnisListe to an XML file with DataContractSerializer and loads it back. Any failure
 * is rethrown as an Exception whose message starts with a German error text and whose inner
 * exception is the original.
 */
using System;

using System.Runtime.Serialization;
using System.Xml;
using System.IO;

namespace Messergebnisse
{
    /// <summary>
    /// diese Klasse stellt Funktionen zur verfügung, um die Ergebnisse einzulesen und abzuspeichern
    /// </summary>
    public static class ErgebnisReaderWriter
    {
        public static void write(ErgebnisListe modellToSave, string fullFilename)
        {
            DataContractSerializer s = new DataContractSerializer(typeof(ErgebnisListe));
            try
            {
                // XmlWriter.Create creates the file or overwrites an existing one.
                using (XmlWriter writer = XmlWriter.Create(fullFilename))
                {
                    s.WriteObject(writer, modellToSave);
                }
            }
            catch (Exception ex)
            {
                throw new Exception("Serialisierungsfehler:\n" + ex.Message, ex);
            }
        }

        public static ErgebnisListe read(string fullFilename)
        {
            try
            {
                ErgebnisListe _Ergebnisse;
                DataContractSerializer s = new DataContractSerializer(typeof(ErgebnisListe));
                using (XmlReader reader = XmlReader.Create(fullFilename))
                {
                    // DataContractSerializer does not run the ErgebnisListe constructor, so the
                    // loaded instance gets its list from the XML and starts with no DataChanged
                    // subscribers.
                    _Ergebnisse = (ErgebnisListe)s.ReadObject(reader);
                }
                return _Ergebnisse;
            }
            catch (Exception ex)
            {
                throw new Exception("Deserialisierungsfehler:\n" + ex.Message, ex);
            }
        }
    }
}
