/*
 * Converts vectors and points between absolute coordinates and a workplane's local coordinates.
 * The shortcut methods fill a new VISIWorkPlane with its default values and pass it to the general
 * methods, which take any workplane. Those methods read both transformation matrices from the
 * plane and pick one by direction. Private helpers then apply the chosen matrix to a vector or a
 * point.
 */
using System;

using VISICAD;

namespace DatenModell
{

    public static class WorkplaneTransformations
    {
        /// <summary>
        /// Transformation des übergebenen Vektors von Absolut nach Aktuell (bezogen auf die Arbeitsebene des Masterdokumentes)
        /// </summary>
        public static VISIVector transformVectorFromAbsToAktuell(VISIVector vectorAbsolut)
        {
            // GetDefault fills the freshly created plane; it has to run before the delegated call
            // reads the plane's matrices.
            VISIWorkPlane arbeitsebene = new VISIWorkPlane();
            arbeitsebene.GetDefault();

            return transformVectorFromAbsToZielWorkplane(vectorAbsolut, arbeitsebene);
        }

        public static VISIVector transformVectorFromAbsToZielWorkplane(VISIVector vectorAbsolut, VISIWorkPlane zielArbeitsebene)
        {
            VISIMatrix absNachAktuell = new VISIMatrix();
            VISIMatrix aktuellNachAbs = new VISIMatrix();
            // WorkPlaneWorld returns both directions through out parameters. The first matrix maps
            // absolute coordinates into the plane and the second maps back. The two matrices
            // created above are only placeholders that this call replaces.
            zielArbeitsebene.WorkPlaneWorld(out absNachAktuell, out aktuellNachAbs);

            VISIVector zielVektor = transformiereVektorMitMatrix(vectorAbsolut, absNachAktuell);
            return zielVektor;
        }
        /// <summary>
        /// Despite its name, the argument is read as coordinates in the default plane and is mapped
        /// back to absolute.
        /// </summary>
        public static VISIVector transformVectorFromAktuellToAbs(VISIVector vectorAbsolut)
        {
            VISIWorkPlane arbeitsebene = new VISIWorkPlane();
            arbeitsebene.GetDefault();

            return transformVectorFromZielWorkplaneToAbs(vectorAbsolut, arbeitsebene);
        }
        public static VISIVector transformVectorFromZielWorkplaneToAbs(VISIVector vectorAbsolut, VISIWorkPlane ausgangsArbeitsebene)
        {
            VISIMatrix absNachAktuell = new VISIMatrix();
            VISIMatrix aktuellNachAbs = new VISIMatrix();
            ausgangsArbeitsebene.WorkPlaneWorld(out absNachAktuell, out aktuellNachAbs);

            // Uses the second, plane-to-absolute matrix, so this is the reverse of
            // transformVectorFromAbsToZielWorkplane for the same plane.
            VISIVector zielVektor = transformiereVektorMitMatrix(vectorAbsolut, aktuellNachAbs);
            return zielVektor;
        }
        /// <summary>
        /// Transformation des übergebenen Punktes von Absolut nach Aktuell (bezogen auf die Arbeitsebene des Masterdokumentes)
        /// </summary>
        public static VISIPoint transformPunktFromAbsToAktuell(VISIPoint pointAbsolut)
        {
            VISIWorkPlane arbeitsebene = new VISIWorkPlane();
            arbeitsebene.GetDefault();

            return transformPunktFromAbsToZielWorkplane(pointAbsolut, arbeitsebene);
        }

        public static VISIPoint transformPunktFromAbsToZielWorkplane(VISIPoint pointAbsolut, VISIWorkPlane zielArbeitsebene)
        {
            VISIMatrix absNachAktuell = new VISIMatrix();
            VISIMatrix aktuellNachAbs = new VISIMatrix();
            zielArbeitsebene.WorkPlaneWorld(out absNachAktuell, out aktuellNachAbs);

            VISIPoint zielPunkt = transformierePunktMitMatrix(pointAbsolut, absNachAktuell);
            return zielPunkt;
        }
        public static VISIPoint transformPunktFromAktuellToAbs(VISIPoint pointAbsolut)
        {
            VISIWorkPlane arbeitsebene = new VISIWorkPlane();
            arbeitsebene.GetDefault();

            return transformPunktFromZielWorkplaneToAbs(pointAbsolut, arbeitsebene);
        }
        /// <summary>
        /// Point counterpart of transformVectorFromZielWorkplaneToAbs. It uses the
        /// plane-to-absolute matrix in the same way but goes through transformierePunktMitMatrix.
        /// </summary>
        public static VISIPoint transformPunktFromZielWorkplaneToAbs(VISIPoint pointAbsolut, VISIWorkPlane ausgangsArbeitsebene)
        {
            VISIMatrix absNachAktuell = new VISIMatrix();
            VISIMatrix aktuellNachAbs = new VISIMatrix();
            ausgangsArbeitsebene.WorkPlaneWorld(out absNachAktuell, out aktuellNachAbs);

            VISIPoint zielPunkt = transformierePunktMitMatrix(pointAbsolut, aktuellNachAbs);
            return zielPunkt;
        }
        private static VISIVector transformiereVektorMitMatrix(VISIVector ausgangsVektor, VISIMatrix transformationsMatrix)
        {
            VISIVector zielVektor = new VISIVector();
            // Copies the components into a new vector, so TransformVector works on the copy and
            // never receives the caller's vector.
            zielVektor.Put(ausgangsVektor.CX, ausgangsVektor.CY, ausgangsVektor.CZ);
            transformationsMatrix.TransformVector(zielVektor);
            return zielVektor;
        }
        private static VISIPoint transformierePunktMitMatrix(VISIPoint ausgangsPunkt, VISIMatrix transformationsMatrix)
        {
            // Points are not transformed directly. The point becomes the Data of a temporary
            // element, the matrix is set as its WorkMatrix, and ApplyMatrix applies it.
            VISIElement zielGroup = new VISIElement();
            zielGroup.Type = 1;
            zielGroup.Data = ausgangsPunkt;
            zielGroup.WorkMatrix = transformationsMatrix;
            zielGroup.ApplyMatrix();

            VISIPoint zielPoint = new VISIPoint();
            // Data is read back through dynamic, so a missing X, Y or Z member fails only at run
            // time. The coordinates are copied into a new point.
            zielPoint.Put(((dynamic)zielGroup.Data).X, ((dynamic)zielGroup.Data).Y, ((dynamic)zielGroup.Data).Z);
            return zielPoint;
        }
    }

}
