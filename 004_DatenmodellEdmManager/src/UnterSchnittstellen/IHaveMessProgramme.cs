/*
 * Same pattern as IHaveDokumente: add returns bool, remove takes the file, for Mess programs.
 */
using System;

namespace Datenmodell_EdmManager.UnterSchnittstellen
{
    public interface IHaveMessProgramme
    {
        Datei[] MessProgramme { get; }
        Boolean MessprogrammHinzufügen(Datei file);
        void MessprogrammEntfernen(Datei file);
    }
}
