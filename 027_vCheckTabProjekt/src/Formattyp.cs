/*
 * Declares the file formats with fixed integer codes grouped by hundreds per family, e.g. 1xx for
 * Heidenhain and 4xx for Röders; FormatFilter's ...ByInt methods resolve integers through these
 * values, so changing a value changes which format an integer maps to.
 */
namespace vCheckTabProjekt.Formate
{
	public enum Formattyp
    {
        Andronic = 601,
        AndronicSplit = 602,
        Csv = 501,
        Mitutoyo = 1001,
        Wenzel = 901,

        VisiIges = 201,
        VisiSat = 203,
        VisiStep = 202,

        Calypso = 301,
        Erowa = 502,

        Hexagon = 801,
        HexagonPreset = 802,
        HeidenHain530 = 101,
        HeidenHain530Zyklus3 = 102,
        HeidenHain640 = 103,
        HeidenHain640CYC444 = 104,
        Makino = 701,

        RoedersCALYPSO = 404,
        RoedersUSOFT = 403,
        RoedersNCTyp2 = 405,
        RoedersNCTyp4 = 402,
        RoedersText = 401,
        Zimmer_Welrelin = 1101,

        /// <summary>
        /// Alias members reuse an existing value, so they are interchangeable with their target in
        /// casts, comparisons and switch cases.
        /// </summary>
        Heidenhain530 = HeidenHain530,
        Heidenhain640 = HeidenHain640,
        HHMatrixGenerator530 = 105,
        HHMatrixGenerator640 = 106,
        HeidenHainKalibrierKugel530 = 107,
        HeidenHainKalibrierKugel640 = 108,
        HeidenHainMatrixPP530 = 109,
        HeidenHainMatrixPP640 = 110,
        Calypso2019 = 302,
        RoedersNC4 = RoedersNCTyp4,
        RoedersNC2 = RoedersNCTyp2,
        AndronicThoma = Andronic,
        AndronicEDM = 603,
        AndronicThoma_EDM = AndronicEDM,
        WenzelDmis = 902,
        ZK_Messsystem_HÖndok_Testbetrieb = Zimmer_Welrelin,
        Zimmer_Welrelin_Preset = 1102,
        Quindos = 1201,
        Sinumeric = 1301,
        Sinumeric_SiemensEchtzeit_PP = Sinumeric,
        SinumericMatrixGenerator = 1302,
        Sinumeric_MatrixGenerator = SinumericMatrixGenerator,
        MessProjektExport = 1401,
        Messzyklus = MessProjektExport,
        /// <summary>
        /// MessProjekt, V5MessProjekt and BestFitAusgabe have no case in FormatFilter's switches,
        /// so asking for their extension or filter throws.
        /// </summary>
        MessProjekt = 1402,
        V5MessProjekt = 1403,
        BestFitAusgabe = 1404
    }
}
