' Keeps the BRALETRO ODBC data source in the current user's registry pointed at BRALETRO.MDB under
' Glo_Path, stores the licence number and key as values of that DSN key, and checks the licence
' against the CONFIG..LICEN table when the Internet can be reached. Graba_Odbc is the entry point:
' it rewrites DBQ, hands a missing key to Graba_Odbc_Creando, and then reads, requests through
' Get_Licencia, or overwrites LicenciaBRALETRO depending on its mode string. It also ends the
' program when the stored licence has no active row. Lee_Clave_Odbc reads ClaveBraletro back and
' calls Graba_Odbc to rebuild the entry when that read throws, and both Graba_Odbc and
' Get_Licencia read and set the shared Glo_Licencia. The remaining functions are independent text
' cleaners for phones, tax ids, names, postal and country codes, account numbers and cost-centre
' masks.
Imports System.Net
Imports Microsoft.Win32

Partial Module Comun_Publico

    ''' <summary>
    ''' Activar_Desactivar selects the mode. "ACTIVAR" may request a new licence when none is
    ''' stored, and "CAMBIA LICENCIA" only writes Glo_Licencia to the registry. "DESACTIVAR" skips
    ''' the online check and the key write, while any other value, including the empty default,
    ''' reads the licence and runs the online check.
    ''' </summary>
    Public Sub Graba_Odbc(Optional GrabaClave As String = "", Optional Activar_Desactivar As String = "")
        '*++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
        '* Providencia : Seguridad
        '*               - Limitacion de uso de la aplicacion a un numero de usuarios/equipos.
        '*++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++

        Dim RegOdbc As RegistryKey
        Dim OdbcIni As RegistryKey
        Dim Braletro As RegistryKey
        Dim Subclaves() As String
        Dim Self As Short

        Depura("Antes de grabar en el registro", False)

        Try
            ' A missing BRALETRO key makes OpenSubKey return Nothing, so SetValue throws and
            ' control goes to the Catch, which hands the work to Graba_Odbc_Creando with the same
            ' GrabaClave.
            RegOdbc = Registry.CurrentUser.OpenSubKey("Software\ODBC\ODBC.INI\BRALETRO", True)
            RegOdbc.SetValue("DBQ", Glo_Path & "BRALETRO.MDB")

            ' Runs when Err.Number is 91 at this point: it lists BRALETRO under ODBC Data Sources
            ' with the Access driver name, then builds the DSN key from the "Ms Access Database"
            ' template.
            If Err.Number = 91 Then ' clave no encontrada
                Err.Clear()
                RegOdbc = Registry.CurrentUser.OpenSubKey("Software\ODBC\ODBC.INI\ODBC Data Sources", True)
                RegOdbc.SetValue("BRALETRO", "Microsoft Access Driver (*.mdb)")

                ' Datos generales del Driver
                RegOdbc = Registry.CurrentUser.OpenSubKey("Software\ODBC\ODBC.INI", True)
                ' The BRALETRO DSN is built as a copy of the "Ms Access Database" DSN's values,
                ' with FIL, Driver and DriverId then set explicitly.
                OdbcIni = RegOdbc.OpenSubKey("Ms Access Database")
                Braletro = RegOdbc.CreateSubKey("BRALETRO")
                Subclaves = OdbcIni.GetValueNames()

                For Self = 0 To UBound(Subclaves)
                    Braletro.SetValue(Subclaves(Self), OdbcIni.GetValue(Subclaves(Self), ""))
                Next

                ' Set after the copy loop, so it overrides whatever FIL value the template held.
                Braletro.SetValue("FIL", "MS Access;")

                ' Claves del Driver
                Subclaves = OdbcIni.GetSubKeyNames()

                ' Only the subkey names are recreated here, not their contents; the Engines\Jet
                ' values are copied separately below.
                For Self = 0 To UBound(Subclaves)
                    Braletro.CreateSubKey(Subclaves(Self))
                Next

                ' The keys returned by OpenSubKey are not kept, so Driver and DriverId are written
                ' as values on BRALETRO itself.
                Braletro.OpenSubKey("Driver", True)
                Braletro.SetValue("Driver", "odbcjt32.dll")
                Braletro.OpenSubKey("DriverId", True)
                Braletro.SetValue("DriverId", "25")
                Braletro.Flush()
                Braletro.Close()


                ' Datos del motor de bases de datos Jet.
                OdbcIni = RegOdbc.OpenSubKey("Ms Access Database\Engines\Jet")
                ' CreateSubKey on the nested path also creates any missing intermediate keys, so
                ' BRALETRO\Engines exists afterwards.
                Braletro = RegOdbc.CreateSubKey("BRALETRO\Engines\Jet")
                Subclaves = OdbcIni.GetValueNames()

                For Self = 0 To UBound(Subclaves)
                    Braletro.SetValue(Subclaves(Self), OdbcIni.GetValue(Subclaves(Self), ""))
                Next

                Braletro.Flush()
                Braletro.Close()
                OdbcIni.Close()
                RegOdbc.Close()

                ' Reopens the finished key to set DBQ, replacing any DBQ value copied from the
                ' template; if it still fails with Err 91, the user is told to create the DSN by
                ' hand.
                RegOdbc = Registry.CurrentUser.OpenSubKey("Software\ODBC\ODBC.INI\BRALETRO", True)
                RegOdbc.SetValue("DBQ", Glo_Path & "BRALETRO.MDB")
                If Err.Number = 91 Then
                    MsgBox("AVISO IMPORTANTE. No se pudo escribir BRALETRO en el catálogo de ODBC." & vbCr &
                           "Revise los permisos de usuario y compruebe que puede escribir en el registro de Windows" & vbCr &
                           "Si el problema persiste cree manualmente el catálogo BRALETRO con el driver MS Access en la ODBC del equipo")
                End If
            End If

        Catch ex As Exception
            ' When the key was missing, RegOdbc is still Nothing here, so the licence blocks
            ' below, which test RegOdbc IsNot Nothing, are skipped on this path.
            Graba_Odbc_Creando(GrabaClave)
        End Try

        ' Only fills Glo_Licencia when it is still empty, so a licence already loaded in this run
        ' is not read again.
        If RegOdbc IsNot Nothing And Glo_Licencia = "" And Not Activar_Desactivar = "CAMBIA LICENCIA" Then
            Try
                Glo_Licencia = RegOdbc.GetValue("LicenciaBRALETRO")
                ' A new licence is requested only in ACTIVAR mode; in other modes an empty
                ' registry value leaves Glo_Licencia blank, which also skips the online check
                ' below.
                If Nada(Glo_Licencia, False) And Activar_Desactivar = "ACTIVAR" Then
                    RegOdbc.CreateSubKey("LicenciaBRALETRO")
                    Glo_Licencia = Get_Licencia()
                    RegOdbc.SetValue("LicenciaBRALETRO", Glo_Licencia)
                End If
            Catch ex As Exception
                MsgBox(ex.ToString)
            End Try
        End If

        ' Writes whatever Glo_Licencia holds, including an empty string; this is how the
        ' invalid-licence branch below clears the stored number.
        If RegOdbc IsNot Nothing And Activar_Desactivar = "CAMBIA LICENCIA" Then
            Try
                RegOdbc.SetValue("LicenciaBRALETRO", Glo_Licencia)
            Catch ex As Exception
                MsgBox(ex.ToString)
            End Try
        End If

        ' The online check and the ClaveBraletro write run only in the default and ACTIVAR modes,
        ' and only when Empresa("COSTA") returns False.
        If Not (Activar_Desactivar = "DESACTIVAR" Or Activar_Desactivar = "CAMBIA LICENCIA") Then
            If Empresa("COSTA") = False Then
                ' When the URL cannot be opened, or Glo_Sin_Internet is set, the licence is not
                ' checked at all, so an offline start keeps the stored licence.
                If HayInternet1("http://www.google.com") Then
                    FtpBraletro.Abre_Internet(False)

                    If Glo_Licencia <> "" Then
                        ' Apostrophes are doubled so the licence stays one SQL string literal; a
                        ' match needs a row with ACTLICEN = 'A'.
                        Dim ConsultaSql As String = "SELECT * FROM CONFIG..LICEN WHERE ACTLICEN = 'A' AND LICLICEN = '" & Replace(Glo_Licencia, "'", "''") & "'"
                        Dim Resulta As DataSet = Datos.Sel(ConsultaSql, "", Licen_ConnSql, False, False, "", "", False)
                        If Resulta.Tables.Count > 0 Then
                            If Resulta.Tables(0).Rows.Count = 0 Then
                                MsgBox("Número de licencia " & Glo_Licencia & " incorrecto o no activado")
                                Glo_Licencia = ""
                                ' This call has Glo_Licencia already emptied, so it writes an
                                ' empty LicenciaBRALETRO. The DESACTIVAR call then rewrites DBQ,
                                ' rereads that empty value without requesting a new one and skips
                                ' this block, so the recursion stops before End terminates the
                                ' program.
                                Graba_Odbc("", "CAMBIA LICENCIA")
                                ' In DESACTIVAR mode the ClaveBraletro write is skipped, so this
                                ' GrabaClave only reaches Graba_Odbc_Creando if opening the key
                                ' fails.
                                Graba_Odbc("00000000000000000000000000000000000000000000000000", "DESACTIVAR")
                                End
                            End If
                        End If
                    End If

                End If
                Depura("Fin control licencia internet CONFIG..LICEN", False)

                ' ClaveBraletro is written as a value of the BRALETRO key only when
                ' Nada(GrabaClave, False) is False.
                If Not Nada(GrabaClave, False) Then
                    RegOdbc.CreateSubKey("ClaveBraletro")
                    RegOdbc.SetValue("ClaveBraletro", GrabaClave)
                End If
                Depura("Inicio. Después de grabar en el registro", False)

            End If
        End If

    End Sub


    ''' <summary>
    ''' Reachability means the URL could be opened for reading; any exception, such as a
    ''' name-resolution, proxy or HTTP error, counts as no connection. The Using blocks close the
    ''' stream and client on the early Return.
    ''' </summary>
    Public Function HayInternet1(Optional ByVal pUrl As String = "http://www.google.com") As Boolean
        Depura("Comprobando acceso a internet....", False)
        If Glo_Sin_Internet Then Return False
        Try
            Using _client As New WebClient()
                Using stream = _client.OpenRead(pUrl)
                    Depura("     Hay internet", False)
                    Return True
                End Using
            End Using
        Catch ex As Exception
            Depura("     No hay internet", False)
            Return False
        End Try
    End Function

    Public Function HayInternet2() As Boolean
        Try
            ' One ping to google.com decides the result; a failed ping or an exception such as a
            ' name-resolution failure gives False, so networks that block ping report no
            ' connection.
            Dim objping As Boolean = My.Computer.Network.Ping("google.com")
            If objping Then
                Return True
            Else
                Return False
            End If

        Catch ex As Exception
            Return False
        End Try

    End Function

    Public Function HayInternet3() As Boolean
        Dim Conectado As Boolean
        ' IsAvailable only says whether some network connection is up; no remote host is
        ' contacted.
        Conectado = My.Computer.Network.IsAvailable
        If Conectado Then
            Return True
        Else
            Return False
        End If
    End Function

    Public Function Lee_Clave_Odbc() As String
        ' Devuelve el valor de ODBC pasado

        Dim RegODBC As RegistryKey
        Dim valor As String = ""

        Depura("Antes de leer la ClaveBraletro en el registro", False)
        RegODBC = Registry.CurrentUser.OpenSubKey("Software\ODBC\ODBC.INI\BRALETRO", True)

        Try
            ' GetValue returns the fifty-zero default when the key exists but has no ClaveBraletro
            ' value.
            valor = RegODBC.GetValue("ClaveBraletro", "00000000000000000000000000000000000000000000000000")
            If Err.Number() <> 0 Then
                valor = "00000000000000000000000000000000000000000000000000"
                Graba_Odbc("", "")
            End If
        Catch ex As Exception
            ' When the BRALETRO key does not exist, RegODBC is Nothing and GetValue throws. This
            ' path returns the fifty-zero default and calls Graba_Odbc to recreate the DSN before
            ' showing the exception.
            If Err.Number() <> 0 Then
                valor = "00000000000000000000000000000000000000000000000000"
                Graba_Odbc("", "")
            End If
            MsgBox("Function Lee_Clave_Odbc->" & ex.ToString)
        End Try
        Depura("Después de leer ClaveBraletro del registro", False)
        Lee_Clave_Odbc = valor
    End Function


    ''' <summary>
    ''' Produces this PC's licence number and records it in CONFIG..LICEN through Licen_ConnSql;
    ''' Graba_Odbc calls it in ACTIVAR mode. With either development flag set it returns "500" and
    ''' never touches the database.
    ''' </summary>
    Public Function Get_Licencia() As String
        ' Devuelve el valor de ODBC pasado
        Dim Valor As String
        Valor = ""

        If Glo_Desarrollo Or Glo_DesarrolloBraletro Then 'para no escribir en la web
            Valor = "500"
        Else
            Dim Resp As MsgBoxResult = MsgBox("¿Es una licencia nueva?", vbYesNo + vbDefaultButton2)
            If MsgBoxResult.Yes = Resp Then
                ' The new number is the current maximum plus one, for example highest LICLICEN 41
                ' gives 42; the read and the INSERT below are separate statements.
                Dim ConsultaSql As String = "SELECT MAX(LICLICEN)+1 FROM CONFIG..LICEN"
                Dim Resulta As DataSet = Datos.Sel(ConsultaSql, "", Licen_ConnSql, False, False, "", "", False)
                If Resulta.Tables.Count > 0 Then
                    If Resulta.Tables(0).Rows.Count > 0 Then
                        Valor = Resulta.Tables(0).Rows(0).Item(0)
                        Glo_Licencia = Valor
                        MsgBox("Número de licencia asignada ( " & Valor & " ) anótalo en la ficha del cliente y en la factura de venta")
                        ' The same date fills FEILICEN and FEULICEN, and NUMLICEN starts at 1 with
                        ' ACTLICEN 'A'. The licence number is appended unquoted, unlike the text
                        ' columns, whose apostrophes are doubled.
                        Dim FechaLicen As String = Dato_Especial("!HOY", "", "", True, "", "", "", "", 0)
                        Dim sqlText As String
                        sqlText = "" &
                                  "INSERT INTO CONFIG..LICEN (EMPLICEN, NPCLICEN, CLVLICEN, FEILICEN, FEULICEN, HOULICEN, USULICEN, NUMLICEN, ACTLICEN, NOMLICEN, LICLICEN) " &
                                  "VALUES " &
                                  "   ('" & Replace(Glo_Catalogo, "'", "''") & "', '" & Environment.MachineName & "', '" & Replace(Glo_ClaveCorta, "'", "''") & "', '" & FechaLicen & "', '" & FechaLicen & "', " & Valor_Update(Hora()) & ", '" & Replace(Glo_Usu, "'", "''") & "', 1, 'A', '" & Replace(Glo_Empresa, "'", "''") & "'," & Glo_Licencia & ") "
                        Datos.Sql(sqlText, Licen_ConnSql, False, True)
                    End If
                End If
            Else
                ' Repeats until the typed number is one Nada(Valor, True) accepts and no active
                ' row holds it; a number active elsewhere shows its holder and asks again.
                Do
                    Valor = InputBox("Indica el número de licencia para este PC", "Número de licencia", 0)
                    If Not Nada(Valor, True) Then
                        Dim ConsultaSql = "SELECT * FROM CONFIG..LICEN WHERE ACTLICEN = 'A' AND LICLICEN = '" & Replace(Valor, "'", "''") & "'"
                        Dim Resulta As DataSet = Datos.Sel(ConsultaSql, "", Licen_ConnSql, False, False, "", "", False)
                        If Resulta.Tables.Count > 0 AndAlso Resulta.Tables(0).Rows.Count > 0 Then
                            MsgBox("Número de licencia incorrecto. Licencia ya activada para : " & Resulta.Tables(0).Rows(0).Item("EMPLICEN") & " - " & Resulta.Tables(0).Rows(0).Item("EMPLICEN") & " - " & Resulta.Tables(0).Rows(0).Item("NOMLICEN"))
                        Else
                            Exit Do
                        End If
                    End If
                Loop
                ' The UPDATE only marks an existing row active; a number with no row changes
                ' nothing but is still stored in Glo_Licencia and returned.
                Glo_Licencia = Valor
                Dim sqlText As String
                sqlText = "" &
                          "UPDATE CONFIG..LICEN SET ACTLICEN = 'A' WHERE LICLICEN = '" & Replace(Valor, "'", "''") & "'"
                Datos.Sql(sqlText, Licen_ConnSql, False, True)
            End If
        End If
        Return Valor
    End Function

    ''' <summary>
    ''' Keeps only the characters 0 to 9, so "+34 (91) 555-12" becomes "349155512" and input with no
    ''' digits gives an empty string.
    ''' </summary>
    Public Function Arr_Telefono(Telefono As String) As String
        Dim Contador As Integer
        Dim Resul As String = ""
        Dim Letra As String
        '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
        'Obtiene el telefono introducido, valido para el SII
        '
        '
        'Devuelve: Telefono
        '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++

        For Contador = 1 To Len(Telefono)
            Letra = Mid(Telefono, Contador, 1)
            If ((Letra >= "0" And Letra <= "9")) Then Resul = Resul + Letra
        Next

        Telefono = Resul
        Arr_Telefono = Telefono

    End Function


    ''' <summary>
    ''' Keeps ASCII letters and digits and drops every separator without changing case, so
    ''' "b-12.345.678" becomes "b12345678".
    ''' </summary>
    Public Function Arr_Nif(Nif As String) As String
        Dim Contador As Integer
        Dim Resul As String = ""
        Dim Letra As String
        '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
        'Obtiene el NIF introducido, valido para el SII
        '
        '
        'Devuelve: Nif
        '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++

        For Contador = 1 To Len(Nif)
            Letra = Mid(Nif, Contador, 1)
            If ((Letra >= "0" And Letra <= "9") Or (Letra >= "A" And Letra <= "Z") Or (Letra >= "a" And Letra <= "z")) Then Resul = Resul + Letra
        Next

        Nif = Resul
        Arr_Nif = Nif

    End Function

    Public Function Cif(Wcif As String) As String
        Dim K As Integer
        Dim Resulta As String = ""
        For K = 1 To Len(Wcif)
            ' The letter test uppercases the character, but the kept character keeps its original
            ' case.
            If (UCase(Mid(Wcif, K, 1)) >= "A" And UCase(Mid(Wcif, K, 1)) <= "Z") Or (Mid(Wcif, K, 1) >= "0" And Mid(Wcif, K, 1) <= "9") Then
                Resulta = Resulta + Mid(Wcif, K, 1)
            End If
        Next K
        ' Removes every uppercase "ES" anywhere in the result, not just a leading prefix:
        ' "ES-B12345678" gives "B12345678", while a lowercase "es" is kept.
        Resulta = Replace(Resulta, "ES", "")
        Cif = Resulta
    End Function

    ''' <summary>
    ''' Same digit-only filter as Arr_Telefono, so both give the same result for every input.
    ''' </summary>
    Public Function Arr_Tel(Tel As String) As String
        Dim Wi As Integer
        Dim Resul As String = ""
        Dim Wt As String
        '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
        'Deja el telefono en formato de grabación
        '(Solo saca los numeros)
        '
        'Devuelve: Tel
        '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++

        For Wi = 1 To Len(Tel)
            Wt = Mid(Tel, Wi, 1)
            If ((Wt >= "0" And Wt <= "9")) Then Resul = Resul + Wt
        Next

        Tel = Resul
        Arr_Tel = Tel

    End Function

    ''' <summary>
    ''' Uppercases, turns each listed character (including the typographic opening quote) into a
    ''' space and keeps at most 20 characters, so "ventas/compras?" gives "VENTAS COMPRAS ". Spaces
    ''' are neither collapsed nor trimmed.
    ''' </summary>
    Public Function Nombre_Libro_Excel(Nom As String) As String
        '; */ \ | “ < > ? [ ]
        Nombre_Libro_Excel = Mid(Replace(Replace(Replace(Replace(Replace(Replace(Replace(Replace(Replace(Replace(Replace(Replace(UCase(Nom), "*", " "), "/", " "), "\", " "), "|", " "), Chr(34), " "), ChrW(&H201C), " "), "<", " "), ">", " "), "?", " "), ";", " "), "[", " "), "]", " "), 1, 20)
    End Function

    ''' <summary>
    ''' Uppercases, replaces Ñ and acute vowels with plain letters, turns listed punctuation into
    ''' spaces or dots, and collapses spaces. For example, "Peña &amp; Hijos (S.L.)" gives "PENA
    ''' HIJOS S.L. " with the trailing space kept.
    ''' </summary>
    Public Function Arr_Nom_AEAT(Nom As String) As String
        'Eliminamos: Ñ,á,é,í,ó,ú ... en BBDD

        Arr_Nom_AEAT = UCase(Nom)
        Arr_Nom_AEAT = Replace(Arr_Nom_AEAT, "Ñ", "N")
        Arr_Nom_AEAT = Replace(Arr_Nom_AEAT, "Á", "A")
        Arr_Nom_AEAT = Replace(Arr_Nom_AEAT, "É", "E")
        Arr_Nom_AEAT = Replace(Arr_Nom_AEAT, "Í", "I")
        Arr_Nom_AEAT = Replace(Arr_Nom_AEAT, "Ó", "O")
        Arr_Nom_AEAT = Replace(Arr_Nom_AEAT, "Ú", "U")

        Arr_Nom_AEAT = Replace(Arr_Nom_AEAT, "(", " ")
        Arr_Nom_AEAT = Replace(Arr_Nom_AEAT, ")", " ")
        Arr_Nom_AEAT = Replace(Arr_Nom_AEAT, "|", " ")
        Arr_Nom_AEAT = Replace(Arr_Nom_AEAT, "'", " ")
        Arr_Nom_AEAT = Replace(Arr_Nom_AEAT, "`", " ")
        Arr_Nom_AEAT = Replace(Arr_Nom_AEAT, "´", " ")
        Arr_Nom_AEAT = Replace(Arr_Nom_AEAT, Chr(34), " ")

        Arr_Nom_AEAT = Replace(Arr_Nom_AEAT, "º", ".")
        Arr_Nom_AEAT = Replace(Arr_Nom_AEAT, "ª", ".")
        Arr_Nom_AEAT = Replace(Arr_Nom_AEAT, "ñ", "n")
        Arr_Nom_AEAT = Replace(Arr_Nom_AEAT, "*", " ")
        Arr_Nom_AEAT = Replace(Arr_Nom_AEAT, "+", " ")
        Arr_Nom_AEAT = Replace(Arr_Nom_AEAT, "&", " ")
        Arr_Nom_AEAT = Replace(Arr_Nom_AEAT, "€", "e")
        ' Each Replace pass only halves runs of spaces, so the loop repeats until no double space
        ' is left; single leading or trailing spaces stay.
        Do While InStr(Arr_Nom_AEAT, "  ") > 0
            Arr_Nom_AEAT = Replace(Arr_Nom_AEAT, "  ", " ")
        Loop


    End Function
    ''' <summary>
    ''' Same cleaning as Arr_Nom_AEAT without the letter substitutions: Ñ, accented vowels and €
    ''' stay as typed, only uppercased.
    ''' </summary>
    Public Function Arr_Nom_SII(Nom As String) As String

        Arr_Nom_SII = UCase(Nom)
        Arr_Nom_SII = Replace(Arr_Nom_SII, "(", " ")
        Arr_Nom_SII = Replace(Arr_Nom_SII, ")", " ")
        Arr_Nom_SII = Replace(Arr_Nom_SII, "|", " ")
        Arr_Nom_SII = Replace(Arr_Nom_SII, "'", " ")
        Arr_Nom_SII = Replace(Arr_Nom_SII, "`", " ")
        Arr_Nom_SII = Replace(Arr_Nom_SII, "´", " ")
        Arr_Nom_SII = Replace(Arr_Nom_SII, Chr(34), " ")
        Arr_Nom_SII = Replace(Arr_Nom_SII, "º", ".")
        Arr_Nom_SII = Replace(Arr_Nom_SII, "ª", ".")
        Arr_Nom_SII = Replace(Arr_Nom_SII, "*", " ")
        Arr_Nom_SII = Replace(Arr_Nom_SII, "+", " ")
        Arr_Nom_SII = Replace(Arr_Nom_SII, "&", " ")
        Do While InStr(Arr_Nom_SII, "  ") > 0
            Arr_Nom_SII = Replace(Arr_Nom_SII, "  ", " ")
        Loop


    End Function


    ''' <summary>
    ''' Only uppercases and strips circumflex and tilde from vowels; acute accents, Ñ and
    ''' punctuation remain, and spaces are not collapsed.
    ''' </summary>
    Public Function Arr_Nom_349(Nom As String) As String
        Arr_Nom_349 = UCase(Nom)
        Arr_Nom_349 = Replace(Arr_Nom_349, "Â", "A")
        Arr_Nom_349 = Replace(Arr_Nom_349, "Ê", "E")
        Arr_Nom_349 = Replace(Arr_Nom_349, "Î", "I")
        Arr_Nom_349 = Replace(Arr_Nom_349, "Ô", "O")
        Arr_Nom_349 = Replace(Arr_Nom_349, "Û", "U")
        Arr_Nom_349 = Replace(Arr_Nom_349, "Ã", "A")
        Arr_Nom_349 = Replace(Arr_Nom_349, "Õ", "O")

    End Function
    Public Function Arr_Nom_Efactura(Nom As String) As String
        'Cambiamos & por y

        Arr_Nom_Efactura = UCase(Nom)
        ' Runs after UCase, so the y stays lowercase: "a & b" gives "A y B".
        Arr_Nom_Efactura = Replace(Arr_Nom_Efactura, "&", "y")

        Do While InStr(Arr_Nom_Efactura, "  ") > 0
            Arr_Nom_Efactura = Replace(Arr_Nom_Efactura, "  ", " ")
        Loop


    End Function

    Public Function Arr_Cpo_AEAT(Cpo As String) As String

        ' Any value IsNumeric rejects, including an empty string, becomes "00000"; numeric values
        ' are passed to Cadena.
        If IsNumeric(Cpo) Then
            Arr_Cpo_AEAT = Cadena(Cpo)
        Else
            'Hay clientes internacionales que no tienen codigo postal
            'El sii exige 5 caracteres en el codigo postal
            Arr_Cpo_AEAT = "00000"
        End If


    End Function
    Public Function Arr_Cpai_AEAT(Cpai As String) As String


        ' "ESP" is returned when Nada(Cpai, False) is True; any other value is returned exactly as
        ' given.
        If Nada(Cpai, False) Then
            Arr_Cpai_AEAT = "ESP"
        Else
            Arr_Cpai_AEAT = Cpai
        End If

    End Function

    ''' <summary>
    ''' Turns an account typed with a dot or comma as shorthand into a 10-character account by
    ''' replacing the separator with zeros; input without a separator is returned after the hyphen
    ''' removal and shortening steps.
    ''' </summary>
    Public Function Puntet(Cuenta As String) As String
        Dim Resto As String
        Dim Parte_Derecha As String
        Dim Parte_Izquierda As String
        Dim Longitud As Integer
        Dim Posicion_Punto As Integer
        Dim Posicion_Primera_Cifra As Integer
        Dim E As Integer
        Dim Posdcha As Integer
        Dim Posizda As Integer
        Dim Wvez As Integer
        Dim ObtenerPrimerDigito As Boolean

        '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
        'Devuelve las cuentas alineadas a la derecha
        '
        '***** - IMPORTANTE - *****
        ' En el caso de que la cuenta tenga alguna calificación del tipo
        ' CL, BA, /, G... se perderia pues solo se interpretan los números.
        '***** - IMPORTANTE - *****
        '
        'Devuelve: Cuenta grabada
        '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++


        'Quitamos guiones
        Cuenta = Replace(Cuenta, "-", "")

        ' Inputs longer than 10 characters are shortened first by dropping dots. If still too long
        ' and numeric, each "00" becomes a dot, so the padding step below can re-expand it.
        If Len(Cuenta) > 10 Then
            Resto = Replace(Cuenta, ".", "")
            If Len(Resto) > 10 Then 'es que hay puntos de mas?
                If IsNumeric(Resto) Then
                    Resto = Replace(Resto, "00", ".") '5400012 -> 5400.12
                    Resto = Replace(Resto, "..", ".") '5400.12 -> 5400.12
                    'OJO Si sale un sólo punto, puntos o comas...
                    Cuenta = Resto
                End If
            Else 'es que habia puntos y comas de mas
                Cuenta = Resto
            End If
            If Len(Cuenta) > 10 Then
                ' Last resort: drops the fifth character and keeps up to seven after it, leaving
                ' at most 11 characters.
                Cuenta = Mid(Cuenta, 1, 4) & Mid(Cuenta, 6, 7)
            End If
        End If

        'Cuando hay más de 10 dígitos no nos hace caso

        ObtenerPrimerDigito = False
        Posicion_Primera_Cifra = 0
        Posicion_Punto = 0
        ' Scans positions 10 down to 1: Posicion_Punto ends at the leftmost dot or comma, and
        ' Posicion_Primera_Cifra at the rightmost non-space character. Characters beyond position
        ' 10 are never examined.
        For E = 10 To 1 Step -1
            If Mid(Cuenta, E, 1) = "." Or Mid(Cuenta, E, 1) = "," Then Posicion_Punto = E
            If Not (Mid(Cuenta, E, 1) = "" Or Mid(Cuenta, E, 1) = " ") Then
                If Not ObtenerPrimerDigito Then
                    Posicion_Primera_Cifra = E
                    ObtenerPrimerDigito = True
                End If
            End If
        Next E

        ' No separator, or a lone separator, returns the account as it stands, so "430" passes
        ' through unchanged.
        If Posicion_Punto = 0 Or Cuenta = "." Or Cuenta = "," Then
            Puntet = Cuenta
        Else
            Posizda = Posicion_Punto - 1
            Posdcha = Posicion_Punto + 1
            If Not Posizda <= 0 Then
                Parte_Izquierda = Mid(Cuenta, 1, Posizda)
            Else
                Parte_Izquierda = ""
            End If

            ' The right part is empty when the separator is the last non-space character or sits
            ' at position 10; otherwise it takes the text after the separator to the end of the
            ' string.
            If Not (Posdcha >= 11) And Not (Posicion_Primera_Cifra = Posicion_Punto) Then
                Parte_Derecha = Mid(Cuenta, Posdcha, Posicion_Primera_Cifra)
            Else
                Parte_Derecha = ""
            End If

            Cuenta = Parte_Izquierda
            ' The separator is replaced by 11 minus Posicion_Primera_Cifra zeros. For input of up
            ' to 10 characters with no trailing spaces this yields exactly 10: "43.5" has the
            ' point at 3 and the last character at 4, so 7 zeros give "4300000005", and "430."
            ' gives "4300000000".
            Longitud = 10 - Posicion_Primera_Cifra + 1

            If Len(Parte_Izquierda + Parte_Derecha) = 10 Then Longitud = 0
            For Wvez = 1 To Longitud
                Cuenta = Cuenta & "0"
            Next
            Cuenta = Cuenta & Parte_Derecha
            Puntet = Cuenta
        End If

    End Function

    ''' <summary>
    ''' Builds a 10-character mask with the trimmed Centro starting at position Nivel and X
    ''' elsewhere; for example, Centro "12" with Nivel 3 gives "XX12XXXXXX". Spaces inside Centro
    ''' also become X, and Nivel below 1 or a Centro longer than 5 returns all X.
    ''' </summary>
    Public Function Patron_CCo(Centro As String, Nivel As Short) As String
        Dim Resultado As String = "XXXXXXXXXX"

        If Nivel >= 1 And Len(Trim(Centro)) <= 5 Then
            Resultado = Space(Nivel - 1)
            Resultado = Resultado & Trim(Centro)
            ' The trailing count is 11 - Nivel - length, so Nivel plus the trimmed length must not
            ' exceed 11, or Space gets a negative count and raises an error.
            Resultado = Resultado & Space(10 - Nivel - Len(Trim(Centro)) + 1)
            Resultado = Replace(Resultado, " ", "X")
            Patron_CCo = Resultado
        Else
            Patron_CCo = Resultado
        End If

    End Function


End Module
