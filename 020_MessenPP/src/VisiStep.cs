/*
 * Writes the project's electrode body to a STEP file through the VISICAD API. export copies the
 * body, applies the UCS-to-WCS matrix from the default world workplane to the copy, and re-applies
 * that matrix to each measuring point's database element. It then calls löscheGeometryVisi to
 * remove each point's two line elements, exports only the copy, deletes it, and finally re-applies
 * the inverse matrix to the same point elements. All VISI objects are local to the call, and the
 * class holds no state.
 */
using VISICAD;
using DatenModell;

namespace MessenPP
{
    public class VisiStep : IPP
    {
        /// <summary>
        /// Every entry in data.MesspunktListe must be a MesspunktVisi, or the casts in both loops
        /// throw InvalidCastException. The transform, export and inverse transform must stay in
        /// this order.
        /// </summary>
        public void export(string filename, MessProjekt data)
        {
            //VISI Klassen initialisieren
            VISIExport special_VisiExport = new VISIExport();

            VISIBody the_cad_body = new VISIBody();
            VISIList topol = new VISIList();
            VISIList att = new VISIList();

            VISIAssemblyManager pVISIAssemblyManager = new VISIAssemblyManager();
            
            VISIBody geo_solid = new VISIBody();
            VISISolidFactory solidFactory = new VISISolidFactory();
            VISIApplication visapp = new VISIApplication();

            VISIElement pCurrentEle = new VISIElement();
            VISIWorkPlane pUcsWP = new VISIWorkPlane();
            VISIMatrix pUCSToWCS = new VISIMatrix();
            VISIMatrix pWCSToUCS = new VISIMatrix();

            VISIDatabase myDB = new VISIDatabase();

            VISIElement pOldWC = new VISIElement();
            pUcsWP.GetDefault();
            // Fills both matrices as a pair: pUCSToWCS is applied before the export and pWCSToUCS
            // after it.
            pUcsWP.WorkPlaneWorld(out pUCSToWCS, out pWCSToUCS);

            // Stores the target file name in the shared static configuration before anything is
            // exported.
            DatenModell.globalConfigSystem.Speicherort = filename;

            //-------------------------
            //Elektrodenbody wird holen 
            //-------------------------          
            the_cad_body = data.Elektrodenbody;



            //-------------------------------
            //duplizieren (damit es beweglich wird)
            //-------------------------------
            solidFactory.Copy(the_cad_body);
            geo_solid = solidFactory.Result;
            // ManualUndo is set back to 0 after the copy is deleted further down.
            solidFactory.ManualUndo = 1; //löscht automat. den zuvor erstellten Körper

            //------------------------
            //kopierten Elektrodenkörper auf Pos:0,0,0 setzen (damit Export auf Pos 0,0,0) startet
            //-------------------------
            topol.Init(1, 7);
            // The list holds only the copy, so the original electrode body is neither moved nor
            // exported.
            topol.AddItem(geo_solid);
            solidFactory.WorkMatrix = pUCSToWCS;
            solidFactory.ApplyMatrix(topol);


            //--------------------------
            //Messpunkterstellen
            //--------------------------
            att.Init(0, 2);

            // Sets WorkMatrix before each GetElement/UpdateElement pair, so every point element is
            // rewritten with the UCS-to-WCS transform.
            foreach (Messpunkt myMesspunkt in data.MesspunktListe)
            {
                MesspunktVisi tmp_MesspunktVisi = (MesspunktVisi)myMesspunkt;
                myDB.WorkMatrix = pUCSToWCS;
                myDB.WorkDBKey = tmp_MesspunktVisi.dbKeyMesspunkt;
                myDB.GetElement();
                myDB.UpdateElement();
                att.AddItem(tmp_MesspunktVisi.dbKeyMesspunkt);
            }

            // Removes the line elements before the export; this method does not recreate them
            // afterwards.
            löscheGeometryVisi(data);

            //---------------------
            // Export STEP
            //---------------------
            special_VisiExport.TopolList = topol;
            special_VisiExport.FileName = filename;
            special_VisiExport.FileType = VEP_TYPES.VEP_STEP;
            special_VisiExport.Export();

            // Elektrodenkörper löschen
            solidFactory.Delete(geo_solid);
            solidFactory.ManualUndo = 0;


            // Szene updaten
            visapp.UpdateSolidsOnScreen();


            // Mirrors the first loop with pWCSToUCS, turning the point elements back after the
            // export and screen update.
            foreach (Messpunkt myMesspunkt in data.MesspunktListe)
            {
                MesspunktVisi tmp_MesspunktVisi = (MesspunktVisi)myMesspunkt;
                myDB.WorkMatrix = pWCSToUCS;
                myDB.WorkDBKey = tmp_MesspunktVisi.dbKeyMesspunkt;
                myDB.GetElement();
                myDB.UpdateElement();
            }
        }

        

        /// <summary>
        /// For each point, it loads the element behind dbKeyAnfahrLinie and then dbKeyEilgangLinie
        /// with GetElement and deletes it. Each point must be a MesspunktVisi.
        /// </summary>
        public void löscheGeometryVisi(MessProjekt data)
        {
            VISIDatabase myDB = new VISIDatabase();
            foreach (Messpunkt myMesspunkt in data.MesspunktListe)
            {
                MesspunktVisi tmp_MesspunktVisi = (MesspunktVisi)myMesspunkt;
                myDB.WorkDBKey = tmp_MesspunktVisi.dbKeyAnfahrLinie;
                myDB.GetElement();
                myDB.DeleteElement();
                myDB.WorkDBKey = tmp_MesspunktVisi.dbKeyEilgangLinie;
                myDB.GetElement();
                myDB.DeleteElement();
                /* Löscht die Geometrien der Mespunkte, wieder (für Anzeige im VISI) */
            }
        }
    }
}
