''' <summary>
''' The boards of the design and its owner. Only Boards(0) is exported.
''' </summary>
Public Class clsECAD
    Public Boards As New List(Of clsBoard)
    Public OwnerName As String = ""
    Public OwnerPhone As String = ""
    Public OwnerEmail As String = ""
    Public MinRes As Double

    Public ReadOnly Property nBoards() As Integer
        Get
            Return Boards.Count
        End Get
    End Property
End Class
