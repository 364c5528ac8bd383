using DatenModell;
using System.Collections.Generic;

namespace LandeVan
{
    public abstract partial class IDatenTchProbe
    {
        /// <summary>
        /// Die Messpunkte des Antastzyklus (mit ihren Taster-Solids in VISI)
        /// </summary>
        protected List<MesspunktVisi> myMesspunkte;
    }
}
