/*
 * Models an operation of a parsed NC program: its raw lines, its tool, its workplane and optional
 * probing data, exposed through INCKomponent. Subclasses switch off the tool and plane-call
 * requirements for dummies, for zero-point operations taken from a table and for calls of an
 * external program. The external-program call builds its lines from a control-specific template.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace LandeVan.Modell
{
    class Operation : INCKomponent
    {
        public String OperationsName;
        /// <summary>
        /// The base constructor sets this and BrauchtPlaneCall to true, and each subclass clears
        /// both.
        /// </summary>
        public bool BrauchtTool { get; protected set; }
        public Werkzeug WerkzeugDerOP;
        public bool BrauchtPlaneCall { get; protected set; }
        public WorkPlaneKomponente WorkplaneDerOP;
        public bool hatRadiusKorrektur = false;
        public List<String> ListeOperationsDaten;

        /// <summary>
        /// Optional probing data; the highlight and delete methods act only when it also implements
        /// IHaveSolids.
        /// </summary>
        public IDatenTchProbe myDaten;

        /// <summary>
        /// Ctor for NC_Parser
        /// </summary>
        public Operation()
        {
            ListeOperationsDaten = new List<String>();
            BrauchtTool = true;
            BrauchtPlaneCall = true;
        }

        /// <summary>
        /// Replaces all stored lines with the given array while keeping the same list instance.
        /// </summary>
        public void OperationsdatenAustauschen(String[] neueDaten)
        {
            ListeOperationsDaten.Clear();
            ListeOperationsDaten.AddRange(neueDaten);
        }

        public void highlightTasterSolids()
        {
            if (myDaten != null && myDaten is IHaveSolids)
            {
                (myDaten as IHaveSolids).TasterHighlight();
            }
        }

        public void dehighlightTasterSolids()
        {
            if (myDaten != null && myDaten is IHaveSolids)
            {
                (myDaten as IHaveSolids).TasterDeHighlight();
            }
        }

        public void deleteTasterSolids()
        {
            if (myDaten != null && myDaten is IHaveSolids)
            {
                (myDaten as IHaveSolids).deleteTasterSolids();
            }
        }

        public override string ToString()
        {
            // WerkzeugDerOP may be null, in which case the text ends after "T - ".
            return OperationsName + ": T - " + WerkzeugDerOP?.WerkzeugName;
        }

        #region INCKomponent

        public string[] AlleZeilen()
        {
            return ListeOperationsDaten.ToArray();
        }

        public void AddZeile(String dieZeile)
        {
            ListeOperationsDaten.Add(dieZeile);
        }

        #endregion INCKomponent

        /// <summary>
        /// True only when a tool is set that is neither a MessWerkzeug nor a Werkzeugdummy.
        /// </summary>
        public bool IstFräsOperation
        {
            get
            {
                if (this.WerkzeugDerOP == null) return false;
                if (this.WerkzeugDerOP is MessWerkzeug) return false;
                if (this.WerkzeugDerOP is Werkzeugdummy) return false;
                return true;
            }
        }
    }

    #region OperationenMitSpeziellenEigenschaften

    /// <summary>
    /// Holds no lines. AddZeile and AlleZeilen hide the base versions with new, and because the
    /// class re-lists INCKomponent, calls through the interface use these empty versions. Calls
    /// through an Operation reference still use the base list.
    /// </summary>
    class OperationsDummy : Operation, INCKomponent
    {
        public OperationsDummy()
        {
            BrauchtTool = false;
            BrauchtPlaneCall = false;
        }

        #region INCKomponent

        new public void AddZeile(String dieZeile)
        {
        }
        new public String[] AlleZeilen()
        {
            return new String[0];
        }

        #endregion INCKomponent
    }

    class OperationsNullPunktAusTabelle : Operation, INCKomponent
    {
        public OperationsNullPunktAusTabelle()
        {
            BrauchtTool = false;
            BrauchtPlaneCall = false;
        }
    }

    class OperationsCallExternesProgramm : Operation, INCKomponent
    {
        /// <summary>
        /// Placeholder in the template lines that is replaced by the external program's file name.
        /// </summary>
        private const String Keyword = "#externesFile";
        private String fileNameExternesProgramm;
        private PPS control;
        protected VorlagenTexte.VorlagenListe myVorlagen = VorlagenTexte.VorlagenListe.Liste;

        public OperationsCallExternesProgramm(String filenameExtProg, PPS currentControl)
        {
            BrauchtTool = false;
            BrauchtPlaneCall = false;
            fileNameExternesProgramm = filenameExtProg;
            control = currentControl;
            // The lines are built from the fields assigned above, before WerkzeugDerOP is set.
            this.erzeugeDaten();
            this.WerkzeugDerOP = new Werkzeugdummy();
        }

        private void erzeugeDaten()
        {
            ListeOperationsDaten.Clear();

            // Only the file name without its directory is used; for example, a path ending in
            // Sub1.h gives "Sub1.h".
            string FullPath = System.IO.Path.GetFileName(fileNameExternesProgramm);
            // Copies each line of the PGMCall template for the chosen control, replacing every
            // occurrence of the placeholder.
            List<String> VorlagenAusExtProg = myVorlagen.getText(control, VorlagenArt.PGMCall).ToList();
            foreach (var line in VorlagenAusExtProg)
            {
                string thisLine;
                if (line.Contains(Keyword))
                {
                    thisLine = line.Replace(Keyword, FullPath);
                }
                else
                {
                    thisLine = line;
                }
                this.AddZeile(thisLine);
            }
            this.OperationsName = "Aufruf ext. Programm: " + FullPath;
        }
    }

    #endregion OperationenMitSpeziellenEigenschaften
}
