/*
 * Turns a measuring project into a TNC 640 probing program and two companion point tables, all
 * written as plain text lines. The single export method first builds a measured-value table and a
 * calculated-value table. Each gets a column description and one empty, numbered row per measuring
 * point, and both are written beside the program file unless text output is configured. It then
 * emits the program: a header and probe call taken from the first point, then one block per point
 * with approach moves, probe cycle parameters and result output, then optional plane, preset and
 * automation lines. The line list is passed through ReNumber before the program file is written.
 * Row numbers in the tables must stay in step with the counter used in the per-point TABWRITE
 * lines, and the column keys in both must match.
 */
using DatenModell;
using ZENLELIN;
using System;
using System.Collections.Generic;
using System.Linq;
using System.IO;
using System.Windows.Forms;

namespace MessenPP
{

    /// <summary>
    /// Heidenhain Postprocessor für TNC 640
    /// </summary>
    public class HeidenhainPP640 : IPP
    {
        /// <summary>
        /// PP Erzeugen für Heidenhain
        /// </summary>
        /// <param name="filename">Dateiname mit Endung z.b. Test.h</param>
        public void export(string filename, MessProjekt data)
        {
            // All numbers in the tables and program are formatted with this instance, so the
            // decimal point is always "." whatever the current culture; with F and
            // AnzahlKommastellenBeiMilimeter 3, 12.5 becomes "12.500" and -0.25 becomes "-0.250".
            var ourCI = new System.Globalization.NumberFormatInfo();
            ourCI.NumberDecimalSeparator = ".";

            // Base name of the program, e.g. "Test" for Test.h; it names the BEGIN/END PGM lines,
            // the tables referenced by TABOPEN and the automation file names, so program and
            // tables share it.
            string mPfadKeineEndung = Path.GetFileNameWithoutExtension(filename);
            // Directory of the program file; both tables are written there, joined to their names
            // with a backslash.
            string tmpPath = Path.GetDirectoryName(filename);

            // For Test.h this gives Test.Tab, the measured-value table.
            string tempDatenam = Path.GetFileNameWithoutExtension(filename) + ".Tab";

            // For Test.h this gives Test_calc.Tab, the calculated-value table.
            string tempDatenamCalc = Path.GetFileNameWithoutExtension(filename) + "_calc.Tab";

            // Die Table die in s Hindrhain geschrieben wird mit Kordiniaten
            List<string> mHeaderNameListen = new List<string>()
            {
                "XV",
                "YV",
                "ZV",
                "XK",
                "YK",
                "ZK",
                "TR",
                "TOL-",
                "TOL"
            };

            // Die Table die in s Hindrhain geschrieben wird mit Kordiniaten
            List<string> mHeaderNameKordina = new List<string>
            {
                "XI",
                "YI",
                "ZI",
                "XS",
                "YS",
                "ZS",
                "TOL"
            };

            List<string> mOpenAchsenListen = new List<string>
            {
                "ANFAHRVEKTOR IN X",
                "ANFAHRVEKTOR IN Y",
                "ANFAHRVEKTOR IN Z",
                "ABWEICHUNG IN X",
                "ABWEICHUNG IN Y",
                "ABWEICHUNG IN Z",
                "TASTER RADIUS",
                "TOL-",
                "TOL+"
            };

            List<string> mOpenXYZListen = new List<string>
            {
                "IST X",
                "IST Y",
                "IST Z",
                "SOLL X",
                "SOLL Y",
                "SOLL Z",
                "ABWEICHUNG VEKTOR"
            };

            // Venarbeitung der Daten die in die HEidenhain Datendiei geschrieben werden
            // XI YT ZI XS YS ZS TOL
            // XV YV ZV XK YK ZK TR TOL-
            string tmpHeader = "";
            // Accumulates the calc table's column keys, each padded to 13 characters, for its
            // header row and its row width.
            string tmpHeaderCal = "";

            // Counter reused across the sections: row numbers of the first table, pass index of
            // the calc column loop, row numbers of the calc table, and finally the measuring point
            // number in the program.
            int zähler = 0;

            // Lines of the measured-value table in the table format: a BEGIN line, a
            // TableDescription block, the header row, one row per point and [END].
            List<string> myoutPutStringList = new List<string>();

            // The BEGIN line carries the base name, the same name the program's first TABOPEN
            // uses.
            myoutPutStringList.Add("BEGIN " + mPfadKeineEndung + ".tab MM");
            myoutPutStringList.Add("TableDescription (");
            myoutPutStringList.Add("  columns:= [");
            // NR is the first column, unique and read-only, and is named as primary key below; the
            // leading number of each data row fills it.
            myoutPutStringList.Add("    CfgColumnDescription (");
            myoutPutStringList.Add("      key:=\"NR\",");
            myoutPutStringList.Add("      width:=10,");
            myoutPutStringList.Add("      unit:=DEC,");
            myoutPutStringList.Add("      initial:=\"0\",");
            myoutPutStringList.Add("      minimum:=\"0\",");
            myoutPutStringList.Add("      maximum:=\"999999999\",");
            myoutPutStringList.Add("      unique:=TRUE,");
            myoutPutStringList.Add("      readonly:=TRUE");
            myoutPutStringList.Add("    ),");

            // Counts passes of the column loop; compared with AnzahlSolleingäbe to choose the
            // closing line of each column description.
            var CountDurchläufe = 0;
            // Index of the last coordinate column: 7 keys give 6. Every description before it
            // closes with a comma and the last one without, so the columns list ends without a
            // trailing comma.
            var AnzahlSolleingäbe = mHeaderNameKordina.Count() - 1;

            // Emits one LENGTH column of width 13 for each of XI, YI, ZI, XS, YS, ZS and TOL, and
            // builds the header text from the same keys, so description and header row come from
            // one list.
            foreach (string item in mHeaderNameKordina)
            {
                myoutPutStringList.Add("    CfgColumnDescription (");
                // The key is quoted here; the TABWRITE lines of the program address these same
                // keys by name.
                myoutPutStringList.Add("      key:=\"" + item + "\",");
                myoutPutStringList.Add("      width:=13,");
                myoutPutStringList.Add("      unit:=LENGTH,");
                myoutPutStringList.Add("      minimum:=\"-99999.99999\",");
                myoutPutStringList.Add("      maximum:=\"+99999.99999\",");
                myoutPutStringList.Add("      unique:=FALSE,");
                myoutPutStringList.Add("      unitIsInch:=FALSE");

                string mErstenUndMittelWert = ("    ),");
                string mLetzterWert = "    )";

                // Passes 0 to 5 write "),", pass 6 writes ")"; a pass beyond the last index would
                // write neither.
                if (CountDurchläufe < AnzahlSolleingäbe)
                {
                    myoutPutStringList.Add(mErstenUndMittelWert);
                }
                else if (CountDurchläufe == AnzahlSolleingäbe)
                {
                    myoutPutStringList.Add(mLetzterWert);
                }

                // Each key padded to 13 characters, matching width 13; after all seven keys the
                // header text is 91 characters long.
                tmpHeader = tmpHeader + item.PadRight(13, ' ');
                CountDurchläufe = CountDurchläufe + 1;
            }

            // Closes the column list and names NR as primary key before the language texts.
            myoutPutStringList.Add("  ],");
            myoutPutStringList.Add("  primaryKey:=\"NR\",");
            // Fixed per-language column texts for X, Y, Z, A, C and DOC, written verbatim; they do
            // not depend on the key lists above.
            myoutPutStringList.Add("  columnText:= [");
            myoutPutStringList.Add("    \"X de 'Koordinate?'\",");
            myoutPutStringList.Add("    \"X en 'Coordinate?'\",");
            myoutPutStringList.Add("    \"X cs 'SOURADNICE?'\",");
            myoutPutStringList.Add("    \"X fr 'CoordonnÃ©e?'\",");
            myoutPutStringList.Add("    \"X da 'KOORDINAT ?'\",");
            myoutPutStringList.Add("    \"X es 'Â¿Coordenada?'\",");
            myoutPutStringList.Add("    \"X fi 'KOORDINAATIT?'\",");
            myoutPutStringList.Add("    \"X hu 'KoordinÃ¡ta?'\",");
            myoutPutStringList.Add("    \"X it 'Coordinate?'\",");
            myoutPutStringList.Add("    \"X nl 'CoÃ¶rdinaat?'\",");
            myoutPutStringList.Add("    \"X pl 'Wspolrzedne?'\",");
            myoutPutStringList.Add("    \"X pt 'Coordenada?'\",");
            myoutPutStringList.Add("    \"X sv 'KOORDINAT ?'\",");
            myoutPutStringList.Add("    \"Y de 'Koordinate?'\",");
            myoutPutStringList.Add("    \"Y en 'Coordinate?'\",");
            myoutPutStringList.Add("    \"Y cs 'SOURADNICE?'\",");
            myoutPutStringList.Add("    \"Y fr 'CoordonnÃ©e?'\",");
            myoutPutStringList.Add("    \"Y da 'KOORDINAT ?'\",");
            myoutPutStringList.Add("    \"Y es 'Â¿Coordenada?'\",");
            myoutPutStringList.Add("    \"Y fi 'KOORDINAATIT?'\",");
            myoutPutStringList.Add("    \"Y hu 'KoordinÃ¡ta?'\",");
            myoutPutStringList.Add("    \"Y it 'Coordinate?'\",");
            myoutPutStringList.Add("    \"Y nl 'CoÃ¶rdinaat?'\",");
            myoutPutStringList.Add("    \"Y pl 'Wspolrzedne?'\",");
            myoutPutStringList.Add("    \"Y pt 'Coordenada?'\",");
            myoutPutStringList.Add("    \"Y sv 'KOORDINAT ?'\",");
            myoutPutStringList.Add("    \"Z de 'Koordinate?'\",");
            myoutPutStringList.Add("    \"Z en 'Coordinate?'\",");
            myoutPutStringList.Add("    \"Z cs 'SOURADNICE?'\",");
            myoutPutStringList.Add("    \"Z fr 'CoordonnÃ©e?'\",");
            myoutPutStringList.Add("    \"Z da 'KOORDINAT ?'\",");
            myoutPutStringList.Add("    \"Z es 'Â¿Coordenada?'\",");
            myoutPutStringList.Add("    \"Z fi 'KOORDINAATIT?'\",");
            myoutPutStringList.Add("    \"Z hu 'KoordinÃ¡ta?'\",");
            myoutPutStringList.Add("    \"Z it 'Coordinate?'\",");
            myoutPutStringList.Add("    \"Z nl 'CoÃ¶rdinaat?'\",");
            myoutPutStringList.Add("    \"Z pl 'Wspolrzedne?'\",");
            myoutPutStringList.Add("    \"Z pt 'Coordenada?'\",");
            myoutPutStringList.Add("    \"Z sv 'KOORDINAT ?'\",");
            myoutPutStringList.Add("    \"A de 'Koordinate?'\",");
            myoutPutStringList.Add("    \"A en 'Coordinate?'\",");
            myoutPutStringList.Add("    \"A cs 'SOURADNICE?'\",");
            myoutPutStringList.Add("    \"A fr 'CoordonnÃ©e?'\",");
            myoutPutStringList.Add("    \"A da 'KOORDINAT ?'\",");
            myoutPutStringList.Add("    \"A es 'Â¿Coordenada?'\",");
            myoutPutStringList.Add("    \"A fi 'KOORDINAATIT?'\",");
            myoutPutStringList.Add("    \"A hu 'KoordinÃ¡ta?'\",");
            myoutPutStringList.Add("    \"A it 'Coordinate?'\",");
            myoutPutStringList.Add("    \"A nl 'CoÃ¶rdinaat?'\",");
            myoutPutStringList.Add("    \"A pl 'Wspolrzedne?'\",");
            myoutPutStringList.Add("    \"A pt 'Coordenada?'\",");
            myoutPutStringList.Add("    \"A sv 'KOORDINAT ?'\",");
            myoutPutStringList.Add("    \"C de 'Koordinate?'\",");
            myoutPutStringList.Add("    \"C en 'Coordinate?'\",");
            myoutPutStringList.Add("    \"C cs 'SOURADNICE?'\",");
            myoutPutStringList.Add("    \"C fr 'CoordonnÃ©e?'\",");
            myoutPutStringList.Add("    \"C da 'KOORDINAT ?'\",");
            myoutPutStringList.Add("    \"C es 'Â¿Coordenada?'\",");
            myoutPutStringList.Add("    \"C fi 'KOORDINAATIT?'\",");
            myoutPutStringList.Add("    \"C hu 'KoordinÃ¡ta?'\",");
            myoutPutStringList.Add("    \"C it 'Coordinate?'\",");
            myoutPutStringList.Add("    \"C nl 'CoÃ¶rdinaat?'\",");
            myoutPutStringList.Add("    \"C pl 'Wspolrzedne?'\",");
            myoutPutStringList.Add("    \"C pt 'Coordenada?'\",");
            myoutPutStringList.Add("    \"C sv 'KOORDINAT ?'\",");
            myoutPutStringList.Add("    \"DOC de 'Bemerkung'\",");
            myoutPutStringList.Add("    \"DOC en 'Remark'\",");
            myoutPutStringList.Add("    \"DOC cs 'Remark'\",");
            myoutPutStringList.Add("    \"DOC fr 'Remark'\",");
            myoutPutStringList.Add("    \"DOC da 'Remark'\",");
            myoutPutStringList.Add("    \"DOC es 'Remark'\",");
            myoutPutStringList.Add("    \"DOC fi 'Remark'\",");
            myoutPutStringList.Add("    \"DOC hu 'Remark'\",");
            myoutPutStringList.Add("    \"DOC it 'Remark'\",");
            myoutPutStringList.Add("    \"DOC nl 'Remark'\",");
            myoutPutStringList.Add("    \"DOC pl 'Remark'\",");
            myoutPutStringList.Add("    \"DOC pt 'Remark'\",");
            myoutPutStringList.Add("    \"DOC sv 'Remark'\"");
            myoutPutStringList.Add("  ]");
            myoutPutStringList.Add(")");
            // Header row: NR padded to 10 plus the padded keys, 10 + 91 = 101 characters.
            myoutPutStringList.Add("NR".PadRight(10, ' ') + tmpHeader);
            // Rows are numbered from 1, the same numbering the program's TABWRITE lines use for
            // point 1 onward.
            zähler = 1;


            // One empty row per measuring point, so every row the program later writes into
            // already exists; the row count equals the point count.
            foreach (var item in data.MesspunktListe)
            {
                //Zusammenabeit von Header und Zeile
                int LängeNeueZeile = ("NR".PadRight(10, ' ') + tmpHeader).Length;
                // A row holds only its number, padded to the header width, e.g. "1" followed by
                // 100 spaces; the value columns are left blank for the program to fill.
                myoutPutStringList.Add(zähler.ToString().PadRight(LängeNeueZeile, ' '));
                zähler = zähler + 1;
            }

            // Closing marker of the table.
            myoutPutStringList.Add("[END]");

            // The table file is written only in table mode; with ErgebnissAusgabeInTabOderText
            // true the program prints results with F-PRINT instead, and no table file is produced.
            if (DatenModell.globalConfigHeidenhain.ErgebnissAusgabeInTabOderText == false)
            {
                // WriteAllLines replaces any existing file of that name.
                System.IO.File.WriteAllLines(tmpPath + "\\" + tempDatenam, myoutPutStringList.ToArray());
            }

            // Lines of the calculated-value table, built the same way as the first but with the
            // nine keys XV to TOL.
            List<string> myoutPutStringListCalc = new List<string>();

            // The BEGIN line uses base_calc.tab, the name the program's second TABOPEN uses.
            myoutPutStringListCalc.Add("BEGIN " + mPfadKeineEndung + "_calc.tab MM");
            myoutPutStringListCalc.Add("TableDescription (");
            myoutPutStringListCalc.Add("  columns:= [");
            myoutPutStringListCalc.Add("    CfgColumnDescription (");
            myoutPutStringListCalc.Add("      key:=\"NR\",");
            myoutPutStringListCalc.Add("      width:=10,");
            myoutPutStringListCalc.Add("      unit:=DEC,");
            myoutPutStringListCalc.Add("      initial:=\"0\",");
            myoutPutStringListCalc.Add("      minimum:=\"0\",");
            myoutPutStringListCalc.Add("      maximum:=\"999999999\",");
            myoutPutStringListCalc.Add("      unique:=TRUE,");
            myoutPutStringListCalc.Add("      readonly:=TRUE");
            myoutPutStringListCalc.Add("    ),");

            // Last index 8 for nine keys, so only the TOL column closes without a comma.
            AnzahlSolleingäbe = mHeaderNameListen.Count() - 1;
            // zähler serves as the pass counter of the column loop here and is set to 1 again
            // before the rows are written.
            zähler = 0;

            // Same column layout as the first table: width 13, LENGTH, range from -99999.99999 to
            // +99999.99999.
            foreach (string item in mHeaderNameListen)
            {
                myoutPutStringListCalc.Add("    CfgColumnDescription (");
                myoutPutStringListCalc.Add("      key:=\"" + item + "\",");
                myoutPutStringListCalc.Add("      width:=13,");
                myoutPutStringListCalc.Add("      unit:=LENGTH,");
                myoutPutStringListCalc.Add("      minimum:=\"-99999.99999\",");
                myoutPutStringListCalc.Add("      maximum:=\"+99999.99999\",");
                myoutPutStringListCalc.Add("      unique:=FALSE,");
                myoutPutStringListCalc.Add("      unitIsInch:=FALSE");

                string mErstenUndMittelWert = "    ),";
                string mLetzterWert = "    )";

                if (zähler < AnzahlSolleingäbe)
                {
                    myoutPutStringListCalc.Add(mErstenUndMittelWert);
                }
                else if (zähler == AnzahlSolleingäbe)
                {
                    myoutPutStringListCalc.Add(mLetzterWert);
                }

                // After nine keys the header text is 117 characters, so header and rows of this
                // table are 127 characters wide.
                tmpHeaderCal = tmpHeaderCal + item.PadRight(13, ' ');
                zähler = zähler + 1;
            }

            myoutPutStringListCalc.Add("  ],");
            myoutPutStringListCalc.Add("  primaryKey:=\"NR\",");
            myoutPutStringListCalc.Add("  columnText:= [");
            myoutPutStringListCalc.Add("    \"X de 'Koordinate?'\",");
            myoutPutStringListCalc.Add("    \"X en 'Coordinate?'\",");
            myoutPutStringListCalc.Add("    \"X cs 'SOURADNICE?'\",");
            myoutPutStringListCalc.Add("    \"X fr 'CoordonnÃ©e?'\",");
            myoutPutStringListCalc.Add("    \"X da 'KOORDINAT ?'\",");
            myoutPutStringListCalc.Add("    \"X es 'Â¿Coordenada?'\",");
            myoutPutStringListCalc.Add("    \"X fi 'KOORDINAATIT?'\",");
            myoutPutStringListCalc.Add("    \"X hu 'KoordinÃ¡ta?'\",");
            myoutPutStringListCalc.Add("    \"X it 'Coordinate?'\",");
            myoutPutStringListCalc.Add("    \"X nl 'CoÃ¶rdinaat?'\",");
            myoutPutStringListCalc.Add("    \"X pl 'Wspolrzedne?'\",");
            myoutPutStringListCalc.Add("    \"X pt 'Coordenada?'\",");
            myoutPutStringListCalc.Add("    \"X sv 'KOORDINAT ?'\",");
            myoutPutStringListCalc.Add("    \"Y de 'Koordinate?'\",");
            myoutPutStringListCalc.Add("    \"Y en 'Coordinate?'\",");
            myoutPutStringListCalc.Add("    \"Y cs 'SOURADNICE?'\",");
            myoutPutStringListCalc.Add("    \"Y fr 'CoordonnÃ©e?'\",");
            myoutPutStringListCalc.Add("    \"Y da 'KOORDINAT ?'\",");
            myoutPutStringListCalc.Add("    \"Y es 'Â¿Coordenada?'\",");
            myoutPutStringListCalc.Add("    \"Y fi 'KOORDINAATIT?'\",");
            myoutPutStringListCalc.Add("    \"Y hu 'KoordinÃ¡ta?'\",");
            myoutPutStringListCalc.Add("    \"Y it 'Coordinate?'\",");
            myoutPutStringListCalc.Add("    \"Y nl 'CoÃ¶rdinaat?'\",");
            myoutPutStringListCalc.Add("    \"Y pl 'Wspolrzedne?'\",");
            myoutPutStringListCalc.Add("    \"Y pt 'Coordenada?'\",");
            myoutPutStringListCalc.Add("    \"Y sv 'KOORDINAT ?'\",");
            myoutPutStringListCalc.Add("    \"Z de 'Koordinate?'\",");
            myoutPutStringListCalc.Add("    \"Z en 'Coordinate?'\",");
            myoutPutStringListCalc.Add("    \"Z cs 'SOURADNICE?'\",");
            myoutPutStringListCalc.Add("    \"Z fr 'CoordonnÃ©e?'\",");
            myoutPutStringListCalc.Add("    \"Z da 'KOORDINAT ?'\",");
            myoutPutStringListCalc.Add("    \"Z es 'Â¿Coordenada?'\",");
            myoutPutStringListCalc.Add("    \"Z fi 'KOORDINAATIT?'\",");
            myoutPutStringListCalc.Add("    \"Z hu 'KoordinÃ¡ta?'\",");
            myoutPutStringListCalc.Add("    \"Z it 'Coordinate?'\",");
            myoutPutStringListCalc.Add("    \"Z nl 'CoÃ¶rdinaat?'\",");
            myoutPutStringListCalc.Add("    \"Z pl 'Wspolrzedne?'\",");
            myoutPutStringListCalc.Add("    \"Z pt 'Coordenada?'\",");
            myoutPutStringListCalc.Add("    \"Z sv 'KOORDINAT ?'\",");
            myoutPutStringListCalc.Add("    \"A de 'Koordinate?'\",");
            myoutPutStringListCalc.Add("    \"A en 'Coordinate?'\",");
            myoutPutStringListCalc.Add("    \"A cs 'SOURADNICE?'\",");
            myoutPutStringListCalc.Add("    \"A fr 'CoordonnÃ©e?'\",");
            myoutPutStringListCalc.Add("    \"A da 'KOORDINAT ?'\",");
            myoutPutStringListCalc.Add("    \"A es 'Â¿Coordenada?'\",");
            myoutPutStringListCalc.Add("    \"A fi 'KOORDINAATIT?'\",");
            myoutPutStringListCalc.Add("    \"A hu 'KoordinÃ¡ta?'\",");
            myoutPutStringListCalc.Add("    \"A it 'Coordinate?'\",");
            myoutPutStringListCalc.Add("    \"A nl 'CoÃ¶rdinaat?'\",");
            myoutPutStringListCalc.Add("    \"A pl 'Wspolrzedne?'\",");
            myoutPutStringListCalc.Add("    \"A pt 'Coordenada?'\",");
            myoutPutStringListCalc.Add("    \"A sv 'KOORDINAT ?'\",");
            myoutPutStringListCalc.Add("    \"C de 'Koordinate?'\",");
            myoutPutStringListCalc.Add("    \"C en 'Coordinate?'\",");
            myoutPutStringListCalc.Add("    \"C cs 'SOURADNICE?'\",");
            myoutPutStringListCalc.Add("    \"C fr 'CoordonnÃ©e?'\",");
            myoutPutStringListCalc.Add("    \"C da 'KOORDINAT ?'\",");
            myoutPutStringListCalc.Add("    \"C es 'Â¿Coordenada?'\",");
            myoutPutStringListCalc.Add("    \"C fi 'KOORDINAATIT?'\",");
            myoutPutStringListCalc.Add("    \"C hu 'KoordinÃ¡ta?'\",");
            myoutPutStringListCalc.Add("    \"C it 'Coordinate?'\",");
            myoutPutStringListCalc.Add("    \"C nl 'CoÃ¶rdinaat?'\",");
            myoutPutStringListCalc.Add("    \"C pl 'Wspolrzedne?'\",");
            myoutPutStringListCalc.Add("    \"C pt 'Coordenada?'\",");
            myoutPutStringListCalc.Add("    \"C sv 'KOORDINAT ?'\",");
            myoutPutStringListCalc.Add("    \"DOC de 'Bemerkung'\",");
            myoutPutStringListCalc.Add("    \"DOC en 'Remark'\",");
            myoutPutStringListCalc.Add("    \"DOC cs 'Remark'\",");
            myoutPutStringListCalc.Add("    \"DOC fr 'Remark'\",");
            myoutPutStringListCalc.Add("    \"DOC da 'Remark'\",");
            myoutPutStringListCalc.Add("    \"DOC es 'Remark'\",");
            myoutPutStringListCalc.Add("    \"DOC fi 'Remark'\",");
            myoutPutStringListCalc.Add("    \"DOC hu 'Remark'\",");
            myoutPutStringListCalc.Add("    \"DOC it 'Remark'\",");
            myoutPutStringListCalc.Add("    \"DOC nl 'Remark'\",");
            myoutPutStringListCalc.Add("    \"DOC pl 'Remark'\",");
            myoutPutStringListCalc.Add("    \"DOC pt 'Remark'\",");
            myoutPutStringListCalc.Add("    \"DOC sv 'Remark'\"");
            myoutPutStringListCalc.Add("  ]");
            myoutPutStringListCalc.Add(")");
            // Header row of the calc table: NR plus the nine padded keys.
            myoutPutStringListCalc.Add("NR".PadRight(10, ' ') + tmpHeaderCal);
            // Row numbering restarts at 1, so both tables use the same row number for the same
            // point.
            zähler = 1;

            // One empty row per point, as in the first table.
            foreach (var item in data.MesspunktListe)
            {

                //Zusammenabeit von Header und Zeile
                int mLängeNeueZeile = ("NR".PadRight(10, ' ') + tmpHeaderCal).Length;
                myoutPutStringListCalc.Add(zähler.ToString().PadRight(mLängeNeueZeile, ' '));
                zähler = zähler + 1;
            }

            myoutPutStringListCalc.Add("[END]");

            //Schreiben wenn nicht auf Maschinenmont Ausgabe Ausgewählt wurde
            if (DatenModell.globalConfigHeidenhain.ErgebnissAusgabeInTabOderText == false)
            {
                // Written under the same flag as the first table.
                System.IO.File.WriteAllLines(tmpPath + "\\" + tempDatenamCalc, myoutPutStringListCalc.ToArray());
            }

            //Anfang des Eigentlichen H Dokuments
            List<string> myoutListe = new List<string>();

            // From here zähler is the measuring point number. It is incremented at the start of
            // each point block, so point k writes row k in both tables.
            zähler = 0;

            // Program header values come from the first point; an empty point list fails here with
            // an index exception, after the tables have already been written.
            Messpunkt item2 = data.MesspunktListe[0];

            // Radius times two gives the diameter printed in the header comment, e.g. radius 1.5
            // gives 3.000.
            double mTasterDurchmesser = item2.CurrentTaster.Tasterradius_in_mm * 2;
            double mMessDistance = item2.Anfahrlaenge_mm;
            // Zmax of the first point's workpiece stays fixed for the whole program and is added
            // to each point's safety plane to form the retract height.
            double mWerkzeugOberkante = item2.Werkstueck.Zmax;
            double mSicherheitsEbene = item2.SicherheitsEbene;
            // Current probe name; each point's probe name is compared with it to detect a probe
            // change.
            var mTasterName = item2.CurrentTaster.TasterName;

            // Program start line. It already carries number 0 and the base name, and END PGM at
            // the end repeats the same name.
            myoutListe.Add("0  BEGIN PGM " + mPfadKeineEndung + " MM");
            myoutListe.Add("; MESSEN 3D");
            // Header comments use the same fixed-decimal formatting as all coordinates.
            myoutListe.Add("; MESSKUGEL DURCHMESSER= " + mTasterDurchmesser.ToString("F" + DatenModell.globalConfigSystem.AnzahlKommastellenBeiMilimeter, ourCI));
            myoutListe.Add("; MESSDISTANZ= " + mMessDistance.ToString("F" + DatenModell.globalConfigSystem.AnzahlKommastellenBeiMilimeter, ourCI));
            myoutListe.Add("; WERKSTUECK_OBERS_Z= " + mWerkzeugOberkante.ToString("F" + DatenModell.globalConfigSystem.AnzahlKommastellenBeiMilimeter, ourCI));
            // A nonzero ErzeugeDrezahl adds an S word with that speed to the TOOL CALL; 0 leaves
            // it out.
            if (DatenModell.globalConfigHeidenhain.ErzeugeDrezahl != 0)
            {
                myoutListe.Add("TOOL CALL " + mTasterName + " Z S" + DatenModell.globalConfigHeidenhain.ErzeugeDrezahl);
            }

            else
            {
                myoutListe.Add("TOOL CALL " + mTasterName + " Z");
            }

            // Cycle 201 is selected from the configured cycle folder and called once before any
            // point is measured. The folder text is concatenated with no separator added, so the
            // configured value supplies any separator it needs.
            myoutListe.Add("SEL CYCLE \"" + DatenModell.globalConfigHeidenhain.FesterTncOrdnerDerZyklen + "201.cyc\"");
            myoutListe.Add("CYCL CALL");

            // A second TOOL CALL follows cycle 201, with DL-Q1116 as the delta length. The flag
            // decides whether the probe name is repeated, and ErzeugeDrezahl again decides the S
            // word.
            if (DatenModell.globalConfigHeidenhain.WerkzeugNameBeiDoppeltemToolCall == true)
            {
                if (DatenModell.globalConfigHeidenhain.ErzeugeDrezahl != 0)
                {
                    myoutListe.Add("TOOL CALL " + mTasterName + " Z S" + DatenModell.globalConfigHeidenhain.ErzeugeDrezahl + " DL-Q1116 ; MESSTASTER");

                }
                else
                {
                    myoutListe.Add("TOOL CALL " + mTasterName + " Z DL-Q1116");

                }
            }
            else
            {
                if (DatenModell.globalConfigHeidenhain.ErzeugeDrezahl != 0)
                {
                    myoutListe.Add("TOOL CALL  Z S" + DatenModell.globalConfigHeidenhain.ErzeugeDrezahl + " DL -Q1116");
                }
                else
                {
                    myoutListe.Add("TOOL CALL  Z DL-Q1116");
                }

            }
            // The four preset checks share one flag, so the blank line, CYCL DEF 247, its Q339
            // line and the closing blank line appear together and in this order.
            if (DatenModell.globalConfigHeidenhain.VerwendePreset == true)
            {
                myoutListe.Add(" ");
            }
            if (DatenModell.globalConfigHeidenhain.VerwendePreset == true)
            {
                myoutListe.Add("CYCL DEF 247 BEZUGSPUNKT SETZEN ~");
            }
            if (DatenModell.globalConfigHeidenhain.VerwendePreset == true)
            {
                // A literal plus sign precedes PresetNummer, e.g. 5 gives Q339=+5.
                myoutListe.Add("     Q339=+" + DatenModell.globalConfigHeidenhain.PresetNummer + ";BEZUGSPUNKT-NUMMER");
            }
            if (DatenModell.globalConfigHeidenhain.VerwendePreset == true)
            {
                myoutListe.Add(" ");
            }
            // Optional plane statements before the first point; after the last point, matching
            // reset lines follow under the same two flags.
            if (DatenModell.globalConfigHeidenhain.PpAusgabeAchsenNullstellen == true)
            {
                myoutListe.Add("PLANE SPATIAL SPA+0 SPB+0 SPC+0 STAY");
            }
            if (DatenModell.globalConfigHeidenhain.PpAusgabePlanResetTurn == true)
            {
                myoutListe.Add("PLANE RESET TURN MB MAX FMAX");
            }
            // One block per measuring point, in list order: probe change check, header comment and
            // tolerances, orientation, approach, probe cycle, retract, calculation cycle and
            // result output.
            foreach (var item in data.MesspunktListe)
            {
                //Parameterübergabe aus Liste
                mTasterDurchmesser = item.CurrentTaster.Tasterradius_in_mm * 2;
                mMessDistance = item.Anfahrlaenge_mm;
                mSicherheitsEbene = item.SicherheitsEbene;
                var mTasterNameTMP = item.CurrentTaster.TasterName;


                //bestimmen welche Wert an die CL
                double mX_NormVektorDreidim = item.X_FlächenPunktRelInMillimeter + item.X_NormVector_Rel * mMessDistance;
                double mY_NormVektorDreidim = item.Y_FlächenPunktRelInMillimeter + item.Y_NormVector_Rel * mMessDistance;
                double mZ_NormVektorDreidim = item.Z_FlächenPunktRelInMillimeter + item.Z_NormVector_Rel * mMessDistance;

                // Retract height: the point's safety plane above the first point's Zmax, e.g. 50 +
                // 30 gives Z80.
                double mWerkstueckOberkanteaufz = mSicherheitsEbene + mWerkzeugOberkante;

                // Surface point values for the MESSPUNKT comment line.
                double mX_FlächenPunktRelInMillimeter = item.X_FlächenPunktRelInMillimeter;
                double mY_FlächenPunktRelInMillimeter = item.Y_FlächenPunktRelInMillimeter;
                double mZ_FlächenPunktRelInMillimeter = item.Z_FlächenPunktRelInMillimeter;

                // The same surface point again, written as set values into Q1013 to Q1015.
                double vHoleX_FlächenPunktRelInMillimeter = item.X_FlächenPunktRelInMillimeter;
                double vHoleY_FlächenPunktRelInMillimeter = item.Y_FlächenPunktRelInMillimeter;
                double vHoleZ_FlächenPunktRelInMillimeter = item.Z_FlächenPunktRelInMillimeter;

                // X and Y of the start point, used for the rapid move at retract height before
                // descending to the full start point.
                double vPosX_NormVektorDreidim = item.X_FlächenPunktRelInMillimeter + item.X_NormVector_Rel * mMessDistance;
                double vPosY_NormVektorDreidim = item.Y_FlächenPunktRelInMillimeter + item.Y_NormVector_Rel * mMessDistance;

                double vMessDistance = mMessDistance;



                // Approach length as text for the ABST word of the probe cycle.
                var vMessDistance1 = mMessDistance.ToString("F" + DatenModell.globalConfigSystem.AnzahlKommastellenBeiMilimeter, ourCI);

                // The probing direction is the negated normal, pointing from the start point back
                // toward the surface. It goes into Q1110 to Q1112 and serves as the incremental
                // direction of TCH PROBE 4.2.
                double vRichtungsVektorX_1 = item.X_NormVector_Rel * (-1);
                double vRichtungsVektorY_1 = item.Y_NormVector_Rel * (-1);
                double vRichtungsVektorZ_1 = item.Z_NormVector_Rel * (-1);

                double x_1;
                double y_1;
                double z_1;
                double x_2;
                double y_2;
                double z_2;
                double winkel;


                // The angle uses only the normal's XY projection, measured against the X axis (1,
                // 0, 0); Z is set to zero.
                x_1 = item.X_NormVector_Rel;
                y_1 = item.Y_NormVector_Rel;
                z_1 = 0;

                // A purely vertical normal has no XY direction and would divide by zero below, so
                // it is treated as pointing along +X and gives angle 0.
                if (x_1 == 0 & y_1 == 0)
                {
                    z_1 = 0;
                    x_1 = 1;
                }

                x_2 = 1;
                y_2 = 0;
                z_2 = 0;

                // Cosine of the angle between the projection and +X, converted to degrees in the
                // range 0 to 180; e.g. (0.6, -0.8) gives acos(0.6) = 53.13.
                winkel = Math.Acos((x_1 * x_2 + y_1 * y_2 + z_1 * z_2) / (Math.Sqrt(Math.Pow(x_1, 2) + Math.Pow(y_1, 2) + Math.Pow(z_1, 2)) * Math.Sqrt(Math.Pow(x_2, 2) + Math.Pow(y_2, 2) + Math.Pow(z_2, 2)))) * 180 / Math.PI;

                //1. Quadrant
                if (x_1 > 0 & y_1 > 0)
                {
                    // Projections with Y at or above zero keep the acos result, e.g. (-0.6, 0.8)
                    // stays 126.87; only negative Y changes the value below.
                    winkel = winkel - 0;
                }

                //2. Quadrant
                if (x_1 < 0 & y_1 > 0)
                {
                    winkel = winkel - 0;
                }

                //3. Quadrant
                if (x_1 < 0 & y_1 < 0)
                {
                    // Negative Y mirrors the angle so that it runs 0 to 360 counterclockwise from
                    // +X: (0.6, -0.8) becomes 360 - 53.13 = 306.87, and (-0.6, -0.8) becomes 360 -
                    // 126.87 = 233.13.
                    winkel = 360 - winkel;
                }

                //4. Quadrant
                if (x_1 > 0 & y_1 < 0)
                {
                    winkel = 360 - winkel;
                }

                //Koordinatenachsenwerte
                if (x_1 > 0 & y_1 == 0)
                {
                    winkel = winkel - 0;
                }

                if (x_1 == 0 & y_1 > 0)
                {
                    winkel = winkel - 0;
                }

                if (x_1 < 0 & y_1 == 0)
                {
                    winkel = winkel - 0;
                }

                if (x_1 == 0 & y_1 < 0)
                {
                    // Straight -Y gives 360 - 90 = 270, while straight +X, +Y and -X keep 0, 90
                    // and 180.
                    winkel = 360 - winkel;
                }

                // Rounded to two decimals before being written into Q43 and Q900.
                winkel = Math.Round(winkel, 2);

                //Tatser Wechsel wenn es einen gibt wird hier ein TOOL CALL ausgegeben
                if (mTasterName != mTasterNameTMP)
                {
                    // On a probe change, this point's block is preceded by a new TOOL CALL with
                    // fixed S100, the cycle 201 selection and a second TOOL CALL with DL-Q1116.
                    // The first point does not enter here, because mTasterName was taken from it.
                    myoutListe.Add("TOOL CALL " + mTasterNameTMP + " Z S100");
                    myoutListe.Add("SEL CYCLE \"" + DatenModell.globalConfigHeidenhain.FesterTncOrdnerDerZyklen + "201.cyc\"");
                    if (DatenModell.globalConfigHeidenhain.WerkzeugNameBeiDoppeltemToolCall == true)
                    {
                        myoutListe.Add("TOOL CALL " + mTasterNameTMP + " Z S100 DL-Q1116");
                    }
                    else
                    {
                        myoutListe.Add("TOOL CALL  Z S100 DL-Q1116");
                    }

                    // A modal message box appears for each change during export, and the export
                    // waits until it is confirmed.
                    MessageBox.Show("Achtung Messtaster wurde gewechselt bitte prüfen");
                    // Keeps the new probe as current, so following points with the same probe do
                    // not repeat the change.
                    mTasterName = mTasterNameTMP;
                }

                //Messpunkt/ Programmkopf

                zähler = zähler + 1;
                // The point number in this comment equals the row number used by the TABWRITE
                // lines further down.
                myoutListe.Add("; MESSPUNKT NR" + zähler + " X" + mX_FlächenPunktRelInMillimeter.ToString("F" + DatenModell.globalConfigSystem.AnzahlKommastellenBeiMilimeter, ourCI) + " Y" + mY_FlächenPunktRelInMillimeter.ToString("F" + DatenModell.globalConfigSystem.AnzahlKommastellenBeiMilimeter, ourCI) + " Z" + mZ_FlächenPunktRelInMillimeter.ToString("F" + DatenModell.globalConfigSystem.AnzahlKommastellenBeiMilimeter, ourCI));
                myoutListe.Add("; MESSDISTANZ= " + mMessDistance.ToString("F" + DatenModell.globalConfigSystem.AnzahlKommastellenBeiMilimeter, ourCI));
                // Tolerance limits go into Q780 and Q781, which table mode later writes into the
                // TOL- and TOL columns of the calc table.
                myoutListe.Add("FN0: Q780=" + item.MyTolerance.ToleranzMin.ToString("F" + DatenModell.globalConfigSystem.AnzahlKommastellenBeiMilimeter, ourCI) + " ; ToleranzMin");
                myoutListe.Add("FN0: Q781=" + item.MyTolerance.ToleranzMax.ToString("F" + DatenModell.globalConfigSystem.AnzahlKommastellenBeiMilimeter, ourCI) + " ; ToleranzMax");
                // Q43 is Q1442 minus the rounded surface angle and feeds orientation cycle 13 on
                // the next two lines.
                myoutListe.Add("Q43 = Q1442 - " + Math.Abs(winkel).ToString("F" + DatenModell.globalConfigSystem.AnzahlKommastellenBeiMilimeter, ourCI));
                myoutListe.Add("CYCL DEF 13.0 ORIENTIERUNG");
                myoutListe.Add("CYCL DEF 13.1 WINKELQ43");
                // Optional orientation line taken as is from the configuration; an empty string
                // writes nothing.
                if (DatenModell.globalConfigHeidenhain.TasterOrientierungM19oderM20 != "")
                {
                    myoutListe.Add(DatenModell.globalConfigHeidenhain.TasterOrientierungM19oderM20);
                }
                // Q900 is written as 180 plus the surface angle, e.g. 306.87 gives
                // Q900=180+306.870 with three decimals; the sum is left to the program.
                myoutListe.Add("Q900=180+" + winkel.ToString("F" + DatenModell.globalConfigSystem.AnzahlKommastellenBeiMilimeter, ourCI) + " ; FLAECHENWINKEL");
                // Cycle 202 is called once per point, after Q43 and Q900 have been assigned.
                myoutListe.Add("SEL CYCLE \"" + DatenModell.globalConfigHeidenhain.FesterTncOrdnerDerZyklen + "202.cyc\"");
                myoutListe.Add("CYCL CALL");
                myoutListe.Add("; ANFAHREN");
                // Approach in two rapid moves: first to X and Y of the start point at retract
                // height, then straight to the full 3D start point.
                myoutListe.Add("L X" + vPosX_NormVektorDreidim.ToString("F" + DatenModell.globalConfigSystem.AnzahlKommastellenBeiMilimeter, ourCI) + " Y" + vPosY_NormVektorDreidim.ToString("F" + DatenModell.globalConfigSystem.AnzahlKommastellenBeiMilimeter, ourCI) + " Z" + mWerkstueckOberkanteaufz.ToString("F" + DatenModell.globalConfigSystem.AnzahlKommastellenBeiMilimeter, ourCI) + " R0 FMAX");
                myoutListe.Add("L X" + mX_NormVektorDreidim.ToString("F" + DatenModell.globalConfigSystem.AnzahlKommastellenBeiMilimeter, ourCI) + " Y" + mY_NormVektorDreidim.ToString("F" + DatenModell.globalConfigSystem.AnzahlKommastellenBeiMilimeter, ourCI) + " Z" + mZ_NormVektorDreidim.ToString("F" + DatenModell.globalConfigSystem.AnzahlKommastellenBeiMilimeter, ourCI) + " FMAX");
                // Incremental move by Q1003 and Q1004 at feed Q1440; none of these are assigned by
                // the generated lines.
                myoutListe.Add("L IXQ1003 IYQ1004 FQ1440");
                myoutListe.Add("; ZYKLUSPARAMETER");
                // Probe direction components, later also written to XV, YV and ZV.
                myoutListe.Add("FN0: Q1110=" + vRichtungsVektorX_1.ToString("F" + DatenModell.globalConfigSystem.AnzahlKommastellenBeiMilimeter, ourCI) + " ; X-Vektor");
                myoutListe.Add("FN0: Q1111=" + vRichtungsVektorY_1.ToString("F" + DatenModell.globalConfigSystem.AnzahlKommastellenBeiMilimeter, ourCI) + " ; Y-Vektor");
                myoutListe.Add("FN0: Q1112=" + vRichtungsVektorZ_1.ToString("F" + DatenModell.globalConfigSystem.AnzahlKommastellenBeiMilimeter, ourCI) + " ; Z-vektor");
                // Set point of the surface, later written to XS, YS and ZS.
                myoutListe.Add("FN0: Q1013=" + vHoleX_FlächenPunktRelInMillimeter.ToString("F" + DatenModell.globalConfigSystem.AnzahlKommastellenBeiMilimeter, ourCI) + " ; X");
                myoutListe.Add("FN0: Q1014=" + vHoleY_FlächenPunktRelInMillimeter.ToString("F" + DatenModell.globalConfigSystem.AnzahlKommastellenBeiMilimeter, ourCI) + " ; Y");
                myoutListe.Add("FN0: Q1015=" + vHoleZ_FlächenPunktRelInMillimeter.ToString("F" + DatenModell.globalConfigSystem.AnzahlKommastellenBeiMilimeter, ourCI) + " ; Z");
                myoutListe.Add("; MESSZYKLUS 3D");
                // Q1013 is copied to Q700 before the probe cycle and restored right after it, so
                // XS receives the set X value assigned above.
                myoutListe.Add("FN0: Q700=Q1013 ; Q1013 SICHERN");
                myoutListe.Add("TCH PROBE 4.0 MESSEN 3D");
                myoutListe.Add("TCH PROBE 4.1 Q1010");
                myoutListe.Add("TCH PROBE 4.2 IXQ1110 IYQ1111 IZQ1112");
                // ABST and MB both get the approach length, and the feed is Q1440.
                myoutListe.Add("TCH PROBE 4.3 ABST" + vMessDistance1 + " FQ1440 MB" + vMessDistance.ToString("F" + DatenModell.globalConfigSystem.AnzahlKommastellenBeiMilimeter, ourCI) + " BEZUGSSYSTEM:0");
                myoutListe.Add("FN0: Q1013=Q700 ; Q1013 SICHERN");
                myoutListe.Add("; ANFAHREN SICHERHEITSEBENE");
                // Straight retract to retract height after probing.
                myoutListe.Add("L Z" + mWerkstueckOberkanteaufz.ToString("F" + DatenModell.globalConfigSystem.AnzahlKommastellenBeiMilimeter, ourCI) + " R0 FMAX");
                myoutListe.Add("; Q PARAMETER SOLL WERTE");
                myoutListe.Add("; BERECHNUNG DER ABWEICHUNG");
                // Cycle 200 runs before any result output, so the values written below are the
                // ones present after it.
                myoutListe.Add("SEL CYCLE \"" + DatenModell.globalConfigHeidenhain.FesterTncOrdnerDerZyklen + "200.cyc\"");
                myoutListe.Add("CYCL CALL");
                // In table mode each point opens both tables in turn and writes one row into each,
                // numbered by zähler; the column names must match the keys built at the start.
                if (DatenModell.globalConfigHeidenhain.ErgebnissAusgabeInTabOderText == false)
                {
                    myoutListe.Add("; TABELLE_1 SCHREIBEN");
                }
                if (DatenModell.globalConfigHeidenhain.ErgebnissAusgabeInTabOderText == false)
                {
                    myoutListe.Add("FN 26: TABOPEN " + mPfadKeineEndung + ".tab");
                }
                if (DatenModell.globalConfigHeidenhain.ErgebnissAusgabeInTabOderText == false)
                {
                    // Measured values Q1010 to Q1012 fill XI, YI and ZI; set values Q1013 to Q1015
                    // fill XS, YS and ZS; Q1016 fills TOL.
                    myoutListe.Add("FN 27: TABWRITE " + zähler + " / \"XI\" = Q1010");
                }
                if (DatenModell.globalConfigHeidenhain.ErgebnissAusgabeInTabOderText == false)
                {
                    myoutListe.Add("FN 27: TABWRITE " + zähler + " / \"YI\" = Q1011");
                }
                if (DatenModell.globalConfigHeidenhain.ErgebnissAusgabeInTabOderText == false)
                {
                    myoutListe.Add("FN 27: TABWRITE " + zähler + " / \"ZI\" = Q1012");
                }
                if (DatenModell.globalConfigHeidenhain.ErgebnissAusgabeInTabOderText == false)
                {
                    myoutListe.Add("FN 27: TABWRITE " + zähler + " / \"XS\" = Q1013");
                }
                if (DatenModell.globalConfigHeidenhain.ErgebnissAusgabeInTabOderText == false)
                {
                    myoutListe.Add("FN 27: TABWRITE " + zähler + " / \"YS\" = Q1014");
                }
                if (DatenModell.globalConfigHeidenhain.ErgebnissAusgabeInTabOderText == false)
                {
                    myoutListe.Add("FN 27: TABWRITE " + zähler + " / \"ZS\" = Q1015");
                }
                if (DatenModell.globalConfigHeidenhain.ErgebnissAusgabeInTabOderText == false)
                {
                    myoutListe.Add("FN 27: TABWRITE " + zähler + " / \"TOL\" = Q1016");
                }
                if (DatenModell.globalConfigHeidenhain.ErgebnissAusgabeInTabOderText == false)
                {
                    myoutListe.Add("; TABELLE_2 SCHREIBEN");
                }
                if (DatenModell.globalConfigHeidenhain.ErgebnissAusgabeInTabOderText == false)
                {
                    // The second TABOPEN switches writing to the calc table for the rest of the
                    // point.
                    myoutListe.Add("FN 26: TABOPEN " + mPfadKeineEndung + "_calc.tab");
                }
                if (DatenModell.globalConfigHeidenhain.ErgebnissAusgabeInTabOderText == false)
                {
                    // Q1110 to Q1116 fill XV through TR, then Q780 and Q781 fill TOL- and TOL.
                    myoutListe.Add("FN 27: TABWRITE " + zähler + " / \"XV\" = Q1110");
                }
                if (DatenModell.globalConfigHeidenhain.ErgebnissAusgabeInTabOderText == false)
                {
                    myoutListe.Add("FN 27: TABWRITE " + zähler + " / \"YV\" = Q1111");
                }
                if (DatenModell.globalConfigHeidenhain.ErgebnissAusgabeInTabOderText == false)
                {
                    myoutListe.Add("FN 27: TABWRITE " + zähler + " / \"ZV\" = Q1112");
                }
                if (DatenModell.globalConfigHeidenhain.ErgebnissAusgabeInTabOderText == false)
                {
                    myoutListe.Add("FN 27: TABWRITE " + zähler + " / \"XK\" = Q1113");
                }
                if (DatenModell.globalConfigHeidenhain.ErgebnissAusgabeInTabOderText == false)
                {
                    myoutListe.Add("FN 27: TABWRITE " + zähler + " / \"YK\" = Q1114");
                }
                if (DatenModell.globalConfigHeidenhain.ErgebnissAusgabeInTabOderText == false)
                {
                    myoutListe.Add("FN 27: TABWRITE " + zähler + " / \"ZK\" = Q1115");
                }
                if (DatenModell.globalConfigHeidenhain.ErgebnissAusgabeInTabOderText == false)
                {
                    myoutListe.Add("FN 27: TABWRITE " + zähler + " / \"TR\" = Q1116");
                }
                if (DatenModell.globalConfigHeidenhain.ErgebnissAusgabeInTabOderText == false)
                {
                    myoutListe.Add("FN 27: TABWRITE " + zähler + " / \"TOL-\" = Q780");
                }
                if (DatenModell.globalConfigHeidenhain.ErgebnissAusgabeInTabOderText == false)
                {
                    myoutListe.Add("FN 27: TABWRITE " + zähler + " / \"TOL\" = Q781");
                }

                //DrucakausgabeAendern je nach Prbleämstellung wegen Fehelermeldung/Absturz am Rechner
                if (DatenModell.globalConfigHeidenhain.ErgebnissAusgabeInTabOderText == true)
                {
                    // In text mode each point prints through the form file MESSEN.A from the cycle
                    // folder into base.txt.
                    myoutListe.Add("FN 16: F-PRINT " + DatenModell.globalConfigHeidenhain.FesterTncOrdnerDerZyklen + "MESSEN.A / " + mPfadKeineEndung + ".txt");
                }

                // Screen output also requires text mode; in table mode this flag adds nothing.
                if (DatenModell.globalConfigHeidenhain.ErgebnissAusgabeInTabOderText == true & DatenModell.globalConfigHeidenhain.ErgebnissausgabeAufMaschinenMonitor == true)
                {
                    myoutListe.Add("FN 16: F-PRINT " + DatenModell.globalConfigHeidenhain.FesterTncOrdnerDerZyklen + "MESSEN.A / SCREEN:");
                }


                // End-of-point comment with the same number as the point's opening comment.
                myoutListe.Add("; ENDE PUNKT NR" + zähler);
            }
            // Plane resets after the last point, under the same flags as the opening plane lines.
            if (DatenModell.globalConfigHeidenhain.PpAusgabeAchsenNullstellen == true)
            {
                myoutListe.Add("PLANE RESET STAY");
            }
            if (DatenModell.globalConfigHeidenhain.PpAusgabePlanResetTurn == true)
            {
                myoutListe.Add("PLANE RESET TURN MB MAX FMAX");
            }
            // Automation block: QS10 and QS12 hold target paths, both tables are copied to
            // FileWatcherPfad, then a trigger file is printed from Trigger.a, copied there and
            // deleted locally. FileWatcherPfad is concatenated with no separator added.
            if (DatenModell.globalConfigHeidenhain.MessergebnisseSendenFuerAutomation == true)
            {
                myoutListe.Add("; Automation");
                myoutListe.Add("DECLARE STRING QS10 = \"" + DatenModell.globalConfigHeidenhain.FileWatcherPfad + mPfadKeineEndung + ".tab\"");
                myoutListe.Add("DECLARE STRING QS12 = \"" + DatenModell.globalConfigHeidenhain.FileWatcherPfad + mPfadKeineEndung + ".png\"");
                myoutListe.Add("FUNCTION FILECOPY \"" + mPfadKeineEndung + ".tab\" TO ~");
                myoutListe.Add("\"" + DatenModell.globalConfigHeidenhain.FileWatcherPfad + "\"");
                myoutListe.Add("FUNCTION FILECOPY \"" + mPfadKeineEndung + "_calc.tab\" TO ~");
                myoutListe.Add("\"" + DatenModell.globalConfigHeidenhain.FileWatcherPfad + "\"");
                // The trigger file is created and copied only after both table copies in the
                // program order.
                myoutListe.Add("FN 16:  F-PRINT " + DatenModell.globalConfigHeidenhain.FesterTncOrdnerDerZyklen + "Trigger.a / " + mPfadKeineEndung + "Trigger.a");
                myoutListe.Add("FUNCTION FILECOPY \"" + mPfadKeineEndung + "Trigger.a\" TO ~");
                myoutListe.Add("\"" + DatenModell.globalConfigHeidenhain.FileWatcherPfad + "\"");
                myoutListe.Add("FUNCTION FILEDELETE \"" + mPfadKeineEndung + "Trigger.a\"");
            }
            // M30 and END PGM close the program; END PGM repeats the base name used in BEGIN PGM.
            myoutListe.Add("M30");
            myoutListe.Add("END PGM " + mPfadKeineEndung + " MM");

            //Nummerierung von 1 auf 1 so ist es für die Heidenhain richtig 
            string[] myout;

            // All program lines go to ReNumber.reNumber with the arguments 0 and 1, and the
            // returned array is what gets written to the program file.
            myout = ReNumber.reNumber(myoutListe.ToArray(), 0, 1);

            // diese Zeile  ist am Ende wichtig damit das Programm in der INformatikvesion gespeichert wird
            System.IO.File.WriteAllLines(filename, myout);
        }
    }
}
