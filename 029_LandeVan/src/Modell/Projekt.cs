using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using System.Windows.Controls;
using WPFGlobalResources;
using ToolManager;
using LandeVan.VorlagenTexte;
using TreeView = System.Windows.Controls.TreeView;

namespace LandeVan.Modell {
	internal class Projekt
	{
		public string ProjektName;
		public List<string> Header = new List<string>();
		public List<string> Footer = new List<string>();

		//Entweder aus dem eingelesenen NC code => Vorrang vor der 2. Variante
		//oder
		//Aus dem Erstelltimer
		//Aufpassen mit diesen beiden variablen !!

		private List<INCKomponent> ListeKomponentenAusNCCode;
		private List<Operation> Operationsliste;

		internal IMessZyklusVerwaltung myMessZyklusVerwaltung;
		private Machine myMaschine;
		private ProjektNullPunkt projektWorkplane;//Es gibt eine Koordinatensystem, das immer in den Header eingebunden ist
		private VorlagenListe myVorlagen = VorlagenListe.Liste;
		private ToolManager.ITaster aktuellerTaster;

		public event EventHandler DataChanged;

		public Projekt( ITaster currentTaster,bool containsDefaultHeaderAndFooter, TreeView treeView_Programm, BetterDoubleUpDown nud_Anfahrweg, BetterDoubleUpDown nud_Sicherheitsabstand)
		{
			ListeKomponentenAusNCCode = new List<INCKomponent>();
			Operationsliste = new List<Operation>();
			this.aktuellerTaster = currentTaster;
			myMaschine = new Machine();
			erstelleMesszyklenverwaltung(treeView_Programm, nud_Anfahrweg, nud_Sicherheitsabstand);

			if (containsDefaultHeaderAndFooter)
			{
				ladeStandardHeaderAndFooter();
			}
			else
			{
				Header = new List<string>();
				Footer = new List<string>();
				ProjektName = "Projekt:";
			}
			projektWorkplane = new ProjektNullPunkt();
			projektWorkplane.workPlaneName = "Absolut";
		}

		private void erstelleMesszyklenverwaltung(TreeView tV_Programm, BetterDoubleUpDown nud_Anfahrweg, BetterDoubleUpDown nud_Sicherheitsabstand)
		{
			switch (myMaschine.CurrentControl)
			{
				case PPS.Heidenhain:
						myMessZyklusVerwaltung = new MessZyklusVerwaltungHh(this, tV_Programm, nud_Anfahrweg, nud_Sicherheitsabstand);
					break;
				case PPS.Sinumerik:
						myMessZyklusVerwaltung = new MessZyklusVerwaltungSinumerik(this, tV_Programm, nud_Anfahrweg, nud_Sicherheitsabstand);
					break;
				case PPS.MillPlus:
						myMessZyklusVerwaltung = new MessZyklusVerwaltungMillPlus(this, tV_Programm, nud_Anfahrweg, nud_Sicherheitsabstand);
					break;
				default:
					break;
			}
		}

		/// <summary>
		/// Erstellt die Lise aller Komponenten des Prjektes modular aus mehren Teilen
		/// </summary>
		/// <returns></returns>
		public string[] createCompleteNC_Code()
		{
			List<string> myNCCode = new List<string>();
			myNCCode.AddRange(Header.ToArray());

			foreach (var item in KomponentenlisteAktuellMitMessOperationen)
			{
				myNCCode.AddRange(item.AlleZeilen());
			}
			myNCCode.AddRange(Footer.ToArray());
			
			return myNCCode.ToArray();
		}

		public Operation[] AlleOperationen { get { return Operationsliste.ToArray(); } }

		/// <summary>
		/// List interne Komponentenliste bewusst nur Readonly => da diese Liste die Komponenten aus dem NCProgramm beihaltet
		/// </summary>
		public INCKomponent[] KomponentenlisteOriginalAusNCCode
		{
			get { return ListeKomponentenAusNCCode.ToArray(); }
		}

		/// <summary>
		/// Liste enthält aus dem NCProgramm eingelesene Komponenten und die aktuell gewählte Operationsliste
		/// </summary>
		public INCKomponent[] KomponentenlisteAktuellMitMessOperationen
		{
			get {
				return ListGenerator.generateList(this).ToArray();
			}
		}

		/// <summary>
		/// Diese Variable wird im NCProgramm eingelesen . Kann aber auch im Projektmanager geändert werden und wird in der Liste der Komponenten aktualisiert
		/// </summary>
		public ProjektNullPunkt ProjektNullpunkt
		{
			get { return projektWorkplane; }
			internal set
			{
				projektWorkplane = value;
				DataChanged?.Invoke(this, null);
			}
		}

