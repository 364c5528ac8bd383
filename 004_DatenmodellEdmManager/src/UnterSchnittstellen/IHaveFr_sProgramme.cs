/*
 * Same pattern as IHaveDokumente: add returns bool, remove takes the file, for Fräs programs.
 */
using System;

namespace Datenmodell_EdmManager.UnterSchnittstellen
{
    public interface IHaveFräsProgramme
    {
        Datei[] FräsProgramme { get; }
        Boolean FräsprogrammHinzufügen(Datei file);
        void FräsprogrammEntfernen(Datei file);
    }
}
