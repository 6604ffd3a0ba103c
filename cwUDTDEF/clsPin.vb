''' <summary>
''' A pin of a component. Its position is the start of the first segment of its shape.
''' </summary>
Public Class clsPin
    Inherits clsBaseComponent
    Public Enum enmPinType
        Unspecified
        Blind
        Surface
        Thru
    End Enum
    Public PinType As enmPinType
End Class
