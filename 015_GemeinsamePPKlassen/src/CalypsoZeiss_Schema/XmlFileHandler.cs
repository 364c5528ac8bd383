using System.IO;
using System.Text;
using System.Xml;
using System.Xml.Serialization;
using GemeinsamePP_Klassen.CalypsoZeiss_Schema;

namespace GemeinsamePP_Klassen.CalypsoZeiss_Schema
{
    public static class XmlFileHandler
    {
        /// <summary>
        /// Serializes and write the Measurement object to the XML file specified.
        /// </summary>
        /// <param name="filename">Path of the output file</param>
        /// <param name="measurement">Measurement data</param>
        public static void Export(string filename, Measurement measurement)
        {
            XmlWriterSettings settings = new XmlWriterSettings() { Indent = true, IndentChars = "\t", Encoding = Encoding.GetEncoding("UTF-8"), CloseOutput = true };
            XmlSerializer serializer = new XmlSerializer(typeof(Measurement));

            using (XmlWriter writer = XmlWriter.Create(filename, settings))
            {
                serializer.Serialize(writer, measurement);
            }
        }

        /// <summary>
        /// Deserializes and reads the Measurement object from the XML file specified.
        /// </summary>
        /// <param name="filename">Path of the input file</param>
        /// <returns>Measurement data</returns>
        public static Measurement Import(string filename)
        {
            Measurement result = null;
            XmlReaderSettings readerSettings = new XmlReaderSettings() { DtdProcessing = DtdProcessing.Prohibit, XmlResolver = null };
            
            using (StreamReader reader = new StreamReader(filename))
            using (XmlReader xmlReader = XmlReader.Create(reader, readerSettings))
            {
                XmlSerializer serializer = new XmlSerializer(typeof(Measurement));
                result = (Measurement)serializer.Deserialize(xmlReader);
            }
            
            return result;
        }
    }
}
