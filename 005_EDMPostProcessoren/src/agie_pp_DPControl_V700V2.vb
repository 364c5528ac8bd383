' Writes one electrode-machining job as a single XML file for an EDM machine control, built from a
' list of electrode entries and the first workpiece of a workpiece list. exportierePP opens the
' file and calls the section writers in a fixed order: job header, piece, points, tools, shapes, a
' fixed related-file block and an empty report section. Point, tool and shape numbers come from
' shared counters in Functions that exportierePP resets to 1. createAgieXMLJShapes stores each
' name group's first point number, first tool number and shape number on its entries before the
' shapes cite them as ranges. Every number is formatted with nbfi, so the decimal separator is a
' point.
Imports EDM_Datenmodell
Imports EDM_Datenmodell.VisiXML
Imports edmLink_Configuration
Imports System.IO
Imports System.Text
Imports System.Xml

''' <summary>
''' Instances keep only the number format. The running counters, the output name and Datum live in
''' shared Functions members, so their values carry over between instances and calls unless reset,
''' as the constructor and exportierePP do for the point counter.
''' </summary>
Public Class agie_pp_DPControl_V700V2
    Implements EDM_PP



#Region "Declarations"

    ' Libellés decimaux Machine (point) et colonne (Dutch=Virgule ) avec ajout des paquets de 3 chiffres
    Private nbfi As System.Globalization.NumberFormatInfo

#End Region

#Region "Constructors"

    ''' <summary>
    ''' The point counter is reset when an instance is created and again by exportierePP, like the
    ''' tool counter, because shapes number points from 1 on every call.
    ''' </summary>
    Sub New()

        ' Libellés decimaux Machine (point) et colonne (Dutch=Virgule ) avec ajout des paquets de 3 chiffres
        nbfi = New System.Globalization.NumberFormatInfo()
        ' A NumberFormatInfo created with New is culture-independent: its number decimal separator
        ' is already a point and it writes no group separator, so passing nbfi to ToString keeps a
        ' value such as 12.5 the same on a machine whose culture would write 12,5.
        nbfi.CurrencyDecimalSeparator = "."
        'Laufende Punktnummer wird zu Beginn immer auf 1 geatzt.
        Functions.zaehlerfuerPoints = 1
    End Sub

#End Region

#Region "Gestion du Namespace"

    ''' <summary>
    ''' Cette méthode déclare dans une collection de PPX 
    ''' les xml déclarés dans la méthode sub
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function exportierePP(ByVal gewählteElektroden As System.Collections.Generic.List(Of ElektrodenDaten), ByVal myWerkstueckNeutralListe As System.Collections.Generic.List(Of Werkstueck), ByVal filename As String) As System.Collections.Generic.List(Of FileInfo) Implements EDM_PP.exportierePP
        'zaehler bei neuem Export auf Eins setzen
        Functions.zaehlerfuerEleMenge = 1
        ' Both counters start at 1 on every call because the Point and Tool numbers in each file
        ' begin at 1, and the shape ranges computed in createAgieXMLJShapes also count from 1.
        Functions.zaehlerfuerPoints = 1
        ' Entries of one name are put together, in the order in which their names first occur,
        ' as the shapes number their points. The caller's list stays as it is.
        gewählteElektroden = gewählteElektroden.OrderBy(Function(e) gewählteElektroden.FindIndex(Function(x) x.Name = e.Name)).ToList()
        ' Sicherstellung das die Liste immer leer vorliegt
        Dim mySavePPXliste As New System.Collections.Generic.List(Of FileInfo)
        ' Test ob Ausgabe in Dateipfad oder in Verzeichnis erfolgt
        If filename <> Nothing Then
            ' Reached only when filename is neither Nothing nor empty, because VB compares a
            ' String with Nothing as with an empty string; otherwise no file is written and the
            ' returned list is empty. AusgabeOrdner receives the whole path as given, not just its
            ' folder.
            Functions.myEnvrionment.AusgabeOrdner = filename
            ' AusgabeDatei must be set before definiereAgieXMLJob runs, because that method writes
            ' it as the Name attribute of the Job element; a file named job1.xml gives job1.
            Functions.myEnvrionment.AusgabeDatei = System.IO.Path.GetFileNameWithoutExtension(filename)

            ' The writer creates the file at once with code page 1252 and overwrites any existing
            ' file of that name. It is created before the Try, so an error while opening the file
            ' propagates without the delete step below.
            Dim writer As New System.Xml.XmlTextWriter(filename, Encoding.GetEncoding(1252))
            ' Every exception from here on closes the writer, deletes the partly written file and
            ' rethrows, so a caller never receives a FileInfo for an incomplete file.
            Try

            'ecriture (génération à la volée) du fichier
            writer.WriteStartDocument(True)
            ' Indented formatting with an indentation of 0 puts every element on its own line
            ' without leading spaces; WriteStartDocument(True) above writes standalone="yes" into
            ' the XML declaration.
            writer.Formatting = Formatting.Indented
            writer.Indentation = 0

            'ecriture du noeud "Initialization"
            writer.WriteStartElement("Jobs")

            'Job ID
            definiereAgieXMLJob(1, myWerkstueckNeutralListe(0), writer)
            'Wekstcke ID
            writer.WriteStartElement("Pieces")
            'hier kann das Werkstück mit übergeben werden für die mehr Werkstücke muss auch die Methode geändert werden.
            definiereAgieXmlPiece(1, myWerkstueckNeutralListe(0), writer)
            ' Closes Pieces. Job is still open here because definiereAgieXMLJob leaves it open, so
            ' Pieces and every section written below become children of Job.
            writer.WriteEndElement()


            writer.WriteStartElement("Points")
            ' Points are numbered from the shared counter reset above; only entries that have at
            ' least one electrode in one of the four passes get a Point and a number.
            createAgieXMLJPoint(gewählteElektroden, writer)
            writer.WriteEndElement()

            writer.WriteStartElement("Tools")
            ' Tool numbers run on across all names. The tools are written by walking a NamePrüfer
            ' filled from the same sorted list that createAgieXMLJShapes uses to give each name
            ' its range of tool numbers.
            createAgieXMLJTool(gewählteElektroden, writer)
            writer.WriteEndElement()

            writer.WriteStartElement("Shapes")
            ' The workpiece list is passed on because each shape writes material fields for the
            ' first workpiece next to those of its electrodes.
            createAgieXMLJShapes(gewählteElektroden, writer, myWerkstueckNeutralListe)
            writer.WriteEndElement()

            ' Both write fixed content through XElement.WriteTo, which places the element at the
            ' writer's current position inside Job.
            definiereAgieXMLRelated(writer)
            definiereAgieXMLMachining(writer)

            
            ' Closes Job. WriteEndDocument then closes the still open Jobs root, and Close flushes
            ' the writer and releases the file before the FileInfo is created.
            writer.WriteEndElement()
            writer.WriteEndDocument()
            writer.Close()
            Catch
                ' Close comes before Delete because the open writer still holds the file.
                writer.Close()
                File.Delete(filename)
                ' Throw without an argument rethrows the same exception and keeps its stack trace.
                Throw
            End Try
            ' Only reached after a successful write, so the list holds at most this one file.
            mySavePPXliste.Add(New FileInfo(filename))
        End If

        ' The list is empty when filename was Nothing or an empty string.
        Return mySavePPXliste

    End Function


#End Region

#Region "Gestion du DP"


