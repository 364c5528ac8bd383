/*
 * Turns a clicked menu entry into a Sinumerik probe measurement record. erzeugeDaten first stores
 * the approach distance and safety distance on both this factory and its shared VISIDatenPicker.
 * It then matches the menu header text and hands off to one builder per pattern. Each builder asks
 * the picker for probe points and copies them into the record's Messpunkte. It then derives
 * S-parameters (S_SETVAL, S_MA, S_MD, S_ID, S_FA and others) from point coordinates and normal
 * vectors. The builders read the stored distances from fields, so erzeugeDaten must run before
 * them, and rounded values use the configured count of millimetre decimals.
 */
using DatenModell;
using ZENLELIN.BaseGeo;
using System;
using System.Linq;
using LandeVan.DatenImpl;
using LandeVan.Modell;
using VISICAD;

namespace LandeVan
{
    /// <summary>
    /// Holds one picker for its lifetime, so picker settings such as quick selection and the
    /// distances carry over from one erzeugeDaten call to the next.
    /// </summary>
    class DatenFactorySinumerik
    {
        #region Felder

        /// <summary>
        /// Set on every erzeugeDaten call and copied into S_FA by each builder; it keeps the last
        /// call's value between calls.
        /// </summary>
        private double CurrentAnfahrweg; // mm
        /// <summary>
        /// Starts at 100 until the first erzeugeDaten call overwrites it. Only the 998 angle
        /// builder reads it, and only inside its HatSchutzzone branches.
        /// </summary>
        private double CurrentSicherheitsAbstand = 100; // mm
        /// <summary>
        /// Shared by all builders. The distances written into it by erzeugeDaten shape how it
        /// generates probe points.
        /// </summary>
        VISIDatenPicker myPicker = new VISIDatenPicker();
        /// <summary>
        /// Read once when the factory is built, so later changes to the configured decimals do not
        /// reach an existing instance. Used as the digit count for every Math.Round below.
        /// </summary>
        int decimals = globalConfigSystem.AnzahlKommastellenBeiMilimeter;

        #endregion Felder

        #region Konstruktoren

        public DatenFactorySinumerik()
        {
        
        }

        #endregion Konstruktoren

        #region öffentliche Methoden

        /// <summary>
        /// Passes the flag straight to the picker, so it affects every later pick made through this
        /// factory.
        /// </summary>
        public void setPicker_SchnellselektionEin(bool aktiv)
        {
            myPicker.SchnellSelektion_Aktiv = aktiv;

        }

        /// <summary>
        /// Both distances are written to the fields and to the picker before any picking starts, so
        /// the builders and the picker see the same values. The header is turned into a string and
        /// tested against fixed substrings in order, and the first match wins. When nothing
        /// matches, the method returns null without touching the picker.
        /// </summary>
        public IDatenTchProbe erzeugeDaten(System.Windows.Controls.MenuItem senderMI, LandeVan.Modell.MessWerkzeug messTool, double anfahrweg, double sicherheitsAbstand)
        {
            CurrentAnfahrweg = anfahrweg;
            myPicker.CurrentAnfahrweg = anfahrweg;

            CurrentSicherheitsAbstand = sicherheitsAbstand;
            myPicker.CurrentSicherheitsAbstand = sicherheitsAbstand;

            //Grobprüfung für Sonderfälle
            bool isNPV = false;
            // The "- NV" marker is checked separately from the pattern, so any builder can receive
            // isNPV true; it is simply copied into the record's IsNPV.
            if (senderMI.Header.ToString().Contains("- NV"))
            {
                isNPV = true;
            }

            //Standardmessfälle durch Tabsheader erkennen:
            if (senderMI.Header.ToString().Contains("977 BOHRUNG"))
            {
                // "977 2 BOHRUNGEN - NV" does not contain "977 BOHRUNG", because "2 " sits in
                // between. That header therefore passes this test and reaches the EndsWith branch
                // further down.
                return createCircularBore977(messTool, isNPV);
            }
            else if (senderMI.Header.ToString().Contains("977 WELLE"))
            {
                return createCircularBoss977(messTool, isNPV);
            }
            else if (senderMI.Header.ToString().Contains("977 STEG XY"))
            {
                return createWebXY977(messTool, isNPV);
            }
            else if (senderMI.Header.ToString().Contains("977 NUT XY"))
            {
                return createGrooveXY977(messTool, isNPV);
            }
            else if (senderMI.Header.ToString().Contains("977 RECHTECK AUSSEN"))
            {
                return createRectangularBoss977(messTool, isNPV);
            }
            else if (senderMI.Header.ToString().Contains("977 RECHTECK INNEN"))
            {
                return createRectangularBore977(messTool, isNPV);
            }
            else if (senderMI.Header.ToString().Contains("978 FLAECHENPUNKT XYZ"))
            {
                return createKoordinateOnSurface978(messTool, isNPV);
            }
            else if (senderMI.Header.ToString().Contains("998 WINKEL"))
            {
                return createAngleMeasurement998(messTool, isNPV);
            }
            else if (senderMI.Header.ToString().EndsWith("977 2 BOHRUNGEN - NV"))
            {
                return createCircularFrom2Bore977NV(messTool, isNPV);
            }
            else if (senderMI.Header.ToString().Contains("979 KREISSEGMENT INNEN"))
            {
                return createCircularInnerSegment(messTool, isNPV);
            }
            else if (senderMI.Header.ToString().Contains("979 KREISSEGMENT AUSSEN"))
            {
                return createCircularOuterSegment(messTool, isNPV);
            }
            return null;
        }

