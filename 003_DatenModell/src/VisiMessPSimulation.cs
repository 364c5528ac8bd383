/*
 * Animates the probe bodies of each measurement point in the CAD scene and checks them for
 * collisions with the project's electrode body. For each point the bodies are first moved back to
 * the start of the rapid path, then stepped forward along the rapid direction and afterwards along
 * the approach direction, with a collision check before every step. A collision highlights the
 * probe, raises MesspunktKollisionCallback, shows a message and removes the point's probe. The
 * point is queued and deleted from the project only after all points are done.
 */
using ZENLELIN.BaseGeo;
using ZENLELIN.Utility;
using ZENLELIN.Utility.Datenmodell_VISI;
using static ZENLELIN.Utility.Datenmodell_VISI.MyVisiObjects;
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Threading.Tasks;
using VISICAD;

namespace DatenModell
{
    public static class VisiMessPSimulation
    {
        private static int milliSecsBetweenSimSteps = 500;

        public static event EventHandler<Messpunkt> MesspunktKollisionCallback;

        /// <summary>
        /// Hauptfunktion, in der alles zusammenläuft
        /// </summary>
        /// <param name="MessP"></param>

        public static void simuliereMessProjekt(MessProjekt MessP)
        {
            // Passes the project's own live list; the deferred deletion in
            // simuliereMessPunkteListe keeps that list unchanged while it is enumerated.
            simuliereMessPunkteListe(
                MessP, MessP.MesspunktListe);
        }

        /// <summary>
        /// Being async void, it returns to the caller at the first await, so callers cannot wait
        /// for it or catch its exceptions.
        /// </summary>
        public static async void simuliereMessPunkteListe(MessProjekt MessP, List<Messpunkt> messpunkteListe)
        {
            // decimal kommata komma . .
            NumberFormatInfo provider = new NumberFormatInfo();
            provider.NumberDecimalSeparator = ".";
                        
            VISIList simList = new VISIList();
            double untermaß = 0.0d, korrigAnfahrlaenge_mm = 0.0d, eilgangWeg_Relativ = 0.0d, schrittLängeEilgang = 0.0d, schrittLängeKorrigiert = 0.0d;

            // The project probe's radius sets the step scale: rapid steps are at most five radii
            // long, approach steps at most one radius.
            untermaß = MessP.CurrentTaster.Tasterradius_in_mm;
            VISIVector vectorVC_Anfahren = null, vectorVC_Eilgang = null;

            List<Messpunkt> delTastList = new List<Messpunkt>();

            // Each list entry is cast to MesspunktVisi; an entry of another type throws
            // InvalidCastException.
            foreach (MesspunktVisi currentMesspunkt in messpunkteListe)
            {
                vectorVC_Anfahren = new VISIVector();
                vectorVC_Eilgang = new VISIVector();

                vectorVC_Anfahren.CX = currentMesspunkt.NormVector_Abs.CX * -1;
                vectorVC_Anfahren.CY = currentMesspunkt.NormVector_Abs.CY * -1;
                vectorVC_Anfahren.CZ = currentMesspunkt.NormVector_Abs.CZ * -1;

                vectorVC_Eilgang.CX = currentMesspunkt.ErzeugungsWorkPlane.ZAxis.CX * -1;
                vectorVC_Eilgang.CY = currentMesspunkt.ErzeugungsWorkPlane.ZAxis.CY * -1;
                vectorVC_Eilgang.CZ = currentMesspunkt.ErzeugungsWorkPlane.ZAxis.CZ * -1;

                // Distances are in mm after multiplying by 1000, and they are divided by 1000
                // again for every TranslateBodies call.
                VISIPoint StartEilVC = WorkplaneTransformations.transformPunktFromAbsToZielWorkplane(currentMesspunkt.StartpunktEilgang, currentMesspunkt.ErzeugungsWorkPlane);
                Punkt3D eilgStart = new Punkt3D(StartEilVC.X, StartEilVC.Y, StartEilVC.Z);

                VISIPoint OffsetPunktVC = WorkplaneTransformations.transformPunktFromAbsToZielWorkplane(currentMesspunkt.EckpunktAnfahren, currentMesspunkt.ErzeugungsWorkPlane);
                Punkt3D offsetPunkt = new Punkt3D(OffsetPunktVC.X, OffsetPunktVC.Y, OffsetPunktVC.Z);

                // Weg und Richtung für Rückweg berechnen
                Vektor v = new Vektor(eilgStart, offsetPunkt);
                eilgangWeg_Relativ = v.Betrag * 1000;

                // Adding one keeps at least one step. Example: 47 mm of rapid path with a 2 mm
                // radius gives (int)(47 / 10) + 1 = 5 steps of 9.4 mm.
                int eilgangSchritteIntervall = (int)(eilgangWeg_Relativ / (5 * untermaß)) + 1;

                schrittLängeEilgang = eilgangWeg_Relativ / eilgangSchritteIntervall;

                // Anfahrweg
                korrigAnfahrlaenge_mm = currentMesspunkt.Anfahrlaenge_mm - currentMesspunkt.CurrentTaster.Tasterradius_in_mm;
                // The length subtracts the point's own probe radius, while the step size uses the
                // project's probe. Example: a 5 mm approach with both radii 1.5 mm gives 3.5 mm in
                // (int)(3.5 / 1.5) + 1 = 3 steps of about 1.167 mm.
                int korrigAnfahWegSchritteIntervall = (int)(korrigAnfahrlaenge_mm / untermaß) + 1;

                schrittLängeKorrigiert = korrigAnfahrlaenge_mm / korrigAnfahWegSchritteIntervall;

                // The same VISIList is reused and re-initialised with this point's probe bodies.
                simList.Init(currentMesspunkt.TasterBodyList.Count, 7);

                foreach (VISIBody body in currentMesspunkt.TasterBodyList)
                {
                    simList.AddItem(body);
                }

                // Simulation asynchron per Task

                await Task.Factory.StartNew(() =>
                {
                    // Negative distances move the bodies opposite to both direction vectors by the
                    // full path lengths; the forward steps below add up to the same lengths and
                    // bring them back.
                    MySolidFactory.TranslateBodies(simList, vectorVC_Anfahren, korrigAnfahrlaenge_mm / 1000 * -1);

                    if(eilgangWeg_Relativ > 0)
                    {
                        MySolidFactory.TranslateBodies(simList, vectorVC_Eilgang, eilgangWeg_Relativ / 1000 * -1);
                    }
                    
                    MyAppl.UpdateSolidsOnScreen();
                    Task.Delay(milliSecsBetweenSimSteps);
                });

                // jetzt am AW entlang fahren
                bool kollisionGefunden = false;

                if (eilgangWeg_Relativ > 0)
                {
                    for (int i = 0; i < eilgangSchritteIntervall; i++)
                    {
                        // The check runs before each move, so the first check is at the rapid
                        // start position.
                        if (!prüfeTasterAufKeineKollision(MessP.Elektrodenbody, currentMesspunkt))
                        {
                            delTastList.Add(currentMesspunkt);
                            // The flag skips the approach loop, so a point is queued only once.
                            kollisionGefunden = true;
                            break;
                        }

                        await Task.Factory.StartNew(() =>
                        {
                            MySolidFactory.TranslateBodies(simList, vectorVC_Eilgang, schrittLängeEilgang / 1000);
                            MyAppl.UpdateSolidsOnScreen();
                            Task.Delay(milliSecsBetweenSimSteps);
                        });
                    }
                }

                if (!kollisionGefunden)
                {
                    for (int i2 = 0; i2 < korrigAnfahWegSchritteIntervall; i2++)
                    {
                        if (!prüfeTasterAufKeineKollision(MessP.Elektrodenbody, currentMesspunkt))
                        {
                            delTastList.Add(currentMesspunkt);
                            break;
                        }

                        await Task.Factory.StartNew(() =>
                        {
                            MySolidFactory.TranslateBodies(simList, vectorVC_Anfahren, schrittLängeKorrigiert / 1000);
                            MyAppl.UpdateSolidsOnScreen();
                            Task.Delay(milliSecsBetweenSimSteps);
                        });
                    }
                }                
            }

            // Points are deleted only here, after the loop, because deleteMesspunkt removes them
            // from the list that may be the one being enumerated.
            foreach(Messpunkt m in delTastList)
            {
                MessP.deleteMesspunkt(m);
            }
            
            // This message is shown whether or not collisions were found.
            TopMostMessageBox.MessageBox(MyAppl.Handle, "Anfahrwege wurden geprüft.", "Bericht", 262144);
        }

