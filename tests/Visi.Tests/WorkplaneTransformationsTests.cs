using VISICAD;
using Xunit;
using ZENLELIN.Utility.Datenmodell_VISI;

namespace Visi.Tests
{
    public class WorkplaneTransformationsTests
    {
        private static VISIPoint P(double x, double y, double z) { var p = new VISIPoint(); p.Put(x, y, z); return p; }

        private static void Same(double x, double y, double z, double ax, double ay, double az)
        {
            Assert.Equal(x, ax, 9);
            Assert.Equal(y, ay, 9);
            Assert.Equal(z, az, 9);
        }

        [Fact]
        public void PointAndVectorOfTheActiveWorkplaneGoToAbsoluteAndBack()
        {
            // Workplane at (0.1, 0.2, 0.05) m, turned so that its X is absolute Y, its Y absolute Z and its Z absolute X
            VisiHost.Reset();
            var definition = new VISIList();
            definition.Init(3, 4);
            definition.AddItem(P(0.1, 0.2, 0.05));
            definition.AddItem(P(0.1, 0.3, 0.05));
            definition.AddItem(P(0.1, 0.2, 0.15));
            var wp = new VISIWorkPlane();
            wp.Create(definition);
            wp.SetName("Gedreht");
            wp.Activate();

            // (0.01, 0.02, 0.03) in the workplane = origin + 0.01 * Y + 0.02 * Z + 0.03 * X absolute
            VISIPoint abs = P(0.01, 0.02, 0.03).transformPunktFromAktuellToAbs();
            Same(0.13, 0.21, 0.07, abs.X, abs.Y, abs.Z);

            VISIPoint back = abs.transformPunktFromAbsToAktuell();
            Same(0.01, 0.02, 0.03, back.X, back.Y, back.Z);

            // a direction turns without the shift: workplane Z is absolute X, absolute Z is workplane Y
            var z = new VISIVector();
            z.Put(0, 0, 1);
            VISIVector zAbs = z.transformVectorFromAktuellToAbs();
            Same(1, 0, 0, zAbs.CX, zAbs.CY, zAbs.CZ);
            VISIVector zBack = z.transformVectorFromAbsToAktuell();
            Same(0, 1, 0, zBack.CX, zBack.CY, zBack.CZ);
        }
    }
}
