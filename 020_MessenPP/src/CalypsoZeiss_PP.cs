/*
 * Builds a Calypso measurement description in memory and hands it to XmlFileHandler.Export, which
 * writes it to the given file. Settings come from the static CalypsoDaten and globalConfigCalypso
 * values, and the point data comes from the MessProjekt. export first creates one coordinate
 * system that refers to the chuck alignment. It then builds a pre-navigation path, a single
 * contact point set, and a post-navigation path, all aligned to that coordinate system.
 * ErzeugeMeasuringPoints fills the point set, so it must run after the set and its sized array
 * exist.
 */
using System;
using DatenModell;
using System.Windows.Forms;
using ZENLELIN.Utility;
using ToolManager;
using GemeinsamePP_Klassen.CalypsoZeiss_Schema;

using MessenPP.CalypsoZeiss;

namespace MessenPP
{
    public class CalypsoZeiss_PP : IPP
    {
        /// <summary>
        /// PostProcessor für das Exportieren der XML-Datei für das Messprogramm der Calypso Software.
        /// </summary>
        /// <param name="filename">String</param>
        /// <param name="data">Alle Messpunkte als Datenmodell</param>
        public void export(string filename, MessProjekt data)
        {
            // Der verwendete Taster ist wahrscheinlich der, der am Anfang verwendet wurde.
            Messpunkt ersterMesspunkt = data.MesspunktListe[0];

            #region "Beispiel"

            Measurement ZEISS_Measurement = new Measurement();


            ZEISS_Measurement.Template = new ConverterTemplate();


            ZEISS_Measurement.Template.Name = ConverterTemplates.IT_ConverterTemplates.ToString();


            ZEISS_Measurement.Report = new ReportHeader();
            ZEISS_Measurement.Report.Project = "QualityMeasurement";
            ZEISS_Measurement.Report.Part = CalypsoDaten.PartName;

            ZEISS_Measurement.ImportFiles = new InputFiles();
            ZEISS_Measurement.ImportFiles.CADFile = CalypsoDaten.FullCADFileName;

            ZEISS_Measurement.ExportFiles = new OutputFiles();
            // The two values are joined directly, so the configured path must already end with a
            // directory separator.
            ZEISS_Measurement.ExportFiles.ResultFile = globalConfigCalypso.PfadFürAusgabeResultFile + globalConfigCalypso.FileNameFürAusgabeResultFile;

            ZEISS_Measurement.ChuckAlignment = new BaseSystem();
            ZEISS_Measurement.ChuckAlignment.Name = globalConfigCalypso.ChuckAlignmentName;

            CoordinateSystem rsChuck = new CoordinateSystem();
            rsChuck.Name = globalConfigCalypso.CoordinateSystemName;
            // Relation holds the chuck alignment's name, so this coordinate system is defined
            // relative to that alignment.
            rsChuck.Relation = ZEISS_Measurement.ChuckAlignment.Name;
            ZEISS_Measurement.CoordinateSystems  = new CoordinateSystem[] { rsChuck };

            ZEISS_Measurement.PreNavigationPath = new NavigationPath();
            ZEISS_Measurement.PreNavigationPath.Alignment = ZEISS_Measurement.CoordinateSystems[0].Name;

            // The pre-navigation probe is taken from the first point, so the list needs at least
            // one point or the [0] access fails.
            ZEISS_Measurement.PreNavigationPath.ProbeName = ersterMesspunkt.CurrentTaster.TasterName;


            WayPoint preNavigation_WP = new WayPoint();
            preNavigation_WP.Z = globalConfigCalypso.PrePostNavigation_SafetyHeight;

            ZEISS_Measurement.PreNavigationPath.WayPoints = new WayPoint[] { preNavigation_WP };

            ZEISS_Measurement.PointSets = new PointSet[1];

            PointSet pointSet = new PointSet();
            pointSet.Assignment = PointSetTypes.Contact;
            pointSet.Alignment = ZEISS_Measurement.CoordinateSystems[0].Name;
            // The array has one slot per point; ErzeugeMeasuringPoints fills the slots by index
            // rather than appending.
            pointSet.MeasuringPoints = new MeasuringPoint[data.MesspunktListe.Count];

            ZEISS_Measurement.PointSets[0] = pointSet;

            // This call reads PointSets[0].MeasuringPoints, so it must come after the assignment
            // above.
            ErzeugeMeasuringPoints(data, ZEISS_Measurement);

            ZEISS_Measurement.PostNavigationPath = new NavigationPath();
            ZEISS_Measurement.PostNavigationPath.Alignment = ZEISS_Measurement.CoordinateSystems[0].Name;
            // The post-navigation probe comes from the last point, which may differ from the probe
            // used at the start.
            ZEISS_Measurement.PostNavigationPath.ProbeName = data.MesspunktListe[(data.MesspunktListe.Count - 1)].CurrentTaster.TasterName;


            WayPoint nachNavigation_WP = new WayPoint();
            nachNavigation_WP.Z = globalConfigCalypso.PrePostNavigation_SafetyHeight;

            ZEISS_Measurement.PostNavigationPath.WayPoints = new WayPoint[] { nachNavigation_WP };


            GemeinsamePP_Klassen.CalypsoZeiss_Schema.XmlFileHandler.Export(filename, ZEISS_Measurement);


            #endregion // Ende "Beispiel"
        }

