/*
 * Node with documents and a status; of its own members only RFID_Nummer is settable.
 */
using Datenmodell_EdmManager.UnterSchnittstellen;
using System;


namespace Datenmodell_EdmManager
{
    public interface EleExemplar : Node, IHaveDokumente, IHaveStatus
    {
        String Benennung { get;}
        string RFID_Nummer { get; set;}
        string Material { get; }
        double Untermass { get; }

    }
}
