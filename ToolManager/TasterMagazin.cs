using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.IO;
using System.Runtime.Serialization;
using GlobalConfiguration;

namespace ToolManager
{
    /// <summary>
    /// Das Tastermagazin: alle Taster des Anwenders, gespeichert in Einstellungen\TasterMagazin.xml
    /// </summary>
    [DataContract]
    [KnownType(typeof(Taster_Userdefined))]
    [KnownType(typeof(Taster_MitCAD))]
    public class TasterMagazin : INotifyPropertyChanged
    {
        private static TasterMagazin magazin;
        private int selectedTasterIndexAlroRia;

        public event PropertyChangedEventHandler PropertyChanged;

        internal static string FullFilename
        {
            get { return ConfigPfade.configsDirectoryPath + "\\TasterMagazin.xml"; }
        }

        [DataMember]
        public ObservableCollection<ITaster> TasterListe { get; private set; } = new ObservableCollection<ITaster>();

        /// <summary>
        /// Index des im AlroRia-Tab gewählten Tasters (an die ComboBox gebunden)
        /// </summary>
        [DataMember]
        public int SelectedTasterIndexAlroRia
        {
            get { return selectedTasterIndexAlroRia; }
            set
            {
                selectedTasterIndexAlroRia = value;
                PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(nameof(SelectedTasterIndexAlroRia)));
            }
        }

        public static TasterMagazin LoadAndGet
        {
            get
            {
                if (magazin == null)
                {
                    magazin = laden();
                }
                return magazin;
            }
        }

        /// <summary>
        /// Gibt bei jedem Aufruf einen neuen Standardtaster zurück
        /// </summary>
        public static ITaster getStandardTaster()
        {
            return new Taster_Userdefined();
        }

        private static TasterMagazin laden()
        {
            if (File.Exists(FullFilename))
            {
                using (FileStream stream = new FileStream(FullFilename, FileMode.Open))
                {
                    return (TasterMagazin)new DataContractSerializer(typeof(TasterMagazin)).ReadObject(stream);
                }
            }
            TasterMagazin neuesMagazin = new TasterMagazin();
            neuesMagazin.TasterListe.Add(getStandardTaster());
            neuesMagazin.speichern();
            return neuesMagazin;
        }

        /// <summary>
        /// Speichert das Magazin in seine Datei
        /// </summary>
        public void speichern()
        {
            Directory.CreateDirectory(ConfigPfade.configsDirectoryPath);
            using (FileStream stream = new FileStream(FullFilename, FileMode.Create))
            {
                new DataContractSerializer(typeof(TasterMagazin)).WriteObject(stream, this);
            }
        }
    }
}
