/*
 * Builds the probe points for a preset measurement of an electrode step from one face the user
 * picks. The entry method stores the approach distance and safety height in fields and then runs
 * the picking routine. That routine checks that the picked top face is flat and derives a side
 * face from the top face's outer edges. Depending on whether the side face is flat or cylindrical,
 * it creates corner points on the top face plus points along a rectangular outline, or points
 * around a cylinder. Every point gets its probe geometry and a collision check as it is created.
 * If anything throws, the probes of the points collected so far are deleted and the exception is
 * passed on.
 */
using System;
using DatenModell;
using System.Collections.Generic;
using ZENLELIN.Utility.Datenmodell_VISI;
using ToleranzManager;
using VISICAD;
using DatenModell.Utility;
using ZENLELIN.BaseGeo;
using System.Linq;

namespace PresetMessen
{
    public partial class PresetMesspunktCreator
    {
        /// <summary>
        /// Approach distance stored by the entry method; createMesspunktVisi adds the probe radius
        /// in millimetres to it for every point.
        /// </summary>
        private double anfahrweg;
        /// <summary>
        /// Safety height stored by the entry method and assigned as SicherheitsEbene to every
        /// created point.
        /// </summary>
        private double zAbstand;
        /// <summary>
        /// Default workplane captured when picking starts; it is the reference for the bounding
        /// boxes and is handed to each MesspunktVisi, so it must be set before any point is
        /// created.
        /// </summary>
        private VISIWorkPlane WPLElektrode;

        /// <summary>
        /// Number of decimal places used to round metre coordinates and direction components, and
        /// to compare Y values so that nearly equal values count as equal.
        /// </summary>
        private int DezStellen_Meter;

        public PresetMesspunktCreator(DatenModell.MessProjekt aktuellesProjekt)
        {
            DezStellen_Meter = 10;
            myMessP = aktuellesProjekt;
        }

        

        /// <summary>
        /// Fields are assigned first because every point created during picking reads them. The
        /// given tolerance is then set on each returned point before the point is added to the
        /// project; if picking throws, no point is added.
        /// </summary>
        public void erzeugeMesspunkte_PresetWerkstück(double anfahrweg, double zAbstand, Toleranzfeld toleranz)
        {
            this.anfahrweg = anfahrweg;
            this.zAbstand = zAbstand;

            MesspunktVisi[] presetMesspunkte = PickPresetMPGeprüft_ErzeugeTaster();

            foreach (DatenModell.MesspunktVisi mp in presetMesspunkte)
            {
                mp.MyTolerance = toleranz;
                myMessP.addMesspunkt(mp);
            }
        }

