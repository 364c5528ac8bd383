/*
 * Builds a three-level WPF tree item from a project: the project, its tools and each tool's
 * operations, in list order. Each item stores the model object both as Header, where it is shown
 * through its ToString, and as Tag, so a handler can get the object back from a selected item.
 * Font size drops by level from 12 to 11 to 10; the project row is italic and tool rows are bold.
 */
using System.Windows.Controls;
using System.Windows.Media;

namespace LandeVan
{
    static class Projekt2Nodes
    {
        public static TreeViewItem getNodesFromProject(LandeVan.Projekt myProjekt)
        {
            TreeViewItem itmCurrentProject = new TreeViewItem();
            // The header text comes from Projekt.ToString, which is the project name.
            itmCurrentProject.Header = myProjekt;
            itmCurrentProject.Tag = myProjekt;
            itmCurrentProject.FontFamily = new FontFamily("Arial");
            itmCurrentProject.FontSize = 12;
            itmCurrentProject.FontStyle = System.Windows.FontStyles.Italic;
            itmCurrentProject.FontWeight = System.Windows.FontWeights.Normal;

            foreach (LandeVan.Werkzeug wkz_im_prj in myProjekt.ListProjektWerkzeuge)
            {
                TreeViewItem itmWkz = new TreeViewItem();
                itmWkz.Header = wkz_im_prj;
                itmWkz.Tag = wkz_im_prj;
                itmWkz.FontFamily = new FontFamily("Arial");
                itmWkz.FontSize = 11;
                itmWkz.FontWeight = System.Windows.FontWeights.Bold;
                itmWkz.FontStyle = System.Windows.FontStyles.Normal;
                // Operations become children of their tool item, not of the project item.
                foreach (LandeVan.Operation opiw_im_wkz in wkz_im_prj.ListeOperationenAmWerkzeug)
                {
                    TreeViewItem itmOp = new TreeViewItem();
                    itmOp.Header = opiw_im_wkz;
                    itmOp.Tag = opiw_im_wkz;
                    itmOp.FontFamily = new FontFamily("Arial");
                    itmOp.FontSize = 10;
                    itmOp.FontWeight = System.Windows.FontWeights.Normal;
                    itmOp.FontStyle = System.Windows.FontStyles.Normal;
                    itmWkz.Items.Add(itmOp);
                }
                itmCurrentProject.Items.Add(itmWkz);
            }
            // The tree is a snapshot; later changes to the project lists appear only after this
            // method is called again. The item is returned unattached for the caller to place.
            return itmCurrentProject;
        }
    }
}
