using System;
using System.IO;
using DatenModell;
using ToolManager;
using VISICAD;

namespace MessenPP.Tests
{
    /// <summary>
    /// Ein Messprojekt mit drei Punkten, so angelegt wie im Programm: MesspunktVisi auf einer verschobenen und um Z
    /// gedrehten Arbeitsebene (Ursprung 100/50/20 mm absolut, ihr X = absolut +Y, ihr Y = absolut -X).
    /// Die Punkte werden relativ zur Arbeitsebene angegeben, die Postprozessoren müssen diese Werte wieder ausgeben.
    /// </summary>
    internal static class Projekt
    {
        internal const double Anfahrweg = 2, Radius = 1.5;

        internal static MessProjekt Erzeugen(string zweiterTaster = "T3MM")
        {
            VisiHost.Reset();
            VISIList definition = new VISIList();
            definition.Init(3, 4);
            definition.AddItem(punkt(0.1, 0.05, 0.02));
            definition.AddItem(punkt(0.1, 0.06, 0.02));
            definition.AddItem(punkt(0.09, 0.05, 0.02));
            VISIWorkPlane wp = new VISIWorkPlane();
            wp.Create(definition);
            wp.Activate();

            ITaster taster = new Taster_Userdefined() { TasterName = "T3MM", Tasterradius_in_mm = Radius };
            Werkstück werkstück = new Werkstück() { Xmin = -10, Xmax = 20, Ymin = -8, Ymax = 10, Zmin = -10, Zmax = 3 };

            MessProjekt projekt = new MessProjekt() { CurrentTaster = taster };
            projekt.addMesspunkt(messpunkt(wp, taster, werkstück, 10, 5, 3, 0, 0, 1));
            projekt.addMesspunkt(messpunkt(wp, taster, werkstück, 20, -4, 1.5, 1, 0, 0));
            ITaster taster2 = zweiterTaster == taster.TasterName ? taster : new Taster_Userdefined() { TasterName = zweiterTaster, Tasterradius_in_mm = Radius };
            projekt.addMesspunkt(messpunkt(wp, taster2, werkstück, -6.25, 8, 2, 0, -1, 0));
            return projekt;
        }

        // relativ (mm) -> absolut (m): abs = Ursprung + x * (0,1,0) + y * (-1,0,0) + z * (0,0,1)
        private static MesspunktVisi messpunkt(VISIWorkPlane wp, ITaster taster, Werkstück werkstück, double x, double y, double z, double i, double j, double k)
        {
            VISIVector normale = new VISIVector();
            normale.Put(-j, i, k);
            MesspunktVisi mp = new MesspunktVisi(punkt(0.1 - y / 1000, 0.05 + x / 1000, 0.02 + z / 1000), normale, taster, wp, Anfahrweg + Radius);
            mp.SicherheitsEbene = 10;
            mp.Werkstueck = werkstück;
            mp.MyTolerance.ToleranzMin = -0.02;
            mp.MyTolerance.ToleranzMax = 0.03;
            return mp;
        }

        private static VISIPoint punkt(double x, double y, double z)
        {
            VISIPoint p = new VISIPoint();
            p.Put(x, y, z);
            return p;
        }

        /// <summary>Ein leerer Ordner je Test für die geschriebenen Dateien.</summary>
        internal static string Ordner()
        {
            string ordner = Path.Combine(Path.GetTempPath(), "MessenPP.Tests", Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(ordner);
            return ordner;
        }
    }
}
