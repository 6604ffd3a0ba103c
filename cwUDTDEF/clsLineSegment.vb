''' <summary>
''' A straight segment or a circular arc from x1, y1 to x2, y2. IncludeAngle is the arc's
''' included angle; a single arc of Diameter makes a circle.
''' </summary>
Public Class clsLineSegment
    Public Enum enumsegType
        Line
        CircularArc
    End Enum
    Public segType As enumsegType
    Public x1 As Double
    Public y1 As Double
    Public x2 As Double
    Public y2 As Double
    Public Diameter As Double
    Public IncludeAngle As Double
End Class
