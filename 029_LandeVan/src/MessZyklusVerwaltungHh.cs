/*
 * Fills a context menu with Heidenhain touch-probe cycles and turns a click on one of them into an
 * Operation placed in the project's program tree. The measuring cycles share MI_Click, which gets
 * the workplane from the tree selection, optionally activates it through the injected delegate,
 * has DatenFactoryHeidenhain build probe data from the clicked item and the two numeric inputs,
 * and then turns that data into NC lines with HeidenHainZyklen. Cycle 247 and the external program
 * call have their own handlers. The tree view and both numeric controls live in static fields, so
 * constructing a new instance replaces them for every instance.
 */
using DatenModell;
using ZENLELIN.Utility;
using ZENLELIN.Utility.Datenmodell_VISI;
using NCCFG = LandeVan.Config.globalConfigProbe;
using System;
using System.Collections.Generic;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media.Imaging;
using Tools;
using LandeVan.Modell;

namespace LandeVan
{
    class MessZyklusVerwaltungHh : IMessZyklusVerwaltung
    {
        /// <summary>
        /// Project that receives the new operations; it also supplies the current probe
        /// (AktuellerTaster) for each measuring tool.
        /// </summary>
        private Projekt myProjekt;
        /// <summary>
        /// Factory bound to the project in the constructor; it produces the probe data for every
        /// measuring cycle clicked.
        /// </summary>
        private DatenFactoryHeidenhain DF;
        /// <summary>
        /// Static, so all instances work against the tree passed to the most recent constructor
        /// call; it supplies the selected workplane and the insertion position.
        /// </summary>
        static TreeView myMainTreeView;

        /// <summary>
        /// Static like the tree view. MI_Click unwraps its Value with a second .Value inside the
        /// try block, so a failure there shows the same error box as a failed data build.
        /// </summary>
        static WPFGlobalResources.BetterDoubleUpDown Nud_Anfahrweg;
        static WPFGlobalResources.BetterDoubleUpDown Nud_Sicherheitsabstand;

        /// <summary>
        /// Set-only property. MI_Click calls the stored delegate with the chosen workplane before
        /// generating data; if none was set, the ?. call skips activation.
        /// </summary>
        public AktiviereVisiWorkplane MyAktiviereVisiWorkplane { set { aktiviereVisiWorkplane = value; } }
        private AktiviereVisiWorkplane aktiviereVisiWorkplane;

        /// <summary>
        /// Replaces the shared static tree view and numeric controls as well as setting this
        /// instance's project and factory.
        /// </summary>
        public MessZyklusVerwaltungHh(Projekt currenProjekt,
                                        TreeView treeView_Programm,
                                        WPFGlobalResources.BetterDoubleUpDown nud_Anfahrweg,
                                        WPFGlobalResources.BetterDoubleUpDown nud_Sicherheitsabstand)
        {
            DF = new DatenFactoryHeidenhain(currenProjekt);
            myMainTreeView = treeView_Programm;
            Nud_Anfahrweg = nud_Anfahrweg;
            Nud_Sicherheitsabstand = nud_Sicherheitsabstand;
            myProjekt = currenProjekt;
        }        

