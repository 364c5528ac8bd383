/*
 * Holds probing-cycle defaults as public static fields, in one static class per control family or
 * measuring cycle, and loads or saves some of those classes through ConfigReaderWriterProbe.
 * readConfig takes a class's Type and looks up its file name in probeXmlFileNameDict. setFileName
 * then builds the path under the configs directory. From there readConfig either loads the file
 * into the static fields and writes it straight back, or writes the current field values when the
 * file is missing or cannot be read. Other code reads these fields when it is constructed, for
 * example the DatenTch constructors, so objects built before a load keep the earlier values.
 */
using GlobalConfiguration;
using ZENLELIN.Utility;
using System;
using System.Collections.Generic;
using System.IO;
using System.Windows.Forms;
using LandeVan.Modell;

namespace LandeVan.Config
{
    #region Probe Config
    //hier werden die globalen Probe-Zyklen eingestellt
    //nur ein globaler Wert, dessen Name frei wählbar ist und in ihr versteckte Strukturen pro Zyklus
    #region Sinumerik-Zyklen
    public static class globalConfigProbeSinumerik
    {
        public static bool ZyklenStandAbVersion2_7 = true;
        public static bool errorHandlingOn = true;
        public static string ProtokollName = "MEA_WP1_EX2_PROT";
        public static string Mhome = "";
        public static int KNUM_Korrekturnummer = 1;
        public static int RA_Korrekturziel_DrehungRundachse = 0;
        /// <summary>
        /// Copied into S_PRNUM by the constructors of DatenTchSinu977,
        /// DatenTchSinu978_pointSurface, DatenTchSinu979, DatenTchSinu997 and
        /// DatenTchSinu998_Angle2Points; changing it later leaves objects already built untouched.
        /// </summary>
        public static int PRNUM_NrTasterParameter_default = 1;
        /// <summary>
        /// Copied into DatenTchSinu979.AnzahlAntastungen at construction, where any value below 3
        /// becomes 3 and any above 4 becomes 4; with the default 4 a fresh object's S_MVAR becomes
        /// 1000.
        /// </summary>
        public static Int16 AnzahlAntastungen_CYCLE979 = 4;
        public static double TMV_KorrMittelwert_default = 0.7;
        /// <summary>
        /// Replaces the S_TSA field initializer 2 in the same constructors that take
        /// PRNUM_NrTasterParameter_default.
        /// </summary>
        public static double TSA_Vertrauendbereich_default = 2;
        public static int NMSP_AnzahlMessungen_InPlace = 1;
        public static double K_Wichtungsfaktor_default = 1;
        public static int EVNUM_NrErfahrungswertSpeicher = 0;
        /// <summary>
        /// Nullable with no initializer, so it stays null until something assigns it.
        /// </summary>
        public static int? DLNUM_NrSummenKorr;
        public static int DMODE_Displaymode = 1;
        public static int AMODE_AlternativmodeTol = 1;

        public static int TasterEinschaltenMCode = 78;
        /// <summary>
        /// Three separate static fields share this name, in this class, the class below and
        /// globalConfigProbe; only the one in globalConfigProbe defaults to true.
        /// </summary>
        public static bool SpeichereIstWerteInAnderemKoordinatensystem = false;
    }
    #endregion Sinumerik-Zyklen

    #region MillPlus-Zyklen

    /// <summary>
    /// Has an entry in probeXmlFileNameDict and so can go through readConfig, unlike the
    /// G6xx-numbered classes below it, none of which has an entry.
    /// </summary>
    public static class globalConfigMillPlus
    {
        public static bool SpeichereIstWerteInAnderemKoordinatensystem = false;
        public static bool VerwendeAdvancedNullpunktTable_M84 = false;
        public static bool SollWerte_BeiI5_Verrechnen = true;
        public static double C1 = 10;



