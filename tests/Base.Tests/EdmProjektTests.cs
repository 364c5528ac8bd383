/*
 * These tests run the electrode import end to end. P1.xml is parsed into the VisiElektrodeData
 * tree, imported into a DB project, saved with serializeList and loaded back through a fresh DB.
 * Another test imports the same XML into an existing plate. The last one builds a project in code
 * to follow how statuses climb upward. The assembly attribute below turns off parallel test runs,
 * so these tests never touch the DB store at the same time.
 */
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
        /// <summary>
        /// The path is resolved from the test output folder, so Daten/P1.xml has to be present
        /// there when the tests run.
        /// </summary>
        private static string xml => Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Daten", "P1.xml");

        [Fact]
        public void ElektrodenXmlWirdZumBaum()
        {
            // Projekt is written with its namespace because both imported namespaces declare a
            // type of that name. parseVisiXML only builds the electrode tree and does not touch
            // any DB.
            VisiElektrodeData.Projekt p = ElektrodeXMLParser.parseVisiXML(xml);
            Assert.Equal("P1", p.Name);
            Assert.Equal(new[] { "Platte1", "Platte2" }, p.Werkstuecke.Select(w => w.Name));
            Electrode e1 = p.Werkstuecke[0].EdmGruppen[0].Edm_Sets[0].Elektroden.Single();
            Assert.Equal("E1", e1.myRohdaten.name);
            // The third argument compares to six decimal places, so small floating-point error in
            // the parsed width still passes.
            Assert.Equal(20, e1.myGeometriedaten.widthInMillimeter, 6);
            Assert.Equal(2, e1.AnzahlSchruppelektroden);
            Assert.Equal(1, e1.AnzahlSchlichtelektroden);
            Assert.Equal(2, p.getAlleElektroden.Count);
        }

        [Fact]
        public void ProjektMitZweiWerkstückenWirdImportiertUndGespeichert()
        {
            DB db = new DB();
            // The import adds the project to this DB instance, and it is picked up as the last
            // entry of alleProjekte.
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
            // A fresh DB finds the project by its ID only through what serializeList wrote.
            Datenmodell_EdmManager.Projekt wieder = geladen.getProjektNachID(proj.ID);
            Assert.Equal(new[] { "Platte1", "Platte2" }, wieder.AlleFormplatten.Select(f => f.Benennung));
            // E1 has two roughing and one finishing count in the XML, yet it yields one physical
            // electrode per type, named E1-R and E1-F.
            Assert.Equal(new[] { "E1-R", "E1-F" }, wieder.AlleFormplatten[0].AlleLogischenElektroden[0].AllePhysEles.Select(p => p.Benennung));
            // The reloaded project is deleted and the list saved again, so the saved store does
            // not keep this test's project.
            geladen.deleteProjekt(proj.ID);
            geladen.serializeList();
        }
    
        // Eine XML zu einer vorhandenen Platte: die Dokumente kommen aus dem Ordner, den der Import der Platte gefunden hat
        [Fact]
        public void XmlWirdZuVorhandenerFormplatteHinzugefügt()
        {
            DB db = new DB();
            XmlImporter.CurrentImporter.ErzeugeKomplettesProjekt(xml, db);
            Formplatte platte1 = db.alleProjekte.Last().AlleFormplatten[0];

            XmlImporter.CurrentImporter.fügeXMLZuVorhandenerFormplatteHinzu(xml, platte1);

            Assert.EndsWith("Platte1", platte1.RelativerPfad);
            Assert.Contains(platte1.Dokumente, d => d.DateiName.StartsWith("Platte1"));
        }

        // Sind alle Exemplare erledigt, werden es Elektrode, Platte und Projekt; ein wieder geöffnetes nimmt die Platte zurück
        [Fact]
        public void StatusErledigtSteigtBisZumProjektAuf()
        {
            Datenmodell_EdmManager.Projekt proj = new DB().erzeugeProjekt("P", "");
            Formplatte platte = proj.erstelleFormplatte("Platte");
            PhysElektrode phys = platte.erstelleLogischeElektrode("E1", "1").erstellePhysElektrode("E1-R", ElektrodenTyp.Schruppen);
            EleExemplar a = phys.erstelleElektrodenExemplar("E1-R-1"), b = phys.erstelleElektrodenExemplar("E1-R-2");

            a.Status = AktuellerStatus.Erledigt;
            // One of two exemplars being done is not enough for the plate.
            Assert.Equal(AktuellerStatus.InVorbereitung, platte.Status);
            b.Status = AktuellerStatus.Erledigt;
            Assert.Equal(AktuellerStatus.Erledigt, platte.Status);
            Assert.Equal(AktuellerStatus.Erledigt, proj.Status);
            b.Status = AktuellerStatus.Nacharbeit;
            Assert.Equal(AktuellerStatus.Nacharbeit, platte.Status);
        }
}
}
