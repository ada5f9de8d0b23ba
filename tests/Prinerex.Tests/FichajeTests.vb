Imports System.Reflection
Imports System.Windows.Forms
Imports MailKit
Imports MimeKit
Imports Prinerex

' The jobs from their starts: the clock-in and race screens (db/config.sql) with FR_MANT's
' timer, the signature box, the pharmacy wholesaler (catalogue and orders, with the server of
' stubs/ServidorPedidos), the phone and SMS (stubs/Centralita, stubs/ServidorSms), the e-mailed photos
' (the IMAP server of scripts/imap.sh) and the Outlook inbox orders (stubs/Office). They need the services
' of scripts/test.sh and the company's own parameters (db/empresa.sql), read as the start reads them.
Public Class FichajeTests
    Implements IDisposable

    Private ReadOnly Mensajes As New Mensajes_Del_Programa
    Private ReadOnly Carpeta As String
    Private ReadOnly Deshacer As New Deshacer

    Public Sub New()
        Carpeta = Carpeta_Nueva("fichaje")
        Comun_Publico.WsofysPath = Carpeta
        Comun_Publico.Glo_Desarrollo = False
        Comun_Publico.Glo_DesarrolloBraletro = False
        Comun_Publico.Ejecutando_Tarea = False
        Comun_Publico.Depura_Fic = False
        Comun_Publico.Glo_Catalogo = "EMP1"
        Conecta_Empresa()
        Datos.Inicia("ADMIN", Carpeta & "\", "EMP1")
        Directory.CreateDirectory(Path.Combine(Carpeta, "EMP1"))
        Comun_Publico.Get_Par(True)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The screens close as by their exit button (Saliendo), and their timers stop with them.
        For Each Abierta In If(Comun_Publico.Forms, {}).Where(Function(P) P.Panta IsNot Nothing AndAlso Not P.Panta.IsDisposed)
            Cierra_Pantalla(Abierta.Panta)
        Next
        Mensajes.Dispose()
        Deshacer.Dispose()
    End Sub

    Private Shared Function Dato(Consulta As String) As Object
        Return Datos.Sel(Consulta).Tables(0).Rows(0)(0)
    End Function

    ' The start with the screens' configuration loaded (CONFIG.TXT of install/), as Empresa_Ok leaves it.
    Private Shared Sub Carga_Configuracion()
        ScreensTests.Iniciado = False
        ScreensTests.Inicia()
        ' The scheduled tasks load later in the start (Carga_Tareas), after the clock-in of FICHAUT.
        Comun_Publico.DsTAR = Nothing
    End Sub

    Private Shared Function Pantalla(Nombre As String) As FR_MANT
        Return Comun_Publico.Forms(Comun_Publico.IForm(Nombre)).Panta
    End Function

    ' Clock-in: the start (FICHAUT S) opens U-PIST-CLU, whose timer shows the time and date, locked,
    ' and the user's clock-ins of the day; FICHAR records the entry once. The touch screen U-TAC-CLU
    ' records the next one (the exit) when it opens and closes itself when its count ends. What is
    ' recorded is what the other jobs check (Fichado_Inicio).
    <Fact>
    Public Sub Fichaje_Entrada_Y_Salida_Desde_El_Inicio()
        Carga_Configuracion()
        Deshacer.Filas("DELETE FROM CTR WHERE USUCTR = 'ADMIN' AND TXTCTR LIKE 'FICHAJE%'")
        Assert.False(Version7.Fichado_Inicio())
        Dim Vistos As New List(Of String)
        Dim Espera As New Timer With {.Interval = 200}
        AddHandler Espera.Tick, Sub()
                                    If Comun_Publico.IForm("U-PIST-CLU") = -1 OrElse Not Pantalla("U-PIST-CLU").Visible Then Exit Sub
                                    Espera.Stop()
                                    Dim F As FR_MANT = Pantalla("U-PIST-CLU")
                                    Reloj(F)
                                    Vistos.Add(F.Texto("FECHA").Text & "|" & F.Texto("HORA").ReadOnly & "|" & F.Boton("HORAMAS").Visible & "|" & F.Texto("FICHAJES").Text)
                                    F.Procesa_Acciones(F.Boton("FICHAR").Acc)
                                    F.Procesa_Acciones(F.Boton("FICHAR").Acc)
                                    Reloj(F)
                                    Vistos.Add(F.Texto("FICHAJES").Text)
                                    F.Close()
                                End Sub
        Espera.Start()
        GetType(FR_INICIO).GetMethod("Fichaje_Automatico", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(New FR_INICIO, Nothing)

        Assert.Equal(Format(Today, "dd/MM/yyyy") & "|True|False|", Vistos(0))
        Assert.Matches("^ENTRADA \d\d:\d\d$", Vistos(1))
        Assert.True(Version7.Fichado_Inicio())

        Comun_Publico.Abre_Pantalla("U-TAC-CLU", "", True)
        Dim Tactil As FR_MANT = Pantalla("U-TAC-CLU")
        Tactil.Texto("CONTADOR").Text = "2"
        Reloj(Tactil)
        Assert.StartsWith("SALIDA ", Tactil.Texto("FICHADO").Text)
        Reloj(Tactil)
        Assert.True(Tactil.IsDisposed OrElse Not Tactil.Visible)
        Assert.Equal(2, CInt(Dato("SELECT COUNT(*) FROM CTR WHERE USUCTR = 'ADMIN' AND TXTCTR LIKE 'FICHAJE%'")))
        Assert.Empty(Mensajes.Textos)
    End Sub

    ' Race timing: while U-M_TAREAS is open its timer gives the arrivals of the march their positions in
    ' order of arrival; U-M_CRONO then shows the runners arrived and those still to come.
    <Fact>
    Public Sub Marcha_Da_Puestos_Y_El_Cronometro_Los_Cuenta()
        Carga_Configuracion()
        Deshacer.Filas("DELETE FROM M_CLA WHERE MARM_CLA = 'PRUEBA'",
              "INSERT INTO M_CLA (MARM_CLA, DORM_CLA, CORM_CLA, CATM_CLA, LLEM_CLA, POSM_CLA) VALUES ('PRUEBA', 11, 1, 'SENIOR', '2026-05-01 10:42:00', 0)",
              "INSERT INTO M_CLA (MARM_CLA, DORM_CLA, CORM_CLA, CATM_CLA, LLEM_CLA, POSM_CLA) VALUES ('PRUEBA', 12, 2, 'SENIOR', '2026-05-01 10:31:00', 0)",
              "INSERT INTO M_CLA (MARM_CLA, DORM_CLA, CORM_CLA, CATM_CLA, LLEM_CLA, POSM_CLA) VALUES ('PRUEBA', 13, 3, 'VETERANO', NULL, 0)")
        Comun_Publico.Par_Tab.Columns("0MARCHA").Caption = "PRUEBA"

        Comun_Publico.Abre_Pantalla("U-M_TAREAS", "", True)
        Reloj(Pantalla("U-M_TAREAS"))
        Assert.Equal(1, CInt(Dato("SELECT POSM_CLA FROM M_CLA WHERE MARM_CLA = 'PRUEBA' AND DORM_CLA = 12")))
        Assert.Equal(2, CInt(Dato("SELECT POSM_CLA FROM M_CLA WHERE MARM_CLA = 'PRUEBA' AND DORM_CLA = 11")))
        Assert.Equal(0, CInt(Dato("SELECT POSM_CLA FROM M_CLA WHERE MARM_CLA = 'PRUEBA' AND DORM_CLA = 13")))

        Comun_Publico.Abre_Pantalla("U-M_CRONO", "", True)
        Dim Crono As FR_MANT = Pantalla("U-M_CRONO")
        Crono.Texto("MARCHA").Text = "PRUEBA"
        ' The clock refreshes the counts on the seconds of race time that are multiples of 5: the race
        ' started 10 seconds ago, at the start of a second.
        Do While Now.Millisecond > 300
            Threading.Thread.Sleep(20)
        Loop
        Comun_Publico.Par_Tab.Columns("0INICIO").Caption = Format(Now.AddSeconds(-10), "HH:mm:ss")
        Reloj(Crono)
        Assert.Equal("2", Crono.Texto("PUESTO").Text)
        Assert.Equal("1", Crono.Texto("FALTAN").Text)
        Assert.Equal("0:00:10", Crono.Texto("TIEMPO").Text)
        Assert.Empty(Mensajes.Textos)
    End Sub

    ' The on-screen signature box: FIRMAR-BOR puts it blank, with its text lines, on the screen; what
    ' is drawn in it with the mouse is kept by FIRMAR-GUA as FIRMA.jpg in the program's folder.
    <Fact>
    Public Sub Firma_En_Pantalla_Se_Guarda()
        Dim F As New FR_MANT
        F.Procesa_Funcion("(FUN-FIRMAR-BOR=ALBARAN 1|CLIENTE ACME|)")
        Dim Recuadro As PictureBox = F.Controls.OfType(Of PictureBox)().Single(Function(P) P.Name = "FirmaPicture")
        Raton(Recuadro, "OnMouseDown", 100, 150)
        For X As Integer = 110 To 500 Step 10
            Raton(Recuadro, "OnMouseMove", X, If(X Mod 20 = 0, 130, 180))
        Next
        Raton(Recuadro, "OnMouseUp", 500, 150)
        F.Procesa_Funcion("(FUN-FIRMAR-GUA=)")

        Using Imagen As New Drawing.Bitmap(Path.Combine(Carpeta, "FIRMA.jpg"))
            Assert.Equal(Recuadro.Size, Imagen.Size)
            Dim Oscuros = Function(Y0 As Integer, Y1 As Integer) Enumerable.Range(Y0, Y1 - Y0).Sum(Function(Y) Enumerable.Range(0, Imagen.Width).Count(Function(X) Imagen.GetPixel(X, Y).GetBrightness() < 0.5))
            Assert.InRange(Oscuros(10, 70), 50, 6000)
            Assert.InRange(Oscuros(125, 190), 200, 6000)
            Assert.Equal(0, Oscuros(100, 120))
        End Using
    End Sub

    ' A PDF signed (FUN-FIRMAR----): the PDF picked in the folder FIRMAR gets the start's mark
    ' (install/FIRMA_V.PNG, on the program's drive C: as scripts/start.sh lays it out) and is signed
    ' with the certificate of SIICER, whose password is the program's, into its "_firmado" copy.
    <Fact>
    Public Sub Pdf_Elegido_Se_Firma()
        Dim Anterior As String = Directory.GetCurrentDirectory()
        Dim Unidad As String = Carpeta_Nueva("firmar")
        Dim Firmar As String = Path.Combine(Unidad, "C:", "SOFYSDAT", "FIRMAR")
        Directory.CreateDirectory(Firmar)
        Directory.CreateDirectory(Path.Combine(Unidad, "C:", "WSOFYS-7"))
        File.Copy(Path.Combine(ScreensTests.Raiz(), "install", "FIRMA_V.PNG"), Path.Combine(Unidad, "C:", "WSOFYS-7", "FIRMA_V.PNG"))
        Using Pdf As New PdfSharp.Pdf.PdfDocument
            Pdf.AddPage()
            Pdf.Save(Path.Combine(Firmar, "Contrato.pdf"))
        End Using
        ' The company's certificate, in the PKCS#12 encryption that Mono reads (README).
        Dim Certificado As String = Path.Combine(Unidad, "EMPRESA.p12")
        For Each Orden As String In {"req -x509 -newkey rsa:2048 -nodes -keyout clave.pem -out cert.pem -days 2 -subj /CN=EMP1",
                                     "pkcs12 -export -inkey clave.pem -in cert.pem -out " & Certificado & " -passout pass:<CERTIFICATE_PASSWORD> -keypbe PBE-SHA1-3DES -certpbe PBE-SHA1-3DES -macalg sha1"}
            Using Openssl As Diagnostics.Process = Diagnostics.Process.Start(New Diagnostics.ProcessStartInfo("openssl", Orden) With {.WorkingDirectory = Unidad, .UseShellExecute = False, .RedirectStandardError = True})
                Openssl.StandardError.ReadToEnd()
                Openssl.WaitForExit()
            End Using
        Next
        Parametros("SIICER", Certificado)
        ' The user picks the PDF in the file dialog.
        Dim Elige As New Timer With {.Interval = 100}
        AddHandler Elige.Tick, Sub()
                                   For Each F As Form In Application.OpenForms.Cast(Of Form)().Where(Function(D) D.GetType().Name = "DialogForm").ToList()
                                       Elige.Stop()
                                       Dim Dialogo As Object = F.GetType().GetField("owner", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(F)
                                       CType(GetType(FileDialog).GetField("fileNameComboBox", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Dialogo), ComboBox).Text = Path.Combine(Firmar, "Contrato.pdf")
                                       CType(GetType(FileDialog).GetField("openSaveButton", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Dialogo), Button).PerformClick()
                                   Next
                               End Sub
        Directory.SetCurrentDirectory(Unidad)
        Try
            Elige.Start()
            Call New FR_MANT().Procesa_Funcion("(FUN-FIRMAR----=)")
        Finally
            Elige.Dispose()
            Directory.SetCurrentDirectory(Anterior)
        End Try

        Dim Firmado As String = Path.Combine(Firmar, "Contrato_firmado.PDF")
        Using Pdf As UglyToad.PdfPig.PdfDocument = UglyToad.PdfPig.PdfDocument.Open(Firmado)
            Assert.Single(Pdf.GetPage(1).GetImages())
        End Using
        Dim Texto As String = System.Text.Encoding.GetEncoding(28591).GetString(File.ReadAllBytes(Firmado))
        Assert.Contains("/ByteRange", Texto)
        Assert.Empty(Mensajes.Textos)
    End Sub

    ' The wholesaler's catalogue: new articles with their description, family (family 1 when the
    ' line has none), price (PVL when the PVP is 0), VAT, codes; an article already there keeps its
    ' description and takes the new price. The families of the wholesaler are created.
    <Fact>
    Public Sub Catalogo_Del_Mayorista_Crea_Y_Actualiza_Articulos()
        Deshacer.Filas("DELETE FROM ART WHERE CODART IN ('700001', '700002')")
        Deshacer.Filas("DELETE FROM FAM WHERE CODFAM IN (4, 5, 10, 11, 12, 13, 14, 15, 16, 20, 21, 22, 23, 24, 25, 26, 27, 28, 29, 30, 31, 32, 40, 41, 42, 50, 55, 60, 70, 72, 73, 74)")
        Dim Linea = Function(Codigo As String, Descripcion As String, Familia As String, Pvp As String, Pvl As String, Ean As String)
                        Return "1" & "00000000" & Codigo & "6" & Descripcion.PadRight(40) & " " & Familia & "ENVLOT001" & Pvp & Pvl & "2" & "CN0001" & " " & Ean & Space(6) & Space(19)
                    End Function
        Dim Fichero As String = Path.Combine(Carpeta, "CATALOGO.TXT")
        File.WriteAllLines(Fichero, {Linea("700001", "CREMA HIDRATANTE", "30", "00001250", "00000990", "8470000000011"),
                                     Linea("700002", "TIRITAS", "  ", "00000000", "00000345", "8470000000028")})
        Dim F As New FR_MANT
        F.Procesa_Funcion("(FUN-ARTCENTROF=" & Fichero & ")")
        Datos.Sql("UPDATE ART SET DESART = 'CREMA DE LA TIENDA' WHERE CODART = '700001'", "", False, True)
        File.WriteAllLines(Fichero, {Linea("700001", "CREMA HIDRATANTE", "30", "00001399", "00000990", "8470000000011")})
        F.Procesa_Funcion("(FUN-ARTCENTROF=" & Fichero & ")")

        Dim Art As DataTable = Datos.Sel("SELECT CODART, DESART, FAMART, PV1ART, IVAART, EANART FROM ART WHERE CODART IN ('700001', '700002') ORDER BY CODART").Tables(0)
        Assert.Equal({"700001|CREMA DE LA TIENDA|30|13,99|2|8470000000011", "700002|TIRITAS|1|3,45|2|8470000000028"},
                     Art.Rows.Cast(Of DataRow).Select(Function(R) Trim(R(0)) & "|" & Trim(R(1)) & "|" & R(2) & "|" & CDbl(R(3)) & "|" & Trim(R(4)) & "|" & Trim(R(5))).ToArray())
        Assert.Equal("DERMOFARMACIA", Trim(Dato("SELECT NOMFAM FROM FAM WHERE CODFAM = 30")))
        Assert.Empty(Mensajes.Textos)
    End Sub

    ' An order to the wholesaler: the closed order goes to the order server of SERVFARMA (the stand-in
    ' of scripts/servidores.sh, with its stock), its shortages come back and are taken off the lines,
    ' and the order is marked sent.
    <Fact>
    Public Sub Pedido_Al_Mayorista_Apunta_Las_Faltas()
        Dim Servidor As String = Path.Combine(Environment.GetEnvironmentVariable("PRINEREX_SERVIDORES"), "pedidos")
        File.WriteAllLines(Path.Combine(Servidor, "EXISTENCIAS.TXT"), {"8400000000017;3", "8400000000031;50"})
        Deshacer.Filas("DELETE FROM DIP WHERE PRODIP = 90")
        Deshacer.Filas("DELETE FROM PRO WHERE CODPRO = 90", "INSERT INTO PRO (CODPRO, NOMPRO) VALUES (90, 'CENTRO FARMACEUTICO')")
        Deshacer.Filas("DELETE FROM CPP WHERE NUMCPP = 9901", "INSERT INTO CPP (DOCCPP, TIPCPP, NUMCPP, PROCPP, FECCPP, NRECPP, ENVSNCPP) VALUES ('PED', '0', 9901, 90, '2026-05-04', 'CERRADO', 'N')")
        Deshacer.Filas("DELETE FROM DPP WHERE CDPDPP = 9901",
              "INSERT INTO DPP (DOCDPP, TIPDPP, CDPDPP, LINDPP, CODDPP, CANDPP, ALMDPP) VALUES ('PED', '0', 9901, 1, '0001', 5, 1), ('PED', '0', 9901, 2, '0003', 12, 1)")

        Dim Respuesta As String = New FR_MANT().Procesa_Funcion("(FUN-PEDIDOFARM=PED|0|9901)")

        Assert.Equal("2015" & "8400000000017" & "0002" & vbCrLf, Respuesta)
        Assert.Contains("1020" & "8400000000031" & "0012", File.ReadAllText(Path.Combine(Servidor, "PEDIDOS.TXT")))
        Assert.Equal("3|2", Dato("SELECT CONCAT(CAST(CANDPP AS SIGNED), '|', CAST(FALDPP AS SIGNED)) FROM DPP WHERE CDPDPP = 9901 AND LINDPP = 1"))
        Assert.Equal(12, CInt(Dato("SELECT CANDPP FROM DPP WHERE CDPDPP = 9901 AND LINDPP = 2")))
        Assert.Equal("ENVIADO|S", Dato("SELECT CONCAT(TRIM(NRECPP), '|', ENVSNCPP) FROM CPP WHERE NUMCPP = 9901"))
        Assert.Empty(Mensajes.Textos)
    End Sub

    ' An order server given as a literal address with no name record (SERVFARMA 127.0.0.2, where nothing
    ' listens): the address is tried as it is, and the failed connection is said and returned, the order unsent.
    <Fact>
    Public Sub Pedido_Al_Mayorista_Por_Una_Ip_Sin_Nombre_Dice_Que_No_Conecta()
        Deshacer.Filas("DELETE FROM PRO WHERE CODPRO = 90", "INSERT INTO PRO (CODPRO, NOMPRO) VALUES (90, 'CENTRO FARMACEUTICO')")
        Deshacer.Filas("DELETE FROM CPP WHERE NUMCPP = 9901", "INSERT INTO CPP (DOCCPP, TIPCPP, NUMCPP, PROCPP, FECCPP, NRECPP, ENVSNCPP) VALUES ('PED', '0', 9901, 90, '2026-05-04', 'CERRADO', 'N')")
        Parametros("SERVFARMA", "127.0.0.2:5000")

        Assert.Equal("Connection failed", New FR_MANT().Procesa_Funcion("(FUN-PEDIDOFARM=PED|0|9901)"))
        Assert.Equal("CERRADO|N", Dato("SELECT CONCAT(TRIM(NRECPP), '|', ENVSNCPP) FROM CPP WHERE NUMCPP = 9901"))
        Assert.Contains("refused", Mensajes.Textos.Single())
    End Sub

    ' The phone exchange: a call dials the number on the phone (PRINEREX_TELEFONO) and an SMS goes to the
    ' SMS server (PRINEREX_SMS), whatever server the user confirms in the program's prompts.
    <Fact>
    Public Sub Llamada_Y_Sms_Por_La_Centralita()
        Dim Telefono As String = Environment.GetEnvironmentVariable("PRINEREX_TELEFONO")
        Dim Sms As String = Path.Combine(Environment.GetEnvironmentVariable("PRINEREX_SERVIDORES"), "sms", "SMS.TXT")
        Dim Antes As Integer = If(File.Exists(Sms), File.ReadAllLines(Sms).Length, 0)
        Using New Respuestas_Al_Programa("Servidor:", "192.168.0.88", "Puerto:", "65005")
            Dim F As New FR_MANT
            F.Procesa_Funcion("(FUN-TELEFONO-L=600111222)")
            F.Procesa_Funcion("(FUN-TELEFONO-M=600111222|Su pedido está listo)")
        End Using

        Assert.EndsWith(";600111222", File.ReadAllLines(Path.Combine(Telefono, "LLAMADAS.TXT")).Last())
        Dim Lineas() As String = File.ReadAllLines(Sms)
        Assert.Equal(Antes + 1, Lineas.Length)
        Assert.EndsWith(";600111222;Su pedido está listo", Lineas.Last())
        Assert.Empty(Mensajes.Textos)
    End Sub

    ' WhatsApp (FUN-WHATSAPP1-): a message to two numbers, each posted to the service of SERVWHATS (the
    ' stand-in of scripts/servidores.sh), which keeps it; the program says each was sent.
    <Fact>
    Public Sub Whatsapp_A_Dos_Telefonos()
        Dim Recibidos As String = Path.Combine(Environment.GetEnvironmentVariable("PRINEREX_SERVIDORES"), "whatsapp", "WHATSAPP.TXT")
        Dim Antes As Integer = If(File.Exists(Recibidos), File.ReadAllLines(Recibidos).Length, 0)
        Dim F As New FR_MANT
        For Each Numero As String In {"+34600111222", "+34600333444"}
            F.Procesa_Funcion("(FUN-WHATSAPP1-=" & Numero & "|Su pedido está listo)")
        Next

        Assert.Equal({";+34600111222;Su pedido está listo", ";+34600333444;Su pedido está listo"},
                     File.ReadAllLines(Recibidos).Skip(Antes).Select(Function(L) Mid(L, 20)))
        Assert.Equal({"Mensaje enviado correctamente", "Mensaje enviado correctamente"}, Mensajes.Textos)
    End Sub

    ' The e-mailed photos: from the mailbox of FOTOSSERV/FOTOSCTA (the IMAP server of scripts/imap.sh),
    ' a photo whose subject names an order is saved in that order's folder, under the mail's date and
    ' the photo's name, and the mail is marked read.
    <Fact>
    Public Sub Fotos_Del_Correo_Van_A_La_Carpeta_Del_Pedido()
        Deshacer.Filas("DELETE FROM CPC WHERE NUMCPC = 2056951", "INSERT INTO CPC (DOCCPC, TIPCPC, NUMCPC, CLICPC) VALUES ('PED', '0', 2056951, 2)")
        Dim Foto() As Byte
        Using Imagen As New Drawing.Bitmap(16, 16), Memoria As New MemoryStream
            Imagen.Save(Memoria, Drawing.Imaging.ImageFormat.Jpeg)
            Foto = Memoria.ToArray()
        End Using
        Dim Correo As New MimeMessage
        Correo.From.Add(New MailboxAddress("Técnico", "tecnico.externo@ejemplo.test"))
        Correo.To.Add(New MailboxAddress("Fotos", "fotos@ejemplo.test"))
        Correo.Subject = "Pedido 2056951"
        Correo.Date = New DateTimeOffset(2026, 5, 4, 9, 30, 0, TimeSpan.Zero)
        Dim Cuerpo As New BodyBuilder With {.TextBody = "Foto del montaje"}
        Cuerpo.Attachments.Add("montaje.jpg", Foto, New ContentType("image", "jpeg"))
        Correo.Body = Cuerpo.ToMessageBody()
        Using Cliente As New MailKit.Net.Imap.ImapClient
            Dim Servidor() As String = Comun_Publico.Par("FOTOSSERV").Split(":"c)
            Cliente.Connect(Servidor(0), CInt(Servidor(1)), False)
            Cliente.Authenticate(Comun_Publico.Par("FOTOSCTA"), Comun_Publico.Par("FOTOSCLA"))
            Cliente.Inbox.Open(FolderAccess.ReadWrite)
            Cliente.Inbox.Expunge()
            For I As Integer = Cliente.Inbox.Count - 1 To 0 Step -1
                Cliente.Inbox.AddFlags(I, MessageFlags.Deleted, True)
            Next
            Cliente.Inbox.Expunge()
            Cliente.Inbox.Append(Correo)
            Cliente.Disconnect(True)
        End Using

        Call New FR_MANT().Procesa_Funcion("(FUN-FOTOSTECNI=)")

        Dim Guardada As String = Path.Combine(Carpeta, "EMP1", "DOCE-PED02056951", Correo.Date.ToString("yyyyMMdd") & "_montaje.jpg")
        Assert.Equal(Foto, File.ReadAllBytes(Guardada))
        Assert.Contains(Mensajes.Textos, Function(M) M.StartsWith("1 ficheros cargados"))
        Using Cliente As New MailKit.Net.Imap.ImapClient
            Cliente.Connect("127.0.0.1", CInt(Comun_Publico.Par("FOTOSSERV").Split(":"c)(1)), False)
            Cliente.Authenticate(Comun_Publico.Par("FOTOSCTA"), Comun_Publico.Par("FOTOSCLA"))
            Cliente.Inbox.Open(FolderAccess.ReadOnly)
            Assert.Equal(0, Cliente.Inbox.Search(MailKit.Search.SearchQuery.NotSeen).Count)
        End Using
    End Sub

    ' Orders from the Outlook inbox: an unread "Nuevo encargo" mail becomes an order (PED) of today,
    ' with the insurer's order and claim ids and the customer of its company; a "Nuevo diálogo" mail
    ' adds its message to that order's notes. Both are marked read.
    <Fact>
    Public Sub Encargos_Del_Correo_Crean_El_Pedido()
        Dim Bandeja As String = Carpeta_Nueva("bandeja")
        Environment.SetEnvironmentVariable("PRINEREX_OUTLOOK_INBOX", Bandeja)
        ReDim Comun_Publico.Forms(1)
        Comun_Publico.Forms(1).Panta = New FR_MANT
        Deshacer.Filas("DELETE FROM DIE WHERE CLIDIE = 50493")
        Deshacer.Filas("DELETE FROM CLI WHERE CODCLI = 50493", "INSERT INTO CLI (CODCLI, NOMCLI, FPACLI, AGECLI, IVACLI, REQCLI, DCOCLI, DPPCLI, DESCLI, DIXCLI) VALUES (50493, 'ASEGURADORA', 2, 1, 'S', 'N', 0, 0, 0, 1)")
        Deshacer.Filas("DELETE FROM CPC WHERE SRECPC = 'ORD-77'")
        ' The order takes the next number of counter 1 (ACU), past the orders other jobs left (the
        ' screens number theirs after the last one, outside the counter); put back at the end.
        Deshacer.Contadores()
        Datos.Sql("UPDATE ACU SET NUMACU = GREATEST(IFNULL(NUMACU, 0), (SELECT IFNULL(MAX(NUMCPC), 0) FROM CPC WHERE DOCCPC = 'PED' AND TIPCPC = '0')) WHERE DRNACU = 1", "", False, True)
        File.WriteAllText(Path.Combine(Bandeja, "1.eml"), "From: avisos@ejemplo.test" & vbCrLf & "Subject: Nuevo encargo" & vbCrLf & vbCrLf &
                          "<ORDER><ID_ORDER>ORD-77</ID_ORDER><ID_CLAIM>G-1234</ID_CLAIM><OPERATION_DATE>03/05/2026</OPERATION_DATE><COMPANY>K</COMPANY></ORDER>" & vbCrLf)
        File.WriteAllText(Path.Combine(Bandeja, "2.eml"), "From: avisos@ejemplo.test" & vbCrLf & "Subject: Nuevo diálogo" & vbCrLf & vbCrLf &
                          "<ID_ORDER>ORD-77</ID_ORDER><MESSAGE>Llamar antes de ir</MESSAGE>" & vbCrLf)
        Try
            Call New FR_MANT().Procesa_Funcion("(FUN-GENERALIED=)")
        Finally
            Environment.SetEnvironmentVariable("PRINEREX_OUTLOOK_INBOX", Nothing)
        End Try

        Dim Pedido As DataRow = Datos.Sel("SELECT * FROM CPC WHERE SRECPC = 'ORD-77'").Tables(0).Rows(0)
        Assert.Equal("PED|G-1234|50493|2|N", Trim(Pedido("DOCCPC")) & "|" & Trim(Pedido("NRECPC")) & "|" & Pedido("CLICPC") & "|" & Pedido("FPACPC") & "|" & Trim(Pedido("C_GARCPC")))
        Assert.Equal(Today, CDate(Pedido("FECCPC")))
        Assert.Equal(New Date(2026, 5, 3), CDate(Pedido("FEECPC")))
        Assert.StartsWith("Llamar antes de ir", Pedido("C_OBSCPC"))
        Assert.True(File.Exists(Path.Combine(Bandeja, "1.eml.leido")) And File.Exists(Path.Combine(Bandeja, "2.eml.leido")))
        Assert.Empty(Mensajes.Textos)
    End Sub

    ' An order mail without its company tag, read after one of company C, goes to the default customer.
    <Fact>
    Public Sub Encargo_Sin_Compania_Tras_Uno_De_C_Va_Al_Cliente_Por_Defecto()
        Dim Bandeja As String = Carpeta_Nueva("bandeja2")
        Environment.SetEnvironmentVariable("PRINEREX_OUTLOOK_INBOX", Bandeja)
        ReDim Comun_Publico.Forms(1)
        Comun_Publico.Forms(1).Panta = New FR_MANT
        For Each Cliente As String In {"50493", "62087"}
            Deshacer.Filas("DELETE FROM DIE WHERE CLIDIE = " & Cliente)
            Deshacer.Filas("DELETE FROM CLI WHERE CODCLI = " & Cliente, "INSERT INTO CLI (CODCLI, NOMCLI, FPACLI, AGECLI, IVACLI, REQCLI, DCOCLI, DPPCLI, DESCLI, DIXCLI) VALUES (" & Cliente & ", 'ASEGURADORA', 2, 1, 'S', 'N', 0, 0, 0, 1)")
        Next
        Deshacer.Filas("DELETE FROM CPC WHERE SRECPC IN ('ORD-78', 'ORD-79')")
        Deshacer.Contadores()
        Datos.Sql("UPDATE ACU SET NUMACU = GREATEST(IFNULL(NUMACU, 0), (SELECT IFNULL(MAX(NUMCPC), 0) FROM CPC WHERE DOCCPC = 'PED' AND TIPCPC = '0')) WHERE DRNACU = 1", "", False, True)
        File.WriteAllText(Path.Combine(Bandeja, "1.eml"), "From: avisos@ejemplo.test" & vbCrLf & "Subject: Nuevo encargo" & vbCrLf & vbCrLf &
                          "<ORDER><ID_ORDER>ORD-78</ID_ORDER><OPERATION_DATE>03/05/2026</OPERATION_DATE><COMPANY>C</COMPANY></ORDER>" & vbCrLf)
        File.WriteAllText(Path.Combine(Bandeja, "2.eml"), "From: avisos@ejemplo.test" & vbCrLf & "Subject: Nuevo encargo" & vbCrLf & vbCrLf &
                          "<ORDER><ID_ORDER>ORD-79</ID_ORDER><OPERATION_DATE>03/05/2026</OPERATION_DATE></ORDER>" & vbCrLf)
        Try
            Call New FR_MANT().Procesa_Funcion("(FUN-GENERALIED=)")
        Finally
            Environment.SetEnvironmentVariable("PRINEREX_OUTLOOK_INBOX", Nothing)
        End Try

        Assert.Equal("62087", Dato("SELECT CLICPC FROM CPC WHERE SRECPC = 'ORD-78'").ToString())
        Assert.Equal("50493", Dato("SELECT CLICPC FROM CPC WHERE SRECPC = 'ORD-79'").ToString())
    End Sub

End Class
