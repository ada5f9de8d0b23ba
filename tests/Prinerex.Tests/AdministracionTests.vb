Imports System.Reflection
Imports System.Windows.Forms
Imports Prinerex

' The start and administration jobs of issue 27 through the program's routines: the command line's
' company, scheduled tasks, new company, backups, locked documents, connections, updates and data
' sent by FTP, demo data and the licence server. Company folders are "C:\SOFYSDAT\..." as CONFIG.TXT
' names them; on Linux "C:" is a folder in the current directory. Needs the services of
' scripts/services.sh (and scripts/ftp.sh for the FTP jobs).
Public Class AdministracionTests
    Implements IDisposable

    Private ReadOnly Mensajes As New Mensajes_Del_Programa
    Private ReadOnly Carpeta As String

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

End Class
