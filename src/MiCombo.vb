''' <summary>
''' Adds one free text property to the standard combo box.
''' </summary>
Public Class MiCombo
    Inherits Windows.Forms.ComboBox
    Public Property TextoAsoc As String
End Class
