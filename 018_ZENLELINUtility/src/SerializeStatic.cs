using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Reflection;
using System.Runtime.Serialization;
using System.Xml;
using System.Xml.Serialization;

namespace ZENLELIN.Utility
{
    /// <summary>
    /// Suport Serialisation of all public static fields of a static class
    /// </summary>
    public static partial class SerializeStatic
    {
        /// <summary>
        /// Serialize all Fields of a static class
        /// </summary>
        /// <param name="staticClass">static type to be serialized</param>
        /// <param name="fileName">File to serialize in</param>
        public static void Serialize(Type staticClass, string fileName)
        {
            XmlTextWriter xmlWriter = null;
            try
            {
                xmlWriter = new XmlTextWriter(fileName, null);
                xmlWriter.Formatting = Formatting.Indented;
                xmlWriter.WriteStartDocument();

                Serialize(staticClass, xmlWriter);

                xmlWriter.WriteEndDocument();
            }
            catch (Exception e)
            {
                throw new Exception("Serialisierungsfehler bei " + fileName + ":\n" + e.Message, e);
            }
            finally
            {
                if (xmlWriter != null)
                {
                    xmlWriter.Flush();
                    xmlWriter.Close();
                }
            }
        }


        /// <summary>
        /// Deserializes all Field of a static class
        /// </summary>
        /// <param name="staticClass">static type to be serialized</param>
        /// <param name="fileName">File to serialize in</param>
        public static void Deserialize(Type staticClass, string fileName)
        {
            XmlReader xmlReader = null;
            try
            {
                XmlTextReader textReader = new XmlTextReader(fileName);
                textReader.XmlResolver = null;
                xmlReader = textReader;
                Deserialize(staticClass, xmlReader);
            }
            catch (Exception e)
            {
                throw new Exception("Deserialisierungsfehler bei " + fileName + ":\n" + e.Message, e);
            }
            finally
            {
                if (xmlReader != null)
                {
                    xmlReader.Close();
                    xmlReader = null;
                }
            }
        }

        /// <summary>
        /// Serialize all Fields of a static class to a XmlWriter
        /// </summary>
        /// <param name="staticClass">static type to be serialized</param>
        /// <param name="xmlWriter">XmlWriter to write to</param>
        private static void Serialize(Type staticClass, XmlTextWriter xmlWriter)
        {
            FieldInfo[] staticFields = staticClass.GetFields(BindingFlags.Static | BindingFlags.Public);

            xmlWriter.WriteStartElement(staticClass.Name);

            foreach (FieldInfo field in staticFields)
            {
                if(field.IsNotSerialized)
                {
                    continue;
                }

                string name = field.Name;
                string strValue = null;

                Type type = field.FieldType;
                object obj = field.GetValue(type);

                if (obj != null)
                {
                    if (type.GetInterface("IDictionary") != null || type.GetInterface("IList") != null)
                    {
                        Serialize(name, obj, xmlWriter);
                    }
                    else
                    {
                        TypeConverter tcSource = TypeDescriptor.GetConverter(field.FieldType);
                        strValue = tcSource.ConvertToString(obj);

                        xmlWriter.WriteStartElement(name);
                        xmlWriter.WriteString(strValue);
                        xmlWriter.WriteEndElement();
                    }
                }
            }
            xmlWriter.WriteEndElement();
        }

        /// <summary>
        /// Deserializes all Fields of a static class from a XmlReader
        /// </summary>
        /// <param name="staticClass">static type to be deserialized</param>
        /// <param name="xmlReader">XmlReader to read from</param>
        private static void Deserialize(Type staticClass, XmlReader xmlReader)
        {
            xmlReader.MoveToContent();
            if (xmlReader.IsEmptyElement)
            {
                return;
            }
            xmlReader.ReadStartElement(staticClass.Name);

            while (xmlReader.MoveToContent() == XmlNodeType.Element)
            {
                FieldInfo field = staticClass.GetField(xmlReader.Name, BindingFlags.Static | BindingFlags.Public);
                if (field == null || field.IsNotSerialized || field.IsInitOnly || field.IsLiteral)
                {
                    xmlReader.Skip();
                    continue;
                }

                Type type = field.FieldType;
                if (type.GetInterface("IDictionary") != null || type.GetInterface("IList") != null)
                {
                    field.SetValue(null, Deserialize(field.Name, type, xmlReader));
                }
                else
                {
                    TypeConverter tcDest = TypeDescriptor.GetConverter(type);
                    field.SetValue(null, tcDest.ConvertFromString(xmlReader.ReadElementContentAsString()));
                }
            }
        }

        /// <summary>
        /// Serializes generic object, e.g. Lists and Dictionaries
        /// </summary>
        /// <param name="name">Element Name</param>
        /// <param name="obj">Serializable Object</param>
        /// <param name="xmlWriter">Writer</param>
        private static void Serialize(string name, object obj, XmlTextWriter xmlWriter)
        {
            Type type = obj.GetType();
            if (obj is IDictionary)
            {
                // der XmlSerializer kann keine Dictionaries schreiben
                new DataContractSerializer(type, name, string.Empty).WriteObject(xmlWriter, obj);
                return;
            }

            XmlAttributeOverrides xAttrOver = new XmlAttributeOverrides();
            XmlAttributes xAttrs = new XmlAttributes();
            xAttrs.XmlRoot = new XmlRootAttribute(name);
            xAttrOver.Add(type, xAttrs);

            XmlSerializer xSer = new XmlSerializer(type, xAttrOver);
            xSer.Serialize(xmlWriter, obj);
        }

        /// <summary>
        /// Deserializes generic object, e.g. Lists and Dictionaries
        /// </summary>
        /// <param name="name">Root element name</param>
        /// <param name="type">Type of the serialized object</param>
        /// <param name="xmlReader">Reader</param>
        /// <returns>New object</returns>
        private static object Deserialize(string name, Type type, XmlReader xmlReader)
        {
            if (type.GetInterface("IDictionary") != null)
            {
                return new DataContractSerializer(type, name, string.Empty).ReadObject(xmlReader);
            }
            XmlAttributeOverrides xAttrOver = new XmlAttributeOverrides();
            XmlAttributes xAttrs = new XmlAttributes();
            xAttrs.XmlRoot = new XmlRootAttribute(name);
            xAttrOver.Add(type, xAttrs);

            XmlSerializer xSer = new XmlSerializer(type, xAttrOver);

            return xSer.Deserialize(xmlReader);
        }
    }
}