        /// <summary>
        /// Appends the cycle entries to the given ItemsControl in groups divided by separators;
        /// calling it twice adds every entry twice. Each header starts with the cycle number. The
        /// header text later becomes the OperationsName, and anhängenDerOperationenDanachOderDavor
        /// looks for that number to choose where the operation goes, so changing a header's number
        /// changes its placement. The clicked MenuItem itself is also handed to DF.erzeugeDaten.
        /// </summary>
        public void erzeugeContextMenuItems(ItemsControl contextMenu)
        {
            MenuItem myMenuItem;
            myMenuItem = new MenuItem();
            Image image;

            image = new Image();
            // Each cycle shows a preview picture from the assembly's IMG resources as its tooltip
            // instead of text.
            image.Source = new BitmapImage(new System.Uri("pack://application:,,,/LandeVan;component/IMG/Zyklus400.png", System.UriKind.Absolute));
            myMenuItem.ToolTip = image;
            myMenuItem.Header = "400 GRUNDDREHUNG";
            myMenuItem.Click += MI_Click;
            contextMenu.Items.Add(myMenuItem);

            myMenuItem = new MenuItem();
            image = new Image();
            image.Source = new BitmapImage(new System.Uri("pack://application:,,,/LandeVan;component/IMG/Zyklus401.png", System.UriKind.Absolute));
            myMenuItem.ToolTip = image;
            myMenuItem.Header = "401 ROT 2 BOHRUNGEN";
            myMenuItem.Click += MI_Click;
            contextMenu.Items.Add(myMenuItem);

            myMenuItem = new MenuItem();
            image = new Image();
            image.Source = new BitmapImage(new System.Uri("pack://application:,,,/LandeVan;component/IMG/Zyklus402.png", System.UriKind.Absolute));
            myMenuItem.ToolTip = image;
            myMenuItem.Header = "402 ROT 2 ZAPFEN";
            myMenuItem.Click += MI_Click;
            contextMenu.Items.Add(myMenuItem);

            myMenuItem = new MenuItem();
            image = new Image();
            image.Source = new BitmapImage(new System.Uri("pack://application:,,,/LandeVan;component/IMG/Zyklus403.png", System.UriKind.Absolute));
            myMenuItem.ToolTip = image;
            myMenuItem.Header = "403 ROT UEBER DREHACHSE";
            myMenuItem.Click += MI_Click;
            contextMenu.Items.Add(myMenuItem);

            // First group holds the rotation cycles 400 to 403; the next holds the datum-setting
            // cycles 408 to 419.
            Separator mySeperator = new Separator();

            contextMenu.Items.Add(mySeperator);

            myMenuItem = new MenuItem();
            image = new Image();
            image.Source = new BitmapImage(new System.Uri("pack://application:,,,/LandeVan;component/IMG/Zyklus408.png", System.UriKind.Absolute));
            myMenuItem.ToolTip = image;
            myMenuItem.Header = "408 BZPKT MITTE NUT";
            myMenuItem.Click += MI_Click;
            contextMenu.Items.Add(myMenuItem);

            myMenuItem = new MenuItem();
            image = new Image();
            image.Source = new BitmapImage(new System.Uri("pack://application:,,,/LandeVan;component/IMG/Zyklus409.png", System.UriKind.Absolute));
            myMenuItem.ToolTip = image;
            myMenuItem.Header = "409 BZPKT MITTE STEG";
            myMenuItem.Click += MI_Click;
            contextMenu.Items.Add(myMenuItem);

            myMenuItem = new MenuItem();
            image = new Image();
            image.Source = new BitmapImage(new System.Uri("pack://application:,,,/LandeVan;component/IMG/Zyklus410.png", System.UriKind.Absolute));
            myMenuItem.ToolTip = image;
            myMenuItem.Header = "410 BZPKT RECHTECK INNEN";
            myMenuItem.Click += MI_Click;
            contextMenu.Items.Add(myMenuItem);

            myMenuItem = new MenuItem();
            image = new Image();
            image.Source = new BitmapImage(new System.Uri("pack://application:,,,/LandeVan;component/IMG/Zyklus411.png", System.UriKind.Absolute));
            myMenuItem.ToolTip = image;
            myMenuItem.Header = "411 BZPKT RECHTECK AUSSEN";
            myMenuItem.Click += MI_Click;
            contextMenu.Items.Add(myMenuItem);

            myMenuItem = new MenuItem();
            image = new Image();
            image.Source = new BitmapImage(new System.Uri("pack://application:,,,/LandeVan;component/IMG/Zyklus412.png", System.UriKind.Absolute));
            myMenuItem.ToolTip = image;
            myMenuItem.Header = "412 BZPKT KREIS INNEN";
            myMenuItem.Click += MI_Click;
            contextMenu.Items.Add(myMenuItem);

            myMenuItem = new MenuItem();
            image = new Image();
            image.Source = new BitmapImage(new System.Uri("pack://application:,,,/LandeVan;component/IMG/Zyklus413.png", System.UriKind.Absolute));
            myMenuItem.ToolTip = image;
            myMenuItem.Header = "413 BZPKT KREIS AUSSEN";
            myMenuItem.Click += MI_Click;
            contextMenu.Items.Add(myMenuItem);

            myMenuItem = new MenuItem();
            image = new Image();
            image.Source = new BitmapImage(new System.Uri("pack://application:,,,/LandeVan;component/IMG/Zyklus414.png", System.UriKind.Absolute));
            myMenuItem.ToolTip = image;
            myMenuItem.Header = "414 BZPKT ECKE AUSSEN";
            myMenuItem.Click += MI_Click;
            contextMenu.Items.Add(myMenuItem);

            myMenuItem = new MenuItem();
            image = new Image();
            image.Source = new BitmapImage(new System.Uri("pack://application:,,,/LandeVan;component/IMG/Zyklus415.png", System.UriKind.Absolute));
            myMenuItem.ToolTip = image;
            myMenuItem.Header = "415 BZPKT ECKE INNEN";
            myMenuItem.Click += MI_Click;
            contextMenu.Items.Add(myMenuItem);

            myMenuItem = new MenuItem();
            image = new Image();
            image.Source = new BitmapImage(new System.Uri("pack://application:,,,/LandeVan;component/IMG/Zyklus417.png", System.UriKind.Absolute));
            myMenuItem.ToolTip = image;
            myMenuItem.Header = "417 BZPKT TS.-ACHSE";
            myMenuItem.Click += MI_Click;
            contextMenu.Items.Add(myMenuItem);

            myMenuItem = new MenuItem();
            image = new Image();
            image.Source = new BitmapImage(new System.Uri("pack://application:,,,/LandeVan;component/IMG/Zyklus418.png", System.UriKind.Absolute));
            myMenuItem.ToolTip = image;
            myMenuItem.Header = "418 BZPKT 4 BOHRUNGEN";
            myMenuItem.Click += MI_Click;
            contextMenu.Items.Add(myMenuItem);

            myMenuItem = new MenuItem();
            image = new Image();
            image.Source = new BitmapImage(new System.Uri("pack://application:,,,/LandeVan;component/IMG/Zyklus419.png", System.UriKind.Absolute));
            myMenuItem.ToolTip = image;
            myMenuItem.Header = "419 BZPKT EINZELNE ACHSE";
            myMenuItem.Click += MI_Click;
            contextMenu.Items.Add(myMenuItem);

            mySeperator = new Separator();
            contextMenu.Items.Add(mySeperator);

            // Measuring cycles 420 to 444 follow; top-level clicks on these are appended at the
            // end of the program rather than inserted before.
            myMenuItem = new MenuItem();
            image = new Image();
            image.Source = new BitmapImage(new System.Uri("pack://application:,,,/LandeVan;component/IMG/Zyklus420.png", System.UriKind.Absolute));
            myMenuItem.ToolTip = image;
            myMenuItem.Header = "420 MESSEN WINKEL";
            myMenuItem.Click += MI_Click;
            contextMenu.Items.Add(myMenuItem);

            myMenuItem = new MenuItem();
            image = new Image();
            image.Source = new BitmapImage(new System.Uri("pack://application:,,,/LandeVan;component/IMG/Zyklus421.png", System.UriKind.Absolute));
            myMenuItem.ToolTip = image;
            myMenuItem.Header = "421 MESSEN KREIS INNEN";
            myMenuItem.Click += MI_Click;
            contextMenu.Items.Add(myMenuItem);

            myMenuItem = new MenuItem();
            image = new Image();
            image.Source = new BitmapImage(new System.Uri("pack://application:,,,/LandeVan;component/IMG/Zyklus422.png", System.UriKind.Absolute));
            myMenuItem.ToolTip = image;
            myMenuItem.Header = "422 MESSEN KREIS AUSSEN";
            myMenuItem.Click += MI_Click;
            contextMenu.Items.Add(myMenuItem);

            myMenuItem = new MenuItem();
            image = new Image();
            image.Source = new BitmapImage(new System.Uri("pack://application:,,,/LandeVan;component/IMG/Zyklus423.png", System.UriKind.Absolute));
            myMenuItem.ToolTip = image;
            myMenuItem.Header = "423 MESSEN RECHTECK INNEN";
            myMenuItem.Click += MI_Click;
            contextMenu.Items.Add(myMenuItem);

            myMenuItem = new MenuItem();
            image = new Image();
            image.Source = new BitmapImage(new System.Uri("pack://application:,,,/LandeVan;component/IMG/Zyklus424.png", System.UriKind.Absolute));
            myMenuItem.ToolTip = image;
            myMenuItem.Header = "424 MESSEN RECHTECK AUSSEN";
            myMenuItem.Click += MI_Click;
            contextMenu.Items.Add(myMenuItem);

            myMenuItem = new MenuItem();
            image = new Image();
            image.Source = new BitmapImage(new System.Uri("pack://application:,,,/LandeVan;component/IMG/Zyklus425.png", System.UriKind.Absolute));
            myMenuItem.ToolTip = image;
            myMenuItem.Header = "425 MESSEN BREITE INNEN";
            myMenuItem.Click += MI_Click;
            contextMenu.Items.Add(myMenuItem);

            myMenuItem = new MenuItem();
            image = new Image();
            image.Source = new BitmapImage(new System.Uri("pack://application:,,,/LandeVan;component/IMG/Zyklus426.png", System.UriKind.Absolute));
            myMenuItem.ToolTip = image;
            myMenuItem.Header = "426 MESSEN STEG AUSSEN";
            myMenuItem.Click += MI_Click;
            contextMenu.Items.Add(myMenuItem);

            myMenuItem = new MenuItem();
            image = new Image();
            image.Source = new BitmapImage(new System.Uri("pack://application:,,,/LandeVan;component/IMG/Zyklus427.png", System.UriKind.Absolute));
            myMenuItem.ToolTip = image;
            myMenuItem.Header = "427 MESSEN KOORDINATE";
            myMenuItem.Click += MI_Click;
            contextMenu.Items.Add(myMenuItem);

            myMenuItem = new MenuItem();
            image = new Image();
            image.Source = new BitmapImage(new System.Uri("pack://application:,,,/LandeVan;component/IMG/Zyklus431.png", System.UriKind.Absolute));
            myMenuItem.ToolTip = image;
            myMenuItem.Header = "431 MESSEN EBENE";
            myMenuItem.Click += MI_Click;
            contextMenu.Items.Add(myMenuItem);


            // Cycle 444 has no tooltip image, but it uses the same MI_Click path as the others.
            myMenuItem = new MenuItem();
            myMenuItem.Header = "444 ANTASTEN 3D";
            myMenuItem.Click += MI_Click;
            contextMenu.Items.Add(myMenuItem);

            mySeperator = new Separator();
            contextMenu.Items.Add(mySeperator);


            myMenuItem = new MenuItem();
            image = new Image();
            image.Source = new BitmapImage(new System.Uri("pack://application:,,,/LandeVan;component/IMG/Zyklus247.png", System.UriKind.Absolute));
            myMenuItem.ToolTip = image;
            myMenuItem.Header = "247 BEZUGSPUNKT SETZEN";
            // Cycle 247 does not use DF; its own handler builds the operation from the configured
            // datum table number.
            myMenuItem.Click += MI_247_Click;
            contextMenu.Items.Add(myMenuItem);

            mySeperator = new Separator();
            contextMenu.Items.Add(mySeperator);

            myMenuItem = new MenuItem();
            myMenuItem.ToolTip = "Ruft ein Externes Programm auf";
            myMenuItem.Header = "Externes Programm aufrufen";
            // Separate handler that picks a file and appends a call operation instead of
            // generating probe data.
            myMenuItem.Click += MI_PGMCall_Click;
            contextMenu.Items.Add(myMenuItem);
        }        

