/*
 * Document list contract; ProjektImpl rejects a second file with the same full path.
 */
using System;

namespace Datenmodell_EdmManager.UnterSchnittstellen
{
    public interface IHaveDokumente
    {
        Datei[] Dokumente { get; }
        Boolean DokumentHinzufügen(Datei file);
        void DokumentEntfernen(Datei file);
    }
}
