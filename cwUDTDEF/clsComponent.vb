''' <summary>
''' A part definition, written once, and its placed instances.
''' </summary>
Public Class clsComponent
    Inherits clsBaseComponent
    Public Type As ComponentType
    Public PartNumber As String = ""
    Public Instances As New List(Of clsInstance)
    Public Pins As New List(Of clsPin)

    Public ReadOnly Property nInstances() As Integer
        Get
            Return Instances.Count
        End Get
    End Property
    Public ReadOnly Property nPins() As Integer
        Get
            Return Pins.Count
        End Get
    End Property
End Class
