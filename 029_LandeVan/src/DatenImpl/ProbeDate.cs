/*
 * Defines the parameter objects for the measuring cycles, one class per cycle, plus two small
 * interfaces. Each constructor seeds its fields from the static config classes, so each object
 * keeps the defaults that were in effect when it was created. Several classes pack mode flags into
 * the decimal digits of S_MVAR and expose them through properties: the units digit holds the basic
 * mode, the hundreds digit IsNPV, and the thousands digit either HatSchutzzone or the count of 3
 * or 4. IHaveZirkularDaten gives one view of start angle, step and count over classes that store
 * them differently.
 */
using DatenModell;
using GlobalConfiguration;
using ZENLELIN.BaseGeo;
using System.Collections.Generic;
using LandeVan.Config;

namespace LandeVan.DatenImpl
{
    /// <summary>
    /// Messzyklus 425
    /// </summary>
    partial class DatenTchProbe425 : IDatenTchProbe, IHaveSolids
    {
        public double StartPunkteErsteAchse;
        public double StartPunktZweiteAchse;
        public double SollLaenge;
        public double VersatzZweiteMessung;
        public double MessHoehe;
        public double SichereHoehe;
        public double SicherheitsAbstand;
        /// <summary>
        /// Taken in the constructor from the shared globalConfigProbe, not from
        /// globalConfigProbe425.
        /// </summary>
        public short FahrenAufSichereHoehe;
        public int MessAchse;
        /// <summary>
        /// Not seeded from globalConfigProbe425, even though that class has fields of the same
        /// names, so both limits start at 0 until the caller sets them.
        /// </summary>
        public double GroestMass;
        public double KleinstMass;
        public short Messprotokoll;
        public short ProgrammStoppBeiFehler;
        public string Werkzeugnummer;
        /// <summary>
        /// anfahrweg_mm goes straight into SicherheitsAbstand. The remaining values come from the
        /// config classes as they stand at this moment, so a later readConfig does not change an
        /// object already created.
        /// </summary>
        public DatenTchProbe425(double anfahrweg_mm)
        {
            SicherheitsAbstand = anfahrweg_mm;
            FahrenAufSichereHoehe = globalConfigProbe.FahrenAufSichereHoehe;

            Werkzeugnummer = globalConfigProbe425.Werkzeugnummer;
            ProgrammStoppBeiFehler = globalConfigProbe425.ProgrammStoppBeiFehler;
            Messprotokoll = globalConfigProbe425.Messprotokoll;
        }
        /// <summary>
        /// Exposes myMesspunkte itself, so callers share, and can replace, the same list object
        /// rather than a copy.
        /// </summary>
        public List<MesspunktVisi> Messpunkte { get => myMesspunkte; set => myMesspunkte = value; }
    }
    /// <summary>
    /// Messzyklus 426
    /// </summary>
    partial class DatenTchProbe426 : IDatenTchProbe, IHaveSolids
    {
        public double ErsterPunktErsteAchse;
        public double ErsterPunktZweiteAchse;
        public double ZweiterPunktErsteAchse;
        public double ZweiterPunktZweiteAchse;
        public double SollLaenge;
        public double MessHoehe;
        public double SichereHoehe;
        public double SicherheitsAbstand;
        public short FahrenAufSichereHoehe;
        public int MessAchse;
        public double GroestMass;
        public double KleinstMass;
        public short Messprotokoll;
        public short ProgrammStoppBeiFehler;
        public string Werkzeugnummer;

        /// <summary>
        /// Seeds like DatenTchProbe425: approach distance, the shared height flag, then tool
        /// number, stop flag and protocol from globalConfigProbe426.
        /// </summary>
        public DatenTchProbe426(double anfahrweg_mm)
        {
            SicherheitsAbstand = anfahrweg_mm;
            FahrenAufSichereHoehe = globalConfigProbe.FahrenAufSichereHoehe;

            Werkzeugnummer = globalConfigProbe426.Werkzeugnummer;
            ProgrammStoppBeiFehler = globalConfigProbe426.ProgrammStoppBeiFehler;
            Messprotokoll = globalConfigProbe426.Messprotokoll;
        }
        public List<MesspunktVisi> Messpunkte { get => myMesspunkte; set => myMesspunkte = value; }
    }
    /// <summary>
    /// Messzyklus 427
    /// </summary>
    partial class DatenTchProbe427 : IDatenTchProbe, IHaveSolids
    {
        public double ErsterPunktErsteAchse;
        public double ErsterPunktZweiteAchse;
        public double MessHoehe;
        public double SichereHoehe;
        public double SicherheitsAbstand;
        public short FahrenAufSichereHoehe;
        public int MessAchse;
        public int VerfahrRichtung;
        public double GroestMass;
        public double KleinstMass;
        public short Messprotokoll;
        public short ProgrammStoppBeiFehler;
        public string Werkzeugnummer;

