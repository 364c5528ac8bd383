/*
 * Builds MillPlus probing-cycle data objects from points the user picks in VISI. erzeugeDaten
 * copies the approach and safety distances into the shared picker. It then maps the clicked menu
 * item's header text to a cycle number and to plain or NPV, and calls the matching private
 * builder. Each builder asks myPicker for measurement points and validates their surface normals
 * with the prüfe_ helpers; when a check fails it calls deleteTaster on the picked points and
 * throws. Otherwise it fills start coordinates, the clearance height L2, direction codes, widths
 * and centres, plus parameters copied from Config.
 */
using DatenModell;
using ZENLELIN.BaseGeo;
using ZENLELIN.Utility.Datenmodell_VISI;
using System;
using System.Collections.Generic;
using System.Linq;
using VISICAD;

using LandeVan.DatenImpl;
using LandeVan.Modell;

namespace LandeVan
{
    /// <summary>
    /// Holds one picker and the distances of the latest request. Every builder is private and
    /// reached only through erzeugeDaten, so erzeugeDaten and setPicker_SchnellselektionEin are the
    /// only public operations besides the constructor.
    /// </summary>
    class DatenFactoryMillPlus
    {
        /// <summary>
        /// Approach distance from the latest erzeugeDaten call; the picker receives its own copy of
        /// the same value.
        /// </summary>
        double CurrentAnfahrweg;
        /// <summary>
        /// Safety distance added to every computed L2; it holds 100.0 until the first erzeugeDaten
        /// call replaces it with the caller's value.
        /// </summary>
        double CurrentSicherheitsAbstand = 100.0;

        /// <summary>
        /// Single picker shared by all builders, so settings written to it (quick selection,
        /// distances) stay in effect for every later pick of this factory instance.
        /// </summary>
        VISIDatenPicker myPicker = new VISIDatenPicker();

        /// <summary>
        /// Nothing to initialise here; the picker and the default safety distance come from the
        /// field initialisers.
        /// </summary>
        public DatenFactoryMillPlus()
        {

        }

        /// <summary>
        /// Switches the picker's quick-selection mode; the flag stays set for all later picks until
        /// this is called again.
        /// </summary>
        public void setPicker_SchnellselektionEin(bool aktiv)
        {
            myPicker.SchnellSelektion_Aktiv = aktiv;
        }

        /// <summary>
        /// Stores both distances here and in the picker before any picking, then dispatches on the
        /// menu item's header text. Returns the filled data object, or null when no cycle number
        /// matches. Exceptions from picking or validation are not caught here and reach the caller.
        /// </summary>
        public IDatenTchProbe erzeugeDaten(System.Windows.Controls.MenuItem senderMI, MessWerkzeug messTool, double anfahrweg,double sicherheitsAbstand)
        {
            CurrentAnfahrweg = anfahrweg;
            myPicker.CurrentAnfahrweg = anfahrweg;
            CurrentSicherheitsAbstand = sicherheitsAbstand;
            myPicker.CurrentSicherheitsAbstand = sicherheitsAbstand;

            // The NPV branches come first because a header such as "G620 NPV" also contains
            // "G620". In the other order, every NPV item would land in the plain branch with isNPV
            // false.
            if (senderMI.Header.ToString().Contains("G620 NPV"))
            {
                return erzeugeDatenG620(messTool, true);
            }
            else if (senderMI.Header.ToString().Contains("G621 NPV"))
            {
                return erzeugeDatenG621(messTool, true);
            }
            else if (senderMI.Header.ToString().Contains("G622 NPV"))
            {
                return erzeugeDatenG622(messTool, true);
            }
            else if (senderMI.Header.ToString().Contains("G623 NPV"))
            {
                return erzeugeDatenG623(messTool, true);
            }
            else if (senderMI.Header.ToString().Contains("G626 NPV"))
            {
                return erzeugeDatenG626(messTool, true);
            }
            else if (senderMI.Header.ToString().Contains("G627 NPV"))
            {
                return erzeugeDatenG627(messTool, true);
            }
            else if (senderMI.Header.ToString().Contains("G628 NPV"))
            {
                return erzeugeDatenG628(messTool, true);
            }
            else if (senderMI.Header.ToString().Contains("G629 NPV"))
            {
                return erzeugeDatenG629(messTool, true);
            }
            else if (senderMI.Header.ToString().Contains("G633 NPV"))
            {
                return erzeugeDatenG633(messTool, true);
            }
            else if  (senderMI.Header.ToString().Contains("G634 NPV"))
            {
                return erzeugeDatenG634(messTool, true);
            }

            else if (senderMI.Header.ToString().Contains("G620"))
            {
                // Plain variants are reached only when no "NPV" header matched, so these calls
                // always pass false.
                return erzeugeDatenG620(messTool,false);
            }
            else if (senderMI.Header.ToString().Contains("G621"))
            {
                return erzeugeDatenG621(messTool,false);
            }
            else if (senderMI.Header.ToString().Contains("G622"))
            {
                return erzeugeDatenG622(messTool,false);
            }
            else if (senderMI.Header.ToString().Contains("G623"))
            {
                return erzeugeDatenG623(messTool,false);
            }
            else if (senderMI.Header.ToString().Contains("G626"))
            {
                return erzeugeDatenG626(messTool, false);
            }
            else if (senderMI.Header.ToString().Contains("G627"))
            {
                return erzeugeDatenG627(messTool, false);
            }
            else if (senderMI.Header.ToString().Contains("G628"))
            {
                return erzeugeDatenG628(messTool, false);
            }
            else if (senderMI.Header.ToString().Contains("G629"))
            {
                return erzeugeDatenG629(messTool, false);
            }
            else if (senderMI.Header.ToString().Contains("G631"))
            {
                // G631 has no NPV branch, so a header containing "G631 NPV" also ends here; its
                // builder takes no isNPV flag.
                return erzeugeDatenG631(messTool);
            }
            else if (senderMI.Header.ToString().Contains("G633"))
            {
                return erzeugeDatenG633(messTool, false);
            }
           else if (senderMI.Header.ToString().Contains("G634"))
            {
                return erzeugeDatenG634(messTool, false);
            }
            else
                return null;
        }

