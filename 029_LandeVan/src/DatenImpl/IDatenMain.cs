/*
 * Holds cycle parameters as plain fields: the DatenTchMillPlus classes and the numbered
 * DatenTchProbe classes each carry one set of values, and most probe classes also expose a
 * Messpunkte list. Constructors only seed fields. The probe classes that take anfahrweg_mm store
 * it as SicherheitsAbstand, then copy defaults from Config.globalConfigProbe and from a per-number
 * object such as Config.globalConfigProbe403. Those config objects are read once, inside the
 * constructor, so they must be populated before any instance is built, and later config edits do
 * not reach existing instances. Fields without an initializer or constructor assignment stay at 0,
 * 0.0 or null until assigned.
 */
using System.Collections.Generic;

namespace LandeVan.DatenImpl
{
    /// <summary>
    /// Adds a fixed set of internal fields and the three IHaveZirkularDaten properties to the
    /// members inherited from DatenTchMillPlusAllg.
    /// </summary>
    internal class DatenTchMillPlusG633 : DatenTchMillPlusAllg, IHaveZirkularDaten
    {
        /// <summary>
        /// The defaults pair a WinkelSchritt of 90.0 with an AnzahlAntastungen of 4, so 4 steps of
        /// 90.0 sum to 360.0; nothing in this class changes them after construction.
        /// </summary>
        public double WinkelSchritt { get; set; } = 90.0;
        public double StartWinkel { get; set; }

        /// <summary>
        /// Declared as short, like every AnzahlAntastungen in this namespace, so code that assigns
        /// an int count needs an explicit cast.
        /// </summary>
        public short AnzahlAntastungen { get; set; } = 4;

        /// <summary>
        /// These fields are internal, so only code in the same assembly can read or write them;
        /// none is initialized, so each starts at 0.0 or 0.
        /// </summary>
        internal double X;
        internal double Y;
        internal double Z;
        internal double X1;
        internal double Y1;
        internal double Z1;
        internal double L2;
        internal short I5;
        internal double A1;
        internal short O3;

        public DatenTchMillPlusG633()
        {
            // C1 is inherited from DatenTchMillPlusAllg; the base constructor runs before this
            // body, so the 20 set here replaces any value the base class assigned.
            C1 = 20; //Relative Koordinaten
        }
    }

    /// <summary>
    /// Same circular defaults and C1 assignment as DatenTchMillPlusG633, but with more internal
    /// double fields and the shorts O1 and O2 instead of A1 and O3.
    /// </summary>
    internal class DatenTchMillPlusG634 : DatenTchMillPlusAllg, IHaveZirkularDaten
    {
        public double WinkelSchritt { get; set; } = 90.0;
        public double StartWinkel { get; set; }

        public short AnzahlAntastungen { get; set; } = 4;

        internal double X;
        internal double Y;
        internal double Z;
        internal double X1;
        internal double Y1;
        internal double Z1;
        internal double X2;
        internal double Y2;
        internal double Z2;
        internal double X3;
        internal double Y3;
        internal double Z3;
        internal double L2;
        internal short I5;
        /// <summary>
        /// X4, Y4 and Z4 follow L2 and I5 in declaration order; like every other field here they
        /// start at 0.0 and get no constructor value.
        /// </summary>
        internal double X4;
        internal double Y4;
        internal double Z4;
        internal short O1;
        internal short O2;

        public DatenTchMillPlusG634()
        {
            // Sets only C1; every field declared in this class waits for assignment after
            // construction.
            C1 = 20; //Relative Koordinaten
        }
    }

    /// <summary>
    /// Derives from nothing and implements no interface, so, unlike its neighbours, it cannot be
    /// passed where an IDatenTchProbe or IHaveZirkularDaten is expected.
    /// </summary>
    internal class DatenTchMillPlusG7
    {
        internal double L;
        /// <summary>
        /// The six string fields have no initializer and start as null, not empty; code that calls
        /// members on them must check for null first.
        /// </summary>
        internal string B47;
        internal string A5;
        internal string B5;
        internal string C5;
        internal string A6;
        internal string B6;
        internal string C6;
        /// <summary>
        /// The three int fields start at 0, and L2 below is a short, so mixing them in arithmetic
        /// promotes the short to int.
        /// </summary>
        internal int A7;
        internal int B7;
        internal int C7;
        internal short L2;
        /// <summary>
        /// The only field in this class that starts with a value other than the language default.
        /// </summary>
        internal short L1 = 1;

        /// <summary>
        /// The empty constructor adds nothing; the L1 initializer already runs whenever it is
        /// called.
        /// </summary>
        public DatenTchMillPlusG7()
        {
        }
    }

    /// <summary>
    /// The smallest probe holder: one int, one string and three doubles, with no Messpunkte list
    /// and no constructor parameter.
    /// </summary>
    internal class DatenTchProbe0 : IDatenTchProbe
    {
        public int QParaErsterWert;
        public string AntastAchse;
        public double X;
        public double Y;
        public double Z;

        public DatenTchProbe0()
        {
            // These assignments repeat the defaults the numeric fields would already have; the
            // assignment of AntastAchse is the one that changes the starting state, from null to a
            // non-null string.
            QParaErsterWert = 0;
            AntastAchse = "";
            X = 0.0;
            Y = 0.0;
            Z = 0.0;
        }
    }

