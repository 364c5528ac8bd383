using System;
using System.Collections.Generic;
using ToleranzManager;
using ToolManager;
using VISICAD;
using ZENLELIN.Utility.Datenmodell_VISI;

namespace DatenModell
{
    /// <summary>
    /// Ein Messpunkt im VISI: Flächenpunkt und Normale (absolut, in Meter), der Taster und die Arbeitsebene,
    /// in der der Punkt erzeugt wurde. Die relativen Werte beziehen sich auf diese Arbeitsebene.
    /// </summary>
    public class MesspunktVisi : Messpunkt
    {
        private VISIPoint flächenpunkt;
        private VISIPoint eckpunktAnfahren;

        /// <param name="flaechenpunktAbs">angetasteter Punkt auf der Fläche, absolut</param>
        /// <param name="normVectorAbs">Flächennormale im Punkt, absolut, vom Material weg</param>
        /// <param name="taster">der verwendete Taster</param>
        /// <param name="erzeugungsWorkPlane">die bei der Erzeugung aktive Arbeitsebene (wird kopiert)</param>
        /// <param name="anfahrlaenge_mm">Weg bis zum Aufsetzen = Anfahrweg + Tasterradius</param>
        public MesspunktVisi(VISIPoint flaechenpunktAbs, VISIVector normVectorAbs, ITaster taster, VISIWorkPlane erzeugungsWorkPlane, double anfahrlaenge_mm)
        {
            flächenpunkt = flaechenpunktAbs.Clone();
            NormVector_Abs = new VISIVector();
            NormVector_Abs.Put(normVectorAbs.CX, normVectorAbs.CY, normVectorAbs.CZ); // eine Kopie: 023 dreht den übergebenen Vektor weiter
            CurrentTaster = taster;
            ErzeugungsWorkPlane = kopiereWorkPlane(erzeugungsWorkPlane);
            Anfahrlaenge_mm = anfahrlaenge_mm;
            MyTolerance = ToleranzenListe.getStandardTol();
            TasterBodyList = new List<VISIBody>();
        }

        public ITaster CurrentTaster { get; }
        public Toleranzfeld MyTolerance { get; set; }
        public double Anfahrlaenge_mm { get; }
        public double SicherheitsEbene { get; set; }
        public Werkstück Werkstueck { get; set; }
        public VISIVector NormVector_Abs { get; }
        public VISIWorkPlane ErzeugungsWorkPlane { get; }

        /// <summary>
        /// Die Körper des Tasters im VISI
        /// </summary>
        public List<VISIBody> TasterBodyList { get; set; }

        public int dbKeyMesspunkt { get; set; }
        public int dbKeyAnfahrLinie { get; set; }
        public int dbKeyEilgangLinie { get; set; }

        /// <summary>
        /// Flächenpunkt absolut (eine Kopie)
        /// </summary>
        public VISIPoint Flächenpunkt
        {
            get { return flächenpunkt.Clone(); }
            set { flächenpunkt = value; }
        }

        /// <summary>
        /// Mittelpunkt der Tasterkugel absolut (bei jedem Aufruf ein neuer Punkt)
        /// </summary>
        public VISIPoint Tasterpunkt
        {
            get { return verschiebe(flächenpunkt, NormVector_Abs, CurrentTaster.Tasterradius_in_Meter); }
        }

        /// <summary>
        /// Beginn der Antastbewegung: Tasterpunkt um den Anfahrweg entlang der Normalen verschoben
        /// </summary>
        public VISIPoint EckpunktAnfahren
        {
            get { return eckpunktAnfahren ?? verschiebe(Tasterpunkt, NormVector_Abs, (Anfahrlaenge_mm - CurrentTaster.Tasterradius_in_mm) / 1000d); }
            set { eckpunktAnfahren = value; }
        }

        /// <summary>
        /// Startpunkt des Eilgangs über dem Werkstück
        /// </summary>
        public VISIPoint StartpunktEilgang { get; set; }

