/*
 * Keeps all projects in an in-memory list, which the constructor loads from a binary file under
 * the user's Documents folder and serializeList writes back. Each save first copies the current
 * file into a Backups subfolder under a timestamped name, then rewrites it. Both reading and
 * writing go through the assembly-resolving binder. Projects are added, removed and looked up only
 * through this list, and nothing reaches disk until serializeList is called.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Runtime.Serialization.Formatters.Binary;
using System.Windows;

namespace Datenmodell_EdmManager
{
    public class DB
    {
        #region FELDER
        /// <summary>
        /// Replaced as a whole by readListFromFile; callers only ever get copies through
        /// alleProjekte.
        /// </summary>
        private List<Projekt> ProjektListe;
        private String PfadFuerDB;
        private String PfadFuerBackup;
        /// <summary>
        /// Starts with a backslash so it can be appended straight to either directory path; backup
        /// names add an underscore and the timestamp to it.
        /// </summary>
        private String FileNameDB = "\\myDB.dat";
        #endregion

        #region ÖFFENTLICHE_METHODEN
        /// <summary>
        /// Throws if either folder cannot be created. An unreadable file only triggers a message
        /// and leaves an empty list, so the next serializeList overwrites it, but only after
        /// copying it into Backups.
        /// </summary>
        public DB()
        {
            this.ProjektListe = new List<Projekt>();
            this.PfadFuerDB = getPfadFuerDB();
            this.PfadFuerBackup = getPfadFuerBackup();
            if (File.Exists(this.PfadFuerDB + this.FileNameDB))
            {
                try
                {
                    this.readListFromFile();
                }
                catch (Exception e)
                {
                    System.Windows.Forms.MessageBox.Show("DB nicht gelesen! FileNameDB: " + FileNameDB
                        + Environment.NewLine + e.Message);
                    this.ProjektListe = new List<Projekt>();
                }
            }
            else
            {
                ProjektListe = new List<Projekt>();
            }
        }
        #endregion

        #region PRIVATE_METHODEN
        /// <summary>
        /// Calls getPfadFuerDB again, so the base folder is checked or created before the Backups
        /// subfolder.
        /// </summary>
        private String getPfadFuerBackup()
        {
            String pfad = getPfadFuerDB();
            pfad += "\\Backups";
            try
            {
                if (!Directory.Exists(pfad))
                {
                    Directory.CreateDirectory(pfad);
                }
            }
            catch (Exception e)
            {
                System.Windows.Forms.MessageBox.Show("Ein Verzeichnis kann nicht erstellt werden:" + Environment.NewLine
                    + pfad + Environment.NewLine
                    + "Der Prozessmanager kann keine Backups abspeichern." + Environment.NewLine
                    + "Bitte überprüfen Sie die Berechtigungen." + Environment.NewLine
                    + "Falls Sie weitere Hilfe benötigen, wenden Sie sich bitte an Ihren Händler" + Environment.NewLine
                    + e.Message);
                throw new Exception("Erstellen der Datenbank nicht möglich");
            }
            return pfad;
        }

        private static String getPfadFuerDB()
        {
            String pfad = Environment.GetFolderPath(Environment.SpecialFolder.Personal);
            pfad += "\\Beispielhersteller\\Processmanager";
            try
            {
                if (!Directory.Exists(pfad))
                {
                    Directory.CreateDirectory(pfad);
                }
            }
            catch (Exception e)
            {
                System.Windows.Forms.MessageBox.Show("Ein Verzeichnis kann nicht erstellt werden:" + Environment.NewLine
                    + pfad + Environment.NewLine
                    + "Der Prozessmanager kann keine Daten abspeichern." + Environment.NewLine
                    + "Bitte überprüfen Sie die Berechtigungen." + Environment.NewLine
                    + "Falls Sie weitere Hilfe benötigen, wenden Sie sich bitte an Ihren Händler" + Environment.NewLine
                    + e.Message);
                throw new Exception("Erstellen der Datenbank nicht möglich");
            }
            return pfad;
        }
        #endregion

        #region ÖFFENTLICHE_NEU_METHODEN
        /// <summary>
        /// Each access builds a new array, so adding to or clearing the result leaves the stored
        /// list unchanged.
        /// </summary>
        public Projekt[] alleProjekte => this.ProjektListe.ToArray();

        public Projekt erzeugeProjekt(String projektBenennung, String RelativerPfad)
        {
            ProjektImpl p1 = new ProjektImpl(projektBenennung, RelativerPfad);
            this.ProjektListe.Add(p1);
            return p1;
        }

        /// <summary>
        /// An unknown ID makes the lookup return null, and removing null finds nothing, so the call
        /// then changes nothing.
        /// </summary>
        public void deleteProjekt(String ProjektID)
        {
            try
            {
                Projekt p = this.getProjektNachID(ProjektID);
                this.ProjektListe.Remove(p);
            }
            catch (Exception)
            {
                return;
            }
        }

        public Projekt getProjektNachID(String ProjektID) => this.alleProjekte.FirstOrDefault(curProj => curProj.ID.Equals(ProjektID));

        /// <summary>
        /// erzeugeProjekt does not check names for uniqueness, so with duplicates the earliest
        /// added project is returned; null means no match.
        /// </summary>
        public Projekt getProjektNachNamen(String projektname) => this.alleProjekte.FirstOrDefault(curProj => curProj.Benennung.Equals(projektname));
        #endregion

        #region PRIVATE_NEU_METHODEN
        /// <summary>
        /// Copies the old file to Backups, overwriting a backup with the same name, then deletes
        /// it, ignoring failures such as a missing file on the first save. It then tries to create
        /// the file: count starts at 0 and the loop runs while count &lt;= 5, so there are up to
        /// six attempts one second apart. If none succeeds, the backup is copied back and an
        /// IOException is thrown.
        /// </summary>
        public void serializeList()
        {
            String datum = DateTime.Now.ToString("yyyy-MM-dd_h-mm-ss");
            try
            {
                File.Copy(this.PfadFuerDB + this.FileNameDB, this.PfadFuerBackup + this.FileNameDB + "_" + datum, true);
                File.Delete(this.PfadFuerDB + this.FileNameDB);
            }
            catch (Exception ex)
            {
                String m = ex.Message;
            }
            FileStream myStream = null;
            int count = 0;
            do
            {
                try
                {
                    FileInfo fi = new FileInfo(this.PfadFuerDB + this.FileNameDB);
                    DirectoryInfo diPath = fi.Directory;
                    if (!(diPath.Exists))
                    {
                        diPath.Create();
                    }
                    myStream = new FileStream(this.PfadFuerDB + this.FileNameDB, FileMode.Create);
                }
                catch (Exception)
                {
                    myStream = null;
                    System.Threading.Thread.Sleep(1000); //warte 1 Sekunden
                    count++;
                }
            } while (myStream == null && count <= 5);
            if (myStream == null)
            {
                try
                {
                    // No overwrite is needed because the original was deleted above; if no backup
                    // was made in this call, the copy fails and is ignored.
                    File.Copy(this.PfadFuerBackup + this.FileNameDB + "_" + datum, this.PfadFuerDB + this.FileNameDB, false);
                }
                catch (Exception)
                {
                }
                throw new IOException("Datenbank kann nicht geschrieben werden: " + this.PfadFuerDB + this.FileNameDB);
            }
            // der Binder wird benötigt um Serialisieren zu können
            BinaryFormatter bf = new BinaryFormatter();
            bf.Binder = new AssemblySafeSerialisationBinder();
            // Hier wird serialisiert
            try
            {
                // FileMode.Create has already truncated the file, so a failure here leaves a
                // partial file; the backup from this call holds the previous contents.
                bf.Serialize(myStream, ProjektListe);
            }
            catch
            {
                myStream.Close();
                throw;
            }
            myStream.Close();
        }

        private void readListFromFile()
        {
            lock (this)
            {
                FileStream myStream =
                  new FileStream(this.PfadFuerDB + this.FileNameDB, FileMode.Open);
                BinaryFormatter bf = new BinaryFormatter();
                bf.Binder = new AssemblySafeSerialisationBinder();
                try
                {
                    // A file whose root object is not a List<Projekt> makes the cast throw, which
                    // the constructor turns into an empty list. Field names of the serialized
                    // classes are part of this format, so renaming a field stops existing files
                    // from loading.
                    this.ProjektListe = (List<Projekt>)bf.Deserialize(myStream);
                }
                finally
                {
                    myStream.Close();
                }
            }
        }
        #endregion
    }
}
