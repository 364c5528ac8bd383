namespace vCheckTabProjekt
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
        Zimmer_Welrelin = 1101

    }
}
