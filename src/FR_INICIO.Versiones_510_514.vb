' Four upgrade steps of FR_INICIO each move the stored database version up by one in its last
' three digits, and each applies its own set of changes. Every step reads MiVersion and works out
' the next version. It writes an "X"-prefixed marker into VERSION, runs its statements through
' Datos.Sql, then stores the new version in both MiVersion and VERSION. Because each step starts
' from whatever MiVersion the previous step left, the steps must run in ascending order, one after
' another. Abriendo, the wait cursor and Application.DoEvents show progress while a step runs, and
' Iniciando7 decides whether failing statements are skipped or raised.
Option Strict Off
Option Explicit On

Imports Microsoft.Win32
Imports System.Security.Cryptography
Imports VB = Microsoft.VisualBasic
Imports Microsoft.PointOfService
Imports System.Drawing.Drawing2D
Imports System.Management
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Net.Http
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine
Imports System.ServiceProcess

Partial Public Class FR_INICIO
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Fills six lookup tables (IDI, CLRP, NEST, PER, ACT, CAT) with fixed code/description rows,
    ''' then adds the EMAOPE, WEBOPE and OBSOPE columns to OPE. The inserts carry no existence
    ''' check, so running this step again sends the same keys a second time. What happens then
    ''' depends on how the database and Datos.Sql handle duplicates.
    ''' </summary>
    Public Sub Version_513_514()
        '*****************************************************
        Dim NVersion As String
        Dim query As String
        Dim Sql As String

        Dim wVer As Integer

        ' Characters 3 to 5 of MiVersion are taken as the minor number and incremented, keeping
        ' the first two characters as they are. For example, "05513" gives Mid$ = "513", Val =
        ' 513, wVer = 514, and NVersion = "05" & "514" = "05514". With a minor part of 999, wVer
        ' becomes 1000 and Format yields "1000", so NVersion grows by one character.
        wVer = Val(Mid$(MiVersion, 3, 3)) + 1
        NVersion = Mid$(MiVersion, 1, 2) & Format(wVer, "000")

        ' While the step runs, VERSION holds "X" plus the old version. The plain new value is
        ' written only at the end. If the step stops partway, the stored value keeps the X prefix
        ' rather than either clean version.
        query = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Call Datos.Sql(query, "", False, True)
        ' Logs the step together with the catalog in Glo_Catalogo, so runs against different
        ' catalogs can be told apart in the log.
        Call Depura("Actualizando versión " & MiVersion & " a " & NVersion & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NVersion & ". Espere..."
        Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        ' Lets the form repaint the label and cursor before the statements below block the UI
        ' thread.
        Application.DoEvents()

        ' Errors are skipped only while Iniciando7 is true. Otherwise a runtime error leaves this
        ' Sub before MiVersion and VERSION are advanced, so the X marker remains.
        If Iniciando7 Then
            On Error Resume Next
        End If

        '*****************************************************
        '*** PUNTO 1. CAMBIOS EN LA ESTRUCTURA DE DATOS
        '*****************************************************
        '*****************************************************
        '*** PUNTO 2. DATOS BASE
        '*****************************************************
        Sql = "INSERT INTO IDI (CODIDI, DESIDI) VALUES ('01', 'INGLES')"
        ' Language codes are two-digit text keys from '01' to '17'. The later lookup tables follow
        ' the same pattern of a code column plus a description column.
        Call Datos.Sql(Sql, "", False, True)
        Sql = "INSERT INTO IDI (CODIDI, DESIDI) VALUES ('02', 'FRANCES')"
        Call Datos.Sql(Sql, "", False, True)
        Sql = "INSERT INTO IDI (CODIDI, DESIDI) VALUES ('03', 'ALEMAN')"
        Call Datos.Sql(Sql, "", False, True)
        Sql = "INSERT INTO IDI (CODIDI, DESIDI) VALUES ('04', 'ITALIANO')"
        Call Datos.Sql(Sql, "", False, True)
        Sql = "INSERT INTO IDI (CODIDI, DESIDI) VALUES ('05', 'PORTUGUES')"
        Call Datos.Sql(Sql, "", False, True)
        Sql = "INSERT INTO IDI (CODIDI, DESIDI) VALUES ('06', 'ESPAÑOL')"
        Call Datos.Sql(Sql, "", False, True)
        Sql = "INSERT INTO IDI (CODIDI, DESIDI) VALUES ('07', 'VALENCIANO')"
        Call Datos.Sql(Sql, "", False, True)
        Sql = "INSERT INTO IDI (CODIDI, DESIDI) VALUES ('08', 'ARABE')"
        Call Datos.Sql(Sql, "", False, True)
        Sql = "INSERT INTO IDI (CODIDI, DESIDI) VALUES ('09', 'JAPONES')"
        Call Datos.Sql(Sql, "", False, True)
        Sql = "INSERT INTO IDI (CODIDI, DESIDI) VALUES ('10', 'RUSO')"
        Call Datos.Sql(Sql, "", False, True)
        Sql = "INSERT INTO IDI (CODIDI, DESIDI) VALUES ('11', 'HOLANDES')"
        Call Datos.Sql(Sql, "", False, True)
        Sql = "INSERT INTO IDI (CODIDI, DESIDI) VALUES ('12', 'CATALAN')"
        Call Datos.Sql(Sql, "", False, True)
        Sql = "INSERT INTO IDI (CODIDI, DESIDI) VALUES ('13', 'SUECO')"
        Call Datos.Sql(Sql, "", False, True)
        Sql = "INSERT INTO IDI (CODIDI, DESIDI) VALUES ('14', 'EUSKERA')"
        Call Datos.Sql(Sql, "", False, True)
        Sql = "INSERT INTO IDI (CODIDI, DESIDI) VALUES ('15', 'UCRANIANO')"
        Call Datos.Sql(Sql, "", False, True)
        Sql = "INSERT INTO IDI (CODIDI, DESIDI) VALUES ('16', 'NEERLANDES')"
        Call Datos.Sql(Sql, "", False, True)
        Sql = "INSERT INTO IDI (CODIDI, DESIDI) VALUES ('17', 'NORUEGO')"
        Call Datos.Sql(Sql, "", False, True)

        ' Hair colour uses two-letter text codes instead of numbers.
        Sql = "INSERT INTO CLRP (CODCLRP, DESCLRP) VALUES ('CA', 'CASTAÑO/A')"
        Call Datos.Sql(Sql, "", False, True)
        Sql = "INSERT INTO CLRP (CODCLRP, DESCLRP) VALUES ('MO', 'MORENO/A')"
        Call Datos.Sql(Sql, "", False, True)
        Sql = "INSERT INTO CLRP (CODCLRP, DESCLRP) VALUES ('PE', 'PELIRROJO/A')"
        Call Datos.Sql(Sql, "", False, True)
        Sql = "INSERT INTO CLRP (CODCLRP, DESCLRP) VALUES ('RU', 'RUBIO/A')"
        Call Datos.Sql(Sql, "", False, True)

        ' Study levels use two-digit codes '01' to '08'.
        Sql = "INSERT INTO NEST (CODNEST, DESNEST) VALUES ('01', 'SIN ESTUDIOS')"
        Call Datos.Sql(Sql, "", False, True)
        Sql = "INSERT INTO NEST (CODNEST, DESNEST) VALUES ('02', 'SECUNDARIA OBLIGATORIA (HASTA 2º BUP)')"
        Call Datos.Sql(Sql, "", False, True)
        Sql = "INSERT INTO NEST (CODNEST, DESNEST) VALUES ('03', 'BACHILLERATO O FP GRADO MEDIO (COU O FP1)')"
        Call Datos.Sql(Sql, "", False, True)
        Sql = "INSERT INTO NEST (CODNEST, DESNEST) VALUES ('04', 'FP GRADO SUPERIOR (FP2)')"
        Call Datos.Sql(Sql, "", False, True)
        Sql = "INSERT INTO NEST (CODNEST, DESNEST) VALUES ('05', 'ESTUDIOS MEDIOS (DIPLOMATURAS, ETC.)')"
        Call Datos.Sql(Sql, "", False, True)
        Sql = "INSERT INTO NEST (CODNEST, DESNEST) VALUES ('06', 'ESTUDIOS SUPERIORES (LICEN., INGENIEROS, ETC.)')"
        Call Datos.Sql(Sql, "", False, True)
        Sql = "INSERT INTO NEST (CODNEST, DESNEST) VALUES ('07', 'GRADUADO ESCOLAR')"
        Call Datos.Sql(Sql, "", False, True)
        Sql = "INSERT INTO NEST (CODNEST, DESNEST) VALUES ('08', 'OTROS')"
        Call Datos.Sql(Sql, "", False, True)

        ' PER codes are single characters '1' to '7', each paired with a short description from
        ' 'A1' to 'E'.
        Sql = "INSERT INTO PER (CODPER, DESPER) VALUES ('1', 'A1')"
        Call Datos.Sql(Sql, "", False, True)
        Sql = "INSERT INTO PER (CODPER, DESPER) VALUES ('2', 'A2')"
        Call Datos.Sql(Sql, "", False, True)
        Sql = "INSERT INTO PER (CODPER, DESPER) VALUES ('3', 'B1')"
        Call Datos.Sql(Sql, "", False, True)
        Sql = "INSERT INTO PER (CODPER, DESPER) VALUES ('4', 'B2')"
        Call Datos.Sql(Sql, "", False, True)
        Sql = "INSERT INTO PER (CODPER, DESPER) VALUES ('5', 'C')"
        Call Datos.Sql(Sql, "", False, True)
        Sql = "INSERT INTO PER (CODPER, DESPER) VALUES ('6', 'D')"
        Call Datos.Sql(Sql, "", False, True)
        Sql = "INSERT INTO PER (CODPER, DESPER) VALUES ('7', 'E')"
        Call Datos.Sql(Sql, "", False, True)

        ' Activity codes run from '01' to '21', zero-padded to two digits like IDI and NEST.
        Sql = "INSERT INTO ACT (CODACT, DESACT) VALUES ('01', 'ANIMALES')"
        Call Datos.Sql(Sql, "", False, True)
        Sql = "INSERT INTO ACT (CODACT, DESACT) VALUES ('02', 'NIÑOS')"
        Call Datos.Sql(Sql, "", False, True)
        Sql = "INSERT INTO ACT (CODACT, DESACT) VALUES ('03', 'ANIMACION')"
        Call Datos.Sql(Sql, "", False, True)
        Sql = "INSERT INTO ACT (CODACT, DESACT) VALUES ('04', 'AAPARCACOCHES')"
        Call Datos.Sql(Sql, "", False, True)
        Sql = "INSERT INTO ACT (CODACT, DESACT) VALUES ('05', 'AUTOMOCION')"
        Call Datos.Sql(Sql, "", False, True)
        Sql = "INSERT INTO ACT (CODACT, DESACT) VALUES ('06', 'BAILE')"
        Call Datos.Sql(Sql, "", False, True)
        Sql = "INSERT INTO ACT (CODACT, DESACT) VALUES ('07', 'BRICOLAJE')"
        Call Datos.Sql(Sql, "", False, True)
        Sql = "INSERT INTO ACT (CODACT, DESACT) VALUES ('08', 'CAMARERO')"
        Call Datos.Sql(Sql, "", False, True)
        Sql = "INSERT INTO ACT (CODACT, DESACT) VALUES ('09', 'COORDINADOR')"
        Call Datos.Sql(Sql, "", False, True)
        Sql = "INSERT INTO ACT (CODACT, DESACT) VALUES ('10', 'DEGUSTACION')"
        Call Datos.Sql(Sql, "", False, True)
        Sql = "INSERT INTO ACT (CODACT, DESACT) VALUES ('11', 'DEPORTES')"
        Call Datos.Sql(Sql, "", False, True)
        Sql = "INSERT INTO ACT (CODACT, DESACT) VALUES ('12', 'DISFRACES')"
        Call Datos.Sql(Sql, "", False, True)
        Sql = "INSERT INTO ACT (CODACT, DESACT) VALUES ('13', 'ESCULTURA')"
        Call Datos.Sql(Sql, "", False, True)
        Sql = "INSERT INTO ACT (CODACT, DESACT) VALUES ('14', 'ENOLOGIA')"
        Call Datos.Sql(Sql, "", False, True)
        Sql = "INSERT INTO ACT (CODACT, DESACT) VALUES ('15', 'FIESTAS NOCHE')"
        Call Datos.Sql(Sql, "", False, True)
        Sql = "INSERT INTO ACT (CODACT, DESACT) VALUES ('16', 'JARDINERIA')"
        Call Datos.Sql(Sql, "", False, True)
        Sql = "INSERT INTO ACT (CODACT, DESACT) VALUES ('17', 'MUSICA')"
        Call Datos.Sql(Sql, "", False, True)
        Sql = "INSERT INTO ACT (CODACT, DESACT) VALUES ('18', 'PATINAJE')"
        Call Datos.Sql(Sql, "", False, True)
        Sql = "INSERT INTO ACT (CODACT, DESACT) VALUES ('19', 'TABACO')"
        Call Datos.Sql(Sql, "", False, True)
        Sql = "INSERT INTO ACT (CODACT, DESACT) VALUES ('20', 'TELEFONIA')"
        Call Datos.Sql(Sql, "", False, True)
        Sql = "INSERT INTO ACT (CODACT, DESACT) VALUES ('21', 'VENTAS')"
        Call Datos.Sql(Sql, "", False, True)

        ' CAT codes '1' to '17' are not zero-padded, so a text sort on CODCAT puts '10' through
        ' '17' before '2'.
        Sql = "INSERT INTO CAT (CODCAT, DESCAT) VALUES ('1', 'AZAFATO/A CONGRESO')"
        Call Datos.Sql(Sql, "", False, True)
        Sql = "INSERT INTO CAT (CODCAT, DESCAT) VALUES ('2', 'AZAFATO/A PROMOCION')"
        Call Datos.Sql(Sql, "", False, True)
        Sql = "INSERT INTO CAT (CODCAT, DESCAT) VALUES ('3', 'AZAFATO/A IMAGEN')"
        Call Datos.Sql(Sql, "", False, True)
        Sql = "INSERT INTO CAT (CODCAT, DESCAT) VALUES ('4', 'AZAFATO/A IMAGEN NOCHE')"
        Call Datos.Sql(Sql, "", False, True)
        Sql = "INSERT INTO CAT (CODCAT, DESCAT) VALUES ('5', 'COORDINADOR/A')"
        Call Datos.Sql(Sql, "", False, True)
        Sql = "INSERT INTO CAT (CODCAT, DESCAT) VALUES ('6', 'CONDUCTOR/A')"
        Call Datos.Sql(Sql, "", False, True)
        Sql = "INSERT INTO CAT (CODCAT, DESCAT) VALUES ('7', 'MODELO')"
        Call Datos.Sql(Sql, "", False, True)
        Sql = "INSERT INTO CAT (CODCAT, DESCAT) VALUES ('8', 'MONTADOR/A')"
        Call Datos.Sql(Sql, "", False, True)
        Sql = "INSERT INTO CAT (CODCAT, DESCAT) VALUES ('9', 'PATINADOR/A')"
        Call Datos.Sql(Sql, "", False, True)
        Sql = "INSERT INTO CAT (CODCAT, DESCAT) VALUES ('10', 'TRADUCTOR/A')"
        Call Datos.Sql(Sql, "", False, True)
        Sql = "INSERT INTO CAT (CODCAT, DESCAT) VALUES ('11', 'PROFESIONAL')"
        Call Datos.Sql(Sql, "", False, True)
        Sql = "INSERT INTO CAT (CODCAT, DESCAT) VALUES ('12', 'PROMOTORA')"
        Call Datos.Sql(Sql, "", False, True)
        Sql = "INSERT INTO CAT (CODCAT, DESCAT) VALUES ('13', 'PROMOTORA IMAGEN')"
        Call Datos.Sql(Sql, "", False, True)
        Sql = "INSERT INTO CAT (CODCAT, DESCAT) VALUES ('14', 'GO-GÓ')"
        Call Datos.Sql(Sql, "", False, True)
        Sql = "INSERT INTO CAT (CODCAT, DESCAT) VALUES ('15', 'EVENTOS')"
        Call Datos.Sql(Sql, "", False, True)
        Sql = "INSERT INTO CAT (CODCAT, DESCAT) VALUES ('16', 'VISITAS GUIADAS')"
        Call Datos.Sql(Sql, "", False, True)
        Sql = "INSERT INTO CAT (CODCAT, DESCAT) VALUES ('17', 'ACTORES')"
        Call Datos.Sql(Sql, "", False, True)

        ' ESTRUCTURA

        Sql = "ALTER TABLE OPE ADD EMAOPE VARCHAR(50)"
        ' Only the ALTER statements go through Arregla_Sql before execution. The INSERTs above and
        ' the VERSION updates are sent exactly as written.
        Call Datos.Sql(Arregla_Sql(Sql), "", False, True)
        Sql = "ALTER TABLE OPE ADD WEBOPE VARCHAR(50)"
        Call Datos.Sql(Arregla_Sql(Sql), "", False, True)
        ' OBSOPE is declared with the type name MEMO, and the statement is passed to Arregla_Sql
        ' like the other two ALTERs.
        Sql = "ALTER TABLE OPE ADD OBSOPE MEMO"
        Call Datos.Sql(Arregla_Sql(Sql), "", False, True)
        ' ************************************************
        MiVersion = NVersion
        ' MiVersion has just been set to NVersion, so the next upgrade step computes its target
        ' from this new value. This UPDATE then replaces the X marker with the clean version.
        query = "UPDATE VERSION SET VER = '" & NVersion & "'"
        Call Datos.Sql(query, "", False, True)
        ' Confirms completion on the status label. DoEvents lets it paint before control returns
        ' to the caller.
        Abriendo.Text = "Nueva versión " & NVersion & " actualizada"
        Application.DoEvents()
        '*****************************************************

    End Sub

    ''' <summary>
    ''' Adds two character columns to CLI: REPCLI of length 1 and RE1CLI of length 2. It inserts no
    ''' data.
    ''' </summary>
    Public Sub Version_512_513()
        '*****************************************************
        Dim NVersion As String
        Dim query As String
        Dim Sql As String

        Dim wVer As Integer

        ' Uses the same version arithmetic as the other steps. For example, "05512" becomes
        ' "05513".
        wVer = Val(Mid$(MiVersion, 3, 3)) + 1
        NVersion = Mid$(MiVersion, 1, 2) & Format(wVer, "000")

        ' Sets the X-prefixed marker of the current version before any ALTER runs.
        query = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Call Datos.Sql(query, "", False, True)
        Call Depura("Actualizando versión " & MiVersion & " a " & NVersion & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NVersion & ". Espere..."
        Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        Application.DoEvents()

        ' When Iniciando7 is true, an ALTER that fails (for example, because the column already
        ' exists) is skipped and the version still advances.
        If Iniciando7 Then
            On Error Resume Next
        End If

        '*****************************************************
        '*** PUNTO 1. CAMBIOS EN LA ESTRUCTURA DE DATOS
        '*****************************************************
        '*****************************************************
        '*** PUNTO 2. DATOS BASE
        '*****************************************************

        ' ESTRUCTURA

        Sql = "ALTER TABLE CLI ADD REPCLI CHAR(1)"
        ' Both ALTERs go through Arregla_Sql, and they run in sequence with no check of the
        ' result.
        Call Datos.Sql(Arregla_Sql(Sql), "", False, True)
        Sql = "ALTER TABLE CLI ADD RE1CLI CHAR(2)"
        Call Datos.Sql(Arregla_Sql(Sql), "", False, True)
        ' ************************************************

        MiVersion = NVersion
        ' Stores the new version only after both columns have been attempted.
        query = "UPDATE VERSION SET VER = '" & NVersion & "'"
        Call Datos.Sql(query, "", False, True)
        Abriendo.Text = "Nueva versión " & NVersion & " actualizada"
        Application.DoEvents()
        '*****************************************************

    End Sub

    ''' <summary>
    ''' Adds eleven VARCHAR(10) columns to MAQ: IN2MAQ to IN6MAQ and GASMAQ plus GA2MAQ to GA6MAQ.
    ''' It does not touch data or functions.
    ''' </summary>
    Public Sub Version_511_512()
        '*****************************************************
        Dim NVersion As String
        Dim query As String
        Dim Sql As String

        Dim wVer As Integer

        ' The target is worked out from MiVersion, not from the method name. For example, "05511"
        ' gives NVersion "05512".
        wVer = Val(Mid$(MiVersion, 3, 3)) + 1
        NVersion = Mid$(MiVersion, 1, 2) & Format(wVer, "000")

        query = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Call Datos.Sql(query, "", False, True)
        Call Depura("Actualizando versión " & MiVersion & " a " & NVersion & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NVersion & ". Espere..."
        Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        Application.DoEvents()

        ' With Iniciando7 true, each ALTER below that fails is skipped on its own, so the columns
        ' that can be added still are.
        If Iniciando7 Then
            On Error Resume Next
        End If

        '*****************************************************
        '*** PUNTO 1. CAMBIOS EN LA ESTRUCTURA DE DATOS
        '*****************************************************
        '*****************************************************
        '*** PUNTO 2. DATOS BASE
        '*****************************************************

        ' ESTRUCTURA

        Sql = "ALTER TABLE MAQ ADD IN2MAQ VARCHAR(10)"
        ' The IN group is numbered 2 to 6, five columns in all.
        Call Datos.Sql(Arregla_Sql(Sql), "", False, True)
        Sql = "ALTER TABLE MAQ ADD IN3MAQ VARCHAR(10)"
        Call Datos.Sql(Arregla_Sql(Sql), "", False, True)
        Sql = "ALTER TABLE MAQ ADD IN4MAQ VARCHAR(10)"
        Call Datos.Sql(Arregla_Sql(Sql), "", False, True)
        Sql = "ALTER TABLE MAQ ADD IN5MAQ VARCHAR(10)"
        Call Datos.Sql(Arregla_Sql(Sql), "", False, True)
        Sql = "ALTER TABLE MAQ ADD IN6MAQ VARCHAR(10)"
        Call Datos.Sql(Arregla_Sql(Sql), "", False, True)

        ' The GA group has six columns: GASMAQ without a number, followed by GA2MAQ to GA6MAQ.
        Sql = "ALTER TABLE MAQ ADD GASMAQ VARCHAR(10)"
        Call Datos.Sql(Arregla_Sql(Sql), "", False, True)
        Sql = "ALTER TABLE MAQ ADD GA2MAQ VARCHAR(10)"
        Call Datos.Sql(Arregla_Sql(Sql), "", False, True)
        Sql = "ALTER TABLE MAQ ADD GA3MAQ VARCHAR(10)"
        Call Datos.Sql(Arregla_Sql(Sql), "", False, True)
        Sql = "ALTER TABLE MAQ ADD GA4MAQ VARCHAR(10)"
        Call Datos.Sql(Arregla_Sql(Sql), "", False, True)
        Sql = "ALTER TABLE MAQ ADD GA5MAQ VARCHAR(10)"
        Call Datos.Sql(Arregla_Sql(Sql), "", False, True)
        Sql = "ALTER TABLE MAQ ADD GA6MAQ VARCHAR(10)"
        Call Datos.Sql(Arregla_Sql(Sql), "", False, True)
        ' ************************************************

        MiVersion = NVersion
        ' Runs after all eleven ALTERs have been attempted, ending the X marker state.
        query = "UPDATE VERSION SET VER = '" & NVersion & "'"
        Call Datos.Sql(query, "", False, True)
        Abriendo.Text = "Nueva versión " & NVersion & " actualizada"
        Application.DoEvents()
        '*****************************************************

    End Sub

    ''' <summary>
    ''' Only when SqlServer is true, this step recreates the scalar function FN_SALDO_12_MESES. On
    ''' any other engine it only advances the version.
    ''' </summary>
    Public Sub Version_510_511()
        '*****************************************************
        Dim NVersion As String
        Dim query As String
        Dim Sql As String

        Dim wVer As Integer

        ' Uses the same derivation as the other steps. For example, "05510" becomes "05511".
        wVer = Val(Mid$(MiVersion, 3, 3)) + 1
        NVersion = Mid$(MiVersion, 1, 2) & Format(wVer, "000")

        query = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Call Datos.Sql(query, "", False, True)
        Call Depura("Actualizando versión " & MiVersion & " a " & NVersion & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NVersion & ". Espere..."
        Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        Application.DoEvents()

        ' With Iniciando7 false, an error in the DROP or CREATE below leaves this Sub with the X
        ' marker still stored.
        If Iniciando7 Then
            On Error Resume Next
        End If

        '*****************************************************
        '*** PUNTO 1. CAMBIOS EN LA ESTRUCTURA DE DATOS
        '*****************************************************
        '*****************************************************
        '*** PUNTO 2. DATOS BASE
        '*****************************************************

        'QUERIES
        If SqlServer Then

            ' The function name is held in one variable, so the existence check, the DROP and the
            ' CREATE all refer to the same object.
            Dim WNOM As String = "FN_SALDO_12_MESES"

            ' Drops the old function first, because CREATE FUNCTION fails if an object with that
            ' name exists. The lookup matches on name and on sysobjects type 'FN', which is a
            ' scalar function.
            Sql = "IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = '" & WNOM & "' AND TYPE = 'FN') DROP FUNCTION " & WNOM
            Call Datos.Sql(Sql, "", False, True)

            ' The function sums two DBO.FN_SALDO calls, and this shows the arguments each call
            ' receives. For @ANO = 2023 and @MESACT = 5: @ANOI = 2022, @MESI = 5, @WMES = 12,
            ' @MESF = 4, and @ANOF = 2023. That gives FN_SALDO(cue, tipo, 2022, 5, 12, 'N', 'N') +
            ' FN_SALDO(cue, tipo, 2023, 1, 4, 'N', 'N'). For @MESACT = 1, @MESF wraps from 0 to 12
            ' and @ANOF drops to 2022, while @WMES becomes 0. That gives FN_SALDO(cue, tipo, 2022,
            ' 1, 0, ...) + FN_SALDO(cue, tipo, 2022, 1, 12, ...).
            Sql = "CREATE FUNCTION " & WNOM & " (@CUE VARCHAR(10), @TIPO VARCHAR(1), @ANO INT, @MESACT INT) RETURNS DECIMAL(16,2) " & _
                "AS " & _
                " BEGIN " & _
                " DECLARE @WMES INT, @SALDO DECIMAL(16,2), @ANOI INT, @ANOF INT, @MESI INT, @MESF INT " & _
                " SET @ANOI = @ANO - 1 " & _
                "SET @ANOF = @ANO " & _
                "SET @MESI = @MESACT " & _
                "SET @MESF = @MESACT - 1 " & _
                "IF @MESF = 0 " & _
                "BEGIN " & _
                "   SET @MESF = 12 " & _
                "   SET @ANOF = @ANOF - 1 " & _
                "END " & _
                " IF @MESI = 01 SET @WMES = 00 " & _
                "IF @MESI <> 01 SET @WMES = 12 " & _
                "SELECT @SALDO = DBO.FN_SALDO(@CUE,@TIPO,@ANOI,@MESI,@WMES,'N','N') + DBO.FN_SALDO(@CUE,@TIPO,@ANOF,01,@MESF,'N','N') " & _
                "RETURN @SALDO " & _
                "END "
            ' Sends the whole CREATE FUNCTION as a single batch through Datos.Sql, after the DROP
            ' has already run.
            Call Datos.Sql(Sql, "", False, True)

        End If

        ' ************************************************

        MiVersion = NVersion
        ' Runs whether or not SqlServer was true, so non-SQL Server databases also reach the new
        ' version without the function.
        query = "UPDATE VERSION SET VER = '" & NVersion & "'"
        Call Datos.Sql(query, "", False, True)
        ' Reports the finished step on the status label, as the other upgrade steps do.
        Abriendo.Text = "Nueva versión " & NVersion & " actualizada"
        Application.DoEvents()
        '*****************************************************

    End Sub

End Class
