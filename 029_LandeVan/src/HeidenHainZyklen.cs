/*
 * Turns a probing-data object into the text lines of one probing cycle and returns them as a
 * string array. erzeugeZyklenDaten tests the object's runtime type and hands it to the one builder
 * written for that type. Each builder wraps its lines between an OPERATION_BEGINN marker and an
 * OPERATION_END marker. The builders TchProbe400 through TchProbe444 also place template header
 * and footer lines around the parameter block, and cycleHeader and cycleFooter fill those
 * templates' placeholders with an approach point. Numbers pass through setFormat and setNfi, so
 * they carry an explicit sign and a dot decimal separator whatever the current culture. The class
 * has no fields, and every call builds fresh lists.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using LandeVan.DatenImpl;

namespace LandeVan
{
    /// <summary>
    /// Static and free of fields, so its methods share no state and can be called in any order. The
    /// output depends only on the data object passed in and on the header and footer template texts
    /// fetched while the cycle is built.
    /// </summary>
    static class HeidenHainZyklen
    {
        /// <summary>
        /// Picks the builder from the runtime type of the data. The first type test that matches
        /// wins, and the 'as' cast after it cannot yield null because the 'is' test has just
        /// passed. A null argument, or a type with no branch here, falls through to the empty array
        /// at the end, so the caller gets zero lines instead of an exception. A new probe data
        /// class needs its own branch here; without one its cycle produces no output.
        /// </summary>
        public static string[] erzeugeZyklenDaten(IDatenTchProbe datenTechProbe)
        {
            // Each branch returns at once, so at most one builder runs per call. No later test is
            // evaluated once a match is found.
            if (datenTechProbe is DatenTchProbe0)
                return TchProbe0(datenTechProbe as DatenTchProbe0);
            if (datenTechProbe is DatenTchProbe3)
                return TchProbe3(datenTechProbe as DatenTchProbe3);
            if (datenTechProbe is DatenTchProbe4)
                return TchProbe4(datenTechProbe as DatenTchProbe4);
            if (datenTechProbe is DatenTchProbe400)
                return TchProbe400(datenTechProbe as DatenTchProbe400);
            if (datenTechProbe is DatenTchProbe401)
                return TchProbe401(datenTechProbe as DatenTchProbe401);
            if (datenTechProbe is DatenTchProbe402)
                return TchProbe402(datenTechProbe as DatenTchProbe402);
            if (datenTechProbe is DatenTchProbe403)
                return TchProbe403(datenTechProbe as DatenTchProbe403);
            if (datenTechProbe is DatenTchProbe408)
                return TchProbe408(datenTechProbe as DatenTchProbe408);
            if (datenTechProbe is DatenTchProbe409)
                return TchProbe409(datenTechProbe as DatenTchProbe409);
            if (datenTechProbe is DatenTchProbe410)
                return TchProbe410(datenTechProbe as DatenTchProbe410);
            if (datenTechProbe is DatenTchProbe411)
                return TchProbe411(datenTechProbe as DatenTchProbe411);
            if (datenTechProbe is DatenTchProbe412)
                return TchProbe412(datenTechProbe as DatenTchProbe412);
            if (datenTechProbe is DatenTchProbe413)
                return TchProbe413(datenTechProbe as DatenTchProbe413);
            if (datenTechProbe is DatenTchProbe414)
                return TchProbe414(datenTechProbe as DatenTchProbe414);
            if (datenTechProbe is DatenTchProbe415)
                return TchProbe415(datenTechProbe as DatenTchProbe415);
            if (datenTechProbe is DatenTchProbe417)
                return TchProbe417(datenTechProbe as DatenTchProbe417);
            if (datenTechProbe is DatenTchProbe418)
                return TchProbe418(datenTechProbe as DatenTchProbe418);
            if (datenTechProbe is DatenTchProbe419)
                return TchProbe419(datenTechProbe as DatenTchProbe419);
            if (datenTechProbe is DatenTchProbe420)
                return TchProbe420(datenTechProbe as DatenTchProbe420);
            if (datenTechProbe is DatenTchProbe421)
                return TchProbe421(datenTechProbe as DatenTchProbe421);
            if (datenTechProbe is DatenTchProbe422)
                return TchProbe422(datenTechProbe as DatenTchProbe422);
            if (datenTechProbe is DatenTchProbe423)
                return TchProbe423(datenTechProbe as DatenTchProbe423);
            if (datenTechProbe is DatenTchProbe424)
                return TchProbe424(datenTechProbe as DatenTchProbe424);
            if (datenTechProbe is DatenTchProbe425)
                return TchProbe425(datenTechProbe as DatenTchProbe425);
            if (datenTechProbe is DatenTchProbe426)
                return TchProbe426(datenTechProbe as DatenTchProbe426);
            if (datenTechProbe is DatenTchProbe427)
                return TchProbe427(datenTechProbe as DatenTchProbe427);
            if (datenTechProbe is DatenTchProbe431)
                return TchProbe431(datenTechProbe as DatenTchProbe431);
            if (datenTechProbe is DatenTchProbe444)
                return TchProbe444(datenTechProbe as DatenTchProbe444);
            // The builder for DatenTchProbe460 is the only one whose name does not follow the
            // TchProbeNNN pattern. Like the builders for 0, 3 and 4, it emits no header or footer
            // template lines.
            if (datenTechProbe is DatenTchProbe460)
                return TchProbe460Kalibrieren(datenTechProbe as DatenTchProbe460);

            // Returns an empty array rather than null, so callers can loop over the result or pass
            // it to AddRange without checking for null first.
            return new string[0];
        }
        /// <summary>
        /// Builds a four-line block that sets a reference point and passes nullpunktNummer through
        /// as plain text. The number is right-padded to 10 characters so that its ';' comment lines
        /// up with the parameter rows of the probe builders. For "5" the row reads Q339=5, then ten
        /// spaces, then ;BEZUGSPUNKT-NUMMER. A value longer than 10 characters is not shortened; it
        /// pushes the comment to the right. A null argument throws at PadRight. erzeugeZyklenDaten
        /// never calls this method, and it adds no header or footer.
        /// </summary>
        public static string[] CyclDef247(string nullpunktNummer)
        {
            return new List<string>() { 
                " ;OPERATION_BEGINN CYCL DEF 247 BEZUGSPUNKT SETZEN",
                " CYCL DEF 247 BEZUGSPUNKT SETZEN ~",
                " Q339=" + nullpunktNummer.PadRight(10, ' ') + " ;BEZUGSPUNKT-NUMMER",
                " ;OPERATION_END"}.ToArray();
        }
        /// <summary>
        /// Emits the short probe 0 form as three lines between the markers. It uses no template
        /// header or footer, no sign format and no padding. Values go through the dot-separator
        /// provider only, so a double of 12.5 prints as 12.5, without the plus sign that the
        /// setFormat-based builders add.
        /// </summary>
        private static string[] TchProbe0(DatenTchProbe0 myDaten)
        {
            List<string> cycle = new List<string>();
            cycle.Add(" ;OPERATION_BEGINN TCH PROBE 0.0 BEZUGSEBENE");
            // QParaErsterWert follows the letter Q with no separator, so a value of 5 produces Q5.
            // AntastAchse comes after a single space.
            cycle.Add(" TCH PROBE 0.0 BEZUGSEBENE Q" + myDaten.QParaErsterWert.ToString(setNfi()) + " " + myDaten.AntastAchse.ToString(setNfi()));
            // The X, Y and Z of the data object are written as they are, with no factor 1000. The
            // 400-series builders, by contrast, scale their approach point by 1000 for the header.
            cycle.Add(" TCH PROBE 0.1 X" + myDaten.X.ToString(setNfi()) + " Y" + myDaten.Y.ToString(setNfi()) + " Z" + myDaten.Z.ToString(setNfi()));
            cycle.Add(" ;OPERATION_END");
            return cycle.ToArray();
        }
        private static string[] TchProbe3(DatenTchProbe3 myDaten)
        {
            List<string> cycle = new List<string>();
            cycle.Add(" ;OPERATION_BEGINN TCH PROBE 3.0 MESSEN");
            cycle.Add(" TCH PROBE 3.0 MESSEN");
            cycle.Add(" TCH PROBE 3.1 Q" + myDaten.QParaErsterWert.ToString(setNfi()) + "");
            cycle.Add(" TCH PROBE 3.2 " + myDaten.AntastAchse.ToString(setNfi()) + " WINKEL: " + myDaten.AntastWinkel.ToString(setNfi()) + "");
            cycle.Add(" TCH PROBE 3.3 ABST " + myDaten.AbstandABST.ToString(setNfi()) + " F" + myDaten.VorschubMessen.ToString(setNfi()) + " MB" + myDaten.RueckWegMB.ToString(setNfi()) + " BEZUGSSYSTEM: " + myDaten.BezugSystem.ToString(setNfi()) + "");
            cycle.Add(" TCH PROBE 3.4 ERRORMODE" + myDaten.ErrorMode.ToString(setNfi()) + "");
            cycle.Add(" ;OPERATION_END");
            return cycle.ToArray();
        }
        private static string[] TchProbe4(DatenTchProbe4 myDaten)
        {
            List<string> cycle = new List<string>();
            cycle.Add(" ;OPERATION_BEGINN TCH PROBE 4.0 MESSEN 3D");
            cycle.Add(" TCH PROBE 4.0 MESSEN 3D");
            cycle.Add(" TCH PROBE 4.1 Q" + myDaten.QParaErsterWert.ToString(setNfi()) + "");
            // No sign is forced on these values: 0.5 prints as IX0.5 and -1 prints as IX-1.
            cycle.Add(" TCH PROBE 4.2 IX" + myDaten.IX.ToString(setNfi()) + " IY" + myDaten.IY.ToString(setNfi()) + " IZ" + myDaten.IZ.ToString(setNfi()));
            cycle.Add(" TCH PROBE 4.3 ABST" + myDaten.AbstandABST.ToString(setNfi()) + " F" + myDaten.VorschubMessen.ToString(setNfi()) + " MB" + myDaten.RueckWegMB.ToString(setNfi()) + " BEZUGSSYSTEM: " + myDaten.BezugSystem.ToString(setNfi()));
            cycle.Add(" ;OPERATION_END");
            return cycle.ToArray();
        }
        /// <summary>
        /// Sets the pattern that most builders up to TchProbe444 follow. It computes approach
        /// coordinates from Messpunkte[0], then emits, in order, the begin marker, the template
        /// header, the cycle line, one row per Q parameter, the template footer and the end marker.
        /// Messpunkte must hold at least one entry, or the index throws before any line is built.
        /// Numeric parameters go through setFormat and setNfi and are right-padded to 10 characters
        /// so that the ';' comments line up.
        /// </summary>
        private static string[] TchProbe400(DatenTchProbe400 myDaten)
        {
            // The approach point is multiplied by 1000 and rounded to 10 decimals, which removes
            // binary noise from the product before formatting. For X = 0.0125 the product is about
            // 12.5, and the header shows +12.5. setFormat keeps at most four decimals in any case.
            double xG0 = Math.Round(myDaten.Messpunkte[0].EckpunktAnfahren.X * 1000, 10);
            double yG0 = Math.Round(myDaten.Messpunkte[0].EckpunktAnfahren.Y * 1000, 10);
            // Z is not scaled. The safety plane is added to the workpiece Zmax, so a safety plane
            // of 5 over a Zmax of 20 gives 25, written as +25.
            double zG0 = Math.Round(myDaten.Messpunkte[0].SicherheitsEbene + myDaten.Messpunkte[0].Werkstueck.Zmax, 10);

            // The begin marker goes in first, so the marker pair encloses the header and footer
            // lines as well as the parameter block.
            List<string> cycle = new List<string>() { " ;OPERATION_BEGINN TCH PROBE 400 GRUNDDREHUNG" };
            // The same xG0, yG0 and zG0 are later passed to cycleFooter, so both templates receive
            // identical placeholder values.
            cycle.AddRange(cycleHeader(xG0, yG0, zG0));

            cycle.Add(" TCH PROBE 400 GRUNDDREHUNG ~");
            // Example row: XPunkt1 = 12.5 formats to +12.5, and PadRight fills it out to 10
            // characters with five spaces. The ' ;' and comment text therefore start at the same
            // column as the other rows. Rows in this block are indented by three spaces.
            cycle.Add("   Q263=" + myDaten.XPunkt1.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;1. PUNKT 1. ACHSE ~");
            cycle.Add("   Q264=" + myDaten.YPunkt1.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;1. PUNKT 2. ACHSE ~");
            cycle.Add("   Q265=" + myDaten.XPunkt2.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;2. PUNKT 1. ACHSE ~");
            cycle.Add("   Q266=" + myDaten.YPunkt2.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;2. PUNKT 2. ACHSE ~");
            cycle.Add("   Q272=" + myDaten.MessAchse.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;MESSACHSE ~");
            cycle.Add("   Q267=" + myDaten.VerfahrRichtung.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;VERFAHRRICHTUNG ~");
            cycle.Add("   Q261=" + myDaten.MessHoehe.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;MESSHOEHE ~");
            cycle.Add("   Q320=" + myDaten.SicherheitsAbstand.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;SICHERHEITS-ABST. ~");
            cycle.Add("   Q260=" + myDaten.SichereHoehe.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;SICHERE HOEHE ~");
            cycle.Add("   Q301=" + myDaten.FahrenAufSichereHoehe.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;FAHREN AUF S. HOEHE ~");
            cycle.Add("   Q307=" + myDaten.VoreinstellungGrunddrehung.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;VOREINST. GRUNDDR. ~");
            // NrInTabelle is a string and is padded as given, without setFormat, so the table
            // number keeps whatever text the data object holds. A null string throws at PadRight.
            // This last row carries no trailing '~', unlike the rows above it.
            cycle.Add("   Q305=" + myDaten.NrInTabelle.PadRight(10, ' ') + " ;NR. IN TABELLE");

            // The footer follows the last parameter row and comes before the end marker. Its
            // placeholders are filled from the same approach point as the header.
            cycle.AddRange(cycleFooter(xG0, yG0, zG0));
            cycle.Add(" ;OPERATION_END");
            // ToArray copies the list into a new array, which the caller receives and owns.
            return cycle.ToArray();
        }
        /// <summary>
        /// Follows the TchProbe400 pattern but takes the header and footer X and Y from XMitte1 and
        /// YMitte1 directly, without the factor 1000 that the Messpunkte-based builders apply. Z
        /// still comes from Messpunkte[0], so that list must not be empty here either.
        /// </summary>
        private static string[] TchProbe401(DatenTchProbe401 myDaten)
        {
            // Rounded to 10 decimals only. With XMitte1 = 30.25 the header shows +30.25, whereas a
            // builder reading EckpunktAnfahren would show the approach X multiplied by 1000.
            double xG0 = Math.Round(myDaten.XMitte1, 10);
            double yG0 = Math.Round(myDaten.YMitte1, 10);
            // Z comes from Messpunkte[0] as in the other builders, so the header combines X and Y
            // from the first centre with a Z from the measuring-point list.
            double zG0 = Math.Round(myDaten.Messpunkte[0].SicherheitsEbene + myDaten.Messpunkte[0].Werkstueck.Zmax, 10);

            List<string> cycle = new List<string>() { " ;OPERATION_BEGINN TCH PROBE 401 ROT 2 BOHRUNGEN" };
            cycle.AddRange(cycleHeader(xG0, yG0, zG0));

            cycle.Add(" TCH PROBE 401 ROT 2 BOHRUNGEN ~");
            cycle.Add("  Q268=" + myDaten.XMitte1.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;1. MITTE 1. ACHSE ~");
            cycle.Add("  Q269=" + myDaten.YMitte1.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;1. MITTE 2. ACHSE ~");
            cycle.Add("  Q270=" + myDaten.XMitte2.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;2. MITTE 1. ACHSE ~");
            cycle.Add("  Q271=" + myDaten.YMitte2.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;2. MITTE 2. ACHSE ~");
            cycle.Add("  Q261=" + myDaten.MessHoehe.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;MESSHOEHE ~");
            cycle.Add("  Q260=" + myDaten.SichereHoehe.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;SICHERE HOEHE ~");
            cycle.Add("  Q307=" + myDaten.VoreinstellungGrunddrehung.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;VOREINST. DREHW. ~");
            // The table number is written as text. In this block it sits between the preset row
            // and the KompensationsModus row, whereas in TchProbe400 it is the last row.
            cycle.Add("  Q305=" + myDaten.NrInTabelle.PadRight(10, ' ') + " ;NR. IN TABELLE ~");
            cycle.Add("  Q402=" + myDaten.KompensationsModus.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;KOMPENSATION ~");
            // Final parameter row: it has no '~', and the next line added is the footer.
            cycle.Add("  Q337=" + myDaten.NullSetzen.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;NULL SETZEN ");


            cycle.AddRange(cycleFooter(xG0, yG0, zG0));
            cycle.Add(" ;OPERATION_END");
            return cycle.ToArray();
        }
        /// <summary>
        /// Same layout as TchProbe400, with two centres, two diameters and two measuring heights.
        /// Rows appear in exactly the order of the Add calls, so moving a call moves its parameter
        /// in the output.
        /// </summary>
        private static string[] TchProbe402(DatenTchProbe402 myDaten)
        {
            double xG0 = Math.Round(myDaten.Messpunkte[0].EckpunktAnfahren.X * 1000, 10);
            double yG0 = Math.Round(myDaten.Messpunkte[0].EckpunktAnfahren.Y * 1000, 10);
            double zG0 = Math.Round(myDaten.Messpunkte[0].SicherheitsEbene + myDaten.Messpunkte[0].Werkstueck.Zmax, 10);

            List<string> cycle = new List<string>() { " ;OPERATION_BEGINN TCH PROBE 402 ROT 2 ZAPFEN" };
            cycle.AddRange(cycleHeader(xG0, yG0, zG0));

            cycle.Add(" TCH PROBE 402 ROT 2 ZAPFEN ~");
            cycle.Add("  Q268=" + myDaten.XMitte1.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;1. MITTE 1. ACHSE ~");
            cycle.Add("  Q269=" + myDaten.YMitte1.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;1. MITTE 2. ACHSE ~");
            // Diameters pass through setFormat. A diameter of 10 is written +10, and 9.99999 also
            // prints +10 because only four decimals are kept.
            cycle.Add("  Q313=" + myDaten.DurchmesserZapfen1.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;DURCHMESSER ZAPFEN 1 ~");
            cycle.Add("  Q261=" + myDaten.MessHoehe1.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;MESSHOEHE 1 ~");
            cycle.Add("  Q270=" + myDaten.XMitte2.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;2. MITTE 1. ACHSE ~");
            cycle.Add("  Q271=" + myDaten.YMitte2.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;2. MITTE 2. ACHSE ~");
            cycle.Add("  Q314=" + myDaten.DurchmesserZapfen2.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;DURCHMESSER ZAPFEN 2 ~");
            cycle.Add("  Q315=" + myDaten.MessHoehe2.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;MESSHOEHE 2 ~");
            cycle.Add("  Q320=" + myDaten.SicherheitsAbstand.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;SICHERHEITS-ABST. ~");
            cycle.Add("  Q260=" + myDaten.SichereHoehe.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;SICHERE HOEHE ~");
            cycle.Add("  Q301=" + myDaten.FahrenAufSichereHoehe.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;FAHREN AUF S. HOEHE ~");
            cycle.Add("  Q307=" + myDaten.VoreinstellungGrunddrehung.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;VOREINST. GRUNDDR. ~");
            cycle.Add("  Q305=" + myDaten.NrInTabelle.PadRight(10, ' ') + " ;NR. IN TABELLE ~");
            cycle.Add("  Q402=" + myDaten.KompensationsModus.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;AUSRICHTEN ~");
            cycle.Add("  Q337=" + myDaten.NullSetzen.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;NULL SETZEN");


            cycle.AddRange(cycleFooter(xG0, yG0, zG0));
            cycle.Add(" ;OPERATION_END");
            return cycle.ToArray();
        }

        /// <summary>
        /// Standard layout of begin marker, header, block, footer and end marker. The rows end with
        /// BezugsWinkel, the only parameter row here without a trailing '~'.
        /// </summary>
        private static string[] TchProbe403(DatenTchProbe403 myDaten)
        {
            double xG0 = Math.Round(myDaten.Messpunkte[0].EckpunktAnfahren.X * 1000, 10);
            double yG0 = Math.Round(myDaten.Messpunkte[0].EckpunktAnfahren.Y * 1000, 10);
            double zG0 = Math.Round(myDaten.Messpunkte[0].SicherheitsEbene + myDaten.Messpunkte[0].Werkstueck.Zmax, 10);

            List<string> cycle = new List<string>() { " ;OPERATION_BEGINN TCH PROBE 403 ROT UEBER C-ACHSE" };
            cycle.AddRange(cycleHeader(xG0, yG0, zG0));

            cycle.Add(" TCH PROBE 403 ROT UEBER C-ACHSE ~");
            cycle.Add("  Q263=" + myDaten.XPunkt1.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;1. PUNKT 1. ACHSE ~");
            cycle.Add("  Q264=" + myDaten.YPunkt1.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;1. PUNKT 2. ACHSE ~");
            cycle.Add("  Q265=" + myDaten.XPunkt2.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;2. PUNKT 1. ACHSE ~");
            cycle.Add("  Q266=" + myDaten.YPunkt2.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;2. PUNKT 2. ACHSE ~");
            cycle.Add("  Q272=" + myDaten.MessAchse.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;MESSACHSE ~");
            cycle.Add("  Q267=" + myDaten.VerfahrRichtung.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;VERFAHRRICHTUNG ~");
            cycle.Add("  Q261=" + myDaten.MessHoehe.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;MESSHOEHE ~");
            cycle.Add("  Q320=" + myDaten.SicherheitsAbstand.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;SICHERHEITS-ABST. ~");
            cycle.Add("  Q260=" + myDaten.SichereHoehe.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;SICHERE HOEHE ~");
            cycle.Add("  Q301=" + myDaten.FahrenAufSichereHoehe.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;FAHREN AUF S. HOEHE ~");
            // Selector values such as AusgleichsAchse also go through setFormat, so a value of 4
            // is written +4.
            cycle.Add("  Q312=" + myDaten.AusgleichsAchse.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;AUSGLEICHSACHSE ~");
            cycle.Add("  Q337=" + myDaten.NullSetzen.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;NULL SETZEN ~");
            cycle.Add("  Q305=" + myDaten.NrInTabelle.PadRight(10, ' ') + " ;NR. IN TABELLE ~");
            cycle.Add("  Q303=" + myDaten.MesswertUebergabe.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;MESSWERT-UEBERGABE ~");
            // Zero prints as +0, because setFormat has no separate zero section and zero therefore
            // uses the positive one.
            cycle.Add("  Q380=" + myDaten.BezugsWinkel.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;BEZUGSWINKEL");


            cycle.AddRange(cycleFooter(xG0, yG0, zG0));
            cycle.Add(" ;OPERATION_END");
            return cycle.ToArray();
        }
        /// <summary>
        /// Public, so a DatenTchProbe408 can be turned into lines directly without going through
        /// erzeugeZyklenDaten. Both paths produce the same output.
        /// </summary>
        public static string[] TchProbe408(DatenTchProbe408 myDaten)
        {
            // Uses the same approach-point scaling as TchProbe400. The header therefore uses the
            // scaled first measuring point, not the XMitte1/YMitte1 values written to Q321 and
            // Q322 below.
            double xG0 = Math.Round(myDaten.Messpunkte[0].EckpunktAnfahren.X * 1000, 10);
            double yG0 = Math.Round(myDaten.Messpunkte[0].EckpunktAnfahren.Y * 1000, 10);
            double zG0 = Math.Round(myDaten.Messpunkte[0].SicherheitsEbene + myDaten.Messpunkte[0].Werkstueck.Zmax, 10);

            List<string> cycle = new List<string>() { " ;OPERATION_BEGINN TCH PROBE 408 BZPKT MITTE NUT" };
            cycle.AddRange(cycleHeader(xG0, yG0, zG0));

            cycle.Add(" TCH PROBE 408 BZPKT MITTE NUT ~");
            cycle.Add("  Q321=" + myDaten.XMitte1.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;MITTE 1. ACHSE ~");
            cycle.Add("  Q322=" + myDaten.YMitte1.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;MITTE 2. ACHSE ~");
            cycle.Add("  Q311=" + myDaten.Nutenbreite.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;NUTBREITE ~");
            cycle.Add("  Q272=" + myDaten.MessAchse.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;MESSACHSE ~");
            cycle.Add("  Q261=" + myDaten.MessHoehe.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;MESSHOEHE ~");
            cycle.Add("  Q320=" + myDaten.SicherheitsAbstand.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;SICHERHEITS-ABST. ~");
            cycle.Add("  Q260=" + myDaten.SichereHoehe.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;SICHERE HOEHE ~");
            cycle.Add("  Q301=" + myDaten.FahrenAufSichereHoehe.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;FAHREN AUF S. HOEHE ~");
            // After the table number come BezugsPunkt405 and MesswertUebergabe, then the rows Q381
            // to Q384 followed by Q333. That run of Q381 to Q384 and Q333 recurs in TchProbe409
            // through TchProbe415 and in TchProbe418.
            cycle.Add("  Q305=" + myDaten.NrInTabelle.PadRight(10, ' ') + " ;NR. IN TABELLE ~");
            cycle.Add("  Q405=" + myDaten.BezugsPunkt405.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;BEZUGSPUNKT ~");
            cycle.Add("  Q303=" + myDaten.MesswertUebergabe.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;MESSWERTUEBERGABE ~");
            cycle.Add("  Q381=" + myDaten.AntastenTsAchse.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;ANTASTEN TS-ACHSE ~");
            cycle.Add("  Q382=" + myDaten.ErstesKoFuerTsAchse.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;1. KO. FUER TS-ACHSE ~");
            cycle.Add("  Q383=" + myDaten.ZweitesKoFuerTsAchse.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;2. KO. FUER TS-ACHSE ~");
            cycle.Add("  Q384=" + myDaten.DrittesKoFuerTsAchse.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;3. KO. FUER TS-ACHSE ~");
            // Last parameter row, without '~'. The footer comes next.
            cycle.Add("  Q333=" + myDaten.BezugsPunkt333.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;BEZUGSPUNKT");


            cycle.AddRange(cycleFooter(xG0, yG0, zG0));
            cycle.Add(" ;OPERATION_END");
            return cycle.ToArray();
        }
        /// <summary>
        /// Public like TchProbe408 and nearly the same block. It lacks the FahrenAufSichereHoehe
        /// row, so the two builders do not produce the same row count even where the Q numbers
        /// match.
        /// </summary>
        public static string[] TchProbe409(DatenTchProbe409 myDaten)
        {
            double xG0 = Math.Round(myDaten.Messpunkte[0].EckpunktAnfahren.X * 1000, 10);
            double yG0 = Math.Round(myDaten.Messpunkte[0].EckpunktAnfahren.Y * 1000, 10);
            double zG0 = Math.Round(myDaten.Messpunkte[0].SicherheitsEbene + myDaten.Messpunkte[0].Werkstueck.Zmax, 10);

            List<string> cycle = new List<string>() { " ;OPERATION_BEGINN TCH PROBE 409 BZPKT MITTE STEG" };
            cycle.AddRange(cycleHeader(xG0, yG0, zG0));

            cycle.Add(" TCH PROBE 409 BZPKT MITTE STEG ~");
            cycle.Add("  Q321=" + myDaten.XMitte1.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;MITTE 1. ACHSE ~");
            cycle.Add("  Q322=" + myDaten.YMitte1.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;MITTE 2. ACHSE ~");
            // Q311 carries Stegbreite here, while TchProbe408 writes Nutenbreite to the same Q
            // number.
            cycle.Add("  Q311=" + myDaten.Stegbreite.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;STEGBREITE ~");
            cycle.Add("  Q272=" + myDaten.MessAchse.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;MESSACHSE ~");
            cycle.Add("  Q261=" + myDaten.MessHoehe.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;MESSHOEHE ~");
            cycle.Add("  Q320=" + myDaten.SicherheitsAbstand.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;SICHERHEITS-ABST. ~");
            cycle.Add("  Q260=" + myDaten.SichereHoehe.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;SICHERE HOEHE ~");
            cycle.Add("  Q305=" + myDaten.NrInTabelle.PadRight(10, ' ') + " ;NR. IN TABELLE ~");
            cycle.Add("  Q405=" + myDaten.BezugsPunkt405.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;BEZUGSPUNKT ~");
            cycle.Add("  Q303=" + myDaten.MesswertUebergabe.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;MESSWERTUEBERGABE ~");
            cycle.Add("  Q381=" + myDaten.AntastenTsAchse.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;ANTASTEN TS-ACHSE ~");
            cycle.Add("  Q382=" + myDaten.ErstesKoFuerTsAchse.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;1. KO. FUER TS-ACHSE ~");
            cycle.Add("  Q383=" + myDaten.ZweitesKoFuerTsAchse.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;2. KO. FUER TS-ACHSE ~");
            cycle.Add("  Q384=" + myDaten.DrittesKoFuerTsAchse.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;3. KO. FUER TS-ACHSE ~");
            cycle.Add("  Q333=" + myDaten.BezugsPunkt333.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;BEZUGSPUNKT");


            cycle.AddRange(cycleFooter(xG0, yG0, zG0));
            cycle.Add(" ;OPERATION_END");
            return cycle.ToArray();
        }
        /// <summary>
        /// Same header, block and footer layout, with two side lengths and two reference-point
        /// rows, Q331 and Q332. These replace the single Q405 row used by TchProbe408 and
        /// TchProbe409.
        /// </summary>
        private static string[] TchProbe410(DatenTchProbe410 myDaten)
        {
            double xG0 = Math.Round(myDaten.Messpunkte[0].EckpunktAnfahren.X * 1000, 10);
            double yG0 = Math.Round(myDaten.Messpunkte[0].EckpunktAnfahren.Y * 1000, 10);
            double zG0 = Math.Round(myDaten.Messpunkte[0].SicherheitsEbene + myDaten.Messpunkte[0].Werkstueck.Zmax, 10);

            List<string> cycle = new List<string>() { " ;OPERATION_BEGINN TCH PROBE 410 BZPKT RECHTECK IN." };
            cycle.AddRange(cycleHeader(xG0, yG0, zG0));

            cycle.Add(" TCH PROBE 410 BZPKT RECHTECK IN. ~");
            cycle.Add("  Q321=" + myDaten.XMitte1.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;MITTE 1. ACHSE ~");
            cycle.Add("  Q322=" + myDaten.YMitte1.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;MITTE 2. ACHSE ~");
            // Side lengths pass through setFormat, so 80.00001 rounds to +80 when four decimals
            // are kept.
            cycle.Add("  Q323=" + myDaten.ErsteSeitenLaenge.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;1. SEITEN-LAENGE ~");
            cycle.Add("  Q324=" + myDaten.ZweiteSeitenLaenge.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;2. SEITEN-LAENGE ~");
            cycle.Add("  Q261=" + myDaten.MessHoehe.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;MESSHOEHE ~");
            cycle.Add("  Q320=" + myDaten.SicherheitsAbstand.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;SICHERHEITS-ABST. ~");
            cycle.Add("  Q260=" + myDaten.SichereHoehe.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;SICHERE HOEHE ~");
            cycle.Add("  Q301=" + myDaten.FahrenAufSichereHoehe.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;FAHREN AUF S. HOEHE ~");
            cycle.Add("  Q305=" + myDaten.NrInTabelle.PadRight(10, ' ') + " ;NR. IN TABELLE ~");
            // Q331 and Q332 carry the same comment text, so only the Q number and the source
            // property tell the two rows apart.
            cycle.Add("  Q331=" + myDaten.BezugsPunkt331.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;BEZUGSPUNKT ~");
            cycle.Add("  Q332=" + myDaten.BezugsPunkt332.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;BEZUGSPUNKT ~");
            cycle.Add("  Q303=" + myDaten.MesswertUebergabe.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;MESSWERTUEBERGABE ~");
            cycle.Add("  Q381=" + myDaten.AntastenTsAchse.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;ANTASTEN TS-ACHSE ~");
            cycle.Add("  Q382=" + myDaten.ErstesKoFuerTsAchse.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;1. KO. FUER TS-ACHSE ~");
            cycle.Add("  Q383=" + myDaten.ZweitesKoFuerTsAchse.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;2. KO. FUER TS-ACHSE ~");
            cycle.Add("  Q384=" + myDaten.DrittesKoFuerTsAchse.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;3. KO. FUER TS-ACHSE ~");
            cycle.Add("  Q333=" + myDaten.BezugsPunkt333.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;BEZUGSPUNKT");


            cycle.AddRange(cycleFooter(xG0, yG0, zG0));
            cycle.Add(" ;OPERATION_END");
            return cycle.ToArray();
        }
        /// <summary>
        /// Emits the same parameter rows, in the same order, as TchProbe410; only the marker texts
        /// and the cycle line differ. Keeping the two in step therefore means editing both.
        /// </summary>
        private static string[] TchProbe411(DatenTchProbe411 myDaten)
        {
            double xG0 = Math.Round(myDaten.Messpunkte[0].EckpunktAnfahren.X * 1000, 10);
            double yG0 = Math.Round(myDaten.Messpunkte[0].EckpunktAnfahren.Y * 1000, 10);
            double zG0 = Math.Round(myDaten.Messpunkte[0].SicherheitsEbene + myDaten.Messpunkte[0].Werkstueck.Zmax, 10);

            List<string> cycle = new List<string>() { " ;OPERATION_BEGINN TCH PROBE 411 BZPKT RECHTECK AUS." };
            cycle.AddRange(cycleHeader(xG0, yG0, zG0));

            // Apart from the begin marker above, this cycle line is the only output that differs
            // from TchProbe410 for equal data.
            cycle.Add(" TCH PROBE 411 BZPKT RECHTECK AUS. ~");
            cycle.Add("  Q321=" + myDaten.XMitte1.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;MITTE 1. ACHSE ~");
            cycle.Add("  Q322=" + myDaten.YMitte1.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;MITTE 2. ACHSE ~");
            cycle.Add("  Q323=" + myDaten.ErsteSeitenLaenge.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;1. SEITEN-LAENGE ~");
            cycle.Add("  Q324=" + myDaten.ZweiteSeitenLaenge.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;2. SEITEN-LAENGE ~");
            cycle.Add("  Q261=" + myDaten.MessHoehe.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;MESSHOEHE ~");
            cycle.Add("  Q320=" + myDaten.SicherheitsAbstand.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;SICHERHEITS-ABST. ~");
            cycle.Add("  Q260=" + myDaten.SichereHoehe.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;SICHERE HOEHE ~");
            cycle.Add("  Q301=" + myDaten.FahrenAufSichereHoehe.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;FAHREN AUF S. HOEHE ~");
            cycle.Add("  Q305=" + myDaten.NrInTabelle.PadRight(10, ' ') + " ;NR. IN TABELLE ~");
            cycle.Add("  Q331=" + myDaten.BezugsPunkt331.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;BEZUGSPUNKT ~");
            cycle.Add("  Q332=" + myDaten.BezugsPunkt332.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;BEZUGSPUNKT ~");
            cycle.Add("  Q303=" + myDaten.MesswertUebergabe.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;MESSWERTUEBERGABE ~");
            cycle.Add("  Q381=" + myDaten.AntastenTsAchse.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;ANTASTEN TS-ACHSE ~");
            cycle.Add("  Q382=" + myDaten.ErstesKoFuerTsAchse.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;1. KO. FUER TS-ACHSE ~");
            cycle.Add("  Q383=" + myDaten.ZweitesKoFuerTsAchse.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;2. KO. FUER TS-ACHSE ~");
            cycle.Add("  Q384=" + myDaten.DrittesKoFuerTsAchse.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;3. KO. FUER TS-ACHSE ~");
            cycle.Add("  Q333=" + myDaten.BezugsPunkt333.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;BEZUGSPUNKT");


            cycle.AddRange(cycleFooter(xG0, yG0, zG0));
            cycle.Add(" ;OPERATION_END");
            return cycle.ToArray();
        }
        /// <summary>
        /// Extends the TchProbe410 layout. SollDurchmesser, StartWinkel and WinkelSchritt follow
        /// the centre, and AnzahlAntastungen and VerfahrArt follow the Q333 row. Its data class
        /// names the TS-axis properties Ko1FuerTsAchse to Ko3FuerTsAchse and spells Bezugspunkt333
        /// with a lower-case p, unlike the other classes.
        /// </summary>
        private static string[] TchProbe412(DatenTchProbe412 myDaten)
        {
            double xG0 = Math.Round(myDaten.Messpunkte[0].EckpunktAnfahren.X * 1000, 10);
            double yG0 = Math.Round(myDaten.Messpunkte[0].EckpunktAnfahren.Y * 1000, 10);
            double zG0 = Math.Round(myDaten.Messpunkte[0].SicherheitsEbene + myDaten.Messpunkte[0].Werkstueck.Zmax, 10);

            List<string> cycle = new List<string>() { " ;OPERATION_BEGINN TCH PROBE 412 BZPKT KREIS INNEN" };
            cycle.AddRange(cycleHeader(xG0, yG0, zG0));

            cycle.Add(" TCH PROBE 412 BZPKT KREIS INNEN ~");
            cycle.Add("  Q321=" + myDaten.XMitte1.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;MITTE 1. ACHSE ~");
            cycle.Add("  Q322=" + myDaten.YMitte1.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;MITTE 2. ACHSE ~");
            // A SollDurchmesser of 50 becomes +50. A StartWinkel of -45 becomes -45 through the
            // negative format section.
            cycle.Add("  Q262=" + myDaten.SollDurchmesser.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;SOLL-DURCHMESSER ~");
            cycle.Add("  Q325=" + myDaten.StartWinkel.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;STARTWINKEL ~");
            cycle.Add("  Q247=" + myDaten.WinkelSchritt.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;WINKELSCHRITT ~");
            cycle.Add("  Q261=" + myDaten.MessHoehe.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;MESSHOEHE ~");
            cycle.Add("  Q320=" + myDaten.SicherheitsAbstand.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;SICHERHEITS-ABST. ~");
            cycle.Add("  Q260=" + myDaten.SichereHoehe.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;SICHERE HOEHE ~");
            cycle.Add("  Q301=" + myDaten.FahrenAufSichereHoehe.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;FAHREN AUF S. HOEHE ~");
            cycle.Add("  Q305=" + myDaten.NrInTabelle.PadRight(10, ' ') + " ;NR. IN TABELLE ~");
            cycle.Add("  Q331=" + myDaten.BezugsPunkt331.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;BEZUGSPUNKT ~");
            cycle.Add("  Q332=" + myDaten.BezugsPunkt332.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;BEZUGSPUNKT ~");
            cycle.Add("  Q303=" + myDaten.MesswertUebergabe.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;MESSWERTUEBERGABE ~");
            cycle.Add("  Q381=" + myDaten.AntastenTsAchse.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;ANTASTEN TS-ACHSE ~");
            cycle.Add("  Q382=" + myDaten.Ko1FuerTsAchse.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;1. KO. FUER TS-ACHSE ~");
            cycle.Add("  Q383=" + myDaten.Ko2FuerTsAchse.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;2. KO. FUER TS-ACHSE ~");
            cycle.Add("  Q384=" + myDaten.Ko3FuerTsAchse.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;3. KO. FUER TS-ACHSE ~");
            cycle.Add("  Q333=" + myDaten.Bezugspunkt333.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;BEZUGSPUNKT ~");
            // AnzahlAntastungen is formatted like a length, so a count of 4 is written +4.
            cycle.Add("  Q423=" + myDaten.AnzahlAntastungen.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;ANZAHL ANTASTUNGEN ~");
            cycle.Add("  Q365=" + myDaten.VerfahrArt.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;VERFAHRART ");


            cycle.AddRange(cycleFooter(xG0, yG0, zG0));
            cycle.Add(" ;OPERATION_END");
            return cycle.ToArray();
        }
        /// <summary>
        /// Same rows and order as TchProbe412; only the marker texts and the cycle line differ.
        /// </summary>
        private static string[] TchProbe413(DatenTchProbe413 myDaten)
        {
            double xG0 = Math.Round(myDaten.Messpunkte[0].EckpunktAnfahren.X * 1000, 10);
            double yG0 = Math.Round(myDaten.Messpunkte[0].EckpunktAnfahren.Y * 1000, 10);
            double zG0 = Math.Round(myDaten.Messpunkte[0].SicherheitsEbene + myDaten.Messpunkte[0].Werkstueck.Zmax, 10);

            List<string> cycle = new List<string>() { " ;OPERATION_BEGINN TCH PROBE 413 BZPKT KREIS AUSSEN" };
            cycle.AddRange(cycleHeader(xG0, yG0, zG0));

            cycle.Add(" TCH PROBE 413 BZPKT KREIS AUSSEN ~");
            cycle.Add("  Q321=" + myDaten.XMitte1.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;MITTE 1. ACHSE ~");
            cycle.Add("  Q322=" + myDaten.YMitte1.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;MITTE 2. ACHSE ~");
            cycle.Add("  Q262=" + myDaten.SollDurchmesser.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;SOLL-DURCHMESSER ~");
            cycle.Add("  Q325=" + myDaten.StartWinkel.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;STARTWINKEL ~");
            cycle.Add("  Q247=" + myDaten.WinkelSchritt.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;WINKELSCHRITT ~");
            cycle.Add("  Q261=" + myDaten.MessHoehe.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;MESSHOEHE ~");
            cycle.Add("  Q320=" + myDaten.SicherheitsAbstand.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;SICHERHEITS-ABST. ~");
            cycle.Add("  Q260=" + myDaten.SichereHoehe.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;SICHERE HOEHE ~");
            cycle.Add("  Q301=" + myDaten.FahrenAufSichereHoehe.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;FAHREN AUF S. HOEHE ~");
            cycle.Add("  Q305=" + myDaten.NrInTabelle.PadRight(10, ' ') + " ;NR. IN TABELLE ~");
            cycle.Add("  Q331=" + myDaten.BezugsPunkt331.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;BEZUGSPUNKT ~");
            cycle.Add("  Q332=" + myDaten.BezugsPunkt332.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;BEZUGSPUNKT ~");
            cycle.Add("  Q303=" + myDaten.MesswertUebergabe.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;MESSWERTUEBERGABE ~");
            cycle.Add("  Q381=" + myDaten.AntastenTsAchse.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;ANTASTEN TS-ACHSE ~");
            cycle.Add("  Q382=" + myDaten.Ko1FuerTsAchse.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;1. KO. FUER TS-ACHSE ~");
            cycle.Add("  Q383=" + myDaten.Ko2FuerTsAchse.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;2. KO. FUER TS-ACHSE ~");
            cycle.Add("  Q384=" + myDaten.Ko3FuerTsAchse.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;3. KO. FUER TS-ACHSE ~");
            cycle.Add("  Q333=" + myDaten.Bezugspunkt333.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;BEZUGSPUNKT ~");
            cycle.Add("  Q423=" + myDaten.AnzahlAntastungen.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;ANZAHL ANTASTUNGEN ~");
            cycle.Add("  Q365=" + myDaten.VerfahrArt.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;VERFAHRART ");


            cycle.AddRange(cycleFooter(xG0, yG0, zG0));
            cycle.Add(" ;OPERATION_END");
            return cycle.ToArray();
        }
        /// <summary>
        /// Same outer layout, but every row uses only setNfi, with no setFormat and no PadRight. A
        /// value of 12.5 is written 12.5 rather than +12.5, and -0.5 stays -0.5 rather than
        /// setFormat's -.5. Decimals are not cut to four places, and the ';' comments follow each
        /// value after one space instead of lining up in a column.
        /// </summary>
        private static string[] TchProbe414(DatenTchProbe414 myDaten)
        {
            double xG0 = Math.Round(myDaten.Messpunkte[0].EckpunktAnfahren.X * 1000, 10);
            double yG0 = Math.Round(myDaten.Messpunkte[0].EckpunktAnfahren.Y * 1000, 10);
            double zG0 = Math.Round(myDaten.Messpunkte[0].SicherheitsEbene + myDaten.Messpunkte[0].Werkstueck.Zmax, 10);

            List<string> cycle = new List<string>() { " ;OPERATION_BEGINN TCH PROBE 414 BZPKT ECKE AUSSEN" };
            cycle.AddRange(cycleHeader(xG0, yG0, zG0));

            cycle.Add(" TCH PROBE 414 BZPKT ECKE AUSSEN ~");
            cycle.Add("  Q263=" + myDaten.XPunkt1.ToString(setNfi()) + " ;1. PUNKT 1. ACHSE ~");
            cycle.Add("  Q264=" + myDaten.YPunkt1.ToString(setNfi()) + " ;1. PUNKT 2. ACHSE ~");
            cycle.Add("  Q326=" + myDaten.AbstandAchse1.ToString(setNfi()) + " ;ABSTAND 1. ACHSE ~");
            // A third point (Q296, Q297) sits between the two distance rows. TchProbe415 has no
            // such point and adds an Ecke row instead.
            cycle.Add("  Q296=" + myDaten.XPunkt3.ToString(setNfi()) + " ;3. PUNKT 1. ACHSE ~");
            cycle.Add("  Q297=" + myDaten.YPunkt3.ToString(setNfi()) + " ;3. PUNKT 2. ACHSE ~");
            cycle.Add("  Q327=" + myDaten.AbstandAchse2.ToString(setNfi()) + " ;ABSTAND 2. ACHSE ~");
            cycle.Add("  Q261=" + myDaten.MessHoehe.ToString(setNfi()) + " ;MESSHOEHE ~");
            cycle.Add("  Q320=" + myDaten.SicherheitsAbstand.ToString(setNfi()) + " ;SICHERHEITS-ABST. ~");
            cycle.Add("  Q260=" + myDaten.SichereHoehe.ToString(setNfi()) + " ;SICHERE HOEHE ~");
            cycle.Add("  Q301=" + myDaten.FahrenAufSichereHoehe.ToString(setNfi()) + " ;FAHREN AUF S. HOEHE ~");
            cycle.Add("  Q304=" + myDaten.GrundDrehung.ToString(setNfi()) + " ;GRUNDDREHUNG ~");
            // NrInTabelle is a string here too. Calling ToString with a format provider on a
            // string returns the same text, and without PadRight no fill spaces are added.
            cycle.Add("  Q305=" + myDaten.NrInTabelle.ToString(setNfi()) + " ;NR. IN TABELLE ~");
            cycle.Add("  Q331=" + myDaten.BezugsPunkt331.ToString(setNfi()) + " ;BEZUGSPUNKT ~");
            cycle.Add("  Q332=" + myDaten.BezugsPunkt332.ToString(setNfi()) + " ;BEZUGSPUNKT ~");
            cycle.Add("  Q303=" + myDaten.MesswertUebergabe.ToString(setNfi()) + " ;MESSWERT-UEBERGABE ~");
            cycle.Add("  Q381=" + myDaten.AntastenTsAchse.ToString(setNfi()) + " ;ANTASTEN TS-ACHSE ~");
            cycle.Add("  Q382=" + myDaten.ErstesKoFuerTsAchse.ToString(setNfi()) + " ;1. KO. FUER TS-ACHSE ~");
            cycle.Add("  Q383=" + myDaten.ZweitesKoFuerTsAchse.ToString(setNfi()) + " ;2. KO. FUER TS-ACHSE ~");
            cycle.Add("  Q384=" + myDaten.DrittesKoFuerTsAchse.ToString(setNfi()) + " ;3. KO. FUER TS-ACHSE ~");
            cycle.Add("  Q333=" + myDaten.BezugsPunkt333.ToString(setNfi()) + " ;BEZUGSPUNKT");


            cycle.AddRange(cycleFooter(xG0, yG0, zG0));
            cycle.Add(" ;OPERATION_END");
            return cycle.ToArray();
        }
        /// <summary>
        /// Returns to the padded, sign-forcing format of the other builders. Compared with
        /// TchProbe414 it drops the third point and adds Q308 for Ecke.
        /// </summary>
        private static string[] TchProbe415(DatenTchProbe415 myDaten)
        {
            double xG0 = Math.Round(myDaten.Messpunkte[0].EckpunktAnfahren.X * 1000, 10);
            double yG0 = Math.Round(myDaten.Messpunkte[0].EckpunktAnfahren.Y * 1000, 10);
            double zG0 = Math.Round(myDaten.Messpunkte[0].SicherheitsEbene + myDaten.Messpunkte[0].Werkstueck.Zmax, 10);

            List<string> cycle = new List<string>() { " ;OPERATION_BEGINN TCH PROBE 415 BZPKT ECKE INNEN" };
            cycle.AddRange(cycleHeader(xG0, yG0, zG0));

            cycle.Add(" TCH PROBE 415 BZPKT ECKE INNEN ~");
            cycle.Add("  Q263=" + myDaten.XPunkt1.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;1. PUNKT 1. ACHSE ~");
            cycle.Add("  Q264=" + myDaten.YPunkt1.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;1. PUNKT 2. ACHSE ~");
            cycle.Add("  Q326=" + myDaten.AbstandAchse1.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;ABSTAND 1. ACHSE ~");
            cycle.Add("  Q327=" + myDaten.AbstandAchse2.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;ABSTAND 2. ACHSE ~");
            // Ecke is formatted like a coordinate, so a corner value of 2 is written +2.
            cycle.Add("  Q308=" + myDaten.Ecke.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;ECKE ~");
            cycle.Add("  Q261=" + myDaten.MessHoehe.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;MESSHOEHE ~");
            cycle.Add("  Q320=" + myDaten.SicherheitsAbstand.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;SICHERHEITS-ABST. ~");
            cycle.Add("  Q260=" + myDaten.SichereHoehe.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;SICHERE HOEHE ~");
            cycle.Add("  Q301=" + myDaten.FahrenAufSichereHoehe.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;FAHREN AUF S. HOEHE ~");
            // GrundDrehung comes just before the table number, the same position it has in
            // TchProbe414.
            cycle.Add("  Q304=" + myDaten.GrundDrehung.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;GRUNDDREHUNG ~");
            cycle.Add("  Q305=" + myDaten.NrInTabelle.PadRight(10, ' ') + " ;NR. IN TABELLE ~");
            cycle.Add("  Q331=" + myDaten.BezugsPunkt331.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;BEZUGSPUNKT ~");
            cycle.Add("  Q332=" + myDaten.BezugsPunkt332.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;BEZUGSPUNKT ~");
            cycle.Add("  Q303=" + myDaten.MesswertUebergabe.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;MESSWERT-UEBERGABE ~");
            cycle.Add("  Q381=" + myDaten.AntastenTsAchse.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;ANTASTEN TS-ACHSE ~");
            cycle.Add("  Q382=" + myDaten.ErstesKoFuerTsAchse.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;1. KO. FUER TS-ACHSE ~");
            cycle.Add("  Q383=" + myDaten.ZweitesKoFuerTsAchse.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;2. KO. FUER TS-ACHSE ~");
            cycle.Add("  Q384=" + myDaten.DrittesKoFuerTsAchse.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;3. KO. FUER TS-ACHSE ~");
            cycle.Add("  Q333=" + myDaten.BezugsPunkt333.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;BEZUGSPUNKT");


            cycle.AddRange(cycleFooter(xG0, yG0, zG0));
            cycle.Add(" ;OPERATION_END");
            return cycle.ToArray();
        }
        /// <summary>
        /// Short block with a single three-axis point and no measuring-height row. The header point
        /// still comes from Messpunkte[0], scaled by 1000, independently of the X, Y and Z written
        /// below.
        /// </summary>
        private static string[] TchProbe417(DatenTchProbe417 myDaten)
        {
            double xG0 = Math.Round(myDaten.Messpunkte[0].EckpunktAnfahren.X * 1000, 10);
            double yG0 = Math.Round(myDaten.Messpunkte[0].EckpunktAnfahren.Y * 1000, 10);
            double zG0 = Math.Round(myDaten.Messpunkte[0].SicherheitsEbene + myDaten.Messpunkte[0].Werkstueck.Zmax, 10);

            List<string> cycle = new List<string>() { " ;OPERATION_BEGINN TCH PROBE 417 BZPKT TS.-ACHSE" };
            cycle.AddRange(cycleHeader(xG0, yG0, zG0));

            cycle.Add(" TCH PROBE 417 BZPKT TS.-ACHSE ~");
            // The point's X, Y and Z feed Q263, Q264 and Q294. Q294 is the third-axis row that
            // TchProbe431 and TchProbe444 also use for their first point.
            cycle.Add("  Q263=" + myDaten.X.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;1. PUNKT 1. ACHSE ~");
            cycle.Add("  Q264=" + myDaten.Y.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;1. PUNKT 2. ACHSE ~");
            cycle.Add("  Q294=" + myDaten.Z.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;1. PUNKT 3. ACHSE ~");
            cycle.Add("  Q320=" + myDaten.SicherheitsAbstand.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;SICHERHEITS-ABST. ~");
            cycle.Add("  Q260=" + myDaten.SichereHoehe.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;SICHERE HOEHE ~");
            cycle.Add("  Q305=" + myDaten.NrInTabelle.PadRight(10, ' ') + " ;NR. IN TABELLE ~");
            cycle.Add("  Q333=" + myDaten.BezugsPunkt333.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;BEZUGSPUNKT ~");
            // MesswertUebergabe is the last row here, so it carries no '~'.
            cycle.Add("  Q303=" + myDaten.MesswertUebergabe.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;MESSWERT-UEBERGABE");


            cycle.AddRange(cycleFooter(xG0, yG0, zG0));
            cycle.Add(" ;OPERATION_END");
            return cycle.ToArray();
        }
        /// <summary>
        /// Like TchProbe401, it takes the header X and Y from XMitte1 and YMitte1 without scaling
        /// and Z from Messpunkte[0]. Four centres follow as Q268 to Q271 and Q316 to Q319. The gap
        /// before ';' varies between two and four spaces after the padding, so the comment column
        /// does not match the other builders.
        /// </summary>
        private static string[] TchProbe418(DatenTchProbe418 myDaten)
        {
            double xG0 = Math.Round(myDaten.XMitte1, 10);
            double yG0 = Math.Round(myDaten.YMitte1, 10);
            double zG0 = Math.Round(myDaten.Messpunkte[0].SicherheitsEbene + myDaten.Messpunkte[0].Werkstueck.Zmax, 10);

            List<string> cycle = new List<string>() { " ;OPERATION_BEGINN TCH PROBE 418 BZPKT 4 BOHRUNGEN" };
            cycle.AddRange(cycleHeader(xG0, yG0, zG0));

            cycle.Add(" TCH PROBE 418 BZPKT 4 BOHRUNGEN ~");
            // XMitte1 = -20 formats to -20, is padded to 10 characters, and is followed by two
            // spaces and the comment.
            cycle.Add("  Q268=" + myDaten.XMitte1.ToString(setFormat(), setNfi()).PadRight(10, ' ') + "  ;1. MITTE 1. ACHSE ~");
            cycle.Add("  Q269=" + myDaten.YMitte1.ToString(setFormat(), setNfi()).PadRight(10, ' ') + "  ;1. MITTE 2. ACHSE ~");
            cycle.Add("  Q270=" + myDaten.XMitte2.ToString(setFormat(), setNfi()).PadRight(10, ' ') + "  ;2. MITTE 1. ACHSE ~");
            cycle.Add("  Q271=" + myDaten.YMitte2.ToString(setFormat(), setNfi()).PadRight(10, ' ') + "  ;2. MITTE 2. ACHSE ~");
            cycle.Add("  Q316=" + myDaten.XMitte3.ToString(setFormat(), setNfi()).PadRight(10, ' ') + "  ;3. MITTE 1. ACHSE ~");
            cycle.Add("  Q317=" + myDaten.YMitte3.ToString(setFormat(), setNfi()).PadRight(10, ' ') + "  ;3. MITTE 2. ACHSE ~");
            cycle.Add("  Q318=" + myDaten.XMitte4.ToString(setFormat(), setNfi()).PadRight(10, ' ') + "  ;4. MITTE 1. ACHSE ~");
            cycle.Add("  Q319=" + myDaten.YMitte4.ToString(setFormat(), setNfi()).PadRight(10, ' ') + "  ;4. MITTE 2. ACHSE ~");
            cycle.Add("  Q261=" + myDaten.MessHoehe.ToString(setFormat(), setNfi()).PadRight(10, ' ') + "   ;MESSHOEHE ~");
            cycle.Add("  Q260=" + myDaten.SichereHoehe.ToString(setFormat(), setNfi()).PadRight(10, ' ') + "  ;SICHERE HOEHE ~");
            cycle.Add("  Q305=" + myDaten.NrInTabelle.PadRight(10, ' ') + "    ;NR. IN TABELLE ~");
            // Q331 and Q332 come from BezugsPunktX and BezugsPunktY, and Q333 comes from
            // BezugsPunktZ_TSAchse. The other data classes use BezugsPunkt331, BezugsPunkt332 and
            // BezugsPunkt333 for these rows.
            cycle.Add("  Q331=" + myDaten.BezugsPunktX.ToString(setFormat(), setNfi()).PadRight(10, ' ') + "    ;BEZUGSPUNKT ~");
            cycle.Add("  Q332=" + myDaten.BezugsPunktY.ToString(setFormat(), setNfi()).PadRight(10, ' ') + "    ;BEZUGSPUNKT ~");
            cycle.Add("  Q303=" + myDaten.MesswertUebergabe.ToString(setFormat(), setNfi()).PadRight(10, ' ') + "    ;MESSWERT-UEBERGABE ~");
            cycle.Add("  Q381=" + myDaten.AntastenTsAchse.ToString(setFormat(), setNfi()).PadRight(10, ' ') + "    ;ANTASTEN TS-ACHSE ~");
            cycle.Add("  Q382=" + myDaten.ErstesKoFuerTsAchse.ToString(setFormat(), setNfi()).PadRight(10, ' ') + "    ;1. KO. FUER TS-ACHSE ~");
            cycle.Add("  Q383=" + myDaten.ZweitesKoFuerTsAchse.ToString(setFormat(), setNfi()).PadRight(10, ' ') + "    ;2. KO. FUER TS-ACHSE ~");
            cycle.Add("  Q384=" + myDaten.DrittesKoFuerTsAchse.ToString(setFormat(), setNfi()).PadRight(10, ' ') + "    ;3. KO. FUER TS-ACHSE ~");
            cycle.Add("  Q333=" + myDaten.BezugsPunktZ_TSAchse.ToString(setFormat(), setNfi()).PadRight(10, ' ') + "    ;BEZUGSPUNKT ");


            cycle.AddRange(cycleFooter(xG0, yG0, zG0));
            cycle.Add(" ;OPERATION_END");
            return cycle.ToArray();
        }
        /// <summary>
        /// Public single-axis block: one point, measuring height and safety rows, then axis,
        /// direction, table number, reference point and hand-over flag. The data class spells
        /// Messhoehe with a lower-case h, unlike MessHoehe elsewhere.
        /// </summary>
        public static string[] TchProbe419(DatenTchProbe419 myDaten)
        {
            double xG0 = Math.Round(myDaten.Messpunkte[0].EckpunktAnfahren.X * 1000, 10);
            double yG0 = Math.Round(myDaten.Messpunkte[0].EckpunktAnfahren.Y * 1000, 10);
            double zG0 = Math.Round(myDaten.Messpunkte[0].SicherheitsEbene + myDaten.Messpunkte[0].Werkstueck.Zmax, 10);

            List<string> cycle = new List<string>() { " ;OPERATION_BEGINN TCH PROBE 419 BZPKT EINZELNE ACHSE" };
            cycle.AddRange(cycleHeader(xG0, yG0, zG0));

            cycle.Add(" TCH PROBE 419 BZPKT EINZELNE ACHSE ~");
            cycle.Add("  Q263=" + myDaten.X.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;1. PUNKT 1. ACHSE ~");
            cycle.Add("  Q264=" + myDaten.Y.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;1. PUNKT 2. ACHSE ~");
            cycle.Add("  Q261=" + myDaten.Messhoehe.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;MESSHOEHE ~");
            cycle.Add("  Q320=" + myDaten.SicherheitsAbstand.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;SICHERHEITS-ABST. ~");
            cycle.Add("  Q260=" + myDaten.SichereHoehe.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;SICHERE HOEHE ~");
            // Here MessAchse and VerfahrRichtung follow the safety rows, whereas TchProbe400
            // places them before MessHoehe. Row order is exactly the order of the Add calls.
            cycle.Add("  Q272=" + myDaten.MessAchse.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;MESSACHSE ~");
            cycle.Add("  Q267=" + myDaten.VerfahrRichtung.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;VERFAHRRICHTUNG ~");
            cycle.Add("  Q305=" + myDaten.NrInTabelle.PadRight(10, ' ') + " ;NR. IN TABELLE ~");
            cycle.Add("  Q333=" + myDaten.BezugsPunkt333.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;BEZUGSPUNKT ~");
            cycle.Add("  Q303=" + myDaten.MesswertUebergabe.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;MESSWERT-UEBERGABE");


            cycle.AddRange(cycleFooter(xG0, yG0, zG0));
            cycle.Add(" ;OPERATION_END");
            return cycle.ToArray();
        }
        /// <summary>
        /// Measuring-only counterpart of TchProbe400. Its first ten rows match that builder in
        /// order and Q numbers, and Messprotokoll then takes the place of the preset and table
        /// rows. Rows are indented by three spaces, as in TchProbe400.
        /// </summary>
        private static string[] TchProbe420(DatenTchProbe420 myDaten)
        {
            double xG0 = Math.Round(myDaten.Messpunkte[0].EckpunktAnfahren.X * 1000, 10);
            double yG0 = Math.Round(myDaten.Messpunkte[0].EckpunktAnfahren.Y * 1000, 10);
            double zG0 = Math.Round(myDaten.Messpunkte[0].SicherheitsEbene + myDaten.Messpunkte[0].Werkstueck.Zmax, 10);

            List<string> cycle = new List<string>() { " ;OPERATION_BEGINN TCH PROBE 420 MESSEN WINKEL" };
            cycle.AddRange(cycleHeader(xG0, yG0, zG0));

            cycle.Add(" TCH PROBE 420 MESSEN WINKEL ~");
            cycle.Add("   Q263=" + myDaten.XPunkt1.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;1. PUNKT 1. ACHSE ~");
            cycle.Add("   Q264=" + myDaten.YPunkt1.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;1. PUNKT 2. ACHSE ~");
            cycle.Add("   Q265=" + myDaten.XPunkt2.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;2. PUNKT 1. ACHSE ~");
            cycle.Add("   Q266=" + myDaten.YPunkt2.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;2. PUNKT 2. ACHSE ~");
            cycle.Add("   Q272=" + myDaten.MessAchse.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;MESSACHSE ~");
            cycle.Add("   Q267=" + myDaten.VerfahrRichtung.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;VERFAHRRICHTUNG ~");
            cycle.Add("   Q261=" + myDaten.MessHoehe.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;MESSHOEHE ~");
            cycle.Add("   Q320=" + myDaten.SicherheitsAbstand.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;SICHERHEITS-ABST. ~");
            cycle.Add("   Q260=" + myDaten.SichereHoehe.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;SICHERE HOEHE ~");
            cycle.Add("   Q301=" + myDaten.FahrenAufSichereHoehe.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;FAHREN AUF S. HOEHE ~");
            // Last parameter row, without '~'. The footer comes next.
            cycle.Add("   Q281=" + myDaten.Messprotokoll.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;MESSPROTOKOLL");


            cycle.AddRange(cycleFooter(xG0, yG0, zG0));
            cycle.Add(" ;OPERATION_END");
            return cycle.ToArray();
        }
        /// <summary>
        /// Bore measurement with tolerance limits. After the usual centre, diameter, angle and
        /// height rows come the upper and lower limits (Q275, Q276), two centre tolerances, the
        /// protocol flag, stop-on-error, tool number, probe count and travel mode.
        /// </summary>
        private static string[] TchProbe421(DatenTchProbe421 myDaten)
        {
            double xG0 = Math.Round(myDaten.Messpunkte[0].EckpunktAnfahren.X * 1000, 10);
            double yG0 = Math.Round(myDaten.Messpunkte[0].EckpunktAnfahren.Y * 1000, 10);
            double zG0 = Math.Round(myDaten.Messpunkte[0].SicherheitsEbene + myDaten.Messpunkte[0].Werkstueck.Zmax, 10);

            List<string> cycle = new List<string>() { " ;OPERATION_BEGINN TCH PROBE 421 MESSEN BOHRUNG" };
            cycle.AddRange(cycleHeader(xG0, yG0, zG0));

            cycle.Add(" TCH PROBE 421 MESSEN BOHRUNG ~");
            cycle.Add("  Q273=" + myDaten.XMitte1.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;MITTE 1. ACHSE ~");
            cycle.Add("  Q274=" + myDaten.YMitte1.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;MITTE 2. ACHSE ~");
            cycle.Add("  Q262=" + myDaten.SollDurchmesser.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;SOLL-DURCHMESSER ~");
            cycle.Add("  Q325=" + myDaten.StartWinkel.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;STARTWINKEL ~");
            cycle.Add("  Q247=" + myDaten.WinkelSchritt.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;WINKELSCHRITT ~");
            cycle.Add("  Q261=" + myDaten.MessHoehe.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;MESSHOEHE ~");
            cycle.Add("  Q320=" + myDaten.SicherheitsAbstand.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;SICHERHEITS-ABST. ~");
            cycle.Add("  Q260=" + myDaten.SichereHoehe.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;SICHERE HOEHE ~");
            cycle.Add("  Q301=" + myDaten.FahrenAufSichereHoehe.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;FAHREN AUF S. HOEHE ~");
            // GroestMass and KleinstMass are written as given. This method does not compare them,
            // so a lower limit larger than the upper one passes through unchanged.
            cycle.Add("  Q275=" + myDaten.GroestMass.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;GROESSTMASS ~");
            cycle.Add("  Q276=" + myDaten.KleinstMass.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;KLEINSTMASS ~");
            cycle.Add("  Q279=" + myDaten.TolleranzErsteMitte.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;TOLERANZ 1. MITTE ~");
            cycle.Add("  Q280=" + myDaten.TolleranzZweiteMitte.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;TOLERANZ 2. MITTE ~");
            cycle.Add("  Q281=" + myDaten.Messprotokoll.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;MESSPROTOKOLL ~");
            cycle.Add("  Q309=" + myDaten.ProgrammStoppBeiFehler.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;PGM-STOP BEI FEHLER ~");
            // Werkzeugnummer is a string like NrInTabelle and skips setFormat. A null value throws
            // at PadRight.
            cycle.Add("  Q330=" + myDaten.Werkzeugnummer.PadRight(10, ' ') + " ;WERKZEUG-NUMMER ~");
            cycle.Add("  Q423=" + myDaten.AnzahlAntastungen.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;ANZAHL MESSPUNKTE ~");
            cycle.Add("  Q365=" + myDaten.VerfahrArt.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;VERFAHRART ");


            cycle.AddRange(cycleFooter(xG0, yG0, zG0));
            cycle.Add(" ;OPERATION_END");
            return cycle.ToArray();
        }
        /// <summary>
        /// Same structure as TchProbe421, with the limit rows numbered Q277 and Q278. Here '~'
        /// follows the comment text directly with no space, including on the cycle line, whereas
        /// TchProbe421 puts a space before it.
        /// </summary>
        private static string[] TchProbe422(DatenTchProbe422 myDaten)
        {
            double xG0 = Math.Round(myDaten.Messpunkte[0].EckpunktAnfahren.X * 1000, 10);
            double yG0 = Math.Round(myDaten.Messpunkte[0].EckpunktAnfahren.Y * 1000, 10);
            double zG0 = Math.Round(myDaten.Messpunkte[0].SicherheitsEbene + myDaten.Messpunkte[0].Werkstueck.Zmax, 10);

            List<string> cycle = new List<string>() { " ;OPERATION_BEGINN TCH PROBE 422 MESSEN KREIS AUSSEN" };
            cycle.AddRange(cycleHeader(xG0, yG0, zG0));

            cycle.Add(" TCH PROBE 422 MESSEN KREIS AUSSEN~");
            cycle.Add("  Q273=" + myDaten.XMitte1.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;MITTE 1. ACHSE~");
            cycle.Add("  Q274=" + myDaten.YMitte1.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;MITTE 2. ACHSE~");
            cycle.Add("  Q262=" + myDaten.SollDurchmesser.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;SOLL-DURCHMESSER~");
            cycle.Add("  Q325=" + myDaten.StartWinkel.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;STARTWINKEL~");
            cycle.Add("  Q247=" + myDaten.WinkelSchritt.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;WINKELSCHRITT~");
            cycle.Add("  Q261=" + myDaten.MessHoehe.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;MESSHOEHE~");
            cycle.Add("  Q320=" + myDaten.SicherheitsAbstand.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;SICHERHEITS-ABST.~");
            cycle.Add("  Q260=" + myDaten.SichereHoehe.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;SICHERE HOEHE~");
            cycle.Add("  Q301=" + myDaten.FahrenAufSichereHoehe.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;FAHREN AUF S. HOEHE~");
            cycle.Add("  Q277=" + myDaten.GroestMass.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;GROESSTMASS~");
            cycle.Add("  Q278=" + myDaten.KleinstMass.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;KLEINSTMASS~");
            cycle.Add("  Q279=" + myDaten.TolleranzErsteMitte.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;TOLERANZ 1. MITTE~");
            cycle.Add("  Q280=" + myDaten.TolleranzZweiteMitte.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;TOLERANZ 2. MITTE~");
            cycle.Add("  Q281=" + myDaten.Messprotokoll.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;MESSPROTOKOLL~");
            cycle.Add("  Q309=" + myDaten.ProgrammStoppBeiFehler.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;PGM-STOP BEI FEHLER~");
            cycle.Add("  Q330=" + myDaten.Werkzeugnummer.PadRight(10, ' ') + " ;WERKZEUG-NUMMER~");
            cycle.Add("  Q423=" + myDaten.AnzahlAntastungen.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;ANZAHL MESSPUNKTE~");
            cycle.Add("  Q365=" + myDaten.VerfahrArt.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;VERFAHRART ");


            cycle.AddRange(cycleFooter(xG0, yG0, zG0));
            cycle.Add(" ;OPERATION_END");
            return cycle.ToArray();
        }
        /// <summary>
        /// Rectangle measurement with two side lengths (Q282, Q283) and per-side limits (Q284 to
        /// Q287). It ends after Werkzeugnummer, with no probe-count or travel-mode row. Like
        /// TchProbe422, it writes '~' without a preceding space.
        /// </summary>
        private static string[] TchProbe423(DatenTchProbe423 myDaten)
        {
            double xG0 = Math.Round(myDaten.Messpunkte[0].EckpunktAnfahren.X * 1000, 10);
            double yG0 = Math.Round(myDaten.Messpunkte[0].EckpunktAnfahren.Y * 1000, 10);
            double zG0 = Math.Round(myDaten.Messpunkte[0].SicherheitsEbene + myDaten.Messpunkte[0].Werkstueck.Zmax, 10);

            List<string> cycle = new List<string>() { " ;OPERATION_BEGINN TCH PROBE 423 MESSEN RECHTECK INN." };
            cycle.AddRange(cycleHeader(xG0, yG0, zG0));

            cycle.Add(" TCH PROBE 423 MESSEN RECHTECK INN.~");
            cycle.Add("  Q273=" + myDaten.XMitte1.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;MITTE 1. ACHSE~");
            cycle.Add("  Q274=" + myDaten.YMitte1.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;MITTE 2. ACHSE~");
            cycle.Add("  Q282=" + myDaten.ErsteSeitenLaenge.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;1. SEITEN-LAENGE~");
            cycle.Add("  Q283=" + myDaten.ZweiteSeitenLaenge.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;2. SEITEN-LAENGE~");
            cycle.Add("  Q261=" + myDaten.MessHoehe.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;MESSHOEHE~");
            cycle.Add("  Q320=" + myDaten.SicherheitsAbstand.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;SICHERHEITS-ABST.~");
            cycle.Add("  Q260=" + myDaten.SichereHoehe.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;SICHERE HOEHE~");
            cycle.Add("  Q301=" + myDaten.FahrenAufSichereHoehe.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;FAHREN AUF S. HOEHE~");
            // Limits for side one come first, upper then lower, followed by the limits for side
            // two.
            cycle.Add("  Q284=" + myDaten.GroestMass1.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;GROESSTMASS 1. SEITE~");
            cycle.Add("  Q285=" + myDaten.KleinstMass1.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;KLEINSTMASS 1. SEITE~");
            cycle.Add("  Q286=" + myDaten.GroestMass2.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;GROESSTMASS 2. SEITE~");
            cycle.Add("  Q287=" + myDaten.KleinstMass2.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;KLEINSTMASS 2. SEITE~");
            cycle.Add("  Q279=" + myDaten.TolleranzErsteMitte.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;TOLERANZ 1. MITTE~");
            cycle.Add("  Q280=" + myDaten.TolleranzZweiteMitte.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;TOLERANZ 2. MITTE~");
            cycle.Add("  Q281=" + myDaten.Messprotokoll.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;MESSPROTOKOLL~");
            cycle.Add("  Q309=" + myDaten.ProgrammStoppBeiFehler.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;PGM-STOP BEI FEHLER~");
            cycle.Add("  Q330=" + myDaten.Werkzeugnummer.PadRight(10, ' ') + " ;WERKZEUG");


            cycle.AddRange(cycleFooter(xG0, yG0, zG0));
            cycle.Add(" ;OPERATION_END");
            return cycle.ToArray();
        }
        /// <summary>
        /// Same rows and order as TchProbe423, but with the spaced ' ~' style of TchProbe421.
        /// </summary>
        private static string[] TchProbe424(DatenTchProbe424 myDaten)
        {
            double xG0 = Math.Round(myDaten.Messpunkte[0].EckpunktAnfahren.X * 1000, 10);
            double yG0 = Math.Round(myDaten.Messpunkte[0].EckpunktAnfahren.Y * 1000, 10);
            double zG0 = Math.Round(myDaten.Messpunkte[0].SicherheitsEbene + myDaten.Messpunkte[0].Werkstueck.Zmax, 10);

            List<string> cycle = new List<string>() { " ;OPERATION_BEGINN TCH PROBE 424 MESSEN RECHTECK AUS." };
            cycle.AddRange(cycleHeader(xG0, yG0, zG0));

            cycle.Add(" TCH PROBE 424 MESSEN RECHTECK AUS. ~");
            cycle.Add("  Q273=" + myDaten.XMitte1.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;MITTE 1. ACHSE ~");
            cycle.Add("  Q274=" + myDaten.YMitte1.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;MITTE 2. ACHSE ~");
            cycle.Add("  Q282=" + myDaten.ErsteSeitenLaenge.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;1. SEITEN-LAENGE ~");
            cycle.Add("  Q283=" + myDaten.ZweiteSeitenLaenge.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;2. SEITEN-LAENGE ~");
            cycle.Add("  Q261=" + myDaten.MessHoehe.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;MESSHOEHE ~");
            cycle.Add("  Q320=" + myDaten.SicherheitsAbstand.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;SICHERHEITS-ABST. ~");
            cycle.Add("  Q260=" + myDaten.SichereHoehe.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;SICHERE HOEHE ~");
            cycle.Add("  Q301=" + myDaten.FahrenAufSichereHoehe.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;FAHREN AUF S. HOEHE ~");
            cycle.Add("  Q284=" + myDaten.GroestMass1.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;GROESSTMASS 1. SEITE ~");
            cycle.Add("  Q285=" + myDaten.KleinstMass1.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;KLEINSTMASS 1. SEITE ~");
            cycle.Add("  Q286=" + myDaten.GroestMass2.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;GROESSTMASS 2. SEITE ~");
            cycle.Add("  Q287=" + myDaten.KleinstMass2.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;KLEINSTMASS 2. SEITE ~");
            cycle.Add("  Q279=" + myDaten.TolleranzErsteMitte.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;TOLERANZ 1. MITTE ~");
            cycle.Add("  Q280=" + myDaten.TolleranzZweiteMitte.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;TOLERANZ 2. MITTE ~");
            cycle.Add("  Q281=" + myDaten.Messprotokoll.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;MESSPROTOKOLL ~");
            cycle.Add("  Q309=" + myDaten.ProgrammStoppBeiFehler.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;PGM-STOP BEI FEHLER ~");
            cycle.Add("  Q330=" + myDaten.Werkzeugnummer.PadRight(10, ' ') + " ;WERKZEUG-NUMMER");


            cycle.AddRange(cycleFooter(xG0, yG0, zG0));
            cycle.Add(" ;OPERATION_END");
            return cycle.ToArray();
        }
        /// <summary>
        /// Inner width measurement built from a start point, a second-measurement offset, axis,
        /// height, nominal length and limits. SicherheitsAbstand and FahrenAufSichereHoehe come
        /// last, after the tool number, whereas TchProbe421 to TchProbe424 place them before the
        /// limits.
        /// </summary>
        private static string[] TchProbe425(DatenTchProbe425 myDaten)
        {
            double xG0 = Math.Round(myDaten.Messpunkte[0].EckpunktAnfahren.X * 1000, 10);
            double yG0 = Math.Round(myDaten.Messpunkte[0].EckpunktAnfahren.Y * 1000, 10);
            double zG0 = Math.Round(myDaten.Messpunkte[0].SicherheitsEbene + myDaten.Messpunkte[0].Werkstueck.Zmax, 10);

            List<string> cycle = new List<string>() { " ;OPERATION_BEGINN TCH PROBE 425 MESSEN BREITE INNEN" };
            cycle.AddRange(cycleHeader(xG0, yG0, zG0));

            cycle.Add(" TCH PROBE 425 MESSEN BREITE INNEN~");
            // Start-point values go through setFormat like coordinates, so -15.25 prints as -15.25
            // and 15.25 as +15.25.
            cycle.Add("  Q328=" + myDaten.StartPunkteErsteAchse.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;STARTPUNKT 1. ACHSE~");
            cycle.Add("  Q329=" + myDaten.StartPunktZweiteAchse.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;STARTPUNKT 2. ACHSE~");
            cycle.Add("  Q310=" + myDaten.VersatzZweiteMessung.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;VERSATZ 2. MESSUNG~");
            cycle.Add("  Q272=" + myDaten.MessAchse.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;MESSACHSE~");
            cycle.Add("  Q261=" + myDaten.MessHoehe.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;MESSHOEHE~");
            cycle.Add("  Q260=" + myDaten.SichereHoehe.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;SICHERE HOEHE~");
            cycle.Add("  Q311=" + myDaten.SollLaenge.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;SOLL-LAENGE~");
            cycle.Add("  Q288=" + myDaten.GroestMass.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;GROESSTMASS~");
            cycle.Add("  Q289=" + myDaten.KleinstMass.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;KLEINSTMASS~");
            cycle.Add("  Q281=" + myDaten.Messprotokoll.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;MESSPROTOKOLL~");
            cycle.Add("  Q309=" + myDaten.ProgrammStoppBeiFehler.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;PGM-STOP BEI FEHLER~");
            // From this row on, the '~' is preceded by a space, unlike the rows above it. The tool
            // number is padded like the numeric rows.
            cycle.Add("  Q330=" + myDaten.Werkzeugnummer.PadRight(10, ' ') + " ;WERKZEUG-NUMMER ~");
            cycle.Add("  Q320=" + myDaten.SicherheitsAbstand.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;SICHERHEITS-ABST. ~");
            cycle.Add("  Q301=" + myDaten.FahrenAufSichereHoehe.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;FAHREN AUF S. HOEHE");


            cycle.AddRange(cycleFooter(xG0, yG0, zG0));
            cycle.Add(" ;OPERATION_END");
            return cycle.ToArray();
        }
        /// <summary>
        /// Outer width measurement from two points instead of a start point and an offset. It ends
        /// with the tool-number row and has no FahrenAufSichereHoehe row.
        /// </summary>
        private static string[] TchProbe426(DatenTchProbe426 myDaten)
        {
            double xG0 = Math.Round(myDaten.Messpunkte[0].EckpunktAnfahren.X * 1000, 10);
            double yG0 = Math.Round(myDaten.Messpunkte[0].EckpunktAnfahren.Y * 1000, 10);
            double zG0 = Math.Round(myDaten.Messpunkte[0].SicherheitsEbene + myDaten.Messpunkte[0].Werkstueck.Zmax, 10);

            List<string> cycle = new List<string>() { " ;OPERATION_BEGINN TCH PROBE 426 MESSEN BREITE AUSSEN" };
            cycle.AddRange(cycleHeader(xG0, yG0, zG0));

            cycle.Add(" TCH PROBE 426 MESSEN BREITE AUSSEN ~");
            // The first-point and second-point properties map to Q263 to Q266, the same Q numbers
            // that TchProbe400 fills from XPunkt1 through YPunkt2.
            cycle.Add("  Q263=" + myDaten.ErsterPunktErsteAchse.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;1. PUNKT 1. ACHSE ~");
            cycle.Add("  Q264=" + myDaten.ErsterPunktZweiteAchse.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;1. PUNKT 2. ACHSE ~");
            cycle.Add("  Q265=" + myDaten.ZweiterPunktErsteAchse.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;2. PUNKT 1. ACHSE ~");
            cycle.Add("  Q266=" + myDaten.ZweiterPunktZweiteAchse.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;2. PUNKT 2. ACHSE ~");
            cycle.Add("  Q272=" + myDaten.MessAchse.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;MESSACHSE ~");
            cycle.Add("  Q261=" + myDaten.MessHoehe.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;MESSHOEHE ~");
            cycle.Add("  Q320=" + myDaten.SicherheitsAbstand.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;SICHERHEITS-ABST. ~");
            cycle.Add("  Q260=" + myDaten.SichereHoehe.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;SICHERE HOEHE ~");
            cycle.Add("  Q311=" + myDaten.SollLaenge.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;SOLL-LAENGE ~");
            cycle.Add("  Q288=" + myDaten.GroestMass.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;GROESSTMASS ~");
            cycle.Add("  Q289=" + myDaten.KleinstMass.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;KLEINSTMASS ~");
            cycle.Add("  Q281=" + myDaten.Messprotokoll.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;MESSPROTOKOLL ~");
            cycle.Add("  Q309=" + myDaten.ProgrammStoppBeiFehler.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;PGM-STOP BEI FEHLER ~");
            cycle.Add("  Q330=" + myDaten.Werkzeugnummer.PadRight(10, ' ') + " ;WERKZEUG-NUMMER");


            cycle.AddRange(cycleFooter(xG0, yG0, zG0));
            cycle.Add(" ;OPERATION_END");
            return cycle.ToArray();
        }
        /// <summary>
        /// Single-coordinate measurement: one point, height, safety distance, axis and direction,
        /// followed by protocol, limits, stop-on-error and tool number.
        /// </summary>
        private static string[] TchProbe427(DatenTchProbe427 myDaten)
        {
            double xG0 = Math.Round(myDaten.Messpunkte[0].EckpunktAnfahren.X * 1000, 10);
            double yG0 = Math.Round(myDaten.Messpunkte[0].EckpunktAnfahren.Y * 1000, 10);
            double zG0 = Math.Round(myDaten.Messpunkte[0].SicherheitsEbene + myDaten.Messpunkte[0].Werkstueck.Zmax, 10);

            List<string> cycle = new List<string>() { " ;OPERATION_BEGINN TCH PROBE 427 MESSEN KOORDINATE" };
            cycle.AddRange(cycleHeader(xG0, yG0, zG0));

            cycle.Add(" TCH PROBE 427 MESSEN KOORDINATE ~");
            cycle.Add("  Q263=" + myDaten.ErsterPunktErsteAchse.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;1. PUNKT 1. ACHSE ~");
            cycle.Add("  Q264=" + myDaten.ErsterPunktZweiteAchse.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;1. PUNKT 2. ACHSE ~");
            cycle.Add("  Q261=" + myDaten.MessHoehe.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;MESSHOEHE ~");
            cycle.Add("  Q320=" + myDaten.SicherheitsAbstand.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;SICHERHEITS-ABST. ~");
            cycle.Add("  Q272=" + myDaten.MessAchse.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;MESSACHSE ~");
            cycle.Add("  Q267=" + myDaten.VerfahrRichtung.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;VERFAHRRICHTUNG ~");
            cycle.Add("  Q260=" + myDaten.SichereHoehe.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;SICHERE HOEHE ~");
            cycle.Add("  Q281=" + myDaten.Messprotokoll.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;MESSPROTOKOLL ~");
            cycle.Add("  Q288=" + myDaten.GroestMass.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;GROESSTMASS ~");
            cycle.Add("  Q289=" + myDaten.KleinstMass.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;KLEINSTMASS ~");
            cycle.Add("  Q309=" + myDaten.ProgrammStoppBeiFehler.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;PGM-STOP BEI FEHLER ~");
            // The tool-number row closes the block without '~'.
            cycle.Add("  Q330=" + myDaten.Werkzeugnummer.PadRight(10, ' ') + " ;WERKZEUG-NUMMER");


            cycle.AddRange(cycleFooter(xG0, yG0, zG0));
            cycle.Add(" ;OPERATION_END");
            return cycle.ToArray();
        }
        /// <summary>
        /// Plane measurement from three three-axis points. Each point's coordinates are written in
        /// sequence: Q294, Q295 and Q298 carry the third-axis values, and Q296 and Q297 carry the
        /// first two values of point three.
        /// </summary>
        private static string[] TchProbe431(DatenTchProbe431 myDaten)
        {
            double xG0 = Math.Round(myDaten.Messpunkte[0].EckpunktAnfahren.X * 1000, 10);
            double yG0 = Math.Round(myDaten.Messpunkte[0].EckpunktAnfahren.Y * 1000, 10);
            double zG0 = Math.Round(myDaten.Messpunkte[0].SicherheitsEbene + myDaten.Messpunkte[0].Werkstueck.Zmax, 10);

            List<string> cycle = new List<string>() { " ;OPERATION_BEGINN TCH PROBE 431 MESSEN EBENE" };
            cycle.AddRange(cycleHeader(xG0, yG0, zG0));

            // The cycle line and the rows below put '~' directly after the text, with no space.
            cycle.Add(" TCH PROBE 431 MESSEN EBENE~");
            cycle.Add("  Q263=" + myDaten.ErsterPunktErsteAchse.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;1. PUNKT 1. ACHSE~");
            cycle.Add("  Q264=" + myDaten.ErsterPunktZweiteAchse.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;1. PUNKT 2. ACHSE~");
            cycle.Add("  Q294=" + myDaten.ErsterPunktDritteAchse.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;1. PUNKT 3. ACHSE~");
            cycle.Add("  Q265=" + myDaten.ZweiterPunktErsteAchse.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;2. PUNKT 1. ACHSE~");
            cycle.Add("  Q266=" + myDaten.ZweiterPunktZweiteAchse.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;2. PUNKT 2. ACHSE~");
            cycle.Add("  Q295=" + myDaten.ZweiterPunktDritteAchse.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;2. PUNKT 3. ACHSE~");
            cycle.Add("  Q296=" + myDaten.DritterPunktErsteAchse.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;3. PUNKT 1. ACHSE~");
            cycle.Add("  Q297=" + myDaten.DritterPunktZweiteAchse.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;3. PUNKT 2. ACHSE~");
            cycle.Add("  Q298=" + myDaten.DritterPunktDritteAchse.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;3. PUNKT 3. ACHSE~");
            cycle.Add("  Q320=" + myDaten.SicherheitsAbstand.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;SICHERHEITS-ABST.~");
            cycle.Add("  Q260=" + myDaten.SichereHoehe.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;SICHERE HOEHE~");
            cycle.Add("  Q281=" + myDaten.Messprotokoll.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;MESSPROTOKOLL");


            cycle.AddRange(cycleFooter(xG0, yG0, zG0));
            cycle.Add(" ;OPERATION_END");
            return cycle.ToArray();
        }
        /// <summary>
        /// 3D probing block: one point, its surface normal as three components, safety rows, a text
        /// tolerance parameter QS400 and a stop-on-error row. It builds the list with separate Add
        /// calls instead of an initialiser, but emits lines in the same order of begin marker,
        /// header, block, footer and end marker.
        /// </summary>
        private static string[] TchProbe444(DatenTchProbe444 myDaten)
        {
            double xG0 = Math.Round(myDaten.Messpunkte[0].EckpunktAnfahren.X * 1000, 10);
            double yG0 = Math.Round(myDaten.Messpunkte[0].EckpunktAnfahren.Y * 1000, 10);
            double zG0 = Math.Round(myDaten.Messpunkte[0].SicherheitsEbene + myDaten.Messpunkte[0].Werkstueck.Zmax, 10);

            List<string> cycle = new List<string>();
            cycle.Add(" ;OPERATION_BEGINN TCH PROBE 444 ANTASTEN 3D");
            cycle.AddRange(cycleHeader(xG0, yG0, zG0));

            cycle.Add(" TCH PROBE 444 ANTASTEN 3D ~");
            cycle.Add("  Q263=" + myDaten.XersteAchse.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;1. PUNKT 1. ACHSE ~");
            cycle.Add("  Q264=" + myDaten.YersteAchse.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;1. PUNKT 2. ACHSE ~");
            cycle.Add("  Q294=" + myDaten.ZersteAchse.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;1. PUNKT 3. ACHSE ~");
            // Normal components go through setFormat, so 0.7071 prints as +0.7071 and -0.7071
            // prints as -.7071, because the negative section has no required integer digit.
            cycle.Add("  Q581=" + myDaten.NormaleHauptAchse.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;NORMALE HAUPTACHSE ~");
            cycle.Add("  Q582=" + myDaten.NormaleNebenAchse.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;NORMALE NEBENACHSE ~");
            cycle.Add("  Q583=" + myDaten.NormaleWkzgAchse.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;NORMALE WKZ-ACHSE ~");
            cycle.Add("  Q320=" + myDaten.SicherheitsAbstand.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;SICHERHEITSABSTAND? ~");
            cycle.Add("  Q260=" + myDaten.SichereHoehe.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;SICHERE HÖHE? ~");
            // QS400 packs both limits into one quoted string: ToleranzMax, a space, then
            // ToleranzMin. Only the minimum is padded, so the fill spaces land inside the quotes.
            // With a maximum of 0.1 and a minimum of -0.1, the quoted text is +0.1 -.1 followed by
            // seven spaces, and ;TOLERANZ follows the closing quote directly.
            cycle.Add("  QS400=\"" + myDaten.ToleranzMax.ToString(setFormat(), setNfi()) + " " + myDaten.ToleranzMin.ToString(setFormat(), setNfi()).PadRight(10, ' ') + "\";TOLERANZ ~");
            // The error-reaction value also goes through setFormat, so a flag of 1 is written +1.
            cycle.Add("  Q309=" + myDaten.ProgrammStoppBeiFehler.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " ;FEHLERREAKTION");


            cycle.AddRange(cycleFooter(xG0, yG0, zG0));
            cycle.Add(" ;OPERATION_END");
            return cycle.ToArray();
        }
        /// <summary>
        /// Builds the calibration block in a single collection initialiser. It does not read
        /// Messpunkte and emits no header or footer, so it works for data with no measuring points.
        /// After each padded value the concatenation adds one space of its own before the ';'
        /// comment.
        /// </summary>
        private static string[] TchProbe460Kalibrieren(DatenTchProbe460 myDaten)
        {
            return new List<string>() 
            { 
               " ;OPERATION_BEGINN TCH PROBE 460 TS KALIBRIEREN AN KUGEL", 
               " TCH PROBE 460 TS KALIBRIEREN AN KUGEL ~", 
               "  Q407=" + myDaten.KugelRadius.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " " + ";KUGELRADIUS ~", 
               "  Q320=" + myDaten.SicherheitsAbstand.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " " +";SICHERHEITS-ABST. ~", 
               "  Q301=" + myDaten.FahrenAufSichereHoehe.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " " +";FAHREN AUF S. HOEHE ~", 
               "  Q423=" + myDaten.AnzahlAbtastungen.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " " +";ANZAHL ANTASTUNGEN ~", 
               "  Q380=" + myDaten.BezugsWinkel.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " " +";BEZUGSWINKEL ~", 
               "  Q433=" + myDaten.LaengeKalibrieren.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " " +";LAENGE KALIBRIEREN ~", 
               "  Q434=" + myDaten.BezugsPunkt.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " " +";BEZUGSPUNKT ~",
               "  Q455=" + myDaten.AnzahlPunkte3DKal.ToString(setFormat(), setNfi()).PadRight(10, ' ') + " " +";ANZAHL PUNKTE 3DKAL  ~",
               " ;OPERATION_END" }.ToArray();
        }
        /// <summary>
        /// Fetches the header template lines and fills in three placeholders. Each line is copied,
        /// and every occurrence of #XOR, #YOR or #ZOR in it is replaced with the setFormat text of
        /// xG0, yG0 or zG0. Lines without placeholders pass through unchanged. With xG0 = 12.5, a
        /// template line containing X#XOR becomes X+12.5.
        /// </summary>
        private static IEnumerable<string> cycleHeader(double xG0, double yG0, double zG0)
        {
            // getText returns a string array. The loop reads it and builds a new list, so the
            // returned array itself is left untouched.
            string[] zyklenHeader = VorlagenTexte.VorlagenListe.Liste.getText(Modell.PPS.Heidenhain, Modell.VorlagenArt.ZyklenHeader);
            List<string> headerString = new List<string>();
            // If the template array is empty, the header contributes no lines, and the cycle line
            // follows the begin marker directly.
            foreach (string dez in zyklenHeader)
            {
                string nextString = dez;
                // The Contains check only skips the Replace call. Replace returns the string
                // unchanged when the placeholder is absent, so the result would be the same
                // without the check.
                if (nextString.Contains("#XOR"))
                    nextString = nextString.Replace("#XOR", xG0.ToString(setFormat(), setNfi()));
                if (nextString.Contains("#YOR"))
                    nextString = nextString.Replace("#YOR", yG0.ToString(setFormat(), setNfi()));
                if (nextString.Contains("#ZOR"))
                    nextString = nextString.Replace("#ZOR", zG0.ToString(setFormat(), setNfi()));
                headerString.Add(nextString);
            }
            // A List returned as IEnumerable; the builders pass it straight to AddRange.
            return headerString;
        }
        /// <summary>
        /// Identical to cycleHeader except that it requests the footer template kind; the local
        /// variable names still say header. Placeholder handling, including replacement of every
        /// occurrence, is the same, so a change to the substitution in one method needs the same
        /// change in the other.
        /// </summary>
        private static IEnumerable<string> cycleFooter(double xG0, double yG0, double zG0)
        {
            string[] zyklenHeader = VorlagenTexte.VorlagenListe.Liste.getText(Modell.PPS.Heidenhain, Modell.VorlagenArt.ZyklenFooter);
            List<string> headerString = new List<string>();
            foreach (string dez in zyklenHeader)
            {
                string nextString = dez;
                if (nextString.Contains("#XOR"))
                    nextString = nextString.Replace("#XOR", xG0.ToString(setFormat(), setNfi()));
                if (nextString.Contains("#YOR"))
                    nextString = nextString.Replace("#YOR", yG0.ToString(setFormat(), setNfi()));
                if (nextString.Contains("#ZOR"))
                    nextString = nextString.Replace("#ZOR", zG0.ToString(setFormat(), setNfi()));
                headerString.Add(nextString);
            }
            return headerString;
        }
        /// <summary>
        /// Returns a new NumberFormatInfo on each call. The parameterless constructor gives
        /// culture-independent settings, and the decimal separator is set to '.' explicitly. Output
        /// therefore does not change with the machine's regional settings, where a German culture
        /// would otherwise write 12,5.
        /// </summary>
        private static NumberFormatInfo setNfi()
        {
            return new NumberFormatInfo() { NumberDecimalSeparator = "." };
        }
        /// <summary>
        /// Two-section custom format: positive numbers and zero use +0.####, negative numbers use
        /// -#.####. Up to four decimals are kept and trailing zeros are dropped. For example,
        /// 12.34567 gives +12.3457, 0 gives +0, -12.3 gives -12.3, and -0.5 gives -.5 because the
        /// negative section has no required integer digit.
        /// </summary>
        private static string setFormat()
        {
            return "+0.####;-#.####";
        }
    }
}
