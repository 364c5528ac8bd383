/*
 * Writes two files for a tactile measuring run: a move/measure program at the given path and a
 * semicolon-separated .ndf point table next to it. The program first requests the calibration
 * sphere pallet and probes it once per measuring point, using each point's normal scaled to the
 * configured sphere radius. It then releases the pallet, requests the workpiece and probes every
 * point along its normal over its approach length. Every point has to use the first point's probe;
 * a different probe name throws before either file is written. Program coordinates get a period
 * separator through a NumberFormatInfo, while .ndf values use four decimals with commas replaced.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Windows.Forms;
using DatenModell;
using GemeinsamePP_Klassen;

namespace MessenPP
{
    public class ZK_EDM_MH_Taktil : IPP
    {
        #region IPP Members

        public void export(string filename, MessProjekt data)
        {
            NumberFormatInfo nfi = new NumberFormatInfo();
            nfi.NumberDecimalSeparator = ".";


            Messpunkt pkt0 = data.MesspunktListe[0];
            string _tastername = pkt0.CurrentTaster.TasterName;

            string teileName = Path.GetFileNameWithoutExtension(filename);

            string fmt = "F" + globalConfigZimmer_Welrelin.AnzahlNachkommaStellen;

            string _kalibrierkugelName = globalConfigZimmer_Welrelin.NullPunktNameKalibrierkugel;
            string _werkstücksname = globalConfigZimmer_Welrelin.NullPunktNameWerkstueck;
            // Empty configured names fall back to the part name, e.g. "Teil7_Kugel" for the sphere
            // and "Teil7" for the workpiece.
            if (_kalibrierkugelName == "") _kalibrierkugelName = teileName + "_Kugel";
            if (_werkstücksname == "") _werkstücksname = teileName;

            List<string> ausgabe = new List<string>();
            ausgabe.Add("VALIDITY 0815");
            ausgabe.Add("REQUEST_PALETTE " + _kalibrierkugelName);
            int pktNr = 1;

            double zSicherheit;

            // This start value is replaced in the first loop pass; pkt0 was read above, so the
            // list has at least one point when the loop runs.
            double KalibrierKR = (globalConfigZimmer_Welrelin.KalibrierkugelRadius * 2);

            foreach (Messpunkt pkt in data.MesspunktListe)
            {
                double Anfahrlänge = pkt.Anfahrlaenge_mm;
                zSicherheit = pkt.Werkstueck.Zmax + pkt.SicherheitsEbene;

                double x_vecNorm = pkt.X_NormVector_Rel * globalConfigZimmer_Welrelin.KalibrierkugelRadius;
                double y_vecNorm = pkt.Y_NormVector_Rel * globalConfigZimmer_Welrelin.KalibrierkugelRadius;

                double z_vecNorm = pkt.Z_NormVector_Rel * globalConfigZimmer_Welrelin.KalibrierkugelRadius;

                // Sphere probing with radius R and approach length A along the normal n starts at
                // n·(R+A) and ends at n·(R−A), e.g. R 10, A 2 and n (0,0,1) give Z 12 and Z 8.
                double z_Anfahr = pkt.Z_NormVector_Rel * (globalConfigZimmer_Welrelin.KalibrierkugelRadius + Anfahrlänge);
                double y_Anfahr = pkt.Y_NormVector_Rel * (globalConfigZimmer_Welrelin.KalibrierkugelRadius + Anfahrlänge);
                double x_Anfahr = pkt.X_NormVector_Rel * (globalConfigZimmer_Welrelin.KalibrierkugelRadius + Anfahrlänge);

                double z_out = pkt.Z_NormVector_Rel * (globalConfigZimmer_Welrelin.KalibrierkugelRadius - Anfahrlänge);
                double y_out = pkt.Y_NormVector_Rel * (globalConfigZimmer_Welrelin.KalibrierkugelRadius - Anfahrlänge);
                double x_out = pkt.X_NormVector_Rel * (globalConfigZimmer_Welrelin.KalibrierkugelRadius - Anfahrlänge);

                // The retract height R+A comes from the current point, so the final MOVE after the
                // loop uses the last point's value.
                KalibrierKR = globalConfigZimmer_Welrelin.KalibrierkugelRadius + Anfahrlänge;
                // With tip output enabled, only the Z values are lowered by the probe radius, e.g.
                // a radius of 1 turns Z 12, 8 and 12 into 11, 7 and 11.
                if (globalConfigZimmer_Welrelin.TasterspitzeAusgabe)
                {
                    z_vecNorm = z_vecNorm - pkt.CurrentTaster.Tasterradius_in_mm;
                    z_out = z_out - pkt.CurrentTaster.Tasterradius_in_mm;
                    z_Anfahr = z_Anfahr - pkt.CurrentTaster.Tasterradius_in_mm;
                    KalibrierKR = KalibrierKR - pkt.CurrentTaster.Tasterradius_in_mm;
                }

                ausgabe.Add("MOVE Z" + KalibrierKR.ToString(fmt, nfi)); // nur z-Achse

                ausgabe.Add("MOVE X" + x_Anfahr.ToString(fmt, nfi)
                    + " Y" + y_Anfahr.ToString(fmt, nfi));

                // Each MEASURE line holds the start point, the end point and a final Z to retract
                // to, with C0 after each point.
                ausgabe.Add("MEASURE X" + x_Anfahr.ToString(fmt, nfi)
                    + " Y" + y_Anfahr.ToString(fmt, nfi)
                    + " Z" + z_Anfahr.ToString(fmt, nfi)
                    + " C0"
                    + " X" + x_out.ToString(fmt, nfi)
                    + " Y" + y_out.ToString(fmt, nfi)
                    + " Z" + z_out.ToString(fmt, nfi)
                    + " C0"
                    + " Z" + KalibrierKR.ToString(fmt, nfi));
                pktNr++;
            }
            ausgabe.Add("MOVE Z" + KalibrierKR.ToString(fmt, nfi));
            double zSichere = pkt0.Werkstueck.Zmax + pkt0.SicherheitsEbene;
            ausgabe.Add("RELEASE_PALETTE ");
            ausgabe.Add("REQUEST_WORKPIECE " + _werkstücksname);
            // Moves in XY over the first point's approach position, then in Z to the safe plane
            // (Zmax plus the first point's safety distance).
            double X_Anfahr = pkt0.X_FlächenPunktRelInMillimeter + pkt0.X_NormVector_Rel * pkt0.Anfahrlaenge_mm;
            double Y_Anfahr = pkt0.Y_FlächenPunktRelInMillimeter + pkt0.Y_NormVector_Rel * pkt0.Anfahrlaenge_mm;
            ausgabe.Add("MOVE X" + X_Anfahr.ToString(fmt, nfi) + " Y" + Y_Anfahr.ToString(fmt, nfi));
            ausgabe.Add("MOVE Z" + zSichere.ToString(fmt, nfi));
            foreach (Messpunkt pkt in data.MesspunktListe)
            {
                double Anfahrlänge = pkt.Anfahrlaenge_mm;
                // Workpiece probing runs along the normal from A outside the surface to A inside
                // it, e.g. surface Z 5, n (0,0,1) and A 2 give start Z 7 and end Z 3.
                double z_Anfahr = pkt.Z_FlächenPunktRelInMillimeter
                    + pkt.Z_NormVector_Rel * Anfahrlänge;
                double x_out = pkt.X_FlächenPunktRelInMillimeter
                    - pkt.X_NormVector_Rel * Anfahrlänge;
                double y_out = pkt.Y_FlächenPunktRelInMillimeter
                    - pkt.Y_NormVector_Rel * Anfahrlänge;
                double z_out = pkt.Z_FlächenPunktRelInMillimeter
                    - pkt.Z_NormVector_Rel * Anfahrlänge;
                double x_Anfahr = pkt.X_FlächenPunktRelInMillimeter
                    + pkt.X_NormVector_Rel * Anfahrlänge;
                double y_Anfahr = pkt.Y_FlächenPunktRelInMillimeter
                    + pkt.Y_NormVector_Rel * Anfahrlänge;

                if (globalConfigZimmer_Welrelin.TasterspitzeAusgabe)
                {
                    z_Anfahr = z_Anfahr - pkt.CurrentTaster.Tasterradius_in_mm;
                    z_out = z_out - pkt.CurrentTaster.Tasterradius_in_mm;
                }

                // Each point must carry the first point's probe name; a change throws here, before
                // either file is written.
                string aktuellesTaster = pkt.CurrentTaster.TasterName;
                if (_tastername != aktuellesTaster)
                    throw new Exception("Tasterwechsel bei diesem Postprozessor nicht erlaubt");

                // Only X and Y are moved; Z is still at the safe height left by the previous
                // MEASURE or by the initial positioning.
                ausgabe.Add("MOVE X" + x_Anfahr.ToString(fmt, nfi) + " Y" + y_Anfahr.ToString(fmt, nfi));
                // Each measurement retracts to the safe height of the first point, not of the
                // current one.
                ausgabe.Add("MEASURE X" + x_Anfahr.ToString(fmt, nfi) + " Y" + y_Anfahr.ToString(fmt, nfi) + " Z" + z_Anfahr.ToString(fmt, nfi) + " C0 X"
                            + x_out.ToString(fmt, nfi) + " Y" + y_out.ToString(fmt, nfi) + " Z" + z_out.ToString(fmt, nfi) + " C0 Z" + zSichere.ToString(fmt, nfi));
            }

            ausgabe.Add("RELEASE_TOOL");

            // There is no exception handling here, so a write failure reaches the caller and the
            // .ndf file is not written.
            File.WriteAllLines(filename, ausgabe.ToArray());

            List<string> ausgabe_NDF = new List<string>();

            int pktNr_NDF = 1;
            string aktuellerProjectName = Path.GetFileNameWithoutExtension(filename);
            // The table gets the program file's directory and name with an .ndf extension, e.g.
            // "Teil7.txt" becomes "Teil7.ndf" in the same folder.
            string FileNamePath_NDF = Path.GetDirectoryName(filename) + "\\" + aktuellerProjectName + ".ndf";

            string Zeile;

            foreach (Messpunkt pkt in data.MesspunktListe)
            {
                double x_Anfahr = pkt.X_FlächenPunktRelInMillimeter;
                double y_Anfahr = pkt.Y_FlächenPunktRelInMillimeter;

                double x_TMP = pkt.X_TasterZentrumRelinMillimeter;
                double y_TMP = pkt.Y_TasterZentrumRelinMillimeter;
                // The sphere contact point in the table is n·R, with Z lowered by the probe radius
                // when tip output is enabled, e.g. R 10 and n (0,0,1) give 10.0000.
                double x_vecNorm = pkt.X_NormVector_Rel * globalConfigZimmer_Welrelin.KalibrierkugelRadius;
                double y_vecNorm = pkt.Y_NormVector_Rel * globalConfigZimmer_Welrelin.KalibrierkugelRadius;
                double z_Anfahr = pkt.Z_FlächenPunktRelInMillimeter;
                double z_vecNorm = pkt.Z_NormVector_Rel * globalConfigZimmer_Welrelin.KalibrierkugelRadius;

                if (globalConfigZimmer_Welrelin.TasterspitzeAusgabe)
                {
                    z_Anfahr = z_Anfahr - pkt.CurrentTaster.Tasterradius_in_mm;
                    z_vecNorm = z_vecNorm - pkt.CurrentTaster.Tasterradius_in_mm;
                }

                // Field order: number; C plus number; sphere point; normal; M plus number; surface
                // point; normal; T; probe name; lower and upper tolerance; probe radius.
                Zeile = pktNr_NDF.ToString();

                Zeile = Zeile + ";C" + pktNr_NDF.ToString();
                // Formats in the current culture with four fixed decimals, independent of the
                // program file's configured decimals, and turns a decimal comma into a period.
                Zeile = Zeile + ";" + x_vecNorm.ToString("F4").Replace(",", ".");
                Zeile = Zeile + ";" + y_vecNorm.ToString("F4").Replace(",", ".");
                Zeile = Zeile + ";" + z_vecNorm.ToString("F4").Replace(",", ".");

                Zeile = Zeile + ";" + pkt.X_NormVector_Rel.ToString("F4").Replace(",", ".");
                Zeile = Zeile + ";" + pkt.Y_NormVector_Rel.ToString("F4").Replace(",", ".");
                Zeile = Zeile + ";" + pkt.Z_NormVector_Rel.ToString("F4").Replace(",", ".");


                Zeile = Zeile + ";M" + pktNr_NDF.ToString();

                Zeile = Zeile + ";" + x_Anfahr.ToString("F4").Replace(",", ".");
                Zeile = Zeile + ";" + y_Anfahr.ToString("F4").Replace(",", ".");
                Zeile = Zeile + ";" + z_Anfahr.ToString("F4").Replace(",", ".");

                Zeile = Zeile + ";" + pkt.X_NormVector_Rel.ToString("F4").Replace(",", ".");
                Zeile = Zeile + ";" + pkt.Y_NormVector_Rel.ToString("F4").Replace(",", ".");
                Zeile = Zeile + ";" + pkt.Z_NormVector_Rel.ToString("F4").Replace(",", ".");




                Zeile = Zeile + ";T";
                Zeile = Zeile + ";" + pkt.CurrentTaster.TasterName.ToString();
                Zeile = Zeile + ";" + pkt.MyTolerance.ToleranzMin.ToString("F4").Replace(",", ".");
                Zeile = Zeile + ";" + pkt.MyTolerance.ToleranzMax.ToString("F4").Replace(",", ".");
                Zeile = Zeile + ";" + (pkt.CurrentTaster.Tasterradius_in_mm).ToString("F4").Replace(",", ".");


                ausgabe_NDF.Add(Zeile);
                pktNr_NDF++;
            }

            File.WriteAllLines(FileNamePath_NDF, ausgabe_NDF.ToArray());


        }


        #endregion
    }
}
