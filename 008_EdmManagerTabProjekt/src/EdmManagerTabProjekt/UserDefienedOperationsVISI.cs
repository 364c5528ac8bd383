/*
 * Provides the VISI-specific answers to the EDM manager's user-defined operations. The measuring,
 * milling and eroding folder lookups all go through one upward search over the node tree. After a
 * mold plate is created, its first document can be opened and saved in the VISI application
 * through the shared MyVisiObjects.MyAppl instance.
 */
using System;
using System.Windows.Controls;
using System.IO;
using System.Linq;

using Datenmodell_EdmManager;
using Datenmodell_EdmManager.UnterSchnittstellen;

using ZENLELIN.Utility.Datenmodell_VISI;

namespace EdmManagerTabProjekt
{
    class UserDefienedOperationsVISI : IUserDefinedOperations
    {
        /// <summary>
        /// All three link methods share one search, so a node's measuring, milling and eroding
        /// links are always the same folder.
        /// </summary>
        public String getLinkZuMessOrdner(Node node)
        {
            return GetVerzeichnisFromNode(node);
        }

        public String getLinkZuFräsOrdner(Node node)
        {
            return GetVerzeichnisFromNode(node);
        }

        public String getLinkZuEroOrdner(Node node)
        {
            return GetVerzeichnisFromNode(node);
        }

        /// <summary>
        /// The folder is the project's relative path plus the DateiName of a DateiImpl built from
        /// the given plate file name, joined with a backslash.
        /// </summary>
        public string getVerzeichnisNameFürFormplatten(Projekt dasProjekt, string NameFormplattenWKF)
        {
            DateiImpl HilfsDatei = new DateiImpl(NameFormplattenWKF);
            return dasProjekt.RelativerPfad + "\\" + HilfsDatei.DateiName;
        }

        public void AktionenNachXMLImport(Formplatte dieFormplatte)
        {
        }

        public void AktionenNachFormplattenErzeugung(Formplatte dieFormplatte, bool wkfWirdGeöffnet)
        {
            // The plate's first document is treated as its EDM workpiece file. A plate with no
            // documents fails here, outside the try block.
            Datei formplattenEdmWkf = ((IHaveDokumente)dieFormplatte).Dokumente[0];

            try
            {
                // The file is opened and saved only when the caller asks for it to be opened and
                // the file exists on disk.
                if (wkfWirdGeöffnet && formplattenEdmWkf.DateiInfo.Exists)
                {
                    fülleEdmManagerMitProjektUndWerkstück(formplattenEdmWkf, dieFormplatte);
                }
            }
            catch (IOException)
            {
                // If an IOException occurs, the file is still opened when requested, but the save
                // step is skipped.
                if (wkfWirdGeöffnet)
                {
                    MyVisiObjects.MyAppl.OpenFile(formplattenEdmWkf.VollerNameMitPfad, 0); //das sollte gehen, das die EDM WKF in anderem File offen ist
                }
            }
        }

        void fülleEdmManagerMitProjektUndWerkstück(Datei formplattenEdmWkf, Formplatte platte)
        {
            _ = MyVisiObjects.MyAppl.OpenFile(formplattenEdmWkf.VollerNameMitPfad, 0);

            string ProjektName = "";
            string WerkstückName = "";
            string WerkstPfad = "";

            _ = MyVisiObjects.MyAppl.SaveFile(formplattenEdmWkf.VollerNameMitPfad, 0);
        }

        /// <summary>
        /// The search starts at the given node. Plates and logical electrodes return their own
        /// relative path. Physical electrodes and exemplars prefer the folder of their first .wkf
        /// document, then of their first document of any kind. A physical electrode then tries its
        /// first milling program and then its first measuring program. When nothing matches, the
        /// search repeats on the parent, so the nearest ancestor that yields a path decides.
        /// </summary>
        string GetVerzeichnisFromNode(Node node)
        {
            if (node is Formplatte)
            {
                return (node as Formplatte).RelativerPfad;
            }
            else if (node is LogElektrode)
            {
                return (node as LogElektrode).RelativerPfad;
            }
            else if (node is PhysElektrode || node is EleExemplar)
            {
                //wenn der file wkf ist, dann diesen öffnen z.B. für FormplatteManager
                foreach (Datei datei in (node as IHaveDokumente).Dokumente)
                {
                    // The extension is lower-cased before the comparison, so .WKF also matches.
                    if (datei.DateiExtension.ToLower() == ".wkf")
                    {
                        return datei.Pfad;
                    }
                }

                //sonst mit dem ersten Dokument anfangen
                Datei ersterDoc = (node as IHaveDokumente).Dokumente.FirstOrDefault();
                if (ersterDoc != null) return ersterDoc.Pfad;

                if (node is PhysElektrode)
                {
                    //oder mit dem ersten programme fortsetzen
                    Datei ersterFräsProg = (node as IHaveFräsProgramme).FräsProgramme.FirstOrDefault();
                    if (ersterFräsProg != null) return ersterFräsProg.Pfad;

                    //sonst mit dem ersten programme fortsetzen
                    Datei ersterMessProg = (node as IHaveMessProgramme).MessProgramme.FirstOrDefault();
                    if (ersterMessProg != null) return ersterMessProg.Pfad;
                }
            }

            return GetVerzeichnisFromNode(node.Parent);
        }
    }
}
