/*
 * Turns a user's picks in the VISI CAD view into measuring points with placed probes for measuring
 * cycles: single surface points, outer, inner and symmetric corners, rectangles, slots, bores and
 * spigots. Each public method gets a workpiece box, from a body pick or, for the circular methods,
 * optionally from the caller, fetches the default work plane, and builds MesspunktVisi objects
 * from the picked faces and points. Each point is passed to erzeugeTaster_MitKollisionsabfrage,
 * which creates the probe and its geometry and aborts the whole picking run on a collision.
 * Positions are converted between absolute and current work-plane coordinates with
 * WorkplaneTransformations; picked coordinates are in metres, while the relative values of
 * MesspunktVisi are in millimetres and are multiplied or divided by 1000 to match. The three
 * settings properties are read during picking, and on any exception the picking methods delete the
 * probes of the points they have already stored and rethrow.
 */
using DatenModell;
using DatenModell.Utility;
using ZENLELIN.Utility.Datenmodell_VISI;
using Microsoft.Win32;
using System;
using System.Data;
using System.Linq;
using System.Windows.Forms;
using static ZENLELIN.Utility.Datenmodell_VISI.Picker;

namespace LandeVan
{
    /// <summary>
    /// Keeps only the three picking settings between calls; every method builds its points from
    /// scratch, so one call feeds the next only through the IHaveZirkularDaten object that some
    /// circular methods write back into.
    /// </summary>
    class VISIDatenPicker
    {
        /// <summary>
        /// True by default: one pick returns face and point together. When false, a point needs a
        /// face pick followed by a separate point pick. Some picks always use the combined pick
        /// whatever this says: the third and fourth rectangle faces, the second face in
        /// getMP_SymmÜberEck, the later faces in PickPunkteGeprüft_RechteckNut_MittigGegenüber, and
        /// the bore pick when a height is given.
        /// </summary>
        private bool schnellSelektion_Aktiv = true;
        public bool SchnellSelektion_Aktiv { get => schnellSelektion_Aktiv; set => schnellSelektion_Aktiv = value; }
        /// <summary>
        /// Approach distance in millimetres. It is added to the probe radius in millimetres to give
        /// the offset passed to each MesspunktVisi, and divided by 1000 where it shifts absolute
        /// positions in metres, as in the inner corner. With 5 and a 2 mm radius the offset is 7.
        /// </summary>
        internal double CurrentAnfahrweg { get; set; }
        /// <summary>
        /// Copied unchanged into SicherheitsEbene of every point created here, including the points
        /// derived in getMP_SymmÜberEck and korrigiere_MPInAchsrichtung.
        /// </summary>
        internal double CurrentSicherheitsAbstand { get; set; }

        /// <summary>
        /// Nothing to set up: fast selection starts on and both distances start at 0 until the
        /// caller assigns them.
        /// </summary>
        public VISIDatenPicker()
        {
        }

        /// <summary>
        /// Lets the user pick numberOfPoints independent surface points, each keeping its own
        /// height and its own face normal. A probe is placed as soon as each point is picked, so a
        /// collision stops the loop at that point and no further picks are requested. With
        /// messungInAchsrichtung the normal is replaced by the nearest work-plane axis. The points
        /// are returned in pick order, and a numberOfPoints of 0 returns an empty array after only
        /// the body pick.
        /// </summary>
        public MesspunktVisi[] PickEinzelPunkte_ErzeugeTaster(ToolManager.ITaster currentTaster, int numberOfPoints, bool messungInAchsrichtung = false)
        {
            // The body pick happens before the try, so cancelling or failing here leaves no probes
            // to remove. All points of this call share the box taken from this body for their
            // collision check.
            var myWerkstück = GeoFactory.getWerkstückBoxFromActualWP(Picker.pickBodyAbsolut());
            // Computed once per call, so changing CurrentAnfahrweg while the user is picking has
            // no effect on the points of this call.
            double sonderTasterVersatz = this.CurrentAnfahrweg + currentTaster.Tasterradius_in_mm;

            // Filled in order; the catch below only visits entries that have been assigned so far.
            MesspunktVisi[] messPunkte = new MesspunktVisi[numberOfPoints];
            try
            {
                // One default work plane is fetched per call and handed to every point of that
                // call.
                var wplTaster = new VISICAD.VISIWorkPlane();
                wplTaster.GetDefault();

                for (int i = 0; i < numberOfPoints; i++)
                {
                    Picker.FaceAndPoint pick;
                    if (SchnellSelektion_Aktiv)
                    {
                        pick = Picker.pickFaceAndPointAbsolut();
                    }
                    else
                    {
                        // Two separate prompts: first the face, then the point on it. The face
                        // supplies the normal and the point supplies the position.
                        var face = Picker.pickFaceAbsolut();
                        var point = Picker.pickPointAbsolut();
                        pick = new Picker.FaceAndPoint(face, point);
                    }

                    // The normal comes from the whole pick, face and point together, in absolute
                    // coordinates; MesspunktVisi also exposes it relative to the work plane.
                    VISICAD.VISIVector vektorAnPunkt_Absolut = GeoFactory.berechneVektorAbs(pick);
                    MesspunktVisi mpVisi = new MesspunktVisi(pick.point, vektorAnPunkt_Absolut, currentTaster, wplTaster, sonderTasterVersatz);
                    mpVisi.SicherheitsEbene = this.CurrentSicherheitsAbstand;

                    // Safety plane and workpiece are set before the probe is created, because the
                    // collision check reads Werkstueck.body.
                    mpVisi.Werkstueck = myWerkstück;

                    if (messungInAchsrichtung)
                    {
                        // The corrected point replaces the picked one entirely: the uncorrected
                        // mpVisi gets no probe and is not returned.
                        MesspunktVisi mpRichtigerVektor = korrigiere_MPInAchsrichtung(currentTaster, myWerkstück, wplTaster, mpVisi);

                        this.erzeugeTaster_MitKollisionsabfrage(mpRichtigerVektor);
                        messPunkte[i] = mpRichtigerVektor;
                    }
                    else
                    {
                        this.erzeugeTaster_MitKollisionsabfrage(mpVisi);
                        messPunkte[i] = mpVisi;
                    }
                }
                return messPunkte;
            }
            catch (Exception)
            {
                // Deletes the probes of the points already stored. Each delete has its own try, so
                // a failing delete cannot replace the exception that started the cleanup.
                foreach (var messpunkt in messPunkte.Where(mp => mp != null))
                {
                    try { messpunkt.deleteTaster(); } catch { }
                }
                // Rethrows the original exception with its stack trace, so the caller sees the
                // real cause, for example the collision message.
                throw;
            }
        }

        /// <summary>
        /// Works like PickEinzelPunkte_ErzeugeTaster, but every point after the first is moved to
        /// the first point's height in the current work plane, so all probes touch at one level.
        /// Only the first pick's prompt says that it sets the height.
        /// </summary>
        public MesspunktVisi[] PickEinzelPunkte_HalteHöhe_ErzeugeTaster(ToolManager.ITaster currentTaster, int numberOfPoints, bool messungInAchsrichtung = false)
        {
            var myWerkstück = GeoFactory.getWerkstückBoxFromActualWP(Picker.pickBodyAbsolut());
            double sonderTasterVersatz = this.CurrentAnfahrweg + currentTaster.Tasterradius_in_mm;

            // Same cleanup contract as the single-point method: only stored points have their
            // probes deleted on failure.
            MesspunktVisi[] messPunkte = new MesspunktVisi[numberOfPoints];
            try
            {
                var wplTaster = new VISICAD.VISIWorkPlane();
                wplTaster.GetDefault();

                Picker.FaceAndPoint pick;
                // Work-plane Z of the first pick in metres. It is set in iteration 0 and read in
                // every later one, so the first pick must come first.
                double zWert = 0.0d;

                for (int i = 0; i < numberOfPoints; i++)
                {
                    VISICAD.VISIPoint pickAdjusted;
                    if (i == 0)
                    {
                        if (SchnellSelektion_Aktiv)
                        {
                            pick = Picker.pickFaceAndPointAbsolut("Wähle den ersten Punkt auf Fläche (bestimmt die Messhöhe)");
                        }
                        else
                        {
                            var face = Picker.pickFaceAbsolut();
                            var point = Picker.pickPointAbsolut("Wähle den ersten Punkt auf Fläche (bestimmt die Messhöhe)");
                            pick = new Picker.FaceAndPoint(face, point);
                        }
                        // Only the Z of the transformed first point is kept; the first point
                        // itself stays exactly as picked.
                        zWert = WorkplaneTransformations.transformPunktFromAbsToAktuell(pick.point).Z;
                        pickAdjusted = pick.point;
                    }
                    else
                    {
                        if (SchnellSelektion_Aktiv)
                        {
                            pick = Picker.pickFaceAndPointAbsolut();
                        }
                        else
                        {
                            var face = Picker.pickFaceAbsolut();
                            var point = Picker.pickPointAbsolut();
                            pick = new Picker.FaceAndPoint(face, point);
                        }
                        // Example: with a first pick at work-plane Z 0.025, a later pick at (0.10,
                        // 0.05, 0.01) becomes (0.10, 0.05, 0.025) and is then transformed back to
                        // absolute coordinates.
                        VISICAD.VISIPoint pickRelToWpl = WorkplaneTransformations.transformPunktFromAbsToAktuell(pick.point);
                        pickRelToWpl.Z = zWert;
                        pickAdjusted = WorkplaneTransformations.transformPunktFromAktuellToAbs(pickRelToWpl);
                    }

                    // The normal is still taken from the original pick, not from the
                    // height-adjusted point; only the position moves.
                    VISICAD.VISIVector vektorAnPunkt_Absolut = GeoFactory.berechneVektorAbs(pick);
                    MesspunktVisi mpVisi = new MesspunktVisi(pickAdjusted, vektorAnPunkt_Absolut, currentTaster, wplTaster, sonderTasterVersatz);
                    mpVisi.SicherheitsEbene = this.CurrentSicherheitsAbstand;
                    mpVisi.Werkstueck = myWerkstück;

                    if (messungInAchsrichtung)
                    {
                        MesspunktVisi mpRichtigerVektor = korrigiere_MPInAchsrichtung(currentTaster, myWerkstück, wplTaster, mpVisi);

                        this.erzeugeTaster_MitKollisionsabfrage(mpRichtigerVektor);
                        messPunkte[i] = mpRichtigerVektor;
                    }
                    else
                    {
                        this.erzeugeTaster_MitKollisionsabfrage(mpVisi);
                        messPunkte[i] = mpVisi;
                    }
                }
                return messPunkte;
            }
            catch (Exception)
            {
                foreach (var messpunkt in messPunkte.Where(mp => mp != null))
                {
                    try { messpunkt.deleteTaster(); } catch { }
                }
                throw;
            }
        }

        /// <summary>
        /// Outer corner from four picks at one height, two on each adjoining face.
        /// sortiere_PrüfeEckpunkte checks the faces, deletes all four probes itself if the check
        /// fails, and returns the points in its fixed corner order.
        /// </summary>
        public MesspunktVisi[] PickPunkteGeprüft_EckeAußen2Seiten_ErzeugeTaster(ToolManager.ITaster currentTaster)
        {
            var messPunkte = this.PickEinzelPunkte_HalteHöhe_ErzeugeTaster(currentTaster, 4);
            return this.sortiere_PrüfeEckpunkte(messPunkte);
        }