        #endregion öffentliche Methoden

        #region private Methoden

        /// <summary>
        /// Builds two bore records and joins their points. The first bore goes through the normal
        /// single-bore builder, including its own pick. The second pick receives the first bore's
        /// centre Z divided by 1000, back into picker units, and the first point's Werkstueck, so
        /// both bores are measured at the same height on the same workpiece.
        /// </summary>
        private DatenTchSinu977_From2CircularBoreNV createCircularFrom2Bore977NV(LandeVan.Modell.MessWerkzeug messTool, bool isNPV)
        {
            var datenBohrung977 = new DatenTchSinu977_From2CircularBoreNV();

            // Runs the full single-bore path, which fills Messpunkte, centre, S_SETVAL, S_ID and
            // S_FA of the first bore. Messpunkte[0] on the next call depends on that pick having
            // returned at least one point.
            datenBohrung977.daten_Bohr1 = createCircularBore977(messTool, isNPV);

            datenBohrung977.daten_Bohr2.MVAR_Mode = MVAR_Basicmodes.BOHRUNG;

            #region Messung Bohrung
            //Bohrung vermessen

            VISIPoint x2;
            double durchmesserD2;
            // The picker writes into daten_Bohr2 while generating the probe, so MVAR_Mode must be
            // set beforehand. It returns the centre and the out value used for S_SETVAL.
            var ziel1Messpunkte = myPicker.PickDatenBohrung_ErzeugeTaster(messTool.myTaster, datenBohrung977.daten_Bohr2, out x2, out durchmesserD2, datenBohrung977.daten_Bohr1.Z_Mitte_mm / 1000, datenBohrung977.daten_Bohr1.Messpunkte[0].Werkstueck);

            datenBohrung977.daten_Bohr2.Messpunkte = ziel1Messpunkte.ToList();

            // Picker coordinates are scaled by 1000 into the millimetre fields. For example, X
            // 0.125 becomes 125.
            datenBohrung977.daten_Bohr2.X_Mitte_mm = x2.X * 1000;
            datenBohrung977.daten_Bohr2.Y_Mitte_mm = x2.Y * 1000;
            datenBohrung977.daten_Bohr2.Z_Mitte_mm = x2.Z * 1000;
            // The out value times 1000 times 2 becomes the set value. For example, 0.01 becomes
            // 20.
            datenBohrung977.daten_Bohr2.S_SETVAL = durchmesserD2 * 1000 * 2;
            datenBohrung977.daten_Bohr2.IsNPV = isNPV;
            // Fixed at 0 for the second bore; no HatSchutzzone check is made here, unlike the
            // single-bore builder.
            datenBohrung977.daten_Bohr2.S_ID = 0;

            #endregion Messung Bohrung
            //gemeineigenschaften:

            datenBohrung977.daten_Bohr2.S_FA = CurrentAnfahrweg;
            // The combined point list holds the first bore's points first, then the second's, so
            // an index below the first bore's count always refers to bore one.
            datenBohrung977.Messpunkte = datenBohrung977.daten_Bohr1.Messpunkte.Concat(datenBohrung977.daten_Bohr2.Messpunkte).ToList();
            return datenBohrung977;
        }

