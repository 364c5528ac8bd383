/*
 * Keeps one measurement project: a list of measurement points, an undersize value fixed at
 * construction, the active probe, and CAD references that are excluded from serialization. Adding,
 * deleting or clearing points goes through methods that raise dataChanged afterwards.
 * MesspunktListe hands out the live list, so changes made through it raise no event. Deleting a
 * point or clearing the list first removes each affected point's probe via deleteTaster.
 */
using System;
using System.Collections.Generic;
using ToolManager;
using ZENLELIN.Utility;
using VISICAD;
using ZENLELIN.Utility.Datenmodell_VISI;
using System.Windows;

namespace DatenModell
{
    /// <summary>
    /// Enthält alle Daten die für ein Messprojekt gespeichert werden müssen
    /// </summary>
    [Serializable()]
    public class MessProjekt : DependencyObject
    {
        private List<Messpunkt> messpunktListe;
        /// <summary>
        /// Stays 0 unless the internal constructor sets it; no member changes it later.
        /// </summary>
        private double berechnetes_Untermaß;

        /// <summary>
        /// Raised with this as sender and null event arguments.
        /// </summary>
        public event EventHandler dataChanged;

        ITaster currentTaster;

        [NonSerialized()]
        public VISIBody Elektrodenbody;

        [NonSerialized()]
        public object entityList;

        public ITaster CurrentTaster
        {
            get
            {
                // With no probe set, the standard probe from TasterMagazin is returned but not
                // stored, so each read fetches it again.
                if (currentTaster == null)
                {
                    return TasterMagazin.getStandardTaster();
                }
                else
                {
                    return currentTaster;
                }
            }

            set
            {
                currentTaster = value;
            }
        }

        /// <summary>
        /// Überträgt Nullpunktname nach Fanuc-Tab. Vorab gesetztes Pluszeichen +
        /// bei Datumverschiebung bewirkt Verschiebung.
        /// Änderung des NPT-Tabnamen erfolgt in der ReadTableNamesFromMachine Methode der GCodeMachine Klasse
        /// </summary>
        public string Nullpunktname = "";       

        public MessProjekt()
        {
            messpunktListe = new List<Messpunkt>();
        }

        internal MessProjekt(double untermaß)
        {
            messpunktListe = new List<Messpunkt>();
            berechnetes_Untermaß = untermaß;
        }

        public virtual void addMesspunkt(Messpunkt mp)
        {
            // A null point is ignored and raises no event; the same point may be added more than
            // once.
            if (mp == null)
            {
                return;
            }

            this.messpunktListe.Add(mp);

            if (dataChanged != null)
            {
                dataChanged(this, null);
            }
        }

        public void deleteMesspunkt(Messpunkt mp)
        {
            // A null mp throws here before the list is touched. Remove drops only the first
            // occurrence, and the event fires even when mp was not in the list.
            mp.deleteTaster();

            this.messpunktListe.Remove(mp);

            if (dataChanged != null)
            {
                dataChanged(this, null);
            }
        }

        public Messpunkt[] getMesspunkte()
        {
            // Returns a copy, so later list changes do not show in the array.
            return this.messpunktListe.ToArray();
        }

        public List<Messpunkt> MesspunktListe
        {
            get
            {
                return this.messpunktListe;
            }
        }

        public bool HatMesspunkte
        {
            get
            {
                return this.messpunktListe.Count > 0;
            }
        }

        public int AnzahlMesspunkte
        {
            get
            {
                return this.messpunktListe.Count;
            }
        }

        public double Berechnetes_Untermaß
        {
            get
            {
                return this.berechnetes_Untermaß;
            }
        }

        public virtual void löscheAlleMesspunkte()
        {
            foreach (Messpunkt p in this.messpunktListe)
            {
                p.deleteTaster();
            }

            // The list is cleared only after every probe is removed; the event fires once, even
            // for an empty list.
            this.messpunktListe.Clear();

            if (dataChanged != null)
            {
                dataChanged(this, null);
            }
        }
    }
}