        /// <summary>
        /// Inner corner from only two picks, one per face. Two more points are derived from them
        /// near the corner, which gives four probes in the layout sortiere_PrüfeEckpunkte expects.
        /// All offsets here add the configured value LandeVan.Config.globalConfigProbe415.MP6140 on
        /// top of the approach distance and the probe radius.
        /// </summary>
        public MesspunktVisi[] PickPunkteGeprüft_EckeInnen2Seiten_ErzeugeTaster(ToolManager.ITaster currentTaster)
        {
            var myWerkstück = GeoFactory.getWerkstückBoxFromActualWP(Picker.pickBodyAbsolut());
            double sonderTasterVersatz = this.CurrentAnfahrweg + currentTaster.Tasterradius_in_mm;
            // Holds the two picked points; the two derived points are kept separately in
            // messPunkteSorted.
            MesspunktVisi[] messPunkte = new MesspunktVisi[2];
            try
            {
                var wplTaster = new VISICAD.VISIWorkPlane();
                wplTaster.GetDefault();
                Picker.FaceAndPoint pick;
                // Height of the first pick in work-plane metres, applied to the second pick.
                double zWert = 0.0d;

                for (int i = 0; i < 2; i++)
                {
                    VISICAD.VISIPoint pickAdjusted;
                    
                    if(i == 0)
                    {
                        if (SchnellSelektion_Aktiv)
                        {
                            pick = Picker.pickFaceAndPointAbsolut("Wähle die Position des zweiten Antastpunktes auf der ersten Fläche (bestimmt die Messhöhe)");
                        }
                        else
                        {
                            var face = Picker.pickFaceAbsolut("Wähle die erste Seitenfläche");
                            var point = Picker.pickPointAbsolut("Wähle die Position des zweiten Antastpunktes auf dieser Fläche (bestimmt die Messhöhe)");
                            pick = new Picker.FaceAndPoint(face, point);
                        }

                        zWert = WorkplaneTransformations.transformPunktFromAbsToAktuell(pick.point).Z;
                        // The first point keeps its picked position; only the second is moved to
                        // this height.
                        pickAdjusted = pick.point;
                    }
                    else
                    {
                        if (SchnellSelektion_Aktiv)
                        {
                            pick = Picker.pickFaceAndPointAbsolut("Wähle die Position des vierten Antastpunktes auf der zweiten Fläche");
                        }
                        else
                        {
                            var face = Picker.pickFaceAbsolut("Wähle die zweite Seitenfläche");
                            var point = Picker.pickPointAbsolut("Wähle die Position des vierten Antastpunktes auf dieser Fläche");
                            pick = new Picker.FaceAndPoint(face, point);
                        }
                        VISICAD.VISIPoint pickRelToWpl = WorkplaneTransformations.transformPunktFromAbsToAktuell(pick.point);
                        pickRelToWpl.Z = zWert;
                        // Same height adjustment as in PickEinzelPunkte_HalteHöhe_ErzeugeTaster.
                        pickAdjusted = WorkplaneTransformations.transformPunktFromAktuellToAbs(pickRelToWpl);
                    } 
                    VISICAD.VISIVector vektorAnPunkt_Absolut = GeoFactory.berechneVektorAbs(pick);
                    // The MP6140 value is added to the millimetre offset of both picked points,
                    // and the derived points below get the same offset.
                    MesspunktVisi mpVisi = new MesspunktVisi(pickAdjusted, vektorAnPunkt_Absolut, currentTaster, wplTaster,
                        sonderTasterVersatz + LandeVan.Config.globalConfigProbe415.MP6140);
                    mpVisi.SicherheitsEbene = this.CurrentSicherheitsAbstand;
                    mpVisi.Werkstueck = myWerkstück;

                    this.erzeugeTaster_MitKollisionsabfrage(mpVisi);
                    messPunkte[i] = mpVisi;
                }

                // Swaps the two points when the first-picked point has a non-zero relative X
                // normal, so picking the X-facing face before the Y-facing one still leaves the
                // Y-facing point at index 0.
                if (messPunkte[0].X_NormVector_Rel != 0)
                {
                    messPunkte = new MesspunktVisi[] { messPunkte[1], messPunkte[0] };
                }

                // Slots 1 and 3 take the picked points; slots 0 and 2 are filled with the derived
                // points below.
                MesspunktVisi[] messPunkteSorted = new MesspunktVisi[4];
                messPunkteSorted[1] = messPunkte[0];
                messPunkteSorted[3] = messPunkte[1];

                VISICAD.VISIPoint pickErsteTaster = new VISICAD.VISIPoint();
                // Start point for both derived probes. It takes X from the second face's point and
                // Y and Z from the first, combined component by component from their Flächenpunkt
                // values.
                pickErsteTaster.Put(messPunkte[1].Flächenpunkt.X, messPunkte[0].Flächenpunkt.Y, messPunkte[0].Flächenpunkt.Z);

                VISICAD.VISIPoint pickZweiteTaster = pickErsteTaster.Clone();

                // Shifts the second probe along X, with the sign taken from the second face's
                // relative X normal. The shift in metres is Anfahrweg/1000 plus the probe radius
                // in metres plus MP6140/1000. Example: Anfahrweg 5 and radius 0.002 m give 0.007 m
                // plus MP6140/1000.
                if (messPunkte[1].X_NormVector_Rel > 0)
                {
                    pickZweiteTaster.X += this.CurrentAnfahrweg / 1000.0d;
                    pickZweiteTaster.X += currentTaster.Tasterradius_in_Meter;
                    pickZweiteTaster.X += LandeVan.Config.globalConfigProbe415.MP6140 / 1000.0d;
                }
                else
                {
                    pickZweiteTaster.X -= this.CurrentAnfahrweg / 1000.0d;
                    pickZweiteTaster.X -= currentTaster.Tasterradius_in_Meter;
                    pickZweiteTaster.X -= LandeVan.Config.globalConfigProbe415.MP6140 / 1000.0d;
                }

                // Uses the first face's normal, so this derived probe measures the same face as
                // messPunkte[0], further along X.
                MesspunktVisi mpVisiZweiteTaster = new MesspunktVisi(pickZweiteTaster, messPunkte[0].NormVector_Abs, currentTaster, wplTaster,
                       sonderTasterVersatz + LandeVan.Config.globalConfigProbe415.MP6140);
                mpVisiZweiteTaster.SicherheitsEbene = this.CurrentSicherheitsAbstand;
                mpVisiZweiteTaster.Werkstueck = myWerkstück;

                this.erzeugeTaster_MitKollisionsabfrage(mpVisiZweiteTaster);
                // Slot 0 holds the derived probe on the first face.
                messPunkteSorted[0] = mpVisiZweiteTaster;

                // The third probe starts from the same combined point but is shifted along Y, with
                // the sign from the first point's relative Y normal, and takes the second face's
                // normal.
                VISICAD.VISIPoint pickDritteTaster = pickErsteTaster.Clone();

                if (messPunkte[0].Y_NormVector_Rel > 0)
                {
                    pickDritteTaster.Y += this.CurrentAnfahrweg / 1000.0d;
                    pickDritteTaster.Y += currentTaster.Tasterradius_in_Meter;
                    pickDritteTaster.Y += LandeVan.Config.globalConfigProbe415.MP6140 / 1000.0d;
                }
                else
                {
                    pickDritteTaster.Y -= this.CurrentAnfahrweg / 1000.0d;
                    pickDritteTaster.Y -= currentTaster.Tasterradius_in_Meter;
                    pickDritteTaster.Y -= LandeVan.Config.globalConfigProbe415.MP6140 / 1000.0d;
                }

                MesspunktVisi mpVisiDritteTaster = new MesspunktVisi(pickDritteTaster, messPunkte[1].NormVector_Abs, currentTaster, wplTaster,
                       sonderTasterVersatz + LandeVan.Config.globalConfigProbe415.MP6140);
                mpVisiDritteTaster.SicherheitsEbene = this.CurrentSicherheitsAbstand;
                mpVisiDritteTaster.Werkstueck = myWerkstück;

                this.erzeugeTaster_MitKollisionsabfrage(mpVisiDritteTaster);

                // Slot 2 holds the derived probe on the second face, next to the picked point in
                // slot 3.
                messPunkteSorted[2] = mpVisiDritteTaster;

                // If the face check fails, sortiere_PrüfeEckpunkte removes the probes of all four
                // points before the catch below runs.
                return this.sortiere_PrüfeEckpunkte(messPunkteSorted);
            }
            catch (Exception)
            {
                foreach (var messpunkt in messPunkte.Where(mp => mp != null))
                {
                    try { messpunkt.deleteTaster(); } catch { }
                }
                throw;
            }
        }


        /// <summary>
        /// Symmetric corner. One pick sets the distance from the corner and the height, and a
        /// second face pick locates the corner. getMP_SymmÜberEck then places the second point at
        /// the same distance on the other face; innen selects inner or outer and flips its sign
        /// rule. Two points are returned, and the first-picked point comes first only when its
        /// relative Y normal is ±1.
        /// </summary>
        public MesspunktVisi[] PickPunkteGeprüft_EckeSymmetrisch2Seiten_ErzeugeTaster(ToolManager.ITaster currentTaster, bool innen)
        {
            var myWerkstück = GeoFactory.getWerkstückBoxFromActualWP(Picker.pickBodyAbsolut());
            double sonderTasterVersatz = this.CurrentAnfahrweg + currentTaster.Tasterradius_in_mm;
            // Two slots, both filled before any return; the catch deletes whichever slots are set.
            MesspunktVisi[] messPunkte = new MesspunktVisi[2];
            try
            {
                var wplTaster = new VISICAD.VISIWorkPlane();
                wplTaster.GetDefault();
                Picker.FaceAndPoint pick;

                if (SchnellSelektion_Aktiv)
                {
                    pick = Picker.pickFaceAndPointAbsolut("Wähle die Position eines der Messpunkte. Bestimmt Abstand vom Eck und Messhöhe.");
                }
                else
                {
                    var face = Picker.pickFaceAbsolut("Wähle die erste Seitenfläche des Ecks.");
                    var point = Picker.pickPointAbsolut("Wähle die Position eines der Messpunkte. Bestimmt Abstand vom Eck und Messhöhe.");
                    pick = new Picker.FaceAndPoint(face, point);
                }

                VISICAD.VISIVector vektorAnPunkt_Absolut = GeoFactory.berechneVektorAbs(pick);
                MesspunktVisi mpVisi = new MesspunktVisi(pick.point, vektorAnPunkt_Absolut, currentTaster, wplTaster, sonderTasterVersatz);
                // Stored before the axis check, so the catch already reaches it.
                messPunkte[0] = mpVisi;

                mpVisi.SicherheitsEbene = this.CurrentSicherheitsAbstand;
                mpVisi.Werkstueck = myWerkstück;

                // The relative normal must be exactly ±1 in X or Y, with no tolerance, so even a
                // slightly tilted face is rejected. prüfe_Achsparallelität(MesspunktVisi) uses the
                // same rule.
                if (Math.Abs(mpVisi.X_NormVector_Rel) != 1 && Math.Abs(mpVisi.Y_NormVector_Rel) != 1)
                {
                    throw new Exception("Die Zykluserzeugung wurde abgebrochen, da die gewählten Eckflächen parallel zu XZ oder YZ liegen müssen.");
                }

                this.erzeugeTaster_MitKollisionsabfrage(mpVisi);
                // No pick is passed, so getMP_SymmÜberEck asks the user for the second face; the
                // derived point gets that face's normal.
                MesspunktVisi mpVisi2 = this.getMP_SymmÜberEck(currentTaster, innen, wplTaster, mpVisi);
                mpVisi2.Werkstueck = myWerkstück;
                this.erzeugeTaster_MitKollisionsabfrage(mpVisi2);

                // A point facing along Y goes first, otherwise the derived point leads.
                if (Math.Abs(mpVisi.Y_NormVector_Rel) == 1)
                {
                    messPunkte[0] = mpVisi;
                    messPunkte[1] = mpVisi2;
                }
                else
                {
                    messPunkte[0] = mpVisi2;
                    messPunkte[1] = mpVisi;
                }

                return messPunkte;
            }
            catch (Exception)
            {
                foreach (var messpunkt in messPunkte.Where(mp => mp != null))
                {
                    try { messpunkt.deleteTaster(); } catch { }
                }
                throw;
            }
        }