        /// <summary>
        /// wählt ein Preset-werkstück und erzeugt alle Messpunkte in MessP.
        /// der Werkstückkörper wird über GeoFactory ermittelt
        /// </summary>
        /// <returns></returns>
        private MesspunktVisi[] PickPresetMPGeprüft_ErzeugeTaster()
        {
            // The workpiece box is derived from the electrode body in the current workplane and
            // kept in a field, because each point stores it and the collision check runs against
            // its body.
            VISIBody elektr = myMessP.Elektrodenbody;
            myWerkstück = GeoFactory.getWerkstückBoxFromActualWP(elektr);
            List<MesspunktVisi> presetPunkteListe = new List<MesspunktVisi>();
            try
            {
                WPLElektrode = new VISIWorkPlane();

                WPLElektrode.GetDefault();
                VISIFace topFace = null;
                VISIFace sideFace = null;

                // Everything below depends on this face: it must be planar, its outer loop selects
                // the side face, and its size bounds the top-face points.
                topFace = Picker.pickFaceAbsolut("Bitte Absatz-Oberseite wählen");
                
                double radius;
                VISIPoint mitte;
                // The radius and centre outputs are not used for the top face; the later call for
                // the side face overwrites them.
                if (ReadFaceDatas(topFace, out radius, out mitte) != (int)VISI_SHAPTYPES.ST_PLANE)
                {
                    throw new Exception("Die gewählte Oberseite war nicht eben!");
                }

                VISIList outerEdges = null;
                // Collects the edges of the outer loop; if several loops were of outer type, the
                // last one found would be used.
                for (int loopCounter = 1; loopCounter <= topFace.Loops.Count; loopCounter++)
                {
                    VISILoop loop = topFace.Loops.Item(loopCounter);
                    if (loop.Type == VLOOP_TYPES.LT_OUTER)
                    {
                        outerEdges = loop.Edges;
                    }
                }
                if (outerEdges == null)
                {
                    throw new Exception("Es konnten keine Aussenkanten zur Topfläche gefunden werden");
                }
                List<VISIEdge> outerEdgesList = new List<VISIEdge>();
                for (int i = 1; i <= outerEdges.Count; i++)
                {
                    outerEdgesList.Add(outerEdges.Item(i) as VISIEdge);
                }

                // Two or fewer outer edges are treated as a round electrode: the longest edge is
                // the circular outline, and the face it shares with something other than the top
                // face becomes the cylindrical side face.
                if (outerEdges.Count <= 2)
                {
                    // rund-Elektrode: als Seitenfläche Fase wählen
                    VISIEdge longestEdge = outerEdgesList.Find((edge) => edge.WireElement.Length == outerEdgesList.Max(Vedge => Vedge.WireElement.Length));
                    for (int i = 1; i <= longestEdge.Faces.Count; i++)
                    {
                        // Face IDs are compared so that the top face itself, which also touches
                        // the edge, is skipped and the first other adjacent face is taken.
                        int topFaceID = 0;
                        topFace.GetFaceID(ref topFaceID);
                        int longestFaceEdgeID = 0;
                        (longestEdge.Faces.Item(i) as VISIFace).GetFaceID(ref longestFaceEdgeID);
                        if (longestFaceEdgeID != topFaceID)
                        {
                            sideFace = longestEdge.Faces.Item(i);
                            break;
                        }
                    }
                }
                else
                {
                    //rechteckige Elektrode: als Seitenfläche die Fläche an der untenliegenden Kante wählen
                    var yMinWert = Math.Round(outerEdgesList.Where(edge => Math.Round(edge.WireElement.StartPoint.Y, DezStellen_Meter) == Math.Round(edge.WireElement.EndPoint.Y, DezStellen_Meter)).Min(edg => edg.WireElement.StartPoint.Y), DezStellen_Meter);
                    // Horizontal edges are those whose start and end Y match after rounding, and
                    // yMinWert is the lowest Y among them. For edges spanning Y 0→0, 0→0.02,
                    // 0.02→0.02 and 0.02→0, the horizontal ones lie at 0 and 0.02, so the edge at
                    // Y 0 is chosen. ElementAt(0) takes the first edge in loop order with both
                    // ends at that Y.
                    var LeftBottomEdge = outerEdgesList.Where(edge => Math.Round(edge.WireElement.StartPoint.Y, DezStellen_Meter) == yMinWert &&
                          Math.Round(edge.WireElement.EndPoint.Y, DezStellen_Meter) == yMinWert).ElementAt(0);
                    for (int i = 1; i <= LeftBottomEdge.Faces.Count; i++)
                    {
                        int topFaceID = 0;
                        topFace.GetFaceID(ref topFaceID);
                        int longestFaceEdgeID = 0;
                        (LeftBottomEdge.Faces.Item(i) as VISIFace).GetFaceID(ref longestFaceEdgeID);
                        if (longestFaceEdgeID != topFaceID)
                        {
                            sideFace = LeftBottomEdge.Faces.Item(i);
                            break;
                        }
                    }
                }
                // Reads the side face's shape type; for a cylinder, radius and mitte now hold the
                // cylinder radius and axis point that the cylindrical preset uses.
                int ShapeSideFace = ReadFaceDatas(sideFace, out radius, out mitte);
                // The side face's box is converted into the current workplane so that zWert is a
                // height in that system.
                sideFace.GetBoundingBox(WPLElektrode, out VISIPoint min, out VISIPoint max);
                var minTransformed = WorkplaneTransformations.transformPunktFromAbsToAktuell(min);
                var maxTransformed = WorkplaneTransformations.transformPunktFromAbsToAktuell(max);
                // By default the probing height is the middle of the side face: with Z running
                // from 0.01 to 0.03 m, zWert becomes 0.02.
                var zWert = Math.Round(minTransformed.Z + (maxTransformed.Z - minTransformed.Z) / 2, DezStellen_Meter);

                if (globalConfigPreset.distanceToTop != 0)
                {
                    // A configured distance in millimetres is divided by 1000 and measured from
                    // the upper Z of the side face. For example, -2 with an upper Z of 0.03 gives
                    // 0.028.
                    zWert = Math.Round((globalConfigPreset.distanceToTop / 1000) + maxTransformed.Z, DezStellen_Meter);
                }

                // A flat side face leads to the rectangular layout, with the top-face points inset
                // from the face's bounding box.
                if (ShapeSideFace == (int)VISI_SHAPTYPES.ST_PLANE)
                {
                    // Rechtecksfläche
                    erzeugeMesspunkteTopFace(presetPunkteListe, topFace, false);
                    CreateRectanglePreset(presetPunkteListe, topFace, zWert);
                    return presetPunkteListe.ToArray();
                }

                // A cylindrical side face leads to the round layout, with the top-face points
                // inset from the largest circle of the top face.
                if (ShapeSideFace == (int)VISI_SHAPTYPES.ST_CYLINDER)
                {
                    // rund
                    erzeugeMesspunkteTopFace(presetPunkteListe, topFace, true);
                    CreateCylindricalPreset(presetPunkteListe, topFace, sideFace, zWert, radius, mitte);
                    return presetPunkteListe.ToArray();
                }
                throw new Exception("Die Seitenfläche muss eben oder zylindrisch sein!");
            }
            catch (Exception)
            {
                // Deletes the probes of the points already collected, including partial rectangle
                // points that CreateRectanglePreset moves here on failure. Errors during deletion
                // are ignored so that the original exception is rethrown unchanged.
                foreach (MesspunktVisi mp in presetPunkteListe.Where(mp => mp != null))
                {
                    try
                    {
                        mp.deleteTaster();
                    }
                    catch { }
                }
                throw;
            }
        }

