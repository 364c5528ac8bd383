/*
 * Turns probe-measurement data objects into Siemens Sinumerik NC text, returning one NC block per
 * string. erzeugeZyklenDaten first copies the probe settings from Config into static fields and
 * then picks a generator by the data object's type and, for CYCLE977, by the last digit of S_MVAR.
 * Every single-feature generator writes blocks in the same order: a heading comment, the header
 * template, a G1 descent, optional error checks, and the cycle call. After the call come protocol
 * WRITE lines or an offset selection, the footer template and an end comment. The cycle call takes
 * one of two syntaxes, chosen by cycleUpVersion2_7. The number format, the config-derived fields
 * and the protocol counter are static state shared by all calls.
 */
using ZENLELIN.BaseGeo;
using ZENLELIN.Utility.Datenmodell_VISI;
using System;
using System.Collections.Generic;
using System.Windows;

namespace LandeVan
{
    /// <summary>
    /// Hier wird die Siemens Syntax von Zyklen erstellt.
    /// Momentan sind die Zyklenstände für SW 2.6 und SW 2.7, was nicht einfach kompatibel ist.
    /// </summary>
    public static class SinumerikZyklen
    {

        #region public

        /// <summary>
        /// Refreshed from Config on every erzeugeZyklenDaten call. When false, generators write an
        /// assignment block (_MVAR=… _KNUM=…) followed by a bare CYCLEnnn call. When true, they
        /// write one positional CYCLEnnn(…) call with empty slots between commas. The two-bore
        /// generators check the Config flag directly instead.
        /// </summary>
        private static bool cycleUpVersion2_7;
        /// <summary>
        /// Standardzyklen erhalten diese Z-Position, da ansonsten der NP falsch ist
        /// </summary>
        public static double? CurrentZPosition { get; set; }

        /// <summary>
        /// Erstellt Sinumerik Zyklen in Abhängigkeit von der datenTechProbe
        /// Großteils wird nur Zyklenparameter gesetzt, der Zyklus setzt in NV dann die entsprechende Korrektur
        /// Alle Abfragen sind deswegen als if-Abfragen enthalten
        /// </summary>
        /// <param name="datenTechProbe"></param>
        public static string[] erzeugeZyklenDaten(IDatenTchProbe datenTechProbe)
        {
            // Every double written into a block goes through ToString(nbfi) or string.Format(nbfi,
            // …), so this keeps a point as the decimal separator whatever the machine culture is,
            // e.g. 12.5 rather than 12,5.
            SinumerikZyklen.nbfi.NumberDecimalSeparator = ".";
            // These copies must be made before dispatching, because all generators read the static
            // fields and not Config. A changed setting therefore only takes effect at the next
            // call of this method.
            SinumerikZyklen.NumberSamePos_NMSP = Config.globalConfigProbeSinumerik.NMSP_AnzahlMessungen_InPlace;
            SinumerikZyklen.EVNUM_Speichernr = Config.globalConfigProbeSinumerik.EVNUM_NrErfahrungswertSpeicher;
            SinumerikZyklen.K_Wichtung = Config.globalConfigProbeSinumerik.K_Wichtungsfaktor_default;
            SinumerikZyklen.Correction_KNUM = Config.globalConfigProbeSinumerik.KNUM_Korrekturnummer;
            SinumerikZyklen.cycleUpVersion2_7 = Config.globalConfigProbeSinumerik.ZyklenStandAbVersion2_7;
            SinumerikZyklen.errorHandlingOn = Config.globalConfigProbeSinumerik.errorHandlingOn;
            // ProtokollName and MHome are also initialised from the same config when the type
            // loads; this refresh picks up changes made after that.
            SinumerikZyklen.ProtokollName = Config.globalConfigProbeSinumerik.ProtokollName;
            SinumerikZyklen.MHome = Config.globalConfigProbeSinumerik.Mhome;
            // The 978 surface type is tested first and returns at once; only objects that are not
            // that type reach the 977 branch and the chain below.
            if (datenTechProbe is DatenImpl.DatenTchSinu978_pointSurface)
            {
                return probeX_Y_Z_onSurface978(datenTechProbe as DatenImpl.DatenTchSinu978_pointSurface);
            }
            else if (datenTechProbe is DatenImpl.DatenTchSinu977)
            {
                DatenImpl.DatenTchSinu977 datenTchSinu977 = datenTechProbe as DatenImpl.DatenTchSinu977;
                // The last decimal digit of S_MVAR selects the geometry: 1 or 2 circular, 3 or 4
                // groove/web, 5 or 6 rectangle. For example S_MVAR 102 gives 102 % 10 = 2 and the
                // circular generator. Any other digit returns nothing here and falls through to
                // the type checks below.
                if ((datenTchSinu977.S_MVAR % 10) == 1)
                {//Kreistasche/-bossen
                    // Digits 1 and 2 require the object to be a DatenTchSinu977_Circular, because
                    // the circular generator reads its centre coordinates X_Mitte_mm, Y_Mitte_mm
                    // and Z_Mitte_mm.
                    return circBoreAndBoss_InXY977(datenTchSinu977 as DatenImpl.DatenTchSinu977_Circular);
                }
                else if ((datenTchSinu977.S_MVAR % 10) == 2)
                {//Kreistasche/-bossen
                    return circBoreAndBoss_InXY977(datenTchSinu977 as DatenImpl.DatenTchSinu977_Circular);
                }
                else if ((datenTchSinu977.S_MVAR % 10) == 3)
                {//nut/steg
                    return grooveAndWeb_InXY977(datenTchSinu977);
                }
                else if ((datenTchSinu977.S_MVAR % 10) == 4)
                {//nut/steg
                    return grooveAndWeb_InXY977(datenTchSinu977);
                }
                else if ((datenTchSinu977.S_MVAR % 10) == 5)
                {//Vierkant innen/Stemmeisen
                    return rectangleBoreAndBoss_InXY977(datenTchSinu977);
                }
                else if ((datenTchSinu977.S_MVAR % 10) == 6)
                {//Vierkant innen/Stemmeisen
                    return rectangleBoreAndBoss_InXY977(datenTchSinu977);
                }
            }
            // This chain is reached for every type not matched above, and also for a 977 object
            // whose S_MVAR digit is not 1 to 6.
            if (datenTechProbe is DatenImpl.DatenTchSinu998_Angle2Points)
            {//Winkel zwischen 2 Punkten z.B. Technologietabelle für RA, Orientierung des Tischs(Drehachse)
                return createAngleMeasurement_998(datenTechProbe as DatenImpl.DatenTchSinu998_Angle2Points);
            }
            else if (datenTechProbe is DatenImpl.DatenTchSinu977_From2CircularBoreNV)
            {
                return circularFrom2Bore977NV(datenTechProbe as DatenImpl.DatenTchSinu977_From2CircularBoreNV);
            }
            else if (datenTechProbe is DatenImpl.DatenTchSinu979)
            {
                return circSegmentBoreAndBoss_InXY979(datenTechProbe as DatenImpl.DatenTchSinu979);
            }
            // Any other data type yields an empty array, so the caller gets no NC blocks at all.
            return new string[] { };
        }

        /// <summary>
        /// Zyklus nur für einen numerischen Nullpunkt (EVNUM)
        /// </summary>
        internal static string[] CycleNV(int nvNummer)
        {
            // Writes only the work-offset selection block; for example nvNummer 2 gives the single
            // block "N G55".
            List<string> liste = new List<string>();
            liste.AddRange(callGCorrection(nvNummer));
            return liste.ToArray();
        }
        #endregion

        #region private

        /// <summary>
        /// Assignment prefixes for the old syntax. Each starts with a space so the prefixes can be
        /// appended one after another to a single block, e.g. "N _MVAR=101 _MA=3 _SETVAL=0
        /// _KNUM=0".
        /// </summary>
        private static string CorrectionPrefix_KNUM = " _KNUM=";
        private static string DLNUM_Prefix = " _DLNUM=";
        private static string ID_Prefix = " _ID=";
        private static string INCA_Prefix = " _INCA=";
        private static string MA_Prefix = " _MA=";
        /// <summary>
        /// Maps measuring-axis numbers 1 to 3 to the axis letter used in heading comments. Looking
        /// up any other key throws KeyNotFoundException, so S_MA must hold 1, 2 or 3 where it is
        /// used as a key.
        /// </summary>
        private static Dictionary<int, string> MA_Achsen = new Dictionary<int, string>() { { 1, "X" }, { 2, "Y" }, { 3, "Z" } };
        private static string MVAR_Prefix = " _MVAR=";
        private static string RA_Prefix = " _RA=";
        private static string SETVAL_Prefix = " _SETVAL=";
        private static string SETV0_Prefix = " _SETV[0]=";
        private static string SETV1_Prefix = " _SETV[1]=";
        private static string STA1_Prefix = " _STA1=";
        private static string ToolNumPrefix_TNUM = " _TNUM=";

        //--------------------------------------------------------------
        private static string CALNUMPrefix = " _CALNUM=";
        private static string CircleFeedRatePrefix = " _RF=";
        private static string EVNUM_Prefix = " _EVNUM=";
        private static string K_Prefix = " _K=";
        private static string LowerTolPrefix_TLL = " _TLL=";
        private static string MaxDiffPrefix_TDIF = " _TDIF=";
        private static string MaxSafePrefix_TSA = " _TSA=";
        private static string MeanTolPrefix_TMV = " _TMV=";
        private static string MinCompPrefix_TZL = " _TZL=";
        private static string FA_Prefix = " _FA=";
        private static string ProbeNumPrefix_PRNUM = " _PRNUM=";
        private static string SamplesPrefix_NMSP = " _NMSP=";
        private static string SlowRatePrefix_VMS = " _VMS=";
        private static string UpperTolPrefix_TUL = " _TUL=";
        private static string FeedRatePrefix = " F";
        /// <summary>
        /// Each block starts with a bare "N" without a number.
        /// </summary>
        private static string NPrefix = "N";

        /// <summary>
        /// Shared by every formatting call in the class; its decimal separator is set at each entry
        /// to erzeugeZyklenDaten.
        /// </summary>
        private static System.Globalization.NumberFormatInfo nbfi = new System.Globalization.NumberFormatInfo();
        /// <summary>
        /// Index written in brackets into each protocol WRITE line. It is static, so it starts at 0
        /// and keeps counting across all calls for the life of the process. Only non-NPV
        /// measurements increment it, after their protocol lines are written.
        /// </summary>
        private static int messProtokollCounter = 0;
        /// <summary>
        /// Decimal places used when rounding the transformed start points and the coordinates in
        /// the rapid and approach blocks.
        /// </summary>
        private static int decimals = 3;
        /// <summary>
        /// Passed as the first argument of every protocol WRITE call.
        /// </summary>
        private static string errorPrefix = "_ERRORP";
        /// <summary>
        /// Default values until erzeugeZyklenDaten overwrites them from Config. In the old syntax,
        /// EVNUM 0 and K 1 mean the _EVNUM and _K assignments are left out.
        /// </summary>
        private static int EVNUM_Speichernr = 0;
        private static double K_Wichtung = 1;
        private static int Correction_KNUM = 1;//KNUM für NP des Zyklus
        private static int NumberSamePos_NMSP = 1;
        private static bool errorHandlingOn = false;
        private static string ProtokollName = Config.globalConfigProbeSinumerik.ProtokollName;
        private static string MHome = Config.globalConfigProbeSinumerik.Mhome;//MHome sollte "" sein wenn die Zyklen im externen KANAL aufgerufen werden aber nur im internen geht

