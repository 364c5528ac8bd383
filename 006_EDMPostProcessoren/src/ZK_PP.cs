/*
 * Writes one XML file per workpiece, describing its electrodes in the ZK_Schema CAM structure.
 * Each exportierePP call resets state through init and stores the project and the caller's path.
 * For each workpiece it builds a CAM object from getHeader and getData, writes it with
 * ZK_XML_Writer and records the file. getData leads to getOrder, which turns each non-empty
 * electrode set into one logical electrode via getLogEleFromEDMSET. The first electrode of the set
 * supplies dimensions, measurement fields and stage data, while every electrode in the set adds a
 * position. The overload taking selected names first prunes the project's own groups, sets and
 * electrodes in place.
 */
using ZK_Schema = GemeinsamePP_Klassen.ZK_Schema;
using GemeinsamePP_Klassen;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Xml.Serialization;
using VisiElektrodeData;

namespace EDM_PostProcessoren
{
    public class ZK_PP : EDM_PP_V2
    {

        /// <summary>
        /// Project of the current export. getHeader and getData read its author and comment, so it
        /// must be set before a CAM object is built.
        /// </summary>
        private Projekt myVisiProjekt;
        private string fileNameVomAufrufer;
        /// <summary>
        /// Files written by the current call. init replaces this list rather than clearing it, so a
        /// list returned earlier is not emptied by a later call.
        /// </summary>
        private List<FileInfo> erzeugtefiles;

        public ZK_PP()
        {
            init();
        }

        private void init()
        {
            myVisiProjekt = null;
            fileNameVomAufrufer = "";
            erzeugtefiles = new List<FileInfo>();
        }

        /// <summary>
        /// Erzeugt die Postprossorausgabe für die EDM-Eletroden.
        /// </summary>
        /// <param name="p">Projektdaten aus edmLink</param>
        /// <param name="FileNameforExport">Pfadangabe unter der die Postprocessor-Dateien gespeichert werden sollen</param>
        /// <returns>Eine Liste mit den von Schnittstelle erzeugten Files</returns>
        /// ***overridemeorrides*** inherited from base -> do not remove this comment 

        public List<FileInfo> exportierePP(Projekt p, string FileNameforExport, string[] SelectedElektrodeNames)
        {
            // Resetting first ensures that files from a previous call are not reported again.
            init();
            myVisiProjekt = p;
            fileNameVomAufrufer = FileNameforExport;

            foreach (Werkstueck item in myVisiProjekt.Werkstuecke)
            {
                // Workpieces with no selected electrode are skipped entirely: they produce no file
                // and are left unmodified.
                bool atLeastOneIsSelected = item.EdmGruppen.Exists(grp => grp.Edm_Sets.Exists(set => set.Elektroden.Exists(ele => SelectedElektrodeNames.Contains(ele.myRohdaten.name))));

                if (atLeastOneIsSelected)
                {
                    List<EDM_Group> groupsNotExported = new List<EDM_Group>();

                    foreach (var group in item.EdmGruppen)
                    {
                        List<EDM_Set> setNotExported = new List<EDM_Set>();

                        foreach (var edmSet in group.Edm_Sets)
                        {
                            // Removes unselected electrodes from the project's own lists, so the
                            // caller's Projekt is changed by this export. For example, a set
                            // holding A and B with only A selected keeps just A.
                            edmSet.Elektroden.RemoveAll(ele => !SelectedElektrodeNames.Contains(ele.myRohdaten.name));

                            if (edmSet.Elektroden.Count == 0)
                            {
                                setNotExported.Add(edmSet);
                            }
                        }

                        // Empty sets are collected during the loop and removed afterwards, because
                        // removing from Edm_Sets while a foreach enumerates it would throw
                        // InvalidOperationException.
                        group.Edm_Sets.RemoveAll(set => setNotExported.Contains(set));

                        if (group.Edm_Sets.Count == 0)
                        {
                            groupsNotExported.Add(group);
                        }
                    }

                    // Groups are handled the same way: a group is dropped once all of its sets
                    // have been removed.
                    item.EdmGruppen.RemoveAll(group => groupsNotExported.Contains(group));

                    //+++ Serialize +++
                    ZK_Schema.CAM cam = getZKProjektFromVisiWerkstueck(item);
                    string filename = berechneFilename(item);
                    // Serialisierung Strom in die Datei
                    ZK_Schema.ZK_XML_Writer.writeXML(cam, filename);
                    erzeugtefiles.Add(new FileInfo(filename));
                }
            }

            return erzeugtefiles;
        }

