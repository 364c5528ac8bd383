namespace NamedPipes
{
    /// <summary>
    /// Klasse Config
    /// Enthält statische Daten für die Pipe.
    /// </summary>
    public static class Config
    {
        public static string PipeName { get { return "Leitung1"; } }

    }
}