        /// <summary>
        /// Groove across X or Y from two probe points. The picker is asked for 2 points with the
        /// flag true. Direction and width both come from points 0 and 1, so the method needs at
        /// least two returned points.
        /// </summary>
        private DatenTchSinu977 createGrooveXY977(LandeVan.Modell.MessWerkzeug messTool, bool isNPV)
        {
            var datenNut977 = new DatenTchSinu977();
            datenNut977.MVAR_Mode = MVAR_Basicmodes.NUT;

            #region messung
            var visiPunkteDaten = myPicker.PickPunkteGeprüft_RechteckNut_MittigGegenüber(messTool.myTaster, 2, true);
            #endregion messung

            datenNut977.Messpunkte = visiPunkteDaten.ToList();

            #region S-Parameterberechnung
            datenNut977.IsNPV = isNPV;


            // The axis is taken from the first point's normal. A strictly larger X component
            // selects axis 1; a tie or a larger Y component selects axis 2.
            if (Math.Abs(visiPunkteDaten[0].X_NormVector_Rel) > Math.Abs(visiPunkteDaten[0].Y_NormVector_Rel))
            {
                //Nut in X-Richtung ausgerichtet
                datenNut977.S_MA = 1;
                // The width is the absolute X distance between the two surface points. For
                // example, 10.0 and 35.456 with 2 decimals give 25.46.
                datenNut977.S_SETVAL = Math.Round(Math.Abs(visiPunkteDaten[1].X_FlächenPunktRelInMillimeter - visiPunkteDaten[0].X_FlächenPunktRelInMillimeter), decimals);
            }
            else
            {
                //Nut in Y-Richtung ausgerichtet
                datenNut977.S_MA = 2;
                datenNut977.S_SETVAL = Math.Round(Math.Abs(visiPunkteDaten[1].Y_FlächenPunktRelInMillimeter - visiPunkteDaten[0].Y_FlächenPunktRelInMillimeter), decimals);


            }
            // S_ID defaults to 0 and gets a height value only when the new record reports
            // HatSchutzzone.
            datenNut977.S_ID = 0;
            if (datenNut977.HatSchutzzone)
            {
                // Adds the depth of the first point below the workpiece top to its
                // SicherheitsEbene. For example, SicherheitsEbene 5, Zmax 50 and point Z 40 give
                // 15.
                datenNut977.S_ID =
                 visiPunkteDaten[0].SicherheitsEbene + (visiPunkteDaten[0].Werkstueck.Zmax -
                         visiPunkteDaten[0].Z_FlächenPunktRelInMillimeter) /*differenz zur OBERfläche>0*/;
            }

            datenNut977.S_FA = CurrentAnfahrweg;
            #endregion sberechnung

            return datenNut977;
        }

        /// <summary>
        /// Web measurement, built like the groove: 2 points, axis chosen from the first normal, and
        /// width from the distance of the two points along that axis.
        /// </summary>
        private DatenTchSinu977 createWebXY977(LandeVan.Modell.MessWerkzeug messTool, bool isNPV)
        {
            var datenSteg977 = new DatenTchSinu977();
            datenSteg977.MVAR_Mode = MVAR_Basicmodes.STEG;

            #region messung
            var visiPunkteDaten = myPicker.PickPunkteGeprüft_RechteckNut_MittigGegenüber(messTool.myTaster, 2, true);
            #endregion messung

            datenSteg977.Messpunkte = visiPunkteDaten.ToList();

            #region S-Parameterberechnung
            datenSteg977.IsNPV = isNPV;


            if (Math.Abs(visiPunkteDaten[0].X_NormVector_Rel) > Math.Abs(visiPunkteDaten[0].Y_NormVector_Rel))
            {
                //Steg in X-Richtung ausgerichtet
                datenSteg977.S_MA = 1;
                datenSteg977.S_SETVAL = Math.Round(Math.Abs(visiPunkteDaten[1].X_FlächenPunktRelInMillimeter - visiPunkteDaten[0].X_FlächenPunktRelInMillimeter), decimals);
            }
            else
            {
                //Steg in Y-Richtung ausgerichtet
                datenSteg977.S_MA = 2;
                datenSteg977.S_SETVAL = Math.Round(Math.Abs(visiPunkteDaten[1].Y_FlächenPunktRelInMillimeter - visiPunkteDaten[0].Y_FlächenPunktRelInMillimeter), decimals);


            }


            // Unlike the groove, S_ID is always set here, whatever HatSchutzzone says:
            // SicherheitsEbene plus Zmax minus the first point's Z.
            datenSteg977.S_ID = visiPunkteDaten[0].SicherheitsEbene + (visiPunkteDaten[0].Werkstueck.Zmax -
                      visiPunkteDaten[0].Z_FlächenPunktRelInMillimeter) /*differenz zur OBERfläche>0*/;
            datenSteg977.S_FA = CurrentAnfahrweg;
            #endregion sberechnung

            return datenSteg977;
        }

        /// <summary>
        /// Circular boss: the picker produces the points together with a centre and an out value,
        /// and the builder stores them scaled to millimetres.
        /// </summary>
        private DatenTchSinu977_Circular createCircularBoss977(LandeVan.Modell.MessWerkzeug messTool, bool isNPV)
        {
            var daten977Circu = new DatenTchSinu977_Circular();
            daten977Circu.MVAR_Mode = MVAR_Basicmodes.ZAPFEN;

            #region messung

            VISIPoint x2;
            double x3;
            // The record is passed in, so the picker can use its MVAR_Mode, set to ZAPFEN above,
            // while creating the probe.
            var visiPunkteDaten = myPicker.PickDatenZapfen_ErzeugeTaster(messTool.myTaster, daten977Circu, out x2, out x3);

            daten977Circu.Messpunkte = visiPunkteDaten.ToList();

            daten977Circu.X_Mitte_mm = x2.X * 1000;
            daten977Circu.Y_Mitte_mm = x2.Y * 1000;
            daten977Circu.Z_Mitte_mm = x2.Z * 1000;
            // The out value times 2000 is stored unrounded. For example, 0.0125 gives 25.
            daten977Circu.S_SETVAL = x3 * 1000 * 2;
            #endregion messung

            daten977Circu.IsNPV = isNPV;
            // Always set from the first returned point, so at least one point is required.
            daten977Circu.S_ID = visiPunkteDaten[0].SicherheitsEbene + (visiPunkteDaten[0].Werkstueck.Zmax -
                      visiPunkteDaten[0].Z_FlächenPunktRelInMillimeter) /*differenz zur OBERfläche>0*/;
            daten977Circu.S_FA = CurrentAnfahrweg;

            return daten977Circu;
        }

