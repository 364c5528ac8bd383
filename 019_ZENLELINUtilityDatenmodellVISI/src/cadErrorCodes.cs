/*
 * Collects the numeric result codes of the CAD interface as named integer constants, so calling
 * code can compare a returned status against a name instead of a bare number. The values are
 * grouped into blocks by prefix, and each block has its own numeric range, for example 200 to 208
 * for the database codes and 10000 to 10010 for the solid codes. Two blocks are built from a base
 * constant plus an offset rather than written out. The class holds no state and has no methods; it
 * only supplies compile-time values.
 */
namespace ZENLELIN.Utility.Datenmodell_VISI
{
    /// <summary>
    /// Only const fields are declared, so every member is reached through the class name, as in
    /// cadErrorCodes.V_NOERROR. Const values are copied into each calling assembly when it is
    /// compiled, so a number changed here takes effect elsewhere only after those callers are
    /// rebuilt.
    /// </summary>
    public sealed class cadErrorCodes
    {
       
        /// <summary>
        /// Zero is the single success value among the general codes 0 to 10; every other value in
        /// this class stands for a failure or a special outcome. VOA_ERROR_NO_ERRORS further down
        /// also equals 0, so both names match the same status, and a switch cannot list both as
        /// case labels, since C# rejects duplicate case values.
        /// </summary>
        public const int V_NOERROR = 0;
        public const int V_INTERNALERROR = 1;
        public const int V_OUTOFMEMORY = 2;
        public const int V_NOTIMPLEMENTED = 3;
        public const int V_BADPARAMETER = 4;
        public const int V_SOLIDERROR = 5;
        public const int V_NORESULT = 6;
        public const int V_BADELEMENTTYPE = 7;
        public const int V_STRINGTOOLONG = 8;
        /// <summary>
        /// Despite its VOA prefix this code belongs to the general block and has the small value 9,
        /// not a value in the range built on VOA_ERRORS_BASE (17000), so a range test such as code
        /// &gt;= 17000 does not catch it.
        /// </summary>
        public const int VOA_NOTENOUGHPARAMETERS = 9; // too less Parameters given, for the Element to be generated!
        public const int VOA_DATAALREADYEXISTS = 10;

        /* Visi Arc Error codes */
        public const int VARC_ERR_RADIUS_ZERO = 100;

        /* Visi Database Error codes */
        public const int VDB_BADDBKEY = 200;
        /// <summary>
        /// The database block runs from VDB_BADDBKEY at 200 to 208, so a code c belongs here when
        /// 200 &lt;= c &lt;= 208. The same hundreds pattern holds for the arc (100), list (300 to
        /// 302), point-list (400 to 401), B-spline (500 to 503), parted-feature (600 to 602) and
        /// abstract-element (700) blocks.
        /// </summary>
        public const int VDB_NOPARENT = 201;
        public const int VDB_MISSWORKELEMENT = 202;
        public const int VDB_MISSWORKATTRIBUTE = 203;
        public const int VDB_BADATTRIBUTE = 204;
        public const int VDB_BADELEMENT = 205;
        public const int VDB_BADDATA = 206;
        public const int VDB_MISSINWORKMATRIX = 207;
        public const int VDB_MACHININGELEMENT = 208;

        /* Visi List Error codes */
        public const int VLST_NOTINITIALIZED = 300;
        public const int VLST_BADITEMTYPE = 301;
        public const int VLST_BADKEY = 302;

        /* Visi Point-List Error codes */
        public const int VPL_NOTINITIALIZED = 400;
        public const int VPL_BADLISTTYPE = 401;

        /* Visi B-Spline Error Codes */
        public const int VBS_NOTINITIALIZED = 500;
        /// <summary>
        /// VBS_BADDATA at 502 and VDB_BADDATA at 206 share a suffix but not a value, so a status
        /// must be matched against the constant of the block it is checked for.
        /// </summary>
        public const int VBS_BADLISTTYPE = 501;
        public const int VBS_BADDATA = 502;
        public const int VBS_BADLIST = 503;

