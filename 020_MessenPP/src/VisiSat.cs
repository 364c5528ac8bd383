/*
 * Exports a copy of the project's electrode body as an ACIS file through the CAD API, in the same
 * order of steps as the other body exports. The body is copied and the copy moved with the world
 * workplane matrix, and every measuring point is updated with that matrix. The approach and rapid
 * lines of each point are deleted before the copy is exported. Afterwards the copy is deleted and
 * the points are updated with the inverse matrix; the target path is kept in
 * globalConfigSystem.Speicherort.
 */
using DatenModell;
using VISICAD;

namespace MessenPP
{
    public class VisiSat : IPP
    {
        public void export(string filename, MessProjekt data)
        {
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

            theElem = new VISIElement();
            VISIDatabase myVISIDatabase = new VISIDatabase();
            theElem = new VISIElement();

            realWP.GetDefault();
            // Matrix and inverse come as a pair: the first is applied before the export, the
            // second restores the points afterwards.
            realWP.WorkPlaneWorld(out realMOriginal, out realMInverse);

            globalConfigSystem.Speicherort = filename;

            myVISIBody = data.Elektrodenbody;
            // Working on a copy leaves the project's body untouched; the copy is removed once the
            // file is written.
            myVISISolidFactory.Copy(myVISIBody);
            voFinalBody = myVISISolidFactory.Result;

            myVISISolidFactory.ManualUndo = 1;
            myVisiListBodys.Init(1, 7);

            myVisiListBodys.AddItem(voFinalBody);

            myVISISolidFactory.WorkMatrix = realMOriginal;
            myVISISolidFactory.ApplyMatrix(myVisiListBodys);

            myVisiListObjectsToDelete.Init(0, 2);

            foreach (Messpunkt mpunkt in data.MesspunktListe)
            {
                // The cast fails for any point that is not a MesspunktVisi.
                MesspunktVisi mypunk = (MesspunktVisi)mpunkt;
                myVISIDatabase.WorkMatrix = realMOriginal;
                myVISIDatabase.WorkDBKey = mypunk.dbKeyMesspunkt;
                myVISIDatabase.GetElement();
                myVISIDatabase.UpdateElement();

                myVisiListObjectsToDelete.AddItem(mypunk.dbKeyMesspunkt);
            }

            // These lines are gone for good, because only the point elements are moved back later.
            löscheGeometryVisi(data);

            myvisiExport.TopolList = myVisiListBodys;
            myvisiExport.FileName = filename;
            // VEP_ACIS is the only difference from the IGES and Parasolid exports.
            myvisiExport.FileType = VEP_TYPES.VEP_ACIS;

            myvisiExport.Export();

            myVISISolidFactory.Delete(voFinalBody);
            myVISISolidFactory.ManualUndo = 0;
            myApplication.UpdateSolidsOnScreen();

            //Messpunkte zurück Bringen

            foreach (Messpunkt mpunkt in data.MesspunktListe)
            {
                MesspunktVisi mypunk = (MesspunktVisi)mpunkt;
                // Applying the inverse matrix puts each point element back where it was.
                myVISIDatabase.WorkMatrix = realMInverse;
                myVISIDatabase.WorkDBKey = mypunk.dbKeyMesspunkt;
                myVISIDatabase.GetElement();
                myVISIDatabase.UpdateElement();
            }
        }

        /// <summary>
        /// Looks up and deletes each point's approach line and rapid line by their database keys.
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