        /// <summary>
        /// Circular bore, reused by the two-bore builder as its first half. The centre and set
        /// value are stored unrounded. S_ID stays 0 unless the record reports HatSchutzzone.
        /// </summary>
        private DatenTchSinu977_Circular createCircularBore977(LandeVan.Modell.MessWerkzeug messTool, bool isNPV)
        {
            var daten977Circu = new DatenTchSinu977_Circular();
            daten977Circu.MVAR_Mode = MVAR_Basicmodes.BOHRUNG;

            #region messung

            VISIPoint x2;
            double durchmesserD;
            var visiPunkteDaten = myPicker.PickDatenBohrung_ErzeugeTaster(messTool.myTaster, daten977Circu, out x2, out durchmesserD);

            daten977Circu.Messpunkte = visiPunkteDaten.ToList();

            daten977Circu.X_Mitte_mm = x2.X * 1000;
            daten977Circu.Y_Mitte_mm = x2.Y * 1000;
            daten977Circu.Z_Mitte_mm = x2.Z * 1000;
            // Out value × 1000 × 2. For example, 0.004 gives 8.
            daten977Circu.S_SETVAL = durchmesserD * 1000 * 2;
            #endregion messung

            daten977Circu.IsNPV = isNPV;


            daten977Circu.S_ID = 0;
            if (daten977Circu.HatSchutzzone)
            {
                daten977Circu.S_ID =
                 visiPunkteDaten[0].SicherheitsEbene + (visiPunkteDaten[0].Werkstueck.Zmax -
                         visiPunkteDaten[0].Z_FlächenPunktRelInMillimeter) /*differenz zur OBERfläche>0*/;
            }

            daten977Circu.S_FA = CurrentAnfahrweg;

            return daten977Circu;
        }

        /// <summary>
        /// Outer circle segment from two picked points. The centre goes to S_CPA and S_CPO, and the
        /// set value is rounded to the configured decimals. No S_ID is set.
        /// </summary>
        private DatenTchSinu979 createCircularOuterSegment(LandeVan.Modell.MessWerkzeug messTool, bool isNPV)
        {
            var datenSinu979 = new DatenTchSinu979();
            // Adds 2 to whatever S_MVAR the new record starts with; the inner segment adds 1
            // instead. This is the only difference in the record besides the picker method.
            datenSinu979.S_MVAR += 2;

            #region messung

            VISIPoint x2;
            double x3;
            var visiPunkteDaten = myPicker.PickDatenZapfenSegment_2Punkte_ErzeugeTaster(messTool.myTaster, datenSinu979, out x2, out x3);

            datenSinu979.Messpunkte = visiPunkteDaten.ToList();

            // X goes to S_CPA and Y to S_CPO. For example, X 0.03217 with 2 decimals becomes
            // 32.17.
            datenSinu979.S_CPA = Math.Round(x2.X * 1000, decimals);
            datenSinu979.S_CPO = Math.Round(x2.Y * 1000, decimals);
            datenSinu979.S_SETVAL = Math.Round(x3 * 1000 * 2, decimals);
            #endregion messung

            datenSinu979.IsNPV = isNPV;
            datenSinu979.S_FA = CurrentAnfahrweg;

            return datenSinu979;
        }

        /// <summary>
        /// Inner counterpart of the outer segment. It uses the bore-segment pick and adds 1 to
        /// S_MVAR; the scaling and rounding are the same.
        /// </summary>
        private DatenTchSinu979 createCircularInnerSegment(LandeVan.Modell.MessWerkzeug messTool, bool isNPV)
        {
            var datenSinu979 = new DatenTchSinu979();
            datenSinu979.S_MVAR += 1;
            #region messung

            VISIPoint x2;
            double x3;
            var visiPunkteDaten = myPicker.PickDatenBohrungSegment_2Punkte_ErzeugeTaster(messTool.myTaster, datenSinu979, out x2, out x3);

            datenSinu979.Messpunkte = visiPunkteDaten.ToList();

            datenSinu979.S_CPA = Math.Round(x2.X * 1000, decimals);
            datenSinu979.S_CPO = Math.Round(x2.Y * 1000, decimals);
            datenSinu979.S_SETVAL = Math.Round(x3 * 1000 * 2, decimals);
            #endregion messung

            datenSinu979.IsNPV = isNPV;
            datenSinu979.S_FA = CurrentAnfahrweg;


            return datenSinu979;
        }

