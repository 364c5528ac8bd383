/*
 * Read-only contract for a file reference; ProjektImpl compares entries by VollerNameMitPfad to
 * reject duplicates.
 */
using System;
using System.IO;

namespace Datenmodell_EdmManager
{
    public interface Datei
    {
        String DateiName { get; }
        String DateiExtension { get; }     
        String VollerName { get;}
        String VollerNameMitPfad { get; }
        String Pfad { get; }
        FileInfo DateiInfo { get; }

    }
}