        public static string F2 = "MC843";


    }
    //Secrets of arc Zentrum messen - alt2
    public static class globalConfigMillPlusG621
    {
        /// <summary>
        /// Fields without an initializer start at 0; with no dictionary entry this class can't be
        /// passed to readConfig, whose lookup would throw KeyNotFoundException.
        /// </summary>
        public static Int16 O1;
    }
    //Secrets of arc Zentrum messen - alt1
    public static class globalConfigMillPlusG620
    {
        public static Int16 I3;
        public static Int16 O3;
    }
    //Secrets of arc Zentrum messen - mit 2 Bohrungen
    public static class globalConfigMillPlusG622
    {
        public static Int16 I3;
        public static Int16 O1;
        public static Int16 O2;
    }
    //Secrets of arc Zentrum messen
    public static class globalConfigMillPlusG623
    {
        public static Int16 I3;
        public static Int16 O1;
        public static Int16 O2;
    }
    //Ausrichten entlang einer Linie, 1 Punkt + 1 Winkel (2 Antastungen 1x Linie  1x Nutmitte)
    public static class globalConfigMillPlusG626
    {
        public static Int16 I3;
        public static Int16 O1;
        public static Int16 O2;
        public static Int16 O4;
        public static Int16 O5;
    }
    //Ausrichten entlang einer Linie , Drehwinkel aus 2 Punkte	
    public static class globalConfigMillPlusG627
    {
        public static Int16 I3;
        public static Int16 O1;
        public static Int16 O2;
        public static Int16 O4;
        public static Int16 O5;
    }
    //NEU: Ausrichten eines Rechteckes mit Nulldrehware bei  2 Kanten
    //Ausrichten entlang einer Linie , Drehwinkel aus 2 Punkte
    internal static class globalConfigMillPlusG628
    {
        /// <summary>
        /// Unlike the public classes above, this one and the G6xx classes after it are internal and
        /// give every field an explicit default.
        /// </summary>
        public static double C1 = 20;
        public static double D1 = 0;
        public static double D2 = 90;
        public static Int16 I2 = 0;
        public static Int16 I3 = 0;
        public static Int16 O1 = 0;
        public static Int16 O2 = 0;
        public static Int16 O6 = 0;
    }
    //NEU: Ausrichten eines Rechteckes um 90° oder 0° oder -90° bei einem Winkel Drehung
    internal static class globalConfigMillPlusG629
    {
        public static double D1 = 90;
        public static double D2 = 90;
        public static double D3 = 180;
        public static Int16 I2 = 0;
        public static Int16 I3 = 0;
        public static Int16 O1 = 0;
        public static Int16 O2 = 0;
        public static Int16 O6 = 0;
    }
    //Nutmitte messen
    internal static class globalConfigMillPlusG631
    {
        public static double C1 = 20;
        public static Int16 I3 = 0;
        public static Int16 O1 = 10;
        public static Int16 O2 = 11;
        public static Int16 O3 = 12;
    }
    //Punkt innerhalb einer Fläche antasten und in Mittelwerkzeug übernehmen
    internal static class globalConfigMillPlusG633
    {
        public static double C1 = 20;
        public static Int16 O3 = 0;
    }
    //TS-Durchmesser
    internal static class globalConfigMillPlusG634
    {
        public static double C1 = 20;
        public static Int16 O1 = 0;
        public static Int16 O2 = 0;
    }
    #endregion MillPlus-Zyklen

