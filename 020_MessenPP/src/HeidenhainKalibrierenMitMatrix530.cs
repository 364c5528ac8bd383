using DatenModell;
using MessenPP.Heidenhain;
using System;

namespace MessenPP
{
    /// <summary>
    /// PP für die Steuerung TNC530
    /// </summary>
    public class HeidenHainKalibrierenMitMatrix530 : IPP
    {
        /// <summary>
        /// PP für die Steuerung TNC530
        /// </summary>
        /// <param name="filename">String</param>
        /// <param name="data">Alle Messpunkte als Datenmodell</param>
        public void export(string filename, MessProjekt data)
        {
            HeidenHainKalibrierenMitMatrix.exportTNC530(filename, data);
        }
    }
}
