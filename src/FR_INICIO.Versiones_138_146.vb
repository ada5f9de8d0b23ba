' Upgrades the database schema one version step at a time. Each Version_ method handles one step
' by adding columns, creating or recreating tables, and building unique indexes through Sql. Every
' step runs the same sequence: it derives the next version string from the shared MiVersion and
' writes an X-prefixed copy of the current version into VERSION. It then shows progress in
' Abriendo, runs its statements, and finally stores the new version in both MiVersion and VERSION.
' Each step reads MiVersion and advances it, so the steps have to run in ascending order. Later
' steps also rely on tables built by earlier ones; for example, Version_143_144 extends ASDE,
' which Version_141_142 creates.
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports Gma.QrCodeNet.Encoding
Imports Microsoft.VisualBasic.FileIO

Partial Public Class FR_INICIO
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Adds three columns to BCO and moves the version on by one step.
    ''' </summary>
    Public Sub Version_145_146()
        Dim NUEVA_VERSION As String

        ' Characters 3 to 5 of MiVersion hold the step number, and the first two characters are
        ' kept as a prefix. For "AB145", Val gives 145, adding one gives 146, and the result is
        ' "AB146". Val reads only a leading number and yields 0 when there is none, so such a
        ' value becomes prefix plus "001". At 999 the format gives "1000", and the string grows by
        ' one character.
        Dim NUMERO_NUEVO As Integer = CInt(Val(Mid(MiVersion, 3, 3)) + 1)
        NUEVA_VERSION = Mid(MiVersion, 1, 2) & Format(NUMERO_NUEVO, "000")

        ' Before any schema change, VER is set to the current version prefixed with X. It is
        ' replaced with the new version only at the very end, so a run that stops partway leaves
        ' the X-prefixed value stored rather than the finished version.
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & NUEVA_VERSION & "(" & Glo_Catalogo & ")", False)


        ' The label text, the wait cursor and DoEvents let the form repaint the progress message
        ' before the statements below keep the UI thread busy.
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NUEVA_VERSION & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        ' On Error Resume Next is switched on only when Iniciando7 is True. From then on, a
        ' statement that raises an error is skipped and the following ones still run, up to the
        ' final version update. When Iniciando7 is False, no handler is set here, so an error
        ' raised out of a call ends the method before VER is rewritten.
        If Iniciando7 Then
            On Error Resume Next
        End If


        Dim SQ As String

        ' ***********************
        ' Banco
        ' ***********************

        SQ = "ALTER TABLE BCO ADD IBABCO CHAR(4)"
        ' Statements that declare columns or tables pass through Arregla_Sql before Sql. DROP,
        ' CREATE INDEX, DELETE and the VERSION updates are passed exactly as written.
        Sql(Arregla_Sql(SQ), "", False, True)

        SQ = "ALTER TABLE BCO ADD PAGBCO DECIMAL"
        Sql(Arregla_Sql(SQ), "", False, True)

        SQ = "ALTER TABLE BCO ADD IDPBCO DECIMAL"
        Sql(Arregla_Sql(SQ), "", False, True)

        ' MiVersion is assigned before VER is written, so the next step, which derives its target
        ' from MiVersion, starts from the version just reached.
        MiVersion = NUEVA_VERSION
        Sql("UPDATE VERSION SET VER = '" & NUEVA_VERSION & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & NUEVA_VERSION & " actualizada"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Replaces the CFGDOC layout created one step earlier with a wider one.
    ''' </summary>
    Public Sub Version_144_145()
        Dim NUEVA_VERSION As String

        Dim NUMERO_NUEVO As Integer = CInt(Val(Mid(MiVersion, 3, 3)) + 1)
        NUEVA_VERSION = Mid(MiVersion, 1, 2) & Format(NUMERO_NUEVO, "000")

        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & NUEVA_VERSION & "(" & Glo_Catalogo & ")", False)


        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NUEVA_VERSION & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then
            On Error Resume Next
        End If


        Dim SQ As String

        ' CFGDOC is dropped first because Version_143_144 already creates a table with that name.
        ' Any rows it held are discarded, and the index is built again once the new table exists.
        Sql("DROP TABLE CFGDOC", "", False, True)

        ' Compared with the earlier layout, this one adds DOCCFGDOC, a T column beside each X and
        ' Y pair, and DETICFGDOC with DETFCFGDOC. The DT1 group keeps X, Y and T like the others.
        SQ = "CREATE TABLE CFGDOC ( CODCFGDOC DECIMAL, " &
             " DOCCFGDOC CHAR(3), " &
             " SIGCFGDOC CHAR(65), " &
             " RZSXCFGDOC DECIMAL, " &
             " RZSYCFGDOC DECIMAL, " &
             " RZSTCFGDOC DECIMAL, " &
             " DIRXCFGDOC DECIMAL, " &
             " DIRYCFGDOC DECIMAL, " &
             " DIRTCFGDOC DECIMAL, " &
             " CPOXCFGDOC DECIMAL, " &
             " CPOYCFGDOC DECIMAL, " &
             " CPOTCFGDOC DECIMAL, " &
             " PROXCFGDOC DECIMAL, " &
             " PROYCFGDOC DECIMAL, " &
             " PROTCFGDOC DECIMAL, " &
             " FECXCFGDOC DECIMAL, " &
             " FECYCFGDOC DECIMAL, " &
             " FECTCFGDOC DECIMAL, " &
             " SREXCFGDOC DECIMAL, " &
             " SREYCFGDOC DECIMAL, " &
             " SRETCFGDOC DECIMAL, " &
             " DETICFGDOC DECIMAL, " &
             " DETFCFGDOC DECIMAL, " &
             " ARTXCFGDOC DECIMAL, " &
             " ARTYCFGDOC DECIMAL, " &
             " ARTTCFGDOC DECIMAL, " &
             " DESXCFGDOC DECIMAL, " &
             " DESYCFGDOC DECIMAL, " &
             " DESTCFGDOC DECIMAL, " &
             " CANXCFGDOC DECIMAL, " &
             " CANYCFGDOC DECIMAL, " &
             " CANTCFGDOC DECIMAL, " &
             " PREXCFGDOC DECIMAL, " &
             " PREYCFGDOC DECIMAL, " &
             " PRETCFGDOC DECIMAL, " &
             " DT1XCFGDOC DECIMAL, " &
             " DT1YCFGDOC DECIMAL, " &
             " DT1TCFGDOC DECIMAL " &
             ") "
        Sql(Arregla_Sql(SQ), "", False, True)

        ' The unique index allows only one row per CODCFGDOC value, so code values must not
        ' repeat.
        Sql("CREATE UNIQUE INDEX [I_CFGDOC] ON [CFGDOC]([CODCFGDOC])", "", False, True)


        MiVersion = NUEVA_VERSION
        Sql("UPDATE VERSION SET VER = '" & NUEVA_VERSION & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & NUEVA_VERSION & " actualizada"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Creates the first CFGDOC layout and then extends ASDE with document fields.
    ''' </summary>
    Public Sub Version_143_144()
        Dim NUEVA_VERSION As String

        Dim NUMERO_NUEVO As Integer = CInt(Val(Mid(MiVersion, 3, 3)) + 1)
        NUEVA_VERSION = Mid(MiVersion, 1, 2) & Format(NUMERO_NUEVO, "000")

        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & NUEVA_VERSION & "(" & Glo_Catalogo & ")", False)


        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NUEVA_VERSION & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then
            On Error Resume Next
        End If


        Dim SQ As String

        ' This layout holds only an X and a Y column per field, plus SIGCFGDOC. Version_144_145
        ' drops it and recreates it with more columns.
        SQ = "CREATE TABLE CFGDOC ( CODCFGDOC DECIMAL, " &
             " SIGCFGDOC CHAR(65), " &
             " RZSXCFGDOC DECIMAL, " &
             " RZSYCFGDOC DECIMAL, " &
             " DIRXCFGDOC DECIMAL, " &
             " DIRYCFGDOC DECIMAL, " &
             " CPOXCFGDOC DECIMAL, " &
             " CPOYCFGDOC DECIMAL, " &
             " PROXCFGDOC DECIMAL, " &
             " PROYCFGDOC DECIMAL, " &
             " FECXCFGDOC DECIMAL, " &
             " FECYCFGDOC DECIMAL, " &
             " SREXCFGDOC DECIMAL, " &
             " SREYCFGDOC DECIMAL, " &
             " ARTXCFGDOC DECIMAL, " &
             " ARTYCFGDOC DECIMAL, " &
             " DESXCFGDOC DECIMAL, " &
             " DESYCFGDOC DECIMAL, " &
             " CANXCFGDOC DECIMAL, " &
             " CANYCFGDOC DECIMAL, " &
             " PREXCFGDOC DECIMAL, " &
             " PREYCFGDOC DECIMAL, " &
             " DT1XCFGDOC DECIMAL, " &
             " DT1YCFGDOC DECIMAL " &
             ") "
        Sql(Arregla_Sql(SQ), "", False, True)

        Sql("CREATE UNIQUE INDEX [I_CFGDOC] ON [CFGDOC]([CODCFGDOC])", "", False, True)


        ' ***********************
        ' Asoc
        ' ***********************

        SQ = "ALTER TABLE ASDE ADD DOCASDE CHAR(3)"
        ' ASDE has to exist from Version_141_142 before these three columns can be added to it.
        Sql(Arregla_Sql(SQ), "", False, True)

        SQ = "ALTER TABLE ASDE ADD TIPASDE CHAR(1)"
        Sql(Arregla_Sql(SQ), "", False, True)

        SQ = "ALTER TABLE ASDE ADD NUMASDE DECIMAL"
        Sql(Arregla_Sql(SQ), "", False, True)

        MiVersion = NUEVA_VERSION
        Sql("UPDATE VERSION SET VER = '" & NUEVA_VERSION & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & NUEVA_VERSION & " actualizada"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Adds four character columns to OPE and moves the version on by one step.
    ''' </summary>
    Public Sub Version_142_143()
        Dim NUEVA_VERSION As String

        Dim NUMERO_NUEVO As Integer = CInt(Val(Mid(MiVersion, 3, 3)) + 1)
        NUEVA_VERSION = Mid(MiVersion, 1, 2) & Format(NUMERO_NUEVO, "000")

        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & NUEVA_VERSION & "(" & Glo_Catalogo & ")", False)


        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NUEVA_VERSION & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then
            On Error Resume Next
        End If


        Dim SQ As String

        ' ***********************
        ' Operacio
        ' ***********************

        SQ = "ALTER TABLE OPE ADD ENTOPE CHAR(4)"
        ' ENTOPE, SUCOPE, DIGOPE and CCBOPE are 4, 4, 2 and 10 characters wide, which makes 20
        ' characters across the four new columns.
        Sql(Arregla_Sql(SQ), "", False, True)

        SQ = "ALTER TABLE OPE ADD SUCOPE CHAR(4)"
        Sql(Arregla_Sql(SQ), "", False, True)

        SQ = "ALTER TABLE OPE ADD DIGOPE CHAR(2)"
        Sql(Arregla_Sql(SQ), "", False, True)

        SQ = "ALTER TABLE OPE ADD CCBOPE CHAR(10)"
        Sql(Arregla_Sql(SQ), "", False, True)


        MiVersion = NUEVA_VERSION
        Sql("UPDATE VERSION SET VER = '" & NUEVA_VERSION & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & NUEVA_VERSION & " actualizada"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Creates ASDE in every case, and creates ASOC only outside the SqlServer path.
    ''' </summary>
    Public Sub Version_141_142()
        Dim NUEVA_VERSION As String

        Dim NUMERO_NUEVO As Integer = CInt(Val(Mid(MiVersion, 3, 3)) + 1)
        NUEVA_VERSION = Mid(MiVersion, 1, 2) & Format(NUMERO_NUEVO, "000")

        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & NUEVA_VERSION & "(" & Glo_Catalogo & ")", False)


        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NUEVA_VERSION & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then
            On Error Resume Next
        End If


        Dim SQ As String

        ' ***********************
        ' Asoc
        ' ***********************

        SQ = "CREATE TABLE ASDE ( EMPASDE DECIMAL, " &
             " CODASDE DECIMAL, " &
             " FECASDE DATE, " &
             " ASOASDE CHAR(13), " &
             " BAIASDE DECIMAL, " &
             " PORASDE DECIMAL, " &
             " TRAASDE CHAR(1), " &
             " ESTASDE CHAR(1) " &
             ")  "
        Sql(Arregla_Sql(SQ), "", False, True)

        ' ASDE allows one row per combination of EMPASDE and CODASDE, so CODASDE values may repeat
        ' across different EMPASDE values.
        Sql("CREATE UNIQUE INDEX [I_ASDE] ON [ASDE]([EMPASDE],[CODASDE])", "", False, True)

        ' ASOC and its index are created only when SqlServer is False; on the SqlServer path this
        ' step leaves ASOC untouched. ASOASDE in ASDE is CHAR(13), the same width as CODASOC.
        If Not SqlServer Then

            SQ = "CREATE TABLE ASOC ( CODASOC CHAR(13), " &
                 " NOMASOC CHAR(35) " &
                 ")  "
            Sql(Arregla_Sql(SQ), "", False, True)

            Sql("CREATE UNIQUE INDEX [I_ASOC] ON [ASOC]([CODASOC])", "", False, True)
        End If


        MiVersion = NUEVA_VERSION
        Sql("UPDATE VERSION SET VER = '" & NUEVA_VERSION & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & NUEVA_VERSION & " actualizada"
        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Turns two text columns into MEMO columns without losing their contents, and adds a column to
    ''' DES.
    ''' </summary>
    Public Sub Version_140_141()
        Dim NUEVA_VERSION As String

        Dim NUMERO_NUEVO As Integer = CInt(Val(Mid(MiVersion, 3, 3)) + 1)
        NUEVA_VERSION = Mid(MiVersion, 1, 2) & Format(NUMERO_NUEVO, "000")

        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & NUEVA_VERSION & "(" & Glo_Catalogo & ")", False)


        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NUEVA_VERSION & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then
            On Error Resume Next
        End If


        Dim SQ As String

        ' ***********************
        ' CES
        ' ***********************

        SQ = "ALTER TABLE CES ADD OBSXCES MEMO"
        ' Changing OBSCES to MEMO while keeping its text takes a round trip through the temporary
        ' column OBSXCES. The text is copied out, the old column is dropped, the column is added
        ' again as MEMO, the text is copied back, and the temporary column is dropped. The first
        ' drop must follow the first copy, and the second copy must follow the re-add, or the
        ' contents are gone.
        Sql(Arregla_Sql(SQ), "", False, True)

        SQ = "UPDATE CES SET OBSXCES = OBSCES"
        Sql(Arregla_Sql(SQ), "", False, True)

        SQ = "ALTER TABLE CES DROP COLUMN OBSCES"
        Sql(Arregla_Sql(SQ), "", False, True)

        SQ = "ALTER TABLE CES ADD OBSCES MEMO"
        Sql(Arregla_Sql(SQ), "", False, True)

        SQ = "UPDATE CES SET OBSCES = OBSXCES"
        Sql(Arregla_Sql(SQ), "", False, True)

        SQ = "ALTER TABLE CES DROP COLUMN OBSXCES"
        Sql(Arregla_Sql(SQ), "", False, True)


        ' ***********************
        ' vei
        ' ***********************

        SQ = "ALTER TABLE VEI ADD MOTXVEI MEMO"
        ' MOTVEI, created as CHAR(65) in Version_139_140, goes through the same six-statement
        ' round trip via MOTXVEI to become MEMO.
        Sql(Arregla_Sql(SQ), "", False, True)

        SQ = "UPDATE VEI SET MOTXVEI = MOTVEI"
        Sql(Arregla_Sql(SQ), "", False, True)

        SQ = "ALTER TABLE VEI DROP COLUMN MOTVEI"
        Sql(Arregla_Sql(SQ), "", False, True)

        SQ = "ALTER TABLE VEI ADD MOTVEI MEMO"
        Sql(Arregla_Sql(SQ), "", False, True)

        SQ = "UPDATE VEI SET MOTVEI = MOTXVEI"
        Sql(Arregla_Sql(SQ), "", False, True)

        SQ = "ALTER TABLE VEI DROP COLUMN MOTXVEI"
        Sql(Arregla_Sql(SQ), "", False, True)


        ' ***********************
        ' DES
        ' ***********************

        SQ = "ALTER TABLE DES ADD GRUDES CHAR(10)"
        ' Only the GRUDES column is added here; no statement in this step fills it for existing
        ' DES rows.
        Sql(Arregla_Sql(SQ), "", False, True)
        ' **********************
        ' Finalizamos
        ' **********************

        MiVersion = NUEVA_VERSION
        ' Writing VER last replaces the X-prefixed value written at the start of this step.
        Sql("UPDATE VERSION SET VER = '" & NUEVA_VERSION & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & NUEVA_VERSION & " actualizada"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Creates the VEI table and its unique index.
    ''' </summary>
    Public Sub Version_139_140()
        Dim NUEVA_VERSION As String

        Dim NUMERO_NUEVO As Integer = CInt(Val(Mid(MiVersion, 3, 3)) + 1)
        NUEVA_VERSION = Mid(MiVersion, 1, 2) & Format(NUMERO_NUEVO, "000")

        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & NUEVA_VERSION & "(" & Glo_Catalogo & ")", False)


        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NUEVA_VERSION & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then
            On Error Resume Next
        End If


        Dim SQ As String

        ' ***********************
        ' Vehiculos
        ' ***********************

        SQ = "CREATE TABLE VEI ( MATVEI CHAR(12), " &
             " CLIVEI DECIMAL, " &
             " MODVEI CHAR(35), " &
             " CHAVEI CHAR(25), " &
             " MTRVEI CHAR(25), " &
             " FMAVEI DATE, " &
             " FITVEI DATE, " &
             " COLVEI CHAR(25), " &
             " FURVEI DATE, " &
             " GASVEI CHAR(25), " &
             " FPRVEI DATE, " &
             " KPRVEI DECIMAL, " &
             " MOTVEI CHAR(65) " &
             ")  "
        Sql(Arregla_Sql(SQ), "", False, True)

        ' MATVEI is the unique key, so VEI holds at most one row per MATVEI value.
        Sql("CREATE UNIQUE INDEX [I_VEI] ON [VEI]([MATVEI])", "", False, True)

        ' **********************
        ' Finalizamos
        ' **********************

        MiVersion = NUEVA_VERSION
        Sql("UPDATE VERSION SET VER = '" & NUEVA_VERSION & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & NUEVA_VERSION & " actualizada"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Rebuilds FAS, adds DCO, CHO and DHO, and adds CCO and FAS columns to eight detail tables.
    ''' </summary>
    Public Sub Version_138_139()
        Dim NUEVA_VERSION As String

        Dim NUMERO_NUEVO As Integer = CInt(Val(Mid(MiVersion, 3, 3)) + 1)
        NUEVA_VERSION = Mid(MiVersion, 1, 2) & Format(NUMERO_NUEVO, "000")

        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & NUEVA_VERSION & "(" & Glo_Catalogo & ")", False)


        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NUEVA_VERSION & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then
            On Error Resume Next
        End If


        Dim SQ As String

        ' FAS is dropped before being created again with CODFAS CHAR(4) and DESFAS CHAR(35), which
        ' discards any rows it held.
        Sql("DROP TABLE FAS", "", False, True)
        SQ = "CREATE TABLE FAS ( CODFAS CHAR(4), " &
             " DESFAS CHAR(35) " &
             ") "
        Sql(Arregla_Sql(SQ), "", False, True)

        Sql("CREATE UNIQUE INDEX [I_FAS] ON [FAS]([CODFAS])", "", False, True)


        ' DCO rows are keyed by CCODCO plus LINDCO. FASDCO is CHAR(4), the same width as CODFAS.
        SQ = "CREATE TABLE DCO ( CCODCO CHAR(4), " &
             " LINDCO DECIMAL, " &
             " FASDCO CHAR(4), " &
             " TXTDCO CHAR(35), " &
             " CPRDCO DECIMAL, " &
             " PPRRDCO DECIMAL, " &
             " TPRDCO DECIMAL, " &
             " CRRDCO DECIMAL, " &
             " PRRRDCO DECIMAL, " &
             " TRRDCO DECIMAL, " &
             " CFRDCO DECIMAL, " &
             " PFRRDCO DECIMAL, " &
             " TFRDCO DECIMAL " &
             ")  "
        Sql(Arregla_Sql(SQ), "", False, True)

        Sql("CREATE UNIQUE INDEX [I_DCO] ON [DCO]([CCODCO],[LINDCO])", "", False, True)

        SQ = "ALTER TABLE DRC ADD CcoDrc CHAR(4)"
        ' A CHAR(4) Cco column goes into each of the eight tables DRC, DPC, DAC, DFC, DRP, DPP,
        ' DAP and DFP. Each column is named with its own table's suffix.
        Sql(Arregla_Sql(SQ), "", False, True)

        SQ = "ALTER TABLE DPC ADD CcoDpc CHAR(4)"
        Sql(Arregla_Sql(SQ), "", False, True)

        SQ = "ALTER TABLE DAC ADD CcoDac CHAR(4)"
        Sql(Arregla_Sql(SQ), "", False, True)

        SQ = "ALTER TABLE DFC ADD CcoDfc CHAR(4)"
        Sql(Arregla_Sql(SQ), "", False, True)

        SQ = "ALTER TABLE DRP ADD CcoDrp CHAR(4)"
        Sql(Arregla_Sql(SQ), "", False, True)

        SQ = "ALTER TABLE DPP ADD CcoDpp CHAR(4)"
        Sql(Arregla_Sql(SQ), "", False, True)

        SQ = "ALTER TABLE DAP ADD CcoDap CHAR(4)"
        Sql(Arregla_Sql(SQ), "", False, True)

        SQ = "ALTER TABLE DFP ADD CcoDfp CHAR(4)"
        Sql(Arregla_Sql(SQ), "", False, True)

        SQ = "ALTER TABLE DRC ADD FasDrc CHAR(4)"
        ' The Fas columns follow in the same table order. They are also CHAR(4), matching the
        ' width of CODFAS.
        Sql(Arregla_Sql(SQ), "", False, True)

        SQ = "ALTER TABLE DPC ADD FasDpc CHAR(4)"
        Sql(Arregla_Sql(SQ), "", False, True)

        SQ = "ALTER TABLE DAC ADD FasDac CHAR(4)"
        Sql(Arregla_Sql(SQ), "", False, True)

        SQ = "ALTER TABLE DFC ADD FasDfc CHAR(4)"
        Sql(Arregla_Sql(SQ), "", False, True)

        SQ = "ALTER TABLE DRP ADD FasDrp CHAR(4)"
        Sql(Arregla_Sql(SQ), "", False, True)

        SQ = "ALTER TABLE DPP ADD FasDpp CHAR(4)"
        Sql(Arregla_Sql(SQ), "", False, True)

        SQ = "ALTER TABLE DAP ADD FasDap CHAR(4)"
        Sql(Arregla_Sql(SQ), "", False, True)

        SQ = "ALTER TABLE DFP ADD FasDfp CHAR(4)"
        Sql(Arregla_Sql(SQ), "", False, True)

        ' Removes the PAR row whose CODPAR is 'RESOLUCION'. When no such row exists, the statement
        ' affects nothing.
        Sql("DELETE FROM PAR WHERE CODPAR = 'RESOLUCION'", "", False, True)


        SQ = "CREATE TABLE CHO ( NUMCHO DECIMAL, " &
             " OPECHO DECIMAL, " &
             " PERCHO CHAR(15), " &
             " ANOCHO DECIMAL, " &
             " TXTCHO CHAR(65) " &
             ") "
        Sql(Arregla_Sql(SQ), "", False, True)

        ' CHO allows one row per NUMCHO.
        Sql("CREATE UNIQUE INDEX [I_CHO] ON [CHO]([NUMCHO])", "", False, True)


        SQ = "CREATE TABLE DHO ( CHODHO DECIMAL, " &
             " LINDHO DECIMAL, " &
             " FECDHO DATE, " &
             " CPTDHO CHAR(30), " &
             " HINDHO DECIMAL, " &
             " HFIDHO DECIMAL, " &
             " HORDHO DECIMAL, " &
             " PREDHO DECIMAL, " &
             " CCODHO CHAR(4), " &
             " FASDHO CHAR(4) " &
             ") "
        Sql(Arregla_Sql(SQ), "", False, True)

        ' DHO rows are keyed by CHODHO plus LINDHO. Its CCODHO and FASDHO columns use the same
        ' CHAR(4) width as the Cco and Fas columns added above.
        Sql("CREATE UNIQUE INDEX [I_DHO] ON [DHO]([CHODHO],[LINDHO])", "", False, True)


        ' **********************
        ' Finalizamos
        ' **********************

        MiVersion = NUEVA_VERSION
        ' VER moves from the X-prefixed value to the new version only after every statement above
        ' has been issued.
        Sql("UPDATE VERSION SET VER = '" & NUEVA_VERSION & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & NUEVA_VERSION & " actualizada"
        Application.DoEvents()
    End Sub

End Class
