using System;
using static ZENLELIN.Utility.Datenmodell_VISI.MyVisiObjects;

namespace Auswertung
{
    public static class VISIScreenShotCreator
    {
        /// <summary>
        /// speichert die aktuelle VISI-Ansicht als png-Datei neben der übergebenen Datei (gleicher Name, Endung .png)
        /// </summary>
        public static void SavePngFileFromVISI(String fileName)
        {
            String pngFileName = DatenModell.Utility.StringHelper.ChangeSuffix(fileName, ".png");
            MyAppl.SaveImage(pngFileName, DatenModell.globalConfigAuswertung.Bildbreite, DatenModell.globalConfigAuswertung.BildHoehe);
        }
    }
}
