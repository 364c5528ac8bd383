using System;
using System.Globalization;
using System.Linq;

namespace ZENLELIN.Utility
{
    /// <summary>
    /// Some useful functions to check double values
    /// </summary>
    public static class DoubleThings
    {
        /// <summary>
        /// Reads a double value as string which is culture independend in DE or EN (just not internationally)
        /// </summary>
        /// <param name="zahlenWert_unbekannteCulture">The string value</param>
        /// <returns>The double value </returns>
        public static double parseStringToDouble_SeparatorUnabhängig(string zahlenWert_unbekannteCulture)
        {
            // 1) Versuch die Zahl ohne tieferen Sinn ganz normal zu formatieren
                double doubleValue = 0;
                bool erfolgreich = false;
                NumberFormatInfo nfi = new NumberFormatInfo();
                nfi.NumberDecimalSeparator = ".";
                nfi.NumberGroupSeparator = ",";
                NumberFormatInfo nfi_kz = new NumberFormatInfo();
                nfi_kz.NumberDecimalSeparator = ",";
                nfi_kz.NumberGroupSeparator = ".";

                if (zahlenWert_unbekannteCulture.Split('.').Length > 2)
                {
                    // ist anscheinend kulturunabängig
                    erfolgreich = Double.TryParse(zahlenWert_unbekannteCulture, NumberStyles.Float | NumberStyles.AllowThousands, nfi_kz, out doubleValue);
                }
                else if (zahlenWert_unbekannteCulture.Contains('.') && zahlenWert_unbekannteCulture.Contains(','))
                {
                    // Format als Zahlfolge wie 123.000,432 erkennen
                    if (zahlenWert_unbekannteCulture.IndexOf('.') < zahlenWert_unbekannteCulture.IndexOf(','))
                    erfolgreich = Double.TryParse(zahlenWert_unbekannteCulture, NumberStyles.Float | NumberStyles.AllowThousands, nfi_kz, out doubleValue);
                    else
                    erfolgreich = Double.TryParse(zahlenWert_unbekannteCulture, NumberStyles.Float | NumberStyles.AllowThousands, nfi, out doubleValue);
                }
                else if (zahlenWert_unbekannteCulture.Contains('.') == false && zahlenWert_unbekannteCulture.Split(',').Length == 2)
                {
                    // Format als Zahlfolge wie 1,432 erkennen
                    erfolgreich = Double.TryParse(zahlenWert_unbekannteCulture, NumberStyles.Float | NumberStyles.AllowThousands, nfi_kz, out doubleValue);
                }
                else
                {
                    erfolgreich = Double.TryParse(zahlenWert_unbekannteCulture, NumberStyles.Float | NumberStyles.AllowThousands, nfi, out doubleValue);
                }

                if (!erfolgreich) throw new ArgumentException("Der Double-Wert stellt keine Zahl da");

                return doubleValue;
        }

        public static double ToDegree(double angleInRadians)
        {
            return angleInRadians * 180 / Math.PI;
        }

        public static double ToRadiant(double angleInDegree)
        {
            return angleInDegree * Math.PI / 180;
        }

        /// <summary>
        /// Prüft, ob zwei Doubles gleich sind.
        /// </summary>
        /// <param name="d1">1. zu prüfende Double</param>
        /// <param name="d2">2. zu prüfende Double</param>
        /// <param name="AnzahlStellen">Anzahl der berücksichtigten Stellen nach dem Komma</param>
        /// <returns></returns>
        public static bool sindDoubleGleichMitToleranz(this double d1, double d2, int AnzahlStellen)
        {
            d1 = System.Math.Round(d1, AnzahlStellen);
            d2 = System.Math.Round(d2, AnzahlStellen);
            if (d1 == d2)
            {
                return true;
            }
            else
            {
                return false;
            }
        }
    }
}
