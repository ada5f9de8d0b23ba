Imports NPOI.SS.UserModel
Imports Prinerex

' Printing and exporting a listing, as FR_IMPRIMIR's buttons do it: Exportar_PDF, Exporta_Xls and
' Enviar_ema export through Exportar_Listado (Comun_Publico.17.vb), Imprimir and Imprimir y salir print
' through Imprime (FR_MANT.92.vb) and Sql_Imprime_RPT. The listing is the customer tariff L06, an XML
' listing (its data in Ds_Comun, as Listado_Tarifa_Clientes leaves it); the layout file itself is not
' read by the report stand-in, so an empty L06.RPT in the company folder stands for it.
Public Class ImpresionTests
    Implements IDisposable

    Private ReadOnly Mensajes As New Mensajes_Del_Programa
    Private ReadOnly Carpeta As String

    Public Sub New()
        Carpeta = Carpeta_Nueva("impresion")
        File.WriteAllBytes(Path.Combine(Carpeta, "L06.RPT"), {})
        ' The program joins its paths with "\" (MONO_IOMAP maps them), as in the company folder of CONFIG.TXT.
        Comun_Publico.Glo_Path = Carpeta & "\"
        Comun_Publico.AppDrive = "C:"
        Comun_Publico.SqlServer = True
        Comun_Publico.Ejecutando_Tarea = False
        Comun_Publico.Procesando_Bucle = False
        Comun_Publico.Glo_Desarrollo = False
        Comun_Publico.Glo_PideImpresora = False
        Comun_Publico.Glo_Usu = "ADMIN"
        Comun_Publico.Glo_Empresa = "EMPRESA 1"
        Comun_Publico.Listados_Si = "" : Comun_Publico.Listados_No = ""
        ReDim Comun_Publico.Rpts(0) : ReDim Comun_Publico.RptsCondicionFija(0) : ReDim Comun_Publico.RptsCopias(0)

        Dim Tarifa As New DataTable("L06")
        Tarifa.Columns.Add("CLIL06", GetType(Integer))
        Tarifa.Columns.Add("ARTL06", GetType(String))
        Tarifa.Columns.Add("DESL06", GetType(String))
        Tarifa.Columns.Add("PREL06", GetType(Double))
        For I As Integer = 1 To 70
            Tarifa.Rows.Add(7, "A" & I.ToString("000"), If(I = 1, "JAMON SERRANO", "ARTICULO " & I), I + 0.5)
        Next
        Comun_Publico.Ds_Comun = New DataSet()
        Comun_Publico.Ds_Comun.Tables.Add(Tarifa)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Mensajes.Dispose()
        Comun_Publico.Ds_Comun = Nothing
    End Sub

    ' Exporta_Xls: the .xls holds the report's selection (the screen's conditions, with the formula
    ' pairs that name a table field added as conditions), its formulas, and the listing's data in
    ' cells, without column headings.
    <Fact>
    Public Sub Exporta_A_Excel_Seleccion_Formulas_Y_Datos()
        Dim Fichero As String = Carpeta & "\TARIFA.XLS"
        Dim Hay_Error As Boolean
        Comun_Publico.Exportar_Listado("XLS", "L06.RPT", Fichero, "N", "{L06.ARTL06} like ""A*""", "(TITULO|Tarifa de marzo|L06.CLIL06|7)",
                                       "", "", "", Hay_Error)
        Assert.False(Hay_Error)
        Assert.Empty(Mensajes.Textos)

        Using Entrada As New FileStream(Path.Combine(Carpeta, "TARIFA.XLS"), FileMode.Open, FileAccess.Read)
            Dim Libro As New NPOI.HSSF.UserModel.HSSFWorkbook(Entrada)
            Dim Informe As ISheet = Libro.GetSheet("Informe")
            Assert.Equal("L06.RPT", Informe.GetRow(0).GetCell(0).StringCellValue)
            Assert.Equal("{L06.ARTL06} like ""A*"" AND {L06.CLIL06} = 7", Informe.GetRow(1).GetCell(1).StringCellValue)
            Assert.Equal("TITULO", Informe.GetRow(2).GetCell(0).StringCellValue)
            Assert.Equal("""Tarifa de marzo""", Informe.GetRow(2).GetCell(1).StringCellValue)

            Dim Datos As ISheet = Libro.GetSheet("L06")
            Assert.Equal(69, Datos.LastRowNum)
            Assert.Equal(7.0, Datos.GetRow(0).GetCell(0).NumericCellValue)
            Assert.Equal("JAMON SERRANO", Datos.GetRow(0).GetCell(2).StringCellValue)
            Assert.Equal(70.5, Datos.GetRow(69).GetCell(3).NumericCellValue)
        End Using
    End Sub

    ' Exportar_PDF (and Enviar_ema, which attaches the same file): a PDF whose pages show the
    ' listing's formulas and rows.
    <Fact>
    Public Sub Exporta_A_Pdf_Las_Paginas_Del_Listado()
        Dim Fichero As String = Carpeta & "\TARIFA.PDF"
        Dim Hay_Error As Boolean
        Comun_Publico.Exportar_Listado("PDF", "L06.RPT", Fichero, "N", "", "(TITULO|Tarifa de marzo)", "", "", "", Hay_Error)
        Assert.False(Hay_Error)

        Assert.Equal("%PDF", Text.Encoding.ASCII.GetString(File.ReadAllBytes(Path.Combine(Carpeta, "TARIFA.PDF")), 0, 4))
        Using Pdf As UglyToad.PdfPig.PdfDocument = UglyToad.PdfPig.PdfDocument.Open(Path.Combine(Carpeta, "TARIFA.PDF"))
            Assert.Equal(2, Pdf.NumberOfPages)
            Dim Texto As String = String.Join(" ", Pdf.GetPages().Select(Function(P) String.Join(" ", P.GetWords().Select(Function(W) W.Text))))
            Assert.Contains("""Tarifa de marzo""", Texto)
            Assert.Contains("JAMON SERRANO", Texto)
            Assert.Contains("A070", Texto)
        End Using
    End Sub

    ' A listing found in none of the folders is reported and nothing is written: a file left from
    ' an earlier export is gone. Report Builder listings (.RDL) can't be exported from here.
    <Fact>
    Public Sub Exportar_Listado_Que_No_Se_Puede()
        Dim Fichero As String = Carpeta & "\VIEJO.PDF"
        File.WriteAllText(Path.Combine(Carpeta, "VIEJO.PDF"), "exportación anterior")
        Dim Hay_Error As Boolean
        Comun_Publico.Exportar_Listado("PDF", "L99.RPT", Fichero, "N", "", "", "", "", "", Hay_Error)
        Assert.False(File.Exists(Path.Combine(Carpeta, "VIEJO.PDF")))
        Assert.Contains("Listado no encontrado. No se pudo generar el archivo VIEJO.PDF", Mensajes.Textos)

        Comun_Publico.Exportar_Listado("PDF", "VENTAS.RDL", Fichero, "N", "", "", "", "", "", Hay_Error)
        Assert.True(Hay_Error)
        Assert.False(File.Exists(Path.Combine(Carpeta, "VIEJO.PDF")))
    End Sub

    ' Imprimir: the listing goes to the printer queue the screen names, with its copies; the job is
    ' the listing's pages (scripts/cups.sh: queue PRINEREX writing each job to PRINEREX_IMPRESION).
    ' Its settings come from CFGLIS, so this needs the company database of scripts/services.sh.
    <Fact>
    Public Sub Imprime_En_La_Cola_De_Impresion()
        Dim Cola As String = If(Environment.GetEnvironmentVariable("PRINEREX_IMPRESORA"), "PRINEREX")
        Dim Salida As String = If(Environment.GetEnvironmentVariable("PRINEREX_IMPRESION"), "/var/tmp/prinerex-cups/salida/PRINEREX.ps")
        Conecta_Empresa()
        If File.Exists(Salida) Then File.Delete(Salida)

        Comun_Publico.Imprime(Carpeta & "\L06.RPT", "{L06.CLIL06} = 7", "", Cola, "(TITULO|Tarifa de marzo)", "", "1")
        Assert.Empty(Mensajes.Textos)

        For I As Integer = 1 To 100
            If File.Exists(Salida) AndAlso New FileInfo(Salida).Length > 0 Then Exit For
            Threading.Thread.Sleep(100)
        Next
        Dim Trabajo As String = File.ReadAllText(Salida)
        Assert.StartsWith("%!PS", Trabajo)
        Assert.Equal(2, Text.RegularExpressions.Regex.Matches(Trabajo, "^%%Page: ", Text.RegularExpressions.RegexOptions.Multiline).Count)
    End Sub

End Class
