/*
 * Turns a probing-cycle data object into MillPlus program lines, and also builds fixed blocks for
 * zero-point shifts and for tilting or resetting the working plane. erzeugeZyklenDaten picks a
 * builder by the runtime type of its argument. Each builder takes a start position from X, Y and
 * the first Messpunkt's safety plane plus Zmax. It then emits a begin marker, the template header,
 * one "N G6xx" line with its parameters, the template footer and an end marker. Header and footer
 * come from the text template list, with their #XOR/#YOR/#ZOR and #XRAP/#YRAP/#ZRAP placeholders
 * filled from that position. Numbers formatted through the shared static nbfi use a point as
 * decimal separator, which erzeugeZyklenDaten sets before dispatching.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using DatenModell;

namespace LandeVan
{
    /// <summary>
    /// Stellt die Funktion zu Umsetzung von Antastzyklenaufgaben auf eine Steuerung zur Verfügung.
    /// </summary>
    internal static class MillPlusZyklen
    {
        /// <summary>
        /// Gibt eine Stringparray mit den Antastzyklen zurück
        /// </summary>
        /// <param name="datenTechProbe"></param>
        /// <returns></returns>
        public static string[] erzeugeZyklenDaten(IDatenTchProbe datenTechProbe)
        {
            // Sets the point as decimal separator on the shared static nbfi. Every ToString(nbfi)
            // in the cycle builders and the header/footer fill-in reads this object, so it has to
            // happen before the dispatch below.
            nbfi.NumberDecimalSeparator = ".";
            // The type tests run top to bottom against the runtime type, and each branch casts
            // with as right after its own is test. A class deriving from an earlier-tested type
            // would be taken by that earlier branch.
            if (datenTechProbe is LandeVan.DatenImpl.DatenTchMillPlusG620)
            {
                // Each branch returns at once, so at most one builder runs per call.
                return TchProbeAngleMeasurementG620(datenTechProbe as LandeVan.DatenImpl.DatenTchMillPlusG620);
            }
            else
            if (datenTechProbe is LandeVan.DatenImpl.DatenTchMillPlusG621)
            {
                return TchProbePositionMeasurementG621(datenTechProbe as LandeVan.DatenImpl.DatenTchMillPlusG621);
            }
            else
            if (datenTechProbe is LandeVan.DatenImpl.DatenTchMillPlusG622)
            {
                return TchProbeEckeAußenMeasurementG622(datenTechProbe as LandeVan.DatenImpl.DatenTchMillPlusG622);
            }
            else
            if (datenTechProbe is LandeVan.DatenImpl.DatenTchMillPlusG623)
            {
                return TchProbeEckeInnenMeasurementG623(datenTechProbe as LandeVan.DatenImpl.DatenTchMillPlusG623);
            }
            else
            if (datenTechProbe is LandeVan.DatenImpl.DatenTchMillPlusG626)
            {
                return TchProbeRechteckAußenMeasurementG626(datenTechProbe as LandeVan.DatenImpl.DatenTchMillPlusG626);
            }
            else
            if (datenTechProbe is LandeVan.DatenImpl.DatenTchMillPlusG627)
            {
                return TchProbeRechteckInnenMeasurementG627(datenTechProbe as LandeVan.DatenImpl.DatenTchMillPlusG627);
            }
            else
            if (datenTechProbe is LandeVan.DatenImpl.DatenTchMillPlusG628)
            {
                return TchProbeKreisAußenMeasurementG628(datenTechProbe as LandeVan.DatenImpl.DatenTchMillPlusG628);
            }
            else
            if (datenTechProbe is LandeVan.DatenImpl.DatenTchMillPlusG629)
            {
                return TchProbeKreisInnenMeasurementG629(datenTechProbe as LandeVan.DatenImpl.DatenTchMillPlusG629);
            }
            else
            if (datenTechProbe is LandeVan.DatenImpl.DatenTchMillPlusG631)
            {
                return TchProbeEbeneSchieflageG631(datenTechProbe as LandeVan.DatenImpl.DatenTchMillPlusG631);
            }
            else
            if (datenTechProbe is LandeVan.DatenImpl.DatenTchMillPlusG633)
            {
                return TchProbeWinkel2BohrungenG633(datenTechProbe as LandeVan.DatenImpl.DatenTchMillPlusG633);
            }
            else
            if (datenTechProbe is LandeVan.DatenImpl.DatenTchMillPlusG634)
            {
                return TchProbeWinkel2BohrungenG634(datenTechProbe as LandeVan.DatenImpl.DatenTchMillPlusG634);
            }

            // Reached for any type not listed above and for a null argument, since is on null
            // yields false. The caller gets an empty array instead of an exception, so an
            // unsupported probing type produces no lines.
            return new string[0];
        }

        /// <summary>
        /// Zyklus 620 Winkel messen
        /// </summary>
        /// <returns>Zyklus Zeilen</returns>
        private static string[] TchProbeAngleMeasurementG620(LandeVan.DatenImpl.DatenTchMillPlusG620 mydaten)
        {
            // Builder for G620. The start position uses the cycle's own X and Y. Z comes from the
            // first measuring point, so Messpunkte must hold at least one entry or index 0 throws.
            double xG0 = mydaten.X;
            double yG0 = mydaten.Y;
            // Example: SicherheitsEbene 10 and Zmax 25.5 give zG0 = 35.5. The rounding digits come
            // from globalConfigSystem.AnzahlKommastellenBeiMilimeter, not from the local decimals
            // field.
            double zG0 = Math.Round(mydaten.Messpunkte[0].SicherheitsEbene +
                mydaten.Messpunkte[0].Werkstueck.Zmax, DatenModell.globalConfigSystem.AnzahlKommastellenBeiMilimeter); //Zmax muss berücksichtigt werden, die rapidhöhe ist auf 0 Bezogen
            List<string> myOutPutText = new List<string>();

            string zyklusNummer = "G620";
            // The begin and end markers start with a semicolon, like the other descriptive lines
            // in this class, and the begin marker repeats the cycle number.
            myOutPutText.Add(";" + NPrefix + " OPERATION_BEGINN " + zyklusNummer +
                " MESSEN WINKEL");
            // Header lines go before the cycle call and footer lines after it; both get the same
            // xG0, yG0, zG0, so the two templates see one consistent position.
            myOutPutText.AddRange(cycleHeader(xG0, yG0, zG0));
            // The cycle line is built as one string: NPrefix, a space, the cycle number, then
            // space-separated words, e.g. "N G620 X10 Y20 Z-5 I1=1 L2=2".
            string tmpOutPutText = NPrefix + " " + zyklusNummer ;
            // X, Y and Z are written unrounded through nbfi, unlike the rounded start position, so
            // a value such as 10.12345 appears in full here.
            tmpOutPutText += " X" + mydaten.X.ToString(nbfi);
            tmpOutPutText += " Y" + mydaten.Y.ToString(nbfi);
            tmpOutPutText += " Z" + mydaten.Z.ToString(nbfi);
            tmpOutPutText += " I1=" + mydaten.I1; //Kommentierung bereich für Bezugssystem

            // B1 and B2 are each written only when nonzero; a zero value drops the word entirely
            // rather than sending "=0".
            if (mydaten.B1 != 0) tmpOutPutText += " B1=" + mydaten.B1.ToString(nbfi);
            if (mydaten.B2 != 0) tmpOutPutText += " B2=" + mydaten.B2.ToString(nbfi);
            // C1 is omitted only when it equals 10; any other value, including 0, is written.
            // Example: C1 = 10 adds nothing, C1 = 15 adds " C1=15".
            if (mydaten.C1 != 10) tmpOutPutText += " C1=" + mydaten.C1.ToString(nbfi);

            tmpOutPutText += " L2=" + mydaten.L2.ToString(nbfi);
            // I3 is always written in G620, while I5 and O3 appear only when nonzero. I1, I3 and
            // I5 are appended with their default string conversion, not through nbfi.
            tmpOutPutText += " I3=" + mydaten.I3;
            if(mydaten.I5 != 0) tmpOutPutText += " I5=" + mydaten.I5;
            if (mydaten.O3 != 0) tmpOutPutText += " O3=" + mydaten.O3.ToString(nbfi);
            // F2 is compared by string value and written unless it equals "MC843". A null F2 is
            // appended as " F2=" with nothing after it.
            if (mydaten.F2 != "MC843") 
                tmpOutPutText += " F2=" + mydaten.F2;
            // A1 needs both a nonzero value and the global SollWerte_BeiI5_Verrechnen flag. Unlike
            // the G621 to G629 builders, this test does not look at I5.
            if (mydaten.A1 != 0 && Config.globalConfigMillPlus.SollWerte_BeiI5_Verrechnen)
                tmpOutPutText += " A1=" + mydaten.A1.ToString(nbfi);
            // The single cycle line sits between header and footer, so the result is: begin
            // marker, header lines, cycle line, footer lines, end marker.
            myOutPutText.Add(tmpOutPutText);
            myOutPutText.AddRange(cycleFooter(xG0, yG0, zG0));
            myOutPutText.Add(";" + NPrefix + " OPERATION_END");
            // ToArray hands back a new array built from the local list.
            return myOutPutText.ToArray();
        }

        /// <summary>
        /// Zyklus 621 Position messen
        /// </summary>
        /// <returns>Zyklus Zeilen</returns>
        private static string[] TchProbePositionMeasurementG621(LandeVan.DatenImpl.DatenTchMillPlusG621 mydaten)
        {
            // Builder for G621. It uses the same start-position rule as G620 and again needs at
            // least one Messpunkt.
            double xG0 = mydaten.X;
            double yG0 = mydaten.Y;
            double zG0 = Math.Round(mydaten.Messpunkte[0].SicherheitsEbene +
                mydaten.Messpunkte[0].Werkstueck.Zmax, DatenModell.globalConfigSystem.AnzahlKommastellenBeiMilimeter); //Zmax muss berücksichtigt werden, die rapidhöhe ist auf 0 Bezogen
            List<string> myOutPutText = new List<string>();

            string zyklusNummer = "G621";
            myOutPutText.Add(";" + NPrefix + " OPERATION_BEGINN " + zyklusNummer +
                " MESSEN POSITION");
            myOutPutText.AddRange(cycleHeader(xG0, yG0, zG0));
            string tmpOutPutText = NPrefix + " " + zyklusNummer;
            tmpOutPutText += " X" + mydaten.X.ToString(nbfi);
            tmpOutPutText += " Y" + mydaten.Y.ToString(nbfi);
            tmpOutPutText += " Z" + mydaten.Z.ToString(nbfi);
            // Unlike G620, no B2, I3 or O3 word is emitted here. After I1 only C1, L2 and the
            // optional I5, O1, F2 and B1 follow.
            tmpOutPutText += " I1=" + mydaten.I1;
            // C1 is skipped when it equals 10, matching G620.
            if (mydaten.C1 != 10) tmpOutPutText += " C1=" + mydaten.C1.ToString(nbfi);
            tmpOutPutText += " L2=" + mydaten.L2.ToString(nbfi);
            if (mydaten.I5 != 0) tmpOutPutText += " I5=" + mydaten.I5;
            if (mydaten.O1 != 0) tmpOutPutText += " O1=" + mydaten.O1.ToString(nbfi);
            if (mydaten.F2 != "MC843")
                tmpOutPutText += " F2=" + mydaten.F2;
            // B1 is appended only when three things hold: I5 nonzero, B1 nonzero and the global
            // flag on. Example: I5 = 1, B1 = 2.5 and flag off gives no B1; with the flag on, "
            // B1=2.5" ends the line.
            if (mydaten.I5 != 0 && mydaten.B1 != 0 && Config.globalConfigMillPlus.SollWerte_BeiI5_Verrechnen)
                tmpOutPutText += " B1=" + mydaten.B1.ToString(nbfi);

            myOutPutText.Add(tmpOutPutText);
            myOutPutText.AddRange(cycleFooter(xG0, yG0, zG0));
            myOutPutText.Add(";" + NPrefix + " OPERATION_END");
            return myOutPutText.ToArray();
        }

        /// <summary>
        /// Zyklus 622 Ecke außen messen
        /// </summary>
        /// <returns>Zyklus Zeilen</returns>
        private static string[] TchProbeEckeAußenMeasurementG622(LandeVan.DatenImpl.DatenTchMillPlusG622 mydaten)
        {
            // Builder for G622, with the start position taken as in the other builders.
            double xG0 = mydaten.X;
            double yG0 = mydaten.Y;
            double zG0 = Math.Round(mydaten.Messpunkte[0].SicherheitsEbene +
                mydaten.Messpunkte[0].Werkstueck.Zmax, DatenModell.globalConfigSystem.AnzahlKommastellenBeiMilimeter); //Zmax muss berücksichtigt werden, die rapidhöhe ist auf 0 Bezogen
            List<string> myOutPutText = new List<string>();

            string zyklusNummer = "G622";
            myOutPutText.Add(";" + NPrefix + " OPERATION_BEGINN " + zyklusNummer + " MESSEN ECKE AUSSEN");
            myOutPutText.AddRange(cycleHeader(xG0, yG0, zG0));
            string tmpOutPutText = NPrefix + " " + zyklusNummer;
            tmpOutPutText += " X" + mydaten.X.ToString(nbfi);
            tmpOutPutText += " Y" + mydaten.Y.ToString(nbfi);
            tmpOutPutText += " Z" + mydaten.Z.ToString(nbfi);
            // I4 and B3 are always present for the corner cycles; I4 is appended with its default
            // string conversion.
            tmpOutPutText += " I4=" + mydaten.I4;
            tmpOutPutText += " B3=" + mydaten.B3.ToString(nbfi);
            if (mydaten.C1 != 10) tmpOutPutText += " C1=" + mydaten.C1.ToString(nbfi);
            tmpOutPutText += " L2=" + mydaten.L2.ToString(nbfi);
            // I3, I5, O1 and O2 each appear only when nonzero, so with all of them zero the line
            // goes straight from L2 to the optional F2.
            if (mydaten.I3 != 0) tmpOutPutText += " I3=" + mydaten.I3;
            if (mydaten.I5 != 0) tmpOutPutText += " I5=" + mydaten.I5;
            if (mydaten.O1 != 0) tmpOutPutText += " O1=" + mydaten.O1.ToString(nbfi);
            if (mydaten.O2 != 0) tmpOutPutText += " O2=" + mydaten.O2.ToString(nbfi);
            if (mydaten.F2 != "MC843")
                tmpOutPutText += " F2=" + mydaten.F2;
            //Soll-Winkelstellung des Antastzyklus für Software-Option 48 (LSCB) bzw. 52 (LSPZ) oder bei Datenübernahme von einer anderen Schnittstelle
            if (mydaten.I5 != 0 && Config.globalConfigMillPlus.SollWerte_BeiI5_Verrechnen)
            {
            // Inside the flag block each of X1, Y1 and Z1 is still checked on its own. Example: X1
            // = 0 and Y1 = 3 yield only " Y1=3".
            if (mydaten.X1 != 0) tmpOutPutText += " X1=" + mydaten.X1.ToString(nbfi);
            if (mydaten.Y1 != 0) tmpOutPutText += " Y1=" + mydaten.Y1.ToString(nbfi);
            if (mydaten.Z1 != 0) tmpOutPutText += " Z1=" + mydaten.Z1.ToString(nbfi);
            }

            // The X1 to Z1 words therefore always come after F2, at the very end of the cycle
            // line.
            myOutPutText.Add(tmpOutPutText);
            myOutPutText.AddRange(cycleFooter(xG0, yG0, zG0));
            myOutPutText.Add(";" + NPrefix + " OPERATION_END");
            return myOutPutText.ToArray();
        }

        /// <summary>
        /// Zyklus 623 Ecke innen messen
        /// </summary>
        /// <returns>Zyklus Zeilen</returns>
        private static string[] TchProbeEckeInnenMeasurementG623(LandeVan.DatenImpl.DatenTchMillPlusG623 mydaten)
        {
            // Builder for G623. It emits the same words in the same order as G622; only the cycle
            // number and the begin text differ.
            double xG0 = mydaten.X;
            double yG0 = mydaten.Y;
            double zG0 = Math.Round(mydaten.Messpunkte[0].SicherheitsEbene +
                mydaten.Messpunkte[0].Werkstueck.Zmax, DatenModell.globalConfigSystem.AnzahlKommastellenBeiMilimeter); //Zmax muss berücksichtigt werden, die rapidhöhe ist auf 0 Bezogen
            List<string> myOutPutText = new List<string>();

            string zyklusNummer = "G623";
            myOutPutText.Add(";" + NPrefix + " OPERATION_BEGINN " + zyklusNummer + " MESSEN ECKE INNEN");
            myOutPutText.AddRange(cycleHeader(xG0, yG0, zG0));
            string tmpOutPutText = NPrefix + " " + zyklusNummer;
            tmpOutPutText += " X" + mydaten.X.ToString(nbfi);
            tmpOutPutText += " Y" + mydaten.Y.ToString(nbfi);
            tmpOutPutText += " Z" + mydaten.Z.ToString(nbfi);
            // I4 and B3 are written unconditionally, so B3 = 0 still yields " B3=0".
            tmpOutPutText += " I4=" + mydaten.I4;
            tmpOutPutText += " B3=" + mydaten.B3.ToString(nbfi);
            if (mydaten.C1 != 10) tmpOutPutText += " C1=" + mydaten.C1.ToString(nbfi);
            tmpOutPutText += " L2=" + mydaten.L2.ToString(nbfi);
            if (mydaten.I3 != 0) tmpOutPutText += " I3=" + mydaten.I3;
            if (mydaten.I5 != 0) tmpOutPutText += " I5=" + mydaten.I5;
            if (mydaten.O1 != 0) tmpOutPutText += " O1=" + mydaten.O1.ToString(nbfi);
            if (mydaten.O2 != 0) tmpOutPutText += " O2=" + mydaten.O2.ToString(nbfi);
            if (mydaten.F2 != "MC843")
                tmpOutPutText += " F2=" + mydaten.F2;
            // Same gating as in G622: the outer test needs I5 nonzero and the flag, then each
            // coordinate needs its own nonzero value.
            if (mydaten.I5 != 0 && Config.globalConfigMillPlus.SollWerte_BeiI5_Verrechnen)
            {
                //Soll-Winkelstellung des Antastzyklus für Software-Option 48 (LSCB) bzw. 52 (LSPZ) oder bei Datenübernahme von einer anderen Schnittstelle
                if (mydaten.X1 != 0) tmpOutPutText += " X1=" + mydaten.X1.ToString(nbfi);
                if (mydaten.Y1 != 0) tmpOutPutText += " Y1=" + mydaten.Y1.ToString(nbfi);
                if (mydaten.Z1 != 0) tmpOutPutText += " Z1=" + mydaten.Z1.ToString(nbfi);
            }
            myOutPutText.Add(tmpOutPutText);
            myOutPutText.AddRange(cycleFooter(xG0, yG0, zG0));
            myOutPutText.Add(";" + NPrefix + " OPERATION_END");
            return myOutPutText.ToArray();
        }

        /// <summary>
        /// Zyklus 626 Rechteck außen messen
        /// </summary>
        /// <returns>Zyklus Zeilen</returns>
        private static string[] TchProbeRechteckAußenMeasurementG626(LandeVan.DatenImpl.DatenTchMillPlusG626 mydaten)
        {
            // Builder for G626. X, Y and the first Messpunkt give the start position as before.
            double xG0 = mydaten.X;
            double yG0 = mydaten.Y;
            double zG0 = Math.Round(mydaten.Messpunkte[0].SicherheitsEbene +
                mydaten.Messpunkte[0].Werkstueck.Zmax, DatenModell.globalConfigSystem.AnzahlKommastellenBeiMilimeter); //Zmax muss berücksichtigt werden, die rapidhöhe ist auf 0 Bezogen
            List<string> myOutPutText = new List<string>();

            string zyklusNummer = "G626";
            myOutPutText.Add(";" + NPrefix + " OPERATION_BEGINN " + zyklusNummer + " MESSEN RECHTECK AUSSEN");
            myOutPutText.AddRange(cycleHeader(xG0, yG0, zG0));
            string tmpOutPutText = NPrefix + " " + zyklusNummer;
            tmpOutPutText += " X" + mydaten.X.ToString(nbfi);
            tmpOutPutText += " Y" + mydaten.Y.ToString(nbfi);
            tmpOutPutText += " Z" + mydaten.Z.ToString(nbfi);
            tmpOutPutText += " I4=" + mydaten.I4;
            // B1, B2 and B3 are all written even when zero, unlike G620 where B1 and B2 are
            // dropped at zero.
            tmpOutPutText += " B1=" + mydaten.B1.ToString(nbfi);
            tmpOutPutText += " B2=" + mydaten.B2.ToString(nbfi);
            tmpOutPutText += " B3=" + mydaten.B3.ToString(nbfi);
            if (mydaten.C1 != 10) tmpOutPutText += " C1=" + mydaten.C1.ToString(nbfi);
            tmpOutPutText += " L2=" + mydaten.L2.ToString(nbfi);
            if (mydaten.I3 != 0) tmpOutPutText += " I3=" + mydaten.I3;
            if (mydaten.I5 != 0) tmpOutPutText += " I5=" + mydaten.I5;
            if (mydaten.O1 != 0) tmpOutPutText += " O1=" + mydaten.O1.ToString(nbfi);
            if (mydaten.O2 != 0) tmpOutPutText += " O2=" + mydaten.O2.ToString(nbfi);
            // O4 and O5 appear only in the rectangle builders; they follow O1 and O2 and are
            // omitted when zero.
            if (mydaten.O4 != 0) tmpOutPutText += " O4=" + mydaten.O4.ToString(nbfi);
            if (mydaten.O5 != 0) tmpOutPutText += " O5=" + mydaten.O5.ToString(nbfi);
            if (mydaten.F2 != "MC843")
                tmpOutPutText += " F2=" + mydaten.F2;
            // X1, Y1 and Z1 come last, and only when I5 is nonzero and the flag is set.
            if (mydaten.I5 != 0 && Config.globalConfigMillPlus.SollWerte_BeiI5_Verrechnen)
            {
                //Soll-Winkelstellung des Antastzyklus für Software-Option 48 (LSCB) bzw. 52 (LSPZ) oder bei Datenübernahme von einer anderen Schnittstelle
                if (mydaten.X1 != 0) tmpOutPutText += " X1=" + mydaten.X1.ToString(nbfi);
                if (mydaten.Y1 != 0) tmpOutPutText += " Y1=" + mydaten.Y1.ToString(nbfi);
                if (mydaten.Z1 != 0) tmpOutPutText += " Z1=" + mydaten.Z1.ToString(nbfi);
            }
            myOutPutText.Add(tmpOutPutText);
            myOutPutText.AddRange(cycleFooter(xG0, yG0, zG0));
            myOutPutText.Add(";" + NPrefix + " OPERATION_END");
            return myOutPutText.ToArray();
        }

        /// <summary>
        /// Zyklus 627 Rechteck innen messen
        /// </summary>
        /// <returns>Zyklus Zeilen</returns>
        private static string[] TchProbeRechteckInnenMeasurementG627(LandeVan.DatenImpl.DatenTchMillPlusG627 mydaten)
        {
            // Builder for G627. It has the same words and order as G626, differing only in cycle
            // number and begin text.
            double xG0 = mydaten.X;
            double yG0 = mydaten.Y;
            double zG0 = Math.Round(mydaten.Messpunkte[0].SicherheitsEbene +
                mydaten.Messpunkte[0].Werkstueck.Zmax, DatenModell.globalConfigSystem.AnzahlKommastellenBeiMilimeter); //Zmax muss berücksichtigt werden, die rapidhöhe ist auf 0 Bezogen
            List<string> myOutPutText = new List<string>();

            string zyklusNummer = "G627";
            myOutPutText.Add(";" + NPrefix + " OPERATION_BEGINN " + zyklusNummer + " MESSEN RECHTECK INNEN");
            myOutPutText.AddRange(cycleHeader(xG0, yG0, zG0));
            string tmpOutPutText = NPrefix + " " + zyklusNummer;
            tmpOutPutText += " X" + mydaten.X.ToString(nbfi);
            tmpOutPutText += " Y" + mydaten.Y.ToString(nbfi);
            tmpOutPutText += " Z" + mydaten.Z.ToString(nbfi);
            tmpOutPutText += " I4=" + mydaten.I4;
            tmpOutPutText += " B1=" + mydaten.B1.ToString(nbfi);
            tmpOutPutText += " B2=" + mydaten.B2.ToString(nbfi);
            tmpOutPutText += " B3=" + mydaten.B3.ToString(nbfi);
            // The C1 skip value here is 10, as in G626.
            if (mydaten.C1 != 10) tmpOutPutText += " C1=" + mydaten.C1.ToString(nbfi);
            tmpOutPutText += " L2=" + mydaten.L2.ToString(nbfi);
            if (mydaten.I3 != 0) tmpOutPutText += " I3=" + mydaten.I3;
            if (mydaten.I5 != 0) tmpOutPutText += " I5=" + mydaten.I5;
            if (mydaten.O1 != 0) tmpOutPutText += " O1=" + mydaten.O1.ToString(nbfi);
            if (mydaten.O2 != 0) tmpOutPutText += " O2=" + mydaten.O2.ToString(nbfi);
            if (mydaten.O4 != 0) tmpOutPutText += " O4=" + mydaten.O4.ToString(nbfi);
            if (mydaten.O5 != 0) tmpOutPutText += " O5=" + mydaten.O5.ToString(nbfi);
            if (mydaten.F2 != "MC843")
                tmpOutPutText += " F2=" + mydaten.F2;
            if (mydaten.I5 != 0 && Config.globalConfigMillPlus.SollWerte_BeiI5_Verrechnen)
            {
                //Soll-Winkelstellung des Antastzyklus für Software-Option 48 (LSCB) bzw. 52 (LSPZ) oder bei Datenübernahme von einer anderen Schnittstelle
                if (mydaten.X1 != 0) tmpOutPutText += " X1=" + mydaten.X1.ToString(nbfi);
                if (mydaten.Y1 != 0) tmpOutPutText += " Y1=" + mydaten.Y1.ToString(nbfi);
                if (mydaten.Z1 != 0) tmpOutPutText += " Z1=" + mydaten.Z1.ToString(nbfi);
            }
            myOutPutText.Add(tmpOutPutText);
            myOutPutText.AddRange(cycleFooter(xG0, yG0, zG0));
            myOutPutText.Add(";" + NPrefix + " OPERATION_END");
            return myOutPutText.ToArray();
        }

        /// <summary>
        /// Zyklus 628 Kreis außen messen
        /// </summary>
        /// <returns>Zyklus Zeilen</returns>
        private static string[] TchProbeKreisAußenMeasurementG628(LandeVan.DatenImpl.DatenTchMillPlusG628 mydaten)
        {
            // Builder for G628, with the start position taken as in the other builders.
            double xG0 = mydaten.X;
            double yG0 = mydaten.Y;
            double zG0 = Math.Round(mydaten.Messpunkte[0].SicherheitsEbene +
                mydaten.Messpunkte[0].Werkstueck.Zmax, DatenModell.globalConfigSystem.AnzahlKommastellenBeiMilimeter); //Zmax muss berücksichtigt werden, die rapidhöhe ist auf 0 Bezogen
            List<string> myOutPutText = new List<string>();

            string zyklusNummer = "G628";
            myOutPutText.Add(";" + NPrefix + " OPERATION_BEGINN " + zyklusNummer + " MESSEN KREIS AUSSEN");
            myOutPutText.AddRange(cycleHeader(xG0, yG0, zG0));
            string tmpOutPutText = NPrefix + " " + zyklusNummer;
            tmpOutPutText += " X" + mydaten.X.ToString(nbfi);
            tmpOutPutText += " Y" + mydaten.Y.ToString(nbfi);
            tmpOutPutText += " Z" + mydaten.Z.ToString(nbfi);
            // R is always written, unrounded, through nbfi.
            tmpOutPutText += " R" + mydaten.R.ToString(nbfi);
            // The D words have different skip values: D1 is dropped at 0 and D2 at 90. Both are
            // appended with default string conversion, not nbfi. Example: D1 = 0, D2 = 45 adds
            // only " D2=45".
            if (mydaten.D1 != 0) tmpOutPutText += " D1=" + mydaten.D1;
            if (mydaten.D2 != 90) tmpOutPutText += " D2=" + mydaten.D2;
            // Here C1 is dropped when it equals 20, not 10 as in G629, so a C1 of 10 is written
            // for this cycle.
            if (mydaten.C1 != 20) tmpOutPutText += " C1=" + mydaten.C1.ToString(nbfi);
            tmpOutPutText += " L2=" + mydaten.L2.ToString(nbfi);
            // I2, I3 and I5 are each optional and written without nbfi.
            if (mydaten.I2 != 0) tmpOutPutText += " I2=" + mydaten.I2;
            if (mydaten.I3 != 0) tmpOutPutText += " I3=" + mydaten.I3;
            if (mydaten.I5 != 0) tmpOutPutText += " I5=" + mydaten.I5;
            if (mydaten.O1 != 0) tmpOutPutText += " O1=" + mydaten.O1.ToString(nbfi); ;
            if (mydaten.O2 != 0) tmpOutPutText += " O2=" + mydaten.O2.ToString(nbfi);
            // O6 appears only in the circle builders and is omitted at zero.
            if (mydaten.O6 != 0) tmpOutPutText += " O6=" + mydaten.O6.ToString(nbfi);
            if (mydaten.F2 != "MC843")
                tmpOutPutText += " F2=" + mydaten.F2;
            // X1 to Z1 need I5 nonzero and the flag, and then each needs its own nonzero value.
            if (mydaten.I5 != 0 && Config.globalConfigMillPlus.SollWerte_BeiI5_Verrechnen)
            {
                //Soll-Winkelstellung des Antastzyklus für Software-Option 48 (LSCB) bzw. 52 (LSPZ) oder bei Datenübernahme von einer anderen Schnittstelle
                if (mydaten.X1 != 0) tmpOutPutText += " X1=" + mydaten.X1.ToString(nbfi);
                if (mydaten.Y1 != 0) tmpOutPutText += " Y1=" + mydaten.Y1.ToString(nbfi);
                if (mydaten.Z1 != 0) tmpOutPutText += " Z1=" + mydaten.Z1.ToString(nbfi);
            }
            myOutPutText.Add(tmpOutPutText);
            myOutPutText.AddRange(cycleFooter(xG0, yG0, zG0));
            myOutPutText.Add(";" + NPrefix + " OPERATION_END");
            return myOutPutText.ToArray();
        }

        /// <summary>
        /// Zyklus 629 Kreis innen messen
        /// </summary>
        /// <returns>Zyklus Zeilen</returns>
        private static string[] TchProbeKreisInnenMeasurementG629(LandeVan.DatenImpl.DatenTchMillPlusG629 mydaten)
        {
            // Builder for G629, with the start position taken as in the other builders.
            double xG0 = mydaten.X;
            double yG0 = mydaten.Y;
            double zG0 = Math.Round(mydaten.Messpunkte[0].SicherheitsEbene +
                mydaten.Messpunkte[0].Werkstueck.Zmax, DatenModell.globalConfigSystem.AnzahlKommastellenBeiMilimeter); //Zmax muss berücksichtigt werden, die rapidhöhe ist auf 0 Bezogen
            List<string> myOutPutText = new List<string>();

            string zyklusNummer = "G629";
            myOutPutText.Add(";" + NPrefix + " OPERATION_BEGINN " + zyklusNummer + " MESSEN KREIS INNEN");
            myOutPutText.AddRange(cycleHeader(xG0, yG0, zG0));
            string tmpOutPutText = NPrefix + " " + zyklusNummer;
            tmpOutPutText += " X" + mydaten.X.ToString(nbfi);
            tmpOutPutText += " Y" + mydaten.Y.ToString(nbfi);
            tmpOutPutText += " Z" + mydaten.Z.ToString(nbfi);
            tmpOutPutText += " R" + mydaten.R.ToString(nbfi);
            // The three angle words have their own skip values: D1 and D2 at 90, D3 at 180.
            // Example: D1 = 90, D2 = 90, D3 = 270 adds only " D3=270".
            if (mydaten.D1 != 90) tmpOutPutText += " D1=" + mydaten.D1;
            if (mydaten.D2 != 90) tmpOutPutText += " D2=" + mydaten.D2;
            if (mydaten.D3 != 180) tmpOutPutText += " D3=" + mydaten.D3;
            // C1 is dropped at 10 here, whereas the outside-circle builder drops it at 20.
            if (mydaten.C1 != 10) tmpOutPutText += " C1=" + mydaten.C1.ToString(nbfi);
            tmpOutPutText += " L2=" + mydaten.L2.ToString(nbfi);
            if (mydaten.I2 != 0) tmpOutPutText += " I2=" + mydaten.I2;
            if (mydaten.I3 != 0) tmpOutPutText += " I3=" + mydaten.I3;
            if (mydaten.I5 != 0) tmpOutPutText += " I5=" + mydaten.I5;
            if (mydaten.O1 != 0) tmpOutPutText += " O1=" + mydaten.O1.ToString(nbfi);
            if (mydaten.O2 != 0) tmpOutPutText += " O2=" + mydaten.O2.ToString(nbfi);
            // O6 follows O1 and O2 and, like them, is left out at zero.
            if (mydaten.O6 != 0) tmpOutPutText += " O6=" + mydaten.O6.ToString(nbfi);
            if (mydaten.F2 != "MC843")
                tmpOutPutText += " F2=" + mydaten.F2;
            if (mydaten.I5 != 0 && Config.globalConfigMillPlus.SollWerte_BeiI5_Verrechnen)
            {
                //Soll-Winkelstellung des Antastzyklus für Software-Option 48 (LSCB) bzw. 52 (LSPZ) oder bei Datenübernahme von einer anderen Schnittstelle
                if (mydaten.X1 != 0) tmpOutPutText += " X1=" + mydaten.X1.ToString(nbfi);
                if (mydaten.Y1 != 0) tmpOutPutText += " Y1=" + mydaten.Y1.ToString(nbfi);
                if (mydaten.Z1 != 0) tmpOutPutText += " Z1=" + mydaten.Z1.ToString(nbfi);
            }
            myOutPutText.Add(tmpOutPutText);
            myOutPutText.AddRange(cycleFooter(xG0, yG0, zG0));
            myOutPutText.Add(";" + NPrefix + " OPERATION_END");
            return myOutPutText.ToArray();
        }

        /// <summary>
        /// Zyklus 631 Ebene-Schieflage messen
        /// </summary>
        /// <returns>Zyklus Zeilen</returns>
        private static string[] TchProbeEbeneSchieflageG631(LandeVan.DatenImpl.DatenTchMillPlusG631 mydaten)
        {
            // Builder for G631, with the start position taken as in the other builders.
            double xG0 = mydaten.X;
            double yG0 = mydaten.Y;
            double zG0 = Math.Round(mydaten.Messpunkte[0].SicherheitsEbene +
                mydaten.Messpunkte[0].Werkstueck.Zmax, DatenModell.globalConfigSystem.AnzahlKommastellenBeiMilimeter); //Zmax muss berücksichtigt werden, die rapidhöhe ist auf 0 Bezogen
            List<string> myOutPutText = new List<string>();

            string zyklusNummer = "G631";
            myOutPutText.Add(";" + NPrefix + " OPERATION_BEGINN " + zyklusNummer + " MESSEN EBENE-SCHIEFLAGE");
            myOutPutText.AddRange(cycleHeader(xG0, yG0, zG0));
            string tmpOutPutText = NPrefix + " " + zyklusNummer;
            tmpOutPutText += " X" + mydaten.X.ToString(nbfi);
            tmpOutPutText += " Y" + mydaten.Y.ToString(nbfi);
            tmpOutPutText += " Z" + mydaten.Z.ToString(nbfi);
            // Both coordinate triples X1 to Z1 and X2 to Z2 are written unconditionally, zeros
            // included.
            tmpOutPutText += " X1=" + mydaten.X1.ToString(nbfi);
            tmpOutPutText += " Y1=" + mydaten.Y1.ToString(nbfi);
            tmpOutPutText += " Z1=" + mydaten.Z1.ToString(nbfi);
            tmpOutPutText += " X2=" + mydaten.X2.ToString(nbfi);
            tmpOutPutText += " Y2=" + mydaten.Y2.ToString(nbfi);
            tmpOutPutText += " Z2=" + mydaten.Z2.ToString(nbfi);
            // I1 comes before C1 in this cycle, and C1 is dropped at 20.
            tmpOutPutText += " I1=" + mydaten.I1;
            if (mydaten.C1 != 20) tmpOutPutText += " C1=" + mydaten.C1.ToString(nbfi);
            tmpOutPutText += " L2=" + mydaten.L2.ToString(nbfi);
            // I3 and O1 to O3 are always written. There is no I5 word or flag block for this
            // cycle, so the global flag has no effect on G631 output.
            tmpOutPutText += " I3=" + mydaten.I3;
            tmpOutPutText += " O1=" + mydaten.O1.ToString(nbfi);
            tmpOutPutText += " O2=" + mydaten.O2.ToString(nbfi);
            tmpOutPutText += " O3=" + mydaten.O3.ToString(nbfi);
            // F2 follows the same rule as in the other builders: omitted only when equal to
            // "MC843".
            if (mydaten.F2 != "MC843")
                tmpOutPutText += " F2=" + mydaten.F2;
            myOutPutText.Add(tmpOutPutText);
            myOutPutText.AddRange(cycleFooter(xG0, yG0, zG0));
            myOutPutText.Add(";" + NPrefix + " OPERATION_END");
            return myOutPutText.ToArray();
        }

        /// <summary>
        /// Zyklus 633 Winkel 2 Bohrungen messen
        /// </summary>
        /// <returns>Zyklus Zeilen</returns>
        private static string[] TchProbeWinkel2BohrungenG633(LandeVan.DatenImpl.DatenTchMillPlusG633 mydaten)
        {
            // Builder for G633, with the start position taken as in the other builders.
            double xG0 = mydaten.X;
            double yG0 = mydaten.Y;
            double zG0 = Math.Round(mydaten.Messpunkte[0].SicherheitsEbene +
                mydaten.Messpunkte[0].Werkstueck.Zmax, DatenModell.globalConfigSystem.AnzahlKommastellenBeiMilimeter); //Zmax muss berücksichtigt werden, die rapidhöhe ist auf 0 Bezogen
            List<string> myOutPutText = new List<string>();

            string zyklusNummer = "G633";
            myOutPutText.Add(";" + NPrefix + " OPERATION_BEGINN " + zyklusNummer + " MESSEN WINKEL 2 BOHRUNGEN");
            myOutPutText.AddRange(cycleHeader(xG0, yG0, zG0));
            string tmpOutPutText = NPrefix + " " + zyklusNummer;
            tmpOutPutText += " X" + mydaten.X.ToString(nbfi);
            tmpOutPutText += " Y" + mydaten.Y.ToString(nbfi);
            tmpOutPutText += " Z" + mydaten.Z.ToString(nbfi);
            // X1, Y1 and Z1 are always written here, unlike G622 to G629 where they are optional
            // words gated by I5 and the flag.
            tmpOutPutText += " X1=" + mydaten.X1.ToString(nbfi);
            tmpOutPutText += " Y1=" + mydaten.Y1.ToString(nbfi);
            tmpOutPutText += " Z1=" + mydaten.Z1.ToString(nbfi);
            // L2 comes before C1 in this cycle, the reverse of the order used by G620 to G631.
            tmpOutPutText += " L2=" + mydaten.L2.ToString(nbfi);
            if (mydaten.C1 != 20) tmpOutPutText += " C1=" + mydaten.C1.ToString(nbfi);
            if (mydaten.I5 != 0) tmpOutPutText += " I5=" + mydaten.I5;
            if (mydaten.O3 != 0) tmpOutPutText += " O3=" + mydaten.O3.ToString(nbfi);
            if (mydaten.F2 != "MC843")
                tmpOutPutText += " F2=" + mydaten.F2;
            // A1 follows the G620 rule: nonzero and flag on, independent of I5.
            if (mydaten.A1 != 0 && Config.globalConfigMillPlus.SollWerte_BeiI5_Verrechnen)
                tmpOutPutText += " A1=" + mydaten.A1.ToString(nbfi);
            myOutPutText.Add(tmpOutPutText);
            myOutPutText.AddRange(cycleFooter(xG0, yG0, zG0));
            myOutPutText.Add(";" + NPrefix + " OPERATION_END");
            return myOutPutText.ToArray();
        }

        /// <summary>
        /// Zyklus 634 Mitte 4 Bohrungen messen
        /// </summary>
        /// <returns>Zyklus Zeilen</returns>
        private static string[] TchProbeWinkel2BohrungenG634(LandeVan.DatenImpl.DatenTchMillPlusG634 mydaten)
        {
            // Builder for G634. It writes three full coordinate triples and, under I5, an optional
            // fourth.
            double xG0 = mydaten.X;
            double yG0 = mydaten.Y;
            double zG0 = Math.Round(mydaten.Messpunkte[0].SicherheitsEbene +
                mydaten.Messpunkte[0].Werkstueck.Zmax, DatenModell.globalConfigSystem.AnzahlKommastellenBeiMilimeter); //Zmax muss berücksichtigt werden, die rapidhöhe ist auf 0 Bezogen
            List<string> myOutPutText = new List<string>();

            string zyklusNummer = "G634";
            myOutPutText.Add(";" + NPrefix + " OPERATION_BEGINN " + zyklusNummer + " MESSEN MITTE 4 BOHRUNGEN");
            myOutPutText.AddRange(cycleHeader(xG0, yG0, zG0));
            string tmpOutPutText = NPrefix + " " + zyklusNummer;
            tmpOutPutText += " X" + mydaten.X.ToString(nbfi);
            tmpOutPutText += " Y" + mydaten.Y.ToString(nbfi);
            tmpOutPutText += " Z" + mydaten.Z.ToString(nbfi);
            // X1 to Z3 are written unconditionally as nine words in fixed order.
            tmpOutPutText += " X1=" + mydaten.X1.ToString(nbfi);
            tmpOutPutText += " Y1=" + mydaten.Y1.ToString(nbfi);
            tmpOutPutText += " Z1=" + mydaten.Z1.ToString(nbfi);
            tmpOutPutText += " X2=" + mydaten.X2.ToString(nbfi);
            tmpOutPutText += " Y2=" + mydaten.Y2.ToString(nbfi);
            tmpOutPutText += " Z2=" + mydaten.Z2.ToString(nbfi);
            tmpOutPutText += " X3=" + mydaten.X3.ToString(nbfi);
            tmpOutPutText += " Y3=" + mydaten.Y3.ToString(nbfi);
            tmpOutPutText += " Z3=" + mydaten.Z3.ToString(nbfi);
            tmpOutPutText += " L2=" + mydaten.L2.ToString(nbfi);
            // C1 is dropped at 20, as in G631 and G633.
            if (mydaten.C1 != 20) tmpOutPutText += " C1=" + mydaten.C1.ToString(nbfi);
            // The I5 block places X4, Y4 and Z4 right after I5, so here they come before O1, O2
            // and F2 rather than at the end of the line.
            if (mydaten.I5 != 0)
            {
                tmpOutPutText += " I5=" + mydaten.I5;
                // Each of X4, Y4 and Z4 needs its own nonzero value and the global flag. With I5 =
                // 0, none of them is considered.
                if (mydaten.X4 != 0 && Config.globalConfigMillPlus.SollWerte_BeiI5_Verrechnen) 
                    tmpOutPutText += " X4="+ mydaten.X4.ToString(nbfi);
                if (mydaten.Y4 != 0 && Config.globalConfigMillPlus.SollWerte_BeiI5_Verrechnen)
                    tmpOutPutText += " Y4=" + mydaten.Y4.ToString(nbfi);
                if (mydaten.Z4 != 0 && Config.globalConfigMillPlus.SollWerte_BeiI5_Verrechnen) 
                    tmpOutPutText += " Z4=" + mydaten.Z4.ToString(nbfi);
            }

            // O1 and O2 come after the I5 group and are omitted when zero.
            if (mydaten.O1 != 0) tmpOutPutText += " O1=" + mydaten.O1.ToString(nbfi);
            if (mydaten.O2 != 0) tmpOutPutText += " O2=" + mydaten.O2.ToString(nbfi);
            if (mydaten.F2 != "MC843")
                tmpOutPutText += " F2=" + mydaten.F2;
            myOutPutText.Add(tmpOutPutText);
            myOutPutText.AddRange(cycleFooter(xG0, yG0, zG0));
            myOutPutText.Add(";" + NPrefix + " OPERATION_END");
            return myOutPutText.ToArray();
        }

        #region Diverse : Nullpunkt, Schwenken

        /// <summary>
        /// Aufruf Nullpunktverschiebung
        /// </summary>
        /// <returns></returns>
        internal static string[] CyclDef_ZeroPointShift()
        {
            // Returns a fixed two-line block: a descriptive line starting with " ;" and "N G54".
            // No number is formatted, so nbfi plays no part.
            return new List<string>()
            {
                " ;AUFRUF NULLPUNKTVERSCHIEBUNG",
                NPrefix + " G54"
            }.ToArray();
        }

        /// <summary>
        /// Aufruf Nullpunktverschiebung erweitert
        /// </summary>
        /// <returns></returns>
        internal static string[] CyclDef_ZeroPointShift_Advanced(int myNullpunktNummer)
        {
            // The zero-point number follows "I" directly, with no equals sign; 3 gives "N G54 I3".
            return new List<string>()
            {
                " ;AUFRUF NULLPUNKTVERSCHIEBUNG",
                NPrefix + " G54 I" + myNullpunktNummer.ToString()
            }.ToArray();
        }

        /// <summary>
        /// Aufruf rückagnig machen Nullpunktverschiebung 
        /// </summary>
        /// <returns></returns>
        internal static string[] CyclDef_CancelZeroPointShift()
        {
            // Fixed two-line block ending in "N G53". The trailing comma in the initializer is
            // allowed by C# and adds no element.
            return new List<string>()
            {
                " ;RÜCKSETZEN NULLPUNKTVERSCHIEBUNG",
                NPrefix + " G53",
            }.ToArray();
        }

        /// <summary>
        /// Aufruf Achsen schwenken
        /// </summary>
        /// <returns></returns>
        internal static string[] CycleDef_TiltingWorkingPlane(DatenImpl.DatenTchMillPlusG7 g7Daten)
        {
            // Builds the descriptive line and one "N G7" line whose words depend on which fields
            // are set.
            List<string> myOutPutText = new List<string>();

            myOutPutText.Add(" ;BEARBEITUNGSEBENE SCHWENKEN");
            string tmpOutPutText = NPrefix + " G7";
            // A5, B5 and C5 are tested against null, so a zero value is still written; each set
            // one is added in the order A, B, C.
            if (g7Daten.A5 != null) tmpOutPutText += " A5=" + g7Daten.A5;
            if (g7Daten.B5 != null) tmpOutPutText += " B5=" + g7Daten.B5;
            if (g7Daten.C5 != null) tmpOutPutText += " C5=" + g7Daten.C5;
            // The A6/B6/C6 group is used only when A5, B5 and C5 are all null; if any of those is
            // set, the second group is ignored even when filled. Example: A5 null and B5 = 30 give
            // " B5=30", and A6 is skipped.
            if (g7Daten.A5 == null && g7Daten.B5 == null && g7Daten.C5 == null)
            {
                if (g7Daten.A6 != null) tmpOutPutText += " A6=" + g7Daten.A6;
                if (g7Daten.B6 != null) tmpOutPutText += " B6=" + g7Daten.B6;
                if (g7Daten.C6 != null) tmpOutPutText += " C6=" + g7Daten.C6;
            }
            // A7, B7, C7, L1 and L2 are compared with zero, not null, and dropped when zero. All
            // values in this method are appended with default string conversion, not nbfi.
            if (g7Daten.A7 != 0) tmpOutPutText += " A7=" + g7Daten.A7;
            if (g7Daten.B7 != 0) tmpOutPutText += " B7=" + g7Daten.B7;
            if (g7Daten.C7 != 0) tmpOutPutText += " C7=" + g7Daten.C7;
            if (g7Daten.L1 != 0) 
            {
                tmpOutPutText += " L1=" + g7Daten.L1;
                // Only when L1 equals 2 is a bare L word added, without an equals sign. Example:
                // L1 = 2, L = 100 gives " L1=2 L100".
                if (g7Daten.L1 == 2)
                    tmpOutPutText += " L" + g7Daten.L;
            }
            if (g7Daten.L2 != 0) tmpOutPutText += " L2=" + g7Daten.L2;
            // B47 is tested against null and, when set, is the last word of the line.
            if (g7Daten.B47 != null) tmpOutPutText += " B47=" + g7Daten.B47;
            // The tilt block is a single line after the descriptive line; unlike the cycle
            // builders, it uses no header or footer template.
            myOutPutText.Add(tmpOutPutText);

            return myOutPutText.ToArray();
        }

        /// <summary>
        /// Aufruf Achsen schwenken zurückstellen. Kein Alphanumerischer Parameter vorhanden
        /// </summary>
        /// <returns></returns>
        internal static string[] CycleDef_Reset_TiltingWorkingPlane(int valueL1 = 0)
        {
            // Resets with a bare G7; the optional L1 argument defaults to 0.
            List<string> myOutPutText = new List<string>();

            myOutPutText.Add(" ;BEARBEITUNGSEBENE SCHWENKEN ZURÜCKSETZEN");
            string tmpOutPutText = NPrefix + " G7";
            // L1 is added only when nonzero. Example: valueL1 = 1 gives "N G7 L1=1", and the
            // default gives "N G7".
            if (valueL1 != 0)
                tmpOutPutText = tmpOutPutText + " L1=" + valueL1;
            myOutPutText.Add(tmpOutPutText);

            return myOutPutText.ToArray();
        }
        #endregion


        #region schnittgenerischeZyklen

        /// <summary>
        /// Fills the MillPlus cycle-header template with the start position passed in by the
        /// builder.
        /// </summary>
        private static IEnumerable<string> cycleHeader(double xG0, double yG0, double zG0)
        {
            // The template lines are requested on each call for MillPlus and ZyklenHeader. Each
            // line is copied into tmp and replaced there, and the result goes into a new list.
            string[] myHeaderListe = VorlagenTexte.VorlagenListe.Liste.getText(Modell.PPS.MillPlus, Modell.VorlagenArt.ZyklenHeader);
            List<string> obj = new List<string>();
            foreach (string mstr in myHeaderListe)
            {
                string tmp = mstr;
                // Both placeholder families map to the same value, so a template may use either:
                // #XOR and #XRAP both become xG0. Replace changes every occurrence in the line.
                // Example: "G0 X#XRAP Y#YRAP Z#ZRAP" with 12.5, -3, 35.5 becomes "G0 X12.5 Y-3
                // Z35.5".
                if (tmp.Contains("#XOR"))
                    tmp = tmp.Replace("#XOR", Math.Round(xG0, DatenModell.globalConfigSystem.AnzahlKommastellenBeiMilimeter).ToString(nbfi));
                if (tmp.Contains("#YOR"))
                    tmp = tmp.Replace("#YOR", Math.Round(yG0, DatenModell.globalConfigSystem.AnzahlKommastellenBeiMilimeter).ToString(nbfi));
                if (tmp.Contains("#ZOR"))
                    tmp = tmp.Replace("#ZOR", Math.Round(zG0, DatenModell.globalConfigSystem.AnzahlKommastellenBeiMilimeter).ToString(nbfi));
                if (tmp.Contains("#XRAP"))
                    tmp = tmp.Replace("#XRAP", Math.Round(xG0, DatenModell.globalConfigSystem.AnzahlKommastellenBeiMilimeter).ToString(nbfi));
                if (tmp.Contains("#YRAP"))
                    tmp = tmp.Replace("#YRAP", Math.Round(yG0, DatenModell.globalConfigSystem.AnzahlKommastellenBeiMilimeter).ToString(nbfi));
                if (tmp.Contains("#ZRAP"))
                    tmp = tmp.Replace("#ZRAP", Math.Round(zG0, DatenModell.globalConfigSystem.AnzahlKommastellenBeiMilimeter).ToString(nbfi));
                // Lines without any placeholder pass through unchanged, and template order is
                // kept.
                obj.Add(tmp);
            }
            return obj;
        }

        /// <summary>
        /// Same fill-in as cycleHeader, but for ZyklenFooter. A placeholder added to only one of
        /// the two methods stays as literal text in the other template's output.
        /// </summary>
        private static IEnumerable<string> cycleFooter(double xG0, double yG0, double zG0)
        {
            string[] myFooterListe = VorlagenTexte.VorlagenListe.Liste.getText(Modell.PPS.MillPlus, Modell.VorlagenArt.ZyklenFooter);
            List<string> obj = new List<string>();
            foreach (string mstr in myFooterListe)
            {
                string tmp = mstr;
                if (tmp.Contains("#XOR"))
                    tmp = tmp.Replace("#XOR", Math.Round(xG0, DatenModell.globalConfigSystem.AnzahlKommastellenBeiMilimeter).ToString(nbfi));
                if (tmp.Contains("#YOR"))
                    tmp = tmp.Replace("#YOR", Math.Round(yG0, DatenModell.globalConfigSystem.AnzahlKommastellenBeiMilimeter).ToString(nbfi));
                if (tmp.Contains("#ZOR"))
                    tmp = tmp.Replace("#ZOR", Math.Round(zG0, DatenModell.globalConfigSystem.AnzahlKommastellenBeiMilimeter).ToString(nbfi));
                if (tmp.Contains("#XRAP"))
                    tmp = tmp.Replace("#XRAP", Math.Round(xG0, DatenModell.globalConfigSystem.AnzahlKommastellenBeiMilimeter).ToString(nbfi));
                if (tmp.Contains("#YRAP"))
                    tmp = tmp.Replace("#YRAP", Math.Round(yG0, DatenModell.globalConfigSystem.AnzahlKommastellenBeiMilimeter).ToString(nbfi));
                if (tmp.Contains("#ZRAP"))
                    tmp = tmp.Replace("#ZRAP", Math.Round(zG0, DatenModell.globalConfigSystem.AnzahlKommastellenBeiMilimeter).ToString(nbfi));
                obj.Add(tmp);
            }
            return obj;
        }

        /// <summary>
        /// Returns a custom numeric format: positive numbers get an explicit plus sign and up to
        /// four decimals, negative ones a minus sign. Example: 1.5 gives "+1.5", 2 gives "+2", and
        /// -0.25 gives "-.25" because the negative section uses # for the integer digit.
        /// </summary>
        private static String setFormat()
        {
            return "+0.####;-#.####";
        }

        /// <summary>
        /// Builds one rapid-move line "N G0" containing only the axes that have values. Null axes
        /// are left out, so Rapid(null, null, 50) gives "N G0 Z50".
        /// </summary>
        private static List<string> Rapid(double? X, double? Y, double? Z)
        {
            List<string> output = new List<string>();

            string tmpOutPutText = NPrefix + " G0";
            if (X.HasValue)
                tmpOutPutText += " X" + Math.Round(X.Value, decimals).ToString(nbfi);
            if (Y.HasValue)
                tmpOutPutText += " Y" + Math.Round(Y.Value, decimals).ToString(nbfi);
            // Z-Achse ist bei einer e.g. Drehachse in x-Richtung die 1. horizontale Verfahrachse
            if (Z.HasValue)
                tmpOutPutText += " Z" + Math.Round(Z.Value, decimals).ToString(nbfi);

            output.Add(tmpOutPutText);
            return output;
        }
        /// <summary>
        /// Same axis rule as Rapid, but with G1 and a feed word appended last. FeedRatePrefix
        /// already starts with a space, so ApproachFeature(1, 2, null, 100) gives "N G1 X1 Y2
        /// F=100" with two spaces.
        /// </summary>
        private static List<string> ApproachFeature(double? X,double? Y, double? Z, int Feedrate)
        {
            List<string> output = new List<string>();
            string tmpOutPutText = NPrefix + " G1";
            if (X.HasValue)
                tmpOutPutText += " X"+ Math.Round(X.Value, decimals).ToString(nbfi);
            if (Y.HasValue)
                tmpOutPutText += " Y"+ Math.Round(Y.Value, decimals).ToString(nbfi);
            // Z-Achse ist bei einer e.g. Drehachse in x-Richtung die 1. horizontale Verfahrachse
            if (Z.HasValue)
                tmpOutPutText +=" Z"+ Math.Round(Z.Value, decimals).ToString(nbfi);
            tmpOutPutText +=" "+ FeedRatePrefix + Feedrate;
            output.Add(tmpOutPutText);
            return output;
        }
        /// <summary>
        /// Builds a single G0 line moving only Z. NPrefix is concatenated into the format string
        /// and nbfi is the format provider, so 50.12345 becomes "N G0 Z50.123".
        /// </summary>
        private static List<string> Rapid_Retract_Z(double Z_Sicherheitsebene)
        {
            List<string> output = new List<string>();
            output.Add(string.Format(nbfi, NPrefix + " G0 Z{0}", Math.Round(Z_Sicherheitsebene, decimals)));
            return output;
        }


        /// <summary>
        /// Put in front of the feed value by ApproachFeature, directly after the space that method
        /// adds.
        /// </summary>
        private static string FeedRatePrefix = " F=";
        /// <summary>
        /// Every NC block line built here starts with this prefix followed by a space; no block
        /// number is attached.
        /// </summary>
        private static string NPrefix = "N";
        /// <summary>
        /// Shared formatting object for the numbers written here; its decimal separator is set in
        /// erzeugeZyklenDaten.
        /// </summary>
        private static NumberFormatInfo nbfi = new NumberFormatInfo();
        /// <summary>
        /// Rounding digits used by Rapid, ApproachFeature and Rapid_Retract_Z. The cycle builders
        /// and the template fill-in use globalConfigSystem.AnzahlKommastellenBeiMilimeter instead.
        /// </summary>
        private static int decimals = 3;

        #endregion

    }

}
