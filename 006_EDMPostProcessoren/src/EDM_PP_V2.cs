using System.Collections.Generic;
using System.IO;

namespace EDM_PostProcessoren
{
    /// <summary>
    /// Interface für PostProzessoren unter Nutzung der VisiDatenberechnung bzw. des VISI-Datenmodells und des VISI-COM-Servers
    /// </summary>
    /// <remarks>
    /// Nutzen:   Einmal den Hauptaufruf für den PostProzessor mit den aufgebauten VISI-Daten starten
    /// Aufruf:   exportierePP(Projekt,string Dateiname) nach Aufbau der VISI-Daten
    /// </remarks>
    public interface EDM_PP_V2
    {
        /// <summary>
        /// Methode zum Speichern des vorgerechneten Projektes als NC-Daten
        /// </summary>
        /// <param name="p">das zu exportierende Projekt</param>
        /// <param name="FileNameforExport">der Dateiname mit Inhalt des Namens des VIS-Projektes - bei Erstellung von NC-Sätzen für jede Elektrode einzeln wird der Elektrodenname bzw die AnzWiederholung der Elektrode in den Dateinamen zusätzlich eingefügt</param>
        List<FileInfo> exportierePP(VisiElektrodeData.Projekt p, string FileNameforExport);

        /// <summary>
        /// Methode zum Speichern der ausgewählten vorgerechneten Elektroden in einem Projekt als NC-Daten
        /// </summary>
        /// <param name="p">das zu exportierende Projekt</param>
        /// <param name="FileNameforExport">der Dateiname mit Inhalt des Namens des VIS-Projektes - bei Erstellung von NC-Sätzen für jede Elektrode einzeln wird der Elektrodenname bzw die AnzWiederholung der Elektrode in den Dateinamen zusätzlich eingefügt</param>
        /// <param name="SelectedElektrodeNames">die zu exportierenden Elektroden in Form der Namen der VisiElektroden (nicht den Cosmos-dateinamen)</param>
        /// <returns>eine Liste aller erzeugten Dateien</returns>
        /// <remarks>die ausgewählten Elektroden sind in der Form "ToolNummer.AnzWiederholungen" in ausgewählt-List übergeben</remarks>
        List<FileInfo> exportierePP(VisiElektrodeData.Projekt p, string FileNameforExport, string[] SelectedElektrodeNames);
    }
}