		/// <summary>
		/// Gibt die erste Arbeitsebene zurück, die keine Absolute Arbeitsebene 
		/// , aus tabelle Workplane
		///  oder Dummy workplane ist und auch nicht Null ist
		/// </summary>
		public WorkPlaneKomponente ErsteEchteWorkplane
		{
			get
			{
				foreach (var myOP in AlleOperationen)
				{
					WorkPlaneKomponente myPlane = myOP.WorkplaneDerOP;
					if ((myPlane is WorkplaneAusTabelle == false)
						&& (myPlane is ProjektNullPunkt == false)
						&& (myPlane is WorkplaneDummy == false))
						return myPlane;
				}
				return null;
			}
		}

		public bool ProjeltNullPunktIsChangeable
		{
			get
			{
				int mycount = AlleOperationen.Count();
				if (mycount == 0) return true;
				else return false;
			}
		}

		public ToolManager.ITaster AktuellerTaster
		{
			get { return aktuellerTaster; }
		}

		public void setzeAktuellenTaster(ITaster aktuellerTaster)
		{
			this.aktuellerTaster = aktuellerTaster;
			DataChanged?.Invoke(this, null);
		}

		public PPS MachineCurrentControl { get { return myMaschine.CurrentControl; } }
		public bool MachineIsMultiAxsis { get { return myMaschine.IstMultiaxis; } }

		/// <summary>
		/// Setzt eine neue Steuerung
		/// </summary>
		/// <param name="newcontrol"></param>
		public void MachineSetNewControl(PPS newcontrol
			, TreeView tV_Programm, BetterDoubleUpDown nud_Anfahrweg, BetterDoubleUpDown nud_Sicherheitsabstand)
		{
			if (ControlChangeIsPossible(newcontrol))
			{
				bool steuerungGeändert = newcontrol != myMaschine.CurrentControl;
				myMaschine.ChangeControl(newcontrol);
				erstelleMesszyklenverwaltung(tV_Programm, nud_Anfahrweg, nud_Sicherheitsabstand );
				if (steuerungGeändert) ladeStandardHeaderAndFooter();
				DataChanged?.Invoke(this, null);

			}
			else
			{
				throw new Exception("Es sind schon Operationen oder Arbeitsebenen vorhanden");
			}
		}


		/// <summary>
		/// Setzt eine neue Mashinen Art, Multi achsig ja oder nein
		/// </summary>
		/// <param name="state"></param>
		public void MachineSetMultiAxis(bool state)
		{
			if (MultiAxisChangeIsPossible(state))
			{
				myMaschine.SetMultiAxis(state);
				DataChanged?.Invoke(this, null);
			}
			else
			{
				throw new Exception("Es sind schon Operationen oder Arbeitsebenen vorhanden");
			}
		}

		public string MachineFullName { get { return myMaschine.ToString(); } }

		private bool MultiAxisChangeIsPossible(bool state)
		{
			if (Operationsliste.Count > 0) return false;
			else return true;
		}

		private bool ControlChangeIsPossible(PPS newcontrol)
		{
			if (newcontrol == myMaschine.CurrentControl) return true;
			if (Operationsliste.Count > 0) return false;
			else return true;
		}

		#region Verwaltung der Komponenten aus dem im oberen Node

		public void fügeOPnachEinerOPein(Operation vorhandeneOP, Operation neueOP)
		{
			int index = findeIndexVonvorhandernerOP(vorhandeneOP);
			Operationsliste.Insert(index + 1, neueOP);
			DataChanged?.Invoke(this, null);
		}

		public void fügeOPvorEinerOPein(Operation vorhandeneOP, Operation neueOP)
		{
			int index = findeIndexVonvorhandernerOP(vorhandeneOP);
			Operationsliste.Insert(index, neueOP);
			DataChanged?.Invoke(this, null);
		}

		public void fügeOPzuEinerWorkplaneAmAnfangHinzu(WorkPlaneKomponente vorhandendeWKPL, Operation neueOP)
		{
			//Prüfung ob es schon eine OP mit dieser Workplane gibt
			var dieOP = findeErstenIndexVonDummyOPmitGegebenerWorkplane(vorhandendeWKPL);
			bool mitDummy = true;
			//Wenn es keine Dummy-OP gibt,wird eine andere gesucht
			if (dieOP == -1)
			{
				dieOP = findeErstenIndexVonOPmitGegebenerWorkplane(vorhandendeWKPL);
				mitDummy = false;
			}

			//Hinzufügen der OP an die erste Stelle mit der gefundenen WKPl
			//Wird noch keine gefundenen wird die OP an erste Stelle gesetzt.
			if (dieOP == -1)
			{
				AddErsterNode(neueOP);
			}
			else
			{
				Operationsliste.Insert(dieOP, neueOP);
			}


			//Aufräumen --Dummy Operation entfernen => diese zeigt auf den nächsten NODE.
			if (mitDummy)
			{
				var index = dieOP + 1;
				if (Operationsliste[index] is OperationsDummy)
				{
					Operationsliste.RemoveAt(index);
				}
			}

			DataChanged?.Invoke(this, null);
		}