        /// <summary>
        /// Forwards the quick-selection switch to the factory's picker; the null check skips the
        /// call if no factory exists.
        /// </summary>
        public void setPickerDF_Schnellselektion(bool aktiv)
        {
            if (DF != null)
            {
                DF.setPicker_SchnellselektionEin(aktiv);
            }
        }

        /// <summary>
        /// Builds a 247 operation with the configured default table number. Unlike MI_247_Click it
        /// sets no workplane and inserts nothing into the tree, so the caller must place the
        /// result.
        /// </summary>
        public Operation holeNullPunktAusTabelle()
        {
            return erzeugeNullpunktOP();
        }

        /// <summary>
        /// Click path for every measuring cycle. If data generation fails, nothing is added;
        /// otherwise the operation gets the new tool and the workplane and is placed according to
        /// where the clicked item sits.
        /// </summary>
        private void MI_Click(object sender, RoutedEventArgs e)
        {
            MenuItem myMenuItem = sender as MenuItem;
            // A fresh measuring tool from the project's current probe is created for each click;
            // its name goes into the operation data and the tool object becomes the operation's
            // tool.
            MessWerkzeug myMessWerkzeug = new MessWerkzeug(myProjekt.AktuellerTaster, PPS.Heidenhain);
            IDatenTchProbe myDataHH;

            WorkPlaneKomponente myWorkplane = OpHilfsMethoden.getWorkplaneFromMenuItem(myMainTreeView);
            // Activation happens before data generation, so the workplane is already active while
            // the factory runs.
            aktiviereVisiWorkplane?.Invoke(myWorkplane);

            // Only data creation and reading the two numeric inputs are guarded; errors after this
            // block are not caught here.
            try
            {                
                myDataHH = DF.erzeugeDaten(myMenuItem,
                                            myMessWerkzeug,
                                            myWorkplane,
                                            Nud_Anfahrweg.Value.Value,
                                            Nud_Sicherheitsabstand.Value.Value);
            }
            catch (Exception eee)
            {
                // The resource error text is joined directly with the exception message and shown
                // in a system-modal box with only an OK button, after which the handler returns
                // without creating an operation.
                TopMostMessageBox.MessageBox(MyVisiObjects.MyAppl.Handle,
                   FormsResourceStrings.Get(ResourceString.MessZyklusFehler) + eee.Message,
                    FormsResourceStrings.Get(ResourceString.Fehlerbericht),
                    (uint)(MessageBoxButtons.OK | MessageBoxButtons.SYSTEMMODAL));
                return;
            }


            // The menu header, such as "421 MESSEN KREIS INNEN", becomes the operation name that
            // decides placement for top-level items.
            Operation myOperation = erzeugeMessOperation(myMenuItem.Header.ToString(), myDataHH, myMessWerkzeug.WerkzeugName);
            myOperation.WerkzeugDerOP = myMessWerkzeug;
            myOperation.WorkplaneDerOP = myWorkplane;

            // An item nested in a submenu is placed relative to the selected tree item: after it
            // when the parent header contains the PD_anhaehngen resource text, before it
            // otherwise. A top-level item is placed by its cycle number.
            if (myMenuItem.Parent != null && myMenuItem.Parent is MenuItem)
            {
                if ((myMenuItem.Parent as MenuItem).Header.ToString().Contains(FormsResourceStrings.Get(ResourceString.PD_anhaehngen)))
                {
                    OpHilfsMethoden.operationNachSelectedItemEinfügen(myOperation, myProjekt, myMainTreeView);
                }
                else
                {
                    OpHilfsMethoden.operationVorSelectedItemEinfügen(myOperation, myProjekt, myMainTreeView);
                }
            }
            else
            {
                anhängenDerOperationenDanachOderDavor(myOperation);
            }
            
        }
        /// <summary>
        /// Creates a 247 datum-setting operation with the default table number and places it like
        /// MI_Click does. The difference is the top-level case, which always inserts before,
        /// whatever the number.
        /// </summary>
        private void MI_247_Click(object sender, RoutedEventArgs e)
        {
            WorkPlaneKomponente myWorkplane = OpHilfsMethoden.getWorkplaneFromMenuItem(myMainTreeView);
            Operation myOperation;
            myOperation = erzeugeNullpunktOP();

            myOperation.WorkplaneDerOP = myWorkplane;

            if (myWorkplane is WorkplaneAusTabelle)
            {
                // Insert at index 1 puts the table's begin line right after the first line
                // produced by CyclDef247, so that list must already hold at least one entry or
                // Insert throws.
                myOperation.ListeOperationsDaten.Insert(1, (myWorkplane as WorkplaneAusTabelle).TableBeginnZeile());
            }

            MenuItem myMenuItem = sender as MenuItem;
            if (myMenuItem.Parent != null && myMenuItem.Parent is MenuItem)
            {
                if ((myMenuItem.Parent as MenuItem).Header.ToString().Contains(FormsResourceStrings.Get(ResourceString.PD_anhaehngen)))
                {
                    OpHilfsMethoden.operationNachSelectedItemEinfügen(myOperation, myProjekt, myMainTreeView);
                }
                else
                {
                    OpHilfsMethoden.operationVorSelectedItemEinfügen(myOperation, myProjekt, myMainTreeView);
                }
            }
            else
            {
                // Top-level 247 clicks always go before, with no cycle-number lookup.
                OpHilfsMethoden.operationDavorEinfügen(myOperation, myProjekt, myMainTreeView);
            }
        }
        /// <summary>
        /// Takes the workplane from the current tree selection before the dialog opens, then lets
        /// the user pick any file. Cancelling returns without changes; otherwise a call operation
        /// for that file is appended as the project's last node.
        /// </summary>
        private void MI_PGMCall_Click(object sender, RoutedEventArgs e)
        {
            WorkPlaneKomponente myWorkplane = OpHilfsMethoden.getWorkplaneFromMenuItem(myMainTreeView);
            string myFileName = "";
            System.Windows.Forms.OpenFileDialog openPGMFileDialog = new System.Windows.Forms.OpenFileDialog();
            openPGMFileDialog.Filter = "Alle Dateien *.*|*.*";
            if (openPGMFileDialog.ShowDialog() == System.Windows.Forms.DialogResult.OK)
            {
                myFileName = openPGMFileDialog.FileName;
            }
            else
            {
                return;
            }

            OperationsCallExternesProgramm myOp = new OperationsCallExternesProgramm(myFileName, PPS.Heidenhain);
            myOp.WorkplaneDerOP = myWorkplane;

            // Uses the project's own append and ignores both the tree selection and the menu
            // parent, so external calls always land at the end.
            myProjekt.AddLetzerNode(myOp);
        }
        /// <summary>
        /// Decides placement for top-level measuring clicks by a substring test on OperationsName,
        /// checked in order, where the first match wins. Cycles 400 to 419 are inserted before the
        /// selected item, and 420 to 444 are appended at the end. For example, "413 BZPKT KREIS
        /// AUSSEN" fails the 400 to 412 tests, hits "413" and is inserted before. A name that
        /// contains none of the numbers leaves the operation out of the tree entirely.
        /// </summary>
        private void anhängenDerOperationenDanachOderDavor(Operation myOp)
        {
            if (myOp.OperationsName.Contains("400"))        // Grunddrehung
            {
                OpHilfsMethoden.operationDavorEinfügen(myOp, myProjekt, myMainTreeView);
                return;
            }
            if (myOp.OperationsName.Contains("401"))        // ROT 2 BOHRUNGEN
            {
                OpHilfsMethoden.operationDavorEinfügen(myOp, myProjekt, myMainTreeView);
                return;
            }
            if (myOp.OperationsName.Contains("402"))        // ROT 2 ZAPFEN
            {
                OpHilfsMethoden.operationDavorEinfügen(myOp, myProjekt, myMainTreeView);
                return;
            }
            if (myOp.OperationsName.Contains("403"))        // ROT UEBER DREHACHSE
            {
                OpHilfsMethoden.operationDavorEinfügen(myOp, myProjekt, myMainTreeView);
                return;
            }
            if (myOp.OperationsName.Contains("408"))        // Bezug Mitte Nut
            {
                OpHilfsMethoden.operationDavorEinfügen(myOp, myProjekt, myMainTreeView);
                return;
            }
            if (myOp.OperationsName.Contains("409"))        // mitte Steg
            {
                OpHilfsMethoden.operationDavorEinfügen(myOp, myProjekt, myMainTreeView);
                return;
            }
            if (myOp.OperationsName.Contains("410"))        // Rechteck innen
            {
                OpHilfsMethoden.operationDavorEinfügen(myOp, myProjekt, myMainTreeView);
                return;
            }
            if (myOp.OperationsName.Contains("411"))        // Rechteck Außen
            {
                OpHilfsMethoden.operationDavorEinfügen(myOp, myProjekt, myMainTreeView);
                return;
            }
            if (myOp.OperationsName.Contains("412"))        // Kreis innen
            {
                OpHilfsMethoden.operationDavorEinfügen(myOp, myProjekt, myMainTreeView);
                return;
            }
            if (myOp.OperationsName.Contains("413"))        // Kreis außen
            {
                OpHilfsMethoden.operationDavorEinfügen(myOp, myProjekt, myMainTreeView);
                return;
            }
            if (myOp.OperationsName.Contains("414"))        // Ecke Außen
            {
                OpHilfsMethoden.operationDavorEinfügen(myOp, myProjekt, myMainTreeView);
                return;
            }
            if (myOp.OperationsName.Contains("415"))        // Ecke Innen
            {
                OpHilfsMethoden.operationDavorEinfügen(myOp, myProjekt, myMainTreeView);
                return;
            }
            if (myOp.OperationsName.Contains("417"))        // TS Achse
            {
                OpHilfsMethoden.operationDavorEinfügen(myOp, myProjekt, myMainTreeView);
                return;
            }
            if (myOp.OperationsName.Contains("418"))        // 4 Bohrungen
            {
                OpHilfsMethoden.operationDavorEinfügen(myOp, myProjekt, myMainTreeView);
                return;
            }
            if (myOp.OperationsName.Contains("419"))        // Einzelne Achse
            {
                OpHilfsMethoden.operationDavorEinfügen(myOp, myProjekt, myMainTreeView);
                return;
            }
            // From here on, every branch appends at the end of the program instead of inserting
            // before the selection.
            if (myOp.OperationsName.Contains("420"))        // Messen Winkel
            {
                OpHilfsMethoden.operationAmEndeEinfügen(myOp, myProjekt, myMainTreeView);
                return;
            }
            if (myOp.OperationsName.Contains("421"))        // Messen Kreis innen
            {
                OpHilfsMethoden.operationAmEndeEinfügen(myOp, myProjekt, myMainTreeView);
                return;
            }
            if (myOp.OperationsName.Contains("422"))        // Messen Kreis außen
            {
                OpHilfsMethoden.operationAmEndeEinfügen(myOp, myProjekt, myMainTreeView);
                return;
            }
            if (myOp.OperationsName.Contains("423"))        // Messen Rechteck innen
            {
                OpHilfsMethoden.operationAmEndeEinfügen(myOp, myProjekt, myMainTreeView);
                return;
            }
            if (myOp.OperationsName.Contains("424"))        // Messen Rechteck Außen
            {
                OpHilfsMethoden.operationAmEndeEinfügen(myOp, myProjekt, myMainTreeView);
                return;
            }
            if (myOp.OperationsName.Contains("425"))        // Messen Breite innen
            {
                OpHilfsMethoden.operationAmEndeEinfügen(myOp, myProjekt, myMainTreeView);
                return;
            }
            if (myOp.OperationsName.Contains("426"))        // Messen Steg Außen
            {
                OpHilfsMethoden.operationAmEndeEinfügen(myOp, myProjekt, myMainTreeView);
                return;
            }
            if (myOp.OperationsName.Contains("427"))        // Messen Koordinate
            {
                OpHilfsMethoden.operationAmEndeEinfügen(myOp, myProjekt, myMainTreeView);
                return;
            }
            if (myOp.OperationsName.Contains("431"))        // Messen Ebene
            {
                OpHilfsMethoden.operationAmEndeEinfügen(myOp, myProjekt, myMainTreeView);
                return;
            }
            if (myOp.OperationsName.Contains("444"))        // Messen 3D
            {
                OpHilfsMethoden.operationAmEndeEinfügen(myOp, myProjekt, myMainTreeView);
                return;
            }
        }

