using DatenModell;
using MessenPP.Heidenhain;

namespace MessenPP
{
    /// <summary>
    /// PP für die Steuerung TNC530
    /// </summary>
    public class HeidenHainKalibrierenMitKugel530 : IPP
    {
        /// <summary>
        /// PP für die Steuerung TNC530
        /// </summary>
        /// <param name="filename"></param>
        /// <param name="data"></param>
        public void export(string filename, MessProjekt data)
        {
            HeidenHainKalibrierenMitKugel.exportTNC530(filename, data);
        }
    }
}