    #region Heidenhain-Zyklen
    //Spezielle Zyklenvariablen für: 
    #region Zyklen: 401, 402, 403
    //Bezugspunkt setzen in einer von 3 Achsen
    public static class globalConfigProbe
    {
        public static string NrInTabelle = "336";
        public static Int16 MesswertUebergabe = 1;
        /// <summary>
        /// Read by the DatenTchProbe425, 426, 427 and 460 constructors as their
        /// FahrenAufSichereHoehe, so this one field sets that value for all four cycles.
        /// </summary>
        public static Int16 FahrenAufSichereHoehe = 1;
        public static bool SpeichereIstWerteImBezugspunkt = true;
        public static bool SpeichereIstWerteInAnderemKoordinatensystem = true;
    }
    public static class globalConfigProbe401
    {
        /// <summary>
        /// An Int16 without an initializer, so it is 0 until assigned; the same holds for every
        /// uninitialised field in the 401 to 418 classes.
        /// </summary>
        public static Int16 KompensationsModus;
        public static Int16 NullSetzen;
    }
    public static class globalConfigProbe402
    {
        public static Int16 KompensationsModus;
        public static Int16 NullSetzen;
    }
    //Bezugspunkt setzen in einer von 3 Achsen
    public static class globalConfigProbe403
    {
        public static Int16 AusgleichsAchse;
        public static Int16 NullSetzen;
    }
    #endregion  Zyklen: 401, 402, 403
    #region Zyklen: 408,409,410,411
    //Mitte und Breite einer Nut Bohrung oder Bolzen
    //Mitte und Breite einer Nut Bohrung oder Bolzen
    //Mitte und Breite eines Steges oder einer Nut
    //Mitte und Breite eines Steges oder einer Nut
    public static class globalConfigProbe408
    {
        /// <summary>
        /// None of the 408 to 411 classes, nor 418, has an entry in probeXmlFileNameDict, so
        /// readConfig cannot load or save them.
        /// </summary>
        public static Int16 AntastenTsAchse;
    }
    public static class globalConfigProbe409
    {
        public static Int16 AntastenTsAchse;
    }
    public static class globalConfigProbe410
    {
        public static Int16 AntastenTsAchse;
    }
    public static class globalConfigProbe411
    {
        public static Int16 AntastenTsAchse;
    }
    #endregion  Zyklen: 408,409,410,411 END
    #region Zyklen: 412, 413
    //Mitte und Durchmesser eines Lochkreises messen
    public static class globalConfigProbe412
    {
        /// <summary>
        /// The defaults pair a count of 4 with a step of 90, so count times step is 4 × 90 = 360;
        /// 413, 421 and 422 use the same pair.
        /// </summary>
        public static Int16 AnzahlAntastungen = 4;
        public static double WinkelSchritt = 90;
        public static Int16 VerfahrArt = 0;
        public static Int16 AntastenTsAchse = 0;
    }
    //Mitte und Durchmesser eines Lochkreises messen
    public static class globalConfigProbe413
    {
        public static Int16 AnzahlAntastungen = 4;
        public static double WinkelSchritt = 90;
        public static Int16 VerfahrArt = 0;
        public static Int16 AntastenTsAchse = 0;
    }
    #endregion  Zyklen: 412, 413
    #region Zyklen: 414, 415
    //Eckverdrehung aus 2 Punkten
    public static class globalConfigProbe414
    {
        public static Int16 AntastenTsAchse;
        public static Int16 GrundDrehung;
    }
    //Eckverdrehung über zwei Kreislochgruppen 
    public static class globalConfigProbe415
    {
        public static double MP6140;
        public static Int16 AntastenTsAchse;
        public static Int16 GrundDrehung;
    }
    #endregion  Zyklen: 414, 415
    #region Zyklus: 418
    //4 Löcher einzeln messen.
    public static class globalConfigProbe418
    {
        public static Int16 AntastenTsAchse;
    }
    #endregion  Zyklen: 418
    #region Zyklus: 420
    //Eine Achse Messen, Parameter für Ergebnis-Protokoll.
    public static class globalConfigProbe420
    {
        public static Int16 Messprotokoll = 1;
    }
    #endregion  Zyklen: 420
    #region Zyklus: 421
    //Bohrung (Lochkreis) einzeln messen und auswerten.
    public static class globalConfigProbe421
    {
        public static Int16 AnzahlAntastungen = 4;
        public static double WinkelSchritt = 90;
        public static Int16 VerfahrArt = 0;
        /// <summary>
        /// The upper and lower limits default to +1 and -1, a band symmetric around zero. The same
        /// pair appears in 422 to 427, and as TolleranzPlus and TolleranzMinus in 444.
        /// </summary>
        public static double GroestMass = 1;
        public static double KleinstMass = -1;
        public static double TolleranzErsteMitte = 1;
        public static double TolleranzZweiteMitte = 1;
        public static Int16 ProgrammStoppBeiFehler = 0;
        public static string Werkzeugnummer = "0";
        public static Int16 Messprotokoll = 1;
    }
    #endregion  Zyklen: 421
    #region Zyklen: 422
    //Bohrung (Lochkreis) messen und auswerten
    public static class globalConfigProbe422
    {
        public static Int16 AnzahlAntastungen = 4;
        public static double WinkelSchritt = 90;
        public static Int16 VerfahrArt = 0;
        public static double GroestMass = 1;
        public static double KleinstMass = -1;
        public static double TolleranzErsteMitte = 1;
        public static double TolleranzZweiteMitte = 1;
        public static Int16 ProgrammStoppBeiFehler = 0;
        public static string Werkzeugnummer = "0";
        public static Int16 Messprotokoll = 1;
    }
    #endregion  Zyklen: 422
    #region Zyklen: 423
    //Rechteck-Tasche von innen messen und auswerten.
    public static class globalConfigProbe423
    {
        /// <summary>
        /// Two limit pairs, one per dimension, each defaulting to +1/-1; 424 repeats the same
        /// layout.
        /// </summary>
        public static double GroestMass1 = 1;
        public static double KleinstMass1 = -1;
        public static double GroestMass2 = 1;
        public static double KleinstMass2 = -1;
        public static double TolleranzErsteMitte = 1;
        public static double TolleranzZweiteMitte = 1;
        public static Int16 ProgrammStoppBeiFehler = 0;
        public static string Werkzeugnummer = "0";
        public static Int16 Messprotokoll = 1;
    }
    #endregion  Zyklen: 423
    #region Zyklus: 424
    //Rechteck-Zapfen messen und auswerten.
    public static class globalConfigProbe424
    {
        public static double GroestMass1 = 1;
        public static double KleinstMass1 = -1;
        public static double GroestMass2 = 1;
        public static double KleinstMass2 = -1;
        public static double TolleranzErsteMitte = 1;
        public static double TolleranzZweiteMitte = 1;
        public static Int16 ProgrammStoppBeiFehler = 0;
        public static string Werkzeugnummer = "0";
        public static Int16 Messprotokoll = 1;
    }
    #endregion  Zyklus: 424
    #region Zyklus: 425
    //Nutbreiten innen messen und auswerten. Erfasste Werte ins 
    public static class globalConfigProbe425
    {
        /// <summary>
        /// DatenTchProbe425's constructor copies Werkzeugnummer, ProgrammStoppBeiFehler and
        /// Messprotokoll from here. GroestMass and KleinstMass are not copied, so the data object's
        /// own limits start at 0; 426 and 427 follow the same pattern.
        /// </summary>
        public static double GroestMass = 1;
        public static double KleinstMass = -1;
        public static Int16 ProgrammStoppBeiFehler = 0;
        public static string Werkzeugnummer = "0";
        public static Int16 Messprotokoll = 1;
    }
    #endregion  Zyklen: 425
    #region Zyklus: 426
    //Stegbreite von außen messen
    public static class globalConfigProbe426
    {
        public static double GroestMass = 1;
        public static double KleinstMass = -1;
        public static Int16 ProgrammStoppBeiFehler = 0;
        public static string Werkzeugnummer = "0";
        public static Int16 Messprotokoll = 1;
    }
    #endregion  Zyklus: 426
    #region Zyklus: 427
    //Koordinate, Lage und Durchmesser eines Kreiszapfens erfassen und auswerten
    public static class globalConfigProbe427
    {
        public static double GroestMass = 1;
        public static double KleinstMass = -1;
        public static Int16 ProgrammStoppBeiFehler = 0;
        public static string Werkzeugnummer = "0";
        public static Int16 Messprotokoll = 1;
    }
    #endregion  Zyklus: 427
    #region Zyklus: 431
    //Grund und Seitenflöche des Werkstücks messen und einen Hilfsbezugspunkt anhand des sich ergebenden Feintaster-Mittelpunktes ableiten
    public static class globalConfigProbe431
    {
        /// <summary>
        /// Messprotokoll is the only value DatenTchProbe431 takes from a per-cycle class.
        /// </summary>
        public static Int16 Messprotokoll = 1;
    }
    #endregion  Zyklus: 431
    #region Zyklus: 444
    //Ein-3D-Mutter-Antastung-mit-460_445_460
    public static class globalConfigProbe444
    {
        /// <summary>
        /// DatenTchProbe444 copies TolleranzPlus into ToleranzMax and TolleranzMinus into
        /// ToleranzMin, so the data object's band defaults to -1 to +1.
        /// </summary>
        public static double TolleranzPlus = 1;
        public static double TolleranzMinus = -1;
        public static Int16 ProgrammStoppBeiFehler = 0;
    }
//Ende Heidenhain-Zyklen
#endregion Zyklus: 444

#endregion Heidenhain-Zyklen
#endregion Probe Config