        /// <summary>
        /// Returns the shape type reported by GetDataEx as an int, together with its first radius
        /// and its centre or axis point. The second radius, arc angles and axis vectors are
        /// discarded. It is used for the top face and for the side face alike.
        /// </summary>
        private static int ReadFaceDatas(VISIFace topFace, out double Radius_InMeter, out VISIPoint myMittelpunktAchseAbs)
        {
            int shapeSide = 0;
            double radius2_Meter = 0, arc_Start_Abs = 0, arc_End_Abs = 0;
            VISIVector axisX_Abs = new VISIVector(), axisY_Abs = new VISIVector();

            topFace.GetDataEx(out shapeSide, out Radius_InMeter, out radius2_Meter, out arc_Start_Abs, out arc_End_Abs, out myMittelpunktAchseAbs, out axisX_Abs, out axisY_Abs);
            return shapeSide;
        }

        /// <summary>
        /// Adds up to four top-face points, one per corner flag that is switched on, in the order
        /// bottom-left, bottom-right, top-right, top-left. Each point lies on a rectangle inset
        /// from the edge by the configured factor times the probe radius, and its direction is +Z
        /// of the current workplane.
        /// </summary>
        private void erzeugeMesspunkteTopFace(List<MesspunktVisi> presetPunkteList, VISIFace topFace, bool ShapeCylindrical)
        {
            topFace.GetBoundingBox(WPLElektrode, out VISIPoint min, out VISIPoint max);

            var minTransformed = WorkplaneTransformations.transformPunktFromAbsToAktuell(min);
            var maxTransformed = WorkplaneTransformations.transformPunktFromAbsToAktuell(max);
            // The shared Hexagon data receives the full, not yet inset, bounding-box size
            // converted from metres to millimetres.
            MessenPP.Hexagon.HexagonDaten.Rectangle_X_mm = (maxTransformed.X - minTransformed.X) * 1000;
            MessenPP.Hexagon.HexagonDaten.Rectangle_Y_mm = (maxTransformed.Y - minTransformed.Y) * 1000;

            if (ShapeCylindrical)
            {
                // For a round face, the rectangle is the square inscribed in the largest circle
                // after the circle's radius is reduced by the inset. With r = 0.01 and an inset of
                // 0.002, the half side is 0.008·sin 45° ≈ 0.00566 around the circle centre.
                GetInfos_KreisKante(topFace, out double radius, out VISIPoint center_Rel);
                radius = radius - (globalConfigPreset.faktorTasterRadius_distanceOnTopFace * myMessP.CurrentTaster.Tasterradius_in_Meter);
                double normValueToRectangle = radius * Math.Sin(Math.PI / 4);
                minTransformed = new VISIPoint { Z = center_Rel.Z };
                maxTransformed = new VISIPoint { Z = center_Rel.Z };
                minTransformed.X = center_Rel.X - normValueToRectangle;
                maxTransformed.X = center_Rel.X + normValueToRectangle;
                minTransformed.Y = center_Rel.Y - normValueToRectangle;
                maxTransformed.Y = center_Rel.Y + normValueToRectangle;
            }
            else
            {
                // For a rectangular face, each side of the box is moved inward by the inset: min
                // grows and max shrinks in X and Y.
                minTransformed.X += globalConfigPreset.faktorTasterRadius_distanceOnTopFace * myMessP.CurrentTaster.Tasterradius_in_Meter;
                minTransformed.Y += globalConfigPreset.faktorTasterRadius_distanceOnTopFace * myMessP.CurrentTaster.Tasterradius_in_Meter;
                maxTransformed.X -= globalConfigPreset.faktorTasterRadius_distanceOnTopFace * myMessP.CurrentTaster.Tasterradius_in_Meter;
                maxTransformed.Y -= globalConfigPreset.faktorTasterRadius_distanceOnTopFace * myMessP.CurrentTaster.Tasterradius_in_Meter;
            }

            VISIVector vectorAufTopFlächeAktuell = new VISIVector();
            vectorAufTopFlächeAktuell.Put(0, 0, 1);
            // The normal is defined in the current workplane and converted to absolute
            // coordinates, because points are created with absolute position and direction.
            var vectorAufTopFlächeAbsolut = vectorAufTopFlächeAktuell.transformVectorFromAktuellToAbs();

            if (globalConfigPreset.TopFace_BottomLeft)
            {
                VISIPoint maxPointTop = minTransformed.Clone();
                MesspunktVisi mp = createMesspunktVisi(maxPointTop.transformPunktFromAktuellToAbs(), vectorAufTopFlächeAbsolut);
                presetPunkteList.Add(mp);
            }
            if (globalConfigPreset.TopFace_BottomRight)
            {
                VISIPoint maxPointTop = new VISIPoint();
                maxPointTop.Put(maxTransformed.X, minTransformed.Y, minTransformed.Z);
                presetPunkteList.Add(createMesspunktVisi(maxPointTop.transformPunktFromAktuellToAbs(), vectorAufTopFlächeAbsolut));
            }
            if (globalConfigPreset.TopFace_TopRight)
            {
                VISIPoint maxPointTop = new VISIPoint();
                maxPointTop.Put(maxTransformed.X, maxTransformed.Y, maxTransformed.Z);
                presetPunkteList.Add(createMesspunktVisi(maxPointTop.transformPunktFromAktuellToAbs(), vectorAufTopFlächeAbsolut));
            }
            if (globalConfigPreset.TopFace_TopLeft)
            {
                VISIPoint maxPointTop = new VISIPoint();
                maxPointTop.Put(minTransformed.X, maxTransformed.Y, minTransformed.Z);
                presetPunkteList.Add(createMesspunktVisi(maxPointTop.transformPunktFromAktuellToAbs(), vectorAufTopFlächeAbsolut));
            }
        }

