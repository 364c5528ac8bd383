using System;
using System.Collections.Generic;
using System.Linq;

using LandeVan.Modell;
using LandeVan.DatenImpl;
using System.Windows.Controls;
using System.Windows.Media.Imaging;
using WPFGlobalResources;
using ZENLELIN.Utility.Datenmodell_VISI;
using LandeVan.Config;


namespace LandeVan
{
    // Immer eine anken Klasse zur Verwaltung von VERWANDTEN Funktionen!!
    /// <summary>
    /// Die Klasse MessZyklusVerwaltung verwaltet alle Funktionen zum Erzeugen und Einfügen all der Messzyklen
    /// aller unterstützten PPS, welche auf der Taskselection im Register [ Messzyklen ] bereitstehen.
    /// </summary>
    internal class MessZyklusVerwaltungMillPlus : IMessZyklusVerwaltung
    {
        /// <summary>
        /// Gibt den aktuellen Workplan an, der in Aktiv
        /// </summary>
        private Projekt myProjekt; 

        /// <summary>
        /// Das aktuelle DF wird in der Vorgabe im Control JobProgrammeinlesen erzeugt 
        /// Ziel ist am Anfang auch beim Öffnen eines gespeicherten Projektes
        /// </summary>
        private DatenFactoryMillPlus DF;

        /// <summary>
        /// Wird verwendet um den aktuell selektierten TreeView-Item zu bestimmen.
        /// </summary>
        static private System.Windows.Controls.TreeView myMainTreeView;

        private static WPFGlobalResources.BetterDoubleUpDown Nud_Anfahrweg;
        private static WPFGlobalResources.BetterDoubleUpDown Nud_Sicherheitsabstand;


        /// <summary>
        /// Delegate welches aufgerufen wird, wenn der aktuelle Workplane visualisiert
        /// </summary>
        private AktiviereVisiWorkplane aktiviereVisiWorkplane;

        /// <summary>
        /// Zugriff auf die Message die das Aktivieren des WorkPlanes in VISI Auslöst
        /// </summary>
        public AktiviereVisiWorkplane MyAktiviereVisiWorkplane
        {
            set { this.aktiviereVisiWorkplane = value; }
        }

        /// <summary>
        /// Default-Konstruktor der Klasse MessZyklusVerwaltungMillPlus
        /// </summary>
        /// <param name="currenProjekt"></param>
        public MessZyklusVerwaltungMillPlus(Projekt currenProjekt, System.Windows.Controls.TreeView treeView_Programm, WPFGlobalResources.BetterDoubleUpDown nud_Anfahrweg, WPFGlobalResources.BetterDoubleUpDown nud_Sicherheitsabstand)
        {
            DF = new DatenFactoryMillPlus();

            myMainTreeView = treeView_Programm;
            
            Nud_Anfahrweg = nud_Anfahrweg;
            Nud_Sicherheitsabstand = nud_Sicherheitsabstand;
            this.myProjekt = currenProjekt;

            
        }

