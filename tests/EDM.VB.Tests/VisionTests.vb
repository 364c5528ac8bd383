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

End Class