        /// <summary>
        /// Symmetric rectangle. The first two picks act like a symmetric corner, and the third and
        /// fourth picks only choose the remaining two faces. The third point is placed at the same
        /// distance from the corner formed with the fourth face as the X spacing of the first two
        /// points, and the fourth point is derived from it as in the corner case. All four faces
        /// must be axis-parallel and distinct.
        /// </summary>
        public MesspunktVisi[] PickPunkteGeprüft_RechteckSymmetrisch_ErzeugeTaster(ToolManager.ITaster currentTaster, bool innen)
        {
            var myWerkstück = GeoFactory.getWerkstückBoxFromActualWP(Picker.pickBodyAbsolut());
            double sonderTasterVersatz = this.CurrentAnfahrweg + currentTaster.Tasterradius_in_mm;
            // Four slots, filled in pick order first and possibly reordered in pairs at the end.
            MesspunktVisi[] messPunkte = new MesspunktVisi[4];
            try
            {
                var wplTaster = new VISICAD.VISIWorkPlane();
                wplTaster.GetDefault();
                Picker.FaceAndPoint pick;

                if (SchnellSelektion_Aktiv)
                {
                    pick = Picker.pickFaceAndPointAbsolut("Wähle die Position eines der Messpunkte. Bestimmt Abstand vom Eck und Messhöhe.");
                }
                else
                {
                    var face = Picker.pickFaceAbsolut("Wähle die erste Seitenfläche des Rechtecks.");
                    var point = Picker.pickPointAbsolut("Wähle die Position eines der Messpunkte. Bestimmt Abstand vom Eck und Messhöhe.");
                    pick = new Picker.FaceAndPoint(face, point);
                }

                VISICAD.VISIVector vektorAnPunkt_Absolut = GeoFactory.berechneVektorAbs(pick);
                MesspunktVisi mpVisi = new MesspunktVisi(pick.point, vektorAnPunkt_Absolut, currentTaster, wplTaster, sonderTasterVersatz);
                messPunkte[0] = mpVisi;

                mpVisi.SicherheitsEbene = this.CurrentSicherheitsAbstand;
                mpVisi.Werkstueck = myWerkstück;

                // Checked before the probe exists, so a tilted first face is rejected before
                // anything is placed.
                prüfe_Achsparallelität(mpVisi);

                this.erzeugeTaster_MitKollisionsabfrage(mpVisi);
                MesspunktVisi mpVisi2 = this.getMP_SymmÜberEck(currentTaster, innen, wplTaster, mpVisi);
                mpVisi2.Werkstueck = myWerkstück;

                messPunkte[1] = mpVisi2;
                // The derived point is stored first, so if it fails this check the catch also
                // deletes the first probe.
                prüfe_Achsparallelität(mpVisi2);
                this.erzeugeTaster_MitKollisionsabfrage(mpVisi2);

                // The third and fourth faces always use the combined pick, whatever
                // SchnellSelektion_Aktiv says. Each picked point supplies only one coordinate.
                var pick3 = Picker.pickFaceAndPointAbsolut("Wähle die dritte Seitenfläche");
                VISICAD.VISIPoint pick3InWPL = WorkplaneTransformations.transformPunktFromAbsToAktuell(pick3.point);
                VISICAD.VISIVector vektorAnPunkt_AbsolutPick3 = GeoFactory.berechneVektorAbs(pick3);
                VISICAD.VISIVector vektorAnPunkt_AbsolutPick3_inWPL = WorkplaneTransformations.transformVectorFromAbsToAktuell(vektorAnPunkt_AbsolutPick3);
                prüfe_Achsparallelität(vektorAnPunkt_AbsolutPick3_inWPL);
                // Same-face test. A third face whose rounded X or Y normal equals that of one of
                // the first two faces is rejected, and only the non-zero component is compared.
                // Example: with the first normals (0, 1) and (1, 0), a third normal of (1, 0)
                // throws while (-1, 0) passes.
                if (Math.Round(vektorAnPunkt_AbsolutPick3_inWPL.CX, 3) != 0.0d)
                {
                    if (Math.Round(vektorAnPunkt_AbsolutPick3_inWPL.CX, 3) == mpVisi.X_NormVector_Rel || Math.Round(vektorAnPunkt_AbsolutPick3_inWPL.CX, 3) == mpVisi2.X_NormVector_Rel)
                        throw new Exception("2 gewählte Flächen sind deckungsgleich. 4 unterschiedliche Seiten benötigt!");
                }
                else if (Math.Round(vektorAnPunkt_AbsolutPick3_inWPL.CY, 3) != 0.0d)
                {
                    if (Math.Round(vektorAnPunkt_AbsolutPick3_inWPL.CY, 3) == mpVisi.Y_NormVector_Rel || Math.Round(vektorAnPunkt_AbsolutPick3_inWPL.CY, 3) == mpVisi2.Y_NormVector_Rel)
                        throw new Exception("2 gewählte Flächen sind deckungsgleich. 4 unterschiedliche Seiten benötigt!");
                }

                var pick4 = Picker.pickFaceAndPointAbsolut("Wähle die vierte Seitenfläche");
                VISICAD.VISIPoint pick4InWPL = WorkplaneTransformations.transformPunktFromAbsToAktuell(pick4.point);
                VISICAD.VISIVector vektorAnPunkt_Absolut4 = GeoFactory.berechneVektorAbs(pick4);
                VISICAD.VISIVector vektorAnPunkt_Absolut4_inWPL = WorkplaneTransformations.transformVectorFromAbsToAktuell(vektorAnPunkt_Absolut4);
                prüfe_Achsparallelität(vektorAnPunkt_Absolut4_inWPL);
                // The fourth face must differ from all three faces before it, including the third.
                if (Math.Round(vektorAnPunkt_Absolut4_inWPL.CX, 3) != 0.0d)
                {
                    if (Math.Round(vektorAnPunkt_Absolut4_inWPL.CX, 3) == mpVisi.X_NormVector_Rel ||
                        Math.Round(vektorAnPunkt_Absolut4_inWPL.CX, 3) == mpVisi2.X_NormVector_Rel ||
                        Math.Round(vektorAnPunkt_Absolut4_inWPL.CX, 3) == Math.Round(vektorAnPunkt_AbsolutPick3_inWPL.CX, 3))
                        throw new Exception("2 gewählte Flächen sind deckungsgleich. 4 unterschiedliche Seiten benötigt!");
                }
                else if (Math.Round(vektorAnPunkt_Absolut4_inWPL.CY, 3) != 0.0d)
                {
                    if (Math.Round(vektorAnPunkt_Absolut4_inWPL.CY, 3) == mpVisi.Y_NormVector_Rel ||
                        Math.Round(vektorAnPunkt_Absolut4_inWPL.CY, 3) == mpVisi2.Y_NormVector_Rel ||
                        Math.Round(vektorAnPunkt_Absolut4_inWPL.CY, 3) == Math.Round(vektorAnPunkt_AbsolutPick3_inWPL.CY, 3))
                        throw new Exception("2 gewählte Flächen sind deckungsgleich. 4 unterschiedliche Seiten benötigt!");
                }

                // Coordinates of the third point in work-plane millimetres. Z copies the first
                // point, so all four probes share its height.
                double X_drittenMpGleicheEntfernung = 0.0d;
                double Y_drittenMpGleicheEntfernung = 0.0d;
                double Z_drittenMpGleicheEntfernung = mpVisi.Z_FlächenPunktRelInMillimeter;

                // Laufkx is +1 for outer and -1 for inner measurement. It is compared with the
                // fourth face's normal to decide in which direction the spacing is applied.
                int Laufkx = 1;
                if (innen) Laufkx = -1;

                // Spacing of the first two points along X in millimetres; it becomes the distance
                // of the third point from its corner.
                double entfernungErstenBeideMesspunkte = Math.Abs(mpVisi.X_FlächenPunktRelInMillimeter - mpVisi2.X_FlächenPunktRelInMillimeter);

                // If the third face faces along Y, the point takes its Y from the third pick and
                // its X is offset from the fourth face's X. Otherwise X comes from the third pick
                // and Y from the fourth face. Example, outer: first points at X 10 and 40 mm give
                // 30; a third face +Y at Y 50 and a fourth face with normal +X at X 100 give X =
                // 100 - 30 = 70, so the point is (70, 50).
                if (Math.Abs(Math.Round(vektorAnPunkt_AbsolutPick3_inWPL.CY, 3)) == 1.0d)
                {
                    Y_drittenMpGleicheEntfernung = pick3InWPL.Y * 1000.0d;
                    if (Math.Round(vektorAnPunkt_Absolut4_inWPL.CX, 3) == Laufkx)
                    {
                        X_drittenMpGleicheEntfernung = pick4InWPL.X * 1000.0d - entfernungErstenBeideMesspunkte;
                    }
                    else
                    {
                        X_drittenMpGleicheEntfernung = pick4InWPL.X * 1000.0d + entfernungErstenBeideMesspunkte;
                    }
                }
                else
                {
                    X_drittenMpGleicheEntfernung = pick3InWPL.X * 1000.0d;
                    if (Math.Round(vektorAnPunkt_Absolut4_inWPL.CY, 3) == Laufkx)
                    {
                        Y_drittenMpGleicheEntfernung = pick4InWPL.Y * 1000.0d - entfernungErstenBeideMesspunkte;
                    }
                    else
                    {
                        Y_drittenMpGleicheEntfernung = pick4InWPL.Y * 1000.0d + entfernungErstenBeideMesspunkte;
                    }
                }

                // Converted back to metres for the transformation to absolute coordinates; the
                // third face's normal is kept unchanged.
                VISICAD.VISIPoint pick3AbsoluterKorrigierterPunkt = new VISICAD.VISIPoint();
                pick3AbsoluterKorrigierterPunkt.Put(X_drittenMpGleicheEntfernung / 1000.0d, Y_drittenMpGleicheEntfernung / 1000.0d, Z_drittenMpGleicheEntfernung / 1000.0d);
                VISICAD.VISIPoint pick3AbsoluterKorrigierterPunktInAbs = WorkplaneTransformations.transformPunktFromAktuellToAbs(pick3AbsoluterKorrigierterPunkt);

                MesspunktVisi mp3visi = new MesspunktVisi(pick3AbsoluterKorrigierterPunktInAbs, vektorAnPunkt_AbsolutPick3, currentTaster, wplTaster, sonderTasterVersatz);
                messPunkte[2] = mp3visi;

                mp3visi.SicherheitsEbene = this.CurrentSicherheitsAbstand;
                mp3visi.Werkstueck = myWerkstück;

                this.erzeugeTaster_MitKollisionsabfrage(mp3visi);
                // pick4 is passed in, so no further prompt appears. Continuing the example, the
                // third point has Y normal +1 = Laufkx, so the fourth point is at X 100 and Y 50 -
                // |70 - 100| = 20, which is 30 mm from the corner (100, 50).
                MesspunktVisi mpVisi4 = this.getMP_SymmÜberEck(currentTaster, innen, wplTaster, mp3visi, pick4);
                mpVisi4.Werkstueck = myWerkstück;
                messPunkte[3] = mpVisi4;
                this.erzeugeTaster_MitKollisionsabfrage(mpVisi4);

                //umsortieren falls von unten nach oben, oder von rechts nach links gemessen wird:
                if (Math.Abs(mpVisi.Y_NormVector_Rel) != 1)
                {
                    messPunkte[0] = mpVisi2;
                    messPunkte[1] = mpVisi;
                }

                // Same rule for the second pair: when the third point has no ±1 Y normal, the pair
                // is reversed.
                if (Math.Abs(mp3visi.Y_NormVector_Rel) != 1)
                {
                    messPunkte[2] = mpVisi4;
                    messPunkte[3] = mp3visi;
                }

                return messPunkte;
            }
            catch (Exception)
            {
                foreach (var messpunkt in messPunkte.Where(mp => mp != null))
                {
                    try { messpunkt.deleteTaster(); } catch { }
                }
                throw;
            }
        }

        /// <summary>
        /// Slot or rectangle measured with numberOfPoints picks at the first pick's height. Each
        /// pick's face normal decides its slot in the result, so faces may be picked in any order.
        /// With 4 points the normals are ordered -X, -Y, +X, +Y when positivAnfahrenZuerst is true,
        /// and +X, +Y, -X, -Y when it is false. With 2 points the face with the negative normal
        /// goes to index 0 when it is true. A second pick on an already filled slot throws.
        /// </summary>
        public MesspunktVisi[] PickPunkteGeprüft_RechteckNut_ErzeugeTaster(ToolManager.ITaster currentTaster, int numberOfPoints, bool positivAnfahrenZuerst)
        {
            var myWerkstück = GeoFactory.getWerkstückBoxFromActualWP(Picker.pickBodyAbsolut());
            double sonderTasterVersatz = this.CurrentAnfahrweg + currentTaster.Tasterradius_in_mm;

            // The slot is chosen by normal, so entries can be filled out of order; the catch skips
            // the empty ones.
            MesspunktVisi[] messPunkte = new MesspunktVisi[numberOfPoints];
            try
            {
                var wplTaster = new VISICAD.VISIWorkPlane();
                wplTaster.GetDefault();

                Picker.FaceAndPoint pick;
                var pickAdjusted = new VISICAD.VISIPoint();
                var pick_VektorAbs = new VISICAD.VISIVector();
                var zWert = new VISICAD.VISIPoint();

                for (int i = 0; i < numberOfPoints; i++)
                {
                    if (i == 0)
                    {
                        if (SchnellSelektion_Aktiv)
                        {
                            pick = Picker.pickFaceAndPointAbsolut("Wähle den ersten Punkt auf Fläche (bestimmt die Messhöhe)");
                        }
                        else
                        {
                            var face = Picker.pickFaceAbsolut();
                            var point = Picker.pickPointAbsolut("Wähle den ersten Punkt auf Fläche (bestimmt die Messhöhe)");
                            pick = new Picker.FaceAndPoint(face, point);
                        }
                        // The whole transformed first point is kept, but only its Z is read in
                        // later iterations.
                        zWert = WorkplaneTransformations.transformPunktFromAbsToAktuell(pick.point);
                        pickAdjusted = pick.point;
                    }
                    else
                    {
                        string messmsg;
                        // The prompt depends only on the count: 2 asks for the opposite face, any
                        // other count asks for each side face.
                        if (numberOfPoints == 2) { messmsg = "Wähle den zweiten Punkt auf einer Fläche gegenüber des ersten Punktes"; }
                        else { messmsg = "Wähle einen weiteren Punkt auf jeder Seitenflächen des Rechteckes"; }

                        if (SchnellSelektion_Aktiv)
                        {
                            pick = Picker.pickFaceAndPointAbsolut(messmsg);
                        }
                        else
                        {
                            var face = Picker.pickFaceAbsolut("Weitere Seitenfläche wählen");
                            var point = Picker.pickPointAbsolut(messmsg);
                            pick = new Picker.FaceAndPoint(face, point);
                        }

                        VISICAD.VISIPoint pickRelToWpl = WorkplaneTransformations.transformPunktFromAbsToAktuell(pick.point);
                        pickRelToWpl.Z = zWert.Z;
                        pickAdjusted = WorkplaneTransformations.transformPunktFromAktuellToAbs(pickRelToWpl);

                        //Face muss geupdatet werden
                        pick = new Picker.FaceAndPoint(pick.face, pickAdjusted);
                    }

                    // Because pick was rebuilt with the adjusted point, the normal is taken at the
                    // height-adjusted position, unlike in
                    // PickEinzelPunkte_HalteHöhe_ErzeugeTaster.
                    pick_VektorAbs = GeoFactory.berechneVektorAbs(pick);

                    int i_Index = i;
                    // Other array lengths keep i as the index, so points stay in pick order. The
                    // sorting helpers see only the slots filled so far, which is how a second pick
                    // on the same side is detected.
                    if (messPunkte.Length == 4) { i_Index = sortiereUndPrüfeNormVektor_4Seiten(pick_VektorAbs, messPunkte, positivAnfahrenZuerst); }
                    else if (messPunkte.Length == 2) { i_Index = sortiereUndPrüfeNormVektor_2Seiten(pick_VektorAbs, messPunkte, positivAnfahrenZuerst); }

                    MesspunktVisi mpVisi = new MesspunktVisi(pickAdjusted, pick_VektorAbs, currentTaster, wplTaster, sonderTasterVersatz);
                    mpVisi.SicherheitsEbene = this.CurrentSicherheitsAbstand;
                    mpVisi.Werkstueck = myWerkstück;

                    this.erzeugeTaster_MitKollisionsabfrage(mpVisi);
                    // Stored at the sorted index, not at i.
                    messPunkte[i_Index] = mpVisi;
                }
                return messPunkte;
            }
            catch (Exception)
            {
                foreach (var messpunkt in messPunkte.Where(mp => mp != null))
                {
                    try { messpunkt.deleteTaster(); } catch { }
                }
                throw;
            }
        }

