Imports System.Xml.Linq
Imports EDM_PostProcessoren

''' <summary>
''' The three Agie job writers (HMI, DPControl 7.4, DPControl 7.0): one job file with one point per
''' electrode position, one tool per physical electrode and one shape per electrode name.
''' </summary>
Public Class AgieJobTests

    ''' <summary>
    ''' Each Agie writer gets the two parsed electrodes: E1 with two roughing electrodes at
    ''' undersize 0.3, and E2 with one finishing electrode at 0.05. Tools are numbered across the
    ''' job, so E1's tools are 1 and 2 and E2's is 3, which is why the shapes report "1-2" and "3".
    ''' </summary>
    <Theory>
    <InlineData(GetType(agie_pp_HMI))>
    <InlineData(GetType(agie_pp_DPControl_V745))>
    <InlineData(GetType(agie_pp_DPControl_V700V2))>
    Public Sub JobHatPunkteWerkzeugeUndFormen(ByVal typ As Type)
        Dim datei = Path.Combine(NeuerOrdner(), "Job1.xmlj")

        Dim dateien = Exportiere(typ, LeseElektroden(), datei)

        ' Single fails unless the writer returns exactly one file, and that file must be the
        ' chosen path.
        Assert.Equal(datei, dateien.Single().FullName)
        Dim job = XDocument.Load(datei).Root.Element("Job")
        ' The job takes its name from the file name without the .xmlj extension.
        Assert.Equal("Job1", job.Attribute("Name").Value)
        Assert.Equal("PLATTE1", job.Element("Pieces").Element("Piece").Element("Name").Value)
        Dim punkte = job.Element("Points").Elements("Point").ToList()
        Assert.Equal({"1", "2"}, punkte.Select(Function(p) p.Attribute("N").Value))
        ' E1 works along its path (direction 2), E2 from its zero point (direction 0)
        Assert.Equal({"1", "2"}, punkte.Select(Function(p) p.Element("CavityType").Value))
        Dim werkzeuge = job.Element("Tools").Elements("Tool").ToList()
        ' Each tool name joins the electrode name, the stage letter and the running tool number.
        Assert.Equal({"E1_R1", "E1_R2", "E2_F3"}, werkzeuge.Select(Function(w) w.Element("Name").Value))
        Assert.Equal({"0.3", "0.3", "0.05"}, werkzeuge.Select(Function(w) w.Element("UnderSize").Value))
        Dim formen = job.Element("Shapes").Elements("Shape").ToList()
        Assert.Equal({"1-2", "3"}, formen.Select(Function(f) f.Element("JobReportToolList").Value))
        Assert.Equal({"1", "2"}, formen.Select(Function(f) f.Element("JobReportPointList").Value))
    End Sub

    ''' <summary>
    ''' Inserting E1 again at index 1 gives the list E1, E1, E2: three positions but still only two
    ''' electrode names.
    ''' </summary>
    <Fact>
    Public Sub ElektrodeAnZweiPositionenBekommtEineFormUndSchritteJePosition()
        Dim daten = LeseElektroden()
        daten.myElektrodenNeutralListe.Insert(1, daten.myElektrodenNeutralListe(0))
        Dim datei = Path.Combine(NeuerOrdner(), "Job2.xmlj")

        Exportiere(GetType(agie_pp_DPControl_V745), daten, datei)

        Dim job = XDocument.Load(datei).Root.Element("Job")
        Assert.Equal(3, job.Element("Points").Elements("Point").Count())
        ' There are still three tools, because the two roughing electrodes of E1 and the finishing
        ' one of E2 are not repeated for the second position.
        Assert.Equal(3, job.Element("Tools").Elements("Tool").Count())
        Assert.Equal({"1-2", "3"}, job.Element("Shapes").Elements("Shape").Select(Function(f) f.Element("JobReportPointList").Value))
        ' sorted by tool: each roughing electrode of E1 visits both positions before E2's tool
        Assert.Equal({"1:1", "1:2", "2:1", "2:2", "3:3"},
                     job.Element("Steps").Elements("Step").Select(Function(s) s.Attribute("Num_Tool").Value & ":" & s.Attribute("Num_Point").Value))
    End Sub

    ''' <summary>
    ''' Each writer must group points by electrode name even when entries of one name are not next
    ''' to each other in the list, and it must write the angles of a tilted E1.
    ''' </summary>
    <Theory>
    <InlineData(GetType(agie_pp_HMI))>
    <InlineData(GetType(agie_pp_DPControl_V745))>
    <InlineData(GetType(agie_pp_DPControl_V700V2))>
    Public Sub GetrennteGleichnamigeElektrodenUndSchraegeAchse(ByVal typ As Type)
        Dim daten = LeseElektroden()
        Dim e1 = daten.myElektrodenNeutralListe(0)
        ' E1's axis leans towards -X at 45 degrees; a second E1 follows E2
        e1.Koordinaten1.X -= 22
        daten.myElektrodenNeutralListe(0) = e1
        ' After this the list reads E1, E2, E1, and both E1 entries carry the shifted X.
        daten.myElektrodenNeutralListe.Add(e1)
        Dim datei = Path.Combine(NeuerOrdner(), "Job3.xmlj")

        Exportiere(typ, daten, datei)

        Dim job = XDocument.Load(datei).Root.Element("Job")
        Dim punkte = job.Element("Points").Elements("Point").ToList()
        ' the points of E1 come first, as the shape of E1 claims points 1-2
        Assert.Equal({"1", "1", "2"}, punkte.Select(Function(p) p.Element("CavityType").Value))
        Assert.Equal({"1-2", "3"}, job.Element("Shapes").Elements("Shape").Select(Function(f) f.Element("JobReportPointList").Value))
        ' The angles are written with four decimals: 180 about X and 45 about Z for the shifted
        ' E1.
        Assert.Equal("180.0000", punkte(0).Element("AngleX").Value)
        Assert.Equal("45.0000", punkte(0).Element("AngleZ").Value)
        ' Steps are checked only where the writer emits a Steps element.
        If job.Element("Steps") IsNot Nothing Then
            Assert.Equal({"1:1", "1:2", "2:1", "2:2", "3:3"},
                         job.Element("Steps").Elements("Step").Select(Function(s) s.Attribute("Num_Tool").Value & ":" & s.Attribute("Num_Point").Value))
        End If
    End Sub

    ''' <summary>
    ''' Under de-DE a plain conversion of 60.5 would give "60,5", yet the tool length and the depth
    ''' must still be written with a point.
    ''' </summary>
    <Theory>
    <InlineData(GetType(agie_pp_HMI))>
    <InlineData(GetType(agie_pp_DPControl_V745))>
    <InlineData(GetType(agie_pp_DPControl_V700V2))>
    Public Sub ElektrodenlaengeMitPunktAuchUnterDeutscherKultur(ByVal typ As Type)
        Dim daten = LeseElektroden()
        Dim e1 = daten.myElektrodenNeutralListe(0)
        e1.Totalhoehe = 60.5
        e1.KavitaetsTiefe = 12.5
        daten.myElektrodenNeutralListe(0) = e1
        Dim datei = Path.Combine(NeuerOrdner(), "Job4.xmlj")
        ExportiereUnterDeutscherKultur(typ, daten, datei)

        Dim job = XDocument.Load(datei).Root.Element("Job")
        Dim form = job.Element("Shapes").Element("Shape")
        Assert.Equal("60.5", form.Descendants("ToolLength").First().Value)
        Assert.DoesNotContain(",", form.Descendants("EDMDepth").First().Value)
    End Sub

End Class
