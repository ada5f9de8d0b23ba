Imports Prinerex

' Module Datos through the SQL Server stand-in (stubs/SqlServer, on MariaDB): Sel, Sql and Graba as the
' program calls them, on the company database (PRINEREX_EMPRESA, a SOFYSSQL.TXT line).
Public Class SqlServerTests

    Public Sub New()
        ' As an unattended run: no message box may stop a test.
        Comun_Publico.Ejecutando_Tarea = True
        Comun_Publico.Avisa_Error = False
        Comun_Publico.Depura_Men = False
        ' Graba takes the key columns from Clv, as the start loads it from CONFIG's FIC (CLI: CODCLI).
        Conecta_Empresa()
    End Sub

    ' A customer saved as the screens save one: a row from New_row (SELECT * ... WHERE 1=0) given to
    ' Graba "" (UPDATE ... IF @@ROWCOUNT = 0 INSERT, the date in the current culture), read with Sel,
    ' saved again changed and unchanged (@@ROWCOUNT counts the rows found, so no second INSERT), and
    ' deleted with Sql.
    <Fact>
    Public Sub Graba_Sel_Y_Sql_Dan_De_Alta_Leen_Modifican_Y_Borran()
        Dim Grabado As Boolean, Ok As Boolean
        Datos.Sql("DELETE FROM CLI WHERE CODCLI = 990101")
        Try
            Dim Fila As DataRow = Datos.New_row("CLI")
            Version7.QuitarNulos(Fila, True, False, "")
            Fila("CODCLI") = 990101
            Fila("NOMCLI") = "CLIENTE D'ALTA"
            Fila("DCOCLI") = 12.5D
            Fila("FNACLI") = New Date(2024, 3, 5)
            Datos.Graba("CLI", Fila, "", "", Grabado)
            Assert.True(Grabado)

            Dim Leida As DataRow = Datos.Sel("SELECT * FROM CLI WHERE CODCLI = 990101").Tables(0).Rows(0)
            Assert.Equal("CLIENTE D'ALTA", Trim(Leida("NOMCLI")))
            Assert.Equal(Of Object)(12.5D, Leida("DCOCLI"))
            Assert.Equal(Of Object)(New Date(2024, 3, 5), Leida("FNACLI"))

            Leida("NOMCLI") = "CLIENTE MODIFICADO"
            Datos.Graba("CLI", Leida, "", "", Grabado)
            Assert.True(Grabado)
            Datos.Graba("CLI", Leida, "", "", Grabado)
            Assert.True(Grabado)
            Dim Ds As DataSet = Datos.Sel("SELECT NOMCLI FROM CLI WHERE CODCLI = 990101")
            Assert.Equal(1, Ds.Tables(0).Rows.Count)
            Assert.Equal("CLIENTE MODIFICADO", Trim(Ds.Tables(0).Rows(0)("NOMCLI")))

            Assert.True(Datos.Sql("DELETE FROM CLI WHERE CODCLI = 990101", "", Ok, False))
            Assert.Equal(0, Datos.Sel("SELECT CODCLI FROM CLI WHERE CODCLI = 990101").Tables(0).Rows.Count)
        Finally
            Datos.Sql("DELETE FROM CLI WHERE CODCLI = 990101")
        End Try
    End Sub

    ' A failing statement reaches Datos as SqlClient's SqlException with SQL Server's text, and each entry
    ' point tells its caller the way the callers test it: Sql gives Ok = False, Sel a DataSet with no
    ' table, Graba Ha_grabado = False, and nothing is changed. With Avisa_Error off (a task) the error
    ' only goes to the log.
    <Fact>
    Public Sub Sentencia_Erronea_Llega_Como_SqlException()
        Dim Ok As Boolean = True, Grabado As Boolean = True
        Dim Dir As String = Carpeta_Nueva("sqt")
        Comun_Publico.WsofysPath = Dir
        Comun_Publico.Depura_Fic = True
        Datos.Sql("DELETE FROM CLI WHERE CODCLI = 990201")
        Datos.Sql("INSERT INTO CLI (CODCLI, NOMCLI) VALUES (990201, 'PRIMERO')")
        Try
            Assert.False(Datos.Sql("INSERT INTO CLI (CODCLI, NOMCLI) VALUES (990201, 'SEGUNDO')", "", Ok, False))
            Assert.False(Ok)
            Assert.Equal(0, Datos.Sel("SELECT NOMCLI FROM CLINOEXISTE WHERE CODCLI = 990201").Tables.Count)

            Dim Fila As DataRow = Datos.Sel("SELECT * FROM CLI WHERE CODCLI = 990201").Tables(0).Rows(0)
            Fila("NOMCLI") = "TERCERO"
            Datos.Graba("CLI", Fila, "A", "", Grabado)
            Assert.False(Grabado)
            Fila("NOMCLI") = New String("X"c, 51)
            Datos.Graba("CLI", Fila, "", "", Grabado)
            Assert.False(Grabado)
            Assert.Equal("PRIMERO", Trim(Datos.Sel("SELECT NOMCLI FROM CLI WHERE CODCLI = 990201").Tables(0).Rows(0)("NOMCLI")))

            Dim Log As String = File.ReadAllText(Path.Combine(Dir, "DEPURA.TXT"))
            Assert.Contains("System.Data.SqlClient.SqlException", Log)
            Assert.Contains("Infracción de la restricción PRIMARY KEY", Log)
            Assert.Contains("### Error function Sel ### SELECT NOMCLI FROM CLINOEXISTE", Log)
            Assert.Contains("### Error sub Graba ### INSERT INTO CLI", Log)
            Assert.Contains("se truncarían", Log)
        Finally
            Comun_Publico.Depura_Fic = False
            Datos.Sql("DELETE FROM CLI WHERE CODCLI = 990201")
            Directory.Delete(Dir, True)
        End Try
    End Sub

End Class