    /// <summary>
    /// Like DatenTchProbe0, it implements only IDatenTchProbe and takes no anfahrweg_mm;
    /// AbstandABST is a plain field here rather than a value taken from config.
    /// </summary>
    internal class DatenTchProbe3 : IDatenTchProbe
    {
        public int QParaErsterWert;
        public string AntastAchse;
        public double AntastWinkel;
        public double AbstandABST;
        public double VorschubMessen;
        public double RueckWegMB;
        public int BezugSystem;
        public int ErrorMode;

        public DatenTchProbe3()
        {
            // Leaves every numeric field at zero and AntastAchse non-null, so a fresh instance can
            // be read without null checks.
            QParaErsterWert = 0;
            AntastAchse = "";
            AntastWinkel = 0.0;
            AbstandABST = 0.0;
            VorschubMessen = 0.0;
            RueckWegMB = 0.0;
            BezugSystem = 0;
            ErrorMode = 0;
        }
    }

    /// <summary>
    /// Replaces the axis string and angle of DatenTchProbe3 with three doubles, IX, IY and IZ, and
    /// drops ErrorMode; everything starts at zero.
    /// </summary>
    internal class DatenTchProbe4 : IDatenTchProbe
    {
        public int QParaErsterWert;
        public double IX;
        public double IY;
        public double IZ;
        public double AbstandABST;
        public double VorschubMessen;
        public double RueckWegMB;
        public int BezugSystem;

        public DatenTchProbe4()
        {
            QParaErsterWert = 0;
            IX = 0.0;
            IY = 0.0;
            IZ = 0.0;
            AbstandABST = 0.0;
            VorschubMessen = 0.0;
            RueckWegMB = 0.0;
            BezugSystem = 0;
        }
    }

    internal partial class DatenTchProbe400 : IDatenTchProbe, IHaveSolids
    {
        /// <summary>
        /// The two point pairs, XPunkt1/YPunkt1 and XPunkt2/YPunkt2, are not touched by the
        /// constructor and start at 0.0.
        /// </summary>
        public double XPunkt1;
        public double YPunkt1;
        public double XPunkt2;
        public double YPunkt2;
        /// <summary>
        /// VerfahrRichtung and MessAchse are int here, while DatenTchProbe403 and DatenTchProbe419
        /// declare the same names as short; copying from this class into those needs an explicit
        /// cast.
        /// </summary>
        public int VerfahrRichtung;
        public int MessAchse;
        public double MessHoehe;
        public double SicherheitsAbstand;	//Umrechnung Anfahrweg in mm
        public double SichereHoehe;
        public string NrInTabelle;
        public double VoreinstellungGrunddrehung;
        /// <summary>
        /// The same config value that later classes keep in a short field lands in a double here.
        /// </summary>
        public double FahrenAufSichereHoehe;

        /// <summary>
        /// Pass-through to myMesspunkte: the getter hands out the stored list reference itself, so
        /// adding to the returned list changes this object's points. The setter replaces the
        /// reference without copying the list. The same pattern repeats in every numbered class
        /// below.
        /// </summary>
        public List<DatenModell.MesspunktVisi> Messpunkte
        {
            get => myMesspunkte;
            set => myMesspunkte = value;
        }

        /// <summary>
        /// Reads Config.globalConfigProbe immediately, so that object must exist before
        /// construction; the three assignments do not depend on one another.
        /// </summary>
        public DatenTchProbe400(double anfahrweg_mm)
        {
            SicherheitsAbstand = anfahrweg_mm;
            FahrenAufSichereHoehe =Config.globalConfigProbe.FahrenAufSichereHoehe;
            NrInTabelle = Config.globalConfigProbe.NrInTabelle;
        }
    }

    internal partial class DatenTchProbe401 : IDatenTchProbe, IHaveSolids, IHaveZirkularDaten
    {
        /// <summary>
        /// Two centre pairs and no SicherheitsAbstand field, which matches the constructor taking
        /// no anfahrweg_mm.
        /// </summary>
        public double XMitte1;
        public double YMitte1;
        public double XMitte2;
        public double YMitte2;
        public double MessHoehe;
        public double SichereHoehe;
        public string NrInTabelle;
        public double VoreinstellungGrunddrehung;
        public short KompensationsModus;
        public short NullSetzen;
        /// <summary>
        /// The constructor leaves these properties alone, so they keep 90.0 and 4, unlike
        /// DatenTchProbe412 and DatenTchProbe421, where config supplies them.
        /// </summary>
        public double WinkelSchritt { get; set; } = 90.0;
        public double StartWinkel { get; set; }

        public short AnzahlAntastungen { get; set; } = 4;

        /// <summary>
        /// KompensationsModus and NullSetzen come from Config.globalConfigProbe401 and NrInTabelle
        /// from the shared probe config; FahrenAufSichereHoehe is not a member of this class.
        /// </summary>
        public DatenTchProbe401()
        {
            NrInTabelle = Config.globalConfigProbe.NrInTabelle;
            KompensationsModus = Config.globalConfigProbe401.KompensationsModus;
            NullSetzen = Config.globalConfigProbe401.NullSetzen;
        }

        public List<DatenModell.MesspunktVisi> Messpunkte
        {
            get => myMesspunkte;
            set => myMesspunkte = value;
        }
    }

