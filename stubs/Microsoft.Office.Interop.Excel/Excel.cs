// Stand-in for the Excel interop (Excel is a host program these machines lack): an application with one
// sheet that holds the cells it is given; SaveAs writes them as plain text rows (cells separated by tabs).
// Only the members that 024's ExportToExcel calls.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;

namespace Microsoft.Office.Interop.Excel
{
    public class Application
    {
        public Workbooks Workbooks { get; } = new Workbooks();
        public _Worksheet ActiveSheet => Workbooks.aktivesBlatt;
        public bool Visible { get; set; }
    }

    public class Workbooks
    {
        internal _Worksheet aktivesBlatt;

        public void Add() { aktivesBlatt = new _Worksheet(); }
    }

    public class _Worksheet
    {
        internal readonly Dictionary<Tuple<int, int>, object> zellen = new Dictionary<Tuple<int, int>, object>();

        public Range Cells => new Range(this, 1, 1, int.MaxValue, int.MaxValue);

        public Range get_Range(Range von, Range bis) => new Range(this, von.zeile, von.spalte, bis.zeile, bis.spalte);

        public void SaveAs(string Filename)
        {
            int zeilen = zellen.Keys.Select(k => k.Item1).DefaultIfEmpty(0).Max();
            int spalten = zellen.Keys.Select(k => k.Item2).DefaultIfEmpty(0).Max();
            File.WriteAllLines(Filename, Enumerable.Range(1, zeilen).Select(z => string.Join("\t",
                Enumerable.Range(1, spalten).Select(s => zellen.TryGetValue(Tuple.Create(z, s), out var w) ? Convert.ToString(w) : ""))));
        }
    }

    public class Range
    {
        private readonly _Worksheet blatt;
        internal readonly int zeile, spalte, bisZeile, bisSpalte;

        internal Range(_Worksheet blatt, int zeile, int spalte, int bisZeile, int bisSpalte)
        {
            this.blatt = blatt; this.zeile = zeile; this.spalte = spalte; this.bisZeile = bisZeile; this.bisSpalte = bisSpalte;
        }

        public Range this[int zeile, int spalte] => new Range(blatt, this.zeile + zeile - 1, this.spalte + spalte - 1, this.zeile + zeile - 1, this.spalte + spalte - 1);

        public Interior Interior { get; } = new Interior();
        public Font Font { get; } = new Font();
        public object NumberFormat { get; set; }

        /// <summary>A two-dimensional array fills the range cell by cell, a one-dimensional one each row.</summary>
        public object Value
        {
            set
            {
                for (int z = zeile; z <= bisZeile; z++)
                    for (int s = spalte; s <= bisSpalte; s++)
                    {
                        if (value is object[,] feld) blatt.zellen[Tuple.Create(z, s)] = feld[z - zeile, s - spalte];
                        else if (value is object[] reihe) blatt.zellen[Tuple.Create(z, s)] = reihe[s - spalte];
                    }
            }
        }
    }

    public class Interior { public object Color { get; set; } }

    public class Font { public object Bold { get; set; } }
}
