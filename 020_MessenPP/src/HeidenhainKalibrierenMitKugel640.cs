using DatenModell;
using MessenPP.Heidenhain;

namespace MessenPP
{
    /// <summary>
    /// PP für die Steuerung TNC640
    /// </summary>
    public class HeidenHainKalibrierenMitKugel640 : IPP
    {
        /// <summary>
        /// PP für die Steuerung TNC640
        /// </summary>
        /// <param name="filename"></param>
        /// <param name="data"></param>
        public void export(string filename, MessProjekt data)
        {
            HeidenHainKalibrierenMitKugel.exportTNC640(filename, data);
        }
    }
}
