' Upgrades the database one version at a time. Each Version_X_Y routine takes the shared MiVersion
' string, works out the next version number, and records an 'X'-prefixed marker in the VERSION
' table. It then shows progress on the Abriendo label, applies its own schema or data changes, and
' finally stores the new number both in VERSION and in MiVersion. Because every routine derives
' its target from MiVersion, calling them in ascending order makes each one start from the value
' the previous one left. When Iniciando7 is set, a failing statement inside a routine is skipped
' and the version is still advanced.
Imports System.Security
Imports Microsoft.Win32
Imports System.runtime.InteropServices
Imports System.Drawing.Printing
Imports System.Management
Imports System.ServiceProcess
Imports System.Data.SqlClient

Partial Public Class FR_INICIO
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Adds a one-character status column to DMO and to CMO, then stamps every existing row: 'X' in
    ''' DMO and 'A' in CMO.
    ''' </summary>
    Sub Version_281_282()
        Dim MiVersionNueva As String
        Dim Actu As Integer
        Dim CadenaActu As String
        Dim Sql As String
        ' Characters 3 to 5 of MiVersion are the counter. For "01281", Mid gives "281", Val gives
        ' 281 and Actu becomes 282. Format pads to three digits and the first two characters are
        ' kept, giving "01282". A counter of 999 becomes 1000, which makes the result six
        ' characters long.
        Actu = Val(Mid(MiVersion, 3, 3)) + 1
        MiVersionNueva = Mid(MiVersion, 1, 2) & Format(Actu, "000")
        Sql = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Datos.Sql(Sql, "", False, True)
        ' Records the step and the catalogue in the Depura log; the label text below shows the
        ' same information on screen.
        Depura("Actualizando versión " & MiVersion & " a " & MiVersionNueva & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiVersionNueva & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        ' DoEvents lets the label and the wait cursor repaint before the longer statements start.
        Application.DoEvents()
        ' Resume Next is enabled only when Iniciando7 is true, and only from this point on. The
        ' marker write above is not covered. Otherwise any error leaves the routine with VERSION
        ' still marked.
        If Iniciando7 Then On Error Resume Next
        ' DDL is passed through Arregla_Sql before running, while the plain UPDATE statements in
        ' these routines are sent as written.
        CadenaActu = "ALTER TABLE DMO ADD ESTDMO CHAR(1)"
        Sql = Arregla_Sql(CadenaActu)
        Datos.Sql(Sql, "", False, True)
        ' Depends on the ALTER above having added ESTDMO. If the ALTER fails under Resume Next,
        ' this UPDATE fails as well and is skipped.
        Sql = "UPDATE DMO SET ESTDMO = 'X'"
        Datos.Sql(Sql, "", False, True)
        CadenaActu = "ALTER TABLE CMO ADD ESTCMO CHAR(1)"
        Sql = Arregla_Sql(CadenaActu)
        Datos.Sql(Sql, "", False, True)
        Sql = "UPDATE CMO SET ESTCMO = 'A'"
        Datos.Sql(Sql, "", False, True)
        ' MiVersion changes before VERSION is written, so the next routine in the chain computes
        ' its target from 282, not 281.
        MiVersion = MiVersionNueva
        ' Overwrites the 'X' marker, so a completed routine leaves a plain version number.
        Sql = "UPDATE VERSION SET VER = '" & MiVersionNueva & "'"
        Datos.Sql(Sql, "", False, True)
        Abriendo.Text = "Nueva versión " & MiVersionNueva & " actualizada"
        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Widens or redefines ETI.DIRETI as VARCHAR(50); the only change in this step.
    ''' </summary>
    Sub Version_280_281()
        Dim MiVersionNueva As String
        Dim Actu As Integer
        Dim CadenaActu As String
        Dim Sql As String
        Actu = Val(Mid(MiVersion, 3, 3)) + 1
        MiVersionNueva = Mid(MiVersion, 1, 2) & Format(Actu, "000")
        ' Same marker pattern as every routine: 'X' plus the current version until the final
        ' UPDATE replaces it.
        Sql = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Datos.Sql(Sql, "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & MiVersionNueva & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiVersionNueva & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        ' From here, under Iniciando7, a failed ALTER is skipped and the version still moves to
        ' the next number.
        If Iniciando7 Then On Error Resume Next
        CadenaActu = "ALTER TABLE ETI ALTER COLUMN DIRETI VARCHAR(50)"
        Sql = Arregla_Sql(CadenaActu)
        Datos.Sql(Sql, "", False, True)
        MiVersion = MiVersionNueva
        Sql = "UPDATE VERSION SET VER = '" & MiVersionNueva & "'"
        Datos.Sql(Sql, "", False, True)
        Abriendo.Text = "Nueva versión " & MiVersionNueva & " actualizada"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Ensures the BCO table has a row with code VAL, creating it only when missing.
    ''' </summary>
    Sub Version_279_280()
        Dim MiVersionNueva As String
        Dim Actu As Integer
        Dim Sql As String
        Dim Dta As DataSet
        Dim drw As DataRow
        Actu = Val(Mid(MiVersion, 3, 3)) + 1
        MiVersionNueva = Mid(MiVersion, 1, 2) & Format(Actu, "000")
        Sql = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Datos.Sql(Sql, "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & MiVersionNueva & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiVersionNueva & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next

        ' The lookup by CODBCO makes the insert conditional. Running this step again on a database
        ' that already has the VAL row adds nothing.
        Sql = "SELECT * FROM BCO WHERE CODBCO = 'VAL'"
        Dta = Sel(Sql, "", "", False, False, "", "", False)
        If Dta.Tables(0).Rows.Count = 0 Then
            ' New_row supplies a row shaped for BCO. Five columns are set explicitly, and the row
            ' then goes through QuitarNulos before Graba stores it.
            drw = New_row("BCO")
            drw("CODBCO") = "VAL"
            drw("NOMBCO") = "VALES TPV"
            drw("CUEBCO") = "5700000002"
            drw("EFEBCO") = "5700000002"
            drw("SUFBCO") = "000"
            QuitarNulos(drw, True, False, "")
            Graba("BCO", drw, "", "", False, "", "", "", "", "")

        End If

        ' The version advances whether or not the VAL row was inserted, since both branches reach
        ' this line.
        MiVersion = MiVersionNueva
        Sql = "UPDATE VERSION SET VER = '" & MiVersionNueva & "'"
        Datos.Sql(Sql, "", False, True)
        Abriendo.Text = "Nueva versión " & MiVersionNueva & " actualizada"
        Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Holds no changes of its own. It only moves the version one step, so the following routine
    ''' still finds MiVersion one below its own target.
    ''' </summary>
    Sub Version_278_279()
        Dim MiVersionNueva As String
        Dim Actu As Integer
        Dim Sql As String
        Actu = Val(Mid(MiVersion, 3, 3)) + 1
        MiVersionNueva = Mid(MiVersion, 1, 2) & Format(Actu, "000")
        Sql = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Datos.Sql(Sql, "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & MiVersionNueva & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiVersionNueva & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        ' With nothing between this line and the final UPDATE, Resume Next has no statement to
        ' cover here.
        If Iniciando7 Then On Error Resume Next

        MiVersion = MiVersionNueva
        Sql = "UPDATE VERSION SET VER = '" & MiVersionNueva & "'"
        Datos.Sql(Sql, "", False, True)
        Abriendo.Text = "Nueva versión " & MiVersionNueva & " actualizada"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Another step with no changes; it only advances the stored version, as Version_278_279 does.
    ''' </summary>
    Sub Version_277_278()
        Dim MiVersionNueva As String
        Dim Actu As Integer
        Dim Sql As String
        Actu = Val(Mid(MiVersion, 3, 3)) + 1
        MiVersionNueva = Mid(MiVersion, 1, 2) & Format(Actu, "000")
        Sql = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Datos.Sql(Sql, "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & MiVersionNueva & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiVersionNueva & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next

        MiVersion = MiVersionNueva
        Sql = "UPDATE VERSION SET VER = '" & MiVersionNueva & "'"
        Datos.Sql(Sql, "", False, True)
        Abriendo.Text = "Nueva versión " & MiVersionNueva & " actualizada"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Version-only step, advancing the counter from the value MiVersion holds on entry.
    ''' </summary>
    Sub Version_276_277()
        Dim MiVersionNueva As String
        Dim Actu As Integer
        Dim Sql As String
        Actu = Val(Mid(MiVersion, 3, 3)) + 1
        MiVersionNueva = Mid(MiVersion, 1, 2) & Format(Actu, "000")
        Sql = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Datos.Sql(Sql, "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & MiVersionNueva & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiVersionNueva & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next

        MiVersion = MiVersionNueva
        Sql = "UPDATE VERSION SET VER = '" & MiVersionNueva & "'"
        Datos.Sql(Sql, "", False, True)
        Abriendo.Text = "Nueva versión " & MiVersionNueva & " actualizada"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Creates the ERDATOS* parameter set through Nuevo_Par. Each entry takes a code, a
    ''' comma-separated list of column names and a description.
    ''' </summary>
    Sub Version_275_276()
        Dim MiVersionNueva As String
        Dim Actu As Integer
        Dim Sql As String
        Actu = Val(Mid(MiVersion, 3, 3)) + 1
        MiVersionNueva = Mid(MiVersion, 1, 2) & Format(Actu, "000")
        Sql = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Datos.Sql(Sql, "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & MiVersionNueva & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiVersionNueva & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next

        ' Values are padded with Space to 150 characters and descriptions to 65. For ERDATOSARA,
        ' the 27-character list plus 123 spaces gives 150, and the 44-character description plus
        ' 21 gives 65.
        Nuevo_Par("ERDATOSARA", "ARTARA,ALMARA,ENTARA,SALARA" & Space(123), "Datos envío-recepción para artículos-almacén" & Space(21), False)
        ' Seven six-character names and six commas make 48 characters, and 102 spaces bring the
        ' value to 150.
        Nuevo_Par("ERDATOSART", "CODART,DESART,FAMART,PV1ART,PV2ART,PV3ART,PV4ART" & Space(102), "Datos envío-recepción para artículos" & Space(29), False)
        Nuevo_Par("ERDATOSCAC", "DOCCAC,TIPCAC,NUMCAC,FECCAC,CLICAC,HORCAC,DIECAC,FPACAC,AGECAC,TOTCAC,EMPCAC,IVACAC,REQCAC,SERCAC,DCOCAC,DPPCAC,DESCAC" & Space(32), "Datos envío-recepción para cabecera de albaranes de clientes" & Space(5), False)
        Nuevo_Par("ERDATOSCAP", "DOCCAP,TIPCAP,NUMCAP,FECCAP,PROCAP,DIECAP,FPACAP,AGECAP,TOTCAP,EMPCAP,IVACAP,REQCAP,DCOCAP,DPPCAP,DESCAP" & Space(46), "Datos envío-recepción para cabecera de albaranes de proveedores" & Space(2), False)
        Nuevo_Par("ERDATOSCAR", "DOCCAR,TIPCAR,CDCCAR,NRCCAR,FECCAR,FPACAR,FEVCAR,IMPCAR,ESTCAR,CLICAR,LIQCAR,FLICAR,SRECAR,UFMCAR" & Space(53), "Datos envío-recepción para cartera de clientes" & Space(19), False)
        Nuevo_Par("ERDATOSCFC", "DOCCFC,TIPCFC,NUMCFC,FECCFC,CLICFC,HORCFC,DIECFC,FPACFC,AGECFC,TOTCFC,EMPCFC,IVACFC,REQCFC" & Space(60), "Datos envío-recepción para cabecera de facturas de clientes" & Space(6), False)
        Nuevo_Par("ERDATOSCFP", "DOCCFP,TIPCFP,NUMCFP,FECCFP,PROCFP,DIECFP,FPACFP,AGECFP,TOTCFP,EMPCFP,IVACFP,REQCFP" & Space(67), "Datos envío-recepción para cabecera de facturas de proveedores" & Space(3), False)
        Nuevo_Par("ERDATOSCLI", "CODCLI,NOMCLI,CIFCLI,RZSCLI,DIRCLI,CPOCLI,POBCLI,PROCLI,TELCLI,FPACLI,AGECLI,IVACLI,REQCLI,DIXCLI,FP1CLI,DCOCLI,DPPCLI,DESCLI,BLQCLI,EMACLI" & Space(11), "Datos envío-recepción para clientes" & Space(30), False)
        Nuevo_Par("ERDATOSCLN", "ARTCLN,CLICLN,FECCLN,UPVCLN,NETCLN,DT1CLN,DT2CLN,DT3CLN,SRECLN,PSCCLN,FEICLN,FEFCLN" & Space(67), "Datos envío-recepción para clientes-artículos" & Space(20), False)
        Nuevo_Par("ERDATOSCMO", "DOCCMO,TIPCMO,NUMCMO,FECCMO,EMPCMO,NRECMO,SRECMO,CLICMO" & Space(95), "Datos envío-recepción para movimientos de almacén" & Space(16), False)
        Nuevo_Par("ERDATOSCOB", "DOCCOB,TIPCOB,CDCCOB,NRCCOB,ORDCOB,CLICOB,FECCOB,FEVCOB,HOYCOB,OPECOB,IMPCOB,BDECOB,AGECOB,OBSCOB,JUSCOB,FPACOB,USUCOB,CAJCOB,HORCOB,ESTCCOB" & Space(10), "Datos envío-recepción para cobros" & Space(32), False)
        ' Carries no padding. Twenty-seven names and twenty-six commas already make 188
        ' characters, so this value is longer than the 150 used by the others.
        Nuevo_Par("ERDATOSCPC", "DOCCPC,TIPCPC,NUMCPC,FECCPC,CLICPC,HORCPC,DIECPC,FPACPC,AGECPC,TOTCPC,EMPCPC,IVACPC,REQCPC,SRECPC,PABCPC,AVICPC,COMCPC,DCOCPC,DPPCPC,DESCPC,BRUCPC,IDCCPC,IDPCPC,IDECPC,BAICPC,IIVCPC,IRECPC", "Datos envío-recepción para cabecera de pedidos de clientes" & Space(7), False)
        Nuevo_Par("ERDATOSCPP", "DOCCPP,TIPCPP,NUMCPP,FECCPP,PROCPP,DIECPP,FPACPP,AGECPP,TOTCPP,EMPCPP,IVACPP,REQCPP" & Space(67), "Datos envío-recepción para cabecera de pedidos de proveedores" & Space(4), False)
        Nuevo_Par("ERDATOSCPR", "DOCCPR,TIPCPR,CDPCPR,NRCCPR,FECCPR,FPACPR,FEVCPR,IMPCPR,ESTCPR,PROCPR,GASCPR,SGACPR,LIQCPR,SRECPR,UFMCPR" & Space(46), "Datos envío-recepción para cartera de proveedores" & Space(16), False)
        Nuevo_Par("ERDATOSCRC", "DOCCRC,TIPCRC,NUMCRC,FECCRC,CLICRC,HORCRC,DIECRC,FPACRC,AGECRC,TOTCRC,EMPCRC,IVACRC,REQCRC" & Space(60), "Datos envío-recepción para cabecera de presupuestos de clientes" & Space(2), False)
        Nuevo_Par("ERDATOSCRP", "DOCCRP,TIPCRP,NUMCRP,FECCRP,PROCRP,DIECRP,FPACRP,AGECRP,TOTCRP,EMPCRP,IVACRP,REQCRP" & Space(67), "Datos envío-recepción para cabecera de presupuestos de proveedor" & Space(1), False)
        Nuevo_Par("ERDATOSDAC", "DOCDAC,TIPDAC,CDCDAC,LINDAC,CODDAC,DESDAC,ALMDAC,CANDAC,DT1DAC,PREDAC,TOTDAC" & Space(74), "Datos envío-recepción para detalle de albaranes de clientes" & Space(6), False)
        Nuevo_Par("ERDATOSDAP", "DOCDAP,TIPDAP,CDPDAP,LINDAP,CODDAP,DESDAP,ALMDAP,CANDAP,DT1DAP,PREDAP,TOTDAP" & Space(74), "Datos envío-recepción para detalle de albaranes de proveedores" & Space(3), False)
        Nuevo_Par("ERDATOSDFC", "DOCDFC,TIPDFC,CDCDFC,LINDFC,CODDFC,DESDFC,ALMDFC,CANDFC,DT1DFC,PREDFC,TOTDFC" & Space(74), "Datos envío-recepción para detalle de facturas de clientes" & Space(7), False)
        Nuevo_Par("ERDATOSDFP", "DOCDFP,TIPDFP,CDPDFP,LINDFP,CODDFP,DESDFP,ALMDFP,CANDFP,DT1DFP,PREDFP,TOTDFP" & Space(74), "Datos envío-recepción para detalle de facturas de proveedores" & Space(4), False)
        Nuevo_Par("ERDATOSDMO", "DOCDMO,TIPDMO,NUMDMO,LINDMO,CODDMO,DESDMO,CANDMO,AORDMO,ADEDMO,TEMDMO,HUMDMO" & Space(74), "Datos envío-recepción para movimientos de almacén (Detalle)" & Space(6), False)
        Nuevo_Par("ERDATOSDPC", "DOCDPC,TIPDPC,CDCDPC,LINDPC,CODDPC,DESDPC,ALMDPC,CANDPC,DT1DPC,DT2DPC,DT3DPC,PREDPC,TOTDPC,COMDPC" & Space(53), "Datos envío-recepción para detalle de pedidos de clientes" & Space(8), False)
        Nuevo_Par("ERDATOSDPP", "DOCDPP,TIPDPP,CDPDPP,LINDPP,CODDPP,DESDPP,ALMDPP,CANDPP,DT1DPP,PREDPP,TOTDPP" & Space(74), "Datos envío-recepción para detalle de pedidos de proveedores" & Space(5), False)
        Nuevo_Par("ERDATOSDRC", "DOCDRC,TIPDRC,CDCDRC,LINDRC,CODDRC,DESDRC,ALMDRC,CANDRC,DT1DRC,PREDRC,TOTDRC" & Space(74), "Datos envío-recepción para detalle de presupuestos de clientes" & Space(3), False)
        ' The description is exactly 65 characters, so it needs no padding; the value still gets
        ' 74 spaces like the other detail entries.
        Nuevo_Par("ERDATOSDRP", "DOCDRP,TIPDRP,CDPDRP,LINDRP,CODDRP,DESDRP,ALMDRP,CANDRP,DT1DRP,PREDRP,TOTDRP" & Space(74), "Datos envío-recepción para detalle de presupuestos de proveedores", False)
        ' ESTCPAG is seven characters, so 19 six-character names, one seven-character name and 19
        ' commas total 140, and 10 spaces bring it to 150.
        Nuevo_Par("ERDATOSPAG", "DOCPAG,TIPPAG,CDPPAG,NRCPAG,ORDPAG,PROPAG,FECPAG,FEVPAG,HOYPAG,OPEPAG,IMPPAG,BDEPAG,AGEPAG,OBSPAG,JUSPAG,FPAPAG,USUPAG,CAJPAG,HORPAG,ESTCPAG" & Space(10), "Datos envío-recepción para pagos" & Space(33), False)
        Nuevo_Par("ERDATOSPRM", "ARTPRM,PROPRM,FECPRM,UPCPRM,NETPRM,DT1PRM,DT2PRM,DT3PRM,SREPRM,PSPPRM,FEIPRM,FEFPRM" & Space(67), "Datos envío-recepción para proveedores-artículos" & Space(17), False)
        Nuevo_Par("ERDATOSPRO", "CODPRO,NOMPRO,CIFPRO,RZSPRO,DIRPRO,CPOPRO,POBPRO,PROPRO,TELPRO,FPAPRO,AGEPRO,IVAPRO,REQPRO,DIXPRO,FP1PRO,DCOPRO,DPPPRO,DESPRO" & Space(25), "Datos envío-recepción para proveedores" & Space(27), False)

        ' The new version is recorded after all the Nuevo_Par calls. Under Iniciando7, a call that
        ' fails does not stop the step.
        MiVersion = MiVersionNueva
        Sql = "UPDATE VERSION SET VER = '" & MiVersionNueva & "'"
        Datos.Sql(Sql, "", False, True)
        Abriendo.Text = "Nueva versión " & MiVersionNueva & " actualizada"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Version-only step with no schema or data changes between the marker and the final update.
    ''' </summary>
    Sub Version_274_275()
        Dim MiVersionNueva As String
        Dim Actu As Integer
        Dim Sql As String
        Actu = Val(Mid(MiVersion, 3, 3)) + 1
        MiVersionNueva = Mid(MiVersion, 1, 2) & Format(Actu, "000")
        Sql = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Datos.Sql(Sql, "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & MiVersionNueva & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiVersionNueva & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next

        MiVersion = MiVersionNueva
        Sql = "UPDATE VERSION SET VER = '" & MiVersionNueva & "'"
        Datos.Sql(Sql, "", False, True)
        Abriendo.Text = "Nueva versión " & MiVersionNueva & " actualizada"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Rewrites the column lists of four existing ERDATOS* parameters directly in PAR rather than
    ''' through Nuevo_Par.
    ''' </summary>
    Sub Version_273_274()
        Dim MiVersionNueva As String
        Dim Actu As Integer
        Dim Sql As String
        Actu = Val(Mid(MiVersion, 3, 3)) + 1
        MiVersionNueva = Mid(MiVersion, 1, 2) & Format(Actu, "000")
        Sql = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Datos.Sql(Sql, "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & MiVersionNueva & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiVersionNueva & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next

        ' The update matches on CODPAR, so if no ERDATOSCAR row exists it affects no rows and
        ' raises no error. The value is stored unpadded, unlike the padded values written in
        ' Version_275_276.
        Sql = "UPDATE PAR SET VALPAR = 'DOCCAR,TIPCAR,CDCCAR,NRCCAR,FECCAR,FPACAR,FEVCAR,IMPCAR,ESTCAR,CLICAR,GASCAR,SGACAR,LIQCAR,FLICAR,SRECAR,UFMCAR' WHERE CODPAR = 'ERDATOSCAR'"
        Datos.Sql(Sql, "", False, True)
        Sql = "UPDATE PAR SET VALPAR = 'DOCCPR,TIPCPR,CDPCPR,NRCCPR,FECCPR,FPACPR,FEVCPR,IMPCPR,ESTCPR,PROCPR,GASCPR,SGACPR,LIQCPR,SRECPR,UFMCPR' WHERE CODPAR = 'ERDATOSCPR'"
        Datos.Sql(Sql, "", False, True)
        ' The lists for ERDATOSCOB and ERDATOSPAG end in seven-character names, ESTCCOB and
        ' ESTCPAG, unlike the six-character names before them.
        Sql = "UPDATE PAR SET VALPAR = 'DOCCOB,TIPCOB,CDCCOB,NRCCOB,ORDCOB,CLICOB,FECCOB,FEVCOB,HOYCOB,OPECOB,IMPCOB,BDECOB,AGECOB,OBSCOB,JUSCOB,FPACOB,USUCOB,CAJCOB,HORCOB,ESTCCOB' WHERE CODPAR = 'ERDATOSCOB'"
        Datos.Sql(Sql, "", False, True)
        Sql = "UPDATE PAR SET VALPAR = 'DOCPAG,TIPPAG,CDPPAG,NRCPAG,ORDPAG,PROPAG,FECPAG,FEVPAG,HOYPAG,OPEPAG,IMPPAG,BDEPAG,AGEPAG,OBSPAG,JUSPAG,FPAPAG,USUPAG,CAJPAG,HORPAG,ESTCPAG' WHERE CODPAR = 'ERDATOSPAG'"
        Datos.Sql(Sql, "", False, True)

        ' Reached after the four PAR updates whatever their row counts, moving the stored version
        ' to the next number.
        MiVersion = MiVersionNueva
        Sql = "UPDATE VERSION SET VER = '" & MiVersionNueva & "'"
        Datos.Sql(Sql, "", False, True)
        Abriendo.Text = "Nueva versión " & MiVersionNueva & " actualizada"
        Application.DoEvents()
    End Sub

End Class