#Region "Definition Points"

    ''' <summary>
    ''' Writes one Point element numbered pID for one entry, in one of two layouts chosen by
    ''' ProzessRichtung; an entry with any other direction writes nothing. The vector from
    ''' Koordinaten2 to Koordinaten1 gives the length D, two angles and an extended end point, all
    ''' used only by the Positiv layout.
    ''' </summary>
    Private Sub definiereAgieXMLPoints(ByVal pID As String, ByRef myPoints As ElektrodenDaten, ByVal writer As System.Xml.XmlTextWriter)
        '' Determine position relative to the previous cylinder
        Dim dx = myPoints.Koordinaten1.X - myPoints.Koordinaten2.X
        Dim dy = myPoints.Koordinaten1.Y - myPoints.Koordinaten2.Y
        Dim dz = myPoints.Koordinaten1.Z - myPoints.Koordinaten2.Z
        ' D is the distance between the two coordinates: for Koordinaten2 = (0,0,0) and
        ' Koordinaten1 = (3,0,4) it is 5.
        Dim D = System.Math.Sqrt((dx ^ 2) + (dy ^ 2) + (dz ^ 2))
        ' myWinkel1 is the angle between the vector and the +Z axis in degrees: for (3,0,4) dz/D
        ' is 0.8, giving about 36.87; a vector along +Z gives 0 and one along -Z gives 180. When
        ' both coordinates are equal, D is 0 and the result is NaN.
        Dim myWinkel1 As Double = System.Math.Acos(dz / D) * 180 / System.Math.PI
        ' Atan2 of dy and dx in degrees lies between -180 and 180, so opposite directions such as
        ' (1,1) and (-1,-1) give 45 and -135. With dx = 0 the result is 90 or -90 when dy is not
        ' 0, and 0 when both are 0.
        Dim myWinkel3 As Double = System.Math.Atan2(dy, dx) * 180 / System.Math.PI
        ' myseg is the extra length: the end point lies 20 units beyond Koordinaten1 on the line
        ' from Koordinaten2, and the same 20 is written as FromDistance in the Positiv layout.
        Dim myseg As Double = 20
        Dim endpointX As Double = 0
        Dim endpointY As Double = 0
        Dim endpointZ As Double = 0

        ' Each component is Koordinaten2 plus the unit direction times D + 20. With Koordinaten2 =
        ' (0,0,0) and Koordinaten1 = (3,0,4): D = 5, X = 3/5 * 25 = 15, Z = 4/5 * 25 = 20, and Y
        ' stays 0. A zero component takes the Koordinaten2 value directly, so that component is
        ' not divided by D when D is 0.
        If dx <> 0 Then
            endpointX = dx / D * (D + myseg) + myPoints.Koordinaten2.X
        Else
            endpointX = myPoints.Koordinaten2.X
        End If
        If dy <> 0 Then
            endpointY = dy / D * (D + myseg) + myPoints.Koordinaten2.Y
        Else
            endpointY = myPoints.Koordinaten2.Y
        End If

        If dz <> 0 Then
            endpointZ = dz / D * (D + myseg) + myPoints.Koordinaten2.Z
        Else
            endpointZ = myPoints.Koordinaten2.Z
        End If

        'DPP Die Kinematik wurde vom Kunden angepasst

        If myPoints.ProzessRichtung = ProcessDirection.Negativ Then
            ' Negativ layout: Koordinaten1 is the point, EndKoordinaten is the X0 to Z0 origin,
            ' Startwinkel is AngleX and CavityType is 2. Values are formatted with the default
            ' ToString and nbfi, so they carry as many digits as needed rather than four.
            writer.WriteStartElement("Point")
            writer.WriteAttributeString("N", pID)
            'Pointsseite
            writer.WriteStartElement("X")
            writer.WriteString(myPoints.Koordinaten1.X.ToString(nbfi))
            writer.WriteEndElement()
            writer.WriteStartElement("Y")
            writer.WriteString(myPoints.Koordinaten1.Y.ToString(nbfi))
            writer.WriteEndElement()
            writer.WriteStartElement("Z")
            writer.WriteString(myPoints.Koordinaten1.Z.ToString(nbfi))
            writer.WriteEndElement()
            writer.WriteStartElement("Rot")
            writer.WriteString(myPoints.Winkel.Endwinkel.ToString(nbfi))
            writer.WriteEndElement()
            'Elektrodenseite
            writer.WriteStartElement("FromDistance")
            ' FromDistance is the Z height of Koordinaten1 above the Nullpunkt Z; for example 12.5
            ' minus 2.5 gives 10. The same Nullpunkt Z is written as Zf below.
            Dim fromdistance = myPoints.Koordinaten1.Z - myPoints.NullpunktKoordinaten.Z
            writer.WriteString(fromdistance.ToString(nbfi))
            writer.WriteEndElement()
            writer.WriteStartElement("X0")
            writer.WriteString(myPoints.EndKoordinaten.X.ToString(nbfi))
            writer.WriteEndElement()
            writer.WriteStartElement("Y0")
            writer.WriteString(myPoints.EndKoordinaten.Y.ToString(nbfi))
            writer.WriteEndElement()
            writer.WriteStartElement("Z0")
            writer.WriteString(myPoints.EndKoordinaten.Z.ToString(nbfi))
            writer.WriteEndElement()
            writer.WriteStartElement("AngleX")
            writer.WriteString((myPoints.Winkel.Startwinkel).ToString(nbfi))
            writer.WriteEndElement()
            writer.WriteStartElement("CavityType")
            writer.WriteString("2")
            writer.WriteEndElement()
            writer.WriteStartElement("Zf")
            writer.WriteString(myPoints.NullpunktKoordinaten.Z.ToString(nbfi))
            writer.WriteEndElement()
            writer.WriteStartElement("AngleZ")
            writer.WriteString("0")
            writer.WriteEndElement()
            writer.WriteStartElement("CreationDate")
            ' CreationDate and ModificationDate both take Functions.myEnvrionment.Datum as it
            ' stands, so every element in the file carries the same stamp.
            writer.WriteString(Functions.myEnvrionment.Datum)
            writer.WriteEndElement()
            writer.WriteStartElement("ModificationDate")
            writer.WriteString(Functions.myEnvrionment.Datum)
            writer.WriteEndElement()
            writer.WriteStartElement("AxisA")
            writer.WriteString("0")
            writer.WriteEndElement()
            writer.WriteStartElement("AxisB")
            writer.WriteString("0")
            writer.WriteEndElement()
            writer.WriteStartElement("SpecificCavity")
            writer.WriteString("0")
            writer.WriteEndElement()
            writer.WriteStartElement("MCType")
            writer.WriteString("0")
            writer.WriteEndElement()
            writer.WriteStartElement("MCD1")
            ' WriteString(Nothing) writes no text, which leaves MCD1 and MCD2 without content.
            writer.WriteString(Nothing)
            writer.WriteEndElement()
            writer.WriteStartElement("MCN1")
            writer.WriteString("0")
            writer.WriteEndElement()
            writer.WriteStartElement("MCD2")
            writer.WriteString(Nothing)
            writer.WriteEndElement()
            writer.WriteStartElement("MCN2")
            writer.WriteString("0")
            writer.WriteEndElement()
            writer.WriteStartElement("MCR")
            writer.WriteString("0")
            writer.WriteEndElement()
            writer.WriteStartElement("MCI")
            writer.WriteString("0")
            writer.WriteEndElement()
            writer.WriteStartElement("MCJ")
            writer.WriteString("0")
            writer.WriteEndElement()
            writer.WriteStartElement("MCIndex")
            writer.WriteString("0")
            writer.WriteEndElement()
            writer.WriteStartElement("MCSettingChain")
            writer.WriteString("0")
            writer.WriteEndElement()
            writer.WriteStartElement("MCSettingAlternate")
            writer.WriteString("0")
            writer.WriteEndElement()
            ' Closes the Point element of the Negativ layout.
            writer.WriteEndElement()
        End If

        If myPoints.ProzessRichtung = ProcessDirection.Positiv Then
            ' Positiv layout: the extended end point is X, Y and Z, Koordinaten1 is the X0 to Z0
            ' origin, the azimuth is AngleX and the angle from +Z is AngleZ, with CavityType 1.
            ' Every computed value is fixed to four decimals by "F4".
            writer.WriteStartElement("Point")
            writer.WriteAttributeString("N", pID)
            'Pointsseite
            writer.WriteStartElement("X")
            ' For the example vector (3,0,4) from the origin, X is written as 15.0000 and Z as
            ' 20.0000.
            writer.WriteString(endpointX.ToString("F4", nbfi))
            writer.WriteEndElement()
            writer.WriteStartElement("Y")
            writer.WriteString(endpointY.ToString("F4", nbfi))
            writer.WriteEndElement()
            writer.WriteStartElement("Z")
            writer.WriteString(endpointZ.ToString("F4", nbfi))
            writer.WriteEndElement()
            writer.WriteStartElement("Rot")
            writer.WriteString(myPoints.Winkel.Endwinkel.ToString(nbfi))
            writer.WriteEndElement()
            'Elektrodenseite
            writer.WriteStartElement("FromDistance")
            ' The fixed extension of 20 is written as 20.0000, independent of the coordinates.
            writer.WriteString(myseg.ToString("F4", nbfi))
            writer.WriteEndElement()
            writer.WriteStartElement("X0")
            writer.WriteString(myPoints.Koordinaten1.X.ToString("F4", nbfi))
            writer.WriteEndElement()
            writer.WriteStartElement("Y0")
            writer.WriteString(myPoints.Koordinaten1.Y.ToString("F4", nbfi))
            writer.WriteEndElement()
            writer.WriteStartElement("Z0")
            writer.WriteString(myPoints.Koordinaten1.Z.ToString("F4", nbfi))
            writer.WriteEndElement()
            writer.WriteStartElement("AngleX")
            ' AngleX is myWinkel3 with four decimals; for the example vector (3,0,4) it is 0.0000
            ' because dy is 0 and dx is positive.
            writer.WriteString(myWinkel3.ToString("F4", nbfi))
            writer.WriteEndElement()
            writer.WriteStartElement("CavityType")
            writer.WriteString("1")
            writer.WriteEndElement()
            writer.WriteStartElement("Zf")
            writer.WriteString("0")
            writer.WriteEndElement()
            writer.WriteStartElement("AngleZ")
            ' AngleZ is myWinkel1; for (3,0,4) it is 36.8699.
            writer.WriteString(myWinkel1.ToString("F4", nbfi))
            writer.WriteEndElement()
            writer.WriteStartElement("CreationDate")
            writer.WriteString(Functions.myEnvrionment.Datum)
            writer.WriteEndElement()
            writer.WriteStartElement("ModificationDate")
            writer.WriteString(Functions.myEnvrionment.Datum)
            writer.WriteEndElement()
            writer.WriteStartElement("AxisA")
            writer.WriteString("0")
            writer.WriteEndElement()
            writer.WriteStartElement("AxisB")
            writer.WriteString("0")
            writer.WriteEndElement()
            writer.WriteStartElement("SpecificCavity")
            writer.WriteString("0")
            writer.WriteEndElement()
            writer.WriteStartElement("MCType")
            writer.WriteString("0")
            writer.WriteEndElement()
            writer.WriteStartElement("MCD1")
            writer.WriteString("")
            writer.WriteEndElement()
            writer.WriteStartElement("MCN1")
            writer.WriteString("0")
            writer.WriteEndElement()
            writer.WriteStartElement("MCD2")
            writer.WriteString("")
            writer.WriteEndElement()
            writer.WriteStartElement("MCN2")
            writer.WriteString("0")
            writer.WriteEndElement()
            writer.WriteStartElement("MCR")
            writer.WriteString("0")
            writer.WriteEndElement()
            writer.WriteStartElement("MCI")
            writer.WriteString("0")
            writer.WriteEndElement()
            writer.WriteStartElement("MCJ")
            writer.WriteString("0")
            writer.WriteEndElement()
            writer.WriteStartElement("MCIndex")
            writer.WriteString("0")
            writer.WriteEndElement()
            writer.WriteStartElement("MCSettingChain")
            writer.WriteString("0")
            writer.WriteEndElement()
            writer.WriteStartElement("MCSettingAlternate")
            writer.WriteString("0")
            writer.WriteEndElement()
            ' Xf and Yf occur only in the Positiv layout, both fixed to 0.
            writer.WriteStartElement("Xf")
            writer.WriteString("0")
            writer.WriteEndElement()
            writer.WriteStartElement("Yf")
            writer.WriteString("0")
            writer.WriteEndElement()
            writer.WriteEndElement()
        End If

    End Sub

#End Region

