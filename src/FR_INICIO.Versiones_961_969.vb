' Brings a database schema forward one version at a time, from 961 up to 969, with each public Sub
' handling one step. Every step follows the same pattern: it derives the next version string from
' the shared MiVersion field and stores an X-prefixed marker in the VERSION table. It then shows
' progress on the Abriendo label, runs its ALTER/CREATE statements, assigns MiVersion and writes
' the new number back. Each step computes its target from MiVersion rather than from its own name,
' so the steps must run in ascending order, each starting where the previous one left MiVersion.
' Most DDL goes through Arregla_Sql before Sql, while index, constraint and DROP COLUMN statements
' are sent as written, some of them chosen by the SqlServer flag.
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.[Shared]
Partial Public Class FR_INICIO
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Adds text and 80-character columns to ART, skipped when Se_Sustituye_Tabla("ART") returns
    ''' True. It also adds six 65-character label columns to ETIEAN unconditionally.
    ''' </summary>
    Public Sub Version_968_969()

        Dim Nueva_Version As String
        ' The digits at positions 3 to 5 are the step counter. For a MiVersion of "09968", Mid
        ' gives "968", Val makes 968, plus one is 969, and the next line rebuilds "09" & "969" =
        ' "09969". Format "000" keeps three digits for small counts (5 becomes "005"), but a count
        ' past 999 yields four.
        Dim Num_Version As Integer = CInt(Val(Mid(MiVersion, 3, 3)) + 1)
        Nueva_Version = Mid(MiVersion, 1, 2) & Format(Num_Version, "000")

        ' The X prefix is written before any schema change, so VERSION holds the marked value
        ' until the final UPDATE replaces it. If the method is left early, the stored value keeps
        ' that marker.
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & Nueva_Version & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Nueva_Version & ". Espere..."
        ' The wait cursor plus DoEvents lets the label text set just above paint before the DDL
        ' statements occupy the UI thread.
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        '* FIN DEL CONTROL DE VERSIONES *
        If Iniciando7 Then On Error Resume Next

        '  PASOS A REALIZAR EN NUEVA VERSION
        If Not Se_Sustituye_Tabla("ART") Then

            ' With Iniciando7 set, On Error Resume Next is active, so an ALTER that fails (for
            ' example because the column already exists) is skipped and execution carries on with
            ' the next statement.
            Dim Mi_Sql As String = "ALTER TABLE ART ADD DTECIART MEMO"
            Mi_Sql = Arregla_Sql(Mi_Sql)
            Sql(Mi_Sql, "", False, True)
            Mi_Sql = "ALTER TABLE ART ADD DTECFART MEMO"
            Mi_Sql = Arregla_Sql(Mi_Sql)
            Sql(Mi_Sql, "", False, True)
            Mi_Sql = "ALTER TABLE ART ADD DTECOART MEMO"
            Mi_Sql = Arregla_Sql(Mi_Sql)
            Sql(Mi_Sql, "", False, True)
            Mi_Sql = "ALTER TABLE ART ADD CONSART VARCHAR(80)"
            Mi_Sql = Arregla_Sql(Mi_Sql)
            Sql(Mi_Sql, "", False, True)
            Mi_Sql = "ALTER TABLE ART ADD CONSIART VARCHAR(80)"
            Mi_Sql = Arregla_Sql(Mi_Sql)
            Sql(Mi_Sql, "", False, True)
            Mi_Sql = "ALTER TABLE ART ADD CONSFART VARCHAR(80)"
            Mi_Sql = Arregla_Sql(Mi_Sql)
            Sql(Mi_Sql, "", False, True)
            Mi_Sql = "ALTER TABLE ART ADD CONSOART VARCHAR(80)"
            Mi_Sql = Arregla_Sql(Mi_Sql)
            Sql(Mi_Sql, "", False, True)

        End If

        ' The ETIEAN additions sit outside the ART check, so they run whatever Se_Sustituye_Tabla
        ' returns.
        Dim sq4 As String
        sq4 = "ALTER TABLE ETIEAN ADD TE1AART VARCHAR(65)" : sq4 = Arregla_Sql(sq4)
        Sql(sq4, "", False, True)
        sq4 = "ALTER TABLE ETIEAN ADD TE1BART VARCHAR(65)" : sq4 = Arregla_Sql(sq4)
        Sql(sq4, "", False, True)
        sq4 = "ALTER TABLE ETIEAN ADD TE2AART VARCHAR(65)" : sq4 = Arregla_Sql(sq4)
        Sql(sq4, "", False, True)
        sq4 = "ALTER TABLE ETIEAN ADD TE2BART VARCHAR(65)" : sq4 = Arregla_Sql(sq4)
        Sql(sq4, "", False, True)
        sq4 = "ALTER TABLE ETIEAN ADD TE3AART VARCHAR(65)" : sq4 = Arregla_Sql(sq4)
        Sql(sq4, "", False, True)
        sq4 = "ALTER TABLE ETIEAN ADD TE3BART VARCHAR(65)" : sq4 = Arregla_Sql(sq4)
        Sql(sq4, "", False, True)

        ' MiVersion is updated before the final write so that the next step derives its own target
        ' from this one's result.
        MiVersion = Nueva_Version

        ' Overwrites the X marker written at the start with the bare new number, which records the
        ' step as complete.
        Sql("UPDATE VERSION SET VER = '" & Nueva_Version & "'", "", False, True) ' Grabamos la nueva versión alcanzada
        Abriendo.Text = "Nueva versión " & Nueva_Version & " actualizada"
        Application.DoEvents()

    End Sub
    ''' <summary>
    ''' Removes three columns from ETIEAN and ETX, each only if present, then adds a one-character
    ''' column to CPC and two 10-character columns to OPE.
    ''' </summary>
    Public Sub Version_967_968()

        Dim Nueva_Version As String
        Dim Num_Version As Integer = CInt(Val(Mid(MiVersion, 3, 3)) + 1)
        Nueva_Version = Mid(MiVersion, 1, 2) & Format(Num_Version, "000")

        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & Nueva_Version & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Nueva_Version & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        '* FIN DEL CONTROL DE VERSIONES *
        If Iniciando7 Then On Error Resume Next

        '  PASOS A REALIZAR EN NUEVA VERSION

        Dim sq4 As String
        Dim Ds As DataSet

        ' WHERE 1=0 returns no rows, only column metadata, so the DataSet serves as a schema probe
        ' for the checks below.
        sq4 = "SELECT * FROM ETIEAN WHERE 1=0"
        Ds = Sel(sq4, "", "", False, False, "", "", False)
        ' When the query yields no table, both drops are skipped. IndexOf returns -1 for an absent
        ' column, so DROP COLUMN is issued only for columns that are there.
        If Ds.Tables.Count > 0 Then
            If Ds.Tables(0).Columns.IndexOf("CADETIEAN") <> -1 Then
                ' Unlike the ADD statements in these steps, the DROP COLUMN text is not passed
                ' through Arregla_Sql.
                sq4 = "ALTER TABLE ETIEAN DROP COLUMN CADETIEAN"
                Sql(sq4, "", False, True)
            End If
            If Ds.Tables(0).Columns.IndexOf("TE2") <> -1 Then
                sq4 = "ALTER TABLE ETIEAN DROP COLUMN TE2"
                Sql(sq4, "", False, True)
            End If
        End If
        ' Same probe for ETX, so TE2ETX is dropped only where it still exists.
        sq4 = "SELECT * FROM ETX WHERE 1=0"
        Ds = Sel(sq4, "", "", False, False, "", "", False)
        If Ds.Tables.Count > 0 Then
            If Ds.Tables(0).Columns.IndexOf("TE2ETX") <> -1 Then
                sq4 = "ALTER TABLE ETX DROP COLUMN TE2ETX"
                Sql(sq4, "", False, True)
            End If
        End If

        Dim Mi_Sql As String
        Mi_Sql = "ALTER TABLE CPC ADD ESTOPECPC CHAR(1)"
        Mi_Sql = Arregla_Sql(Mi_Sql)
        Sql(Mi_Sql, "", False, True)
        Mi_Sql = "ALTER TABLE OPE ADD WEBFRMOPE CHAR(10)"
        Mi_Sql = Arregla_Sql(Mi_Sql)
        Sql(Mi_Sql, "", False, True)
        Mi_Sql = "ALTER TABLE OPE ADD WEBPASOPE CHAR(10)"
        Mi_Sql = Arregla_Sql(Mi_Sql)
        Sql(Mi_Sql, "", False, True)

        MiVersion = Nueva_Version

        Sql("UPDATE VERSION SET VER = '" & Nueva_Version & "'", "", False, True) ' Grabamos la nueva versión alcanzada
        Abriendo.Text = "Nueva versión " & Nueva_Version & " actualizada"
        Application.DoEvents()

    End Sub
    ''' <summary>
    ''' Adds one DECIMAL column to CLN and one to PRM, with no conditions or probes.
    ''' </summary>
    Public Sub Version_966_967()

        Dim Nueva_Version As String
        Dim Num_Version As Integer = CInt(Val(Mid(MiVersion, 3, 3)) + 1)
        Nueva_Version = Mid(MiVersion, 1, 2) & Format(Num_Version, "000")

        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & Nueva_Version & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Nueva_Version & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        '* FIN DEL CONTROL DE VERSIONES *
        If Iniciando7 Then On Error Resume Next

        '  PASOS A REALIZAR EN NUEVA VERSION

        Dim Mi_Sql As String
        ' DECIMAL is written with no precision or scale, so the column type depends on the
        ' engine's default after whatever rewriting Arregla_Sql applies.
        Mi_Sql = "ALTER TABLE CLN ADD RAPCLN DECIMAL"
        Mi_Sql = Arregla_Sql(Mi_Sql)
        Sql(Mi_Sql, "", False, True)
        Mi_Sql = "ALTER TABLE PRM ADD COSTRAPRM DECIMAL"
        Mi_Sql = Arregla_Sql(Mi_Sql)
        Sql(Mi_Sql, "", False, True)

        MiVersion = Nueva_Version

        Sql("UPDATE VERSION SET VER = '" & Nueva_Version & "'", "", False, True) ' Grabamos la nueva versión alcanzada
        Abriendo.Text = "Nueva versión " & Nueva_Version & " actualizada"
        Application.DoEvents()

    End Sub
    ''' <summary>
    ''' Creates the HCFA and COSDES tables with keys chosen per engine, then adds columns to DES,
    ''' DF2 and DF1.
    ''' </summary>
    Public Sub Version_965_966()

        Dim Mi_Sql As String
        Dim Nueva_Version As String
        Dim Num_Version As Integer = CInt(Val(Mid(MiVersion, 3, 3)) + 1)
        Nueva_Version = Mid(MiVersion, 1, 2) & Format(Num_Version, "000")

        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & Nueva_Version & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Nueva_Version & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        '* FIN DEL CONTROL DE VERSIONES *
        If Iniciando7 Then On Error Resume Next

        '  PASOS A REALIZAR EN NUEVA VERSION

        Mi_Sql = "CREATE TABLE HCFA ( DOCHCFA CHAR(3) NOT NULL ,  TIPHCFA CHAR(1) NOT NULL ,  CFAHCFA INTEGER NOT NULL ,  LINHCFA INTEGER NOT NULL ,  FECHCFA DATE NOT NULL ,  HORHCFA DECIMAL NOT NULL ,  USUHCFA CHAR(10) NOT NULL ,  CPTHCFA CHAR(02) NOT NULL ,  DESHCFA VARCHAR(65) ,  OBSHCFA VARCHAR(100) )"
        Mi_Sql = Arregla_Sql(Mi_Sql)
        Sql(Mi_Sql, "", False, True)
        ' On SQL Server the four key columns become a clustered primary key; otherwise a unique
        ' index with the same name and columns is created. Either way, (DOCHCFA, TIPHCFA, CFAHCFA,
        ' LINHCFA) is unique. The key statements use bracketed identifiers and are sent without
        ' Arregla_Sql.
        If SqlServer Then
            Sql("ALTER TABLE [HCFA] WITH NOCHECK ADD CONSTRAINT [I_HCFA] PRIMARY KEY CLUSTERED ([DOCHCFA],[TIPHCFA],[CFAHCFA],[LINHCFA]) ON [PRIMARY]", "", False, True)
        Else
            Sql("CREATE UNIQUE INDEX [I_HCFA] ON [HCFA]([DOCHCFA],[TIPHCFA],[CFAHCFA],[LINHCFA])", "", False, True)
        End If
        ' MATCOSDES is NOT NULL but lies outside the key, so two rows with the same article,
        ' CLICOSDES, type and line are rejected even when their MATCOSDES values differ.
        Mi_Sql = "CREATE TABLE COSDES ( ARTCOSDES VARCHAR(15) NOT NULL ,  CLICOSDES INT NOT NULL ,  TIPCOSDES CHAR(1) NOT NULL ,  LINCOSDES INT NOT NULL ,  MATCOSDES VARCHAR(15) NOT NULL , CANCOSDES DECIMAL, PESCOSDES DECIMAL, IMPCOSDES DECIMAL, OBSCOSDES MEMO )"
        Mi_Sql = Arregla_Sql(Mi_Sql)
        Sql(Mi_Sql, "", False, True)
        If SqlServer Then
            Sql("ALTER TABLE [COSDES] WITH NOCHECK ADD CONSTRAINT [I_COSDES] PRIMARY KEY CLUSTERED ([ARTCOSDES],[CLICOSDES],[TIPCOSDES],[LINCOSDES]) ON [PRIMARY]", "", False, True)
        Else
            ' Under Access the unique index covers the same four columns as the SQL Server
            ' primary key. Rows that differ only in CLICOSDES or TIPCOSDES are
            ' therefore accepted there too.
            Sql("CREATE UNIQUE INDEX [I_COSDES] ON [COSDES]([ARTCOSDES],[CLICOSDES],[TIPCOSDES],[LINCOSDES])", "", False, True)
        End If
        ' These four ALTERs run after both CREATE TABLE statements and do not depend on SqlServer.
        Mi_Sql = "ALTER TABLE DES ADD LOTAUTDES CHAR(1)"
        Mi_Sql = Arregla_Sql(Mi_Sql)
        Sql(Mi_Sql, "", False, True)
        Mi_Sql = "ALTER TABLE DES ADD TOLPORDES DECIMAL"
        Mi_Sql = Arregla_Sql(Mi_Sql)
        Sql(Mi_Sql, "", False, True)
        Mi_Sql = "ALTER TABLE DF2 ADD TOLPORDF2 DECIMAL"
        Mi_Sql = Arregla_Sql(Mi_Sql)
        Sql(Mi_Sql, "", False, True)
        Mi_Sql = "ALTER TABLE DF1 ADD COSMERDF1 DECIMAL"
        Mi_Sql = Arregla_Sql(Mi_Sql)
        Sql(Mi_Sql, "", False, True)

        MiVersion = Nueva_Version

        Sql("UPDATE VERSION SET VER = '" & Nueva_Version & "'", "", False, True) ' Grabamos la nueva versión alcanzada
        Abriendo.Text = "Nueva versión " & Nueva_Version & " actualizada"
        Application.DoEvents()

    End Sub
    ''' <summary>
    ''' Adds a pair of DECIMAL columns to CPC and a matching pair to CAC, the same two suffixes on
    ''' each table.
    ''' </summary>
    Public Sub Version_964_965()

        Dim Mi_Sql As String
        Dim Nueva_Version As String
        Dim Num_Version As Integer = CInt(Val(Mid(MiVersion, 3, 3)) + 1)
        Nueva_Version = Mid(MiVersion, 1, 2) & Format(Num_Version, "000")

        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & Nueva_Version & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Nueva_Version & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        '* FIN DEL CONTROL DE VERSIONES *
        If Iniciando7 Then On Error Resume Next

        '  PASOS A REALIZAR EN NUEVA VERSION

        Mi_Sql = "ALTER TABLE CPC ADD PESAGECPC DECIMAL"
        Mi_Sql = Arregla_Sql(Mi_Sql)
        Sql(Mi_Sql, "", False, True)
        Mi_Sql = "ALTER TABLE CPC ADD VOLAGECPC DECIMAL"
        Mi_Sql = Arregla_Sql(Mi_Sql)
        Sql(Mi_Sql, "", False, True)
        Mi_Sql = "ALTER TABLE CAC ADD PESAGECAC DECIMAL"
        Mi_Sql = Arregla_Sql(Mi_Sql)
        Sql(Mi_Sql, "", False, True)
        Mi_Sql = "ALTER TABLE CAC ADD VOLAGECAC DECIMAL"
        Mi_Sql = Arregla_Sql(Mi_Sql)
        Sql(Mi_Sql, "", False, True)

        MiVersion = Nueva_Version

        Sql("UPDATE VERSION SET VER = '" & Nueva_Version & "'", "", False, True) ' Grabamos la nueva versión alcanzada
        Abriendo.Text = "Nueva versión " & Nueva_Version & " actualizada"
        Application.DoEvents()

    End Sub
    ''' <summary>
    ''' Creates DOREE with every column nullable and a unique index on series, number and line.
    ''' </summary>
    Public Sub Version_963_964()

        Dim Mi_Sql As String
        Dim Nueva_Version As String
        Dim Num_Version As Integer = CInt(Val(Mid(MiVersion, 3, 3)) + 1)
        Nueva_Version = Mid(MiVersion, 1, 2) & Format(Num_Version, "000")

        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & Nueva_Version & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Nueva_Version & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        '* FIN DEL CONTROL DE VERSIONES *
        If Iniciando7 Then On Error Resume Next

        '  PASOS A REALIZAR EN NUEVA VERSION

        Mi_Sql = "CREATE TABLE DOREE ( SERDOREE CHAR(3),  NUMDOREE INT,  LINDOREE INT,  MODDOREE CHAR(15),  COLDOREE CHAR(4),  TALDOREE CHAR(2),  CANDOREE INT) "
        Mi_Sql = Arregla_Sql(Mi_Sql)
        Sql(Mi_Sql, "", False, True)
        ' Unlike the other new tables, DOREE gets the same CREATE UNIQUE INDEX on both engines,
        ' with no SqlServer branch and no primary key. This statement is sent without Arregla_Sql.
        Sql("CREATE UNIQUE INDEX [I_DOREE] ON [DOREE]([SERDOREE],[NUMDOREE],[LINDOREE])", "", False, True)

        MiVersion = Nueva_Version

        Sql("UPDATE VERSION SET VER = '" & Nueva_Version & "'", "", False, True) ' Grabamos la nueva versión alcanzada
        Abriendo.Text = "Nueva versión " & Nueva_Version & " actualizada"
        Application.DoEvents()

    End Sub
    ''' <summary>
    ''' Adds the same four 30-character columns, with identical names, to both ARA and ETIEAN, each
    ''' statement wrapped inline in Arregla_Sql.
    ''' </summary>
    Public Sub Version_962_963()

        Dim Nueva_Version As String
        Dim Num_Version As Integer = CInt(Val(Mid(MiVersion, 3, 3)) + 1)
        Nueva_Version = Mid(MiVersion, 1, 2) & Format(Num_Version, "000")

        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & Nueva_Version & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Nueva_Version & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        '* FIN DEL CONTROL DE VERSIONES *
        If Iniciando7 Then On Error Resume Next

        '  PASOS A REALIZAR EN NUEVA VERSION

        Sql(Arregla_Sql("ALTER TABLE ARA ADD ARTEARA VARCHAR(30)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE ARA ADD ELABARA VARCHAR(30)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE ARA ADD CONS1ARA VARCHAR(30)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE ARA ADD CONS2ARA VARCHAR(30)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE ETIEAN ADD ARTEARA VARCHAR(30)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE ETIEAN ADD ELABARA VARCHAR(30)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE ETIEAN ADD CONS1ARA VARCHAR(30)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE ETIEAN ADD CONS2ARA VARCHAR(30)"), "", False, True)

        MiVersion = Nueva_Version

        Sql("UPDATE VERSION SET VER = '" & Nueva_Version & "'", "", False, True) ' Grabamos la nueva versión alcanzada
        Abriendo.Text = "Nueva versión " & Nueva_Version & " actualizada"
        Application.DoEvents()

    End Sub
    ''' <summary>
    ''' Adds a 20-character column to ART, subject to Se_Sustituye_Tabla. It then creates HART, adds
    ''' columns whose nullability differs by engine, and keys the table on (ARTHART, LINHART).
    ''' </summary>
    Public Sub Version_961_962()

        Dim Mi_Sql As String
        Dim Nueva_Version As String
        Dim Num_Version As Integer = CInt(Val(Mid(MiVersion, 3, 3)) + 1)
        Nueva_Version = Mid(MiVersion, 1, 2) & Format(Num_Version, "000")

        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & Nueva_Version & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Nueva_Version & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        '* FIN DEL CONTROL DE VERSIONES *
        If Iniciando7 Then On Error Resume Next

        If Not Se_Sustituye_Tabla("ART") Then

            Mi_Sql = "ALTER TABLE ART ADD LOTDEFART VARCHAR(20)"
            Mi_Sql = Arregla_Sql(Mi_Sql)
            Sql(Mi_Sql, "", False, True)

        End If

        Mi_Sql = "CREATE TABLE HART ( ARTHART VARCHAR(15) NOT NULL ,  LINHART INTEGER NOT NULL ,  FECHART DATETIME NOT NULL ,  HORHART DECIMAL,  USUHART CHAR(10) NOT NULL,  CLIHART INTEGER NOT NULL DEFAULT 0,  CLVHART CHAR(2) NOT NULL,  OBSHART MEMO )  "
        Mi_Sql = Arregla_Sql(Mi_Sql)
        Sql(Mi_Sql, "", False, True)
        ' AGEHART and the four columns below are added with separate ALTERs rather than inside the
        ' CREATE. With Iniciando7 set, a failing CREATE on an existing HART does not stop these
        ' additions from being attempted.
        Mi_Sql = "ALTER TABLE HART ADD AGEHART INT"
        Mi_Sql = Arregla_Sql(Mi_Sql)
        Sql(Mi_Sql, "", False, True)
        ' SQL Server will not add a NOT NULL column to a table that already holds rows unless a
        ' default is given, hence DEFAULT '' and DEFAULT 0. The other branch adds the same four
        ' columns as nullable, without defaults.
        If SqlServer Then
            Mi_Sql = "ALTER TABLE HART ADD DOCHART CHAR(3) NOT NULL DEFAULT ''"
            Mi_Sql = Arregla_Sql(Mi_Sql)
            Sql(Mi_Sql, "", False, True)
            Mi_Sql = "ALTER TABLE HART ADD TIPHART CHAR(1) NOT NULL DEFAULT ''"
            Mi_Sql = Arregla_Sql(Mi_Sql)
            Sql(Mi_Sql, "", False, True)
            Mi_Sql = "ALTER TABLE HART ADD NUMHART INT NOT NULL DEFAULT 0"
            Mi_Sql = Arregla_Sql(Mi_Sql)
            Sql(Mi_Sql, "", False, True)
            Mi_Sql = "ALTER TABLE HART ADD PROHART INT NOT NULL DEFAULT 0"
            Mi_Sql = Arregla_Sql(Mi_Sql)
            Sql(Mi_Sql, "", False, True)
        Else
            Mi_Sql = "ALTER TABLE HART ADD DOCHART CHAR(3)"
            Mi_Sql = Arregla_Sql(Mi_Sql)
            Sql(Mi_Sql, "", False, True)
            Mi_Sql = "ALTER TABLE HART ADD TIPHART CHAR(1)"
            Mi_Sql = Arregla_Sql(Mi_Sql)
            Sql(Mi_Sql, "", False, True)
            Mi_Sql = "ALTER TABLE HART ADD NUMHART INT"
            Mi_Sql = Arregla_Sql(Mi_Sql)
            Sql(Mi_Sql, "", False, True)
            Mi_Sql = "ALTER TABLE HART ADD PROHART INT"
            Mi_Sql = Arregla_Sql(Mi_Sql)
            Sql(Mi_Sql, "", False, True)
        End If
        ' The key covers only article and line, so two history rows for the same article need
        ' distinct LINHART values on either engine.
        If SqlServer Then
            Sql("ALTER TABLE [HART] WITH NOCHECK ADD CONSTRAINT [I_HART] PRIMARY KEY CLUSTERED ([ARTHART],[LINHART]) ON [PRIMARY]", "", False, True)
        Else
            Sql("CREATE UNIQUE INDEX [I_HART] ON [HART]([ARTHART],[LINHART])", "", False, True)
        End If
        ' Same handoff as in the other steps: MiVersion is set first, then written to VERSION in
        ' place of the X marker.
        MiVersion = Nueva_Version

        Sql("UPDATE VERSION SET VER = '" & Nueva_Version & "'", "", False, True) ' Grabamos la nueva versión alcanzada
        Abriendo.Text = "Nueva versión " & Nueva_Version & " actualizada"
        Application.DoEvents()

    End Sub

End Class
