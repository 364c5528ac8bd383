/*
 * Shared static values naming the current CAD file path and part name.
 */
namespace MessenPP.CalypsoZeiss
{
    public static class CalypsoDaten
    {

        public static string FullCADFileName;
        public static string PartName = string.Empty;
    }
}
