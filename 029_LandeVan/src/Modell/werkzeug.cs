using System.Collections.Generic;
using System.Linq;

namespace LandeVan.Modell
{
	/// <summary>
	/// Klasse zur Verwaltung der eingelesenen oder erstellten Werkzeuge
	/// </summary>
	class Werkzeug : INCKomponent
	{

		#region Verwaltung Werkzeugdaten
		/// <summary>
		/// Name des Werkzeuges
		/// </summary>
		public string WerkzeugName;
		/// <summary>
		/// Liste mit allen NC-Codezeilen des Werkzeuges
		/// </summary>
        public List<string> WerkzeugDatenHeader;
		#endregion

		public Werkzeug()
		{
            WerkzeugDatenHeader = new List<string>();
		}

		public override string ToString() { return "Tool Call " + WerkzeugName; }

		/// <summary>
		/// Gibt alle Zeilen, die das Werkzeug betreffen, zurück
		/// </summary>
		/// <returns></returns>
		public string[] AlleZeilen()
		{
			return WerkzeugDatenHeader.ToArray<string>();
		}

		/// <summary>
		/// Method zum hinzufügen von eingelesenen NC-Codezeilen
		/// </summary>
		/// <param name="dieZeile"></param>
		public void AddZeile(string dieZeile)
		{
            WerkzeugDatenHeader.Add(dieZeile);
		}

		internal void AddZeile(string[] dieZeilen)
		{
            WerkzeugDatenHeader.AddRange(dieZeilen);
		}

		public override bool Equals(object obj)
		{
			if (obj is Werkzeug)
			{
				Werkzeug myW = obj as Werkzeug;
				if (myW.WerkzeugName != this.WerkzeugName) return false;
				return true;
			}
			return false;
		}
	}

	class Werkzeugdummy : Werkzeug
	{
		/// <summary>
		/// Dummy Methode
		/// </summary>
		/// <param name="dieZeile"></param>
		public new void AddZeile(string dieZeile)
		{
		}

		/// <summary>
		///Dummy Methode
		/// </summary>
		/// <returns></returns>
		public new string[] AlleZeilen()
		{
			return new string[0];
		}
	}
}