        /* Visi Parted Feature Error codes */
        public const int VPF_MISSINGDBKEYLIST = 600;
        public const int VPF_MISSINGCHILDSLIST = 601;
        public const int VPF_BADLISTTYPE = 602;

        /* Visi Abstract Element Error codes */
        public const int VSY_MISSINGDBKEYLIST = 700;

        /* Visi Geometric Shape Error codes */
        public const int VGEO_BADLISTTYPE = 800;
        /// <summary>
        /// The geometric shape block is not contiguous: it has 800 to 805, then 810 to 812, then
        /// 901 to 924 for the names below. The values 806 to 809 and 813 to 900 have no name here,
        /// so a lookup of, say, 807 finds no constant.
        /// </summary>
        public const int VGEO_NORESULT = 801;
        public const int VGEO_MISSOPERANDLIST = 802;
        public const int VGEO_BADOPERANDNUMBER = 803;
        public const int VGEO_BADOPERANDTYPE = 804;
        public const int VGEO_NOACTION = 805;
        public const int VGEO_NO_INTERSECTION_POINT = 810;
        public const int VGEO_PSERROR = 811;
        public const int VGEO_VECTORNULL = 812;   /* Error code returned by VElement::Normal() */
        /* new error codes since switch to VisiCommon */
        public const int VGEO_LINES_NORMAL = 901;
        public const int VGEO_COINCIDENT_POINTS = 902;
        public const int VGEO_NOT_COPLANER = 903;
        public const int VGEO_NO_TANGENCY = 904;
        public const int VGEO_LINE_LENGTH_ZERO = 905;
        public const int VGEO_NO_INTERSECTION = 906;
        public const int VGEO_POINTS_ON_STRAIGHT_LINE = 907;
        public const int VGEO_POINT_MUST_LIE_ON_PRIM = 908;
        public const int VGEO_LINES_PARA = 909;
        public const int VGEO_BAD_PARAMETERVALUES = 910;
        public const int VGEO_POINT_ON_LINE = 911;
        public const int VGEO_LINETHRUCENTRE = 912;
        /// <summary>
        /// Three radius-zero codes exist with distinct values: VARC_ERR_RADIUS_ZERO is 100, this
        /// one is 913 and VOA_ERROR_RADIUS_ZERO is 17013.
        /// </summary>
        public const int VGEO_RADIUS_ZERO = 913;
        public const int VGEO_CONCENTRIC_CIRCLES = 914;
        public const int VGEO_SAME_START_END_ANGLE = 915;
        public const int VGEO_POINTATCENTRE = 916;
        public const int VGEO_ARC_LENGTH_ZERO = 917;
        public const int VGEO_POLYGON_3_SIDES = 918;
        public const int VGEO_POLYGON_EVEN_SIDES = 919;
        public const int VGEO_POLYGON_FILLET_TOO_LARGE = 920;
        public const int VGEO_GEOMETRY_IMPOSSIBLE = 921;
        public const int VGEO_INVALID_ELEMENT = 922;
        public const int VGEO_IDENTICAL_ELLIPSES = 923;
        public const int VGEO_IDENTICAL_CIRCLES = 924;

        /* Visi View Element Error codes */
        public const int VVW_ALREADYEXISTING = 1000;

        /* Visi Group Error codes */
        public const int VGR_MISSINGDBKEYLIST = 1101;
        /// <summary>
        /// The group block starts at 1101 rather than at 1100 as the other hundreds blocks do, so
        /// 1100 itself carries no name.
        /// </summary>
        public const int VGR_MISSINGCHILDSLIST = 1102;
        public const int VGR_BADLISTTYPE = 1103;

        /* Visi Solid Model Error codes */
        public const int VSF_NORESULT = 10000;
        /// <summary>
        /// Solid codes take the 10000 range: 10000 to 10010 follow in steps of one.
        /// VBODY_MISSATTRIBUTE at 10100 and VFACE_NORMALUNDEFINED at 10300 sit in this block by
        /// position, but the face code lies numerically above the dimension codes at 10200 to
        /// 10204.
        /// </summary>
        public const int VSF_BADBODYNUMBER = 10001;
        public const int VSF_BADSURFACEDATA = 10002;
        public const int VSF_UNEQUALIZABLE_CURVES = 10003;
        public const int VSF_CANTPERFORMBLEND = 10004;
        public const int VSF_CANTPERFORMEXTRUSION = 10005;
        public const int VSF_CANTPERFORMSWING = 10006;
        public const int VSF_CANTPERFORMREPLACEMENT = 10007;
        public const int VSF_NOUNION = 10008;
        public const int VSF_CORRUPTEDBODIES = 10009;
        public const int VSF_SELFINTERSECTING = 10010;
        public const int VBODY_MISSATTRIBUTE = 10100;
        public const int VFACE_NORMALUNDEFINED = 10300;

