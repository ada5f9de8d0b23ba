Imports System.Data.SqlClient
Imports System.IO
Imports System.Diagnostics
Imports System.Globalization.CultureInfo
Partial Module Datos

    Public Function Dato_Col(ByVal Dc As DataColumn, ByVal Campos As DataRow, ByVal Avisa As Boolean, ByVal Es_Config_o_Tsql As Boolean) As String
        Dim S_Fec As Boolean = False
        Dim TipoDato, Dato, comi As String
        ' Text and date literals use a single quote on SQL Server or when Es_Config_o_Tsql is set,
        ' and a double quote otherwise.
        If SqlServer Or Es_Config_o_Tsql Then 'vesus
            comi = "'"
        Else
            comi = Chr(34)
        End If
        TipoDato = Dc.DataType.ToString
        Select Case TipoDato
            ' Strings are quoted, numbers are returned bare with a decimal point, and dates and
            ' every other type are quoted in their default string form, so the result can be
            ' placed straight into a VALUES or SET list.
            Case "System.String" 'cadena
                If SqlServer Or Es_Config_o_Tsql Then 'versys
                    Dato = Campos.Item(Dc.ColumnName).ToString.Trim
                    ' An empty or all-blank value becomes one space, so the column receives " "
                    ' rather than an empty literal.
                    If Dato = "" Then
                        Dato = " "
                    End If
                    ' MaxLength is -1 when the column has no limit, so the check runs only for
                    ' limited columns; Avisa controls whether the user sees the shortened text.
                    If Dc.MaxLength > 0 And Dato.Length > Dc.MaxLength Then
                        Dato = Mid$(Dato, 1, Dc.MaxLength)
                        If Avisa Then
                            MsgBox("AVISO: El texto " + vbCr + Dato + vbCr + " ha sido truncado por exceso de tamaño")
                        End If
                    End If
                    ' Embedded quotes are doubled after truncation, so the quoted literal may run
                    ' past MaxLength in the text, but the stored value does not. For example,
                    ' O'Neil becomes 'O''Neil'.
                    Dato = Replace(Dato, "'", "''")
                    Dato = comi + Dato + comi
                Else 'no sql
                    ' For the non-SQL dialect a double quote inside the value is replaced by two
                    ' single quotes, because the double quote is the delimiter here.
                    Dato = Replace(RCadena(Campos.Item(Dc.ColumnName)), Chr(34), "''")

                    ' DESART is capped at 60 characters whatever MaxLength says, and this cut
                    ' happens without a warning.
                    If UCase(Dc.ColumnName) = "DESART" Then
                        If Dato.Length > 60 Then Dato = Mid(Dato, 1, 60)
                    End If

                    If Dc.MaxLength > 0 And Dato.Length > Dc.MaxLength Then
                        Dato = Mid$(Dato, 1, Dc.MaxLength)
                        If Avisa Then
                            MsgBox("AVISO: El texto " + vbCr + Dato + vbCr + " ha sido truncado por exceso de tamaño")
                        End If
                    End If
                    If Dato = "" Then
                        Dato = " "
                    End If

                    Dato = comi + Dato + comi

                End If
            Case "System.Double", "System.Int32", "System.Int16", "System.Single", "System.Decimal", "System.Float", "System.Byte"
                If SqlServer Or Es_Config_o_Tsql Then 'ms
                    ' Both branches do the same thing: a decimal comma from Valor becomes a point,
                    ' so 3,5 is emitted as 3.5.
                    Dato = Replace(Valor(Campos.Item(Dc.ColumnName)), ",", ".")
                Else
                    Dato = Replace(Valor(Campos.Item(Dc.ColumnName)), ",", ".")
                End If
            Case "System.DateTime"
                ' A date that Nada reports as empty is written as the literal time 0:0:0.
                If Nada(Campos.Item(Dc.ColumnName), False) Then
                    Dato = comi + "0:0:0" + comi
                Else
                    If S_Fec And Es_Config_o_Tsql And InStr(Config_ConnSql, "servidor-virtual.example") > 0 Then
                        Dato = comi + formato(Campos.Item(Dc.ColumnName), "mm/dd/aaaa", 0) + comi
                    Else
                        Dato = comi & Campos.Item(Dc.ColumnName) & comi
                    End If
                End If
            Case Else
                Dato = comi & Campos.Item(Dc.ColumnName) & comi
        End Select
        Dato_Col = Dato

    End Function

    'bajarlo despues incentivos liquidaciones
    Public Function SelXml(ByVal SelectSQL As String) As String
        Dim FilaDeDatos As DataRow
        Dim columnas As Short
        Dim TipoDato As String
        Dim daDatos As New SqlDataAdapter
        Dim dsDatos As New DataSet
        Dim S_Fec As Boolean

        Try
            ' Fill opens ConexionSQL itself when it is closed and closes it again afterwards.
            daDatos.SelectCommand = New SqlCommand(SelectSQL, ConexionSQL)
            daDatos.Fill(dsDatos)
        Catch ex As Exception
            ' On failure the query is swapped for a one-row result whose ERROR column holds the
            ' failed text, with quotes doubled so it stays a valid literal.
            daDatos.SelectCommand = New SqlCommand("SELECT 'error en [" + Replace(SelectSQL, "'", "''") + "]' AS ERROR", ConexionSQL)
            daDatos.Fill(dsDatos)
        End Try

        ' An empty result still produces a single placeholder row in a table renamed Error, with
        ' nulls cleared and dates set to 01/01/1900, so the XML is never empty.
        If dsDatos.Tables(0).Rows.Count = 0 Then
            dsDatos.Tables(0).TableName = "Error"
            FilaDeDatos = dsDatos.Tables(0).NewRow
            Call QuitarNulos(FilaDeDatos, True, False, "")
            For columnas = 0 To FilaDeDatos.Table.Columns.Count - 1
                TipoDato = FilaDeDatos.Table.Columns(columnas).DataType.ToString()
                If TipoDato = "System.DateTime" Then
                    FilaDeDatos.Item(columnas) = "01/01/1900"
                End If
            Next columnas
            dsDatos.Tables(0).Rows.Add(FilaDeDatos)
        End If

        ' S_Fec records whether any column is a date, which decides whether the per-cell date pass
        ' below is needed.
        If dsDatos.Tables.Count > 0 Then
            S_Fec = False
            For columnas = 0 To dsDatos.Tables(0).Columns.Count - 1
                TipoDato = dsDatos.Tables(0).Columns(columnas).DataType.ToString()
                If TipoDato = "System.DateTime" Then S_Fec = True
            Next columnas
        End If

        For Each FilaDeDatos In dsDatos.Tables(0).Rows
            If S_Fec Then
                For columnas = 0 To FilaDeDatos.Table.Columns.Count - 1
                    ' Null dates get 01/01/1900 before QuitarNulos runs on the row, so a DateTime
                    ' column ends with a real date.
                    If FilaDeDatos.Item(columnas) Is DBNull.Value Then
                        TipoDato = FilaDeDatos.Table.Columns(columnas).DataType.ToString()
                        If TipoDato = "System.DateTime" Then
                            FilaDeDatos.Item(columnas) = "01/01/1900"
                        End If
                    End If
                Next columnas
            End If
            Call QuitarNulos(FilaDeDatos, True, False, "")
        Next

        Dim StrWr As New StringWriter()
        ' IgnoreSchema writes only the data elements, with no inline XSD.
        dsDatos.WriteXml(StrWr, XmlWriteMode.IgnoreSchema)
        SelXml = StrWr.ToString()
        ' Every double quote is stripped, including those inside the data. The next Replace
        ' therefore matches the xml:space attribute in its unquoted form, so the two steps must
        ' run in this order.
        SelXml = Replace(SelXml, Chr(34), "")
        SelXml = Replace(SelXml, " xml:space=preserve", "")

    End Function

    'bajarlo despues incentivos liquidaciones
    Public Function SelCsv(ByVal SelectSQL As String) As String
        Dim FilaDeDatos As DataRow
        Dim columnas As Short
        Dim TipoDato As String
        Dim daDatos As New SqlDataAdapter
        Dim dsDatos As New DataSet


        Try
            daDatos.SelectCommand = New SqlCommand(SelectSQL, ConexionSQL)
            daDatos.Fill(dsDatos)
        Catch ex As Exception
            ' As in SelXml, a failed query still yields a one-column ERROR result, so the CSV gets
            ' a header and one line.
            daDatos.SelectCommand = New SqlCommand("SELECT 'error en [" + Replace(SelectSQL, "'", "''") + "]' AS ERROR", ConexionSQL)
            daDatos.Fill(dsDatos)
        End Try

        SelCsv = ""
        For columnas = 0 To dsDatos.Tables(0).Columns.Count - 1
            ' The header lists column names separated by semicolons, and the trailing separator is
            ' cut off by the Mid that follows.
            SelCsv = SelCsv + dsDatos.Tables(0).Columns(columnas).ColumnName + ";"
        Next columnas
        SelCsv = Mid(SelCsv, 1, Len(SelCsv) - 1)
        SelCsv = SelCsv + vbCrLf

        For Each FilaDeDatos In dsDatos.Tables(0).Rows
            For columnas = 0 To dsDatos.Tables(0).Columns.Count - 1
                TipoDato = dsDatos.Tables(0).Columns(columnas).DataType.ToString()
                If TipoDato = "System.String" Then
                    ' Only String columns are wrapped in double quotes; other types use their
                    ' default string conversion, and null cells come out empty.
                    SelCsv = SelCsv + Chr(34) & FilaDeDatos.Item(columnas) & Chr(34) & ";"
                Else
                    SelCsv = SelCsv & FilaDeDatos.Item(columnas) & ";"
                End If
            Next columnas
            ' Each row drops its final semicolon and ends with CRLF, matching the header line.
            SelCsv = Mid(SelCsv, 1, Len(SelCsv) - 1)
            SelCsv = SelCsv + vbCrLf
        Next

    End Function

    ''' <summary>
    ''' Builds the WHERE text from every row of Campos, keeping only columns that also exist in
    ''' Claves. Each match adds " AND col = value", and Quita_and receives the string with that
    ''' leading " AND ".
    ''' </summary>
    Public Function Condicion_Fic(ByVal Fic As String, ByVal Campos As System.Data.DataTable, ByVal Claves As System.Data.DataTable) As String

        Dim Columna As DataColumn
        Dim Fila As DataRow
        Condicion_Fic = ""
        For Each Fila In Campos.Rows
            For Each Columna In Campos.Columns
                If Not Claves.Columns.IndexOf(Columna.ColumnName) = -1 Then
                    If Columna.DataType.ToString = "System.String" Then
                        ' Key strings are delimited with double quotes, a single quote is doubled
                        ' and a double quote becomes two single quotes; for example, a COD of A"B
                        ' gives COD = "A''B".
                        Condicion_Fic = Condicion_Fic + " AND " + Columna.ColumnName + " = " + Chr(34) & Replace(Replace(Fila.Item(Columna) & "", "'", "''"), Chr(34), "''") & Chr(34)
                    Else
                        Condicion_Fic = Condicion_Fic + " AND " + Columna.ColumnName + " = " + Valor_Str(Fila.Item(Columna))
                    End If
                End If
            Next
        Next

        Condicion_Fic = Quita_and(Condicion_Fic)

    End Function

    Public Sub Borra(ByVal Fic As String, ByVal Campos As System.Data.DataTable, ByVal ConnStr As String, ByVal Claves As System.Data.DataTable, ByRef Ha_Borrado As Boolean, ByVal Fic_Logicos As String)

        Dim Comando As New SqlCommand
        Dim Columna As DataColumn
        Dim Fila As DataRow
        Dim Dml, Cond As String
        Dim Inicio, i, Milisegundos As Integer
        Dim CampoABCDE() As String
        Dim j As Short
        Dim Reloj As New Stopwatch

        'acceso a MDB
        If Not (SqlServer And InStr(UCase(ConnStr), ".MDB") = 0) Then 'ACCESO OLE
            Call Access_Borra(Fic, Campos, Claves, ConnStr, Ha_Borrado, Fic_Logicos)
            Exit Sub
        End If
        Ha_Borrado = False

        ' With no columns the method exits before building any DELETE and leaves Ha_Borrado False.
        If Campos.Columns.Count = 0 Then
            Comando.Dispose()
            Exit Sub
        End If

        Cond = ""
        For Each Fila In Campos.Rows
            For Each Columna In Campos.Columns
                If Not Claves.Columns.IndexOf(Columna.ColumnName) = -1 Then
                    ' Dates are quoted like strings here. The double quotes become single quotes
                    ' when Dml is finished.
                    If Columna.DataType.ToString = "System.String" Or Columna.DataType.ToString = "System.DateTime" Then
                        Cond = Cond + " AND " + Columna.ColumnName + " = " + Chr(34) & Replace(Replace(Fila.Item(Columna) & "", "'", "''"), Chr(34), "''") & Chr(34)
                    Else
                        Cond = Cond + " AND " + Columna.ColumnName + " = " + Valor_Str(Fila.Item(Columna))
                    End If
                End If
            Next
        Next

        Cond = Quita_and(Cond)

        ' The pairs from Get_Campos are read from index 1, the odd element being the text to find
        ' and the next one its replacement, and they are applied to the table name.
        If Fic_Logicos <> "" Then
            CampoABCDE = Get_Campos(Fic_Logicos)                                     'Obtener ABCDE 
            For i = 1 To UBound(CampoABCDE) Step 2
                Fic = Replace(Fic, CampoABCDE(i), CampoABCDE(i + 1))                 'Sustituir en Sql 
            Next
        End If

        Dml = "DELETE FROM " + Fic + " WHERE " + Cond
        ' Every double quote in the statement becomes a single quote, so the literals built above
        ' reach SQL Server with standard quoting.
        Dml = Replace(Dml, Chr(34), "'")

        If Haz_Susti_Tablas Then
            Dml = Sustituye_Tablas(Dml)
        End If

        Depura("Accesodatos: " + Dml, False)

        ' Ha_Borrado is raised before execution and lowered only by a final failure, so a retried
        ' success still reports True.
        Ha_Borrado = True

        If CTSTiempos <> 0 Then : Reloj.Start() : End If

        ' A non-empty ConnStr runs the delete on its own connection, which the Finally closes
        ' after each attempt so the next Open succeeds.
        If ConnStr <> "" Then 'instruc variable
            Dim ConexionSQL_Parcial As New SqlConnection(ConnStr)
            Comando = New SqlCommand(Dml, ConexionSQL_Parcial) : Comando.CommandTimeout = 0
            j = 0
            Do
                Try
                    ConexionSQL_Parcial.Open()
                    Comando.ExecuteNonQuery()
                    ConexionSQL_Parcial.Close()
                Catch ex As Exception
                    j = j + 1
                    ' j counts failures: a timeout message with j still below 5 retries, so there
                    ' are at most five attempts before the failure is logged.
                    If InStr(ex.ToString, "tiempo de espera") > 0 AndAlso j < 5 Then
                        Continue Do
                    End If
                    Ha_Borrado = False
                    Depura("### Error sub Borra ### " + Dml, False)
                Finally
                    ConexionSQL_Parcial.Close()
                End Try
                ' Reached after success or after a non-retried failure; Continue Do skips it for
                ' retries.
                Exit Do
            Loop
            ConexionSQL_Parcial.Dispose()
        Else
            Comando = New SqlCommand(Dml, ConexionSQL) : Comando.CommandTimeout = 0
            Err.Clear()
            'Ejecutar instruccion directamente
            If Not Siempre_Abierta And ConexionSQL.State = ConnectionState.Closed Then
                ConexionSQL.Open()
            End If
            j = 0
            Do
                Try
                    Comando.ExecuteNonQuery()
                Catch ex As Exception
                    j = j + 1
                    ' Timeout, transport and network messages each allow up to five attempts, but
                    ' they all share one j counter with the deadlock case.
                    If InStr(ex.ToString, "tiempo de espera") > 0 AndAlso j < 5 Then
                        Continue Do
                    End If
                    If InStr(ex.ToString, "en el nivel del transporte") > 0 AndAlso j < 5 Then
                        Continue Do
                    End If
                    If InStr(ex.ToString, "relacionado con la red") > 0 AndAlso j < 5 Then
                        Continue Do
                    End If
                    ' A deadlock waits Retardo(5) and allows up to fifteen attempts in total.
                    If InStr(ex.ToString, "interbloqueo") > 0 AndAlso j < 15 Then
                        Retardo(5)
                        Continue Do
                    End If
                    Ha_Borrado = False
                    ' Constraint-style messages are shown through Mensaje_Jalmera_Sql. Other
                    ' errors raise a box only in development with Avisa_Error set, and are logged
                    ' only when Avisa_Error is off.
                    If InStr(ex.ToString, "Jalmera:") Or InStr(ex.ToString, "COLUMN REFERENCE") Or InStr(ex.ToString, "_RESTRICCIONES") Or InStr(ex.ToString, "COLUMN CHECK") Or InStr(ex.ToString, "FOREIGN KEY") Then
                        Mensaje_Jalmera_Sql(ex.ToString, Dml)
                    Else
                        If Avisa_Error And (Glo_Desarrollo Or Glo_DesarrolloBraletro) Then
                            MsgBox("DESARROLLO AVISO : ERROR en la instrucción (" + Glo_Catalogo + ") : " + vbCr + Dml + vbCr + ex.ToString + vbCr)
                        End If
                        If Not Avisa_Error Then
                            Depura("### Error sub Borra ### " + Dml, False)
                        End If
                    End If
                End Try
                Exit Do
            Loop
            If Not Siempre_Abierta Then
                ConexionSQL.Close()
            End If
        End If

        ' A table whose name appears anywhere in Fics_Ram is reloaded in full after the delete, so
        ' the cached copy reflects the removed rows; Fic here is already the substituted name.
        If InStr(Fics_Ram, Fic) > 0 Then
            Call Carga_Ram(Fic, "*")
        End If

        ' The Stopwatch runs only when CTSTiempos is non-zero, and the elapsed milliseconds are
        ' compared with that threshold before Controla_Braletro records the statement.
        If CTSTiempos <> 0 Then
            Milisegundos = CInt(Reloj.ElapsedMilliseconds)
            If Milisegundos - Inicio > CTSTiempos Then
                Controla_Braletro("Segundos-" + CStr(Milisegundos - Inicio) + vbCrLf + Dml, "TIEMPOS")
            End If
        End If


        Comando.Dispose()

    End Sub

    Public Sub Ins(ByVal Fic As String, ByVal Lista_Campos As String, ByVal Lista_Valores As String, ByVal ConnStr As String, ByRef Werr As Boolean)

        Dim Comando As SqlCommand
        Dim Dml As String
        Dim Inicio, Milisegundos As Integer
        Dim Reloj As New Stopwatch
        Dim Daux As New DataSet

        Werr = False

        'acceso a MDB
        If SqlServer = False Or InStr(UCase(ConnStr), ".MDB") <> 0 Then 'ACCESO OLE 
            ' The Access path returns without touching Werr, which stays False.
            Call Access_Ins(Fic, Lista_Campos, Lista_Valores, ConnStr)
            Exit Sub
        End If                                                                     'MS SQL

        ' Lista_Campos and Lista_Valores are inserted verbatim, so the values must already be
        ' quoted and escaped, for example by Dato_Col.
        Dml = "INSERT INTO " + Fic + " (" + Lista_Campos + ") VALUES(" + Lista_Valores + ")"
        Depura("AccesoDatos: " + Dml, False)

' A retry jumps back to this label, restarting the timer and building a new command with the same
' Dml.
again:
        If CTSTiempos <> 0 Then : Reloj.Restart() : End If

        'instruc variable
        Comando = New SqlCommand(Dml, ConexionSQL) : Comando.CommandTimeout = 0
        ' The shared connection is opened if needed and always closed afterwards, even when it was
        ' open on entry.
        If ConexionSQL.State = ConnectionState.Closed Then
            ConexionSQL.Open()
        End If
        Try
            ' Werr is cleared on each attempt, so only the last attempt decides the value the
            ' caller sees.
            Werr = False
            Comando.ExecuteNonQuery()
        Catch ex As Exception
            Werr = True
            If InStr(ex.ToString, "Jalmera:") Or InStr(ex.ToString, "COLUMN REFERENCE") Or InStr(ex.ToString, "_RESTRICCIONES") Or InStr(ex.ToString, "COLUMN CHECK") Or InStr(ex.ToString, "FOREIGN KEY") Then
                Mensaje_Jalmera_Sql(ex.ToString, Dml)
            Else
                ' An error whose text contains NO_ERROR sets Werr without showing any message.
                If InStr(ex.ToString, "NO_ERROR") = 0 Then
                    MsgBox(ex.ToString + " en " + vbCr + Comando.CommandText, vbCritical + vbOKOnly, "AVISO IMPORTANTE")
                End If
            End If
            ' The retry prompt appears only in development mode and defaults to No.
            If (Glo_Desarrollo Or Glo_DesarrolloBraletro) AndAlso MsgBoxResult.Yes = MsgBox("(" + Glo_Catalogo + ") ¿Desea reintentar?", vbYesNo + vbDefaultButton2) Then GoTo again
        End Try
        ConexionSQL.Close()

        If CTSTiempos <> 0 Then
            Milisegundos = CInt(Reloj.ElapsedMilliseconds)
            If Milisegundos - Inicio > CTSTiempos Then
                Controla_Braletro("Segundos-" + CStr(Milisegundos - Inicio) + vbCrLf + Dml, "TIEMPOS")
            End If
        End If

    End Sub

End Module