        public List<FileInfo> exportierePP(Projekt p, string FileNameforExport)
        {
            init();
            myVisiProjekt = p;
            fileNameVomAufrufer = FileNameforExport;

            foreach (Werkstueck item in myVisiProjekt.Werkstuecke)
            {
                //+++ Serialize +++
                ZK_Schema.CAM cam = getZKProjektFromVisiWerkstueck(item);
                string filename = berechneFilename(item);
                // Serialisierung Strom in die Datei
                ZK_Schema.ZK_XML_Writer.writeXML(cam, filename);
                erzeugtefiles.Add(new FileInfo(filename));
            }

            return erzeugtefiles;
        }

        private string berechneFilename(Werkstueck item)
        {
            // Only the directory of the caller's file name is used. Each workpiece is written to
            // "<directory>\<workpiece name>.xml"; for example, a caller path in folder "Export"
            // and workpiece "WP1" give "Export\WP1.xml".
            string FileDir = Path.GetDirectoryName(fileNameVomAufrufer);
            string workpieceName = item.Name;
            // An empty workpiece name falls back to "workpiece", so the file name is never just
            // ".xml".
            if (workpieceName == "")
            {
                workpieceName = "workpiece";
            }

            string filename = FileDir + "\\" + workpieceName + ".xml";
            return filename;
        }

        private ZK_Schema.CAM getZKProjektFromVisiWerkstueck(Werkstueck ws)
        {
            ZK_Schema.CAM d = new ZK_Schema.CAM();

            ZK_Schema.Header e = getHeader();
            d.header = e;

            ZK_Schema.Data p = getData(ws);
            d.data = p;

            return d;
        }

        private ZK_Schema.Data getData(Werkstueck item)
        {
            // +++ daten +++
            ZK_Schema.Data d = new ZK_Schema.Data();
            ZK_Schema.Project e = new ZK_Schema.Project();
            // A configured ProjektName always wins. Otherwise a nonzero ProjektNameLinksLaenge
            // that does not exceed the workpiece name's length keeps that many leading characters,
            // so 4 turns "AB12-Form" into "AB12". A zero length, or a name shorter than it, keeps
            // the full workpiece name.
            if (edmLink_Configuration.globalConfigZKGenius.ProjektName != "")
            {
                e.Name = edmLink_Configuration.globalConfigZKGenius.ProjektName;
            }
            else if (item.Name.Length >= edmLink_Configuration.globalConfigZKGenius.ProjektNameLinksLaenge)
            {
                if (edmLink_Configuration.globalConfigZKGenius.ProjektNameLinksLaenge != 0)
                {
                    e.Name = item.Name.Substring(0, edmLink_Configuration.globalConfigZKGenius.ProjektNameLinksLaenge);
                }
                if (edmLink_Configuration.globalConfigZKGenius.ProjektNameLinksLaenge == 0)
                {
                    e.Name = item.Name;

                }
            }
            else
            {
                e.Name = item.Name;
            }
            // The remark is the project comment, so every workpiece file carries the same text.
            e.Remark = myVisiProjekt.Kommentar;
            // --- Order
            e.order = getOrder(item);

            d.project = e;
            return d;
        }

        private ZK_Schema.Order getOrder(Werkstueck item)
        {
            ZK_Schema.Order d = new ZK_Schema.Order();


            // Uses the configured project name or else the full workpiece name, without the
            // truncation applied in getData.
            if (edmLink_Configuration.globalConfigZKGenius.ProjektName != "")
            {
                d.Name = edmLink_Configuration.globalConfigZKGenius.ProjektName;
            }
            else
            {
                d.Name = item.Name;
            }
            ZK_Schema.LogWrk f = new ZK_Schema.LogWrk();
            f.Name = item.Name;
            // The workpiece is listed once, with count 1.
            f.Count = 1;
            d.Werkstück = f;
            foreach (EDM_Group item2 in item.EdmGruppen)
            {
                foreach (EDM_Set set in item2.Edm_Sets)
                {
                    // Guards getLogEleFromEDMSET, which needs a first electrode; in the export of
                    // all electrodes, sets are not pruned beforehand, so empty ones can reach this
                    // point.
                    if (set.Elektroden.Count >= 1)
                    {
                        ZK_Schema.LogEleZK g = getLogEleFromEDMSET(set, item);
                        d.AddElektrode(g);
                    }

                }
            }
            return d;
        }

