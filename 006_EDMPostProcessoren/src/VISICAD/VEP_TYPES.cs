/*
 * Export formats of the VISICAD COM server. The TypeIdentifier attribute matches this local enum
 * to the COM type by GUID and name, so both count as the same type.
 */
namespace VISICAD
{
    /// <summary>
    /// Values that represent VEP_TYPES.
    /// </summary>
    [System.Runtime.InteropServices.TypeIdentifier("ed52f103-2cb3-11d0-8c6f-00aa0048e5cc", "VISICAD.VEP_TYPES")]
    public enum VEP_TYPES
    {
        /// <summary>
        /// The numbers are not contiguous: 1 and 7 have no member, and casting them gives an
        /// unnamed value.
        /// </summary>
        VEP_UNDEFINED = 0,
        VEP_DXF = 2,
        VEP_IGES = 3,
        VEP_PARASOLID = 4,
        VEP_VDA = 5,
        VEP_DWG = 6,
        VEP_STL = 8,
        VEP_DXFFACET = 9,
        VEP_VRMLFACET = 10,
        VEP_STLBIN = 11,
        VEP_STEP = 12,
        VEP_UNIGRAPHICS = 13,
        VEP_CATIA_V4 = 14,
        VEP_CATIA_V5 = 15,
        VEP_JTOPEN = 16,
        VEP_THINKDESIGN = 17,
        VEP_ACIS = 18,
        VEP_IGES3D = 19,
        VEP_3DPDF = 20,
    }
}
