/*
 * Declares a project node with text fields, a relative path, documents and status; its Formplatte
 * children are created by name, found by ID or name, deleted by ID and listed.
 */
using Datenmodell_EdmManager.UnterSchnittstellen;
using System;

namespace Datenmodell_EdmManager
{
    public interface Projekt : Node ,IHaveDokumente, IHaveStatus
    {
        String Benennung { get; set; }
        String Beschreibung { get; set; }
        String RelativerPfad { get; set; }
        String Kommentar { get; set; }
        Formplatte erstelleFormplatte(String benennung);
        Formplatte getFormplatteByID(String id);
        Formplatte getFormplatteByName(String benennung);
        void löscheFormplatte(String FormplattenID);
        Formplatte[] AlleFormplatten { get; }
    }
}
