' Schema upgrade steps that each move the stored database version forward by exactly one number,
' through 504. Every Version_X_Y sub follows the same sequence. It derives the next version string
' from MiVersion and writes an "X"-prefixed marker into VERSION. It then logs through Depura,
' shows progress in Abriendo and runs its DDL/DML through Sql, branching on SqlServer where
' dialects differ. Finally it assigns MiVersion and writes the new number. The steps must run in
' ascending order, because each one computes its target from whatever MiVersion holds when it is
' called.
Imports System.Data.OleDb
Imports System.Linq
Imports System.Security.Cryptography
Imports System.IO.Ports
Imports System.Windows.Forms
Imports CrystalDecisions.CrystalReports.Engine
Imports System.Drawing.Printing
Imports System.Math
Imports System.Data.SqlClient
Imports CrystalDecisions.Shared

Partial Public Class FR_INICIO
    Inherits System.Windows.Forms.Form

    Sub Version_503_504()
        Dim MiVersionNueva As String = ""
        Dim NumNueva As Integer
        Dim CadSql As String
        Dim ConMsg As Boolean
        ' Characters 3 to 5 of MiVersion are read as the numeric part, and the first two
        ' characters are kept as they are; for a value "AB503", Val("503") + 1 = 504 and Format
        ' gives "AB504".
        NumNueva = Val(Mid(MiVersion, 3, 3)) + 1
        MiVersionNueva = Mid(MiVersion, 1, 2) & Format(NumNueva, "000")
        ' The stored version is overwritten with "X" plus the old number, so until the final
        ' UPDATE runs the row matches neither the old nor the new version.
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & MiVersionNueva & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") " & "Actualizando versión " & MiVersion & " a " & MiVersionNueva & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        ' Errors are swallowed only while Iniciando7 is true; otherwise the first failing
        ' statement leaves the sub with the "X" marker still stored and MiVersion unchanged.
        If Iniciando7 Then On Error Resume Next
        'Hay que avisar que va a tardar
        ConMsg = False
        ' Row counts are checked only on SQL Server, and each guard skips the remaining COUNT
        ' queries once one table has more than 10000 rows, so at most one warning is raised.
        If SqlServer Then
            If ConMsg = False Then
                If Sel("SELECT COUNT(*) FROM DRC", "", "", False, False, "", "", False).Tables(0).Rows(0)(0) > 10000 Then ConMsg = True
            End If
            If ConMsg = False Then
                If Sel("SELECT COUNT(*) FROM DPC", "", "", False, False, "", "", False).Tables(0).Rows(0)(0) > 10000 Then ConMsg = True
            End If
            If ConMsg = False Then
                If Sel("SELECT COUNT(*) FROM DAC", "", "", False, False, "", "", False).Tables(0).Rows(0)(0) > 10000 Then ConMsg = True
            End If
            If ConMsg = False Then
                If Sel("SELECT COUNT(*) FROM DFC", "", "", False, False, "", "", False).Tables(0).Rows(0)(0) > 10000 Then ConMsg = True
            End If
            If ConMsg = False Then
                If Sel("SELECT COUNT(*) FROM DRP", "", "", False, False, "", "", False).Tables(0).Rows(0)(0) > 10000 Then ConMsg = True
            End If
            If ConMsg = False Then
                If Sel("SELECT COUNT(*) FROM DPP", "", "", False, False, "", "", False).Tables(0).Rows(0)(0) > 10000 Then ConMsg = True
            End If
            If ConMsg = False Then
                If Sel("SELECT COUNT(*) FROM DAP", "", "", False, False, "", "", False).Tables(0).Rows(0)(0) > 10000 Then ConMsg = True
            End If
            If ConMsg = False Then
                If Sel("SELECT COUNT(*) FROM DFP", "", "", False, False, "", "", False).Tables(0).Rows(0)(0) > 10000 Then ConMsg = True
            End If
            ' MsgBox is modal, so the schema changes below do not start until the user dismisses
            ' the warning.
            If ConMsg Then MsgBox(MiVersion & " ---> " & MiVersionNueva & " *** AVISO *** " & "Esta actualización puede tardar algunos minutos" & vbCr &
              "Espere a que termine y no la interrumpa en ningún caso. Puede tardar bastante tiempo." & vbCr & vbCr &
              "                 *** Pulse intro para continuar ***")

        End If

        ' The unique index on CODCCO is removed first because SQL Server refuses to alter a column
        ' that an index covers, and it is rebuilt right after the type change.
        Sql("ALTER TABLE CCO DROP CONSTRAINT I_CCO", "", False, True)
        Sql("ALTER TABLE CCO ALTER COLUMN CODCCO CHAR(5) NOT NULL", "", False, True)
        Sql("CREATE UNIQUE INDEX [I_CCO] ON [CCO]([CODCCO])", "", False, True)

        ' Same drop, alter and recreate order for DCO, whose index spans CCODCO and LINDCO.
        Sql("ALTER TABLE DCO DROP CONSTRAINT I_DCO", "", False, True)
        Sql("ALTER TABLE DCO ALTER COLUMN CCODCO CHAR(5) NOT NULL", "", False, True)
        Sql("CREATE UNIQUE INDEX [I_DCO] ON [DCO]([CCODCO],[LINDCO])", "", False, True)
        ' The matching columns in the DRC to DFP detail tables (the same eight that were
        ' row-counted above), plus DHO and HOPE, are changed to CHAR(5) to match the new CODCCO
        ' and CCODCO type.
        Sql("ALTER TABLE DRC ALTER COLUMN CcoDrc CHAR(5)", "", False, True)
        Sql("ALTER TABLE DPC ALTER COLUMN CcoDpc CHAR(5)", "", False, True)
        Sql("ALTER TABLE DAC ALTER COLUMN CcoDac CHAR(5)", "", False, True)
        Sql("ALTER TABLE DFC ALTER COLUMN CcoDfc CHAR(5)", "", False, True)
        Sql("ALTER TABLE DRP ALTER COLUMN CcoDrp CHAR(5)", "", False, True)
        Sql("ALTER TABLE DPP ALTER COLUMN CcoDpp CHAR(5)", "", False, True)
        Sql("ALTER TABLE DAP ALTER COLUMN CcoDap CHAR(5)", "", False, True)
        Sql("ALTER TABLE DFP ALTER COLUMN CcoDfp CHAR(5)", "", False, True)
        Sql("ALTER TABLE DHO ALTER COLUMN CCODHO CHAR(5)", "", False, True)
        Sql("ALTER TABLE HOPE ALTER COLUMN CCOHOPE CHAR(5)", "", False, True)

        ' Only the SQL Server form declares DEFAULT 0; the other form adds the column with no
        ' default.
        If SqlServer Then
            CadSql = "ALTER TABLE DHO ADD CANDHO DECIMAL DEFAULT 0"
            Sql(Arregla_Sql(CadSql), "", False, True)
        Else
            CadSql = "ALTER TABLE DHO ADD CANDHO DECIMAL"
            Sql(Arregla_Sql(CadSql), "", False, True)
        End If
        ' Adding a nullable column with a DEFAULT does not fill rows that already exist, so
        ' existing DHO rows get CANDHO copied from HORDHO here.
        Sql("UPDATE DHO SET CANDHO = HORDHO", "", False, True)
        If SqlServer Then
            Dim NomVista As String
            NomVista = "VI_CHO_DHO"
            ' SELECT * in a SQL Server view fixes its column list when the view is created, so the
            ' view is dropped and recreated to pick up the new CANDHO column.
            Sql("IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = '" & NomVista & "' AND TYPE = 'V') DROP VIEW " & NomVista & " ", "", False, True)
            Sql("CREATE VIEW " & NomVista & " AS " &
                              "SELECT * FROM CHO INNER JOIN DHO ON CHO.NUMCHO = DHO.CHODHO ", "", False, True)

        End If


        ' Runs after every schema change of this step and before the new version number is stored.
        Reduce_Log_Mdf(False)
        ' MiVersion is updated in memory before the VERSION row, so the next step in the chain
        ' derives its target from 504.
        MiVersion = MiVersionNueva
        Sql("UPDATE VERSION SET VER = '" & MiVersionNueva & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & MiVersionNueva & " actualizada"
        Application.DoEvents()


    End Sub

    ''' <summary>
    ''' Changes ITE.TEXITE to VARCHAR(150) and advances the stored version from 502 to 503.
    ''' </summary>
    Sub Version_502_503()
        Dim MiVersionNueva As String = ""
        Dim NumNueva As Integer

        NumNueva = Val(Mid(MiVersion, 3, 3)) + 1
        MiVersionNueva = Mid(MiVersion, 1, 2) & Format(NumNueva, "000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & MiVersionNueva & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") " & "Actualizando versión " & MiVersion & " a " & MiVersionNueva & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        ' As in the other steps, a failing ALTER is ignored only during Iniciando7; the version
        ' still advances in that case.
        If Iniciando7 Then On Error Resume Next

        ' Step 502 set TEXITE to VARCHAR(50), so running both steps in order leaves it at 150.
        Sql("ALTER TABLE ITE ALTER COLUMN TEXITE VARCHAR(150)", "", False, True)

        MiVersion = MiVersionNueva
        Sql("UPDATE VERSION SET VER = '" & MiVersionNueva & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & MiVersionNueva & " actualizada"
        Application.DoEvents()


    End Sub

    ''' <summary>
    ''' Sets ITE.TEXITE to VARCHAR(50) and advances the stored version from 501 to 502.
    ''' </summary>
    Sub Version_501_502()
        Dim MiVersionNueva As String = ""
        Dim NumNueva As Integer

        NumNueva = Val(Mid(MiVersion, 3, 3)) + 1
        MiVersionNueva = Mid(MiVersion, 1, 2) & Format(NumNueva, "000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & MiVersionNueva & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") " & "Actualizando versión " & MiVersion & " a " & MiVersionNueva & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next

        Sql("ALTER TABLE ITE ALTER COLUMN TEXITE VARCHAR(50)", "", False, True)

        MiVersion = MiVersionNueva
        Sql("UPDATE VERSION SET VER = '" & MiVersionNueva & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & MiVersionNueva & " actualizada"
        Application.DoEvents()


    End Sub

    ''' <summary>
    ''' Changes the company or user code columns of the C-prefixed header tables, including CDCTC
    ''' and CDPTC, to VARCHAR(8). Between statements it alternates the status text and calls
    ''' DoEvents so the form keeps repainting.
    ''' </summary>
    Sub Version_500_501()
        Dim MiVersionNueva As String = ""
        Dim NumNueva As Integer

        NumNueva = Val(Mid(MiVersion, 3, 3)) + 1
        MiVersionNueva = Mid(MiVersion, 1, 2) & Format(NumNueva, "000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & MiVersionNueva & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") " & "Actualizando versión " & MiVersion & " a " & MiVersionNueva & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next

        ' Each ALTER may take a while on large tables; the label flips between a short wait
        ' message and the full version text only after each statement finishes.
        Sql("ALTER TABLE Cac ALTER COLUMN EmpCac VARCHAR(8)", "", False, True)
        Abriendo.Text = "Por favor espere..."
        Application.DoEvents()
        Sql("ALTER TABLE Cap ALTER COLUMN EmpCap VARCHAR(8)", "", False, True)
        Abriendo.Text = "Por favor espere..."
        Application.DoEvents()
        Sql("ALTER TABLE Cas ALTER COLUMN UsuCas VARCHAR(8)", "", False, True)

        ' The wait cursor is set again because DoEvents handling in between may have restored the
        ' default cursor.
        Abriendo.Text = "(" & Glo_Catalogo & ") " & "Actualizando versión " & MiVersion & " a " & MiVersionNueva & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        Sql("ALTER TABLE CEN ALTER COLUMN EMPCEN VARCHAR(8)", "", False, True)
        Abriendo.Text = "Por favor espere..."
        Application.DoEvents()
        Sql("ALTER TABLE Cfa ALTER COLUMN EmpCfa VARCHAR(8)", "", False, True)
        Abriendo.Text = "(" & Glo_Catalogo & ") " & "Actualizando versión " & MiVersion & " a " & MiVersionNueva & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        Sql("ALTER TABLE Cfc ALTER COLUMN EmpCfc VARCHAR(8)", "", False, True)
        Abriendo.Text = "Por favor espere..."
        Application.DoEvents()
        Sql("ALTER TABLE Cfp ALTER COLUMN EmpCfp VARCHAR(8)", "", False, True)
        Abriendo.Text = "(" & Glo_Catalogo & ") " & "Actualizando versión " & MiVersion & " a " & MiVersionNueva & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        Sql("ALTER TABLE Cpc ALTER COLUMN EmpCpc VARCHAR(8)", "", False, True)
        Abriendo.Text = "(" & Glo_Catalogo & ") " & "Actualizando versión " & MiVersion & " a " & MiVersionNueva & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        Sql("ALTER TABLE Cpp ALTER COLUMN EmpCpp VARCHAR(8)", "", False, True)
        Abriendo.Text = "Por favor espere..."
        Application.DoEvents()
        Sql("ALTER TABLE Crc ALTER COLUMN EmpCrc VARCHAR(8)", "", False, True)
        Abriendo.Text = "(" & Glo_Catalogo & ") " & "Actualizando versión " & MiVersion & " a " & MiVersionNueva & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        Sql("ALTER TABLE Crp ALTER COLUMN EmpCrp VARCHAR(8)", "", False, True)
        Abriendo.Text = "Por favor espere..."
        Application.DoEvents()
        Sql("ALTER TABLE CRR ALTER COLUMN EMPCRR VARCHAR(8)", "", False, True)
        Abriendo.Text = "(" & Glo_Catalogo & ") " & "Actualizando versión " & MiVersion & " a " & MiVersionNueva & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        Sql("ALTER TABLE CDCTC ALTER COLUMN EMPCDCTC VARCHAR(8)", "", False, True)
        Abriendo.Text = "Por favor espere..."
        Application.DoEvents()
        Sql("ALTER TABLE CDPTC ALTER COLUMN EMPCDPTC VARCHAR(8)", "", False, True)
        Abriendo.Text = "(" & Glo_Catalogo & ") " & "Actualizando versión " & MiVersion & " a " & MiVersionNueva & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()


        ' The new version is written only after all thirteen columns have been processed; when
        ' errors are not suppressed, a failure stops the sub before this point.
        MiVersion = MiVersionNueva
        Sql("UPDATE VERSION SET VER = '" & MiVersionNueva & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & MiVersionNueva & " actualizada"
        Application.DoEvents()


    End Sub

    ''' <summary>
    ''' Adds MAE.NOMVMAE, fills it from NOMMAE and zeroes the RETEN2 column of CRC, CPC, CAC and
    ''' CFC, with SQL Server and non-SQL Server variants.
    ''' </summary>
    Sub Version_499_500()
        Dim MiVersionNueva As String = ""
        Dim NumNueva As Integer
        Dim CadSql As String
        NumNueva = Val(Mid(MiVersion, 3, 3)) + 1
        MiVersionNueva = Mid(MiVersion, 1, 2) & Format(NumNueva, "000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & MiVersionNueva & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") " & "Actualizando versión " & MiVersion & " a " & MiVersionNueva & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next
        ' The ADD is passed through Arregla_Sql before execution, as the other column additions in
        ' this file are.
        CadSql = "ALTER TABLE MAE ADD NOMVMAE VARCHAR(50)"
        Sql(Arregla_Sql(CadSql), "", False, True)
        If SqlServer Then
            ' ISNULL(NOMVMAE,'') = '' covers both NULL and empty, and the other branch spells this
            ' out as IS NULL OR = ''.
            Sql("UPDATE MAE SET NOMVMAE = NOMMAE WHERE ISNULL(NOMVMAE,'') = ''", "", False, True)
            ' On SQL Server only rows holding a non-null, non-zero value are touched, so NULL
            ' stays NULL.
            Sql("UPDATE CRC SET RETEN2CRC = 0 WHERE ISNULL(RETEN2CRC,0) <> 0", "", False, True)
            Sql("UPDATE CPC SET RETEN2CPC = 0 WHERE ISNULL(RETEN2CPC,0) <> 0", "", False, True)
            Sql("UPDATE CAC SET RETEN2CAC = 0 WHERE ISNULL(RETEN2CAC,0) <> 0", "", False, True)
            Sql("UPDATE CFC SET RETEN2CFC = 0 WHERE ISNULL(RETEN2CFC,0) <> 0", "", False, True)
        Else
            Sql("UPDATE MAE SET NOMVMAE = NOMMAE WHERE NOMVMAE IS NULL OR NOMVMAE = ''", "", False, True)
            ' This branch writes 0 to every row, so NULL values also become 0.
            Sql("UPDATE CRC SET RETEN2CRC = 0", "", False, True)
            Sql("UPDATE CPC SET RETEN2CPC = 0", "", False, True)
            Sql("UPDATE CAC SET RETEN2CAC = 0", "", False, True)
            Sql("UPDATE CFC SET RETEN2CFC = 0", "", False, True)
        End If

        MiVersion = MiVersionNueva
        Sql("UPDATE VERSION SET VER = '" & MiVersionNueva & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & MiVersionNueva & " actualizada"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Adds the single-character BLQMAE column to MAE and advances the stored version from 498 to
    ''' 499.
    ''' </summary>
    Sub Version_498_499()
        Dim MiVersionNueva As String = ""
        Dim NumNueva As Integer
        Dim CadSql As String
        NumNueva = Val(Mid(MiVersion, 3, 3)) + 1
        MiVersionNueva = Mid(MiVersion, 1, 2) & Format(NumNueva, "000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & MiVersionNueva & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") " & "Actualizando versión " & MiVersion & " a " & MiVersionNueva & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next
        If SqlServer Then
            ' The default 'N' applies only to rows inserted later; rows already present get NULL
            ' because no WITH VALUES clause is given.
            CadSql = "ALTER TABLE MAE ADD BLQMAE CHAR(1) DEFAULT 'N'"
            Sql(Arregla_Sql(CadSql), "", False, True)
        Else
            ' The non-SQL Server form declares no default, so new and existing rows alike start
            ' with BLQMAE empty unless written explicitly.
            CadSql = "ALTER TABLE MAE ADD BLQMAE CHAR(1)"
            Sql(Arregla_Sql(CadSql), "", False, True)
        End If

        MiVersion = MiVersionNueva
        Sql("UPDATE VERSION SET VER = '" & MiVersionNueva & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & MiVersionNueva & " actualizada"
        Application.DoEvents()
    End Sub

End Class