        /// <summary>
        /// Initialisiert die ContextMenus im TreeView Programm
        /// </summary>
        /// <param name="contextMenu"></param>
        public void erzeugeContextMenuItems(ItemsControl contextMenu)
        {
            MenuItem mi;
         

            #region G-Code Messen
            // G620
            mi = new System.Windows.Controls.MenuItem();
           System.Windows.Controls.Image imgToolTip620 = new Image();
            imgToolTip620.Source = new BitmapImage(new Uri("pack://application:,,,/LandeVan;component/IMG/G620_Winkel.png", UriKind.Absolute));
            mi.ToolTip = imgToolTip620;
            mi.Header = "G620 Messen Winkel";
            mi.Click += MI_Click;
            contextMenu.Items.Add(mi);

            // G621
            mi = new System.Windows.Controls.MenuItem();
            System.Windows.Controls.Image imgToolTip621 = new Image();
            imgToolTip621.Source = new BitmapImage(new Uri("pack://application:,,,/LandeVan;component/IMG/G621_Position.png", UriKind.Absolute));
            mi.ToolTip = imgToolTip621;
            mi.Header = "G621 Messen Position";
            mi.Click += MI_Click;
            contextMenu.Items.Add(mi);

          

            // G622
            mi = new System.Windows.Controls.MenuItem();
            System.Windows.Controls.Image imgToolTip622 = new Image();
            imgToolTip622.Source = new BitmapImage(new Uri("pack://application:,,,/LandeVan;component/IMG/G622_EckeAu.png", UriKind.Absolute));
            mi.ToolTip = imgToolTip622;
            mi.Header = "G622 Messen Ecke Außen";
            mi.Click += MI_Click;
            contextMenu.Items.Add(mi);

            // G623
            mi = new System.Windows.Controls.MenuItem();
            System.Windows.Controls.Image imgToolTip623 = new Image();
            imgToolTip623.Source = new BitmapImage(new Uri("pack://application:,,,/LandeVan;component/IMG/G623_EckeIn.png", UriKind.Absolute));
            mi.ToolTip = imgToolTip623;
            mi.Header = "G623 Messen Ecke Innen";
            mi.Click += MI_Click;
            contextMenu.Items.Add(mi);

            // G626 
            mi = new System.Windows.Controls.MenuItem();
            System.Windows.Controls.Image imgToolTip626 = new Image();
            imgToolTip626.Source = new BitmapImage(new Uri("pack://application:,,,/LandeVan;component/IMG/G626_RechteckAu.png", UriKind.Absolute));
            mi.ToolTip = imgToolTip626;
            mi.Header = "G626 Messen Rechteck Außen";
            mi.Click += MI_Click;
            contextMenu.Items.Add(mi);


            // G627
            mi = new System.Windows.Controls.MenuItem();
            System.Windows.Controls.Image imgToolTip627 = new Image();
            imgToolTip627.Source = new BitmapImage(new Uri("pack://application:,,,/LandeVan;component/IMG/G627_RechteckIn.png", UriKind.Absolute));
            mi.ToolTip = imgToolTip627;
            mi.Header = "G627 Messen Rechteck Innen";
            mi.Click += MI_Click;
            contextMenu.Items.Add(mi);

            // G628
            mi = new System.Windows.Controls.MenuItem();
            System.Windows.Controls.Image imgToolTip628 = new Image();
            imgToolTip628.Source = new BitmapImage(new Uri("pack://application:,,,/LandeVan;component/IMG/G628_KreisAu.png", UriKind.Absolute));
            mi.ToolTip = imgToolTip628;
            mi.Header = "G628 Messen Kreis Aussen";
            mi.Click += MI_Click;
            contextMenu.Items.Add(mi);

            // G629
            mi = new System.Windows.Controls.MenuItem();
            System.Windows.Controls.Image imgToolTip629 = new Image();
            imgToolTip629.Source = new BitmapImage(new Uri("pack://application:,,,/LandeVan;component/IMG/G629_KreisIn.png", UriKind.Absolute));
            mi.ToolTip = imgToolTip629;
            mi.Header = "G629 Messen Kreis Innen";
            mi.Click += MI_Click;
            contextMenu.Items.Add(mi);

          
            Separator sep;
            sep = new Separator();
            contextMenu.Items.Add(sep);

            // G631 Ebene Schieflage
            mi = new System.Windows.Controls.MenuItem();
            System.Windows.Controls.Image imgToolTip631 = new Image();
            imgToolTip631.Source = new BitmapImage(new Uri("pack://application:,,,/LandeVan;component/IMG/G631_EbeneSchief.png", UriKind.Absolute));
            mi.ToolTip = imgToolTip631;
            mi.Header = "G631 Messen Ebene-Schieflage";
            mi.Click += MI_Click;
            contextMenu.Items.Add(mi);

          

            // G633 Winkel 2 Bohrungen
            mi = new System.Windows.Controls.MenuItem();
            System.Windows.Controls.Image imgToolTip633 = new Image();
            imgToolTip633.Source = new BitmapImage(new Uri("pack://application:,,,/LandeVan;component/IMG/G633_Winkel2Bohr.png", UriKind.Absolute));
            mi.ToolTip = imgToolTip633;
            mi.Header = "G633 Messen Winkel 2 Bohrungen";
            mi.Click += MI_Click;
            contextMenu.Items.Add(mi);

            // G634 Mitte 4 Bohrungen
            mi = new System.Windows.Controls.MenuItem();
            System.Windows.Controls.Image imgToolTip634 = new Image();
            imgToolTip634.Source = new BitmapImage(new Uri("pack://application:,,,/LandeVan;component/IMG/G634_Mitte4Bohr.png", UriKind.Absolute));
            mi.ToolTip = imgToolTip634;
            mi.Header = "G634 Messen Mitte 4 Bohrungen";
            mi.Click += MI_Click;
            contextMenu.Items.Add(mi);

            sep = new Separator();
            contextMenu.Items.Add(sep);

            // G620 NPV
            mi = new System.Windows.Controls.MenuItem();
            mi.ToolTip = new Image { Source = imgToolTip620.Source };
            mi.Header = "G620 NPV Messen Winkel";
            mi.Click += MI_Click;
            contextMenu.Items.Add(mi);

            // G621 NPV
            mi = new System.Windows.Controls.MenuItem();
            mi.ToolTip = new Image { Source = imgToolTip621.Source };
            mi.Header = "G621 NPV Messen Position";
            mi.Click += MI_Click;
            contextMenu.Items.Add(mi);

            // G622 NPV
            mi = new System.Windows.Controls.MenuItem();
            mi.ToolTip = new Image { Source = imgToolTip622.Source };
            mi.Header = "G622 NPV Messen Ecke Außen";
            mi.Click += MI_Click;
            contextMenu.Items.Add(mi);

            // G623 NPV
            mi = new System.Windows.Controls.MenuItem();
            mi.ToolTip = new Image { Source = imgToolTip623.Source };
            mi.Header = "G623 NPV Messen Ecke Innen";
            mi.Click += MI_Click;
            contextMenu.Items.Add(mi);

            // G626 NPV
            mi = new System.Windows.Controls.MenuItem();
            mi.ToolTip = new Image { Source = imgToolTip626.Source };
            mi.Header = "G626 NPV Messen Rechteck Außen";
            mi.Click += MI_Click;
            contextMenu.Items.Add(mi);

            // G627 NPV
            mi = new System.Windows.Controls.MenuItem();
            mi.ToolTip = new Image { Source = imgToolTip627.Source };
            mi.Header = "G627 NPV Messen Rechteck Innen";
            mi.Click += MI_Click;
            contextMenu.Items.Add(mi);

            // G628 NPV
            mi = new System.Windows.Controls.MenuItem();
            mi.ToolTip = new Image { Source = imgToolTip628.Source };
            mi.Header = "G628 NPV Messen Kreis Aussen";
            mi.Click += MI_Click;
            contextMenu.Items.Add(mi);

            // G629 NPV
            mi = new System.Windows.Controls.MenuItem();
            mi.ToolTip = new Image { Source = imgToolTip629.Source };
            mi.Header = "G629 NPV Messen Kreis Innen";
            mi.Click += MI_Click;
            contextMenu.Items.Add(mi);


            sep = new Separator();
            contextMenu.Items.Add(sep);

            // G631 Ebene Schieflage
            mi = new System.Windows.Controls.MenuItem();
            mi.ToolTip = new Image { Source = imgToolTip631.Source };
            mi.Header = "G631 G7 Messen und Korrigieren Ebene-Schieflage";
            mi.Click += MI_Click;
            contextMenu.Items.Add(mi);


          
            // G633 Winkel 2 Bohrungen
            mi = new System.Windows.Controls.MenuItem();
            mi.ToolTip = new Image { Source = imgToolTip633.Source };
            mi.Header = "G633 NPV Messen Winkel 2 Bohrungen";
            mi.Click += MI_Click;
            contextMenu.Items.Add(mi);

            // G634 Mitte 4 Bohrungen
            mi = new System.Windows.Controls.MenuItem();
            mi.ToolTip = new Image { Source = imgToolTip634.Source };
            mi.Header = "G634 NPV Messen Mitte 4 Bohrungen";
            mi.Click += MI_Click;
            contextMenu.Items.Add(mi);

            #endregion

            sep = new Separator();
            contextMenu.Items.Add(sep);


         

            mi = new System.Windows.Controls.MenuItem();
            mi.Header = "G54-59 Aufruf Nullpunkt aus Tabelle";
            mi.Click += MI_G53_54_Click;
            contextMenu.Items.Add(mi);

            mi = new System.Windows.Controls.MenuItem();
            mi.Header = "G53 Rücksetzen Nullpunkt aus Tabelle";
            mi.Click += MI_G53_54_Click;
            contextMenu.Items.Add(mi);

            mi = new System.Windows.Controls.MenuItem();
            mi.Header = "G7 Ebene Schiefstellen aus E-Param.-Speicher";
            mi.Click += MI_G7_Click;
            contextMenu.Items.Add(mi);

            mi = new System.Windows.Controls.MenuItem();
            mi.Header = "G7 Ebene Rücksetzen";
            mi.Click += MI_G7_Click;
            contextMenu.Items.Add(mi);

            

            mi = new System.Windows.Controls.MenuItem();
            mi.ToolTip = "Ruft ein Externes Programm auf";
            mi.Header = "Externes Programm aufrufen";
            mi.Click += MI_PGMCall_Click;
            contextMenu.Items.Add(mi);


            sep = new Separator();
            contextMenu.Items.Add(sep);
        }

