Partial Module Comun_Publico

    ''' <summary>
    ''' Main is the process entry point and runs startup in a fixed order: it resets globals,
    ''' fetches missing support files, reads the command line, loads configuration, and shows the
    ''' login dialog. It then applies per-company and per-parameter fixes, opens the initial screen
    ''' and starts the message loop. Windows Forms needs the single-threaded apartment attribute on
    ''' this thread.
    ''' </summary>
    <STAThread()>
    Public Sub Main(cmdArgs As String())
        ' The login dialog is created here but shown only after configuration and the licence
        ' connection are prepared. If it closes without setting Glo_Usu, the process ends.
        Dim FR_Ini As New FR_INICIO
        Dim i As Integer
        Dim k As Short
        Dim Ok As Boolean
        Dim NoExtraerHTTP As Boolean
        Dim DsSQL As DataSet
        Dim Rw1 As DataRow
        Dim Actualizar As Boolean
        Dim ActualizarCaja As Boolean
        Dim UltModif As String
        Dim BloqueoX As Integer
        Dim FecHasta As String
        Dim Des As String
        Dim Comando As String
        Dim Respuesta As String
        Dim Matriz() As String
        Dim NVeces As Integer

        ' Debug_Main is a local constant False, so every MsgBox guarded by it is a startup trace
        ' that appears only if this line is changed to True.
        Dim Debug_Main As Boolean = False

        ' These globals are reset before any configuration or login code runs, so a value read
        ' later comes from this session and not from a default set elsewhere.
        Glo_MainEmpresa = ""
        Glo_MainUsuario = ""
        Glo_MainPassword = ""
        Glo_Instrucciones_Main = ""
        Glo_Primeras_Tareas = ""
        Glo_HoyCambiado = ""
        Glo_MaxCODCTR = 0
        Glo_Licencia = ""
        Glo_Usu_Ok = ""
        Glo_Sin_Internet = False
        Glo_ModoDemostracion = False
        Glo_Alumno_Practicas = "LAPTOP-EJEMPLO"
        Tablas_Prohibidas_SELECT = ""
        Campos_Prohibidos_UPDATE = ""
        Glo_FormatoPantallas = 0
        Glo_Cerrando = False
        Glo_PesoManual = False
        UltimoSegundoTecleado = System.DateTime.Now
        Num_Tareas = 0
        Ultima_Hora_Tarea = 0.0
        Ultima_Fecha_Tarea = ""
        Ultima_Tarea = ""

        If Debug_Main Then
            MsgBox("Arranque de Prinerex")
        End If

        ' Today is turned into text with the Windows short date format. A dd/MM/yyyy pattern
        ' always gives 10 characters, while a pattern such as d/M/yyyy gives 8 for a day and month
        ' of one digit each. This only warns; startup continues whatever the length.
        If Len(Trim(System.DateTime.Today)) <> 10 Then
            MsgBox("*** AVISO IMPORTANTE *** El formato de fecha que tiene Windows no es compatible con el formato esperado por Prinerex. Vaya a :" +
                vbCr + vbCr +
                "Inicio / Panel de Control / Configuración regional y de idioma / Botón Personalizar / Pestaña Fecha / Seleccione en Formato de fecha corta el patrón : dd/MM/aaaa" +
                vbCr + vbCr + "Cambie la configuración para que Prinerex funcione correctamente")
        End If

        Glo_Fpa_Minimos = ""
        Glo_NomUsu = ""
        Glo_Caja = 0
        Avisa_Error = True
        Glo_Desarrollo = False
        SqlServer = False
        Glo_Diseño = False
        Depura_Men = False
        Depura_Fic = False
        Depuracion = False
        UsaSELECTS = False
        Glo_PideImpresora = False
        Edita_Numeros_Ds_Comun = False
        Glo_linkadas = ""
        Glo_linkadas_ordenadas = ""

        ' Every path here derives from the startup folder. AppDrive is its first two characters
        ' upper-cased, so a startup path beginning "d:\..." gives "D:" and a Config_Path rooted at
        ' that drive.
        WsofysPath = Application.StartupPath
        WsofysPathOriginal = WsofysPath
        AppDrive = UCase(Mid$(WsofysPath, 1, 2))
        Config_Path = AppDrive & "\WSOFYS-7\"
        Config_Sql = False

        If Debug_Main Then
            MsgBox("Carpeta de la aplicación: " & Config_Path)
        End If

        Pantalla_Inicial = "PRINCIPAL"

        ' A startup path containing "00_FORM" in any letter case marks development mode. It forces
        ' drive C: and the fixed install folder, whatever folder the program really started from.
        If InStr(UCase(WsofysPath), "00_FORM") > 0 Then
            Glo_Desarrollo = True
            If Glo_ModoDemostracion Then
                MsgBox("***** AVISO GLO_MODODEMOSTRACION ACTIVADO *****", MsgBoxStyle.Critical)
            End If
            AppDrive = "C:"
            WsofysPath = AppDrive & "\WSOFYS-7"
            Config_Path = WsofysPath & "\"

        End If

        ' The current user's desktop folder is used both to create the launcher shortcut and to
        ' remove obsolete shortcuts further down.
        Dim AccesoAntes As String = Environment.GetFolderPath(System.Environment.SpecialFolder.DesktopDirectory)

        Dim AccesoDirecto As String

        AccesoDirecto = AccesoAntes & "\Prinerex.lnk"

        ' The shortcut is created only when absent; an existing one is left unchanged.
        If Not Existe_fic(AccesoDirecto, False) Then
            Crea_Acceso_Directo(AccesoDirecto)
        End If

        ' A missing .exe.config file is downloaded by FTP. On an internet or FTP failure, control
        ' jumps to Salida, so the DLL check that follows is not reached in that run and the
        ' executable check runs next.
        If Not (Existe_fic(WsofysPath & "\zenvavik.exe.config", False)) Then
            If Not Abre_Internet(True) Then
                MsgBox("Es necesario el archivo " & WsofysPath & "\zenvavik.exe.config" & vbCrLf & vbCrLf & "No ha podido descargarse de internet. Contacte con el servicio técnico.")
                GoTo Salida
            End If
            ConectaFtp("ftp.descargas.example", UsuWeb, PassWeb, Ok, False)
            If Not Ok Then
                MsgBox("Es necesario el archivo " & WsofysPath & "\zenvavik.exe.config" & vbCrLf & vbCrLf & "No ha podido descargarse de internet. Contacte con el servicio técnico.")
                GoTo Salida
            End If

            ' Get_Fic takes the remote file name, the local target path, the host and the remote
            ' folder. The connection is closed right after each download.
            Get_Fic("zenvavik.exe.config", WsofysPath & "\zenvavik.exe.config", "ftp.descargas.example", "/varios", NoExtraerHTTP, True)
            Desconecta()
        End If

        ' The interop DLL is looked for under AppDrive and the fixed folder, not under WsofysPath;
        ' the two coincide only when the program runs from that folder. A failed download shows a
        ' message and startup continues.
        If Not Existe_fic(AppDrive & "\WSOFYS-7\AxInterop.EpelOcx.dll", False) Then
            If Debug_Main Then
                MsgBox("Intento de descarga de: " & AppDrive & "\WSOFYS-7\AxInterop.EpelOcx.dll")
            End If
            If Not Abre_Internet(True) Then
                MsgBox("Es necesario el archivo " & AppDrive & "\AxInterop.EpelOcx.dll" & vbCrLf & vbCrLf & "No ha podido descargarse de internet. Contacte con el servicio técnico.")
            Else
                ConectaFtp("ftp.descargas.example", UsuWeb, PassWeb, Ok, False)
                If Not Ok Then
                    MsgBox("Es necesario el archivo " & AppDrive & "\AxInterop.EpelOcx.dll" & vbCrLf & vbCrLf & "No ha podido descargarse de internet. Contacte con el servicio técnico.")
                Else
                    Get_Fic("AxInterop.EpelOcx.dll", AppDrive & "\WSOFYS-7\AxInterop.EpelOcx.dll", "ftp.descargas.example", "/varios", NoExtraerHTTP, True)
                    Desconecta()
                End If
            End If
        End If
Salida:
        ' The executable follows the same pattern but uses another remote folder. An internet
        ' failure jumps to SalidaExe, while an FTP failure shows a message and falls through; both
        ' paths continue startup.
        If Not Existe_fic(AppDrive & "\WSOFYS-7\Zenvavik.EXE", False) Then

            If Not Abre_Internet(True) Then
                MsgBox("Es necesario el archivo " & AppDrive & "\Zenvavik.exe" & vbCrLf & vbCrLf & "No ha podido descargarse de internet. Contacte con el servicio técnico.")
                GoTo SalidaExe
            End If

            ConectaFtp("ftp.descargas.example", UsuWeb, PassWeb, Ok, False)
            If Not Ok Then
                MsgBox("Es necesario el archivo " & AppDrive & "\Zenvavik.exe" & vbCrLf & vbCrLf & "para poder crear automáticamente el acceso directo a Prinerex." & vbCrLf & vbCrLf & "No ha podido descargar la dll desde internet. Contacte con el servicio técnico.")
            Else
                Get_Fic("Zenvavik.exe", AppDrive & "\WSOFYS-7\Zenvavik.exe", "ftp.descargas.example", "/html/ficheros/Jalmera-10", NoExtraerHTTP, True)
                Desconecta()
            End If
        End If
SalidaExe:

        ' Mid$(WsofysPath, 4, 8) takes the eight characters just after "X:\". So only the fixed
        ' folder directly under the drive root passes; a nested path yields other characters.
        ' Outside development, any other location removes four old desktop shortcuts, tells the
        ' user to use the desktop icon, and ends the process.
        If Not Glo_Desarrollo And UCase(Mid$(WsofysPath, 4, 8)) <> "WSOFYS-7" Then

            AccesoDirecto = AccesoAntes & "\Jalmera7.lnk"
            If Existe_fic(AccesoDirecto, False) Then
                Kill(AccesoDirecto)
            End If
            AccesoDirecto = AccesoAntes & "\Braletro7.lnk"
            If Existe_fic(AccesoDirecto, False) Then
                Kill(AccesoDirecto)
            End If
            AccesoDirecto = AccesoAntes & "\Zenvavik.lnk"
            If Existe_fic(AccesoDirecto, False) Then
                Kill(AccesoDirecto)
            End If
            AccesoDirecto = AccesoAntes & "\BRALETRO7.EXE.lnk"
            If Existe_fic(AccesoDirecto, False) Then
                Kill(AccesoDirecto)
            End If
            MsgBox("Ha sido configurado en su escritorio un acceso directo a Prinerex" & vbCrLf & "Deberá ejecutar la aplicación desde el icono Prinerex de su escritorio.")
            End
        End If

        ' When Solo_Lectura reports the program folder as read-only, End stops the process at
        ' once, before the login dialog.
        If Solo_Lectura(WsofysPath, True) Then
            End
        End If

        ' The shortcut named after the executable is deleted only when one of the other two
        ' launcher shortcuts exists, so a desktop launcher always remains.
        If Existe_fic(AccesoAntes & "\Zenvavik.lnk", False) AndAlso (Existe_fic(AccesoAntes & "\Jalmera.lnk", False) Or Existe_fic(AccesoAntes & "\Prinerex.lnk", False)) Then
            Kill(AccesoAntes & "\Zenvavik.lnk")
        End If

        If Debug_Main Then
            MsgBox("Cargar config")
        End If

        ' Arguments are read only when there are at least three. Index 0 is the company, 1 the
        ' user, 2 the password, and 3 instructions kept only if they contain "FUN-". A blank
        ' argument, as judged by Nada, leaves the global at "". A user beginning with "TAREAS"
        ' sets Abrira_Config False. With one or two arguments, none are used.
        If cmdArgs.Length() >= 3 Then
            For i = 0 To UBound(cmdArgs)
                If i = 0 And Not Nada(cmdArgs(i), False) Then
                    Glo_MainEmpresa = cmdArgs(i)
                End If
                If i = 1 And Not Nada(cmdArgs(i), False) Then
                    Glo_MainUsuario = cmdArgs(i)
                    If Mid$(Glo_MainUsuario, 1, 6) = "TAREAS" Then
                        Abrira_Config = False
                    End If
                End If
                If i = 2 And Not Nada(cmdArgs(i), False) Then
                    Glo_MainPassword = cmdArgs(i)
                End If
                If i = 3 And Not Nada(cmdArgs(i), False) Then
                    If InStr(cmdArgs(i), "FUN-") > 0 Then
                        Glo_Instrucciones_Main = cmdArgs(i)
                    End If
                End If
            Next
        End If

        ' Config("*") runs after argument parsing and before the flags tested below, such as
        ' Glo_Diseño and Depura_Fic.
        Config("*")
        CorrFuenteX = 1
        CorrFuenteY = 1
        ' The font correction factors default to 1 and drop to 0.785 and 0.77 with enlarged fonts.
        ' Mi_Resolucion is called afterwards, and again wherever the factors or the screen size
        ' are reconsidered.
        If Fuentes_Ampliadas() Then
            CorrFuenteX = 0.785
            CorrFuenteY = 0.77
        End If
        Mi_Resolucion(ResolucionX, ResolucionY)

        ' Design mode is cancelled when Config("NODISEÑO") returns the same word; the same test is
        ' repeated before the design window is created.
        If Glo_Diseño Then
            If Config("NODISEÑO") = "NODISEÑO" Then
                Glo_Diseño = False
            End If
        End If

        ' This comma-separated list of screen codes is the base list; two companies append one
        ' more code each further down.
        Pantallas_Ram = "M-ART,M-CLI,M-PRO,M-MODE,U-BALPCTPV,TPV-TAC,TAC-TEC,TAC-TEC-C,U-PED-PEND,U-PED-PREP,U-GEN-CAC,U-ETI-CPC,U-ETI-DPC,U-PED-PES"

        Pantallas_Alt = ""
        Pantallas_Mod = ""
        Pantallas_Baj = ""
        Pantallas_NoBaj = ""
        ' Without file tracing, a DEPURA.TXT left in the program folder is deleted, so no stale
        ' trace remains beside the new session.
        If Depura_Fic Then
            Inicia_Depura()
        Else
            If Existe_fic(WsofysPath & "\DEPURA.TXT", False) Then
                Kill(WsofysPath & "\DEPURA.TXT")
            End If
        End If

        If Not Existe_dir(AppDrive & "\BRALETRO-10", False) Then
            MkDir(AppDrive & "\BRALETRO-10")
        End If
        Pantallas_Si = ""
        Pantallas_No = ""
        Listados_Si = ""
        Listados_No = ""
        Glo_AgenteWeb = ""
        Glo_UsuarioWeb = ""
        Glo_UltUsu = ""
        ' The form and report arrays are reset to a single slot; after the initial screen opens,
        ' the code reads Forms(1), not Forms(0).
        ReDim Forms(0)
        ReDim Rpts(0)

        ReDim RptsCondicionFija(0)
        ReDim RptsCopias(0)

        ReDim Rdls(0)

        ' El servidor de licencias es el que indica la línea LICENCIAS|servidor de CONFIG.TXT
        Dim Servidor_Licencias As String = Config("LICENCIAS|")
        ' Without a LICENCIAS| line in the configuration, a built-in server is used. Otherwise the
        ' server is the third field (index 2) of that line as split by Get_Campos. The result is
        ' packed into the pipe-separated descriptor given to Genera_Cnn.
        If Servidor_Licencias = "" Then Servidor_Licencias = "servidor-virtual.example\SQLEXPRESS2019,1433" Else Servidor_Licencias = Get_Campos(Servidor_Licencias)(2)
        Licen_ConnSql = Datos.Genera_Cnn("SQLSERVER|" & Servidor_Licencias & "|CONFIG|sa|<PASSWORD>|CONFIG SERVIDOR VIRTUAL", "")
        ' ShowDialog blocks until the login dialog closes; everything below depends on Glo_Usu
        ' having been set there.
        FR_Ini.ShowDialog()

        If Glo_Usu = "" Then
            End
        End If

        Glo_UsuCorrecto = Glo_Usu
        Depura("Fin de inicio", False)

        ' For one company and users 01 to 05, two critical messages appear when the ENTCINCAJ text
        ' preference is missing or its DEFTXT is blank. Select returns an empty array when the row
        ' is missing, so UBound is -1. Startup is not stopped.
        If Empresa("BELDERIX") Then
            If Glo_Usu = "01" Or Glo_Usu = "02" Or Glo_Usu = "03" Or Glo_Usu = "04" Or Glo_Usu = "05" Then
                Actualizar = False
                If UBound(DsTXT.Tables(0).Select("NOMTXT = 'ENTCINCAJ'")) = -1 Then
                    Actualizar = True
                ElseIf DsTXT.Tables(0).Select("NOMTXT = 'ENTCINCAJ'")(0).Item("DEFTXT") = "" Then
                    Actualizar = True
                End If
                If Actualizar Then
                    MsgBox("AVISO IMPORTANTE. No está definida la preferencia TXT.U-ETI-DPC.ENTCINCAJ.DEFTXT para la entrada a la cinta-robot", vbCritical)
                    MsgBox("Esa preferencia es necesaria para el buen funcionamiento de Jalmera en los usuarios 01,02,03,04,05", vbCritical)
                End If
            End If
        End If

        If Par("BALPC") = "DIBAL" Then
            DibalPc_Conectar()
            DibalBalPC(50, 0, 0, "", False, 0, 0, 0, 0, 0, Nothing)
        End If

        If Ancho_Pantalla = 1024 And Alto_Pantalla = 600 Then
            Mi_Resolucion(ResolucionX, ResolucionY)
        End If

        ' The COMPROBACION value of NUEVAEMP triggers a database check; the NUEVAEMP row is then
        ' deleted so the check is not repeated on the next start.
        If Par("NUEVAEMP") = "COMPROBACION" Then
            MsgBox("AVISO: Se ha recuperado una copia de seguridad. " &
                    "Se realizará una comprobación de base de datos. " &
                    "Esta operación puede durar varios minutos. No la interrumpa. Pinche ahora en Aceptar.")
            Comprobacion("S", "N", "S", "N", "N", "", 0)
        End If

        Datos.Sql("DELETE FROM PAR WHERE CODPAR = 'NUEVAEMP'", "", False, True)

        ' New company setup runs the database check unless the catalogue starts with "EMP0". It
        ' then resets the ACU counters for the listed DRNACU values, sets ANO to '1900' and
        ' RESTOTLIN to 'S', and calls Get_Par before the check.
        If Par("NUEVAEMP") = "NUEVAEMP" Then
            If Mid$(Glo_Catalogo, 1, 4) <> "EMP0" Then

                MsgBox("AVISO: Nueva empresa. " &
                       "Se realizará una comprobación de base de datos. " &
                       "Esta operación puede durar varios minutos. " &
                       "No la interrumpa. Pinche ahora en Aceptar.")
            End If
            ' A directory such as "RESUM001" (RESUM plus three numeric characters) marks a summary
            ' company, which needs a comma-separated list of the companies it summarises. A blank
            ' answer ends the program.
            If Mid$(Glo_EmpDir, 1, 5) = "RESUM" And IsNumeric(Mid$(Glo_EmpDir, 6, 3)) Then
                Respuesta = InputBox("Indique empresas de resumen para la empresa " & Glo_EmpDir, "EMPRESA " & Glo_EmpDir, "")
                If Nada(Respuesta, False) Then
                    MsgBox("Debe indicar las empresas (separadas por comas) que se resumirán en la empresa " & Glo_EmpDir)
                    End
                End If
                Matriz = Get_Campos_Coma(Respuesta)
                ' The loop reads Matriz from index 1 to UBound, leaving index 0 unread. Each name
                ' is looked up in master..sysdatabases with quotes doubled. One missing database
                ' ends the program before RESEMP is written, so the restrictions and summary views
                ' are only rebuilt for a fully valid list.
                For k = 1 To UBound(Matriz)
                    DsSQL = Datos.Sel("SELECT NAME FROM MASTER..SYSDATABASES WHERE NAME = '" & Replace(Matriz(k), "'", "''") & "'", "", "", False, False, "", "", False)
                    If DsSQL.Tables(0).Rows.Count <> 1 Then
                        MsgBox("AVISO: Error en la configuración de empresas de resumen. Empresa " & Matriz(k))
                        End
                    End If
                Next
                Datos.Sql("UPDATE EMP SET RESEMP = '" & Replace(Respuesta, "'", "''") & "' WHERE CODEMP = 1", "", False, True)
                Restricciones(False, False, "")
                Crea_Views_Resumen()
            End If
            Datos.Sql("UPDATE ACU SET NUMACU = 0 WHERE DRNACU IN (1,2,3,4,7,8,10,11,12,13,14,17,18,20,21,22,80,81,82,83,84,85)", "", False, True)
            Datos.Sql("UPDATE PAR SET VALPAR = '1900' WHERE CODPAR = 'ANO'", "", False, True)
            Datos.Sql("UPDATE PAR SET VALPAR = 'S' WHERE CODPAR = 'RESTOTLIN'", "", False, True)
            Get_Par(False)
            If Mid$(Glo_Catalogo, 1, 4) <> "EMP0" Then
                Comprobacion("S", "N", "S", "N", "N", "", 0)
            End If

            Datos.Sql("DELETE FROM PAR WHERE CODPAR = 'NUEVAEMP'", "", False, True)
            ' Both backup copy paths are emptied only when BRALETRO-COP2 contains "VACIA";
            ' otherwise both keep their values.
            Datos.Sql("UPDATE PAR SET VALPAR = '' WHERE (CODPAR = 'BRALETRO-COP2' OR CODPAR = 'BRALETRO-COP3') " &
                      "AND EXISTS (SELECT CODPAR FROM PAR WHERE CODPAR = 'BRALETRO-COP2' AND VALPAR LIKE '%VACIA%')", "", False, True)
            Datos.Sql("UPDATE PAR SET VALPAR = 'S' WHERE CODPAR = 'AVDO1CLI'", "", False, True)
            Datos.Sql("UPDATE PAR SET VALPAR = 'S' WHERE CODPAR = 'AVDO1PRO'", "", False, True)
        End If

        If Empresa("OBMETOR") And Not Empresa("OLMEDOTI") Then
            Datos.Sql("UPDATE PAR SET VALPAR = 'S' WHERE CODPAR = 'USAUPCARA'", "", False, True)
            Datos.Sql("UPDATE PAR SET VALPAR = 'U' WHERE CODPAR = 'VARUPCARA'", "", False, True)
        End If

        ' Glo_FrutasVerduras is decided in order. A list of companies sets it True, two companies
        ' force it False, and a substituted M-CAC screen or a PRIN-AGRO or PRIN-FRUT initial
        ' screen can still set it True afterwards.
        If Empresa("VACIAFR") Or Empresa("SELLENIA") Or Empresa("BELROTIX") Or Empresa("BRIVEZA") Or Empresa("LANTETRO") Or Empresa("VALDEREX") Or Empresa("SYDATO") Or Empresa("ZALRORO") Or Empresa("WELTATIA") Or Empresa("RALRELIA") Or Empresa("NORVEVIO") Or Empresa("GARMENEX") Or Empresa("RALRIVEL") Then
            Glo_FrutasVerduras = True
        End If

        If Empresa("CYRIRIO") Or Empresa("CYRIRIO2") Then
            Glo_FrutasVerduras = False
        End If

        If Sustituye_Pantalla("M-CAC") = "M-CAC-FRUT" Then
            Glo_FrutasVerduras = True
        End If

        ' On SQL Server, a data check is offered when any TR_DAC or TR_DAP trigger other than
        ' TR_DAP_AFT_COSTE is disabled, or when the CAC_RESTRICCIONES check constraint is absent.
        ' OBJECT_ID gives NULL for an absent constraint, which ISNULL turns into 1. One company
        ' and summary databases never get the offer.
        If SqlServer Then

            ActualizarCaja = False
            If Not ActualizarCaja Then
                DsSQL = Datos.Sel("SELECT NAME FROM SYSOBJECTS WHERE (NAME LIKE 'TR_DAC%' OR NAME LIKE 'TR_DAP%') AND NAME NOT IN ('TR_DAP_AFT_COSTE') AND TYPE = 'TR' AND ISNULL(OBJECTPROPERTY(id,'ExecIsTriggerDisabled'),0) <> 0", "", "", False, False, "", "", False)
                If DsSQL.Tables(0).Rows.Count > 0 Then
                    ActualizarCaja = True
                End If
            End If

            If Not ActualizarCaja Then
                DsSQL = Datos.Sel("SELECT ISNULL(OBJECT_ID('CAC_RESTRICCIONES','C'),1)", "", "", False, False, "", "", False)
                If DsSQL.Tables(0).Rows(0).Item(0) = 1 Then
                    ActualizarCaja = True
                End If
            End If

            If Empresa("ALVADEX") Then
                ActualizarCaja = False
            End If

            If ActualizarCaja And Not Glo_Resumen Then
                If vbYes = MsgBox("AVISO: Las restricciones y controles de la base de datos están desactivados." & vbCr & vbCr &
                       "Es importante activarlos para el correcto funcionamiento de la aplicación" & vbCr &
                       "*** ¿DESEA REALIZAR AHORA UNA COMPROBACIÓN DE BASE DE DATOS? ***", vbYesNo) Then
                    Comprobacion("S", "S", "S", "N", "N", "", 0)
                End If
            End If
        End If

        ' A positive COP1 runs the automatic backup at each start.
        If Valor(Par("COP1")) > 0 Then
            If Debug_Main Then
                MsgBox("Va a realizar la copia de seguridad. Parámetro COP1")
            End If
            Haz_Copia_Automatica()
        End If

        If Valor(Par("COP4")) > 0 Then
            ' Old backups are deleted only when Glo_PathSin equals BRALETRO-COP2 with "\" and its
            ' Nombre_Fichero part removed, that is, when the backup target lies in the folder
            ' Glo_PathSin names.
            If Glo_PathSin = Replace(Par("BRALETRO-COP2"), "\" & Nombre_Fichero(Par("BRALETRO-COP2")), "") Then
                If Debug_Main Then
                    MsgBox("Va a borrar las copias de seguridad antiguas. Parámetro COP4")
                End If
                Depura("Va a borrar las copias de seguridad antiguas. Parámetro COP4", False)
                Borra_Copias_Seg("", "", 0)
            End If
        End If
        ' The design window is created whenever design mode survives the NODISEÑO test, but it is
        ' shown, minimised, only outside development.
        If Glo_Diseño Then
            If Config("NODISEÑO") = "NODISEÑO" Then
                Glo_Diseño = False
            End If
            If Glo_Diseño Then
                DiseñoFrm = New Diseny
                If Not Glo_Desarrollo Then
                    DiseñoFrm.Show()
                    DiseñoFrm.WindowState = FormWindowState.Minimized
                End If
            End If
        End If

        Depura("Main. Antes de comprobar documentos bloqueados", False)
        Documentos_Bloqueados("0", Ok)
        If SqlServer Then
            Comprueba_Tareas_Criticas()
        End If

        If Empresa("DURAN") Then
            Pantallas_Ram = Pantallas_Ram + "," + "M-CFP"
        End If

        If Empresa("PELRANOR") Then
            Pantallas_Ram = Pantallas_Ram + "," + "M-TPV"
        End If

        ' BLQCLI02 is a number of days. FecHasta is today plus that number, so 3 selects
        ' receivables due up to three days ahead or earlier, whose payment method has ENVTALFPA
        ' 'S' and whose state is not 'X'. Each such client is blocked, and a note naming the
        ' document, with CDCCAR padded to seven digits, is appended to AVICLI.
        BloqueoX = Valor(Par("BLQCLI02"))
        If BloqueoX <> 0 Then
            FecHasta = CDate(Dato_Especial("!HOY", "", "", True, "", "", "", "", 0)).AddDays(BloqueoX)
            DsSQL = Datos.Sel("SELECT DOCCAR,TIPCAR,CDCCAR,NRCCAR,CLICAR,AVICLI,BLQCLI FROM CAR INNER JOIN CLI ON CLICAR = CODCLI INNER JOIN FPA ON FPACAR = CODFPA WHERE ENVTALFPA = 'S' AND ESTCAR <> 'X' AND FEVCAR <= '" & FecHasta & "'", "", "", False, False, "", "", False)
            For Each Rw1 In DsSQL.Tables(0).Rows
                Des = "#BLOQUEO AUTOMATICO RECEPCION PAGARE# Documento: " & Rw1.Item("DOCCAR") & "-" & Rw1.Item("TIPCAR") & "-" & Format(Rw1.Item("CDCCAR"), "0000000") & "-" & Rw1.Item("NRCCAR")
                If Nada(Rw1.Item("AVICLI"), False) Then
                    Rw1.Item("AVICLI") = ""
                End If
                ' The InStr test keeps a note from being added twice. The inner loop copies the
                ' grown AVICLI into every other row of the same client. So with receivables A and
                ' B of one client, B's note is appended after A's, and the second UPDATE keeps
                ' both notes.
                If InStr(Rw1.Item("AVICLI"), Des) = 0 Then
                    Rw1.Item("AVICLI") = Rw1.Item("AVICLI") & vbCrLf & Des
                    Comando = "UPDATE CLI SET BLQCLI = 'S', AVICLI = '" & Replace(CStr(Rw1.Item("AVICLI")), "'", "''") & "' WHERE CODCLI = " & Rw1.Item("CLICAR")
                    Datos.Sql(Comando, "", False, True)
                    For Each Rw2 As DataRow In DsSQL.Tables(0).Rows
                        If Rw2.Item("CLICAR").Equals(Rw1.Item("CLICAR")) Then
                            Rw2.Item("AVICLI") = Rw1.Item("AVICLI")
                        End If
                    Next
                End If
            Next
        End If

        Depura("Fin de programa inicio y comprobaciones iniciales", False)

        ' The update reminder is skipped for TAREAS users, for one company, when BRALETRO-ACT is
        ' "N", or when the executable's modification date is unknown. At 30 or more days since
        ' that date, the about screen opens after the message.
        UltModif = Ultima_Modif(WsofysPath & "\Zenvavik.EXE")
        If IsDate(UltModif) And Par("BRALETRO-ACT") <> "N" And Mid$(Glo_Usu, 1, 6) <> "TAREAS" Then
            Actualizar = True
            If Empresa("IXBERIX") Then
                Actualizar = False
            End If
            If Actualizar Then
                NVeces = DateDiff(DateInterval.Day, CDate(UltModif), System.DateTime.Today)
                If NVeces >= 30 Then
                    MsgBox("Hace más de " & NVeces & " días que no se actualiza Jalmera." & Chr(13) & Chr(13) &
                           "La fecha actual de su programa es de : " & UltModif & Chr(13) & Chr(13) &
                           "Se abrirá ahora la pantalla de descargas que está accesible desde el menú en el botón 'Acerca de'" & Chr(13) & Chr(13) &
                           "Si tiene contratado el mantenimiento de su aplicación puede realizar la actualización del programa sencilla o completa (ayuda y listados) regularmente." & Chr(13) & Chr(13) &
                           "La actualización de Jalmera le permite estar al día de las novedades y mejoras que se van incorporando." & Chr(13) & Chr(13) & vbNullString, MsgBoxStyle.Critical)
                    Comm_Pantalla = "U-ACERCADE"
                    Abre_Form(Comm_Pantalla, True, True)
                End If
            End If
        End If

        ' The VAT warning appears when no parameter matched by the IV* filter from Construct holds
        ' '21'; TAREAS users never see it.
        If formato(System.DateTime.Today, "yyyymmdd", 0) > "20120831" And Mid$(Glo_Usu, 1, 6) <> "TAREAS" Then
            DsSQL = Datos.Sel("SELECT TOP 1 CODPAR FROM PAR WHERE VALPAR = '21' " & Construct("IV*", "CODPAR", "A", False), "", "", False, False, "", "", False)
            If DsSQL.Tables(0).Rows.Count = 0 Then
                MsgBox("AVISO: No tiene configurado el nuevo tipo de IVA del 21% en los 3 primeros parámetros de IVA." & Chr(13) &
                        Chr(13) & "Siga las indicaciones que habrá recibido por email." & Chr(13) &
                        "Para cualquier duda o consulta póngase en contacto con Braletro Informática." & Chr(13) &
                        Chr(13) & "Si no dispone de la versión actualizada y no tiene contratado el servicio de mantenimiento" & Chr(13) &
                        "consulte los precios de la actualización de Prinerex para contemplar todos los tipos de IVA vigentes." & Chr(13) _
                        , MsgBoxStyle.Critical, "Configuración IVA " & Glo_Catalogo)
            End If
        End If

        ' The initial screen can be replaced by Sustituye_Pantalla, and the chosen code switches
        ' on sizes, TPV sizes or the fruit and vegetable mode.
        Comm_Pantalla = Sustituye_Pantalla(Pantalla_Inicial)
        Pantalla_Inicial = Comm_Pantalla
        If Empresa("MARCHAS") Then
            Carga_NumerosWav()
        End If

        If Pantalla_Inicial = "PRIN-TALL" Then
            Glo_Tallas = True
        End If
        If Pantalla_Inicial = "PRIN-TPVTC" Then
            Glo_TallasTPV = True
        End If
        If Pantalla_Inicial = "PRIN-AGRO" Or Pantalla_Inicial = "PRIN-FRUT" Then
            Glo_FrutasVerduras = True
        End If

        ' For one company, client tax ids that contain a dot or are empty are rebuilt from the
        ' client code padded to five digits. For example, code 42 gives Right("0000042", 5) =
        ' "00042" before Nif is applied; each row is saved through Datos.Graba.
        If Empresa("XALOC") Then
            DsSQL = Datos.Sel("SELECT CODCLI, CIFCLI FROM CLI WHERE CIFCLI LIKE '%.%' OR ISNULL(CIFCLI,'') = ''", "", "", False, False, "", "", False)
            For Each Rw1 In DsSQL.Tables(0).Rows
                Rw1.Item("CIFCLI") = Nif(Right("00000" & Rw1.Item("CODCLI"), 5))
                Datos.Graba("CLI", Rw1, "S", "", False, "", "", "", "", "")
            Next
        End If

        ' Expiry dates are enabled only when lots are enabled and at least one of eight visibility
        ' preferences exists for the CA2 fields of the M-CFC screen; Select returns an empty
        ' array, UBound -1, for each one missing.
        Glo_Lotes = False
        Glo_Caducidades = False
        If Par("LOT") = "S" Then
            Glo_Lotes = True
            If UBound(DsCFGPRE.Tables(0).Select("CLACFGPRE = 'LBL.M-CFC.CA2DFC.VISLBL'")) <> -1 Or
                    UBound(DsCFGPRE.Tables(0).Select("CLACFGPRE = 'TXT.M-CFC.CA2DFC.VISTXT'")) <> -1 Or
                    UBound(DsCFGPRE.Tables(0).Select("CLACFGPRE = 'LBL.M-CFC.CA2DAC.VISLBL'")) <> -1 Or
                    UBound(DsCFGPRE.Tables(0).Select("CLACFGPRE = 'TXT.M-CFC.CA2DAC.VISTXT'")) <> -1 Or
                    UBound(DsCFGPRE.Tables(0).Select("CLACFGPRE = 'LBL.M-CFC.CA2DFP.VISLBL'")) <> -1 Or
                    UBound(DsCFGPRE.Tables(0).Select("CLACFGPRE = 'TXT.M-CFC.CA2DFP.VISTXT'")) <> -1 Or
                    UBound(DsCFGPRE.Tables(0).Select("CLACFGPRE = 'LBL.M-CFC.CA2DAP.VISLBL'")) <> -1 Or
                    UBound(DsCFGPRE.Tables(0).Select("CLACFGPRE = 'TXT.M-CFC.CA2DAP.VISTXT'")) <> -1 Then
                Glo_Caducidades = True
            End If
        End If

        ' A "?" in either RESCORRX or RESCORRY prompts for both factors. Otherwise both must be
        ' non-blank, and each is taken only within 0.5 to 2; for instance, 1.2 is accepted, while
        ' 2.5 shows a message and keeps the factor set earlier. Mi_Resolucion is rerun in every
        ' branch.
        If Par("RESCORRX") = "?" Or Par("RESCORRY") = "?" Then
            CorrFuenteX = InputBox("CORRECCIÓN X", "CORRECCIÓN X", CorrFuenteX)
            CorrFuenteY = InputBox("CORRECCIÓN Y", "CORRECCIÓN Y", CorrFuenteY)
            Mi_Resolucion(ResolucionX, ResolucionY)
        Else
            If Not Nada(Par("RESCORRX"), False) And Not Nada(Par("RESCORRY"), False) Then
                If Valor(Par("RESCORRX")) >= 0.5 And Valor(Par("RESCORRX")) <= 2 Then
                    CorrFuenteX = Par("RESCORRX")
                Else
                    MsgBox("Valor del parámetro RESCORRX " & Par("RESCORRX") & " incorrecto")
                End If
                If Valor(Par("RESCORRY")) >= 0.5 And Valor(Par("RESCORRY")) <= 2 Then
                    CorrFuenteY = Par("RESCORRY")
                Else
                    MsgBox("Valor del parámetro RESCORRY " & Par("RESCORRY") & " incorrecto")
                End If
            End If
            Mi_Resolucion(ResolucionX, ResolucionY)
        End If

        ' The initial screen is opened first, so Forms(1) exists when its ACC-INICIO actions run.
        Abre_Form(Comm_Pantalla, False, False)

        Forms(1).Panta.Procesa_Acciones(Acc_CfgPre("ACC-INICIO"))
        ' Instructions passed as the fourth argument run on the same screen, after which End stops
        ' the process without entering the message loop.
        If InStr(Glo_Instrucciones_Main, "FUN-") > 0 Then
            Forms(1).Panta.Procesa_Acciones(Glo_Instrucciones_Main)
            End
        End If

        ' Application.Run with no form keeps the message loop alive until Application.Exit or
        ' ExitThread is called, so closing the initial screen alone does not end the process.
        Application.Run()

    End Sub

End Module
