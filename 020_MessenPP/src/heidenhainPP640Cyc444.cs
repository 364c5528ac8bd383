/*
 * Turns a measurement project into a Heidenhain NC program that probes each measuring point with
 * touch probe cycle 444. It also produces two table files that the program fills with results on
 * the control. The single export method works in a fixed order. First it writes the result table
 * (actual, nominal and tolerance columns) and the calculation table (vector, deviation, radius and
 * tolerance limits), each with one empty row per point; both are skipped when the global setting
 * sends results to a text file instead. It then builds the program lines: a header and tool call
 * taken from the first point, one approach, probe and store block per point, optional plane resets
 * and file hand-off, and the end block. Settings in globalConfigHeidenhain and globalConfigSystem
 * decide which lines appear and how many decimals numbers get.
 */
using DatenModell;
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Windows.Forms;

namespace MessenPP
{
    /// <summary>
    /// Postprocessor for probe cycle 444. It keeps no fields, so every export call builds all
    /// output from its arguments and the global configuration alone.
    /// </summary>
    public class HeidenhainPP640Cyc444 : IPP
    {
        /// <summary>
        /// Writes the program to filename and, in table mode, writes the two table files into the
        /// same directory. Table row keys 1..N must match the point numbers used by the TABWRITE
        /// lines, so both are counted from 1 in the same order over data.MesspunktListe.
        /// </summary>
        public
           void
                   export(String filename, MessProjekt data)
        {
            // Bare file name without directory or extension. It names the program (BEGIN/END PGM)
            // and the tables on the control. For a target file part1.h this is part1, giving the
            // tables part1.Tab and part1_calc.Tab.
            string tableInTerminal = Path.GetFileNameWithoutExtension(filename);
            string tableInTerminalPfad = Path.GetDirectoryName(filename);
            string tablePfadNameUndDateiEndungIst = Path.GetFileNameWithoutExtension(filename) + ".Tab";
            string tablePfadNameUndDateiEndungCalk = Path.GetFileNameWithoutExtension(filename) + "_calc.Tab";

            // Column keys of the calculation table, in output order. The TABWRITE lines further
            // down address these same names, so renaming a key means changing both places.
            List<String> istGemessenGesamtAbweichung = new List<string>() { "XV", "YV", "ZV", "XK", "YK", "ZK", "TR", "TOL-", "TOL+" };

            // Column keys of the result table, filled later by TABWRITE lines for XI through TOL.
            List<String> istGemessenKomponenteAbweichung = new List<String>();
            istGemessenKomponenteAbweichung.Add("XI");
            istGemessenKomponenteAbweichung.Add("YI");
            istGemessenKomponenteAbweichung.Add("ZI");
            istGemessenKomponenteAbweichung.Add("XS");
            istGemessenKomponenteAbweichung.Add("YS");
            istGemessenKomponenteAbweichung.Add("ZS");
            istGemessenKomponenteAbweichung.Add("TOL");

            List<String> istGemessenGesamtAbweichungASCII = new List<String>();
            istGemessenGesamtAbweichungASCII.Add("VEKTOR IN X");
            istGemessenGesamtAbweichungASCII.Add("VEKTOR IN Y");
            istGemessenGesamtAbweichungASCII.Add("VEKTOR IN Z");
            istGemessenGesamtAbweichungASCII.Add("ABWEICHUNG IN X");
            istGemessenGesamtAbweichungASCII.Add("ABWEICHUNG IN Y");
            istGemessenGesamtAbweichungASCII.Add("ABWEICHUNG IN Z");
            istGemessenGesamtAbweichungASCII.Add("TASTER RADIUS");
            istGemessenGesamtAbweichungASCII.Add("TOL+");
            istGemessenGesamtAbweichungASCII.Add("TOL-");

            List<String> istGemessenKomponenteAbweichungASCII = new List<string>();
            istGemessenKomponenteAbweichungASCII.Add("IST X");
            istGemessenKomponenteAbweichungASCII.Add("IST Y");
            istGemessenKomponenteAbweichungASCII.Add("IST Z");
            istGemessenKomponenteAbweichungASCII.Add("SOLL X");
            istGemessenKomponenteAbweichungASCII.Add("SOLL Y");
            istGemessenKomponenteAbweichungASCII.Add("SOLL Z");
            istGemessenKomponenteAbweichungASCII.Add("ABWEICHUNG VEKTOR");

            string generiereSpalten1 = "";
            string generiereSpalten2 = "";

            // Lines of the result table file: the BEGIN line, a TableDescription with one column
            // block per key, localized captions, a header row of keys, one row per point, and
            // finally [END].
            List<String> tablePositionPunkt = new List<string>();

            tablePositionPunkt.Add("BEGIN " + tableInTerminal + ".tab MM");
            tablePositionPunkt.Add("TableDescription (");
            tablePositionPunkt.Add("  columns:= [");
            // NR is the unique, read-only primary key; the program addresses rows by this number.
            tablePositionPunkt.Add("    CfgColumnDescription (");
            tablePositionPunkt.Add("      key:=\"NR\",");
            tablePositionPunkt.Add("      width:=10,");
            tablePositionPunkt.Add("      unit:=DEC,");
            tablePositionPunkt.Add("      initial:=\"0\",");
            tablePositionPunkt.Add("      minimum:=\"0\",");
            tablePositionPunkt.Add("      maximum:=\"999999999\",");
            tablePositionPunkt.Add("      unique:=TRUE,");
            tablePositionPunkt.Add("      readonly:=TRUE");
            tablePositionPunkt.Add("    ),");

            int zaehlerSpalten = 0;
            // Index of the last column, whose block closes with ")" instead of "),". With seven
            // keys the indexes run 0 to 6, so 0 to 5 get "),", and 6 gets ")". The value is fixed
            // here, so it has to stay equal to the list count minus one when keys change; the
            // second table derives it from Count.
            int AnzahlSpalten = 6;
            foreach (String item in istGemessenKomponenteAbweichung)
            {
                tablePositionPunkt.Add("    CfgColumnDescription (");
                tablePositionPunkt.Add("      key:=\"" + item + "\",");
                tablePositionPunkt.Add("      width:=13,");
                tablePositionPunkt.Add("      unit:=LENGTH,");
                tablePositionPunkt.Add("      minimum:=\"-99999.99999\",");
                tablePositionPunkt.Add("      maximum:=\"+99999.99999\",");
                tablePositionPunkt.Add("      unique:=FALSE,");
                tablePositionPunkt.Add("      unitIsInch:=FALSE");
                String commaString = "    ),";
                if (zaehlerSpalten < AnzahlSpalten)
                { tablePositionPunkt.Add(commaString); }
                else if (zaehlerSpalten == AnzahlSpalten)
                { tablePositionPunkt.Add("    )"); }


                // Collects the header row, each key followed by eight spaces, for example "XI
                // YI        ...".
                generiereSpalten1 += item + "        ";
                zaehlerSpalten++;
            }
            tablePositionPunkt.Add("  ],");
            tablePositionPunkt.Add("  primaryKey:=\"NR\",");
            // Fixed caption block, written identically into both tables. Its last entry has no
            // trailing comma because it closes the list.
            tablePositionPunkt.Add("  columnText:= [");
            tablePositionPunkt.Add("    \"X de 'Koordinate?'\",");
            tablePositionPunkt.Add("    \"X en 'Coordinate?'\",");
            tablePositionPunkt.Add("    \"X cs 'SOURADNICE?'\",");
            tablePositionPunkt.Add("    \"X fr 'Coordonnée?'\",");
            tablePositionPunkt.Add("    \"X da 'KOORDINAT ?'\",");
            tablePositionPunkt.Add("    \"X es '¿Coordenada?'\",");
            tablePositionPunkt.Add("    \"X fi 'KOORDINAATIT?'\",");
            tablePositionPunkt.Add("    \"X hu 'Koordináta?'\",");
            tablePositionPunkt.Add("    \"X it 'Coordinate?'\",");
            tablePositionPunkt.Add("    \"X nl 'Coördinaat?'\",");
            tablePositionPunkt.Add("    \"X pl 'Wspolrzedne?'\",");
            tablePositionPunkt.Add("    \"X pt 'Coordenada?'\",");
            tablePositionPunkt.Add("    \"X sv 'KOORDINAT ?'\",");
            tablePositionPunkt.Add("    \"Y de 'Koordinate?'\",");
            tablePositionPunkt.Add("    \"Y en 'Coordinate?'\",");
            tablePositionPunkt.Add("    \"Y cs 'SOURADNICE?'\",");
            tablePositionPunkt.Add("    \"Y fr 'Coordonnée?'\",");
            tablePositionPunkt.Add("    \"Y da 'KOORDINAT ?'\",");
            tablePositionPunkt.Add("    \"Y es '¿Coordenada?'\",");
            tablePositionPunkt.Add("    \"Y fi 'KOORDINAATIT?'\",");
            tablePositionPunkt.Add("    \"Y hu 'Koordináta?'\",");
            tablePositionPunkt.Add("    \"Y it 'Coordinate?'\",");
            tablePositionPunkt.Add("    \"Y nl 'Coördinaat?'\",");
            tablePositionPunkt.Add("    \"Y pl 'Wspolrzedne?'\",");
            tablePositionPunkt.Add("    \"Y pt 'Coordenada?'\",");
            tablePositionPunkt.Add("    \"Y sv 'KOORDINAT ?'\",");
            tablePositionPunkt.Add("    \"Z de 'Koordinate?'\",");
            tablePositionPunkt.Add("    \"Z en 'Coordinate?'\",");
            tablePositionPunkt.Add("    \"Z cs 'SOURADNICE?'\",");
            tablePositionPunkt.Add("    \"Z fr 'Coordonnée?'\",");
            tablePositionPunkt.Add("    \"Z da 'KOORDINAT ?'\",");
            tablePositionPunkt.Add("    \"Z es '¿Coordenada?'\",");
            tablePositionPunkt.Add("    \"Z fi 'KOORDINAATIT?'\",");
            tablePositionPunkt.Add("    \"Z hu 'Koordináta?'\",");
            tablePositionPunkt.Add("    \"Z it 'Coordinate?'\",");
            tablePositionPunkt.Add("    \"Z nl 'Coördinaat?'\",");
            tablePositionPunkt.Add("    \"Z pl 'Wspolrzedne?'\",");
            tablePositionPunkt.Add("    \"Z pt 'Coordenada?'\",");
            tablePositionPunkt.Add("    \"Z sv 'KOORDINAT ?'\",");
            tablePositionPunkt.Add("    \"A de 'Koordinate?'\",");
            tablePositionPunkt.Add("    \"A en 'Coordinate?'\",");
            tablePositionPunkt.Add("    \"A cs 'SOURADNICE?'\",");
            tablePositionPunkt.Add("    \"A fr 'Coordonnée?'\",");
            tablePositionPunkt.Add("    \"A da 'KOORDINAT ?'\",");
            tablePositionPunkt.Add("    \"A es '¿Coordenada?'\",");
            tablePositionPunkt.Add("    \"A fi 'KOORDINAATIT?'\",");
            tablePositionPunkt.Add("    \"A hu 'Koordináta?'\",");
            tablePositionPunkt.Add("    \"A it 'Coordinate?'\",");
            tablePositionPunkt.Add("    \"A nl 'Coördinaat?'\",");
            tablePositionPunkt.Add("    \"A pl 'Wspolrzedne?'\",");
            tablePositionPunkt.Add("    \"A pt 'Coordenada?'\",");
            tablePositionPunkt.Add("    \"A sv 'KOORDINAT ?'\",");
            tablePositionPunkt.Add("    \"C de 'Koordinate?'\",");
            tablePositionPunkt.Add("    \"C en 'Coordinate?'\",");
            tablePositionPunkt.Add("    \"C cs 'SOURADNICE?'\",");
            tablePositionPunkt.Add("    \"C fr 'Coordonnée?'\",");
            tablePositionPunkt.Add("    \"C da 'KOORDINAT ?'\",");
            tablePositionPunkt.Add("    \"C es '¿Coordenada?'\",");
            tablePositionPunkt.Add("    \"C fi 'KOORDINAATIT?'\",");
            tablePositionPunkt.Add("    \"C hu 'Koordináta?'\",");
            tablePositionPunkt.Add("    \"C it 'Coordinate?'\",");
            tablePositionPunkt.Add("    \"C nl 'Coördinaat?'\",");
            tablePositionPunkt.Add("    \"C pl 'Wspolrzedne?'\",");
            tablePositionPunkt.Add("    \"C pt 'Coordenada?'\",");
            tablePositionPunkt.Add("    \"C sv 'KOORDINAT ?'\",");
            tablePositionPunkt.Add("    \"DOC de 'Bemerkung'\",");
            tablePositionPunkt.Add("    \"DOC en 'Remark'\",");
            tablePositionPunkt.Add("    \"DOC cs 'Remark'\",");
            tablePositionPunkt.Add("    \"DOC fr 'Remark'\",");
            tablePositionPunkt.Add("    \"DOC da 'Remark'\",");
            tablePositionPunkt.Add("    \"DOC es 'Remark'\",");
            tablePositionPunkt.Add("    \"DOC fi 'Remark'\",");
            tablePositionPunkt.Add("    \"DOC hu 'Remark'\",");
            tablePositionPunkt.Add("    \"DOC it 'Remark'\",");
            tablePositionPunkt.Add("    \"DOC nl 'Remark'\",");
            tablePositionPunkt.Add("    \"DOC pl 'Remark'\",");
            tablePositionPunkt.Add("    \"DOC pt 'Remark'\",");
            tablePositionPunkt.Add("    \"DOC sv 'Remark'\"");


            tablePositionPunkt.Add("  ]");


            tablePositionPunkt.Add(")");
            // Header row naming NR and every column key, placed right after the description.
            tablePositionPunkt.Add("NR " + generiereSpalten1 + "  ");

            int key = 1;
            foreach (var messpunkt in data.MesspunktListe)
            {
                // Placeholder row holding only its key, padded with spaces and no values; the
                // probe program fills the cells later by row number. With three points the rows
                // are 1, 2 and 3.
                tablePositionPunkt.Add(key.ToString() + "                                                                           ");
                key++;
            }
            tablePositionPunkt.Add("[END]");

            // A true flag means results go to a text file via F-PRINT. In that case no table file
            // is written, and the program also leaves out its TABOPEN/TABWRITE lines. The path is
            // the target directory plus a backslash.
            if (!DatenModell.globalConfigHeidenhain.ErgebnissAusgabeInTabOderText)
            {
                File.WriteAllLines(tableInTerminalPfad + @"\" + tablePfadNameUndDateiEndungIst, tablePositionPunkt.ToArray());
            }

            List<String> tableAbweichungPunkt = new List<string>();

            // Same structure as the result table; only the _calc suffix and the column list
            // differ.
            tableAbweichungPunkt.Add("BEGIN " + tableInTerminal + "_calc.tab MM");
            tableAbweichungPunkt.Add("TableDescription (");
            tableAbweichungPunkt.Add("  columns:= [");
            tableAbweichungPunkt.Add("    CfgColumnDescription (");
            tableAbweichungPunkt.Add("      key:=\"NR\",");
            tableAbweichungPunkt.Add("      width:=10,");
            tableAbweichungPunkt.Add("      unit:=DEC,");
            tableAbweichungPunkt.Add("      initial:=\"0\",");
            tableAbweichungPunkt.Add("      minimum:=\"0\",");
            tableAbweichungPunkt.Add("      maximum:=\"999999999\",");
            tableAbweichungPunkt.Add("      unique:=TRUE,");
            tableAbweichungPunkt.Add("      readonly:=TRUE");
            tableAbweichungPunkt.Add("    ),");

            zaehlerSpalten = 0;
            // Derived from the list: nine keys give 8, so XV to TOL- at indexes 0 to 7 close with
            // "),", and TOL+ at index 8 closes with ")".
            AnzahlSpalten = istGemessenGesamtAbweichung.Count - 1;
            foreach (String item in istGemessenGesamtAbweichung)
            {
                tableAbweichungPunkt.Add("    CfgColumnDescription (");
                tableAbweichungPunkt.Add("      key:=\"" + item + "\",");
                tableAbweichungPunkt.Add("      width:=13,");
                tableAbweichungPunkt.Add("      unit:=LENGTH,");
                tableAbweichungPunkt.Add("      minimum:=\"-99999.99999\",");
                tableAbweichungPunkt.Add("      maximum:=\"+99999.99999\",");
                tableAbweichungPunkt.Add("      unique:=FALSE,");
                tableAbweichungPunkt.Add("      unitIsInch:=FALSE");
                String commaString = "    ),";
                if (zaehlerSpalten < AnzahlSpalten)
                { tableAbweichungPunkt.Add(commaString); }
                else if (zaehlerSpalten == AnzahlSpalten)
                { tableAbweichungPunkt.Add("    )"); }



                generiereSpalten2 += item + "        ";
                zaehlerSpalten++;
            }
            tableAbweichungPunkt.Add("  ],");
            tableAbweichungPunkt.Add("  primaryKey:=\"NR\",");
            tableAbweichungPunkt.Add("  columnText:= [");
            tableAbweichungPunkt.Add("    \"X de 'Koordinate?'\",");
            tableAbweichungPunkt.Add("    \"X en 'Coordinate?'\",");
            tableAbweichungPunkt.Add("    \"X cs 'SOURADNICE?'\",");
            tableAbweichungPunkt.Add("    \"X fr 'Coordonnée?'\",");
            tableAbweichungPunkt.Add("    \"X da 'KOORDINAT ?'\",");
            tableAbweichungPunkt.Add("    \"X es '¿Coordenada?'\",");
            tableAbweichungPunkt.Add("    \"X fi 'KOORDINAATIT?'\",");
            tableAbweichungPunkt.Add("    \"X hu 'Koordináta?'\",");
            tableAbweichungPunkt.Add("    \"X it 'Coordinate?'\",");
            tableAbweichungPunkt.Add("    \"X nl 'Coördinaat?'\",");
            tableAbweichungPunkt.Add("    \"X pl 'Wspolrzedne?'\",");
            tableAbweichungPunkt.Add("    \"X pt 'Coordenada?'\",");
            tableAbweichungPunkt.Add("    \"X sv 'KOORDINAT ?'\",");
            tableAbweichungPunkt.Add("    \"Y de 'Koordinate?'\",");
            tableAbweichungPunkt.Add("    \"Y en 'Coordinate?'\",");
            tableAbweichungPunkt.Add("    \"Y cs 'SOURADNICE?'\",");
            tableAbweichungPunkt.Add("    \"Y fr 'Coordonnée?'\",");
            tableAbweichungPunkt.Add("    \"Y da 'KOORDINAT ?'\",");
            tableAbweichungPunkt.Add("    \"Y es '¿Coordenada?'\",");
            tableAbweichungPunkt.Add("    \"Y fi 'KOORDINAATIT?'\",");
            tableAbweichungPunkt.Add("    \"Y hu 'Koordináta?'\",");
            tableAbweichungPunkt.Add("    \"Y it 'Coordinate?'\",");
            tableAbweichungPunkt.Add("    \"Y nl 'Coördinaat?'\",");
            tableAbweichungPunkt.Add("    \"Y pl 'Wspolrzedne?'\",");
            tableAbweichungPunkt.Add("    \"Y pt 'Coordenada?'\",");
            tableAbweichungPunkt.Add("    \"Y sv 'KOORDINAT ?'\",");
            tableAbweichungPunkt.Add("    \"Z de 'Koordinate?'\",");
            tableAbweichungPunkt.Add("    \"Z en 'Coordinate?'\",");
            tableAbweichungPunkt.Add("    \"Z cs 'SOURADNICE?'\",");
            tableAbweichungPunkt.Add("    \"Z fr 'Coordonnée?'\",");
            tableAbweichungPunkt.Add("    \"Z da 'KOORDINAT ?'\",");
            tableAbweichungPunkt.Add("    \"Z es '¿Coordenada?'\",");
            tableAbweichungPunkt.Add("    \"Z fi 'KOORDINAATIT?'\",");
            tableAbweichungPunkt.Add("    \"Z hu 'Koordináta?'\",");
            tableAbweichungPunkt.Add("    \"Z it 'Coordinate?'\",");
            tableAbweichungPunkt.Add("    \"Z nl 'Coördinaat?'\",");
            tableAbweichungPunkt.Add("    \"Z pl 'Wspolrzedne?'\",");
            tableAbweichungPunkt.Add("    \"Z pt 'Coordenada?'\",");
            tableAbweichungPunkt.Add("    \"Z sv 'KOORDINAT ?'\",");
            tableAbweichungPunkt.Add("    \"A de 'Koordinate?'\",");
            tableAbweichungPunkt.Add("    \"A en 'Coordinate?'\",");
            tableAbweichungPunkt.Add("    \"A cs 'SOURADNICE?'\",");
            tableAbweichungPunkt.Add("    \"A fr 'Coordonnée?'\",");
            tableAbweichungPunkt.Add("    \"A da 'KOORDINAT ?'\",");
            tableAbweichungPunkt.Add("    \"A es '¿Coordenada?'\",");
            tableAbweichungPunkt.Add("    \"A fi 'KOORDINAATIT?'\",");
            tableAbweichungPunkt.Add("    \"A hu 'Koordináta?'\",");
            tableAbweichungPunkt.Add("    \"A it 'Coordinate?'\",");
            tableAbweichungPunkt.Add("    \"A nl 'Coördinaat?'\",");
            tableAbweichungPunkt.Add("    \"A pl 'Wspolrzedne?'\",");
            tableAbweichungPunkt.Add("    \"A pt 'Coordenada?'\",");
            tableAbweichungPunkt.Add("    \"A sv 'KOORDINAT ?'\",");
            tableAbweichungPunkt.Add("    \"C de 'Koordinate?'\",");
            tableAbweichungPunkt.Add("    \"C en 'Coordinate?'\",");
            tableAbweichungPunkt.Add("    \"C cs 'SOURADNICE?'\",");
            tableAbweichungPunkt.Add("    \"C fr 'Coordonnée?'\",");
            tableAbweichungPunkt.Add("    \"C da 'KOORDINAT ?'\",");
            tableAbweichungPunkt.Add("    \"C es '¿Coordenada?'\",");
            tableAbweichungPunkt.Add("    \"C fi 'KOORDINAATIT?'\",");
            tableAbweichungPunkt.Add("    \"C hu 'Koordináta?'\",");
            tableAbweichungPunkt.Add("    \"C it 'Coordinate?'\",");
            tableAbweichungPunkt.Add("    \"C nl 'Coördinaat?'\",");
            tableAbweichungPunkt.Add("    \"C pl 'Wspolrzedne?'\",");
            tableAbweichungPunkt.Add("    \"C pt 'Coordenada?'\",");
            tableAbweichungPunkt.Add("    \"C sv 'KOORDINAT ?'\",");
            tableAbweichungPunkt.Add("    \"DOC de 'Bemerkung'\",");
            tableAbweichungPunkt.Add("    \"DOC en 'Remark'\",");
            tableAbweichungPunkt.Add("    \"DOC cs 'Remark'\",");
            tableAbweichungPunkt.Add("    \"DOC fr 'Remark'\",");
            tableAbweichungPunkt.Add("    \"DOC da 'Remark'\",");
            tableAbweichungPunkt.Add("    \"DOC es 'Remark'\",");
            tableAbweichungPunkt.Add("    \"DOC fi 'Remark'\",");
            tableAbweichungPunkt.Add("    \"DOC hu 'Remark'\",");
            tableAbweichungPunkt.Add("    \"DOC it 'Remark'\",");
            tableAbweichungPunkt.Add("    \"DOC nl 'Remark'\",");
            tableAbweichungPunkt.Add("    \"DOC pl 'Remark'\",");
            tableAbweichungPunkt.Add("    \"DOC pt 'Remark'\",");
            tableAbweichungPunkt.Add("    \"DOC sv 'Remark'\"");


            tableAbweichungPunkt.Add("  ]");


            tableAbweichungPunkt.Add(")");
            tableAbweichungPunkt.Add("NR " + generiereSpalten2 + "   ");

            // Restarts at 1, so both tables share the same row numbers as NrOfMessung in the
            // program.
            key = 1;
            foreach (var messpunkt in data.MesspunktListe)
            {
                tableAbweichungPunkt.Add(key.ToString() + "                                                                           ");
                key++;
            }
            tableAbweichungPunkt.Add("[END]");

            if (!DatenModell.globalConfigHeidenhain.ErgebnissAusgabeInTabOderText)
            {
                File.WriteAllLines(tableInTerminalPfad + @"\" + tablePfadNameUndDateiEndungCalk, tableAbweichungPunkt.ToArray());
            }
            List<String> programCode = new List<string>();

            int NrOfMessung = 0;
            // Header values come from the point at index 0, so at least one point is expected;
            // both table files have already been written by this line. The workpiece top and the
            // starting probe name are taken only from here.
            Messpunkt ersteMessung = data.MesspunktListe[0];
            // Ball diameter from the radius, for example radius 1.5 gives 3.
            double messkugelGrosse = ersteMessung.CurrentTaster.Tasterradius_in_mm * 2;
            double messweg = ersteMessung.Anfahrlaenge_mm;
            // The first point's workpiece Zmax serves as the workpiece top for every point's safe
            // height below.
            double werkstuecksachsenhohe = ersteMessung.Werkstueck.Zmax;
            double surentyHight = ersteMessung.SicherheitsEbene;//std surentie hight
            string messtaster = ersteMessung.CurrentTaster.TasterName;
            programCode.Add("0  BEGIN PGM " + tableInTerminal + " MM");
            programCode.Add("; MESSEN 3D PROBE 444");
            // These header comment lines use plain ToString, so they follow the current culture
            // and carry no fixed decimals. All NC values further down use invariant culture with a
            // dot separator.
            programCode.Add("; MESSKUGEL DURCHMESSER= " + messkugelGrosse.ToString());
            programCode.Add("; MESSDISTANZ= " + messweg.ToString());
            // "F" plus the configured decimal count sets fixed decimals; with 3 decimals, 12.5
            // becomes 12.500.
            programCode.Add("; WERKSTUECK_OBERS_Z= " + werkstuecksachsenhohe.ToString("F" + globalConfigSystem.AnzahlKommastellenBeiMilimeter));

            // First tool call with the probe name. The second call adds the delta length DL-Q1116,
            // and the flag decides whether the probe name is repeated in it or left out.
            programCode.Add("TOOL CALL " + messtaster + " Z S100");

            if (globalConfigHeidenhain.WerkzeugNameBeiDoppeltemToolCall)
            {
                programCode.Add("TOOL CALL " + messtaster + " Z S100 DL-Q1116");
            }
            else
            {
                programCode.Add("TOOL CALL " + " Z S100 DL-Q1116");//Standartwert anstelle des Messtaster Namens
            }
            // PLANE SPATIAL with all angles zero is paired with PLANE RESET STAY after the loop
            // under the same flag. PLANE RESET TURN is emitted both before and after the loop when
            // its own flag is set.
            if (globalConfigHeidenhain.PpAusgabeAchsenNullstellen) { programCode.Add("PLANE SPATIAL SPA+0 SPB+0 SPC+0 STAY"); }
            if (globalConfigHeidenhain.PpAusgabePlanResetTurn) { programCode.Add("PLANE RESET TURN MB MAX FMAX"); }
            // One block per point. NrOfMessung counts 1..N in the same order as the table rows, so
            // each block writes into its own row.
            foreach (var messpunkt in data.MesspunktListe)
            {
                messkugelGrosse = messpunkt.CurrentTaster.Tasterradius_in_mm * 2;
                messweg = messpunkt.Anfahrlaenge_mm;
                surentyHight = messpunkt.SicherheitsEbene;//std surentie hight
                string messtasterAktuell = messpunkt.CurrentTaster.TasterName;

                // Approach point: surface point moved along the normal by the approach length.
                // Surface (10, 0, 5), normal (1, 0, 0) and messweg 3 give (13, 0, 5).
                double X = messpunkt.X_FlächenPunktRelInMillimeter + (messpunkt.X_NormVector_Rel * (messweg));
                double Y = messpunkt.Y_FlächenPunktRelInMillimeter + (messpunkt.Y_NormVector_Rel * (messweg));
                double Z = messpunkt.Z_FlächenPunktRelInMillimeter + (messpunkt.Z_NormVector_Rel * (messweg));

                double Xfix = messpunkt.X_FlächenPunktRelInMillimeter;
                double Yfix = messpunkt.Y_FlächenPunktRelInMillimeter;
                double Zfix = messpunkt.Z_FlächenPunktRelInMillimeter;

                // Same X and Y as the approach point, used for the rapid move at safe height above
                // it.
                double Xfix2 = messpunkt.X_FlächenPunktRelInMillimeter + (messpunkt.X_NormVector_Rel * (messweg));
                double Yfix2 = messpunkt.Y_FlächenPunktRelInMillimeter + (messpunkt.Y_NormVector_Rel * (messweg));


                // Safe height: this point's safety plane plus the first point's workpiece top. For
                // example 50 + 20 = 70.
                double Zraw = surentyHight + werkstuecksachsenhohe;

                // Reversed normal, pointing from the approach point back toward the surface. (1,
                // 0, 0) becomes (-1, 0, 0); it ends up in XV, YV and ZV.
                double Xroh = messpunkt.X_NormVector_Rel * -1;
                double Yroh = messpunkt.Y_NormVector_Rel * -1;
                double Zroh = messpunkt.Z_NormVector_Rel * -1;

                // messtaster starts as the first point's probe, so a change is detected only when
                // a later point names a different probe. Then a tool call, a cycle selection and a
                // second tool call are emitted. The modal message box halts the export until it is
                // closed, and updating messtaster keeps this to actual change points.
                if (messtaster != messtasterAktuell)
                {
                    programCode.Add("TOOL CALL " + messtasterAktuell + " Z S100");
                    // The cycle folder setting is concatenated directly with 201.cyc, so the
                    // configured value must carry its own trailing separator.
                    programCode.Add("SEL CYCLE \"" + globalConfigHeidenhain.FesterTncOrdnerDerZyklen + @"201.cyc" + "\""); ;
                    if (globalConfigHeidenhain.WerkzeugNameBeiDoppeltemToolCall)
                    {
                        programCode.Add("TOOL CALL " + messtasterAktuell + " Z S100 DL-Q1116");
                    }
                    else
                    {
                        programCode.Add("TOOL CALL " + " Z S100 DL-Q1116");//Standartwert anstelle des Messtaster Namens
                    }
                    MessageBox.Show("Achtung Messtaster wurde gewechselt bitte prüfen");
                    messtaster = messtasterAktuell;
                }
                // Incremented before use, so the first point is number 1, matching the first table
                // row.
                NrOfMessung++;
                // Comment line naming the point number and its nominal surface point.
                programCode.Add("; MESSPUNKT NR" + NrOfMessung.ToString() + " X" + Xfix.ToString("F" + globalConfigSystem.AnzahlKommastellenBeiMilimeter) + " Y" + Yfix.ToString("F" + globalConfigSystem.AnzahlKommastellenBeiMilimeter) + " Z" + Zfix.ToString("F" + globalConfigSystem.AnzahlKommastellenBeiMilimeter));
                // Lower and upper tolerance go to Q780 and Q781, which are later written to TOL-
                // and TOL+.
                programCode.Add("FN0: Q780=" + messpunkt.MyTolerance.ToleranzMin.ToString("F" + globalConfigSystem.AnzahlKommastellenBeiMilimeter, CultureInfo.InvariantCulture) + " ; ToleranzMin");
                programCode.Add("FN0: Q781=" + messpunkt.MyTolerance.ToleranzMax.ToString("F" + globalConfigSystem.AnzahlKommastellenBeiMilimeter, CultureInfo.InvariantCulture) + " ; ToleranzMax");
                programCode.Add("; MESSDISTANZ= " + messweg.ToString());
                programCode.Add("; ANFAHREN");
                // Rapid move to the approach X/Y at safe height, then straight down to the
                // approach point. R0 means no radius compensation.
                programCode.Add("L X" + Xfix2.ToString("F" + globalConfigSystem.AnzahlKommastellenBeiMilimeter, CultureInfo.InvariantCulture) + " Y" + Yfix2.ToString("F" + globalConfigSystem.AnzahlKommastellenBeiMilimeter, CultureInfo.InvariantCulture) + " Z" + Zraw.ToString("F" + globalConfigSystem.AnzahlKommastellenBeiMilimeter, CultureInfo.InvariantCulture) + " R0 FMAX");
                programCode.Add("L X" + X.ToString("F" + globalConfigSystem.AnzahlKommastellenBeiMilimeter, CultureInfo.InvariantCulture) + " Y" + Y.ToString("F" + globalConfigSystem.AnzahlKommastellenBeiMilimeter, CultureInfo.InvariantCulture) + " Z" + Z.ToString("F" + globalConfigSystem.AnzahlKommastellenBeiMilimeter, CultureInfo.InvariantCulture) + " FMAX");

                programCode.Add("; ZYKLUSPARAMETER");
                // Q1110 to Q1112 hold the reversed normal and Q1013 to Q1015 the nominal point.
                // These are the Q parameters the TABWRITE lines read for XV/YV/ZV and XS/YS/ZS.
                programCode.Add("FN0: Q1110=" + Xroh.ToString("F" + globalConfigSystem.AnzahlKommastellenBeiMilimeter, CultureInfo.InvariantCulture) + " ; X-Vektor");
                programCode.Add("FN0: Q1111=" + Yroh.ToString("F" + globalConfigSystem.AnzahlKommastellenBeiMilimeter, CultureInfo.InvariantCulture) + " ; Y-Vektor");
                programCode.Add("FN0: Q1112=" + Zroh.ToString("F" + globalConfigSystem.AnzahlKommastellenBeiMilimeter, CultureInfo.InvariantCulture) + " ; Z-vektor");
                programCode.Add("FN0: Q1013=" + Xfix.ToString("F" + globalConfigSystem.AnzahlKommastellenBeiMilimeter, CultureInfo.InvariantCulture) + " ; X");
                programCode.Add("FN0: Q1014=" + Yfix.ToString("F" + globalConfigSystem.AnzahlKommastellenBeiMilimeter, CultureInfo.InvariantCulture) + " ; Y");
                programCode.Add("FN0: Q1015=" + Zfix.ToString("F" + globalConfigSystem.AnzahlKommastellenBeiMilimeter, CultureInfo.InvariantCulture) + " ; Z");
                programCode.Add("; MESSZYKLUS 3D PROBE 444");
                // Cycle call split over several lines: each "~" continues the block, and the Q309
                // line without it ends the block. The cycle gets the nominal point, the unreversed
                // normal, the approach length as Q320 and the safe height as Q260.
                programCode.Add("TCH PROBE 444 ANTASTEN 3D ~");
                programCode.Add("  Q263=" + Xfix.ToString("F" + globalConfigSystem.AnzahlKommastellenBeiMilimeter, CultureInfo.InvariantCulture) + " ;1. PUNKT 1. ACHSE ~");
                programCode.Add("  Q264=" + Yfix.ToString("F" + globalConfigSystem.AnzahlKommastellenBeiMilimeter, CultureInfo.InvariantCulture) + " ;1. PUNKT 2. ACHSE ~");
                programCode.Add("  Q294=" + Zfix.ToString("F" + globalConfigSystem.AnzahlKommastellenBeiMilimeter, CultureInfo.InvariantCulture) + " ;1. PUNKT 3. ACHSE ~");
                programCode.Add("  Q581=" + messpunkt.X_NormVector_Rel.ToString("F" + globalConfigSystem.AnzahlKommastellenBeiMilimeter, CultureInfo.InvariantCulture) + " ;NORMALE HAUPTACHSE ~");
                programCode.Add("  Q582=" + messpunkt.Y_NormVector_Rel.ToString("F" + globalConfigSystem.AnzahlKommastellenBeiMilimeter, CultureInfo.InvariantCulture) + " ;NORMALE NEBENACHSE ~");
                programCode.Add("  Q583=" + messpunkt.Z_NormVector_Rel.ToString("F" + globalConfigSystem.AnzahlKommastellenBeiMilimeter, CultureInfo.InvariantCulture) + " ;NORMALE WKZ-ACHSE ~");
                programCode.Add("  Q320=" + messweg.ToString("F" + globalConfigSystem.AnzahlKommastellenBeiMilimeter, CultureInfo.InvariantCulture) + " ;SICHERHEITSABSTAND? ~");
                programCode.Add("  Q260=" + Zraw.ToString("F" + globalConfigSystem.AnzahlKommastellenBeiMilimeter, CultureInfo.InvariantCulture) + " ;SICHERE HÖHE? ~");
                // Tolerance string with the maximum first and the minimum second, separated by a
                // space. Max 0.1 and min -0.1 with two decimals give "0.10 -0.10".
                programCode.Add("  QS400=\"" + messpunkt.MyTolerance.ToleranzMax.ToString("F" + globalConfigSystem.AnzahlKommastellenBeiMilimeter, CultureInfo.InvariantCulture) + " " + messpunkt.MyTolerance.ToleranzMin.ToString("F" + globalConfigSystem.AnzahlKommastellenBeiMilimeter, CultureInfo.InvariantCulture) + "\" ;TOLERANZ ~");
                programCode.Add("  Q309=0 ;FEHLERREAKTION");
                // Copies the cycle results Q151 to Q153 into Q1010 to Q1012 and Q164 into Q1016.
                // These are the parameters written to XI, YI, ZI and TOL.
                programCode.Add("Q1010=Q151");
                programCode.Add("Q1011=Q152");
                programCode.Add("Q1012=Q153");
                programCode.Add("Q1016=Q164");
                // Q161 to Q163 go to Q1113 to Q1115, which are written to XK, YK and ZK.
                programCode.Add("Q1113=Q161");
                programCode.Add("Q1114=Q162");
                programCode.Add("Q1115=Q163");
                // Reads the effective ball radius into Q1116. It is written to TR and is the Q
                // parameter named as DL in the tool calls.
                programCode.Add("FN 18: SYSREAD Q1116 = ID350 NR11 ;Wirksamer Kugelradius");
                programCode.Add("; ANFAHREN SICHERHEITSEBENE");
                // Retracts to the safe height before the next point's rapid move.
                programCode.Add("L Z" + Zraw.ToString("F" + globalConfigSystem.AnzahlKommastellenBeiMilimeter, CultureInfo.InvariantCulture) + " R0 FMAX");
                programCode.Add("; TABELLE_1 SCHREIBEN");
                // TABWRITE goes to the table opened by the last TABOPEN. The previous point ended
                // with the calculation table open, so the result table is reopened for every
                // point.
                if (!DatenModell.globalConfigHeidenhain.ErgebnissAusgabeInTabOderText)
                {
                    programCode.Add("FN 26: TABOPEN " + tableInTerminal + ".tab");
                }
                if (!DatenModell.globalConfigHeidenhain.ErgebnissAusgabeInTabOderText)
                {
                    // Each write addresses row NrOfMessung and one column key. All these checks
                    // test the same flag, so the writes appear or are left out together.
                    programCode.Add("FN 27: TABWRITE " + NrOfMessung.ToString() + " / \"XI\" = Q1010"); //  Istwert X
                }

                if (!DatenModell.globalConfigHeidenhain.ErgebnissAusgabeInTabOderText)
                {
                    programCode.Add("FN 27: TABWRITE " + NrOfMessung.ToString() + " / \"YI\" = Q1011");// , Istwert Y
                }
                if (!DatenModell.globalConfigHeidenhain.ErgebnissAusgabeInTabOderText)
                {
                    programCode.Add("FN 27: TABWRITE " + NrOfMessung.ToString() + " / \"ZI\" = Q1012");// , Istwert Z
                }
                if (!DatenModell.globalConfigHeidenhain.ErgebnissAusgabeInTabOderText)
                {
                    programCode.Add("FN 27: TABWRITE " + NrOfMessung.ToString() + " / \"XS\" = Q1013");// , Sollwert X
                }
                if (!DatenModell.globalConfigHeidenhain.ErgebnissAusgabeInTabOderText)
                {
                    programCode.Add("FN 27: TABWRITE " + NrOfMessung.ToString() + " / \"YS\" = Q1014");// , Sollwert Y
                }
                if (!DatenModell.globalConfigHeidenhain.ErgebnissAusgabeInTabOderText)
                {
                    programCode.Add("FN 27: TABWRITE " + NrOfMessung.ToString() + " / \"ZS\" = Q1015");// , Sollwert Z
                }
                if (!DatenModell.globalConfigHeidenhain.ErgebnissAusgabeInTabOderText)
                {
                    programCode.Add("FN 27: TABWRITE " + NrOfMessung.ToString() + " / \"TOL\" = Q1016");// Tolleranzposition 
                }
                if (!DatenModell.globalConfigHeidenhain.ErgebnissAusgabeInTabOderText)
                {
                    programCode.Add("; TABELLE_2 SCHREIBEN");
                }
                if (!DatenModell.globalConfigHeidenhain.ErgebnissAusgabeInTabOderText)
                {
                    // Switches to the calculation table for the remaining nine columns of this
                    // row.
                    programCode.Add("FN 26: TABOPEN " + tableInTerminal + "_calc.tab");
                }
                if (!DatenModell.globalConfigHeidenhain.ErgebnissAusgabeInTabOderText)
                {
                    programCode.Add("FN 27: TABWRITE " + NrOfMessung.ToString() + " / \"XV\" = Q1110");//, Vektor X
                }
                if (!DatenModell.globalConfigHeidenhain.ErgebnissAusgabeInTabOderText)
                {
                    programCode.Add("FN 27: TABWRITE " + NrOfMessung.ToString() + " / \"YV\" = Q1111");// , Vektor Y
                }
                if (!DatenModell.globalConfigHeidenhain.ErgebnissAusgabeInTabOderText)
                {
                    programCode.Add("FN 27: TABWRITE " + NrOfMessung.ToString() + " / \"ZV\" = Q1112");// , Vektor Z
                }
                if (!DatenModell.globalConfigHeidenhain.ErgebnissAusgabeInTabOderText)
                {
                    programCode.Add("FN 27: TABWRITE " + NrOfMessung.ToString() + " / \"XK\" = Q1113");// , Abwicklung Zylinder X
                }
                if (!DatenModell.globalConfigHeidenhain.ErgebnissAusgabeInTabOderText)
                {
                    programCode.Add("FN 27: TABWRITE " + NrOfMessung.ToString() + " / \"YK\" = Q1114");// , Abwicklung Zylinder Y
                }
                if (!DatenModell.globalConfigHeidenhain.ErgebnissAusgabeInTabOderText)
                {
                    programCode.Add("FN 27: TABWRITE " + NrOfMessung.ToString() + " / \"ZK\" = Q1115");// , Abwicklung Zylinder Z
                }
                if (!DatenModell.globalConfigHeidenhain.ErgebnissAusgabeInTabOderText)
                {
                    programCode.Add("FN 27: TABWRITE " + NrOfMessung.ToString() + " / \"TR\" = Q1116");// , Tasterradius
                }
                if (!DatenModell.globalConfigHeidenhain.ErgebnissAusgabeInTabOderText)
                {
                    programCode.Add("FN 27: TABWRITE " + NrOfMessung.ToString() + " / \"TOL-\" = Q780");//, Tolleranz Min
                }
                if (!DatenModell.globalConfigHeidenhain.ErgebnissAusgabeInTabOderText)
                {
                    programCode.Add("FN 27: TABWRITE " + NrOfMessung.ToString() + " / \"TOL+\" = Q781");// , Tolleranz Max
                }
                // Text mode: once per point, F-PRINT uses the MESSEN.A format file to write into
                // <name>.txt.
                if (DatenModell.globalConfigHeidenhain.ErgebnissAusgabeInTabOderText)
                {
                    programCode.Add("FN 16:  F-PRINT MESSEN.A/" + tableInTerminal + ".txt");
                }
                // The screen output is added only in text mode, and only when the monitor flag is
                // also set.
                if (DatenModell.globalConfigHeidenhain.ErgebnissAusgabeInTabOderText && DatenModell.globalConfigHeidenhain.ErgebnissausgabeAufMaschinenMonitor)
                {
                    programCode.Add("FN 16:  F-PRINT MESSEN.A/ SCREEN:");
                }
                // End marker comment for the point, carrying the same number as its start line.
                programCode.Add("; ENDE PUNKT NR" + NrOfMessung.ToString());
            }
            // Undoes the PLANE SPATIAL from the header under the same flag.
            if (globalConfigHeidenhain.PpAusgabeAchsenNullstellen) { programCode.Add("PLANE RESET STAY"); }
            if (globalConfigHeidenhain.PpAusgabePlanResetTurn) { programCode.Add("PLANE RESET TURN MB MAX FMAX"); }

            // Hands results to an outside folder. Both tables are copied before the trigger file
            // is printed and copied, so when the trigger appears in the watched folder, the tables
            // are already there.
            if (globalConfigHeidenhain.MessergebnisseSendenFuerAutomation)
            {
                programCode.Add("; Automation");
                // Declares string parameters with the two table names and a .png name built from
                // the same base name.
                programCode.Add("DECLARE STRING QS10 = \"" + tableInTerminal + ".tab\"");
                programCode.Add("DECLARE STRING QS11 = \"" + tableInTerminal + "_calc.tab\"");
                programCode.Add("DECLARE STRING QS12 = \"" + tableInTerminal + ".png\"");


                programCode.Add("FUNCTION FILECOPY \"" + tableInTerminal + ".tab\" TO ~");
                programCode.Add("\"" + DatenModell.globalConfigHeidenhain.FileWatcherPfad + "\"");
                programCode.Add("FUNCTION FILECOPY \"" + tableInTerminal + "_calc.tab\" TO ~");
                programCode.Add("\"" + DatenModell.globalConfigHeidenhain.FileWatcherPfad + "\"");


                // Builds the trigger file from the Trigger.a format in the cycle folder; the
                // folder setting is concatenated directly, as with 201.cyc.
                programCode.Add("FN 16:  F-PRINT " + globalConfigHeidenhain.FesterTncOrdnerDerZyklen + "Trigger.a" + " / " + tableInTerminal + "Trigger.a");

                programCode.Add("FUNCTION FILECOPY \"" + tableInTerminal + "Trigger.a\" TO ~");
                programCode.Add("\"" + DatenModell.globalConfigHeidenhain.FileWatcherPfad + "\"");



                // Deletes the local trigger after the copy, leaving only the copy in the watched
                // folder.
                programCode.Add("FUNCTION FILEDELETE \"" + tableInTerminal + "Trigger.a" + "\"");


            }

            // M30 ends the program. END PGM repeats the name and unit of the BEGIN PGM line, and
            // the two must agree.
            programCode.Add("M30");
            programCode.Add("END PGM " + tableInTerminal + " MM");
            // Apart from the literal 0 on the first line, the lines carry no block numbers of
            // their own. The line array passes through ReNumber.reNumber with the arguments 0 and
            // 1 before it is written.
            string[] lines = ReNumber.reNumber(programCode.ToArray(), 0, 1);
            // The program file is written in both output modes and replaces any existing file of
            // that name.
            File.WriteAllLines(filename, lines);
        }
    }
}
