/*
 * Lets the user pick a point, a body, a face, a point on a face or a direction in VISI through a
 * VISIPick object. Each method sets the filter, the prompt and its options, calls Pick, clears the
 * selection, and then reads the picked item from the same object. All methods except
 * pickDirectionAbsolut take their pick object from Datenmodell_VISI.MyVisiObjects.MyPick instead
 * of creating one. A Pick result of -1 is treated as a successful selection. Any other result
 * throws in most methods, but gives null in pickBodyAbsolut.
 */
namespace DatenModell
{
    /// <summary>
    /// Klasse zur Auswahl von SICAD - Objekten
    /// </summary>
    public static class Picker
    {
        #region --------------------- Methoden ---------------------

        /// <summary>
        /// Wählt einen Punkt aus
        /// </summary>          
        public static VISICAD.VISIPoint pickPointAbsolut(bool fastSelect)
        {
            // With fastSelect true, no pick runs and the method returns null, so callers must be
            // ready for null.
            if (!fastSelect)
            {
                VISICAD.VISIPick MyPick = Datenmodell_VISI.MyVisiObjects.MyPick;
                // SearchAggregates is set only in this method, and MoreElements is set to 0 as in
                // the other picks.
                MyPick.MoreElements = 0;
                MyPick.Filter = 2;// =VcConst.ktPoint
                MyPick.Message = "Jetzt den Punkt wählen";
                MyPick.SearchAggregates = 1;
                short resPick = MyPick.Pick();
                // ClearSelection runs before the result is examined, on both the success path and
                // the failure path.
                MyPick.ClearSelection();

                // Only -1 returns the picked point; any other value throws, so a cancelled pick
                // surfaces as an exception.
                if (resPick != -1)
                    throw new System.Exception("Es wurde nichts angewählt");
                else
                    return MyPick.PickedPoint;
            }
            else
                return null;
        }

        /// <summary>
        /// Markiert ein Bauteil
        /// </summary>          
        public static VISICAD.VISIBody pickBodyAbsolut()
        {
            VISICAD.VISIPick MyPick = Datenmodell_VISI.MyVisiObjects.MyPick;
            MyPick.Filter = 4096;
            MyPick.Message = "Werkstück anwählen";
            MyPick.MoreElements = 0;
            //cancel wenn auswahl fehl sollte
            short resPick = MyPick.Pick();
            MyPick.ClearSelection();

            // Unlike the point and face picks, a failed pick here returns null instead of
            // throwing.
            if (resPick == -1)
                return MyPick.PickedBody;
            else
                return null;
        }

        /// <summary>
        /// Markiert eine Fläche
        /// </summary>          
        public static VISICAD.VISIFace pickFaceAbsolut()
        {
            VISICAD.VISIPick MyPick = Datenmodell_VISI.MyVisiObjects.MyPick;
            MyPick.Filter = 1073741824;
            MyPick.Message = "Fläche für Messpunkt wählen";
            MyPick.MoreElements = 0;
            //cancel wenn auswahl fehl sollte
            short resPick = MyPick.Pick();
            MyPick.ClearSelection();

            // Same rule as the point pick: anything other than -1 throws, and only -1 returns
            // PickedFace.
            if (resPick != -1)
                throw new System.Exception("Es wurde nichts angewählt");
            else
                return MyPick.PickedFace;
        }

        /// <summary>
        /// Gewählte Fläche mit gewähltem Punkt
        /// </summary>          
        public struct FaceAndPoint
        {
            /// <summary>
            /// In pickFaceAndPointAbsolut, both fields are filled from the same Pick call.
            /// </summary>
            public VISICAD.VISIFace face;
            public VISICAD.VISIPoint point;

            public FaceAndPoint(VISICAD.VISIFace FaceStruct, VISICAD.VISIPoint PointStruct)
            {
                face = FaceStruct;
                point = PointStruct;
            }
        }

        /// <summary>
        /// Uses a fixed default prompt and otherwise behaves like the overload that takes a
        /// message.
        /// </summary>
        public static FaceAndPoint pickFaceAndPointAbsolut()
        {
            return pickFaceAndPointAbsolut("Punkt auf Fläche wählen");
        }

        /// <summary>
        /// Markiert einen Punkt auf einer Fläche
        /// </summary>          
        public static FaceAndPoint pickFaceAndPointAbsolut(string pickerMessageVISI)
        {
            VISICAD.VISIPick MyPick = Datenmodell_VISI.MyVisiObjects.MyPick;
            MyPick.Filter = 1073741824;
            MyPick.Message = pickerMessageVISI;
            MyPick.MoreElements = 0;
            //cancel wenn auswahl fehl sollte
            short resPick = MyPick.Pick();
            MyPick.ClearSelection();
            
            // On -1, PickedFace and PickedPoint are read together after ClearSelection. Any other
            // result throws.
            if (resPick != -1)
                throw new System.Exception("Es wurde nichts angewählt");
            else
            {
                FaceAndPoint faceAndPoint = new FaceAndPoint(MyPick.PickedFace, MyPick.PickedPoint);
                return faceAndPoint;
            }
        }

        public static VISICAD.VISIVector pickDirectionAbsolut()
        {
            // Creates its own VISIPick rather than using the one from MyVisiObjects, so it sets
            // its own filter, edge option and prompt.
            VISICAD.VISIPick myPick = new VISICAD.VISIPick();
            myPick.Filter = 33554432;
            myPick.PickEdgesOption = 0;
            myPick.Message = "Richtung für Anfahren wählen.";

            // The origin 0,0,0 is passed as VectorPoint before picking.
            VISICAD.VISIPoint testPoint = new VISICAD.VISIPoint();
            testPoint.Put(0, 0, 0);
            myPick.VectorPoint = testPoint;

            short resPick = myPick.Pick();
            myPick.ClearSelection();

            // Here -1 returns the picked vector, and any other result throws.
            if (resPick == -1)
            {
                return myPick.PickedVector;
            }
            else
                throw new System.Exception("Es wurde nichts angewählt");
        }
#endregion

    }
}
