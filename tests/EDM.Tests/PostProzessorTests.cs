using System;
using System.Data;
using System.IO;
using System.Linq;
using System.Xml.Linq;
using EDM_PostProcessoren;
using ReportFunktionen;
using VisiElektrodeData;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace EDM.Tests
{
    /// <summary>
    /// The C# programs (006) on Daten/Form2.xml: Platte1 holds E1 at two positions (2 roughing, 1 finishing
    /// electrode), Platte2 the round E2 (1 roughing electrode).
    /// </summary>
    public class PostProzessorTests
    {
        internal static string Xml => Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Daten", "Form2.xml");

        internal static string NeuerOrdner()
        {
            string ordner = Path.Combine(Path.GetTempPath(), "EDM.Tests", Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(ordner);
            return ordner;
        }

        [Fact]
        public void ZimmerSchreibtJeWerkstueckEineXml()
        {
            string ordner = NeuerOrdner();

            var dateien = new ZK_PP().exportierePP(ElektrodeXMLParser.parseVisiXML(Xml), Path.Combine(ordner, "Job.xml"), new[] { "E1", "E2" });

            Assert.Equal(new[] { "Platte1.xml", "Platte2.xml" }, dateien.Select(d => d.Name));
            XElement projekt = XDocument.Load(Path.Combine(ordner, "Platte1.xml")).Root.Element("Data").Element("Project");
            Assert.Equal("Platte1", projekt.Element("Name").Value);
            Assert.Equal("Einsatz", projekt.Element("Remark").Value);
            XElement e1 = projekt.Element("Order").Element("LogEle");
            Assert.Equal(new[] { "E1", "Kupfer", "20", "10", "15" }, new[] { "Name", "RawMat", "DimensionX", "DimensionY", "DimensionZ" }.Select(n => e1.Element(n).Value));
            Assert.Equal(new[] { "2", "0.3", "Zirkular", "1" }, new[] { "Count", "UnderSize", "EroCycle", "Quadratic" }.Select(n => e1.Element("Roughing").Element(n).Value));
            Assert.Equal("0.05", e1.Element("Finishing").Element("UnderSize").Value);
            Assert.Null(e1.Element("PreFinishing"));
            var positionen = e1.Elements("EroPos").ToList();
            Assert.Equal(new[] { "Platte1", "50", "30", "10", "-12", "90" }, new[] { "LogWrk", "StartPosX", "StartPosZ", "SecPosZ", "EndPosZ", "EndPosC" }.Select(n => positionen[0].Element(n).Value));
            Assert.Equal("120", positionen[1].Element("EndPosX").Value);

            XElement e2 = XDocument.Load(Path.Combine(ordner, "Platte2.xml")).Descendants("LogEle").Single();
            // round section: the diameter as X, no Y
            Assert.Equal(new[] { "E2", "8", "0" }, new[] { "Name", "DimensionX", "DimensionY" }.Select(n => e2.Element(n).Value));
            Assert.Equal(new[] { "0.2", "0" }, new[] { "UnderSize", "Quadratic" }.Select(n => e2.Element("Roughing").Element(n).Value));
        }

        [Fact]
        public void ZimmerProjektnameAusDenErstenZeichenDesWerkstuecks()
        {
            string ordner = NeuerOrdner();
            edmLink_Configuration.globalConfigZKGenius.ProjektNameLinksLaenge = 5;
            try
            {
                new ZK_PP().exportierePP(ElektrodeXMLParser.parseVisiXML(Xml), Path.Combine(ordner, "Job.xml"));
            }
            finally { edmLink_Configuration.globalConfigZKGenius.ProjektNameLinksLaenge = 0; }

            XElement projekt = XDocument.Load(Path.Combine(ordner, "Platte2.xml")).Descendants("Project").Single();
            Assert.Equal("Platt", projekt.Element("Name").Value);
            Assert.Equal("Platte2", projekt.Element("Order").Element("Name").Value);
        }

        [Fact]
        public void ReportHatEineZeileJePhysischeElektrode()
        {
            string datei = Path.Combine(NeuerOrdner(), "Report.xlsx");

            var dateien = new Report_PP().exportierePP(ElektrodeXMLParser.parseVisiXML(Xml), datei, new[] { "E1", "E2" });

            Assert.Equal(datei, dateien.Single().FullName);
            Assert.Equal(new[]
            {
                "Nummer\tBenennung\tAbmessung\tMaterial\tUntermaß\tRef Ursprung\tNotiz\tSandstr.\tOK",
                "1\tE1-R-1\t20x10x60\tKupfer\t0.3\tAbsolut\tRippe\t\t",
                "2\tE1-R-2\t20x10x60\tKupfer\t0.3\tAbsolut\tRippe\t\t",
                "3\tE1-F-1\t20x10x60\tKupfer\t0.05\tAbsolut\tRippe\t\t",
                "4\tE2-R-1\t8x8x50\tGraphit\t0.2\tAbsolut\t\t\t",
            }, File.ReadAllLines(datei));
        }

        [Fact]
        public void LeereTabelleWirdNichtExportiert()
        {
            var ex = Assert.Throws<Exception>(() => new DataTable().ExportToExcel(Path.Combine(NeuerOrdner(), "leer.xlsx")));
            Assert.Contains("Null or empty input table", ex.Message);
        }

        [Fact]
        public void MitsubishiSchreibtEdmUndHauptprogrammDerAusgewaehltenElektroden()
        {
            string ordner = NeuerOrdner();

            var dateien = new Mitsubishi_PP().exportierePP(ElektrodeXMLParser.parseVisiXML(Xml), Path.Combine(ordner, "Job.edm"), new[] { "E1" });

            Assert.Equal(new[] { "Job.edm", "Main.nc" }, dateien.Select(d => d.Name));
            Assert.Equal(new[] { "[T01]", "[T11]", "[T12]", "[T13]", "[W1]" }, File.ReadAllLines(Path.Combine(ordner, "Job", "Job.edm")).Where(z => z.StartsWith("[")));
            Assert.Contains("MODELNAME=Platte1.x_t", File.ReadAllLines(Path.Combine(ordner, "Job", "Job.edm")));
            string[] nc = File.ReadAllLines(Path.Combine(ordner, "Job", "Program", "Main.nc"));
            Assert.Equal("W1SX50.000SY40.000SZ10.000SC-90.000X50.000Y40.000Z-12.000T11,13R0.300,0.050M55(20)NB1", nc[2]);
            Assert.StartsWith("W1SX120.000SY40.000SZ10.000SC", nc[3]);
            Assert.Equal(new[] { "/DEF-T", "T11Q0N0P6", "T12Q0N0P6", "T13Q0N0P6", "/DEF-W", "W1Q0N0P6", "%" }, nc.Skip(4));
        }
    }
}
