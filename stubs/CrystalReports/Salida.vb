' Stand-in for Crystal Reports (continued): the pages of a report and where they go. The stand-in can't
' read the layout of a .rpt file, so a report's pages show what the report was given: its file, selection
' formula and formula fields, then each data table with its columns and rows. The same pages go to a PDF
' (PDFsharp), to the printer (System.Drawing.Printing) and to the viewer; an Excel export (NPOI, .xls)
' holds the same values in cells, one sheet per table; a Word export is the pages as plain text.
Imports System.Collections.Generic
Imports System.Drawing
Imports System.Drawing.Printing
Imports System.IO
Imports System.Text
Imports NPOI.SS.UserModel
Imports PdfSharp.Drawing
Imports PdfSharp.Fonts

Namespace Global.CrystalDecisions.CrystalReports.Engine

    Friend Module Salida

        Friend Const Lineas_Por_Pagina As Integer = 60
        Private Const Ancho_Maximo_Columna As Integer = 30

        ''' <summary>The report as lines of text.</summary>
        Friend Function Lineas(ByVal Informe As ReportDocument) As List(Of String)
            Dim L As New List(Of String)
            L.Add(Informe.Name)
            ' The selection formula is only listed as text, and every row of the data still
            ' appears below. The real engine applies the formula to choose which records the
            ' report shows.
            If Not String.IsNullOrEmpty(Informe.RecordSelectionFormula) Then L.Add("Selección: " & Informe.RecordSelectionFormula)
            For Each Formula As FormulaFieldDefinition In Informe.DataDefinition.FormulaFields
                ' Each formula field shows the formula text exactly as it was set, never its
                ' evaluated result. The real engine prints the value that each formula computes.
                L.Add(Formula.Name & " = " & Formula.Text)
            Next
            If Informe.Conjunto IsNot Nothing Then
                ' Tables and rows come out in the order the DataSet holds them. No grouping,
                ' sorting or summaries are applied, whereas the real engine lays them out by the
                ' report's design.
                For Each Tabla As DataTable In Informe.Conjunto.Tables
                    L.Add("")
                    L.Add(Tabla.TableName & " (" & Tabla.Rows.Count & ")")
                    Dim Anchos(Tabla.Columns.Count - 1) As Integer
                    For C As Integer = 0 To Tabla.Columns.Count - 1
                        Anchos(C) = Tabla.Columns(C).ColumnName.Length
                        For Each Fila As DataRow In Tabla.Rows
                            Anchos(C) = Math.Max(Anchos(C), Texto(Fila(C)).Length)
                        Next
                        Anchos(C) = Math.Min(Anchos(C), Ancho_Maximo_Columna)
                    Next
                    Dim Cabecera As New StringBuilder, Raya As New StringBuilder
                    For C As Integer = 0 To Tabla.Columns.Count - 1
                        Cabecera.Append(Ajusta(Tabla.Columns(C).ColumnName, Anchos(C))).Append(" ")
                        Raya.Append(New String("-"c, Anchos(C))).Append(" ")
                    Next
                    L.Add(Cabecera.ToString().TrimEnd())
                    L.Add(Raya.ToString().TrimEnd())
                    For Each Fila As DataRow In Tabla.Rows
                        Dim Linea As New StringBuilder
                        For C As Integer = 0 To Tabla.Columns.Count - 1
                            Linea.Append(Ajusta(Texto(Fila(C)), Anchos(C))).Append(" ")
                        Next
                        L.Add(Linea.ToString().TrimEnd())
                    Next
                Next
            End If
            Return L
        End Function

        Friend Function Paginas(ByVal Informe As ReportDocument, ByVal Por_Pagina As Integer) As List(Of List(Of String))
            Dim Todas As List(Of String) = Lineas(Informe)
            Dim P As New List(Of List(Of String))
            For I As Integer = 0 To Todas.Count - 1 Step Por_Pagina
                P.Add(Todas.GetRange(I, Math.Min(Por_Pagina, Todas.Count - I)))
            Next
            Return P
        End Function

        Private Function Texto(ByVal Valor As Object) As String
            If Valor Is Nothing OrElse IsDBNull(Valor) Then Return ""
            If TypeOf Valor Is Date Then
                Dim F As Date = CDate(Valor)
                Return If(F.TimeOfDay = TimeSpan.Zero, F.ToString("dd/MM/yyyy"), F.ToString("dd/MM/yyyy HH:mm:ss"))
            End If
            Return Valor.ToString().Replace(vbCr, " ").Replace(vbLf, " ")
        End Function

        Private Function Ajusta(ByVal S As String, ByVal Ancho As Integer) As String
            Return If(S.Length > Ancho, S.Substring(0, Ancho), S.PadRight(Ancho))
        End Function

        ' ---- Word: the pages as plain text ----------------------------------------------------------

        Friend Sub Escribe_Texto(ByVal Informe As ReportDocument, ByVal Fichero As String)
            Dim Texto As New StringBuilder
            For Each Pagina As List(Of String) In Paginas(Informe, Lineas_Por_Pagina)
                If Texto.Length > 0 Then Texto.Append(vbFormFeed)
                Texto.Append(String.Join(vbCrLf, Pagina)).Append(vbCrLf)
            Next
            File.WriteAllText(Fichero, Texto.ToString(), Encoding.UTF8)
        End Sub

        ' ---- Excel (.xls) -------------------------------------------------------------------------

        ''' <summary>
        ''' A first sheet with the report's file, selection and formulas, then one sheet per table (column
        ''' headings only when the options ask for them; constant column width in twips when asked).
        ''' </summary>
        Friend Sub Escribe_Xls(ByVal Informe As ReportDocument, ByVal Fichero As String, ByVal Opciones As CrystalDecisions.Shared.ExcelFormatOptions)
            Dim Libro As New NPOI.HSSF.UserModel.HSSFWorkbook()
            Dim Hoja As ISheet = Libro.CreateSheet("Informe")
            Dim N As Integer = 0
            Hoja.CreateRow(N).CreateCell(0).SetCellValue(Informe.Name) : N += 1
            If Not String.IsNullOrEmpty(Informe.RecordSelectionFormula) Then
                Dim Fila As IRow = Hoja.CreateRow(N) : N += 1
                Fila.CreateCell(0).SetCellValue("Selección")
                Fila.CreateCell(1).SetCellValue(Informe.RecordSelectionFormula)
            End If
            For Each Formula As FormulaFieldDefinition In Informe.DataDefinition.FormulaFields
                Dim Fila As IRow = Hoja.CreateRow(N) : N += 1
                Fila.CreateCell(0).SetCellValue(Formula.Name)
                Fila.CreateCell(1).SetCellValue(Formula.Text)
            Next
            Dim Cabeceras As Boolean = Opciones Is Nothing OrElse Opciones.ExcelTabHasColumnHeadings
            If Informe.Conjunto IsNot Nothing Then
                For Each Tabla As DataTable In Informe.Conjunto.Tables
                    Dim Nombre As String = If(Tabla.TableName = "", "Tabla", Tabla.TableName)
                    For Each C As Char In ":\/?*[]"
                        Nombre = Nombre.Replace(C, "_"c)
                    Next
                    If Nombre.Length > 31 Then Nombre = Nombre.Substring(0, 31)
                    If Libro.GetSheet(Nombre) IsNot Nothing Then Nombre = Nombre.Substring(0, Math.Min(Nombre.Length, 27)) & "_" & Libro.NumberOfSheets
                    Dim HojaTabla As ISheet = Libro.CreateSheet(Nombre)
                    Dim R As Integer = 0
                    If Cabeceras Then
                        Dim Fila As IRow = HojaTabla.CreateRow(R) : R += 1
                        For C As Integer = 0 To Tabla.Columns.Count - 1
                            Fila.CreateCell(C).SetCellValue(Tabla.Columns(C).ColumnName)
                        Next
                    End If
                    For Each Registro As DataRow In Tabla.Rows
                        Dim Fila As IRow = HojaTabla.CreateRow(R) : R += 1
                        For C As Integer = 0 To Tabla.Columns.Count - 1
                            Dim Valor As Object = Registro(C)
                            Dim Celda As ICell = Fila.CreateCell(C)
                            If IsDBNull(Valor) OrElse Valor Is Nothing Then
                                Continue For
                            ElseIf TypeOf Valor Is Boolean Then
                                Celda.SetCellValue(CBool(Valor))
                            ElseIf TypeOf Valor Is Byte OrElse TypeOf Valor Is Short OrElse TypeOf Valor Is Integer OrElse TypeOf Valor Is Long OrElse
                                   TypeOf Valor Is Single OrElse TypeOf Valor Is Double OrElse TypeOf Valor Is Decimal Then
                                Celda.SetCellValue(CDbl(Valor))
                            Else
                                Celda.SetCellValue(Texto(Valor))
                            End If
                        Next
                    Next
                    If Opciones IsNot Nothing AndAlso Opciones.ExcelUseConstantColumnWidth Then
                        ' Twips to the sheet's 1/256-character units (about 7 pixels a character at 96 dpi).
                        Dim Ancho As Integer = CInt(Math.Min(255 * 256, Opciones.ExcelConstantColumnWidth / 1440 * 96 / 7 * 256))
                        For C As Integer = 0 To Tabla.Columns.Count - 1
                            HojaTabla.SetColumnWidth(C, Ancho)
                        Next
                    End If
                Next
            End If
            Using Salida As New FileStream(Fichero, FileMode.Create, FileAccess.Write)
                Libro.Write(Salida)
            End Using
        End Sub

        ' ---- PDF ----------------------------------------------------------------------------------

        Friend Sub Escribe_Pdf(ByVal Informe As ReportDocument, ByVal Fichero As String)
            Fuentes.Prepara()
            Dim Documento As New PdfSharp.Pdf.PdfDocument()
            Documento.Info.Title = Informe.Name
            Dim Margen As CrystalDecisions.Shared.PageMargins = Informe.PrintOptions.Margenes
            For Each Pagina As List(Of String) In Paginas(Informe, Lineas_Por_Pagina)
                Dim Hoja As PdfSharp.Pdf.PdfPage = Documento.AddPage()
                Select Case Informe.PrintOptions.PaperSize
                    Case CrystalDecisions.Shared.PaperSize.PaperLetter : Hoja.Size = PdfSharp.PageSize.Letter
                    Case CrystalDecisions.Shared.PaperSize.PaperLegal : Hoja.Size = PdfSharp.PageSize.Legal
                    Case CrystalDecisions.Shared.PaperSize.PaperA3 : Hoja.Size = PdfSharp.PageSize.A3
                    Case CrystalDecisions.Shared.PaperSize.PaperA5 : Hoja.Size = PdfSharp.PageSize.A5
                    Case Else : Hoja.Size = PdfSharp.PageSize.A4
                End Select
                If Informe.PrintOptions.PaperOrientation = CrystalDecisions.Shared.PaperOrientation.Landscape Then Hoja.Orientation = PdfSharp.PageOrientation.Landscape
                ' Margins in points (twips / 20); half an inch where none were given.
                Dim Izquierdo As Double = If(Margen.leftMargin > 0, Margen.leftMargin / 20, 36)
                Dim Superior As Double = If(Margen.topMargin > 0, Margen.topMargin / 20, 36)
                Dim Inferior As Double = If(Margen.bottomMargin > 0, Margen.bottomMargin / 20, 36)
                Dim Alto_Linea As Double = (Hoja.Height.Point - Superior - Inferior) / Lineas_Por_Pagina
                Using G As XGraphics = XGraphics.FromPdfPage(Hoja)
                    Dim Letra As New XFont(Fuentes.Familia, Alto_Linea / 1.25)
                    Dim Y As Double = Superior
                    For Each Linea As String In Pagina
                        G.DrawString(Linea, Letra, XBrushes.Black, Izquierdo, Y, XStringFormats.TopLeft)
                        Y += Alto_Linea
                    Next
                End Using
            Next
            If Documento.PageCount = 0 Then Documento.AddPage()
            Documento.Save(Fichero)
        End Sub

        ' ---- Printer ------------------------------------------------------------------------------

        ''' <summary>
        ''' Prints the pages (startPage to endPage; 0 and 0 for all) on the printer of the print options
        ''' (the default printer when none is named), with their paper, orientation and margins.
        ''' </summary>
        Friend Sub Imprime(ByVal Informe As ReportDocument, ByVal Copias As Integer, ByVal Intercaladas As Boolean, ByVal Desde As Integer, ByVal Hasta As Integer)
            Dim Todas As List(Of List(Of String)) = Paginas(Informe, Lineas_Por_Pagina)
            Dim Primera As Integer = If(Desde > 0, Desde - 1, 0)
            Dim Ultima As Integer = If(Hasta > 0, Math.Min(Hasta, Todas.Count) - 1, Todas.Count - 1)
            Using Documento As New PrintDocument()
                Documento.DocumentName = Informe.Name
                If Not String.IsNullOrEmpty(Informe.PrintOptions.PrinterName) Then Documento.PrinterSettings.PrinterName = Informe.PrintOptions.PrinterName
                If Not Documento.PrinterSettings.IsValid Then Throw New InvalidPrinterException(Documento.PrinterSettings)
                Documento.PrinterSettings.Copies = CShort(Math.Max(1, Copias))
                Documento.PrinterSettings.Collate = Intercaladas
                If Informe.PrintOptions.PaperSize <> CrystalDecisions.Shared.PaperSize.DefaultPaperSize Then
                    For Each Papel As System.Drawing.Printing.PaperSize In Documento.PrinterSettings.PaperSizes
                        If Papel.RawKind = CInt(Informe.PrintOptions.PaperSize) Then Documento.DefaultPageSettings.PaperSize = Papel : Exit For
                    Next
                End If
                If Informe.PrintOptions.PaperOrientation <> CrystalDecisions.Shared.PaperOrientation.DefaultPaperOrientation Then
                    Documento.DefaultPageSettings.Landscape = (Informe.PrintOptions.PaperOrientation = CrystalDecisions.Shared.PaperOrientation.Landscape)
                End If
                Dim M As CrystalDecisions.Shared.PageMargins = Informe.PrintOptions.Margenes
                If M.leftMargin <> 0 OrElse M.rightMargin <> 0 OrElse M.topMargin <> 0 OrElse M.bottomMargin <> 0 Then
                    ' Twips to hundredths of an inch.
                    Documento.DefaultPageSettings.Margins = New Margins(CInt(M.leftMargin / 14.4), CInt(M.rightMargin / 14.4), CInt(M.topMargin / 14.4), CInt(M.bottomMargin / 14.4))
                End If
                Dim Actual As Integer = Primera
                AddHandler Documento.PrintPage,
                    Sub(Emisor As Object, E As PrintPageEventArgs)
                        Dim Alto_Linea As Single = E.MarginBounds.Height / CSng(Lineas_Por_Pagina)
                        Using Letra As New Font(System.Drawing.FontFamily.GenericMonospace, Alto_Linea * 0.72F / 1.2F, FontStyle.Regular, GraphicsUnit.Point)
                            Dim Y As Single = E.MarginBounds.Top
                            If Actual < Todas.Count Then
                                For Each Linea As String In Todas(Actual)
                                    E.Graphics.DrawString(Linea, Letra, Brushes.Black, E.MarginBounds.Left, Y)
                                    Y += Alto_Linea
                                Next
                            End If
                        End Using
                        Actual += 1
                        E.HasMorePages = Actual <= Ultima
                    End Sub
                Documento.Print()
            End Using
        End Sub

    End Module

    ''' <summary>
    ''' The font PDFsharp draws the pages with: a monospaced TrueType font of this machine (DejaVu Sans
    ''' Mono on Debian, Consolas or Courier New on Windows), any TrueType font when none of those is there.
    ''' </summary>
    Friend Class Fuentes
        Implements IFontResolver

        Friend Const Familia As String = "Informe"
        Private Shared Datos As Byte()

        Friend Shared Sub Prepara()
            If GlobalFontSettings.FontResolver Is Nothing Then GlobalFontSettings.FontResolver = New Fuentes()
        End Sub

        Public Function ResolveTypeface(ByVal familyName As String, ByVal isBold As Boolean, ByVal isItalic As Boolean) As FontResolverInfo Implements IFontResolver.ResolveTypeface
            Return New FontResolverInfo(Familia)
        End Function

        Public Function GetFont(ByVal faceName As String) As Byte() Implements IFontResolver.GetFont
            If Datos Is Nothing Then
                Dim Candidatos As New List(Of String) From {
                    "/usr/share/fonts/truetype/dejavu/DejaVuSansMono.ttf",
                    Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Fonts), "consola.ttf"),
                    Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Fonts), "cour.ttf")}
                If Directory.Exists("/usr/share/fonts") Then
                    Candidatos.AddRange(Directory.GetFiles("/usr/share/fonts", "*Mono*.ttf", SearchOption.AllDirectories))
                    Candidatos.AddRange(Directory.GetFiles("/usr/share/fonts", "*.ttf", SearchOption.AllDirectories))
                End If
                Dim Fichero As String = Candidatos.Find(Function(F) File.Exists(F))
                If Fichero Is Nothing Then Throw New FileNotFoundException("No TrueType font on this machine")
                Datos = File.ReadAllBytes(Fichero)
            End If
            Return Datos
        End Function
    End Class

End Namespace
