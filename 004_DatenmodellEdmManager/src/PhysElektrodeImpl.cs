/*
 * Represents a physical electrode below a LogElektrode. It holds a name, material, undersize,
 * electrode type and three file lists, and its children are electrode exemplars. Exemplars read
 * material and undersize from here instead of keeping their own. Status changes push Erledigt down
 * to the exemplars and complete or reopen the logical electrode.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Datenmodell_EdmManager.UnterSchnittstellen;

namespace Datenmodell_EdmManager
{
    [Serializable]
    class PhysElektrodeImpl : NodeImpl, PhysElektrode
    {
        private String benennung;
        private String material;
        private double untermass;
        /// <summary>
        /// Set by the constructor and changeable afterwards through Typ.
        /// </summary>
        private ElektrodenTyp myTyp;
        private AktuellerStatus status = AktuellerStatus.InArbeit;
        private List<Datei> fräsprogramme = new List<Datei>();
        private List<Datei> messprogramme = new List<Datei>();
        private List<Datei> dokumente = new List<Datei>();


        /// <summary>
        /// Parent is set here, but the node is only registered as a child when it is created
        /// through erstellePhysElektrode.
        /// </summary>
        public PhysElektrodeImpl(String name, LogElektrode le, ElektrodenTyp typ)
        {
            this.benennung = name;
            this.Parent = le;
            myTyp = typ;
        }

        #region PHYSELEKTRODE_INTERFACE

        public String Benennung { get => benennung; set => benennung = value; }

        public Datei[] Dokumente => this.dokumente.ToArray();

        public Datei[] FräsProgramme => this.fräsprogramme.ToArray();

        public Datei[] MessProgramme => this.messprogramme.ToArray();

        public AktuellerStatus Status
        {
            get { return this.status; }
            set
            {
                // Example: completing a physical electrode with exemplars E1 (InArbeit) and E2
                // (Erledigt) sets only E1, since E2 is already done; E1's upward check then finds
                // this node already Erledigt.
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
        /// The new exemplar is given this node as parent and added as a child, so it takes part in
        /// the status checks and listings.
        /// </summary>
        public EleExemplar erstelleElektrodenExemplar(string name)
        {
            ElektrodenExemplarImpl eleExemplar = new ElektrodenExemplarImpl(name, this);
            this.addChild(eleExemplar);
            return eleExemplar;
        }

        /// <summary>
        /// Keeps only the children that are EleExemplar, in a new array on each call.
        /// </summary>
        public EleExemplar[] AlleElektrodenExemplare
        {
            get
            {
                List<EleExemplar> ListeAllePhysEle = new List<EleExemplar>();
                foreach (Node n in this.Children)
                {
                    if (n is EleExemplar) { ListeAllePhysEle.Add((EleExemplar)n); }
                }
                return ListeAllePhysEle.ToArray();
            }
        }

        /// <summary>
        /// Changing material or undersize here is seen at once by every exemplar, because they read
        /// these values through their parent.
        /// </summary>
        public String Material { get => material; set => material = value; }

        public Double Untermass { get => untermass; set => untermass = value; }

        public ElektrodenTyp Typ { get => myTyp; set => myTyp = value; }

        /// <summary>
        /// Duplicates are found by equal full-path strings; in that case the method returns false
        /// and leaves the list unchanged.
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

        /// <summary>
        /// The milling and measuring lists are kept separately, so one file can be in both.
        /// </summary>
        public Boolean FräsprogrammHinzufügen(Datei file)
        {
            if (this.fräsprogramme.FirstOrDefault(fräs => fräs.VollerNameMitPfad.Equals(file.VollerNameMitPfad)) == null)
            {
                this.fräsprogramme.Add(file);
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

        public void DokumentEntfernen(Datei file) => this.dokumente.Remove(file);

        public void FräsprogrammEntfernen(Datei file) => this.fräsprogramme.Remove(file);

        public void MessprogrammEntfernen(Datei file) => this.messprogramme.Remove(file);

        #endregion

        #region SONSTIGES

        public override string ToString() => this.benennung;

        public void löscheEleExemplar(String EleExempID) => this.deleteChild(EleExempID);

        /// <summary>
        /// Mirrors the other nodes' upward check. If all sibling physical electrodes are Erledigt,
        /// the logical electrode is completed. Any other status copied onto a completed logical
        /// electrode reopens it, and that change travels on to the plate and the project.
        /// </summary>
        private void parentStatusAnpassen()
        {
            LogElektrode parent = this.Parent as LogElektrode;
            if (this.status == AktuellerStatus.Erledigt)
            {
                Boolean doAllChildrenHaveStatusErled = true;
                foreach (PhysElektrode ele in this.Siblings)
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
