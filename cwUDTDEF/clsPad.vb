''' <summary>
''' A board pad whose PadType names its exported Type; Connector_PinTab is written as Connector.
''' </summary>
Public Class clsPad
    Inherits clsBaseComponent
    Public Enum enmPadType
        Unspecified
        Bondwire
        Connector_PinTab
        Pin
        Test
        Via
    End Enum
    Public PadType As enmPadType
    Public AssPinID As String = ""
    Public IsTestpoint As Boolean
End Class
