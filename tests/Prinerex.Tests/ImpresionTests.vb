Imports NPOI.SS.UserModel
Imports Prinerex

' Printing, exporting and mailing delivery note 1 of the shipped M-CAC screen, through the program's own
' folder layout: the company folder as the login sets it (Glo_Path, Glo_PathSin) under the drive
' (AppDrive), whose BRALETRO-S7 holds the shipped listings (install/BRALETRO-S7, as scripts/start.sh lays
' them out). HER-IM1 prints CAC_010.RPT through Imprime; HER-IM2 opens FR_IMPRIMIR through Imprime with
' CAC*.RPT, whose buttons preview, print, export and mail. The conditions are those HER-IM1 and HER-IM2
' build from the screen's key (Condicion_Clave). The report stand-in reads no layout: its pages show the
' listing's selection. Also the export definitions (M-CFGEXP), the export to the FTP folder and the
' instructions that print a text or a PDF and fill a Word template. Needs the services of
' scripts/services.sh, the print queue of scripts/cups.sh (queue PRINEREX writing each job to
' PRINEREX_IMPRESION) and the FTP server of scripts/ftp.sh.
Public Class ImpresionTests
    Implements IDisposable

    Private Const Seleccion As String = "{CAC.DOCCAC} = ""ALB"" AND {CAC.TIPCAC} = ""0"" AND {CAC.NUMCAC} = 1"
    Private Const Seleccion_Sql As String = "DOCCAC = ""ALB"" AND TIPCAC = ""0"" AND NUMCAC = 1"
    Private ReadOnly Mensajes As New Mensajes_Del_Programa
    Private ReadOnly Carpeta As String
    Private ReadOnly Impresion As DataRow
    Private ReadOnly Cola As String = If(Environment.GetEnvironmentVariable("PRINEREX_IMPRESORA"), "PRINEREX")
    Private ReadOnly Salida As String = If(Environment.GetEnvironmentVariable("PRINEREX_IMPRESION"), "/var/tmp/prinerex-cups/salida/PRINEREX.ps")

    Public Sub New()
        Carpeta = Carpeta_Nueva("impresion")
        Directory.CreateDirectory(Path.Combine(Carpeta, "SOFYSDAT", "EMP1"))
        Directory.CreateDirectory(Path.Combine(Carpeta, "BRALETRO-S7"))
        For Each Fichero As String In Directory.GetFiles(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "BRALETRO-S7"))
            File.Copy(Fichero, Path.Combine(Carpeta, "BRALETRO-S7", Path.GetFileName(Fichero)))
        Next
        ' The program joins its paths with "\" (MONO_IOMAP maps them).
        Comun_Publico.AppDrive = Carpeta
        Comun_Publico.Glo_Path = Carpeta & "\SOFYSDAT\EMP1\"
        Comun_Publico.Glo_PathSin = Carpeta & "\SOFYSDAT\EMP1"
        Comun_Publico.Ejecutando_Tarea = False
        Comun_Publico.Procesando_Bucle = False
        Comun_Publico.Glo_Desarrollo = False
        Comun_Publico.Glo_PideImpresora = False
        Comun_Publico.Glo_Usu = "ADMIN"
        Comun_Publico.Glo_Empresa = "EMPRESA 1"
        Comun_Publico.Listados_Si = "" : Comun_Publico.Listados_No = ""
        Comun_Publico.CorrFuenteX = 1 : Comun_Publico.CorrFuenteY = 1 : Comun_Publico.ResolucionX = 1 : Comun_Publico.ResolucionY = 1
        ReDim Comun_Publico.Rpts(0) : ReDim Comun_Publico.RptsCondicionFija(0) : ReDim Comun_Publico.RptsCopias(0)
        Conecta_Empresa()
        Parametros("EXPORTDIR", Carpeta & "\EXPORT", "EMAEMAIL", "tienda@ejemplo.test", "ENLIMPRIND", "S")
        ' Not printed yet and not being edited by anyone (its print marks go back at the end).
        Impresion = Comun_Publico.Sel_Valores("", "SELECT IMSONCAC, IMFECCAC, IMUSUCAC, IMHORCAC FROM CAC WHERE DOCCAC = @P1 AND TIPCAC = @P2 AND NUMCAC = @P3", "ALB", "0", 1).Tables(0).Rows(0)
        Comun_Publico.Sql_Valores("", "UPDATE CAC SET IMSONCAC = @P1 WHERE DOCCAC = @P2 AND TIPCAC = @P3 AND NUMCAC = @P4", "N", "ALB", "0", 1)
        Comun_Publico.Sql_Valores("", "DELETE FROM BLQ WHERE DOCBLQ = @P1 AND TIPBLQ = @P2 AND NUMBLQ = @P3", "ALB", "0", 1)
        If File.Exists(Salida) Then File.Delete(Salida)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Mensajes.Dispose()
        ' Note 1 as the test found it, and not being edited.
        Comun_Publico.Sql_Valores("", "UPDATE CAC SET IMSONCAC = @P1, IMFECCAC = @P2, IMUSUCAC = @P3, IMHORCAC = @P4 WHERE DOCCAC = @P5 AND TIPCAC = @P6 AND NUMCAC = @P7",
                                  Impresion(0), Impresion(1), Impresion(2), Impresion(3), "ALB", "0", 1)
        Comun_Publico.Sql_Valores("", "DELETE FROM BLQ WHERE DOCBLQ = @P1 AND TIPBLQ = @P2 AND NUMBLQ = @P3", "ALB", "0", 1)
    End Sub

    ' HER-IM1: the delivery note's card goes to the printer, and the note is marked printed.
    <Fact>
    Public Sub Ficha_Del_Albaran_A_La_Impresora()
        Comun_Publico.Imprime("CAC_010.RPT", Seleccion, Seleccion_Sql, "", "", "", "1", False, "", "", "", False, -1)
        Assert.Empty(Mensajes.Textos)
        Espera_Trabajo()
        Assert.Equal("S", Impreso())
    End Sub

    ' Asked for the printer and the paper (DATOSIMPRESORA), answers left empty, as cancelled ones, print
    ' the card on the listing's own printer and paper.
    <Fact>
    Public Sub Ficha_Sin_Papel_Tecleado()
        Comun_Publico.Glo_PideImpresora = True
        Using Respuestas As New Respuestas_Al_Programa("NOMBRE IMPRESORA", "", "TIPO DE PAPEL", "")
            Comun_Publico.Imprime("CAC_010.RPT", Seleccion, Seleccion_Sql, "", "", "", "1", False, "", "", "", False, -1)
        End Using
        Assert.Equal({"Papel elegido:DefaultPaperSize"}, Mensajes.Textos)
        Espera_Trabajo()
        Assert.Equal("S", Impreso())
    End Sub

    ' A delivery note that someone is editing (BLQ) is not printed, with the program's warning.
    <Fact>
    Public Sub Albaran_En_Edicion_No_Se_Imprime()
        Comun_Publico.Sql_Valores("", "INSERT INTO BLQ (FICBLQ, DOCBLQ, TIPBLQ, NUMBLQ, USUBLQ) VALUES (@P1, @P2, @P3, @P4, @P5)", "CAC", "ALB", "0", 1, "OTRO")
        Comun_Publico.Imprime("CAC_010.RPT", Seleccion, Seleccion_Sql, "", "", "", "1", False, "", "", "", False, -1)
        Assert.Contains(Mensajes.Textos, Function(M) M.Contains("está siendo editado por el usuario OTRO"))
        Assert.Contains("No pudo imprimir", Mensajes.Textos)
        Assert.False(File.Exists(Salida))
        Assert.Equal("N", Impreso())
    End Sub

    ' An invoice that someone is editing (BLQ) is not printed (Previa_Documentos_Impresion says so),
    ' and so it is not marked printed either.
    <Fact>
    Public Sub Factura_En_Edicion_No_Se_Marca_Impresa()
        Dim Tablas As String = ""
        Using Deshacer As New Deshacer
            Deshacer.Filas("DELETE FROM CFC WHERE DOCCFC = 'FAC' AND TIPCFC = '0' AND NUMCFC = 9901",
                           "INSERT INTO CFC (DOCCFC, TIPCFC, NUMCFC, IMSONCFC) VALUES ('FAC', '0', 9901, 'N')")
            Deshacer.Filas("DELETE FROM BLQ WHERE DOCBLQ = 'FAC' AND TIPBLQ = '0' AND NUMBLQ = 9901",
                           "INSERT INTO BLQ (FICBLQ, DOCBLQ, TIPBLQ, NUMBLQ, USUBLQ) VALUES ('CFC', 'FAC', '0', 9901, 'OTRO')")
            Assert.False(Comun_Publico.Previa_Documentos_Impresion(Tablas, "{CFC.DOCCFC} = ""FAC"" AND {CFC.TIPCFC} = ""0"" AND {CFC.NUMCFC} = 9901", "CFC_010.RPT"))
            Assert.Equal(DBNull.Value, Comun_Publico.Sel_Valores("", "SELECT IMFECCFC FROM CFC WHERE DOCCFC = 'FAC' AND TIPCFC = '0' AND NUMCFC = 9901").Tables(0).Rows(0)(0))
        End Using
    End Sub

    ' HER-IM2: the print screen lists the delivery note's listings, previews the chosen one and
    ' prints the note on its own (ENLIMPRIND).
    <Fact>
    Public Sub Otros_Informes_Previa_E_Impresion_Uno_A_Uno()
        Using Pantalla As FR_IMPRIMIR = Abre_Pantalla()
            Pantalla.Tab1.SelectedIndex = 1
            Dim Previa As CrystalDecisions.CrystalReports.Engine.ReportDocument = Pantalla.CrPanta.ReportSource
            Assert.Equal(Pantalla.Listado.Text, Previa.FilePath)
            Assert.Equal(Seleccion, Pantalla.CrPanta.SelectionFormula)

            Pantalla.Tab1.SelectedIndex = 0
            Espera(Function() Pantalla.Imprimir.Visible)
            Pantalla.Impresora.Text = Cola
            Pantalla.Imprimir.PerformClick()
            Assert.DoesNotContain(Mensajes.Textos, Function(M) M.Contains("AVISO"))
            Espera_Trabajo()
            Assert.Equal("S", Impreso())
        End Using
    End Sub

    ' A listing whose paper (CFGLIS) is -1 is previewed on the printer's default paper, on a company
    ' that isn't on SQL Server (CR_Vista_Previa's own path).
    <Fact>
    Public Sub Previa_En_El_Papel_Por_Defecto_De_La_Impresora()
        Using Deshacer As New Deshacer
            Deshacer.Filas("DELETE FROM CFGLIS WHERE USUCFGLIS = 'XTODOS' AND NOMCFGLIS = 'CAC_010.RPT'",
                           "INSERT INTO CFGLIS (USUCFGLIS, NOMCFGLIS, DESCFGLIS, COPCFGLIS, VISCFGLIS, PAPCFGLIS) VALUES ('XTODOS', 'CAC_010.RPT', 'ALBARAN', 1, 'S', -1)")
            Using Pantalla As FR_IMPRIMIR = Abre_Pantalla()
                Dim Previa As CrystalDecisions.CrystalReports.Engine.ReportDocument = Previa_Sin_Sql_Server(Pantalla)
                Assert.Equal(CrystalDecisions.Shared.PaperSize.DefaultPaperSize, Previa.PrintOptions.PaperSize)
            End Using
        End Using
    End Sub

    ' Asked for the paper (DATOSIMPRESORA), an answer left empty, as a cancelled one, previews the
    ' listing on its own paper, on a company that isn't on SQL Server.
    <Fact>
    Public Sub Previa_Sin_Papel_Tecleado()
        Comun_Publico.Glo_PideImpresora = True
        Using Pantalla As FR_IMPRIMIR = Abre_Pantalla(), Papel As New Respuestas_Al_Programa("TIPO DE PAPEL", "")
            Dim Previa As CrystalDecisions.CrystalReports.Engine.ReportDocument = Previa_Sin_Sql_Server(Pantalla)
            Assert.Equal(Pantalla.Listado.Text, Previa.FilePath)
            Assert.Contains("Papel elegido:DefaultPaperSize", Mensajes.Textos)
        End Using
    End Sub

    ' Exportar PDF, Excel, Word and tab-separated text write their files in EXPORTDIR: the first three
    ' hold the listing's selection; the text file, the note's lines (view VI_CAC_DAC).
    <Fact>
    Public Sub Exporta_Pdf_Excel_Word_Y_Texto()
        Using Pantalla As FR_IMPRIMIR = Abre_En_Exportar()
            Pantalla.Exportar_PDF.PerformClick()
            Pantalla.Exporta_Xls.PerformClick()
            Pantalla.Exportar_Word.PerformClick()
            Pantalla.Exportar_Tab.PerformClick()
        End Using
        Dim Exportados As String = Path.Combine(Carpeta, "EXPORT")
        Using Pdf As UglyToad.PdfPig.PdfDocument = UglyToad.PdfPig.PdfDocument.Open(Path.Combine(Exportados, "CAC_010.PDF"))
            Assert.Contains("{CAC.NUMCAC}", String.Join(" ", Pdf.GetPage(1).GetWords().Select(Function(W) W.Text)))
        End Using
        Using Entrada As New FileStream(Path.Combine(Exportados, "CAC_010.XLS"), FileMode.Open, FileAccess.Read)
            Assert.Equal(Seleccion, New NPOI.HSSF.UserModel.HSSFWorkbook(Entrada).GetSheet("Informe").GetRow(1).GetCell(1).StringCellValue)
        End Using
        Assert.Contains(Seleccion, File.ReadAllText(Path.Combine(Exportados, "CAC_010.DOC")))
        Dim Lineas() As String = File.ReadAllLines(Path.Combine(Exportados, "CAC_010.TXT"))
        Assert.Equal(4, Lineas.Length)
        Assert.Contains("'MANZANA GOLDEN KG'", Lineas(1))
    End Sub

    ' Exportar Excel with the file named with its extension in lower case (".xls") writes CAC_010.XLS,
    ' with no second extension.
    <Fact>
    Public Sub Exporta_Excel_Con_La_Extension_En_Minusculas()
        Using Pantalla As FR_IMPRIMIR = Abre_En_Exportar()
            Pantalla.Fic_Exportar.Text = Pantalla.Fic_Exportar.Text & ".xls"
            Pantalla.Exporta_Xls.PerformClick()
        End Using
        Dim Nombres() As String = Directory.GetFiles(Path.Combine(Carpeta, "EXPORT")).Select(Function(F) Path.GetFileName(F)).ToArray()
        Assert.Contains("CAC_010.XLS", Nombres)
        Assert.DoesNotContain(Nombres, Function(N) N.ToUpper().EndsWith(".XLS.XLS"))
    End Sub

    ' With no export folder (EXPORTDIR) the tab of the exports still opens, its file named after the listing.
    <Fact>
    Public Sub Exportar_Sin_Carpeta_De_Exportacion()
        Parametros("EXPORTDIR", "")
        Using Pantalla As FR_IMPRIMIR = Abre_En_Exportar()
            Assert.Equal("\CAC_010", Pantalla.Fic_Exportar.Text)
        End Using
    End Sub

    ' Enviar email exports the PDF and mails it, attached, through the company's SMTP server (a
    ' receiver in the test on 127.0.0.1); with no address nothing is sent and the program says so.
    <Fact>
    Public Sub Envia_Por_Correo_Y_Sin_Direccion_No()
        Dim Correo As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        Correo.Start()
        Parametros("EXPORTDIR", Carpeta & "\EXPORT", "EMAEMAIL", "tienda@ejemplo.test", "EMASMTP", "127.0.0.1:" & CType(Correo.LocalEndpoint, Net.IPEndPoint).Port)
        ' The screen that opens the print screen, whose instructions send the mail.
        ReDim Comun_Publico.Forms(1)
        Comun_Publico.Forms(1).Panta = New FR_MANT
        Try
            Dim Recibido As Task(Of String) = Task.Run(Function() Recibe_Correo(Correo))
            Using Pantalla As FR_IMPRIMIR = Abre_Pantalla()
                Pantalla.Tab1.SelectedTab = Pestaña(Pantalla.Enviar_ema)
                Espera(Function() Pantalla.Enviar_ema.Visible)
                Pantalla.Email.Text = ""
                Pantalla.Enviar_ema.PerformClick()
                Assert.Contains("No se pudo enviar el email", Mensajes.Textos)
                Assert.False(Recibido.IsCompleted)

                Pantalla.Email.Text = "cliente@ejemplo.test"
                Pantalla.Enviar_ema.PerformClick()
                Assert.True(Recibido.Wait(10000))
                Assert.Contains("RCPT TO:<cliente@ejemplo.test>", Recibido.Result)
                Assert.Contains("content-disposition: attachment; filename=CAC_010.PDF", Recibido.Result)
                Assert.Contains("Envío realizado", Mensajes.Textos)
            End Using
        Finally
            Correo.Stop()
        End Try
    End Sub

    ' An invoice whose mail can't be sent (no address) is not marked as e-mailed.
    <Fact>
    Public Sub Factura_Sin_Envio_No_Se_Marca_Enviada()
        ReDim Comun_Publico.Forms(1)
        Comun_Publico.Forms(1).Panta = New FR_MANT
        ' Today as the start sets it (Datos).
        Comun_Publico.Glo_Hoy = Format(Today, "dd/MM/yyyy")
        Using Deshacer As New Deshacer
            Deshacer.Filas("DELETE FROM CFC WHERE DOCCFC = 'FAC' AND TIPCFC = '0' AND NUMCFC = 9901",
                           "INSERT INTO CFC (DOCCFC, TIPCFC, NUMCFC, EMSONCFC) VALUES ('FAC', '0', 9901, 'N')")
            Comun_Publico.Imprime("CFC*.RPT", "{CFC.DOCCFC} = ""FAC"" AND {CFC.TIPCFC} = ""0"" AND {CFC.NUMCFC} = 9901", "", "", "", "", "1", False, "", "", "", False, -1)
            Using Pantalla As FR_IMPRIMIR = System.Windows.Forms.Application.OpenForms.OfType(Of FR_IMPRIMIR).Single()
                Espera(Function() Pantalla.Listado.Text <> "")
                Pantalla.Tab1.SelectedTab = Pestaña(Pantalla.Enviar_ema)
                Espera(Function() Pantalla.Enviar_ema.Visible)
                Pantalla.Email.Text = ""
                Pantalla.Enviar_ema.PerformClick()
            End Using
            Assert.Contains("No se pudo enviar el email", Mensajes.Textos)
            Assert.Equal("N", Comun_Publico.Sel_Valores("", "SELECT EMSONCFC FROM CFC WHERE DOCCFC = 'FAC' AND TIPCFC = '0' AND NUMCFC = 9901").Tables(0).Rows(0)(0))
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

    ' A listing found in none of the folders tells its caller so (Hay_Error), as the e-mail of the
    ' export (FR_IMPRIMIR.Enviar_Email) sends nothing then.
    <Fact>
    Public Sub Exportar_Listado_No_Encontrado_Da_Error()
        Dim Hay_Error As Boolean
        Comun_Publico.Exportar_Listado("PDF", "L99.RPT", Carpeta & "\NUEVO.PDF", "N", "", "", "", "", "", Hay_Error)
        Assert.True(Hay_Error)
    End Sub

    ' An export with no definition of its file's fields: answered Yes to "¿Desea crearla ahora?", M-CFGEXP
    ' opens and the user saves one (three fields and their titles); the export then follows it.
    <Fact>
    Public Sub Exportacion_Sigue_La_Definicion_Creada_En_M_CFGEXP()
        ScreensTests.Inicia()
        Parametros("EXPORTDIR", Carpeta & "\EXPORT")
        Mensajes.Dispose()
        ' The user fills M-CFGEXP once it shows.
        Dim Cfgexp As New System.Windows.Forms.Timer With {.Interval = 100}
        AddHandler Cfgexp.Tick, Sub()
                                    Dim F As FR_MANT = System.Windows.Forms.Application.OpenForms.OfType(Of FR_MANT)().FirstOrDefault(Function(P) P.Visible)
                                    If F Is Nothing Then Exit Sub
                                    Cfgexp.Stop()
                                    F.BeginInvoke(Sub()
                                                      ScreensTests.Paso(F, "Selecciona", False, "", "", "", "")
                                                      ScreensTests.Paso(F, "Altas")
                                                      F.Texto("CODCFGEXP").Text = "CAC"
                                                      F.Texto("NOMCFGEXP").Text = "LINEAS DE ALBARAN"
                                                      F.Texto("CAMCFGEXP").Text = "NUMCAC,CODDAC,DESDAC"
                                                      F.Texto("COLCFGEXP").Text = "Albarán,Artículo,Descripción"
                                                      ScreensTests.Paso(F, "Graba_Datos", "")
                                                      ScreensTests.Paso(F, "Cancelar")
                                                      Cierra_Pantalla(F)
                                                  End Sub)
                                End Sub
        ' A definition of the user's is set aside (~CAC) and put back.
        Using Pregunta As New Mensajes_Del_Programa("¿Desea crearla ahora?"), Deshacer As New Deshacer
            Deshacer.Aparta("CFGEXP", "CODCFGEXP", "CAC", "~CAC")
            Try
                Cfgexp.Start()
                Using Pantalla As FR_IMPRIMIR = Abre_En_Exportar()
                    Pantalla.Exportar_Tab.PerformClick()
                End Using
                Dim Lineas() As String = File.ReadAllLines(Path.Combine(Carpeta, "EXPORT", "CAC_010.TXT"))
                Assert.Equal("Albarán" & vbTab & "Artículo" & vbTab & "Descripción", Lineas(0))
                Assert.Equal("1" & vbTab & "'0001'" & vbTab & "'MANZANA GOLDEN KG'", Lineas(1).TrimEnd(CChar(vbTab)))
                Assert.Equal(4, Lineas.Length)
            Finally
                Cfgexp.Dispose()
            End Try
        End Using
    End Sub

    ' With EXPORTDIR "ftp" the exported PDF goes, answered Yes, to the note's folder of the company on
    ' the FTP server (FUN-CARPETAFTP): the server of scripts/ftp.sh, with the company's folder, where the
    ' folder of a new note is made (and removed after, for the next run).
    <Fact>
    Public Sub Exportacion_Se_Sube_A_La_Carpeta_Ftp()
        If Environment.GetEnvironmentVariable("PRINEREX_FTP") Is Nothing Then Environment.SetEnvironmentVariable("PRINEREX_FTP", "127.0.0.1:2121")
        Dim Ftp As String = Path.Combine(If(Environment.GetEnvironmentVariable("PRINEREX_FTP_DIR"), "/var/tmp/prinerex-ftp"), "raiz", "jalmera", "archivos", "EMP1", "DOCE-ALB01")
        Parametros("EXPORTDIR", "ftp")
        Mensajes.Dispose()
        ' A folder already there keeps its files: only the upload goes.
        Dim Habia() As String = If(Directory.Exists(Ftp), Directory.GetFiles(Ftp), Nothing)
        Comun_Publico.Glo_Catalogo = "EMP1"
        ReDim Comun_Publico.Forms(1)
        Comun_Publico.Forms(1).Panta = New FR_MANT
        Using U As New Mensajes_Del_Programa("¿Desea subir el archivo generado")
            Try
                Using Pantalla As FR_IMPRIMIR = Abre_En_Exportar()
                    Pantalla.Exportar_PDF.PerformClick()
                End Using
                Dim Exportado As String = Directory.GetFiles(Path.Combine(Carpeta, "SOFYSDAT", "EMP1", "EXPORT"), "CAC_010_*.PDF").Single()
                Assert.Equal(File.ReadAllBytes(Exportado), File.ReadAllBytes(Path.Combine(Ftp, Path.GetFileName(Exportado))))
                Assert.DoesNotContain(U.Textos, Function(M) M.Contains("Err"))
            Finally
                If Habia IsNot Nothing Then
                    For Each Subido In Directory.GetFiles(Ftp).Except(Habia)
                        File.Delete(Subido)
                    Next
                ElseIf Directory.Exists(Ftp) Then
                    Directory.Delete(Ftp, True)
                End If
            End Try
        End Using
    End Sub

    ' FUN-IMPRIMETXT: the text goes straight to the printer (Imprime_Texto_Directamente).
    <Fact>
    Public Sub Texto_Directo_A_La_Impresora()
        Using F As New FR_MANT
            F.Procesa_Funcion("(FUN-IMPRIMETXT=TEXTO DE PRUEBA|" & Cola & "|0|0)")
        End Using
        Espera_Trabajo()
        Assert.Empty(Mensajes.Textos)
    End Sub

    ' FUN-PRINTPDF--: a PDF exported by the program is printed by Acrobat (the stand-in of
    ' stubs/Programas, registered in App Paths as the start does it) on the default queue.
    <Fact>
    Public Sub Pdf_Impreso_Con_Acrobat()
        Dim Hay_Error As Boolean
        Dim Fichero As String = Carpeta & "\FACTURA.PDF"
        Comun_Publico.Exportar_Listado("PDF", "CAC_010.RPT", Fichero, "N", Seleccion, "", "", "", "", Hay_Error)
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Programas.exe"), Path.Combine(Carpeta, "AcroRd32.exe"))
        Dim Registro As String = "SOFTWARE\Microsoft\Windows\CurrentVersion\App Paths\AcroRd32.exe"
        ' The start's own registration, if any, goes back after.
        Dim Registrado As Object = Microsoft.Win32.Registry.GetValue("HKEY_LOCAL_MACHINE\" & Registro, "", Nothing)
        Microsoft.Win32.Registry.LocalMachine.CreateSubKey(Registro).SetValue("", Path.Combine(Carpeta, "AcroRd32.exe"))
        Try
            Using F As New FR_MANT
                F.Procesa_Funcion("(FUN-PRINTPDF--=" & Fichero & ")")
            End Using
        Finally
            If Registrado Is Nothing Then Microsoft.Win32.Registry.LocalMachine.DeleteSubKeyTree(Registro) Else Microsoft.Win32.Registry.LocalMachine.CreateSubKey(Registro).SetValue("", Registrado)
        End Try
        Espera_Trabajo()
        Assert.Empty(Mensajes.Textos)
    End Sub

    ' FUN-CREA-WORD-: a Word template of the user's, its fields @@ filled with customer 2's, becomes a
    ' .DOC of the customer's folder (C0000002) under the name given. The company is C:\SOFYSDAT\EMP1 of
    ' the working folder, as the program runs (a name with "/" is refused).
    <Fact>
    Public Sub Plantilla_De_Word_Con_Los_Datos_Del_Cliente()
        Dim Hecho As String = Documento_De_Word("CARTA.DOC", "Sr. @@RZSCLI__________, de @@POBCLI. Tel. @@TELCLI__." & vbCrLf, "carta")
        Assert.Equal("Sr. ACME COMERCIAL SL , de VALENCIA. Tel. 960000001 ." & vbCrLf, File.ReadAllText(Hecho))
        ' Word, which then opens it, is not on this machine: the program says so.
        Assert.Equal("AVISO: No se pudo abrir C:\SOFYSDAT\EMP1\C0000002\" & Path.GetFileName(Hecho), Mensajes.Textos.Single().Split(vbCr)(0))
    End Sub

    ' An expression ###F...### of the template with '#' and '##' in it keeps them, and its result fills the
    ' expression's width.
    <Fact>
    Public Sub Plantilla_De_Word_Con_Almohadillas_En_Una_Expresion()
        Dim Hecho As String = Documento_De_Word("REF.DOC", "Ref.###FUN-CONCATENAR=N.#1|-##2###." & vbCrLf, "ref")
        Assert.Equal("Ref.   " & "N.#1-##2".PadRight(24) & "   ." & vbCrLf, File.ReadAllText(Hecho))
    End Sub

    ''' <summary>
    ''' FUN-CREA-WORD- for customer 2 on the template Plantilla (its text given) of the company, as in
    ''' Plantilla_De_Word_Con_Los_Datos_Del_Cliente, answered with the name Nombre; gives the document made.
    ''' </summary>
    Private Function Documento_De_Word(Plantilla As String, Texto As String, Nombre As String) As String
        Dim Anterior As String = Directory.GetCurrentDirectory()
        Directory.CreateDirectory(Path.Combine(Carpeta, "C:", "SOFYSDAT", "EMP1"))
        File.WriteAllText(Path.Combine(Carpeta, "C:", "SOFYSDAT", "EMP1", Plantilla), Texto)
        Directory.SetCurrentDirectory(Carpeta)
        Comun_Publico.Glo_Path = "C:\SOFYSDAT\EMP1\"
        Try
            Using F As New FR_MANT, R As New Respuestas_Al_Programa("Indique nombre del documento", Nombre)
                F.Procesa_Funcion("(FUN-CREA-WORD-=|||2|" & Plantilla & "|CLI)")
            End Using
        Finally
            Directory.SetCurrentDirectory(Anterior)
        End Try
        Return Directory.GetFiles(Path.Combine(Carpeta, "C:", "SOFYSDAT", "EMP1", "C0000002"), "DOC*-" & Nombre & ".DOC").Single()
    End Function

    ' FUN-CREA-WORD- for a customer that isn't there: the program says so and makes no document.
    <Fact>
    Public Sub Plantilla_De_Word_De_Un_Cliente_Que_No_Existe()
        Using F As New FR_MANT
            F.Procesa_Funcion("(FUN-CREA-WORD-=|||9999999|CARTA.DOC|CLI)")
        End Using
        Assert.Equal("Cliente no encontrado", Mensajes.Textos.Single())
    End Sub

    ' A template that stops the copy half-way (its last field runs into the file's end) leaves no file
    ' open, so the next document is made.
    <Fact>
    Public Sub Plantilla_De_Word_Que_Falla_No_Deja_Ficheros_Abiertos()
        Dim Anterior As String = Directory.GetCurrentDirectory()
        Directory.CreateDirectory(Path.Combine(Carpeta, "C:", "SOFYSDAT", "EMP1"))
        File.WriteAllText(Path.Combine(Carpeta, "C:", "SOFYSDAT", "EMP1", "CORTA.DOC"), "Sr. @@RZSCLI")
        File.WriteAllText(Path.Combine(Carpeta, "C:", "SOFYSDAT", "EMP1", "CARTA.DOC"), "Sr. @@RZSCLI__________." & vbCrLf)
        Directory.SetCurrentDirectory(Carpeta)
        Comun_Publico.Glo_Path = "C:\SOFYSDAT\EMP1\"
        Try
            Using F As New FR_MANT
                Using R As New Respuestas_Al_Programa("Indique nombre del documento", "corta")
                    Assert.Throws(Of EndOfStreamException)(Function() F.Procesa_Funcion("(FUN-CREA-WORD-=|||2|CORTA.DOC|CLI)"))
                End Using
                Using R As New Respuestas_Al_Programa("Indique nombre del documento", "carta")
                    F.Procesa_Funcion("(FUN-CREA-WORD-=|||2|CARTA.DOC|CLI)")
                End Using
            End Using
        Finally
            Directory.SetCurrentDirectory(Anterior)
        End Try
        Dim Hecho As String = Directory.GetFiles(Path.Combine(Carpeta, "C:", "SOFYSDAT", "EMP1", "C0000002"), "DOC*-carta.DOC").Single()
        Assert.Equal("Sr. ACME COMERCIAL SL ." & vbCrLf, File.ReadAllText(Hecho))
    End Sub

    ''' <summary>
    ''' The preview tab of Pantalla chosen on a company that isn't on SQL Server (CR_Vista_Previa's own
    ''' path); gives the report it shows.
    ''' </summary>
    Private Function Previa_Sin_Sql_Server(Pantalla As FR_IMPRIMIR) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Comun_Publico.SqlServer = False
        Try
            Pantalla.Tab1.SelectedIndex = 1
        Finally
            Comun_Publico.SqlServer = True
        End Try
        Return Pantalla.CrPanta.ReportSource
    End Function

    ''' <summary>FR_IMPRIMIR as HER-IM2 opens it on delivery note 1, with its listing chosen.</summary>
    Private Function Abre_Pantalla() As FR_IMPRIMIR
        Comun_Publico.Imprime("CAC*.RPT", Seleccion, Seleccion_Sql, "", "", "", "1", False, "", "", "", False, -1)
        Dim Pantalla As FR_IMPRIMIR = System.Windows.Forms.Application.OpenForms.OfType(Of FR_IMPRIMIR).Single()
        Espera(Function() Pantalla.Listado.Text <> "")
        Assert.Equal(Carpeta & "\BRALETRO-S7\CAC_010.RPT", Pantalla.Listado.Text)
        Return Pantalla
    End Function

    ''' <summary>Abre_Pantalla on the tab of the exports, with its file named and not to be opened.</summary>
    Private Function Abre_En_Exportar() As FR_IMPRIMIR
        Dim Pantalla As FR_IMPRIMIR = Abre_Pantalla()
        Pantalla.Abre_Fic.Checked = False
        Pantalla.Tab1.SelectedTab = Pestaña(Pantalla.Exportar_PDF)
        Espera(Function() Pantalla.Fic_Exportar.Text <> "")
        Return Pantalla
    End Function

    ' The Report Builder preview puts the text typed on the listing's screen (M-CAC's CLICAC for the
    ' listing's SET @TXT_CLICAC, in the listing as RdlsRam_Cargado keeps it) in the listing's data.
    <Fact>
    Public Sub Vista_Previa_Rdl_Con_El_Texto_De_La_Pantalla()
        ScreensTests.Iniciado = False
        Try
            Using F As FR_MANT = ScreensTests.Abre("M-CAC"), Pantalla As New FR_IMPRIMIR
                F.Texto("CLICAC").Text = "O'BRIEN ""2"""
                Comun_Publico.Comm_PantallaTextosListado = Comun_Publico.IForm("M-CAC")
                Dim Rdl As New Comun_Publico.Rdl_Str With {.FilePath = Carpeta & "\TEXTOS.RDL", .XmlRdl = New Xml.XmlDocument(), .TablasRdl = {"", "CAC"},
                    .JoinsRdl = {"", ""}, .CamposRdl = {"", "*"}, .ComandTextRdl = {"", "DECLARE @TXT_CLICAC VARCHAR(40)" & vbCr & "SET @TXT_CLICAC = 'NADIE'" & vbCr & "SELECT @TXT_CLICAC AS TEXTO"}}
                Rdl.XmlRdl.LoadXml("<Report/>")
                Comun_Publico.Rdls = If(Comun_Publico.Rdls, {Rdl}).Concat({Rdl}).ToArray()
                Pantalla.Listado.Text = Rdl.FilePath
                GetType(FR_IMPRIMIR).GetMethod("RDL_Vista_Previa", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(Pantalla, Nothing)
                Assert.Empty(Mensajes.Textos)
                Dim Cr As Microsoft.Reporting.WinForms.ReportViewer = GetType(FR_IMPRIMIR).GetProperty("Cr", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(Pantalla)
                Dim Datos As List(Of Microsoft.Reporting.WinForms.ReportDataSource) = GetType(Microsoft.Reporting.WinForms.ReportDataSourceCollection).GetField("Lista",
                    Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(Cr.LocalReport.DataSources)
                Assert.Equal("O'BRIEN ""2""", CType(Datos.Single().Value, DataTable).Rows(0)(0))
            End Using
        Finally
            ScreensTests.Iniciado = False
        End Try
    End Sub

    Private Shared Function Impreso() As String
        Return Trim(Comun_Publico.Sel_Valores("", "SELECT IMSONCAC FROM CAC WHERE DOCCAC = @P1 AND NUMCAC = @P2", "ALB", 1).Tables(0).Rows(0)(0))
    End Function

    ''' <summary>The job of one page that the print queue wrote.</summary>
    Private Sub Espera_Trabajo()
        Espera(Function() File.Exists(Salida) AndAlso New FileInfo(Salida).Length > 0)
        Dim Trabajo As String = File.ReadAllText(Salida)
        Assert.StartsWith("%!PS", Trabajo)
        Assert.Single(Text.RegularExpressions.Regex.Matches(Trabajo, "^%%Page: ", Text.RegularExpressions.RegexOptions.Multiline))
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
