/*
 * Holds a project's header lines, footer lines and ordered tool list, and joins them into one NC
 * program. The constructor can load the default header and footer through
 * HeaderFooterReaderWriter. The insert methods place a measuring tool after, before or at the
 * start of the list. Deletion first removes each tool's operations, which also removes their probe
 * solids, and then removes the tool. The order of ListProjektWerkzeuge determines both the
 * generated code and the tree built by Projekt2Nodes.
 */
using System.Collections.Generic;
using ToolManager;
using LandeVan.Modell;

namespace LandeVan
{
    //---------------------------------------------- CLASS -------------------------------------------------------
    // Die Klasse Projekt enthält die Informationen zum VarioStudio_Projekt
    // der string  ProjektName  ist nur Dekoration beim Erstellen der DataTable (so kann die Tabelle nach der 
    // benamten Eigenschaft automatisch sortiert werden.
    // die List<Werkzeug> erstellt wie der Name schon sagt eine Liste mit den beteiligten Werkzeugen im Projekt
    // ausserdem besitzt Projekt die Funktion createCompleteNC_Code, die am Ende das Grossprojekt erstellt
    class Projekt
    {
        /// <summary>
        /// These initial lists are replaced by the constructor in both of its branches.
        /// </summary>
        public List<string> Header = new List<string>();
        public List<string> Footer = new List<string>();

        public string ProjektName;
        public List<Werkzeug> ListProjektWerkzeuge;

        //--------------------------------------------- METH -----------------------
        //dieser Konstruktor legt das Projekt wahlweise mit Standard-Header und -Footer an
        public Projekt(bool containsDefaultHeaderAndFooter)
        {
            if (containsDefaultHeaderAndFooter)
            {
                Header = HeaderFooterReaderWriter.leseStandardHeaderAusTextFile();
                Footer = HeaderFooterReaderWriter.leseStandardFooterAusTextFile();
                this.ListProjektWerkzeuge = new List<Werkzeug>();
                this.ProjektName = "Projekt: StandardVorlage";
            }
            else //then create Projekt without predefined Header, Footer
            {
                Header = new List<string>();
                Footer = new List<string>();
                this.ListProjektWerkzeuge = new List<Werkzeug>();
                this.ProjektName = "Projekt:";
            }
        }

        //--------------------------------------------- METH ----------------
        public string[] createCompleteNC_Code()
        {
            // Output order is the project header, then for each tool its header, every operation's
            // lines and its footer, then the project footer. For example, 10 header lines plus one
            // tool with 2 header lines, two operations of 5 lines each and 1 footer line, plus 5
            // footer lines, gives 10+2+10+1+5 = 28 lines.
            List<string> überlisteAllerDaten = new List<string>();
            überlisteAllerDaten.AddRange(this.Header);
            foreach (Werkzeug einWerkzeug in this.ListProjektWerkzeuge)
            {
                überlisteAllerDaten.AddRange(einWerkzeug.WerkzeugDatenHeader);
                foreach (Operation operation in einWerkzeug.ListeOperationenAmWerkzeug)
                {
                    überlisteAllerDaten.AddRange(operation.ListeOperationsDaten);
                }
                überlisteAllerDaten.AddRange(einWerkzeug.WerkzeugDatenFooter);
            }
            überlisteAllerDaten.AddRange(this.Footer);
            return überlisteAllerDaten.ToArray();
        }

        //----------------------------------------- METH-------------------
        public override string ToString()
        {
            return this.ProjektName;
        }


        //--------------------------------------------- METH ----------------------------
        public void AddMessenNachTool(Werkzeug tool, Werkzeug messWkz)
        {
            // A new list is built instead of inserting during the foreach, which would throw on a
            // modified List. Matching is by reference. If the tool appears more than once, the
            // measuring tool is added after each match; if it is absent, the order is unchanged
            // but the list is a new instance.
            List<Werkzeug> neueTools = new List<Werkzeug>();

            foreach (Werkzeug altesTool in this.ListProjektWerkzeuge)
            {
                neueTools.Add(altesTool);
                if (altesTool == tool)
                {
                    neueTools.Add(messWkz);
                }
            }
            this.ListProjektWerkzeuge = neueTools;
        }

        //--------------------------------------------- METH ----------------------------
        public void AddMessenVorTool(Werkzeug tool, Werkzeug messWkz)
        {
            // Same approach as AddMessenNachTool, except the measuring tool is placed before each
            // matching tool.
            List<Werkzeug> neueTools = new List<Werkzeug>();

            foreach (Werkzeug altesTool in this.ListProjektWerkzeuge)
            {
                if (altesTool == tool)
                {
                    neueTools.Add(messWkz);
                }
                neueTools.Add(altesTool);
            }
            this.ListProjektWerkzeuge = neueTools;
        }

        //--------------------------------------------- METH ----------------------------
        public void AddErsterNode(Werkzeug messWkz)
        {
            // Always inserts at index 0, whatever the list already holds.
            this.ListProjektWerkzeuge.Insert(0, messWkz);
        }

        //------------------------------------------ METH -----------------
        public void löscheWerkzeug(Werkzeug wkzZumLöschen)
        {
            // Operations are deleted first so their probe solids are removed while the tool is
            // still reachable.
            wkzZumLöschen.löscheAlleOperationen();
            this.ListProjektWerkzeuge.Remove(wkzZumLöschen);
        }

        //------------------------------------------ METH -----------------
        public void löscheAlleWerkzeuge()
        {
            while (this.ListProjektWerkzeuge.Count > 0)
            {
                // List.Remove takes out the first equal entry, which is this index-0 item, so the
                // count drops by one on each pass and the loop ends.
                this.löscheWerkzeug(this.ListProjektWerkzeuge[0]);
            }
        }
    }
}