        /// <summary>
        /// Feed for the single G1 descent of the one-feature generators; the two-bore generators
        /// pass 500 instead.
        /// </summary>
        private static double default_FeedRate = 300;

        private static readonly double default_TZL_IfNotInUse = 0;//min Abweichung
        private static readonly double default_TDIF_IfNotInUse = 1.01;//Aufmaß
        private static readonly double default_TUL_IfNotInUse = 1.01;//oberer zul Fehler
        private static readonly double default_TLL_IfNotInUse = -1.01;//unterer zul fehler
        /// <summary>
        /// Written as _VMS by cycleBeginn in every old-syntax parameter header.
        /// </summary>
        private static double default_VMS = 0;//Defaultwert der Zyklen für langsamern Vorschub

        //--------------------------------------------------------------
        #endregion


        #region private

        private static string[] probeX_Y_Z_onSurface978(DatenImpl.DatenTchSinu978_pointSurface mydaten)
        {
            // Collects the blocks in output order; the order of the AddRange calls below is the
            // order of execution on the controller.
            List<string> listeZyklen = new List<string>();

            // The approach point is converted from absolute into the current workplane. Its
            // coordinates are then multiplied by 1000 and rounded to three decimals, e.g. 0.0125
            // becomes 12.5.
            VISICAD.VISIPoint p = WorkplaneTransformations.transformPunktFromAbsToAktuell(mydaten.Messpunkte[0].EckpunktAnfahren);
            double x_G0 = Math.Round(p.X * 1000, decimals);
            double y_G0 = Math.Round(p.Y * 1000, decimals);
            // Rapid height = safety level + workpiece Zmax. These are not scaled by 1000, e.g. 50
            // + 20 = 70.
            double z_G0 = Math.Round(mydaten.Messpunkte[0].SicherheitsEbene + mydaten.Messpunkte[0].Werkstueck.Zmax, decimals);
            double z_G1 = Math.Round(p.Z * 1000, decimals);

            // Heading comment with the axis letter of S_MA; S_MA.Value must be 1 to 3, or the
            // lookup throws.
            string text = NPrefix + " ;OPERATION_BEGINN CYCLE978 " + MA_Achsen[mydaten.S_MA.Value] + " MESSEN AUF FLAECHE ";
            if (mydaten.IsNPV) text += " NV";

            listeZyklen.Add(text);
            listeZyklen.AddRange(cycleHeader(x_G0, y_G0, z_G0));
            // A G1 descent is written only if the measuring height differs from the rapid height;
            // when they are equal, the header has already positioned the probe at that height.
            if (z_G1 != z_G0)
            {
                listeZyklen.AddRange(ApproachZ_G1(z_G1, default_FeedRate));
            }
            // When enabled, the search-run and probe-triggered checks come right after the descent
            // and before the cycle.
            if (errorHandlingOn)
            {
                listeZyklen.AddRange(errorHandling());
            }
            // Old syntax: the parameter header from cycleBeginn, one assignment block, then the
            // bare CYCLE978 call.
            if (!cycleUpVersion2_7)
            {
                listeZyklen.AddRange(cycleBeginn(mydaten.S_PRNUM));
                string line = NPrefix + MVAR_Prefix + mydaten.S_MVAR;
                line += MA_Prefix + mydaten.S_MA.Value;
                line += SETVAL_Prefix + mydaten.S_SETVAL.ToString(nbfi);
                // _KNUM carries Correction_KNUM when the result corrects a work offset or a tool;
                // _KNUM=0 leaves the cycle with nothing to correct.
                if (mydaten.IsNPV || mydaten.IsWerkzeugKorrektur)
                {
                    line += CorrectionPrefix_KNUM + Correction_KNUM;
                }
                else
                {
                    line += CorrectionPrefix_KNUM + 0;//Nullpunktversatz
                }
                line += FA_Prefix + mydaten.S_FA.ToString(nbfi);
                line += MaxSafePrefix_TSA + mydaten.S_TSA.ToString(nbfi);

                // _EVNUM is written only for a nonzero store number.
                if (EVNUM_Speichernr != 0)
                {
                    line += EVNUM_Prefix + EVNUM_Speichernr;
                }
                // Unlike the CYCLE977 generators, _K is left out for work-offset measurements even
                // when the weighting differs from 1.
                if (!mydaten.IsNPV && K_Wichtung != 1)
                {
                    line += K_Prefix + K_Wichtung.ToString(nbfi);
                }
                listeZyklen.Add(line);
                listeZyklen.Add(string.Format(NPrefix + " CYCLE978"));
            }
            else
            {
                // New syntax: every parameter has a fixed position, and unused positions stay
                // empty between commas. Adding or removing one comma shifts every later value into
                // the wrong parameter. The KNUM slot stays empty unless IsNPV or
                // IsWerkzeugKorrektur is set.
                string line = NPrefix + " CYCLE978(" + mydaten.S_MVAR + ",";
                if (mydaten.IsNPV || mydaten.IsWerkzeugKorrektur)
                {//Aus Nullpunkt Versatz
                    line += Correction_KNUM;
                }
                line += ",";//_WST
                line += ",";//_RA
                line += mydaten.S_PRNUM + ",";
                line += mydaten.S_SETVAL.ToString(nbfi) + ",";
                line += mydaten.S_FA.ToString(nbfi) + ",";
                line += mydaten.S_TSA.ToString(nbfi) + ",";
                line += mydaten.S_MA + ",";
                line += mydaten.S_MD + ",";
                line += NumberSamePos_NMSP + ",";
                // Writes an empty quoted string into its slot.
                line += "\"\",";
                // The DLNUM slot gets a value only if Config defines one; otherwise it stays
                // empty.
                if (Config.globalConfigProbeSinumerik.DLNUM_NrSummenKorr != null)
                {
                    line += Config.globalConfigProbeSinumerik.DLNUM_NrSummenKorr.Value;//_DLNUM
                }
                line += ",";//_TNUM
                line += ",,,,";

                // Mean-value tolerance, weighting, EVNUM store number, an empty _KORA slot, then
                // display mode and alternative tolerance mode close the call.
                line += Config.globalConfigProbeSinumerik.TMV_KorrMittelwert_default.ToString(nbfi) + ",";
                line += K_Wichtung.ToString(nbfi) + ",";
                line += EVNUM_Speichernr + ",";
                line += ",";//_KORA
                line += Config.globalConfigProbeSinumerik.DMODE_Displaymode + ",";
                line += Config.globalConfigProbeSinumerik.AMODE_AlternativmodeTol + ")";
                listeZyklen.Add(line);
            }
            // Only plain measurements are protocolled. Each WRITE appends _OVR result fields to
            // the file named _N_, then ProtokollName, then the NC variable _COUNTER, then _MPF.
            // Each line carries the current counter in brackets.
            if (!mydaten.IsNPV)
            {
                listeZyklen.Add(NPrefix + " ;Protokoll");
                // The concatenated text contains no braces, so string.Format returns it unchanged
                // apart from the culture argument.
                listeZyklen.Add(string.Format(nbfi, NPrefix + " WRITE(" + errorPrefix + ",\"_N_" + ProtokollName + "\"<<_COUNTER<<\"_MPF\", \"[" + messProtokollCounter.ToString() + "]Sollwert Meßachse = \" << _OVR [0] <<\"; Sollwert Abszisse = \"  << _OVR [1])"));
                listeZyklen.Add(string.Format(nbfi, NPrefix + " WRITE(" + errorPrefix + ",\"_N_" + ProtokollName + "\"<<_COUNTER<<\"_MPF\", \"[" + messProtokollCounter.ToString() + "]Sollwert Ordinate = \" << _OVR [2] <<\"; Sollwert Applikate = \"  << _OVR [3])"));
                listeZyklen.Add(string.Format(nbfi, NPrefix + " WRITE(" + errorPrefix + ",\"_N_" + ProtokollName + "\"<<_COUNTER<<\"_MPF\", \"[" + messProtokollCounter.ToString() + "]Istwert Meßachse = \" << _OVR [4] <<\"; TS Achse = " + MA_Achsen[mydaten.S_MA.Value] + "\")"));
            }
            // Retracts to the same X/Y/rapid-Z as the header, through the footer template.
            listeZyklen.AddRange(cycleFooter(x_G0, y_G0, z_G0));
            // Plain measurements advance the protocol index so the next operation writes [n+1].
            // Work-offset measurements instead write the G5xx selection, so the following program
            // runs in the corrected offset.
            if (!mydaten.IsNPV)
            {
                messProtokollCounter++;
            }
            else
            {
                listeZyklen.AddRange(callGCorrection(Correction_KNUM));
            }
            listeZyklen.Add(NPrefix + " ;OPERATION_END");
            return listeZyklen.ToArray();
        }

