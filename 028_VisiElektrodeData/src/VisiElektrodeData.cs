/*
 * Reads an electrode project export in XML and builds an in-memory tree from it: a Projekt holds
 * Werkstueck objects, each Werkstueck holds EDM_Group objects, each EDM_Group holds EDM_Set
 * objects, and each EDM_Set holds Electrode objects. ElektrodeXMLParser.parseVisiXML loads the
 * file and walks this nesting with one private method per level. Each method creates its object,
 * copies child-node text into string properties, and descends into the node that lists the next
 * level. Every value is stored as the raw text from the file. Numbers are converted only when
 * read: millimetre and degree properties parse through Stringparser, and the electrode count
 * properties use Int32.Parse.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml;
using System.Globalization;

namespace VisiElektrodeData
{
    /// <summary>
    /// Holds one EDM group of a workpiece: its descriptive settings as raw text, plus the sets
    /// found under its DK_DB_KEY node.
    /// </summary>
    public class EDM_Group
    {
        public String name { get; set; }
        public string comment { get; set; }
        public string proj_area { get; set; }
        public string finish_mode { get; set; }
        public string spark_mode { get; set; }
        public string roughness_unit { get; set; }
        public string roughness_value { get; set; }
        public string use_el_proj_area { get; set; }
        /// <summary>
        /// Created empty by the constructor, so getEDMGroupFromNode can Add sets directly and a
        /// group without sets still has a usable, empty list.
        /// </summary>
        public List<EDM_Set> Edm_Sets;

        public EDM_Group()
        {
            Edm_Sets = new List<EDM_Set>();
        }
    }

    /// <summary>
    /// Holds one EDM set: its name, its comment and the electrodes read from the node whose
    /// attribute value is RK_BODYID.
    /// </summary>
    public class EDM_Set
    {
        public string name { get; set; }
        public string comment { get; set; }
        /// <summary>
        /// Always non-null. Projekt.getAlleElektroden enumerates it without a null check.
        /// </summary>
        public List<Electrode> Elektroden;

        public EDM_Set()
        {
            Elektroden = new List<Electrode>();
        }
    }

    /// <summary>
    /// Groups an electrode's values into five sub-objects: raw data, geometry, position, workplane
    /// and technology. The parser sends each XML value to one of them by its key.
    /// </summary>
    public class Electrode
    {
        public EleRohdaten myRohdaten;
        public EleGeometriedaten myGeometriedaten;
        public ElePositionsdaten myPositionsdaten;
        public EleWorkplanedaten myWorkplanedaten;
        public EleTechnologiedaten myTechnologiedaten;

        /// <summary>
        /// All five sub-objects are created here, before parsing starts, because
        /// getElektrodeFromNode assigns through them (for example el.myRohdaten.name) and would
        /// fail on a null part.
        /// </summary>
        public Electrode()
        {
            myRohdaten = new EleRohdaten();
            myGeometriedaten = new EleGeometriedaten();
            myPositionsdaten = new ElePositionsdaten();
            myWorkplanedaten = new EleWorkplanedaten();
            myTechnologiedaten = new EleTechnologiedaten();
        }

        /// <summary>
        /// The four counts read the technology quantities as integers. A missing or unreadable
        /// quantity gives 0 instead of an exception, so callers can add counts without checking.
        /// </summary>
        public int AnzahlSchruppelektroden
        {
            get { return getIntegerFromString(myTechnologiedaten.roughing_quantity); }
        }
        public int AnzahlVorschlichtelektroden
        {
            get { return getIntegerFromString(myTechnologiedaten.semifinishing_quantity); }
        }
        public int AnzahlSchlichtelektroden
        {
            get { return getIntegerFromString(myTechnologiedaten.finishing_quantity); }
        }
        public int AnzahlPolierelektroden
        {
            get { return getIntegerFromString(myTechnologiedaten.polishing_quantity); }
        }

        /// <summary>
        /// Any failure of Int32.Parse returns 0: null, empty text, text that isn't a number, or a
        /// value outside the int range. For example, "3" gives 3, while "3.0" and null both give 0.
        /// </summary>
        private int getIntegerFromString(string theString)
        {
            try { return Int32.Parse(theString); }
            catch (Exception) { return 0; }
        }
    }

    /// <summary>
    /// Geometry of the electrode head. Lengths are stored as metre text, and the InMillimeter
    /// properties convert them when read.
    /// </summary>
    public class EleGeometriedaten
    {
        public string radius { get; set; }              //Abmessungen des Elektrodenkopf in Metern
        /// <summary>
        /// Multiplies the parsed metre value by 1000. For example, "0.0025" gives 2.5. Because
        /// Stringparser trims first, the field must have been set: reading this property while
        /// radius is null throws.
        /// </summary>
        public double radiusInMillimeter { get { return Stringparser.getDoubleFromString(this.radius) * 1000;} }

        public string width { get; set; }               //Abmessungen des Elektrodenkopf in Metern
        public string depth { get; set; }               //Abmessungen des Elektrodenkopf in Metern
        /// <summary>
        /// Like radiusInMillimeter: "0.04" gives 40. These properties throw if the field is null or
        /// not a number, so use them only on electrodes whose file supplied the value.
        /// </summary>
        public double depthInMillimeter {get { return Stringparser.getDoubleFromString(this.depth) * 1000;}}
        public double widthInMillimeter { get { return Stringparser.getDoubleFromString(this.width) * 1000;}}

        public string height { get; set; }              //Abmessungen des Elektrodenkopf in Metern
        public double heigthInMillimeter { get { return Stringparser.getDoubleFromString(this.height) * 1000;}}
        public string totalheight { get; set; }         //Länge der Elektrodenspitze in Metern
        /// <summary>
        /// totalheight is converted in the same way as height. The two are separate source fields
        /// and are not derived from each other.
        /// </summary>
        public double totalheigthInMillimeter { get { return Stringparser.getDoubleFromString(this.totalheight) * 1000;}}
        public string chamfer_dim { get; set; }         //Abmessungen der Fase in Metern
        public string sphere_radius { get; set; }
        public string chamfer_quadrant1 { get; set; }   //Abmessungen der Fase in Metern
        public string chamfer_quadrant2 { get; set; }   //Abmessungen der Fase in Metern
        public string face_angle { get; set; }          //Schrägstellung der Stirnseite in rad 
        public string face_color_idx { get; set; }      
        public string heel_width { get; set; }          // Breite des Ansatzes
        public string heel_depth { get; set; }          // Tiefe des Ansatzes
        public string heel_height { get; set; }         // Hoehe des Ansatzes
        public string create_heel { get; set; }         // Ansatz vorhanden j/n
        public string projection_area { get; set; }     // projezierte Overcut-freie Fläche 
        public string erosion_area { get; set; }        // erodierte Fläche
        public string cavity_depth { get; set; }        
        public string heel_section { get; set; }        // Querschnitt des Ansatzes
        public string heel_radius { get; set; }         // Radius des Ansatzes an Übergangsellipse
        public string extend_chamfer { get; set; }      
        public string section { get; set; }             // aktive Zone
        public string FK_BODYID { get; set; }           // Referenz auf die Body-ID der Elektrode (UUID)
    }

    /// <summary>
    /// Turns the nested node structure into the object tree. Each level is identified by the value
    /// of a child node's attribute, not by element names, and each level calls the method for the
    /// level below.
    /// </summary>
    public static class ElektrodeXMLParser
    {
        /*
         * Struktur der Elektroden XMLDatei:
         * 
         * <Projekt>
         *      <DK_DB_KEY>                     #Werkstück1
         *      <DK_DB_KEY>                     #Werkstück2
         *              <DK_DB_KEY>             #1-EDM_Gruppe1 (Reihenfolge: HB/Blank->Schruppen->Schlichten->Polieren)
         *              <DK_DB_KEY>             #2-EDM_Gruppen
         *                       <DK_DB_KEY>    #EDM_Sets1
         *                               <DK_DB_KEY>    #Elektrode1
         *                               <DK_DB_KEY>    #Elektrode2
         *                               <DK_DB_KEY>    #Elektrode3
         *                               <DK_DB_KEY>    #Elektrode4
         *                       <DK_DB_KEY>    #EDM_Sets2
         *                               <DK_DB_KEY>    #Elektrode1
         * 
         *                       <DK_DB_KEY>    #EDM_Sets3
         *                               <DK_DB_KEY>    #Elektrode1
         *                               <DK_DB_KEY>    #Elektrode2
         *                               <DK_DB_KEY>    #Elektrode3
         *                               <DK_DB_KEY>    #Elektrode4
         *                               
         *               #usw...
         */
        public static Projekt parseVisiXML(String fullfilenameToVisiXML)
        {
            // A fresh document per call. The parser keeps no state between files.
            XmlDocument doc = new XmlDocument();
            // With no resolver, external DTDs and entities referenced by the file are not fetched
            // while it loads.
            doc.XmlResolver = null;
            // Throws if the file is missing or the XML is not well formed. The parser does not
            // catch these exceptions, so they reach the caller.
            doc.Load(fullfilenameToVisiXML);
            // LastChild is the last top-level node, so the root element is expected to come last.
            // If a comment or processing instruction followed the root, that node would be walked
            // instead and the result would have no workpieces.
            return getElektrode_ProjektFromNodes(doc.LastChild, fullfilenameToVisiXML);
        }

        /// <summary>
        /// Builds the Projekt from the root's children. Simple project properties come from a
        /// child's text, and the DK_DB_KEY child supplies the workpiece list.
        /// </summary>
        private static Projekt getElektrode_ProjektFromNodes(XmlNode lastChild, string nameToXML)
        {
            Projekt p = new Projekt(nameToXML);
            
            // Every attribute of every child is checked, and what matters is the attribute's
            // value. A child is treated as "name" if any of its attributes has the value "name",
            // whatever that attribute is called.
            foreach (XmlNode eachNode in lastChild)
            {
                foreach (XmlAttribute attribut in eachNode.Attributes)
                {
                    // When the same key appears twice, the later node's text overwrites the
                    // earlier one. A key that matches nothing is ignored, and the property stays
                    // null.
                    if (attribut.Value == "name") { p.Name = eachNode.InnerText; }
                    else if (attribut.Value == "author") { p.Author = eachNode.InnerText; }
                    else if (attribut.Value == "comment") { p.Kommentar = eachNode.InnerText; }
                    else if (attribut.Value == "title") { p.Title = eachNode.InnerText; }
                    else if (attribut.Value == "subtitle") { p.SubTitle = eachNode.InnerText; }
                    else if (attribut.Value == "sender") { p.Sender = eachNode.InnerText; }
                    else if (attribut.Value == "machine") { p.Maschine = eachNode.InnerText; }
                    else if (attribut.Value == "prj_author") { p.ProjektAuthor = eachNode.InnerText; }
                    else if (attribut.Value == "DK_DB_KEY")
                    {
                        // Each child of the DK_DB_KEY node is one workpiece, added in document
                        // order. Two DK_DB_KEY nodes would append their workpieces to the same
                        // list.
                        foreach (Object o in eachNode.ChildNodes)
                        {
                            Werkstueck w = getWerkstückFromNode((XmlNode)o);
                            p.Werkstuecke.Add(w);
                        }
                    }
                }
            }
            return p;
        }

        /// <summary>
        /// Reads one workpiece: its text properties, its body ID list, and its EDM groups from the
        /// DK_DB_KEY child.
        /// </summary>
        private static Werkstueck getWerkstückFromNode(XmlNode werkstückNode)
        {
            Werkstueck w = new Werkstueck();

            foreach (XmlNode eachNode in werkstückNode)
            {
                foreach (XmlAttribute attribut in eachNode.Attributes)
                {
                    // continue only moves on to the next attribute of the same node. The result is
                    // the same as the plain else-if chain used by the other methods.
                    if (attribut.Value == "name") { w.Name = eachNode.InnerText; continue; }
                    else if (attribut.Value == "comment") { w.Kommentar = eachNode.InnerText; continue; }
                    else if (attribut.Value == "bboxmin") { w.BoxMin = eachNode.InnerText; continue; }
                    else if (attribut.Value == "bboxmax") { w.BoxMax = eachNode.InnerText; continue; }
                    else if (attribut.Value == "material") { w.Material = eachNode.InnerText; continue; }
                    else if (attribut.Value == "reference_workplane") { w.Reference_Workplane = eachNode.InnerText; continue; }
                    else if (attribut.Value == "RK_BODYID")
                    {
                        // Each child's text becomes one body ID, kept in file order. Duplicates
                        // are kept as well.
                        foreach (XmlNode e in eachNode.ChildNodes)
                        {
                            w.BodyIDs.Add(e.InnerText);      
                        }
                        continue;
                    }
                    else if (attribut.Value == "DK_DB_KEY")
                    {
                        // Each child of DK_DB_KEY is one EDM group. The header comment above gives
                        // the expected order: blank, roughing, finishing, polishing.
                        foreach (Object o in eachNode.ChildNodes)
                        {
                            EDM_Group edm = getEDMGroupFromNode((XmlNode)o);
                            w.EdmGruppen.Add(edm);
                        }
                    }
                }
            }
            return w;
        }      

        /// <summary>
        /// Reads one EDM group's settings as raw text and collects its EDM sets from the DK_DB_KEY
        /// child.
        /// </summary>
        private static EDM_Group getEDMGroupFromNode(XmlNode edmGruppenNode)
        {
            EDM_Group e = new EDM_Group();

            foreach (XmlNode eachNode in edmGruppenNode)
            {
                foreach (XmlAttribute attribut in eachNode.Attributes)
                {
                    if (attribut.Value == "name") { e.name = eachNode.InnerText; }
                    else if (attribut.Value == "comment") { e.comment = eachNode.InnerText; }
                    else if (attribut.Value == "proj_area") { e.proj_area = eachNode.InnerText; }
                    else if (attribut.Value == "finish_mode") { e.finish_mode = eachNode.InnerText; }
                    else if (attribut.Value == "spark_mode") { e.spark_mode = eachNode.InnerText; }
                    else if (attribut.Value == "roughness_unit") { e.roughness_unit = eachNode.InnerText; }
                    else if (attribut.Value == "roughness_value") { e.roughness_value = eachNode.InnerText; }
                    else if (attribut.Value == "use_el_proj_area") { e.use_el_proj_area = eachNode.InnerText; }
                    else if (attribut.Value == "DK_DB_KEY")
                    {
                        // Each child of DK_DB_KEY is parsed as one EDM set and appended in order.
                        foreach (Object o in eachNode.ChildNodes)
                        {
                            EDM_Set set = getEDMSetFromNode((XmlNode)o);
                            e.Edm_Sets.Add(set);
                        }
                    }
                }
            }
            return e;
        }
      
        /// <summary>
        /// Reads one EDM set. Unlike the levels above, it takes its electrodes from the node whose
        /// attribute value is RK_BODYID.
        /// </summary>
        private static EDM_Set getEDMSetFromNode(XmlNode EDMSetNode)
        {
            EDM_Set e = new EDM_Set();
            foreach (XmlNode eachNode in EDMSetNode)
            {
                foreach (XmlAttribute attribut in eachNode.Attributes)
                {
                    if (attribut.Value == "name") { e.name = eachNode.InnerText; }
                    else if (attribut.Value == "comment") { e.comment = eachNode.InnerText; }
                    else if (attribut.Value == "RK_BODYID")
                    {
                        // Each child of the RK_BODYID node becomes one Electrode. A set with no
                        // such node ends up with an empty Elektroden list.
                        foreach (Object o in eachNode.ChildNodes)
                        {
                            Electrode edmSET = getElektrodeFromNode((XmlNode)o);
                            e.Elektroden.Add(edmSET);
                        }
                    }
                }
            }
            return e;
        }

        /// <summary>
        /// Copies each known key's text into the matching sub-object of a new Electrode. Any child
        /// whose attribute value matches no key is skipped without error.
        /// </summary>
        private static Electrode getElektrodeFromNode(XmlNode elektrodeNode)
        {
            Electrode el = new Electrode();
            
            foreach (XmlNode eachNode in elektrodeNode)
            {
                foreach (XmlAttribute attribut in eachNode.Attributes)
                {
                    // Keys are unique across the sub-objects, so each value has exactly one
                    // destination. For example, "radius" goes to myGeometriedaten and "angle" goes
                    // to myPositionsdaten.
                    if (attribut.Value == "name") { el.myRohdaten.name = eachNode.InnerText; }
                    else if (attribut.Value == "comment") { el.myRohdaten.comment = eachNode.InnerText; }
                    else if (attribut.Value == "material") { el.myRohdaten.material = eachNode.InnerText; }
                    else if (attribut.Value == "note") { el.myRohdaten.note = eachNode.InnerText; }
                    else if (attribut.Value == "undersize_model") { el.myRohdaten.undersize_model = eachNode.InnerText; }
                    else if (attribut.Value == "undersize") { el.myRohdaten.undersize = eachNode.InnerText; }
                    else if (attribut.Value == "oversize") { el.myRohdaten.oversize = eachNode.InnerText; }
                    else if (attribut.Value == "collision_step") { el.myRohdaten.collision_step = eachNode.InnerText; }
                    else if (attribut.Value == "highlight") { el.myRohdaten.highlight = eachNode.InnerText; }
                    else if (attribut.Value == "draw_curves") { el.myRohdaten.draw_curves = eachNode.InnerText; }
                    else if (attribut.Value == "quantity") { el.myRohdaten.quantity = eachNode.InnerText; }
                    else if (attribut.Value == "fluid_mode") { el.myRohdaten.fluid_mode = eachNode.InnerText; }
                    else if (attribut.Value == "magazine_pot_number") { el.myRohdaten.magazine_pot_number = eachNode.InnerText; }    
                    else if (attribut.Value == "roughing_quantity") { el.myTechnologiedaten.roughing_quantity = eachNode.InnerText; }     
                    else if (attribut.Value == "semifinishing_quantity") { el.myTechnologiedaten.semifinishing_quantity = eachNode.InnerText; }     
                    else if (attribut.Value == "finishing_quantity") { el.myTechnologiedaten.finishing_quantity = eachNode.InnerText; }     
                    else if (attribut.Value == "polishing_quantity") { el.myTechnologiedaten.polishing_quantity = eachNode.InnerText; }     
                    else if (attribut.Value == "roughing_surface_quality") { el.myTechnologiedaten.roughing_surface_quality = eachNode.InnerText; }     
                    else if (attribut.Value == "semifinishing_surface_quality") { el.myTechnologiedaten.semifinishing_surface_quality = eachNode.InnerText; }     
                    else if (attribut.Value == "finishing_surface_quality") { el.myTechnologiedaten.finishing_surface_quality = eachNode.InnerText; }     
                    else if (attribut.Value == "polishing_surface_quality") { el.myTechnologiedaten.polishing_surface_quality = eachNode.InnerText; }     
                    else if (attribut.Value == "surface_quality") { el.myTechnologiedaten.surface_quality = eachNode.InnerText; }     
                    else if (attribut.Value == "roughing_oversize") { el.myTechnologiedaten.roughing_oversize = eachNode.InnerText; }     
                    else if (attribut.Value == "semifinishing_oversize") { el.myTechnologiedaten.semifinishing_oversize = eachNode.InnerText; }     
                    else if (attribut.Value == "finishing_oversize") { el.myTechnologiedaten.finishing_oversize = eachNode.InnerText; }     
                    else if (attribut.Value == "polishing_oversize") { el.myTechnologiedaten.polishing_oversize = eachNode.InnerText; }     
                    else if (attribut.Value == "other_type") { el.myTechnologiedaten.other_type = eachNode.InnerText; }     
                    else if (attribut.Value == "roughing_type") { el.myTechnologiedaten.roughing_type = eachNode.InnerText; }
                    else if (attribut.Value == "semifinishing_type") { el.myTechnologiedaten.semifinishing_type = eachNode.InnerText; }     
                    else if (attribut.Value == "finishing_type") { el.myTechnologiedaten.finishing_type = eachNode.InnerText; }     
                    else if (attribut.Value == "polishing_type") { el.myTechnologiedaten.polishing_type = eachNode.InnerText; }     
                    else if (attribut.Value == "orbit_pattern") { el.myTechnologiedaten.orbit_pattern = eachNode.InnerText; }     
                    else if (attribut.Value == "process_direction") { el.myWorkplanedaten.process_direction = eachNode.InnerText; }     
                    else if (attribut.Value == "default_axis") { el.myWorkplanedaten.default_axis = eachNode.InnerText; }     
                    else if (attribut.Value == "wpl_name") { el.myWorkplanedaten.wpl_name = eachNode.InnerText; }
                    else if (attribut.Value == "reference_workplane") { el.myWorkplanedaten.reference_workplane = eachNode.InnerText; }
                    else if (attribut.Value == "origin_pos") { el.myPositionsdaten.origin_pos = eachNode.InnerText; }     
                    else if (attribut.Value == "position_z") { el.myPositionsdaten.position_z = eachNode.InnerText; }  
                    else if (attribut.Value == "origin_position_x") { el.myPositionsdaten.origin_position_x = eachNode.InnerText; }
                    else if (attribut.Value == "origin_position_y") { el.myPositionsdaten.origin_position_y = eachNode.InnerText; }
                    else if (attribut.Value == "origin_position_z") { el.myPositionsdaten.origin_position_z = eachNode.InnerText; }
                    else if (attribut.Value == "top_position_x") { el.myPositionsdaten.top_position_x = eachNode.InnerText; }
                    else if (attribut.Value == "top_position_y") { el.myPositionsdaten.top_position_y = eachNode.InnerText; }
                    else if (attribut.Value == "top_position_z") { el.myPositionsdaten.top_position_z = eachNode.InnerText; }
                    else if (attribut.Value == "position_x") { el.myPositionsdaten.position_x = eachNode.InnerText; }  
                    else if (attribut.Value == "position_y") { el.myPositionsdaten.position_y = eachNode.InnerText; }
                    else if (attribut.Value == "displ_x") { el.myPositionsdaten.displ_x = eachNode.InnerText; }  
                    else if (attribut.Value == "displ_y") { el.myPositionsdaten.displ_y = eachNode.InnerText; }  
                    else if (attribut.Value == "displ_z") { el.myPositionsdaten.displ_z = eachNode.InnerText; }  
                    else if (attribut.Value == "angle") { el.myPositionsdaten.angle = eachNode.InnerText; }     
                    else if (attribut.Value == "radius") { el.myGeometriedaten.radius = eachNode.InnerText; }    
                    else if (attribut.Value == "width") { el.myGeometriedaten.width = eachNode.InnerText; }     
                    else if (attribut.Value == "depth") { el.myGeometriedaten.depth = eachNode.InnerText; }     
                    else if (attribut.Value == "height") { el.myGeometriedaten.height = eachNode.InnerText; }    
                    else if (attribut.Value == "heel_width") { el.myGeometriedaten.heel_width = eachNode.InnerText; }     
                    else if (attribut.Value == "heel_depth") { el.myGeometriedaten.heel_depth = eachNode.InnerText; }     
                    else if (attribut.Value == "heel_height") { el.myGeometriedaten.heel_height = eachNode.InnerText; }     
                    else if (attribut.Value == "create_heel") { el.myGeometriedaten.create_heel = eachNode.InnerText; }     
                    else if (attribut.Value == "projection_area") { el.myGeometriedaten.projection_area = eachNode.InnerText; }     
                    else if (attribut.Value == "erosion_area") { el.myGeometriedaten.erosion_area = eachNode.InnerText; }     
                    else if (attribut.Value == "cavity_depth") { el.myGeometriedaten.cavity_depth = eachNode.InnerText; }    
                    else if (attribut.Value == "chamfer_dim") { el.myGeometriedaten.chamfer_dim = eachNode.InnerText; }     
                    else if (attribut.Value == "sphere_radius") { el.myGeometriedaten.sphere_radius = eachNode.InnerText; }     
                    else if (attribut.Value == "chamfer_quadrant1") { el.myGeometriedaten.chamfer_quadrant1 = eachNode.InnerText; }     
                    else if (attribut.Value == "chamfer_quadrant2") { el.myGeometriedaten.chamfer_quadrant2 = eachNode.InnerText; }     
                    else if (attribut.Value == "face_angle") { el.myGeometriedaten.face_angle = eachNode.InnerText; }     
                    else if (attribut.Value == "face_color_idx") { el.myGeometriedaten.face_color_idx = eachNode.InnerText; }     
                    else if (attribut.Value == "totalheight") { el.myGeometriedaten.totalheight = eachNode.InnerText; }     
                    else if (attribut.Value == "heel_section") { el.myGeometriedaten.heel_section = eachNode.InnerText; }     
                    else if (attribut.Value == "heel_radius") { el.myGeometriedaten.heel_radius = eachNode.InnerText; }     
                    else if (attribut.Value == "extend_chamfer") { el.myGeometriedaten.extend_chamfer = eachNode.InnerText; }     
                    else if (attribut.Value == "section") { el.myGeometriedaten.section = eachNode.InnerText; }     
                    else if (attribut.Value == "FK_BODYID") { el.myGeometriedaten.FK_BODYID = eachNode.InnerText; }     

                    else if (attribut.Value == "process_points") 
                    {
                        // Each child of process_points adds its text as one point string, in file
                        // order. getStart1PunktInMM and getStart2PunktInMM later parse the first
                        // and last of these strings as "x,y,z" in metres.
                        foreach (XmlNode e in eachNode)
                        {
                            el.myPositionsdaten.process_points.Add(e.InnerText);      
                        }
                    } 
                }
            }
            return el;
        }      
    }

    /// <summary>
    /// Position data of an electrode, stored as metre text. Points and the angle are converted to
    /// millimetres and degrees only when requested.
    /// </summary>
    public class ElePositionsdaten
    {
        /// <summary>
        /// Created empty by the constructor. It stays empty if the electrode node has no
        /// process_points child.
        /// </summary>
        public List<String> process_points;
        public string position_x { get; set; }       //Position der Elektrodenspitze im Inneraum in Metern
        public string position_y { get; set; }       //Position der Elektrodenspitze im Inneraum in Metern
        public string position_z { get; set; }       //Position der Elektrodenspitze im Inneraum in Metern
        public string displ_x { get; set; }          //Position des Cursers im Innenraum in Metern
        public string displ_y { get; set; }          //Position des Cursers im Innenraum in Metern
        public string displ_z { get; set; }          //Position des Cursers im Innenraum in Metern
        public string origin_pos { get; set; }       //Position des Ausgangspunktes in Metern
        public string origin_position_x { get; set; }//Position des Ausgangspunktes in Metern
        public string origin_position_y { get; set; }//Position des Ausgangspunktes in Metern
        public string origin_position_z { get; set; }//Position des Ausgangspunktes in Metern
        public string top_position_x { get; set; }
        public string top_position_y { get; set; }
        public string top_position_z { get; set; }
        public string angle { get; set; }            //Winkel zum Einsenken

        public ElePositionsdaten()
        {
            process_points = new List<string>();
        }
        /// <summary>
        /// The end point is built from the three origin_position fields, not from position_x/y/z.
        /// All three must be set and parsable, or Stringparser throws.
        /// </summary>
        public Tuple<double,double,double> getEndPunktInMM()
        {
            double x = Stringparser.getDoubleFromString(origin_position_x);
            double y = Stringparser.getDoubleFromString(origin_position_y);
            double z = Stringparser.getDoubleFromString(origin_position_z);
            return convertInMillimeter(x,y,z);
        }

        /// <summary>
        /// First() throws InvalidOperationException if process_points is empty. A string that is
        /// not exactly three comma-separated numbers throws from getPointFromString.
        /// </summary>
        public Tuple<double, double, double> getStart1PunktInMM()
        {
            Tuple<double, double, double> p = Stringparser.getPointFromString(process_points.First<string>());
            return convertInMillimeter(p.Item1, p.Item2, p.Item3);
        }

        /// <summary>
        /// Uses the last process point. With only one point, this returns the same value as
        /// getStart1PunktInMM.
        /// </summary>
        public Tuple<double, double, double> getStart2PunktInMM()
        {
            Tuple<double, double, double> p = Stringparser.getPointFromString(process_points.Last<string>());   
            return convertInMillimeter(p.Item1, p.Item2, p.Item3);
        }

        /// <summary>
        /// Scales each coordinate from metres to millimetres. For example, (0.01, 0.02, 0.003)
        /// becomes (10, 20, 3).
        /// </summary>
        private Tuple<double, double, double> convertInMillimeter(double xInMeter, double yInMeter, double zInMeter)
        {
            double x = xInMeter * 1000;
            double y = yInMeter * 1000;
            double z = zInMeter * 1000;
            return new Tuple<double, double, double>(x,y,z);
        }

        public double RotationswinkelInGrad
        {
            // Converts the angle from radians to degrees and rounds to four decimals. For example,
            // "0.5" gives 0.5 × 57.29578 = 28.647889…, which rounds to 28.6479. A null angle makes
            // the parse throw.
            get { return Math.Round(Stringparser.getDoubleFromString(this.angle) * 360 / (2 * Math.PI), 4); }
        }


    }

    /// <summary>
    /// Raw general data of an electrode, all kept as text from the file. Nothing here is parsed.
    /// </summary>
    public class EleRohdaten
    {
        public string comment { get; set; }      //Kommentar
        public string name { get; set; }
        public string material { get; set; }
        public string note { get; set; }
        public string undersize_model { get; set; }
        public string undersize { get; set; }
        public string oversize { get; set; }      //Übergroße
        public string collision_step { get; set; }
        public string highlight { get; set; }
        public string draw_curves { get; set; }
        public string quantity { get; set; }          //Anzahl Elektrode
        public string fluid_mode { get; set; }
        public string magazine_pot_number { get; set; }
    }

    /// <summary>
    /// Technology data for the four machining stages: quantity, surface quality, oversize and type.
    /// The count properties on Electrode parse the quantities.
    /// </summary>
    public class EleTechnologiedaten
    {
        public string roughing_quantity { get; set; }              //Anzahl Elektroden die zum Schruppen benötigt werden
        public string semifinishing_quantity { get; set; }         //Anzahl Elektrode
        public string finishing_quantity { get; set; }
        public string polishing_quantity { get; set; }
        public string roughing_surface_quality { get; set; }
        public string semifinishing_surface_quality { get; set; }
        public string finishing_surface_quality { get; set; }
        public string polishing_surface_quality { get; set; }
        public string surface_quality { get; set; }

        public string roughing_oversize { get; set; }          //Überstehung, die mit dieser Elektrode erzeugt wird
        /// <summary>
        /// Converts each stage's oversize from metres to millimetres. For example, "0.0002" gives
        /// 0.2. The property throws if that stage's oversize was not in the file.
        /// </summary>
        public double roughing_UntermaßInMillimeter {get { return Stringparser.getDoubleFromString(this.roughing_oversize) * 1000;}}
        public string semifinishing_oversize { get; set; }    //Überstehung, die mit dieser Elektrode erzeugt wird
        public double semifinishing_UntermaßInMillimeter { get { return Stringparser.getDoubleFromString(this.semifinishing_oversize) * 1000;}}       
        public string finishing_oversize { get; set; }        //Überstehung, die mit dieser Elektrode erzeugt wird
        public double finishing_UntermaßInMillimeter { get { return Stringparser.getDoubleFromString(this.finishing_oversize) * 1000; }}        
        public string polishing_oversize { get; set; }        //Überstehung, die mit dieser Elektrode erzeugt wird
        public double polishing_UntermaßInMillimeter { get { return Stringparser.getDoubleFromString(this.polishing_oversize) * 1000;}}

        public string other_type { get; set; }
        public string roughing_type { get; set; }
        public string polishing_type { get; set; }
        public string semifinishing_type { get; set; }
        public string finishing_type { get; set; }
        public string orbit_pattern { get; set; }
    }

    /// <summary>
    /// Workplane data of an electrode, kept as raw text.
    /// </summary>
    public class EleWorkplanedaten
    {
        public string default_axis { get; set; }
        public string wpl_name { get; set; }
        public string process_direction { get; set; }
        public string reference_workplane { get; set; }
    }

    /// <summary>
    /// Root of the parsed tree. It keeps the path of the source file and the workpieces in document
    /// order.
    /// </summary>
    public class Projekt
    {
        public String Name { get; set; }                                    //Projektname
        public String Author { get; set; }                                  //Autor
        public String Kommentar { get; set; }                               //Kommentar
        public String Title { get; set; }                                   //Projekttitel
        public String SubTitle { get; set; }                                //Projektuntertitel
        public String Sender { get; set; }                                  //Sendender des Projektes
        public String Maschine { get; set; }                                //Maschinenbezeichnung
        public String ProjektAuthor { get; set; }                           //Projektautor
        /// <summary>
        /// Get-only. It is set once by the constructor to the path passed to parseVisiXML.
        /// </summary>
        public String FullFileNameXML { get; }
        public List<Werkstueck>  Werkstuecke ;       //Liste aller Werkstücke die dem Projekt angehören 

        public Projekt(String fullNameToXML)
        {
            Werkstuecke = new List<Werkstueck>();
            FullFileNameXML = fullNameToXML;
        }
        /// <summary>
        /// Counts only the direct workpieces, not groups, sets or electrodes.
        /// </summary>
        public int AnzahlWerkstücke
        {
           get{ return Werkstuecke.Count;}
        }
        /// <summary>
        /// Builds a new flat list on every read by walking workpiece → group → set → electrode in
        /// order. Changing the returned list does not change the tree, but the Electrode objects in
        /// it are the same objects as in the tree.
        /// </summary>
        public List<Electrode> getAlleElektroden
        {
            get
            {
                List<Electrode> allElectrodes = new List<Electrode>();
                foreach (Werkstueck ws in Werkstuecke)
               {
                    foreach (EDM_Group edmGp in ws.EdmGruppen)
                    {
                        foreach (EDM_Set eSet in edmGp.Edm_Sets)
                        {
                            foreach (Electrode el in eSet.Elektroden )
                            {
                                allElectrodes.Add(el);
                            }
                        }
                    }
                }
                return allElectrodes;
            }
        }
    }

    /// <summary>
    /// Parses the metre strings of the export. A point is three comma-separated numbers, and a
    /// single number always uses '.' as the decimal separator.
    /// </summary>
    static class Stringparser
    {
        /// <summary>
        /// Trims surrounding whitespace before parsing, so " 0.5 " gives 0.5. A null argument
        /// throws at Trim, and text that is not a number throws from Double.Parse.
        /// </summary>
        internal static double getDoubleFromString(string theString)
        {
            theString = theString.Trim();  //entferne angehäng White Blanks
            // A new NumberFormatInfo is used instead of the current culture, so "0.0125" parses as
            // 0.0125 even where the system culture uses a comma as decimal mark.
            NumberFormatInfo provider = new NumberFormatInfo();
            provider.NumberDecimalSeparator = ".";
            return Double.Parse(theString, provider);
        }

        internal static Tuple<double, double, double> getPointFromString(string theString)
        {
            theString = theString.Trim();  //entferne angehäng White Blanks
            // Splits on commas and drops empty entries, so "0.01,,0.02,0.03" still yields three
            // parts. Spaces around each part are trimmed later by getDoubleFromString.
            string[] substringList = theString.Split(new char[] { ',' }, StringSplitOptions.RemoveEmptyEntries);
            // Exactly three coordinates are required. Two or four parts throw, with the offending
            // string in the message.
            if (substringList.Count() != 3){throw new Exception("Ein Punkte konnte nicht aus einem String ermittelt werden: " + theString);}
            double xvalue = getDoubleFromString(substringList[0]);
            double yvalue = getDoubleFromString(substringList[1]);
            double zvalue = getDoubleFromString(substringList[2]);
            return new Tuple<double, double, double>(xvalue, yvalue, zvalue);
        }
    }
    
    /// <summary>
    /// One workpiece: its text properties, the body IDs from RK_BODYID, and its EDM groups in file
    /// order.
    /// </summary>
    public class Werkstueck
    {
        public List<String> BodyIDs;
        public List<EDM_Group> EdmGruppen;
        public String Name { get; set; }
        public String Kommentar { get; set; }
        public String BoxMin { get; set; }
        public String BoxMax { get; set; }
        public String Material { get; set; }
        public String Reference_Workplane { get; set; }
        /// <summary>
        /// Both lists are created here so the parser can append to them directly. A workpiece
        /// without those nodes keeps empty, non-null lists.
        /// </summary>
        public Werkstueck()
        {
            EdmGruppen = new List<EDM_Group>();
            BodyIDs = new List<String>();
        }
    }
}
