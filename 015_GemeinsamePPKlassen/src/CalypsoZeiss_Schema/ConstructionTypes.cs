namespace GemeinsamePP_Klassen.CalypsoZeiss_Schema
{
#pragma warning disable CA1027
    /// <summary>
    /// Internal enum naming three construction kinds: Symmetry, Intersection, Appex.
    /// </summary>
    enum ConstructionTypes
    {
        Symmetry,
        Intersection,
        Appex
    }
#pragma warning restore CA1027
}