        /// <summary>
        /// Setzt die Schnellselektion  im Picker aus der Lime-Factory des Messzyklen, 
        /// wenn mehrere Messzyklen selektiert werden, ohne den Button 'Werkstück einlesen' zu machen
        /// </summary>
        /// <param name="aktiv"></param>
        public void setPickerDF_Schnellselektion(bool aktiv)
        {
            if (DF != null)
            {
                DF.setPicker_SchnellselektionEin(aktiv);
            }
        }



        
        /* GGGGGGGGGGGGGGGGG                GGGGGGGGGGGGG
         *  GGGGGGGGGGGGGGGGG                GGGGGGGGGGGGG
         *   GGGGGGGGGGGGGGGG                GGGGGGGGGGGGGG
        */
        #region  G-Code Dummy-Operation 

        

        /// <summary>
        /// Erzeugt eine Taskselection für den Nullpunkt mit Fixen Werten für die Taskselection
        /// </summary>
        /// <returns></returns>
        public Operation holeNullPunktAusTabelle()
        {
            return erzeugeNullpunktOP();
        }
        #endregion

        #region Methoden für den Event Handler aus der Contextmenüanzeige

        /// <summary>
        /// Der Event-Handler für alle G-Code-Messzyklen im ContextMenu des treeViewProgramm.
        /// wird in der Methode this.erzeugeContextMenuItems die Controls angehängt
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        void MI_Click(object sender, System.Windows.RoutedEventArgs e)
        {
            MenuItem mi = sender as MenuItem; // Objekt casten, um an die Namen der datenmenge zu kommen
            MessWerkzeug myWkzWerkzeugMess = new MessWerkzeug(this.myProjekt.AktuellerTaster, PPS.MillPlus);
            
            

            /// Vorbereitung der Daten des Messzyklus nach Weis auf denm VISI-Ausgabe;
            WorkPlaneKomponente wp = OpHilfsMethoden.getWorkplaneFromMenuItem(myMainTreeView);
            if (aktiviereVisiWorkplane != null)
                this.aktiviereVisiWorkplane(wp);

            IDatenTchProbe myDatenTchProbe;
            Operation myOP;

            try
            {
                myDatenTchProbe = this.DF.erzeugeDaten(mi, myWkzWerkzeugMess, (double)Nud_Anfahrweg.Value, (double)Nud_Sicherheitsabstand.Value);
            }
            catch (Exception ex)
            {
                ZENLELIN.Utility.TopMostMessageBox.MessageBox(MyVisiObjects.MyAppl.Handle, "Beim Erzeugen des Messzyklus ist ein Fehler aufgetreten:\n\n" +
                    ex.Message, "Fehlerbericht", 262144u);
                return;
            }
            myOP = erzeugeMessOperation(mi.Header.ToString(), myDatenTchProbe, myWkzWerkzeugMess.WerkzeugName);
            myOP.WerkzeugDerOP = myWkzWerkzeugMess;
            myOP.WorkplaneDerOP = wp;

            if (mi.Parent != null && mi.Parent is MenuItem)
            {
                if ((mi.Parent as MenuItem).Header.ToString().Contains(Tools.FormsResourceStrings.Get(Tools.ResourceString.PD_anhaehngen)))
                    OpHilfsMethoden.operationNachSelectedItemEinfügen(myOP, this.myProjekt, myMainTreeView);
                else // ist normal davor
                    OpHilfsMethoden.operationVorSelectedItemEinfügen(myOP, this.myProjekt, myMainTreeView);
            }  else
                anhängenDerOperationenDanachOderDavor(myOP);


            // Die Prüfungen ob im Messzyklus 631 eine Kombination gewählt worden ist läuft über den Namen des Menüeintrags ab
            if (myDatenTchProbe is DatenTchMillPlusG631 && mi.Header.ToString().Contains("G7 "))
            {
                if (wp.rotationB4_isUsed)
                {
                    ZENLELIN.Utility.TopMostMessageBox.MessageBox(MyVisiObjects.MyAppl.Handle, "Die G7-Schwenkoperation darf nicht genutzt werden, wenn bereits eine Rotation 'G54 B4=' oder 'G93 B4=' gesetzt worden ist!", "Fehlerbericht", 262144u);
                    return;
                }
                // bei einer Ebenenkombination wird nachdem Zyklus immer  ebene wieder zurückgesetzt
                Operation ebDrehung = erzeugeEbenenDrehung_G631();
                ebDrehung.WorkplaneDerOP = wp;
                this.myProjekt.fügeOPnachEinerOPein(myOP, ebDrehung);
            }

        }

