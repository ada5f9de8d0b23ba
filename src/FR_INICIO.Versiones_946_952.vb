' Brings the database schema forward one version at a time, from 946 to 952, with one public
' method per step. Each method reads the global MiVersion and derives the next number from it. It
' writes an X-prefixed marker into the VERSION table, shows progress on the Abriendo control and
' runs its ALTER TABLE statements through Sql. It then stores the new number in both MiVersion and
' VERSION. The methods never check which version they start from, so the caller must run them in
' ascending order, each one only when MiVersion holds the number in its name.
Partial Public Class FR_INICIO
    Inherits System.Windows.Forms.Form

#Region "CONTROLES DEL FORMULARIO"

#End Region

#Region "DESARROLLO ESPECÍFICO DEL EQUIPO DE PROGRAMACIÓN"

    ''' <summary>
    ''' Adds the DESCLN column to CLN and moves the version from 951 to 952. It uses the same
    ''' preamble and closing steps as every other method here.
    ''' </summary>
    Public Sub Version_951_952()

        Dim VerBuf As String
        Dim VerNum As Integer
        Dim TxtSql As String

        ' Mid(MiVersion, 3, 3) takes characters three to five as the number. For "AB951" that is
        ' 951, so VerNum is 952. Val returns 0 for a non-numeric slice, which would give 001.
        VerNum = Val(Mid(MiVersion, 3, 3)) + 1
        ' The first two characters are kept and the number is padded to three digits, so "AB951"
        ' becomes "AB952". Format does not cut wider values, so 999 plus one gives a four-digit
        ' "AB1000".
        VerBuf = Mid(MiVersion, 1, 2) & Format(VerNum, "000")

        ' The stored version becomes X followed by the old value, for example "XAB951", while the
        ' changes run. If the method stops before the final update, the row keeps this marked
        ' value rather than either plain version.
        TxtSql = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        ' The Boolean result of Sql is not acted on, so a False return does not stop the steps
        ' that follow.
        If Not Sql(TxtSql, "", False, True) Then
        End If
        ' Depura receives the same from/to text that the status label shows next, with
        ' Glo_Catalogo appended in brackets.
        Depura("Actualizando versión " & MiVersion & " a " & VerBuf & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & VerBuf & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        ' DoEvents lets the form repaint the new label text and cursor before the long-running
        ' statements block the UI thread.
        System.Windows.Forms.Application.DoEvents()

        ' When Iniciando7 is True, On Error Resume Next makes any runtime error in the rest of the
        ' method continue at the next statement. The remaining ALTERs and the final version update
        ' then still run. When it is False, a raised error leaves the method with the X marker
        ' still stored.
        If Iniciando7 Then
            On Error Resume Next
        End If

        '(1 - 10/10/2024) IMPUTACIÓN PORCENTUAL EN ALBARANES DE COMPRA
        TxtSql = "ALTER TABLE CLN ADD DESCLN VARCHAR(65)"
        ' Here the statement passes through Arregla_Sql before execution. Some methods do this and
        ' others pass the text to Sql directly.
        If Not Sql(Arregla_Sql(TxtSql), "", False, True) Then
        End If
        '(1 - 10/10/2024) IMPUTACIÓN PORCENTUAL EN ALBARANES DE COMPRA

        '  ACTUALIZAMOS VERSIÓN

        MiVersion = VerBuf
        ' MiVersion is already set to the new number on the line above, so the in-memory value
        ' advances even if this UPDATE fails. This write also replaces the X marker with the plain
        ' new version.
        TxtSql = "UPDATE VERSION SET VER = '" & VerBuf & "'"
        If Not Sql(TxtSql, "", False, True) Then
        End If

        ' The label shows the final version only after the VERSION row has been rewritten.
        Abriendo.Text = "Nueva versión " & VerBuf & " actualizada"
        System.Windows.Forms.Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Adds four columns to CRC and moves the version from 950 to 951.
    ''' </summary>
    Public Sub Version_950_951()

        Dim VerBuf As String
        Dim VerNum As Integer
        Dim TxtSql As String

        ' The next number comes from MiVersion and not from the method name. Calling this method
        ' at another version would add these columns and still advance by one.
        VerNum = Val(Mid(MiVersion, 3, 3)) + 1
        VerBuf = Mid(MiVersion, 1, 2) & Format(VerNum, "000")

        ' The marker is written before any schema change, so an interrupted run can be told apart
        ' from a finished one by the X prefix.
        TxtSql = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        If Not Sql(TxtSql, "", False, True) Then
        End If
        Depura("Actualizando versión " & MiVersion & " a " & VerBuf & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & VerBuf & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        System.Windows.Forms.Application.DoEvents()

        ' Re-running after a partial upgrade makes ADD fail for columns that already exist. Such a
        ' failure is passed over only as far as Sql's ignored return or the On Error Resume Next
        ' above allow.
        If Iniciando7 Then
            On Error Resume Next
        End If

        '(3 - 09/04/2024) FICHEROS DE TEXTO PARA BANCOS DE ESPAÑA
        TxtSql = "ALTER TABLE CRC ADD IMSONCRC CHAR(1)"
        ' The four CRC columns are added one statement each. A failure on one does not prevent the
        ' later ones from being tried, as long as errors are not raised with Iniciando7 False.
        If Not Sql(Arregla_Sql(TxtSql), "", False, True) Then
        End If
        TxtSql = "ALTER TABLE CRC ADD IMFECCRC DATETIME"
        If Not Sql(Arregla_Sql(TxtSql), "", False, True) Then
        End If
        TxtSql = "ALTER TABLE CRC ADD IMUSUCRC CHAR(10)"
        If Not Sql(Arregla_Sql(TxtSql), "", False, True) Then
        End If
        TxtSql = "ALTER TABLE CRC ADD IMHORCRC DECIMAL"
        If Not Sql(Arregla_Sql(TxtSql), "", False, True) Then
        End If
        '(3 - 09/04/2024) FICHEROS DE TEXTO PARA BANCOS DE ESPAÑA

        '  ACTUALIZAMOS VERSIÓN

        MiVersion = VerBuf
        ' The stored value goes from the marker "X" plus old version to the new version in this
        ' single UPDATE.
        TxtSql = "UPDATE VERSION SET VER = '" & VerBuf & "'"
        If Not Sql(TxtSql, "", False, True) Then
        End If

        ' This is the last UI update of the step. The wait cursor set earlier is not restored
        ' inside this method.
        Abriendo.Text = "Nueva versión " & VerBuf & " actualizada"
        System.Windows.Forms.Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Widens RZSAFC and RZSAFP, adds ART, ETIEAN and CLI columns, and moves the version from 949
    ''' to 950.
    ''' </summary>
    Public Sub Version_949_950()

        Dim VerBuf As String
        Dim VerNum As Integer
        Dim TxtSql As String

        ' For "AB949" this gives VerNum 950 and VerBuf "AB950".
        VerNum = Val(Mid(MiVersion, 3, 3)) + 1
        VerBuf = Mid(MiVersion, 1, 2) & Format(VerNum, "000")

        TxtSql = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        If Not Sql(TxtSql, "", False, True) Then
        End If
        Depura("Actualizando versión " & MiVersion & " a " & VerBuf & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & VerBuf & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        System.Windows.Forms.Application.DoEvents()

        If Iniciando7 Then
            On Error Resume Next
        End If

        ' These ALTER COLUMN statements go straight to Sql without Arregla_Sql, unlike the ADD
        ' statements in the 946–947, 947–948, 950–951 and 951–952 steps.
        TxtSql = "ALTER TABLE AFC ALTER COLUMN RZSAFC VARCHAR(50)"
        If Not Sql(TxtSql, "", False, True) Then
        End If

        TxtSql = "ALTER TABLE AFP ALTER COLUMN RZSAFP VARCHAR(50)"
        If Not Sql(TxtSql, "", False, True) Then
        End If

        ' The two ART columns are added only when Se_Sustituye_Tabla("ART") returns False. When it
        ' returns True, this step leaves ART without BLQPVPART and FORETIART.
        If Not Se_Sustituye_Tabla("ART") Then

            '(1 - 08/02/2024) ELIMINAR PRECIOS DE VENTA DE LOS ARTÍCULOS EN ETIQUETAS EAN13
            TxtSql = "ALTER TABLE ART ADD BLQPVPART CHAR(1)"
            ' The flag is a single-character column, added with no default in the statement.
            If Not Sql(TxtSql, "", False, True) Then
            End If
            '(1 - 08/02/2024) ELIMINAR PRECIOS DE VENTA DE LOS ARTÍCULOS EN ETIQUETAS EAN13

            '(2 - 21/02/2024) PERSONALIZAR ETIQUETAS EAN13
            TxtSql = "ALTER TABLE ART ADD FORETIART VARCHAR(15)"
            If Not Sql(TxtSql, "", False, True) Then
            End If
            '(2 - 21/02/2024) PERSONALIZAR ETIQUETAS EAN13

        End If

        '(2 - 20/02/2024) CADUCIDAD MÍNIMA EN ETIQUETAS EAN13
        TxtSql = "ALTER TABLE ETIEAN ADD CADETIEAN SMALLDATETIME"
        ' The ETIEAN column is added whatever Se_Sustituye_Tabla returned. It lies outside the If
        ' block above.
        If Not Sql(TxtSql, "", False, True) Then
        End If
        '(2 - 20/02/2024) CADUCIDAD MÍNIMA EN ETIQUETAS EAN13

        '(2 - 25/02/2024) VENCIMIENTOS DE CLIENTES
        TxtSql = "ALTER TABLE CLI ADD SEPAB2BCLI CHAR(1)"
        ' The four SEPA columns on CLI are separate statements, so a run that fails partway can
        ' leave some of them added and others not.
        If Not Sql(TxtSql, "", False, True) Then
        End If
        TxtSql = "ALTER TABLE CLI ADD SEPACODCLI VARCHAR(15)"
        If Not Sql(TxtSql, "", False, True) Then
        End If
        TxtSql = "ALTER TABLE CLI ADD SEPAORDCLI VARCHAR(15)"
        If Not Sql(TxtSql, "", False, True) Then
        End If
        TxtSql = "ALTER TABLE CLI ADD SEPAFECCLI SMALLDATETIME"
        If Not Sql(TxtSql, "", False, True) Then
        End If
        '(2 - 25/02/2024) VENCIMIENTOS DE CLIENTES

        '  ACTUALIZAMOS VERSIÓN

        MiVersion = VerBuf
        ' This write only happens after all ALTERs above have been attempted, including the
        ' conditional ART block.
        TxtSql = "UPDATE VERSION SET VER = '" & VerBuf & "'"
        If Not Sql(TxtSql, "", False, True) Then
        End If

        Abriendo.Text = "Nueva versión " & VerBuf & " actualizada"
        System.Windows.Forms.Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Restates a VARCHAR(30) type for the phone-related columns across many tables and moves the
    ''' version from 948 to 949.
    ''' </summary>
    Public Sub Version_948_949()

        Dim VerBuf As String
        Dim VerNum As Integer
        Dim TxtSql As String

        ' For "AB948" this gives VerNum 949 and VerBuf "AB949".
        VerNum = Val(Mid(MiVersion, 3, 3)) + 1
        VerBuf = Mid(MiVersion, 1, 2) & Format(VerNum, "000")

        TxtSql = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        If Not Sql(TxtSql, "", False, True) Then
        End If
        Depura("Actualizando versión " & MiVersion & " a " & VerBuf & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & VerBuf & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        System.Windows.Forms.Application.DoEvents()

        ' This method runs many statements. With Iniciando7 False, the first error raised ends it,
        ' leaving every later column unchanged and the X marker stored.
        If Iniciando7 Then
            On Error Resume Next
        End If

        ' Each ALTER COLUMN names one column and repeats the same VARCHAR(30) type. None of these
        ' statements passes through Arregla_Sql.
        TxtSql = "ALTER TABLE AFC ALTER COLUMN TelAfc VARCHAR(30)"
        If Not Sql(TxtSql, "", False, True) Then
        End If
        TxtSql = "ALTER TABLE AFC ALTER COLUMN TexAfc VARCHAR(30)"
        If Not Sql(TxtSql, "", False, True) Then
        End If

        TxtSql = "ALTER TABLE AFP ALTER COLUMN TelAfp VARCHAR(30)"
        If Not Sql(TxtSql, "", False, True) Then
        End If
        TxtSql = "ALTER TABLE AFP ALTER COLUMN TexAfp VARCHAR(30)"
        If Not Sql(TxtSql, "", False, True) Then
        End If

        TxtSql = "ALTER TABLE AGE ALTER COLUMN TE1AGE VARCHAR(30)"
        If Not Sql(TxtSql, "", False, True) Then
        End If
        TxtSql = "ALTER TABLE AGE ALTER COLUMN TelAge VARCHAR(30)"
        If Not Sql(TxtSql, "", False, True) Then
        End If
        TxtSql = "ALTER TABLE AGE ALTER COLUMN TexAge VARCHAR(30)"
        If Not Sql(TxtSql, "", False, True) Then
        End If

        TxtSql = "ALTER TABLE AGV ALTER COLUMN TE1CLIAGV VARCHAR(30)"
        If Not Sql(TxtSql, "", False, True) Then
        End If
        TxtSql = "ALTER TABLE AGV ALTER COLUMN TELCLIAGV VARCHAR(30)"
        If Not Sql(TxtSql, "", False, True) Then
        End If
        TxtSql = "ALTER TABLE AGV ALTER COLUMN TEXCLIAGV VARCHAR(30)"
        If Not Sql(TxtSql, "", False, True) Then
        End If

        TxtSql = "ALTER TABLE BCO ALTER COLUMN TelBco VARCHAR(30)"
        If Not Sql(TxtSql, "", False, True) Then
        End If
        TxtSql = "ALTER TABLE BCO ALTER COLUMN TexBco VARCHAR(30)"
        If Not Sql(TxtSql, "", False, True) Then
        End If

        TxtSql = "ALTER TABLE CCO ALTER COLUMN TE1CCO VARCHAR(30)"
        If Not Sql(TxtSql, "", False, True) Then
        End If
        TxtSql = "ALTER TABLE CCO ALTER COLUMN TELCCO VARCHAR(30)"
        If Not Sql(TxtSql, "", False, True) Then
        End If
        TxtSql = "ALTER TABLE CCO ALTER COLUMN TEXCCO VARCHAR(30)"
        If Not Sql(TxtSql, "", False, True) Then
        End If

        TxtSql = "ALTER TABLE CET ALTER COLUMN TE1CET VARCHAR(30)"
        If Not Sql(TxtSql, "", False, True) Then
        End If
        TxtSql = "ALTER TABLE CET ALTER COLUMN TELCET VARCHAR(30)"
        If Not Sql(TxtSql, "", False, True) Then
        End If

        TxtSql = "ALTER TABLE CLI ALTER COLUMN Te1Cli VARCHAR(30)"
        If Not Sql(TxtSql, "", False, True) Then
        End If
        TxtSql = "ALTER TABLE CLI ALTER COLUMN TelCli VARCHAR(30)"
        If Not Sql(TxtSql, "", False, True) Then
        End If
        TxtSql = "ALTER TABLE CLI ALTER COLUMN TexCli VARCHAR(30)"
        If Not Sql(TxtSql, "", False, True) Then
        End If

        TxtSql = "ALTER TABLE CLP ALTER COLUMN TE1CLP VARCHAR(30)"
        If Not Sql(TxtSql, "", False, True) Then
        End If
        TxtSql = "ALTER TABLE CLP ALTER COLUMN TE2CLP VARCHAR(30)"
        If Not Sql(TxtSql, "", False, True) Then
        End If
        TxtSql = "ALTER TABLE CLP ALTER COLUMN TE3CLP VARCHAR(30)"
        If Not Sql(TxtSql, "", False, True) Then
        End If

        TxtSql = "ALTER TABLE COND ALTER COLUMN TE1COND VARCHAR(30)"
        If Not Sql(TxtSql, "", False, True) Then
        End If
        TxtSql = "ALTER TABLE COND ALTER COLUMN TELCOND VARCHAR(30)"
        If Not Sql(TxtSql, "", False, True) Then
        End If

        TxtSql = "ALTER TABLE DIE ALTER COLUMN Te1Die VARCHAR(30)"
        If Not Sql(TxtSql, "", False, True) Then
        End If
        TxtSql = "ALTER TABLE DIE ALTER COLUMN TelDie VARCHAR(30)"
        If Not Sql(TxtSql, "", False, True) Then
        End If
        TxtSql = "ALTER TABLE DIE ALTER COLUMN TexDie VARCHAR(30)"
        If Not Sql(TxtSql, "", False, True) Then
        End If

        TxtSql = "ALTER TABLE DIP ALTER COLUMN Te1Dip VARCHAR(30)"
        If Not Sql(TxtSql, "", False, True) Then
        End If
        TxtSql = "ALTER TABLE DIP ALTER COLUMN TelDip VARCHAR(30)"
        If Not Sql(TxtSql, "", False, True) Then
        End If
        TxtSql = "ALTER TABLE DIP ALTER COLUMN TexDip VARCHAR(30)"
        If Not Sql(TxtSql, "", False, True) Then
        End If

        TxtSql = "ALTER TABLE ENV ALTER COLUMN TE1ENV VARCHAR(30)"
        If Not Sql(TxtSql, "", False, True) Then
        End If
        TxtSql = "ALTER TABLE ENV ALTER COLUMN TE2ENV VARCHAR(30)"
        If Not Sql(TxtSql, "", False, True) Then
        End If
        TxtSql = "ALTER TABLE ENV ALTER COLUMN TE3ENV VARCHAR(30)"
        If Not Sql(TxtSql, "", False, True) Then
        End If
        TxtSql = "ALTER TABLE ENV ALTER COLUMN TE4ENV VARCHAR(30)"
        If Not Sql(TxtSql, "", False, True) Then
        End If

        ' ETIEAN's column is named TEL, not built from the table name the way most other columns
        ' here are.
        TxtSql = "ALTER TABLE ETIEAN ALTER COLUMN TEL VARCHAR(30)"
        If Not Sql(TxtSql, "", False, True) Then
        End If
        TxtSql = "ALTER TABLE ETX ALTER COLUMN TE1ETX VARCHAR(30)"
        If Not Sql(TxtSql, "", False, True) Then
        End If

        ' The FAU-prefixed tables get the same columns as AFC, AFP, CLI, DIE, DIP and PRO above,
        ' with the same column names.
        TxtSql = "ALTER TABLE FAUAFC ALTER COLUMN TelAfc VARCHAR(30)"
        If Not Sql(TxtSql, "", False, True) Then
        End If
        TxtSql = "ALTER TABLE FAUAFC ALTER COLUMN TexAfc VARCHAR(30)"
        If Not Sql(TxtSql, "", False, True) Then
        End If
        TxtSql = "ALTER TABLE FAUAFP ALTER COLUMN TelAfp VARCHAR(30)"
        If Not Sql(TxtSql, "", False, True) Then
        End If
        TxtSql = "ALTER TABLE FAUAFP ALTER COLUMN TexAfp VARCHAR(30)"
        If Not Sql(TxtSql, "", False, True) Then
        End If

        TxtSql = "ALTER TABLE FAUCLI ALTER COLUMN Te1Cli VARCHAR(30)"
        If Not Sql(TxtSql, "", False, True) Then
        End If
        TxtSql = "ALTER TABLE FAUCLI ALTER COLUMN TelCli VARCHAR(30)"
        If Not Sql(TxtSql, "", False, True) Then
        End If
        TxtSql = "ALTER TABLE FAUCLI ALTER COLUMN TexCli VARCHAR(30)"
        If Not Sql(TxtSql, "", False, True) Then
        End If

        TxtSql = "ALTER TABLE FAUDIE ALTER COLUMN Te1Die VARCHAR(30)"
        If Not Sql(TxtSql, "", False, True) Then
        End If
        TxtSql = "ALTER TABLE FAUDIE ALTER COLUMN TelDie VARCHAR(30)"
        If Not Sql(TxtSql, "", False, True) Then
        End If
        TxtSql = "ALTER TABLE FAUDIE ALTER COLUMN TexDie VARCHAR(30)"
        If Not Sql(TxtSql, "", False, True) Then
        End If

        TxtSql = "ALTER TABLE FAUDIP ALTER COLUMN Te1Dip VARCHAR(30)"
        If Not Sql(TxtSql, "", False, True) Then
        End If
        TxtSql = "ALTER TABLE FAUDIP ALTER COLUMN TelDip VARCHAR(30)"
        If Not Sql(TxtSql, "", False, True) Then
        End If
        TxtSql = "ALTER TABLE FAUDIP ALTER COLUMN TexDip VARCHAR(30)"
        If Not Sql(TxtSql, "", False, True) Then
        End If

        TxtSql = "ALTER TABLE FAUPRO ALTER COLUMN Te1Pro VARCHAR(30)"
        If Not Sql(TxtSql, "", False, True) Then
        End If
        TxtSql = "ALTER TABLE FAUPRO ALTER COLUMN TelPro VARCHAR(30)"
        If Not Sql(TxtSql, "", False, True) Then
        End If
        TxtSql = "ALTER TABLE FAUPRO ALTER COLUMN TexPro VARCHAR(30)"
        If Not Sql(TxtSql, "", False, True) Then
        End If

        ' OPE has seven phone columns altered, more than any other table in this step.
        TxtSql = "ALTER TABLE OPE ALTER COLUMN Te1Ope VARCHAR(30)"
        If Not Sql(TxtSql, "", False, True) Then
        End If
        TxtSql = "ALTER TABLE OPE ALTER COLUMN Te2Ope VARCHAR(30)"
        If Not Sql(TxtSql, "", False, True) Then
        End If
        TxtSql = "ALTER TABLE OPE ALTER COLUMN Te3Ope VARCHAR(30)"
        If Not Sql(TxtSql, "", False, True) Then
        End If
        TxtSql = "ALTER TABLE OPE ALTER COLUMN Te4Ope VARCHAR(30)"
        If Not Sql(TxtSql, "", False, True) Then
        End If
        TxtSql = "ALTER TABLE OPE ALTER COLUMN Te5Ope VARCHAR(30)"
        If Not Sql(TxtSql, "", False, True) Then
        End If
        TxtSql = "ALTER TABLE OPE ALTER COLUMN TELOPE VARCHAR(30)"
        If Not Sql(TxtSql, "", False, True) Then
        End If
        TxtSql = "ALTER TABLE OPE ALTER COLUMN TEMOPE VARCHAR(30)"
        If Not Sql(TxtSql, "", False, True) Then
        End If

        TxtSql = "ALTER TABLE PDCLI ALTER COLUMN TE1PDCLI VARCHAR(30)"
        If Not Sql(TxtSql, "", False, True) Then
        End If
        TxtSql = "ALTER TABLE PDCLI ALTER COLUMN TELPDCLI VARCHAR(30)"
        If Not Sql(TxtSql, "", False, True) Then
        End If
        TxtSql = "ALTER TABLE PDCLI ALTER COLUMN TEXPDCLI VARCHAR(30)"
        If Not Sql(TxtSql, "", False, True) Then
        End If

        TxtSql = "ALTER TABLE PDDIE ALTER COLUMN TE1PDDIE VARCHAR(30)"
        If Not Sql(TxtSql, "", False, True) Then
        End If
        TxtSql = "ALTER TABLE PDDIE ALTER COLUMN TELPDDIE VARCHAR(30)"
        If Not Sql(TxtSql, "", False, True) Then
        End If
        TxtSql = "ALTER TABLE PDDIE ALTER COLUMN TEXPDDIE VARCHAR(30)"
        If Not Sql(TxtSql, "", False, True) Then
        End If

        TxtSql = "ALTER TABLE PRO ALTER COLUMN Te1Pro VARCHAR(30)"
        If Not Sql(TxtSql, "", False, True) Then
        End If
        TxtSql = "ALTER TABLE PRO ALTER COLUMN TelPro VARCHAR(30)"
        If Not Sql(TxtSql, "", False, True) Then
        End If
        TxtSql = "ALTER TABLE PRO ALTER COLUMN TexPro VARCHAR(30)"
        If Not Sql(TxtSql, "", False, True) Then
        End If

        TxtSql = "ALTER TABLE PRP ALTER COLUMN TE1PRP VARCHAR(30)"
        If Not Sql(TxtSql, "", False, True) Then
        End If
        TxtSql = "ALTER TABLE PRP ALTER COLUMN TE2PRP VARCHAR(30)"
        If Not Sql(TxtSql, "", False, True) Then
        End If
        TxtSql = "ALTER TABLE PRP ALTER COLUMN TE3PRP VARCHAR(30)"
        If Not Sql(TxtSql, "", False, True) Then
        End If

        ' Z05, Z11 and Z13 each have a single column altered.
        TxtSql = "ALTER TABLE Z05 ALTER COLUMN TelZ05 VARCHAR(30)"
        If Not Sql(TxtSql, "", False, True) Then
        End If

        TxtSql = "ALTER TABLE Z11 ALTER COLUMN TelZ11 VARCHAR(30)"
        If Not Sql(TxtSql, "", False, True) Then
        End If

        TxtSql = "ALTER TABLE Z13 ALTER COLUMN TelZ13 VARCHAR(30)"
        If Not Sql(TxtSql, "", False, True) Then
        End If

        '  ACTUALIZAMOS VERSIÓN

        MiVersion = VerBuf
        ' The version is advanced even if some of the ALTER COLUMN statements above returned
        ' False.
        TxtSql = "UPDATE VERSION SET VER = '" & VerBuf & "'"
        If Not Sql(TxtSql, "", False, True) Then
        End If

        Abriendo.Text = "Nueva versión " & VerBuf & " actualizada"
        System.Windows.Forms.Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Adds an IMP column to eight D-prefixed tables and a CLI column, and moves the version from
    ''' 947 to 948.
    ''' </summary>
    Public Sub Version_947_948()

        Dim VerBuf As String
        Dim VerNum As Integer
        Dim TxtSql As String

        ' For "AB947" this gives VerNum 948 and VerBuf "AB948".
        VerNum = Val(Mid(MiVersion, 3, 3)) + 1
        VerBuf = Mid(MiVersion, 1, 2) & Format(VerNum, "000")

        ' The X marker covers all nine ADD statements that follow.
        TxtSql = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        If Not Sql(TxtSql, "", False, True) Then
        End If
        Depura("Actualizando versión " & MiVersion & " a " & VerBuf & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & VerBuf & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        System.Windows.Forms.Application.DoEvents()

        ' With Iniciando7 True, a column that already exists from an earlier partial run does not
        ' block the later ADDs or the version update.
        If Iniciando7 Then
            On Error Resume Next
        End If

        '(5 - 15/11/2023) IMPRESIÓN DE RECLAMACIONES
        TxtSql = "ALTER TABLE DRC ADD IMPDRC CHAR(1)"
        ' The eight IMP columns follow the same pattern: CHAR(1), named IMP plus the table name,
        ' each sent through Arregla_Sql.
        If Not Sql(Arregla_Sql(TxtSql), "", False, True) Then
        End If

        '(5 - 15/11/2023) IMPRESIÓN DE RECLAMACIONES
        TxtSql = "ALTER TABLE DPC ADD IMPDPC CHAR(1)"
        If Not Sql(Arregla_Sql(TxtSql), "", False, True) Then
        End If

        '(5 - 15/11/2023) IMPRESIÓN DE RECLAMACIONES
        TxtSql = "ALTER TABLE DAC ADD IMPDAC CHAR(1)"
        If Not Sql(Arregla_Sql(TxtSql), "", False, True) Then
        End If

        '(5 - 15/11/2023) IMPRESIÓN DE RECLAMACIONES
        TxtSql = "ALTER TABLE DFC ADD IMPDFC CHAR(1)"
        If Not Sql(Arregla_Sql(TxtSql), "", False, True) Then
        End If

        '(5 - 15/11/2023) IMPRESIÓN DE RECLAMACIONES
        TxtSql = "ALTER TABLE DRP ADD IMPDRP CHAR(1)"
        If Not Sql(Arregla_Sql(TxtSql), "", False, True) Then
        End If

        '(5 - 15/11/2023) IMPRESIÓN DE RECLAMACIONES
        TxtSql = "ALTER TABLE DPP ADD IMPDPP CHAR(1)"
        If Not Sql(Arregla_Sql(TxtSql), "", False, True) Then
        End If

        '(5 - 15/11/2023) IMPRESIÓN DE RECLAMACIONES
        TxtSql = "ALTER TABLE DAP ADD IMPDAP CHAR(1)"
        If Not Sql(Arregla_Sql(TxtSql), "", False, True) Then
        End If

        '(5 - 15/11/2023) IMPRESIÓN DE RECLAMACIONES
        TxtSql = "ALTER TABLE DFP ADD IMPDFP CHAR(1)"
        If Not Sql(Arregla_Sql(TxtSql), "", False, True) Then
        End If

        '(2 - 16/01/2024) CONTROL DE CLIENTES BLOQUEADOS POR IMPAGO
        TxtSql = "ALTER TABLE CLI ADD PEDPERCLI INTEGER"
        ' PEDPERCLI is an INTEGER and the only non-character column added in this step.
        If Not Sql(Arregla_Sql(TxtSql), "", False, True) Then
        End If
        '(2 - 16/01/2024) CONTROL DE CLIENTES BLOQUEADOS POR IMPAGO

        '  ACTUALIZAMOS VERSIÓN

        MiVersion = VerBuf
        ' After this write, the next method in the chain reads 948 from MiVersion.
        TxtSql = "UPDATE VERSION SET VER = '" & VerBuf & "'"
        If Not Sql(TxtSql, "", False, True) Then
        End If

        Abriendo.Text = "Nueva versión " & VerBuf & " actualizada"
        System.Windows.Forms.Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Adds BLQDDCTC to DDCTC and moves the version from 946 to 947. It is the first step in this
    ''' file.
    ''' </summary>
    Public Sub Version_946_947()

        Dim VerBuf As String
        Dim VerNum As Integer
        Dim TxtSql As String

        ' For "AB946" this gives VerNum 947 and VerBuf "AB947".
        VerNum = Val(Mid(MiVersion, 3, 3)) + 1
        VerBuf = Mid(MiVersion, 1, 2) & Format(VerNum, "000")

        TxtSql = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        If Not Sql(TxtSql, "", False, True) Then
        End If
        Depura("Actualizando versión " & MiVersion & " a " & VerBuf & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & VerBuf & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        System.Windows.Forms.Application.DoEvents()

        ' Even this single-statement step sets On Error Resume Next under Iniciando7, keeping the
        ' same error behaviour as the longer steps.
        If Iniciando7 Then
            On Error Resume Next
        End If

        '(2 - 11/07/2023) SEPARAR CADENAS DE RIMAS
        TxtSql = "ALTER TABLE DDCTC ADD BLQDDCTC CHAR(1)"
        ' This is the only schema change of the step, so once it is attempted the method goes
        ' straight on to the version update.
        If Not Sql(Arregla_Sql(TxtSql), "", False, True) Then
        End If

        '  ACTUALIZAMOS VERSIÓN

        MiVersion = VerBuf
        ' MiVersion has just been set to the new number, so the next method in the chain derives
        ' 948 from it.
        TxtSql = "UPDATE VERSION SET VER = '" & VerBuf & "'"
        If Not Sql(TxtSql, "", False, True) Then
        End If

        Abriendo.Text = "Nueva versión " & VerBuf & " actualizada"
        System.Windows.Forms.Application.DoEvents()

    End Sub

#End Region

End Class
