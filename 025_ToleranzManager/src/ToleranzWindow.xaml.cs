/*
 * A WPF dialog for editing the shared tolerance list. It works on clones of the shared list's
 * entries, not on the entries themselves. Each clone is remembered in a dictionary keyed by its
 * original's hash code, and the ListBox is bound to the clones. On OK it first validates the
 * clones, then copies changed max, min and prefix values back to the originals. After that it adds
 * clones that have no original, removes originals whose clone was deleted, and saves the list to
 * XML. Cancel closes without writing anything back.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using System.Windows;
using System.Windows.Controls;

namespace ToleranzManager
{
    /// <summary>
    /// Interaktionslogik für ToleranzWindow.xaml
    /// </summary>
    public partial class ToleranzWindow : Window
    {
        /// <summary>
        /// Maps each original's GetHashCode() to its clone. Dictionary.Add in getToleranzenCopys
        /// throws if two originals return the same hash code, so those codes must be distinct.
        /// </summary>
        private Dictionary<int, Toleranzfeld> originalKeyModifiedTol_Dict = new Dictionary<int, Toleranzfeld>();
        private ObservableCollection<Toleranzfeld> toleranzenModifiedListe;

        public ToleranzWindow()
        {
            InitializeComponent();
            // The clones are built before the ListBox is bound, so all editing in the list happens
            // on the clones.
            toleranzenModifiedListe = getToleranzenCopys();
            LB_Toleranzen.ItemsSource = toleranzenModifiedListe;
        }

        private ObservableCollection<Toleranzfeld> getToleranzenCopys()
        {
            ObservableCollection<Toleranzfeld> copys = new ObservableCollection<Toleranzfeld>();

            foreach (Toleranzfeld ori in ToleranzenListe.LoadAndGet.Toleranzen)
            {
                Toleranzfeld copy = ori.CloneThis();
                copys.Add(copy);

                // This key is the only link from a clone back to its original. btn_OK_Click uses
                // it in both directions.
                originalKeyModifiedTol_Dict.Add(ori.GetHashCode(), copy);
            }

            return copys;
        }

        /// <summary>
        /// The order matters: validation, then write-back, then additions, then removals, then
        /// saving.
        /// </summary>
        private void btn_OK_Click(object sender, RoutedEventArgs e)
        {
            (sender as Button).Focus();

            // Prüfung, ob 'min < max'
            foreach (Toleranzfeld tol in toleranzenModifiedListe)
            {
                // The check stops at the first invalid clone. Nothing has been written back at
                // this point, so the originals stay unchanged.
                if (tol.MaxMin_Ungültig)
                {
                    MessageBox.Show("Bitte gültige Max-Min-Werte für " + tol.ToString() + " eingeben.\n Der Minwert muss immer kleiner als der Maxwert sein!", "Hinweis");
                    return;
                }
            }


            //1. check for properties (min, max, prefix) has been modified
            foreach (Toleranzfeld tolOrigin in ToleranzenListe.LoadAndGet.Toleranzen)
            {
                int hashCode2Find = tolOrigin.GetHashCode();
                // An original whose hash code is not a key makes the indexer throw, and the empty
                // catch skips that original.
                try
                {
                    Toleranzfeld tolCopy = originalKeyModifiedTol_Dict[hashCode2Find];

                    if (tolCopy.ToleranzMax != tolOrigin.ToleranzMax)
                    {
                        tolOrigin.ToleranzMax = tolCopy.ToleranzMax;
                    }
                    if (tolCopy.ToleranzMin != tolOrigin.ToleranzMin)
                    {
                        tolOrigin.ToleranzMin = tolCopy.ToleranzMin;
                    }
                    if (!tolCopy.ToleranzPrefix.Equals(tolOrigin.ToleranzPrefix))
                    {
                        tolOrigin.ToleranzPrefix = tolCopy.ToleranzPrefix;
                    }
                }
                catch (Exception) { }
            }

            //3. check wether new Toleranzen has been added in copy-ToleranzenListe, but not yet in origin-ToleranzenListe
            foreach (Toleranzfeld tolCopie in toleranzenModifiedListe)
            {
                // Clones created by btn_AddNew_Click are not in the dictionary, which is how new
                // entries are recognised.
                if (!originalKeyModifiedTol_Dict.ContainsValue(tolCopie))
                {
                    ToleranzenListe.LoadAndGet.AddToleranz(tolCopie);
                }
            }

            //4. check wheter Originalelement in original-ToleranzenListe has been removed in modified-ToleranzenListe
            foreach (Toleranzfeld tolModDeleted in originalKeyModifiedTol_Dict.Values)
            {
                // Looks up the dictionary in reverse, from clone to the original's hash code. The
                // clone was stored as a value, so this entry is always found.
                int origHash = originalKeyModifiedTol_Dict.First(entry => entry.Value == tolModDeleted).Key;

                // A clone missing from the bound list was removed by btn_Delete_Click.
                if (!toleranzenModifiedListe.Contains(tolModDeleted))
                {
                    Toleranzfeld originTol2Delete = (from tol in ToleranzenListe.LoadAndGet.Toleranzen
                                                     where tol.GetHashCode() == origHash
                                                     select tol).FirstOrDefault();
                    if (originTol2Delete != null)
                    {
                        ToleranzenListe.LoadAndGet.RemoveToleranz(originTol2Delete);
                    }
                }
            }

            // If saving fails, an error box is shown. The dialog still closes with DialogResult
            // true, and the in-memory changes stay.
            try
            {
                ToleranzenListe.LoadAndGet.speichereToleranzenInXml();
            }
            catch (Exception ex)
            {
                MessageBox.Show("Fehler beim Speichern der ToleranzenListe - " + ex.Message, "Fehlerbericht", MessageBoxButton.OK, MessageBoxImage.Error);
            }

            this.DialogResult = true;
        }

        private void btn_Cancel_Click(object sender, RoutedEventArgs e)
        {
            this.DialogResult = false;
        }

        private void AutoTB_LostFocus(object sender, RoutedEventArgs e)
        {
            // Refreshes the ListBox so that its displayed items pick up values edited in the text
            // box.
            LB_Toleranzen.Items.Refresh();
        }

        private void LB_Toleranzen_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
        }

        private void btn_AddNew_Click(object sender, RoutedEventArgs e)
        {
            // A fresh default tolerance with a placeholder prefix. It is selected at once so the
            // user can edit it.
            Toleranzfeld neueTol = ToleranzenListe.getStandardTol();
            neueTol.ToleranzPrefix = "Neue_Tol";
            toleranzenModifiedListe.Add(neueTol);
            LB_Toleranzen.SelectedItem = neueTol;
        }

        private void btn_Delete_Click(object sender, RoutedEventArgs e)
        {
            // When nothing is selected, the cast yields null, and Remove finds no match and
            // changes nothing.
            toleranzenModifiedListe.Remove(LB_Toleranzen.SelectedItem as Toleranzfeld);
        }
    }
}
