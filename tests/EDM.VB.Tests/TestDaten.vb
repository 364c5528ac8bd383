Imports EDM_Datenmodell
Imports EDM_PostProcessoren

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Reads Daten/Elektroden.xml as the EdmLink tab does (1000 for metres, a fixed date) and hands
''' the electrodes to a program created like ElektrodenExporter creates it.
''' </summary>
Module TestDaten

    ''' <summary>
    ''' myEnvrionment is shared module state, so it is reset before each parse. EinheitMulti must be
    ''' set first because every coordinate read is multiplied by it. Shared state is also why test
    ''' parallelization is turned off.
    ''' </summary>
    Function LeseElektroden() As DatenAusVisi
        myEnvrionment.EinheitMulti = 1000
        myEnvrionment.Datum = "2026/01/02 10:00:00"
        myEnvrionment.fuenfAchsenJaNein = False
        Return New VisiXMLParser().Parse(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Daten", "Elektroden.xml"))
    End Function

    Function NeuerOrdner() As String
        ' A fresh GUID folder per call keeps files from earlier tests out of the assertions.
        Dim ordner = Path.Combine(Path.GetTempPath(), "EDM.VB.Tests", Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(ordner)
        Return ordner
    End Function

    Function Exportiere(ByVal typ As Type, ByVal daten As DatenAusVisi, ByVal dateiname As String) As List(Of FileInfo)
        ' The type must derive from EDM_PP and have a constructor without parameters.
        Dim pp = CType(Activator.CreateInstance(typ), EDM_PP)
        Return pp.exportierePP(daten.myElektrodenNeutralListe, daten.myWerkstueckNeutralListe, dateiname)
    End Function

    Function ExportiereUnterDeutscherKultur(ByVal typ As Type, ByVal daten As DatenAusVisi, ByVal dateiname As String) As List(Of FileInfo)
        Dim kultur = Threading.Thread.CurrentThread.CurrentCulture
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
        Try
            Return Exportiere(typ, daten, dateiname)
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = kultur
        End Try
    End Function

End Module
