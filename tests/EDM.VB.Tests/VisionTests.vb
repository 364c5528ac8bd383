Imports EDM_PostProcessoren

''' <summary>
''' Vision 2 and Vision OS 2: a job script, one electrode family (SFR/SFU) per electrode name and
''' the import script, all beside the chosen file.
''' </summary>
Public Class VisionTests

    <Theory>
    <InlineData(GetType(agie_vision2_pp))>
    <InlineData(GetType(agie_visionOs2_pp))>
    Public Sub SkripteUndFamilienWerdenGeschrieben(ByVal typ As Type)
        Dim ordner = NeuerOrdner()

        Dim dateien = Exportiere(typ, LeseElektroden(), Path.Combine(ordner, "Job1.sbc"))

        Assert.Equal({"Job1.SBL", "Ele01.SFR", "Ele01.SFU", "Ele02.SFR", "Ele02.SFU", "Job1.SBR", "Job1.SCR", "Job1.SCS"}, dateien.Select(Function(d) d.Name))
        Assert.All(dateien, Sub(d) Assert.True(d.Exists And d.DirectoryName = ordner))
        Assert.Contains(".LONGNAME E2;", File.ReadAllText(Path.Combine(ordner, "Ele02.SFR")))
        Assert.Contains("IDVU_SOTTOMISURA, ""0.3""", File.ReadAllText(Path.Combine(ordner, "Ele01.SFU")))
        Assert.Contains("IDVU_SOTTOMISURA, ""0.05""", File.ReadAllText(Path.Combine(ordner, "Ele02.SFU")))
        Dim skript = File.ReadAllText(Path.Combine(ordner, "Job1.SBL"))
        Assert.Contains("arbname=""E1:1""", skript)
        Assert.Contains("ID_POSX, ""150""", skript)
        Assert.Matches("WDef1\s+Pos1_E1\s+Pos1_E2\s+ok = JE_GenerateImps", skript)
        Assert.Contains("LP_Create(FAMILY,""E1""", File.ReadAllText(Path.Combine(ordner, "Job1.SCS")))
    End Sub

    <Theory>
    <InlineData(GetType(agie_vision2_pp))>
    <InlineData(GetType(agie_visionOs2_pp))>
    Public Sub NurPolierteElektrodeFremdesMaterialUndRaWertUnterDeutscherKultur(ByVal typ As Type)
        Dim daten = LeseElektroden()
        Dim e1 = daten.myElektrodenNeutralListe(0)
        e1.Material = "Messing"
        e1.WorkTyp.schruppQualität = "Ra0.8"
        daten.myElektrodenNeutralListe(0) = e1
        Dim e2 = daten.myElektrodenNeutralListe(1)
        e2.WorkTyp.AnzahlschlichtElektroden = 0
        e2.WorkTyp.AnzahlPolishElektroden = 1
        daten.myElektrodenNeutralListe(1) = e2
        Dim ordner = NeuerOrdner()
        ExportiereUnterDeutscherKultur(typ, daten, Path.Combine(ordner, "Job1.sbc"))

        Dim skript = File.ReadAllText(Path.Combine(ordner, "Job1.SBL"))
        ' no position Sub is written for E2, so Sub Main must not call one
        Assert.DoesNotContain("Pos1_E2", skript)
        ' Ra0.8 is read with its point, not as 8
        Assert.DoesNotContain("""8,F,F", skript)
        ' a material missing from the list falls back to the first entry
        Assert.Contains("IDVU_MATERIALE, ""0001""", File.ReadAllText(Path.Combine(ordner, "Ele01.SFU")))
    End Sub

End Class