        /* Visi Dimension Elements Error codes */
        public const int VDIM_BADDBKEY = 10200;
        /// <summary>
        /// VDIM_BADDBKEY at 10200 and VDB_BADDBKEY at 200 share the BADDBKEY suffix, but their
        /// values differ by 10000.
        /// </summary>
        public const int VDIM_MISSAPPPOINT = 10201;
        public const int VDIM_MISSELEMENT = 10202;
        public const int VDIM_BADSTDTYPE = 10203;
        public const int VDIM_BADDIMTYPE = 10204;

        /* Visi Spline Elements Error codes */
        public const int VSD_NOTINITIALIZED = 11000;
        public const int VSD_BADVERTEXINDEX = 11001;
        public const int VSD_BADKNOTINDEX = 11002;

        /* Visi Element Attribute Error codes */
        public const int VEA_NOTINITIALIZED = 11100;
        public const int VEA_APPENDFAILED = 11101;
        public const int VEA_ATTACHFAILED = 11102;
        public const int VEA_BADLISTTYPE = 11103;
        public const int VEA_MISSTABLENAME = 11104;
        public const int VEA_DRAWTABLEFAILED = 11105;
        public const int VEA_BADKEY = 11106;

        /* Visi Drawing Element Error codes */
        public const int VED_NOTALLVERTICES = 11200;
        public const int VED_CANTCREATE = 11201;

        /* Visi Vertex Error codes */
        public const int VVX_NOVERTEX = 11300;

        /* VisiApp Error codes */
        public const int VAPP_BADINDEX = 11400;
        /// <summary>
        /// The application codes fill 11400 to 11408 without gaps. Like the other 11000-range
        /// blocks, this block starts on a multiple of 100: 11000, 11100, 11200, 11300, 11400,
        /// 11500, 11600 and 11700.
        /// </summary>
        public const int VAPP_ALREADYEXISTING = 11401;
        public const int VAPP_TOOMANYLAYERS = 11402;
        public const int VAPP_LAYERNOTFOUND = 11403;
        public const int VAPP_AXMODULELOADERROR = 11404;
        public const int VAPP_AXMODULENOTFOUND = 11405;
        public const int VAPP_NOTINITIALIZED = 11406;
        public const int VAPP_NOTFOUND = 11407;
        public const int VAPP_NOT_LICENCED = 11408;

        /* Visi Working Plane Error codes */
        public const int VWPL_COINCIDENTPOINTS = 11500;
        public const int VWPL_THIRDPOINTONXAXIS = 11501;

        /* Visi Undefined Element Error codes */
        public const int VAD_NODEFINEDATTRIBUTE = 11600;

        /* Visi Silhouette Error codes */
        public const int VAB_NOATTACHEDATTRIBUTE = 11700;

        /* Visi Freeform Context error codes */
        public const int VFC_CYCLEEMPTY = 15000;

