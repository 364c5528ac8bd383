/*
 * Builds a numbered table of electrode exemplars and passes it to ExportToExcel. A config file
 * decides the columns. readSpalten loads the file's lines that begin with "<" into the shared
 * Spalten list. getBasicDatable turns those lines into headers after a leading "Nummer" column,
 * and getBasicZeileFürEinExemplar fills one row per exemplar. Each public method calls readSpalten
 * first, because the helpers read Spalten and it is rebuilt on every call.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Data;

using System.IO;
using Datenmodell_EdmManager;

namespace ReportFunktionen
	{
	public static class ExemplarReporte
		{

		/// <summary>
		/// Holds the column tokens in config-file order, such as "&lt;Name&gt;". The header and row
		/// builders both walk this list, so each value lines up with its column.
		/// </summary>
		static private List<string> Spalten;
		static string filename = "ReportExemplare.cfg";
		/// <summary>
		/// Set once when the class initialises, by joining the configs directory and the file name
		/// with a backslash.
		/// </summary>
		static string fullNameToConfig = GlobalConfiguration.ConfigPfade.configsDirectoryPath +"\\"+ filename;
		/// <summary>
		/// Alle Exemplare
		/// </summary>
		public static void erstelleReportBasicAlleExemplare(string filename = null)
			{
			readSpalten();
			var dt = getBasicDatable();

			DB db = new DB();
			var exemplare = Reporter.getAlleEleExemplare(db);
			var nummer = 0;
			foreach (var exemplar in exemplare)
				{
				// The running number starts at 1 for the first exemplar and fills the "Nummer"
				// column.
				nummer++;
				var nummerString = nummer.ToString();

				List<string> zeileZusammengesetzt = new List<string>();
				zeileZusammengesetzt.Add(nummerString);
				zeileZusammengesetzt.AddRange(getBasicZeileFürEinExemplar(exemplar));
				dt.Rows.Add(zeileZusammengesetzt.ToArray());
				}
			try
				{
				// Here filename is the method parameter, which hides the static field of the same
				// name.
				dt.ExportToExcel(filename);
				}
			catch (Exception ex)
				{
				throw new Exception(ex.Message, ex);
				}
			}

		/// <summary>
		/// Exemplare eines Projekts
		/// </summary>
		public static void erstelleReportBasicFürEinProjekt(Projekt dasProjekt, string filename = null)
			{
			readSpalten();
			var dt = getBasicDatable();

			var exemplare = Reporter.getAlleEleExemplareFürEinProjekt(dasProjekt);
			var nummer = 0;
			foreach (var exemplar in exemplare)
				{
				nummer++;
				var nummerString = nummer.ToString();

				List<string> zeileZusammengesetzt = new List<string>();
				zeileZusammengesetzt.Add(nummerString);
				zeileZusammengesetzt.AddRange(getBasicZeileFürEinExemplar(exemplar));
				dt.Rows.Add(zeileZusammengesetzt.ToArray());
				}
			try
				{
				dt.ExportToExcel(filename);
				}
			catch (Exception ex)
				{
				throw new Exception(ex.Message, ex);
				}
			}

		private static System.Data.DataTable getBasicDatable()
			{
			System.Data.DataTable dt = new System.Data.DataTable();
			dt.Columns.Add("Nummer");
			// A repeated token would make Columns.Add throw, since DataTable column names must be
			// unique.
			foreach (var columnNamme in Spalten)
				{
				var spalteMitKlammern = entferneKlammern(columnNamme);
				dt.Columns.Add(spalteMitKlammern);
				}
			return dt;
			}

		private static string[] getBasicZeileFürEinExemplar(EleExemplar dasExemplar)
			{
			List<string> zeile = new List<string>();

			foreach (var columnNamme in Spalten)
				{
				if (columnNamme == "<Name>") zeile.Add(dasExemplar.Benennung);
				if (columnNamme == "<Status>") zeile.Add(dasExemplar.Status.ToString());
				if (columnNamme == "<ElektrodenName>") zeile.Add(dasExemplar.getPhysElektrode().Benennung);
				if (columnNamme == "<FormplattenName>") zeile.Add(dasExemplar.getPhysElektrode().getFormPlatte().Benennung);
				if (columnNamme == "<ProjektName>") zeile.Add(dasExemplar.getProjekt().Benennung);
				// Untermass is scaled by 1000 before formatting, so 0.15 becomes "150".
				if (columnNamme == "<Untermass>") zeile.Add((dasExemplar.Untermass * 1000d).ToString());
				if (columnNamme == "<Material>") zeile.Add(dasExemplar.Material);
				if (columnNamme == "<Laenge>") zeile.Add(dasExemplar.getLogischeElektrode().Rohling_Laenge.ToString());
				if (columnNamme == "<Breite>") zeile.Add(dasExemplar.getLogischeElektrode().Rohling_Breite.ToString());
				if (columnNamme == "<Hoehe>") zeile.Add(dasExemplar.getLogischeElektrode().Rohling_Hoehe.ToString());
				}
			return zeile.ToArray();
			}

		private static void readSpalten()
			{
			Spalten = new List<string>();

			var allLines = File.ReadAllLines(fullNameToConfig);
			// Lines not starting with "<" are dropped, and the remaining lines keep their file
			// order.
			var linesWichtig = from x in allLines
							   where x.StartsWith("<")
							   select x;
			Spalten.AddRange(linesWichtig.ToArray());
			}
		private static string entferneKlammern(string ZeileMitKlammern)
			{
			// For "<Name>", the length is 6 and Substring(1, 4) gives "Name". A string lacking
			// either bracket is returned unchanged.
			if (ZeileMitKlammern.StartsWith("<") && ZeileMitKlammern.EndsWith(">"))
				{
				var l = ZeileMitKlammern.Length;
				return ZeileMitKlammern.Substring(1, l - 2);
				}
			else
				return ZeileMitKlammern;
			}
		}
	}
