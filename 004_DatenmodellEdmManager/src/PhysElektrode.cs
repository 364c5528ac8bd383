/*
 * Declares the contract for a physical electrode node carrying documents, program collections, a
 * status, type, material and Untermass, and managing its EleExemplar objects.
 */
using Datenmodell_EdmManager.UnterSchnittstellen;
using System;

namespace Datenmodell_EdmManager
{
    public interface PhysElektrode : Node, IHaveDokumente, IHaveMessProgramme, IHaveFräsProgramme, IHaveStatus
    {
        String Benennung { get; set; }
        ElektrodenTyp Typ { get; set; }
        EleExemplar erstelleElektrodenExemplar(String name);
        EleExemplar[] AlleElektrodenExemplare { get; }
        void löscheEleExemplar(String EleExempID);

        String Material { get; set; }
        double Untermass { get; set; }
     
    }
}
