' Reads and rewrites the text file CONFIG.TXT under WsofysPath and appends to the INFORME.TXT log
' beside it. Config scans CONFIG.TXT line by line and works in one of two ways. For a search
' string it returns the first matching line. In the "*" and "|CONFIG" modes it sets module-wide
' flags, connection strings and screen sizes. Cambia_Config rewrites lines through a dated backup
' and a CONFIG.AUX temporary file, and both routines retry while the file is in use and call
' Crea_Config when it is missing. Empresa matches a name fragment against the global company, path
' and catalogue strings.
Partial Module Comun_Publico

#If False Then ' DUPLICADO Braletro_Servidor*: la copia compilada está en Comun_Publico.vb:19-21 (ver README.md)
    Public Const Braletro_ServidorSQL As String = "virtualserver2.example\SQLEXPRESS2019,1433"
    Public Const Braletro_ServidorVirtual As String = "vserver01.example"
    Public Const Braletro_ServidorInternet As String = "203.0.113.20"
#End If

    ''' <summary>
    ''' When False, Config returns "" for "" or "*" without opening the file and Cambia_Config does
    ''' nothing; any other search string still reads the file.
    ''' </summary>
    Public Abrira_Config As Boolean = True


    ''' <summary>
    ''' Case-insensitive test of whether the current company matches a fragment, searched inside
    ''' Glo_EmpDir, Glo_Empresa, Glo_Path and Glo_Catalogo, with XTODOS always matching. Fixed rules
    ''' then add aliases through recursive calls with another fragment, and the CELDA rules can turn
    ''' a match off again.
    ''' </summary>
    Function Empresa(ByVal Trozo_nombre As String) As Boolean
        Trozo_nombre = UCase(Trozo_nombre)
        Empresa = False
        If InStr(UCase(Glo_EmpDir), Trozo_nombre) > 0 Then
            Empresa = True
        ElseIf InStr(UCase(Glo_Empresa), Trozo_nombre) > 0 Then
            Empresa = True
        ElseIf Trozo_nombre = "XTODOS" Then
            Empresa = True
        ElseIf InStr(Replace(UCase(Glo_Path), "SOFYSDAT", ""), Trozo_nombre) > 0 Then ' Caso de las subempresas
            Empresa = True
        ElseIf InStr(UCase(Glo_Catalogo), Trozo_nombre) > 0 Then
            Empresa = True
        ElseIf Trozo_nombre = "PIZZA" And InStr(UCase(Glo_Emp_sub), Trozo_nombre) > 0 Then
            Empresa = True
        End If
        ' These two fragments also match when the catalogue equals one exact name, even if every
        ' contained-text test failed.
        If Trozo_nombre = "SELROVEX" And UCase(Glo_Catalogo) = "TECNI12" Then Empresa = True
        If Trozo_nombre = "REFWORKS" And UCase(Glo_Catalogo) = "REFWORK2" Then Empresa = True
        ' Alias fallbacks run only when the direct tests failed, and the recursive result replaces
        ' Empresa, so a spaced or shortened spelling found in any global string counts as a match.
        If Trozo_nombre = "DOSHERMANOS" And Not Empresa Then Empresa = Empresa("DOS HERMANOS")
        If Trozo_nombre = "AESERVICE" And Not Empresa Then Empresa = Empresa("AESERVIC")
        If Trozo_nombre = "SEBSERVICE" And Not Empresa Then Empresa = Empresa("SEBSERVI")
        ' CELDA is switched off after a match when the catalogue contains TPV, DRALENEX or NORTEH.
        If Empresa And Trozo_nombre = "CELDA" Then
            If InStr(UCase(Glo_Catalogo), "TPV") > 0 Or InStr(UCase(Glo_Catalogo), "DRALENEX") > 0 Then
                Empresa = False
            End If
        End If
        If Empresa And Trozo_nombre = "CELDA" Then
            If InStr(UCase(Glo_Catalogo), "NORTEH") > 0 Then Empresa = False
        End If

        ' The remaining aliases follow the same pattern, each tried only when nothing has matched
        ' yet; the last one accepts either of two aliases.
        If Not Empresa And Trozo_nombre = "VELLEZA" Then If Empresa("QUAMEVEL") = True Then Empresa = True
        If Not Empresa And Trozo_nombre = "PELVIVIA" Then
            If Empresa("ZALTEVIK") = True Then Empresa = True
            ' STOCK only counts for PELVIVIA when Glo_Tallas is set.
            If Empresa("STOCK") And Glo_Tallas Then Empresa = True
        End If
        If Not Empresa And Trozo_nombre = "BRALANIA" Then If Empresa("DRADARIO") = True Then Empresa = True
        If Not Empresa And Trozo_nombre = "GALDATIA" Then If Empresa("OBVOLIO") = True Then Empresa = True
        If Not Empresa And Trozo_nombre = "OPTICENT" Then If Empresa("OPTICA CENTRAL") = True Then Empresa = True
        If Not Empresa And Trozo_nombre = "NGESQL" Then If Empresa("SELRITIA") = True Then Empresa = True
        If Not Empresa And Trozo_nombre = "ARANDIGA" Then If Empresa("GALMETO") = True Or Empresa("ARÁNDIGA") Then Empresa = True
    End Function
    ''' <summary>
    ''' Returns True when the Dir lookup with the Directory attribute gives a result that Nada does
    ''' not treat as empty. A path containing ".." returns False at once while Ejecutando_Tarea is
    ''' set; otherwise a message is shown and the check still goes ahead.
    ''' </summary>
    Function Existe_dir(ByVal Directorio As String, Optional ByVal Avisa As Boolean = False) As Boolean
        If InStr(Directorio, "..") > 0 Then
            If Ejecutando_Tarea Then
                Return False
            Else
                MsgBox("Error en búsqueda de directorio " & Directorio)
            End If
        End If
        ' One trailing backslash is dropped before the lookup, so C:\DATA\ is checked as C:\DATA.
        If Mid(Directorio, Len(Directorio), 1) = "\" Then Directorio = Mid(Directorio, 1, Len(Directorio) - 1)
        If Nada(Dir(Directorio, FileAttribute.Directory), False) = False Then
            Existe_dir = True
        Else
            If Avisa Then
                MsgBox("AVISO: La carpeta " & Directorio & " no existe")
            End If
            Existe_dir = False
        End If
    End Function

    ''' <summary>
    ''' For a normal search string, returns the first line not starting with "-" that contains Tira,
    ''' or "" if none does. With "(CFGLIS)" nothing is returned; instead every matching line becomes
    ''' a row in the first table of Ds_Lis. With "*" or "|CONFIG" every non-comment line is read for
    ''' settings, and the result stays "".
    ''' </summary>
    Function Config(ByVal Tira As String) As String
        Dim Linea As String
        Dim Partes() As String, Anterior As Short, I As Short
        Dim Fila As DataRow
        Dim FechaActual As String
        Dim Lista_Nombres As String()
        If Not Abrira_Config And (Tira = "" Or Tira = "*") And Tira <> "|CONFIG" Then Return ""
VUELVE:
        ' The VUELVE retries land here, so the result is reset on each attempt.
        Config = ""
        Try
            FileOpen(1, (WsofysPath & "\CONFIG.TXT"), OpenMode.Input)
        Catch ex As Exception
            ' Open errors are told apart by exception text: an in-use message waits through
            ' Retardo and retries, a not-found message creates the file and retries, and anything
            ' else is rethrown.
            If InStr(ex.ToString, "siendo utilizado") Then Retardo(1) : GoTo VUELVE
            If InStr(ex.ToString, "No se pudo encontrar") Or InStr(ex.ToString, "not find") Then Crea_Config() : GoTo VUELVE
            Throw
        End Try
        ' The Finally closes file number 1 even when a row add throws, so Cambia_Config and later
        ' Config calls can open that number again.
        Try
        While Not EOF(1)
            Linea = LineInput(1)
            ' Lines starting with "-" are skipped in every mode.
            If Mid(Linea, 1, 1) <> "-" Then
                If Tira = "*" Or Tira = "|CONFIG" Then
                    If InStr(Linea, "DATOSIMPRESORA") > 0 Then Glo_PideImpresora = True
                    If InStr(Linea, "DEPURA-MEN") > 0 Then Depura_Men = True : Depuracion = True
                    If InStr(Linea, "DEPURA-FIC") > 0 Then Depura_Fic = True : Depuracion = True
                    If InStr(Linea, "DEPURA-SII") > 0 Then Depura_Sii = True
                    If InStr(Linea, "CONFIG.MDB") > 0 Then
                        ' For example, C:\DATOS\CONFIG.MDB leaves C:\DATOS\ as Config_Path.
                        Config_Path = UCase(Replace(Linea, "CONFIG.MDB", ""))

                    End If
                    If InStr(Linea, "SIN-INTERNET") > 0 Then Glo_Sin_Internet = True
                    If InStr(Linea, "RESOLUCION") > 0 Then
                        Linea = UCase(Linea)
                        Linea = Replace(Linea, "RESOLUCION", "")
                        ' RESOLUCION 1280X1024 becomes " 1280|1024" here. The sizes are set only
                        ' if Get_Campos returns an upper bound of 2 and elements 1 and 2 are
                        ' numeric. Linea stays rewritten for the checks that follow in this
                        ' iteration.
                        Linea = Replace(Linea, "X", "|")
                        Partes = Get_Campos(Linea)
                        If UBound(Partes) = 2 Then If IsNumeric(Partes(1)) And IsNumeric(Partes(2)) Then Ancho_Pantalla_Deseado = Partes(1) : Alto_Pantalla_Deseado = Partes(2)
                    End If
                    If Mid(Linea, 1, 9) = "CONFIGCLI" Then Usa_CONFIGCLI_ServidorVirtual()

                    ' This is the SQL configuration line. Cambiazo_CONFIG rewrites it, Genera_Cnn
                    ' builds Config_ConnSql from the result and field 2 gives Glo_Dns_Config.
                    If InStr(Linea, "|CONFIG") > 0 And InStr(Linea, "CONFIGCLI") = 0 Then
                        Linea = Cambiazo_CONFIG(Linea)
                        Partes = Get_Campos(Linea)
                        Config_ConnSql = Genera_Cnn(Linea, "")
                        Glo_Dns_Config = Trim(Partes(2))
                        Config_Sql = True
                        Glo_Diseño = True
                        ' Development mode is decided only once, and never in "|CONFIG" mode. A
                        ' MYDESA folder on AppDrive selects Glo_Desarrollo. Otherwise
                        ' Glo_DesarrolloBraletro is set.
                        If Not Glo_Desarrollo And Not Glo_DesarrolloBraletro And Tira <> "|CONFIG" Then
                            ' Development mode is chosen only when the connection string contains
                            ' one of the fixed server names.
                            If InStr(Config_ConnSql, Braletro_ServidorVirtual) > 0 Or InStr(Config_ConnSql, Braletro_ServidorSQL) > 0 Or InStr(Config_ConnSql, Replace(Braletro_ServidorInternet, "\\", "")) > 0 Or InStr(Config_ConnSql, "BRALETRO.VIRTUAL") > 0 Then
                                If Existe_dir(AppDrive & "\MYDESA", False) Then
                                    Glo_Desarrollo = True
                                Else
                                    Glo_DesarrolloBraletro = True
                                    ' The hint is skipped while the current size is unknown,
                                    ' meaning width or height is zero.
                                    If (Ancho_Pantalla <> 1024 Or Alto_Pantalla <> 768) And Ancho_Pantalla <> 0 And Alto_Pantalla <> 0 Then
                                        MsgBox("Para desarrollo la resolución recomendada es de 1024 x 768" & vbCrLf & "Su resolución actual es " & Ancho_Pantalla & " x " & Alto_Pantalla)
                                    End If
                                End If
                            End If
                        End If
                        ' Only the "*" mode goes on to the checks and copies below.
                        If Tira = "*" Then

                            If Glo_Desarrollo Or Glo_DesarrolloBraletro Then
                                ' In development mode, a configuration DNS that matches none of
                                ' the fixed servers only triggers a warning.
                                If InStr(Glo_Dns_Config, Braletro_ServidorVirtual) = 0 And InStr(Glo_Dns_Config, Braletro_ServidorSQL) = 0 And Glo_Dns_Config <> Replace(Braletro_ServidorInternet, "\\", "") Then
                                    MsgBox("Aviso: Está desactivado el acceso a " & Braletro_ServidorSQL & " config SQL")
                                Else
                                    If Glo_Desarrollo Then
                                        If Existe_dir("Z:\COMPARTIDO_VIRTUAL\VERSIONES11", False) Then

                                            FechaActual = Formato(Today, "yyyymmdd", 0)
                                            ' The executable and CONFIG.MDB are copied only when
                                            ' the connection string lacks one fixed server and the
                                            ' last character of FechaActual is 0 or 5. A copy is
                                            ' skipped when a file with that FechaActual suffix
                                            ' already exists, so repeated calls make at most one
                                            ' copy per value.
                                            If InStr(Config_ConnSql, "ource=DEVSERVER\SQL2019,1488") = 0 And (Mid(FechaActual, Len(FechaActual), 1) = "0" Or Mid(FechaActual, Len(FechaActual), 1) = "5") Then
                                                If Existe_dir("\\fileserver.example\COMPARTIDO\ZENVAVIK-EXES", False) Then

                                                    If Not Existe_fic("\\fileserver.example\COMPARTIDO\ZENVAVIK-EXES\ZENVAVIK" & FechaActual & ".EXE", False) Then
                                                        FileCopy("\\fileserver.example\COMPARTIDO\ZACT7\Zenvavik.EXE", "\\fileserver.example\COMPARTIDO\ZENVAVIK-EXES\ZENVAVIK" & FechaActual & ".EXE")
                                                    End If
                                                    If Existe_dir("\\fileserver.example\COMPARTIDO\CONFIGS", False) Then
                                                        If Not Existe_fic("\\fileserver.example\COMPARTIDO\CONFIGS\CONFIG" & FechaActual & ".MDB", False) Then FileCopy("\\fileserver.example\COMPARTIDO\ZACT7\CONFIG.MDB", "\\fileserver.example\COMPARTIDO\CONFIGS\CONFIG" & FechaActual & ".MDB")
                                                    End If

                                                End If
                                            End If
                                            ' When the last two characters are 01, 10, 20 or 30,
                                            ' up to ten .VB files are copied, indices 1 to 10. The
                                            ' UBound check stops early on a shorter list, and
                                            ' index 0 is never copied.
                                            If Glo_Desarrollo And (Mid(FechaActual, Len(FechaActual) - 1, 2) = "01" Or Mid(FechaActual, Len(FechaActual) - 1, 2) = "10" Or Mid(FechaActual, Len(FechaActual) - 1, 2) = "20" Or Mid(FechaActual, Len(FechaActual) - 1, 2) = "30") Then

                                                Lista_Nombres = Lista_Ficheros_Ordenado("C:\PUNTONET\00_FORM11", ".VB")
                                                For I = 1 To 10
                                                    If UBound(Lista_Nombres) >= I Then
                                                        If Not Existe_fic("Z:\COMPARTIDO_VIRTUAL\VERSIONES11\" & Nombre_Fichero(Lista_Nombres(I)) & "-" & Formato(Today, "yyyymmdd", 0), False) Then FileCopy(Lista_Nombres(I), "Z:\COMPARTIDO_VIRTUAL\VERSIONES11\" & Nombre_Fichero(Lista_Nombres(I)) & "-" & Formato(Today, "yyyymmdd", 0))
                                                    End If
                                                Next

                                            End If

                                        End If
                                    End If
                                End If

                            End If
                        End If
                    End If
                    ' Reset on every non-comment line read in the "*" and "|CONFIG" modes.
                    Fuerza_Config_Mdb = False
                    ' These flags are only ever set to True here, never cleared, so they record
                    ' whether any such line was seen.
                    If InStr(Linea, "(CFGLIS)") > 0 Or InStr(UCase(Linea), "(CFGLIS)") > 0 Then CFGLIS_En_Config = True
                    If InStr(Linea, "(CFGPRE)") > 0 Or InStr(UCase(Linea), "(CFGPRE)") > 0 Then CFGPRE_En_Config = True
                    If InStr(Linea, "(PAR)") > 0 Or InStr(UCase(Linea), "(PAR)") > 0 Then PAR_En_Config = True
                ElseIf InStr(Linea, Tira) > 0 Or InStr(UCase(Linea), Tira) > 0 Then
                    If Tira = "(CFGLIS)" Then
                        ' LISTADOS PERSONALIZADOS
                        Fila = Ds_Lis.Tables(0).NewRow
                        QuitarNulos(Fila, True, False, "")
                        Partes = Get_Partes(Linea)
                        For I = 1 To UBound(Partes)
                            Anterior = InStr(Partes(I), "=")
                            If Anterior > 0 Then Fila(Mid(Partes(I), 1, Anterior - 1)) = Mid(Partes(I), Anterior + 1, Len(Partes(I)))
                        Next
                        Ds_Lis.Tables(0).Rows.Add(Fila)
                    Else
                        Config = Linea
                        Exit While
                    End If
                End If
            End If
        End While
        Finally
            FileClose(1)
        End Try
    End Function
    ''' <summary>
    ''' Replaces every line containing Tira_A_Buscar with Tira_Nueva, or appends Tira_Nueva when no
    ''' line matches. The first open and close only waits for the file or creates it. After that, a
    ''' backup copy is made, the new text goes to CONFIG.AUX and that file is copied over
    ''' CONFIG.TXT.
    ''' </summary>
    Sub Cambia_Config(ByVal Tira_A_Buscar As String, ByVal Tira_Nueva As String)
        Dim Linea, Fecha_Cnf As String
        Dim Cambiado As Boolean
        If Not Abrira_Config Then Exit Sub
VUELVE:
        Try
            FileOpen(1, (WsofysPath & "\CONFIG.TXT"), OpenMode.Input)
        Catch ex As Exception
            If InStr(ex.ToString, "siendo utilizado") Then Retardo(1) : GoTo VUELVE
            If InStr(ex.ToString, "No se pudo encontrar") Or InStr(ex.ToString, "not find") Then Crea_Config() : GoTo VUELVE
        Finally
            FileClose(1)
        End Try
        ' At 14:05 the backup suffix is the date digits followed by 1405, so two changes in the
        ' same minute share one backup name.
        Fecha_Cnf = Replace(Replace(Format(Now, "yyyyMMdd HH:mm"), " ", ""), ":", "")
        FileCopy((WsofysPath & "\CONFIG.TXT"), (WsofysPath & "\CONFIG." & Fecha_Cnf))
        Cambiado = False
        FileOpen(1, (WsofysPath & "\CONFIG.TXT"), OpenMode.Input)
        FileOpen(2, (WsofysPath & "\CONFIG.AUX"), OpenMode.Output)
        While Not EOF(1)
            Linea = LineInput(1)
            If InStr(Linea, Tira_A_Buscar) > 0 Then
                Cambiado = True
                PrintLine(2, Tira_Nueva)
            Else
                PrintLine(2, Linea)
            End If
        End While
        If Cambiado = False Then PrintLine(2, Tira_Nueva)
        FileClose(1)
        FileClose(2)
        FileCopy((WsofysPath & "\CONFIG.AUX"), (WsofysPath & "\CONFIG.TXT"))
    End Sub

    ''' <summary>
    ''' With Inicia, truncates INFORME.TXT and, when Cabecera is True, writes the date and time and
    ''' Texto between dashed lines. With Cabecera False the file is only emptied and Texto is not
    ''' written. Without Inicia, Texto is appended as one line using file number 11, apart from the
    ''' numbers 1 and 2 used by Config and Cambia_Config.
    ''' </summary>
    Sub Informe(ByVal Texto As String, Optional ByVal Inicia As Boolean = False, Optional ByVal Cabecera As Boolean = True)
        If Inicia Then
            FileOpen(11, (WsofysPath & "\INFORME.TXT"), OpenMode.Output)
            If Cabecera Then
                PrintLine(11, "---------------------------------------------------------------------------------------------------------")
                PrintLine(11, Today & " - " & TimeOfDay)
                PrintLine(11, "---------------------------------------------------------------------------------------------------------")
                PrintLine(11, Texto)
                PrintLine(11, "---------------------------------------------------------------------------------------------------------")
            End If
            FileClose(11)
        Else
VUELVE:
            Try
                FileOpen(11, (WsofysPath & "\INFORME.TXT"), OpenMode.Append)
                PrintLine(11, Texto)
                FileClose(11)
            Catch ex As Exception
                ' Retries once a second while the log is in use. Other errors drop the line.
                FileClose(11)
                If Err.Number <> 0 And InStr(ex.ToString, "siendo utilizado") > 0 Then Retardo(1) : GoTo VUELVE
            End Try
        End If
    End Sub

End Module
