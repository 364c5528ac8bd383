Imports EDM_Datenmodell

Public Class ParserTests

    ''' <summary>
    ''' Daten/Elektroden.xml holds metres, and with EinheitMulti 1000 the workpiece's Z of -50.0 and
    ''' X of 200.0 come out in millimetres.
    ''' </summary>
    <Fact>
    Public Sub ElektrodenUndWerkstueckWerdenInMillimeterGelesen()
        Dim daten = LeseElektroden()

        Assert.Equal("Form1", daten.myProjectNeutralListe.Single().VisiVersion)
        ' The set counts both electrodes of the file.
        Assert.Equal(2, daten.myElektrodeSetNeutralListe.Single().AnzahlElektroden_im_Set)
        Dim werkstueck = daten.myWerkstueckNeutralListe.Single()
        Assert.Equal("WP1", werkstueck.Arbeitsebene)
        Assert.Equal(-50.0, werkstueck.Koordinaten1.Z, 6)
        Assert.Equal(200.0, werkstueck.Koordinaten2.X, 6)

        Dim e1 = daten.myElektrodenNeutralListe(0)
        Dim e2 = daten.myElektrodenNeutralListe(1)
        Assert.Equal({"E1", "E2"}, daten.myElektrodenNeutralListe.Select(Function(e) e.Name))
        Assert.Equal(2, e1.WorkTyp.AnzahlschruppElektroden)
        Assert.Equal(0.3, e1.Untermass.schruppen, 6)
        Assert.Equal(0, e1.WorkTyp.AnzahlschlichtElektroden)
        Assert.Equal(1, e2.WorkTyp.AnzahlschlichtElektroden)
        Assert.Equal(0.05, e2.Untermass.schlichten, 6)
        Assert.Equal(90.0, e1.Winkel.Endwinkel)
        Assert.Equal(200.0, e1.Projektionsflaeche, 6)
        Assert.Equal(10.0, e1.Koordinaten1.Z, 6)
        Assert.Equal(-12.0, e1.StartKoordinaten.Z, 6)
        ' Abstand 22 equals the gap between StartKoordinaten.Z -12 and Koordinaten1.Z 10.
        Assert.Equal(22.0, e1.Abstand, 6)
        ' a stage's quality falls back to the electrode's, then to "99"
        Assert.Equal("VDI18", e2.WorkTyp.schruppQualität)
        Assert.Equal("99", e1.WorkTyp.schlichtQualität)
    End Sub

    ''' <summary>
    ''' Renaming bboxmax leaves the workpiece without its upper box corner. The parser must then
    ''' throw an Exception of exactly that type, with this message.
    ''' </summary>
    <Fact>
    Public Sub WerkstueckOhneBoundingBoxWirdAbgewiesen()
        Dim datei = Path.Combine(NeuerOrdner(), "ohneBox.xml")
        File.WriteAllText(datei, File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Daten", "Elektroden.xml")).Replace("bboxmax", "bbox_max"))

        ' Call is needed to invoke Parse on a New expression inside a Sub lambda.
        Dim ex = Assert.Throws(Of Exception)(Sub() Call New VisiXMLParser().Parse(datei))
        Assert.Equal("Werkstück in Xml fehlerhaft, bitte überprüfen!", ex.Message)
    End Sub

    ''' <summary>
    ''' Removing the create_heel field must not drop the electrode; with the field missing, Absatz
    ''' stays inactive.
    ''' </summary>
    <Fact>
    Public Sub ElektrodeOhneAbsatzfeldWirdOhneAbsatzGelesen()
        Dim datei = Path.Combine(NeuerOrdner(), "ohneAbsatz.xml")
        File.WriteAllText(datei, File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Daten", "Elektroden.xml")).Replace("<V_PAR name=""create_heel"">0</V_PAR>", ""))

        Dim daten = New VisiXMLParser().Parse(datei)

        Assert.Equal(2, daten.myElektrodenNeutralListe.Count)
        Assert.False(daten.myElektrodenNeutralListe(0).Absatz.Aktive)
    End Sub

End Class
