''' <summary>
''' Adds two stored text properties to the standard group box.
''' </summary>
Public Class MiGroupBox
    Inherits Windows.Forms.GroupBox
    Public Property Nombre As String
    Public Property Act As String
End Class