        /// <summary>
        /// Inner rectangle from 4 points, with the picker flag false. The code reads points 0 and 2
        /// as opposite across X and points 1 and 3 as opposite across Y, so it relies on the picker
        /// returning them in that order.
        /// </summary>
        private DatenTchSinu977 createRectangularBore977(LandeVan.Modell.MessWerkzeug messTool, bool isNPV)
        {
            var datenRechtI977 = new DatenTchSinu977();
            datenRechtI977.MVAR_Mode = MVAR_Basicmodes.RECHTECK_INNEN;

            #region messung
            var visiPunkteDaten = myPicker.PickPunkteGeprüft_RechteckNut_MittigGegenüber(messTool.myTaster, 4, false);
            #endregion messung

            datenRechtI977.Messpunkte = visiPunkteDaten.ToList();

            #region S-Parameterberechnung
            datenRechtI977.IsNPV = isNPV;

            // S_SETV0 is the X extent between points 0 and 2. For example, X 0 and 40.004 with 2
            // decimals give 40.
            datenRechtI977.S_SETV0 = Math.Round(Math.Abs(visiPunkteDaten[2].X_FlächenPunktRelInMillimeter - visiPunkteDaten[0].X_FlächenPunktRelInMillimeter), decimals);
            // S_SETV1 is the Y extent between points 1 and 3, rounded the same way.
            datenRechtI977.S_SETV1 = Math.Round(Math.Abs(visiPunkteDaten[3].Y_FlächenPunktRelInMillimeter - visiPunkteDaten[1].Y_FlächenPunktRelInMillimeter), decimals);

            datenRechtI977.S_ID = 0;
            // As in the bore and groove builders, the height term goes into S_ID only when the
            // record reports HatSchutzzone.
            if (datenRechtI977.HatSchutzzone)
            {
                datenRechtI977.S_ID =
                 visiPunkteDaten[0].SicherheitsEbene + (visiPunkteDaten[0].Werkstueck.Zmax -
                         visiPunkteDaten[0].Z_FlächenPunktRelInMillimeter) /*differenz zur OBERfläche>0*/;
            }
            datenRechtI977.S_FA = CurrentAnfahrweg;
            #endregion sberechnung

            return datenRechtI977;
        }

        /// <summary>
        /// Outer rectangle, identical to the inner one apart from the picker flag true, the mode
        /// and an S_ID that is always set.
        /// </summary>
        private DatenTchSinu977 createRectangularBoss977(LandeVan.Modell.MessWerkzeug messTool, bool isNPV)
        {
            var dataRechtA = new DatenTchSinu977();
            dataRechtA.MVAR_Mode = MVAR_Basicmodes.RECHTECK_AUSSEN;

            #region messung
            var visiPunkteDaten = myPicker.PickPunkteGeprüft_RechteckNut_MittigGegenüber(messTool.myTaster, 4, true);
            #endregion messung

            dataRechtA.Messpunkte = visiPunkteDaten.ToList();

            #region S-Parameterberechnung
            dataRechtA.IsNPV = isNPV;

            dataRechtA.S_SETV0 = Math.Round(Math.Abs(visiPunkteDaten[2].X_FlächenPunktRelInMillimeter - visiPunkteDaten[0].X_FlächenPunktRelInMillimeter), decimals);
            dataRechtA.S_SETV1 = Math.Round(Math.Abs(visiPunkteDaten[3].Y_FlächenPunktRelInMillimeter - visiPunkteDaten[1].Y_FlächenPunktRelInMillimeter), decimals);

            dataRechtA.S_ID = visiPunkteDaten[0].SicherheitsEbene + (visiPunkteDaten[0].Werkstueck.Zmax -
                      visiPunkteDaten[0].Z_FlächenPunktRelInMillimeter) /*differenz zur OBERfläche>0*/;

            dataRechtA.S_FA = CurrentAnfahrweg;
            #endregion sberechnung

            return dataRechtA;
        }