        /// <summary>
        /// Same block sequence as the surface generator, but for a groove or web measured in XY
        /// with CYCLE977.
        /// </summary>
        private static string[] grooveAndWeb_InXY977(DatenImpl.DatenTchSinu977 mydaten)
        {
            List<string> listeZyklen = new List<string>();

            // The start point is the midpoint between the first two measuring points, e.g. X 10
            // and 30 give 20. The values are already millimetres; rounding happens in the header
            // template.
            double x_G0 = (mydaten.Messpunkte[0].X_FlächenPunktRelInMillimeter + mydaten.Messpunkte[1].X_FlächenPunktRelInMillimeter) / 2;
            double y_G0 = (mydaten.Messpunkte[0].Y_FlächenPunktRelInMillimeter + mydaten.Messpunkte[1].Y_FlächenPunktRelInMillimeter) / 2;
            // Rapid height = safety level + workpiece Zmax of the first measuring point.
            double z_G0 = mydaten.Messpunkte[0].SicherheitsEbene + mydaten.Messpunkte[0].Werkstueck.Zmax;

            // Heading shows the MVAR mode name and the axis letter of S_MA, which must be 1 to 3.
            string text = NPrefix + " ;OPERATION_BEGINN CYCLE977 " + mydaten.MVAR_Mode.ToString() + " " + MA_Achsen[mydaten.S_MA.Value];
            if (mydaten.IsNPV) text += " NV";
            listeZyklen.Add(text);
            listeZyklen.AddRange(cycleHeader(x_G0, y_G0, z_G0));
            // For a groove the probe descends to the Z of the first measuring point inside the
            // groove. For a web it gets a G1 to the rapid height itself and stays above the
            // material.
            if (mydaten.MVAR_Mode == DatenImpl.MVAR_Basicmodes.NUT)
            {//z_G0 mittig auf z-Ebene des Werkstücks -die Messpunkte fahren einzeln an
                double z_mittig_G1 = mydaten.Messpunkte[0].Z_FlächenPunktRelInMillimeter;
                listeZyklen.AddRange(ApproachZ_G1(z_mittig_G1, default_FeedRate));
            }
            else
            {//_STEG
                listeZyklen.AddRange(ApproachZ_G1(z_G0, default_FeedRate));
            }



            if (errorHandlingOn)
            {
                listeZyklen.AddRange(errorHandling());
            }
            if (!cycleUpVersion2_7)
            {
                // Old syntax for the groove/web: measuring axis, protected-zone value _ID and set
                // value are written as assignments.
                listeZyklen.AddRange(cycleBeginn(mydaten.S_PRNUM));
                string line = NPrefix + MVAR_Prefix + mydaten.S_MVAR;
                line += MA_Prefix + mydaten.S_MA.Value;
                line += ID_Prefix + mydaten.S_ID.ToString(nbfi);
                line += SETVAL_Prefix + mydaten.S_SETVAL.ToString(nbfi);
                if (mydaten.IsNPV || mydaten.IsWerkzeugKorrektur)
                {
                    line += CorrectionPrefix_KNUM + Correction_KNUM;
                }
                else
                {
                    line += CorrectionPrefix_KNUM + 0;//Nullpunktversatz
                }
                line += FA_Prefix + mydaten.S_FA.ToString(nbfi);
                line += MaxSafePrefix_TSA + mydaten.S_TSA.ToString(nbfi);

                if (EVNUM_Speichernr != 0)
                {
                    line += EVNUM_Prefix + EVNUM_Speichernr;
                }
                // Here _K is written whenever the weighting differs from 1, regardless of IsNPV.
                if (K_Wichtung != 1)
                {
                    line += K_Prefix + K_Wichtung.ToString(nbfi);
                }
                listeZyklen.Add(line);
                listeZyklen.Add(string.Format(NPrefix + " CYCLE977"));
            }
            else
            {
                // New syntax: the two _SETV slots and the _PW/_PL slots stay empty, while _STA1,
                // _ID and _MA are filled.
                string line = NPrefix + " CYCLE977(" + mydaten.S_MVAR + ",";
                if (mydaten.IsNPV || mydaten.IsWerkzeugKorrektur)
                {//Aus Nullpunkt Versatz
                    line += Correction_KNUM;
                }
                line += ",";//_WST
                line += ",";//_RA
                line += mydaten.S_PRNUM + ",";
                line += mydaten.S_SETVAL.ToString(nbfi) + ",";
                line += ",,";//_SETV_[0],_SETV_[1]
                line += mydaten.S_FA.ToString(nbfi) + ",";
                line += mydaten.S_TSA.ToString(nbfi) + ",";
                line += mydaten.S_STA1.ToString(nbfi) + ",";
                line += mydaten.S_ID.ToString(nbfi) + ",";
                line += ",,";//_PW=,_PL=,
                line += mydaten.S_MA + ",";
                line += NumberSamePos_NMSP + ",";
                line += "\"\",";
                if (Config.globalConfigProbeSinumerik.DLNUM_NrSummenKorr != null)
                {
                    line += Config.globalConfigProbeSinumerik.DLNUM_NrSummenKorr.Value;//_DLNUM
                }
                line += ",";//_TNUM
                line += ",,,,";

                line += Config.globalConfigProbeSinumerik.TMV_KorrMittelwert_default.ToString(nbfi) + ",";
                line += K_Wichtung.ToString(nbfi) + ",";
                line += EVNUM_Speichernr + ",";
                line += ",";//_KORA matrix
                line += Config.globalConfigProbeSinumerik.DMODE_Displaymode + ",";
                line += Config.globalConfigProbeSinumerik.AMODE_AlternativmodeTol + ")";
                listeZyklen.Add(line);
            }
            // Protocol text is shared with the bore and rectangle generators and reads _OVR[0],
            // [1], [2], [4], [5] and [6].
            if (!mydaten.IsNPV)
            {
                listeZyklen.Add(NPrefix + " ;Protokoll");
                listeZyklen.Add(NPrefix + " WRITE(" + errorPrefix + ",\"_N_" + ProtokollName + "\"<<_COUNTER<<\"_MPF\", \"[" + messProtokollCounter.ToString() + "]Sollwert Bohrung, Welle, Nut, Steg = \" << _OVR [0] <<\"; Sollwert Mittelpunkt Bohrung, Welle, Nut, Steg in Abszisse = \"  << _OVR [1])");
                listeZyklen.Add(NPrefix + " WRITE(" + errorPrefix + ",\"_N_" + ProtokollName + "\"<<_COUNTER<<\"_MPF\", \"[" + messProtokollCounter.ToString() + "]Sollwert Mittelpunkt Bohrung, Welle, Nut, Steg in Ordinate = \" << _OVR [2] <<\"; Istwert Bohrung, Welle, Nut, Steg = \"  << _OVR [4])");
                listeZyklen.Add(NPrefix + " WRITE(" + errorPrefix + ",\"_N_" + ProtokollName + "\"<<_COUNTER<<\"_MPF\", \"[" + messProtokollCounter.ToString() + "]Istwert Mittelpunkt Bohrung, Welle, Nut, Steg in Abszisse = \" << _OVR [5] <<\"; Istwert Mittelpunkt Bohrung, Welle, Nut, Steg in Ordinate = \"  << _OVR [6])");
            }
            listeZyklen.AddRange(cycleFooter(x_G0, y_G0, z_G0));
            if (!mydaten.IsNPV)
            {
                messProtokollCounter++;
            }
            else
            {
                listeZyklen.AddRange(callGCorrection(Correction_KNUM));
            }
            listeZyklen.Add(NPrefix + " ;OPERATION_END");
            return listeZyklen.ToArray();
        }

        /// <summary>
        /// Rectangular pocket or spigot measured with CYCLE977. It needs at least four measuring
        /// points.
        /// </summary>
        private static string[] rectangleBoreAndBoss_InXY977(DatenImpl.DatenTchSinu977 mydaten)
        {
            List<string> listeZyklen = new List<string>();
            // The X centre comes from points 0 and 2 and the Y centre from points 1 and 3, so the
            // points must be ordered with 0/2 opposite in X and 1/3 opposite in Y. Example: X 0
            // and 40 give 20, Y 5 and 25 give 15.
            double x_G0 = (mydaten.Messpunkte[0].X_FlächenPunktRelInMillimeter + mydaten.Messpunkte[2].X_FlächenPunktRelInMillimeter) / 2;
            double y_G0 = (mydaten.Messpunkte[1].Y_FlächenPunktRelInMillimeter + mydaten.Messpunkte[3].Y_FlächenPunktRelInMillimeter) / 2;
            double z_G0 = mydaten.Messpunkte[0].SicherheitsEbene + mydaten.Messpunkte[0].Werkstueck.Zmax;

            // Heading carries only the mode name; no axis letter is looked up here.
            string text = NPrefix + " ;OPERATION_BEGINN CYCLE977 " + mydaten.MVAR_Mode.ToString();
            if (mydaten.IsNPV) text += " NV";

            listeZyklen.Add(text);
            listeZyklen.AddRange(cycleHeader(x_G0, y_G0, z_G0));

            // An inner rectangle is measured at the Z of the first point; the other mode stays at
            // rapid height.
            if (mydaten.MVAR_Mode == DatenImpl.MVAR_Basicmodes.RECHTECK_INNEN)
            {//z_G0 mittig auf z-Ebene des Werkstücks -die Messpunkte fahren einzeln an
                double z_mittig_G1 = mydaten.Messpunkte[0].Z_FlächenPunktRelInMillimeter;
                listeZyklen.AddRange(ApproachZ_G1(z_mittig_G1, default_FeedRate));
            }
            else
            {//EISENMITTIG = Eisenauflage
                listeZyklen.AddRange(ApproachZ_G1(z_G0, default_FeedRate));
            }



            if (errorHandlingOn)
            {
                listeZyklen.AddRange(errorHandling());
            }
            if (!cycleUpVersion2_7)
            {
                listeZyklen.AddRange(cycleBeginn(mydaten.S_PRNUM));
                // Old syntax: the two set values go into _SETV[0] and _SETV[1]; no _MA or _SETVAL
                // is written.
                string line = NPrefix + MVAR_Prefix + mydaten.S_MVAR;
                line += ID_Prefix + mydaten.S_ID.ToString(nbfi);
                line += SETV0_Prefix + mydaten.S_SETV0.ToString(nbfi);
                line += SETV1_Prefix + mydaten.S_SETV1.ToString(nbfi);
                if (mydaten.IsNPV || mydaten.IsWerkzeugKorrektur)
                {
                    line += CorrectionPrefix_KNUM + Correction_KNUM;
                }
                else
                {
                    line += CorrectionPrefix_KNUM + 0;//Nullpunktversatz
                }
                line += FA_Prefix + mydaten.S_FA.ToString(nbfi);
                line += MaxSafePrefix_TSA + mydaten.S_TSA.ToString(nbfi);

                if (EVNUM_Speichernr != 0)
                {
                    line += EVNUM_Prefix + EVNUM_Speichernr;
                }
                if (K_Wichtung != 1)
                {
                    line += K_Prefix + K_Wichtung.ToString(nbfi);
                }
                listeZyklen.Add(line);
                listeZyklen.Add(string.Format(NPrefix + " CYCLE977"));
            }
            else
            {
                // New syntax: the SETVAL slot is left empty and _SETV0/_SETV1 follow it. The _MA
                // slot is also empty.
                string line = NPrefix + " CYCLE977(" + mydaten.S_MVAR + ",";
                if (mydaten.IsNPV || mydaten.IsWerkzeugKorrektur)
                {//Aus Nullpunkt Versatz
                    line += Correction_KNUM;
                }
                line += ",";//_WST
                line += ",";//_RA
                line += mydaten.S_PRNUM + ",";
                line += ",";
                line += mydaten.S_SETV0.ToString(nbfi) + ",";
                line += mydaten.S_SETV1.ToString(nbfi) + ",";
                line += mydaten.S_FA.ToString(nbfi) + ",";
                line += mydaten.S_TSA.ToString(nbfi) + ",";
                line += mydaten.S_STA1.ToString(nbfi) + ",";
                line += mydaten.S_ID.ToString(nbfi) + ",";
                line += ",,";//_PW=,_PL=,
                line += ",";//_MA
                line += NumberSamePos_NMSP + ",";
                line += "\"\",";//_ST
                if (Config.globalConfigProbeSinumerik.DLNUM_NrSummenKorr != null)
                {
                    line += Config.globalConfigProbeSinumerik.DLNUM_NrSummenKorr.Value;//_DLNUM
                }
                line += ",";//_TNUM
                line += ",,,,";

                line += Config.globalConfigProbeSinumerik.TMV_KorrMittelwert_default.ToString(nbfi) + ",";
                line += K_Wichtung.ToString(nbfi) + ",";
                line += EVNUM_Speichernr + ",";
                line += ",";
                line += Config.globalConfigProbeSinumerik.DMODE_Displaymode + ",";
                line += Config.globalConfigProbeSinumerik.AMODE_AlternativmodeTol + ")";
                listeZyklen.Add(line);
            }
            if (!mydaten.IsNPV)
            {
                listeZyklen.Add(NPrefix + " ;Protokoll");
                listeZyklen.Add(NPrefix + " WRITE(" + errorPrefix + ",\"_N_" + ProtokollName + "\"<<_COUNTER<<\"_MPF\", \"[" + messProtokollCounter.ToString() + "]Sollwert Bohrung, Welle, Nut, Steg = \" << _OVR [0] <<\"; Sollwert Mittelpunkt Bohrung, Welle, Nut, Steg in Abszisse = \"  << _OVR [1])");
                listeZyklen.Add(NPrefix + " WRITE(" + errorPrefix + ",\"_N_" + ProtokollName + "\"<<_COUNTER<<\"_MPF\", \"[" + messProtokollCounter.ToString() + "]Sollwert Mittelpunkt Bohrung, Welle, Nut, Steg in Ordinate = \" << _OVR [2] <<\"; Istwert Bohrung, Welle, Nut, Steg = \"  << _OVR [4])");
                listeZyklen.Add(NPrefix + " WRITE(" + errorPrefix + ",\"_N_" + ProtokollName + "\"<<_COUNTER<<\"_MPF\", \"[" + messProtokollCounter.ToString() + "]Istwert Mittelpunkt Bohrung, Welle, Nut, Steg in Abszisse = \" << _OVR [5] <<\"; Istwert Mittelpunkt Bohrung, Welle, Nut, Steg in Ordinate = \"  << _OVR [6])");
            }
            listeZyklen.AddRange(cycleFooter(x_G0, y_G0, z_G0));
            if (!mydaten.IsNPV)
            {
                messProtokollCounter++;
            }
            else
            {
                listeZyklen.AddRange(callGCorrection(Correction_KNUM));
            }
            listeZyklen.Add(NPrefix + " ;OPERATION_END");
            return listeZyklen.ToArray();
        }

