/*
 * Writes a Röders probing program as plain text lines. After loading the probe and optionally the
 * zero point, it runs a calibration pass that touches each point's normal direction scaled to
 * KalibrierkugelRadius. A measuring pass then approaches and touches every surface point and
 * retracts to the safety height as needed. Each pass writes its touches into basefilename.dat. All
 * points must use the first point's probe; a probe change throws an exception.
 */
using System;
using System.Collections.Generic;
using DatenModell;

namespace MessenPP
{
    public class RoedersNcPPAeltereSteuerung : IPP
    {

        public void export(string filename, DatenModell.MessProjekt data)
        {
            //Den zu verwendenden Messtaster bestimmen
            var messpunktObjekt = data.MesspunktListe[0];
            // The first point's probe name is the reference that every later point is checked
            // against, so the list must not be empty.
            var TasterNameAusDerGeometrie = messpunktObjekt.CurrentTaster.TasterName;

            System.Globalization.NumberFormatInfo format = new System.Globalization.NumberFormatInfo();
            format.NumberDecimalSeparator = ".";

            var basefilename = System.IO.Path.GetFileNameWithoutExtension(filename);
            var Ordner = System.IO.Path.GetDirectoryName(filename);
            // Every axis value is written with four decimals and a dot separator.
            string AchsenformatierungRöders = "F4";

            var projektname = basefilename;

            var nullpunktName = globalConfigRoeders.NullPunktName;

            // An empty NullPunktName falls back to the project file name. The special value "NONE"
            // leaves out both Macoor and Loadzero.
            if (nullpunktName == "")
            {
                nullpunktName = projektname;
            }

            List<String> shElements = new List<string>();

            shElements.Add("var $resultX");
            shElements.Add("var $resultY");
            shElements.Add("var $resultZ");

            shElements.Add("var $MovTempX");
            shElements.Add("var $MovTempY");
            shElements.Add("var $MovTempZ");

            shElements.Add("Getprobe -NoCal");
            shElements.Add("Calprobe");
            if (nullpunktName != "NONE")
            {
                shElements.Add("Macoor -all");
            }

            if (nullpunktName != "NONE")    //NONE = NO Fixture selected
            {
                shElements.Add("Loadzero = \"" + nullpunktName + "\" -H=0");  
            }
            // When enabled, the rotary axes A and C are zeroed and driven to 0 before the probe is
            // called.
            if (DatenModell.globalConfigRoeders.PpAusgabeAchsenNullstellen)
            {
                shElements.Add("ROTZERO=A=+0");
                shElements.Add("ROTZERO =C=+0");
                shElements.Add("G1 A0 F30000");
                shElements.Add("G1 C0 F30000");
            }
            shElements.Add("TLC -probe");

            // The calibration pass records into the same .dat file as the measuring pass, and the
            // -ICAL option marks it.
            shElements.Add("TOUCHON -ICAL -F="+basefilename+".dat -NoCORR");
            shElements.Add("SH");

            int counter= 1;
            foreach (var item in data.MesspunktListe)
            {
                // Calibration example: normal (0, 0, 1), radius 10 and approach 3 give a start at
                // X0 Y0 then Z13, a touch at (0, 0, 10), and a retract to Z13. The retract always
                // uses radius plus approach as the Z value, whatever the normal's direction.
                var anfahrelängeInMM = item.Anfahrlaenge_mm;

                //Erklaerung: RichtungsVektor (Normvektor 1=100%=X,Y,Z)*Erhabgsdurchmesser
                var x3 = item.X_NormVector_Rel * globalConfigRoeders.KalibrierkugelRadius;
                var y3 = item.Y_NormVector_Rel * globalConfigRoeders.KalibrierkugelRadius;
                var z3 = item.Z_NormVector_Rel * globalConfigRoeders.KalibrierkugelRadius;

                var z4 = item.Z_NormVector_Rel * (globalConfigRoeders.KalibrierkugelRadius + anfahrelängeInMM);
                var y4 = item.Y_NormVector_Rel * (globalConfigRoeders.KalibrierkugelRadius + anfahrelängeInMM);
                var x4 = item.X_NormVector_Rel * (globalConfigRoeders.KalibrierkugelRadius + anfahrelängeInMM);
                var tasterRadius = globalConfigRoeders.KalibrierkugelRadius + anfahrelängeInMM;

                shElements.Add("MOVE X" + x4.ToString(AchsenformatierungRöders, format) + " Y" + y4.ToString(AchsenformatierungRöders, format));
                shElements.Add("MOVE Z" + z4.ToString(AchsenformatierungRöders, format));

                shElements.Add("TOUCH X" + x3.ToString(AchsenformatierungRöders, format) + " Y" + y3.ToString(AchsenformatierungRöders, format) + " Z" + z3.ToString(AchsenformatierungRöders, format) + " -C=\"Cal point no"+counter.ToString()+"\"");
                shElements.Add("MOVE Z" + tasterRadius.ToString(AchsenformatierungRöders, format));

                counter = counter + 1;

            }
            // TOUCHOFF closes the calibration recording, and the second TOUCHON without -ICAL
            // starts the measuring recording.
            shElements.Add("TOUCHOFF");

            shElements.Add("SH");

            shElements.Add("TOUCHON -F=" + basefilename + ".dat -NoCORR");

            //Messtaster wird eingesetzt
              shElements.Add("SP");




            // One-based point counter used in the touch comments and to detect the first and last
            // point.
            Int32 zaehler = 1;

            foreach (DatenModell.Messpunkt item in data.MesspunktListe)
            {
                var anfahrelängeInMM = item.Anfahrlaenge_mm;

                var maximaleZHöheWerkstück = item.Werkstueck.Zmax;
                var sicherheitsebene = item.SicherheitsEbene;
                // Safety height is the workpiece top plus the point's safety plane, e.g. 10 + 50
                // gives Z60.
                var zielZHoehe = maximaleZHöheWerkstück + sicherheitsebene;

                var toolradius = item.CurrentTaster.Tasterradius_in_mm * 2;

                double z1 = item.Z_FlächenPunktRelInMillimeter + item.Z_NormVector_Rel * anfahrelängeInMM;

                var x2 = item.X_FlächenPunktRelInMillimeter;
                var y2 = item.Y_FlächenPunktRelInMillimeter ;
                var z2 = item.Z_FlächenPunktRelInMillimeter ;

                // The approach point lies on the surface normal at the approach distance from the
                // surface point; z1 is its Z.
                var x4 = item.X_FlächenPunktRelInMillimeter + item.X_NormVector_Rel * anfahrelängeInMM;
                var y4 = item.Y_FlächenPunktRelInMillimeter + item.Y_NormVector_Rel * anfahrelängeInMM;

                var TasterNameAusDieserMessposition = item.CurrentTaster.TasterName;

                // A probe change is rejected here, so the whole program uses a single probe.
                if (TasterNameAusDerGeometrie != TasterNameAusDieserMessposition)
                {
                    throw new Exception("Tasterwechsel bei diesem Postprozessor nicht erlaubt");
                }


               // The first point moves in XY and then down to the safety height. Later points
               // first rise to the safety height and then move in XY, so the sideways moves happen
               // above the workpiece.
               if (zaehler == 1)
                {
                    shElements.Add("MOVE X" + x4.ToString(AchsenformatierungRöders, format) + " Y" + y4.ToString(AchsenformatierungRöders, format));
                    shElements.Add("MOVE Z" + zielZHoehe.ToString(AchsenformatierungRöders, format));
                }
                else
                {
                    shElements.Add("MOVE Z" + zielZHoehe.ToString(AchsenformatierungRöders, format));
                    shElements.Add("MOVE X" + x4.ToString(AchsenformatierungRöders, format) + " Y" + y4.ToString(AchsenformatierungRöders, format));
                }
               
                // Moves to the approach point, touches the surface point, and backs off to the
                // approach point.
                shElements.Add("MOVE X" + x4.ToString(AchsenformatierungRöders, format) + " Y" + y4.ToString(AchsenformatierungRöders, format) + " Z" + z1.ToString(AchsenformatierungRöders, format));
                shElements.Add("TOUCH X" + x2.ToString(AchsenformatierungRöders, format) + " Y" + y2.ToString(AchsenformatierungRöders, format) + " Z" + z2.ToString(AchsenformatierungRöders, format) + " -C=\"Meas point no" + zaehler.ToString() + "\"");
                shElements.Add("MOVE X" + x4.ToString(AchsenformatierungRöders, format) + " Y" + y4.ToString(AchsenformatierungRöders, format) + " Z" + z1.ToString(AchsenformatierungRöders, format));

                // Only after the last point does the probe rise to the safety height again.
                if (zaehler == data.MesspunktListe.Count)
                {
                    //Sicherheitsebene anfahren
                    shElements.Add("MOVE Z" + zielZHoehe.ToString(AchsenformatierungRöders, format));

                }

                zaehler = zaehler + 1;
            }
            // Ends the measuring recording and puts the probe away before M30 ends the program.
            shElements.Add("SH");
            shElements.Add("TOUCHOFF");
            shElements.Add("Putprobe");

            shElements.Add("M30");

            System.IO.File.WriteAllLines(filename, shElements.ToArray());
        }
    }
}
