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
    }
}