        /// <summary>
        /// Circular bore or shaft measured with CYCLE977, starting above the centre stored in the
        /// data.
        /// </summary>
        private static string[] circBoreAndBoss_InXY977(DatenImpl.DatenTchSinu977_Circular mydaten)
        {
            List<string> listeZyklen = new List<string>();
            // The centre comes directly from the data and is not transformed, unlike the surface
            // and segment generators.
            double x_G0 = mydaten.X_Mitte_mm;
            double y_G0 = mydaten.Y_Mitte_mm;
            double z_G0 = mydaten.Messpunkte[0].SicherheitsEbene + mydaten.Messpunkte[0].Werkstueck.Zmax;

            string text = NPrefix + " ;OPERATION_BEGINN CYCLE977 " + mydaten.MVAR_Mode.ToString() + " EINZELN";
            if (mydaten.IsNPV) text += " NV";
            listeZyklen.Add(text);
            listeZyklen.AddRange(cycleHeader(x_G0, y_G0, z_G0));

            // A bore is measured at its centre height Z_Mitte_mm; a shaft is probed from the rapid
            // height.
            if (mydaten.MVAR_Mode == DatenImpl.MVAR_Basicmodes.BOHRUNG)
            {//in Z-Ebene mittig in Bohr-/Wellengleichung
                double z_G1 = mydaten.Z_Mitte_mm;
                listeZyklen.AddRange(ApproachZ_G1(z_G1, default_FeedRate));
            }
            else
            {//auf Sicherheitsebene (Rundständer auf Mittelpunkt z)
                listeZyklen.AddRange(ApproachZ_G1(z_G0, default_FeedRate));
            }



            if (errorHandlingOn)
            {
                listeZyklen.AddRange(errorHandling());
            }
            if (!cycleUpVersion2_7)
            {
                listeZyklen.AddRange(cycleBeginn(mydaten.S_PRNUM));
                string line = NPrefix + MVAR_Prefix + mydaten.S_MVAR;
                line += ID_Prefix + mydaten.S_ID.ToString(nbfi);
                line += SETVAL_Prefix + mydaten.S_SETVAL.ToString(nbfi);
                if (mydaten.IsNPV || mydaten.IsWerkzeugKorrektur)
                {
                    line += CorrectionPrefix_KNUM + Correction_KNUM;
                }
                else
                {
                    line += CorrectionPrefix_KNUM + 0;//Nullpunktversatz
                }
                line += FA_Prefix + mydaten.S_FA.ToString(nbfi);
                // In the old syntax _STA1 is only written when it is nonzero.
                if (mydaten.S_STA1 != 0)
                {
                    line += STA1_Prefix + mydaten.S_STA1.ToString(nbfi);
                }
                line += MaxSafePrefix_TSA + mydaten.S_TSA.ToString(nbfi);

                if (EVNUM_Speichernr != 0)
                {
                    line += EVNUM_Prefix + EVNUM_Speichernr;
                }
                if (K_Wichtung != 1)
                {
                    line += K_Prefix + K_Wichtung.ToString(nbfi);
                }
                listeZyklen.Add(line);
                listeZyklen.Add(string.Format(NPrefix + " CYCLE977"));
            }
            else
            {
                // The positional call comes from the helper that the two-bore generator also uses,
                // so both produce identical CYCLE977 parameter lists.
                string line = zyklusZeile_Up27_BohrCYCLE977(mydaten);
                listeZyklen.Add(line);
            }
            if (!mydaten.IsNPV)
            {
                listeZyklen.Add(NPrefix + " ;Protokoll");
                listeZyklen.Add(NPrefix + " WRITE(" + errorPrefix + ",\"_N_" + ProtokollName + "\"<<_COUNTER<<\"_MPF\", \"[" + messProtokollCounter.ToString() + "]Sollwert Bohrung, Welle, Nut, Steg = \" << _OVR [0] <<\"; Sollwert Mittelpunkt Bohrung, Welle, Nut, Steg in Abszisse = \"  << _OVR [1])");
                listeZyklen.Add(NPrefix + " WRITE(" + errorPrefix + ",\"_N_" + ProtokollName + "\"<<_COUNTER<<\"_MPF\", \"[" + messProtokollCounter.ToString() + "]Sollwert Mittelpunkt Bohrung, Welle, Nut, Steg in Ordinate = \" << _OVR [2] <<\"; Istwert Bohrung, Welle, Nut, Steg = \"  << _OVR [4])");
                listeZyklen.Add(NPrefix + " WRITE(" + errorPrefix + ",\"_N_" + ProtokollName + "\"<<_COUNTER<<\"_MPF\", \"[" + messProtokollCounter.ToString() + "]Istwert Mittelpunkt Bohrung, Welle, Nut, Steg in Abszisse = \" << _OVR [5] <<\"; Istwert Mittelpunkt Bohrung, Welle, Nut, Steg in Ordinate = \"  << _OVR [6])");
            }
            listeZyklen.AddRange(cycleFooter(x_G0, y_G0, z_G0));
            if (!mydaten.IsNPV)
            {
                messProtokollCounter++;
            }
            else
            {
                listeZyklen.AddRange(callGCorrection(Correction_KNUM));
            }
            listeZyklen.Add(NPrefix + " ;OPERATION_END");
            return listeZyklen.ToArray();
        }

        /// <summary>
        /// Erstellt einen Kreissegmentzyklus
        /// </summary>
        private static string[] circSegmentBoreAndBoss_InXY979(DatenImpl.DatenTchSinu979 mydaten)
        {
            List<string> listeZyklen = new List<string>();
            // Same transformation and ×1000 scaling as for the surface measurement, applied to the
            // approach point of the first measuring point.
            var p = WorkplaneTransformations.transformPunktFromAbsToAktuell(mydaten.Messpunkte[0].EckpunktAnfahren);
            double x_G0 = Math.Round(p.X * 1000, decimals);
            double y_G0 = Math.Round(p.Y * 1000, decimals);
            double z_G0 = mydaten.Messpunkte[0].SicherheitsEbene + mydaten.Messpunkte[0].Werkstueck.Zmax;

            // Heading suffix: INNEN by default, AUSSEN when the last digit of S_MVAR is 2.
            string covname = "INNEN";
            if ((mydaten.S_MVAR % 10) == 2) //außen
                covname = "AUSSEN";

            string text = NPrefix + " ;OPERATION_BEGINN CYCLE979 KREISSEGMENT " + covname;
            if (mydaten.IsNPV) text += " NV";
            listeZyklen.Add(text);
            listeZyklen.AddRange(cycleHeader(x_G0, y_G0, z_G0));
            // Unlike CYCLE978, the descent is always written, even when it equals the rapid
            // height.
            double z_G1 = Math.Round(p.Z * 1000, decimals);
            listeZyklen.AddRange(ApproachZ_G1(z_G1, default_FeedRate));



            if (errorHandlingOn)
            {
                listeZyklen.AddRange(errorHandling());
            }
            // In the old syntax the parameters and the CYCLE979 call are only written as comments
            // after ';'. The controller runs the header, descent, protocol and retract, but no
            // measuring cycle.
            if (!cycleUpVersion2_7)
            {
                listeZyklen.AddRange(cycleBeginn(mydaten.S_PRNUM));
                string s = NPrefix + " ;" + MVAR_Prefix + mydaten.S_MVAR;
                s += " - Dieser Zyklus ist noch nicht definiert in der alten Steuerung, da Widersprüche zu neuer Version.";
                listeZyklen.Add(s);
                listeZyklen.Add(string.Format(NPrefix + " ; CYCLE979"));
            }
            else
            {

                // New syntax for the segment: centre CPA/CPO, start angle STA1 and angle increment
                // INCA follow the tolerance-free slots.
                string line = NPrefix + " CYCLE979(" + mydaten.S_MVAR + ",";
                if (mydaten.IsNPV || mydaten.IsWerkzeugKorrektur)
                {//Aus Nullpunkt Versatz
                    line += Correction_KNUM;
                }
                line += ",";//_WST
                line += ",";//_RA
                line += mydaten.S_PRNUM + ",";
                line += mydaten.S_SETVAL.ToString(nbfi) + ",";
                line += mydaten.S_FA.ToString(nbfi) + ",";
                line += mydaten.S_TSA.ToString(nbfi) + ",";
                line += mydaten.S_CPA.ToString(nbfi) + ",";
                line += mydaten.S_CPO.ToString(nbfi) + ",";
                line += mydaten.S_STA1.ToString(nbfi) + ",";
                line += mydaten.S_INCA.ToString(nbfi) + ",";
                line += NumberSamePos_NMSP + ",";
                line += "\"\",";//_ST
                if (Config.globalConfigProbeSinumerik.DLNUM_NrSummenKorr != null)
                {
                    line += Config.globalConfigProbeSinumerik.DLNUM_NrSummenKorr.Value;//_DLNUM
                }
                line += ",";//_TNUM
                line += ",,,,";

                line += Config.globalConfigProbeSinumerik.TMV_KorrMittelwert_default.ToString(nbfi) + ",";
                line += K_Wichtung.ToString(nbfi) + ",";
                line += EVNUM_Speichernr + ",";
                line += ",";
                line += Config.globalConfigProbeSinumerik.DMODE_Displaymode + ",";
                line += Config.globalConfigProbeSinumerik.AMODE_AlternativmodeTol + ")";
                listeZyklen.Add(line);
            }
            if (!mydaten.IsNPV)
            {
                listeZyklen.Add(NPrefix + " ;Protokoll");
                listeZyklen.Add(NPrefix + " WRITE(" + errorPrefix + ",\"_N_" + ProtokollName + "\"<<_COUNTER<<\"_MPF\", \"[" + messProtokollCounter.ToString() + "]Sollwert Bohrung, Welle = \" << _OVR [0] <<\"; Sollwert Mittelpunkt Bohrung, Welle in Abszisse = \"  << _OVR [1])");
                listeZyklen.Add(NPrefix + " WRITE(" + errorPrefix + ",\"_N_" + ProtokollName + "\"<<_COUNTER<<\"_MPF\", \"[" + messProtokollCounter.ToString() + "]Sollwert Mittelpunkt Bohrung, Welle in Ordinate = \" << _OVR [2] <<\"; Istwert Bohrung, Welle = \"  << _OVR [4])");
                listeZyklen.Add(NPrefix + " WRITE(" + errorPrefix + ",\"_N_" + ProtokollName + "\"<<_COUNTER<<\"_MPF\", \"[" + messProtokollCounter.ToString() + "]Istwert Mittelpunkt Bohrung, Welle in Abszisse = \" << _OVR [5] <<\"; Istwert Mittelpunkt Bohrung, Welle in Ordinate = \"  << _OVR [6])");
            }
            listeZyklen.AddRange(cycleFooter(x_G0, y_G0, z_G0));
            if (!mydaten.IsNPV)
            {
                messProtokollCounter++;
            }
            else
            {
                listeZyklen.AddRange(callGCorrection(Correction_KNUM));
            }
            listeZyklen.Add(NPrefix + " ;OPERATION_END");
            return listeZyklen.ToArray();
        }