        /// <summary>
        /// Builds the rectangular side points from the straight outer edges, ordered longest first.
        /// The first four edges get their own configured counts, so at least four straight edges
        /// are needed, and a fifth or sixth edge is treated as a chamfer. Points are collected
        /// locally so they can be reordered counterclockwise before being handed to the caller.
        /// </summary>
        private void CreateRectanglePreset(List<MesspunktVisi> presetPunkteListe, VISIFace topFace, double zWert)
        {
            VISIList outerEdges = null;
            for (int loopCounter = 1; loopCounter <= topFace.Loops.Count; loopCounter++)
            {
                VISILoop loop = topFace.Loops.Item(loopCounter);
                if (loop.Type == VLOOP_TYPES.LT_OUTER)
                {
                    outerEdges = loop.Edges;
                }
            }
            if (outerEdges == null)
            {
                throw new Exception("Es konnten keine Aussenkanten zur Topfläche gefunden werden");
            }

            List<VISIEdge> sortedEdges = SortiereKantenRechteck_nachLänge(outerEdges);

            var mpRectangle = new List<MesspunktVisi>();
            try
            {
                erzeugeMesspunkte_AufSeitenfläche(mpRectangle, sortedEdges[0], topFace, zWert, globalConfigPreset.noMP_FirstFace);
                erzeugeMesspunkte_AufSeitenfläche(mpRectangle, sortedEdges[1], topFace, zWert, globalConfigPreset.noMP_SecondFace);
                erzeugeMesspunkte_AufSeitenfläche(mpRectangle, sortedEdges[2], topFace, zWert, globalConfigPreset.noMP_ThirdFace);
                erzeugeMesspunkte_AufSeitenfläche(mpRectangle, sortedEdges[3], topFace, zWert, globalConfigPreset.noMP_FourthFace);

                if (sortedEdges.Count >= 5)
                {//Elektrode 5. Kante ist Fase
                    erzeugeMesspunkte_AufSeitenfläche(mpRectangle, sortedEdges[4], topFace, zWert, globalConfigPreset.noMP_Chamfer);
                }
                if (sortedEdges.Count >= 6)
                {//Elektrode 6. Kante ist Fase
                    erzeugeMesspunkte_AufSeitenfläche(mpRectangle, sortedEdges[5], topFace, zWert, globalConfigPreset.noMP_Chamfer);
                }
            }
            catch (Exception e)
            {
                // On failure, the partial points go to the caller's list so that the caller's
                // cleanup also deletes their probes.
                presetPunkteListe.AddRange(mpRectangle);
                throw e;
            }
            presetPunkteListe.AddRange(SortierePunkte_EntgegenUhrzeigersinn(mpRectangle, topFace));
        }

        /// <summary>
        /// Insertion sort by descending length that skips arc edges. The insert position is the
        /// number of strictly longer edges already placed, so an edge of equal length lands before
        /// earlier ones. For lengths 3, 5, 3 the result is [5, second 3, first 3].
        /// </summary>
        private static List<VISIEdge> SortiereKantenRechteck_nachLänge(VISIList outerEdges)
        {
            //sortiere Edges nach Länge, sodas zuerst die längste Kante kommt
            List<VISIEdge> sortedEdges = new List<VISIEdge>();
            for (int i = 1; i <= outerEdges.Count; i++)
            {
                var currentEdge = outerEdges.Item(i) as VISIEdge;
                if (currentEdge.WireElement.Type != (int)VISI_WIRETYPES.WT_VISIARC)
                {//ignore Bögen
                    int position = sortedEdges.Count(ed => ed.WireElement.Length > currentEdge.WireElement.Length && ed.WireElement.Type != (int)VISI_WIRETYPES.WT_VISIARC);
                    sortedEdges.Insert(position, currentEdge);
                }
            }
            return sortedEdges;
        }

