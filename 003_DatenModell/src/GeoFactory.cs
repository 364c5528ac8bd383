/*
 * Turns picked VISI geometry into values for the data model: the bounding box of a body as a
 * Werkstück with millimetre extents, and a vector obtained by projecting a picked point onto its
 * picked face. Both methods build VISI lists, run one VISI operation and read its results. Neither
 * keeps state between calls.
 */
using static ZENLELIN.Utility.Datenmodell_VISI.Picker;
using System;
using System.CodeDom.Compiler;
using VISICAD;
using System.Windows.Forms;

namespace DatenModell
{
    public static class GeoFactory
    {

        /// <summary>
        /// Erstellt einen Würfel zum umschließen des Werkstücks
        /// </summary>
        /// <param name="body"></param>
        /// <returns></returns>
        public static Werkstück getWerkstückBoxFromActualWP(VISIBody body)
        {
            //Klassenvariable vorbelegen
            Werkstück myWerkstück = new Werkstück();
            // The body is stored before the operation runs, so even when the bounding box fails
            // the returned Werkstück still refers to it.
            myWerkstück.body = body;

            //VISI Variablen;
            VISIGeo visi = new VISIGeo();
            VISIList myEl = new VISIList();
            VISIList myBuffer = new VISIList();
            VISIElement myBB = new VISIElement();
            VISIElement bb_2 = new VISIElement();

            myBB.Type = (int)VISIConstants.VISIType.BODY_TYPE;
            bb_2.Type = (int)VISIConstants.VISIType.BODY_TYPE;

            myEl.Init(0, (int)VISIConstants.VISIListElement.VISI_LIST_STANDARD_BODY);
            myBuffer.Init(0, (int)VISIConstants.VISIListStyle.VISI_LIST_ONEDIM_OPEN);
            // The body list holds only this body, so the bounding box covers exactly this one
            // body.
            myBuffer.AddItem(body);

            visi.OperationCode = (int)VISIConstants.GeometricOperationCode.GEO_OP_BOUNDINGBOX;
            visi.ElementList = myEl;
            visi.BodyList = myBuffer;

            visi.Execute();

            // Only a LastError of 0 fills in the extents; any other value returns the Werkstück
            // with just the body set.
            if (visi.LastError == 0)
            {
                // Result item 1 is read as the minimum corner, and item 2 further down as the
                // maximum corner.
                myBB = visi.Result.Item(1);

                //Matrix auf das Bounding setzen
                VISIWorkPlane myEbene = new VISIWorkPlane();
                VISIMatrix myM = new VISIMatrix();
                VISIMatrix myInvM = new VISIMatrix();
                myEbene.GetDefault();
                // The default workplane's world matrix is applied to both corners, so they are
                // read in the same world coordinates.
                myEbene.WorkPlaneWorld(out myM, out myInvM);
                myBB.WorkMatrix = myM;

                //Maße/Determinieren
                myBB.ApplyMatrix();
                // The factor 1000 turns the coordinate into millimetres, rounded to the configured
                // decimals; 0.0125 becomes 12.5, and with one decimal 0.01234 becomes 12.3.
                myWerkstück.Xmin = Math.Round(myBB.Data.X * 1000, globalConfigSystem.AnzahlKommastellenBeiMilimeter);
                myWerkstück.Ymin = Math.Round(myBB.Data.Y * 1000, globalConfigSystem.AnzahlKommastellenBeiMilimeter);
                myWerkstück.Zmin = Math.Round(myBB.Data.Z * 1000, globalConfigSystem.AnzahlKommastellenBeiMilimeter);

                bb_2 = visi.Result.Item(2);

                //Matrix auf das Bounding setzen
                bb_2.WorkMatrix = myM;

                //Maße/Determinieren
                bb_2.ApplyMatrix();
                
                myWerkstück.Xmax = Math.Round(bb_2.Data.X * 1000, globalConfigSystem.AnzahlKommastellenBeiMilimeter);
                myWerkstück.Ymax = Math.Round(bb_2.Data.Y * 1000, globalConfigSystem.AnzahlKommastellenBeiMilimeter);
                myWerkstück.Zmax = Math.Round(bb_2.Data.Z * 1000, globalConfigSystem.AnzahlKommastellenBeiMilimeter);
            }
            return myWerkstück;
        }


        /// <summary>
        /// berechnet anhand eines Picker-Ergebnisses einen Vektor
        /// </summary>
        /// <param name="myfp">Picker-Ergebnis</param>
        /// <returns></returns>
        public static VISIVector berechneVektorAbs(FaceAndPoint myfp)
        {
            VISIList myList = new VISIList();
            VISIPoint myPunkt = new VISIPoint();
            VISIVector vektor = new VISIVector();
            VISIWorkPlane myEbene = new VISIWorkPlane();

            myList.Init((int)VISIConstants.VISIType.VECTOR_TYPE, (int)VISIConstants.VISIListElement.VISI_LIST_VECTOR_2);
            myList.AddItem(myfp.face);
            myEbene.Create(myList);
            vektor.Put(myEbene.ZAxis.CX, myEbene.ZAxis.CY, myEbene.ZAxis.CZ);

            double u = 0;
            double v = 0;

            // The vector this method returns is the one written here by the projection, together
            // with the face parameters u and v and the projected point.
            myfp.face.ProjectPointOntoFace(myfp.point, out u, out v, out vektor, out myPunkt);

            Int16 isPoint = -1;
            // CONFINE_EXTENDED tests the point against the extended face; isPoint starts at -1 so
            // that only a reported 0 counts as a failure.
            myfp.face.IsPointOnFace(myPunkt, (int)VISIConstants.VISIConfinePoint.CONFINE_EXTENDED, ref isPoint);

            if (isPoint == 0)
            {
                MessageBox.Show("Punkt kann nicht erzeugt werden","Projektionsfehler");
                // Callers get null after the user has seen the message, so they must check for
                // null before using the vector.
                return null;
            }
            //Normale
            return vektor;

        }
    }
}
