' Schema upgrade steps that move the database forward one version at a time, from 415 up to 422.
' Each step derives the next version from the shared MiVersion string and stamps the VERSION table
' with an 'X' prefixed copy of the current version. It then logs through Depura, shows progress in
' Abriendo, runs its changes through Sql and finally writes the new version to both MiVersion and
' VERSION. Each step increments whatever MiVersion holds and ignores its own name, so the steps
' must run in ascending order starting from the one that matches the stored version. Some changes
' run only when SqlServer is true, and others pass through Arregla_Sql first.
Imports System.Data.SqlClient
Imports System.Data.OleDb

Partial Public Class FR_INICIO
    Inherits System.Windows.Forms.Form

#Disable Warning BC42105 ' Funciones no pueden devolver un valor
#Disable Warning BC42105 ' Funciones no pueden devolver un valor
#Disable Warning BC42105 ' Funciones no pueden devolver un valor

#Disable Warning BC42105 ' Funciones no pueden devolver un valor
#Disable Warning BC42105 ' Funciones no pueden devolver un valor
#Disable Warning BC42105 ' Funciones no pueden devolver un valor
    ''' <summary>
    ''' Creates the CDPTC header table and the DDPTC line table. On SQL Server each table gets a
    ''' clustered primary key, and on other databases it gets a unique index over the same columns.
    ''' </summary>
    Public Sub Version_421_422()
        Dim Despues As String
        Dim Despues_Num As Integer
        ' Characters 3 to 5 of MiVersion are read as a number and incremented. For example,
        ' '01421' gives 421 + 1 = 422 and Despues = '01422', and '01098' gives 99, which Format
        ' pads to '01099'. A value of 999 would produce 1000 and a six-character version string.
        Despues_Num = Val(Mid(MiVersion, 3, 3)) + 1
        Despues = Mid(MiVersion, 1, 2) & Format(Despues_Num, "000")
        Dim AnadeCampo As String
        'Actualizando
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        ' The message includes Glo_Catalogo so the log and the label show which catalog is being
        ' upgraded.
        Depura("Actualizando versión " & MiVersion & " a " & Despues & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Despues & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        ' DoEvents lets the label and the wait cursor repaint before the long run of SQL
        ' statements blocks the UI thread.
        Application.DoEvents()
        ' The error handler is switched on only when Iniciando7 is set. In that case a failing
        ' statement, for example a table or index that already exists, is skipped and the step
        ' still records the new version. Otherwise an error raised by a statement propagates out
        ' of the method, and VERSION keeps the 'X' marker.
        If Iniciando7 Then
            On Error Resume Next
        End If
        ' The four key columns are declared NOT NULL because they form the table's key, and all
        ' other columns allow null.
        AnadeCampo = "CREATE TABLE CDPTC( 	DOCCDPTC CHAR(3) NOT NULL,	TIPCDPTC CHAR(1) NOT NULL,	SERCDPTC CHAR(3) NOT NULL,	NUMCDPTC INTEGER NOT NULL,	ESTCDPTC CHAR(1) NULL,	FECCDPTC DATE NULL,	FEECDPTC DATE NULL,	FEVCDPTC DATE NULL,	SRECDPTC CHAR(20) NULL,	NRECDPTC CHAR(20) NULL,	FPACDPTC INTEGER NULL,	AGECDPTC INTEGER NULL,	COMCDPTC DECIMAL NULL,	DCOCDPTC DECIMAL NULL,	DPPCDPTC DECIMAL NULL,	DESCDPTC DECIMAL NULL,	NBUCDPTC INTEGER NULL,	EMPCDPTC CHAR(3) NULL,	ENVCDPTC CHAR(2) NULL,	FMECDPTC CHAR(35) NULL,	TXTCDPTC CHAR(60) NULL,	PROCDPTC INTEGER NULL,	DIECDPTC INTEGER NULL,	BA1CDPTC DECIMAL NULL,	BA2CDPTC DECIMAL NULL,	BA3CDPTC DECIMAL NULL,	BA4CDPTC DECIMAL NULL,	BRUCDPTC DECIMAL NULL,	IDCCDPTC DECIMAL NULL,	IDPCDPTC DECIMAL NULL,	IDECDPTC DECIMAL NULL,	BAICDPTC DECIMAL NULL,	IIVCDPTC DECIMAL NULL,	IRECDPTC DECIMAL NULL,	TOTCDPTC DECIMAL NULL,	VD0CDPTC CHAR(3) NULL,	VD1CDPTC CHAR(1) NULL,	VD2CDPTC CHAR(3) NULL,	VD3CDPTC INTEGER NULL,	VA0CDPTC CHAR(3) NULL,	VA1CDPTC CHAR(1) NULL,	VA2CDPTC CHAR(3) NULL,	VA3CDPTC INTEGER NULL,	IVACDPTC CHAR(1) NULL,	REQCDPTC CHAR(1) NULL,	IV1CDPTC DECIMAL NULL,	RQ1CDPTC DECIMAL NULL,	IV2CDPTC DECIMAL NULL,	RQ2CDPTC DECIMAL NULL,	IV3CDPTC DECIMAL NULL,	RQ3CDPTC DECIMAL NULL,	PABCDPTC DECIMAL NULL,	AVICDPTC ntext NULL,	FELCDPTC DATE NULL,	PORCDPTC CHAR(1) NULL,	FEFCDPTC DATE NULL,	SUMAPCDPTC CHAR(1) NULL,	IMPOPCDPTC DECIMAL NULL) "
        Sql(Arregla_Sql(AnadeCampo), "", False, True)
        If SqlServer Then
            ' WITH NOCHECK has nothing to validate on a freshly created empty table. The key order
            ' starts with the number, then the series, document and type.
            Sql("ALTER TABLE CDPTC WITH NOCHECK ADD CONSTRAINT [I_CDPTC] PRIMARY KEY CLUSTERED (NUMCDPTC,SERCDPTC,DOCCDPTC,TIPCDPTC) ON [PRIMARY]", "", False, True)
        Else
            ' This is the path for databases other than SQL Server. A unique index over the same
            ' four columns enforces the same uniqueness without a primary key constraint.
            Sql("CREATE UNIQUE INDEX I_CDPTC ON CDPTC(NUMCDPTC,SERCDPTC,DOCCDPTC,TIPCDPTC)", "", False, True)
        End If
        ' Line rows repeat the header's document, type, series and number and add LINDDPTC, so
        ' several lines can share one header key. Three groups of twenty numbered integer columns,
        ' C, S and A, sit alongside the line data.
        AnadeCampo = "CREATE TABLE DDPTC(	DOCDDPTC CHAR(3) NOT NULL,	TIPDDPTC CHAR(1) NOT NULL,	SERDDPTC CHAR(3) NOT NULL,	NUMDDPTC INTEGER NOT NULL,	LINDDPTC INTEGER NOT NULL,	MODDDPTC CHAR(15) NULL,	COLDDPTC CHAR(4) NULL,	ALMDDPTC INTEGER NULL,	C01DDPTC INTEGER NULL,	C02DDPTC INTEGER NULL,	C03DDPTC INTEGER NULL,	C04DDPTC INTEGER NULL,	C05DDPTC INTEGER NULL,	C06DDPTC INTEGER NULL,	C07DDPTC INTEGER NULL,	C08DDPTC INTEGER NULL,	C09DDPTC INTEGER NULL,	C10DDPTC INTEGER NULL,	C11DDPTC INTEGER NULL,	C12DDPTC INTEGER NULL,	C13DDPTC INTEGER NULL,	C14DDPTC INTEGER NULL,	C15DDPTC INTEGER NULL,	C16DDPTC INTEGER NULL,	C17DDPTC INTEGER NULL,	C18DDPTC INTEGER NULL,	C19DDPTC INTEGER NULL,	C20DDPTC INTEGER NULL,	PREDDPTC DECIMAL NULL,	DT1DDPTC DECIMAL NULL,	S01DDPTC INTEGER NULL,	S02DDPTC INTEGER NULL,	S03DDPTC INTEGER NULL,	S04DDPTC INTEGER NULL,	S05DDPTC INTEGER NULL,	S06DDPTC INTEGER NULL,	S07DDPTC INTEGER NULL,	S08DDPTC INTEGER NULL,	S09DDPTC INTEGER NULL,	S10DDPTC INTEGER NULL,	S11DDPTC INTEGER NULL,	S12DDPTC INTEGER NULL,	S13DDPTC INTEGER NULL,	S14DDPTC INTEGER NULL,	S15DDPTC INTEGER NULL,	S16DDPTC INTEGER NULL,	S17DDPTC INTEGER NULL,	S18DDPTC INTEGER NULL,	S19DDPTC INTEGER NULL,	S20DDPTC INTEGER NULL,	TOTDDPTC DECIMAL NULL,	VDLDDPTC CHAR(25) NULL,	SERODDPTC CHAR(3) NULL,	NUMODDPTC INTEGER NULL,	LINODDPTC INTEGER NULL,	DESDDPTC CHAR(65) NULL,	CANDDPTC INTEGER NULL,	A01DDPTC INTEGER NULL,	A02DDPTC INTEGER NULL,	A03DDPTC INTEGER NULL,	A04DDPTC INTEGER NULL,	A05DDPTC INTEGER NULL,	A06DDPTC INTEGER NULL,	A07DDPTC INTEGER NULL,	A08DDPTC INTEGER NULL,	A09DDPTC INTEGER NULL,	A10DDPTC INTEGER NULL,	A11DDPTC INTEGER NULL,	A12DDPTC INTEGER NULL,	A13DDPTC INTEGER NULL,	A14DDPTC INTEGER NULL,	A15DDPTC INTEGER NULL,	A16DDPTC INTEGER NULL,	A17DDPTC INTEGER NULL,	A18DDPTC INTEGER NULL,	A19DDPTC INTEGER NULL,	A20DDPTC INTEGER NULL)"
        Sql(Arregla_Sql(AnadeCampo), "", False, True)
        If SqlServer Then
            ' The line key puts LINDDPTC first, followed by the same four header columns used in
            ' I_CDPTC.
            Sql("ALTER TABLE DDPTC WITH NOCHECK ADD CONSTRAINT [I_DDPTC] PRIMARY KEY CLUSTERED (LINDDPTC,NUMDDPTC,SERDDPTC,DOCDDPTC,TIPDDPTC) ON [PRIMARY]", "", False, True)
        Else
            Sql("CREATE UNIQUE INDEX I_DDPTC ON DDPTC(LINDDPTC,NUMDDPTC,SERDDPTC,DOCDDPTC,TIPDDPTC)", "", False, True)
        End If
        ' MiVersion is updated before VERSION is written, so the next step in the chain computes
        ' its target from 422 and not from 421.
        MiVersion = Despues
        Sql("UPDATE VERSION SET VER = '" & Despues & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & Despues & " actualizada"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Recreates three SQL Server scalar functions that total open amounts, one per tax id on the
    ''' CAR side and two on the CPR side (per PROCPR code and per tax id).
    ''' </summary>
    Public Sub Version_420_421()
        Dim Despues As String
        Dim Despues_Num As Integer
        Despues_Num = Val(Mid(MiVersion, 3, 3)) + 1
        Despues = Mid(MiVersion, 1, 2) & Format(Despues_Num, "000")
        ' The 'X' prefix replaces the current version before any change runs. An interrupted
        ' upgrade therefore leaves neither the old nor the new version number in VERSION.
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & Despues & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Despues & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then
            On Error Resume Next
        End If
        ' The functions are SQL Server syntax, so other databases skip this whole block and only
        ' get the version bump.
        If SqlServer Then
            Dim FUNCIONNOMBRE As String
            FUNCIONNOMBRE = "FN_PTECIF_CAR"
            ' Any scalar function ('FN' in sysobjects) with this name is dropped first, because
            ' CREATE FUNCTION fails when the name already exists. This lets the step rerun.
            Sql("IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = '" & FUNCIONNOMBRE & "' AND TYPE = 'FN') DROP FUNCTION " & FUNCIONNOMBRE, "", False, True)
            ' Each matching row's amounts go through DBO.FN_FAL and are summed. ISNULL makes a CIF
            ' with no matching rows return 0 rather than null. The condition ESTCAR < 'X' excludes
            ' rows whose state sorts at or after 'X'.
            Sql("CREATE FUNCTION " & FUNCIONNOMBRE & "(@CIF VARCHAR(20)) RETURNS DECIMAL(16,4) AS BEGIN DECLARE @TOT DECIMAL(16,4) SELECT @TOT = ISNULL(SUM(DBO.FN_FAL(CAR.IMPCAR,CAR.PAGCAR,CAR.SGACAR,CAR.GASCAR)),0) FROM CAR INNER JOIN CLI ON CAR.CLICAR = CLI.CODCLI " & "   WHERE CIFCLI = @CIF AND ESTCAR < 'X' RETURN @TOT END ", "", False, True)
            FUNCIONNOMBRE = "FN_PTE_CPR"
            Sql("IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = '" & FUNCIONNOMBRE & "' AND TYPE = 'FN') DROP FUNCTION " & FUNCIONNOMBRE, "", False, True)
            ' Same total as the CIF versions but filtered directly on PROCPR, so no join is
            ' needed.
            Sql("CREATE FUNCTION " & FUNCIONNOMBRE & "(@PRO INT) RETURNS DECIMAL(16,4) AS BEGIN DECLARE @TOT DECIMAL(16,4) SELECT @TOT = ISNULL(SUM(DBO.FN_FAL(CPR.IMPCPR,CPR.PAGCPR,CPR.SGACPR,CPR.GASCPR)),0) FROM CPR " & "    WHERE PROCPR = @PRO AND ESTCPR < 'X' RETURN @TOT END ", "", False, True)
            FUNCIONNOMBRE = "FN_PTECIF_CPR"
            Sql("IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = '" & FUNCIONNOMBRE & "' AND TYPE = 'FN') DROP FUNCTION " & FUNCIONNOMBRE, "", False, True)
            ' Joins PRO so that every code sharing the same CIFPRO contributes to one total.
            Sql("CREATE FUNCTION " & FUNCIONNOMBRE & "(@CIF VARCHAR(20)) RETURNS DECIMAL(16,4) AS BEGIN DECLARE @TOT DECIMAL(16,4) SELECT @TOT = ISNULL(SUM(DBO.FN_FAL(CPR.IMPCPR,CPR.PAGCPR,CPR.SGACPR,CPR.GASCPR)),0) FROM CPR INNER JOIN PRO ON CPR.PROCPR = PRO.CODPRO " & "   WHERE CIFPRO = @CIF AND ESTCPR < 'X' RETURN @TOT END ", "", False, True)
        End If
        MiVersion = Despues
        Sql("UPDATE VERSION SET VER = '" & Despues & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & Despues & " actualizada"
        Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Removes a fixed set of 21 columns from USU on SQL Server.
    ''' </summary>
    Public Sub Version_419_420()
        Dim Despues As String
        Dim Despues_Num As Integer
        Despues_Num = Val(Mid(MiVersion, 3, 3)) + 1
        Despues = Mid(MiVersion, 1, 2) & Format(Despues_Num, "000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & Despues & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Despues & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then
            On Error Resume Next
        End If
        If SqlServer Then
            ' The query is used only to read USU's column list from the returned schema, not its
            ' rows.
            Dim RS As DataSet = Sel("SELECT * FROM USU", "", "", False, False, "", "", False)
            ' Only IMPUSU is checked. Once it is gone, rerunning the step skips every drop, and if
            ' IMPUSU exists but another listed column does not, that drop statement fails on its
            ' own.
            If RS.Tables(0).Columns.IndexOf("IMPUSU") <> -1 Then
                Sql("ALTER TABLE USU DROP COLUMN IMPUSU", "", False, True)
                Sql("ALTER TABLE USU DROP COLUMN ELEUSU", "", False, True)
                Sql("ALTER TABLE USU DROP COLUMN TICUSU", "", False, True)
                Sql("ALTER TABLE USU DROP COLUMN RECUSU", "", False, True)
                Sql("ALTER TABLE USU DROP COLUMN FPAUSU", "", False, True)
                Sql("ALTER TABLE USU DROP COLUMN ARTUSU", "", False, True)
                Sql("ALTER TABLE USU DROP COLUMN FAMUSU", "", False, True)
                Sql("ALTER TABLE USU DROP COLUMN AGEUSU", "", False, True)
                Sql("ALTER TABLE USU DROP COLUMN CLIUSU", "", False, True)
                Sql("ALTER TABLE USU DROP COLUMN DIEUSU", "", False, True)
                Sql("ALTER TABLE USU DROP COLUMN PROUSU", "", False, True)
                Sql("ALTER TABLE USU DROP COLUMN DIPUSU", "", False, True)
                Sql("ALTER TABLE USU DROP COLUMN DOCCLIUSU", "", False, True)
                Sql("ALTER TABLE USU DROP COLUMN TIPCLIUSU", "", False, True)
                Sql("ALTER TABLE USU DROP COLUMN NUMCLIUSU", "", False, True)
                Sql("ALTER TABLE USU DROP COLUMN NRCCLIUSU", "", False, True)
                Sql("ALTER TABLE USU DROP COLUMN DOCPROUSU", "", False, True)
                Sql("ALTER TABLE USU DROP COLUMN TIPPROUSU", "", False, True)
                Sql("ALTER TABLE USU DROP COLUMN NUMPROUSU", "", False, True)
                Sql("ALTER TABLE USU DROP COLUMN NRCPROUSU", "", False, True)
                Sql("ALTER TABLE USU DROP COLUMN CFGLISUSU", "", False, True)
            End If
        End If
        ' As in every step, the version advances whether or not the drops ran.
        MiVersion = Despues
        Sql("UPDATE VERSION SET VER = '" & Despues & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & Despues & " actualizada"
        Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Adds two columns to CCO and, on SQL Server, renames matching entries in MAE and DAS.
    ''' </summary>
    Public Sub Version_418_419()
        Dim Despues As String
        Dim Despues_Num As Integer
        Despues_Num = Val(Mid(MiVersion, 3, 3)) + 1
        Despues = Mid(MiVersion, 1, 2) & Format(Despues_Num, "000")
        Dim AnadeCampo As String
        'Actualizando
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & Despues & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Despues & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then
            On Error Resume Next
        End If
        ' These additions run on every database type after Arregla_Sql, unlike the renames below.
        AnadeCampo = "ALTER TABLE CCO ADD EMACCO VARCHAR(50)"
        Sql(Arregla_Sql(AnadeCampo), "", False, True)
        AnadeCampo = "ALTER TABLE CCO ADD PERCCO VARCHAR(40)"
        Sql(Arregla_Sql(AnadeCampo), "", False, True)
        If SqlServer Then
            ' LIKE '769%1' matches keys that start with 769 and end with 1, for example '7690001'.
            ' NOT LIKE '%ING%' leaves names that already contain ING untouched, so the update is
            ' not repeated.
            Sql("UPDATE MAE SET NOMMAE = 'INGRESOS FINANCIEROS' WHERE CLVMAE LIKE '769%1' AND NOMMAE NOT LIKE '%ING%'", "", False, True)
            ' The same pattern is applied to DAS by account, keeping both tables' names in step.
            Sql("UPDATE DAS SET NOMDAS = 'INGRESOS FINANCIEROS' WHERE CUEDAS LIKE '769%1' AND NOMDAS NOT LIKE '%ING%'", "", False, True)
        End If
        MiVersion = Despues
        Sql("UPDATE VERSION SET VER = '" & Despues & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & Despues & " actualizada"
        Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Adds an integer AGEHCLI column to HCLI. Rerunning it fails only on the ALTER, which
    ''' Iniciando7 can let through.
    ''' </summary>
    Public Sub Version_417_418()
        Dim Despues As String
        Dim Despues_Num As Integer
        Despues_Num = Val(Mid(MiVersion, 3, 3)) + 1
        Despues = Mid(MiVersion, 1, 2) & Format(Despues_Num, "000")
        Dim AnadeCampo As String
        'Actualizando
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & Despues & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Despues & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then
            On Error Resume Next
        End If
        AnadeCampo = "ALTER TABLE HCLI ADD AGEHCLI INT"
        Sql(Arregla_Sql(AnadeCampo), "", False, True)
        MiVersion = Despues
        Sql("UPDATE VERSION SET VER = '" & Despues & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & Despues & " actualizada"
        Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Makes CCODCO a NOT NULL CHAR(4) column on SQL Server and keeps it in DCO's primary key.
    ''' </summary>
    Public Sub Version_416_417()
        Dim Despues As String
        Dim Despues_Num As Integer
        Despues_Num = Val(Mid(MiVersion, 3, 3)) + 1
        Despues = Mid(MiVersion, 1, 2) & Format(Despues_Num, "000")
        Dim AnadeCampo As String
        'Actualizando
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & Despues & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Despues & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then
            On Error Resume Next
        End If
        If SqlServer Then
            ' The primary key must be dropped first, because SQL Server will not alter a column
            ' that a key constraint depends on.
            AnadeCampo = "ALTER TABLE DCO DROP CONSTRAINT I_DCO"
            Sql(Arregla_Sql(AnadeCampo), "", False, True)
            ' Key columns must be NOT NULL, or the ADD CONSTRAINT that follows fails. Existing
            ' rows with a null CCODCO would make this ALTER fail.
            AnadeCampo = "ALTER TABLE DCO ALTER COLUMN CCODCO CHAR(4) NOT NULL"
            Sql(Arregla_Sql(AnadeCampo), "", False, True)
            ' The key is rebuilt on CCODCO and LINDCO. WITH NOCHECK applies to constraint checks,
            ' but duplicate pairs would still stop the primary key index from being built.
            AnadeCampo = "ALTER TABLE [DCO] WITH NOCHECK ADD CONSTRAINT [I_DCO] PRIMARY KEY CLUSTERED ([CCODCO],[LINDCO]) ON [PRIMARY]"
            Sql(Arregla_Sql(AnadeCampo), "", False, True)
        End If
        MiVersion = Despues
        Sql("UPDATE VERSION SET VER = '" & Despues & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & Despues & " actualizada"
        Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Adds the decimal column PGADCO to DCO on every database type, after Arregla_Sql has
    ''' processed the statement.
    ''' </summary>
    Public Sub Version_415_416()
        Dim Despues As String
        Dim Despues_Num As Integer
        Despues_Num = Val(Mid(MiVersion, 3, 3)) + 1
        Despues = Mid(MiVersion, 1, 2) & Format(Despues_Num, "000")
        Dim AnadeCampo As String
        'Actualizando
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & Despues & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Despues & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then
            On Error Resume Next
        End If
        AnadeCampo = "ALTER TABLE DCO ADD PGADCO DECIMAL"
        Sql(Arregla_Sql(AnadeCampo), "", False, True)
        ' From here the version is recorded the same way as in every other step, so the chain
        ' continues at 416.
        MiVersion = Despues
        Sql("UPDATE VERSION SET VER = '" & Despues & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & Despues & " actualizada"
        Application.DoEvents()
    End Sub
#Enable Warning BC42105 ' Funciones no pueden devolver un valor
#Enable Warning BC42105 ' Funciones no pueden devolver un valor
#Enable Warning BC42105 ' Funciones no pueden devolver un valor
#Enable Warning BC42105 ' Funciones no pueden devolver un valor
#Enable Warning BC42105 ' Funciones no pueden devolver un valor

#Enable Warning BC42105 ' Funciones no pueden devolver un valor
#Enable Warning BC42105 ' Funciones no pueden devolver un valor
#Enable Warning BC42105 ' Funciones no pueden devolver un valor
End Class