        /* VisiElement error codes */
        public const int VEL_ERROR_BASE = 16000;
        /// <summary>
        /// Each VEL_ code is the base plus a fixed offset, evaluated at compile time:
        /// VEL_ERROR_BAD_PARAMETERS is 16000 + 1 = 16001 and VEL_ERROR_TOO_MANY_SOLUTIONS is 16000
        /// + 16 = 16016. Changing VEL_ERROR_BASE moves all sixteen derived codes together and keeps
        /// their offsets.
        /// </summary>
        public const int VEL_ERROR_BAD_PARAMETERS = VEL_ERROR_BASE + 1;
        public const int VEL_ERROR_GENERAL_ERROR = VEL_ERROR_BASE + 2;
        /// <summary>
        /// VEL_ERROR_FALSE (16003) and VEL_ERROR_TRUE (16007) are codes in this range, not boolean
        /// values. Neither equals 0, so a success test against V_NOERROR reports both as nonzero.
        /// </summary>
        public const int VEL_ERROR_FALSE = VEL_ERROR_BASE + 3;
        public const int VEL_ERROR_IS_A_LINE = VEL_ERROR_BASE + 4;
        public const int VEL_ERROR_IS_CLOSED = VEL_ERROR_BASE + 5;
        public const int VEL_ERROR_NOT_YET_IMPLEMENTED = VEL_ERROR_BASE + 6;
        public const int VEL_ERROR_TRUE = VEL_ERROR_BASE + 7;
        public const int VEL_ERROR_START_END_DOES_NOT_EXIST = VEL_ERROR_BASE + 8;
        public const int VEL_ERROR_NOT_ON_ELEMENT = VEL_ERROR_BASE + 9;
        public const int VEL_ERROR_ELEMENT_IS_A_POINT = VEL_ERROR_BASE + 10;
        public const int VEL_ERROR_BAD_TYPE = VEL_ERROR_BASE + 11;
        public const int VEL_ERROR_NOT_ENOUGH_MEMORY = VEL_ERROR_BASE + 12;
        public const int VEL_ERROR_DEGENERATE_GEOMETRY = VEL_ERROR_BASE + 13;
        public const int VEL_ERROR_NOT_COPLANAR = VEL_ERROR_BASE + 14;
        public const int VEL_ERROR_NOT_IMPLEMENTED = VEL_ERROR_BASE + 15;
        public const int VEL_ERROR_TOO_MANY_SOLUTIONS = VEL_ERROR_BASE + 16;