        /// <summary>
        /// Same pattern with globalConfigProbe427; VerfahrRichtung and MessAchse are left at 0 for
        /// the caller.
        /// </summary>
        public DatenTchProbe427(double anfahrweg_mm)
        {
            SicherheitsAbstand = anfahrweg_mm;
            FahrenAufSichereHoehe = globalConfigProbe.FahrenAufSichereHoehe;

            Werkzeugnummer = globalConfigProbe427.Werkzeugnummer;
            ProgrammStoppBeiFehler = globalConfigProbe427.ProgrammStoppBeiFehler;
            Messprotokoll = globalConfigProbe427.Messprotokoll;
        }
        public List<MesspunktVisi> Messpunkte { get => myMesspunkte; set => myMesspunkte = value; }
    }
    /// <summary>
    /// Messzyklus 431
    /// </summary>
    partial class DatenTchProbe431 : IDatenTchProbe, IHaveSolids
    {
        /// <summary>
        /// Three points with three coordinates each; none are seeded, so all nine start at 0.
        /// </summary>
        public double ErsterPunktErsteAchse;
        public double ErsterPunktZweiteAchse;
        public double ErsterPunktDritteAchse;
        public double ZweiterPunktErsteAchse;
        public double ZweiterPunktZweiteAchse;
        public double ZweiterPunktDritteAchse;
        public double DritterPunktErsteAchse;
        public double DritterPunktZweiteAchse;
        public double DritterPunktDritteAchse;
        public double SichereHoehe;
        public double SicherheitsAbstand;
        public short Messprotokoll;
        /// <summary>
        /// Takes no height flag from globalConfigProbe, only the approach distance and
        /// Messprotokoll.
        /// </summary>
        public DatenTchProbe431(double anfahrweg_mm)
        {
            SicherheitsAbstand = anfahrweg_mm;
            Messprotokoll = globalConfigProbe431.Messprotokoll;
        }
        public List<MesspunktVisi> Messpunkte { get => myMesspunkte; set => myMesspunkte = value; }
    }
    /// <summary>
    /// Messzyklus 444
    /// </summary>
    partial class DatenTchProbe444 : IDatenTchProbe, IHaveSolids
    {
        public double XersteAchse;
        public double YersteAchse;
        public double ZersteAchse;
        public double NormaleHauptAchse;
        public double NormaleNebenAchse;
        public double NormaleWkzgAchse;
        public double SichereHoehe;
        public double SicherheitsAbstand;
        public double ToleranzMin;
        public double ToleranzMax;
        public short ProgrammStoppBeiFehler;
        /// <summary>
        /// Maps TolleranzPlus to ToleranzMax and TolleranzMinus to ToleranzMin, so with the config
        /// defaults the band runs from -1 to +1; no height flag is copied.
        /// </summary>
        public DatenTchProbe444(double anfahrweg_mm)
        {
            SicherheitsAbstand = anfahrweg_mm;
            ToleranzMax = globalConfigProbe444.TolleranzPlus;
            ToleranzMin = globalConfigProbe444.TolleranzMinus;
            ProgrammStoppBeiFehler = globalConfigProbe444.ProgrammStoppBeiFehler;
        }
        public List<MesspunktVisi> Messpunkte { get => myMesspunkte; set => myMesspunkte = value; }
    }
    /// <summary>
    /// Messzyklus 460
    /// </summary>
    class DatenTchProbe460 : IDatenTchProbe
    {
        public double KugelRadius;
        public double SicherheitsAbstand;
        public short FahrenAufSichereHoehe;
        public double BezugsWinkel;
        public short LaengeKalibrieren;
        public double BezugsPunkt;
        public short AnzahlPunkte3DKal;
        /// <summary>
        /// Field initializer 4 with no config lookup; unlike the other cycle classes, this one
        /// implements only IDatenTchProbe and has no Messpunkte list.
        /// </summary>
        public short AnzahlAbtastungen = 4;
        public DatenTchProbe460(double anfahrweg_mm)
        {
            SicherheitsAbstand = anfahrweg_mm;
            FahrenAufSichereHoehe = globalConfigProbe.FahrenAufSichereHoehe;
        }
    }
}
namespace LandeVan.DatenImpl
{
    internal partial class DatenTchSinu961 : IDatenTchProbe, IHaveSolids
    {
        public int S_MVAR;
        
