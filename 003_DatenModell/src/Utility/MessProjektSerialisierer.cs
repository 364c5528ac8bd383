/*
 * Saves a measurement project to an XML file with the .nmp suffix and rebuilds projects from such
 * files. Saving turns each measuring point into a flat surrogate. The surrogate holds rounded
 * coordinates, probe name and radius, and the point's work plane, together with the workpiece body
 * ID, the first point's Zmax and the current VISI file name. Loading comes in two forms. The full
 * load finds the workpiece body in the open VISI model, activates or recreates work planes, looks
 * up probes in the magazine, builds probe geometry and keeps only collision-free points. The
 * minimum load builds every stored point without a body, using a standard probe set to the stored
 * name and radius.
 */
using System;
using System.IO;
using System.Linq;
using System.Xml;
using System.Xml.Serialization;
using ZENLELIN.BaseGeo;
using ZENLELIN.Utility.Datenmodell_VISI;
using ToolManager;
using ZENLELIN.Utility;
using System.Windows;
using System.Windows.Input;

namespace DatenModell.Utility
{
    /// <summary>
    /// Holds no state of its own; every public method builds a fresh XmlSerializer for the
    /// surrogate type.
    /// </summary>
    public static class MessProjektSerialisierer
    {
        #region Methods
        /// <summary>
        /// The surrogate is built before the try block, so an empty project fails with an unwrapped
        /// ArgumentException before any directory or file is touched.
        /// </summary>
        public static void Serialize(MessProjekt myMessProjekt, string fullFileName)
        {
            MessProjektSurrogate mySurrogate = erzeugeSurrogateVonMessProjekt(myMessProjekt);
            XmlSerializer serializer = new XmlSerializer(typeof(MessProjektSurrogate));
            TextWriter writer = null;
            try
            {
                // Whatever extension the caller passes is replaced, e.g. "C:\data\proj.xml" is
                // written as "C:\data\proj.nmp"; the changed name stays local and is not reported
                // back.
                fullFileName = StringHelper.ChangeSuffix(fullFileName,".nmp");
                string directoryName = Path.GetDirectoryName(fullFileName);
                // A missing target directory is created first, so the StreamWriter below only
                // fails for other reasons such as access rights.
                if (!Directory.Exists(directoryName))
                {
                    Directory.CreateDirectory(directoryName);
                }
                // An existing file with the same name is overwritten.
                writer = new StreamWriter(fullFileName);
                serializer.Serialize(writer, mySurrogate);
            }
            catch (Exception e)
            {
                // Every failure inside the try block, including directory creation, reaches the
                // caller as a new Exception with the original kept as InnerException.
                throw new Exception("Serialisierungsfehler:\n" +e.Message, e);
            }
            finally
            {
                // Closes the writer even when serialization throws, so a failed save does not keep
                // the file locked.
                if(writer != null)
                writer.Close();
            }
        }

