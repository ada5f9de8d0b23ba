' Moves the database schema forward one version per method, each Version_ routine adding or
' changing columns and tables and then recording the new number. Every method has the same frame:
' it derives the next version from the form-level MiVersion, writes an X-prefixed marker into
' VERSION, shows progress in Abriendo, runs its statements through Sql (mostly after Arregla_Sql),
' then stores the new number both in MiVersion and in VERSION. Each method adds one to whatever
' MiVersion currently holds and never checks that it matches its own name, so the methods must be
' called in ascending order for each one's changes to be recorded under the right version. Several
' steps branch on SqlServer or Se_Sustituye_Tabla, so the same step can issue different statements
' per engine or skip a table.
Imports System.Data.SqlClient
Imports CrystalDecisions.CrystalReports.Engine
Imports System.Drawing.Printing
Imports System.Management
Imports System.Math
Imports Prinerex.Datos
Imports Prinerex.General
Partial Public Class FR_INICIO
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Adds ten columns to CFA: nine VARCHAR(20) columns and one TEXT column, CERTIFCFA.
    ''' </summary>
    Public Sub Version_1017_1018()
        Dim Avisar As Boolean
        Dim MiVersion_Nueva As String
        ' Characters 3 to 6 of MiVersion hold the number, for example a value ending in 1017 gives
        ' Val("1017") + 1 = 1018. The first two characters are kept and the number is padded to
        ' four digits, so 1009 + 1 becomes "1010". Format does not truncate, so 9999 would become
        ' the five-digit "10000".
        Dim Version As Integer = Val(Mid(MiVersion, 3, 4)) + 1
        Dim Orden As String
        'Estructuras de tablas
        MiVersion_Nueva = Mid(MiVersion, 1, 2) & Format(Version, "0000")
        ' The stored version keeps this X prefix until the final UPDATE overwrites it, so a step
        ' that stops part way leaves a value that matches neither the old nor the new version.
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & MiVersion_Nueva & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiVersion_Nueva & ". Espere..."
        ' The wait cursor and DoEvents let the progress text repaint before the slower ALTER
        ' statements run on the UI thread.
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        ' Only when Iniciando7 is set, an error raised by any later statement in this method is
        ' skipped and the next statement runs. For example, an ALTER that fails because the column
        ' is already there then does not stop the rest or the version update.
        If Iniciando7 Then On Error Resume Next

        '11-06-2021
        Orden = "ALTER TABLE CFA ADD REGTRACFA VARCHAR(20)" : Orden = Arregla_Sql(Orden) : Sql(Orden, "", False, True)
        Orden = "ALTER TABLE CFA ADD PARMATCFA VARCHAR(20)" : Orden = Arregla_Sql(Orden) : Sql(Orden, "", False, True)
        Orden = "ALTER TABLE CFA ADD MAPCFA VARCHAR(20)" : Orden = Arregla_Sql(Orden) : Sql(Orden, "", False, True)
        ' CERTIFCFA is declared TEXT and is not length-limited like the VARCHAR(20) columns around
        ' it.
        Orden = "ALTER TABLE CFA ADD CERTIFCFA TEXT" : Orden = Arregla_Sql(Orden) : Sql(Orden, "", False, True)
        Orden = "ALTER TABLE CFA ADD ACTADOCFA VARCHAR(20)" : Orden = Arregla_Sql(Orden) : Sql(Orden, "", False, True)
        Orden = "ALTER TABLE CFA ADD CERTDOCFA VARCHAR(20)" : Orden = Arregla_Sql(Orden) : Sql(Orden, "", False, True)
        Orden = "ALTER TABLE CFA ADD OLECFA VARCHAR(20)" : Orden = Arregla_Sql(Orden) : Sql(Orden, "", False, True)
        Orden = "ALTER TABLE CFA ADD LINOLECFA VARCHAR(20)" : Orden = Arregla_Sql(Orden) : Sql(Orden, "", False, True)
        Orden = "ALTER TABLE CFA ADD PALMCFA VARCHAR(20)" : Orden = Arregla_Sql(Orden) : Sql(Orden, "", False, True)
        Orden = "ALTER TABLE CFA ADD ESTECFA VARCHAR(20)" : Orden = Arregla_Sql(Orden) : Sql(Orden, "", False, True)

        ' MiVersion is updated before the database row, so the next Version_ method called derives
        ' its own target from this new value.
        MiVersion = MiVersion_Nueva
        ' Overwrites the X-marked value with the new number. This happens even if some earlier
        ' statements failed under Resume Next.
        Sql("UPDATE VERSION SET VER = '" & MiVersion_Nueva & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & MiVersion_Nueva & " actualizada"
        Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Adds three image-label columns to ART, but only on SQL Server. On other engines this step
    ''' changes nothing except the version number.
    ''' </summary>
    Public Sub Version_1016_1017()
        Dim Avisar As Boolean
        Dim MiVersion_Nueva As String
        Dim Version As Integer = Val(Mid(MiVersion, 3, 4)) + 1
        Dim Orden As String
        'Estructuras de tablas
        MiVersion_Nueva = Mid(MiVersion, 1, 2) & Format(Version, "0000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & MiVersion_Nueva & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiVersion_Nueva & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next

        '01-03-2021
        If SqlServer Then
            ' When Se_Sustituye_Tabla returns True for ART, the three ALTERs are skipped and the
            ' version still advances.
            If Not Se_Sustituye_Tabla("ART") Then
                Orden = "ALTER TABLE ART ADD IMAETI1ART VARCHAR(10)" : Orden = Arregla_Sql(Orden) : Sql(Orden, "", False, True)
                Orden = "ALTER TABLE ART ADD IMAETI2ART VARCHAR(10)" : Orden = Arregla_Sql(Orden) : Sql(Orden, "", False, True)
                Orden = "ALTER TABLE ART ADD IMAETI3ART VARCHAR(10)" : Orden = Arregla_Sql(Orden) : Sql(Orden, "", False, True)
            End If
        End If

        MiVersion = MiVersion_Nueva
        Sql("UPDATE VERSION SET VER = '" & MiVersion_Nueva & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & MiVersion_Nueva & " actualizada"
        Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Adds five columns to AGV: three single-character flags and two MEMO text columns.
    ''' </summary>
    Public Sub Version_1015_1016()
        Dim Avisar As Boolean
        Dim MiVersion_Nueva As String
        Dim Version As Integer = Val(Mid(MiVersion, 3, 4)) + 1
        Dim Orden As String
        'Estructuras de tablas
        MiVersion_Nueva = Mid(MiVersion, 1, 2) & Format(Version, "0000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & MiVersion_Nueva & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiVersion_Nueva & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next

        Orden = "ALTER TABLE AGV ADD TARAGV CHAR(1)" : Orden = Arregla_Sql(Orden) : Sql(Orden, "", False, True)
        Orden = "ALTER TABLE AGV ADD CONSAGV CHAR(1)" : Orden = Arregla_Sql(Orden) : Sql(Orden, "", False, True)
        Orden = "ALTER TABLE AGV ADD TXT1AGV MEMO" : Orden = Arregla_Sql(Orden) : Sql(Orden, "", False, True)
        Orden = "ALTER TABLE AGV ADD TXT2AGV MEMO" : Orden = Arregla_Sql(Orden) : Sql(Orden, "", False, True)
        Orden = "ALTER TABLE AGV ADD COMERAGV CHAR(1)" : Orden = Arregla_Sql(Orden) : Sql(Orden, "", False, True)

        MiVersion = MiVersion_Nueva
        Sql("UPDATE VERSION SET VER = '" & MiVersion_Nueva & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & MiVersion_Nueva & " actualizada"
        Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Adds three MEMO columns to CAC and makes no other schema change.
    ''' </summary>
    Public Sub Version_1014_1015()
        Dim Avisar As Boolean
        Dim MiVersion_Nueva As String
        Dim Version As Integer = Val(Mid(MiVersion, 3, 4)) + 1
        Dim Orden As String
        'Estructuras de tablas
        MiVersion_Nueva = Mid(MiVersion, 1, 2) & Format(Version, "0000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & MiVersion_Nueva & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiVersion_Nueva & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next

        ' The statement text goes through Arregla_Sql before execution, as in the other ADD
        ' statements, so the MEMO type is not sent to Sql unchanged.
        Orden = "ALTER TABLE CAC ADD FIRMA1CAC MEMO" : Orden = Arregla_Sql(Orden) : Sql(Orden, "", False, True)
        Orden = "ALTER TABLE CAC ADD FIRMA2CAC MEMO" : Orden = Arregla_Sql(Orden) : Sql(Orden, "", False, True)
        Orden = "ALTER TABLE CAC ADD FIRMA3CAC MEMO" : Orden = Arregla_Sql(Orden) : Sql(Orden, "", False, True)

        MiVersion = MiVersion_Nueva
        Sql("UPDATE VERSION SET VER = '" & MiVersion_Nueva & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & MiVersion_Nueva & " actualizada"
        Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Rebuilds TAR from scratch instead of altering it, so any rows it held before this step are
    ''' lost.
    ''' </summary>
    Public Sub Version_1013_1014()
        Dim Avisar As Boolean
        Dim MiVersion_Nueva As String
        Dim Version As Integer = Val(Mid(MiVersion, 3, 4)) + 1
        Dim Orden As String
        'Estructuras de tablas
        MiVersion_Nueva = Mid(MiVersion, 1, 2) & Format(Version, "0000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & MiVersion_Nueva & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiVersion_Nueva & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next

        ' DROP runs before CREATE so the CREATE does not meet an existing table. If TAR does not
        ' exist yet, the DROP fails, and it is skipped only when Iniciando7 enabled Resume Next.
        Sql(Arregla_Sql("DROP TABLE TAR"), "", False, True)
        ' On SQL Server the CREATE uses ACCTAR VARCHAR(1000), the same width that Version_1007_1008
        ' gives it. Other engines keep CHAR(250), as their text columns take no more than 255.
        Orden = "CREATE TABLE TAR ( CODTAR VARCHAR(30) NOT NULL, " & " FECTAR DATE NOT NULL, " & " HORTAR DECIMAL NOT NULL, " & " USUTAR CHAR(10) NOT NULL, " & " ESTTAR CHAR(1) NOT NULL DEFAULT 'P', " & " ACCTAR VARCHAR(1000) )  "
        ' Replace swaps the exact text "VARCHAR(1000)", so editing that width in the CREATE string
        ' above without updating this literal would send VARCHAR to the other engines too.
        If Not SqlServer Then Orden = Replace(Orden, "VARCHAR(1000)", "CHAR(250)")
        Orden = Arregla_Sql(Orden) : Sql(Orden, "", False, True)
        If SqlServer Then
            ' On SQL Server CODTAR becomes the clustered primary key, which makes a duplicate
            ' CODTAR fail on insert. WITH NOCHECK does not validate rows, and the table is empty
            ' here anyway.
            Sql("ALTER TABLE [TAR] WITH NOCHECK ADD CONSTRAINT [I_TAR] PRIMARY KEY CLUSTERED ([CODTAR]) ON [PRIMARY]", "", False, True)
        Else
            ' Other engines get a unique index with the same name I_TAR, so CODTAR is unique on
            ' every engine even though only SQL Server has a primary key.
            Sql("CREATE UNIQUE INDEX [I_TAR] ON [TAR]([CODTAR])", "", False, True)
        End If
        ' The non-unique index on ESTTAR is created on every engine. New rows default ESTTAR to
        ' 'P'.
        Sql("CREATE INDEX [I_TAR_EST] ON [TAR]([ESTTAR])", "", False, True)

        MiVersion = MiVersion_Nueva
        Sql("UPDATE VERSION SET VER = '" & MiVersion_Nueva & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & MiVersion_Nueva & " actualizada"
        Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Adds company and cost columns to HCLI and HPRO, widens four existing columns in TVP and CFA,
    ''' and adds DIASTX columns to ARA and PRO.
    ''' </summary>
    Public Sub Version_1012_1013()
        Dim Avisar As Boolean
        Dim MiVersion_Nueva As String
        Dim Version As Integer = Val(Mid(MiVersion, 3, 4)) + 1
        Dim Orden As String
        'Estructuras de tablas
        MiVersion_Nueva = Mid(MiVersion, 1, 2) & Format(Version, "0000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & MiVersion_Nueva & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiVersion_Nueva & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next

        '16./09/2020
        Sql(Arregla_Sql("ALTER TABLE HCLI ADD EMPHCLI CHAR(10)"), "", False, True)
        ' DECIMAL is given with no precision or scale, so each engine applies its own default.
        Sql(Arregla_Sql("ALTER TABLE HCLI ADD COSHCLI DECIMAL"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE HPRO ADD EMPHPRO CHAR(10)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE HPRO ADD COSHPRO DECIMAL"), "", False, True)

        '07-07-2020
        Sql(Arregla_Sql("ALTER TABLE TVP ALTER COLUMN LT1TVP VARCHAR(20)"), "", False, True)
        ' ALTER COLUMN changes the type of an existing column. If a column does not exist, the
        ' statement fails and is skipped only under Resume Next.
        Sql(Arregla_Sql("ALTER TABLE TVP ALTER COLUMN LT2TVP VARCHAR(20)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE TVP ALTER COLUMN LT3TVP VARCHAR(20)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE CFA ALTER COLUMN CERTCFA VARCHAR(30)"), "", False, True)

        ' The ARA and PRO additions are each skipped on their own when Se_Sustituye_Tabla returns
        ' True for that table.
        If Not Se_Sustituye_Tabla("ARA") Then Sql(Arregla_Sql("ALTER TABLE ARA ADD DIASTXARA DECIMAL"), "", False, True)
        If Not Se_Sustituye_Tabla("PRO") Then Sql(Arregla_Sql("ALTER TABLE PRO ADD DIASTXPRO DECIMAL"), "", False, True)

        MiVersion = MiVersion_Nueva
        Sql("UPDATE VERSION SET VER = '" & MiVersion_Nueva & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & MiVersion_Nueva & " actualizada"
        Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Adds three origin-document columns to TVP and CENTDIP to DIP.
    ''' </summary>
    Public Sub Version_1011_1012()
        Dim Avisar As Boolean
        Dim MiVersion_Nueva As String
        Dim Version As Integer = Val(Mid(MiVersion, 3, 4)) + 1
        Dim Orden As String
        'Estructuras de tablas
        MiVersion_Nueva = Mid(MiVersion, 1, 2) & Format(Version, "0000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & MiVersion_Nueva & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiVersion_Nueva & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next

        '01/09/2020
        Orden = "ALTER TABLE TVP ADD DOCORITVP CHAR(3) NOT NULL DEFAULT ''" : Orden = Arregla_Sql(Orden) : Sql(Orden, "", False, True)
        ' NOT NULL with a DEFAULT lets the column be added to a table that already has rows,
        ' because those rows are filled with '' here and 0 for NUMORITVP.
        Orden = "ALTER TABLE TVP ADD TIPORITVP CHAR(1) NOT NULL DEFAULT ''" : Orden = Arregla_Sql(Orden) : Sql(Orden, "", False, True)
        Orden = "ALTER TABLE TVP ADD NUMORITVP INT NOT NULL DEFAULT 0" : Orden = Arregla_Sql(Orden) : Sql(Orden, "", False, True)
        ' CENTDIP is nullable, so existing DIP rows get NULL.
        Sql(Arregla_Sql("ALTER TABLE DIP ADD CENTDIP VARCHAR(10)"), "", False, True)

        MiVersion = MiVersion_Nueva
        Sql("UPDATE VERSION SET VER = '" & MiVersion_Nueva & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & MiVersion_Nueva & " actualizada"
        Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Adds two INTEGER columns to DPC.
    ''' </summary>
    Public Sub Version_1010_1011()
        Dim Avisar As Boolean
        Dim MiVersion_Nueva As String
        Dim Version As Integer = Val(Mid(MiVersion, 3, 4)) + 1
        Dim Orden As String
        'Estructuras de tablas
        MiVersion_Nueva = Mid(MiVersion, 1, 2) & Format(Version, "0000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & MiVersion_Nueva & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiVersion_Nueva & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next

        ' These two statements go to Sql as written, without the Arregla_Sql pass the other steps
        ' apply.
        Sql("ALTER TABLE DPC ADD NCAJDPC INTEGER", "", False, True)
        Sql("ALTER TABLE DPC ADD NPALDPC INTEGER", "", False, True)

        MiVersion = MiVersion_Nueva
        Sql("UPDATE VERSION SET VER = '" & MiVersion_Nueva & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & MiVersion_Nueva & " actualizada"
        Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Adds A_ENV2DAC to DAC and calls Version8.Views, but only on databases whose DAC already has
    ''' the column A_TARADAC.
    ''' </summary>
    Public Sub Version_1009_1010()
        Dim Avisar As Boolean
        Dim MiVersion_Nueva As String
        Dim Version As Integer = Val(Mid(MiVersion, 3, 4)) + 1
        Dim Orden As String
        'Estructuras de tablas
        MiVersion_Nueva = Mid(MiVersion, 1, 2) & Format(Version, "0000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & MiVersion_Nueva & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiVersion_Nueva & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next

        ' Inside this method, Oconx must be declared after On Error is set. If Sel fails under
        ' Resume Next, Oconx stays Nothing and the next line errors and is skipped too.
        Dim Oconx As Data.DataSet
        ' WHERE 1=0 returns no rows but still fills the table's column list, which is enough to
        ' test for a column by name.
        Oconx = Sel("SELECT * FROM DAC WHERE 1=0", "", "", False, False, "", "", False)
        ' IndexOf returns -1 when A_TARADAC is missing. In that case neither the ALTER nor
        ' Version8.Views runs, and the version still advances.
        If Oconx.Tables(0).Columns.IndexOf("A_TARADAC") <> -1 Then
            Orden = "ALTER TABLE DAC ADD A_ENV2DAC VARCHAR(5)" : Sql(Arregla_Sql(Orden), "", False, True)
            ' Views runs right after the new column is added, so whatever it builds can see
            ' A_ENV2DAC.
            Version8.Views()
        End If

        MiVersion = MiVersion_Nueva
        Sql("UPDATE VERSION SET VER = '" & MiVersion_Nueva & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & MiVersion_Nueva & " actualizada"
        Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Adds OPETLV to TLV as a required integer.
    ''' </summary>
    Public Sub Version_1008_1009()
        Dim Avisar As Boolean
        Dim MiVersion_Nueva As String
        Dim Version As Integer = Val(Mid(MiVersion, 3, 4)) + 1
        Dim Orden As String
        'Estructuras de tablas
        MiVersion_Nueva = Mid(MiVersion, 1, 2) & Format(Version, "0000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & MiVersion_Nueva & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiVersion_Nueva & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next

        ' Sent without Arregla_Sql. DEFAULT 0 fills existing TLV rows so the NOT NULL constraint
        ' can be met.
        Sql("ALTER TABLE TLV ADD OPETLV INTEGER NOT NULL DEFAULT 0", "", False, True)

        '31/08/2020
        MiVersion = MiVersion_Nueva
        Sql("UPDATE VERSION SET VER = '" & MiVersion_Nueva & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & MiVersion_Nueva & " actualizada"
        Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Widens ACCTAR in TAR to VARCHAR(1000) and makes no other change.
    ''' </summary>
    Public Sub Version_1007_1008()
        Dim Avisar As Boolean
        Dim MiVersion_Nueva As String
        ' The version arithmetic is the same as in every step: the last four characters of
        ' MiVersion are incremented and re-padded.
        Dim Version As Integer = Val(Mid(MiVersion, 3, 4)) + 1
        Dim Orden As String
        'Estructuras de tablas
        MiVersion_Nueva = Mid(MiVersion, 1, 2) & Format(Version, "0000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & MiVersion_Nueva & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiVersion_Nueva & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next

        ' On SQL Server, Version_1013_1014 later drops TAR and recreates ACCTAR with this same width.
        Sql("ALTER TABLE TAR ALTER COLUMN ACCTAR VARCHAR(1000)", "", False, True)

        '03/03/2020
        MiVersion = MiVersion_Nueva
        Sql("UPDATE VERSION SET VER = '" & MiVersion_Nueva & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & MiVersion_Nueva & " actualizada"
        Application.DoEvents()
    End Sub
End Class
