''' <summary>
''' Export options, one object for the whole process. The caller sets them before an export.
''' </summary>
Public Class clsOptions
    Public Shared ReadOnly Instance As New clsOptions
    ''' <summary>
    ''' 0 exports in millimetres, any other value in inches.
    ''' </summary>
    Public ExportUnits As Integer

    Private Sub New()
    End Sub
End Class