        /// <summary>
        /// S_KNUM, S_ID, S_MCBIT, _DMODE and _AMODE are nullable and start null, so they can hold
        /// no value at all, distinct from 0; S_NMSP alone gets a non-zero initializer.
        /// </summary>
        public int? S_KNUM;
        public int S_PRNUM;
        public int S_NMSP = 1;
        public List<MesspunktVisi> Messpunkte { get => myMesspunkte; set => myMesspunkte = value; }
        
        public double S_SETV0;
        public double S_SETV1;
        public double S_SETV2;
        public double S_SETV3;
        public double S_SETV4;
        public double S_SETV5;
        public double S_SETV6;
        public double S_SETV7;
        public double S_SETV8;
        public double S_SETV9;

        public double S_STA1;
        public double S_INCA;

        public double? S_ID;
        public double S_FA;
        public double S_TSA;
        public int? S_MCBIT;
        public int? _DMODE;
        public int? _AMODE;
        /// <summary>
        /// Seeds nothing, unlike the other S_ classes: S_PRNUM and S_TSA stay 0 rather than taking
        /// the config defaults.
        /// </summary>
        public DatenTchSinu961()
        {
        }
    }
    /// <summary>
    /// Adds a centre point and circular-pattern properties on top of DatenTchSinu977. StartWinkel
    /// reads and writes the inherited S_STA1. WinkelSchritt and AnzahlAntastungen are plain
    /// properties defaulting to 90 and 4 and, unlike in DatenTchSinu979, do not touch S_MVAR.
    /// </summary>
    internal class DatenTchSinu977_Circular : DatenTchSinu977, IHaveZirkularDaten
    {
        public double X_Mitte_mm;
        public double Y_Mitte_mm;
        public double Z_Mitte_mm;

        public double StartWinkel { get => S_STA1; set => S_STA1 = value; }
        public double WinkelSchritt { get; set; } = 90;
        public short AnzahlAntastungen { get; set; } = 4;
    }
    internal partial class DatenTchSinu977_From2CircularBoreNV : IDatenTchProbe, IHaveSolids
    {
        public List<MesspunktVisi> Messpunkte { get => myMesspunkte; set => myMesspunkte = value; }
        
        /// <summary>
        /// Two independent objects created along with the containing object. Each runs the
        /// DatenTchSinu977 constructor and so takes its own copy of the probe number and S_TSA
        /// defaults.
        /// </summary>
        public DatenTchSinu977_Circular daten_Bohr1 = new DatenTchSinu977_Circular();
        public DatenTchSinu977_Circular daten_Bohr2 = new DatenTchSinu977_Circular();
    }
    internal partial class DatenTchSinu977 : IDatenTchProbe, IHaveSolids
    {
        