        /// <summary>
        /// Erstellt einen Bohrzyklus in CYCLE977 für 2.7sw
        /// </summary>
        private static string zyklusZeile_Up27_BohrCYCLE977(DatenImpl.DatenTchSinu977_Circular mydaten)
        {
            // The positional CYCLE977 line for a circular feature, used by the single-bore
            // generator and by each bore of the two-bore sequences. It returns one string without
            // a new block. The KNUM slot depends on IsNPV/IsWerkzeugKorrektur at the moment of the
            // call. The two-bore generator switches IsNPV before calling this, which changes the
            // output.
            string line = NPrefix + " CYCLE977(" + mydaten.S_MVAR + ",";
            if (mydaten.IsNPV || mydaten.IsWerkzeugKorrektur)
            {//Aus Nullpunkt Versatz
                line += Correction_KNUM;
            }
            line += ",";//_WST
            line += ",";//_RA
            line += mydaten.S_PRNUM + ",";
            line += mydaten.S_SETVAL.ToString(nbfi) + ",";
            line += ",,";//_SETV_[0],_SETV_[1]
            line += mydaten.S_FA.ToString(nbfi) + ",";
            line += mydaten.S_TSA.ToString(nbfi) + ",";
            line += mydaten.S_STA1.ToString(nbfi) + ",";
            line += mydaten.S_ID.ToString(nbfi) + ",";
            // The _PW/_PL and _MA slots stay empty for the circular cycle.
            line += ",,";//_PW=,_PL=,
            line += ",";//_MA
            line += NumberSamePos_NMSP + ",";
            line += "\"\",";//_ST
            if (Config.globalConfigProbeSinumerik.DLNUM_NrSummenKorr != null)
            {
                line += Config.globalConfigProbeSinumerik.DLNUM_NrSummenKorr.Value;//_DLNUM
            }
            line += ",";//_TNUM
            line += ",,,,";

            line += Config.globalConfigProbeSinumerik.TMV_KorrMittelwert_default.ToString(nbfi) + ",";
            line += K_Wichtung.ToString(nbfi) + ",";
            line += EVNUM_Speichernr + ",";
            line += ",";
            line += Config.globalConfigProbeSinumerik.DMODE_Displaymode + ",";
            line += Config.globalConfigProbeSinumerik.AMODE_AlternativmodeTol + ")";
            return line;
        }


        /// <summary>
        /// Two-bore sequence that stores the measured centres in R10 to R13 and then hands the
        /// alignment to EXTCALL "AUSRICHTEN.SPF". The rotation is not computed inline.
        /// </summary>
        private static string[] circularFrom2Bore977NV_Version1(DatenImpl.DatenTchSinu977_From2CircularBoreNV mydaten_With2Bores)
        {
            List<string> liste = new List<string>();
            // Checks the Config flag directly. Without version 2.7 only one comment block is
            // returned and no motion is written.
            if (!Config.globalConfigProbeSinumerik.ZyklenStandAbVersion2_7)
            {
                liste.Add(NPrefix + " ; Zyklus erst ab Versionsstand 2.7 möglich!");
                return liste.ToArray();
            }
            DatenImpl.DatenTchSinu977_Circular mydaten_Bohr1 = mydaten_With2Bores.daten_Bohr1;
            double z_G0 = mydaten_Bohr1.Messpunkte[0].SicherheitsEbene + mydaten_Bohr1.Messpunkte[0].Werkstueck.Zmax;
            double x1 = mydaten_Bohr1.X_Mitte_mm;
            double y1 = mydaten_Bohr1.Y_Mitte_mm;
            double z1 = mydaten_Bohr1.Z_Mitte_mm;
            // The caller's bore object is changed, so the CYCLE977 line gets a KNUM only if
            // IsWerkzeugKorrektur is set. The flag stays false after this method returns.
            mydaten_Bohr1.IsNPV = false;


            liste.Add(NPrefix + " ;OPERATION_BEGINN CYCLE977 2 BOHRUNG - NV");
            #region Begin
            liste.Add(string.Format(nbfi, "$SCS_MEA_RESULT_DISPLAY=0"));//neuen bei dieser Steuerung nicht vorhanden
            // During block search the controller jumps straight to _CONT_1 and skips all probing.
            liste.Add(string.Format(nbfi, "IF $P_SEARCH == TRUE GOTOF _CONT_1"));//suchlauf abfrage
            // MHome blocks are only written when the configured text is not empty.
            if (MHome != "")
            {
                liste.Add(string.Format(nbfi, MHome));
            }
            // Probe-on uses the configured M code; probe-off below uses that code + 1, so the two
            // must be adjacent numbers.
            liste.Add(string.Format(nbfi, "M{0} ; TASTER EIN", Config.globalConfigProbeSinumerik.TasterEinschaltenMCode));
            liste.Add(string.Format(nbfi, "M23 ; G1 FAHREN OHNE SPINDELDREHZAHL"));
            liste.Add(string.Format(nbfi, "G4 F1"));
            #endregion
            liste.AddRange(cycleHeader(x1, y1, z_G0));
            #region messung Bohr1
            liste.AddRange(ApproachZ_G1(z1, 500));
            // If the probe has triggered during the G1 descent, the program jumps to _FEHLER;
            // otherwise it continues at _WEITER with the cycle.
            liste.Add(string.Format(nbfi, " IF ($AC_MEA[1]==1)"));//Taster m1 in Sicherheitseben nach unten verfahren
            liste.Add(string.Format(nbfi, " GOTOF _FEHLER"));
            liste.Add(string.Format(nbfi, " ELSE"));
            liste.Add(string.Format(nbfi, " GOTOF _WEITER"));
            liste.Add(string.Format(nbfi, " ENDIF"));
            liste.Add(string.Format(nbfi, "_WEITER:"));
            liste.Add(zyklusZeile_Up27_BohrCYCLE977(mydaten_Bohr1));
            liste.AddRange(Rapid_ZRetract(z_G0));
            // The actual centre of bore 1 (_OVR[5], _OVR[6]) is kept in R10/R11 before the second
            // cycle overwrites _OVR.
            liste.Add(string.Format(nbfi, "R10=_OVR[5] ; ISTWERT BOHRUNG 1 IN X SPEICHERN (WKS)"));
            liste.Add(string.Format(nbfi, "R11=_OVR[6] ; ISTWERT BOHRUNG 1 IN Y SPEICHERN (WKS)"));
            #endregion messung Bohr1

            DatenImpl.DatenTchSinu977_Circular mydaten_Bohr2 = mydaten_With2Bores.daten_Bohr2;
            double z_G0_2 = mydaten_Bohr2.Messpunkte[0].SicherheitsEbene + mydaten_Bohr2.Messpunkte[0].Werkstueck.Zmax;
            double x2 = mydaten_Bohr2.X_Mitte_mm;
            double y2 = mydaten_Bohr2.Y_Mitte_mm;
            double z2 = mydaten_Bohr2.Z_Mitte_mm;
            mydaten_Bohr2.IsNPV = false;
            // Rapid to the second bore at the retract height reached just before.
            liste.AddRange(RapidXY(x2, y2));
            #region matching Header
            // The probe is switched on again before the second descent.
            liste.Add(string.Format(nbfi, "M{0} ; TASTER EIN", Config.globalConfigProbeSinumerik.TasterEinschaltenMCode));
            liste.Add(string.Format(nbfi, "M23 ; G1 FAHREN OHNE SPINDELDREHZAHL"));
            liste.Add(string.Format(nbfi, "G4 F1"));
            #endregion
            #region messung Bohr2
            liste.AddRange(ApproachZ_G1(z2, 500));
            // Single-block form of the same trigger check used for bore 1.
            liste.Add(string.Format(nbfi, "IF ($AC_MEA[1]==1) GOTOF _FEHLER"));//Taster m1 in Sicherheitseben nach unten verfahren
            liste.Add(zyklusZeile_Up27_BohrCYCLE977(mydaten_Bohr2));
            liste.AddRange(Rapid_ZRetract(z_G0_2));
            // The centre of bore 2 goes into R12/R13; together with R10/R11 these are the inputs
            // of the alignment subprogram.
            liste.Add(string.Format(nbfi, "R12=_OVR[5] ; ISTWERT BOHRUNG 2 IN X SPEICHERN (WKS)"));
            liste.Add(string.Format(nbfi, "R13=_OVR[6] ; ISTWERT BOHRUNG 2 IN Y SPEICHERN (WKS)"));
            #endregion

            #region taster aus und fehlerfall

            // Probe off with the configured code + 1.
            liste.Add(string.Format(nbfi, "M{0} ; TASTER AUS", Config.globalConfigProbeSinumerik.TasterEinschaltenMCode + 1));

            if (MHome != "")
            {
                liste.Add(string.Format(nbfi, MHome));
            }

            // After the alignment call, _CONT_1 is reached both in normal flow and by the
            // block-search jump. Both paths then retract through the footer at the second bore's
            // position.
            liste.Add(string.Format(nbfi, "EXTCALL \"AUSRICHTEN.SPF\""));
            liste.Add(string.Format(nbfi, "_CONT_1:"));
            liste.AddRange(cycleFooter(x2, y2, z_G0_2));

            // Normal flow skips the error block; only the GOTOF _FEHLER jumps reach it. They
            // switch the probe off and show a message.
            liste.Add(string.Format(nbfi, "GOTOF _CONT_2"));
            liste.Add(string.Format(nbfi, "_FEHLER:"));
            liste.Add(string.Format(nbfi, "M{0} ; TASTER AUS", Config.globalConfigProbeSinumerik.TasterEinschaltenMCode + 1));

            liste.Add(string.Format(nbfi, "MSG(\"TASTER HAT IM SICHEREN POSITIONIEREN GESCHALTET\")"));
            liste.Add(string.Format(nbfi, "_CONT_2:"));
            #endregion

            liste.Add(NPrefix + " ;OPERATION_END");
            return liste.ToArray();
        }

