/*
 * Tracks the workfile open in the application: getFileNameAndDirFromOpenedWkf reads its path from
 * MyVisiObjects.MyAppl and, when the path changed, sets VisiFile and VisiDir. Setting VisiFile
 * also refreshes VisiFileName. Any failure clears the file and sends VisiDir to its configured
 * fallback folder.
 */
using System;
using System.IO;
using GlobalConfiguration;

namespace Datenmodell_VISI
{
    public static class MyCurrentVisiFile
    {
        public static string VisiFileName
        {
            get { return visiFileName; }           
        }

        public static bool hasFile
        {
            get
            {
                if (VisiFile != null && VisiFile.Exists)
                    return true;
                return false;
            }
        }

        static string visiFileName = string.Empty;
        public static FileInfo VisiFile
        {
            get { return visiFile; }
            // A null or missing file gives an empty name, while an existing "C:\a\teil.wkf" gives
            // "teil".
            set
            {
                visiFile = value;
                if (visiFile == null || !visiFile.Exists)
                    visiFileName = string.Empty;
                else
                    visiFileName = Path.GetFileNameWithoutExtension(visiFile.Name);
            }
        }
        static FileInfo visiFile = null;
        public static DirectoryInfo VisiDir
        {
            get { return visiDir; }
            // Null falls back to the configured folder, so once set, VisiDir is never null.
            set
            {
                if (value == null)
                    visiDir = new DirectoryInfo(ConfigPfade.OrdnerZurÜberwachung);
                else
                    visiDir = value;
            }

        }
        static DirectoryInfo visiDir = null;
        public static void getFileNameAndDirFromOpenedWkf()
        {
            try
            {
                string opendFileFullName = MyVisiObjects.MyAppl.GetWkfFile();
                // When the stored path already matches, the existing FileInfo and directory are
                // kept.
                if (VisiFile == null || VisiFile.FullName != opendFileFullName)
                {
                    VisiFile = new FileInfo(opendFileFullName);
                    VisiDir = new DirectoryInfo(Path.GetDirectoryName(opendFileFullName));
                }
            }
            catch (Exception)
            {
                VisiFile = null;
                VisiDir = null;

            }
        }
    }
}