#Region "Definition Tools"

    ''' <summary>
    ''' Writes one Tool element numbered pID for one pass of an entry. finitionstyp selects the name
    ''' suffix and the UnderSize value: 1 gives _R with Untermass.schruppen, 2 gives _F with
    ''' schlichten, 3 gives _SF with vorschlichten, and 4 gives _P with polish. Any other value
    ''' leaves Name and UnderSize without text.
    ''' </summary>
    Private Sub definiereAgieXMLTools(ByVal pID As String, ByRef myTool As ElektrodenDaten, ByVal writer As System.Xml.XmlTextWriter, ByVal finitionstyp As Integer, ByVal unterMass As Double)
        writer.WriteStartElement("Tool")
        writer.WriteAttributeString("N", pID)
        writer.WriteStartElement("FinitionType")
        'Weil es aktuell keine Drahtermassnahmen gibt sollen bei einem Draht immer nur die Endbearbeiten gewählt werden können
        If myTool.gesamtElektrodenMenge > 1 Then
            ' With more than one electrode in total, a pass number from 1 to 4 is written as it
            ' is; a value outside that range writes no FinitionType text.
            If finitionstyp = 1 Then
                writer.WriteString(finitionstyp.ToString(nbfi))
            End If
            If finitionstyp = 2 Then

                writer.WriteString(finitionstyp.ToString(nbfi))
            End If
            If finitionstyp = 3 Then

                writer.WriteString(finitionstyp.ToString(nbfi))
            End If

            If finitionstyp = 4 Then

                writer.WriteString(finitionstyp.ToString(nbfi))
            End If
        Else
            ' WriteString(1) turns the Integer into the text "1" implicitly; an entry whose total
            ' is 1 or less gets FinitionType 1 whatever finitionstyp is.
            writer.WriteString(1)
        End If

        writer.WriteEndElement()
        writer.WriteStartElement("Name")
        ' Without the name addition, every tool of the same name and pass gets the same Name, for
        ' example ELE5_F for each of two finishing electrodes. With it, the tool number is
        ' appended, so tool 7 with pass 2 becomes ELE5_F7.
        If globalConfigHmi.NamenZusatzErzeugen = False Then
            If finitionstyp = 1 Then

                writer.WriteString(myTool.Name.ToUpper + "_R")
            End If
            If finitionstyp = 2 Then

                writer.WriteString(myTool.Name.ToUpper + "_F")
            End If
            If finitionstyp = 3 Then

                writer.WriteString(myTool.Name.ToUpper + "_SF")
            End If

            If finitionstyp = 4 Then

                writer.WriteString(myTool.Name.ToUpper + "_P")
            End If
        Else

            If finitionstyp = 1 Then

                writer.WriteString(myTool.Name.ToUpper + "_R" + pID.ToString(nbfi))
            End If
            If finitionstyp = 2 Then

                writer.WriteString(myTool.Name.ToUpper + "_F" + pID.ToString(nbfi))
            End If
            If finitionstyp = 3 Then

                writer.WriteString(myTool.Name.ToUpper + "_SF" + pID.ToString(nbfi))
            End If

            If finitionstyp = 4 Then

                writer.WriteString(myTool.Name.ToUpper + "_P" + pID.ToString(nbfi))
            End If

        End If

        writer.WriteEndElement()
        writer.WriteStartElement("X")
        writer.WriteString("0")
        writer.WriteEndElement()
        writer.WriteStartElement("Y")
        writer.WriteString("0")
        writer.WriteEndElement()
        writer.WriteStartElement("Z")
        writer.WriteString("0")
        writer.WriteEndElement()
        writer.WriteStartElement("C")
        writer.WriteString("0")
        writer.WriteEndElement()
        writer.WriteStartElement("MagPos")
        ' MagPos is the entry's MagazinNr, so all tools written for one entry share the same
        ' magazine position.
        writer.WriteString(myTool.MagazinNr.ToString(nbfi))
        writer.WriteEndElement()
        writer.WriteStartElement("Inertie")
        writer.WriteString("1")
        writer.WriteEndElement()
        writer.WriteStartElement("UnderSize")
        ' UnderSize follows the same 1 to 4 mapping as the name suffix, taken from the entry's
        ' Untermass values.
        If finitionstyp = 1 Then

            writer.WriteString(myTool.Untermass.schruppen.ToString(nbfi))
        End If
        If finitionstyp = 2 Then

            writer.WriteString(myTool.Untermass.schlichten.ToString(nbfi))
        End If
        If finitionstyp = 3 Then
            writer.WriteString(myTool.Untermass.vorschlichten.ToString(nbfi))
        End If

        If finitionstyp = 4 Then

            writer.WriteString(myTool.Untermass.polish.ToString(nbfi))
        End If

        writer.WriteEndElement()
        writer.WriteStartElement("CreationDate")
        writer.WriteString(Functions.myEnvrionment.Datum)
        writer.WriteEndElement()
        writer.WriteStartElement("ModificationDate")
        writer.WriteString(Functions.myEnvrionment.Datum)
        writer.WriteEndElement()
        writer.WriteStartElement("Radius")
        writer.WriteString("0")
        writer.WriteEndElement()
        writer.WriteStartElement("ChipID")
        writer.WriteString(Nothing)
        writer.WriteEndElement()
        ' Closes the Tool element.
        writer.WriteEndElement()


    End Sub

#End Region

#Region "Definition Piece"
    ''' <summary>
    ''' Writes the single Piece element numbered pID with the workpiece's name in upper case and
    ''' fixed zero placement values; MagPos and ChipID are written without text.
    ''' </summary>
    Private Sub definiereAgieXmlPiece(ByVal pID As String, ByRef myWerkstueck As Werkstueck, ByVal writer As System.Xml.XmlTextWriter)
        writer.WriteStartElement("Piece")
        writer.WriteAttributeString("N", pID)
        writer.WriteStartElement("Name")
        writer.WriteString(myWerkstueck.Name.ToUpper)
        writer.WriteEndElement()
        writer.WriteStartElement("X")
        writer.WriteString("0")
        writer.WriteEndElement()
        writer.WriteStartElement("Y")
        writer.WriteString("0")
        writer.WriteEndElement()
        writer.WriteStartElement("Z")
        writer.WriteString("0")
        writer.WriteEndElement()
        writer.WriteStartElement("Rot")
        writer.WriteString("0")
        writer.WriteEndElement()
        writer.WriteStartElement("HBac")
        writer.WriteString("0")
        writer.WriteEndElement()
        writer.WriteStartElement("Palette")
        writer.WriteString("0")
        writer.WriteEndElement()
        writer.WriteStartElement("MagPos")
        writer.WriteString(Nothing)
        writer.WriteEndElement()
        writer.WriteStartElement("Mandrin")
        writer.WriteString("0")
        writer.WriteEndElement()
        writer.WriteStartElement("CreationDate")
        writer.WriteString(Functions.myEnvrionment.Datum)
        writer.WriteEndElement()
        writer.WriteStartElement("ModificationDate")
        writer.WriteString(Functions.myEnvrionment.Datum)
        writer.WriteEndElement()
        writer.WriteStartElement("PartAxisA")
        writer.WriteString("0")
        writer.WriteEndElement()
        writer.WriteStartElement("PartAxisB")
        writer.WriteString("0")
        writer.WriteEndElement()
        writer.WriteStartElement("ChipID")
        writer.WriteString(Nothing)
        writer.WriteEndElement()
        writer.WriteEndElement()
    End Sub
#End Region

