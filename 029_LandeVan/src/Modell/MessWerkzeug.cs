/*
 * Builds the NC tool-call block for a measuring probe. The constructor that takes a control starts
 * the header with a marker line, appends that control's ToolCall template lines, then replaces the
 * placeholders in every line with the probe's name and radius. The single-argument constructor
 * leaves the header empty so lines can be filled in through AddZeile. The inherited AlleZeilen
 * returns the finished lines.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using ToolManager;
using LandeVan.VorlagenTexte;

namespace LandeVan.Modell
{
    class MessWerkzeug : Werkzeug
    {
        #region Variablen
		private VorlagenListe myVorlagen = VorlagenListe.Liste;
        public ITaster myTaster;
		/// <summary>
		/// Formats numbers with "." as the decimal separator, whatever the system culture is.
		/// </summary>
		NumberFormatInfo nbfi = new NumberFormatInfo();
		#endregion
		/// <summary>
		/// Konstruktor: Erstellt das Mess-Werkzeug und befüllt die Header
		/// </summary>
		/// <param name="current">Taster</param>
		/// <param name="aktiveSteuerung">Aktuelle Steuerung</param>
		public MessWerkzeug(ITaster current,PPS aktiveSteuerung)
        {
			nbfi.NumberDecimalSeparator = ".";
			myTaster = current;
            WerkzeugName = current.TasterName;

			WerkzeugDatenHeader.Add(" ;STARTTOOL TOOL CALL #WerkzeugName");
			WerkzeugDatenHeader.AddRange(myVorlagen.getText(aktiveSteuerung, VorlagenArt.ToolCall));
			// Must run after the template lines are added, because it only rewrites lines already
			// in WerkzeugDatenHeader.
			headerMitDatenBefuellen();

        }

		/// <summary>
		/// Konstruktor ohne Befüllung des Headers -- wir kommen aus dem einlesen eines Programmes
		/// </summary>
		/// <param name="current"></param>
		public MessWerkzeug(ITaster current)
        {
			nbfi.NumberDecimalSeparator = ".";
			myTaster = current;
            WerkzeugName = current.TasterName;
        }

		/// <summary>
		/// führt die Datensätze zusammen
		/// </summary>
		private void headerMitDatenBefuellen()
        {
			// Replace swaps every occurrence in a line. Keys such as "#D" stay in place with a
			// value appended. For example, radius 1.5 turns "#D" into "#D=3" and "#R" into
			// "#R=1.5".
			List<String> updatedList = new List<string>();
			foreach (string item in WerkzeugDatenHeader)
			{
				string tmpline = item;
				if (tmpline.Contains("#WerkzeugName"))
				{
					tmpline = tauscheStringWerte(tmpline, "#WerkzeugName", WerkzeugName + " MESSTASTER");
				}
				if (tmpline.Contains("#WerkzeugInfo"))
				{
					tmpline = tauscheStringWerte(tmpline, "#WerkzeugInfo", WerkzeugName);
				}
				if (tmpline.Contains("#Typ"))
				{
					tmpline = tauscheStringWerte(tmpline, "#Typ", "#Typ=MESSTASTER");
				}
				if (tmpline.Contains("#D"))
				{
					tmpline = tauscheStringWerte(tmpline, "#D", "#D=" + (myTaster.Tasterradius_in_mm * 2).ToString(nbfi));
				}
				if (tmpline.Contains("#R"))
				{
					tmpline = tauscheStringWerte(tmpline, "#R", "#R=" + myTaster.Tasterradius_in_mm.ToString(nbfi));
				}
				if (tmpline.Contains("#OFFSH"))
				{
					tmpline = tauscheStringWerte(tmpline, "#OFFSH", "#OFFSH=0");
				}
				if (tmpline.Contains("#OFFSV"))
				{
					tmpline = tauscheStringWerte(tmpline, "#OFFSV", "#OFFSV=0");
				}
				if (tmpline.Contains("#NBTETH"))
				{
					tmpline = tauscheStringWerte(tmpline, "#NBTETH", "#NBTETH=1");
				}
				if (tmpline.Contains("#ToolCall"))
				{
					tmpline = tauscheStringWerte(tmpline, "#ToolCall", WerkzeugName);
				}
				if (tmpline.Contains("#M"))
				{
					tmpline = tauscheStringWerte(tmpline, "#M", " M ENTFERNT");
				}


				updatedList.Add(tmpline);
			}
			// Swaps in a new list rather than editing the header while iterating over it.
			WerkzeugDatenHeader = updatedList;

        }

		private string tauscheStringWerte(string item ,string alt , string neu)
		{
			return item.Replace(alt, neu);
		}

	}
}
