' Writes a machining job as one XML file, encoded in code page 1252, and returns that file as a
' one-entry list, or an empty list when no file name is given. exportierePP loads the HMI
' configuration, resets the numbering counters and groups the electrode entries by name. It then
' writes the sections in a fixed order: job header, one piece, points, tools, shapes, related
' files and an empty machining report. Points are numbered per written entry and tools per
' electrode of each name group; createAgieXMLJShapes stores each group's first point, first tool
' and shape number in the entries before the shapes refer to those ranges. Most other elements are
' fixed values, and numbers pass through the nbfi field so they are written with a point as
' decimal separator.
Imports EDM_Datenmodell
Imports System.IO
Imports System.Globalization
Imports System.Xml
Imports System.Text
Imports edmLink_Configuration

''' <summary>
''' Implements the EDM_PP export for this output format. Each export resets the counters that its
''' point, tool and shape numbering reads, so one instance can run several exports one after
''' another.
''' </summary>
Public Class agie_pp_HMI
    Implements EDM_PP

    ''' <summary>
    ''' Format provider used for the computed numbers in the output. A newly constructed
    ''' NumberFormatInfo carries culture-invariant defaults, so 12.5 is written as 12.5 even when
    ''' the current culture uses a comma.
    ''' </summary>
    Private nbfi As NumberFormatInfo

    Public Sub New()

        nbfi = New NumberFormatInfo
        ' Only the currency separator is set here; plain number formatting uses the invariant
        ' default, which is already a point.
        nbfi.CurrencyDecimalSeparator = "."
        ' The point counter is set here and set back to 1 at the start of every export in
        ' exportierePP, so each export numbers its points from 1.
        zaehlerfuerPoints = 1

    End Sub

    ''' <summary>
    ''' Writes the whole job file to filename and returns it as a FileInfo. elektrodenListe holds
    ''' one entry per point, and several entries may share an electrode name.
    ''' myWerkstueckNeutralListe must hold at least one workpiece, because only its first entry is
    ''' read and an empty list throws. If writing throws, the writer is still closed and the
    ''' exception propagates, so no FileInfo is returned and a partly written file may remain.
    ''' </summary>
    Public Function exportierePP(elektrodenListe As List(Of VisiXML.ElektrodenDaten), myWerkstueckNeutralListe As List(Of VisiXML.Werkstueck), filename As String) As List(Of FileInfo) Implements EDM_PP.exportierePP


        ' Loads the settings into globalConfigHmi before anything reads them: definiereAgieXMLJob
        ' takes the five end-of-job flags from it and definiereAgieXMLTools takes
        ' NamenZusatzErzeugen.
        ConfigReaderWirterEdmLink.readConfig(GetType(globalConfigHmi))
        ' Tool numbers restart at 1 for every export. createAgieXMLJShapes also computes its start
        ' values from 1, so the tool N numbers and the shape tool ranges line up only because both
        ' begin at 1.
        zaehlerfuerEleMenge = 1
        zaehlerfuerPoints = 1
        ' Entries of one name are put together, in the order in which their names first occur,
        ' as the shapes number their points. The caller's list stays as it is.
        elektrodenListe = elektrodenListe.OrderBy(Function(e) elektrodenListe.FindIndex(Function(x) x.Name = e.Name)).ToList()
        ' Stays empty unless a file is actually written.
        Dim myFilesString As New List(Of FileInfo)

        ' Visual Basic compares a string with Nothing as if it were an empty string, so both a
        ' null and an empty file name skip the export and return the empty list.
        If filename <> Nothing Then
            ' AusgabeOrdner receives the full path as given. AusgabeDatei receives the bare name,
            ' e.g. JOB1 for a path ending in JOB1.xml, and becomes the Name attribute of Job, so
            ' it must be set before definiereAgieXMLJob runs.
            myEnvrionment.AusgabeOrdner = filename
            myEnvrionment.AusgabeDatei = System.IO.Path.GetFileNameWithoutExtension(filename)
            ' The file is created or overwritten at once, and the XML declaration names code page
            ' 1252 as its encoding.
            Dim writer As New XmlTextWriter(filename, System.Text.Encoding.GetEncoding(1252))
            Try

            ' The argument True adds standalone="yes" to the declaration.
            writer.WriteStartDocument(True)
            ' Indented formatting with an indentation of zero puts each element on its own line
            ' without leading spaces.
            writer.Formatting = Formatting.Indented
            writer.Indentation = 0

            ' Root element of the file; every later section is written beneath it.
            writer.WriteStartElement("Jobs")

            ' Writes Version and Futura directly under Jobs and then opens a Job element that the
            ' method leaves open. As a result Pieces, Points, Tools, Shapes and the related
            ' sections all become children of Job.
            definiereAgieXMLJob(1, myWerkstueckNeutralListe(0), writer)

            writer.WriteStartElement("Pieces")

            ' Writes one piece, number 1, from the first workpiece only. Every shape refers to it
            ' as piece 1 in JobReportPieceList and ShapePiece.
            definiereAgieXmlPiece(1, myWerkstueckNeutralListe(0), writer)
            'Piece

            writer.WriteEndElement() '/pieces 
            ' Point N values follow the order of elektrodenListe. The shapes count their point
            ' ranges per name, starting at 1. The two agree only when each entry has at least
            ' one electrode count above zero.
            writer.WriteStartElement("Points")

            ' Advances zaehlerfuerPoints once for each Point it writes.
            createAgieXMLJPoint(elektrodenListe, writer)

            writer.WriteEndElement() '/points
            writer.WriteStartElement("Tools")

            ' Numbers tools through zaehlerfuerEleMenge. Within a name the tools follow the pass
            ' order roughing, pre-finishing, finishing, polish, and the setting tables of each
            ' shape use the same order.
            createAgieXMLJTool(elektrodenListe, writer)

            writer.WriteEndElement() '/tools
            writer.WriteStartElement("Shapes")

            ' Gives each name group its first point, first tool and shape number, stores them in
            ' the entries, and then writes one Shape per group. Those ranges have to match the N
            ' numbers handed out by the two sections above.
            createAgieXMLJShapes(elektrodenListe, writer, myWerkstueckNeutralListe)

            writer.WriteEndElement() 'Shapes
            ' Fixed content that does not depend on the input.
            definiereAgieXMLRelated(writer)
            definiereAgieXMLMachining(writer)

            ' Because Job is still open at this point, this call closes Job; WriteEndDocument then
            ' closes the Jobs root.
            writer.WriteEndElement() 'Jobs

            writer.WriteEndDocument()
            Finally
            ' Runs on success and on failure. It releases the file, and on success it also flushes
            ' the output that is still buffered.
            writer.Close()
            End Try


            ' Reached only when every section was written without an exception.
            myFilesString.Add(New FileInfo(filename))
        End If

        Return myFilesString
    End Function

    ''' <summary>
    ''' Writes one Point element numbered pID for a single entry. The vector from Koordinaten2 to
    ''' Koordinaten1 gives a direction, and from it the method derives a length, the angle to the Z
    ''' axis, the angle in the XY plane and a reference point 20 units beyond Koordinaten1.
    ''' ProzessRichtung selects the layout: 0 writes the raw coordinates together with the zero
    ''' point, and 2 writes the derived values with four decimals. Any other value writes nothing,
    ''' yet the caller still advances its point counter.
    ''' </summary>
    Private Sub definiereAgieXMLPoints(pID As String, ByRef myPoints As VisiXML.ElektrodenDaten, writer As XmlTextWriter)

        '            <Point N="1">

        Dim x As Double = myPoints.Koordinaten1.X - myPoints.Koordinaten2.X
        Dim y As Double = myPoints.Koordinaten1.Y - myPoints.Koordinaten2.Y
        Dim z As Double = myPoints.Koordinaten1.Z - myPoints.Koordinaten2.Z

        ' Distance between the two coordinates. For Koordinaten1 = (3,4,0) and Koordinaten2 =
        ' (0,0,0) it is 5. When the coordinates coincide it is 0, and myWinkelB below becomes NaN.
        Dim myLaenge As Double = Math.Sqrt(x ^ 2 + (y) ^ 2 + z ^ 2)
        ' Angle between the direction and the Z axis, in degrees. It is 0 along +Z, 90 for a
        ' horizontal direction and 180 along -Z; the (3,4,0) example gives 90.
        Dim myWinkelB As Double = Math.Acos((z) / myLaenge) * 180 / Math.PI
        ' This is the angle in the XY plane, in degrees. Atan2 covers -180 to 180, so
        ' opposite directions give different values. For (3,4,0) it is 53.1301. With x = 0 it
        ' is ±90, or 0 when y is also 0.
        Dim myWinkelalpha As Double = Math.Atan2(y, x) * 180 / Math.PI

        ' Distance added beyond Koordinaten1 along the direction. The ProzessRichtung 2 layout
        ' also writes it as FromDistance.
        Dim FromDistance As Double = 20
        Dim RefCorX As Double = 0
        Dim RefCory As Double = 0
        Dim RefCorZ As Double = 0

        ' Each RefCor component is Koordinaten2 plus the unit direction times (length + 20), which
        ' is Koordinaten1 moved 20 further along the direction. In the example X = 3/5 * 25 + 0 =
        ' 15 and Y = 4/5 * 25 = 20. A component of zero keeps Koordinaten2's value, which is what
        ' the formula would give and avoids dividing when the length is 0.
        If x <> 0 Then
            RefCorX = (((x) / myLaenge)) * (myLaenge + FromDistance) + myPoints.Koordinaten2.X
        Else
            RefCorX = myPoints.Koordinaten2.X
        End If

        If y <> 0 Then
            RefCory = ((y) / myLaenge) * (myLaenge + FromDistance) + myPoints.Koordinaten2.Y
        Else
            RefCory = myPoints.Koordinaten2.Y
        End If

        If z <> 0 Then
            RefCorZ = ((z) / myLaenge) * (myLaenge + FromDistance) + myPoints.Koordinaten2.Z
        Else
            RefCorZ = myPoints.Koordinaten2.Z
        End If

        ' Layout for ProzessRichtung 0. X, Y and Z are Koordinaten1 in general format,
        ' FromDistance is the Z height of Koordinaten1 above the zero point, X0 to Z0 are the zero
        ' point, and CavityType is 2.
        If myPoints.ProzessRichtung = 0 Then

            writer.WriteStartElement("Point")
            writer.WriteAttributeString("N", pID)

            writer.WriteStartElement("X")
            ' Without a format string the value is written in general format, so 12.5 stays 12.5
            ' and is not padded to four decimals as in the ProzessRichtung 2 layout.
            writer.WriteString(myPoints.Koordinaten1.X.ToString(nbfi))
            writer.WriteEndElement() 'X 
            writer.WriteStartElement("Y")
            writer.WriteString(myPoints.Koordinaten1.Y.ToString(nbfi))
            writer.WriteEndElement() 'y
            writer.WriteStartElement("Z")
            writer.WriteString(myPoints.Koordinaten1.Z.ToString(nbfi))
            writer.WriteEndElement() 'Z

            writer.WriteStartElement("Rot")
            writer.WriteString(myPoints.Winkel.Endwinkel.ToString(nbfi))
            writer.WriteEndElement() 'rot
            writer.WriteStartElement("FromDistance")
            ' Example: Koordinaten1.Z = 30 and a zero point Z of 10 give 20. The value is negative
            ' when Koordinaten1 lies below the zero point.
            writer.WriteString((myPoints.Koordinaten1.Z - myPoints.NullpunktKoordinaten.Z).ToString(nbfi))
            writer.WriteEndElement() 'fromdistance

            writer.WriteStartElement("X0")
            writer.WriteString(myPoints.NullpunktKoordinaten.X.ToString(nbfi))
            writer.WriteEndElement() 'X0 
            writer.WriteStartElement("Y0")
            writer.WriteString(myPoints.NullpunktKoordinaten.Y.ToString(nbfi))
            writer.WriteEndElement() 'y0
            writer.WriteStartElement("Z0")
            writer.WriteString(myPoints.NullpunktKoordinaten.Z.ToString(nbfi))
            writer.WriteEndElement() 'Z0

            writer.WriteStartElement("AngleX")
            ' AngleX repeats the Endwinkel already written as Rot, and AngleZ is fixed at 0 in
            ' this layout.
            writer.WriteString(myPoints.Winkel.Endwinkel.ToString(nbfi))
            writer.WriteEndElement() 'R0X

            writer.WriteStartElement("CavityType")
            writer.WriteString("2")
            writer.WriteEndElement() 'cavityTyp

            writer.WriteStartElement("Zf")
            ' Zf takes the zero point's Z here, whereas the ProzessRichtung 2 layout writes 0.
            writer.WriteString(myPoints.NullpunktKoordinaten.Z.ToString(nbfi))
            writer.WriteEndElement() 'Zf
            writer.WriteStartElement("AngleZ")
            writer.WriteString("0")
            writer.WriteEndElement() 'R0Z

            writer.WriteStartElement("CreationDate")
            ' Both date elements carry the myEnvrionment.Datum string exactly as given, without
            ' passing through nbfi.
            writer.WriteString(myEnvrionment.Datum)
            writer.WriteEndElement() 'CreationDate
            writer.WriteStartElement("ModificationDate")

            writer.WriteString(myEnvrionment.Datum)

            writer.WriteEndElement() 'ModificationDate

            ' These fixed children close the Point, and the same children in the same order close
            ' the ProzessRichtung 2 block below.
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
            writer.WriteEndElement() 'Yf
            writer.WriteEndElement() '/point
        End If

        '            <FromDistance>20</FromDistance>
        '            <X0>11</X0>
        '            <Y0>0</Y0>
        '            <Z0>11</Z0>
        '            <AngleX>-10</AngleX>
        '            <CavityType>1</CavityType>
        '            <Zf>0</Zf>
        '            <AngleZ>90</AngleZ>

        If myPoints.ProzessRichtung = 2 Then

            ' Layout for ProzessRichtung 2. X, Y and Z are the reference point, X0 to Z0 are
            ' Koordinaten1, AngleX is the XY-plane angle and AngleZ is the angle to the Z axis,
            ' all with four decimals. CavityType is 1 and Zf is 0.
            writer.WriteStartElement("Point")
            writer.WriteAttributeString("N", pID)

            writer.WriteStartElement("X")
            ' F4 rounds to four decimals, so 15 is written as 15.0000 and a residue such as
            ' 14.99999999 also becomes 15.0000.
            writer.WriteString(RefCorX.ToString("F4", nbfi))
            writer.WriteEndElement() 'X 
            writer.WriteStartElement("Y")
            writer.WriteString(RefCory.ToString("F4", nbfi))
            writer.WriteEndElement() 'y
            writer.WriteStartElement("Z")
            writer.WriteString(RefCorZ.ToString("F4", nbfi))
            writer.WriteEndElement() 'Z

            writer.WriteStartElement("Rot")
            writer.WriteString(myPoints.Winkel.Endwinkel.ToString(nbfi))
            writer.WriteEndElement() 'rot
            writer.WriteStartElement("FromDistance")

            ' Always 20.0000, the same constant used to build the reference point, so X, Y and Z
            ' lie exactly this far beyond X0, Y0 and Z0.
            writer.WriteString(FromDistance.ToString("F4", nbfi))
            writer.WriteEndElement() 'fromdistance

            writer.WriteStartElement("X0")
            writer.WriteString(myPoints.Koordinaten1.X.ToString("F4", nbfi))
            writer.WriteEndElement() 'X0 
            writer.WriteStartElement("Y0")
            writer.WriteString(myPoints.Koordinaten1.Y.ToString("F4", nbfi))
            writer.WriteEndElement() 'y0
            writer.WriteStartElement("Z0")
            writer.WriteString(myPoints.Koordinaten1.Z.ToString("F4", nbfi))
            writer.WriteEndElement() 'Z0

            writer.WriteStartElement("AngleX")
            ' The (3,4,0) example writes 53.1301 here, and AngleZ below writes 90.0000.
            writer.WriteString(myWinkelalpha.ToString("F4", nbfi))
            writer.WriteEndElement() 'R0X

            writer.WriteStartElement("CavityType")
            writer.WriteString("1")
            writer.WriteEndElement() 'cavityTyp

            writer.WriteStartElement("Zf")
            writer.WriteString("0")
            writer.WriteEndElement() 'Zf

            writer.WriteStartElement("AngleZ")
            writer.WriteString(myWinkelB.ToString("F4", nbfi))
            writer.WriteEndElement() 'R0Z

            writer.WriteStartElement("CreationDate")
            writer.WriteString(myEnvrionment.Datum)
            writer.WriteEndElement() 'CreationDate
            writer.WriteStartElement("ModificationDate")

            writer.WriteString(myEnvrionment.Datum)

            writer.WriteEndElement() 'ModificationDate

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
            writer.WriteEndElement() 'Yf
            writer.WriteEndElement() '/point
        End If
    End Sub
    ''' <summary>
    ''' Writes one Tool element numbered pID for one electrode name and one finishing pass.
    ''' finitionstyp selects the pass and its data: 1 is roughing (suffix _R, undersize schruppen),
    ''' 2 is finishing (_F, schlichten), 3 is pre-finishing (_SF, vorschlichten) and 4 is polish
    ''' (_P, polish). Any other value leaves Name and UnderSize empty, and also FinitionType when
    ''' gesamtElektrodenMenge exceeds 1.
    ''' </summary>
    Private Sub definiereAgieXMLTools(pID As String, ByRef myTool As VisiXML.ElektrodenDaten, writer As XmlTextWriter, finitionstyp As Integer)

        writer.WriteStartElement("Tool")
        writer.WriteAttributeString("N", pID)

        writer.WriteStartElement("FinitionType")

        ' When gesamtElektrodenMenge is 1 or less, FinitionType is 1 whatever the pass. Above that
        ' the pass number itself is written, e.g. 3 for a pre-finishing tool.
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
            writer.WriteString("1")
        End If
        writer.WriteEndElement()


        writer.WriteStartElement("Name")
        ' With NamenZusatzErzeugen off, every tool of one pass gets the same name, e.g. E1_F for
        ' both finishing electrodes of e1. With it on, the tool number is appended, giving E1_F5
        ' and E1_F6 for tools 5 and 6.
        If Not (globalConfigHmi.NamenZusatzErzeugen) Then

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
                ' pID is already a string, so ToString(nbfi) returns it unchanged. The number
                ' arrives as the Integer counter from createAgieXMLJTool, converted to text on the
                ' call.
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

        ' The tool offsets X, Y, Z and C are fixed at 0.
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
        writer.WriteString(Nothing)
        writer.WriteEndElement()

        writer.WriteStartElement("Inertie")
        writer.WriteString("1")
        writer.WriteEndElement()
        writer.WriteStartElement("UnderSize")

        ' The undersize is chosen by the same pass number as the name suffix and is written in
        ' general format with a point.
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
        writer.WriteString(Nothing)
        writer.WriteEndElement()

        writer.WriteStartElement("ChipID")
        writer.WriteString(Nothing)
        writer.WriteEndElement()

        writer.WriteStartElement("SizeInMagasin")
        writer.WriteString("1")
        writer.WriteEndElement()

        writer.WriteEndElement() 'Tool
    End Sub

    ''' <summary>
    ''' Writes the single Piece element. Only the uppercased workpiece name and the two dates depend
    ''' on the input; every position, rotation and reference value is fixed.
    ''' </summary>
    Private Sub definiereAgieXmlPiece(ByVal pID As String, ByRef myWerkstueck As VisiXML.Werkstueck, ByVal writer As XmlTextWriter)

        '<Piece N="1">
        '      <Name>A</Name>
        '      <X>8</X>
        '      <Y>4</Y>
        '      <Z>-1.2</Z>
        '      <Rot>0</Rot>
        '      <HBac>0</HBac>
        '      <Palette>1</Palette>
        '      <MagPos/>
        '      <Mandrin>0</Mandrin>
        '      <CreationDate>2013/05/28 16:37:17</CreationDate>
        '      <ModificationDate>2013/05/28 16:37:17</ModificationDate>
        '      <PartAxisA>0</PartAxisA>
        '      <PartAxisB>0</PartAxisB>
        '      <ChipID/>
        '      <Conop_Pos_X/>
        '      <Conop_Pos_Y/>
        '      <Conop_Pos_Z/>
        '      <Conop_Pos_C/>
        '      <Conop_RefCor_X>0</Conop_RefCor_X>
        '      <Conop_RefCor_Y>0</Conop_RefCor_Y>
        '      <Conop_RefCor_Z>0</Conop_RefCor_Z>
        '      <Conop_RefCor_C>0</Conop_RefCor_C>
        '      <Conop_ID>0</Conop_ID>
        '    </Piece>
        writer.WriteStartElement("Piece")
        writer.WriteAttributeString("N", pID)
        writer.WriteStartElement("Name")

        ' ToUpper uses the current culture. A workpiece whose Name is Nothing makes this call
        ' throw, which ends the export.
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

        writer.WriteString("1")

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


        writer.WriteStartElement("Conop_Pos_X")
        writer.WriteString(Nothing)
        writer.WriteEndElement()
        writer.WriteStartElement("Conop_Pos_Y")
        writer.WriteString(Nothing)
        writer.WriteEndElement()
        writer.WriteStartElement("Conop_Pos_Z")
        writer.WriteString(Nothing)
        writer.WriteEndElement()
        writer.WriteStartElement("Conop_Pos_C")
        writer.WriteString(Nothing)
        writer.WriteEndElement()
        writer.WriteStartElement("Conop_RefCor_X")

        writer.WriteString("0")
        writer.WriteEndElement()
        writer.WriteStartElement("Conop_RefCor_Y")

        writer.WriteString("0")
        writer.WriteEndElement()
        writer.WriteStartElement("Conop_RefCor_Z")

        writer.WriteString("0")
        writer.WriteEndElement()
        writer.WriteStartElement("Conop_RefCor_C")

        writer.WriteString("0")
        writer.WriteEndElement()
        writer.WriteStartElement("Conop_ID")

        writer.WriteString("0")
        writer.WriteEndElement()

        writer.WriteEndElement() 'Piece

    End Sub

    ''' <summary>
    ''' Writes the job header. Version and Futura are siblings under Jobs; then Job is opened and
    ''' filled with its settings. Job is not closed here: exportierePP writes the Pieces to
    ''' Machining_Reports sections inside it, and its final WriteEndElement closes it. The five
    ''' end-of-job flags come from globalConfigHmi as 1 or 0, and everything else is fixed or a
    ''' date.
    ''' </summary>
    Private Sub definiereAgieXMLJob(ByVal pID As String, ByRef myWerkstueck As VisiXML.Werkstueck, ByVal writer As XmlTextWriter)

        '            <Version>7.5.2</Version><Futura>1</Futura><Job Name="FLAT_BFX5651">

        '            <Comment/>

        '            <Type>1</Type>

        '            <FlushingOnAtStart>1</FlushingOnAtStart>
        '            <TankEmptyingAtEnd>0</TankEmptyingAtEnd>
        '            <FlushingOffAtEnd>0</FlushingOffAtEnd>
        '            <UnloadToolAtEnd>0</UnloadToolAtEnd>
        '            <UnloadPalletAtEnd>0</UnloadPalletAtEnd>
        '            <CreationDate>2017/09/22 14:01:29</CreationDate>

        '            <ModificationDate>2017/09/22 14:14:17</ModificationDate>

        '            <IsoHeader/>

        '            <IsoFooter/>

        '            <IsoGeneric/>

        '            <IsoGenerationDate>2017/09/22 14:09:37</IsoGenerationDate>

        '            <CoherenceModificationDate>2017/09/22 14:00:53</CoherenceModificationDate>
        '            <PartExpressSeq>-1</PartExpressSeq>

        '            <JobProfile/>

        '            <JobWorkshop/>

        '            <OneTJobType>0</OneTJobType>

        '            <OneTJobCavityType>0</OneTJobCavityType>

        '            <OneTJobEDMType>0</OneTJobEDMType>
        '            <OneTJobModelSource/>

        '            <OneTJobUserSeq/>
        '           <ErrHisto/>
        '          <Certificat/>
        '         <WearPartType>0</WearPartType>
        '        <WearPartSetting>2</WearPartSetting>
        '       <PartExpressSeqSub>0</PartExpressSeqSub>
        '      <SimpliedISOGeneration>False</SimpliedISOGeneration>

        writer.WriteStartElement("Version")
        writer.WriteString("7.5.2")
        writer.WriteEndElement()

        writer.WriteStartElement("Futura")
        writer.WriteString("1")
        writer.WriteEndElement()


        writer.WriteStartElement("Job")
        ' Takes the bare output file name set in exportierePP, so a file saved as JOB1.xml yields
        ' a job named JOB1.
        writer.WriteAttributeString("Name", myEnvrionment.AusgabeDatei)

        writer.WriteStartElement("Comment")
        writer.WriteString(Nothing)
        writer.WriteEndElement()

        writer.WriteStartElement("Type")
        writer.WriteString("1")
        writer.WriteEndElement()

        writer.WriteStartElement("FlushingOnAtStart")
        ' Each Boolean setting is written as 1 when True and as 0 otherwise.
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
        writer.WriteStartElement("WearPartType")
        ' The Integer argument is converted to its string form, here 0, because WriteString takes
        ' a String.
        writer.WriteString(0)
        writer.WriteEndElement()
        writer.WriteStartElement("WearPartSetting")
        writer.WriteString(2)
        writer.WriteEndElement()
        writer.WriteStartElement("PartExpressSeqSub")
        writer.WriteString(0)
        writer.WriteEndElement()
        writer.WriteStartElement("SimpliedISOGeneration")
        writer.WriteString("False")
        writer.WriteEndElement()
    End Sub

    ''' <summary>
    ''' Maps an electrode material symbol to its numeric code: AC 1, AL 2, CW 3, GF 4, ECC 5, CU 6,
    ''' GM 7, WC 8. Surrounding spaces and letter case are ignored, so " cu " gives 6. An unknown or
    ''' empty symbol keeps the Integer default of 0.
    ''' </summary>
    Private Function erzeugeMaterialCode(Material As String) As Integer

        Dim mcode As Integer

        Material = Trim(Material)

        If Material.ToUpper = "AC" Then
            mcode = 1
        End If

        If Material.ToUpper = "AL" Then
            mcode = 2
        End If

        If Material.ToUpper = "CW" Then
            mcode = 3
        End If
        If Material.ToUpper = "GF" Then
            mcode = 4
        End If
        If Material.ToUpper = "ECC" Then
            mcode = 5
        End If

        If Material.ToUpper = "CU" Then
            mcode = 6
        End If
        If Material.ToUpper = "GM" Then
            mcode = 7
        End If

        If Material.ToUpper = "WC" Then
            mcode = 8
        End If

        Return mcode
    End Function

    ''' <summary>
    ''' Reverse of erzeugeMaterialCode for codes 1 to 8; any other code, including 0, gives an empty
    ''' string. The workpiece material arrives here as a number. Chaining both functions returns the
    ''' same code for 1 to 8 and 0 for anything else, e.g. 6 to CU to 6, and 9 to the empty string
    ''' to 0.
    ''' </summary>
    Private Function erzeugeMaterial(mCode As Integer) As String
        Dim Material As String = ""

        If mCode = 1 Then
            Material = "AC"
        End If

        If mCode = 2 Then
            Material = "AL"
        End If

        If mCode = 3 Then
            Material = "CW"
        End If

        If mCode = 4 Then
            Material = "GF"
        End If

        If mCode = 5 Then
            Material = "ECC"
        End If

        If mCode = 6 Then
            Material = "CU"
        End If

        If mCode = 7 Then
            Material = "GM"
        End If
        If mCode = 8 Then
            Material = "WC"
        End If


        Return Material
    End Function
    ''' <summary>
    ''' Returns the surface quality of the first entry's first enabled pass, checking roughing,
    ''' pre-finishing, finishing and polish in that order. The text VDI is removed and spaces are
    ''' trimmed, so "VDI 24" becomes "24". The removal is case-sensitive, and with no pass flag set
    ''' the result is empty. The list must not be empty, because its first element is read directly.
    ''' </summary>
    Private Function erzeugeQuali(mytempList As List(Of VisiXML.ElektrodenDaten)) As String
        Dim QualiStr As String = ""
        Dim QualiInt As Integer = 0

        If mytempList(0).WorkTyp.IsSchruppEle Then

            QualiStr = Trim(Replace(mytempList(0).WorkTyp.schruppQualität, "VDI", ""))

        ElseIf mytempList(0).WorkTyp.IsVorschlichtEle Then
            QualiStr = Trim(Replace(mytempList(0).WorkTyp.vorschlichtQualität, "VDI", ""))

        ElseIf mytempList(0).WorkTyp.IsSchlichtEle Then
            QualiStr = Trim(Replace(mytempList(0).WorkTyp.schlichtQualität, "VDI", ""))


        ElseIf mytempList(0).WorkTyp.IsPolishEle Then
            QualiStr = Trim(Replace(mytempList(0).WorkTyp.polishQualität, "VDI", ""))
        Else
            Return QualiStr
        End If


        Return QualiStr

    End Function
    ''' <summary>
    ''' Writes one Shape element numbered pid for all entries of one electrode name. Most children
    ''' come from the first entry: materials, quality, depth, tool length, area and cycle. The entry
    ''' count sets the point range and getGesamtAnzahlElektroden sets the tool range, both starting
    ''' at the values createAgieXMLJShapes stored in the entries. The shape ends with one ShapePoint
    ''' per entry, one ShapeTool per electrode, one SettingTable per enabled pass and a fixed
    ''' FuturaSettings block.
    ''' </summary>
    Private Sub definiereAgieXMLShape2(ByVal pid As Integer, ByVal writer As XmlTextWriter, ByVal mytempList As List(Of VisiXML.ElektrodenDaten), ByVal myWerkstueck As List(Of VisiXML.Werkstueck))
        '<Shape N="1">


        Dim strList As New List(Of String)(New String() {"nix", "Down", "Down / Orb", "Down / Expan", "Isogap", "Cylinder", "Cone", "Diag", "Helic", "Traj"})

        ' The position in strList becomes the cycle code written as GCycle and PrepGCycle: Down is
        ' 1, Isogap 4 and Traj 9. The lookup is exact and case-sensitive. Unknown text falls back
        ' to 1, and only the literal nix yields 0.
        Dim range1 As Integer = strList.IndexOf(mytempList(0).Auslenkung)

        If range1 = -1 Then
            range1 = 1
        End If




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

        Dim tmp2 As Integer = erzeugeMaterialCode(mytempList(0).Material)
        writer.WriteStartElement("ElectMaterialCode")
        ' Numeric code of the electrode's material symbol, e.g. CU gives 6 and an unrecognised
        ' symbol gives 0. ElectMaterialSymb below carries the symbol itself, unchanged.
        writer.WriteString(erzeugeMaterialCode(mytempList(0).Material).ToString(nbfi))
        writer.WriteEndElement()
        writer.WriteStartElement("PieceMaterialCode")
        ' The workpiece material is stored as a number. Converting it to a symbol and back yields
        ' the same code for 1 to 8 and 0 otherwise.
        writer.WriteString(erzeugeMaterialCode(erzeugeMaterial(myWerkstueck(0).Material)).ToString(nbfi))
        writer.WriteEndElement()

        writer.WriteStartElement("PrepElectMaterialSymb")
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
        writer.WriteString(1)
        writer.WriteEndElement()
        writer.WriteStartElement("ApplicationType")
        writer.WriteString(1)
        writer.WriteEndElement()
        Dim quali As String = ""
        writer.WriteStartElement("PrepSurfaceFinishingCH")
        ' Computed once and written to both the Prep element and the plain element.
        quali = erzeugeQuali(mytempList)
        writer.WriteString(quali)
        writer.WriteEndElement()
        writer.WriteStartElement("SurfaceFinishingCH")
        writer.WriteString(quali)
        writer.WriteEndElement()
        writer.WriteStartElement("PrepDepth")
        ' Depth and tool length are formatted with nbfi, like the other numbers.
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
        writer.WriteString(mytempList(0).Totalhoehe.ToString(nbfi))
        writer.WriteEndElement()
        writer.WriteStartElement("PrepGCycle")
        writer.WriteString(range1.ToString(nbfi))
        writer.WriteEndElement()
        writer.WriteStartElement("GCycle")
        writer.WriteString(range1.ToString(nbfi))
        writer.WriteEndElement()
        writer.WriteStartElement("PrepCavityStyle")
        writer.WriteString(1)
        writer.WriteEndElement()
        writer.WriteStartElement("CavityStyle")
        writer.WriteString(1)
        writer.WriteEndElement()
        writer.WriteStartElement("PrepCavityAngle")
        writer.WriteString(0)
        writer.WriteEndElement()
        writer.WriteStartElement("CavityAngle")
        writer.WriteString(0)
        writer.WriteEndElement()
        writer.WriteStartElement("PrepMaxArea")
        ' Projektionsflaeche is scaled by 0.01, so 250 becomes 2.5; MaxArea itself stays 0.
        writer.WriteString((mytempList(0).Projektionsflaeche * 0.01).ToString(nbfi))
        writer.WriteEndElement()
        writer.WriteStartElement("MaxArea")
        writer.WriteString(0)
        writer.WriteEndElement()
        writer.WriteStartElement("PreMilledCavity")
        writer.WriteString(0)
        writer.WriteEndElement()
        writer.WriteStartElement("LateralExtraThickness")
        writer.WriteString(0)
        writer.WriteEndElement()
        writer.WriteStartElement("FrontalExtraThickness")
        writer.WriteString(0)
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
        writer.WriteString(1)
        writer.WriteEndElement()
        writer.WriteStartElement("ProtectionCC")
        writer.WriteString(1)
        writer.WriteEndElement()
        writer.WriteStartElement("ProtectionSpacc")
        writer.WriteString(1)
        writer.WriteEndElement()
        writer.WriteStartElement("ProtectionOnBadMachining")
        writer.WriteString(0)
        writer.WriteEndElement()
        writer.WriteStartElement("AttackSensitivelessTime")
        writer.WriteString(0)
        writer.WriteEndElement()
        writer.WriteStartElement("PrepFlushingM70")
        writer.WriteString("A0B0C0D0")
        writer.WriteEndElement()
        writer.WriteStartElement("FlushingM70")
        writer.WriteString("A0B0C0D0")
        writer.WriteEndElement()
        writer.WriteStartElement("AspirM71")
        writer.WriteString(Nothing)
        writer.WriteEndElement()
        writer.WriteStartElement("PrepSpinSpeed")
        writer.WriteString(0)
        writer.WriteEndElement()
        writer.WriteStartElement("SpinSpeed")
        writer.WriteString(Nothing)
        writer.WriteEndElement()
        writer.WriteStartElement("PrepSpinCode")
        writer.WriteString(5)
        writer.WriteEndElement()
        writer.WriteStartElement("SpinCode")
        writer.WriteString(5)
        writer.WriteEndElement()
        writer.WriteStartElement("PrepDownTranslationRadius")
        writer.WriteString(Nothing)
        writer.WriteEndElement()
        writer.WriteStartElement("DownTranslationRadius")
        writer.WriteString(Nothing)
        writer.WriteEndElement()
        writer.WriteStartElement("PrepCycleISOSubProg")
        writer.WriteString(0)
        writer.WriteEndElement()
        writer.WriteStartElement("CycleISOSubProg")
        writer.WriteString(0)
        writer.WriteEndElement()
        writer.WriteStartElement("PrepCycleFinishingType")
        writer.WriteString(Nothing)
        writer.WriteEndElement()
        writer.WriteStartElement("CycleFinishingType")
        writer.WriteString(Nothing)
        writer.WriteEndElement()
        writer.WriteStartElement("PrepCycleAngle")
        writer.WriteString(0)
        writer.WriteEndElement()
        writer.WriteStartElement("CycleAngle")
        writer.WriteString(0)
        writer.WriteEndElement()
        writer.WriteStartElement("PrepAngul")
        writer.WriteString(0)
        writer.WriteEndElement()
        writer.WriteStartElement("Angul")
        writer.WriteString(0)
        writer.WriteEndElement()
        writer.WriteStartElement("PrepCycleCornersNb")
        writer.WriteString(4)
        writer.WriteEndElement()
        writer.WriteStartElement("CycleCornersNb")
        writer.WriteString(4)
        writer.WriteEndElement()
        writer.WriteStartElement("PrepCycleHelicStep")
        writer.WriteString(0)
        writer.WriteEndElement()
        writer.WriteStartElement("CycleHelicStep")
        writer.WriteString(0)
        writer.WriteEndElement()
        writer.WriteStartElement("TechnoName")
        writer.WriteString(Nothing)
        writer.WriteEndElement()


        writer.WriteStartElement("JobReportToolList")

        ' Number of entries, and so of points, in this name group. It sets the width of
        ' JobReportPointList and the number of ShapePoint elements.
        Dim tmplistcunter As Short = mytempList.Count


        ' Total electrode count of the group. It sets the width of JobReportToolList and the
        ' number of ShapeTool elements.
        Dim myMengeTools As Short = mytempList(0).getGesamtAnzahlElektroden()


        ' A single tool is listed as its number alone, and several tools as an inclusive range;
        ' e.g. start 4 with 3 tools gives 4-6.
        If myMengeTools = 1 Then

            writer.WriteString(mytempList(0).StartwertTools.ToString(nbfi))
        Else
            Dim mstring As String = mytempList(0).StartwertTools.ToString(nbfi) & "-" & ((mytempList(0).StartwertTools + myMengeTools) - 1).ToString(nbfi)
            writer.WriteString(mstring)

        End If
        writer.WriteEndElement()

        writer.WriteStartElement("JobReportPieceList")
        writer.WriteString(1)
        writer.WriteEndElement()

        writer.WriteStartElement("JobReportPointList")
        Dim myStartPoin As Short = mytempList(0).StartwertPoints

        ' Same pattern for points: start 3 with 2 entries gives 3-4.
        If tmplistcunter = 1 Then
            writer.WriteString(myStartPoin.ToString(nbfi))
        Else
            Dim mstring2 As String = (myStartPoin.ToString(nbfi) & "-" & ((myStartPoin + tmplistcunter) - 1).ToString(nbfi))
            writer.WriteString(mstring2)
        End If

        writer.WriteEndElement()



        ' MachiningPassNbr counts the enabled pass flags, from 0 to 4. The SettingTables below
        ' write one table per enabled flag, so both counts agree.
        Dim i As Integer = 0

        If mytempList(0).WorkTyp.IsSchruppEle = True Then
            i += 1
        End If
        If mytempList(0).WorkTyp.IsVorschlichtEle = True Then
            i += 1
        End If
        If mytempList(0).WorkTyp.IsSchlichtEle = True Then
            i += 1
        End If
        If mytempList(0).WorkTyp.IsPolishEle = True Then
            i += 1
        End If

        writer.WriteStartElement("MachiningPassNbr")


        writer.WriteString(i.ToString(nbfi))
        writer.WriteEndElement()
        writer.WriteStartElement("CalculatedArea")

        writer.WriteString(0)

        writer.WriteEndElement()
        writer.WriteStartElement("PrepInvPolarity")

        writer.WriteString(0)
        writer.WriteEndElement()
        writer.WriteStartElement("InvPolarity")

        writer.WriteString(0)
        writer.WriteEndElement()
        writer.WriteStartElement("PrepAdditionalRadius")

        writer.WriteString(Nothing)
        writer.WriteEndElement()
        writer.WriteStartElement("AdditionalRadius")
        writer.WriteString(Nothing)
        writer.WriteEndElement()
        writer.WriteStartElement("PrepTrajWithoutCAxis")

        writer.WriteString(0)
        writer.WriteEndElement()
        writer.WriteStartElement("TrajWithoutCAxis")

        writer.WriteString(0)
        writer.WriteEndElement()
        writer.WriteStartElement("PrepToolRadius")

        writer.WriteString(0)
        writer.WriteEndElement()
        writer.WriteStartElement("ToolRadius")

        writer.WriteString(0)
        writer.WriteEndElement()
        writer.WriteStartElement("TrajMode")
        writer.WriteString(Nothing)
        writer.WriteEndElement()
        writer.WriteStartElement("PrepTrajMode")
        writer.WriteString(Nothing)
        writer.WriteEndElement()
        writer.WriteStartElement("PrepContouringRemovalType")

        writer.WriteString(0)
        writer.WriteEndElement()
        writer.WriteStartElement("ContouringRemovalType")

        writer.WriteString(0)
        writer.WriteEndElement()
        writer.WriteStartElement("TruncateAngle")
        writer.WriteString(Nothing)
        writer.WriteEndElement()
        writer.WriteStartElement("PrepTruncateAngle")
        writer.WriteString(Nothing)
        writer.WriteEndElement()
        writer.WriteStartElement("MegaSizeOptimization")

        writer.WriteString(0)
        writer.WriteEndElement()
        writer.WriteStartElement("EDMGenerationUpToDate")

        writer.WriteString(0)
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

        writer.WriteString(0)
        writer.WriteEndElement()
        writer.WriteStartElement("DielectricType")

        writer.WriteString(0)
        writer.WriteEndElement()
        writer.WriteStartElement("AdjCycleHelicStep")

        writer.WriteString(0)
        writer.WriteEndElement()
        writer.WriteStartElement("NotEmergingHole")

        writer.WriteString(0)
        writer.WriteEndElement()
        writer.WriteStartElement("AmorcState")

        writer.WriteString(0)
        writer.WriteEndElement()
        writer.WriteStartElement("AmorcTime")

        writer.WriteString(0)
        writer.WriteEndElement()
        writer.WriteStartElement("MultiCyclesCavity")

        writer.WriteString(0)
        writer.WriteEndElement()
        writer.WriteStartElement("PrepDownTranslationType")
        writer.WriteString(Nothing)
        writer.WriteEndElement()
        writer.WriteStartElement("DownTranslationType")
        writer.WriteString(Nothing)
        writer.WriteEndElement()
        writer.WriteStartElement("PrepLateralShape")

        writer.WriteString(0)
        writer.WriteEndElement()
        writer.WriteStartElement("LateralShape")

        writer.WriteString(0)
        writer.WriteEndElement()
        writer.WriteStartElement("PrepLateralShapeHeight")
        writer.WriteString(Nothing)
        writer.WriteEndElement()
        writer.WriteStartElement("LateralShapeHeight")
        writer.WriteString(Nothing)
        writer.WriteEndElement()
        writer.WriteStartElement("Circumference")

        writer.WriteString(0)
        writer.WriteEndElement()
        writer.WriteStartElement("OptimizedSettingRadius")

        writer.WriteString(0)
        writer.WriteEndElement()
        writer.WriteStartElement("PrepMultiShape")

        writer.WriteString(0)
        writer.WriteEndElement()
        writer.WriteStartElement("MultiShape")

        writer.WriteString(0)
        writer.WriteEndElement()
        writer.WriteStartElement("PrepContourXStartPoint")

        writer.WriteString(0)
        writer.WriteEndElement()
        writer.WriteStartElement("ContourXStartPoint")

        writer.WriteString(0)
        writer.WriteEndElement()
        writer.WriteStartElement("PrepContourYStartPoint")

        writer.WriteString(0)
        writer.WriteEndElement()
        writer.WriteStartElement("ContourYStartPoint")

        writer.WriteString(0)
        writer.WriteEndElement()
        writer.WriteStartElement("PrepContourZStartPoint")

        writer.WriteString(0)
        writer.WriteEndElement()
        writer.WriteStartElement("ContourZStartPoint")

        writer.WriteString(0)
        writer.WriteEndElement()
        writer.WriteStartElement("PrepContourCStartPoint")

        writer.WriteString(0)
        writer.WriteEndElement()
        writer.WriteStartElement("ContourCStartPoint")

        writer.WriteString(0)
        writer.WriteEndElement()
        writer.WriteStartElement("PrepContourXStopPoint")

        writer.WriteString(0)
        writer.WriteEndElement()
        writer.WriteStartElement("ContourXStopPoint")

        writer.WriteString(0)
        writer.WriteEndElement()
        writer.WriteStartElement("PrepContourYStopPoint")

        writer.WriteString(0)
        writer.WriteEndElement()
        writer.WriteStartElement("ContourYStopPoint")

        writer.WriteString(0)
        writer.WriteEndElement()
        writer.WriteStartElement("PrepContourZStopPoint")

        writer.WriteString(0)
        writer.WriteEndElement()
        writer.WriteStartElement("ContourZStopPoint")

        writer.WriteString(0)
        writer.WriteEndElement()
        writer.WriteStartElement("PrepContourCStopPoint")

        writer.WriteString(0)
        writer.WriteEndElement()
        writer.WriteStartElement("ContourCStopPoint")

        writer.WriteString(0)
        writer.WriteEndElement()
        writer.WriteStartElement("PrepContourRightOrLeft")

        writer.WriteString(0)
        writer.WriteEndElement()
        writer.WriteStartElement("ContourRightOrLeft")

        writer.WriteString(0)
        writer.WriteEndElement()
        writer.WriteStartElement("PrepFlushingPressure")

        writer.WriteString(1)
        writer.WriteEndElement()
        writer.WriteStartElement("FlushingPressure")

        writer.WriteString(1)
        writer.WriteEndElement()
        writer.WriteStartElement("PrepHelicUndersizeAdjust")

        writer.WriteString(0)
        writer.WriteEndElement()
        writer.WriteStartElement("HelicUndersizeAdjust")

        writer.WriteString(0)
        writer.WriteEndElement()
        writer.WriteStartElement("PrepHelicThreadAngle")
        writer.WriteString(Nothing)
        writer.WriteEndElement()
        writer.WriteStartElement("HelicThreadAngle")
        writer.WriteString(Nothing)
        writer.WriteEndElement()
        writer.WriteStartElement("GeometryType")

        writer.WriteString(0)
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
        writer.WriteStartElement("PrepLEDCavityNb")
        writer.WriteString(Nothing)
        writer.WriteEndElement()
        writer.WriteStartElement("LEDCavityNb")
        writer.WriteString(Nothing)
        writer.WriteEndElement()
        writer.WriteStartElement("PrepCHSpeedPriority")

        writer.WriteString(2)
        writer.WriteEndElement()
        writer.WriteStartElement("CHSpeedPriority")

        writer.WriteString(2)
        writer.WriteEndElement()
        writer.WriteStartElement("PrepWearSpeedPriority")

        writer.WriteString(2)
        writer.WriteEndElement()
        writer.WriteStartElement("WearSpeedPriority")

        writer.WriteString(2)
        writer.WriteEndElement()
        writer.WriteStartElement("PulsBackWithoutVoltage")

        writer.WriteString(0)
        writer.WriteEndElement()
        writer.WriteStartElement("PrepWhiteLayerPriority")

        writer.WriteString(0)
        writer.WriteEndElement()
        writer.WriteStartElement("WhiteLayerPriority")

        writer.WriteString(0)
        writer.WriteEndElement()
        writer.WriteStartElement("CHText")
        writer.WriteString(Nothing)
        writer.WriteEndElement()
        writer.WriteStartElement("WearPartType")
        writer.WriteString(0)
        writer.WriteEndElement()
        writer.WriteStartElement("WearPartSetting")
        writer.WriteString(2)
        writer.WriteEndElement()
        ' Each of the five Prep pass slots gets the workpiece symbol and the electrode material,
        ' while the matching non-Prep slots stay empty.
        writer.WriteStartElement("PrepPartMatPass1")
        writer.WriteString(erzeugeMaterial(myWerkstueck(0).Material))
        writer.WriteEndElement()
        writer.WriteStartElement("PartMatPass1")
        writer.WriteString(Nothing)
        writer.WriteEndElement()
        writer.WriteStartElement("PrepToolMatPass1")
        writer.WriteString(mytempList(0).Material)
        writer.WriteEndElement()
        writer.WriteStartElement("ToolMatPass1")
        writer.WriteString(Nothing)
        writer.WriteEndElement()
        writer.WriteStartElement("PrepPartMatPass2")
        writer.WriteString(erzeugeMaterial(myWerkstueck(0).Material))
        writer.WriteEndElement()
        writer.WriteStartElement("PartMatPass2")
        writer.WriteString(Nothing)
        writer.WriteEndElement()
        writer.WriteStartElement("PrepToolMatPass2")
        writer.WriteString(mytempList(0).Material)
        writer.WriteEndElement()
        writer.WriteStartElement("ToolMatPass2")
        writer.WriteString(Nothing)
        writer.WriteEndElement()
        writer.WriteStartElement("PrepPartMatPass3")
        writer.WriteString(erzeugeMaterial(myWerkstueck(0).Material))
        writer.WriteEndElement()
        writer.WriteStartElement("PartMatPass3")
        writer.WriteString(Nothing)
        writer.WriteEndElement()
        writer.WriteStartElement("PrepToolMatPass3")
        writer.WriteString(mytempList(0).Material)
        writer.WriteEndElement()
        writer.WriteStartElement("ToolMatPass3")
        writer.WriteString(Nothing)
        writer.WriteEndElement()
        writer.WriteStartElement("PrepPartMatPass4")

        writer.WriteString(erzeugeMaterial(myWerkstueck(0).Material))

        writer.WriteEndElement()
        writer.WriteStartElement("PartMatPass4")
        writer.WriteString(Nothing)
        writer.WriteEndElement()
        writer.WriteStartElement("PrepToolMatPass4")

        writer.WriteString(mytempList(0).Material)

        writer.WriteEndElement()
        writer.WriteStartElement("ToolMatPass4")
        writer.WriteString(Nothing)
        writer.WriteEndElement()
        writer.WriteStartElement("PrepPartMatPass5")

        writer.WriteString(erzeugeMaterial(myWerkstueck(0).Material))

        writer.WriteEndElement()
        writer.WriteStartElement("PartMatPass5")
        writer.WriteString(Nothing)
        writer.WriteEndElement()
        writer.WriteStartElement("PrepToolMatPass5")

        writer.WriteString(mytempList(0).Material)

        writer.WriteEndElement()
        writer.WriteStartElement("ToolMatPass5")
        writer.WriteString(Nothing)
        writer.WriteEndElement()
        writer.WriteStartElement("PrepCHSpeedPriority1")

        writer.WriteString(2)
        writer.WriteEndElement()
        writer.WriteStartElement("CHSpeedPriority1")

        writer.WriteString(2)
        writer.WriteEndElement()
        writer.WriteStartElement("PrepLastSettingPriority1")

        writer.WriteString(2)
        writer.WriteEndElement()
        writer.WriteStartElement("LastSettingPriority1")

        writer.WriteString(2)
        writer.WriteEndElement()
        writer.WriteStartElement("PrepCHSpeedPriority2")

        writer.WriteString(2)
        writer.WriteEndElement()
        writer.WriteStartElement("CHSpeedPriority2")

        writer.WriteString(2)
        writer.WriteEndElement()
        writer.WriteStartElement("PrepLastSettingPriority2")

        writer.WriteString(2)
        writer.WriteEndElement()
        writer.WriteStartElement("LastSettingPriority2")

        writer.WriteString(2)
        writer.WriteEndElement()
        writer.WriteStartElement("PrepCHSpeedPriority3")

        writer.WriteString(2)
        writer.WriteEndElement()
        writer.WriteStartElement("CHSpeedPriority3")

        writer.WriteString(2)
        writer.WriteEndElement()
        writer.WriteStartElement("PrepLastSettingPriority3")

        writer.WriteString(2)
        writer.WriteEndElement()
        writer.WriteStartElement("LastSettingPriority3")

        writer.WriteString(2)
        writer.WriteEndElement()
        writer.WriteStartElement("PrepCHSpeedPriority4")

        writer.WriteString(2)
        writer.WriteEndElement()
        writer.WriteStartElement("CHSpeedPriority4")

        writer.WriteString(2)
        writer.WriteEndElement()
        writer.WriteStartElement("PrepLastSettingPriority4")

        writer.WriteString(2)
        writer.WriteEndElement()
        writer.WriteStartElement("LastSettingPriority4")

        writer.WriteString(2)
        writer.WriteEndElement()
        writer.WriteStartElement("PrepCHSpeedPriority5")

        writer.WriteString(2)
        writer.WriteEndElement()
        writer.WriteStartElement("CHSpeedPriority5")

        writer.WriteString(2)
        writer.WriteEndElement()
        writer.WriteStartElement("PrepLastSettingPriority5")

        writer.WriteString(2)
        writer.WriteEndElement()
        writer.WriteStartElement("LastSettingPriority5")

        writer.WriteString(2)
        writer.WriteEndElement()
        writer.WriteStartElement("LSB1")

        writer.WriteString(0)

        writer.WriteEndElement()
        writer.WriteStartElement("LSB2")

        writer.WriteString(0)

        writer.WriteEndElement()
        writer.WriteStartElement("LSB3")

        writer.WriteString(0)
        writer.WriteEndElement()
        writer.WriteStartElement("LSB4")

        writer.WriteString(0)
        writer.WriteEndElement()
        writer.WriteStartElement("LSB5")

        writer.WriteString(0)
        writer.WriteEndElement()
        writer.WriteStartElement("FSB1")
        writer.WriteString(0)
        writer.WriteEndElement()
        writer.WriteStartElement("FSB2")
        writer.WriteString(0)
        writer.WriteEndElement()
        writer.WriteStartElement("FSB3")
        writer.WriteString(0)
        writer.WriteEndElement()
        writer.WriteStartElement("FSB4")
        writer.WriteString(0)
        writer.WriteEndElement()
        writer.WriteStartElement("FSB5")
        writer.WriteString(0)
        writer.WriteEndElement()
        writer.WriteStartElement("PrepLimitStartPower")
        writer.WriteString(0)
        writer.WriteEndElement()
        writer.WriteStartElement("LimitStartPower")
        writer.WriteString(0)
        writer.WriteEndElement()
        writer.WriteStartElement("PrepLSB1")
        writer.WriteString(0)
        writer.WriteEndElement()
        writer.WriteStartElement("PrepLSB2")
        writer.WriteString(0)
        writer.WriteEndElement()
        writer.WriteStartElement("PrepLSB3")
        writer.WriteString(0)
        writer.WriteEndElement()
        writer.WriteStartElement("PrepLSB4")
        writer.WriteString(0)
        writer.WriteEndElement()
        writer.WriteStartElement("PrepLSB5")
        writer.WriteString(0)
        writer.WriteEndElement()
        writer.WriteStartElement("PrepFSB1")
        writer.WriteString(0)
        writer.WriteEndElement()
        writer.WriteStartElement("PrepFSB2")
        writer.WriteString(0)
        writer.WriteEndElement()
        writer.WriteStartElement("PrepFSB3")
        writer.WriteString(0)
        writer.WriteEndElement()
        writer.WriteStartElement("PrepFSB4")
        writer.WriteString(0)
        writer.WriteEndElement()
        writer.WriteStartElement("PrepFSB5")
        writer.WriteString(0)
        writer.WriteEndElement()
        writer.WriteStartElement("PrepAutoMachPass1")
        writer.WriteString(1)
        writer.WriteEndElement()
        writer.WriteStartElement("AutoMachPass1")
        writer.WriteString(1)
        writer.WriteEndElement()
        writer.WriteStartElement("PrepAutoMachPass2")
        writer.WriteString(1)
        writer.WriteEndElement()
        writer.WriteStartElement("AutoMachPass2")
        writer.WriteString(1)
        writer.WriteEndElement()
        writer.WriteStartElement("PrepAutoMachPass3")
        writer.WriteString(1)
        writer.WriteEndElement()
        writer.WriteStartElement("AutoMachPass3")
        writer.WriteString(1)
        writer.WriteEndElement()
        writer.WriteStartElement("PrepAutoMachPass4")
        writer.WriteString(1)
        writer.WriteEndElement()
        writer.WriteStartElement("AutoMachPass4")
        writer.WriteString(1)
        writer.WriteEndElement()
        writer.WriteStartElement("PrepAutoMachPass5")
        writer.WriteString(1)
        writer.WriteEndElement()
        writer.WriteStartElement("AutoMachPass5")
        writer.WriteString(1)
        writer.WriteEndElement()
        writer.WriteStartElement("MachPassFromTecformStep2")
        writer.WriteString(0)
        writer.WriteEndElement()
        writer.WriteStartElement("specificpassModified")
        writer.WriteString(0)
        writer.WriteEndElement()
        writer.WriteStartElement("TechnoNamePass1")
        writer.WriteString(Nothing)
        writer.WriteEndElement()
        writer.WriteStartElement("TechnoNamePass2")
        writer.WriteString(Nothing)
        writer.WriteEndElement()
        writer.WriteStartElement("TechnoNamePass3")
        writer.WriteString(Nothing)
        writer.WriteEndElement()
        writer.WriteStartElement("TechnoNamePass4")
        writer.WriteString(Nothing)
        writer.WriteEndElement()
        writer.WriteStartElement("TechnoNamePass5")
        writer.WriteString(Nothing)
        writer.WriteEndElement()
        writer.WriteStartElement("ShapePieces")
        writer.WriteStartElement("ShapePiece")
        ' Every shape refers to piece 1, the only piece written.
        writer.WriteAttributeString("PN", 1)
        writer.WriteStartElement("CreationDate")
        writer.WriteString(myEnvrionment.Datum)
        writer.WriteEndElement()
        writer.WriteStartElement("ModificationDate")
        writer.WriteString(myEnvrionment.Datum)
        writer.WriteEndElement()
        writer.WriteEndElement()
        writer.WriteEndElement() 'ShapePieces

        writer.WriteStartElement("ShapePoints")

        ' Point numbers run from StartwertPoints to StartwertPoints + count - 1, matching
        ' JobReportPointList.
        For i2 As Short = 0 To (mytempList.Count - 1)
            definiereshapepoint(writer, mytempList(0).StartwertPoints + i2)
        Next

        writer.WriteEndElement()
        writer.WriteStartElement("ShapeTools")

        ' Tool numbers run from StartwertTools to StartwertTools + myMengeTools - 1, matching
        ' JobReportToolList. With no electrodes the loop writes nothing.
        For i2 As Short = 1 To (myMengeTools)
            definiereshapetool(writer, mytempList(0).StartwertTools + i2 - 1)
        Next

        writer.WriteEndElement()


        Dim x As XElement

        ' Template for one setting table, with fixed defaults and fixed timestamps. For each pass
        ' only PrepUnderSize, the FT attribute, PrepISOGAPStrategy and PrepISOGAPStep change.
        x = New XElement("SettingTable")
        x.Add(New XElement("CreationDate", "2013/04/18 17:44:59"))
        x.Add(New XElement("ModificationDate", "2013/04/18 21:29:52"))
        x.Add(New XElement("CodeS", "0"))
        x.Add(New XElement("PrepUnderSize", "0"))
        x.Add(New XElement("UnderSize", "0"))
        x.Add(New XElement("HCorrection"))
        x.Add(New XElement("WCorrection"))
        x.Add(New XElement("EStart", "0"))
        x.Add(New XElement("EEnd", "0"))
        x.Add(New XElement("PrepToolLength", "0"))
        x.Add(New XElement("ToolLength", "0"))
        x.Add(New XElement("ISOGAPStrategy", "3"))
        x.Add(New XElement("PrepISOGAPStrategy", "3"))
        x.Add(New XElement("ISOGAPStep", "3"))
        x.Add(New XElement("PrepISOGAPStep", "3"))
        x.Add(New XElement("ISOGAPPendul"))
        x.Add(New XElement("PrepISOGAPPendul"))
        x.Add(New XElement("WearPartType", "0"))
        x.Add(New XElement("WearPartSetting", "2"))

        ' xpp refers to the same XElement as x and is not a copy. Each pass edits the element and
        ' serializes it at once, so the output keeps each pass's values even though the next pass
        ' overwrites them in memory.
        Dim xpp As XElement = x


        writer.WriteStartElement("SettingTables")
        ' FT and the Prep ISOGAP values follow the position among the enabled passes, not the pass
        ' type. With roughing and finishing enabled, roughing gets FT 1 with PrepISOGAPStrategy
        ' and PrepISOGAPStep 4, and finishing gets FT 2 with 5, each with its own PrepUnderSize.
        Dim i3 As Integer = 1

        If mytempList(0).WorkTyp.IsSchruppEle = True Then

            ' Only PrepUnderSize changes; the UnderSize child keeps its template value of 0.
            wertPrepUnderSizeInXelmentÄndern("PrepUnderSize", xpp, mytempList(0).Untermass.schruppen.ToString(nbfi))
            attributÄndernInXelement(i3, xpp, mytempList(0))
            wertPrepISOGAPStrategyInXelmentÄndern(i3, "PrepISOGAPStrategy", xpp, mytempList(0))
            wertPrepISOGAPStrategyInXelmentÄndern(i3, "PrepISOGAPStep", xpp, mytempList(0))

            xpp.WriteTo(writer)

            i3 = i3 + 1

        End If
        ' Pre-finishing is checked before finishing, the same order that createAgieXMLJTool uses
        ' for the tools of a name.
        If mytempList(0).WorkTyp.IsVorschlichtEle = True Then

            wertPrepUnderSizeInXelmentÄndern("PrepUnderSize", xpp, mytempList(0).Untermass.vorschlichten.ToString(nbfi))
            attributÄndernInXelement(i3, xpp, mytempList(0))
            wertPrepISOGAPStrategyInXelmentÄndern(i3, "PrepISOGAPStrategy", xpp, mytempList(0))
            wertPrepISOGAPStrategyInXelmentÄndern(i3, "PrepISOGAPStep", xpp, mytempList(0))
            xpp.WriteTo(writer)
            i3 = i3 + 1

        End If
        If mytempList(0).WorkTyp.IsSchlichtEle = True Then
            wertPrepUnderSizeInXelmentÄndern("PrepUnderSize", xpp, mytempList(0).Untermass.schlichten.ToString(nbfi))
            attributÄndernInXelement(i3, xpp, mytempList(0))
            wertPrepISOGAPStrategyInXelmentÄndern(i3, "PrepISOGAPStrategy", xpp, mytempList(0))
            wertPrepISOGAPStrategyInXelmentÄndern(i3, "PrepISOGAPStep", xpp, mytempList(0))
            xpp.WriteTo(writer)
            i3 = i3 + 1
        End If


        If mytempList(0).WorkTyp.IsPolishEle = True Then
            wertPrepUnderSizeInXelmentÄndern("PrepUnderSize", xpp, mytempList(0).Untermass.polish.ToString(nbfi))
            attributÄndernInXelement(i3, xpp, mytempList(0))
            wertPrepISOGAPStrategyInXelmentÄndern(i3, "PrepISOGAPStrategy", xpp, mytempList(0))
            wertPrepISOGAPStrategyInXelmentÄndern(i3, "PrepISOGAPStep", xpp, mytempList(0))
            xpp.WriteTo(writer)
            i3 = i3 + 1
        End If

        writer.WriteEndElement() '/Settingtables

        Dim setFuturalist As XElement

        ' Fixed block written once per shape, independent of the input.
        setFuturalist = New XElement("FuturaSettings")
        setFuturalist.Add(New XElement("FuturaMemo", "EC"))
        setFuturalist.Add(New XElement("CreationDate", "2013/04/18 17:44:59"))
        setFuturalist.Add(New XElement("ModificationDate", "2013/04/18 17:44:59"))
        setFuturalist.Add(New XElement("FuturaMemoRef", "AF"))
        setFuturalist.WriteTo(writer)

        writer.WriteEndElement() '/Shape
    End Sub
    ''' <summary>
    ''' Writes one ShapeTool reference, with tool number pid as the TN attribute plus the two dates,
    ''' and then advances zaehlerfuerShapstool.
    ''' </summary>
    Private Sub definiereshapetool(writer As XmlWriter, pid As Integer)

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
    ''' Writes a point reference the same way definiereshapetool writes a tool reference, with
    ''' number pid in the PN attribute, and advances zaehlerfuerShapspoint.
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
    ''' Builds a Related_Files block holding one file entry named O0001.iso with four numbered
    ''' lines: the first has the text O0001 (TEST), the last has M30 and the middle two are empty.
    ''' It is written under the still-open Job element, and its content never varies.
    ''' </summary>
    Private Sub definiereAgieXMLRelated(ByVal writer As XmlTextWriter)
        'definiere related contents

        '            <Machining_Reports>

        '          </Machining_Reports>
        '  <Related_Files>

        '            <Related_File Name="O0001.iso">

        '            <Line N="1">O0001 (TEST)</Line>
        '         <Line N="2"></Line>
        '        <Line N="3"></Line>
        '       <Line N="4">M30</Line>
        '      </Related_File>
        '     </Related_Files>


        Dim related_File As New XElement("Related_Files")

        ' Each Line carries its number in attribute N, and lines without added text are written as
        ' empty elements.
        Dim related_noprog As New XElement("Related_File")
        related_noprog.Add(New XAttribute("Name", "O0001.iso"))
        Dim line1 As New XElement("Line")
        line1.Add(New XAttribute("N", "1"))
        line1.Add("O0001 (TEST)")
        related_noprog.Add(line1)
        Dim line2 As New XElement("Line")
        line2.Add(New XAttribute("N", "2"))
        related_noprog.Add(line2)
        Dim line3 As New XElement("Line")
        line3.Add(New XAttribute("N", "3"))
        related_noprog.Add(line3)
        Dim line4 As New XElement("Line")
        line4.Add(New XAttribute("N", "4"))
        line4.Add("M30")
        related_noprog.Add(line4)
        related_File.Add(related_noprog)


        ' XElement.WriteTo serializes the whole tree through the same writer, so it appears at the
        ' writer's current position inside Job.
        related_File.WriteTo(writer)


    End Sub

    ''' <summary>
    ''' Writes an empty Machining_Reports element as the last child of Job.
    ''' </summary>
    Private Sub definiereAgieXMLMachining(ByVal writer As XmlTextWriter)

        Dim related_File As New XElement("Machining_Reports")
        related_File.WriteTo(writer)

    End Sub

    ''' <summary>
    ''' Writes one Step element that links a tool, point, piece and shape by number. It has a fixed
    ''' PieceMagPos of 0, an empty IsoStep and Filter 1.
    ''' </summary>
    Private Sub definiereAgieXMLStep(pid As Integer, shapeID As Integer, pieceID As Integer, pointID As Integer, toolID As Integer, writer As XmlWriter)
        writer.WriteStartElement("Step")

        ' The Integer arguments are converted to strings for the attributes.
        writer.WriteAttributeString("N", pid)
        writer.WriteAttributeString("Num_Tool", toolID)
        writer.WriteAttributeString("Num_Point", pointID)
        writer.WriteAttributeString("Num_Piece", pieceID)
        writer.WriteAttributeString("Num_Shape", shapeID)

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
    ''' Writes a Point for each entry with at least one electrode in any of the four pass counts,
    ''' numbering them from zaehlerfuerPoints in list order. An entry whose counts are all zero gets
    ''' neither a point nor a number, so every later N shifts down by one.
    ''' </summary>
    Private Sub createAgieXMLJPoint(elektrodenListe As List(Of VisiXML.ElektrodenDaten), ByRef writer As Xml.XmlWriter)

        Dim i As Integer = 0

        Do While i <= (elektrodenListe.Count - 1)
            If elektrodenListe(i).WorkTyp.AnzahlschlichtElektroden > 0 Or elektrodenListe(i).WorkTyp.AnzahlvorschlichtElektroden > 0 Or elektrodenListe(i).WorkTyp.AnzahlschruppElektroden > 0 Or elektrodenListe(i).WorkTyp.AnzahlPolishElektroden > 0 Then

                definiereAgieXMLPoints(zaehlerfuerPoints, elektrodenListe(i), writer)
                zaehlerfuerPoints += 1
            End If
            i += 1
        Loop

    End Sub
    ''' <summary>
    ''' Writes the tools for each item of checktoolliste.myUniqueList: one Tool per electrode of
    ''' each pass, numbered consecutively by zaehlerfuerEleMenge. Within an item the order is
    ''' roughing (type 1), pre-finishing (type 3), finishing (type 2), polish (type 4). Example: A
    ''' with 1 roughing and 2 finishing electrodes gets tools 1 to 3, and B then starts at 4.
    ''' createAgieXMLJShapes expects the same ranges, which holds when getGesamtAnzahlElektroden
    ''' equals the sum of the four counts.
    ''' </summary>
    Private Sub createAgieXMLJTool(elektrodenListe As List(Of VisiXML.ElektrodenDaten), ByRef writer As Xml.XmlWriter)

        Dim checktoolliste As New NamePrüfer()
        For i As Integer = 0 To (elektrodenListe.Count - 1)
            checktoolliste.Add(elektrodenListe(i))
        Next

        For Each item As VisiXML.ElektrodenDaten In checktoolliste.myUniqueList
            For i As Integer = 1 To item.WorkTyp.AnzahlschruppElektroden
                definiereAgieXMLTools(zaehlerfuerEleMenge, item, writer, 1)
                zaehlerfuerEleMenge = zaehlerfuerEleMenge + 1
            Next
            For i As Integer = 1 To item.WorkTyp.AnzahlvorschlichtElektroden
                definiereAgieXMLTools(zaehlerfuerEleMenge, item, writer, 3)
                zaehlerfuerEleMenge = zaehlerfuerEleMenge + 1
            Next

            For i As Integer = 1 To item.WorkTyp.AnzahlschlichtElektroden
                definiereAgieXMLTools(zaehlerfuerEleMenge, item, writer, 2)
                zaehlerfuerEleMenge = zaehlerfuerEleMenge + 1
            Next
            For i As Integer = 1 To item.WorkTyp.AnzahlPolishElektroden
                definiereAgieXMLTools(zaehlerfuerEleMenge, item, writer, 4)
                zaehlerfuerEleMenge = zaehlerfuerEleMenge + 1
            Next

        Next


    End Sub

    ''' <summary>
    ''' In the first loop, each item of myUniqueList receives in turn the next shape number, a first
    ''' point number and a first tool number. The point number advances by the number of entries
    ''' with that name and the tool number by getGesamtAnzahlElektroden. Example with entries A, A,
    ''' B where A has 3 electrodes: A gets point 1, tool 1, shape 1, and B gets point 3, tool 4,
    ''' shape 2. The second loop writes one Shape per item from all entries of that name.
    ''' </summary>
    Private Sub createAgieXMLJShapes(elektrodenListe As List(Of VisiXML.ElektrodenDaten), ByRef writer As Xml.XmlWriter, myWerkstueck As List(Of VisiXML.Werkstueck))

        Dim checkshapeliste As New NamePrüfer()
        For i As Integer = 0 To (elektrodenListe.Count - 1)
            checkshapeliste.Add(elektrodenListe(i))
        Next


        ' These are Short counters, so more than 32767 points or tools raises an overflow
        ' exception.
        Dim pointStartValue As Short = 1
        Dim toolStarValue As Short = 1
        Dim ShapValue As Short = 1

        'startwerte fuer points, tools und shape je eindeutiger elektrode
        For Each itemli As VisiXML.ElektrodenDaten In checkshapeliste.myUniqueList

            itemli.StartwertPoints = pointStartValue

            ' Adds the number of entries with this name, e.g. 2 for A in A, A, B.
            pointStartValue += zaehleAnzahl(elektrodenListe, itemli)

            itemli.StartwertTools = toolStarValue

            toolStarValue += itemli.getGesamtAnzahlElektroden()

            itemli.ShapeNummer = ShapValue

            ShapValue += 1

            'mit startnummer auch ele tabelle update
            For i2 As Integer = 0 To (elektrodenListe.Count - 1)

                If elektrodenListe(i2).Name = itemli.Name Then
                    ' Every entry of this name in the sorted copy is overwritten by itemli as a
                    ' whole, not just its start values. This is what puts the start values into
                    ' the entries collected for the shapes below.
                    elektrodenListe(i2) = itemli
                End If
            Next
        Next


        ' Shape numbers restart at 1 here and advance in the same order as ShapeNummer above, so
        ' the N of each Shape equals the ShapeNummer stored in its entries.
        zaehlerfuerShaps = 1

        For Each item2 As VisiXML.ElektrodenDaten In checkshapeliste.myUniqueList
            ' templist collects every entry of this name, each already overwritten with the start
            ' values. definiereAgieXMLShape2 reads the values from its first element and the size
            ' from its count.
            Dim templist As New List(Of VisiXML.ElektrodenDaten)
            For i As Integer = 0 To (elektrodenListe.Count - 1)

                If elektrodenListe(i).Name = item2.Name Then
                    templist.Add(elektrodenListe(i))
                End If
            Next
            definiereAgieXMLShape2(zaehlerfuerShaps, writer, templist, myWerkstueck)
            zaehlerfuerShaps = zaehlerfuerShaps + 1
        Next

    End Sub
    ''' <summary>
    ''' Builds one step for each electrode of every entry and writes the steps sorted by tool
    ''' number, renumbered from 1. It reads StartwertTools and ShapeNummer, so its numbers only make
    ''' sense after createAgieXMLJShapes has stored them. PointNummer is the entry's list position
    ''' plus 1, not the counter used for the Point elements.
    ''' </summary>
    Private Sub createAgieXMLJStep(elektrodenListe As List(Of VisiXML.ElektrodenDaten), ByRef writer As Xml.XmlWriter)
        'fügedie shape aufdie ele menge hinzu
        Dim agieStepInfoListe As New List(Of AgieStepInformation)

        Dim stepWert As Short = 1
        For i As Integer = 0 To (elektrodenListe.Count - 1)
            Dim eleItem2 As VisiXML.ElektrodenDaten = elektrodenListe(i)

            ' For an entry whose first tool is 1 with 2 electrodes this yields tools 1 and 2, both
            ' pointing at this entry's point.
            For i2 As Short = 1 To eleItem2.getGesamtAnzahlElektroden()

                Dim agiestep As New AgieStepInformation()
                agiestep.StepNummer = stepWert
                stepWert += 1
                agiestep.PointNummer = i + 1
                agiestep.ToolNummer = eleItem2.StartwertTools + i2 - 1
                agiestep.PieceNummer = 1
                agiestep.ShapeNummer = eleItem2.ShapeNummer

                agieStepInfoListe.Add(agiestep)
            Next
        Next

        ' Order By is stable, so steps that share a tool keep their list order. Two A entries with
        ' tools 1 and 2 give the tool-point pairs 1-1, 1-2, 2-1, 2-2, written as steps 1 to 4.
        Dim myOrderedList = (From e1 In agieStepInfoListe Select e1 Order By e1.ToolNummer)

        stepWert = 1
        For Each item As AgieStepInformation In myOrderedList

            definiereAgieXMLStep(stepWert, item.ShapeNummer, item.PieceNummer, item.PointNummer, item.ToolNummer, writer)
            stepWert += 1

        Next


    End Sub
    ''' <summary>
    ''' Counts the entries whose Name equals item's Name using the = operator; an empty list gives
    ''' 0. The function declares no return type, so the Short comes back as Object and is converted
    ''' again where it is added.
    ''' </summary>
    Private Function zaehleAnzahl(elektrodenListe As List(Of VisiXML.ElektrodenDaten), item As VisiXML.ElektrodenDaten)
        Dim mystartP As Short = 0

        For i2 As Integer = 0 To (elektrodenListe.Count - 1)
            If elektrodenListe(i2).Name = item.Name Then
                mystartP += 1
            End If
        Next

        Return mystartP

    End Function
    ''' <summary>
    ''' Sets every descendant element named neueValue, here PrepUnderSize, to the given text.
    ''' Descendants excludes the table element itself, and a name that is not present changes
    ''' nothing.
    ''' </summary>
    Private Sub wertPrepUnderSizeInXelmentÄndern(neueValue As String, Settingtable As XElement, elektrodenDatenuntermass As String)

        For Each element3 As XElement In Settingtable.Descendants(neueValue)
            element3.SetValue(elektrodenDatenuntermass)
        Next

    End Sub

    ''' <summary>
    ''' Sets the FT attribute on the table element itself, adding it on first use and replacing it
    ''' afterwards. The caller's Integer position is narrowed to Short on the call.
    ''' </summary>
    Private Sub attributÄndernInXelement(ByVal i As Short, Settingtable As XElement, elektrodenDaten As VisiXML.ElektrodenDaten)

        Settingtable.SetAttributeValue("FT", i)

    End Sub
    ''' <summary>
    ''' Writes 3 + neuWert into every descendant named neueValue, so pass position 1 gives 4 and
    ''' position 4 gives 7.
    ''' </summary>
    Private Sub wertPrepISOGAPStrategyInXelmentÄndern(neuWert As Integer, neueValue As String, Settingtable As XElement, elektrodenDaten As VisiXML.ElektrodenDaten)

        For Each element3 As XElement In Settingtable.Descendants(neueValue)
            element3.SetValue(3 + neuWert)
        Next

    End Sub
End Class
