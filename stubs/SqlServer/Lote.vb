' Part of the SQL Server stand-in (see Servidor.vb): one client session on MariaDB. It splits a T-SQL
' batch into statements, runs IF / ELSE / WHILE / BEGIN...END, DECLARE and SET itself (T-SQL variables
' are MariaDB user variables), keeps @@ROWCOUNT, SET ROWCOUNT, SET NOCOUNT and the transaction count,
' and hands each statement, rewritten by Traductor, to MariaDB; results go back as TDS tokens.

Imports System.Data.Common
Imports System.Globalization
Imports System.Text.RegularExpressions
Imports MySqlConnector

''' <summary>
''' Turns the text of a batch into a tree of Nodo values, then runs it. Lista, Analiza, Simple and
''' HastaInicio cut the tokens at statement starters outside parentheses and CASE, and EjecutaNodo
''' walks the tree, handing each plain statement to Sentencia. Sentencia runs control, variable and
''' transaction statements itself and sends the rest, translated, through Ejecuta or Escalar. Both
''' open their command with Nuevo and release it with Termina, so Cancela from another thread can
''' cancel the one command running; the Cancelado flag stays set until FinPeticion. Salida values
''' climb back through EjecutaNodo, so BREAK leaves the nearest WHILE and RETURN the whole batch.
''' SET ROWCOUNT, SET NOCOUNT and the transaction count live in session fields and last from batch
''' to batch; switched-off constraints and triggers are shared by every session.
''' </summary>
Friend Enum Salida
    Sigue
    Rompe       ' BREAK
    Continua    ' CONTINUE
    Vuelve      ' RETURN
End Enum

Friend Class Nodo
    Public Tipo As Char                 ' S statement, I IF, W WHILE, B BEGIN ... END
    Public Toks As List(Of Tok)         ' the statement, or the condition of IF / WHILE
    Public Hijos As New List(Of Nodo)   ' IF: then [, else]; WHILE: body; B: the statements
End Class

Friend Class Parametro
    Public Nombre As String
    Public Salida As Boolean
    Public Tipo As TipoTds
    Public Valor As Object
End Class

' The client cancelled (attention): the reply is dropped.
Friend Class Cancelacion
    Inherits Exception
End Class

Friend Class Ejecutor
    Public Usuario As String = ""
    Public Equipo As String = ""
    Public Aplicacion As String = ""
    Public BaseLogin As String = ""     ' the login's catalog ("" = master)
    Public Base As String = "master"    ' the current database, as the client knows it
    Public Filas As Long                ' @@ROWCOUNT
    Public Transacciones As Integer     ' @@TRANCOUNT
    Public R As Respuesta               ' the reply being written
    Private Clave As String = ""
    Private Descriptor As Long
    Private LimiteFilas As Long         ' SET ROWCOUNT
    Private SinCuenta As Boolean        ' SET NOCOUNT ON
    Private Db As MySqlConnection
    Private Comando As MySqlCommand     ' the one running, for a cancel
    Private Cancelado As Boolean
    Private ReadOnly Traductor As Traductor

    ' Statement starters; a statement ends where the next one starts (T-SQL needs no semicolons).
    Private Shared ReadOnly Inicios As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {
        "SELECT", "INSERT", "UPDATE", "DELETE", "IF", "ELSE", "BEGIN", "END", "WHILE", "DECLARE", "SET", "EXEC",
        "EXECUTE", "CREATE", "ALTER", "DROP", "GRANT", "REVOKE", "DENY", "USE", "PRINT", "RAISERROR", "RETURN",
        "TRUNCATE", "COMMIT", "ROLLBACK", "SAVE", "BREAK", "CONTINUE", "GOTO", "WAITFOR", "OPEN", "CLOSE", "FETCH",
        "DEALLOCATE", "MERGE", "BACKUP", "RESTORE", "DBCC", "CHECKPOINT", "KILL"}
    ' System procedures that change no data here: accepted and ignored.
    Private Shared ReadOnly Ignorados As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {
        "sp_bindefault", "sp_unbindefault", "sp_bindrule", "sp_unbindrule", "sp_defaultlanguage", "sp_addextendedproperty",
        "sp_dropextendedproperty", "sp_updateextendedproperty", "sp_addrolemember", "sp_droprolemember", "sp_grantdbaccess",
        "sp_revokedbaccess", "sp_changedbowner", "sp_recompile", "sp_updatestats"}

    Sub New()
        Traductor = New Traductor(Me)
    End Sub

    ' ---- connection ------------------------------------------------------------------------------------

    Private Function Cadena(usuario As String, clave As String, base As String) As String
        Dim b As New MySqlConnectionStringBuilder With {
            .Server = Servidor.MariaDbServidor, .Port = CUInt(Servidor.MariaDbPuerto), .UserID = usuario, .Password = clave,
            .Database = base, .AllowUserVariables = True, .GuidFormat = MySqlGuidFormat.None, .ConvertZeroDateTime = True,
            .DefaultCommandTimeout = 0, .Pooling = False, .CharacterSet = "utf8mb4"}
        Return b.ConnectionString
    End Function

    ' SQL authentication: the login is the MariaDB account. Nothing on error.
    Function Conecta(usuario As String, clave As String, base As String) As ErrorSql
        Me.Usuario = usuario
        Me.Clave = clave
        BaseLogin = If(base.Equals("master", StringComparison.OrdinalIgnoreCase), "", base)
        Try
            Abre(BaseLogin)
            Return Nothing
        Catch ex As MySqlException When ex.Number = 1049
            Return New ErrorSql(4060, "No se puede abrir la base de datos """ & base & """ solicitada por el inicio de sesión. Error de inicio de sesión.", 11)
        Catch ex As MySqlException When ex.Number = 1045 OrElse ex.Number = 1044
            Return New ErrorSql(18456, "Error de inicio de sesión del usuario '" & usuario & "'.", 14)
        Catch ex As Exception
            Return New ErrorSql(50000, "El servidor sustituto no pudo conectar con MariaDB: " & ex.Message, 14)
        End Try
    End Function

    Private Sub Abre(nombre As String)
        Cierra()
        Db = New MySqlConnection(Cadena(Usuario, Clave, nombre))
        Db.Open()
        ' Comparisons like SQL Server's Modern_Spanish_CI_AS (case-insensitive, trailing blanks ignored), CHAR
        ' columns read back padded, backslashes as plain characters, READ COMMITTED.
        Using c As New MySqlCommand("SET SESSION sql_mode = 'STRICT_TRANS_TABLES,ERROR_FOR_DIVISION_BY_ZERO,NO_ENGINE_SUBSTITUTION," &
                "NO_BACKSLASH_ESCAPES,PAD_CHAR_TO_FULL_LENGTH', collation_connection = '" & Traductor.Colacion & "'; " &
                "SET SESSION TRANSACTION ISOLATION LEVEL READ COMMITTED", Db)
            c.ExecuteNonQuery()
        End Using
        Base = If(nombre = "", "master", nombre)
        Transacciones = 0
    End Sub

    Sub Cierra()
        If Db IsNot Nothing Then Db.Dispose()
        Db = Nothing
    End Sub

    ' USE: master (no MariaDB database) or a database.
    Private Sub CambiaBase(nombre As String)
        Dim Antes = Base
        ' SQL Server allows USE inside an open transaction, but here a change of database is
        ' refused while the transaction count is above zero; USE of the current database still
        ' passes.
        If Transacciones > 0 AndAlso Not nombre.Equals(Base, StringComparison.OrdinalIgnoreCase) Then
            Throw New ErrorSql(50000, "Este servidor no cambia de base de datos dentro de una transacción.")
        End If
        Try
            If nombre = "" OrElse nombre.Equals("master", StringComparison.OrdinalIgnoreCase) Then
                If Base <> "master" Then Abre("")
            Else
                Db.ChangeDatabase(nombre)
                Base = nombre
            End If
        Catch ex As MySqlException
            Throw TraduceError(ex, "USE")
        End Try
        If Antes <> Base Then R.EnvChange(1, Base, Antes)
    End Sub

    ' A pooled connection used again (RESETCONNECTION): back to the state after login.
    Sub Reinicia()
        If Transacciones > 0 Then Ejecuta("ROLLBACK", 0, False)
        Transacciones = 0
        LimiteFilas = 0
        SinCuenta = False
        Filas = 0
        If Not Base.Equals(If(BaseLogin = "", "master", BaseLogin), StringComparison.OrdinalIgnoreCase) Then CambiaBase(BaseLogin)
    End Sub

    ' Attention: stop what runs now.
    Sub Cancela()
        SyncLock Me
            Cancelado = True
            If Comando IsNot Nothing Then
                Try
                    Comando.Cancel()
                Catch
                End Try
            End If
        End SyncLock
    End Sub

    Sub FinPeticion()
        SyncLock Me
            Cancelado = False
        End SyncLock
    End Sub

    ' ---- running SQL on MariaDB ------------------------------------------------------------------------

    Private Function Nuevo(sql As String) As MySqlCommand
        If Db Is Nothing Then Throw New ErrorSql(50000, "No hay conexión con MariaDB.")
        If Cancelado Then Throw New Cancelacion
        Dim c As New MySqlCommand(sql, Db) With {.CommandTimeout = 0}
        SyncLock Me
            Comando = c
        End SyncLock
        Return c
    End Function

    Private Sub Termina(c As MySqlCommand)
        SyncLock Me
            Comando = Nothing
        End SyncLock
        c.Dispose()
    End Sub

    ' Runs one MariaDB statement. Result sets go to the client when enviar; a statement without rows ends
    ' with a DONE for cmdTds (INSERT / UPDATE / DELETE, 0 for others). Gives the row count.
    Private Function Ejecuta(sql As String, cmdTds As Integer, enviar As Boolean) As Long
        Dim c = Nuevo(sql)
        Try
            Dim Total As Long = -1
            Using Rd = c.ExecuteReader()
                Do
                    If Rd.FieldCount > 0 Then
                        Total = Resultado(Rd, enviar)
                        If enviar Then R.FinSentencia(Respuesta.CMD_SELECT, Total, Not SinCuenta)
                    End If
                Loop While Rd.NextResult()
                If Total < 0 Then
                    Total = Math.Max(Rd.RecordsAffected, 0)
                    If enviar Then R.FinSentencia(cmdTds, Total, cmdTds <> 0 AndAlso Not SinCuenta)
                End If
            End Using
            Return Total
        Catch ex As MySqlException When ex.Number = 1292 AndAlso Regex.IsMatch(ex.Message, "^Truncated incorrect (DECIMAL|DOUBLE|INTEGER) value: ' *'$")
            ' SQL Server takes a blank string for 0 where it wants a number; MariaDB's strict mode refuses it
            ' in a write: the statement again without it.
            Ejecuta("SET SESSION sql_mode = REPLACE(@@sql_mode, 'STRICT_TRANS_TABLES', '')", 0, False)
            Try
                Return Ejecuta(sql, cmdTds, enviar)
            Finally
                Ejecuta("SET SESSION sql_mode = CONCAT(@@sql_mode, ',STRICT_TRANS_TABLES')", 0, False)
            End Try
        Catch ex As MySqlException
            If Cancelado Then Throw New Cancelacion
            Throw TraduceError(ex, sql)
        Finally
            Termina(c)
        End Try
    End Function

    Private Function Escalar(sql As String) As Object
        Dim c = Nuevo(sql)
        Try
            Return c.ExecuteScalar()
        Catch ex As MySqlException
            If Cancelado Then Throw New Cancelacion
            Throw TraduceError(ex, sql)
        Finally
            Termina(c)
        End Try
    End Function

    ' A result set: the TDS type of each column from what MariaDB says of it, then the rows.
    Private Function Resultado(rd As MySqlDataReader, enviar As Boolean) As Long
        Dim Esquema = rd.GetColumnSchema()
        Dim n = rd.FieldCount
        Dim Tipos(n - 1) As TipoTds
        Dim Nombres(n - 1) As String
        For i = 0 To n - 1
            Tipos(i) = TipoDe(rd.GetFieldType(i), Esquema(i))
            Nombres(i) = rd.GetName(i)
            ' an expression without an alias has no name in SQL Server (MariaDB names it by its text)
            If String.IsNullOrEmpty(Esquema(i).BaseColumnName) AndAlso Not Regex.IsMatch(Nombres(i), "^[\p{L}_#$][\p{L}\d_#@$]*$") Then Nombres(i) = ""
        Next
        If enviar Then R.Columnas(Tipos, Nombres)
        Dim Cuenta As Long = 0
        Dim Valores(n - 1) As Object
        While rd.Read()
            If Cancelado Then Throw New Cancelacion
            For i = 0 To n - 1
                Valores(i) = If(rd.IsDBNull(i), DBNull.Value, rd.GetValue(i))
                ' TIME values go out as hh:mm:ss text rather than as SQL Server's time type, so
                ' fractions of a second are dropped.
                If TypeOf Valores(i) Is TimeSpan Then Valores(i) = DirectCast(Valores(i), TimeSpan).ToString("hh\:mm\:ss")
            Next
            If enviar Then
                Try
                    R.Fila(Tipos, Valores)
                Catch ex As OverflowException
                    Throw New ErrorSql(8115, "Error de desbordamiento aritmético al convertir expression al tipo de datos int.")
                End Try
            End If
            Cuenta += 1
        End While
        Return Cuenta
    End Function

    ' The CLR types SQL Server would give: Int32 for COUNT(*) and other integers, Int16, Byte, Decimal,
    ' Double, DateTime, String, Byte().
    Private Shared Function TipoDe(clr As Type, col As DbColumn) As TipoTds
        If String.Equals(col.DataTypeName, "BIT", StringComparison.OrdinalIgnoreCase) AndAlso If(col.ColumnSize, 1) = 1 Then Return New TipoTds(TipoTds.BITN, 1)
        Select Case Type.GetTypeCode(clr)
            Case TypeCode.Boolean : Return New TipoTds(TipoTds.BITN, 1)
            Case TypeCode.Byte, TypeCode.SByte : Return New TipoTds(TipoTds.INTN, 1)     ' SQL Server's tinyint is 0-255
            Case TypeCode.Int16 : Return New TipoTds(TipoTds.INTN, 2)
            ' Every wider integer, BIGINT included, is described as a 4-byte int, whereas SQL
            ' Server sends a bigint column as 8 bytes.
            Case TypeCode.UInt16, TypeCode.Int32, TypeCode.UInt32, TypeCode.Int64, TypeCode.UInt64 : Return New TipoTds(TipoTds.INTN, 4)
            Case TypeCode.Single : Return New TipoTds(TipoTds.FLTN, 4)
            Case TypeCode.Double : Return New TipoTds(TipoTds.FLTN, 8)
            Case TypeCode.Decimal
                Dim p = Math.Min(If(col.NumericPrecision, 38), 38)
                If p <= 0 Then p = 38
                ' The scale is capped at 28, the most a .NET Decimal holds, while SQL Server
                ' allows up to 38: a DECIMAL(38,30) column is described as precision 38, scale 28.
                Dim s = Math.Min(Math.Min(If(col.NumericScale, 0), p), 28)
                Return New TipoTds(TipoTds.DECIMALN, TipoTds.LargoDecimal(p), CByte(p), CByte(s))
            ' Every date and time type is described as the 8-byte datetime, so date and datetime2
            ' columns reach the client as datetime, unlike in SQL Server.
            Case TypeCode.DateTime : Return New TipoTds(TipoTds.DATETIMN, 8)
        End Select
        Dim Tam = If(col.ColumnSize, 0)
        If clr Is GetType(Byte()) Then Return New TipoTds(TipoTds.BIGVARBIN, If(Tam > 0 AndAlso Tam <= 8000, Tam, -1))
        ' All text is described as NVARCHAR, where SQL Server sends varchar columns as VARCHAR.
        ' The size is the character count doubled into bytes, so a 100-character column is
        ' declared as 200; one over 4000 characters, or of unknown size, gets -1.
        Return New TipoTds(TipoTds.NVARCHAR, If(Tam > 0 AndAlso Tam <= 4000, Tam * 2, -1))
    End Function

    ' A value as a MariaDB literal.
    Shared Function Literal(v As Object) As String
        If v Is Nothing OrElse IsDBNull(v) Then Return "NULL"
        If TypeOf v Is String Then Return "'" & DirectCast(v, String).Replace("'", "''") & "'"
        If TypeOf v Is Byte() Then Return "X'" & Convert.ToHexString(DirectCast(v, Byte())) & "'"
        If TypeOf v Is DateTime Then Return "'" & DirectCast(v, DateTime).ToString("yyyy-MM-dd HH:mm:ss.fff", CultureInfo.InvariantCulture) & "'"
        If TypeOf v Is Boolean Then Return If(DirectCast(v, Boolean), "1", "0")
        If TypeOf v Is Double Then Return DirectCast(v, Double).ToString("R", CultureInfo.InvariantCulture)
        If TypeOf v Is Single Then Return DirectCast(v, Single).ToString("R", CultureInfo.InvariantCulture)
        Return Convert.ToString(v, CultureInfo.InvariantCulture)
    End Function

    ' ---- what the translator asks about the current database ---------------------------------------------

    ' "T" when every column of that name in the current database holds text, else "?".
    Function ClaseColumna(nombre As String) As Char
        If Base = "master" Then Return "?"c
        Dim v = Escalar("SELECT GROUP_CONCAT(DISTINCT DATA_TYPE) FROM information_schema.COLUMNS WHERE TABLE_SCHEMA = DATABASE() AND COLUMN_NAME = " & Literal(nombre))
        If v Is Nothing OrElse IsDBNull(v) Then Return "?"c
        Return If(CStr(v).Split(","c).All(Function(t) t.Contains("char") OrElse t.Contains("text")), "T"c, "?"c)
    End Function

    Function ColumnasDe(tabla As String) As List(Of String)
        Dim r As New List(Of String)
        Dim c = Nuevo("SELECT COLUMN_NAME FROM information_schema.COLUMNS WHERE TABLE_SCHEMA = DATABASE() AND TABLE_NAME = " & Literal(tabla) & " ORDER BY ORDINAL_POSITION")
        Try
            Using Rd = c.ExecuteReader()
                While Rd.Read()
                    r.Add(Rd.GetString(0))
                End While
            End Using
        Finally
            Termina(c)
        End Try
        Return r
    End Function

    Function DefectoColumna(tabla As String, columna As String) As String
        Dim v = Escalar("SELECT COLUMN_DEFAULT FROM information_schema.COLUMNS WHERE TABLE_SCHEMA = DATABASE() AND TABLE_NAME = " &
                        Literal(tabla) & " AND COLUMN_NAME = " & Literal(columna))
        If v Is Nothing OrElse IsDBNull(v) OrElse CStr(v).Equals("NULL", StringComparison.OrdinalIgnoreCase) Then Return Nothing
        Return CStr(v)
    End Function

    Function ClaseRestriccion(tabla As String, nombre As String) As String
        Dim v = Escalar("SELECT MIN(CONSTRAINT_TYPE) FROM information_schema.TABLE_CONSTRAINTS WHERE CONSTRAINT_SCHEMA = DATABASE() AND TABLE_NAME = " &
                        Literal(tabla) & " AND CONSTRAINT_NAME = " & Literal(nombre))
        Return If(v Is Nothing OrElse IsDBNull(v), "", CStr(v))
    End Function

    Function ExisteDisparador(tabla As String, nombre As String) As Boolean
        Return Convert.ToInt64(Escalar("SELECT COUNT(*) FROM information_schema.TRIGGERS WHERE TRIGGER_SCHEMA = DATABASE() AND EVENT_OBJECT_TABLE = " &
                                       Literal(tabla) & If(nombre = "", "", " AND TRIGGER_NAME = " & Literal(nombre)))) > 0
    End Function

    ' The columns of an index of the table that are these columns in some order, in their order there
    ' (Nothing if none).
    Function OrdenIndice(tabla As String, columnas As List(Of String)) As List(Of String)
        Dim Lista = Escalar("SELECT MIN(L) FROM (SELECT INDEX_NAME, GROUP_CONCAT(COLUMN_NAME ORDER BY SEQ_IN_INDEX) AS L, COUNT(*) AS N " &
                            "FROM information_schema.STATISTICS WHERE TABLE_SCHEMA = DATABASE() AND TABLE_NAME = " & Literal(tabla) &
                            " AND SEQ_IN_INDEX <= " & columnas.Count & " GROUP BY INDEX_NAME) I WHERE N = " & columnas.Count &
                            String.Concat(columnas.Select(Function(c) " AND FIND_IN_SET(" & Literal(c) & ", L) > 0")))
        If Lista Is Nothing OrElse IsDBNull(Lista) Then Return Nothing
        Return CStr(Lista).Split(","c).ToList()
    End Function

    ' ---- constraints switched off ------------------------------------------------------------------------

    ' ALTER TABLE t NOCHECK CONSTRAINT c (or ALL), as in SQL Server for every session until CHECK CONSTRAINT:
    ' "base.t.c|base.x" for t and each table its foreign keys reference. MariaDB can't switch one off, so
    ' the statements that write those tables run with its checks off (Escribe).
    Private Shared ReadOnly Apagadas As New Concurrent.ConcurrentDictionary(Of String, Byte)

    Sub Comprueba(tabla As String, nombre As String, activar As Boolean)
        Dim Clave = (Base & "." & tabla & "." & nombre).ToLowerInvariant()
        If activar Then
            For Each k In Apagadas.Keys.Where(Function(x) x.StartsWith(Clave & If(nombre = "", "", "|")))
                Apagadas.TryRemove(k, 0)
            Next
            Return
        End If
        Dim Padres = Escalar("SELECT GROUP_CONCAT(REFERENCED_TABLE_NAME) FROM information_schema.REFERENTIAL_CONSTRAINTS WHERE CONSTRAINT_SCHEMA = DATABASE() AND TABLE_NAME = " &
                             Literal(tabla) & If(nombre = "", "", " AND CONSTRAINT_NAME = " & Literal(nombre)))
        For Each t In (tabla & "," & Convert.ToString(Padres)).Split(","c).Where(Function(x) x <> "")
            Apagadas((Clave & "|" & Base & "." & t).ToLowerInvariant()) = 0
        Next
    End Sub

    ' ALTER TABLE t DISABLE TRIGGER d (or ALL), as in SQL Server for every session until ENABLE TRIGGER:
    ' "base.t.d", d as MariaDB names it. MariaDB can't switch one off, so the statements that write t name
    ' its triggers in @DISPARADORES_APAGADOS, which the triggers of db/empresa.sql read to do nothing (Escribe).
    Private Shared ReadOnly Disparadores As New Concurrent.ConcurrentDictionary(Of String, String)

    Sub Dispara(tabla As String, nombre As String, activar As Boolean)
        Dim Nombres = Escalar("SELECT GROUP_CONCAT(TRIGGER_NAME) FROM information_schema.TRIGGERS WHERE TRIGGER_SCHEMA = DATABASE() AND EVENT_OBJECT_TABLE = " &
                              Literal(tabla) & If(nombre = "", "", " AND TRIGGER_NAME = " & Literal(nombre)))
        For Each d In Convert.ToString(Nombres).Split(","c).Where(Function(x) x <> "")
            Dim Clave = (Base & "." & tabla & "." & d).ToLowerInvariant()
            If activar Then Disparadores.TryRemove(Clave, Nothing) Else Disparadores(Clave) = d
        Next
    End Sub

    ' The triggers switched off whose "base.t.d" starts with prefijo, by name ("a,b").
    Function Apagados(prefijo As String) As String
        Return String.Join(",", Disparadores.Where(Function(k) k.Key.StartsWith(prefijo.ToLowerInvariant())).Select(Function(k) k.Value))
    End Function

    ' An INSERT / UPDATE / DELETE (cmdTds) of a table (srv.db.dbo.t, db..t, t): with MariaDB's checks off when
    ' a constraint of it is switched off, and with its triggers switched off named in @DISPARADORES_APAGADOS.
    Private Function Escribe(l As List(Of Tok), cmdTds As Integer) As Long
        Dim i = If(l.Count > 2 AndAlso l(1).Es("INTO", "FROM"), 2, 1)
        Dim Partes As New List(Of String)
        Do
            If i < l.Count AndAlso l(i).Tipo = TipoTok.Palabra Then
                Partes.Add(l(i).Texto)
                i += 1
            Else
                Partes.Add("")
            End If
            If i >= l.Count OrElse Not l(i).EsSimbolo(".") Then Exit Do
            i += 1
        Loop
        Dim n = Partes.Count
        Dim Bd = If(n >= 3, Partes(n - 3), If(n = 2 AndAlso Not Partes(0).Equals("dbo", StringComparison.OrdinalIgnoreCase), Partes(0), Base))
        Dim Tabla = (Bd & "." & Partes(n - 1)).ToLowerInvariant()
        Dim Triggers = Apagados(Tabla & ".")
        If Triggers <> "" Then Ejecuta("SET @DISPARADORES_APAGADOS = " & Literal(Triggers), 0, False)
        Try
            Return SinComprobacion(l, cmdTds, Apagadas.Keys.Any(Function(k) k.EndsWith("|" & Tabla)))
        Finally
            If Triggers <> "" Then Ejecuta("SET @DISPARADORES_APAGADOS = NULL", 0, False)
        End Try
    End Function

    ' The statement, with MariaDB's checks of constraints and foreign keys off when sin.
    Private Function SinComprobacion(l As List(Of Tok), cmdTds As Integer, sin As Boolean) As Long
        If sin Then Ejecuta("SET SESSION check_constraint_checks = 0, foreign_key_checks = 0", 0, False)
        Try
            Return Ejecuta(Traduce(l), cmdTds, True)
        Finally
            If sin Then Ejecuta("SET SESSION check_constraint_checks = 1, foreign_key_checks = 1", 0, False)
        End Try
    End Function

    ' ---- batches -----------------------------------------------------------------------------------------

    Sub EjecutaLote(texto As String)
        Dim Toks = Tokens(texto)
        Dim i = 0
        For Each n In Lista(Toks, i, False)
            ' BREAK or CONTINUE outside any WHILE only ends the BEGIN...END block around it, or
            ' does nothing at top level, where SQL Server refuses the whole batch.
            If EjecutaNodo(n) = Salida.Vuelve Then Exit For
        Next
    End Sub

    Private Shared Function Sintaxis(t As Tok) As ErrorSql
        Return New ErrorSql(156, "Sintaxis incorrecta cerca de la palabra clave '" & t.Texto & "'.")
    End Function

    Private Function Lista(l As List(Of Tok), ByRef i As Integer, hastaEnd As Boolean) As List(Of Nodo)
        Dim r As New List(Of Nodo)
        While i < l.Count
            If l(i).EsSimbolo(";") Then
                i += 1
            ElseIf hastaEnd AndAlso l(i).Es("END") Then
                i += 1
                Return r
            Else
                r.Add(Analiza(l, i))
            End If
        End While
        If hastaEnd Then Throw New ErrorSql(102, "Sintaxis incorrecta cerca del final del lote: falta END.")
        Return r
    End Function

    Private Function Analiza(l As List(Of Tok), ByRef i As Integer) As Nodo
        Dim t = l(i)
        If t.Es("IF", "WHILE") Then
            i += 1
            Dim n As New Nodo With {.Tipo = If(t.Es("IF"), "I"c, "W"c), .Toks = HastaInicio(l, i)}
            If n.Toks.Count = 0 OrElse i >= l.Count Then Throw Sintaxis(t)
            n.Hijos.Add(Analiza(l, i))
            If n.Tipo = "I"c Then
                Dim j = i
                While j < l.Count AndAlso l(j).EsSimbolo(";")
                    j += 1
                End While
                If j < l.Count AndAlso l(j).Es("ELSE") Then
                    i = j + 1
                    If i >= l.Count Then Throw Sintaxis(l(j))
                    n.Hijos.Add(Analiza(l, i))
                End If
            End If
            Return n
        End If
        If t.Es("BEGIN") AndAlso Not (i + 1 < l.Count AndAlso l(i + 1).Es("TRAN", "TRANSACTION", "DISTRIBUTED", "TRY", "CATCH")) Then
            i += 1
            Return New Nodo With {.Tipo = "B"c, .Hijos = Lista(l, i, True)}
        End If
        Return New Nodo With {.Tipo = "S"c, .Toks = Simple(l, i)}
    End Function

    ' The condition of IF / WHILE: up to the next statement starter outside parentheses and CASE.
    Private Shared Function HastaInicio(l As List(Of Tok), ByRef i As Integer) As List(Of Tok)
        Dim Ini = i
        Dim Nivel = 0, Casos = 0
        While i < l.Count
            Dim t = l(i)
            If t.EsSimbolo("(") Then Nivel += 1
            If t.EsSimbolo(")") Then Nivel -= 1
            If Nivel = 0 AndAlso t.Es("CASE") Then Casos += 1
            If Nivel = 0 AndAlso Casos > 0 AndAlso t.Es("END") Then
                Casos -= 1
            ElseIf Nivel = 0 AndAlso Casos = 0 AndAlso t.Tipo = TipoTok.Palabra AndAlso Not t.Citado AndAlso Inicios.Contains(t.Texto) Then
                Exit While
            End If
            i += 1
        End While
        Return l.GetRange(Ini, i - Ini)
    End Function

    ' One plain statement, from its first word to where the next starts.
    Private Shared Function Simple(l As List(Of Tok), ByRef i As Integer) As List(Of Tok)
        Dim Ini = i
        Dim Clase = l(i).Texto.ToUpperInvariant()
        If Clase = "CREATE" AndAlso i + 1 < l.Count AndAlso l(i + 1).Es("PROCEDURE", "PROC", "FUNCTION", "TRIGGER") Then
            i = l.Count                                 ' the rest of the batch is its body
            Return l.GetRange(Ini, i - Ini)
        End If
        Dim EsVista = Clase = "CREATE" AndAlso i + 1 < l.Count AndAlso l(i + 1).Es("VIEW")
        Dim VistoSelect = False, VistoSet = False, VistoTo = False
        Dim Nivel = 0, Casos = 0
        i += 1
        While i < l.Count
            Dim t = l(i)
            If t.EsSimbolo("(") Then Nivel += 1
            If t.EsSimbolo(")") Then Nivel -= 1
            If Nivel = 0 Then
                If t.EsSimbolo(";") Then
                    i += 1
                    Return l.GetRange(Ini, i - 1 - Ini)
                End If
                If t.Es("CASE") Then Casos += 1
                If t.Es("VALUES") Then VistoSelect = True
                If t.Es("TO") Then VistoTo = True
                If Casos > 0 AndAlso t.Es("END") Then
                    Casos -= 1
                ElseIf Casos = 0 AndAlso t.Tipo = TipoTok.Palabra AndAlso Not t.Citado AndAlso Inicios.Contains(t.Texto) Then
                    Dim Ant = l(i - 1)
                    Dim Sig = If(i + 1 < l.Count, l(i + 1), Nothing)
                    Dim Sigue = (Ant.Es("ON") AndAlso t.Es("DELETE", "UPDATE")) OrElse Ant.Es("FOR") OrElse (Clase = "GRANT" OrElse Clase = "REVOKE" OrElse Clase = "DENY") AndAlso Not VistoTo
                    Select Case t.Texto.ToUpperInvariant()
                        Case "SELECT"
                            If Ant.Es("UNION", "ALL", "EXCEPT", "INTERSECT") Then Sigue = True
                            If (Clase = "INSERT" OrElse Clase = "WITH" OrElse EsVista) AndAlso Not VistoSelect Then Sigue = True
                            VistoSelect = VistoSelect OrElse Sigue
                        Case "EXEC", "EXECUTE"
                            If Clase = "INSERT" AndAlso Not VistoSelect Then Sigue = True
                        Case "SET"
                            If Clase = "UPDATE" AndAlso Not VistoSet Then Sigue = True
                            VistoSet = True
                        Case "ALTER"
                            If Clase = "ALTER" AndAlso Sig IsNot Nothing AndAlso Sig.Es("COLUMN") Then Sigue = True
                        Case "DROP"
                            If Clase = "ALTER" AndAlso Sig IsNot Nothing AndAlso Not Sig.Es("TABLE", "VIEW", "INDEX", "PROCEDURE", "PROC", "FUNCTION",
                                    "TRIGGER", "DEFAULT", "DATABASE", "STATISTICS", "SCHEMA", "TYPE", "USER", "LOGIN", "RULE", "SYNONYM") Then Sigue = True
                    End Select
                    If Not Sigue Then Exit While
                End If
            End If
            i += 1
        End While
        Return l.GetRange(Ini, i - Ini)
    End Function

    Private Function EjecutaNodo(n As Nodo) As Salida
        Select Case n.Tipo
            Case "B"c
                For Each h In n.Hijos
                    Dim s = EjecutaNodo(h)
                    If s <> Salida.Sigue Then Return s
                Next
            Case "I"c
                If Condicion(n.Toks) Then
                    Return EjecutaNodo(n.Hijos(0))
                ElseIf n.Hijos.Count > 1 Then
                    Return EjecutaNodo(n.Hijos(1))
                End If
            Case "W"c
                While Condicion(n.Toks)
                    Dim s = EjecutaNodo(n.Hijos(0))
                    If s = Salida.Rompe Then Exit While
                    If s = Salida.Vuelve Then Return s
                End While
            Case Else
                Return Sentencia(n.Toks)
        End Select
        Return Salida.Sigue
    End Function

    Private Function Condicion(cond As List(Of Tok)) As Boolean
        Dim v = Escalar(Traduce(Une("SELECT CASE WHEN", cond, "THEN 1 ELSE 0 END")))
        Return v IsNot Nothing AndAlso Not IsDBNull(v) AndAlso Convert.ToInt64(v) = 1
    End Function

    Private Function Traduce(l As List(Of Tok)) As String
        Dim Copia As New List(Of Tok)(l.Select(Function(t) New Tok(t.Tipo, t.Texto, t.Citado)))
        Return Traductor.Traduce(Copia, LimiteFilas)
    End Function

    Private Shared Function NoAdmitido(que As String) As ErrorSql
        Return New ErrorSql(50000, "Este servidor (sustituto de SQL Server sobre MariaDB) no admite " & que & ".")
    End Function

    ' ---- statements --------------------------------------------------------------------------------------

    Private Function Sentencia(l As List(Of Tok)) As Salida
        If Cancelado Then Throw New Cancelacion
        If l.Count = 0 Then Return Salida.Sigue
        Dim t = l(0)
        Dim Primera = If(t.Tipo = TipoTok.Palabra AndAlso Not t.Citado, t.Texto.ToUpperInvariant(), "")
        Select Case Primera
            Case "SELECT"
                Seleccion(l)
            Case "INSERT"
                Filas = Escribe(l, Respuesta.CMD_INSERT)
            Case "UPDATE"
                Filas = Escribe(l, Respuesta.CMD_UPDATE)
            Case "DELETE"
                Filas = Escribe(l, Respuesta.CMD_DELETE)
            Case "CREATE", "ALTER", "DROP", "TRUNCATE"
                If l.Count > 1 AndAlso l(1).Es("DEFAULT", "RULE") Then
                    R.FinSentencia(0, 0, False)         ' bound defaults and rules: accepted, no effect here
                ElseIf Primera = "ALTER" AndAlso l.Count > 1 AndAlso l(1).Es("DATABASE") Then
                    Copia(l)
                ElseIf Primera = "ALTER" AndAlso Busca(l, 1, "NOCHECK") > 1 AndAlso l(Busca(l, 1, "NOCHECK") - 1).Es("WITH") Then
                    ' WITH NOCHECK: the rows already there are not tested against the new constraint
                    SinComprobacion(l, 0, True)
                Else
                    Ejecuta(Traduce(l), 0, True)
                End If
            Case "DECLARE"
                Declara(l)
            Case "SET"
                Asigna(l)
            Case "EXEC", "EXECUTE"
                Llama(l)
            Case "USE"
                If l.Count < 2 Then Throw Sintaxis(t)
                CambiaBase(l(1).Texto)
            Case "BEGIN"
                ' BEGIN TRY, BEGIN CATCH and BEGIN DISTRIBUTED TRANSACTION, which SQL Server runs,
                ' are refused here; Analiza keeps them out of the block parsing so that they reach
                ' this line.
                If l.Count > 1 AndAlso l(1).Es("TRAN", "TRANSACTION") Then Empieza(0) Else Throw NoAdmitido("BEGIN " & If(l.Count > 1, l(1).Texto, ""))
            Case "COMMIT"
                If Transacciones = 0 Then Throw New ErrorSql(3902, "La solicitud COMMIT TRANSACTION no tiene la correspondiente BEGIN TRANSACTION.")
                If Transacciones = 1 Then Confirma() Else Transacciones -= 1
            Case "ROLLBACK"
                If Transacciones = 0 Then Throw New ErrorSql(3903, "La solicitud ROLLBACK TRANSACTION no tiene la correspondiente BEGIN TRANSACTION.")
                Dim Nombre = If(l.Count > 2 AndAlso l(1).Es("TRAN", "TRANSACTION"), l(2), Nothing)
                Deshace(If(Nombre Is Nothing, "", Nombre.Texto))
            Case "SAVE"
                If l.Count < 3 Then Throw Sintaxis(t)
                Ejecuta("SAVEPOINT `" & l(2).Texto & "`", 0, False)
            Case "RAISERROR"
                Lanza(l)
            Case "PRINT"
                R.ErrorTds(0, 0, CStr(Valor(l.GetRange(1, l.Count - 1))))
            Case "RETURN"
                Return Salida.Vuelve
            Case "BREAK"
                Return Salida.Rompe
            Case "CONTINUE"
                Return Salida.Continua
            Case "GRANT", "REVOKE", "DENY"
                R.FinSentencia(0, 0, False)             ' permissions: MariaDB accounts are set up apart
            Case "ELSE", "END"
                Throw Sintaxis(t)
            Case "BACKUP", "RESTORE"
                Copia(l)
            Case "CHECKPOINT"
                R.FinSentencia(0, 0, False)             ' MariaDB writes its pages to its own files: no effect
            Case "DBCC"
                ' SHRINKFILE / SHRINKDATABASE shrink SQL Server's data files (SYSFILES), which MariaDB keeps: no effect
                If l.Count < 2 OrElse Not l(1).Es("SHRINKFILE", "SHRINKDATABASE") Then Throw NoAdmitido("DBCC " & If(l.Count > 1, l(1).Texto, ""))
                R.FinSentencia(0, 0, False)
            ' SQL Server runs these statements, but here cursors (OPEN, FETCH, CLOSE, DEALLOCATE),
            ' GOTO, WAITFOR, KILL and MERGE raise error 50000.
            Case "GOTO", "WAITFOR", "OPEN", "CLOSE", "FETCH", "DEALLOCATE", "KILL", "MERGE"
                Throw NoAdmitido(Primera)
            Case Else
                Filas = Ejecuta(Traduce(l), 0, True)
        End Select
        ' as in SQL Server, these set @@ROWCOUNT to 0
        If {"USE", "BEGIN", "COMMIT", "ROLLBACK", "SAVE", "RAISERROR", "PRINT"}.Contains(Primera) Then Filas = 0
        Return Salida.Sigue
    End Function

    ' SELECT: a result set, or SELECT @v = x ... (assignments, no rows to the client).
    Private Sub Seleccion(l As List(Of Tok))
        Dim Asigna = False
        Dim Nivel = 0
        For k = 1 To l.Count - 2
            If l(k).EsSimbolo("(") Then Nivel += 1
            If l(k).EsSimbolo(")") Then Nivel -= 1
            If Nivel = 0 AndAlso l(k).Es("FROM", "WHERE", "UNION") Then Exit For
            If Nivel = 0 AndAlso l(k).Tipo = TipoTok.Variable AndAlso Not l(k).Texto.StartsWith("@@") AndAlso l(k + 1).EsSimbolo("=") AndAlso
                    (l(k - 1).Es("SELECT", "DISTINCT") OrElse l(k - 1).EsSimbolo(",")) Then
                l(k + 1) = Tok.C(":=")
                Asigna = True
            End If
        Next
        Filas = Ejecuta(Traduce(l), Respuesta.CMD_SELECT, Not Asigna)
    End Sub

    ' The value of a T-SQL expression (a literal, a variable...).
    Private Function Valor(expr As List(Of Tok)) As Object
        If expr.Count = 1 AndAlso expr(0).Tipo = TipoTok.Cadena Then Return expr(0).Texto
        Return Escalar(Traduce(Une("SELECT", expr)))
    End Function

    ' DECLARE @a type [= x], @b type: each variable starts NULL (or x).
    Private Sub Declara(l As List(Of Tok))
        For Each p In Partes(l, 1, l.Count)
            If p.Count = 0 OrElse p(0).Tipo <> TipoTok.Variable Then Throw NoAdmitido("cursores")
            If p.Count > 1 AndAlso p(1).Es("TABLE", "CURSOR") OrElse p.Count > 2 AndAlso p(2).Es("TABLE") Then Throw NoAdmitido("variables de tabla")
            Dim Igual = p.FindIndex(Function(x) x.EsSimbolo("="))
            ' The declared type is skipped, so the variable holds whatever the expression gives:
            ' DECLARE @n INT = '5' keeps the text '5', where SQL Server would hold the int 5.
            Dim Expr = If(Igual > 0, p.GetRange(Igual + 1, p.Count - Igual - 1), Une("NULL"))
            ' Each run sets the variable again. A DECLARE without a value inside a WHILE body
            ' therefore resets it to NULL on every pass, whereas SQL Server keeps the previous
            ' pass's value. As a user variable it also outlives the batch, which T-SQL does not
            ' allow.
            Ejecuta(Traduce(Une("SET " & p(0).Texto & " =", Expr)), 0, False)
        Next
    End Sub

    Private Sub Asigna(l As List(Of Tok))
        If l.Count < 2 Then Throw Sintaxis(l(0))
        If l(1).Tipo = TipoTok.Variable Then
            If l.Count < 4 OrElse Not l(2).EsSimbolo("=") Then Throw NoAdmitido("esta forma de SET @variable")
            Ejecuta(Traduce(l), 0, False)
            Filas = 1
            Return
        End If
        Filas = 0
        Dim Opcion = l(1).Texto.ToUpperInvariant()
        Dim Resto = Texto(l.GetRange(2, l.Count - 2)).ToUpperInvariant()
        Select Case Opcion
            Case "ROWCOUNT"
                LimiteFilas = Convert.ToInt64(Valor(l.GetRange(2, l.Count - 2)))
            Case "NOCOUNT"
                SinCuenta = Resto = "ON"
            Case "TRANSACTION"
                ' SNAPSHOT, SQL Server's row-versioned level, runs here as MariaDB's REPEATABLE
                ' READ.
                Ejecuta("SET SESSION TRANSACTION " & Resto.Replace("SNAPSHOT", "REPEATABLE READ"), 0, False)
            Case "LOCK_TIMEOUT"
                Dim Ms = Convert.ToInt64(Valor(l.GetRange(2, l.Count - 2)))
                ' Milliseconds become whole seconds, rounded down and at least 1: 2500 gives 2,
                ' and 0, which in SQL Server means not to wait at all, gives 1. A negative value
                ' (wait forever) becomes 31536000 seconds.
                Ejecuta("SET SESSION innodb_lock_wait_timeout = " & If(Ms < 0, 31536000, Math.Max(1, Ms \ 1000)), 0, False)
            Case "DATEFORMAT", "DATEFIRST", "LANGUAGE"
                ' what this server already does: Spanish, day-month-year, weeks from Monday
                If Not {"DMY", "1", "SPANISH", "ESPAÑOL", "'SPANISH'", "'ESPAÑOL'"}.Contains(Resto) Then Throw NoAdmitido("SET " & Opcion & " " & Resto)
            Case "ANSI_NULLS", "QUOTED_IDENTIFIER", "ANSI_WARNINGS", "ANSI_PADDING", "ARITHABORT", "CONCAT_NULL_YIELDS_NULL",
                 "NUMERIC_ROUNDABORT", "TEXTSIZE", "DEADLOCK_PRIORITY", "ANSI_NULL_DFLT_ON", "CURSOR_CLOSE_ON_COMMIT", "STATISTICS"
                ' no effect on data or results here
            Case Else
                Throw NoAdmitido("SET " & Opcion)
        End Select
    End Sub

    ' RAISERROR (msg, severity, state): an error (or a message below 11) for the client; the batch goes on.
    Private Sub Lanza(l As List(Of Tok))
        Dim Ini = If(l.Count > 1 AndAlso l(1).EsSimbolo("("), 2, 1)
        Dim a = Partes(l, Ini, If(Ini = 2, Cierre(l, 1), l.Count))
        ' A numeric first argument is taken as the message text itself, not looked up among the
        ' server's stored messages as in SQL Server.
        Dim Mensaje = CStr(Valor(a(0)))
        Dim Gravedad = If(a.Count > 1, CInt(Convert.ToInt64(Valor(a(1)))), 16)
        Dim Estado = If(a.Count > 2, CInt(Convert.ToInt64(Valor(a(2)))), 1)
        For k = 3 To a.Count - 1
            Dim m = Regex.Match(Mensaje, "%[-+ 0#]*\d*[sdiuxX]")
            If Not m.Success Then Exit For
            ' Each %d, %s, %x and so on takes the next argument as plain text, and flags and width
            ' are dropped: %5d of 42 gives 42, not '   42', and %x of 255 gives 255, not ff,
            ' unlike SQL Server's printf-style formatting.
            Mensaje = Mensaje.Substring(0, m.Index) & Convert.ToString(Valor(a(k)), CultureInfo.InvariantCulture) & Mensaje.Substring(m.Index + m.Length)
        Next
        R.ErrorTds(50000, Gravedad, Mensaje, Estado)
    End Sub

    ' ---- transactions ------------------------------------------------------------------------------------

    Sub Empieza(nivel As Integer)
        If Transacciones = 0 Then
            Dim Aislamiento = {"", "READ UNCOMMITTED", "READ COMMITTED", "REPEATABLE READ", "SERIALIZABLE", "REPEATABLE READ"}
            If nivel > 0 AndAlso nivel < Aislamiento.Length Then Ejecuta("SET TRANSACTION ISOLATION LEVEL " & Aislamiento(nivel), 0, False)
            Ejecuta("START TRANSACTION", 0, False)
            Descriptor += 1
            R.EnvChangeBytes(8, BitConverter.GetBytes(Descriptor), {})
        End If
        Transacciones += 1
    End Sub

    Sub Confirma()
        If Transacciones = 0 Then Return
        Ejecuta("COMMIT", 0, False)
        Transacciones = 0
        R.EnvChangeBytes(9, {}, BitConverter.GetBytes(Descriptor))
    End Sub

    Sub Deshace(punto As String)
        If punto <> "" AndAlso Transacciones > 0 Then
            Try
                Ejecuta("ROLLBACK TO SAVEPOINT `" & punto & "`", 0, False)
                Return
            Catch ex As ErrorSql
                ' not a savepoint: the transaction's own name
            End Try
        End If
        If Transacciones = 0 Then Return
        Ejecuta("ROLLBACK", 0, False)
        Transacciones = 0
        R.EnvChangeBytes(10, {}, BitConverter.GetBytes(Descriptor))
    End Sub

    ' ---- procedures --------------------------------------------------------------------------------------

    ' EXEC proc args / EXEC ('text').
    Private Sub Llama(l As List(Of Tok))
        If l.Count < 2 Then Throw Sintaxis(l(0))
        If l(1).EsSimbolo("(") Then
            ' The text runs as a nested batch in the same session, so it sees the caller's
            ' variables, which a dynamic batch in SQL Server cannot. A RETURN in it ends only the
            ' nested batch.
            EjecutaLote(CStr(Valor(l.GetRange(2, Cierre(l, 1) - 2))))
            Return
        End If
        If l(1).Tipo = TipoTok.Variable Then Throw NoAdmitido("EXEC @variable")
        ' the name: [db.][dbo.]proc
        Dim k = 1
        Dim Trozos As New List(Of String) From {l(1).Texto}
        While k + 1 < l.Count AndAlso l(k + 1).EsSimbolo(".")
            k += 1
            If k + 1 < l.Count AndAlso l(k + 1).Tipo = TipoTok.Palabra Then
                k += 1
                Trozos.Add(l(k).Texto)
            End If
        End While
        Dim Nombre = Trozos.Last
        ' With db..proc the empty schema adds no part, so Trozos holds two names and the database
        ' is ignored: the procedure is looked up in the current database, where SQL Server would
        ' use db.
        Dim BaseProc = If(Trozos.Count >= 3, Trozos(0), Nothing)
        If Ignorados.Contains(Nombre) Then
            R.FinSentencia(0, 0, False)
            Return
        End If
        Dim Args As New List(Of KeyValuePair(Of String, String))
        If k + 1 < l.Count Then
            For Each a In Partes(l, k + 1, l.Count)
                If a.Count = 0 Then Continue For
                Dim NombreArg = ""
                If a.Count > 2 AndAlso a(0).Tipo = TipoTok.Variable AndAlso a(1).EsSimbolo("=") Then
                    NombreArg = a(0).Texto
                    a = a.GetRange(2, a.Count - 2)
                End If
                If a.Count > 1 AndAlso a.Last.Es("OUTPUT", "OUT") Then a = a.GetRange(0, a.Count - 1)
                Dim Expr = If(a.Count = 1 AndAlso a(0).Tipo = TipoTok.Variable, a(0).Texto, Traduce(Une("SELECT", a)).Substring(7))
                Args.Add(New KeyValuePair(Of String, String)(NombreArg, Expr))
            Next
        End If
        If Not Vinculado(Nombre, Args) Then LlamaProcedimiento(BaseProc, Nombre, Args)
    End Sub

    ' CALL proc(...) on MariaDB, its parameters matched by name (T-SQL @NAME to MariaDB NAME) or position.
    ' An argument is a MariaDB expression; an output one must be a user variable (@x).
    Private Sub LlamaProcedimiento(base As String, nombre As String, args As List(Of KeyValuePair(Of String, String)))
        If nombre.StartsWith("sp_", StringComparison.OrdinalIgnoreCase) OrElse nombre.StartsWith("xp_", StringComparison.OrdinalIgnoreCase) Then
            Throw NoAdmitido("el procedimiento del sistema " & nombre)
        End If
        Dim Esquema = If(base Is Nothing, "DATABASE()", Literal(base))
        Dim Existe = Escalar("SELECT COUNT(*) FROM information_schema.ROUTINES WHERE ROUTINE_SCHEMA = " & Esquema &
                             " AND ROUTINE_NAME = " & Literal(nombre) & " AND ROUTINE_TYPE = 'PROCEDURE'")
        If Convert.ToInt64(Existe) = 0 Then Throw New ErrorSql(2812, "No se encontró el procedimiento almacenado '" & nombre & "'.")
        Dim Nombres As New List(Of String)
        Dim c = Nuevo("SELECT PARAMETER_NAME FROM information_schema.PARAMETERS WHERE SPECIFIC_SCHEMA = " & Esquema &
                      " AND SPECIFIC_NAME = " & Literal(nombre) & " AND ROUTINE_TYPE = 'PROCEDURE' AND ORDINAL_POSITION > 0 ORDER BY ORDINAL_POSITION")
        Try
            Using Rd = c.ExecuteReader()
                While Rd.Read()
                    Nombres.Add(Rd.GetString(0))
                End While
            End Using
        Finally
            Termina(c)
        End Try
        Dim PorNombre = args.Any(Function(a) a.Key <> "")
        Dim Valores As New List(Of String)
        ' Every parameter of the procedure must get an argument, or error 201 is raised; SQL
        ' Server accepts an omitted parameter that has a default.
        For n = 0 To Nombres.Count - 1
            Dim p = Nombres(n)
            If PorNombre Then
                Dim a = args.FirstOrDefault(Function(x) x.Key.TrimStart("@"c).Equals(p.TrimStart("@"c), StringComparison.OrdinalIgnoreCase))
                If a.Key Is Nothing Then Throw New ErrorSql(201, "El procedimiento o la función '" & nombre & "' esperaba el parámetro '@" & p & "', que no se ha especificado.")
                Valores.Add(a.Value)
            ElseIf n < args.Count Then
                Valores.Add(args(n).Value)
            Else
                Throw New ErrorSql(201, "El procedimiento o la función '" & nombre & "' esperaba el parámetro '@" & p & "', que no se ha especificado.")
            End If
        Next
        For Each a In args
            If PorNombre AndAlso Not Nombres.Any(Function(p) p.TrimStart("@"c).Equals(a.Key.TrimStart("@"c), StringComparison.OrdinalIgnoreCase)) Then
                Throw New ErrorSql(8145, a.Key & " no es un parámetro para el procedimiento " & nombre & ".")
            End If
        Next
        If Not PorNombre AndAlso args.Count > Nombres.Count Then Throw New ErrorSql(8144, "El procedimiento o la función " & nombre & " tiene demasiados argumentos especificados.")
        Dim Nom = If(base Is Nothing, "", "`" & base & "`.") & "`" & nombre & "`"
        Filas = Ejecuta("CALL " & Nom & "(" & String.Join(", ", Valores) & ")", 0, True)
    End Sub

    ' An RPC: sp_executesql (text with parameters) or a procedure by name; output parameters come back
    ' as RETURNVALUE tokens after the return status.
    Sub EjecutaRpc(nombre As String, ps As List(Of Parametro))
        Dim Ejecutesql = nombre.Equals("sp_executesql", StringComparison.OrdinalIgnoreCase)
        Dim Primero = If(Ejecutesql, 2, 0)
        If Ejecutesql AndAlso ps.Count = 0 Then Throw New ErrorSql(201, "El procedimiento sp_executesql esperaba el parámetro '@statement'.")
        For n = Primero To ps.Count - 1
            ' RPC parameters become session user variables before the call, so they stay set after
            ' it. An unnamed one is named by its index in ps, so for sp_executesql the first is
            ' @P2.
            If ps(n).Nombre = "" Then ps(n).Nombre = "@P" & n
            Ejecuta("SET " & ps(n).Nombre & " = " & Literal(ps(n).Valor), 0, False)
        Next
        If Ejecutesql Then
            EjecutaLote(CStr(ps(0).Valor))
        Else
            Dim Trozos = nombre.Replace("[", "").Replace("]", "").Split("."c)
            LlamaProcedimiento(If(Trozos.Length >= 3 AndAlso Trozos(0) <> "", Trozos(0), Nothing), Trozos.Last,
                               ps.Select(Function(p) New KeyValuePair(Of String, String)(p.Nombre, p.Nombre)).ToList())
        End If
        ' The return status is always 0: a procedure's RETURN value is not passed on as it is by
        ' SQL Server.
        R.ReturnStatus(0)
        For n = Primero To ps.Count - 1
            If ps(n).Salida Then R.ReturnValue(n, ps(n).Nombre, ps(n).Tipo, Escalar("SELECT " & ps(n).Nombre))
        Next
    End Sub

    ' ---- MariaDB errors as SQL Server's (the program reads their Spanish text) -----------------------------

    Private Function TraduceError(ex As MySqlException, sentencia As String) As ErrorSql
        Dim m = ex.Message
        Dim Primera = Regex.Match(sentencia, "^\s*(\w+)").Groups(1).Value.ToUpperInvariant()
        Dim Fin = "Se terminó la instrucción."
        Dim Tabla = Regex.Match(sentencia, "^\s*(?:INSERT\s+(?:INTO\s+)?|UPDATE\s+|DELETE\s+(?:FROM\s+)?)`?([\w$#]+)", RegexOptions.IgnoreCase).Groups(1).Value.ToUpperInvariant()
        Dim g = Function(patron As String, n As Integer) Regex.Match(m, patron).Groups(n).Value
        Select Case ex.Number
            Case 1146
                Return New ErrorSql(208, "El nombre de objeto '" & g("Table '(?:[^.']*\.)?([^']*)'", 1).ToUpperInvariant() & "' no es válido.")
            Case 1054
                Return New ErrorSql(207, "El nombre de columna '" & g("Unknown column '(?:[^']*\.)?([^'.]*)'", 1) & "' no es válido.")
            Case 1064
                Dim Cerca = g("near '(\S*)", 1)
                Return New ErrorSql(102, "Sintaxis incorrecta cerca de '" & Cerca.TrimEnd("'"c) & "'.")
            Case 1062
                Dim Clave = g("for key '(?:[^']*\.)?([^']*)'", 1)
                If Clave.Equals("PRIMARY", StringComparison.OrdinalIgnoreCase) Then
                    Return New ErrorSql(2627, "Infracción de la restricción PRIMARY KEY '" & Clave & "'. No se puede insertar una clave duplicada en el objeto 'dbo." &
                        Tabla & "'. El valor de la clave duplicada es (" & g("Duplicate entry '(.*)' for key", 1) & ").", 14, Fin)
                End If
                Return New ErrorSql(2601, "No se puede insertar una fila de clave duplicada en el objeto 'dbo." & Tabla & "' con índice único '" & Clave &
                    "'. El valor de la clave duplicada es (" & g("Duplicate entry '(.*)' for key", 1) & ").", 14, Fin)
            Case 1048, 1364
                Return New ErrorSql(515, "No se puede insertar el valor NULL en la columna '" & g("(?:Column|Field) '([^']*)'", 1) & "', tabla '" & Base & ".dbo." & Tabla &
                    "'. La columna no admite valores NULL. Error de " & If(Primera = "UPDATE", "UPDATE", "INSERT") & ".", 16, Fin)
            Case 1406
                Return New ErrorSql(8152, "Los datos de cadena o binarios se truncarían.", 16, Fin)
            Case 1452
                Dim f = Regex.Match(m, "CONSTRAINT `([^`]*)` FOREIGN KEY \(([^)]*)\) REFERENCES `([^`]*)` \(([^)]*)\)")
                Return New ErrorSql(547, "Instrucción " & If(Primera = "UPDATE", "UPDATE", "INSERT") & " en conflicto con la restricción FOREIGN KEY """ & f.Groups(1).Value &
                    """. El conflicto ha aparecido en la base de datos """ & Base & """, tabla ""dbo." & f.Groups(3).Value.ToUpperInvariant() & """" & Columna(f.Groups(4).Value) & ".", 16, Fin)
            Case 1451
                Dim f = Regex.Match(m, "\(`[^`]*`\.`([^`]*)`, CONSTRAINT `([^`]*)` FOREIGN KEY \(([^)]*)\)")
                Return New ErrorSql(547, "Instrucción " & If(Primera = "UPDATE", "UPDATE", "DELETE") & " en conflicto con la restricción REFERENCE """ & f.Groups(2).Value &
                    """. El conflicto ha aparecido en la base de datos """ & Base & """, tabla ""dbo." & f.Groups(1).Value.ToUpperInvariant() & """" & Columna(f.Groups(3).Value) & ".", 16, Fin)
            Case 4025
                Dim f = Regex.Match(m, "CONSTRAINT `([^`]*)` failed for `[^`]*`\.`([^`]*)`")
                Return New ErrorSql(547, "Instrucción " & If(Primera = "UPDATE", "UPDATE", "INSERT") & " en conflicto con la restricción CHECK """ & f.Groups(1).Value &
                    """. El conflicto ha aparecido en la base de datos """ & Base & """, tabla ""dbo." & f.Groups(2).Value.ToUpperInvariant() & """.", 16, Fin)
            Case 1213
                If Transacciones > 0 Then
                    Transacciones = 0
                    R.EnvChangeBytes(10, {}, BitConverter.GetBytes(Descriptor))
                End If
                Return New ErrorSql(1205, "La transacción (Id. de proceso " & Db.ServerThread & ") quedó en interbloqueo en bloquear recursos con otro proceso y fue " &
                    "elegida como sujeto del interbloqueo. Ejecute de nuevo la transacción.", 13)
            Case 1205
                Return New ErrorSql(1222, "Se ha superado el tiempo de espera de la solicitud de bloqueo.")
            Case 1049
                Return New ErrorSql(911, "La base de datos '" & g("database '([^']*)'", 1) & "' no existe. Asegúrese de que el nombre se escribió correctamente.")
            Case 1305
                Dim Obj = g("(?:PROCEDURE|FUNCTION) (?:[^ .]*\.)?(\S*) does not exist", 1)
                If m.StartsWith("FUNCTION") Then
                    Return New ErrorSql(4121, "No se encuentra la columna ""dbo"" o la función definida por el usuario o el agregado ""dbo." & Obj & """, o el nombre es ambiguo.")
                End If
                Return New ErrorSql(2812, "No se encontró el procedimiento almacenado '" & Obj & "'.")
            Case 1050
                Return New ErrorSql(2714, "Ya hay un objeto con el nombre '" & g("Table '([^']*)'", 1).ToUpperInvariant() & "' en la base de datos.")
            Case 1060
                Return New ErrorSql(2705, "Los nombres de columna de cada tabla deben ser únicos. El nombre de columna '" & g("column name '([^']*)'", 1) &
                    "' de la tabla '" & Regex.Match(sentencia, "TABLE\s+`?([\w$#]+)", RegexOptions.IgnoreCase).Groups(1).Value & "' se especificó más de una vez.")
            Case 1061
                Return New ErrorSql(1913, "La operación ha fallado porque ya existe un índice o una estadística con el nombre '" & g("key name '([^']*)'", 1) & "'.")
            Case 1091, 1051, 4092
                Return New ErrorSql(3701, "No se puede quitar el objeto porque no existe o no tiene permiso. (" & m & ")", 11)
            Case 1292, 1366, 1367
                If Regex.IsMatch(m, "date|time", RegexOptions.IgnoreCase) Then
                    Return New ErrorSql(241, "Error de conversión al convertir una fecha u hora a partir de una cadena de caracteres.")
                End If
                Return New ErrorSql(245, "Error de conversión al convertir el valor varchar '" & g("value: '([^']*)'", 1) & "' al tipo de datos " & g("Incorrect (\w+) value", 1) & ".")
            Case 1264, 1690
                Return New ErrorSql(8115, "Error de desbordamiento aritmético al convertir expression al tipo de datos numeric.")
            Case 1365
                Return New ErrorSql(8134, "Se encontró un error de división entre cero.")
            Case 1044, 1142, 1143, 1227, 1370
                Return New ErrorSql(229, "Se denegó el permiso en el objeto. (" & m & ")", 14)
            Case 1046
                Return New ErrorSql(208, "El nombre de objeto no es válido: la conexión está en master, que no tiene tablas de usuario.")
        End Select
        Return New ErrorSql(50000, m & " (MariaDB " & ex.Number & ")")
    End Function

    ' The column a foreign key's message names: SQL Server names it for a key of one column only.
    Private Shared Function Columna(columnas As String) As String
        Return If(columnas.Contains(","), "", ", column '" & columnas.Trim("`"c) & "'")
    End Function
End Class