        /// <summary>
        /// Der Eventhandler für G53 auf eine einfache Ebene
        /// G54 wird erst verwendet wenn eine Defaultdatei entweder im Verzeichnis des Programmes liegt oder aus der Xml-Datei übergeben wird.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void MI_G53_54_Click(object sender, System.Windows.RoutedEventArgs e)
        {
            MenuItem menuItem = sender as MenuItem; // Objekt casten, um an die Namen der datenmenge zu kommen
            WorkPlaneKomponente wp = OpHilfsMethoden.getWorkplaneFromMenuItem(myMainTreeView);
            Operation myOP;

            /// Im MillPlus Postprozessor enthält eine eigene Operation zum Setzen des Nullpunktes aus der Nullpunktsliste genannt
            /// 'Nullpunkt aus Nullpunktsliste' 
            /// Handelt es sich im Einen Aufruf von G54 nur um die Nullpunktverschiebung
            if ((sender as MenuItem).Header.ToString().Contains("G54"))
            {
                myOP = erzeugeNullpunktOP();
            }
            else
            {
                myOP = erzeugeNullpunkt_RücksetzenOP();
            
             }
            
            /// In die TestOP müssen noch die originalen Workplane eingefügt werden.
            myOP.WorkplaneDerOP = wp;
            if (wp is WorkplaneAusTabelle)
            {
                myOP.ListeOperationsDaten.Insert(1, (wp as WorkplaneAusTabelle).TableBeginnZeile());
            }


            if (menuItem.Parent != null && menuItem.Parent is MenuItem)
            {
                if ((menuItem.Parent as MenuItem).Header.ToString().Contains(Tools.FormsResourceStrings.Get(Tools.ResourceString.PD_anhaehngen)))
                    OpHilfsMethoden.operationNachSelectedItemEinfügen(myOP, this.myProjekt, myMainTreeView);
                else // ist normal davor
                    OpHilfsMethoden.operationVorSelectedItemEinfügen(myOP, this.myProjekt, myMainTreeView);
            }
            else  // wird standardmäßig davor eingefügt
                OpHilfsMethoden.operationDavorEinfügen(myOP, this.myProjekt, myMainTreeView);

        }


