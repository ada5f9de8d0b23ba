' Carries the database schema forward one version at a time, from 241 through 251, with each
' method performing a single step. Each step reads the shared MiVersion string, computes the next
' number, and applies its schema or data statements through Sql and Sel. It then stores the new
' value both in MiVersion and in the VERSION table. Because every step reads MiVersion and leaves
' it one higher, the steps only line up when run in ascending order. Before any change, each step
' writes 'X' plus the old version to VERSION, so a step that stops partway leaves that marked
' value behind. While a step runs, the Abriendo text and wait cursor show progress, and Iniciando7
' decides whether failing statements are skipped or raised.
Partial Public Class FR_INICIO
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Writes the GAR parameter as "S" when any of CAC.GARCAC, CFC.GARCFC or ART.GARART holds a
    ''' value above zero; when none does, no parameter is written and only the version advances.
    ''' </summary>
    Public Sub Version_250_251()
        Dim nM As String
        Dim nV As Integer
        Dim Xs As String

        ' Characters 3 to 5 of MiVersion are the step number and the first two are kept as a
        ' prefix: for MiVersion "01250", Mid gives "250", nV is 251 and nM is "01251". Format with
        ' "000" pads to three digits but does not cut, so 1000 would make nM one character longer.
        nV = Val(Mid(MiVersion, 3, 3)) + 1
        nM = Mid(MiVersion, 1, 2) & Format(nV, "000")

        ' The old version is written with an X in front before any change runs, and it is replaced
        ' by nM only at the end, so a step that raises an error midway leaves the X-marked value
        ' in VERSION.
        Xs = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Call Sql(Xs, "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & nM & "(" & Glo_Catalogo & ")", False)

        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & nM & ". Espere..."
        ' The wait cursor and DoEvents let the Abriendo text repaint before the statements below
        ' hold the thread; the cursor is not reset in this method.
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        ' Only when Iniciando7 is True are runtime errors from here on skipped, so a rejected
        ' statement does not stop the step and the version still advances. When it is False, the
        ' first error leaves the method with VERSION still holding the X-marked value. Errors in
        ' the lines above are never skipped.
        If Iniciando7 Then On Error Resume Next

        Dim Ds As DataSet
        ' Each COUNT(*) query returns one row with one column, which is why Rows(0).Item(0) is
        ' read directly. The three checks are independent, so Graba_Par can be called up to three
        ' times with the same arguments.
        Xs = "SELECT COUNT(*) FROM CAC WHERE GARCAC > 0"
        Ds = Sel(Xs, "", "", False, False, "", "", False)
        If Ds.Tables(0).Rows(0).Item(0) > 0 Then
            Graba_Par("GAR", "S", "")
        End If

        Xs = "SELECT COUNT(*) FROM CFC WHERE GARCFC > 0"
        Ds = Sel(Xs, "", "", False, False, "", "", False)
        If Ds.Tables(0).Rows(0).Item(0) > 0 Then
            Graba_Par("GAR", "S", "")
        End If

        Xs = "SELECT COUNT(*) FROM ART WHERE GARART > 0"
        Ds = Sel(Xs, "", "", False, False, "", "", False)
        If Ds.Tables(0).Rows(0).Item(0) > 0 Then
            Graba_Par("GAR", "S", "")
        End If

        ' MiVersion is set before VERSION is written, so the next step computes its number from nM
        ' even if this UPDATE fails under Resume Next.
        MiVersion = nM
        Xs = "UPDATE VERSION SET VER = '" & nM & "'"
        Call Sql(Xs, "", False, True)

        ' This closing message is shown only after VERSION has been written, including when some
        ' statements were skipped.
        Abriendo.Text = "Nueva versión " & nM & " actualizada"
        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Adds the NDISTMARA integer column to ARA; everything else follows the shared step pattern.
    ''' </summary>
    Public Sub Version_249_250()
        Dim nM As String
        Dim nV As Integer
        Dim Xs As String

        nV = Val(Mid(MiVersion, 3, 3)) + 1
        nM = Mid(MiVersion, 1, 2) & Format(nV, "000")

        Xs = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Call Sql(Xs, "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & nM & "(" & Glo_Catalogo & ")", False)

        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & nM & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then On Error Resume Next

        ' Schema statements pass through Arregla_Sql before Sql, while the VERSION updates are
        ' sent exactly as built.
        Xs = "ALTER TABLE ARA ADD NDISTMARA INT"
        Xs = Arregla_Sql(Xs)
        Call Sql(Xs, "", False, True)

        MiVersion = nM
        Xs = "UPDATE VERSION SET VER = '" & nM & "'"
        Call Sql(Xs, "", False, True)

        Abriendo.Text = "Nueva versión " & nM & " actualizada"
        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Adds a text column to CFGTAR and four columns to ARA, and removes DEPPRO and DETPRO from
    ''' PRO, so any data held in those two columns is gone once this step runs.
    ''' </summary>
    Public Sub Version_248_249()
        Dim nM As String
        Dim nV As Integer
        Dim Xs As String

        nV = Val(Mid(MiVersion, 3, 3)) + 1
        nM = Mid(MiVersion, 1, 2) & Format(nV, "000")

        Xs = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Call Sql(Xs, "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & nM & "(" & Glo_Catalogo & ")", False)

        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & nM & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then On Error Resume Next

        Xs = "ALTER TABLE CFGTAR ADD DESCFGTAR VARCHAR(65)"
        Xs = Arregla_Sql(Xs)
        Call Sql(Xs, "", False, True)

        ' Each DROP is its own statement, so under Resume Next a failure on DEPPRO does not keep
        ' DETPRO from being dropped.
        Xs = "ALTER TABLE PRO DROP COLUMN DEPPRO"
        Xs = Arregla_Sql(Xs)
        Call Sql(Xs, "", False, True)

        Xs = "ALTER TABLE PRO DROP COLUMN DETPRO"
        Xs = Arregla_Sql(Xs)
        Call Sql(Xs, "", False, True)

        ' DECIMAL is given without precision or scale, so the database's defaults for that type
        ' apply to PSCARA and PSPARA.
        Xs = "ALTER TABLE ARA ADD PSCARA DECIMAL"
        Xs = Arregla_Sql(Xs)
        Call Sql(Xs, "", False, True)

        Xs = "ALTER TABLE ARA ADD PSPARA DECIMAL"
        Xs = Arregla_Sql(Xs)
        Call Sql(Xs, "", False, True)

        Xs = "ALTER TABLE ARA ADD BLQSTMARA CHAR(1)"
        Xs = Arregla_Sql(Xs)
        Call Sql(Xs, "", False, True)

        Xs = "ALTER TABLE ARA ADD DISSTMARA INT"
        Xs = Arregla_Sql(Xs)
        Call Sql(Xs, "", False, True)

        Xs = "ALTER TABLE ARA ADD DIASTMARA INT"
        Xs = Arregla_Sql(Xs)
        Call Sql(Xs, "", False, True)

        MiVersion = nM
        Xs = "UPDATE VERSION SET VER = '" & nM & "'"
        Call Sql(Xs, "", False, True)

        Abriendo.Text = "Nueva versión " & nM & " actualizada"
        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Creates the CRR and DRR tables and gives each a unique key. DRR is keyed by number plus
    ''' line, so one NUMDRR can hold several LINDRR rows.
    ''' </summary>
    Public Sub Version_247_248()
        Dim nM As String
        Dim nV As Integer
        Dim Xs As String

        nV = Val(Mid(MiVersion, 3, 3)) + 1
        nM = Mid(MiVersion, 1, 2) & Format(nV, "000")

        Xs = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Call Sql(Xs, "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & nM & "(" & Glo_Catalogo & ")", False)

        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & nM & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then On Error Resume Next

        ' This CREATE goes through Arregla_Sql, while the key statements below are sent as
        ' written, bracketed names included.
        Xs = "CREATE TABLE CRR ( NUMCRR INT NOT NULL, " &
             " PROCRR INT, " &
             " FECCRR DATE, " &
             " EMPCRR CHAR(3), " &
             " OBSCRR MEMO, " &
             " DIECRR INT, " &
             " VA0CRR CHAR(3), " &
             " VA1CRR CHAR(1), " &
             " VA2CRR CHAR(3), " &
             " VA3CRR INT)  "
        Xs = Arregla_Sql(Xs)
        Call Sql(Xs, "", False, True)

        ' Uniqueness of NUMCRR is enforced in one of two ways: on SQL Server as a clustered
        ' primary key added WITH NOCHECK, otherwise as a unique index. Both paths use the name
        ' I_CRR, and both need the table created above.
        If SqlServer Then
            Xs = "ALTER TABLE [CRR] WITH NOCHECK ADD CONSTRAINT [I_CRR] PRIMARY KEY CLUSTERED ([NUMCRR]) ON [PRIMARY]"
            Call Sql(Xs, "", False, True)
        Else
            Xs = "CREATE UNIQUE INDEX [I_CRR] ON [CRR]([NUMCRR])"
            Call Sql(Xs, "", False, True)
        End If

        Xs = "CREATE TABLE DRR ( NUMDRR INT NOT NULL, " &
          " LINDRR INT NOT NULL, " &
          " ARTDRR CHAR(15), " &
          " CANDRR DECIMAL , " &
          " ASIDRR DECIMAL )  "
        Xs = Arregla_Sql(Xs)
        Call Sql(Xs, "", False, True)

        ' Same two-way rule as for CRR, here over the pair NUMDRR and LINDRR, so a line number may
        ' repeat under different NUMDRR values.
        If SqlServer Then
            Xs = "ALTER TABLE [DRR] WITH NOCHECK ADD CONSTRAINT [I_DRR] PRIMARY KEY CLUSTERED ([NUMDRR],[LINDRR]) ON [PRIMARY]"
            Call Sql(Xs, "", False, True)
        Else
            Xs = "CREATE UNIQUE INDEX [I_DRR] ON [DRR]([NUMDRR],[LINDRR])"
            Call Sql(Xs, "", False, True)
        End If

        MiVersion = nM
        Xs = "UPDATE VERSION SET VER = '" & nM & "'"
        Call Sql(Xs, "", False, True)

        Abriendo.Text = "Nueva versión " & nM & " actualizada"
        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Adds three columns to AGC and fills SELAGC with 'N' on every existing row.
    ''' </summary>
    Public Sub Version_246_247()
        Dim nM As String
        Dim nV As Integer
        Dim Xs As String

        nV = Val(Mid(MiVersion, 3, 3)) + 1
        nM = Mid(MiVersion, 1, 2) & Format(nV, "000")

        Xs = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Call Sql(Xs, "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & nM & "(" & Glo_Catalogo & ")", False)

        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & nM & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then On Error Resume Next

        Xs = "ALTER TABLE AGC ADD SELAGC CHAR(1)"
        Xs = Arregla_Sql(Xs)
        Call Sql(Xs, "", False, True)

        ' This UPDATE must follow the ALTER that creates SELAGC. Rows added later are not touched
        ' by it, and TIPASIAGC and NUMASIAGC get no starting value here.
        Xs = "UPDATE AGC SET SELAGC = 'N'"
        Call Sql(Xs, "", False, True)

        Xs = "ALTER TABLE AGC ADD TIPASIAGC CHAR(1)"
        Xs = Arregla_Sql(Xs)
        Call Sql(Xs, "", False, True)

        Xs = "ALTER TABLE AGC ADD NUMASIAGC INT"
        Xs = Arregla_Sql(Xs)
        Call Sql(Xs, "", False, True)

        MiVersion = nM
        Xs = "UPDATE VERSION SET VER = '" & nM & "'"
        Call Sql(Xs, "", False, True)

        Abriendo.Text = "Nueva versión " & nM & " actualizada"
        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Adds a VARCHAR(12) column, BIC plus the table code, to each of CAR, PRO, CLI, AGE and DIE,
    ''' each as a separate statement.
    ''' </summary>
    Public Sub Version_245_246()
        Dim nM As String
        Dim nV As Integer
        Dim Xs As String

        nV = Val(Mid(MiVersion, 3, 3)) + 1
        nM = Mid(MiVersion, 1, 2) & Format(nV, "000")

        Xs = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Call Sql(Xs, "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & nM & "(" & Glo_Catalogo & ")", False)

        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & nM & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then On Error Resume Next

        Xs = "ALTER TABLE CAR ADD BICCAR VARCHAR(12)"
        Xs = Arregla_Sql(Xs)
        Call Sql(Xs, "", False, True)

        Xs = "ALTER TABLE PRO ADD BICPRO VARCHAR(12)"
        Xs = Arregla_Sql(Xs)
        Call Sql(Xs, "", False, True)

        Xs = "ALTER TABLE CLI ADD BICCLI VARCHAR(12)"
        Xs = Arregla_Sql(Xs)
        Call Sql(Xs, "", False, True)

        Xs = "ALTER TABLE AGE ADD BICAGE VARCHAR(12)"
        Xs = Arregla_Sql(Xs)
        Call Sql(Xs, "", False, True)

        Xs = "ALTER TABLE DIE ADD BICDIE VARCHAR(12)"
        Xs = Arregla_Sql(Xs)
        Call Sql(Xs, "", False, True)

        MiVersion = nM
        Xs = "UPDATE VERSION SET VER = '" & nM & "'"
        Call Sql(Xs, "", False, True)

        Abriendo.Text = "Nueva versión " & nM & " actualizada"
        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Adds CA2ARL to ARL and, only when SqlServer is False, fills it from CADARL.
    ''' </summary>
    Public Sub Version_244_245()
        Dim nM As String
        Dim nV As Integer
        Dim Xs As String

        nV = Val(Mid(MiVersion, 3, 3)) + 1
        nM = Mid(MiVersion, 1, 2) & Format(nV, "000")

        Xs = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Call Sql(Xs, "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & nM & "(" & Glo_Catalogo & ")", False)

        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & nM & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then On Error Resume Next

        Xs = "ALTER TABLE ARL ADD CA2ARL DECIMAL"
        Xs = Arregla_Sql(Xs)
        Call Sql(Xs, "", False, True)

        If Not SqlServer Then
            ' The value packs year and month into one number: a CADARL in month 7 of year Y gives
            ' Y + 0.07, and month 12 gives Y + 0.12. Rows whose CADARL fails ISDATE are left as
            ' they were, and on SQL Server no row is filled by this step.
            Xs = "UPDATE ARL SET CA2ARL = YEAR(CADARL) + ( MONTH(CADARL) / 100 ) WHERE ISDATE(CADARL) = 1"
            Call Sql(Xs, "", False, True)
        End If

        MiVersion = nM
        Xs = "UPDATE VERSION SET VER = '" & nM & "'"
        Call Sql(Xs, "", False, True)

        Abriendo.Text = "Nueva versión " & nM & " actualizada"
        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Adds PORROY to ROY and creates ENTFARM with a unique key on CODENTFARM.
    ''' </summary>
    Public Sub Version_243_244()
        Dim nM As String
        Dim nV As Integer
        Dim Xs As String

        nV = Val(Mid(MiVersion, 3, 3)) + 1
        nM = Mid(MiVersion, 1, 2) & Format(nV, "000")

        Xs = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Call Sql(Xs, "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & nM & "(" & Glo_Catalogo & ")", False)

        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & nM & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then On Error Resume Next

        Xs = "ALTER TABLE ROY ADD PORROY DECIMAL"
        Xs = Arregla_Sql(Xs)
        Call Sql(Xs, "", False, True)

        Xs = "CREATE TABLE ENTFARM ( " &
            "CODENTFARM CHAR(5) NOT NULL, " &
            " NOMENTFARM VARCHAR(50), " &
            "PORENTFARM DECIMAL ) "
        Xs = Arregla_Sql(Xs)
        Call Sql(Xs, "", False, True)

        ' Key creation uses the same SQL Server versus other-database split as the other new
        ' tables, with the name I_ENTFARM on both paths.
        If SqlServer Then
            Xs = "ALTER TABLE [ENTFARM] WITH NOCHECK ADD CONSTRAINT [I_ENTFARM] PRIMARY KEY CLUSTERED ([CODENTFARM]) ON [PRIMARY]"
            Call Sql(Xs, "", False, True)
        Else
            Xs = "CREATE UNIQUE INDEX [I_ENTFARM] ON [ENTFARM]([CODENTFARM])"
            Call Sql(Xs, "", False, True)
        End If

        MiVersion = nM
        Xs = "UPDATE VERSION SET VER = '" & nM & "'"
        Call Sql(Xs, "", False, True)

        Abriendo.Text = "Nueva versión " & nM & " actualizada"
        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Adds the OBSDORTE text column to DORTE; everything else follows the shared step pattern.
    ''' </summary>
    Public Sub Version_242_243()
        Dim nM As String
        Dim nV As Integer
        Dim Xs As String

        nV = Val(Mid(MiVersion, 3, 3)) + 1
        nM = Mid(MiVersion, 1, 2) & Format(nV, "000")

        Xs = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Call Sql(Xs, "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & nM & "(" & Glo_Catalogo & ")", False)

        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & nM & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then On Error Resume Next

        Xs = "ALTER TABLE DORTE ADD OBSDORTE VARCHAR(65)"
        Xs = Arregla_Sql(Xs)
        Call Sql(Xs, "", False, True)

        MiVersion = nM
        Xs = "UPDATE VERSION SET VER = '" & nM & "'"
        Call Sql(Xs, "", False, True)

        Abriendo.Text = "Nueva versión " & nM & " actualizada"
        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Seeds eleven PAR rows for e-mail sending, all with USUPAR 'XTODOS': the server, the sender,
    ''' the default format, and one report file per document type for customers and for suppliers.
    ''' </summary>
    Public Sub Version_241_242()
        Dim nM As String
        Dim nV As Integer
        Dim Xs As String

        nV = Val(Mid(MiVersion, 3, 3)) + 1
        nM = Mid(MiVersion, 1, 2) & Format(nV, "000")

        Xs = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Call Sql(Xs, "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & nM & "(" & Glo_Catalogo & ")", False)

        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & nM & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then On Error Resume Next

        ' The inserts are independent and are sent without Arregla_Sql. If the database rejects
        ' one, the rest still run only when Iniciando7 is set.
        Xs = "INSERT INTO PAR (CODPAR,USUPAR,VALPAR,NOMPAR) VALUES ('EMASMTP','XTODOS','mail.servidor.com','Smtp usado para envío de mensajes')"
        Call Sql(Xs, "", False, True)

        Xs = "INSERT INTO PAR (CODPAR,USUPAR,VALPAR,NOMPAR) VALUES ('EMAEMAIL','XTODOS','miemail@servidor.com','Mi dirección de e-mail')"
        Call Sql(Xs, "", False, True)

        Xs = "INSERT INTO PAR (CODPAR,USUPAR,VALPAR,NOMPAR) VALUES ('EMAFORMAT','XTODOS','PDF','Formato por defecto para enviar documentos por e-mail')"
        Call Sql(Xs, "", False, True)

        Xs = "INSERT INTO PAR (CODPAR,USUPAR,VALPAR,NOMPAR) VALUES ('EMAPRECLI','XTODOS','CRC_010.RPT','Formato presupuesto cliente para enviar por e-mail')"
        Call Sql(Xs, "", False, True)

        Xs = "INSERT INTO PAR (CODPAR,USUPAR,VALPAR,NOMPAR) VALUES ('EMAPEDCLI','XTODOS','CPC_010.RPT','Formato pedido cliente para enviar por e-mail')"
        Call Sql(Xs, "", False, True)

        Xs = "INSERT INTO PAR (CODPAR,USUPAR,VALPAR,NOMPAR) VALUES ('EMAALBCLI','XTODOS','CAC_010.RPT','Formato albarán cliente para enviar por e-mail')"
        Call Sql(Xs, "", False, True)

        Xs = "INSERT INTO PAR (CODPAR,USUPAR,VALPAR,NOMPAR) VALUES ('EMAFACCLI','XTODOS','CFC_010.RPT','Formato factura cliente para enviar por e-mail')"
        Call Sql(Xs, "", False, True)

        Xs = "INSERT INTO PAR (CODPAR,USUPAR,VALPAR,NOMPAR) VALUES ('EMAPREPRO','XTODOS','CRP_010.RPT','Formato presupuesto proveedor para enviar por e-mail')"
        Call Sql(Xs, "", False, True)

        Xs = "INSERT INTO PAR (CODPAR,USUPAR,VALPAR,NOMPAR) VALUES ('EMAPEDPRO','XTODOS','CPP_010.RPT','Formato pedido proveedor para enviar por e-mail')"
        Call Sql(Xs, "", False, True)

        Xs = "INSERT INTO PAR (CODPAR,USUPAR,VALPAR,NOMPAR) VALUES ('EMAALBPRO','XTODOS','CAP_010.RPT','Formato albarán proveedor para enviar por e-mail')"
        Call Sql(Xs, "", False, True)

        Xs = "INSERT INTO PAR (CODPAR,USUPAR,VALPAR,NOMPAR) VALUES ('EMAFACPRO','XTODOS','CFP_010.RPT','Formato factura proveedor para enviar por e-mail')"
        Call Sql(Xs, "", False, True)

        ' The version is written after all eleven inserts, so it advances even when some inserts
        ' were skipped under Resume Next.
        MiVersion = nM
        Xs = "UPDATE VERSION SET VER = '" & nM & "'"
        Call Sql(Xs, "", False, True)

        Abriendo.Text = "Nueva versión " & nM & " actualizada"
        Application.DoEvents()

    End Sub

End Class
