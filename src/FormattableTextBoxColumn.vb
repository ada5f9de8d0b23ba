''' <summary>
''' Text column that raises SetCellFormat for each painted cell, so the handler can supply brushes,
''' a font and whether base drawing runs.
''' </summary>
Public Class FormattableTextBoxColumn
    Inherits Windows.Forms.DataGridTextBoxColumn
    Public Event SetCellFormat As FormatCellEventHandler

    Private GridNom As String
    Public Property NombreGrid As String
        Get
            Return GridNom
        End Get
        Set(value As String)
            GridNom = value
        End Set
    End Property

    ''' <summary>
    ''' The column index is this style's position in GridColumnStyles, or -1 when it is not found.
    ''' </summary>
    Protected Overrides Sub Paint(g As Graphics, bounds As Rectangle, source As CurrencyManager, rowNum As Integer, backBrush As Brush, foreBrush As Brush, alignToRight As Boolean)

        Dim e As DataGridFormatCellEventArgs = Nothing

        'si column
        Dim Columna As Integer = Me.DataGridTableStyle.GridColumnStyles.IndexOf(Me)
        'retreieve current row's cell value
        e = New DataGridFormatCellEventArgs(rowNum, Columna, GetColumnValueAtRow(source, rowNum))
        Dim FormatCell As Boolean

        'execute This column's SetCellFormatFunction
        RaiseEvent SetCellFormat(Me, e)

        'check to see if they changed	the row's style
        FormatCell = True

        'let the custom delegate override the default colors
        If Not e.BackBrush Is Nothing Then backBrush = e.BackBrush
        If Not e.ForeBrush Is Nothing Then foreBrush = e.ForeBrush
        If Not e.TextFont Is Nothing Then
            ' When a font is supplied, the cell is filled and drawn here, and base Paint is
            ' skipped whatever UseBaseClassDrawing says.
            g.FillRectangle(backBrush, bounds)

            ' Calculate an approximate character width to calculate
            ' the appropriate substring to display
            Try
                ' Fits the text by width: an 80 px cell with a 7 px "c" gives 11.43, which CInt
                ' turns into 11 characters, or fewer for shorter text.
                Dim charWidth As Integer = CInt(Math.Ceiling(g.MeasureString("c", e.TextFont, 20, StringFormat.GenericTypographic).Width))

                ' Calculate the text based on it fitting within the
                ' bounds of the column
                Dim text As String = GetColumnValueAtRow(source, rowNum).ToString
                Dim characterLength As Integer = CInt(Math.Min(text.Length, bounds.Width / charWidth))

                ' Draw the text with the substring to fit within the 
                ' bounds of the column
                Try
                    ' Drawn 2 px below the top. Errors go to the console and the cell keeps its
                    ' fill.
                    g.DrawString(text.Substring(0, characterLength), e.TextFont, foreBrush, bounds.X, bounds.Y + 2)
                Catch ex As Exception
                    Console.WriteLine(ex.Message)
                End Try

            Catch
            End Try
            FormatCell = False
        End If
        'only call the base class Paint method if they didn't change the style
        If Not e.UseBaseClassDrawing Then FormatCell = False
        ' Base drawing runs only without a custom font and when UseBaseClassDrawing is true, using
        ' any overriding brushes.
        If (FormatCell) Then MyBase.Paint(g, bounds, source, rowNum, backBrush, foreBrush, alignToRight)

        'dispose the event args
        If Not e Is Nothing Then
            ' Only objects the handler flagged are disposed; the others remain the handler's.
            If (e.BackBrushDispose) Then e.BackBrush.Dispose()
            If (e.ForeBrushDispose) Then e.ForeBrush.Dispose()
            If (e.TextFontDispose) Then e.TextFont.Dispose()
        End If

    End Sub


End Class
