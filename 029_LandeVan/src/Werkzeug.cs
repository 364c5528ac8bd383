/*
 * Models a project tool: a name, header and footer NC lines placed around its operations, and the
 * operation list. Operations are deleted through löscheOperation, so each operation's probe solids
 * are removed before it leaves the list. MessWerkzeug adds a probe and takes its name from that
 * probe; its second constructor shares the lists of an existing tool.
 */
using System.Collections.Generic;
using ToolManager;

namespace LandeVan
{
    //------------------------------------------------ CLASS --------------------------------
    // diese Klasse liegt in Projekt (als DataGrid in Werkzeuge) und im DataGrid Operationen als alle Operationen am Werkzeug 
    // Es besteht aus dem Werkzeugnamen, dieser sollte übereinstimmen mit dem string MyDatenSatz.WKZ in der Individual_Data_Dokumentation
    class Werkzeug
    {
        public string WerkzeugName;
        /// <summary>
        /// Written before this tool's operations in Projekt.createCompleteNC_Code, and the footer
        /// lines after them.
        /// </summary>
        public List<string> WerkzeugDatenHeader;
        public List<string> WerkzeugDatenFooter;
        public List<Operation> ListeOperationenAmWerkzeug;

        //------------------------------------------------------METH -----
        public Werkzeug()
        {
            this.WerkzeugDatenHeader = new List<string>();
            this.WerkzeugDatenFooter = new List<string>();
            this.ListeOperationenAmWerkzeug = new List<Operation>();

        }
        //------------------------------------------ METH -----------------
        public void löscheAlleOperationen()
        {
            while (this.ListeOperationenAmWerkzeug.Count > 0)
            {
                // löscheOperation removes the first equal entry, which is this index-0 item, so
                // the count drops on every pass.
                this.löscheOperation(this.ListeOperationenAmWerkzeug[0]);
            }
        }

        //------------------------------------------ METH -----------------
        public void löscheOperation(Operation zuLöschendeOP)
        {
            // A null argument does nothing.
            if (zuLöschendeOP != null)
            {
                zuLöschendeOP.deleteTasterSolids();
                this.ListeOperationenAmWerkzeug.Remove(zuLöschendeOP);
            }
        }

        //----------------------------------------- METH-------------------
        public override string ToString()
        {
            return this.WerkzeugName;
        }
    }

    class MessWerkzeug : Werkzeug
    {
        public ITaster myTaster; 
        //--------------------------------------------- CON --------------------
        public MessWerkzeug(ITaster current)
            : base()
        {
            this.myTaster = current;
            // The tool name is taken from the probe, so current must not be null.
            this.WerkzeugName = current.TasterName;
        }
        
        //--------------------------------------------- CON --------------------                
        public MessWerkzeug(ITaster current, Werkzeug werkzeug):base()
        {            
            this.myTaster = current;
            this.WerkzeugName = current.TasterName;                       
            // These are reference assignments, so both tools share the same header, footer and
            // operation lists, and changes through either tool appear in both. The empty lists
            // created by base() are discarded.
            this.WerkzeugDatenHeader = werkzeug.WerkzeugDatenHeader;
            this.WerkzeugDatenFooter = werkzeug.WerkzeugDatenFooter;
            this.ListeOperationenAmWerkzeug = werkzeug.ListeOperationenAmWerkzeug;
        }
    }
}
