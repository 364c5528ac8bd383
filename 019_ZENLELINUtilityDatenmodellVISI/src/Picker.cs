using System;
using VISICAD;

namespace ZENLELIN.Utility.Datenmodell_VISI
{
    /// <summary>
    /// Klasse für Pick-Ops.
    /// </summary>
    public static class Picker
    {
        private const int FilterPoint = 2;
        private const int FilterBodies = 4096;
        private const int FilterFace = 1073741824;
        private const int FilterEdge = 536870912;
        private const int FilterVector = 33554432;
        private const short PickSucceeded = -1;

        /// <summary>
        /// Diese Struktur dient zur Kapselung von 2 Typen.
        /// Wird bei einer Flächenauswahl benutzt. Hierrin steht nach der Auswahl
        /// die gewählte Fläche, und der Punkt, an dem die Fläche angewählt wurde.
        /// </summary>
        public struct FaceAndPoint
        {
            public VISIFace face;
            public VISIPoint point;

            public FaceAndPoint(VISIFace FaceStruct, VISIPoint PointStruct)
            {
                this.face = FaceStruct;
                this.point = PointStruct;
            }
        }
        /// <summary>
        /// Starte eine Punktabfrage, in Absolut-Koordinaten.
        /// </summary>
        /// <param name="message">Nachricht, die im VisiStatusbar angezeigt wird.</param>
        /// <returns>Ausgewähltes Punktobjekt.</returns>
        public static VISIPoint pickPointAbsolut(String message = null)
        {
            VISIPick myPick = MyVisiObjects.MyPick;
            myPick.MoreElements = 0;  // only pick one element.
            myPick.Filter = FilterPoint;
            if (message != null)
                myPick.Message = message;
            else
                myPick.Message = "Punkt wählen";
            myPick.SearchAggregates = 1; // search in aggregates for picking 

            short result = myPick.Pick();
            myPick.ClearSelection(); // prevent flickering in visi
            if (result == PickSucceeded)
                return myPick.PickedPoint;
            else
                throw new Exception("Es wurde nichts angewählt");
        }
        /// <summary>
        /// Starte die Abfrage nach einem gesamten Body. Es kann der Rückgabewert von
        /// der Anwahl abgefragt werden.
        /// </summary>
        /// <param name="message">Nachricht, die im VisiStatusbar angezeigt wird.</param>
        /// <returns>Ausgewähltes Körperobjekt.</returns>
        public static VISIBody pickBodyAbsolut(String message = null)
        {
            VISIPick myPick = MyVisiObjects.MyPick;
            myPick.Filter = FilterBodies;
            if (message != null)
                myPick.Message = message;
            else
                myPick.Message = "Körper anwählen";
            myPick.MoreElements = 0;  // only pick one element.
            short result = myPick.Pick();
            myPick.ClearSelection(); // prevent flickering in visi
            if (result == PickSucceeded)
                return myPick.PickedBody;
            else
                throw new Exception("Es wurde nichts angewählt");
        }

        /// <summary>
        /// Starte die Abfrage nach mehreren Bodies. Es kann der Rückgabewert von
        /// der Anwahl abgefragt werden.
        /// </summary>
        /// <param name="message">Nachricht, die im VisiStatusbar angezeigt wird.</param>
        /// <returns>Liste aus ausgewählten Bodies.</returns>
        public static VISIList pickBodysAbsolut(String message = null)
        {
            VISIPick myPick = MyVisiObjects.MyPick;
            myPick.Filter = FilterBodies;
            if (message != null)
                myPick.Message = message;
            else
                myPick.Message = "Körper anwählen";
            myPick.MoreElements = 1;  // more than one.
            short result = myPick.Pick();
            myPick.ClearSelection(); // prevent flickering in visi
            if (result == PickSucceeded)
                return myPick.PickedBodies;
            else
                throw new Exception("Es wurde nichts angewählt");
        }