        /// <summary>
        /// Turns the probe data into Heidenhain cycle lines and stores both the lines and the raw
        /// data on a new Operation, so the data object stays with the operation. The caller then
        /// sets the tool and workplane.
        /// </summary>
        private Operation erzeugeMessOperation(string nameOP, IDatenTchProbe myData, string nameWkz)
        {
            Operation myOP = new Operation();

            string[] cyclusArray = HeidenHainZyklen.erzeugeZyklenDaten(myData);

            myOP.OperationsName = nameOP;
            myOP.ListeOperationsDaten.AddRange(cyclusArray);
            myOP.myDaten = myData;

            return myOP;
        }

        /// <summary>
        /// An empty argument falls back to the configured table number NrInTabelle; both calls here
        /// pass none, so the configured value is always used.
        /// </summary>
        private Operation erzeugeNullpunktOP(string myNullpunktNummer = "")
        {
            if (myNullpunktNummer == string.Empty)
            {
                myNullpunktNummer = NCCFG.NrInTabelle;
            }
            OperationsNullPunktAusTabelle myOP = new OperationsNullPunktAusTabelle();

            // The returned lines become the operation's data list; MI_247_Click later inserts into
            // this list at index 1.
            string[] cyclusArray = HeidenHainZyklen.CyclDef247(myNullpunktNummer);
            Werkzeugdummy myWZD = new Werkzeugdummy();

            myOP.OperationsName = "247 BEZUGSPUNKT SETZEN";
            myOP.ListeOperationsDaten.AddRange(cyclusArray);
            // A Werkzeugdummy fills WerkzeugDerOP, so the 247 operation has a tool object even
            // though no measuring tool is created for it.
            myOP.WerkzeugDerOP = myWZD;

            return myOP;
        }
    }
}