        /// <summary>
        /// 978 Messung
        /// </summary>
        /// <param name="messTool"></param>
        /// <param name="isNPV"></param>
        /// <returns></returns>
        private DatenTchSinu978_pointSurface createKoordinateOnSurface978(LandeVan.Modell.MessWerkzeug messTool, bool isNPV)
        {

            // Single surface point: one picked point gives the axis (S_MA), the coordinate on that
            // axis (S_SETVAL) and the direction (S_MD).
            var data978Point = new DatenTchSinu978_pointSurface();
            #region messung
            // Asks for exactly 1 point with flag false; only index 0 is read afterwards.
            var visiPunkteDaten = myPicker.PickEinzelPunkte_ErzeugeTaster(messTool.myTaster, 1, false);

            #endregion messung


            data978Point.Messpunkte = visiPunkteDaten.ToList();



            #region S-Parameterberechnung
            data978Point.IsNPV = isNPV;

            // Z wins only if its normal component is strictly larger than both others. On a tie
            // the test falls through to X against Y, and an X–Y tie ends in the Y branch. For
            // example, normal (0.6, 0.6, 0.5) gives S_MA 2.
            if (Math.Abs(visiPunkteDaten[0].Z_NormVector_Rel) >
                Math.Abs(visiPunkteDaten[0].X_NormVector_Rel) &&
                Math.Abs(visiPunkteDaten[0].Z_NormVector_Rel) >
                Math.Abs(visiPunkteDaten[0].Y_NormVector_Rel))
            {
                /*Fläche in Z-Richtung orientiert*/
                data978Point.S_MA = 3;
                data978Point.S_SETVAL = Math.Round(visiPunkteDaten[0].Z_FlächenPunktRelInMillimeter, decimals);
                // S_MD is 1 for a negative normal component and 2 otherwise, so an exact 0 also
                // gives 2. The same rule holds in each axis branch.
                if (visiPunkteDaten[0].Z_NormVector_Rel < 0)
                {
                    //zeigt in +Z-Richt
                    data978Point.S_MD = 1;
                }
                else
                {
                    //zeigt in -Z-Richt
                    data978Point.S_MD = 2;
                }
            }
            else if (Math.Abs(visiPunkteDaten[0].X_NormVector_Rel) >
                Math.Abs(visiPunkteDaten[0].Y_NormVector_Rel))
            {
                /*Fläche in X-Richtung orientiert*/
                data978Point.S_MA = 1;
                data978Point.S_SETVAL = Math.Round(visiPunkteDaten[0].X_FlächenPunktRelInMillimeter, decimals);
                if (visiPunkteDaten[0].X_NormVector_Rel < 0)
                {
                    //zeigt in +X-Richt
                    data978Point.S_MD = 1;
                }
                else
                {
                    //zeigt in -X-Richt
                    data978Point.S_MD = 2;
                }
            }
            else//es muss Y-Richtung sein.
            {
                /*Fläche in Y-Richtung orientiert*/
                data978Point.S_MA = 2;
                data978Point.S_SETVAL = Math.Round(visiPunkteDaten[0].Y_FlächenPunktRelInMillimeter, decimals);
                if (visiPunkteDaten[0].Y_NormVector_Rel < 0)
                {
                    //zeigt in +Y-Richt
                    data978Point.S_MD = 1;
                }
                else
                {
                    //zeigt in -Y-Richt
                    data978Point.S_MD = 2;
                }

            }

            data978Point.S_FA = CurrentAnfahrweg;
            #endregion sberechnung

            return data978Point;
        }


