''' <summary>
''' A drilled hole at Xpos, Ypos. Its diameter is that of the first segment of its shape.
''' </summary>
Public Class clsHole
    Inherits clsBaseComponent
    Public Xpos As Double
    Public Ypos As Double
    Public customName As String = ""
End Class