        /// <summary>
        /// Like PickPunkteGeprüft_RechteckNut_ErzeugeTaster, but the picks only choose faces. After
        /// all picks the points are moved to lie straight opposite each other, centred on the span
        /// between the faces. Only the first pick may use separate face and point picks, and the
        /// rest always use the combined pick. Probes are created only after every point has been
        /// computed.
        /// </summary>
        public MesspunktVisi[] PickPunkteGeprüft_RechteckNut_MittigGegenüber(ToolManager.ITaster currentTaster, int numberOfPoints, bool positivAnfahrenZuerst)
        {
            var myWerkstück = GeoFactory.getWerkstückBoxFromActualWP(Picker.pickBodyAbsolut());
            double sonderTasterVersatz = this.CurrentAnfahrweg + currentTaster.Tasterradius_in_mm;
            MesspunktVisi[] messPunkte = new MesspunktVisi[numberOfPoints];
            try
            {
                var wplTaster = new VISICAD.VISIWorkPlane();
                wplTaster.GetDefault();

                // Working arrays indexed by the sorted slot, not by pick order. pickAbsolut also
                // serves as the occupancy array for the duplicate check in the sorting helpers.
                var pickAbsolut = new VISICAD.VISIPoint[numberOfPoints];
                var pick_VektorAbs = new VISICAD.VISIVector[numberOfPoints];
                var pickInWPL = new VISICAD.VISIPoint[numberOfPoints];

                double zWert = 0.0d;

                Picker.FaceAndPoint pick;

                if (SchnellSelektion_Aktiv)
                {
                    pick = Picker.pickFaceAndPointAbsolut("Wähle den ersten Punkt auf Fläche (bestimmt die Messhöhe)");
                }
                else
                {
                    var face = Picker.pickFaceAbsolut();
                    var point = Picker.pickPointAbsolut("Wähle den ersten Punkt auf Fläche (bestimmt die Messhöhe)");
                    pick = new Picker.FaceAndPoint(face, point);
                }

                // The first face's normal decides which slot the first pick occupies.
                VISICAD.VISIVector vektorAbs = GeoFactory.berechneVektorAbs(pick);

                int i_Index = 0;
                if (messPunkte.Length == 4) { i_Index = sortiereUndPrüfeNormVektor_4Seiten(vektorAbs, pickAbsolut, positivAnfahrenZuerst); }
                else if (messPunkte.Length == 2) { i_Index = sortiereUndPrüfeNormVektor_2Seiten(vektorAbs, pickAbsolut, positivAnfahrenZuerst); }

                // Remembered because in the two-point case the other point is aligned to this one.
                int index_ersteTasterPosition = i_Index;

                pickAbsolut[i_Index] = pick.point;
                pick_VektorAbs[i_Index] = vektorAbs;
                pickInWPL[i_Index] = WorkplaneTransformations.transformPunktFromAbsToAktuell(pickAbsolut[i_Index]);
                // Height of the first pick in metres, copied to all the other picks in the loop.
                zWert = pickInWPL[i_Index].Z;

                string messmsg;
                if (numberOfPoints == 2) { messmsg = "Wähle die zweite Fläche gegenüber der ersten"; }
                else { messmsg = "Wähle die 3 restlichen Seitenflächen des Rechteckes"; }

                // Loop counter only; the slot comes from the normal of each new pick.
                for (int i = 1; i < numberOfPoints; i++)
                {
                    pick = Picker.pickFaceAndPointAbsolut(messmsg);

                    vektorAbs = GeoFactory.berechneVektorAbs(pick);

                    if (messPunkte.Length == 4) { i_Index = sortiereUndPrüfeNormVektor_4Seiten(vektorAbs, pickAbsolut, positivAnfahrenZuerst); }
                    else if (messPunkte.Length == 2) { i_Index = sortiereUndPrüfeNormVektor_2Seiten(vektorAbs, pickAbsolut, positivAnfahrenZuerst); }

                    pickAbsolut[i_Index] = pick.point;
                    pick_VektorAbs[i_Index] = vektorAbs;
                    pickInWPL[i_Index] = WorkplaneTransformations.transformPunktFromAbsToAktuell(pickAbsolut[i_Index]);
                    // Only Z is adjusted here; X and Y are centred after all faces are known.
                    pickInWPL[i_Index].Z = zWert;
                }

                //Mittlere Position des ersten Messpunktes berechnen:
                //Vorher muss sichergestellt werden, dass alle Flächen senkrecht zu XY stehen sowie voneinander
                var vektorAnPunkt_AbsolutPick3_inWPL = WorkplaneTransformations.transformVectorFromAbsToAktuell(pick_VektorAbs[0]);
                // Rounded to six decimals so that tiny transformation errors do not count as a
                // tilt. Only the normal in slot 0 is checked; with four points slot 0 is an
                // X-facing side.
                vektorAnPunkt_AbsolutPick3_inWPL.CX = Math.Round(vektorAnPunkt_AbsolutPick3_inWPL.CX, 6);
                vektorAnPunkt_AbsolutPick3_inWPL.CY = Math.Round(vektorAnPunkt_AbsolutPick3_inWPL.CY, 6);
                vektorAnPunkt_AbsolutPick3_inWPL.CZ = Math.Round(vektorAnPunkt_AbsolutPick3_inWPL.CZ, 6);
                // Throws only when both the X and the Y part are non-zero, meaning the face is
                // turned about Z.
                if (vektorAnPunkt_AbsolutPick3_inWPL.CX != 0 && vektorAnPunkt_AbsolutPick3_inWPL.CY != 0)
                {
                    throw new Exception("Die gewählten Flächen müssen parallel zu den XY-Achsen liegen.");
                }

                if (numberOfPoints == 2)
                {
                    //x oder y sind gleich:
                    if (vektorAnPunkt_AbsolutPick3_inWPL.CX != 0)
                    {
                        // Two points: the other slot, (index + 1) % 2, gets the first pick's
                        // coordinate along the face. Example: X-facing faces with the first pick
                        // at Y 0.03 put the other point at Y 0.03, straight across.
                        pickInWPL[(index_ersteTasterPosition + 1) % 2].Y = pickInWPL[index_ersteTasterPosition].Y;
                    }
                    else if (vektorAnPunkt_AbsolutPick3_inWPL.CY != 0)
                    {
                        pickInWPL[(index_ersteTasterPosition + 1) % 2].X = pickInWPL[index_ersteTasterPosition].X;
                    }

                }
                else if (numberOfPoints == 4)
                {
                    //x und y sind gleich:
                    double xWert = (pickInWPL[0].X + pickInWPL[2].X) / 2;
                    // Four points: xWert is the mean X of the two X-facing points and yWert the
                    // mean Y of the two Y-facing points. Example: X faces at 0 and 0.10 and Y
                    // faces at 0 and 0.06 give 0.05 and 0.03, so the points become (0, 0.03),
                    // (0.05, 0), (0.10, 0.03) and (0.05, 0.06).
                    double yWert = (pickInWPL[1].Y + pickInWPL[3].Y) / 2;
                    pickInWPL[0].Y = yWert;
                    pickInWPL[1].X = xWert;
                    pickInWPL[2].Y = yWert;
                    pickInWPL[3].X = xWert;
                }

                // Each point is rebuilt from its centred work-plane position, with the normal of
                // the face picked for its slot.
                pickAbsolut[0] = WorkplaneTransformations.transformPunktFromAktuellToAbs(pickInWPL[0]);
                messPunkte[0] = new MesspunktVisi(pickAbsolut[0], pick_VektorAbs[0], currentTaster, wplTaster, sonderTasterVersatz);
                messPunkte[0].SicherheitsEbene = this.CurrentSicherheitsAbstand;
                messPunkte[0].Werkstueck = myWerkstück;

                pickAbsolut[1] = WorkplaneTransformations.transformPunktFromAktuellToAbs(pickInWPL[1]);
                messPunkte[1] = new MesspunktVisi(pickAbsolut[1], pick_VektorAbs[1], currentTaster, wplTaster, sonderTasterVersatz);
                messPunkte[1].SicherheitsEbene = this.CurrentSicherheitsAbstand;
                messPunkte[1].Werkstueck = myWerkstück;

                // Slots 2 and 3 exist only for four points; with two points the array has length
                // 2.
                if (numberOfPoints == 4)
                {
                    pickAbsolut[2] = WorkplaneTransformations.transformPunktFromAktuellToAbs(pickInWPL[2]);
                    messPunkte[2] = new MesspunktVisi(pickAbsolut[2], pick_VektorAbs[2], currentTaster, wplTaster, sonderTasterVersatz);
                    messPunkte[2].SicherheitsEbene = this.CurrentSicherheitsAbstand;
                    messPunkte[2].Werkstueck = myWerkstück;

                    pickAbsolut[3] = WorkplaneTransformations.transformPunktFromAktuellToAbs(pickInWPL[3]);
                    messPunkte[3] = new MesspunktVisi(pickAbsolut[3], pick_VektorAbs[3], currentTaster, wplTaster, sonderTasterVersatz);
                    messPunkte[3].SicherheitsEbene = this.CurrentSicherheitsAbstand;
                    messPunkte[3].Werkstueck = myWerkstück;
                }

                // Probes are placed only now, in slot order, so a collision on a later point
                // leaves the earlier probes for the catch to remove.
                foreach (var mp in messPunkte)
                {
                    this.erzeugeTaster_MitKollisionsabfrage(mp);
                }

                return messPunkte;
            }
            catch (Exception)
            {
                foreach (var messpunkt in messPunkte.Where(mp => mp != null))
                {
                    try { messpunkt.deleteTaster(); } catch { }
                }
                throw;
            }
        }

        /// <summary>
        /// Bore. One pick on the cylinder gives the centre, the radius and, unless
        /// zHöheVorgegeben_Meter is set, the height. The AnzahlAntastungen points are laid out on
        /// the circle from StartWinkel in steps of WinkelSchritt, each with a direction pointing
        /// toward the centre. The out parameters return the centre in work-plane coordinates at the
        /// measuring height and the radius in metres. A non-null bereitsGewähltesWkst skips the
        /// body pick.
        /// </summary>
        public MesspunktVisi[] PickDatenBohrung_ErzeugeTaster(ToolManager.ITaster current, IHaveZirkularDaten zirkularDaten, out VISICAD.VISIPoint mittelPunktRelativ, out double Radius_InMeter, double? zHöheVorgegeben_Meter = null, Werkstück bereitsGewähltesWkst = null, bool anfahrenVonMittelpunkt = false, bool startWinkelVariabel = false)
        {
            //Idee:
            //Vom Zykluscreator gibt es die Zirkulardaten Vorlage.
            //Hier wird ein erster Punkt mit FaceAndPointPick auf die Zylinderfläche ausgewählt.
            //Aus diesem Zylinderpunkt wird die Höhe des Messpunktes ermittelt.
            //Daraufhin wird der Winkel 1 ermittelt (Mittelpunkt Zylinder ist innen 0° Punkt ist außen 180° (XACH+ => 0°))
            //Danach wird der Winkel 2 ermittelt (15°, 30°, 45° etc..)
            //Aus Anzahl und Winkel 1 und 2 kann dann der gesamte Kreis berechnet werden.

            Werkstück myWerkstück;
            if (bereitsGewähltesWkst != null)
            {
                myWerkstück = bereitsGewähltesWkst;
            }
            else
            {
                myWerkstück = GeoFactory.getWerkstückBoxFromActualWP(Picker.pickBodyAbsolut());
            }

            // Sized by AnzahlAntastungen; 0 gives an empty result, though the cylinder is still
            // picked and checked.
            MesspunktVisi[] messPunkte = new MesspunktVisi[zirkularDaten.AnzahlAntastungen];

            try
            {
                FaceAndPoint pickZylFlaeche;

                string messmsg = "Wähle Punkt auf zylindrischer Bohrungsfläche (bestimmt die Messhöhe)";
                if (zHöheVorgegeben_Meter != null)
                {
                    messmsg = "Wähle zylindrische Bohrungsfläche";
                }

                // With a given height only the face matters, so the combined pick is used even
                // when fast selection is off.
                if (SchnellSelektion_Aktiv || zHöheVorgegeben_Meter != null)
                {
                    pickZylFlaeche = Picker.pickFaceAndPointAbsolut(messmsg);
                }
                else
                {
                    var face = Picker.pickFaceAbsolut();
                    var point = Picker.pickPointAbsolut(messmsg);
                    pickZylFlaeche = new Picker.FaceAndPoint(face, point);
                }

                int VISI_Typ = 0;
                Radius_InMeter = 0.0d;
                double dArcAngle1 = 0.0d;
                double dStart_x1 = 0.0d;
                double dStart_y1 = 0.0d;

                VISICAD.VISIPoint Center = new VISICAD.VISIPoint();
                VISICAD.VISIVector AxisVector = new VISICAD.VISIVector();
                VISICAD.VISIVector StartVector = new VISICAD.VISIVector();

                // Reads the face data; only the type code, the radius and the centre are used
                // below.
                pickZylFlaeche.face.GetDataEx(out VISI_Typ, out Radius_InMeter, out dArcAngle1, out dStart_x1, out dStart_y1, out Center, out AxisVector, out StartVector);

                // Any type code other than 4002 is rejected with the message that the face is not
                // cylindrical, before any probe exists.
                if (VISI_Typ != 4002)
                {
                    throw new ArgumentException("Die gewählte Fläche ist nicht zylindrisch!");
                }

                var wpl_ZyklusTaster = new VISICAD.VISIWorkPlane();
                wpl_ZyklusTaster.GetDefault();

                VISICAD.VISIPoint pickInRelInAktuelleKoord = WorkplaneTransformations.transformPunktFromAbsToAktuell(pickZylFlaeche.point);

                double zHoeheMesspoint;
                if (zHöheVorgegeben_Meter == null)
                {
                    // Rounded to nine decimals, which is one nanometre in metres, so
                    // transformation noise does not reach the cycle.
                    zHoeheMesspoint = Math.Round(pickInRelInAktuelleKoord.Z, 9);
                }
                else
                {
                    zHoeheMesspoint = zHöheVorgegeben_Meter.Value;
                }

                VISICAD.VISIPoint Center_RelWp = WorkplaneTransformations.transformPunktFromAbsToAktuell(Center);
                // The cylinder centre is moved to the measuring height in the work plane. This
                // copy is what the caller receives as mittelPunktRelativ.
                Center_RelWp.Z = zHoeheMesspoint;
                mittelPunktRelativ = Center_RelWp.Clone();
                VISICAD.VISIPoint Mittelpunktkreis = WorkplaneTransformations.transformPunktFromAktuellToAbs(Center_RelWp);

                var MittelpunktLot = new VISICAD.VISIVector();

                if (startWinkelVariabel)
                {
                    // Start angle in whole degrees: the signed angle from -X to the face normal at
                    // the pick, measured about +Z of the work plane, so a work-plane normal of
                    // (-1, 0, 0) gives 0. It overwrites zirkularDaten.StartWinkel for this and
                    // later use.
                    VISICAD.VISIVector vekMittelpunktErstesMp = WorkplaneTransformations.transformVectorFromAbsToAktuell(GeoFactory.berechneVektorAbs(pickZylFlaeche));
                    var vekMittelpunktErstesMp_2 = new ZENLELIN.BaseGeo.Vektor(vekMittelpunktErstesMp.CX, vekMittelpunktErstesMp.CY, vekMittelpunktErstesMp.CZ);

                    double winkeZurX = Math.Round(ZENLELIN.BaseGeo.Vektor.getWinkelVectVectMitvorzeichen(new ZENLELIN.BaseGeo.Vektor(-1, 0, 0), vekMittelpunktErstesMp_2,
                          new ZENLELIN.BaseGeo.Vektor(0, 0, 1)), 0);
                    zirkularDaten.StartWinkel = winkeZurX;
                }

                // Degrees to radians, so a step of 90 becomes π/2.
                double winkelschrittBogenmaß = (zirkularDaten.WinkelSchritt * Math.PI) / 180.0d;
                double startWinkelBogenmaß = (zirkularDaten.StartWinkel * Math.PI) / 180.0d;

                // Direction from the circle point back to the centre: minus (cos, sin) of the
                // start angle. Rounding to nine decimals makes cos 90° exactly 0 instead of about
                // 6e-17.
                MittelpunktLot.Put(Math.Round(Math.Cos(startWinkelBogenmaß), 9) * -1.0d, Math.Round(Math.Sin(startWinkelBogenmaß), 9) * -1.0d, 0.0d);
                MittelpunktLot = WorkplaneTransformations.transformVectorFromAktuellToAbs(MittelpunktLot);

                for (int i = 0; i < zirkularDaten.AnzahlAntastungen; i++)
                {
                    VISICAD.VISIPoint punktMesspunkt = new VISICAD.VISIPoint();

                    // The point is the centre minus Lot times the radius, which is the centre plus
                    // (cos, sin)·R. Example: R 0.01 m, start 0°, step 90° and 4 probes give
                    // offsets (0.01, 0), (0, 0.01), (-0.01, 0) and (0, -0.01) from the centre in
                    // work-plane axes.
                    punktMesspunkt.X = Mittelpunktkreis.X + MittelpunktLot.CX * -1.0d * Radius_InMeter;
                    punktMesspunkt.Y = Mittelpunktkreis.Y + MittelpunktLot.CY * -1.0d * Radius_InMeter;
                    punktMesspunkt.Z = Mittelpunktkreis.Z + MittelpunktLot.CZ * -1.0d * Radius_InMeter;

                    double sonderTasterVersatz = this.CurrentAnfahrweg + current.Tasterradius_in_mm;
                    if (anfahrenVonMittelpunkt)
                    {
                        // When approaching from the centre, the offset passed on is the radius in
                        // millimetres, for example 10 for R 0.01 m, instead of the approach
                        // distance plus the probe radius.
                        sonderTasterVersatz = Radius_InMeter * 1000.0d;
                    }

                    MesspunktVisi mpVisi = new MesspunktVisi(punktMesspunkt, MittelpunktLot, current, wpl_ZyklusTaster, sonderTasterVersatz);
                    mpVisi.SicherheitsEbene = this.CurrentSicherheitsAbstand;

                    // Stored before the probe is created, so the catch also covers this point.
                    messPunkte[i] = mpVisi;
                    mpVisi.Werkstueck = myWerkstück;
                    this.erzeugeTaster_MitKollisionsabfrage(mpVisi);

                    // Fix für Dreipunktmessung von Zapfen
                    if (zirkularDaten is DatenImpl.DatenTchMillPlusG629 && zirkularDaten.AnzahlAntastungen == 4 && i == 1)
                    {
                        // For DatenTchMillPlusG629 with four probes, the step after the second
                        // point is D3 − D2 degrees instead of WinkelSchritt; every other step uses
                        // WinkelSchritt. Example: D2 30 and D3 150 make that one step 120°.
                        startWinkelBogenmaß += ((zirkularDaten as DatenImpl.DatenTchMillPlusG629).D3 - (zirkularDaten as DatenImpl.DatenTchMillPlusG629).D2) * Math.PI / 180.0d;
                    }
                    else
                    {
                        startWinkelBogenmaß += winkelschrittBogenmaß;
                    }
                    // The direction is recomputed from the accumulated angle instead of rotating
                    // the previous vector, so rounding does not build up over the steps.
                    MittelpunktLot.Put(Math.Round(Math.Cos(startWinkelBogenmaß), 9) * -1.0d, Math.Round(Math.Sin(startWinkelBogenmaß), 9) * -1.0d, 0.0d);
                    MittelpunktLot = WorkplaneTransformations.transformVectorFromAktuellToAbs(MittelpunktLot);
                }

                return messPunkte;
            }
            catch (Exception ex)
            {
                foreach (var messpunkt in messPunkte.Where(mp => mp != null))
                {
                    try { messpunkt.deleteTaster(); } catch { }
                }
                throw ex;
            }
        }

