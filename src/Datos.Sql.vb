Imports System.Data.SqlClient
Imports CrystalDecisions.Shared
Imports System.Security.Cryptography
Imports CrystalDecisions.CrystalReports.Engine
Imports Prinerex.Version7
Imports System.Globalization.CultureInfo
Imports System.ServiceProcess

Partial Module Datos

    ''' <summary>
    ''' Runs one non-query statement and returns True when it succeeded or was skipped on purpose;
    ''' the same value goes to the ByRef Ok. The text is first rewritten in a fixed order: warehouse
    ''' typing, Access routing, table substitution, catalogue redirection, UPDATE reshaping, quote
    ''' handling and placeholder expansion. It then runs on a fresh SqlConnection built from ConnStr
    ''' or on the shared ConexionSQL, retrying known transient failures.
    ''' </summary>
    Public Function Sql(Sentencia As String, Optional ConnStr As String = "", Optional ByRef Ok As Boolean = False, Optional ByRef AvisaError As Boolean = True) As Boolean
        Dim ComandoSQL As SqlCommand = Nothing
        Dim ms As Integer
        Dim ms2 As Integer
        Dim Cronometro As System.Diagnostics.Stopwatch = Nothing
        Dim erroresconsecutivos As Short
        Dim p1 As Integer
        Dim p2 As Integer
        Dim w1 As Integer

        ' With ALMACENALFA=1, warehouse codes are text, so INTEGER declarations and numeric "> 0"
        ' tests on the listed columns become VARCHAR(10) and "> '0'". Replace is case-sensitive
        ' here and needs the exact spacing shown, so "ALMARA>0" stays untouched.
        If InStr(Accesos_Varios, "ALMACENALFA=1") > 0 Then
            Sentencia = Replace(Sentencia, "@ALMACEN INTEGER", "@ALMACEN VARCHAR(10)")
            Sentencia = Replace(Sentencia, "@ALM INTEGER", "@ALM VARCHAR(10)")
            Sentencia = Replace(Sentencia, "ALMARA > 0", "ALMARA > '0'")
            Sentencia = Replace(Sentencia, "ALMDRC > 0", "ALMDRC > '0'")
            Sentencia = Replace(Sentencia, "ALMDPC > 0", "ALMDPC > '0'")
            Sentencia = Replace(Sentencia, "ALMDAC > 0", "ALMDAC > '0'")
            Sentencia = Replace(Sentencia, "ALMDFC > 0", "ALMDFC > '0'")
            Sentencia = Replace(Sentencia, "ALMDRP > 0", "ALMDRP > '0'")
            Sentencia = Replace(Sentencia, "ALMDPP > 0", "ALMDPP > '0'")
            Sentencia = Replace(Sentencia, "ALMDAP > 0", "ALMDAP > '0'")
            Sentencia = Replace(Sentencia, "ALMDFP > 0", "ALMDFP > '0'")
            Sentencia = Replace(Sentencia, "CODALM > 0", "CODALM > '0'")
            Sentencia = Replace(Sentencia, "ADEDMO > 0", "ADEDMO > '0'")
            Sentencia = Replace(Sentencia, "AORDMO > 0", "AORDMO > '0'")
        End If

        ' Ok starts True, so the read-only skip below and an empty statement both report success
        ' without touching the database.
        Ok = True

        ' Under Permiso_Solo_Consultas, a statement whose text contains UPDATE, DELETE or INSERT
        ' anywhere, in any case, is dropped. It still runs while a version check is running or
        ' when the text mentions ULTUSU. A column name containing one of those words also triggers
        ' the skip.
        If (InStr(UCase(Sentencia), "UPDATE") > 0 Or InStr(UCase(Sentencia), "DELETE") > 0 Or InStr(UCase(Sentencia), "INSERT") > 0) And Permiso_Solo_Consultas AndAlso Not Comprobando_Version And InStr(Sentencia, "ULTUSU") = 0 Then Return Ok
        If Sentencia <> "" Then

            ' Goes to Access_Sql when SqlServer is off or ConnStr contains ".MDB" (upper case),
            ' and ConnStr also lacks "Initial Catalog". With SqlServer on and ConnStr empty, it
            ' stays on the SQL Server path.
            If Not (SqlServer And InStr(ConnStr, ".MDB") = 0) And InStr(UCase(ConnStr), "INITIAL CATALOG") = 0 Then
                Access_Sql(Sentencia, ConnStr, Ok)
                Return Ok
            End If

            If Haz_Susti_Tablas Then
                ' Statements on CFGLIS and GRANT statements keep their table names as written.
                If InStr(Sentencia, " CFGLIS ") = 0 And InStr(Sentencia, "GRANT ") = 0 Then
                    Sentencia = Sustituye_Tablas(Sentencia)
                End If
            End If

            If Par("PORTA") = "S" Then
                ' Under PORTA, ART references qualified with the CELDA or PROFESA catalogue are
                ' sent to CCH0; this Replace ignores case.
                If InStr(UCase(Sentencia), ".DBO.ART") > 0 Then
                    Sentencia = Replace(Sentencia, ".CELDA.DBO.ART", ".CCH0.DBO.ART", 1, -1, CompareMethod.Text)
                    Sentencia = Replace(Sentencia, ".PROFESA.DBO.ART", ".CCH0.DBO.ART", 1, -1, CompareMethod.Text)
                End If
            End If

            ' Reshapes a multi-table UPDATE into the SQL Server UPDATE ... SET ... FROM form. The
            ' first comma before SET marks the end of the target table.
            If UCase(Mid(Sentencia, 1, 6)) = "UPDATE" And InStr(Sentencia, "OPENQUERY") = 0 And Not (Par("PORTA") = "S" And InStr(Sentencia, "UPDATE [") > 0) Then
                p1 = InStr(UCase(Sentencia), "SET ")
                If p1 > 0 Then
                    p2 = InStr(Mid(Sentencia, 1, p1), ",")
                    If p2 > 0 Then
                        If InStr(Mid(Sentencia, 1, p1), ",1433") > 0 Or InStr(Mid(Sentencia, 1, p1), ",1444") > 0 Or InStr(Mid(Sentencia, 1, p1), ",1466") > 0 Then
                            'NO TOCAR SI ES UNA INSTRUCCION UPDATE TIPO "UPDATE,1433"
                        Else
                            w1 = InStr(UCase(Sentencia), "WHERE")
                            ' Without WHERE, w1 is Len + 2, so the SET part runs to the end of the
                            ' text and the trailing Mid adds nothing.
                            If w1 = 0 Then w1 = Len(Sentencia) + 2
                            If InStr(Sentencia, ".dbo.") > 0 Then
                                'SI TIENE NOMBRE DE BD: NO CONSIDERAMOS ( ej: UPDATE CELDACH0..EPEDIN SET )
                            Else
                                ' Example: "UPDATE CPC, CLI SET X = 1 WHERE A=B" gives p1 17, p2
                                ' 11 and w1 27. It becomes "UPDATE CPC SET X = 1 FROM  CPC, CLI
                                ' WHERE A=B": the first table stays as the target and the whole
                                ' table list moves after FROM.
                                Sentencia = Mid(Sentencia, 1, p2 - 1) + " " + Mid(Sentencia, p1, w1 - p1 - 1) + " FROM " + Mid(Sentencia, 7, p1 - 7) + Mid(Sentencia, w1, Len(Sentencia))
                            End If
                        End If
                    End If
                End If
            End If

            ' Double quotes become single quotes in statements mentioning neither INSERT nor
            ' UPDATE. The And here combines the quote position bitwise with the two tests, so the
            ' result is nonzero only when all three hold.
            If InStr(Sentencia, Chr(34)) And InStr(Sentencia, "INSERT") = 0 = True And InStr(Sentencia, "UPDATE") = 0 = True Then
                Sentencia = Replace(Sentencia, Chr(34), "'")
            ElseIf InStr(Sentencia, "('") = 0 And InStr(Sentencia, "')") > 0 And (InStr(Sentencia, "(" + Chr(34)) > 0 Or InStr(Sentencia, Chr(34) + ")") > 0) And InStr(Sentencia, "INSERT ") > 0 Or
                InStr(Sentencia, " = " + Chr(34)) > 0 And InStr(Sentencia, "UPDATE") > 0 Then
                ' In INSERT or UPDATE statements the swap happens only when quotes look like value
                ' delimiters. That means an INSERT with no "('" but with "')" and a quote next to
                ' a parenthesis, or an UPDATE containing = followed by a quote. And binds tighter
                ' than Or, which gives these two groups.
                Sentencia = Replace(Sentencia, Chr(34), "'")
            End If

            ' Placeholders are expanded after the quote swap, so the double quote produced by #d#
            ' survives. Inside an INSERT ... VALUES that already has quotes, #s# becomes an
            ' escaped quote ('') instead of a single one. CFGPRE inserts keep their # text
            ' untouched.
            If InStr(Sentencia, "#") > 0 And InStr(Sentencia, "INTO CFGPRE") = 0 Then
                If InStr(Sentencia, "INSERT INTO") > 0 And InStr(Sentencia, "'") > 0 And InStr(Sentencia, "VALUES") > 0 Then
                    Sentencia = Replace(Sentencia, "#s#", "''")
                Else
                    Sentencia = Replace(Sentencia, "#s#", "'")
                End If
                Sentencia = Replace(Sentencia, "#d#", Chr(34))
            End If

            ' These tokens are expanded last, so the parenthesis and quote tests above never see
            ' them; _cs_ yields an escaped quote in every statement.
            Sentencia = Replace(Sentencia, "_cs_", "''")
            Sentencia = Replace(Sentencia, "_pi_", "(")
            Sentencia = Replace(Sentencia, "_pd_", ")")

            ' CTSTiempos acts as an on-switch here and as a threshold in milliseconds further
            ' down.
            If CTSTiempos Then
                Cronometro = System.Diagnostics.Stopwatch.StartNew()
            End If

            ' A non-empty ConnStr gets its own connection, opened and disposed on each attempt;
            ' otherwise the shared ConexionSQL is used.
            If ConnStr <> "" Then
                Dim scn As SqlConnection = Nothing
1:
                ' Label 1 is the target of the user's retry. It logs again and resets the attempt
                ' counter, unlike the automatic retries at label 3.
                Depura("AccesoDatos: " + Sentencia, False)
                erroresconsecutivos = 0
3:
                Try
                    scn = New SqlConnection(ConnStr)
                    ComandoSQL = New SqlCommand(Sentencia, scn)
                    If InStr(Sentencia, "BACKUP") > 0 Then
                        ' BACKUP statements get 30000 seconds; every other statement gets 0, which
                        ' SqlCommand treats as no time limit.
                        ComandoSQL.CommandTimeout = 30000
                    Else
                        ComandoSQL.CommandTimeout = 0
                    End If
                    Ok = True
                    scn.Open()
                    ComandoSQL.ExecuteNonQuery()
                    scn.Close()
                    scn.Dispose()
                    scn = Nothing
                Catch ex As Exception
                    ' The connection from the failed attempt is disposed before a retry creates a
                    ' new one.
                    If scn IsNot Nothing Then
                        scn.Dispose()
                        scn = Nothing
                    End If
                    Ok = False
                    erroresconsecutivos = erroresconsecutivos + 1
                    Depura(Space(11) + "-----> " + ex.ToString, False)
                    ' Timeout, transport and network errors retry until the fifth failure. The
                    ' counter is raised before the test, so failures 1 to 4 retry and the fifth
                    ' stops. One counter serves every error kind, so mixed errors share the limit.
                    If InStr(ex.ToString, "tiempo de espera") > 0 Then
                        If erroresconsecutivos < 5 Then GoTo 3
                    End If
                    If InStr(ex.ToString, "en el nivel del transporte") > 0 Then
                        If erroresconsecutivos < 5 Then GoTo 3
                    End If
                    If InStr(ex.ToString, "relacionado con la red") > 0 Then
                        If erroresconsecutivos < 5 Then GoTo 3
                    End If
                    ' Deadlocks get up to 15 attempts, with Retardo(5) between them.
                    If InStr(ex.ToString, "interbloqueo") > 0 Then
                        If erroresconsecutivos < 15 Then
                            Retardo(5)
                            GoTo 3
                        End If
                    End If
                    ' AvisaError is ByRef, so while a task runs, the caller's variable is set to
                    ' False as well.
                    If Ejecutando_Tarea Then AvisaError = False
                    If AvisaError Then
                        ' Constraint and marker errors are handed to Mensaje_Jalmera_Sql, which
                        ' builds its own text; on this path no retry question follows.
                        If InStr(ex.ToString, "Jalmera:") Or InStr(ex.ToString, "COLUMN REFERENCE") Or InStr(ex.ToString, "_RESTRICCIONES") Or InStr(ex.ToString, "COLUMN CHECK") Or InStr(ex.ToString, "FOREIGN KEY") Then
                            Mensaje_Jalmera_Sql(ex.ToString, Sentencia)
                        ElseIf InStr(ex.ToString, "NO_ERROR") = 0 And InStr(ex.ToString, "UPDATE LICEN") = 0 Then 'INDICADOR DE QUE NO HUBO ERROR al hacerse el UPDATE
                            ' Statements containing SQLOLEDB show only their first 30 characters;
                            ' the others show up to 7000.
                            If InStr(Sentencia, "SQLOLEDB") > 0 Then
                                MsgBox("(" + Glo_Catalogo + ") AVISO: La instrucción " + vbCr + Mid(Sentencia, 1, 30) + vbCr + "no se realizó correctamente en " + erroresconsecutivos.ToString + " intentos " + vbCr + ex.ToString)
                            Else
                                MsgBox("(" + Glo_Catalogo + ") AVISO: La instrucción " + vbCr + Mid(Sentencia, 1, 7000) + vbCr + "no se realizó correctamente en " + erroresconsecutivos.ToString + " intentos " + vbCr + ex.ToString)
                            End If
                            ' The default button is No. Yes restarts at label 1 with a fresh
                            ' connection and counter.
                            If vbYes = MsgBox("(" + Glo_Catalogo + ") ¿Desea reintentar?", vbYesNo + vbDefaultButton2) Then
                                GoTo 1
                            ElseIf Glo_Desarrollo Then
                                If vbYes = MsgBox("¿*** PARADA PARA DEPURAR ***?", vbYesNo + vbDefaultButton2) Then
                                    _DepuraParada = ""
                                End If
                            End If
                        End If
                    End If
                End Try
            Else
5:
                ' Label 5 is the user retry point for the shared connection. The command is built
                ' again and the counter is reset below.
                ComandoSQL = New SqlCommand(Sentencia, ConexionSQL)
                If InStr(Sentencia, "BACKUP") > 0 Then
                    ComandoSQL.CommandTimeout = 30000
                Else
                    ComandoSQL.CommandTimeout = 0
                End If
                Depura("AccesoDatos: " + Sentencia, False)
                Err.Clear()
                ' With Siempre_Abierta on, the shared connection is neither opened here nor closed
                ' at label 9.
                If Siempre_Abierta = False Then
                    If ConexionSQL.State = ConnectionState.Closed Then
                        ConexionSQL.Open()
                    End If
                End If
                erroresconsecutivos = 0
7:
                Try
                    Ok = True
                    ComandoSQL.ExecuteNonQuery()
                Catch ex As Exception
                    Ok = False
                    erroresconsecutivos = erroresconsecutivos + 1
                    Depura(Space(11) + "-----> " + ex.ToString, False)
                    If InStr(ex.ToString, "tiempo de espera") > 0 Then
                        If erroresconsecutivos < 5 Then GoTo 7
                    End If
                    If InStr(ex.ToString, "en el nivel del transporte") > 0 Then
                        If erroresconsecutivos < 5 Then GoTo 7
                    End If
                    If InStr(ex.ToString, "relacionado con la red") > 0 Then
                        If erroresconsecutivos < 5 Then GoTo 7
                    End If
                    If InStr(ex.ToString, "interbloqueo") > 0 Then
                        If erroresconsecutivos < 15 Then
                            Retardo(5)
                            GoTo 7
                        End If
                    End If
                    If Ejecutando_Tarea Then AvisaError = False
                    If AvisaError Then
                        ' Same routing as on the ConnStr path, but here the retry question follows
                        ' Mensaje_Jalmera_Sql.
                        If InStr(ex.ToString, "Jalmera:") > 0 Or InStr(ex.ToString, "COLUMN REFERENCE") > 0 Or InStr(ex.ToString, "_RESTRICCIONES") > 0 Or InStr(ex.ToString, "COLUMN CHECK") > 0 Or InStr(ex.ToString, "FOREIGN KEY") > 0 Then
                            Mensaje_Jalmera_Sql(ex.ToString, Sentencia)
                            If vbYes = MsgBox("(" + Glo_Catalogo + ") ¿Desea reintentar?", vbYesNo + vbDefaultButton2) Then
                                GoTo 5
                            ElseIf Glo_Desarrollo Then
                                If vbYes = MsgBox("¿*** PARADA PARA DEPURAR ***?", vbYesNo + vbDefaultButton2) Then
                                    _DepuraParada = ""
                                End If
                            End If
                        ElseIf InStr(ex.ToString, "NO_ERROR") = 0 Then 'INDICADOR DE QUE NO HUBO ERROR al hacerse el UPDATE
                            If InStr(Sentencia, "SQLOLEDB") > 0 Then
                                MsgBox("(" + Glo_Catalogo + ") AVISO: La instrucción " + vbCr + Mid(Sentencia, 1, 30) + vbCr + "no se realizó correctamente en " + erroresconsecutivos.ToString + " intentos " + vbCr + ex.ToString)
                            Else
                                ' A linked-server error whose text mentions committing the
                                ' transaction counts as success. Ok goes back to True and every
                                ' message is skipped.
                                If (InStr(ex.ToString, "servidor vinculado") > 0) = True And InStr(ex.ToString, "confirma la transacción") Then
                                    Ok = True
                                    GoTo 9
                                End If
                                MsgBox("(" + Glo_Catalogo + ") AVISO: La instrucción " + vbCr + Mid(Sentencia, 1, 7000) + vbCr + "no se realizó correctamente en " + erroresconsecutivos.ToString + " intentos " + vbCr + ex.ToString)
                            End If

                            If vbYes = MsgBox("(" + Glo_Catalogo + ") ¿Desea reintentar?", vbYesNo + vbDefaultButton2) Then
                                GoTo 5
                            ElseIf Glo_Desarrollo Then
                                If vbYes = MsgBox("¿*** PARADA PARA DEPURAR ***?", vbYesNo + vbDefaultButton2) Then
                                    _DepuraParada = ""
                                End If
                            End If
                        End If
                    Else
                        ' With messages off, three known provider texts from linked-server or
                        ' MSDASQL work count as success, so the caller sees True.
                        If InStr(ex.ToString, "informó de un error que confirma la transacción actual") > 0 And InStr(ex.ToString, "MSDASQL") > 0 Then
                            Ok = True
                        End If
                        If InStr(ex.ToString, "El conjunto de filas utiliza simultaneidad optimista") > 0 And InStr(ex.ToString, "MSDASQL") > 0 Then 'Inidicador en Advance
                            Ok = True
                        End If
                        If InStr(ex.ToString, "linked server") > 0 And InStr(ex.ToString, "algunos valores han cambiado desde la última vez que se leyó") > 0 Then
                            Ok = True
                        End If
                    End If
                End Try
9:
                ' Label 9 is reached by falling through or from the linked-server case above.
                If Siempre_Abierta = False Then
                    ConexionSQL.Close()
                End If
            End If

            If CTSTiempos Then
                ' ms2 keeps its initial 0, so the test compares the elapsed milliseconds with
                ' CTSTiempos. For example, with CTSTiempos at 500, a 620 ms statement is reported
                ' as "Segundos-620" followed by the statement.
                ms = CInt(Cronometro.ElapsedMilliseconds)
                If ms - ms2 > CTSTiempos Then
                    Controla_Braletro("Segundos-" + CStr(ms - ms2) + vbCrLf + Sentencia, "TIEMPOS")
                End If
            End If

            If ComandoSQL IsNot Nothing Then ComandoSQL.Dispose()

        End If

        Return Ok
    End Function

    ''' <summary>
    ''' Returns a new, unattached row with the schema of table Fic in Ds_Fic. When the table is not
    ''' there yet, Carga_Row_Vacia is tried first. Nothing comes back when the table still cannot be
    ''' found.
    ''' </summary>
    Public Function New_row(Fic As String) As System.Data.DataRow
        ' Not (IndexOf <> -1) holds only when the table is missing.
        If Not Ds_Fic.Tables.IndexOf(Fic) <> -1 Then
            Carga_Row_Vacia(Fic) 'LA CARGAMOS SI ES POSIBLE
        End If
        If Ds_Fic.Tables.IndexOf(Fic) <> -1 Then
            Return Ds_Fic.Tables(Fic).NewRow
        Else
            Return Nothing
        End If
    End Function

End Module
