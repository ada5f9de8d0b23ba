Imports System.Diagnostics
Imports System.Reflection
Imports System.Windows.Forms
Imports Prinerex

' The company schema (db/empresa.sql) under the program's own database routines: a company database
' loaded anew from the file (ESQUEMA, by the MariaDB client as scripts/services.sh loads EMP1) is
' checked by Comprobacion, then taken back to 7.1163 and upgraded by Check_Version, as the login does.
' Every statement the program sends goes to its log (DEPURA.TXT), a failing one with "----->".
Public Class EsquemaTests

    Friend Shared Sub Carga_Base(Nombre As String)
        Dim Raiz As String = ScreensTests.Raiz()
        Dim Socket As String = Path.Combine(If(Environment.GetEnvironmentVariable("PRINEREX_DB"), "/var/tmp/prinerex-db"), "mysqld.sock")
        Dim Info As New ProcessStartInfo("mariadb", "--no-defaults --default-character-set=utf8mb4 --socket=" & Socket & " -u " & Environment.UserName & " -e ""DROP DATABASE IF EXISTS " &
            Nombre & "; CREATE DATABASE " & Nombre & "; USE " & Nombre & ";" & vbLf & "source " & Path.Combine(Raiz, "db", "empresa.sql") & """") With {
            .UseShellExecute = False, .RedirectStandardError = True}
        Using P As Process = Process.Start(Info)
            Dim Errores As String = P.StandardError.ReadToEnd()
            P.WaitForExit()
            Assert.True(P.ExitCode = 0, Errores)
        End Using
    End Sub

    ' A company loaded anew (Carga_Base) as the company in use, with a log folder of its own.
    Private Shared Sub Abre_Base_Nueva(Nombre As String)
        Carga_Base(Nombre)
        Comun_Publico.SqlServer = True
        Comun_Publico.SqlDatos = Datos.Genera_Cnn("SQLSERVER|127.0.0.1,1433|" & Nombre & "|sa|clave", "")
        Datos.Conecta(Comun_Publico.SqlDatos)
        Comun_Publico.Glo_Catalogo = Nombre
        Comun_Publico.WsofysPath = Carpeta_Nueva(LCase(Nombre))
    End Sub

    ' Comprobacion (types, indexes, defaults, constraints, pending quantities) and the upgrade from
    ' 7.1163 (the columns of its two steps and all the views of Version8.Views) run to their end with
    ' no SQL error and no message box; the constraints that Main looks for are there. ESQUEMA goes at the end.
    <Fact>
    Public Sub Comprobacion_Y_Actualizacion_Desde_7_1163_Acaban_Sin_Errores()
        Carga_Base("ESQUEMA")
        Conecta_Empresa()
        Comun_Publico.SqlDatos = Datos.Genera_Cnn("SQLSERVER|127.0.0.1,1433|ESQUEMA|sa|clave", "")
        Datos.Conecta(Comun_Publico.SqlDatos)
        Comun_Publico.Glo_Catalogo = "ESQUEMA"
        Comun_Publico.Get_Par(True)
        Comun_Publico.WsofysPath = Carpeta_Nueva("esquema")
        Comun_Publico.Depura_Fic = True
        Comun_Publico.Avisa_Error = True
        Comun_Publico.Ejecutando_Tarea = False
        Using Mensajes As New Mensajes_Del_Programa
            Version7.Comprobacion("S", "N", "S", "N", "N", "", 0)

            Datos.Sql("ALTER TABLE CFC DROP COLUMN VFQRCFC, VFHUECFC, VFHANTCFC, VFESTCFC")
            Datos.Sql("ALTER TABLE DPK DROP COLUMN PR1SCRDPK, PR2SCRDPK, ARTSCRDPK")
            Datos.Sql("DROP VIEW VI_CAC_DAC")
            Datos.Sql("UPDATE VERSION SET VER = '7.1163'")
            Using Inicio As New FR_INICIO
                GetType(FR_INICIO).GetMethod("Check_Version", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Inicio, Nothing)
            End Using
            Application.DoEvents()
            Assert.Empty(Mensajes.Textos)
        End Using
        Dim Log As String = File.ReadAllText(Path.Combine(Comun_Publico.WsofysPath, "DEPURA.TXT"))
        Assert.DoesNotContain("----->", Log)

        Assert.Equal("7.1165", Trim(Datos.Sel("SELECT VER FROM VERSION").Tables(0).Rows(0)(0)))
        Assert.Equal(1, Datos.Sel("SELECT VFQRCFC, ARTSCRDPK FROM CFC, DPK WHERE 1 = 0").Tables.Count)
        Assert.Equal(14, Datos.Sel("SELECT COUNT(*) FROM SYSOBJECTS WHERE TYPE = 'V' AND NAME IN ('VI_CRC_DRC', 'VI_CPC_DPC', 'VI_CAC_DAC', " &
            "'VI_CFC_DFC', 'VI_CRP_DRP', 'VI_CPP_DPP', 'VI_CAP_DAP', 'VI_CFP_DFP', 'VI_CES_DES', 'VI_CPAR_DPAR', 'VI_CHO_DHO', 'VI_CAR_COB', " &
            "'VI_CPR_PAG', 'VI_CAS_DAS')").Tables(0).Rows(0)(0))
        Assert.NotEqual(Of Object)(1, Datos.Sel("SELECT ISNULL(OBJECT_ID('CAC_RESTRICCIONES','C'),1)").Tables(0).Rows(0)(0))
        Comun_Publico.Sql_Valores(Datos.Genera_Cnn("SQLSERVER|127.0.0.1,1433||sa|clave", ""), "DROP DATABASE ESQUEMA")
    End Sub

    ' The upgrade from 7.061 to 7.062 turns the old flag D34 set to S (prices with four decimals) into
    ' DEC = 4 before it deletes the flag. DECIMALES, a company loaded anew, goes at the end.
    <Fact>
    Public Sub Actualizacion_61_62_Pasa_D34_A_Decimales()
        Abre_Base_Nueva("DECIMALES")
        Datos.Sql("INSERT INTO PAR (USUPAR, CODPAR, VALPAR) VALUES ('XTODOS', 'D34', 'S')")
        Using Mensajes As New Mensajes_Del_Programa, Inicio As New FR_INICIO
            Comun_Publico.MiVersion = "7.061"
            Inicio.Version_61_62()
        End Using
        Assert.Equal("4", Trim(Datos.Sel("SELECT VALPAR FROM PAR WHERE CODPAR = 'DEC'").Tables(0).Rows(0)(0)))
        Comun_Publico.Sql_Valores(Datos.Genera_Cnn("SQLSERVER|127.0.0.1,1433||sa|clave", ""), "DROP DATABASE DECIMALES")
    End Sub

    ' The upgrade from 7.160 to 7.161 drops TAR, the rates table of 7.159 that CTAR replaces (7.997
    ' creates TAR anew), and creates CTAR, with no SQL error. TARIFAS, a company loaded anew, goes at the end.
    <Fact>
    Public Sub Actualizacion_160_161_Cambia_TAR_Por_CTAR()
        Abre_Base_Nueva("TARIFAS")
        Datos.Sql("DROP TABLE CTAR")
        Datos.Sql("ALTER TABLE CLI DROP COLUMN ADECLI")
        Using Mensajes As New Mensajes_Del_Programa, Inicio As New FR_INICIO
            Comun_Publico.MiVersion = "7.160"
            Inicio.Version_160_161()
            Assert.Empty(Mensajes.Textos)
        End Using
        Assert.Equal("7.161|0|1", String.Join("|", Datos.Sel("SELECT VER, CASE WHEN OBJECT_ID('TAR') IS NULL THEN 0 ELSE 1 END, " &
            "CASE WHEN OBJECT_ID('CTAR') IS NULL THEN 0 ELSE 1 END FROM VERSION").Tables(0).Rows(0).ItemArray.Select(Function(V) Trim(V.ToString()))))
        Comun_Publico.Sql_Valores(Datos.Genera_Cnn("SQLSERVER|127.0.0.1,1433||sa|clave", ""), "DROP DATABASE TARIFAS")
    End Sub

    ' The upgrade from 7.554 to 7.555 moves an operator's shifts and cost centre from OPE to the new
    ' OPECC: the values go with them. OPERARIOS, a company loaded anew as 7.554 had it, goes at the end.
    <Fact>
    Public Sub Actualizacion_554_555_Pasa_Los_Datos_De_OPE_A_OPECC()
        Abre_Base_Nueva("OPERARIOS")
        Datos.Sql("DROP TABLE OPECC")
        Datos.Sql("ALTER TABLE OPE ADD FEC1IOPE DATETIME, TRFIOPE CHAR(1), FECFIOPE DATETIME, TURCOPE CHAR(1)")
        Datos.Sql("INSERT INTO OPE (CODOPE, NOMOPE, TRLOPE, TURCOPE, CCOOPE) VALUES (7, 'ANA', 'S', 'M', 'TALL')")
        Using Mensajes As New Mensajes_Del_Programa, Inicio As New FR_INICIO
            Comun_Publico.MiVersion = "7.554"
            Inicio.Version_554_555()
        End Using
        Assert.Equal({"1|S|M|TALL"}, Datos.Sel("SELECT LINOPECC, TRLOPECC, TURCOPECC, CCOOPECC FROM OPECC WHERE OPEOPECC = 7").Tables(0).Rows.Cast(Of DataRow).
            Select(Function(F) String.Join("|", F.ItemArray.Select(Function(V) Trim(V.ToString())))))
        Comun_Publico.Sql_Valores(Datos.Genera_Cnn("SQLSERVER|127.0.0.1,1433||sa|clave", ""), "DROP DATABASE OPERARIOS")
    End Sub

End Class