    internal partial class DatenTchProbe402 : IDatenTchProbe, IHaveSolids, IHaveZirkularDaten
    {
        /// <summary>
        /// Each of the two centres has its own DurchmesserZapfen and MessHoehe field, all starting
        /// at 0.0.
        /// </summary>
        public double XMitte1;
        public double YMitte1;
        public double DurchmesserZapfen1;
        public double MessHoehe1;
        public double XMitte2;
        public double YMitte2;
        public double DurchmesserZapfen2;
        public double MessHoehe2;
        public double SicherheitsAbstand;
        public double SichereHoehe;
        /// <summary>
        /// Declared as short, matching every later class in this namespace that has a
        /// FahrenAufSichereHoehe field.
        /// </summary>
        public short FahrenAufSichereHoehe;
        public string NrInTabelle;
        public double VoreinstellungGrunddrehung;
        public short KompensationsModus;
        public short NullSetzen;
        /// <summary>
        /// Not touched by the constructor, so these keep 90.0, 0.0 and 4, the same as in
        /// DatenTchProbe401.
        /// </summary>
        public double WinkelSchritt { get; set; } = 90.0;
        public double StartWinkel { get; set; }

        public short AnzahlAntastungen { get; set; } = 4;

        /// <summary>
        /// Combines the DatenTchProbe400 seeding of SicherheitsAbstand, FahrenAufSichereHoehe and
        /// NrInTabelle with the DatenTchProbe401 seeding of KompensationsModus and NullSetzen, read
        /// here from Config.globalConfigProbe402.
        /// </summary>
        public DatenTchProbe402(double anfahrweg_mm)
        {
            SicherheitsAbstand = anfahrweg_mm;
            FahrenAufSichereHoehe = Config.globalConfigProbe.FahrenAufSichereHoehe;
            NrInTabelle = Config.globalConfigProbe.NrInTabelle;
            KompensationsModus = Config.globalConfigProbe402.KompensationsModus;
            NullSetzen = Config.globalConfigProbe402.NullSetzen;
        }

        public List<DatenModell.MesspunktVisi> Messpunkte
        {
            get => myMesspunkte;
            set => myMesspunkte = value;
        }
    }

    internal partial class DatenTchProbe403 : IDatenTchProbe, IHaveSolids
    {
        /// <summary>
        /// Same point pairs as DatenTchProbe400, but with short direction and axis fields plus
        /// AusgleichsAchse, NullSetzen, MesswertUebergabe and BezugsWinkel.
        /// </summary>
        public double XPunkt1;
        public double YPunkt1;
        public double XPunkt2;
        public double YPunkt2;
        public short VerfahrRichtung;
        public short MessAchse;
        public double MessHoehe;
        public double SicherheitsAbstand;
        public double SichereHoehe;
        public short FahrenAufSichereHoehe;
        public short AusgleichsAchse;
        public short NullSetzen;
        public string NrInTabelle;
        public short MesswertUebergabe;
        /// <summary>
        /// Not set by the constructor, so it starts at 0.0.
        /// </summary>
        public double BezugsWinkel;

        public List<DatenModell.MesspunktVisi> Messpunkte
        {
            get => myMesspunkte;
            set => myMesspunkte = value;
        }

        /// <summary>
        /// Reads three shared defaults, then AusgleichsAchse and NullSetzen from
        /// Config.globalConfigProbe403; VoreinstellungGrunddrehung is not a member of this class.
        /// </summary>
        public DatenTchProbe403(double anfahrweg_mm)
        {
            SicherheitsAbstand = anfahrweg_mm;
            FahrenAufSichereHoehe = Config.globalConfigProbe.FahrenAufSichereHoehe;
            NrInTabelle = Config.globalConfigProbe.NrInTabelle;
            MesswertUebergabe = Config.globalConfigProbe.MesswertUebergabe;
            AusgleichsAchse = Config.globalConfigProbe403.AusgleichsAchse;
            NullSetzen = Config.globalConfigProbe403.NullSetzen;
        }
    }

    internal partial class DatenTchProbe408 : IDatenTchProbe, IHaveSolids
    {
        /// <summary>
        /// A single centre, XMitte1/YMitte1, with Nutenbreite as the only width field.
        /// </summary>
        public double XMitte1;
        public double YMitte1;
        public double Nutenbreite;
        public double MessHoehe;
        public double SichereHoehe;
        public double SicherheitsAbstand;
        public short FahrenAufSichereHoehe;
        public short MessAchse;
        public string NrInTabelle;
        /// <summary>
        /// BezugsPunkt405 and BezugsPunkt333 are independent doubles; like the three KoFuerTsAchse
        /// fields, they start at 0.0 and the constructor leaves them alone.
        /// </summary>
        public double BezugsPunkt405;
        public short MesswertUebergabe;
        public short AntastenTsAchse;
        public double ErstesKoFuerTsAchse;
        public double ZweitesKoFuerTsAchse;
        public double DrittesKoFuerTsAchse;
        public double BezugsPunkt333;

        public List<DatenModell.MesspunktVisi> Messpunkte
        {
            get => myMesspunkte;
            set => myMesspunkte = value;
        }

        /// <summary>
        /// AntastenTsAchse is taken from Config.globalConfigProbe408, but ErstesKoFuerTsAchse to
        /// DrittesKoFuerTsAchse are not, so they stay 0.0 unless assigned.
        /// </summary>
        public DatenTchProbe408(double anfahrweg_mm)
        {
            SicherheitsAbstand = anfahrweg_mm;
            FahrenAufSichereHoehe = Config.globalConfigProbe.FahrenAufSichereHoehe;
            NrInTabelle = Config.globalConfigProbe.NrInTabelle;
            MesswertUebergabe = Config.globalConfigProbe.MesswertUebergabe;
            AntastenTsAchse = Config.globalConfigProbe408.AntastenTsAchse;
        }
    }

