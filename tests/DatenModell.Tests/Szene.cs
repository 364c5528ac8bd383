using System;
using System.IO;
using GlobalConfiguration;
using ToolManager;
using VISICAD;
using Xunit;
using ZENLELIN.Utility.Datenmodell_VISI;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace DatenModell.Tests
{
    /// <summary>
    /// Ein Werkstück im VISI-Stand-in und Messpunkte darauf, wie der Picker sie erzeugt
    /// </summary>
    internal static class Szene
    {
        internal static readonly string Ordner = Path.Combine(Path.GetTempPath(), "DatenModellTests_" + Guid.NewGuid().ToString("N"));

        static Szene()
        {
            ConfigPfade.configsDirectoryPath = Ordner;
        }

        internal static VISIPoint Punkt(double x, double y, double z)
        {
            var p = new VISIPoint();
            p.Put(x, y, z);
            return p;
        }

        internal static VISIWorkPlane Arbeitsebene(VISIPoint origin, VISIPoint aufX, VISIPoint inXY)
        {
            var punkte = new VISIList();
            punkte.Init(3, 4);
            punkte.AddItem(origin);
            punkte.AddItem(aufX);
            punkte.AddItem(inXY);
            var wp = new VISIWorkPlane();
            wp.Create(punkte);
            return wp;
        }

        /// <summary>
        /// Quader 100 x 80 x 30 mm im Ursprung; aktive Arbeitsebene "WP1": Ursprung (10, 20, 30) mm, X entlang absolut Y
        /// </summary>
        internal static VISIBody Werkstück()
        {
            VisiHost.Reset();
            VISIBody body = VisiHost.AddBox(Punkt(0, 0, 0), Punkt(0.1, 0.08, 0.03));
            VISIWorkPlane wp1 = Arbeitsebene(Punkt(0.01, 0.02, 0.03), Punkt(0.01, 0.03, 0.03), Punkt(0, 0.02, 0.03));
            wp1.SetName("WP1");
            wp1.Activate();
            return body;
        }

        /// <summary>
        /// Messpunkt auf der Fläche (1-basiert) mit 5 mm Anfahrweg und 10 mm Sicherheitsabstand; ohne Arbeitsebene die aktive
        /// </summary>
        internal static MesspunktVisi Messpunkt(VISIBody body, int fläche, VISIPoint punkt, ITaster taster, VISIWorkPlane wp = null)
        {
            VISIVector normale = GeoFactory.berechneVektorAbs(new Picker.FaceAndPoint(body.Faces.Item(fläche), punkt));
            if (wp == null)
            {
                wp = new VISIWorkPlane();
                wp.GetDefault();
            }
            var mp = new MesspunktVisi(punkt, normale, taster, wp, 5 + taster.Tasterradius_in_mm);
            mp.SicherheitsEbene = 10;
            mp.Werkstueck = GeoFactory.getWerkstückBoxFromActualWP(body);
            return mp;
        }

        internal static ITaster Taster(string name, double radius_mm)
        {
            ITaster taster = TasterMagazin.getStandardTaster();
            taster.TasterName = name;
            taster.Tasterradius_in_mm = radius_mm;
            return taster;
        }
    }
}
