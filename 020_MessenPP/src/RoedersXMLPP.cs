/*
 * Writes a small XML settings file for the measuring software, next to the target file and with
 * the .xml extension. A visi_qm_data object, holding a nested visi_qm_dataFiles object under
 * files, is filled from the project and then serialized with XmlSerializer. Probe diameter,
 * approach distance and tolerances come from the first measuring point only. The probe name is a
 * ";"-separated list of every distinct probe in the project, and the CAD file name is the target
 * name plus the extension passed to the constructor.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml.Serialization;
using System.Xml;
using System.IO;
using DatenModell;
using GemeinsamePP_Klassen;


namespace MessenPP
{
    /// <summary>
    /// XmlSerializer writes each public read/write property as an element named after the property,
    /// so renaming a property changes the XML that the reader sees.
    /// </summary>
    public class visi_qm_data
    {
        #region internal variables

        private string probe_nameField;
        private string probe_nameElectrodeField;
        private string probe_nameProjectField;
        private string probe_nameWorkpieceField;
        private string probe_nameEdmGroupField;
        private decimal probe_diameterField;
        private decimal wp_plane_zField;
        private decimal approach_distance_zField;
        /// <summary>
        /// These fields are exposed through the lower-case properties below, and those properties
        /// set the element names.
        /// </summary>
        private decimal Upper_tolerance;
        private decimal Lower_tolerance;
        private string cmm_typeField;
        private visi_qm_dataFiles filesField;

        #endregion

        public string probe_name
        {
            get { return this.probe_nameField; }
            set { this.probe_nameField = value; }
        }

        public string probe_nameElectrode
        {
            get { return this.probe_nameElectrodeField; }
            set { this.probe_nameElectrodeField = value; }
        }

        public string probe_nameProject
        {
            get { return this.probe_nameProjectField; }
            set { this.probe_nameProjectField = value; }
        }

        public string probe_nameWorkpiece
        {
            get { return this.probe_nameWorkpieceField; }
            set { this.probe_nameWorkpieceField = value; }
        }

        public string probe_nameEdmGroup
        {
            get { return this.probe_nameEdmGroupField; }
            set { this.probe_nameEdmGroupField = value; }
        }

        public decimal probe_diameter
        {
            get { return this.probe_diameterField; }
            set { this.probe_diameterField = value; }
        }

        public decimal lower_tolerance
        {
            get { return this.Lower_tolerance; }
            set { this.Lower_tolerance = value; }
        }
        public decimal upper_tolerance
        {
            get { return this.Upper_tolerance; }
            set { this.Upper_tolerance = value; }
        }
        /// <summary>
        /// The property is serialized as wp_plane even though its field carries a _z suffix.
        /// </summary>
        public decimal wp_plane
        {
            get { return this.wp_plane_zField; }
            set { this.wp_plane_zField = value; }
        }

        public decimal approach_distance
        {
            get { return this.approach_distance_zField; }
            set { this.approach_distance_zField = value; }
        }

        public string cmm_type
        {
            get { return this.cmm_typeField; }
            set { this.cmm_typeField = value; }
        }

        public visi_qm_dataFiles files
        {
            get { return this.filesField; }
            set { this.filesField = value; }
        }

    }

    /// <summary>
    /// Serialized as the content of the files element of visi_qm_data.
    /// </summary>
    public class visi_qm_dataFiles
    {

        #region internal variables

        private string cad_fileField;
        private string points_fileField;
        private string info_fileField;

        #endregion

        public string cad_file
        {
            get { return this.cad_fileField; }
            set { this.cad_fileField = value; }
        }

        public string points_file
        {
            get { return this.points_fileField; }
            set { this.points_fileField = value; }
        }

        public string info_file
        {
            get { return this.info_fileField; }
            set { this.info_fileField = value; }
        }
    }

    public class RoedersXMLPP : IPP
    {
        string my_endung1 = "";
        string my_MessMaschinenTyp = "";


        /// <summary>
        /// Geomtrietyp is appended to the file name without a separator, so it has to include its
        /// own dot; MessMaschinenTyp is passed straight to cmm_type.
        /// </summary>
        public RoedersXMLPP(string Geomtrietyp, string MessMaschinenTyp)
        {
            my_endung1 = Geomtrietyp;
            my_MessMaschinenTyp = MessMaschinenTyp;           
        }

        public void export(string filename, MessProjekt data)
        {
            visi_qm_data roeders_data = new visi_qm_data();
            visi_qm_dataFiles roeders_dataFiles = new visi_qm_dataFiles();

            // Only the first point feeds the numeric values, and an empty MesspunktListe throws
            // here.
            Messpunkt msp = data.MesspunktListe[0];
            double taster_durchmesser = msp.CurrentTaster.Tasterradius_in_mm * 2;
            // The approach distance is reduced by the probe radius, e.g. 5 mm approach and a 1 mm
            // radius give 4, while the diameter is 2 × radius = 2.
            double AnfahrlaengeInMillimeter = msp.Anfahrlaenge_mm - msp.CurrentTaster.Tasterradius_in_mm;
            double Zmax = msp.Werkstueck.Zmax;
            double zsicherheit = msp.SicherheitsEbene;
            double zebene = Zmax + zsicherheit;

            string tastername = msp.CurrentTaster.TasterName;
            string dateiname = Path.GetFileNameWithoutExtension(filename);
            string dateiPfad = Path.GetDirectoryName(filename);

            string fname = Path.GetFileNameWithoutExtension(filename) + ".xml";

            #region alle anderen Taster

            // Collects distinct probe names in first-appearance order, with the first point's
            // probe first: probes A, B, A, C give "A;B;C".
            List<string> liste_alle_namen_taster = new List<string>();
            liste_alle_namen_taster.Add(tastername);

            //mehrere taster ermitteln
            foreach (Messpunkt msp2 in data.MesspunktListe)
            {
                string tastername1 = msp2.CurrentTaster.TasterName;

                if ((tastername != tastername1) && (!liste_alle_namen_taster.Contains(tastername1)))
                {
                    liste_alle_namen_taster.Add(tastername1);
                }
            }

            string alle_namen_taster_als_string;

            alle_namen_taster_als_string = string.Join(";", liste_alle_namen_taster.ToArray());
            #endregion

            #region  Daten übergeben

            // Each double goes to decimal by formatting and re-parsing in the current culture, so
            // both steps use the same separator.
            roeders_data.approach_distance = decimal.Parse(AnfahrlaengeInMillimeter.ToString());
            roeders_data.cmm_type = my_MessMaschinenTyp;
            roeders_data.files = roeders_dataFiles;
            roeders_data.probe_diameter = decimal.Parse(taster_durchmesser.ToString());
            roeders_data.lower_tolerance = decimal.Parse(msp.MyTolerance.ToleranzMin.ToString());
            roeders_data.upper_tolerance = decimal.Parse(msp.MyTolerance.ToleranzMax.ToString());


            //mehrere taster mit ";" getrennt in einen string zusammen fassen, bei Messung wird die liste durchlaufen.
            roeders_data.probe_name = alle_namen_taster_als_string;

            // wp_plane is always written as 2, independent of the retract height computed above.
            roeders_data.wp_plane = 2;

            roeders_dataFiles.cad_file = dateiname + my_endung1;
            // Empty strings still produce empty info_file and points_file elements.
            roeders_dataFiles.info_file = "";
            roeders_dataFiles.points_file = "";

            // The original extension of filename is dropped, e.g. C:\x\job.nc becomes
            // C:\x\job.xml.
            var fullName = dateiPfad + "\\" + fname;

            var serializer = new XmlSerializer(roeders_data.GetType());
            var settings = new XmlWriterSettings
            {
                NamespaceHandling = NamespaceHandling.OmitDuplicates,
                DoNotEscapeUriAttributes = true,
                Indent = true
            };

            var writer = XmlWriter.Create(fullName, settings);


            serializer.Serialize(writer, roeders_data);
            // Closing the writer flushes the indented XML to disk.
            writer.Close();
            writer.Dispose();

            #endregion
        }
    }
}