        public int S_PRNUM; //Tastersystemparametersatznummer
        /// <summary>
        /// Private setter: outside this class the code changes only through MVAR_Mode and IsNPV,
        /// each of which edits a single decimal digit.
        /// </summary>
        public int S_MVAR { get; private set; }
        /// <summary>
        /// The units digit holds the basic mode. The setter subtracts the current units digit and
        /// adds the new value, leaving the other digits alone: 104 set to NUT (3) gives 104 - 4 + 3
        /// = 103. This relies on every enum value staying below 10. At S_MVAR 0 the getter returns
        /// 0, which is no named MVAR_Basicmodes member.
        /// </summary>
        public MVAR_Basicmodes MVAR_Mode { get => (MVAR_Basicmodes)(S_MVAR % 10); set { if ((int)value != S_MVAR % 10) { S_MVAR -= S_MVAR % 10; S_MVAR += (int)value; } } }
        /// <summary>
        /// True only when the hundreds digit is exactly 1. The setter adds or subtracts 100 only
        /// when the value actually changes: 5 set to true becomes 105, and set back to false gives
        /// 5 again.
        /// </summary>
        public bool IsNPV { get => (S_MVAR % 1000 / 100 == 1); set { if (value != IsNPV) { if (value) S_MVAR += 100; else S_MVAR -= 100; } } }
        public bool HatSchutzzone { get; private set; }
        public bool IsWerkzeugKorrektur { get; private set; }
        public double S_SETVAL;
        public double S_SETV0;
        public double S_SETV1;
        public double S_FA;
        public double S_STA1;
        public double S_ID;
        public int? S_MA;
        private double? S_SZA;
        private double? S_SZO;
        private int S_TNUM;
        private string S_TNAME;
        public double S_TSA=2; //minimale Halb-Abmessung für Bohrung, Tasche, Schlitz oder Quader (Vertrauensbereich)
        private double S_TZL=0.001; //Tastzusatzlänge
        private double S_TUL=1; //Grenze für Taster eingewechselt;  Die Nennlänge des Tasters muss um den angegebenen Betrag grösser sein als die aktuell für den angewählten WZ-Speicherplatz
        private double S_TLL=-1; //Grenze für Taster ausgewechselt; Die aktuell eingewechselte Tasterlänge muss um den angegebenen Betrag kleiner sein als die für den angewählten WZ-Speicherplatz
        private double S_TDIF=1.2; //Kantenerkennung Auslenkung

        

        public DatenTchSinu977()
        {
            // The initializer S_TSA = 2 runs first and is then replaced by the config default;
            // S_PRNUM likewise comes from the shared default.
            S_PRNUM = globalConfigProbeSinumerik.PRNUM_NrTasterParameter_default;
            S_TSA = globalConfigProbeSinumerik.TSA_Vertrauendbereich_default;
        }

        public List<MesspunktVisi> Messpunkte { get => myMesspunkte; set => myMesspunkte = value; }
    }
    internal partial class DatenTchSinu978_pointSurface : IDatenTchProbe, IHaveSolids
    {
        public int S_PRNUM;
        /// <summary>
        /// Unlike in DatenTchSinu977, S_MVAR has a public setter here, so callers may also assign
        /// the whole code directly.
        /// </summary>
        public int S_MVAR { get; set; }
        public bool IsNPV { get => (S_MVAR % 1000 / 100 == 1); set { if (value != IsNPV) { if (value) S_MVAR += 100; else S_MVAR -= 100; } } }
        public double S_SETVAL; //Vertrauensbereich (as Fehlerdetektion)
                                
        public double S_FA;
        public bool IsWerkzeugKorrektur { get; private set; }
        public int? S_MA;
        public int S_MD;

        public int? _DMODE;
        public int? _AMODE;

        private int S_TNUM;
        private string S_TNAME;
        public double S_TSA = 2; //minimale Halb-Abmessung für Bohrung, Tasche, Schlitz oder Quader (Vertrauensbereich)
        private double S_TZL = 0.001; //Tastzusatzlänge
        private double S_TUL = 1; //Grenze für Taster eingewechselt;  Die Nennlänge des Tasters muss um den angegebenen Betrag grösser sein als die aktuell für den angewählten WZ-Speicherplatz
        private double S_TLL = -1; //Grenze für Taster ausgewechselt; Die aktuell eingewechselte Tasterlänge muss um den angegebenen Betrag kleiner sein als die für den angewählten WZ-Speicherplatz
        private double S_TDIF = 1.2; //Kantenerkennung Auslenkung
        /// <summary>
        /// Seeds like DatenTchSinu977: the probe parameter number and S_TSA come from the shared
        /// config defaults.
        /// </summary>
        public DatenTchSinu978_pointSurface()
        {
            S_PRNUM = globalConfigProbeSinumerik.PRNUM_NrTasterParameter_default;
            S_TSA = globalConfigProbeSinumerik.TSA_Vertrauendbereich_default;
        }