        /// <summary>
        /// Builds G620 data from two picked single points at held height; both approaches must be
        /// axis-parallel and face the same side. I1 encodes the approach axis and direction of
        /// point 0, and B1 or B2 is the offset between the points along the surface. The NPV
        /// variant adds the XY angle of the line from point 0 to point 1.
        /// </summary>
        private DatenTchMillPlusG620 erzeugeDatenG620(MessWerkzeug messTool, bool isNPV)
        {
            DatenTchMillPlusG620 datenG620 = new DatenTchMillPlusG620();
            // Exactly two points are requested; the checks and calculations below index [0] and
            // [1] directly.
            MesspunktVisi[] messpunktVisiDaten = myPicker.PickEinzelPunkte_HalteHöhe_ErzeugeTaster(messTool.myTaster, 2);
            // On a failed check, deleteTaster runs on every picked point before the exception is
            // thrown. The same pattern guards every prüfe_ check in this class.
            if (!prüfe_AchsparallelesAnfahren(messpunktVisiDaten))
            {
                foreach( var x in messpunktVisiDaten)
                {
                    x.deleteTaster();
                }
                throw new InvalidOperationException("Die Anfahrwege der Messpunkte müssen Achsparallel sein.");
            }
            // Same side means identical normal components: (0,-1,0) with (0,-1,0) passes, while
            // (0,-1,0) with (0,1,0) is refused.
            if (!prüfe_NormVektorenAufGleicheRichtung(messpunktVisiDaten[0], messpunktVisiDaten[1]))
            {
                foreach (var x in messpunktVisiDaten)
                {
                    x.deleteTaster();
                }
                throw new InvalidOperationException("Die beiden Anfahrpunkte müssen auf der gleichen Seite sein.");
            }
            datenG620.Messpunkte = messpunktVisiDaten.ToList();
            // The start position is point 0's approach corner converted from absolute into the
            // active workplane. It is then scaled by 1000 and rounded to the configured millimetre
            // places; for example, 0.0123456 becomes 12.3456, and 12.346 with 3 places.
            VISIPoint visiPoint = WorkplaneTransformations.transformPunktFromAbsToAktuell(messpunktVisiDaten[0].EckpunktAnfahren);
            datenG620.X = (Math.Round(visiPoint.X * 1000.0, globalConfigSystem.AnzahlKommastellenBeiMilimeter));
            datenG620.Y = (Math.Round(visiPoint.Y * 1000.0, globalConfigSystem.AnzahlKommastellenBeiMilimeter));
            datenG620.Z = (Math.Round(visiPoint.Z * 1000.0, globalConfigSystem.AnzahlKommastellenBeiMilimeter));
            // L2 is the depth of the probed surface below the workpiece top plus the safety
            // distance. For example, Zmax 50, surface Z 20 and safety 100 give 30 + 100 = 130.
            double zMin = messpunktVisiDaten[0].Werkstueck.Zmax - messpunktVisiDaten[0].Z_FlächenPunktRelInMillimeter;
            datenG620.L2 = zMin + CurrentSicherheitsAbstand;
            // I1 is the negated normal, with Y weighted by 2: X +1 gives -1, X -1 gives 1, Y +1
            // gives -2 and Y -1 gives 2. Only the first non-zero component counts, checked X
            // before Y before Z.
            if (messpunktVisiDaten[0].X_NormVector_Rel != 0)
            {
                datenG620.I1 = Convert.ToInt16(messpunktVisiDaten[0].X_NormVector_Rel * -1.0);
                // For an X approach the two points differ along Y, so B2 is the signed Y offset of
                // point 1 from point 0 (for example 40 - 10 = 30). B1 is not written on this path.
                datenG620.B2 = messpunktVisiDaten[1].Y_FlächenPunktRelInMillimeter - messpunktVisiDaten[0].Y_FlächenPunktRelInMillimeter;
            }
            else if (messpunktVisiDaten[0].Y_NormVector_Rel != 0)
            {
                datenG620.I1 = Convert.ToInt16( 2* messpunktVisiDaten[0].Y_NormVector_Rel * -1.0);
                // For a Y approach the offset is taken along X and stored in B1; B2 is not
                // written.
                datenG620.B1 = messpunktVisiDaten[1].X_FlächenPunktRelInMillimeter - messpunktVisiDaten[0].X_FlächenPunktRelInMillimeter;
            }
            else if (messpunktVisiDaten[0].Z_NormVector_Rel != 0)
            {
                // A Z normal ends the build with an exception, so G620 only produces X or Y
                // approaches.
                datenG620.I1 = -3;
                throw new InvalidOperationException("In vCheckM ist aktuell keine Verwendung einer einzelnen Messung von XZ- oder YZ- Winkel vorgesehen. Bitte direkt G631 bzw. G7 zum Schiefstellen verwenden.");
                
            }
            datenG620.I3 = Config.globalConfigMillPlusG620.I3;
            datenG620.I5 = (0);
            datenG620.O3 = (Config.globalConfigMillPlusG620.O3);
            // NPV switches I5 from 0 to 2 and adds A1, the result of Vektor.getWinkelVectVect
            // between the X axis and the vector from point 0 to point 1. That vector's Z is forced
            // to 0, so only the XY direction counts.
            if (isNPV)
            {
                datenG620.I5 = (2);
                Vektor visi1 = new Vektor(1, 0, 0);
                Vektor visi2 = new Vektor(messpunktVisiDaten[1].X_FlächenPunktRelInMillimeter - messpunktVisiDaten[0].X_FlächenPunktRelInMillimeter, messpunktVisiDaten[1].Y_FlächenPunktRelInMillimeter - messpunktVisiDaten[0].Y_FlächenPunktRelInMillimeter, 0);
                double winkel = Vektor.getWinkelVectVect(visi1, visi2);
                datenG620.A1 = (winkel);
            }
            datenG620.C1 = (Config.globalConfigMillPlus.C1);
            datenG620.F2 = (Config.globalConfigMillPlus.F2);
            datenG620.Messpunkte = messpunktVisiDaten.ToList();
            return datenG620;
        }

        /// <summary>
        /// Builds G621 data from a single picked point; only the axis-parallel check applies. I1
        /// uses the same encoding as G620 plus -3 for a Z normal. The NPV variant stores the
        /// surface coordinate along the probed axis in B1.
        /// </summary>
        private DatenTchMillPlusG621 erzeugeDatenG621(MessWerkzeug messTool,  bool isNPV)
        {
            DatenTchMillPlusG621 datenG621 = new DatenTchMillPlusG621();
            // One point is requested, so every later access uses index 0 only.
            MesspunktVisi[] messpunktVisiDaten = myPicker.PickEinzelPunkte_ErzeugeTaster(messTool.myTaster, 1);
            if (!prüfe_AchsparallelesAnfahren(messpunktVisiDaten))
            {
                foreach (var x in messpunktVisiDaten)
                {
                    x.deleteTaster();
                }
                throw new InvalidOperationException("Die Anfahrwege der Messpunkte müssen Achsparallel sein.");
            }
            datenG621.Messpunkte = messpunktVisiDaten.ToList();
            VISIPoint visiPoint = WorkplaneTransformations.transformPunktFromAbsToAktuell(messpunktVisiDaten[0].EckpunktAnfahren);
            datenG621.X = (Math.Round(visiPoint.X * 1000.0, globalConfigSystem.AnzahlKommastellenBeiMilimeter));
            datenG621.Y = (Math.Round(visiPoint.Y * 1000.0, globalConfigSystem.AnzahlKommastellenBeiMilimeter));
            datenG621.Z = (Math.Round(visiPoint.Z * 1000.0, globalConfigSystem.AnzahlKommastellenBeiMilimeter));
            double zMin = messpunktVisiDaten[0].Werkstueck.Zmax - messpunktVisiDaten[0].Z_FlächenPunktRelInMillimeter;
            datenG621.L2 = zMin + CurrentSicherheitsAbstand;
            if (messpunktVisiDaten[0].X_NormVector_Rel != 0)
            {
                datenG621.I1 = (Convert.ToInt16(messpunktVisiDaten[0].X_NormVector_Rel * -1.0));
            }
            else if (messpunktVisiDaten[0].Y_NormVector_Rel != 0)
            {
                datenG621.I1 = (Convert.ToInt16(2 * messpunktVisiDaten[0].Y_NormVector_Rel * -1.0));
            }
            else if (messpunktVisiDaten[0].Z_NormVector_Rel != 0)
            {
                // Unlike G620, a Z approach is accepted here and encoded as -3.
                datenG621.I1 = (-3);
            }

            datenG621.I5 = (0);
            // With NPV, I5 becomes 1 and B1 takes the surface position on the probed axis; for
            // example, normal (1,0,0) at X 25 gives B1 = 25.
            if (isNPV)
            {
                datenG621.I5 = (1);
                if (messpunktVisiDaten[0].X_NormVector_Rel != 0)
                {
                    datenG621.B1 = (messpunktVisiDaten[0].X_FlächenPunktRelInMillimeter);
                }
                else if (messpunktVisiDaten[0].Y_NormVector_Rel != 0)
                {
                    datenG621.B1 = (messpunktVisiDaten[0].Y_FlächenPunktRelInMillimeter);
                }
                else if (messpunktVisiDaten[0].Z_NormVector_Rel != 0)
                {
                    datenG621.B1 = (messpunktVisiDaten[0].Z_FlächenPunktRelInMillimeter);
                }
            }
            // O1, C1 and F2 are read from Config on each call, so changed global settings show up
            // in the next object built.
            datenG621.O1 = (Config.globalConfigMillPlusG621.O1);


            datenG621.C1 = (Config.globalConfigMillPlus.C1);
            datenG621.F2 = (Config.globalConfigMillPlus.F2);
            datenG621.Messpunkte = messpunktVisiDaten.ToList();
            return datenG621;
        }

