/*
 * Creates the probe and path geometry of a measuring point in the VISI model, using the shared
 * MyVisiObjects application, solid factory and database. erzeugeTaster picks the build path by
 * probe type. A parametric probe is built from a sphere and a shaft cylinder united into one body,
 * plus an optional holder cylinder. A CAD probe is merged from its file at the probe point, and
 * its bodies are found by comparing solid IDs. erzeugeTasterGeo, when simulation geometry is
 * enabled, appends the surface point and two segments to the database and stores their keys and
 * end points on the measuring point.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.InteropServices;
using VISICAD;
using ZENLELIN.Utility.Datenmodell_VISI;
using System.IO;
using ToolManager;

namespace DatenModell.Utility
{
    public static class TasterFactory
    {
        /// <summary>
        /// The two type checks are independent rather than else-if. A probe of neither type gets no
        /// bodies, and TasterBodyList stays as it was.
        /// </summary>
        public static void erzeugeTaster(MesspunktVisi currMP)
        {
            if ( currMP.CurrentTaster is Taster_MitCAD )
            {
                erzeugeCADTaster(currMP);
            }

            if (currMP.CurrentTaster is Taster_Userdefined)
            {
                erzeugeTasterMitParameter(currMP);
            }

        }


        /// <summary>
        /// Builds the parametric probe from Taster_Userdefined values given in metres, except the
        /// holder dimensions, which are given in millimetres. Sphere and shaft both start at
        /// Tasterpunkt.
        /// </summary>
        private static void erzeugeTasterMitParameter(MesspunktVisi currMP)
        {
            var taster = currMP.CurrentTaster as Taster_Userdefined;
            VISICAD.VISIMatrix currWPMatrix            = new VISIMatrix();
            VISICAD.VISIMatrix currWPMatrixTransponiert= new VISIMatrix();

            VISIBody kugelBody      = new VISIBody();
            VISIBody cylinderBody   = new VISIBody();
            VISIBody halterBody     = new VISIBody();

            VISIList bodyList = new VISIList();
            VISIPoint halterMittelPunkt = new VISIPoint();

            VISISolidFactory solFactory = MyVisiObjects.MySolidFactory;
            VISIWorkPlane wp            = new VISIWorkPlane();
            VISIFace taster_Flaeche     = new VISIFace();

            // The default work plane supplies the orientation of every solid built here: XAxis as
            // the reference direction and ZAxis as the probe axis.
            wp.GetDefault();
            wp.WorkPlaneWorld(out currWPMatrix, out currWPMatrixTransponiert);

            //erzeugung der Kugel
            solFactory.CreateSphere(currMP.CurrentTaster.Tasterradius_in_Meter, currMP.Tasterpunkt, wp.XAxis, wp.ZAxis);
            // Attributes are read with GetAttrib, changed, then written back with UpdateAttribute;
            // every body created here repeats this pattern.
            solFactory.Result.GetAttrib();
            solFactory.Result.Attribute.ColorIndex = taster.TasterKugelFarbe;
            solFactory.Result.Attribute.Name = "TasterKugel";
            solFactory.Result.UpdateAttribute();
            kugelBody = solFactory.Result;
            // Faces are indexed from 1; the sphere's first face also gets the ball colour.
            taster_Flaeche = kugelBody.Faces.Item(1);
            taster_Flaeche.ColorIndex = taster.TasterKugelFarbe;
            
            //erzeugung des Schafts
            solFactory.CreateCylinder(taster.TasterSchaftRadius_in_Meter, taster.TasterLaenge_in_Meter, currMP.Tasterpunkt, wp.XAxis, wp.ZAxis);
            solFactory.Result.GetAttrib();
            solFactory.Result.Attribute.ColorIndex = taster.TasterFarbe;
            solFactory.Result.Attribute.Name = "TasterSchaft";
            solFactory.Result.UpdateAttribute();
            cylinderBody = solFactory.Result;

            // Shaft and sphere are united. Only the united result, named TasterBody, goes into
            // TasterBodyList, not the two separate bodies.
            bodyList.Init(2,7);
            bodyList.AddItem(cylinderBody);
            bodyList.AddItem(kugelBody);
            solFactory.Unite(bodyList);
            solFactory.Result.GetAttrib();
            solFactory.Result.Attribute.Name = "TasterBody";
            solFactory.Result.UpdateAttribute();
            VISIBody tasterBody = solFactory.Result;
            // Add appends to whatever TasterBodyList already holds, whereas the CAD path replaces
            // the list.
            currMP.TasterBodyList.Add(tasterBody);

            //erzeugen des tasterHalters		
            if (taster.TasterHalterOn == true)
            {
                halterMittelPunkt = currMP.Tasterpunkt;
                // The holder centre is Tasterpunkt shifted by the shaft length along the work
                // plane Z axis. For example, point (0.01, 0, 0), length 0.05 m and Z axis (0, 0,
                // 1) give (0.01, 0, 0.05).
                double halterMittelPunktX = halterMittelPunkt.X + taster.TasterLaenge_in_Meter * wp.ZAxis.CX;
                double halterMittelPunktY = halterMittelPunkt.Y + taster.TasterLaenge_in_Meter * wp.ZAxis.CY;
                double halterMittelPunktZ = halterMittelPunkt.Z + taster.TasterLaenge_in_Meter * wp.ZAxis.CZ;
                halterMittelPunkt.Put(halterMittelPunktX, halterMittelPunktY, halterMittelPunktZ);


                
                // Holder radius and height are converted from millimetres to metres, so a 6 mm
                // radius becomes 0.006.
                solFactory.CreateCylinder((taster.TasterHalterRadius_in_mm * 0.001), (taster.TasterHalterHoehe_in_mm * 0.001), halterMittelPunkt, wp.XAxis, wp.ZAxis);
                solFactory.Result.GetAttrib();
                solFactory.Result.Attribute.ColorIndex = taster.TasterFarbe;
                solFactory.Result.Attribute.Name = "TasterHalter";
                solFactory.Result.UpdateAttribute();
                halterBody = solFactory.Result;
                currMP.TasterBodyList.Add(halterBody);
            }
   
            MyVisiObjects.MyAppl.UpdateSolidsOnScreen();
        }
        
        /// <summary>
        /// Merges the probe's CAD file at Tasterpunkt and identifies its bodies by ID. IDs from the
        /// solid list read before the merge are removed from a dictionary built from the list read
        /// after it. The bodies that remain become the new TasterBodyList.
        /// </summary>
        private static void erzeugeCADTaster(MesspunktVisi currMP)
        {
            var taster = currMP.CurrentTaster as Taster_MitCAD;
            VISICAD.VISIMatrix currWPMatrix = new VISIMatrix();
            VISICAD.VISIMatrix currWPMatrixTransponiert = new VISIMatrix();
            VISIWorkPlane wp = new VISIWorkPlane();
            VISIFace taster_Flaeche = new VISIFace();

            wp.GetDefault();
            wp.WorkPlaneWorld(out currWPMatrix, out currWPMatrixTransponiert);

            VISIApplication _Appl = MyVisiObjects.MyAppl;
            VISISolidFactory _SolFactory = MyVisiObjects.MySolidFactory;
            VISIPoint _Tasterpunkt = currMP.Tasterpunkt;

            _SolFactory.ReadAllSolids();
            VISIList _SolIDsVorher = new VISIList();
            _SolIDsVorher.Init(_SolFactory.ResultList.Count, 7);
            _SolIDsVorher = _SolFactory.ResultList;
            var _TasterSolIDs = new List<int>();
           

            // The file is checked before MergeFileEx, so a missing file throws without adding
            // anything to the model.
            if (!File.Exists(taster.FullNameToTasterWkf))
                throw new FileNotFoundException("Die zum CAD-Taster gehörende Datei konnte nicht gefunden werden!");

            _Appl.MergeFileEx( taster.FullNameToTasterWkf, _Tasterpunkt, 1.0, 0.0, 0);
            _SolFactory.ReadAllSolids();

            VISIList _SolIDsNachher = new VISIList();
            _SolIDsNachher.Init(_SolFactory.ResultList.Count, 7);
            _SolIDsNachher = _SolFactory.ResultList;

            var _SolIDDict = new Dictionary<int, VISIBody>();

            // VISIList items run from 1 to Count inclusive, which sets both loop bounds.
            for(int i = 1; i <= _SolIDsVorher.Count; i++)
            {
                int dbKeyDesSolids = 0;
                VISIBody currBody = (VISICAD.VISIBody)_SolIDsVorher.Item(i);
                currBody.GetAttrib();
                currBody.GetBodyID(ref dbKeyDesSolids);
                _TasterSolIDs.Add(dbKeyDesSolids);
            }
              

            for (int i = 1; i <= _SolIDsNachher.Count; i++)
            {

                int dbKeyDesSolids = 0;
                VISIBody currBody = (VISICAD.VISIBody)_SolIDsNachher.Item(i);
                currBody.GetAttrib();
                currBody.GetBodyID(ref dbKeyDesSolids);
                // Dictionary.Add throws ArgumentException if two bodies report the same ID.
                _SolIDDict.Add(dbKeyDesSolids, currBody);
            }

            // Remove on an ID absent from the dictionary does nothing, so no check is needed
            // first.
            foreach (var taster_Key in _TasterSolIDs)
                _SolIDDict.Remove(taster_Key);

            var tasterListe = new List<VISIBody>();
            tasterListe.AddRange(_SolIDDict.Values);
            // Assignment replaces the list rather than appending to it.
            currMP.TasterBodyList = tasterListe;

            _Appl.UpdateSolidsOnScreen();
        }

        /// <summary>
        /// Draws the measuring point and its two path segments into the VISI database, only when
        /// globalConfigSystem.ZeichneSimulationsGeo is set. Otherwise nothing is drawn and no key
        /// or point on currMP changes.
        /// </summary>
        public static void erzeugeTasterGeo( MesspunktVisi currMP)
        {

            VISIList _DrawnElements = new VISIList();
            VISIAttribute _UsedAttribut = new VISIAttribute();
            VISIElement _UsedElement = new VISIElement();
            VISIMatrix currWPMatrix = new VISIMatrix();
            VISIMatrix currWPMatrixTransponiert = new VISIMatrix();


            VISIWorkPlane wp = new VISIWorkPlane();
            wp.GetDefault();
            wp.WorkPlaneWorld(out currWPMatrix, out currWPMatrixTransponiert);

            VISIDatabase visiDB = MyVisiObjects.MyDB;
            VISIElement _NewElement;
            Int32 _NewDBKey;


            _NewElement = new VISIElement();

            if (globalConfigSystem.ZeichneSimulationsGeo)
            {
                // The surface point is appended with no work attribute. Its database key is read
                // from WorkDBKey right after AppendElement.
                visiDB.WorkAttribute = null;
                _NewElement.Type = 1;
                _NewElement.Data = currMP.Flächenpunkt;
                visiDB.WorkElement = _NewElement;

                visiDB.AppendElement();
                visiDB.Draw();

                _NewDBKey = visiDB.WorkDBKey;
                currMP.dbKeyMesspunkt = _NewDBKey;


                _DrawnElements.Init(0, 6);
                VISIPoint _UsedPoint = new VISIPoint();

                // This is the offset in metres from Tasterpunkt along NormVector_Abs: approach
                // length minus probe radius, both in millimetres, divided by 1000. For example, 10
                // mm and 2 mm give 0.008 m.
                double cd_diff = (currMP.Anfahrlaenge_mm - currMP.CurrentTaster.Tasterradius_in_mm) / 1000d;
                _UsedPoint.X = currMP.Tasterpunkt.X + cd_diff * currMP.NormVector_Abs.CX;
                _UsedPoint.Y = currMP.Tasterpunkt.Y + cd_diff * currMP.NormVector_Abs.CY;
                _UsedPoint.Z = currMP.Tasterpunkt.Z + cd_diff * currMP.NormVector_Abs.CZ;
                currMP.EckpunktAnfahren = _UsedPoint;

                VISISegment _UsedSegment = new VISISegment();
                _UsedSegment.P1.X = _UsedPoint.X;
                _UsedSegment.P1.Y = _UsedPoint.Y;
                _UsedSegment.P1.Z = _UsedPoint.Z;

                Double xWertSegmentPunkt2 = 0.0d;

                VISIPoint _TransformedPoint = new VISIPoint();
                _TransformedPoint = _UsedPoint;

                // The point is passed through the work plane matrix so its Z can be compared with
                // the workpiece Zmax in work plane coordinates.
                VISIElement _MatrixElement = new VISIElement();
                _MatrixElement.Type = 1;
                _MatrixElement.Data = _TransformedPoint;
                _MatrixElement.WorkMatrix = currWPMatrix;
                _MatrixElement.ApplyMatrix();
                _TransformedPoint = (VISIPoint)_MatrixElement.Data;


                // This is the height to climb from the approach point, with Zmax and
                // SicherheitsEbene converted from millimetres. For example, Zmax 50 mm,
                // transformed Z 0.02 m and SicherheitsEbene 10 mm give 0.05 − 0.02 + 0.01 = 0.04
                // m.
                xWertSegmentPunkt2 = currMP.Werkstueck.Zmax / 1000d - _TransformedPoint.Z;

                xWertSegmentPunkt2 = xWertSegmentPunkt2 + (currMP.SicherheitsEbene / 1000d);
		        
                // The segment end is the approach point moved by that height along the work plane
                // Z axis, and it is saved as StartpunktEilgang.
                _UsedSegment.P2.X = _UsedSegment.P1.X + xWertSegmentPunkt2 * wp.ZAxis.CX;
                _UsedSegment.P2.Y = _UsedSegment.P1.Y + xWertSegmentPunkt2 * wp.ZAxis.CY;
    	        _UsedSegment.P2.Z = _UsedSegment.P1.Z + xWertSegmentPunkt2 * wp.ZAxis.CZ;


                currMP.StartpunktEilgang = _UsedSegment.P2;


                _UsedElement.Type = 2;
                _UsedElement.Data = _UsedSegment;

                visiDB.WorkElement = _UsedElement;
                _DrawnElements.AddItem(_UsedElement);


                // The attribute is set on visiDB before AppendElement so the appended segment is
                // stored with it.
                _UsedAttribut.Init(2);
                _UsedAttribut.ColorIndex = 38;
                _UsedAttribut.DrawStyle = 1;

                visiDB.WorkAttribute = _UsedAttribut;
                visiDB.AppendElement();
                visiDB.Draw();

                _NewDBKey = visiDB.WorkDBKey;
                currMP.dbKeyEilgangLinie = _NewDBKey;


                // The second segment runs from Tasterpunkt to the approach point computed above,
                // and its key is stored in dbKeyAnfahrLinie.
                VISISegment _UsedSegment2 = new VISISegment();
                _UsedSegment2.P1.X = currMP.Tasterpunkt.X;
                _UsedSegment2.P1.Y = currMP.Tasterpunkt.Y;
                _UsedSegment2.P1.Z = currMP.Tasterpunkt.Z;

                _UsedSegment2.P2.X = _UsedPoint.X;
                _UsedSegment2.P2.Y = _UsedPoint.Y;
                _UsedSegment2.P2.Z = _UsedPoint.Z;

                _UsedElement.Type = 2;
                _UsedElement.Data = _UsedSegment2;
                visiDB.WorkElement = _UsedElement;
                _DrawnElements.AddItem(_UsedElement);


                _UsedAttribut.Init(2);
                _UsedAttribut.ColorIndex = 9;

                visiDB.WorkAttribute = _UsedAttribut;
                visiDB.AppendElement();
                visiDB.Draw();

                _NewDBKey = visiDB.WorkDBKey;
                currMP.dbKeyAnfahrLinie = _NewDBKey;
            }
        }
    }
}
