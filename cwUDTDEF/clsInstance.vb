''' <summary>
''' A placed instance of the board or of a component. Positions are in millimetres.
''' </summary>
Public Class clsInstance
    Public ID As String = ""
    Public PartNumber As String = ""
    Public RefDes As String = ""
    Public Xpos As Double
    Public Ypos As Double
    Public Zpos As Double
    Public Rotation As Double
    Public OnTop As Boolean
End Class
