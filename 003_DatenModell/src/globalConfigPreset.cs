/*
 * Default preset settings for the type mapped to ConfigPreset.xml, held as public static fields
 * and saved to and read from that file by ConfigReaderWriterVCheck.
 */
using System;

namespace DatenModell
{
    [Serializable ]
    public static class globalConfigPreset
    {
        public static bool TopFace_BottomLeft = false;
        public static bool TopFace_BottomRight = true;
        public static bool TopFace_TopLeft = true;
        public static bool TopFace_TopRight = true;

        /// <summary>
        /// Counts per face; the default is 3 for each of four faces, 8 for the cylindric face and 0
        /// for the chamfer.
        /// </summary>
        public static int noMP_FirstFace = 3;
        public static int noMP_SecondFace = 3;
        public static int noMP_ThirdFace = 3;
        public static int noMP_FourthFace = 3;
        public static int noMP_cylindricFace = 8;
        public static int noMP_Chamfer = 0;

        public static double distanceToTop = 0d;
        public static double faktorTasterRadius_distanceOnTopFace = 1d;
        /// <summary>
        /// Nullable, unlike the other fields, so it can hold no value at all.
        /// </summary>
        public static double? distanceToSideEdges = 1d;
    }
}