        /// <summary>
        /// Builds G622 corner data from points picked symmetrically on two sides. After the checks,
        /// the points are ordered so that element 0 carries the Y normal. I4 names the corner from
        /// the two normal signs, B3 is the X distance between the first two points, and NPV stores
        /// a corner reference in X1/Y1.
        /// </summary>
        private DatenTchMillPlusG622 erzeugeDatenG622(MessWerkzeug messTool, bool isNPV)
        {
            DatenTchMillPlusG622 datenG622 = new DatenTchMillPlusG622();

            // Passing false here, versus true in G623, is the only difference between the two
            // cycles' picking calls.
            MesspunktVisi[] messpunktVisiDaten = myPicker.PickPunkteGeprüft_EckeSymmetrisch2Seiten_ErzeugeTaster(messTool.myTaster,false);
            if (!prüfe_AchsparallelesAnfahren(messpunktVisiDaten))
            {
                foreach (var x in messpunktVisiDaten)
                {
                    x.deleteTaster();
                }
                throw new InvalidOperationException("Die Anfahrwege der Messpunkte müssen Achsparallel sein.");
            }
            // The 90-degree check compares only elements 0 and 1 and requires both normals to lie
            // in XY.
            if (!prüfe_NormVektorenAuf90GradWinkel_XY(messpunktVisiDaten[0], messpunktVisiDaten[1]))
            {
                foreach (var x in messpunktVisiDaten)
                {
                    x.deleteTaster();
                }
                throw new InvalidOperationException("Die gemessenen Flächen müssen im 90Grad-Winkel zueinander sein (in XY).");
            }

            // If element 0 carries the X normal the whole array is reversed, so a pair (X, Y)
            // becomes (Y, X). The I4 table below reads Y from element 0 and X from element 1, and
            // would otherwise reach its throwing branch.
            if (messpunktVisiDaten[0].X_NormVector_Rel != 0)
                messpunktVisiDaten = messpunktVisiDaten.Reverse().ToArray();
            datenG622.Messpunkte = messpunktVisiDaten.ToList();

            VISIPoint visiPoint = WorkplaneTransformations.transformPunktFromAbsToAktuell(messpunktVisiDaten[0].EckpunktAnfahren);
            datenG622.X = (Math.Round(visiPoint.X * 1000.0, globalConfigSystem.AnzahlKommastellenBeiMilimeter));
            datenG622.Y = (Math.Round(visiPoint.Y * 1000.0, globalConfigSystem.AnzahlKommastellenBeiMilimeter));
            datenG622.Z = (Math.Round(visiPoint.Z * 1000.0, globalConfigSystem.AnzahlKommastellenBeiMilimeter));
            double zMin = messpunktVisiDaten[0].Werkstueck.Zmax - messpunktVisiDaten[0].Z_FlächenPunktRelInMillimeter;
            datenG622.L2 = zMin + CurrentSicherheitsAbstand;

            // Corner table: Y -1 with X -1 gives 1, Y -1 with X +1 gives 2, Y +1 with X -1 gives
            // 4, Y +1 with X +1 gives 3. Any other Y value on element 0 throws.
            if (messpunktVisiDaten[0].Y_NormVector_Rel == -1)
            {
                if (messpunktVisiDaten[1].X_NormVector_Rel == -1)
                {
                    datenG622.I4 = (1);
                }
                else
                {
                    datenG622.I4 = (2);
                }
            }
            else if (messpunktVisiDaten[0].Y_NormVector_Rel == 1)
            {
                if (messpunktVisiDaten[1].X_NormVector_Rel == -1)
                {
                    datenG622.I4 = (4);
                }
                else
                {
                    datenG622.I4 = (3);
                }
            }
            else
                throw new Exception("Sortierung der Punkte ist aus unbekanntem Grund fehlgeschlagen.");

            // B3 is the unsigned X distance between the first two points, rounded like the
            // coordinates; for example, X 10 and 35 give 25.
            datenG622.B3 = (Math.Round(Math.Abs(messpunktVisiDaten[0].X_FlächenPunktRelInMillimeter - messpunktVisiDaten[1].X_FlächenPunktRelInMillimeter), globalConfigSystem.AnzahlKommastellenBeiMilimeter));

            datenG622.I3 = Config.globalConfigMillPlusG622.I3;
            datenG622.O1 = (Config.globalConfigMillPlusG622.O1);
            datenG622.O2 = (Config.globalConfigMillPlusG622.O2);
            datenG622.I5 = 0;
            // The NPV reference takes X1 from the X-probed point 1 and Y1 from the Y-probed point
            // 0, which combines the two face positions into one XY point. Z1 is fixed at 0.
            if (isNPV)
            {
                datenG622.I5 = (1);
                datenG622.X1 = (messpunktVisiDaten[1].X_FlächenPunktRelInMillimeter);
                datenG622.Y1 = (messpunktVisiDaten[0].Y_FlächenPunktRelInMillimeter);
                datenG622.Z1 = 0;
            }

            datenG622.C1 = Config.globalConfigMillPlus.C1;
            datenG622.F2 = Config.globalConfigMillPlus.F2;
            return datenG622;
        }
        /// <summary>
        /// Builds G623 data the same way as G622, but picks with true, uses a different I4 table
        /// and reads the G623 configuration. Ordering, B3 and the NPV reference are computed
        /// identically.
        /// </summary>
        private DatenTchMillPlusG623 erzeugeDatenG623(MessWerkzeug messTool, bool isNPV)
        {
            DatenTchMillPlusG623 datenG623 = new DatenTchMillPlusG623();
            MesspunktVisi[] messpunktVisiDaten = myPicker.PickPunkteGeprüft_EckeSymmetrisch2Seiten_ErzeugeTaster(messTool.myTaster,true);
            if (!prüfe_AchsparallelesAnfahren(messpunktVisiDaten))
            {
                foreach (var x in messpunktVisiDaten)
                {
                    x.deleteTaster();
                }
                throw new InvalidOperationException("Die Anfahrwege der Messpunkte müssen Achsparallel sein.");
            }
            if (!prüfe_NormVektorenAuf90GradWinkel_XY(messpunktVisiDaten[0], messpunktVisiDaten[1]))
            {
                foreach (var x in messpunktVisiDaten)
                {
                    x.deleteTaster();
                }
                throw new InvalidOperationException("Die gemessenen Flächen müssen im 90Grad-Winkel zueinander sein (in XY).");
            }

            if (messpunktVisiDaten[0].X_NormVector_Rel != 0)
                messpunktVisiDaten = messpunktVisiDaten.Reverse().ToArray();
            datenG623.Messpunkte = messpunktVisiDaten.ToList();

            VISIPoint visiPoint = WorkplaneTransformations.transformPunktFromAbsToAktuell(messpunktVisiDaten[0].EckpunktAnfahren);
            datenG623.X = (Math.Round(visiPoint.X * 1000.0, globalConfigSystem.AnzahlKommastellenBeiMilimeter));
            datenG623.Y = (Math.Round(visiPoint.Y * 1000.0, globalConfigSystem.AnzahlKommastellenBeiMilimeter));
            datenG623.Z = (Math.Round(visiPoint.Z * 1000.0, globalConfigSystem.AnzahlKommastellenBeiMilimeter));
            double zMin = messpunktVisiDaten[0].Werkstueck.Zmax - messpunktVisiDaten[0].Z_FlächenPunktRelInMillimeter;
            datenG623.L2 = zMin + CurrentSicherheitsAbstand;

            // G623 table: Y -1 with X -1 gives 3, Y -1 with X +1 gives 4, Y +1 with X -1 gives 2,
            // Y +1 with X +1 gives 1.
            if (messpunktVisiDaten[0].Y_NormVector_Rel == -1)
            {
                if (messpunktVisiDaten[1].X_NormVector_Rel == -1)
                {
                    datenG623.I4 = (3);
                }
                else
                {
                    datenG623.I4 = (4);
                }
            }
            else if (messpunktVisiDaten[0].Y_NormVector_Rel == 1)
            {
                if (messpunktVisiDaten[1].X_NormVector_Rel == -1)
                {
                    datenG623.I4 = (2);
                }
                else
                {
                    datenG623.I4 = (1);
                }
            }
            else
                throw new Exception("Sortierung der Punkte ist aus unbekanntem Grund fehlgeschlagen.");

            datenG623.B3 = (Math.Round(Math.Abs(messpunktVisiDaten[0].X_FlächenPunktRelInMillimeter - messpunktVisiDaten[1].X_FlächenPunktRelInMillimeter), globalConfigSystem.AnzahlKommastellenBeiMilimeter));

            datenG623.I3 = Config.globalConfigMillPlusG623.I3;
            datenG623.O1 =  (Config.globalConfigMillPlusG623.O1);
            datenG623.O2 =  (Config.globalConfigMillPlusG623.O2);
            datenG623.I5 = 0;
            if (isNPV)
            {
                datenG623.I5 = (1);
                datenG623.X1 = (messpunktVisiDaten[1].X_FlächenPunktRelInMillimeter);
                datenG623.Y1 = (messpunktVisiDaten[0].Y_FlächenPunktRelInMillimeter);
                datenG623.Z1 = (0);
            }

            datenG623.C1 = Config.globalConfigMillPlus.C1;
            datenG623.F2 = (Config.globalConfigMillPlus.F2);
            return datenG623;
        }