        /// <summary>
        /// Angle from two points probed at the same height. The surface axis and direction are
        /// chosen from the first point's normal, as in the 978 builder. S_ID takes the distance
        /// between the two points along a second axis. S_STA1 gets the signed angle of the line
        /// through both points against an axis reference.
        /// </summary>
        private DatenTchSinu998_Angle2Points createAngleMeasurement998(LandeVan.Modell.MessWerkzeug messTool, bool isNPV)
        {
            var datenAngle998 = new DatenTchSinu998_Angle2Points();

            #region messung
            // Requests 2 points while holding height; indices 0 and 1 are read below.
            var visiPunkteDaten = myPicker.PickEinzelPunkte_HalteHöhe_ErzeugeTaster(messTool.myTaster, 2, true);

            #endregion messung
            datenAngle998.Messpunkte = visiPunkteDaten.ToList();



            #region S-Parameterberechnung
            datenAngle998.IsNPV = isNPV;

            // Forced false on the record, so each S_SETV branch below reads this value just after
            // it is set.
            datenAngle998.HatSchutzzone = false;

            if (Math.Abs(visiPunkteDaten[0].Z_NormVector_Rel) >
                Math.Abs(visiPunkteDaten[0].X_NormVector_Rel) &&
                Math.Abs(visiPunkteDaten[0].Z_NormVector_Rel) >
                Math.Abs(visiPunkteDaten[0].Y_NormVector_Rel))
            {
                /*Fläche in Z-Richtung orientiert*/
                datenAngle998.S_MA = 301;
                datenAngle998.S_SETVAL = Math.Round(visiPunkteDaten[0].Z_FlächenPunktRelInMillimeter, decimals);
                if (datenAngle998.HatSchutzzone)
                {
                    datenAngle998.S_SETV = CurrentSicherheitsAbstand;
                }
                if (visiPunkteDaten[0].Z_NormVector_Rel < 0)
                {
                    //zeigt in +Z-Richt
                    datenAngle998.S_MD = 1;
                }
                else
                {
                    //zeigt in -Z-Richt
                    datenAngle998.S_MD = 2;
                }
                // For a Z-facing surface, S_ID is the X distance between the two points. For
                // example, X 12 and 42.5 give 30.5.
                datenAngle998.S_ID = Math.Round(Math.Abs(visiPunkteDaten[1].X_FlächenPunktRelInMillimeter - visiPunkteDaten[0].X_FlächenPunktRelInMillimeter), decimals);
            }
            else if (Math.Abs(visiPunkteDaten[0].X_NormVector_Rel) >
                Math.Abs(visiPunkteDaten[0].Y_NormVector_Rel))
            {
                /*Fläche in X-Richtung orientiert*/
                datenAngle998.S_MA = 201;
                datenAngle998.S_SETVAL = Math.Round(visiPunkteDaten[0].X_FlächenPunktRelInMillimeter, decimals);
                if (datenAngle998.HatSchutzzone)
                {
                    datenAngle998.S_SETV = CurrentSicherheitsAbstand;
                }
                if (visiPunkteDaten[0].X_NormVector_Rel < 0)
                {
                    //zeigt in +X-Richt
                    datenAngle998.S_MD = 1;
                }
                else
                {
                    //zeigt in -X-Richt
                    datenAngle998.S_MD = 2;
                }
                // For an X-facing surface, the spacing is measured along Y.
                datenAngle998.S_ID = Math.Round(Math.Abs(visiPunkteDaten[1].Y_FlächenPunktRelInMillimeter - visiPunkteDaten[0].Y_FlächenPunktRelInMillimeter), decimals);
            }
            else//es muss Y-Richtung sein.
            {
                /*Fläche in Y-Richtung orientiert*/
                datenAngle998.S_MA = 102;
                datenAngle998.S_SETVAL = Math.Round(visiPunkteDaten[0].Y_FlächenPunktRelInMillimeter, decimals);
                if (datenAngle998.HatSchutzzone)
                {
                    datenAngle998.S_SETV = CurrentSicherheitsAbstand;
                }
                if (visiPunkteDaten[0].Y_NormVector_Rel < 0)
                {
                    //zeigt in +Y-Richt
                    datenAngle998.S_MD = 1;
                }
                else
                {
                    //zeigt in -Y-Richt
                    datenAngle998.S_MD = 2;
                }
                // For a Y-facing surface, the spacing is measured along X.
                datenAngle998.S_ID = Math.Round(Math.Abs(visiPunkteDaten[1].X_FlächenPunktRelInMillimeter - visiPunkteDaten[0].X_FlächenPunktRelInMillimeter), decimals);
            }


            datenAngle998.S_FA = CurrentAnfahrweg;

            // Unit vector from point 0 to point 1, in millimetre coordinates. Its direction is
            // what the angle is measured against.
            Vektor FL_Richtung = new Vektor(visiPunkteDaten[1].X_FlächenPunktRelInMillimeter - visiPunkteDaten[0].X_FlächenPunktRelInMillimeter,
                                           visiPunkteDaten[1].Y_FlächenPunktRelInMillimeter - visiPunkteDaten[0].Y_FlächenPunktRelInMillimeter,
                                           visiPunkteDaten[1].Z_FlächenPunktRelInMillimeter - visiPunkteDaten[0].Z_FlächenPunktRelInMillimeter).getNormVector();

            // Each component is rounded to a whole number to find the nearest axis. Math.Round
            // uses banker's rounding, so 0.5 becomes 0 and -0.5 becomes 0. A 45° diagonal (0.707,
            // 0.707) becomes (1, 1).
            Vektor FL_RichtungGerunded = new Vektor(Math.Round(FL_Richtung.CX, 0),
                                                    Math.Round(FL_Richtung.CY, 0),
                                                    Math.Round(FL_Richtung.CZ, 0));
            // A diagonal result with X +1 is snapped to one axis: +X when S_MA ends in 1,
            // otherwise +Y. For example, (0.7, 0.71, 0) with S_MA 201 becomes (1, 0, 0).
            if (FL_RichtungGerunded.CX == 1 && FL_RichtungGerunded.CY == 1 || (FL_RichtungGerunded.CX == 1 && FL_RichtungGerunded.CY == -1))
            {
                if (datenAngle998.S_MA % 10 == 1)/*Winkel beginnt x*/
                {
                    FL_RichtungGerunded = new Vektor(1, 0, 0);
                }
                else/*winkel beginnt y*/
                {
                    FL_RichtungGerunded = new Vektor(0, 1, 0);
                }

            }
            else if (FL_RichtungGerunded.CX == -1 && FL_RichtungGerunded.CY == -1 || (FL_RichtungGerunded.CX == -1 && FL_RichtungGerunded.CY == 1))
            {
                if (datenAngle998.S_MA % 10 == 1)/*Winkel beginnt x*/
                {
                    FL_RichtungGerunded = new Vektor(-1, 0, 0);
                }
                else/*winkel beginnt y*/
                {
                    FL_RichtungGerunded = new Vektor(0, -1, 0);
                }

            }
            // Signed angle between the reference axis and the actual direction, with (0,0,1)
            // passed as the third vector, rounded to 2 decimals. If the rounded vector is all
            // zero, no snapping happens and it is still passed as the reference.
            double winkel = Math.Round(Vektor.getWinkelVectVectMitvorzeichen(FL_RichtungGerunded, FL_Richtung, new Vektor(0, 0, 1)), 2);
            if (Math.Abs(winkel) > 45)
            {
                // The C# remainder keeps the sign of the left operand. For example, 50 becomes 5
                // and −50 becomes −5, while exactly 45 stays 45 because the test is strict.
                winkel %= 45;
            }
            datenAngle998.S_STA1 = winkel;

            #endregion sberechnung

            return datenAngle998;
        }