        /// <summary>
        /// Returns true when intersecting the electrode body with the point's probe bodies yields
        /// no curves; otherwise it reports the collision and returns false.
        /// </summary>
        public static bool prüfeTasterAufKeineKollision(VISIBody werkstückBody, MesspunktVisi currentMesspunkt)
        {
            VISIList simList = new VISIList();

            var boolTest = false;

            simList.Init(currentMesspunkt.TasterBodyList.Count, 7);

            foreach (VISIBody taster in currentMesspunkt.TasterBodyList)
            {
                simList.AddItem(taster);
            }

            // The result is read from the static MySolidFactory.ResultList, so it must be read
            // right after this call.
            MySolidFactory.IntersectionCurves(werkstückBody, simList);

            if (MySolidFactory.ResultList.Count == 0)
            {
                // keine Kollision, alles ok
                boolTest = true;
            }
            else
            {
                // Kollision aufgetreten
                // MessageBox zeigen

                foreach (VISIBody taster in currentMesspunkt.TasterBodyList)
                {
                    taster.HighLight(1);
                }

                MesspunktKollisionCallback?.Invoke(null, currentMesspunkt);

                TopMostMessageBox.MessageBox(MyAppl.Handle, "Kollision für Taster erkannt!", "Kollision", 262144);

                foreach (VISIBody taster in currentMesspunkt.TasterBodyList)
                {
                    taster.HighLight(0);
                }

                try
                {
                    // Exceptions from deleteTaster are discarded so that false is still returned.
                    currentMesspunkt.deleteTaster();
                }
                catch
                { }
                boolTest = false;
            }

            return boolTest;
        }
    }
}
