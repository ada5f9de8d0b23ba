' Schema upgrade steps for the database, each moving the stored version number up by one and
' applying that version's table changes. Every step reads the current number from MiVersion and
' marks VERSION.VER with an X prefix while it works. It shows progress on Abriendo and logs
' through Depura, runs its DDL through Sql (mostly wrapped in Arregla_Sql), then advances
' MiVersion and writes the plain new number back to VER. The target number comes from MiVersion,
' not from the Sub's name, so the steps must be called one per version in ascending order. Later
' steps revise earlier ones: IRIS is created, altered twice, then dropped and rebuilt, and
' ART3ARTOPE is added to OPE and then moved to ARTOPE.
Imports System.Data.OleDb
Imports MailKit.Net.Imap
Imports MailKit.Search
Imports MimeKit

Imports WinUsb_Net.Usb
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports Microsoft.Reporting.WinForms
Imports [Select].Pdf
Imports SigPlusNET
Imports System.Device.Location

Imports System.Net.Http

Partial Public Class FR_INICIO

    Inherits System.Windows.Forms.Form
    '---------------------------------------
    Public Sub Version_845_846()
        '---------------------------------------
        Dim MiVer As String
        Dim NumVer As Integer
        ' Characters 3 to 5 of MiVersion are read as a number and incremented. For example, "845"
        ' gives NumVer 846, and MiVer becomes the first two characters of MiVersion followed by
        ' "846". If those characters aren't numeric, Val yields 0 and MiVer ends in "001".
        NumVer = Val(Mid(MiVersion, 3, 3)) + 1
        MiVer = Mid(MiVersion, 1, 2) + Format(NumVer, "000")
        ' The X prefix records that an upgrade from this version has started. VER only goes back
        ' to a plain number at the final UPDATE, so if an error ends the Sub in between, the table
        ' keeps the X-marked value.
        Sql("UPDATE VERSION SET VER = 'X" + MiVersion + "'", "", False, True)
        Depura("Actualizando versión " + MiVersion + " a " + MiVer + "(" + Glo_Catalogo + ")", False)
        Abriendo.Text = "(" + Glo_Catalogo + ") Actualizando versión " + MiVersion + " a " + MiVer + ". Espere..."
        ' The wait cursor and DoEvents let the new label text paint before the database statements
        ' hold the UI thread.
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        ' Errors are skipped statement by statement only when Iniciando7 is set; a failing DDL
        ' statement then doesn't stop the step, and the version still advances. Without it, an
        ' error leaves this Sub before MiVersion is changed.
        If Iniciando7 Then On Error Resume Next

        Sql(Arregla_Sql("ALTER TABLE AEA ALTER COLUMN CANAEA DECIMAL"), "", False, True)

        ' MiVersion is advanced before VER is written, so the next step in the chain computes its
        ' target from this new value.
        MiVersion = MiVer
        Sql("UPDATE VERSION SET VER = '" + MiVer + "'", "", False, True)

        Abriendo.Text = "Nueva versión " + MiVer + " actualizada"
        Application.DoEvents()
    End Sub

    '---------------------------------------
    Public Sub Version_844_845()
        '---------------------------------------
        Dim MiVer As String
        Dim NumVer As Integer
        NumVer = Val(Mid(MiVersion, 3, 3)) + 1
        MiVer = Mid(MiVersion, 1, 2) + Format(NumVer, "000")
        Sql("UPDATE VERSION SET VER = 'X" + MiVersion + "'", "", False, True)
        Depura("Actualizando versión " + MiVersion + " a " + MiVer + "(" + Glo_Catalogo + ")", False)
        Abriendo.Text = "(" + Glo_Catalogo + ") Actualizando versión " + MiVersion + " a " + MiVer + ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then On Error Resume Next

        Sql(Arregla_Sql("ALTER TABLE CPO ADD DESCLICPO DECIMAL"), "", False, True)

        MiVersion = MiVer
        ' Writing MiVer without the X prefix is what marks this step as finished in VERSION.
        Sql("UPDATE VERSION SET VER = '" + MiVer + "'", "", False, True)

        Abriendo.Text = "Nueva versión " + MiVer + " actualizada"
        Application.DoEvents()
    End Sub

    '---------------------------------------
    Public Sub Version_843_844()
        '---------------------------------------
        Dim MiVer As String
        Dim NumVer As Integer
        NumVer = Val(Mid(MiVersion, 3, 3)) + 1
        MiVer = Mid(MiVersion, 1, 2) + Format(NumVer, "000")
        Sql("UPDATE VERSION SET VER = 'X" + MiVersion + "'", "", False, True)
        Depura("Actualizando versión " + MiVersion + " a " + MiVer + "(" + Glo_Catalogo + ")", False)
        Abriendo.Text = "(" + Glo_Catalogo + ") Actualizando versión " + MiVersion + " a " + MiVer + ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then On Error Resume Next

        ' MESACAC is three characters wide, the same width as CODMESA in the MESA table created by
        ' Version_842_843, so it can hold any MESA code.
        Sql(Arregla_Sql("ALTER TABLE CAC ADD MESACAC VARCHAR(3)"), "", False, True)

        ' Adds a TPV-category parameter row with an empty value for user XTODOS. This statement
        ' goes to Sql directly, without Arregla_Sql.
        Sql("INSERT INTO PAR ( USUPAR, CODPAR, NOMPAR, VALPAR, CATPAR ) VALUES ( 'XTODOS', 'TPVTACSIS','TPV Táctil por (E)empleados o (M)mesas','','TPV')", "", False, True)

        MiVersion = MiVer
        Sql("UPDATE VERSION SET VER = '" + MiVer + "'", "", False, True)

        Abriendo.Text = "Nueva versión " + MiVer + " actualizada"
        Application.DoEvents()
    End Sub

    '---------------------------------------
    Public Sub Version_842_843()
        '---------------------------------------
        Dim MiVer As String
        Dim NumVer As Integer
        NumVer = Val(Mid(MiVersion, 3, 3)) + 1
        MiVer = Mid(MiVersion, 1, 2) + Format(NumVer, "000")
        Sql("UPDATE VERSION SET VER = 'X" + MiVersion + "'", "", False, True)
        Depura("Actualizando versión " + MiVersion + " a " + MiVer + "(" + Glo_Catalogo + ")", False)
        Abriendo.Text = "(" + Glo_Catalogo + ") Actualizando versión " + MiVersion + " a " + MiVer + ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then On Error Resume Next

        ' MESA is created without a key; the branch below adds one-row-per-CODMESA uniqueness in
        ' the form each engine accepts.
        Sql(Arregla_Sql("CREATE TABLE MESA ( CODMESA VARCHAR(3) NOT NULL ,  TXTMESA VARCHAR(20),  POXMESA INTEGER,  POYMESA INTEGER,  TAXMESA INTEGER,  TAYMESA INTEGER,  FNOMESA VARCHAR(20),  FTAMESA INTEGER,  FTIMESA CHAR(1),  COLMESA VARCHAR(3),  COFMESA VARCHAR(3),  DESMESA MEMO ) "), "", False, True)
        ' Both branches use the name I_MESA and are chosen by SqlServer rather than passed through
        ' Arregla_Sql: a clustered primary key on SQL Server, a unique index otherwise.
        If SqlServer Then
            Sql("ALTER TABLE [MESA] WITH NOCHECK ADD CONSTRAINT [I_MESA] PRIMARY KEY CLUSTERED ([CODMESA]) ON [PRIMARY]", "", False, True)
        Else
            Sql("CREATE UNIQUE INDEX [I_MESA] ON [MESA]([CODMESA])", "", False, True)
        End If

        MiVersion = MiVer
        Sql("UPDATE VERSION SET VER = '" + MiVer + "'", "", False, True)

        Abriendo.Text = "Nueva versión " + MiVer + " actualizada"
        Application.DoEvents()
    End Sub

    '---------------------------------------
    Public Sub Version_841_842()
        '---------------------------------------
        Dim MiVer As String
        Dim NumVer As Integer
        NumVer = Val(Mid(MiVersion, 3, 3)) + 1
        MiVer = Mid(MiVersion, 1, 2) + Format(NumVer, "000")
        Sql("UPDATE VERSION SET VER = 'X" + MiVersion + "'", "", False, True)
        Depura("Actualizando versión " + MiVersion + " a " + MiVer + "(" + Glo_Catalogo + ")", False)
        Abriendo.Text = "(" + Glo_Catalogo + ") Actualizando versión " + MiVersion + " a " + MiVer + ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then On Error Resume Next

        ' Dropping IRIS discards the table built by Version_838_839 through Version_840_841,
        ' including any rows it holds. This lets the CREATE below succeed and the key change.
        Sql("DROP TABLE IRIS", "", False, True)

        ' The rebuilt IRIS has TIPIRIS NOT NULL and DESIRIS at 100 characters, matching the two
        ' previous steps. The key becomes the pair (CODIRIS, TIPIRIS), so one CODIRIS can appear
        ' once for each TIPIRIS value.
        Sql(Arregla_Sql("CREATE TABLE IRIS ( CODIRIS VARCHAR(3) NOT NULL ,  TIPIRIS CHAR(1) NOT NULL ,  DESIRIS VARCHAR(100),  OBSIRIS MEMO ) "), "", False, True)
        ' Same engine split as for MESA, now over two columns; the index name I_IRIS is reused
        ' because the old table and its key went with the DROP.
        If SqlServer Then
            Sql("ALTER TABLE [IRIS] WITH NOCHECK ADD CONSTRAINT [I_IRIS] PRIMARY KEY CLUSTERED ([CODIRIS],[TIPIRIS]) ON [PRIMARY]", "", False, True)
        Else
            Sql("CREATE UNIQUE INDEX [I_IRIS] ON [IRIS]([CODIRIS],[TIPIRIS])", "", False, True)
        End If

        MiVersion = MiVer
        Sql("UPDATE VERSION SET VER = '" + MiVer + "'", "", False, True)

        Abriendo.Text = "Nueva versión " + MiVer + " actualizada"
        Application.DoEvents()
    End Sub

    '---------------------------------------
    Public Sub Version_840_841()
        '---------------------------------------
        Dim MiVer As String
        Dim NumVer As Integer
        NumVer = Val(Mid(MiVersion, 3, 3)) + 1
        MiVer = Mid(MiVersion, 1, 2) + Format(NumVer, "000")
        Sql("UPDATE VERSION SET VER = 'X" + MiVersion + "'", "", False, True)
        Depura("Actualizando versión " + MiVersion + " a " + MiVer + "(" + Glo_Catalogo + ")", False)
        Abriendo.Text = "(" + Glo_Catalogo + ") Actualizando versión " + MiVersion + " a " + MiVer + ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then On Error Resume Next

        ' Widens DESIRIS from the 50 characters it was given in Version_838_839 to 100.
        Sql(Arregla_Sql("ALTER TABLE IRIS ALTER COLUMN DESIRIS VARCHAR(100)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE SUB ADD FABSUB VARCHAR(5)"), "", False, True)

        MiVersion = MiVer
        Sql("UPDATE VERSION SET VER = '" + MiVer + "'", "", False, True)

        Abriendo.Text = "Nueva versión " + MiVer + " actualizada"
        Application.DoEvents()
    End Sub

    '---------------------------------------
    Public Sub Version_839_840()
        '---------------------------------------
        Dim MiVer As String
        Dim NumVer As Integer
        NumVer = Val(Mid(MiVersion, 3, 3)) + 1
        MiVer = Mid(MiVersion, 1, 2) + Format(NumVer, "000")
        Sql("UPDATE VERSION SET VER = 'X" + MiVersion + "'", "", False, True)
        Depura("Actualizando versión " + MiVersion + " a " + MiVer + "(" + Glo_Catalogo + ")", False)
        Abriendo.Text = "(" + Glo_Catalogo + ") Actualizando versión " + MiVersion + " a " + MiVer + ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then On Error Resume Next

        ' TIPIRIS is added as a nullable column outside the key here; Version_841_842 later
        ' rebuilds IRIS with it NOT NULL and part of the key.
        Sql(Arregla_Sql("ALTER TABLE IRIS ADD TIPIRIS CHAR(1)"), "", False, True)

        MiVersion = MiVer
        Sql("UPDATE VERSION SET VER = '" + MiVer + "'", "", False, True)

        Abriendo.Text = "Nueva versión " + MiVer + " actualizada"
        Application.DoEvents()
    End Sub

    '---------------------------------------
    Public Sub Version_838_839()
        '---------------------------------------
        Dim MiVer As String
        Dim NumVer As Integer
        NumVer = Val(Mid(MiVersion, 3, 3)) + 1
        MiVer = Mid(MiVersion, 1, 2) + Format(NumVer, "000")
        Sql("UPDATE VERSION SET VER = 'X" + MiVersion + "'", "", False, True)
        Depura("Actualizando versión " + MiVersion + " a " + MiVer + "(" + Glo_Catalogo + ")", False)
        Abriendo.Text = "(" + Glo_Catalogo + ") Actualizando versión " + MiVersion + " a " + MiVer + ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then On Error Resume Next

        ' First creation of IRIS, keyed on CODIRIS alone. Unlike Version_841_842, no DROP comes
        ' before it, so an existing IRIS isn't replaced by this statement.
        Sql(Arregla_Sql("CREATE TABLE IRIS ( CODIRIS VARCHAR(3) NOT NULL ,  DESIRIS VARCHAR(50),  OBSIRIS MEMO ) "), "", False, True)
        If SqlServer Then
            Sql("ALTER TABLE [IRIS] WITH NOCHECK ADD CONSTRAINT [I_IRIS] PRIMARY KEY CLUSTERED ([CODIRIS]) ON [PRIMARY]", "", False, True)
        Else
            Sql("CREATE UNIQUE INDEX [I_IRIS] ON [IRIS]([CODIRIS])", "", False, True)
        End If

        MiVersion = MiVer
        Sql("UPDATE VERSION SET VER = '" + MiVer + "'", "", False, True)

        Abriendo.Text = "Nueva versión " + MiVer + " actualizada"
        Application.DoEvents()
    End Sub

    '---------------------------------------
    Public Sub Version_837_838()
        '---------------------------------------
        Dim MiVer As String
        Dim NumVer As Integer
        NumVer = Val(Mid(MiVersion, 3, 3)) + 1
        MiVer = Mid(MiVersion, 1, 2) + Format(NumVer, "000")
        Sql("UPDATE VERSION SET VER = 'X" + MiVersion + "'", "", False, True)
        Depura("Actualizando versión " + MiVersion + " a " + MiVer + "(" + Glo_Catalogo + ")", False)
        Abriendo.Text = "(" + Glo_Catalogo + ") Actualizando versión " + MiVersion + " a " + MiVer + ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then On Error Resume Next

        ' Widens CLACOB and CLAPAG to 35 characters, the same width Version_833_834 gave CLACO1
        ' and CLAPA1.
        Sql(Arregla_Sql("ALTER TABLE COB ALTER COLUMN CLACOB VARCHAR(35)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE PAG ALTER COLUMN CLAPAG VARCHAR(35)"), "", False, True)

        MiVersion = MiVer
        Sql("UPDATE VERSION SET VER = '" + MiVer + "'", "", False, True)

        Abriendo.Text = "Nueva versión " + MiVer + " actualizada"
        Application.DoEvents()
    End Sub

    '---------------------------------------
    Public Sub Version_836_837()
        '---------------------------------------
        Dim MiVer As String
        Dim NumVer As Integer
        NumVer = Val(Mid(MiVersion, 3, 3)) + 1
        MiVer = Mid(MiVersion, 1, 2) + Format(NumVer, "000")
        Sql("UPDATE VERSION SET VER = 'X" + MiVersion + "'", "", False, True)
        Depura("Actualizando versión " + MiVersion + " a " + MiVer + "(" + Glo_Catalogo + ")", False)
        Abriendo.Text = "(" + Glo_Catalogo + ") Actualizando versión " + MiVersion + " a " + MiVer + ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then On Error Resume Next

        ' ART3ARTOPE moves from OPE, where Version_835_836 added it, to ARTOPE. The column is
        ' added to ARTOPE before it is dropped from OPE, and the drop removes any values stored
        ' there without copying them.
        Sql(Arregla_Sql("ALTER TABLE ARTOPE ADD ART3ARTOPE CHAR(15)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE OPE DROP COLUMN ART3ARTOPE"), "", False, True)
        ' Comprobaciones_V8 runs after the schema changes and before the new version is written.
        ' When Iniciando7 is set, an error thrown from it is also skipped here and the version
        ' still advances.
        Comprobaciones_V8()

        MiVersion = MiVer
        Sql("UPDATE VERSION SET VER = '" + MiVer + "'", "", False, True)

        Abriendo.Text = "Nueva versión " + MiVer + " actualizada"
        Application.DoEvents()
    End Sub

    '---------------------------------------
    Public Sub Version_835_836()
        '---------------------------------------
        Dim MiVer As String
        Dim NumVer As Integer
        NumVer = Val(Mid(MiVersion, 3, 3)) + 1
        MiVer = Mid(MiVersion, 1, 2) + Format(NumVer, "000")
        Sql("UPDATE VERSION SET VER = 'X" + MiVersion + "'", "", False, True)
        Depura("Actualizando versión " + MiVersion + " a " + MiVer + "(" + Glo_Catalogo + ")", False)
        Abriendo.Text = "(" + Glo_Catalogo + ") Actualizando versión " + MiVersion + " a " + MiVer + ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then On Error Resume Next

        Sql(Arregla_Sql("ALTER TABLE OPEC ADD ART3OPEC CHAR(15)"), "", False, True)
        ' This OPE column is removed again by Version_836_837, so a database that runs both steps
        ' ends with ART3ARTOPE only on ARTOPE.
        Sql(Arregla_Sql("ALTER TABLE OPE ADD ART3ARTOPE CHAR(15)"), "", False, True)

        MiVersion = MiVer
        Sql("UPDATE VERSION SET VER = '" + MiVer + "'", "", False, True)

        Abriendo.Text = "Nueva versión " + MiVer + " actualizada"
        Application.DoEvents()
    End Sub

    '---------------------------------------
    Public Sub Version_834_835()
        '---------------------------------------
        Dim MiVer As String
        Dim NumVer As Integer
        NumVer = Val(Mid(MiVersion, 3, 3)) + 1
        MiVer = Mid(MiVersion, 1, 2) + Format(NumVer, "000")
        Sql("UPDATE VERSION SET VER = 'X" + MiVersion + "'", "", False, True)
        Depura("Actualizando versión " + MiVersion + " a " + MiVer + "(" + Glo_Catalogo + ")", False)
        Abriendo.Text = "(" + Glo_Catalogo + ") Actualizando versión " + MiVersion + " a " + MiVer + ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then On Error Resume Next

        ' The two columns are added only when Se_Sustituye_Tabla("ART") returns False. Otherwise
        ' ART is left unchanged, yet the version still advances to the next number.
        If Not Se_Sustituye_Tabla("ART") Then
            Sql(Arregla_Sql("ALTER TABLE ART ADD WEBCATART VARCHAR(30)"), "", False, True)
            Sql(Arregla_Sql("ALTER TABLE ART ADD WEBPOSART VARCHAR(30)"), "", False, True)
        End If

        MiVersion = MiVer
        Sql("UPDATE VERSION SET VER = '" + MiVer + "'", "", False, True)

        Abriendo.Text = "Nueva versión " + MiVer + " actualizada"
        Application.DoEvents()
    End Sub

    '---------------------------------------
    Public Sub Version_833_834()
        '---------------------------------------
        Dim MiVer As String
        Dim NumVer As Integer
        ' Format pads to at least three digits but never truncates: 999 + 1 gives "1000", which
        ' makes MiVer one character longer than MiVersion.
        NumVer = Val(Mid(MiVersion, 3, 3)) + 1
        MiVer = Mid(MiVersion, 1, 2) + Format(NumVer, "000")
        Sql("UPDATE VERSION SET VER = 'X" + MiVersion + "'", "", False, True)
        Depura("Actualizando versión " + MiVersion + " a " + MiVer + "(" + Glo_Catalogo + ")", False)
        Abriendo.Text = "(" + Glo_Catalogo + ") Actualizando versión " + MiVersion + " a " + MiVer + ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then On Error Resume Next

        Sql(Arregla_Sql("ALTER TABLE CO1 ALTER COLUMN CLACO1 VARCHAR(35)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE PA1 ALTER COLUMN CLAPA1 VARCHAR(35)"), "", False, True)
        ' BASTC1 is added as a single-character column with no default, so existing TC1 rows hold
        ' NULL in it.
        Sql(Arregla_Sql("ALTER TABLE TC1 ADD BASTC1 CHAR(1)"), "", False, True)

        MiVersion = MiVer
        Sql("UPDATE VERSION SET VER = '" + MiVer + "'", "", False, True)

        Abriendo.Text = "Nueva versión " + MiVer + " actualizada"
        Application.DoEvents()
    End Sub

    End Class
