using DatenModell;
using System.Collections.Generic;

namespace LandeVan
{
    /// <summary>
    /// beschreibende Basisklasse für den Tastertyp
    /// </summary>
    public abstract partial class IDatenTchProbe
    {
        #region Methods

        // Taster hervorheben - alle Messpunkt highlighten
        public void TasterHighlight()
        {
            selectHighlight(1);
        }

        // Taster entheben
        public void TasterDeHighlight()
        {
            selectHighlight(0);
        }

        // Tasterhighlighting in alle Messpunkte
        private void selectHighlight(int state)
        {
            foreach (MesspunktVisi p in myMesspunkte)
            {
                p.highlightTaster(state);
            }
        }

        // Taster-Modelle aus der View entfernen
        public void deleteTasterSolids()
        {
            foreach (MesspunktVisi p in myMesspunkte)
            {
                p.deleteTaster();
            }
        }
        #endregion
        #region Constructor IDatenTchProbe

        protected IDatenTchProbe()
        {
            myMesspunkte = new List<MesspunktVisi>();
        }

        #endregion
    }
}