#Region "Definition Job"
    ''' <summary>
    ''' Schreibt den Anfang vom Job mit rein
    ''' </summary>
    ''' <param name="pID"></param>
    ''' <param name="myWerkstueck"></param>
    ''' <param name="writer"></param>
    ''' <remarks></remarks>
    Private Sub definiereAgieXMLJob(ByVal pID As String, ByRef myWerkstueck As Werkstueck, ByVal writer As System.Xml.XmlTextWriter)

        ' Version is written directly under the Jobs root before Job is opened. The Job element
        ' opened next is not closed in this method: exportierePP writes the remaining sections
        ' into it and closes it at the end.
        writer.WriteStartElement("Version")
        writer.WriteString("7.0.0")
        writer.WriteEndElement()
        writer.WriteStartElement("Job")
        ' The Name attribute is AusgabeDatei, so exportierePP must set it before this call.
        writer.WriteAttributeString("Name", Functions.myEnvrionment.AusgabeDatei)
        writer.WriteStartElement("Comment")
        writer.WriteString(Nothing)
        writer.WriteEndElement()
        writer.WriteStartElement("Type")
        writer.WriteString("1")
        writer.WriteEndElement()
        writer.WriteStartElement("FlushingOnAtStart")
        ' Each of the five flags from globalConfigHmi is written as 1 when True and as 0
        ' otherwise.
        If globalConfigHmi.FlushingOnAtStart = True Then
            writer.WriteString("1")
        Else
            writer.WriteString("0")
        End If
        writer.WriteEndElement()
        writer.WriteStartElement("TankEmptyingAtEnd")
        If globalConfigHmi.TankEmptyingAtEnd = True Then
            writer.WriteString("1")
        Else
            writer.WriteString("0")
        End If
        writer.WriteEndElement()
        writer.WriteStartElement("FlushingOffAtEnd")
        If globalConfigHmi.FlushingOffAtEnd = True Then
            writer.WriteString("1")
        Else
            writer.WriteString("0")
        End If
        writer.WriteEndElement()
        writer.WriteStartElement("UnloadToolAtEnd")
        If globalConfigHmi.UnloadToolAtEnd = True Then
            writer.WriteString("1")
        Else
            writer.WriteString("0")
        End If
        writer.WriteEndElement()
        writer.WriteStartElement("UnloadPalletAtEnd")
        If globalConfigHmi.UnloadPalletAtEnd = True Then
            writer.WriteString("1")
        Else
            writer.WriteString("0")
        End If
        writer.WriteEndElement()
        writer.WriteStartElement("CreationDate")
        writer.WriteString(Functions.myEnvrionment.Datum)
        writer.WriteEndElement()
        writer.WriteStartElement("ModificationDate")
        writer.WriteString(Functions.myEnvrionment.Datum)
        writer.WriteEndElement()
        writer.WriteStartElement("IsoHeader")
        writer.WriteString(Nothing)
        writer.WriteEndElement()
        writer.WriteStartElement("IsoFooter")
        writer.WriteString(Nothing)
        writer.WriteEndElement()
        writer.WriteStartElement("IsoGeneric")
        writer.WriteString(Nothing)
        writer.WriteEndElement()
        writer.WriteStartElement("IsoGenerationDate")
        writer.WriteString(Functions.myEnvrionment.Datum)
        writer.WriteEndElement()
        writer.WriteStartElement("CoherenceModificationDate")
        writer.WriteString(Functions.myEnvrionment.Datum)
        writer.WriteEndElement()
        writer.WriteStartElement("PartExpressSeq")
        ' PartExpressSeq is always written as -1; the other ISO and profile fields are left
        ' without text.
        writer.WriteString("-1")
        writer.WriteEndElement()
        writer.WriteStartElement("JobProfile")
        writer.WriteString(Nothing)
        writer.WriteEndElement()
        writer.WriteStartElement("JobWorkshop")
        writer.WriteString(Nothing)
        writer.WriteEndElement()
    End Sub
#End Region

#End Region

#Region "Gestion des loops"

    ''' <summary>
    ''' Maps a workpiece material symbol to its numeric code after trimming and upper-casing, so "
    ''' al" gives 10; any symbol outside the six gives 0, the Integer default. It pairs with
    ''' erzeugeMaterialWkst, so a change to one mapping needs the same change in the other.
    ''' </summary>
    Private Function erzeugeMaterialCodeWkst(ByVal Material As String) As Integer
        ' VB's Trim also turns Nothing into an empty string, so the ToUpper calls below always get
        ' a string.
        Material = Trim(Material)
        'Bei der Untersuchung des Quell-Codes in Form der gelieferten "Projekt.ppx" wurden bisher folgende Bezeichner für das Material angetroffen:
        ''CU' für Kupfer, 'ECC' für Reßyx, 'AC' für Aluminium, 'AL' für Ergal 55, 'TI' für Titan und 'AM' für Amerval.
        Dim MaterialCode As Integer
        ' The If lines are independent of each other, but the six symbols differ, so at most one
        ' of them sets the code.
        If Material.ToUpper = "CU" Then MaterialCode = 1
        If Material.ToUpper = "ECC" Then MaterialCode = 3
        If Material.ToUpper = "AC" Then MaterialCode = 6
        If Material.ToUpper = "AL" Then MaterialCode = 10
        If Material.ToUpper = "TI" Then MaterialCode = 14
        If Material.ToUpper = "AM" Then MaterialCode = 17

        Return MaterialCode
    End Function

    ''' <summary>
    ''' übersetzt den MaterialCoede auf die Werkstückbezeichnung
    ''' </summary>
    ''' <param name="mCode"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function erzeugeMaterialWkst(ByVal mCode As Integer) As String
        ' Inverse of erzeugeMaterialCodeWkst: 10 gives "AL", and any code outside the six leaves
        ' the empty string set here.
        Dim myMaterial As String = ""

        If mCode = 1 Then myMaterial = "CU"
        If mCode = 3 Then myMaterial = "ECC"
        If mCode = 6 Then myMaterial = "AC"
        If mCode = 10 Then myMaterial = "AL"
        If mCode = 14 Then myMaterial = "TI"
        If mCode = 17 Then myMaterial = "AM"

        Return myMaterial
    End Function


    ''' <summary>
    ''' Maps an electrode material symbol to its code in the same trimmed, case-insensitive way:
    ''' "cuw " gives 3, and an unknown symbol gives 0.
    ''' </summary>
    Private Function erzeugeMaterialCodeTool(ByVal Material As String) As Integer
        Material = Trim(Material)
        'Bei der Untersuchung des Quell-Codes in Form der gelieferten "Projekt.ppx" wurden bisher folgende Bezeichner für das Material angetroffen:
        'CU (Kupfer), GF (Graphit), CUW und AC
        Dim MaterialCode As Integer
        If Material.ToUpper = "CU" Then MaterialCode = 1
        If Material.ToUpper = "GF" Then MaterialCode = 2
        If Material.ToUpper = "CUW" Then MaterialCode = 3
        If Material.ToUpper = "AC" Then MaterialCode = 6

        Return MaterialCode
    End Function

    ''' <summary>
    ''' übersetzt den MaterialCoede auf die Tool Bezeichnung
    ''' </summary>
    ''' <param name="mCode"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function erzeugeMaterialTool(ByVal mCode As Integer) As String
        ' Inverse of erzeugeMaterialCodeTool; any code other than 1, 2, 3 or 6 gives the empty
        ' string.
        Dim myMaterial As String = ""

        If mCode = 1 Then myMaterial = "CU"
        If mCode = 2 Then myMaterial = "GF"
        If mCode = 3 Then myMaterial = "CUW"
        If mCode = 6 Then myMaterial = "AC"
        Return myMaterial
    End Function


    ''' <summary>
    ''' Die Funktion schreibt die Shape mit der Nummer pID.
    ''' Die Werkstückdaten werden über die myWerkstueck Liste versorgt. Im moment auf dem Index 0 beschränkt
    ''' </summary>
    ''' <param name="pid"></param>
    ''' <param name="writer"></param>
    ''' <param name="mytempList"></param>
    ''' <param name="myWerkstueck"></param>
    ''' <remarks>Da die Definition der Shaps eine sehr große Programmierarbeit erfordert 
    ''' ist diese ebenfalls soweit wie möglich mit einem Baustein hinterlegt. Darum wurden die Teilnummern bewusst variabel gehalten.</remarks>
    Private Sub definiereAgieXMLShape2(ByVal pid As Integer, ByVal writer As System.Xml.XmlTextWriter, ByVal mytempList As List(Of ElektrodenDaten), ByVal myWerkstueck As List(Of Werkstueck))
        ' The position of Auslenkung in this list is the cycle number written as PrepGCycle and
        ' GCycle: "Cylinder" gives 5 and "nix" gives 0. The match is an exact string match.
        Dim GCycle As List(Of String) = New List(Of String) From {"nix", "Down", "Down / Orb", "Down / Expan", "Isogap", "Cylinder", "Cone", "Diag", "Helic", "Traj"}
        Dim PrepGCycle = GCycle.IndexOf(mytempList(0).Auslenkung)
        ' A value that is not in the list, including Nothing, falls back to 1, the position of
        ' "Down".
        If PrepGCycle = -1 Then
            PrepGCycle = 1
        End If
        ' Nearly every field comes from the first entry of mytempList, which holds only entries of
        ' one name, so the list must not be empty. The other entries count only toward the point
        ' range and the ShapePoint elements.
        writer.WriteStartElement("Shape")
        writer.WriteAttributeString("N", pid)
        writer.WriteStartElement("CreationDate")
        writer.WriteString(Functions.myEnvrionment.Datum)
        writer.WriteEndElement()
        writer.WriteStartElement("ModificationDate")
        writer.WriteString(Functions.myEnvrionment.Datum)
        writer.WriteEndElement()

        writer.WriteStartElement("Comment")
        writer.WriteString(Nothing)
        writer.WriteEndElement()

        writer.WriteStartElement("ElectMaterialCode")
        ' The electrode code is taken from the trimmed, upper-cased symbol, while the symbol
        ' fields below write Material exactly as stored.
        writer.WriteString(erzeugeMaterialCodeTool(mytempList(0).Material).ToString(nbfi))
        writer.WriteEndElement()

        writer.WriteStartElement("PieceMaterialCode")
        ' The workpiece Material is a numeric code. Turning it into a symbol and back gives the
        ' same code for the six known codes and 0 for any other: 10 goes to "AL" and back to 10,
        ' while 5 goes to "" and then to 0.
        writer.WriteString(erzeugeMaterialCodeWkst(erzeugeMaterialWkst(myWerkstueck(0).Material)).ToString(nbfi))
        writer.WriteEndElement()

        writer.WriteStartElement("PrepElectMaterialSymb")
        writer.WriteString(mytempList(0).Material)
        writer.WriteEndElement()

        writer.WriteStartElement("ElectMaterialSymb")
        writer.WriteString(mytempList(0).Material)
        writer.WriteEndElement()

        writer.WriteStartElement("PrepPieceMaterialSymb")
        writer.WriteString(erzeugeMaterialWkst(myWerkstueck(0).Material))
        writer.WriteEndElement()

        writer.WriteStartElement("PieceMaterialSymb")
        writer.WriteString(erzeugeMaterialWkst(myWerkstueck(0).Material))
        writer.WriteEndElement()

        'ApplicationType 1 = Werkstück, 2 = Draht, 3 = Halbzeug
        writer.WriteStartElement("PrepApplicationType")
        writer.WriteString("1")
        writer.WriteEndElement()

        writer.WriteStartElement("ApplicationType")
        writer.WriteString("1")
        writer.WriteEndElement()

        ' The first pass present on the first entry decides the surface quality written to both
        ' fields; see erzeugeQuali.
        Dim myPrepSurfaceFinishingCHvalue = erzeugeQuali(mytempList)

        writer.WriteStartElement("PrepSurfaceFinishingCH")
        writer.WriteString(myPrepSurfaceFinishingCHvalue)
        writer.WriteEndElement()

        writer.WriteStartElement("SurfaceFinishingCH")
        writer.WriteString(myPrepSurfaceFinishingCHvalue)
        writer.WriteEndElement()


        'Oberflächenrauehigkeit

        writer.WriteStartElement("PrepDepth")
        writer.WriteString("0.001")
        writer.WriteEndElement()

        writer.WriteStartElement("EDMDepth")
        writer.WriteString("0.001")
        writer.WriteEndElement()

        writer.WriteStartElement("AdjDepth")
        writer.WriteString("0.001")
        writer.WriteEndElement()

        writer.WriteStartElement("ToolLength")
        ' ToolLength and PrepToolLength both use the Totalhoehe of the first entry.
        writer.WriteString(mytempList(0).Totalhoehe.ToString(nbfi))
        writer.WriteEndElement()

        writer.WriteStartElement("PrepToolLength")
        writer.WriteString(mytempList(0).Totalhoehe.ToString(nbfi))
        writer.WriteEndElement()

        writer.WriteStartElement("PrepWearSpeedPriority")
        writer.WriteString("2")
        writer.WriteEndElement()

        writer.WriteStartElement("WearSpeedPriority")
        writer.WriteString("2")
        writer.WriteEndElement()

        writer.WriteStartElement("PrepCHSpeedPriority")
        writer.WriteString("2")
        writer.WriteEndElement()

        writer.WriteStartElement("CHSpeedPriority")
        writer.WriteString("2")
        writer.WriteEndElement()

        writer.WriteStartElement("PrepGCycle")
        writer.WriteString(PrepGCycle.ToString(nbfi))
        writer.WriteEndElement()

        writer.WriteStartElement("GCycle")
        writer.WriteString(PrepGCycle.ToString(nbfi))
        writer.WriteEndElement()

        writer.WriteStartElement("PrepCavityStyle")
        writer.WriteString("1")
        writer.WriteEndElement()

        writer.WriteStartElement("CavityStyle")
        writer.WriteString("1")
        writer.WriteEndElement()

        writer.WriteStartElement("PrepCavityAngle")
        writer.WriteString("0")
        writer.WriteEndElement()

        writer.WriteStartElement("CavityAngle")
        writer.WriteString("0")
        writer.WriteEndElement()

        writer.WriteStartElement("PrepMaxArea")
        ' PrepMaxArea is the projection area times 0.01, so 2500 becomes 25; MaxArea stays 0.
        writer.WriteString((mytempList(0).Projektionsflaeche * 0.01).ToString(nbfi))
        writer.WriteEndElement()

        writer.WriteStartElement("MaxArea")
        writer.WriteString("0")
        writer.WriteEndElement()

        writer.WriteStartElement("PreMilledCavity")
        writer.WriteString("0")
        writer.WriteEndElement()

        writer.WriteStartElement("LateralExtraThickness")
        writer.WriteString("0")
        writer.WriteEndElement()

        writer.WriteStartElement("FrontalExtraThickness")
        writer.WriteString("0")
        writer.WriteEndElement()

        writer.WriteStartElement("PrepPulseType")
        writer.WriteString(Nothing)
        writer.WriteEndElement()

        writer.WriteStartElement("PulseType")
        writer.WriteString(Nothing)
        writer.WriteEndElement()

        writer.WriteStartElement("PrepQCode")
        writer.WriteString(Nothing)
        writer.WriteEndElement()

        writer.WriteStartElement("QCode")
        writer.WriteString(Nothing)
        writer.WriteEndElement()

        writer.WriteStartElement("ProtectionPieceAttack")
        writer.WriteString("0")
        writer.WriteEndElement()

        writer.WriteStartElement("ProtectionCC")
        writer.WriteString("1")
        writer.WriteEndElement()

        writer.WriteStartElement("ProtectionSpacc")
        writer.WriteString("1")
        writer.WriteEndElement()

        writer.WriteStartElement("ProtectionOnBadMachining")
        writer.WriteString("0")
        writer.WriteEndElement()


        writer.WriteStartElement("AttackSensitivelessTime")
        writer.WriteString("0")
        writer.WriteEndElement()

        writer.WriteStartElement("PrepFlushingM70")
        writer.WriteString("A1B0C0D0")
        writer.WriteEndElement()

        writer.WriteStartElement("FlushingM70")
        writer.WriteString("A1B0C0D0")
        writer.WriteEndElement()

        writer.WriteStartElement("AspirM71")
        writer.WriteString(Nothing)
        writer.WriteEndElement()

        writer.WriteStartElement("PrepSpinSpeed")
        writer.WriteString("0")
        writer.WriteEndElement()

        writer.WriteStartElement("SpinSpeed")
        writer.WriteString("0")
        writer.WriteEndElement()

        writer.WriteStartElement("PrepSpinCode")
        writer.WriteString("5")
        writer.WriteEndElement()

        writer.WriteStartElement("SpinCode")
        writer.WriteString("5")
        writer.WriteEndElement()

        writer.WriteStartElement("PrepDownTranslationRadius")
        writer.WriteString(Nothing)
        writer.WriteEndElement()

        writer.WriteStartElement("DownTranslationRadius")
        writer.WriteString(Nothing)
        writer.WriteEndElement()

        writer.WriteStartElement("PrepCycleISOSubProg")
        writer.WriteString("0")
        writer.WriteEndElement()

        writer.WriteStartElement("CycleISOSubProg")
        writer.WriteString("0")
        writer.WriteEndElement()

        writer.WriteStartElement("PrepCycleFinishingType")
        writer.WriteString(Nothing)
        writer.WriteEndElement()

        writer.WriteStartElement("CycleFinishingType")
        writer.WriteString(Nothing)
        writer.WriteEndElement()

        writer.WriteStartElement("PrepCycleAngle")
        writer.WriteString("0")
        writer.WriteEndElement()

        writer.WriteStartElement("CycleAngle")
        writer.WriteString("0")
        writer.WriteEndElement()

        writer.WriteStartElement("PrepAngul")
        writer.WriteString("0")
        writer.WriteEndElement()

        writer.WriteStartElement("Angul")
        writer.WriteString("0")
        writer.WriteEndElement()

        writer.WriteStartElement("PrepCycleCornersNb")
        writer.WriteString("4")
        writer.WriteEndElement()

        writer.WriteStartElement("CycleCornersNb")
        writer.WriteString("4")
        writer.WriteEndElement()

        writer.WriteStartElement("PrepCycleHelicStep")
        writer.WriteString("0")
        writer.WriteEndElement()

        writer.WriteStartElement("CycleHelicStep")
        writer.WriteString("0")
        writer.WriteEndElement()

        'die Liste mytempList enthält namenstechnisch nur die Elektroden eines Typs
        writer.WriteStartElement("TechnoName")
        ' TechnoName joins "S", the electrode symbol as stored and the workpiece symbol: CU with
        ' workpiece code 10 gives SCUAL, and an unknown workpiece code leaves just SCU.
        writer.WriteString("S" + mytempList(0).Material + erzeugeMaterialWkst(myWerkstueck(0).Material))
        writer.WriteEndElement()

        writer.WriteStartElement("JobReportToolList")
        Dim gesamtElektrodenAnzahl As Int16 = mytempList.Count
        Dim myStartPunkt As Int16 = mytempList(0).StartwertPoints
        ' The total number of tools for this name; it decides both the tool range below and how
        ' many ShapeTool elements follow.
        Dim anzahlvonverschiedenenWerkzeugtypeninUrdMenge As Int16 = mytempList(0).getGesamtAnzahlElektroden

        ' One tool gives its number alone. More tools give a range from StartwertTools to
        ' StartwertTools + count - 1, so a start of 4 with 3 tools gives 4-6.
        If anzahlvonverschiedenenWerkzeugtypeninUrdMenge = 1 Then
            writer.WriteString(mytempList(0).StartwertTools.ToString(nbfi))
        Else
            Dim bereich As String = mytempList(0).StartwertTools.ToString(nbfi) + "-" + (mytempList(0).StartwertTools + anzahlvonverschiedenenWerkzeugtypeninUrdMenge - 1).ToString(nbfi)
            writer.WriteString(bereich)
        End If
        writer.WriteEndElement()


        writer.WriteStartElement("JobReportPieceList")
        writer.WriteString("1")
        writer.WriteEndElement()
        writer.WriteStartElement("JobReportPointList")


        ' The point range counts the entries of this name from StartwertPoints, so a start of 3
        ' with 2 entries gives 3-4. It relies on the grouping sort in exportierePP, which keeps
        ' the points of one name consecutive.
        If gesamtElektrodenAnzahl = 1 Then
            writer.WriteString(myStartPunkt.ToString(nbfi))
        Else
            Dim bereich As String = myStartPunkt.ToString(nbfi) + "-" + (myStartPunkt + gesamtElektrodenAnzahl - 1).ToString(nbfi)
            writer.WriteString(bereich)
        End If

        writer.WriteEndElement()


        ' MachiningPassNbr counts the pass flags set on the first entry; an entry with only the
        ' IsSchruppEle and IsSchlichtEle flags gives 2.
        Dim myMachiningPassNbr = 0

        If mytempList(0).WorkTyp.IsSchruppEle Then
            myMachiningPassNbr += 1
        End If

        If mytempList(0).WorkTyp.IsVorschlichtEle Then
            myMachiningPassNbr += 1
        End If

        If mytempList(0).WorkTyp.IsSchlichtEle Then
            myMachiningPassNbr += 1
        End If

        If mytempList(0).WorkTyp.IsPolishEle Then
            myMachiningPassNbr += 1
        End If

        writer.WriteStartElement("MachiningPassNbr")
        writer.WriteString(myMachiningPassNbr.ToString(nbfi))
        writer.WriteEndElement()

        writer.WriteStartElement("CalculatedArea")
        writer.WriteString("0")
        writer.WriteEndElement()

        writer.WriteStartElement("PrepInvPolarity")
        writer.WriteString("0")
        writer.WriteEndElement()

        writer.WriteStartElement("InvPolarity")
        writer.WriteString("0")
        writer.WriteEndElement()

        writer.WriteStartElement("PrepAdditionalRadius")
        writer.WriteString(Nothing)
        writer.WriteEndElement()

        writer.WriteStartElement("AdditionalRadius")
        writer.WriteString(Nothing)
        writer.WriteEndElement()

        writer.WriteStartElement("PrepTrajWithoutCAxis")
        writer.WriteString("0")
        writer.WriteEndElement()

        writer.WriteStartElement("TrajWithoutCAxis")
        writer.WriteString("0")
        writer.WriteEndElement()

        writer.WriteStartElement("PrepToolRadius")
        writer.WriteString("0")
        writer.WriteEndElement()

        writer.WriteStartElement("ToolRadius")
        writer.WriteString("0")
        writer.WriteEndElement()

        writer.WriteStartElement("TrajMode")
        writer.WriteString(Nothing)
        writer.WriteEndElement()

        writer.WriteStartElement("PrepContouringRemovalType")
        writer.WriteString("0")
        writer.WriteEndElement()

        writer.WriteStartElement("ContouringRemovalType")
        writer.WriteString("0")
        writer.WriteEndElement()

        writer.WriteStartElement("TruncateAngle")
        writer.WriteString(Nothing)
        writer.WriteEndElement()

        writer.WriteStartElement("PrepTruncateAngle")
        writer.WriteString(Nothing)
        writer.WriteEndElement()

        writer.WriteStartElement("MegaSizeOptimization")
        writer.WriteString("0")
        writer.WriteEndElement()

        writer.WriteStartElement("EDMGenerationUpToDate")
        writer.WriteString("1")
        writer.WriteEndElement()

        writer.WriteStartElement("PrepAdditionalDistanceX")
        writer.WriteString(Nothing)
        writer.WriteEndElement()

        writer.WriteStartElement("AdditionalDistanceX")
        writer.WriteString(Nothing)
        writer.WriteEndElement()

        writer.WriteStartElement("PrepAdditionalDistanceY")
        writer.WriteString(Nothing)
        writer.WriteEndElement()

        writer.WriteStartElement("AdditionalDistanceY")
        writer.WriteString(Nothing)
        writer.WriteEndElement()

        writer.WriteStartElement("PrepApproachPath")
        writer.WriteString(Nothing)
        writer.WriteEndElement()

        writer.WriteStartElement("ApproachPath")
        writer.WriteString(Nothing)
        writer.WriteEndElement()

        writer.WriteStartElement("PrepDielectricType")
        writer.WriteString("0")
        writer.WriteEndElement()

        writer.WriteStartElement("DielectricType")
        writer.WriteString("0")
        writer.WriteEndElement()

        writer.WriteStartElement("AdjCycleHelicStep")
        writer.WriteString("0")
        writer.WriteEndElement()

        writer.WriteStartElement("NotEmergingHole")
        writer.WriteString("0")
        writer.WriteEndElement()

        writer.WriteStartElement("AmorcState")
        writer.WriteString("0")
        writer.WriteEndElement()

        writer.WriteStartElement("AmorcTime")
        writer.WriteString("0")
        writer.WriteEndElement()

        writer.WriteStartElement("MultiCyclesCavity")
        writer.WriteString("0")
        writer.WriteEndElement()

        writer.WriteStartElement("PrepDownTranslationType")
        writer.WriteString(Nothing)
        writer.WriteEndElement()

        writer.WriteStartElement("DownTranslationType")
        writer.WriteString(Nothing)
        writer.WriteEndElement()

        writer.WriteStartElement("PrepLateralShape")
        writer.WriteString("0")
        writer.WriteEndElement()

        writer.WriteStartElement("LateralShape")
        writer.WriteString("0")
        writer.WriteEndElement()

        writer.WriteStartElement("PrepLateralShapeHeight")
        writer.WriteString(Nothing)
        writer.WriteEndElement()

        writer.WriteStartElement("LateralShapeHeight")
        writer.WriteString(Nothing)
        writer.WriteEndElement()

        writer.WriteStartElement("Circumference")
        writer.WriteString("0")
        writer.WriteEndElement()

        writer.WriteStartElement("OptimizedSettingRadius")
        writer.WriteString("0")
        writer.WriteEndElement()

        writer.WriteStartElement("GeometryType")
        writer.WriteString("0")
        writer.WriteEndElement()

        writer.WriteStartElement("GeometrySideA")
        writer.WriteString(Nothing)
        writer.WriteEndElement()

        writer.WriteStartElement("GeometrySideB")
        writer.WriteString(Nothing)
        writer.WriteEndElement()

        writer.WriteStartElement("GeometryDiameter")
        writer.WriteString(Nothing)
        writer.WriteEndElement()

        writer.WriteStartElement("PrepMultiShape")
        writer.WriteString("0")
        writer.WriteEndElement()

        writer.WriteStartElement("MultiShape")
        writer.WriteString("0")
        writer.WriteEndElement()

        writer.WriteStartElement("PrepContourXStartPoint")
        writer.WriteString("0")
        writer.WriteEndElement()

        writer.WriteStartElement("ContourXStartPoint")
        writer.WriteString("0")
        writer.WriteEndElement()

        writer.WriteStartElement("PrepContourYStartPoint")
        writer.WriteString("0")
        writer.WriteEndElement()

        writer.WriteStartElement("ContourYStartPoint")
        writer.WriteString("0")
        writer.WriteEndElement()

        writer.WriteStartElement("PrepContourZStartPoint")
        writer.WriteString("0")
        writer.WriteEndElement()

        writer.WriteStartElement("ContourZStartPoint")
        writer.WriteString("0")
        writer.WriteEndElement()

        writer.WriteStartElement("PrepContourCStartPoint")
        writer.WriteString("0")
        writer.WriteEndElement()

        writer.WriteStartElement("ContourCStartPoint")
        writer.WriteString("0")
        writer.WriteEndElement()

        writer.WriteStartElement("PrepContourXStopPoint")
        writer.WriteString("0")
        writer.WriteEndElement()

        writer.WriteStartElement("ContourXStopPoint")
        writer.WriteString("0")
        writer.WriteEndElement()

        writer.WriteStartElement("PrepContourYStopPoint")
        writer.WriteString("0")
        writer.WriteEndElement()

        writer.WriteStartElement("ContourYStopPoint")
        writer.WriteString("0")
        writer.WriteEndElement()

        writer.WriteStartElement("PrepContourZStopPoint")
        writer.WriteString("0")
        writer.WriteEndElement()

        writer.WriteStartElement("ContourZStopPoint")
        writer.WriteString("0")
        writer.WriteEndElement()

        writer.WriteStartElement("PrepContourCStopPoint")
        writer.WriteString("0")
        writer.WriteEndElement()

        writer.WriteStartElement("ContourCStopPoint")
        writer.WriteString("0")
        writer.WriteEndElement()

        writer.WriteStartElement("PrepContourRightOrLeft")
        writer.WriteString("0")
        writer.WriteEndElement()

        writer.WriteStartElement("ContourRightOrLeft")
        writer.WriteString("0")
        writer.WriteEndElement()

        ''start shapePiece
        writer.WriteStartElement("ShapePieces")
        writer.WriteStartElement("ShapePiece")
        ' The Integer 1 is converted to the text "1", so every shape refers to piece 1, the only
        ' piece written.
        writer.WriteAttributeString("PN", 1)
        writer.WriteStartElement("CreationDate")
        writer.WriteString(Functions.myEnvrionment.Datum)
        writer.WriteEndElement()
        writer.WriteStartElement("ModificationDate")
        writer.WriteString(Functions.myEnvrionment.Datum)
        writer.WriteEndElement()
        writer.WriteEndElement()
        writer.WriteEndElement()

        writer.WriteStartElement("ShapePoints")
        ' Writes one ShapePoint per entry, numbered StartwertPoints + index: a start of 3 with 2
        ' entries gives 3 and 4.
        For index As Int16 = 0 To mytempList.Count - 1
            definiereshapepoint(writer, CShort(mytempList(0).StartwertPoints + index))
        Next
        writer.WriteEndElement()

        writer.WriteStartElement("ShapeTools")
        ' Writes one ShapeTool per tool, numbered StartwertTools + index - 1: a start of 4 with 3
        ' tools gives 4, 5 and 6.
        For index = 1 To anzahlvonverschiedenenWerkzeugtypeninUrdMenge
            definiereshapetool(writer, CShort(mytempList(0).StartwertTools + index) - 1)
        Next

        writer.WriteEndElement()

        'SettingTabelle wird gefüllt -----------------
        Dim mytemp As System.Xml.Linq.XElement = New XElement("SettingTable")
        ' The SettingTable template is built once from fixed literal values, then changed and
        ' written once for each pass present. Each written copy shows the state at the moment it
        ' is written, and every field that changes is set again for each pass.
        mytemp.Add(New XElement("CreationDate", "2013/04/18 17:44:59"))
        mytemp.Add(New XElement("ModificationDate", "2013/04/18 21:29:52"))
        mytemp.Add(New XElement("CodeS", "0"))
        mytemp.Add(New XElement("PrepUnderSize", "0"))
        mytemp.Add(New XElement("UnderSize", "0"))
        ' An element created with only a name, such as HCorrection, is written without content.
        mytemp.Add(New XElement("HCorrection"))
        mytemp.Add(New XElement("WCorrection"))
        mytemp.Add(New XElement("EStart", "0"))
        mytemp.Add(New XElement("EEnd", "0"))
        mytemp.Add(New XElement("PrepToolLength", "0"))
        mytemp.Add(New XElement("ToolLength", "0"))
        mytemp.Add(New XElement("ISOGAPStrategy", "3"))
        mytemp.Add(New XElement("PrepISOGAPStrategy", "3"))
        mytemp.Add(New XElement("ISOGAPStep", "3"))
        mytemp.Add(New XElement("PrepISOGAPStep", "3"))
        mytemp.Add(New XElement("ISOGAPPendul"))
        mytemp.Add(New XElement("PrepISOGAPPendul"))
        ' settingtable refers to the same element as mytemp; no copy is made.
        Dim settingtable As XElement = mytemp

        'Hier wird in den nächsten Schritt gegangen

        'Diese Liste ist die verbliebene Liste für die Elektrodenname und Werkzeuggruppe. Diese Liste kann Unterschiedliche Arbeitsgänge beinhalten aber immer nur
        'zu einer Werkzege gehören
        writer.WriteStartElement("SettingTables")
        ' FTzaehler numbers the written tables 1, 2 and so on, in the order IsSchruppEle,
        ' IsVorschlichtEle, IsSchlichtEle, IsPolishEle, counting only passes that are present: an
        ' entry with only the Vorschlicht and Polish flags gets FT 1 and 2.
        Dim FTzaehler As Integer = 1
        'SCHRUPP
        If mytempList(0).WorkTyp.IsSchruppEle Then
            ' Only PrepUnderSize receives the pass's Untermass value. UnderSize keeps 0, because
            ' Descendants matches the exact element name.
            wertPrepUnderSizeInXelmentÄndern("PrepUnderSize", settingtable, mytempList(0).Untermass.schruppen.ToString(nbfi))
            attributÄndernInXelement(FTzaehler, settingtable, mytempList(0))

            ' Both ISOGAP fields become 3 + FTzaehler, so the first table gets 4 and the second
            ' gets 5, replacing the 3 from the template.
            wertPrepISOGAPStrategyInXelmentÄndern(FTzaehler, "PrepISOGAPStrategy", settingtable, mytempList(0))
            wertPrepISOGAPStrategyInXelmentÄndern(FTzaehler, "PrepISOGAPStep", settingtable, mytempList(0))
            ' WriteTo serialises the element's current state into the SettingTables element that
            ' is being written.
            settingtable.WriteTo(writer)
            FTzaehler += 1
        End If

        If mytempList(0).WorkTyp.IsVorschlichtEle Then
            wertPrepUnderSizeInXelmentÄndern("PrepUnderSize", settingtable, mytempList(0).Untermass.vorschlichten.ToString(nbfi))
            attributÄndernInXelement(FTzaehler, settingtable, mytempList(0))
            wertPrepISOGAPStrategyInXelmentÄndern(FTzaehler, "PrepISOGAPStrategy", settingtable, mytempList(0))
            wertPrepISOGAPStrategyInXelmentÄndern(FTzaehler, "PrepISOGAPStep", settingtable, mytempList(0))
            settingtable.WriteTo(writer)
            FTzaehler += 1
        End If

        If mytempList(0).WorkTyp.IsSchlichtEle Then
            wertPrepUnderSizeInXelmentÄndern("PrepUnderSize", settingtable, mytempList(0).Untermass.schlichten.ToString(nbfi))
            attributÄndernInXelement(FTzaehler, settingtable, mytempList(0))
            wertPrepISOGAPStrategyInXelmentÄndern(FTzaehler, "PrepISOGAPStrategy", settingtable, mytempList(0))
            wertPrepISOGAPStrategyInXelmentÄndern(FTzaehler, "PrepISOGAPStep", settingtable, mytempList(0))
            settingtable.WriteTo(writer)
            FTzaehler += 1
        End If

        If mytempList(0).WorkTyp.IsPolishEle Then
            wertPrepUnderSizeInXelmentÄndern("PrepUnderSize", settingtable, mytempList(0).Untermass.polish.ToString(nbfi))
            attributÄndernInXelement(FTzaehler, settingtable, mytempList(0))
            wertPrepISOGAPStrategyInXelmentÄndern(FTzaehler, "PrepISOGAPStrategy", settingtable, mytempList(0))
            wertPrepISOGAPStrategyInXelmentÄndern(FTzaehler, "PrepISOGAPStep", settingtable, mytempList(0))
            settingtable.WriteTo(writer)
            FTzaehler += 1
        End If


        ' Closes SettingTables; with no pass flag set it stays empty.
        writer.WriteEndElement()

        'End ---------------------------------------

        Dim mytemp2 As System.Xml.Linq.XElement = New XElement("FuturaSettings")
        mytemp2.Add(New XElement("FuturaMemo"))
        mytemp2.Add(New XElement("CreationDate", "2013/04/18 17:44:59"))
        mytemp2.Add(New XElement("ModificationDate", "2013/04/18 17:44:59"))

        Dim Futurasetting As XElement = mytemp2

        ' FuturaSettings is fixed content written after SettingTables.
        Futurasetting.WriteTo(writer)

        ' Closes the Shape element opened at the start of the method.
        writer.WriteEndElement()
    End Sub