    internal partial class DatenTchProbe409 : IDatenTchProbe, IHaveSolids
    {
        /// <summary>
        /// Mirrors DatenTchProbe408 with Stegbreite in place of Nutenbreite, but has no
        /// FahrenAufSichereHoehe field.
        /// </summary>
        public double XMitte1;
        public double YMitte1;
        public double Stegbreite;
        public double MessHoehe;
        public double SichereHoehe;
        public double SicherheitsAbstand;
        public short MessAchse;
        public string NrInTabelle;
        public double BezugsPunkt405;
        public short MesswertUebergabe;
        public short AntastenTsAchse;
        public double ErstesKoFuerTsAchse;
        public double ZweitesKoFuerTsAchse;
        public double DrittesKoFuerTsAchse;
        public double BezugsPunkt333;

        public List<DatenModell.MesspunktVisi> Messpunkte
        {
            get => myMesspunkte;
            set => myMesspunkte = value;
        }

        /// <summary>
        /// Reads AntastenTsAchse from Config.globalConfigProbe409, not from the 408 object, so the
        /// two classes can carry different defaults; it skips FahrenAufSichereHoehe because there
        /// is no such member.
        /// </summary>
        public DatenTchProbe409(double anfahrweg_mm)
        {
            SicherheitsAbstand = anfahrweg_mm;
            NrInTabelle = Config.globalConfigProbe.NrInTabelle;
            MesswertUebergabe = Config.globalConfigProbe.MesswertUebergabe;
            AntastenTsAchse = Config.globalConfigProbe409.AntastenTsAchse;
        }
    }

    internal partial class DatenTchProbe410 : IDatenTchProbe, IHaveSolids
    {
        /// <summary>
        /// A centre plus ErsteSeitenLaenge and ZweiteSeitenLaenge; the three BezugsPunkt fields and
        /// the KoFuerTsAchse fields start at 0.0.
        /// </summary>
        public double XMitte1;
        public double YMitte1;
        public double ErsteSeitenLaenge;
        public double ZweiteSeitenLaenge;
        public double MessHoehe;
        public double SichereHoehe;
        public double SicherheitsAbstand;
        public short FahrenAufSichereHoehe;
        public string NrInTabelle;
        public double BezugsPunkt331;
        public double BezugsPunkt332;
        public short MesswertUebergabe;
        public short AntastenTsAchse;
        public double ErstesKoFuerTsAchse;
        public double ZweitesKoFuerTsAchse;
        public double DrittesKoFuerTsAchse;
        public double BezugsPunkt333;

        public List<DatenModell.MesspunktVisi> Messpunkte
        {
            get => myMesspunkte;
            set => myMesspunkte = value;
        }

        /// <summary>
        /// Seeds SicherheitsAbstand, NrInTabelle, MesswertUebergabe and FahrenAufSichereHoehe, then
        /// AntastenTsAchse from Config.globalConfigProbe410.
        /// </summary>
        public DatenTchProbe410(double anfahrweg_mm)
        {
            SicherheitsAbstand = anfahrweg_mm;
            NrInTabelle = Config.globalConfigProbe.NrInTabelle;
            MesswertUebergabe = Config.globalConfigProbe.MesswertUebergabe;
            FahrenAufSichereHoehe = Config.globalConfigProbe.FahrenAufSichereHoehe;
            AntastenTsAchse = Config.globalConfigProbe410.AntastenTsAchse;
        }
    }

    internal partial class DatenTchProbe411 : IDatenTchProbe, IHaveSolids
    {
        /// <summary>
        /// Field for field identical to DatenTchProbe410; the two differ only in which per-number
        /// config object supplies AntastenTsAchse.
        /// </summary>
        public double XMitte1;
        public double YMitte1;
        public double ErsteSeitenLaenge;
        public double ZweiteSeitenLaenge;
        public double MessHoehe;
        public double SichereHoehe;
        public double SicherheitsAbstand;
        public short FahrenAufSichereHoehe;
        public string NrInTabelle;
        public double BezugsPunkt331;
        public double BezugsPunkt332;
        public short MesswertUebergabe;
        public short AntastenTsAchse;
        public double ErstesKoFuerTsAchse;
        public double ZweitesKoFuerTsAchse;
        public double DrittesKoFuerTsAchse;
        public double BezugsPunkt333;

        public List<DatenModell.MesspunktVisi> Messpunkte
        {
            get => myMesspunkte;
            set => myMesspunkte = value;
        }

        /// <summary>
        /// Same seeding sequence as DatenTchProbe410, with Config.globalConfigProbe411 as the
        /// source of AntastenTsAchse.
        /// </summary>
        public DatenTchProbe411(double anfahrweg_mm)
        {
            SicherheitsAbstand = anfahrweg_mm;
            NrInTabelle = Config.globalConfigProbe.NrInTabelle;
            MesswertUebergabe = Config.globalConfigProbe.MesswertUebergabe;
            FahrenAufSichereHoehe = Config.globalConfigProbe.FahrenAufSichereHoehe;
            AntastenTsAchse = Config.globalConfigProbe411.AntastenTsAchse;
        }
    }