        /// <summary>
        /// Builds G626 rectangle data from points picked symmetrically around a rectangle, using
        /// four elements. Unlike G622, the array is not reordered, so element 0 must already carry
        /// a ±1 Y normal or the I4 step throws. Widths B1, B2 and the NPV centre come from opposite
        /// point pairs.
        /// </summary>
        private DatenTchMillPlusG626 erzeugeDatenG626(MessWerkzeug messTool, bool isNPV)
        {
            DatenTchMillPlusG626 datenG626 = new DatenTchMillPlusG626();
            // Elements 0 to 3 are read below: 0 and 2 for Y, 1 and 3 for X. The calculations rely
            // on opposite faces sitting at those index pairs.
            MesspunktVisi[] messpunktVisiDaten = myPicker.PickPunkteGeprüft_RechteckSymmetrisch_ErzeugeTaster(messTool.myTaster,false);
            if (!prüfe_AchsparallelesAnfahren(messpunktVisiDaten))
            {
                foreach (var x in messpunktVisiDaten)
                {
                    x.deleteTaster();
                }
                throw new InvalidOperationException("Die Anfahrwege der Messpunkte müssen Achsparallel sein.");
            }
            if (!prüfe_NormVektorenAuf90GradWinkel_XY(messpunktVisiDaten[0], messpunktVisiDaten[1]))
            {
                foreach (var x in messpunktVisiDaten)
                {
                    x.deleteTaster();
                }
                throw new InvalidOperationException("Die gemessenen Flächen müssen im 90Grad-Winkel zueinander sein (in XY).");
            }
            datenG626.Messpunkte = messpunktVisiDaten.ToList();
            VISIPoint visiPoint = WorkplaneTransformations.transformPunktFromAbsToAktuell(messpunktVisiDaten[0].EckpunktAnfahren);
            datenG626.X = (Math.Round(visiPoint.X * 1000.0, globalConfigSystem.AnzahlKommastellenBeiMilimeter));
            datenG626.Y = (Math.Round(visiPoint.Y * 1000.0, globalConfigSystem.AnzahlKommastellenBeiMilimeter));
            datenG626.Z = (Math.Round(visiPoint.Z * 1000.0, globalConfigSystem.AnzahlKommastellenBeiMilimeter));
            double zMin = messpunktVisiDaten[0].Werkstueck.Zmax - messpunktVisiDaten[0].Z_FlächenPunktRelInMillimeter;
            datenG626.L2 = zMin + CurrentSicherheitsAbstand;

            // Same corner table as G622, read from elements 0 and 1.
            if (messpunktVisiDaten[0].Y_NormVector_Rel == -1)
            {
                if (messpunktVisiDaten[1].X_NormVector_Rel == -1)
                {
                    datenG626.I4 = (1);
                }
                else
                {
                    datenG626.I4 = (2);
                }
            }
            else if (messpunktVisiDaten[0].Y_NormVector_Rel == 1)
            {
                if (messpunktVisiDaten[1].X_NormVector_Rel == -1)
                {
                    datenG626.I4 = (4);
                }
                else
                {
                    datenG626.I4 = (3);
                }
            }
            else
                throw new Exception("Sortierung der Punkte ist aus unbekanntem Grund fehlgeschlagen.");

            // B3 is computed as in G622. B1 is the X span between the X-probed points 1 and 3, and
            // B2 the Y span between the Y-probed points 0 and 2; for example, X 10 and 90 give B1
            // = 80.
            datenG626.B3 = (Math.Round(Math.Abs(messpunktVisiDaten[0].X_FlächenPunktRelInMillimeter - messpunktVisiDaten[1].X_FlächenPunktRelInMillimeter), globalConfigSystem.AnzahlKommastellenBeiMilimeter));
            datenG626.B1 = (Math.Round(Math.Abs(messpunktVisiDaten[1].X_FlächenPunktRelInMillimeter - messpunktVisiDaten[3].X_FlächenPunktRelInMillimeter), globalConfigSystem.AnzahlKommastellenBeiMilimeter));
            datenG626.B2 = (Math.Round(Math.Abs(messpunktVisiDaten[0].Y_FlächenPunktRelInMillimeter - messpunktVisiDaten[2].Y_FlächenPunktRelInMillimeter), globalConfigSystem.AnzahlKommastellenBeiMilimeter));

            datenG626.I3 = Config.globalConfigMillPlusG626.I3;
            datenG626.O1 =  (Config.globalConfigMillPlusG626.O1);
            datenG626.O2 =  (Config.globalConfigMillPlusG626.O2);
            datenG626.O4 =  (Config.globalConfigMillPlusG626.O4);
            datenG626.O5 =  (Config.globalConfigMillPlusG626.O5);
            datenG626.I5 = 0;
            // The NPV centre is the midpoint of each opposite pair; for example, X 10 and 90 give
            // X1 = 50, and Y 5 and 45 give Y1 = 25.
            if (isNPV)
            {
                datenG626.I5 = (1);
                datenG626.X1 = ((messpunktVisiDaten[1].X_FlächenPunktRelInMillimeter + messpunktVisiDaten[3].X_FlächenPunktRelInMillimeter) / 2.0);
                datenG626.Y1 = ((messpunktVisiDaten[0].Y_FlächenPunktRelInMillimeter + messpunktVisiDaten[2].Y_FlächenPunktRelInMillimeter) / 2.0);
                datenG626.Z1 = (0);
            }

            datenG626.C1 = Config.globalConfigMillPlus.C1;
            datenG626.F2 = Config.globalConfigMillPlus.F2;
            return datenG626;
        }
        /// <summary>
        /// Builds G627 data like G626, but picks with true, uses the G623 corner table and reads
        /// the G627 configuration.
        /// </summary>
        private DatenTchMillPlusG627 erzeugeDatenG627(MessWerkzeug messTool, bool isNPV)
        {
            DatenTchMillPlusG627 datenG627 = new DatenTchMillPlusG627();
            MesspunktVisi[] messpunktVisiDaten = myPicker.PickPunkteGeprüft_RechteckSymmetrisch_ErzeugeTaster(messTool.myTaster,true);
            if (!prüfe_AchsparallelesAnfahren(messpunktVisiDaten))
            {
                foreach (var x in messpunktVisiDaten)
                {
                    x.deleteTaster();
                }
                throw new InvalidOperationException("Die Anfahrwege der Messpunkte müssen Achsparallel sein.");
            }
            if (!prüfe_NormVektorenAuf90GradWinkel_XY(messpunktVisiDaten[0], messpunktVisiDaten[1]))
            {
                foreach (var x in messpunktVisiDaten)
                {
                    x.deleteTaster();
                }
                throw new InvalidOperationException("Die gemessenen Flächen müssen im 90Grad-Winkel zueinander sein (in XY).");
            }
            datenG627.Messpunkte = messpunktVisiDaten.ToList();
            VISIPoint visiPoint = WorkplaneTransformations.transformPunktFromAbsToAktuell(messpunktVisiDaten[0].EckpunktAnfahren);
            datenG627.X = (Math.Round(visiPoint.X * 1000.0, globalConfigSystem.AnzahlKommastellenBeiMilimeter));
            datenG627.Y = (Math.Round(visiPoint.Y * 1000.0, globalConfigSystem.AnzahlKommastellenBeiMilimeter));
            datenG627.Z = (Math.Round(visiPoint.Z * 1000.0, globalConfigSystem.AnzahlKommastellenBeiMilimeter));
            double zMin = messpunktVisiDaten[0].Werkstueck.Zmax - messpunktVisiDaten[0].Z_FlächenPunktRelInMillimeter;
            datenG627.L2 = zMin + CurrentSicherheitsAbstand;

            if (messpunktVisiDaten[0].Y_NormVector_Rel == -1)
            {
                if (messpunktVisiDaten[1].X_NormVector_Rel == -1)
                {
                    datenG627.I4 = (3);
                }
                else
                {
                    datenG627.I4 = (4);
                }
            }
            else if (messpunktVisiDaten[0].Y_NormVector_Rel == 1)
            {
                if (messpunktVisiDaten[1].X_NormVector_Rel == -1)
                {
                    datenG627.I4 = (2);
                }
                else
                {
                    datenG627.I4 = (1);
                }
            }
            else
                throw new Exception("Sortierung der Punkte ist aus unbekanntem Grund fehlgeschlagen.");

            datenG627.B3 = (Math.Round(Math.Abs(messpunktVisiDaten[0].X_FlächenPunktRelInMillimeter - messpunktVisiDaten[1].X_FlächenPunktRelInMillimeter), globalConfigSystem.AnzahlKommastellenBeiMilimeter));
            datenG627.B1 = (Math.Round(Math.Abs(messpunktVisiDaten[1].X_FlächenPunktRelInMillimeter - messpunktVisiDaten[3].X_FlächenPunktRelInMillimeter), globalConfigSystem.AnzahlKommastellenBeiMilimeter));
            datenG627.B2 = (Math.Round(Math.Abs(messpunktVisiDaten[0].Y_FlächenPunktRelInMillimeter - messpunktVisiDaten[2].Y_FlächenPunktRelInMillimeter), globalConfigSystem.AnzahlKommastellenBeiMilimeter));

            datenG627.I3 = Config.globalConfigMillPlusG627.I3;
            datenG627.O1 =  (Config.globalConfigMillPlusG627.O1);
            datenG627.O2 =  (Config.globalConfigMillPlusG627.O2);
            datenG627.O4 =  (Config.globalConfigMillPlusG627.O4);
            datenG627.O5 =  (Config.globalConfigMillPlusG627.O5);
            datenG627.I5 = 0;
            if (isNPV)
            {
                datenG627.I5 = (1);
                datenG627.X1 = ((messpunktVisiDaten[1].X_FlächenPunktRelInMillimeter + messpunktVisiDaten[3].X_FlächenPunktRelInMillimeter) / 2.0);
                datenG627.Y1 = ((messpunktVisiDaten[0].Y_FlächenPunktRelInMillimeter + messpunktVisiDaten[2].Y_FlächenPunktRelInMillimeter) / 2.0);
                datenG627.Z1 = (0);
            }

            datenG627.C1 = Config.globalConfigMillPlus.C1;
            datenG627.F2 = Config.globalConfigMillPlus.F2;
            return datenG627;
        }