        /// <summary>
        /// Orders the points counterclockwise, starting at the direction of the lowest surface
        /// point. Each probe centre gets its Atan2 angle in degrees (−180…180]. Angles below the
        /// reference angle are shifted by +360. With a reference of −90, a point at −135 becomes
        /// 225 and sorts after the points at 0, 90 and 180.
        /// </summary>
        private IEnumerable<MesspunktVisi> SortierePunkte_EntgegenUhrzeigersinn(List<MesspunktVisi> presetListUnsorted, VISIFace topFace)
        {
            List<MessPunktMitWinkel> presetListe_lokaleKoordinaten_geradeFlächenMittelpunkte = new List<MessPunktMitWinkel>();
            foreach (MesspunktVisi mp in presetListUnsorted)
            {
                double mpAngle = Math.Atan2(mp.Y_TasterZentrumRelinMillimeter, mp.X_TasterZentrumRelinMillimeter) * 180 / Math.PI;
                presetListe_lokaleKoordinaten_geradeFlächenMittelpunkte.Add(new MessPunktMitWinkel(mp, mpAngle));
            }

            // The reference is the surface point with the smallest Y, and the smallest X among
            // ties. Min throws on an empty list, so at least one point must be present.
            var yMinWert = presetListUnsorted.Min(punkt => punkt.Y_FlächenPunktRelInMillimeter);
            var xDesMinimumyWert = presetListUnsorted.Where(MP => MP.Y_FlächenPunktRelInMillimeter == yMinWert).Min(punkt => punkt.X_FlächenPunktRelInMillimeter);
            var middleAngle = Math.Atan2(yMinWert, xDesMinimumyWert) * 180 / Math.PI;
            foreach (MessPunktMitWinkel MPangle in presetListe_lokaleKoordinaten_geradeFlächenMittelpunkte)
            {
                if (MPangle.angleToMiddle < middleAngle)
                {
                    MPangle.angleToMiddle = MPangle.angleToMiddle + 360;
                }
            }

            presetListe_lokaleKoordinaten_geradeFlächenMittelpunkte = presetListe_lokaleKoordinaten_geradeFlächenMittelpunkte.OrderBy(MPanlge => MPanlge.angleToMiddle).ToList();

            List<MesspunktVisi> presetPunkteListeSorted = new List<MesspunktVisi>();
            foreach (MessPunktMitWinkel MPMitWinkel in presetListe_lokaleKoordinaten_geradeFlächenMittelpunkte)
            {
                presetPunkteListeSorted.Add(MPMitWinkel.MP);
            }
            return presetPunkteListeSorted;
        }


        /// <summary>
        /// ermittelt die Infos des Kreises bzgl Radius und Mittelpunkt. Diese sollen zur Erstellung der NPM zur Ermittlung der Taster-Mittelpunkt-Wert dienen!
        /// </summary>
        /// <param name="topFace"></param>
        /// <param name="radius"></param>
        /// <param name="center_Rel"></param>
        private void GetInfos_KreisKante(VISIFace topFace, out double radius, out VISIPoint center_Rel)
        {
            // Finds the largest arc or circle radius among the top face's outer edges, rounded,
            // and returns its centre converted to the current workplane. It throws if no such edge
            // exists.
            VISIList outerEdges = null;
            for (int loopCounter = 1; loopCounter <= topFace.Loops.Count; loopCounter++)
            {
                VISILoop loop = topFace.Loops.Item(loopCounter);
                if (loop.Type == VLOOP_TYPES.LT_OUTER)
                {
                    outerEdges = loop.Edges;
                }
            }
            if (outerEdges == null)
            {
                throw new Exception("Es konnten keine Aussenkanten zur Topfläche gefunden werden");
            }
            radius = 0;
            center_Rel = null;
            for (int i = 1; i <= outerEdges.Count; i++)
            {
                VISIEdge edge = outerEdges.Item(i) as VISIEdge;
                if (edge.WireElement.Type == (int)VISI_WIRETYPES.WT_VISIARC)
                {
                    VISIArc arc = (edge.WireElement.Data as VISIArc);
                    if (Math.Round(arc.Radius, DezStellen_Meter) > radius)
                    {
                        radius = Math.Round(arc.Radius, DezStellen_Meter);
                        center_Rel = arc.Center.transformPunktFromAbsToAktuell();
                    }
                }
                else if (edge.WireElement.Type == (int)VISI_WIRETYPES.WT_VISICIRCLE)
                {
                    VISICircle circle = (edge.WireElement.Data as VISICircle);
                    if (Math.Round(circle.Radius, DezStellen_Meter) > radius)
                    {
                        radius = Math.Round(circle.Radius, DezStellen_Meter);
                        center_Rel = circle.Center.transformPunktFromAbsToAktuell();
                    }
                }
            }

            if (center_Rel == null)
            {
                throw new Exception("Es konnte keine Kreis- oder Bogenkante an der Topfläche gefunden werden");
            }
        }

