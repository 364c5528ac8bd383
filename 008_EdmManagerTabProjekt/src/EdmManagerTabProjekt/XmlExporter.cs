/*
 * Exports EDM projects through the VISIElectrode interop API. The first method saves each project
 * reported by GetAllProjects as XML into one folder and returns a dictionary from project handle
 * to project name. The second method walks such a dictionary down through workpieces, groups and
 * sets, writing one HTML report per set into folders nested by name. Failures are shown to the
 * user in message boxes and are not thrown, so callers learn of them only through the returned
 * data.
 */
using System.Collections.Generic;
using System.Linq;
using System.Windows;

namespace EdmManagerTabProjekt
{
    static class XmlExporter
    {
        /// <summary>
        /// Returns null rather than an empty dictionary when no project is found. Projects whose
        /// save fails are left out of the result.
        /// </summary>
        public static Dictionary<int, string> exportProjektXMLsFromCurrentWKF(string folderForXml)
        {
            VISICAD.VISIElectrode visiElectrode = new VISICAD.VISIElectrode();
            Dictionary<int, string> visiProjDict = new Dictionary<int, string>();

            VISICAD.VISIList visiProjeList = new VISICAD.VISIList();
            visiElectrode.GetAllProjects(out visiProjeList);

            if (visiProjeList != null && visiProjeList.Count >= 1)
            {
                // VISIList is indexed from 1, so the loop runs from 1 to Count inclusive; with
                // three projects it reads Item(1), Item(2) and Item(3).
                for (int ind = 1; ind <= visiProjeList.Count; ind++)
                {
                    int proj = visiProjeList.Item(ind);
                    string projName; 
                    visiElectrode.GetProjectName(proj, out projName); 

                    visiElectrode.SaveProjectXML(proj, folderForXml); // XML-Export

                    // LastError is checked straight after the save. A nonzero value shows the
                    // project name and skips it, so that project never reaches the dictionary or
                    // the later HTML export.
                    if (visiElectrode.LastError != 0)
                    {
                        MessageBox.Show("Es ist ein Fehler beim Speichern des Projektes "  + projName +" aufgetreten."
                            , "Fehlerbericht", MessageBoxButton.OK,
                            MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.DefaultDesktopOnly);
                        continue;
                    }
                    // Dictionary.Add throws if the same project handle occurs twice in the list.
                    visiProjDict.Add(proj, projName);
                }
                MessageBox.Show("Projekte erfolgreich exportiert!"
                            , "Erfolgsbericht", MessageBoxButton.OK,
                            MessageBoxImage.Information, MessageBoxResult.OK, MessageBoxOptions.DefaultDesktopOnly);
                return visiProjDict;
            }
            else
            {
                MessageBox.Show("Es konnte in der aktuellen WKF kein Edm-Projekt gefunden werden."
                    , "Fehlerbericht", MessageBoxButton.OK,
                    MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.DefaultDesktopOnly);
                return null;
            }
        }

        /// <summary>
        /// Precondition: myVisiProjDict must not be null, because Count is read without a check;
        /// passing the null returned when no project exists throws NullReferenceException.
        /// </summary>
        public static void createLogEleHtmlExport(string folderForXml, Dictionary<int, string> myVisiProjDict)
        {
            VISICAD.VISIElectrode visiElectrode = new VISICAD.VISIElectrode();

            for (int i = 0; i < myVisiProjDict.Count; i++)
            {
                // Maps position i to a handle through the dictionary's key list, then looks up the
                // name by that handle.
                int proj = myVisiProjDict.Keys.ToList()[i];
                string projName = myVisiProjDict[proj];
                // Paths nest as folder\project\workpiece\group; for example, folder Out with
                // project P1, workpiece W2 and group G3 gives Out\P1\W2\G3.
                var myPath1 = folderForXml + @"\" + projName;

                VISICAD.VISIList visiWrklList = new VISICAD.VISIList();
                visiElectrode.GetWorkpiecesByProject(proj, out visiWrklList);
                // Workpiece, group and set lists are also 1-based, like the project list.
                for (int j = 1; j <= visiWrklList.Count; j++)
                {
                    var wrkl = visiWrklList.Item(j);
                    string arbName;
                    visiElectrode.GetWorkpieceName(wrkl, out arbName );
                    var myPath2 = myPath1 + @"\" + arbName;
                    VISICAD.VISIList visiGrpList = new VISICAD.VISIList(); // Grps innerhalb eines Werstückes
                    visiElectrode.GetGroupsByWorkpiece(wrkl, out visiGrpList);
                    for (int k = 1; k <= visiGrpList.Count; k++)
                    {
                        var grp = visiGrpList.Item(k);
                        string grpName;
                        visiElectrode.GetGroupName(grp, out grpName);
                        var myPath3 = myPath2 + @"\" + grpName;
                        VISICAD.VISIList visiSetList = new VISICAD.VISIList();
                        visiElectrode.GetSetsByGroup(grp, out visiSetList);
                        for (int l = 1; l <= visiSetList.Count; l++)
                        {
                            var set = visiSetList.Item(l);
                            // Every set of a group is exported into the same group folder; the
                            // final argument 1 is passed through unchanged.
                            visiElectrode.ExportSetHTML(set, myPath3, 1);
                            // The message does not name the failing set, and the loops continue
                            // with the next set.
                            if (visiElectrode.LastError != 0)
                            {
                                MessageBox.Show("Es ist ein Fehler beim Speichern des Html-Reports aufgetreten."
                                    , "Fehlerbericht", MessageBoxButton.OK,
                                    MessageBoxImage.Error, MessageBoxResult.OK, MessageBoxOptions.DefaultDesktopOnly);
                            }
                        }

                    }
                }
            }
        }

    }
}
