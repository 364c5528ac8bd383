''' <summary>
''' One workplane of Multiaxes.xml (read with XmlSerializer as ArrayOfMyWorkPlane): its name and
''' the X and Z parts of the direction of its Z axis.
''' </summary>
Public Class MyWorkPlane
    Public Name As String
    Public ZAchseX As Double
    Public ZAchseZ As Double
End Class
