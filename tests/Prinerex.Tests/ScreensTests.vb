Imports System.Reflection
Imports System.Windows.Forms
Imports Prinerex

' The screens of the jobs as the shipped databases define them (db/config.sql) and fill them
' (db/empresa.sql), opened through Abre_Form as the program opens them, after the start has loaded
' the configuration as Empresa_Ok does with the shipped settings (install/CONFIG.TXT and
' install/SOFYSSQL.TXT). Needs the services of scripts/services.sh.
' Without a licence FR_MANT_Load stops before reading any data (Check_Licen); past that gate the
' tests call the steps the load and the search buttons take: Selecciona reads the list with the
' search condition and Copy_Dt_Mk reads the chosen row into the fields (and the lines into the grids).
Public Class ScreensTests

    Friend Shared Iniciado As Boolean

    Friend Shared Function Raiz() As String
        Dim Carpeta As String = AppDomain.CurrentDomain.BaseDirectory
        Do Until File.Exists(Path.Combine(Carpeta, "install", "CONFIG.TXT"))
            Carpeta = Path.GetDirectoryName(Carpeta.TrimEnd(Path.DirectorySeparatorChar))
        Loop
        Return Carpeta
    End Function

    ' The start up to the first screen: CONFIG.TXT names the configuration database, SOFYSSQL.TXT the
    ' company's; Carga_Cfg checks the user and loads the screens' tables, Get_Par the parameters.
    Friend Shared Sub Inicia()
        If Iniciado Then Exit Sub
        Dim Carpeta As String = Carpeta_Nueva("WSOFYS-7")
        File.Copy(Path.Combine(Raiz(), "install", "CONFIG.TXT"), Path.Combine(Carpeta, "CONFIG.TXT"))
        Comun_Publico.WsofysPath = Carpeta
        Comun_Publico.Abrira_Config = True
        Comun_Publico.Config("*")
        If Comun_Publico.Config("NODISEÑO") = "NODISEÑO" Then Comun_Publico.Glo_Diseño = False

        Comun_Publico.Glo_Usu = "ADMIN" : Comun_Publico.Glo_Pass = "ADMIN"
        Comun_Publico.Glo_Catalogo = "EMP1"
        Comun_Publico.SqlServer = True
        Comun_Publico.SqlDatos = Datos.Genera_Cnn(File.ReadAllLines(Path.Combine(Raiz(), "install", "SOFYSSQL.TXT"))(0), "")
        Datos.Conecta(Datos.Genera_Cnn("", ""))
        Comun_Publico.Siempre_Abierta = False
        Comun_Publico.Pantalla_Inicial = "PRINCIPAL"
        Comun_Publico.CorrFuenteX = 1 : Comun_Publico.CorrFuenteY = 1
        Comun_Publico.ResolucionX = 1 : Comun_Publico.ResolucionY = 1
        Comun_Publico.Ancho_Pantalla = 1024 : Comun_Publico.Alto_Pantalla = 768
        ReDim Comun_Publico.Forms(0)

        Dim Ok As Boolean
        Comun_Publico.Carga_Cfg(True, Ok)
        Assert.True(Ok)
        Comun_Publico.Get_Par(True)
        Iniciado = True
    End Sub

    Friend Shared Function Abre(Pantalla As String) As FR_MANT
        Inicia()
        Comun_Publico.Comm_Pantalla = Pantalla
        Comun_Publico.Abre_Form(Pantalla, True)
        Application.DoEvents()
        Dim F As FR_MANT = Comun_Publico.Forms(Comun_Publico.IForm(Pantalla)).Panta
        Return F
    End Function

    Friend Shared Function Paso(F As FR_MANT, Nombre As String, ParamArray Argumentos() As Object) As Object
        Return GetType(FR_MANT).GetMethod(Nombre, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(F, Argumentos)
    End Function

    Friend Shared Function Lineas(F As FR_MANT, Lista As String) As DataTable
        Dim Ds() As DataSet = CType(GetType(FR_MANT).GetField("GridDs", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(F), DataSet())
        Return Ds(CInt(F.Gi(Lista))).Tables(0)
    End Function

    ' A maintenance screen: its list finds the seeded row and the row reaches the record's fields.
    <Theory>
    <InlineData("M-ART", "CODART = '0003'", "DESART", "AGUA MINERAL 1,5 L")>
    <InlineData("M-CLI", "CODCLI = 2", "RZSCLI", "ACME COMERCIAL SL")>
    <InlineData("M-PRO", "CODPRO = 2", "NOMPRO", "BEBIDAS DEL SUR")>
    <InlineData("M-PAR", "CODPAR = 'IV1'", "VALPAR", "21")>
    <InlineData("M-CFGTAR", "NOMCFGTAR = 'PURGA PUESTOS'", "ACTCFGTAR", "N")>
    Public Sub Mantenimiento_Lee_La_Fila_En_Sus_Campos(Pantalla As String, Condicion As String, Campo As String, Esperado As String)
        Using F As FR_MANT = Abre(Pantalla)
            Paso(F, "Selecciona", False, Condicion, "", "", "")
            Paso(F, "Copy_Dt_Mk", True, False)
            Assert.Equal(Esperado, Trim(F.Texto(Campo).Text))
        End Using
    End Sub

    ' The about screen needs no licence: it shows the company and the database version on opening.
    <Fact>
    Public Sub Acerca_De_Muestra_Empresa_Y_Version()
        Using F As FR_MANT = Abre("U-ACERCADE")
            Assert.Equal("EMPRESA 1", Trim(F.Texto("EMPRESA").Text))
            Assert.Equal("7.1165", Trim(F.Texto("VERSIONBD").Text))
            Assert.Equal("ADMIN", F.Texto("USUARIO").Text)
        End Using
    End Sub

    ' The main screen: a button for each screen of the jobs, each defined in the configuration.
    <Fact>
    Public Sub Principal_Enlaza_Cada_Pantalla()
        Using F As FR_MANT = Abre("PRINCIPAL")
            For Each Boton_Pantalla In {"ARTICULOS|M-ART", "CLIENTES|M-CLI", "PROVEEDORES|M-PRO", "PARAMETROS|M-PAR",
                                        "ALBARANES|M-CAC", "TPV|TPV-TAC", "TAREAS|M-CFGTAR", "ACERCADE|U-ACERCADE"}
                Dim Partes() As String = Boton_Pantalla.Split("|"c)
                Assert.Equal(Partes(1), F.Boton(Partes(0)).Enl)
                Comun_Publico.Carga_Panta_Config(Partes(1), True)
                Assert.False(Comun_Publico.No_Cargada(Partes(1)))
            Next
        End Using
    End Sub

    ' A list with more names than widths (the count mismatch is only warned): the screen opens and the
    ' column without a width gets the default one.
    <Fact>
    Public Sub Lista_Con_Menos_Anchos_Que_Columnas_Se_Abre()
        Inicia()
        If Comun_Publico.No_Cargada("M-CAC") Then Comun_Publico.Carga_Panta_Config("M-CAC", True)
        Dim Lista As DataRow = Comun_Publico.DsLIS.Tables(0).Select("FRMLIS = 'M-CAC' AND NOMLIS = 'DAC'")(0)
        Dim Anchos As String = Lista("TSELIS")
        Lista("TSELIS") = Anchos.Substring(0, Anchos.LastIndexOf("|"))
        Try
            Using Mensajes As New Mensajes_Del_Programa, F As FR_MANT = Abre("M-CAC")
                Dim Columnas As GridColumnStylesCollection = CType(GetType(FR_MANT).GetField("Grid", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(F), MiDataGrid())(F.Gi("DAC")).TableStyles(0).GridColumnStyles
                Assert.Equal({"Importe", "50"}, {Columnas(8).HeaderText, CStr(Columnas(8).Width)})
            End Using
        Finally
            Lista("TSELIS") = Anchos
        End Try
    End Sub

End Class