#Region "Shape hilfsmethode"
    ''' <summary>
    ''' Writes one ShapeTool that refers to tool number pid, and counts it in
    ''' Functions.zaehlerfuerShapstool, which exportierePP does not reset.
    ''' </summary>
    Private Sub definiereshapetool(ByVal writer As XmlWriter, ByVal pid As Integer)
        writer.WriteStartElement("ShapeTool")
        writer.WriteAttributeString("TN", pid)
        writer.WriteStartElement("CreationDate")
        writer.WriteString(Functions.myEnvrionment.Datum)
        writer.WriteEndElement()
        writer.WriteStartElement("ModificationDate")
        writer.WriteString(Functions.myEnvrionment.Datum)
        writer.WriteEndElement()
        writer.WriteEndElement()
        'Laufende Toolnummer hochzählen
        Functions.zaehlerfuerShapstool = Functions.zaehlerfuerShapstool + 1
    End Sub

    ''' <summary>
    ''' Writes one ShapePoint that refers to point number pid, and counts it in
    ''' Functions.zaehlerfuerShapspoint, which exportierePP does not reset.
    ''' </summary>
    Private Sub definiereshapepoint(ByVal writer As XmlWriter, ByVal pid As Integer)
        writer.WriteStartElement("ShapePoint")
        writer.WriteAttributeString("PN", pid)
        writer.WriteStartElement("CreationDate")
        writer.WriteString(Functions.myEnvrionment.Datum)
        writer.WriteEndElement()
        writer.WriteStartElement("ModificationDate")
        writer.WriteString(Functions.myEnvrionment.Datum)
        writer.WriteEndElement()
        writer.WriteEndElement()
        'Laufende Pointnummer hochzählen
        Functions.zaehlerfuerShapspoint = Functions.zaehlerfuerShapspoint + 1
    End Sub
