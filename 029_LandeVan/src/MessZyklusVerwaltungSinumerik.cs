using ZENLELIN.Utility.Datenmodell_VISI;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Controls;
using WPFGlobalResources;

namespace LandeVan
{
   internal class MessZyklusVerwaltungSinumerik : IMessZyklusVerwaltung
   {
      private Modell.Projekt myProjekt;
      private DatenFactorySinumerik DF;
      private static TreeView myMainTreeView;
      static WPFGlobalResources.BetterDoubleUpDown Nud_Anfahrweg;
      static WPFGlobalResources.BetterDoubleUpDown Nud_Sicherheitsabstand;

      private AktiviereVisiWorkplane aktiviereVisiWorkplane;
      /// <summary>
      /// Auf Werte setzen
      /// </summary>
      public AktiviereVisiWorkplane MyAktiviereVisiWorkplane
      {
         set
         {
            this.aktiviereVisiWorkplane = value;
         }
      }

      public MessZyklusVerwaltungSinumerik(Modell.Projekt currentProjekt, TreeView treeView_Programm, BetterDoubleUpDown nud_Anfahrweg, BetterDoubleUpDown nud_Sicherheitsabstand)
      {
         DF = new DatenFactorySinumerik();
         myMainTreeView = treeView_Programm;
         Nud_Anfahrweg = nud_Anfahrweg;
         Nud_Sicherheitsabstand = nud_Sicherheitsabstand;
         myProjekt = currentProjekt;
      }