    internal static class ConfigReaderWriterProbe
    {
        /// <summary>
        /// filename and fullNameToConfig are shared by the three methods. setFileName fills them
        /// and readConfig and writeConfig use the result, so writeConfig relies on setFileName
        /// having run for the same Type first.
        /// </summary>
        private static string filename;
        private static string fullNameToConfig;
        /// <summary>
        /// Begins with a backslash because setFileName appends it directly to configsDirectoryPath
        /// with no separator of its own.
        /// </summary>
        private static string folderToSave = "\\AlroRiaConfigs";

        /// <summary>
        /// Maps each loadable config class to its file name; it is the only list of classes
        /// readConfig accepts, and the names also appear as text in the error dialogs.
        /// </summary>
        public static Dictionary<Type, string> probeXmlFileNameDict = new Dictionary<Type, string>()
        {
            {typeof(globalConfigMillPlus), "ConfigMillPlusGlobal.xml"},
            {typeof(globalConfigProbe), "ConfigProbeGlobal.xml"},
            {typeof(globalConfigProbe401), "ConfigProbe401.xml"},
            {typeof(globalConfigProbe402), "ConfigProbe402.xml"},
            {typeof(globalConfigProbe403), "ConfigProbe403.xml"},
            {typeof(globalConfigProbe412), "ConfigProbe412.xml"},
            {typeof(globalConfigProbe413), "ConfigProbe413.xml"},
            {typeof(globalConfigProbe414), "ConfigProbe414.xml"},
            {typeof(globalConfigProbe415), "ConfigProbe415.xml"},
            {typeof(globalConfigProbe420), "ConfigProbe420.xml"},
            {typeof(globalConfigProbe421), "ConfigProbe421.xml"},
            {typeof(globalConfigProbe422), "ConfigProbe422.xml"},
            {typeof(globalConfigProbe423), "ConfigProbe423.xml"},
            {typeof(globalConfigProbe424), "ConfigProbe424.xml"},
            {typeof(globalConfigProbe425), "ConfigProbe425.xml"},
            {typeof(globalConfigProbe426), "ConfigProbe426.xml"},
            {typeof(globalConfigProbe427), "ConfigProbe427.xml"},
            {typeof(globalConfigProbe431), "ConfigProbe431.xml"},
            {typeof(globalConfigProbe444), "ConfigProbe444.xml"},
            {typeof(globalConfigProbeSinumerik), "ConfigProbeSinumerik.xml"},
        };

