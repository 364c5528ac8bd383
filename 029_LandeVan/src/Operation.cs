/*
 * Represents one operation under a tool: a display name, a tool name and its lines of NC text,
 * which the project concatenates into the full program. It may reference a data entry. When that
 * entry also implements IHaveSolids, the three Taster methods forward highlight, dehighlight and
 * delete to it; otherwise they do nothing.
 */
using System.Collections.Generic;

namespace LandeVan
{


    //--------------------------------------- CLASS -----------------------------------------
    // Diese Klasse liegt als ListViewItem in der Tabelle DataGrid Operationen am Werkzeug
    // Sie besteht aus zwei Eigenschaften string-Names
    // myDaten ist die Referenz auf den Eintrag in der Oberflächendatenbank zu dieser Operation
    class Operation
    {
        public string OperationsName;
        public string OperationsWerkzeug;
        public bool hatRadiusKorrektur = false;
        /// <summary>
        /// Copied in order into the project output, between the owning tool's header and footer
        /// lines.
        /// </summary>
        public List<string> ListeOperationsDaten;
        public IDatenTchProbe myDaten = null;
        //-----------------------------------------
        public Operation()
        {
            this.ListeOperationsDaten = new List<string>();
        }

        //---------------------------------------------- METH -----------------------
        public void OperationsdatenAustauschen(string[] neueDaten)
        {
            // The list is cleared and refilled rather than replaced, so every holder of this same
            // list instance sees the new lines.
            this.ListeOperationsDaten.Clear();
            this.ListeOperationsDaten.AddRange(neueDaten);
        }
        //--------------------------------------------- METH ----------------
        public void highlightTasterSolids()
        {
            // An entry that does not implement IHaveSolids is ignored.
            if (this.myDaten != null && this.myDaten is IHaveSolids)
            {
                (this.myDaten as IHaveSolids).TasterHighlight();
            }
        }
        //--------------------------------------------- METH ------------------
        public void dehighlightTasterSolids()
        {
            if (this.myDaten != null && this.myDaten is IHaveSolids)
            {
                (this.myDaten as IHaveSolids).TasterDeHighlight();
            }
        }
        //--------------------------------------------- METH ----------------
        public void deleteTasterSolids()
        {
            // Called by Werkzeug.löscheOperation before the operation is removed from its tool.
            if (this.myDaten != null && this.myDaten is IHaveSolids)
            {
                (this.myDaten as IHaveSolids).deleteTasterSolids();
            }
        }

        //----------------------------------------- METH-------------------
        public override string ToString()
        {
            // Used as the text of this operation's tree item.
            return this.OperationsName;
        }
    }
}