        /// <summary>
        /// sortiert die relativen Mittelpunkte der drei basierend auf der Anfahrrichtung, um diese der Zuweisung der Rechteckpunkte P1-P4 zu ordnen. Die Mittelpunkte kommen unsortiert und die sortierte Liste kommt aus der Prozedur
        /// </summary>
        /// <param name="relVISIMittelpunkte">Relativ zum Werkstück vermessenen Mittelpunkte, die nach diesen Anfahrrichtungen ausgerichtet werden sollen.</param>
        /// <returns></returns>
        private VISIPoint[] sortiereMittelpunkte(VISIPoint[] relVISIMittelpunkte)
        {

            /*Die Punkte haben drei gemeinsamkeiten: max und min in X-Richtung und max und min in Y-Richtung. Diese werden den Kriterien des Messprogramms WKZ_MESS nach zugewiesen.*/
            var sortierterMittelpunkte = new VISIPoint[4];


            /* die Schritte sind zweigeteilt. Zuersorderung der X- und Y-Richtungen sind von einander unabhängig.
             * 
             * 1.Schritt: Finde min und Max X/Y für Gruppenbildung gleicher X und Y-Werte. 
             * 
             * 2.Schritt: Teile die gefundenen Mittelpunkte den Kriterien des Taktverfahren zu.*/

            /*dann suche den mitte wert, der als dritter wert bleibt im prinzip als mittlerer Punkt für Winkelmessung egal ob innen oder außen*/

            for (int k = 0; k < relVISIMittelpunkte.Length; k++)
            {
                // Each point is compared with the whole array, itself included; it never counts as
                // larger than itself, so only other points raise the counts.
                var currentMP = relVISIMittelpunkte[k];

                // Equal X values do not count as larger. If two points land in the same slot, the
                // later one overwrites the earlier, and some other slot stays null in the returned
                // array.
                if (relVISIMittelpunkte.Where(mpv => mpv.X > currentMP.X).Count() >= 2)
                {
                    /*Oben*/
                    if (relVISIMittelpunkte.Where(mpv => mpv.Y > currentMP.Y).Count() >= 2)
                    {
                        /*rechts*/
                        sortierterMittelpunkte[0] = currentMP;

                    }
                    else
                    {
                        /*links*/
                        sortierterMittelpunkte[3] = currentMP;

                        /*wenn links und unten dann ist byDefinitionem der untere rechts = pos(0,0)= pos P2 */
                    }

                }
                else
                {
                    /*unten*/

                    if (relVISIMittelpunkte.Where(mpv => mpv.Y > currentMP.Y).Count() >= 2)
                    {
                        /*rechts*/
                        sortierterMittelpunkte[1] = currentMP;

                    }
                    else
                    {
                        /*links*/
                        sortierterMittelpunkte[2] = currentMP;

                        /*wenn links und unten dann ist byDefinitionem der obere links = pos(0,1)= pos P3 */
                    }

                }


            }

            // The array is always length 4, whatever the input length; slots no point matched stay
            // null.
            return sortierterMittelpunkte;
        }


        /// <summary>
        /// Returns true only when every normal has X and Y components of exactly 0, 1 or −1 and a Z
        /// component of exactly 0 or 1. A Z of −1 returns false, and an empty array returns true.
        /// The comparisons are exact doubles, so 0.9999999 fails.
        /// </summary>
        private bool prüfe_AchsparallelesAnfahren(MesspunktVisi[] visiPunkteDaten)
        {
            foreach (var item in visiPunkteDaten)
            {
                if (item.X_NormVector_Rel != 0 && Math.Abs(item.X_NormVector_Rel) != 1)
                {
                    return false;
                }
                if (item.Y_NormVector_Rel != 0 && Math.Abs(item.Y_NormVector_Rel) != 1)
                {
                    return false;
                }
                if (item.Z_NormVector_Rel != 0 && item.Z_NormVector_Rel != 1)
                {
                    return false;
                }
            }
            return true;
        }

        #endregion private Methoden
    }
}