      /// <summary>
      /// Diese Methode fügt dem <paramref name="contextMenu"/> die Controls hinzu, die Messablaufe für die Steuerung erzeugen können.
      /// </summary>
      /// <param name="contextMenu">Das <see cref="ItemsControl"/> in das die Controls hineinkommen oder angefügt werden.</param>
      public void erzeugeContextMenuItems(ItemsControl contextMenu)
      {


         MenuItem MI1 = new MenuItem();
         Image myImage1 = new Image();
         myImage1.Source = new System.Windows.Media.Imaging.BitmapImage(new System.Uri("pack://application:,,,/LandeVan;component/IMG/Cyc977_nut.png", System.UriKind.Absolute));

         MI1.ToolTip = myImage1;
         MI1.Header = "977 NUT XY";
         MI1.Click += MI_Click;
         contextMenu.Items.Add(MI1);


         MenuItem MI2 = new MenuItem();
         Image myImage2 = new Image();
         myImage2.Source = new System.Windows.Media.Imaging.BitmapImage(new System.Uri("pack://application:,,,/LandeVan;component/IMG/Cyc977_steg.png", System.UriKind.Absolute));

         MI2.ToolTip = myImage2;
         MI2.Header = "977 STEG XY";
         MI2.Click += MI_Click;
         contextMenu.Items.Add(MI2);

         MenuItem MI3 = new MenuItem();
         Image myImage3 = new Image();
         myImage3.Source = new System.Windows.Media.Imaging.BitmapImage(new System.Uri("pack://application:,,,/LandeVan;component/IMG/Cyc977_rechteckT.png", System.UriKind.Absolute));

         MI3.ToolTip = myImage3;
         MI3.Header = "977 RECHTECK INNEN";
         MI3.Click += MI_Click;
         contextMenu.Items.Add(MI3);

         MenuItem MI4 = new MenuItem();
         Image myImage4 = new Image();
         myImage4.Source = new System.Windows.Media.Imaging.BitmapImage(new System.Uri("pack://application:,,,/LandeVan;component/IMG/Cyc977_rechteckZapfen.png", System.UriKind.Absolute));

         MI4.ToolTip = myImage4;
         MI4.Header = "977 RECHTECK AUSSEN";
         MI4.Click += MI_Click;
         contextMenu.Items.Add(MI4);

         MenuItem MI5 = new MenuItem();
         Image myImage5 = new Image();
         myImage5.Source = new System.Windows.Media.Imaging.BitmapImage(new System.Uri("pack://application:,,,/LandeVan;component/IMG/Cyc977_bohr.png", System.UriKind.Absolute));

         MI5.ToolTip = myImage5;
         MI5.Header = "977 BOHRUNG";
         MI5.Click += MI_Click;
         contextMenu.Items.Add(MI5);

         MenuItem MI6 = new MenuItem();
         Image myImage6 = new Image();
         myImage6.Source = new System.Windows.Media.Imaging.BitmapImage(new System.Uri("pack://application:,,,/LandeVan;component/IMG/Cyc977_kreisZapfen.png", System.UriKind.Absolute));

         MI6.ToolTip = myImage6;
         MI6.Header = "977 WELLE";
         MI6.Click += MI_Click;
         contextMenu.Items.Add(MI6);

         MenuItem MI7 = new MenuItem();
         Image myImage7 = new Image();
         myImage7.Source = new System.Windows.Media.Imaging.BitmapImage(new System.Uri("pack://application:,,,/LandeVan;component/IMG/Cyc979_KreisSegInnen.png", System.UriKind.Absolute));

         MI7.ToolTip = myImage7;
         MI7.Header = "979 KREISSEGMENT INNEN";
         MI7.Click += MI_Click;
         contextMenu.Items.Add(MI7);

         MenuItem MI8 = new MenuItem();
         Image myImage8 = new Image();
         myImage8.Source = new System.Windows.Media.Imaging.BitmapImage(new System.Uri("pack://application:,,,/LandeVan;component/IMG/Cyc979_KreisSegAussen.png", System.UriKind.Absolute));

         MI8.ToolTip = myImage8;
         MI8.Header = "979 KREISSEGMENT AUSSEN";
         MI8.Click += MI_Click;
         contextMenu.Items.Add(MI8);

         MenuItem MI9 = new MenuItem();
         Image myImage9 = new Image();
         myImage9.Source = new System.Windows.Media.Imaging.BitmapImage(new System.Uri("pack://application:,,,/LandeVan;component/IMG/Cyc978.png", System.UriKind.Absolute));

         MI9.ToolTip = myImage9;
         MI9.Header = "978 FLAECHENPUNKT XYZ";
         MI9.Click += MI_Click;
         contextMenu.Items.Add(MI9);

         MenuItem MI10 = new MenuItem();
         Image myImage10 = new Image();
         myImage10.Source = new System.Windows.Media.Imaging.BitmapImage(new System.Uri("pack://application:,,,/LandeVan;component/IMG/Cyc998.png", System.UriKind.Absolute));

         MI10.ToolTip = myImage10;
         MI10.Header = "998 WINKEL";
         MI10.Click += MI_Click;
         contextMenu.Items.Add(MI10);

         Separator mySeparator = new Separator();
         contextMenu.Items.Add(mySeparator);


         MenuItem MI11 = new MenuItem();
         MI11.ToolTip = new Image { Source = myImage1.Source };
         MI11.Header = "977 NUT XY - NV";
         MI11.Click += MI_Click;
         contextMenu.Items.Add(MI11);

         MenuItem MI12 = new MenuItem();
         MI12.ToolTip = new Image { Source = myImage2.Source };
         MI12.Header = "977 STEG XY - NV";
         MI12.Click += MI_Click;
         contextMenu.Items.Add(MI12);

         MenuItem MI13 = new MenuItem();
         MI13.ToolTip = new Image { Source = myImage3.Source };
         MI13.Header = "977 RECHTECK INNEN - NV";
         MI13.Click += MI_Click;
         contextMenu.Items.Add(MI13);

         MenuItem MI14 = new MenuItem();
         MI14.ToolTip = new Image { Source = myImage4.Source };
         MI14.Header = "977 RECHTECK AUSSEN - NV";
         MI14.Click += MI_Click;
         contextMenu.Items.Add(MI14);

         MenuItem MI15 = new MenuItem();
         MI15.ToolTip = new Image { Source = myImage5.Source };
         MI15.Header = "977 BOHRUNG - NV";
         MI15.Click += MI_Click;
         contextMenu.Items.Add(MI15);

         MenuItem MI16 = new MenuItem();
         MI16.ToolTip = new Image { Source = myImage5.Source };
         MI16.Header = "977 2 BOHRUNGEN - NV";
         MI16.Click += MI_Click;
         contextMenu.Items.Add(MI16);

         MenuItem MI17 = new MenuItem();
         MI17.ToolTip = new Image { Source = myImage6.Source };
         MI17.Header = "977 WELLE - NV";
         MI17.Click += MI_Click;
         contextMenu.Items.Add(MI17);

         MenuItem MI18 = new MenuItem();
         MI18.ToolTip = new Image { Source = myImage9.Source };
         MI18.Header = "978 FLAECHENPUNKT XYZ - NV";
         MI18.Click += MI_Click;
         contextMenu.Items.Add(MI18);

         MenuItem MI19 = new MenuItem();
         MI19.ToolTip = new Image { Source = myImage7.Source };
         MI19.Header = "979 KREISSEGMENT INNEN - NV";
         MI19.Click += MI_Click;
         contextMenu.Items.Add(MI19);

         MenuItem MI20 = new MenuItem();
         MI20.ToolTip = new Image { Source = myImage8.Source };
         MI20.Header = "979 KREISSEGMENT AUSSEN - NV";
         MI20.Click += MI_Click;
         contextMenu.Items.Add(MI20);

         MenuItem MI21 = new MenuItem();

         MI21.ToolTip = new Image { Source = myImage10.Source };
         MI21.Header = "998 WINKEL - NV";
         MI21.Click += MI_Click;
         contextMenu.Items.Add(MI21);

         Separator mySeparator1 = new Separator();
         contextMenu.Items.Add(mySeparator1);

         MenuItem MI22 = new MenuItem();
         MI22.Header = "Externer Programmaufruf Call";
         MI22.Click += MI_PGMCall_Click;
         contextMenu.Items.Add(MI22);


         MenuItem MI23 = new MenuItem();
         MI23.Header = "NV BEZUGSPUNKT SETZEN";
         MI23.Click += MI_NVCall_Click;
         contextMenu.Items.Add(MI23);        
      }

