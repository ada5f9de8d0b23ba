' Schema upgrades that each raise the stored catalog version by one, covering 541 to 546 in its
' last three digits. Every step follows the same pattern. It derives the next version from
' MiVersion and writes the current version with an X prefix into VERSION. It shows progress in the
' Abriendo label, then runs DDL through Datos.Sql, branching on SqlServer between SQL Server
' syntax and the other engine's syntax (CREATE UNIQUE INDEX, OLEOBJECT). Finally it stores the new
' version in both MiVersion and VERSION. Because each step reads MiVersion rather than its own
' name, the steps only land on the intended numbers when run in ascending order, each after the
' previous one has finished.
Imports System
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports CrystalDecisions.CrystalReports.Engine
Imports System.Drawing.Printing
Imports Prinerex.Funciones
Imports System.Security.Cryptography
Imports System.Management
Imports Prinerex.Transferencias


Partial Public Class FR_INICIO
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Widens the FAS code columns to CHAR(5) across FAS, DCO, DCOMES and related tables, dropping
    ''' and recreating the keys and indexes that would block each ALTER COLUMN.
    ''' </summary>
    Public Sub Version_545_546()
        Dim nueva_version As String = ""
        ' Keeps the first two characters and increments the three digits from position 3. For
        ' example, "xx545" gives Val("545") + 1 = 546 and yields "xx546". Formatting with "000"
        ' keeps leading zeros, so 99 + 1 becomes "100".
        Dim mnum As Integer = Val(Mid(MiVersion, 3, 3)) + 1
        nueva_version = Mid(MiVersion, 1, 2) & Format(mnum, "000")

        ' While the steps run, VERSION holds the old version prefixed with X. It only gets the new
        ' value at the end, so a run that exits early leaves the X marker behind.
        Datos.Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & nueva_version & "(" & Glo_Catalogo & ")", False)

        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & nueva_version & ". Espere..."
        ' DoEvents lets the label text and wait cursor repaint before the long DDL work blocks the
        ' UI thread.
        Cursor.Current = Cursors.WaitCursor : Application.DoEvents()
        ' Only during Iniciando7 are failing statements skipped, such as adding a column that
        ' already exists; the method then continues to the version update. Otherwise the first
        ' error leaves the method with the X marker still stored.
        If Iniciando7 Then On Error Resume Next
        ' Set when any of the eight detail tables holds more than 10000 rows; it is only evaluated
        ' on SQL Server, so on the other engine it stays False.
        Dim xgran As Boolean = False

        If SqlServer Then
            ' Each count runs only while xgran is still False, so once one table exceeds 10000
            ' rows the remaining counts are skipped.
            If xgran = False Then If Datos.Sel("SELECT COUNT(*) FROM DRC", "", "", False, False, "", "", False).Tables(0).Rows(0).Item(0) > 10000 Then xgran = True
            If xgran = False Then If Datos.Sel("SELECT COUNT(*) FROM DPC", "", "", False, False, "", "", False).Tables(0).Rows(0).Item(0) > 10000 Then xgran = True
            If xgran = False Then If Datos.Sel("SELECT COUNT(*) FROM DAC", "", "", False, False, "", "", False).Tables(0).Rows(0).Item(0) > 10000 Then xgran = True
            If xgran = False Then If Datos.Sel("SELECT COUNT(*) FROM DFC", "", "", False, False, "", "", False).Tables(0).Rows(0).Item(0) > 10000 Then xgran = True
            If xgran = False Then If Datos.Sel("SELECT COUNT(*) FROM DRP", "", "", False, False, "", "", False).Tables(0).Rows(0).Item(0) > 10000 Then xgran = True
            If xgran = False Then If Datos.Sel("SELECT COUNT(*) FROM DPP", "", "", False, False, "", "", False).Tables(0).Rows(0).Item(0) > 10000 Then xgran = True
            If xgran = False Then If Datos.Sel("SELECT COUNT(*) FROM DAP", "", "", False, False, "", "", False).Tables(0).Rows(0).Item(0) > 10000 Then xgran = True
            If xgran = False Then If Datos.Sel("SELECT COUNT(*) FROM DFP", "", "", False, False, "", "", False).Tables(0).Rows(0).Item(0) > 10000 Then xgran = True
        End If

        ' Adds ACTHOPE before FASHOPE is widened further down; the two changes are independent.
        Datos.Sql("ALTER TABLE HOPE ADD ACTHOPE CHAR(1)", "", False, True)

        ' The key on CODFAS is dropped first because the column cannot be altered while the
        ' primary key or unique index covers it; the same index name is recreated right after.
        If SqlServer Then
            Datos.Sql("IF OBJECT_ID('I_FAS','PK') IS NOT NULL ALTER TABLE FAS DROP CONSTRAINT I_FAS", "", False, True)
        Else
            Datos.Sql("DROP INDEX [I_FAS] ON [FAS]", "", False, True)
        End If
        Datos.Sql("ALTER TABLE FAS ALTER COLUMN CODFAS CHAR(5) NOT NULL", "", False, True)
        If SqlServer Then
            Datos.Sql("ALTER TABLE [FAS] WITH NOCHECK ADD CONSTRAINT [I_FAS] PRIMARY KEY CLUSTERED ([CODFAS]) ON [PRIMARY]", "", False, True)
        Else
            Datos.Sql("CREATE UNIQUE INDEX [I_FAS] ON [FAS]([CODFAS])", "", False, True)
        End If


        ' Constraints named FK_..._DCO on DVCCO, DASC and MAECCO, and the DCO index I_DCO_CCOFAS,
        ' are removed before FASDCO is altered. This way no constraint or index on these tables
        ' stops the ALTER COLUMN statements that follow.
        If SqlServer Then
            Datos.Sql("IF OBJECT_ID('FK_DVCCO_DCO','F') IS NOT NULL ALTER TABLE DVCCO DROP CONSTRAINT FK_DVCCO_DCO", "", False, True)
        Else
            Datos.Sql("DROP INDEX [I_DVCCO] ON [DVCCO]", "", False, True)
        End If
        If SqlServer Then
            Datos.Sql("IF OBJECT_ID('FK_DASC_DCO','F') IS NOT NULL ALTER TABLE DASC DROP CONSTRAINT FK_DASC_DCO", "", False, True)
        Else
            Datos.Sql("DROP INDEX [I_DASC] ON [DASC]", "", False, True)
        End If
        If SqlServer Then
            Datos.Sql("IF OBJECT_ID('FK_MAECCO_DCO','F') IS NOT NULL ALTER TABLE MAECCO DROP CONSTRAINT FK_MAECCO_DCO", "", False, True)
        Else
            Datos.Sql("DROP INDEX [I_MAECCO] ON [MAECCO]", "", False, True)
        End If
        If SqlServer Then
            Datos.Sql("IF EXISTS (SELECT NAME FROM SYSINDEXES WHERE NAME = 'I_DCO_CCOFAS') DROP INDEX DCO.I_DCO_CCOFAS", "", False, True)
        End If
        Datos.Sql("ALTER TABLE DCO ALTER COLUMN FASDCO CHAR(5) NOT NULL", "", False, True)

        ' On large SQL Server catalogs (xgran True) the FAS columns of these eight tables keep
        ' their current type, avoiding a rewrite of tables over 10000 rows.
        If xgran = False Then
            Datos.Sql("ALTER TABLE DRC ALTER COLUMN FASDrc CHAR(5)", "", False, True)
            Datos.Sql("ALTER TABLE DPC ALTER COLUMN FASDpc CHAR(5)", "", False, True)
            Datos.Sql("ALTER TABLE DAC ALTER COLUMN FASDac CHAR(5)", "", False, True)
            Datos.Sql("ALTER TABLE DFC ALTER COLUMN FASDfc CHAR(5)", "", False, True)
            Datos.Sql("ALTER TABLE DRP ALTER COLUMN FASDrp CHAR(5)", "", False, True)
            Datos.Sql("ALTER TABLE DPP ALTER COLUMN FASDpp CHAR(5)", "", False, True)
            Datos.Sql("ALTER TABLE DAP ALTER COLUMN FASDap CHAR(5)", "", False, True)
            Datos.Sql("ALTER TABLE DFP ALTER COLUMN FASDfp CHAR(5)", "", False, True)
        End If
        Datos.Sql("ALTER TABLE DASC ALTER COLUMN FASDASC CHAR(5)", "", False, True)

        ' DCOMES was created with FASDCOMES as CHAR(4) in Version_541_542. Its composite key must
        ' be dropped so that column can become CHAR(5), then it is recreated on the same three
        ' columns.
        If SqlServer Then
            Datos.Sql("IF OBJECT_ID('I_DCOMES','PK') IS NOT NULL ALTER TABLE DCOMES DROP CONSTRAINT I_DCOMES", "", False, True)
        Else
            Datos.Sql("DROP INDEX [I_DCOMES] ON [DCOMES]", "", False, True)
        End If
        Datos.Sql("ALTER TABLE DCOMES ALTER COLUMN FASDCOMES CHAR(5) NOT NULL", "", False, True)
        If SqlServer Then
            Datos.Sql("ALTER TABLE [DCOMES] WITH NOCHECK ADD CONSTRAINT [I_DCOMES] PRIMARY KEY CLUSTERED ([CCODCOMES],[FASDCOMES],[ANODCOMES]) ON [PRIMARY]", "", False, True)
        Else
            Datos.Sql("CREATE UNIQUE INDEX [I_DCOMES] ON [DCOMES]([CCODCOMES],[FASDCOMES],[ANODCOMES])", "", False, True)
        End If

        Datos.Sql("ALTER TABLE DHO ALTER COLUMN FASDHO CHAR(5)", "", False, True)

        Datos.Sql("ALTER TABLE DMED ALTER COLUMN FASDMED CHAR(5)", "", False, True)
        Datos.Sql("ALTER TABLE DVCCO ALTER COLUMN FASDVCCO CHAR(5)", "", False, True)
        Datos.Sql("ALTER TABLE HOPE ALTER COLUMN FASHOPE CHAR(5)", "", False, True)
        Datos.Sql("ALTER TABLE MAECCO ALTER COLUMN FASMAECCO CHAR(5)", "", False, True)
        Datos.Sql("ALTER TABLE OPE ALTER COLUMN FASOPE CHAR(5)", "", False, True)

        ' Called once after all DDL of this step, before the new version is recorded.
        Version7.Reduce_Log_Mdf(False)

        ' MiVersion is updated before VERSION so the next step computes its target from this new
        ' value.
        MiVersion = nueva_version
        Datos.Sql("UPDATE VERSION SET VER = '" & nueva_version & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & nueva_version & " actualizada"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Adds the ISNCAS and IMACAS columns to CAS and FAUCAS, GRUCCO to CCO and three DECIMAL
    ''' columns to DCO, and creates table GCCO keyed on CODGCCO.
    ''' </summary>
    Public Sub Version_544_545()
        Dim nueva_version As String = ""
        Dim mnum As Integer = Val(Mid(MiVersion, 3, 3)) + 1
        nueva_version = Mid(MiVersion, 1, 2) & Format(mnum, "000")

        Datos.Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & nueva_version & "(" & Glo_Catalogo & ")", False)

        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & nueva_version & ". Espere..."
        Cursor.Current = Cursors.WaitCursor : Application.DoEvents()
        If Iniciando7 Then On Error Resume Next

        ' Each statement goes through Arregla_Sql before execution, unlike the direct DDL in
        ' Version_545_546.
        Dim sentencia As String = "ALTER TABLE CAS ADD ISNCAS CHAR(1)"
        Datos.Sql(Arregla_Sql(sentencia), "", False, True)

        sentencia = "ALTER TABLE FAUCAS ADD ISNCAS CHAR(1)"
        Datos.Sql(Arregla_Sql(sentencia), "", False, True)

        ' The binary column type differs per engine: IMAGE on SQL Server, OLEOBJECT otherwise;
        ' both tables get the same type.
        If SqlServer Then
            sentencia = "ALTER TABLE CAS ADD IMACAS IMAGE"
            Datos.Sql(Arregla_Sql(sentencia), "", False, True)
            sentencia = "ALTER TABLE FAUCAS ADD IMACAS IMAGE"
            Datos.Sql(Arregla_Sql(sentencia), "", False, True)
        Else
            sentencia = "ALTER TABLE CAS ADD IMACAS OLEOBJECT"
            Datos.Sql(Arregla_Sql(sentencia), "", False, True)
            sentencia = "ALTER TABLE FAUCAS ADD IMACAS OLEOBJECT"
            Datos.Sql(Arregla_Sql(sentencia), "", False, True)
        End If

        sentencia = "ALTER TABLE CCO ADD GRUCCO CHAR(5)"
        Datos.Sql(Arregla_Sql(sentencia), "", False, True)

        sentencia = "ALTER TABLE DCO ADD CESTDCO DECIMAL"
        Datos.Sql(Arregla_Sql(sentencia), "", False, True)
        sentencia = "ALTER TABLE DCO ADD PESTDCO DECIMAL"
        Datos.Sql(Arregla_Sql(sentencia), "", False, True)
        sentencia = "ALTER TABLE DCO ADD TESTDCO DECIMAL"
        Datos.Sql(Arregla_Sql(sentencia), "", False, True)

        ' GCCO is created without a key; the primary key or unique index I_GCCO on CODGCCO is
        ' added in a separate statement for each engine.
        sentencia = "CREATE TABLE GCCO ( " &
