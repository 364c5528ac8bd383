Imports System.Xml.Linq
Imports System.Xml.Serialization
Imports EDM_Datenmodell
Imports EDM_PostProcessoren

Public Class OpsExeronTests

    ''' <summary>
    ''' With the two parsed electrodes, the OPS program writes one workpiece block per position. It
    ''' numbers the physical electrodes of each position from 1 (E1-R-0 and E1-R-1, then E2-F-0
    ''' again as 1) and gives each one its undersize.
    ''' </summary>
    <Fact>
    Public Sub OpsSchreibtJePositionWerkstueckElektrodenUndTechnologie()
        Dim ordner = NeuerOrdner()

        Dim dateien = Exportiere(GetType(ops_pp), LeseElektroden(), Path.Combine(ordner, "Job1.ing"))

        Dim zeilen = File.ReadAllLines(dateien.Single().FullName).Select(Function(z) z.Trim()).ToList()
        Assert.Equal(2, zeilen.Where(Function(z) z = "Workpiece:Platte1").Count())
        Assert.Contains("DX=50 DY=40 DZ=-12", zeilen)
        Assert.Contains("DZ=0", zeilen)
        Assert.Contains("1.Electrode:E1-R-0  1.Undersize=0.3", zeilen)
        Assert.Contains("2.Electrode:E1-R-1  2.Undersize=0.3", zeilen)
        Assert.Contains("1.Electrode:E2-F-0  1.Undersize=0.05", zeilen)
        Assert.Contains("EdmSurfaceVdi=18", zeilen)
        ' No SB= is expected because LeseElektroden turns fuenfAchsenJaNein off and no angle has
        ' been set.
        Assert.DoesNotContain(zeilen, Function(z) z.Contains("SB="))
    End Sub

    <Fact>
    Public Sub MultiaxesWinkelDerArbeitsebeneStehtImOpsProgramm()
        Dim daten = LeseElektroden()
        ' The Z axis of WP1 leans 30 degrees about Y: Atan2(0.5, 0.8660254) * 180 / π rounds to
        ' 30.000. The parsed workpiece refers to WP1, and WP0 is never matched.
        Dim xml = "<ArrayOfMyWorkPlane><MyWorkPlane><Name>WP0</Name><ZAchseZ>1</ZAchseZ></MyWorkPlane>" &
                  "<MyWorkPlane><Name>WP1</Name><ZAchseX>0.5</ZAchseX><ZAchseZ>0.8660254</ZAchseZ></MyWorkPlane></ArrayOfMyWorkPlane>"
        Dim ebenen = CType(New XmlSerializer(GetType(List(Of MyWorkPlane))).Deserialize(New StringReader(xml)), List(Of MyWorkPlane))

        ' berechnenDerWinkel also turns fuenfAchsenJaNein on before the export runs.
        berechnenDerWinkel(daten.myWerkstueckNeutralListe, ebenen)
        Dim dateien = Exportiere(GetType(ops_pp), daten, Path.Combine(NeuerOrdner(), "Job1.ing"))

        Assert.Equal(30.0F, daten.myWerkstueckNeutralListe(0).winkelA, 3)
        Assert.Contains("SB=30", File.ReadAllText(dateien.Single().FullName))
    End Sub

    ''' <summary>
    ''' Exeron writes one WorkstepSpark per physical electrode, so E1 appears twice; the UID joins
    ''' the job name and the electrode name.
    ''' </summary>
    <Fact>
    Public Sub ExeronSchreibtEinenArbeitsschrittJePhysischeElektrode()
        Dim datei = Path.Combine(NeuerOrdner(), "Job1.xml")

        Exportiere(GetType(exeron_pp), LeseElektroden(), datei)

        Dim ns As XNamespace = "http://www.tempuri.org/DataSetWSP.xsd"
        Dim schritte = XDocument.Load(datei).Root.Elements(ns + "WorkstepSpark").ToList()
        Assert.Equal({"Job1-E1", "Job1-E1", "Job1-E2"}, schritte.Select(Function(s) s.Element(ns + "WorkstepSpark_UID").Value))
        Assert.Equal({"0.3", "0.3", "0.05"}, schritte.Select(Function(s) s.Element(ns + "LogEl_UndersizeX").Value))
        ' E2's position is written in millimetres with four decimals.
        Assert.Equal({"150.0000", "60.0000"}, {schritte(2).Element(ns + "WorkstepSpark_PosX").Value, schritte(2).Element(ns + "WorkstepSpark_PosY").Value})
        Assert.Equal("30", schritte(0).Element(ns + "Fam_TargetRoughness").Value)
    End Sub

    ''' <summary>
    ''' An empty file name makes every writer return an empty list.
    ''' </summary>
    <Theory>
    <InlineData(GetType(agie_pp_HMI))>
    <InlineData(GetType(agie_pp_DPControl_V745))>
    <InlineData(GetType(agie_pp_DPControl_V700V2))>
    <InlineData(GetType(agie_vision2_pp))>
    <InlineData(GetType(agie_visionOs2_pp))>
    <InlineData(GetType(ops_pp))>
    <InlineData(GetType(exeron_pp))>
    Public Sub OhneDateinamenWirdNichtsGeschrieben(ByVal typ As Type)
        Assert.Empty(Exportiere(typ, LeseElektroden(), ""))
    End Sub

End Class
