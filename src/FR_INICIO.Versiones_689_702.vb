' Database upgrade steps, each moving the stored schema version forward by exactly one. Every step
' follows the same sequence: derive the target version from the in-memory MiVersion, write an
' X-prefixed copy of the current version to the VERSION table, log and show progress, run its own
' schema or data statements, then set MiVersion and write the new version. Each step reads
' MiVersion as its starting point and leaves it at the next number, so running them in ascending
' order chains the upgrades from 689 to 702. When Iniciando7 is true, errors inside a step are
' skipped, and the step still completes and records its new version.
Imports System.Data
Imports System.Data.SqlClient
Imports Microsoft.VisualBasic.FileIO
Imports System.Security.Cryptography
Imports System.Net.Mail
Partial Public Class FR_INICIO
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "


#Region " Actualización Versión "

    ''' <summary>
    ''' Sets the ETX columns ARTETX, ALOETX and ARTFONETX to VARCHAR(50). Unlike most other steps,
    ''' these statements are sent as written, without passing through Arregla_Sql.
    ''' </summary>
    Sub Version_701_702()
        Dim MyNuevaVersion As String
        Dim MyLonNV As Integer

        ' Only characters 3 to 5 are treated as the number; the first two are carried over
        ' unchanged. For example, "AB701" gives Val("701") + 1 = 702 and the new version "AB702".
        ' A non-numeric middle gives Val = 0 and so "001", and 999 would give "1000", a
        ' six-character version.
        MyLonNV = Val(Mid(MiVersion, 3, 3)) + 1
        MyNuevaVersion = Mid(MiVersion, 1, 2) & Format(MyLonNV, "000")
        ' The X-prefixed value stays in VERSION until the final UPDATE of the step, so a step that
        ' stops partway leaves the table holding the X marker rather than either version number.
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & MyNuevaVersion & "(" & Glo_Catalogo & ")", False)
        ' Abriendo is the visible progress label. The wait cursor and DoEvents let it repaint
        ' before the statements below block the UI thread.
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MyNuevaVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        System.Windows.Forms.Application.DoEvents()
        ' Error skipping is switched on only here. Without Iniciando7, any failing statement
        ' raises out of the method before MiVersion and VERSION are advanced.
        If Iniciando7 Then On Error Resume Next
        Sql("ALTER TABLE ETX ALTER COLUMN ARTETX VARCHAR(50)", "", False, True)
        Sql("ALTER TABLE ETX ALTER COLUMN ALOETX VARCHAR(50)", "", False, True)
        Sql("ALTER TABLE ETX ALTER COLUMN ARTFONETX VARCHAR(50)", "", False, True)
        ' MiVersion is updated before the final write so that the next step derives its target
        ' from this step's result.
        MiVersion = MyNuevaVersion
        Sql("UPDATE VERSION SET VER = '" & MyNuevaVersion & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & MyNuevaVersion & " actualizada"
        System.Windows.Forms.Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Changes the CLI columns RE1CLI and RU1CLI to CHAR(4).
    ''' </summary>
    Sub Version_700_701()
        Dim MyNuevaVersion As String
        Dim MyLonNV As Integer

        MyLonNV = Val(Mid(MiVersion, 3, 3)) + 1
        MyNuevaVersion = Mid(MiVersion, 1, 2) & Format(MyLonNV, "000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & MyNuevaVersion & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MyNuevaVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        System.Windows.Forms.Application.DoEvents()
        If Iniciando7 Then On Error Resume Next
        Sql(Arregla_Sql("ALTER TABLE CLI ALTER COLUMN RE1CLI CHAR(4)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE CLI ALTER COLUMN RU1CLI CHAR(4)"), "", False, True)

        MiVersion = MyNuevaVersion
        Sql("UPDATE VERSION SET VER = '" & MyNuevaVersion & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & MyNuevaVersion & " actualizada"
        System.Windows.Forms.Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Adds KOUDMO and TOTDMO to DMO and fills TOTDMO as CANDMO * UPCDMO; for example, a row with
    ''' CANDMO 3 and UPCDMO 2.5 gets a product of 7.5 before it is stored.
    ''' </summary>
    Sub Version_699_700()
        Dim MyNuevaVersion As String
        Dim MyLonNV As Integer

        MyLonNV = Val(Mid(MiVersion, 3, 3)) + 1
        MyNuevaVersion = Mid(MiVersion, 1, 2) & Format(MyLonNV, "000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & MyNuevaVersion & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MyNuevaVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        System.Windows.Forms.Application.DoEvents()
        If Iniciando7 Then On Error Resume Next
        ' On SQL Server, FK_CLI_DIE is dropped only if OBJECT_ID finds it. The new columns are NOT
        ' NULL with defaults, so existing rows receive 'U' and 0. Other engines get plain nullable
        ' columns with no default.
        If SqlServer Then
            Sql("IF OBJECT_ID('FK_CLI_DIE','F') IS NOT NULL ALTER TABLE CLI DROP CONSTRAINT FK_CLI_DIE ", "", False, True)

            Sql(Arregla_Sql("ALTER TABLE DMO ADD KOUDMO CHAR(1) NOT NULL DEFAULT 'U'"), "", False, True)
            Sql(Arregla_Sql("ALTER TABLE DMO ADD TOTDMO DECIMAL NOT NULL DEFAULT 0"), "", False, True)
            ' TR_DMO_UPD is disabled around the bulk UPDATE so that it does not fire for every
            ' existing row, and it is re-enabled right after. With errors skipped, the ENABLE
            ' still runs even if the UPDATE fails.
            Sql("ALTER TABLE DMO DISABLE TRIGGER TR_DMO_UPD", "", False, True)
            Sql("UPDATE DMO SET TOTDMO = CANDMO * UPCDMO", "", False, True)
            Sql("ALTER TABLE DMO ENABLE TRIGGER TR_DMO_UPD", "", False, True)

        Else
            Sql(Arregla_Sql("ALTER TABLE DMO ADD KOUDMO CHAR(1)"), "", False, True)
            Sql(Arregla_Sql("ALTER TABLE DMO ADD TOTDMO DECIMAL"), "", False, True)
            Sql("UPDATE DMO SET TOTDMO = CANDMO * UPCDMO", "", False, True)
        End If

        MiVersion = MyNuevaVersion
        Sql("UPDATE VERSION SET VER = '" & MyNuevaVersion & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & MyNuevaVersion & " actualizada"
        System.Windows.Forms.Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Adds the one-character column REQART to ART.
    ''' </summary>
    Sub Version_698_699()
        Dim MyNuevaVersion As String
        Dim MyLonNV As Integer

        MyLonNV = Val(Mid(MiVersion, 3, 3)) + 1
        MyNuevaVersion = Mid(MiVersion, 1, 2) & Format(MyLonNV, "000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & MyNuevaVersion & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MyNuevaVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        System.Windows.Forms.Application.DoEvents()
        If Iniciando7 Then On Error Resume Next
        Sql(Arregla_Sql("ALTER TABLE ART ADD REQART CHAR(1)"), "", False, True)
        MiVersion = MyNuevaVersion
        Sql("UPDATE VERSION SET VER = '" & MyNuevaVersion & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & MyNuevaVersion & " actualizada"
        System.Windows.Forms.Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Creates and fills the HORARIO table only on SQL Server; other engines just get the version
    ''' bump.
    ''' </summary>
    Sub Version_697_698()
        Dim MyNuevaVersion As String
        Dim MyLonNV As Integer

        MyLonNV = Val(Mid(MiVersion, 3, 3)) + 1
        MyNuevaVersion = Mid(MiVersion, 1, 2) & Format(MyLonNV, "000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & MyNuevaVersion & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MyNuevaVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        System.Windows.Forms.Application.DoEvents()
        If Iniciando7 Then On Error Resume Next
        If SqlServer Then
            Sql("CREATE TABLE HORARIO(HOEHORARIO DECIMAL(4,2) NOT NULL)", "", False, True)
            ' The loop steps by 0.10 and rolls over to the next whole hour when the fractional
            ' part reaches 0.60, so values run 10.00, 10.10 … 10.50, then 11.00. At 19.50 the next
            ' step gives 19.60, which rolls to 20 and ends the loop. This leaves 60 rows, from
            ' 10.00 to 19.50.
            Sql("DECLARE @I DECIMAL(4,2) " &
                "SET @I = 10 " &
                "WHILE @I < 20 " &
                "BEGIN " &
                vbTab & "INSERT INTO HORARIO VALUES (@I) " &
                vbTab & "SET @I = @I + 0.10 " &
                vbTab & "IF @I - CAST(@I AS INT) >= 0.60 " &
                "        SET @I = CAST(@I AS INT) + 1 " &
                "END ", "", False, True)
        End If
        MiVersion = MyNuevaVersion
        Sql("UPDATE VERSION SET VER = '" & MyNuevaVersion & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & MyNuevaVersion & " actualizada"
        System.Windows.Forms.Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Carries no schema changes; it only advances the stored version.
    ''' </summary>
    Sub Version_696_697()
        Dim MyNuevaVersion As String
        Dim MyLonNV As Integer

        MyLonNV = Val(Mid(MiVersion, 3, 3)) + 1
        MyNuevaVersion = Mid(MiVersion, 1, 2) & Format(MyLonNV, "000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & MyNuevaVersion & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MyNuevaVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        System.Windows.Forms.Application.DoEvents()
        If Iniciando7 Then On Error Resume Next

        MiVersion = MyNuevaVersion
        Sql("UPDATE VERSION SET VER = '" & MyNuevaVersion & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & MyNuevaVersion & " actualizada"
        System.Windows.Forms.Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Adds the ULTAPE parameter when it is missing and, on SQL Server, recreates the FN_SALDO_REAL
    ''' function.
    ''' </summary>
    Sub Version_695_696()
        Dim MyNuevaVersion As String
        Dim MyLonNV As Integer

        MyLonNV = Val(Mid(MiVersion, 3, 3)) + 1
        MyNuevaVersion = Mid(MiVersion, 1, 2) & Format(MyLonNV, "000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & MyNuevaVersion & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MyNuevaVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        System.Windows.Forms.Application.DoEvents()
        If Iniciando7 Then On Error Resume Next

        ' The double negative means IndexOf returned -1, so Par_Tab has no ULTAPE column. In that
        ' case the PAR row is inserted with value '0' and Check_UltApe runs.
        If Not Par_Tab.Columns.IndexOf("ULTAPE") <> -1 Then
            Sql("INSERT INTO PAR ( USUPAR, CODPAR, NOMPAR, VALPAR, CATPAR ) VALUES ( 'XTODOS', 'ULTAPE','Último ejercicio abierto y no cerrado en contabilidad','0','CONTA')", "", False, True)
            Check_UltApe()
        End If

        If SqlServer Then
            Dim STRANOF As String
            ' The last year of the balance loop comes from the current date when Sql2005("") is
            ' true. Otherwise it comes from the ANO parameter through FN_PAR.
            If Sql2005("") Then
                STRANOF = "SELECT @ANOF = YEAR(GETDATE()) "
            Else
                STRANOF = "SELECT @ANOF = DBO.FN_PAR('ANO') "
            End If
            Dim nombr As String = "FN_SALDO_REAL"
            ' Dropping any existing function of the same name first lets CREATE FUNCTION succeed
            ' on a database that already has it.
            Sql("IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = '" & nombr & "' AND TYPE = 'FN') DROP FUNCTION " & nombr, "", False, True)
            ' The start year is ULTAPE. When that is 0, it becomes the year of the latest DAS row
            ' with CONDAS = 98; when no such row exists, the ISNULL default yields 2050, which is
            ' then replaced by the ANO parameter. Each year from start to end adds FN_SALDO over a
            ' twelve-month span beginning at month MES. With MES = 4 and start year Y, the first
            ' pass adds April to December of Y plus January to March of Y+1. With MES = 1, each
            ' pass covers January to December of a single year.
            Sql("CREATE FUNCTION " & nombr & " (@CUE VARCHAR(10), @TIPO VARCHAR(1)) " &
                "RETURNS DECIMAL(16,2) AS " &
                " BEGIN " &
                " DECLARE @SALDO DECIMAL(16,2), @ANOI INT, @ANOF INT, @I INT, @MES INT " &
                " SELECT @ANOI = DBO.FN_PAR('ULTAPE') " &
                "IF @ANOI = 0 " &
                "BEGIN " &
                "   SELECT @ANOI = YEAR(ISNULL(MAX(FECDAS),'01-01-2050')) FROM DAS WHERE CONDAS = 98 " &
                " END " &
                "IF @ANOI = 2050 " &
                "   SELECT @ANOI = DBO.FN_PAR('ANO') " &
                "SELECT @MES = DBO.FN_PAR('MES') " &
                STRANOF &
                " SET @SALDO = 0 " &
                "SET @I = @ANOI " &
                "WHILE @I <= @ANOF " &
                "BEGIN " &
                "   IF @MES = 1 " &
                "   BEGIN " &
                "      SELECT @SALDO = @SALDO + DBO.FN_SALDO(@CUE,@TIPO,@I,01,12,'S','N') " &
                "   END " &
                "   ELSE " &
                "   BEGIN " &
                "      SELECT @SALDO = @SALDO + DBO.FN_SALDO(@CUE,@TIPO,@I  ,@MES,12    ,'S','N') " &
                "      SELECT @SALDO = @SALDO + DBO.FN_SALDO(@CUE,@TIPO,@I+1,01  ,@MES-1,'S','N') " &
                "   END " &
                "   SET @I = @I + 1 " &
                "END " &
                "RETURN @SALDO " &
                "END ", "", False, True)
        End If

        MiVersion = MyNuevaVersion
        Sql("UPDATE VERSION SET VER = '" & MyNuevaVersion & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & MyNuevaVersion & " actualizada"
        System.Windows.Forms.Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Runs only Check_UltApe before advancing the version.
    ''' </summary>
    Sub Version_694_695()
        Dim MyNuevaVersion As String
        Dim MyLonNV As Integer

        MyLonNV = Val(Mid(MiVersion, 3, 3)) + 1
        MyNuevaVersion = Mid(MiVersion, 1, 2) & Format(MyLonNV, "000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & MyNuevaVersion & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MyNuevaVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        System.Windows.Forms.Application.DoEvents()
        If Iniciando7 Then On Error Resume Next

        Check_UltApe()
        MiVersion = MyNuevaVersion
        Sql("UPDATE VERSION SET VER = '" & MyNuevaVersion & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & MyNuevaVersion & " actualizada"
        System.Windows.Forms.Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Adds BDEORICAJ and BDEDESCAJ, both VARCHAR(12), to CAJ.
    ''' </summary>
    Sub Version_693_694()
        Dim MyNuevaVersion As String
        Dim MyLonNV As Integer

        MyLonNV = Val(Mid(MiVersion, 3, 3)) + 1
        MyNuevaVersion = Mid(MiVersion, 1, 2) & Format(MyLonNV, "000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & MyNuevaVersion & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MyNuevaVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        System.Windows.Forms.Application.DoEvents()
        If Iniciando7 Then On Error Resume Next
        Sql(Arregla_Sql("ALTER TABLE CAJ ADD BDEORICAJ VARCHAR(12)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE CAJ ADD BDEDESCAJ VARCHAR(12)"), "", False, True)
        MiVersion = MyNuevaVersion
        Sql("UPDATE VERSION SET VER = '" & MyNuevaVersion & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & MyNuevaVersion & " actualizada"
        System.Windows.Forms.Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Like the 694 to 695 step, this runs only Check_UltApe and then advances the version.
    ''' </summary>
    Sub Version_692_693()
        Dim MyNuevaVersion As String
        Dim MyLonNV As Integer

        MyLonNV = Val(Mid(MiVersion, 3, 3)) + 1
        MyNuevaVersion = Mid(MiVersion, 1, 2) & Format(MyLonNV, "000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & MyNuevaVersion & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MyNuevaVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        System.Windows.Forms.Application.DoEvents()
        If Iniciando7 Then On Error Resume Next

        Check_UltApe()
        MiVersion = MyNuevaVersion
        Sql("UPDATE VERSION SET VER = '" & MyNuevaVersion & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & MyNuevaVersion & " actualizada"
        System.Windows.Forms.Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Also runs only Check_UltApe before advancing the version.
    ''' </summary>
    Sub Version_691_692()
        Dim MyNuevaVersion As String
        Dim MyLonNV As Integer

        MyLonNV = Val(Mid(MiVersion, 3, 3)) + 1
        MyNuevaVersion = Mid(MiVersion, 1, 2) & Format(MyLonNV, "000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & MyNuevaVersion & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MyNuevaVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        System.Windows.Forms.Application.DoEvents()
        If Iniciando7 Then On Error Resume Next

        Check_UltApe()
        MiVersion = MyNuevaVersion
        Sql("UPDATE VERSION SET VER = '" & MyNuevaVersion & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & MyNuevaVersion & " actualizada"
        System.Windows.Forms.Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Adds HORART to ART and four SU-prefixed columns to CFP. Check_UltApe runs after the column
    ''' changes.
    ''' </summary>
    Sub Version_690_691()
        Dim MyNuevaVersion As String
        Dim MyLonNV As Integer

        MyLonNV = Val(Mid(MiVersion, 3, 3)) + 1
        MyNuevaVersion = Mid(MiVersion, 1, 2) & Format(MyLonNV, "000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & MyNuevaVersion & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MyNuevaVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        System.Windows.Forms.Application.DoEvents()
        If Iniciando7 Then On Error Resume Next
        Sql(Arregla_Sql("ALTER TABLE ART ADD HORART DECIMAL"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE CFP ADD SUSONCFP CHAR(1)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE CFP ADD SUFECCFP DATETIME"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE CFP ADD SUUSUCFP CHAR(10)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE CFP ADD SUHORCFP DECIMAL"), "", False, True)
        Check_UltApe()
        MiVersion = MyNuevaVersion
        Sql("UPDATE VERSION SET VER = '" & MyNuevaVersion & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & MyNuevaVersion & " actualizada"
        System.Windows.Forms.Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Removes the SSCCDPL column from DPL; this is the lowest step here, taking 689 to 690.
    ''' </summary>
    Sub Version_689_690()
        Dim MyNuevaVersion As String
        Dim MyLonNV As Integer

        MyLonNV = Val(Mid(MiVersion, 3, 3)) + 1
        MyNuevaVersion = Mid(MiVersion, 1, 2) & Format(MyLonNV, "000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & MyNuevaVersion & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MyNuevaVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        System.Windows.Forms.Application.DoEvents()
        If Iniciando7 Then On Error Resume Next
        ' If the column is already gone, this DROP fails. That failure is skipped only when
        ' Iniciando7 is true; otherwise it stops the step before the version advances.
        Sql(Arregla_Sql("ALTER TABLE DPL DROP COLUMN SSCCDPL"), "", False, True)
        MiVersion = MyNuevaVersion
        Sql("UPDATE VERSION SET VER = '" & MyNuevaVersion & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & MyNuevaVersion & " actualizada"
        System.Windows.Forms.Application.DoEvents()
    End Sub


#End Region 'Actualización Versión


#End Region

End Class
