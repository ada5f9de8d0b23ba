' Upgrades the database schema one version step at a time, and each public method moves the stored
' version number forward by one. Every step follows the same sequence: it derives the next version
' string from MiVersion, writes an X-prefixed copy of the current version to the VERSION table,
' shows progress in Abriendo, runs its table changes through Sql, and then stores the new version
' in both MiVersion and VERSION. Each step computes its target only from what MiVersion holds when
' it is called, so calling steps out of sequence writes a number other than the one the method
' name ends with. When Iniciando7 is set, failing statements are passed over so that a change that
' is already present does not stop the step.
Partial Public Class FR_INICIO
    Inherits Form

    ''' <summary>
    ''' Adds a type column to VEI and a TVEI lookup table, widens text columns in DCO and FAS, adds
    ''' flag and date columns to ART, DPCPREP, OPE and PRO, and creates PRODOC keyed by three
    ''' integer columns.
    ''' </summary>
    Public Sub Version_983_984()
        Dim Nueva As String
        Dim Nuevo As Integer
        Dim Sql_Txt As String

        ' Reads characters 3 to 5 of the version as a number, adds one, and keeps the first two
        ' characters as a prefix. For example, "12983" gives 984 and Nueva becomes "12984". If
        ' those characters are "999", the result is 1000, Format yields four digits, and Nueva
        ' grows to six characters.
        Nuevo = Val(Mid(MiVersion, 3, 3)) + 1
        Nueva = Mid(MiVersion, 1, 2) & Format(Nuevo, "000")

        ' Marks the version row with an X in front of the current value before any change is made,
        ' and only the final UPDATE replaces it with the new number. If an error ends the method
        ' early, the row keeps the X-prefixed value and MiVersion keeps the old one. This
        ' statement runs before error suppression is switched on.
        Sql_Txt = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Sql(Sql_Txt, "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & Nueva & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Nueva & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        ' DoEvents lets the form repaint the label and wait cursor before the long run of
        ' statements keeps the UI thread busy.
        Application.DoEvents()

        ' With Iniciando7 True, any statement below that raises an error is passed over and
        ' execution continues with the next one, so a rerun over a partly upgraded database still
        ' reaches the final version update. With it False, errors raised here are not suppressed
        ' by this method.
        If Iniciando7 Then On Error Resume Next

        Sql_Txt = "ALTER TABLE VEI ADD TIPVEI CHAR(4)"
        Sql_Txt = Arregla_Sql(Sql_Txt)
        Sql(Sql_Txt, "", False, True)

        Sql_Txt = "CREATE TABLE TVEI ( CODTVEI CHAR(4) NOT NULL ,  DESTVEI VARCHAR(65) NOT NULL )"
        Sql_Txt = Arregla_Sql(Sql_Txt)
        Sql(Sql_Txt, "", False, True)
        ' SQL Server gets a clustered primary key. The other branch creates a unique index with
        ' the same name, which still rejects duplicate CODTVEI values.
        If SqlServer Then
            Sql("ALTER TABLE [TVEI] WITH NOCHECK ADD CONSTRAINT [I_TVEI] PRIMARY KEY CLUSTERED ([CODTVEI]) ON [PRIMARY]", "", False, True)
        Else
            Sql("CREATE UNIQUE INDEX [I_TVEI] ON [TVEI]([CODTVEI])", "", False, True)
        End If

        Sql_Txt = "ALTER TABLE DCO ALTER COLUMN TXTDCO VARCHAR(100)"
        Sql_Txt = Arregla_Sql(Sql_Txt)
        Sql(Sql_Txt, "", False, True)

        Sql_Txt = "ALTER TABLE FAS ALTER COLUMN DESFAS VARCHAR(100)"
        Sql_Txt = Arregla_Sql(Sql_Txt)
        Sql(Sql_Txt, "", False, True)

        Sql_Txt = "ALTER TABLE DCO ADD OBSDCO MEMO"
        Sql_Txt = Arregla_Sql(Sql_Txt)
        Sql(Sql_Txt, "", False, True)

        ' When Se_Sustituye_Tabla returns True for ART, the two ART columns are not added by this
        ' step.
        If Not Se_Sustituye_Tabla("ART") Then
            ' NOT NULL together with DEFAULT 'N' gives existing rows the value 'N', so the
            ' constraint can be met on a table that already holds data.
            Sql_Txt = "ALTER TABLE ART ADD FTECSNART CHAR(1) NOT NULL DEFAULT 'N'"
            Sql_Txt = Arregla_Sql(Sql_Txt)
            Sql(Sql_Txt, "", False, True)

            Sql_Txt = "ALTER TABLE ART ADD FTECFEART DATETIME"
            Sql_Txt = Arregla_Sql(Sql_Txt)
            Sql(Sql_Txt, "", False, True)
        End If

        Sql_Txt = "ALTER TABLE DPCPREP ADD ESTDPCPREP CHAR(1) NOT NULL DEFAULT 'N'"
        Sql_Txt = Arregla_Sql(Sql_Txt)
        Sql(Sql_Txt, "", False, True)

        Sql_Txt = "ALTER TABLE OPE ADD CODPROOPE INTEGER"
        Sql_Txt = Arregla_Sql(Sql_Txt)
        Sql(Sql_Txt, "", False, True)

        Sql_Txt = "ALTER TABLE OPE ADD FCAAPMOPE DATETIME"
        Sql_Txt = Arregla_Sql(Sql_Txt)
        Sql(Sql_Txt, "", False, True)

        Sql_Txt = "ALTER TABLE OPE ADD ALTAOPE CHAR(1)"
        Sql_Txt = Arregla_Sql(Sql_Txt)
        Sql(Sql_Txt, "", False, True)

        Sql_Txt = "ALTER TABLE OPE ADD CONTOPE CHAR(1)"
        Sql_Txt = Arregla_Sql(Sql_Txt)
        Sql(Sql_Txt, "", False, True)

        Sql_Txt = "ALTER TABLE OPE ADD FCAEPIOPE DATETIME"
        Sql_Txt = Arregla_Sql(Sql_Txt)
        Sql(Sql_Txt, "", False, True)

        Sql_Txt = "ALTER TABLE OPE ADD ACTAOPE CHAR(1)"
        Sql_Txt = Arregla_Sql(Sql_Txt)
        Sql(Sql_Txt, "", False, True)

        Sql_Txt = "ALTER TABLE OPE ADD AUTMAQOPE CHAR(1)"
        Sql_Txt = Arregla_Sql(Sql_Txt)
        Sql(Sql_Txt, "", False, True)

        Sql_Txt = "ALTER TABLE OPE ADD PRL60OPE CHAR(1)"
        Sql_Txt = Arregla_Sql(Sql_Txt)
        Sql(Sql_Txt, "", False, True)

        Sql_Txt = "ALTER TABLE OPE ADD PRL6OPE CHAR(1)"
        Sql_Txt = Arregla_Sql(Sql_Txt)
        Sql(Sql_Txt, "", False, True)

        Sql_Txt = "ALTER TABLE OPE ADD PRL20OPE CHAR(1)"
        Sql_Txt = Arregla_Sql(Sql_Txt)
        Sql(Sql_Txt, "", False, True)

        Sql_Txt = "ALTER TABLE OPE ADD PRL8OPE CHAR(1)"
        Sql_Txt = Arregla_Sql(Sql_Txt)
        Sql(Sql_Txt, "", False, True)

        Sql_Txt = "ALTER TABLE OPE ADD FORALTOPE CHAR(1)"
        Sql_Txt = Arregla_Sql(Sql_Txt)
        Sql(Sql_Txt, "", False, True)

        Sql_Txt = "ALTER TABLE OPE ADD FORELEOPE CHAR(1)"
        Sql_Txt = Arregla_Sql(Sql_Txt)
        Sql(Sql_Txt, "", False, True)

        Sql_Txt = "ALTER TABLE PRO ADD DOCCIFPRO CHAR(1)"
        Sql_Txt = Arregla_Sql(Sql_Txt)
        Sql(Sql_Txt, "", False, True)

        Sql_Txt = "ALTER TABLE PRO ADD DOCIAEPRO CHAR(1)"
        Sql_Txt = Arregla_Sql(Sql_Txt)
        Sql(Sql_Txt, "", False, True)

        Sql_Txt = "ALTER TABLE PRO ADD DOCREAPRO CHAR(1)"
        Sql_Txt = Arregla_Sql(Sql_Txt)
        Sql(Sql_Txt, "", False, True)

        Sql_Txt = "ALTER TABLE PRO ADD DOCVCPPRO DATETIME"
        Sql_Txt = Arregla_Sql(Sql_Txt)
        Sql(Sql_Txt, "", False, True)

        Sql_Txt = "ALTER TABLE PRO ADD DOCVVSPRO DATETIME"
        Sql_Txt = Arregla_Sql(Sql_Txt)
        Sql(Sql_Txt, "", False, True)

        Sql_Txt = "ALTER TABLE PRO ADD DOCVSRPRO DATETIME"
        Sql_Txt = Arregla_Sql(Sql_Txt)
        Sql(Sql_Txt, "", False, True)

        Sql_Txt = "ALTER TABLE PRO ADD DOCIRCPRO DECIMAL"
        Sql_Txt = Arregla_Sql(Sql_Txt)
        Sql(Sql_Txt, "", False, True)

        Sql_Txt = "ALTER TABLE PRO ADD DOCVSCPRO DATETIME"
        Sql_Txt = Arregla_Sql(Sql_Txt)
        Sql(Sql_Txt, "", False, True)

        Sql_Txt = "ALTER TABLE PRO ADD DOCCAEPRO DATETIME"
        Sql_Txt = Arregla_Sql(Sql_Txt)
        Sql(Sql_Txt, "", False, True)

        Sql_Txt = "ALTER TABLE PRO ADD DOCFSSPRO DATETIME"
        Sql_Txt = Arregla_Sql(Sql_Txt)
        Sql(Sql_Txt, "", False, True)

        Sql_Txt = "ALTER TABLE PRO ADD DOCMESPRO CHAR(1)"
        Sql_Txt = Arregla_Sql(Sql_Txt)
        Sql(Sql_Txt, "", False, True)

        ' The key on PROPRODOC, AÑOPRODOC and MESPRODOC allows at most one row for each
        ' combination of those three values. Because all seven columns are NOT NULL, every insert
        ' must supply each of them.
        Sql_Txt = "CREATE TABLE PRODOC ( PROPRODOC INTEGER NOT NULL ,  AÑOPRODOC INTEGER NOT NULL ,  MESPRODOC INTEGER NOT NULL ,  TCSPRODOC CHAR(1) NOT NULL ,  PTCPRODOC CHAR(1) NOT NULL ,  SALPRODOC CHAR(1) NOT NULL ,  OBSPRODOC VARCHAR(65) NOT NULL )"
        Sql_Txt = Arregla_Sql(Sql_Txt)
        Sql(Sql_Txt, "", False, True)
        If SqlServer Then
            Sql("ALTER TABLE [PRODOC] WITH NOCHECK ADD CONSTRAINT [I_PRODOC] PRIMARY KEY CLUSTERED ([PROPRODOC],[AÑOPRODOC],[MESPRODOC]) ON [PRIMARY]", "", False, True)
        Else
            Sql("CREATE UNIQUE INDEX [I_PRODOC] ON [PRODOC]([PROPRODOC],[AÑOPRODOC],[MESPRODOC])", "", False, True)
        End If

        ' MiVersion is set before the final UPDATE, so the stored row and the next step both work
        ' from the new number.
        MiVersion = Nueva

        Sql_Txt = "UPDATE VERSION SET VER = '" & MiVersion & "'"
        Sql(Sql_Txt, "", False, True)

        Abriendo.Text = "Nueva versión " & Nueva & " actualizada"
        Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Gives WCPE and WDPE a three-character document column defaulting to 'PEW' and a
    ''' one-character type column defaulting to '0', then rebuilds both primary keys so they lead
    ''' with those columns.
    ''' </summary>
    Public Sub Version_982_983()
        Dim Nueva As String
        Dim Nuevo As Integer
        Dim Sql_Txt As String


        Nuevo = Val(Mid(MiVersion, 3, 3)) + 1
        Nueva = Mid(MiVersion, 1, 2) & Format(Nuevo, "000")

        Sql_Txt = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Sql(Sql_Txt, "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & Nueva & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Nueva & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then On Error Resume Next

        ' Adding DOCWCPE as NOT NULL with a default gives every existing row 'PEW', so the column
        ' can take part in the primary key built further down.
        Sql_Txt = "ALTER TABLE WCPE ADD DOCWCPE CHAR(3) NOT NULL DEFAULT 'PEW'"
        Sql_Txt = Arregla_Sql(Sql_Txt)
        Sql(Sql_Txt, "", False, True)

        Sql_Txt = "ALTER TABLE WDPE ADD DOCWDPE CHAR(3) NOT NULL DEFAULT 'PEW'"
        Sql_Txt = Arregla_Sql(Sql_Txt)
        Sql(Sql_Txt, "", False, True)

        ' TIPWCPE is dropped and re-created as CHAR(1) NOT NULL DEFAULT '0', so whatever the old
        ' column held is discarded and every existing row ends up with '0'.
        Sql_Txt = "ALTER TABLE WCPE DROP COLUMN TIPWCPE"
        Sql_Txt = Arregla_Sql(Sql_Txt)
        Sql(Sql_Txt, "", False, True)

        Sql_Txt = "ALTER TABLE WCPE ADD TIPWCPE CHAR(1) NOT NULL DEFAULT '0'"
        Sql_Txt = Arregla_Sql(Sql_Txt)
        Sql(Sql_Txt, "", False, True)

        Sql_Txt = "ALTER TABLE WDPE ADD TIPWDPE CHAR(1) NOT NULL DEFAULT '0'"
        Sql_Txt = Arregla_Sql(Sql_Txt)
        Sql(Sql_Txt, "", False, True)

        ' The foreign key from WDPE is dropped before I_WCPE, because a primary key cannot be
        ' dropped while a foreign key still references it.
        Sql_Txt = "ALTER TABLE [WDPE] DROP CONSTRAINT [FK_WDPE_WCPE]"
        Sql_Txt = Arregla_Sql(Sql_Txt)
        Sql(Sql_Txt, "", False, True)

        Sql_Txt = "ALTER TABLE [WCPE] DROP CONSTRAINT [I_WCPE]"
        Sql_Txt = Arregla_Sql(Sql_Txt)
        Sql(Sql_Txt, "", False, True)

        ' The new WCPE key runs DOCWCPE, TIPWCPE, NUMWCPE. Two rows with the same NUMWCPE are
        ' therefore both allowed if their document or type values differ.
        Sql_Txt = "ALTER TABLE [WCPE] WITH NOCHECK ADD CONSTRAINT [I_WCPE] PRIMARY KEY CLUSTERED ([DOCWCPE],[TIPWCPE],[NUMWCPE]) ON [PRIMARY]"
        Sql_Txt = Arregla_Sql(Sql_Txt)
        Sql(Sql_Txt, "", False, True)

        Sql_Txt = "ALTER TABLE [WDPE] DROP CONSTRAINT [I_WDPE]"
        Sql_Txt = Arregla_Sql(Sql_Txt)
        Sql(Sql_Txt, "", False, True)

        ' The WDPE key uses the same three leading columns and appends LINWDPE, allowing one row
        ' per line number within each header key.
        Sql_Txt = "ALTER TABLE [WDPE] WITH NOCHECK ADD CONSTRAINT [I_WDPE] PRIMARY KEY CLUSTERED ([DOCWDPE],[TIPWDPE],[NUMWDPE],[LINWDPE]) ON [PRIMARY]"
        Sql_Txt = Arregla_Sql(Sql_Txt)
        Sql(Sql_Txt, "", False, True)

        MiVersion = Nueva
        Sql_Txt = "UPDATE VERSION SET VER = '" & MiVersion & "'"
        Sql(Sql_Txt, "", False, True)

        Abriendo.Text = "Nueva versión " & Nueva & " actualizada"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Adds UCADPCPREP to DPCPREP only when the column is not already there.
    ''' </summary>
    Public Sub Version_981_982()
        Dim Nueva As String
        Dim Nuevo As Integer
        Dim Ds As DataSet
        Dim Sql_Txt As String

        Nuevo = Val(Mid(MiVersion, 3, 3)) + 1
        Nueva = Mid(MiVersion, 1, 2) & Format(Nuevo, "000")

        Sql_Txt = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Sql(Sql_Txt, "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & Nueva & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Nueva & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then On Error Resume Next

        ' Checks for the column by reading the table and searching the returned column names.
        ' IndexOf gives -1 when the name is missing, and only then does the ALTER run. Unlike the
        ' other steps, this statement is sent to Sql without passing through Arregla_Sql.
        Ds = Sel("SELECT * FROM DPCPREP", "", "", False, False, "", "", False)
        If Ds.Tables(0).Columns.IndexOf("UCADPCPREP") = -1 Then
            Sql_Txt = "ALTER TABLE DPCPREP ADD UCADPCPREP DECIMAL"
            Sql(Sql_Txt, "", False, True)
        End If

        MiVersion = Nueva
        Sql_Txt = "UPDATE VERSION SET VER = '" & MiVersion & "'"
        Sql(Sql_Txt, "", False, True)

        Abriendo.Text = "Nueva versión " & Nueva & " actualizada"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Adds two decimal columns to ART, subject to Se_Sustituye_Tabla, and one single-character
    ''' column to each of CRC, CPC, CAC and CFC.
    ''' </summary>
    Public Sub Version_980_981()
        Dim Nueva As String
        Dim Nuevo As Integer
        Dim Sql_Txt As String

        Nuevo = Val(Mid(MiVersion, 3, 3)) + 1
        Nueva = Mid(MiVersion, 1, 2) & Format(Nuevo, "000")

        Sql_Txt = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Sql(Sql_Txt, "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & Nueva & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Nueva & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then On Error Resume Next

        ' The ART columns are skipped when Se_Sustituye_Tabla reports True for ART, while the four
        ' other tables below are altered either way.
        If Not Se_Sustituye_Tabla("ART") Then
            Sql_Txt = "ALTER TABLE ART ADD CANESPOART DECIMAL"
            Sql_Txt = Arregla_Sql(Sql_Txt)
            Sql(Sql_Txt, "", False, True)

            Sql_Txt = "ALTER TABLE ART ADD PESESPOART DECIMAL"
            Sql_Txt = Arregla_Sql(Sql_Txt)
            Sql(Sql_Txt, "", False, True)
        End If

        Sql_Txt = "ALTER TABLE CRC ADD ESPOCRC CHAR(1)"
        Sql_Txt = Arregla_Sql(Sql_Txt)
        Sql(Sql_Txt, "", False, True)

        Sql_Txt = "ALTER TABLE CPC ADD ESPOCPC CHAR(1)"
        Sql_Txt = Arregla_Sql(Sql_Txt)
        Sql(Sql_Txt, "", False, True)

        Sql_Txt = "ALTER TABLE CAC ADD ESPOCAC CHAR(1)"
        Sql_Txt = Arregla_Sql(Sql_Txt)
        Sql(Sql_Txt, "", False, True)

        Sql_Txt = "ALTER TABLE CFC ADD ESPOCFC CHAR(1)"
        Sql_Txt = Arregla_Sql(Sql_Txt)
        Sql(Sql_Txt, "", False, True)

        MiVersion = Nueva
        Sql_Txt = "UPDATE VERSION SET VER = '" & MiVersion & "'"
        Sql(Sql_Txt, "", False, True)

        Abriendo.Text = "Nueva versión " & Nueva & " actualizada"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Adds ten text and memo columns to ART, subject to Se_Sustituye_Tabla, and ten VARCHAR(65)
    ''' columns to ETIEAN.
    ''' </summary>
    Public Sub Version_979_980()
        Dim Nueva As String
        Dim Nuevo As Integer
        Dim Sql_Txt As String

        Nuevo = Val(Mid(MiVersion, 3, 3)) + 1
        Nueva = Mid(MiVersion, 1, 2) & Format(Nuevo, "000")

        Sql_Txt = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Sql(Sql_Txt, "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & Nueva & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Nueva & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then On Error Resume Next

        If Not Se_Sustituye_Tabla("ART") Then
            Sql_Txt = "ALTER TABLE ART ADD DETIART VARCHAR(65)"
            Sql_Txt = Arregla_Sql(Sql_Txt)
            Sql(Sql_Txt, "", False, True)

            Sql_Txt = "ALTER TABLE ART ADD DETIIART VARCHAR(65)"
            Sql_Txt = Arregla_Sql(Sql_Txt)
            Sql(Sql_Txt, "", False, True)

            Sql_Txt = "ALTER TABLE ART ADD DETIFART VARCHAR(65)"
            Sql_Txt = Arregla_Sql(Sql_Txt)
            Sql(Sql_Txt, "", False, True)

            Sql_Txt = "ALTER TABLE ART ADD DETIAART VARCHAR(65)"
            Sql_Txt = Arregla_Sql(Sql_Txt)
            Sql(Sql_Txt, "", False, True)

            Sql_Txt = "ALTER TABLE ART ADD DETITART VARCHAR(65)"
            Sql_Txt = Arregla_Sql(Sql_Txt)
            Sql(Sql_Txt, "", False, True)

            Sql_Txt = "ALTER TABLE ART ADD DETIOART VARCHAR(65)"
            Sql_Txt = Arregla_Sql(Sql_Txt)
            Sql(Sql_Txt, "", False, True)

            Sql_Txt = "ALTER TABLE ART ADD CONSAART VARCHAR(80)"
            Sql_Txt = Arregla_Sql(Sql_Txt)
            Sql(Sql_Txt, "", False, True)

            Sql_Txt = "ALTER TABLE ART ADD CONSTART VARCHAR(80)"
            Sql_Txt = Arregla_Sql(Sql_Txt)
            Sql(Sql_Txt, "", False, True)

            Sql_Txt = "ALTER TABLE ART ADD DTECAART MEMO"
            Sql_Txt = Arregla_Sql(Sql_Txt)
            Sql(Sql_Txt, "", False, True)

            Sql_Txt = "ALTER TABLE ART ADD DTECTART MEMO"
            Sql_Txt = Arregla_Sql(Sql_Txt)
            Sql(Sql_Txt, "", False, True)
        End If

        ' The ETIEAN columns are added whatever Se_Sustituye_Tabla returned for ART, so they are
        ' present even when the ART block was skipped.
        Sql_Txt = "ALTER TABLE ETIEAN ADD DETIAART VARCHAR(65)"
        Sql_Txt = Arregla_Sql(Sql_Txt)
        Sql(Sql_Txt, "", False, True)

        Sql_Txt = "ALTER TABLE ETIEAN ADD DETIBART VARCHAR(65)"
        Sql_Txt = Arregla_Sql(Sql_Txt)
        Sql(Sql_Txt, "", False, True)

        Sql_Txt = "ALTER TABLE ETIEAN ADD DETIIAART VARCHAR(65)"
        Sql_Txt = Arregla_Sql(Sql_Txt)
        Sql(Sql_Txt, "", False, True)

        Sql_Txt = "ALTER TABLE ETIEAN ADD DETIIBART VARCHAR(65)"
        Sql_Txt = Arregla_Sql(Sql_Txt)
        Sql(Sql_Txt, "", False, True)

        Sql_Txt = "ALTER TABLE ETIEAN ADD DETIFAART VARCHAR(65)"
        Sql_Txt = Arregla_Sql(Sql_Txt)
        Sql(Sql_Txt, "", False, True)

        Sql_Txt = "ALTER TABLE ETIEAN ADD DETIFBART VARCHAR(65)"
        Sql_Txt = Arregla_Sql(Sql_Txt)
        Sql(Sql_Txt, "", False, True)

        Sql_Txt = "ALTER TABLE ETIEAN ADD DETIAAART VARCHAR(65)"
        Sql_Txt = Arregla_Sql(Sql_Txt)
        Sql(Sql_Txt, "", False, True)

        Sql_Txt = "ALTER TABLE ETIEAN ADD DETIABART VARCHAR(65)"
        Sql_Txt = Arregla_Sql(Sql_Txt)
        Sql(Sql_Txt, "", False, True)

        Sql_Txt = "ALTER TABLE ETIEAN ADD DETIOAART VARCHAR(65)"
        Sql_Txt = Arregla_Sql(Sql_Txt)
        Sql(Sql_Txt, "", False, True)

        Sql_Txt = "ALTER TABLE ETIEAN ADD DETIOBART VARCHAR(65)"
        Sql_Txt = Arregla_Sql(Sql_Txt)
        Sql(Sql_Txt, "", False, True)

        ' As in the other steps, the new version is written only after every statement above has
        ' run or been passed over. The X-prefixed marker set at the start is overwritten only
        ' here.
        MiVersion = Nueva
        Sql_Txt = "UPDATE VERSION SET VER = '" & MiVersion & "'"
        Sql(Sql_Txt, "", False, True)

        Abriendo.Text = "Nueva versión " & Nueva & " actualizada"
        Application.DoEvents()
    End Sub


End Class
