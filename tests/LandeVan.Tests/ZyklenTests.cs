/*
 * Checks that the cycle generators turn filled-in cycle data objects into the expected controller
 * lines, and that a workplane component emits the expected transform lines. A shared helper builds
 * measuring points in the absolute workplane. Each test fills the cycle data from those points'
 * relative millimetre values. It then compares either the head and tail of the generated string
 * array or single lines found anywhere in it.
 */
using System.Collections.Generic;
using System.Linq;
using DatenModell;
using LandeVan;
using LandeVan.DatenImpl;
using LandeVan.Modell;
using ToolManager;
using VISICAD;
using ZENLELIN.BaseGeo;
using Xunit;

namespace LandeVan.Tests
{
    public class ZyklenTests
    {
        /// <summary>
        /// Shared by every point the helper builds; its 1.5 mm radius is added to the approach
        /// distance passed in Messpunkt.
        /// </summary>
        static readonly ITaster taster = new Taster_Userdefined { TasterName = "TS1", Tasterradius_in_mm = 1.5 };

        /// <summary>
        /// Messpunkt im VISI (absolute Arbeitsebene): Flächenpunkt in mm, Normale, Anfahrweg 5 mm, Sicherheitsebene 15 über Zmax 20
        /// </summary>
        static MesspunktVisi Messpunkt(double x, double y, double z, double nx, double ny, double nz)
        {
            var punkt = new VISIPoint();
            // Coordinates are given in millimetres and divided by 1000 before Put, so (10, 0, -5)
            // is stored as (0.01, 0, -0.005); the tests read them back in millimetres through the
            // ...RelInMillimeter properties.
            punkt.Put(x / 1000, y / 1000, z / 1000);
            var normale = new VISIVector();
            normale.Put(nx, ny, nz);
            var wp = new VISIWorkPlane();
            // With the absolute workplane the relative coordinates equal the absolute ones, so
            // expected values can be written straight from the arguments.
            wp.SetAbsolute();
            // The approach distance is 5 + 1.5 = 6.5 mm, and safety level 15 above Zmax 20 gives
            // the Z+35 height that appears in the expected lines.
            return new MesspunktVisi(punkt, normale, taster, wp, 5 + taster.Tasterradius_in_mm)
            {
                SicherheitsEbene = 15,
                Werkstueck = new Werkstück { Zmax = 20 }
            };
        }

        [Fact]
        public void Heidenhain400Grunddrehung()
        {
            // Both points lie on Y0 with normal -Y, so the pre-position sits 6.5 mm out along the
            // normal: Y = 0 − 6.5 = −6.5.
            var p1 = Messpunkt(10, 0, -5, 0, -1, 0);
            var p2 = Messpunkt(50, 0, -5, 0, -1, 0);
            var daten = new DatenTchProbe400(5)
            {
                Messpunkte = new List<MesspunktVisi> { p1, p2 },
                XPunkt1 = p1.X_FlächenPunktRelInMillimeter, YPunkt1 = p1.Y_FlächenPunktRelInMillimeter,
                XPunkt2 = p2.X_FlächenPunktRelInMillimeter, YPunkt2 = p2.Y_FlächenPunktRelInMillimeter,
                MessAchse = (int)Achse.X, VerfahrRichtung = 1, MessHoehe = p1.Z_FlächenPunktRelInMillimeter, SichereHoehe = 25
            };

            string[] zyklus = HeidenHainZyklen.erzeugeZyklenDaten(daten);

            // Only the first 13 lines are compared: the header, the pre-position, the climb to
            // Z+35, then the cycle parameters taken from the data, where Q261 is the point's Z of
            // -5 and Q320 equals the 5 passed to the constructor.
            Assert.Equal(new[]
            {
                " ;OPERATION_BEGINN TCH PROBE 400 GRUNDDREHUNG",
                " L X+10 Y-6.5 R0 FMAX",
                " L Z+35 R0 FMAX",
                " TCH PROBE 400 GRUNDDREHUNG ~",
                "   Q263=+10        ;1. PUNKT 1. ACHSE ~",
                "   Q264=+0         ;1. PUNKT 2. ACHSE ~",
                "   Q265=+50        ;2. PUNKT 1. ACHSE ~",
                "   Q266=+0         ;2. PUNKT 2. ACHSE ~",
                "   Q272=+1         ;MESSACHSE ~",
                "   Q267=+1         ;VERFAHRRICHTUNG ~",
                "   Q261=-5         ;MESSHOEHE ~",
                "   Q320=+5         ;SICHERHEITS-ABST. ~",
                "   Q260=+25        ;SICHERE HOEHE ~",
            }, zyklus.Take(13));
            // The last two lines must retract to the same Z+35 and close with the end marker.
            Assert.Equal(new[] { " L Z+35 R0 FMAX", " ;OPERATION_END" }, zyklus.Skip(zyklus.Length - 2));
        }

        [Fact]
        public void Heidenhain4Messen3DTrenntDieInkrementellenAchsen()
        {
            // All three incremental values must appear in one line, each after its own axis prefix
            // and with no plus sign on positive values.
            string[] zyklus = HeidenHainZyklen.erzeugeZyklenDaten(new DatenTchProbe4 { IX = 1, IY = -2, IZ = 0.5 });
            Assert.Contains(" TCH PROBE 4.2 IX1 IY-2 IZ0.5", zyklus);
        }