#End Region


    Private Sub definiereAgieXMLRelated(ByVal writer As XmlTextWriter)

        Dim mytemp As System.Xml.Linq.XElement = New XElement("Related_Files")
        'Datei wird angelegt
        Dim root As XElement = New XElement("Related_File")
        'Es wird ein Name benötigt
        root.Add(New XAttribute("Name", "O0001.iso"))
        'Die Datei benötigt einen Header ( 1.Zeile Kommentar )
        root.Add(New XElement("Line", New XAttribute("N", "1"), "O0001 (TEST)"))
        'Die Datei benötigt einen Header ( 2.Zeile blank )
        root.Add(New XElement("Line", New XAttribute("N", "2")))
        'Die Datei benötigt einen Header ( 3.Zeile blank )
        root.Add(New XElement("Line", New XAttribute("N", "3")))
        'Die Datei benötigt einen Header /Inhalt in der 4 Zeile
        root.Add(New XElement("Line", New XAttribute("N", "4"), "M30"))
        'Die Datei benötigt einen Header ( 5.Zeile blank )
        root.Add(New XElement("Line", New XAttribute("N", "5")))
        mytemp.Add(root)

        mytemp.WriteTo(writer)

    End Sub

    ''' <summary>
    ''' Writes an empty Machining_Reports element, the last section inside Job.
    ''' </summary>
    Private Sub definiereAgieXMLMachining(ByVal writer As XmlTextWriter)

        'Datei wird angelegt
        Dim mytemp As System.Xml.Linq.XElement = New XElement("Machining_Reports")
        mytemp.WriteTo(writer)

    End Sub
#End Region

#Region "Gestion JobSteps"

    ''' <summary>
    ''' Die Funktion definiert den Ablauf des Stepts für den XML Aufbau
    ''' für die Übersicht liegen die Laufnmmbe shape, 
    ''' </summary>
    ''' <param name="pid"></param>
    ''' <param name="shapeID"></param>
    ''' <param name="pieceID"></param>
    ''' <param name="pointID"></param>
    ''' <param name="toolID"></param>
    ''' <param name="writer"></param>
    ''' <remarks></remarks>    
    Private Sub definiereAgieXMLStep(ByVal pid As Integer, ByVal shapeID As Integer, ByVal pieceID As Integer, ByVal pointID As Integer, ByVal toolID As Integer, ByVal writer As System.Xml.XmlWriter)

        ' The attributes tie a step to its shape, piece, point and tool numbers, and N is the
        ' step's own number; FinitionType and Filter are always 1.
        writer.WriteStartElement("Step")
        writer.WriteAttributeString("Num_Shape", shapeID)
        writer.WriteAttributeString("Num_Piece", pieceID)
        writer.WriteAttributeString("Num_Point", pointID)
        writer.WriteAttributeString("Num_Tool", toolID)
        writer.WriteAttributeString("N", pid)
        writer.WriteStartElement("FinitionType")
        writer.WriteString("1")
        writer.WriteEndElement()
        writer.WriteStartElement("CreationDate")
        writer.WriteString(Functions.myEnvrionment.Datum)
        writer.WriteEndElement()
        writer.WriteStartElement("ModificationDate")
        writer.WriteString(Functions.myEnvrionment.Datum)
        writer.WriteEndElement()
        writer.WriteStartElement("PieceMagPos")
        writer.WriteString("0")
        writer.WriteEndElement()
        writer.WriteStartElement("IsoStep")
        writer.WriteString(Nothing)
        writer.WriteEndElement()
        writer.WriteStartElement("Filter")
        writer.WriteString("1")
        writer.WriteEndElement()
        writer.WriteEndElement()
    End Sub

