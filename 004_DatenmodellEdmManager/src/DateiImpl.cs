/*
 * Wraps a FileInfo so a file path can be stored with the data model and queried for its name
 * parts. Every getter refreshes first, so results reflect the file system at the time of the call.
 * The string constructor accepts paths to files that do not exist, while the FileInfo constructor
 * requires an existing file.
 */
using System;
using System.IO;

namespace Datenmodell_EdmManager
{
    [Serializable]
    public class DateiImpl : Datei
    {
        //#####FELDER######
        private FileInfo fileInfo;

        //####KONSTRUKTOR####
        public DateiImpl(String VollerNameMitAbsolutemPfad)
        {
            // Null or empty paths are rejected here; paths that FileInfo itself refuses are
            // rethrown below with its message appended.
            if (String.IsNullOrEmpty(VollerNameMitAbsolutemPfad))
                throw new Exception("ungültiger Dateiname oder Pfad");
            try
            {
                this.fileInfo = new FileInfo(VollerNameMitAbsolutemPfad);
            }
            catch (Exception e)
            {
                throw new Exception("ungültiger Dateiname oder Pfad" + Environment.NewLine
                    + e.Message);
            }
        }

        public DateiImpl(FileInfo dateiFile)
        {
            if (!dateiFile.Exists)
                throw new Exception("Datei wurde nicht gefunden");
            fileInfo = dateiFile;
        }

        //##PROPERTIES##
        public String DateiName
        {
            get
            {
                this.fileInfo.Refresh();
                // For a path ending in Teil.txt, DateiName gives Teil, DateiExtension gives .txt
                // and VollerName gives Teil.txt.
                return Path.GetFileNameWithoutExtension(this.fileInfo.FullName);
            }
        }

        public String DateiExtension
        {
            get
            {
                this.fileInfo.Refresh();
                return this.fileInfo.Extension;
            }
        }

        public String VollerName
        {
            get
            {
                this.fileInfo.Refresh();
                return this.fileInfo.Name;
            }
        }

        public String VollerNameMitPfad
        {
            get
            {
                this.fileInfo.Refresh();
                return this.fileInfo.FullName;
            }

        }

        public String Pfad
        {
            get
            {
                this.fileInfo.Refresh();
                return this.fileInfo.DirectoryName;
            }
        }

        public FileInfo DateiInfo {
            get
            {
                this.fileInfo.Refresh();
                // Returns the held instance, not a copy, so changes made through it affect this
                // object.
                return this.fileInfo;
            }
        }

        //#####SONSTIGES#####
        public override string ToString()
        {
            return this.VollerName;
        }
    }//class
}//namespace
