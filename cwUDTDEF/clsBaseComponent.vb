''' <summary>
''' Members shared by components, pins and the features of a board.
''' </summary>
Public Class clsBaseComponent
    Public Enum ComponentType
        Electrical
        Mechanical
    End Enum
    Public ID As String = ""
    Public Name As String = ""
    Public Shape As New clsShape
    Public IsFilteredOut As Boolean
End Class