        /// <summary>
        /// Measures two bores and keeps both actual centres in NC variables. It computes the
        /// rotation between them on the controller and writes it into work offset Correction_KNUM.
        /// It then measures bore 1 again as the offset's origin.
        /// </summary>
        private static string[] circularFrom2Bore977NV(DatenImpl.DatenTchSinu977_From2CircularBoreNV mydaten_With2Bores)
        {
            List<string> liste = new List<string>();
            // Without version 2.7 in Config, only one comment block is returned.
            if (!Config.globalConfigProbeSinumerik.ZyklenStandAbVersion2_7)
            {
                liste.Add(NPrefix + " ; Zyklus erst ab Versionsstand 2.7 möglich!");
                return liste.ToArray();
            }
            DatenImpl.DatenTchSinu977_Circular mydaten_Bohr1 = mydaten_With2Bores.daten_Bohr1;
            double z_G0 = mydaten_Bohr1.Messpunkte[0].SicherheitsEbene + mydaten_Bohr1.Messpunkte[0].Werkstueck.Zmax;
            double x1 = mydaten_Bohr1.X_Mitte_mm;
            double y1 = mydaten_Bohr1.Y_Mitte_mm;
            double z1 = mydaten_Bohr1.Z_Mitte_mm;
            // Cleared so the first two CYCLE977 lines only measure and do not correct the offset
            // that is about to be rotated.
            mydaten_Bohr1.IsNPV = false;


            liste.Add(NPrefix + " ;OPERATION_BEGINN CYCLE977 2 BOHRUNG - NV");
            #region Begin
            liste.Add(string.Format(nbfi, "$SCS_MEA_RESULT_DISPLAY=0"));//neuen bei dieser Steuerung nicht vorhanden
            liste.Add(string.Format(nbfi, "IF $P_SEARCH == TRUE GOTOF _CONT_1"));//suchlauf abfrage
            if (MHome != "")
            {
                liste.Add(string.Format(nbfi, MHome));
            }
            liste.Add(string.Format(nbfi, "M{0} ; TASTER EIN", Config.globalConfigProbeSinumerik.TasterEinschaltenMCode));
            liste.Add(string.Format(nbfi, "M23 ; G1 FAHREN OHNE SPINDELDREHZAHL"));
            liste.Add(string.Format(nbfi, "G4 F1"));
            #endregion
            liste.AddRange(cycleHeader(x1, y1, z_G0));
            #region messung Bohr1
            // Descent to the centre height of bore 1 at feed 500.
            liste.AddRange(ApproachZ_G1(z1, 500));
            liste.Add(string.Format(nbfi, " IF ($AC_MEA[1]==1)"));//Taster m1 in Sicherheitseben nach unten verfahren
            liste.Add(string.Format(nbfi, " GOTOF _FEHLER"));
            liste.Add(string.Format(nbfi, " ELSE"));
            liste.Add(string.Format(nbfi, " GOTOF _WEITER"));
            liste.Add(string.Format(nbfi, " ENDIF"));
            liste.Add(string.Format(nbfi, "_WEITER:"));
            liste.Add(zyklusZeile_Up27_BohrCYCLE977(mydaten_Bohr1));
            liste.AddRange(Rapid_ZRetract(z_G0));
            // The actual centre of bore 1 in the workpiece system is held in _XP1/_YP1 for the
            // angle calculation.
            liste.Add(string.Format(nbfi, "_XP1=_OVR[5] ; ISTWERT BOHRUNG 1 IN X SPEICHERN (WKS)"));
            liste.Add(string.Format(nbfi, "_YP1=_OVR[6] ; ISTWERT BOHRUNG 1 IN Y SPEICHERN (WKS)"));
            #endregion messung Bohr1

            DatenImpl.DatenTchSinu977_Circular mydaten_Bohr2 = mydaten_With2Bores.daten_Bohr2;
            double z_G0_2 = mydaten_Bohr2.Messpunkte[0].SicherheitsEbene + mydaten_Bohr2.Messpunkte[0].Werkstueck.Zmax;
            double x2 = mydaten_Bohr2.X_Mitte_mm;
            double y2 = mydaten_Bohr2.Y_Mitte_mm;
            double z2 = mydaten_Bohr2.Z_Mitte_mm;
            mydaten_Bohr2.IsNPV = false;
            // Rapid to bore 2 at the retract height of bore 1.
            liste.AddRange(RapidXY(x2, y2));
            #region matching Header
            liste.Add(string.Format(nbfi, "M{0} ; TASTER EIN", Config.globalConfigProbeSinumerik.TasterEinschaltenMCode));
            liste.Add(string.Format(nbfi, "M23 ; G1 FAHREN OHNE SPINDELDREHZAHL"));
            liste.Add(string.Format(nbfi, "G4 F1"));
            #endregion
            #region messung Bohr2
            liste.AddRange(ApproachZ_G1(z2, 500));
            liste.Add(string.Format(nbfi, "IF ($AC_MEA[1]==1) GOTOF _FEHLER"));//Taster m1 in Sicherheitseben nach unten verfahren
            liste.Add(zyklusZeile_Up27_BohrCYCLE977(mydaten_Bohr2));
            liste.AddRange(Rapid_ZRetract(z_G0_2));
            // The actual centre of bore 2 goes into _XP2/_YP2.
            liste.Add(string.Format(nbfi, "_XP2=_OVR[5] ; ISTWERT BOHRUNG 2 IN X SPEICHERN (WKS)"));
            liste.Add(string.Format(nbfi, "_YP2=_OVR[6] ; ISTWERT BOHRUNG 2 IN Y SPEICHERN (WKS)"));
            #endregion

            #region programmieren des NV um den Winkel

            liste.Add(string.Format(nbfi, "M{0} ; TASTER AUS", Config.globalConfigProbeSinumerik.TasterEinschaltenMCode + 1));

            if (MHome != "")
            {
                liste.Add(string.Format(nbfi, MHome));
            }

            // Nominal direction from bore 1 to bore 2 taken from the data, rounded to the
            // configured number of decimals. For example 45.0 for centres (10,10) and (110,110).
            double winkel_G0_wieNV_Z_Versatz = Math.Round(gesamtWinkelBeiderBohrungen(mydaten_Bohr1, mydaten_Bohr2), DatenModell.globalConfigSystem.AnzahlKommastellenBeiMilimeter);


            liste.Add(string.Format(nbfi, ";Berechnung"));

            // Differences are bore 1 minus bore 2. The measured direction angle _ANG and the
            // distance _DIST are computed on the controller from these.
            liste.Add(string.Format(nbfi, "_A = _XP1-_XP2 ;DIF A"));
            liste.Add(string.Format(nbfi, "_B = _YP1-_YP2 ;DIF B"));
            liste.Add(string.Format(nbfi, "_ANG =180- ATAN2(_B,_A) ;WINKEL"));
            liste.Add(string.Format("_DIST=SQRT((_A*_A)+(_B*_B))"));

            // Sets the Z rotation of offset index Correction_KNUM % 100 to minus the measured
            // angle minus the nominal angle. For example, KNUM 1 and nominal −30 give
            // "$P_UIFR[1,Z,RT]=-_ANG-(-30)". The parentheses keep a negative nominal value valid.
            liste.Add(string.Format(nbfi, "$P_UIFR[{0},Z,RT]=-_ANG-({1})", Correction_KNUM % 100, winkel_G0_wieNV_Z_Versatz));
            // Reselecting the G5xx offset activates the new rotation before the offset origin is
            // probed.
            liste.AddRange(callGCorrection(Correction_KNUM));
            #endregion programmieren des NV um den Winkel

            #region linke Bohrung als NV einmessen

            // This is the same object as mydaten_Bohr1, so setting IsNPV true here also changes
            // the object the caller passed in.
            DatenImpl.DatenTchSinu977_Circular mydaten_NV = mydaten_With2Bores.daten_Bohr1;
            double z_G0_NV = mydaten_Bohr1.Messpunkte[0].SicherheitsEbene + mydaten_Bohr1.Messpunkte[0].Werkstueck.Zmax;
            double x_NV = mydaten_Bohr1.X_Mitte_mm;
            double y_NV = mydaten_Bohr1.Y_Mitte_mm;
            double z_NV = mydaten_Bohr1.Z_Mitte_mm;
            mydaten_NV.IsNPV = true;

            liste.Add(";LINKE BOHRUNG ALS NV");
            // The fine translation in X/Y is preset to the nominal centre of bore 1. Reselecting
            // the offset afterwards makes X0 Y0 point at that centre in the rotated frame.
            liste.Add(string.Format(nbfi, "$P_UIFR[{0},X,FI]={1}", Correction_KNUM % 100, Math.Round(x_NV, DatenModell.globalConfigSystem.AnzahlKommastellenBeiMilimeter)));
            liste.Add(string.Format(nbfi, "$P_UIFR[{0},Y,FI]={1}", Correction_KNUM % 100, Math.Round(y_NV, DatenModell.globalConfigSystem.AnzahlKommastellenBeiMilimeter)));
            liste.AddRange(callGCorrection(Correction_KNUM));

            liste.Add(string.Format(nbfi, "M{0} ; TASTER EIN", Config.globalConfigProbeSinumerik.TasterEinschaltenMCode));
            liste.Add(string.Format(nbfi, "M23 ; G1 FAHREN OHNE SPINDELDREHZAHL"));
            liste.Add(string.Format(nbfi, "G4 F1"));
            // Moves with probing active to X0 Y0 of the corrected offset, which is the expected
            // bore centre. A trigger on this move jumps to _FEHLER.
            liste.Add(string.Format(nbfi, "MEAS=1 G1 X0 Y0 F500 ; AUF BOHRUNGMITTE FAHREN"));
            liste.Add(string.Format(nbfi, "STOPRE"));
            liste.Add(string.Format(nbfi, "IF ($AC_MEA[1]==1) GOTOF _FEHLER"));

            liste.AddRange(ApproachZ_G1(z_NV, 500));

            liste.Add(string.Format(nbfi, "IF ($AC_MEA[1]==1) GOTOF _FEHLER"));//Taster m1 in Sicherheitseben nach unten verfahren
            // Because IsNPV is now true, this CYCLE977 line carries Correction_KNUM and corrects
            // the offset origin to the measured centre.
            liste.Add(zyklusZeile_Up27_BohrCYCLE977(mydaten_NV));
            liste.AddRange(Rapid_ZRetract(z_G0_NV));
            // Selecting the offset again after the cycle makes the corrected values active for the
            // following program.
            liste.AddRange(callGCorrection(Correction_KNUM));
            #endregion

            #region fehlerfall

            // Block search lands here as well. The retract uses the second bore's X/Y even though
            // the probe last worked at bore 1.
            liste.Add(string.Format(nbfi, "_CONT_1:"));
            liste.AddRange(cycleFooter(x2, y2, z_G0_2));

            // The error block is skipped in normal flow; the GOTOF _FEHLER jumps switch the probe
            // off and show a message.
            liste.Add(string.Format(nbfi, "GOTOF _CONT_2"));
            liste.Add(string.Format(nbfi, "_FEHLER:"));
            liste.Add(string.Format(nbfi, "M{0} ; TASTER AUS", Config.globalConfigProbeSinumerik.TasterEinschaltenMCode + 1));

            liste.Add(string.Format(nbfi, "MSG(\"TASTER HAT IM SICHEREN POSITIONIEREN GESCHALTET\")"));
            liste.Add(string.Format(nbfi, "_CONT_2:"));
            #endregion

            liste.Add(NPrefix + " ;OPERATION_END");
            return liste.ToArray();
        }


