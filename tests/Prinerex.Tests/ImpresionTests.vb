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

    ' The print screen from its buttons, as a screen's print option opens it (Imprimir with a pattern
    ' of listings: FR_IMPRIMIR lists those of the company's source folder). Exportar PDF and Excel
    ' write their files in EXPORTDIR; Enviar email exports the PDF and mails it, attached, through the
    ' company's SMTP server (a receiver in the test on 127.0.0.1); Imprimir sends the listing's pages
    ' to the printer queue named on the screen (scripts/cups.sh: queue PRINEREX writing each job to
    ' PRINEREX_IMPRESION). Needs the company database of scripts/services.sh (CFGLIS).
    <Fact>
    Public Sub Botones_De_La_Pantalla_De_Impresion()
        Dim Cola As String = If(Environment.GetEnvironmentVariable("PRINEREX_IMPRESORA"), "PRINEREX")
        Dim Salida As String = If(Environment.GetEnvironmentVariable("PRINEREX_IMPRESION"), "/var/tmp/prinerex-cups/salida/PRINEREX.ps")
        Dim Fuentes As String = Carpeta_Nueva("listados")
        File.Move(Path.Combine(Carpeta, "L06.RPT"), Path.Combine(Fuentes, "L06.RPT"))
        Comun_Publico.Glo_PathSin = Fuentes
        Comun_Publico.AppDrive = Carpeta
        Comun_Publico.CorrFuenteX = 1 : Comun_Publico.CorrFuenteY = 1 : Comun_Publico.ResolucionX = 1 : Comun_Publico.ResolucionY = 1
        Conecta_Empresa()
        Dim Correo As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        Correo.Start()
        Dim Recibido As Task(Of String) = Task.Run(Function() Recibe_Correo(Correo))
        Parametros("EXPORTDIR", Carpeta & "\EXPORT", "EMAEMAIL", "tienda@ejemplo.test", "EMASMTP", "127.0.0.1:" & CType(Correo.LocalEndpoint, Net.IPEndPoint).Port)
        ' The screen that opens the print screen, whose instructions send the mail.
        ReDim Comun_Publico.Forms(1)
        Comun_Publico.Forms(1).Panta = New FR_MANT
        If File.Exists(Salida) Then File.Delete(Salida)

        Comun_Publico.Imprimir("L06*.RPT", "{L06.CLIL06} = 7", "", "", "(TITULO|Tarifa de marzo)", "1", False)
        Dim Pantalla As FR_IMPRIMIR = System.Windows.Forms.Application.OpenForms.OfType(Of FR_IMPRIMIR).Single()
        Try
            Espera(Function() Pantalla.Listado.Text <> "")
            Assert.Equal(Fuentes & "\L06.RPT", Pantalla.Listado.Text)
            Pantalla.Abre_Fic.Checked = False

            Pantalla.Tab1.SelectedTab = Pestaña(Pantalla.Exportar_PDF)
            Espera(Function() Pantalla.Fic_Exportar.Text <> "")
            Pantalla.Exportar_PDF.PerformClick()
            Pantalla.Exporta_Xls.PerformClick()
            Assert.True(File.Exists(Path.Combine(Carpeta, "EXPORT", "L06.PDF")))
            Assert.True(File.Exists(Path.Combine(Carpeta, "EXPORT", "L06.XLS")))

            Pantalla.Tab1.SelectedTab = Pestaña(Pantalla.Enviar_ema)
            Espera(Function() Pantalla.Enviar_ema.Visible)
            Pantalla.Email.Text = "cliente@ejemplo.test"
            Pantalla.Enviar_ema.PerformClick()
            Assert.True(Recibido.Wait(10000))
            Assert.Contains("RCPT TO:<cliente@ejemplo.test>", Recibido.Result)
            Assert.Contains("content-disposition: attachment; filename=L06.PDF", Recibido.Result)
            Assert.Contains("Envío realizado", Mensajes.Textos)

            Pantalla.Tab1.SelectedIndex = 0
            Espera(Function() Pantalla.Imprimir.Visible)
            Pantalla.Impresora.Text = Cola
            Pantalla.Imprimir.PerformClick()
            Assert.DoesNotContain(Mensajes.Textos, Function(M) M.Contains("AVISO"))
            Espera(Function() File.Exists(Salida) AndAlso New FileInfo(Salida).Length > 0)
            Dim Trabajo As String = File.ReadAllText(Salida)
            Assert.StartsWith("%!PS", Trabajo)
            Assert.Equal(2, Text.RegularExpressions.Regex.Matches(Trabajo, "^%%Page: ", Text.RegularExpressions.RegexOptions.Multiline).Count)
        Finally
            Pantalla.Close()
            Correo.Stop()
        End Try
    End Sub

    Private Shared Function Pestaña(Boton As System.Windows.Forms.Control) As System.Windows.Forms.TabPage
        Do Until TypeOf Boton Is System.Windows.Forms.TabPage
            Boton = Boton.Parent
        Loop
        Return Boton
    End Function

    ''' <summary>Lets the screen run (paint, tab changes, jobs) until the condition holds, 10 s at most.</summary>
    Private Shared Sub Espera(Condicion As Func(Of Boolean))
        For I As Integer = 1 To 200
            System.Windows.Forms.Application.DoEvents()
            If Condicion() Then Exit Sub
            Threading.Thread.Sleep(50)
        Next
    End Sub

    ''' <summary>The SMTP conversation of one mail, answered as a server that takes it.</summary>
    Private Shared Function Recibe_Correo(Servidor As Net.Sockets.TcpListener) As String
        Using Cliente As Net.Sockets.TcpClient = Servidor.AcceptTcpClient(),
              Lector As New StreamReader(Cliente.GetStream()),
              Escritor As New StreamWriter(Cliente.GetStream()) With {.AutoFlush = True, .NewLine = vbCrLf}
            Dim Todo As New Text.StringBuilder
            Escritor.WriteLine("220 prueba")
            Do
                Dim Linea As String = Lector.ReadLine()
                If Linea Is Nothing Then Exit Do
                Todo.AppendLine(Linea)
                If Linea.StartsWith("DATA") Then
                    Escritor.WriteLine("354 adelante")
                    Do
                        Linea = Lector.ReadLine()
                        Todo.AppendLine(Linea)
                    Loop Until Linea Is Nothing OrElse Linea = "."
                    Escritor.WriteLine("250 recibido")
                ElseIf Linea.StartsWith("QUIT") Then
                    Escritor.WriteLine("221 adios")
                    Exit Do
                Else
                    Escritor.WriteLine("250 bien")
                End If
            Loop
            Return Todo.ToString()
        End Using
    End Function

End Class
