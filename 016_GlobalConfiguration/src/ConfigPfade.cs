using System;
using System.IO;
using System.Reflection; // benötigt für [System.Reflection.Assembly]::GetExecutingAssembly().Location
using ZENLELIN.Utility;


namespace GlobalConfiguration
{
    /// <summary>
    /// Quelle: GlobalConfiguration.dll
    /// </summary>
    [Serializable]
    public static class ConfigPfade
    {

        public static string OrdnerZurÜberwachung = @"C:\Temp";

        // Der Ort, wo der aktuelle Anwender arbeitet.
        public static User aktuellerAnwender = User.ZENLELIN;

        [NonSerialized]
        public static string configsDirectoryPath = System.IO.Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location).ToString() + @"\Einstellungen";
    }
}
