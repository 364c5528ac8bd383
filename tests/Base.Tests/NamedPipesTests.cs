using System.IO;
using System.IO.Pipes;
using System.Threading;
using NamedPipes;
using Xunit;

namespace Base.Tests
{
    public class NamedPipesTests
    {
        private class Echo : Sachbearbeiter
        {
            public string getCode => "ECHO";
            public string Antwort(string Nachricht) => "Antwort auf " + Nachricht;
        }

        /// <summary>Antwortet erst, wenn frei gesetzt ist</summary>
        private class Warte : Sachbearbeiter
        {
            public readonly ManualResetEventSlim gerufen = new ManualResetEventSlim(), frei = new ManualResetEventSlim();
            public string getCode => "WARTE";
            public string Antwort(string Nachricht) { gerufen.Set(); frei.Wait(5000); return "fertig"; }
        }

        [Fact]
        public void RegisteredSachbearbeiterAnswersAndServerStops()
        {
            NamedPipeServer server = new NamedPipeServer();
            server.addSachbearbeiter(new Echo());
            server.Run();
            NamedPipeClient client = new NamedPipeClient();
            client.connect(5000);
            Assert.Equal("Antwort auf ECHO hallo", client.sendMessageAndRecieveAnswer("ECHO hallo"));
            Assert.Equal(Nachricht.FAILED, client.sendMessageAndRecieveAnswer("UNBEKANNT x"));
            client.disconnect();
            var sw = System.Diagnostics.Stopwatch.StartNew();
            server.stop();
            Assert.True(sw.ElapsedMilliseconds < 4000);
            Assert.Throws<System.TimeoutException>(() => new NamedPipeClient().connect(300));
        }

        [Fact]
        public void AbgebrochenerClientUndClientBeimStopWerdenGeschlossen()
        {
            NamedPipeServer server = new NamedPipeServer();
            Warte warte = new Warte();
            server.addSachbearbeiter(new Echo());
            server.addSachbearbeiter(warte);
            server.Run();
            // der Client bricht ab, während der Server an der Antwort arbeitet: das Schreiben der Antwort scheitert
            using (NamedPipeClientStream abbrecher = new NamedPipeClientStream(Config.PipeName))
            {
                abbrecher.Connect(5000);
                StreamWriter schreiber = new StreamWriter(abbrecher);
                schreiber.WriteLine("WARTE x");
                schreiber.Flush();
                Assert.True(warte.gerufen.Wait(5000));
            }
            warte.frei.Set();
            NamedPipeClient client = new NamedPipeClient();
            client.connect(5000);
            Assert.Equal("Antwort auf ECHO a", client.sendMessageAndRecieveAnswer("ECHO a"));
            server.stop();
            // nach dem Stop beantwortet der Server noch die wartende Nachricht und schließt dann die Pipe;
            // sind alle Pipes geschlossen, nimmt niemand mehr eine Verbindung an
            Assert.Equal("Antwort auf ECHO b", client.sendMessageAndRecieveAnswer("ECHO b"));
            Thread.Sleep(200);
            Assert.Throws<System.TimeoutException>(() => new NamedPipeClient().connect(300));
        }
    }
}