        /// <summary>
        /// Spigot counterpart of the bore method, with the same layout from StartWinkel and
        /// WinkelSchritt, but each direction points outward from the centre. The start angle is
        /// measured from +X, the height always comes from the pick without rounding, and the offset
        /// is always the approach distance plus the probe radius.
        /// </summary>
        public MesspunktVisi[] PickDatenZapfen_ErzeugeTaster(ToolManager.ITaster current, IHaveZirkularDaten zirkularDaten, out VISICAD.VISIPoint mittelPunktRelativ, out double Radius_InMeter, Werkstück bereitsGewähltesWkst = null, bool startWinkelVariabel = false)
        {
            Werkstück myWerkstück;
            if (bereitsGewähltesWkst != null)
            {
                myWerkstück = bereitsGewähltesWkst;
            }
            else
            {
                myWerkstück = GeoFactory.getWerkstückBoxFromActualWP(Picker.pickBodyAbsolut());
            }

            // One offset for all points, since this method has no option to approach from the
            // centre.
            double sonderTasterVersatz = this.CurrentAnfahrweg + current.Tasterradius_in_mm;
            MesspunktVisi[] messPunkte = new MesspunktVisi[zirkularDaten.AnzahlAntastungen];

            try
            {
                FaceAndPoint pickZylFlaeche;

                if (SchnellSelektion_Aktiv)
                {
                    pickZylFlaeche = Picker.pickFaceAndPointAbsolut("Wähle Punkt auf zylindrischer Zapfenfläche (bestimmt die Messhöhe)");
                }
                else
                {
                    var face = Picker.pickFaceAbsolut();
                    var point = Picker.pickPointAbsolut("Wähle Punkt auf zylindrischer Zapfenfläche (bestimmt die Messhöhe)");
                    pickZylFlaeche = new Picker.FaceAndPoint(face, point);
                }

                int VISI_Typ = 0;
                Radius_InMeter = 0.0d;
                double dArcAngle1 = 0.0d;
                double dStart_x1 = 0.0d;
                double dStart_y1 = 0.0d;

                VISICAD.VISIPoint Center = new VISICAD.VISIPoint();
                VISICAD.VISIVector AxisVector = new VISICAD.VISIVector();
                VISICAD.VISIVector StartVector = new VISICAD.VISIVector();

                pickZylFlaeche.face.GetDataEx(out VISI_Typ, out Radius_InMeter, out dArcAngle1, out dStart_x1, out dStart_y1, out Center, out AxisVector, out StartVector);

                if (VISI_Typ != 4002)
                {
                    throw new ArgumentException("Die gewählte Fläche ist nicht zylindrisch!");
                }

                var wpl_ZyklusTaster = new VISICAD.VISIWorkPlane();
                wpl_ZyklusTaster.GetDefault();

                // Only the work-plane Z of the pick is kept; it becomes the height of the centre
                // and of all points.
                double pickInRelInAktuelleKoord = WorkplaneTransformations.transformPunktFromAbsToAktuell(pickZylFlaeche.point).Z;
                VISICAD.VISIPoint Center_RelWp = WorkplaneTransformations.transformPunktFromAbsToAktuell(Center);
                Center_RelWp.Z = pickInRelInAktuelleKoord;

                mittelPunktRelativ = Center_RelWp.Clone();
                VISICAD.VISIPoint Mittelpunktkreis = WorkplaneTransformations.transformPunktFromAktuellToAbs(Center_RelWp);

                var MittelpunktLot = new VISICAD.VISIVector();

                if (startWinkelVariabel)
                {
                    VISICAD.VISIVector vekMittelpunktErstesMp = WorkplaneTransformations.transformVectorFromAbsToAktuell(GeoFactory.berechneVektorAbs(pickZylFlaeche));
                    var vekMittelpunktErstesMp_2 = new ZENLELIN.BaseGeo.Vektor(vekMittelpunktErstesMp.CX, vekMittelpunktErstesMp.CY, vekMittelpunktErstesMp.CZ);

                    // Signed whole-degree angle from +X to the normal at the pick about +Z, so a
                    // work-plane normal of (1, 0, 0) gives 0.
                    double winkeZurX = Math.Round(ZENLELIN.BaseGeo.Vektor.getWinkelVectVectMitvorzeichen(new ZENLELIN.BaseGeo.Vektor(1, 0, 0), vekMittelpunktErstesMp_2,
                          new ZENLELIN.BaseGeo.Vektor(0, 0, 1)), 0);
                    zirkularDaten.StartWinkel = winkeZurX;
                }

                double winkelschrittBogenmaß = (zirkularDaten.WinkelSchritt * Math.PI) / 180.0d;
                double startWinkelBogenmaß = (zirkularDaten.StartWinkel * Math.PI) / 180.0d;

                // Outward direction (cos, sin) without the sign flip used for bores; the point
                // lies at the centre plus this vector times the radius. Example: start 45° and R
                // 0.02 m give about (0.01414, 0.01414) from the centre in work-plane axes.
                MittelpunktLot.Put(Math.Round(Math.Cos(startWinkelBogenmaß), 9), Math.Round(Math.Sin(startWinkelBogenmaß), 9), 0.0d);
                MittelpunktLot = WorkplaneTransformations.transformVectorFromAktuellToAbs(MittelpunktLot);

                for (int i = 0; i < zirkularDaten.AnzahlAntastungen; i++)
                {
                    VISICAD.VISIPoint punktMesspunkt = new VISICAD.VISIPoint();

                    punktMesspunkt.X = Mittelpunktkreis.X + MittelpunktLot.CX * Radius_InMeter;
                    punktMesspunkt.Y = Mittelpunktkreis.Y + MittelpunktLot.CY * Radius_InMeter;
                    punktMesspunkt.Z = Mittelpunktkreis.Z + MittelpunktLot.CZ * Radius_InMeter;

                    MesspunktVisi mpVisi = new MesspunktVisi(punktMesspunkt, MittelpunktLot, current, wpl_ZyklusTaster, sonderTasterVersatz);
                    mpVisi.SicherheitsEbene = this.CurrentSicherheitsAbstand;
                    messPunkte[i] = mpVisi;
                    mpVisi.Werkstueck = myWerkstück;
                    this.erzeugeTaster_MitKollisionsabfrage(mpVisi);

                    startWinkelBogenmaß += winkelschrittBogenmaß;
                    MittelpunktLot.Put(Math.Round(Math.Cos(startWinkelBogenmaß), 9), Math.Round(Math.Sin(startWinkelBogenmaß), 9), 0.0d);
                    MittelpunktLot = WorkplaneTransformations.transformVectorFromAktuellToAbs(MittelpunktLot);
                }
                return messPunkte;
            }
            catch (Exception)
            {
                foreach (var messpunkt in messPunkte.Where(mp => mp != null))
                {
                    try { messpunkt.deleteTaster(); } catch { }
                }
                throw;
            }
        }

