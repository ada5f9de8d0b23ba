''' <summary>
''' Extends the standard data grid with string properties and two Int16 ones, Tab and TabOrd. The
''' class only stores them and adds no drawing or data handling of its own.
''' </summary>
Public Class MiDataGrid
    Inherits Windows.Forms.DataGrid
    Public Property Nombre As String

    Public Property Ins As String
    Public Property Tab As Int16
    Public Property Fse As String
    Public Property Acc As String
    Public Property Foa As String
    Public Property Ult As String
    Public Property Acm As String
    Public Property Cor As String
    Public Property Aac As String
    Public Property Ado As String
    Public Property Pa1 As String
    Public Property Pa2 As String
    Public Property Aag As String
    Public Property Aan As String
    Public Property Con As String
    Public Property Sel As String
    Public Property Bda As String
    Public Property Fic As String
    Public Property Bor As String
    ''' <summary>
    ''' Int16 caps the order value at 32767.
    ''' </summary>
    Public Property TabOrd As Int16
End Class
