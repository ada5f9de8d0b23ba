' Six schema upgrade steps, each moving the stored database version forward by one, from the 776
' build number to 783. They share one sequence: derive the next version from MiVersion, write an
' X-prefixed marker into VERSION, show progress on Abriendo, run the step's table and column DDL,
' then store the new version both in MiVersion and in the VERSION table. Because each step
' computes its target from MiVersion, the steps only give correct results when run one after
' another in ascending order. Where SqlServer is set, keys are built as clustered primary key
' constraints; otherwise an equivalent unique index is created. Errors inside a step are skipped
' only while Iniciando7 is set.
Imports CrystalDecisions.Shared
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.CrystalReports.Engine
Imports System.Drawing.Printing
Imports Gma.QrCodeNet.Encoding
Imports System.IO.Ports
Imports System.Management
Imports System.Data.SqlClient
Imports System.Runtime.InteropServices
Imports Microsoft.VisualBasic.FileIO
Imports Microsoft.Win32


Partial Public Class FR_INICIO
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Adds die-related columns to CMED and DMED, material columns to DHO, and creates the DIEORD
    ''' table keyed by die number and order.
    ''' </summary>
    Sub Version_782_783()

        Dim MiNVersion As String, MVer As Integer

        ' Characters 3 to 5 hold the build number and the first two are kept as a prefix. For
        ' example, "01782" gives Val("782") + 1 = 783, and Format pads it to "01783".
        MVer = Val(Mid(MiVersion, 3, 3)) + 1
        MiNVersion = Mid(MiVersion, 1, 2) & Format(MVer, "000")

        ' Writes the old version with a leading X before any DDL runs. If the step stops partway,
        ' the stored value stays X-prefixed rather than showing the new number.
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & MiNVersion & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiNVersion & ". Espere..."

        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        ' With Iniciando7 set, a failing statement, such as a column that already exists, is
        ' passed over and the step continues. Without it, an error that escapes a call ends the
        ' method before the new version is written.
        If Iniciando7 Then On Error Resume Next

        Dim Mi_Sql As String

        ' Each ADD statement goes through Arregla_Sql, and runs the same way on both database
        ' engines.
        Mi_Sql = "ALTER TABLE CMED ADD DIECMED INTEGER"
        Sql(Arregla_Sql(Mi_Sql), "", False, True)

        Mi_Sql = "ALTER TABLE DMED ADD DESDMED VARCHAR(65)"
        Sql(Arregla_Sql(Mi_Sql), "", False, True)

        Mi_Sql = "ALTER TABLE DHO ADD DESMATDHO VARCHAR(65)"
        Sql(Arregla_Sql(Mi_Sql), "", False, True)

        Mi_Sql = "ALTER TABLE DHO ADD CANMATDHO DECIMAL"
        Sql(Arregla_Sql(Mi_Sql), "", False, True)

        Mi_Sql = "ALTER TABLE DHO ADD ALMMATDHO INTEGER"
        Sql(Arregla_Sql(Mi_Sql), "", False, True)

        Mi_Sql = "ALTER TABLE DHO ADD LOTMATDHO VARCHAR(20)"
        Sql(Arregla_Sql(Mi_Sql), "", False, True)

        Mi_Sql = "ALTER TABLE DHO ADD PESMATDHO DECIMAL"
        Sql(Arregla_Sql(Mi_Sql), "", False, True)

        Mi_Sql = "ALTER TABLE DHO ADD UPCMATDHO DECIMAL"
        Sql(Arregla_Sql(Mi_Sql), "", False, True)

        ' The DIEORD definition uses MEMO and is passed through Arregla_Sql. The key statements
        ' below are sent unchanged because each branch is already written for one engine.
        Mi_Sql = "CREATE TABLE DIEORD ( DIEDIEORD INTEGER NOT NULL , " & _
            " ORDDIEORD VARCHAR(10) NOT NULL , " & _
            " DESDIEORD MEMO ) "
        Sql(Arregla_Sql(Mi_Sql), "", False, True)

        ' Both branches enforce uniqueness on the same pair (DIEDIEORD, ORDDIEORD). SQL Server
        ' gets a clustered primary key added WITH NOCHECK, and the other engine gets a unique
        ' index.
        If (SqlServer) Then
            Mi_Sql = "ALTER TABLE [DIEORD] WITH NOCHECK " & _
                "ADD CONSTRAINT [I_DIEORD] PRIMARY KEY CLUSTERED " & _
                "([DIEDIEORD],[ORDDIEORD]) ON [PRIMARY]"
            Sql(Mi_Sql, "", False, True)
        Else
            Mi_Sql = "CREATE UNIQUE INDEX [I_DIEORD] ON [DIEORD]" & _
                "([DIEDIEORD],[ORDDIEORD])"
            Sql(Mi_Sql, "", False, True)
        End If


        ' MiVersion is updated before the stored value so that the next step derives its target
        ' from this one's result. The final UPDATE replaces the X marker with the plain new
        ' number.
        MiVersion = MiNVersion
        Sql("UPDATE VERSION SET VER = '" & MiNVersion & "'", "", False, True)

        Abriendo.Text = "Nueva versión " & MiNVersion & " actualizada"
        Application.DoEvents()


    End Sub

    ''' <summary>
    ''' Adds three decimal columns to DRC and changes no other table.
    ''' </summary>
    Sub Version_781_782()

        Dim MiNVersion As String, MVer As Integer

        MVer = Val(Mid(MiVersion, 3, 3)) + 1
        MiNVersion = Mid(MiVersion, 1, 2) & Format(MVer, "000")

        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & MiNVersion & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiNVersion & ". Espere..."

        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then On Error Resume Next

        Dim Mi_Sql As String

        ' The new DRC columns are plain DECIMAL with no default. On existing rows their value is
        ' whatever the engine gives an added nullable column.
        Mi_Sql = "ALTER TABLE DRC ADD PVPDRC DECIMAL"
        Sql(Arregla_Sql(Mi_Sql), "", False, True)

        Mi_Sql = "ALTER TABLE DRC ADD HORDRC DECIMAL"
        Sql(Arregla_Sql(Mi_Sql), "", False, True)

        Mi_Sql = "ALTER TABLE DRC ADD PVPHORDRC DECIMAL"
        Sql(Arregla_Sql(Mi_Sql), "", False, True)

        MiVersion = MiNVersion
        Sql("UPDATE VERSION SET VER = '" & MiNVersion & "'", "", False, True)

        Abriendo.Text = "Nueva versión " & MiNVersion & " actualizada"
        Application.DoEvents()


    End Sub
    ''' <summary>
    ''' Replaces the WCFAMAT work table created by the previous step with a new column layout,
    ''' keeping the same two-column key.
    ''' </summary>
    Sub Version_780_781()

        Dim MiNVersion As String, MVer As Integer

        MVer = Val(Mid(MiVersion, 3, 3)) + 1
        MiNVersion = Mid(MiVersion, 1, 2) & Format(MVer, "000")

        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & MiNVersion & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiNVersion & ". Espere..."

        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then On Error Resume Next

        Dim Mi_Sql As String
        ' The DROP discards every existing WCFAMAT row. If the table is missing and Iniciando7 is
        ' not set, an error from this statement can stop the step here.
        Mi_Sql = "DROP TABLE WCFAMAT"
        Sql(Mi_Sql, "", False, True)

        ' Compared with the layout from Version_779_780, this one has DESWCFAMAT and no LINWCFAMAT
        ' or POSWCFAMAT. EXIWCFAMAT and NECWCFAMAT remain NOT NULL.
        Mi_Sql = "CREATE TABLE WCFAMAT ( USUWCFAMAT CHAR(10) NOT NULL , " & _
            " CODWCFAMAT VARCHAR(15) NOT NULL , " & _
            " DESWCFAMAT VARCHAR(65) , " & _
            " EXIWCFAMAT DECIMAL NOT NULL , " & _
            " NECWCFAMAT DECIMAL NOT NULL ) "

        Sql(Arregla_Sql(Mi_Sql), "", False, True)

        ' Rebuilds the key on (USUWCFAMAT, CODWCFAMAT), so each user can have only one row per
        ' code.
        If (SqlServer) Then

            Mi_Sql = "ALTER TABLE [WCFAMAT] WITH NOCHECK " & _
                "ADD CONSTRAINT [I_WCFAMAT] PRIMARY KEY CLUSTERED " & _
                "([USUWCFAMAT],[CODWCFAMAT]) ON [PRIMARY]"
            Sql(Mi_Sql, "", False, True)

        Else

            Mi_Sql = "CREATE UNIQUE INDEX [I_WCFAMAT] ON [WCFAMAT]" & _
                "([USUWCFAMAT],[CODWCFAMAT])"
            Sql(Mi_Sql, "", False, True)

        End If

        MiVersion = MiNVersion
        Sql("UPDATE VERSION SET VER = '" & MiNVersion & "'", "", False, True)

        Abriendo.Text = "Nueva versión " & MiNVersion & " actualizada"
        Application.DoEvents()


    End Sub


    ''' <summary>
    ''' Creates two per-user work tables, WCFADPC and a first layout of WCFAMAT, each with its own
    ''' key.
    ''' </summary>
    Sub Version_779_780()

        Dim MiNVersion As String, MVer As Integer

        MVer = Val(Mid(MiVersion, 3, 3)) + 1
        MiNVersion = Mid(MiVersion, 1, 2) & Format(MVer, "000")

        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & MiNVersion & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiNVersion & ". Espere..."

        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then On Error Resume Next

        Dim Mi_Sql As String
        ' A WCFADPC row is identified by user plus document, type, document number and line. The
        ' customer, dates and article are data columns outside the key.
        Mi_Sql = "CREATE TABLE WCFADPC ( USUWCFADPC CHAR(10) NOT NULL , " & _
            " DOCWCFADPC CHAR(3) NOT NULL , " & _
            " TIPWCFADPC CHAR(1) NOT NULL , " & _
            " CDCWCFADPC INTEGER NOT NULL , " & _
            " LINWCFADPC INTEGER NOT NULL , " & _
            " CLIWCFADPC INTEGER NOT NULL , " & _
            " NOMWCFADPC VARCHAR(50) , " & _
            " FECWCFADPC DATE , " & _
            " FEEWCFADPC DATE , " & _
            " CODWCFADPC VARCHAR(15) NOT NULL , " & _
            " DESWCFADPC VARCHAR(65) , " & _
            " CANWCFADPC INTEGER NOT NULL ) "
        Sql(Arregla_Sql(Mi_Sql), "", False, True)

        If SqlServer Then
            Mi_Sql = "ALTER TABLE [WCFADPC] WITH NOCHECK " & _
                "ADD CONSTRAINT [I_WCFADPC] PRIMARY KEY CLUSTERED " & _
                "([USUWCFADPC],[DOCWCFADPC],[TIPWCFADPC],[CDCWCFADPC],[LINWCFADPC]) " & _
                "ON [PRIMARY]"
            Sql(Mi_Sql, "", False, True)
        Else
            Mi_Sql = "CREATE UNIQUE INDEX [I_WCFADPC] ON [WCFADPC]" & _
                "([USUWCFADPC],[DOCWCFADPC],[TIPWCFADPC],[CDCWCFADPC],[LINWCFADPC])"
            Sql(Mi_Sql, "", False, True)
        End If

        ' This WCFAMAT layout includes LINWCFAMAT but keys only on user and code. The next step
        ' drops and recreates the table.
        Mi_Sql = "CREATE TABLE WCFAMAT ( USUWCFAMAT CHAR(10) NOT NULL , " & _
            " CODWCFAMAT VARCHAR(15) NOT NULL , " & _
            " LINWCFAMAT INT NOT NULL , " & _
            " EXIWCFAMAT DECIMAL NOT NULL , " & _
            " NECWCFAMAT DECIMAL NOT NULL , " & _
            " POSWCFAMAT DECIMAL NOT NULL ) "
        Sql(Arregla_Sql(Mi_Sql), "", False, True)

        If (SqlServer) Then
            Mi_Sql = "ALTER TABLE [WCFAMAT] WITH NOCHECK " & _
                "ADD CONSTRAINT [I_WCFAMAT] PRIMARY KEY CLUSTERED " & _
                "([USUWCFAMAT],[CODWCFAMAT]) ON [PRIMARY]"
            Sql(Mi_Sql, "", False, True)
        Else
            Mi_Sql = "CREATE UNIQUE INDEX [I_WCFAMAT] ON [WCFAMAT]" & _
                "([USUWCFAMAT],[CODWCFAMAT])"
            Sql(Mi_Sql, "", False, True)
        End If

        MiVersion = MiNVersion
        Sql("UPDATE VERSION SET VER = '" & MiNVersion & "'", "", False, True)


        Abriendo.Text = "Nueva versión " & MiNVersion & " actualizada"
        Application.DoEvents()


    End Sub

    ''' <summary>
    ''' Creates lookup tables TCOM and TRA, the per-article TRADES table, the DF4 tracking table and
    ''' its WDF4 work table. It then adds the matching columns to ART and DF1 and widens DF2.DF1DF2.
    ''' </summary>
    Sub Version_778_779()

        Dim MiNVersion As String, MVer As Integer

        MVer = Val(Mid(MiVersion, 3, 3)) + 1
        MiNVersion = Mid(MiVersion, 1, 2) & Format(MVer, "000")

        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & MiNVersion & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiNVersion & ". Espere..."

        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then On Error Resume Next

        Dim Mi_Sql As String
        Mi_Sql = "CREATE TABLE TCOM ( CODTCOM CHAR(2) NOT NULL , " & _
            " DESTCOM VARCHAR(65) )"
        Sql(Arregla_Sql(Mi_Sql), "", False, True)

        If (SqlServer) Then
            Mi_Sql = "ALTER TABLE [TCOM] WITH NOCHECK " & _
                "ADD CONSTRAINT [I_TCOM] PRIMARY KEY CLUSTERED " & _
                "([CODTCOM]) ON [PRIMARY]"
            Sql(Mi_Sql, "", False, True)
        Else
            Mi_Sql = "CREATE UNIQUE INDEX [I_TCOM] ON [TCOM]" & _
                "([CODTCOM])"
            Sql(Mi_Sql, "", False, True)
        End If

        ' Seeds a single TCOM row. Running this again against the same table would break the
        ' CODTCOM key, so a repeat run relies on Iniciando7 to skip the error.
        Sql("INSERT INTO TCOM VALUES ('M1', 'MOLDES RECUPERABLES')", "", False, True)

        Mi_Sql = "CREATE TABLE TRA ( CODTRA CHAR(3) NOT NULL , " & _
            " DESTRA VARCHAR(65) , LIB1TRA CHAR(2) )"

        Sql(Arregla_Sql(Mi_Sql), "", False, True)

        If (SqlServer) Then
            Mi_Sql = "ALTER TABLE [TRA] WITH NOCHECK " & _
                "ADD CONSTRAINT [I_TRA] PRIMARY KEY CLUSTERED " & _
                "([CODTRA]) ON [PRIMARY]"
            Sql(Mi_Sql, "", False, True)
        Else
            Mi_Sql = "CREATE UNIQUE INDEX [I_TRA] ON [TRA]" & _
                "([CODTRA])"
            Sql(Mi_Sql, "", False, True)
        End If


        ' TRADES rows are keyed by article, customer, type and line. CODTRADES is three
        ' characters, the same width as TRA's CODTRA key.
        Mi_Sql = "CREATE TABLE TRADES ( ARTTRADES VARCHAR(15) NOT NULL , " & _
            " CLITRADES INT NOT NULL , " & _
            " TIPTRADES CHAR(1) NOT NULL , " & _
            " LINTRADES INT NOT NULL , " & _
            " CODTRADES CHAR(3) , OBSTRADES MEMO )"
        Sql(Arregla_Sql(Mi_Sql), "", False, True)

        If SqlServer Then
            Mi_Sql = "ALTER TABLE [TRADES] WITH NOCHECK " & _
                "ADD CONSTRAINT [I_TRADES] PRIMARY KEY CLUSTERED " & _
                "([ARTTRADES],[CLITRADES],[TIPTRADES],[LINTRADES]) " & _
                "ON [PRIMARY]"
            Sql(Mi_Sql, "", False, True)
        Else
            Mi_Sql = "CREATE UNIQUE INDEX [I_TRADES] ON [TRADES]" & _
                "([ARTTRADES],[CLITRADES],[TIPTRADES],[LINTRADES])"
            Sql(Mi_Sql, "", False, True)
        End If


        ' DF4 is keyed by document, type, number and line. It records start and end date, hour and
        ' user against a DF1DF4 code and a CODTRADF4 code. HORINIDF4 and HORFINDF4 are NOT NULL,
        ' so every insert must supply both hours.
        Mi_Sql = "CREATE TABLE DF4 ( DOCDF4 CHAR(3) NOT NULL , " & _
            " TIPDF4 CHAR(1) NOT NULL , " & _
            " CFADF4 INTEGER NOT NULL , " & _
            " LINDF4 INTEGER NOT NULL , " & _
            " DF1DF4 VARCHAR(15) NOT NULL , " & _
            " CODTRADF4 CHAR(3) NOT NULL , " & _
            " FECINIDF4 DATE , " & _
            " HORINIDF4 DECIMAL NOT NULL , " & _
            " USUINIDF4 CHAR(10) , " & _
            " FECFINDF4 DATE , " & _
            " HORFINDF4 DECIMAL NOT NULL , " & _
            " USUFINDF4 CHAR(10) , " & _
            " ESTDF4 CHAR(1) NOT NULL , " & _
            " OBSDF4 MEMO )"

        Sql(Arregla_Sql(Mi_Sql), "", False, True)

        If (SqlServer) Then
            Mi_Sql = "ALTER TABLE [DF4] WITH NOCHECK " & _
                "ADD CONSTRAINT [I_DF4] PRIMARY KEY CLUSTERED " & _
                "([DOCDF4],[TIPDF4],[CFADF4],[LINDF4]) ON [PRIMARY]"
            Sql(Mi_Sql, "", False, True)
        Else
            Mi_Sql = "CREATE UNIQUE INDEX [I_DF4] ON [DF4]" & _
                "([DOCDF4],[TIPDF4],[CFADF4],[LINDF4])"
            Sql(Mi_Sql, "", False, True)
        End If


        ' WDF4 is keyed only by user and line number. Each row carries a full DF4 key plus the
        ' ITRAWDF4 and FTRAWDF4 codes.
        Mi_Sql = "CREATE TABLE WDF4 ( USUWDF4 CHAR(10) NOT NULL , " & _
            " LINWDF4 INT NOT NULL , " & _
            " DOCDF4WDF4 CHAR(3) NOT NULL , " & _
            " TIPDF4WDF4 CHAR(1) NOT NULL , " & _
            " CFADF4WDF4 INTEGER NOT NULL , " & _
            " LINDF4WDF4 INTEGER NOT NULL , " & _
            " DF1DF4WDF4 VARCHAR(15) NOT NULL , " & _
            " ITRAWDF4 CHAR(3) NOT NULL , " & _
            " FTRAWDF4 CHAR(3) NOT NULL , " & _
            " OBSWDF4 MEMO )"
        Sql(Arregla_Sql(Mi_Sql), "", False, True)

        If (SqlServer) Then
            Mi_Sql = "ALTER TABLE [WDF4] WITH NOCHECK " & _
                "ADD CONSTRAINT [I_WDF4] PRIMARY KEY CLUSTERED " & _
                "([USUWDF4],[LINWDF4]) ON [PRIMARY]"
            Sql(Mi_Sql, "", False, True)
        Else
            Mi_Sql = "CREATE UNIQUE INDEX [I_WDF4] ON [WDF4]" & _
                "([USUWDF4],[LINWDF4])"
            Sql(Mi_Sql, "", False, True)
        End If

        ' TCOMART is CHAR(2), the same width as TCOM's CODTCOM key, including the seeded 'M1'.
        Sql(Arregla_Sql("ALTER TABLE ART ADD TCOMART CHAR(2)"), "", False, True)

        ' The four DF1 columns hold a TRA code along with a date, an hour and a user.
        Sql(Arregla_Sql("ALTER TABLE DF1 ADD CODTRADF1 CHAR(3)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE DF1 ADD FULTRADF1 DATE"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE DF1 ADD HORTRADF1 DECIMAL"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE DF1 ADD USUTRADF1 CHAR(10)"), "", False, True)

        ' DF2.DF1DF2 is widened to VARCHAR(15) in place, the same width as DF1DF4 and DF1DF4WDF4
        ' above.
        Sql(Arregla_Sql("ALTER TABLE DF2 ALTER COLUMN DF1DF2 VARCHAR(15)"), "", False, True)

        MiVersion = MiNVersion
        Sql("UPDATE VERSION SET VER = '" & MiNVersion & "'", "", False, True)

        Abriendo.Text = "Nueva versión " & MiNVersion & " actualizada"
        Application.DoEvents()


    End Sub


    ''' <summary>
    ''' Adds a CAJ column to CAR and CPR, then on SQL Server rebuilds VI_PEND_CLI to expose a CAJ
    ''' column.
    ''' </summary>
    Sub Version_777_778()

        Dim MiNVersion As String, MVer As Integer

        MVer = Val(Mid(MiVersion, 3, 3)) + 1
        MiNVersion = Mid(MiVersion, 1, 2) & Format(MVer, "000")

        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & MiNVersion & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiNVersion & ". Espere..."

        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then On Error Resume Next

        'Campos de caja
        If (SqlServer) Then
            ' On SQL Server, NOT NULL DEFAULT 0 fills the new column with 0 on every existing row.
            ' On the other engine the column is added without a default or a NOT NULL rule.
            Sql(Arregla_Sql("ALTER TABLE CAR ADD CAJCAR INT NOT NULL DEFAULT 0"), "", False, True)
            Sql(Arregla_Sql("ALTER TABLE CPR ADD CAJCPR INT NOT NULL DEFAULT 0"), "", False, True)
        Else
            Sql(Arregla_Sql("ALTER TABLE CAR ADD CAJCAR INT"), "", False, True)
            Sql(Arregla_Sql("ALTER TABLE CPR ADD CAJCPR INT"), "", False, True)
        End If


        'REHACER LA VISTA
        If (SqlServer) Then
            ' The view exists only on SQL Server. On the other engine this step only adds the
            ' columns.
            Dim MiVi As String = "VI_PEND_CLI"
            ' Dropping by name from SYSOBJECTS with TYPE 'V' first lets CREATE VIEW succeed
            ' whether or not an earlier step already created the view.
            Sql("IF EXISTS (SELECT NAME FROM SYSOBJECTS " & _
                "WHERE NAME = '" & MiVi & "' " & _
                "AND TYPE = 'V') DROP VIEW " & MiVi, "", False, True)

            ' Unions CAC rows with CAR rows into one DOC, TIP, NUM, FEC, TOT, EST, CLI, CAJ shape.
            ' Rows with status 'X' are left out of both sources, and CAC rows whose document
            ' starts with 'TI' are also excluded. The CAR total comes from DBO.FN_FAL over four
            ' CAR amounts.
            Dim Mi_QRY As String = _
                "CREATE VIEW " & MiVi & " AS SELECT DOC, TIP, NUM, FEC, " & _
                    "TOT, EST, CLI, CAJ " & _
                "FROM " & _
                "(SELECT DOCCAC AS DOC, TIPCAC AS TIP, " & _
                    "NUMCAC AS NUM, FECCAC AS FEC, TOTCAC AS TOT, " & _
                    "ESTCAC AS EST, CLICAC AS CLI, CAJCAC AS CAJ FROM CAC " & _
                    "WHERE SUBSTRING(DOCCAC,1,2) <> 'TI' AND ESTCAC <> 'X') CAC " & _
                "UNION ALL " & _
                "(SELECT DOCCAR AS DOC, TIPCAR AS TIP, " & _
                    "CDCCAR AS NUM, FECCAR AS FEC, " & _
                    "DBO.FN_FAL(IMPCAR,PAGCAR,SGACAR,GASCAR) AS TOT, " & _
                    "ESTCAR AS EST, CLICAR AS CLI, CAJCAR AS CAJ " & _
                "FROM CAR WHERE ESTCAR <> 'X') "
            Sql(Mi_QRY, "", False, True)

        End If


        MiVersion = MiNVersion
        Sql("UPDATE VERSION SET VER = '" & MiNVersion & "'", "", False, True)

        Abriendo.Text = "Nueva versión " & MiNVersion & " actualizada"
        Application.DoEvents()


    End Sub


    ''' <summary>
    ''' Creates the first VI_PEND_CLI view on SQL Server. It has no CAJ column and no 'TI' filter,
    ''' and Version_777_778 later replaces it.
    ''' </summary>
    Sub Version_776_777()

        Dim MiNVersion As String, MVer As Integer

        MVer = Val(Mid(MiVersion, 3, 3)) + 1
        MiNVersion = Mid(MiVersion, 1, 2) & Format(MVer, "000")

        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & MiNVersion & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiNVersion & ". Espere..."

        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then On Error Resume Next


        If (SqlServer) Then
            Dim MiVi As String = "VI_PEND_CLI"
            Sql("IF EXISTS (SELECT NAME FROM SYSOBJECTS " & _
                "WHERE NAME = '" & MiVi & "' " & _
                "AND TYPE = 'V') DROP VIEW " & MiVi, "", False, True)

            ' UNION ALL keeps every row from both sources, so a document present in both CAC and
            ' CAR appears twice.
            Dim Mi_QRY As String = _
                "CREATE VIEW " & MiVi & " AS SELECT DOC, TIP, NUM, FEC, " & _
                    "TOT, EST, CLI " & _
                "FROM " & _
                "(SELECT DOCCAC AS DOC, TIPCAC AS TIP, " & _
                    "NUMCAC AS NUM, FECCAC AS FEC, TOTCAC AS TOT, " & _
                   "ESTCAC AS EST, CLICAC AS CLI FROM CAC " & _
                   "WHERE ESTCAC <> 'X') CAC " & _
                "UNION ALL " & _
                "(SELECT DOCCAR AS DOC, TIPCAR AS TIP, " & _
                   "CDCCAR AS NUM, FECCAR AS FEC, " & _
                   "DBO.FN_FAL(IMPCAR,PAGCAR,SGACAR,GASCAR) AS TOT, " & _
                   "ESTCAR AS EST, CLICAR AS CLI " & _
                "FROM CAR WHERE ESTCAR <> 'X') "
            Sql(Mi_QRY, "", False, True)

        End If

        ' From here the step finishes the same way as the others. The stored version loses its X
        ' prefix only after the view statements have run.
        MiVersion = MiNVersion
        Sql("UPDATE VERSION SET VER = '" & MiNVersion & "'", "", False, True)

        Abriendo.Text = "Nueva versión " & MiNVersion & " actualizada"
        Application.DoEvents()


    End Sub

End Class
