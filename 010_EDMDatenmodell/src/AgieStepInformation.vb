''' <summary>
''' One Step of an Agie job: which shape, piece, point and tool it machines.
''' </summary>
Public Class AgieStepInformation
    Public StepNummer As Integer
    Public PointNummer As Integer
    Public ToolNummer As Integer
    Public PieceNummer As Integer
    Public ShapeNummer As Integer
End Class

''' <summary>
''' The finition type of an Agie tool: 1 roughing (_R), 2 finishing (_F), 3 semifinishing (_SF),
''' 4 polishing (_P).
''' </summary>
Public Enum ProcessingType
    schruppen = 1
    schlichten = 2
    vorschlichten = 3
    polieren = 4
End Enum

''' <summary>
''' Values of ElektrodenDaten.ProzessRichtung the Agie programs write a point for.
''' </summary>
Public Enum ProcessDirection
    Negativ = 0
    Positiv = 2
End Enum