        public List<MesspunktVisi> Messpunkte { get => myMesspunkte; set => myMesspunkte = value; }
    }
    internal partial class DatenTchSinu979 : IDatenTchProbe, IHaveSolids, IHaveZirkularDaten
    {
        public int S_PRNUM;
        public double S_SETVAL; //Vertrauensbereich (as Fehlerdetektion)
        public int S_MVAR { get; set; }
        public bool IsNPV { get => (S_MVAR % 1000 / 100 == 1); set { if (value != IsNPV) { if (value) S_MVAR += 100; else S_MVAR -= 100; } } }
        public bool IsWerkzeugKorrektur { get; private set; }
        public double S_FA;
        public double S_CPA;
        public double S_CPO;
        public double S_STA1;
        public double S_INCA;

        private int S_TNUM;
        private string S_TNAME;
        public double S_TSA = 2; //minimale Halb-Abmessung für Bohrung, Tasche, Schlitz oder Quader (Vertrauensbereich)
        private double S_TZL = 0.001; //Tastzusatzlänge
        private double S_TUL = 1; //Grenze für Taster eingewechselt;  Die Nennlänge des Tasters muss um den angegebenen Betrag grösser sein als die aktuell für den angewählten WZ-Speicherplatz
        private double S_TLL = -1; //Grenze für Taster ausgewechselt; Die aktuell eingewechselte Tasterlänge muss um den angegebenen Betrag kleiner sein als die für den angewählten WZ-Speicherplatz
        private double S_TDIF = 1.2; //Kantenerkennung Auslenkung
        public int? _DMODE;
        public int? _AMODE;

        public DatenTchSinu979()
        {
            // Goes through the AnzahlAntastungen setter, which rewrites S_MVAR: starting from 0,
            // the default 4 gives S_MVAR = 1000.
            AnzahlAntastungen = globalConfigProbeSinumerik.AnzahlAntastungen_CYCLE979;
            S_PRNUM = globalConfigProbeSinumerik.PRNUM_NrTasterParameter_default;
            S_TSA = globalConfigProbeSinumerik.TSA_Vertrauendbereich_default;
        }
        public List<MesspunktVisi> Messpunkte { get => myMesspunkte; set => myMesspunkte = value; }

        public double StartWinkel { get => S_STA1; set => S_STA1 = value; }
        /// <summary>
        /// Maps onto S_INCA, so the interface view and the raw field always agree; StartWinkel does
        /// the same with S_STA1.
        /// </summary>
        public double WinkelSchritt { get => S_INCA; set => S_INCA = value; }
        public short AnzahlAntastungen {
            get {
                // A thousands digit of 1 means 4 and anything else means 3, so the getter only
                // ever returns 3 or 4.
                if (S_MVAR % 10000 / 1000 == 1)
                    return 4;
                return 3;
            }
            set {
                if (value == 3 || value == 4)
                {
                    // 4 keeps the lower three digits and sets the thousands digit to 1, so 2105
                    // becomes 1105. 3 keeps only the lower three digits, so 1105 becomes 105. Both
                    // drop everything from the thousands digit up before writing.
                    if (value == 4)
                        S_MVAR = S_MVAR % 1000 + 1000;
                    else
                        S_MVAR = S_MVAR % 1000;
                }
                else
                {
                    // Out-of-range values are clamped by assigning the property again: 0, 1, 2 or
                    // any negative become 3, and 5 or more become 4. The second call then lands in
                    // the branch above.
                    if (value < 3)
                        AnzahlAntastungen = 3;
                    else AnzahlAntastungen = 4;
                }
            }
        }
    }
    internal partial class DatenTchSinu997 : IDatenTchProbe, IHaveSolids
    {
        public int S_PRNUM; //Tastersystemparametersatznummer
        public int? S_KNUM;
        public int S_NMSP;
        /// <summary>
        /// S_MVAR starts at 9 here rather than 0; S_NMSP has no initializer and starts at 0,
        /// whereas DatenTchSinu961 sets it to 1.
        /// </summary>
        public int S_MVAR = 9;
        public double S_SETV;
        public double S_FA;
        public double S_TSA;
        
