' Reads an XML export into the VisiXML structures in two passes. Parse loads the file into
' currentDaten.mydoc, and walkNodes walks every node depth-first, sorting each V_PARLIST element
' into a node list by its dictionary attribute. bearbeiteAlle then turns each collected node into
' a Project, Werkstueck, Gruppe, ElektrodenSet or ElektrodenDaten through the matching extrahiere_
' method and appends it to a neutral list. All state lives in the one currentDaten instance, which
' Parse fills and returns. Lengths and areas are scaled by myEnvrionment.EinheitMulti while
' parsing, so that value has to be set before Parse runs.
Imports System.Xml

Public Class VisiXMLParser

    ''' <summary>
    ''' Created once with the parser, and its lists are never cleared here. A second Parse on the
    ''' same instance therefore adds to what the first one collected.
    ''' </summary>
    Public currentDaten As DatenAusVisi = New DatenAusVisi


    ''' <summary>
    ''' Load throws if the file is missing or is not well-formed XML. If a required list is empty,
    ''' bearbeiteAlle only shows a message, and this still returns currentDaten with its neutral
    ''' lists unfilled.
    ''' </summary>
    Public Function Parse(ByVal filename As String) As DatenAusVisi

        currentDaten.mydoc.Load(filename)

        For Each nd As XmlNode In currentDaten.mydoc.ChildNodes
            walkNodes(nd)
        Next

        bearbeiteAlle()

        Return currentDaten
    End Function

    ''' <summary>
    ''' Recurses into the children of every node, including a V_PARLIST it has already classified. A
    ''' V_PARLIST nested inside another one is collected as well. A V_PARLIST whose dictionary
    ''' matches none of the five values is skipped but still descended into.
    ''' </summary>
    Private Sub walkNodes(ByVal startknoten As XmlNode)

        If (startknoten.Name = "V_PARLIST") Then
            For Each att As XmlAttribute In startknoten.Attributes

                ' The dictionary values are compared exactly, so one with different casing or
                ' spacing matches no list.
                If (att.Name = "dictionary") Then
                    If att.Value = "DICT_PROJECT" Then
                        currentDaten.myProjectNodeListe.Add(startknoten)
                    End If

                    If att.Value = "DICT_EDM_ELECTRODE" Then
                        currentDaten.myElektrodeNodeListe.Add(startknoten)
                    End If

                    If att.Value = "DICT_WORKPIECE" Then
                        currentDaten.myWerkstueckNodeListe.Add(startknoten)
                    End If

                    If att.Value = "DICT_EDM_GROUP" Then
                        currentDaten.myElektrodeGroupNodeListe.Add(startknoten)
                    End If

                    If att.Value = "DICT_EDM_SET" Then
                        currentDaten.myElektrodeSetNodeListe.Add(startknoten)
                    End If
                End If

            Next

        End If


        If (startknoten.HasChildNodes = True) Then
            For Each nd As XmlNode In startknoten.ChildNodes
                walkNodes(nd)

            Next

        End If


    End Sub


    ''' <summary>
    ''' Projects, workpieces, groups and electrodes must each have at least one node. Sets are not
    ''' checked, so an export without sets still parses and leaves the set list empty. Lists are
    ''' filled in the order project, workpiece, group, set, electrode.
    ''' </summary>
    Private Sub bearbeiteAlle()


        Dim message As String
        Dim caption As String
        Dim style As MsgBoxStyle
        Dim response As MsgBoxResult


        style = MsgBoxStyle.Critical Or MsgBoxStyle.DefaultButton2    ' Define buttons.
        message = " Daten nicht Vollständig !! " & vbLf & vbLf _
               & "Daten aus dem Visi Elektroden Manager" & vbLf _
               & "auf dem Projekt exportieren." & vbLf _
               & "Rechte Maustaste auf das Projekt dann" & vbLf _
               & "speichere Daten in XML und Exportfile"    ' Define message.
        caption = "Einlesefehler"    ' Define title.
        ' Display message.


        If currentDaten.myProjectNodeListe.Count = 0 Or
        currentDaten.myWerkstueckNodeListe.Count = 0 Or
        currentDaten.myElektrodeNodeListe.Count = 0 Or
        currentDaten.myElektrodeGroupNodeListe.Count = 0 Then


            response = MsgBox(message, style, caption)

            Exit Sub
        End If

        For Each nd In currentDaten.myProjectNodeListe
            bearbeiteEinenProjectKonten(nd)
        Next


        For Each nd In currentDaten.myWerkstueckNodeListe
            bearbeiteEinenWerstueckKonten(nd)
        Next

        For Each nd In currentDaten.myElektrodeGroupNodeListe
            bearbeiteEinenElektrodenGroupKonten(nd)
        Next

        For Each nd In currentDaten.myElektrodeSetNodeListe
            bearbeiteEinenElektrodenSetKonten(nd)
        Next

        For Each nd In currentDaten.myElektrodeNodeListe
            bearbeiteEinenElektrodenKonten(nd)
        Next

    End Sub


    Private Sub bearbeiteEinenProjectKonten(ByVal node As XmlNode)
        Dim tmp As New VisiXML.Project
        extrahiere_Projectinfo(node, tmp)
        currentDaten.myProjectNeutralListe.Add(tmp)
    End Sub

    Private Sub bearbeiteEinenElektrodenKonten(ByVal node As XmlNode)
        ' A new, zeroed structure for each node. Fields whose attribute is absent or fails
        ' CheckNumm keep their default of 0, False or Nothing.
        Dim tmp As New VisiXML.ElektrodenDaten
        extrahiere_Elektrodeninfo(node, tmp)
        currentDaten.myElektrodenNeutralListe.Add(tmp)
    End Sub
    Private Sub bearbeiteEinenWerstueckKonten(ByVal node As XmlNode)
        Dim tmp As New VisiXML.Werkstueck
        extrahiere_Werstueckinfo(node, tmp)
        currentDaten.myWerkstueckNeutralListe.Add(tmp)
    End Sub

    Private Sub bearbeiteEinenElektrodenGroupKonten(ByVal node As XmlNode)
        Dim tmp As New VisiXML.Gruppe
        extrahiere_ElektrodenGroupinfo(node, tmp)
        currentDaten.myElektrodeGroupNeutralListe.Add(tmp)
    End Sub
    Private Sub bearbeiteEinenElektrodenSetKonten(ByVal node As XmlNode)
        Dim tmp As New VisiXML.ElektrodenSet
        extrahiere_ElektrodenSetinfo(node, tmp)
        currentDaten.myElektrodeSetNeutralListe.Add(tmp)
    End Sub


    ''' <summary>
    ''' Reads one electrode's attributes into myData. Numbers are parsed with "." as the decimal
    ''' separator regardless of the machine's culture. Lengths are multiplied by EinheitMulti, and
    ''' areas are multiplied by it twice.
    ''' </summary>
    Private Sub extrahiere_Elektrodeninfo(ByVal node As XmlNode, ByRef myData As VisiXML.ElektrodenDaten)
        ' A fresh NumberFormatInfo is culture-invariant apart from the separator set next. For
        ' example, "12.5" parses as 12.5 even under a culture that writes decimals with a comma.
        Dim nou As New System.Globalization.NumberFormatInfo
        nou.NumberDecimalSeparator = "."


        '############################ Extrahiere Name               ################
        myData.Name = extrahiereausNode(node, "name")
        '############################ Extrahiere Material           ################
        myData.Material = extrahiereausNode(node, "material")
        myData.Qualitaet = extrahiereausNode(node, "surface_quality")
        myData.Auslenkung = extrahiereausNode(node, "orbit_pattern")

        '############################ Extrahiere Bemerkung          ################
        myData.Bermerkung = extrahiereausNode(node, "comment")
        myData.note = extrahiereausNode(node, "note")
        '############################ Extrahiere Undersize Model    ################
        myData.undersize_model = extrahiereausNode(node, "undersize_model")

        '############################ Extrahiere Totalhoehe         ################

        If CheckNumm(extrahiereausNode(node, "totalheight")) Then

            myData.Totalhoehe = (Convert.ToDouble(extrahiereausNode(node, "totalheight"), nou) * myEnvrionment.EinheitMulti)
        End If

        '############################ Extrahiere Projektionfläche   ################
        If CheckNumm(extrahiereausNode(node, "projection_area")) Then
            ' An area scales with the square of the unit factor. With a factor of 10, an exported
            ' area of 3 becomes 3 * 10 * 10 = 300.
            myData.Projektionsflaeche = (Convert.ToDouble(extrahiereausNode(node, "projection_area"), nou) * myEnvrionment.EinheitMulti) * myEnvrionment.EinheitMulti
        End If

        '############################ Extrahiere Kavitäts Tiefe     ################
        If CheckNumm(extrahiereausNode(node, "cavity_depth")) Then
            myData.KavitaetsTiefe = (Convert.ToDouble(extrahiereausNode(node, "cavity_depth"), nou) * myEnvrionment.EinheitMulti)
        End If

        '############################ Extrahiere Erodier Fläche     ################
        If CheckNumm(extrahiereausNode(node, "erosion_area")) Then
            myData.Erodierflaeche = (Convert.ToDouble(extrahiereausNode(node, "erosion_area"), nou) * myEnvrionment.EinheitMulti) * myEnvrionment.EinheitMulti
        End If

        '############################ Extrahiere MagazinNr     ################
        If CheckNumm(extrahiereausNode(node, "magazine_pot_number")) Then
            ' Parsed as a double and then rounded by CInt, which rounds halves to even: "2.5"
            ' gives 2 and "3.5" gives 4.
            myData.MagazinNr = CInt(Convert.ToDouble(extrahiereausNode(node, "magazine_pot_number"), nou))
        End If


        '############################ Extrahiere Spülung           ################
        myData.Spuelung = extrahiereausNode(node, "fluid_mode")
        '############################ Extrahiere EtektrodenTyp     ################
        Dim schlichten As String = CStr(Convert.ToBoolean(goToBoolean(extrahiereausNode(node, "finishing_type"))))
        Dim vorschlichten As String = CStr(Convert.ToBoolean(goToBoolean(extrahiereausNode(node, "semifinishing_type"))))
        Dim schruppen As String = CStr(Convert.ToBoolean(goToBoolean(extrahiereausNode(node, "roughing_type"))))
        Dim polish As String = CStr(Convert.ToBoolean(goToBoolean(extrahiereausNode(node, "polishing_type"))))


        ' The four stage flags are independent, so an electrode can be marked for several stages
        ' at once.
        myData.WorkTyp.IsSchlichtEle = CBool(schlichten)
        myData.WorkTyp.IsVorschlichtEle = CBool(vorschlichten)
        myData.WorkTyp.IsSchruppEle = CBool(schruppen)
        myData.WorkTyp.IsPolishEle = CBool(polish)

        '############################ Extrahiere EtektrodenTyp       Schlicht######
        If CheckNumm(extrahiereausNode(node, "finishing_quantity")) _
       And CBool(schlichten) = True Then
            myData.WorkTyp.AnzahlschlichtElektroden = Convert.ToInt32(extrahiereausNode(node, "finishing_quantity"), nou)
        End If
        '############################ Extrahiere EtektrodenTyp       Vorchlicht##
        If CheckNumm(extrahiereausNode(node, "semifinishing_quantity")) _
          And CBool(vorschlichten) = True Then
            myData.WorkTyp.AnzahlvorschlichtElektroden = Convert.ToInt32(extrahiereausNode(node, "semifinishing_quantity"), nou)

        End If
        '############################ Extrahiere EtektrodenTyp       Schruppen ##
        If CheckNumm(extrahiereausNode(node, "roughing_quantity")) _
      And CBool(schruppen) = True Then
            myData.WorkTyp.AnzahlschruppElektroden = Convert.ToInt32(extrahiereausNode(node, "roughing_quantity"), nou)
        End If


        '############################ Extrahiere EtektrodenTyp       Polish ##
        If CheckNumm(extrahiereausNode(node, "polishing_quantity")) _
      And CBool(polish) = True Then
            myData.WorkTyp.AnzahlPolishElektroden = Convert.ToInt32(extrahiereausNode(node, "polishing_quantity"), nou)

        End If

        '############################ Extrahiere Untermass           Schlicht######
        If CheckNumm(extrahiereausNode(node, "finishing_oversize")) _
        And CBool(schlichten) = True Then
            ' Oversize is a length, so it is scaled once by the unit factor, the same way
            ' totalheight is.
            myData.Untermass.schlichten = (Convert.ToDouble(extrahiereausNode(node, "finishing_oversize"), nou) * myEnvrionment.EinheitMulti)
        End If
        '############################ Extrahiere Untermass           Vorchlicht##
        If CheckNumm(extrahiereausNode(node, "semifinishing_oversize")) _
          And CBool(vorschlichten) = True Then
            myData.Untermass.vorschlichten = (Convert.ToDouble(extrahiereausNode(node, "semifinishing_oversize"), nou) * myEnvrionment.EinheitMulti)
        End If
        '############################ Extrahiere Untermass           Schruppen ##
        If CheckNumm(extrahiereausNode(node, "roughing_oversize")) _
      And CBool(schruppen) = True Then
            myData.Untermass.schruppen = (Convert.ToDouble(extrahiereausNode(node, "roughing_oversize"), nou) * myEnvrionment.EinheitMulti)
        End If

        '############################ Extrahiere Untermass           Polish ##
        If CheckNumm(extrahiereausNode(node, "polishing_oversize")) _
      And CBool(polish) = True Then
            myData.Untermass.polish = (Convert.ToDouble(extrahiereausNode(node, "polishing_oversize"), nou) * myEnvrionment.EinheitMulti)
        End If

        '############################ Extrahiere Schrupp Qualität#######
        If CBool(schruppen) = True Then

            myData.WorkTyp.schruppQualität = extrahiereausNode(node, "roughing_surface_quality")

        End If
        '############################ Extrahiere Vorschlicht Qualität#######
        If CBool(vorschlichten) = True Then

            myData.WorkTyp.vorschlichtQualität = extrahiereausNode(node, "semifinishing_surface_quality")

        End If
        '############################ Extrahiere Schlicht Qualität#######
        If CBool(schlichten) = True Then

            myData.WorkTyp.schlichtQualität = extrahiereausNode(node, "finishing_surface_quality")

        End If
        If CBool(polish) = True Then

            myData.WorkTyp.polishQualität = extrahiereausNode(node, "polishing_surface_quality")

        End If


        ' An empty stage quality takes the general surface_quality, or "99" when that is also
        ' empty. For example, with surface_quality "12" and no polishing_surface_quality,
        ' polishQualität becomes "12".
        If myData.WorkTyp.polishQualität = "" Or myData.WorkTyp.polishQualität = Nothing Then
            If myData.Qualitaet <> "" Or myData.Qualitaet <> Nothing Then
                myData.WorkTyp.polishQualität = myData.Qualitaet
            Else
                myData.WorkTyp.polishQualität = "99"
            End If
        End If

        If myData.WorkTyp.schlichtQualität = "" Or myData.WorkTyp.schlichtQualität = Nothing Then
            If myData.Qualitaet <> "" Or myData.Qualitaet <> Nothing Then
                myData.WorkTyp.schlichtQualität = myData.Qualitaet
            Else
                myData.WorkTyp.schlichtQualität = "99"
            End If
        End If

        If myData.WorkTyp.vorschlichtQualität = "" Or myData.WorkTyp.vorschlichtQualität = Nothing Then
            If myData.Qualitaet <> "" Or myData.Qualitaet <> Nothing Then
                myData.WorkTyp.vorschlichtQualität = myData.Qualitaet
            Else
                myData.WorkTyp.vorschlichtQualität = "99"
            End If
        End If

        If myData.WorkTyp.schruppQualität = "" Or myData.WorkTyp.schruppQualität = Nothing Then
            If myData.Qualitaet <> "" Or myData.Qualitaet <> Nothing Then
                myData.WorkTyp.schruppQualität = myData.Qualitaet
            Else
                myData.WorkTyp.schruppQualität = "99"
            End If
        End If
        '############################ Extrahiere Absatz ############################
        If CheckNumm(extrahiereausNode(node, "create_heel")) Then
            ' Any non-zero value activates the heel, so both "1" and "0.5" give True.
            myData.Absatz.Aktive = (Convert.ToDouble(extrahiereausNode(node, "create_heel"), nou) <> 0)
        End If

        '############################ Extrahiere Absatz Radius #####################
        If CheckNumm(extrahiereausNode(node, "heel_radius")) Then
            myData.Absatz.Radius = (Convert.ToDouble(extrahiereausNode(node, "heel_radius"), nou) * myEnvrionment.EinheitMulti)
        End If
        '############################ Extrahiere Absatz X ##########################
        If CheckNumm(extrahiereausNode(node, "heel_width")) Then
            myData.Absatz.XWert = (Convert.ToDouble(extrahiereausNode(node, "heel_width"), nou) * myEnvrionment.EinheitMulti)
        End If

        '############################ Extrahiere Absatz Y ##########################
        If CheckNumm(extrahiereausNode(node, "heel_height")) Then
            myData.Absatz.YWert = (Convert.ToDouble(extrahiereausNode(node, "heel_height"), nou) * myEnvrionment.EinheitMulti)
        End If

        '############################ Extrahiere Absatz Z ##########################
        If CheckNumm(extrahiereausNode(node, "heel_depth")) Then
            myData.Absatz.ZWert = (Convert.ToDouble(extrahiereausNode(node, "heel_depth"), nou) * myEnvrionment.EinheitMulti)
        End If




        '############################ Extrahiere Position X      ###################
        If CheckNumm(extrahiereausNode(node, "position_x")) Then
            ' The position becomes EndKoordinaten. The start point is taken from the process
            ' points further down.
            myData.EndKoordinaten.X = Convert.ToDouble(extrahiereausNode(node, "position_x"), nou) * myEnvrionment.EinheitMulti
        End If


        '############################ Extrahiere Position Y      ###################
        If CheckNumm(extrahiereausNode(node, "position_y")) Then
            myData.EndKoordinaten.Y = Convert.ToDouble(extrahiereausNode(node, "position_y"), nou) * myEnvrionment.EinheitMulti
        End If
        '############################ Extrahiere Position Z      ###################
        If CheckNumm(extrahiereausNode(node, "position_z")) Then
            myData.EndKoordinaten.Z = Convert.ToDouble(extrahiereausNode(node, "position_z"), nou) * myEnvrionment.EinheitMulti
        End If


        '############################ Extrahiere Winkel          ###################


        If CheckNumm(extrahiereausNode(node, "angle")) Then
            ' The angle is not scaled by EinheitMulti. It is converted from radians to degrees and
            ' rounded to three places: 1.5707963 becomes 90.
            myData.Winkel.Endwinkel = Convert.ToDouble(extrahiereausNode(node, "angle"), nou)
        End If
        ' A zero angle is left as it is, because converting 0 would give 0 anyway.
        If myData.Winkel.Endwinkel <> 0 Then
            myData.Winkel.Endwinkel = Math.Round(((myData.Winkel.Endwinkel * 180) / Math.PI), 3)

        End If

        '############################ Extrahiere Nullpunkt         ###################

        If CheckNumm(extrahiereausNode(node, "origin_position_x")) Then
            myData.NullpunktKoordinaten.X = Convert.ToDouble(extrahiereausNode(node, "origin_position_x"), nou) * myEnvrionment.EinheitMulti
        End If


        '############################ Extrahiere Nullpunkt        ####################
        If CheckNumm(extrahiereausNode(node, "origin_position_y")) Then
            myData.NullpunktKoordinaten.Y = Convert.ToDouble(extrahiereausNode(node, "origin_position_y"), nou) * myEnvrionment.EinheitMulti
        End If
        '############################ Extrahiere Nullpunkt        ####################
        If CheckNumm(extrahiereausNode(node, "origin_position_z")) Then
            myData.NullpunktKoordinaten.Z = Convert.ToDouble(extrahiereausNode(node, "origin_position_z"), nou) * myEnvrionment.EinheitMulti
        End If


        '############################ Extrahiere ProzessRichtung        ####################
        If CheckNumm(extrahiereausNode(node, "process_direction")) Then
            ' Like MagazinNr, the value goes through a double and then CInt, so fractional input
            ' is rounded half-to-even.
            myData.ProzessRichtung = CInt(Convert.ToDouble(extrahiereausNode(node, "process_direction"), nou))
        End If

        Dim mylist As List(Of VisiXML.Koordinaten)

        ' At least two process points are needed. Indexing mylist(0) and mylist(1) throws an
        ' ArgumentOutOfRangeException if fewer come back.
        mylist = extrahiereausNodeITEM(node, "process_points")

        '################################  Extrahiere Punkt1      ####################


        myData.Koordinaten1 = mylist(0)


        '################################  Extrahiere Punkt2      ####################

        myData.Koordinaten2 = mylist(1)

        ' The straight-line distance between the two process points, computed by berechneAbstand.
        myData.Abstand = berechneAbstand(myData.Koordinaten1, myData.Koordinaten2)

        ' The start point is the second process point, copied field by field.
        myData.StartKoordinaten.X = myData.Koordinaten2.X
        myData.StartKoordinaten.Y = myData.Koordinaten2.Y
        myData.StartKoordinaten.Z = myData.Koordinaten2.Z

        ' The same sum as getGesamtAnzahlElektroden, polish count excluded, but stored as an
        ' Integer with no Int16 limit.
        myData.gesamtElektrodenMenge = myData.WorkTyp.AnzahlschlichtElektroden + myData.WorkTyp.AnzahlschruppElektroden + myData.WorkTyp.AnzahlvorschlichtElektroden
    End Sub


    ''' <summary>
    ''' Euclidean distance: from (0,0,0) to (3,4,0), the result is sqrt(9 + 16 + 0) = 5.
    ''' </summary>
    Private Function berechneAbstand(ByVal koordinaten1 As VisiXML.Koordinaten, ByVal koordinaten2 As VisiXML.Koordinaten) As Double
        Dim x_diff As Double = koordinaten2.X - koordinaten1.X
        Dim y_diff As Double = koordinaten2.Y - koordinaten1.Y
        Dim z_diff As Double = koordinaten2.Z - koordinaten1.Z

        Dim ergebnis As Double = Math.Sqrt(x_diff ^ 2 + y_diff ^ 2 + z_diff ^ 2)

        Return ergebnis
    End Function

    ''' <summary>
    ''' The project node's name attribute is stored in VisiVersion. No numeric values are read here.
    ''' </summary>
    Private Sub extrahiere_Projectinfo(ByVal node As XmlNode, ByRef myData As VisiXML.Project)
        Dim nou As New System.Globalization.NumberFormatInfo
        nou.NumberDecimalSeparator = "."


        '############################ Extrahiere Name               ################
        myData.VisiVersion = extrahiereausNode(node, "name")
        '############################ Extrahiere Bemerkung          ################
        myData.Kommentar = extrahiereausNode(node, "comment")
        '############################ Extrahiere author          ################
        myData.Author = extrahiereausNode(node, "author")
    End Sub
    ''' <summary>
    ''' Name, comment, material and work plane are read as text. The bounding box corners come from
    ''' bboxmin and bboxmax.
    ''' </summary>
    Private Sub extrahiere_Werstueckinfo(ByVal node As XmlNode, ByRef myData As VisiXML.Werkstueck)
        Dim nou As New System.Globalization.NumberFormatInfo
        nou.NumberDecimalSeparator = "."


        '############################ Extrahiere Name               ################
        myData.Name = extrahiereausNode(node, "name")
        '############################ Extrahiere Bemerkung          ################
        myData.Bemerkung = extrahiereausNode(node, "comment")
        '############################ Extrahiere Material           ################
        myData.Material = extrahiereausNode(node, "material")
        '############################ Extrahiere Arbeitsebene ################
        myData.Arbeitsebene = extrahiereausNode(node, "reference_workplane")

        ' Any failure while reading either bounding box corner, including an empty list, is
        ' rethrown as one generic message. The original exception is not attached as the inner
        ' exception.
        Try
            '############################ Extrahiere koordinate 1 ################

            Dim mylist1 As List(Of VisiXML.Koordinaten)

            mylist1 = extrahiereausNodeUnit(node, "bboxmin")


            ' Only the first coordinate returned for each corner is used.
            myData.Koordinaten1 = mylist1(0)

            '############################ Extrahiere koordinate 2 ################
            Dim mylist2 As List(Of VisiXML.Koordinaten)

            mylist2 = extrahiereausNodeUnit(node, "bboxmax")


            myData.Koordinaten2 = mylist2(0)
        Catch ex As Exception
            Throw New Exception("Werkstück in Xml fehlerhaft, bitte überprüfen!")
        End Try

    End Sub
    ''' <summary>
    ''' Groups receive only a name. GruppenNummer stays 0 here.
    ''' </summary>
    Private Sub extrahiere_ElektrodenGroupinfo(ByVal node As XmlNode, ByRef myData As VisiXML.Gruppe)
        Dim nou As New System.Globalization.NumberFormatInfo
        nou.NumberDecimalSeparator = "."


        '############################ Extrahiere Name               ################
        myData.Name = extrahiereausNode(node, "name")
    End Sub
    ''' <summary>
    ''' The number of electrodes in the set comes from extrahiere_countausNode. SetNummer is not
    ''' filled here.
    ''' </summary>
    Private Sub extrahiere_ElektrodenSetinfo(ByVal node As XmlNode, ByRef myData As VisiXML.ElektrodenSet)
        Dim nou As New System.Globalization.NumberFormatInfo
        nou.NumberDecimalSeparator = "."


        '############################ Extrahiere Anzahl Elektroden im Set ####
        myData.AnzahlElektroden_im_Set = extrahiere_countausNode(node)

        '############################ Extrahiere Name               ###############
        myData.Name = extrahiereausNode(node, "name")

    End Sub
    ''' <summary>
    ''' An empty string gives "False". Otherwise the text is converted to a Double: zero gives
    ''' "False" and any other number, such as "1" or "-2", gives "True". Text that is not a number
    ''' makes the conversion throw.
    ''' </summary>
    Public Function goToBoolean(ByVal was As String) As String
        If was = String.Empty Then
            Return "False"
        Else
            If CType(was, Double) = 0 Then
                was = "False"
            Else
                was = "True"
            End If
            Return was
        End If


    End Function

End Class
