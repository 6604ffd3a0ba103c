''' <summary>
''' Adds no members to clsBaseComponent; a board lists these in Traces.
''' </summary>
Public Class clsTrace
    Inherits clsBaseComponent
End Class