      /// <summary>
      /// Diese Methode erzeugt eine Operation, die den Aufruf des Zyklus <see cref="SinumerikZyklen.CycleNV(int)"/> beinhaltet.      
      /// </summary>
      /// <returns>Die erzeugte Operation.</returns>
      public Modell.Operation holeNullPunktAusTabelle()
      {

         return erzeugeNullpunktOP(0);
      }

      public void setPickerDF_Schnellselektion(bool aktiv)
      {
         if (DF != null)
            this.DF.setPicker_SchnellselektionEin(aktiv);
      }

      /// <summary>
      /// Diese Methode ermittelt, welches <seealso cref="MenuItem"/> angeklickt wurde und erzeugt daraufhin eine neue Operation,
      /// welche die Aufrufe der Zyklen enthält, die für die jeweilige Messroutine benötigt werden. Die erzeugte Operation wird in den Baum einsortiert,
      /// abhängig vom übergeordneten Menüeintrag.
      /// </summary>
      private void MI_Click(object sender, System.Windows.RoutedEventArgs e)
      {
         System.Windows.Controls.MenuItem myItem = sender as System.Windows.Controls.MenuItem;
         //Werkzeug für die Messoperation  mit dem aktuellem Taster
         Modell.MessWerkzeug myUsedTool = new Modell.MessWerkzeug(myProjekt.AktuellerTaster, Modell.PPS.Sinumerik);

         Modell.WorkPlaneKomponente ausgewählterWorkplane = Modell.OpHilfsMethoden.getWorkplaneFromMenuItem(myMainTreeView);


         aktiviereVisiWorkplane(ausgewählterWorkplane);

         IDatenTchProbe myData;
         try
         {
            myData = DF.erzeugeDaten(myItem, myUsedTool, Nud_Anfahrweg.Value.Value, Nud_Sicherheitsabstand.Value.Value);
         }
         catch (Exception myException)
         {
            ZENLELIN.Utility.TopMostMessageBox.MessageBox(
        MyVisiObjects.MyAppl.Handle,
        "Beim Erzeugen des Messzyklus ist ein Fehler aufgetreten:\n\n" + myException.Message,
        "Fehlerbericht",
        (uint)ZENLELIN.Utility.ToolManagerEx.MsgBoxButtons.Warnung);
            return;
         }

         Modell.Operation neueOperation = erzeugeMessOperation(myItem.Header.ToString(), myData, myUsedTool.WerkzeugName);

         //Workplane für diese OP merken
         neueOperation.WerkzeugDerOP = myUsedTool;
         neueOperation.WorkplaneDerOP = ausgewählterWorkplane;

         //das MenuItem, das auf der obersten Ebene liegt. Es beinhaltet für die Contextmenüpunkte "danach" "davor" eindeutige Informationen
         //Wurde der Contextmenüeintrag in der 2. Ebene ausgewählt, wird dieser im ItemsControl gesetzt.



         System.Windows.Controls.MenuItem parentMenuItem = null;

         if (myItem.Parent != null)
         {
            //Geht nur von der 2. Ebene auf die oberste Ebene
            parentMenuItem = myItem.Parent as MenuItem;
         }


         anhängenDerOperationenDanachOderDavor(neueOperation, parentMenuItem);

      }



    