#End Region

#Region "Create Job List parts"


#Region "Erzeugung der Points"


    ''' <summary>
    ''' Schreibt die Punkte rein und ruft die punkt konfiguration auf
    ''' </summary>
    ''' <param name="elektrodenListe"></param>
    ''' <param name="writer"></param>
    ''' <remarks></remarks>
    Private Sub createAgieXMLJPoint(ByVal elektrodenListe As System.Collections.Generic.List(Of ElektrodenDaten), ByRef writer As System.Xml.XmlWriter)
        ' An entry with none of its four electrode counts above 0 gets no Point and uses no
        ' number. For example, if the second of three entries has all four counts at 0, the points
        ' are numbered 1 and 2.
        For index = 0 To elektrodenListe.Count - 1
            If elektrodenListe(index).WorkTyp.AnzahlschlichtElektroden > 0 Or elektrodenListe(index).WorkTyp.AnzahlvorschlichtElektroden > 0 Or elektrodenListe(index).WorkTyp.AnzahlPolishElektroden > 0 Or elektrodenListe(index).WorkTyp.AnzahlschruppElektroden > 0 Then
#Disable Warning BC42016 ' Konvertierung von "Integer" in "String".
                definiereAgieXMLPoints(Functions.zaehlerfuerPoints, elektrodenListe(index), writer)
#Enable Warning BC42016 ' Konvertierung von "Integer" in "String".
                ' The counter moves on after each call, including for an entry whose
                ' ProzessRichtung is neither Negativ nor Positiv and which therefore wrote
                ' nothing.
                Functions.zaehlerfuerPoints = Functions.zaehlerfuerPoints + 1
            End If
        Next
    End Sub
#End Region