        /// <summary>
        /// Places the configured number of points evenly around the cylinder at height zWert. Each
        /// point sits at the centre plus the radius along its direction, and that direction is the
        /// outward normal in the XY plane of the current workplane. A single outer edge is treated
        /// as a full circle starting along X. With two edges, the shorter one is a chamfer: the arc
        /// it covers is left free and the chamfer gets its own points. More than two edges are
        /// rejected.
        /// </summary>
        private void CreateCylindricalPreset(List<MesspunktVisi> presetPunkteListe, VISIFace topFace, VISIFace sideFaceCyl, double zWert, double Radius_InMeter, VISIPoint myMittelpunktAchseAbs)
        {
            #region laterale Vektor berechnen
            VISIList outerEdges = null;
            for (int loopCounter = 1; loopCounter <= topFace.Loops.Count; loopCounter++)
            {
                VISILoop loop = topFace.Loops.Item(loopCounter);
                if (loop.Type == VLOOP_TYPES.LT_OUTER)
                {
                    outerEdges = loop.Edges;
                }
            }
            if (outerEdges == null)
            {
                throw new Exception("Es konnten keine Aussenkanten zur Topfläche gefunden werden");
            }

            VISIVector normVectorMP = new VISIVector() as VISIVector;
            normVectorMP.Put(1, 0, 0); // Initialer Vektor in x
            normVectorMP = normVectorMP.transformVectorFromAktuellToAbs();
            double angle = 0;
            // Without a chamfer, the full circle is split evenly: with 4 points the step is 90°,
            // starting at 0.
            double angleDivision = 2 * Math.PI / globalConfigPreset.noMP_cylindricFace;
            if (outerEdges.Count == 2) //es gibt keine Kanten, sonst > 2
            {
                List<VISIEdge> OuterEdgesSorted = new List<VISIEdge>();
                for (int edgeCounter = 1; edgeCounter <= outerEdges.Count; edgeCounter++)
                {
                    int position = 0;
                    // Sorts the two edges by descending length so that index 1 holds the shorter
                    // edge, which is the chamfer chord.
                    position = position + OuterEdgesSorted.Count(ed => ed.WireElement.Length > (outerEdges.Item(edgeCounter) as VISIEdge).WireElement.Length);
                    OuterEdgesSorted.Insert(position, outerEdges.Item(edgeCounter) as VISIEdge);
                }

                var filletEdge = OuterEdgesSorted[1];
                double chamferWidth = filletEdge.WireElement.Length;

                // The chord of width w on radius R spans 2·asin(w/(2R)): for w = R = 0.01 this is
                // 60°. The start angle is first set to half of that, so angles count from the
                // chamfer's direction.
                var fasenWinkel = 2 * Math.Asin(chamferWidth / (2 * Radius_InMeter));
                angle = fasenWinkel / 2;
                if (globalConfigPreset.distanceToSideEdges != null)
                {
                    var distanceInRad = globalConfigPreset.distanceToSideEdges.Value / (1000 * Radius_InMeter); //so bleibt der Abstand auf der Trommel vom Rande, weil die Bahn unten klein ist und oben hoch 
                    // A margin in millimetres becomes an angle via its arc length,
                    // margin/(1000·R). The remaining arc is split into n−1 gaps, so the first and
                    // last points each sit one margin away from the chamfer.
                    angleDivision = (2 * Math.PI - fasenWinkel - 2 * distanceInRad) / (globalConfigPreset.noMP_cylindricFace - 1);
                    angle += distanceInRad;
                }
                else
                {
                    // Without a margin, the free arc is split into n equal parts and the first
                    // point sits half a step in. With a 60° chamfer and 4 points, the step is 75°
                    // and the start is 30° + 37.5° = 67.5°.
                    angleDivision = (2 * Math.PI - fasenWinkel) / (globalConfigPreset.noMP_cylindricFace);
                    angle += angleDivision / 2;
                }

                var faseVektor = WorkplaneTransformations.transformVectorFromAbsToAktuell(ermittleNormVektor_Seitenfläche(OuterEdgesSorted[1], topFace));
                // The angle between X and the chamfer face normal, in degrees, is added to the
                // start angle so that the free arc is placed relative to the chamfer's actual
                // direction. When the normal's Y component is zero or negative, 180° is added.
                double alpha = Vektor.getWinkelVectVect(new Vektor(1, 0, 0), new Vektor(faseVektor.CX, faseVektor.CY, faseVektor.CZ));
                if ((1 * faseVektor.CY - 0 * faseVektor.CX) <= 0)
                {
                    alpha = alpha + 180;
                }

                angle = angle + alpha * Math.PI / 180;
                normVectorMP.Put(Math.Round(Math.Cos(angle), DezStellen_Meter),
                    Math.Round(Math.Sin(angle), DezStellen_Meter), 0);
                normVectorMP = normVectorMP.transformVectorFromAktuellToAbs();

                // The chamfer edge also gets its own points, like a side face of the rectangular
                // layout.
                erzeugeMesspunkte_AufSeitenfläche(presetPunkteListe, filletEdge, topFace, zWert, globalConfigPreset.noMP_Chamfer);
            }
            else if (outerEdges.Count > 2)
            {
                throw new Exception("Zylindrische Elektrodenaufnahmen mit mehr als einer Fase werden noch nicht unterstützt.");
            }

            #endregion
            #region Punkte berechnen
            // The cylinder axis point is moved to the probing height in the current workplane and
            // then converted back, so every point is offset from an absolute centre at zWert.
            VISIPoint middlePoint = myMittelpunktAchseAbs.transformPunktFromAbsToAktuell() as VISIPoint; //Mittelpunkt der Trommelfläche muss kopiert werden, sonst wird der Mittelpunkt des topFace verändert
            middlePoint.Z = zWert;

            VISIPoint middle_topFaceAbs = middlePoint.Clone().transformPunktFromAktuellToAbs() as VISIPoint;

            for (int counter = 0; counter < globalConfigPreset.noMP_cylindricFace; counter++)
            {
                var point = new VISIPoint();
                point.X = Math.Round(middle_topFaceAbs.X + normVectorMP.CX * Radius_InMeter, DezStellen_Meter);
                point.Y = Math.Round(middle_topFaceAbs.Y + normVectorMP.CY * Radius_InMeter, DezStellen_Meter);
                point.Z = Math.Round(middle_topFaceAbs.Z + normVectorMP.CZ * Radius_InMeter, DezStellen_Meter);

                MesspunktVisi mp = createMesspunktVisi(point, normVectorMP);
                mp.SicherheitsEbene = zAbstand;
                presetPunkteListe.Add(mp);
                mp.Werkstueck = myWerkstück;

                // The direction for the next point is computed after the current point is created,
                // so the loop walks around by angleDivision n times.
                angle = angle + angleDivision;
                normVectorMP.Put(Math.Round(Math.Cos(angle), DezStellen_Meter),
                    Math.Round(Math.Sin(angle), DezStellen_Meter), 0);
                normVectorMP = normVectorMP.transformVectorFromAktuellToAbs();
            }

            #endregion
        }