        /// <summary>
        /// Builds G628 data from a picked stud. The picker returns the points together with a
        /// centre point and a value d, which is stored, scaled and rounded, as R. No normal checks
        /// run here, and the NPV reference is the centre point.
        /// </summary>
        private DatenTchMillPlusG628 erzeugeDatenG628(MessWerkzeug messTool, bool isNPV)
        {
            DatenTchMillPlusG628 datenG628 = new DatenTchMillPlusG628();
            
            // D1 and D2 are written before the data object is handed to the picker, so the picker
            // receives an object with them already set.
            datenG628.D1 = Config.globalConfigMillPlusG628.D1;
            datenG628.D2 = Config.globalConfigMillPlusG628.D2;
            VISIPoint centerPoint;double d;
            // centerPoint and d are out parameters filled by the picker and are only used once the
            // call has returned.
            MesspunktVisi[] messpunktVisiDaten = myPicker.PickDatenZapfen_ErzeugeTaster(messTool.myTaster,datenG628, out centerPoint, out d);
            
            datenG628.Messpunkte = messpunktVisiDaten.ToList();
            VISIPoint visiPoint = WorkplaneTransformations.transformPunktFromAbsToAktuell(messpunktVisiDaten[0].EckpunktAnfahren);
            datenG628.X = Math.Round(visiPoint.X * 1000.0, globalConfigSystem.AnzahlKommastellenBeiMilimeter);
            datenG628.Y = Math.Round(visiPoint.Y * 1000.0, globalConfigSystem.AnzahlKommastellenBeiMilimeter);
            datenG628.Z = Math.Round(visiPoint.Z * 1000.0, globalConfigSystem.AnzahlKommastellenBeiMilimeter);
            // R uses the same factor 1000 and rounding as the coordinates; for example, d = 0.0125
            // gives 12.5.
            datenG628.R = Math.Round(d * 1000.0, globalConfigSystem.AnzahlKommastellenBeiMilimeter);
            
            double zMin = messpunktVisiDaten[0].Werkstueck.Zmax - messpunktVisiDaten[0].Z_FlächenPunktRelInMillimeter;
            datenG628.L2 = zMin + CurrentSicherheitsAbstand;

            datenG628.I2 = Config.globalConfigMillPlusG628.I2;
            datenG628.I3 = Config.globalConfigMillPlusG628.I3;
            datenG628.O1 =  (Config.globalConfigMillPlusG628.O1);
            datenG628.O2 = Config.globalConfigMillPlusG628.O2;
            datenG628.O6 =  (Config.globalConfigMillPlusG628.O6);
            datenG628.I5 = 0;
            // The NPV centre is taken from centerPoint and scaled by 1000, without the rounding or
            // workplane transform applied to X, Y and Z.
            if (isNPV)
            {
                datenG628.I5 = (1);
                datenG628.X1 = (centerPoint.X * 1000);
                datenG628.Y1 = (centerPoint.Y * 1000);
                datenG628.Z1 = 0;
            }

            // C1 comes from the G628 configuration here, not from the shared MillPlus
            // configuration used by G620 to G627.
            datenG628.C1 = Config.globalConfigMillPlusG628.C1;
            datenG628.F2 = Config.globalConfigMillPlus.F2;
            return datenG628;
        }

