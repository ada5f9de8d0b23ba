' Upgrades the application's database schema one version at a time, from 546 up to 554, as part of
' the FR_INICIO form. Every upgrade step follows the same sequence: it derives the target version
' from the shared MiVersion, stamps the VERSION table with an X-prefixed in-progress marker, shows
' progress on the Abriendo label, runs its DDL or data statements through Sql, then advances
' MiVersion and writes the new version back. The steps never call one another. Each one computes
' its target from MiVersion rather than from its own name, so they must be run in ascending order,
' one call per stored version.
Imports Microsoft.PointOfService
Imports System.Management
Imports System.Net.Mail
Imports System.ServiceProcess
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared

Partial Public Class FR_INICIO

    Inherits System.Windows.Forms.Form


#Region "Actualizacion de la Base de Datos de una Versión a la siguiente"

    ' *--*--*--*--* Sección de actualización a nuevas versiones *--*--*--*--*

    Public Sub Version_553_554()
        ' Adds a PESETX decimal column to ETX. The rest of the method is the shared upgrade
        ' sequence.
        Dim NVersion As String

        Dim nVer As Integer

        ' Characters 3 to 5 of MiVersion hold the numeric part of the version. For example, if
        ' those characters are "553", Val returns 553 and nVer becomes 554.
        nVer = Val(Mid$(MiVersion, 3, 3)) + 1

        ' The first two characters are kept and the incremented number is padded to three digits,
        ' so "553" becomes "554". If nVer reached 1000, Format would produce four digits and the
        ' version string would grow by one character.
        NVersion = Mid$(MiVersion, 1, 2) & Format(nVer, "000")

        ' MARCAR PROCESO
        Sql("UPDATE VERSION SET VER = '" & "X" & MiVersion & "'", "", False, True)

        ' At this point the VERSION row holds the old version with an X in front. Only the final
        ' UPDATE replaces it. If an exception escapes any statement in between, the Sub exits
        ' early and the X-prefixed marker stays in the table.
        Depura("Actualizando versión " & MiVersion & " a " & NVersion & "(" & Glo_Catalogo & ")", False)
        Me.Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NVersion & ". Espere..."
        Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        ' DoEvents lets the form repaint the label and cursor while this work runs on the UI
        ' thread.
        Application.DoEvents()

        ' When Iniciando7 is true, a failing statement is skipped and the step continues. One
        ' example would be adding a column that already exists. When it is false, the first error
        ' leaves the Sub.
        If Iniciando7 Then
            On Error Resume Next
        End If


        ' ======================================================================================================

        Sql(Arregla_Sql("ALTER TABLE ETX ADD PESETX DECIMAL"), "", False, True)

        ' Restores normal error handling before the version is advanced. MiVersion is set in
        ' memory before the UPDATE runs, so if that UPDATE throws, MiVersion is already ahead of
        ' the value stored in the table.
        On Error GoTo 0

        ' ======================================================================================================================

        ' Todo Correcto
        MiVersion = NVersion

        ' MARCAR NUEVA VERSIÓN
        Sql("UPDATE VERSION SET VER = '" & NVersion & "'", "", False, True)

        ' Shown only after the VERSION row has been rewritten, so it confirms the step completed.
        Me.Abriendo.Text = "Nueva versión " & NVersion & " actualizada"
        Application.DoEvents()


