using System;
using System.IO;
namespace ZENLELIN.Utility.Datenmodell_VISI
{
    /// <summary>
    /// Klasse, zur Abfrage der aktuellen VISI-Datei, und dessen Name, Verzeichnis, etc.
    /// </summary>
    public static class MyCurrentVisiFile
    {
        private static string visiFileName = string.Empty;
        /// <summary>
        /// Holt, falls vorhanden oder generiert, den Dateinamen ohne Filetype,
        /// der in <see cref="MyCurrentVisiFile.VisiFile"/> hinterlegt ist.
        /// </summary>
        public static String VisiFileName
        {
            get
            {
                return visiFileName;
            }
        }

        /// <summary>
        /// Die aktuelle VisiFile, die in VISI geöffnet ist.
        /// </summary>
        private static FileInfo visiFile = null;

        /// <summary>
        /// Diese Eigenschaft zeigt an, ob ein VisiFile generiert werden konnte, also
        /// das in VISI eine WKF geladen ist.
        /// </summary>
        public static bool hasFile
        {
            get
            {
                if (VisiFile != null && VisiFile.Exists)
                    return true;
                else
                    return false;
            }
        }
        /// <summary>
        /// Holt die Datei, die aktuell in VISI geöffnet ist. Ist kein Workspace geöffnet,
        /// hat VisiFile den Wert null.
        /// Setzet VisiFile eine Datei, wird auch die Eigenschaft <see cref="MyCurrentVisiFile.VisiFileName"/> gesetzt.
        /// </summary>
        public static FileInfo VisiFile
        {
            get
            {
                return visiFile;
            }
            set
            {
                // Änderung
                visiFile = value;
                if (visiFile == null || !visiFile.Exists)
                    visiFileName = string.Empty;
                else
                    visiFileName = Path.GetFileNameWithoutExtension(visiFile.Name);

            }
        }

        private static DirectoryInfo visiDir = null;
        /// <summary>
        /// Holt, falls vorhanden, das Verzeichnis aus dem Workspace. 
        /// Kann ein Directory nicht aus dem Workspace bezogen werden, hat visiDir den Wert null.
        /// </summary>
        public static DirectoryInfo VisiDir
        {
            get
            {
                return visiDir;
            }
            set
            {
                visiDir = value;
            }
        }

        /// <summary>
        /// Holt aus dem Work-Space den Namen der Datei und das Verzeichnis.
        /// </summary>
        public static void getFileNameAndDirFromOpenedWkf()
        {
            try
            {
                // Holt von VISI den vollständigen Dateinamen aus dem Workspace.
                String fileName = MyVisiObjects.MyAppl.GetWkfFile();
                if (VisiFile == null || VisiFile.FullName != fileName)
                {
                    VisiFile = new FileInfo(fileName);
                    VisiDir = new DirectoryInfo(Path.GetDirectoryName(fileName));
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
