using DatenModell;
using MessenPP.Heidenhain;
using System;

namespace MessenPP
{
    /// <summary>
    /// PP für die Steuerung TNC640
    /// </summary>
    public class HeidenHainKalibrierenMitMatrix640 : IPP
    {
        /// <summary>
        /// PP für die Steuerung TNC640
        /// </summary>
        /// <param name="filename">String</param>
        /// <param name="data">Alle Messpunkte als Datenmodell</param>
        public void export(string filename, MessProjekt data)
        {
            HeidenHainKalibrierenMitMatrix.exportTNC640(filename, data);
        }
    }
}