        /// <summary>
        /// Builds G629 data from a picked bore the same way G628 does for a stud, with D3 also
        /// copied before picking.
        /// </summary>
        private DatenTchMillPlusG629 erzeugeDatenG629(MessWerkzeug messTool, bool isNPV)
        {
            DatenTchMillPlusG629 datenG629 = new DatenTchMillPlusG629();

            datenG629.D1 = Config.globalConfigMillPlusG629.D1;
            datenG629.D2 = Config.globalConfigMillPlusG629.D2;
            datenG629.D3 = Config.globalConfigMillPlusG629.D3;
            VISIPoint centerPoint; double d;
            MesspunktVisi[] messpunktVisiDaten = myPicker.PickDatenBohrung_ErzeugeTaster(messTool.myTaster,datenG629, out centerPoint, out d);

            datenG629.Messpunkte = messpunktVisiDaten.ToList();
            VISIPoint visiPoint = WorkplaneTransformations.transformPunktFromAbsToAktuell(messpunktVisiDaten[0].EckpunktAnfahren);
            datenG629.X = (Math.Round(visiPoint.X * 1000.0, globalConfigSystem.AnzahlKommastellenBeiMilimeter));
            datenG629.Y = (Math.Round(visiPoint.Y * 1000.0, globalConfigSystem.AnzahlKommastellenBeiMilimeter));
            datenG629.Z = (Math.Round(visiPoint.Z * 1000.0, globalConfigSystem.AnzahlKommastellenBeiMilimeter));
            datenG629.R = (Math.Round(d * 1000.0, globalConfigSystem.AnzahlKommastellenBeiMilimeter));


            double zMin = messpunktVisiDaten[0].Werkstueck.Zmax - messpunktVisiDaten[0].Z_FlächenPunktRelInMillimeter;
            datenG629.L2 = zMin + CurrentSicherheitsAbstand;

            datenG629.I2 = (Config.globalConfigMillPlusG629.I2);
            datenG629.I3 = (Config.globalConfigMillPlusG629.I3);
            datenG629.O1 =  (Config.globalConfigMillPlusG629.O1);
            datenG629.O2 =  (Config.globalConfigMillPlusG629.O2);
            datenG629.O6 =  (Config.globalConfigMillPlusG629.O6);
            datenG629.I5 = 0;
            if (isNPV)
            {
                datenG629.I5 = (1);
                datenG629.X1 = (centerPoint.X * 1000);
                datenG629.Y1 = (centerPoint.Y * 1000);
                datenG629.Z1 = 0;
            }

            datenG629.C1 = Config.globalConfigMillPlus.C1;
            datenG629.F2 = Config.globalConfigMillPlus.F2;
            return datenG629;
        }

        /// <summary>
        /// Builds G631 data from three picked points that must share one normal; the axis-parallel
        /// check is not applied here. Points 1 and 2 supply the extra positions X1 to Z2. When the
        /// normal has no Z component, I3 and L2 are cleared.
        /// </summary>
        private DatenTchMillPlusG631 erzeugeDatenG631(MessWerkzeug messTool)
        {
            DatenTchMillPlusG631 datenG631 = new DatenTchMillPlusG631();
            // Three points are requested; the extra true argument appears only in this cycle's
            // single-point pick.
            MesspunktVisi[] messpunktVisiDaten = myPicker.PickEinzelPunkte_ErzeugeTaster(messTool.myTaster, 3, true);

            // Both comparisons use point 0 as the reference, so all three normals must be exactly
            // equal.
            if (!prüfe_NormVektorenAufGleicheRichtung(messpunktVisiDaten[0], messpunktVisiDaten[1]) || !prüfe_NormVektorenAufGleicheRichtung(messpunktVisiDaten[0], messpunktVisiDaten[2]))
            {
                foreach (var x in messpunktVisiDaten)
                {
                    x.deleteTaster();
                }

                throw new InvalidOperationException("Die drei Anfahrpunkte müssen auf der gleichen Seite sein.");
            }

            datenG631.Messpunkte = messpunktVisiDaten.ToList();
            VISIPoint visiPoint = WorkplaneTransformations.transformPunktFromAbsToAktuell(messpunktVisiDaten[0].EckpunktAnfahren);
            datenG631.X = (Math.Round(visiPoint.X * 1000.0, globalConfigSystem.AnzahlKommastellenBeiMilimeter));
            datenG631.Y = (Math.Round(visiPoint.Y * 1000.0, globalConfigSystem.AnzahlKommastellenBeiMilimeter));
            datenG631.Z = (Math.Round(visiPoint.Z * 1000.0, globalConfigSystem.AnzahlKommastellenBeiMilimeter));
            double zMin = messpunktVisiDaten[0].Werkstueck.Zmax - messpunktVisiDaten[0].Z_FlächenPunktRelInMillimeter;
            datenG631.L2 = zMin + CurrentSicherheitsAbstand;
            // Points 1 and 2 go through the same workplane transform, scaling and rounding as
            // point 0.
            VISIPoint visiPoint2 = WorkplaneTransformations.transformPunktFromAbsToAktuell(messpunktVisiDaten[1].EckpunktAnfahren);
            datenG631.X1 = (Math.Round(visiPoint2.X * 1000.0, globalConfigSystem.AnzahlKommastellenBeiMilimeter));
            datenG631.Y1 = (Math.Round(visiPoint2.Y * 1000.0, globalConfigSystem.AnzahlKommastellenBeiMilimeter));
            datenG631.Z1 = (Math.Round(visiPoint2.Z * 1000.0, globalConfigSystem.AnzahlKommastellenBeiMilimeter));
            VISIPoint visiPoint3 = WorkplaneTransformations.transformPunktFromAbsToAktuell(messpunktVisiDaten[2].EckpunktAnfahren);
            datenG631.X2 = (Math.Round(visiPoint3.X * 1000.0, globalConfigSystem.AnzahlKommastellenBeiMilimeter));
            datenG631.Y2 = (Math.Round(visiPoint3.Y * 1000.0, globalConfigSystem.AnzahlKommastellenBeiMilimeter));
            datenG631.Z2 = (Math.Round(visiPoint3.Z * 1000.0, globalConfigSystem.AnzahlKommastellenBeiMilimeter));
            if (messpunktVisiDaten[0].X_NormVector_Rel != 0)
            {
                datenG631.I1 = (Convert.ToInt16(messpunktVisiDaten[0].X_NormVector_Rel * -1.0));
            }
            else if (messpunktVisiDaten[0].Y_NormVector_Rel != 0)
            {
                datenG631.I1 = (Convert.ToInt16(2 * messpunktVisiDaten[0].Y_NormVector_Rel * -1.0));
            }
            else if (messpunktVisiDaten[0].Z_NormVector_Rel != 0)
            {
                datenG631.I1 = (-3);
            }
            datenG631.I3 = Config.globalConfigMillPlusG631.I3;
            // For side approaches (Z normal component 0), I3 and L2 are set to 0, overriding the
            // configured I3 and the clearance height computed above. Only a Z approach keeps them.
            if (messpunktVisiDaten[0].Z_NormVector_Rel == 0)
            {
                datenG631.I3 = (0);
                datenG631.L2 = (0);
            }
            datenG631.O1 =  (Config.globalConfigMillPlusG631.O1);
            datenG631.O2 =  (Config.globalConfigMillPlusG631.O2);
            datenG631.O3 =  (Config.globalConfigMillPlusG631.O3);

            datenG631.C1 = Config.globalConfigMillPlusG631.C1;
            datenG631.F2 = Config.globalConfigMillPlus.F2;
            datenG631.Messpunkte = messpunktVisiDaten.ToList();
            return datenG631;
        }

