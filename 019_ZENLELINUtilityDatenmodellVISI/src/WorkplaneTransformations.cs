namespace ZENLELIN.Utility.Datenmodell_VISI
{
    using System;
    using VISICAD;
    using System.Runtime.InteropServices;

    public static class WorkplaneTransformations
    {
        /// <summary>
        ///     Die Funktion transformiert den gegebenen 3D Vektor von absolut in die aktuelle Arbeitsebene.
        /// </summary>
        /// <param name="vectorAbsolut">Der 3D Vektor in absoluten Koordinaten</param>
        /// <returns> Der 3D Vektor in den aktuellen Arbeitsebenen Koordinaten.</returns>
        public static VISIVector transformVectorFromAbsToAktuell(this VISIVector vectorAbsolut)
        {
            VISIWorkPlane kam_DefaultArbeitsebene = new VISIWorkPlane();
            kam_DefaultArbeitsebene.GetDefault();

            return transformVectorFromAbsToZielWorkplane(vectorAbsolut, kam_DefaultArbeitsebene);
        }

        //*************************************************************************************
        /// <summary>
        ///     Die Funktion transformiert den gegebenen 3D Vektor von absolut in eine gegebene Zielarbeitsebene.
        /// </summary>
        /// <param name="vectorAbsolut">Der 3D Vektor in absoluten Koordinaten</param>
        /// <param name="zielArbeitsebene">Die gegebene Zielarbeitsebene</param>
        /// <returns> Der 3D Vektor in den gegebenen Arbeitsebenen Koordinaten.</returns>
        public static VISIVector transformVectorFromAbsToZielWorkplane(VISIVector vectorAbsolut, VISIWorkPlane zielArbeitsebene)
        {
            VISIMatrix wm, iwm;
            wm = new VISIMatrix();
            iwm = new VISIMatrix();
            zielArbeitsebene.WorkPlaneWorld(out wm, out iwm);
            VISIVector outVector = transformiereVektorMitMatrix(vectorAbsolut, wm);
            return outVector;
        }


        //**************************************************************************************
        /// <summary>
        ///     Die Funktion transformiert den gegebenen 3D Vektor von der aktuellen Arbeitsebene  in den absolut Koordinaten.
        /// </summary>
        /// <param name="vectorRelative">Der 3D Vektor in relative Koordinaten zur aktuellen Arbeitsebene</param>
        /// <returns> Der 3D Vektor in absoluten Koordinaten.</returns>
        public static VISIVector transformVectorFromAktuellToAbs(this VISIVector vectorRelative)
        {
            VISIWorkPlane kam_DefaultArbeitsebene = new VISIWorkPlane();
            kam_DefaultArbeitsebene.GetDefault();
            return transformVectorFromZielWorkplaneToAbs(vectorRelative, kam_DefaultArbeitsebene);
        }

        //****************************************
        /// <summary>
        ///     Die Funktion transformiert den gegebenen 3D Vektor von der gegebenen Arbeitsebene in den absolut Koordinaten.
        /// </summary>
        /// <param name="vectorRelative">Der 3D Vektor in relative Koordinaten zur aktuellen Arbeitsebene</param>
        /// /// <param name="ausgangsArbeitsebene">Die gegebene Ausgangsarbeitsebene</param>
        /// <returns> Der 3D Vektor in absoluten Koordinaten.</returns>
        public static VISIVector transformVectorFromZielWorkplaneToAbs(VISIVector vectorRelative, VISIWorkPlane ausgangsArbeitsebene)
        {
            VISIMatrix wm, iwm;
            wm = new VISIMatrix();
            iwm = new VISIMatrix();
            ausgangsArbeitsebene.WorkPlaneWorld(out wm, out iwm);
            VISIVector outVector = transformiereVektorMitMatrix(vectorRelative, iwm);
            return outVector;
        }

        //*************************************************************************************

        /// <summary>
        ///     Die Funktion transformiert den gegebenen 3D Punkt von 3D absolut in 3D mit Start in die aktuelle Arbeitsebene.
        ///     Die Transformation findet statt als vom VISIPoint ein VISIElement erzeugt wird, Matrix draufgesetzt und mittels ApplyMatrix 
        ///     eine Multiplikation erfolgt und daraus wiede3r ein VISIPoint erstellt wird.
        /// </summary>
        /// <param name="pointAbsolut">Der 3D Punkt in absoluten Koordinaten</param>
        /// <returns> Der 3D Punkt in den aktuellen Arbeitsebenen Koordinaten.</returns>
        public static VISIPoint transformPunktFromAbsToAktuell(this VISIPoint pointAbsolut)
        {
            VISIWorkPlane kam_DefaultArbeitsebene = new VISIWorkPlane();
            kam_DefaultArbeitsebene.GetDefault();
            return transformPunktFromAbsToZielWorkplane(pointAbsolut, kam_DefaultArbeitsebene);
        }

        //*************************************************************************************
        /// <summary>
        ///     Die Funktion transformiert den gegebenen 3D Punkt von absolut in eine gegebene Zielarbeitsebene.
        /// </summary>
        /// <param name="pointAbsolut">Der 3D Vektor in absoluten Koordinaten</param>
        /// <param name="zielArbeitsebene">Die gegebene Zielarbeitsebene</param>
        /// <returns> Der 3D Vektor in den gegebenen Arbeitsebenen Koordinaten.</returns>
        public static VISIPoint transformPunktFromAbsToZielWorkplane(VISIPoint pointAbsolut, VISIWorkPlane zielArbeitsebene)
        {
            VISIMatrix wm, iwm;
            wm = new VISIMatrix();
            iwm = new VISIMatrix();
            zielArbeitsebene.WorkPlaneWorld(out wm, out iwm);
            VISIPoint outPoint = transformierePunktMitMatrix(pointAbsolut, wm);
            return outPoint;
        }


        //**************************************************************************************
        /// <summary>
        ///     Die Funktion transformiert den gegebenen 3D Punkt von der aktuellen Arbeitsebene  in den absolut Koordinaten.
        /// </summary>
        /// <param name="pointRelative">Der 3D Vektor in relative Koordinaten zur aktuellen Arbeitsebene</param>
        /// <returns> Der 3D Vektor in absoluten Koordinaten.</returns>
        public static VISIPoint transformPunktFromAktuellToAbs(this VISIPoint pointRelative)
        {
            VISIWorkPlane kam_DefaultArbeitsebene = new VISIWorkPlane();
            kam_DefaultArbeitsebene.GetDefault();
            return transformPunktFromZielWorkplaneToAbs(pointRelative, kam_DefaultArbeitsebene);
        }

        //****************************************
        /// <summary>
        ///     Die Funktion transformiert den gegebenen 3D Punkt von der gegebenen Arbeitsebene in den absolut Koordinaten.
        /// </summary>
        /// <param name="pointRelative">Der 3D Vektor in relative Koordinaten zur aktuellen Arbeitsebene</param>
        /// /// <param name="ausgangsArbeitsebene">Die gegebene Ausgangsarbeitsebene</param>
        /// <returns> Der 3D Vektor in absoluten Koordinaten.</returns>
        public static VISIPoint transformPunktFromZielWorkplaneToAbs(VISIPoint pointRelative, VISIWorkPlane ausgangsArbeitsebene)
        {
            VISIMatrix wm, iwm;
            wm = new VISIMatrix();
            iwm = new VISIMatrix();
            ausgangsArbeitsebene.WorkPlaneWorld(out wm, out iwm);
            VISIPoint outPoint = transformierePunktMitMatrix(pointRelative, iwm);
            return outPoint;
        }

        //*****************************************
        /// <summary>
        /// Funktion transformierd den Vektor mit der gegebenen Transformationsmatrix
        /// </summary>
        /// <param name="ausgangsVektor"> Der Ausgangsvektor</param>
        /// <param name="transformationsMatrix">Die gegebene Transformationsmatrix</param>
        /// <returns> Der neue transformierte Vektor aus alten Vektor und Matrix.</returns>
        public static VISIVector transformiereVektorMitMatrix(VISIVector ausgangsVektor, VISIMatrix transformationsMatrix)
        {
            VISIVector createdVector = new VISIVector();
            createdVector.Put(ausgangsVektor.CX, ausgangsVektor.CY, ausgangsVektor.CZ);
            transformationsMatrix.TransformVector(createdVector);
            return createdVector;
        }

        //********************************
        /// <summary>
        /// Funktion transformierd den VISIPoint mit der gegebenen Transformationsmatrix über Element
        /// </summary>
        /// <param name="ausgangsPunkt"> Der Ausgangspunkt</param>
        /// <param name="transformationsMatrix">Die gegebene Transformationsmatrix</param>
        /// <returns> Der neue transformierte Punkt aus alten Vektor und Matrix.</returns>
        public static VISIPoint transformierePunktMitMatrix(VISIPoint ausgangsPunkt, VISIMatrix transformationsMatrix)
        {
            VISIElement firstElement = new VISIElement();
            firstElement.Type = 1;
            firstElement.Data = ausgangsPunkt;
            firstElement.WorkMatrix = transformationsMatrix;
            firstElement.ApplyMatrix();

            VISIPoint createdPoint = new VISIPoint();
            createdPoint.Put(firstElement.Data.X, firstElement.Data.Y, firstElement.Data.Z);
            return createdPoint;
        }




    }

}