1:


        Exit Sub

    End Sub

    ''' <summary>
    ''' Adds the one-character ENLCLI column to CLI, inside the same marker, progress and
    ''' version-advance sequence as the other steps.
    ''' </summary>
    Public Sub Version_552_553()
        Dim NVersion As String

        Dim nVer As Integer

        nVer = Val(Mid$(MiVersion, 3, 3)) + 1

        NVersion = Mid$(MiVersion, 1, 2) & Format(nVer, "000")

        ' MARCAR PROCESO
        Sql("UPDATE VERSION SET VER = '" & "X" & MiVersion & "'", "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & NVersion & "(" & Glo_Catalogo & ")", False)
        Me.Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NVersion & ". Espere..."
        Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then
            On Error Resume Next
        End If


        ' ======================================================================================================

        Sql(Arregla_Sql("ALTER TABLE CLI ADD ENLCLI CHAR(1)"), "", False, True)

        On Error GoTo 0

        ' ======================================================================================================================

        ' Todo Correcto
        MiVersion = NVersion

        ' MARCAR NUEVA VERSIÓN
        Sql("UPDATE VERSION SET VER = '" & NVersion & "'", "", False, True)

        Me.Abriendo.Text = "Nueva versión " & NVersion & " actualizada"
        Application.DoEvents()


1:


        Exit Sub

    End Sub

    ''' <summary>
    ''' Creates the LTRA table keyed on CODLTRA, with DDL that differs between SQL Server and the
    ''' other engine.
    ''' </summary>
    Public Sub Version_551_552()
        Dim NVersion As String

        Dim nVer As Integer

        nVer = Val(Mid$(MiVersion, 3, 3)) + 1

        NVersion = Mid$(MiVersion, 1, 2) & Format(nVer, "000")

        ' MARCAR PROCESO
        Sql("UPDATE VERSION SET VER = '" & "X" & MiVersion & "'", "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & NVersion & "(" & Glo_Catalogo & ")", False)
        Me.Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NVersion & ". Espere..."
        Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then
            On Error Resume Next
        End If

        ' ======================================================================================================

        If SqlServer Then

            ' On SQL Server TXTLTRA is VARCHAR(300); on the other engine it is VARCHAR(250), so
            ' text longer than 250 characters fits only on SQL Server.
            Sql(Arregla_Sql("CREATE TABLE LTRA " &
                      "( " &
                      "CODLTRA INT NOT NULL, " &
                        " CPTLTRA CHAR(5), " &
                        " TXTLTRA VARCHAR(300)" &
                        ") "), "", False, True)
        Else
            Sql(Arregla_Sql("CREATE TABLE LTRA " &
                      "( " &
                      "CODLTRA INT NOT NULL, " &
                        " CPTLTRA CHAR(5), " &
                        " TXTLTRA VARCHAR(250)" &
                        ") "), "", False, True)
        End If

        ' The key is added after the table exists. On SQL Server a primary key needs a NOT NULL
        ' column, which is why CODLTRA is declared NOT NULL above.
        If SqlServer Then
            Sql("ALTER TABLE [LTRA] WITH NOCHECK ADD " &
                " CONSTRAINT [I_LTRA] PRIMARY KEY CLUSTERED " &
                "( " &
                "[CODLTRA] " &
                ") ON [PRIMARY]" &
                "", "", False, True)
        Else
            ' On the other engine uniqueness of CODLTRA comes from a unique index, with the same
            ' I_LTRA name as the SQL Server constraint.
            Sql("CREATE UNIQUE INDEX [I_LTRA] ON [LTRA]([CODLTRA])", "", False, True)
        End If


        On Error GoTo 0

        ' ======================================================================================================================

        ' Todo Correcto
        MiVersion = NVersion

        ' MARCAR NUEVA VERSIÓN
        Sql("UPDATE VERSION SET VER = '" & NVersion & "'", "", False, True)

        Me.Abriendo.Text = "Nueva versión " & NVersion & " actualizada"
        Application.DoEvents()


1:


        Exit Sub

    End Sub

    ''' <summary>
    ''' Adds two 30-character description columns, a decimal quantity column and a 20-character
    ''' column to ETX. All four are nullable, so existing rows receive NULL in them.
    ''' </summary>
    Public Sub Version_550_551()
        Dim NVersion As String

        Dim nVer As Integer

        nVer = Val(Mid$(MiVersion, 3, 3)) + 1

        NVersion = Mid$(MiVersion, 1, 2) & Format(nVer, "000")

        ' MARCAR PROCESO
        Sql("UPDATE VERSION SET VER = '" & "X" & MiVersion & "'", "", False, True)


        Depura("Actualizando versión " & MiVersion & " a " & NVersion & "(" & Glo_Catalogo & ")", False)
        Me.Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NVersion & ". Espere..."
        Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then
            On Error Resume Next
        End If


        ' ===========================================================================================================================


        Sql(Arregla_Sql("ALTER TABLE ETX ADD DES130ETX VARCHAR(30)"), "", False, True)
        ' Each column is added by its own statement. When errors are being skipped, one failure
        ' does not prevent the others from being added.
        Sql(Arregla_Sql("ALTER TABLE ETX ADD DES235ETX VARCHAR(30)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE ETX ADD CANLOTETX DECIMAL"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE ETX ADD SRECLNETX VARCHAR(20)"), "", False, True)


        On Error GoTo 0

        ' ======================================================================================================================

        ' Todo Correcto
        MiVersion = NVersion

        ' MARCAR NUEVA VERSIÓN
        Sql("UPDATE VERSION SET VER = '" & NVersion & "'", "", False, True)

        Me.Abriendo.Text = "Nueva versión " & NVersion & " actualizada"
        Application.DoEvents()


1:


        Exit Sub

    End Sub

    ''' <summary>
    ''' Adds account, name and extra-text columns to DASC. On SQL Server only, it then fills them
    ''' from DAS.
    ''' </summary>
    Public Sub Version_549_550()
        Dim NVersion As String

        Dim nVer As Integer

        nVer = Val(Mid$(MiVersion, 3, 3)) + 1

        NVersion = Mid$(MiVersion, 1, 2) & Format(nVer, "000")

        ' MARCAR PROCESO
        Sql("UPDATE VERSION SET VER = '" & "X" & MiVersion & "'", "", False, True)


        Depura("Actualizando versión " & MiVersion & " a " & NVersion & "(" & Glo_Catalogo & ")", False)
        Me.Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NVersion & ". Espere..."
        Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then
            On Error Resume Next
        End If

        ' ===========================================================================================================================

        Sql(Arregla_Sql("ALTER TABLE DASC ADD CUEDASC CHAR(10)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE DASC ADD NOMDASC VARCHAR(50)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE DASC ADD AMPDASC VARCHAR(35)"), "", False, True)
        If SqlServer Then
            ' Copies CUEDAS, NOMDAS and AMPDAS into DASC rows matched on TIPDASC/TIPDAS and
            ' ASIDASC/ASIDAS. A row is copied when its name or extra text is empty or NULL (ISNULL
            ' maps NULL to ''), or when its extra text differs from DAS. This first pass is
            ' limited to accounts starting with 6.
            Sql("UPDATE DASC SET" &
                " CUEDASC = CUEDAS," &
                " NOMDASC = NOMDAS," &
                " AMPDASC = AMPDAS" &
                " FROM DASC" &
                " INNER JOIN DAS ON TIPDASC = TIPDAS AND ASIDASC = ASIDAS" &
                " WHERE" &
                " (ISNULL(NOMDASC,'') = '' OR ISNULL(AMPDASC,'') = '' OR ISNULL(AMPDASC,'') <> AMPDAS )" &
                " AND" &
                " CUEDAS LIKE '6%'", "", False, True)
            ' Same copy without the account filter, so it also covers the remaining matched rows.
            ' Rows updated by the first pass match again only if the DAS values they received are
            ' empty.
            Sql("UPDATE DASC SET" &
                " CUEDASC = CUEDAS," &
                " NOMDASC = NOMDAS," &
                " AMPDASC = AMPDAS" &
                " FROM DASC" &
                " INNER JOIN DAS ON TIPDASC = TIPDAS AND ASIDASC = ASIDAS" &
                " WHERE" &
                " (ISNULL(NOMDASC,'') = '' OR ISNULL(AMPDASC,'') = '' OR ISNULL(AMPDASC,'') <> AMPDAS )", "", False, True)
        End If

        ' On the other engine no copy is made, so the three new DASC columns stay empty after the
        ' upgrade.
        On Error GoTo 0

        ' ======================================================================================================================

        ' Todo Correcto
        MiVersion = NVersion

        ' MARCAR NUEVA VERSIÓN
        Sql("UPDATE VERSION SET VER = '" & NVersion & "'", "", False, True)

        Me.Abriendo.Text = "Nueva versión " & NVersion & " actualizada"
        Application.DoEvents()


1:


        Exit Sub

    End Sub

    ''' <summary>
    ''' Creates the EDIF and ESPA tables, each followed by its key. SQL Server gets a clustered
    ''' primary key; the other engine gets a unique index.
    ''' </summary>
    Public Sub Version_548_549()
        Dim NVersion As String

        Dim nVer As Integer

        nVer = Val(Mid$(MiVersion, 3, 3)) + 1

        NVersion = Mid$(MiVersion, 1, 2) & Format(nVer, "000")

        ' MARCAR PROCESO
        Sql("UPDATE VERSION SET VER = '" & "X" & MiVersion & "'", "", False, True)


        Depura("Actualizando versión " & MiVersion & " a " & NVersion & "(" & Glo_Catalogo & ")", False)
        Me.Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NVersion & ". Espere..."
        Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then
            On Error Resume Next
        End If

        ' ===========================================================================================================================


        Sql(Arregla_Sql("CREATE TABLE EDIF " &
                          "( " &
                        " CODEDIF CHAR(10) NOT NULL, " &
                        " NOMEDIF CHAR(50), " &
                        " DIREDIF CHAR(50), " &
                        " CPOEDIF CHAR(5), " &
                        " POBEDIF CHAR(30), " &
                        " PROEDIF CHAR(30)" &
                        ") "), "", False, True)
        If SqlServer Then
            Sql("ALTER TABLE [EDIF] WITH NOCHECK ADD " &
                " CONSTRAINT [I_EDIF] PRIMARY KEY CLUSTERED " &
                "( " &
                "[CODEDIF] " &
                ") ON [PRIMARY]" &
                "", "", False, True)
        Else
            ' A unique index on CODEDIF, matching the primary key used on SQL Server.
            Sql("CREATE UNIQUE INDEX [I_EDIF] ON [EDIF]([CODEDIF])", "", False, True)
        End If
        Sql(Arregla_Sql("CREATE TABLE ESPA " &
                          "( " &
                        " CODESPA CHAR(10) NOT NULL, " &
                        " EDIFESPA CHAR(10) NOT NULL, " &
                        " TIPESPA CHAR(1), " &
                        " NOMESPA CHAR(50), " &
                        " DIRESPA CHAR(50), " &
                        " CPOESPA CHAR(5), " &
                        " POBESPA CHAR(30), " &
                        " PROESPA CHAR(30)" &
                        ") "), "", False, True)
        ' The ESPA key covers CODESPA alone, so a CODESPA value can appear only once in the whole
        ' table, whatever its EDIFESPA value.
        If SqlServer Then
            Sql("ALTER TABLE [ESPA] WITH NOCHECK ADD " &
                " CONSTRAINT [I_ESPA] PRIMARY KEY CLUSTERED " &
                "( " &
                "[CODESPA] " &
                ") ON [PRIMARY]" &
                "", "", False, True)
        Else
            Sql("CREATE UNIQUE INDEX [I_ESPA] ON [ESPA]([CODESPA])", "", False, True)
        End If


        On Error GoTo 0

        ' ======================================================================================================================

        ' Todo Correcto
        MiVersion = NVersion

        ' MARCAR NUEVA VERSIÓN
        Sql("UPDATE VERSION SET VER = '" & NVersion & "'", "", False, True)

        Me.Abriendo.Text = "Nueva versión " & NVersion & " actualizada"
        Application.DoEvents()


1:


        Exit Sub

    End Sub

    ''' <summary>
    ''' Drops the DSUBTC1 and HSUBTC1 columns from TC1 and adds them back with initial values. Every
    ''' existing row therefore ends with the full range from blank to "zzzzzzzzzz".
    ''' </summary>
    Public Sub Version_547_548()
        Dim NVersion As String

        Dim nVer As Integer

        nVer = Val(Mid$(MiVersion, 3, 3)) + 1

        NVersion = Mid$(MiVersion, 1, 2) & Format(nVer, "000")

        ' MARCAR PROCESO
        Sql("UPDATE VERSION SET VER = '" & "X" & MiVersion & "'", "", False, True)


        Depura("Actualizando versión " & MiVersion & " a " & NVersion & "(" & Glo_Catalogo & ")", False)
        Me.Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NVersion & ". Espere..."
        Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then
            On Error Resume Next
        End If


        ' ===========================================================================================================================


        Sql("ALTER TABLE TC1 DROP COLUMN DSUBTC1", "", False, True)
        Sql("ALTER TABLE TC1 DROP COLUMN HSUBTC1", "", False, True)

        ' On SQL Server the new columns are NOT NULL with defaults, so existing rows get '' and
        ' 'zzzzzzzzzz' when the columns are added.
        If SqlServer Then

            Sql(Arregla_Sql("ALTER TABLE TC1 ADD DSUBTC1 CHAR(10) NOT NULL DEFAULT ''"), "", False, True)
            Sql(Arregla_Sql("ALTER TABLE TC1 ADD HSUBTC1 CHAR(10) NOT NULL DEFAULT 'zzzzzzzzzz'"), "", False, True)


        Else
            ' On the other engine the columns are added nullable and then filled by the UPDATE
            ' below.
            Sql(Arregla_Sql("ALTER TABLE TC1 ADD DSUBTC1 CHAR(10)"), "", False, True)
            Sql(Arregla_Sql("ALTER TABLE TC1 ADD HSUBTC1 CHAR(10)"), "", False, True)
            ' Without a WHERE clause, this sets every TC1 row to ' ' and 'zzzzzzzzzz'.
            Sql("UPDATE TC1 SET DSUBTC1 = ' ', HSUBTC1 = 'zzzzzzzzzz'", "", False, True)
        End If

        On Error GoTo 0

        ' ======================================================================================================================

        ' Todo Correcto
        MiVersion = NVersion

        ' MARCAR NUEVA VERSIÓN
        Sql("UPDATE VERSION SET VER = '" & NVersion & "'", "", False, True)

        Me.Abriendo.Text = "Nueva versión " & NVersion & " actualizada"
        Application.DoEvents()


1:


        Exit Sub

    End Sub

    ''' <summary>
    ''' Adds the decimal LC1DCO column to DCO and the nullable DSUBTC1 and HSUBTC1 columns to TC1.
    ''' These statements are passed to Sql directly, without Arregla_Sql.
    ''' </summary>
    Public Sub Version_546_547()
        Dim NVersion As String

        Dim nVer As Integer

        nVer = Val(Mid$(MiVersion, 3, 3)) + 1

        NVersion = Mid$(MiVersion, 1, 2) & Format(nVer, "000")

        ' MARCAR PROCESO
        Sql("UPDATE VERSION SET VER = '" & "X" & MiVersion & "'", "", False, True)


        Depura("Actualizando versión " & MiVersion & " a " & NVersion & "(" & Glo_Catalogo & ")", False)
        Me.Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NVersion & ". Espere..."
        Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then
            On Error Resume Next
        End If

        ' ===========================================================================================================================

        Sql("ALTER TABLE DCO ADD LC1DCO DECIMAL", "", False, True)
        ' The TC1 columns added here are nullable. The next step, Version_547_548, drops them and
        ' adds them again with values filled in.
        Sql("ALTER TABLE TC1 ADD DSUBTC1 CHAR(10)", "", False, True)
        Sql("ALTER TABLE TC1 ADD HSUBTC1 CHAR(10)", "", False, True)

        On Error GoTo 0

        ' ======================================================================================================================

        ' Todo Correcto
        MiVersion = NVersion

        ' MARCAR NUEVA VERSIÓN
        Sql("UPDATE VERSION SET VER = '" & NVersion & "'", "", False, True)

        ' After this label update, MiVersion holds the 547 version, which Version_547_548 reads as
        ' its starting point.
        Me.Abriendo.Text = "Nueva versión " & NVersion & " actualizada"
        Application.DoEvents()


1:


        Exit Sub

    End Sub

#End Region


End Class
