/*
 * Node created under a Projekt that owns LogElektrode children: erstelleLogischeElektrode makes
 * one, AlleLogischenElektroden lists them and löscheLogElektrode removes one by ID. It also
 * carries documents, a status and the Mess, Fräs and Senk program lists.
 */
using Datenmodell_EdmManager.UnterSchnittstellen;
using System;
using System.Collections.Generic;

namespace Datenmodell_EdmManager
{
    public interface Formplatte : Node, IHaveDokumente, IHaveMessProgramme, IHaveFräsProgramme, IHaveSenkProgramme, IHaveStatus
    {
        String Benennung { get; set; }
        String Kommentar { get; set; }
        List<String> GruppenKommentare { get; set; }
        String RelativerPfad { get; set; }
        LogElektrode erstelleLogischeElektrode(String name, String DB_Key_Origin);
        LogElektrode[] AlleLogischenElektroden { get; }
        void löscheLogElektrode(String logEleID);

        
    }
}
