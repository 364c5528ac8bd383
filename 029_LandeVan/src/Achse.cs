namespace LandeVan
{
    /// <summary>
    /// Messachse der Heidenhain-Antastzyklen (Q272): 1 = Hauptachse X, 2 = Nebenachse Y, 3 = Tastsystem-Achse Z
    /// </summary>
    enum Achse { X = 1, Y = 2, Z = 3 }
}
