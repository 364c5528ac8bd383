' Writes the files an AGIE Vision EDM control imports for one job: an SBL script that defines the
' workpiece and one machining position per electrode, one SFR and one SFU file per electrode
' family, SBR and SCR files, and an SCS script that imports the SFU and SBL files. exportierePP
' reads the Vision configuration first, because every writer reads globalConfigVision. It then
' calls the writers in a fixed order and collects their FileInfo results. The SBL writer, the
' SFU/SFR writer and the SCS writer each walk the electrode list by runs of equal names, so the
' generated sub names and import calls line up. The two erzeugeSubMain overloads write the Main
' routine of the SBL and of the SFU respectively.
Imports System.Math
Imports System.IO
Imports EDM_Datenmodell.Functions
Imports EDM_Datenmodell.VisiXML
Imports edmLink_Configuration
Public Class agie_vision2_pp
    Implements EDM_PP

    ''' <summary>
    ''' Format provider for every number this class writes or parses. New NumberFormatInfo instances
    ''' use a period as the number decimal separator, so the output does not depend on the machine
    ''' culture.
    ''' </summary>
    Private nbfi As New System.Globalization.NumberFormatInfo

    Sub New()
        ' Only currency formatting reads this separator, and no formatting call in this class uses
        ' a currency format, so the numbers keep the period.
        nbfi.CurrencyDecimalSeparator = ","
    End Sub

    ''' <summary>
    ''' Entry point of EDM_PP. It returns the generated files in this order: SBL, then SFR and SFU
    ''' for each electrode family, then SBR, SCR and SCS. It returns an empty list when no file name
    ''' is given.
    ''' </summary>
    Public Function exportierePP(elektrodenListe As List(Of ElektrodenDaten), myWerkstueckNeutralListe As List(Of Werkstueck), filename As String) As List(Of System.IO.FileInfo) Implements EDM_PP.exportierePP

        ' Loads the globalConfigVision settings. The name suffixes, the quality prefix and the
        ' material list used by the writers below all come from it, so this call must come first.
        ConfigReaderWirterEdmLink.readConfig(GetType(globalConfigVision))
        Dim myElektrodenExportListe As List(Of ElektrodenDaten)

        Dim myCAD_Files As New List(Of FileInfo)

        ' In Visual Basic a string compared with Nothing is treated as an empty string, so both
        ' Nothing and "" skip the export and produce an empty result.
        If filename <> Nothing Then
            ' The output folder receives the full file name as given, and the output file receives
            ' only its base name.
            myEnvrionment.AusgabeOrdner = filename
            myEnvrionment.AusgabeDatei = Path.GetFileNameWithoutExtension(filename)

            Dim myDummyElektrodenNeutralListe As New List(Of ElektrodenDaten)

            myElektrodenExportListe = erzeugeExportElektrodenListe(elektrodenListe)

            ' The SBL writer indexes the first workpiece and the first electrode, so both lists
            ' need at least one entry or the export throws here.
            myCAD_Files.Add(erzeugeSblFile(filename, elektrodenListe, myWerkstueckNeutralListe))
            myCAD_Files.AddRange(erzeugeSFuSfrFile2(filename, elektrodenListe, myWerkstueckNeutralListe))

            myCAD_Files.AddRange(erzeugeScsFile(filename, elektrodenListe, myWerkstueckNeutralListe))
        End If

        Return myCAD_Files
    End Function


    ''' <summary>
    ''' Writes the script sub WDef1, which sets the workpiece attributes: name, material, size,
    ''' retract height, origin position and a quality taken from the given electrode. Sub Main in
    ''' the SBL calls WDef1 before any position sub.
    ''' </summary>
    Private Sub erzeugeWerkstueckAgieVision(ByVal pID As Integer, ByRef myWorkpiec As Werkstueck, ByRef myElektrodenDaten As ElektrodenDaten, ByRef sw As StreamWriter)

        Dim quali As String = Nothing
        Dim qualis As Object() = Nothing
        ' Takes the first non-empty quality in the order roughing, pre-finishing, finishing,
        ' polishing. The whole text is kept for the quality name, and its space-separated tokens
        ' are scanned for values.
        If myElektrodenDaten.WorkTyp.schruppQualität <> "" Then
            qualis = myElektrodenDaten.WorkTyp.schruppQualität.Split(CChar(" "))
            quali = myElektrodenDaten.WorkTyp.schruppQualität
        ElseIf myElektrodenDaten.WorkTyp.vorschlichtQualität <> "" Then
            qualis = myElektrodenDaten.WorkTyp.vorschlichtQualität.Split(CChar(" "))
            quali = myElektrodenDaten.WorkTyp.vorschlichtQualität
        ElseIf myElektrodenDaten.WorkTyp.schlichtQualität <> "" Then
            qualis = myElektrodenDaten.WorkTyp.schlichtQualität.Split(CChar(" "))
            quali = myElektrodenDaten.WorkTyp.schlichtQualität
        ElseIf myElektrodenDaten.WorkTyp.polishQualität <> "" Then
            qualis = myElektrodenDaten.WorkTyp.polishQualität.Split(CChar(" "))
            quali = myElektrodenDaten.WorkTyp.polishQualität
        End If

        Dim rauhtiefe As Double = 0.2
        Dim vdi As Double = 3

        ' If all four qualities are empty, qualis stays Nothing and the loop throws at once. A
        ' token that fails to parse also ends the loop. In both cases the catch keeps the values
        ' reached so far, starting from 0.2 and 3.
        Try
            For Each q As String In qualis
                ' Example: "Ra0.8 VDI18" splits into "Ra0.8" and "VDI18", which gives rauhtiefe
                ' 0.8 and vdi 18.
                If q.Contains("Ra") Then
                    rauhtiefe = Double.Parse(Replace(q, "Ra", ""), nbfi)
                End If
                If q.Contains("VDI") Then
                    vdi = Double.Parse(Replace(q, "VDI", ""), nbfi)
                End If
            Next
        Catch ex As Exception

        End Try

        ' startKreis is appended to the roughness value in the JE_CreateQuality argument, and
        ' aktivBahn is appended to the quality name.
        Dim startKreis As String = ",F,F,F,F,F"
        Dim aktivBahn As String = "[ooooo]"

        ' The quality name is the configured prefix, then the chosen quality text, then "[ooooo]".
        ' An empty or missing quality adds nothing between the prefix and the brackets.
        quali = globalConfigVision.JE_CreateQualityNamenzusatz & quali & aktivBahn


        '$ (0)   Name 
        '$ (1)   Section ording number 
        '$ (2)   Material number 
        '$ (3)   Height 
        '$ (4)   Longitude 
        '$ (5)   Latitude 
        '$ (6)   Fixture type 
        '$ (7)   Retract Z coordinate 
        '$ (8)   X position of the bath 
        '$ (9)   Y position of the bath 
        '$ (10)   Z position of the bath 
        '$ (11)  3 D bath rotation 
        '$ (12)  Starting point X coordinate   
        '$ (13)  Starting point Y coordinate   
        '$ (14)  Starting point Z coordinate   
        '$ (15)  Base surface
        '$ (16)  Value of the base surface 
        '$ (17)  Type vertex position mode 
        '$ (18)  Offset position coordinate X
        '$ (19)  Offset position coordinate Y 
        '$ (20)  Offset position coordinate Z 
        '$ (21)  Type vertex rotation mode 
        '$ (22)  Angular rotation 
        '$ (23)  Coordinate X of vertex n.1 
        '$ (24)  Coordinate Y of vertex n.1 
        '$ (25)  Type of vertex n.1 
        '$ (26)  Quality associated to vertex n.1 
        '$ (27)  Coordinate X of vertex n.2 
        '$ (28)  Coordinate Y of vertex n.2 
        '$ (29)  Type of vertex n.2 
        '$ (30)  Quality associated to vertex n.2 
        '$ (31)  Coordinate X of vertex n.3 
        '$ (32)  Coordinate Y of vertex n.3 
        '$ (33)  Type of vertex n.3 
        '$ (34)  Quality associated to vertex n.3 
        '$ (35)  Coordinate X of vertex n.4 
        '$ (36)  Coordinate Y of vertex n.4 
        '$ (37)  Type of vertex n.4 
        '$ (38)  Quality associated to vertex n.4 
        '$ (39)  Coordinate X of vertex n.5 
        '$ (40)  Coordinate Y of vertex n.5 
        '$ (41)  Quality associated to vertex n.5 
        '$ (42)  Type of vertex n.5 
        '$ (43)  Boundary quality 
        '$ (44)  Exclusion type (grid) 
        '$ (45)  Quality measuring tactile sensor 
        '$ (46)  Strategy quality measuring 
        '$ (47)  Quality measuring laser-optic sensor 
        '$ (48)  Strategy quality measuring 
        '$ (49)  Quality measuring probe 
        '$ (50)  Strategy quality measuring 

        Dim x As String = "ok = JE_AttribObject(PIECE, SETATTR, je_piece, je_grp, NULL, NULL, "
        Dim y As String = " , je_dim)"
        Dim z As Integer = CInt(myWorkpiec.Material)
        ' Each edge length is the sum of the absolute corner coordinates. This equals the span
        ' when the corners lie on opposite sides of zero: X corners at -50 and 50 give a length of
        ' 100.
        Dim len As Double = Abs(myWorkpiec.Koordinaten1.X) + Abs(myWorkpiec.Koordinaten2.X)
        Dim width As Double = Abs(myWorkpiec.Koordinaten1.Y) + Abs(myWorkpiec.Koordinaten2.Y)
        Dim hei As Double = Abs(myWorkpiec.Koordinaten1.Z) + Abs(myWorkpiec.Koordinaten2.Z)

        ' Every JE_AttribObject line below is the prefix x, then an attribute id and a quoted
        ' value, then the suffix y.
        sw.WriteLine("Sub WDef1")

        sw.WriteLine(x & "ID_NOMEOBJ, """ & myWorkpiec.Name & """" & y)
        ' The material number is padded to four digits, so 2 is written as "0002".
        sw.WriteLine(x & "ID_MATERIAL, """ & z.ToString("0000", nbfi) & """" & y)
        sw.WriteLine(x & "ID_HEIGHT, """ & hei.ToString(nbfi) & """" & y)
        sw.WriteLine(x & "ID_DIML, """ & len.ToString(nbfi) & """" & y)
        sw.WriteLine(x & "ID_DIMB, """ & width.ToString(nbfi) & """" & y)
        sw.WriteLine(x & "ID_TYPERETP, ""2""" & y)
        ' The retract height is 20 above the electrode start Z. A start Z of 5 writes "25".
        sw.WriteLine(x & "ID_VALRETP, """ & (20 + myElektrodenDaten.StartKoordinaten.Z).ToString(nbfi) & """" & y)
        sw.WriteLine(x & "ID_POSX, ""0""" & y)
        sw.WriteLine(x & "ID_POSY, ""0""" & y)
        sw.WriteLine(x & "ID_POSZ, ""0""" & y)
        sw.WriteLine(x & "ID_ROTATION, ""0""" & y)
        ' The offset position is the first workpiece corner, while the piece origin above is
        ' written as 0, 0, 0.
        sw.WriteLine(x & "ID_POSPOSX, """ & myWorkpiec.Koordinaten1.X.ToString(nbfi) & """" & y)
        sw.WriteLine(x & "ID_POSPOSY, """ & myWorkpiec.Koordinaten1.Y.ToString(nbfi) & """" & y)
        sw.WriteLine(x & "ID_POSPOSZ, """ & myWorkpiec.Koordinaten1.Z.ToString(nbfi) & """" & y)
        ' The quality object je_q1 must be created before ID_QUALITY refers to it on the next
        ' line.
        sw.WriteLine("ok = JE_CreateQuality(je_piece, """ & quali & """, """ & rauhtiefe.ToString(nbfi) & startKreis & """, je_q1)")
        sw.WriteLine(x & "ID_QUALITY,  je_q1" & y)
        sw.WriteLine(x & "ID_WSTRSTR, ""1""" & y)
        sw.WriteLine(x & "ID_STATEGY, ""K""" & y)
        sw.WriteLine("End Sub")
    End Sub


    ''' <summary>
    ''' Writes one script sub named Pos&lt;pID&gt;_&lt;electrode name&gt; that creates a WORK object
    ''' for the electrode. It sets the position, start point and path vector according to the
    ''' flushing direction, then the orbit and form attributes and a quality. Sub Main in the SBL
    ''' calls the sub by the same name.
    ''' </summary>
    Private Sub erzeugePositionenAgieVision(ByVal pID As Integer, ByRef myElektrodenDaten As ElektrodenDaten, ByRef myWorkpiec As Werkstueck, ByRef sw As StreamWriter)

        Dim quali As String = Nothing
        Dim qualis As Object() = Nothing
        If myElektrodenDaten.WorkTyp.schruppQualität <> "" Then
            qualis = myElektrodenDaten.WorkTyp.schruppQualität.Split(CChar(" "))
            quali = myElektrodenDaten.WorkTyp.schruppQualität
        ElseIf myElektrodenDaten.WorkTyp.vorschlichtQualität <> "" Then
            qualis = myElektrodenDaten.WorkTyp.vorschlichtQualität.Split(CChar(" "))
            quali = myElektrodenDaten.WorkTyp.vorschlichtQualität
        ElseIf myElektrodenDaten.WorkTyp.schlichtQualität <> "" Then
            qualis = myElektrodenDaten.WorkTyp.schlichtQualität.Split(CChar(" "))
            quali = myElektrodenDaten.WorkTyp.schlichtQualität
        ElseIf myElektrodenDaten.WorkTyp.polishQualität <> "" Then
            qualis = myElektrodenDaten.WorkTyp.polishQualität.Split(CChar(" "))
            quali = myElektrodenDaten.WorkTyp.polishQualität
        End If

        Dim rauhtiefe As Double = 0.2
        Dim vdi As Double = 3

        Try
            For Each q As String In qualis
                If q.Contains("Ra") Then
                    rauhtiefe = Double.Parse(Replace(q, "Ra", ""), nbfi)
                End If
                If q.Contains("VDI") Then
                    vdi = Double.Parse(Replace(q, "VDI", ""), nbfi)
                End If
            Next
        Catch ex As Exception

        End Try

        Dim startKreis As String = ",F,F,F,F,F"
        Dim aktivBahn As String = "[ooooo]"

        quali = globalConfigVision.JE_CreateQualityNamenzusatz & quali & aktivBahn

        Dim x As String = "ok = JE_AttribObject(WORK, SETATTR, je_piece, je_grp, "
        Dim y As String = " , je_dim)"
        Dim workName As String = "arbname"

        Dim noOfBearbeitungen As Integer

        noOfBearbeitungen = myElektrodenDaten.WorkTyp.AnzahlschruppElektroden
        noOfBearbeitungen = myElektrodenDaten.WorkTyp.AnzahlvorschlichtElektroden
        noOfBearbeitungen = myElektrodenDaten.WorkTyp.AnzahlschlichtElektroden
        noOfBearbeitungen = myElektrodenDaten.WorkTyp.AnzahlPolishElektroden

        Dim bewegung As String
        Dim famId As String
        Dim helikal As String

        'familienbewegung
        Dim extra As String = ", NULL, "
        ' The orbit type is the position of the electrode's Auslenkung text in this list. "ohne"
        ' gives 0, "Spiral" gives 1, and "Equidistant" gives 5.
        Dim moves As List(Of String) = New List(Of String) From {"ohne", "Spiral", "Symm. Rechteck", "Symm. Form", "Asymetrisch", "Equidistant"}

        Dim famTypeValue As Integer = moves.IndexOf(myElektrodenDaten.Auslenkung)
        ' Text that is not in the list falls back to 1, the same value as "Spiral".
        If famTypeValue = -1 Then famTypeValue = 1

        bewegung = famTypeValue.ToString(nbfi)
        famId = famTypeValue.ToString
        helikal = "0"


        sw.WriteLine("")
        ' The sub name must match the call written by the SBL erzeugeSubMain, which builds the
        ' same "Pos" & count & "_" & name text.
        sw.WriteLine("Sub Pos" & pID.ToString(nbfi) & "_" & myElektrodenDaten.Name)
        sw.WriteLine("'")
        sw.WriteLine("'Bearbeitungsposition" & pID.ToString(nbfi))
        sw.WriteLine("'")

        Dim worknameZusatz As String = ""
        ' When enabled, the configured end suffix is concatenated in the script onto the work
        ' name, for example arbname="E1" & separator & "2" followed by +"suffix".
        If globalConfigVision.NamenZusatzEndeErzeugen Then
            worknameZusatz = "+""" & globalConfigVision.NamenZusatzEnde & """"
        End If

        ' Flushing-direction case: the work and start point sit at the first electrode corner, and
        ' the path vector runs from the second corner to the first.
        If myElektrodenDaten.ProzessRichtung = ProzessRichtung_Enum.prImSpülstrom Then

            ' Example: corners (10, 0, 5) and (10, 0, -15) give the path vector (0, 0, 20).
            Dim diffx3 As Double = myElektrodenDaten.Koordinaten1.X - myElektrodenDaten.Koordinaten2.X
            Dim diffy3 As Double = myElektrodenDaten.Koordinaten1.Y - myElektrodenDaten.Koordinaten2.Y
            Dim diffz3 As Double = myElektrodenDaten.Koordinaten1.Z - myElektrodenDaten.Koordinaten2.Z

            Dim startx As Double = myElektrodenDaten.Koordinaten1.X
            Dim starty As Double = myElektrodenDaten.Koordinaten1.Y
            Dim startz As Double = myElektrodenDaten.Koordinaten1.Z

            sw.WriteLine(workName & "=""" & myElektrodenDaten.Name & globalConfigVision.NamenZusatzWork_Trennung & pID.ToString(nbfi) & """" & worknameZusatz)
            sw.WriteLine("ok = JE_Create(WORK, je_piece, je_grp, " & workName & ")")
            sw.WriteLine(x & workName & extra & "ID_POSX, """ & startx.ToString(nbfi) & """" & y)
            sw.WriteLine(x & workName & extra & "ID_POSY, """ & starty.ToString(nbfi) & """" & y)
            sw.WriteLine(x & workName & extra & "ID_POSZ, """ & startz.ToString(nbfi) & """" & y)
            sw.WriteLine(x & workName & extra & "ID_ROTATION, """ & myElektrodenDaten.Winkel.Endwinkel.ToString(nbfi) & """" & y)

            sw.WriteLine(x & workName & extra & "ID_AUTO_BATH, ""T""" & y)
            sw.WriteLine(x & workName & extra & "ID_AUTO_VAL, ""40""" & y)
            sw.WriteLine(x & workName & extra & "ID_AUTO_REF, ""2""" & y)
            sw.WriteLine("'")
            sw.WriteLine("'start point")
            sw.WriteLine("ok = JE_CreateStartPoint(Work, ""StartPoint"", je_piece, je_grp, " & workName & ")")
            sw.WriteLine("ok = JE_AttribObject(Work, SetAttr, je_piece, je_grp, " & workName & ", Null, ID_STP, ""StartPoint"", je_dim)")
            sw.WriteLine("ok = JE_AttribObject(Work, SetAttr, je_piece, je_grp, " & workName & ", Null, ID_STPMODE, c_work, je_dim)")

            sw.WriteLine("ok = JE_AttribObject(STARTPOINT, SetAttr, je_piece, je_grp, " & workName & ", ""StartPoint"", ID_POSX, """ & startx.ToString(nbfi) & """, je_dim)")
            sw.WriteLine("ok = JE_AttribObject(STARTPOINT, SetAttr, je_piece, je_grp, " & workName & ", ""StartPoint"", ID_POSY, """ & starty.ToString(nbfi) & """ , je_dim)")
            sw.WriteLine("ok = JE_AttribObject(STARTPOINT, SetAttr, je_piece, je_grp, " & workName & ", ""StartPoint"" , ID_POSZ, """ & startz.ToString(nbfi) & """, je_dim)")
            sw.WriteLine("'")
            sw.WriteLine("'tools")
            sw.WriteLine(x & workName & extra & "ID_THREAD, """ & myElektrodenDaten.Name & """" & y)
            sw.WriteLine(x & workName & extra & "ID_GEO1_TIPOBAHN, ""2""" & y)
            sw.WriteLine(x & workName & extra & "ID_GEO1_XBAHN, """ & diffx3.ToString(nbfi) & """" & y)
            sw.WriteLine(x & workName & extra & "ID_GEO1_YBAHN, """ & diffy3.ToString(nbfi) & """" & y)
            sw.WriteLine(x & workName & extra & "ID_GEO1_ZBAHN, """ & diffz3.ToString(nbfi) & """" & y)


        End If 'im spülstrom


        ' Counter-flushing case: the work sits at the zero point in X and Y with Z at 0. The start
        ' point is (0, 0, second corner Z). All values are rounded to three decimals.
        If myElektrodenDaten.ProzessRichtung = ProzessRichtung_Enum.prGegenSpülstrom Then

            ' The X and Y path components are measured from the zero point to the second corner.
            ' The Z component is the zero point Z itself, not a difference.
            Dim diffx3 As Double = Round(myElektrodenDaten.Koordinaten2.X - myElektrodenDaten.NullpunktKoordinaten.X, 3)
            Dim diffy3 As Double = Round(myElektrodenDaten.Koordinaten2.Y - myElektrodenDaten.NullpunktKoordinaten.Y, 3)
            Dim diffz3 As Double = Round(myElektrodenDaten.NullpunktKoordinaten.Z, 3)

            Dim startpX As Double = Round(myElektrodenDaten.NullpunktKoordinaten.X, 3)
            Dim startpY As Double = Round(myElektrodenDaten.NullpunktKoordinaten.Y, 3)
            Dim startX As Double = 0
            Dim startZ As Double = Round(myElektrodenDaten.Koordinaten2.Z, 3)

            sw.WriteLine(workName & "=""" & myElektrodenDaten.Name & globalConfigVision.NamenZusatzWork_Trennung & pID.ToString(nbfi) & """" & worknameZusatz)

            sw.WriteLine("ok = JE_Create(WORK, je_piece, je_grp, " & workName & ")")
            sw.WriteLine(x & workName & extra & "ID_POSX, """ & startpX.ToString(nbfi) & """" & y)
            sw.WriteLine(x & workName & extra & "ID_POSY, """ & startpY.ToString(nbfi) & """" & y)
            ' startX is always 0 here, so the work Z position is 0.
            sw.WriteLine(x & workName & extra & "ID_POSZ, """ & startX.ToString(nbfi) & """" & y)
            sw.WriteLine(x & workName & extra & "ID_ROTATION, """ & myElektrodenDaten.Winkel.Endwinkel.ToString(nbfi) & """" & y)
            sw.WriteLine(x & workName & extra & "ID_AUTO_BATH, ""T""" & y)
            sw.WriteLine(x & workName & extra & "ID_AUTO_VAL, ""40""" & y)
            sw.WriteLine(x & workName & extra & "ID_AUTO_REF, ""2""" & y)
            sw.WriteLine("'")
            sw.WriteLine("'start point")
            sw.WriteLine("ok = JE_CreateStartPoint(Work, ""StartPoint"", je_piece, je_grp, " & workName & ")")
            sw.WriteLine("ok = JE_AttribObject(Work, SetAttr, je_piece, je_grp, " & workName & ", Null, ID_STP, ""StartPoint"", je_dim)")

            sw.WriteLine("ok = JE_AttribObject(Work, SetAttr, je_piece, je_grp, " & workName & ", Null, ID_STPMODE, c_work, je_dim)")
            sw.WriteLine("ok = JE_AttribObject(STARTPOINT, SetAttr, je_piece, je_grp, " & workName & ", ""StartPoint"", ID_POSX, ""0"", je_dim)")
            sw.WriteLine("ok = JE_AttribObject(STARTPOINT, SetAttr, je_piece, je_grp, " & workName & ", ""StartPoint"", ID_POSY, ""0"" , je_dim)")

            sw.WriteLine("ok = JE_AttribObject(STARTPOINT, SetAttr, je_piece, je_grp, " & workName & ", ""StartPoint"" , ID_POSZ, """ & startZ.ToString(nbfi) & """, je_dim)")
            sw.WriteLine("'")
            sw.WriteLine("'tools")
            sw.WriteLine(x & workName & extra & "ID_THREAD, """ & myElektrodenDaten.Name & """" & y)
            sw.WriteLine(x & workName & extra & "ID_GEO1_TIPOBAHN, ""2""" & y)
            sw.WriteLine(x & workName & extra & "ID_GEO1_XBAHN, """ & diffx3.ToString(nbfi) & """" & y)
            sw.WriteLine(x & workName & extra & "ID_GEO1_YBAHN, """ & diffy3.ToString(nbfi) & """" & y)
            sw.WriteLine(x & workName & extra & "ID_GEO1_ZBAHN, """ & diffz3.ToString(nbfi) & """" & y)
        End If 'gegen spülstrom (typ=0)
        ' This block runs for every electrode, including one whose flushing direction matches
        ' neither branch above. In that case no WORK was created for arbname in this sub.
        sw.WriteLine("'")
        sw.WriteLine("'Kreis-Zylinder")
        sw.WriteLine("'aktivierung")
        sw.WriteLine(x & workName & extra & "ID_GEO2_PLA, ""T""" & y)
        sw.WriteLine(x & workName & extra & "ID_GEO2_TPLA, ""2""" & y)
        sw.WriteLine("'orbit")
        ' The same list index goes to ID_GEO2_TORB here and to ID_GEO2_FORMASOTTO below. A value
        ' of "ohne" writes 0.
        sw.WriteLine(x & workName & extra & "ID_GEO2_TORB, """ & famId & """" & y) 'darf nur werte von 1 bis class info min.excc.value haben
        sw.WriteLine(x & workName & extra & "ID_GEO2_FORMA, ""1""" & y)

        sw.WriteLine(x & workName & extra & "ID_GEO2_CR0, ""0.000""" & y)
        sw.WriteLine(x & workName & extra & "ID_GEO2_CR1, """ & helikal & """" & y)

        sw.WriteLine(x & workName & extra & "ID_GEO2_ALFI, ""0.000""" & y)
        sw.WriteLine(x & workName & extra & "ID_GEO2_ALFF, ""360.000""" & y)

        sw.WriteLine("'")
        sw.WriteLine("'form")
        sw.WriteLine(x & workName & extra & "ID_GEO2_FORMASOTTO, """ & bewegung & """" & y)
        sw.WriteLine(x & workName & extra & "ID_GEO2_SFRAGGI, ""0.0""" & y)
        sw.WriteLine(x & workName & extra & "ID_GEO2_SH1, ""0""" & y)
        sw.WriteLine(x & workName & extra & "ID_GEO2_SH2, ""0.0""" & y)
        sw.WriteLine(x & workName & extra & "ID_GEO2_ALTRAC, ""0""" & y)


        sw.WriteLine(x & workName & extra & "ID_GEO2_FORMASOPRA, ""5""" & y)
        sw.WriteLine(x & workName & extra & "ID_GEO2_TALFA, ""45""" & y)
        sw.WriteLine(x & workName & extra & "ID_GEO2_TIPOTAFF, ""1""" & y)
        sw.WriteLine(x & workName & extra & "ID_GEO2_TIPOALL, ""1""" & y)
        sw.WriteLine(x & workName & extra & "ID_GEO2_TIPOMACRO, ""1""" & y)
        sw.WriteLine(x & workName & extra & "ID_GEO2_OFF, ""F""" & y)


        ' Each position creates its own quality object je_q1 from the electrode's own quality
        ' values, instead of reusing the one made in Main.
        sw.WriteLine("ok = JE_CreateQuality(je_piece, """ & quali & """, """ & rauhtiefe.ToString(nbfi) & startKreis & """, je_q1)")
        sw.WriteLine(x & workName & extra & "ID_QUALITY,  je_q1" & y)

        sw.WriteLine("End Sub")

    End Sub

    ''' <summary>
    ''' Writes only the include line that makes the JE_ script functions available. The count and
    ''' workpiece parameters are not read.
    ''' </summary>
    Private Sub erzeugeHeaderAgieVision(ByVal Werstueckmenge As Integer, ByVal werkstueck As Werkstueck, ByVal sw As StreamWriter)

        sw.WriteLine("'$Include ""jescript.sbh""")
        sw.WriteLine("")

    End Sub

    ''' <summary>
    ''' Same header as above, plus the include for the FAM_ family functions that SFU scripts call.
    ''' </summary>
    Private Sub erzeugeHeaderAgieVision_SFU(ByVal Werstueckmenge As Integer, ByVal werkstueck As Werkstueck, ByVal sw As StreamWriter)

        sw.WriteLine("'$Include ""jescript.sbh""")
        sw.WriteLine("'$Include ""fascript.sbh""")
        sw.WriteLine("")

    End Sub

