using System.Globalization;

namespace EDM_PostProcessoren.Mitsubishi
{
	internal class EleExemplar
	{
		internal TechTyp typ;
		internal string Toolnummer;
		internal string NameVisiElektrode; // Name der Datei im Cosmos-Sinne
		internal string Undersize;
		public EleExemplar(TechTyp theTyp, string toolnummer, string name, string untermass)
		{
			typ = theTyp;
			Toolnummer = toolnummer;
			NameVisiElektrode = name;
			Undersize = untermass;
		}
		/// <summary>
		/// Gibt  den Untermass als mm-Angabe zurück.
		/// </summary>
		/// <returns></returns>
		internal double getUndersizeInMM(){
			NumberFormatInfo provider = new NumberFormatInfo();
			provider.NumberDecimalSeparator = ".";
			return double.Parse(Undersize, provider) * 1000;
		}
	}
}
