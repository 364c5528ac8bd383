using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Windows.Input;

namespace ZENLELIN.Utility.WindowsControlExtensions
{
    /// <summary>
    /// Wandelt WPF-Tasten in die Zeichen um, die sie auf einer deutschen Tastatur schreiben
    /// (für Eingaben, die über den globalen KeyBoardHooker statt über das Fenster ankommen).
    /// </summary>
    public static class KeyToCharConverter
    {
        /// <summary>Ziffern der Zahlenreihe und des Ziffernblocks</summary>
        public static readonly List<Key> numericCharKeys
            = Enumerable.Range((int)Key.D0, 10).Concat(Enumerable.Range((int)Key.NumPad0, 10)).Select(k => (Key)k).ToList();

        /// <summary>Buchstaben, Ziffern und die Zeichen, die in Namen und NC-Zeilen vorkommen</summary>
        public static readonly List<Key> alphaNumericAndNamingCharKeys
            = Enumerable.Range((int)Key.A, 26).Select(k => (Key)k).Concat(numericCharKeys)
                .Concat(new[] { Key.Space, Key.OemMinus, Key.OemPlus, Key.OemPeriod, Key.OemComma, Key.Decimal, Key.Add, Key.Subtract })
                .ToList();

        // Zahlenreihe 0..9 mit Umschalt (deutsches Layout)
        private const string umschaltZiffern = "=!\"§$%&/()";

        /// <summary>
        /// Das Zeichen der Taste (mit oder ohne Umschalt), leer für Tasten ohne Zeichen
        /// </summary>
        public static string ConvertWPFKeyToChar(Key key, bool shiftPressed)
        {
            if (key >= Key.A && key <= Key.Z)
            {
                string buchstabe = key.ToString();
                return shiftPressed ? buchstabe : buchstabe.ToLowerInvariant();
            }
            if (key >= Key.D0 && key <= Key.D9)
            {
                return shiftPressed ? umschaltZiffern[key - Key.D0].ToString() : ((int)(key - Key.D0)).ToString();
            }
            if (key >= Key.NumPad0 && key <= Key.NumPad9)
            {
                return ((int)(key - Key.NumPad0)).ToString();
            }
            switch (key)
            {
                case Key.Space: return " ";
                case Key.OemMinus: return shiftPressed ? "_" : "-";
                case Key.OemPlus: return shiftPressed ? "*" : "+";
                case Key.OemPeriod: return shiftPressed ? ":" : ".";
                case Key.OemComma: return shiftPressed ? ";" : ",";
                case Key.Decimal: return CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator;
                case Key.Add: return "+";
                case Key.Subtract: return "-";
                default: return string.Empty;
            }
        }
    }
}