    internal partial class DatenTchProbe412 : IDatenTchProbe, IHaveSolids, IHaveZirkularDaten
    {
        /// <summary>
        /// A centre plus SollDurchmesser. The reference fields are spelled Ko1FuerTsAchse to
        /// Ko3FuerTsAchse and Bezugspunkt333 (lower-case p), unlike the names in DatenTchProbe408
        /// to 411, so code matching fields by name must use these exact spellings.
        /// </summary>
        public double XMitte1;
        public double YMitte1;
        public double SollDurchmesser;
        public double MessHoehe;
        public double SichereHoehe;
        public double SicherheitsAbstand;
        public short FahrenAufSichereHoehe;
        public string NrInTabelle;
        public double BezugsPunkt331;
        public double BezugsPunkt332;
        public short MesswertUebergabe;
        public short AntastenTsAchse;
        public double Ko1FuerTsAchse;
        public double Ko2FuerTsAchse;
        public double Ko3FuerTsAchse;
        public double Bezugspunkt333;
        public short VerfahrArt;
        /// <summary>
        /// These properties have no initializers, so AnzahlAntastungen and WinkelSchritt are 0
        /// until the constructor copies them from config; StartWinkel is never set and stays 0.0.
        /// </summary>
        public double StartWinkel { get; set; }

        public short AnzahlAntastungen { get; set; }

        public double WinkelSchritt { get; set; }

        /// <summary>
        /// AnzahlAntastungen and WinkelSchritt are copied from Config.globalConfigProbe412 without
        /// being checked against each other; for example, 3 and 120.0 give 3 × 120.0 = 360.0, while
        /// 4 and 120.0 give 480.0.
        /// </summary>
        public DatenTchProbe412(double anfahrweg_mm)
        {
            SicherheitsAbstand = anfahrweg_mm;
            NrInTabelle = Config.globalConfigProbe.NrInTabelle;
            MesswertUebergabe = Config.globalConfigProbe.MesswertUebergabe;
            FahrenAufSichereHoehe = Config.globalConfigProbe.FahrenAufSichereHoehe;
            AnzahlAntastungen = Config.globalConfigProbe412.AnzahlAntastungen;
            WinkelSchritt = Config.globalConfigProbe412.WinkelSchritt;
            VerfahrArt = Config.globalConfigProbe412.VerfahrArt;
        }

        public List<DatenModell.MesspunktVisi> Messpunkte
        {
            get => myMesspunkte;
            set => myMesspunkte = value;
        }
    }

    internal partial class DatenTchProbe413 : IDatenTchProbe, IHaveSolids, IHaveZirkularDaten
    {
        /// <summary>
        /// Field for field identical to DatenTchProbe412, including the Ko1FuerTsAchse and
        /// Bezugspunkt333 spellings and the circular properties without initializers.
        /// </summary>
        public double XMitte1;
        public double YMitte1;
        public double SollDurchmesser;
        public double MessHoehe;
        public double SichereHoehe;
        public double SicherheitsAbstand;
        public short FahrenAufSichereHoehe;
        public string NrInTabelle;
        public double BezugsPunkt331;
        public double BezugsPunkt332;
        public short MesswertUebergabe;
        public short AntastenTsAchse;
        public double Ko1FuerTsAchse;
        public double Ko2FuerTsAchse;
        public double Ko3FuerTsAchse;
        public double Bezugspunkt333;
        public short VerfahrArt;
        public double StartWinkel { get; set; }

        public short AnzahlAntastungen { get; set; }

        public double WinkelSchritt { get; set; }

        /// <summary>
        /// Seeds the same values as DatenTchProbe412, but from Config.globalConfigProbe413, so the
        /// two can be configured separately.
        /// </summary>
        public DatenTchProbe413(double anfahrweg_mm)
        {
            SicherheitsAbstand = anfahrweg_mm;
            NrInTabelle = Config.globalConfigProbe.NrInTabelle;
            MesswertUebergabe = Config.globalConfigProbe.MesswertUebergabe;
            FahrenAufSichereHoehe = Config.globalConfigProbe.FahrenAufSichereHoehe;
            AnzahlAntastungen = Config.globalConfigProbe413.AnzahlAntastungen;
            WinkelSchritt = Config.globalConfigProbe413.WinkelSchritt;
            VerfahrArt = Config.globalConfigProbe413.VerfahrArt;
        }

        public List<DatenModell.MesspunktVisi> Messpunkte
        {
            get => myMesspunkte;
            set => myMesspunkte = value;
        }
    }

    internal partial class DatenTchProbe414 : IDatenTchProbe, IHaveSolids
    {
        /// <summary>
        /// Two points, each paired with one distance (AbstandAchse1, AbstandAchse2), and a short
        /// GrundDrehung; the second point is named XPunkt3/YPunkt3.
        /// </summary>
        public double XPunkt1;
        public double YPunkt1;
        public double AbstandAchse1;
        public double XPunkt3;
        public double YPunkt3;
        public double AbstandAchse2;
        public double MessHoehe;
        public double SichereHoehe;
        public double SicherheitsAbstand;
        public short FahrenAufSichereHoehe;
        public string NrInTabelle;
        public short GrundDrehung;
        public double BezugsPunkt331;
        public double BezugsPunkt332;
        public short MesswertUebergabe;
        public short AntastenTsAchse;
        public double ErstesKoFuerTsAchse;
        public double ZweitesKoFuerTsAchse;
        public double DrittesKoFuerTsAchse;
        public double BezugsPunkt333;

        public List<DatenModell.MesspunktVisi> Messpunkte
        {
            get => myMesspunkte;
            set => myMesspunkte = value;
        }

