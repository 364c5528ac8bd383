/*
 * Project node holding a name, description, relative path, comment, status and document list, and
 * creating, finding and deleting Formplatte children. Formplatten are stored as NodeImpl children,
 * so AlleFormplatten and the lookups by name or ID all filter the child list. Setting Status to
 * Erledigt pushes that status onto each direct child.
 */
using Datenmodell_EdmManager.UnterSchnittstellen;
using System;
using System.Collections.Generic;
using System.Linq;

namespace Datenmodell_EdmManager
{
    [Serializable]
    class ProjektImpl : NodeImpl, Projekt
    {

        #region property field declaration
        private String benennung;
        private String relativerPfad;
        private String kommentar;
        private String beschreibung = String.Empty;

        /// <summary>
        /// A new project starts as InVorbereitung.
        /// </summary>
        private AktuellerStatus status = AktuellerStatus.InVorbereitung;
        #endregion
        private List<Datei> dokumente = new List<Datei>();

        public ProjektImpl(String projektName)
        { 
            // Null or empty names are rejected; whitespace-only names pass.
            if (projektName == null || projektName.Equals(String.Empty))
            {
                throw new ArgumentNullException("projektName", "Projektname muss einen Wert erhalten");
            }
            this.benennung = projektName;
        }
        
        /// <summary>
        /// Same name check as the other constructor; RelPfad is stored as given, null included.
        /// </summary>
        public ProjektImpl(String projektName, String RelPfad)
        {
            if (projektName == null || projektName.Equals(String.Empty))
            {
                throw new ArgumentNullException("projektName", "Projektname muss einen Wert erhalten");
            }
            this.benennung = projektName;
            this.relativerPfad = RelPfad;
        }

        public Formplatte[] AlleFormplatten
        {
            get
            {
                List<Formplatte> f = new List<Formplatte>();
                // Children is a snapshot copy; children that are not Formplatte are skipped, and
                // the result keeps insertion order.
                foreach (Node x in this.Children)
                {
                    if (x is Formplatte)
                    {
                        f.Add((Formplatte)x);
                    }

                }
                return f.ToArray();
            }
        }

        public string Beschreibung
        {
            get { return beschreibung; }
            set { beschreibung = value; }
        }
        public string Benennung
        {
            get { return this.benennung; }
            set 
            {
                // An empty string is ignored and the old name kept; a null value throws
                // NullReferenceException from value.ToString().
                if(!value.ToString().Equals(String.Empty))
                    this.benennung = value; 
            }
        }
        public string RelativerPfad
        {
            get { return relativerPfad; }
            set { this.relativerPfad = value; }
        }
        public string Kommentar
        {
            get { return kommentar;}
            set { this.kommentar = value;}
        }
        public AktuellerStatus Status
        {
            get
            {
                return this.status;
            }
            set
            {
                this.status = value;
                // Only Erledigt cascades, and only to direct children; each child's own setter
                // decides whether it passes the status further down. Other values leave children
                // unchanged.
                if (status == AktuellerStatus.Erledigt)
                {
                    // The foreach casts every child to IHaveStatus, so a child without that
                    // interface throws InvalidCastException here.
                    foreach (IHaveStatus x in this.Children)
                    {
                        if (x.Status != AktuellerStatus.Erledigt)
                        {
                            x.Status = AktuellerStatus.Erledigt;
                        }
                    }
                }
            }
        }
        public Datei[] Dokumente
        {
            // Returns a copy, so adding or removing goes only through DokumentHinzufügen and
            // DokumentEntfernen.
            get { return this.dokumente.ToArray(); }
        }
      
        public bool DokumentHinzufügen(Datei file)
        {
            // Duplicates are judged by VollerNameMitPfad, not by reference: a second Datei with
            // the same full path returns false and leaves the list unchanged.
            if (dokumente.FirstOrDefault(doku => doku.VollerNameMitPfad.Equals(file.VollerNameMitPfad)) == null)
            {
                this.dokumente.Add(file);
                return true;
            }
            return false;
        }
        public void DokumentEntfernen(Datei file)
        {
            // Remove uses the Datei's Equals, which need not match the path comparison used when
            // adding.
            this.dokumente.Remove(file);
        }

        public Formplatte erstelleFormplatte(String name)
        {
            // The FormplatteImpl receives this project in its constructor and is then added as a
            // child, which sets its Parent to this.
            FormplatteImpl platteTemp = new FormplatteImpl(name, this);
            this.addChild(platteTemp);
            return platteTemp;
        }

        public override String ToString()
        {
            // Any conversion of the project to text shows its Benennung.
            return this.Benennung;
        }

        public object[] showDetails(object sender)
        {
            // Returns two entries in fixed order: index 0 is Beschreibung, index 1 is Benennung.
            return new List<object>(){this.beschreibung,this.Benennung}.ToArray();
        }

        public void löscheFormplatte(string FormplattenID)
        {
            // Removes the child with this ID; an unknown ID changes nothing.
            this.deleteChild(FormplattenID);
        }


        public Formplatte getFormplatteByName(string name)
        {
            // Returns the first exact, case-sensitive name match or null; names are not kept
            // unique, so with duplicates the earliest added wins.
            return AlleFormplatten.FirstOrDefault(platte => platte.Benennung.Equals(name));
        }
        public Formplatte getFormplatteByID(string id)
        {
            // Returns null when no Formplatte has this ID.
            return AlleFormplatten.FirstOrDefault(platte => platte.ID.Equals(id));
        }
    }

   
}
