Imports System.Reflection
Imports System.Windows.Forms
Imports Microsoft.Win32
Imports Prinerex

' The login form FR_INICIO: the refusal of a wrong password and the keys of the login form.
' Company folders are "C:\SOFYSDAT\..." as CONFIG.TXT names them; on Linux "C:" is a folder in the
' current directory (MONO_IOMAP maps the backslashes), as in the program's own install layout.
Public Class StartTests
    Implements IDisposable

    ' Text of each message box the program shows; the box is closed at once.
    Private Mensajes As List(Of String)
    Private Cierra_Mensajes As Mensajes_Del_Programa

    Public Sub Dispose() Implements IDisposable.Dispose
        If Cierra_Mensajes IsNot Nothing Then Cierra_Mensajes.Dispose()
    End Sub

    ' What Main sets before the login shows.
    Private Function Prepara_Inicio() As String
        Dim Carpeta As String = Carpeta_Nueva("WSOFYS-7")
        Comun_Publico.WsofysPath = Carpeta
        Comun_Publico.AppDrive = "C:"
        Comun_Publico.Abrira_Config = True
        Comun_Publico.CorrFuenteX = 1 : Comun_Publico.CorrFuenteY = 1
        Comun_Publico.ResolucionX = 1 : Comun_Publico.ResolucionY = 1
        Comun_Publico.Glo_Desarrollo = False
        Comun_Publico.Glo_MainEmpresa = "" : Comun_Publico.Glo_MainUsuario = "" : Comun_Publico.Glo_MainPassword = ""
        Comun_Publico.Depura_Fic = False : Comun_Publico.Depura_Men = False
        ReDim Comun_Publico.Forms(0)
        If Cierra_Mensajes IsNot Nothing Then Cierra_Mensajes.Dispose()
        Cierra_Mensajes = New Mensajes_Del_Programa
        Mensajes = Cierra_Mensajes.Textos
        Return Carpeta
    End Function

    Private Function Campo(Of T)(Objeto As Object, Nombre As String) As T
        Return CType(GetType(FR_INICIO).GetField(Nombre, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Objeto), T)
    End Function

    Private Sub Tecla(Control As Control, Codigo As Keys)
        GetType(Control).GetMethod("OnKeyDown", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Control, {New KeyEventArgs(Codigo)})
        Application.DoEvents()
    End Sub

    ' The login through the program's own routines refuses a user of the shipped company with a
    ' wrong password: "Usuario no autorizado", no user, the form open for another try. Needs the SQL
    ' Server stand-in and the shipped databases (the lines of install/CONFIG.TXT and SOFYSSQL.TXT,
    ' or the settings PRINEREX_CONFIG_SQL and PRINEREX_EMPRESA_SQL).
    <Fact>
    Public Sub Login_Rechaza_Password_Erroneo()
        Dim Carpeta As String = Prepara_Inicio()
        Dim Linea_Config As String = If(Environment.GetEnvironmentVariable("PRINEREX_CONFIG_SQL"), "SQLSERVER|127.0.0.1,1433|CONFIG|sa|clave")
        Dim Linea_Empresa As String = If(Environment.GetEnvironmentVariable("PRINEREX_EMPRESA_SQL"), "SQLSERVER|127.0.0.1,1433|EMP1|sa|clave")
        IO.File.WriteAllLines(Carpeta & "/CONFIG.TXT", {Linea_Config, "SIN-INTERNET", "EMPTEST|C:\SOFYSDAT\EMPTEST"})
        IO.Directory.CreateDirectory("C:/SOFYSDAT/EMPTEST")
        IO.File.WriteAllLines("C:/SOFYSDAT/EMPTEST/SOFYSSQL.TXT", {Linea_Empresa})
        Registry.CurrentUser.CreateSubKey("Software\ODBC\ODBC.INI\BRALETRO").Close()
        ' Without the server the login's own retry prompts end the process: fail here instead.
        Using Cnn As New Data.SqlClient.SqlConnection(Datos.Genera_Cnn(Linea_Empresa, ""))
            Cnn.Open()
        End Using
        Comun_Publico.Config("*")
        Assert.True(Comun_Publico.Config_Sql)

        Using Inicio As New FR_INICIO
            Inicio.Controls("USUARIO").Text = "ADMIN"
            Inicio.Controls("PASSWORD").Text = "NO-ES-SU-PASSWORD"
            Assert.False(Inicio.Path_Completo_Ok("C:\SOFYSDAT\EMPTEST"))
            Assert.True(Inicio.Controls("PASSWORD").Enabled)
        End Using
        Assert.Equal("", Comun_Publico.Glo_Usu)
        Assert.Contains("Usuario no autorizado", Mensajes)
    End Sub

    ' A company with no ADMIN row: ADMIN with a password other than the default ADMIN is refused, and
    ' no ADMIN row is made (Usuario_Sql_Ok).
    <Fact>
    Public Sub Admin_Sin_Fila_Rechaza_Password_Erroneo()
        Prepara_Inicio()
        Conecta_Empresa()
        Comun_Publico.Glo_DesarrolloBraletro = False
        Comun_Publico.Glo_Usu = "ADMIN" : Comun_Publico.Glo_Pass = "NO-ES-SU-PASSWORD"
        Using Deshacer As New Deshacer
            Deshacer.Al_Final("INSERT INTO USU (CODUSU, PASUSU, NOMUSU, GRUUSU, FRMUSU, CAJUSU, INVUSU, ADMUSU) VALUES ('ADMIN', 'ADMIN', 'ADMINISTRADOR DEL SISTEMA', '', '', 1, 'N', 'S')")
            Deshacer.Filas("DELETE FROM USU WHERE CODUSU = 'ADMIN'")
            Assert.False(CBool(GetType(Comun_Publico).GetMethod("Usuario_Sql_Ok", BindingFlags.NonPublic Or BindingFlags.Static).Invoke(Nothing, Nothing)))
            Assert.Equal(0, Comun_Publico.Sel_Valores("", "SELECT * FROM USU WHERE CODUSU = 'ADMIN'").Tables(0).Rows.Count)
        End Using
    End Sub

    ' A user whose password has expired and who types the current one again is asked for another
    ' (Cambia_Password): the other one is saved, so the prompt does not come back at the next login.
    <Fact>
    Public Sub Password_Caducado_Igual_Al_Actual_Pide_Otro()
        Prepara_Inicio()
        Conecta_Empresa()
        Comun_Publico.Glo_Usu = "CADUCA"
        Using Deshacer As New Deshacer, Inicio As New FR_INICIO, Reloj As New Timer With {.Interval = 100}
            Deshacer.Filas("DELETE FROM USU WHERE CODUSU = 'CADUCA'",
                           "INSERT INTO USU (CODUSU, PASUSU, CAMPASUSU, FULPASUSU) VALUES ('CADUCA', 'VIEJA', 30, '2020-01-01')")
            ' Each input box gets the current password until the program asks for a different one.
            AddHandler Reloj.Tick, Sub()
                                       For Each F As Form In Application.OpenForms.Cast(Of Form)().ToList()
                                           If F.Controls.OfType(Of Label)().Any(Function(L) L.Text.Contains("password usuario CADUCA")) AndAlso F.Controls.OfType(Of TextBox)().Any() Then
                                               F.Controls.OfType(Of TextBox)().First().Text = If(Mensajes.Any(Function(M) M.Contains("debe ser diferente")), "NUEVA", "VIEJA")
                                               F.DialogResult = DialogResult.OK
                                           End If
                                       Next
                                   End Sub
            Reloj.Start()
            GetType(FR_INICIO).GetMethod("Cambia_Password", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Inicio, Nothing)
            Assert.Equal("NUEVA", Trim(Comun_Publico.Sel_Valores("", "SELECT PASUSU FROM USU WHERE CODUSU = 'CADUCA'").Tables(0).Rows(0)(0)))
        End Using
    End Sub

    ' Keys of the login form: Enter in the user goes to the password, Enter in the password logs in
    ' with the company button, Escape closes the form.
    <Fact>
    Public Sub Teclas_Del_Login()
        Dim Carpeta As String = Prepara_Inicio()
        IO.File.WriteAllLines(Carpeta & "/CONFIG.TXT", {"SIN-INTERNET", "EMPNADA|C:\SOFYSDAT\EMPNADA"})
        Dim Inicio As New FR_INICIO
        Inicio.Show()
        For I As Integer = 1 To 50
            Application.DoEvents()
            If Campo(Of Object)(Inicio, "Boton1") IsNot Nothing Then Exit For
            Threading.Thread.Sleep(20)
        Next
        Assert.NotNull(Campo(Of Object)(Inicio, "Boton1"))
        Dim Usuario As Control = Inicio.Controls("USUARIO"), Password As Control = Inicio.Controls("PASSWORD")

        Usuario.Focus()
        Usuario.Text = "ADMIN"
        Tecla(Usuario, Keys.Enter)
        Assert.Same(Password, Inicio.ActiveControl)

        Password.Text = "ADMIN"
        Tecla(Password, Keys.Enter)
        Assert.Equal("C:\SOFYSDAT\EMPNADA\", Comun_Publico.Glo_Path)
        Assert.Contains(Mensajes, Function(M) M.Contains("Empresa no encontrada"))
        Assert.False(Campo(Of Boolean)(Inicio, "Iniciando"))

        ' Closing with an unopened company ends the program (FR_INICIO_Closing); here only the form.
        GetType(FR_INICIO).GetField("Conexión_erronea", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(Inicio, False)
        Tecla(Inicio, Keys.Escape)
        Assert.True(Inicio.IsDisposed Or Not Inicio.Visible)
    End Sub

    ' Outside the development modes the keyboard table (Carga_Teclado) gives AltGr+F1 to F5, as
    ' ALT+F1 to F5, no function: no debug, text dump or enabling of the screen's controls.
    <Fact>
    Public Sub Teclas_De_Depuracion_Solo_En_Desarrollo()
        Prepara_Inicio()
        Comun_Publico.Glo_DesarrolloBraletro = False
        Dim Teclado As DataTable = Comun_Publico.Teclado
        Comun_Publico.Teclado = New DataTable
        Try
            Using Inicio As New FR_INICIO
                GetType(FR_INICIO).GetMethod("Carga_Teclado", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Inicio, Nothing)
            End Using
            For Each Tecla As String In {"ALT+F1", "ALT+F2", "ALTGR+F1", "ALTGR+F2", "ALTGR+F3", "ALTGR+F4", "ALTGR+F5"}
                Assert.True(Comun_Publico.Teclado.Columns(Tecla).Caption = "", Tecla)
            Next
        Finally
            Comun_Publico.Teclado = Teclado
        End Try
    End Sub

End Class