        /// <summary>
        /// Erzeugt eine Taskselection für den Nullpunkt
        /// </summary>
        /// <returns></returns>
        private Operation erzeugeNullpunktOP()
        {
            OperationsNullPunktAusTabelle myOP = new OperationsNullPunktAusTabelle();

            string[] myDaten;
            if (LandeVan.Config.globalConfigMillPlus.VerwendeAdvancedNullpunktTable_M84)
            {
                myDaten = MillPlusZyklen.CyclDef_ZeroPointShift_Advanced(1);
            } else {
                myDaten = MillPlusZyklen.CyclDef_ZeroPointShift();
            }
            
            Werkzeugdummy wkz_dummy = new Werkzeugdummy();

            myOP.OperationsName = "NULLPUNKTVERSCHIEBUNG SETZEN";
            myOP.ListeOperationsDaten.AddRange(myDaten);
            myOP.WerkzeugDerOP = wkz_dummy;

            return myOP;
        }


        /// <summary>
        /// Erzeugt eine Taskselection für den Nullpunkt mit Fixen Werten für die Taskselection.
        /// </summary>
        /// <returns></returns>
        private Operation erzeugeNullpunkt_RücksetzenOP()
        {
            OperationsNullPunktAusTabelle myOP = new OperationsNullPunktAusTabelle();

            string[] myDaten;
            
                myDaten = MillPlusZyklen.CyclDef_CancelZeroPointShift();
          
            Werkzeugdummy wkz_dummy = new Werkzeugdummy();

            myOP.OperationsName = "NULLPUNKTVERSCHIEBUNG RÜCKSETZEN";
            myOP.ListeOperationsDaten.AddRange(myDaten);
            myOP.WerkzeugDerOP = wkz_dummy;

            return myOP;
        }

