/*
 * Groups the copies of one electrode by machining stage: roughing, pre-finishing, finishing and
 * polishing. It also holds their position data and the EDM set and workpiece they belong to. The
 * constructor starts every list empty, and callers fill them. AlleExemplare then merges the copies
 * in stage order.
 */
using System.Collections.Generic;


namespace EDM_PostProcessoren.Mitsubishi
{
	internal class LogEle
	{
		internal List<EleExemplar> Schruppelektroden;
		internal List<EleExemplar> Vorschlichtelektroden;
		internal List<EleExemplar> SchlichtElektroden;
		internal List<EleExemplar> Polierelektroden;

		internal List<VisiElektrodeData.ElePositionsdaten> Positionsdaten;
		
		internal VisiElektrodeData.EDM_Set MySet;
		internal VisiElektrodeData.Werkstueck MyWerkstück;
		
		
		public LogEle(VisiElektrodeData.EDM_Set theSet, VisiElektrodeData.Werkstueck theWorkpiece)
		{
			SchlichtElektroden = new List<EleExemplar>();
			Schruppelektroden = new List<EleExemplar>();
			Vorschlichtelektroden = new List<EleExemplar>();
			Polierelektroden = new List<EleExemplar>();
			Positionsdaten = new List<VisiElektrodeData.ElePositionsdaten>();
			MySet = theSet;
			MyWerkstück = theWorkpiece;
		}
		
		/// <summary>
		/// Gibt alle in dem LogEle enthaltenen Elexemplare in einer Liste zurück
		/// </summary>
		internal List<EleExemplar> AlleExemplare {
			// Each read builds a new list in the order roughing, pre-finishing, finishing,
			// polishing. Adding to or removing from the result leaves the four stage lists
			// unchanged.
			get {
				List<EleExemplar> ReturnListe = new List<EleExemplar>();
				ReturnListe.AddRange(Schruppelektroden.ToArray());
				ReturnListe.AddRange(Vorschlichtelektroden.ToArray());
				ReturnListe.AddRange(SchlichtElektroden.ToArray());
				ReturnListe.AddRange(Polierelektroden.ToArray());
				return ReturnListe;							
			}			
		}
		
	}
}