      /// <summary>
      /// Erzeugt die Operation für das extere Programm
      /// </summary>
      private void MI_PGMCall_Click(object sender, System.Windows.RoutedEventArgs e)
      {
         Modell.WorkPlaneKomponente ausgewählterWorkplane = Modell.OpHilfsMethoden.getWorkplaneFromMenuItem(myMainTreeView);

         System.Windows.Controls.MenuItem myItem = sender as System.Windows.Controls.MenuItem;
         string pName = "";
         System.Windows.Forms.OpenFileDialog myDialog = new System.Windows.Forms.OpenFileDialog();
         myDialog.Filter = "Alle Dateien *.*|*.*";

         if (myDialog.ShowDialog() == System.Windows.Forms.DialogResult.OK)
         {
            pName = System.IO.Path.GetFileNameWithoutExtension(myDialog.FileName);
         }
         else
            return;


         Modell.OperationsCallExternesProgramm extOP = new Modell.OperationsCallExternesProgramm(pName, Modell.PPS.Sinumerik);

         //Workplane für diese OP merken
         extOP.WorkplaneDerOP = ausgewählterWorkplane;

         //das MenuItem, das auf der obersten Ebene liegt. Es beinhaltet für die Contextmenüpunkte "danach" "davor" eindeutige Informationen
         //Wurde der Contextmenüeintrag in der 2. Ebene ausgewählt, wird dieser im ItemsControl gesetzt.
         System.Windows.Controls.MenuItem parentMenuItem = null;
         if (myItem.Parent != null)
         {
            //Geht nur von der 2. Ebene auf die oberste Ebene
            parentMenuItem = myItem.Parent as MenuItem;
         }


         anhängenDerOperationenDanachOderDavor(extOP, parentMenuItem);
      }

      /// <summary>
      /// Hängt die <paramref name="myOp"/> im jeweiligen Baum an der Stelle, an der NV davor oder NV danach
      /// wenn MenuItem <paramref name="parentMI"/> NOT NULL
      /// </summary>
      /// <param name="myOp"></param>
      /// <param name="parentMI"></param>
      private void anhängenDerOperationenDanachOderDavor(Modell.Operation myOp, System.Windows.Controls.MenuItem parentMI)
      {
         if (parentMI != null)
         {
            if (parentMI.Header.ToString().Contains(Tools.FormsResourceStrings.Get(Tools.ResourceString.PD_anhaehngen)))
            {
               Modell.OpHilfsMethoden.operationNachSelectedItemEinfügen(myOp, myProjekt, myMainTreeView);
            }
            else
            {
               Modell.OpHilfsMethoden.operationVorSelectedItemEinfügen(myOp, myProjekt, myMainTreeView);
            }
         }
         else
         {
            if (myOp.OperationsName.Contains("NV"))
            {
               Modell.OpHilfsMethoden.operationDavorEinfügen(myOp, myProjekt, myMainTreeView);
            }
            else
            {
               Modell.OpHilfsMethoden.operationAmEndeEinfügen(myOp, myProjekt, myMainTreeView);
            }
         }
      }