        /// <summary>
        /// Der Eventhandler für G7 auf eine Ebene
        /// Leider ist bei der Rückkehr der Ebene nicht immer gesichert das die Drehung durch das Messsystem geschieht.
        /// Daher wird ein eigener G7-Schaltblock erstellt.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void MI_G7_Click(object sender, System.Windows.RoutedEventArgs e)
        {
            MenuItem menuItem = sender as MenuItem; // Objekt casten, um an die Namen der datenmenge zu kommen
            WorkPlaneKomponente wp = OpHilfsMethoden.getWorkplaneFromMenuItem(myMainTreeView);
            Operation myOP;

            if (wp.rotationB4_isUsed)
            {
                ZENLELIN.Utility.TopMostMessageBox.MessageBox(MyVisiObjects.MyAppl.Handle, "Die G7-Schwenkoperation darf nicht genutzt werden, wenn bereits eine Rotation 'G54 B4=' oder 'G93 B4=' gesetzt worden ist!", "Fehlerbericht", 262144u);
                return;
            }
            

            if ((sender as MenuItem).Header.ToString().ToUpper().Contains("SCHIEFSTELLEN"))
            {
                myOP = erzeugeEbenenDrehung_G631();
            } else {
                myOP = ebeneDrehungRücksetzen();
            }

            myOP.WorkplaneDerOP = wp;

            if (menuItem.Parent != null && menuItem.Parent is MenuItem)
            {
                if ((menuItem.Parent as MenuItem).Header.ToString().Contains(Tools.FormsResourceStrings.Get(Tools.ResourceString.PD_anhaehngen)))
                    OpHilfsMethoden.operationNachSelectedItemEinfügen(myOP, this.myProjekt, myMainTreeView);
                else // ist normal davor
                    OpHilfsMethoden.operationVorSelectedItemEinfügen(myOP, this.myProjekt, myMainTreeView);
            }
            else  // wird standardmäßig davor eingefügt
                OpHilfsMethoden.operationDavorEinfügen(myOP, this.myProjekt, myMainTreeView);


        }


        /// <summary>
        /// Eventhandler für Externe Programme
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void MI_PGMCall_Click(object sender, System.Windows.RoutedEventArgs e)
        {
            
            WorkPlaneKomponente wp = OpHilfsMethoden.getWorkplaneFromMenuItem(myMainTreeView);
                        
            // File-Abfrage Stellen!
            string datei = "";
            System.Windows.Forms.OpenFileDialog dialog = new System.Windows.Forms.OpenFileDialog();
            dialog.Filter = "Alle Dateien *.*|*.*";

            if (dialog.ShowDialog() == System.Windows.Forms.DialogResult.OK)
            {
                datei = dialog.FileName;
            }
            else
                return;

            OperationsCallExternesProgramm myOP = new OperationsCallExternesProgramm(datei, PPS.MillPlus);
            myOP.WorkplaneDerOP = wp;
            
            MenuItem menuItem = sender as MenuItem; // Objekt casten, um an die Namen der datenmenge zu kommen
            if (menuItem.Parent != null && menuItem.Parent is MenuItem)
            {
                if ((menuItem.Parent as MenuItem).Header.ToString().Contains(Tools.FormsResourceStrings.Get(Tools.ResourceString.PD_anhaehngen)))
                    OpHilfsMethoden.operationNachSelectedItemEinfügen(myOP, this.myProjekt, myMainTreeView);
                else // ist normal davor
                    OpHilfsMethoden.operationVorSelectedItemEinfügen(myOP, this.myProjekt, myMainTreeView);
            }
            else 
            {
                this.myProjekt.AddLetzerNode(myOP);
            }
        }
        #endregion

