/*
 * Builds ErgebnisListe objects by hand and renders them with HtmlTextParser.createHtmlResultFile.
 * The checks cover the status block, the title taken from the program file name, the colour of
 * each deviation and an optional embedded image. A separate test checks that VISIScreenShotCreator
 * writes a PNG next to a given program path.
 */
using System;
using System.IO;
using System.Linq;
using Auswertung;
using Messergebnisse;
using ZENLELIN.BaseGeo;
using Xunit;

namespace Ergebnisse.Tests
{
    public class HtmlReportTests
    {
        /// <summary>
        /// Each result has nominal point (10, 20, 5), tolerance ±0.01 and normal +Z, so istZ − 5 is
        /// the deviation: 5.003 is green, 5.02 red.
        /// </summary>
        private static Ergebnis ergebnis(double istZ) =>
            new Ergebnis(new Punkt3D(10, 20, istZ), new Punkt3D(10, 20, 5), false, 0.01, -0.01, new Vektor(0, 0, 1), 1);

        private static string bericht(params Ergebnis[] ergebnisse)
        {
            ErgebnisListe liste = new ErgebnisListe();
            liste.AddRange(ergebnisse);
            return string.Join("\n", HtmlTextParser.createHtmlResultFile(liste, Path.Combine(Path.GetTempPath(), "Teil1.h")));
        }

        [Fact]
        public void BerichtMitPunktAusserhalbIstNok()
        {
            string html = bericht(ergebnis(5.003), ergebnis(5.02));

            Assert.Contains("<div id=\"statusrot\"><h2>Status NOK</h2></div>", html);
            Assert.Contains("<h1>Teil1</h1>", html);
            // Exactly two coloured cells appear, one per point; splitting on the style marker
            // yields count + 1 parts.
            Assert.Equal(2, html.Split(new[] { "style=\"color: " }, StringSplitOptions.None).Length - 1);
            Assert.Contains("<td> 02</td>", html);
            Assert.Contains("<td style=\"color: red; \"> 0.0200</td>", html);
            Assert.Contains("<td style=\"color: green; \"> 0.0030</td>", html);
            Assert.DoesNotContain("_zenlelin_", html);
        }

        [Fact]
        public void BerichtInToleranzIstOkMitBild()
        {
            string bild = Path.Combine(Path.GetTempPath(), Guid.NewGuid() + ".png");
            // Bytes 1, 2, 3 encode to base64 AQID, which the report must embed inline as a PNG
            // data URI.
            File.WriteAllBytes(bild, new byte[] { 1, 2, 3 });
            ErgebnisListe liste = new ErgebnisListe();
            liste.Add(ergebnis(5.003));

            string html = string.Join("\n", HtmlTextParser.createHtmlResultFile(liste, "Teil1.h", bild));

            Assert.Contains("<div id=\"statusgruen\"><h2>Status OK</h2></div>", html);
            Assert.Contains("src=\"data:image/png;base64,AQID\"", html);
        }

        [Fact]
        public void BildschirmfotoLiegtAlsPngNebenDemProgramm()
        {
            string ordner = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString());
            Directory.CreateDirectory(ordner);

            VISIScreenShotCreator.SavePngFileFromVISI(Path.Combine(ordner, "Teil1.h"));

            byte[] png = File.ReadAllBytes(Path.Combine(ordner, "Teil1.png"));
            // Only the four-byte PNG signature is checked, not the image content.
            Assert.Equal(new byte[] { 0x89, (byte)'P', (byte)'N', (byte)'G' }, png.Take(4).ToArray());
        }
    }
}
