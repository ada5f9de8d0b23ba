' Upgrades the database schema one version step at a time, each Version_a_b method moving the
' stored version number forward by one. Every step follows the same pattern: it marks the VERSION
' table with an X-prefixed copy of the current number, logs and shows progress on the Abriendo
' label, runs its table, column, view or data changes, and then writes the new number to both
' MiVersion and VERSION. The methods share state only through MiVersion, the VERSION table and the
' SqlServer and Iniciando7 flags. Each one derives its target from MiVersion rather than from its
' own name, so they must run in ascending order, one call per step.
Imports System.Data
Imports System.Runtime.InteropServices
Imports System.Data.SqlClient
Imports System.Management 'IMPORTAR COMO REFERENCIA System.Management.dll
Imports CrystalDecisions.CrystalReports.Engine
Imports System.Security.Cryptography
Imports Gma.QrCodeNet.Encoding
Imports Gma.QrCodeNet.Encoding.Windows.Forms
Imports System.Net.Mail
Imports System.Drawing.Imaging
Imports System.Globalization.CultureInfo
Imports System.Drawing.Printing
Imports System.Xml.Serialization
Imports CrystalDecisions.Shared
Imports MailKit.Net.Imap
Imports MailKit
Imports MailKit.Security

Partial Public Class FR_INICIO
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Adds the IMPINM_0 decimal column to INM; the rest of the method is the shared upgrade frame
    ''' that every method below repeats.
    ''' </summary>
    Sub Version_356_357()
        Dim InNueva As String

        ' Characters 3 to 5 of MiVersion are read as a number and incremented, and the first two
        ' characters are kept as a prefix. For example, a value ending in 356 gives N = 357 and
        ' InNueva ends in "357"; Format pads to three digits, so a value ending in 099 gives
        ' "100". If those characters are not numeric, Val returns 0 and the result ends in "001".
        Dim N As Integer = Val(Mid(MiVersion, 3, 3)) + 1
        InNueva = Mid(MiVersion, 1, 2) & Format(N, "000")
        ' The X-prefixed value stays in VERSION until the final update below, so if a step stops
        ' partway the table holds neither the old nor the new plain number.
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & InNueva & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & InNueva & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        ' Lets the form repaint the label and the wait cursor before the SQL statements, which run
        ' on the UI thread, block it.
        Application.DoEvents()
        ' Only while Iniciando7 is set do errors in the statements below get skipped, for example
        ' a column that already exists. Otherwise an error leaves the method, so MiVersion is not
        ' advanced and VERSION keeps the X-prefixed value.
        If Iniciando7 Then On Error Resume Next

        ' On SQL Server the NOT NULL column gets DEFAULT 0, so existing rows are filled with 0
        ' when it is added. The other branch declares NOT NULL with no default.
        If SqlServer Then
            Sql(Arregla_Sql("ALTER TABLE INM ADD IMPINM_0 DECIMAL NOT NULL DEFAULT 0"), "", False, True)
        Else
            Sql(Arregla_Sql("ALTER TABLE INM ADD IMPINM_0 DECIMAL NOT NULL"), "", False, True)
        End If

        ' MiVersion is updated before VERSION, so a later step in the same run derives its number
        ' from this new value.
        MiVersion = InNueva
        Sql("UPDATE VERSION SET VER = '" & InNueva & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & InNueva & " actualizada"
        Application.DoEvents()

    End Sub

    Sub Version_355_356()
        Dim InNueva As String

        Dim N As Integer = Val(Mid(MiVersion, 3, 3)) + 1
        InNueva = Mid(MiVersion, 1, 2) & Format(N, "000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & InNueva & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & InNueva & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next

        If SqlServer Then
            ' The view is dropped first when SYSOBJECTS lists a view (TYPE 'V') with this name, so
            ' the CREATE below can be rerun. This only happens on SQL Server.
            Dim NomVista As String = "VI_DIARIO"
            Sql("IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = '" & NomVista & "' AND TYPE = 'V') DROP VIEW " & NomVista, "", False, True)
            ' The view signs IMPDAS by COADAS: 'D' keeps the amount and 'H' negates it, so 100
            ' with 'H' becomes -100. Any other COADAS value gives NULL, because the CASE has no
            ' ELSE. The inner join drops DAS rows that have no CAS row with the same TIPCAS and
            ' ASICAS.
            Sql("CREATE VIEW " & NomVista & " AS SELECT TIPDAS, ASIDAS, LINDAS, DIADAS, CUEDAS, NOMDAS, FECDAS, COADAS, CONDAS, AMPDAS, JUSDAS, " & " CASE COADAS WHEN 'D' THEN IMPDAS WHEN 'H' THEN -IMPDAS END AS IMPDAS, QUEDAS, IVADAS, PUNDAS, DOCCAS, EORCAS, NUMCAS, JUSCAS, CLACAS, USUCAS, DECCAS, ASIORDCAS, NUMORDCAS FROM DAS " & "INNER JOIN CAS ON DAS.TIPDAS = CAS.TIPCAS AND DAS.ASIDAS = CAS.ASICAS ", "", False, True)
        End If

        MiVersion = InNueva
        Sql("UPDATE VERSION SET VER = '" & InNueva & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & InNueva & " actualizada"
        Application.DoEvents()

    End Sub

    Sub Version_354_355()
        Dim InNueva As String

        Dim N As Integer = Val(Mid(MiVersion, 3, 3)) + 1
        InNueva = Mid(MiVersion, 1, 2) & Format(N, "000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & InNueva & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & InNueva & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next

        If SqlServer Then
            ' Adds two integer columns to MCA. They default to 0 on SQL Server; elsewhere they are
            ' declared NOT NULL with no default.
            Sql(Arregla_Sql("ALTER TABLE MCA ADD ASIMCA INTEGER NOT NULL DEFAULT 0"), "", False, True)
            Sql(Arregla_Sql("ALTER TABLE MCA ADD ASFMCA INTEGER NOT NULL DEFAULT 0"), "", False, True)
        Else
            Sql(Arregla_Sql("ALTER TABLE MCA ADD ASIMCA INTEGER NOT NULL"), "", False, True)
            Sql(Arregla_Sql("ALTER TABLE MCA ADD ASFMCA INTEGER NOT NULL"), "", False, True)
        End If

        MiVersion = InNueva
        Sql("UPDATE VERSION SET VER = '" & InNueva & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & InNueva & " actualizada"
        Application.DoEvents()

    End Sub

    Sub Version_353_354()
        Dim InNueva As String

        Dim N As Integer = Val(Mid(MiVersion, 3, 3)) + 1
        InNueva = Mid(MiVersion, 1, 2) & Format(N, "000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & InNueva & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & InNueva & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next

        ' Both new MCA columns are nullable and are added the same way on every server type.
        Sql(Arregla_Sql("ALTER TABLE MCA ADD EORMCA CHAR(1)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE MCA ADD SREMCA CHAR(20)"), "", False, True)

        MiVersion = InNueva
        Sql("UPDATE VERSION SET VER = '" & InNueva & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & InNueva & " actualizada"
        Application.DoEvents()

    End Sub

    Sub Version_352_353()
        Dim InNueva As String

        Dim N As Integer = Val(Mid(MiVersion, 3, 3)) + 1
        InNueva = Mid(MiVersion, 1, 2) & Format(N, "000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & InNueva & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & InNueva & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next

        ' Creates the MCA table. Arregla_Sql receives the whole statement, while the key
        ' statements below bypass it.
        Sql(Arregla_Sql("CREATE TABLE MCA ( CODMCA INTEGER NOT NULL , " & _
            " FECMCA DATE NOT NULL, " & _
            " CAJMCA INTEGER NOT NULL , " & _
            " USUMCA CHAR(10) NOT NULL , " & _
            " EMPMCA CHAR(10) , " & _
            " CLAMCA CHAR(3) NOT NULL , " & _
            " CPTMCA CHAR(35) , " & _
            " IMPMCA DECIMAL NOT NULL , " & _
            " HORMCA DECIMAL NOT NULL , " & _
            " CTRMCA INTEGER NOT NULL , " & _
            " DOCMCA CHAR(3) , " & _
            " TIPMCA CHAR(3) , " & _
            " NUMMCA INTEGER , " & _
            " NRCMCA INTEGER , " & _
            " BDEMCA CHAR(12) )  "), "", False, True)

        ' SQL Server gets a clustered primary key on CODMCA, added WITH NOCHECK. Other servers get
        ' a unique index on the same column, so CODMCA is unique either way.
        If SqlServer Then
            Sql("ALTER TABLE [MCA] WITH NOCHECK ADD CONSTRAINT [I_MCA] PRIMARY KEY CLUSTERED ([CODMCA]) ON [PRIMARY]", "", False, True)
        Else
            Sql("CREATE UNIQUE INDEX [I_MCA] ON [MCA]([CODMCA])", "", False, True)
        End If

        MiVersion = InNueva
        Sql("UPDATE VERSION SET VER = '" & InNueva & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & InNueva & " actualizada"
        Application.DoEvents()

    End Sub

    Sub Version_351_352()
        Dim InNueva As String
        ' Receives the results of the ACU lookups below.
        Dim Encontrados As DataSet

        Dim N As Integer = Val(Mid(MiVersion, 3, 3)) + 1
        InNueva = Mid(MiVersion, 1, 2) & Format(N, "000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & InNueva & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & InNueva & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next

        ' Adds three nullable columns to CFP with no server-specific branch.
        Sql(Arregla_Sql("ALTER TABLE CFP ADD TOOCFP DECIMAL"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE CFP ADD FEOCFP DATE"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE CFP ADD NUOCFP INT"), "", False, True)

        ' Looks up the ACU row for DRNACU 995 before inserting, so rerunning this step does not
        ' add a second row. The same check is repeated for 996 below.
        Encontrados = Sel("SELECT * FROM ACU WHERE DRNACU = 995", "", "", False, False, "", "", False)
        If Encontrados.Tables(0).Rows.Count = 0 Then
            ' Both seeded ACU rows start with NUMACU 0.
            Sql("INSERT INTO ACU (NUMACU,DESACU,DRNACU) VALUES (0,'SERIE-CRP-R',995)", "", False, True)
        End If

        Encontrados = Sel("SELECT * FROM ACU WHERE DRNACU = 996", "", "", False, False, "", "", False)
        If Encontrados.Tables(0).Rows.Count = 0 Then
            Sql("INSERT INTO ACU (NUMACU,DESACU,DRNACU) VALUES (0,'SERIE-CFP-R',996)", "", False, True)
        End If

        MiVersion = InNueva
        Sql("UPDATE VERSION SET VER = '" & InNueva & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & InNueva & " actualizada"
        Application.DoEvents()

    End Sub

    Sub Version_350_351()
        Dim InNueva As String

        Dim N As Integer = Val(Mid(MiVersion, 3, 3)) + 1
        InNueva = Mid(MiVersion, 1, 2) & Format(N, "000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & InNueva & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & InNueva & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next

        ' Comprobaciones_V8 runs only when Empresa returns True for this argument. The TC1 changes
        ' below apply regardless.
        If Empresa("IXBERIX") Then
            Version8.Comprobaciones_V8()
        End If

        If SqlServer Then
            ' On SQL Server the defaults fill existing rows: the DPRTC1/HPRTC1 range becomes 0 to
            ' 9999999, and the DCATTC1/HCATTC1 range becomes '' to 'zzzzz'.
            Sql(Arregla_Sql("ALTER TABLE TC1 ADD DPRTC1 INT NOT NULL DEFAULT 0"), "", False, True)
            Sql(Arregla_Sql("ALTER TABLE TC1 ADD HPRTC1 INT NOT NULL DEFAULT 9999999"), "", False, True)
            Sql(Arregla_Sql("ALTER TABLE TC1 ADD DCATTC1 CHAR(5) NOT NULL DEFAULT ''"), "", False, True)
            Sql(Arregla_Sql("ALTER TABLE TC1 ADD HCATTC1 CHAR(5) NOT NULL DEFAULT 'zzzzz'"), "", False, True)
        Else
            ' Here the four columns are added as nullable, and the UPDATE below assigns values to
            ' every existing row.
            Sql(Arregla_Sql("ALTER TABLE TC1 ADD DPRTC1 INT"), "", False, True)
            Sql(Arregla_Sql("ALTER TABLE TC1 ADD HPRTC1 INT"), "", False, True)
            Sql(Arregla_Sql("ALTER TABLE TC1 ADD DCATTC1 CHAR(5)"), "", False, True)
            Sql(Arregla_Sql("ALTER TABLE TC1 ADD HCATTC1 CHAR(5)"), "", False, True)
            ' Sets the same ranges as the SQL Server defaults, except that DCATTC1 gets a single
            ' space instead of ''.
            Sql("UPDATE TC1 SET DPRTC1 = 0, HPRTC1 = 9999999, DCATTC1 = ' ', HCATTC1 = 'zzzzz'", "", False, True)
        End If

        ' Replaces a NULL ESTTC1 with a single space and leaves non-null values untouched.
        Sql("UPDATE TC1 SET ESTTC1 = ' ' WHERE ESTTC1 IS NULL", "", False, True)

        MiVersion = InNueva
        Sql("UPDATE VERSION SET VER = '" & InNueva & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & InNueva & " actualizada"
        Application.DoEvents()

    End Sub

    Sub Version_349_350()
        Dim InNueva As String

        Dim N As Integer = Val(Mid(MiVersion, 3, 3)) + 1
        InNueva = Mid(MiVersion, 1, 2) & Format(N, "000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & InNueva & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & InNueva & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next

        If Empresa("IXBERIX") Then
            ' Copies PESDAP and PREDAP into A_PESIARA and A_PRECARA for each ARA row whose
            ' article, warehouse and lot all match a DAP row. ARA rows with no match keep their
            ' values. The UPDATE…FROM join form is passed through Arregla_Sql.
            Sql(Arregla_Sql("UPDATE ARA SET A_PESIARA = PESDAP, A_PRECARA = PREDAP FROM ARA INNER JOIN DAP ON ARA.ARTARA = DAP.CODDAP AND ARA.ALMARA = DAP.ALMDAP AND ARA.LOTARA = DAP.LOTDAP"), "", False, True)
            ' Runs after the ARA copy above, within the same condition.
            Version8.Comprobaciones_V8()
        End If

        MiVersion = InNueva
        Sql("UPDATE VERSION SET VER = '" & InNueva & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & InNueva & " actualizada"
        Application.DoEvents()

    End Sub

    Sub Version_348_349()

        Dim InNueva As String

        Dim N As Integer = Val(Mid(MiVersion, 3, 3)) + 1
        InNueva = Mid(MiVersion, 1, 2) & Format(N, "000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & InNueva & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & InNueva & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next

        ' Adds a nullable CTR integer column to COB and to PAG.
        Sql(Arregla_Sql("ALTER TABLE COB ADD CTRCOB INT"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE PAG ADD CTRPAG INT"), "", False, True)

        MiVersion = InNueva
        Sql("UPDATE VERSION SET VER = '" & InNueva & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & InNueva & " actualizada"
        Application.DoEvents()

    End Sub

    Sub Version_347_348()
        Dim InNueva As String

        Dim N As Integer = Val(Mid(MiVersion, 3, 3)) + 1
        InNueva = Mid(MiVersion, 1, 2) & Format(N, "000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & InNueva & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & InNueva & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next

        ' The new AGRMAE column on MAE is three characters, the same width as CODAGR in the AGR
        ' table created next.
        Sql(Arregla_Sql("ALTER TABLE MAE ADD AGRMAE CHAR(3)"), "", False, True)

        ' Creates AGR. Its key is added in the same server-dependent way as the other tables in
        ' this file.
        Sql(Arregla_Sql("CREATE TABLE AGR ( CODAGR CHAR(3) NOT NULL ,  NOMAGR CHAR(35) NOT NULL )  "), "", False, True)
        If SqlServer Then
            Sql("ALTER TABLE [AGR] WITH NOCHECK ADD CONSTRAINT [I_AGR] PRIMARY KEY CLUSTERED ([CODAGR]) ON [PRIMARY]", "", False, True)
        Else
            Sql("CREATE UNIQUE INDEX [I_AGR] ON [AGR]([CODAGR])", "", False, True)
        End If

        ' Creates EMP, keyed on CODEMP by a primary key or a unique index depending on the server.
        Sql(Arregla_Sql("CREATE TABLE EMP ( CODEMP CHAR(3) NOT NULL ,  NOMEMP CHAR(35) NOT NULL ,  CATEMP CHAR(15) )  "), "", False, True)
        If SqlServer Then
            Sql("ALTER TABLE [EMP] WITH NOCHECK ADD CONSTRAINT [I_EMP] PRIMARY KEY CLUSTERED ([CODEMP]) ON [PRIMARY]", "", False, True)
        Else
            Sql("CREATE UNIQUE INDEX [I_EMP] ON [EMP]([CODEMP])", "", False, True)
        End If
        ' This seed row is inserted without a prior lookup, unlike the ACU rows. On a rerun, the
        ' unique key on CODEMP created just above rejects a second '1'.
        Sql("INSERT INTO EMP VALUES ('1','LOCAL','')", "", False, True)

        MiVersion = InNueva
        Sql("UPDATE VERSION SET VER = '" & InNueva & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & InNueva & " actualizada"
        Application.DoEvents()

    End Sub

    Sub Version_346_347()
        Dim InNueva As String

        Dim N As Integer = Val(Mid(MiVersion, 3, 3)) + 1
        InNueva = Mid(MiVersion, 1, 2) & Format(N, "000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & InNueva & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & InNueva & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next

        ' Both ARA columns are added with NOT NULL DEFAULT 0 on every server type, unlike the
        ' branched columns elsewhere. This happens only when Empresa returns True, followed by
        ' Comprobaciones_V8.
        If Empresa("IXBERIX") Then
            Sql(Arregla_Sql("ALTER TABLE ARA ADD A_VENARA DECIMAL NOT NULL DEFAULT 0"), "", False, True)
            Sql(Arregla_Sql("ALTER TABLE ARA ADD A_COMARA DECIMAL NOT NULL DEFAULT 0"), "", False, True)
            Version8.Comprobaciones_V8()
        End If

        MiVersion = InNueva
        Sql("UPDATE VERSION SET VER = '" & InNueva & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & InNueva & " actualizada"
        Application.DoEvents()

    End Sub

End Class
