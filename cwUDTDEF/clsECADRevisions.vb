''' <summary>
''' The model handed to the exporter. Comment is written as the Notes of the header.
''' </summary>
Public Class clsECADRevisions
    Public objECAD As New clsECAD
    Public Comment As String = ""
End Class
