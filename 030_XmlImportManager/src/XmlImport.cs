/*
 * Imports a VISI XML export into the data model by walking the loaded document node by node. It
 * creates or updates a project, its mould plates, group comments, logical electrodes, up to four
 * physical electrodes per logical one, and their numbered exemplars. The three public entry points
 * differ only in where the target project or plate comes from. Each one loads the file, sets the
 * shared project and XML folder fields, then locks the project while XmlWalkThrough runs. Files on
 * disk are linked by searching a folder named after the XML file for subfolders and files named
 * after plates and electrodes. A list of electrode names seen in the current walk decides whether
 * an electrode is new, an update or a repeat.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Xml;
using System.IO;

using Datenmodell_EdmManager;

namespace XmlImportManager
{
    /// <summary>
    /// Diese Klasse soll die einzige sein, die von außen instanziiert werden kann.
    /// </summary>
    public static class XmlImporter
    {
        /// <summary>
        /// Each read returns a new XmlImport, so the XML folder and the electrode name list are
        /// never shared between importers obtained by separate reads.
        /// </summary>
        public static I_XmlImport CurrentImporter
        {
            get
            {
                return new XmlImport();
            }
        }
    }

    /// <summary>
    /// Schnittstellendefinition für das xml-importieren von VISI-Projekt-Daten CP-XML. Holt die Schnittstellendateien für "Projekt", "Formplatte" und "LogElektrode"
    /// </summary>
    public interface I_XmlImport
    {
        /// <summary>
        /// Creates a new project in the given database from the DICT_PROJECT root and fills it from
        /// the rest of the file.
        /// </summary>
        void ErzeugeKomplettesProjekt(string XMLFullFileName, DB myDatenbank);
        /// <summary>
        /// Adds the plates from the file to an existing project; a null project throws
        /// ArgumentNullException before the file is loaded.
        /// </summary>
        void ErzeugeEineFormplatteInVorhandenemProjekt(string XMLFullFileName, Projekt myProjekt);
        /// <summary>
        /// Adds documents, group comments and electrodes from the file to one existing plate; in
        /// this mode workpiece nodes do not create or look up plates.
        /// </summary>
        void fügeXMLZuVorhandenerFormplatteHinzu(string XMLFullFileName, Formplatte myFormplatte);
    }

    /// <summary>
    /// Implementierung der I_XmlImport-Schnittstelle
    /// </summary>
    internal class XmlImport : I_XmlImport
    {
        /// <summary>
        /// Der gerade aktuelle Kontext, in den hinein erzeugt wird
        /// </summary>
        private Projekt myProjekt;

        /// <summary>
        /// Folder next to the XML file, named like the file without its extension; set by
        /// ladeXmlDokument and searched for plate and electrode folders and files. It may not
        /// exist, and the walk reports that case only once.
        /// </summary>
        private DirectoryInfo myXmlDir;

        /// <summary>
        /// Spezielles Format, in welchem Dezimalgrade eingelesen werden (muss so speziell angegeben werden)
        /// </summary>
        private NumberFormatInfo nbfiDecimalPoint = new NumberFormatInfo();

        /// <summary>
        /// Eine Liste aller Namen, die die Logelektroden im VISI-Projekt haben. Wird benötigt, um festzustellen ob eine Elektrode mehrfach vorkommt
        /// </summary>
        private List<string> eleNamesOrdered = new List<string>();

        /// <summary>
        /// Makes oversize and blank values parse with '.' as the decimal separator and ',' as the
        /// group separator whatever the system culture is, e.g. "1,250.5" gives 1250.5.
        /// </summary>
        internal XmlImport()
        {
            nbfiDecimalPoint.NumberDecimalSeparator = ".";
            nbfiDecimalPoint.NumberGroupSeparator = ",";
        }

        /// <summary>
        /// Geht die eingegebene xml-Datei durch und extrahiert daraus alle gefundenen Knoten und verankert sie in eine andere Datenbank.
        /// </summary>
        /// <param name="XMLFullFileName">Die vollständige Adresse der xml-Datei, sowie ihr Namen mit Dateiendung</param>
        /// <param name="myDatenbank">Die Datenbank in welche die gefundenen Daten geschrieben werden sollen. Kann vorher leer sein!</param>
        public void ErzeugeKomplettesProjekt(string XMLFullFileName, DB myDatenbank)
        {
            // Loads xml
            XmlDocument myDoc = ladeXmlDokument(XMLFullFileName);

            //Projekt erstellen
            this.myProjekt = legeProjektAn(myDoc.SelectSingleNode("V_PARLIST"), myDatenbank);
            // The project is locked for the whole walk, so other code that locks the same project
            // object waits until the import is done; legeProjektAn has already thrown before this
            // point if the root is not DICT_PROJECT.
            lock (myProjekt)
            {
                XmlWalkThrough(myDoc, null);
            }
        }
        

        public void ErzeugeEineFormplatteInVorhandenemProjekt(string XMLFullFileName, Projekt currentProjekt)
        {
            if (currentProjekt == null)
                throw new System.ArgumentNullException("myProjekt");
            // Loads xml
            XmlDocument myDoc = ladeXmlDokument(XMLFullFileName);

            // The walk reads the project from this field, not from a parameter, so it must be set
            // before XmlWalkThrough runs.
            this.myProjekt = currentProjekt;
            lock (myProjekt)
            {
                XmlWalkThrough(myDoc, null);
            }
        }

        public void fügeXMLZuVorhandenerFormplatteHinzu(string XMLFullFileName, Formplatte myFormplatte)
        {
            if (myFormplatte == null)
                throw new System.ArgumentNullException("myProjekt");
            // Loads xml
            XmlDocument myDoc = ladeXmlDokument(XMLFullFileName);

            // The project is taken from the plate, so the lock is held on the same object the
            // other entry points lock for this project.
            this.myProjekt = myFormplatte.getProjekt();
            lock (myProjekt)
            {
                // Passing the plate makes every workpiece node reuse it instead of finding or
                // creating a plate by name.
                XmlWalkThrough(myDoc, myFormplatte);
            }
        }
        #region Hilfsmethoden

        /// <summary>
        /// Loads the file and records the matching document folder; it must run before the walk,
        /// because the walk and its helpers read myXmlDir.
        /// </summary>
        private XmlDocument ladeXmlDokument(string XMLFullFileName)
        {
            XmlDocument myDoc = new XmlDocument();
            try
            {
                myDoc.Load(XMLFullFileName);
            }
            catch (Exception ex)
            {
                // Any load failure, such as a missing file or malformed XML, is rethrown as a
                // general Exception wrapping the original; myXmlDir then stays unchanged.
                throw new Exception("Laden der xml-Datei fehlgeschlagen.",ex);
            }
            // The folder path is the XML path without its extension, e.g. C:\proj\A.xml gives
            // C:\proj\A; its existence is only checked later.
            this.myXmlDir = new DirectoryInfo(Directory.GetParent(XMLFullFileName) + "\\" + Path.GetFileNameWithoutExtension(XMLFullFileName));
            return myDoc;
        }

        /// <summary>
        /// Durchläuft alle Knoten des eingegebenen xml-Dokuments, sucht nach den "DICT_WORKPIECE", "DICT_EDM_GROUP" und "DICT_EDM_ELECTRODE"-Unterknoten und verarbeitet sie geeignet
        /// </summary>
        /// <param name="myDoc">Das zu durchlaufende xml-Dokument</param>
        private void XmlWalkThrough(XmlDocument myDoc, Formplatte vorgegebenePlatte)
        {
            // GetElementsByTagName returns all V_PARLIST elements at any depth in document order;
            // index 0 is the first one, the project node, so the loop starts at 1.
            XmlNodeList nodeList = myDoc.GetElementsByTagName("V_PARLIST"); //ist 1-indiziert, 0 ist myDoc selbst
            Formplatte currentPlate = vorgegebenePlatte;

            // Passed by ref to the plate and electrode helpers, so the missing-folder message box
            // appears at most once per walk.
            bool OrdnerNichtGefunden = false;

            // Reset on every walk, so duplicate detection only compares electrodes of the current
            // file.
            this.eleNamesOrdered = new List<string>();

            for (int i = 1; i < nodeList.Count; i++)
            {
                int nodeMode = lookUpNodeType(nodeList[i]);
                switch (nodeMode)
                {
                    // Any unknown dictionary value, including a second DICT_PROJECT, aborts the
                    // walk; changes already made to the project stay in place.
                    case 0:
                        //Fehler
                        throw new ApplicationException("DICT-Bennenung ungültig oder Importdatei enthält mehr als ein Projekt");
                    case 1:
                        //Dict_Workpiece
                        if (vorgegebenePlatte == null)
                        {
                            //kommt einmal von außen mit Platte oder einmal ohne Platte, nämlich falls normaler Import für ein ganzes Projekt
                            List<Datei> zugehörigeDateien = new List<Datei>();
                            // Finds or creates the plate by name, sets its comment and path, and
                            // links the files found in its folder.
                            currentPlate = erzeugeFormplatte(nodeList[i],ref OrdnerNichtGefunden);

                            // Also links files named after the plate that sit directly inside the
                            // XML folder.
                            zugehörigeDateien = sucheZugehörigeDokumente(this.myXmlDir, currentPlate.Benennung);
                            foreach (Datei d in zugehörigeDateien)
                            {
                                currentPlate.DokumentHinzufügen(d);
                            }
                        }
                        else
                        {
                            //kommt einmal von außen mit Platte oder einmal ohne Platte, nämlich falls normaler Import für eine einzelne Platte
                            List<Datei> zugehörigeDateien = new List<Datei>();
                            // In single-plate mode the plate's stored RelativerPfad is searched
                            // instead of the XML folder.
                            DirectoryInfo platteDir = new DirectoryInfo(currentPlate.RelativerPfad);
                            zugehörigeDateien = sucheZugehörigeDokumente(platteDir, currentPlate.Benennung);
                            foreach (Datei d in zugehörigeDateien)
                            {
                                currentPlate.DokumentHinzufügen(d);
                            }
                            
                        }
                        currentPlate.DokumentHinzufügen(new DateiImpl(myDoc.BaseURI.Substring(8)));  //Link zur xml-Datei einfügen

                        break;
                    // Group comments go to the plate set by the most recent workpiece node, or to
                    // the given plate.
                    case 2:
                        //Dict_EDM_GROUP
                        readGroupKomments(nodeList[i], currentPlate);
                        break;
                    case 3:
                        //Dict_EDM_SET (Elektrodensatz)
                        //wird von uns nicht verwendet
                        break;
                    case 4:
                        //Dict_EDM_ELECTRODE

                        //nodeList[i].ChildNodes beinhaltet alle Variablen abgesehen von den Exemplaren
                        erzeugeElektrodenInFormplatte(nodeList[i], currentPlate, ref OrdnerNichtGefunden);
                        break;
                    default:
                        //sollte nicht vorkommen / keine 4. Ebene, außer Exemplare innerhalb der Elektrode
                        break;
                }
            }
        }

        /// <summary>
        /// Maps the dictionary attribute to the walk's cases 1 to 4, and any other value to 0; a
        /// node without the attribute throws NullReferenceException.
        /// </summary>
        private int lookUpNodeType(XmlNode myNode)
        {
            int i = 0;
            switch (myNode.Attributes["dictionary"].Value)
            {
                case "DICT_WORKPIECE":
                    i = 1;
                    break;
                case "DICT_EDM_GROUP":
                    i = 2;
                    break;
                case "DICT_EDM_SET":
                    i = 3;
                    break;
                case "DICT_EDM_ELECTRODE":
                    i = 4;
                    break;
                default:
                    i = 0;
                    break;
            }
            return i;
        }

        /// <summary>
        /// Wird vorher aufgerufen, falls im xml-Dokument ein Projekt gefunden wird - erstellt das aktuelle Projekt mit den extrahierten Informationen
        /// </summary>
        /// <param name="myNode">Der Knoten aus dem xml-Dokument. Muss ein DICT_PROJECT-Knoten sein, sonst wird eine Exception geworfen. </param>
        /// <param name="currDB">Die Datenbank, in der das Projekt erzeugt wird.</param>
        /// <returns>Das erstellte Projektobjekt</returns>
        private Projekt legeProjektAn(XmlNode myNode, DB currDB)
        {
            // Only a root whose dictionary is DICT_PROJECT is accepted, so a file exported for a
            // single workpiece cannot create a whole project.
            if (myNode.Attributes["dictionary"].Value != "DICT_PROJECT")
            {
                throw new System.ArgumentException("Kein komplettes Projekt in xml-Datei gefunden, Daten evtl. nur von Werkstück");
            }

            string text = "";
            string kommentar = "";
            // Reads the name and comment elements; scanning stops at the first comment, so a name
            // element after it is ignored, and a missing name leaves the project name empty.
            foreach (XmlNode node in myNode.ChildNodes)
            {
                if (node.NodeType.ToString() == "Element")
                {
                    if (node.Attributes["name"].Value == "name")
                    {
                        text = node.InnerText;
                    }
                    else if (node.Attributes["name"].Value == "comment")
                    {
                        kommentar = node.InnerText;
                        break;
                    }
                }
            }
            // The project's name is the name element's text, and the document's base URI is passed
            // along with it.
            Projekt neuesProj= currDB.erzeugeProjekt(text, myNode.BaseURI);
            neuesProj.Beschreibung = "VISI-importiertes Projekt (aus XML)";
            neuesProj.Kommentar = kommentar;
            return neuesProj;
        }

        /// <summary>
        /// Wird vorher aufgerufen, falls im xml-Dokument ein Werkstück gefunden wird - erstellt die aktuelle Formplatte mit den extrahierten Informationen
        /// </summary>
        /// <param name="myNode">Der DICT_WORKPIECE-Knoten aus dem xml-Dokument.</param>
        /// <param name="OrdnerNichtGefunden">(vorher false) wird auf true gesetzt, falls kein Ordner mit dem Namen der Platte gefunden wird (also (noch) keine platteninternen Dateien gefunden werden können)</param>
        /// <returns>Das erstellte bzw. bereits vorhandene Formplattenobjekt</returns>
        private Formplatte erzeugeFormplatte(XmlNode myNode, ref bool OrdnerNichtGefunden)
        {
            string platteName = "";
            string kommentar = "";
            
            // Same scan as in legeProjektAn: it stops at the comment element.
            foreach (XmlNode node in myNode.ChildNodes)
            {
                if (node.NodeType.ToString() == "Element")
                {
                    if (node.Attributes["name"].Value == "name")
                    {
                        platteName = node.InnerText;
                    }
                    else if (node.Attributes["name"].Value == "comment")
                    {
                        kommentar = node.InnerText;
                        break;
                    }
                }
            }
            // The plate is looked up by exact name and created only if absent, so importing the
            // same workpiece again updates that plate's comment and links instead of adding a
            // second plate.
            if (this.myProjekt.AlleFormplatten.FirstOrDefault(plate => plate.Benennung == platteName) == null)
            {
                this.myProjekt.erstelleFormplatte(platteName);
            }
            Formplatte currentPlate = this.myProjekt.AlleFormplatten.First(plate => plate.Benennung == platteName);
            currentPlate.Kommentar = kommentar;

            //Dateien einlesen
            List<Datei> zugehörigeDateien = new List<Datei>();
            // When the XML folder is missing, the plate keeps its current path and no files are
            // linked.
            if (!this.myXmlDir.Exists)
            {
                if (!OrdnerNichtGefunden)
                {
                    System.Windows.Forms.MessageBox.Show("Die Erwartete Ordnerstruktur wurde nicht oder teilweise nicht gefunden.\nEinige Knoten können nicht mit Dateien verknüpft werden.", "Fehlermeldung");
                    OrdnerNichtGefunden = true;
                }
            }
            else
            {
                // If the XML folder itself is named like the plate (ignoring case), it is the
                // plate's folder; otherwise the first subfolder at any depth with that name is
                // used.
                if (myXmlDir.Name.Equals(platteName, StringComparison.CurrentCultureIgnoreCase))
                {
                    currentPlate.RelativerPfad = myXmlDir.FullName;
                    zugehörigeDateien = sucheZugehörigeDokumente(myXmlDir, platteName);
                }
                else
                {
                    try
                    {
                        // GetDirectories returns an empty array when nothing matches, so indexing
                        // [0] throws IndexOutOfRangeException, which is handled below as a missing
                        // folder.
                        DirectoryInfo platteDir = myXmlDir.GetDirectories(platteName, System.IO.SearchOption.AllDirectories)[0];
                        currentPlate.RelativerPfad = platteDir.FullName;
                        zugehörigeDateien = sucheZugehörigeDokumente(platteDir, platteName);
                    }
                    catch (IndexOutOfRangeException)
                    {
                        if (!OrdnerNichtGefunden)
                        {
                            System.Windows.Forms.MessageBox.Show("Die Erwartete Ordnerstruktur wurde nicht oder teilweise nicht gefunden.\nEinige Knoten können nicht mit Dateien verknüpft werden.", "Fehlermeldung");
                            OrdnerNichtGefunden = true;
                        }
                    }
                }
            }
            foreach (Datei d in zugehörigeDateien)
            {
                currentPlate.DokumentHinzufügen(d);
            }
            return currentPlate;
        }

        /// <summary>
        /// Wird vorher aufgerufen, falls im xml-Dokument eine Gruppe gefunden wird - fügt Gruppenname und Kommentar der aktuellen Formplatte hinzu
        /// </summary>
        /// <param name="myNode">Der Knoten aus dem xml-Dokument. Ist ein DICT_EDM_GROUP-Knoten</param>
        /// <param name="currentPlate">Die aktuelle Formplatte, der der Gruppenkommentar zugeordnet wird.</param>
        private void readGroupKomments(XmlNode myNode, Formplatte currentPlate)
        {
            string groupName = "";
            string kommentar = "";
            
            foreach (XmlNode node in myNode.ChildNodes)
            {
                if (node.NodeType.ToString() == "Element")
                {
                    if (node.Attributes["name"].Value == "name")
                    {
                        groupName = node.InnerText;
                    }
                    else if (node.Attributes["name"].Value == "comment")
                    {
                        kommentar = node.InnerText;
                        break;
                    }
                }
            }
            // Stores one string per group, e.g. name G1 and comment top give "G1: top"; a missing
            // comment gives "G1: ".
            currentPlate.GruppenKommentare.Add(groupName + ": " + kommentar);
        }

        /// <summary>
        /// Sucht das Verzeichnis aimDir nach allen Dateien, die "name" in ihrem Namen enthalten und gibt sie in einer Liste zurück
        /// </summary>
        /// <param name="aimDir">Das Verzeichnis, in dem gesucht werden soll</param>
        /// <param name="name">Der Name, nach dem gesucht werden soll</param>
        /// <returns>Die Liste aller gefundenen Dateien</returns>
        private List<Datei> sucheZugehörigeDokumente(DirectoryInfo aimDir, string name)
        {
            List<Datei> returnList = new List<Datei>();

            // A missing folder yields an empty list instead of an exception.
            if (!(aimDir.Exists))
            {
                return returnList;
            }
            try
            {
                FileInfo aimFile = new FileInfo(name);
                // The pattern name.* matches files named name, a dot and any extension, e.g.
                // P1.pdf and P1.step, but not P10.pdf.
                FileInfo[] allDokumentfiles = aimDir.GetFiles(name + ".*");
                foreach (FileInfo f in allDokumentfiles)
                {
                    Datei d = new DateiImpl(f);
                    returnList.Add(d);
                }
            }
            catch (Exception)   //falls kein Datei mit dem name existiert, wird returnList leer zurückgegeben, dann im xml-Dokument evtl. abweichender Namen für Platte
            {
                // Any search error, such as invalid characters in the name, also yields an empty
                // list.
                return returnList;
            }
            return returnList;
        }

        /// <summary>
        /// Wird vorher aufgerufen, falls im xml-Dokument ein DICT_EDM_ELECTRODE-Knoten gefunden wird - erstellt dafür die gewünschten Logeleobjekte
        /// </summary>
        /// <param name="myNode">Der Knoten aus dem xml-Dokument, welcher direkt auf den Elektrodenknoten zeigt</param>
        /// <param name="curPlate">Die aktuelle Formplatte, der der aktuell bearbeitete Elektrodenknoten zugeordnet wird.</param>
        /// <param name="OrdnerNichtGefunden">(vorher üblicherweise false) wird auf true gesetzt, falls kein Ordner mit dem Namen der Platte gefunden wird (also (noch) keine platteninternen Dateien gefunden werden können)</param>
        private void erzeugeElektrodenInFormplatte(XmlNode myNode, Formplatte curPlate, ref bool OrdnerNichtGefunden)
        {
            if (curPlate == null)
            {
                return;
            }

            // Reading the node also appends its name to eleNamesOrdered, which the next step needs
            // for its duplicate counts.
            ElektrodenKnotenInfo eleInfo = extrahiereInfosAusEleKnoten(myNode);

            #region Elektrode erzeugen/updaten
            if (eleInfo == null)
            {
                return;
            }

            else
            {
                // Returns null when a logical electrode with this name already exists and the name
                // was seen before in this walk; then no physical electrodes are touched.
                LogElektrode currEle = this.erzeugeOderUpdateLogischeElektrode(curPlate, eleInfo, ref OrdnerNichtGefunden);

                if (currEle == null)
                {
                    return;
                }

                // die vier PhysEles und ihre ElektrodenExemplare erzeugen / updaten
                if (eleInfo.hatSchrupp)
                {
                    // Each stage flagged in the node gets a physical electrode named after the
                    // logical one plus a suffix: -R roughing, -SF semi-finishing, -F finishing, -P
                    // polishing. For example, E1 gives E1-R.
                    this.erzeugeOderUpdateEinePhysEleMitExemplaren(currEle, eleInfo.name + "-R", eleInfo, ElektrodenTyp.Schruppen);
                }
                else
                {
                    // A stage that is no longer flagged removes the physical electrode with that
                    // suffix, so re-importing keeps the stages in step with the XML.
                    PhysElektrode deletePhysEle = currEle.AllePhysEles.FirstOrDefault(pe => pe.Benennung.Equals(eleInfo.name + "-R"));
                    if (deletePhysEle != null)
                    {
                        currEle.löschePhysElektrode(deletePhysEle.ID);
                    }
                }
                if (eleInfo.hatVorSchlicht)
                {
                    this.erzeugeOderUpdateEinePhysEleMitExemplaren(currEle, eleInfo.name + "-SF", eleInfo, ElektrodenTyp.Vorschlichten);
                }
                else
                {
                    PhysElektrode deletePhysEle = currEle.AllePhysEles.FirstOrDefault(pe => pe.Benennung.Equals(eleInfo.name + "-SF"));
                    if (deletePhysEle != null)
                    {
                        currEle.löschePhysElektrode(deletePhysEle.ID);
                    }
                }
                if (eleInfo.hatSchlicht)
                {
                    this.erzeugeOderUpdateEinePhysEleMitExemplaren(currEle, eleInfo.name + "-F", eleInfo, ElektrodenTyp.Schlichten);
                }
                else
                {
                    PhysElektrode deletePhysEle = currEle.AllePhysEles.FirstOrDefault(pe => pe.Benennung.Equals(eleInfo.name + "-F"));
                    if (deletePhysEle != null)
                    {
                        currEle.löschePhysElektrode(deletePhysEle.ID);
                    }
                }
                if (eleInfo.hatPolisch)
                {
                    this.erzeugeOderUpdateEinePhysEleMitExemplaren(currEle, eleInfo.name + "-P", eleInfo, ElektrodenTyp.Polieren);
                }
                else
                {
                    PhysElektrode deletePhysEle = currEle.AllePhysEles.FirstOrDefault(pe => pe.Benennung.Equals(eleInfo.name + "-P"));
                    if (deletePhysEle != null)
                    {
                        currEle.löschePhysElektrode(deletePhysEle.ID);
                    }
                }
            }
            #endregion

            return;
        }

        /// <summary>
        /// Durchsucht den eingegebenen xml-Knoten nach allen vorhandenen eigenschaftsrelevanten Feldern und gibt sie zurück. 
        /// </summary>
        /// <param name="myNode">Der Knoten, der direkt auf den Benutzerdefinierten-Elektrodeninfoknoten zeigt</param>
        /// <returns>bei erfolgreicher arbeit kriegt man das neuerzeugte ElektrodenInfoObjekt, ansonsten ein leeres</returns>
        private ElektrodenKnotenInfo extrahiereInfosAusEleKnoten(XmlNode myNode)
        {
            // Starts from defaults, so absent fields stay false, zero or empty; this method never
            // returns null.
            ElektrodenKnotenInfo eleInfo = new ElektrodenKnotenInfo();
            foreach (XmlNode node in myNode.ChildNodes)
            {
                if (node.NodeType.ToString() == "Element")
                {
                    switch (node.Attributes["name"].Value)
                    {
                        case "comment":
                            eleInfo.comment = node.InnerText;
                            break;
                        case "name":
                            eleInfo.name = node.InnerText;
                            // Every name is recorded before its electrode is created, so the
                            // counts in erzeugeOderUpdateLogischeElektrode include the current
                            // node.
                            eleNamesOrdered.Add(node.InnerText);
                            break;
                        case "DK_DB_KEY_Origin":
                            eleInfo.dbKeyOrigin = node.InnerText;
                            break;
                        case "material":
                            eleInfo.ElektrodenMaterial = node.InnerText;
                            break;
                        case "roughing_quantity":
                            // Counts use int.Parse with the current culture; non-numeric text
                            // throws FormatException and aborts the walk.
                            eleInfo.schruppCount = int.Parse(node.InnerText);
                            break;
                        case "semifinishing_quantity":
                            eleInfo.vorSchlCount = int.Parse(node.InnerText);
                            break;
                        case "finishing_quantity":
                            eleInfo.schlCount = int.Parse(node.InnerText);
                            break;
                        case "polishing_quantity":
                            eleInfo.polishCount = int.Parse(node.InnerText);
                            break;
                        case "roughing_oversize":
                            // Decimals use the fixed '.' format from the constructor, e.g. "0.15"
                            // parses to 0.15 on any system culture.
                            eleInfo.schruppOversize = double.Parse(node.InnerText, nbfiDecimalPoint);
                            break;
                        case "semifinishing_oversize":
                            eleInfo.vorSchlOversize = double.Parse(node.InnerText, nbfiDecimalPoint);
                            break;
                        case "finishing_oversize":
                            eleInfo.schlOversize = double.Parse(node.InnerText, nbfiDecimalPoint);
                            break;
                        case "polishing_oversize":
                            eleInfo.polishOversize = double.Parse(node.InnerText, nbfiDecimalPoint);
                            break;
                        case "roughing_type":
                            // Only the trimmed text "1" marks a stage as present; any other value
                            // leaves the flag false.
                            if (node.InnerText.Trim() == "1")
                            {
                                eleInfo.hatSchrupp = true;
                            }
                            break;
                        case "semifinishing_type":
                            if (node.InnerText.Trim() == "1")
                            {
                                eleInfo.hatVorSchlicht = true;
                            }
                            break;
                        case "finishing_type":
                            if (node.InnerText.Trim() == "1")
                            {
                                eleInfo.hatSchlicht = true;
                            }
                            break;
                        case "polishing_type":
                            if (node.InnerText.Trim() == "1")
                            {
                                eleInfo.hatPolisch = true;
                            }
                            break;
                        case "width":
                            // The XML width is stored as the blank length and depth as the blank
                            // width; height and total height map directly.
                            eleInfo.rohling_Länge = double.Parse(node.InnerText, nbfiDecimalPoint);
                            break;
                        case "depth":
                            eleInfo.rohling_Breite = double.Parse(node.InnerText, nbfiDecimalPoint);
                            break;
                        case "height":
                            eleInfo.rohling_Höhe = double.Parse(node.InnerText, nbfiDecimalPoint);
                            break;
                        case "totalheight":
                            eleInfo.rohling_Gesamthöhe = double.Parse(node.InnerText, nbfiDecimalPoint);
                            break;
                        default:
                            break;
                    }
                }
            }
            return eleInfo;
        }

        /// <summary>
        /// Finds or creates the logical electrode for eleInfo on the plate; for new electrodes it
        /// also sets the folder path and links files.
        /// </summary>
        private LogElektrode erzeugeOderUpdateLogischeElektrode(Formplatte curPlate, ElektrodenKnotenInfo eleInfo, ref bool OrdnerNichtGefunden)
        {
            int anzahl = 0;
            // anzahl counts the recorded names equal to the name without stars or with one
            // trailing star. For example, after E1 and then E1*, the second node gives anzahl 2,
            // so its files are searched as E1_2.*.
            anzahl = eleNamesOrdered.Count(eleName => eleName.Equals(eleInfo.name.Replace("*",string.Empty))); //evtl. Sterne im Namen!
            anzahl += eleNamesOrdered.Count(eleName => eleName.Equals(eleInfo.name.Replace("*", string.Empty) + "*"));
            // Existing electrodes are matched by the unstripped name, so E1 and E1* are separate
            // logical electrodes.
            LogElektrode neueLogEle = curPlate.AlleLogischenElektroden.FirstOrDefault(plateEles => plateEles.Benennung == (eleInfo.name));
            if (neueLogEle != null)
            {
                // An existing electrode is updated only on the first occurrence of its exact name
                // in this walk; a repeated name returns null, so the values from the first node
                // stay.
                if (eleNamesOrdered.Count(eleName => eleName.Equals(eleInfo.name)) == 1)
                {
                    setzeWerteAusEleInfo(eleInfo, neueLogEle);
                }
                else
                {
                    return null;
                }
            }
            else
            {
                // New electrodes get their values and, when a folder is found, a path and files;
                // updates never change the path or the linked files.
                neueLogEle = curPlate.erstelleLogischeElektrode(eleInfo.name, eleInfo.dbKeyOrigin);
                setzeWerteAusEleInfo(eleInfo, neueLogEle);


                if (!(this.myXmlDir.Exists))
                {
                    if (!OrdnerNichtGefunden)
                    {
                        System.Windows.Forms.MessageBox.Show("Die Erwartete Ordnerstruktur wurde nicht oder teilweise nicht gefunden.\nEinige Knoten können nicht mit Dateien verknüpft werden.", "Fehlermeldung");
                        OrdnerNichtGefunden = true;
                    }
                }
                else
                {
                    
                    // Searches the XML folder at any depth for a subfolder named like the
                    // electrode without stars; the first match is used.
                    DirectoryInfo[] zugehörigerOrdnerArray = this.myXmlDir.GetDirectories(eleInfo.name.Replace("*",string.Empty), System.IO.SearchOption.AllDirectories);
                    if (zugehörigerOrdnerArray.Length >= 1)
                    {
                        neueLogEle.RelativerPfad = zugehörigerOrdnerArray[0].FullName;
                    }
                    else
                    {
                        if (!OrdnerNichtGefunden)
                        {
                            System.Windows.Forms.MessageBox.Show("Die Erwartete Ordnerstruktur wurde nicht oder teilweise nicht gefunden.\nEinige Knoten können nicht mit Dateien verknüpft werden.", "Fehlermeldung");
                            OrdnerNichtGefunden = true;
                        }
                    }
                    if (zugehörigerOrdnerArray.Length >= 1)
                    {
                        List<Datei> zugehörigeDateien = new List<Datei>();
                        // Repeated names use numbered files, e.g. anzahl 3 searches E1_3.*, while
                        // a first occurrence searches E1.*.
                        if (anzahl > 1)
                        {
                            zugehörigeDateien = sucheZugehörigeDokumente(zugehörigerOrdnerArray[0], eleInfo.name.Replace("*", string.Empty) + "_" + anzahl);
                        }
                        else
                        {
                            zugehörigeDateien = sucheZugehörigeDokumente(zugehörigerOrdnerArray[0], eleInfo.name.Replace("*", string.Empty));
                        }
                        foreach (Datei d in zugehörigeDateien)
                        {
                            neueLogEle.DokumentHinzufügen(d);
                        }
                    }
                }
                
            }

            return neueLogEle;
        }

        /// <summary>
        /// Copies the comment, the four oversizes and the blank dimensions; only the blank
        /// dimensions are multiplied by 1000, e.g. 0.05 becomes 50.
        /// </summary>
        private static void setzeWerteAusEleInfo(ElektrodenKnotenInfo eleInfo, LogElektrode neueLogEle)
        {
            neueLogEle.Kommentar = eleInfo.comment;
            neueLogEle.Untermass_Schruppen = eleInfo.schruppOversize;
            neueLogEle.Untermass_Vorschlichten = eleInfo.vorSchlOversize;
            neueLogEle.Untermass_Schlichten = eleInfo.schlOversize;
            neueLogEle.Untermass_Polieren = eleInfo.polishOversize;
            neueLogEle.Rohling_Breite = eleInfo.rohling_Breite * 1000;
            neueLogEle.Rohling_Laenge = eleInfo.rohling_Länge * 1000;
            neueLogEle.Rohling_Hoehe = eleInfo.rohling_Höhe * 1000;
            neueLogEle.Rohling_Gesamthoehe = eleInfo.rohling_Gesamthöhe * 1000;
        }

        /// <summary>
        /// Creates or updates one physical electrode so that its exemplar count matches the stage
        /// count from the XML, then sets its material and oversize.
        /// </summary>
        private PhysElektrode erzeugeOderUpdateEinePhysEleMitExemplaren(LogElektrode curLogEle, string physEleName, ElektrodenKnotenInfo eleInfo, ElektrodenTyp typ)
        {
            int anzAllerExemplareEinerPhysEle = 0;
            double untermass = 0;
            // Only the four stage types set values here; any other type leaves the count and
            // oversize at 0.
            switch (typ)
            {
                case ElektrodenTyp.Schruppen:
                    anzAllerExemplareEinerPhysEle = eleInfo.schruppCount;
                    untermass = eleInfo.schruppOversize;
                    break;
                case ElektrodenTyp.Vorschlichten:
                    anzAllerExemplareEinerPhysEle = eleInfo.vorSchlCount;
                    untermass = eleInfo.vorSchlOversize;
                    break;
                case ElektrodenTyp.Schlichten:
                    anzAllerExemplareEinerPhysEle = eleInfo.schlCount;
                    untermass = eleInfo.schlOversize;
                    break;
                case ElektrodenTyp.Polieren:
                    anzAllerExemplareEinerPhysEle = eleInfo.polishCount;
                    untermass = eleInfo.polishOversize;
                    break;
            }

            PhysElektrode currPhysEle = null;

            // A new physical electrode gets exemplars numbered from 1, e.g. count 2 for E1-R gives
            // E1-R-1 and E1-R-2; a count of zero or less creates none.
            if ((currPhysEle = curLogEle.AllePhysEles.FirstOrDefault(PhysE => PhysE.Benennung.Equals(physEleName))) == null)
            {
                currPhysEle = curLogEle.erstellePhysElektrode(physEleName, typ);
                for (int i = 1; i <= anzAllerExemplareEinerPhysEle; i++)
                {
                    string exemplarName = physEleName + "-" + i;
                    currPhysEle.erstelleElektrodenExemplar(exemplarName);
                }
            }
            // Surplus exemplars are removed one at a time, and only those with no documents and
            // status ImWerkzeugkasten are chosen; when none qualifies, a message shows the surplus
            // and trimming stops.
            while (currPhysEle.AlleElektrodenExemplare.Length > anzAllerExemplareEinerPhysEle)
            {
                //überzählige Exemplare löschen, wenn existent
                EleExemplar deleteEle = currPhysEle.AlleElektrodenExemplare.FirstOrDefault(exemplar => exemplar.Dokumente.Length == 0 && exemplar.Status == AktuellerStatus.ImWerkzeugkasten);
                if (deleteEle == null)
                {
                    System.Windows.Forms.MessageBox.Show("Bei der Elektrode " + currPhysEle.Benennung + " hat sich die Anzahl der Exemplare verringert.\nEs kann jedoch kein leeres Standardexemplar gelöscht werden!\nBitte überzählige Exemplare (" + (currPhysEle.AlleElektrodenExemplare.Length - anzAllerExemplareEinerPhysEle) + ") manuell löschen.");
                    break;
                }
                else
                {
                    currPhysEle.löscheEleExemplar(deleteEle.ID);
                }
            }
            int i2 = 1;
            // Fills gaps by trying the names -1, -2 and so on, creating only names not yet
            // present. For example, count 3 with -1 and -3 existing creates only -2.
            while (currPhysEle.AlleElektrodenExemplare.Length < anzAllerExemplareEinerPhysEle)
            {
                //neue erzeugen, wenn nicht vorhanden
                string Exemplarname = physEleName + "-" + i2;
                EleExemplar neuesExemplar = currPhysEle.AlleElektrodenExemplare.FirstOrDefault(exemplar => exemplar.Benennung.Equals(Exemplarname));
                if (neuesExemplar == null)
                {
                    currPhysEle.erstelleElektrodenExemplar(Exemplarname);
                }
                i2++;
            }

            // Material and oversize are overwritten on every import, for new and existing physical
            // electrodes alike.
            currPhysEle.Material = eleInfo.ElektrodenMaterial;
            currPhysEle.Untermass = untermass;

            return currPhysEle;
        }
#endregion
    }
}
