/*
 * Reads measurement report files from the Daten folder through
 * UniversalErgebnisImporter.parseBerichtsFile and checks the ErgebnisListe it returns. The formats
 * covered are Heidenhain .tab with its _calc.tab, Roeders .dat, Zimmer .txt with ndf, PowerInspect
 * .a, and XML written by ErgebnisReaderWriter. Several fixtures describe the same two points, so
 * prüfeZweiPunkte holds the shared deviation and tolerance checks and gleich compares coordinates.
 * The error cases check the exception for a missing companion file, an odd point count and an
 * unknown extension.
 */
using System;
using System.IO;
using Messergebnisse;
using ZENLELIN.BaseGeo;
using Xunit;

namespace Ergebnisse.Tests
{
    public class ErgebnisImportTests
    {
        /// <summary>
        /// Resolves a fixture name against the Daten folder under the AppDomain base directory, so
        /// the fixtures must sit in the build output.
        /// </summary>
        private static string datei(string name) => Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Daten", name);

        /// <summary>
        /// Compares all three coordinates of p, each rounded to stellen decimal places (default 6)
        /// by the xUnit precision overload.
        /// </summary>
        private static void gleich(double x, double y, double z, Punkt3D p, int stellen = 6)
        {
            Assert.Equal(x, p.X, stellen);
            Assert.Equal(y, p.Y, stellen);
            Assert.Equal(z, p.Z, stellen);
        }

        // Punkt 1 liegt 0.003 über der Fläche (in Toleranz), Punkt 2 0.02 daneben (außerhalb)
        private static void prüfeZweiPunkte(ErgebnisListe liste, double vorzeichen = 1)
        {
            // vorzeichen flips only the expected signed deviations for formats whose surface
            // vector arrives reversed; the tolerance flags are checked the same way for every
            // format.
            Assert.Equal(2, liste.Ergebnisse.Length);
            Assert.Equal(0.003 * vorzeichen, liste.Ergebnisse[0].AbweichungIstPunktFlächeZumSollPunktMitVorzeichen, 6);
            Assert.True(liste.Ergebnisse[0].IstInToleranz);
            Assert.Equal(0.02 * vorzeichen, liste.Ergebnisse[1].AbweichungIstPunktFlächeZumSollPunktMitVorzeichen, 6);
            Assert.False(liste.Ergebnisse[1].IstInToleranz);
            // Point 2 is outside tolerance, so the list as a whole must not report every point
            // green.
            Assert.False(liste.sindAllePunkteGrün());
        }

        [Fact]
        public void HeidenhainTabMitCalcTabWirdGelesen()
        {
            // The .tab extension selects the Heidenhain reader.
            ErgebnisListe liste = UniversalErgebnisImporter.parseBerichtsFile(datei("Messung.tab"));

            prüfeZweiPunkte(liste);
            // Actual surface Z 5.003 minus nominal 5 gives the 0.003 deviation checked in
            // prüfeZweiPunkte.
            gleich(10, 20, 5.003, liste.Ergebnisse[0].IstPunktFläche);
            gleich(10, 20, 5, liste.Ergebnisse[0].SollPunkt);
            // Flächenvektor = umgekehrter Anfahrvektor, Toleranzen aus der _calc.tab
            Assert.Equal(1, liste.Ergebnisse[0].FlächenVektor.CZ, 9);
            Assert.Equal(0.005, liste.Ergebnisse[0].ToleranzOben, 9);
            Assert.Equal(-0.005, liste.Ergebnisse[0].ToleranzUnten, 9);
            // eine geleerte Liste hat keine Toleranz
            liste.Clear();
            // Both getters must return exactly 0 for the emptied list instead of throwing.
            Assert.Equal(0, liste.getGrößteTolOben());
            Assert.Equal(0, liste.getGrößteTolUnten());
        }

        [Fact]
        public void HeidenhainCalcTabFindetDieTabDatei()
        {
            // Starting from the _calc.tab instead of the .tab still yields both points; point 2 at
            // X 30.02 is the one 0.02 off.
            ErgebnisListe liste = UniversalErgebnisImporter.parseBerichtsFile(datei("Messung_calc.tab"));
            gleich(30.02, 0, 2, liste.Ergebnisse[1].IstPunktFläche);
        }

        [Fact]
        public void HeidenhainOhneCalcTabMeldetFehlendeDatei()
        {
            // A fresh temp folder holds only Messung.tab, without its _calc.tab companion, so
            // parsing must end in FileNotFoundException.
            string ordner = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString());
            Directory.CreateDirectory(ordner);
            File.Copy(datei("Messung.tab"), Path.Combine(ordner, "Messung.tab"));
            Assert.Throws<FileNotFoundException>(() => UniversalErgebnisImporter.parseBerichtsFile(Path.Combine(ordner, "Messung.tab")));
        }