        /// <summary>
        /// Bore segment from two picks on the same cylinder. The first pick sets the start angle
        /// and, unless zHöheVorgegeben is set, the height, and the angle between the two face
        /// normals becomes the step. Points are laid out as in PickDatenBohrung_ErzeugeTaster, and
        /// StartWinkel and WinkelSchritt are written back into zirkularDaten after all probes are
        /// placed.
        /// </summary>
        public MesspunktVisi[] PickDatenBohrungSegment_2Punkte_ErzeugeTaster(ToolManager.ITaster current, IHaveZirkularDaten zirkularDaten, out VISICAD.VISIPoint mittelPunktRelativ, out double Radius_InMeter, double? zHöheVorgegeben = null, Werkstück bereitsGewähltesWkst = null)
        {
            //Idee:
            //Vom Zykluscreator gibt es die Zirkulardaten Vorlage.
            //Hier wird ein erster Punkt mit FaceAndPointPick auf die Zylinderfläche ausgewählt.
            //Aus diesem Zylinderpunkt wird die Höhe des Messpunktes ermittelt.
            //Daraufhin wird der Winkel 1 ermittelt (Mittelpunkt Zylinder ist innen 0° Punkt ist außen 180° (XACH+ => 0°))
            //Danach wird der Winkel 2 ermittelt (15°, 30°, 45° etc..)
            //Aus Anzahl und Winkel 1 und 2 kann dann der gesamte Kreis berechnet werden.

            Werkstück myWerkstück;
            if (bereitsGewähltesWkst != null)
            {
                myWerkstück = bereitsGewähltesWkst;
            }
            else
            {
                myWerkstück = GeoFactory.getWerkstückBoxFromActualWP(Picker.pickBodyAbsolut());
            }

            MesspunktVisi[] messPunkte = new MesspunktVisi[zirkularDaten.AnzahlAntastungen];

            try
            {
                FaceAndPoint pickZylFlaeche;

                string messmsg = "Wähle ersten Punkt auf zylindrischer Bohrungsfläche (bestimmt die Messhöhe und den Startwinkel)";
                if (zHöheVorgegeben != null)
                {
                    messmsg = "Wähle ersten Punkt auf zylindrische Bohrungsfläche (bestimmt den Startwinkel)";
                }

                // Unlike the bore method, a given height does not force the combined pick here.
                if (SchnellSelektion_Aktiv)
                {
                    pickZylFlaeche = Picker.pickFaceAndPointAbsolut(messmsg);
                }
                else
                {
                    var face = Picker.pickFaceAbsolut();
                    var point = Picker.pickPointAbsolut(messmsg);
                    pickZylFlaeche = new Picker.FaceAndPoint(face, point);
                }

                int VISI_Typ = 0;
                Radius_InMeter = 0.0d;
                double dArcAngle1 = 0.0d;
                double dStart_x1 = 0.0d;
                double dStart_y1 = 0.0d;

                VISICAD.VISIPoint Center = new VISICAD.VISIPoint();
                VISICAD.VISIVector AxisVector = new VISICAD.VISIVector();
                VISICAD.VISIVector StartVector = new VISICAD.VISIVector();

                pickZylFlaeche.face.GetDataEx(out VISI_Typ, out Radius_InMeter, out dArcAngle1, out dStart_x1, out dStart_y1, out Center, out AxisVector, out StartVector);

                if (VISI_Typ != 4002)
                {
                    throw new ArgumentException("Die gewählte Fläche ist nicht zylindrisch!");
                }

                var wpl_ZyklusTaster = new VISICAD.VISIWorkPlane();
                wpl_ZyklusTaster.GetDefault();

                VISICAD.VISIPoint pickInRelInAktuelleKoord = WorkplaneTransformations.transformPunktFromAbsToAktuell(pickZylFlaeche.point);

                double zHoeheMesspoint;
                if (zHöheVorgegeben == null)
                {
                    // Rounded to nine decimals as in the bore method; a given height is used
                    // unrounded.
                    zHoeheMesspoint = Math.Round(pickInRelInAktuelleKoord.Z, 9);
                }
                else
                {
                    zHoeheMesspoint = zHöheVorgegeben.Value;
                }

                VISICAD.VISIPoint Center_RelWp = WorkplaneTransformations.transformPunktFromAbsToAktuell(Center);
                Center_RelWp.Z = zHoeheMesspoint;
                mittelPunktRelativ = Center_RelWp.Clone();

                VISICAD.VISIPoint Mittelpunktkreis = WorkplaneTransformations.transformPunktFromAktuellToAbs(Center_RelWp);

                messmsg = "Wähle zweiten Punkt auf gleicher zylindrischer Bohrungsfläche (bestimmt den Abstand = Fortschaltwinkel)";

                FaceAndPoint pickZylFlaeche2;
                if (SchnellSelektion_Aktiv)
                {
                    pickZylFlaeche2 = Picker.pickFaceAndPointAbsolut(messmsg);
                }
                else
                {
                    var face = Picker.pickFaceAbsolut();
                    var point = Picker.pickPointAbsolut(messmsg);
                    pickZylFlaeche2 = new Picker.FaceAndPoint(face, point);
                }

                VISICAD.VISIPoint Center_2 = new VISICAD.VISIPoint();

                // Reads the second face; Radius_InMeter now holds that face's radius.
                pickZylFlaeche2.face.GetDataEx(out VISI_Typ, out Radius_InMeter, out dArcAngle1, out dStart_x1, out dStart_y1, out Center_2, out AxisVector, out StartVector);

                if (VISI_Typ != 4002)
                {
                    throw new ArgumentException("Die gewählte Fläche ist nicht zylindrisch!");
                }

                var pickInRelInAktuelleKoord_2 = WorkplaneTransformations.transformPunktFromAbsToAktuell(pickZylFlaeche2.point);

                VISICAD.VISIPoint Center_RelWp2 = WorkplaneTransformations.transformPunktFromAbsToAktuell(Center_2);
                // Z is overwritten, so only X and Y of the two centres are compared below.
                Center_RelWp2.Z = zHoeheMesspoint;

                // Both centres must match in work-plane X and Y after rounding to eight decimals,
                // which is 10 nm in metres.
                if (Math.Round(Center_RelWp.X, 8) != Math.Round(Center_RelWp2.X, 8) || Math.Round(Center_RelWp.Y, 8) != Math.Round(Center_RelWp2.Y, 8))
                {
                    throw new Exception("Der zweite Punkt muss auf der gleichen Zylinderfläche gewählt werden!");
                }

                var MittelpunktLot1 = GeoFactory.berechneVektorAbs(pickZylFlaeche);
                var MittelpunktLot2 = GeoFactory.berechneVektorAbs(pickZylFlaeche2);
                var MittelpunktLot1_Wpl = WorkplaneTransformations.transformVectorFromAbsToAktuell(MittelpunktLot1);
                var MittelpunktLot2_Wpl = WorkplaneTransformations.transformVectorFromAbsToAktuell(MittelpunktLot2);

                var vekMittelpunktErstesMp_2 = new ZENLELIN.BaseGeo.Vektor(MittelpunktLot1_Wpl.CX, MittelpunktLot1_Wpl.CY, MittelpunktLot1_Wpl.CZ);
                var vekMittelpunktZweitesMp_2 = new ZENLELIN.BaseGeo.Vektor(MittelpunktLot2_Wpl.CX, MittelpunktLot2_Wpl.CY, MittelpunktLot2_Wpl.CZ);

                // Whole-degree start angle from -X to the first normal and signed whole-degree
                // angle from the first to the second normal, both about +Z. Example: a first
                // normal of (-1, 0, 0) gives a start of 0, and a second pick 30° further round
                // gives a step of magnitude 30, whose sign depends on the direction.
                double winkeZurX = Math.Round(ZENLELIN.BaseGeo.Vektor.getWinkelVectVectMitvorzeichen(new ZENLELIN.BaseGeo.Vektor(-1, 0, 0), vekMittelpunktErstesMp_2, new ZENLELIN.BaseGeo.Vektor(0, 0, 1)), 0);
                double winkelBetweenMPs = Math.Round(ZENLELIN.BaseGeo.Vektor.getWinkelVectVectMitvorzeichen(vekMittelpunktErstesMp_2, vekMittelpunktZweitesMp_2, new ZENLELIN.BaseGeo.Vektor(0, 0, 1)), 0);

                var MittelpunktLot = new VISICAD.VISIVector();

                double winkel_Bogenmaß = (winkelBetweenMPs * Math.PI) / 180;
                double start_Bogenmaß = (winkeZurX * Math.PI) / 180;

                // Unlike the full bore method, cos and sin are not rounded here.
                MittelpunktLot.Put(Math.Cos(start_Bogenmaß) * -1.0d, Math.Sin(start_Bogenmaß) * -1.0d, 0.0d);
                MittelpunktLot = WorkplaneTransformations.transformVectorFromAktuellToAbs(MittelpunktLot);

                for (int i = 0; i < zirkularDaten.AnzahlAntastungen; i++)
                {
                    VISICAD.VISIPoint punktMesspunkt = new VISICAD.VISIPoint();

                    punktMesspunkt.X = Mittelpunktkreis.X + MittelpunktLot.CX * -1.0d * Radius_InMeter;
                    punktMesspunkt.Y = Mittelpunktkreis.Y + MittelpunktLot.CY * -1.0d * Radius_InMeter;
                    punktMesspunkt.Z = Mittelpunktkreis.Z + MittelpunktLot.CZ * -1.0d * Radius_InMeter;

                    // Same offset for every point: the approach distance plus the probe radius.
                    double sonderTasterVersatz = this.CurrentAnfahrweg + current.Tasterradius_in_mm;
                    MesspunktVisi mpVisi = new MesspunktVisi(punktMesspunkt, MittelpunktLot, current, wpl_ZyklusTaster, sonderTasterVersatz);
                    mpVisi.SicherheitsEbene = this.CurrentSicherheitsAbstand;
                    messPunkte[i] = mpVisi;
                    mpVisi.Werkstueck = myWerkstück;
                    this.erzeugeTaster_MitKollisionsabfrage(mpVisi);

                    start_Bogenmaß += winkel_Bogenmaß;
                    MittelpunktLot.Put(Math.Cos(start_Bogenmaß) * -1.0d, Math.Sin(start_Bogenmaß) * -1.0d, 0.0d);
                    MittelpunktLot = WorkplaneTransformations.transformVectorFromAktuellToAbs(MittelpunktLot);
                }

                // Datenrückgabe an die Ciclusgenerierung:

                zirkularDaten.WinkelSchritt = winkelBetweenMPs;
                // Written back only after every probe has been placed, so a failure leaves
                // zirkularDaten unchanged.
                zirkularDaten.StartWinkel = winkeZurX;

                return messPunkte;
            }
            catch (Exception ex)
            {
                foreach (var messpunkt in messPunkte.Where(mp => mp != null))
                {
                    try { messpunkt.deleteTaster(); } catch { }
                }
                throw ex;
            }
        }

        /// <summary>
        /// Spigot segment counterpart: two picks on the same cylinder, outward directions, the
        /// start angle measured from +X, and a limit on the step. The height always comes from the
        /// first pick, rounded to nine decimals.
        /// </summary>
        public MesspunktVisi[] PickDatenZapfenSegment_2Punkte_ErzeugeTaster(ToolManager.ITaster current, IHaveZirkularDaten zirkularDaten, out VISICAD.VISIPoint mittelPunktRelativ, out double Radius_InMeter, Werkstück bereitsGewähltesWkst = null)
        {
            Werkstück myWerkstück;
            if (bereitsGewähltesWkst != null)
            {
                myWerkstück = bereitsGewähltesWkst;
            }
            else
            {
                myWerkstück = GeoFactory.getWerkstückBoxFromActualWP(Picker.pickBodyAbsolut());
            }
            MesspunktVisi[] messPunkte = new MesspunktVisi[zirkularDaten.AnzahlAntastungen];

            try
            {
                FaceAndPoint pickZylFlaeche;

                string messmsg = "Wähle ersten Punkt auf zylindrischer Bohrungsfläche (bestimmt die Messhöhe und den Startwinkel)";

                if (SchnellSelektion_Aktiv)
                {
                    pickZylFlaeche = Picker.pickFaceAndPointAbsolut(messmsg);
                }
                else
                {
                    var face = Picker.pickFaceAbsolut();
                    var point = Picker.pickPointAbsolut(messmsg);
                    pickZylFlaeche = new Picker.FaceAndPoint(face, point);
                }

                int VISI_Typ = 0;
                Radius_InMeter = 0.0d;
                double dArcAngle1 = 0.0d;
                double dStart_x1 = 0.0d;
                double dStart_y1 = 0.0d;

                VISICAD.VISIPoint Center = new VISICAD.VISIPoint();
                VISICAD.VISIVector AxisVector = new VISICAD.VISIVector();
                VISICAD.VISIVector StartVector = new VISICAD.VISIVector();

                pickZylFlaeche.face.GetDataEx(out VISI_Typ, out Radius_InMeter, out dArcAngle1, out dStart_x1, out dStart_y1, out Center, out AxisVector, out StartVector);

                if (VISI_Typ != 4002)
                {
                    throw new ArgumentException("Die gewählte Fläche ist nicht zylindrisch!");
                }

                var wpl_ZyklusTaster = new VISICAD.VISIWorkPlane();
                wpl_ZyklusTaster.GetDefault();

                double pickInRelInAktuelleKoord = Math.Round(WorkplaneTransformations.transformPunktFromAbsToAktuell(pickZylFlaeche.point).Z, 9);
                VISICAD.VISIPoint Center_RelWp = WorkplaneTransformations.transformPunktFromAbsToAktuell(Center);
                Center_RelWp.Z = pickInRelInAktuelleKoord;

                mittelPunktRelativ = Center_RelWp.Clone();
                VISICAD.VISIPoint Mittelpunktkreis = WorkplaneTransformations.transformPunktFromAktuellToAbs(Center_RelWp);

                //................. 2. Punkt wählen ......................

                messmsg = "Wähle zweiten Punkt auf gleicher zylindrischer Bohrungsfläche (bestimmt den Abstand = Fortschaltwinkel)";

                FaceAndPoint pickZylFlaeche2;
                if (SchnellSelektion_Aktiv)
                {
                    pickZylFlaeche2 = Picker.pickFaceAndPointAbsolut(messmsg);
                }
                else
                {
                    var face = Picker.pickFaceAbsolut();
                    var point = Picker.pickPointAbsolut(messmsg);
                    pickZylFlaeche2 = new Picker.FaceAndPoint(face, point);
                }

                VISICAD.VISIPoint Center_2 = new VISICAD.VISIPoint();

                pickZylFlaeche2.face.GetDataEx(out VISI_Typ, out Radius_InMeter, out dArcAngle1, out dStart_x1, out dStart_y1, out Center_2, out AxisVector, out StartVector);

                if (VISI_Typ != 4002)
                {
                    throw new ArgumentException("Die gewählte Fläche ist nicht zylindrisch!");
                }


                var pickInRelInAktuelleKoord_2 = WorkplaneTransformations.transformPunktFromAbsToAktuell(pickZylFlaeche2.point);

                VISICAD.VISIPoint Center_RelWp2 = WorkplaneTransformations.transformPunktFromAbsToAktuell(Center_2);
                Center_RelWp2.Z = pickInRelInAktuelleKoord;

                // Same-cylinder check as in the bore segment: centres equal in work-plane X and Y
                // to eight decimals.
                if (Math.Round(Center_RelWp.X, 8) != Math.Round(Center_RelWp2.X, 8) || Math.Round(Center_RelWp.Y, 8) != Math.Round(Center_RelWp2.Y, 8))
                {
                    throw new Exception("Der zweite Punkt muss auf der gleichen Zylinderfläche gewählt werden!");
                }

                var MittelpunktLot1 = GeoFactory.berechneVektorAbs(pickZylFlaeche);
                var MittelpunktLot2 = GeoFactory.berechneVektorAbs(pickZylFlaeche2);
                var MittelpunktLot1_Wpl = WorkplaneTransformations.transformVectorFromAbsToAktuell(MittelpunktLot1);
                var MittelpunktLot2_Wpl = WorkplaneTransformations.transformVectorFromAbsToAktuell(MittelpunktLot2);

                var vekMittelpunktErstesMp_2 = new ZENLELIN.BaseGeo.Vektor(MittelpunktLot1_Wpl.CX, MittelpunktLot1_Wpl.CY, MittelpunktLot1_Wpl.CZ);
                var vekMittelpunktZweitesMp_2 = new ZENLELIN.BaseGeo.Vektor(MittelpunktLot2_Wpl.CX, MittelpunktLot2_Wpl.CY, MittelpunktLot2_Wpl.CZ);

                // Reference +X instead of -X because the directions point outward, so a first
                // work-plane normal of (1, 0, 0) gives a start of 0.
                double winkeZurX = Math.Round(ZENLELIN.BaseGeo.Vektor.getWinkelVectVectMitvorzeichen(new ZENLELIN.BaseGeo.Vektor(1, 0, 0), vekMittelpunktErstesMp_2, new ZENLELIN.BaseGeo.Vektor(0, 0, 1)), 0);
                double winkelBetweenMPs = Math.Round(ZENLELIN.BaseGeo.Vektor.getWinkelVectVectMitvorzeichen(vekMittelpunktErstesMp_2, vekMittelpunktZweitesMp_2, new ZENLELIN.BaseGeo.Vektor(0, 0, 1)), 0);

                // Integer division gives 360 / 4 = 90 and 360 / 3 = 120, so a step of 95 with four
                // probes throws; with seven probes the limit is 51. An AnzahlAntastungen of 0
                // makes the division throw DivideByZeroException, which the catch rethrows.
                if (Math.Abs(winkelBetweenMPs) > 360 / zirkularDaten.AnzahlAntastungen)
                {
                    throw new Exception("Winkelschritt zu groß! Bei Kreissegment-Messungen mit vier Punkten muss der Winkelschritt unter 90° liegen, bei drei Punkten unter 120°");
                }

                var MittelpunktLot = new VISICAD.VISIVector();

                double winkel_Bogenmaß = (winkelBetweenMPs * Math.PI) / 180;
                double start_Bogenmaß = (winkeZurX * Math.PI) / 180;

                // Outward unit vector at the start angle, unrounded as in the bore segment.
                MittelpunktLot.Put(Math.Cos(start_Bogenmaß), Math.Sin(start_Bogenmaß), 0.0d);
                MittelpunktLot = WorkplaneTransformations.transformVectorFromAktuellToAbs(MittelpunktLot);

                double sonderTasterVersatz = this.CurrentAnfahrweg + current.Tasterradius_in_mm;

                for (int i = 0; i < zirkularDaten.AnzahlAntastungen; i++)
                {
                    VISICAD.VISIPoint punktMesspunkt = new VISICAD.VISIPoint();

                    punktMesspunkt.X = Mittelpunktkreis.X + MittelpunktLot.CX * Radius_InMeter;
                    punktMesspunkt.Y = Mittelpunktkreis.Y + MittelpunktLot.CY * Radius_InMeter;
                    punktMesspunkt.Z = Mittelpunktkreis.Z + MittelpunktLot.CZ * Radius_InMeter;

                    MesspunktVisi mpVisi = new MesspunktVisi(punktMesspunkt, MittelpunktLot, current, wpl_ZyklusTaster, sonderTasterVersatz);
                    mpVisi.SicherheitsEbene = this.CurrentSicherheitsAbstand;
                    messPunkte[i] = mpVisi;
                    mpVisi.Werkstueck = myWerkstück;
                    this.erzeugeTaster_MitKollisionsabfrage(mpVisi);

                    start_Bogenmaß += winkel_Bogenmaß;
                    MittelpunktLot.Put(Math.Cos(start_Bogenmaß), Math.Sin(start_Bogenmaß), 0.0d);
                    MittelpunktLot = WorkplaneTransformations.transformVectorFromAktuellToAbs(MittelpunktLot);
                }

                // Datenrückgabe an die Ciclusgenerierung:

                zirkularDaten.WinkelSchritt = winkelBetweenMPs;
                // As in the bore segment, the values reach zirkularDaten only after all probes are
                // placed.
                zirkularDaten.StartWinkel = winkeZurX;

                return messPunkte;
            }
            catch (Exception)
            {
                foreach (var messpunkt in messPunkte.Where(mp => mp != null))
                {
                    try { messpunkt.deleteTaster(); } catch { }
                }
                throw;
            }
        }