        #region Serialize Tools
        /// <summary>
        /// Requires at least one measuring point, because the workpiece Zmax is taken from the
        /// first point only.
        /// </summary>
        private static MessProjektSurrogate erzeugeSurrogateVonMessProjekt(MessProjekt myMessProjekt)
        {
            if (myMessProjekt.AnzahlMesspunkte == 0)
            {
                throw new ArgumentException("Das Messprojekt muss Messpunkte besitzen, um gespeichert zu werden.");
            }
            MessProjektSurrogate mySurrogate = new MessProjektSurrogate();
            int BodyID = 0;
            // GetBodyID fills the ID through the ref argument; the initial 0 is only a start
            // value.
            myMessProjekt.Elektrodenbody.GetBodyID(ref BodyID);
            mySurrogate.BodyID_Werkstück = BodyID;
            // Only this single Zmax is stored; the minimum load later gives every point one shared
            // workpiece carrying this value.
            mySurrogate.Werkstück_ZMax = myMessProjekt.MesspunktListe[0].Werkstueck.Zmax;
            // Refreshes the static file name from the open VISI file before reading it; the full
            // load compares this stored name to choose which warning it shows.
            MyCurrentVisiFile.getFileNameAndDirFromOpenedWkf();
            mySurrogate.WkfName = MyCurrentVisiFile.VisiFileName;
            foreach (MesspunktVisi mpVisi in myMessProjekt.MesspunktListe)
            {
                MessPunktSurrogate mySurr = new MessPunktSurrogate();
                mySurr.Anfahrlänge = mpVisi.Anfahrlaenge_mm;
                mySurr.Sicherheitsoffset = mpVisi.SicherheitsEbene;
                mySurr.Toleranz = mpVisi.MyTolerance;
                // Positions and directions are rounded to 9 decimals before saving, e.g.
                // 12.3456789012345 is stored as 12.345678901.
                mySurr.Flächenpunkt_Abs = getPunktRounded_FromVISIPunkt(mpVisi.Flächenpunkt);
                mySurr.Normalenvektor_Abs = getVektorRounded_FromVISIVector(mpVisi.NormVector_Abs);
                mySurr.TasterName = mpVisi.CurrentTaster.TasterName;
                mySurr.TasterRadius = mpVisi.CurrentTaster.Tasterradius_in_mm;
                // Name, origin and both axes of the plane the point was created in are saved, so
                // loading can find the plane again by name or rebuild it from these values.
                VISICAD.VISIWorkPlane myWP = mpVisi.ErzeugungsWorkPlane;
                mySurr.WorkplaneName = myWP.Name;
                mySurr.WorkplaneOrigin = getPunktRounded_FromVISIPunkt(myWP.Origin);
                mySurr.WorkplaneVektor_XAxis = getVektorRounded_FromVISIVector(myWP.XAxis);
                mySurr.WorkplaneVektor_YAxis = getVektorRounded_FromVISIVector(myWP.YAxis);
                mySurrogate.MesspunkteListe.Add(mySurr);
            }
            return mySurrogate;
        }

        /// <summary>
        /// Math.Round with 9 digits uses the default to-even rule for exact midpoints; the values
        /// are copied into a new Punkt3D.
        /// </summary>
        private static Punkt3D getPunktRounded_FromVISIPunkt(VISICAD.VISIPoint punktVisi)
        {
            double xRounded = Math.Round(punktVisi.X, 9);
            double yRounded = Math.Round(punktVisi.Y, 9);
            double zRounded = Math.Round(punktVisi.Z, 9);
            return new Punkt3D(xRounded, yRounded, zRounded);
        }

        private static Vektor getVektorRounded_FromVISIVector(VISICAD.VISIVector vectorVisi)
        {
            double xRounded = Math.Round(vectorVisi.CX, 9);
            double yRounded = Math.Round(vectorVisi.CY, 9);
            double zRounded = Math.Round(vectorVisi.CZ, 9);
            return new Vektor(xRounded,yRounded,zRounded);
        }
        #endregion

        /// <summary>
        /// Checks only whether the XML root matches the surrogate type. The file must exist because
        /// FileMode.Open throws otherwise, and errors here are not wrapped.
        /// </summary>
        public static bool CanDeserialize_MessprojektFromNmp(string fullFileName)
        {
            XmlSerializer serializer = new XmlSerializer(typeof(MessProjektSurrogate));
            using (FileStream fStreamToTest = new FileStream(fullFileName, FileMode.Open))
            {
                return serializer.CanDeserialize(XmlReader.Create(fStreamToTest));
            }
        }

