/*
 * Swaps a file name's extension, e.g. "C:\a\b.xml" with ".nmp" becomes "C:\a\b.nmp", joining the
 * directory with a backslash.
 */
using System.IO;

namespace DatenModell.Utility
{
    public static class StringHelper
    {
        public static string ChangeSuffix(string fullFileName, string newSuffixWithDot)
        {
            string directoryname = Path.GetDirectoryName(fullFileName);
            string fileNameWithoutExtension = Path.GetFileNameWithoutExtension(fullFileName);
            return directoryname + "\\" + fileNameWithoutExtension + newSuffixWithDot;
        }
    }
}
