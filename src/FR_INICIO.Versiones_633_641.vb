' Schema upgrade steps for the database behind FR_INICIO, one Sub per step, each moving the stored
' version forward by exactly one. Every step follows the same pattern. It derives the target
' version from MiVersion and writes 'X' plus the old version into VERSION while it works. It runs
' its DDL/DML through Datos.Sql, often branching on SqlServer. It then sets MiVersion and VERSION
' to the new value. Because each Sub reads MiVersion rather than relying on its own name, the
' steps must run in ascending order, each one only when MiVersion holds its starting version.
Imports CrystalDecisions.CrystalReports.Engine
Imports Zenvavik.Funciones
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Net.Mail
Imports System.Net.Mime
Imports System.Runtime.CompilerServices
Imports System.Runtime.Remoting
Imports System.Security


Partial Public Class FR_INICIO
    Inherits System.Windows.Forms.Form

#Region " PROCESOS ESPECIFICOS VERSIONES "

    ''' <summary>
    ''' Adds the VI_DIAS_SIN_PAGO view (SQL Server only) and the FFINOPECC date column on OPECC.
    ''' </summary>
    Sub Version_640_641()

        Dim Sql, Sql2, Versionando As String
        Dim vb, vnum As Integer
        Dim AC, AC2 As Boolean

        ' Characters 3–5 of MiVersion are the step number and the first two are kept as a prefix.
        ' For a value ending in 640 the target ends in 641. A non-numeric segment gives Val = 0,
        ' so the target ends in 001, and 999 would give the four-digit 1000, lengthening the
        ' string.
        vnum = Val(Mid(MiVersion, 3, 3)) + 1
        Versionando = Mid(MiVersion, 1, 2) & Format(vnum, "000")

        ' Writes 'X' plus the source version before any change, so the VERSION row shows the step
        ' is in progress. It stays that way if a later statement raises and the Sub exits before
        ' the final update.
        Sql = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Sql = Datos.Sql(Sql, "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & Versionando & "(" & Glo_Catalogo & ")", False)
        ' Updates the status label and pumps messages so the form repaints before the possibly
        ' long statements below run.
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Versionando & ". Espere..." : Cursor.Current = Cursors.WaitCursor : Application.DoEvents()
        ' On Error Resume Next is enabled only when Iniciando7 is set, and only after the marking
        ' and reporting above. With it, a failing statement is skipped and the step still reaches
        ' the final version update. Without it, the first error leaves VERSION marked with 'X'.
        If Iniciando7 Then On Error Resume Next

        ' --- CAMBIOS A REALIZAR EN LA BBDD ---------------------
        If SqlServer Then
            ' Drops any existing view of this name first (sysobjects type 'V'), so CREATE VIEW
            ' succeeds on a rerun.
            Sql = "VI_DIAS_SIN_PAGO"
            Sql2 = "IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = '" & Sql & "' AND TYPE = 'V') " & _
            "DROP VIEW " & Sql
            Sql2 = Datos.Sql(Sql2, "", False, True)

            ' Counts distinct dates per client over CAC and CAR rows whose state is not 'X'. For
            ' example, CAC dates d1,d2 and CAR dates d2,d3 for one client give DIAS = 3, since
            ' COUNT(DISTINCT) merges the shared d2. The UNION ALL columns take their names from
            ' the first branch, so the second branch's alias CAR does not affect the output column
            ' CLI.
            Sql2 = "CREATE VIEW " & Sql & " AS " & _
            "SELECT COUNT(DISTINCT FEC) AS DIAS, CLI AS CODCLI FROM " & _
            "(SELECT DISTINCT FECCAC AS FEC, CLICAC AS CLI FROM CAC WHERE ESTCAC <> 'X' " & _
            "UNION ALL " & _
            "SELECT DISTINCT FECCAR AS FEC, CLICAR AS CAR FROM CAR WHERE ESTCAR <> 'X') X " & _
            "GROUP BY CLI"
            Sql2 = Datos.Sql(Sql2, "", False, True)
        End If

        ' Runs on both engines, so it sits outside the SqlServer branch.
        Sql = "ALTER TABLE OPECC ADD FFINOPECC DATE"
        Sql = Comun_Publico.Arregla_Sql(Sql)
        Sql = Datos.Sql(Sql, "", False, True)

        ' FIN CAMBIOS BBDD

        MiVersion = Versionando
        ' MiVersion is already set above, so a following step computes its target from this new
        ' value.
        Sql = "UPDATE VERSION SET VER = '" & Versionando & "'"
        Sql = Datos.Sql(Sql, "", False, True)
        Abriendo.Text = "Nueva versión " & Versionando & " actualizada" : Application.DoEvents()

    End Sub
    ''' <summary>
    ''' Adds the integer column PROFACPRO to PRO on both engines.
    ''' </summary>
    Sub Version_639_640()

        Dim Sql, Sql2, Versionando As String
        Dim vb, vnum As Integer
        Dim AC, AC2 As Boolean

        vnum = Val(Mid(MiVersion, 3, 3)) + 1
        Versionando = Mid(MiVersion, 1, 2) & Format(vnum, "000")

        Sql = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Sql = Datos.Sql(Sql, "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & Versionando & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Versionando & ". Espere..." : Cursor.Current = Cursors.WaitCursor : Application.DoEvents()
        If Iniciando7 Then On Error Resume Next

        ' --- CAMBIOS A REALIZAR EN LA BBDD ---------------------

        Sql = "ALTER TABLE PRO ADD PROFACPRO INT"
        Sql = Comun_Publico.Arregla_Sql(Sql)
        Sql = Datos.Sql(Sql, "", False, True)

        ' FIN CAMBIOS BBDD

        MiVersion = Versionando
        Sql = "UPDATE VERSION SET VER = '" & Versionando & "'"
        Sql = Datos.Sql(Sql, "", False, True)
        Abriendo.Text = "Nueva versión " & Versionando & " actualizada" : Application.DoEvents()

    End Sub
    ''' <summary>
    ''' Widens JUSDASBOR on DASBOR to VARCHAR(30).
    ''' </summary>
    Sub Version_638_639()

        Dim Sql, Sql2, Versionando As String
        Dim vb, vnum As Integer
        Dim AC, AC2 As Boolean

        vnum = Val(Mid(MiVersion, 3, 3)) + 1
        Versionando = Mid(MiVersion, 1, 2) & Format(vnum, "000")

        Sql = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Sql = Datos.Sql(Sql, "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & Versionando & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Versionando & ". Espere..." : Cursor.Current = Cursors.WaitCursor : Application.DoEvents()
        If Iniciando7 Then On Error Resume Next

        ' --- CAMBIOS A REALIZAR EN LA BBDD ---------------------

        Sql = "ALTER TABLE DASBOR ALTER COLUMN JUSDASBOR VARCHAR(30)"
        ' Unlike the ADD COLUMN statements, this ALTER COLUMN goes straight to Datos.Sql without
        ' passing through Arregla_Sql.
        Sql = Datos.Sql(Sql, "", False, True)

        ' FIN CAMBIOS BBDD

        MiVersion = Versionando
        Sql = "UPDATE VERSION SET VER = '" & Versionando & "'"
        Sql = Datos.Sql(Sql, "", False, True)
        Abriendo.Text = "Nueva versión " & Versionando & " actualizada" : Application.DoEvents()

    End Sub
    ''' <summary>
    ''' Adds the decimal column IMPDCOR to DCOR, with a different column definition per engine.
    ''' </summary>
    Sub Version_637_638()

        Dim Sql, Sql2, Versionando As String
        Dim vb, vnum As Integer
        Dim AC, AC2 As Boolean

        vnum = Val(Mid(MiVersion, 3, 3)) + 1
        Versionando = Mid(MiVersion, 1, 2) & Format(vnum, "000")

        Sql = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Sql = Datos.Sql(Sql, "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & Versionando & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Versionando & ". Espere..." : Cursor.Current = Cursors.WaitCursor : Application.DoEvents()
        If Iniciando7 Then On Error Resume Next

        ' --- CAMBIOS A REALIZAR EN LA BBDD ---------------------
        If SqlServer Then
            ' NOT NULL DEFAULT 0 makes SQL Server fill existing DCOR rows with 0 as the column is
            ' added.
            Sql = "ALTER TABLE DCOR ADD IMPDCOR DECIMAL NOT NULL DEFAULT 0"
            Sql = Comun_Publico.Arregla_Sql(Sql)
            Sql = Datos.Sql(Sql, "", False, True)
        Else
            ' On the other engine the column is added without a default or NOT NULL, so existing
            ' rows hold null.
            Sql = "ALTER TABLE DCOR ADD IMPDCOR DECIMAL"
            Sql = Comun_Publico.Arregla_Sql(Sql)
            Sql = Datos.Sql(Sql, "", False, True)
        End If

        ' FIN CAMBIOS BBDD

        MiVersion = Versionando
        Sql = "UPDATE VERSION SET VER = '" & Versionando & "'"
        Sql = Datos.Sql(Sql, "", False, True)
        Abriendo.Text = "Nueva versión " & Versionando & " actualizada" : Application.DoEvents()

    End Sub
    ''' <summary>
    ''' Makes the cost-centre and phase columns of DHO and DMO non-nullable on SQL Server, adds
    ''' client columns to CLI and a column to WEBN, and seeds seven TIPOCLI parameters in PAR.
    ''' </summary>
    Sub Version_636_637()

        Dim Sql, Sql2, Versionando As String
        Dim vb, vnum As Integer
        Dim AC, AC2 As Boolean

        vnum = Val(Mid(MiVersion, 3, 3)) + 1
        Versionando = Mid(MiVersion, 1, 2) & Format(vnum, "000")

        Sql = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Sql = Datos.Sql(Sql, "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & Versionando & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Versionando & ". Espere..." : Cursor.Current = Cursors.WaitCursor : Application.DoEvents()
        If Iniciando7 Then On Error Resume Next

        ' --- CAMBIOS A REALIZAR EN LA BBDD ---------------------
        If SqlServer Then
            ' Each column follows the same three steps in this order. Nulls become '' first,
            ' because ALTER COLUMN ... NOT NULL fails while any null remains. Then the default is
            ' bound, and finally the column is altered.
            Sql = "UPDATE DHO SET CCODHO = '' WHERE CCODHO IS NULL"
            Sql = Datos.Sql(Sql, "", False, True)
            ' sp_bindefault attaches the existing default object DEF_BLANCO to the column, so
            ' later inserts that omit it get that default instead of null.
            Sql = "exec SP_BINDEFAULT DEF_BLANCO,'DHO.CCODHO'"
            Sql = Datos.Sql(Sql, "", False, True)
            Sql = "ALTER TABLE DHO ALTER COLUMN CCODHO CHAR(8) NOT NULL"
            Sql = Datos.Sql(Sql, "", False, True)

            ' Same null-clear, bind and NOT NULL sequence for FASDHO, at CHAR(5).
            Sql = "UPDATE DHO SET FASDHO = '' WHERE FASDHO IS NULL"
            Sql = Datos.Sql(Sql, "", False, True)
            Sql = "exec SP_BINDEFAULT DEF_BLANCO,'DHO.FASDHO'"
            Sql = Datos.Sql(Sql, "", False, True)
            Sql = "ALTER TABLE DHO ALTER COLUMN FASDHO CHAR(5) NOT NULL"
            Sql = Datos.Sql(Sql, "", False, True)

            ' The four DMO columns repeat the sequence: the CCO columns as CHAR(8), the FAS
            ' columns as CHAR(5).
            Sql = "UPDATE DMO SET CCOORIDMO = '' WHERE CCOORIDMO IS NULL"
            Sql = Datos.Sql(Sql, "", False, True)
            Sql = "exec SP_BINDEFAULT DEF_BLANCO,'DMO.CCOORIDMO'"
            Sql = Datos.Sql(Sql, "", False, True)
            Sql = "ALTER TABLE DMO ALTER COLUMN CCOORIDMO CHAR(8) NOT NULL"
            Sql = Datos.Sql(Sql, "", False, True)

            Sql = "UPDATE DMO SET FASORIDMO = '' WHERE FASORIDMO IS NULL"
            Sql = Datos.Sql(Sql, "", False, True)
            Sql = "exec SP_BINDEFAULT DEF_BLANCO,'DMO.FASORIDMO'"
            Sql = Datos.Sql(Sql, "", False, True)
            Sql = "ALTER TABLE DMO ALTER COLUMN FASORIDMO CHAR(5) NOT NULL"
            Sql = Datos.Sql(Sql, "", False, True)

            Sql = "UPDATE DMO SET CCODESDMO = '' WHERE CCODESDMO IS NULL"
            Sql = Datos.Sql(Sql, "", False, True)
            Sql = "exec SP_BINDEFAULT DEF_BLANCO,'DMO.CCODESDMO'"
            Sql = Datos.Sql(Sql, "", False, True)
            Sql = "ALTER TABLE DMO ALTER COLUMN CCODESDMO CHAR(8) NOT NULL"
            Sql = Datos.Sql(Sql, "", False, True)

            Sql = "UPDATE DMO SET FASDESDMO = '' WHERE FASDESDMO IS NULL"
            Sql = Datos.Sql(Sql, "", False, True)
            Sql = "exec SP_BINDEFAULT DEF_BLANCO,'DMO.FASDESDMO'"
            Sql = Datos.Sql(Sql, "", False, True)
            Sql = "ALTER TABLE DMO ALTER COLUMN FASDESDMO CHAR(5) NOT NULL"
            Sql = Datos.Sql(Sql, "", False, True)
        End If
        ' The CLI additions run on both engines, and every new column starts as null for existing
        ' rows.
        Sql = "ALTER TABLE CLI ADD DPERCLI INT"
        Sql = Comun_Publico.Arregla_Sql(Sql)
        Sql = Datos.Sql(Sql, "", False, True)
        Sql = "ALTER TABLE CLI ADD DINICLI DATE"
        Sql = Comun_Publico.Arregla_Sql(Sql)
        Sql = Datos.Sql(Sql, "", False, True)
        If SqlServer Then
            ' Only on SQL Server (ISNULL), clients with a non-empty REPCLI get DPERCLI = 7.
            ' Others, and every client on the other engine, keep null.
            Sql = "UPDATE CLI SET DPERCLI = 7 WHERE ISNULL(REPCLI,'') <> ''"
            Sql = Datos.Sql(Sql, "", False, True)
        End If
        Sql = "ALTER TABLE CLI ADD NDI2CLI INT"
        Sql = Comun_Publico.Arregla_Sql(Sql)
        Sql = Datos.Sql(Sql, "", False, True)
        Sql = "ALTER TABLE CLI ADD NMI2CLI INT"
        Sql = Comun_Publico.Arregla_Sql(Sql)
        Sql = Datos.Sql(Sql, "", False, True)
        Sql = "ALTER TABLE CLI ADD NDF2CLI INT"
        Sql = Comun_Publico.Arregla_Sql(Sql)
        Sql = Datos.Sql(Sql, "", False, True)
        Sql = "ALTER TABLE CLI ADD NMF2CLI INT"
        Sql = Comun_Publico.Arregla_Sql(Sql)
        Sql = Datos.Sql(Sql, "", False, True)
        Sql = "ALTER TABLE CLI ADD MAXDIACLI INT"
        Sql = Comun_Publico.Arregla_Sql(Sql)
        Sql = Datos.Sql(Sql, "", False, True)
        Sql = "ALTER TABLE CLI ADD MAXDISCLI INT"
        Sql = Comun_Publico.Arregla_Sql(Sql)
        Sql = Datos.Sql(Sql, "", False, True)

        Sql = "ALTER TABLE WEBN ADD TIPWEBN CHAR(1)"
        Sql = Comun_Publico.Arregla_Sql(Sql)
        Sql = Datos.Sql(Sql, "", False, True)

        ' Parameter rows for all users ('XTODOS'). VALPAR is stored as text, e.g. '0.2' as a ratio
        ' and '1500' as an amount, so readers must convert it.
        Sql = "INSERT INTO PAR ( USUPAR,CODPAR, NOMPAR, VALPAR ) VALUES ( 'XTODOS','TIPOCLI01','RATIO DE IMPAGADOS PENDIENTES DE COBRO POR VENTAS ULTIMOS 12 MESES','0.2')"
        Sql = Datos.Sql(Sql, "", False, True)
        Sql = "INSERT INTO PAR ( USUPAR,CODPAR, NOMPAR, VALPAR ) VALUES ( 'XTODOS','TIPOCLI02','RATIO DE IMPAGADOS TOTALES POR VENTAS TOTALES','0.2')"
        Sql = Datos.Sql(Sql, "", False, True)
        Sql = "INSERT INTO PAR ( USUPAR,CODPAR, NOMPAR, VALPAR ) VALUES ( 'XTODOS','TIPOCLI03','DEVOLUCIONES PENDIENTES DE COBRO','1500')"
        Sql = Datos.Sql(Sql, "", False, True)
        Sql = "INSERT INTO PAR ( USUPAR,CODPAR, NOMPAR, VALPAR ) VALUES ( 'XTODOS','TIPOCLI04','IMPORTE PTE COBRO DE VENTAS DE ENTRE 30 Y 60 DIAS COMPARADO CON VENTA MEDIA DE X DIAS','15')"
        Sql = Datos.Sql(Sql, "", False, True)
        Sql = "INSERT INTO PAR ( USUPAR,CODPAR, NOMPAR, VALPAR ) VALUES ( 'XTODOS','TIPOCLI05','IMPORTE PTE COBRO 1 DE VENTAS DE ENTRE 30 Y 60 DIAS COMPARADO CON VENTA MEDIA DE X DIAS','15')"
        Sql = Datos.Sql(Sql, "", False, True)
        Sql = "INSERT INTO PAR ( USUPAR,CODPAR, NOMPAR, VALPAR ) VALUES ( 'XTODOS','TIPOCLI06','IMPORTE PTE COBRO DE VENTAS DE MAS DE 60 DIAS','0')"
        Sql = Datos.Sql(Sql, "", False, True)
        Sql = "INSERT INTO PAR ( USUPAR,CODPAR, NOMPAR, VALPAR ) VALUES ( 'XTODOS','TIPOCLI07','IMPORTE PTE COBRO DE VENTAS 1 DE MAS DE 60 DIAS','0')"
        Sql = Datos.Sql(Sql, "", False, True)

        ' FIN CAMBIOS BBDD

        MiVersion = Versionando
        Sql = "UPDATE VERSION SET VER = '" & Versionando & "'"
        Sql = Datos.Sql(Sql, "", False, True)
        Abriendo.Text = "Nueva versión " & Versionando & " actualizada" : Application.DoEvents()

    End Sub
    ''' <summary>
    ''' Creates the monthly tables MAQMES and OPEMES, each keyed by year, month and code.
    ''' </summary>
    Sub Version_635_636()

        Dim Sql, Sql2, Versionando As String
        Dim vb, vnum As Integer
        Dim AC, AC2 As Boolean

        vnum = Val(Mid(MiVersion, 3, 3)) + 1
        Versionando = Mid(MiVersion, 1, 2) & Format(vnum, "000")

        Sql = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Sql = Datos.Sql(Sql, "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & Versionando & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Versionando & ". Espere..." : Cursor.Current = Cursors.WaitCursor : Application.DoEvents()
        If Iniciando7 Then On Error Resume Next

        ' --- CAMBIOS A REALIZAR EN LA BBDD ---------------------
        Sql = "CREATE TABLE MAQMES(AÑOMAQMES INT NOT NULL,MESMAQMES INT NOT NULL,CODMAQMES INT NOT NULL,AMOMAQMES DECIMAL NOT NULL,HORMAQMES DECIMAL NOT NULL,COSAMAQMES DECIMAL NOT NULL,COSBMAQMES DECIMAL NOT NULL)"
        If Not SqlServer Then
            Sql = Replace(Sql, "DEFAULT (0)", "")
        End If
        Sql = Comun_Publico.Arregla_Sql(Sql)
        ' The key is added separately below, since the form differs by engine.
        Sql = Datos.Sql(Sql, "", False, True)
        ' A clustered primary key on SQL Server and a unique index elsewhere enforce the same
        ' rule: at most one row per (year, month, code).
        If SqlServer Then
            Sql = "ALTER TABLE [MAQMES] WITH NOCHECK ADD " & _
            "CONSTRAINT [I_MAQMES] PRIMARY KEY CLUSTERED " & _
                "([AÑOMAQMES],[MESMAQMES],[CODMAQMES]) ON [PRIMARY]"
            Sql = Datos.Sql(Sql, "", False, True)
        Else
            Sql = "CREATE UNIQUE INDEX [I_MAQMES] ON [MAQMES]([AÑOMAQMES],[MESMAQMES],[CODMAQMES])"
            Sql = Datos.Sql(Sql, "", False, True)
        End If
        ' Same pattern as MAQMES, with hours and one cost column per operator and month.
        Sql = "CREATE TABLE OPEMES(AÑOOPEMES INT NOT NULL,MESOPEMES INT NOT NULL,CODOPEMES INT NOT NULL,HOROPEMES DECIMAL NOT NULL,COSGOPEMES DECIMAL NOT NULL)"
        If Not SqlServer Then
            Sql = Replace(Sql, "DEFAULT (0)", "")
        End If
        Sql = Comun_Publico.Arregla_Sql(Sql)
        Sql = Datos.Sql(Sql, "", False, True)
        ' Same key rule as MAQMES: one row per (AÑOOPEMES, MESOPEMES, CODOPEMES).
        If SqlServer Then
            Sql = "ALTER TABLE [OPEMES] WITH NOCHECK ADD " & _
            "CONSTRAINT [I_OPEMES] PRIMARY KEY CLUSTERED " & _
                "([AÑOOPEMES],[MESOPEMES],[CODOPEMES]) ON [PRIMARY]"
            Sql = Datos.Sql(Sql, "", False, True)
        Else
            Sql = "CREATE UNIQUE INDEX [I_OPEMES] ON [OPEMES]([AÑOOPEMES],[MESOPEMES],[CODOPEMES])"
            Sql = Datos.Sql(Sql, "", False, True)
        End If

        ' FIN CAMBIOS BBDD

        MiVersion = Versionando
        Sql = "UPDATE VERSION SET VER = '" & Versionando & "'"
        Sql = Datos.Sql(Sql, "", False, True)
        Abriendo.Text = "Nueva versión " & Versionando & " actualizada" : Application.DoEvents()

    End Sub
    ''' <summary>
    ''' On SQL Server, removes a constraint on DCO whose name contains ESTDCO, found by lookup
    ''' because its name is not fixed.
    ''' </summary>
    Sub Version_634_635()

        Dim Sql, Sql2, Versionando As String
        Dim vb, vnum As Integer
        Dim AC, AC2 As Boolean
        Dim Ds As DataSet

        vnum = Val(Mid(MiVersion, 3, 3)) + 1
        Versionando = Mid(MiVersion, 1, 2) & Format(vnum, "000")

        Sql = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Sql = Datos.Sql(Sql, "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & Versionando & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Versionando & ". Espere..." : Cursor.Current = Cursors.WaitCursor : Application.DoEvents()
        If Iniciando7 Then On Error Resume Next

        ' --- CAMBIOS A REALIZAR EN LA BBDD ---------------------
        If SqlServer Then
            If SqlServer Then
                ' Lists objects whose parent is DCO and whose name contains ESTDCO, which covers
                ' constraints such as defaults or checks attached to that table.
                Sql = "SELECT NAME FROM SYSOBJECTS WHERE PARENT_OBJ = OBJECT_ID('DCO') AND NAME LIKE '%ESTDCO%'"
                Ds = Datos.Sel(Sql, "", "", False, False, "", "", False)
                ' With no match the step changes nothing. With several matches only the first
                ' returned row is dropped.
                If Ds.Tables(0).Rows.Count > 0 Then
                    Sql = "ALTER TABLE DCO DROP CONSTRAINT " & Ds.Tables(0).Rows(0).Item(0)
                    Sql = Datos.Sql(Sql, "", False, True)
                End If
            End If

        End If
        ' FIN CAMBIOS BBDD

        MiVersion = Versionando
        Sql = "UPDATE VERSION SET VER = '" & Versionando & "'"
        Sql = Datos.Sql(Sql, "", False, True)
        Abriendo.Text = "Nueva versión " & Versionando & " actualizada" : Application.DoEvents()

    End Sub
    ''' <summary>
    ''' Adds TARCLA and PORCLA to CLA, with PORCLA defined differently per engine.
    ''' </summary>
    Sub Version_633_634()


        Dim Sql, Sql2, Versionando As String
        Dim vb, vnum As Integer
        Dim AC, AC2 As Boolean

        vnum = Val(Mid(MiVersion, 3, 3)) + 1
        Versionando = Mid(MiVersion, 1, 2) & Format(vnum, "000")

        Sql = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Sql = Datos.Sql(Sql, "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & Versionando & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Versionando & ". Espere..." : Cursor.Current = Cursors.WaitCursor : Application.DoEvents()
        If Iniciando7 Then On Error Resume Next

        ' --- CAMBIOS A REALIZAR EN LA BBDD ---------------------
        If SqlServer Then
            Sql = "ALTER TABLE CLA ADD TARCLA CHAR(1)"
            Sql = Comun_Publico.Arregla_Sql(Sql)
            Sql = Datos.Sql(Sql, "", False, True)
            ' On SQL Server the default fills existing CLA rows with 0, so PORCLA is never null
            ' there.
            Sql = "ALTER TABLE CLA ADD PORCLA DECIMAL NOT NULL DEFAULT 0"
            Sql = Comun_Publico.Arregla_Sql(Sql)
            Sql = Datos.Sql(Sql, "", False, True)
        Else
            Sql = "ALTER TABLE CLA ADD TARCLA CHAR(1)"
            Sql = Comun_Publico.Arregla_Sql(Sql)
            Sql = Datos.Sql(Sql, "", False, True)
            ' Here PORCLA is nullable with no default, so existing rows hold null.
            Sql = "ALTER TABLE CLA ADD PORCLA DECIMAL"
            Sql = Comun_Publico.Arregla_Sql(Sql)
            Sql = Datos.Sql(Sql, "", False, True)
        End If

        ' FIN CAMBIOS BBDD

        MiVersion = Versionando
        Sql = "UPDATE VERSION SET VER = '" & Versionando & "'"
        Sql = Datos.Sql(Sql, "", False, True)
        Abriendo.Text = "Nueva versión " & Versionando & " actualizada" : Application.DoEvents()

    End Sub

#End Region

End Class
