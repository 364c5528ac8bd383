/*
 * Defines an object model that XmlSerializer maps to an XML document rooted at CAM. CAM holds a
 * Header and Data, Data holds a Project, and the Project holds one Order. The Order holds a
 * workpiece entry and a list of LogEle, and each LogEle has a count and undersize per stage plus a
 * list of EroPos positions. Lists are kept in private fields and exposed as array properties for
 * serialization, while AddElektrode and AddPosition append to them. writeXML serializes a filled
 * CAM to a tab-indented UTF-8 file.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Xml;
using System.Xml.Serialization;

namespace EDM_PostProcessoren.ZK_Schema
{
    [Serializable]
    public class CAM
    {
        /// <summary>
        /// A field left null is left out of the output by the serializer, so a CAM with no header
        /// writes no Header element.
        /// </summary>
        [XmlElement("Header")]
        public Header header;
        [XmlElement("Data")]
        public Data data;
    }

    [Serializable]
    public class EroPos
    {
        [XmlElement("LogWrk")]
        public String workpieceName;
        [XmlElement]
        public float StartPosX, StartPosY, StartPosZ, SecPosX, SecPosY, SecPosZ, EndPosX, EndPosY, EndPosZ;
        [XmlElement]
        public float StartPosC = 0, SecPosC = 0, EndPosC = 0;
    }

    [Serializable]
    public class Header
    {
        [XmlElement]
        public String Version, User, Date;
        /// <summary>
        /// The Date text comes from the current date in the current culture's short date pattern,
        /// so its format depends on the machine writing the file.
        /// </summary>
        public Header()
        {
            this.Version = "1.0";
            this.User = "user";
            DateTime myDate = DateTime.Now;
            myDate = myDate.Date;
            this.Date = myDate.ToShortDateString();
        }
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
        public String Name = "Projekt1", Remark = "Kommentar";
        [XmlElement("Order")]
        public Order order;
    }

    [Serializable]
    public class LogEle
    {
        [XmlElement]
        public String Name = "Ele";
        [XmlElement("Roughing")]
        public Roughing Schruppen;
        [XmlElement("PreFinishing")]
        public PreFinishing Vorschlichten;
        [XmlElement("Finishing")]
        public Finishing Schlichten;
        [XmlElement("Polishing")]
        public Polishing Polieren;
        [XmlElement]
        public float DimensionX = 0, DimensionY = 0, DimensionZ = 0;
        /// <summary>
        /// Created in the constructor, so AddPosition works on a new instance before the array
        /// property is ever set.
        /// </summary>
        List<EroPos> positionen;
        [XmlElement("EroPos")]
        public EroPos[] Posititionen
        {
            // The setter replaces the list with a copy of the given array, and a null array makes
            // ToList throw. The getter returns a copy, so changing the returned array does not
            // change the stored positions.
            set { this.positionen = value.ToList(); }
            get { return positionen.ToArray(); }
        }

        public LogEle()
        {
            this.positionen = new List<EroPos>();
        }

        /// <summary>
        /// Adds an EroPos instance to the LogEle instance
        /// </summary>
        /// <param name="diePosition"></param>
        public void AddPosition(EroPos diePosition)
        {
            positionen.Add(diePosition);
        }
    }

    /// <summary>
    /// Contains the data of the roughing electrodes
    /// </summary>
    [Serializable]
    public class Roughing
    {
        [XmlElement]
        public int Count = 0;
        [XmlElement]
        public float UnderSize = 0;
    }

    /// <summary>
    /// Contains the data of the pre finishing electrodes
    /// </summary>
    [Serializable]
    public class PreFinishing
    {
        [XmlElement]
        public int Count = 0;
        [XmlElement]
        public float UnderSize = 0;
    }

    /// <summary>
    /// Contains the data of the finishing electrodes
    /// </summary>
    [Serializable]
    public class Finishing
    {
        [XmlElement]
        public int Count = 0;
        [XmlElement]
        public float UnderSize = 0;
    }

    /// <summary>
    /// Contains the data of the poloshing electrodes
    /// </summary>
    [Serializable]
    public class Polishing
    {
        [XmlElement]
        public int Count = 0;
        [XmlElement]
        public float UnderSize = 0;
    }

    [Serializable]
    public class LogWrk
    {
        [XmlElement]
        public String Name = "Werkstück";
        [XmlElement]
        public int Count = 1;
    }

    [Serializable]
    public class Order
    {
        /// <summary>
        /// These Order numbers make the serializer write Name first, then every LogEle element,
        /// then LogWrk, whatever the order of the declarations.
        /// </summary>
        [XmlElement("LogWrk", Order = 3)]
        public LogWrk Werkstück;
        private List<LogEle> eleListe;
        [XmlElement("LogEle", Order = 2)]
        public LogEle[] Elektroden
        {
            // Works like Posititionen: both directions copy, so only AddElektrode or a new array
            // changes the stored electrodes.
            set { this.eleListe = value.ToList(); }
            get { return eleListe.ToArray(); }
        }
        [XmlElement(Order = 1)]
        public String Name = "defaultOrder";

        public Order()
        {
            this.eleListe = new List<LogEle>();
        }

        /// <summary>
        /// Adds an instance of LogEle to the Order instance
        /// </summary>
        /// <param name="dieElektrode"></param>
        public void AddElektrode(LogEle dieElektrode)
        {
            this.eleListe.Add(dieElektrode);


        }
    }

    public static class ZK_XML_Writer
    {
        /// <summary>
        /// Writes the die CAM instance to an XML-File
        /// </summary>
        /// <param name="myZK_Model"></param>
        /// <param name="filename"></param>
        public static void writeXML(CAM myZK_Model, String filename)
        {
            XmlWriterSettings myXMLsettings = new XmlWriterSettings(); // Set XML Settings
            myXMLsettings.Indent = true;
            myXMLsettings.IndentChars = "\t";
            myXMLsettings.Encoding = System.Text.Encoding.GetEncoding("UTF-8");
            // With CloseOutput set, closing the XmlWriter also closes the file stream that
            // XmlWriter.Create opened for the file name.
            myXMLsettings.CloseOutput = true;
            // Create makes a new file or overwrites an existing one with this name.
            XmlWriter fxml = XmlWriter.Create(filename, myXMLsettings);
            XmlSerializer atSer = new XmlSerializer(typeof(ZK_Schema.CAM)); // Setup Serializer
            atSer.Serialize(fxml, myZK_Model); // Serialize file
            fxml.Close();
        }
    }
}