        /// <summary>
        /// GrundDrehung comes from Config.globalConfigProbe414; unlike in DatenTchProbe408 to 411,
        /// AntastenTsAchse is not seeded, so it starts at 0.
        /// </summary>
        public DatenTchProbe414(double anfahrweg_mm)
        {
            SicherheitsAbstand = anfahrweg_mm;
            NrInTabelle = Config.globalConfigProbe.NrInTabelle;
            MesswertUebergabe = Config.globalConfigProbe.MesswertUebergabe;
            FahrenAufSichereHoehe = Config.globalConfigProbe.FahrenAufSichereHoehe;
            GrundDrehung = Config.globalConfigProbe414.GrundDrehung;
        }
    }

    internal partial class DatenTchProbe415 : IDatenTchProbe, IHaveSolids
    {
        /// <summary>
        /// One point, XPunkt1/YPunkt1, two distances and a short Ecke; Ecke gets no constructor
        /// value and starts at 0.
        /// </summary>
        public double XPunkt1;
        public double YPunkt1;
        public double AbstandAchse1;
        public double AbstandAchse2;
        public short Ecke;
        public double MessHoehe;
        public double SichereHoehe;
        public double SicherheitsAbstand;
        public short FahrenAufSichereHoehe;
        public string NrInTabelle;
        public short GrundDrehung;
        public double BezugsPunkt331;
        public double BezugsPunkt332;
        public short MesswertUebergabe;
        public short AntastenTsAchse;
        public double ErstesKoFuerTsAchse;
        public double ZweitesKoFuerTsAchse;
        public double DrittesKoFuerTsAchse;
        public double BezugsPunkt333;

        public List<DatenModell.MesspunktVisi> Messpunkte
        {
            get => myMesspunkte;
            set => myMesspunkte = value;
        }

        /// <summary>
        /// Same seeding as DatenTchProbe414, reading GrundDrehung from Config.globalConfigProbe415;
        /// AntastenTsAchse and Ecke stay 0.
        /// </summary>
        public DatenTchProbe415(double anfahrweg_mm)
        {
            SicherheitsAbstand = anfahrweg_mm;
            NrInTabelle = Config.globalConfigProbe.NrInTabelle;
            MesswertUebergabe = Config.globalConfigProbe.MesswertUebergabe;
            FahrenAufSichereHoehe = Config.globalConfigProbe.FahrenAufSichereHoehe;
            GrundDrehung = Config.globalConfigProbe415.GrundDrehung;
        }
    }

    internal partial class DatenTchProbe417 : IDatenTchProbe, IHaveSolids
    {
        /// <summary>
        /// Three one-letter doubles, two heights and one reference value, with no centre or
        /// side-length fields.
        /// </summary>
        public double X;
        public double Y;
        public double Z;
        public double SichereHoehe;
        public double SicherheitsAbstand;	//Umrechnung Anfahrweg in mm
        public string NrInTabelle;
        public double BezugsPunkt333;
        public short MesswertUebergabe;

        public List<DatenModell.MesspunktVisi> Messpunkte
        {
            get => myMesspunkte;
            set => myMesspunkte = value;
        }

        /// <summary>
        /// Seeds only SicherheitsAbstand, NrInTabelle and MesswertUebergabe; this class has no
        /// FahrenAufSichereHoehe member.
        /// </summary>
        public DatenTchProbe417(double anfahrweg_mm)
        {
            SicherheitsAbstand = anfahrweg_mm;
            NrInTabelle = Config.globalConfigProbe.NrInTabelle;
            MesswertUebergabe = Config.globalConfigProbe.MesswertUebergabe;
        }
    }

    internal partial class DatenTchProbe418 : IDatenTchProbe, IHaveSolids, IHaveZirkularDaten
    {
        /// <summary>
        /// Four centre pairs, XMitte1/YMitte1 to XMitte4/YMitte4, with reference fields named
        /// BezugsPunktX, BezugsPunktY and BezugsPunktZ_TSAchse rather than by number.
        /// </summary>
        public double XMitte1;
        public double YMitte1;
        public double XMitte2;
        public double YMitte2;
        public double XMitte3;
        public double YMitte3;
        public double XMitte4;
        public double YMitte4;
        public double MessHoehe;
        public double SichereHoehe;
        public string NrInTabelle;
        public double BezugsPunktX;
        public double BezugsPunktY;
        public short MesswertUebergabe;
        public short AntastenTsAchse;
        public double ErstesKoFuerTsAchse;
        public double ZweitesKoFuerTsAchse;
        public double DrittesKoFuerTsAchse;
        public double BezugsPunktZ_TSAchse;
        public double WinkelSchritt { get; set; } = 90.0;
        public double StartWinkel { get; set; }

        public short AnzahlAntastungen { get; set; } = 4;

        /// <summary>
        /// Takes no anfahrweg_mm and has no SicherheitsAbstand field; the circular properties keep
        /// 90.0, 0.0 and 4 because the constructor leaves them alone.
        /// </summary>
        public DatenTchProbe418()
        {
            MesswertUebergabe = Config.globalConfigProbe.MesswertUebergabe;
            NrInTabelle = Config.globalConfigProbe.NrInTabelle;
            AntastenTsAchse = Config.globalConfigProbe418.AntastenTsAchse;
        }

        public List<DatenModell.MesspunktVisi> Messpunkte
        {
            get => myMesspunkte;
            set => myMesspunkte = value;
        }
    }