   /* GGGGGGGGGGGGGGGGG                GGGGGGGGGGGGG
    *  GGGGGGGGGGGGGGGGG                GGGGGGGGGGGGG
    *   GGGGGGGGGGGGGGGG                GGGGGGGGGGGGGG
    */

        #region Methoden zur Erzeugung der G-Code Squenz


        /// <summary>
        /// G-Code für die Ebene Schief
        /// </summary>
        /// <returns></returns>
        private Operation erzeugeEbenenDrehung_G631()
        {
            OperationsNullPunktAusTabelle myOP = new OperationsNullPunktAusTabelle();

            string[] myPgmZeilen = MillPlusZyklen.CycleDef_TiltingWorkingPlane(new DatenTchMillPlusG7()
            {
                A6 = "E" + globalConfigMillPlusG631.O1,
                B6 = "E" + globalConfigMillPlusG631.O2,
                C6 = "E" + globalConfigMillPlusG631.O3
            });

            MessWerkzeug myMesswkz_dummy = new MessWerkzeug(this.myProjekt.AktuellerTaster, PPS.MillPlus);

            
            myOP.OperationsName = "EBENE SCHIEFSTELLEN";
            myOP.ListeOperationsDaten.AddRange(myPgmZeilen);
            myOP.WerkzeugDerOP = myMesswkz_dummy;

            return myOP;
        }


        /// <summary>
        /// G-Code für das Rückstellen der Ebene
        /// </summary>
        /// <returns></returns>
        private Operation ebeneDrehungRücksetzen()
        {
            OperationsNullPunktAusTabelle myOP = new OperationsNullPunktAusTabelle();
            
            // Ruft den Rückstellzyklus immer im protect-position-mode auf!
            string[] myPgmZeilen = MillPlusZyklen.CycleDef_Reset_TiltingWorkingPlane(0);

            MessWerkzeug myMesswkz_dummy = new MessWerkzeug(this.myProjekt.AktuellerTaster, PPS.MillPlus);

            myOP.OperationsName = "EBENE RÜCKSETZEN";
            myOP.ListeOperationsDaten.AddRange(myPgmZeilen);
            myOP.WerkzeugDerOP = myMesswkz_dummy;

            return myOP;
        }

        /// <summary>
        /// Fügt als letzte Operation ein
        /// </summary>
        /// <param name="myOp"></param>
        private void anhängenDerOperationenDanachOderDavor(Operation myOp)
        {

            if (myOp.OperationsName.Contains("NULLPUNKT SETZEN"))
            {
                OpHilfsMethoden.operationDavorEinfügen(myOp, this.myProjekt, myMainTreeView);
            } else  
            {
                OpHilfsMethoden.operationAmEndeEinfügen(myOp, this.myProjekt, myMainTreeView);
            }
        }

        /// <summary>
        /// Erzeugt ein Operation-Objekt mit Operation, Tasktyp, Tasksubtype, desssen Werten und Kommentar
        /// Als Mengengerüst wird ein DatenTchProbe-Objekt verwendet wie es vom TastaturZyklus zurückgegeben wird
        /// </summary>
        /// <param name="nameOP">Name der Operation, wird im Register [ Vorschau ] im TreeView sichtbar</param>
        /// <param name="myData"></param>
        /// <param name="nameWkz"></param>
        /// <returns></returns>
        private Operation erzeugeMessOperation(string nameOP, IDatenTchProbe myData, string nameWkz)
        {
            Operation myOP = new Operation();

            string[] myDaten;

            myDaten = MillPlusZyklen.erzeugeZyklenDaten(myData);

            myOP.OperationsName = nameOP;  // Formal nur des Treeview name angezeigt wird in der Form Op_02:  

            myOP.ListeOperationsDaten.AddRange(myDaten);
            myOP.myDaten = myData;

            return myOP;
        }
        #endregion
    }
}