        public double S_STA1;
        public double S_INCA;
        /// <summary>
        /// These S_SETV values are nullable and can stay unset, whereas DatenTchSinu961's S_SETV0
        /// to S_SETV9 are plain doubles that start at 0.
        /// </summary>
        public double? S_SETV0;
        public double? S_SETV1;
        public double? S_SETV2;
        public double? S_SETV3;
        public double? S_SETV4;
        public double? S_SETV5;
        public double? S_SETV6;
        public double? S_SETV7;
        public double? S_SETV8;
        public double? S_TNVL;
        public int? S_MCBIT;
        public int? _DMODE;
        public int? _AMODE;

        public DatenTchSinu997()
        {
            S_PRNUM = globalConfigProbeSinumerik.PRNUM_NrTasterParameter_default;
            S_TSA = globalConfigProbeSinumerik.TSA_Vertrauendbereich_default;
        }

        public List<MesspunktVisi> Messpunkte { get => myMesspunkte; set => myMesspunkte = value; }
    }
    internal partial class DatenTchSinu998_Angle2Points : IDatenTchProbe, IHaveSolids
    {
        public int S_PRNUM;
        /// <summary>
        /// With the initial code 5 the units digit is 5, and IsNPV and HatSchutzzone are both false
        /// because the hundreds and thousands digits are 0.
        /// </summary>
        public int S_MVAR = 5;//NPV-Referenzsystem = 1 aktuelle Einstellung = 0 z.Z. nur Anwahl 2077
        public double S_SETV;
        public double S_SETVAL;
        public double S_STA1;
        public double? S_INCA;
        public double S_FA;
        public int S_MA = 201;
        public int? S_MD;
        public double? S_ID;
        public double S_TSA=2; //minimale Halb-Abmessung für Bohrung, Tasche, Schlitz oder Quader (Vertrauensbereich)
        private double? S_SETV0;
        private double? S_SETV1;
        private double? S_SETV2;
        private double? S_SETV3;
        public bool IsNPV { get => (S_MVAR % 1000 / 100 == 1); set { if (value != IsNPV) { if (value) S_MVAR += 100; else S_MVAR -= 100; } } }
        public bool HatSchutzzone { 
            // True only when the thousands digit is exactly 1. Like IsNPV, it changes S_MVAR by
            // ±1000 only when the value differs: setting both flags true from the initial 5 gives
            // 5 + 100 + 1000 = 1105.
            get => (S_MVAR % 10000 / 1000 == 1); 
            set { if (value != HatSchutzzone) {
                    if (value)
                        S_MVAR += 1000;
                    else
                        S_MVAR -= 1000;
                } } }
        public DatenTchSinu998_Angle2Points()
        {
            S_PRNUM = globalConfigProbeSinumerik.PRNUM_NrTasterParameter_default;
            S_TSA = globalConfigProbeSinumerik.TSA_Vertrauendbereich_default;
        }

        public List<MesspunktVisi> Messpunkte { get => myMesspunkte; set => myMesspunkte = value; }
    }
    /// <summary>
    /// All six values are below 10, which MVAR_Mode needs because it stores the mode in the units
    /// digit of S_MVAR.
    /// </summary>
    internal enum MVAR_Basicmodes { BOHRUNG=1, ZAPFEN=2, NUT=3, STEG=4, RECHTECK_INNEN=5, RECHTECK_AUSSEN=6}
}
namespace LandeVan
{
    /// <summary>
    /// Every DatenTch class here except DatenTchProbe460 has it, either directly or, for
    /// DatenTchSinu977_Circular, through its base.
    /// </summary>
    public interface IHaveSolids { void TasterHighlight(); void TasterDeHighlight(); void deleteTasterSolids(); }
    /// <summary>
    /// Implemented by DatenTchSinu977_Circular and DatenTchSinu979. Only the latter stores the
    /// count in S_MVAR, so setting 7 there yields 4, while the former keeps 7.
    /// </summary>
    public interface IHaveZirkularDaten { double StartWinkel { get; set; } double WinkelSchritt { get; set; } short AnzahlAntastungen { get; set; }}
}
