/*
 * Describes a measurement job as an object tree that XmlSerializer maps to and from XML.
 * Measurement is the root. It gathers report and file details, global measuring settings,
 * clearance values, coordinate systems, constructions, a pre and a post navigation path, and the
 * point sets. Each PointSet holds MeasuringPoints with their touch points and the way points
 * around them. Fields marked XmlAttribute become attributes of their parent element, and
 * XmlElement fields become child elements. Field initializers, some of them read from Constants,
 * supply defaults that also apply on import when the XML leaves a value out.
 */
using System;
using System.Xml;
using System.Xml.Serialization;

namespace GemeinsamePP_Klassen.CalypsoZeiss_Schema
{
    /// <summary>
    /// Alignment given by names only: Relation is written as an attribute, while Name and the
    /// primary, secondary and three tertiary entries are child elements, all empty strings until
    /// set.
    /// </summary>
    [Serializable]
    public class Alignment
    {
        [XmlElement]
        public string Name = String.Empty;

        [XmlAttribute]
        public string Relation = String.Empty;

        [XmlElement]
        public string Primary = String.Empty;

        [XmlElement]
        public string Secondary = String.Empty;

        [XmlElement]
        public string TertiaryX = String.Empty;

        [XmlElement]
        public string TertiaryY = String.Empty;

        [XmlElement]
        public string TertiaryZ = String.Empty;
    }

    [Serializable]
    public class BaseSystem
    {
        [XmlElement]
        public string Name = String.Empty;
    }

    [Serializable]
    public class ConverterTemplate
    {
        [XmlElement]
        public string Name = String.Empty;
    }

    /// <summary>
    /// Being static readonly rather than const, these values are read at run time when
    /// MeasuringPoint and MeasuringSettings are constructed.
    /// </summary>
    public static class Constants
    {
        public static readonly double Epsilon = 1e-9;
        /// <summary>
        /// Becomes the ApproachDistance default of MeasuringPoint and MeasuringSettings, so a
        /// document that omits that attribute deserializes to 5.0.
        /// </summary>
        public static readonly double ApproachDistance = 5.0;
        /// <summary>
        /// Likewise the SearchDistance default, giving 10.0 when the attribute is absent.
        /// </summary>
        public static readonly double SearchDistance = 10.0;
        public static readonly double RetractDistance = 5.0;
        /// <summary>
        /// This is not the default of SafetyDistances.ClearanceDistance, which starts at 0 unless
        /// the XML supplies a value.
        /// </summary>
        public static readonly double ClearanceDistance = 10.0;
    }

    public class Construction
    {
        [XmlElement]
        public string Name = String.Empty;

        [XmlElement]
        public string Feature1 = String.Empty;

        [XmlElement]
        public string Feature2 = String.Empty;
    }

    /// <summary>
    /// One element per coordinate system, with X, Y, Z, A, B and C as double attributes that are
    /// always written, as 0 when unset.
    /// </summary>
    [Serializable]
    public class CoordinateSystem
    {
        [XmlAttribute]
        public double X;

        [XmlAttribute]
        public double Y;

        [XmlAttribute]
        public double Z;

        [XmlAttribute]
        public double A;

        [XmlAttribute]
        public double B;

        [XmlAttribute]
        public double C;

        [XmlAttribute]
        public string Name = String.Empty;

        [XmlAttribute]
        public string Relation = String.Empty;
    }

    [Serializable]
    public class InputFiles
    {
        [XmlElement]
        public string CADFile;
    }

    /// <summary>
    /// With no name given to XmlRoot, the root element is called Measurement. Any reference member
    /// left null is omitted on export and stays null on import.
    /// </summary>
    [Serializable, XmlRoot]
    public class Measurement
    {
        [XmlElement]
        public ConverterTemplate Template;

        [XmlElement]
        public ReportHeader Report;

        [XmlElement]
        public InputFiles ImportFiles;

        [XmlElement]
        public OutputFiles ExportFiles;

        [XmlElement]
        public MeasuringSettings GlobalMeasuringSettings;

        [XmlElement]
        public BaseSystem ChuckAlignment;

        [XmlElement]
        public SafetyDistances ClearanceDistances;

        [XmlElement]
        public SafetyCube ClearancePlanes;

        /// <summary>
        /// XmlArray plus an unnamed XmlArrayItem gives a wrapper named after the field, with one
        /// element per item named after its type, e.g. CoordinateSystems containing
        /// CoordinateSystem elements.
        /// </summary>
        [XmlArray, XmlArrayItem]
        public CoordinateSystem[] CoordinateSystems;

        [XmlArray, XmlArrayItem]
        public Construction[] Constructions;

        /// <summary>
        /// PreNavigationPath and PostNavigationPath share the NavigationPath type and are told
        /// apart only by their element names.
        /// </summary>
        [XmlElement]
        public NavigationPath PreNavigationPath;

        [XmlArray, XmlArrayItem]
        public PointSet[] PointSets;

        [XmlElement]
        public NavigationPath PostNavigationPath;

        [XmlElement]
        public Tracing Log;
    }

    /// <summary>
    /// A single point with its own tolerances, probe name and distances, which is the attribute set
    /// of MeasuringSettings, plus a name, an optional comment and three point arrays.
    /// </summary>
    [Serializable]
    public class MeasuringPoint
    {
        [XmlAttribute]
        public double Undersize;

        [XmlAttribute]
        public double ProfileTol;

        [XmlAttribute]
        public double LowerTol;

        [XmlAttribute]
        public double UpperTol;

        [XmlAttribute]
        public string Name = String.Empty;

        /// <summary>
        /// Has no initializer, so it stays null and no attribute is written unless a comment is
        /// set.
        /// </summary>
        [XmlAttribute]
        public string Comment;

