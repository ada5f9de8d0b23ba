' Loads the session's configuration and user preferences into module-level state. On a first load
' it reads column sizes from the SQL Server catalog, or checks the local MDB's CFGGEN row to
' decide whether a SQL Server catalog is configured and builds the connection string from it. Next
' it checks the licence and user, reads the CFGPRE preference rows and settles the USATIPO1 flag.
' It then finds the configuration tables (CONFIGCLI on the server, or CONFIG.MDB, downloaded if
' unreadable) and reads their column structure. Finally it builds the key tables and applies
' preferences screen by screen. SqlServer and Siempre_Abierta are switched to MDB mode while
' CONFIG.MDB is read, and restored at the end or before any early Exit Sub.
Partial Module Comun_Publico
    Public Sub Carga_Cfg(ByVal Inicializa As Boolean, ByRef Todo_Ok As Boolean)
        Dim Arr_Linea() As String, Linea As String
        Dim DsCampos As DataSet, DsLocal As DataSet
        Dim Fila_Clave As Short
        Dim rowCfgPre As DataRow
        Dim Clave As String
        Dim Campos() As String, Tabla_Clave As DataTable
        Dim I As Short, J As Short
        Dim Ok_Version As Boolean
        Dim Sufijo As String, Hay_Licencia As Boolean
        Dim CopySql As Boolean, SiempreAbieraSql As Boolean, Reintento As Boolean

        Dim Consulta As String
        Dim Clave_Pan As String

        ' Reset on every call so that preference rows from an earlier load are never applied
        ' again; when conversion is pending it stays empty and the preference loops are skipped.
        DsCFGPRE = New DataSet

        Todo_Ok = True
        ' Any open connection is closed first, because the code below may point the shared
        ' connection at a different database.
        If Usa_Conexion Then
            Conexion_Cierra(True)
        End If

        If Inicializa Then
            If SqlServer Then
                ' Repeats the catalog query until it returns a table; answering No ends the whole
                ' application.
                Do
                    ' One row per upper-cased column name holding the largest length found in any
                    ' user table or view, with text and ntext columns reported as 9999; one view
                    ' is left out of the scan.
                    Consulta = "SELECT UPPER(SYSCOLUMNS.NAME) AS NOMTXT, MAX(CASE WHEN TYPE_NAME(SYSCOLUMNS.XTYPE) = 'ntext' OR TYPE_NAME(SYSCOLUMNS.XTYPE) = 'text' THEN 9999 ELSE LENGTH END) AS LONG FROM SYSOBJECTS INNER JOIN SYSCOLUMNS ON SYSOBJECTS.[ID] = SYSCOLUMNS.[ID] WHERE SYSOBJECTS.[TYPE] IN ('U','V')  AND SYSOBJECTS.NAME <> 'VI_DPC_PENDPREP' GROUP BY UPPER(SYSCOLUMNS.NAME) ORDER BY UPPER(SYSCOLUMNS.NAME)"
                    DsTAM = Sel(Consulta)
                    If DsTAM.Tables.Count = 0 Then
                        If MsgBox("¿Error en la conexión (" & Glo_Dns & ") " & Glo_Catalogo & ". Desea reintentar?", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then

                        Else
                            End
                        End If
                    Else
                        Exit Do
                    End If
                Loop
                ' Expects a CODALM column in the result, since the first match is indexed
                ' directly; a stored length of "10" turns on the ALMACENALFA access flag.
                If DsTAM.Tables(0).Select("NOMTXT='CODALM'")(0)(1) = "10" Then
                    Accesos_Varios += "ALMACENALFA=1"
                End If
                Consulta = "SELECT '' AS SEL, '' AS VAL"
                ' Seeds DsSELECTS with a single row whose two columns are named SEL and VAL.
                DsSELECTS = Sel(Consulta)
            End If
            ' Cfg and Clv are created only on a first load; later calls keep adding to the
            ' existing ones.
            Cfg = New DataSet
            Clv = New DataSet

        End If
        If Depura_Men Then
            MsgBox("Cargados SYSCOLUMNS")
        End If

        ' Size handling (Glo_Tallas) is switched on for company directories with a given
        ' three-letter prefix or for several specific company codes; nothing here switches it off
        ' again.
        If Mid(Glo_EmpDir, 1, 3) = "TYC" Or Empresa("GALNOTIA") Or Empresa("RENVEDOR") Or Empresa("WELLAVIK") Then
            Glo_Tallas = True
        End If

        ' The marker file starts the conversion run: it opens the local MDB, calls Open_Version,
        ' deletes the marker and ends the application in both branches, so nothing after this
        ' block runs in that case.
        If Existe_fic(Glo_Path & "INICIA7.TXT") Then
            MsgBox("******************************************************" & vbCr &
                 "  PROCESO DE CONVERSIÓN A VERSIÓN 7 " & vbCr &
                 "******************************************************" & vbCr & "A V I S O    I M P O R T A N T E " & vbCr &
                 "Al finalizar la conversión vaya a la " & vbCr & "versión 6 y pulse el botón de conversión de datos" & vbCr &
                 "******************************************************")
            Iniciando7 = True
            Depura("Ha encontrado el INICIA7.TXT. Actualizando de v.6 a v.7")
            Conecta(Genera_Cnn("BRALETRO.MDB"))
            Conexion_Abre(False)
            Siempre_Abierta = True
            Usa_Conexion = True
            Open_Version(Ok_Version)
            ' Open_Version reports False when the VERSION table already exists, which is taken to
            ' mean that the conversion was done before.
            If Ok_Version Then
                MsgBox("1.Vuelva a entrar en la aplicación para continuar el proceso de conversión")
                Kill(Glo_Path & "INICIA7.TXT")
                End
            Else
                MsgBox("AVISO. Ya existe la tabla VERSION. Posiblemente ya se haya hecho la conversión" & vbCr & "El fichero INICIA7.TXT se eliminará")
                Kill(Glo_Path & "INICIA7.TXT")
                End
            End If


        End If

        ' Runs only on a first load that is not a conversion and not yet known to be SQL Server;
        ' the active CFGGEN row of the local MDB decides which engine is used.
        If Inicializa And Not Iniciando7 And Not SqlServer Then
            Depura("Va a averiguar si es una conexión SQL Server")

            Consulta = "SELECT * FROM CFGGEN WHERE ACTCFGGEN = 'S'"
            DsLocal = Sel(Consulta, , Genera_Cnn("BRALETRO.MDB"))
            ' If the read failed and returned no table, indexing Tables(0) raises error 9, which
            ' marks the database as still needing conversion instead of stopping the load.
            On Error Resume Next
            DsLocal.Tables(0).TableName = "CFGGEN"
            If Err.Number = 9 Then
                Iniciando7 = True
            End If
            On Error GoTo 0
            If Not Iniciando7 Then
                ' Cfg already exists here because this branch needs Inicializa, which created it
                ' above.
                Cfg.Tables.Add(DsLocal.Tables(0).Copy)
                SqlDatos = ""


                ' A CFGGEN row with a catalog means SQL Server, no row means the MDB is kept, and
                ' a row with an empty catalog ends the application.
                If Cfg.Tables("CFGGEN").Rows.Count > 0 Then


                    If Not Nada(Cfg.Tables("CFGGEN").Rows(0)("CATCFGGEN")) Then
                        Glo_Dns = Cadena(Cfg.Tables("CFGGEN").Rows(0)("DNSCFGGEN"))
                        Glo_Catalogo = UCase(Cadena(Cfg.Tables("CFGGEN").Rows(0)("CATCFGGEN")))
                        Glo_SqlPass = Cadena(Cfg.Tables("CFGGEN").Rows(0)("PASCFGGEN"))
                        Glo_SqlUser = Cadena(Cfg.Tables("CFGGEN").Rows(0)("USUCFGGEN"))
                        ' Builds an ADO.NET style string; User ID and Password are added only when
                        ' non-empty, so with server SRV, catalog EMP1 and no user the result is
                        ' "Data Source=SRV;Initial Catalog=EMP1;Workstation ID=" plus the user
                        ' name.
                        SqlDatos = SqlDatos &
                            "Data Source=" & Glo_Dns & ";"
                        SqlDatos = SqlDatos &
                            "Initial Catalog=" & Glo_Catalogo & ";"
                        If Glo_SqlUser <> "" Then
                            SqlDatos = SqlDatos &
                            "User ID=" & Glo_SqlUser & ";"
                        End If
                        If Glo_SqlPass <> "" Then
                            SqlDatos = SqlDatos &
                            "Password=" & Glo_SqlPass & ";"
                        End If

                        SqlDatos = SqlDatos &
                            "Workstation ID=" & Glo_Usu

                        SqlServer = True
                        Max_Tallas = 20
                        Max_Colores = 60
                        ' The descriptor file is written only when it is missing, so the
                        ' pipe-separated line with server, catalog and the password from
                        ' Mod_Catalogo_Usuario_Password is produced at most once per installation.
                        If Not Existe_fic(Glo_Path & "SOFYSSQL.TXT") Then
                            Dim Fichero As String
                            Fichero = "SQLSERVER|" & Glo_Dns & "|" & Glo_Catalogo & "|sa|" & Mod_Catalogo_Usuario_Password(Glo_Catalogo, Glo_SqlPass)

                            FileOpen(1, Glo_Path & "SOFYSSQL.TXT", OpenMode.Output)
                            PrintLine(1, Fichero)
                            FileClose(1)
                            Dim Dstablas As DataTable
                            Dstablas = Get_Tablas(Glo_Path & "BRALETRO.MDB")
                            ' BRALETRO.MDB is deleted only when it holds fewer than 20 tables.
                            If Dstablas.Rows.Count < 20 Then Kill(Glo_Path & "BRALETRO.MDB")
                        End If
                    Else
                        MsgBox("AVISO: Base de datos (catálogo sqlserver) incorrecto")
                        End
                    End If
                Else
                    SqlServer = False
                    Max_Tallas = 20
                    Max_Colores = 60
                End If
            End If
            ' SQL Server connections are opened per use (Siempre_Abierta False), while an MDB
            ' connection is kept open; Graba_Odbc runs before the connection is opened.
            Conecta(Genera_Cnn)
            If SqlServer Then Siempre_Abierta = False Else Siempre_Abierta = True
            Graba_Odbc()
            Conexion_Abre()
        End If

        Check_Licen(Pantalla_Inicial)
        ' And binds tighter than Or, so any one of the FONT, FONP or special "01" checks selects
        ' PRIN-FONT on its own.
        If Mid(Glo_EmpDir, 1, 5) = "JALTEDOR" And Not (Glo_Desarrollo And Glo_EmpDir = "SUALFONT") Or Cat_Prg_Tipo() = "FONT" Or Cat_Prg_Tipo() = "FONP" Or Cat_Prg_Especial() = "01" Then
            Pantalla_Inicial = "PRIN-FONT"
        End If
        ' Assigned after the PRIN-FONT test, so ASDE takes precedence when both apply.
        If Glo_EmpDir = "ASDE" Or Cat_Prg_Tipo() = "ASDE" Then Pantalla_Inicial = "PRIN-ASDE"

        Depura("Va a cargar las preferencias del usuario " & Glo_Usu)
        Glo_Resumen = False
        If SqlServer Then
            ' A user rejected by Usuario_Sql_Ok first triggers the server migration check, which
            ' ends the application when it returns True.
            If Not Usuario_Sql_Ok() Then
                If Comprueba_Migracion_Nuevo_Servidor() Then End
                ' Inside this branch SqlServer is already True, so the test reduces to not being
                ' in development or having the FALLA company code; developers otherwise continue
                ' past a rejected user.
                If Not Glo_Desarrollo And SqlServer Or Empresa("FALLA") Then ' 2021071
                    MsgBox("Usuario no autorizado")
                    Todo_Ok = False
                    Exit Sub
                End If
            End If

            ' Glo_Resumen becomes True only when company 1 has a non-empty RESEMP; a failed query
            ' leaves it False.
            If Empresa("RESUM") Then
                DsCampos = Sel("SELECT RESEMP FROM EMP WHERE CODEMP = 1")
                If DsCampos.Tables.Count = 0 Then
                    Glo_Resumen = False
                Else
                    If Not Nada(Sel("SELECT RESEMP FROM EMP WHERE CODEMP = 1").Tables(0).Rows(0)(0)) Then
                        Glo_Resumen = True
                    End If
                End If
            End If
        Else
            ' Without SQL Server, administrator rights come only from the user name ADMIN.
            If Glo_Usu = "ADMIN" Then Glo_EsAdmin = True
        End If

        If Glo_SqlUser = "userexterno" Then
            ' Marks CAS as forbidden for this user, which further down also forces USATIPO1=N
            ' without querying CAS.
            Tablas_Prohibidas_SELECT = ",CAS,"
        End If

        If Empresa("LORDATEC") Then
            If Glo_Usu = "OPERADOR1" Then
                ' Replace removes every occurrence of the text in the screen list, including
                ' inside longer codes that contain it.
                Pantallas_Ram = Replace(Pantallas_Ram, ",U-PED-PES", "")
            End If
        End If
        If Empresa("DRARETO") Then
            Pantallas_Ram = Replace(Pantallas_Ram, "M-ART", "")
        End If


        If Not Nada(Glo_Gru) Then
            ' Single quotes are doubled so that the group stays inside the SQL literal; group
            ' O'NEIL becomes 'O''NEIL'.
            Sufijo = "USUCFGPRE = '" & Replace(Glo_Gru, "'", "''") & "' OR "
        Else
            Sufijo = ""
        End If
        If Not Iniciando7 Then
            ' Reads preferences for the user, the user's group and XTODOS, limited to the listed
            ' key prefixes; the descending sort on USUCFGPRE fixes the order in which the rows
            ' reach Carga_Cfg_Fila below, and the underscore in a LIKE pattern matches any single
            ' character.
            Consulta = "SELECT USUCFGPRE,VALCFGPRE,CLACFGPRE,AOSCFGPRE,REECFGPRE FROM CFGPRE WHERE (" & Sufijo & " USUCFGPRE = 'XTODOS' OR USUCFGPRE = '" & Replace(Glo_Usu, "'", "''") & "') AND (CLACFGPRE LIKE 'INICIO%' OR " &
                  " CLACFGPRE LIKE 'ACC-%' OR " &
                  " CLACFGPRE LIKE 'FRM%' OR " &
                  " CLACFGPRE LIKE 'TXT%' OR " &
                  " CLACFGPRE LIKE 'LBL%' OR " &
                  " CLACFGPRE LIKE 'BOT%' OR " &
                  " CLACFGPRE LIKE 'NBOT%' OR " &
                  " CLACFGPRE LIKE 'NLBL%' OR " &
                  " CLACFGPRE LIKE 'NTXT%' OR " &
                  " CLACFGPRE LIKE 'LIS%' OR " &
                  " CLACFGPRE LIKE 'BRALETRO_%' OR " &
                  " CLACFGPRE LIKE 'CUA%' OR " &
                  " CLACFGPRE LIKE 'GRA%') " &
                  "ORDER BY USUCFGPRE DESC"
            DsCFGPRE = Sel(Consulta)
            ' If the filtered query fails, every CFGPRE row is loaded instead, with no user or key
            ' filter.
            If DsCFGPRE.Tables.Count = 0 Then
                DsCFGPRE = Sel("SELECT * FROM CFGPRE")
            End If
            If InStr(Tablas_Prohibidas_SELECT, ",CAS,") Then
                Accesos_Varios += "|USATIPO1=N"
            End If

            ' USATIPO1 is decided only if no earlier step set it: N is appended only when none of
            ' the seven document tables has a row of type '1'; otherwise the check below appends
            ' S.
            If InStr(Accesos_Varios, "USATIPO1") = 0 Then
                'se mira si hay algún documento de facturación con tipo 1 Compras+Ventas, si no lo hay USATIPO1= NO
                If Sel("SELECT TOP 1 DOCCFC FROM CFC WHERE TIPCFC = '1'").Tables(0).Rows.Count = 0 Then
                    If Sel("SELECT TOP 1 DOCCAC FROM CAC WHERE TIPCAC = '1'").Tables(0).Rows.Count = 0 Then
                        If Sel("SELECT TOP 1 DOCCPC FROM CPC WHERE TIPCPC = '1'").Tables(0).Rows.Count = 0 Then
                            If Sel("SELECT TOP 1 ASICAS FROM CAS WHERE TIPCAS = '1'").Tables(0).Rows.Count = 0 Then
                                If Sel("SELECT TOP 1 TIPCDCTC FROM CDCTC WHERE TIPCDCTC = '1'").Tables(0).Rows.Count = 0 Then
                                    If Sel("SELECT TOP 1 TIPCAR FROM CAR WHERE TIPCAR = '1'").Tables(0).Rows.Count = 0 Then
                                        If Sel("SELECT TOP 1 TIPCRC FROM CRC WHERE TIPCRC = '1'").Tables(0).Rows.Count = 0 Then
                                            Accesos_Varios += "|USATIPO1=N"
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If
            If InStr(Accesos_Varios, "USATIPO1") = 0 Then
                Accesos_Varios += "|USATIPO1=S"
            End If
        End If
        ' Fila_Clave is used here as a flag: -1 records that the CONFIGCLI backup was already
        ' requested, so the jump back to Lee_config downloads it at most once.
        Fila_Clave = 0
Lee_config:
        ' Locates the configuration tables on the SQL Server unless they are already known to be
        ' there or the MDB is forced.
        If SqlServer And Not Config_Sql And Not Fuerza_Config_Mdb Then

            ' For this one server name the lookup is skipped, leaving Config_Sql unchanged.
            If UCase(Glo_Dns) = UCase("servidorvirtual.example\sqlexpress2017,1460") Then
                GoTo Fin_SqlServer
            End If
            ' Config may already set Config_Sql; only when it does not is sys.databases probed for
            ' CONFIGCLI.
            Config("|CONFIG")
            If Not Config_Sql Then
                Consulta = "SELECT NAME FROM SYS.DATABASES WHERE NAME = 'CONFIGCLI'"
                DsLocal = Sel(Consulta)
                ' Three outcomes: the probe fails, CONFIGCLI is missing (a backup is fetched once,
                ' then the fallback is used), or it exists and its TXT table is counted.
                If DsLocal.Tables.Count = 0 Then
                    MsgBox("Error al acceder a SYS.DATABASES o el usuario " & Glo_SqlUser & " no tiene permisos" &
                    vbCrLf & vbCrLf & "Servidor: " & Glo_Dns & vbCrLf & vbCrLf & "Se usará CONFIGCLI del servidor virtual Braletro", vbCritical)
                    Usa_CONFIGCLI_ServidorVirtual()
                    GoTo Fin_SqlServer
                ElseIf DsLocal.Tables(0).Rows.Count = 0 Then
                    If Fila_Clave <> -1 Then
                        MsgBox("La base de datos CONFIGCLI no existe en el servidor. Se intententará descargar el .bak desde Internet" &
                    vbCrLf & vbCrLf & "NO INTERRUMPA EL PROCESO. PUEDE TARDAR.", vbCritical)
                        Carga_Config_bak(-1)
                        Fila_Clave = -1
                        GoTo Lee_config
                    End If
                    MsgBox("La base de datos CONFIGCLI no existe en el servidor o el usuario " & Glo_SqlUser & " no tiene permisos" &
                    vbCrLf & vbCrLf & "Servidor: " & Glo_Dns & vbCrLf & vbCrLf & "Se usará CONFIGCLI del servidor virtual Braletro", vbCritical)
                    Usa_CONFIGCLI_ServidorVirtual()

                    GoTo Fin_SqlServer
                Else
                    ' CONFIGCLI..TXT
                    Consulta = "SELECT COUNT(*) FROM CONFIGCLI..TXT"
                    DsLocal = Sel(Consulta)
                    If Not DsLocal.Tables.Count = 0 Then
                        ' More than 1000 TXT rows counts as a usable CONFIGCLI; with 1000 or fewer
                        ' none of these branches applies, Config_Sql stays False and CONFIG.MDB is
                        ' read.
                        If DsLocal.Tables(0).Rows(0)(0) > 1000 Then
                            ' existe
                            Config_Sql = True
                            ' Same server and credentials as the data connection, pointed at the
                            ' CONFIGCLI catalog.
                            Config_ConnSql = Genera_Cnn("SQLSERVER|" & Glo_Dns & "|CONFIGCLI|" & Glo_SqlUser & "|" & Glo_SqlPass & "|CONFIGCLI LOCAL", "")
                            Glo_Dns_Config = Glo_Dns
                            GoTo Fin_SqlServer
                        End If
                    Else
                        MsgBox("El usuario " & Glo_SqlUser & " no pudo acceder a CONFIGCLI " & vbCrLf & vbCrLf & _
                               "Servidor: " & Glo_Dns & vbCrLf & vbCrLf & _
                               "Se usará CONFIGCLI del servidor virtual Braletro", vbCritical)
                        Usa_CONFIGCLI_ServidorVirtual()
                        GoTo Fin_SqlServer
                    End If
                End If
            End If
        End If


Fin_SqlServer:

        ' When the configuration is not on the server, the engine globals are saved and forced to
        ' MDB mode so that Sel reads CONFIG.MDB; every exit below restores the saved values.
        If Not Config_Sql Then
            SiempreAbieraSql = Siempre_Abierta
            CopySql = SqlServer
            SqlServer = False
            Siempre_Abierta = True

            If Not Conexion_Siempre_Config Then
                Conexion_Cierra()
                ' Aunque sea conexión SqlServer, las config_tablas se siguen levantando desde mdb.
                Conecta(Genera_Cnn(Config_Path & "CONFIG.MDB", "S"))
            End If
            Conexion_Abre(True)

        End If
        ' J counts CONFIG.MDB downloads, allowing only one per call.
        J = 0
Lee_Ficheros_Config:
        ' Reintento is True when the previous pass failed without a download, so the user decides.
        If Reintento Then
            If MsgBox("Error al leer las tablas de configuración. ¿Desea reintentar?", MsgBoxStyle.YesNo) = MsgBoxResult.No Then
                If Not Config_Sql Then
                    Siempre_Abierta = SiempreAbieraSql
                    SqlServer = CopySql
                End If
                Todo_Ok = False
                Exit Sub
            End If
        End If
        ' Set before the reads so that any failed read makes the next pass ask the user first.
        Reintento = True
        ' Cleared so that an "ERROR CONFIG" seen below can only come from the FRM read.
        Comm_Par5 = ""
        ' WHERE 1=0 returns no rows, so only the column structure of FRM is fetched; the next
        ' reads follow the same pattern.
        Consulta = "SELECT NOMFRM, TITFRM, FICFRM, FI1FRM, FI2FRM, POXFRM, POYFRM, TAXFRM, TAYFRM, TABFRM, TAAFRM, PTXFRM, PTYFRM, TTXFRM, TTYFRM, " & _
                      "ESTFRM, TIPFRM, T00FRM, T01FRM, T02FRM, T03FRM, T04FRM, T05FRM, T06FRM, T07FRM, T08FRM, T09FRM, T10FRM, T11FRM, T12FRM, T13FRM, " & _
                      "T14FRM, T15FRM, T16FRM, T17FRM, T18FRM, T19FRM, T20FRM, AIAFRM, AFAFRM, AIMFRM, AFMFRM, AIBFRM, AFBFRM, IMAFRM, LISFRM, " & _
                      "TALFRM, PLXFRM, PLYFRM, TLXFRM, TLYFRM, SELFRM, CONFRM, CFOFRM, TSEFRM, NSEFRM, POSFRM, FOCFRM, PASFRM, DATFRM, TECFRM, " & _
                      "ABRFRM, ACIFRM, AAGFRM, ADGFRM, FSEFRM, FOAFRM, FOMFRM, ACLFRM, CORFRM, ACVFRM, FOBFRM, ATAFRM, PA1FRM, PA2FRM, AVIFRM, " & _
                      "COLFRM, COFFRM, CLLFRM, CFLFRM, CLSFRM, CFSFRM, FNOFRM, FTIFRM, FTAFRM, AACFRM, AATFRM, SEUFRM, CLTFRM, CFTFRM " & _
                      "FROM FRM WHERE 1=0"

        DsFRM = Sel(Consulta, , Config_ConnSql)
        ' Only the first "ERROR CONFIG" starts a download: the file is fetched by FTP, a log
        ' naming the company directory and machine is written and uploaded, and the reads restart
        ' without asking.
        If DsFRM.Tables.Count = 0 And Comm_Par5 = "ERROR CONFIG" Then
            If J = 0 Then
                MsgBox("Error al abrir el fichero C:\WSOFYS-7\CONFIG.MDB" & vbCrLf & vbCrLf &
                    "Se descargará ahora de la web. Pinche Aceptar." & vbCrLf & vbCrLf &
                    "Puede tardar unos minutos" & vbCrLf & vbCrLf &
                    "NO INTERRUMPA EL PROCESO", vbCritical)
                Conexion_Cierra()
                'Carga Config desde internet
                If Not Abre_Internet(True) Then
                    If Not Config_Sql Then
                        Siempre_Abierta = SiempreAbieraSql
                        SqlServer = CopySql
                    End If
                    Todo_Ok = False
                    Exit Sub
                End If
                ConectaFtp("ftp.proveedor.example", UsuWeb, PassWeb)
                Get_Fic("config.mdb", AppDrive & "\WSOFYS-7\CONFIG.MDB", "ftp.proveedor.example", "/wsofys-7", Hay_Licencia)
                Dim Fichero As String
                ' Named from the current date, the time to the millisecond and the company
                ' directory, so each download writes a new log file.
                Fichero = formato(Date.Today, "yyyymmdd") & "_" & Format(Date.Now, "HHmmssfff") & "_" & Glo_EmpDir & "_config.TXT"
                FileOpen(1, WsofysPath & "\" & Fichero, OpenMode.Output)
                PrintLine(1, Format(DateTime.Now, "dd/MM/yyyy HH:mm") & " Descarga del CONFIG.MDB erróneo automática")
                PrintLine(1, "Desde PC:" & Environment.MachineName)
                PrintLine(1, "")
                FileClose(1)
                Put_Fic(WsofysPath & "\" & Fichero, Fichero, "ftp.proveedor.example", "/activacionauto", Hay_Licencia, True)
                J += 1
                ' The pass after a download retries without the question.
                Reintento = False
                Conexion_Abre(True)
                GoTo Lee_Ficheros_Config
            End If
        End If


        ' Any failed read jumps back and repeats every read once the user agrees to retry.
        If DsFRM.Tables.Count = 0 Then
            GoTo Lee_Ficheros_Config
        End If
        Consulta = "SELECT FRMTXT, NOMTXT, TABTXT, ORDTXT, TXTTXT, POXTXT, POYTXT, TAXTXT, TAYTXT, MAXTXT, " &
               "TIPTXT, FORTXT, CARTXT, VISTXT, DEFTXT, EN1TXT, EN2TXT, EN3TXT, EN4TXT, CALTXT, MIVTXT, " &
               "MAVTXT, OPTTXT, OBLTXT, ACTTXT, BORTXT, FNOTXT, FTATXT, FTITXT, WI1TXT, WI2TXT, ACATXT, " &
               "ACMTXT, ACETXT, ACDTXT, LISTXT, COLTXT, CLETXT, COFTXT, CLDTXT, CFDTXT, ANTTXT, " &
               "SIGTXT, REPTXT, BUSTXT, CONTXT, ORTTXT FROM TXT WHERE 1=0"

        ' Each remaining read restarts all reads from FRM on failure, so the DataSets are only
        ' used once every read has succeeded in the same pass.
        DsTXT = Sel(Consulta, , Config_ConnSql)
        If DsTXT.Tables.Count = 0 Then
            GoTo Lee_Ficheros_Config
        End If
        Consulta = "SELECT FRMLBL, NOMLBL, TABLBL, ORDLBL, POXLBL, POYLBL, TAXLBL, TAYLBL, MAXLBL, TIPLBL, " &
             "FORLBL, CARLBL, VISLBL, MODLBL, TXTLBL, ENLLBL, CALLBL, FONLBL, BORLBL, AJULBL, FNOLBL, FTALBL, " &
            "FTILBL, COLLBL, COFLBL " &
             "FROM LBL WHERE 1=0"
        DsLBL = Sel(Consulta, , Config_ConnSql)
        If DsLBL.Tables.Count = 0 Then
            GoTo Lee_Ficheros_Config
        End If

        Consulta = "SELECT FRMBOT, NOMBOT, TABBOT, ORDBOT, POXBOT, POYBOT, TAXBOT, TAYBOT, MAXBOT, TIPBOT, " &
              "FORBOT, CARBOT, VISBOT, MODBOT, DEFBOT, ENLBOT, TXTBOT, BORBOT, IMABOT, CAMBOT, ACCBOT, ACTBOT, " &
              "COLBOT, COFBOT, PASBOT, FNOBOT, FTIBOT, FTABOT, AC1BOT, ORTBOT FROM BOT WHERE 1=0"
        DsBOT = Sel(Consulta, , Config_ConnSql)
        If DsBOT.Tables.Count = 0 Then
            GoTo Lee_Ficheros_Config
        End If

        Consulta = "SELECT FRMLIS, NOMLIS, FICLIS, ORDLIS, POXLIS, POYLIS, TAXLIS, " &
            "TAYLIS, TABLIS, SELLIS, CONLIS, TSELIS, NSELIS, CARLIS, " &
            "FSELIS, ACCLIS, FOALIS, ULTLIS, ACMLIS, CORLIS, AACLIS, ADOLIS, PA1LIS, PA2LIS, " &
            "COLLIS, COFLIS, CSLLIS, CSFLIS, AAGLIS, FNOLIS, FTILIS, FTALIS, " &
            "AANLIS, BORLIS, BDALIS, INSLIS, ORTLIS, CFTLIS, CLTLIS" &
            " FROM LIS WHERE 1=0"
        DsLIS = Sel(Consulta, , Config_ConnSql)
        If DsLIS.Tables.Count = 0 Then
            GoTo Lee_Ficheros_Config
        End If

        Consulta = "SELECT FRMCUA, NOMCUA, TXTCUA, TABCUA, CARCUA, POXCUA, POYCUA, TAXCUA, TAYCUA, " &
            "FNOCUA, FTACUA, FTICUA, O01CUA, O02CUA, O03CUA, O04CUA, O05CUA, O06CUA, O07CUA, O08CUA, O09CUA, O10CUA, " &
            "ACTCUA, VISCUA FROM CUA WHERE 1=0"
        DsCUA = Sel(Consulta, , Config_ConnSql)
        If DsCUA.Tables.Count = 0 Then
            GoTo Lee_Ficheros_Config
        End If

        Consulta = "SELECT FRMGRA, LINGRA, TABGRA, GRAGRA, COLGRA, ANCGRA, CORGRA, CARGRA, IMAGRA " &
            "FROM GRA WHERE 1=0"
        DsGRA = Sel(Consulta, , Config_ConnSql)
        If DsGRA.Tables.Count = 0 Then
            GoTo Lee_Ficheros_Config
        End If

        Consulta = "SELECT CODAME,CLIAME,USUAME,CLAAME,VALAME FROM AME ORDER BY CODAME"
        ' Unlike the reads above, AME is loaded with its rows, ordered by CODAME.
        DsAME = Sel(Consulta, , Config_ConnSql)
        If DsAME.Tables.Count = 0 Then
            GoTo Lee_Ficheros_Config
        End If

        ' For MDB installs without catalog sizes, DsTAM is derived from TXT as the largest MAXTXT
        ' per field where CARTXT is 'S'.
        If Not SqlServer And DsTAM Is Nothing Then
            Consulta = "SELECT NOMTXT, MAX(MAXTXT) FROM TXT WHERE CARTXT = 'S' GROUP BY NOMTXT"
            DsTAM = Sel(Consulta, , Config_ConnSql)
        End If

        Dim Cad As String, ColAux As DataColumn

        ' Adds an AMED Boolean column defaulting to False to the LBL, TXT and BOT structures; this
        ' runs once per call, after all reads succeed, on freshly read DataSets, so the name is
        ' never added twice.
        ColAux = New DataColumn
        ColAux.ColumnName = "AMED"
        ColAux.DataType = System.Type.GetType("System.Boolean")
        ColAux.DefaultValue = False
        DsLBL.Tables(0).Columns.Add(ColAux)

        ColAux = New DataColumn
        ColAux.ColumnName = "AMED"
        ColAux.DataType = System.Type.GetType("System.Boolean")
        ColAux.DefaultValue = False
        DsTXT.Tables(0).Columns.Add(ColAux)

        ColAux = New DataColumn
        ColAux.ColumnName = "AMED"
        ColAux.DataType = System.Type.GetType("System.Boolean")
        ColAux.DefaultValue = False
        DsBOT.Tables(0).Columns.Add(ColAux)

        ' Ficheros y columnas de Cada Fichero
        If Inicializa Then
            ' Key tables are built only on a first load, matching the point where Clv was
            ' recreated.
            DsFIC = Sel("SELECT CODFIC,TXTFIC,CLVFIC FROM FIC", , Config_ConnSql)
            DsCOL = Sel("SELECT FICCOL,NOMCOL,TXTCOL FROM COL WHERE FICCOL NOT LIKE 'FAU%'", , Config_ConnSql)

            For Each rowCfgPre In DsFIC.Tables(0).Rows
                ' The CLVFIC commas become pipes, so CODFIC ART with CLVFIC "CODART,TALART" gives
                ' "ART|CODART|TALART" for Get_Campos.
                Clave = rowCfgPre("CODFIC") & "|" & Replace(rowCfgPre("CLVFIC"), ",", "|")
                Campos = Get_Campos(Clave)
                Tabla_Clave = New DataTable(Campos(1)) ' El primer campo (0) no se utiliza. Contiene el mensaje        
                ' Starts at 2 because Campos(1) names the table; each key column is made unique on
                ' its own, not as a combined key.
                For I = 2 To UBound(Campos)
                    Tabla_Clave.Columns.Add(Campos(I), System.Type.GetType("System.String"))
                    Tabla_Clave.Columns.Item(Campos(I)).Unique = True
                Next
                Clv.Tables.Add(Tabla_Clave.Copy)
            Next
        End If

        If Not Iniciando7 Then
            ' - ********************************************************************
            ' - ******* Lee preferencias Por Pantallas
            ' - ********************************************************************
            ' - ******* Comprueba Que las Pantallas tengan Preferencias
            Clave_Pan = Pantalla_Inicial & "|"
            For Each rowCfgPre In DsCFGPRE.Tables(0).Rows
                Cad = ""
                '----Mira si hay que cargar preferencias de TXT o LBL
                If Mid(rowCfgPre("CLACFGPRE"), 1, 3) = "TXT" Or _
                   Mid(rowCfgPre("CLACFGPRE"), 1, 3) = "LBL" Or _
                   Mid(rowCfgPre("CLACFGPRE"), 1, 3) = "BOT" Or _
                   Mid(rowCfgPre("CLACFGPRE"), 1, 3) = "LIS" Then
                    ' For TXT, LBL, BOT and LIS keys the screen runs from position 5 to the next
                    ' dot: "TXT.CLIENTES.NOMBRE" has its dot at 13, so Mid(5, 8) gives CLIENTES.
                    I = InStr(5, rowCfgPre("CLACFGPRE"), ".")
                    Cad = Mid(rowCfgPre("CLACFGPRE"), 5, I - 5) & "|"
                End If
                If Mid(rowCfgPre("CLACFGPRE"), 1, 8) = "NBOT.FRM" Or Mid(rowCfgPre("CLACFGPRE"), 1, 8) = "NTXT.FRM" Then
                    ' The "NBOT.FRM." or "NTXT.FRM." prefix is nine characters, so
                    ' "NBOT.FRM.PEDIDOS.B1" has its dot at 17 and yields PEDIDOS.
                    I = InStr(10, rowCfgPre("CLACFGPRE"), ".")
                    Cad = Mid(rowCfgPre("CLACFGPRE"), 10, I - 10) & "|"
                End If

                If Cad <> "" Then
                    If InStr(Clave_Pan, Cad) = 0 Then Clave_Pan = Clave_Pan & Cad
                End If
            Next
            ' Drops the trailing pipe, so "PRIN-FONT|CLIENTES|" becomes "PRIN-FONT|CLIENTES".
            If Len(Clave_Pan) > 1 Then
                Clave_Pan = Mid(Clave_Pan, 1, Len(Clave_Pan) - 1) ' Extrae el último Chart(124)
            End If
            Depura("Pantallas con preferencias:" & Clave_Pan)
            ' The listed screens are loaded before the loop below passes each preference row to
            ' Carga_Cfg_Fila.
            Carga_Panta_Config(Clave_Pan, True)


            ' - *****************************************************
            ' - ******* Carga Preferencias
            For Each rowCfgPre In DsCFGPRE.Tables(0).Rows
                Carga_Cfg_Fila(rowCfgPre, True)
            Next
        End If

        ' - *****************************************************
        ' - ******* Parámetros cambiados en configuración
        If Not Iniciando7 Then
            ' Extra preferences come from CONFIG.TXT; lines starting with "-" are skipped, and
            ' parts 2, 3 and 4 of a line marked (CFGPRE) give user, key and value.
            If CFGPRE_En_Config Then
                FileOpen(1, WsofysPath & "\CONFIG.TXT", OpenMode.Input)
                Do While Not EOF(1)
                    Linea = LineInput(1)
                    If Mid(Linea, 1, 1) <> "-" Then
                        If InStr(Linea, "(CFGPRE)") > 0 Or InStr(UCase(Linea), "(CFGPRE)") > 0 Then
                            ' The new row is passed to Carga_Cfg_Fila without being added to
                            ' DsCFGPRE.
                            rowCfgPre = DsCFGPRE.Tables(0).NewRow
                            Arr_Linea = Get_Partes(Linea)
                            rowCfgPre("USUCFGPRE") = Arr_Linea(2)
                            rowCfgPre("CLACFGPRE") = Arr_Linea(3)
                            rowCfgPre("VALCFGPRE") = Arr_Linea(4)
                            Carga_Cfg_Fila(rowCfgPre, True)
                        End If
                    End If
                Loop
                FileClose(1)
            End If
        End If

        If Empresa("X__QUADAVEX") And Not (Glo_Desarrollo Or Glo_DesarrolloBraletro) Then
            MsgBox("AVISO: Activación conf. pruebas")
        End If

        ' Restores the engine globals saved before the configuration read, then either marks the
        ' configuration connection as always in use and closes the shared one, or reconnects to
        ' the default database through Conexion_Config.
        If Not Config_Sql Then
            Siempre_Abierta = SiempreAbieraSql
            SqlServer = CopySql
            If Not Conexion_Siempre_Config Then
                If SqlServer And Not Config_Sql Then
                    Conexion_Siempre_Config = True
                    Conexion_Cierra(True)
                Else
                    Conecta(Genera_Cnn)
                    Conexion_Config()
                    Conexion_Abre()
                End If
            Else
                Conexion_Cierra(True)
            End If
        End If
        ' Releases the local DataSet references once loading is done.
        DsLocal = Nothing
        DsCampos = Nothing

        Depura("Ha cargado las preferencias del usuario " & Glo_Usu)
    End Sub

End Module