        /// <summary>
        /// Builds G633 data from two picked bores. The second pick receives the first result's
        /// surface Z and workpiece; if it fails, the probes picked so far are deleted and the
        /// exception is rethrown. L2 uses the lower of two surface heights, and C1 is raised in the
        /// shared configuration until it exceeds both diameters.
        /// </summary>
        private DatenTchMillPlusG633 erzeugeDatenG633(MessWerkzeug messTool, bool isNPV)
        {
            DatenTchMillPlusG633 datenG633 = new DatenTchMillPlusG633();
            double diameter1 = 0, diameter2 = 0;

            VISIPoint centerPoint1, centerPoint2;
            // The trailing arguments of the first pick are null, null and true; the second pick
            // fills the first two from this result.
            List<MesspunktVisi> punktListe = myPicker.PickDatenBohrung_ErzeugeTaster(messTool.myTaster,datenG633, out centerPoint1, out diameter1,null,null,true).ToList();
            try
            {
                // The surface Z is multiplied by 0.001, the inverse of the 1000 output factor,
                // before being passed back to the picker.
                punktListe.AddRange(myPicker.PickDatenBohrung_ErzeugeTaster(messTool.myTaster, datenG633, out centerPoint2, out diameter2, (punktListe[0].Z_FlächenPunktRelInMillimeter * 0.001), punktListe[0].Werkstueck, true));
            }
            catch (Exception ex)
            {
                // Each deletion has its own try/catch, so one failing deletion neither stops the
                // rest nor replaces the original exception.
                foreach (var item in punktListe)
                {
                    try
                    {
                        item.deleteTaster();
                    }
                    catch { }

                }
                throw ex;
            }

            datenG633.Messpunkte = punktListe.ToList();
            // Start and second positions come directly from the bore centres, scaled and rounded,
            // but without the workplane transform used by the surface cycles.
            datenG633.X = (Math.Round(centerPoint1.X * 1000, globalConfigSystem.AnzahlKommastellenBeiMilimeter));
            datenG633.Y = (Math.Round(centerPoint1.Y * 1000, globalConfigSystem.AnzahlKommastellenBeiMilimeter));
            datenG633.Z = (Math.Round(centerPoint1.Z * 1000, globalConfigSystem.AnzahlKommastellenBeiMilimeter));
            datenG633.X1 = (Math.Round(centerPoint2.X * 1000, globalConfigSystem.AnzahlKommastellenBeiMilimeter));
            datenG633.Y1 = (Math.Round(centerPoint2.Y * 1000, globalConfigSystem.AnzahlKommastellenBeiMilimeter));
            datenG633.Z1 = (Math.Round(centerPoint2.Z * 1000, globalConfigSystem.AnzahlKommastellenBeiMilimeter));

            // The smaller Z marks the deeper surface and therefore the larger clearance; for
            // example, Zmax 50 with Z 20 and 15 gives zMin 35 and L2 135 at safety 100.
            double zMaxOfPlanes = Math.Min(punktListe[0].Z_FlächenPunktRelInMillimeter, punktListe[1].Z_FlächenPunktRelInMillimeter);
            double zMin = punktListe[0].Werkstueck.Zmax - zMaxOfPlanes;
            datenG633.L2 = zMin + CurrentSicherheitsAbstand;

            datenG633.I5 = 0;
            datenG633.O3 =  (Config.globalConfigMillPlusG633.O3);
            // NPV uses I5 = 2 and the XY angle between elements 0 and 1, computed as in G620.
            if (isNPV)
            {
                datenG633.I5 = 2;
                Vektor visi1 = new Vektor(1, 0, 0);
                Vektor visi2 = new Vektor(punktListe[1].X_FlächenPunktRelInMillimeter - punktListe[0].X_FlächenPunktRelInMillimeter, punktListe[1].Y_FlächenPunktRelInMillimeter - punktListe[0].Y_FlächenPunktRelInMillimeter, 0);
                double winkel = Vektor.getWinkelVectVect(visi1, visi2);
                datenG633.A1 = (winkel);
            }

            // C1 grows in steps of 5 until it is greater than both diameters in millimetres; for
            // example, C1 20 with diameters 0.022 and 0.018 becomes 25. The raised value is
            // written back to Config.globalConfigMillPlusG633, so later calls start from it and it
            // is never lowered here.
            while (Config.globalConfigMillPlusG633.C1 <= (diameter1 * 1000) || Config.globalConfigMillPlusG633.C1 <= (diameter2 * 1000))
            {
                Config.globalConfigMillPlusG633.C1 += 5;
            }
            datenG633.C1 = Config.globalConfigMillPlusG633.C1;
            datenG633.F2 = Config.globalConfigMillPlus.F2;
            return datenG633;
        }
        /// <summary>
        /// Builds G634 data from four picked bores, following the G633 pattern. Each later pick
        /// reuses the first result's surface Z and workpiece, and all probes are deleted if any
        /// pick fails. L2 uses the lowest of four surface heights, and NPV stores the mean of the
        /// four centres.
        /// </summary>
        private DatenTchMillPlusG634 erzeugeDatenG634(MessWerkzeug messTool, bool isNPV)
        {
            DatenTchMillPlusG634 datenG634 = new DatenTchMillPlusG634();
            double diameter1 = 0, diameter2 = 0, diameter3 = 0, diameter4 = 0;

            VISIPoint centerPoint1, centerPoint2, centerPoint3, centerPoint4;
            // default(double?) is null, so this first call passes the same trailing arguments as
            // the first call in G633.
            List<MesspunktVisi> punktListe = myPicker.PickDatenBohrung_ErzeugeTaster(messTool.myTaster,datenG634, out centerPoint1, out diameter1, default(double?),null, true).ToList();
            try
            {
                punktListe.AddRange(myPicker.PickDatenBohrung_ErzeugeTaster(messTool.myTaster,datenG634, out centerPoint2, out diameter2, (punktListe[0].Z_FlächenPunktRelInMillimeter * 0.001), punktListe[0].Werkstueck, true));
                punktListe.AddRange(myPicker.PickDatenBohrung_ErzeugeTaster(messTool.myTaster,datenG634, out centerPoint3, out diameter3, (punktListe[0].Z_FlächenPunktRelInMillimeter * 0.001), punktListe[0].Werkstueck, true));
                punktListe.AddRange(myPicker.PickDatenBohrung_ErzeugeTaster(messTool.myTaster,datenG634, out centerPoint4, out diameter4, (punktListe[0].Z_FlächenPunktRelInMillimeter * 0.001), punktListe[0].Werkstueck, true));
            }
            catch (Exception ex)
            {
                foreach (var item in punktListe)
                {
                    try
                    {
                        item.deleteTaster();

                    }
                    catch { }
                }
                throw ex;
            }

            // Unlike G633, the list itself is stored here, not a ToList copy.
            datenG634.Messpunkte = punktListe;
            datenG634.X = (Math.Round((centerPoint1.X) * 1000, globalConfigSystem.AnzahlKommastellenBeiMilimeter));
            datenG634.Y = (Math.Round((centerPoint1.Y) * 1000, globalConfigSystem.AnzahlKommastellenBeiMilimeter));
            datenG634.Z = (Math.Round((centerPoint1.Z) * 1000, globalConfigSystem.AnzahlKommastellenBeiMilimeter));

            datenG634.X1 = (Math.Round((centerPoint2.X) * 1000, globalConfigSystem.AnzahlKommastellenBeiMilimeter));
            datenG634.Y1 = (Math.Round((centerPoint2.Y) * 1000, globalConfigSystem.AnzahlKommastellenBeiMilimeter));
            datenG634.Z1 = (Math.Round((centerPoint2.Z) * 1000, globalConfigSystem.AnzahlKommastellenBeiMilimeter));

            datenG634.X2 = (Math.Round((centerPoint3.X) * 1000, globalConfigSystem.AnzahlKommastellenBeiMilimeter));
            datenG634.Y2 = (Math.Round((centerPoint3.Y) * 1000, globalConfigSystem.AnzahlKommastellenBeiMilimeter));
            datenG634.Z2 = (Math.Round((centerPoint3.Z) * 1000, globalConfigSystem.AnzahlKommastellenBeiMilimeter));

            datenG634.X3 = (Math.Round((centerPoint4.X) * 1000, globalConfigSystem.AnzahlKommastellenBeiMilimeter));
            datenG634.Y3 = (Math.Round((centerPoint4.Y) * 1000, globalConfigSystem.AnzahlKommastellenBeiMilimeter));
            datenG634.Z3 = (Math.Round((centerPoint4.Z) * 1000, globalConfigSystem.AnzahlKommastellenBeiMilimeter));

            // The minimum over elements 0 to 3 selects the deepest surface height for the
            // clearance calculation.
            double zMaxOfPlanes = Math.Min(punktListe[0].Z_FlächenPunktRelInMillimeter, punktListe[1].Z_FlächenPunktRelInMillimeter); ;
            zMaxOfPlanes = Math.Min(zMaxOfPlanes, punktListe[2].Z_FlächenPunktRelInMillimeter);
            zMaxOfPlanes = Math.Min(zMaxOfPlanes, punktListe[3].Z_FlächenPunktRelInMillimeter);

            double zMin = punktListe[0].Werkstueck.Zmax - zMaxOfPlanes;
            datenG634.L2 = zMin + CurrentSicherheitsAbstand;

            datenG634.O1 =  (Config.globalConfigMillPlusG634.O1);
            datenG634.O2 =  (Config.globalConfigMillPlusG634.O2);
            datenG634.I5 = 0;
            if (isNPV)
            {
                datenG634.I5 = 1;
                // The NPV centre averages the already rounded centre coordinates, and the average
                // is not rounded again; for example, X 0, 100, 100, 0 give X4 = 50.
                double x4 = (datenG634.X + datenG634.X1+datenG634.X2+datenG634.X3)/4;
                datenG634.X4 = (x4);
                double y4 = (datenG634.Y + datenG634.Y1 + datenG634.Y2 + datenG634.Y3) / 4;
                datenG634.Y4 = (y4);
                datenG634.Z4 = (0);
            }

            // Same step-of-5 raise as in G633, here until C1 exceeds all four diameters in
            // millimetres, written back to the G634 configuration.
            while (Config.globalConfigMillPlusG634.C1 <= (diameter1 * 1000) || Config.globalConfigMillPlusG634.C1 <= (diameter2 * 1000) || Config.globalConfigMillPlusG634.C1 <= (diameter3 * 1000) || Config.globalConfigMillPlusG634.C1 <= (diameter4 * 1000))
            {
                Config.globalConfigMillPlusG634.C1 += 5;
            }
            datenG634.C1 = Config.globalConfigMillPlusG634.C1;
            datenG634.F2 = Config.globalConfigMillPlus.F2;
            return datenG634;
        }



