using System;
using System.IO;
using System.Linq;
using Datenmodell_EdmManager;
using VisiElektrodeData;
using XmlImportManager;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace Base.Tests
{
    public class EdmProjektTests
    {
        private static string xml => Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Daten", "P1.xml");

        [Fact]
        public void ElektrodenXmlWirdZumBaum()
        {
            VisiElektrodeData.Projekt p = ElektrodeXMLParser.parseVisiXML(xml);
            Assert.Equal("P1", p.Name);
            Assert.Equal(new[] { "Platte1", "Platte2" }, p.Werkstuecke.Select(w => w.Name));
            Electrode e1 = p.Werkstuecke[0].EdmGruppen[0].Edm_Sets[0].Elektroden.Single();
            Assert.Equal("E1", e1.myRohdaten.name);
            Assert.Equal(20, e1.myGeometriedaten.widthInMillimeter, 6);
            Assert.Equal(2, e1.AnzahlSchruppelektroden);
            Assert.Equal(1, e1.AnzahlSchlichtelektroden);
            Assert.Equal(2, p.getAlleElektroden.Count);
        }

        [Fact]
        public void ProjektMitZweiWerkstückenWirdImportiertUndGespeichert()
        {
            DB db = new DB();
            XmlImporter.CurrentImporter.ErzeugeKomplettesProjekt(xml, db);
            Datenmodell_EdmManager.Projekt proj = db.alleProjekte.Last();
            Assert.Equal("P1", proj.Benennung);
            Assert.Equal(new[] { "Platte1", "Platte2" }, proj.AlleFormplatten.Select(f => f.Benennung));
            Formplatte platte2 = proj.AlleFormplatten[1];
            Assert.Contains(platte2.Dokumente, d => d.DateiName.StartsWith("Platte2"));
            LogElektrode e2 = platte2.AlleLogischenElektroden.Single();
            Assert.Equal("E2", e2.Benennung);
            Assert.Equal(new[] { "E2-R" }, e2.AllePhysEles.Select(p => p.Benennung));
            Assert.Equal(new[] { "E2-R-1" }, e2.AllePhysEles[0].AlleElektrodenExemplare.Select(x => x.Benennung));

            db.serializeList();
            DB geladen = new DB();
            Datenmodell_EdmManager.Projekt wieder = geladen.getProjektNachID(proj.ID);
            Assert.Equal(new[] { "Platte1", "Platte2" }, wieder.AlleFormplatten.Select(f => f.Benennung));
            Assert.Equal(new[] { "E1-R", "E1-F" }, wieder.AlleFormplatten[0].AlleLogischenElektroden[0].AllePhysEles.Select(p => p.Benennung));
            geladen.deleteProjekt(proj.ID);
            geladen.serializeList();
        }
    }
}
