using System.IO;
using System.IO.Pipes;

namespace NamedPipes
{
    public class NamedPipeClient
    {
        /// <summary>
        /// Pipe zum Server
        /// </summary>
        private NamedPipeClientStream pipeStream;
        /// <summary>
        /// Reader des Clients
        /// </summary>
        private StreamReader reader;
        /// <summary>
        /// Writer des Client
        /// </summary>
        private StreamWriter writer;

        /// <summary>
        /// Ist der Client mit einem Server verbunden
        /// </summary>
        public bool IsConnected { get; private set; }

        /// <summary>
        /// Konstruktor des NamedPipeClient
        /// Initialisiert alle Instanzvariablen.
        /// </summary>
        public NamedPipeClient()
        {
            pipeStream = new NamedPipeClientStream(Config.PipeName);
            reader = new StreamReader(pipeStream);
            writer = new StreamWriter(pipeStream);
            IsConnected = false;
        }

        /// <summary>
        /// beim zerstören des clients wird die verbindung zur pipe gecloset.
        /// </summary>
        ~NamedPipeClient()
        {
            pipeStream.Close();
        }

        /// <summary>
        /// Verbindet den Client mit dem NamedPipeServer.
        /// </summary>
        /// <param name="TimeoutInMilliSeconds">TimeOut für die Verbindung mit dem Server</param>
        public void connect(int TimeoutInMilliSeconds = 1000)
        {
            pipeStream.Connect(TimeoutInMilliSeconds);
            IsConnected = true;
        }

        /// <summary>
        /// Methode um sich wieder abzumelden.
        /// </summary>
        public void disconnect()
        {
            if (IsConnected)
            {
                sendMessageAndRecieveAnswer(Nachricht.DISCONNECT);
                IsConnected = false;
            }
        }

        /// <summary>
        /// Methode zum Senden der Nachricht.
        /// Sendet eine Nachricht an den Server.
        /// </summary>
        public string sendMessageAndRecieveAnswer(string message)
        {
            if (!IsConnected)
            {
                return Nachricht.FAILED;
            }
            writer.WriteLine(message);
            writer.Flush();
            return reader.ReadLine();
        }
    }
}