"CODGCCO CHAR(5) NOT NULL,  " &
"DESGCCO CHAR(50) ,  " &
"OBSGCCO MEMO  " &
")  "
        Datos.Sql(Arregla_Sql(sentencia), "", False, True)
        If SqlServer Then
            Datos.Sql("ALTER TABLE [GCCO] WITH NOCHECK ADD CONSTRAINT [I_GCCO] PRIMARY KEY CLUSTERED ([CODGCCO]) ON [PRIMARY]", "", False, True)
        Else
            Datos.Sql("CREATE UNIQUE INDEX [I_GCCO] ON [GCCO]([CODGCCO])", "", False, True)
        End If

        MiVersion = nueva_version
        Datos.Sql("UPDATE VERSION SET VER = '" & nueva_version & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & nueva_version & " actualizada"
        Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Only SQL Server catalogs get schema changes here; on the other engine the step just moves
    ''' the version number forward.
    ''' </summary>
    Public Sub Version_543_544()
        Dim nueva_version As String = ""
        Dim mnum As Integer = Val(Mid(MiVersion, 3, 3)) + 1
        nueva_version = Mid(MiVersion, 1, 2) & Format(mnum, "000")
        Datos.Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & nueva_version & "(" & Glo_Catalogo & ")", False)

        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & nueva_version & ". Espere..."
        Cursor.Current = Cursors.WaitCursor : Application.DoEvents()
        If Iniciando7 Then On Error Resume Next

        Dim sentencia As String
        If SqlServer Then
            ' Each function is dropped when SYSOBJECTS lists it as a scalar function ('FN'), since
            ' CREATE FUNCTION fails on an existing name. This makes the step repeatable.
            sentencia = "FN_PTE_CUE_CAR"
            Datos.Sql("IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = '" & sentencia & "' AND TYPE = 'FN') DROP FUNCTION " & sentencia, "", False, True)
            ' Sums DBO.FN_FAL over the CAR rows of account @CUE whose ESTCAR sorts below 'X'.
            ' ISNULL turns the NULL sum of an account with no such rows into 0, so callers always
            ' get a number.
            Datos.Sql("CREATE FUNCTION " & sentencia & "(@CUE VARCHAR(10)) RETURNS DECIMAL(16,4) AS BEGIN " &
                      "DECLARE @TOT DECIMAL(16,4) " &
                      "SELECT @TOT = ISNULL(SUM(DBO.FN_FAL(CAR.IMPCAR,CAR.PAGCAR,CAR.SGACAR,CAR.GASCAR)),0) FROM CAR " &
                      "    WHERE CUECAR = @CUE AND ESTCAR < 'X' " &
                      "RETURN @TOT END ", "", False, True)
            ' Same shape as the CAR function but reads CPR and its columns.
            sentencia = "FN_PTE_CUE_CPR"
            Datos.Sql("IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = '" & sentencia & "' AND TYPE = 'FN') DROP FUNCTION " & sentencia, "", False, True)
            Datos.Sql("CREATE FUNCTION " & sentencia & "(@CUE VARCHAR(10)) RETURNS DECIMAL(16,4) AS BEGIN " &
                      "DECLARE @TOT DECIMAL(16,4) " &
                      "SELECT @TOT = ISNULL(SUM(DBO.FN_FAL(CPR.IMPCPR,CPR.PAGCPR,CPR.SGACPR,CPR.GASCPR)),0) FROM CPR " &
                      "    WHERE CUECPR = @CUE AND ESTCPR < 'X' " &
                      "RETURN @TOT END ", "", False, True)
        End If
        MiVersion = nueva_version
        Datos.Sql("UPDATE VERSION SET VER = '" & nueva_version & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & nueva_version & " actualizada"
        Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Adds the 24 monthly DCOMES columns to catalogs whose DCOMES exists without them, repeating
    ''' the column loop of Version_541_542.
    ''' </summary>
    Public Sub Version_542_543()
        Dim nueva_version As String = ""
        Dim mnum As Integer = Val(Mid(MiVersion, 3, 3)) + 1
        nueva_version = Mid(MiVersion, 1, 2) & Format(mnum, "000")
        Datos.Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & nueva_version & "(" & Glo_Catalogo & ")", False)

        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & nueva_version & ". Espere..."
        Cursor.Current = Cursors.WaitCursor : Application.DoEvents()
        If Iniciando7 Then On Error Resume Next

        Dim sentencia As String
        Dim mn As Short

        ' The rows are read only to inspect the column list of the returned table.
        Dim anode As DataSet = Datos.Sel("SELECT * FROM DCOMES", "", "", False, False, "", "", False)
        ' Only TR01DCOMES is tested. If it exists, none of the 24 columns are added, so a
        ' partially extended table is left as it is.
        If anode.Tables(0).Columns.IndexOf("TR01DCOMES") = -1 Then
            ' On SQL Server, DEFAULT 0 lets a NOT NULL column be added to a table that already has
            ' rows; the other branch declares the columns without a default.
            If SqlServer Then
                For mn = 1 To 12
                    ' Format(mn, "00") builds names TR01DCOMES through TR12DCOMES, e.g. mn = 3
                    ' gives TR03DCOMES; the second loop builds TF01DCOMES to TF12DCOMES.
                    sentencia = "ALTER TABLE DCOMES ADD TR" & Format(mn, "00") & "DCOMES DECIMAL NOT NULL DEFAULT 0"
                    Datos.Sql(Arregla_Sql(sentencia), "", False, True)
                Next
                For mn = 1 To 12
                    sentencia = "ALTER TABLE DCOMES ADD TF" & Format(mn, "00") & "DCOMES DECIMAL NOT NULL DEFAULT 0"
                    Datos.Sql(Arregla_Sql(sentencia), "", False, True)
                Next
            Else
                For mn = 1 To 12
                    sentencia = "ALTER TABLE DCOMES ADD TR" & Format(mn, "00") & "DCOMES DECIMAL NOT NULL"
                    Datos.Sql(Arregla_Sql(sentencia), "", False, True)
                Next
                For mn = 1 To 12
                    sentencia = "ALTER TABLE DCOMES ADD TF" & Format(mn, "00") & "DCOMES DECIMAL NOT NULL"
                    Datos.Sql(Arregla_Sql(sentencia), "", False, True)
                Next
            End If
        End If

        MiVersion = nueva_version
        Datos.Sql("UPDATE VERSION SET VER = '" & nueva_version & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & nueva_version & " actualizada"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Adds two date columns to CCO and creates DCOMES, keyed on CCODCOMES, FASDCOMES and
    ''' ANODCOMES, with twelve TR and twelve TF decimal columns.
    ''' </summary>
    Public Sub Version_541_542()
        Dim nueva_version As String = ""
        Dim mnum As Integer = Val(Mid(MiVersion, 3, 3)) + 1
        nueva_version = Mid(MiVersion, 1, 2) & Format(mnum, "000")

        Datos.Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & nueva_version & "(" & Glo_Catalogo & ")", False)

        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & nueva_version & ". Espere..."
        Cursor.Current = Cursors.WaitCursor : Application.DoEvents()
        If Iniciando7 Then On Error Resume Next

        Dim sentencia As String
        Dim mn As Short

        sentencia = "ALTER TABLE CCO ADD FECIRCCO DATE"
        Datos.Sql(Arregla_Sql(sentencia), "", False, True)

        sentencia = "ALTER TABLE CCO ADD FECFRCCO DATE"
        Datos.Sql(Arregla_Sql(sentencia), "", False, True)

        ' FASDCOMES starts as CHAR(4) here and is widened to CHAR(5) in Version_545_546, which
        ' drops and recreates I_DCOMES to do so.
        sentencia = "CREATE TABLE DCOMES ( " &
