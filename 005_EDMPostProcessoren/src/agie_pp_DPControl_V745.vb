' Builds one XML job file for an EDM machine from a list of electrode records and a workpiece
' list, and returns that file as a FileInfo. exportierePP opens the writer and calls the section
' builders in a fixed order: job header, piece, points, tools, shapes, steps, and then two fixed
' trailing blocks. Points, tools and shapes are numbered by counters that run over the whole
' document, and shapes and steps refer to those numbers by position. createAgieXMLJShapes stores
' each name's first point number, first tool number and shape number on the records.
' createAgieXMLJStep reads those stored numbers, so it has to run after createAgieXMLJShapes.
Imports EDM_Datenmodell
Imports EDM_Datenmodell.VisiXML
Imports EDM_Datenmodell.Functions
Imports edmLink_Configuration
Imports System.Xml

Public Class agie_pp_DPControl_V745
    Implements EDM_PP
    ''' <summary>
    ''' Decimal numbers are written with ToString(nbfi). A new NumberFormatInfo takes the invariant
    ''' defaults, so "." is the decimal separator on any machine culture. The currency separator set
    ''' in the constructor does not affect the plain numeric formats used here.
    ''' </summary>
    Dim nbfi As New System.Globalization.NumberFormatInfo()
    ''' <summary>
    ''' Prepares the number format and sets the point counter to its starting value before any
    ''' export runs.
    ''' </summary>
    Sub New()
        nbfi.CurrencyDecimalSeparator = "."
        ' zaehlerfuerPoints is set to 1 here and again at the start of every export, like
        ' zaehlerfuerEleMenge.
        zaehlerfuerPoints = 1
    End Sub

    ''' <summary>
    ''' Writes the whole file in a single pass. The output is returned as a list because of the
    ''' EDM_PP interface, but it holds one FileInfo or none. In VB a Nothing or empty filename
    ''' compares equal to Nothing, so in that case no file is written and an empty list comes back.
    ''' The first workpiece in myWerkstueckNeutralListe supplies the job and piece data, so that
    ''' list must have at least one entry.
    ''' </summary>
    Public Function exportierePP(ByVal elektrodenListe As List(Of ElektrodenDaten), ByVal myWerkstueckNeutralListe As List(Of Werkstueck), ByVal filename As String) As List(Of System.IO.FileInfo) Implements EDM_PP.exportierePP
        ' Both counters go back to 1 so that Tool N and Point N numbering starts at 1 on every
        ' call, even when the same instance exports several times. The shape and step numbers
        ' computed later assume that both sequences begin at 1.
        zaehlerfuerEleMenge = 1
        zaehlerfuerPoints = 1
        ' Entries of one name are put together, in the order in which their names first occur,
        ' as the shapes number their points. The caller's list stays as it is.
        elektrodenListe = elektrodenListe.OrderBy(Function(e) elektrodenListe.FindIndex(Function(x) x.Name = e.Name)).ToList()
        ' From this point elektrodenListe is the sorted copy. createAgieXMLJShapes later swaps
        ' entries of this copy in place, and createAgieXMLJStep reads the copy after that swap.
        Dim resultDateien = New List(Of System.IO.FileInfo)
        If filename <> Nothing Then

            ' AusgabeDatei is the file name without folder or extension, for example
            ' "C:\out\job7.xml" gives "job7". definiereAgieXMLJob writes it as the Job Name
            ' attribute, so it must be set before that call.
            myEnvrionment.AusgabeOrdner = filename
            myEnvrionment.AusgabeDatei = System.IO.Path.GetFileNameWithoutExtension(filename)
            'Write a New file.
            Dim writer As New XmlTextWriter(filename, System.Text.Encoding.GetEncoding(1252))
            ' The file is encoded with code page 1252. The Finally block closes the writer even
            ' when a section builder throws, which releases the file handle. In that case the
            ' exception propagates, the partly written file stays on disk and the function returns
            ' nothing.
            Try
            ' Passing True writes standalone="yes" in the XML declaration. Indented formatting
            ' with an indentation of 0 puts each element on its own line without leading spaces.
            writer.WriteStartDocument(True)
            writer.Formatting = Formatting.Indented
            writer.Indentation = 0

            ' Jobs is the document root. It stays open until WriteEndDocument closes it.
            writer.WriteStartElement("Jobs")

            ' definiereAgieXMLJob writes a Version element and then opens Job without closing it.
            ' Every section written below therefore becomes a child of Job, and the
            ' WriteEndElement after the trailing blocks is the one that closes Job.
            definiereAgieXMLJob(1, myWerkstueckNeutralListe(0), writer)

            ' Only one piece is written, with number 1. The Step elements and the ShapePiece
            ' element refer to that same number.
            writer.WriteStartElement("Pieces")
            definiereAgieXmlPiece(1, myWerkstueckNeutralListe(0), writer)
            writer.WriteEndElement()

            ' Points are numbered in the order of the sorted list, starting at 1. The PointNummer
            ' values computed in createAgieXMLJStep and the point ranges assigned per shape rely
            ' on that numbering.
            writer.WriteStartElement("Points")
            createAgieXMLJPoint(elektrodenListe, writer)
            writer.WriteEndElement()

            ' Tools get consecutive numbers per unique name. createAgieXMLJShapes computes each
            ' name's first tool number from the same name order, and the ShapeTool and Step
            ' references use those numbers.
            writer.WriteStartElement("Tools")
            createAgieXMLJTool(elektrodenListe, writer)
            writer.WriteEndElement()

            writer.WriteStartElement("Shapes")
            ' Besides writing the shapes, this call stores StartwertPoints, StartwertTools and
            ' ShapeNummer on the records. It must therefore come before createAgieXMLJStep, which
            ' reads those values.
            createAgieXMLJShapes(elektrodenListe, writer, myWerkstueckNeutralListe)
            writer.WriteEndElement()

            writer.WriteStartElement("Steps")
            createAgieXMLJStep(elektrodenListe, writer)
            writer.WriteEndElement()

            ' These two blocks have fixed content and do not depend on the electrode data. They
            ' are written last inside Job.
            definiereAgieXMLRelated(writer)
            definiereAgieXMLMachining(writer)

            ' This closes Job, which was opened in definiereAgieXMLJob. WriteEndDocument then
            ' closes Jobs.
            writer.WriteEndElement()
            writer.WriteEndDocument()
            Finally
            writer.Close()
            End Try
            ' The file is added to the result only after the writer has been closed without an
            ' exception.
            resultDateien.Add(New System.IO.FileInfo(filename))
        End If
        Return resultDateien
    End Function
    ''' <summary>
    ''' Writes one Point element for a record. ProzessRichtung chooses the layout. With 0 the point
    ''' is Koordinaten1 and the end coordinates and angles come from the record. With 2 the point is
    ''' an approach position 20 units beyond Koordinaten1 along the line from Koordinaten2, and the
    ''' angles are computed from that line. Any other value writes no element, but
    ''' createAgieXMLJPoint still uses up the number pID.
    ''' </summary>
    Private Sub definiereAgieXMLPoints(ByVal pID As String, ByRef myPoints As ElektrodenDaten, ByVal writer As Xml.XmlTextWriter)


        ' The direction runs from Koordinaten2 to Koordinaten1, and hyp is its length. For
        ' example, K1=(0,0,10) and K2=(0,0,0) give diffz 10 and hyp 10.
        Dim diffx = myPoints.Koordinaten1.X - myPoints.Koordinaten2.X
        Dim diffy = myPoints.Koordinaten1.Y - myPoints.Koordinaten2.Y
        Dim diffz = myPoints.Koordinaten1.Z - myPoints.Koordinaten2.Z
        Dim hyp = Math.Sqrt(Math.Pow(diffx, 2) + Math.Pow(diffy, 2) + Math.Pow(diffz, 2))
        ' This is the angle between the direction and the Z axis, in degrees. A direction pointing
        ' straight up in Z gives Acos(1) = 0 and one pointing straight down gives 180. Only the
        ' ProzessRichtung 2 branch writes it, as AngleZ.
        Dim endwinkel = Math.Acos(diffz / hyp) * 180 / Math.PI
        ' Atan2 returns -180 to 180 degrees, so directions 180 degrees apart in XY give different
        ' AngleX values. With diffx 0 the angle is plus or minus 90; with diffx and diffy both 0 it
        ' is 0.
        Dim startwinkel = Math.Atan2(diffy, diffx) * 180 / Math.PI

        ' The approach point is Koordinaten2 + unit direction × (hyp + distanz), which is distanz
        ' past Koordinaten1. In the example above, deltaZ = 10/10 × 30 + 0 = 30, giving (0,0,30).
        ' When hyp is 0 (both coordinates equal), all three differences are 0 and every Else
        ' branch takes Koordinaten2, so nothing is divided by zero. When hyp is not 0, a zero
        ' difference gives Koordinaten2 on either path.
        Dim distanz As Double = 20
        Dim deltaX As Double = 0
        Dim deltaY As Double = 0
        Dim deltaZ As Double = 0
        If diffx <> 0 Then
            deltaX = diffx / hyp * (hyp + distanz) + myPoints.Koordinaten2.X
        Else : deltaX = myPoints.Koordinaten2.X
        End If
        If diffy <> 0 Then
            deltaY = diffy / hyp * (hyp + distanz) + myPoints.Koordinaten2.Y
        Else : deltaY = myPoints.Koordinaten2.Y
        End If
        If diffz <> 0 Then
            deltaZ = diffz / hyp * (hyp + distanz) + myPoints.Koordinaten2.Z
        Else : deltaZ = myPoints.Koordinaten2.Z
        End If

        ' Direct layout. X/Y/Z is Koordinaten1 and FromDistance is its Z height above
        ' NullpunktKoordinaten. For example, Z 15 over a zero point at Z 5 gives 10. X0/Y0/Z0 and
        ' Zf come from EndKoordinaten, and Rot and AngleX come from the record's Winkel. Numbers
        ' use default formatting, without a fixed number of decimals, and CavityType is 2.
        If myPoints.ProzessRichtung = 0 Then
            writer.WriteStartElement("Point")
            writer.WriteAttributeString("N", pID)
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
            writer.WriteStartElement("FromDistance")
            ' FromDistance can be negative if Koordinaten1 lies below the zero point in Z. No
            ' check prevents that.
            writer.WriteString((myPoints.Koordinaten1.Z - myPoints.NullpunktKoordinaten.Z).ToString(nbfi))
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
            writer.WriteString(myPoints.Winkel.Startwinkel.ToString(nbfi))
            writer.WriteEndElement()
            writer.WriteStartElement("CavityType")
            writer.WriteString("2")
            writer.WriteEndElement()
            writer.WriteStartElement("Zf")
            writer.WriteString(myPoints.EndKoordinaten.Z.ToString(nbfi))
            writer.WriteEndElement()
            writer.WriteStartElement("AngleZ")
            writer.WriteString("0")
            writer.WriteEndElement()
            writer.WriteStartElement("CreationDate")
            writer.WriteString(myEnvrionment.Datum)
            writer.WriteEndElement()
            writer.WriteStartElement("ModificationDate")
            writer.WriteString(myEnvrionment.Datum)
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
            writer.WriteStartElement("Xf")
            writer.WriteString("0")
            writer.WriteEndElement()
            writer.WriteStartElement("Yf")
            writer.WriteString("0")
            writer.WriteEndElement()
            writer.WriteEndElement()
        End If

        ' Approach layout. X/Y/Z is the computed approach point and X0/Y0/Z0 is Koordinaten1.
        ' FromDistance is the fixed distanz, written as "20.0000". AngleX and AngleZ come from the
        ' computed direction angles rather than the record's Winkel, although Rot still comes from
        ' Winkel.Endwinkel. Every number is written with four decimals, and CavityType is 1.
        If myPoints.ProzessRichtung = 2 Then
            writer.WriteStartElement("Point")
            writer.WriteAttributeString("N", pID)
            writer.WriteStartElement("X")
            writer.WriteString(deltaX.ToString("F4", nbfi))
            writer.WriteEndElement()
            writer.WriteStartElement("Y")
            writer.WriteString(deltaY.ToString("F4", nbfi))
            writer.WriteEndElement()
            writer.WriteStartElement("Z")
            writer.WriteString(deltaZ.ToString("F4", nbfi))
            writer.WriteEndElement()
            writer.WriteStartElement("Rot")
            writer.WriteString(myPoints.Winkel.Endwinkel.ToString(nbfi))
            writer.WriteEndElement()
            writer.WriteStartElement("FromDistance")
            writer.WriteString(distanz.ToString("F4", nbfi))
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
            ' Atan2(diffy, diffx) gives the direction in the XY plane. For example, diffx 1 and
            ' diffy 1 give 45.0000.
            writer.WriteString(startwinkel.ToString("F4", nbfi))
            writer.WriteEndElement()
            writer.WriteStartElement("CavityType")
            writer.WriteString("1")
            writer.WriteEndElement()
            writer.WriteStartElement("Zf")
            writer.WriteString("0")
            writer.WriteEndElement()
            writer.WriteStartElement("AngleZ")
            writer.WriteString(endwinkel.ToString("F4", nbfi))
            writer.WriteEndElement()

            writer.WriteStartElement("CreationDate")
            writer.WriteString(myEnvrionment.Datum)
            writer.WriteEndElement()
            writer.WriteStartElement("ModificationDate")
            writer.WriteString(myEnvrionment.Datum)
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
            writer.WriteStartElement("Xf")
            writer.WriteString("0")
            writer.WriteEndElement()
            writer.WriteStartElement("Yf")
            writer.WriteString("0")
            writer.WriteEndElement()
            writer.WriteEndElement()
        End If


    End Sub
    ''' <summary>
    ''' Writes one Tool element. finitionstyp selects the suffix and the undersize value: 1 is _R
    ''' with schruppen, 2 is _F with schlichten, 3 is _SF with vorschlichten, and 4 is _P with
    ''' polish. createAgieXMLJTool calls it with those four values only. Any other value would leave
    ''' FinitionType, Name and UnderSize empty.
    ''' </summary>
    Private Sub definiereAgieXMLTools(ByVal pID As String, ByRef myTool As ElektrodenDaten, ByVal writer As Xml.XmlTextWriter, ByVal finitionstyp As Integer)
        writer.WriteStartElement("Tool")
        writer.WriteAttributeString("N", pID)
        writer.WriteStartElement("FinitionType")
        ' FinitionType repeats finitionstyp only when the record reports more than one electrode
        ' in total. Otherwise 1 is written, whatever finitionstyp is.
        If myTool.gesamtElektrodenMenge > 1 Then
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
            ' The integer 1 is converted implicitly to the string "1".
            writer.WriteString(1)
        End If


        writer.WriteEndElement()
        writer.WriteStartElement("Name")
        ' When the configuration flag is off, the name is the upper-cased record name plus the
        ' suffix, for example "abc" with type 2 gives "ABC_F". When the flag is on, the tool
        ' number is appended as well, so tool 5 gives "ABC_F5". Without the number, several tools
        ' of the same name and type would carry identical names.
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
        ' MagazinNr is copied from the record unchanged. Each tool written for the same record
        ' therefore gets the same MagPos.
        writer.WriteString(myTool.MagazinNr.ToString(nbfi))
        writer.WriteEndElement()
        writer.WriteStartElement("Inertie")
        writer.WriteString("1")

        writer.WriteEndElement()
        writer.WriteStartElement("UnderSize")
        ' The undersize comes from the Untermass field that matches the finition type. The four If
        ' blocks are mutually exclusive, so only one value is written.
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
        writer.WriteString(myEnvrionment.Datum)
        writer.WriteEndElement()
        writer.WriteStartElement("ModificationDate")
        writer.WriteString(myEnvrionment.Datum)
        writer.WriteEndElement()
        writer.WriteStartElement("Radius")
        writer.WriteString("0")
        writer.WriteEndElement()
        writer.WriteStartElement("ChipID")
        writer.WriteString(Nothing)
        writer.WriteEndElement()
        writer.WriteStartElement("SizeInMagasin")
        writer.WriteString(1)
        writer.WriteEndElement()
        writer.WriteEndElement()
    End Sub
    ''' <summary>
    ''' Writes the single Piece element. Only the name comes from the workpiece, upper-cased. Every
    ''' other field is a fixed zero or left empty, and the dates come from myEnvrionment.Datum.
    ''' </summary>
    Private Sub definiereAgieXmlPiece(ByVal pID As String, ByRef myWerkstueck As Werkstueck, ByVal writer As Xml.XmlTextWriter)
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
        writer.WriteString(myEnvrionment.Datum)
        writer.WriteEndElement()
        writer.WriteStartElement("ModificationDate")
        writer.WriteString(myEnvrionment.Datum)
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
    ''' <summary>
    ''' Writes the Version element and then opens the Job element without closing it. exportierePP
    ''' writes the remaining sections inside Job and closes it at the end. Closing Job here would
    ''' move those sections outside Job.
    ''' </summary>
    Private Sub definiereAgieXMLJob(ByVal pID As String, ByRef myWerkstueck As Werkstueck, ByVal writer As Xml.XmlTextWriter)

        writer.WriteStartElement("Version")
        writer.WriteString("7.4.1")
        writer.WriteEndElement()


        ' The job is named after the output file name without its extension, taken from
        ' myEnvrionment.AusgabeDatei, which exportierePP sets first.
        writer.WriteStartElement("Job")
        writer.WriteAttributeString("Name", myEnvrionment.AusgabeDatei)

        writer.WriteStartElement("Comment")
        writer.WriteString(Nothing)
        writer.WriteEndElement()
        writer.WriteStartElement("Type")
        writer.WriteString("1")
        writer.WriteEndElement()
        writer.WriteStartElement("FlushingOnAtStart")
        ' Each of the five end-of-job options maps a Boolean in globalConfigHmi to "1" or "0". The
        ' other job fields are fixed values or empty.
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
        writer.WriteString(myEnvrionment.Datum)
        writer.WriteEndElement()
        writer.WriteStartElement("ModificationDate")
        writer.WriteString(myEnvrionment.Datum)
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
        writer.WriteString(myEnvrionment.Datum)
        writer.WriteEndElement()
        writer.WriteStartElement("CoherenceModificationDate")
        writer.WriteString(myEnvrionment.Datum)
        writer.WriteEndElement()
        writer.WriteStartElement("PartExpressSeq")
        writer.WriteString("-1")
        writer.WriteEndElement()
        writer.WriteStartElement("JobProfile")
        writer.WriteString(Nothing)
        writer.WriteEndElement()
        writer.WriteStartElement("JobWorkshop")
        writer.WriteString(Nothing)
        writer.WriteEndElement()

        writer.WriteStartElement("OneTJobType")
        writer.WriteString("0")
        writer.WriteEndElement()
        writer.WriteStartElement("OneTJobCavityType")
        writer.WriteString("0")
        writer.WriteEndElement()
        writer.WriteStartElement("OneTJobEDMType")
        writer.WriteString("0")
        writer.WriteEndElement()
        writer.WriteStartElement("OneTJobModelSource")
        writer.WriteString(Nothing)
        writer.WriteEndElement()

        writer.WriteStartElement("OneTJobUserSeq")
        writer.WriteString(Nothing)
        writer.WriteEndElement()
        writer.WriteStartElement("ErrHisto")
        writer.WriteString(Nothing)
        writer.WriteEndElement()
        writer.WriteStartElement("Certificat")
        writer.WriteString(Nothing)
        writer.WriteEndElement()

    End Sub
    ''' <summary>
    ''' Maps a material symbol to a number from 1 to 8. The symbol is trimmed and compared without
    ''' regard to case, so " cu" gives 6. Any other symbol, including an empty one, falls through
    ''' every test. The function then returns the Integer default, which is 0.
    ''' </summary>
    Private Function erzeugeMaterialCode(ByVal Material As String) As Integer
        Material = Trim(Material)
        If Material.ToUpper = "AC" Then
            erzeugeMaterialCode = 1
        End If
        If Material.ToUpper = "AL" Then
            erzeugeMaterialCode = 2
        End If
        If Material.ToUpper = "CW" Then
            erzeugeMaterialCode = 3
        End If
        If Material.ToUpper = "GF" Then
            erzeugeMaterialCode = 4
        End If
        If Material.ToUpper = "ECC" Then
            erzeugeMaterialCode = 5
        End If
        If Material.ToUpper = "CU" Then
            erzeugeMaterialCode = 6
        End If
        If Material.ToUpper = "GM" Then
            erzeugeMaterialCode = 7
        End If
        If Material.ToUpper = "WC" Then
            erzeugeMaterialCode = 8
        End If

    End Function
    ''' <summary>
    ''' The inverse of erzeugeMaterialCode for codes 1 to 8. Any other code returns "".
    ''' </summary>
    Private Function erzeugeMaterial(ByVal mCode As Integer) As String
        erzeugeMaterial = ""
        If mCode = 1 Then
            erzeugeMaterial = "AC"
        End If
        If mCode = 2 Then
            erzeugeMaterial = "AL"
        End If
        If mCode = 3 Then
            erzeugeMaterial = "CW"
        End If
        If mCode = 4 Then
            erzeugeMaterial = "GF"
        End If
        If mCode = 5 Then
            erzeugeMaterial = "ECC"
        End If
        If mCode = 6 Then
            erzeugeMaterial = "CU"
        End If
        If mCode = 7 Then
            erzeugeMaterial = "GM"
        End If
        If mCode = 8 Then
            erzeugeMaterial = "WC"
        End If

    End Function


    ''' <summary>
    ''' Writes one Shape for all records that share a name. mytempList(0) supplies the material,
    ''' quality, depths, geometry cycle and starting numbers. The list length gives the point count,
    ''' and getGesamtAnzahlElektroden gives the tool count. The ShapePoints and ShapeTools lists,
    ''' and the JobReport ranges, must match the numbers written in the Points and Tools sections.
    ''' That is why createAgieXMLJShapes sets StartwertPoints and StartwertTools before calling this
    ''' method.
    ''' </summary>
    Private Sub definiereAgieXMLShape2(ByVal pid As Integer, ByVal writer As XmlTextWriter, ByVal mytempList As List(Of ElektrodenDaten), ByVal myWerkstueck As List(Of Werkstueck))
        Dim listeauslenkungen As New List(Of String)
        listeauslenkungen.Add("nix")
        listeauslenkungen.Add("Down")
        listeauslenkungen.Add("Down / Orb")
        listeauslenkungen.Add("Down / Expan")
        listeauslenkungen.Add("Isogap")
        listeauslenkungen.Add("Cylinder")
        listeauslenkungen.Add("Cone")
        listeauslenkungen.Add("Diag")
        listeauslenkungen.Add("Helic")
        listeauslenkungen.Add("Traj")



        ' The position of Auslenkung in this list becomes the GCycle number. For example, "Cone"
        ' gives 6. The match is exact and case-sensitive. A value not in the list gives -1, which
        ' is replaced by 1, the position of "Down". The "nix" entry only occupies index 0.
        Dim geomtryTypIndex = listeauslenkungen.IndexOf(mytempList(0).Auslenkung)
        If geomtryTypIndex = -1 Then
            geomtryTypIndex = 1
        End If
        '+++++++++++++Shape+++++++++++++++++++++++++++++++++++
        writer.WriteStartElement("Shape")
        writer.WriteAttributeString("N", pid)
        writer.WriteStartElement("CreationDate")
        writer.WriteString(myEnvrionment.Datum)
        writer.WriteEndElement()
        writer.WriteStartElement("ModificationDate")
        writer.WriteString(myEnvrionment.Datum)
        writer.WriteEndElement()
        writer.WriteStartElement("Comment")
        writer.WriteString(Nothing)
        writer.WriteEndElement()
        erzeugeMaterialCode(mytempList(0).Material)
        writer.WriteStartElement("ElectMaterialCode")
        ' The electrode material is stored as a symbol and converted to a code here. An unknown
        ' symbol gives 0.
        writer.WriteString(erzeugeMaterialCode(mytempList(0).Material).ToString(nbfi))
        writer.WriteEndElement()
        writer.WriteStartElement("PieceMaterialCode")
        ' The workpiece Material is treated as a numeric code. Converting it to a symbol and back
        ' returns the same code for 1 to 8, for example 6 gives "CU" and then 6. Any other code
        ' gives "" and then 0. The symbol elements below receive "" in that case.
        writer.WriteString(erzeugeMaterialCode(erzeugeMaterial(myWerkstueck(0).Material)).ToString(nbfi))
        writer.WriteEndElement()
        writer.WriteStartElement("PrepElectMaterialSymb")
        ' The electrode symbol is written as stored, without trimming or upper-casing, unlike the
        ' lookup used for the code.
        writer.WriteString(mytempList(0).Material)
        writer.WriteEndElement()
        writer.WriteStartElement("ElectMaterialSymb")
        writer.WriteString(mytempList(0).Material)
        writer.WriteEndElement()
        writer.WriteStartElement("PrepPieceMaterialSymb")
        writer.WriteString(erzeugeMaterial(myWerkstueck(0).Material))
        writer.WriteEndElement()
        writer.WriteStartElement("PieceMaterialSymb")
        writer.WriteString(erzeugeMaterial(myWerkstueck(0).Material))
        writer.WriteEndElement()
        writer.WriteStartElement("PrepApplicationType")
        writer.WriteString("1")
        writer.WriteEndElement()
        writer.WriteStartElement("ApplicationType")
        writer.WriteString("1")
        writer.WriteEndElement()
        writer.WriteStartElement("PrepSurfaceFinishingCH")
        ' The text "VDI" is removed from the quality and the result trimmed, so "VDI 24" becomes
        ' "24". Replace is case-sensitive here, so "vdi 24" stays unchanged.
        writer.WriteString(Trim(Replace(mytempList(0).Qualitaet, "VDI", "")))
        writer.WriteEndElement()
        writer.WriteStartElement("SurfaceFinishingCH")
        writer.WriteString(Trim(Replace(mytempList(0).Qualitaet, "VDI", "")))
        writer.WriteEndElement()
        writer.WriteStartElement("PrepDepth")
        ' The cavity depth is used for all three depth fields. ToolLength is the record's
        ' Totalhoehe.
        writer.WriteString(mytempList(0).KavitaetsTiefe.ToString(nbfi))
        writer.WriteEndElement()
        writer.WriteStartElement("EDMDepth")
        writer.WriteString(mytempList(0).KavitaetsTiefe.ToString(nbfi))
        writer.WriteEndElement()
        writer.WriteStartElement("AdjDepth")
        writer.WriteString(mytempList(0).KavitaetsTiefe.ToString(nbfi))
        writer.WriteEndElement()
        writer.WriteStartElement("ToolLength")
        writer.WriteString(mytempList(0).Totalhoehe.ToString(nbfi))
        writer.WriteEndElement()
        writer.WriteStartElement("PrepToolLength")
        writer.WriteString("0")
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
        ' The same cycle number is used for both the prepared and the active value.
        writer.WriteString(geomtryTypIndex.ToString(nbfi))
        writer.WriteEndElement()
        writer.WriteStartElement("GCycle")
        writer.WriteString(geomtryTypIndex.ToString(nbfi))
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
        writer.WriteString("0")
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
        writer.WriteString("1")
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
        writer.WriteString("A0B0C0D0")
        writer.WriteEndElement()
        writer.WriteStartElement("FlushingM70")
        writer.WriteString("A0B0C0D0")
        writer.WriteEndElement()

        writer.WriteStartElement("AspirM71") 'P1
        writer.WriteString(Nothing)
        writer.WriteEndElement()
        writer.WriteStartElement("PrepSpinSpeed") 'P1
        writer.WriteString("0")
        writer.WriteEndElement()
        writer.WriteStartElement("SpinSpeed")
        writer.WriteString("0")
        writer.WriteEndElement()
        writer.WriteStartElement("PrepSpinCode") 'P1
        writer.WriteString("5")
        writer.WriteEndElement()
        writer.WriteStartElement("SpinCode")
        writer.WriteString("5")
        writer.WriteEndElement()

        writer.WriteStartElement("PrepDownTranslationRadius") 'P1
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
        writer.WriteStartElement("PrepHelicUndersizeAdjust")
        writer.WriteString("0")
        writer.WriteEndElement()
        writer.WriteStartElement("HelicUndersizeAdjust")
        writer.WriteString("0")
        writer.WriteEndElement()
        writer.WriteStartElement("PrepHelicThreadAngle")
        writer.WriteString(Nothing)
        writer.WriteEndElement()
        writer.WriteStartElement("HelicThreadAngle")
        writer.WriteString(Nothing)
        writer.WriteEndElement()

        writer.WriteStartElement("TechnoName")
        writer.WriteString("SGFAC")
        writer.WriteEndElement()
        writer.WriteStartElement("JobReportToolList") 'P1
        ' Conversion to Int16 throws OverflowException for more than 32767 entries. The same
        ' applies to the electrode count below.
        Dim pointcount As Int16 = mytempList.Count 'From ist immer zahl 1 To ist Punktanzahl

        Dim eleCount As Int16 = mytempList(0).getGesamtAnzahlElektroden

        ' One tool is written as its number alone, for example "4". Any other count is written as
        ' the range from StartwertTools to StartwertTools + count - 1, so start 4 with 3
        ' electrodes gives "4-6".
        If eleCount = 1 Then

            writer.WriteString(mytempList(0).StartwertTools.ToString(nbfi))

        Else
            Dim strText As String

            strText = mytempList(0).StartwertTools.ToString(nbfi) + "-" + (mytempList(0).StartwertTools + eleCount - 1).ToString(nbfi)
            writer.WriteString(strText)

        End If
        writer.WriteEndElement()


        writer.WriteStartElement("JobReportPieceList") 'P1
        writer.WriteString("1")
        writer.WriteEndElement()

        writer.WriteStartElement("JobReportPointList") 'P1
        ' Points are numbered the same way. For example, StartwertPoints 3 with two records of
        ' this name gives "3-4", and a single record gives "3".
        If pointcount = 1 Then
            writer.WriteString(mytempList(0).StartwertPoints.ToString(nbfi))
        Else
            Dim strTextPoint As String

            strTextPoint = mytempList(0).StartwertPoints.ToString(nbfi) + "-" + (mytempList(0).StartwertPoints + pointcount - 1).ToString(nbfi)
            writer.WriteString(strTextPoint)
        End If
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
        writer.WriteStartElement("PrepTrajMode")
        writer.WriteString(Nothing)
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
        writer.WriteStartElement("PrepLEDCavityNb")
        writer.WriteString(Nothing)
        writer.WriteEndElement()
        writer.WriteStartElement("LEDCavityNb")
        writer.WriteString(Nothing)
        writer.WriteEndElement()
        ' A single ShapePiece is written, pointing at piece 1, which is the only piece
        ' exportierePP writes.
        writer.WriteStartElement("ShapePieces")
        writer.WriteStartElement("ShapePiece")
        writer.WriteAttributeString("PN", 1)
        writer.WriteStartElement("CreationDate")
        writer.WriteString(myEnvrionment.Datum)
        writer.WriteEndElement()
        writer.WriteStartElement("ModificationDate")
        writer.WriteString(myEnvrionment.Datum)
        writer.WriteEndElement()
        writer.WriteEndElement()
        writer.WriteEndElement()
        writer.WriteStartElement("ShapePoints")
        ' One ShapePoint per record of this name, numbered on from StartwertPoints. Two records
        ' starting at 3 give PN 3 and 4.
        For i As Int16 = 0 To mytempList.Count - 1
            definiereshapepoint(writer, mytempList(0).StartwertPoints + i)
        Next
        writer.WriteEndElement()
        writer.WriteStartElement("ShapeTools")
        ' One ShapeTool per electrode, numbered on from StartwertTools. An electrode count of 0
        ' writes none.
        For i = 1 To eleCount
            definiereshapetool(writer, mytempList(0).StartwertTools + i - 1)
        Next
        writer.WriteEndElement()


        Dim SettingTables As XElement
        Dim SettingTable As XElement
        Dim FuturaSettings As XElement
        ' The SettingTables and FuturaSettings blocks have fixed content. They are built as
        ' XElement trees and then streamed into the open Shape element with WriteTo, so they
        ' appear before Shape is closed.
        SettingTables = New XElement("SettingTables")
        With SettingTables
            SettingTable = New XElement("SettingTable")
            SettingTable.Add(New XAttribute("FT", "1"))
            With SettingTable
                .Add(New XElement("CreationDate", "2013/04/18 17:44:59"))
                .Add(New XElement("ModificationDate", "2013/04/18 21:29:52"))
                .Add(New XElement("CodeS", "0"))
                .Add(New XElement("PrepUnderSize", "0"))
                .Add(New XElement("UnderSize", "0"))
                .Add(New XElement("HCorrection"))
                .Add(New XElement("WCorrection"))
                .Add(New XElement("EStart", "0"))
                .Add(New XElement("EEnd", "0"))
                .Add(New XElement("PrepToolLength", "0"))
                .Add(New XElement("ToolLength", "0"))
                .Add(New XElement("ISOGAPStrategy", "3"))
                .Add(New XElement("PrepISOGAPStrategy", "3"))
                .Add(New XElement("ISOGAPStep", "3"))
                .Add(New XElement("PrepISOGAPStep", "3"))
                .Add(New XElement("ISOGAPPendul"))
                .Add(New XElement("PrepISOGAPPendul"))
            End With
            .Add(SettingTable)
        End With
        FuturaSettings = New XElement("FuturaSettings")
        FuturaSettings.Add(New XElement("FuturaMemo"))
        With FuturaSettings
            .Add(New XElement("CreationDate", "2013/04/18 17:44:59"))
            .Add(New XElement("ModificationDate", "2013/04/18 17:44:59"))
        End With
        SettingTables.WriteTo(writer)
        FuturaSettings.WriteTo(writer)
        ' This closes the Shape element opened at the start of the method.
        writer.WriteEndElement()
    End Sub

    ''' <summary>
    ''' Writes one ShapeTool reference with number pid.
    ''' </summary>
    Private Sub definiereshapetool(ByVal writer As XmlWriter, ByVal pid As Integer)
        writer.WriteStartElement("ShapeTool")
        writer.WriteAttributeString("TN", pid)
        writer.WriteStartElement("CreationDate")
        writer.WriteString(myEnvrionment.Datum)
        writer.WriteEndElement()
        writer.WriteStartElement("ModificationDate")
        writer.WriteString(myEnvrionment.Datum)
        writer.WriteEndElement()
        writer.WriteEndElement()
        zaehlerfuerShapstool = zaehlerfuerShapstool + 1
    End Sub
    ''' <summary>
    ''' Writes one ShapePoint reference with number pid.
    ''' </summary>
    Private Sub definiereshapepoint(ByVal writer As XmlWriter, ByVal pid As Integer)
        writer.WriteStartElement("ShapePoint")
        writer.WriteAttributeString("PN", pid)
        writer.WriteStartElement("CreationDate")
        writer.WriteString(myEnvrionment.Datum)
        writer.WriteEndElement()
        writer.WriteStartElement("ModificationDate")
        writer.WriteString(myEnvrionment.Datum)
        writer.WriteEndElement()
        writer.WriteEndElement()
        zaehlerfuerShapspoint = zaehlerfuerShapspoint + 1
    End Sub
    ''' <summary>
    ''' Writes a fixed Related_Files block describing one file of five lines, using constant text
    ''' only.
    ''' </summary>
    Private Sub definiereAgieXMLRelated(ByVal writer As Xml.XmlTextWriter)
        Dim relatedFiles As XElement
        Dim relatedFile As XElement
        relatedFiles = New XElement("Related_Files")
        With relatedFiles
            relatedFile = New XElement("Related_File")
            relatedFile.Add(New XAttribute("Name", "O0001.iso"))
            With relatedFile
                .Add(New XElement("Line", New XAttribute("N", "1"), "O0001 (TEST)"))
                .Add(New XElement("Line", New XAttribute("N", "2")))
                .Add(New XElement("Line", New XAttribute("N", "3")))
                .Add(New XElement("Line", New XAttribute("N", "4"), "M30"))
                .Add(New XElement("Line", New XAttribute("N", "5")))
            End With
            .Add(relatedFile)
        End With
        relatedFiles.WriteTo(writer)
    End Sub
    ''' <summary>
    ''' Writes an empty Machining_Reports element.
    ''' </summary>
    Private Sub definiereAgieXMLMachining(ByVal writer As Xml.XmlTextWriter)
        Dim machiningReports As XElement
        machiningReports = New XElement("Machining_Reports")
        machiningReports.WriteTo(writer)
    End Sub

    ''' <summary>
    ''' Writes one Step, linking a shape, the piece, a point and a tool by their numbers. N is the
    ''' step's own position in the output, and FinitionType is always 1.
    ''' </summary>
    Private Sub definiereAgieXMLStep(ByVal pid As Integer, ByVal shapeID As Integer, ByVal pieceID As Integer, ByVal pointID As Integer, ByVal toolID As Integer, ByVal writer As XmlWriter)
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
        writer.WriteString(myEnvrionment.Datum)
        writer.WriteEndElement()
        writer.WriteStartElement("ModificationDate")
        writer.WriteString(myEnvrionment.Datum)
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
    ''' <summary>
    ''' A record gets a Point only if at least one of its four electrode counts is positive. Records
    ''' without any are skipped, and skipping them does not use up a number. The point numbers
    ''' therefore match list positions only when no record is skipped.
    ''' </summary>
    Private Sub createAgieXMLJPoint(ByVal elektrodenListe As List(Of ElektrodenDaten), ByRef writer As XmlWriter)

        For i = 0 To elektrodenListe.Count - 1
            If elektrodenListe(i).WorkTyp.AnzahlschlichtElektroden > 0 Or elektrodenListe(i).WorkTyp.AnzahlvorschlichtElektroden > 0 Or elektrodenListe(i).WorkTyp.AnzahlschruppElektroden > 0 Or elektrodenListe(i).WorkTyp.AnzahlPolishElektroden > 0 Then
                ' The shared counter is converted implicitly to the String parameter pID.
                definiereAgieXMLPoints(zaehlerfuerPoints, elektrodenListe(i), writer)
                zaehlerfuerPoints = zaehlerfuerPoints + 1
            End If
        Next
    End Sub
    ''' <summary>
    ''' Writes the Tool elements for each unique name, in the order of myUniqueList. For each name
    ''' the order is finishing (2), then pre-finishing (3), then roughing (1), then polish (4), one
    ''' Tool per counted electrode. The numbers come from zaehlerfuerEleMenge, which exportierePP
    ''' resets. For example, a name with 2 finishing and 1 roughing electrode gets tools 1 and 2 as
    ''' _F and tool 3 as _R.
    ''' </summary>
    Private Sub createAgieXMLJTool(ByVal elektrodenListe As List(Of ElektrodenDaten), ByRef writer As XmlWriter)
        Dim uniqueNames As New NamePrüfer
        For i = 0 To elektrodenListe.Count - 1
            uniqueNames.Add(elektrodenListe(i))
        Next
        ' Counts are read into Int16, so values above 32767 throw OverflowException. A count of 0
        ' or less skips its loop.
        For Each elektrode In uniqueNames.myUniqueList
            Dim eleTempMenge As Int16
            eleTempMenge = elektrode.WorkTyp.AnzahlschlichtElektroden
            For j = 1 To eleTempMenge
                definiereAgieXMLTools(zaehlerfuerEleMenge, elektrode, writer, 2)
                zaehlerfuerEleMenge = zaehlerfuerEleMenge + 1
            Next
            eleTempMenge = elektrode.WorkTyp.AnzahlvorschlichtElektroden
            For j = 1 To eleTempMenge
                definiereAgieXMLTools(zaehlerfuerEleMenge, elektrode, writer, 3)
                zaehlerfuerEleMenge = zaehlerfuerEleMenge + 1
            Next
            eleTempMenge = elektrode.WorkTyp.AnzahlschruppElektroden
            For j = 1 To eleTempMenge
                definiereAgieXMLTools(zaehlerfuerEleMenge, elektrode, writer, 1)
                zaehlerfuerEleMenge = zaehlerfuerEleMenge + 1
            Next
            eleTempMenge = elektrode.WorkTyp.AnzahlPolishElektroden
            For j = 1 To eleTempMenge
                definiereAgieXMLTools(zaehlerfuerEleMenge, elektrode, writer, 4)
                zaehlerfuerEleMenge = zaehlerfuerEleMenge + 1
            Next

        Next

    End Sub
    ''' <summary>
    ''' Runs in two passes. The first pass assigns each unique name its first point number, first
    ''' tool number and shape number. The second pass writes one Shape per name. For example, A with
    ''' two records and 2 tools, followed by B with one record and 1 tool, gives A points 1–2, tools
    ''' 1–2, shape 1, and B point 3, tool 3, shape 2.
    ''' </summary>
    Private Sub createAgieXMLJShapes(ByVal elektrodenListe As List(Of ElektrodenDaten), ByRef writer As XmlWriter, ByVal myWerkstueck As List(Of Werkstueck))
        Dim uniqueNames As New NamePrüfer
        For i = 0 To elektrodenListe.Count - 1
            uniqueNames.Add(elektrodenListe(i))
        Next
        Dim startPointCount As Int16 = 1
        Dim startToolCount As Int16 = 1
        Dim shapeCount As Int16 = 1
        ' The first tool number advances by getGesamtAnzahlElektroden. It matches the Tool
        ' numbering from createAgieXMLJTool when that total equals the four WorkTyp counts added
        ' together.
        For Each elektrode In uniqueNames.myUniqueList
            elektrode.StartwertPoints = startPointCount
            ' The point range per Name is contiguous because exportierePP keeps equal names
            ' together, in the same order as myUniqueList, as long as every entry produced a Point
            ' in createAgieXMLJPoint.
            startPointCount += zaehleAnzahl(elektrodenListe, elektrode)
            elektrode.StartwertTools = startToolCount
            startToolCount += elektrode.getGesamtAnzahlElektroden
            elektrode.ShapeNummer = shapeCount
            shapeCount += 1
            ' Every entry of elektrodenListe with this Name is replaced by elektrode, so the
            ' numbers just set are what definiereAgieXMLShape2 and createAgieXMLJStep read later.
            ' The list is exportierePP's sorted copy, so the caller's list is not changed.
            For i = 0 To elektrodenListe.Count - 1
                If elektrodenListe(i).Name = elektrode.Name Then
                    elektrodenListe(i) = elektrode
                End If
            Next
        Next
        ' Shapes are numbered 1, 2, 3 in the same order as ShapeNummer above, so the Shape N
        ' attribute and the Step references agree.
        zaehlerfuerShaps = 1

        ' tmpList collects the records of one name in list order. Its first entry supplies the
        ' values definiereAgieXMLShape2 reads, including the starting numbers set in the first
        ' pass.
        For Each elektrode In uniqueNames.myUniqueList
            Dim tmpList As New List(Of ElektrodenDaten)
            For i = 0 To elektrodenListe.Count - 1
                If elektrodenListe(i).Name = elektrode.Name Then
                    tmpList.Add(elektrodenListe(i))
                End If
            Next
            definiereAgieXMLShape2(zaehlerfuerShaps, writer, tmpList, myWerkstueck)

            zaehlerfuerShaps = zaehlerfuerShaps + 1
        Next

    End Sub
    ''' <summary>
    ''' Builds one step per record and electrode, sorts the steps by tool number and writes them
    ''' numbered from 1. For example, with names A, A, B, where A has tools 1–2 and B has tool 3,
    ''' the pairs (tool, point) come out as (1,1), (1,2), (2,1), (2,2), (3,3). Each tool works every
    ''' point of its shape before the next tool starts.
    ''' </summary>
    Private Sub createAgieXMLJStep(ByVal elektrodenListe As List(Of ElektrodenDaten), ByRef writer As XmlWriter)
        Dim liste = New List(Of AgieStepInformation)
        'hier die menge der Steps definieren und eintragen
        Dim zaehleranzahl As Int16 = 1

        ' Records of the same name reference the same object after createAgieXMLJShapes, so all of
        ' them share StartwertTools and ShapeNummer.
        For i = 0 To elektrodenListe.Count - 1
            Dim testElektrode As ElektrodenDaten = elektrodenListe(i)
            For j = 1 To testElektrode.getGesamtAnzahlElektroden

                Dim test As New AgieStepInformation
                test.StepNummer = zaehleranzahl
                zaehleranzahl = zaehleranzahl + 1
                ' The point number is the record's position in the list plus 1. It matches Point N
                ' as long as createAgieXMLJPoint skipped no record.
                test.PointNummer = i + 1
                test.ToolNummer = testElektrode.StartwertTools + j - 1
                test.PieceNummer = 1
                test.ShapeNummer = testElektrode.ShapeNummer
                liste.Add(test)
            Next

        Next

        ' Order By in a LINQ query is a stable sort. Steps with the same tool keep their point
        ' order from the loop above.
        Dim result = From e As AgieStepInformation In liste
                Order By e.ToolNummer

        ' The step numbers are assigned again here in the sorted order, so the StepNummer set
        ' while building the list is not written.
        zaehleranzahl = 1
        For Each e In result
            definiereAgieXMLStep(zaehleranzahl, e.ShapeNummer, e.PieceNummer, e.PointNummer, e.ToolNummer, writer)
            zaehleranzahl = zaehleranzahl + 1
        Next

    End Sub

    ''' <summary>
    ''' Counts the records whose Name equals the item's Name exactly, using case-sensitive string
    ''' equality. createAgieXMLJShapes uses the count to advance the point numbers. The counter is
    ''' an Int16.
    ''' </summary>
    Private Function zaehleAnzahl(ByVal elektrodenListe As List(Of ElektrodenDaten), ByVal item As ElektrodenDaten)
        Dim anzahl As Int16 = 0
        For i = 0 To elektrodenListe.Count - 1
            If elektrodenListe(i).Name = item.Name Then
                anzahl = anzahl + 1
            End If
        Next
        Return anzahl
    End Function
End Class
