' Writes one OPS job file with the .ing extension from a list of electrodes and workpieces, using
' number formats and counters taken from the OPS configuration. exportierePP builds the output
' path and opens a single StreamWriter. For each electrode it calls the workpiece writer and one
' of the two position writers, then appends electrode lines and an EdmTechnology block to the same
' stream. All helpers write through the writer passed in, so the file's line order is the call
' order inside the loop. The configuration is read at the start of each export, before any of its
' values are used.
Imports System.IO
Imports EDM_Datenmodell.VisiXML
Imports EDM_Datenmodell

''' <summary>
''' füert die Postprozessor funktionen für OPS aus 
''' </summary>
Public Class ops_pp
    Implements EDM_PP

    'globale Parameter ( nur in diesem File )
    Private listMyWorkplanes As List(Of MyWorkPlane)
    ''' <summary>
    ''' Shared by every ToString call in the class; a freshly constructed NumberFormatInfo is
    ''' culture-independent, so numbers are written with a point as decimal separator whatever the
    ''' machine's regional settings.
    ''' </summary>
    Private nbfi As System.Globalization.NumberFormatInfo

    Sub New()
        nbfi = New System.Globalization.NumberFormatInfo
        nbfi.CurrencyDecimalSeparator = "." ' Punkt als Dezimal Trenner festlegen
    End Sub

    ''' <summary>
    ''' Returns a list holding the one written file, or an empty list when filename is Nothing or
    ''' empty; the name passed in only supplies the folder and base name for the .ing file.
    ''' </summary>
    Public Function exportierePP(elektrodenListe As List(Of ElektrodenDaten), myWerkstueckNeutralListe As List(Of Werkstueck), filename As String) As List(Of System.IO.FileInfo) Implements EDM_PP.exportierePP
        Me.listMyWorkplanes = New List(Of MyWorkPlane)
        Dim myfileinfo As New List(Of FileInfo)

        ' Loads the static OPS settings (name prefix, counters, name suffixes, material number,
        ' priority) that the rest of the method reads.
        edmLink_Configuration.ConfigReaderWirterEdmLink.readConfig(GetType(edmLink_Configuration.globalConfigOps))
        Dim sw As IO.StreamWriter
        Dim part_1 As String = edmLink_Configuration.globalConfigOps.NamenZusatzAnfang

        ' In Visual Basic a Nothing string compares equal to an empty string, so both cases skip
        ' the export.
        If (filename <> Nothing) Then
            Dim s As String = System.IO.Path.GetFileNameWithoutExtension(filename)
            Dim pfad As String = System.IO.Path.GetDirectoryName(filename)

            Dim type As String = ".ing"
            ' Example: filename C:\jobs\teil.xml with prefix P_ gives C:\jobs\P_teil.ing; an
            ' existing file at that path is overwritten by the StreamWriter.
            Dim NEwfile As String = pfad + "\" + part_1 + s + type

            ' These shared settings receive the full path of the new file as AusgabeOrdner and its
            ' name without extension as AusgabeDatei.
            Functions.myEnvrionment.AusgabeOrdner = NEwfile
            Functions.myEnvrionment.AusgabeDatei = System.IO.Path.GetFileNameWithoutExtension(NEwfile)
            ' Opened before the Try, so if creating the file fails there is nothing to close and
            ' the exception leaves the method.
            sw = New IO.StreamWriter(NEwfile)
            Try
            ' Passed as the workpiece index and never changed in the loop, so every block uses
            ' index 0 of myWerkstueckNeutralListe; that list needs at least one entry whenever
            ' electrodes exist.
            Dim ElektrodenCount As Integer = 0
            Dim ElektrodenNummer As Integer = edmLink_Configuration.globalConfigOps.ZaehlerFuerElektrode
            Dim DBID As Integer = edmLink_Configuration.globalConfigOps.ZaehlerFuerElektrodenDB
            Dim nameSchruppZusatz As String = edmLink_Configuration.globalConfigOps.NamenZusatzFuerEle_Schruppen
            Dim nameSchlichtenZusatz = edmLink_Configuration.globalConfigOps.NamenZusatzFuerEle_Schlichten
            Dim nameVorSchlichtZusatz = edmLink_Configuration.globalConfigOps.NamenZusatzFuerEle_VorSchlichten
            Dim namePoliernZusatz = edmLink_Configuration.globalConfigOps.NamenZusatzFuerEle_Polieren
            For i As Integer = 0 To elektrodenListe.Count - 1
                ' Declared inside the loop, so each electrode's line numbers start again at the
                ' configured DBID, and the suffix number of each of the four categories starts
                ' again at the configured ElektrodenNummer.
                Dim lfdNummer As Integer = DBID
                Dim ElektrodenNummerVorSchlichten = ElektrodenNummer
                Dim ElektrodenNummerSchruppen = ElektrodenNummer
                Dim ElektrodenNummerSchlichten = ElektrodenNummer
                Dim ElektrodenNummerPolieren = ElektrodenNummer
                erzeugeWerkstueckOPS(ElektrodenCount, myWerkstueckNeutralListe(ElektrodenCount), sw)
                ' Direction 0 writes the single-direction position, 1 and 2 both write the oblique
                ' start and target, and any other value writes no position lines.
                If elektrodenListe(i).ProzessRichtung = 0 Then
                    erzeugePositionenOPSeineRichtung(ElektrodenCount, elektrodenListe(i), myWerkstueckNeutralListe(0), sw)
                ElseIf elektrodenListe(i).ProzessRichtung = 1 Then
                    erzeugePositionenOpsSchraeg(ElektrodenCount, elektrodenListe(i), myWerkstueckNeutralListe(0), sw)
                ElseIf elektrodenListe(i).ProzessRichtung = 2 Then
                    erzeugePositionenOpsSchraeg(ElektrodenCount, elektrodenListe(i), myWerkstueckNeutralListe(0), sw)
                End If

                'if schruppelektroden > 0
                If elektrodenListe(i).WorkTyp.AnzahlschruppElektroden > 0 Then
                    For z As Integer = 1 To elektrodenListe(i).WorkTyp.AnzahlschruppElektroden
                        'erzeuge elektroden scheruppe ,schlichte ,votschlichte ,polieren
                        sw.WriteLine(lfdNummer.ToString(nbfi) & ".Electrode:" & Replace(elektrodenListe(i).Name, " ", "-") & nameSchruppZusatz & ElektrodenNummerSchruppen.ToString(nbfi) & "  " & lfdNummer.ToString(nbfi) & ".Undersize=" & Math.Abs(elektrodenListe(i).Untermass.schruppen).ToString(nbfi))
                        lfdNummer = lfdNummer + 1
                        ElektrodenNummerSchruppen = ElektrodenNummerSchruppen + 1
                    Next
                End If
                If elektrodenListe(i).WorkTyp.AnzahlvorschlichtElektroden > 0 Then
                    For z As Integer = 1 To elektrodenListe(i).WorkTyp.AnzahlvorschlichtElektroden
                        sw.WriteLine(lfdNummer.ToString(nbfi) & ".Electrode:" & Replace(elektrodenListe(i).Name, " ", "-") & nameVorSchlichtZusatz & ElektrodenNummerVorSchlichten.ToString(nbfi) & "  " & lfdNummer.ToString(nbfi) & ".Undersize=" & Math.Abs(elektrodenListe(i).Untermass.vorschlichten).ToString(nbfi))
                        lfdNummer = lfdNummer + 1
                        ElektrodenNummerVorSchlichten = ElektrodenNummerVorSchlichten + 1
                    Next
                End If
                If elektrodenListe(i).WorkTyp.AnzahlschlichtElektroden > 0 Then
                    For z As Integer = 1 To elektrodenListe(i).WorkTyp.AnzahlschlichtElektroden
                        sw.WriteLine(lfdNummer.ToString(nbfi) & ".Electrode:" & Replace(elektrodenListe(i).Name, " ", "-") & nameSchlichtenZusatz & ElektrodenNummerSchlichten.ToString(nbfi) & "  " & lfdNummer.ToString(nbfi) & ".Undersize=" & Math.Abs(elektrodenListe(i).Untermass.schlichten).ToString(nbfi))
                        lfdNummer = lfdNummer + 1
                        ElektrodenNummerSchlichten = ElektrodenNummerSchlichten + 1
                    Next
                End If
                If elektrodenListe(i).WorkTyp.AnzahlPolishElektroden > 0 Then
                    For z As Integer = 1 To elektrodenListe(i).WorkTyp.AnzahlPolishElektroden
                        sw.WriteLine(lfdNummer.ToString(nbfi) & ".Electrode:" & Replace(elektrodenListe(i).Name, " ", "-") & namePoliernZusatz & ElektrodenNummerPolieren.ToString(nbfi) & "  " & lfdNummer.ToString(nbfi) & ".Undersize=" & Math.Abs(elektrodenListe(i).Untermass.polish).ToString(nbfi))
                        lfdNummer = lfdNummer + 1
                        ElektrodenNummerPolieren = ElektrodenNummerPolieren + 1
                    Next
                End If

                ' Written on its own line, without number formatting, between the electrode lines
                ' and the technology block.
                sw.WriteLine(elektrodenListe(i).Auslenkung)
                'Erzeugung des Technology

                Dim myMaterialliste As New List(Of String)
                ' Workpiece materials by index 0 to 8; used only in the range check below.
                myMaterialliste.Add("Stahl")
                myMaterialliste.Add("Aluminium")
                myMaterialliste.Add("Ampcoloy940")
                myMaterialliste.Add("Hartmetall")
                myMaterialliste.Add("Kupfer")
                myMaterialliste.Add("Titan")
                myMaterialliste.Add("Inconnel")
                myMaterialliste.Add("Ampco18")
                myMaterialliste.Add("Moldmax")
                Dim myMaterialElektrodenliste As New List(Of String)
                ' Electrode materials whose position, 0 to 4, is written as EdmElMaterial.
                myMaterialElektrodenliste.Add("Kupfer")
                myMaterialElektrodenliste.Add("Graphit standard")
                myMaterialElektrodenliste.Add("Graphit grob")
                myMaterialElektrodenliste.Add("Graphit fein")
                myMaterialElektrodenliste.Add("Wolfram Kupfer")

                Dim EDm_WP_Material As String = ""
                EDm_WP_Material = myWerkstueckNeutralListe(0).Material
                ' Throws when the workpiece material text is not an integer or not an index 0 to 8
                ' of the list above. That ends the export after the Finally closes the file;
                ' otherwise the material text itself is written unchanged.
                Call myMaterialliste(Integer.Parse(myWerkstueckNeutralListe(0).Material, nbfi)).ToString(nbfi)
                ' IndexOf needs the exact, case-sensitive name; for example Graphit fein gives 3,
                ' and a name not in the list falls back to the configured ElektrodenMaterialNr.
                Dim EDM_EI_Material As String = CStr(myMaterialElektrodenliste.IndexOf(elektrodenListe(i).Material))
                If myMaterialElektrodenliste.IndexOf(elektrodenListe(i).Material) = -1 Then
                    EDM_EI_Material = edmLink_Configuration.globalConfigOps.ElektrodenMaterialNr.ToString(nbfi)
                End If

                Dim EDM_Oberflächengüte As String
                sw.WriteLine("EdmTechnology:" & Replace(elektrodenListe(i).Name, " ", "-"))
                sw.WriteLine("  EdmWpMaterial=" & EDm_WP_Material)

                ' Stays without a value when all four electrode counts are zero.
                EDM_Oberflächengüte = "  EdmSurfaceVdi="

                ' The checks run from roughing to polishing and each one overwrites the previous
                ' value, so the last category with a count above zero wins; the VDI text is
                ' removed, turning VDI24 into 24.
                If elektrodenListe(i).WorkTyp.AnzahlschruppElektroden > 0 Then
                    EDM_Oberflächengüte = "  EdmSurfaceVdi=" & Replace(elektrodenListe(i).WorkTyp.schruppQualität, "VDI", "")
                End If

                If elektrodenListe(i).WorkTyp.AnzahlvorschlichtElektroden > 0 Then
                    EDM_Oberflächengüte = "  EdmSurfaceVdi=" & Replace(elektrodenListe(i).WorkTyp.vorschlichtQualität, "VDI", "")
                End If

                If elektrodenListe(i).WorkTyp.AnzahlschlichtElektroden > 0 Then
                    EDM_Oberflächengüte = "  EdmSurfaceVdi=" & Replace(elektrodenListe(i).WorkTyp.schlichtQualität, "VDI", "")
                End If

                If elektrodenListe(i).WorkTyp.AnzahlPolishElektroden > 0 Then
                    EDM_Oberflächengüte = "  EdmSurfaceVdi=" & Replace(elektrodenListe(i).WorkTyp.polishQualität, "VDI", "")
                End If

                sw.WriteLine(EDM_Oberflächengüte)

                sw.WriteLine("  EdmElMaterial=" & EDM_EI_Material)
                sw.WriteLine("  EdmElGeometry=0")
                sw.WriteLine("  EdmFrontArea=" & elektrodenListe(i).Projektionsflaeche.ToString(nbfi))
                sw.WriteLine("  EdmElMaxArea=" & elektrodenListe(i).Erodierflaeche.ToString(nbfi))
                sw.WriteLine("  EdmDepth=" & elektrodenListe(i).KavitaetsTiefe.ToString(nbfi))
                sw.WriteLine("  EdmPriority=" & edmLink_Configuration.globalConfigOps.EdmPriority)
                ' The technology block numbers its undersizes from 1, independent of DBID, in the
                ' same category order as the electrode lines above, so entry k here matches the
                ' k-th electrode line.
                lfdNummer = 1
                ElektrodenNummerVorSchlichten = 1
                ElektrodenNummerSchruppen = 1
                ElektrodenNummerSchlichten = 1
                ElektrodenNummerPolieren = 1

                If elektrodenListe(i).WorkTyp.AnzahlschruppElektroden > 0 Then
                    For z As Integer = 1 To elektrodenListe(i).WorkTyp.AnzahlschruppElektroden
                        sw.WriteLine("  " & lfdNummer.ToString(nbfi) & ".EdmElUndersize=" & Math.Abs(elektrodenListe(i).Untermass.schruppen).ToString(nbfi))
                        lfdNummer = lfdNummer + 1
                    Next
                End If
                If elektrodenListe(i).WorkTyp.AnzahlvorschlichtElektroden > 0 Then
                    For z As Integer = 1 To elektrodenListe(i).WorkTyp.AnzahlvorschlichtElektroden
                        sw.WriteLine("  " & lfdNummer.ToString(nbfi) & ".EdmElUndersize=" & Math.Abs(elektrodenListe(i).Untermass.vorschlichten).ToString(nbfi))
                        lfdNummer = lfdNummer + 1
                    Next
                End If
                If elektrodenListe(i).WorkTyp.AnzahlschlichtElektroden > 0 Then
                    For z As Integer = 1 To elektrodenListe(i).WorkTyp.AnzahlschlichtElektroden
                        sw.WriteLine("  " & lfdNummer.ToString(nbfi) & ".EdmElUndersize=" & Math.Abs(elektrodenListe(i).Untermass.schlichten).ToString(nbfi))
                        lfdNummer = lfdNummer + 1
                    Next
                End If
                If elektrodenListe(i).WorkTyp.AnzahlPolishElektroden > 0 Then
                    For z As Integer = 1 To elektrodenListe(i).WorkTyp.AnzahlPolishElektroden
                        sw.WriteLine("  " & lfdNummer.ToString(nbfi) & ".EdmElUndersize=" & Math.Abs(elektrodenListe(i).Untermass.polish).ToString(nbfi))
                        lfdNummer = lfdNummer + 1
                    Next
                End If
                ' Fixed values written unchanged for every electrode.
                sw.WriteLine("  EdmFlushingDetail=0")
                sw.WriteLine("  EdmElGeomSpecial=0")

                sw.WriteLine("  EdmFinishSwitching=0")
                sw.WriteLine("  EdmWpLocation=0")
                sw.WriteLine("  EdmStartBiting=0")
                ' An empty line separates this electrode's block from the next one.
                lfdNummer = 1
                sw.WriteLine("")
            Next

            Finally
                ' Runs even when writing throws, so the file handle is released; the exception
                ' still propagates and the FileInfo below is not added.
                sw.Close()
            End Try
            myfileinfo.Add(New FileInfo(NEwfile))
        End If
        Return myfileinfo
    End Function

    ''' <summary>
    ''' Writes the workpiece header line that opens each electrode's block.
    ''' </summary>
    Private Sub erzeugeWerkstueckOPS(pID As Integer, ByRef myWorkpiec As Werkstueck, ByRef sw As StreamWriter)
        sw.WriteLine("Workpiece:" & myWorkpiec.Name)
    End Sub

    ''' <summary>
    ''' Single-direction position: SX and SY come from the zero point, SZ from Koordinaten1, SC from
    ''' the end angle and DZ from the zero point's Z, each rounded to four decimals. SB, the
    ''' workpiece angle winkelA, is appended only when the five-axis flag is set; otherwise the line
    ''' ends in a space.
    ''' </summary>
    Private Sub erzeugePositionenOPSeineRichtung(pID As Integer, ByRef myPoints As ElektrodenDaten, myWkst As Werkstueck, ByRef sw As StreamWriter)
        Dim CommandStr As String = ""
        If Functions.myEnvrionment.fuenfAchsenJaNein Then CommandStr = "SB=" & Math.Round(myWkst.winkelA, 4).ToString(nbfi)
        sw.WriteLine("SX=" & Math.Round(myPoints.NullpunktKoordinaten.X, 4).ToString(nbfi) & " SY=" & Math.Round(myPoints.NullpunktKoordinaten.Y, 4).ToString(nbfi) & " SZ=" & Math.Round(myPoints.Koordinaten1.Z, 4).ToString(nbfi) & " SC=" & Math.Round(myPoints.Winkel.Endwinkel, 4).ToString(nbfi) & " " & CommandStr)
        sw.WriteLine("DZ=" & Math.Round(myPoints.NullpunktKoordinaten.Z, 4).ToString(nbfi))
    End Sub

    ''' <summary>
    ''' Oblique position: the start line takes X, Y and Z from Koordinaten1 and the target line
    ''' takes DX, DY and DZ from Koordinaten2, all rounded to four decimals, with SC and the
    ''' optional SB handled as in erzeugePositionenOPSeineRichtung.
    ''' </summary>
    Private Sub erzeugePositionenOpsSchraeg(pID As Integer, ByRef myPoints As ElektrodenDaten, myWkst As Werkstueck, ByRef sw As StreamWriter)
        Dim CommandStr As String = ""
        If Functions.myEnvrionment.fuenfAchsenJaNein Then CommandStr = "SB=" & Math.Round(myWkst.winkelA, 4).ToString(nbfi)
        sw.WriteLine("SX=" & Math.Round(myPoints.Koordinaten1.X, 4).ToString(nbfi) & " SY=" & Math.Round(myPoints.Koordinaten1.Y, 4).ToString(nbfi) & " SZ=" & Math.Round(myPoints.Koordinaten1.Z, 4).ToString(nbfi) & " SC=" & Math.Round(myPoints.Winkel.Endwinkel, 4).ToString(nbfi) & " " & CommandStr)
        sw.WriteLine("DX=" & Math.Round(myPoints.Koordinaten2.X, 4).ToString(nbfi) & " DY=" & Math.Round(myPoints.Koordinaten2.Y, 4).ToString(nbfi) & " DZ=" & Math.Round(myPoints.Koordinaten2.Z, 4).ToString(nbfi))
    End Sub


End Class
