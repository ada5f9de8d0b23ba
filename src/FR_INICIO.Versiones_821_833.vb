' Upgrades the database schema one version step at a time, each Version_ sub moving from the
' version held in MiVersion to the next one. Every step follows the same path: it derives the next
' version string from MiVersion, writes the current version with an X prefix into VERSION, reports
' progress through Depura and the Abriendo label, runs its own ALTER, CREATE or data statements
' through Sql, and then stores the new version both in MiVersion and in VERSION. Each step reads
' MiVersion as the previous step left it, so the steps must run in ascending order, one after
' another. When Iniciando7 is set, On Error Resume Next lets a step continue past a statement that
' raises an error, such as adding a column that already exists. SqlServer chooses between
' engine-specific statements, and Se_Sustituye_Tabla decides whether some tables are altered.
Imports System.Math
Imports System.Data.SqlClient
Imports System.Security.Cryptography
Imports System.Net.Http
Imports MailKit
Imports MailKit.Net.Smtp
Imports MailKit.Net.Imap
Imports MimeKit
'Imports System.Windows.Forms.CheckState
Imports CrystalDecisions.CrystalReports.Engine

Partial Public Class FR_INICIO
    Inherits System.Windows.Forms.Form

    Sub Version_832_833()
        Dim Ver_Nueva As String
        Dim Aux As Integer

        ' The three characters after the first two are read as a number and incremented, so a
        ' MiVersion ending in 832 gives Aux 833. Format pads to three digits, so 5 would give 005.
        ' Val returns 0 for non-numeric text, which gives 001, and 999 would give the four-digit
        ' 1000.
        Aux = Val(Mid(MiVersion, 3, 3)) + 1
        ' The first two characters are kept unchanged, so only the last three move, and a prefix
        ' followed by 832 becomes the same prefix followed by 833.
        Ver_Nueva = Mid(MiVersion, 1, 2) & Format(Aux, "000")
        ' Marks the upgrade as in progress by storing the old version prefixed with X. The row
        ' only returns to a plain version number at the end of the step, so an interrupted step
        ' leaves the X value behind.
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & Ver_Nueva & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Ver_Nueva & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        ' DoEvents lets the label and the wait cursor repaint before the slow schema statements
        ' block the UI thread.
        Application.DoEvents()

        'MANTENIMIENTO
        If Iniciando7 Then On Error Resume Next
        ' These columns are added only when Se_Sustituye_Tabla returns False for ART. Each
        ' statement passes through Arregla_Sql first, whereas the VERSION updates go to Sql as
        ' written.
        If Not Se_Sustituye_Tabla("ART") Then
            Sql(Arregla_Sql("ALTER TABLE ART ADD WEBACTART CHAR(1)"), "", False, True)
            Sql(Arregla_Sql("ALTER TABLE ART ADD WEBCODART INTEGER"), "", False, True)
            Sql(Arregla_Sql("ALTER TABLE ART ADD WEBDESART VARCHAR(150)"), "", False, True)
            Sql(Arregla_Sql("ALTER TABLE ART ADD WEBDSSART MEMO"), "", False, True)
            Sql(Arregla_Sql("ALTER TABLE ART ADD WEBDELART MEMO"), "", False, True)
        End If


        'Poner una nueva version
        MiVersion = Ver_Nueva
        ' MiVersion already holds the new value before this write, so the next step computes its
        ' version from it. This UPDATE also replaces the X-prefixed marker written at the start.
        Sql("UPDATE VERSION SET VER = '" & Ver_Nueva & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & Ver_Nueva & " actualizada"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Widens the reference columns of FEX and FRX to VARCHAR(30) with no table check, so these
    ''' statements run on every database that reaches this step.
    ''' </summary>
    Sub Version_831_832()
        Dim Ver_Nueva As String
        Dim Aux As Integer

        Aux = Val(Mid(MiVersion, 3, 3)) + 1
        Ver_Nueva = Mid(MiVersion, 1, 2) & Format(Aux, "000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & Ver_Nueva & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Ver_Nueva & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        'MANTENIMIENTO
        If Iniciando7 Then On Error Resume Next
        'Para permitir albaranes de varios suplidores de exportación con los mismos numeros
        Sql(Arregla_Sql("ALTER TABLE FEX ALTER COLUMN SREFEX VARCHAR(30)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE FEX ALTER COLUMN NREFEX VARCHAR(30)"), "", False, True)
        ' FRX gets the same widening as FEX, so both tables hold references of the same length.
        Sql(Arregla_Sql("ALTER TABLE FRX ALTER COLUMN SREFRX VARCHAR(30)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE FRX ALTER COLUMN NREFRX VARCHAR(30)"), "", False, True)

        'Poner una nueva version
        MiVersion = Ver_Nueva
        Sql("UPDATE VERSION SET VER = '" & Ver_Nueva & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & Ver_Nueva & " actualizada"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Creates FN_ULT_CIE only on SQL Server. On other engines this step only advances the version.
    ''' </summary>
    Sub Version_830_831()
        Dim Ver_Nueva As String
        Dim Aux As Integer

        Aux = Val(Mid(MiVersion, 3, 3)) + 1
        Ver_Nueva = Mid(MiVersion, 1, 2) & Format(Aux, "000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & Ver_Nueva & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Ver_Nueva & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        'MANTENIMIENTO
        If Iniciando7 Then On Error Resume Next
        If SqlServer Then
            Dim Funcion As String

            'Funcion para averiguar la última caja
            Funcion = "FN_ULT_CIE"
            ' Drops any existing scalar function of that name first, so CREATE FUNCTION succeeds
            ' when the step is run again.
            Sql("IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = '" & Funcion & "' AND TYPE = 'FN') DROP FUNCTION " & Funcion, "", False, True)
            ' The function returns the highest CODCAJ of class 99 for the given register. If
            ' FN_PAR('TPVOBLAPE') is 'S', it looks on @FECHA at or before @HORA; otherwise it
            ' looks strictly before that date and hour. For example, with rows on @FECHA at 10.00
            ' and 14.30 and @HORA 14.30, 'S' includes 14.30, while any other value includes only
            ' 10.00. If the first query yields 0, it falls back to any class 99 row on or before
            ' @FECHA at any hour, and 0 still means none was found.
            Sql("CREATE FUNCTION " & Funcion & "(@CAJA INT, @FECHA VARCHAR(10), @HORA DECIMAL(6,2)) RETURNS INT AS " &
                "BEGIN " &
                "DECLARE @VALOR INT " &
                "IF (SELECT DBO.FN_PAR('TPVOBLAPE')) = 'S' " &
                " 	SELECT @VALOR = ISNULL(MAX(CODCAJ),0) FROM CAJ WHERE FECCAJ = @FECHA AND CAJCAJ = @CAJA AND CLACAJ = '99' AND HORCAJ <= @HORA " &
                "ELSE" &
                " 	SELECT @VALOR = ISNULL(MAX(CODCAJ),0) FROM CAJ WHERE (FECCAJ < @FECHA OR (FECCAJ = @FECHA AND HORCAJ < @HORA)) AND CAJCAJ = @CAJA AND CLACAJ = '99' " &
                "IF @VALOR = 0 " &
                " 	SELECT @VALOR = ISNULL(MAX(CODCAJ),0) FROM CAJ WHERE FECCAJ <= @FECHA AND CAJCAJ = @CAJA AND CLACAJ = '99' " &
                "RETURN @VALOR " &
                "END ", "", False, True)
        End If


        'Poner una nueva version
        MiVersion = Ver_Nueva
        Sql("UPDATE VERSION SET VER = '" & Ver_Nueva & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & Ver_Nueva & " actualizada"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Adds MODBAL to BAL with no Se_Sustituye_Tabla check and without passing through Arregla_Sql.
    ''' </summary>
    Sub Version_829_830()
        Dim Ver_Nueva As String
        Dim Aux As Integer

        Aux = Val(Mid(MiVersion, 3, 3)) + 1
        Ver_Nueva = Mid(MiVersion, 1, 2) & Format(Aux, "000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & Ver_Nueva & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Ver_Nueva & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        'MANTENIMIENTO
        If Iniciando7 Then On Error Resume Next
        Sql("ALTER TABLE BAL ADD MODBAL VARCHAR(15)", "", False, True)

        'Poner una nueva version
        MiVersion = Ver_Nueva
        Sql("UPDATE VERSION SET VER = '" & Ver_Nueva & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & Ver_Nueva & " actualizada"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Adds a SMALLDATETIME column to each of PRO, CLI, AGE, CLP and PRP, but only the first three
    ''' are checked with Se_Sustituye_Tabla.
    ''' </summary>
    Sub Version_828_829()
        Dim Ver_Nueva As String
        Dim Aux As Integer

        Aux = Val(Mid(MiVersion, 3, 3)) + 1
        Ver_Nueva = Mid(MiVersion, 1, 2) & Format(Aux, "000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & Ver_Nueva & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Ver_Nueva & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        'MANTENIMIENTO
        If Iniciando7 Then On Error Resume Next
        If Not Se_Sustituye_Tabla("PRO") Then Sql("ALTER TABLE PRO ADD FNAPRO SMALLDATETIME", "", False, True)
        If Not Se_Sustituye_Tabla("CLI") Then Sql("ALTER TABLE CLI ADD FNACLI SMALLDATETIME", "", False, True)
        If Not Se_Sustituye_Tabla("AGE") Then Sql("ALTER TABLE AGE ADD FNAAGE SMALLDATETIME", "", False, True)
        ' CLP and PRP are altered even when the checks above skip PRO, CLI or AGE.
        Sql("ALTER TABLE CLP ADD FNACLP SMALLDATETIME", "", False, True)
        Sql("ALTER TABLE PRP ADD FNAPRP SMALLDATETIME", "", False, True)

        'Poner una nueva version
        MiVersion = Ver_Nueva
        Sql("UPDATE VERSION SET VER = '" & Ver_Nueva & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & Ver_Nueva & " actualizada"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Has no maintenance statements. It only writes the X marker, reports progress and advances
    ''' the version number by one.
    ''' </summary>
    Sub Version_827_828()
        Dim Ver_Nueva As String
        Dim Aux As Integer

        Aux = Val(Mid(MiVersion, 3, 3)) + 1
        Ver_Nueva = Mid(MiVersion, 1, 2) & Format(Aux, "000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & Ver_Nueva & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Ver_Nueva & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        'MANTENIMIENTO
        If Iniciando7 Then On Error Resume Next

        'Poner una nueva version
        MiVersion = Ver_Nueva
        Sql("UPDATE VERSION SET VER = '" & Ver_Nueva & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & Ver_Nueva & " actualizada"
        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Rebuilds the DGEX rows with DOCDGEX 'FAC' from the CAP rows linked to each CFP, and does so
    ''' only on SQL Server.
    ''' </summary>
    Sub Version_826_827()
        Dim Ver_Nueva As String
        Dim Aux As Integer

        Aux = Val(Mid(MiVersion, 3, 3)) + 1
        Ver_Nueva = Mid(MiVersion, 1, 2) & Format(Aux, "000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & Ver_Nueva & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Ver_Nueva & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        'MANTENIMIENTO
        If Iniciando7 Then On Error Resume Next
        'Ahora es posible hacer más de una factura de exportación por grupo de entrada
        If SqlServer Then
            ' The constraint FK_DGEX_CAP is dropped before rows are deleted and re-inserted, and
            ' this step does not create it again.
            Sql("ALTER TABLE DGEX DROP CONSTRAINT FK_DGEX_CAP", "", False, True)
            ' Existing FAC rows are cleared before the insert below rebuilds DGEX rows from CFP.
            Sql("DELETE FROM DGEX WHERE DOCDGEX = 'FAC'", "", False, True)
            Sql("INSERT INTO DGEX SELECT DOCCFP, TIPCFP, NUMCFP, (NUMCAP * 1000) + X.LINDGEX, X.CODDGEX, X.DESDGEX, X.FECDGEX, X.IMPDGEX FROM CFP INNER JOIN CAP ON VA0CAP = DOCCFP AND VA1CAP = TIPCFP AND VA2CAP = NUMCFP INNER JOIN DGEX X ON DOCCAP = DOCDGEX AND TIPCAP = TIPDGEX AND NUMCAP = NUMDGEX", "", False, True)
        End If

        'Poner una nueva version
        MiVersion = Ver_Nueva
        Sql("UPDATE VERSION SET VER = '" & Ver_Nueva & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & Ver_Nueva & " actualizada"
        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Adds three columns to PRO unless Se_Sustituye_Tabla returns True for PRO.
    ''' </summary>
    Sub Version_825_826()
        Dim Ver_Nueva As String
        Dim Aux As Integer

        Aux = Val(Mid(MiVersion, 3, 3)) + 1
        Ver_Nueva = Mid(MiVersion, 1, 2) & Format(Aux, "000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & Ver_Nueva & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Ver_Nueva & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        'MANTENIMIENTO
        If Iniciando7 Then On Error Resume Next
        If Not Se_Sustituye_Tabla("PRO") Then
            Sql("ALTER TABLE PRO ADD REGSANPRO VARCHAR(15)", "", False, True)
            Sql("ALTER TABLE PRO ADD CADSANPRO SMALLDATETIME", "", False, True)
            Sql("ALTER TABLE PRO ADD HOMSANPRO CHAR(1)", "", False, True)
        End If


        'Poner una nueva version
        MiVersion = Ver_Nueva
        Sql("UPDATE VERSION SET VER = '" & Ver_Nueva & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & Ver_Nueva & " actualizada"
        Application.DoEvents()

    End Sub

    Sub Version_824_825()
        Dim Ver_Nueva As String
        Dim Aux As Integer
        Dim Rs As DataSet

        Aux = Val(Mid(MiVersion, 3, 3)) + 1
        Ver_Nueva = Mid(MiVersion, 1, 2) & Format(Aux, "000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & Ver_Nueva & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Ver_Nueva & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        'MANTENIMIENTO
        If Iniciando7 Then On Error Resume Next
        '---- Para la tabla de introducción de fechas en caja
        Rs = Sel("SELECT * FROM DIEPLA", "", "", False, False, "", "", False)
        ' The column list of a SELECT * result shows whether FECDIEPLA already exists. The ALTER
        ' therefore runs only when IndexOf returns -1, and only on SQL Server.
        If Rs.Tables(0).Columns.IndexOf("FECDIEPLA") = -1 Then
            ' Existing rows need a value for a NOT NULL column, so the DEFAULT fills them with
            ' 01/01/1900.
            If SqlServer Then Sql("ALTER TABLE DIEPLA ADD FECDIEPLA SMALLDATETIME NOT NULL DEFAULT '01/01/1900'", "", False, True)
        End If

        'Poner una nueva version
        MiVersion = Ver_Nueva
        Sql("UPDATE VERSION SET VER = '" & Ver_Nueva & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & Ver_Nueva & " actualizada"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Adds PVPBASTC1 to TC1 with no table check.
    ''' </summary>
    Sub Version_823_824()
        Dim Ver_Nueva, Orden As String
        Dim Aux As Integer

        Aux = Val(Mid(MiVersion, 3, 3)) + 1
        Ver_Nueva = Mid(MiVersion, 1, 2) & Format(Aux, "000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & Ver_Nueva & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Ver_Nueva & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()


        'MANTENIMIENTO
        If Iniciando7 Then On Error Resume Next
        '---- Para el pvp en el base
        Orden = "ALTER TABLE TC1 ADD PVPBASTC1 CHAR(1)"
        Sql(Arregla_Sql(Orden), "", False, True)

        'Poner una nueva version
        MiVersion = Ver_Nueva
        Sql("UPDATE VERSION SET VER = '" & Ver_Nueva & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & Ver_Nueva & " actualizada"
        Application.DoEvents()
    End Sub

    Sub Version_822_823()
        Dim Ver_Nueva, Orden As String
        Dim Aux As Integer

        Aux = Val(Mid(MiVersion, 3, 3)) + 1
        Ver_Nueva = Mid(MiVersion, 1, 2) & Format(Aux, "000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & Ver_Nueva & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Ver_Nueva & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()


        'MANTENIMIENTO
        If Iniciando7 Then On Error Resume Next
        ' The four ARA columns are added only when Se_Sustituye_Tabla returns False. DECIMAL is
        ' given no precision, so the engine's default precision and scale apply.
        If Not Se_Sustituye_Tabla("ARA") Then
            Orden = "ALTER TABLE ARA ADD CAPENTARA DECIMAL"
            Sql(Arregla_Sql(Orden), "", False, True)
            Orden = "ALTER TABLE ARA ADD FIBARA DECIMAL"
            Sql(Arregla_Sql(Orden), "", False, True)
            Orden = "ALTER TABLE ARA ADD AZUARA DECIMAL"
            Sql(Arregla_Sql(Orden), "", False, True)
            Orden = "ALTER TABLE ARA ADD OBSARA MEMO"
            Sql(Arregla_Sql(Orden), "", False, True)
        End If

        '---- Para el nombre del conductor
        Orden = "ALTER TABLE CAC ADD MAT1CAC VARCHAR(12)"
        ' MAT1CAC and MAT2CAC, like the driver columns below, are added to CAC without a
        ' Se_Sustituye_Tabla check.
        Sql(Arregla_Sql(Orden), "", False, True)
        Orden = "ALTER TABLE CAC ADD MAT2CAC VARCHAR(12)"
        Sql(Arregla_Sql(Orden), "", False, True)
        '----- Para la tabla de ultimos conductores
        Orden = "ALTER TABLE CAC ADD CODCONDCAC INTEGER"
        Sql(Arregla_Sql(Orden), "", False, True)
        Orden = "ALTER TABLE CAC ADD NOMCONDCAC VARCHAR(50)"
        Sql(Arregla_Sql(Orden), "", False, True)
        Orden = "ALTER TABLE CAC ADD DNICONDCAC VARCHAR(20)"
        Sql(Arregla_Sql(Orden), "", False, True)

        ' Creación de tablas
        Orden = "CREATE TABLE COND ( " &
            "CODCOND INTEGER NOT NULL ,  " &
            "NOMCOND VARCHAR(50) , " &
            "DNICOND VARCHAR(20) , " &
            "OBSCOND MEMO " &
            ") "
        ' CREATE TABLE has no existence check, so running this step a second time relies on the
        ' resulting error being skipped.
        Sql(Arregla_Sql(Orden), "", False, True)

        ' Creación de Indices
        If SqlServer Then
            ' On SQL Server the key is a clustered primary key named I_COND. Other engines get a
            ' unique index of the same name on CODCOND.
            Sql("ALTER TABLE [COND] WITH NOCHECK ADD CONSTRAINT [I_COND] PRIMARY KEY CLUSTERED ([CODCOND]) ON [PRIMARY]", "", False, True)
        Else
            Sql("CREATE UNIQUE INDEX [I_COND] ON [COND]([CODCOND])", "", False, True)
        End If

        'Poner una nueva version
        MiVersion = Ver_Nueva
        Sql("UPDATE VERSION SET VER = '" & Ver_Nueva & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & Ver_Nueva & " actualizada"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Widens EMAFAUETI in FAUETI to VARCHAR(150), and is the earliest upgrade step among these.
    ''' </summary>
    Sub Version_821_822()
        Dim Ver_Nueva, Orden As String
        Dim Aux As Integer

        Aux = Val(Mid(MiVersion, 3, 3)) + 1
        Ver_Nueva = Mid(MiVersion, 1, 2) & Format(Aux, "000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & Ver_Nueva & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Ver_Nueva & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()


        'MANTENIMIENTO
        If Iniciando7 Then On Error Resume Next
        '---- Para la apl de email ampliada
        Orden = "ALTER TABLE FAUETI ALTER COLUMN EMAFAUETI VARCHAR(150)"
        Sql(Arregla_Sql(Orden), "", False, True)

        'Poner una nueva version
        MiVersion = Ver_Nueva
        Sql("UPDATE VERSION SET VER = '" & Ver_Nueva & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & Ver_Nueva & " actualizada"
        Application.DoEvents()
    End Sub

End Class
