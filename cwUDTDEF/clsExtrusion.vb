''' <summary>
''' A closed outline of chained segments, extruded from zMin to zMax. Of a board shape,
''' extrusion 0 is the outline and the Hole extrusions are cutouts.
''' </summary>
Public Class clsExtrusion
    Public Enum enmExtrudeType
        Outline
        Hole
    End Enum
    Public Identifier As String = ""
    Public IsFilteredOut As Boolean
    Public ExtrudeType As enmExtrudeType
    Public Height As Double
    Public zMax As Double
    Public zMin As Double
    Public LineWidth As Double
    Public LineSegments As New List(Of clsLineSegment)

    Public ReadOnly Property nLineSegments() As Integer
        Get
            Return LineSegments.Count
        End Get
    End Property
End Class
