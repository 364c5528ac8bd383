namespace Datenmodell_VISI
{
    /// <summary>
    /// Klasse zum Bereitstellen von allen Konstanten die VISI benötigt
    /// </summary>
    public sealed class CadConstants
    {
        /// <summary>
        /// Point
        /// </summary>
        public const int DB_POINT = 1;
        /// <summary>
        /// Segment
        /// </summary>
        public const int DB_SEGMENT = 2;
        /// <summary>
        /// Line
        /// </summary>
        public const int DB_LINE = 3;
        /// <summary>
        /// Circle
        /// </summary>
        public const int DB_CIRCLE = 4;
        /// <summary>
        /// Arc
        /// </summary>
        public const int DB_ARC = 5;
        /// <summary>
        /// vislayer
        /// </summary>
        public const int DB_PROFILE = 10;
        /// <summary>
        /// vislayer
        /// </summary>
        public const int DB_GROUP = 11;
        /// <summary>
        /// vislayer
        /// </summary>
        public const int DB_SYMBOL = 12;
        /// <summary>
        /// vislayer
        /// </summary>
        public const int DB_TEXT = 14;
        /// <summary>
        /// vislayer
        /// </summary>
        public const int DB_DIMENSION = 15;
        /// <summary>
        /// Volumenkörper
        /// </summary>
        public const int DB_SOLID = 16;
        /// <summary>
        /// vislayer
        /// </summary>
        public const int DB_BSPLINE = 19;
        /// <summary>
        /// vislayer
        /// </summary>
        public const int DB_POLYLINE = 20;
        /// <summary>
        /// vislayer
        /// </summary>
        public const int DB_POINTSET = 26;
        /// <summary>
        /// Suchen in allen Ebenen
        /// </summary>
        public const int SEARCH_ALL = 392950589;
        /// <summary>
        /// Point
        /// </summary>
        public const int SEARCH_Point = 1;
        /// <summary>
        /// Points
        /// </summary>
        public const int PICK_CREATEPoint = 2;
        /// <summary>
        /// Line
        /// </summary>
        public const int SEARCH_LINE = 4;
        /// <summary>
        /// Segment
        /// </summary>
        public const int SEARCH_SEGM = 8;
        
        /// <summary>
        /// Circle
        /// </summary>
        public const int SEARCH_CIRCLE = 16;
        
        /// <summary>
        /// Arc
        /// </summary>
        public const int SEARCH_ARC = 32;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int SEARCH_ORIGINS = 64;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int SEARCH_PROFILE = 256;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int SEARCH_BSPLINE = 512;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int SEARCH_SOLID = 4096;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int SEARCH_GROUP = 8192;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int SEARCH_SYMBOL = 16384;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int SEARCH_SOLIDGROUP = 32768;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int SEARCH_TEXT = 65536;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int SEARCH_DIM = 131072;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int SEARCH_POLYLINE = 2097152;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int SEARCH_MESH = 4194304;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int SEARCH_MACH = 16777216;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int SEARCH_DIRECTION = 33554432;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int SEARCH_POintSET = 67108864;

        /// <summary>
        /// Tabellen
        /// </summary>
        public const int SEARCH_TABLE = 268435456;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int SEARCH_EDGE = 536870912;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int SEARCH_FACE = 1073741824;

        /// <summary>
        /// vislayer
        /// </summary>
        public const long SEARCH_SHEET = 2147483648;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int SEARCH_PARENT = 0x00000200;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int SEARCH_CHILD = 0x00000400;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int VK_SHIFT = 16;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int VK_CONTROL = 17;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int VK_ALT = 18;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int VK_PAUSE = 19;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int VK_ESCAPE = 27;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int LTYPE_NULL = 0;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int LTYPE_ATTR = 1;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int LTYPE_DBKEY = 2;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int LTYPE_DOUBLE = 3;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int LTYPE_VPOINT = 4;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int LTYPE_ATTELE = 5;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int LTYPE_ELEM = 6;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int LTYPE_BODY = 7;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int LTYPE_FACE = 8;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int LTYPE_LOOP = 9;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int LTYPE_EDGE = 10;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int LTYPE_VERTEX = 11;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int LTYPE_VECTOR = 12;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int LTYPE_SOLID_GROUP = 13;

        /// <summary>
        /// Pfeilendentyp für Dimension
        /// </summary>
        public const int V_TS_NULL = 0;

        /// <summary>
        /// Pfeilendentyp für Dimension
        /// </summary>
        public const int V_TS_OPEN_ARROW = 1;

        /// <summary>
        /// Pfeilendentyp für Dimension
        /// </summary>
        public const int V_TS_CLOSE_ARROW = 2;

        /// <summary>
        /// Pfeilendentyp für Dimension
        /// </summary>
        public const int V_TS_2OPEN_ARROW = 3;

        /// <summary>
        /// Pfeilendentyp für Dimension
        /// </summary>
        public const int V_TS_2CLOSE_ARROW = 4;

        /// <summary>
        /// Pfeilendentyp für Dimension
        /// </summary>
        public const int V_TS_BOX = 5;

        /// <summary>
        /// Pfeilendentyp für Dimension
        /// </summary>
        public const int V_TS_CIRCLE = 6;

        /// <summary>
        /// Pfeilendentyp für Dimension
        /// </summary>
        public const int V_TS_ARCHITECTURAL = 7;

        /// <summary>
        /// Pfeilendentyp für Dimension
        /// </summary>
        public const int V_TS_2ARCHITECTURAL = 8;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int LOG_DEP_SYMBOL = (-2);

        /// <summary>
        /// vislayer
        /// </summary>
        public const int LOG_DEP_SINGLE = (-1);

        /// <summary>
        /// vislayer
        /// </summary>
        public const int LOG_DEP_NULL = 0;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int LOG_DEP_CHILD = 1;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int LOG_DEP_PARENT = 2;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int ANG_DEG = 0;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int ANG_RAD = 1;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int VGEO_NULL = 0;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int VGEO_SEGPOINTSEG = 1;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int VGEO_SEGCIRCLESEG = 2;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int VGEO_SEGLINESEG = 3;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int VGEO_SEGPOINTLINE = 4;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int VGEO_SEGCIRCLELINE = 5;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int VGEO_SEGARCLINE = 6;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int VGEO_SEGARCSEG = 7;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int VGEO_SEGCIRCLECIRCLE = 8;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int VGEO_SEGPOINTCIRCLE = 9;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int VGEO_SEGPARAPOINTSEG = 10;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int VGEO_SEGPARASEGTANGCIRCLE = 11;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int VGEO_SEGPARASEGDIST = 12;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int VGEO_CIRCLEPOINTCIRCLE = 13;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int VGEO_CIRCLEPOINTLINE = 14;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int VGEO_CIRCLEPOINTPOINT = 15;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int VGEO_CIRCLEPOINTPOINTPOINT = 16;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int VGEO_ARCPOINTSTARTEND = 17;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int VGEO_ARCDIAPOINTPOINT = 18;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int VGEO_SEGPOINTSEGANG = 19;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int VGEO_CIRCLECIRCLERADIUS = 20;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int VGEO_CIRCLELINERADIUS = 21;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int VGEO_CIRCLELINELINERADIUS = 22;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int VGEO_CIRCLEPOINTPOINTRADIUS = 23;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int VGEO_CIRCLEPOINTRADIUSCIRCLE = 24;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int VGEO_CIRCLEPOINTRADIUSLINE = 25;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int VGEO_FILLET = 26;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int VGEO_CIRCLEPOINTRADIUSSPLINE = 27;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int VGEO_CIRCLELINERADIUSSPLINE = 28;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int VGEO_CIRCLECIRCLERADIUSSPLINE = 29;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int VGEO_CIRCLERADIUSSPLINESPLINE = 30;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int VGEO_CIRCLEELEMELEMELEM = 31;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int VGEO_INTERSECTIONLINELINE = 32;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int VGEO_INTERSECTIONLINESEG = 33;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int VGEO_INTERSECTIONSEGLINE = 34;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int VGEO_INTERSECTIONSEGSEG = 35;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int VGEO_INTERSECTIONLINECIRCLE = 36;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int VGEO_INTERSECTIONSEGCIRCLE = 37;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int VGEO_INTERSECTIONPOINTCIRCLE = 38;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int VGEO_INTERSECTIONLINEARC = 39;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int VGEO_INTERSECTIONSEGARC = 40;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int VGEO_INTERSECTIONPOINTARC = 41;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int VGEO_INTERSECTIONCIRCLECIRCLE = 42;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int VGEO_INTERSECTIONCIRCLEARC = 43;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int VGEO_INTERSECTIONARCARC = 44;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int VGEO_CONVERTSEGLINE = 45;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int VGEO_CONVERTARCCIRCLE = 46;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int VGEO_PROJECTPOINTONELEM = 48;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int VGEO_PROJECTPOINTONVECT = 49;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int VGEO_PROJECTPOINTONARC = 50;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int VGEO_POINTINSEGMEXT = 51;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int VGEO_POINTINARCEXT = 52;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int VGEO_POINTINCIRCLEEXT = 53;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int VGEO_POINTPARAMETRICPP = 54;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int VGEO_ARCANGLE = 55;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int VGEO_ARCLENGTH = 56;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int VGEO_DISTPP = 57;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int VGEO_DISTPL = 58;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int VGEO_DISTLL = 59;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int VGEO_DISTLC = 60;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int VGEO_SEGMTOSPLINE = 61;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int VGEO_CIRCLETOSPLINE = 62;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int VGEO_ARCTOSPLINE = 63;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int VGEO_SWAPSPLINE = 64;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int VGEO_ELEMTOSPLINE = 65;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int VGEO_DISTPS = 66;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int VGEO_DISTSS = 67;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int VGEO_DISTLA = 68;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int VGEO_DISTSC = 69;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int VGEO_DISTSA = 70;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int VGEO_INTERSECTIONLINESOLID = 71;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int VGEO_INTERSECTIONSEGSOLID = 72;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int VGEO_SEGARCARC = 73;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int VGEO_SEGPOINTARC = 74;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int VGEO_SEGPARASEGTANGARC = 75;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int VGEO_CIRCLEPOINTARC = 76;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int VGEO_CIRCLEPOINTSEG = 77;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int VGEO_CIRCLESEGRADIUS = 78;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int VGEO_CIRCLESEGSEGRADIUS = 79;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int VGEO_CIRCLEPOINTRADIUSARC = 80;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int VGEO_CIRCLEPOINTRADIUSSEG = 81;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int VGEO_CIRCLESEGSPLINE = 82;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int VGEO_ARCLINELINERADIUS = 83;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int VGEO_ARCSEGSEGRADIUS = 84;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int VGEO_NVECTORPP = 85;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int VGEO_PROJECTPOINTONTOPLANE = 86;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int VGEO_VECTORANGLE = 87;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int VGEO_VECTORAXB = 88;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int VGEO_NVECTORAXB = 89;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int VGEO_VECTORADOTB = 90;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int VGEO_VECTORADD = 91;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int VGEO_VECTORSUB = 92;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int VGEO_VECTORORIENTATION = 93;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int VGEO_VECTORNORMALISE = 94;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int VGEO_VECTORMODULUS = 95;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int VGEO_VECTORPP = 96;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int VGEO_NVECTORPL = 97;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int VGEO_VECTORPL = 98;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int VGEO_NVECTORROTATE = 99;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int VGEO_VECTORROTATE = 100;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int VGEO_VECTORMUL = 101;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int VGEO_NVECTORTANGENTC = 102;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int VGEO_VECTORANGLELPL = 103;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int VGEO_ARCANGLEEX = 104;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int VGEO_VOFR = 105;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int VGEO_MOFI = 106;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int VGEO_COFG = 107;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int VGEO_XSECTAREA = 108;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int VGEO_BOUNDINGBOX = 109;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int VGEO_PRODOFINERTIA = 110;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int VGEO_PROFILEOFFSET = 111;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int VGEO_MINIMUMDISTANCE = 112;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int VGEO_PROJECTELFOLLOWVECTOR = 113;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int VGEO_PLANEFROMELEMENTLIST = 114;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int VGEO_PROJECTPOINTONTOSPLINE = 115;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int VGEO_FRENETFRAME = 116;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int VGEO_WRAP = 117;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int VGEO_CONVERTTOBSPLINE = 118;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int VGEO_CONCATENATE = 119;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int VGEO_ELEMENTBYLAYER = 120;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int VGEO_REVERSEELEMENT = 121;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int VGEO_QUICKPROFILE = 122;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int VGEO_ELEMENTSPLIT = 123;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int VGEO_POINTISATSTART = 124;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int VGEO_ADVANCEDPROFILEOFFSET = 125;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int VGEO_INTERSECTIONCURVECURVEPHYS = 126;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int VGEO_INTERSECTIONCURVECURVE = 127;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int VGEO_INTERSECTIONCURVEFACE = 128;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int VGEO_FORCEELEMENTSTANGENCY = 129;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int VGEO_ELEMENTBYPAGE = 130;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int VGEO_TRIMTWOELEMENTSATINTERSECTION = 131;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int BLEND_ON_CORNERS = 0;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int NO_BLEND_ON_CORNERS = 2;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int POINT_OUTSIDE = 0;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int POINT_ON_PHERIPHERY = 1;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int POINT_INSIDE = 2;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int ANTIPARALLEL = (-1);

        /// <summary>
        /// vislayer
        /// </summary>
        public const int PARALLEL = 1;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int PERPENDICULAR = 2;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int OBLIQUE = 3;
        /// <summary>
        /// vislayer
        /// </summary>
        public const int GAP_FILL_ROUND = 1;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int GAP_FILL_LINEAR = 2;

        /// <summary>
        /// vislayer
        /// </summary>
        public const int GAP_FILL_NATURAL = 3;

        /// <summary>
        /// VDIM_LINEAR
        /// </summary>
        public const int VDIM_LINEAR = 0;

        /// <summary>
        /// VDIM_RADIAL
        /// </summary>
        public const int VDIM_RADIAL = 1;

        /// <summary>
        /// VDIM_DIAMETRAL
        /// </summary>
        public const int VDIM_DIAMETRAL = 2;

        /// <summary>
        /// VDIM_ST_ISO
        /// </summary>
        public const int VDIM_ST_ISO = 1;

        /// <summary>
        /// VDIM_ST_ANSI
        /// </summary>
        public const int VDIM_ST_ANSI = 2;

        /// <summary>
        /// VSD_SHAPE_UNDEFINED
        /// </summary>
        public const int VSD_SHAPE_UNDEFINED = 8700;

        /// <summary>
        /// VSD_SHAPE_ARBITRARY
        /// </summary>
        public const int VSD_SHAPE_ARBITRARY = 8701;

        /// <summary>
        /// VSD_SHAPE_PLANAR
        /// </summary>
        public const int VSD_SHAPE_PLANAR = 8702;

        /// <summary>
        /// VSD_SHAPE_CYLINDRICAL
        /// </summary>
        public const int VSD_SHAPE_CYLINDRICAL = 8703;

        /// <summary>
        /// VSD_SHAPE_CONICAL
        /// </summary>
        public const int VSD_SHAPE_CONICAL = 8704;

        /// <summary>
        /// VSD_SHAPE_SPHERICAL
        /// </summary>
        public const int VSD_SHAPE_SPHERICAL = 8705;

        /// <summary>
        /// VSD_SHAPE_TOROIDAL
        /// </summary>
        public const int VSD_SHAPE_TOROIDAL = 8706;

        /// <summary>
        /// VSD_SHAPE_REVOLVED
        /// </summary>
        public const int VSD_SHAPE_REVOLVED = 8707;

        /// <summary>
        /// VSD_SHAPE_RULED
        /// </summary>
        public const int VSD_SHAPE_RULED = 8708;

        /// <summary>
        /// VSD_SHAPE_GEN_CONE
        /// </summary>
        public const int VSD_SHAPE_GEN_CONE = 8709;

        /// <summary>
        /// VSD_SHAPE_QUADRIC
        /// </summary>
        public const int VSD_SHAPE_QUADRIC = 8710;

        /// <summary>
        /// VSD_SHAPE_SWEPT
        /// </summary>
        public const int VSD_SHAPE_SWEPT = 8711;

        /// <summary>
        /// VSD_KNOT_UNDEFINED
        /// </summary>
        public const int VSD_KNOT_UNDEFINED = 8500;

        /// <summary>
        /// VSD_KNOT_NON_UNIFORM
        /// </summary>
        public const int VSD_KNOT_NON_UNIFORM = 8501;

        /// <summary>
        /// VSD_KNOT_UNIFORM
        /// </summary>
        public const int VSD_KNOT_UNIFORM = 8502;

        /// <summary>
        /// VSD_KNOT_QUASI_UNIFORM
        /// </summary>
        public const int VSD_KNOT_QUASI_UNIFORM = 8503;

        /// <summary>
        /// VSD_KNOT_PIECEWISE_BEZIER
        /// </summary>
        public const int VSD_KNOT_PIECEWISE_BEZIER = 8504;

        /// <summary>
        /// VSD_KNOT_BEZIER_ENDS
        /// </summary>
        public const int VSD_KNOT_BEZIER_ENDS = 8505;

        /// <summary>
        /// VSD_CONVEXITY_NOT_TESTED
        /// </summary>
        public const int VSD_CONVEXITY_NOT_TESTED = 8600;

        /// <summary>
        /// VSD_CONVEXITY_ARBITRARY
        /// </summary>
        public const int VSD_CONVEXITY_ARBITRARY = 8601;

        /// <summary>
        /// VSD_CONVEXITY_CONVEX
        /// </summary>
        public const int VSD_CONVEXITY_CONVEX = 8602;

        /// <summary>
        /// VSD_CONVEXITY_CONCAVE
        /// </summary>
        public const int VSD_CONVEXITY_CONCAVE = 8603;

        /// <summary>
        /// FT_SURFPLANE
        /// </summary>
        public const int FT_SURFPLANE = 4001;

        /// <summary>
        /// FT_SURFCYL
        /// </summary>
        public const int FT_SURFCYL = 4002;

        /// <summary>
        /// FT_SURFCONIC
        /// </summary>
        public const int FT_SURFCONIC = 4003;

        /// <summary>
        /// FT_SURFSPHERIC
        /// </summary>
        public const int FT_SURFSPHERIC = 4004;

        /// <summary>
        /// FT_SURFTOROID
        /// </summary>
        public const int FT_SURFTOROID = 4005;

        /// <summary>
        /// FT_SURFBSURF
        /// </summary>
        public const int FT_SURFBSURF = 4006;

        /// <summary>
        /// FT_SURFBLEND
        /// </summary>
        public const int FT_SURFBLEND = 4007;

        /// <summary>
        /// FT_SURFOFFSET
        /// </summary>
        public const int FT_SURFOFFSET = 4008;

        /// <summary>
        /// FT_SURFSWEPT
        /// </summary>
        public const int FT_SURFSWEPT = 4009;

        /// <summary>
        /// FT_SURFSWUNG
        /// </summary>
        public const int FT_SURFSWUNG = 4010;

        /// <summary>
        /// FT_SURFFOREIGN
        /// </summary>
        public const int FT_SURFFOREIGN = 4011;

        /// <summary>
        /// VCM_HELP_BOOK_ON_LINE
        /// </summary>
        public const int VCM_HELP_BOOK_ON_LINE = 77;

        /// <summary>
        /// VCM_INCLUDE_ALL
        /// </summary>
        public const int VCM_INCLUDE_ALL = 78;

        /// <summary>
        /// VCM_NEW
        /// </summary>
        public const int VCM_NEW = 82;

         /// <summary>
        /// VCM_OPEN
        /// </summary>
        public const int VCM_OPEN = 83;

        /// <summary>
        /// VCM_PREVIUS_VIEW
        /// </summary>
        public const int VCM_PREVIUS_VIEW = 85;

         /// <summary>
        /// VCM_REDO
        /// </summary>
        public const int VCM_REDO = 97;

         /// <summary>
        /// VCM_REDOMANY
        /// </summary>
        public const int VCM_REDOMANY = 99;

         /// <summary>
        /// VCM_REFRESH
        /// </summary>
        public const int VCM_REFRESH = 100;

         /// <summary>
        /// VCM_UNDO
        /// </summary>
        public const int VCM_UNDO = 112;

         /// <summary>
        /// VCM_UNDOMANY
        /// </summary>
        public const int VCM_UNDOMANY = 113;

         /// <summary>
        /// VCM_WND_CASCADE
        /// </summary>
        public const int VCM_WND_CASCADE = 114;

         /// <summary>
        /// VCM_WND_CHANGENAME
        /// </summary>
        public const int VCM_WND_CHANGENAME = 115;

         /// <summary>
        /// VCM_WND_COPYCLIPBOARD
        /// </summary>
        public const int VCM_WND_COPYCLIPBOARD = 116;

         /// <summary>
        /// VCM_WND_OPEN
        /// </summary>
        public const int VCM_WND_OPEN = 117;

         /// <summary>
        /// VCM_WND_TILE
        /// </summary>
        public const int VCM_WND_TILE = 118;

         /// <summary>
        /// VCM_PV_ON_OFF
        /// </summary>
        public const int VCM_PV_ON_OFF = 136;

        /// <summary>
        /// VCM_VM_MODE
        /// </summary>
        public const int VCM_VM_MODE = 166;

        /// <summary>
        /// VCM_VM_SHADING_PARAM
        /// </summary>
        public const int VCM_VM_SHADING_PARAM = 169;

        /// <summary>
        /// VCM_WPL_FACE
        /// </summary>
        public const int VCM_WPL_FACE = 170;

        /// <summary>
        /// VCM_SAVE
        /// </summary>
        public const int VCM_SAVE = 172;

         /// <summary>
        /// VCM_SAVE_AS
        /// </summary>
        public const int VCM_SAVE_AS = 173;

         /// <summary>
        /// VCM_HARDCOPY
        /// </summary>
        public const int VCM_HARDCOPY = 171;

        /// <summary>
        /// VCM_VM_MODE_WIREFRAME
        /// </summary>
        public const int VCM_VM_MODE_WIREFRAME = 182;

        /// <summary>
        /// VCM_VM_MODE_HIDDEN_LINES
        /// </summary>
        public const int VCM_VM_MODE_HIDDEN_LINES = 183;

        /// <summary>
        /// VCM_VM_MODE_HIDDEN_LINES_DS
        /// </summary>
        public const int VCM_VM_MODE_HIDDEN_LINES_DS = 184;

        /// <summary>
        /// VCM_VM_MODE_SHADING
        /// </summary>
        public const int VCM_VM_MODE_SHADING = 185;

        /// <summary>
        /// VCM_VM_MODE_GOUREAUD
        /// </summary>
        public const int VCM_VM_MODE_GOUREAUD = 186;

        /// <summary>
        /// VCM_VM_MODE_MESH
        /// </summary>
        public const int VCM_VM_MODE_MESH = 294;

        /// <summary>
        /// VCM_VM_MODE_TRANSPARENT
        /// </summary>
        public const int VCM_VM_MODE_TRANSPARENT = 446;

        /// <summary>
        /// VCM_VM_SHADING_OPTIONS
        /// </summary>
        public const int VCM_VM_SHADING_OPTIONS = 448;

        /// <summary>
        /// VCM_VM_MODE_GOUREAUD_WITH_OUTLINE
        /// </summary>
        public const int VCM_VM_MODE_GOUREAUD_WITH_OUTLINE = 500;

        /// <summary>
        /// VCM_VM_MODE_TRANSPARENT_WITH_OUTLINE
        /// </summary>
        public const int VCM_VM_MODE_TRANSPARENT_WITH_OUTLINE = 501;

        /// <summary>
        /// VCM_VM_MODE_HIDDEN_LINES_FAST
        /// </summary>
        public const int VCM_VM_MODE_HIDDEN_LINES_FAST = 502;

        /// <summary>
        /// VCM_WND_COPYTOMETAFILE
        /// </summary>
        public const int VCM_WND_COPYTOMETAFILE = 332;

        /// <summary>
        /// V_TEXTNOATTRIBUTE
        /// </summary>
        public const int V_TEXTNOATTRIBUTE = 0;

        /// <summary>
        /// V_TEXTUNDERLINE
        /// </summary>
        public const int V_TEXTUNDERLINE = 1;

        /// <summary>
        /// V_TEXTOVERLINE
        /// </summary>
        public const int V_TEXTOVERLINE = 2;

        /// <summary>
        /// V_TEXTUNDEROVER
        /// </summary>
        public const int V_TEXTUNDEROVER = 3;

        /// <summary>
        /// V_TEXTBOX
        /// </summary>
        public const int V_TEXTBOX = 4;

        /// <summary>
        /// V_TEXTTHROUGH
        /// </summary>
        public const int V_TEXTTHROUGH = 5;

        /// <summary>
        /// V_TEXTDOUBLEUNDERLINE
        /// </summary>
        public const int V_TEXTDOUBLEUNDERLINE = 6;

        /// <summary>
        /// V_TEXTSLOT
        /// </summary>
        public const int V_TEXTSLOT = 7;

        /// <summary>
        /// V_TEXTCIRCLE
        /// </summary>
        public const int V_TEXTCIRCLE = 8;

        /// <summary>
        /// V_TEXTLEFT
        /// </summary>
        public const int V_TEXTLEFT = 0;

        /// <summary>
        /// V_TEXTCENTRE
        /// </summary>
        public const int V_TEXTCENTRE = 1;

        /// <summary>
        /// V_TEXTRIGHT
        /// </summary>
        public const int V_TEXTRIGHT = 2;

        /// <summary>
        /// V_TEXTBOTTOM
        /// </summary>
        public const int V_TEXTBOTTOM = 0;

        /// <summary>
        /// V_TEXTTRAILER
        /// </summary>
        public const int V_TEXTTRAILER = 1;

        /// <summary>
        /// V_TEXTCENTREV
        /// </summary>
        public const int V_TEXTCENTREV = 2;

        /// <summary>
        /// V_TEXTTOP
        /// </summary>
        public const int V_TEXTTOP = 3;

        /// <summary> VAD_CLASS_01
        /// </summary>
        public const int VAD_CLASS_01 = 5801;

        /// <summary>
        /// VAD_CLASS_02
        /// </summary>
        public const int VAD_CLASS_02 = 5802;

        /// <summary>
        /// VAD_CLASS_03
        /// </summary>
        public const int VAD_CLASS_03 = 5803;

        /// <summary>
        /// VAD_CLASS_04
        /// </summary>
        public const int VAD_CLASS_04 = 5804;

        /// <summary>
        /// VAD_CLASS_05
        /// </summary>
        public const int VAD_CLASS_05 = 5805;

        /// <summary>
        /// VAD_CLASS_06
        /// </summary>
        public const int VAD_CLASS_06 = 5806;

        /// <summary>
        /// VAD_CLASS_07
        /// </summary>
        public const int VAD_CLASS_07 = 5807;

        /// <summary>
        /// VAD_CLASS_VERTEX
        /// </summary>
        public const int VAD_CLASS_VERTEX = 5001;

        /// <summary>
        /// VAD_CLASS_EDGE
        /// </summary>
        public const int VAD_CLASS_EDGE = 5002;

        /// <summary>
        /// VAD_CLASS_FACE
        /// </summary>
        public const int VAD_CLASS_FACE = 5004;

        /// <summary>
        /// VAD_CLASS_BODY
        /// </summary>
        public const int VAD_CLASS_BODY = 5006;

        /// <summary>
        /// VAD_FIELD_INTEGER
        /// </summary>
        public const int VAD_FIELD_INTEGER = 5901;

        /// <summary>
        /// VAD_FIELD_DOUBLE
        /// </summary>
        public const int VAD_FIELD_DOUBLE = 5902;

        /// <summary>
        /// VAD_FIELD_STRING
        /// </summary>
        public const int VAD_FIELD_STRING = 5903;

        /// <summary>
        /// VAD_FIELD_VECTOR
        /// </summary>
        public const int VAD_FIELD_VECTOR = 5904;

        /// <summary>
        /// VAD_FIELD_COORDINATE
        /// </summary>
        public const int VAD_FIELD_COORDINATE = 5905;

        /// <summary>
        /// VAD_FIELD_DIRECTION
        /// </summary>
        public const int VAD_FIELD_DIRECTION = 5906;

        /// <summary>
        /// VAD_FIELD_AXIS
        /// </summary>
        public const int VAD_FIELD_AXIS = 5907;

        /// <summary>
        /// VSF_CREATEFROMEDGES
        /// </summary>
        public const int VSF_CREATEFROMEDGES = 1;

        /// <summary>
        /// VSF_GROWADJACENTFACES
        /// </summary>
        public const int VSF_GROWADJACENTFACES = 2;

        /// <summary>
        /// VSF_GROWSHRINKADJACENTFACES
        /// </summary>
        public const int VSF_GROWSHRINKADJACENTFACES = 3;

        /// <summary>
        /// VSF_CLASH_NONE
        /// </summary>
        public const int VSF_CLASH_NONE = 0;

        /// <summary>
        /// VSF_CLASH_A_IN_B
        /// </summary>
        public const int VSF_CLASH_A_IN_B = 1;

        /// <summary>
        /// VSF_CLASH_B_IN_A
        /// </summary>
        public const int VSF_CLASH_B_IN_A = 2;

        /// <summary>
        /// VSF_CLASH_EXISTS
        /// </summary>
        public const int VSF_CLASH_EXISTS = 3;

        /// <summary>
        /// VSF_CLASH_ABUT_NO_CLASS
        /// </summary>
        public const int VSF_CLASH_ABUT_NO_CLASS = 4;

        /// <summary>
        /// VSF_CLASH_ABUT_B_IN_A
        /// </summary>
        public const int VSF_CLASH_ABUT_B_IN_A = 5;

        /// <summary>
        /// VSF_CLASH_ABUT_B_OUT_A
        /// </summary>
        public const int VSF_CLASH_ABUT_B_OUT_A = 6;

        /// <summary>
        /// VSF_CLASH_INTERFERE
        /// </summary>
        public const int VSF_CLASH_INTERFERE = 7;

        /// <summary>
        /// VISI_EV_FILE_OPEN_START
        /// </summary>
        public const int VISI_EV_FILE_OPEN_START = 1;

        /// <summary>
        /// VISI_EV_FILE_OPEN_END
        /// </summary>
        public const int VISI_EV_FILE_OPEN_END = 2;

        /// <summary>
        /// VISI_EV_FILE_SAVE_START
        /// </summary>
        public const int VISI_EV_FILE_SAVE_START = 3;

        /// <summary>
        /// VISI_EV_FILE_SAVE_END
        /// </summary>
        public const int VISI_EV_FILE_SAVE_END = 4;

        /// <summary>
        /// VISI_EV_FILE_SAVE_PART_START
        /// </summary>
        public const int VISI_EV_FILE_SAVE_PART_START = 7;

        /// <summary>
        /// VISI_EV_FILE_SAVE_PART_END
        /// </summary>
        public const int VISI_EV_FILE_SAVE_PART_END = 8;

        /// <summary>
        /// VISI_EV_FILE_SAVE_PV_PAGE_START
        /// </summary>
        public const int VISI_EV_FILE_SAVE_PV_PAGE_START = 9;

        /// <summary>
        /// VISI_EV_FILE_SAVE_PV_PAGE_END
        /// </summary>
        public const int VISI_EV_FILE_SAVE_PV_PAGE_END = 10;

        /// <summary>
        /// VISI_EV_FILE_MERGE_START
        /// </summary>
        public const int VISI_EV_FILE_MERGE_START = 11;

        /// <summary>
        /// VISI_EV_FILE_MERGE_END
        /// </summary>
        public const int VISI_EV_FILE_MERGE_END = 12;

        /// <summary>
        /// VISI_EV_FILE_IMPORT_START
        /// </summary>
        public const int VISI_EV_FILE_IMPORT_START = 13;

        /// <summary>
        /// VISI_EV_FILE_IMPORT_END
        /// </summary>
        public const int VISI_EV_FILE_IMPORT_END = 14;

        /// <summary>
        /// VISI_EV_FILE_EXPORT_START
        /// </summary>
        public const int VISI_EV_FILE_EXPORT_START = 15;

        /// <summary>
        /// VISI_EV_FILE_EXPORT_END
        /// </summary>
        public const int VISI_EV_FILE_EXPORT_END = 16;

        /// <summary>
        /// VISI_EV_FILE_SAVE_BEGIN
        /// </summary>
        public const int VISI_EV_FILE_SAVE_BEGIN = 25;

        /// <summary>
        /// VISI_EV_INIT_DATA
        /// </summary>
        public const int VISI_EV_INIT_DATA = 10000;

        /// <summary>
        /// VISI_EV_FREE_DATA
        /// </summary>
        public const int VISI_EV_FREE_DATA = 10001;

        /// <summary>
        /// VISI_EV_SHUTDOWN
        /// </summary>
        public const int VISI_EV_SHUTDOWN = 10002;
        
    }
}
