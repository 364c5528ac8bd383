/*
 * Holds the values read from one electrode node of the XML: name, comment, origin key, material,
 * which of four machining stages are present, and the piece count and oversize per stage, plus the
 * blank dimensions. Fields the node lacks keep false, zero or an empty string.
 */
namespace XmlImportManager
{
    internal class ElektrodenKnotenInfo
    {
        public ElektrodenKnotenInfo()
        {
        }

        internal bool hatSchrupp;
        internal bool hatVorSchlicht;
        internal bool hatSchlicht;
        internal bool hatPolisch;
        internal string name = string.Empty;
        internal string comment = string.Empty;
        internal string dbKeyOrigin = string.Empty;

        internal string ElektrodenMaterial = string.Empty;

        internal int schruppCount;
        internal int vorSchlCount;
        internal int schlCount;
        internal int polishCount;
        internal double schruppOversize;
        internal double vorSchlOversize;
        internal double schlOversize;
        internal double polishOversize;

        /// <summary>
        /// Blank dimensions as parsed from the XML; they are multiplied by 1000 only when copied to
        /// a logical electrode.
        /// </summary>
        internal double rohling_Länge;
        internal double rohling_Breite;
        internal double rohling_Höhe;
        internal double rohling_Gesamthöhe;
    }
}
