/*
 * Default output settings held as public static fields. The class is not among the types listed in
 * configXmlFileNameDict.
 */
using System;

namespace DatenModell
{
    [Serializable ]
    public static class globalConfigCalypso
    {
        public static bool SchreibeStepDatei = true;
        public static bool SchreibeSATDatei = false;

        /// <summary>
        /// Ends with a backslash; the file name is kept separately in the next field.
        /// </summary>
        public static string PfadFürAusgabeResultFile = @"C:\Temp\";
        public static string FileNameFürAusgabeResultFile = @"result.txt";
        public static double PrePostNavigation_SafetyHeight = 200d;


        public static String ChuckAlignmentName = "EdmReferenceITS";
        public static String CoordinateSystemName = "REFSYS1";
    }
}
