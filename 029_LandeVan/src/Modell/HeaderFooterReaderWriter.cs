/*
 * Supplies the default header and footer lines for new projects from two text files in the
 * configured configs directory. Each reader loads its file line by line with Encoding.Default. If
 * the file is missing, the reader creates the directory when needed, writes a fixed template, and
 * calls itself again to read that file back. Any exception while reading, creating or writing
 * falls back to a short in-memory list, so every path returns a list. The two methods share only
 * the directory and file name fields.
 */
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;

namespace LandeVan.Modell
{
    static class HeaderFooterReaderWriter
    {
        #region Members
        /// <summary>
        /// Read once, when the class is first used. The file names begin with a backslash, so they
        /// are appended straight to this directory to form the full Windows path.
        /// </summary>
        private static string startupDir = GlobalConfiguration.ConfigPfade.configsDirectoryPath;
        private static readonly string fileNameDefaultHeader = "\\AlroRiaDefaultHeader.txt";
        private static readonly string fileNameDefaultFooter = "\\AlroRiaDefaultFooter.txt";
        #endregion


        public static List<string> leseStandardFooterAusTextFile()
        {
            List<string> footerLinesOrDefaultFooter = new List<string>();

            if (File.Exists(startupDir + fileNameDefaultFooter))
            {
                try
                {
                    // Each line of the file becomes one list entry, and an empty file yields an
                    // empty list.
                    footerLinesOrDefaultFooter = File.ReadAllLines(startupDir + fileNameDefaultFooter, Encoding.Default).ToList<string>();
                }
                catch
                {
                    // Reached when the file exists but cannot be read. Only the closing END PGM
                    // line is returned.
                    footerLinesOrDefaultFooter = new List<string>()
                    {
                        "104 END PGM STANDARDVORLAGE",
                    };
                }
            }
            else try //File doesnt Exist at current location, thus lets create it and call this method again
                {
                    #region create standard "AlroRiaDefaultFooter.txt" from scratch, then recall the method
                    //check folder existence
                    if (!Directory.Exists(startupDir)) Directory.CreateDirectory(startupDir);
                    //create footer at the startupdir + filename
                    StreamWriter textFile = File.CreateText(startupDir + fileNameDefaultFooter);
                    //write standard footer into the file
                    textFile.WriteLine("100 ; * GESAMTZEIT :");
                    // The leading numbers 100 to 104 are plain text in the template and are
                    // written exactly as shown.
                    textFile.WriteLine("101 M30");
                    textFile.WriteLine("102 ; ----------------------------------------");
                    textFile.WriteLine("103 ; ----------------------------------------");
                    textFile.WriteLine("104 END PGM STANDARDVORLAGE");
                    //close and dispose streams
                    textFile.Flush();
                    // Close releases the file handle, so the recursive call below can open the
                    // file that was just written.
                    textFile.Close();
                    textFile.Dispose();
                    //Reread Footer from newly written FooterFile
                    footerLinesOrDefaultFooter = leseStandardFooterAusTextFile();
                    #endregion
                }
                catch
                {
                    // Covers failures in creating the directory, creating the file or writing to
                    // it. A failure in the recursive read is handled by that call's own catch.
                    footerLinesOrDefaultFooter = new List<string>()
                    {
                        "104 END PGM STANDARDVORLAGE",
                    };
                }
            return footerLinesOrDefaultFooter;
        }

        public static List<string> leseStandardHeaderAusTextFile()
        {
            List<string> headerLinesOrDefaultHeader = new List<string>();

            if (File.Exists(startupDir + fileNameDefaultHeader))
            {
                try
                {
                    List<string> überlisteAlleLinesInHeader = File.ReadAllLines(startupDir + fileNameDefaultHeader, Encoding.Default).ToList<string>();
                    // Unlike the footer reader, the header branches return directly, so the
                    // variable is only used after the create-and-reread path.
                    return überlisteAlleLinesInHeader;
                }
                catch //falls wegen was auch immer Header nicht lesbar ist, wird der Default hier zurückgegeben
                {
                    // Returned when the existing header file cannot be read: only the BEGIN PGM
                    // line and one comment line.
                    return new List<string>()
                    {
                        "0 BEGIN PGM STANDARDVORLAGE",
                        "1 ;"
                    };
                }
            }
            else try //File doesnt Exist at current location, thus lets create it and call this method again
                {

                    #region create standard "AlroRiaDefaultHeader.txt" from scratch, then recall the method
                    //check folder existence
                    if (!Directory.Exists(startupDir)) Directory.CreateDirectory(startupDir);
                    //create header at the startupdir + filename
                    StreamWriter textFile = File.CreateText(startupDir + fileNameDefaultHeader);
                    //write standard header into the file
                    textFile.WriteLine("0 BEGIN PGM STANDARDVORLAGE");
                    textFile.WriteLine("1 ;");
                    textFile.WriteLine("2 ; ISO FILE           :");
                    textFile.WriteLine("3 ; WKF FILE           :");
                    textFile.WriteLine("4 ; DATE ( MM GG AA)   :");
                    textFile.WriteLine("5 ; PROJEKT            :");
                    textFile.WriteLine("6 ; PROJEKT AUTHOR     :");
                    textFile.WriteLine("7 ; MASCHINE           :");
                    textFile.WriteLine("8 ; ANZAHL OPERATIONEN :");
                    textFile.WriteLine("9 ;");
                    //close and dispose streams
                    textFile.Flush();
                    textFile.Close();
                    textFile.Dispose();
                    //Reread Header from newly written HeaderFile
                    headerLinesOrDefaultHeader = leseStandardHeaderAusTextFile();
                    #endregion
                }
                catch
                {
                    // Same two-line fallback, used when the template file could not be created or
                    // written.
                    return new List<string>()
                    {
                        "0 BEGIN PGM STANDARDVORLAGE",
                        "1 ;",
                    };
                }
            // Reached only after the create-and-reread branch succeeded.
            return headerLinesOrDefaultHeader;
        }
    }
}