        /// <summary>
        /// Loads one config class from its file into its static fields. setFileName first resolves
        /// the file and makes sure the folder exists. An existing file is then deserialized and
        /// written straight back; a missing file, or one whose load throws, is replaced by
        /// serializing the current static values. Load and write errors are shown or swallowed, not
        /// rethrown; only the lookup and folder creation in setFileName can throw out of this
        /// method.
        /// </summary>
        public static void readConfig(Type globalConfigProbeType)
        {
            setFileName(globalConfigProbeType);
            if (File.Exists(fullNameToConfig))
            {
                try
                {
                    SerializeStatic.Deserialize(globalConfigProbeType, fullNameToConfig);
                    try
                    {
                        // Writes the just-loaded values back to the same file; a failure here is
                        // ignored and neither undoes the load nor sends control to the
                        // unreadable-file branch.
                        SerializeStatic.Serialize(globalConfigProbeType, fullNameToConfig);
                    }
                    catch
                    {
                    }
                }
                catch (Exception)
                {

                    // The lookup succeeds here because setFileName already used the same key.
                    MessageBox.Show(probeXmlFileNameDict[globalConfigProbeType] + " ist beschädigt. Standard wird neu erstellt", "Fehlerbericht");
                    // Writes whatever values the static fields hold after the failed load over the
                    // unreadable file, using the path still set by setFileName.
                    writeConfig(globalConfigProbeType);

                }

            }
            else
            {
                // With no file yet, the current static values are written out (the initializers,
                // unless code changed them), so the file exists for the next call.
                writeConfig(globalConfigProbeType);
            }
        }
        /// <summary>
        /// Serializes the class's static fields to fullNameToConfig; on failure it shows the file
        /// name and the exception message instead of rethrowing.
        /// </summary>
        private static void writeConfig(Type globalConfigProbeType)
        {
            try
            {
                SerializeStatic.Serialize(globalConfigProbeType, fullNameToConfig);
            }
            catch (Exception e)
            {
                MessageBox.Show(probeXmlFileNameDict[globalConfigProbeType] +
                                " konnte nicht geschrieben werden: \n" + e.Message, "Fehlerbericht");
            }
        }
        private static void setFileName(Type globalConfigProbeType)
        {
            // Throws KeyNotFoundException for a Type without an entry, before any path or folder
            // work.
            filename = probeXmlFileNameDict[globalConfigProbeType];
            string dirToSave = GlobalConfiguration.ConfigPfade.configsDirectoryPath + folderToSave;
            // Example: for globalConfigProbe421 the path is configsDirectoryPath followed by
            // \AlroRiaConfigs\ConfigProbe421.xml.
            fullNameToConfig = dirToSave + @"\" + filename;

            // Creating the folder here lets the writes in readConfig and writeConfig succeed on a
            // first run where the folder does not yet exist.
            if (!Directory.Exists(dirToSave))
                Directory.CreateDirectory(dirToSave);
        }
    }
}