      /// <summary>
      /// Erzeugt eine Messoperation (<seealso cref="Modell.Operation"/>) für den Sinumerik Makro-Sprachraum,
      /// welche wiederum eine Liste mit den Makroaufrufen der jeweiligen Schritte unsers Messablaufs beinhlatet.
      /// </summary>
      /// <param name="nameOP">Der Name der Messoperation.</param>
      /// <param name="myData">Ein <see cref="IDatenTchProbe"/>-Objekt, das die für die Messung benötigten Daten beinhaltet.</param>
      /// <param name="nameWkz">Der Name des Messwerkzeugs.</param>
      /// <returns>Eine Instanz der <seealso cref="Modell.Operation"/>-Klasse mit den Instruktionen für die eigentliche Messung.</returns>
      private Modell.Operation erzeugeMessOperation(string nameOP, IDatenTchProbe myData, string nameWkz)
      {
         //Neue Operation erzeugen
         Modell.Operation myNewMessOP = new Modell.Operation();
         string[] myZyklen = SinumerikZyklen.erzeugeZyklenDaten(myData);
         myNewMessOP.OperationsName = nameOP;
         myNewMessOP.ListeOperationsDaten.AddRange(myZyklen);


         //Die Messdaten an der Operation merken
         myNewMessOP.myDaten = myData;

         return myNewMessOP;
      }


      /// <summary>
      /// Erzeugt eine <see cref="Modell.Operation"/> für Sinumerik, Die mit einem Aufruf des Zykluses <see cref="SinumerikZyklen.CycleNV(int)"/>
      /// </summary>
      /// <param name="myNullpunktNummer">Die Nummer der Nullpunkttabelle im Sinumerik.</param>
      /// <returns>Instanz der Klasse <seealso cref="Modell.Operation"/>.</returns>
      private Modell.Operation erzeugeNullpunktOP(int myNullpunktNummer = 0)
      {
          if (myNullpunktNummer == 0)
          {
              myNullpunktNummer = LandeVan.Config.globalConfigProbeSinumerik.KNUM_Korrekturnummer;
          }
         Modell.Operation myOP = new Modell.Operation();
         string[] myZyklen = SinumerikZyklen.CycleNV(myNullpunktNummer);
         Modell.MessWerkzeug myTool = new Modell.MessWerkzeug(myProjekt.AktuellerTaster, LandeVan.Modell.PPS.Sinumerik);
         myOP.OperationsName = "NV BEZUGSPUNKT SETZEN";
         myOP.ListeOperationsDaten.AddRange(myZyklen);
         myOP.WerkzeugDerOP = myTool;

         return myOP;
      }

      /// <summary>
      /// Erzeugt einen Nullpunktaufruf und setzt diesen entsprechend der Einsortierung in den Baustein ein.
      /// </summary>
      private void MI_NVCall_Click(object sender, System.Windows.RoutedEventArgs e)
      {
         Modell.Operation myOP = new Modell.OperationsNullPunktAusTabelle();
         string[] myZyklen = SinumerikZyklen.CycleNV(LandeVan.Config.globalConfigProbeSinumerik.KNUM_Korrekturnummer);
         Modell.Werkzeugdummy myWkz = new Modell.Werkzeugdummy();

         Modell.WorkPlaneKomponente ausgewählterWorkplane = Modell.OpHilfsMethoden.getWorkplaneFromMenuItem(myMainTreeView);

         myOP.OperationsName = "NV BEZUGSPUNKT SETZEN";
         myOP.ListeOperationsDaten.AddRange(myZyklen);
         myOP.WerkzeugDerOP = myWkz;
         myOP.WorkplaneDerOP = ausgewählterWorkplane;


         if (ausgewählterWorkplane is Modell.WorkplaneAusTabelle)
         {
            //Falls der Workplane aus der Tabelle geladen wird, die Zeile mit dem TABLE BEGINN-Befehl einfügen.
            myOP.ListeOperationsDaten.Insert(1, (ausgewählterWorkplane as Modell.WorkplaneAusTabelle).TableBeginnZeile());
         }

         MenuItem parentItem = sender as MenuItem;
         System.Windows.Controls.MenuItem parentMenuItem = null;

         if (parentItem.Parent != null)
         {
            parentMenuItem = parentItem.Parent as MenuItem;
         }


         anhängenDerOperationenDanachOderDavor(myOP, parentMenuItem);
      }
   }
}
