''' <summary>
''' Datos de FormattableTextBoxColumn.SetCellFormat: la celda que se pinta y lo que el manejador
''' pide para ella (brochas, fuente, si se hace el dibujo base y cuáles de ellas se liberan).
''' </summary>
Public Delegate Sub FormatCellEventHandler(ByVal sender As Object, ByVal e As DataGridFormatCellEventArgs)

Public Class DataGridFormatCellEventArgs
    Inherits EventArgs

    Public Row As Integer
    Public Column As Integer
    Public CurrentCellValue As Object
    Public BackBrush As Brush
    Public ForeBrush As Brush
    Public TextFont As Font
    Public BackBrushDispose As Boolean
    Public ForeBrushDispose As Boolean
    Public TextFontDispose As Boolean
    Public UseBaseClassDrawing As Boolean = True

    Public Sub New(ByVal Fila As Integer, ByVal Columna As Integer, ByVal Valor As Object)
        Row = Fila
        Column = Columna
        CurrentCellValue = Valor
    End Sub
End Class
