''' <summary>
''' Holds the plain data types that the parser fills from an XML export: electrodes, workpiece,
''' project, groups and sets. The types are mostly value structures, so assigning one copies all of
''' its fields, nested coordinates included. ElektrodenDaten ties the others together. It embeds
''' Typ, Untermass, Winkel, Absatz, ElektrodenSet and several Koordinaten, and the parser builds one
''' per electrode node. Werkstueck is the only reference type here.
''' </summary>
Public Class VisiXML


    ''' <summary>
    ''' One flag, count and quality per machining stage. The parser reads a stage's count and
    ''' quality only when that stage's flag is true, so inactive stages keep a count of 0. An empty
    ''' quality later falls back to the general quality or to "99".
    ''' </summary>
    Structure Typ
        Public IsSchruppEle As Boolean
        Public AnzahlschruppElektroden As Integer
        Public schruppQualität As String

        Public IsVorschlichtEle As Boolean
        Public AnzahlvorschlichtElektroden As Integer
        Public vorschlichtQualität As String

        Public IsSchlichtEle As Boolean
        Public AnzahlschlichtElektroden As Integer
        Public schlichtQualität As String

        Public IsPolishEle As Boolean
        Public AnzahlPolishElektroden As Integer
        Public polishQualität As String

    End Structure
    ''' <summary>
    ''' Per-stage oversize values. The parser multiplies each one by the unit factor and sets it
    ''' only for stages whose flag is true.
    ''' </summary>
    Structure Untermass
        Public schruppen As Double
        Public vorschlichten As Double
        Public schlichten As Double
        Public polish As Double

    End Structure

    ''' <summary>
    ''' The parser sets only Endwinkel, converted from radians to degrees and rounded to three
    ''' decimals. Startwinkel stays 0 unless other code sets it.
    ''' </summary>
    Structure Winkel
        Public Startwinkel As Double
        Public Endwinkel As Double

    End Structure

    Structure Environment
        Public VisiXMLDatei As Boolean
        Public EingabeDatei As String
        Public AusgabeDatei As String
        Public AusgabeOrdner As String
        Public AusgabeOrdner2 As String
        Public EingangOrdner As String
        Public EinheitMulti As Double
        Public Datum As String
        Public ProgrammOrdner As String
        Public fuenfAchsenJaNein As Boolean

    End Structure

    Structure Project

        Public VisiVersion As String
        Public Author As String
        Public Kommentar As String

    End Structure

    ''' <summary>
    ''' One electrode as the parser builds it. Because this is a structure, extraction must receive
    ''' it ByRef, or the filled values would be lost on a copy.
    ''' </summary>
    Structure ElektrodenDaten
        Public Name As String
        Public Bermerkung As String
        Public Material As String
        Public note As String
        Public WorkTyp As Typ
        Public istPhysikalischeEle As Boolean
        ''' <summary>
        ''' Copied from the second process point. EndKoordinaten comes from position_x/y/z instead.
        ''' </summary>
        Public StartKoordinaten As Koordinaten
        Public EndKoordinaten As Koordinaten
        Public Koordinaten1 As Koordinaten
        Public Koordinaten2 As Koordinaten
        Public Winkel As Winkel
        Public Untermass As Untermass
        Public undersize_model As String

        Public Totalhoehe As Double
        Public MagazinNr As Integer

        Public Spuelung As String
        Public Auslenkung As String
        Public KavitaetsTiefe As Double
        Public Projektionsflaeche As Double
        Public Erodierflaeche As Double
        Public Absatz As Absatz
        Public Qualitaet As String
        Public NullpunktKoordinaten As Koordinaten
        Public Rohteilmass As Koordinaten
        Public Abstand As Double
        Public gesamtElektrodenMenge As Integer
        Public Jobkennung As String
        Public CavityTyp As Boolean
        Public EleSet As ElektrodenSet


        Public Familie As String
        Public FamilieNum As Integer
        Public StartwertPoints As Int16
        Public StartwertTools As Int16
        Public ShapeNummer As Int16
        Public ProzessRichtung As Integer

        ''' <summary>
        ''' Sums the finishing, roughing and semi-finishing counts, leaving out the polish count.
        ''' CShort throws an OverflowException if the sum exceeds 32767.
        ''' </summary>
        Public Function getGesamtAnzahlElektroden() As Int16
            Return CShort(WorkTyp.AnzahlschlichtElektroden + WorkTyp.AnzahlschruppElektroden + WorkTyp.AnzahlvorschlichtElektroden)
        End Function


        ''' <summary>
        ''' Returns Name, so formatting the value as text shows the electrode name.
        ''' </summary>
        Public Overrides Function toString() As String
            Return Name
        End Function
    End Structure

    Class Werkstueck
        Public Name As String
        Public Material As String
        Public Bemerkung As String
        Public Koordinaten1 As Koordinaten
        Public Koordinaten2 As Koordinaten
        Public Arbeitsebene As String
        Public winkelA As Single

        Public Sub setWinkel(ByVal winkel As Single)
            Me.winkelA = winkel
        End Sub

    End Class

    Structure ElektrodenSet
        Public Name As String
        Public SetNummer As Integer
        Public AnzahlElektroden_im_Set As Integer

        Public Overrides Function toString() As String
            Return Name
        End Function
    End Structure


    Structure Absatz
        Public Aktive As Boolean
        Public Radius As Double
        Public XWert As Double
        Public YWert As Double
        Public ZWert As Double

    End Structure

    Structure Gruppe

        Public Name As String
        Public GruppenNummer As Integer

    End Structure

    ''' <summary>
    ''' A value type. Assigning it, as the parser does from a process point to StartKoordinaten,
    ''' copies X, Y and Z.
    ''' </summary>
    Structure Koordinaten
        Public X As Double
        Public Y As Double
        Public Z As Double

    End Structure

End Class
