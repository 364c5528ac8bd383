/*
 * Represents a logical electrode below a Formplatte. Its children are physical electrodes, and it
 * stores comments, undersize values for four machining stages, blank dimensions and three file
 * lists. An origin key is fixed at construction. Status follows the same two-way rule as the other
 * nodes: Erledigt is pushed down, and the parent plate is then completed or reopened.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Datenmodell_EdmManager.UnterSchnittstellen;

namespace Datenmodell_EdmManager
{
    [Serializable]
    class LogischeElektrodeImpl : NodeImpl, LogElektrode
    {
        #region FELDER
        private String benennung;
        private String kommentar;
        /// <summary>
        /// Undersize and blank values are plain doubles without range checks; they stay 0 until
        /// set.
        /// </summary>
        private double untermass_schruppen;
        private double untermass_vorschlichten;
        private double untermass_schlichten;
        private double untermass_polieren;
        /// <summary>
        /// The properties use ae and oe spellings while these fields keep the umlauts; only the
        /// field names end up in the saved file.
        /// </summary>
        private double rohling_Länge;
        private double rohling_Breite;
        private double rohling_Höhe;
        private double rohling_Gesamthoehe;
        private AktuellerStatus status = AktuellerStatus.InArbeit;
        private List<Datei> dokumente = new List<Datei>();
        private List<Datei> messprogramme = new List<Datei>();
        private List<Datei> fräsprogramme = new List<Datei>();
        #endregion

        public LogischeElektrodeImpl(String name, Formplatte f, String DB_Key_Origin)
        {
            this.benennung = name;
            // Only the constructor sets the origin key, because its setter is private.
            this.DB_Key_Origin = DB_Key_Origin;
            this.Parent = f;
        }

        #region LOGELEKTRODEN_INTERFACE
        public String Benennung { get => benennung; set => benennung = value; }

        public String Kommentar { get => kommentar; set => kommentar = value; }

        /// <summary>
        /// Not set by the constructor, so it is null until a caller assigns it.
        /// </summary>
        public String RelativerPfad { get; set; }

        public String DB_Key_Origin { get; private set; }

        public Datei[] Dokumente => dokumente.ToArray();

        public Datei[] FräsProgramme => fräsprogramme.ToArray();

        public Datei[] MessProgramme => messprogramme.ToArray();

        public AktuellerStatus Status
        {
            get { return this.status; }
            set
            {
                // Completing this electrode completes every unfinished physical electrode, and
                // through their setters their exemplars, before the plate is checked.
                this.status = value;
                if (this.status == AktuellerStatus.Erledigt)
                {
                    foreach (IHaveStatus i in this.Children)
                    {
                        if (i.Status != AktuellerStatus.Erledigt) { i.Status = AktuellerStatus.Erledigt; }
                    }
                }
                parentStatusAnpassen();
            }
        }

        /// <summary>
        /// Returns false without adding when a file with the same full path is already attached;
        /// the three lists are checked independently.
        /// </summary>
        public Boolean DokumentHinzufügen(Datei file)
        {
            if (this.dokumente.FirstOrDefault(doku => doku.VollerNameMitPfad.Equals(file.VollerNameMitPfad)) == null)
            {
                this.dokumente.Add(file);
                return true;
            }
            return false;
        }

        public Boolean MessprogrammHinzufügen(Datei file)
        {
            if (this.messprogramme.FirstOrDefault(mess => mess.VollerNameMitPfad.Equals(file.VollerNameMitPfad)) == null)
            {
                this.messprogramme.Add(file);
                return true;
            }
            return false;
        }

        public Boolean FräsprogrammHinzufügen(Datei file)
        {
            if (this.fräsprogramme.FirstOrDefault(fräs => fräs.VollerNameMitPfad.Equals(file.VollerNameMitPfad)) == null)
            {
                this.fräsprogramme.Add(file);
                return true;
            }
            return false;
        }

        /// <summary>
        /// Removal goes through List.Remove, which uses the object's Equals rather than the
        /// full-path comparison used when adding, so a separate Datei with the same path may not be
        /// removed.
        /// </summary>
        public void DokumentEntfernen(Datei file) => this.dokumente.Remove(file);

        public void MessprogrammEntfernen(Datei file) => this.messprogramme.Remove(file);

        public void FräsprogrammEntfernen(Datei file) => this.fräsprogramme.Remove(file);

        /// <summary>
        /// Creates the physical electrode with this node as parent and registers it as a child, so
        /// AllePhysEles and the status cascade include it.
        /// </summary>
        public PhysElektrode erstellePhysElektrode(String name, ElektrodenTyp typ)
        {
            PhysElektrodeImpl physEle = new PhysElektrodeImpl(name, this, typ);
            this.addChild(physEle);
            return physEle;
        }

        /// <summary>
        /// Returns only the children that are PhysElektrode, as a new array on each call.
        /// </summary>
        public PhysElektrode[] AllePhysEles
        {
            get
            {
                List<PhysElektrode> ListeAllePhysEle = new List<PhysElektrode>();
                foreach (Node n in this.Children)
                {
                    if (n is PhysElektrode) { ListeAllePhysEle.Add((PhysElektrode)n); }
                }
                return ListeAllePhysEle.ToArray();
            }
        }

        public Double Untermass_Schruppen { get => untermass_schruppen; set => untermass_schruppen = value; }

        public Double Untermass_Vorschlichten { get => untermass_vorschlichten; set => untermass_vorschlichten = value; }

        public Double Untermass_Schlichten { get => untermass_schlichten; set => untermass_schlichten = value; }

        public Double Untermass_Polieren { get => untermass_polieren; set => untermass_polieren = value; }

        public Double Rohling_Laenge { get => rohling_Länge; set => rohling_Länge = value; }

        public Double Rohling_Breite { get => rohling_Breite; set => rohling_Breite = value; }

        public Double Rohling_Hoehe { get => rohling_Höhe; set => rohling_Höhe = value; }

        public Double Rohling_Gesamthoehe { get => rohling_Gesamthoehe; set => rohling_Gesamthoehe = value; }
        #endregion

        #region SONSTIGES

        public override string ToString() => this.benennung;

        public void löschePhysElektrode(String physEleID) => this.deleteChild(physEleID);

        /// <summary>
        /// Runs after every status change. If all sibling logical electrodes are Erledigt, the
        /// plate is completed, which may in turn complete the project. A status other than Erledigt
        /// copied onto a completed plate reopens it, and through the plate's setter the project
        /// too.
        /// </summary>
        private void parentStatusAnpassen()
        {
            Formplatte parent = this.Parent as Formplatte;
            if (this.status == AktuellerStatus.Erledigt)
            {
                Boolean doAllSiblingsHaveStatusErled = true;
                foreach (LogElektrode x in this.Siblings)
                {
                    if (x.Status != AktuellerStatus.Erledigt) { doAllSiblingsHaveStatusErled = false; break; }
                }
                // Example: with electrodes A and B, completing A leaves the plate unchanged while
                // B is open; completing B then completes the plate.
                if (doAllSiblingsHaveStatusErled && parent.Status != AktuellerStatus.Erledigt)
                {
                    parent.Status = AktuellerStatus.Erledigt;
                }
            }
            else
            {
                if (parent.Status == AktuellerStatus.Erledigt)
                {
                    parent.Status = this.status;
                }
            }
        }
        #endregion
    }
}