        /// <summary>
        /// Replaces a point's normal with the nearest work-plane axis: ±X or ±Y when either
        /// horizontal part exceeds the Z part, otherwise +Z. The given point's probe position is
        /// shifted by the probe radius against that axis, and a new MesspunktVisi with the axis as
        /// normal and the usual offset is returned.
        /// </summary>
        private MesspunktVisi korrigiere_MPInAchsrichtung(ToolManager.ITaster currentTaster, Werkstück myWerkstück, VISICAD.VISIWorkPlane WPLTaster, MesspunktVisi mpVisi)
        {
            double normX = 0.0d;
            double normY = 0.0d;
            double normZ = 0.0d;

            // The Z part is compared without Math.Abs. Example: a relative normal (0.8, 0.6, 0)
            // gives +X because 0.8 > 0.6, and (0, 0, 1) fails both tests and gives +Z. Equal X and
            // Y magnitudes fall to the Y branch.
            if (Math.Abs(mpVisi.X_NormVector_Rel) > mpVisi.Z_NormVector_Rel || Math.Abs(mpVisi.Y_NormVector_Rel) > mpVisi.Z_NormVector_Rel)
            {
                if (Math.Abs(mpVisi.X_NormVector_Rel) > Math.Abs(mpVisi.Y_NormVector_Rel))
                {
                    if (mpVisi.X_NormVector_Rel < 0) { normX = -1.0d; }
                    else { normX = 1.0d; }
                }
                else
                {
                    if (mpVisi.Y_NormVector_Rel < 0) { normY = -1.0d; }
                    else { normY = 1.0d; }
                }
            }
            else
            {
                normZ = 1.0d;
            }

            VISICAD.VISIVector normVec = new VISICAD.VISIVector();
            normVec.Put(normX, normY, normZ);
            // The axis is built in work-plane terms and converted, so the shift and the new normal
            // are in absolute coordinates.
            VISICAD.VISIVector normVecAbs = WorkplaneTransformations.transformVectorFromAktuellToAbs(normVec);

            // Shift in absolute metres by the radius times the axis vector; for example, a 0.002 m
            // radius on +X moves the point by -0.002 in X.
            VISICAD.VISIPoint pkt = mpVisi.Tasterpunkt;
            pkt.X -= currentTaster.Tasterradius_in_Meter * normVecAbs.CX;
            pkt.Y -= currentTaster.Tasterradius_in_Meter * normVecAbs.CY;
            pkt.Z -= currentTaster.Tasterradius_in_Meter * normVecAbs.CZ;

            // The new point gets safety plane and workpiece here, so callers can pass it straight
            // to probe creation.
            MesspunktVisi mpVisi2 = new MesspunktVisi(pkt, normVecAbs, currentTaster, WPLTaster, CurrentAnfahrweg + currentTaster.Tasterradius_in_mm);
            mpVisi2.SicherheitsEbene = this.CurrentSicherheitsAbstand;
            mpVisi2.Werkstueck = myWerkstück;
            return mpVisi2;
        }

        /// <summary>
        /// Derives the second point of a symmetric corner on the second face, at the same distance
        /// from the corner as the first point and at the first point's height. The corner lies
        /// where the second face meets the first point's face; the second pick supplies only the
        /// coordinate normal to its face. If pick has no face, as with the default argument, the
        /// user is asked for the face. The result has the second face's normal and safety plane but
        /// no Werkstueck, which callers assign.
        /// </summary>
        private MesspunktVisi getMP_SymmÜberEck(ToolManager.ITaster currentTaster, bool innen, VISICAD.VISIWorkPlane WPLTaster, MesspunktVisi ersterMPVisi, Picker.FaceAndPoint pick = default)
        {
            if (pick.face == null) { pick = Picker.pickFaceAndPointAbsolut("Wähle die zweite Seitenfläche rechtwinklig zur vorherigen für Eckmessung"); }

            VISICAD.VISIPoint pick2InWPL = WorkplaneTransformations.transformPunktFromAbsToAktuell(pick.point);
            VISICAD.VISIVector vektorAnPunkt_Absolut = GeoFactory.berechneVektorAbs(pick);
            var dreipunkt_vektorAnPunkt_AbsolutInWPL = WorkplaneTransformations.transformVectorFromAbsToAktuell(vektorAnPunkt_Absolut);
            double X_2ten_MesspunktInMillimeter = 0.0d;
            double Y_2ten_MesspunktInMillimeter = 0.0d;
            // Height in millimetres copied from the first point, so both probes touch at the same
            // level.
            double Z_2ten_MesspunktInMillimeter = ersterMPVisi.Z_FlächenPunktRelInMillimeter;

            int Laufkx = 1;
            if (innen) Laufkx = -1;

            // Laufkx flips the rule for inner corners. Example, outer corner: a first point at
            // (30, 50) mm with normal +Y and a second face at X 80 give (80, 50 - |30 - 80|) =
            // (80, 0), so both points are 50 mm from the corner (80, 50).
            if (ersterMPVisi.Y_NormVector_Rel == Laufkx)
            {
                X_2ten_MesspunktInMillimeter = pick2InWPL.X * 1000.0d;
                Y_2ten_MesspunktInMillimeter = ersterMPVisi.Y_FlächenPunktRelInMillimeter - Math.Abs(ersterMPVisi.X_FlächenPunktRelInMillimeter - pick2InWPL.X * 1000.0d);
            }
            else if (ersterMPVisi.Y_NormVector_Rel == Laufkx * -1)
            {
                X_2ten_MesspunktInMillimeter = pick2InWPL.X * 1000.0d;
                Y_2ten_MesspunktInMillimeter = ersterMPVisi.Y_FlächenPunktRelInMillimeter + Math.Abs(ersterMPVisi.X_FlächenPunktRelInMillimeter - pick2InWPL.X * 1000.0d);
            }
            else if (ersterMPVisi.X_NormVector_Rel == Laufkx)
            {
                // Same rule with the axes swapped when the first face faces along X: the distance
                // along Y from the pick is applied along X.
                X_2ten_MesspunktInMillimeter = ersterMPVisi.X_FlächenPunktRelInMillimeter - Math.Abs(ersterMPVisi.Y_FlächenPunktRelInMillimeter - pick2InWPL.Y * 1000.0d);
                Y_2ten_MesspunktInMillimeter = pick2InWPL.Y * 1000.0d;
            }
            else if (ersterMPVisi.X_NormVector_Rel == Laufkx * -1)
            {
                X_2ten_MesspunktInMillimeter = ersterMPVisi.X_FlächenPunktRelInMillimeter + Math.Abs(ersterMPVisi.Y_FlächenPunktRelInMillimeter - pick2InWPL.Y * 1000.0d);
                Y_2ten_MesspunktInMillimeter = pick2InWPL.Y * 1000.0d;
            }

            // If the first normal is not exactly ±1 in X or Y, no branch matches and X and Y stay
            // 0; the callers check the first point's axis-parallelism before calling.
            VISICAD.VISIPoint ZweiterMPInWPl = new VISICAD.VISIPoint();
            ZweiterMPInWPl.Put(X_2ten_MesspunktInMillimeter / 1000.0d, Y_2ten_MesspunktInMillimeter / 1000.0d, Z_2ten_MesspunktInMillimeter / 1000.0d);
            VISICAD.VISIPoint ZweiterMPInWPl_abs = WorkplaneTransformations.transformPunktFromAktuellToAbs(ZweiterMPInWPl);

            double sonderTasterVersatz = this.CurrentAnfahrweg + currentTaster.Tasterradius_in_mm;

            // Uses the second face's normal in absolute coordinates and the standard offset.
            MesspunktVisi zweiterMPVisi = new MesspunktVisi(ZweiterMPInWPl_abs, vektorAnPunkt_Absolut, currentTaster, WPLTaster, sonderTasterVersatz);
            zweiterMPVisi.SicherheitsEbene = this.CurrentSicherheitsAbstand;
            return zweiterMPVisi;
        }

        /// <summary>
        /// Maps a face normal to its slot in a four-sided array and rejects a slot that is already
        /// filled. The larger of |X| and |Y| in work-plane axes decides the side, with ties going
        /// to X. A work-plane Z part of 0.1 or more throws. Example: (-0.7, 0.7, 0) is a tie, so it
        /// takes the X branch and goes to slot 0 when positivAnfahrenZuerst is true.
        /// </summary>
        private int sortiereUndPrüfeNormVektor_4Seiten(VISICAD.VISIVector vectorAnPunkt_Absolut, MesspunktVisi[] messpunkte, bool positivAnfahrenZuerst)
        {
            var normVecInPlane = WorkplaneTransformations.transformVectorFromAbsToAktuell(vectorAnPunkt_Absolut);
            if (normVecInPlane.CZ >= 0.1)
            {
                throw new Exception(
                  "Ungültige Anwahl: Es wurde entweder eine Fläche parallel zur XY-Ebene gewählt oder " +
                  "die Fläche ist nicht Senkrecht.\n" +
                  "Es muss relativ zur Arbeitsebene eine senkrechte Seitenfläche gewählt werden.");
            }

            int index;

            // X-facing sides use slots 0 and 2 and Y-facing sides slots 1 and 3;
            // PickPunkteGeprüft_RechteckNut_MittigGegenüber relies on this when it averages.
            if (Math.Abs(normVecInPlane.CX) >= Math.Abs(normVecInPlane.CY))
            {
                if (normVecInPlane.CX < 0)
                {
                    index = positivAnfahrenZuerst ? 0 : 2;
                    if (messpunkte[index] != null) { throw new Exception("Ungültige Anwahl: Es wurden 2 Punkte an der gleichen Seitenfläche erkannt. Diese Anwahl ist ungültig."); }
                    return index;
                }
                else
                {
                    index = positivAnfahrenZuerst ? 2 : 0;
                    if (messpunkte[index] != null) { throw new Exception("Ungültige Anwahl: Es wurden 2 Punkte an der gleichen Seitenfläche erkannt. Diese Anwahl ist ungültig."); }
                    return index;
                }
            }
            else
            {
                if (normVecInPlane.CY < 0)
                {
                    index = positivAnfahrenZuerst ? 1 : 3;
                    if (messpunkte[index] != null) { throw new Exception("Ungültige Anwahl: Es wurden 2 Punkte an der gleichen Seitenfläche erkannt. Diese Anwahl ist ungültig."); }
                    return index;
                }
                else
                {
                    index = positivAnfahrenZuerst ? 3 : 1;
                    if (messpunkte[index] != null) { throw new Exception("Ungültige Anwahl: Es wurden 2 Punkte an der gleichen Seitenfläche erkannt. Diese Anwahl ist ungültig."); }
                    return index;
                }
            }

        }

        /// <summary>
        /// Same mapping as the MesspunktVisi overload, but checks occupancy in a point array, for
        /// use while points are collected before any MesspunktVisi exists.
        /// </summary>
        private int sortiereUndPrüfeNormVektor_4Seiten(VISICAD.VISIVector vectorAnPunkt_Absolut, VISICAD.VISIPoint[] messpunkte, bool positivAnfahrenZuerst)
        {
            var normVecInPlane = WorkplaneTransformations.transformVectorFromAbsToAktuell(vectorAnPunkt_Absolut);
            if (normVecInPlane.CZ >= 0.1)
            {
                throw new Exception(
                  "Ungültige Anwahl: Es wurde entweder eine Fläche parallel zur XY-Ebene gewählt oder " +
                  "die Fläche ist nicht Senkrecht.\n" +
                  "Es muss relativ zur Arbeitsebene eine senkrechte Seitenfläche gewählt werden.");
            }

            int index;

            if (Math.Abs(normVecInPlane.CX) >= Math.Abs(normVecInPlane.CY))
            {
                if (normVecInPlane.CX < 0)
                {
                    index = positivAnfahrenZuerst ? 0 : 2;
                    if (messpunkte[index] != null) { throw new Exception("Ungültige Anwahl: Es wurden 2 Punkte an der gleichen Seitenfläche erkannt. Diese Anwahl ist ungültig."); }
                    return index;
                }
                else
                {
                    index = positivAnfahrenZuerst ? 2 : 0;
                    if (messpunkte[index] != null) { throw new Exception("Ungültige Anwahl: Es wurden 2 Punkte an der gleichen Seitenfläche erkannt. Diese Anwahl ist ungültig."); }
                    return index;
                }
            }
            else
            {
                if (normVecInPlane.CY < 0)
                {
                    index = positivAnfahrenZuerst ? 1 : 3;
                    if (messpunkte[index] != null) { throw new Exception("Ungültige Anwahl: Es wurden 2 Punkte an der gleichen Seitenfläche erkannt. Diese Anwahl ist ungültig."); }
                    return index;
                }
                else
                {
                    index = positivAnfahrenZuerst ? 3 : 1;
                    if (messpunkte[index] != null) { throw new Exception("Ungültige Anwahl: Es wurden 2 Punkte an der gleichen Seitenfläche erkannt. Diese Anwahl ist ungültig."); }
                    return index;
                }
            }

        }