        /// <summary>
        /// Accepts a point only if each normal component is 0 or has magnitude 1, with Z allowed
        /// only as 0 or +1. So (1,0,0) and (0,0,1) pass, while (0.7,0.7,0) and (0,0,-1) fail. A
        /// normal with several ±1 components, such as (1,1,0), also passes, and an empty array
        /// returns true.
        /// </summary>
        private bool prüfe_AchsparallelesAnfahren(MesspunktVisi[] visiPunkteDaten)
        {
            foreach (var x in visiPunkteDaten)
            {
                if (x.X_NormVector_Rel != 0 && Math.Abs(x.X_NormVector_Rel) != 1)
                    return false;
                if (x.Y_NormVector_Rel != 0 && Math.Abs(x.Y_NormVector_Rel) != 1)
                    return false;
                if (x.Z_NormVector_Rel != 0 && (x.Z_NormVector_Rel) != 1)
                    return false;
            }
            return true;
        }

        /// <summary>
        /// Compares components for exact equality with no tolerance, so 0.9999 and 1 count as
        /// different.
        /// </summary>
        private bool prüfe_NormVektorenAufGleicheRichtung(MesspunktVisi messpunktVisi1, MesspunktVisi messpunktVisi2)
        {
            if (messpunktVisi1.X_NormVector_Rel != messpunktVisi2.X_NormVector_Rel)
                return false;
            if (messpunktVisi1.Y_NormVector_Rel != messpunktVisi2.Y_NormVector_Rel)
                return false;
            if (messpunktVisi1.Z_NormVector_Rel != messpunktVisi2.Z_NormVector_Rel)
                return false;
            return true;
        }
        /// <summary>
        /// Returns false if either normal has a Z component. Otherwise a ±1 X on the first normal
        /// needs a ±1 Y on the second, and vice versa. A first normal with neither X nor Y equal to
        /// ±1, such as (0,0,0), passes whatever XY the second has.
        /// </summary>
        private bool prüfe_NormVektorenAuf90GradWinkel_XY(MesspunktVisi messpunktVisi1, MesspunktVisi messpunktVisi2)
        {
            if (messpunktVisi1.Z_NormVector_Rel != 0 || messpunktVisi2.Z_NormVector_Rel != 0)
                return false;
            if (Math.Abs(messpunktVisi1.X_NormVector_Rel) == 1 && Math.Abs(messpunktVisi2.Y_NormVector_Rel) != 1)
                return false;
            if (Math.Abs(messpunktVisi1.Y_NormVector_Rel) == 1 && Math.Abs(messpunktVisi2.X_NormVector_Rel) != 1)
                return false;
            return true;
        }

        /// <summary>
        /// True only when every component of the second normal is the exact negation of the first,
        /// as with (1,0,0) and (-1,0,0); zero components must be zero in both.
        /// </summary>
        private bool prüfe_NormVektorenAufEntgegengesetzteRichtung(MesspunktVisi messpunktVisi1, MesspunktVisi messpunktVisi2)
        {
            if (messpunktVisi1.X_NormVector_Rel != messpunktVisi2.X_NormVector_Rel * -1)
                return false;
            if (messpunktVisi1.Y_NormVector_Rel != messpunktVisi2.Y_NormVector_Rel * -1)
                return false;
            if (messpunktVisi1.Z_NormVector_Rel != messpunktVisi2.Z_NormVector_Rel * -1)
                return false;
            return true;
        }
    }
}