        /* VisiOperator error codes */
        public const int VOA_ERRORS_BASE = 17000;
        /// <summary>
        /// This name lies inside the VOA block by position, but it is a literal 0 rather than an
        /// offset from VOA_ERRORS_BASE, so it equals V_NOERROR and not 17000. The base value 17000
        /// has no name of its own besides VOA_ERRORS_BASE.
        /// </summary>
        public const int VOA_ERROR_NO_ERRORS = 0;
        /// <summary>
        /// The remaining VOA_ERROR_ codes are VOA_ERRORS_BASE plus an offset:
        /// VOA_ERROR_LINES_NORMAL is 17000 + 1 = 17001, and VOA_ERROR_NULL_VECTOR at the end is
        /// 17000 + 177 = 17177.
        /// </summary>
        public const int VOA_ERROR_LINES_NORMAL = VOA_ERRORS_BASE + 1;
        public const int VOA_ERROR_COINCIDENT_POINTS = VOA_ERRORS_BASE + 2;
        public const int VOA_ERROR_NOT_COPLANER = VOA_ERRORS_BASE + 3;
        public const int VOA_ERROR_NO_TANGENCY = VOA_ERRORS_BASE + 4;
        public const int VOA_ERROR_LINE_LENGTH_ZERO = VOA_ERRORS_BASE + 5;
        public const int VOA_ERROR_NO_INTERSECTION = VOA_ERRORS_BASE + 6;
        public const int VOA_ERROR_POINTS_ON_STRAIGHT_LINE = VOA_ERRORS_BASE + 7;
        public const int VOA_ERROR_POINT_MUST_LIE_ON_ELEMENT = VOA_ERRORS_BASE + 8;
        public const int VOA_ERROR_LINES_PARALLEL = VOA_ERRORS_BASE + 9;
        public const int VOA_ERROR_BAD_PARAMETER_VALUES = VOA_ERRORS_BASE + 10;
        public const int VOA_ERROR_POINT_ON_LINE = VOA_ERRORS_BASE + 11;
        /// <summary>
        /// Offset 12 is skipped: VOA_ERROR_POINT_ON_LINE ends at 17011 and this code is 17013, so
        /// 17012 maps to no name in this class.
        /// </summary>
        public const int VOA_ERROR_RADIUS_ZERO = VOA_ERRORS_BASE + 13;
        public const int VOA_ERROR_CONCENTRIC_CIRCLES = VOA_ERRORS_BASE + 14;
        public const int VOA_ERROR_SAME_START_END_ANGLE = VOA_ERRORS_BASE + 15;
        public const int VOA_ERROR_POINT_AT_CENTER = VOA_ERRORS_BASE + 16;
        public const int VOA_ERROR_ARC_LENGTH_ZERO = VOA_ERRORS_BASE + 17;
        public const int VOA_ERROR_POLYGON_3_SIDES = VOA_ERRORS_BASE + 18;
        public const int VOA_ERROR_POLYGON_EVEN_SIDES = VOA_ERRORS_BASE + 19;
        public const int VOA_ERROR_POLYGON_FILLET_TOO_LARGE = VOA_ERRORS_BASE + 20;
        public const int VOA_ERROR_GEOMETRY_IMPOSSIBLE = VOA_ERRORS_BASE + 21;
        public const int VOA_ERROR_INVALID_ELEMENT = VOA_ERRORS_BASE + 22;
        public const int VOA_ERROR_IDENTICAL_ELLIPSES = VOA_ERRORS_BASE + 23;
        public const int VOA_ERROR_IDENTICAL_CIRCLES = VOA_ERRORS_BASE + 24;
        /// <summary>
        /// Offsets jump from 24 to 101 here, leaving 17025 to 17100 without names. From 101 to 177
        /// the offsets then run without a gap.
        /// </summary>
        public const int VOA_ERROR_VECTOR_NOT_NORMALISED = VOA_ERRORS_BASE + 101;
        public const int VOA_ERROR_COORDINATE_OUT_OF_RANGE = VOA_ERRORS_BASE + 102;
        public const int VOA_ERROR_UNKNOWN_ELEMENT_TYPE = VOA_ERRORS_BASE + 103;
        public const int VOA_ERROR_ELEMENT_LENGTH_ZERO = VOA_ERRORS_BASE + 104;
        public const int VOA_ERROR_RADIUS_NEGATIVE = VOA_ERRORS_BASE + 105;
        public const int VOA_ERROR_POINT_NOT_ON_ELEMENT_PLANE = VOA_ERRORS_BASE + 106;
        public const int VOA_ERROR_VECTORS_NOT_PERPENDICULAR = VOA_ERRORS_BASE + 107;
        public const int VOA_ERROR_INVALID_DATA = VOA_ERRORS_BASE + 108;  /* Not for external use */
        public const int VOA_ERROR_POINT_NOT_ON_ELEMENT = VOA_ERRORS_BASE + 109;
        public const int VOA_ERROR_GENERAL_ERROR = VOA_ERRORS_BASE + 110;  /* Not for external use */
        public const int VOA_ERROR_BAD_PARAMETERS = VOA_ERRORS_BASE + 111; /* Not for external use */
        public const int VOA_ERROR_USER_ABORT = VOA_ERRORS_BASE + 112;
        /// <summary>
        /// The trailing comment marks this outcome as no error, yet its value is 17113 and not 0,
        /// so a caller that treats every nonzero status as failure has to compare against this
        /// constant separately.
        /// </summary>
        public const int VOA_ERROR_ACTION_NOT_REQUIRED = VOA_ERRORS_BASE + 113;   /* Algorithm decided result not required no error */
        public const int VOA_ERROR_MISSING_INTERMEDIATE_ELEMENTS = VOA_ERRORS_BASE + 114;
        public const int VOA_ERROR_NOT_ENOUGH_MEMORY = VOA_ERRORS_BASE + 115;
        public const int VOA_ERROR_DEGENERATE_GEOMETRY = VOA_ERRORS_BASE + 116;  /* e.g. coincident lines */
        public const int VOA_ERROR_MINOR_ERROR = VOA_ERRORS_BASE + 117; /* Not for external use */
        /// <summary>
        /// VOA_ERROR_NO_UNION (17118) and VSF_NOUNION (10008) both name a failed union but have
        /// different values, so a test against one does not match the other.
        /// </summary>
        public const int VOA_ERROR_NO_UNION = VOA_ERRORS_BASE + 118;     /* Solid union attempt failed */
        public const int VOA_ERROR_CORRUPTED_BODIES = VOA_ERRORS_BASE + 119;     /* Solid has corrupted bodies */
        public const int VOA_ERROR_SYSTEM_ERROR = VOA_ERRORS_BASE + 120; /* Not for external use */
        public const int VOA_ERROR_BAD_TYPE = VOA_ERRORS_BASE + 121; /* Not for external use */
        public const int VOA_ERROR_NOT_YET_IMPLEMENTED = VOA_ERRORS_BASE + 122;   /* Feature not yet i/p */
        public const int VOA_ERROR_UNDETERMINED_PLANAR_FACES = VOA_ERRORS_BASE + 123;
        public const int VOA_ERROR_VALIDATION_FAILURE = VOA_ERRORS_BASE + 124; /* Not for external use */
        public const int VOA_ERROR_BODIES_TOO_DISTANT = VOA_ERRORS_BASE + 125; /* Object too far away */
        public const int VOA_ERROR_SELF_INTERSECTION = VOA_ERRORS_BASE + 126;
        public const int VOA_ERROR_DLL_NOT_FOUND = VOA_ERRORS_BASE + 127; /* Not for external use */
        public const int VOA_ERROR_DLL_INVALID_VERSION = VOA_ERRORS_BASE + 128;/* Not for external use */
        public const int VOA_ERROR_DLL_FUNCTION_NOT_FOUND = VOA_ERRORS_BASE + 129;/* Not for external use */
        public const int VOA_ERROR_TOO_MANY_SOLUTIONS = VOA_ERRORS_BASE + 130;
        public const int VOA_ERROR_NOT_ON_ELEMENT = VOA_ERRORS_BASE + 131;    /* User point not within precision of element */
        /// <summary>
        /// VOA_ERROR_NOT_COPLANAR (17132) and VOA_ERROR_NOT_COPLANER at offset 3 (17003) are
        /// separate codes in the same block despite their near-identical names.
        /// </summary>
        public const int VOA_ERROR_NOT_COPLANAR = VOA_ERRORS_BASE + 132;
        public const int VOA_ERROR_COPLANAR = VOA_ERRORS_BASE + 133;  /* For blends useful? */
        public const int VOA_ERROR_NO_INTERSECTIONS = VOA_ERRORS_BASE + 134; /* For solids */
        public const int VOA_ERROR_WRONG_NUMBER_OF_INTERSECTIONS = VOA_ERRORS_BASE + 135; /* For solids */
        public const int VOA_ERROR_EDGES_DOES_NOT_SUBDIVIDE_BODY = VOA_ERRORS_BASE + 136; /* For blends */
        public const int VOA_ERROR_NOT_ON_FACE = VOA_ERRORS_BASE + 137;    /* User point not within precision of element */
        public const int VOA_ERROR_NO_PROJECTIONS = VOA_ERRORS_BASE + 138;
        public const int VOA_ERROR_CREATED_BODY_IS_CORRUPTED = VOA_ERRORS_BASE + 139;
        public const int VOA_ERROR_CREATED_BODY_IS_SELF_INTERSECTING = VOA_ERRORS_BASE + 140;
        public const int VOA_ERROR_BODIES_DONT_KNIT = VOA_ERRORS_BASE + 141;   /* For merge:-bodies _dont  contain shared verts/edges/faces */
        public const int VOA_ERROR_NOT_IN_SAME_PART = VOA_ERRORS_BASE + 142;   /* For merge:-bodies _dont  contain shared verts/edges/faces */
        public const int VOA_ERROR_NON_MANIFOLD = VOA_ERRORS_BASE + 143;  /* WARNING: Attempt to _ a non-manifold object */
        public const int VOA_ERROR_IMPOSSIBLE_TO_TAPER = VOA_ERRORS_BASE + 144;   /* Taper cant be performed */
        public const int VOA_ERROR_PROFILE_IS_EMPTY = VOA_ERRORS_BASE + 145;   /* Profile is empty nothing to do */
        public const int VOA_ERROR_BAD_WEIGHT = VOA_ERRORS_BASE + 146;
        public const int VOA_ERROR_ARC_PTS_COINCIDENT = VOA_ERRORS_BASE + 147;
        public const int VOA_ERROR_CURVE_WITH_CORNERS = VOA_ERRORS_BASE + 148;
        public const int VOA_ERROR_KNOT_DIFF_TOO_SMALL = VOA_ERRORS_BASE + 149; /* Parameters are too close */
        public const int VOA_ERROR_NOTHING_TO_DO = VOA_ERRORS_BASE + 150;
        public const int VOA_ERROR_AT_LEAST_ONE_SURFACE_IS_RATIONAL = VOA_ERRORS_BASE + 151;
        public const int VOA_ERROR_AT_LEAST_ONE_SURFACE_IS_NOT_IN_STANDARD_FORM = VOA_ERRORS_BASE + 152;
        public const int VOA_ERROR_AT_LEAST_ONE_SURFACE_IS_NOT_QUADRANGULAR = VOA_ERRORS_BASE + 153;
        public const int VOA_ERROR_FINAL_MULTIPLICITY_TOO_BIG = VOA_ERRORS_BASE + 154;
        public const int VOA_ERROR_DEGREE_TOO_LOW = VOA_ERRORS_BASE + 155;
        public const int VOA_ERROR_DEGREE_TOO_BIG = VOA_ERRORS_BASE + 156;
        public const int VOA_ERROR_SURFACES_INCOMPATIBLE = VOA_ERRORS_BASE + 157;
        public const int VOA_ERROR_MULTIPLICITY_WOULD_BECAME_TOO_BIG = VOA_ERRORS_BASE + 158;
        public const int VOA_ERROR_NOT_G1 = VOA_ERRORS_BASE + 159;
        public const int VOA_ERROR_NOT_REPARAMETERISABLE = VOA_ERRORS_BASE + 160;
        public const int VOA_ERROR_TOLERANCES_TOO_TIGHT = VOA_ERRORS_BASE + 161;
        public const int VOA_ERROR_DIRECTION_PARALLEL_TO_PLANE = VOA_ERRORS_BASE + 162;
        public const int VOA_ERROR_3D_FILLET_IS_A_FILLET = VOA_ERRORS_BASE + 163;
        public const int VOA_ERROR_WRAP_DOES_OVERLAP = VOA_ERRORS_BASE + 164;
        public const int VOA_ERROR_DEGENERATED_SEGMENT_EXIST = VOA_ERRORS_BASE + 165;
        public const int VOA_ERROR_POINT_NOT_ON_CURVE = VOA_ERRORS_BASE + 166;
        public const int VOA_ERROR_POINT_NOT_ON_SURFACE = VOA_ERRORS_BASE + 167;
        public const int VOA_ERROR_VERTEX_DELETED = VOA_ERRORS_BASE + 168;
        public const int VOA_ERROR_EMPTY = VOA_ERRORS_BASE + 169;
        public const int VOA_ERROR_BAD_SYSTEM = VOA_ERRORS_BASE + 170;
        public const int VOA_ERROR_DEGENERATED_WRAP = VOA_ERRORS_BASE + 171;
        /// <summary>
        /// VOA_ERROR_PRESSED_ESCAPE is 17172 and VOA_ERROR_USER_ABORT is 17112. They are distinct
        /// values, so a comparison against only one of them does not match the other.
        /// </summary>
        public const int VOA_ERROR_PRESSED_ESCAPE = VOA_ERRORS_BASE + 172;
        public const int VOA_ERROR_RESULT_LOWER = VOA_ERRORS_BASE + 173;
        public const int VOA_ERROR_RESULT_UPPER = VOA_ERRORS_BASE + 174;
        public const int VOA_ERROR_MORE_THAN_ONE_SOLUTION = VOA_ERRORS_BASE + 175;
        public const int VOA_ERROR_OUT_OF_RANGE = VOA_ERRORS_BASE + 176;
        /// <summary>
        /// This is the highest offset, 177, giving 17177, the largest value the class defines; any
        /// code above it has no name here.
        /// </summary>
        public const int VOA_ERROR_NULL_VECTOR = VOA_ERRORS_BASE + 177;


    }
}
