Imports NPOI.SS.UserModel
Imports Prinerex

' The outside code through the program's routines: the invoice QR of Datos.Imagenes_Archivos.vb
' (stubs/QrCodeNet), the hand-held terminal's dump to Excel (stubs/PtComm3, stubs/Office), the desktop shortcut of
' the first start (stubs/WScript) and the FTP transfer steps of FtpBraletro (stubs/WinInet, with the
' server of scripts/ftp.sh: PRINEREX_FTP, PRINEREX_FTP_DIR).
Public Class ExternosTests
    Implements IDisposable

    Private ReadOnly Mensajes As New Mensajes_Del_Programa
    Private ReadOnly Carpeta As String

    Public Sub New()
        Carpeta = Carpeta_Nueva("externos")
        Comun_Publico.Glo_Path = Carpeta & "\"
        Comun_Publico.Ejecutando_Tarea = False
        Comun_Publico.Glo_Automatico = False
        Comun_Publico.Glo_Desarrollo = False
        Comun_Publico.Depura_Fic = False
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Mensajes.Dispose()
    End Sub

    ' FUN-VFQRCFC--- (Guarda_VFQRCFC) stores in the invoice (CFC.VFQRCFC) the picture of the QR that
    ' the tax agency's check reads: its address with the company's NIF, series and number, date and
    ' total. Read back from the database and decoded, the picture gives that text. Needs the company database of
    ' scripts/services.sh (the column is the one the upgrade step of FR_INICIO.Versiones_1158_1165.vb adds).
    <Fact>
    Public Sub Qr_De_La_Factura_Se_Lee_Con_Su_Texto()
        Conecta_Empresa()
        Comun_Publico.Glo_Emp_cif = "B-12345678"
        Try
            Comun_Publico.Sql_Valores("", "DELETE FROM CFC WHERE DOCCFC = 'FAC' AND TIPCFC = 'Q' AND NUMCFC = 990001")
            Comun_Publico.Sql_Valores("", "INSERT INTO CFC (DOCCFC, TIPCFC, NUMCFC, FECCFC, CLICFC) VALUES ('FAC', 'Q', 990001, @P1, 1)", New Date(2024, 3, 15))

            Call New FR_MANT().Procesa_Funcion("(FUN-VFQRCFC---=FAC|Q|990001|15/03/2024|121,50)")

            Dim Imagen() As Byte = Comun_Publico.Sel_Valores("", "SELECT VFQRCFC FROM CFC WHERE DOCCFC = 'FAC' AND TIPCFC = 'Q' AND NUMCFC = 990001").Tables(0).Rows(0)(0)
            Using Foto As New System.Drawing.Bitmap(New MemoryStream(Imagen))
                Dim Lector As New ZXing.BarcodeReader()
                Lector.Options.PossibleFormats = {ZXing.BarcodeFormat.QR_CODE}
                Dim Leido As ZXing.Result = Lector.Decode(Foto)
                Assert.NotNull(Leido)
                Assert.Equal("https://prewww2.aeat.es/wlpl/TIKE-CONT/ValidarQR?nif=" & Comun_Publico.Arr_Nif("B-12345678") &
                             "&numserie=FACQ990001&fecha=15-03-2024&importe=121.5", Leido.Text)
            End Using
        Finally
            Comun_Publico.Sql_Valores("", "DELETE FROM CFC WHERE DOCCFC = 'FAC' AND TIPCFC = 'Q' AND NUMCFC = 990001")
        End Try
    End Sub

    ' The hand-held terminal's dump (FUN-CAPTUR-XLS): the codes and values that the terminal's transfer
    ' program (the stand-in of stubs/PtComm3) brings as WSOFYS-7\CAP-STO.TXT go to CAPTURADOR.XLS in
    ' the company folder (a heading row, then one row per record; a record split over two lines is
    ' joined), and CAP-STO.TXT is removed for the next download.
    <Fact>
    Public Sub Capturador_Vuelca_Los_Datos_A_Excel()
        Dim Terminal As String = ProduccionTests.Terminal_Con_Captura(Carpeta, "8400000000017" & vbTab & "5", "8400000000024", vbTab & "2.5", "0003" & vbTab & "12")
        Parametros("CAPTIP", "1", "CAPCOM", "")
        Comun_Publico.SqlServer = True

        Call New FR_MANT().Procesa_Funcion("(FUN-CAPTUR-XLS=)")

        Assert.False(File.Exists(Path.Combine(Terminal, "CAPTURA.TXT")))
        Assert.False(File.Exists(Path.Combine(Carpeta, "WSOFYS-7", "CAP-STO.TXT")))
        Using Entrada As New FileStream(Path.Combine(Carpeta, "CAPTURADOR.XLS"), FileMode.Open, FileAccess.Read)
            Dim Hoja As ISheet = New NPOI.HSSF.UserModel.HSSFWorkbook(Entrada).GetSheetAt(0)
            Dim Filas = Enumerable.Range(0, Hoja.LastRowNum + 1).Select(Function(I) Hoja.GetRow(I).GetCell(0).ToString() & "|" & Hoja.GetRow(I).GetCell(1).ToString()).ToArray()
            Assert.Equal({"CODIGO|VALOR", "8400000000017|5", "8400000000024|2.5", "0003|12"}, Filas)
        End Using
        Assert.Empty(Mensajes.Textos)
    End Sub

    ' Main, on a start with no shortcut on the desktop (Comun_Publico.Main.vb), calls Crea_Acceso_Directo,
    ' which makes it through CreateObject("WScript.Shell"): a shortcut on the user's desktop to the
    ' program in <drive>\WSOFYS-7, started in that same folder.
    <Fact>
    Public Sub Primer_Arranque_Crea_El_Acceso_Directo()
        ' The user's desktop folder, as a Linux desktop names it (Mono reads it at each call).
        Dim Anterior As String = Environment.GetEnvironmentVariable("XDG_DESKTOP_DIR")
        Dim Escritorio As String = Path.Combine(Carpeta, "Escritorio")
        Environment.SetEnvironmentVariable("XDG_DESKTOP_DIR", Escritorio)
        Comun_Publico.AppDrive = "D:"
        Try
            Assert.Equal(Escritorio, Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory))
            Comun_Publico.Crea_Acceso_Directo(Escritorio & "\Prinerex.lnk")
        Finally
            Environment.SetEnvironmentVariable("XDG_DESKTOP_DIR", Anterior)
        End Try
        ' Written under the name Main looks for, so the next start does not make it again.
        Assert.Equal({Path.Combine(Escritorio, "Prinerex.lnk")}, Directory.GetFiles(Escritorio, "*.lnk"))
        Dim Texto() As String = File.ReadAllLines(Path.Combine(Escritorio, "Prinerex.lnk"))
        Assert.Contains("Exec=D:\WSOFYS-7\ZENVAVIK.EXE", Texto)
        Assert.Contains("Path=D:\WSOFYS-7", Texto)
        Assert.Contains("Comment=Acceso directo a Prinerex", Texto)
    End Sub

    ' The FTP step of the transfers (Procesa_Traspaso, FR_MANT.Procesa_Traspaso.vb): a file sent reaches the
    ' server's folder /html/ficheros/zclientes under its name in lower case, and comes back from it
    ' unchanged; a file the server doesn't have is reported and nothing is written.
    <Fact>
    Public Sub Ftp_Envia_Y_Recibe_Del_Servidor()
        If Environment.GetEnvironmentVariable("PRINEREX_FTP") Is Nothing Then Environment.SetEnvironmentVariable("PRINEREX_FTP", "127.0.0.1:2121")
        Dim Servidor As String = Path.Combine(If(Environment.GetEnvironmentVariable("PRINEREX_FTP_DIR"), "/var/tmp/prinerex-ftp"), "raiz", "html", "ficheros", "zclientes")
        Dim Nombre As String = "TRASPASO-" & Guid.NewGuid().ToString("N").Substring(0, 8).ToUpper() & ".TXT"
        Dim Contenido As String = "CODCLI;NOMCLI" & vbCrLf & "7;ACME ÑANDÚ" & vbCrLf
        File.WriteAllText(Path.Combine(Carpeta, Nombre), Contenido)
        Dim FtpError As Boolean = True
        Try
            FtpBraletro.Envia_1_Fichero_ftp(Carpeta & "\" & Nombre, "ftp.transfer.example", "user@transfer.example", "FTP_PASSWORD", "/html/ficheros/zclientes", FtpError)
            Assert.False(FtpError)
            Assert.Equal(Contenido, File.ReadAllText(Path.Combine(Servidor, LCase(Nombre))))

            File.Delete(Path.Combine(Carpeta, Nombre))
            FtpBraletro.Recibe_1_Fichero_ftp(Carpeta & "\" & Nombre, "ftp.transfer.example", "user@transfer.example", "FTP_PASSWORD", "/html/ficheros/zclientes")
            Assert.Equal(Contenido, File.ReadAllText(Path.Combine(Carpeta, Nombre)))
            Assert.Empty(Mensajes.Textos)

            FtpBraletro.Recibe_1_Fichero_ftp(Carpeta & "\NO-ESTA.TXT", "ftp.transfer.example", "user@transfer.example", "FTP_PASSWORD", "/html/ficheros/zclientes")
            Assert.False(File.Exists(Path.Combine(Carpeta, "NO-ESTA.TXT")))
            Assert.Contains(Mensajes.Textos, Function(M) M.Contains("Archivo remoto /html/ficheros/zclientes/no-esta.txt no encontrado"))
        Finally
            File.Delete(Path.Combine(Servidor, LCase(Nombre)))
        End Try
    End Sub

    ' A send whose login the server refuses uploads nothing, and says so in its error flag.
    <Fact>
    Public Sub Ftp_Envio_Sin_Sesion_Da_Error()
        If Environment.GetEnvironmentVariable("PRINEREX_FTP") Is Nothing Then Environment.SetEnvironmentVariable("PRINEREX_FTP", "127.0.0.1:2121")
        Dim Nombre As String = "TRASPASO-" & Guid.NewGuid().ToString("N").Substring(0, 8).ToUpper() & ".TXT"
        File.WriteAllText(Path.Combine(Carpeta, Nombre), "CODCLI;NOMCLI")
        Dim FtpError As Boolean = False
        FtpBraletro.Envia_1_Fichero_ftp(Carpeta & "\" & Nombre, "ftp.transfer.example", "user@transfer.example", "OTRA_CLAVE", "/html/ficheros/zclientes", FtpError)
        Assert.True(FtpError)
        Assert.False(File.Exists(Path.Combine(If(Environment.GetEnvironmentVariable("PRINEREX_FTP_DIR"), "/var/tmp/prinerex-ftp"), "raiz", "html", "ficheros", "zclientes", LCase(Nombre))))
    End Sub

End Class
