using System;
using System.Collections.Generic;
using System.IO;
using System.IO.Pipes;
using System.Threading;
using System.Threading.Tasks;

namespace NamedPipes
{
    public class NamedPipeServer
    {

        private List<Sachbearbeiter> worker;

        /// <summary>
        /// Task in dem die Serverschleife läuft
        /// </summary>
        private Task mytask;
        /// <summary>
        /// Quelle um den Task zu stoppen
        /// </summary>
        private CancellationTokenSource cts;

        /// <summary>
        /// Token zum Abbrechen des Servers
        /// </summary>
        private CancellationToken token;


        /// <summary>
        /// Variable für EventHandle
        /// </summary>
        private EventWaitHandle terminateHandle = new EventWaitHandle(false, EventResetMode.AutoReset);
        
        /// <summary>
        /// Boolean Variable 
        /// </summary>
        private bool running;

        /// <summary>
        /// Konstruktor des Servers
        /// </summary>
        public NamedPipeServer()
        {
            cts = new CancellationTokenSource();
            token = cts.Token;
            worker = new List<Sachbearbeiter>();
        }
        /// <summary>
        /// Schleife, die nacheinander die Clients annimmt
        /// </summary>
        private void ServerLoop()
        {
            while (running)
            {
                ProcessNextClient();
                if (token.IsCancellationRequested) { token.ThrowIfCancellationRequested(); }
            }
            terminateHandle.Set();
        }

        /// <summary>
        /// Methode zum starten des Servers
        /// </summary>
        public void Run()
        {

            mytask = new Task(ServerLoop, token);
            running = true;
            mytask.Start();
        }

        /// <summary>
        /// Methode um einen Sachbearbeiter anzumelden.
        /// </summary>
        public void addSachbearbeiter(Sachbearbeiter derSachbearbeiter)
        {
            lock(worker)
                worker.Add(derSachbearbeiter);
        }

        public void removeSachbearbeiter(Sachbearbeiter derSachbearbeiter)
        {
            lock (worker)
                worker.Remove(derSachbearbeiter);
        }
        /// <summary>
        /// Methode um den Server zu stoppen. Dazu wird der Task abgebrochen
        /// und höchstens fünf Sekunden auf ihn gewartet.
        /// </summary>
        public void stop()
        {
            running = false;
            cts.Cancel();
            try
            {
                // die Schleife wartet auf den nächsten Client: ein letzter Client weckt sie
                using (NamedPipeClientStream wecker = new NamedPipeClientStream(Config.PipeName))
                {
                    wecker.Connect(1000);
                }
                mytask.Wait(5000);
            }
            catch (Exception)
            {
            }
        }



        /// <summary>
        /// Eine Methode um zu schauen ob eine nachricht OK ist und dann den zuständigen worker zu finden.
        /// </summary>
        /// <param name="dieNachricht">Nachricht die bearbeitet werden soll</param>
        /// <returns>Antwort des workers</returns>
        private string bearbeiteNachricht(Nachricht dieNachricht)
        {
            if (!dieNachricht.IsValid) { return Nachricht.FAILED; }
            Sachbearbeiter derWorker = worker.Find(x => { return x.getCode == dieNachricht.Code; });
            if (derWorker == null)
            {
                return Nachricht.FAILED;
            }
            return derWorker.Antwort(dieNachricht.message);
        }

        /// <summary>
        /// Methode zum Annehmen eines neuen Clients.
        /// </summary>
        private void ProcessNextClient()
        {
            NamedPipeServerStream pipeStream = new NamedPipeServerStream(Config.PipeName, PipeDirection.InOut, 254);

            // Wait for a client to connect
            pipeStream.WaitForConnection();
            if (!running)
            {
                // von stop() zum Beenden geweckt
                pipeStream.Dispose();
                return;
            }

            Thread t = new Thread(new ParameterizedThreadStart(handleClient));
            t.Start(pipeStream);
        }

        /// <summary>
        /// Methode handleClient
        /// Dieser Thread wird für jeden Client neu aufgemacht.
        /// Es wird eine Schleife erzeugt in der so lange auf Nachrichten reagiert wird,
        /// bis der Client die Nachricht DISCONNECT sendet.
        /// In dieser Schleife wird auch nach dem CancelToken geguckt, ob das Programm/der Prozess vom Hauptprozess
        /// beendet werden soll.
        /// </summary>
        /// <param name="o"></param>
        private void handleClient(object o)
        {
            NamedPipeServerStream pipeStream = (NamedPipeServerStream)o;
            StreamReader reader = new StreamReader(pipeStream);
            StreamWriter writer = new StreamWriter(pipeStream);


            try
            {
                while (true)
                {
                    if (token.IsCancellationRequested)
                    {
                        // die Pipe schließt finally
                        return;
                    }

                    string temp;
                    temp = reader.ReadLine();
                    if (temp == null || temp == Nachricht.DISCONNECT)
                    {
                        break;
                    }
                    Nachricht dieNachricht = new Nachricht(temp);
                    string antwort = bearbeiteNachricht(dieNachricht);

                        writer.WriteLine(antwort);
                        writer.Flush();


                }
            }
            catch (IOException)
            {
                // der Client hat die Verbindung abgebrochen
            }
            finally
            {
                pipeStream.Close();
                pipeStream.Dispose();
            }
        }
    }
}
