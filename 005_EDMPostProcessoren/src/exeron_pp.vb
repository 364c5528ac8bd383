' Turns a list of electrode records and one workpiece into a Windows-1252 XML file of
' WorkstepSpark rows under a DataSetWSP root, one row for each repetition of each stage of each
' electrode. exportierePP copies the electrodes into the shared list myListElektrodenAuswahl and
' walks them in input order, keeping running counters for ID, Reihenfolge, Arbeitsfolge and the
' position within a run of equal names. For every repetition of the schrupp, vorschlicht, schlicht
' and polish stages it calls exeronXML. exeronXML builds a fresh template row and hands it to
' aendereValueInXelement, which overwrites fields from the electrode, the workpiece and
' globalConfigExeron, using the lookup helpers for cycle IDs, material indexes, material names and
' name counts. The config must be read and myListElektrodenAuswahl filled before the first row is
' built, because the helpers read both. GetString is a separate text-based builder driven by
' ElectrodesCount and its own arguments.
Imports EDM_Datenmodell
Imports EDM_Datenmodell.VisiXML
Imports EDM_Datenmodell.Functions
Imports edmLink_Configuration

''' <summary>
''' Implements EDM_PP through exportierePP. The instance holds the electrode list and the number
''' format that the private helpers share, and each call to exportierePP replaces
''' myListElektrodenAuswahl, which zähleElektoden reads later.
''' </summary>
Public Class exeron_pp
    Implements EDM_PP

    ''' <summary>
    ''' Filled by exportierePP with every input electrode in input order. zähleElektoden counts
    ''' names across this whole list, so the list must be complete before the first row is built.
    ''' </summary>
    Public myListElektrodenAuswahl As List(Of VisiXML.ElektrodenDaten)
    ''' <summary>
    ''' Passed to the ToString and number format calls. A newly constructed NumberFormatInfo holds
    ''' culture-invariant settings, so decimals come out with a dot whatever the machine culture:
    ''' 12.5 formatted with "###0.0000" gives "12.5000".
    ''' </summary>
    Private nbfi As New System.Globalization.NumberFormatInfo
    ''' <summary>
    ''' Untyped loop bound for GetString, which emits this many WorkstepSpark blocks that differ
    ''' only in their ID.
    ''' </summary>
    Public ElectrodesCount

    ''' <summary>
    ''' Runs once per instance, so nbfi is set up before exportierePP or GetString format any
    ''' number.
    ''' </summary>
    Sub New()
        ' ''zuweisen des neuen Dezimaltrennzeichens
        ' ''CurrencyDecimalSeparator hat dasselbe Verhalten wie DecimalSeparator. 
        ' ''Der Wert von DecimalSeparator wird als Dezimaltrennzeichen verwendet.
        nbfi.CurrencyDecimalSeparator = "."
    End Sub

    'Verfahren zum Erstellen der PP-Datei
    Public Function exportierePP(ByVal elektrodenListe As List(Of VisiXML.ElektrodenDaten), ByVal myWerkstueckNeutralListe As List(Of VisiXML.Werkstueck), ByVal filename As String) As List(Of System.IO.FileInfo) Implements EDM_PP.exportierePP
        'Funktionsvariablen definieren
        myListElektrodenAuswahl = New List(Of VisiXML.ElektrodenDaten)
        'Config-Daten einlesen
        edmLink_Configuration.ConfigReaderWirterEdmLink.readConfig(GetType(edmLink_Configuration.globalConfigExeron))
        ' Collects the finished WorkstepSpark elements in build order. They are attached to the
        ' root only after every electrode has been processed.
        Dim myWorksparkNodelist As New List(Of System.Xml.Linq.XElement)
        ' Stays empty when no filename is given, so callers get an empty list rather than Nothing.
        Dim ausgabelist = New List(Of System.IO.FileInfo)

        ' In VB a String compared with Nothing is also equal when it is empty, so both a missing
        ' and an empty filename skip the export and return the empty list.
        If Not filename = Nothing Then
            ' AusgabeDatei must be set here, before any row is built, because
            ' aendereValueInXelement starts the UID, the names and the workpiece names with it.
            ' For example, out\Job7.xml gives Job7.
            myEnvrionment.AusgabeOrdner = filename
            myEnvrionment.AusgabeDatei = System.IO.Path.GetFileNameWithoutExtension(filename)
            'Kopfdaten Schreiben
            Dim settIn As New System.Xml.XmlWriterSettings
            ' Code page 1252 is a single-byte Windows encoding, so characters such as ä or ß each
            ' take one byte in the file.
            settIn.Encoding = System.Text.Encoding.GetEncoding(1252)
            ' Each template row declares the same default namespace as the root. OmitDuplicates
            ' lets the writer drop those repeated xmlns declarations on the children.
            settIn.NamespaceHandling = Xml.NamespaceHandling.OmitDuplicates
            settIn.OmitXmlDeclaration = False
            ' The Using block disposes the writer even when building a row throws, for example on
            ' a failed Single.Parse. The file created here then stays on disk without the rows.
            Using writer As System.Xml.XmlWriter = System.Xml.XmlWriter.Create(filename, settIn)
            ' XmlWriter writes a processing instruction named xml as the XML declaration. It has
            ' to come first, before the root element, and its text is taken exactly as given here.
            writer.WriteProcessingInstruction("xml", "version='1.0' standalone='yes'")      'schreibt <xml version="1.0" standalone="yes"?>                                    
            ' All rows are added under this root later. Its namespace must match the template and
            ' the XName.Get lookups, or those lookups in aendereValueInXelement would find no
            ' elements.
            Dim myRootKnoten As Xml.Linq.XElement = <DataSetWSP xmlns="http://www.tempuri.org/DataSetWSP.xsd"></DataSetWSP>
            'Positionen müssen fortlaufend nummeriert sein
            'Wenn mehrere Elektroden mit gleichem Namen, aber unterschiedlicher Bearbeitung auftreten (Konus/Zylinder)
            'müssen diese auch fortlaufend in den Namen nummeriert sein.
            'Elektroden welche mehrmals vorkommen, bekommen die selbe Nummer
            'Jedes Element muss eine eigene Elektroden Nummer bekommen
            'Im Infile sind alle Elektroden fortlaufend aufgelistet
            'Jedoch in den Teilelementen sind alle doppelten nicht aufgeführt
            'Verfahrensweise nun, alle Elektroden in eigene Variable schreiben
            'dabei doppelte unter einer nummer ordnen
            'Element als Settings mitgeben

            'Gemeinsame Settings für alle Elemente schreiben (unabhängig neuen Namens)
            'Schleife, welche für jede Elektrode die Daten indiziert und ablegt
            'WorkstepSpark_ID = sich für jede ele um eins erhöhend
            'WorkstepSpark_Arbeitsfolge wie oben, aber nur hochzählen, wenn namen geändert
            'Name dement = WorkstepSpark_ID + Arbeitsfolge mit Namen davor in der Config eingetragen

            'Item erstellen mit Settings -> Daten einsetzen

            'Schreibweise:
            'Reihenfolge: Arbeitsifolge ID Name
            'UID eindeutige ID = NAME davor Config + immer neu
            'SPULPLINDEX = Physikalischer Platz des Spindelgeräts, in ID der Externbox R3-R5 (1-7) (stimmen R3-R5 mit den ZP überein)

            For index1 = 0 To elektrodenListe.Count - 1
                ' Copies the input in order into the shared list that zähleElektoden counts
                ' against.
                Dim myElektrodeneinzel As VisiXML.ElektrodenDaten = elektrodenListe(index1)
                myListElektrodenAuswahl.Add(myElektrodeneinzel)
            Next
            ' index becomes WorkstepSpark_ID. It starts at 1 and rises by one for every emitted
            ' row, across all electrodes and stages.
            Dim index As Integer = 1
            ' workstepSparkArbeitsfolge groups rows by electrode name. It starts at 1 and rises
            ' only when an electrode's name differs from the previous electrode's name.
            Dim workstepSparkArbeitsfolge As Integer = 1
            ' WorkstepSpark_Reihenfolge counts every emitted row from 0, so it always equals index
            ' minus 1.
            Dim WorkstepSpark_Reihenfolge As Integer = 0
            ' posBeiNamen is the 1-based position of the current electrode within a run of
            ' consecutive electrodes with the same name. It feeds the POS suffix of the UID.
            Dim posBeiNamen As Integer = 0
            ' Stage code passed down: 3 for schrupp, 2 for vorschlicht, 1 for schlicht and 4 for
            ' polish. aendereValueInXelement chooses the name suffix, the undersize and the
            ' roughness by this code.
            Dim schruppschlicht As Integer = 0
            ' Counts repetitions within one stage from 0 and is reset after each stage. It is
            ' passed as PhysEl_PHYSICALINDEX, so it always equals index_16x.
            Dim anzahl_Einer As Integer = 0
            ' The list needs at least one electrode, because element 0 is read here. Starting with
            ' the first electrode makes the first name comparison equal, so Arbeitsfolge stays 1
            ' and posBeiNamen becomes 1.
            Dim elektrodeEinzel As VisiXML.ElektrodenDaten = myListElektrodenAuswahl(0)
            ' Counts the stages already emitted for the current electrode and is passed as
            ' LogEl_ElectrodeType. It is 0 for the electrode's first present stage and 1 for the
            ' next, and it is reset after each electrode.
            Dim psumAllerelektroden = 0
            ' Stages are emitted per electrode in the fixed order schrupp, vorschlicht, schlicht,
            ' polish, and a stage with count 0 emits nothing. For example, 2 schrupp and 1
            ' schlicht give the rows (ID 1, Reihenfolge 0, menge 0, type 0, stage 3), (ID 2,
            ' Reihenfolge 1, menge 1, type 0, stage 3) and (ID 3, Reihenfolge 2, menge 0, type 1,
            ' stage 1).
            For Each myElektrode As VisiXML.ElektrodenDaten In myListElektrodenAuswahl
                ' Only the immediately previous electrode is compared. Names A, A, B, A therefore
                ' give Arbeitsfolge 1, 1, 2, 3 and posBeiNamen 1, 2, 1, 1.
                If elektrodeEinzel.Name <> myElektrode.Name Then
                    workstepSparkArbeitsfolge = workstepSparkArbeitsfolge + 1
                    posBeiNamen = 1
                Else
                    posBeiNamen = posBeiNamen + 1
                End If
                'Für Schruppen noch diverse Prüfungen
                If myElektrode.WorkTyp.AnzahlschruppElektroden > 0 Then
                    'Prüfen bis zu welche Bearbeitung gemacht wird, dann Qualität bestimmen
                    schruppschlicht = 3
                    For index_16x = 0 To myElektrode.WorkTyp.AnzahlschruppElektroden - 1
                        ' Arguments map by position: index to ID, index_16x to menge, anzahl_Einer
                        ' to PhysEl_PHYSICALINDEX and psumAllerelektroden to LogEl_ElectrodeType.
                        ' Only the first workpiece is used, so myWerkstueckNeutralListe must hold
                        ' at least one entry.
                        exeronXML(myWorksparkNodelist, index, workstepSparkArbeitsfolge, WorkstepSpark_Reihenfolge, posBeiNamen, index_16x, anzahl_Einer, psumAllerelektroden, myElektrode, myWerkstueckNeutralListe(0), writer, schruppschlicht)
                        ' ID and Reihenfolge advance together once per row, which keeps them one
                        ' apart.
                        index = index + 1
                        WorkstepSpark_Reihenfolge = WorkstepSpark_Reihenfolge + 1
                        anzahl_Einer = anzahl_Einer + 1
                    Next
                    ' Resetting here makes the next stage's physical index start again at 0.
                    anzahl_Einer = 0
                    ' Advances only when this stage emitted rows, so the next present stage of the
                    ' same electrode gets the next type number.
                    psumAllerelektroden = psumAllerelektroden + 1
                End If

                ' Same pattern with stage code 2 and the vorschlicht count. It runs after the
                ' schrupp rows, so its rows follow them in ID order.
                If myElektrode.WorkTyp.AnzahlvorschlichtElektroden > 0 Then
                    'Prüfen bis zu welche Bearbeitung gemacht wird, dann Qualität bestimmen
                    schruppschlicht = 2
                    For index_16x = 0 To myElektrode.WorkTyp.AnzahlvorschlichtElektroden - 1
                        exeronXML(myWorksparkNodelist, index, workstepSparkArbeitsfolge, WorkstepSpark_Reihenfolge, posBeiNamen, index_16x, anzahl_Einer, psumAllerelektroden, myElektrode, myWerkstueckNeutralListe(0), writer, schruppschlicht)
                        index = index + 1
                        WorkstepSpark_Reihenfolge = WorkstepSpark_Reihenfolge + 1
                        anzahl_Einer = anzahl_Einer + 1
                    Next
                    anzahl_Einer = 0
                    psumAllerelektroden = psumAllerelektroden + 1
                End If

                ' Same pattern with stage code 1 and the schlicht count.
                If myElektrode.WorkTyp.AnzahlschlichtElektroden > 0 Then
                    'Prüfen bis zu welche Bearbeitung gemacht wird, dann Qualität bestimmen
                    schruppschlicht = 1
                    For index_16x = 0 To myElektrode.WorkTyp.AnzahlschlichtElektroden - 1
                        exeronXML(myWorksparkNodelist, index, workstepSparkArbeitsfolge, WorkstepSpark_Reihenfolge, posBeiNamen, index_16x, anzahl_Einer, psumAllerelektroden, myElektrode, myWerkstueckNeutralListe(0), writer, schruppschlicht)
                        index = index + 1
                        WorkstepSpark_Reihenfolge = WorkstepSpark_Reihenfolge + 1
                        anzahl_Einer = anzahl_Einer + 1
                    Next
                    anzahl_Einer = 0
                    psumAllerelektroden = psumAllerelektroden + 1
                End If

                ' Same pattern with stage code 4 and the polish count, which is the last stage for
                ' each electrode.
                If myElektrode.WorkTyp.AnzahlPolishElektroden > 0 Then
                    'Prüfen bis zu welche Bearbeitung gemacht wird, dann Qualität bestimmen
                    schruppschlicht = 4
                    For index_16x = 0 To myElektrode.WorkTyp.AnzahlPolishElektroden - 1
                        exeronXML(myWorksparkNodelist, index, workstepSparkArbeitsfolge, WorkstepSpark_Reihenfolge, posBeiNamen, index_16x, anzahl_Einer, psumAllerelektroden, myElektrode, myWerkstueckNeutralListe(0), writer, schruppschlicht)
                        index = index + 1
                        WorkstepSpark_Reihenfolge = WorkstepSpark_Reihenfolge + 1
                        anzahl_Einer = anzahl_Einer + 1
                    Next
                    anzahl_Einer = 0
                    psumAllerelektroden = psumAllerelektroden + 1
                End If
                ' Remembered for the name comparison with the next electrode.
                elektrodeEinzel = myElektrode
                ' Reset so each electrode's stages are numbered from 0 again.
                psumAllerelektroden = 0
            Next

            ' Rows are attached in build order, which is also ascending ID and Reihenfolge.
            For Each WorkstepSparkElement As Xml.Linq.XElement In myWorksparkNodelist
                myRootKnoten.Add(WorkstepSparkElement)
            Next

            ' The whole tree is serialised only now, so no row reaches the file until every
            ' electrode has been processed without error.
            myRootKnoten.WriteTo(writer)
            ' Closes any open elements and ends the document. Close then flushes the writer to the
            ' file before Using disposes it.
            writer.WriteEndDocument()
            writer.Close()
            End Using
            ' The returned FileInfo points at the path just written, and this is the only file
            ' produced.
            ausgabelist.Add(New System.IO.FileInfo(filename))
        End If
        Return ausgabelist
    End Function

    'Nur für eine Elektrode wird die exeronXML gefüllt
    Private Sub exeronXML(ByVal myworksparknodelist As List(Of Xml.Linq.XElement), ByVal WorkstepSpark_ID As Integer, ByVal WorkstepSpark_Arbeitsfolge As Integer, ByVal WorkstepSpark_Reihenfolge As Integer, ByVal posBeiNamen As Integer, ByVal menge As Integer, ByVal PhysEl_PHYSICALINDEX As Integer, ByVal LogEl_ElectrodeType As Integer, ByVal myElektrodenNeutralListe As VisiXML.ElektrodenDaten, ByVal myWerkstueck As VisiXML.Werkstueck, ByVal writer As Xml.XmlWriter, ByVal schruppschlicht As Integer)
        ' Template row with a default for every field. Fields that aendereValueInXelement does not
        ' overwrite, such as PosU, Fam_ID or PhysWP_ID, reach the file with these defaults. A new
        ' element is built on each call, so rows never share nodes.
        Dim workstepSpark = <WorkstepSpark xmlns="http://www.tempuri.org/DataSetWSP.xsd">
                                <WorkstepSpark_ID>1</WorkstepSpark_ID>
                                <WorkstepSpark_UID>keinEintrag</WorkstepSpark_UID>
                                <WorkstepSpark_Reihenfolge>1</WorkstepSpark_Reihenfolge>
                                <WorkstepSpark_Arbeitsfolge>0</WorkstepSpark_Arbeitsfolge>
                                <WorkstepSpark_Startable>1</WorkstepSpark_Startable>
                                <WorkstepSpark_Name>keinEintrag</WorkstepSpark_Name>
                                <WorkstepSpark_PosX>36</WorkstepSpark_PosX>
                                <WorkstepSpark_PosY>36</WorkstepSpark_PosY>
                                <WorkstepSpark_PosZ>32</WorkstepSpark_PosZ>
                                <WorkstepSpark_PosC>0</WorkstepSpark_PosC>
                                <WorkstepSpark_PosU>0</WorkstepSpark_PosU>
                                <WorkstepSpark_PosV>0</WorkstepSpark_PosV>
                                <WorkstepSpark_SPointX>36</WorkstepSpark_SPointX>
                                <WorkstepSpark_SPointY>36</WorkstepSpark_SPointY>
                                <WorkstepSpark_SPointZ>46.098</WorkstepSpark_SPointZ>
                                <WorkstepSpark_SPointC>0</WorkstepSpark_SPointC>
                                <WorkstepSpark_RetractionDistance>15</WorkstepSpark_RetractionDistance>
                                <Fam_ID>-1</Fam_ID>
                                <Fam_Name>NONE</Fam_Name>
                                <Fam_MaterialID>0</Fam_MaterialID>
                                <Fam_MaterialName/>
                                <Fam_ShapeID>2</Fam_ShapeID>
                                <Fam_ShapeName>NONE</Fam_ShapeName>
                                <Fam_DimensionsX>0</Fam_DimensionsX>
                                <Fam_DimensionsY>0</Fam_DimensionsY>
                                <Fam_DimensionsZ>0</Fam_DimensionsZ>
                                <Fam_DimensionsNumberOfEdges>-1</Fam_DimensionsNumberOfEdges>
                                <Fam_DimensionsAngle>-1</Fam_DimensionsAngle>
                                <Fam_Length>-1</Fam_Length>
                                <Fam_SurfaceArea>-1</Fam_SurfaceArea>
                                <Fam_MaxCurrent>-1</Fam_MaxCurrent>
                                <Fam_TargetRoughness>-1</Fam_TargetRoughness>
                                <Fam_TechnologyID>-1</Fam_TechnologyID>
                                <Fam_TechnologyName>NONE</Fam_TechnologyName>
                                <Fam_JumpTechnology>-1</Fam_JumpTechnology>
                                <Fam_PLZID>-1</Fam_PLZID>
                                <Fam_PLZName>Nicht spezifiziert</Fam_PLZName>
                                <Fam_PLZPlane>-1</Fam_PLZPlane>
                                <Fam_PLZNumberOfEdges>-1</Fam_PLZNumberOfEdges>
                                <Fam_PLZStartAngle>-1</Fam_PLZStartAngle>
                                <Fam_PLZStepWidth>-1</Fam_PLZStepWidth>
                                <Fam_PLZConeHeight>-1</Fam_PLZConeHeight>
                                <Fam_PLZConeAngle>-1</Fam_PLZConeAngle>
                                <Fam_PLZAngleBetweenEdges>-1</Fam_PLZAngleBetweenEdges>
                                <Fam_PLZUndercutYN>-1</Fam_PLZUndercutYN>
                                <Fam_PLZOrbitWitoutLinMovement>-1</Fam_PLZOrbitWitoutLinMovement>
                                <Fam_RibThickness>-1</Fam_RibThickness>
                                <Fam_RoughingID>-1</Fam_RoughingID>
                                <Fam_FinishingID>-1</Fam_FinishingID>
                                <Fam_SemifinishingID>-1</Fam_SemifinishingID>
                                <Fam_PolishingID>-1</Fam_PolishingID>
                                <Fam_DepthOfErosionAbsRel>0</Fam_DepthOfErosionAbsRel>
                                <Fam_CarryCycleAlongC>-1</Fam_CarryCycleAlongC>
                                <Fam_DepthOfErosionX>-1</Fam_DepthOfErosionX>
                                <Fam_DepthOfErosionY>-1</Fam_DepthOfErosionY>
                                <Fam_DepthOfErosionZ>-1</Fam_DepthOfErosionZ>
                                <Fam_DepthOfErosionC>-1</Fam_DepthOfErosionC>
                                <Fam_DepthOfErosionU>-1</Fam_DepthOfErosionU>
                                <Fam_DepthOfErosionV>-1</Fam_DepthOfErosionV>
                                <Fam_DepthOfErosionAngleJ>-1</Fam_DepthOfErosionAngleJ>
                                <Fam_DepthOfErosionAngleK>-1</Fam_DepthOfErosionAngleK>
                                <LogEl_ID>-1</LogEl_ID>
                                <LogEl_Name>keinEintrag</LogEl_Name>
                                <LogEl_Description/>
                                <LogEl_NumberOfElectrodes>-1</LogEl_NumberOfElectrodes>
                                <LogEl_ElFamily_ID>-1</LogEl_ElFamily_ID>
                                <LogEl_DrawingPointA>-1</LogEl_DrawingPointA>
                                <LogEl_DrawingPointB>-1</LogEl_DrawingPointB>
                                <LogEl_DrawingPointX>-1</LogEl_DrawingPointX>
                                <LogEl_DrawingPointY>-1</LogEl_DrawingPointY>
                                <LogEl_DrawingPointZ>-1</LogEl_DrawingPointZ>
                                <LogEl_RMH>-1</LogEl_RMH>
                                <LogEl_ElectrodeType>0</LogEl_ElectrodeType>
                                <LogEl_ProjectName>NONE</LogEl_ProjectName>
                                <LogEl_UndersizeType>NONE</LogEl_UndersizeType>
                                <LogEl_UndersizeX>0</LogEl_UndersizeX>
                                <LogEl_UndersizeY>-1</LogEl_UndersizeY>
                                <LogEl_UndersizeZ>-1</LogEl_UndersizeZ>
                                <LogEl_OrbitingSizeX>0</LogEl_OrbitingSizeX>
                                <LogEl_OrbitingSizeY>-1</LogEl_OrbitingSizeY>
                                <LogEl_Startable>1</LogEl_Startable>
                                <LogEl_CreatedBy>VISI</LogEl_CreatedBy>
                                <LogEl_CreatedAt>-1</LogEl_CreatedAt>
                                <LogEl_Polarity>-1</LogEl_Polarity>
                                <LogEl_StartCode>-1</LogEl_StartCode>
                                <LogEl_IntermediateCode>-1</LogEl_IntermediateCode>
                                <LogEl_EndCode>-1</LogEl_EndCode>
                                <LogEl_FlushingID>-1</LogEl_FlushingID>
                                <PhysEl_ID>-1</PhysEl_ID>
                                <PhysEl_Name>keinEintrag</PhysEl_Name>
                                <PhysEl_PHYSICALINDEX>0</PhysEl_PHYSICALINDEX>
                                <PhysEl_Startable>1</PhysEl_Startable>
                                <PhysEl_OffsetPlace>-1</PhysEl_OffsetPlace>
                                <PhysEl_OffsetDataX>0</PhysEl_OffsetDataX>
                                <PhysEl_OffsetDataY>0</PhysEl_OffsetDataY>
                                <PhysEl_OffsetDataZ>0</PhysEl_OffsetDataZ>
                                <PhysEl_OffsetDataC>0</PhysEl_OffsetDataC>
                                <LogWP_ID>-1</LogWP_ID>
                                <LogWP_Name>keinEintrag</LogWP_Name>
                                <LogWP_Description/>
                                <LogWP_Startable>1</LogWP_Startable>
                                <LogWP_MaterialID>-1</LogWP_MaterialID>
                                <LogWP_MaterialName/>
                                <LogWP_ZeroPointX>-1</LogWP_ZeroPointX>
                                <LogWP_ZeroPointY>-1</LogWP_ZeroPointY>
                                <LogWP_ZeroPointZ>-1</LogWP_ZeroPointZ>
                                <LogWP_ZeroPointC>-1</LogWP_ZeroPointC>
                                <LogWP_DrawingZeroPointX>-1</LogWP_DrawingZeroPointX>
                                <LogWP_DrawingZeroPointY>-1</LogWP_DrawingZeroPointY>
                                <LogWP_DrawingZeroPointZ>-1</LogWP_DrawingZeroPointZ>
                                <LogWP_DrawingDimensionsX>-48</LogWP_DrawingDimensionsX>
                                <LogWP_DrawingDimensionsY>-48</LogWP_DrawingDimensionsY>
                                <LogWP_DrawingDimensionsZ>-46</LogWP_DrawingDimensionsZ>
                                <LogWP_ReferenceSystem>-1</LogWP_ReferenceSystem>
                                <LogWP_TankLevel>-1</LogWP_TankLevel>
                                <LogWP_RetractionDistanceX>-1</LogWP_RetractionDistanceX>
                                <LogWP_RetractionDistanceY>-1</LogWP_RetractionDistanceY>
                                <LogWP_RetractionDistanceZ>15</LogWP_RetractionDistanceZ>
                                <LogWP_AxisSequence>-1</LogWP_AxisSequence>
                                <LogWP_SequenceNumber>-1</LogWP_SequenceNumber>
                                <PhysWP_ID>-1</PhysWP_ID>
                                <PhysWP_Name>keinEintrag</PhysWP_Name>
                                <PhysWP_PHYSICALINDEX>-1</PhysWP_PHYSICALINDEX>
                                <PhysWP_Startable>1</PhysWP_Startable>
                                <PhysWP_OffsetNumber>-1</PhysWP_OffsetNumber>
                                <PhysWP_OffsetX>0</PhysWP_OffsetX>
                                <PhysWP_OffsetY>0</PhysWP_OffsetY>
                                <PhysWP_OffsetZ>0</PhysWP_OffsetZ>
                                <PhysWP_OffsetC>0</PhysWP_OffsetC>
                                <PhysWP_HolderID>-1</PhysWP_HolderID>
                                <PhysWP_SequenceNumber>-1</PhysWP_SequenceNumber>
                            </WorkstepSpark>
        ' Overwrites the template's values in place. Each lookup there takes the first child with
        ' the given name, so the template must keep these field names and this namespace.
        aendereValueInXelement(workstepSpark, WorkstepSpark_ID, WorkstepSpark_Arbeitsfolge, WorkstepSpark_Reihenfolge, posBeiNamen, menge, PhysEl_PHYSICALINDEX, LogEl_ElectrodeType, myElektrodenNeutralListe, myWerkstueck, schruppschlicht)
        ' Appended in call order, which exportierePP keeps as the order of the final file.
        myworksparknodelist.Add(workstepSpark)
    End Sub

    ''' <summary>
    ''' Fills one template row in place. Names come from AusgabeDatei and the electrode name,
    ''' stage-dependent values are chosen by schruppschlicht, and coordinates are chosen by
    ''' ProzessRichtung. If the template lacked a field, ElementAtOrDefault would return Nothing and
    ''' the following SetValue call would throw.
    ''' </summary>
    Private Sub aendereValueInXelement(ByVal workStepSpark As Xml.Linq.XElement, ByVal WorkstepSpark_ID As Integer, ByVal WorkstepSpark_Arbeitsfolge As Integer, ByVal WorkstepSpark_Reihenfolge As Integer, ByVal posBeiNamen As Integer, ByVal menge As Integer, ByVal PhysEl_PHYSICALINDEX As Integer, ByVal LogEl_ElectrodeType As Integer, ByVal myElektrodenDaten As VisiXML.ElektrodenDaten, ByVal myWerkstueck As VisiXML.Werkstueck, ByVal schruppschlicht As Integer)
        ' Color is the suffix appended to the electrode names, and it stays empty for a stage code
        ' outside 1 to 4.
        Dim Color As String = ""
        Dim colorValue As Integer = 0
        Dim BearbeitungsUntermass As Double = 0.0
        Dim posZusatz As String = ""
        Dim myElement As Xml.Linq.XElement = Nothing
        ' Counts over the whole electrode list, not just adjacent electrodes. A count above 1 adds
        ' the POS suffix to the UID.
        Dim ElektodenGleichenNamens As Integer = zähleElektoden(myElektrodenDaten.Name)
        ' VB converts the string "1" back to a number for +, so this is menge plus one as text:
        ' menge 0 gives "1" and menge 2 gives "3".
        Dim menge_plus_eins As String = (menge + 1.ToString(nbfi))
        ' The UID, WorkstepSpark_Name, LogEl_Name and PhysEl_Name all start as AusgabeDatei, a
        ' dash and the electrode name, for example Job7-E12. The two electrode names get the Color
        ' suffix later.
        Dim WorkstepSpark_UID As String = myEnvrionment.AusgabeDatei & "-" & myElektrodenDaten.Name
        ' This value goes to WorkstepSpark_Name. The Fam_PLZName element receives the converted
        ' Auslenkung instead.
        Dim Fam_PLZName As String = myEnvrionment.AusgabeDatei & "-" & myElektrodenDaten.Name
        Dim LogEl_Name As String = myEnvrionment.AusgabeDatei & "-" & myElektrodenDaten.Name
        Dim PhysEl_Name As String = LogEl_Name
        ' Both workpiece names are the output file name without its extension.
        Dim LogWP_Name As String = myEnvrionment.AusgabeDatei
        Dim PhysWP_Name As String = LogWP_Name
        ' All start and end values stay 0 when ProzessRichtung is neither 0 nor 2.
        Dim myStartPointX As Double = 0.0
        Dim myStartPointY As Double = 0.0
        Dim myStartPointZ As Double = 0.0
        Dim myStartPointC As Double = 0.0
        Dim myEndPointX As Double = 0.0
        Dim myEndPointY As Double = 0.0
        Dim myZEndPoint As Double = 0.0
        Dim myEndPointC As Double = 0.0
        ' Color joins the repetition number and the configured stage text. For example, menge 1 at
        ' stage 3 gives "2" followed by NamenZusatzFuerEle_Schruppen.
        If schruppschlicht = 1 Then
            Color = menge_plus_eins & globalConfigExeron.NamenZusatzFuerEle_Schlichten
        End If
        If schruppschlicht = 2 Then
            Color = menge_plus_eins & globalConfigExeron.NamenZusatzFuerEle_VorSchlichten
        End If
        If schruppschlicht = 3 Then
            Color = menge_plus_eins & globalConfigExeron.NamenZusatzFuerEle_Schruppen
        End If
        If schruppschlicht = 4 Then
            Color = menge_plus_eins & globalConfigExeron.NamenZusatzFuerEle_Polieren
        End If


        ' The electrode type is the stage's position among this electrode's present stages, not
        ' the stage code itself.
        colorValue = LogEl_ElectrodeType
        ' Undersize is taken per stage from Untermass, and an unknown stage code leaves 0.0.
        If schruppschlicht = 1 Then
            BearbeitungsUntermass = myElektrodenDaten.Untermass.schlichten
        End If
        If schruppschlicht = 2 Then
            BearbeitungsUntermass = myElektrodenDaten.Untermass.vorschlichten
        End If
        If schruppschlicht = 3 Then
            BearbeitungsUntermass = myElektrodenDaten.Untermass.schruppen
        End If
        If schruppschlicht = 4 Then
            BearbeitungsUntermass = myElektrodenDaten.Untermass.polish
        End If
        ' With two electrodes named E12 anywhere in the list, the second of a consecutive run gets
        ' the UID "Job7-E12 POS2", while a unique name gets "Job7-E12". Arbeitsfolge is written
        ' the same way in both branches.
        If ElektodenGleichenNamens > 1 Then
            posZusatz = " POS" & posBeiNamen.ToString(nbfi)
            myElement = workStepSpark.Elements(XName.Get("WorkstepSpark_UID", "http://www.tempuri.org/DataSetWSP.xsd")).ElementAtOrDefault(0)
            myElement.SetValue(WorkstepSpark_UID & posZusatz)
            myElement = workStepSpark.Elements(XName.Get("WorkstepSpark_Arbeitsfolge", "http://www.tempuri.org/DataSetWSP.xsd")).ElementAtOrDefault(0)
            myElement.SetValue(WorkstepSpark_Arbeitsfolge)
        Else
            myElement = workStepSpark.Elements(XName.Get("WorkstepSpark_UID", "http://www.tempuri.org/DataSetWSP.xsd")).ElementAtOrDefault(0)
            myElement.SetValue(WorkstepSpark_UID)
            myElement = workStepSpark.Elements(XName.Get("WorkstepSpark_Arbeitsfolge", "http://www.tempuri.org/DataSetWSP.xsd")).ElementAtOrDefault(0)
            myElement.SetValue(WorkstepSpark_Arbeitsfolge)
        End If
        ' Reihenfolge and ID come straight from the counters in exportierePP.
        myElement = workStepSpark.Elements(XName.Get("WorkstepSpark_Reihenfolge", "http://www.tempuri.org/DataSetWSP.xsd")).ElementAtOrDefault(0)
        myElement.SetValue(WorkstepSpark_Reihenfolge)
        myElement = workStepSpark.Elements(XName.Get("WorkstepSpark_ID", "http://www.tempuri.org/DataSetWSP.xsd")).ElementAtOrDefault(0)
        myElement.SetValue(WorkstepSpark_ID)
        myElement = workStepSpark.Elements(XName.Get("WorkstepSpark_Name", "http://www.tempuri.org/DataSetWSP.xsd")).ElementAtOrDefault(0)
        myElement.SetValue(Fam_PLZName)

        'Die Punkte werden abgehen, welche auch geschrieben werden sollen
        If myElektrodenDaten.ProzessRichtung = 0 Then
            ' For ProzessRichtung 0, start and end share X and Y of NullpunktKoordinaten and use
            ' Endwinkel as the angle, so only Z differs.
            myStartPointX = myElektrodenDaten.NullpunktKoordinaten.X
            myStartPointY = myElektrodenDaten.NullpunktKoordinaten.Y
            myStartPointZ = myElektrodenDaten.NullpunktKoordinaten.Z
            myStartPointC = myElektrodenDaten.Winkel.Endwinkel
            myEndPointX = myElektrodenDaten.NullpunktKoordinaten.X
            myEndPointY = myElektrodenDaten.NullpunktKoordinaten.Y
            ' With Verwende_ZStartAls0 the end Z is 0. Otherwise it is Z_Abstand_Relativ added to
            ' Koordinaten1.Z, so 5 and -10 give -5.
            If globalConfigExeron.Verwende_ZStartAls0 Then
                myZEndPoint = 0
            Else
                myZEndPoint = globalConfigExeron.Z_Abstand_Relativ + myElektrodenDaten.Koordinaten1.Z
            End If
            myEndPointC = myElektrodenDaten.Winkel.Endwinkel
        End If
        ' For ProzessRichtung 2 the start is Koordinaten2 and the end is Koordinaten1, both with
        ' Endwinkel as C.
        If myElektrodenDaten.ProzessRichtung = 2 Then
            myStartPointX = myElektrodenDaten.Koordinaten2.X
            myStartPointY = myElektrodenDaten.Koordinaten2.Y
            myStartPointZ = myElektrodenDaten.Koordinaten2.Z
            myStartPointC = myElektrodenDaten.Winkel.Endwinkel
            myEndPointX = myElektrodenDaten.Koordinaten1.X
            myEndPointY = myElektrodenDaten.Koordinaten1.Y
            myZEndPoint = myElektrodenDaten.Koordinaten1.Z
            myEndPointC = myElektrodenDaten.Winkel.Endwinkel
        End If
        'Prüfen, welchen Index der Planetärzyklus hat
        Dim PLZ_ID As Integer = erzeugeMaterialId(myElektrodenDaten.Auslenkung)
        'Prüfen, wie der Werkstückindex lautet
        Dim Workpiece_Material_Index As Integer = werkstückMatIndex(myWerkstueck.Material)
        'Prüfen, wie der Electrodenindex lautet
        Dim Electrode_Material_Index As Integer = elektrodenMatIndex(myElektrodenDaten.Material)
        'Elemente überschreiben (posX-Z)
        myElement = workStepSpark.Elements(XName.Get("WorkstepSpark_PosX", "http://www.tempuri.org/DataSetWSP.xsd")).ElementAtOrDefault(0)
        ' The Pos fields take the start point and the SPoint fields below take the end point.
        ' "###0.0000" always gives four decimals, so -3 becomes "-3.0000".
        myElement.SetValue(myStartPointX.ToString("###0.0000", nbfi))
        myElement = workStepSpark.Elements(XName.Get("WorkstepSpark_PosY", "http://www.tempuri.org/DataSetWSP.xsd")).ElementAtOrDefault(0)
        myElement.SetValue(myStartPointY.ToString("###0.0000", nbfi))
        myElement = workStepSpark.Elements(XName.Get("WorkstepSpark_PosZ", "http://www.tempuri.org/DataSetWSP.xsd")).ElementAtOrDefault(0)
        myElement.SetValue(myStartPointZ.ToString("###0.0000", nbfi))
        myElement = workStepSpark.Elements(XName.Get("WorkstepSpark_PosC", "http://www.tempuri.org/DataSetWSP.xsd")).ElementAtOrDefault(0)
        myElement.SetValue(myStartPointC.ToString("###0.0000", nbfi))
        '
        myElement = workStepSpark.Elements(XName.Get("WorkstepSpark_SPointX", "http://www.tempuri.org/DataSetWSP.xsd")).ElementAtOrDefault(0)
        ' SPoint receives the end point computed above, including the config-dependent Z for
        ' ProzessRichtung 0.
        myElement.SetValue(myEndPointX.ToString("###0.0000", nbfi))
        myElement = workStepSpark.Elements(XName.Get("WorkstepSpark_SPointY", "http://www.tempuri.org/DataSetWSP.xsd")).ElementAtOrDefault(0)
        myElement.SetValue(myEndPointY.ToString("###0.0000", nbfi))
        myElement = workStepSpark.Elements(XName.Get("WorkstepSpark_SPointZ", "http://www.tempuri.org/DataSetWSP.xsd")).ElementAtOrDefault(0)
        myElement.SetValue(myZEndPoint.ToString("###0.0000", nbfi))
        myElement = workStepSpark.Elements(XName.Get("WorkstepSpark_SPointC", "http://www.tempuri.org/DataSetWSP.xsd")).ElementAtOrDefault(0)
        myElement.SetValue(myEndPointC.ToString("###0.0000", nbfi))
        '
        myElement = workStepSpark.Elements(XName.Get("WorkstepSpark_RetractionDistance", "http://www.tempuri.org/DataSetWSP.xsd")).ElementAtOrDefault(0)
        ' Abstand fills both WorkstepSpark_RetractionDistance and, further down,
        ' LogWP_RetractionDistanceZ.
        myElement.SetValue(myElektrodenDaten.Abstand.ToString("###0.0000", nbfi))
        myElement = workStepSpark.Elements(XName.Get("Fam_SurfaceArea", "http://www.tempuri.org/DataSetWSP.xsd")).ElementAtOrDefault(0)
        ' Projektionsflaeche fills Fam_SurfaceArea with four decimals.
        myElement.SetValue(myElektrodenDaten.Projektionsflaeche.ToString("###0.0000", nbfi))
        myElement = workStepSpark.Elements(XName.Get("Fam_MaterialID", "http://www.tempuri.org/DataSetWSP.xsd")).ElementAtOrDefault(0)
        ' Zero-based position of the electrode material in ElektrodenMaterial, or 1 when the
        ' material is not listed.
        myElement.SetValue(Electrode_Material_Index.ToString())
        myElement = workStepSpark.Elements(XName.Get("Fam_PLZID", "http://www.tempuri.org/DataSetWSP.xsd")).ElementAtOrDefault(0)
        ' Zero-based position of Auslenkung in the cycle list, or 1 when it is not found.
        myElement.SetValue(PLZ_ID.ToString(nbfi))
        ' The cycle name is Auslenkung with umlauts, ß and dots replaced, so "1.0 Zirkular
        ' aufweiten" becomes "1_0 Zirkular aufweiten".
        Dim Fam_PLZName_str As String = sucheSonderzeichen(myElektrodenDaten.Auslenkung.ToString(nbfi))
        myElement = workStepSpark.Elements(XName.Get("Fam_PLZName", "http://www.tempuri.org/DataSetWSP.xsd")).ElementAtOrDefault(0)
        myElement.SetValue(Fam_PLZName_str)
        ' Target roughness is the stage's quality text with "VDI" removed and parsed as a number,
        ' so "VDI24" gives 24. Text that is still not a number makes Single.Parse throw and stops
        ' the export, and an unknown stage code leaves the template's -1.
        myElement = workStepSpark.Elements(XName.Get("Fam_TargetRoughness", "http://www.tempuri.org/DataSetWSP.xsd")).ElementAtOrDefault(0)
        If schruppschlicht = 1 Then
            myElement.SetValue(Single.Parse(Replace(myElektrodenDaten.WorkTyp.schlichtQualität.ToString(nbfi), "VDI", "")))
        ElseIf schruppschlicht = 2 Then
            myElement.SetValue(Single.Parse(Replace(myElektrodenDaten.WorkTyp.vorschlichtQualität.ToString(nbfi), "VDI", "")))
        ElseIf schruppschlicht = 3 Then
            myElement.SetValue(Single.Parse(Replace(myElektrodenDaten.WorkTyp.schruppQualität.ToString(nbfi), "VDI", "")))
        ElseIf schruppschlicht = 4 Then
            myElement.SetValue(Single.Parse(Replace(myElektrodenDaten.WorkTyp.polishQualität.ToString(nbfi), "VDI", "")))
        End If

        myElement = workStepSpark.Elements(XName.Get("LogEl_Name", "http://www.tempuri.org/DataSetWSP.xsd")).ElementAtOrDefault(0)
        ' Color makes each repetition's electrode name distinct: Job7-E12 followed by the
        ' repetition number and the stage suffix.
        myElement.SetValue(LogEl_Name & Color)
        myElement = workStepSpark.Elements(XName.Get("LogEl_ElectrodeType", "http://www.tempuri.org/DataSetWSP.xsd")).ElementAtOrDefault(0)
        ' Written with nbfi, so the type number appears as plain digits such as 0 or 1.
        myElement.SetValue(colorValue.ToString(nbfi))
        myElement = workStepSpark.Elements(XName.Get("LogEl_UndersizeX", "http://www.tempuri.org/DataSetWSP.xsd")).ElementAtOrDefault(0)
        ' Holds the Double undersize until the write further down replaces it.
        myElement.SetValue(BearbeitungsUntermass.ToString(nbfi))

        ' Untermaße setzen (XML-Element LogEl_OrbitingSizeX)
        Dim BearbeitungsUntermass_flt As Single = 0.0
        ' Picks the same stage undersize again as a Single, which is what UndersizeX and
        ' OrbitingSizeX finally carry.
        If schruppschlicht = 1 Then
            BearbeitungsUntermass_flt = myElektrodenDaten.Untermass.schlichten
        ElseIf schruppschlicht = 2 Then
            BearbeitungsUntermass_flt = myElektrodenDaten.Untermass.vorschlichten
        ElseIf schruppschlicht = 3 Then
            BearbeitungsUntermass_flt = myElektrodenDaten.Untermass.schruppen
        ElseIf schruppschlicht = 4 Then
            BearbeitungsUntermass_flt = myElektrodenDaten.Untermass.polish
        End If
        ' This second write replaces the Double written above, so UndersizeX ends up with the
        ' Single value, the same value as OrbitingSizeX.
        myElement = workStepSpark.Elements(XName.Get("LogEl_UndersizeX", "http://www.tempuri.org/DataSetWSP.xsd")).ElementAtOrDefault(0)
        myElement.SetValue(BearbeitungsUntermass_flt.ToString(nbfi))
        ' LogEl_OrbitingSizeX anpassen
        Dim FeedOffs As String
        ' The same text goes to OrbitingSizeX, so the two fields always agree for a row.
        FeedOffs = BearbeitungsUntermass_flt.ToString(nbfi)
        myElement = workStepSpark.Elements(XName.Get("LogEl_OrbitingSizeX", "http://www.tempuri.org/DataSetWSP.xsd")).ElementAtOrDefault(0)
        myElement.SetValue(FeedOffs)

        myElement = workStepSpark.Elements(XName.Get("LogWP_Name", "http://www.tempuri.org/DataSetWSP.xsd")).ElementAtOrDefault(0)
        ' The workpiece fields use the file name as their name, so every row shares one workpiece
        ' name.
        myElement.SetValue(LogWP_Name)
        myElement = workStepSpark.Elements(XName.Get("LogWP_MaterialID", "http://www.tempuri.org/DataSetWSP.xsd")).ElementAtOrDefault(0)
        ' MaterialID receives the raw Material value, while the name below treats that value as a
        ' 1-based position in WerkstueckMaterial.
        myElement.SetValue(myWerkstueck.Material.ToString())
        myElement = workStepSpark.Elements(XName.Get("LogWP_MaterialName", "http://www.tempuri.org/DataSetWSP.xsd")).ElementAtOrDefault(0)
        ' A Material value outside the configured list yields the placeholder name from
        ' werkstückMatName.
        myElement.SetValue(werkstückMatName(myWerkstueck.Material))

        myElement = workStepSpark.Elements(XName.Get("LogWP_DrawingDimensionsX", "http://www.tempuri.org/DataSetWSP.xsd")).ElementAtOrDefault(0)
        ' Drawing dimensions come from the workpiece's Koordinaten1, with four decimals each.
        myElement.SetValue(myWerkstueck.Koordinaten1.X.ToString("###0.0000", nbfi))
        myElement = workStepSpark.Elements(XName.Get("LogWP_DrawingDimensionsY", "http://www.tempuri.org/DataSetWSP.xsd")).ElementAtOrDefault(0)
        myElement.SetValue(myWerkstueck.Koordinaten1.Y.ToString("###0.0000", nbfi))
        myElement = workStepSpark.Elements(XName.Get("LogWP_DrawingDimensionsZ", "http://www.tempuri.org/DataSetWSP.xsd")).ElementAtOrDefault(0)
        myElement.SetValue(myWerkstueck.Koordinaten1.Z.ToString("###0.0000", nbfi))
        myElement = workStepSpark.Elements(XName.Get("LogWP_RetractionDistanceZ", "http://www.tempuri.org/DataSetWSP.xsd")).ElementAtOrDefault(0)
        ' Abstand again, matching WorkstepSpark_RetractionDistance above.
        myElement.SetValue(myElektrodenDaten.Abstand.ToString("###0.0000", nbfi))
        myElement = workStepSpark.Elements(XName.Get("PhysWP_Name", "http://www.tempuri.org/DataSetWSP.xsd")).ElementAtOrDefault(0)
        myElement.SetValue(PhysWP_Name)
        myElement = workStepSpark.Elements(XName.Get("PhysEl_Name", "http://www.tempuri.org/DataSetWSP.xsd")).ElementAtOrDefault(0)
        ' PhysEl_Name matches LogEl_Name, including the Color suffix.
        myElement.SetValue(PhysEl_Name & Color)
        myElement = workStepSpark.Elements(XName.Get("PhysEl_PHYSICALINDEX", "http://www.tempuri.org/DataSetWSP.xsd")).ElementAtOrDefault(0)
        ' The physical index is the repetition number within the stage, counted from 0.
        myElement.SetValue(PhysEl_PHYSICALINDEX)

    End Sub

    ''' <summary>
    ''' Builds the text for Fam_PLZName. Only lowercase ä, ö, ü and ß are transliterated, and every
    ''' dot becomes an underscore, so "5.0 Konus unten schließend" gives "5_0 Konus unten
    ''' schliessend". Uppercase umlauts pass through unchanged.
    ''' </summary>
    Private Function sucheSonderzeichen(ByVal auslenkung As String) As String
        Dim myStringZuWandeln As String = auslenkung.
           Replace("ä", "ae").
           Replace("ö", "oe").
           Replace("ü", "ue").
           Replace("ß", "ss").
           Replace(".", "_")
        Return myStringZuWandeln
    End Function

    'Funktion zum Erzeugen der Planetärzyklusliste und gleichzeitigem Vergleich der Listeneinträge mit der Auslenkung des Arbeitsschritts
    Private Function erzeugeMaterialId(ByVal auslenkung As String) As Integer
        ' Built-in cycle names, used only when globalConfigExeron.PlanetaerZyklen is empty. The
        ' position in the list is the ID that is written, so reordering the list changes the IDs.
        Dim ListPlanetaerzyklen As String() = {
            "kein Planetärzyklus",
            "1.0 Zirkular aufweiten",
            "1.1 Zirkular aufweiten",
            "2.0 Sternförmig aufweiten",
            "2.0-1 Sternförmig aufweiten",
            "2.1 Vieleck aufweiten",
            "2.1-1 Vieleck aufweiten",
            "3.0 Eine Ecke aufweiten",
            "4.0 Rechteck aufweiten",
            "5.0 Konus unten schließend",
            "5.1 Konus unten schließend",
            "6.0 Konus unten öffnend",
            "7.0 Kugel unten schließend",
            "7.0-1 Kugel unten schließend aufweiten",
        "8.0 Kugel unten öffnend"}
        ' Replaced by exactly one of the two lists below, so its initial empty state is never
        ' searched.
        Dim myListOhneElement1 As New List(Of String)
        ' A configured list fully replaces the built-in one. The two conditions exclude each
        ' other, so exactly one list is used.
        If globalConfigExeron.PlanetaerZyklen.Length = 0 Then
            myListOhneElement1 = ListPlanetaerzyklen.ToList()
        End If
        If globalConfigExeron.PlanetaerZyklen.Length <> 0 Then
            myListOhneElement1 = globalConfigExeron.PlanetaerZyklen.ToList()
        End If
        ' Exact match on the whole text. "2.0 Sternförmig aufweiten" gives 3 in the built-in list
        ' and "kein Planetärzyklus" gives 0.
        Dim index = myListOhneElement1.IndexOf(auslenkung)
        ' An unmatched Auslenkung gets 1, the same ID as the second list entry, so the two cannot
        ' be told apart in the output.
        If index = -1 Then
            index = 1
        End If
        Return index
    End Function

    'Funktion zum Ermitteln des Index des Werkstückmaterials in der konfigurierten Materialliste
    Private Function werkstückMatIndex(ByVal material)
        Dim ListWerkstückMaterial As New List(Of String)
        ' Looks up material in WerkstueckMaterial and returns its zero-based position, or 1 when
        ' it is absent.
        Dim myListWerkstück1 = globalConfigExeron.WerkstueckMaterial.ToList()
        Dim index = myListWerkstück1.IndexOf(material)
        If index = -1 Then
            index = 1
        End If
        Return index
    End Function

    'Funktion zum Ermitteln des Namens des Werkstückmaterials aus der konfigurierten Materialliste
    Private Function werkstückMatName(ByVal material)
        Dim ListWerkstückMaterial As New List(Of String)
        ListWerkstückMaterial = globalConfigExeron.WerkstueckMaterial.ToList()
        Dim ListWerkstückMaterialName As String = String.Empty
        Try
            ' Material is read as a 1-based position, so "1" gives the first entry. A non-numeric
            ' value or a position outside the list throws, the exception is swallowed, and the
            ' name stays empty.
            ListWerkstückMaterialName = ListWerkstückMaterial(Integer.Parse(material) - 1)
        Catch ex As Exception

        End Try
        ' Falls back to a fixed placeholder whenever no name was found, including when the
        ' configured entry is itself empty.
        If ListWerkstückMaterialName = String.Empty Then ListWerkstückMaterialName = "WERKSTUECKMATERIAL"
        Return ListWerkstückMaterialName
    End Function

    'Funktion zum Ermitteln des Index des Elektrodenmaterials in der konfigurierten Materialliste
    Private Function elektrodenMatIndex(ByVal material)
        Dim ListElektrodenMaterial As New List(Of String)
        ' Same lookup as for workpieces, against ElektrodenMaterial. The third entry gives 2, and
        ' an unlisted material gives 1.
        Dim myListElektroden1 = globalConfigExeron.ElektrodenMaterial.ToList()
        Dim index = myListElektroden1.IndexOf(material)
        If index = -1 Then
            index = 1
        End If
        Return index
    End Function

    'Funktion zählt die Anzahl der Elektroden, welche den selben Namen haben
    Private Function zähleElektoden(ByVal name As String) As Integer
        ' Counts exact name matches across myListElektrodenAuswahl, so the result reflects only
        ' the current export's electrodes. exportierePP must have filled that list first.
        Dim anzahl As Integer = 0
        For Each elektrode As VisiXML.ElektrodenDaten In myListElektrodenAuswahl
            If name = elektrode.Name Then
                anzahl = anzahl + 1
            End If
        Next
        Return anzahl
    End Function

    ''' <summary>
    ''' Builds WorkstepSpark blocks as text rather than as XElement. Every block repeats the same
    ''' arguments and only the ID changes, with the first block getting the incoming ID plus one.
    ''' </summary>
    Public Function GetString(ByVal ID, ByVal strPIECENAME, ByVal strPIECEREMARK, ByVal strGROUP, ByVal strGROUPNAME, ByVal strPOSITION, ByVal strStartX, ByVal strStartY, ByVal strStartZ, ByVal strStartC, ByVal strEndX, ByVal strEndY, ByVal strEndZ, ByVal strEndC, ByVal strRETRACTDISTANCE, ByVal strPIECE_X_SIZE, ByVal strPIECE_Y_SIZE, ByVal strPIECE_Z_SIZE, ByVal strPIECEMATERIAL, ByVal strPlane)
        Dim strOutput As Object = ""
        Dim intRunIndex As Object
        Dim intIndex0Material As Object
        Dim strNeedZos As Object
        Dim strMaterial As Object
        Dim intIndex0Shape As Object
        Dim strNeed As Object
        Dim strKeineAhnung As Object
        Dim strSurfaceStandard As Object
        Dim strName As Object
        Dim intEcke As Object
        Dim strEcke As Object
        Dim strLogEl_Description As Object
        ' Runs ElectrodesCount times, so ID 4 with a count of 2 gives blocks with IDs 5 and 6.
        For intRunIndex = 1 To ElectrodesCount
            ID = ID + 1
            ' Each line begins with vbCrLf, so the text starts with a line break that is removed
            ' after the loop.
            strOutput = strOutput & vbCrLf & "    <WorkstepSpark>"

            strOutput = strOutput & vbCrLf & "        <WorkstepSpark_ID>" & ID & "</WorkstepSpark_ID>"
            ' UID and Name have the form PIECENAME-E-GROUP:POS.POSITION, for example P1-E-3:POS.2.
            strOutput = strOutput & vbCrLf & "        <WorkstepSpark_UID>" & strPIECENAME & "-E-" & strGROUP & ":POS." & strPOSITION & "</WorkstepSpark_UID>"
            strOutput = strOutput & vbCrLf & "        <WorkstepSpark_Reihenfolge>-1</WorkstepSpark_Reihenfolge>"
            strOutput = strOutput & vbCrLf & "        <WorkstepSpark_Arbeitsfolge>-1</WorkstepSpark_Arbeitsfolge>"
            strOutput = strOutput & vbCrLf & "        <WorkstepSpark_Startable>1</WorkstepSpark_Startable>"
            strOutput = strOutput & vbCrLf & "        <WorkstepSpark_Name>" & strPIECENAME & "-E-" & strGROUP & ":POS." & strPOSITION & "</WorkstepSpark_Name>"
            ' Here the Pos fields take the End arguments and the SPoint fields take the Start
            ' arguments.
            strOutput = strOutput & vbCrLf & "        <WorkstepSpark_PosX>" & strEndX & "</WorkstepSpark_PosX>"
            strOutput = strOutput & vbCrLf & "        <WorkstepSpark_PosY>" & strEndY & "</WorkstepSpark_PosY>"
            strOutput = strOutput & vbCrLf & "        <WorkstepSpark_PosZ>" & strEndZ & "</WorkstepSpark_PosZ>"
            strOutput = strOutput & vbCrLf & "        <WorkstepSpark_PosC>" & strEndC & "</WorkstepSpark_PosC>"
            strOutput = strOutput & vbCrLf & "        <WorkstepSpark_PosU>0</WorkstepSpark_PosU>"
            strOutput = strOutput & vbCrLf & "        <WorkstepSpark_PosV>0</WorkstepSpark_PosV>"
            strOutput = strOutput & vbCrLf & "        <WorkstepSpark_SPointX>" & strStartX & "</WorkstepSpark_SPointX>"
            strOutput = strOutput & vbCrLf & "        <WorkstepSpark_SPointY>" & strStartY & "</WorkstepSpark_SPointY>"
            strOutput = strOutput & vbCrLf & "        <WorkstepSpark_SPointZ>" & strStartZ & "</WorkstepSpark_SPointZ>"
            strOutput = strOutput & vbCrLf & "        <WorkstepSpark_SPointC>" & strStartC & "</WorkstepSpark_SPointC>"
            ' strRETRACTDISTANCE also fills LogWP_RetractionDistanceZ further down.
            strOutput = strOutput & vbCrLf & "        <WorkstepSpark_RetractionDistance>" & strRETRACTDISTANCE & "</WorkstepSpark_RetractionDistance>"
            strOutput = strOutput & vbCrLf & "        <Fam_ID>-1</Fam_ID>"
            strOutput = strOutput & vbCrLf & "        <Fam_Name>" & strGROUPNAME & "</Fam_Name>"
            strOutput = strOutput & vbCrLf & "        <Fam_MaterialID>" & intIndex0Material - 1 & "</Fam_MaterialID>"
            strOutput = strOutput & vbCrLf & "        <Fam_MaterialName>" & strMaterial & "</Fam_MaterialName>"
            strOutput = strOutput & vbCrLf & "        <Fam_ShapeID>" & intIndex0Shape - 1 & "</Fam_ShapeID>"
            strOutput = strOutput & vbCrLf & "        <Fam_ShapeName>" & strKeineAhnung & "</Fam_ShapeName>"
            strOutput = strOutput & vbCrLf & "        <Fam_DimensionsX>-1</Fam_DimensionsX>"
            strOutput = strOutput & vbCrLf & "        <Fam_DimensionsY>-1</Fam_DimensionsY>"
            strOutput = strOutput & vbCrLf & "        <Fam_DimensionsZ>-1</Fam_DimensionsZ>"
            strOutput = strOutput & vbCrLf & "        <Fam_DimensionsNumberOfEdges>-1</Fam_DimensionsNumberOfEdges>"
            strOutput = strOutput & vbCrLf & "        <Fam_DimensionsAngle>-1</Fam_DimensionsAngle>"
            strOutput = strOutput & vbCrLf & "        <Fam_Length>-1</Fam_Length>"
            strOutput = strOutput & vbCrLf & "        <Fam_SurfaceArea>-1</Fam_SurfaceArea>"
            strOutput = strOutput & vbCrLf & "        <Fam_MaxCurrent>-1</Fam_MaxCurrent>"
            strOutput = strOutput & vbCrLf & "        <Fam_TargetRoughness>" & strSurfaceStandard & "</Fam_TargetRoughness>"
            strOutput = strOutput & vbCrLf & "        <Fam_TechnologyID>-1</Fam_TechnologyID>"
            strOutput = strOutput & vbCrLf & "        <Fam_TechnologyName>NONE</Fam_TechnologyName>"
            strOutput = strOutput & vbCrLf & "        <Fam_JumpTechnology>-1</Fam_JumpTechnology>"
            strOutput = strOutput & vbCrLf & "        <Fam_PLZID>" & intEcke & "</Fam_PLZID>"
            strOutput = strOutput & vbCrLf & "        <Fam_PLZName>" & strEcke & "</Fam_PLZName>"
            strOutput = strOutput & vbCrLf & "        <Fam_PLZPlane>" & strPlane & "</Fam_PLZPlane>"
            strOutput = strOutput & vbCrLf & "        <Fam_PLZNumberOfEdges>-1</Fam_PLZNumberOfEdges>"
            strOutput = strOutput & vbCrLf & "        <Fam_PLZStartAngle>-1</Fam_PLZStartAngle>"
            strOutput = strOutput & vbCrLf & "        <Fam_PLZStepWidth>-1</Fam_PLZStepWidth>"
            strOutput = strOutput & vbCrLf & "        <Fam_PLZConeHeight>-1</Fam_PLZConeHeight>"
            strOutput = strOutput & vbCrLf & "        <Fam_PLZConeAngle>-1</Fam_PLZConeAngle>"
            strOutput = strOutput & vbCrLf & "        <Fam_PLZAngleBetweenEdges>-1</Fam_PLZAngleBetweenEdges>"
            strOutput = strOutput & vbCrLf & "        <Fam_PLZUndercutYN>-1</Fam_PLZUndercutYN>"
            strOutput = strOutput & vbCrLf & "        <Fam_PLZOrbitWitoutLinMovement>-1</Fam_PLZOrbitWitoutLinMovement>"
            strOutput = strOutput & vbCrLf & "        <Fam_RibThickness>-1</Fam_RibThickness>"
            strOutput = strOutput & vbCrLf & "        <Fam_RoughingID>-1</Fam_RoughingID>"
            strOutput = strOutput & vbCrLf & "        <Fam_FinishingID>-1</Fam_FinishingID>"
            strOutput = strOutput & vbCrLf & "        <Fam_SemifinishingID>-1</Fam_SemifinishingID>"
            strOutput = strOutput & vbCrLf & "        <Fam_PolishingID>-1</Fam_PolishingID>"
            strOutput = strOutput & vbCrLf & "        <Fam_DepthOfErosionAbsRel>0</Fam_DepthOfErosionAbsRel>"
            strOutput = strOutput & vbCrLf & "        <Fam_CarryCycleAlongC>-1</Fam_CarryCycleAlongC>"
            strOutput = strOutput & vbCrLf & "        <Fam_DepthOfErosionX>-1</Fam_DepthOfErosionX>"
            strOutput = strOutput & vbCrLf & "        <Fam_DepthOfErosionY>-1</Fam_DepthOfErosionY>"
            strOutput = strOutput & vbCrLf & "        <Fam_DepthOfErosionZ>-1</Fam_DepthOfErosionZ>"
            strOutput = strOutput & vbCrLf & "        <Fam_DepthOfErosionC>-1</Fam_DepthOfErosionC>"
            strOutput = strOutput & vbCrLf & "        <Fam_DepthOfErosionU>-1</Fam_DepthOfErosionU>"
            strOutput = strOutput & vbCrLf & "        <Fam_DepthOfErosionV>-1</Fam_DepthOfErosionV>"
            strOutput = strOutput & vbCrLf & "        <Fam_DepthOfErosionAngleJ>-1</Fam_DepthOfErosionAngleJ>"
            strOutput = strOutput & vbCrLf & "        <Fam_DepthOfErosionAngleK>-1</Fam_DepthOfErosionAngleK>"
            strOutput = strOutput & vbCrLf & "        <LogEl_ID>-1</LogEl_ID>"
            ' LogEl_Name and PhysEl_Name are both built from strGROUPNAME followed by strName.
            strOutput = strOutput & vbCrLf & "        <LogEl_Name>" & strGROUPNAME & "" & strName & "</LogEl_Name>"
            strOutput = strOutput & vbCrLf & "        <LogEl_Description>" & strLogEl_Description & "</LogEl_Description>"
            strOutput = strOutput & vbCrLf & "        <LogEl_NumberOfElectrodes>-1</LogEl_NumberOfElectrodes>"
            strOutput = strOutput & vbCrLf & "        <LogEl_ElFamily_ID>-1</LogEl_ElFamily_ID>"
            strOutput = strOutput & vbCrLf & "        <LogEl_DrawingPointA>-1</LogEl_DrawingPointA>"
            strOutput = strOutput & vbCrLf & "        <LogEl_DrawingPointB>-1</LogEl_DrawingPointB>"
            strOutput = strOutput & vbCrLf & "        <LogEl_DrawingPointX>-1</LogEl_DrawingPointX>"
            strOutput = strOutput & vbCrLf & "        <LogEl_DrawingPointY>-1</LogEl_DrawingPointY>"
            strOutput = strOutput & vbCrLf & "        <LogEl_DrawingPointZ>-1</LogEl_DrawingPointZ>"
            strOutput = strOutput & vbCrLf & "        <LogEl_RMH>-1</LogEl_RMH>"
            strOutput = strOutput & vbCrLf & "        <LogEl_ElectrodeType>" & strNeed - 1 & "</LogEl_ElectrodeType>"
            strOutput = strOutput & vbCrLf & "        <LogEl_ProjectName>NONE</LogEl_ProjectName>"
            strOutput = strOutput & vbCrLf & "        <LogEl_UndersizeType>NONE</LogEl_UndersizeType>"
            ' The same value fills UndersizeX and OrbitingSizeX.
            strOutput = strOutput & vbCrLf & "        <LogEl_UndersizeX>" & strNeedZos & "</LogEl_UndersizeX>"
            strOutput = strOutput & vbCrLf & "        <LogEl_UndersizeY>-1</LogEl_UndersizeY>"
            strOutput = strOutput & vbCrLf & "        <LogEl_UndersizeZ>-1</LogEl_UndersizeZ>"
            strOutput = strOutput & vbCrLf & "        <LogEl_OrbitingSizeX>" & strNeedZos & "</LogEl_OrbitingSizeX>"
            strOutput = strOutput & vbCrLf & "        <LogEl_OrbitingSizeY>-1</LogEl_OrbitingSizeY>"
            strOutput = strOutput & vbCrLf & "        <LogEl_Startable>1</LogEl_Startable>"
            strOutput = strOutput & vbCrLf & "        <LogEl_CreatedBy>VISI-Series</LogEl_CreatedBy>"
            strOutput = strOutput & vbCrLf & "        <LogEl_CreatedAt>-1</LogEl_CreatedAt>"
            strOutput = strOutput & vbCrLf & "        <LogEl_Polarity>-1</LogEl_Polarity>"
            strOutput = strOutput & vbCrLf & "        <LogEl_StartCode>-1</LogEl_StartCode>"
            strOutput = strOutput & vbCrLf & "        <LogEl_IntermediateCode>-1</LogEl_IntermediateCode>"
            strOutput = strOutput & vbCrLf & "        <LogEl_EndCode>-1</LogEl_EndCode>"
            strOutput = strOutput & vbCrLf & "        <LogEl_FlushingID>-1</LogEl_FlushingID>"
            strOutput = strOutput & vbCrLf & "        <PhysEl_ID>-1</PhysEl_ID>"
            strOutput = strOutput & vbCrLf & "        <PhysEl_Name>" & strGROUPNAME & "" & strName & "</PhysEl_Name>"
            strOutput = strOutput & vbCrLf & "        <PhysEl_PHYSICALINDEX>-1</PhysEl_PHYSICALINDEX>"
            strOutput = strOutput & vbCrLf & "        <PhysEl_Startable>1</PhysEl_Startable>"
            strOutput = strOutput & vbCrLf & "        <PhysEl_OffsetPlace>-1</PhysEl_OffsetPlace>"
            strOutput = strOutput & vbCrLf & "        <PhysEl_OffsetDataX>0</PhysEl_OffsetDataX>"
            strOutput = strOutput & vbCrLf & "        <PhysEl_OffsetDataY>0</PhysEl_OffsetDataY>"
            strOutput = strOutput & vbCrLf & "        <PhysEl_OffsetDataZ>0</PhysEl_OffsetDataZ>"
            strOutput = strOutput & vbCrLf & "        <PhysEl_OffsetDataC>0</PhysEl_OffsetDataC>"
            strOutput = strOutput & vbCrLf & "        <LogWP_ID>-1</LogWP_ID>"
            ' Both workpiece names are PIECENAME with "-E" appended.
            strOutput = strOutput & vbCrLf & "        <LogWP_Name>" & strPIECENAME & "-E</LogWP_Name>"
            strOutput = strOutput & vbCrLf & "        <LogWP_Description>" & strPIECEREMARK & "</LogWP_Description>"
            strOutput = strOutput & vbCrLf & "        <LogWP_Startable>1</LogWP_Startable>"
            strOutput = strOutput & vbCrLf & "        <LogWP_MaterialID>-1</LogWP_MaterialID>"
            strOutput = strOutput & vbCrLf & "        <LogWP_MaterialName>" & strPIECEMATERIAL & "</LogWP_MaterialName>"
            strOutput = strOutput & vbCrLf & "        <LogWP_ZeroPointX>-1</LogWP_ZeroPointX>"
            strOutput = strOutput & vbCrLf & "        <LogWP_ZeroPointY>-1</LogWP_ZeroPointY>"
            strOutput = strOutput & vbCrLf & "        <LogWP_ZeroPointZ>-1</LogWP_ZeroPointZ>"
            strOutput = strOutput & vbCrLf & "        <LogWP_ZeroPointC>-1</LogWP_ZeroPointC>"
            strOutput = strOutput & vbCrLf & "        <LogWP_DrawingZeroPointX>-1</LogWP_DrawingZeroPointX>"
            strOutput = strOutput & vbCrLf & "        <LogWP_DrawingZeroPointY>-1</LogWP_DrawingZeroPointY>"
            strOutput = strOutput & vbCrLf & "        <LogWP_DrawingZeroPointZ>-1</LogWP_DrawingZeroPointZ>"
            strOutput = strOutput & vbCrLf & "        <LogWP_DrawingDimensionsX>" & strPIECE_X_SIZE & "</LogWP_DrawingDimensionsX>"
            strOutput = strOutput & vbCrLf & "        <LogWP_DrawingDimensionsY>" & strPIECE_Y_SIZE & "</LogWP_DrawingDimensionsY>"
            strOutput = strOutput & vbCrLf & "        <LogWP_DrawingDimensionsZ>" & strPIECE_Z_SIZE & "</LogWP_DrawingDimensionsZ>"
            strOutput = strOutput & vbCrLf & "        <LogWP_ReferenceSystem>-1</LogWP_ReferenceSystem>"
            strOutput = strOutput & vbCrLf & "        <LogWP_TankLevel>-1</LogWP_TankLevel>"
            strOutput = strOutput & vbCrLf & "        <LogWP_RetractionDistanceX>-1</LogWP_RetractionDistanceX>"
            strOutput = strOutput & vbCrLf & "        <LogWP_RetractionDistanceY>-1</LogWP_RetractionDistanceY>"
            strOutput = strOutput & vbCrLf & "        <LogWP_RetractionDistanceZ>" & strRETRACTDISTANCE & "</LogWP_RetractionDistanceZ>"
            strOutput = strOutput & vbCrLf & "        <LogWP_AxisSequence>-1</LogWP_AxisSequence>"
            strOutput = strOutput & vbCrLf & "        <LogWP_SequenceNumber>-1</LogWP_SequenceNumber>"
            strOutput = strOutput & vbCrLf & "        <PhysWP_ID>-1</PhysWP_ID>"
            strOutput = strOutput & vbCrLf & "        <PhysWP_Name>" & strPIECENAME & "-E</PhysWP_Name>"
            strOutput = strOutput & vbCrLf & "        <PhysWP_PHYSICALINDEX>-1</PhysWP_PHYSICALINDEX>"
            strOutput = strOutput & vbCrLf & "        <PhysWP_Startable>1</PhysWP_Startable>"
            strOutput = strOutput & vbCrLf & "        <PhysWP_OffsetNumber>-1</PhysWP_OffsetNumber>"
            strOutput = strOutput & vbCrLf & "        <PhysWP_OffsetX>0</PhysWP_OffsetX>"
            strOutput = strOutput & vbCrLf & "        <PhysWP_OffsetY>0</PhysWP_OffsetY>"
            strOutput = strOutput & vbCrLf & "        <PhysWP_OffsetZ>0</PhysWP_OffsetZ>"
            strOutput = strOutput & vbCrLf & "        <PhysWP_OffsetC>0</PhysWP_OffsetC>"
            strOutput = strOutput & vbCrLf & "        <PhysWP_HolderID>-1</PhysWP_HolderID>"
            strOutput = strOutput & vbCrLf & "        <PhysWP_SequenceNumber>-1</PhysWP_SequenceNumber>"
            strOutput = strOutput & vbCrLf & "    </WorkstepSpark>"

        Next
        ' Mid from position 3 drops the leading vbCrLf, which is two characters long.
        strOutput = Mid(strOutput, 3)
        ' Commas in the assembled text become dots first, and then § becomes a comma, so § is the
        ' way to keep a literal comma: "12,5" gives "12.5" and "A§B" gives "A,B". Swapping these
        ' two steps would turn the § commas into dots as well.
        strOutput = Replace(strOutput, ",", ".") 'Wenn Float Parse von XML notwendig ist
        strOutput = Replace(strOutput, "§", ",") 'Wenn keine float Pars notwendig

        Return strOutput
    End Function

End Class
