using System;
using VISICAD;

namespace ZENLELIN.Utility.Datenmodell_VISI
{
    /// <summary>
    /// Klasse stellt Methoden bereit, um Objekte miteinander zu vergleichen.
    /// </summary>
    public static class VISIObjectComparer
    {
        private const Int32 minValidDBKey = 1;

        /// <summary>
        /// Diese Methode überprüft, ob ein Body, einem anderen Body entspricht.
        /// Sie dient für schnellen Vergleich.
        /// </summary>
        /// <param name="firstBody">Erstes Objekt, welches zum Vergleich mit einem anderen herangezogen werden soll.</param>
        /// <param name="secondBody">Zweites Objekt, zum Vergleich.</param>
        /// <returns>Gibt im erfolgreichen Fall true zurück. Fehler werden mit false quittiert,</returns>
        public static Boolean IsEqual(this VISIBody firstBody, VISIBody secondBody)
        {
            Int32 bodyDBKey = 0;
            firstBody.GetBodyID(ref bodyDBKey);
            if (bodyDBKey < minValidDBKey)
            {
                return false;
            }
            else
            {
                Int32 otherBodyDBKey = 0;
                secondBody.GetBodyID(ref otherBodyDBKey);
                if (otherBodyDBKey < minValidDBKey)
                    return false;
                else
                    return bodyDBKey == otherBodyDBKey;
            }
        }
        /// <summary>
        /// Diese Methode überprüft, ob eine Fläche, einer anderen Fläche entspricht.
        /// Sie dient für schnellen Vergleich.
        /// </summary>
        /// <param name="firstFace">Erstes Objekt, welches zum Vergleich mit einem anderen herangezogen werden soll.</param>
        /// <param name="secondFace">Zweites Objekt, zum Vergleich.</param>
        /// <returns>Gibt im erfolgreichen Fall true zurück. Fehler werden mit false quittiert,</returns>
        public static Boolean IsEqual(this VISIFace firstFace, VISIFace secondFace)
        {
            Int32 faceDBKey = 0;
            firstFace.GetFaceID(ref faceDBKey);
            if (faceDBKey < minValidDBKey)
            {
                return false;
            }
            else
            {
                Int32 otherFaceDBKey = 0;
                secondFace.GetFaceID(ref otherFaceDBKey);
                if (otherFaceDBKey < minValidDBKey)
                    return false;
                else
                    return faceDBKey == otherFaceDBKey;
            }
        }
        /// <summary>
        /// Diese Methode überprüft, ob ein Element, einem anderen Element entspricht.
        /// Sie dient für schnellen Vergleich.
        /// </summary>
        /// <param name="firstElement">Erstes Element, welches zum Vergleich mit einem anderen herangezogen werden soll.</param>
        /// <param name="secondElement">Zweites Element, zum Vergleich.</param>
        /// <returns>Gibt im erfolgreichen Fall true zurück. Fehler werden mit false quittiert,</returns>
        /// <remarks>Es wird hier nicht der Datenvergleich angewendet. Dieser Fall ist vor allem bei
        /// Fläche und Body der Fall.</remarks>
        public static Boolean IsEqual(this VISIElement firstElement, VISIElement secondElement)
        {
            MyVisiObjects.MyDB.WorkElement = firstElement;
            MyVisiObjects.MyDB.GetAttribute();
            Int32 firstDBKey = MyVisiObjects.MyDB.WorkDBKey;
            if (firstDBKey < minValidDBKey)
            {
                return false;
            }
            else
            {
                MyVisiObjects.MyDB.WorkElement = secondElement;
                MyVisiObjects.MyDB.GetAttribute();
                Int32 secondDBKey = MyVisiObjects.MyDB.WorkDBKey;
                if (secondDBKey < minValidDBKey)
                    return false;
                else
                    return firstDBKey == secondDBKey;
            }
        }

        /// <summary>
        /// Diese Methode überprüft, ob eine Kante, einer anderen Kante entspricht.
        /// Sie dient für schnellen Vergleich.
        /// </summary>
        /// <param name="firstEdge">Erste Kante, welches zum Vergleich mit einem anderen herangezogen werden soll.</param>
        /// <param name="secondEdge">Zweite Kante, zum Vergleich.</param>
        /// <returns>Gibt im erfolgreichen Fall true zurück. Fehler werden mit false quittiert,</returns>
        public static Boolean IsEqual(this VISIEdge firstEdge, VISIEdge secondEdge)
        {
            Int32 edgeDBKey = firstEdge.GetEdgeID();
            if (edgeDBKey < minValidDBKey)
            {
                return false;
            }
            else
            {
                Int32 otherEdgeDBKey = secondEdge.GetEdgeID();
                if (otherEdgeDBKey < minValidDBKey)
                    return false;
                else
                    return edgeDBKey == otherEdgeDBKey;
            }
        }
    }
}
