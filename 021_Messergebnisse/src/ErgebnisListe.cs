/*
 * Keeps an ordered list of Ergebnis measurement results and raises DataChanged after each Add,
 * AddRange or Clear so listeners can refresh. Read-only statistics walk the list: whether every
 * result is in tolerance, the largest and average deviation, and the extreme upper and lower
 * tolerances. Only the private list is marked as a data member, so it alone is stored when
 * ErgebnisReaderWriter serializes an instance.
 */
using ZENLELIN.BaseGeo;
using System;
using System.Collections.Generic;
using System.Linq;

namespace Messergebnisse
{
    [System.Runtime.Serialization.DataContractAttribute]
    public class ErgebnisListe
    {
        /// <summary>
        /// Serialized by DataContractSerializer even though it is private; the event has no
        /// DataMember attribute and is not part of the stored contract.
        /// </summary>
        [System.Runtime.Serialization.DataMemberAttribute]
        private List<Ergebnis> myErgebnisListe;

        public event EventHandler DataChanged;

        public ErgebnisListe()
        {
            myErgebnisListe = new List<Ergebnis>();
        }

        public Ergebnis[] Ergebnisse
        {
            // ToArray returns a new array, so callers can reorder or replace its elements without
            // touching the stored list.
            get { return myErgebnisListe.ToArray(); }
        }

        /// <summary>
        /// fügt ein Ergebnis der Liste hinzu
        /// </summary>
        public void Add(Ergebnis ErgebnisToAdd)
        {
            // Null entries are dropped silently and raise no DataChanged.
            if (ErgebnisToAdd == null) return;
            myErgebnisListe.Add(ErgebnisToAdd);
            if (DataChanged != null) DataChanged(this, EventArgs.Empty);
        }

        /// <summary>
        /// fügt einen Array an Ergebnissen der Liste hinzu
        /// </summary>
        public void AddRange(Ergebnis[] ErgebnissArrayToAdd)
        {
            myErgebnisListe.AddRange(ErgebnissArrayToAdd);
            if (DataChanged != null) DataChanged(this, EventArgs.Empty);
        }

        /// <summary>
        /// löscht alle Ergebnisse aus der Liste
        /// </summary>
        public void Clear()
        {
            myErgebnisListe.Clear();
            if (DataChanged != null) DataChanged(this, EventArgs.Empty);
        }


        /// <summary>
        /// Returns true for an empty list, since no entry can fail the check.
        /// </summary>
        public bool sindAllePunkteGrün()
        {
            foreach (Ergebnis curErg in myErgebnisListe)
            {
                if (!curErg.IstInToleranz) return false;
            }
            return true;
        }

        public double getGrößteAbweichung()
        {
            // Starts at 0, so an empty list yields 0 and the result is never below 0.
            double mod = 0;
            foreach (Ergebnis curErg in myErgebnisListe)
            {
                if (curErg.AbstandIstPunktFlächeZumSollPunktAlsBetrag > mod)
                {
                    mod = curErg.AbstandIstPunktFlächeZumSollPunktAlsBetrag;
                }
            }

            return mod;
        }

        public double getMittelDerAbweichung()
        {
            double modMitte = 0;
            foreach (Ergebnis curErg in myErgebnisListe)
            {
                modMitte += curErg.AbstandIstPunktFlächeZumSollPunktAlsBetrag;
            }

            // On an empty list this is 0.0 / 0, which yields double.NaN rather than throwing.
            return modMitte / myErgebnisListe.Count;
        }

        public double getGrößteTolOben()
        {
            // Seeded with the first entry rather than 0, so a list of only negative values still
            // returns its maximum; an empty list gives 0.
            double tolO = myErgebnisListe.Count > 0 ? myErgebnisListe[0].ToleranzOben : 0;
            foreach (Ergebnis curErg in myErgebnisListe)
            {
                if (curErg.ToleranzOben > tolO)
                {
                    tolO = curErg.ToleranzOben;
                }
            }

            return tolO;
        }

        public double getGrößteTolUnten()
        {
            // Keeps the smallest ToleranzUnten: for -0.05 and -0.2 the loop returns -0.2. An empty
            // list gives 0.
            double tolU = myErgebnisListe.Count > 0 ? myErgebnisListe[0].ToleranzUnten : 0;
            foreach (Ergebnis curErg in myErgebnisListe)
            {
                if (curErg.ToleranzUnten < tolU)
                {
                    tolU = curErg.ToleranzUnten;
                }
            }

            return tolU;
        }
    }
}
