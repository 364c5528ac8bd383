using System;
using System.Windows;

namespace MainApplication
{
    /// <summary>
    /// Hauptfenster, das die Tabs der Suite in einem TabControl zeigt
    /// </summary>
    public partial class VisiDockedMainWindow : Window
    {
        public bool _isClosed;

        //gemeinsame Daten aller Tabs, jedem Tab mit initTab übergeben
        private TabDatenSynchronisierer.TabDaten globalTabDaten = new TabDatenSynchronisierer.TabDaten();

        public VisiDockedMainWindow()
        {
            InitializeComponent();
            //Messeinstellungen (vCheck) lesen: jeder Typ der Tabelle des Readers
            foreach (Type configTyp in DatenModell.ConfigReaderWriterVCheck.configXmlFileNameDict.Keys)
                DatenModell.ConfigReaderWriterVCheck.readConfig(configTyp);
            //Pfade (u.a. Ordner zur Überwachung des EDM-Link) lesen
            GlobalConfiguration.ConfigReaderWriterPfade.readConfig();
            alroRiaTab.initTab();
            edmLinkTab.initTab(globalTabDaten);
        }

        protected override void OnClosed(EventArgs e)
        {
            base.OnClosed(e);
            alroRiaTab.OnCloseOperations();
            _isClosed = true;
        }
    }
}