        /// <summary>
        /// erzeugt die PMBrechnung auf einer Seitenkante entsprechend der Anzahl NoPoints. Methode ordnet an und ruft CreateMesspunkte_AutoVerteilt() auf
        /// </summary>
        /// <param name="resultList"></param>
        /// <param name="edge"></param>
        /// <param name="topFace"></param>
        /// <param name="zWert"></param>
        /// <param name="NoPoints"></param>
        private void erzeugeMesspunkte_AufSeitenfläche(List<MesspunktVisi> resultList, VISIEdge edge, VISIFace topFace, double zWert, int NoPoints)
        {
            // Places NoPoints points along an edge of the top face at height zWert. All points
            // share the normal of the adjacent side face, and positions run from the edge's start
            // point along its unit direction in the current workplane.
            VISIPoint p1 = edge.WireElement.StartPoint.transformPunktFromAbsToAktuell() as VISIPoint;
            VISIPoint p2 = edge.WireElement.EndPoint.transformPunktFromAbsToAktuell() as VISIPoint;

            VISIVector sideVektor_Abs = ermittleNormVektor_Seitenfläche(edge, topFace);

            Punkt3D p1_beliebigeRelKoordinaten = new Punkt3D(p1.X, p1.Y, p1.Z);
            Punkt3D p2_beliebigeRelKoordinaten = new Punkt3D(p2.X, p2.Y, p2.Z);
            Vektor wireElementVektor_Norm = new Vektor(p1_beliebigeRelKoordinaten, p2_beliebigeRelKoordinaten).getNormVector();

            VISIPoint stützPunkt = new VISIPoint();
            stützPunkt.Put(p1.X, p1.Y, zWert);
            var length = edge.WireElement.Length;
            // With a margin and more than one point, the first and last points sit one margin from
            // each end, and the other n−2 points fill the shortened span evenly. For a length of
            // 0.05, a 5 mm margin and 4 points, the points lie at 0.005, 0.0183, 0.0317 and 0.045.
            if ((NoPoints > 1) && (globalConfigPreset.distanceToSideEdges != null))
            {

                VISIPoint P_1_moving = new VISIPoint();
                P_1_moving.X = Math.Round(stützPunkt.X + globalConfigPreset.distanceToSideEdges.Value / 1000 * wireElementVektor_Norm.CX, DezStellen_Meter);
                P_1_moving.Y = Math.Round(stützPunkt.Y + globalConfigPreset.distanceToSideEdges.Value / 1000 * wireElementVektor_Norm.CY, DezStellen_Meter);
                P_1_moving.Z = stützPunkt.Z;

                MesspunktVisi mp_First = createMesspunktVisi(P_1_moving.transformPunktFromAktuellToAbs() as VISIPoint, sideVektor_Abs);
                resultList.Add(mp_First);

                double newLength_minus_PreDef_minus_1MP = edge.WireElement.Length - globalConfigPreset.distanceToSideEdges.Value * 2 / 1000;
                int NoPoints_minus_PreDef_minus_last = NoPoints - 2;
                CreateMesspunkte_AutoVerteilt(NoPoints_minus_PreDef_minus_last, resultList, sideVektor_Abs, wireElementVektor_Norm, P_1_moving, newLength_minus_PreDef_minus_1MP);

                VISIPoint p_PreDef_Last = new VISIPoint();
                p_PreDef_Last.X = Math.Round(stützPunkt.X + (length - globalConfigPreset.distanceToSideEdges.Value / 1000) * wireElementVektor_Norm.CX, DezStellen_Meter);
                p_PreDef_Last.Y = Math.Round(stützPunkt.Y + (length - globalConfigPreset.distanceToSideEdges.Value / 1000) * wireElementVektor_Norm.CY, DezStellen_Meter);
                p_PreDef_Last.Z = stützPunkt.Z;
                var mp_last = createMesspunktVisi(p_PreDef_Last.transformPunktFromAktuellToAbs() as VISIPoint, sideVektor_Abs);
                resultList.Add(mp_last);
            }
            else
            {
                // Without a margin, or for a single point, the points split the full edge into
                // equal parts, leaving the ends free.
                CreateMesspunkte_AutoVerteilt(NoPoints, resultList, sideVektor_Abs, wireElementVektor_Norm, stützPunkt, length);
            }
        }

