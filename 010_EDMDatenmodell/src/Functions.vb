Imports System.Globalization
Imports System.Xml

''' <summary>
''' State and helpers shared by the parser, the EDM programs and the EdmLink tab. The tab fills
''' myEnvrionment, the programs use the counters as running numbers while they write a job.
''' </summary>
Public Module Functions

    Public myEnvrionment As VisiXML.Environment

    Public zaehlerfuerEleMenge As Integer
    Public zaehlerfuerShaps As Integer
    Public zaehlerfuerPoints As Integer
    Public zaehlerfuerShapstool As Integer
    Public zaehlerfuerShapspoint As Integer

    ''' <summary>
    ''' Values of ElektrodenDaten.ProzessRichtung: 0 works from the zero point, 2 along the path
    ''' from Koordinaten1 to Koordinaten2.
    ''' </summary>
    Public Enum ProzessRichtung_Enum
        prGegenSpülstrom = 0
        prImSpülstrom = 2
    End Enum

    ''' <summary>
    ''' Text of the V_PAR child of node whose name attribute is name, or "" if there is none.
    ''' </summary>
    Public Function extrahiereausNode(ByVal node As XmlNode, ByVal name As String) As String
        Dim par As XmlNode = findePar(node, name)
        If par Is Nothing Then Return ""
        Return par.InnerText.Trim()
    End Function

    ''' <summary>
    ''' The points of a V_PAR holding one V_ITEM "x,y,z" per point, such as process_points,
    ''' scaled by EinheitMulti.
    ''' </summary>
    Public Function extrahiereausNodeITEM(ByVal node As XmlNode, ByVal name As String) As List(Of VisiXML.Koordinaten)
        Dim liste As New List(Of VisiXML.Koordinaten)
        Dim par As XmlNode = findePar(node, name)
        If par IsNot Nothing Then
            For Each item As XmlNode In par.ChildNodes
                If item.NodeType = XmlNodeType.Element Then liste.Add(leseKoordinaten(item.InnerText))
            Next
        End If
        Return liste
    End Function

    ''' <summary>
    ''' The point of a V_PAR holding "x,y,z" as its text, such as bboxmin, scaled by EinheitMulti.
    ''' The list is empty if the V_PAR is missing.
    ''' </summary>
    Public Function extrahiereausNodeUnit(ByVal node As XmlNode, ByVal name As String) As List(Of VisiXML.Koordinaten)
        Dim liste As New List(Of VisiXML.Koordinaten)
        Dim par As XmlNode = findePar(node, name)
        If par IsNot Nothing Then liste.Add(leseKoordinaten(par.InnerText))
        Return liste
    End Function

    ''' <summary>
    ''' Number of electrodes below a DICT_EDM_SET node.
    ''' </summary>
    Public Function extrahiere_countausNode(ByVal node As XmlNode) As Integer
        Return node.SelectNodes(".//V_PARLIST[@dictionary='DICT_EDM_ELECTRODE']").Count
    End Function

    ''' <summary>
    ''' True if text is a number with "." as decimal separator.
    ''' </summary>
    Public Function CheckNumm(ByVal text As String) As Boolean
        Dim wert As Double
        Return Double.TryParse(text, NumberStyles.Float, CultureInfo.InvariantCulture, wert)
    End Function

    ''' <summary>
    ''' Job text of an electrode from its counts, e.g. "2xR 1xF" for two roughing and one
    ''' finishing electrode. Stages without electrodes are left out.
    ''' </summary>
    Public Function generierejobbeschreibung(ByVal schlicht As Integer, ByVal vorschlicht As Integer, ByVal schrupp As Integer) As String
        Dim teile As New List(Of String)
        If schrupp > 0 Then teile.Add(schrupp & "xR")
        If vorschlicht > 0 Then teile.Add(vorschlicht & "xSF")
        If schlicht > 0 Then teile.Add(schlicht & "xF")
        Return String.Join(" ", teile)
    End Function

    ''' <summary>
    ''' Gives each workpiece the B angle of the workplane named like its reference workplane: the
    ''' tilt of the plane's Z axis about Y, in degrees. Turns on the five-axis output.
    ''' </summary>
    Public Sub berechnenDerWinkel(ByVal werkstuecke As List(Of VisiXML.Werkstueck), ByVal workplanes As List(Of MyWorkPlane))
        For Each werkstueck In werkstuecke
            Dim ebene = workplanes.FirstOrDefault(Function(wp) wp.Name = werkstueck.Arbeitsebene)
            If ebene IsNot Nothing Then
                werkstueck.setWinkel(CSng(Math.Round(Math.Atan2(ebene.ZAchseX, ebene.ZAchseZ) * 180 / Math.PI, 3)))
            End If
        Next
        myEnvrionment.fuenfAchsenJaNein = True
    End Sub

    Private Function findePar(ByVal node As XmlNode, ByVal name As String) As XmlNode
        For Each kind As XmlNode In node.ChildNodes
            If kind.Attributes IsNot Nothing AndAlso kind.Attributes("name") IsNot Nothing AndAlso kind.Attributes("name").Value = name Then Return kind
        Next
        Return Nothing
    End Function

    Private Function leseKoordinaten(ByVal text As String) As VisiXML.Koordinaten
        Dim werte = text.Split(","c)
        Dim punkt As New VisiXML.Koordinaten
        punkt.X = Double.Parse(werte(0), CultureInfo.InvariantCulture) * myEnvrionment.EinheitMulti
        punkt.Y = Double.Parse(werte(1), CultureInfo.InvariantCulture) * myEnvrionment.EinheitMulti
        punkt.Z = Double.Parse(werte(2), CultureInfo.InvariantCulture) * myEnvrionment.EinheitMulti
        Return punkt
    End Function

End Module
