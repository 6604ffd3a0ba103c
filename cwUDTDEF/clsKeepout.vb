''' <summary>
''' A keep-out, or a keep-in, area. RoutingLayerType is read for silkscreen and soldermask
''' keep-outs only.
''' </summary>
Public Class clsKeepout
    Inherits clsBaseComponent
    Public Enum RoutingLayers
        All
        Top
        Bottom
    End Enum
    Public RoutingLayerType As RoutingLayers
End Class
