/*
 * Builds a 30 × 20 × 40 mm box in the VISI host and places two measuring points on it. The project
 * is serialised to an .nmp and reloaded the way the export dialog loads it. The reloaded project
 * is then written through ProzessViewExportManager.speichereInFormat, and the returned FileInfo
 * list is checked against the files on disk. The constructor creates a per-instance temp folder
 * and Dispose deletes it recursively.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using DatenModell;
using DatenModell.Utility;
using EdmManagerTabProjekt;
using ToolManager;
using vCheckTabProjekt.Formate;
using VISICAD;
using Xunit;

namespace Export.Tests
{
    /// <summary>
    /// Export im EDM-Manager (008): ein als .nmp gespeichertes Messprojekt wird wie im Export-Dialog geladen und in ein Format geschrieben
    /// </summary>
    public class SpeichernTests : IDisposable
    {
        /// <summary>
        /// xUnit creates one instance per test, so each test gets its own GUID-named folder.
        /// </summary>
        private readonly string ordner = Path.Combine(Path.GetTempPath(), "Export.Tests", Guid.NewGuid().ToString("N"));

        public SpeichernTests() { Directory.CreateDirectory(ordner); }

        public void Dispose() { Directory.Delete(ordner, true); }

        /// <summary>
        /// VISI coordinates are given in metres: Punkt(0.03, 0.02, 0.04) is the far corner at 30,
        /// 20, 40 mm.
        /// </summary>
        internal static VISIPoint Punkt(double x, double y, double z)
        {
            var p = new VISIPoint();
            p.Put(x, y, z);
            return p;
        }

        /// <summary>Zwei Punkte auf einem Quader 30 x 20 x 40 mm: Deckfläche und Seite x = 30 mm</summary>
        private string gespeichertesProjekt()
        {
            VisiHost.Reset();
            VISIBody body = VisiHost.AddBox(Punkt(0, 0, 0), Punkt(0.03, 0.02, 0.04));
            ITaster taster = new Taster_Userdefined() { TasterName = "T3MM", Tasterradius_in_mm = 1.5 };
            var projekt = new MessProjekt() { Elektrodenbody = body, CurrentTaster = taster };
            var wp = new VISIWorkPlane();
            wp.GetDefault();
            Werkstück werkstück = GeoFactory.getWerkstückBoxFromActualWP(body);
            // Each row is a point in metres followed by its normal: the top face centre (15, 10,
            // 40 mm) and the side x = 30 mm at half height.
            foreach (var punktUndNormale in new[] { new[] { 0.015, 0.01, 0.04, 0, 0, 1 }, new[] { 0.03, 0.01, 0.02, 1, 0, 0 } })
            {
                var normale = new VISIVector();
                normale.Put(punktUndNormale[3], punktUndNormale[4], punktUndNormale[5]);
                // The approach length is 2 + 1.5 = 3.5 mm, that is 2 mm plus the probe radius.
                var mp = new MesspunktVisi(Punkt(punktUndNormale[0], punktUndNormale[1], punktUndNormale[2]), normale, taster, wp, 2 + 1.5);
                mp.SicherheitsEbene = 10;
                mp.Werkstueck = werkstück;
                projekt.addMesspunkt(mp);
            }
            string nmp = Path.Combine(ordner, "Ele1.nmp");
            MessProjektSerialisierer.Serialize(projekt, nmp);
            return nmp;
        }

        [Fact]
        public void Gespeichertes_Projekt_in_zwei_Formate_gemeldete_Dateien_sind_geschrieben()
        {
            MessProjekt geladen = MessProjektSerialisierer.Deserialize_Minimum_ForPPs(gespeichertesProjekt());

            List<FileInfo> heidenhain = ProzessViewExportManager.speichereInFormat(Formattyp.Heidenhain530, Path.Combine(ordner, "Ele1" + Formattyp.Heidenhain530.GetExtension()), geladen);
            Assert.Equal(new[] { "Ele1.Tab", "Ele1_calc.Tab", "Ele1.h" }, heidenhain.Select(f => f.Name));
            Assert.All(heidenhain, f => Assert.True(File.Exists(f.FullName), f.Name));
            // The side point at 0.03, 0.01, 0.02 m appears in the program comment as X30 Y10 Z20.
            Assert.Contains(File.ReadAllLines(Path.Combine(ordner, "Ele1.h")), z => z.EndsWith("; MESSPUNKT NR1 X30.0000 Y10.0000 Z20.0000"));

            // ältere Röders-Steuerung: das Programm steht in der .tab, gleich welche Endung der Name hatte
            List<FileInfo> roeders = ProzessViewExportManager.speichereInFormat(Formattyp.RoedersNC2, Path.Combine(ordner, "Ele1_R.txt"), geladen);
            // A single file is reported and written; its name keeps the base and ends in .tab.
            Assert.Equal("Ele1_R.tab", roeders.Single().Name);
            Assert.True(roeders.Single().Exists);
            Assert.False(File.Exists(Path.Combine(ordner, "Ele1_R.txt")));
        }
    }
}