        #region "Private functions"


        /// <summary>
        /// Erzeuge eine Messung.
        /// </summary>
        /// <param name="data">Das Datenmodell mit den Messpunkten.</param>
        /// <param name="ZKbase_Meas">Die Messung</param>
        private static void ErzeugeMeasuringPoints(MessProjekt data, Measurement ZKbase_Meas)
        {
            // mptIndex serves both as the array slot and as the source of the point name, so
            // points keep their list order.
            for (int mptIndex = 0; mptIndex < data.MesspunktListe.Count; mptIndex++)
            {
                MeasuringPoint measurePoint = new MeasuringPoint();

                // Der Messpunkt von Mash.
                Messpunkt raSingleMessPunkt = data.MesspunktListe[mptIndex];

                // Names are one-based and padded to four digits: index 0 gives "P0001" and index
                // 11 gives "P0012".
                measurePoint.Name = "P" + (mptIndex + 1).ToString("D4");

                // Toleranzen werden für Calypso Messpunkt zugewiesen.
                measurePoint.LowerTol = raSingleMessPunkt.MyTolerance.ToleranzMin;
                measurePoint.UpperTol = raSingleMessPunkt.MyTolerance.ToleranzMax;

                measurePoint.ProbeName = raSingleMessPunkt.CurrentTaster.TasterName;

                // The approach and search distances both use Anfahrlaenge_mm.
                measurePoint.ApproachDistance = raSingleMessPunkt.Anfahrlaenge_mm;
                measurePoint.SearchDistance = raSingleMessPunkt.Anfahrlaenge_mm;


                // Undersize is set only when the calculated value is non-zero; otherwise the
                // schema object keeps its default.
                if ((data.Berechnetes_Untermaß != 0))
                {
                    measurePoint.Undersize = data.Berechnetes_Untermaß;
                }

                // Berechne die Mitte des Säulenzylinder.
                double hightofCenter = raSingleMessPunkt.SicherheitsEbene + raSingleMessPunkt.Werkstueck.Zmax;

                // The height is SicherheitsEbene plus the workpiece Zmax, for example 10 + 25 =
                // 35. The same height is reused for the post waypoint.
                measurePoint.PreWayPoints = new WayPoint[]
                {
                    // Pre Waypoint for MessPoint properties -> Depth of the fixiation zylinder.
                            new WayPoint()
                            {
                                X = 0,
                                Y = 0,
                                Z = hightofCenter
                            }
                };

                // The single touch point carries the relative surface point in X/Y/Z and its
                // normal vector in U/V/W.
                TouchPoint touchPoint = new TouchPoint();

                // Fläche vom Bauteil; werden berechnet.
                touchPoint.X = raSingleMessPunkt.X_FlächenPunktRelInMillimeter;
                touchPoint.Y = raSingleMessPunkt.Y_FlächenPunktRelInMillimeter;
                touchPoint.Z = raSingleMessPunkt.Z_FlächenPunktRelInMillimeter;

                // Normvektor des berechnete Flächenpunkt
                touchPoint.U = raSingleMessPunkt.X_NormVector_Rel;
                touchPoint.V = raSingleMessPunkt.Y_NormVector_Rel;
                touchPoint.W = raSingleMessPunkt.Z_NormVector_Rel;

                measurePoint.TouchPoints = new TouchPoint[]
                {
                    // Add all Touchpoints to MeasuringPoint
                    touchPoint
                };

                measurePoint.PostWayPoints = new WayPoint[] {

                // Postway Point for MessPoint on Fixiation cylinder CADEXPERT.
                new WayPoint()
                {
                    X = 0,
                    Y = 0,
                    Z = hightofCenter
                }
                    };

                // The point is stored in the slot prepared in export for this index.
                ZKbase_Meas.PointSets[0].MeasuringPoints[mptIndex] = measurePoint;
            }
        }
        #endregion // Ende "Private functions"
    }
}
