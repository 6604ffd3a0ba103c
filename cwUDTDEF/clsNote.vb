''' <summary>
''' Text placed at Xpos, Ypos; a set IsFilteredOut keeps it from export.
''' </summary>
Public Class clsNote
    Public IsFilteredOut As Boolean
    Public Text As String = ""
    Public Xpos As Double
    Public Ypos As Double
    Public Height As Double
End Class
