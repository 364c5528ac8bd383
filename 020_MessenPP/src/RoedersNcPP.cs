/*
 * Turns a measuring project into a text NC program for the measuring machine and writes it line by
 * line to the given file. The points are first split into consecutive runs that share a probe
 * name. For each run the program picks up the probe, optionally loads the zero point and zeroes
 * the A and C axes, touches calibration points, and then measures every point with approach, touch
 * and retract moves. After all runs it optionally copies the result files to a watched folder,
 * ends with M30, and writes the collected lines at once.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using DatenModell;


namespace MessenPP
{
    public class RoedersNcPP : IPP
    {
        public void export(string filename, MessProjekt data)
        {
            // A culture-independent format with "." as decimal separator is used with "F4" for
            // every coordinate, so 1.5 is always written as "1.5000" whatever the machine locale
            // is.
            System.Globalization.NumberFormatInfo fmp = new System.Globalization.NumberFormatInfo();
            fmp.NumberDecimalSeparator = ".";
            string s_filename = System.IO.Path.GetFileNameWithoutExtension(filename);
            string s_path = System.IO.Path.GetDirectoryName(filename);
            string format = "F4";

            // An empty setting falls back to the file name; the special value "NONE" suppresses
            // both the Macoor and the Loadzero lines below.
            string nullpunkt = globalConfigRoeders.NullPunktName;

            //wenn kein Nullpunkt ausgewählt, verwende den dateinamen als Nullpunkt
            if (nullpunkt == "")
            {
                nullpunkt = s_filename;
            }

            List<string> roeders_events = new List<string>();

            // Reading element 0 means an empty MesspunktListe throws here before any line is
            // built.
            string tastername = data.MesspunktListe[0].CurrentTaster.TasterName;

            List<List<Messpunkt>> messpunkte_nach_taster = new List<List<Messpunkt>>();
            List<Messpunkt> mpunktelist = new List<Messpunkt>();
            var mylist = new List<string>();

            // Only consecutive points are grouped, so a probe that comes back later starts a new
            // group: probes A, A, B, A give the groups [A, A], [B], [A], each with its own pickup
            // and calibration block.
            foreach (Messpunkt m in data.MesspunktListe)
            {
                if (tastername == m.CurrentTaster.TasterName)
                {
                    mpunktelist.Add(m);
                }
                else
                {
                    messpunkte_nach_taster.Add(mpunktelist);
                    tastername = m.CurrentTaster.TasterName;
                    mpunktelist = new List<Messpunkt>();
                    mpunktelist.Add(m);
                }
            }
            // The last open group is added after the loop, otherwise the final run would be
            // dropped; every group holds at least one point, so mpunkte[0] below always exists.
            messpunkte_nach_taster.Add(mpunktelist);

            #region Kopf

            roeders_events.Add("INITFILE= \"" + s_filename + ".dat\"");

            if (nullpunkt != "NONE")
            {
                roeders_events.Add("Macoor -all");
            }

            //schleife für mehrere Taster
            foreach (var mpunkte in messpunkte_nach_taster)
            {
                //manuell Taster holen
                roeders_events.Add("Getprobe=" + mpunkte[0].CurrentTaster.TasterName + " -NoCal");

                if (nullpunkt != "NONE")
                {
                    roeders_events.Add("Loadzero = \"" + nullpunkt + "\" -H=0");
                }

                //alle Achsen nullsetzen
                if (globalConfigRoeders.PpAusgabeAchsenNullstellen)
                {
                    roeders_events.Add("ROTZERO=A=+0");
                    roeders_events.Add("ROTZERO =C=+0");
                    roeders_events.Add("G1 A0 F30000");
                    roeders_events.Add("G1 C0 F30000");
                }

                roeders_events.Add("TLC -probe");

                roeders_events.Add("SP");

                // The first TOUCHON with -ICAL opens the calibration pass, which writes to the
                // same .dat file as the measurement pass that follows.
                roeders_events.Add("TOUCHON -ICAL -F=" + s_filename + ".dat" + " -NoCORR");

                int index = 1;

                foreach (Messpunkt m in mpunkte)
                {
                    // The relative normal vector is scaled by the calibration sphere radius to
                    // give a touch target on the sphere, e.g. normal (0, 0, 1) and radius 5 give
                    // TOUCH X0.0000 Y0.0000 Z5.0000.
                    double x = m.X_NormVector_Rel * globalConfigRoeders.KalibrierkugelRadius;
                    double y = m.Y_NormVector_Rel * globalConfigRoeders.KalibrierkugelRadius;
                    double z = m.Z_NormVector_Rel * globalConfigRoeders.KalibrierkugelRadius;

                    roeders_events.Add("TOUCH X" + x.ToString(format, fmp) + " Y" + y.ToString(format, fmp) + " Z" + z.ToString(format, fmp) + " -CNo=" + index.ToString() + " -C=\"Cal point no" + index.ToString() + "\"");

                    index++;
                }

                roeders_events.Add("TOUCHOFF");

                roeders_events.Add("SP");

                // The second TOUCHON without -ICAL starts the actual measurement for this group.
                roeders_events.Add("TOUCHON -F=" + s_filename + ".dat" + " -NoCORR");

                roeders_events.Add("SP");

                // The index restarts at 1 for each group, so -MNo and -CNo numbering starts again
                // with every probe.
                index = 1;

                foreach (Messpunkt m in mpunkte)
                {
                    double AnfahrlaengeInMillimeter = m.Anfahrlaenge_mm;                     //in Milimeter
                    double Zmax = m.Werkstueck.Zmax;
                    double zsicherheit = m.SicherheitsEbene;
                    // The retract plane is the workpiece top plus the point's safety height; the
                    // probe travels between points at this height.
                    double zebene = Zmax + zsicherheit;
                    double taster_durchmesser = m.CurrentTaster.Tasterradius_in_mm * 2;

                    #region Punkt auf Fläche, Normvektor

                    double x1 = m.X_FlächenPunktRelInMillimeter;
                    double X_Normvektor = m.X_NormVector_Rel;

                    double y1 = m.Y_FlächenPunktRelInMillimeter;
                    double Y_Normvektor = m.Y_NormVector_Rel;

                    double z1 = m.Z_FlächenPunktRelInMillimeter;
                    double Z_Normvektor = m.Z_NormVector_Rel;

                    double x0 = m.X_FlächenPunktRelInMillimeter;
                    double X0_Normvektor = m.X_NormVector_Rel;

                    double y0 = m.Y_FlächenPunktRelInMillimeter;
                    double Y0_Normvektor = m.Y_NormVector_Rel;

                    double z0 = m.Z_FlächenPunktRelInMillimeter;
                    double Z0_Normvektor = m.Z_NormVector_Rel;

                    #endregion

                    // The start point lies on the surface normal at the approach length from the
                    // surface point, e.g. surface point (10, 0, 0), normal (1, 0, 0) and 3 mm give
                    // the start point (13, 0, 0).
                    x0 += X0_Normvektor * AnfahrlaengeInMillimeter;
                    y0 += Y0_Normvektor * AnfahrlaengeInMillimeter;

                    z0 += Z_Normvektor * AnfahrlaengeInMillimeter;

                    #region ROEDERS-Maschine: Fahre den Messpunkt an (Anfahrlänge über Fläche) - runterfahren auf Messebene

                    // For the first point the probe moves in XY first and then goes down to the
                    // retract plane; for later points it goes up to the retract plane first so
                    // that it never moves sideways at measuring height.
                    if (index == 1)
                    {
                        roeders_events.Add("MOVE X" + x0.ToString(format, fmp) + " Y" + y0.ToString(format, fmp));
                        roeders_events.Add("MOVE Z" + zebene.ToString(format, fmp));
                    }
                    else
                    {
                        roeders_events.Add("MOVE Z" + zebene.ToString(format, fmp));
                        roeders_events.Add("MOVE X" + x0.ToString(format, fmp) + " Y" + y0.ToString(format, fmp));
                    }

                    #endregion

                    #region Anfahren des Messpunkt

                    // Each point moves to the start point, touches toward the surface point and
                    // returns to the start point before the next one.
                    roeders_events.Add("MOVE X" + x0.ToString(format, fmp) + " Y" + y0.ToString(format, fmp) + " Z" + z0.ToString(format, fmp));
                    roeders_events.Add("TOUCH X" + x1.ToString(format, fmp) + " Y" + y1.ToString(format, fmp) + " Z" + z1.ToString(format, fmp) + " -MNo=" + index.ToString() + " -CNo=" + index.ToString() + " -C=\"MESSPUNKT NR" + index.ToString() + "\"");
                    roeders_events.Add("MOVE X" + x0.ToString(format, fmp) + " Y" + y0.ToString(format, fmp) + " Z" + z0.ToString(format, fmp));

                    #endregion

                    //für letzten Punkt noch mal hoch
                    if (index == mpunkte.Count)
                    {
                        // After the group's last point the probe goes back up to the retract plane
                        // before TOUCHOFF.
                        roeders_events.Add("MOVE Z" + (zebene).ToString(format, fmp));
                    }

                    index++;
                }

                roeders_events.Add("TOUCHOFF");
                roeders_events.Add("SP");

                roeders_events.Add("SH");

                // The probe is put back at the end of each group, so the next group's Getprobe can
                // take a different one.
                roeders_events.Add("Putprobe");
            }//foreach taster
            #endregion

            #region Ende

            // When enabled, a trigger file is written that lists the target paths of the .dat and
            // .png files, and then all three files are copied; FileWatcherPfad is joined directly
            // to the name, so it needs a trailing separator.
            if (globalConfigRoeders.MessergebnisseSendenFuerAutomation)
            {
                roeders_events.Add("// beginn Daten senden");
                roeders_events.Add("INITFILE=\"" + s_filename + "Trigger.a\"");
                roeders_events.Add("FILE=\"" + s_filename + "Trigger.a\" \"" + globalConfigRoeders.FileWatcherPfad + s_filename + ".dat\" ; \"" + globalConfigRoeders.FileWatcherPfad + s_filename + ".png\"");
                roeders_events.Add("DOS copy \"" + s_filename + ".dat\" \"" + globalConfigRoeders.FileWatcherPfad + s_filename + ".dat\"");
                roeders_events.Add("DOS copy \"" + s_filename + ".png\" \"" + globalConfigRoeders.FileWatcherPfad + s_filename + ".png\"");
                roeders_events.Add("DOS copy \"" + s_filename + "Trigger.a\" \"" + globalConfigRoeders.FileWatcherPfad + s_filename + "Trigger.a\"");
                roeders_events.Add("// ende Daten senden");
            }

            roeders_events.Add("M30");

            #endregion

            // The whole program is written in one call, replacing any existing file at that path.
            File.WriteAllLines(filename, roeders_events.ToArray());
        }
    }
}
