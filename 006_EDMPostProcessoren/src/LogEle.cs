/*
 * Holds the electrode instances of one logical electrode, grouped into four lists by technology
 * stage, together with position data and the set and workpiece it belongs to. Callers fill the
 * lists after construction, and AlleExemplare merges them into one list in stage order.
 * EleExemplar keeps the type, tool number, name and undersize of one instance as given. It turns
 * the undersize text into a number scaled by 1000 only when asked.
 */
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using VisiElektrodeData;

namespace EDM_PostProcessoren
{
    class LogEle
    {
        internal List<EleExemplar> Schruppelektroden;
        internal List<EleExemplar> Vorschlichtelektroden;
        internal List<EleExemplar> SchlichtElektroden;
        internal List<EleExemplar> Polierelektroden;
        internal List<ElePositionsdaten> Positionsdaten;

        internal EDM_Set MySet;
        internal Werkstueck MyWerkstück;

        /// <summary>
        /// Ctor
        /// </summary>
        /// <param name="theSet"></param>
        /// <param name="theWorkpiece"></param>
        public LogEle(EDM_Set theSet, Werkstueck theWorkpiece)
        {
            // All five lists start empty, so AlleExemplare and any Add call work before anything
            // is filled in.
            this.SchlichtElektroden = new List<EleExemplar>();
            this.Schruppelektroden = new List<EleExemplar>();
            this.Vorschlichtelektroden = new List<EleExemplar>();
            this.Polierelektroden = new List<EleExemplar>();
            this.Positionsdaten = new List<ElePositionsdaten>();
            this.MySet = theSet;
            this.MyWerkstück = theWorkpiece;
        }

        /// <summary>
        /// Gets all the electrode instances within the EDM-Set
        /// </summary>
        internal List<EleExemplar> AlleExemplare
        {
            get
            {
                // A new list is built on every read, so adding to or removing from the result
                // leaves the four stage lists unchanged.
                List<EleExemplar> alleExemplare = new List<EleExemplar>();

                // The order of these calls sets the result order: roughing, then pre-finishing,
                // finishing and polishing, each in its own insertion order.
                alleExemplare.AddRange(this.Schruppelektroden.ToArray());
                alleExemplare.AddRange(this.Vorschlichtelektroden.ToArray());
                alleExemplare.AddRange(this.SchlichtElektroden.ToArray());
                alleExemplare.AddRange(this.Polierelektroden.ToArray());
                return alleExemplare;
            }
        }
    }

    /// <summary>
    /// Class for an Electrode instance
    /// </summary>
    class EleExemplar
    {
        internal TechTyp typ;
        internal string Toolnummer;
        internal string NameVisiElektrode;
        /// <summary>
        /// Kept as raw text; it is parsed only in getUndersizeInMM.
        /// </summary>
        internal string Undersize;

        /// <summary>
        /// Ctor
        /// </summary>
        /// <param name="theTyp"></param>
        /// <param name="toolnummer"></param>
        /// <param name="name"></param>
        /// <param name="untermass"></param>
        public EleExemplar(TechTyp theTyp, string toolnummer, string name, string untermass)
        {
            this.typ = theTyp;
            this.Toolnummer = toolnummer;
            this.NameVisiElektrode = name;
            this.Undersize = untermass;
        }

        /// <summary>
        /// Transforms the string undersize form XML to a undersize in micrometer
        /// </summary>
        /// <returns></returns>
        internal double getUndersizeInMM()
        {
            NumberFormatInfo nfo = new NumberFormatInfo();
            // The decimal separator is fixed to a point, so a value such as "0.15" parses the same
            // way on any machine culture.
            nfo.NumberDecimalSeparator = ".";
            // A null undersize raises ArgumentNullException and non-numeric text raises
            // FormatException; neither is caught here.
            double value = double.Parse(this.Undersize, nfo);
            // For example, "0.15" parses to 0.15 and is returned as 150.
            return value *1000;
        }
    }
}