        /// <summary>
        /// Full load against the open VISI model; it can show message boxes and dialogs and may
        /// change visibility, the active work plane and probe geometry in VISI.
        /// </summary>
        public static MessProjekt Deserialize_And_Load_VISI(string fullFileName)
        {
            FileStream fStream = null;
            try
            {
                XmlSerializer myXmlSerializer = new XmlSerializer(typeof(MessProjektSurrogate));
                fStream = new FileStream(fullFileName, FileMode.Open);
                // Deserialize returns object, so the result is cast to the surrogate before the
                // project is built.
                return erzeugeMessProjektVonSurrogate_FullLoad((MessProjektSurrogate)myXmlSerializer.Deserialize(fStream)); 
            }
            catch (Exception e)
            {
                throw new Exception("Deserialisierungsfehler:\n" +e.Message, e);
            }
            finally
            {
                // The file stream is closed in every case, including after an exception while
                // building the project.
                if(fStream != null)
                fStream.Close();
            }
        }
        /// <summary>
        /// Same file handling as the full load, but builds the project with the minimum path, which
        /// needs no workpiece body and shows no dialogs.
        /// </summary>
        public static MessProjekt Deserialize_Minimum_ForPPs(string fullFileName)
        {
            FileStream fStream = null;
            try
            {
                XmlSerializer myXmlSerializer = new XmlSerializer(typeof(MessProjektSurrogate));
                fStream = new FileStream(fullFileName, FileMode.Open);
                return erzeugeMessProjektVonSurrogate_Minimum((MessProjektSurrogate)myXmlSerializer.Deserialize(fStream));
            }
            catch (Exception e)
            {
                throw new Exception("Deserialisierungsfehler:\n" + e.Message, e);
            }
            finally
            {
                if(fStream != null)
                fStream.Close();
            }
        }
        /// <summary>
        /// Reads from a stream the caller owns; the stream is neither closed nor rewound here.
        /// </summary>
        public static MessProjekt Deserialize_FromStream_ForUnitTest(Stream StreamOfResFile)
        {
            try
            {
                XmlSerializer myXmlSerializer = new XmlSerializer(typeof(MessProjektSurrogate));
                return erzeugeMessProjektVonSurrogate_Minimum((MessProjektSurrogate)myXmlSerializer.Deserialize(StreamOfResFile));
            }
            catch (Exception e)
            {
                throw new Exception("Deserialisierungsfehler:\n" + e.Message, e);
            }
        }
        #region NoVisi
        /// <summary>
        /// Resets blanked entities, resolves the body, hides everything else and computes the
        /// workpiece box for the active plane. Each point then gets its plane and probe, probe
        /// geometry is created, and the point is added only if the collision check passes. The
        /// result can therefore hold fewer points than the file.
        /// </summary>
        private static MessProjekt erzeugeMessProjektVonSurrogate_FullLoad(MessProjektSurrogate MProjSurrogate)
        {
            MessProjekt myMessProjekt = new MessProjekt();
            // Blanked entities are reset before the body is looked up and the visibility is set
            // for it.
            MyVisiObjects.MyAppl.ResetBlankedEntities();
            myMessProjekt.Elektrodenbody = getGültigesWerkstück(MProjSurrogate);
            BlendeAllesAußerElektrodenbodyAus(myMessProjekt);
            VISICAD.VISIWorkPlane erzeugungsWP = new VISICAD.VISIWorkPlane();
            erzeugungsWP.GetDefault();
            // The box depends on the active work plane, so it is recomputed below whenever a point
            // switches to another plane.
            Werkstück myWerkstück = GeoFactory.getWerkstückBoxFromActualWP(myMessProjekt.Elektrodenbody);
            foreach (MessPunktSurrogate currentMP in MProjSurrogate.MesspunkteListe)
            {
                // A true result means the plane was found by name or created; it is then activated
                // so the box is computed in that plane.
                if (finde_neueWorkplane(ref erzeugungsWP, currentMP)) //Wird neue WP erzeugt gibt es true zurück
                {
                    erzeugungsWP.Activate();
                    myWerkstück = GeoFactory.getWerkstückBoxFromActualWP(myMessProjekt.Elektrodenbody);
                }
                // May open the tool window and throws if the user cancels, which aborts the whole
                // load.
                ToolManager.ITaster passenderTaster = finde_passendenTaster(currentMP);


                VISICAD.VISIPoint toolFootPoint = new VISICAD.VISIPoint();
                toolFootPoint.Put(currentMP.Flächenpunkt_Abs.X, currentMP.Flächenpunkt_Abs.Y, currentMP.Flächenpunkt_Abs.Z);
                VISICAD.VISIVector toolVector = new VISICAD.VISIVector();
                toolVector.Put(currentMP.Normalenvektor_Abs.CX, currentMP.Normalenvektor_Abs.CY, currentMP.Normalenvektor_Abs.CZ);
                MesspunktVisi newMP = new MesspunktVisi(toolFootPoint, toolVector, passenderTaster, erzeugungsWP, currentMP.Anfahrlänge);
                newMP.SicherheitsEbene = currentMP.Sicherheitsoffset;
                newMP.MyTolerance = currentMP.Toleranz;
                newMP.Werkstueck = myWerkstück;
                // A failure while creating a probe or its geometry aborts the whole load, with the
                // VISI error kept as InnerException.
                try
                {
                    TasterFactory.erzeugeTaster(newMP);
                    TasterFactory.erzeugeTasterGeo(newMP);
                }
                catch (Exception e)
                {
                    throw new Exception("Beim Erzeugen der Taster im VISI ist ein Fehler aufgetreten:\n" + e.Message, e);
                }
                // Only points whose probe does not collide with the body are added to the project.
                if (VisiMessPSimulation.prüfeTasterAufKeineKollision(myMessProjekt.Elektrodenbody, newMP))
                {
                    myMessProjekt.addMesspunkt(newMP);
                }
                else try
                    {
                        // A rejected point's probe geometry is removed; errors while deleting are
                        // ignored so one rejected point does not stop the load.
                        newMP.deleteTasterFromVisi();
                    }
                    catch
                    {
                        //nichts machen
                    }
            }
            return myMessProjekt;
        }
        /// <summary>
        /// Builds every stored point with no body, no collision check and no VISI probe geometry.
        /// All points share one workpiece that carries only the stored Zmax.
        /// </summary>
        private static MessProjekt erzeugeMessProjektVonSurrogate_Minimum(MessProjektSurrogate MProjSurrogate)
        {
            MessProjekt myMessProjekt = new MessProjekt();
            myMessProjekt.Elektrodenbody = null;
            Werkstück myWerkstück = new Werkstück();
            myWerkstück.Zmax = MProjSurrogate.Werkstück_ZMax;
            VISICAD.VISIWorkPlane erzeugungsWP = new VISICAD.VISIWorkPlane();
            erzeugungsWP.GetDefault();
            foreach (MessPunktSurrogate currentMP in MProjSurrogate.MesspunkteListe)
            {
                // The result is ignored and the plane is never activated; the plane object is only
                // looked up or created and then handed to each point.
                finde_neueWorkplane(ref erzeugungsWP, currentMP); // im minimum fall sind alle wps eh die gleichen weil sie eben noch nicht in visi erzeugt werden brauchen

                // The stored name and radius overwrite the standard probe's values, without
                // checking the magazine.
                ToolManager.ITaster passenderTaster =  ToolManager.TasterMagazin.getStandardTaster();
                passenderTaster.TasterName = currentMP.TasterName;
                passenderTaster.Tasterradius_in_mm = currentMP.TasterRadius;
                VISICAD.VISIPoint toolFootPoint = new VISICAD.VISIPoint();
                toolFootPoint.Put(currentMP.Flächenpunkt_Abs.X, currentMP.Flächenpunkt_Abs.Y, currentMP.Flächenpunkt_Abs.Z);
                VISICAD.VISIVector toolVector = new VISICAD.VISIVector();
                toolVector.Put(currentMP.Normalenvektor_Abs.CX, currentMP.Normalenvektor_Abs.CY, currentMP.Normalenvektor_Abs.CZ);
                MesspunktVisi newMP = new MesspunktVisi(toolFootPoint, toolVector, passenderTaster, erzeugungsWP, currentMP.Anfahrlänge);
                newMP.SicherheitsEbene = currentMP.Sicherheitsoffset;
                newMP.MyTolerance = currentMP.Toleranz;
                newMP.Werkstueck = myWerkstück;
                myMessProjekt.addMesspunkt(newMP);
            }
            return myMessProjekt;
        }
        /// <summary>
        /// Passes an empty category list and a type list holding only the electrode body to
        /// SetVisibleEntities, so only that body stays visible.
        /// </summary>
        private static void BlendeAllesAußerElektrodenbodyAus(MessProjekt neuesMessProjekt)
        {
            VISICAD.VISIList allCategorys = new VISICAD.VISIList();
            allCategorys.Init(0, 2);
            VISICAD.VISIList allTypes = new VISICAD.VISIList();
            allTypes.Init(1, 7);
            allTypes.AddItem(neuesMessProjekt.Elektrodenbody);
            MyVisiObjects.MyAppl.SetVisibleEntities(allCategorys, allTypes);
        }
        /// <summary>
        /// Accepts the body with the stored ID if the lookup reports no error and the body has at
        /// least one face. Otherwise it warns the user, more strongly when the open file name also
        /// differs, and lets the user pick a body. Cancelling a warning throws "Benutzerabbruch";
        /// picking nothing throws an ArgumentException.
        /// </summary>
        private static VISICAD.VISIBody getGültigesWerkstück(MessProjektSurrogate MPSurrogate)
        {
            // The ID data is initialised right before the stored ID is looked up.
            MyVisiObjects.MyAppl.InitVeroIDData();
            VISICAD.VISIBody gefundenabgefragtesWerkstück = MyVisiObjects.MyAppl.GetBodyFromID(MPSurrogate.BodyID_Werkstück);
            gefundenabgefragtesWerkstück.GetAttrib();
            
            if (gefundenabgefragtesWerkstück.LastError == 0 && gefundenabgefragtesWerkstück.Faces.Count > 0)
            {
                return gefundenabgefragtesWerkstück;
            }
            //Werkstück gefunden, aber der erste Check hat ergeben, dass es nicht stimmt
            //Also frag nach VISIFIlename
            MyCurrentVisiFile.getFileNameAndDirFromOpenedWkf();
            // The open file name is compared with the stored one only to choose between the milder
            // and the stronger warning; both branches lead to the same pick.
            if (MyCurrentVisiFile.VisiFileName.Equals(MPSurrogate.WkfName))
            {
                if (MessageBox.Show("Das Werkstück konnte nicht mehr zugeordnet werden.\n Neues Werkstück wählen?", "Hinweis", MessageBoxButton.OKCancel, MessageBoxImage.Warning) != MessageBoxResult.OK)
                {
                    throw new Exception("Benutzerabbruch");
                }
                //sonst nichts machen
            }
            else
            {
                if (MessageBox.Show("Weder Werkstück noch Datei stimmen mit dem MessProjekt überein!\nSoll trotzdem ein neues Werkstück gewählt werden?\n WARNUNG: Kollisionen sind dadurch möglich!", "Warnung", MessageBoxButton.OKCancel, MessageBoxImage.Hand) != MessageBoxResult.OK)
                {
                    throw new Exception("Benutzerabbruch");
                }
                //sonst nichts machen
            }
            gefundenabgefragtesWerkstück = Picker.pickBodyAbsolut(null);
            if(gefundenabgefragtesWerkstück == null)
            { 
                throw new ArgumentException("Es wurde kein Werkstück ausgewählt. Import abgebrochen!");
            }
            return gefundenabgefragtesWerkstück;
        }