		public void AddErsterNode(Operation op)
		{
			Operationsliste.Insert(0, op);
			DataChanged?.Invoke(this, null);
		}

		public void AddLetzerNode(Operation op)
		{
			Operationsliste.Add(op);
			DataChanged?.Invoke(this, null);
		}

		public void AddOperationenAusNCCode(DatenAusNCProgramm myNCCode)
		{
			if (myMaschine.CurrentControl != myNCCode.Steuerung)
			{
				string Message = "Die aktuelle Steuerung passt nicht zu dem einzulesenden NC Code\n";
				Message += "Aktuelle Steuerung: " + myMaschine.CurrentControl.ToString() + Environment.NewLine;
				Message += "Steuerung aus NC Code: " + myNCCode.Steuerung + Environment.NewLine;
				Message += "Die Datei kann nicht eingelesen werden, bitte ändern Sie die Steuerung";

				throw new Exception(Message);
			}

			if (MachineIsMultiAxsis == false && myNCCode.IsMultiAxis)
			{
				string MessageMulti = "Die aktuelle Steuerung ist nicht Multi-Achsenfähig\n";
				MessageMulti += "Das einzulesende Programm enthält aber eingeschwenkte Achsen" + Environment.NewLine;
				MessageMulti += "Die Datei kann nicht eingelesen werden, bitte ändern Sie die Steuerung";

				throw new Exception(MessageMulti);
			}

			löscheAlles();

			//Verwaltung der Komponenten
			ListeKomponentenAusNCCode.AddRange(myNCCode.Komponentenliste.ToArray());
			ProjektName = Path.GetFileNameWithoutExtension(myNCCode.Filename);
			ProjektNullpunkt = myNCCode.ProjektWorkplane;
			Header = myNCCode.ProjektHeader;
			Footer = myNCCode.ProjektFooter;

			//Verwaltung der Operatione - es sind die Operationen aus der NC File auch 1x die aktuellen Operation
			Operationsliste.Clear();
			Operationsliste.AddRange(
				ListeKomponentenAusNCCode
				.Where(komp => komp is Operation)
				.Cast<Operation>());

			DataChanged?.Invoke(this, null);
		}

		public void verschiebeOPnachOben(Operation OPzumVerschieben)
		{
			if(OPzumVerschieben.IstFräsOperation)
			{
				MessageBox.Show("Fräsoperationen können nicht verschoben werden.\nNur Messoperationen!");
				return;
			}
			int indexOP = findeIndexVonvorhandernerOP(OPzumVerschieben);
			if (indexOP <= 0) return;
			Operation prevOP = Operationsliste[indexOP - 1];

			if (OPzumVerschieben.WorkplaneDerOP.Equals(prevOP.WorkplaneDerOP))
			{
				Operationsliste.RemoveAt(indexOP);
				Operationsliste.Insert(indexOP - 1, OPzumVerschieben);
				DataChanged?.Invoke(this, null);
			}
		}

		public void verschiebeOPnachUnten(Operation OPzumVerschieben)
		{
			if (OPzumVerschieben.IstFräsOperation)
			{
				MessageBox.Show("Fräsoperationen können nicht verschoben werden.\nNur Messoperationen!");
				return;
			}
			int indexOP = findeIndexVonvorhandernerOP(OPzumVerschieben);
			if (indexOP < 0 || indexOP == Operationsliste.Count - 1) return;
			Operation prevOP =Operationsliste[indexOP + 1];

			if (OPzumVerschieben.WorkplaneDerOP.Equals(prevOP.WorkplaneDerOP))
			{
				Operationsliste.RemoveAt(indexOP);
				Operationsliste.Insert(indexOP + 1, OPzumVerschieben);
				DataChanged?.Invoke(this, null);
			}
		}

		/// <summary>
		/// Löscht alle OP aus der Liste mit der gegebenn Workplane
		/// </summary>
		/// <param name="wop"></param>
		public void löscheEinerWorkplane(WorkPlaneKomponente wop,List<Operation> childOperationsImBranch)
		{
            // Wenn die Workplane noch keine Op hat, sind alle Dummy Operationen
            // die auf die Workplane zeigen
			if (childOperationsImBranch == null)
			{
				foreach (Operation op in Operationsliste.Where(op => op.WorkplaneDerOP.Equals(wop)).ToList())
				{
					if (op is OperationsDummy)
					{
						Operationsliste.Remove(op);
					}
				}
			}
			else
			{
				//Ist in den Child OPs diese Workplane als Fräsoperation eingetragen, kann nicht gelöscht werden
					bool hatFräseOP = false;
					foreach (Operation op in childOperationsImBranch)
					{
					if (op.IstFräsOperation) hatFräseOP = true;
					}
					if(hatFräseOP)
					{
						MessageBox.Show("Diese Arbeitsebene enthält Fräsoperationen und kann nicht gelöscht werden");
						return;
					}

						//Alle untergeordneten oparationen löschen
						//Zuerst die Taster aus der Scene entfernen
						//Danach aus der Operationsliste
						foreach (Operation op in childOperationsImBranch)
						{
							op.deleteTasterSolids();
							Operationsliste.Remove(op);
						}
				
			}
			DataChanged?.Invoke(this, null);
		}

