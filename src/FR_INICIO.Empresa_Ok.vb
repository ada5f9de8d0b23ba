Partial Public Class FR_INICIO
    Inherits Form

#Region "Variables"

#End Region

#Region "Funciones"
    ''' <summary>
    ''' Opens the company in Path &amp; Wemp. It validates the folder, reads SOFYSSQL.TXT (or falls
    ''' back to BRALETRO.MDB for Access data), connects, shows developer warnings, and loads
    ''' parameters, devices and linked tables. On success it closes this form; on failure it
    ''' re-enables the login controls and returns False.
    ''' </summary>
    Private Function Empresa_Ok(ByVal Wemp As String, ByVal Path As String) As Boolean

        ' The result starts False so the folder-name check below can return early with a failure
        ' value. It is switched to True only after the path globals are set.
        Empresa_Ok = False

        ' In developer mode, for a company folder containing FALLA, an empty login or ADMIN/ADMIN
        ' is replaced by the developer account before validation.
        If (Nada(USUARIO.Text, False) And Nada(PASSWORD.Text, False) Or USUARIO.Text = "ADMIN" And PASSWORD.Text = "ADMIN") And Glo_Desarrollo And InStr(Wemp, "FALLA") > 0 Then
            USUARIO.Text = "DEVUSR"
            PASSWORD.Text = "<DEV_PASSWORD>"
        End If


        ' Declared as a string but initialised from the integer 0, so it holds the text "0" until
        ' a line with a plain password is read. The rewrite step compares file lines against this
        ' text.
        Dim Linea_Sin_Cifrar As String = 0
        ' Set only when a development-server line is redirected during the rewrite. It is read at
        ' the warning step, where it ends the program.
        Dim CambiosSql As Boolean
        ' True when the active connection line carried a password without "##". It both allows the
        ' rewrite and selects re-encoding of that line.
        Dim SQL_DNS_USUARIO_PASSWORD As Boolean
        ' Development server names. In developer mode, a Glo_Dns containing the first one is
        ' rewritten to use the second.
        Dim ServidorDes As String = "devpc1.example\SQL2005"
        Dim ServidorDes2 As String = "devpc2.example\SQL2019,1488"
        Dim Tem_Conn As Boolean

        ' The folder-name check only runs for local paths. UNC paths (containing "\\") and folders
        ' under SOFYSDATCLI skip Arj_Compatible.
        If InStr(Path, "\\") = 0 And InStr(Path, "SOFYSDATCLI") = 0 Then
            ' Arj_Compatible gets the full company folder, e.g. "C:\SOFYSDAT\" & "EMP1\" gives
            ' "C:\SOFYSDAT\EMP1\".
            If Arj_Compatible(Path & Wemp) = False Then
                ' Wemp is expected to end with a backslash. The message drops that last character,
                ' so "EMP1\" is shown as "EMP1".
                MsgBox("Renombre la carpeta " & Mid(Wemp, 1, Len(Wemp) - 1) & " y ponga una abreviatura o código de empresa de 8 carácteres máximo y sin espacios ni signos de puntuación")
                Empresa_Ok = False
                ' This exit comes before the login fields are disabled, so nothing has to be
                ' restored on this path.
                Exit Function
            End If
        End If

        ' Input is locked while the company opens. Every failure path below re-enables both
        ' fields.
        USUARIO.Enabled = False
        PASSWORD.Enabled = False
        ' The wait cursor is set again after each Application.DoEvents below, since processing
        ' messages can put the default cursor back.
        Cursor.Current = Cursors.WaitCursor

        Empresa_Ok = False
        ' Path must end with a backslash. Example: Path "c:\sofysdat\" and Wemp "emp1\" give
        ' Glo_EmpDir "EMP1", Glo_Path "C:\SOFYSDAT\EMP1\", Glo_PathSin "C:\SOFYSDAT\EMP1" and
        ' Glo_Path_Braletro "C:\SOFYSDAT\EMP1\BRALETRO.MDB".
        Path = UCase(Path)
        Wemp = UCase(Wemp)
        ' Every backslash is removed, not only the trailing one, so the company name must be a
        ' single folder level.
        Glo_EmpDir = Replace(Wemp, "\", "")
        Glo_PathSinEmp = Path
        Glo_Path = Path & Glo_EmpDir & "\"
        Glo_PathSin = Mid(Glo_Path, 1, Len(Glo_Path) - 1)
        Glo_Path_Braletro = Path & Glo_EmpDir & "\BRALETRO.MDB"

        ' The user code is uppercased for every later lookup and stamp, while the password keeps
        ' the case it was typed in.
        Glo_Usu = UCase(USUARIO.Text)
        Glo_Pass = PASSWORD.Text
        ' SqlDatos is emptied here because the parse below only appends to it. An old value left
        ' in place would be chained in front of the new connection string.
        SqlDatos = ""
        ' A drive letter is taken only from paths like "C:\...", giving "C:". UNC paths leave
        ' Glo_Unidad empty.
        If Mid(Glo_Path, 2, 2) = ":\" Then
            Glo_Unidad = UCase(Mid(Glo_Path, 1, 2))
        Else
            Glo_Unidad = ""
        End If

        ' From here on the SQL branch never clears Empresa_Ok. Only a missing BRALETRO.MDB or a
        ' failed user check in the Access branch leads to the "not found" message.
        Empresa_Ok = True
        ' Any pending restore batch for this company is removed before opening.
        If Existe_fic(AppDrive & "\SOFYSDAT\RESTAURA_" & Glo_EmpDir & ".BAT", False) Then Kill(AppDrive & "\SOFYSDAT\RESTAURA_" & Glo_EmpDir & ".BAT")
        ' Receives the "|"-separated fields of a connection line. It is filled only for lines that
        ' pass the filters inside the loop.
        Dim DatosSQL() As String
        'COMPRUEBA SI EXISTE EL FICHERO QUE CONTIENE LA CONEXION SQL
        If Existe_fic(Glo_Path & "SOFYSSQL.TXT", False) Then
            Empresa_Ok = True
            Dim TxtSql As String
            ' Handle 1 is reused at the rewrite and at the CONFIG.TXT append, so it must be closed
            ' before either of those.
            FileOpen(1, Glo_Path & "SOFYSSQL.TXT", OpenMode.Input, OpenAccess.Read, OpenShare.Shared)
            ' The whole file is read. Each valid connection line overwrites the globals, so
            ' Glo_Dns, Glo_Catalogo and the credentials end with the values of the last such line.
            While Not EOF(1)
                TxtSql = LineInput(1)
                ' These two keywords are tested before the comment filter, so they also take
                ' effect on lines starting with "-". CONFIGCLI lines are never parsed as a
                ' connection.
                If InStr(UCase(TxtSql), "SIN-INTERNET") > 0 Then Glo_Sin_Internet = True
                ' This call runs once for every line containing CONFIGCLI, while handle 1 is still
                ' open on this file.
                If InStr(UCase(TxtSql), "CONFIGCLI") > 0 Then Usa_CONFIGCLI_ServidorVirtual()
                ' Blank lines and lines starting with "-" are treated as comments and never parsed
                ' as a connection.
                If Not Nada(TxtSql, False) And Mid(TxtSql, 1, 1) <> "-" Then
                    If InStr(UCase(TxtSql), "CONFIGCLI") = 0 Then
                        If InStr(UCase(TxtSql), "SQLSERVER") > 0 And (InStr(TxtSql, "(") > 0 Or InStr(TxtSql, ")") > 0) Then
                            ' The warning does not skip the line. It is still split and used as
                            ' the connection.
                            MsgBox("Posible conexión incorrecta " & TxtSql & vbCr & " Elimine los signos ( y )")
                        End If
                        DatosSQL = Get_Campos(TxtSql)
                        ' Get_Campos is read 1-based here and below (Datos(1) is the first name of
                        ' Glo_linkadas). A line of the form
                        ' "SQLSERVER|server|catalog|user|password" gives 2 = server, 3 = catalog,
                        ' 4 = user, 5 = password. Lines with fewer fields are ignored.
                        If UBound(DatosSQL) >= 5 Then
                            ' The value from Servidor_Ok replaces field 2 in the array before it
                            ' is kept as Glo_Dns, so the connection string and any rewrite use the
                            ' adjusted server text.
                            DatosSQL(2) = Servidor_Ok(DatosSQL(2))
                            Glo_Dns = DatosSQL(2)
                            ' The catalog is uppercased, so a rebuilt line carries it in upper
                            ' case even if the file held it in lower case.
                            Glo_Catalogo = UCase(DatosSQL(3))
                            ' A catalog of three characters or fewer ends the program instead of
                            ' returning.
                            If Len(Glo_Catalogo) <= 3 Then
                                MsgBox(Glo_Catalogo & " Nombre incorrecto. La longitud de la empresa debe ser mayor de 3 carácteres.")
                                End
                            End If
                            ' User and password are taken exactly as written. Empty fields here
                            ' cause the User ID or Password parts to be omitted from the
                            ' connection string below.
                            Glo_SqlUser = DatosSQL(4)
                            Glo_SqlPass = DatosSQL(5)
                            ' A password containing "##" is passed with the catalog through
                            ' Des_Catalogo_Usuario_Password before use. Any other password is used
                            ' as written, and its raw line is kept in Linea_Sin_Cifrar so the file can be
                            ' rewritten below.
                            If InStr(Glo_SqlPass, "##") > 0 Then
                                ' The decoded value replaces Glo_SqlPass. The flag then stays
                                ' False, so this line is not re-encoded if the file is rewritten.
                                Glo_SqlPass = Des_Catalogo_Usuario_Password(Glo_Catalogo, Glo_SqlPass)
                                SQL_DNS_USUARIO_PASSWORD = False
                            Else
                                SQL_DNS_USUARIO_PASSWORD = True
                                ' The raw line is kept rather than the parsed fields, because the
                                ' rewrite finds the line to replace by exact text comparison.
                                Linea_Sin_Cifrar = TxtSql
                            End If
                            ' SqlDatos is never cleared between lines, so the file is expected to
                            ' hold a single active connection line. Example: server SRV,1433,
                            ' catalog EMP1, user U1, password P1 and user USR1 give "Data
                            ' Source=SRV,1433;Initial Catalog=EMP1;User
                            ' ID=U1;Password=P1;Workstation ID=USR1". The User ID and Password
                            ' parts are left out when they are empty.
                            SqlDatos = SqlDatos & "Data Source=" & Glo_Dns & ";"
                            SqlDatos = SqlDatos & "Initial Catalog=" & Glo_Catalogo & ";"
                            If Glo_SqlUser <> "" Then SqlDatos = SqlDatos & "User ID=" & Glo_SqlUser & ";"
                            If Glo_SqlPass <> "" Then SqlDatos = SqlDatos & "Password=" & Glo_SqlPass & ";"
                            SqlDatos = SqlDatos & "Workstation ID=" & Glo_Usu
                            ' SqlServer marks the SQL mode. It is used later for the progress
                            ' text, the rewrite condition and the linked-table setup.
                            SqlServer = True
                            ' The test covers the whole connection string, so "SQLEXPRESS" in the
                            ' catalog or user name also sets SqlExpress.
                            If InStr(UCase(SqlDatos), "SQLEXPRESS") > 0 Then SqlExpress = True
                            ' These fixed values for SQL companies are set for each parsed line,
                            ' so they apply as soon as one valid connection line exists.
                            Max_Tallas = 20
                            Max_Colores = 60
                            Password_Braletro = ""
                            Protegida = False
                            Conexión_erronea = False
                            Glo_Gru = ""
                        End If
                    End If
                End If
            End While
            ' The handle must be closed here because both the rewrite and the CONFIG.TXT append
            ' reopen file number 1.
            FileClose(1)
            ' Conexión_erronea is reset to False for each parsed line. With no parsed line it
            ' keeps whatever value it held before.
            If Conexión_erronea = False Then
                ' The connection is opened only after the file is closed. The empty first argument
                ' to Genera_Cnn contrasts with the CONFIG.MDB call below.
                Conecta(Genera_Cnn("", ""))
                Siempre_Abierta = False
                ' Graba_Odbc runs after the main connection is opened and before the optional
                ' CONFIG.MDB connection.
                Graba_Odbc("", "")
                ' When Config_Sql is False, a second connection to CONFIG.MDB is opened and
                ' flagged to stay open.
                If Config_Sql = False Then
                    Conexion_Siempre_Config = True
                    Conecta(Genera_Cnn("CONFIG.MDB", ""))
                Else
                    Conexion_Siempre_Config = False
                End If
            End If
            ' The file is rewritten only when a password is present and either it was stored plain
            ' or, in developer mode, the server is one of the development names.
            If SqlServer = True And Not Nada(Glo_SqlPass, False) Then
                ' And binds tighter than Or, so each server test is paired with Glo_Desarrollo.
                ' The plain-password flag alone is enough for any server.
                If SQL_DNS_USUARIO_PASSWORD = True Or InStr(Glo_Dns, ServidorDes) > 0 And Glo_Desarrollo Or InStr(Glo_Dns, "SERVIDORXP") > 0 And Glo_Desarrollo Or InStr(Glo_Dns, "SERVIDORHP\SQLEXPRESS2012") > 0 And Glo_Desarrollo Then
                    Dim linea_SQL As String
                    ' The original file is copied to SOFYSSQL.SEG, read from that copy, and
                    ' SOFYSSQL.TXT is truncated and rewritten line by line. The copy is deleted
                    ' only after both handles close, so an interrupted rewrite leaves the previous
                    ' content in the .SEG file.
                    FileCopy(Glo_Path & "SOFYSSQL.TXT", Glo_Path & "SOFYSSQL.SEG")
                    ' Handle 1 reads the backup copy while handle 2 writes the truncated original,
                    ' so both stay open until the loop ends.
                    FileOpen(1, Glo_Path & "SOFYSSQL.SEG", OpenMode.Input)
                    FileOpen(2, Glo_Path & "SOFYSSQL.TXT", OpenMode.Output)
                    Dim MiPassWord As String
                    While Not EOF(1)
                        linea_SQL = LineInput(1)
                        ' The line is matched by its exact raw text. Every identical line in the
                        ' file is replaced.
                        If linea_SQL = Linea_Sin_Cifrar Then
                            ' Only the plain-password case is rebuilt. The rebuilt line always has
                            ' exactly five fields, so any text after the password field on the
                            ' original line is not carried over.
                            If SQL_DNS_USUARIO_PASSWORD Then
                                ' The encoded form is produced from the catalog and the plain
                                ' password read from the file.
                                MiPassWord = Mod_Catalogo_Usuario_Password(Glo_Catalogo, Glo_SqlPass)
                                linea_SQL = "SQLSERVER" & "|" & Glo_Dns & "|" & Glo_Catalogo & "|" & Glo_SqlUser & "|" & MiPassWord
                            End If
                        End If
                        ' In developer mode, lines naming these servers are redirected to other
                        ' servers, and CambiosSql forces a restart at the warning step.
                        If InStr(linea_SQL, ServidorDes) > 0 And Glo_Desarrollo Then
                            linea_SQL = "SQLSERVER" & "|" & Replace(Glo_Dns, ServidorDes, ServidorDes2) & "|" & Glo_Catalogo & "|" & Glo_SqlUser & "|" & "<SQL_PASSWORD_DEV1>"
                            CambiosSql = True
                        End If
                        If InStr(linea_SQL, "SERVIDORXP") > 0 And Glo_Desarrollo Then
                            linea_SQL = "SQLSERVER" & "|" & Replace(Glo_Dns, "SERVIDORXP", "192.168.9.250\SQLEXPRESS2012") & "|" & Glo_Catalogo & "|" & Glo_SqlUser & "|" & "<SQL_PASSWORD_DEV2>"
                            ' When Glo_Dns already ended in "\SQLEXPRESS", the replacement above
                            ' leaves "\SQLEXPRESS2012\SQLEXPRESS". This trims it back to a single
                            ' "\SQLEXPRESS2012".
                            linea_SQL = Replace(linea_SQL, "\SQLEXPRESS2012\SQLEXPRESS", "\SQLEXPRESS2012")
                            CambiosSql = True
                        End If
                        ' Every line, changed or not, is written back in its original order, so
                        ' comment lines and CONFIGCLI lines survive the rewrite.
                        PrintLine(2, linea_SQL)
                    End While
                    FileClose(1)
                    FileClose(2)
                    ' The backup is deleted only here, after both handles are closed.
                    Kill(Glo_Path & "SOFYSSQL.SEG")
                    ' A BRALETRO.MDB left in the company folder is removed only on this rewrite
                    ' path. A company opened from a file that needed no rewrite keeps it.
                    If Existe_fic(Glo_Path & "BRALETRO.MDB", False) Then Kill(Glo_Path & "BRALETRO.MDB")
                End If
            End If
        Else 'FICHEROS ACCESS
            ' For Access data the company is valid only if BRALETRO.MDB exists in its folder and
            ' Valida_Usuario_Access succeeds.
            If Existe_fic(Glo_Path_Braletro, False) = False Then Empresa_Ok = False
            If Empresa_Ok Then
                ' Valida_Usuario_Access runs only when the .MDB was found, since the line above
                ' leaves Empresa_Ok True only in that case.
                If Valida_Usuario_Access() = False Then Empresa_Ok = False
            End If
        End If
        ' Es_EmpresaOK is cleared before the warnings. Each check tests it, so at most one
        ' live-database prompt appears. Answering No (the default button) ends the program.
        Es_EmpresaOK = False
        'MENSAJES DE AVISO QUE ENTRAMOS EN UNA EMPRESA BUENA EN TIEMPO REAL
        If Glo_Desarrollo Or Glo_DesarrolloBraletro Then
            ' When developer redirects changed the file, the program ends so that the next start
            ' reads the rewritten connection.
            If CambiosSql Then
                MsgBox("SE HAN HECHO CAMBIOS EN LA CONFIGURACIÓN DE ACCESO AL SERVIDOR EN SOFYSSQL.TXT. VUELVA A ENTRAR")
                End
            End If
            ' The warning checks run only in developer modes. Their outcome never changes
            ' Empresa_Ok: they either end the program or let the open continue.
            If Es_EmpresaOK = False And (InStr(UCase(Glo_Dns), "185.157.") > 0 Or InStr(UCase(Glo_Dns), "185.90.") > 0 Or InStr(UCase(Glo_Dns), "2.136.") > 0) Then
                If vbYes <> MsgBox("***AVISO*** Vas a entrar en " & Glo_Catalogo & " buena en tiempo real. Entra sólo para consultas y para cambiar preferencias o parámetros. ¿Deseas continuar?", vbYesNo + vbDefaultButton2) Then
                    End
                Else
                    Es_EmpresaOK = True
                End If
            End If
            ' InStr looks for the text anywhere in Glo_Dns, so this address also matches when it
            ' is followed by a port or an instance name.
            If Es_EmpresaOK = False And InStr(UCase(Glo_Dns), "203.0.113.11") > 0 Then
                If vbYes <> MsgBox("***AVISO*** Vas a entrar en " & Glo_Catalogo & " buena en tiempo real. Entra sólo para consultas y para cambiar preferencias o parámetros. ¿Deseas continuar?", vbYesNo + vbDefaultButton2) Then
                    End
                Else
                    Es_EmpresaOK = True
                End If
            End If
            If Es_EmpresaOK = False And InStr(UCase(Glo_Dns), "203.0.113.12") > 0 Then
                If vbYes <> MsgBox("***AVISO*** Vas a entrar en " & Glo_Catalogo & " buena en tiempo real. Entra sólo para consultas y para cambiar preferencias o parámetros. ¿Deseas continuar?", vbYesNo + vbDefaultButton2) Then
                    End
                Else
                    Es_EmpresaOK = True
                End If
            End If
            If Es_EmpresaOK = False And InStr(UCase(Glo_Dns), "203.0.113.13") > 0 Then
                If vbYes <> MsgBox("***AVISO*** Vas a entrar en " & Glo_Catalogo & " buena en tiempo real. Entra sólo para consultas y para cambiar preferencias o parámetros. ¿Deseas continuar?", vbYesNo + vbDefaultButton2) Then
                    End
                Else
                    Es_EmpresaOK = True
                End If
            End If
            ' This test does not uppercase Glo_Dns. The pattern holds only digits and dots, so the
            ' result is the same either way.
            If Es_EmpresaOK = False And InStr(Glo_Dns, "203.0.113.14") > 0 Then
                If vbYes <> MsgBox("***AVISO*** Vas a entrar en CLIENTE ALFA buena en tiempo real. Entra sólo para consultas y para cambiar preferencias o parámetros. ¿Deseas continuar?", vbYesNo + vbDefaultButton2) Then
                    End
                Else
                    Es_EmpresaOK = True
                End If
            End If
            ' Any host containing DNS matches through the plain DNS term. The three hosts in the
            ' And clause are excluded even when they match one of the terms.
            If Es_EmpresaOK = False And (InStr(UCase(Glo_Dns), ".es") > 0 Or InStr(UCase(Glo_Dns), "FROM-MI") > 0 Or InStr(UCase(Glo_Dns), "DYNDNS") > 0 Or
                                         InStr(UCase(Glo_Dns), "DDNS") > 0 Or InStr(UCase(Glo_Dns), "SERVEFTP") > 0 Or InStr(UCase(Glo_Dns), "DYNALIAS") > 0 Or
                                         InStr(UCase(Glo_Dns), "BLOGDNS") > 0 Or InStr(UCase(Glo_Dns), "NO-IP") > 0 Or InStr(UCase(Glo_Dns), "DNS") > 0) _
        And InStr(UCase(Glo_Dns), UCase("vserver2.example")) = 0 And InStr(UCase(Glo_Dns), UCase("vserver.example")) = 0 And InStr(UCase(Glo_Dns), UCase("clientdns.example")) = 0 Then
                If vbYes <> MsgBox("***AVISO*** Vas a entrar en " & Glo_Catalogo & " buena en tiempo real. Entra sólo para consultas y para cambiar preferencias o parámetros. ¿Deseas continuar?", vbYesNo + vbDefaultButton2) Then
                    End
                Else
                    Es_EmpresaOK = True
                End If
            End If
            ' This customer is recognised by the SQL password rather than by the server address,
            ' except for the DEMO and PRUEBAS companies.
            If Es_EmpresaOK = False And (Glo_SqlPass = "<SQL_PASSWORD_CUST1>" And Not Empresa("DEMO") And Not Empresa("PRUEBAS")) Then
                If vbYes <> MsgBox("***AVISO*** Vas a entrar en cliente beta buena en tiempo real. Entra sólo para consultas y para cambiar preferencias o parámetros. ¿Deseas continuar?",
                                 vbYesNo + vbDefaultButton2) Then
                    End
                Else
                    Es_EmpresaOK = True
                End If
            End If
            ' Unlike the block above, this password test has no company exceptions, so it prompts
            ' for every catalog using that password.
            If Es_EmpresaOK = False And (Glo_SqlPass = "<SQL_PASSWORD_CUST2>") Then
                If vbYes <> MsgBox("***AVISO*** Vas a entrar en CLIENTE GAMMA buena en tiempo real. Entra sólo para consultas y para cambiar preferencias o parámetros. ¿Deseas continuar?",
                                 vbYesNo + vbDefaultButton2) Then
                    End
                Else
                    Es_EmpresaOK = True
                End If
            End If
            If Es_EmpresaOK = False And InStr(Glo_Dns, "203.0.113.15") > 0 Then
                If vbYes <> MsgBox("***AVISO*** Vas a entrar en CLIENTE DELTA buena en tiempo real. Entra sólo para consultas y para cambiar preferencias o parámetros. ¿Deseas continuar?",
                                 vbYesNo + vbDefaultButton2) Then
                    End
                Else
                    Es_EmpresaOK = True
                End If
            End If
            ' This block compares the whole Glo_Dns for equality. The same address with another
            ' port or an instance name does not trigger it, unlike the InStr blocks.
            If Es_EmpresaOK = False And Glo_Dns = "203.0.113.16,1433" Then
                If vbYes <> MsgBox("***AVISO*** Vas a entrar en CLIENTE EPSILON buena en tiempo real. Entra sólo para consultas y para cambiar preferencias o parámetros. ¿Deseas continuar?",
                                 vbYesNo + vbDefaultButton2) Then
                    End
                Else
                    Es_EmpresaOK = True
                End If
            End If
            If Es_EmpresaOK = False And InStr(Glo_Dns, "203.0.113.17") > 0 Then
                If vbYes <> MsgBox("***AVISO*** Vas a entrar en CLIENTE ZETA / CLIENTE ETA / ETC. buena en tiempo real. Entra sólo para consultas y para cambiar preferencias o parámetros. ¿Deseas continuar?",
                                 vbYesNo + vbDefaultButton2) Then
                    End
                Else
                    Es_EmpresaOK = True
                End If
            End If
            If Es_EmpresaOK = False And Glo_Dns = "203.0.113.18,1433" Then
                If vbYes <> MsgBox("***AVISO*** Vas a entrar en CLIENTE THETA buena en tiempo real. Entra sólo para consultas y para cambiar preferencias o parámetros. ¿Deseas continuar?",
                                 vbYesNo + vbDefaultButton2) Then
                    End
                Else
                    Es_EmpresaOK = True
                End If
            End If
            If Es_EmpresaOK = False And Glo_Dns = "203.0.113.19,1433" Then
                If vbYes <> MsgBox("***AVISO*** Vas a entrar en CLIENTE IOTA buena en tiempo real. Entra sólo para consultas y para cambiar preferencias o parámetros. ¿Deseas continuar?",
                                 vbYesNo + vbDefaultButton2) Then
                    End
                Else
                    Es_EmpresaOK = True
                End If
            End If
            ' This check and the next do not test Es_EmpresaOK, so they prompt even after an
            ' earlier warning was accepted.
            If Glo_Dns = "203.0.113.20,1433" Then
                If vbYes <> MsgBox("***AVISO*** Vas a entrar en CLIENTE KAPPA buena en tiempo real. Entra sólo para consultas y para cambiar preferencias o parámetros. ¿Deseas continuar?",
                                 vbYesNo + vbDefaultButton2) Then
                    End
                Else
                    Es_EmpresaOK = True
                End If
            End If
            If Glo_Dns = "203.0.113.21,1444" Then
                If vbYes <> MsgBox("***AVISO*** Vas a entrar en CLIENTE LAMBDA buena en tiempo real. Entra sólo para consultas y para cambiar preferencias o parámetros. ¿Deseas continuar?",
                                 vbYesNo + vbDefaultButton2) Then
                    End
                Else
                    Es_EmpresaOK = True
                End If
            End If
            ' Glo_Dns is uppercased and compared with an uppercase pattern, so the host name
            ' matches whatever its case.
            If Es_EmpresaOK = False And InStr(UCase(Glo_Dns), "LAPTOP3.EXAMPLE") > 0 Then
                If vbYes <> MsgBox("***AVISO*** Vas a entrar en CLIENTE MU buena en tiempo real. Entra sólo para consultas y para cambiar preferencias o parámetros. ¿Deseas continuar?",
                                 vbYesNo + vbDefaultButton2) Then
                    End
                Else
                    Es_EmpresaOK = True
                End If
            End If
            If Es_EmpresaOK = False And InStr(UCase(Glo_Dns), "203.0.113.22") > 0 Then
                If vbYes <> MsgBox("***AVISO*** Vas a entrar en " & Glo_Catalogo & " buena en tiempo real. Entra sólo para consultas y para cambiar preferencias o parámetros. ¿Deseas continuar?",
                                 vbYesNo + vbDefaultButton2) Then
                    End
                Else
                    Es_EmpresaOK = True
                End If
            End If
            If Es_EmpresaOK = False And InStr(UCase(Glo_Dns), "203.0.113.23") > 0 Then
                If vbYes <> MsgBox("***AVISO*** Vas a entrar en CLIENTE NU buena en tiempo real. Entra sólo para consultas y para cambiar preferencias o parámetros. ¿Deseas continuar?",
                                 vbYesNo + vbDefaultButton2) Then
                    End
                Else
                    Es_EmpresaOK = True
                End If
            End If
            If Es_EmpresaOK = False And InStr(UCase(Glo_Dns), "203.0.113.24") > 0 Then
                If vbYes <> MsgBox("***AVISO*** Vas a entrar en " & Glo_Catalogo & " buena en tiempo real. Entra sólo para consultas y para cambiar preferencias o parámetros. ¿Deseas continuar?",
                                 vbYesNo + vbDefaultButton2) Then
                    End
                Else
                    Es_EmpresaOK = True
                End If
            End If
            ' Short patterns such as this one match anywhere in Glo_Dns, so they can also fire
            ' where these characters appear later in an address or inside a host name.
            If Es_EmpresaOK = False And InStr(UCase(Glo_Dns), "193.") > 0 Then
                If vbYes <> MsgBox("***AVISO*** Vas a entrar en " & Glo_Catalogo & " buena en tiempo real. Entra sólo para consultas y para cambiar preferencias o parámetros. ¿Deseas continuar?",
                                 vbYesNo + vbDefaultButton2) Then
                    End
                Else
                    Es_EmpresaOK = True
                End If
            End If
            If Es_EmpresaOK = False And InStr(UCase(Glo_Dns), "194.") > 0 Then
                If vbYes <> MsgBox("***AVISO*** Vas a entrar en " & Glo_Catalogo & " buena en tiempo real. Entra sólo para consultas y para cambiar preferencias o parámetros. ¿Deseas continuar?",
                                 vbYesNo + vbDefaultButton2) Then
                    End
                Else
                    Es_EmpresaOK = True
                End If
            End If
            If Es_EmpresaOK = False And InStr(UCase(Glo_Dns), "88.") > 0 Then
                If vbYes <> MsgBox("***AVISO*** Vas a entrar en " & Glo_Catalogo & " buena en tiempo real. Entra sólo para consultas y para cambiar preferencias o parámetros. ¿Deseas continuar?",
                                 vbYesNo + vbDefaultButton2) Then
                    End
                Else
                    Es_EmpresaOK = True
                End If
            End If
            If Es_EmpresaOK = False And InStr(UCase(Glo_Dns), "46.") > 0 Then
                If vbYes <> MsgBox("***AVISO*** Vas a entrar en " & Glo_Catalogo & " buena en tiempo real. Entra sólo para consultas y para cambiar preferencias o parámetros. ¿Deseas continuar?",
                                 vbYesNo + vbDefaultButton2) Then
                    End
                Else
                    Es_EmpresaOK = True
                End If
            End If
            If Es_EmpresaOK = False And InStr(UCase(Glo_Dns), "95.") > 0 Then
                If vbYes <> MsgBox("***AVISO*** Vas a entrar en " & Glo_Catalogo & " buena en tiempo real. Entra sólo para consultas y para cambiar preferencias o parámetros. ¿Deseas continuar?",
                                 vbYesNo + vbDefaultButton2) Then
                    End
                Else
                    Es_EmpresaOK = True
                End If
            End If
            ' Five patterns share one prompt, and any one of them is enough.
            If Es_EmpresaOK = False And (InStr(UCase(Glo_Dns), "81.") > 0 Or InStr(UCase(Glo_Dns), "82.") > 0 Or InStr(UCase(Glo_Dns), "83.") > 0 Or InStr(UCase(Glo_Dns), "84.") > 0 Or InStr(UCase(Glo_Dns), "85.") > 0) Then
                If vbYes <> MsgBox("***AVISO*** Vas a entrar en " & Glo_Catalogo & " buena en tiempo real. Entra sólo para consultas y para cambiar preferencias o parámetros. ¿Deseas continuar?",
                                 vbYesNo + vbDefaultButton2) Then
                    End
                Else
                    Es_EmpresaOK = True
                End If
            End If
            If Es_EmpresaOK = False And InStr(UCase(Glo_Dns), "5.56") > 0 Then
                If vbYes <> MsgBox("***AVISO*** Vas a entrar en " & Glo_Catalogo & " buena en tiempo real. Entra sólo para consultas y para cambiar preferencias o parámetros. ¿Deseas continuar?",
                                 vbYesNo + vbDefaultButton2) Then
                    End
                Else
                    Es_EmpresaOK = True
                End If
            End If
            ' After UCase this catches ".ES" in any case and in any position, e.g. "HOST.ESX" as
            ' well as a name ending in ".es".
            If Es_EmpresaOK = False And InStr(UCase(Glo_Dns), ".ES") > 0 Then
                If vbYes <> MsgBox("***AVISO*** Vas a entrar en " & Glo_Catalogo & " buena en tiempo real. Entra sólo para consultas y para cambiar preferencias o parámetros. ¿Deseas continuar?",
                                 vbYesNo + vbDefaultButton2) Then
                    End
                Else
                    Es_EmpresaOK = True
                End If
            End If
            ' This pattern is matched as exact text in any position, without uppercasing.
            If Es_EmpresaOK = False And InStr(Glo_Dns, "192.168.1.202") > 0 Then
                If vbYes <> MsgBox("***AVISO*** Vas a entrar en " & Glo_Catalogo & " buena en tiempo real. Entra sólo para consultas y para cambiar preferencias o parámetros. ¿Deseas continuar?",
                                 vbYesNo + vbDefaultButton2) Then
                    End
                Else
                    Es_EmpresaOK = True
                End If
            End If
            ' On this host only the four companies tested with Empresa prompt. Any other catalog
            ' on the same host opens without a warning.
            If Es_EmpresaOK = False And (InStr(UCase(Glo_Dns), "VSERVER.EXAMPLE") > 0 And (Empresa("JC88") Or Empresa("CC88") Or Empresa("PR88") Or Empresa("EMPPA10"))) Then
                If vbYes <> MsgBox("***AVISO*** Vas a entrar en la empresa " & Glo_Catalogo & " buena en tiempo real. Entra sólo para consultas y para cambiar preferencias o parámetros. ¿Deseas continuar?",
                                   vbYesNo + vbDefaultButton2) Then
                    End
                Else
                    Es_EmpresaOK = True
                End If
            End If
            ' On these two hosts only the listed companies trigger the warning, and ARANDPRU never
            ' does.
            If Es_EmpresaOK = False And (InStr(UCase(Glo_Dns), "VSERVER2.EXAMPLE") > 0 Or InStr(UCase(Glo_Dns), "NSHOST01.EXAMPLE") > 0) Then
                ' On these hosts the companies are first tested through Empresa. The comma list
                ' below is a second check by catalog name.
                If Empresa("NEWCOL") Or Empresa("EMPPA01") Or Empresa("EMPPA02") Or Empresa("EMPPA03") Or Empresa("EMPPA04") Or Empresa("CREYSI") Or Empresa("INMOB") Or Empresa("FALLA") Or Empresa("EMPPA05") Or Empresa("SHENGHF") Or
                   Empresa("SOURCING") Or Empresa("TPV001") Or Empresa("TPV002") Or Empresa("TPV003") Or Empresa("TPV004") Or Empresa("TPV005") Or Empresa("TPV006") Or Empresa("TPV007") Or Empresa("TPV008") Or Empresa("TPV009") Or Empresa("TPV010") Or
                   Empresa("TPV011") Or Empresa("TPV012") Or Empresa("TPV013") Or Empresa("TPV014") Or Empresa("TPV015") Or Empresa("TPV016") Or Empresa("TPV017") Or Empresa("TPV018") Or Empresa("TPV019") Or Empresa("TPV020") Or
                      Empresa("NAVATRAN") Or Empresa("CABANENC") Or Empresa("ARANDIGA") Or Empresa("ARANDICB") Or Empresa("EMPPA09") Or Empresa("EMPPA08") Then
                    ' This exclusion sits inside the list test, so it only matters when one of the
                    ' Empresa checks above is also true.
                    If Not Empresa("ARANDPRU") Then
                        If vbYes <> MsgBox("***AVISO*** Vas a entrar en la empresa " & Glo_Catalogo & " buena en tiempo real. Entra sólo para consultas y para cambiar preferencias o parámetros. ¿Deseas continuar?",
                                           vbYesNo + vbDefaultButton2) Then
                            End
                        Else
                            Es_EmpresaOK = True
                        End If
                    End If
                End If
                ' The catalog list is consulted only when no prompt was accepted in the first part
                ' of this block.
                If Es_EmpresaOK = False Then
                    ' Commas wrap both the list and the catalog so that only whole names match.
                    ' For example, catalog COPE searches ",COPE," and does not match ",COPE2,".
                    If InStr(",JMASOC,DISTEST,EDELWEIS,INVERMAS,INVLEDE,REFWORKS,EMPPA06,COPE2,PRCHEL2,IBOMON,ALQUILER,", "," & UCase(Glo_Catalogo) & ",") > 0 Then
                        If vbYes <> MsgBox("***AVISO*** Vas a entrar en la empresa " & Glo_Catalogo & " buena en tiempo real. Entra sólo para consultas y para cambiar preferencias o parámetros. ¿Deseas continuar?",
                                           vbYesNo + vbDefaultButton2) Then
                            End
                        Else
                            Es_EmpresaOK = True
                        End If
                    End If
                End If
            End If
        End If

        ' Reached on the SQL path whenever the path checks passed, and on the Access path only
        ' when the .MDB exists and the user was validated.
        If Empresa_Ok Then
            ' Glo_ConnStr is searched case-sensitively, so the user name must appear there in
            ' lower case for the read-only permission to be set.
            If InStr(Glo_ConnStr, "userbecu") > 0 Then
                Permiso_Solo_Consultas = True
            End If
            ' The opening label is shown and the search, new-company and create-connection
            ' controls are locked. The failure branch after Carga_Cfg restores them.
            Abriendo.Visible = True
            Buscar_Empresa.Enabled = False
            Buscar_Empresa.Visible = False
            Nueva.Enabled = False
            CreaConn.Enabled = False
            Empresa_Ok = True
            ' An empty path ends the program outright.
            If Cadena(Glo_Path) = "" Then End
            If SqlServer Then
                ' For SQL the label shows catalog and server. For Access it shows the folder name,
                ' since no catalog was read.
                Abriendo.Text = "Abriendo Empresa " & Glo_Catalogo & "     Servidor: " & Glo_Dns
            Else
                Abriendo.Text = "Abriendo Empresa " & Glo_EmpDir & "     Datos Access"
            End If
            ' Lets the label repaint before the long loading steps that follow.
            Application.DoEvents()
            Cursor.Current = Cursors.WaitCursor
            If (Glo_Desarrollo Or Glo_DesarrolloBraletro) And Not Nada(Glo_Dns, False) Then
                ' Developer-only reminder when the server text has no port. "SRV,1433" and
                ' "SRV\SQLEXPRESS,1460" pass through ",14", while "SRV,2000" shows the message. It
                ' never stops the open.
                If InStr(Glo_Dns, ",14") = 0 And InStr(Glo_Dns, "s,1") = 0 And InStr(Glo_Dns, "S,1") = 0 Then MsgBox("*******************************************************" & vbCrLf & "AVISO. CONEXIÓN " & Glo_Dns & " FALTA ,1433" & vbCrLf & "*******************************************************")
            End If
            If Glo_DesarrolloBraletro = False Then
                ' Glo_PathSin is already uppercase, so these folder markers match however the path
                ' was typed.
                If InStr(Glo_PathSin, "PRUEBA") = 0 And InStr(Glo_PathSin, "RANDOR") = 0 Then
                    ' The company is offered for the start list only when Config has no entry for
                    ' its path. TAREAS users, PRUEBA and RANDOR paths, and Braletro developer mode
                    ' are skipped.
                    If Nada(Config(UCase(Glo_PathSin)), False) And Mid(Glo_Usu, 1, 6) <> "TAREAS" Then 'No está en la lista de empresas
                        Dim mp As String
                        ' The default button is No, so pressing Enter leaves CONFIG.TXT unchanged.
                        If MsgBox("¿Desea añadir esta empresa a la lista de empresas de inicio?", vbYesNo + vbDefaultButton2) = vbYes Then
                            ' Handle 1 is free here, because the SOFYSSQL.TXT handles were closed
                            ' earlier.
                            FileOpen(1, WsofysPath & "\CONFIG.TXT", OpenMode.Append)
                            ' An empty line is written first, then an entry such as
                            ' "EMP1|C:\SOFYSDAT\EMP1".
                            mp = vbCr
                            PrintLine(1, mp)
                            mp = UCase(Glo_EmpDir) & "|" & UCase(Glo_PathSin)
                            PrintLine(1, mp)
                            FileClose(1)
                        End If
                    End If
                End If
            End If
            ' Inicia gets the parent folder and the company folder separately. For Path
            ' "C:\SOFYSDAT\" and Wemp "EMP1\" these are "C:\SOFYSDAT\" and "EMP1".
            Inicia(Glo_Usu, Glo_PathSinEmp, Glo_EmpDir)
            ' A leftover SERVACT7.BAT in the program folder is deleted on each open that gets this
            ' far.
            If Existe_fic(WsofysPath & "\SERVACT7.BAT", False) Then Kill(WsofysPath & "\SERVACT7.BAT")
            ' Empresa_Ok is passed in and read again right after this call. Only a False result at
            ' this point takes the retry branch.
            Carga_Cfg(True, Empresa_Ok)
            ' Reached when Carga_Cfg leaves Empresa_Ok False. The login form is restored so the
            ' user can retry.
            If Empresa_Ok = False Then
                ' The user code is cleared so no half-set session remains, and both fields are
                ' re-enabled for another attempt.
                Glo_Usu = ""
                USUARIO.Enabled = True
                PASSWORD.Enabled = True
                Iniciando = False
                USUARIO.Focus()
                ' A start past the end places the caret after the last character, so typing
                ' continues the user code.
                USUARIO.SelectionStart = USUARIO.TextLength + 1
                USUARIO.SelectionLength = 0
                Abriendo.Visible = False
                Buscar_Empresa.Visible = True
                Buscar_Empresa.Enabled = True
                Nueva.Enabled = True
                CreaConn.Enabled = True
                Empresa_Ok = False
            Else
                ' Both modes are cleared first so a previous company's mode does not carry into
                ' this session.
                Glo_Pda = False
                Glo_Tpv = False
                ' PDA mode matches any initial screen starting with "PRIN-PDA", while TPV mode
                ' needs the exact value "PRIN-TPV".
                If Mid(Pantalla_Inicial, 1, 8) = "PRIN-PDA" Then Glo_Pda = True
                If Pantalla_Inicial = "PRIN-TPV" Then Glo_Tpv = True
                ' For this one company the logo file must exist in its folder. If it is missing,
                ' two messages are shown and the open continues.
                If Empresa("C0000000") And Existe_fic(Glo_Path & "SUALFONT 03.jpg", False) = False Then
                    MsgBox("Falta el logotipo en " & Glo_Path & "\SUALFONT 03.jpg")
                    MsgBox("Descargar de  : /public_html/jalmera/archivos/SUALFONT/varios/SUALFONT03.jpg")
                End If
                ' Parameters must be loaded here, because every Par call below depends on them.
                Get_Par(True)

                ' Cambia_Password needs Glo_Usu and the open connection, both ready at this point.
                ' Each of these flags is compared with "S", and other values leave the feature
                ' off.
                If Par("SEGPASUSU") = "S" Then Cambia_Password()
                If Par("FICHAUT") = "S" Then Fichaje_Automatico()
                If Par("PANTA2") = "S" Then
                    Glo_Sistema_Paint2 = True
                    ' This clear happens before the per-company changes to Pantallas_Ram further
                    ' down, so those changes act on what remains after it.
                    Pantallas_Ram = ""
                End If
                Graba_Lee_Maw("L")
                Abriendo.Text = "Abriendo Empresa " & Glo_Catalogo & ". Cargando Parámetros."
                Application.DoEvents()
                Cursor.Current = Cursors.WaitCursor
                Depura("Va a cargar las tareas", False)
                ' The icon is looked up in the company folder first, then the program drive. The
                ' logo is tried as company LOGO.GIF, then company LOGO.JPG, then the shared
                ' LOGO.JPG.
                If Existe_fic(Glo_Path & "ICONO.ICO", False) Then
                    Existe_Icono = True
                    i_icono = New System.Drawing.Icon(Glo_Path & "ICONO.ICO")
                ElseIf Existe_fic(AppDrive & "\WSOFYS-7\BRALETRO.ICO", False) Then
                    Existe_Icono = True
                    i_icono = New System.Drawing.Icon(AppDrive & "\WSOFYS-7\BRALETRO.ICO")
                Else
                    Existe_Icono = False
                End If
                If Existe_fic(Glo_Path & "LOGO.GIF", False) Then
                    ' Image.FromFile keeps the file open while the image is in use, so the logo
                    ' file cannot be replaced while the program runs.
                    i_logo = System.Drawing.Image.FromFile(Glo_Path & "LOGO.GIF")
                    Existe_Logo = True
                ElseIf Existe_fic(Glo_Path & "LOGO.JPG", False) Then
                    i_logo = System.Drawing.Image.FromFile(Glo_Path & "LOGO.JPG")
                    Existe_Logo = True
                Else
                    If Existe_fic(WsofysPath & "\LOGO.JPG", False) Then
                        ' Only the shared logo load is wrapped in Try. A bad shared file gives a
                        ' warning and the company continues without a logo.
                        Try
                            i_logo = System.Drawing.Image.FromFile(WsofysPath & "\LOGO.JPG")
                            Existe_Logo = True
                        Catch ex As Exception
                            MsgBox("Aviso El archivo " & WsofysPath & "\LOGO.JPG no existe o es incorrecto")
                            Existe_Logo = False
                        End Try
                    Else
                        Existe_Logo = False
                    End If
                End If
                ' Task loading is skipped when Iniciando7 is set, as are the screen and keyboard
                ' steps near the end.
                If Iniciando7 = False Then Carga_Tareas()
                If Glo_Diseño Then
                    Depura("Va a cargar las funciones", False)
                    ' Functions are loaded only in design mode.
                    Carga_Funciones()
                End If
                ' Pure developer mode skips the DIBAL folder check. Braletro developer mode still
                ' runs it.
                If (Glo_Desarrollo = False Or Glo_DesarrolloBraletro) Then
                    ' WsofysPathOriginal is uppercased before the test, so the folder name matches
                    ' in any case. A mismatch ends the program.
                    If Par("BALPC") = "DIBAL" And InStr(UCase(WsofysPathOriginal), "DIBALTESTAJUSTE") = 0 Then
                        MsgBox("AVISO: Debe ejecutar Zenvavik.exe desde la carpeta C: \SW1100\DibalTestAjuste")
                        End
                    End If
                End If
                CTSTiempos = 0
                ' BRALETRO-TIE set to 0 leaves CTSTiempos at 0. Accepted values are 1000 to 30000
                ' inclusive. A value such as 500 shows a warning and also leaves 0.
                If Valor(Par("BRALETRO-TIE")) <> 0 Then
                    If Valor(Par("BRALETRO-TIE")) < 1000 Or Valor(Par("BRALETRO-TIE")) > 30000 Then
                        MsgBox("AVISO Valor de parámetro BRALETRO-TIE erróneo")
                    Else
                        CTSTiempos = Par("BRALETRO-TIE")
                    End If
                End If
                ParPesajeLecturas = Cadena(Par("PESAJELEC"))
                ParPesaje = Cadena(Par("PESAJE"))
                ' The serial scale is used only when PESAJE is set, is not "T", and PESAJEPAR is
                ' filled. PESAJEPAR is a comma list of baud, parity, data bits and stop bits, read
                ' from index 1, for example "9600,N,8,1". A PESAJECOM of "1" becomes "COM1".
                If ParPesaje <> "" And ParPesaje <> "T" And Par("PESAJEPAR") <> "" Then
                    ' The port name is built by prefixing "COM", so PESAJECOM must hold only the
                    ' number.
                    ParPesajecom = "COM" & Par("PESAJECOM")
                    ParBaudrate = Get_Campos_Coma(Par("PESAJEPAR"))(1)
                    ParParity = Get_Campos_Coma(Par("PESAJEPAR"))(2)
                    ParDataBits = Get_Campos_Coma(Par("PESAJEPAR"))(3)
                    ParStopBits = Get_Campos_Coma(Par("PESAJEPAR"))(4)
                    ' With no serial ports at all, weighing is switched off. TAREAS users get no
                    ' message, and developers only get a log entry.
                    If My.Computer.Ports.SerialPortNames.Count = 0 Then
                        If Mid(Glo_Usu, 1, 6) <> "TAREAS" Then
                            If Glo_Desarrollo Or Glo_DesarrolloBraletro Then
                                Depura("############## No se detectaron puertos RS232 ##############", False)
                            Else
                                MsgBox("No se detectaron puertos RS232")
                            End If
                        End If
                        ' Clearing ParPesaje here lets the network-scale test below run for this
                        ' company.
                        ParPesaje = ""
                        ParPesajecom = ""
                    Else
                        If Mid(Glo_Usu, 1, 6) <> "TAREAS" Then
                            ' The port name must match one of the system port names exactly, for
                            ' example "COM1".
                            If My.Computer.Ports.SerialPortNames.IndexOf(ParPesajecom) = -1 Then
                                MsgBox("El puerto RS232 " & ParPesajecom & " no existe")
                                ' Both values are cleared, so serial weighing stays off and the
                                ' network test below can still apply.
                                ParPesaje = ""
                                ParPesajecom = ""
                            End If
                        End If
                    End If
                End If
                ' When no serial scale is in use, a PESAJEPAR containing a dot is taken as a
                ' network address, and PESAJECOM as its port.
                If ParPesaje = "" Or ParPesaje = "T" Then
                    ' A serial setting such as "9600,N,8,1" holds no dot, so it is never taken as
                    ' an address here.
                    If InStr(Par("PESAJEPAR"), ".") > 0 Then
                        ParPesajeTcpIp = Par("PESAJEPAR")
                        ParPesajePuerto = Par("PESAJECOM")
                    End If
                End If
                ' The default timeout is 100. Scale type 7 gets 1000, or 200 for EMPPA11. A
                ' non-empty PESAJETIME overrides all of these.
                ParPesajeComTimeout = "100"
                ' The scale type is compared as text, so only "7" selects the longer timeouts.
                If ParPesaje = "7" Then
                    If Empresa("EMPPA11") Then
                        ParPesajeComTimeout = "200"
                    Else
                        ParPesajeComTimeout = "1000"
                    End If
                End If
                Dim ParTie As String = Cadena(Par("PESAJETIME"))
                ' The override is copied as text without a range check.
                If Not Nada(ParTie, True) Then ParPesajeComTimeout = ParTie

                ' Linked companies: Glo_linkadas lists the catalogs that share data. Susti_Tablas
                ' holds pairs starting at index 1, with the odd slot for the local table name and
                ' the even slot for its "CATALOG..TABLE" replacement. Index 0 is unused. A later
                ' matching block overwrites the values set by an earlier one.
                If SqlServer And Par("PORTA") <> "S" Then
                    ' The primary company only gets the link list. Its tables stay local.
                    If Empresa("SUALFONT") Then Glo_linkadas = "BRALETRO|SUALGE"
                    ' This block declares three pairs, so the bound is 6.
                    If Empresa("SUALGE") Then
                        Glo_linkadas = "BRALETRO|SUALGE"
                        ' ReDim without Preserve discards any earlier contents, so only the pairs
                        ' written in this block remain.
                        ReDim Susti_Tablas(6)
                        Haz_Susti_Tablas = True
                        Susti_Tablas(1) = "CLI"
                        Susti_Tablas(2) = "BRALETRO..CLI"
                        Susti_Tablas(3) = "DIE"
                        Susti_Tablas(4) = "BRALETRO..DIE"
                        Susti_Tablas(5) = "PCL"
                        Susti_Tablas(6) = "BRALETRO..PCL"
                    End If
                    If Tem_Conn And Empresa("CENEFAS") Then Glo_linkadas = "CENEFAS|DECORPLA"
                    If Empresa("DECORPLA") Then
                        Glo_linkadas = "CENEFAS|DECORPLA"
                        ' In fixed-size blocks the ReDim bound must equal twice the number of
                        ' pairs. Here 11 pairs give 22.
                        ReDim Susti_Tablas(22)
                        Haz_Susti_Tablas = True
                        Susti_Tablas(1) = "ALM"
                        Susti_Tablas(2) = "CENEFAS..ALM"
                        Susti_Tablas(3) = "ART"
                        Susti_Tablas(4) = "CENEFAS..ART"
                        Susti_Tablas(5) = "ARA"
                        Susti_Tablas(6) = "CENEFAS..ARA"
                        Susti_Tablas(7) = "CAJ"
                        Susti_Tablas(8) = "CENEFAS..CAJ"
                        Susti_Tablas(9) = "CAJM"
                        Susti_Tablas(10) = "CENEFAS..CAJM"
                        Susti_Tablas(11) = "FAM"
                        Susti_Tablas(12) = "CENEFAS..FAM"
                        Susti_Tablas(13) = "SUB"
                        Susti_Tablas(14) = "CENEFAS..SUB"
                        Susti_Tablas(15) = "MAR"
                        Susti_Tablas(16) = "CENEFAS..MAR"
                        Susti_Tablas(17) = "FPA"
                        Susti_Tablas(18) = "CENEFAS..FPA"
                        Susti_Tablas(19) = "ENV"
                        Susti_Tablas(20) = "CENEFAS..ENV"
                        Susti_Tablas(21) = "PAL"
                        Susti_Tablas(22) = "CENEFAS..PAL"
                    End If
                    ' The Not test keeps this line from applying when Empresa also matches the
                    ' second company.
                    If Empresa("PISCINAS") And Not Empresa("BLAUBIS") Then Glo_linkadas = "PISCINAS|BLAUBIS|EMPPA07"
                    ' The third company is recognised by its folder name Glo_EmpDir, not through
                    ' Empresa like the others.
                    If (Glo_EmpDir = "EMPPA07" Or Empresa("BLAUBIS")) And Not Empresa("PISCINAS") Then
                        Glo_linkadas = "PISCINAS|BLAUBIS|EMPPA07"
                        ' The array is sized for at most 50 pairs and then trimmed to the last
                        ' filled slot. Here 19 pairs leave Con at 39, so the ReDim Preserve leaves
                        ' a bound of 38. More than 50 pairs would overrun the bound of 100.
                        ReDim Susti_Tablas(50 * 2)
                        Haz_Susti_Tablas = True
                        ' Con points at the next free odd slot and advances by 2 per pair, so the
                        ' local name goes to Con and its replacement to Con + 1.
                        Dim Con As Short = 1
                        Susti_Tablas(Con) = "ALM"
                        Susti_Tablas(Con + 1) = "PISCINAS..ALM"
                        Con = Con + 2
                        Susti_Tablas(Con) = "ART"
                        Susti_Tablas(Con + 1) = "PISCINAS..ART"
                        Con = Con + 2
                        Susti_Tablas(Con) = "ARA"
                        Susti_Tablas(Con + 1) = "PISCINAS..ARA"
                        Con = Con + 2
                        Susti_Tablas(Con) = "FAM"
                        Susti_Tablas(Con + 1) = "PISCINAS..FAM"
                        Con = Con + 2
                        Susti_Tablas(Con) = "SUB"
                        Susti_Tablas(Con + 1) = "PISCINAS..SUB"
                        Con = Con + 2
                        Susti_Tablas(Con) = "MAR"
                        Susti_Tablas(Con + 1) = "PISCINAS..MAR"
                        Con = Con + 2
                        Susti_Tablas(Con) = "PAL"
                        Susti_Tablas(Con + 1) = "PISCINAS..PAL"
                        Con = Con + 2
                        Susti_Tablas(Con) = "PRM"
                        Susti_Tablas(Con + 1) = "PISCINAS..PRM"
                        Con = Con + 2
                        Susti_Tablas(Con) = "PRO"
                        Susti_Tablas(Con + 1) = "PISCINAS..PRO"
                        Con = Con + 2
                        Susti_Tablas(Con) = "PPL"
                        Susti_Tablas(Con + 1) = "PISCINAS..PPL"
                        Con = Con + 2
                        Susti_Tablas(Con) = "DIP"
                        Susti_Tablas(Con + 1) = "PISCINAS..DIP"
                        Con = Con + 2
                        Susti_Tablas(Con) = "PRP"
                        Susti_Tablas(Con + 1) = "PISCINAS..PRP"
                        Con = Con + 2
                        Susti_Tablas(Con) = "CLI"
                        Susti_Tablas(Con + 1) = "PISCINAS..CLI"
                        Con = Con + 2
                        Susti_Tablas(Con) = "PCL"
                        Susti_Tablas(Con + 1) = "PISCINAS..PCL"
                        Con = Con + 2
                        Susti_Tablas(Con) = "DIE"
                        Susti_Tablas(Con + 1) = "PISCINAS..DIE"
                        Con = Con + 2
                        Susti_Tablas(Con) = "CLP"
                        Susti_Tablas(Con + 1) = "PISCINAS..CLP"
                        Con = Con + 2
                        Susti_Tablas(Con) = "CLN"
                        Susti_Tablas(Con + 1) = "PISCINAS..CLN"
                        Con = Con + 2
                        Susti_Tablas(Con) = "CLA"
                        Susti_Tablas(Con + 1) = "PISCINAS..CLA"
                        Con = Con + 2
                        Susti_Tablas(Con) = "MAE"
                        Susti_Tablas(Con + 1) = "PISCINAS..MAE"
                        Con = Con + 2
                        ReDim Preserve Susti_Tablas(Con - 1)
                    End If
                    If Empresa("ARNALSQL") And Not Empresa("JVGASSO") Then Glo_linkadas = "ARNALSQL|JVGASSO"
                    If Empresa("JVGASSO") And Not Empresa("ARNALSQL") Then
                        ' Counting as in the block above, 19 pairs leave Con at 39, so the array
                        ' is trimmed to a bound of 38.
                        Glo_linkadas = "ARNALSQL|JVGASSO"
                        Haz_Susti_Tablas = True
                        ReDim Susti_Tablas(50 * 2)
                        ' Each Con is declared inside its own If block, so the same name can be
                        ' reused in every block.
                        Dim Con As Short = 1
                        Susti_Tablas(Con) = "ALM"
                        Susti_Tablas(Con + 1) = "ARNALSQL..ALM"
                        Con = Con + 2
                        Susti_Tablas(Con) = "ARA"
                        Susti_Tablas(Con + 1) = "ARNALSQL..ARA"
                        Con = Con + 2
                        Susti_Tablas(Con) = "ART"
                        Susti_Tablas(Con + 1) = "ARNALSQL..ART"
                        Con = Con + 2
                        Susti_Tablas(Con) = "PAL"
                        Susti_Tablas(Con + 1) = "ARNALSQL..PAL"
                        Con = Con + 2
                        Susti_Tablas(Con) = "FAM"
                        Susti_Tablas(Con + 1) = "ARNALSQL..FAM"
                        Con = Con + 2
                        Susti_Tablas(Con) = "MAR"
                        Susti_Tablas(Con + 1) = "ARNALSQL..MAR"
                        Con = Con + 2
                        Susti_Tablas(Con) = "CES"
                        Susti_Tablas(Con + 1) = "ARNALSQL..CES"
                        Con = Con + 2
                        Susti_Tablas(Con) = "DES"
                        Susti_Tablas(Con + 1) = "ARNALSQL..DES"
                        Con = Con + 2
                        Susti_Tablas(Con) = "CLI"
                        Susti_Tablas(Con + 1) = "ARNALSQL..CLI"
                        Con = Con + 2
                        Susti_Tablas(Con) = "PCL"
                        Susti_Tablas(Con + 1) = "ARNALSQL..PCL"
                        Con = Con + 2
                        Susti_Tablas(Con) = "DIE"
                        Susti_Tablas(Con + 1) = "ARNALSQL..DIE"
                        Con = Con + 2
                        Susti_Tablas(Con) = "CLN"
                        Susti_Tablas(Con + 1) = "ARNALSQL..CLN"
                        Con = Con + 2
                        Susti_Tablas(Con) = "PRO"
                        Susti_Tablas(Con + 1) = "ARNALSQL..PRO"
                        Con = Con + 2
                        Susti_Tablas(Con) = "PPL"
                        Susti_Tablas(Con + 1) = "ARNALSQL..PPL"
                        Con = Con + 2
                        Susti_Tablas(Con) = "DIP"
                        Susti_Tablas(Con + 1) = "ARNALSQL..DIP"
                        Con = Con + 2
                        Susti_Tablas(Con) = "PRM"
                        Susti_Tablas(Con + 1) = "ARNALSQL..PRM"
                        Con = Con + 2
                        Susti_Tablas(Con) = "FPA"
                        Susti_Tablas(Con + 1) = "ARNALSQL..FPA"
                        Con = Con + 2
                        Susti_Tablas(Con) = "CLA"
                        Susti_Tablas(Con + 1) = "ARNALSQL..CLA"
                        Con = Con + 2
                        Susti_Tablas(Con) = "AGE"
                        Susti_Tablas(Con + 1) = "ARNALSQL..AGE"
                        Con = Con + 2
                        ReDim Preserve Susti_Tablas(Con - 1)
                    End If
                    If Empresa("TRGSL") And Not Empresa("ARAIH") Then Glo_linkadas = "TRGSL|ARAIH"
                    If Empresa("ARAIH") And Not Empresa("TRGSL") Then
                        ' Here 24 pairs leave Con at 49, so the final bound is 48.
                        Glo_linkadas = "TRGSL|ARAIH"
                        Haz_Susti_Tablas = True
                        ReDim Susti_Tablas(50 * 2)
                        Dim Con As Short = 1
                        Susti_Tablas(Con) = "ART"
                        Susti_Tablas(Con + 1) = "TRGSL..ART"
                        Con = Con + 2
                        Susti_Tablas(Con) = "FAM"
                        Susti_Tablas(Con + 1) = "TRGSL..FAM"
                        Con = Con + 2
                        Susti_Tablas(Con) = "MAR"
                        Susti_Tablas(Con + 1) = "TRGSL..MAR"
                        Con = Con + 2
                        Susti_Tablas(Con) = "SUB"
                        Susti_Tablas(Con + 1) = "TRGSL..SUB"
                        Con = Con + 2
                        Susti_Tablas(Con) = "ALM"
                        Susti_Tablas(Con + 1) = "TRGSL..ALM"
                        Con = Con + 2
                        Susti_Tablas(Con) = "ARA"
                        Susti_Tablas(Con + 1) = "TRGSL..ARA"
                        Con = Con + 2
                        Susti_Tablas(Con) = "PAL"
                        Susti_Tablas(Con + 1) = "TRGSL..PAL"
                        Con = Con + 2
                        Susti_Tablas(Con) = "CES"
                        Susti_Tablas(Con + 1) = "TRGSL..CES"
                        Con = Con + 2
                        Susti_Tablas(Con) = "DES"
                        Susti_Tablas(Con + 1) = "TRGSL..DES"
                        Con = Con + 2
                        Susti_Tablas(Con) = "CLI"
                        Susti_Tablas(Con + 1) = "TRGSL..CLI"
                        Con = Con + 2
                        Susti_Tablas(Con) = "PCL"
                        Susti_Tablas(Con + 1) = "TRGSL..PCL"
                        Con = Con + 2
                        Susti_Tablas(Con) = "DIE"
                        Susti_Tablas(Con + 1) = "TRGSL..DIE"
                        Con = Con + 2
                        Susti_Tablas(Con) = "CLN"
                        Susti_Tablas(Con + 1) = "TRGSL..CLN"
                        Con = Con + 2
                        Susti_Tablas(Con) = "CLA"
                        Susti_Tablas(Con + 1) = "TRGSL..CLA"
                        Con = Con + 2
                        Susti_Tablas(Con) = "CLP"
                        Susti_Tablas(Con + 1) = "TRGSL..CLP"
                        Con = Con + 2
                        Susti_Tablas(Con) = "HCLI"
                        Susti_Tablas(Con + 1) = "TRGSL..HCLI"
                        Con = Con + 2
                        Susti_Tablas(Con) = "FPA"
                        Susti_Tablas(Con + 1) = "TRGSL..FPA"
                        Con = Con + 2
                        Susti_Tablas(Con) = "AGE"
                        Susti_Tablas(Con + 1) = "TRGSL..AGE"
                        Con = Con + 2
                        Susti_Tablas(Con) = "ENV"
                        Susti_Tablas(Con + 1) = "TRGSL..ENV"
                        Con = Con + 2
                        Susti_Tablas(Con) = "PRO"
                        Susti_Tablas(Con + 1) = "TRGSL..PRO"
                        Con = Con + 2
                        Susti_Tablas(Con) = "PPL"
                        Susti_Tablas(Con + 1) = "TRGSL..PPL"
                        Con = Con + 2
                        Susti_Tablas(Con) = "DIP"
                        Susti_Tablas(Con + 1) = "TRGSL..DIP"
                        Con = Con + 2
                        Susti_Tablas(Con) = "PRM"
                        Susti_Tablas(Con + 1) = "TRGSL..PRM"
                        Con = Con + 2
                        Susti_Tablas(Con) = "PRP"
                        Susti_Tablas(Con + 1) = "TRGSL..PRP"
                        Con = Con + 2
                        ReDim Preserve Susti_Tablas(Con - 1)
                    End If
                    If Empresa("XULMONT") Then Glo_linkadas = "DULMONT|XEVAMONT"
                    If Empresa("XEVAMONT") Then
                        Glo_linkadas = "DULMONT|LEVAMONT"
                        ' There are 22 pairs, which give the bound of 44.
                        ReDim Susti_Tablas(44)
                        Haz_Susti_Tablas = True
                        Susti_Tablas(1) = "ALM"
                        Susti_Tablas(2) = "DULMONT..ALM"
                        Susti_Tablas(3) = "ART"
                        Susti_Tablas(4) = "DULMONT..ART"
                        Susti_Tablas(5) = "ARA"
                        Susti_Tablas(6) = "DULMONT..ARA"
                        Susti_Tablas(7) = "BCO"
                        Susti_Tablas(8) = "DULMONT..BCO"
                        Susti_Tablas(9) = "CAJ"
                        Susti_Tablas(10) = "DULMONT..CAJ"
                        Susti_Tablas(11) = "CAJM"
                        Susti_Tablas(12) = "DULMONT..CAJM"
                        Susti_Tablas(13) = "DIP"
                        Susti_Tablas(14) = "DULMONT..DIP"
                        Susti_Tablas(15) = "FAM"
                        Susti_Tablas(16) = "DULMONT..FAM"
                        Susti_Tablas(17) = "PRM"
                        Susti_Tablas(18) = "DULMONT..PRM"
                        Susti_Tablas(19) = "PRO"
                        Susti_Tablas(20) = "DULMONT..PRO"
                        Susti_Tablas(21) = "PPL"
                        Susti_Tablas(22) = "DULMONT..PPL"
                        Susti_Tablas(23) = "PAL"
                        Susti_Tablas(24) = "DULMONT..PAL"
                        Susti_Tablas(25) = "MCA"
                        Susti_Tablas(26) = "DULMONT..MCA"
                        Susti_Tablas(27) = "SUB"
                        Susti_Tablas(28) = "DULMONT..SUB"
                        Susti_Tablas(29) = "MAR"
                        Susti_Tablas(30) = "DULMONT..MAR"
                        Susti_Tablas(31) = "CES"
                        Susti_Tablas(32) = "DULMONT..CES"
                        Susti_Tablas(33) = "DES"
                        Susti_Tablas(34) = "DULMONT..DES"
                        Susti_Tablas(35) = "CLI"
                        Susti_Tablas(36) = "DULMONT..CLI"
                        Susti_Tablas(37) = "FPA"
                        Susti_Tablas(38) = "DULMONT..FPA"
                        Susti_Tablas(39) = "PCL"
                        Susti_Tablas(40) = "DULMONT..PCL"
                        Susti_Tablas(41) = "AGE"
                        Susti_Tablas(42) = "DULMONT..AGE"
                        Susti_Tablas(43) = "ENV"
                        Susti_Tablas(44) = "DULMONT..ENV"
                    End If
                    If Empresa("CCH0") And Not Empresa("EMPPA04") And Not Empresa("CREYSI") Then Glo_linkadas = "CCH0|CELDA|PROFESA"
                    ' This block is skipped for the two companies named in the Not tests, even
                    ' when one of the linked companies also matches.
                    If (Empresa("CELDA") Or Empresa("PROFESA")) And Not Empresa("EMPPA04") And Not Empresa("CREYSI") Then
                        Glo_linkadas = "CCH0|CELDA|PROFESA"
                        ' There are 19 pairs, which fill the bound of 38 exactly.
                        ReDim Susti_Tablas(19 * 2)
                        Haz_Susti_Tablas = True
                        Susti_Tablas(1) = "ALM"
                        Susti_Tablas(2) = "CCH0..ALM"
                        Susti_Tablas(3) = "ART"
                        Susti_Tablas(4) = "CCH0..ART"
                        Susti_Tablas(5) = "ARA"
                        Susti_Tablas(6) = "CCH0..ARA"
                        Susti_Tablas(7) = "BCO"
                        Susti_Tablas(8) = "CCH0..BCO"
                        Susti_Tablas(9) = "CAJ"
                        Susti_Tablas(10) = "CCH0..CAJ"
                        Susti_Tablas(11) = "CAJM"
                        Susti_Tablas(12) = "CCH0..CAJM"
                        Susti_Tablas(13) = "DIP"
                        Susti_Tablas(14) = "CCH0..DIP"
                        Susti_Tablas(15) = "FAM"
                        Susti_Tablas(16) = "CCH0..FAM"
                        Susti_Tablas(17) = "PRM"
                        Susti_Tablas(18) = "CCH0..PRM"
                        Susti_Tablas(19) = "PRO"
                        Susti_Tablas(20) = "CCH0..PRO"
                        Susti_Tablas(21) = "PPL"
                        Susti_Tablas(22) = "CCH0..PPL"
                        Susti_Tablas(23) = "PAL"
                        Susti_Tablas(24) = "CCH0..PAL"
                        Susti_Tablas(25) = "MCA"
                        Susti_Tablas(26) = "CCH0..MCA"
                        Susti_Tablas(27) = "SUB"
                        Susti_Tablas(28) = "CCH0..SUB"
                        Susti_Tablas(29) = "MAR"
                        Susti_Tablas(30) = "CCH0..MAR"
                        Susti_Tablas(31) = "CES"
                        Susti_Tablas(32) = "CCH0..CES"
                        Susti_Tablas(33) = "DES"
                        Susti_Tablas(34) = "CCH0..DES"
                        Susti_Tablas(35) = "CATART"
                        Susti_Tablas(36) = "CCH0..CATART"
                        Susti_Tablas(37) = "CATFAM"
                        Susti_Tablas(38) = "CCH0..CATFAM"
                    End If
                    If Empresa("ALREDES") Then Glo_linkadas = "ALREDES|SEDALTOR"
                    If Empresa("SEDALTOR") Then
                        Glo_linkadas = "ALREDES|SEDALTOR"
                        ' Here 28 pairs leave Con at 57, so the final bound is 56.
                        ReDim Susti_Tablas(50 * 2)
                        Haz_Susti_Tablas = True
                        Dim Con As Short = 1
                        Susti_Tablas(Con) = "ALM"
                        Susti_Tablas(Con + 1) = "ALREDES..ALM"
                        Con = Con + 2
                        Susti_Tablas(Con) = "ART"
                        Susti_Tablas(Con + 1) = "ALREDES..ART"
                        Con = Con + 2
                        Susti_Tablas(Con) = "ARA"
                        Susti_Tablas(Con + 1) = "ALREDES..ARA"
                        Con = Con + 2
                        Susti_Tablas(Con) = "BCO"
                        Susti_Tablas(Con + 1) = "ALREDES..BCO"
                        Con = Con + 2
                        Susti_Tablas(Con) = "CAJ"
                        Susti_Tablas(Con + 1) = "ALREDES..CAJ"
                        Con = Con + 2
                        Susti_Tablas(Con) = "CAJM"
                        Susti_Tablas(Con + 1) = "ALREDES..CAJM"
                        Con = Con + 2
                        Susti_Tablas(Con) = "DIP"
                        Susti_Tablas(Con + 1) = "ALREDES..DIP"
                        Con = Con + 2
                        Susti_Tablas(Con) = "FAM"
                        Susti_Tablas(Con + 1) = "ALREDES..FAM"
                        Con = Con + 2
                        Susti_Tablas(Con) = "PRM"
                        Susti_Tablas(Con + 1) = "ALREDES..PRM"
                        Con = Con + 2
                        Susti_Tablas(Con) = "PRO"
                        Susti_Tablas(Con + 1) = "ALREDES..PRO"
                        Con = Con + 2
                        Susti_Tablas(Con) = "PPL"
                        Susti_Tablas(Con + 1) = "ALREDES..PPL"
                        Con = Con + 2
                        Susti_Tablas(Con) = "PAL"
                        Susti_Tablas(Con + 1) = "ALREDES..PAL"
                        Con = Con + 2
                        Susti_Tablas(Con) = "MCA"
                        Susti_Tablas(Con + 1) = "ALREDES..MCA"
                        Con = Con + 2
                        Susti_Tablas(Con) = "SUB"
                        Susti_Tablas(Con + 1) = "ALREDES..SUB"
                        Con = Con + 2
                        Susti_Tablas(Con) = "MAR"
                        Susti_Tablas(Con + 1) = "ALREDES..MAR"
                        Con = Con + 2
                        Susti_Tablas(Con) = "CES"
                        Susti_Tablas(Con + 1) = "ALREDES..CES"
                        Con = Con + 2
                        Susti_Tablas(Con) = "DES"
                        Susti_Tablas(Con + 1) = "ALREDES..DES"
                        Con = Con + 2
                        Susti_Tablas(Con) = "CATART"
                        Susti_Tablas(Con + 1) = "ALREDES..CATART"
                        Con = Con + 2
                        Susti_Tablas(Con) = "CATFAM"
                        Susti_Tablas(Con + 1) = "ALREDES..CATFAM"
                        Con = Con + 2
                        Susti_Tablas(Con) = "ENV"
                        Susti_Tablas(Con + 1) = "ALREDES..ENV"
                        Con = Con + 2
                        Susti_Tablas(Con) = "COND"
                        Susti_Tablas(Con + 1) = "ALREDES..COND"
                        Con = Con + 2
                        Susti_Tablas(Con) = "CLI"
                        Susti_Tablas(Con + 1) = "ALREDES..CLI"
                        Con = Con + 2
                        Susti_Tablas(Con) = "PCL"
                        Susti_Tablas(Con + 1) = "ALREDES..PCL"
                        Con = Con + 2
                        Susti_Tablas(Con) = "DIE"
                        Susti_Tablas(Con + 1) = "ALREDES..DIE"
                        Con = Con + 2
                        Susti_Tablas(Con) = "CLN"
                        Susti_Tablas(Con + 1) = "ALREDES..CLN"
                        Con = Con + 2
                        Susti_Tablas(Con) = "CLP"
                        Susti_Tablas(Con + 1) = "ALREDES..CLP"
                        Con = Con + 2
                        Susti_Tablas(Con) = "PRP"
                        Susti_Tablas(Con + 1) = "ALREDES..PRP"
                        Con = Con + 2
                        Susti_Tablas(Con) = "CLA"
                        Susti_Tablas(Con + 1) = "ALREDES..CLA"
                        Con = Con + 2
                        ReDim Preserve Susti_Tablas(Con - 1)
                    End If
                    If Empresa("ETYGRAF") Then Glo_linkadas = "ETYGRAF|FLEXOLAB"
                    If Empresa("FLEXOLAB") Then
                        Glo_linkadas = "ETYGRAF|FLEXOLAB"
                        ' There are 9 pairs, which fill the bound of 18.
                        ReDim Susti_Tablas(18)
                        Haz_Susti_Tablas = True
                        Susti_Tablas(1) = "ALM"
                        Susti_Tablas(2) = "ETYGRAF..ALM"
                        Susti_Tablas(3) = "ART"
                        Susti_Tablas(4) = "ETYGRAF..ART"
                        Susti_Tablas(5) = "ARA"
                        Susti_Tablas(6) = "ETYGRAF..ARA"
                        Susti_Tablas(7) = "FAM"
                        Susti_Tablas(8) = "ETYGRAF..FAM"
                        Susti_Tablas(9) = "PAL"
                        Susti_Tablas(10) = "ETYGRAF..PAL"
                        Susti_Tablas(11) = "TRO"
                        Susti_Tablas(12) = "ETYGRAF..TRO"
                        Susti_Tablas(13) = "CES"
                        Susti_Tablas(14) = "ETYGRAF..CES"
                        Susti_Tablas(15) = "DES"
                        Susti_Tablas(16) = "ETYGRAF..DES"
                        Susti_Tablas(17) = "SUB"
                        Susti_Tablas(18) = "ETYGRAF..SUB"
                    End If
                    If Empresa("NAVALON") Then Glo_linkadas = "NAVALON|ENGUERA"
                    ' Unlike the other blocks, the link list here is set only after the NOLINKADAS
                    ' check passes.
                    If Empresa("ENVASES ENGU") Then
                        Haz_Susti_Tablas = True
                        ' When Config returns "NOLINKADAS", neither the link list nor the table
                        ' substitution is set for this company.
                        If Config("NOLINKADAS") = "NOLINKADAS" Then Haz_Susti_Tablas = False
                        If Haz_Susti_Tablas Then
                            Glo_linkadas = "NAVALON|ENGUERA"
                            ' Here 18 pairs leave Con at 37, so the final bound is 36.
                            ReDim Susti_Tablas(50 * 2)
                            Dim Con As Short = 1
                            Susti_Tablas(Con) = "ARA"
                            Susti_Tablas(Con + 1) = "NAVALON..ARA"
                            Con = Con + 2
                            Susti_Tablas(Con) = "ALM"
                            Susti_Tablas(Con + 1) = "NAVALON..ALM"
                            Con = Con + 2
                            Susti_Tablas(Con) = "PAL"
                            Susti_Tablas(Con + 1) = "NAVALON..PAL"
                            Con = Con + 2
                            Susti_Tablas(Con) = "ART"
                            Susti_Tablas(Con + 1) = "NAVALON..ART"
                            Con = Con + 2
                            Susti_Tablas(Con) = "FAM"
                            Susti_Tablas(Con + 1) = "NAVALON..FAM"
                            Con = Con + 2
                            Susti_Tablas(Con) = "CES"
                            Susti_Tablas(Con + 1) = "NAVALON..CES"
                            Con = Con + 2
                            Susti_Tablas(Con) = "DES"
                            Susti_Tablas(Con + 1) = "NAVALON..DES"
                            Con = Con + 2
                            Susti_Tablas(Con) = "CLI"
                            Susti_Tablas(Con + 1) = "NAVALON..CLI"
                            Con = Con + 2
                            Susti_Tablas(Con) = "PCL"
                            Susti_Tablas(Con + 1) = "NAVALON..PCL"
                            Con = Con + 2
                            Susti_Tablas(Con) = "DIE"
                            Susti_Tablas(Con + 1) = "NAVALON..DIE"
                            Con = Con + 2
                            Susti_Tablas(Con) = "CLN"
                            Susti_Tablas(Con + 1) = "NAVALON..CLN"
                            Con = Con + 2
                            Susti_Tablas(Con) = "PRO"
                            Susti_Tablas(Con + 1) = "NAVALON..PRO"
                            Con = Con + 2
                            Susti_Tablas(Con) = "PPL"
                            Susti_Tablas(Con + 1) = "NAVALON..PPL"
                            Con = Con + 2
                            Susti_Tablas(Con) = "DIP"
                            Susti_Tablas(Con + 1) = "NAVALON..DIP"
                            Con = Con + 2
                            Susti_Tablas(Con) = "PRM"
                            Susti_Tablas(Con + 1) = "NAVALON..PRM"
                            Con = Con + 2
                            Susti_Tablas(Con) = "FPA"
                            Susti_Tablas(Con + 1) = "NAVALON..FPA"
                            Con = Con + 2
                            Susti_Tablas(Con) = "BCO"
                            Susti_Tablas(Con + 1) = "NAVALON..BCO"
                            Con = Con + 2
                            Susti_Tablas(Con) = "CLA"
                            Susti_Tablas(Con + 1) = "NAVALON..CLA"
                            Con = Con + 2
                            ReDim Preserve Susti_Tablas(Con - 1)
                        End If
                    End If
                    If Empresa("MAFER") Then Glo_linkadas = "MAFER|SOLMED"
                    If Empresa("SOLMED") Then
                        Glo_linkadas = "MAFER|SOLMED"
                        ' There are 5 pairs, which fill the bound of 10.
                        ReDim Susti_Tablas(10)
                        Haz_Susti_Tablas = True
                        Susti_Tablas(1) = "ALM"
                        Susti_Tablas(2) = "MAFER..ALM"
                        Susti_Tablas(3) = "ART"
                        Susti_Tablas(4) = "MAFER..ART"
                        Susti_Tablas(5) = "ARA"
                        Susti_Tablas(6) = "MAFER..ARA"
                        Susti_Tablas(7) = "FAM"
                        Susti_Tablas(8) = "MAFER..FAM"
                        Susti_Tablas(9) = "PAL"
                        Susti_Tablas(10) = "MAFER..PAL"
                    End If
                    If Empresa("ORTOPY") Then Glo_linkadas = "ORTOPY|ORTOSC"
                    If Empresa("ORTOSC") Then
                        Glo_linkadas = "ORTOPY|ORTOSC"
                        ' There are 10 pairs, which fill the bound of 20.
                        ReDim Susti_Tablas(20)
                        Haz_Susti_Tablas = True
                        Susti_Tablas(1) = "ALM"
                        Susti_Tablas(2) = "ORTOPY..ALM"
                        Susti_Tablas(3) = "ART"
                        Susti_Tablas(4) = "ORTOPY..ART"
                        Susti_Tablas(5) = "ARA"
                        Susti_Tablas(6) = "ORTOPY..ARA"
                        Susti_Tablas(7) = "FAM"
                        Susti_Tablas(8) = "ORTOPY..FAM"
                        Susti_Tablas(9) = "PAL"
                        Susti_Tablas(10) = "ORTOPY..PAL"
                        Susti_Tablas(11) = "PRO"
                        Susti_Tablas(12) = "ORTOPY..PRO"
                        Susti_Tablas(13) = "PPL"
                        Susti_Tablas(14) = "ORTOPY..PPL"
                        Susti_Tablas(15) = "DIP"
                        Susti_Tablas(16) = "ORTOPY..DIP"
                        Susti_Tablas(17) = "PRM"
                        Susti_Tablas(18) = "ORTOPY..PRM"
                        Susti_Tablas(19) = "AEA"
                        Susti_Tablas(20) = "ORTOPY..AEA"
                    End If
                End If
                ' The current catalog is moved to the front of the list. For example,
                ' "PISCINAS|BLAUBIS|EMPPA07" opened as BLAUBIS becomes "BLAUBIS|PISCINAS|EMPPA07".
                ' A catalog missing from the list is added at the front.
                If Glo_linkadas <> "" Then
                    ' Get_Campos is read from index 1 here as well.
                    Dim Datos() As String = Get_Campos(Glo_linkadas)
                    ' When the current catalog already comes first, the list is kept as it is,
                    ' e.g. "A|B" opened as A stays "A|B".
                    If Glo_Catalogo <> Datos(1) Then
                        Dim G As Short
                        Dim Lista_Ordenada As String = Glo_Catalogo
                        ' The loop skips the current catalog, so it appears only once, at the
                        ' front.
                        For G = 1 To UBound(Datos)
                            If Datos(G) <> Glo_Catalogo Then Lista_Ordenada &= "|" & Datos(G)
                        Next
                        ' Glo_linkadas_ordenadas is assigned only when a link list exists. With no
                        ' list it keeps its previous value.
                        Glo_linkadas_ordenadas = Lista_Ordenada
                    Else
                        Glo_linkadas_ordenadas = Glo_linkadas
                    End If
                End If
                ' BLQAUT is read as a number through Valor, and EstaBloqueado starts False for the
                ' new session.
                BloqueoSegundos = Valor(Par("BLQAUT"))
                EstaBloqueado = False
                Abriendo.Text = "Abriendo Empresa " & Glo_Catalogo & ". Comprobando versión. Espere..."
                Application.DoEvents()
                Cursor.Current = Cursors.WaitCursor
                ' The version check runs unless BRALETRO-ACT is explicitly "N".
                If Par("BRALETRO-ACT") <> "N" Then Check_Version()

                If Glo_Desarrollo Or Glo_DesarrolloBraletro Then
                    ' Developer sessions keep no login stamp and write nothing to USU.
                    Glo_UltUsu = ""
                Else
                    If Par("BRALETRO-USU") = "S" Or Par("BRALETRO-USU") = "X" Or Mid(Glo_Usu, 1, 6) = "TAREAS" Then
                        ' The "HH" format is a 24-hour clock, so 15:30:00 gives a stamp ending
                        ' "153000" and 03:30:00 one ending "033000".
                        Glo_UltUsu = Date.Now().ToString("yyyyMMddHHmmss")
                        ' Single quotes in the user code are doubled so the string literal stays
                        ' intact.
                        Sql("UPDATE USU SET ULTUSU = '" & Glo_UltUsu & "' WHERE CODUSU = '" & Replace(Glo_Usu, "'", "''") & "'", "", False, True)
                    Else
                        Glo_UltUsu = ""
                    End If
                End If
                Abriendo.Text = "Abriendo Empresa " & Glo_Catalogo & ". Comprobando licencia. Espere..."
                Application.DoEvents()
                Cursor.Current = Cursors.WaitCursor
                ' Actualiza_Pto runs with an empty argument while the label reports the licence
                ' check.
                Actualiza_Pto("")
                Abriendo.Text = "Abriendo Empresa " & Glo_Catalogo & ". Verificando datos. Espere..."
                Application.DoEvents()
                Cursor.Current = Cursors.WaitCursor
                ' Comprobaciones runs after the version and licence steps and before the language
                ' table is loaded.
                Comprobaciones()
                If Par("IDIOMA") <> "" Then
                    Glo_Idioma = True
                    ' The translation rows for the chosen language are loaded in ORDIDITRA order,
                    ' with single quotes in the code doubled.
                    DsIDITRA = Sel("SELECT * FROM IDITRA WHERE CODIDITRA = '" & Replace(Par("IDIOMA"), "'", "''") & "' ORDER BY ORDIDITRA", "", "", False, False, "", "", False)
                Else
                    ' With no language set, the query returns no rows, so DsIDITRA is always
                    ' assigned and keeps the table's columns.
                    DsIDITRA = Sel("SELECT * FROM IDITRA WHERE 1=0", "", "", False, False, "", "", False)
                    Glo_Idioma = False
                End If
                ' When Iniciando7 is set, tasks, control, RAM files, listings, keyboard and screen
                ' adjustments are all skipped.
                If Iniciando7 = False Then
                    If Par("CTR") = "S" Then
                        Control = True
                        ' Control is set before Controla records the access entry.
                        Controla("Acceso a Jalmera")
                    End If
                    ' The following loading steps run in a fixed order with label updates between
                    ' them, and Carga_Conf_Braletro comes first.
                    Carga_Conf_Braletro()
                    Abriendo.Text = "Abriendo Empresa " & Glo_Catalogo & ". Cargando Ficheros Ram."
                    Application.DoEvents()
                    Cursor.Current = Cursors.WaitCursor
                    ' Carga_Ram is called with an empty first argument and "*" as the second.
                    Carga_Ram("", "*")
                    Abriendo.Text = "Abriendo Empresa " & Glo_Catalogo & ". Cargando Nombres Listados."
                    Application.DoEvents()
                    Carga_Lis()
                    Abriendo.Text = "Abriendo Empresa " & Glo_Catalogo & ". Abriendo pantalla Principal."
                    Application.DoEvents()
                    Cursor.Current = Cursors.WaitCursor
                    Depura("Inicio. Después de cargar el CFG", False)
                    Check_Ame(False)
                    Depura("Inicio. Después de procesar Amedidas", False)
                    ' Carga_Teclado runs before the per-company changes to Pantallas_Ram and
                    ' Glo_FormatoPantallas.
                    Carga_Teclado()
                    Depura("Inicio. Después de Cargar Teclado", False)
                    If Empresa("CHISPA") Then
                        ' Screens are appended with a leading comma, matching the "," separators
                        ' the list already uses.
                        Pantallas_Ram &= ",M-CFC,M-CFP,M-CAC"
                    End If
                    If Empresa("FEGRAN") Then
                        ' The leading comma is removed with the name, so ",A,U-ETI-CPC2,B" becomes
                        ' ",A,B" and the separators stay balanced.
                        Pantallas_Ram = Replace(Pantallas_Ram, ",U-ETI-CPC2", "")
                    End If
                    ' These five companies switch to screen format 1. Others keep whatever value
                    ' Glo_FormatoPantallas already had.
                    If Empresa("METALICAS") Or
                           Empresa("CLISER") Or
                           Empresa("EMPPA12") Or
                           Empresa("FERAYORA") Or
                           Empresa("NAVATRAN") Then Glo_FormatoPantallas = 1
                    If Mid(Glo_Emp_dir, 1, 4) = "TPV0" Then UsaSELECTS = True
                End If
                ' Closing the form on success hands control to the main screen. The value is still
                ' returned below.
                Me.Close()
            End If
        Else
            ' This path is reached only from the Access branch or a failed path check. It restores
            ' the login controls and returns False.
            MsgBox("*** AVISO: Empresa no encontrada en " & Glo_Path & " ***" & vbCr & vbCr &
                "Si su empresa está en otro ordenador vaya a " & vbCr &
                "     Inicio --> Equipo ó Inicio --> MiPc y haga dobleclick en " & Glo_Unidad & vbCr & vbCr &
                "Compruebe que el servidor está conectado" & vbCr & vbCr &
                "Verifique que hay archivos en " & Glo_Unidad)
            USUARIO.Enabled = True
            PASSWORD.Enabled = True
            Iniciando = False
            Glo_Usu = ""
            Abriendo.Visible = False
            Buscar_Empresa.Enabled = True
            Nueva.Enabled = True
            CreaConn.Enabled = True
            ' Focus returns to the user field so the login can be retried. Exit Function then
            ' returns the False value already held in Empresa_Ok.
            USUARIO.Focus()
            Exit Function
        End If
        ' Reached after a successful open, once the form has been closed.
        Return Empresa_Ok
    End Function
#End Region

End Class
