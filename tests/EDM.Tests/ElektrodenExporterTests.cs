using System.IO;
using System.Linq;
using System.Text.RegularExpressions;
using EDM_Datenmodell;
using EdmLinkTabProjekt;
using Xunit;

namespace EDM.Tests
{
    /// <summary>
    /// The EDM-Link tab's export: the program is chosen by the save dialog's filter index, as
    /// EdmLinkTabControl reads the chosen description from the filter, and gets the selected electrodes.
    /// </summary>
    public class ElektrodenExporterTests
    {
        private static string[] exportiereE1(int filterIndex, string dateiname)
        {
            Functions.myEnvrionment.EinheitMulti = 1000;
            Functions.myEnvrionment.Datum = "2026/01/02 10:00:00";
            DatenAusVisi daten = new VisiXMLParser().Parse(PostProzessorTests.Xml);
            string beschreibung = ElektrodenExporter.createFilterString().Split('|')[(filterIndex - 1) * 2];
            var auswahl = daten.myElektrodenNeutralListe.Where(e => e.Name == "E1").ToList();
            return ElektrodenExporter.exportiereElektrodenListe(dateiname, beschreibung, auswahl, daten.myWerkstueckNeutralListe, PostProzessorTests.Xml)
                .Select(d => d.FullName).ToArray();
        }

        [Fact]
        public void ExeronAusVisualBasicBekommtDieAusgewaehltenElektroden()
        {
            string datei = Path.Combine(PostProzessorTests.NeuerOrdner(), "Job.xml");

            Assert.Equal(new[] { datei }, exportiereE1(7, datei));
            // one work step per physical electrode (2 roughing, 1 finishing) at each of E1's two positions
            var schritte = Regex.Matches(File.ReadAllText(datei), "<WorkstepSpark_UID>([^<]*)").Cast<Match>().Select(m => m.Groups[1].Value);
            Assert.Equal(new[] { "Job-E1 POS1", "Job-E1 POS1", "Job-E1 POS1", "Job-E1 POS2", "Job-E1 POS2", "Job-E1 POS2" }, schritte);
        }

        [Fact]
        public void ZimmerAusCSharpSchreibtNurWerkstueckeMitAusgewaehltenElektroden()
        {
            string ordner = PostProzessorTests.NeuerOrdner();

            Assert.Equal(new[] { "Platte1.xml" }, exportiereE1(9, Path.Combine(ordner, "Job.xml")).Select(Path.GetFileName));
            Assert.True(File.Exists(Path.Combine(ordner, "Platte1.xml")));
            Assert.False(File.Exists(Path.Combine(ordner, "Platte2.xml")));
        }
    }
}