        [XmlAttribute]
        public string ProbeName = String.Empty;

        [XmlAttribute]
        public double ApproachDistance = Constants.ApproachDistance;

        [XmlAttribute]
        public double SearchDistance = Constants.SearchDistance;

        /// <summary>
        /// Way points before and after the touch points are kept in separate arrays, and a null
        /// array writes no wrapper element.
        /// </summary>
        [XmlArray, XmlArrayItem]
        public WayPoint[] PreWayPoints;

        [XmlArray, XmlArrayItem]
        public TouchPoint[] TouchPoints;

        [XmlArray, XmlArrayItem]
        public WayPoint[] PostWayPoints;
    }

    /// <summary>
    /// Document-level counterpart of the MeasuringPoint attributes, stored under
    /// GlobalMeasuringSettings. Its tolerances and undersize default to 0.
    /// </summary>
    [Serializable]
    public class MeasuringSettings
    {
        [XmlAttribute]
        public double Undersize;

        [XmlAttribute]
        public double ProfileTol;

        [XmlAttribute]
        public double LowerTol;

        [XmlAttribute]
        public double UpperTol;

        [XmlAttribute]
        public string ProbeName = String.Empty;

        [XmlAttribute]
        public double ApproachDistance = Constants.ApproachDistance;

        [XmlAttribute]
        public double SearchDistance = Constants.SearchDistance;
    }

    /// <summary>
    /// A sequence of way points, plus the alignment and probe names of the path stored as
    /// attributes.
    /// </summary>
    [Serializable]
    public class NavigationPath
    {
        [XmlArray, XmlArrayItem]
        public WayPoint[] WayPoints;

        [XmlAttribute]
        public string Alignment = String.Empty;

        [XmlAttribute]
        public string ProbeName = String.Empty;
    }

    public enum NavigationPathTypes
    {
        Pre,

        Post
    }

    [Serializable]
    public class OutputFiles
    {
        [XmlElement]
        public string PDFFile;

        [XmlElement]
        public string OffsetFile;

        [XmlElement]
        public string ResultFile;
    }

#pragma warning disable CA1027
    /// <summary>
    /// Undefined is the first member, with value 0, so a PointSet whose Assignment is never set is
    /// written as Undefined.
    /// </summary>
    public enum PointSetTypes
    {
        Undefined,

        /// <summary>
        /// Preset alignment
        /// </summary>
        Preset,

        /// <summary>
        /// Quality alignment
        /// </summary>
        Quality,

        /// <summary>
        /// Preset quality alignment
        /// </summary>
        PresetQuality,

        /// <summary>
        /// Line CNC movement
        /// </summary>
        Line,

        /// <summary>
        /// Circle CNC movement
        /// </summary>
        Circle,

        /// <summary>
        /// Plane CNC movement
        /// </summary>
        Plane,

        /// <summary>
        /// Cone CNC movement
        /// </summary>
        Cone,

        /// <summary>
        /// Curve CNC movement
        /// </summary>
        Curve,

        /// <summary>
        /// Contact measuring points
        /// </summary>
        Contact
    }

    [Serializable]
    public class PointSet
    {
        [XmlAttribute]
        public string Name = String.Empty;

        /// <summary>
        /// Written as the enum member name. On import, a name that matches no member makes
        /// deserialization throw InvalidOperationException.
        /// </summary>
        [XmlAttribute]
        public PointSetTypes Assignment;

        [XmlAttribute]
        public string Alignment = String.Empty;

        [XmlArray, XmlArrayItem]
        public MeasuringPoint[] MeasuringPoints;
    }

    [Serializable]
    public class ReportHeader
    {
        [XmlElement]
        public string Project;

        [XmlElement]
        public string Part;

        [XmlElement]
        public string Drawing;

        [XmlElement]
        public string Order;
    }

    /// <summary>
    /// Six clearance plane positions, a minus and a plus side for each axis, all attributes
    /// defaulting to 0.
    /// </summary>
    [Serializable]
    public class SafetyCube
    {
        [XmlAttribute]
        public double ClearancePlaneMinusX;

        [XmlAttribute]
        public double ClearancePlanePlusX;

        [XmlAttribute]
        public double ClearancePlaneMinusY;

        [XmlAttribute]
        public double ClearancePlanePlusY;

        [XmlAttribute]
        public double ClearancePlaneMinusZ;

        [XmlAttribute]
        public double ClearancePlanePlusZ;
    }

    [Serializable]
    public class SafetyDistances
    {
        [XmlAttribute]
        public double ClearanceDistance;
    }

    [Serializable]
    public class TouchPoint
    {
        [XmlAttribute]
        public double X;

        [XmlAttribute]
        public double Y;

        [XmlAttribute]
        public double Z;

        [XmlAttribute]
        public double U;

        [XmlAttribute]
        public double V;

        [XmlAttribute]
        public double W;
    }

    /// <summary>
    /// The log file path and a level of OFF are defaults that remain after import when these
    /// elements are missing.
    /// </summary>
    [Serializable]
    public class Tracing
    {
        [XmlElement]
        public string LogFile = @"C:\Temp\PointsFromXML\PointsFromXML.log";

        [XmlElement]
        public string LogLevel = "OFF";
    }

    public enum WayPointTypes
    {
        Pre,

        Post
    }

    /// <summary>
    /// Holds only a position as three coordinate attributes, unlike TouchPoint, which has six
    /// values.
    /// </summary>
    [Serializable]
    public class WayPoint
    {
        [XmlAttribute]
        public double X;

        [XmlAttribute]
        public double Y;

        [XmlAttribute]
        public double Z;
    }
#pragma warning restore CA1027
}