        /// <summary>
        /// Returns the direction from bore 1 to bore 2 in degrees, measured from the +X axis by
        /// Math.Atan2 and so within −180 to 180. Example: (10,10) to (110,110) gives Atan2(100,100)
        /// = 45°. Identical centres give 0.
        /// </summary>
        private static double gesamtWinkelBeiderBohrungen(DatenImpl.DatenTchSinu977_Circular mydaten_Bohr1, DatenImpl.DatenTchSinu977_Circular mydaten_Bohr2)
        {
            double x1 = mydaten_Bohr1.X_Mitte_mm;
            double x2 = mydaten_Bohr2.X_Mitte_mm;
            double y1 = mydaten_Bohr1.Y_Mitte_mm;
            double y2 = mydaten_Bohr2.Y_Mitte_mm;

            double on = x2 - x1;
            double gegen = y2 - y1;

            double winkeldifferenzMaschi_links_DresClockWise =                               //ungültige Winkelmaße vermeiden
                180 * Math.Atan2(gegen, on) / Math.PI;

            return winkeldifferenzMaschi_links_DresClockWise;

        }
        /// <summary>
        /// Angle measurement with CYCLE998 between two points. Unlike the other generators it
        /// writes no error-handling blocks.
        /// </summary>
        private static string[] createAngleMeasurement_998(DatenImpl.DatenTchSinu998_Angle2Points mydaten)
        {
            List<string> listeZyklen = new List<string>();

            // The start point lies Anfahrlaenge_mm out from the first surface point along its
            // normal. For example X 50 + 5 × 1 = 55; Z is offset the same way for the G1 target.
            double z_G0 = mydaten.Messpunkte[0].SicherheitsEbene + mydaten.Messpunkte[0].Werkstueck.Zmax;
            //gleiche Werte über SL - bzw aus Punktdaten holen
            double x_G0 = mydaten.Messpunkte[0].X_FlächenPunktRelInMillimeter + mydaten.Messpunkte[0].Anfahrlaenge_mm * mydaten.Messpunkte[0].X_NormVector_Rel;
            double y_G0 = mydaten.Messpunkte[0].Y_FlächenPunktRelInMillimeter + mydaten.Messpunkte[0].Anfahrlaenge_mm * mydaten.Messpunkte[0].Y_NormVector_Rel;
            double z_G1 = mydaten.Messpunkte[0].Z_FlächenPunktRelInMillimeter + mydaten.Messpunkte[0].Anfahrlaenge_mm * mydaten.Messpunkte[0].Z_NormVector_Rel;//z_G0 will ich hier nicht für GOTO verwenden, deswegen krümmer z_G1

            // The axis letter comes from the last digit of S_MA, e.g. 12 gives 2 and Y; that digit
            // must be 1 to 3.
            listeZyklen.Add(NPrefix + " ;OPERATION_BEGINN CYCLE998 " + MA_Achsen[mydaten.S_MA % 10] + " WINKEL MESSEN ");
            listeZyklen.AddRange(cycleHeader(x_G0, y_G0, z_G0));
            listeZyklen.AddRange(ApproachZ_G1(z_G1, default_FeedRate));


            if (!cycleUpVersion2_7)
            {
                listeZyklen.AddRange(cycleBeginn(mydaten.S_PRNUM));
                string line = NPrefix + MVAR_Prefix + mydaten.S_MVAR;
                line += SETVAL_Prefix + mydaten.S_SETVAL.ToString(nbfi);
                line += STA1_Prefix + mydaten.S_STA1.ToString(nbfi);
                line += MA_Prefix + mydaten.S_MA;
                // S_ID is nullable and must hold a value. It is rounded to three decimals.
                line += ID_Prefix + Math.Round(mydaten.S_ID.Value, decimals).ToString(nbfi);//Werkstückdurchmesser
                // Work-offset measurement writes Correction_KNUM and the configured rotary-axis
                // target as _RA; otherwise both are 0.
                if (mydaten.IsNPV)
                {
                    line += CorrectionPrefix_KNUM + Correction_KNUM;
                    line += RA_Prefix + Config.globalConfigProbeSinumerik.RA_Korrekturziel_DrehungRundachse;
                }
                else
                {
                    line += CorrectionPrefix_KNUM + 0;
                    line += RA_Prefix + 0;//Nullpunktversatz
                }
                line += FA_Prefix + mydaten.S_FA.ToString(nbfi);
                line += MaxSafePrefix_TSA + mydaten.S_TSA.ToString(nbfi);

                if (EVNUM_Speichernr != 0)
                {
                    line += EVNUM_Prefix + EVNUM_Speichernr;
                }
                listeZyklen.Add(line);
                listeZyklen.Add(string.Format(NPrefix + " CYCLE998"));
            }
            else
            {
                // New syntax: the _RA slot always gets the configured value, whether or not IsNPV
                // is set. The KNUM slot is filled only for IsNPV.
                string line = NPrefix + " CYCLE998(" + mydaten.S_MVAR + ",";
                if (mydaten.IsNPV)
                {//Aus Nullpunkt Versatz
                    line += Correction_KNUM;
                }
                line += ",";
                line += Config.globalConfigProbeSinumerik.RA_Korrekturziel_DrehungRundachse + ",";//irrelevant bei ohne Rundachse!
                line += mydaten.S_PRNUM + ",";
                line += mydaten.S_SETVAL.ToString(nbfi) + ",";
                line += mydaten.S_STA1.ToString(nbfi) + ",";
                line += ",";//_STA2
                line += mydaten.S_FA.ToString(nbfi) + ",";
                line += mydaten.S_TSA.ToString(nbfi) + ",";
                line += mydaten.S_MA + ",";
                line += mydaten.S_MD + ",";
                line += Math.Round(mydaten.S_ID.Value, decimals).ToString(nbfi) + ",";//Werkstückdurchmesser
                // Four empty slots precede _NMSP. The _ST slot after it is left empty without
                // quotes.
                line += ",,,,";
                line += NumberSamePos_NMSP + ",";
                line += ",";//_ST
                line += Config.globalConfigProbeSinumerik.DMODE_Displaymode + ",";
                line += Config.globalConfigProbeSinumerik.AMODE_AlternativmodeTol + ")";
                listeZyklen.Add(line);
            }
            // Protocol lines read the angle results from _OVR[0], [4], [16] and [20].
            if (!mydaten.IsNPV)
            {
                listeZyklen.Add(NPrefix + " ;Protokoll");
                listeZyklen.Add(string.Format(nbfi, NPrefix + " WRITE(" + errorPrefix + ",\"_N_" + ProtokollName + "\"<<_COUNTER<<\"_MPF\", \"[" + messProtokollCounter.ToString() + "]Sollwert WINKEL 1 ACHSE = \" << _OVR [0] <<\"; Differenz Winkel = \"  << _OVR [16])"));
                listeZyklen.Add(string.Format(nbfi, NPrefix + " WRITE(" + errorPrefix + ",\"_N_" + ProtokollName + "\"<<_COUNTER<<\"_MPF\", \"[" + messProtokollCounter.ToString() + "]Istwert WINKEL 1 ACHSE = \" << _OVR [4] <<\"; Korrekturwert Winkel = \"  << _OVR [20])"));

            }
            listeZyklen.AddRange(cycleFooter(x_G0, y_G0, z_G0));
            if (!mydaten.IsNPV)
            {
                messProtokollCounter++;
            }
            else
            {
                listeZyklen.AddRange(callGCorrection(Correction_KNUM));
            }
            listeZyklen.Add(NPrefix + " ;OPERATION_END");
            return listeZyklen.ToArray();
        }

        /// <summary>
        /// Erstellt den Standard-Cycle-Header
        /// </summary>
        /// <param name="xG0"></param>
        /// <param name="yG0"></param>
        /// <param name="zG0"></param>
        /// <returns></returns>
        private static IEnumerable<string> cycleHeader(double xG0, double yG0, double zG0)
        {
            // The lines of the Sinumerik header template are copied one by one, with #XRAP, #YRAP
            // and #ZRAP replaced by the rounded start coordinates. Lines without placeholders pass
            // unchanged. For example, with 2 configured decimals, 12.3456 becomes "12.35".
            string[] zeilen = VorlagenTexte.VorlagenListe.Liste.getText(Modell.PPS.Sinumerik, Modell.VorlagenArt.ZyklenHeader);
            List<string> QS = new List<string>();
            foreach (var zeile in zeilen)
            {
                string line = zeile;
                if (line.Contains("#XRAP"))
                {
                    line = line.Replace("#XRAP", Math.Round(xG0, DatenModell.globalConfigSystem.AnzahlKommastellenBeiMilimeter).ToString(nbfi));
                }
                if (line.Contains("#YRAP"))
                {
                    line = line.Replace("#YRAP", Math.Round(yG0, DatenModell.globalConfigSystem.AnzahlKommastellenBeiMilimeter).ToString(nbfi));
                }
                if (line.Contains("#ZRAP"))
                {
                    line = line.Replace("#ZRAP", Math.Round(zG0, DatenModell.globalConfigSystem.AnzahlKommastellenBeiMilimeter).ToString(nbfi));
                }
                QS.Add(line);
            }
            return QS;
        }

        /// <summary>
        /// ENDEZeile des Zyklus die verwendet wird für den Zurückziehvorgang des Messsystems
        /// </summary>
        /// <param name="xG0">X Wert für G0 Fahrbewegung</param>
        /// <param name="yG0">Y Wert für G0 Fahrbewegung</param>
        /// <param name="zG0">Z Wert für G0 Fahrbewegung</param>
        /// <returns>NC-Code des Fahrbewegungsblocks</returns>
        private static IEnumerable<string> cycleFooter(double xG0, double yG0, double zG0)
        {
            // Same substitution as cycleHeader but on the footer template, so the probe retracts
            // to the coordinates passed in.
            string[] zeilen = VorlagenTexte.VorlagenListe.Liste.getText(Modell.PPS.Sinumerik, Modell.VorlagenArt.ZyklenFooter);
            List<string> QS = new List<string>();
            foreach (var zeile in zeilen)
            {
                string line = zeile;
                if (line.Contains("#XRAP"))
                {
                    line = line.Replace("#XRAP", Math.Round(xG0, DatenModell.globalConfigSystem.AnzahlKommastellenBeiMilimeter).ToString(nbfi));
                }
                if (line.Contains("#YRAP"))
                {
                    line = line.Replace("#YRAP", Math.Round(yG0, DatenModell.globalConfigSystem.AnzahlKommastellenBeiMilimeter).ToString(nbfi));
                }
                if (line.Contains("#ZRAP"))
                {
                    line = line.Replace("#ZRAP", Math.Round(zG0, DatenModell.globalConfigSystem.AnzahlKommastellenBeiMilimeter).ToString(nbfi));
                }
                QS.Add(line);
            }
            return QS;
        }


