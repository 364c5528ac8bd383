/*
 * Exports a copy of the project's electrode body as a Parasolid file through the CAD API. The copy
 * of the body is moved with the world workplane matrix, and each measuring point element is
 * updated with the same matrix. Then each point's approach and rapid lines are deleted and the
 * copy is exported. Finally the copy is deleted and the points are updated with the inverse matrix
 * to restore them. The target path is also stored in globalConfigSystem.Speicherort.
 */
using DatenModell;
using VISICAD;

namespace MessenPP
{
    public class VisiVisiParasolid : IPP
    {

        public void export(string filename, MessProjekt data)
        {

            #region deklarationen

            VISIExport myvisiExport = new VISIExport();
            VISIBody myVISIBody = new VISIBody();
            VISIList myVisiListBodys = new VISIList();
            VISIList myVisiListObjectsToDelete = new VISIList();
            VISIAssemblyManager myVISIAssemblyManager = new VISIAssemblyManager();
            VISIBody voFinalBody = new VISIBody();
            VISISolidFactory myVISISolidFactory = new VISISolidFactory();
            VISIApplication myApplication = new VISIApplication();
            VISIElement theElem;

            VISIWorkPlane realWP = new VISIWorkPlane();
            VISIMatrix realMOriginal = new VISIMatrix();
            VISIMatrix realMInverse = new VISIMatrix();
            #endregion

            #region 2018.2.0: neu


            theElem = new VISIElement();
            VISIDatabase myVISIDatabase = new VISIDatabase();
            theElem = new VISIElement();

            realWP.GetDefault();
            // Both matrices come from one call; the original is used before the export and the
            // inverse to move the points back.
            realWP.WorkPlaneWorld(out realMOriginal, out realMInverse);

            globalConfigSystem.Speicherort = filename;

            myVISIBody = data.Elektrodenbody;
            // The export works on a copy of the body, and that copy is deleted after the file is
            // written, so the project's body keeps its position.
            myVISISolidFactory.Copy(myVISIBody);
            voFinalBody = myVISISolidFactory.Result;

            myVISISolidFactory.ManualUndo = 1;
            myVisiListBodys.Init(1, 7);

            myVisiListBodys.AddItem(voFinalBody);

            myVISISolidFactory.WorkMatrix = realMOriginal;
            myVISISolidFactory.ApplyMatrix(myVisiListBodys);
            #endregion
            //Messpunkte ins WCS bringen
            myVisiListObjectsToDelete.Init(0, 2);

            foreach (Messpunkt mpunkt in data.MesspunktListe)
            {
                // A point of any other type than MesspunktVisi makes this cast throw.
                MesspunktVisi mypunk = (MesspunktVisi)mpunkt;
                myVISIDatabase.WorkMatrix = realMOriginal;
                myVISIDatabase.WorkDBKey = mypunk.dbKeyMesspunkt;
                myVISIDatabase.GetElement();
                myVISIDatabase.UpdateElement();
                //zum Löschen muss sie nicht im WP stehen, deshlab nach dem Bringen ins WCS 
                myVisiListObjectsToDelete.AddItem(mypunk.dbKeyMesspunkt);
            }


            //überflüssige Geometrie löschen, Anfahr/Eilgangslinien usw.  müssen auch im WCS stehen
            löscheGeometryVisi(data);


            myvisiExport.TopolList = myVisiListBodys;
            myvisiExport.FileName = filename;
            // Only the file type differs from the IGES and ACIS exports.
            myvisiExport.FileType = VEP_TYPES.VEP_PARASOLID;

            myvisiExport.Export();

            // The copy is deleted before ManualUndo is reset and the screen is refreshed.
            myVISISolidFactory.Delete(voFinalBody);
            myVISISolidFactory.ManualUndo = 0;
            myApplication.UpdateSolidsOnScreen();

            //Messpunkte zurück Bringen
            foreach (Messpunkt mpunkt in data.MesspunktListe)
            {
                MesspunktVisi mypunk = (MesspunktVisi)mpunkt;
                // The inverse matrix reverses the earlier move, but only for the point elements;
                // the deleted lines stay deleted.
                myVISIDatabase.WorkMatrix = realMInverse;
                myVISIDatabase.WorkDBKey = mypunk.dbKeyMesspunkt;
                myVISIDatabase.GetElement();
                myVISIDatabase.UpdateElement();
            }
        }

        /// <summary>
        /// For each point, the approach line and the rapid line are fetched by key and deleted.
        /// </summary>
        public void löscheGeometryVisi(MessProjekt data)
        {
            VISIDatabase myVISIDatabase = new VISIDatabase();

            foreach (Messpunkt mpunkt in data.MesspunktListe)
            {
                MesspunktVisi mypunk = (MesspunktVisi)mpunkt;
                myVISIDatabase.WorkDBKey = mypunk.dbKeyAnfahrLinie;
                myVISIDatabase.GetElement();
                myVISIDatabase.DeleteElement();
                myVISIDatabase.WorkDBKey = mypunk.dbKeyEilgangLinie;
                myVISIDatabase.GetElement();
                myVISIDatabase.DeleteElement();
            }
        }
    }
}