        private ZK_Schema.LogEleZK getLogEleFromEDMSET(EDM_Set set, Werkstueck ws)
        {
            // je besonderheiten der elektroden eine behandlung
            // log elektrode
            Electrode e = set.Elektroden.First();
            // Only the first electrode of the set supplies name, material, dimensions and stage
            // data; the others contribute nothing but their positions.
            ZK_Schema.LogEleZK f = new ZK_Schema.LogEleZK();
            f.Name = e.myRohdaten.name;
            f.RawMat = e.myRohdaten.material;
            schreibeAbmaßeInLogEle(f, e);
            schreibeMesspunkteInLogEle(f, e);
            ErzeugePhysEleInLogEle(f, e);
            // One EroPos per electrode of the set, in list order, each tagged with the workpiece
            // name.
            foreach (var item in set.Elektroden)
            {
                // positionsdaten
                ZK_Schema.EroPos g = ErzeugeEroPosAusElectrode(item, ws.Name);
                f.AddPosition(g);
            }
            return f;
        }

        private void schreibeMesspunkteInLogEle(ZK_Schema.LogEleZK zkLogEle, Electrode visiEle)
        {
            // Every measurement-related field of the logical electrode ends up null, whatever the
            // section value.
            zkLogEle.MeasDim = null;
            zkLogEle.MeasSizeX = null;
            zkLogEle.MeasSizeY = null;
            zkLogEle.MeasSizeZ = null;

            if (visiEle.myGeometriedaten.section == "0")
            {
                zkLogEle.MeasProgType = null;
                zkLogEle.MeasureProg = null;
            }
            else
            {
                zkLogEle.MeasProgType = null;
                zkLogEle.MeasureProg = null;
            }

            zkLogEle.BaseHeight = null;
            zkLogEle.BlankHeight = null;
            zkLogEle.EdgeDistance = null;
            zkLogEle.MeasZPointX = null;
            zkLogEle.MeasZPointY = null;
            zkLogEle.MeasZPointZ = null;
            zkLogEle.TolMax = null;
            zkLogEle.TolMin = null;
            zkLogEle.SafetyDistance = null;
            zkLogEle.CadModel = null;
            zkLogEle.PresetStylus = null;
            zkLogEle.PrestTip = null;
            zkLogEle.QMStylus = null;
            zkLogEle.QMTip = null;
            zkLogEle.MeasureSafetyHeight = null;
            zkLogEle.MeasurePointFile = null;
        }

        /// <summary>
        /// Erzeugt aus einer Elektrode die Positionsdaten für die Elektrode
        /// </summary>
        private ZK_Schema.EroPos ErzeugeEroPosAusElectrode(Electrode item, string WerkstueckName)
        {
            //+++ epos +++
            ZK_Schema.EroPos f = new ZK_Schema.EroPos();
            f.workpieceName = WerkstueckName;
            // Three points in millimetres (end, first start and second start), each tuple item
            // cast to float. The same rotation angle in degrees serves as the C value for all
            // three.
            f.EndPosX = (float)item.myPositionsdaten.getEndPunktInMM().Item1;
            f.EndPosY = (float)item.myPositionsdaten.getEndPunktInMM().Item2;
            f.EndPosZ = (float)item.myPositionsdaten.getEndPunktInMM().Item3;
            f.EndPosC = (float)item.myPositionsdaten.RotationswinkelInGrad;
            f.StartPosX = (float)item.myPositionsdaten.getStart1PunktInMM().Item1;
            f.StartPosY = (float)item.myPositionsdaten.getStart1PunktInMM().Item2;
            f.StartPosZ = (float)item.myPositionsdaten.getStart1PunktInMM().Item3;
            f.StartPosC = (float)item.myPositionsdaten.RotationswinkelInGrad;
            f.SecPosX = (float)item.myPositionsdaten.getStart2PunktInMM().Item1;
            f.SecPosY = (float)item.myPositionsdaten.getStart2PunktInMM().Item2;
            f.SecPosZ = (float)item.myPositionsdaten.getStart2PunktInMM().Item3;
            f.SecPosC = (float)item.myPositionsdaten.RotationswinkelInGrad;
            return f;
        }

