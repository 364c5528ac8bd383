''' <summary>
''' Collects electrodes by name: myUniqueList keeps the first electrode of each name, in the order
''' they were added.
''' </summary>
Public Class NamePrüfer
    Public myUniqueList As New List(Of VisiXML.ElektrodenDaten)

    Public Sub Add(ByVal elektrode As VisiXML.ElektrodenDaten)
        If Not myUniqueList.Exists(Function(e) e.Name = elektrode.Name) Then myUniqueList.Add(elektrode)
    End Sub
End Class
