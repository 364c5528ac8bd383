using System.Collections.Generic;
using System.Linq;
using ZENLELIN.Utility;

namespace LandeVan.Modell
{
    /// <summary>
    /// Was der NC_Parser aus einem NC-Programm liest: Header, Komponenten, Footer, Projektnullpunkt und Steuerung
    /// </summary>
    internal class DatenAusNCProgramm
    {
        public string Filename { get; set; }
        public List<string> ProjektHeader { get; } = new List<string>();
        public List<string> ProjektFooter { get; } = new List<string>();
        public List<INCKomponent> Komponentenliste { get; } = new List<INCKomponent>();
        public ProjektNullPunkt ProjektWorkplane { get; set; }
        public PPS Steuerung { get; set; }

        /// <summary>
        /// Eingeschwenkt ist eine Arbeitsebene, deren Z-Achse nicht die Z-Achse des Projektnullpunktes ist
        /// </summary>
        public bool IsMultiAxis
        {
            get { return Komponentenliste.OfType<WorkPlaneKomponente>().Any(wp => !wp.zcz.sindDoubleGleichMitToleranz(1, 3)); }
        }
    }
}
