Imports System.Reflection
Imports System.Windows.Forms
Imports Prinerex

' The start and administration jobs through the program's routines: the command line's
' company, scheduled tasks, new company, backups, locked documents, connections, updates and data
' sent by FTP, demo data and the licence server. Company folders are "C:\SOFYSDAT\..." as CONFIG.TXT
' names them; on Linux "C:" is a folder in the current directory. Needs the services of
' scripts/services.sh (and scripts/ftp.sh for the FTP jobs).
Public Class AdministracionTests
    Implements IDisposable

    Private ReadOnly Mensajes As New Mensajes_Del_Programa
    Private ReadOnly Carpeta As String
    ' What the user types in each InputBox the program shows, in order (then its default is taken).
    Private ReadOnly Respuestas As New Queue(Of String)
    ' With Mensajes stopped: the user answers Yes to this many questions, then No (or OK); the texts.
    Private Preguntas_Si As Integer = -1
    Private ReadOnly Contestados As New List(Of String)
    Private WithEvents Responde As New Timer With {.Interval = 100, .Enabled = True}

    Private Sub Responde_Tick(sender As Object, e As EventArgs) Handles Responde.Tick
        For Each F As Form In Application.OpenForms.Cast(Of Form)().ToList()
            If F.GetType() Is GetType(Form) AndAlso F.AcceptButton IsNot Nothing AndAlso F.Controls.OfType(Of TextBox)().Any() Then
                If Respuestas.Count > 0 Then F.Controls.OfType(Of TextBox)().First().Text = Respuestas.Dequeue()
                F.AcceptButton.PerformClick()
            ElseIf Preguntas_Si >= 0 AndAlso F.GetType().Name.Contains("MessageBox") Then
                Contestados.Add(CStr(F.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(F)))
                Dim Si As Button = F.Controls.OfType(Of Button)().FirstOrDefault(Function(B) B.Text = "Yes")
                If Si IsNot Nothing And Preguntas_Si > 0 Then Preguntas_Si -= 1 : Si.PerformClick() Else F.Controls.OfType(Of Button)().Last().PerformClick()
            End If
        Next
    End Sub

    Public Sub New()
        Carpeta = Carpeta_Nueva("administracion")
        Comun_Publico.WsofysPath = Carpeta
        Comun_Publico.AppDrive = "C:"
        Comun_Publico.Abrira_Config = True
        Comun_Publico.CorrFuenteX = 1 : Comun_Publico.CorrFuenteY = 1
        Comun_Publico.ResolucionX = 1 : Comun_Publico.ResolucionY = 1
        Comun_Publico.Ancho_Pantalla = 1024 : Comun_Publico.Alto_Pantalla = 768
        Comun_Publico.Glo_Desarrollo = False
        Comun_Publico.Glo_DesarrolloBraletro = False
        Comun_Publico.Depura_Fic = False
        Comun_Publico.Ejecutando_Tarea = False
        Comun_Publico.Glo_Usu = "ADMIN"
        ReDim Comun_Publico.Forms(0)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Mensajes.Dispose()
        Responde.Dispose()
        If Ruta_Antes IsNot Nothing Then Environment.SetEnvironmentVariable("PATH", Ruta_Antes)
        Comun_Publico.Glo_MainEmpresa = "" : Comun_Publico.Glo_MainUsuario = "" : Comun_Publico.Glo_MainPassword = ""
    End Sub

    ' "EMP2 ADMIN ADMIN" on the command line: the login form, once painted, opens the second company
    ' of CONFIG.TXT, not the first (neither has data here, so the program says it is not found).
    <Fact>
    Public Sub Linea_De_Ordenes_Entra_En_La_Empresa_Nombrada()
        File.WriteAllLines(Carpeta & "/CONFIG.TXT", {"SIN-INTERNET", "EMPNADA1|C:\SOFYSDAT\EMPNADA1", "EMPNADA2|C:\SOFYSDAT\EMPNADA2"})
        Comun_Publico.Glo_MainEmpresa = "EMPNADA2" : Comun_Publico.Glo_MainUsuario = "ADMIN" : Comun_Publico.Glo_MainPassword = "ADMIN"
        Using Inicio As New FR_INICIO
            Inicio.Show()
            For I As Integer = 1 To 100
                Application.DoEvents()
                If Mensajes.Textos.Count > 0 Then Exit For
                Threading.Thread.Sleep(20)
            Next
            GetType(FR_INICIO).GetField("Conexión_erronea", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(Inicio, False)
        End Using
        Assert.Equal("C:\SOFYSDAT\EMPNADA2\", Comun_Publico.Glo_Path)
        Assert.Contains(Mensajes.Textos, Function(M) M.Contains("Empresa no encontrada en C:\SOFYSDAT\EMPNADA2\"))
    End Sub

    ' A task every 2 seconds (CADCFGTAR 0,02: minutes and seconds) runs at the first tick of the
    ' clock, not at the next one, and again once 2 seconds have passed; each run is counted in CFGTAR.
    <Fact>
    Public Sub Tarea_Recurrente_Se_Ejecuta_En_Cada_Intervalo()
        Conecta_Empresa()
        Const Tarea As String = "PRUEBA CADA 2 SEGUNDOS"
        Dim Cuenta = Function() Comun_Publico.Valor(Comun_Publico.Sel_Valores("", "SELECT CONCFGTAR FROM CFGTAR WHERE NOMCFGTAR = @P1", Tarea).Tables(0).Rows(0)(0))
        Comun_Publico.Sql_Valores("", "DELETE FROM CFGTAR WHERE NOMCFGTAR = @P1", Tarea)
        Comun_Publico.Sql_Valores("", "INSERT INTO CFGTAR (USUCFGTAR, NOMCFGTAR, ACTCFGTAR, FEICFGTAR, FEFCFGTAR, SEMCFGTAR, DIACFGTAR, HINCFGTAR, HFICFGTAR, CADCFGTAR, ACCCFGTAR, CONCFGTAR) " &
                                  "VALUES ('ADMIN', @P1, 'S', @P2, @P3, '0', 0, 0, 24, 0.02, '', 0)", Tarea, Date.Today.AddDays(-1), Date.Today.AddDays(1))
        Try
            Comun_Publico.Carga_Tareas()
            Dim Reloj = Sub(F As FR_MANT) GetType(FR_MANT).GetMethod("Reloj_Tick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(F, {Nothing, EventArgs.Empty})
            Using F As New FR_MANT
                Reloj(F)
                Assert.Equal(1, Cuenta())
                Reloj(F)
                Assert.Equal(1, Cuenta())
                Threading.Thread.Sleep(2100)
                Reloj(F)
                Assert.Equal(2, Cuenta())
            End Using
        Finally
            Comun_Publico.Sql_Valores("", "DELETE FROM CFGTAR WHERE NOMCFGTAR = @P1", Tarea)
        End Try
    End Sub

    ' COP1 (days between backups) with no backup yet: the start's Haz_Copia_Automatica backs the
    ' company up into its folder (BACKUP DATABASE on the SQL Server stand-in) and notes the file and
    ' the day (BRALETRO-COP2/-COP3). Restored as another database, the copy holds the company's data.
    <Fact>
    Public Sub Copia_Al_Arrancar_Se_Restaura()
        Conecta_Empresa()
        Comun_Publico.Glo_Catalogo = "EMP1"
        Comun_Publico.Glo_PathSin = Carpeta
        Parametros("COP1", "1", "BRALETRO-COP3", "")
        ' The notes of the company's own last backup are set aside (~) and put back.
        Using Deshacer As New Deshacer
            For Each Codigo As String In {"BRALETRO-COP2", "BRALETRO-COP3"}
                Deshacer.Aparta("PAR", "CODPAR", Codigo, "~" & Codigo)
            Next
            Deshacer.Al_Final("DROP DATABASE COPIAEMP1")
            Comun_Publico.Haz_Copia_Automatica()
            Dim Copia As String = Comun_Publico.Par("BRALETRO-COP2")
            Assert.StartsWith(Carpeta & "\EMP1_" & Format(Now, "yyyyMMdd"), Copia)
            Assert.Equal(Format(Date.Today, "dd/MM/yyyy"), Comun_Publico.Par("BRALETRO-COP3"))
            Assert.True(Comun_Publico.Sql_Valores("", "RESTORE DATABASE COPIAEMP1 FROM DISK = @P1 WITH REPLACE", Copia))
            Dim Articulos = Function(Base As String) Comun_Publico.Sel_Valores("", "SELECT COUNT(*) FROM " & Base & "..ART").Tables(0).Rows(0)(0)
            Assert.NotEqual(0, Articulos("EMP1"))
            Assert.Equal(Articulos("EMP1"), Articulos("COPIAEMP1"))
            Assert.Empty(Mensajes.Textos)
        End Using
    End Sub

    ' COP4 at the start: Borra_Copias_Seg deletes from the company's folder (named as CONFIG.TXT
    ' names it, C:\SOFYSDAT\...) the company's copies older than COP4 days, but not the last one
    ' (BRALETRO-COP2) nor the newer ones.
    <Fact>
    Public Sub Borra_Las_Copias_Antiguas()
        Dim Empresa As String = "C:/SOFYSDAT/EMPCOPIAS"
        Directory.CreateDirectory(Empresa)
        For Each Copia In {"EMP1_20200101_0000.BAK", "EMP1_20200102_0000.BAK", "EMP1_20200103_0000.BAK", "OTRA_20200101_0000.BAK"}
            File.WriteAllText(Empresa & "/" & Copia, "")
            File.SetLastWriteTime(Empresa & "/" & Copia, Date.Today.AddDays(-10))
        Next
        File.SetLastWriteTime(Empresa & "/EMP1_20200103_0000.BAK", Date.Today.AddDays(-2))
        Comun_Publico.SqlServer = True
        Comun_Publico.Glo_Catalogo = "EMP1"
        Comun_Publico.Glo_PathSin = "C:\SOFYSDAT\EMPCOPIAS"
        Parametros("COP4", "5", "BRALETRO-COP2", "C:\SOFYSDAT\EMPCOPIAS\EMP1_20200102_0000.BAK")
        Try
            Comun_Publico.Borra_Copias_Seg("", "", 0)
            Assert.Equal({"EMP1_20200102_0000.BAK", "EMP1_20200103_0000.BAK", "OTRA_20200101_0000.BAK"}, Directory.GetFiles(Empresa).Select(Function(F) Path.GetFileName(F)).OrderBy(Function(F) F).ToArray())
        Finally
            Directory.Delete(Empresa, True)
        End Try
    End Sub

    ' At the start, the documents the user left locked (BLQ) in a session that did not end are freed:
    ' Documentos_Bloqueados("0") says there were some and deletes the user's locks, not another's.
    <Fact>
    Public Sub Al_Entrar_Se_Liberan_Los_Documentos_Bloqueados()
        Conecta_Empresa()
        Dim Ok As Boolean
        Comun_Publico.Sql_Valores("", "INSERT INTO BLQ (FICBLQ, DOCBLQ, TIPBLQ, NUMBLQ, USUBLQ, CAJBLQ) VALUES ('CAC', 'ALB', '0', 990001, 'ADMIN', 1), ('CAC', 'ALB', '0', 990002, 'OTRO', 1)")
        Try
            Comun_Publico.Documentos_Bloqueados("0", Ok)
            Assert.True(Ok)
            Assert.Equal({"OTRO"}, Comun_Publico.Sel_Valores("", "SELECT USUBLQ FROM BLQ WHERE NUMBLQ IN (990001, 990002)").Tables(0).Rows.Cast(Of DataRow).Select(Function(F) Trim(F(0))).ToArray())
        Finally
            Comun_Publico.Sql_Valores("", "DELETE FROM BLQ WHERE NUMBLQ IN (990001, 990002)")
        End Try
    End Sub

    ' Poner_pendiente of the notes of a day whose status is C (ESTXXX = "C", as its comment shows):
    ' the note goes back to P and its lines' CA1 to 0.
    <Fact>
    Public Sub Poner_Pendiente_Por_Estado_Repone_Las_Lineas()
        Conecta_Empresa()
        Comun_Publico.Sql_Valores("", "INSERT INTO CAC (DOCCAC, TIPCAC, NUMCAC, ESTCAC, FECCAC) VALUES ('ALB', '0', 990001, 'C', '2001-01-01')")
        Comun_Publico.Sql_Valores("", "INSERT INTO DAC (DOCDAC, TIPDAC, CDCDAC, LINDAC, CODDAC, CA1DAC) VALUES ('ALB', '0', 990001, 1, '0001', 2)")
        Try
            Using M As New Mensajes_Del_Programa("¿Desea poner como pendientes")
                Comun_Publico.Poner_pendiente("CAC", "01/01/2001", "01/01/2001", "", "P", "ESTXXX = ""C""")
            End Using
            Assert.Equal("P|0", Comun_Publico.Sel_Valores("", "SELECT CONCAT(TRIM(ESTCAC), '|', CAST(CA1DAC AS INT)) FROM CAC INNER JOIN DAC ON DOCDAC = DOCCAC AND TIPDAC = TIPCAC AND CDCDAC = NUMCAC WHERE NUMCAC = 990001").Tables(0).Rows(0)(0))
        Finally
            Comun_Publico.Sql_Valores("", "DELETE FROM DAC WHERE DOCDAC = 'ALB' AND CDCDAC = 990001")
            Comun_Publico.Sql_Valores("", "DELETE FROM CAC WHERE DOCCAC = 'ALB' AND NUMCAC = 990001")
        End Try
    End Sub

    ' "Crear Empresa" on the login form, past the choice of server: the company typed
    ' (C:\SOFYSDAT\NUEVAEMP) gets its folder and its database, restored by osql from the empty
    ' company that ships beside the program (CREATE7.SQL, VACIASQL.bak); its connection goes into its
    ' SOFYSSQL.TXT and CONFIG.TXT lists it. Then its first login finds the mark of a new company and,
    ' as Main does then, runs the database check (Comprobacion) to its end with no message.
    <Fact>
    Public Sub Crea_Una_Empresa_Nueva_Y_Entra_En_Ella()
        Dim Servidor As String = "SQLSERVER|127.0.0.1,1433||sa|clave"
        Dim Ok As Boolean
        Directory.CreateDirectory(Carpeta & "/WSOFYS-7")
        For Each Fichero In {"CREATE7.SQL", "VACIASQL.bak"}
            File.Copy(Path.Combine(ScreensTests.Raiz(), "install", Fichero), Carpeta & "/WSOFYS-7/" & Fichero)
        Next
        File.WriteAllLines(Carpeta & "/WSOFYS-7/CONFIG.TXT", {"SQLSERVER|127.0.0.1,1433|CONFIG|sa|clave|CONFIG", "SIN-INTERNET"})
        Comun_Publico.AppDrive = Carpeta
        Comun_Publico.WsofysPath = Carpeta & "\WSOFYS-7"
        ' osql on the PATH, as the start lays it out; the report's Notepad shows nothing here.
        Programas_En_El_Path("osql")
        Diagnostics.Process.Start("ln", "-s /bin/true """ & Carpeta & "/NOTEPAD""").WaitForExit()
        Datos.Sql("DROP DATABASE NUEVAEMP", Datos.Genera_Cnn(Servidor, ""), Ok, False)
        If Directory.Exists("C:/SOFYSDAT/NUEVAEMP") Then Directory.Delete("C:/SOFYSDAT/NUEVAEMP", True)
        Try
            Respuestas.Enqueue("C:\SOFYSDAT\NUEVAEMP")
            Using Inicio As New FR_INICIO
                Inicio.Nueva_Empresa_SqlServer(Servidor)
            End Using
            Assert.Contains(Mensajes.Textos, Function(M) M.StartsWith("Empresa creada."))
            Assert.Contains("*** EMPRESA CREADA CORRECTAMENTE ***", File.ReadAllText(Carpeta & "/WSOFYS-7/INFORME.TXT"))
            Assert.Equal({"SQLSERVER|127.0.0.1,1433|NUEVAEMP|sa|clave"}, File.ReadAllLines("C:/SOFYSDAT/NUEVAEMP/SOFYSSQL.TXT"))
            Assert.Contains("NUEVAEMP|C:\SOFYSDAT\NUEVAEMP", File.ReadAllLines(Carpeta & "/WSOFYS-7/CONFIG.TXT"))

            Microsoft.Win32.Registry.CurrentUser.CreateSubKey("Software\ODBC\ODBC.INI\BRALETRO").Close()
            Comun_Publico.Config("*")
            Comun_Publico.Pantalla_Inicial = "PRINCIPAL"
            Using Inicio As New FR_INICIO
                Inicio.Controls("USUARIO").Text = "ADMIN"
                Inicio.Controls("PASSWORD").Text = "ADMIN"
                Assert.True(Inicio.Path_Completo_Ok("C:\SOFYSDAT\NUEVAEMP"))
            End Using
            Assert.Equal("ADMIN", Comun_Publico.Glo_Usu)
            Assert.Equal("NUEVAEMP", Comun_Publico.Par("NUEVAEMP"))
            Version7.Comprobacion("S", "N", "S", "N", "N", "", 0)
            Assert.Empty(Mensajes.Textos.Skip(1))
        Finally
            ' Back to the shipped company, out of the session of the login (its mark in USU.ULTUSU).
            Comun_Publico.Glo_UltUsu = ""
            Conecta_Empresa()
            Datos.Sql("DROP DATABASE NUEVAEMP", Datos.Genera_Cnn(Servidor, ""), Ok, False)
            If Directory.Exists("C:/SOFYSDAT/NUEVAEMP") Then Directory.Delete("C:/SOFYSDAT/NUEVAEMP", True)
        End Try
    End Sub

    ' "Crear Empresa" for a company whose folder is already there (C:\SOFYSDAT\YAEXISTE): the program
    ' stops, and the steps it gives name that folder and its _ANT copy as typed, not under SOFYSDAT again.
    <Fact>
    Public Sub Crear_Empresa_Ya_Existente_Da_Sus_Carpetas()
        Directory.CreateDirectory("C:/SOFYSDAT/YAEXISTE")
        Try
            Respuestas.Enqueue("C:\SOFYSDAT\YAEXISTE")
            Using Inicio As New FR_INICIO
                Inicio.Nueva_Empresa_SqlServer("SQLSERVER|127.0.0.1,1433||sa|clave")
            End Using
            Assert.StartsWith("AVISO: EMPRESA YA EXISTENTE.", Mensajes.Textos.Single())
            Assert.DoesNotContain("SOFYSDAT\C:", Mensajes.Textos.Single())
        Finally
            Directory.Delete("C:/SOFYSDAT/YAEXISTE", True)
        End Try
    End Sub

    ' "Crear Conexión SQL": the folder typed, C:\SOFYSDAT\CONNUEVA, is made where C: is (the current
    ' folder here), with the connection given in its SOFYSSQL.TXT, and CONFIG.TXT lists the company.
    <Fact>
    Public Sub Crear_Conexion_Sql_Da_Carpeta_Y_Empresa()
        File.WriteAllLines(Carpeta & "/CONFIG.TXT", {"SIN-INTERNET"})
        If Directory.Exists("C:/SOFYSDAT/CONNUEVA") Then Directory.Delete("C:/SOFYSDAT/CONNUEVA", True)
        Respuestas.Enqueue("C:\SOFYSDAT\CONNUEVA")
        Respuestas.Enqueue("SQLSERVER|127.0.0.1,1433|EMP1|sa|clave")
        Try
            Using Inicio As New FR_INICIO
                GetType(FR_INICIO).GetMethod("CreaConn_Click", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Inicio, {Nothing, EventArgs.Empty})
            End Using
            Assert.Equal({"SQLSERVER|127.0.0.1,1433|EMP1|sa|clave"}, File.ReadAllLines("C:/SOFYSDAT/CONNUEVA/SOFYSSQL.TXT"))
            Assert.Equal("CONNUEVA|C:\SOFYSDAT\CONNUEVA", File.ReadAllLines(Carpeta & "/CONFIG.TXT").Last())
            Assert.Contains(Mensajes.Textos, Function(M) M.StartsWith("Conexión creada."))
        Finally
            If Directory.Exists("C:/SOFYSDAT/CONNUEVA") Then Directory.Delete("C:/SOFYSDAT/CONNUEVA", True)
        End Try
    End Sub

    ' "Crear Conexión SQL" given up: the user cancels both prompts for the connection, and no folder is
    ' made nor company listed.
    <Fact>
    Public Sub Crear_Conexion_Sql_Cancelada_No_Deja_Carpeta()
        File.WriteAllLines(Carpeta & "/CONFIG.TXT", {"SIN-INTERNET"})
        If Directory.Exists("C:/SOFYSDAT/CONVACIA") Then Directory.Delete("C:/SOFYSDAT/CONVACIA", True)
        Respuestas.Enqueue("C:\SOFYSDAT\CONVACIA")
        Respuestas.Enqueue("")
        Respuestas.Enqueue("")
        Try
            Using Inicio As New FR_INICIO
                GetType(FR_INICIO).GetMethod("CreaConn_Click", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Inicio, {Nothing, EventArgs.Empty})
            End Using
            Assert.Empty(Respuestas)
            Assert.False(Directory.Exists("C:/SOFYSDAT/CONVACIA"))
            Assert.Equal({"SIN-INTERNET"}, File.ReadAllLines(Carpeta & "/CONFIG.TXT"))
            Assert.DoesNotContain(Mensajes.Textos, Function(M) M.StartsWith("Conexión creada."))
        Finally
            If Directory.Exists("C:/SOFYSDAT/CONVACIA") Then Directory.Delete("C:/SOFYSDAT/CONVACIA", True)
        End Try
    End Sub

    ' The company's data to the technical service and back (Envia_Datos7, Recibe_Datos7; FUN-ENVIADATOS
    ' and FUN-RECIBDATOS on U-ACERCADE): the company's folder goes packed by ARJ to the FTP server's
    ' /datos, and comes back from there unpacked into the folder, as it was sent.
    <Fact>
    Public Sub Datos_De_La_Empresa_Se_Envian_Y_Se_Reciben()
        If Environment.GetEnvironmentVariable("PRINEREX_FTP") Is Nothing Then Environment.SetEnvironmentVariable("PRINEREX_FTP", "127.0.0.1:2121")
        Dim Servidor As String = Path.Combine(If(Environment.GetEnvironmentVariable("PRINEREX_FTP_DIR"), "/var/tmp/prinerex-ftp"), "raiz", "datos", "empdatos.arj")
        Dim Empresa As String = "C:/SOFYSDAT/EMPDATOS"
        Directory.CreateDirectory(Empresa)
        File.WriteAllText(Empresa & "/SOFYSSQL.TXT", "SQLSERVER|127.0.0.1,1433|EMP1|sa|clave")
        File.WriteAllText(Empresa & "/EMPDATOS.TRA", "CODCLI;NOMCLI" & vbCrLf & "7;ACME ÑANDÚ")
        Directory.CreateDirectory(Carpeta & "/WSOFYS-7")
        Programas_En_El_Path("WSOFYS-7/ARJ", "WSOFYS-7/ARJ.EXE")
        Comun_Publico.AppDrive = Carpeta
        Comun_Publico.Glo_EmpDir = "EMPDATOS"
        Comun_Publico.Glo_Path = "C:\SOFYSDAT\EMPDATOS\"
        Comun_Publico.Glo_PathSin = "C:\SOFYSDAT\EMPDATOS"
        Try
            FtpBraletro.Envia_Datos7("*.*")
            Assert.True(File.Exists(Servidor))
            File.Delete(Empresa & "/EMPDATOS.TRA")
            File.WriteAllText(Empresa & "/SOFYSSQL.TXT", "otra")

            FtpBraletro.Recibe_Datos7()
            For I As Integer = 1 To 100
                If File.Exists(Empresa & "/EMPDATOS.TRA") AndAlso File.ReadAllText(Empresa & "/SOFYSSQL.TXT") <> "otra" Then Exit For
                Threading.Thread.Sleep(100)
            Next
            Assert.Equal("CODCLI;NOMCLI" & vbCrLf & "7;ACME ÑANDÚ", File.ReadAllText(Empresa & "/EMPDATOS.TRA"))
            Assert.Equal("SQLSERVER|127.0.0.1,1433|EMP1|sa|clave", File.ReadAllText(Empresa & "/SOFYSSQL.TXT"))
            Assert.Equal(2, Mensajes.Textos.Where(Function(M) M = "Comunicación finalizada").Count())
        Finally
            Directory.Delete(Empresa, True)
            File.Delete(Servidor)
        End Try
    End Sub

    ' A release published and installed. The vendor publishes it with FUN-ENVIA-BRA-=N (Envia_Braletro, the
    ' InputBox's default type 3, "ConfigCLI + EXE"), its configuration on its server SOFYSVIRTUAL, as its code
    ' requires for the upload (here an instance name of this machine's server): its screens go from CONFIG
    ' into CONFIGCLI, stamped in U-ACERCADE's MODCONFIG, and its upload step (Subir_Ficheros_ConfigCLI) takes
    ' the program of the vendor's share (\\SERVIDORHP2022\COMPARTIDO, or the folder of the line COMPARTIDO| of
    ' CONFIG.TXT: here a folder of the test) from its ZACT7 into CONFIGCLI's FICH. Then the user's
    ' "Actualizar" on U-ACERCADE (FUN-RECIBE-BRA, Recibe_Braletro) with the shipped settings, the screens on
    ' SQL Server: the vendor's CONFIGCLI is reached through the linked server the code adds (the SQL Server
    ' stand-in, this same server), and the program published lands as WSOFYS-7\ZENVAVIK.EXEOK, which
    ' ACTEXEOK.BAT (Windows' batch, which does not start here) copies over the program; the previous program
    ' is kept in ZACT7.yymmdd, the update is noted in ZACT7\ULTDESC.TXT and reported to the FTP server's
    ' /descargas. The batch that every update fetches from /varios (servact7.bat) and no release publishes is
    ' on the FTP server as scripts/ftp.sh lays it out.
    <Fact>
    Public Sub Actualizacion_Publicada_Se_Instala()
        If Environment.GetEnvironmentVariable("PRINEREX_FTP") Is Nothing Then Environment.SetEnvironmentVariable("PRINEREX_FTP", "127.0.0.1:2121")
        Dim Ftp As String = Path.Combine(If(Environment.GetEnvironmentVariable("PRINEREX_FTP_DIR"), "/var/tmp/prinerex-ftp"), "raiz")
        Dim Configcli As String = Datos.Genera_Cnn("SQLSERVER|127.0.0.1,1433|CONFIGCLI|sa|clave", "")
        Dim Config As String = Datos.Genera_Cnn("SQLSERVER|127.0.0.1,1433|CONFIG|sa|clave", "")
        Dim Sello As Object = Comun_Publico.Sel_Valores(Config, "SELECT DEFTXT FROM TXT WHERE FRMTXT = 'U-ACERCADE' AND NOMTXT = 'MODCONFIG'").Tables(0).Rows(0)(0)
        Directory.CreateDirectory(Carpeta & "/COMPARTIDO/ZACT7")
        File.WriteAllText(Carpeta & "/COMPARTIDO/ZACT7/ZENVAVIK.EXE", "nueva")
        Dim Descargas As String = "C:/SOFYSDAT/ZACT7", Anterior As String = "C:/SOFYSDAT/ZACT7." & Format(Date.Today, "yyMMdd")
        For Each Vieja In {Descargas, Anterior, "C:/SOFYSDAT/ZACT7.ANT", "C:/SOFYSDAT/zact7"}
            If Directory.Exists(Vieja) Then Directory.Delete(Vieja, True)
        Next
        Directory.CreateDirectory(Descargas & "/wsofys-7")
        File.WriteAllText(Descargas & "/wsofys-7/zenvavik.exe", "anterior")
        Diagnostics.Process.Start("ln", "-s ZACT7 C:/SOFYSDAT/zact7").WaitForExit()
        Dim Desde As Date = Date.Now.AddSeconds(-1)
        ' The reports already on the FTP server stay.
        Dim Informes() As String = Directory.GetFiles(Ftp & "/descargas")
        Comun_Publico.Avisa_Error = True
        Try
            Using F As FR_MANT = ScreensTests.Abre("U-ACERCADE")
                ' The install as the start lays it out, and the login's SQL user (install/SOFYSSQL.TXT).
                Directory.CreateDirectory(Carpeta & "/WSOFYS-7")
                File.WriteAllText(Carpeta & "/WSOFYS-7/ROJO.GIF", "")
                Programas_En_El_Path("WSOFYS-7/ARJ", "WSOFYS-7/ARJ.EXE", "XCOPY")
                Comun_Publico.AppDrive = Carpeta
                Comun_Publico.WsofysPath = Carpeta & "\WSOFYS-7"
                Comun_Publico.Glo_PathSinEmp = "C:\SOFYSDAT\"
                Comun_Publico.Glo_SqlUser = "sa"
                ' The vendor's share, from which the program is published: a folder of the test.
                File.WriteAllLines(Carpeta & "/WSOFYS-7/CONFIG.TXT", {"COMPARTIDO|" & Carpeta & "/COMPARTIDO"})
                Dim Cliente As String = Comun_Publico.Config_ConnSql
                Comun_Publico.Config_ConnSql = Datos.Genera_Cnn("SQLSERVER|127.0.0.1\SOFYSVIRTUAL,1433|CONFIG|sa|clave", "")
                F.Procesa_Funcion("(FUN-ENVIA-BRA-=N)")
                Comun_Publico.Config_ConnSql = Cliente
                Assert.Equal({"Comunicación finalizada"}, Mensajes.Textos)
                Assert.StartsWith(" * " & Format(Date.Today, "dd/MM/yyyy"), Comun_Publico.Sel_Valores(Cliente, "SELECT DEFTXT FROM TXT WHERE FRMTXT = 'U-ACERCADE' AND NOMTXT = 'MODCONFIG'").Tables(0).Rows(0)(0))
                Mensajes.Textos.Clear()

                Dim Fallo As Exception = Record.Exception(Sub() F.Procesa_Funcion("(FUN-RECIBE-BRA=N)"))
                Assert.IsType(Of FileNotFoundException)(Fallo)
            End Using
            Assert.Equal("nueva", File.ReadAllText(Carpeta & "/WSOFYS-7/ZENVAVIK.EXEOK"))
            Assert.Contains("copy " & Carpeta & "\WSOFYS-7\zenvavik.exeok " & Carpeta & "\WSOFYS-7\zenvavik.exe", File.ReadAllLines(Carpeta & "/WSOFYS-7/ACTEXEOK.BAT"))
            Assert.Equal("anterior", File.ReadAllText(Anterior & "/wsofys-7/zenvavik.exe"))
            Assert.True(File.Exists(Descargas & "/ULTDESC.TXT"))
            ' The report goes up under a name by the minute: another download of the same minute writes it again.
            Assert.Contains(Directory.GetFiles(Ftp & "/descargas"), Function(Informe) File.GetLastWriteTime(Informe) >= Desde)
            Assert.Equal({"*** COMUNICACIÓN FINALIZADA ***"}, Mensajes.Textos.Select(Function(M) M.Split(ChrW(13), ChrW(10))(0)))
        Finally
            Comun_Publico.Avisa_Error = False
            Comun_Publico.Sql_Valores(Configcli, "DELETE FROM FICH WHERE NOMFICH = 'ZENVAVIK.EXE'")
            Comun_Publico.Sql_Valores(Config, "UPDATE TXT SET DEFTXT = @P1 WHERE FRMTXT = 'U-ACERCADE' AND NOMTXT = 'MODCONFIG'", Sello)
            For Each Fichero In Directory.GetFiles(Ftp & "/descargas").Except(Informes)
                File.Delete(Fichero)
            Next
            For Each Vieja In {"C:/SOFYSDAT/zact7", Descargas, Anterior, "C:/SOFYSDAT/ZACT7.ANT"}
                If File.Exists(Vieja) Then File.Delete(Vieja) Else If Directory.Exists(Vieja) Then Directory.Delete(Vieja, True)
            Next
        End Try
    End Sub

    ' A previous version (Instalar_Version_Anterior, FUN-VERSIONANT on U-ACERCADE): of the updates kept in
    ' ZACT7.yymmdd, the one chosen goes back as the program through the batch ACTEXEOK.BAT, which the
    ' program starts before it ends; a Windows batch, which does not start here.
    <Fact>
    Public Sub Version_Anterior_Se_Instala_Con_Su_Lote()
        Dim Guardada As String = "C:/SOFYSDAT/ZACT7.200102"
        Directory.CreateDirectory(Guardada & "/wsofys-7")
        File.WriteAllText(Guardada & "/wsofys-7/zenvavik.exe", "anterior")
        Directory.CreateDirectory(Carpeta & "/WSOFYS-7")
        Comun_Publico.WsofysPath = Carpeta & "\WSOFYS-7"
        Comun_Publico.Glo_PathSinEmp = "C:\SOFYSDAT\"
        Respuestas.Enqueue(CStr(Array.IndexOf(Comun_Publico.Directorios("C:\SOFYSDAT\ZACT7*", "C:\SOFYSDAT\"), "C:\SOFYSDAT\ZACT7.200102")))
        Try
            Dim Fallo As Exception = Record.Exception(Sub() Comun_Publico.Instalar_Version_Anterior())
            Assert.Contains("copy c:\sofysdat\zact7.200102\wsofys-7\zenvavik.exe " & Carpeta & "\WSOFYS-7\zenvavik.exe", File.ReadAllLines(Carpeta & "/WSOFYS-7/ACTEXEOK.BAT"))
            Assert.Contains(Mensajes.Textos, Function(M) M.StartsWith("*** COMUNICACIÓN FINALIZADA ***"))
            Assert.IsType(Of FileNotFoundException)(Fallo)
        Finally
            Directory.Delete(Guardada, True)
        End Try
    End Sub

    ' Demo data (Datos_Demo, FUN-DATOS-DEMO) in a company named DEMO..., here one restored from the
    ' empty company: past the question, it adds the postcodes of Alicante, Castellón and Valencia with
    ' their province and gives ADMIN the password DEMO. It ends with the database check (Comprobacion)
    ' and the recalculations, and says so with no error on the way, errors shown as Main has them shown
    ' (Avisa_Error): the log's shrink (Reduce_Log_Mdf) finds the database's files in SYSFILES.
    <Fact>
    Public Sub Datos_De_Demostracion_En_Una_Empresa_Demo()
        Dim Servidor As String = Datos.Genera_Cnn("SQLSERVER|127.0.0.1,1433||sa|clave", "")
        Dim Ok As Boolean
        Assert.True(Comun_Publico.Sql_Valores(Servidor, "RESTORE DATABASE DEMOTEST FROM DISK = @P1 WITH REPLACE", Path.Combine(ScreensTests.Raiz(), "install", "VACIASQL.bak")))
        Environment.SetEnvironmentVariable("PRINEREX_EMPRESA", "SQLSERVER|127.0.0.1,1433|DEMOTEST|sa|clave")
        Try
            Conecta_Empresa()
            Comun_Publico.Glo_EmpDir = "DEMOTEST"
            Comun_Publico.Get_Par(True)
            ReDim Comun_Publico.Forms(1)
            Comun_Publico.Forms(1).Panta = New FR_MANT
            Mensajes.Dispose()
            Preguntas_Si = 1
            Comun_Publico.Avisa_Error = True
            Comun_Publico.Forms(1).Panta.Procesa_Funcion("(FUN-DATOS-DEMO=)")
            Assert.StartsWith("AVISO: *** SE BORRARÁN TODOS LOS DATOS DE DEMOTEST", Contestados(0))
            Assert.Equal({"Datos de demostración generados"}, Contestados.Skip(1))
            Dim Cpo = Comun_Publico.Sel_Valores("", "SELECT NOMCPO, PROCPO FROM CPO WHERE CODCPO IN ('03015', '12500', '46980') ORDER BY CODCPO").Tables(0).Rows.Cast(Of DataRow).Select(Function(F) Trim(F(0)) & "|" & Trim(F(1))).ToArray()
            Assert.Equal({"ALICANTE (BARRIO JUAN XXIII)|ALICANTE", "VINAROZ|CASTELLON", "PATERNA|VALENCIA"}, Cpo)
            Assert.Equal("DEMO", Trim(Comun_Publico.Sel_Valores("", "SELECT PASUSU FROM USU WHERE CODUSU = 'ADMIN'").Tables(0).Rows(0)(0)))
        Finally
            Comun_Publico.Avisa_Error = False
            Environment.SetEnvironmentVariable("PRINEREX_EMPRESA", Nothing)
            Conecta_Empresa()
            Comun_Publico.Get_Par(True)
            Datos.Sql("DROP DATABASE DEMOTEST", Servidor, Ok, False)
        End Try
    End Sub

    ' A company's table to another database and back (Trasvase_Sql_Sql_Automatico_Loc_Dest and _Dest_Loc,
    ' FUN-TRASLOCDES and FUN-TRASDESLOC) through the linked server they add for the other server's line (the
    ' SQL Server stand-in, this same server): two companies restored from the empty one and logged into (their
    ' foreign keys made, with lines of DAC pointing to articles), ART changed in the first reaches the second,
    ' changed there it comes back, the table identical each time, and the database check that ends the copy
    ' back says nothing. The receipts (CAR) and their collections (COB) go with it: the collections' trigger,
    ' switched off for the copy, doesn't pay the receipts again on either side, and works again after it.
    <Fact>
    Public Sub Trasvase_De_Una_Tabla_A_Otra_Base_Y_De_Vuelta()
        Dim Servidor As String = Datos.Genera_Cnn("SQLSERVER|127.0.0.1,1433||sa|clave", "")
        Dim Ok As Boolean
        Dim Tabla = Function(Base As String) Comun_Publico.Sel_Valores(Servidor, "SELECT * FROM " & Base & "..ART ORDER BY CODART").Tables(0).Rows.Cast(Of DataRow).Select(Function(F) String.Join("|", F.ItemArray)).ToArray()
        Dim Recibos = Function(Base As String) String.Join(";", Comun_Publico.Sel_Valores(Servidor, "SELECT CDCCAR, PAGCAR, ESTCAR FROM " & Base & "..CAR ORDER BY CDCCAR").Tables(0).Rows.Cast(Of DataRow).Select(Function(F) F(0) & "|" & Format(F(1), "0.##") & "|" & F(2)))
        Dim Cobro = Sub(Base As String, Recibo As Integer, Importe As Integer) Comun_Publico.Sql_Valores(Servidor, "INSERT INTO " & Base & "..COB (DOCCOB, TIPCOB, CDCCOB, NRCCOB, OPECOB, IMPCOB) VALUES ('FAC', '0', @P1, 1, '01', @P2)", Recibo, Importe)
        Try
            For Each Base In {"TRASDESTINO", "TRASORIGEN"}
                Assert.True(Comun_Publico.Sql_Valores(Servidor, "RESTORE DATABASE " & Base & " FROM DISK = @P1 WITH REPLACE", Path.Combine(ScreensTests.Raiz(), "install", "VACIASQL.bak")))
                Environment.SetEnvironmentVariable("PRINEREX_EMPRESA", "SQLSERVER|127.0.0.1,1433|" & Base & "|sa|clave")
                Conecta_Empresa()
                Version8.Crea_Restricciones()
            Next
            Using F As FR_MANT = ScreensTests.Abre("U-ACERCADE")
                Conecta_Empresa()
                Comun_Publico.Get_Par(True)
                Comun_Publico.Avisa_Error = True
                Comun_Publico.Sql_Valores(Servidor, "UPDATE TRASORIGEN..ART SET DESART = 'DE IDA' WHERE CODART = '0003'")
                Comun_Publico.Sql_Valores(Servidor, "INSERT INTO TRASORIGEN..CAR (DOCCAR, TIPCAR, CDCCAR, NRCCAR, IMPCAR, ESTCAR) VALUES ('FAC', '0', 1, 1, 100, 'P'), ('FAC', '0', 2, 1, 50, 'P')")
                Cobro("TRASORIGEN", 1, 30)
                Cobro("TRASORIGEN", 2, 50)
                F.Procesa_Funcion("(FUN-TRASLOCDES=SQLSERVER|127.0.0.1,1433|TRASDESTINO|sa|clave|ART,CAR,COB)")
                Assert.Equal(Tabla("TRASORIGEN"), Tabla("TRASDESTINO"))
                Assert.Equal("1|30|P;2|50|X", Recibos("TRASDESTINO"))
                Comun_Publico.Sql_Valores(Servidor, "UPDATE TRASDESTINO..ART SET DESART = 'DE VUELTA' WHERE CODART = '0003'")
                Cobro("TRASDESTINO", 1, 10)
                F.Procesa_Funcion("(FUN-TRASDESLOC=SQLSERVER|127.0.0.1,1433|TRASDESTINO|sa|clave|ART,CAR,COB)")
            End Using
            Assert.Contains(Tabla("TRASORIGEN"), Function(Fila) Fila.StartsWith("0003|DE VUELTA"))
            Assert.Equal(Tabla("TRASDESTINO"), Tabla("TRASORIGEN"))
            Assert.Equal("1|40|P;2|50|X", Recibos("TRASORIGEN"))
            Cobro("TRASORIGEN", 1, 60)
            Assert.Equal("1|100|X;2|50|X", Recibos("TRASORIGEN"))
            Assert.Empty(Mensajes.Textos)
        Finally
            Comun_Publico.Avisa_Error = False
            Environment.SetEnvironmentVariable("PRINEREX_EMPRESA", Nothing)
            Conecta_Empresa()
            Comun_Publico.Get_Par(True)
            Datos.Sql("DROP DATABASE TRASORIGEN", Servidor, Ok, False)
            Datos.Sql("DROP DATABASE TRASDESTINO", Servidor, Ok, False)
        End Try
    End Sub

    ' The licence server is the one CONFIG.TXT names (LICENCIAS|...), on this machine: with a licence
    ' number and key stored, it grants neither the screen (Check_Licen) nor the technician's daily
    ' key (Clave_Diaria, ALT+F1).
    <Fact>
    Public Sub El_Servidor_De_Licencias_No_Concede_Nada()
        File.Copy(Path.Combine(ScreensTests.Raiz(), "install", "CONFIG.TXT"), Carpeta & "/CONFIG.TXT")
        Dim Servidor As String = Comun_Publico.Get_Campos(Comun_Publico.Config("LICENCIAS|"))(2)
        Assert.StartsWith("127.0.0.1,", Servidor)
        Comun_Publico.Licen_ConnSql = Datos.Genera_Cnn("SQLSERVER|" & Servidor & "|CONFIG|sa|<PASSWORD>|CONFIG SERVIDOR VIRTUAL", "")
        Comun_Publico.Glo_Licencia = "123"
        Dim Clave = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("Software\ODBC\ODBC.INI\BRALETRO")
        Clave.SetValue("ClaveBraletro", "12345678901234567890")
        Try
            Assert.False(Comun_Publico.Check_Licen("M-ART"))
            Respuestas.Enqueue("12345678")
            Assert.False(Comun_Publico.Clave_Diaria("Indique clave servicio técnico"))
            Assert.Empty(Respuestas)
        Finally
            Clave.DeleteValue("ClaveBraletro", False)
            Comun_Publico.Glo_Licencia = ""
        End Try
    End Sub

    ' The stand-ins of stubs/Programas under these names in the test's folder, first on the PATH (until
    ' the test ends), as the start lays them out.
    Private Ruta_Antes As String
    Private Sub Programas_En_El_Path(ParamArray Nombres() As String)
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Programas.exe"), Carpeta & "/Programas.exe")
        Diagnostics.Process.Start("chmod", "+x """ & Carpeta & "/Programas.exe""").WaitForExit()
        For Each Nombre In Nombres
            Diagnostics.Process.Start("ln", "-s """ & Carpeta & "/Programas.exe"" """ & Carpeta & "/" & Nombre & """").WaitForExit()
        Next
        Ruta_Antes = Environment.GetEnvironmentVariable("PATH")
        Environment.SetEnvironmentVariable("PATH", Carpeta & ":" & Ruta_Antes)
    End Sub

End Class