"CCODCOMES CHAR(5) NOT NULL,  " &
"FASDCOMES CHAR(4) NOT NULL,  " &
"ANODCOMES INT NOT NULL  " &
")  "
        Datos.Sql(Arregla_Sql(sentencia), "", False, True)
        ' The composite key created here must match the one recreated in Version_545_546, which
        ' uses the same name and column order.
        If SqlServer Then
            Datos.Sql("ALTER TABLE [DCOMES] WITH NOCHECK ADD CONSTRAINT [I_DCOMES] PRIMARY KEY CLUSTERED ([CCODCOMES],[FASDCOMES],[ANODCOMES]) ON [PRIMARY]", "", False, True)
        Else
            Datos.Sql("CREATE UNIQUE INDEX [I_DCOMES] ON [DCOMES]([CCODCOMES],[FASDCOMES],[ANODCOMES])", "", False, True)
        End If

        ' Same 24-column loop as Version_542_543, with DEFAULT 0 only on SQL Server. If the table
        ' already exists and these ADDs fail under Iniciando7, Version_542_543 adds the columns
        ' when TR01DCOMES is missing.
        If SqlServer Then
            For mn = 1 To 12
                sentencia = "ALTER TABLE DCOMES ADD TR" & Format(mn, "00") & "DCOMES DECIMAL NOT NULL DEFAULT 0"
                Datos.Sql(Arregla_Sql(sentencia), "", False, True)
            Next
            For mn = 1 To 12
                sentencia = "ALTER TABLE DCOMES ADD TF" & Format(mn, "00") & "DCOMES DECIMAL NOT NULL DEFAULT 0"
                Datos.Sql(Arregla_Sql(sentencia), "", False, True)
            Next
        Else
            For mn = 1 To 12
                sentencia = "ALTER TABLE DCOMES ADD TR" & Format(mn, "00") & "DCOMES DECIMAL NOT NULL"
                Datos.Sql(Arregla_Sql(sentencia), "", False, True)
            Next
            For mn = 1 To 12
                sentencia = "ALTER TABLE DCOMES ADD TF" & Format(mn, "00") & "DCOMES DECIMAL NOT NULL"
                Datos.Sql(Arregla_Sql(sentencia), "", False, True)
            Next
        End If

        MiVersion = nueva_version
        Datos.Sql("UPDATE VERSION SET VER = '" & nueva_version & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & nueva_version & " actualizada"
        Application.DoEvents()
    End Sub

End Class
