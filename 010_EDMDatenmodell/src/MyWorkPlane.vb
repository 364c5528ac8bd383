''' <summary>
''' One workplane of Multiaxes.xml (read with XmlSerializer as ArrayOfMyWorkPlane): its name and
''' the direction of its Z axis.
''' </summary>
Public Class MyWorkPlane
    Public Name As String
    Public ZAchseX As Double
    Public ZAchseY As Double
    Public ZAchseZ As Double
End Class
