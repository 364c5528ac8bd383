// Stand-in for the ScintillaNET code editor (not served by any registry here): a WinForms RichTextBox with the
// members 029's AlroRiaTabControl calls: styles, C++ lexer colouring of keywords/numbers/comments/strings,
// keywords, documents, search in a target range and indicators that mark found text.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Text.RegularExpressions;
using System.Windows.Forms;

namespace ScintillaNET
{
    /// <summary>Nach Nummer erreichbare Styles oder Indikatoren, bei erstem Zugriff angelegt.</summary>
    public class NumberedCollection<T> where T : new()
    {
        private readonly Dictionary<int, T> einträge = new Dictionary<int, T>();

        public T this[int nummer]
        {
            get
            {
                T eintrag;
                if (!einträge.TryGetValue(nummer, out eintrag))
                    einträge[nummer] = eintrag = new T();
                return eintrag;
            }
        }
    }

    public class Scintilla : RichTextBox
    {
        private static readonly Regex cppToken = new Regex(@"//.*|/\*[\s\S]*?\*/|""[^""\n]*""|\b[A-Za-z_]\w*\b|\b\d+(\.\d+)?\b");
        private readonly string[] keywords = new string[9];
        private Document document = new Document();
        private bool färbtGerade;

        public Scintilla()
        {
            WordWrap = false;
            HideSelection = false;
        }

        public NumberedCollection<Style> Styles { get; } = new NumberedCollection<Style>();
        public NumberedCollection<Indicator> Indicators { get; } = new NumberedCollection<Indicator>();
        public Lexer Lexer { get; set; }
        public int IndicatorCurrent { get; set; }
        public int TargetStart { get; set; }
        public int TargetEnd { get; set; }
        public SearchFlags SearchFlags { get; set; }

        public Document Document
        {
            get { return document; }
            set
            {
                document = value ?? new Document();
                Clear();
            }
        }

        public void SetKeywords(int set, string keywords)
        {
            this.keywords[set] = " " + keywords + " ";
        }

        public void StyleResetDefault()
        {
            Styles[Style.Default].CopyFrom(new Style());
        }

        /// <summary>Alle Styles übernehmen den Default-Style</summary>
        public void StyleClearAll()
        {
            Style standard = Styles[Style.Default];
            for (int nummer = 0; nummer < Style.Default; nummer++)
                Styles[nummer].CopyFrom(standard);
            Font = new Font(standard.Font, standard.Size);
            ForeColor = standard.ForeColor;
            BackColor = standard.BackColor;
        }

        /// <summary>Sucht zwischen TargetStart und TargetEnd; ein Treffer wird das neue Target. -1: kein Treffer</summary>
        public int SearchInTarget(string text)
        {
            int start = Math.Min(TargetStart, TargetEnd), länge = Math.Abs(TargetEnd - TargetStart);
            var vergleich = (SearchFlags & SearchFlags.MatchCase) != 0 ? StringComparison.Ordinal : StringComparison.OrdinalIgnoreCase;
            int pos = string.IsNullOrEmpty(text) || länge < text.Length ? -1 : Text.IndexOf(text, start, länge, vergleich);
            if (pos >= 0)
            {
                TargetStart = pos;
                TargetEnd = pos + text.Length;
            }
            return pos;
        }

        public void GotoPosition(int position)
        {
            Select(position, 0);
            ScrollToCaret();
        }

        public void IndicatorFillRange(int position, int length)
        {
            färbe(position, length, null, Indicators[IndicatorCurrent].FillColor);
        }

        public void IndicatorClearRange(int position, int length)
        {
            färbe(position, length, null, Styles[Style.Default].BackColor);
        }

        protected override void OnTextChanged(EventArgs e)
        {
            if (färbtGerade)
                return;
            base.OnTextChanged(e);
            if (Lexer == Lexer.Cpp)
                färbeCpp();
        }

        private void färbeCpp()
        {
            string text = Text;
            färbe(0, text.Length, Styles[Style.Cpp.Default], null);
            foreach (Match m in cppToken.Matches(text))
            {
                int style;
                if (m.Value.StartsWith("//"))
                    style = Style.Cpp.CommentLine;
                else if (m.Value.StartsWith("/*"))
                    style = Style.Cpp.Comment;
                else if (m.Value.StartsWith("\""))
                    style = Style.Cpp.String;
                else if (char.IsDigit(m.Value[0]))
                    style = Style.Cpp.Number;
                else if (keywords[0] != null && keywords[0].Contains(" " + m.Value + " "))
                    style = Style.Cpp.Word;
                else if (keywords[1] != null && keywords[1].Contains(" " + m.Value + " "))
                    style = Style.Cpp.Word2;
                else
                    continue;
                färbe(m.Index, m.Length, Styles[style], null);
            }
        }

        private void färbe(int position, int length, Style style, Color? hintergrund)
        {
            int selStart = SelectionStart, selLength = SelectionLength;
            färbtGerade = true;
            try
            {
                Select(position, length);
                if (style != null)
                {
                    SelectionFont = new Font(style.Font, style.Size);
                    SelectionColor = style.ForeColor;
                    SelectionBackColor = style.BackColor;
                }
                if (hintergrund.HasValue)
                    SelectionBackColor = hintergrund.Value;
                Select(selStart, selLength);
            }
            finally
            {
                färbtGerade = false;
            }
        }
    }
}