        public double X_FlächenPunktRelInMillimeter { get { return inMillimeterRel(flächenpunkt).X; } }
        public double Y_FlächenPunktRelInMillimeter { get { return inMillimeterRel(flächenpunkt).Y; } }
        public double Z_FlächenPunktRelInMillimeter { get { return inMillimeterRel(flächenpunkt).Z; } }
        public double X_TasterZentrumRelinMillimeter { get { return inMillimeterRel(Tasterpunkt).X; } }
        public double Y_TasterZentrumRelinMillimeter { get { return inMillimeterRel(Tasterpunkt).Y; } }
        public double Z_TasterZentrumRelinMillimeter { get { return inMillimeterRel(Tasterpunkt).Z; } }
        public double X_NormVector_Rel { get { return Math.Round(normVectorRel.CX, 3); } }
        public double Y_NormVector_Rel { get { return Math.Round(normVectorRel.CY, 3); } }
        public double Z_NormVector_Rel { get { return Math.Round(normVectorRel.CZ, 3); } }

        private VISIVector normVectorRel
        {
            get { return WorkplaneTransformations.transformVectorFromAbsToZielWorkplane(NormVector_Abs, ErzeugungsWorkPlane); }
        }

        /// <summary>
        /// Punkt in der Erzeugungsarbeitsebene in Millimeter, gerundet auf die eingestellten Kommastellen
        /// </summary>
        private VISIPoint inMillimeterRel(VISIPoint punktAbs)
        {
            VISIPoint rel = WorkplaneTransformations.transformPunktFromAbsToZielWorkplane(punktAbs, ErzeugungsWorkPlane);
            int stellen = globalConfigSystem.AnzahlKommastellenBeiMilimeter;
            rel.Put(Math.Round(rel.X * 1000, stellen), Math.Round(rel.Y * 1000, stellen), Math.Round(rel.Z * 1000, stellen));
            return rel;
        }

        private static VISIPoint verschiebe(VISIPoint punkt, VISIVector richtung, double länge)
        {
            VISIPoint neu = punkt.Clone();
            neu.Put(punkt.X + länge * richtung.CX, punkt.Y + länge * richtung.CY, punkt.Z + länge * richtung.CZ);
            return neu;
        }

        private static VISIWorkPlane kopiereWorkPlane(VISIWorkPlane wp)
        {
            VISIPoint origin = wp.Origin;
            VISIList punkte = new VISIList();
            punkte.Init(3, 4);
            punkte.AddItem(origin);
            punkte.AddItem(verschiebe(origin, wp.XAxis, 1));
            punkte.AddItem(verschiebe(origin, wp.YAxis, 1));
            VISIWorkPlane kopie = new VISIWorkPlane();
            kopie.Create(punkte);
            kopie.Name = wp.Name;
            return kopie;
        }

        /// <summary>
        /// Löscht die Tasterkörper und die gezeichnete Geometrie im VISI; ohne gezeichneten Taster geschieht nichts
        /// </summary>
        public void deleteTaster()
        {
            deleteTasterFromVisi();
        }

        public void deleteTasterFromVisi()
        {
            foreach (VISIBody body in TasterBodyList)
            {
                MyVisiObjects.MySolidFactory.Delete(body);
            }
            TasterBodyList.Clear();
            foreach (int dbKey in new[] { dbKeyMesspunkt, dbKeyAnfahrLinie, dbKeyEilgangLinie })
            {
                if (dbKey != 0)
                {
                    MyVisiObjects.MyDB.WorkDBKey = dbKey;
                    MyVisiObjects.MyDB.GetElement();
                    MyVisiObjects.MyDB.DeleteElement();
                }
            }
            dbKeyMesspunkt = dbKeyAnfahrLinie = dbKeyEilgangLinie = 0;
        }

        public void highlightTaster(int i)
        {
            foreach (VISIBody body in TasterBodyList)
            {
                body.HighLight(i);
            }
        }

        /// <summary>
        /// Kopie mit eigenem Flächenpunkt, gleichem Taster, Arbeitsebene, Anfahrweg, Sicherheitsebene, Werkstück und Toleranz, ohne Tasterkörper im VISI
        /// </summary>
        public MesspunktVisi CloneThis()
        {
            MesspunktVisi kopie = new MesspunktVisi(flächenpunkt, NormVector_Abs, CurrentTaster, ErzeugungsWorkPlane, Anfahrlaenge_mm);
            kopie.SicherheitsEbene = SicherheitsEbene;
            kopie.Werkstueck = Werkstueck;
            kopie.MyTolerance = MyTolerance;
            return kopie;
        }
    }
}