        [Fact]
        public void RoedersMitKalibrierNummernWirdMitKugelKalibrierungVerrechnet()
        {
            // After the sphere calibration is applied, the Roeders points land on the same
            // coordinates as the Heidenhain fixture.
            ErgebnisListe liste = UniversalErgebnisImporter.parseBerichtsFile(datei("Roeders.dat"));

            prüfeZweiPunkte(liste);
            gleich(10, 20, 5.003, liste.Ergebnisse[0].IstPunktFläche);
            gleich(30.02, 0, 2, liste.Ergebnisse[1].IstPunktFläche);
        }

        [Fact]
        public void RoedersTyp2HälfteKalibrierungHälfteMessung()
        {
            // The probe radius taken from the calibration half of the file must come out as 1.
            ErgebnisListe liste = UniversalErgebnisImporter.parseBerichtsFile(datei("RoedersTyp2.dat"));

            prüfeZweiPunkte(liste);
            gleich(10, 20, 5.003, liste.Ergebnisse[0].IstPunktFläche);
            Assert.Equal(1, liste.Ergebnisse[0].TasterRadius, 9);
        }

        [Fact]
        public void RoedersTyp2MitUngeraderPunktzahlWirdAbgelehnt()
        {
            // Three lines cannot be split into equal calibration and measurement halves, so
            // parsing must fail.
            string datei3 = Path.Combine(Path.GetTempPath(), Guid.NewGuid() + ".dat");
            File.WriteAllLines(datei3, new[] { "0;0;9.5;0;0;10.5", "9.5;0;0;10.5;0;0", "10;20;5;10;20;6" });
            Exception ex = Assert.ThrowsAny<Exception>(() => UniversalErgebnisImporter.parseBerichtsFile(datei3));
            // The word may sit in the exception or in its inner exception, so both messages are
            // joined before searching.
            Assert.Contains("Ungerade", ex.Message + ex.InnerException?.Message);
        }

        [Fact]
        public void ZimmerTxtMitNdfWirdMitKugelKalibrierungVerrechnet()
        {
            // Actual and nominal Z are 4.003 and 4 here, one millimetre lower than in the other
            // fixtures, yet the magnitude of the deviation stays 0.003.
            ErgebnisListe liste = UniversalErgebnisImporter.parseBerichtsFile(datei("Out_Messung.txt"));

            // der Flächenvektor der ndf wird umgekehrt übergeben, daher das Vorzeichen
            prüfeZweiPunkte(liste, -1);
            gleich(10, 20, 4.003, liste.Ergebnisse[0].IstPunktFläche);
            gleich(10, 20, 4, liste.Ergebnisse[0].SollPunkt);
            gleich(30.02, 0, 1, liste.Ergebnisse[1].IstPunktFläche);
        }

        [Fact]
        public void PowerInspectG800ZeilenWerdenGelesen()
        {
            ErgebnisListe liste = UniversalErgebnisImporter.parseBerichtsFile(datei("PowerInspect.a"));

            Assert.Equal(2, liste.Ergebnisse.Length);
            Ergebnis beispiel = liste.Ergebnisse[0];
            gleich(1.14037, 54.73195, 43.54162, beispiel.SollPunkt);
            Assert.Equal(-0.82812, beispiel.FlächenVektor.CX, 9);
            Assert.Equal(0.27726, beispiel.FlächenVektor.CY, 9);
            Assert.Equal(-0.48139, beispiel.FlächenVektor.CZ, 9);
            // Istpunkt ist die Tastermitte, um das Untermaß 0.25 entlang der Normalen verschoben
            gleich(45.16393 + 0.25 * -0.82812, 64.3352 + 0.25 * 0.27726, 42.78122 + 0.25 * -0.48139, beispiel.IstPunktTastermitte);
            // The first point is out of tolerance. The second deviates 0.003, compared to five
            // places.
            Assert.False(beispiel.IstInToleranz);

            Assert.Equal(0.003, liste.Ergebnisse[1].AbweichungIstPunktFlächeZumSollPunktMitVorzeichen, 5);
            Assert.True(liste.Ergebnisse[1].IstInToleranz);
        }

        [Fact]
        public void ErgebnisListeAlsXmlGeschriebenUndGelesen()
        {
            ErgebnisListe liste = UniversalErgebnisImporter.parseBerichtsFile(datei("Messung.tab"));
            string xml = Path.Combine(Path.GetTempPath(), Guid.NewGuid() + ".xml");
            // Writing XML and parsing it back through the same entry point checks that deviations
            // and tolerances survive the round trip.
            ErgebnisReaderWriter.write(liste, xml);

            ErgebnisListe gelesen = UniversalErgebnisImporter.parseBerichtsFile(xml);

            prüfeZweiPunkte(gelesen);
            gleich(10, 20, 5.003, gelesen.Ergebnisse[0].IstPunktFläche);
            Assert.Equal(0.005, gelesen.Ergebnisse[0].ToleranzOben, 9);
        }

        [Fact]
        public void UnbekannteEndungWirdAbgelehnt()
        {
            // A .csv file has no reader in the importer and is refused with
            // NotImplementedException.
            Assert.Throws<NotImplementedException>(() => UniversalErgebnisImporter.parseBerichtsFile(datei("Messung.csv")));
        }
    }
}