        private void CreateMesspunkte_AutoVerteilt(int NoPoints, List<MesspunktVisi> resultList, VISIVector sideVektor_Abs, Vektor wireElementVektor_Norm, VISIPoint stützPunkt, double length)
        {
            // Point i lies at i/(n+1) of the length from the support point, so neither end is
            // probed. For a length of 0.04 and 3 points, they lie at 0.01, 0.02 and 0.03; for 0
            // points, none are created.
            for (int i = 1; i <= NoPoints; i++)
            {
                VISIPoint p_middle = new VISIPoint();
                p_middle.X = Math.Round(stützPunkt.X + length / (NoPoints + 1) * i * wireElementVektor_Norm.CX, DezStellen_Meter);
                p_middle.Y = Math.Round(stützPunkt.Y + length / (NoPoints + 1) * i * wireElementVektor_Norm.CY, DezStellen_Meter);
                p_middle.Z = stützPunkt.Z;
                var mp = createMesspunktVisi(p_middle.transformPunktFromAktuellToAbs() as VISIPoint, sideVektor_Abs);
                resultList.Add(mp);
            }
        }

        // erzeuge Messpunkt und seine elektronische Repräsentation
        private MesspunktVisi createMesspunktVisi(VISIPoint maxPointTop_Abs, VISIVector vectorAufTopFlächeAbsolut)
        {
            // The approach distance and the probe radius are both added in millimetres; the
            // position and direction are already absolute.
            var anfahrwegIncludingTaster = anfahrweg + myMessP.CurrentTaster.Tasterradius_in_mm; //Weg bis zum Aufsetzen = Anfahrweg + Tasterradius
            MesspunktVisi messpunkt = new MesspunktVisi(maxPointTop_Abs, vectorAufTopFlächeAbsolut, myMessP.CurrentTaster, WPLElektrode, anfahrwegIncludingTaster);
            messpunkt.SicherheitsEbene = zAbstand;
            messpunkt.Werkstueck = myWerkstück;

            // A detected collision stops the whole creation with an exception, which the picking
            // routine's cleanup handles.
            if (!erzeugeVISIElementeFürMP(messpunkt, myWerkstück.body))
            {
                throw new Exception("Die Zykluserzeugung wurde auf Grund einer gefundenen Kollision abgebrochen.");
            }
            return messpunkt;
        }

        /// <summary>
        /// erzeugt die entsprechenden VISI-Elemente für den Messpunkt bzw dessen Taster und führt eine Kollisionsprüfung durch.
        /// </summary>
        /// <param name="mp"></param>
        /// <param name="werkstück"></param>
        /// <returns></returns>
        private bool erzeugeVISIElementeFürMP(MesspunktVisi mp, VISIBody werkstück)
        {
            // Creates the probe and its geometry for the point. Errors are shown to the user in a
            // message box and then rethrown. The return value is the collision check result, where
            // true means no collision was found.
            try
            {
                TasterFactory.erzeugeTaster(mp);
                TasterFactory.erzeugeTasterGeo(mp);
            }
            catch
                (Exception e)
            {
                System.Windows.Forms.MessageBox.Show("Beim Erzeugen der Taster im VISI ist ein Fehler aufgetreten:\n" + e.Message, "Fehlerbericht");
                throw e;
            }
            return VisiMessPSimulation.prüfeTasterAufKeineKollision(werkstück, mp);
        }

        /// <summary>
        /// berechnet den Normvektor zu einer Seitenfläche mit Hilfe der übergebenen Kante
        /// </summary>
        /// <param name="edge"></param>
        /// <param name="topFace"></param>
        /// <returns></returns>
        private static VISIVector ermittleNormVektor_Seitenfläche(VISIEdge edge, VISIFace topFace)
        {
            // The side face is the first face at the edge whose ID differs from the top face's ID.
            // Its normal is returned with a throwaway point argument.
            VISIFace sideFace = null;
            int topFaceID = 0;
            topFace.GetFaceID(ref topFaceID);
            for (int i = 1; i <= edge.Faces.Count; i++)
            {
                int edgeFaceID = 0;
                (edge.Faces.Item(i) as VISIFace).GetFaceID(ref edgeFaceID);
                if (edgeFaceID != topFaceID)
                {
                    sideFace = edge.Faces.Item(i);
                    break;
                }
            }
            VISIPoint relPointDummy = new VISIPoint();
            return sideFace.GetNormal(ref relPointDummy);
        }
    }
}