    internal partial class DatenTchProbe419 : IDatenTchProbe, IHaveSolids
    {
        public double X;
        public double Y;
        /// <summary>
        /// Spelled Messhoehe, with a lower-case h, unlike MessHoehe in the other classes;
        /// name-based mapping must use this spelling.
        /// </summary>
        public double Messhoehe;
        public double SichereHoehe;
        public double SicherheitsAbstand;
        public string NrInTabelle;
        public short MessAchse;
        public short VerfahrRichtung;
        public double BezugsPunkt333;
        public short MesswertUebergabe;

        public List<DatenModell.MesspunktVisi> Messpunkte
        {
            get => myMesspunkte;
            set => myMesspunkte = value;
        }

        /// <summary>
        /// Seeds SicherheitsAbstand, NrInTabelle and MesswertUebergabe only; MessAchse and
        /// VerfahrRichtung start at 0.
        /// </summary>
        public DatenTchProbe419(double anfahrweg_mm)
        {
            SicherheitsAbstand = anfahrweg_mm;
            NrInTabelle = Config.globalConfigProbe.NrInTabelle;
            MesswertUebergabe = Config.globalConfigProbe.MesswertUebergabe;
        }
    }

    internal partial class DatenTchProbe420 : IDatenTchProbe, IHaveSolids
    {
        /// <summary>
        /// Two points plus MessAchse and VerfahrRichtung, with Messprotokoll taken from a
        /// per-number config object rather than the shared one.
        /// </summary>
        public double XPunkt1;
        public double YPunkt1;
        public double XPunkt2;
        public double YPunkt2;
        public double MessHoehe;
        public double SichereHoehe;
        public double SicherheitsAbstand;
        public string NrInTabelle;
        public short MessAchse;
        public short VerfahrRichtung;
        public short Messprotokoll;
        public short FahrenAufSichereHoehe;

        public List<DatenModell.MesspunktVisi> Messpunkte
        {
            get => myMesspunkte;
            set => myMesspunkte = value;
        }

        /// <summary>
        /// Unlike DatenTchProbe403 and the classes from 408 to 419, it reads no MesswertUebergabe,
        /// which is not a member here.
        /// </summary>
        public DatenTchProbe420(double anfahrweg_mm)
        {
            SicherheitsAbstand = anfahrweg_mm;
            NrInTabelle = Config.globalConfigProbe.NrInTabelle;
            FahrenAufSichereHoehe = Config.globalConfigProbe.FahrenAufSichereHoehe;
            Messprotokoll = Config.globalConfigProbe420.Messprotokoll;
        }
    }

    internal partial class DatenTchProbe421 : IDatenTchProbe, IHaveSolids, IHaveZirkularDaten
    {
        /// <summary>
        /// GroestMass and KleinstMass get no constructor value and stay 0.0, while both tolerance
        /// fields come from config.
        /// </summary>
        public double XMitte1;
        public double YMitte1;
        public double SollDurchmesser;
        public double MessHoehe;
        public double SichereHoehe;
        public double SicherheitsAbstand;
        public short FahrenAufSichereHoehe;
        public double GroestMass;
        public double KleinstMass;
        public double TolleranzErsteMitte;
        public double TolleranzZweiteMitte;
        public short Messprotokoll;
        public short ProgrammStoppBeiFehler;
        public string Werkzeugnummer;
        public short VerfahrArt;
        /// <summary>
        /// These initializers are overwritten: property initializers run before the constructor
        /// body, so WinkelSchritt and AnzahlAntastungen end up with the Config.globalConfigProbe421
        /// values, and only StartWinkel keeps its 0.0.
        /// </summary>
        public double WinkelSchritt { get; set; } = 90.0;
        public double StartWinkel { get; set; }

        public short AnzahlAntastungen { get; set; } = 4;

        /// <summary>
        /// After the shared FahrenAufSichereHoehe, it reads eight values from
        /// Config.globalConfigProbe421; NrInTabelle and MesswertUebergabe are not members of this
        /// class.
        /// </summary>
        public DatenTchProbe421(double anfahrweg_mm)
        {
            SicherheitsAbstand = anfahrweg_mm;
            FahrenAufSichereHoehe = Config.globalConfigProbe.FahrenAufSichereHoehe;
            WinkelSchritt = Config.globalConfigProbe421.WinkelSchritt;
            AnzahlAntastungen = Config.globalConfigProbe421.AnzahlAntastungen;
            TolleranzErsteMitte = Config.globalConfigProbe421.TolleranzErsteMitte;
            TolleranzZweiteMitte = Config.globalConfigProbe421.TolleranzZweiteMitte;
            VerfahrArt = Config.globalConfigProbe421.VerfahrArt;
            Werkzeugnummer = Config.globalConfigProbe421.Werkzeugnummer;
            ProgrammStoppBeiFehler = Config.globalConfigProbe421.ProgrammStoppBeiFehler;
            Messprotokoll = Config.globalConfigProbe421.Messprotokoll;
        }

        public List<DatenModell.MesspunktVisi> Messpunkte
        {
            get => myMesspunkte;
            set => myMesspunkte = value;
        }
    }

    internal partial class DatenTchProbe422 : IDatenTchProbe, IHaveSolids, IHaveZirkularDaten
    {
        /// <summary>
        /// Field for field identical to DatenTchProbe421.
        /// </summary>
        public double XMitte1;
        public double YMitte1;
        public double SollDurchmesser;
        public double MessHoehe;
        public double SichereHoehe;
        public double SicherheitsAbstand;
        public short FahrenAufSichereHoehe;
        public double GroestMass;
        public double KleinstMass;
        public double TolleranzErsteMitte;
        public double TolleranzZweiteMitte;
        public short Messprotokoll;
        public short ProgrammStoppBeiFehler;
        public string Werkzeugnummer;
        public short VerfahrArt;
        /// <summary>
        /// As in DatenTchProbe421, the constructor replaces these initial values, so only
        /// StartWinkel keeps its default.
        /// </summary>
        public double WinkelSchritt { get; set; } = 90.0;
        public double StartWinkel { get; set; }