        /// <summary>
        /// Two-slot variant. A negative dominant part goes to slot 0 when positivAnfahrenZuerst is
        /// true and a positive one to slot 1, whether the side faces along X or Y. Example with
        /// true: a first normal (-1, 0) takes slot 0, a second (1, 0) takes slot 1, and another
        /// (-1, 0) throws.
        /// </summary>
        private int sortiereUndPrüfeNormVektor_2Seiten(VISICAD.VISIVector vectorAnPunkt_Absolut, MesspunktVisi[] messpunkte, bool positivAnfahrenZuerst)
        {
            var normVecInPlane = WorkplaneTransformations.transformVectorFromAbsToAktuell(vectorAnPunkt_Absolut);
            if (normVecInPlane.CZ >= 0.1)
            {
                throw new Exception("Ungültige Anwahl: Es wurde entweder eine Fläche parallel zur XY-Ebene gewählt oder " +
            "die Fläche ist nicht Senkrecht.\n" +
            "Es muss relativ zur Arbeitsebene eine senkrechte Seitenfläche gewählt werden.");
            }

            int index;

            if (Math.Abs(normVecInPlane.CX) >= Math.Abs(normVecInPlane.CY))
            //understandable because normal vectors can only be parallel, 
            //and the two normal vectors are already on different axis
            {
                if (normVecInPlane.CX < 0)
                {
                    index = positivAnfahrenZuerst ? 0 : 1;
                    if (messpunkte[index] != null) { throw new Exception("Ungültige Anwahl: Es wurden 2 Punkte an der gleichen oder an einer nicht-gegenüberliegenden Seitenfläche erkannt. Diese Anwahl ist ungültig."); }
                    return index;
                }
                else
                {
                    index = positivAnfahrenZuerst ? 1 : 0;
                    if (messpunkte[index] != null) { throw new Exception("Ungültige Anwahl: Es wurden 2 Punkte an der gleichen oder an einer nicht-gegenüberliegenden Seitenfläche erkannt. Diese Anwahl ist ungültig."); }
                    return index;
                }
            }
            else
            {
                if (normVecInPlane.CY < 0)
                {
                    index = positivAnfahrenZuerst ? 0 : 1;
                    if (messpunkte[index] != null) { throw new Exception("Ungültige Anwahl: Es wurden 2 Punkte an der gleichen oder an einer nicht-gegenüberliegenden Seitenfläche erkannt. Diese Anwahl ist ungültig."); }
                    return index;
                }
                else
                {
                    index = positivAnfahrenZuerst ? 1 : 0;
                    if (messpunkte[index] != null) { throw new Exception("Ungültige Anwahl: Es wurden 2 Punkte an der gleichen oder an einer nicht-gegenüberliegenden Seitenfläche erkannt. Diese Anwahl ist ungültig."); }
                    return index;
                }
            }
        }

        /// <summary>
        /// Same two-slot mapping for a point array, with a tighter Z tolerance: a work-plane Z part
        /// of 0.001 or more is rejected.
        /// </summary>
        private int sortiereUndPrüfeNormVektor_2Seiten(VISICAD.VISIVector vectorAnPunkt_Absolut, VISICAD.VISIPoint[] messpunkte, bool positivAnfahrenZuerst)
        {
            var normVecInPlane = WorkplaneTransformations.transformVectorFromAbsToAktuell(vectorAnPunkt_Absolut);
            if (normVecInPlane.CZ >= 0.001)
            {
                throw new Exception("Ungültige Anwahl: Die Fläche ist nicht Senkrecht zur XY-Ebene.\n" +
            "Es muss relativ zur Arbeitsebene eine senkrechte Seitenfläche gewählt werden.");
            }

            int index;

            if (Math.Abs(normVecInPlane.CX) >= Math.Abs(normVecInPlane.CY)) //understandable because normal vectors can only be parallel, and the two normal vectors are already on different axis
            {
                if (normVecInPlane.CX < 0)
                {
                    index = positivAnfahrenZuerst ? 0 : 1;
                    if (messpunkte[index] != null) { throw new Exception("Ungültige Anwahl: Es wurden 2 Punkte an der gleichen oder an einer nicht-gegenüberliegenden Seitenfläche erkannt. Diese Anwahl ist ungültig."); }
                    return index;
                }
                else
                {
                    index = positivAnfahrenZuerst ? 1 : 0;
                    if (messpunkte[index] != null) { throw new Exception("Ungültige Anwahl: Es wurden 2 Punkte an der gleichen oder an einer nicht-gegenüberliegenden Seitenfläche erkannt. Diese Anwahl ist ungültig."); }
                    return index;
                }
            }
            else
            {
                if (normVecInPlane.CY < 0)
                {
                    index = positivAnfahrenZuerst ? 0 : 1;
                    if (messpunkte[index] != null) { throw new Exception("Ungültige Anwahl: Es wurden 2 Punkte an der gleichen oder an einer nicht-gegenüberliegenden Seitenfläche erkannt. Diese Anwahl ist ungültig."); }
                    return index;
                }
                else
                {
                    index = positivAnfahrenZuerst ? 1 : 0;
                    if (messpunkte[index] != null) { throw new Exception("Ungültige Anwahl: Es wurden 2 Punkte an der gleichen oder an einer nicht-gegenüberliegenden Seitenfläche erkannt. Diese Anwahl ist ungültig."); }
                    return index;
                }
            }
        }

        /// <summary>
        /// Checks four corner points and returns them in a fixed order. Slots 0 and 1 hold the two
        /// points whose relative X normal is exactly 0 and slots 2 and 3 the two whose Y normal is
        /// exactly 0, each pair with the point nearer the other face first. A failed check deletes
        /// the probes of all given points and rethrows.
        /// </summary>
        private MesspunktVisi[] sortiere_PrüfeEckpunkte(MesspunktVisi[] visiPunkteDaten)
        {
            MesspunktVisi[] visiPunkteDatenUnsorted = new MesspunktVisi[4];
            MesspunktVisi[] visiPunkteDatenMitKlarenTaster;

            try
            {
                for (int i = 0; i < visiPunkteDaten.Length; i++)
                {
                    // Points with X normal 0 face along Y, and both must lie on one face, so their
                    // relative Y in millimetres must match exactly. A point whose X and Y parts
                    // are both 0 also lands here.
                    if (visiPunkteDaten[i].X_NormVector_Rel == 0.0d)
                    {
                        if (visiPunkteDatenUnsorted[0] == null)
                        {
                            visiPunkteDatenUnsorted[0] = visiPunkteDaten[i];
                        }
                        else if (visiPunkteDatenUnsorted[1] == null)
                        {
                            visiPunkteDatenUnsorted[1] = visiPunkteDaten[i];
                        }
                        else
                        {
                            // With four inputs a third point in one group throws, so reaching the
                            // ordering below means each group holds exactly two.
                            throw new Exception("Bei der Wahl von Eckpunkten müssen 2 Punkte auf 2 Seitenflächen gewählt werden. Es wurden aber 3 Punkte auf einer Seite erkannt. Die Anwahl ist ungültig.");
                        }

                        if (visiPunkteDatenUnsorted[0] != null && visiPunkteDatenUnsorted[1] != null && visiPunkteDatenUnsorted[0].Y_FlächenPunktRelInMillimeter != visiPunkteDatenUnsorted[1].Y_FlächenPunktRelInMillimeter)
                        {
                            throw new Exception("Es müssen jeweils 2 Punkte auf jeder an das Eck angrenzenden Fläche gewählt werden. Bitte Bild im Tooltipp der Operation beachten.");
                        }
                    }
                    else if (visiPunkteDaten[i].Y_NormVector_Rel == 0.0d)
                    {
                        // Points with Y normal 0 face along X, and the pair must share its
                        // relative X exactly.
                        if (visiPunkteDatenUnsorted[2] == null)
                        {
                            visiPunkteDatenUnsorted[2] = visiPunkteDaten[i];
                        }
                        else if (visiPunkteDatenUnsorted[3] == null)
                        {
                            visiPunkteDatenUnsorted[3] = visiPunkteDaten[i];
                        }
                        else
                        {
                            throw new Exception("Bei der Wahl von Eckpunkten müssen 2 Punkte auf 2 Seitenflächen gewählt werden. Es wurden aber 3 Punkte auf einer Seite erkannt. Die Anwahl ist ungültig.");
                        }

                        if (visiPunkteDatenUnsorted[2] != null && visiPunkteDatenUnsorted[3] != null && visiPunkteDatenUnsorted[2].X_FlächenPunktRelInMillimeter != visiPunkteDatenUnsorted[3].X_FlächenPunktRelInMillimeter)
                        {
                            throw new Exception("Es müssen jeweils 2 Punkte auf jeder an das Eck angrenzenden Fläche gewählt werden. Bitte Bild im Tooltipp der Operation beachten.");
                        }
                    }
                    else
                    {
                        // A normal with non-zero X and Y parts means the side is turned about Z.
                        throw new Exception("Die Seitenflächen der Ecke müssen parallel zur XZ- oder YZ-Ebene ausgerichtet sein.");
                    }
                }
            }
            catch (Exception)
            {
                // Cleans up every given point, including derived ones, since they all have probes
                // at this stage.
                foreach (var messpunkt in visiPunkteDaten.Where(mp => mp != null))
                {
                    try { messpunkt.deleteTaster(); } catch { }
                }
                throw;
            }

            //Sortiere die Messpunkte nach GUI in einem definierten Rahmen an:
            visiPunkteDatenMitKlarenTaster = new MesspunktVisi[4];

            // If the other face's point lies at a smaller X, the Y-facing pair is ordered by
            // ascending X, otherwise descending, so slot 0 is the point nearer the other face.
            // Example: a pair at X 10 and 40 with the other face at X 0 puts 10 first; with the
            // other face at X 50 it puts 40 first.
            if (visiPunkteDatenUnsorted[2].X_FlächenPunktRelInMillimeter < visiPunkteDatenUnsorted[0].X_FlächenPunktRelInMillimeter)
            {
                if (visiPunkteDatenUnsorted[0].X_FlächenPunktRelInMillimeter < visiPunkteDatenUnsorted[1].X_FlächenPunktRelInMillimeter)
                {
                    visiPunkteDatenMitKlarenTaster[0] = visiPunkteDatenUnsorted[0];
                    visiPunkteDatenMitKlarenTaster[1] = visiPunkteDatenUnsorted[1];
                }
                else
                {
                    visiPunkteDatenMitKlarenTaster[0] = visiPunkteDatenUnsorted[1];
                    visiPunkteDatenMitKlarenTaster[1] = visiPunkteDatenUnsorted[0];
                }
            }
            else
            {
                if (visiPunkteDatenUnsorted[0].X_FlächenPunktRelInMillimeter < visiPunkteDatenUnsorted[1].X_FlächenPunktRelInMillimeter)
                {
                    visiPunkteDatenMitKlarenTaster[0] = visiPunkteDatenUnsorted[1];
                    visiPunkteDatenMitKlarenTaster[1] = visiPunkteDatenUnsorted[0];
                }
                else
                {
                    visiPunkteDatenMitKlarenTaster[0] = visiPunkteDatenUnsorted[0];
                    visiPunkteDatenMitKlarenTaster[1] = visiPunkteDatenUnsorted[1];
                }
            }


            // Same rule along Y for the X-facing pair, compared with the Y of the first Y-facing
            // point, so slot 2 is the point nearer the Y-facing face.
            if (visiPunkteDatenUnsorted[0].Y_FlächenPunktRelInMillimeter < visiPunkteDatenUnsorted[2].Y_FlächenPunktRelInMillimeter)
            {
                if (visiPunkteDatenUnsorted[2].Y_FlächenPunktRelInMillimeter < visiPunkteDatenUnsorted[3].Y_FlächenPunktRelInMillimeter)
                {
                    visiPunkteDatenMitKlarenTaster[2] = visiPunkteDatenUnsorted[2];
                    visiPunkteDatenMitKlarenTaster[3] = visiPunkteDatenUnsorted[3];
                }
                else
                {
                    visiPunkteDatenMitKlarenTaster[2] = visiPunkteDatenUnsorted[3];
                    visiPunkteDatenMitKlarenTaster[3] = visiPunkteDatenUnsorted[2];
                }
            }
            else
            {
                if (visiPunkteDatenUnsorted[2].Y_FlächenPunktRelInMillimeter < visiPunkteDatenUnsorted[3].Y_FlächenPunktRelInMillimeter)
                {
                    visiPunkteDatenMitKlarenTaster[2] = visiPunkteDatenUnsorted[3];
                    visiPunkteDatenMitKlarenTaster[3] = visiPunkteDatenUnsorted[2];
                }
                else
                {
                    visiPunkteDatenMitKlarenTaster[2] = visiPunkteDatenUnsorted[2];
                    visiPunkteDatenMitKlarenTaster[3] = visiPunkteDatenUnsorted[3];
                }
            }

            return visiPunkteDatenMitKlarenTaster;

        }

        /// <summary>
        /// Creates the probe and then its geometry for one point, then checks the probe against the
        /// workpiece body, so Werkstueck must be set beforehand. A creation failure is shown in a
        /// message box and rethrown; a collision throws an exception that ends the whole picking
        /// method.
        /// </summary>
        private void erzeugeTaster_MitKollisionsabfrage(MesspunktVisi mpVISI)
        {
            try
            {
                TasterFactory.erzeugeTaster(mpVISI);
                TasterFactory.erzeugeTasterGeo(mpVISI);
            }
            catch (Exception e)
            {
                // The user sees the message here, and the caller still gets the exception for its
                // cleanup.
                System.Windows.MessageBox.Show("Beim Erzeugen der Taster im VISI ist ein Fehler aufgetreten:\n" + e.Message, "Fehlerbericht");
                throw e;
            }
            // Runs only after both creation steps have succeeded.
            if (!VisiMessPSimulation.prüfeTasterAufKeineKollision(mpVISI.Werkstueck.body, mpVISI))
            {
                throw new Exception("Die Zykluserzeugung wurde auf Grund einer gefundenen Kollision abgebrochen.");
            }
        }

        /// <summary>
        /// Accepts a point only if its relative X or Y normal is exactly ±1, with no tolerance.
        /// </summary>
        private static void prüfe_Achsparallelität(MesspunktVisi MPVisi)
        {
            if (Math.Abs(MPVisi.X_NormVector_Rel) != 1 && Math.Abs(MPVisi.Y_NormVector_Rel) != 1)
            {
                throw new Exception("Die Zykluserzeugung wurde abgebrochen, da die gewählten Seitenflächen parallel zu XZ oder YZ liegen müssen.");
            }
        }

        /// <summary>
        /// This overload rounds to three decimals first: 0.9996 rounds to 1.000 and passes, while
        /// 0.9994 rounds to 0.999 and fails.
        /// </summary>
        private static void prüfe_Achsparallelität(VISICAD.VISIVector vector)
        {
            if (Math.Abs(Math.Round(vector.CX, 3)) != 1 && Math.Abs(Math.Round(vector.CY, 3)) != 1)
            {
                throw new Exception("Die Zykluserzeugung wurde abgebrochen, da die gewählten Seitenflächen parallel zu XZ oder YZ liegen müssen.");
            }
        }
    }
}
