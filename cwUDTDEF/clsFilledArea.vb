''' <summary>
''' Adds no members to clsBaseComponent; a board lists these in FilledAreas.
''' </summary>
Public Class clsFilledArea
    Inherits clsBaseComponent
End Class
