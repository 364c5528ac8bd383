/*
 * Node between a Formplatte and its PhysElektrode children: erstellePhysElektrode makes one of a
 * given ElektrodenTyp, AllePhysEles lists them and löschePhysElektrode removes one by ID. It holds
 * one Untermass value per ElektrodenTyp, the Rohling sizes, and DB_Key_Origin, which is read-only
 * after erstelleLogischeElektrode passes it in.
 */
using Datenmodell_EdmManager.UnterSchnittstellen;
using System;

namespace Datenmodell_EdmManager
{
    public interface LogElektrode : Node, IHaveDokumente, IHaveMessProgramme, IHaveFräsProgramme ,IHaveStatus
    {
        String Benennung { get; set; }
        String Kommentar { get; set; }

        double Untermass_Schruppen { get; set; }
        double Untermass_Vorschlichten { get; set; }
        double Untermass_Schlichten { get; set; }
        double Untermass_Polieren { get; set; }

        double Rohling_Laenge { get; set; }
        double Rohling_Breite { get; set; }
        double Rohling_Hoehe { get; set; }

        double Rohling_Gesamthoehe { get; set; }
        String RelativerPfad { get; set; }
        String DB_Key_Origin { get; }

        PhysElektrode erstellePhysElektrode(String name, ElektrodenTyp typ);
        PhysElektrode[] AllePhysEles { get; }
        void löschePhysElektrode(String physEleID);
    }
}