#Region "Erzeugung der Tools"

    ''' <summary>
    ''' Writes the Tool elements for each entry of the NamePrüfer's myUniqueList. For each entry the
    ''' order is all Schrupp tools, then the schlicht, vorschlicht and polish tools, and each tool
    ''' takes the next number from zaehlerfuerEleMenge.
    ''' </summary>
    Private Sub createAgieXMLJTool(ByVal elektrodenListe As System.Collections.Generic.List(Of ElektrodenDaten), ByRef writer As System.Xml.XmlWriter)
        'Hier muss die Liste das bedeutet das nicht jedes element in die Liste gesetzt sondern erst die Elemente mit den selben Namen entfernt werden
        Dim myNProcessingList As New NamePrüfer
        ' Every entry is passed to NamePrüfer, and the tool loop below walks its myUniqueList
        ' instead of the full list.
        For index = 0 To elektrodenListe.Count - 1

            myNProcessingList.Add(elektrodenListe(index))
        Next

        'die liste mit den Elektroden durchlaufen
        For Each element In myNProcessingList.myUniqueList
            Dim untermassWert As Double
            'Zuerst die Schrupp- Elektrode definieren
            For index As Int16 = 1 To element.WorkTyp.AnzahlschruppElektroden
                ' An entry with 1 Schrupp and 2 schlicht electrodes as the first unique entry
                ' produces tools 1, 2 and 3, and the next entry continues at 4.
                untermassWert = element.Untermass.schruppen

                definiereAgieXMLTools(Functions.zaehlerfuerEleMenge, element, writer, ProcessingType.schruppen, untermassWert)
                Functions.zaehlerfuerEleMenge = Functions.zaehlerfuerEleMenge + 1
            Next

            For index As Int16 = 1 To element.WorkTyp.AnzahlschlichtElektroden
                untermassWert = element.Untermass.schlichten
                definiereAgieXMLTools(Functions.zaehlerfuerEleMenge, element, writer, ProcessingType.schlichten, untermassWert)
                Functions.zaehlerfuerEleMenge = Functions.zaehlerfuerEleMenge + 1
            Next

            For index As Int16 = 1 To element.WorkTyp.AnzahlvorschlichtElektroden
                untermassWert = element.Untermass.vorschlichten
                definiereAgieXMLTools(Functions.zaehlerfuerEleMenge, element, writer, ProcessingType.vorschlichten, untermassWert)
                Functions.zaehlerfuerEleMenge = Functions.zaehlerfuerEleMenge + 1
            Next
            For index As Int16 = 1 To element.WorkTyp.AnzahlPolishElektroden
                untermassWert = element.Untermass.polish
                definiereAgieXMLTools(Functions.zaehlerfuerEleMenge, element, writer, ProcessingType.polieren, untermassWert)
                Functions.zaehlerfuerEleMenge = Functions.zaehlerfuerEleMenge + 1
            Next
        Next

    End Sub
#End Region

#Region "Erzeugung der Shaps"

    ''' <summary>
    ''' Runs in two passes over the NamePrüfer's myUniqueList. The first pass gives each name its
    ''' first point number, first tool number and shape number and copies them onto every entry of
    ''' that name. The second pass collects each name's entries and writes one Shape for them.
    ''' </summary>
    Private Sub createAgieXMLJShapes(ByVal elektrodenListe As System.Collections.Generic.List(Of ElektrodenDaten), ByRef writer As System.Xml.XmlWriter, ByVal myWerkstueck As List(Of Werkstueck))
        'Hier muss die Liste das bedeutet das nicht jedes element in die Liste gesetzt sondern erst die Elemente mit den selben Namen entfernt werden
        Dim myNProcessingList As New NamePrüfer
        ' The same NamePrüfer filling as in createAgieXMLJTool, so both methods walk the names in
        ' the same order.
        For index = 0 To elektrodenListe.Count - 1

            myNProcessingList.Add(elektrodenListe(index))
        Next


        'Damit in jeder Zelle der Starelektrodenwert übergeben wird wird der Startwert von jeder Zelle ausgelesen
        'Es wird immer ab der 1. Zahl gezählt
        Dim myPointStartvalue As Int16 = 1

        'Damit in jeder Zelle der Starelektrodenwert übergeben wird wird der Startwert von jeder Zelle ausgelesen
        'Es wird immer ab der 1. Zahl gezählt
        Dim myToolStartvalue As Int16 = 1

        'Damit in jeder Zelle der Starelektrodenwert übergeben wird wird der Startwert von jeder Zelle ausgelesen
        'Es wird immer ab der 1. Zahl gezählt
        Dim myaktuelleShapeNummer As Int16 = 1
        ' Jeder element hat eine eigene Shape zu welcher auch die Elektroden mit kommen.
        ' Es wird zu erst nur eine Elektrode definiert und diese um die erforderlichen polier, schrupp usw. Elektroden erweitert
        For Each element In myNProcessingList.myUniqueList
            'Im ersten Durchlauf werden die istartwert der Elektrode aus der Liste gesetzt 
            ' Der Startwert geht durch eine durchzählen der Schrittdurchgänge 
            'Es wird immer ab der 1. Zahl gezählt
            element.StartwertPoints = myPointStartvalue

            ' The next name's first point follows this name's entries: names A, A, B give A the
            ' start 1 and B the start 3. The tool start moves on by getGesamtAnzahlElektroden in
            ' the same way, so if A has 3 tools, B's tools start at 4.
            myPointStartvalue += zaehleAnzahl(elektrodenListe, element)



            'Es wird immer ab der 1. Zahl gezählt
            element.StartwertTools = myToolStartvalue

            ' Der Startwert geht durch eine durchzählen der Schrittdurchgänge Hier müssen Anzahl der Elektroden beachtet werden
            myToolStartvalue = myToolStartvalue + element.getGesamtAnzahlElektroden


            'Es wird immer ab der 1. Zahl gezählt
            element.ShapeNummer = myaktuelleShapeNummer

            ' Der Startwert geht durch eine durchzählen der Schrittdurchgänge 
            myaktuelleShapeNummer += 1

            'ShapeNummer in die Liste eintragen
            For index2 = 0 To elektrodenListe.Count - 1
                ' Entries are matched with the same = comparison of Name that zaehleAnzahl uses.
                If elektrodenListe(index2).Name = element.Name Then
                    ' Writing element back into every entry with the same name makes its start
                    ' values and shape number visible to the loop below. The list is exportierePP's
                    ' sorted copy, so the caller's list is not changed.
                    elektrodenListe(index2) = element
                End If
            Next
        Next

        ' Shape numbers written to the file restart at 1 here. They follow the unique names in the
        ' same order as the ShapeNummer values set above.
        Functions.zaehlerfuerShaps = 1
        For Each element In myNProcessingList.myUniqueList
            ' A new list for each name, holding that name's entries in sorted order together with
            ' the start values stored above.
            Dim myProcessingList As New List(Of ElektrodenDaten)
            For index = 0 To elektrodenListe.Count - 1

                If elektrodenListe(index).Name = element.Name Then
                    myProcessingList.Add(elektrodenListe(index))
                End If
            Next

            ' The shape number, not the entry, decides the N attribute of each Shape; the counter
            ' is advanced once per name.
            definiereAgieXMLShape2(Functions.zaehlerfuerShaps, writer, myProcessingList, myWerkstueck)
            Functions.zaehlerfuerShaps += 1
        Next
    End Sub
#End Region

#Region "Erzeugung der Step-Informationen"    
    ''' <summary>
    ''' Builds one step for each tool of each entry, then writes the steps sorted by tool number. It
    ''' relies on StartwertTools and ShapeNummer already being set on the entries, as
    ''' createAgieXMLJShapes sets them.
    ''' </summary>
    Private Sub createAgieXMLJStep(ByVal elektrodenListe As System.Collections.Generic.List(Of ElektrodenDaten), ByRef writer As System.Xml.XmlWriter)
        Dim Stepliste As New List(Of AgieStepInformation)

        'Initial wird der Wert für den Start des Steps verprobt.
        Dim stepcounter As Int16 = 1
        'Die Liste wird durchlaufen
        For index = 0 To elektrodenListe.Count - 1
            Dim element = elektrodenListe(index)
            ' An entry whose total count is 0 gets no step.
            Dim anzahl As Int16 = element.getGesamtAnzahlElektroden

            For index2 = 1 To anzahl
                'Das erste Step Element kann nur direkt als erstest Element und nicht im Konstruktor übergeben werden.
                Dim AgieStep As AgieStepInformation = New AgieStepInformation()

                AgieStep.StepNummer = stepcounter
                stepcounter += 1

                ' The point number is the entry's position plus 1. For example, the entry at
                ' position 2 with StartwertTools 4 and 2 tools gives steps for point 3 with tools
                ' 4 and 5.
                AgieStep.PointNummer = index + 1

                AgieStep.ToolNummer = element.StartwertTools + index2 - 1

                AgieStep.PieceNummer = 1

                AgieStep.ShapeNummer = element.ShapeNummer

                Stepliste.Add(AgieStep)

            Next
        Next

        'Sortierung nach Num_Tool
        Dim Shap = From StepSortierung In Stepliste
                   Select StepSortierung
                   Order By StepSortierung.ToolNummer

        ' StepNummer from the first loop is not used for output; steps are numbered again from 1
        ' in tool order. LINQ Order By is stable, so steps with the same tool number keep their
        ' list order.
        stepcounter = 1

        For Each sort In Shap
            definiereAgieXMLStep(stepcounter, sort.ShapeNummer, sort.PieceNummer, sort.PointNummer, sort.ToolNummer, writer)
            stepcounter += 1
        Next

    End Sub


#End Region


#End Region

#Region "Hilfsklassen"

    ''' <summary>
    ''' Returns how many entries share item's name, counting item itself when it is in the list.
    ''' Without a declared return type, the Int16 result comes back as Object and is widened when
    ''' the caller adds it.
    ''' </summary>
    Private Function zaehleAnzahl(ByVal elektrodenListe As System.Collections.Generic.List(Of ElektrodenDaten), ByVal item As ElektrodenDaten)
        Dim AnzahlDoppelterItems As Int16 = 0
        For index = 0 To elektrodenListe.Count - 1
            If elektrodenListe(index).Name = item.Name Then
                AnzahlDoppelterItems += 1
            End If
        Next
        Return AnzahlDoppelterItems
    End Function

#Region "Qualitätsbestimmung"
    ''' <summary>
    ''' Die Methode prüft ob die Elektrode eine Teilbearbeitung ist und liefert die jeweilige Qualität zurück.
    ''' Ist die Elektrode empty(Findbearbeitung) ist wird die kleinste Qualität ermittelt(schrupp) und zurückgoliefert
    ''' </summary>
    ''' <param name="mytempList"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function erzeugeQuali(ByVal mytempList As System.Collections.Generic.List(Of ElektrodenDaten)) As String
        ' Returns the quality of the first pass present, in the order Schrupp, Vorschlicht,
        ' Schlicht, Polish, with every "VDI" removed and the spaces trimmed: "VDI 24" gives "24".
        ' With no pass flag set, the empty string is returned.
        Dim ergebnis As String
        Dim elektrodenQualTemp As String = ""


        If mytempList(0).WorkTyp.IsSchruppEle Then
            elektrodenQualTemp = Trim(Replace(mytempList(0).WorkTyp.schruppQualität, "VDI", ""))
            ergebnis = elektrodenQualTemp
        ElseIf mytempList(0).WorkTyp.IsVorschlichtEle Then
            elektrodenQualTemp = Trim(Replace(mytempList(0).WorkTyp.vorschlichtQualität, "VDI", ""))
            ergebnis = elektrodenQualTemp
        ElseIf mytempList(0).WorkTyp.IsSchlichtEle Then
            elektrodenQualTemp = Trim(Replace(mytempList(0).WorkTyp.schlichtQualität, "VDI", ""))
            ergebnis = elektrodenQualTemp
        ElseIf mytempList(0).WorkTyp.IsPolishEle Then
            elektrodenQualTemp = Trim(Replace(mytempList(0).WorkTyp.polishQualität, "VDI", ""))
            ergebnis = elektrodenQualTemp
        Else
            ergebnis = elektrodenQualTemp
        End If
        Return ergebnis
    End Function
#End Region


#Region "Ändern von Xelementen in der SettingTable"

    ''' <summary>
    ''' neueValue holds the element name to look for and elektrodenDatenuntermass the text to set.
    ''' Every descendant of Settingtable with that exact name gets the text, and a name that does
    ''' not occur changes nothing.
    ''' </summary>
    Private Sub wertPrepUnderSizeInXelmentÄndern(ByVal neueValue As String, ByVal Settingtable As XElement, ByVal elektrodenDatenuntermass As String)
        Dim setting = Settingtable.Descendants(neueValue)
        For Each ed In setting 'Only one, if uniqueness enforced

            ed.SetValue(elektrodenDatenuntermass)

        Next
    End Sub

    Private Sub attributÄndernInXelement(ByVal i As Int16, ByVal Settingtable As XElement, ByVal elektrodenDaten As ElektrodenDaten)
        ' Sets the FT attribute on the table's root element, or adds it the first time, so each
        ' written copy carries its pass number.
        Settingtable.SetAttributeValue("FT", i)
    End Sub

    Private Sub wertPrepISOGAPStrategyInXelmentÄndern(ByVal neuWert As Integer, ByVal neueValue As String, ByVal Settingtable As XElement, ByVal elektrodenDaten As ElektrodenDaten)
        Dim setting = Settingtable.Descendants(neueValue)
        For Each ed In setting 'Only one, if uniqueness enforced

            ' SetValue stores the number as text: with neuWert 2 the element becomes "5".
            ed.SetValue(3 + neuWert)

        Next
    End Sub
#End Region

#End Region

End Class
