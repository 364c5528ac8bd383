namespace NamedPipes
{
    /// <summary>
    /// Ein Interface für die Sachbearbeiter(Worker) die Nachrichten verarbeiten.
    /// Nachrichten die mit dem Code eines Sachbearbeiters beginnen werden an diesen weitergegeben.
    /// </summary>
    public interface Sachbearbeiter
    {
        string getCode { get; }

        string Antwort(string Nachricht);
    }
}
