''' <summary>
''' Adds three stored text properties to the standard radio button.
''' </summary>
Public Class MiRadioButton
    Inherits Windows.Forms.RadioButton
    Public Property Nombre As String
    Public Property Act As String
    Public Property Des As String
End Class