        private void ErzeugePhysEleInLogEle(ZK_Schema.LogEleZK zkLogEle, Electrode visiEle)
        {
            // Each of the four stages is filled only when its count is positive and is otherwise
            // set to null. All stages share the electrode's orbit pattern, an empty GenProg and
            // the same Quadratic flag; they differ only in count and undersize in millimetres.
            if (visiEle.AnzahlSchruppelektroden > 0)
            {
                ZK_Schema.Roughing g = new ZK_Schema.Roughing();
                g.Count = visiEle.AnzahlSchruppelektroden;
                g.UnderSize = (float)visiEle.myTechnologiedaten.roughing_UntermaßInMillimeter;
                g.EroCycle = visiEle.myTechnologiedaten.orbit_pattern;
                g.GenProg = "";
                g.Quadratic = erzeugeIntFuerQoadratic(visiEle.myRohdaten.undersize_model).ToString();

                zkLogEle.Schruppen = g;
            }
            else
            {
                zkLogEle.Schruppen = null;
            }
            if (visiEle.AnzahlVorschlichtelektroden > 0)
            {
                ZK_Schema.PreFinishing g = new ZK_Schema.PreFinishing();
                g.Count = visiEle.AnzahlVorschlichtelektroden;
                g.UnderSize = (float)visiEle.myTechnologiedaten.semifinishing_UntermaßInMillimeter;
                g.EroCycle = visiEle.myTechnologiedaten.orbit_pattern;
                g.GenProg = "";
                g.Quadratic = erzeugeIntFuerQoadratic(visiEle.myRohdaten.undersize_model).ToString();
                zkLogEle.Vorschlichten = g;
            }
            else
            {
                zkLogEle.Vorschlichten = null;
            }
            if (visiEle.AnzahlSchlichtelektroden > 0)
            {
                ZK_Schema.Finishing g = new ZK_Schema.Finishing();
                g.Count = visiEle.AnzahlSchlichtelektroden;
                g.UnderSize = (float)visiEle.myTechnologiedaten.finishing_UntermaßInMillimeter;
                g.EroCycle = visiEle.myTechnologiedaten.orbit_pattern;
                g.GenProg = "";
                g.Quadratic = erzeugeIntFuerQoadratic(visiEle.myRohdaten.undersize_model).ToString();
                zkLogEle.Schlichten = g;
            }
            else
            {
                zkLogEle.Schlichten = null;
            }
            if (visiEle.AnzahlPolierelektroden > 0)
            {
                ZK_Schema.Polishing g = new ZK_Schema.Polishing();
                g.Count = visiEle.AnzahlPolierelektroden;
                g.UnderSize = (float)visiEle.myTechnologiedaten.polishing_UntermaßInMillimeter;
                g.EroCycle = visiEle.myTechnologiedaten.orbit_pattern;
                g.GenProg = "";
                g.Quadratic = erzeugeIntFuerQoadratic(visiEle.myRohdaten.undersize_model).ToString();
                zkLogEle.Polieren = g;
            }
            else
            {
                zkLogEle.Polieren = null;
            }
        }

        private int erzeugeIntFuerQoadratic(string quadratic)
        {
            // The comparison is case-insensitive through ToLower, so "Quadratic" or "QUADRATISCH"
            // give 1 and any other text gives 0. A null model string throws
            // NullReferenceException.
            if ((quadratic.ToLower() == "quadratisch") || (quadratic.ToLower() == "quadratic"))
            {
                return 1;
            }
            else
            {
                return 0;
            }
        }

        private void schreibeAbmaßeInLogEle(ZK_Schema.LogEleZK zkLogEle, Electrode visiEle)
        {
            bool rund = false;
            // Section "0" marks a round electrode; any other value is treated as rectangular.
            if (visiEle.myGeometriedaten.section == "0")
            {
                rund = true;
            }
            else
            {
                rund = false;
            }
            if (rund)
            {
                double durchmesserMillimeter = visiEle.myGeometriedaten.radiusInMillimeter;
                // The float cast is applied before the doubling, so a radius of 5.0 gives
                // DimensionX 10 and DimensionY 0.
                zkLogEle.DimensionX = (float)durchmesserMillimeter * 2;
                zkLogEle.DimensionY = 0;
            }
            else
            {
                zkLogEle.DimensionX = (float)visiEle.myGeometriedaten.widthInMillimeter;
                zkLogEle.DimensionY = (float)visiEle.myGeometriedaten.depthInMillimeter;
            }
            // Z uses heigthInMillimeter, whereas the report export uses totalheigthInMillimeter
            // for its dimension column.
            zkLogEle.DimensionZ = (float)visiEle.myGeometriedaten.heigthInMillimeter;
        }

        private ZK_Schema.Header getHeader()
        {
            ZK_Schema.Header r = new ZK_Schema.Header();
            // Date of the call, without time, in the current culture's short date pattern.
            r.Date = DateTime.Now.Date.ToShortDateString();
            r.User = myVisiProjekt.Author;
            // An empty author is replaced with "Author"; a null author is kept as null.
            if (r.User == "")
                r.User = "Author";
            r.Version = "1.0";
            return r;
        }
    }
}
