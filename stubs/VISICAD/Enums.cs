// Stand-in for the VISI CAD API (VISICAD): enumerations the code uses and the tree does not define
// (VEP_TYPES, VDC_AM_FIELDS and VRENDER_MODE are in the tree). Values follow CadConstants where it has them.
namespace VISICAD
{
    public enum VLOOP_TYPES { LT_OUTER = 1, LT_INNER = 2 }

    /// <summary>Wire element types, as CadConstants.DB_SEGMENT / DB_CIRCLE / DB_ARC.</summary>
    public enum VISI_WIRETYPES { WT_VISISEGMENT = 2, WT_VISICIRCLE = 4, WT_VISIARC = 5 }

    /// <summary>Surface types, as CadConstants.FT_SURFPLANE / FT_SURFCYL / FT_SURFSPHERIC.</summary>
    public enum VISI_SHAPTYPES { ST_PLANE = 4001, ST_CYLINDER = 4002, ST_SPHERE = 4004 }

    public enum VDC_AM_BODYTYPES { AM_BODY_OTHER = 0, AM_BODY_ELECTRODE = 1 }

    public static class VISIConstants
    {
        /// <summary>Element types (CadConstants.DB_SOLID, LTYPE_VECTOR).</summary>
        public enum VISIType { BODY_TYPE = 16, VECTOR_TYPE = 12 }
        public enum VISIListStyle { VISI_LIST_ONEDIM_OPEN = 0 }
        /// <summary>List item types (CadConstants.LTYPE_BODY, LTYPE_VECTOR).</summary>
        public enum VISIListElement { VISI_LIST_STANDARD_BODY = 7, VISI_LIST_VECTOR_2 = 12 }
        public enum VISIConfinePoint { CONFINE_EXTENDED = 1 }
        /// <summary>CadConstants.VGEO_BOUNDINGBOX.</summary>
        public enum GeometricOperationCode { GEO_OP_BOUNDINGBOX = 109 }
    }
}