		/// <summary>
		/// Zum löschen des gesamten Programmes beim Starten
		/// </summary>
		public void löscheAlles()
		{
			foreach (var item in Operationsliste)
			{
				item.deleteTasterSolids();
			}

			Operationsliste.Clear();
			ListeKomponentenAusNCCode.Clear();
			ladeStandardHeaderAndFooter();
			projektWorkplane = new ProjektNullPunkt();
			projektWorkplane.workPlaneName = "Absolut";
			DataChanged?.Invoke(this, null);

		}

		/// <summary>
		/// Löscht die ausgewählte Operation
		/// Hängt sich die Folge- und den Vorgängeroperation richtig zusammen
		/// </summary>
		/// <param name="myOP"></param>
		internal void löscheOperation(Operation myOP)
		{
			try
			{
				int indexOP = findeIndexVonvorhandernerOP(myOP);
				myOP.deleteTasterSolids();
				Operationsliste.RemoveAt(indexOP);

			}
			catch (Exception e)
			{
				MessageBox.Show("Die gewählte Operation lässt sich nicht löschen:\n" + myOP.ToString() + "\n" + e.Message);
			}
			DataChanged?.Invoke(this, null);
		}

        internal Rückstellung ladeStandartRückstellung()
        {
            Rückstellung mr = new Rückstellung();
            mr.AddZeile(";RESETPOSITION_BEGIN");
            mr.AddZeile(myVorlagen.getText(myMaschine.CurrentControl, VorlagenArt.Rückstellung));
            return mr;
        }

		/// <summary>
		/// Findet die Operation oder gibt -1
		/// </summary>
		/// <param name="vorhandeneOP"></param>
		/// <returns></returns>
		private int findeIndexVonvorhandernerOP(Operation vorhandeneOP)
		{
			for (int i = 0; i < Operationsliste.Count; i++)
			{
				if (Operationsliste[i] == vorhandeneOP)
				{
					return i;
				}
			}
			return -1;
		}

		/// <summary>
		/// Findet an den wie vielt3en Stelle der 1. OP-Node mit der gegebenen Workplane steht
		/// Findet auch die "OP" die aus den DummyOP beim Löschen von WOP entstanden ist.
		/// </summary>
		/// <param name="vorhandeneWpl"></param>
		/// <returns></returns>
		private int findeErstenIndexVonOPmitGegebenerWorkplane(WorkPlaneKomponente vorhandeneWpl)
		{
			for (int i = 0; i < Operationsliste.Count; i++)
			{
				if (Operationsliste[i].WorkplaneDerOP.Equals(vorhandeneWpl))
				{
					return i;
				}
			}
			return -1;
		}

		/// <summary>
		/// Findet die erste "OP" mit der gegebenn Workplane
		/// Nur die DummyOP aus dem Löschen von Arbeitsebenen
		/// </summary>
		/// <param name="vorhandeneWpl"></param>
		/// <returns></returns>
		private int findeErstenIndexVonDummyOPmitGegebenerWorkplane(WorkPlaneKomponente vorhandeneWpl)
		{
			for (int i = 0; i < Operationsliste.Count; i++)
			{
				Operation dieOp = Operationsliste[i];
				if (dieOp is OperationsDummy && (dieOp.WorkplaneDerOP.Equals(vorhandeneWpl)))
				{
					return i;
				}
			}

			return -1;
		}
        #endregion

        #region Header und Footer

		/// <summary>
		/// Lädt die Standard Header and Footer für die eingestellte Steuerung
		/// </summary>
		private void ladeStandardHeaderAndFooter()
        {
			this.Header = myVorlagen.getText(myMaschine.CurrentControl, VorlagenArt.ProjektHeader).ToList<string>();
			Header.Add(";HEADER_END");
			this.Footer = myVorlagen.getText(myMaschine.CurrentControl, VorlagenArt.ProjektFooter).ToList<string>();
			Footer.Insert(0, ";FOOTER_BEGIN");
			ProjektName = "Projekt: StandardVorlage";
		}
		#endregion

		public override string ToString() { return ProjektName; }
	}
}
