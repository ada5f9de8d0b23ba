' Schema upgrade steps, one per method, each raising the stored database version by one. A step
' first writes an X-prefixed copy of the current version to VERSION.VER, logs the change and shows
' progress on the Abriendo label. It then runs its ALTER or CREATE statements through Datos.Sql,
' and stores the new version in both MiVersion and VER. Every step derives its target from the
' shared MiVersion field rather than from its own name, so the steps must run in ascending order
' starting with Version_1115_1116, each reading the value the previous one left. Some steps call
' Version8.Views just before the new version is recorded.
Partial Public Class FR_INICIO
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Adds a one-character column to CLI and to PRO, each only when
    ''' Comun_Publico.Se_Sustituye_Tabla returns False for that table name, then runs Version8.Views
    ''' and records the new version.
    ''' </summary>
    Public Sub Version_1124_1125()
        Dim Nueva_Ver As String

        Dim Numero As Integer
        ' Characters 3 to 6 of MiVersion hold the numeric counter and are incremented; for
        ' example, with those characters reading 1124, Numero becomes 1125. Val reads only a
        ' leading number and yields 0 when there is none, which would make the new counter 1.
        Numero = Val(Mid(MiVersion, 3, 4)) + 1
        ' The first two characters are kept unchanged and the format string 0000 restores leading
        ' zeros, so a counter of 99 becomes the text 0100 after its increment to 100, keeping the
        ' version six characters long.
        Nueva_Ver = Mid(MiVersion, 1, 2) + Format(Numero, "0000")
        ' Until the final UPDATE at the end of this method runs, VER holds the old version
        ' prefixed with X, so a step that stops partway leaves that marker in the table instead of
        ' either valid version.
        Datos.Sql("UPDATE VERSION SET VER = 'X" + MiVersion + "'", "", False, True)
        Depura("Actualizando versión " + MiVersion + " a " + Nueva_Ver + "(" + Glo_Catalogo + ")", False)

        ' The label names the catalogue being upgraded and both versions, and DoEvents lets the
        ' label and the wait cursor repaint before the statements below run.
        Abriendo.Text = "(" + Glo_Catalogo + ") Actualizando versión " + MiVersion + " a " + Nueva_Ver + ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        ' Once executed, On Error Resume Next stays in force for the rest of the procedure. When
        ' Iniciando7 is True, a failing statement, such as adding a column that already exists, is
        ' skipped and the step still records the new version. When it is False, any error leaves
        ' this method before VER is rewritten, so the X marker remains.
        If Iniciando7 Then
            On Error Resume Next
        End If

        ' When Se_Sustituye_Tabla returns True for CLI, this step adds nothing to that table; the
        ' same test is repeated separately for PRO.
        If Not Comun_Publico.Se_Sustituye_Tabla("CLI") Then
            Datos.Sql(Comun_Publico.Arregla_Sql("ALTER TABLE CLI ADD MARCADOCLI CHAR(1)"), "", False, True)
        End If
        If Not Comun_Publico.Se_Sustituye_Tabla("PRO") Then
            Datos.Sql(Comun_Publico.Arregla_Sql("ALTER TABLE PRO ADD MARCADOPRO CHAR(1)"), "", False, True)
        End If

        ' Called only after both column additions have been attempted and before MiVersion or VER
        ' changes.
        Version8.Views()
        ' MiVersion is updated before the write so the next step in the sequence computes its own
        ' target from this new value.
        MiVersion = Nueva_Ver
        ' Only here is the X marker replaced by the plain new version, which marks the step as
        ' finished.
        Datos.Sql("UPDATE VERSION SET VER = '" & Nueva_Ver & "'", "", False, True)

        Abriendo.Text = "Nueva versión " + Nueva_Ver + " actualizada"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Adds a three-character SIICLV column to each of CAS, CFC and CFP, passing each statement
    ''' through Arregla_Sql before Datos.Sql, then runs Version8.Views.
    ''' </summary>
    Public Sub Version_1123_1124()
        Dim Nueva_Ver As String
        Dim X As String = ""

        Dim Numero As Integer
        Numero = Val(Mid(MiVersion, 3, 4)) + 1
        Nueva_Ver = Mid(MiVersion, 1, 2) + Format(Numero, "0000")
        Datos.Sql("UPDATE VERSION SET VER = 'X" + MiVersion + "'", "", False, True)
        Depura("Actualizando versión " + MiVersion + " a " + Nueva_Ver + "(" + Glo_Catalogo + ")", False)

        Abriendo.Text = "(" + Glo_Catalogo + ") Actualizando versión " + MiVersion + " a " + Nueva_Ver + ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then
            On Error Resume Next
        End If

        ' With errors suppressed, each ALTER runs on its own, so a failure on CAS does not stop
        ' the additions to CFC and CFP.
        X = "ALTER TABLE CAS ADD SIICLVCAS CHAR(3)"
        Datos.Sql(Arregla_Sql(X), "", False, True)

        X = "ALTER TABLE CFC ADD SIICLVCFC CHAR(3)"
        Datos.Sql(Arregla_Sql(X), "", False, True)

        X = "ALTER TABLE CFP ADD SIICLVCFP CHAR(3)"
        Datos.Sql(Arregla_Sql(X), "", False, True)

        Version8.Views()
        MiVersion = Nueva_Ver
        Datos.Sql("UPDATE VERSION SET VER = '" & Nueva_Ver & "'", "", False, True)

        Abriendo.Text = "Nueva versión " + Nueva_Ver + " actualizada"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Adds four columns to POR, one INTEGER and three DECIMAL. Unlike Version_1123_1124 it does
    ''' not call Version8.Views before recording the new version.
    ''' </summary>
    Public Sub Version_1122_1123()
        Dim Nueva_Ver As String
        Dim X As String = ""

        Dim Numero As Integer
        Numero = Val(Mid(MiVersion, 3, 4)) + 1
        Nueva_Ver = Mid(MiVersion, 1, 2) + Format(Numero, "0000")
        Datos.Sql("UPDATE VERSION SET VER = 'X" + MiVersion + "'", "", False, True)
        Depura("Actualizando versión " + MiVersion + " a " + Nueva_Ver + "(" + Glo_Catalogo + ")", False)

        Abriendo.Text = "(" + Glo_Catalogo + ") Actualizando versión " + MiVersion + " a " + Nueva_Ver + ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        ' The same error rule as in the other steps applies: without Iniciando7, the first failing
        ' ALTER ends the step with VER still marked with X.
        If Iniciando7 Then
            On Error Resume Next
        End If

        X = "ALTER TABLE POR ADD FPAC01POR INTEGER"
        Datos.Sql(Arregla_Sql(X), "", False, True)

        X = "ALTER TABLE POR ADD FPAI01POR DECIMAL"
        Datos.Sql(Arregla_Sql(X), "", False, True)

        X = "ALTER TABLE POR ADD IMPI01POR DECIMAL"
        Datos.Sql(Arregla_Sql(X), "", False, True)

        X = "ALTER TABLE POR ADD IMPP01POR DECIMAL"
        Datos.Sql(Arregla_Sql(X), "", False, True)

        MiVersion = Nueva_Ver
        Datos.Sql("UPDATE VERSION SET VER = '" & Nueva_Ver & "'", "", False, True)

        Abriendo.Text = "Nueva versión " + Nueva_Ver + " actualizada"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Adds one VARCHAR(150) column, CPOSPOR, to POR and records the new version without calling
    ''' Version8.Views.
    ''' </summary>
    Public Sub Version_1121_1122()
        Dim Nueva_Ver As String
        Dim X As String = ""

        Dim Numero As Integer
        Numero = Val(Mid(MiVersion, 3, 4)) + 1
        Nueva_Ver = Mid(MiVersion, 1, 2) + Format(Numero, "0000")
        Datos.Sql("UPDATE VERSION SET VER = 'X" + MiVersion + "'", "", False, True)
        Depura("Actualizando versión " + MiVersion + " a " + Nueva_Ver + "(" + Glo_Catalogo + ")", False)

        Abriendo.Text = "(" + Glo_Catalogo + ") Actualizando versión " + MiVersion + " a " + Nueva_Ver + ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then
            On Error Resume Next
        End If

        X = "ALTER TABLE POR ADD CPOSPOR VARCHAR(150)"
        Datos.Sql(Arregla_Sql(X), "", False, True)

        MiVersion = Nueva_Ver
        Datos.Sql("UPDATE VERSION SET VER = '" & Nueva_Ver & "'", "", False, True)

        Abriendo.Text = "Nueva versión " + Nueva_Ver + " actualizada"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Adds the DECIMAL column FRANPESPOR to POR and records the new version without calling
    ''' Version8.Views.
    ''' </summary>
    Public Sub Version_1120_1121()
        Dim Nueva_Ver As String
        Dim X As String = ""

        Dim Numero As Integer
        Numero = Val(Mid(MiVersion, 3, 4)) + 1
        Nueva_Ver = Mid(MiVersion, 1, 2) + Format(Numero, "0000")
        Datos.Sql("UPDATE VERSION SET VER = 'X" + MiVersion + "'", "", False, True)
        Depura("Actualizando versión " + MiVersion + " a " + Nueva_Ver + "(" + Glo_Catalogo + ")", False)

        Abriendo.Text = "(" + Glo_Catalogo + ") Actualizando versión " + MiVersion + " a " + Nueva_Ver + ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then
            On Error Resume Next
        End If

        X = "ALTER TABLE POR ADD FRANPESPOR DECIMAL"
        Datos.Sql(Arregla_Sql(X), "", False, True)

        MiVersion = Nueva_Ver
        Datos.Sql("UPDATE VERSION SET VER = '" & Nueva_Ver & "'", "", False, True)

        Abriendo.Text = "Nueva versión " + Nueva_Ver + " actualizada"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Replaces the single NUTARTTEC column created by Version_1118_1119 with fifteen numbered NT
    ''' and NV pairs, thirty VARCHAR(50) columns in all. These statements go to Datos.Sql without
    ''' Arregla_Sql, so their text is sent exactly as written here.
    ''' </summary>
    Public Sub Version_1119_1120()
        Dim Nueva_Ver As String
        Dim X As String = ""

        Dim Numero As Integer
        Numero = Val(Mid(MiVersion, 3, 4)) + 1
        Nueva_Ver = Mid(MiVersion, 1, 2) + Format(Numero, "0000")
        Datos.Sql("UPDATE VERSION SET VER = 'X" + MiVersion + "'", "", False, True)
        Depura("Actualizando versión " + MiVersion + " a " + Nueva_Ver + "(" + Glo_Catalogo + ")", False)

        Abriendo.Text = "(" + Glo_Catalogo + ") Actualizando versión " + MiVersion + " a " + Nueva_Ver + ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then
            On Error Resume Next
        End If
        ' Dropping NUTARTTEC discards whatever it held, and no statement in this step copies its
        ' contents into the new columns. This drop depends on Version_1118_1119 having created the
        ' table first.
        X = "ALTER TABLE ARTTEC DROP COLUMN NUTARTTEC"
        Datos.Sql(X, "", False, True)
        ' The columns are added as alternating pairs, NT then NV for each number from 01 to 15, so
        ' each pair shares its two-digit suffix.
        X = "ALTER TABLE ARTTEC ADD NT01ARTTEC VARCHAR(50)"
        Datos.Sql(X, "", False, True)
        X = "ALTER TABLE ARTTEC ADD NV01ARTTEC VARCHAR(50)"
        Datos.Sql(X, "", False, True)
        X = "ALTER TABLE ARTTEC ADD NT02ARTTEC VARCHAR(50)"
        Datos.Sql(X, "", False, True)
        X = "ALTER TABLE ARTTEC ADD NV02ARTTEC VARCHAR(50)"
        Datos.Sql(X, "", False, True)
        X = "ALTER TABLE ARTTEC ADD NT03ARTTEC VARCHAR(50)"
        Datos.Sql(X, "", False, True)
        X = "ALTER TABLE ARTTEC ADD NV03ARTTEC VARCHAR(50)"
        Datos.Sql(X, "", False, True)
        X = "ALTER TABLE ARTTEC ADD NT04ARTTEC VARCHAR(50)"
        Datos.Sql(X, "", False, True)
        X = "ALTER TABLE ARTTEC ADD NV04ARTTEC VARCHAR(50)"
        Datos.Sql(X, "", False, True)
        X = "ALTER TABLE ARTTEC ADD NT05ARTTEC VARCHAR(50)"
        Datos.Sql(X, "", False, True)
        X = "ALTER TABLE ARTTEC ADD NV05ARTTEC VARCHAR(50)"
        Datos.Sql(X, "", False, True)
        X = "ALTER TABLE ARTTEC ADD NT06ARTTEC VARCHAR(50)"
        Datos.Sql(X, "", False, True)
        X = "ALTER TABLE ARTTEC ADD NV06ARTTEC VARCHAR(50)"
        Datos.Sql(X, "", False, True)
        X = "ALTER TABLE ARTTEC ADD NT07ARTTEC VARCHAR(50)"
        Datos.Sql(X, "", False, True)
        X = "ALTER TABLE ARTTEC ADD NV07ARTTEC VARCHAR(50)"
        Datos.Sql(X, "", False, True)
        X = "ALTER TABLE ARTTEC ADD NT08ARTTEC VARCHAR(50)"
        Datos.Sql(X, "", False, True)
        X = "ALTER TABLE ARTTEC ADD NV08ARTTEC VARCHAR(50)"
        Datos.Sql(X, "", False, True)
        X = "ALTER TABLE ARTTEC ADD NT09ARTTEC VARCHAR(50)"
        Datos.Sql(X, "", False, True)
        X = "ALTER TABLE ARTTEC ADD NV09ARTTEC VARCHAR(50)"
        Datos.Sql(X, "", False, True)
        X = "ALTER TABLE ARTTEC ADD NT10ARTTEC VARCHAR(50)"
        Datos.Sql(X, "", False, True)

        ' The pairs continue from 10 to 15, giving the highest pair the names NT15ARTTEC and
        ' NV15ARTTEC.
        X = "ALTER TABLE ARTTEC ADD NV10ARTTEC VARCHAR(50)"
        Datos.Sql(X, "", False, True)
        X = "ALTER TABLE ARTTEC ADD NT11ARTTEC VARCHAR(50)"
        Datos.Sql(X, "", False, True)
        X = "ALTER TABLE ARTTEC ADD NV11ARTTEC VARCHAR(50)"
        Datos.Sql(X, "", False, True)
        X = "ALTER TABLE ARTTEC ADD NT12ARTTEC VARCHAR(50)"
        Datos.Sql(X, "", False, True)
        X = "ALTER TABLE ARTTEC ADD NV12ARTTEC VARCHAR(50)"
        Datos.Sql(X, "", False, True)
        X = "ALTER TABLE ARTTEC ADD NT13ARTTEC VARCHAR(50)"
        Datos.Sql(X, "", False, True)
        X = "ALTER TABLE ARTTEC ADD NV13ARTTEC VARCHAR(50)"
        Datos.Sql(X, "", False, True)
        X = "ALTER TABLE ARTTEC ADD NT14ARTTEC VARCHAR(50)"
        Datos.Sql(X, "", False, True)
        X = "ALTER TABLE ARTTEC ADD NV14ARTTEC VARCHAR(50)"
        Datos.Sql(X, "", False, True)
        X = "ALTER TABLE ARTTEC ADD NT15ARTTEC VARCHAR(50)"
        Datos.Sql(X, "", False, True)
        X = "ALTER TABLE ARTTEC ADD NV15ARTTEC VARCHAR(50)"
        Datos.Sql(X, "", False, True)


        ' No Version8.Views call follows the ARTTEC changes in this step; the version is recorded
        ' straight away.
        MiVersion = Nueva_Ver
        Datos.Sql("UPDATE VERSION SET VER = '" & Nueva_Ver & "'", "", False, True)

        Abriendo.Text = "Nueva versión " + Nueva_Ver + " actualizada"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Creates the ARTTEC table keyed on CODARTTEC, a code of up to 15 characters that may not be
    ''' null, with each remaining column declared as TEXT.
    ''' </summary>
    Public Sub Version_1118_1119()
        Dim Nueva_Ver As String
        Dim X As String = ""

        Dim Numero As Integer
        Numero = Val(Mid(MiVersion, 3, 4)) + 1
        Nueva_Ver = Mid(MiVersion, 1, 2) + Format(Numero, "0000")
        Datos.Sql("UPDATE VERSION SET VER = 'X" + MiVersion + "'", "", False, True)
        Depura("Actualizando versión " + MiVersion + " a " + Nueva_Ver + "(" + Glo_Catalogo + ")", False)

        Abriendo.Text = "(" + Glo_Catalogo + ") Actualizando versión " + MiVersion + " a " + Nueva_Ver + ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then
            On Error Resume Next
        End If

        ' The CREATE statement goes through Arregla_Sql, while the key statements that follow are
        ' sent as written.
        X = "CREATE TABLE ARTTEC(CODARTTEC VARCHAR(15) NOT NULL,DESARTTEC TEXT,INGARTTEC TEXT,ALEARTTEC TEXT,NUTARTTEC TEXT,AFQARTTEC TEXT,AORARTTEC TEXT,AMBARTTEC TEXT,ACOARTTEC TEXT,ALMARTTEC TEXT,PUBARTTEC TEXT,PROARTTEC TEXT,ENVARTTEC TEXT,DEUARTTEC TEXT,ORIARTTEC TEXT,CALARTTEC TEXT,)"
        Datos.Sql(Arregla_Sql(X), "", False, True)

        ' SQL Server gets a clustered primary key constraint on CODARTTEC. Any other engine gets a
        ' unique index with the same name, I_ARTTEC. Either way, two rows cannot share the same
        ' code.
        If SqlServer Then
            X = "ALTER TABLE ARTTEC WITH NOCHECK ADD CONSTRAINT [I_ARTTEC] PRIMARY KEY CLUSTERED (CODARTTEC) ON [PRIMARY]"
            Datos.Sql(X, "", False, True)
        Else
            X = "CREATE UNIQUE INDEX I_ARTTEC ON ARTTEC(CODARTTEC)"
            Datos.Sql(X, "", False, True)
        End If

        MiVersion = Nueva_Ver
        Datos.Sql("UPDATE VERSION SET VER = '" & Nueva_Ver & "'", "", False, True)

        Abriendo.Text = "Nueva versión " + Nueva_Ver + " actualizada"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Adds a 20-character column to DRR and a DATE column to each of DRC and DRP, then runs
    ''' Version8.Views before recording the new version.
    ''' </summary>
    Public Sub Version_1117_1118()
        Dim Nueva_Ver As String
        Dim X As String = ""

        Dim Numero As Integer
        Numero = Val(Mid(MiVersion, 3, 4)) + 1
        Nueva_Ver = Mid(MiVersion, 1, 2) + Format(Numero, "0000")
        Datos.Sql("UPDATE VERSION SET VER = 'X" + MiVersion + "'", "", False, True)
        Depura("Actualizando versión " + MiVersion + " a " + Nueva_Ver + "(" + Glo_Catalogo + ")", False)

        Abriendo.Text = "(" + Glo_Catalogo + ") Actualizando versión " + MiVersion + " a " + Nueva_Ver + ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then
            On Error Resume Next
        End If

        ' Comun_Publico.Arregla_Sql is called here by its qualified name with the statement
        ' written inline, while the next two statements call Arregla_Sql unqualified through X.
        Datos.Sql(Comun_Publico.Arregla_Sql("ALTER TABLE DRR ADD RSISDRR VARCHAR(20)"), "", False, True)
        X = "ALTER TABLE DRC ADD FEEDRC DATE"
        Datos.Sql(Arregla_Sql(X), "", False, True)
        X = "ALTER TABLE DRP ADD FEEDRP DATE"
        Datos.Sql(Arregla_Sql(X), "", False, True)

        Version8.Views()
        MiVersion = Nueva_Ver
        Datos.Sql("UPDATE VERSION SET VER = '" & Nueva_Ver & "'", "", False, True)

        Abriendo.Text = "Nueva versión " + Nueva_Ver + " actualizada"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Adds a 50-character WEBMAR column to MAR and two CHAR(1) columns to PRO, then runs
    ''' Version8.Views before recording the new version.
    ''' </summary>
    Public Sub Version_1116_1117()
        Dim Nueva_Ver As String
        Dim X As String = ""

        Dim Numero As Integer
        Numero = Val(Mid(MiVersion, 3, 4)) + 1
        Nueva_Ver = Mid(MiVersion, 1, 2) + Format(Numero, "0000")
        Datos.Sql("UPDATE VERSION SET VER = 'X" + MiVersion + "'", "", False, True)
        Depura("Actualizando versión " + MiVersion + " a " + Nueva_Ver + "(" + Glo_Catalogo + ")", False)

        Abriendo.Text = "(" + Glo_Catalogo + ") Actualizando versión " + MiVersion + " a " + Nueva_Ver + ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then
            On Error Resume Next
        End If

        X = "ALTER TABLE MAR ADD WEBMAR VARCHAR(50)"
        Datos.Sql(Arregla_Sql(X), "", False, True)

        ' Both PRO additions are independent statements; with errors suppressed, an existing
        ' REGSNPRO column does not prevent ETIQQRPRO from being added.
        X = "ALTER TABLE PRO ADD REGSNPRO CHAR(1)"
        Datos.Sql(Arregla_Sql(X), "", False, True)

        X = "ALTER TABLE PRO ADD ETIQQRPRO CHAR(1)"
        Datos.Sql(Arregla_Sql(X), "", False, True)

        Version8.Views()
        MiVersion = Nueva_Ver
        Datos.Sql("UPDATE VERSION SET VER = '" & Nueva_Ver & "'", "", False, True)

        Abriendo.Text = "Nueva versión " + Nueva_Ver + " actualizada"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Adds INTEGER columns OP2, OP3 and OP4 to each of CRC, CPC, CAC and CFC, twelve ALTER
    ''' statements in all. They are grouped by column number and then by table, and Version8.Views
    ''' runs before the new version is recorded.
    ''' </summary>
    Public Sub Version_1115_1116()
        Dim Nueva_Ver As String
        Dim X As String = ""

        Dim Numero As Integer
        Numero = Val(Mid(MiVersion, 3, 4)) + 1
        Nueva_Ver = Mid(MiVersion, 1, 2) + Format(Numero, "0000")
        Datos.Sql("UPDATE VERSION SET VER = 'X" + MiVersion + "'", "", False, True)
        Depura("Actualizando versión " + MiVersion + " a " + Nueva_Ver + "(" + Glo_Catalogo + ")", False)

        Abriendo.Text = "(" + Glo_Catalogo + ") Actualizando versión " + MiVersion + " a " + Nueva_Ver + ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then
            On Error Resume Next
        End If

        ' Each column name ends with its table name, so OP2CRC belongs to CRC and OP2CFC to CFC;
        ' any further tables added here must follow that pattern.
        X = "ALTER TABLE CRC ADD OP2CRC INTEGER"
        Datos.Sql(Arregla_Sql(X), "", False, True)

        X = "ALTER TABLE CPC ADD OP2CPC INTEGER"
        Datos.Sql(Arregla_Sql(X), "", False, True)

        X = "ALTER TABLE CAC ADD OP2CAC INTEGER"
        Datos.Sql(Arregla_Sql(X), "", False, True)

        X = "ALTER TABLE CFC ADD OP2CFC INTEGER"
        Datos.Sql(Arregla_Sql(X), "", False, True)

        X = "ALTER TABLE CRC ADD OP3CRC INTEGER"
        Datos.Sql(Arregla_Sql(X), "", False, True)

        X = "ALTER TABLE CPC ADD OP3CPC INTEGER"
        Datos.Sql(Arregla_Sql(X), "", False, True)

        X = "ALTER TABLE CAC ADD OP3CAC INTEGER"
        Datos.Sql(Arregla_Sql(X), "", False, True)

        X = "ALTER TABLE CFC ADD OP3CFC INTEGER"
        Datos.Sql(Arregla_Sql(X), "", False, True)

        X = "ALTER TABLE CRC ADD OP4CRC INTEGER"
        Datos.Sql(Arregla_Sql(X), "", False, True)

        X = "ALTER TABLE CPC ADD OP4CPC INTEGER"
        Datos.Sql(Arregla_Sql(X), "", False, True)

        X = "ALTER TABLE CAC ADD OP4CAC INTEGER"
        Datos.Sql(Arregla_Sql(X), "", False, True)

        X = "ALTER TABLE CFC ADD OP4CFC INTEGER"
        Datos.Sql(Arregla_Sql(X), "", False, True)

        Version8.Views()
        MiVersion = Nueva_Ver
        Datos.Sql("UPDATE VERSION SET VER = '" & Nueva_Ver & "'", "", False, True)

        Abriendo.Text = "Nueva versión " + Nueva_Ver + " actualizada"
        Application.DoEvents()
    End Sub

End Class
