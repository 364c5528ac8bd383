/*
 * Same pattern as IHaveDokumente: add returns bool, remove takes the file, for Senk programs.
 */
using System;

namespace Datenmodell_EdmManager.UnterSchnittstellen
{
    public interface IHaveSenkProgramme
    {
        Datei[] SenkProgramme { get; }
        Boolean SenkprogrammHinzufügen(Datei file);
        void SenkprogrammEntfernen(Datei file);
    }
}
