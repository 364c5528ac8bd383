' Turns a list of electrode records and the first workpiece into the script files an AGIE Vision
' control imports: one SBL piece script, one SFU family script plus an SFR stub per run of equally
' named electrodes, SBR and SCR stubs, and an SCS job script that imports the families and the
' piece. exportierePP drives this sequence and returns a FileInfo for each file written, in
' creation order. Each generator writes into the folder of the given filename and formats most
' numbers through the shared nbfi. The SBL and SFU scripts first define numbered subs and then a
' Sub Main that calls them. Main recomputes that numbering with the same counter rules as the
' definitions, so the two must be changed together. MagNrZaehler is shared state: exportierePP
' resets it, and each real electrode entry across all families advances it.
Imports EDM_Datenmodell
Imports EDM_Datenmodell.VisiXML
Imports edmLink_Configuration
Imports System.Globalization

Public Class agie_visionOs2_pp
	Implements EDM_PP

	''' <summary>
	''' Running magazine position for IDRU_POSMAG when AutoMagazinNummer is on. exportierePP sets it
	''' to 1 and erzeugeEinSFUundSFR adds 1 after each real electrode, so positions continue across
	''' families: a first family with 3 electrodes uses 1 to 3 and the next family starts at 4.
	''' </summary>
	Public MagNrZaehler As Integer
	'Das Nummern Format ist das Englische mit . als Dezimaltrennung
	Private nbfi As NumberFormatInfo = New NumberFormatInfo()

	Sub New()
		' Only the currency separator changes here. The doubles in this class are written with the
		' default number format, which uses NumberDecimalSeparator, so they keep the point.
		nbfi.CurrencyDecimalSeparator = ","
	End Sub

	''' <summary>
	''' Resets the magazine counter, loads the VisionOs2 settings and writes the SBL, then the
	''' SFR/SFU pairs, then SBR, SCR and SCS, returning the FileInfo objects in that order.
	''' Electrodes are used in the order given, and each run of consecutive electrodes with the same
	''' Name is treated as one family.
	''' </summary>
	Public Function exportierePP(ByVal elektrodenListe As List(Of ElektrodenDaten), ByVal myWerkstueckNeutralListe As List(Of Werkstueck), filename As String) As List(Of System.IO.FileInfo) Implements EDM_PP.exportierePP

		' Resetting here makes automatic magazine positions start at 1 for each export, even when
		' the same instance is reused.
		MagNrZaehler = 1
		' Called before any generator, because the generators below read globalConfigVisionOs2
		' settings such as SichereHoehe, the name suffixes and the magazine options.
		edmLink_Configuration.ConfigReaderWirterEdmLink.readConfig(GetType(edmLink_Configuration.globalConfigVisionOs2))

		Dim allFiles As List(Of System.IO.FileInfo) = New List(Of System.IO.FileInfo)

		' In VB a string compared with Nothing also matches the empty string, so both Nothing and
		' "" skip the whole export and an empty list is returned.
		If Not filename = Nothing Then
			'Umgebungsvariable fürs exportieren sezten
			Functions.myEnvrionment.AusgabeOrdner = filename
			Functions.myEnvrionment.AusgabeDatei = System.IO.Path.GetFileNameWithoutExtension(filename)

			Dim exportElektrodenListe As List(Of ElektrodenDaten) = New List(Of ElektrodenDaten)

			'Elektrodenliste vorbereiten, Elektroden in die richtige Reihenfolge bringen
			exportElektrodenListe = erzeugeExportElektrodenListe(elektrodenListe)
			' The SBL file reads index 0 of both the workpiece list and the electrode list, so
			' each needs at least one entry.
			allFiles.Add(erzeugeSblFile(filename, elektrodenListe, myWerkstueckNeutralListe))
			' Writes one SFR and one SFU per family, in list order, named Ele01, Ele02 and so on.
			allFiles.AddRange(erzeugeSFuSfrFile2(filename, elektrodenListe, myWerkstueckNeutralListe))
			' Writes SBR and SCR first, then the SCS job script that imports the SFU families and
			' the SBL piece.
			allFiles.AddRange(erzeugeScsFile(filename, elektrodenListe, myWerkstueckNeutralListe))
		End If

		Return allFiles
	End Function

	''' <summary>
	''' Erzwuegt ein Werkstueck im SBL File
	''' </summary>
	''' <param name="pID"></param>
	''' <param name="myWorkpiec"></param>
	''' <param name="myElektrodenDaten"></param>
	''' <param name="sw"></param>
	''' <remarks></remarks>
	Private Sub erzeugeWerkstueckAgieVision(ByVal pID As Integer, ByRef myWorkpiec As Werkstueck, ByRef myElektrodenDaten As VisiXML.ElektrodenDaten, ByRef sw As System.IO.StreamWriter)

		'Damit diese Qualität gefunden wird py_mer.rdb muss als Datenbank eingelsen werden
		Dim Qualität As String = Nothing

		' Writes the WDef1 sub that sets the PIECE attributes: name, material, overall dimensions,
		' retract and position values, and surface quality. Only the first electrode of the list
		' is passed in, so its quality string and start Z stand for the whole piece.
		Dim parts As Object() = Nothing
		' The quality comes from the first non-empty field in the order schruppQualität,
		' vorschlichtQualität, schlichtQualität, polishQualität, and later fields are ignored. The
		' same selection is repeated in erzeugePositionenAgieVision and the SBL erzeugeSubMain.
		If myElektrodenDaten.WorkTyp.schruppQualität <> "" Then
			parts = myElektrodenDaten.WorkTyp.schruppQualität.Split(New Char() {" "c})
			Qualität = myElektrodenDaten.WorkTyp.schruppQualität
		ElseIf myElektrodenDaten.WorkTyp.vorschlichtQualität <> "" Then
			parts = myElektrodenDaten.WorkTyp.vorschlichtQualität.Split(New Char() {" "c})
			Qualität = myElektrodenDaten.WorkTyp.vorschlichtQualität
		ElseIf myElektrodenDaten.WorkTyp.schlichtQualität <> "" Then
			parts = myElektrodenDaten.WorkTyp.schlichtQualität.Split(New Char() {" "c})
			Qualität = myElektrodenDaten.WorkTyp.schlichtQualität
		ElseIf myElektrodenDaten.WorkTyp.polishQualität <> "" Then
			parts = myElektrodenDaten.WorkTyp.polishQualität.Split(New Char() {" "c})
			Qualität = myElektrodenDaten.WorkTyp.polishQualität
		End If


		' Each space-separated token containing Ra has that text removed and is parsed with nbfi,
		' so "Ra0.8 VDI18" gives ra 0.8 and vdi 18. If every quality is empty, parts stays
		' Nothing, the For Each throws, and the empty Catch leaves ra at 0.2. A token that fails
		' to parse ends the loop and keeps whatever was parsed before it.
		Dim ra As Double = 0.2
		Dim vdi As Double
		Try
			For Each item As String In parts
				If item.Contains("Ra") Then
					ra = Double.Parse(Replace(item, "Ra", "", , , CompareMethod.Binary), nbfi)
				End If
				If item.Contains("VDI") Then
					vdi = Double.Parse(Replace(item, "VDI", "", , , CompareMethod.Binary), nbfi)
				End If
			Next
		Catch ex As Exception

		End Try

		Dim qualParmeter As String = ",F,F,F,F,F" '35-40 = TRUE segura
		Dim Andeungszeichen As String = "[ooooo]"

		'Qualitätsnamen bauen
		Qualität = edmLink_Configuration.globalConfigVisionOs2.JE_CreateQualityNamenzusatz + " " + Qualität + Andeungszeichen
		' Each PIECE attribute line starts with a, adds an attribute ID and a quoted value, and
		' ends with b. The quality name built just above is the configured prefix, a space, the
		' selected quality text and [ooooo].
		Dim a As String = "ok = JE_AttribObject(PIECE, SETATTR, je_piece, je_grp, NULL, NULL, "
		Dim b As String = " , je_dim)"
		' CInt throws for a non-numeric material. The "0000" format pads the number, so 7 is
		' written as "0007".
		Dim MaterialNummer As Integer = CInt(myWorkpiec.Material)

		' Each dimension is the sum of the absolute values of both corners on that axis: X corners
		' -50 and 30 give ID_DIML 80.
		Dim weiteZusammen As Double = Math.Abs(myWorkpiec.Koordinaten1.X) + Math.Abs(myWorkpiec.Koordinaten2.X)
		Dim tiefeZusammen As Double = Math.Abs(myWorkpiec.Koordinaten1.Y) + Math.Abs(myWorkpiec.Koordinaten2.Y)
		Dim hoheZusammen As Double = Math.Abs(myWorkpiec.Koordinaten1.Z) + Math.Abs(myWorkpiec.Koordinaten2.Z)
		Dim sichereHoehe2 As Double
		' The piece ID_POSZ is the configured safe height when VerwendeSichereHoehe is set,
		' otherwise 0.
		If edmLink_Configuration.globalConfigVisionOs2.VerwendeSichereHoehe = True Then
			sichereHoehe2 = edmLink_Configuration.globalConfigVisionOs2.SichereHoehe
		Else
			sichereHoehe2 = 0
		End If

		' arbname is declared at script level because each Pos sub written later assigns the work
		' name to it before passing it to JE_Create and JE_AttribObject.
		sw.WriteLine("Dim arbname As String")
		sw.WriteLine("")
		' WDef1 is only defined here. The Sub Main written by erzeugeSubMain calls it ahead of
		' every Pos sub.
		sw.WriteLine("Sub WDef1")
		sw.WriteLine(a + "ID_NOMEOBJ, " + Chr(34) + myWorkpiec.Name + Chr(34) + b)
		sw.WriteLine(a + "ID_MATERIAL, " + Chr(34) + MaterialNummer.ToString("0000") + Chr(34) + b)
		sw.WriteLine(a + "ID_HEIGHT, " + Chr(34) + hoheZusammen.ToString(nbfi) + Chr(34) + b)
		sw.WriteLine(a + "ID_DIML, " + Chr(34) + weiteZusammen.ToString(nbfi) + Chr(34) + b)
		sw.WriteLine(a + "ID_DIMB, " + Chr(34) + tiefeZusammen.ToString(nbfi) + Chr(34) + b)
		sw.WriteLine(a + "ID_TYPERETP, " + Chr(34) + "2" + Chr(34) + b) 'maschinen koordinaten testen mit unparented work useage
		' The retract value is 20 above the electrode's start Z, so StartKoordinaten.Z 5 gives
		' "25".
		sw.WriteLine(a + "ID_VALRETP, " + Chr(34) + (20 + myElektrodenDaten.StartKoordinaten.Z).ToString(nbfi) + Chr(34) + b)
		sw.WriteLine(a + "ID_POSX, " + Chr(34) + "0" + Chr(34) + b)
		sw.WriteLine(a + "ID_POSY, " + Chr(34) + "0" + Chr(34) + b)
		sw.WriteLine(a + "ID_POSZ, " + Chr(34) + sichereHoehe2.ToString(nbfi) + Chr(34) + b)
		sw.WriteLine(a + "ID_ROTATION, " + Chr(34) + "0" + Chr(34) + b)
		sw.WriteLine(a + "ID_POSPOSX, " + Chr(34) + myWorkpiec.Koordinaten1.X.ToString(nbfi) + Chr(34) + b)
		sw.WriteLine(a + "ID_POSPOSY, " + Chr(34) + myWorkpiec.Koordinaten1.Y.ToString(nbfi) + Chr(34) + b)
		sw.WriteLine(a + "ID_POSPOSZ, " + Chr(34) + myWorkpiec.Koordinaten1.Z.ToString(nbfi) + Chr(34) + b)
		' ra and the five F flags form the quality parameter string, for example "0.8,F,F,F,F,F".
		' The quality stored in je_q1 is then assigned to the piece.
		sw.WriteLine("ok = JE_CreateQuality(je_piece, " + Chr(34) + Qualität + Chr(34) + ", " + Chr(34) + ra.ToString(nbfi) + qualParmeter + Chr(34) + ", je_q1)")
		sw.WriteLine(a + "ID_QUALITY,  je_q1" + b)
		sw.WriteLine(a + "ID_WSTRSTR, " + Chr(34) + "1" + Chr(34) + b) '"11" saglich
		sw.WriteLine(a + "ID_STATEGY, " + Chr(34) + "K" + Chr(34) + b)
		sw.WriteLine("End Sub")

	End Sub

	''' <summary>
	''' Erzeugt einen Arbeitsschritt im SBL File
	''' </summary>
	''' <param name="pID">ID einer Ordnung</param>
	''' <param name="myElektrodenDaten">Elekrodedaten</param>
	''' <param name="myWorkpiec">Daten des zugehörigen Werkstücks</param>
	''' <param name="sw">Dateihandle des SBL Files</param>
	''' <remarks></remarks>
	Private Sub erzeugePositionenAgieVision(ByVal pID As Integer, ByRef myElektrodenDaten As VisiXML.ElektrodenDaten, ByRef myWorkpiec As Werkstueck, ByRef sw As System.IO.StreamWriter)

		' Writes one Sub Pos<pID>_<Name> that creates a WORK object for an electrode and sets its
		' position, rotation, start point, path, orbit and form settings and its own quality.
		' ProzessRichtung 2 and 0 each have their own geometry block. Any other value writes only
		' the shared part, from the Kreis-Zylinder section on.
		Dim Qualität As String = Nothing
		Dim parts As Object() = Nothing
		If myElektrodenDaten.WorkTyp.schruppQualität <> "" Then
			parts = myElektrodenDaten.WorkTyp.schruppQualität.Split(New Char() {" "c})
			Qualität = myElektrodenDaten.WorkTyp.schruppQualität
		ElseIf myElektrodenDaten.WorkTyp.vorschlichtQualität <> "" Then
			parts = myElektrodenDaten.WorkTyp.vorschlichtQualität.Split(New Char() {" "c})
			Qualität = myElektrodenDaten.WorkTyp.vorschlichtQualität
		ElseIf myElektrodenDaten.WorkTyp.schlichtQualität <> "" Then
			parts = myElektrodenDaten.WorkTyp.schlichtQualität.Split(New Char() {" "c})
			Qualität = myElektrodenDaten.WorkTyp.schlichtQualität
		ElseIf myElektrodenDaten.WorkTyp.polishQualität <> "" Then
			parts = myElektrodenDaten.WorkTyp.polishQualität.Split(New Char() {" "c})
			Qualität = myElektrodenDaten.WorkTyp.polishQualität
		End If


		Dim ra As Double = 0.2
		Dim vdi As Double
		Try
			For Each item As String In parts
				If item.Contains("Ra") Then
					ra = Double.Parse(Replace(item, "Ra", "", , , CompareMethod.Binary), nbfi)
				End If
				If item.Contains("VDI") Then
					vdi = Double.Parse(Replace(item, "VDI", "", , , CompareMethod.Binary), nbfi)
				End If
			Next
		Catch ex As Exception

		End Try

		Dim qualParmeter As String = ",F,F,F,F,F" '35-40 = TRUE segura
		Dim Andeungszeichen As String = "[ooooo]"

		'Qualitätsnamen bauen
		Qualität = edmLink_Configuration.globalConfigVisionOs2.JE_CreateQualityNamenzusatz + " " + Qualität + Andeungszeichen
		Dim a As String = "ok = JE_AttribObject(WORK, SETATTR, je_piece, je_grp, "
		Dim b As String = " , je_dim)"
		Dim werkName As String = "arbname"

		Dim c As String = ", NULL, "
		Dim ZahlSchrub As Integer = myElektrodenDaten.WorkTyp.AnzahlschruppElektroden
		Dim ZahlVorLicht As Integer = myElektrodenDaten.WorkTyp.AnzahlvorschlichtElektroden
		Dim ZahlLicht As Integer = myElektrodenDaten.WorkTyp.AnzahlschlichtElektroden
		Dim ZahlPoli As Integer = myElektrodenDaten.WorkTyp.AnzahlPolishElektroden
		' undersize_model is matched exactly against these four names, and the 1-based position
		' becomes ID_GEO2_TORB: "Rectangle" gives "2". An unknown or differently cased name leaves
		' FormSitz empty.
		Dim formtyp As Integer = New List(Of String) From {"Circle", "Rectangle", "rounded Rectangle", "free Shape"}.IndexOf(myElektrodenDaten.undersize_model)
		Dim FormSitz As String = ""

		' note is mapped the same way to ID_GEO2_FORMASOTTO: "Cone" gives "3", and anything not in
		' the list writes an empty value.
		Dim formsotto As Integer = New List(Of String) From {"Cylinder", "Sphere", "Cone", "Sphere inverse", "Cone divergent", "Sphere inverse divergent"}.IndexOf(myElektrodenDaten.note) 'es muss formsotto gemapt werden 
		Dim ID_KupplG0_Umd1_Form2 As String = ""
		If formtyp = -1 Then
			formtyp = 0
		Else
			formtyp = formtyp + 1
			FormSitz = formtyp.ToString(nbfi)
		End If
		If formsotto = -1 Then
			formsotto = 0
		Else
			formsotto = formsotto + 1
			ID_KupplG0_Umd1_Form2 = formsotto.ToString(nbfi)
		End If

		' Constant written as ID_GEO2_CR1 further down.
		Dim ID_FiltroON0_OFF1_MO2_AVT3_MOSIM4 As String = "0"


		sw.WriteLine("")
		' The sub name must equal the call written by erzeugeSubMain. Both build it from the same
		' per-name counter, so Name runs A, A, B give Pos1_A, Pos2_A, Pos1_B.
		sw.WriteLine("Sub Pos" + pID.ToString(nbfi) + "_" + myElektrodenDaten.Name)
		sw.WriteLine("'")
		sw.WriteLine("'Bearbeitungsposition" + pID.ToString(nbfi))
		sw.WriteLine("'")
		Dim NamenZusatzEnde As String = ""
		' The suffix is appended as a script expression, for example arbname="E1_1"+"X", so the
		' generated script joins the strings when it runs.
		If edmLink_Configuration.globalConfigVisionOs2.NamenZusatzEndeErzeugen Then
			NamenZusatzEnde = "+" + Chr(34) + edmLink_Configuration.globalConfigVisionOs2.NamenZusatzEnde + Chr(34)
		End If

		' ProzessRichtung 2 places the work at Koordinaten1. The path is the vector from
		' Koordinaten2 to Koordinaten1, and the start point repeats the work position.
		If myElektrodenDaten.ProzessRichtung = 2 Then
			'Drahtrichtung
			Dim dX As Double = myElektrodenDaten.Koordinaten1.X - myElektrodenDaten.Koordinaten2.X
			Dim dY As Double = myElektrodenDaten.Koordinaten1.Y - myElektrodenDaten.Koordinaten2.Y
			Dim dZ As Double = myElektrodenDaten.Koordinaten1.Z - myElektrodenDaten.Koordinaten2.Z

			Dim Px As Double = myElektrodenDaten.Koordinaten1.X
			Dim Py As Double = myElektrodenDaten.Koordinaten1.Y
			Dim Pz As Double = myElektrodenDaten.Koordinaten1.Z
			'Sichere Hohe verwenden Koordinaten für Anfang etc umgedreht
			If (edmLink_Configuration.globalConfigVisionOs2.VerwendeSichereHoehe = True) Then
				' With a safe height, the Z path is measured from that height and the work and
				' start point Z become 0. Koordinaten1.Z 10, Koordinaten2.Z -5 and SichereHoehe 50
				' give dZ 15, then 35.
				dZ = edmLink_Configuration.globalConfigVisionOs2.SichereHoehe - dZ
				Pz = 0
			End If

			' The work name is the electrode name, the configured separator and the position
			' counter: "E1" with separator "_" and pID 2 gives "E1_2".
			sw.WriteLine(werkName + "=" + Chr(34) + myElektrodenDaten.Name + edmLink_Configuration.globalConfigVisionOs2.NamenZusatzWork_Trennung + pID.ToString(nbfi) + Chr(34) + NamenZusatzEnde)
			sw.WriteLine("ok = JE_Create(WORK, je_piece, je_grp, " + werkName + ")")
			sw.WriteLine(a + werkName + c + "ID_POSX, " + Chr(34) + Px.ToString(nbfi) + Chr(34) + b)
			sw.WriteLine(a + werkName + c + "ID_POSY, " + Chr(34) + Py.ToString(nbfi) + Chr(34) + b)
			sw.WriteLine(a + werkName + c + "ID_POSZ, " + Chr(34) + Pz.ToString(nbfi) + Chr(34) + b) 'Nur firt wenn sichere Hohe verwendet wird
			sw.WriteLine(a + werkName + c + "ID_ROTATION, " + Chr(34) + myElektrodenDaten.Winkel.Endwinkel.ToString(nbfi) + Chr(34) + b)
			sw.WriteLine(a + werkName + c + "ID_AUTO_BATH, " + Chr(34) + "T" + Chr(34) + b)
			sw.WriteLine(a + werkName + c + "ID_AUTO_VAL, " + Chr(34) + "40" + Chr(34) + b)
			sw.WriteLine(a + werkName + c + "ID_AUTO_REF, " + Chr(34) + edmLink_Configuration.globalConfigVisionOs2.ID_AUTO_REF.ToString(nbfi) + Chr(34) + b)
			sw.WriteLine("'")
			sw.WriteLine("'start point")
			' The start point is created on the work and referenced through ID_STP before its
			' coordinates are set.
			sw.WriteLine("ok = JE_CreateStartPoint(Work, " + Chr(34) + "StartPoint" + Chr(34) + ", je_piece, je_grp, " + werkName + ")")
			sw.WriteLine("ok = JE_AttribObject(Work, SetAttr, je_piece, je_grp, " + werkName + ", Null, ID_STP, " + Chr(34) + "StartPoint" + Chr(34) + ", je_dim)")
			sw.WriteLine("ok = JE_AttribObject(Work, SetAttr, je_piece, je_grp, " + werkName + ", Null, ID_STPMODE, c_work, je_dim)")
			sw.WriteLine("ok = JE_AttribObject(STARTPOINT, SetAttr, je_piece, je_grp, " + werkName + ", " + Chr(34) + "StartPoint" + Chr(34) + ", ID_POSX, " + Chr(34) + Px.ToString(nbfi) + Chr(34) + ", je_dim)")
			sw.WriteLine("ok = JE_AttribObject(STARTPOINT, SetAttr, je_piece, je_grp, " + werkName + ", " + Chr(34) + "StartPoint" + Chr(34) + ", ID_POSY, " + Chr(34) + Py.ToString(nbfi) + Chr(34) + " , je_dim)")
			sw.WriteLine("ok = JE_AttribObject(STARTPOINT, SetAttr, je_piece, je_grp, " + werkName + ", " + Chr(34) + "StartPoint" + Chr(34) + " , ID_POSZ, " + Chr(34) + Pz.ToString(nbfi) + Chr(34) + ", je_dim)")
			sw.WriteLine("'")
			sw.WriteLine("'tools")
			sw.WriteLine(a + werkName + c + "ID_THREAD, " + Chr(34) + myElektrodenDaten.Name + Chr(34) + b)
			sw.WriteLine(a + werkName + c + "ID_GEO1_TIPOBAHN, " + Chr(34) + "2" + Chr(34) + b)
			sw.WriteLine(a + werkName + c + "ID_GEO1_XBAHN, " + Chr(34) + dX.ToString(nbfi) + Chr(34) + b)
			sw.WriteLine(a + werkName + c + "ID_GEO1_YBAHN, " + Chr(34) + dY.ToString(nbfi) + Chr(34) + b)
			sw.WriteLine(a + werkName + c + "ID_GEO1_ZBAHN, " + Chr(34) + dZ.ToString(nbfi) + Chr(34) + b)
		End If

		' ProzessRichtung 0 places the work at NullpunktKoordinaten in X and Y, with Z 0. The path
		' is Koordinaten2 relative to that zero point in X and Y, with the zero point's Z, and all
		' values are rounded to 3 decimals.
		If myElektrodenDaten.ProzessRichtung = 0 Then
			Dim Px As Double = Math.Round(myElektrodenDaten.Koordinaten2.X - myElektrodenDaten.NullpunktKoordinaten.X, 3)
			Dim Py As Double = Math.Round(myElektrodenDaten.Koordinaten2.Y - myElektrodenDaten.NullpunktKoordinaten.Y, 3)
			Dim Pz As Double = Math.Round(myElektrodenDaten.NullpunktKoordinaten.Z, 3)
			Dim dX As Double = Math.Round(myElektrodenDaten.NullpunktKoordinaten.X, 3)
			Dim dY As Double = Math.Round(myElektrodenDaten.NullpunktKoordinaten.Y, 3)
			Dim dZ As Double = 0
			Dim dZSichereH As Double

			' The start point Z is 0 with a safe height, otherwise Koordinaten2.Z.
			If (edmLink_Configuration.globalConfigVisionOs2.VerwendeSichereHoehe = True) Then
				dZSichereH = 0
			Else
				dZSichereH = Math.Round(myElektrodenDaten.Koordinaten2.Z, 3)
			End If

			' With a safe height the path Z is lowered by it. NullpunktKoordinaten (100, 50, 20),
			' Koordinaten2 (110, 45, -3) and SichereHoehe 30 give path 10, -5, -10 and start Z 0.
			' Without a safe height the path Z is 20 and the start Z is -3.
			If edmLink_Configuration.globalConfigVisionOs2.VerwendeSichereHoehe = True Then
				Pz = Pz - edmLink_Configuration.globalConfigVisionOs2.SichereHoehe
			End If

			sw.WriteLine(werkName + "=" + Chr(34) + myElektrodenDaten.Name + edmLink_Configuration.globalConfigVisionOs2.NamenZusatzWork_Trennung + pID.ToString(nbfi) + Chr(34) + NamenZusatzEnde)
			sw.WriteLine("ok = JE_Create(WORK, je_piece, je_grp, " + werkName + ")")
			sw.WriteLine(a + werkName + c + "ID_POSX, " + Chr(34) + dX.ToString(nbfi) + Chr(34) + b)
			sw.WriteLine(a + werkName + c + "ID_POSY, " + Chr(34) + dY.ToString(nbfi) + Chr(34) + b)
			sw.WriteLine(a + werkName + c + "ID_POSZ, " + Chr(34) + dZ.ToString(nbfi) + Chr(34) + b) 'Nur firt wenn sichere Hohe verwendet wird
			sw.WriteLine(a + werkName + c + "ID_ROTATION, " + Chr(34) + myElektrodenDaten.Winkel.Endwinkel.ToString(nbfi) + Chr(34) + b)
			sw.WriteLine(a + werkName + c + "ID_AUTO_BATH, " + Chr(34) + "T" + Chr(34) + b)
			sw.WriteLine(a + werkName + c + "ID_AUTO_VAL, " + Chr(34) + "40" + Chr(34) + b)
			sw.WriteLine(a + werkName + c + "ID_AUTO_REF, " + Chr(34) + edmLink_Configuration.globalConfigVisionOs2.ID_AUTO_REF.ToString(nbfi) + Chr(34) + b)
			sw.WriteLine("'")
			sw.WriteLine("'start point")
			sw.WriteLine("ok = JE_CreateStartPoint(Work, " + Chr(34) + "StartPoint" + Chr(34) + ", je_piece, je_grp, " + werkName + ")")
			sw.WriteLine("ok = JE_AttribObject(Work, SetAttr, je_piece, je_grp, " + werkName + ", Null, ID_STP, " + Chr(34) + "StartPoint" + Chr(34) + ", je_dim)")
			sw.WriteLine("ok = JE_AttribObject(Work, SetAttr, je_piece, je_grp, " + werkName + ", Null, ID_STPMODE, c_work, je_dim)")
			sw.WriteLine("ok = JE_AttribObject(STARTPOINT, SetAttr, je_piece, je_grp, " + werkName + ", " + Chr(34) + "StartPoint" + Chr(34) + ", ID_POSX, " + Chr(34) + "0" + Chr(34) + ", je_dim)")
			sw.WriteLine("ok = JE_AttribObject(STARTPOINT, SetAttr, je_piece, je_grp, " + werkName + ", " + Chr(34) + "StartPoint" + Chr(34) + ", ID_POSY, " + Chr(34) + "0" + Chr(34) + " , je_dim)")
			sw.WriteLine("ok = JE_AttribObject(STARTPOINT, SetAttr, je_piece, je_grp, " + werkName + ", " + Chr(34) + "StartPoint" + Chr(34) + " , ID_POSZ, " + Chr(34) + dZSichereH.ToString(nbfi) + Chr(34) + ", je_dim)")
			sw.WriteLine("'")
			sw.WriteLine("'tools")
			sw.WriteLine(a + werkName + c + "ID_THREAD, " + Chr(34) + myElektrodenDaten.Name + Chr(34) + b)
			sw.WriteLine(a + werkName + c + "ID_GEO1_TIPOBAHN, " + Chr(34) + "2" + Chr(34) + b)
			sw.WriteLine(a + werkName + c + "ID_GEO1_XBAHN, " + Chr(34) + Px.ToString(nbfi) + Chr(34) + b)
			sw.WriteLine(a + werkName + c + "ID_GEO1_YBAHN, " + Chr(34) + Py.ToString(nbfi) + Chr(34) + b)
			sw.WriteLine(a + werkName + c + "ID_GEO1_ZBAHN, " + Chr(34) + Pz.ToString(nbfi) + Chr(34) + b)
		End If

		' From here on the lines are the same for every ProzessRichtung: fixed orbit and form
		' settings plus the two mapped values FormSitz and ID_KupplG0_Umd1_Form2.
		sw.WriteLine("'")
		sw.WriteLine("'Kreis-Zylinder")
		sw.WriteLine("'aktivierung")
		sw.WriteLine(a + werkName + c + "ID_GEO2_PLA, " + Chr(34) + "T" + Chr(34) + b)
		sw.WriteLine(a + werkName + c + "ID_GEO2_TPLA, " + Chr(34) + "2" + Chr(34) + b)
		sw.WriteLine("'orbit")
		sw.WriteLine(a + werkName + c + "ID_GEO2_TORB, " + Chr(34) + "" + FormSitz + "" + Chr(34) + b)
		sw.WriteLine(a + werkName + c + "ID_GEO2_FORMA, " + Chr(34) + "1" + Chr(34) + b)
		sw.WriteLine(a + werkName + c + "ID_GEO2_CR0, " + Chr(34) + "0.000" + Chr(34) + b)
		sw.WriteLine(a + werkName + c + "ID_GEO2_CR1, " + Chr(34) + "" + ID_FiltroON0_OFF1_MO2_AVT3_MOSIM4 + "" + Chr(34) + b)
		sw.WriteLine(a + werkName + c + "ID_GEO2_ALFI, " + Chr(34) + "0.000" + Chr(34) + b)
		sw.WriteLine(a + werkName + c + "ID_GEO2_ALFF, " + Chr(34) + "360.000" + Chr(34) + b)
		sw.WriteLine("'")
		sw.WriteLine("'form")
		sw.WriteLine(a + werkName + c + "ID_GEO2_FORMASOTTO, " + Chr(34) + "" + ID_KupplG0_Umd1_Form2 + "" + Chr(34) + b)
		sw.WriteLine(a + werkName + c + "ID_GEO2_SFRAGGI, " + Chr(34) + "0.0" + Chr(34) + b)
		sw.WriteLine(a + werkName + c + "ID_GEO2_SH1, " + Chr(34) + "0" + Chr(34) + b)
		sw.WriteLine(a + werkName + c + "ID_GEO2_SH2, " + Chr(34) + "0.0" + Chr(34) + b)
		sw.WriteLine(a + werkName + c + "ID_GEO2_ALTRAC, " + Chr(34) + "0" + Chr(34) + b)

		sw.WriteLine(a + werkName + c + "ID_GEO2_FORMASOPRA, " + Chr(34) + "5" + Chr(34) + b) 'Immer als formsotto
		sw.WriteLine(a + werkName + c + "ID_GEO2_TALFA, " + Chr(34) + "45" + Chr(34) + b)
		sw.WriteLine(a + werkName + c + "ID_GEO2_TIPOTAFF, " + Chr(34) + "1" + Chr(34) + b) 'Immer als formsotto
		sw.WriteLine(a + werkName + c + "ID_GEO2_TIPOALL, " + Chr(34) + "1" + Chr(34) + b)
		sw.WriteLine(a + werkName + c + "ID_GEO2_TIPOMACRO, " + Chr(34) + "1" + Chr(34) + b)
		sw.WriteLine(a + werkName + c + "ID_GEO2_OFF, " + Chr(34) + "F" + Chr(34) + b)

		' Each work recreates je_q1 with the same name and parameters as the piece, then assigns
		' it.
		sw.WriteLine("ok = JE_CreateQuality(je_piece, " + Chr(34) + Qualität + Chr(34) + ", " + Chr(34) + ra.ToString(nbfi) + qualParmeter + Chr(34) + ", je_q1)")
		sw.WriteLine(a + werkName + c + "ID_QUALITY,  je_q1" + b)
		sw.WriteLine("End Sub")

	End Sub

	''' <summary>
	''' Schreibt zu beginn vor dem Schreiben der Files den AgieKopf und die Includes
	''' </summary>
	''' <param name="Werstueckmenge"></param>
	''' <param name="werkstueck"></param>
	''' <param name="sw"></param>
	''' <remarks></remarks>
	Private Sub erzeugeHeaderAgieVision(ByVal Werstueckmenge As Integer, ByVal werkstueck As Werkstueck, ByVal sw As System.IO.StreamWriter)
		' Only the include line is written; neither parameter changes the output.
		sw.WriteLine("'$Include " + Chr(34) + "jescript.sbh" + Chr(34))
		sw.WriteLine("")
	End Sub

	''' <summary>
	''' Writes the same two include lines that erzeugeEinSFUundSFR puts at the top of each SFU file.
	''' </summary>
	Private Sub erzeugeHeaderAgieVision_SFU(ByVal Werstueckmenge As Integer, ByVal werkstueck As Werkstueck, ByVal sw As System.IO.StreamWriter)
		sw.WriteLine("'$Include " + Chr(34) + "jescript.sbh" + Chr(34))
		sw.WriteLine("'$Include " + Chr(34) + "fascript.sbh" + Chr(34))
		sw.WriteLine("")
	End Sub

	''' <summary>
	''' Writes the SBL Sub Main. It initialises, sets generation attributes, creates the quality,
	''' calls WDef1, then one Pos sub per qualifying electrode, generates the imports and closes the
	''' piece. If JE_Initiate returns non-zero, the script stops.
	''' </summary>
	Private Sub erzeugeSubMain(ByVal myWerkstueckNeutralListe As List(Of Werkstueck), ByVal myDummyElektrodenNeutralListe As List(Of ElektrodenDaten), ByRef sw As System.IO.StreamWriter)

		Dim Qualität As String = Nothing
		Dim parts As Object() = Nothing

		' The quality is taken from the first electrode only, with the same field priority as the
		' other generators. An empty list throws here.
		If myDummyElektrodenNeutralListe(0).WorkTyp.schruppQualität <> "" Then
			parts = myDummyElektrodenNeutralListe(0).WorkTyp.schruppQualität.Split(New Char() {" "c})
			Qualität = myDummyElektrodenNeutralListe(0).WorkTyp.schruppQualität
		ElseIf myDummyElektrodenNeutralListe(0).WorkTyp.vorschlichtQualität <> "" Then
			parts = myDummyElektrodenNeutralListe(0).WorkTyp.vorschlichtQualität.Split(New Char() {" "c})
			Qualität = myDummyElektrodenNeutralListe(0).WorkTyp.vorschlichtQualität
		ElseIf myDummyElektrodenNeutralListe(0).WorkTyp.schlichtQualität <> "" Then
			parts = myDummyElektrodenNeutralListe(0).WorkTyp.schlichtQualität.Split(New Char() {" "c})
			Qualität = myDummyElektrodenNeutralListe(0).WorkTyp.schlichtQualität
		ElseIf myDummyElektrodenNeutralListe(0).WorkTyp.polishQualität <> "" Then
			parts = myDummyElektrodenNeutralListe(0).WorkTyp.polishQualität.Split(New Char() {" "c})
			Qualität = myDummyElektrodenNeutralListe(0).WorkTyp.polishQualität
		End If


		Dim ra As Double = 0.2
		Dim vdi As Double
		Try
			For Each item As String In parts
				If item.Contains("Ra") Then
					ra = Double.Parse(Replace(item, "Ra", "", , , CompareMethod.Binary), nbfi)
				End If
				If item.Contains("VDI") Then
					vdi = Double.Parse(Replace(item, "VDI", "", , , CompareMethod.Binary), nbfi)
				End If
			Next
		Catch ex As Exception

		End Try

		Dim qualParmeter As String = ",F,F,F,F,F" '35-40 = TRUE segura
		Dim Andeungszeichen As String = "[ooooo]"

		'Qualitätsnamen bauen
		Qualität = edmLink_Configuration.globalConfigVisionOs2.JE_CreateQualityNamenzusatz + " " + Qualität + Andeungszeichen

		Dim elenameLast As String = ""

		sw.WriteLine("")
		sw.WriteLine("Sub Main")
		sw.WriteLine("  ok = JE_Initiate")
		sw.WriteLine("  If (ok = 0) Then")
		sw.WriteLine("      ok = JE_GenerateAttrib(c_tecauto, c_tecauto_t)")
		sw.WriteLine("      ok = JE_GenerateAttrib(c_tecassign, c_tecass_fi)")
		sw.WriteLine("      ok = JE_GenerateAttrib(c_tecalert, c_tecalert_sea)")
		' je_q1 is created in Main before WDef1 runs; WDef1 and each Pos sub create it again with
		' identical arguments.
		sw.WriteLine("      ok = JE_CreateQuality(je_piece, " + Chr(34) + Qualität + Chr(34) + ", " + Chr(34) + ra.ToString(nbfi) + qualParmeter + Chr(34) + ", je_q1)")
		sw.WriteLine("      WDef1")

		' Uses the same counter rule as erzeugeSblFile, so each call matches a Pos sub name
		' defined there.
		Dim count = 1

		For Each ele As ElektrodenDaten In myDummyElektrodenNeutralListe
			If elenameLast = ele.Name Then
				count += 1
			Else
				count = 1
			End If
			' The check looks at AnzahlschlichtElektroden, AnzahlvorschlichtElektroden and
			' AnzahlschruppElektroden but not AnzahlPolishElektroden, matching erzeugeSblFile. An
			' electrode with only polish counts therefore gets neither a sub nor a call, yet still
			' advances the counter.
			If ele.WorkTyp.AnzahlschlichtElektroden > 0 Or ele.WorkTyp.AnzahlvorschlichtElektroden > 0 Or ele.WorkTyp.AnzahlschruppElektroden > 0 Then
				sw.WriteLine("      Pos" + count.ToString() + "_" + ele.Name)
			End If
			elenameLast = ele.Name
		Next

		sw.WriteLine("      ok = JE_GenerateImps(PIECE, je_piece, je_grp, NULL, ASDELETE, NULL)")
		sw.WriteLine("      ok = JE_GenerateImps(PIECE, je_piece, je_grp, NULL, ASAGIE, NULL)")
		sw.WriteLine("      ok = JE_ClosePiece(je_piecename)")
		sw.WriteLine("  Else")
		sw.WriteLine("      Stop")
		sw.WriteLine("  End If '(ok=0)")
		sw.WriteLine("End Sub")
	End Sub

	''' <summary>
	''' Writes &lt;folder of filename&gt;\&lt;eleNameFest&gt;.SFR with the version line and eleName
	''' as LONGNAME, so the fixed name EleNN carries the electrode's own name. An existing file is
	''' overwritten.
	''' </summary>
	Private Function erzeugeSFRFile(ByVal filename As String, ByVal eleName As String, ByVal eleNameFest As String) As System.IO.FileInfo

		Dim elektrodePfadName As String = System.IO.Path.GetDirectoryName(filename)
		Dim elektrodeDateiName As String = eleNameFest + ".SFR"

		Dim sw As New IO.StreamWriter(elektrodePfadName + "\" + elektrodeDateiName)

		sw.WriteLine("AGIE.VERSION 2,02.02.00")
		sw.WriteLine(".LONGNAME " + eleName + ";")

		sw.Close()

		Dim fi = New System.IO.FileInfo(elektrodePfadName + "\" + elektrodeDateiName)

		Return fi
	End Function

	''' <summary>
	''' erzeugt das SBL File mit der gesamten Workpiece Ordnung
	''' </summary>
	''' <param name="filename"></param>
	''' <param name="elektrodenListe"></param>
	''' <param name="myWerkstueckNeutralListe"></param>
	''' <returns></returns>
	''' <remarks></remarks>
	Private Function erzeugeSblFile(ByVal filename As String, ByVal elektrodenListe As List(Of ElektrodenDaten), ByVal myWerkstueckNeutralListe As List(Of Werkstueck)) As System.IO.FileInfo

		' Builds <folder>\<base>.SBL from filename, so C:\jobs\P1.xml gives C:\jobs\P1.SBL. It
		' writes the header, WDef1, the Pos subs and Sub Main, in that order.
		Dim elektrodePfadName As String = System.IO.Path.GetDirectoryName(filename)
		Dim elektrodeDateiName As String = System.IO.Path.GetFileNameWithoutExtension(filename) + ".SBL"
		Dim sw As New IO.StreamWriter(elektrodePfadName + "\" + elektrodeDateiName)
		' The Try/Finally closes the writer even when a step throws, for example on an empty
		' workpiece list. The exception still reaches the caller.
		Try

		'wird nur einmal benoetigt
		Dim WerkstueckMenge As Integer = 0

		Dim myExportElektrodenListe As List(Of ElektrodenDaten) = New List(Of ElektrodenDaten)

		'Elektrodenliste vorbereiten, Elektroden in die richtige Reihenfolge bringen
		For elektrodenIndex As Integer = 0 To elektrodenListe.Count - 1 Step 1
			myExportElektrodenListe.Add(elektrodenListe.Item(elektrodenIndex))
		Next

		' WerkstueckMenge stays 0, so only the first workpiece is written, and an empty list
		' throws.
		erzeugeHeaderAgieVision(WerkstueckMenge, myWerkstueckNeutralListe.Item(WerkstueckMenge), sw)

		erzeugeWerkstueckAgieVision(WerkstueckMenge, myWerkstueckNeutralListe.Item(WerkstueckMenge), myExportElektrodenListe.Item(0), sw)

		Dim count As Integer = 0
		Dim elenameLast As String = ""

		' count is 1 for the first electrode of each Name run and rises by one for each directly
		' following electrode with the same Name. A Name that reappears later starts at 1 again.
		For Each ele As ElektrodenDaten In myExportElektrodenListe

			If elenameLast = ele.Name Then
				count += 1
			Else
				count = 1
			End If

			If ele.WorkTyp.AnzahlschlichtElektroden > 0 Or ele.WorkTyp.AnzahlvorschlichtElektroden > 0 Or ele.WorkTyp.AnzahlschruppElektroden > 0 Then
				erzeugePositionenAgieVision(count, ele, myWerkstueckNeutralListe.Item(WerkstueckMenge), sw)
			End If
			elenameLast = ele.Name
		Next

		' Sub Main is written last, after every sub it calls has been defined.
		erzeugeSubMain(myWerkstueckNeutralListe, myExportElektrodenListe, sw)

		Finally
			sw.Close()
		End Try

		Dim fi = New System.IO.FileInfo(elektrodePfadName + "\" + elektrodeDateiName)

		Return fi
	End Function

	''' <summary>
	''' erzeugt die Dummy SFU und SFR Files und gibt eine Liste mit den FileInfos zuruck
	''' </summary>
	''' <returns></returns>
	Private Function erzeugeSFuSfrFile2(ByVal filename As String, ByVal elektrodenListe As List(Of ElektrodenDaten), ByVal myWerkstueckNeutralListe As List(Of Werkstueck)) As List(Of System.IO.FileInfo)

		' count numbers the families from 1 and becomes the NN in EleNN.
		Dim allFiles As List(Of System.IO.FileInfo) = New List(Of System.IO.FileInfo)
		Dim elektrodePfadName As String = System.IO.Path.GetDirectoryName(filename)

		'Die Dummy Elektroden dürfen pro ELektrodenFamilie keinen doppelten Eintrag haben
		Dim count As Integer = 1
		Dim eleNamneLast As String = Nothing

		For Each dummyEleDaten As ElektrodenDaten In elektrodenListe

			' Only consecutive duplicates are skipped: names A, A, B, A give Ele01 for A, Ele02
			' for B and Ele03 for A again. Because Nothing compares equal to "" in VB, an empty
			' first name produces no pair.
			If eleNamneLast <> dummyEleDaten.Name Then
				allFiles.AddRange(erzeugeEinSFUundSFR(elektrodePfadName, dummyEleDaten, count))
				count = count + 1
				eleNamneLast = dummyEleDaten.Name
			End If

		Next

		Return allFiles
	End Function

	''' <summary>
	''' Writes the SCS job that imports each electrode family and then the piece. The SBR and SCR
	''' stubs are written before it and come first in the returned list.
	''' </summary>
	Private Function erzeugeScsFile(ByVal filename As String, ByVal elektrodenListe As List(Of ElektrodenDaten), ByVal myWerkstueckNeutralListe As List(Of Werkstueck)) As List(Of System.IO.FileInfo)

		Dim allFiles As List(Of System.IO.FileInfo) = New List(Of System.IO.FileInfo)
		' Reading index 0 throws for an empty electrode list.
		Dim ele As ElektrodenDaten = elektrodenListe(0)

		Dim elektrodePfadName As String = System.IO.Path.GetDirectoryName(filename)
		' Quotes the folder path, doubles each backslash and adds a trailing pair, so folder
		' C:\jobs is written as "C:\\jobs\\" with the quotes.
		Dim elektrodePfadString As String = Chr(34) + System.IO.Path.GetDirectoryName(filename).Replace("\", "\\") + "\\" + Chr(34)
		Dim elektrodeDateiName As String = System.IO.Path.GetFileNameWithoutExtension(filename) + ".SCS"

		allFiles.AddRange(erzeugeSBRuScr(filename))

		Dim sw As New IO.StreamWriter(elektrodePfadName + "\" + elektrodeDateiName)

		sw.WriteLine("' *************************************************")
		sw.WriteLine("' SBL&SFU import into AGIE control unit")
		sw.WriteLine("' Job name:" + System.IO.Path.GetFileNameWithoutExtension(filename) + ".scs")
		' The timestamp from stezeDatumUndZeit appears only in this comment line of the script.
		sw.WriteLine("' Job created :" + stezeDatumUndZeit())
		sw.WriteLine("' *************************************************")
		sw.WriteLine("")

		sw.WriteLine("'$include " + Chr(34) + "scs.sbh" + Chr(34))
		sw.WriteLine("")
		sw.WriteLine("Dim var_return As String")
		sw.WriteLine("")
		sw.WriteLine("Sub Main")
		sw.WriteLine("")
		sw.WriteLine(" ok=SCS_Initiate")
		sw.WriteLine(" if (ok=0) then")
		Dim EleNameLast As String = Nothing


		' Uses the same consecutive-name rule as erzeugeSFuSfrFile2, so one block is written per
		' family. Each block imports the SFU under the electrode name, creates the FAMILY from p6,
		' then removes the imported SFU with VFS_DeepDelete.
		For Each ele2 As ElektrodenDaten In elektrodenListe
			If EleNameLast <> ele2.Name Then

				sw.WriteLine("'import electrode family")
				sw.WriteLine("   p5=" + Chr(34) + "\0" + Chr(34))
				sw.WriteLine("   p6=" + Chr(34) + "\0" + Chr(34))
				sw.WriteLine("   ok=VFS_Import(" + Chr(34) + "SFU" + Chr(34) + "," + elektrodePfadString + "," + Chr(34) + Chr(34) + ", " + Chr(34) + ele2.Name + Chr(34) + ",p5,p6," + Chr(34) + Chr(34) + ")")
				sw.WriteLine("   ok=LP_Create(FAMILY," + Chr(34) + ele2.Name + Chr(34) + ",p6,var_return)")

				sw.WriteLine("'delete SFU file from control unit because electrode family was already created")
				sw.WriteLine("   ok=VFS_DeepDelete(" + Chr(34) + "SFU" + Chr(34) + "," + Chr(34) + Chr(34) + ",p6," + Chr(34) + Chr(34) + ")")


				EleNameLast = ele2.Name
			End If
		Next

		' After all families, the SBL is imported under the base file name, created as PIECE and
		' removed the same way.
		sw.WriteLine("   p5=" + Chr(34) + "\0" + Chr(34))
		sw.WriteLine("   p6=" + Chr(34) + "\0" + Chr(34))
		sw.WriteLine("   ok=VFS_Import(" + Chr(34) + "SBL" + Chr(34) + "," + elektrodePfadString + "," + Chr(34) + Chr(34) + ", " + Chr(34) + System.IO.Path.GetFileNameWithoutExtension(filename) + Chr(34) + ",p5,p6," + Chr(34) + Chr(34) + ")")
		sw.WriteLine("   ok=LP_Create(PIECE," + Chr(34) + System.IO.Path.GetFileNameWithoutExtension(filename) + Chr(34) + ",p6,var_return)")
		sw.WriteLine("   ok=VFS_DeepDelete(" + Chr(34) + "SBL" + Chr(34) + "," + Chr(34) + Chr(34) + ",p6," + Chr(34) + Chr(34) + ")")
		sw.WriteLine(" Else")
		sw.WriteLine("   Stop")
		sw.WriteLine(" End If")
		sw.WriteLine("End sub")


		sw.Close()

		allFiles.Add(New System.IO.FileInfo(elektrodePfadName + "\" + elektrodeDateiName))

		Return allFiles
	End Function

	''' <summary>
	''' Writes &lt;base&gt;.SBR and &lt;base&gt;.SCR in the folder of filename, each holding the
	''' version line and the base name as LONGNAME, and returns them in that order.
	''' </summary>
	Private Function erzeugeSBRuScr(ByVal filename As String) As List(Of System.IO.FileInfo)
		Dim allFiles As List(Of System.IO.FileInfo) = New List(Of System.IO.FileInfo)
		Dim elektrodePfadName As String = System.IO.Path.GetDirectoryName(filename)
		Dim eleNameOhrneEndung = System.IO.Path.GetFileNameWithoutExtension(filename)
		Dim elektrodeDateiNameSBR As String = eleNameOhrneEndung + ".SBR"
		Dim elektrodeDateiNameSCR As String = eleNameOhrneEndung + ".SCR"
		Dim sw As New IO.StreamWriter(elektrodePfadName + "\" + elektrodeDateiNameSBR)
		Dim sw2 As New IO.StreamWriter(elektrodePfadName + "\" + elektrodeDateiNameSCR)

		sw.WriteLine("AGIE.VERSION 2,02.02.00;")
		sw.WriteLine(".LONGNAME " + eleNameOhrneEndung + ";")
		sw.Close()
		allFiles.Add(New System.IO.FileInfo(elektrodePfadName + "\" + elektrodeDateiNameSBR))

		sw2.WriteLine("AGIE.VERSION 2,02.02.00;")
		sw2.WriteLine(".LONGNAME " + eleNameOhrneEndung + ";")
		sw2.Close()
		allFiles.Add(New System.IO.FileInfo(elektrodePfadName + "\" + elektrodeDateiNameSCR))

		Return allFiles
	End Function

	''' <summary>
	''' Day, month and hour have no leading zeros and the hour runs from 0 to 23. The ':' is
	''' replaced by the current culture's time separator.
	''' </summary>
	Private Function stezeDatumUndZeit() As String
		Dim zeit As String
		zeit = Date.Now.ToString("d.M.yyyy H:m:s")
		Return zeit
	End Function

	''' <summary>
	''' Returns a new list with the electrodes in the same order and leaves the input list
	''' unchanged.
	''' </summary>
	Private Function erzeugeExportElektrodenListe(ByVal elektrodenListe As List(Of ElektrodenDaten)) As List(Of ElektrodenDaten)
		Dim exportElektrodenListe As List(Of ElektrodenDaten) = New List(Of ElektrodenDaten)

		For elektrodenIndex As Integer = 0 To elektrodenListe.Count - 1 Step 1
			exportElektrodenListe.Add(elektrodenListe.Item(elektrodenIndex))
		Next

		Return exportElektrodenListe
	End Function

	''' <summary>
	''' Writes one family: EleNN.SFR through erzeugeSFRFile, then EleNN.SFU with a virtual and a
	''' real entry sub per electrode of each stage, plus a Sub Main that calls them. It returns the
	''' SFR FileInfo, then the SFU FileInfo. count gives NN at least two digits, so 3 gives Ele03.
	''' </summary>
	Private Function erzeugeEinSFUundSFR(ByVal filePath2 As String, ByVal dummyEleDaten As ElektrodenDaten, ByVal count As Integer) As List(Of System.IO.FileInfo)

		Dim eleNamefest = "Ele" + count.ToString("D2")
		Dim filename As String = filePath2 + "\" + eleNamefest + ".SFU"
		Dim FamZaehler As Integer = 1
		Dim ReellZaehler As Integer = 1
		Dim allFiles As List(Of System.IO.FileInfo) = New List(Of System.IO.FileInfo)
		' The SFR path is taken from the SFU path, so both files land in the same folder.
		allFiles.Add(erzeugeSFRFile(filename, dummyEleDaten.Name, eleNamefest))

		Dim Alleilen As List(Of String) = New List(Of String)

		Alleilen.Add("'$Include " + Chr(34) + "jescript.sbh" + Chr(34))
		Alleilen.Add("'$Include " + Chr(34) + "fascript.sbh" + Chr(34))
		Alleilen.Add(" ")

		' ArbeitsschrittZaehler numbers only the stages that have electrodes and is written as
		' IDVU_FASE. Arbschrittzaehler2 numbers electrodes within a stage and is written as
		' IDVU_PASSO. FamZaehler and ReellZaehler rise together once per electrode across all
		' stages. So 2 schrupp, 0 vorschlicht and 1 schlicht electrodes give V1 (FASE 1, PASSO 1),
		' V2 (1, 2) and V3 (2, 1).
		Dim ArbeitsschrittZaehler As Integer = 0
		Dim Arbschrittzaehler2 As Integer = 1
		Dim ArbeitsschrittIsSet As Boolean = False 'damit Arbeitsschrittzaehler 2 mal geschrieben wird

		' The flag lets the stage number rise only on the first electrode of a stage. It is
		' cleared after each loop, so the next non-empty stage gets the next number.
		For i As Integer = 1 To dummyEleDaten.WorkTyp.AnzahlschruppElektroden Step 1
			If Not ArbeitsschrittIsSet Then
				ArbeitsschrittZaehler = ArbeitsschrittZaehler + 1
			End If
			ArbeitsschrittIsSet = True
			macheFamEintrag(Alleilen, FamZaehler, Arbschrittzaehler2, ArbeitsschrittZaehler, dummyEleDaten.Untermass.schruppen, dummyEleDaten.Material)
			macheReelerEintrag(Alleilen, FamZaehler, ReellZaehler, count, dummyEleDaten.Untermass.schruppen, dummyEleDaten.MagazinNr)
			ReellZaehler = ReellZaehler + 1
			FamZaehler = FamZaehler + 1
			Arbschrittzaehler2 = Arbschrittzaehler2 + 1
			' The counter advances after the real entry is written, so the first electrode of an
			' export uses magazine position 1.
			MagNrZaehler += 1
		Next
		ArbeitsschrittIsSet = False

		' The in-stage counter restarts only after a stage that had electrodes; after an empty
		' stage it is already 1.
		If dummyEleDaten.WorkTyp.AnzahlschruppElektroden > 0 Then
			Arbschrittzaehler2 = 1
		End If

		' The vorschlicht, schlicht and polish loops repeat the same pattern, each with its own
		' Untermass value.
		For i As Integer = 1 To dummyEleDaten.WorkTyp.AnzahlvorschlichtElektroden Step 1
			If Not ArbeitsschrittIsSet Then
				ArbeitsschrittZaehler = ArbeitsschrittZaehler + 1
			End If
			ArbeitsschrittIsSet = True
			macheFamEintrag(Alleilen, FamZaehler, Arbschrittzaehler2, ArbeitsschrittZaehler, dummyEleDaten.Untermass.vorschlichten, dummyEleDaten.Material)
			macheReelerEintrag(Alleilen, FamZaehler, ReellZaehler, count, dummyEleDaten.Untermass.vorschlichten, dummyEleDaten.MagazinNr)
			ReellZaehler = ReellZaehler + 1
			FamZaehler = FamZaehler + 1
			Arbschrittzaehler2 = Arbschrittzaehler2 + 1
			MagNrZaehler += 1
		Next

		ArbeitsschrittIsSet = False

		If dummyEleDaten.WorkTyp.AnzahlvorschlichtElektroden > 0 Then
			Arbschrittzaehler2 = 1
		End If

		For i As Integer = 1 To dummyEleDaten.WorkTyp.AnzahlschlichtElektroden Step 1
			If Not ArbeitsschrittIsSet Then
				ArbeitsschrittZaehler = ArbeitsschrittZaehler + 1
			End If
			ArbeitsschrittIsSet = True
			macheFamEintrag(Alleilen, FamZaehler, Arbschrittzaehler2, ArbeitsschrittZaehler, dummyEleDaten.Untermass.schlichten, dummyEleDaten.Material)
			macheReelerEintrag(Alleilen, FamZaehler, ReellZaehler, count, dummyEleDaten.Untermass.schlichten, dummyEleDaten.MagazinNr)
			ReellZaehler = ReellZaehler + 1
			FamZaehler = FamZaehler + 1
			Arbschrittzaehler2 = Arbschrittzaehler2 + 1
			MagNrZaehler += 1
		Next

		ArbeitsschrittIsSet = False

		If dummyEleDaten.WorkTyp.AnzahlschlichtElektroden > 0 Then
			Arbschrittzaehler2 = 1
		End If

		For i As Integer = 1 To dummyEleDaten.WorkTyp.AnzahlPolishElektroden Step 1
			If Not ArbeitsschrittIsSet Then
				ArbeitsschrittZaehler = ArbeitsschrittZaehler + 1
			End If
			ArbeitsschrittIsSet = True
			macheFamEintrag(Alleilen, FamZaehler, Arbschrittzaehler2, ArbeitsschrittZaehler, dummyEleDaten.Untermass.polish, dummyEleDaten.Material)
			macheReelerEintrag(Alleilen, FamZaehler, ReellZaehler, count, dummyEleDaten.Untermass.polish, dummyEleDaten.MagazinNr)
			ReellZaehler = ReellZaehler + 1
			FamZaehler = FamZaehler + 1
			Arbschrittzaehler2 = Arbschrittzaehler2 + 1
			MagNrZaehler += 1
		Next
		ArbeitsschrittIsSet = False


		' Main is appended after all FAM subs, and its V/R numbering must follow FamZaehler and
		' ReellZaehler above.
		erzeugeSubMain(Alleilen, eleNamefest, dummyEleDaten)

		' WriteAllLines creates or overwrites the SFU file in one step, after all lines are
		' collected.
		System.IO.File.WriteAllLines(filename, Alleilen)

		allFiles.Add(New System.IO.FileInfo(filename))

		Return allFiles

	End Function


	''' <summary>
	''' Macht einen Familien Eintrag
	''' </summary>
	''' <param name="alleZeilen"></param>
	''' <param name="FamZaehler"></param>
	''' <param name="count">Arbeitsschrittzähler</param>
	''' <param name="Typ"></param>
	''' <param name="Untermass"></param>
	''' <remarks></remarks>
	Private Sub macheFamEintrag(ByVal alleZeilen As List(Of String), ByVal FamZaehler As Integer, ByVal count As Integer, ByVal Typ As Integer, ByVal Untermass As Double, ByVal material As String)

		' Writes Sub FAM_V<n>, which creates virtual electrode V<n> in family "$" and sets its
		' material, stage number (Typ), step within the stage (count) and undersize.
		Dim a As String = "ok = FAM_AttribObject(VIRTUAL_UTE, SETATTR, " + Chr(34) + "V" + FamZaehler.ToString(nbfi) + Chr(34) + "," + Chr(34) + "$" + Chr(34) + ", "
		Dim b As String = " , je_dim)"
		Dim PositionsZaehler As Integer = count
		'Logik scheint falsch, hier wird statt der position ID der Arbeitsschrittzähler gebraucht
		Dim materialdummyList As New List(Of String)
		' The material is looked up by exact match in the configured EdmMaterial list and written
		' 1-based with four digits, so the third entry gives "0003". An unknown material falls
		' back to 1.
		Dim material_EDM As Integer = edmLink_Configuration.globalConfigVisionOs2.EdmMaterial.ToList.IndexOf(material) + 1
		If material_EDM = 0 Then
			material_EDM = 1
		End If

		alleZeilen.Add("Sub FAM_V" + FamZaehler.ToString(nbfi))
		alleZeilen.Add("ok = FAM_CREATE(VIRTUAL_UTE, " + Chr(34) + "V" + FamZaehler.ToString(nbfi) + Chr(34) + "," + Chr(34) + "$" + Chr(34) + ")")
		alleZeilen.Add(a + "IDVU_MATERIALE, " + Chr(34) + material_EDM.ToString("0000") + Chr(34) + b)
		alleZeilen.Add(a + "IDVU_FASE, " + Chr(34) + Typ.ToString(nbfi) + Chr(34) + b)
		alleZeilen.Add(a + "IDVU_PASSO, " + Chr(34) + PositionsZaehler.ToString(nbfi) + Chr(34) + b)
		alleZeilen.Add(a + "IDVU_SOTTOMISURA, " + Chr(34) + Untermass.ToString(nbfi) + Chr(34) + b)
		alleZeilen.Add("End Sub")
		alleZeilen.Add("")

	End Sub

	''' <summary>
	''' Writes Sub FAM_V&lt;n&gt;_R&lt;m&gt;, which creates real electrode R&lt;m&gt; under
	''' V&lt;n&gt; with the configured ELW_Magazin, a magazine position and the undersize.
	''' </summary>
	Private Sub macheReelerEintrag(ByVal alleZeilen As List(Of String), ByVal FamZaehler As Integer, ByVal ReellZaehler As Integer, ByVal count As Integer, ByVal Untermass As Double, ByVal magNr As Integer)

		Dim a As String = "ok = FAM_AttribObject(REAL_UTE, SETATTR," + Chr(34) + "V" + FamZaehler.ToString(nbfi) + Chr(34) + "," + Chr(34) + "R" + ReellZaehler.ToString(nbfi) + Chr(34) + ", "
		Dim b As String = " , je_dim)"

		alleZeilen.Add("Sub FAM_V" + FamZaehler.ToString(nbfi) + "_R" + ReellZaehler.ToString(nbfi))
		alleZeilen.Add("ok = FAM_CREATE(REAL_UTE, " + Chr(34) + "V" + FamZaehler.ToString(nbfi) + Chr(34) + "," + Chr(34) + "R" + ReellZaehler.ToString(nbfi) + Chr(34) + ")")
		alleZeilen.Add(a + "IDRU_DESTIN, " + Chr(34) + "1" + Chr(34) + b)
		alleZeilen.Add(a + "IDRU_CAMBIO, " + Chr(34) + edmLink_Configuration.globalConfigVisionOs2.ELW_Magazin.ToString(nbfi) + Chr(34) + b)
		' With AutoMagazinNummer the shared MagNrZaehler is written; otherwise the electrode's own
		' MagazinNr is used.
		If edmLink_Configuration.globalConfigVisionOs2.AutoMagazinNummer = True Then
			alleZeilen.Add(a + "IDRU_POSMAG, " + Chr(34) + MagNrZaehler.ToString(nbfi) + Chr(34) + b) 'Magazin nummer ist ein Auto zahler? eleCount
		End If
		If edmLink_Configuration.globalConfigVisionOs2.AutoMagazinNummer = False Then
			alleZeilen.Add(a + "IDRU_POSMAG, " + Chr(34) + magNr.ToString(nbfi) + Chr(34) + b) 'Magazin nummer ist ein Auto zahler? eleCount
		End If

		alleZeilen.Add(a + "IDRU_LOCAZ, " + Chr(34) + "3" + Chr(34) + b)
		alleZeilen.Add(a + "IDRU_SOTTOMIREAL, " + Chr(34) + Untermass.ToString(nbfi) + Chr(34) + b)
		alleZeilen.Add("End Sub")
		alleZeilen.Add("")
	End Sub

	''' <summary>
	''' Writes the SFU Sub Main. It initialises and sets the family name, projected area, family
	''' type, undersize subtype and form. It then calls each FAM_V and FAM_V_R sub in stage order
	''' and closes, with no Else branch.
	''' </summary>
	Private Sub erzeugeSubMain(ByVal alleZeilen As List(Of String), ByVal filename As String, ByVal dummyEleDaten As ElektrodenDaten)

		Dim arbeitsSchritteZahl = 1
		Dim reelleElektrodeZahl As Integer = 1
		' Projektionsflaeche is scaled by 0.01, so 250 becomes 2.5.
		Dim projektionsFlaeche As Double = dummyEleDaten.Projektionsflaeche * 0.01
		Dim i As String = "      ok = FAM_AttribObject(FAMIGLIA, SETATTR, " + Chr(34) + "$" + Chr(34) + "," + Chr(34) + "$" + Chr(34) + ", "
		Dim d As String = " , je_dim)"
		' Auslenkung is matched exactly against these six names, and an unknown value is treated
		' as index 1.
		Dim FamilyTyp As Integer = New List(Of String) From {"ohne", "Spiral", "Symm. Rechteck", "Symm. Form", "Asymetrisch", "Equidistant"}.IndexOf(dummyEleDaten.Auslenkung)
		Dim FamilsoT As String

		If FamilyTyp = -1 Then
			FamilyTyp = 1
		End If

		' VB's + with a Double and a String converts the string to Double and adds, so FamilsoT is
		' FamilyTyp plus 1 as text. Index 1 gives "2" and index 5 gives "6".
		FamilsoT = 1.0 + FamilyTyp.ToString(nbfi)
		Dim ID_KupplG0_Umd1_Form2 As String = ""
		' Index 2 writes IDF_FORMA "2", indexes 1, 3, 4 and 5 write "1", and index 0 leaves it
		' empty.
		If FamilyTyp = 1 Then
			ID_KupplG0_Umd1_Form2 = "1"
		ElseIf FamilyTyp = 2 Then
			ID_KupplG0_Umd1_Form2 = "2"
		ElseIf FamilyTyp = 3 Then
			ID_KupplG0_Umd1_Form2 = "1"
		ElseIf FamilyTyp = 4 Then
			ID_KupplG0_Umd1_Form2 = "1"
		ElseIf FamilyTyp = 5 Then
			ID_KupplG0_Umd1_Form2 = "1"
		ElseIf FamilyTyp = 6 Then
			ID_KupplG0_Umd1_Form2 = "1"
		End If
		'auslenkung
		'			ID_KupplG0_Umd1_Form2
		'ohne 		0
		'Spiral		1
		'Symm. Rechteck	2
		'Symm. Form	3
		'Asymetrisch	4
		'Equidistant	5
		'familytype == subtype undersize

		alleZeilen.Add("")
		alleZeilen.Add("Sub Main")
		alleZeilen.Add("  ok = FAM_Initiate")
		alleZeilen.Add("  If (ok = 0) Then")

		alleZeilen.Add(i + "IDF_NAMEFAM, " + Chr(34) + dummyEleDaten.Name + Chr(34) + d)
		alleZeilen.Add(i + "IDF_SUPFRO, " + Chr(34) + projektionsFlaeche.ToString(nbfi) + Chr(34) + d)
		alleZeilen.Add(i + "IDF_TIPOFAM, " + Chr(34) + "1" + Chr(34) + d)
		alleZeilen.Add(i + "IDF_TIPOSOTT, " + Chr(34) + FamilsoT + Chr(34) + d)

		alleZeilen.Add(i + "IDF_FORMA, " + Chr(34) + ID_KupplG0_Umd1_Form2 + Chr(34) + d)


		' The calls use running counters in stage order. FamZaehler and ReellZaehler in
		' erzeugeEinSFUundSFR also start at 1 and rise once per electrode in the same order, so
		' each call reaches a defined sub: 3 electrodes give FAM_V1, FAM_V1_R1 up to FAM_V3,
		' FAM_V3_R3.
		For i2 As Integer = 1 To dummyEleDaten.WorkTyp.AnzahlschruppElektroden Step 1
			alleZeilen.Add("      FAM_V" + arbeitsSchritteZahl.ToString(nbfi))
			alleZeilen.Add("      FAM_V" + arbeitsSchritteZahl.ToString(nbfi) + "_R" + reelleElektrodeZahl.ToString(nbfi))
			reelleElektrodeZahl = reelleElektrodeZahl + 1
			arbeitsSchritteZahl = arbeitsSchritteZahl + 1
		Next
		For i2 As Integer = 1 To dummyEleDaten.WorkTyp.AnzahlvorschlichtElektroden Step 1
			alleZeilen.Add("      FAM_V" + arbeitsSchritteZahl.ToString(nbfi))
			alleZeilen.Add("      FAM_V" + arbeitsSchritteZahl.ToString(nbfi) + "_R" + reelleElektrodeZahl.ToString(nbfi))
			reelleElektrodeZahl = reelleElektrodeZahl + 1
			arbeitsSchritteZahl = arbeitsSchritteZahl + 1
		Next
		For i2 As Integer = 1 To dummyEleDaten.WorkTyp.AnzahlschlichtElektroden Step 1
			alleZeilen.Add("      FAM_V" + arbeitsSchritteZahl.ToString(nbfi))
			alleZeilen.Add("      FAM_V" + arbeitsSchritteZahl.ToString(nbfi) + "_R" + reelleElektrodeZahl.ToString(nbfi))
			reelleElektrodeZahl = reelleElektrodeZahl + 1
			arbeitsSchritteZahl = arbeitsSchritteZahl + 1
		Next
		For i2 As Integer = 1 To dummyEleDaten.WorkTyp.AnzahlPolishElektroden Step 1
			alleZeilen.Add("      FAM_V" + arbeitsSchritteZahl.ToString(nbfi))
			alleZeilen.Add("      FAM_V" + arbeitsSchritteZahl.ToString(nbfi) + "_R" + reelleElektrodeZahl.ToString(nbfi))
			reelleElektrodeZahl = reelleElektrodeZahl + 1
			arbeitsSchritteZahl = arbeitsSchritteZahl + 1
		Next
		alleZeilen.Add("      ok = FAM_Close")
		alleZeilen.Add("  End If '(ok=0)")
		alleZeilen.Add("End Sub")

	End Sub
End Class
