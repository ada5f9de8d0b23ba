' Upgrades the database schema one version at a time, from 990 to 997. Each step derives its
' target from MiVersion, marks the VERSION table with an X prefix, shows progress on the Abriendo
' label, runs its statements through Sql, then stores the new version in both MiVersion and
' VERSION. Each step computes its target from MiVersion, not from its own name, so the steps must
' run one after another in ascending order. The SqlServer flag picks between statement forms, and
' Iniciando7 decides whether a failing statement halts the step.
Imports System.ServiceProcess

Imports System.Math
Imports System.Data.OleDb
Imports System.Net.Mail
Imports MailKit.Net.Smtp
Imports MailKit
Imports MimeKit

Partial Public Class FR_INICIO
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Moves the schema from 996 to 997. It adds IBAOPE to OPE, creates CEXT and DEXT with unique
    ''' keys and, for the MILARIA company only, fills CEXT.
    ''' </summary>
    Public Sub Version_996_997()
        Dim VersionDestino As String

        ' Takes the three characters from position three of MiVersion as the current number and
        ' adds one, so 996 gives 997. Format pads it to three digits (5 would become 005) and
        ' appends it to the first two characters unchanged. At 999 the result would be 1000, which
        ' has four digits.
        Dim VersionSiguiente As Integer = CInt(Val(Mid(MiVersion, 3, 3)) + 1)
        VersionDestino = Mid(MiVersion, 1, 2) & Format(VersionSiguiente, "000")

        ' Writes the current version with an X in front before any schema change. If the step
        ' stops before the final update, the table is left showing the X-prefixed value rather
        ' than either version.
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & VersionDestino & "(" & Glo_Catalogo & ")", False)

        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & VersionDestino & ". Espere..."
        ' The wait cursor and DoEvents let the label text repaint before the statements below
        ' block the UI thread. The cursor is not reset in this method.
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        ' Only when Iniciando7 is set are errors raised by the statements below skipped, so the
        ' step can continue, for example past a column or table that already exists. Otherwise an
        ' error leaves this method before the version is advanced.
        If Iniciando7 Then On Error Resume Next

        Sql(Arregla_Sql("ALTER TABLE OPE ADD IBAOPE CHAR(4)"), "", False, True)

        ' CEXT is created before its key and before the MILARIA fill below, because both need the
        ' table to exist.
        Sql(Arregla_Sql("CREATE TABLE CEXT ( CODCEXT VARCHAR(10) NOT NULL ,  NOMCEXT VARCHAR(65) NOT NULL ,  PRECEXT DECIMAL NOT NULL )"), "", False, True)
        ' On SQL Server, uniqueness of CODCEXT comes from a clustered primary key added WITH
        ' NOCHECK. Other databases get a unique index of the same name. These statements go to Sql
        ' as written, without Arregla_Sql.
        If SqlServer Then
            Sql("ALTER TABLE [CEXT] WITH NOCHECK ADD CONSTRAINT [I_CEXT] PRIMARY KEY CLUSTERED ([CODCEXT]) ON [PRIMARY]", "", False, True)
        Else
            Sql("CREATE UNIQUE INDEX [I_CEXT] ON [CEXT]([CODCEXT])", "", False, True)
        End If

        Sql(Arregla_Sql("CREATE TABLE DEXT ( CODDEXT VARCHAR(10) NOT NULL ,  ARTDEXT VARCHAR(15) NOT NULL ,  PREDEXT DECIMAL NOT NULL )"), "", False, True)
        ' DEXT is keyed on the pair of code and article, so one article may appear under several
        ' codes but only once per code.
        If SqlServer Then
            Sql("ALTER TABLE [DEXT] WITH NOCHECK ADD CONSTRAINT [I_DEXT] PRIMARY KEY CLUSTERED ([CODDEXT],[ARTDEXT]) ON [PRIMARY]", "", False, True)
        Else
            Sql("CREATE UNIQUE INDEX [I_DEXT] ON [DEXT]([CODDEXT],[ARTDEXT])", "", False, True)
        End If
        ' Copies each PAR row whose CODPAR starts with TPVVAR into CEXT. The code is what REPLACE
        ' leaves after stripping TPVVAR (TPVVAR12 becomes 12), the name is VALPAR and the price is
        ' 0. Rows whose value is EXTRA LIBRE or 0 are left out. Because of the unique key on
        ' CODCEXT, the insert fails if two PAR rows yield the same code.
        If Empresa("MILARIA") Then
            Sql("INSERT INTO CEXT (CODCEXT, NOMCEXT, PRECEXT) SELECT REPLACE(CODPAR,'TPVVAR',''), VALPAR, 0 FROM PAR WHERE CODPAR LIKE 'TPVVAR%' AND VALPAR <> 'EXTRA LIBRE' AND VALPAR <> '0'", "", False, True)
        End If

        ' MiVersion is advanced before the VERSION table so that the next step computes its target
        ' from the new number. The UPDATE then replaces the X-marked value with the clean one.
        MiVersion = VersionDestino
        Sql("UPDATE VERSION SET VER = '" & VersionDestino & "'", "", False, True)

        Abriendo.Text = "Nueva versión " & VersionDestino & " actualizada"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Adds three decimal columns to DF3, then moves the version from 995 to 996 with the same
    ''' mark, run and store sequence as the other steps.
    ''' </summary>
    Public Sub Version_995_996()
        Dim VersionDestino As String

        Dim VersionSiguiente As Integer = CInt(Val(Mid(MiVersion, 3, 3)) + 1)
        VersionDestino = Mid(MiVersion, 1, 2) & Format(VersionSiguiente, "000")

        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & VersionDestino & "(" & Glo_Catalogo & ")", False)

        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & VersionDestino & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then On Error Resume Next

        Sql(Arregla_Sql("ALTER TABLE DF3 ADD DIXDF3 DECIMAL"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE DF3 ADD DIYDF3 DECIMAL"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE DF3 ADD DIZDF3 DECIMAL"), "", False, True)
        MiVersion = VersionDestino
        Sql("UPDATE VERSION SET VER = '" & VersionDestino & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & VersionDestino & " actualizada"
        Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Widens the lot columns of DRP, DPP, DAP, DFP and ARA to 40 characters and adds TIPCESDF2 to
    ''' DF2.
    ''' </summary>
    Public Sub Version_994_995()
        Dim VersionDestino As String

        Dim VersionSiguiente As Integer = CInt(Val(Mid(MiVersion, 3, 3)) + 1)
        VersionDestino = Mid(MiVersion, 1, 2) & Format(VersionSiguiente, "000")

        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & VersionDestino & "(" & Glo_Catalogo & ")", False)

        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & VersionDestino & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then On Error Resume Next

        ' These columns are created as VARCHAR(20) by Version_993_994. That step has to have run
        ' first for these ALTER COLUMN statements to find them.
        Sql(Arregla_Sql("ALTER TABLE DRP ALTER COLUMN LOTPRODRP VARCHAR(40)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE DPP ALTER COLUMN LOTPRODPP VARCHAR(40)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE DAP ALTER COLUMN LOTPRODAP VARCHAR(40)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE DFP ALTER COLUMN LOTPRODFP VARCHAR(40)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE ARA ALTER COLUMN LOTPROARA VARCHAR(40)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE DF2 ADD TIPCESDF2 CHAR(1)"), "", False, True)
        MiVersion = VersionDestino
        Sql("UPDATE VERSION SET VER = '" & VersionDestino & "'", "", False, True)

        Abriendo.Text = "Nueva versión " & VersionDestino & " actualizada"
        Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Adds 20-character lot columns to DRP, DPP, DAP, DFP and ARA, plus a set of web and catalogue
    ''' columns to MODE.
    ''' </summary>
    Public Sub Version_993_994()
        Dim VersionDestino As String

        Dim VersionSiguiente As Integer = CInt(Val(Mid(MiVersion, 3, 3)) + 1)
        VersionDestino = Mid(MiVersion, 1, 2) & Format(VersionSiguiente, "000")

        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & VersionDestino & "(" & Glo_Catalogo & ")", False)

        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & VersionDestino & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then On Error Resume Next

        Sql(Arregla_Sql("ALTER TABLE DRP ADD LOTPRODRP VARCHAR(20)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE DPP ADD LOTPRODPP VARCHAR(20)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE DAP ADD LOTPRODAP VARCHAR(20)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE DFP ADD LOTPRODFP VARCHAR(20)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE ARA ADD LOTPROARA VARCHAR(20)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE MODE ADD WEBACTMODE CHAR(1)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE MODE ADD WEBCODMODE INTEGER"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE MODE ADD WEBDESMODE VARCHAR(150)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE MODE ADD WEBDSSMODE MEMO"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE MODE ADD WEBDELMODE MEMO"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE MODE ADD WEBCATMODE VARCHAR(30)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE MODE ADD WEBPOSMODE VARCHAR(30)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE MODE ADD IMACATMODE CHAR(1)"), "", False, True)
        MiVersion = VersionDestino
        Sql("UPDATE VERSION SET VER = '" & VersionDestino & "'", "", False, True)

        Abriendo.Text = "Nueva versión " & VersionDestino & " actualizada"
        Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Adds TEMBCPC to CPC and D347CAS to CAS, with the CPC column defined differently per
    ''' database.
    ''' </summary>
    Public Sub Version_992_993()
        Dim VersionDestino As String

        Dim VersionSiguiente As Integer = CInt(Val(Mid(MiVersion, 3, 3)) + 1)
        VersionDestino = Mid(MiVersion, 1, 2) & Format(VersionSiguiente, "000")

        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & VersionDestino & "(" & Glo_Catalogo & ")", False)

        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & VersionDestino & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then On Error Resume Next
        ' On SQL Server, TEMBCPC is added as NOT NULL with default 1, which fills existing CPC
        ' rows with 1. Elsewhere it is added as nullable with no default, so existing rows hold
        ' NULL.
        If SqlServer Then
            Sql(Arregla_Sql("ALTER TABLE CPC ADD TEMBCPC CHAR(1) NOT NULL DEFAULT '1'"), "", False, True)
        Else
            Sql(Arregla_Sql("ALTER TABLE CPC ADD TEMBCPC CHAR(1)"), "", False, True)
        End If
        ' This statement is the same for every database: NOT NULL with default S, so existing CAS
        ' rows receive S.
        Sql(Arregla_Sql("ALTER TABLE CAS ADD D347CAS CHAR(1) NOT NULL DEFAULT 'S'"), "", False, True)
        MiVersion = VersionDestino
        Sql("UPDATE VERSION SET VER = '" & VersionDestino & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & VersionDestino & " actualizada"
        Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Adds TEXWDPE and PRICPC, then makes the store and code columns of DF1 and DF2 required.
    ''' </summary>
    Public Sub Version_991_992()
        Dim VersionDestino As String

        Dim VersionSiguiente As Integer = CInt(Val(Mid(MiVersion, 3, 3)) + 1)
        VersionDestino = Mid(MiVersion, 1, 2) & Format(VersionSiguiente, "000")

        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & VersionDestino & "(" & Glo_Catalogo & ")", False)

        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & VersionDestino & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then On Error Resume Next

        Sql(Arregla_Sql("ALTER TABLE WDPE ADD TEXWDPE VARCHAR(50)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE CPC ADD PRICPC CHAR(1)"), "", False, True)
        ' Nulls are filled first because altering a column to NOT NULL fails while any row still
        ' holds NULL. Missing stores become 1 and missing codes become a dash.
        Sql("UPDATE DF1 SET ALMDF1 = 1 WHERE ALMDF1 IS NULL", "", False, True)
        Sql("UPDATE DF1 SET CODDF1 = '-' WHERE CODDF1 IS NULL", "", False, True)
        ' Runs only after the two updates above. DF2 repeats the same fill-then-alter order below.
        Sql(Arregla_Sql("ALTER TABLE DF1 ALTER COLUMN ALMDF1 INTEGER NOT NULL"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE DF1 ALTER COLUMN CODDF1 VARCHAR(15) NOT NULL"), "", False, True)
        Sql("UPDATE DF2 SET ALMDF2 = 1 WHERE ALMDF2 IS NULL", "", False, True)
        Sql("UPDATE DF2 SET CODDF2 = '-' WHERE CODDF2 IS NULL", "", False, True)
        Sql(Arregla_Sql("ALTER TABLE DF2 ALTER COLUMN ALMDF2 INTEGER NOT NULL"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE DF2 ALTER COLUMN CODDF2 VARCHAR(15) NOT NULL"), "", False, True)
        MiVersion = VersionDestino
        Sql("UPDATE VERSION SET VER = '" & VersionDestino & "'", "", False, True)

        Abriendo.Text = "Nueva versión " & VersionDestino & " actualizada"
        Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Drops a fixed list of ART columns, but only on databases other than SQL Server. On SQL
    ''' Server this step only advances the version.
    ''' </summary>
    Public Sub Version_990_991()
        Dim VersionDestino As String

        Dim VersionSiguiente As Integer = CInt(Val(Mid(MiVersion, 3, 3)) + 1)
        VersionDestino = Mid(MiVersion, 1, 2) & Format(VersionSiguiente, "000")

        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & VersionDestino & "(" & Glo_Catalogo & ")", False)

        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & VersionDestino & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then On Error Resume Next

        ' Each column is dropped by its own statement. With Iniciando7 set, a column that is
        ' already gone does not stop the remaining drops.
        If Not SqlServer Then
            Sql("ALTER TABLE ART DROP COLUMN FTECFEART", "", False, True)
            Sql("ALTER TABLE ART DROP COLUMN FTECSNART", "", False, True)
            Sql("ALTER TABLE ART DROP COLUMN PESESPOART", "", False, True)
            Sql("ALTER TABLE ART DROP COLUMN CANSPOART", "", False, True)
            Sql("ALTER TABLE ART DROP COLUMN DTECTART", "", False, True)
            Sql("ALTER TABLE ART DROP COLUMN DTECAART", "", False, True)
            Sql("ALTER TABLE ART DROP COLUMN CONSTART", "", False, True)
            Sql("ALTER TABLE ART DROP COLUMN CONSAART", "", False, True)
            Sql("ALTER TABLE ART DROP COLUMN DETIOART", "", False, True)
            Sql("ALTER TABLE ART DROP COLUMN DETIAART", "", False, True)
            Sql("ALTER TABLE ART DROP COLUMN DETIFART", "", False, True)
            Sql("ALTER TABLE ART DROP COLUMN DETIIART", "", False, True)
            Sql("ALTER TABLE ART DROP COLUMN DETIART", "", False, True)
            Sql("ALTER TABLE ART DROP COLUMN CONSOART", "", False, True)
            Sql("ALTER TABLE ART DROP COLUMN CONSIART", "", False, True)
            Sql("ALTER TABLE ART DROP COLUMN DETITART", "", False, True)
            Sql("ALTER TABLE ART DROP COLUMN CONSFART", "", False, True)
            Sql("ALTER TABLE ART DROP COLUMN DTECOART", "", False, True)
            Sql("ALTER TABLE ART DROP COLUMN DTECIART", "", False, True)
            Sql("ALTER TABLE ART DROP COLUMN DTECFART", "", False, True)
            Sql("ALTER TABLE ART DROP COLUMN IMACATART", "", False, True)
            Sql("ALTER TABLE ART DROP COLUMN DIXMASART", "", False, True)
            Sql("ALTER TABLE ART DROP COLUMN DIYMASART", "", False, True)
            Sql("ALTER TABLE ART DROP COLUMN DIZMASART", "", False, True)
            Sql("ALTER TABLE ART DROP COLUMN VOLMASART", "", False, True)
            Sql("ALTER TABLE ART DROP COLUMN DIXINNART", "", False, True)
            Sql("ALTER TABLE ART DROP COLUMN DIYINNART", "", False, True)
            Sql("ALTER TABLE ART DROP COLUMN DIZINNART", "", False, True)
            Sql("ALTER TABLE ART DROP COLUMN VOLINNART", "", False, True)
            Sql("ALTER TABLE ART DROP COLUMN WEBACTART", "", False, True)
            Sql("ALTER TABLE ART DROP COLUMN WEBCODART", "", False, True)
            Sql("ALTER TABLE ART DROP COLUMN WEBDESART", "", False, True)
            Sql("ALTER TABLE ART DROP COLUMN WEBDSSART", "", False, True)
            Sql("ALTER TABLE ART DROP COLUMN WEBDELART", "", False, True)
            Sql("ALTER TABLE ART DROP COLUMN WEBCATART", "", False, True)
            Sql("ALTER TABLE ART DROP COLUMN WEBPOSART", "", False, True)
            Sql("ALTER TABLE ART DROP COLUMN CONSART", "", False, True)
        End If
        ' Reached on both branches, so the version moves to 991 even when no column was dropped.
        MiVersion = VersionDestino
        Sql("UPDATE VERSION SET VER = '" & VersionDestino & "'", "", False, True)

        Abriendo.Text = "Nueva versión " & VersionDestino & " actualizada"
        Application.DoEvents()
    End Sub

End Class