        /// <summary>
        /// Returns false only when the current plane already has the stored name. Otherwise it
        /// tries a lookup by name and returns true on success. If the name is empty or the lookup
        /// fails, it builds a plane from three points, names it when a name is stored, and throws
        /// if creation fails.
        /// </summary>
        private static bool finde_neueWorkplane(ref VISICAD.VISIWorkPlane erzeugungsWP, MessPunktSurrogate currentSurr) //überprüfers über Name
        {
            if (!string.IsNullOrEmpty(currentSurr.WorkplaneName))
            {
                if (!string.IsNullOrEmpty(erzeugungsWP.Name) && erzeugungsWP.Name.Equals(currentSurr.WorkplaneName))
                {
                    //passt schon
                    return false;
                }
                else
                {
                    // GetByName works on the passed plane object, and its LastError decides
                    // whether the lookup counts as found.
                    erzeugungsWP.GetByName(currentSurr.WorkplaneName);
                    if (erzeugungsWP.LastError == 0)
                    {
                        return true;
                    }
                }
            }
            // The plane is defined by origin, origin plus X axis and origin plus Y axis. For
            // example, origin (10,0,0) with axes (1,0,0) and (0,1,0) gives the points (10,0,0),
            // (11,0,0) and (10,1,0).
            VISICAD.VISIList punkteUndVectoren = new VISICAD.VISIList();
            punkteUndVectoren.Init(3, 4);
            VISICAD.VISIPoint origin = new VISICAD.VISIPoint();
            origin.Put(currentSurr.WorkplaneOrigin.X, currentSurr.WorkplaneOrigin.Y, currentSurr.WorkplaneOrigin.Z);
            punkteUndVectoren.AddItem(origin);
            //creiere Punkt für x-Punkt+list.add
            VISICAD.VISIPoint XPoint = origin.Clone();
            XPoint.X += currentSurr.WorkplaneVektor_XAxis.CX;
            XPoint.Y += currentSurr.WorkplaneVektor_XAxis.CY;
            XPoint.Z += currentSurr.WorkplaneVektor_XAxis.CZ;
            punkteUndVectoren.AddItem(XPoint);

            VISICAD.VISIPoint YPoint = origin.Clone();
            YPoint.X += currentSurr.WorkplaneVektor_YAxis.CX;
            YPoint.Y += currentSurr.WorkplaneVektor_YAxis.CY;
            YPoint.Z += currentSurr.WorkplaneVektor_YAxis.CZ;
            punkteUndVectoren.AddItem(YPoint);
            erzeugungsWP.Create(punkteUndVectoren);
            if (erzeugungsWP.LastError == 0)
            {
                if (!string.IsNullOrEmpty(currentSurr.WorkplaneName))
                {
                    erzeugungsWP.SetName(currentSurr.WorkplaneName);
                }
            }
            else
            {
                throw new Exception("Keine passende Arbeitsebene gefunden: Beim Erzeugen einer neuen passenden Arbeitsebene ist ein Fehler aufgetreten.");
            }
            return true;
        }

