/*
 * Reads an NC program file line by line and splits it into a header, an ordered list of components
 * and a footer. Lines up to and including the first one containing HEADER_END go to the header.
 * After that, the marker keywords FACE_BEGIN, GROUP, STARTTOOL, OPERATION_BEGIN, TABLECALL_BEGIN
 * and RESETPOSITION_BEGIN each open a new component. Any other line is appended to the most
 * recently opened component until FOOTER_BEGIN sends the rest to the footer. The static fields
 * alleDaten and zaehler hold the file lines and the read position during a parse. After parsing,
 * the header supplies the project zero point, looked up among the CAD origins, and the control
 * type.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Text;
using ZENLELIN.Utility;
using VISICAD;
using ZENLELIN.BaseGeo;
using ToolManager;

namespace LandeVan.Modell
{
    static class NC_Parser
    {
        /// <summary>
        /// All lines of the file currently being parsed; replaced on each call to parseNCCode.
        /// </summary>
        public static String[] alleDaten;

        /// <summary>
        /// Index of the next line to read in alleDaten; reset to 0 at the start of each parse and
        /// advanced by every branch of the main loop.
        /// </summary>
        public static int zaehler;

        static NumberFormatInfo nbfiDecimalPoint = new NumberFormatInfo();

        public static Werkzeug myCurrentWkzg = new Werkzeug();

        /// <summary>
        /// Returns the parsed program; Filename keeps the path exactly as passed in, and any
        /// exception from File.ReadAllLines propagates to the caller.
        /// </summary>
        public static DatenAusNCProgramm parseNCCode(string file)
        {
            DatenAusNCProgramm myData = new DatenAusNCProgramm();
            myData.Filename = file;

            zaehler = 0;

            // Decoded with Encoding.Default, so how non-ASCII characters are read depends on the
            // platform's default encoding.
            alleDaten = File.ReadAllLines(Path.GetFullPath(file.ToString()), Encoding.Default);

            // Component that unmarked lines are appended to; it stays null until the first marker,
            // so body lines before any marker are dropped.
            INCKomponent currentKomp = null;
            string currentLine;
            // The loop breaks before incrementing, so the main loop starts on the HEADER_END line
            // again; it matches no marker and is dropped because currentKomp is still null. If no
            // line contains HEADER_END, the whole file becomes the header and no components are
            // built.
            while (zaehler < alleDaten.Length)
            {
                currentLine = alleDaten[zaehler];
                myData.ProjektHeader.Add(currentLine);
                if (currentLine.Contains("HEADER_END")) break;
                ++zaehler;
            }
            // Markers are found with Contains and tested in this order, so a line holding several
            // keywords is classed by the first match; for example, a line containing both GROUP
            // and STARTTOOL becomes a group.
            while (zaehler < alleDaten.Length)
            {
                currentLine = alleDaten[zaehler];

                if (currentLine.Contains("FACE_BEGIN"))
                {
                    // The FACE_BEGIN line is both parsed for orientation and origin and stored as
                    // the component's first line.
                    currentKomp = getWorkplaneDaten(currentLine, false);
                    currentKomp.AddZeile(currentLine);
                    myData.Komponentenliste.Add(currentKomp);
                    ++zaehler;
                }

                else if (currentLine.Contains("GROUP"))
                {
                    // A null result means the line carries no group name; the line is then skipped
                    // and currentKomp keeps pointing at the previous component.
                    var tempKomp = getGruppe(currentLine);
                    if (tempKomp != null)
                    {
                        currentKomp = tempKomp;
                        currentKomp.AddZeile(currentLine);
                        myData.Komponentenliste.Add(currentKomp);
                    }
                    ++zaehler;
                }

                else if (currentLine.Contains("STARTTOOL"))
                {
                    currentKomp = getWerkzeugDaten(currentLine);
                    currentKomp.AddZeile(currentLine);
                    myData.Komponentenliste.Add(currentKomp);
                    ++zaehler;
                }
                else if (currentLine.Contains("OPERATION_BEGIN"))
                {
                    // The components collected so far are passed in so the new operation can take
                    // the latest tool and workplane that precede it.
                    currentKomp = getOperationsDaten(currentLine, myData.Komponentenliste);
                    currentKomp.AddZeile(currentLine);
                    myData.Komponentenliste.Add(currentKomp);
                    ++zaehler;
                }
                else if (currentLine.Contains("TABLECALL_BEGIN"))
                {
                    // A table call following a zero-point operation becomes that operation's
                    // workplane instead of a list entry; otherwise it is added to the list as a
                    // standalone WorkplaneAusTabelle.
                    if (currentKomp is OperationsNullPunktAusTabelle)
                    {
                        currentKomp.AddZeile(currentLine);
                        (currentKomp as OperationsNullPunktAusTabelle).WorkplaneDerOP = getWorkplaneDaten(currentLine, true);
                        ++zaehler;
                    }
                    else
                    {
                        currentKomp = getWorkplaneDaten(currentLine, true);
                        currentKomp.AddZeile(currentLine);
                        myData.Komponentenliste.Add(currentKomp);
                        ++zaehler;
                        continue;
                    }
                }
                else if (currentLine.Contains("RESETPOSITION_BEGIN"))
                {
                    currentKomp = new Rückstellung();
                    currentKomp.AddZeile(currentLine);
                    myData.Komponentenliste.Add(currentKomp);
                    ++zaehler;
                }
                else
                {
                    // From FOOTER_BEGIN on, that line and every remaining line go to the footer,
                    // and zaehler reaches the end so the outer loop stops.
                    if (currentLine.Contains("FOOTER_BEGIN"))
                    {
                        while (zaehler < alleDaten.Length)
                        {
                            currentLine = alleDaten[zaehler];
                            myData.ProjektFooter.Add(currentLine);
                            ++zaehler;
                        }
                    }
                    else
                    {
                        if (currentKomp != null)
                            currentKomp.AddZeile(currentLine);
                    }
                    ++zaehler;
                }
            }

            // Resolved only after all components exist, so it can be given as a fallback to each
            // operation whose WorkplaneDerOP is still null after parsing.
            myData.ProjektWorkplane = BestimmeProjektNullpunkt(myData.ProjektHeader);
            foreach (var op in myData.Komponentenliste.Where(komp => komp is Operation))
            {
                //OPs ohne NullPunktverschiebung zuweisen
                if ((op as Operation).WorkplaneDerOP == null)
                    (op as Operation).WorkplaneDerOP = myData.ProjektWorkplane;
            }

            // The control comes from a STEUERUNG= entry in the header and falls back to the file
            // extension.
            myData.Steuerung = bestimmeSteuerung(myData.ProjektHeader, Path.GetExtension(myData.Filename));

            return myData;
        }

        /// <summary>
        /// Returns a ProjektNullPunkt wrapping the CAD workplane named in the header, or one built
        /// with the parameterless constructor when no workplane with that name exists.
        /// </summary>
        private static ProjektNullPunkt BestimmeProjektNullpunkt(List<string> header)
        {
            string nameProjektNullpunkt = findeNameVomProjektNullpunktImHeader(header);

            VISICAD.VISIWorkPlane currentWorkplane = findeVisiWorkplaneNachName(nameProjektNullpunkt);
            if (currentWorkplane != null)
            {
                return new ProjektNullPunkt(currentWorkplane);
            }

            return new ProjektNullPunkt();
        }

        /// <summary>
        /// Loads every origin from a new VISICam as a VISIWorkPlane, then returns the first one
        /// whose Name equals the given name exactly, or null. All planes are loaded before any
        /// comparison is made.
        /// </summary>
        private static VISICAD.VISIWorkPlane findeVisiWorkplaneNachName(string nameProjektNullpunkt)
        {
            List<VISIWorkPlane> planes = new List<VISIWorkPlane>();

            VISIList list = new VISIList();
            VISICam cam = new VISICam();

            int key;
            VISIWorkPlane currWP;

            cam.GetOrigins(out list);
            // The loop runs from 1 to Count inclusive, so VISIList.Item is indexed one-based here.
            for (int x = 1; x <= list.Count; ++x)
            {
                key = (int)list.Item(x);

                currWP = new VISIWorkPlane();
                // Each key is assigned as DBKey and UpdateData is called before Name is compared
                // below.
                currWP.DBKey = key;
                currWP.UpdateData();
                planes.Add(currWP);
            }

            foreach (var WPL in planes)
            {
                if (WPL.Name == nameProjektNullpunkt)
                    return WPL;
            }

            return null;
        }

        /// <summary>
        /// Returns the text after the last '#' of the first header line containing
        /// PROJEKTNULLPUNKT; for example, "PROJEKTNULLPUNKT#A#NP1" gives "NP1", and a line without
        /// '#' is returned whole.
        /// </summary>
        private static string findeNameVomProjektNullpunktImHeader(List<string> header)
        {
            string[] arr;
            int lastIndex;

            foreach (var line in header)
            {
                if (line.Contains("PROJEKTNULLPUNKT"))
                {
                    arr = line.Split('#');
                    lastIndex = arr.Count();
                    return arr[lastIndex - 1];
                }
            }
            return "";
        }

        /// <summary>
        /// Takes the third token of the trimmed line split on single spaces and removes all '#';
        /// for example, "GROUP NAME #Deckel#" gives "Deckel". Split keeps empty entries, so doubled
        /// spaces shift token positions. Returns null with fewer than three tokens or when that
        /// token is just "#".
        /// </summary>
        private static Group getGruppe(String currentLine)
        {
            String[] arr = currentLine.Trim().Split(' ');
            if (arr.Length < 3 || arr[2].Equals("#")) return null;    //Gruppenname nicht in Datei gefunden
            return new Group(arr[2].Replace("#", ""));
        }

        /// <summary>
        /// Removes round, square and curly brackets, then splits on '#'. Field 1 is the name,
        /// fields 2 to 10 are the X, Y and Z axis vectors with prefixes XCX: to ZCZ:, and fields 11
        /// to 13 are the origin with XOR:, YOR: and ZOR:. Fewer than 14 fields throws
        /// IndexOutOfRangeException. NP_AusTabelle chooses WorkplaneAusTabelle over the plain
        /// WorkPlaneKomponente.
        /// </summary>
        private static WorkPlaneKomponente getWorkplaneDaten(String faceLine, bool NP_AusTabelle)
        {
            faceLine = faceLine.Replace("(", "").Replace(")", "");
            faceLine = faceLine.Replace("[", "").Replace("]", "");
            faceLine = faceLine.Replace("{", "").Replace("}", "");

            string FachName;

            string[] arr = faceLine.Split('#');
            // Field 0, the text before the first '#', is ignored.
            FachName = arr[1].Trim();

            Punkt3D palcePoint = new Punkt3D();
            Vektor dirX = new Vektor(
                DoubleThings.parseStringToDouble_SeparatorUnabhängig(arr[2].Replace("XCX:", "")),
                DoubleThings.parseStringToDouble_SeparatorUnabhängig(arr[3].Replace("XCY:", "")),
                DoubleThings.parseStringToDouble_SeparatorUnabhängig(arr[4].Replace("XCZ:", "")));
            Vektor dirY = new Vektor(
                DoubleThings.parseStringToDouble_SeparatorUnabhängig(arr[5].Replace("YCX:", "")),
                DoubleThings.parseStringToDouble_SeparatorUnabhängig(arr[6].Replace("YCY:", "")),
                DoubleThings.parseStringToDouble_SeparatorUnabhängig(arr[7].Replace("YCZ:", "")));
            Vektor dirZ = new Vektor(
                DoubleThings.parseStringToDouble_SeparatorUnabhängig(arr[8].Replace("ZCX:", "")),
                DoubleThings.parseStringToDouble_SeparatorUnabhängig(arr[9].Replace("ZCY:", "")),
                DoubleThings.parseStringToDouble_SeparatorUnabhängig(arr[10].Replace("ZCZ:", "")));

            palcePoint.X = DoubleThings.parseStringToDouble_SeparatorUnabhängig(arr[11].Replace("XOR:", ""));
            palcePoint.Y = DoubleThings.parseStringToDouble_SeparatorUnabhängig(arr[12].Replace("YOR:", ""));
            palcePoint.Z = DoubleThings.parseStringToDouble_SeparatorUnabhängig(arr[13].Replace("ZOR:", ""));

            if (NP_AusTabelle)
                return new WorkplaneAusTabelle(palcePoint, dirX, dirY, dirZ, FachName);
            return new WorkPlaneKomponente(palcePoint, dirX, dirY, dirZ, FachName);
        }

        /// <summary>
        /// Removes brackets and splits on runs of spaces. A line ending in MESSTASTER returns a
        /// MessWerkzeug when TasterMagazin holds a probe named by the token before the last one;
        /// otherwise it falls through to the ordinary naming rules below.
        /// </summary>
        private static INCKomponent getWerkzeugDaten(String currentLine)
        {
            String wkzgName;
            var name = new Werkzeug();
            currentLine = currentLine.Replace("(", "").Replace(")", "");
            currentLine = currentLine.Replace("[", "").Replace("]", "");
            currentLine = currentLine.Replace("{", "").Replace("}", "");
            currentLine = currentLine.Trim();
            string[] wkzgDaten = currentLine.Split(new char[] { ' ' }, StringSplitOptions.RemoveEmptyEntries);
            if (currentLine.EndsWith("MESSTASTER"))
            {
                wkzgName = wkzgDaten[wkzgDaten.Count() - 2];
                var taster = TasterMagazin.LoadAndGet.TasterListe.Where(t => t.TasterName.Equals(wkzgName)).ToList();
                if (taster.Count != 0)
                    return new MessWerkzeug(taster[0]);
            }

            // Tried in order: with "tool call" in any case and more than four tokens, token 4 plus
            // the last token is used; otherwise, with more than four tokens, token 3 plus the
            // last; otherwise, the last two tokens. For example, "; STARTTOOL TOOL CALL 12 Z
            // S3000" gives "12 S3000". A line with a single token throws.
            if (currentLine.ToLower().Contains("tool call") && wkzgDaten.Count() > 4)
                wkzgName = wkzgDaten[4] + " " + wkzgDaten[wkzgDaten.Count() - 1];
            else
                if (wkzgDaten.Count() > 4)
                wkzgName = wkzgDaten[3] + " " + wkzgDaten[wkzgDaten.Count() - 1];
            else
                wkzgName = wkzgDaten[wkzgDaten.Count() - 2] + " " + wkzgDaten[wkzgDaten.Count() - 1];

            name.WerkzeugName = wkzgName.Trim();
            return name;
        }

        /// <summary>
        /// The name is every token after OPERATION_BEGINN or OPERATION_BEGIN, or after token 1 when
        /// neither is present, each followed by a space and then trimmed. Names containing 247 or
        /// either zero-point phrase yield an OperationsNullPunktAusTabelle with a Werkzeugdummy.
        /// All other names get the last Werkzeug in the list, or null if there is none.
        /// </summary>
        private static Operation getOperationsDaten(String currentLine, List<INCKomponent> komponentenliste)
        {
            currentLine = currentLine.Replace("(", "").Replace(")", "");
            currentLine = currentLine.Replace("[", "").Replace("]", "");
            currentLine = currentLine.Replace("{", "").Replace("}", "");
            String[] arr = currentLine.Split(new char[] { ' ' }, StringSplitOptions.RemoveEmptyEntries);
            String opName = "";
            int indexOfBeginn = Array.IndexOf(arr, "OPERATION_BEGINN");
            if (indexOfBeginn < 0)
                indexOfBeginn = Array.IndexOf(arr, "OPERATION_BEGIN");
            if (indexOfBeginn < 0 || indexOfBeginn >= arr.Length) indexOfBeginn = 1;
            for (int i = indexOfBeginn + 1; i <= arr.Length - 1; i++)
                opName += arr[i] + " ";
            Operation returnOperation = null;
            if (opName.Contains("247") ||
                opName.Contains("BEZUGSPUNKT SETZEN") ||
                opName.Contains("NULLPUNKTVERSCHIEBUNG SETZEN"))
            {
                returnOperation = new OperationsNullPunktAusTabelle();
                returnOperation.WerkzeugDerOP = new Werkzeugdummy();
            }
            else
            {
                returnOperation = new Operation();
                returnOperation.WerkzeugDerOP = komponentenliste.FindLast(tool => tool is Werkzeug) as Werkzeug;
                // Takes whichever came later in the list: the last workplane component, or the
                // workplane of the last zero-point operation. FindLastIndex returns -1 when
                // nothing matches, so without a zero-point operation the last workplane wins, and
                // with neither the result is null.
                if (komponentenliste.FindLastIndex(wpl => wpl is WorkPlaneKomponente) < komponentenliste.FindLastIndex(NPop => NPop is OperationsNullPunktAusTabelle))
                    returnOperation.WorkplaneDerOP = (komponentenliste.FindLast(NPop => NPop is OperationsNullPunktAusTabelle) as OperationsNullPunktAusTabelle).WorkplaneDerOP;
                else
                    returnOperation.WorkplaneDerOP = komponentenliste.FindLast(wpl => wpl is WorkPlaneKomponente) as WorkPlaneKomponente;
            }
            returnOperation.OperationsName = opName.Trim();
            return returnOperation;
        }

        /// <summary>
        /// Looks for a space-separated word containing STEUERUNG= and compares the text between its
        /// first and second '=' with the names Sinumerik, Heidenhain and MillPlus,
        /// case-sensitively; for example, "STEUERUNG=Sinumerik" gives PPS.Sinumerik. An unknown
        /// value keeps the scan going. If nothing matches, the extension .h, .mpf or .pm decides,
        /// ignoring case, and Heidenhain is the final default.
        /// </summary>
        private static PPS bestimmeSteuerung(List<string> header, string fileExtension)
        {
            foreach (var line in header)
            {
                if (line.Contains("STEUERUNG="))
                {
                    foreach (var word in line.Split(' '))
                    {
                        if (word.Contains("STEUERUNG="))
                        {
                            string steuerung = word.Split('=')[1];
                            if (steuerung == PPS.Sinumerik.ToString())
                                return PPS.Sinumerik;
                            else
                                if (steuerung == PPS.Heidenhain.ToString())
                                return PPS.Heidenhain;
                            else
                                if (steuerung == PPS.MillPlus.ToString())
                                return PPS.MillPlus;
                        }
                    }
                }
            }
            if (fileExtension.ToLower() == ".h") return PPS.Heidenhain;
            if (fileExtension.ToLower() == ".mpf") return PPS.Sinumerik;
            if (fileExtension.ToLower() == ".pm") return PPS.MillPlus;
            return PPS.Heidenhain;
        }
    }
}
