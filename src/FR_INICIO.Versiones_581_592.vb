' Upgrades the database schema one version step per method, each step working from the shared
' version string MiVersion and the VERSION table. Every method derives the next version from
' MiVersion and stamps VERSION with an X-prefixed copy of the current version. It then applies its
' DDL or data changes and stores the new version in both MiVersion and VERSION. Many statements
' differ by engine through the SqlServer flag, and most are passed through Arregla_Sql before Sql
' runs them. The target version comes only from MiVersion, not from the method name, so the steps
' must be called in ascending order, each after the previous one has advanced MiVersion.
Imports WinCom.Comun_Publico
Imports System.Data.OleDb

Partial Public Class FR_INICIO
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Adds TIMFPA and GREFPA to FPA and PDEBCO to BCO, sets TIMFPA on FPA rows whose description
    ''' contains PAGAR, and inserts an EURIBOR parameter row.
    ''' </summary>
    Public Sub Version_591_592()

        '==========================================
        'ACTUALIZAMOS EL FICHERO DE PARÁMETROS
        Dim Version As String
        Dim Comando As String
        Dim Siguiente As Integer

        ' The first two characters are kept and characters three to five are read as a number and
        ' incremented, e.g. MiVersion "12591" gives 591 + 1 = 592 and Version "12592". Val of
        ' non-numeric text is 0, which gives "001", and 999 becomes "1000", making the string six
        ' characters long.
        Siguiente = Val(Mid(MiVersion, 3, 3)) + 1
        Version = Mid(MiVersion, 1, 2) & Format(Siguiente, "000")

        ' Until the final UPDATE the stored version carries an X prefix, so a run that stops part
        ' way leaves VERSION holding X plus the old version rather than either plain version.
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)

        ' Depura gets the from and to versions and Glo_Catalogo before any change is made, so the
        ' entry exists even if a later statement fails.
        Depura("Actualizando versión " & MiVersion & " a " & Version & "(" & Glo_Catalogo & ")", False)

        ' DoEvents lets the label and the wait cursor repaint before the run of statements blocks
        ' the UI thread.
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Version & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        ' With Iniciando7 set, a failing statement, such as adding a column that already exists,
        ' is skipped and the method still reaches the final version update. Without it, an error
        ' raised here ends the method before the new version is stored.
        If Iniciando7 Then On Error Resume Next
        '/////////////////////////////////////////////////////////////////////////////////
        '/////////////////////////////////////////////////////////////////////////////////
        'INICIO ACTUALIZACION VERSION
        '/////////////////////////////////////////////////////////////////////////////////
        '/////////////////////////////////////////////////////////////////////////////////

        If SqlServer Then

            ' On SQL Server the new columns are NOT NULL with defaults, so existing FPA rows get
            ' 'N' and 0 and existing BCO rows get 0.
            Comando = "ALTER TABLE FPA ADD TIMFPA CHAR(1) NOT NULL DEFAULT 'N'"
            Comando = Arregla_Sql(Comando)
            Sql(Comando, "", False, True)

            Comando = "ALTER TABLE FPA ADD GREFPA DECIMAL NOT NULL DEFAULT 0"
            Comando = Arregla_Sql(Comando)
            Sql(Comando, "", False, True)

            Comando = "ALTER TABLE BCO ADD PDEBCO DECIMAL NOT NULL DEFAULT 0"
            Comando = Arregla_Sql(Comando)
            Sql(Comando, "", False, True)

        Else

            ' The other engine adds the same three columns with no NOT NULL or default clause.
            Comando = "ALTER TABLE FPA ADD TIMFPA CHAR(1)"
            Comando = Arregla_Sql(Comando)
            Sql(Comando, "", False, True)

            Comando = "ALTER TABLE FPA ADD GREFPA DECIMAL"
            Comando = Arregla_Sql(Comando)
            Sql(Comando, "", False, True)

            Comando = "ALTER TABLE BCO ADD PDEBCO DECIMAL"
            Comando = Arregla_Sql(Comando)
            Sql(Comando, "", False, True)

        End If

        ' Runs on both engines after the ALTERs, so TIMFPA already exists. Only rows with PAGAR
        ' anywhere in DESFPA are set to 'S', and the rest keep whatever the ADD gave them.
        Sql("UPDATE FPA SET TIMFPA = 'S' WHERE DESFPA LIKE '%PAGAR%'", "", False, True)

        '=============================================================================
        'AÑADIMOS EL EURIBOR EN PARÁMETROS

        Sql("INSERT INTO PAR ( USUPAR,CODPAR, NOMPAR, VALPAR ) " &
            "VALUES ( 'XTODOS','EURIBOR','Valor actual del EURIBOR','5,486')", "", False, True)

        '=============================================================================
        'FIN ACTUALIZACION VERSION

        MiVersion = Version
        ' Replacing the X-prefixed value with the plain new version marks the step complete.
        ' MiVersion was set just before, so the next method increments from it.
        Sql("UPDATE VERSION SET VER = '" & Version & "'", "", False, True)

        Abriendo.Text = "Nueva versión " & Version & " actualizada"
        Application.DoEvents()

    End Sub
    ''' <summary>
    ''' On SQL Server only, replaces the WDPE column DTTWCPE, added by Version_589_590, with
    ''' DTTWDPE. The other engine gets no change but still advances the version.
    ''' </summary>
    Public Sub Version_590_591()

        '==========================================
        'ACTUALIZAMOS EL FICHERO DE PARÁMETROS
        Dim Version As String
        Dim Comando As String
        Dim Siguiente As Integer

        ' Same derivation as in every step, e.g. "12590" becomes "12591".
        Siguiente = Val(Mid(MiVersion, 3, 3)) + 1
        Version = Mid(MiVersion, 1, 2) & Format(Siguiente, "000")

        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & Version & "(" & Glo_Catalogo & ")", False)

        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Version & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        ' As in the other steps, error skipping covers every statement below, including the final
        ' version update.
        If Iniciando7 Then On Error Resume Next
        '/////////////////////////////////////////////////////////////////////////////////
        '/////////////////////////////////////////////////////////////////////////////////
        'INICIO ACTUALIZACION VERSION
        '/////////////////////////////////////////////////////////////////////////////////
        '/////////////////////////////////////////////////////////////////////////////////

        If SqlServer Then
            ' The drop runs before the add, so values held in DTTWCPE are not carried over to the
            ' new column.
            Comando = "ALTER TABLE WDPE DROP COLUMN DTTWCPE"
            Comando = Arregla_Sql(Comando)
            Sql(Comando, "", False, True)

            Comando = "ALTER TABLE WDPE ADD DTTWDPE DECIMAL"
            Comando = Arregla_Sql(Comando)
            Sql(Comando, "", False, True)
        End If
        '=============================================================================
        'FIN ACTUALIZACION VERSION

        MiVersion = Version
        ' Stored only after both ALTERs have run or been skipped.
        Sql("UPDATE VERSION SET VER = '" & Version & "'", "", False, True)

        Abriendo.Text = "Nueva versión " & Version & " actualizada"
        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Creates table WDES with a key on CODWDES on both engines, then, on SQL Server only, adds
    ''' columns to WCPE and WDPE.
    ''' </summary>
    Public Sub Version_589_590()

        '==========================================
        'ACTUALIZAMOS EL FICHERO DE PARÁMETROS
        Dim Version As String
        Dim Comando As String
        Dim Siguiente As Integer

        Siguiente = Val(Mid(MiVersion, 3, 3)) + 1
        Version = Mid(MiVersion, 1, 2) & Format(Siguiente, "000")

        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & Version & "(" & Glo_Catalogo & ")", False)

        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Version & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        ' Under Iniciando7 a second run of this step skips the CREATE TABLE error when WDES
        ' already exists.
        If Iniciando7 Then On Error Resume Next
        '/////////////////////////////////////////////////////////////////////////////////
        '/////////////////////////////////////////////////////////////////////////////////
        'INICIO ACTUALIZACION VERSION
        '/////////////////////////////////////////////////////////////////////////////////
        '/////////////////////////////////////////////////////////////////////////////////

        Comando = "CREATE TABLE WDES " &
        "( " &
        "CODWDES INTEGER NOT NULL , " &
        " TIPWDES VARCHAR(20) NOT NULL , " &
        " FICWDES VARCHAR(50) NOT NULL , " &
        " ACTWDES CHAR(1) NOT NULL , " &
        " FECWDES DATE NOT NULL , " &
        " TXTWDES MEMO " &
        ")"
        ' The CREATE statement is written with the MEMO type and passed through Arregla_Sql before
        ' it runs on either engine.
        Sql(Arregla_Sql(Comando), "", False, True)
        ' SQL Server gets a clustered primary key on CODWDES and the other engine a unique index
        ' of the same name, so CODWDES must be unique on both.
        If SqlServer Then
            Sql("ALTER TABLE [WDES] WITH NOCHECK ADD CONSTRAINT [I_WDES] PRIMARY KEY CLUSTERED ([CODWDES]) ON [PRIMARY]", "", False, True)
        Else
            Sql("CREATE UNIQUE INDEX [I_WDES] ON [WDES]([CODWDES])", "", False, True)
        End If

        ' Everything in this block runs only on SQL Server, including the nested engine test
        ' below.
        If SqlServer Then
            Comando = "ALTER TABLE WCPE ADD ENVWCPE CHAR(2)"
            Comando = Arregla_Sql(Comando)
            Sql(Comando, "", False, True)

            Comando = "ALTER TABLE WCPE ADD NREWCPE VARCHAR(20)"
            Comando = Arregla_Sql(Comando)
            Sql(Comando, "", False, True)

            ' Version_590_591 later drops this WDPE column and adds DTTWDPE in its place.
            Comando = "ALTER TABLE WDPE ADD DTTWCPE DECIMAL"
            Comando = Arregla_Sql(Comando)
            Sql(Comando, "", False, True)

            If SqlServer Then
                ' NOT NULL with default 'P' gives every existing WDPE row the value 'P'.
                Comando = "ALTER TABLE WDPE ADD ESTWDPE CHAR(1) NOT NULL DEFAULT 'P'"
                Comando = Arregla_Sql(Comando)
                Sql(Comando, "", False, True)
            Else
                Comando = "ALTER TABLE WDPE ADD ESTWDPE CHAR(1)"
                Comando = Arregla_Sql(Comando)
                Sql(Comando, "", False, True)
            End If

        End If
        '=============================================================================
        'FIN ACTUALIZACION VERSION

        MiVersion = Version
        Sql("UPDATE VERSION SET VER = '" & Version & "'", "", False, True)

        Abriendo.Text = "Nueva versión " & Version & " actualizada"
        Application.DoEvents()

    End Sub
    ''' <summary>
    ''' Adds VERART to ART on the non-SQL Server engine only. Version_583_584 adds the same column
    ''' on SQL Server.
    ''' </summary>
    Public Sub Version_588_589()

        '==========================================
        'ACTUALIZAMOS EL FICHERO DE PARÁMETROS
        Dim Version As String
        Dim Comando As String
        Dim Siguiente As Integer

        Siguiente = Val(Mid(MiVersion, 3, 3)) + 1
        Version = Mid(MiVersion, 1, 2) & Format(Siguiente, "000")

        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & Version & "(" & Glo_Catalogo & ")", False)

        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Version & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        ' Error skipping here lets the step finish when VERART already exists.
        If Iniciando7 Then On Error Resume Next
        '/////////////////////////////////////////////////////////////////////////////////
        '/////////////////////////////////////////////////////////////////////////////////
        'INICIO ACTUALIZACION VERSION
        '/////////////////////////////////////////////////////////////////////////////////
        '/////////////////////////////////////////////////////////////////////////////////

        If Not SqlServer Then
            ' Added as a plain nullable DECIMAL, unlike the SQL Server column, which is NOT NULL
            ' DEFAULT 0.
            Comando = "ALTER TABLE ART ADD VERART DECIMAL"
            Comando = Arregla_Sql(Comando)
            Sql(Comando, "", False, True)
        End If

        '=============================================================================
        'FIN ACTUALIZACION VERSION

        MiVersion = Version
        Sql("UPDATE VERSION SET VER = '" & Version & "'", "", False, True)

        Abriendo.Text = "Nueva versión " & Version & " actualizada"
        Application.DoEvents()

    End Sub
    ''' <summary>
    ''' Makes no schema change. It shows a message that this step is no longer available and that
    ''' ITE and RIT must be loaded from another company, then still records the next version.
    ''' </summary>
    Public Sub Version_587_588()

        '==========================================
        'ACTUALIZAMOS EL FICHERO DE PARÁMETROS
        Dim Version As String
        Dim Comando As String
        Dim Siguiente As Integer

        ' The version is derived even though nothing below touches the schema.
        Siguiente = Val(Mid(MiVersion, 3, 3)) + 1
        Version = Mid(MiVersion, 1, 2) & Format(Siguiente, "000")

        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & Version & "(" & Glo_Catalogo & ")", False)

        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Version & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then On Error Resume Next
        '/////////////////////////////////////////////////////////////////////////////////
        '/////////////////////////////////////////////////////////////////////////////////
        'INICIO ACTUALIZACION VERSION
        '/////////////////////////////////////////////////////////////////////////////////
        '/////////////////////////////////////////////////////////////////////////////////

        MsgBox("ESTA VERSIÓN QUE CREA EL PLAN CONTABLE YA NO ESTÁ DISPONIBLE. DEBERÁ CARGAR LOS FICHEROS ITE y RIT DE OTRA EMPRESA MÁS ACTUALIZADA.")


        '=============================================================================
        'FIN ACTUALIZACION VERSION

        MiVersion = Version
        ' Reached once the message box is closed, so the version advances although nothing was
        ' applied.
        Sql("UPDATE VERSION SET VER = '" & Version & "'", "", False, True)

        Abriendo.Text = "Nueva versión " & Version & " actualizada"
        Application.DoEvents()

    End Sub
    ''' <summary>
    ''' Same as Version_587_588: it only shows the message, and the version still advances.
    ''' </summary>
    Public Sub Version_586_587()


        '==========================================
        'ACTUALIZAMOS EL FICHERO DE PARÁMETROS
        Dim Version As String
        Dim Comando As String
        Dim Siguiente As Integer

        Siguiente = Val(Mid(MiVersion, 3, 3)) + 1
        Version = Mid(MiVersion, 1, 2) & Format(Siguiente, "000")

        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & Version & "(" & Glo_Catalogo & ")", False)

        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Version & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then On Error Resume Next
        '/////////////////////////////////////////////////////////////////////////////////
        '/////////////////////////////////////////////////////////////////////////////////
        'INICIO ACTUALIZACION VERSION
        '/////////////////////////////////////////////////////////////////////////////////
        '/////////////////////////////////////////////////////////////////////////////////

        MsgBox("ESTA VERSIÓN QUE CREA EL PLAN CONTABLE YA NO ESTÁ DISPONIBLE. DEBERÁ CARGAR LOS FICHEROS ITE y RIT DE OTRA EMPRESA MÁS ACTUALIZADA.")

        '=============================================================================
        'FIN ACTUALIZACION VERSION

        MiVersion = Version
        ' The stored version moves on, so this step will not be offered again for this database.
        Sql("UPDATE VERSION SET VER = '" & Version & "'", "", False, True)

        Abriendo.Text = "Nueva versión " & Version & " actualizada"
        Application.DoEvents()

    End Sub
    ''' <summary>
    ''' On SQL Server only, recreates the scalar function FN_CCU_DAST.
    ''' </summary>
    Public Sub Version_585_586()


        '==========================================
        'ACTUALIZAMOS EL FICHERO DE PARÁMETROS
        Dim Version As String
        Dim Comando As String
        Dim Siguiente As Integer

        Siguiente = Val(Mid(MiVersion, 3, 3)) + 1
        Version = Mid(MiVersion, 1, 2) & Format(Siguiente, "000")

        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & Version & "(" & Glo_Catalogo & ")", False)

        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Version & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then On Error Resume Next
        '/////////////////////////////////////////////////////////////////////////////////
        '/////////////////////////////////////////////////////////////////////////////////
        'INICIO ACTUALIZACION VERSION
        '/////////////////////////////////////////////////////////////////////////////////
        '/////////////////////////////////////////////////////////////////////////////////

        If SqlServer Then

            Dim Nombre_Obj As String = ""
            Dim sentencia As String = ""

            Nombre_Obj = "FN_CCU_DAST"
            ' The function is dropped first when sysobjects lists it with type FN, because CREATE
            ' FUNCTION fails on a name that already exists. This lets the step run again.
            Sql("IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = '" & Nombre_Obj & "' AND TYPE = 'FN') " &
                     "DROP FUNCTION " & Nombre_Obj, "", False, True)
            ' Returns the highest CUEDAST in DAST for the given TIPDAST and ASIDAST that is also a
            ' CUEBCO in BCO and differs from @CUENTA, or '' when none matches. For example, with
            ' entry lines on accounts 430 and 572, where only 572 is in BCO, @CUENTA '430' gives
            ' '572' and '572' gives ''.
            sentencia = "CREATE FUNCTION " & Nombre_Obj & " (@TIP VARCHAR(1), @ASI INT, @CUENTA VARCHAR(10)) RETURNS VARCHAR(10) AS  " &
                        "BEGIN  " &
                        "DECLARE @CUE VARCHAR(10) " &
                        "SELECT @CUE = ISNULL(MAX(CUEDAST),'') FROM DAST INNER JOIN BCO ON CUEDAST = CUEBCO " &
                        "WHERE TIPDAST = @TIP AND ASIDAST = @ASI AND CUEDAST <> @CUENTA " &
                        "RETURN @CUE " &
                        "END "
            ' Sent as a single batch, because CREATE FUNCTION has to be the only statement in its
            ' batch on SQL Server.
            Sql(sentencia, "", False, True)
        End If
        '=============================================================================
        'FIN ACTUALIZACION VERSION

        MiVersion = Version
        Sql("UPDATE VERSION SET VER = '" & Version & "'", "", False, True)

        Abriendo.Text = "Nueva versión " & Version & " actualizada"
        Application.DoEvents()

    End Sub
    ''' <summary>
    ''' On SQL Server only, drops and recreates tables WCPE and WDPE with primary keys.
    ''' </summary>
    Public Sub Version_584_585()


        '==========================================
        'ACTUALIZAMOS EL FICHERO DE PARÁMETROS
        Dim Version As String
        Dim Comando As String
        Dim Siguiente As Integer

        Siguiente = Val(Mid(MiVersion, 3, 3)) + 1
        Version = Mid(MiVersion, 1, 2) & Format(Siguiente, "000")

        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & Version & "(" & Glo_Catalogo & ")", False)

        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Version & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then On Error Resume Next
        '/////////////////////////////////////////////////////////////////////////////////
        '/////////////////////////////////////////////////////////////////////////////////
        'INICIO ACTUALIZACION VERSION
        '/////////////////////////////////////////////////////////////////////////////////
        '/////////////////////////////////////////////////////////////////////////////////

        If SqlServer Then
            ' OBJECT_ID with type 'U' looks for a user table, so the drop is skipped when WCPE
            ' does not exist. Any rows already in it are discarded.
            Sql("IF OBJECT_ID('WCPE','U') IS NOT NULL DROP TABLE WCPE", "", False, True)
            Sql("CREATE TABLE [dbo].[WCPE]( " &
                        "	[NUMWCPE] [int] NOT NULL, " &
                        "	[CLIWCPE] [int] NOT NULL, " &
                        "	[FECWCPE] [datetime] NOT NULL, " &
                        "	[REFWCPE] [char](30) NOT NULL, " &
                        "	[ESTWCPE] [char](1) NOT NULL) ", "", False, True)

            ' Keyed on NUMWCPE alone, so each number identifies one WCPE row.
            Sql("ALTER TABLE [WCPE] WITH NOCHECK ADD CONSTRAINT [I_WCPE] PRIMARY KEY CLUSTERED ([NUMWCPE]) ON [PRIMARY]", "", False, True)

            ' Same drop-then-create pattern for WDPE, which also loses any existing detail rows.
            Sql("IF OBJECT_ID('WDPE','U') IS NOT NULL DROP TABLE WDPE", "", False, True)
            Sql("CREATE TABLE [dbo].[WDPE]( " &
                        "	[NUMWDPE] [int] NOT NULL, " &
                        "	[LINWDPE] [int] NOT NULL, " &
                        "	[ARTWDPE] [nchar](15) NOT NULL, " &
                        "	[CANWDPE] [decimal](9, 0) NOT NULL ) ", "", False, True)

            Sql("ALTER TABLE [WDPE] WITH NOCHECK ADD CONSTRAINT [I_WDPE] PRIMARY KEY CLUSTERED ([NUMWDPE],[LINWDPE]) ON [PRIMARY]", "", False, True)

        End If
        '=============================================================================
        'FIN ACTUALIZACION VERSION

        MiVersion = Version
        Sql("UPDATE VERSION SET VER = '" & Version & "'", "", False, True)

        Abriendo.Text = "Nueva versión " & Version & " actualizada"
        Application.DoEvents()

    End Sub
    ''' <summary>
    ''' On SQL Server only, gives ART the VERART column, either through the table substitution path
    ''' or through a plain ALTER.
    ''' </summary>
    Public Sub Version_583_584()

        '==========================================
        'ACTUALIZAMOS EL FICHERO DE PARÁMETROS
        Dim Version As String
        Dim Comando As String
        Dim Siguiente As Integer

        Siguiente = Val(Mid(MiVersion, 3, 3)) + 1
        Version = Mid(MiVersion, 1, 2) & Format(Siguiente, "000")

        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & Version & "(" & Glo_Catalogo & ")", False)

        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Version & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then On Error Resume Next
        '/////////////////////////////////////////////////////////////////////////////////
        '/////////////////////////////////////////////////////////////////////////////////
        'INICIO ACTUALIZACION VERSION
        '/////////////////////////////////////////////////////////////////////////////////
        '/////////////////////////////////////////////////////////////////////////////////
        If SqlServer Then

            '=============================================================================
            'INSERTAMOS EL CAMPO EN ART

            If Se_Sustituye_Tabla("ART") Then
                ' When Se_Sustituye_Tabla reports true for ART, no ALTER is issued here. Views
                ' runs only if Haz_Susti_Tablas is also set, and otherwise nothing happens for ART
                ' in this branch.
                If Haz_Susti_Tablas Then
                    Views()
                End If
            Else
                ' NOT NULL DEFAULT 0 fills existing ART rows with 0.
                Comando = "ALTER TABLE ART ADD VERART DECIMAL NOT NULL DEFAULT 0"
                Comando = Arregla_Sql(Comando)
                Sql(Comando, "", False, True)
            End If

        End If

        '=============================================================================
        'FIN ACTUALIZACION VERSION

        MiVersion = Version
        ' Stored whichever ART branch was taken, including the one that did nothing.
        Sql("UPDATE VERSION SET VER = '" & Version & "'", "", False, True)

        Abriendo.Text = "Nueva versión " & Version & " actualizada"
        Application.DoEvents()

    End Sub
    ''' <summary>
    ''' Creates the tables M_ECO, M_CPT and M_SUB, but only when Empresa returns true for either of
    ''' the two codes tested. For any other company the step only advances the version.
    ''' </summary>
    Public Sub Version_582_583()

        '==========================================
        'ACTUALIZAMOS EL FICHERO DE PARÁMETROS
        Dim Version As String
        Dim Comando As String
        Dim Siguiente As Integer

        Siguiente = Val(Mid(MiVersion, 3, 3)) + 1
        Version = Mid(MiVersion, 1, 2) & Format(Siguiente, "000")

        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & Version & "(" & Glo_Catalogo & ")", False)

        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Version & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then On Error Resume Next
        '/////////////////////////////////////////////////////////////////////////////////
        '/////////////////////////////////////////////////////////////////////////////////
        'INICIO ACTUALIZACION VERSION
        '/////////////////////////////////////////////////////////////////////////////////
        '/////////////////////////////////////////////////////////////////////////////////
        '=============================================================================

        'CREAMOS LAS TABLAS EN CONTABILIDAD ECONÓMICA

        If Empresa("GARBEBEX") Or Empresa("LORLALIO") Then

            ' Built with a MEMO column and passed through Arregla_Sql like the other cross-engine
            ' CREATE statements. OPEM_ECO and OBSM_ECO are the only columns that may be null.
            Comando = "CREATE TABLE M_ECO ( CODM_ECO INTEGER NOT NULL ,  EJEM_ECO INTEGER NOT NULL ,  MESM_ECO INTEGER NOT NULL ,  CPTM_ECO CHAR(3) NOT NULL ,  SUBM_ECO CHAR(3) NOT NULL ,  CCOM_ECO CHAR(6) NOT NULL ,  OPEM_ECO INTEGER,  INGM_ECO DECIMAL NOT NULL , GASM_ECO DECIMAL NOT NULL , OBSM_ECO MEMO )"
            Comando = Arregla_Sql(Comando)
            Sql(Comando, "", False, True)
            ' Single-line If: SQL Server gets a clustered primary key and the other engine a
            ' unique index, both on CODM_ECO.
            If SqlServer Then Sql("ALTER TABLE [M_ECO] WITH NOCHECK ADD CONSTRAINT [I_M_ECO] PRIMARY KEY CLUSTERED ([CODM_ECO]) ON [PRIMARY]", "", False, True) Else Sql("CREATE UNIQUE INDEX [I_M_ECO] ON [M_ECO]([CODM_ECO])", "", False, True)

            ' M_CPT and M_SUB are keyed on their three-character codes in the same
            ' engine-dependent way.
            Comando = "CREATE TABLE M_CPT ( CODM_CPT CHAR(3) NOT NULL ,  DESM_CPT CHAR(35) NOT NULL )"
            Comando = Arregla_Sql(Comando)
            Sql(Comando, "", False, True)
            If SqlServer Then Sql("ALTER TABLE [M_CPT] WITH NOCHECK ADD CONSTRAINT [I_M_CPT] PRIMARY KEY CLUSTERED ([CODM_CPT]) ON [PRIMARY]", "", False, True) Else Sql("CREATE UNIQUE INDEX [I_M_CPT] ON [M_CPT]([CODM_CPT])", "", False, True)

            Comando = "CREATE TABLE M_SUB ( CODM_SUB CHAR(3) NOT NULL ,  DESM_SUB CHAR(35) NOT NULL )"
            Comando = Arregla_Sql(Comando)
            Sql(Comando, "", False, True)
            If SqlServer Then Sql("ALTER TABLE [M_SUB] WITH NOCHECK ADD CONSTRAINT [I_M_SUB] PRIMARY KEY CLUSTERED ([CODM_SUB]) ON [PRIMARY]", "", False, True) Else Sql("CREATE UNIQUE INDEX [I_M_SUB] ON [M_SUB]([CODM_SUB])", "", False, True)

        End If

        '=============================================================================
        'FIN ACTUALIZACION VERSION

        MiVersion = Version
        ' Companies that skipped the table creation still reach this update, so the step is never
        ' retried for them.
        Sql("UPDATE VERSION SET VER = '" & Version & "'", "", False, True)

        Abriendo.Text = "Nueva versión " & Version & " actualizada"
        Application.DoEvents()

    End Sub
    ''' <summary>
    ''' Message-only step like Version_587_588, and the version still advances.
    ''' </summary>
    Public Sub Version_581_582()

        '==========================================
        'ACTUALIZAMOS EL FICHERO DE PARÁMETROS
        Dim Version As String
        Dim Comando As String
        Dim Siguiente As Integer

        Siguiente = Val(Mid(MiVersion, 3, 3)) + 1
        Version = Mid(MiVersion, 1, 2) & Format(Siguiente, "000")

        ' The X marker is written even though this step makes no change.
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & Version & "(" & Glo_Catalogo & ")", False)

        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Version & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then On Error Resume Next
        '/////////////////////////////////////////////////////////////////////////////////
        '/////////////////////////////////////////////////////////////////////////////////
        'INICIO ACTUALIZACION VERSION
        '/////////////////////////////////////////////////////////////////////////////////
        '/////////////////////////////////////////////////////////////////////////////////

        MsgBox("ESTA VERSIÓN QUE CREA EL PLAN CONTABLE YA NO ESTÁ DISPONIBLE. DEBERÁ CARGAR LOS FICHEROS ITE y RIT DE OTRA EMPRESA MÁS ACTUALIZADA.")

        '=============================================================================
        'FIN ACTUALIZACION VERSION

        MiVersion = Version
        ' Closing the message is enough to record the new version.
        Sql("UPDATE VERSION SET VER = '" & Version & "'", "", False, True)

        Abriendo.Text = "Nueva versión " & Version & " actualizada"
        Application.DoEvents()

    End Sub

End Class
