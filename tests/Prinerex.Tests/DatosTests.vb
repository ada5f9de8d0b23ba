Imports System.Data.Common
Imports System.Data.SqlClient
Imports Prinerex

' Module Datos: the connection strings that Genera_Cnn builds from a connection line.
Public Class DatosTests

    ' SOFYSSQL.TXT / CONFIG.TXT lines give a SqlClient string that always names the catalogue,
    ' because Sel and Sql choose SqlClient by "Catalog=" and Datos.10 swaps "=CONFIG;" for CONFIGCLI.
    <Theory>
    <InlineData("SQLSERVER|127.0.0.1,1433|EMP1|sa|clave|EMPRESA UNO", "127.0.0.1,1433", "EMP1")>
    <InlineData("SQLSERVER|127.0.0.1,1433|CONFIG|sa|clave", "127.0.0.1,1433", "CONFIG")>
    <InlineData("SQLSERVER|127.0.0.1||sa|clave", "127.0.0.1", "")>
    Public Sub Linea_SqlServer_Da_Cadena_SqlClient_Con_Catalogo(Linea As String, Servidor As String, Catalogo As String)
        Dim Cnn As String = Datos.Genera_Cnn(Linea, "")
        Dim B As New SqlConnectionStringBuilder(Cnn)

        Assert.Contains("Initial Catalog=" & Catalogo & ";", Cnn)
        Assert.Equal(Servidor, B.DataSource)
        Assert.Equal(Catalogo, B.InitialCatalog)
        Assert.Equal("sa", B.UserID)
        Assert.Equal("clave", B.Password)
    End Sub

    ' "" (or no line) is the company in use: SqlDatos on SQL Server, its BRALETRO.MDB otherwise.
    <Fact>
    Public Sub Linea_Vacia_Da_La_Empresa_Actual()
        Comun_Publico.SqlDatos = "Data Source=127.0.0.1,1433;Initial Catalog=EMP1;User ID=sa;Password=clave;Workstation ID=ADMIN"
        Comun_Publico.Glo_Path = "/C/SOFYSDAT/EMP1/"

        Comun_Publico.SqlServer = False
        Assert.Equal("/C/SOFYSDAT/EMP1/BRALETRO.MDB", Origen_Jet(Datos.Genera_Cnn()))

        Comun_Publico.SqlServer = True
        Assert.Equal(Comun_Publico.SqlDatos, Datos.Genera_Cnn("", ""))
        Assert.Equal(Comun_Publico.SqlDatos, Datos.Genera_Cnn())
    End Sub

    ' Access names and paths give the Jet string on that file (".MDB" upper case, as Sel and Conecta
    ' test it); CONFIG.MDB is the configuration database, on SQL Server when CONFIG.TXT names one.
    <Fact>
    Public Sub Mdb_Da_Cadena_Jet_Del_Fichero()
        Comun_Publico.SqlServer = True
        Comun_Publico.Glo_Path = "/C/SOFYSDAT/EMP1/"
        Comun_Publico.Config_Path = "/C/WSOFYS-7/"
        Comun_Publico.Config_Sql = False

        Assert.Equal("/C/SOFYSDAT/EMP1/BRALETRO.MDB", Origen_Jet(Datos.Genera_Cnn("BRALETRO.MDB")))
        Assert.Equal("/C/WSOFYS-7/CONFIG.MDB", Origen_Jet(Datos.Genera_Cnn("CONFIG.MDB", "")))
        Assert.Equal("/C/DATOS/balanza.MDB", Origen_Jet(Datos.Genera_Cnn("/C/DATOS/balanza.mdb")))
        Assert.Contains("Share Deny None", Datos.Genera_Cnn("/C/WSOFYS-7/CONFIG.MDB", "S"))

        Comun_Publico.Config_Sql = True
        Comun_Publico.Config_ConnSql = Datos.Genera_Cnn("SQLSERVER|127.0.0.1,1433|CONFIG|sa|clave", "")
        Assert.Equal(Comun_Publico.Config_ConnSql, Datos.Genera_Cnn("CONFIG.MDB"))
        Comun_Publico.Config_Sql = False
    End Sub

    ' Against the company database (SQL Server stand-in): the row helpers read with the key as a parameter.
    Private Sub Conecta_Empresa()
        Comun_Publico.SqlServer = True
        Datos.Conecta(Datos.Genera_Cnn(If(Environment.GetEnvironmentVariable("PRINEREX_EMPRESA"), "SQLSERVER|127.0.0.1,1433|EMP1|sa|clave"), ""))
    End Sub

    ' Get_Cli gives the customer's columns, or sets its flag when the code doesn't exist.
    <Fact>
    Public Sub Get_Cli_Lee_El_Cliente_O_Marca_Que_No_Existe()
        Dim No_Existe As Boolean
        Conecta_Empresa()
        Datos.Sql("DELETE FROM CLI WHERE CODCLI IN (990001, 990002)")
        Datos.Sql("INSERT INTO CLI (CODCLI, NOMCLI, IVACLI) VALUES (990001, 'CLIENTE DE PRUEBA', 'I')")
        Try
            Dim Ds As DataSet = Datos.Get_Cli(No_Existe, "990001", "CODCLI,NOMCLI,IVACLI", False)
            Assert.False(No_Existe)
            Assert.Equal("CLIENTE DE PRUEBA", Trim(Ds.Tables(0).Rows(0)("NOMCLI")))
            Assert.Equal("I", Trim(Ds.Tables(0).Rows(0)("IVACLI")))

            Ds = Datos.Get_Cli(No_Existe, 990002, "*", False)
            Assert.True(No_Existe)
            Assert.Equal(0, Ds.Tables(0).Rows.Count)
        Finally
            Datos.Sql("DELETE FROM CLI WHERE CODCLI = 990001")
        End Try
    End Sub

    ' Existe_Cab finds a document's header in the table its type names (a sales delivery note: CAC).
    <Fact>
    Public Sub Existe_Cab_Busca_La_Cabecera_Del_Documento()
        Conecta_Empresa()
        Datos.Sql("DELETE FROM CAC WHERE NUMCAC IN (990001, 990002)")
        Datos.Sql("INSERT INTO CAC (DOCCAC, TIPCAC, NUMCAC) VALUES ('ALB', '0', 990001)")
        Try
            Assert.True(Datos.Existe_Cab("ALB", "0", 990001))
            Assert.True(Datos.Existe_Cab("ALB", "0", "990001", "E"))
            Assert.False(Datos.Existe_Cab("ALB", "0", 990002))
            Assert.False(Datos.Existe_Cab("TIC", "0", 990001))
        Finally
            Datos.Sql("DELETE FROM CAC WHERE NUMCAC = 990001")
        End Try
    End Sub

    Private Function Origen_Jet(Cnn As String) As String
        Dim B As New DbConnectionStringBuilder()
        B.ConnectionString = Cnn
        Assert.Equal("Microsoft.Jet.OLEDB.4.0", B("Provider"))
        Return B("Data Source")
    End Function

End Class