        private static string[] errorHandling()
        {
            // During block search, execution jumps over the trigger check to _CONT. Otherwise a
            // set trigger flag jumps to _ERROR. STOPRE follows the label.
            var liste = new List<string>
            {
                NPrefix + " IF $P_SEARCH == TRUE GOTOF _CONT",
                NPrefix + " IF $AC_MEA[1] == 1 GOTOF _ERROR",
                NPrefix + " _CONT:",
                NPrefix + " STOPRE"
            };
            return liste.ToArray();
        }

        private static List<string> callGCorrection(int NvNummer)
        {
            string nvAnwahl = "";
            // Only NvNummer % 10000 counts. 1 to 4 give G54 to G57, 5 to 9 give G505 to G509, and
            // 9000 gives a comment that keeps the active offset. For example 10003 gives 3 and
            // G56. Any other value leaves the selection empty, so the block is just "N ".
            int lastThreeNr = NvNummer % 10000;
            if (lastThreeNr == 1)
            {
                nvAnwahl = "G54";
            }
            if (lastThreeNr == 2)
            {
                nvAnwahl = "G55";
            }
            if (lastThreeNr == 3)
            {
                nvAnwahl = "G56";
            }
            if (lastThreeNr == 4)
            {
                nvAnwahl = "G57";
            }
            if (lastThreeNr == 5)
            {
                nvAnwahl = "G505";
            }
            if (lastThreeNr == 6)
            {
                nvAnwahl = "G506";
            }
            if (lastThreeNr == 7)
            {
                nvAnwahl = "G507";
            }
            if (lastThreeNr == 8)
            {
                nvAnwahl = "G508";
            }
            if (lastThreeNr == 9)
            {
                nvAnwahl = "G509";
            }
            if (lastThreeNr == 9000)
            {//G500 aktiv
                nvAnwahl = " ; aktueller NP";
            }
            List<string> liste = new List<string>()
            {//Kommentar: Hier keine Additivverschiebungen
                NPrefix + " " + nvAnwahl //N-Anwahl
            };
            return liste;
        }
        private static List<string> cycleBeginn(int PRNUM)
        {
            List<string> liste = new List<string>();
            // Old-syntax parameter header, e.g. "N _VMS=0 _NMSP=1 _PRNUM=1". It must come before
            // the assignment block it belongs to.
            liste.Add(string.Format(nbfi, NPrefix + SlowRatePrefix_VMS + "{0}" + SamplesPrefix_NMSP + "{1}" + ProbeNumPrefix_PRNUM + "{2}", default_VMS, NumberSamePos_NMSP, PRNUM));
            return liste;
        }

        /// <summary>
        ///resultierender NP 
        /// </summary>
        /// <param name="nullpunktNummer"></param>
        public static string[] CyclDef_Evnum(string nullpunktNummer)
        {
            List<string> liste = new List<string>();
            // int.Parse throws FormatException for text that is not an integer. "5" yields the
            // block "N G17 _EVNUM=5 _K=1".
            int NV = int.Parse(nullpunktNummer);
            double K = 1;
            liste.AddRange(Initialize(NV, K));
            return liste.ToArray();
        }

        /// <summary>
        /// Initsierung, um harte Nullpunktverschiebungen , settable Fuames und additiver koordinatensysteme zu nullen
        /// </summary>
        /// <param name="EVNUM">Erfahrungswert-Nummer</param>
        /// <param name="K">Wichtungsfaktor</param>
        /// <returns></returns>
        private static List<string> Initialize(int EVNUM, double K)
        {
            List<string> liste = new List<string>();
            // One block that selects G17 and sets the store number and weighting together.
            liste.Add(string.Format(nbfi, NPrefix + " G17" + EVNUM_Prefix + "{0}" + K_Prefix + "{1}", EVNUM, K));
            return liste;
        }

        /// <summary>
        /// G0-Line
        /// </summary>
        /// <param name="x_G0"></param>
        /// <param name="y_G0"></param>
        private static List<string> RapidXY(double x_G0, double y_G0)
        {
            List<string> liste = new List<string>();
            // Rapid in X/Y only, rounded to three decimals, e.g. "N G0 X12.346 Y-4.5".
            liste.Add(string.Format(nbfi, NPrefix + " G0 X{0} Y{1}", Math.Round(x_G0, decimals), Math.Round(y_G0, decimals)));
            return liste;
        }

        /// <summary>
        /// G0-Line
        /// </summary>
        private static List<string> Rapid_ZRetract(double z_retract)
        {
            List<string> liste = new List<string>();
            // Rapid in Z only, rounded to three decimals.
            liste.Add(string.Format(nbfi, NPrefix + " G0 Z{0}", Math.Round(z_retract, decimals)));
            return liste;
        }

        /// <summary>
        /// fahrung auf angegebenen Punkt
        /// </summary>
        /// <param name="zielPunkt_G1"></param>
        /// <returns></returns>
        private static List<string> Move(Punkt3D zielPunkt_G1)
        {
            List<string> liste = new List<string>();
            // A probing G1 to all three coordinates with no feed word, followed by STOPRE so later
            // checks see the state after the move.
            liste.Add(string.Format(nbfi, NPrefix + " MEAS=1 G1 X{0} Y{1} Z{2}", Math.Round(zielPunkt_G1.X, decimals), Math.Round(zielPunkt_G1.Y, decimals), Math.Round(zielPunkt_G1.Z, decimals)));
            liste.Add(NPrefix + " STOPRE");
            return liste;
        }

        /// <summary>
        /// G1 mit MEAS und STOPRE
        /// </summary>
        private static List<string> ApproachXY(Punkt3D zielPunkt_G1, double FeedRate)
        {
            List<string> liste = new List<string>();
            // A probing G1 in X/Y with an explicit feed, followed by STOPRE.
            liste.Add(string.Format(nbfi, NPrefix + " MEAS=1 G1 X{0} Y{1}" + FeedRatePrefix + "{2}", Math.Round(zielPunkt_G1.X, decimals), Math.Round(zielPunkt_G1.Y, decimals), FeedRate));
            liste.Add(NPrefix + " STOPRE");
            return liste;
        }

        /// <summary>
        /// G1 mit MEAS und STOPRE
        /// </summary>
        private static List<string> ApproachZ_G1(double z_G1, double FeedRate)
        {
            List<string> liste = new List<string>();
            // The output has a double space before F because FeedRatePrefix starts with a space.
            // For example 12.34567 at 300 gives "N MEAS=1 G1 Z12.346  F300". STOPRE follows, so
            // the next $AC_MEA check sees the result of this move.
            liste.Add(string.Format(nbfi, NPrefix + " MEAS=1 G1 Z{0} " + FeedRatePrefix + "{1}", Math.Round(z_G1, decimals), FeedRate));
            liste.Add(NPrefix + " STOPRE");
            return liste;
        }

        /// <summary>
        /// G0 mit MEAS
        /// </summary>
        private static List<string> ApproachZ_G0(double z_G0)
        {
            List<string> liste = new List<string>();
            // A probing rapid in Z without STOPRE.
            liste.Add(string.Format(nbfi, NPrefix + " MEAS=1 G0 Z{0}", Math.Round(z_G0, decimals)));
            return liste;
        }

        /// <summary>
        /// Returns the text of an NC alignment subroutine that reads the R10 to R13 centres written
        /// by the R-register two-bore sequence. The X distance is the sum of the absolute X values
        /// and the Y difference is taken as an absolute value. R21 = ATAN2(R19,R20) is negated
        /// depending on whether the first Y is larger or smaller than the second. Offset 1 is then
        /// rotated about Z by R21 and M17 returns.
        /// </summary>
        private static string[] saveTheTwoHoleCalculationCycle()
        {
            List<string> liste = new List<string>();
            liste.Add(string.Format(nbfi, "N10"));
            liste.Add(string.Format(nbfi, ";PROC AUSRICHTEN(REAL _B1_MITTE_X,REAL _B1_MITTE_Y,REAL _B2_MITTE_X,REAL _B2_MITTE_Y)"));
            liste.Add(string.Format(nbfi, ";R16, R17, R18, R19, R20, R21, R22, R23, R24,R25"));
            liste.Add(string.Format(nbfi, ""));
            liste.Add(string.Format(nbfi, "R25=$P_GG[8]"));
            liste.Add(string.Format(nbfi, ""));
            liste.Add(string.Format(nbfi, "R17=R11 ; Y ACHSE MITTE POS 1"));
            liste.Add(string.Format(nbfi, "R18=R13 ; Y ACHSE MITTE POS 2"));
            liste.Add(string.Format(nbfi, ""));
            liste.Add(string.Format(nbfi, "R22=ABS(R10)"));
            liste.Add(string.Format(nbfi, "R23=ABS(R12)"));
            liste.Add(string.Format(nbfi, "R24=R22+R23"));
            liste.Add(string.Format(nbfi, "R16=R24 ;X ABSTAND"));
            liste.Add(string.Format(nbfi, ""));
            liste.Add(string.Format(nbfi, "R20=ABS(R16)"));
            liste.Add(string.Format(nbfi, "R19=ABS(R17-R18)"));
            liste.Add(string.Format(nbfi, ""));
            liste.Add(string.Format(nbfi, "IF R16>=0"));
            liste.Add(string.Format(nbfi, "    IF R17<=R18"));
            liste.Add(string.Format(nbfi, "    R21=ATAN2(R19,R20)"));
            liste.Add(string.Format(nbfi, "    ELSE"));
            liste.Add(string.Format(nbfi, "    R21=ATAN2(R19,R20)"));
            liste.Add(string.Format(nbfi, "    R21=R21*(-1)"));
            liste.Add(string.Format(nbfi, "    ENDIF"));
            liste.Add(string.Format(nbfi, "ELSE"));
            liste.Add(string.Format(nbfi, "    IF R17>=R18"));
            liste.Add(string.Format(nbfi, "    R21=ATAN2(R19,R20)"));
            liste.Add(string.Format(nbfi, "    ELSE"));
            liste.Add(string.Format(nbfi, "    R21=ATAN2(R19,R20)"));
            liste.Add(string.Format(nbfi, "    R21=R21*(-1)"));
            liste.Add(string.Format(nbfi, "    ENDIF"));
            liste.Add(string.Format(nbfi, "ENDIF"));
            liste.Add(string.Format(nbfi, ""));
            liste.Add(string.Format(nbfi, "MSG(\"WERT Z - ROT = \"<<R21)"));
            liste.Add(string.Format(nbfi, "STOPRE"));
            liste.Add(string.Format(nbfi, "$P_UIFR[1]=$P_UIFR[1]:CROT(Z,R21)"));
            liste.Add(string.Format(nbfi, "M17"));
            return liste.ToArray();
        }

    }
    #endregion
}