        /// <summary>
        /// Starte die Abfrage nach einer Fläche. Es kann der Rückgabewert von
        /// der Anwahl abgefragt werden.
        /// </summary>
        /// <param name="message">Nachricht, die im VisiStatusbar angezeigt wird.</param>
        /// <returns>Ausgewählte Fläche.</returns>
        public static VISIFace pickFaceAbsolut(String message = null)
        {
            VISIPick pick = MyVisiObjects.MyPick;
            pick.Filter = FilterFace;
            if (message != null)
                pick.Message = message;
            else
                pick.Message = "Fläche wählen";
            pick.MoreElements = 0;  // only pick one element.

            short result = pick.Pick();
            pick.ClearSelection(); // prevent flickering in visi
            if (result == PickSucceeded)
                return pick.PickedFace;
            else
                throw new Exception("Es wurde nichts angewählt");
        }

        /// <summary>
        /// Starte die Abfrage nach mehr als einer Fläche. Es kann der Rückgabewert von
        /// der Anwahl abgefragt werden.
        /// </summary>
        /// <param name="message">Nachricht, die im VisiStatusbar angezeigt wird.</param>
        /// <returns>Ausgewählte Flächen.</returns>
        public static VISIList pickFacesAbsolut(String message = null)
        {
            VISIPick pick = MyVisiObjects.MyPick;
            pick.Filter = FilterFace;
            if (message != null)
                pick.Message = message;
            else
                pick.Message = "Flächen wählen";
            pick.MoreElements = 1;  // more than one.

            short result = pick.Pick();
            pick.ClearSelection(); // prevent flickering in visi
            if (result == PickSucceeded)
                return pick.PickedFaces;
            else
                throw new Exception("Es wurde nichts angewählt");
        }

        /// <summary>
        /// Starte die Abfrage nach einer Fläche und einem Punkt auf dieser.
        /// Es kann der Rückgabewert von der Anwahl abgefragt werden.
        /// </summary>
        /// <param name="message">Nachricht, die im VisiStatusbar angezeigt wird.</param>
        /// <returns>FaceAndPoint-Struktur, indem sich die Fläche und der Punkt befinden.</returns>
        public static FaceAndPoint pickFaceAndPointAbsolut(String message = null)
        {
            var pick = MyVisiObjects.MyPick;
            pick.Filter = FilterFace;
            if (message != null)
                pick.Message = message;
            else
                pick.Message = "Punkt auf Fläche wählen";
            pick.MoreElements = 0;  // only one point
            short result = pick.Pick();
            pick.ClearSelection(); // prevent flickering in visi
            if (result == PickSucceeded)
            {
                FaceAndPoint p = new FaceAndPoint(pick.PickedFace, pick.PickedPoint);
                return p;
            }
            else
                throw new Exception("Es wurde nichts angewählt");
        }

        /// <summary>
        /// Starte die Abfrage nach einer Richtung.
        /// Es kann der Rückgabewert von der Anwahl abgefragt werden.
        /// </summary>
        /// <param name="message">Nachricht, die im VisiStatusbar angezeigt wird.</param>
        /// <returns>Gewählte Richtung.</returns>
        public static VISIVector pickDirectionAbsolut(String message = null)
        {
            VISIPick pick = new VISIPick();
            pick.Filter = FilterVector;
            pick.PickEdgesOption = 0;
            if (message != null)
                pick.Message = message;
            else
                pick.Message = "Richtung wählen.";
            VISIPoint vectorPoint = new VISIPoint();
            vectorPoint.Put(0.0, 0.0, 0.0);
            pick.VectorPoint = vectorPoint;
            short result = pick.Pick();
            pick.ClearSelection(); // prevent flickering in visi

            if (result == PickSucceeded)
            {
                return pick.PickedVector;
            }
            else
                throw new Exception("Es wurde nichts angewählt");
        }

        /// <summary>
        /// Starte die Abfrage nach mehr als einer Kante. Es kann der Rückgabewert von
        /// der Anwahl abgefragt werden.
        /// </summary>
        /// <param name="message">Nachricht, die im VisiStatusbar angezeigt wird.</param>
        /// <returns>Liste aus der Anwahl.</returns>
        public static VISIList pickEdgesAbsolut(String message = null)
        {
            VISIPick pick = MyVisiObjects.MyPick;
            pick.Filter = FilterEdge;
            if (message != null)
                pick.Message = message;
            else
                pick.Message = "Kanten wählen";
            pick.MoreElements = 1;  // more than one.

            short result = pick.Pick();
            pick.ClearSelection(); // prevent flickering in visi
            if (result == PickSucceeded)
                return pick.PickedEdges;
            else
                throw new Exception("Es wurde nichts angewählt");
        }
    }
}