#Region "sbl"

    ''' <summary>
    ''' Writes Sub Main of the SBL. It initialises the JE session, creates a quality, calls WDef1
    ''' and then one Pos sub per machined electrode, and finally generates and closes the piece. The
    ''' control stops if initialisation does not return 0.
    ''' </summary>
    Private Sub erzeugeSubMain(myWerkstueckNeutralListe As List(Of Werkstueck), myDummyElektrodenNeutralListe As List(Of ElektrodenDaten), ByRef sw As StreamWriter)

        Dim quali As String = Nothing
        Dim qualis As Object() = Nothing
        ' The global quality comes from the first electrode only, so an empty list throws here.
        If myDummyElektrodenNeutralListe(0).WorkTyp.schruppQualität <> "" Then
            qualis = myDummyElektrodenNeutralListe(0).WorkTyp.schruppQualität.Split(CChar(" "))
            quali = myDummyElektrodenNeutralListe(0).WorkTyp.schruppQualität
        ElseIf myDummyElektrodenNeutralListe(0).WorkTyp.vorschlichtQualität <> "" Then
            qualis = myDummyElektrodenNeutralListe(0).WorkTyp.vorschlichtQualität.Split(CChar(" "))
            quali = myDummyElektrodenNeutralListe(0).WorkTyp.vorschlichtQualität
        ElseIf myDummyElektrodenNeutralListe(0).WorkTyp.schlichtQualität <> "" Then
            qualis = myDummyElektrodenNeutralListe(0).WorkTyp.schlichtQualität.Split(CChar(" "))
            quali = myDummyElektrodenNeutralListe(0).WorkTyp.schlichtQualität
        ElseIf myDummyElektrodenNeutralListe(0).WorkTyp.polishQualität <> "" Then
            qualis = myDummyElektrodenNeutralListe(0).WorkTyp.polishQualität.Split(CChar(" "))
            quali = myDummyElektrodenNeutralListe(0).WorkTyp.polishQualität
        End If

        Dim rauhtiefe As Double = 0.2
        Dim vdi As Double = 3

        Try
            For Each q As String In qualis
                If q.Contains("Ra") Then
                    rauhtiefe = Double.Parse(Replace(q, "Ra", ""), nbfi)
                End If
                If q.Contains("VDI") Then
                    vdi = Double.Parse(Replace(q, "VDI", ""), nbfi)
                End If
            Next
        Catch ex As Exception

        End Try

        Dim startKreis As String = ",F,F,F,F,F"
        Dim aktivBahn As String = "[ooooo]"

        quali = globalConfigVision.JE_CreateQualityNamenzusatz & quali & aktivBahn

        Dim oldEleName As String = ""

        sw.WriteLine("")
        sw.WriteLine("Sub Main")

        ' Every following call is guarded by the result of JE_Initiate. A non-zero value reaches
        ' Stop and runs nothing else.
        sw.WriteLine("  ok = JE_Initiate")
        sw.WriteLine("  If (ok = 0) Then")
        sw.WriteLine("      ok = JE_GenerateAttrib(c_tecauto, c_tecauto_t)")
        sw.WriteLine("      ok = JE_GenerateAttrib(c_tecassign, c_tecass_fi)")
        sw.WriteLine("      ok = JE_GenerateAttrib(c_tecalert, c_tecalert_sea)")
        sw.WriteLine("      ok = JE_CreateQuality(je_piece, """ & quali & """, """ & rauhtiefe.ToString(nbfi) & startKreis & """, je_q1)")
        sw.WriteLine("      WDef1")

        ' The counting and the filter below must stay the same as the loop in erzeugeSblFile, or
        ' Main calls a Pos sub that was never written.
        Dim posCount As Integer = 1

        For Each el In myDummyElektrodenNeutralListe

            ' Equal adjacent names count up and a new name restarts at 1. E1, E1, E2 calls
            ' Pos1_E1, Pos2_E1 and Pos1_E2.
            If oldEleName = el.Name Then
                posCount += 1
            Else
                posCount = 1
            End If

            ' Polishing counts are not tested. An electrode with only polishing electrodes gets no
            ' Pos call, and erzeugeSblFile writes no Pos sub for it either.
            If el.WorkTyp.AnzahlschlichtElektroden > 0 Or el.WorkTyp.AnzahlvorschlichtElektroden > 0 Or el.WorkTyp.AnzahlschruppElektroden > 0 Then
                sw.WriteLine("      Pos" & posCount.ToString(nbfi) & "_" & el.Name)
            End If
            oldEleName = el.Name

        Next

        ' The ASDELETE generation runs before the ASAGIE generation, and both run before the piece
        ' is closed.
        sw.WriteLine("      ok = JE_GenerateImps(PIECE, je_piece, je_grp, NULL, ASDELETE, NULL)")
        sw.WriteLine("      ok = JE_GenerateImps(PIECE, je_piece, je_grp, NULL, ASAGIE, NULL)")
        sw.WriteLine("      ok = JE_ClosePiece(je_piecename)")
        sw.WriteLine("  Else")
        sw.WriteLine("      Stop")
        sw.WriteLine("  End If '(ok=0)")

        sw.WriteLine("End Sub")

    End Sub

    ''' <summary>
    ''' Writes an SFR file named after the fixed family name (e.g. Ele01.SFR) into the folder of the
    ''' given path. It holds a version line and the electrode's long name.
    ''' </summary>
    Private Function erzeugeSFRFile(ByVal filename As String, ByVal eleName As String, ByVal eleNameFest As String) As System.IO.FileInfo

        Dim myCAD_File As FileInfo
        Dim filePath As String = Path.GetDirectoryName(filename)
        Dim neuesFilename As String = eleNameFest & ".SFR"
        Dim sw As StreamWriter


        ' Only the directory of filename is used. The caller passes the SFU path, so the SFR lands
        ' next to the SFU.
        sw = New StreamWriter(filePath & "\" & neuesFilename)

        sw.WriteLine("AGIE.VERSION 2,02.02.00")
        sw.WriteLine(".LONGNAME " & eleName & ";")

        sw.Close()

        myCAD_File = New FileInfo(filePath & "\" & neuesFilename)

        Return myCAD_File


    End Function

    ''' <summary>
    ''' Writes the SBL script in a fixed order: header, WDef1, one Pos sub per machined electrode,
    ''' then Sub Main. All subs are defined before the Main that calls them.
    ''' </summary>
    Private Function erzeugeSblFile(filename As String, elektrodenListe As List(Of ElektrodenDaten), myWerkstueckNeutralListe As List(Of Werkstueck)) As FileInfo
        Dim filePath As String = Path.GetDirectoryName(filename)
        Dim neuesFilename As String = Path.GetFileNameWithoutExtension(filename) & ".SBL"
        Dim sw As StreamWriter
        Dim pieceCount As Integer = 0

        Dim myElektrodenNeutralListe As New List(Of ElektrodenDaten)

        sw = New StreamWriter(filePath & "\" & neuesFilename)
        ' The Finally block closes the writer even when a writer call throws, so the file handle
        ' is released before the exception leaves this method.
        Try

        For i As Integer = 0 To elektrodenListe.Count - 1
            myElektrodenNeutralListe.Add(elektrodenListe(i))
        Next


        ' pieceCount is never changed, so only the first workpiece is written, and WDef1 takes its
        ' quality from the first electrode.
        erzeugeHeaderAgieVision(pieceCount, myWerkstueckNeutralListe(pieceCount), sw)

        erzeugeWerkstueckAgieVision(pieceCount, myWerkstueckNeutralListe(pieceCount), myElektrodenNeutralListe(0), sw)

        ' posCount starts at 0 but is set to 1 on the first electrode, because its name differs
        ' from the initial empty oldEleName.
        Dim posCount As Integer = 0
        Dim oldEleName As String = ""

        ' Electrodes with the same name are expected to be adjacent. E1, E2, E1 would write
        ' Pos1_E1 twice.
        For Each el In myElektrodenNeutralListe

            If oldEleName = el.Name Then
                posCount += 1
            Else
                posCount = 1
            End If

            If el.WorkTyp.AnzahlschlichtElektroden > 0 Or el.WorkTyp.AnzahlvorschlichtElektroden > 0 Or el.WorkTyp.AnzahlschruppElektroden > 0 Then
                erzeugePositionenAgieVision(posCount, el, myWerkstueckNeutralListe(pieceCount), sw)
            End If

            oldEleName = el.Name
        Next

        ' Main is written last and receives the same list, so its Pos calls follow the same order
        ' and counts.
        erzeugeSubMain(myWerkstueckNeutralListe, myElektrodenNeutralListe, sw)

        Finally
            sw.Close()
        End Try

        ' The FileInfo is built after the writer is closed, so it describes the finished file.
        Return New FileInfo(filePath & "\" & neuesFilename)
    End Function

#End Region

#Region "sfrSfu"

    ''' <summary>
    ''' Writes one SFR and one SFU pair for each run of equal electrode names, numbered in order,
    ''' and returns all of them.
    ''' </summary>
    Private Function erzeugeSFuSfrFile2(ByVal filename As String, elektrodenListe As List(Of ElektrodenDaten), myWerkstueckNeutralListe As List(Of Werkstueck)) As List(Of System.IO.FileInfo)
        Dim ausgabeDateien As New List(Of FileInfo)
        Dim filePath As String = Path.GetDirectoryName(filename)
        Dim indexZaehler As Integer = 1
        Dim oldName As String = Nothing
        'für jede elektrode sbr und sfr erzeugen

        For Each el In elektrodenListe

            ' Only the first electrode of each name run is used, so its counts, undersizes and
            ' material stand for the whole family. The first family becomes Ele01, the second
            ' Ele02.
            If oldName <> el.Name Then
                'start neue sfr datei und cad datei Fam.
                ausgabeDateien.AddRange(erzeugeEinSFUundSFR(filePath, el, indexZaehler))
                indexZaehler += 1
                oldName = el.Name
            End If

        Next

        Return ausgabeDateien

    End Function
    ''' <summary>
    ''' Writes the SBR and SCR files, then the SCS job script. The script imports and creates each
    ''' electrode family from its SFU, then imports and creates the piece from the SBL, and deletes
    ''' each imported file after its object is created.
    ''' </summary>
    Private Function erzeugeScsFile(ByVal filename As String, elektrodenListe As List(Of ElektrodenDaten), myWerkstueckNeutralListe As List(Of Werkstueck)) As List(Of System.IO.FileInfo)
        Dim ausgabeDateien As New List(Of FileInfo)
        Dim Elektrode1 As ElektrodenDaten = elektrodenListe(0)
        Dim filePath As String = Path.GetDirectoryName(filename)
        ' The output folder is quoted with doubled backslashes and a trailing separator, for the
        ' script's string syntax: C:\out becomes "C:\\out\\".
        Dim centralfiles As String = """" & Path.GetDirectoryName(filename).Replace("\", "\\") & "\\" & """"
        Dim neuesFilename As String = Path.GetFileNameWithoutExtension(filename) & ".SCS"

        ausgabeDateien.AddRange(erzeugeSBRuScr(filename))

        Dim sw As New StreamWriter(filePath & "\" & neuesFilename)

        sw.WriteLine("' *************************************************")
        sw.WriteLine("' SBL&SFU import into AGIE control unit")
        sw.WriteLine("' Job name:" & Path.GetFileNameWithoutExtension(filename) & ".scs")
        ' The timestamp is informational and appears only in this comment line of the script.
        sw.WriteLine("' Job created :" & stezeDatumUndZeit())
        sw.WriteLine("' *************************************************")
        sw.WriteLine("")
        sw.WriteLine("'$include ""scs.sbh""")
        sw.WriteLine("")
        sw.WriteLine("Dim var_return As String")
        sw.WriteLine("")
        sw.WriteLine("Sub Main")
        sw.WriteLine("")
        sw.WriteLine(" ok=SCS_Initiate")
        sw.WriteLine(" if (ok=0) then")

        Dim oldName As String = Nothing
        ' Families are emitted by the same name-run rule as in erzeugeSFuSfrFile2, so the import
        ' order follows the EleNN numbering.
        For Each el In elektrodenListe

            If oldName <> el.Name Then
                sw.WriteLine("'import electrode family")
                sw.WriteLine("   p5=""\0""")
                sw.WriteLine("   p6=""\0""")
                ' The import is addressed by the electrode name, the same text written as
                ' .LONGNAME in that family's SFR file.
                sw.WriteLine("   ok=VFS_Import(""SFU""," & centralfiles & ",""" & "" & """, """ & el.Name & """,p5,p6,""" & "" & """)")
                sw.WriteLine("   ok=LP_Create(FAMILY,""" & el.Name & """,p6,var_return)")
                sw.WriteLine("'delete SFU file from control unit because electrode family was already created")
                ' The SFU import is removed once LP_Create has built the family, as the script's
                ' own comment line states.
                sw.WriteLine("   ok=VFS_DeepDelete(""SFU"",""""" & ",p6,"""")")

                oldName = el.Name
            End If
        Next

        sw.WriteLine("   p5=""\0""")
        sw.WriteLine("   p6=""\0""")
        ' The piece is imported under the job's base name, which is the base name of the SBL
        ' written by erzeugeSblFile.
        sw.WriteLine("   ok=VFS_Import(""SBL""," & centralfiles & ",""" & "" & """, """ & Path.GetFileNameWithoutExtension(filename) & """,p5,p6,""" & "" & """)")
        sw.WriteLine("   ok=LP_Create(PIECE,""" & Path.GetFileNameWithoutExtension(filename) & """,p6,var_return)")
        sw.WriteLine("   ok=VFS_DeepDelete(""SBL"",""""" & ",p6,"""")")
        sw.WriteLine(" Else")
        sw.WriteLine("   Stop")
        sw.WriteLine(" End If")
        sw.WriteLine("End sub")

        sw.Close()

        ausgabeDateien.Add(New System.IO.FileInfo(filePath & "\" & neuesFilename))

        Return ausgabeDateien

    End Function

    ''' <summary>
    ''' Writes the SBR and SCR files next to the job. Both hold the same version line and the job's
    ''' base name as .LONGNAME.
    ''' </summary>
    Private Function erzeugeSBRuScr(filename As String) As List(Of System.IO.FileInfo)
        Dim ausgabeListe As New List(Of FileInfo)
        Dim filePath As String = Path.GetDirectoryName(filename)
        Dim NameNur As String = Path.GetFileNameWithoutExtension(filename)
        Dim neuesFilename1 As String = NameNur & ".SBR"
        Dim neuesFilename2 As String = NameNur & ".SCR"

        Dim sw1 As StreamWriter
        Dim sw2 As StreamWriter

        sw1 = New StreamWriter(filePath & "\" & neuesFilename1)
        sw2 = New StreamWriter(filePath & "\" & neuesFilename2)

        sw1.WriteLine("AGIE.VERSION 2,02.02.00;")
        sw1.WriteLine(".LONGNAME " & NameNur & ";")

        ' Each writer is closed before its FileInfo is added, so the returned entries describe
        ' finished files.
        sw1.Close()
        ausgabeListe.Add(New System.IO.FileInfo(filePath & "\" & neuesFilename1))

        sw2.WriteLine("AGIE.VERSION 2,02.02.00;")
        sw2.WriteLine(".LONGNAME " & NameNur & ";")

        sw2.Close()

        ausgabeListe.Add(New System.IO.FileInfo(filePath & "\" & neuesFilename2))

        Return ausgabeListe

    End Function
#End Region

    ''' <summary>
    ''' Returns the local time without zero padding for day, month, hour, minute or second. Because
    ''' no format provider is passed, the colon follows the current culture's time separator.
    ''' </summary>
    Private Function stezeDatumUndZeit() As String

        Dim dateString As String = Date.Now.ToString("d.M.yyyy H:m:s")

        Return dateString

    End Function

    ''' <summary>
    ''' Returns a new list with the same entries in the same order. Adding or removing items on it
    ''' leaves the caller's list unchanged.
    ''' </summary>
    Private Function erzeugeExportElektrodenListe(elektrodenListe As List(Of ElektrodenDaten)) As List(Of ElektrodenDaten)

        Dim myElektrodenListe As New List(Of ElektrodenDaten)

        For i As Integer = 0 To elektrodenListe.Count - 1
            myElektrodenListe.Add(elektrodenListe(i))
        Next

        Return myElektrodenListe

    End Function

    ''' <summary>
    ''' Writes the SFR and SFU pair for one electrode family. The SFU holds a virtual and a real
    ''' tool sub for every electrode in every phase, followed by a Main that calls them in the same
    ''' order.
    ''' </summary>
    Private Function erzeugeEinSFUundSFR(ByVal filePath2 As String, dummyEleDaten As ElektrodenDaten, ByVal count As Integer) As List(Of System.IO.FileInfo)
        Dim ausgabeDateien As New List(Of FileInfo)
        ' The family number is padded to two digits: 3 gives Ele03, and 12 gives Ele12.
        Dim eleName As String = "Ele" & count.ToString("D2", nbfi)
        Dim neuesFilename As String = filePath2 & "\" & eleName & ".SFU"
        Dim zeilenString As List(Of String)
        Dim FamZähler As Integer = 1
        Dim RealZähler As Integer = 1
        'sfr zeilen erzeugen und gleich schreiben
        ausgabeDateien.Add(erzeugeSFRFile(neuesFilename, dummyEleDaten.Name, eleName))
        '-------------------------------
        'sfu erzeugen
        '---------------------------------
        zeilenString = New List(Of String)
        'header
        zeilenString.Add("'$Include ""jescript.sbh""")
        zeilenString.Add("'$Include ""fascript.sbh""")
        zeilenString.Add(" ")


        ' alleBewegungen is the ordinal of the phase among the phases that have electrodes.
        ' famName counts electrodes within a phase. FamZähler and RealZähler run across all
        ' phases.
        Dim alleBewegungen As Integer = 0
        Dim famName As Integer = 1

        Dim selberName As Boolean = False

        ' Example: 2 roughing, 0 pre-finishing and 1 finishing electrode give V1 (phase 1, step
        ' 1), V2 (phase 1, step 2) and V3 (phase 2, step 1), with reals R1 to R3.
        For fam = 1 To dummyEleDaten.WorkTyp.AnzahlschruppElektroden
            If selberName = False Then alleBewegungen += 1
            selberName = True
            macheFamEintrag(zeilenString, FamZähler, famName, alleBewegungen, dummyEleDaten.Untermass.schruppen, dummyEleDaten.Material)
            macheReelerEintrag(zeilenString, FamZähler, RealZähler, count, dummyEleDaten.Untermass.schruppen)

            RealZähler += 1
            FamZähler += 1
            famName += 1
        Next
        selberName = False
        ' The step counter restarts only after a phase that wrote entries. An empty phase leaves
        ' it unchanged, so the next phase still starts at 1.
        If dummyEleDaten.WorkTyp.AnzahlschruppElektroden > 0 Then famName = 1

        For fam = 1 To dummyEleDaten.WorkTyp.AnzahlvorschlichtElektroden
            If selberName = False Then alleBewegungen += 1
            selberName = True
            macheFamEintrag(zeilenString, FamZähler, famName, alleBewegungen, dummyEleDaten.Untermass.vorschlichten, dummyEleDaten.Material)
            macheReelerEintrag(zeilenString, FamZähler, RealZähler, count, dummyEleDaten.Untermass.vorschlichten)
            RealZähler += 1
            FamZähler += 1
            famName += 1
        Next
        selberName = False
        If dummyEleDaten.WorkTyp.AnzahlvorschlichtElektroden > 0 Then famName = 1

        For fam = 1 To dummyEleDaten.WorkTyp.AnzahlschlichtElektroden
            If selberName = False Then alleBewegungen += 1
            selberName = True
            macheFamEintrag(zeilenString, FamZähler, famName, alleBewegungen, dummyEleDaten.Untermass.schlichten, dummyEleDaten.Material)
            macheReelerEintrag(zeilenString, FamZähler, RealZähler, count, dummyEleDaten.Untermass.schlichten)
            RealZähler += 1
            FamZähler += 1
            famName += 1
        Next
        selberName = False
        If dummyEleDaten.WorkTyp.AnzahlschlichtElektroden > 0 Then famName = 1

        For fam = 1 To dummyEleDaten.WorkTyp.AnzahlPolishElektroden
            If selberName = False Then alleBewegungen += 1
            selberName = True
            macheFamEintrag(zeilenString, FamZähler, famName, alleBewegungen, dummyEleDaten.Untermass.polish, dummyEleDaten.Material)
            macheReelerEintrag(zeilenString, FamZähler, RealZähler, count, dummyEleDaten.Untermass.polish)
            RealZähler += 1
            FamZähler += 1
            famName += 1
        Next
        selberName = False
        'Main
        erzeugeSubMain(zeilenString, eleName, dummyEleDaten)


        ' Main is appended last, after all the subs it calls. WriteAllLines replaces any existing
        ' file of the same name.
        File.WriteAllLines(neuesFilename, zeilenString)

        ausgabeDateien.Add(New System.IO.FileInfo(neuesFilename))

        Return ausgabeDateien

    End Function
    ''' <summary>
    ''' Appends sub FAM_V&lt;n&gt;, which creates virtual tool V&lt;n&gt; with its material code,
    ''' phase ordinal (Typ), step within the phase (count) and undersize.
    ''' </summary>
    Private Sub macheFamEintrag(ByVal alleZeilen As List(Of String), ByVal FamZaehler As Integer, ByVal count As Integer, ByVal Typ As Integer, ByVal Untermass As Double, ByVal material As String)
        Dim xVorne As String = "ok = FAM_AttribObject(VIRTUAL_UTE, SETATTR, ""V" & FamZaehler.ToString(nbfi) & """,""$"", "
        Dim xhinten As String = " , je_dim)"
        Dim passo As Integer = count
        ' The order of the config list sets the code. The first entry gives 1, and a material not
        ' in the list also gives 1.
        Dim mate As Integer
        ' die reihenfolge geht von 1 bis 5
        Dim famName As New List(Of String)


        '$/T1069220/phases/material
        '$    '0' = Graphite 6890
        '$    '1' = Graphite 6330
        '$    '2' = Copper
        '$    '3' = Tungsten carbide
        '$    '4' = Other

        mate = edmLink_Configuration.globalConfigVision.EdmMaterial.ToList.IndexOf(material) + 1
        ' Example: the third entry of the configured material list gives 3, which is written as
        ' "0003".
        If mate = 0 Then mate = 1


        alleZeilen.Add("Sub FAM_V" & FamZaehler.ToString(nbfi))
        alleZeilen.Add("ok = FAM_CREATE(VIRTUAL_UTE, ""V" & FamZaehler.ToString(nbfi) & """,""$""" & ")")
        alleZeilen.Add(xVorne & "IDVU_MATERIALE, """ & mate.ToString("0000", nbfi) & """" & xhinten)
        alleZeilen.Add(xVorne & "IDVU_FASE, """ & Typ.ToString(nbfi) & """" & xhinten)
        alleZeilen.Add(xVorne & "IDVU_PASSO, """ & passo.ToString(nbfi) & """" & xhinten)
        ' The undersize is written with a period, so 0.15 is written as "0.15".
        alleZeilen.Add(xVorne & "IDVU_SOTTOMISURA, """ & Untermass.ToString(nbfi) & """" & xhinten)

        alleZeilen.Add("End Sub")
        alleZeilen.Add("")
    End Sub
    ''' <summary>
    ''' Appends sub FAM_V&lt;n&gt;_R&lt;m&gt;, which creates real tool R&lt;m&gt; under virtual tool
    ''' V&lt;n&gt;. It sets fixed destination, change and location values, the magazine position and
    ''' the undersize.
    ''' </summary>
    Private Sub macheReelerEintrag(ByVal alleZeilen As List(Of String), ByVal FamZaehler As Integer, ByVal ReellZaehler As Integer, ByVal count As Integer, ByVal Untermass As Double)
        Dim xVorne As String = "ok = FAM_AttribObject(REAL_UTE, SETATTR," & """V" & FamZaehler.ToString(nbfi) & """," & """R" & ReellZaehler.ToString(nbfi) & """, "
        Dim xhinten As String = " , je_dim)"
        Dim destin As Integer = 1
        Dim elektr As Integer = count

        Dim change As Integer = 4
        ' The magazine position is the running real-tool number, so the third real tool of a
        ' family is placed at position 3.
        Dim posmag As Integer = ReellZaehler

        Dim locaz As Integer = 3


        alleZeilen.Add("Sub FAM_V" & FamZaehler.ToString(nbfi) & "_R" & ReellZaehler.ToString(nbfi))
        alleZeilen.Add("ok = FAM_CREATE(REAL_UTE, ""V" & FamZaehler.ToString(nbfi) & """,""R" & ReellZaehler.ToString(nbfi) & """)")
        alleZeilen.Add(xVorne & "IDRU_DESTIN, """ & destin.ToString(nbfi) & """" & xhinten)
        alleZeilen.Add(xVorne & "IDRU_CAMBIO, """ & change.ToString(nbfi) & """" & xhinten)
        alleZeilen.Add(xVorne & "IDRU_POSMAG, """ & posmag.ToString(nbfi) & """" & xhinten)
        alleZeilen.Add(xVorne & "IDRU_LOCAZ, """ & locaz.ToString(nbfi) & """" & xhinten)
        alleZeilen.Add(xVorne & "IDRU_SOTTOMIREAL, """ & Untermass.ToString(nbfi) & """" & xhinten)
        alleZeilen.Add("End Sub")
        alleZeilen.Add("")

    End Sub
    ''' <summary>
    ''' Writes Sub Main of an SFU. It sets the family attributes once, then calls each FAM_V and
    ''' FAM_V_R sub in the order erzeugeEinSFUundSFR created them, and closes the family. Nothing
    ''' runs if FAM_Initiate does not return 0.
    ''' </summary>
    Private Sub erzeugeSubMain(ByVal alleZeilen As List(Of String), ByVal filename As String, ByVal dummyEleDaten As ElektrodenDaten)
        Dim FamCounter As Integer = 1
        Dim realCounter As Integer = 1
        Dim elektrodenDurchmesser As Double
        Dim famX As String = "      ok = FAM_AttribObject(FAMIGLIA, SETATTR, ""$"",""$"", "
        Dim famy As String = " , je_dim)"

        ' The value written as IDF_SUPFRO is the projection area times 0.01, so 250 writes "2.5".
        elektrodenDurchmesser = dummyEleDaten.Projektionsflaeche * 0.01

        ' The same Auslenkung lookup as in erzeugePositionenAgieVision, with unknown text mapped
        ' to 1.
        Dim moves As List(Of String) = New List(Of String) From {"ohne", "Spiral", "Symm. Rechteck", "Symm. Form", "Asymetrisch", "Equidistant"}
        Dim FamTypeValue As Integer = moves.IndexOf(dummyEleDaten.Auslenkung)
        If FamTypeValue = -1 Then FamTypeValue = 1


        Dim sottoMis As String = ""
        Dim tipoFam As String = ""

        ' Index 2 ("Symm. Rechteck") gives 6 and 2. Indexes 1 and 3 to 6 give 2 and 1. Index 0
        ' ("ohne") matches no branch and writes empty values.
        If FamTypeValue = 1 Then
            sottoMis = "2"
            tipoFam = "1"
        ElseIf FamTypeValue = 2 Then
            sottoMis = "6"
            'uhrzeigersinn
            tipoFam = "2"
        ElseIf FamTypeValue = 3 Then
            sottoMis = "2"
            tipoFam = "1"
        ElseIf FamTypeValue = 4 Then
            sottoMis = "2"
            tipoFam = "1"
        ElseIf FamTypeValue = 5 Then
            sottoMis = "2"
            tipoFam = "1"
        ElseIf FamTypeValue = 6 Then
            sottoMis = "2"
            tipoFam = "1"
        End If

        alleZeilen.Add("")
        alleZeilen.Add("Sub Main")

        alleZeilen.Add("  ok = FAM_Initiate")
        alleZeilen.Add("  If (ok = 0) Then")
        'erste zeile vater


        alleZeilen.Add(famX & "IDF_NAMEFAM, """ & dummyEleDaten.Name & """" & famy)
        ' All FAMIGLIA attributes use "$" placeholders, the same parent name that macheFamEintrag
        ' uses when creating each virtual tool.
        alleZeilen.Add(famX & "IDF_SUPFRO, """ & elektrodenDurchmesser.ToString(nbfi) & """" & famy)
        alleZeilen.Add(famX & "IDF_TIPOFAM, ""1""" & famy)
        alleZeilen.Add(famX & "IDF_TIPOSOTT, """ & sottoMis & """" & famy)
        alleZeilen.Add(famX & "IDF_FORMA, """ & tipoFam & """" & famy)


        ' These four loops use the same counts and phase order as erzeugeEinSFUundSFR, and both
        ' counters start at 1. The names called here therefore match the subs written there one
        ' for one.
        For i = 1 To dummyEleDaten.WorkTyp.AnzahlschruppElektroden
            alleZeilen.Add("      FAM_V" & FamCounter.ToString(nbfi))
            alleZeilen.Add("      FAM_V" & FamCounter.ToString(nbfi) & "_R" & realCounter.ToString(nbfi))
            realCounter += 1
            FamCounter += 1
        Next
        For i = 1 To dummyEleDaten.WorkTyp.AnzahlvorschlichtElektroden
            alleZeilen.Add("      FAM_V" & FamCounter.ToString(nbfi))
            alleZeilen.Add("      FAM_V" & FamCounter.ToString(nbfi) & "_R" & realCounter.ToString(nbfi))
            realCounter += 1
            FamCounter += 1
        Next
        For i = 1 To dummyEleDaten.WorkTyp.AnzahlschlichtElektroden
            alleZeilen.Add("      FAM_V" & FamCounter.ToString(nbfi))
            alleZeilen.Add("      FAM_V" & FamCounter.ToString(nbfi) & "_R" & realCounter.ToString(nbfi))
            realCounter += 1
            FamCounter += 1
        Next
        For i = 1 To dummyEleDaten.WorkTyp.AnzahlPolishElektroden
            alleZeilen.Add("      FAM_V" & FamCounter.ToString(nbfi))
            alleZeilen.Add("      FAM_V" & FamCounter.ToString(nbfi) & "_R" & realCounter.ToString(nbfi))
            realCounter += 1
            FamCounter += 1
        Next

        ' FAM_Close runs only inside the successful-initiate branch, after every tool sub has been
        ' called.
        alleZeilen.Add("      ok = FAM_Close")
        alleZeilen.Add("  End If '(ok=0)")
        alleZeilen.Add("End Sub")

    End Sub
End Class
