// Stand-in for the ScintillaNET code editor (not served by any registry here): a WinForms RichTextBox with the
// members 029's AlroRiaTabControl calls: styles, C++ lexer colouring of keywords/numbers/comments/strings,
// keywords, documents, search in a target range and indicators that mark found text.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Text;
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
            int pos = string.IsNullOrEmpty(text) || länge < text.Length ? -1 : Text.IndexOf(text, start, länge, StringComparison.OrdinalIgnoreCase);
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
            färbe(position, length, Indicators[IndicatorCurrent].FillColor);
        }

        public void IndicatorClearRange(int position, int length)
        {
            färbe(position, length, Styles[Style.Default].BackColor);
        }

        protected override void OnTextChanged(EventArgs e)
        {
            if (färbtGerade)
                return;
            base.OnTextChanged(e);
            if (Lexer == Lexer.Cpp)
                färbeCpp();
        }

        /// <summary>Färbt den ganzen Text auf einmal (als RTF): Kommentare, Strings, Zahlen und die beiden Schlüsselwortlisten</summary>
        private void färbeCpp()
        {
            string text = Text;
            var farben = new List<Color>();
            var rtf = new StringBuilder();
            void schreibe(string teil, int style)
            {
                Color farbe = Styles[style].ForeColor;
                if (!farben.Contains(farbe))
                    farben.Add(farbe);
                rtf.Append(@"\cf").Append(farben.IndexOf(farbe) + 1).Append(' ');
                foreach (char c in teil)
                {
                    if (c == '\\' || c == '{' || c == '}') rtf.Append('\\').Append(c);
                    else if (c == '\n') rtf.Append("\\par\n");
                    else if (c == '\t') rtf.Append(@"\tab ");
                    else if (c > 127) rtf.Append(@"\u").Append((short)c).Append('?');
                    else if (c != '\r') rtf.Append(c);
                }
            }
            int pos = 0;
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
                schreibe(text.Substring(pos, m.Index - pos), Style.Cpp.Default);
                schreibe(m.Value, style);
                pos = m.Index + m.Length;
            }
            schreibe(text.Substring(pos), Style.Cpp.Default);

            Style standard = Styles[Style.Cpp.Default];
            var kopf = new StringBuilder(@"{\rtf1\ansi{\fonttbl{\f0 " + standard.Font + @";}}{\colortbl;");
            foreach (Color c in farben)
                kopf.Append(@"\red").Append(c.R).Append(@"\green").Append(c.G).Append(@"\blue").Append(c.B).Append(';');
            kopf.Append(@"}\f0\fs").Append((int)(standard.Size * 2)).Append(' ');
            int selStart = SelectionStart;
            färbtGerade = true;
            try
            {
                Rtf = kopf.ToString() + rtf + "}";
                Select(selStart, 0);
            }
            finally
            {
                färbtGerade = false;
            }
        }

        private void färbe(int position, int length, Color hintergrund)
        {
            int selStart = SelectionStart, selLength = SelectionLength;
            färbtGerade = true;
            try
            {
                Select(position, length);
                SelectionBackColor = hintergrund;
                Select(selStart, selLength);
            }
            finally
            {
                färbtGerade = false;
            }
        }
    }
}