        /// <summary>
        /// Needs a magazine probe with exactly the stored name and an exactly equal radius. If none
        /// exists, the tool window opens with a prefilled standard probe; after OK the lookup runs
        /// again, so it repeats until a match is found or the user cancels, which throws.
        /// </summary>
        private static ToolManager.ITaster finde_passendenTaster(MessPunktSurrogate currentMPsurr)
        {
            ToolManager.ITaster passenderTaster = ToolManager.TasterMagazin.LoadAndGet.TasterListe.FirstOrDefault(taster => taster.TasterName.Equals(currentMPsurr.TasterName) && taster.Tasterradius_in_mm == currentMPsurr.TasterRadius);
            if (passenderTaster == null)
            {
                // Resets the cursor to an arrow before the message box and dialog; after OK it is
                // set back to the wait cursor.
                Mouse.OverrideCursor = Cursors.Arrow;
                MessageBox.Show("Es konnte kein passender Taster mit Name \"" + currentMPsurr.TasterName + "\" und Radius " + currentMPsurr.TasterRadius + " im Magazin gefunden werden.\n" +
                                            "Ein Standard mit passendem Namen wurde erstellt, bitte überprüfen Sie die Daten und bestätigen Sie die Magazinverwaltung mit OK oder brechen Sie den Imporvorgang ab.",
                                            "Fehlerbericht",MessageBoxButton.OK,MessageBoxImage.Exclamation);
                ToolsWindow myToolsWindow = new ToolsWindow();
                // The cast requires the standard probe to be a Taster_Userdefined; any other type
                // throws InvalidCastException here.
                Taster_Userdefined todefaultTaster = (Taster_Userdefined)TasterMagazin.getStandardTaster();
                todefaultTaster.TasterName = currentMPsurr.TasterName;
                todefaultTaster.Tasterradius_in_mm = currentMPsurr.TasterRadius;
                // The shaft radius is set to half the stored tip radius, e.g. 1.5 mm gives a shaft
                // radius of 0.75 mm.
                todefaultTaster.TasterSchaftRadius_in_mm = currentMPsurr.TasterRadius * 0.5;
                myToolsWindow.AddNew_FromExterior(todefaultTaster);
                if (myToolsWindow.ShowDialog() == true)
                {
                    Mouse.OverrideCursor = Cursors.Wait;
                    // The recursive call queries the magazine through LoadAndGet again, so the
                    // probe just confirmed in the dialog can be found.
                    return finde_passendenTaster(currentMPsurr);
                }
                else
                {
                    throw new Exception("Benutzerabbruch, passender Taster benötigt!");
                }
            }
            return passenderTaster;
        }
        #endregion
        #endregion



    }
}
