// Stand-in for ScintillaNET's styles (the editor is not served by any registry here): font and colours of a
// style number, and the style numbers of the C++ lexer that 029's AlroRiaTabControl sets.
using System.Drawing;

namespace ScintillaNET
{
    public enum Lexer { Null, Cpp }

    public class Style
    {
        public const int Default = 32;

        public static class Cpp
        {
            public const int Default = 0;
            public const int Comment = 1;
            public const int CommentLine = 2;
            public const int CommentLineDoc = 3;
            public const int Number = 4;
            public const int Word = 5;
            public const int String = 6;
            public const int Character = 7;
            public const int Preprocessor = 9;
            public const int Operator = 10;
            public const int StringEol = 12;
            public const int Verbatim = 13;
            public const int Word2 = 16;
        }

        public string Font { get; set; } = "Courier New";
        public float Size { get; set; } = 10;
        public Color ForeColor { get; set; } = Color.Black;
        public Color BackColor { get; set; } = Color.White;

        internal void CopyFrom(Style quelle)
        {
            Font = quelle.Font;
            Size = quelle.Size;
            ForeColor = quelle.ForeColor;
            BackColor = quelle.BackColor;
        }
    }

    public enum IndicatorStyle { StraightBox }

    /// <summary>Markierung von Textbereichen; gefüllt wird mit ForeColor, um Alpha (0..255) auf Weiß aufgehellt.</summary>
    public class Indicator
    {
        public IndicatorStyle Style { get; set; }
        public bool Under { get; set; }
        public Color ForeColor { get; set; } = Color.Green;
        public int Alpha { get; set; } = 30;
        public int OutlineAlpha { get; set; } = 50;

        internal Color FillColor
        {
            get
            {
                int mische(int c) => 255 - (255 - c) * Alpha / 255;
                return Color.FromArgb(mische(ForeColor.R), mische(ForeColor.G), mische(ForeColor.B));
            }
        }
    }

    public enum SearchFlags { None = 0 }

    /// <summary>Ein Textdokument des Editors; ein neues Dokument zuweisen leert den Editor.</summary>
    public class Document
    {
    }
}
