/*
 * Inserts a new operation into a Projekt relative to the item selected in the main TreeView. It
 * can place the operation at the end of the selected branch, before its first milling operation,
 * or directly after or before a selected operation. Each tree item's Tag carries its model object,
 * either a WorkPlaneKomponente or an Operation, and the insertion itself is done by the Projekt
 * methods.
 */
using System.Windows.Controls;

namespace LandeVan.Modell
{
    static class OpHilfsMethoden
    {
        #region MenuItemkoppelMethoden

        /// <summary>
        /// Places the new operation after the Tag of the selected item's last child. When the item
        /// has no children, the operation is added at the start of the selected workplane, which
        /// for an empty branch is also its end.
        /// </summary>
        internal static void operationAmEndeEinfügen(Operation myOp, Projekt p, TreeView myMainTreeView)
        {
            Operation lastOP = getLastOperationInWorkplaneBranch(myMainTreeView);
            if (lastOP != null)
            {
                p.fügeOPnachEinerOPein(lastOP, myOp);
                return;
            }
            operationZuWorkplaneHinzufügen(myOp, p, myMainTreeView);
        }

        /// <summary>
        /// Places the new operation before the first child whose operation has a real tool rather
        /// than a probe or dummy; with no such child it appends at the end instead.
        /// </summary>
        internal static void operationDavorEinfügen(Operation myOp, Projekt p, TreeView myMainTreeView)
        {
            Operation firstMillOP = getFirstMillOperationInWorkplaneBranch(myMainTreeView);
            if (firstMillOP == null)
            {
                operationAmEndeEinfügen(myOp, p, myMainTreeView);
                return;
            }
            p.fügeOPvorEinerOPein(firstMillOP, myOp);
        }

        /// <summary>
        /// Does nothing when the selected item's Tag is not an Operation, for example when a
        /// workplane is selected.
        /// </summary>
        internal static void operationNachSelectedItemEinfügen(Operation myOp, Projekt p, TreeView myMainTreeView)
        {
            Operation currentOP = (myMainTreeView.SelectedItem as TreeViewItem).Tag as Operation;
            if (currentOP != null)
                p.fügeOPnachEinerOPein(currentOP, myOp);
        }

        internal static void operationVorSelectedItemEinfügen(Operation myOp, Projekt p, TreeView myMainTreeView)
        {
            Operation currentOP = (myMainTreeView.SelectedItem as TreeViewItem).Tag as Operation;
            if (currentOP != null)
                p.fügeOPvorEinerOPein(currentOP, myOp);
        }

        /// <summary>
        /// Uses the Tag itself when it is a workplane, or the workplane assigned to a selected
        /// operation; returns null for any other Tag.
        /// </summary>
        internal static WorkPlaneKomponente getWorkplaneFromMenuItem(TreeView myMainTreeView)
        {
            WorkPlaneKomponente currentWorkplane = null;
            TreeViewItem currentWorkplaneTVI = myMainTreeView.SelectedItem as TreeViewItem;

            if (currentWorkplaneTVI.Tag is WorkPlaneKomponente)
                currentWorkplane = currentWorkplaneTVI.Tag as WorkPlaneKomponente;
            else if (currentWorkplaneTVI.Tag is Operation)
                currentWorkplane = (currentWorkplaneTVI.Tag as Operation).WorkplaneDerOP;
            return currentWorkplane;
        }

        private static void operationZuWorkplaneHinzufügen(Operation myOP, Projekt p, TreeView myMainTreeView)
        {
            WorkPlaneKomponente currentWorkplane = getWorkplaneFromMenuItem(myMainTreeView);
            p.fügeOPzuEinerWorkplaneAmAnfangHinzu(currentWorkplane, myOP);
        }

        /// <summary>
        /// Returns null when the branch is empty or the last child's Tag is not an Operation.
        /// </summary>
        private static Operation getLastOperationInWorkplaneBranch(TreeView myMainTreeView)
        {
            TreeViewItem currentWorkplaneTVI = myMainTreeView.SelectedItem as TreeViewItem;
            int lastIndex = currentWorkplaneTVI.Items.Count - 1;
            if (lastIndex < 0) return null;
            return (currentWorkplaneTVI.Items.GetItemAt(lastIndex) as TreeViewItem).Tag as Operation;
        }

        /// <summary>
        /// Walks the children in tree order and reads each child's Tag as an Operation, so children
        /// are expected to carry operations.
        /// </summary>
        private static Operation getFirstMillOperationInWorkplaneBranch(TreeView myMainTreeView)
        {
            TreeViewItem currentWorkplaneTVI = myMainTreeView.SelectedItem as TreeViewItem;
            var itemCount = currentWorkplaneTVI.Items.Count;
            for (int iOP = 0; iOP < itemCount; ++iOP)
            {
                Operation currentOP = (currentWorkplaneTVI.Items[iOP] as TreeViewItem).Tag as Operation;
                if (currentOP.IstFräsOperation)
                {
                    return currentOP;
                }
            }
            return null;
        }
        #endregion
    }
}
