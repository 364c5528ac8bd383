/*
 * Represents a plate node under a Projekt whose children are logical electrodes. It holds a name,
 * relative path, comments and four separate file lists for documents and for milling, measuring
 * and sinking programs. Status changes run both ways: Erledigt is pushed down to every unfinished
 * child, and parentStatusAnpassen then completes or reopens the project depending on the sibling
 * plates.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Datenmodell_EdmManager.UnterSchnittstellen;

namespace Datenmodell_EdmManager
{
    [Serializable]
    class FormplatteImpl : NodeImpl, Formplatte
    {
        #region ValuesForRandomStringGenerator
        /// <summary>
        /// Static, so it is shared by all plates and not written into the serialized data.
        /// </summary>
        static Random r = new Random();
        #endregion

        private String name;
        private String relPfad;
        private String kommentar;
        private List<String> gruppenKommentare = new List<string>();
        /// <summary>
        /// New plates start as InVorbereitung, whereas electrodes and exemplars start as InArbeit.
        /// </summary>
        private AktuellerStatus status = AktuellerStatus.InVorbereitung;
        private List<Datei> fräsprogramme = new List<Datei>();
        private List<Datei> messprogramme = new List<Datei>();
        private List<Datei> senkprogramme = new List<Datei>();
        private List<Datei> dokumente = new List<Datei>();

        public FormplatteImpl(String benennung, Projekt p)
        {
            this.name = benennung;
            this.Parent = p;
        }

        
        #region FORMPLATTE_INTERFACE
        public String Benennung { get => name; set => name = value; }

        public String RelativerPfad { get => relPfad; set => relPfad = value; }

        public String Kommentar { get => kommentar; set => kommentar = value; }

        /// <summary>
        /// The getter hands out the stored list itself, so callers edit the plate's comments in
        /// place; the setter replaces the list and accepts null.
        /// </summary>
        public List<String> GruppenKommentare { get => gruppenKommentare; set => gruppenKommentare = value; }

        /// <summary>
        /// Filters Children by type and builds a fresh array on each call, so children that are not
        /// electrodes are skipped and the array can be changed freely.
        /// </summary>
        public LogElektrode[] AlleLogischenElektroden
        {
            get
            {
                List<LogElektrode> ListeLogischeEle = new List<LogElektrode>();
                foreach (Node n in this.Children)
                {
                    if (n is LogElektrode) { ListeLogischeEle.Add((LogElektrode)n); }
                }
                return ListeLogischeEle.ToArray();
            }
        }

        public Datei[] Dokumente => dokumente.ToArray();

        public Datei[] FräsProgramme => this.fräsprogramme.ToArray();

        public Datei[] MessProgramme => this.messprogramme.ToArray();

        public Datei[] SenkProgramme => this.senkprogramme.ToArray();

        public AktuellerStatus Status
        {
            get { return this.status; }
            // Example: completing a plate with two open logical electrodes sets each to Erledigt,
            // which cascades further down. The first child's upward check sees its sibling still
            // open and does nothing; the second finds the plate already Erledigt and skips it.
            // Setting any other status leaves the children unchanged.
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

        /// <summary>
        /// The key is only passed through to the new electrode, which is registered as a child so
        /// that AlleLogischenElektroden and the status checks see it.
        /// </summary>
        public LogElektrode erstelleLogischeElektrode(String name, String Db_Key_Origin)
        {
            LogischeElektrodeImpl logEle = new LogischeElektrodeImpl(name, this, Db_Key_Origin);
            this.addChild(logEle);
            return logEle;
        }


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
        /// Each of the four lists has its own duplicate check by full path, so the same file may
        /// sit in several lists but only once in each.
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

        public Boolean SenkprogrammHinzufügen(Datei file)
        {
            if (this.senkprogramme.FirstOrDefault(senk => senk.VollerNameMitPfad.Equals(file.VollerNameMitPfad)) == null)
            {
                this.senkprogramme.Add(file);
                return true;
            }
            return false;
        }

        public void DokumentEntfernen(Datei file) => this.dokumente.Remove(file);

        public void FräsprogrammEntfernen(Datei file) => this.fräsprogramme.Remove(file);

        public void MessprogrammEntfernen(Datei file) => this.messprogramme.Remove(file);

        public void SenkprogrammEntfernen(Datei file) => this.senkprogramme.Remove(file);

        #endregion

        #region SONSTIGES

        public override string ToString() => this.name;

        public void löscheLogElektrode(String logEleID) => this.deleteChild(logEleID);

        private void parentStatusAnpassen()
        {
            Projekt parent = this.Parent as Projekt;
            if (this.status == AktuellerStatus.Erledigt)
            {
                Boolean doAllSiblingsHaveStatusErled = true;
                foreach (Formplatte x in this.Siblings)
                {
                    if (x.Status != AktuellerStatus.Erledigt) { doAllSiblingsHaveStatusErled = false; break; }
                }
                if (doAllSiblingsHaveStatusErled && parent.Status != AktuellerStatus.Erledigt)
                {
                    parent.Status = AktuellerStatus.Erledigt;
                }
            }
            else
            {
                // A plate set back from Erledigt passes its own status to a completed project, so
                // for example InArbeit reopens it; a project that is not completed is left alone.
                if (parent.Status == AktuellerStatus.Erledigt)
                {
                    parent.Status = this.status;
                }
            }
        }
        #endregion
    }
}
