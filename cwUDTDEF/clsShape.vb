''' <summary>
''' The geometry of a board, component or feature: its extrusions and its placement.
''' </summary>
Public Class clsShape
    Public Extrusions As New List(Of clsExtrusion)
    Public Xpos As Double
    Public Ypos As Double
    Public Rotation As Double

    Public ReadOnly Property nExtrusions() As Integer
        Get
            Return Extrusions.Count
        End Get
    End Property
End Class