        public short AnzahlAntastungen { get; set; } = 4;

        /// <summary>
        /// Same sequence as DatenTchProbe421, but every per-number value comes from
        /// Config.globalConfigProbe422.
        /// </summary>
        public DatenTchProbe422(double anfahrweg_mm)
        {
            SicherheitsAbstand = anfahrweg_mm;
            FahrenAufSichereHoehe = Config.globalConfigProbe.FahrenAufSichereHoehe;
            WinkelSchritt = Config.globalConfigProbe422.WinkelSchritt;
            AnzahlAntastungen = Config.globalConfigProbe422.AnzahlAntastungen;
            TolleranzErsteMitte = Config.globalConfigProbe422.TolleranzErsteMitte;
            TolleranzZweiteMitte = Config.globalConfigProbe422.TolleranzZweiteMitte;
            VerfahrArt = Config.globalConfigProbe422.VerfahrArt;
            Werkzeugnummer = Config.globalConfigProbe422.Werkzeugnummer;
            ProgrammStoppBeiFehler = Config.globalConfigProbe422.ProgrammStoppBeiFehler;
            Messprotokoll = Config.globalConfigProbe422.Messprotokoll;
        }

        public List<DatenModell.MesspunktVisi> Messpunkte
        {
            get => myMesspunkte;
            set => myMesspunkte = value;
        }
    }

    internal partial class DatenTchProbe423 : IDatenTchProbe, IHaveSolids
    {
        /// <summary>
        /// Two side lengths, each with its own GroestMass/KleinstMass pair numbered 1 and 2; the
        /// constructor leaves all four bounds at 0.0.
        /// </summary>
        public double XMitte1;
        public double YMitte1;
        public double ErsteSeitenLaenge;
        public double ZweiteSeitenLaenge;
        public double MessHoehe;
        public double SichereHoehe;
        public double SicherheitsAbstand;
        public short FahrenAufSichereHoehe;
        public double GroestMass1;
        public double KleinstMass1;
        public double GroestMass2;
        public double KleinstMass2;
        public double TolleranzErsteMitte;
        public double TolleranzZweiteMitte;
        public short Messprotokoll;
        public short ProgrammStoppBeiFehler;
        public string Werkzeugnummer;

        public List<DatenModell.MesspunktVisi> Messpunkte
        {
            get => myMesspunkte;
            set => myMesspunkte = value;
        }

        /// <summary>
        /// Like DatenTchProbe421 without the circular and VerfahrArt values: five values come from
        /// Config.globalConfigProbe423 after the shared FahrenAufSichereHoehe.
        /// </summary>
        public DatenTchProbe423(double anfahrweg_mm)
        {
            SicherheitsAbstand = anfahrweg_mm;
            FahrenAufSichereHoehe = Config.globalConfigProbe.FahrenAufSichereHoehe;
            TolleranzErsteMitte = Config.globalConfigProbe423.TolleranzErsteMitte;
            TolleranzZweiteMitte = Config.globalConfigProbe423.TolleranzZweiteMitte;
            Werkzeugnummer = Config.globalConfigProbe423.Werkzeugnummer;
            ProgrammStoppBeiFehler = Config.globalConfigProbe423.ProgrammStoppBeiFehler;
            Messprotokoll = Config.globalConfigProbe423.Messprotokoll;
        }
    }

    internal partial class DatenTchProbe424 : IDatenTchProbe, IHaveSolids
    {
        /// <summary>
        /// Field for field identical to DatenTchProbe423.
        /// </summary>
        public double XMitte1;
        public double YMitte1;
        public double ErsteSeitenLaenge;
        public double ZweiteSeitenLaenge;
        public double MessHoehe;
        public double SichereHoehe;
        public double SicherheitsAbstand;
        public short FahrenAufSichereHoehe;
        public double GroestMass1;
        public double KleinstMass1;
        public double GroestMass2;
        public double KleinstMass2;
        public double TolleranzErsteMitte;
        public double TolleranzZweiteMitte;
        public short Messprotokoll;
        public short ProgrammStoppBeiFehler;
        public string Werkzeugnummer;

        public List<DatenModell.MesspunktVisi> Messpunkte
        {
            get => myMesspunkte;
            set => myMesspunkte = value;
        }

        /// <summary>
        /// Same five per-number values as DatenTchProbe423, read from Config.globalConfigProbe424.
        /// </summary>
        public DatenTchProbe424(double anfahrweg_mm)
        {
            SicherheitsAbstand = anfahrweg_mm;
            FahrenAufSichereHoehe = Config.globalConfigProbe.FahrenAufSichereHoehe;
            TolleranzErsteMitte = Config.globalConfigProbe424.TolleranzErsteMitte;
            TolleranzZweiteMitte = Config.globalConfigProbe424.TolleranzZweiteMitte;
            Werkzeugnummer = Config.globalConfigProbe424.Werkzeugnummer;
            ProgrammStoppBeiFehler = Config.globalConfigProbe424.ProgrammStoppBeiFehler;
            Messprotokoll = Config.globalConfigProbe424.Messprotokoll;
        }
    }
}
