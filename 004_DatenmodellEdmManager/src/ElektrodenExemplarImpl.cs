/*
 * Models one electrode instance below a PhysElektrode: a name or RFID number, a status and a list
 * of attached documents, with material and undersize read from the parent. Setting the status to
 * Erledigt completes all children and may complete the parent, while any other status reopens a
 * completed parent.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Datenmodell_EdmManager.UnterSchnittstellen;

namespace Datenmodell_EdmManager
{
    [Serializable]
    class ElektrodenExemplarImpl : NodeImpl, EleExemplar
    {
        private String benennung;
        private String rfid_nummer;
        private AktuellerStatus status = AktuellerStatus.InArbeit;
        private List<Datei> dokumente = new List<Datei>();

        public ElektrodenExemplarImpl(string name, PhysElektrode pe)
        {
            this.benennung = name;
            this.Parent = pe;
        }

        

        #region EXP_ELEKTRODE_INTERFACE
        /// <summary>
        /// Setting the RFID number also overwrites the name, so ToString then shows the RFID.
        /// </summary>
        public string RFID_Nummer { get => rfid_nummer; set { rfid_nummer = value; benennung = value; } }
        public string Benennung { get => benennung; set => benennung = value; }

        /// <summary>
        /// Throws NullReferenceException if Parent is not a PhysElektrode.
        /// </summary>
        public string Material => (Parent as PhysElektrode).Material;

        public double Untermass => (Parent as PhysElektrode).Untermass;

        public Datei[] Dokumente => dokumente.ToArray();

        public AktuellerStatus Status
        {
            get { return this.status; }
            set
            {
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

        public bool DokumentHinzufügen(Datei file)
        {
            // Files count as duplicates when their full paths are equal as strings; a duplicate is
            // not added and false is returned.
            if (this.dokumente.FirstOrDefault(doku => doku.VollerNameMitPfad.Equals(file.VollerNameMitPfad))== null)
            {
                this.dokumente.Add(file);
                return true;
            }
            return false;
        }

        public void DokumentEntfernen(Datei file) => this.dokumente.Remove(file);

        #endregion

        #region SONSTIGES

        public override string ToString() => this.benennung;

        /// <summary>
        /// The parent's setter cascades the same way, so completion can climb all the way to the
        /// project. The Status setters only touch children that are not yet Erledigt, and a parent
        /// that is already Erledigt is skipped here, which keeps a completing parent from
        /// re-entering this method endlessly.
        /// </summary>
        private void parentStatusAnpassen()
        {
            PhysElektrode parent = this.Parent as PhysElektrode;
            if (this.status == AktuellerStatus.Erledigt)
            {
                Boolean doAllChildrenHaveStatusErled = true;
                foreach (EleExemplar ele in this.Siblings)
                {
                    if (ele.Status != AktuellerStatus.Erledigt) { doAllChildrenHaveStatusErled = false; break; }
                }
                if (doAllChildrenHaveStatusErled && parent.Status != AktuellerStatus.Erledigt)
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
