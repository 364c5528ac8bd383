/*
 * Holds the raw NC lines of a reset-position block as an INCKomponent and returns them in the
 * order they were added.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace LandeVan.Modell
{
    class Rückstellung : INCKomponent
    {
        private List<String> Codezeile;

        public Rückstellung()
        {
            Codezeile = new List<string>();
        }

        #region INCKomponent

        public void AddZeile(string dieZeile)
        {
            Codezeile.Add(dieZeile);
        }

        /// <summary>
        /// Overload for appending several lines at once; it is not part of INCKomponent.
        /// </summary>
        internal void AddZeile(String[] dieZeilen)
        {
            Codezeile.AddRange(dieZeilen);
        }

        public string[] AlleZeilen()
        {
            return Codezeile.ToArray();
        }

        #endregion INCKomponent

        public override String ToString()
        {
            return "Rückstellung";
        }
    }
}
