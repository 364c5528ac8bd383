/*
 * Builds a ZK_Schema CAM object from the static ZKDaten settings and the project's measuring
 * points, and writes it as XML. export stops early unless ZKDaten.prüfeEingabe holds. Otherwise it
 * assembles a header, a Project with one Order and an empty LogWrk, and a single LogEleZK. The
 * LogEleZK takes its shared values from the first measuring point, one QMPoint per measuring
 * point, preset data for electrodes, and up to four machining stages. Numbers stored as text go
 * through kommaZuPunkt, so a culture's decimal comma is written as a point. The class holds no
 * fields, and every input comes from ZKDaten or the passed MessProjekt.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using MessenPP.ZK;
using GemeinsamePP_Klassen.ZK_Schema;
using GemeinsamePP_Klassen;
using ZK_Schema = GemeinsamePP_Klassen.ZK_Schema;
using VISICAD;
using ZENLELIN.Utility;

using Path = System.IO.Path;
using DatenModell;







namespace MessenPP
{
    public class ZK_GeniusDB_PP : IPP
    {
        public void export(string filename, MessProjekt data)
        {
            // When the check fails, nothing is built and no file is written.
            if (!ZKDaten.prüfeEingabe)
            {
                return;
            }

            #region Export in das ZK_GeniusDB-Format

                #region Cam erstellen/initieren/öffnem

            GemeinsamePP_Klassen.ZK_Schema.CAM cam = getNeutralCam();

            #endregion Cam erstellen/initieren/öffnem


                #region GemeinsamePP_Klassen.ZK_Schema.Project erzeugen


            GemeinsamePP_Klassen.ZK_Schema.Project proj = new GemeinsamePP_Klassen.ZK_Schema.Project();
            cam.data.project = proj;

            proj.Name = ZKDaten.ProjektName;
            proj.Remark = "";

            GemeinsamePP_Klassen.ZK_Schema.Order ord = new GemeinsamePP_Klassen.ZK_Schema.Order();
            ord.Name = ZKDaten.OrderName;
            
            proj.order = ord;

            // Only an empty LogWrk is attached here; no workpiece fields are set in this file.
            ord.Werkstück = new LogWrk();

            #endregion  GemeinsamePP_Klassen.ZK_Schema.Project erzeugen
            #region  Elektrodenkörper in LogEleZK konvertieren


            // The result carries only ZKDaten.Name; see getLogEleZK_FromVISIBody.
            LogEleZK logEle = getLogEleZK_FromVISIBody(data.Elektrodenbody);

            // data.getMesspunkte() must return at least one point, because the fill method reads
            // index 0 and would throw IndexOutOfRangeException on an empty array.
            fülleLogEle_MitMesspunktWerten(ref logEle, data.getMesspunkte());


            ord.AddElektrode(logEle);


            // Each of these four defaults is replaced below, either by a filled stage or by null.
            logEle.Polieren = new Polishing();
            logEle.Schlichten = new Finishing();
            logEle.Schruppen = new Roughing();
            logEle.Vorschlichten = new PreFinishing();


            // A count of zero or less leaves the stage null, and the same rule applies to the
            // three stages that follow.
            if (ZKDaten.AnzahlSchrupp > 0) //Checkbox beginnt hier, schruppen wird gesetzt
            {
                Roughing tmpSchrupp = erzeugeRoughing();
                logEle.Schruppen = tmpSchrupp;
            }
            else
            {
                logEle.Schruppen = null;
            }
            
            #region Schlichten


            if (ZKDaten.AnzahlSchlicht > 0)
            {
                Finishing tmpSchlicht = erzeugeFinishing();
                logEle.Schlichten = tmpSchlicht;
            }
            else
            {
                logEle.Schlichten = null;
            }

            #endregion Schlichten

            
            #region Polieren

            if (ZKDaten.AnzahlPolier > 0)
            {
                Polishing tmpPolier = erzeugePolishing();
                logEle.Polieren = tmpPolier;
            }
            else
            {
                logEle.Polieren = null;
            }
            #endregion  Polieren

           
            #region Vorschlichten

            if (ZKDaten.AnzahlVorschlicht > 0)
            {
                PreFinishing tmpVorschlicht = erzeugePreFinishing();
                logEle.Vorschlichten = tmpVorschlicht;
            }
            else
            {
                logEle.Vorschlichten = null;
            }
            #endregion Vorschlichten


            logEle.MeasurePointFile = "";

            // The CAD model path comes from ZKDaten.CadFilePfad, not from the filename parameter.
            logEle.CadModel = ZKDaten.CadFilePfad;


            #endregion  Elektrodenkörper in LogEleZK konvertieren
            #region Exportieren


            // Serialises the whole CAM tree to the given file.
            GemeinsamePP_Klassen.ZK_Schema.ZK_XML_Writer.writeXML(cam, filename);
            #endregion  Exportieren

            #endregion Export in das ZK_GeniusDB-Format



        }

        /// <summary>
        /// The count comes from ZKDaten.AnzahlVorschlicht, and the name gets the suffix "_SF". The
        /// undersize is turned to text with the current culture, parsed back by
        /// DoubleThings.parseStringToDouble_SeparatorUnabhängig, and then narrowed to float. The
        /// three other erzeuge methods follow the same pattern with their own suffix and fields.
        /// </summary>
        private GemeinsamePP_Klassen.ZK_Schema.PreFinishing erzeugePreFinishing()
        {
            return new PreFinishing()
            {
                Name = ZKDaten.Name + "_SF",
                Count = ZKDaten.AnzahlVorschlicht,
                UnderSize = (float)DoubleThings.parseStringToDouble_SeparatorUnabhängig(ZKDaten.UntermassVorschlicht.ToString()),
                EroCycle = null,
                GenProg = null,
                Quadratic = null
            };
        }

        private GemeinsamePP_Klassen.ZK_Schema.Polishing erzeugePolishing()
        {
            return new Polishing()
            {
                Name = ZKDaten.Name + "_P",
                Count = ZKDaten.AnzahlPolier,
                UnderSize = (float)DoubleThings.parseStringToDouble_SeparatorUnabhängig(ZKDaten.UntermassPolier.ToString()),
                EroCycle = null,
                GenProg = null,
                Quadratic = null
            };
        }

        private GemeinsamePP_Klassen.ZK_Schema.Finishing erzeugeFinishing()
        {
            return new Finishing()
            {
                Name = ZKDaten.Name + "_F",
                Count = ZKDaten.AnzahlSchlicht,
                UnderSize = (float)DoubleThings.parseStringToDouble_SeparatorUnabhängig(ZKDaten.UntermassSchlicht.ToString()),
                EroCycle = null,
                GenProg = null,
                Quadratic = null


            };
        }

        /// <summary>
        /// It is static, unlike the other three stage builders, and reads only ZKDaten.
        /// </summary>
        private static GemeinsamePP_Klassen.ZK_Schema.Roughing erzeugeRoughing()
        {
            return new Roughing()
            {
                Name = ZKDaten.Name + "_R",
                Count = ZKDaten.AnzahlSchrupp,
                UnderSize = (float)DoubleThings.parseStringToDouble_SeparatorUnabhängig(ZKDaten.UntermassSchrupp.ToString()),
                EroCycle = null,
                GenProg = null,
                Quadratic = null


            };
        }

        /// <summary>
        /// The project is attached to data later, in export.
        /// </summary>
        private GemeinsamePP_Klassen.ZK_Schema.CAM getNeutralCam()
        {
            return new CAM()
            {
                data = new ZK_Schema.Data(),
                header = getHeader()
            };
           
        }




        /// <summary>
        /// The body ID is read into a local variable but not stored in the result. The returned
        /// element carries only Name.
        /// </summary>
        private LogEleZK getLogEleZK_FromVISIBody(VISIBody elektrodenbody)
        {
            int id = 0;
            elektrodenbody.GetBodyID(ref id);
            LogEleZK vResult = new LogEleZK() 
            {
                Name = ZKDaten.Name


            };
            
            
            return vResult;
        }

        /// <summary>
        /// Element-level tolerances, stylus, safety distance and workpiece extents are taken from
        /// the first point only. Per-point values are copied later into QMPoints.
        /// </summary>
        private void fülleLogEle_MitMesspunktWerten(ref GemeinsamePP_Klassen.ZK_Schema.LogEleZK myLogEle, Messpunkt[] myMesspunkte)
        {
            //Alle Messpunkte, besitzen die gleichen Werne für Tolleranzen
            Messpunkt tmpErsterMesspunkt = myMesspunkte[0];
            // Stored as culture text with commas turned into points, whereas the per-point
            // tolerances below are floats rounded to four places.
            myLogEle.TolMin = kommaZuPunkt(tmpErsterMesspunkt.MyTolerance.ToleranzMin.ToString());
            myLogEle.TolMax = kommaZuPunkt(tmpErsterMesspunkt.MyTolerance.ToleranzMax.ToString());

            myLogEle.QMStylus = tmpErsterMesspunkt.CurrentTaster.TasterName;
            myLogEle.PresetStylus = tmpErsterMesspunkt.CurrentTaster.TasterName;


            myLogEle.PrestTip = ZKDaten.gewählteTasterTip;
            myLogEle.QMTip = ZKDaten.gewählteTasterTip; //QMTIP sollte immer gleich zum PresetTip sein

            myLogEle.EdgeDistance = kommaZuPunkt(ZKDaten.EdgeDistance);
            myLogEle.SafetyDistance = kommaZuPunkt(tmpErsterMesspunkt.SicherheitsEbene.ToString());


            myLogEle.BaseHeight = kommaZuPunkt(tmpErsterMesspunkt.Werkstueck.Zmax.ToString());
            // A difference of maxima and minima. For example, Zmax 25 and Zmin -5 give 30, stored
            // as text for BlankHeight and as a float for DimensionZ.
            myLogEle.BlankHeight = kommaZuPunkt(berechneDistanz(tmpErsterMesspunkt.Werkstueck.Zmax, tmpErsterMesspunkt.Werkstueck.Zmin).ToString());
            myLogEle.DimensionZ = berechneDistanz(tmpErsterMesspunkt.Werkstueck.Zmax, tmpErsterMesspunkt.Werkstueck.Zmin);

            myLogEle.DimensionX = berechneDistanz(tmpErsterMesspunkt.Werkstueck.Xmax, tmpErsterMesspunkt.Werkstueck.Xmin);
            myLogEle.DimensionY = berechneDistanz(tmpErsterMesspunkt.Werkstueck.Ymax, tmpErsterMesspunkt.Werkstueck.Ymin);



            // For a round top face, DimensionY is forced to 0 and MeasProgType becomes "1".
            // Otherwise DimensionY keeps Ymax-Ymin and the type is "2".
            if (ZKDaten.topFaceIstRund)
            {
                myLogEle.DimensionY = 0.0f;
            }
           
            //Zeitunterstütz besitzt nur die Auswahl ID=1 und ID=2
            if (!ZKDaten.topFaceIstRund)
            {
                myLogEle.MeasProgType = "2"; //Eckig
            }
            if (ZKDaten.topFaceIstRund)
            {
                myLogEle.MeasProgType = "1"; //Rund
            }
                     

            myLogEle.MeasureProg = ZKDaten.gewählteMeasureProg;
            // The dimension code is fixed at "1" for every export.
            myLogEle.MeasDim = "1";

            //Presetpunkte nur relevant bei Elektroden
            //PresetPunkte setzen wenn Elektrode
            if (ZKDaten.IsElektrode)
            {
                // For non-electrodes, the MeasSize and MeasZPoint fields are not set by this code.
                FüllePresetPunkte(myLogEle);
            }


           
            myLogEle.RawMat = ZKDaten.gewähltesMaterial;

            List<QMPoint> tmpQMPointListe = new List<QMPoint>();

            // Coordinates and normals are rounded to four decimals before the float cast, so
            // 12.345678 becomes 12.3457. Stylus comes from each point, while Tip is the same
            // ZKDaten value for all points.
            foreach (Messpunkt tmpMesspunkt in myMesspunkte)
            {
                GemeinsamePP_Klassen.ZK_Schema.QMPoint tmpQMPoint = new GemeinsamePP_Klassen.ZK_Schema.QMPoint();

                tmpQMPoint.PointX = (float)Math.Round(tmpMesspunkt.X_FlächenPunktRelInMillimeter, 4);
                tmpQMPoint.PointY = (float)Math.Round(tmpMesspunkt.Y_FlächenPunktRelInMillimeter, 4);
                tmpQMPoint.PointZ = (float)Math.Round(tmpMesspunkt.Z_FlächenPunktRelInMillimeter, 4);

                tmpQMPoint.VectorX = (float)Math.Round(tmpMesspunkt.X_NormVector_Rel, 4);
                tmpQMPoint.VectorY = (float)Math.Round(tmpMesspunkt.Y_NormVector_Rel, 4);
                tmpQMPoint.VectorZ = (float)Math.Round(tmpMesspunkt.Z_NormVector_Rel, 4);

                tmpQMPoint.Stylus = tmpMesspunkt.CurrentTaster.TasterName;
                tmpQMPoint.Tip = ZKDaten.gewählteTasterTip;


                tmpQMPoint.TolMin = (float)Math.Round(tmpMesspunkt.MyTolerance.ToleranzMin, 4);
                tmpQMPoint.TolMax = (float)Math.Round(tmpMesspunkt.MyTolerance.ToleranzMax, 4);

                tmpQMPointListe.Add(tmpQMPoint);
            }

            myLogEle.QMPoints = tmpQMPointListe;
           

           
        }

        /// <summary>
        /// PresetPunkteListe must hold at least one entry. Only the first three are used: a list of
        /// two fills the unsuffixed fields and the "1" fields and leaves the "2" fields untouched.
        /// </summary>
        private void FüllePresetPunkte(GemeinsamePP_Klassen.ZK_Schema.LogEleZK myLogEle)
        {
            // Rounded first and then printed with default formatting, so 5 stays "5". The
            // MeasZPoint fields use "f4" instead, which prints 5 as "5.0000".
            myLogEle.MeasSizeX = kommaZuPunkt((Math.Round(ZKDaten.Rectangle_X_mm, 4).ToString()));
            myLogEle.MeasSizeY = kommaZuPunkt((Math.Round(ZKDaten.Rectangle_Y_mm, 4).ToString()));
                   double measSizeZ = ZKDaten.PresetPunkteListe[0].Z_FlächenPunktRelInMillimeter;
            myLogEle.MeasSizeZ = kommaZuPunkt((Math.Round(measSizeZ, 4).ToString()));






            myLogEle.MeasZPointX = kommaZuPunkt(ZKDaten.PresetPunkteListe[0].X_FlächenPunktRelInMillimeter.ToString("f4"));
            myLogEle.MeasZPointY = kommaZuPunkt(ZKDaten.PresetPunkteListe[0].Y_FlächenPunktRelInMillimeter.ToString("f4"));
            myLogEle.MeasZPointZ = kommaZuPunkt(ZKDaten.PresetPunkteListe[0].Z_FlächenPunktRelInMillimeter.ToString("f4"));

            if (ZKDaten.PresetPunkteListe.Count > 1)
            {
                myLogEle.MeasZPointX1 = kommaZuPunkt(ZKDaten.PresetPunkteListe[1].X_FlächenPunktRelInMillimeter.ToString("f4"));
                myLogEle.MeasZPointY1 = kommaZuPunkt(ZKDaten.PresetPunkteListe[1].Y_FlächenPunktRelInMillimeter.ToString("f4"));
                myLogEle.MeasZPointZ1 = kommaZuPunkt(ZKDaten.PresetPunkteListe[1].Z_FlächenPunktRelInMillimeter.ToString("f4"));
            }
            if (ZKDaten.PresetPunkteListe.Count > 2)
            {
                myLogEle.MeasZPointX2 = kommaZuPunkt(ZKDaten.PresetPunkteListe[2].X_FlächenPunktRelInMillimeter.ToString("f4"));
                myLogEle.MeasZPointY2 = kommaZuPunkt(ZKDaten.PresetPunkteListe[2].Y_FlächenPunktRelInMillimeter.ToString("f4"));
                myLogEle.MeasZPointZ2 = kommaZuPunkt(ZKDaten.PresetPunkteListe[2].Z_FlächenPunktRelInMillimeter.ToString("f4"));
            }

        }

        /// <summary>
        /// Replaces every comma, so under a comma culture "0,05" becomes "0.05". Text without a
        /// comma is returned as is. A null argument throws when Contains is called.
        /// </summary>
        private string kommaZuPunkt(string v)
        {
            if (v.Contains(","))
            {
                return v.Replace(",", ".");
                }
            else 
            {
                return v;
                }
            
        }

        private float berechneDistanz(double max, double min)
        {
            // Both operands are cast to float before subtracting, so the result has float
            // precision.
            float vResult = (float)max - (float)min;
            return vResult;
        }

        private GemeinsamePP_Klassen.ZK_Schema.Header getHeader()
        {
            GemeinsamePP_Klassen.ZK_Schema.Header vResult = new ZK_Schema.Header();
            
            DateTime tmpNow = DateTime.Now;
                   tmpNow = tmpNow.Date;
            // Only the date part is kept, printed as a short date in the current culture. User and
            // Version are fixed strings.
            vResult.Date = tmpNow.ToShortDateString();
            vResult.User = "Author";
            vResult.Version = "1.0";
            return vResult;
        }

    }


}