        [Fact]
        public void MillPlusG621PositionMitNullpunktVerschiebung()
        {
            var p = Messpunkt(10, 0, -5, 0, -1, 0);
            var daten = new DatenTchMillPlusG621
            {
                Messpunkte = new List<MesspunktVisi> { p },
                X = p.X_FlächenPunktRelInMillimeter, Y = p.Y_FlächenPunktRelInMillimeter - 5, Z = p.Z_FlächenPunktRelInMillimeter,
                I1 = 2, I5 = 1
            };

            Assert.Equal(new[]
            {
                ";N OPERATION_BEGINN G621 MESSEN POSITION",
                "N G0 X10 Y-5",
                "N G0 Z35",
                "N G621 X10 Y-5 Z-5 I1=2 L2=0 I5=1",
                "N G0 Z35",
                ";N OPERATION_END"
            }, MillPlusZyklen.erzeugeZyklenDaten(daten));
        }

        [Fact]
        public void SinumerikCycle977NutInX()
        {
            // The two points face each other along X at X10 and X30, so the slot centre is X20,
            // where the expected G0 lands; S_SETVAL 20 matches the width 30 − 10.
            var links = Messpunkt(10, 30, -5, 1, 0, 0);
            var rechts = Messpunkt(30, 30, -5, -1, 0, 0);
            var daten = new DatenTchSinu977 { Messpunkte = new List<MesspunktVisi> { links, rechts }, S_MA = 1, S_SETVAL = 20, S_FA = 3 };
            daten.MVAR_Mode = MVAR_Basicmodes.NUT;

            string[] zyklus = SinumerikZyklen.erzeugeZyklenDaten(daten);

            // After reaching Z35 the probe moves down under MEAS=1 to the points' Z of -5 before
            // STOPRE.
            Assert.Equal(new[] { "N ;OPERATION_BEGINN CYCLE977 NUT X", "N G0 X20 Y30", "N G0 Z35", "N MEAS=1 G1 Z-5  F300", "N STOPRE" }, zyklus.Take(5));
            Assert.Contains("N CYCLE977(3,,,1,20,,,3,2,0,0,,,1,1,\"\",,,,,,0.7,1,0,,1,1)", zyklus);
        }

        [Fact]
        public void SinumerikCycle998WinkelMitSollwert()
        {
            var p1 = Messpunkt(10, 12.5, -5, 0, -1, 0);
            var p2 = Messpunkt(50, 12.5, -5, 0, -1, 0);
            // The set value is the points' common Y of 12.5, which appears as the fifth cycle
            // argument; S_ID 40 appears right after 201.
            var daten = new DatenTchSinu998_Angle2Points { Messpunkte = new List<MesspunktVisi> { p1, p2 }, S_SETVAL = p1.Y_FlächenPunktRelInMillimeter, S_ID = 40 };

            string[] zyklus = SinumerikZyklen.erzeugeZyklenDaten(daten);

            // The expected header ends with a space, and the assertion requires it.
            Assert.Equal("N ;OPERATION_BEGINN CYCLE998 X WINKEL MESSEN ", zyklus[0]);
            Assert.Contains("N CYCLE998(5,,0,1,12.5,0,,0,2,201,,40,,,,,1,,1,1)", zyklus);
        }

        [Fact]
        public void ArbeitsebeneMitDrehungUmZ()
        {
            // The workplane's X axis is absolute +Y and its Y axis absolute -X, which is a 90°
            // turn about Z at origin (10, 0, 0).
            var wp = new WorkPlaneKomponente(new Punkt3D(10, 0, 0), new Vektor(0, 1, 0), new Vektor(-1, 0, 0), new Vektor(0, 0, 1), "WP2");

            wp.aktualisiereDich(PPS.Sinumerik, true);
            // Skip(1) drops the first line; the rest translate first and then rotate about Z, Y
            // and X in that order.
            Assert.Equal(new[] { "N TRANS X10 Y0 Z0", "N AROT Z90", "N AROT Y0", "N AROT X0" }, wp.AlleZeilen().Skip(1));

            wp.aktualisiereDich(PPS.MillPlus, false);
            // Regenerating the same workplane for the other dialect replaces the lines with one
            // origin line and a single 90° rotation.
            Assert.Equal(new[] { "N G93 X10 Y0 Z0", "N G7 B4=90" }, wp.AlleZeilen().Skip(1));

            // This workplane's Z axis is (0, -1, 0), so it is tilted; the 3-axis output only
            // reports that the Z rotation is used.
            var gekippt = new WorkPlaneKomponente(new Punkt3D(), new Vektor(1, 0, 0), new Vektor(0, 0, 1), new Vektor(0, -1, 0), "WP3");
            gekippt.aktualisiereDich(PPS.MillPlus, false);
            Assert.Equal("; Arbeitsebene in 3-Achs ungültig, nur Drehung um Z verwendet!", gekippt.AlleZeilen()[1]);
        }
    }
}
