' Upgrades the database schema one version step at a time, from 619 up to 626. Every Version_
' method follows the same pattern. It derives the next version from the shared MiVersion value and
' stores VER prefixed with "X" while it works. It then runs its DDL through Sql, branching on
' SqlServer where the syntax differs, and finally writes the new VER and advances MiVersion. Each
' method reads only MiVersion, so calling them in ascending order steps the catalogue through
' consecutive versions.
Imports CrystalDecisions.CrystalReports.Engine
Imports Gma.QrCodeNet.Encoding
Imports System.Drawing.Printing
Imports System.Data.SqlClient
Imports System.Management
Imports MimeKit
Imports MailKit
Imports MailKit.Net.Smtp
Imports MailKit.Security
Imports System.Data.Odbc
Imports [Select].Pdf
Partial Public Class FR_INICIO
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Replaces the DPYMES table with one whose CODDPYMES column is INT instead of the CHAR(8) that
    ''' Version_623_624 created, then rebuilds its three-column key. Dropping the table discards any
    ''' rows it held.
    ''' </summary>
    Public Sub Version_625_626()
        Dim NVA_VERSION As String
        Dim inc As Integer
        ' Characters 3 to 5 of MiVersion hold the version number. For a value ending in 625, Val
        ' gives 625, inc becomes 626, and "000" formatting keeps three digits (99 would become
        ' "100"). Past 999 the number would take four digits and lengthen the string.
        inc = Val(Mid(MiVersion, 3, 3)) + 1
        NVA_VERSION = Mid(MiVersion, 1, 2) & Format(inc, "000")

        ' The "X" prefix marks the upgrade as started. VER only returns to a plain version at the
        ' end of the method, so a run that stops partway leaves the prefixed value behind.
        Call Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "")

        Depura("Actualizando versión " & MiVersion & " a " & NVA_VERSION & "(" & Glo_Catalogo & ")", False)

        Abriendo.Text = "(" & Glo_Catalogo & ") " & "Actualizando versión " & MiVersion & " a " & NVA_VERSION & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        ' DoEvents lets the form repaint the status label and cursor before the SQL statements
        ' block the UI thread.
        Application.DoEvents()

        ' Errors are skipped only while Iniciando7 is set, and then every remaining statement
        ' still runs and VER is still advanced. Otherwise the first failing statement raises out
        ' of the method with VER left prefixed.
        If Iniciando7 Then On Error Resume Next

        ' The drop must come first so that the CREATE below does not collide with the existing
        ' table of the same name.
        Call Sql("DROP TABLE DPYMES", "", , 1)
        Dim SQt As String
        SQt = "CREATE TABLE DPYMES(CODDPYMES INT NOT NULL,FASDPYMES CHAR(5) NOT NULL,ANODPYMES INT NOT NULL,TR01DPYMES DECIMAL NOT NULL DEFAULT (0),TR02DPYMES DECIMAL NOT NULL DEFAULT (0),TR03DPYMES DECIMAL NOT NULL DEFAULT (0),TR04DPYMES DECIMAL NOT NULL DEFAULT (0),TR05DPYMES DECIMAL NOT NULL DEFAULT (0),TR06DPYMES DECIMAL NOT NULL DEFAULT (0),TR07DPYMES DECIMAL NOT NULL DEFAULT (0),TR08DPYMES DECIMAL NOT NULL DEFAULT (0),TR09DPYMES DECIMAL NOT NULL DEFAULT (0),TR10DPYMES DECIMAL NOT NULL DEFAULT (0),TR11DPYMES DECIMAL NOT NULL DEFAULT (0),TR12DPYMES DECIMAL NOT NULL DEFAULT (0),TF01DPYMES DECIMAL NOT NULL DEFAULT (0),TF02DPYMES DECIMAL NOT NULL DEFAULT (0),TF03DPYMES DECIMAL NOT NULL DEFAULT (0),TF04DPYMES DECIMAL NOT NULL DEFAULT (0),TF05DPYMES DECIMAL NOT NULL DEFAULT (0),TF06DPYMES DECIMAL NOT NULL DEFAULT (0),TF07DPYMES DECIMAL NOT NULL DEFAULT (0),TF08DPYMES DECIMAL NOT NULL DEFAULT (0),TF09DPYMES DECIMAL NOT NULL DEFAULT (0),TF10DPYMES DECIMAL NOT NULL DEFAULT (0),TF11DPYMES DECIMAL NOT NULL DEFAULT (0),TF12DPYMES DECIMAL NOT NULL DEFAULT (0))"
        ' On non-SQL Server engines the DEFAULT (0) clauses are stripped, so those columns stay
        ' NOT NULL but have no default value.
        If SqlServer = False Then SQt = Replace(SQt, "DEFAULT (0)", "")
        Call Sql(Arregla_Sql(SQt), "")

        ' SQL Server gets a clustered primary key constraint; the other engine gets a unique index
        ' under the same name I_DPYMES. The key is CODDPYMES, FASDPYMES, ANODPYMES.
        If SqlServer Then
            Call Sql("ALTER TABLE [DPYMES] WITH NOCHECK ADD CONSTRAINT [I_DPYMES] PRIMARY KEY CLUSTERED ([CODDPYMES],[FASDPYMES],[ANODPYMES]) ON [PRIMARY]", "")
        Else
            Call Sql("CREATE UNIQUE INDEX [I_DPYMES] ON [DPYMES]([CODDPYMES],[FASDPYMES],[ANODPYMES])", "")
        End If

        ' Updating MiVersion before the next method runs is what makes that method derive the
        ' following version.
        MiVersion = NVA_VERSION
        Call Sql("UPDATE VERSION SET VER = '" & NVA_VERSION & "'", "")
        Abriendo.Text = "Nueva versión " & NVA_VERSION & " actualizada"
        Application.DoEvents()

    End Sub
    ''' <summary>
    ''' Adds the FASDPY column to DPY and widens DPY's key from CODDPY alone to CODDPY plus FASDPY.
    ''' It also adds CYCGRUCLI to CLI.
    ''' </summary>
    Public Sub Version_624_625()
        Dim NVA_VERSION As String
        Dim inc As Integer
        inc = Val(Mid(MiVersion, 3, 3)) + 1
        NVA_VERSION = Mid(MiVersion, 1, 2) & Format(inc, "000")

        Call Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "")

        Depura("Actualizando versión " & MiVersion & " a " & NVA_VERSION & "(" & Glo_Catalogo & ")", False)

        Abriendo.Text = "(" & Glo_Catalogo & ") " & "Actualizando versión " & MiVersion & " a " & NVA_VERSION & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then On Error Resume Next

        ' The column is first added as nullable so that existing rows can receive it.
        Call Sql("ALTER TABLE DPY ADD FASDPY CHAR(5)", "")
        ' Existing rows get an empty string so that the NOT NULL change on the next line can
        ' succeed. SQL Server also requires primary key columns to be NOT NULL.
        Call Sql("UPDATE DPY SET FASDPY = '' WHERE FASDPY IS NULL", "")
        Call Sql("ALTER TABLE DPY ALTER COLUMN FASDPY CHAR(5) NOT NULL", "")
        Call Sql("ALTER TABLE CLI ADD CYCGRUCLI VARCHAR(10)", "")

        ' The old single-column key must be removed before one with the same name I_DPY can be
        ' created. It is a constraint on SQL Server and an index on the other engine, hence the
        ' two forms.
        If SqlServer Then
            Call Sql("ALTER TABLE [DPY] DROP CONSTRAINT [I_DPY]", "")
        Else
            Call Sql("DROP INDEX [I_DPY] ON [DPY]", "")
        End If

        ' The new key requires every CODDPY and FASDPY pair to be unique, so rows that share a
        ' CODDPY need distinct FASDPY values.
        If SqlServer Then
            Call Sql("ALTER TABLE [DPY] WITH NOCHECK ADD CONSTRAINT [I_DPY] PRIMARY KEY CLUSTERED ([CODDPY],[FASDPY]) ON [PRIMARY]", "")
        Else
            Call Sql("CREATE UNIQUE INDEX [I_DPY] ON [DPY]([CODDPY],[FASDPY])", "")
        End If
        MiVersion = NVA_VERSION
        Call Sql("UPDATE VERSION SET VER = '" & NVA_VERSION & "'", "")
        Abriendo.Text = "Nueva versión " & NVA_VERSION & " actualizada"
        Application.DoEvents()

    End Sub
    ''' <summary>
    ''' Widens three text columns, then creates DPY keyed on CODDPY. It also creates DPYMES with a
    ''' CHAR(8) code column and two groups of twelve numbered decimal columns, keyed on code,
    ''' FASDPYMES and ANODPYMES.
    ''' </summary>
    Public Sub Version_623_624()
        Dim NVA_VERSION As String
        Dim inc As Integer
        inc = Val(Mid(MiVersion, 3, 3)) + 1
        NVA_VERSION = Mid(MiVersion, 1, 2) & Format(inc, "000")

        Call Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "")

        Depura("Actualizando versión " & MiVersion & " a " & NVA_VERSION & "(" & Glo_Catalogo & ")", False)

        Abriendo.Text = "(" & Glo_Catalogo & ") " & "Actualizando versión " & MiVersion & " a " & NVA_VERSION & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then On Error Resume Next


        ' These ALTER COLUMN statements only change column sizes; no data is rewritten.
        Call Sql("ALTER TABLE FAM ALTER COLUMN NOMFAM VARCHAR (50)", "")
        Call Sql("ALTER TABLE CO1 ALTER COLUMN SRECO1 VARCHAR(30)", "")
        Call Sql("ALTER TABLE PA1 ALTER COLUMN SREPA1 VARCHAR(30)", "")
        Dim SQt As String
        ' Every DPY column except CODDPY is a nullable DECIMAL, so rows can be inserted with only
        ' the key.
        SQt = "CREATE TABLE DPY ( CODDPY INT NOT NULL,  " &
              "CRRDPY DECIMAL,  " &
              "PRRRDPY DECIMAL,  " &
              "TRRDPY DECIMAL,  " &
              "TRREORDPY DECIMAL,  " &
              "CPRDPY DECIMAL,  " &
              "PPRRDPY DECIMAL,  " &
              "TPRDPY DECIMAL,  " &
              "CESTDPY DECIMAL,  " &
              "PESTDPY DECIMAL,  " &
              "TESTDPY DECIMAL,  " &
              "CFRDPY DECIMAL,  " &
              "PFRRDPY DECIMAL,  " &
              "TFRDPY DECIMAL) "
        Call Sql(Arregla_Sql(SQt), "")
        If SqlServer Then
            Call Sql("ALTER TABLE [DPY] WITH NOCHECK ADD CONSTRAINT [I_DPY] PRIMARY KEY CLUSTERED ([CODDPY]) " &
              "ON [PRIMARY]", "")
        Else
            Call Sql("CREATE UNIQUE INDEX [I_DPY] ON [DPY]([CODDPY])", "")
        End If
        ' This DPYMES layout keeps CODDPYMES as CHAR(8); Version_625_626 later drops and recreates
        ' the table with an INT code.
        SQt = "CREATE TABLE DPYMES(CODDPYMES CHAR(8) NOT NULL,FASDPYMES CHAR(5) NOT NULL,ANODPYMES INT NOT NULL,TR01DPYMES DECIMAL NOT NULL DEFAULT (0),TR02DPYMES DECIMAL NOT NULL DEFAULT (0),TR03DPYMES DECIMAL NOT NULL DEFAULT (0),TR04DPYMES DECIMAL NOT NULL DEFAULT (0),TR05DPYMES DECIMAL NOT NULL DEFAULT (0),TR06DPYMES DECIMAL NOT NULL DEFAULT (0),TR07DPYMES DECIMAL NOT NULL DEFAULT (0),TR08DPYMES DECIMAL NOT NULL DEFAULT (0),TR09DPYMES DECIMAL NOT NULL DEFAULT (0),TR10DPYMES DECIMAL NOT NULL DEFAULT (0),TR11DPYMES DECIMAL NOT NULL DEFAULT (0),TR12DPYMES DECIMAL NOT NULL DEFAULT (0),TF01DPYMES DECIMAL NOT NULL DEFAULT (0),TF02DPYMES DECIMAL NOT NULL DEFAULT (0),TF03DPYMES DECIMAL NOT NULL DEFAULT (0),TF04DPYMES DECIMAL NOT NULL DEFAULT (0),TF05DPYMES DECIMAL NOT NULL DEFAULT (0),TF06DPYMES DECIMAL NOT NULL DEFAULT (0),TF07DPYMES DECIMAL NOT NULL DEFAULT (0),TF08DPYMES DECIMAL NOT NULL DEFAULT (0),TF09DPYMES DECIMAL NOT NULL DEFAULT (0),TF10DPYMES DECIMAL NOT NULL DEFAULT (0),TF11DPYMES DECIMAL NOT NULL DEFAULT (0),TF12DPYMES DECIMAL NOT NULL DEFAULT (0))"

        If SqlServer = False Then SQt = Replace(SQt, "DEFAULT (0)", "")
        Call Sql(Arregla_Sql(SQt), "")

        If SqlServer Then
            Call Sql("ALTER TABLE [DPYMES] WITH NOCHECK ADD CONSTRAINT [I_DPYMES] PRIMARY KEY CLUSTERED ([CODDPYMES],[FASDPYMES],[ANODPYMES]) ON [PRIMARY]", "")
        Else
            Call Sql("CREATE UNIQUE INDEX [I_DPYMES] ON [DPYMES]([CODDPYMES],[FASDPYMES],[ANODPYMES])", "")
        End If

        MiVersion = NVA_VERSION
        Call Sql("UPDATE VERSION SET VER = '" & NVA_VERSION & "'", "")
        Abriendo.Text = "Nueva versión " & NVA_VERSION & " actualizada"
        Application.DoEvents()

    End Sub
    ''' <summary>
    ''' Widens the SRE and JUS columns of CAR and CPR to VARCHAR(30) without changing whether they
    ''' accept NULL.
    ''' </summary>
    Public Sub Version_622_623()
        Dim NVA_VERSION As String
        Dim inc As Integer
        inc = Val(Mid(MiVersion, 3, 3)) + 1
        NVA_VERSION = Mid(MiVersion, 1, 2) & Format(inc, "000")

        Call Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "")

        Depura("Actualizando versión " & MiVersion & " a " & NVA_VERSION & "(" & Glo_Catalogo & ")", False)

        Abriendo.Text = "(" & Glo_Catalogo & ") " & "Actualizando versión " & MiVersion & " a " & NVA_VERSION & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then On Error Resume Next

        Call Sql("ALTER TABLE CAR ALTER COLUMN SRECAR VARCHAR (30)", "")
        Call Sql("ALTER TABLE CPR ALTER COLUMN SRECPR VARCHAR (30)", "")
        Call Sql("ALTER TABLE CAR ALTER COLUMN JUSCAR VARCHAR (30)", "")
        Call Sql("ALTER TABLE CPR ALTER COLUMN JUSCPR VARCHAR (30)", "")
        MiVersion = NVA_VERSION
        Call Sql("UPDATE VERSION SET VER = '" & NVA_VERSION & "'", "")
        Abriendo.Text = "Nueva versión " & NVA_VERSION & " actualizada"
        Application.DoEvents()

    End Sub
    ''' <summary>
    ''' Sets sixteen columns across eight tables to VARCHAR(30) NOT NULL, plus two nullable JUS
    ''' columns.
    ''' </summary>
    Public Sub Version_621_622()
        Dim NVA_VERSION As String
        Dim inc As Integer
        inc = Val(Mid(MiVersion, 3, 3)) + 1
        NVA_VERSION = Mid(MiVersion, 1, 2) & Format(inc, "000")

        Call Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "")

        Depura("Actualizando versión " & MiVersion & " a " & NVA_VERSION & "(" & Glo_Catalogo & ")", False)

        Abriendo.Text = "(" & Glo_Catalogo & ") " & "Actualizando versión " & MiVersion & " a " & NVA_VERSION & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then On Error Resume Next

        ' On SQL Server, making a column NOT NULL fails if any existing row holds NULL in it. Such
        ' a failure is passed over only when Iniciando7 is set.
        Call Sql("ALTER TABLE CRC ALTER COLUMN NRECRC VARCHAR (30) NOT NULL", "")
        Call Sql("ALTER TABLE CRC ALTER COLUMN SRECRC VARCHAR (30) NOT NULL", "")
        Call Sql("ALTER TABLE CPC ALTER COLUMN NRECPC VARCHAR (30) NOT NULL", "")
        Call Sql("ALTER TABLE CPC ALTER COLUMN SRECPC VARCHAR (30) NOT NULL", "")
        Call Sql("ALTER TABLE CAC ALTER COLUMN NRECAC VARCHAR (30) NOT NULL", "")
        Call Sql("ALTER TABLE CAC ALTER COLUMN SRECAC VARCHAR (30) NOT NULL", "")
        Call Sql("ALTER TABLE CFC ALTER COLUMN NRECFC VARCHAR (30) NOT NULL", "")
        Call Sql("ALTER TABLE CFC ALTER COLUMN SRECFC VARCHAR (30) NOT NULL", "")
        Call Sql("ALTER TABLE CRP ALTER COLUMN NRECRP VARCHAR (30) NOT NULL", "")
        Call Sql("ALTER TABLE CRP ALTER COLUMN SRECRP VARCHAR (30) NOT NULL", "")
        Call Sql("ALTER TABLE CPP ALTER COLUMN NRECPP VARCHAR (30) NOT NULL", "")
        Call Sql("ALTER TABLE CPP ALTER COLUMN SRECPP VARCHAR (30) NOT NULL", "")
        Call Sql("ALTER TABLE CAP ALTER COLUMN NRECAP VARCHAR (30) NOT NULL", "")
        Call Sql("ALTER TABLE CAP ALTER COLUMN SRECAP VARCHAR (30) NOT NULL", "")
        Call Sql("ALTER TABLE CFP ALTER COLUMN NRECFP VARCHAR (30) NOT NULL", "")
        Call Sql("ALTER TABLE CFP ALTER COLUMN SRECFP VARCHAR (30) NOT NULL", "")

        ' These two are resized without NOT NULL, so they keep accepting NULL.
        Call Sql("ALTER TABLE CAS ALTER COLUMN JUSCAS VARCHAR (30)", "")
        Call Sql("ALTER TABLE DAS ALTER COLUMN JUSDAS VARCHAR (30)", "")


        MiVersion = NVA_VERSION
        Call Sql("UPDATE VERSION SET VER = '" & NVA_VERSION & "'", "")
        Abriendo.Text = "Nueva versión " & NVA_VERSION & " actualizada"
        Application.DoEvents()

    End Sub
    ''' <summary>
    ''' Adds two CHAR(10) columns to FAS and creates the KMAQ table, keyed on MAQKMAQ and LINKMAQ.
    ''' </summary>
    Public Sub Version_620_621()
        Dim NVA_VERSION As String
        Dim inc As Integer
        inc = Val(Mid(MiVersion, 3, 3)) + 1
        NVA_VERSION = Mid(MiVersion, 1, 2) & Format(inc, "000")

        Call Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "")

        Depura("Actualizando versión " & MiVersion & " a " & NVA_VERSION & "(" & Glo_Catalogo & ")", False)

        Abriendo.Text = "(" & Glo_Catalogo & ") " & "Actualizando versión " & MiVersion & " a " & NVA_VERSION & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then On Error Resume Next

        Dim SQt As String
        ' Both new FAS columns are nullable, so existing rows simply receive NULL.
        SQt = "ALTER TABLE FAS ADD CUECOMFAS CHAR(10)"
        Call Sql(Arregla_Sql(SQt), "")
        SQt = "ALTER TABLE FAS ADD CUEVENFAS CHAR(10)"
        Call Sql(Arregla_Sql(SQt), "")

        ' Only MAQKMAQ and LINKMAQ form the key. The date, hours and quantity columns are required
        ' values but may repeat freely.
        SQt = "CREATE TABLE KMAQ ( MAQKMAQ INT NOT NULL ,  " &
                                           "LINKMAQ INT NOT NULL ,  " &
                                           "FECKMAQ DATE NOT NULL ,  " &
                                           "HORKMAQ DECIMAL NOT NULL ,  " &
                                           "CANKMAQ DECIMAL NOT NULL )"
        Call Sql(Arregla_Sql(SQt), "")

        If SqlServer Then
            Call Sql("ALTER TABLE [KMAQ] WITH NOCHECK " &
                                     "ADD CONSTRAINT [I_KMAQ] PRIMARY KEY CLUSTERED " &
                                     "([MAQKMAQ],[LINKMAQ]) ON [PRIMARY]", "")
        Else
            Call Sql("CREATE UNIQUE INDEX [I_KMAQ] ON [KMAQ]([MAQKMAQ],[LINKMAQ])", "")
        End If


        MiVersion = NVA_VERSION
        Call Sql("UPDATE VERSION SET VER = '" & NVA_VERSION & "'", "")
        Abriendo.Text = "Nueva versión " & NVA_VERSION & " actualizada"
        Application.DoEvents()

    End Sub
    ''' <summary>
    ''' Normalises DIE.ESTDIE to 'A' or 'N'. On SQL Server it binds a default of 'A' to that column,
    ''' then adds a nullable DIECLI integer column to DRP, DPP, DAP and DFP.
    ''' </summary>
    Public Sub Version_619_620()
        Dim NVA_VERSION As String
        Dim inc As Integer
        inc = Val(Mid(MiVersion, 3, 3)) + 1
        NVA_VERSION = Mid(MiVersion, 1, 2) & Format(inc, "000")

        Call Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "")

        Depura("Actualizando versión " & MiVersion & " a " & NVA_VERSION & "(" & Glo_Catalogo & ")", False)

        Abriendo.Text = "(" & Glo_Catalogo & ") " & "Actualizando versión " & MiVersion & " a " & NVA_VERSION & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then On Error Resume Next

        ' Existing rows are fixed here because the bound default below affects only future
        ' inserts. For example, a row with NULL or 'X' becomes 'A', while 'N' is left alone.
        Call Sql("UPDATE DIE SET ESTDIE = 'A' WHERE (ESTDIE IS NULL) OR (ESTDIE <> 'A' AND ESTDIE <> 'N')", "")

        If SqlServer Then
            ' The query looks for a default object named DEF_A (XTYPE 'D'). It is created only
            ' when missing, so a repeated run does not fail on a duplicate name.
            Dim dsDef As DataSet = Sel("SELECT NAME FROM SYSOBJECTS WHERE NAME = 'DEF_A' AND XTYPE = 'D'", "", "", False, False, "", "", False)
            If dsDef.Tables(0).Rows.Count = 0 Then
                Call Sql("CREATE DEFAULT DEF_A AS 'A'", "")
            End If
            ' sp_bindefault attaches DEF_A to DIE.ESTDIE, so inserts that omit ESTDIE store 'A'.
            Call Sql("exec SP_BINDEFAULT DEF_A,'DIE.ESTDIE'", "")
        End If

        Dim SQt As String
        ' The four ALTER statements are independent of one another; each adds the column to one
        ' table.
        SQt = "ALTER TABLE DRP ADD DIECLIDRP INTEGER"
        Call Sql(Arregla_Sql(SQt), "")
        SQt = "ALTER TABLE DPP ADD DIECLIDPP INTEGER"
        Call Sql(Arregla_Sql(SQt), "")
        SQt = "ALTER TABLE DAP ADD DIECLIDAP INTEGER"
        Call Sql(Arregla_Sql(SQt), "")
        SQt = "ALTER TABLE DFP ADD DIECLIDFP INTEGER"
        Call Sql(Arregla_Sql(SQt), "")

        ' Only after every step above has run is the plain new version stored, which clears the
        ' "X" marker.
        MiVersion = NVA_VERSION
        Call Sql("UPDATE VERSION SET VER = '" & NVA_VERSION & "'", "")
        Abriendo.Text = "Nueva versión " & NVA_VERSION & " actualizada"
        Application.DoEvents()

    End Sub
End Class
