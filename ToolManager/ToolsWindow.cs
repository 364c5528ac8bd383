using System;
using System.Collections.ObjectModel;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Forms.Integration;

namespace ToolManager
{
    /// <summary>
    /// Magazinverwaltung: Liste der Taster, Eigenschaften des gewählten Tasters; OK übernimmt die Liste ins Magazin und speichert es
    /// </summary>
    public class ToolsWindow : Window
    {
        private readonly ObservableCollection<ITaster> tasterListe = new ObservableCollection<ITaster>(TasterMagazin.LoadAndGet.TasterListe);
        private readonly ListBox LB_Taster;

        public ToolsWindow()
        {
            Title = "Tastermagazin";
            Width = 600;
            Height = 400;
            LB_Taster = new ListBox { ItemsSource = tasterListe, DisplayMemberPath = "TasterName", Width = 180 };
            var eigenschaften = new System.Windows.Forms.PropertyGrid();
            LB_Taster.SelectionChanged += (s, e) => eigenschaften.SelectedObject = LB_Taster.SelectedItem;
            eigenschaften.PropertyValueChanged += (s, e) => LB_Taster.Items.Refresh();

            var btn_OK = new Button { Content = "OK", Width = 80, IsDefault = true };
            btn_OK.Click += (s, e) =>
            {
                // die Liste des Magazins bleibt dasselbe Objekt (gebunden an die Taster-Auswahl der Tabs), der gewählte Taster bleibt gewählt
                int gewählt = TasterMagazin.LoadAndGet.SelectedTasterIndexAlroRia;
                TasterMagazin.LoadAndGet.TasterListe.Clear();
                foreach (ITaster taster in tasterListe)
                    TasterMagazin.LoadAndGet.TasterListe.Add(taster);
                TasterMagazin.LoadAndGet.SelectedTasterIndexAlroRia = Math.Min(gewählt, tasterListe.Count - 1);
                TasterMagazin.LoadAndGet.speichern();
                DialogResult = true;
            };
            var btn_Neu = new Button { Content = "Neu", Width = 80 };
            btn_Neu.Click += (s, e) => AddNew_FromExterior((Taster_Userdefined)TasterMagazin.getStandardTaster());
            var btn_Loeschen = new Button { Content = "Löschen", Width = 80 };
            btn_Loeschen.Click += (s, e) => tasterListe.Remove(LB_Taster.SelectedItem as ITaster);

            var knöpfe = new StackPanel { Orientation = Orientation.Horizontal, HorizontalAlignment = HorizontalAlignment.Right };
            knöpfe.Children.Add(btn_Neu);
            knöpfe.Children.Add(btn_Loeschen);
            knöpfe.Children.Add(btn_OK);
            knöpfe.Children.Add(new Button { Content = "Abbrechen", Width = 80, IsCancel = true });
            var inhalt = new DockPanel();
            DockPanel.SetDock(knöpfe, Dock.Bottom);
            DockPanel.SetDock(LB_Taster, Dock.Left);
            inhalt.Children.Add(knöpfe);
            inhalt.Children.Add(LB_Taster);
            inhalt.Children.Add(new WindowsFormsHost { Child = eigenschaften });
            Content = inhalt;
        }

        /// <summary>
        /// Fügt einen von außen erzeugten Taster zur Liste hinzu und wählt ihn aus
        /// </summary>
        public void AddNew_FromExterior(Taster_Userdefined taster)
        {
            tasterListe.Add(taster);
            LB_Taster.SelectedItem = taster;
        }
    }
}
