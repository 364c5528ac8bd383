/*
 * Models the CAM XML document for electrode jobs and writes it to a file. The tree runs from CAM
 * to Header and Data, then to Project and Order. An Order holds LogEle electrode entries and one
 * LogWrk workpiece. Each electrode carries settings for four machining stages, EroPos positions
 * and QMPoint entries. Order and LogEleZK keep private lists that code fills through AddElektrode
 * and AddPosition, and they expose these lists as array properties, which XmlSerializer reads and
 * sets. ZK_XML_Writer.writeXML serializes a finished CAM tree with tab indentation in UTF-8.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Xml;
using System.Xml.Serialization;

namespace GemeinsamePP_Klassen.ZK_Schema
{
    /// <summary>
    /// One measuring point holding a position, a vector and a tolerance band as float child
    /// elements, plus stylus and tip names with fixed defaults.
    /// </summary>
    [Serializable]
    public class QMPoint
    {

        [XmlElement]
        public float PointX;
        [XmlElement]
        public float PointY;
        [XmlElement]
        public float PointZ;
        [XmlElement]
        public float VectorX;
        [XmlElement]
        public float VectorY;
        [XmlElement]
        public float VectorZ;

        [XmlElement]
        public float TolMin;
        [XmlElement]
        public float TolMax;
        [XmlElement]
        public string Stylus = "PRESET_REF";
        [XmlElement]
        public string Tip = "TIP1";
    }

    /// <summary>
    /// Root type. Without XmlRoot the root element is named CAM, and its members are written as
    /// Header and Data.
    /// </summary>
    [Serializable]
    public class CAM
    {
        [XmlElement("Header")]
        public Header header;

        [XmlElement("Data")]
        public Data data;

    }

    [Serializable]
    public class EroPos
    {
        /// <summary>
        /// The tag is LogWrk, not the field name, so each EroPos names its workpiece in a LogWrk
        /// element.
        /// </summary>
        [XmlElement("LogWrk")]
        public string workpieceName;

        /// <summary>
        /// Start, second and end positions each have X, Y, Z and C values, and all twelve floats
        /// are written even when 0.
        /// </summary>
        [XmlElement]
        public float StartPosX;

        [XmlElement]
        public float StartPosY;

        [XmlElement]
        public float StartPosZ;

        [XmlElement]
        public float StartPosC;

        [XmlElement]
        public float SecPosX;

        [XmlElement]
        public float SecPosY;

        [XmlElement]
        public float SecPosZ;

        [XmlElement]
        public float SecPosC;


        [XmlElement]
        public float EndPosX;

        [XmlElement]
        public float EndPosY;

        [XmlElement]
        public float EndPosZ;

        [XmlElement]
        public float EndPosC;
    }

    [Serializable]
    public class Header
    {
        /// <summary>
        /// Runs before deserialization fills the fields, so imported Header elements override these
        /// values. Date uses the current culture's short date pattern, so its text differs between
        /// machines with different regional settings.
        /// </summary>
        public Header()
        {

            Version = "1.0";
            User = "user";
            Date = DateTime.Now.Date.ToShortDateString();
        }

        [XmlElement]
        public string Version;
        [XmlElement]
        public string User;
        [XmlElement]
        public string Date;

    }

    /// <summary>
    /// Electrode entry. Most numeric settings are strings such as 10, 0.1 or -0.02, which are
    /// written exactly as given without culture formatting, while the Dimension values are floats.
    /// </summary>
    [Serializable]
    public class LogEleZK
    {
        public LogEleZK()
        {

            this.positionen = new List<EroPos>();

        }

        [XmlElement]
        public string Name = "Ele";
        [XmlElement]
        public string BlankHeight = "";
        [XmlElement]
        public string BaseHeight = "";
        [XmlElement]
        public string RawMat = "CU";
        [XmlElement]
        public string MeasurePointFile = @"C:\Temp\";

        [XmlElement]
        public string MeasProgType = "2";
        [XmlElement]
        public string MeasureProg = "";
        [XmlElement]
        public string MeasDim = "1";
        [XmlElement]
        public string MeasSizeX = "";
        [XmlElement]
        public string MeasSizeY = "";
        [XmlElement]
        public string MeasSizeZ = "";
        [XmlElement]
        public string MeasZPointX = "";
        [XmlElement]
        public string MeasZPointY = "";
        [XmlElement]
        public string MeasZPointZ = "";
        [XmlElement]
        public string MeasureSafetyHeight = "10";
        [XmlElement]
        public string EdgeDistance = "0.1";

        [XmlElement]
        public string SafetyDistance = "5";

        [XmlElement]
        public string TolMin = "-0.02";
        [XmlElement]
        public string TolMax = "0.02";

        [XmlElement]
        public string CadModel = "";

        [XmlElement]
        public float DimensionX;
        [XmlElement]
        public float DimensionY;
        [XmlElement]
        public float DimensionZ;
        [XmlElement]
        public string MeasZPointX1;
        [XmlElement]
        public string MeasZPointY1;
        [XmlElement]
        public string MeasZPointZ1;
        [XmlElement]
        public string MeasZPointX2;
        [XmlElement]
        public string MeasZPointY2;
        [XmlElement]
        public string MeasZPointZ2;

        [XmlElement]
        public string PresetStylus = "Messtaster";
        [XmlElement]
        public string PrestTip = "Tip1";
        [XmlElement]
        public string QMStylus = "Messtaster";
        [XmlElement]
        public string QMTip = "Tip1";

        /// <summary>
        /// The XML uses Roughing, PreFinishing, Finishing and Polishing rather than the field
        /// names, and a null stage is left out.
        /// </summary>
        [XmlElement("Roughing")]
        public Roughing Schruppen;
        [XmlElement("PreFinishing")]
        public PreFinishing Vorschlichten;
        [XmlElement("Finishing")]
        public Finishing Schlichten;
        [XmlElement("Polishing")]
        public Polishing Polieren;

        /// <summary>
        /// XmlElement on an array without XmlArray writes each position as its own EroPos element
        /// directly inside LogEle, with no wrapper.
        /// </summary>
        [XmlElement("EroPos")]
        public EroPos[] Posititionen
        {
            get
            {
                // Returns a new array on each call, so replacing or adding slots does not alter
                // the stored list. Use AddPosition to append.
                return positionen.ToArray();
            }
            set
            {
                // Replaces the list with a copy of the array. A null value makes ToList throw
                // ArgumentNullException.
                positionen = value.ToList();
            }
        }

        /// <summary>
        /// A public list written as repeated QMPoint elements with no wrapper. Unlike the
        /// positions, it can be changed directly.
        /// </summary>
        [XmlElement("QMPoint")]


        public List<QMPoint> QMPoints = new List<QMPoint>();
        private List<EroPos> positionen = new List<EroPos>();

        public void AddPosition(EroPos diePosition)
        {
            this.positionen.Add(diePosition);
        }
    }

    /// <summary>
    /// Roughing, PreFinishing, Finishing and Polishing have identical fields: a pass count, an
    /// undersize, name, cycle and program strings, and a Quadratic string defaulting to 0.
    /// </summary>
    [Serializable]
    public class Roughing
    {
        [XmlElement]
        public int Count;
        [XmlElement]
        public float UnderSize;
        [XmlElement]
        public string Name = "";
        [XmlElement]
        public string EroCycle = "";
        [XmlElement]
        public string GenProg = "";

        [XmlElement]
        public string Quadratic = "0";
    }

    [Serializable]
    public class PreFinishing
    {
        [XmlElement]
        public int Count;
        [XmlElement]
        public float UnderSize;
        [XmlElement]
        public string Name = "";
        [XmlElement]
        public string EroCycle = "";
        [XmlElement]
        public string GenProg = "";
        [XmlElement]
        public string Quadratic = "0";
    }

    [Serializable]
    public class Finishing
    {
        [XmlElement]
        public int Count;
        [XmlElement]
        public float UnderSize;
        [XmlElement]
        public string Name = "";
        [XmlElement]
        public string EroCycle = "";
        [XmlElement]
        public string GenProg = "";
        [XmlElement]
        public string Quadratic = "0";
    }

    [Serializable]
    public class Polishing
    {
        [XmlElement]
        public int Count;
        [XmlElement]
        public float UnderSize;
        [XmlElement]
        public string Name = "";
        [XmlElement]
        public string EroCycle = "";
        [XmlElement]
        public string GenProg = "";
        [XmlElement]
        public string Quadratic = "0";
    }

    [Serializable]
    public class LogWrk
    {
        [XmlElement]
        public string Name = "Werkstueck";

        /// <summary>
        /// Defaults to 1, so a new workpiece is written with Count 1.
        /// </summary>
        [XmlElement]
        public int Count = 1;

    }

    [Serializable]
    public class Order
    {

        public Order() {
            this.eleListe = new List<LogEleZK>();
        }



        /// <summary>
        /// The Order values fix the element sequence as Name, then the LogEle entries, then LogWrk,
        /// whatever the declaration order. Once one member has Order, every serialized member here
        /// needs one, or creating the XmlSerializer throws.
        /// </summary>
        [XmlElement(Order = 1)]
        public string Name = "defaultOrder";
        [XmlElement("LogWrk", Order = 3)]
        public LogWrk Werkstück;
        [XmlElement("LogEle", Order = 2)]
        public LogEleZK[] Elektroden
        {
            // Both accessors copy: the getter returns a fresh array, and the setter throws on
            // null.
            get { return eleListe.ToArray(); }
            set { eleListe = value.ToList(); }
        }
        public void AddElektrode(LogEleZK dieElektrode)
        {
            this.eleListe.Add(dieElektrode);
        }

        /// <summary>
        /// Private, so it is not serialized. It is reached only through Elektroden and
        /// AddElektrode.
        /// </summary>
        private List<LogEleZK> eleListe;
    }

    [Serializable]
    public class Data
    {
        [XmlElement("Project")]
        public Project project;
    }

    [Serializable]
    public class Project
    {
        [XmlElement]
        public string Name = "Projekt1";

        [XmlElement("Order")]
        public Order order;
        [XmlElement]
        public string Remark = "Kommentar";

    }
    public static class ZK_XML_Writer
    {
        /// <summary>
        /// Serializes the whole tree starting at the given CAM, and an existing file at filename is
        /// overwritten.
        /// </summary>
        public static void writeXML(CAM myZK_Model, string filename)
        {



            XmlWriterSettings settings = new XmlWriterSettings()
            {
                Indent = true,
                IndentChars = "\t",
                Encoding = Encoding.GetEncoding("UTF-8"),
                CloseOutput = true
            };

            XmlWriter writer = XmlWriter.Create(filename, settings);

            XmlSerializer serializer = new XmlSerializer(typeof(CAM));

            serializer.Serialize(writer, myZK_Model);

            // Close flushes buffered output and releases the file. Without it the file can stay
            // incomplete and open.
            writer.Close();
        }
    }
}
