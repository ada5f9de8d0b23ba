' Part of the SQL Server stand-in (see Servidor.vb): T-SQL text into tokens, and one T-SQL statement
' rewritten into MariaDB's dialect: [names], a..b / a.dbo.b names, the system catalog (SYSOBJECTS,
' SYSCOLUMNS, SYSINDEXES, SYSFILES, MASTER..SYSDATABASES, OBJECT_ID, OBJECT_NAME, TYPE_NAME), T-SQL functions
' (ISNULL, GETDATE, LEN, CONVERT, DATEDIFF...), + between strings, TOP n, dd/mm/yyyy date literals,
' UPDATE ... FROM, and the DDL forms (types, ALTER COLUMN, DROP INDEX t.i, CLUSTERED...).

Imports System.Globalization
Imports System.Text
Imports System.Text.RegularExpressions

''' <summary>
''' Tokens splits the text, dropping comments and the N of N'...' literals. Traductor.Traduce then
''' edits the token list in place through a fixed chain of passes, and Texto writes it back out as
''' MariaDB text. SQL Server parses and runs a statement itself; here each step only rewrites token
''' patterns. A T-SQL form that no pass recognises therefore reaches MariaDB unchanged and is read
''' as MariaDB's own syntax.
''' </summary>
Friend Enum TipoTok
    Palabra     ' a name or keyword ([x] and "x" are quoted names)
    Cadena      ' 'text' (Texto holds the value)
    Numero
    Variable    ' @x or @@x
    Simbolo
    Crudo       ' MariaDB text put in by the stand-in, written as it is
End Enum

Friend Class Tok
    Public Tipo As TipoTok
    Public Texto As String
    Public Citado As Boolean

    Sub New(t As TipoTok, s As String, Optional c As Boolean = False)
        Tipo = t
        Texto = s
        Citado = c
    End Sub

    ' An unquoted word equal to one of these (any case).
    Function Es(ParamArray palabras As String()) As Boolean
        If Tipo <> TipoTok.Palabra OrElse Citado Then Return False
        For Each p In palabras
            If String.Equals(Texto, p, StringComparison.OrdinalIgnoreCase) Then Return True
        Next
        Return False
    End Function

    Function EsSimbolo(ParamArray s As String()) As Boolean
        Return Tipo = TipoTok.Simbolo AndAlso s.Contains(Texto)
    End Function

    Shared Function C(s As String) As Tok
        Return New Tok(TipoTok.Crudo, s)
    End Function
End Class

Friend Module Lexico
    ' Words MariaDB reserves that T-SQL takes as names (AS LONG, table DIV...): written quoted.
    Private ReadOnly ReservadasMariaDb As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {
        "DIV", "MOD", "LONG", "DEC", "LOAD", "OUT", "RELEASE", "SQL", "INTERVAL", "REGEXP", "RLIKE", "XOR",
        "SEPARATOR", "SIGNAL", "RESIGNAL", "LINES", "STARTING", "SPATIAL", "REQUIRE", "USAGE", "LOOP", "LEAVE",
        "ITERATE", "REPEAT", "UNDO", "CHANGE", "EACH", "BOTH", "WRITE", "BEFORE", "OPTIMIZE", "PURGE",
        "ZEROFILL", "ROWS", "RANGE", "LOCK", "UNLOCK", "ACCESSIBLE", "MAXVALUE", "LIMIT", "KEYS", "READ",
        "SENSITIVE", "STRAIGHT_JOIN", "TERMINATED", "ENCLOSED", "ESCAPED", "OPTIONALLY", "ROW", "DATABASES"}

    Function Tokens(sql As String) As List(Of Tok)
        Dim l As New List(Of Tok)
        Dim i = 0
        Dim n = sql.Length
        While i < n
            Dim c = sql(i)
            Dim Sig = If(i + 1 < n, sql(i + 1), ChrW(0))
            If Char.IsWhiteSpace(c) Then
                i += 1
            ElseIf c = "-"c AndAlso Sig = "-"c Then
                While i < n AndAlso sql(i) <> vbLf
                    i += 1
                End While
            ElseIf c = "/"c AndAlso Sig = "*"c Then
                Dim f = sql.IndexOf("*/", i + 2, StringComparison.Ordinal)
                i = If(f < 0, n, f + 2)
            ElseIf c = "'"c OrElse ((c = "N"c OrElse c = "n"c) AndAlso Sig = "'"c) Then
                If c <> "'"c Then i += 1
                l.Add(New Tok(TipoTok.Cadena, Entre(sql, i, "'"c)))
            ElseIf c = "["c Then
                l.Add(New Tok(TipoTok.Palabra, Entre(sql, i, "]"c), True))
            ElseIf c = """"c OrElse c = "`"c Then
                l.Add(New Tok(TipoTok.Palabra, Entre(sql, i, c), True))
            ElseIf c = "@"c Then
                Dim Ini = i
                i += 1
                While i < n AndAlso (sql(i) = "@"c OrElse EsLetra(sql(i)))
                    i += 1
                End While
                l.Add(New Tok(TipoTok.Variable, sql.Substring(Ini, i - Ini)))
            ElseIf Char.IsDigit(c) OrElse (c = "."c AndAlso Char.IsDigit(Sig) AndAlso Not (l.Count > 0 AndAlso (l.Last.Tipo = TipoTok.Palabra OrElse l.Last.EsSimbolo(")")))) Then
                Dim m = Regex.Match(sql.Substring(i), "^(0x[0-9A-Fa-f]*|\d*\.?\d*([eE][-+]?\d+)?)")
                l.Add(New Tok(TipoTok.Numero, m.Value))
                i += m.Length
            ElseIf EsLetra(c) Then
                Dim Ini = i
                While i < n AndAlso EsLetra(sql(i))
                    i += 1
                End While
                l.Add(New Tok(TipoTok.Palabra, sql.Substring(Ini, i - Ini)))
            Else
                Dim Dos = c & Sig
                If {"<>", "!=", ">=", "<=", "!<", "!>"}.Contains(Dos) Then
                    l.Add(New Tok(TipoTok.Simbolo, Dos))
                    i += 2
                Else
                    l.Add(New Tok(TipoTok.Simbolo, c))
                    i += 1
                End If
            End If
        End While
        Return l
    End Function

    Private Function EsLetra(c As Char) As Boolean
        Return Char.IsLetterOrDigit(c) OrElse c = "_"c OrElse c = "#"c OrElse c = "$"c
    End Function

    ' The text between the delimiter at i and its closing one (doubled delimiters stand for one).
    Private Function Entre(sql As String, ByRef i As Integer, cierre As Char) As String
        Dim sb As New StringBuilder
        i += 1
        While i < sql.Length
            If sql(i) = cierre Then
                If i + 1 < sql.Length AndAlso sql(i + 1) = cierre Then
                    sb.Append(cierre)
                    i += 2
                    Continue While
                End If
                i += 1
                Return sb.ToString()
            End If
            sb.Append(sql(i))
            i += 1
        End While
        Throw New ErrorSql(105, "Falta la comilla de cierre después de la cadena de caracteres '" & sb.ToString() & "'.")
    End Function

    Function Escribe(t As Tok) As String
        Select Case t.Tipo
            Case TipoTok.Palabra
                If t.Citado OrElse ReservadasMariaDb.Contains(t.Texto) OrElse t.Texto.Contains("#"c) Then Return "`" & t.Texto.Replace("`", "``") & "`"
                Return t.Texto
            Case TipoTok.Cadena
                Return "'" & t.Texto.Replace("'", "''") & "'"
        End Select
        Return t.Texto
    End Function

    Function Texto(l As IEnumerable(Of Tok)) As String
        Dim sb As New StringBuilder
        Dim Ant As Tok = Nothing
        For Each t In l
            If Ant IsNot Nothing AndAlso Not (t.EsSimbolo(".") OrElse Ant.EsSimbolo(".") OrElse
                    (t.EsSimbolo("(") AndAlso Ant.Tipo = TipoTok.Palabra AndAlso Not Ant.Citado)) Then sb.Append(" "c)
            sb.Append(Escribe(t))
            Ant = t
        Next
        Return sb.ToString()
    End Function

    ' Index of the ")" that closes the "(" at i (the list's end when it is missing).
    Function Cierre(l As List(Of Tok), i As Integer) As Integer
        Dim Nivel = 0
        For k = i To l.Count - 1
            If l(k).EsSimbolo("(") Then Nivel += 1
            If l(k).EsSimbolo(")") Then
                Nivel -= 1
                If Nivel = 0 Then Return k
            End If
        Next
        Return l.Count
    End Function

    ' The comma-separated pieces between positions desde and hasta (exclusive), at depth 0.
    Function Partes(l As List(Of Tok), desde As Integer, hasta As Integer) As List(Of List(Of Tok))
        Dim r As New List(Of List(Of Tok)) From {New List(Of Tok)}
        Dim Nivel = 0
        For k = desde To Math.Min(hasta, l.Count) - 1
            If l(k).EsSimbolo("(") Then Nivel += 1
            If l(k).EsSimbolo(")") Then Nivel -= 1
            If Nivel = 0 AndAlso l(k).EsSimbolo(",") Then
                r.Add(New List(Of Tok))
            Else
                r.Last.Add(l(k))
            End If
        Next
        Return r
    End Function

    ' Position of the first of these words at depth 0 from desde on (-1 if none).
    Function Busca(l As List(Of Tok), desde As Integer, ParamArray palabras As String()) As Integer
        Dim Nivel = 0
        For k = desde To l.Count - 1
            If l(k).EsSimbolo("(") Then Nivel += 1
            If l(k).EsSimbolo(")") Then Nivel -= 1
            If Nivel < 0 Then Return -1
            If Nivel = 0 AndAlso l(k).Es(palabras) Then Return k
        Next
        Return -1
    End Function

    ' Builds a token list from strings (raw MariaDB text), tokens and token lists.
    Function Une(ParamArray partes As Object()) As List(Of Tok)
        Dim r As New List(Of Tok)
        For Each p In partes
            If TypeOf p Is String Then
                r.Add(Tok.C(DirectCast(p, String)))
            ElseIf TypeOf p Is Tok Then
                r.Add(DirectCast(p, Tok))
            Else
                r.AddRange(DirectCast(p, IEnumerable(Of Tok)))
            End If
        Next
        Return r
    End Function

    Sub Cambia(l As List(Of Tok), desde As Integer, hasta As Integer, nuevos As List(Of Tok))
        l.RemoveRange(desde, Math.Min(hasta, l.Count - 1) - desde + 1)
        l.InsertRange(desde, nuevos)
    End Sub
End Module

' Rewrites one statement. The session (Ejecutor) supplies the column types of the current database and
' what the client sent at login (HOST_NAME, APP_NAME).
Friend Class Traductor
    Public Const Colacion As String = "utf8mb4_uca1400_spanish_as_ci"
    Private ReadOnly S As Ejecutor

    ' Words after which a name is not an alias of the table before it.
    Private Shared ReadOnly NoAlias As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {
        "WHERE", "INNER", "LEFT", "RIGHT", "FULL", "CROSS", "JOIN", "ON", "ORDER", "GROUP", "HAVING", "UNION",
        "OUTER", "SET", "WITH", "EXCEPT", "INTERSECT", "FOR", "OPTION", "VALUES", "SELECT", "INSERT", "UPDATE",
        "DELETE", "IF", "ELSE", "BEGIN", "END", "WHILE", "DECLARE", "EXEC", "EXECUTE", "RETURN", "USE"}
    Private Shared ReadOnly FuncionesTexto As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {
        "RTRIM", "LTRIM", "SUBSTRING", "LEFT", "RIGHT", "UPPER", "LOWER", "REPLACE", "CHAR", "NCHAR", "SPACE",
        "REPLICATE", "STR", "STUFF", "CONCAT", "FORMAT", "DB_NAME", "QUOTENAME", "HOST_NAME", "APP_NAME", "SUSER_SNAME"}
    Private Shared ReadOnly TiposTexto As String() = {"VARCHAR", "NVARCHAR", "CHAR", "NCHAR", "TEXT", "NTEXT", "SYSNAME"}
    Private Shared ReadOnly TiposDdl As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {
        "INT", "INTEGER", "SMALLINT", "TINYINT", "BIGINT", "BIT", "DECIMAL", "NUMERIC", "MONEY", "SMALLMONEY", "FLOAT", "REAL",
        "DATETIME", "DATETIME2", "SMALLDATETIME", "DATE", "TIME", "CHAR", "VARCHAR", "NCHAR", "NVARCHAR", "TEXT", "NTEXT",
        "IMAGE", "BINARY", "VARBINARY", "UNIQUEIDENTIFIER", "SYSNAME"}

    Sub New(sesion As Ejecutor)
        S = sesion
    End Sub

    ' limite: SET ROWCOUNT, for a SELECT or a one-table UPDATE / DELETE.
    Function Traduce(l As List(Of Tok), Optional limite As Long = 0) As String
        Ejecutor.ConsultaVinculada(l)
        Nombres(l)
        If l.Count > 0 AndAlso l(0).Es("CREATE", "ALTER") Then Defectos(l)
        Catalogo(l)
        Dim r = Concatena(l)
        Funciones(r)
        Top(r)
        Fechas(r)
        Varios(r)
        Sentencia(r)
        ' SET ROWCOUNT becomes a LIMIT only when there is no JOIN and only one target table. SQL
        ' Server's SET ROWCOUNT also caps joins and multi-table updates or deletes, which run here
        ' without any cap.
        If limite > 0 AndAlso r.Count > 0 AndAlso r(0).Es("SELECT", "UPDATE", "DELETE") AndAlso Busca(r, 1, "JOIN") < 0 AndAlso
                Not r.Any(Function(t) t.Tipo = TipoTok.Crudo AndAlso t.Texto = "LIMIT") AndAlso
                UnaTabla(r) Then
            r.Add(Tok.C("LIMIT " & limite))
        End If
        Return Texto(r)
    End Function

    ' A SELECT, or an UPDATE / DELETE of one table (MariaDB takes LIMIT only there).
    Private Shared Function UnaTabla(r As List(Of Tok)) As Boolean
        If r(0).Es("SELECT") Then Return True
        Dim Hasta = Busca(r, 1, If(r(0).Es("UPDATE"), "SET", "WHERE"))
        If Hasta < 0 Then Hasta = r.Count
        Return Not r.GetRange(1, Hasta - 1).Any(Function(t) t.EsSimbolo(",")) AndAlso (r(0).Es("UPDATE") OrElse Busca(r, 2, "FROM") < 0)
    End Function

    ' ---- names ---------------------------------------------------------------------------------------

    ' db..t and db.dbo.t become db.t; dbo.t becomes t.
    Private Sub Nombres(l As List(Of Tok))
        Dim i = 0
        While i < l.Count
            If l(i).Tipo = TipoTok.Palabra AndAlso Not (i > 0 AndAlso l(i - 1).EsSimbolo(".")) AndAlso i + 1 < l.Count AndAlso l(i + 1).EsSimbolo(".") Then
                ' parts of the name: words separated by dots, a part may be empty (db..t)
                Dim Piezas As New List(Of Tok) From {l(i)}
                Dim k = i + 1
                While k < l.Count AndAlso l(k).EsSimbolo(".")
                    If k + 1 < l.Count AndAlso (l(k + 1).Tipo = TipoTok.Palabra OrElse l(k + 1).EsSimbolo("*")) Then
                        Piezas.Add(l(k + 1))
                        k += 2
                    Else
                        Piezas.Add(Nothing)
                        k += 1
                    End If
                End While
                Dim Esquema = Function(t As Tok) t Is Nothing OrElse String.Equals(t.Texto, "dbo", StringComparison.OrdinalIgnoreCase)
                If Piezas.Count = 4 AndAlso i > 0 AndAlso (l(i - 1).Es("FROM", "JOIN", "INTO", "UPDATE", "TABLE") OrElse l(i - 1).EsSimbolo(",")) Then
                    Cambia(l, i, k - 1, Ejecutor.TablaVinculada(Piezas))     ' srv.db.dbo.t: a linked server (Vinculados.vb)
                ElseIf Piezas.Count = 3 AndAlso Esquema(Piezas(1)) AndAlso Piezas(2) IsNot Nothing Then
                    Cambia(l, i, k - 1, Une(Piezas(0), New Tok(TipoTok.Simbolo, "."), Piezas(2)))
                ElseIf Piezas.Count = 2 AndAlso Piezas(1) IsNot Nothing AndAlso Esquema(Piezas(0)) Then
                    Cambia(l, i, k - 1, Une(Piezas(1)))
                End If
            End If
            i += 1
        End While
    End Sub

    ' DEFAULT GETDATE(): MariaDB wants a default expression in parentheses. Bracketed types ([varchar](10))
    ' lose their brackets.
    Private Sub Defectos(l As List(Of Tok))
        Dim i = 0
        While i < l.Count
            If l(i).Es("DEFAULT") AndAlso i + 2 < l.Count AndAlso l(i + 1).Tipo = TipoTok.Palabra AndAlso l(i + 2).EsSimbolo("(") Then
                l.Insert(Math.Min(Cierre(l, i + 2) + 1, l.Count), New Tok(TipoTok.Simbolo, ")"))
                l.Insert(i + 1, New Tok(TipoTok.Simbolo, "("))
            End If
            If l(i).Citado AndAlso i > 0 AndAlso l(i - 1).Tipo = TipoTok.Palabra AndAlso TiposDdl.Contains(l(i).Texto) Then l(i).Citado = False
            i += 1
        End While
    End Sub

    ' ---- system catalog --------------------------------------------------------------------------------

    Private Shared Function Nombre(expr As String) As String
        Return "CONVERT(" & expr & " USING utf8mb4) COLLATE " & Colacion
    End Function

    ' A stable object id from a kind letter and a name (SQL Server ids are int).
    Private Shared Function Id(expr As String, clase As String) As String
        ' Ids are hashes of the kind letter and the upper-cased name, so a dropped and recreated
        ' object keeps its id here. SQL Server gives the new object a new id.
        Return "CAST(CRC32(CONCAT('" & clase & ":', UPPER(" & expr & "))) DIV 2 AS SIGNED)"
    End Function

    ' SYSOBJECTS: tables, views, constraints, triggers and routines of a database. p prefixes the
    ' column names (OBJECT_ID's subquery uses O_ so that outer names stay visible).
    Private Shared Function Objetos(esquema As String, Optional p As String = "") As String
        ' Constraints come only from information_schema.TABLE_CONSTRAINTS. Default constraints
        ' (xtype 'D'), which SQL Server lists in sysobjects, never appear in this result.
        Dim Tipo = "CASE CONSTRAINT_TYPE WHEN 'CHECK' THEN 'C' WHEN 'FOREIGN KEY' THEN 'F' WHEN 'PRIMARY KEY' THEN 'PK' ELSE 'UQ' END"
        Return "SELECT " & Nombre("UPPER(TABLE_NAME)") & " AS " & p & "NAME, " & Id("TABLE_NAME", "T") & " AS " & p & "ID, " &
            "IF(TABLE_TYPE='VIEW','V','U') AS " & p & "XTYPE, IF(TABLE_TYPE='VIEW','V','U') AS " & p & "TYPE, 0 AS " & p & "PARENT_OBJ, " &
            "1 AS " & p & "UID, CREATE_TIME AS " & p & "CRDATE FROM information_schema.TABLES WHERE TABLE_SCHEMA = " & esquema &
            " UNION ALL SELECT " & Nombre("CONSTRAINT_NAME") & ", " & Id("CONCAT(TABLE_NAME,'.',CONSTRAINT_NAME)", "K") & ", " & Tipo & ", " &
            "IF(CONSTRAINT_TYPE IN ('PRIMARY KEY','UNIQUE'),'K'," & Tipo & "), " & Id("TABLE_NAME", "T") & ", 1, NULL " &
            "FROM information_schema.TABLE_CONSTRAINTS WHERE CONSTRAINT_SCHEMA = " & esquema &
            " UNION ALL SELECT " & Nombre("TRIGGER_NAME") & ", " & Id("TRIGGER_NAME", "R") & ", 'TR', 'TR', " & Id("EVENT_OBJECT_TABLE", "T") &
            ", 1, CREATED FROM information_schema.TRIGGERS WHERE TRIGGER_SCHEMA = " & esquema &
            " UNION ALL SELECT " & Nombre("ROUTINE_NAME") & ", " & Id("ROUTINE_NAME", "P") & ", IF(ROUTINE_TYPE='FUNCTION','FN','P'), " &
            "IF(ROUTINE_TYPE='FUNCTION','FN','P'), 0, 1, CREATED FROM information_schema.ROUTINES WHERE ROUTINE_SCHEMA = " & esquema
    End Function

    Private Shared Function Columnas(esquema As String) As String
        Dim XType = "CASE DATA_TYPE WHEN 'varchar' THEN 167 WHEN 'char' THEN 175 WHEN 'int' THEN 56 WHEN 'smallint' THEN 52 " &
            "WHEN 'tinyint' THEN IF(COLUMN_TYPE='tinyint(1)',104,48) WHEN 'bigint' THEN 127 WHEN 'decimal' THEN 106 WHEN 'double' THEN 62 " &
            "WHEN 'float' THEN 59 WHEN 'datetime' THEN IF(DATETIME_PRECISION=0,58,61) WHEN 'timestamp' THEN 61 WHEN 'date' THEN 40 " &
            "WHEN 'time' THEN 41 WHEN 'varbinary' THEN 165 WHEN 'binary' THEN 173 " &
            "ELSE IF(DATA_TYPE LIKE '%text',35,IF(DATA_TYPE LIKE '%blob',34,167)) END"
        Dim Largo = "CASE WHEN DATA_TYPE IN ('varchar','char','varbinary','binary') THEN CHARACTER_MAXIMUM_LENGTH " &
            "WHEN DATA_TYPE='int' THEN 4 WHEN DATA_TYPE='smallint' THEN 2 WHEN DATA_TYPE='tinyint' THEN 1 WHEN DATA_TYPE='bigint' THEN 8 " &
            "WHEN DATA_TYPE='decimal' THEN IF(NUMERIC_PRECISION<=9,5,IF(NUMERIC_PRECISION<=19,9,IF(NUMERIC_PRECISION<=28,13,17))) " &
            "WHEN DATA_TYPE='float' THEN 4 WHEN DATA_TYPE='datetime' THEN IF(DATETIME_PRECISION=0,4,8) WHEN DATA_TYPE='date' THEN 3 " &
            "WHEN DATA_TYPE LIKE '%text' OR DATA_TYPE LIKE '%blob' THEN 16 ELSE 8 END"
        ' CDEFAULT is always 0 here. In SQL Server it holds the id of the column's default
        ' constraint, and is 0 only when the column has none.
        Return "SELECT " & Nombre("COLUMN_NAME") & " AS NAME, " & Id("TABLE_NAME", "T") & " AS ID, " & XType & " AS XTYPE, " &
            XType & " AS XUSERTYPE, CAST(" & Largo & " AS SIGNED) AS LENGTH, ORDINAL_POSITION AS COLID, ORDINAL_POSITION AS COLORDER, " &
            "IF(IS_NULLABLE='YES',1,0) AS ISNULLABLE, CAST(NUMERIC_PRECISION AS SIGNED) AS PREC, CAST(NUMERIC_SCALE AS SIGNED) AS SCALE, 0 AS CDEFAULT " &
            "FROM information_schema.COLUMNS WHERE TABLE_SCHEMA = " & esquema
    End Function

    Private Shared Function Catalogo(tabla As String, esquema As String) As String
        Select Case tabla.ToUpperInvariant()
            Case "SYSOBJECTS" : Return Objetos(esquema)
            Case "SYSCOLUMNS" : Return Columnas(esquema)
            Case "COLUMNS"      ' INFORMATION_SCHEMA.COLUMNS: SQL Server's tells of the current database's columns only
                If esquema.ToUpperInvariant() = "'INFORMATION_SCHEMA'" Then Return "SELECT * FROM information_schema.COLUMNS WHERE TABLE_SCHEMA = DATABASE()"
            Case "SYSINDEXES"
                Return "SELECT " & Nombre("MIN(INDEX_NAME)") & " AS NAME, " & Id("MIN(TABLE_NAME)", "T") & " AS ID, " &
                    "IF(MIN(INDEX_NAME)='PRIMARY',1,2) AS INDID FROM information_schema.STATISTICS WHERE TABLE_SCHEMA = " & esquema &
                    " GROUP BY TABLE_NAME, INDEX_NAME"
            Case "SYSDATABASES", "DATABASES"
                Return "SELECT " & Nombre("UPPER(SCHEMA_NAME)") & " AS NAME, " & Id("SCHEMA_NAME", "D") & " AS DBID, " &
                    Id("SCHEMA_NAME", "D") & " AS DATABASE_ID, NULL AS CRDATE FROM information_schema.SCHEMATA " &
                    "WHERE SCHEMA_NAME NOT IN ('information_schema','mysql','performance_schema','sys')"
            Case "SYSSERVERS" : Return Ejecutor.Servidores()     ' linked servers (Vinculados.vb)
            Case "SYSFILES"     ' the database's data file and log, by the names SQL Server gives them, sizes in 8 KB pages
                Return "SELECT 1 AS FILEID, 1 AS GROUPID, CAST(COALESCE(SUM(DATA_LENGTH + INDEX_LENGTH), 0) DIV 8192 AS SIGNED) AS SIZE, " &
                    Nombre("CONCAT(UPPER(" & esquema & "), '_Data')") & " AS NAME FROM information_schema.TABLES WHERE TABLE_SCHEMA = " & esquema &
                    " UNION ALL SELECT 2, 0, CAST(@@innodb_log_file_size DIV 8192 AS SIGNED), " & Nombre("CONCAT(UPPER(" & esquema & "), '_Log')")
            ' A single row here; SQL Server's syslanguages lists every language the server has.
            Case "SYSLANGUAGES" ' the one language it speaks: Spanish, day-month-year, weeks from Monday
                Return "SELECT 5 AS LANGID, 'dmy' AS DATEFORMAT, 1 AS DATEFIRST, 'Spanish' AS NAME, 'Español' AS ALIAS"
        End Select
        Return Nothing
    End Function

    ' The catalog views sys.tables, sys.columns, sys.indexes and sys.index_columns of the current
    ' database. An index's INCLUDE columns are kept in its comment as a JSON list (see Ddl).
    Private Shared Function CatalogoSys(vista As String) As String
        Dim Indice = Function(t As String) "IF(" & t & ".INDEX_NAME = 'PRIMARY', 1, CAST(CRC32(UPPER(" & t & ".INDEX_NAME)) DIV 4 AS SIGNED) + 2)"
        Dim Columna = " JOIN information_schema.COLUMNS C ON C.TABLE_SCHEMA = S.TABLE_SCHEMA AND C.TABLE_NAME = S.TABLE_NAME AND "
        ' Each view gets only the columns built below, while SQL Server's views carry many more.
        ' Any other sys view gives Nothing and is left unrewritten.
        Select Case vista.ToUpperInvariant()
            Case "TABLES"
                Return "SELECT " & Nombre("UPPER(TABLE_NAME)") & " AS name, " & Id("TABLE_NAME", "T") & " AS object_id " &
                    "FROM information_schema.TABLES WHERE TABLE_SCHEMA = DATABASE() AND TABLE_TYPE = 'BASE TABLE'"
            Case "COLUMNS"
                Return "SELECT " & Nombre("COLUMN_NAME") & " AS name, " & Id("TABLE_NAME", "T") & " AS object_id, ORDINAL_POSITION AS column_id, " &
                    "IF(IS_NULLABLE = 'YES', 1, 0) AS is_nullable FROM information_schema.COLUMNS WHERE TABLE_SCHEMA = DATABASE()"
            Case "INDEXES"
                Return "SELECT DISTINCT " & Nombre("S.INDEX_NAME") & " AS name, " & Id("S.TABLE_NAME", "T") & " AS object_id, " & Indice("S") & " AS index_id, " &
                    "IF(S.INDEX_NAME = 'PRIMARY', 'CLUSTERED', 'NONCLUSTERED') AS type_desc, 1 - S.NON_UNIQUE AS is_unique, " &
                    "IF(S.INDEX_NAME = 'PRIMARY', 1, 0) AS is_primary_key FROM information_schema.STATISTICS S WHERE S.TABLE_SCHEMA = DATABASE()"
            Case "INDEX_COLUMNS"
                Return "SELECT " & Id("S.TABLE_NAME", "T") & " AS object_id, " & Indice("S") & " AS index_id, C.ORDINAL_POSITION AS column_id, " &
                    "S.SEQ_IN_INDEX AS key_ordinal, 0 AS is_included_column FROM information_schema.STATISTICS S" & Columna & "C.COLUMN_NAME = S.COLUMN_NAME " &
                    "WHERE S.TABLE_SCHEMA = DATABASE() UNION ALL SELECT " & Id("S.TABLE_NAME", "T") & ", " & Indice("S") & ", C.ORDINAL_POSITION, 0, 1 " &
                    "FROM (SELECT DISTINCT TABLE_SCHEMA, TABLE_NAME, INDEX_NAME, INDEX_COMMENT FROM information_schema.STATISTICS " &
                    "WHERE TABLE_SCHEMA = DATABASE() AND INDEX_COMMENT LIKE '[%') S JOIN JSON_TABLE(S.INDEX_COMMENT, '$[*]' COLUMNS (COLUMNA VARCHAR(128) PATH '$')) J" &
                    Columna & Nombre("UPPER(C.COLUMN_NAME)") & " = " & Nombre("UPPER(J.COLUMNA)")
        End Select
        Return Nothing
    End Function

    Private Sub Catalogo(l As List(Of Tok))
        Dim i = 0
        While i < l.Count
            Dim t = l(i)
            If t.Tipo = TipoTok.Palabra AndAlso Not (i + 1 < l.Count AndAlso l(i + 1).EsSimbolo(".")) Then
                ' a catalog table after FROM / JOIN / a comma, maybe qualified (MASTER..SYSDATABASES, SYS.DATABASES)
                Dim Ini = i
                Dim Esquema = "DATABASE()"
                Dim Sys = False
                If i >= 2 AndAlso l(i - 1).EsSimbolo(".") AndAlso l(i - 2).Tipo = TipoTok.Palabra Then
                    Ini = i - 2
                    Sys = l(i - 2).Es("SYS")
                    Esquema = "'" & l(i - 2).Texto.Replace("'", "''") & "'"
                End If
                Dim Sql = If(Sys AndAlso Not t.Es("DATABASES"), CatalogoSys(t.Texto), Catalogo(t.Texto, Esquema))
                If t.Es("DATABASES") AndAlso Not Sys Then Sql = Nothing
                If Sql IsNot Nothing AndAlso Ini > 0 AndAlso (l(Ini - 1).Es("FROM", "JOIN") OrElse l(Ini - 1).EsSimbolo(",")) Then
                    Dim ConAlias = i + 1 < l.Count AndAlso l(i + 1).Tipo = TipoTok.Palabra AndAlso Not NoAlias.Contains(l(i + 1).Texto)
                    Cambia(l, Ini, i, Une("(" & Sql & ")" & If(ConAlias, "", " AS `" & t.Texto.ToUpperInvariant() & "`")))
                    i = Ini + 1
                    Continue While
                End If
            End If
            If t.Tipo = TipoTok.Palabra AndAlso Not t.Citado AndAlso i + 1 < l.Count AndAlso l(i + 1).EsSimbolo("(") Then
                Dim c = Cierre(l, i + 1)
                Dim a = Partes(l, i + 2, c)
                Select Case t.Texto.ToUpperInvariant()
                    Case "OBJECT_ID"
                        ' OBJECT_ID('[dbo].name' [, 'type']): the name without its qualifiers
                        Dim Esq = "DATABASE()"
                        Dim Nom As Object = a(0)
                        If a(0).Count = 1 AndAlso a(0)(0).Tipo = TipoTok.Cadena Then
                            Dim Trozos = a(0)(0).Texto.Replace("[", "").Replace("]", "").Split("."c)
                            If Trozos.Length >= 3 AndAlso Trozos(0) <> "" Then Esq = "'" & Trozos(0).Replace("'", "''") & "'"
                            Nom = New Tok(TipoTok.Cadena, Trozos.Last)
                        End If
                        Dim Nuevos = Une("(SELECT MIN(O_ID) FROM (" & Objetos(Esq, "O_") & ") O_ WHERE O_NAME =", Nom)
                        If a.Count > 1 Then Nuevos.AddRange(Une("AND O_XTYPE =", a(1)))
                        Nuevos.Add(Tok.C(")"))
                        Cambia(l, i, c, Nuevos)
                    Case "OBJECT_NAME"
                        Cambia(l, i, c, Une("(SELECT MIN(O_NAME) FROM (" & Objetos("DATABASE()", "O_") & ") O_ WHERE O_ID =", a(0), ")"))
                    Case "OBJECTPROPERTY"
                        ' A trigger is disabled while the stand-in keeps it switched off (Ejecutor.Dispara); other
                        ' properties are unknown (NULL), as SQL Server answers for a property that does not apply
                        Dim Prop = If(a.Count > 1 AndAlso a(1).Count = 1, a(1)(0).Texto.ToUpperInvariant(), "")
                        If Prop = "EXECISTRIGGERDISABLED" Then
                            Cambia(l, i, c, Une("(SELECT MIN(IF(FIND_IN_SET(O_NAME, " & Ejecutor.Literal(S.Apagados(S.Base & ".")) & "), 1, 0)) FROM (" &
                                                Objetos("DATABASE()", "O_") & ") O_ WHERE O_XTYPE = 'TR' AND O_ID =", a(0), ")"))
                        ElseIf Prop = "ISUSERTABLE" Then
                            Cambia(l, i, c, Une("(SELECT MIN(IF(O_XTYPE = 'U',1,0)) FROM (" & Objetos("DATABASE()", "O_") & ") O_ WHERE O_ID =", a(0), ")"))
                        Else
                            Cambia(l, i, c, Une("NULL"))
                        End If
                    ' Ids not in this list make FIELD return 0, so ELT gives NULL. SQL Server also
                    ' names types such as xml, sql_variant or user-defined types.
                    Case "TYPE_NAME"
                        Cambia(l, i, c, Une("ELT(FIELD(", a(0), ",34,35,36,40,41,48,52,56,58,59,61,62,99,104,106,127,165,167,173,175,231,239),'image','text'," &
                            "'uniqueidentifier','date','time','tinyint','smallint','int','smalldatetime','real','datetime','float','ntext','bit'," &
                            "'decimal','bigint','varbinary','varchar','binary','char','nvarchar','nchar')"))
                End Select
            End If
            i += 1
        End While
    End Sub

    ' ---- + between strings -----------------------------------------------------------------------------

    ' Splits one level into items (a name, a literal, a call with its arguments, a parenthesis group,
    ' an operator...) and turns each a + b + c where one item is text into CONCAT(a, b, c).
    Private Function Concatena(l As List(Of Tok)) As List(Of Tok)
        Dim Items As New List(Of List(Of Tok))
        Dim i = 0
        While i < l.Count
            Dim t = l(i)
            If t.EsSimbolo("(") Then
                Dim c = Cierre(l, i)
                Dim Grupo = Une(t, Concatena(l.GetRange(i + 1, Math.Min(c, l.Count) - i - 1)))
                If c < l.Count Then Grupo.Add(l(c))
                If Items.Count > 0 AndAlso Items.Last.Last.Tipo = TipoTok.Palabra AndAlso Not NoAlias.Contains(Items.Last.Last.Texto) AndAlso
                        Not Items.Last.Last.Es("IN", "EXISTS", "AS", "AND", "OR", "NOT", "WHEN", "THEN", "IS", "LIKE", "INTO", "TABLE", "ANY", "ALL", "SOME", "FROM") Then
                    Items.Last.AddRange(Grupo)
                Else
                    Items.Add(Grupo)
                End If
                i = c + 1
            ElseIf t.EsSimbolo(".") AndAlso Items.Count > 0 AndAlso i + 1 < l.Count Then
                Items.Last.Add(t)
                Items.Last.Add(l(i + 1))
                i += 2
            Else
                Items.Add(New List(Of Tok) From {t})
                i += 1
            End If
        End While
        Dim r As New List(Of Tok)
        Dim k = 0
        While k < Items.Count
            If EsOperando(Items(k)) AndAlso k + 2 < Items.Count AndAlso Items(k + 1)(0).EsSimbolo("+") AndAlso EsOperando(Items(k + 2)) Then
                Dim Ops As New List(Of List(Of Tok)) From {Items(k)}
                Dim j = k
                While j + 2 < Items.Count AndAlso Items(j + 1)(0).EsSimbolo("+") AndAlso EsOperando(Items(j + 2))
                    Ops.Add(Items(j + 2))
                    j += 2
                End While
                Dim Antes = If(r.Count > 0, r.Last, Nothing)
                Dim Despues = If(j + 1 < Items.Count, Items(j + 1)(0), Nothing)
                If Ops.Any(AddressOf EsTexto) AndAlso Not (Antes IsNot Nothing AndAlso Antes.EsSimbolo("*", "/", "%", "-")) AndAlso
                        Not (Despues IsNot Nothing AndAlso Despues.EsSimbolo("*", "/", "%")) Then
                    r.Add(Tok.C("CONCAT("))
                    For n = 0 To Ops.Count - 1
                        If n > 0 Then r.Add(Tok.C(","))
                        r.AddRange(Ops(n))
                    Next
                    r.Add(Tok.C(")"))
                    k = j + 1
                    Continue While
                End If
            End If
            r.AddRange(Items(k))
            k += 1
        End While
        Return r
    End Function

    Private Shared Function EsOperando(it As List(Of Tok)) As Boolean
        Dim t = it(0)
        Return t.Tipo = TipoTok.Cadena OrElse t.Tipo = TipoTok.Numero OrElse t.Tipo = TipoTok.Variable OrElse t.EsSimbolo("(") OrElse
            (t.Tipo = TipoTok.Palabra AndAlso Not NoAlias.Contains(t.Texto) AndAlso Not t.Es("AND", "OR", "NOT", "WHEN", "THEN", "CASE", "IS", "LIKE", "IN", "AS", "BY", "FROM", "INTO", "DISTINCT", "TOP", "BETWEEN", "EXISTS"))
    End Function

    ' Does this item surely give text?
    Private Shared Function EsTexto(it As List(Of Tok)) As Boolean
        Dim t = it(0)
        If t.Tipo = TipoTok.Cadena Then Return it.Count = 1
        If t.Tipo = TipoTok.Crudo Then Return t.Texto.StartsWith("CONCAT(")
        If t.EsSimbolo("(") Then Return it.Count > 2 AndAlso EsTexto(it.GetRange(1, it.Count - 2))
        If t.Tipo <> TipoTok.Palabra OrElse it.Count < 3 OrElse Not it(1).EsSimbolo("(") Then Return False
        If FuncionesTexto.Contains(t.Texto) Then Return True
        Dim Args = Partes(it, 2, it.Count - 1)
        If t.Es("ISNULL", "IFNULL", "COALESCE") Then Return Args.Any(Function(a) a.Count > 0 AndAlso EsTexto(a))
        If t.Es("CONVERT") Then Return Args(0).Count > 0 AndAlso Args(0)(0).Es(TiposTexto)
        If t.Es("CAST") Then
            Dim k = Busca(it, 2, "AS")
            Return k > 0 AndAlso k + 1 < it.Count AndAlso it(k + 1).Es(TiposTexto)
        End If
        Return False
    End Function

    ' ---- functions -------------------------------------------------------------------------------------

    Private Shared Function Unidad(t As Tok) As String
        Select Case t.Texto.ToUpperInvariant()
            Case "YEAR", "YY", "YYYY" : Return "YEAR"
            Case "QUARTER", "QQ", "Q" : Return "QUARTER"
            Case "MONTH", "MM", "M" : Return "MONTH"
            Case "WEEK", "WK", "WW" : Return "WEEK"
            Case "HOUR", "HH" : Return "HOUR"
            Case "MINUTE", "MI", "N" : Return "MINUTE"
            Case "SECOND", "SS", "S" : Return "SECOND"
            Case "MILLISECOND", "MS" : Return "MICROSECOND"
            Case "WEEKDAY", "DW", "W" : Return "WEEKDAY"
            Case "DAYOFYEAR", "DY", "Y" : Return "DAYOFYEAR"
        End Select
        ' Any unit not listed becomes DAY, whereas SQL Server rejects an unrecognised datepart
        ' with an error.
        Return "DAY"
    End Function

    ' MariaDB's DATE_FORMAT pattern for a CONVERT style.
    Private Shared Function Estilo(n As Integer) As String
        ' Only the last two digits of the style count. So 3 and 103 both give a four-digit year,
        ' while SQL Server gives dd/mm/yy for 3 and dd/mm/yyyy for 103. Styles not listed fall
        ' back to yyyy-mm-dd hh:mi:ss instead of SQL Server's pattern for that style.
        Select Case n Mod 100
            Case 1 : Return "%m/%d/%Y"
            Case 2 : Return "%Y.%m.%d"
            Case 3 : Return "%d/%m/%Y"
            Case 4 : Return "%d.%m.%Y"
            Case 5 : Return "%d-%m-%Y"
            Case 8 : Return "%H:%i:%s"
            Case 12 : Return "%Y%m%d"
            Case 14 : Return "%H:%i:%s:%f"
            Case 20 : Return "%Y-%m-%d %H:%i:%s"
            Case 21 : Return "%Y-%m-%d %H:%i:%s.%f"
            Case 23 : Return "%Y-%m-%d"
        End Select
        Return "%Y-%m-%d %H:%i:%s"
    End Function

    ' A T-SQL type inside CAST / CONVERT, as MariaDB's CAST takes it.
    Private Shared Function TipoCast(tipo As List(Of Tok)) As String
        Dim Args = If(tipo.Count > 2 AndAlso tipo(1).EsSimbolo("("), Texto(tipo.GetRange(2, tipo.Count - 3)), "")
        Select Case tipo(0).Texto.ToUpperInvariant()
            Case "VARCHAR", "NVARCHAR", "CHAR", "NCHAR", "TEXT", "NTEXT", "SYSNAME"
                ' A VARCHAR or CHAR with no length becomes an unbounded CHAR here. SQL Server's
                ' CAST and CONVERT give such a type a length of 30 characters.
                Return If(Args = "" OrElse Args.Equals("MAX", StringComparison.OrdinalIgnoreCase), "CHAR", "CHAR(" & Args & ")")
            Case "INT", "INTEGER", "SMALLINT", "TINYINT", "BIGINT", "BIT" : Return "SIGNED"
            Case "DECIMAL", "NUMERIC" : Return "DECIMAL(" & If(Args = "", "18,0", Args) & ")"
            Case "MONEY" : Return "DECIMAL(19,4)"
            Case "FLOAT", "REAL" : Return "DOUBLE"
            Case "DATETIME", "DATETIME2", "SMALLDATETIME" : Return "DATETIME(3)"
            Case "DATE" : Return "DATE"
            Case "TIME" : Return "TIME"
            Case "VARBINARY", "BINARY", "IMAGE" : Return "BINARY"
        End Select
        Return Texto(tipo)
    End Function

    Private Shared Function Cast(expr As List(Of Tok), tipo As List(Of Tok)) As List(Of Tok)
        Dim Destino = TipoCast(tipo)
        ' T-SQL cuts decimals off when it makes an integer; MariaDB would round
        If Destino = "SIGNED" Then Return Une("CAST(TRUNCATE(", expr, ",0) AS SIGNED)")
        Return Une("CAST(", expr, "AS " & Destino & ")")
    End Function

    ' .NET date format (FORMAT(d,'yyyyMMdd')) into DATE_FORMAT's, with its length.
    Private Shared Function FormatoNet(f As String, ByRef largo As Integer) As String
        Dim sb As New StringBuilder
        largo = 0
        For Each m As Match In Regex.Matches(f, "yyyy|yy|MM|dd|HH|hh|mm|ss|f+|.")
            Select Case m.Value
                Case "yyyy" : sb.Append("%Y") : largo += 4
                Case "yy" : sb.Append("%y") : largo += 2
                Case "MM" : sb.Append("%m") : largo += 2
                Case "dd" : sb.Append("%d") : largo += 2
                Case "HH" : sb.Append("%H") : largo += 2
                Case "hh" : sb.Append("%h") : largo += 2
                Case "mm" : sb.Append("%i") : largo += 2
                Case "ss" : sb.Append("%s") : largo += 2
                Case "%" : sb.Append("%%") : largo += 1
                Case Else
                    If m.Value.StartsWith("f"c) Then
                        sb.Append("%f")
                        largo += m.Length
                    Else
                        sb.Append(m.Value)
                        largo += 1
                    End If
            End Select
        Next
        Return sb.ToString()
    End Function

    Private Sub Funciones(l As List(Of Tok))
        Dim i = 0
        While i < l.Count
            Dim t = l(i)
            If t.Tipo = TipoTok.Palabra AndAlso Not t.Citado AndAlso i + 1 < l.Count AndAlso l(i + 1).EsSimbolo("(") AndAlso
                    Not (i > 0 AndAlso l(i - 1).EsSimbolo(".")) Then
                Dim c = Cierre(l, i + 1)
                Dim a = Partes(l, i + 2, c)
                Dim Nuevo As List(Of Tok) = Nothing
                Select Case t.Texto.ToUpperInvariant()
                    Case "ISNULL" : t.Texto = "IFNULL"
                    Case "IIF" : t.Texto = "IF"
                    Case "CHARINDEX" : t.Texto = "LOCATE"
                    ' LENGTH counts UTF-8 bytes, so non-ASCII text gives a different number. SQL
                    ' Server's DATALENGTH counts the bytes of the column's own type, two per
                    ' character for nvarchar.
                    Case "DATALENGTH" : t.Texto = "LENGTH"
                    Case "REPLICATE" : t.Texto = "REPEAT"
                    Case "STUFF" : t.Texto = "INSERT"
                    Case "NEWID" : t.Texto = "UUID"
                    Case "SQUARE" : Nuevo = Une("POW(", a(0), ",2)")
                    Case "GETDATE", "SYSDATETIME", "CURRENT_TIMESTAMP"
                        ' GETDATE() - n: n days
                        If c + 2 < l.Count AndAlso l(c + 1).EsSimbolo("+", "-") AndAlso l(c + 2).Tipo = TipoTok.Numero Then
                            Cambia(l, i, c + 2, Une("(NOW(3) " & l(c + 1).Texto & " INTERVAL " & l(c + 2).Texto & " DAY)"))
                        Else
                            Nuevo = Une("NOW(3)")
                        End If
                    Case "LEN" : Nuevo = Une("CHAR_LENGTH(RTRIM(", a(0), "))")
                    Case "ISNUMERIC"
                        ' The pattern accepts only plain decimal numbers with an optional
                        ' exponent. SQL Server's ISNUMERIC also returns 1 for strings such as '$'
                        ' or '-' alone, which give 0 here.
                        Nuevo = Une("IFNULL(CONCAT(", a(0), ",'') REGEXP '^[[:space:]]*[-+]?([0-9]+[.]?[0-9]*|[.][0-9]+)([eE][-+]?[0-9]+)?[[:space:]]*$',0)")
                    Case "CHAR", "NCHAR"
                        ' the function (CHAR(13)), not the type of a column or a CAST
                        Dim EsTipo = i > 0 AndAlso (l(i - 1).Es("AS") OrElse (l(i - 1).Tipo = TipoTok.Palabra AndAlso
                            Not l(i - 1).Es("SELECT", "THEN", "ELSE", "WHEN", "AND", "OR", "NOT", "IN", "LIKE", "RETURN", "PRINT", "DISTINCT")))
                        If a.Count = 1 AndAlso Not EsTipo Then
                            Nuevo = Une("CHAR(", a(0), "USING utf8mb4) COLLATE " & Colacion)
                        End If
                    Case "CAST"
                        Dim k = Busca(l, i + 2, "AS")
                        If k > 0 AndAlso k < c Then Nuevo = Cast(l.GetRange(i + 2, k - i - 2), l.GetRange(k + 1, c - k - 1))
                    Case "CONVERT"
                        If a.Count >= 2 AndAlso a(0).Count > 0 Then
                            Dim Tipo = a(0)(0).Texto.ToUpperInvariant()
                            If a.Count = 3 AndAlso a(2).Count = 1 AndAlso a(2)(0).Tipo = TipoTok.Numero Then
                                Dim f = Estilo(CInt(Val(a(2)(0).Texto)))
                                If TiposTexto.Contains(Tipo) Then
                                    Nuevo = Une("DATE_FORMAT(", a(1), ",'" & f & "')")
                                Else
                                    Nuevo = Une("STR_TO_DATE(", a(1), ",'" & f & "')")
                                End If
                            Else
                                Nuevo = Cast(a(1), a(0))
                            End If
                        End If
                    Case "DATEDIFF"
                        If a.Count = 3 Then
                            Select Case Unidad(a(0)(0))
                                Case "DAY", "DAYOFYEAR", "WEEKDAY" : Nuevo = Une("DATEDIFF(", a(2), ",", a(1), ")")
                                Case "MONTH" : Nuevo = Une("PERIOD_DIFF(DATE_FORMAT(", a(2), ",'%Y%m'),DATE_FORMAT(", a(1), ",'%Y%m'))")
                                Case "YEAR" : Nuevo = Une("(YEAR(", a(2), ") - YEAR(", a(1), "))")
                                ' TIMESTAMPDIFF counts whole units elapsed, while SQL Server's
                                ' DATEDIFF counts unit boundaries crossed. For example, from 10:59
                                ' to 11:01 gives 0 hours here and 1 in SQL Server, and weeks
                                ' differ the same way.
                                Case Else : Nuevo = Une("TIMESTAMPDIFF(" & Unidad(a(0)(0)) & ",", a(1), ",", a(2), ")")
                            End Select
                        End If
                    Case "DATEADD"
                        If a.Count = 3 Then
                            Dim u = Unidad(a(0)(0))
                            Nuevo = Une("TIMESTAMPADD(" & If(u = "DAYOFYEAR" OrElse u = "WEEKDAY", "DAY", u) & ",", a(1), ",", a(2), ")")
                        End If
                    Case "DATEPART"
                        If a.Count = 2 Then
                            Select Case Unidad(a(0)(0))
                                Case "WEEKDAY" : Nuevo = Une("(WEEKDAY(", a(1), ")+1)")     ' Spanish: the week starts on Monday
                                Case "DAYOFYEAR" : Nuevo = Une("DAYOFYEAR(", a(1), ")")
                                Case Else : Nuevo = Une("EXTRACT(" & Unidad(a(0)(0)) & " FROM", a(1), ")")
                            End Select
                        End If
                    Case "FORMAT"
                        ' The pattern is always read as a date pattern, while SQL Server's FORMAT
                        ' also formats numbers ('0.00', 'N2'). A call with a third culture
                        ' argument is left as it is here, so it reaches MariaDB's own FORMAT.
                        If a.Count = 2 AndAlso a(1).Count = 1 AndAlso a(1)(0).Tipo = TipoTok.Cadena Then
                            Dim Largo As Integer
                            Dim f = FormatoNet(a(1)(0).Texto, Largo)
                            Nuevo = Une("LEFT(DATE_FORMAT(", a(0), ",'" & f.Replace("'", "''") & "')," & Largo & ")")
                        End If
                    Case "ROUND"
                        If a.Count = 3 AndAlso Not (a(2).Count = 1 AndAlso a(2)(0).Texto = "0") Then Nuevo = Une("TRUNCATE(", a(0), ",", a(1), ")")
                    Case "DB_NAME"
                        If a(0).Count = 0 Then Nuevo = Une(New Tok(TipoTok.Cadena, S.Base))
                    Case "OPENQUERY"
                        ' This error is raised whatever server is named. SQL Server instead runs
                        ' the query on the named linked server.
                        Throw New ErrorSql(7202, "No se encontró el servidor '" & a(0)(0).Texto & "' en sys.servers. Compruebe que se especificó el nombre de servidor " &
                            "correcto. Si es necesario, ejecute el procedimiento almacenado sp_addlinkedserver para agregar el servidor a sys.servers.")
                    Case "OPENROWSET", "OPENDATASOURCE"
                        Throw New ErrorSql(50000, "Este servidor (sustituto de SQL Server sobre MariaDB) no admite " & t.Texto.ToUpperInvariant() & ".")
                    Case "SERVERPROPERTY"
                        ' what this server announces at login (LOGINACK: version 11.0)
                        Dim Prop = If(a(0).Count = 1, a(0)(0).Texto.ToUpperInvariant(), "")
                        Dim Valores As New Dictionary(Of String, String) From {{"PRODUCTVERSION", "11.0.0.0"}, {"PRODUCTMAJORVERSION", "11"},
                            {"COLLATION", "Modern_Spanish_CI_AS"}, {"SERVERNAME", Environment.MachineName}, {"MACHINENAME", Environment.MachineName}}
                        ' Only these five properties have a value here. Every other property
                        ' (Edition, InstanceName...) gives NULL, though SQL Server answers them.
                        Nuevo = Une(If(Valores.ContainsKey(Prop), CObj(New Tok(TipoTok.Cadena, Valores(Prop))), "NULL"))
                    Case "HOST_NAME" : Nuevo = Une(New Tok(TipoTok.Cadena, S.Equipo))
                    Case "APP_NAME" : Nuevo = Une(New Tok(TipoTok.Cadena, S.Aplicacion))
                    Case "SUSER_SNAME", "SUSER_NAME", "USER_NAME" : Nuevo = Une(New Tok(TipoTok.Cadena, S.Usuario))
                End Select
                If Nuevo IsNot Nothing Then Cambia(l, i, c, Nuevo)
            End If
            i += 1
        End While
    End Sub

    ' ---- TOP n -------------------------------------------------------------------------------------------

    Private Sub Top(l As List(Of Tok))
        Dim i = -1
        While i + 1 < l.Count
            i += 1
            If Not l(i).Es("SELECT", "UPDATE", "DELETE") Then Continue While
            Dim j = i + 1
            If j < l.Count AndAlso l(j).Es("DISTINCT", "ALL") Then j += 1
            If j + 1 >= l.Count OrElse Not l(j).Es("TOP") Then Continue While
            Dim Fin = If(l(j + 1).EsSimbolo("("), Cierre(l, j + 1), j + 1)
            Dim N = l.GetRange(j + 1, Fin - j)
            ' SQL Server returns that percentage of the rows; here any TOP ... PERCENT is refused
            ' before LIMIT is built.
            If Fin + 1 < l.Count AndAlso l(Fin + 1).Es("PERCENT") Then Throw New ErrorSql(50000, "Este servidor no admite TOP ... PERCENT.")
            l.RemoveRange(j, Fin - j + 1)
            ' the end of this SELECT: its closing parenthesis, a UNION or the end
            Dim Nivel = 0
            Dim k = i + 1
            While k < l.Count
                If l(k).EsSimbolo("(") Then Nivel += 1
                If l(k).EsSimbolo(")") Then
                    If Nivel = 0 Then Exit While
                    Nivel -= 1
                End If
                If Nivel = 0 AndAlso (l(k).Es("UNION", "EXCEPT", "INTERSECT") OrElse l(k).EsSimbolo(";")) Then Exit While
                k += 1
            End While
            Dim Limite = Une("LIMIT", N)
            If k < l.Count AndAlso l(k).Es("UNION", "EXCEPT", "INTERSECT") Then
                l.InsertRange(k, Une(Limite, ")"))
                l.Insert(i, Tok.C("("))
            ElseIf i >= 2 AndAlso l(i - 1).EsSimbolo("(") AndAlso l(i - 2).Es("IN", "ANY", "ALL", "SOME") Then
                ' MariaDB takes no LIMIT in an IN (subquery): put it one level down
                l.InsertRange(k, Une(Limite, ") AS T_"))
                l.InsertRange(i, Une("SELECT * FROM ("))
            Else
                l.InsertRange(k, Limite)
            End If
        End While
    End Sub

    ' ---- dd/mm/yyyy date literals ------------------------------------------------------------------------

    Private Shared ReadOnly FechaDmy As New Regex("^\s*(\d{1,2})([/.-])(\d{1,2})\2(\d{4}|\d{2})(?:\s+(\d{1,2}):(\d{1,2})(?::(\d{1,2})(?:[.,:](\d{1,3}))?)?)?\s*$")
    Private Shared ReadOnly SoloHora As New Regex("^\s*(\d{1,2}):(\d{1,2})(?::(\d{1,2})(?:[.,:](\d{1,3}))?)?\s*$")

    ' 'dd/mm/yyyy [h:m[:s]]', 'dd-mm-yyyy' and a bare 'h:m:s' (day 1900-01-01), as SQL Server reads them
    ' in Spanish, become 'yyyy-mm-dd hh:mm:ss' unless they go to or are compared with a text column.
    Private Sub Fechas(l As List(Of Tok))
        If Not l.Any(Function(t) t.Tipo = TipoTok.Cadena AndAlso AIso(t.Texto) IsNot Nothing) Then Return
        Dim Destinos = ColumnasDeValores(l)
        For i = 0 To l.Count - 1
            Dim t = l(i)
            If t.Tipo <> TipoTok.Cadena Then Continue For
            Dim Iso = AIso(t.Texto)
            If Iso Is Nothing Then Continue For
            Dim Columna As String = Nothing
            If Destinos.ContainsKey(i) Then
                Columna = Destinos(i)
            ElseIf i >= 2 AndAlso l(i - 1).EsSimbolo("=", "<>", "!=", "<", ">", "<=", ">=") AndAlso l(i - 2).Tipo = TipoTok.Palabra Then
                Columna = l(i - 2).Texto
            End If
            If Columna IsNot Nothing AndAlso S.ClaseColumna(Columna) = "T"c Then Continue For
            l(i) = New Tok(TipoTok.Cadena, Iso)
        Next
    End Sub

    Shared Function AIso(s As String) As String
        Dim m = FechaDmy.Match(s)
        Dim Dia = 1, Mes = 1, Anyo = 1900
        If m.Success Then
            Dia = CInt(m.Groups(1).Value)
            Mes = CInt(m.Groups(3).Value)
            Anyo = CInt(m.Groups(4).Value)
            If m.Groups(4).Value.Length = 2 Then Anyo += If(Anyo < 50, 2000, 1900)
            If Mes < 1 OrElse Mes > 12 OrElse Dia < 1 OrElse Dia > DateTime.DaysInMonth(Anyo, Mes) Then Return Nothing
        Else
            m = SoloHora.Match(s)
            If Not m.Success Then Return Nothing
        End If
        Dim g = m.Groups.Count
        Dim Hora = If(m.Groups(g - 4).Success, CInt(m.Groups(g - 4).Value), 0)
        Dim Minuto = If(m.Groups(g - 3).Success, CInt(m.Groups(g - 3).Value), 0)
        Dim Segundo = If(m.Groups(g - 2).Success, CInt(m.Groups(g - 2).Value), 0)
        If Hora > 23 OrElse Minuto > 59 OrElse Segundo > 59 Then Return Nothing
        Dim r = String.Format(CultureInfo.InvariantCulture, "{0:0000}-{1:00}-{2:00} {3:00}:{4:00}:{5:00}", Anyo, Mes, Dia, Hora, Minuto, Segundo)
        If m.Groups(g - 1).Success Then r &= "." & m.Groups(g - 1).Value.PadRight(3, "0"c)
        Return r
    End Function

    ' For INSERT ... (columns) VALUES (...) / SELECT ...: the column each single literal goes to.
    Private Function ColumnasDeValores(l As List(Of Tok)) As Dictionary(Of Integer, String)
        Dim r As New Dictionary(Of Integer, String)
        If l.Count < 3 OrElse Not l(0).Es("INSERT") Then Return r
        Dim k = If(l(1).Es("INTO"), 2, 1)
        Dim Tabla = l(k).Texto
        If k + 2 < l.Count AndAlso l(k + 1).EsSimbolo(".") Then
            k += 2
            Tabla = l(k).Texto
        End If
        k += 1
        Dim Cols As List(Of String)
        If k < l.Count AndAlso l(k).EsSimbolo("(") Then
            Dim c = Cierre(l, k)
            Cols = Partes(l, k + 1, c).Select(Function(p) If(p.Count > 0, p.Last.Texto, "")).ToList()
            k = c + 1
        Else
            Cols = S.ColumnasDe(Tabla)
        End If
        If k >= l.Count Then Return r
        Dim Grupos As New List(Of Integer())
        If l(k).Es("VALUES") Then
            k += 1
            While k < l.Count AndAlso l(k).EsSimbolo("(")
                Dim c = Cierre(l, k)
                Grupos.Add({k + 1, c})
                k = c + 1
                If k < l.Count AndAlso l(k).EsSimbolo(",") Then k += 1
            End While
        ElseIf l(k).Es("SELECT") Then
            Dim Fin = Busca(l, k + 1, "FROM", "WHERE", "UNION", "GROUP", "ORDER")
            Grupos.Add({k + 1, If(Fin < 0, l.Count, Fin)})
        End If
        For Each g In Grupos
            Dim n = 0
            Dim Nivel = 0
            For p = g(0) To g(1) - 1
                If l(p).EsSimbolo("(") Then Nivel += 1
                If l(p).EsSimbolo(")") Then Nivel -= 1
                If Nivel = 0 AndAlso l(p).EsSimbolo(",") Then n += 1
                If Nivel = 0 AndAlso l(p).Tipo = TipoTok.Cadena AndAlso n < Cols.Count Then r(p) = Cols(n)
            Next
        Next
        Return r
    End Function

    ' ---- small forms -------------------------------------------------------------------------------------

    Private Sub Varios(l As List(Of Tok))
        Dim i = 0
        While i < l.Count
            ' The clause is removed, so a COLLATE asking for a case-sensitive comparison still
            ' ignores case here, unlike SQL Server, which applies the collation named.
            If l(i).Es("COLLATE") AndAlso i + 1 < l.Count Then
                l.RemoveRange(i, 2)             ' the stand-in's collation already is Spanish, case-insensitive
                Continue While
            End If
            ' Locking and INDEX hints are removed and have no effect here. SQL Server applies
            ' them, for example NOLOCK reading uncommitted rows or UPDLOCK holding update locks
            ' until the transaction ends.
            If l(i).Es("WITH") AndAlso i + 2 < l.Count AndAlso l(i + 1).EsSimbolo("(") AndAlso l(i + 2).Es("NOLOCK", "ROWLOCK", "UPDLOCK", "HOLDLOCK", "READPAST", "TABLOCK", "TABLOCKX", "INDEX") Then
                l.RemoveRange(i, Cierre(l, i + 1) - i + 1)
                Continue While
            End If
            If l(i).Es("LIKE") AndAlso i > 0 Then
                ' SQL Server ignores the trailing blanks of the value matched (CHAR columns come padded)
                Dim k = If(l(i - 1).Es("NOT"), i - 2, i - 1)
                Dim Ini = InicioOperando(l, k)
                If Ini >= 0 Then
                    l.Insert(k + 1, Tok.C(")"))
                    l.Insert(Ini, Tok.C("RTRIM("))
                    i += 2
                End If
            End If
            If l(i).EsSimbolo("*") AndAlso i > 0 AndAlso l(i - 1).EsSimbolo(",") AndAlso (i + 1 = l.Count OrElse l(i + 1).EsSimbolo(",") OrElse l(i + 1).Es("FROM")) Then
                ' SELECT a, * ...: MariaDB takes a bare * only first in the list
                Dim k = i - 2, Nivel = 0
                While k >= 0 AndAlso Not (Nivel = 0 AndAlso l(k).Es("SELECT")) AndAlso Nivel >= 0
                    If l(k).EsSimbolo(")") Then Nivel += 1
                    If l(k).EsSimbolo("(") Then Nivel -= 1
                    k -= 1
                End While
                If k >= 0 AndAlso l(k).Es("SELECT") Then
                    l.RemoveRange(i - 1, 2)
                    If l(k + 1).Es("DISTINCT") Then k += 1
                    l.InsertRange(k + 1, {Tok.C("*"), Tok.C(",")})
                End If
            End If
            If l(i).Tipo = TipoTok.Variable Then
                Select Case l(i).Texto.ToUpperInvariant()
                    Case "@@SPID" : l(i) = Tok.C("CONNECTION_ID()")
                    Case "@@SERVERNAME" : l(i) = Tok.C("@@hostname")
                    Case "@@IDENTITY" : l(i) = Tok.C("LAST_INSERT_ID()")
                    ' Always 0 here; SQL Server gives the error number of the last statement, 0
                    ' only when it succeeded.
                    Case "@@ERROR" : l(i) = Tok.C("0")
                    ' @@ROWCOUNT and @@TRANCOUNT are written in as literals when the statement is
                    ' translated. In SQL Server they are read as the statement runs.
                    Case "@@ROWCOUNT" : l(i) = Tok.C(S.Filas.ToString(CultureInfo.InvariantCulture))
                    Case "@@TRANCOUNT" : l(i) = Tok.C(S.Transacciones.ToString(CultureInfo.InvariantCulture))
                    ' Always 1, even after SET DATEFIRST, which changes the value in SQL Server.
                    Case "@@DATEFIRST" : l(i) = Tok.C("1")
                    Case "@@LANGUAGE" : l(i) = Tok.C("'Español'")
                    Case "@@FETCH_STATUS" : Throw New ErrorSql(50000, "Este servidor no admite cursores.")
                End Select
            End If
            i += 1
        End While
    End Sub

    ' Where the operand that ends at k starts: a (qualified) name, a variable, a literal or a call.
    Private Shared Function InicioOperando(l As List(Of Tok), k As Integer) As Integer
        If k < 0 Then Return -1
        If l(k).EsSimbolo(")") Then
            Dim Nivel = 0
            For j = k To 0 Step -1
                If l(j).EsSimbolo(")") Then Nivel += 1
                If l(j).EsSimbolo("(") Then Nivel -= 1
                If Nivel = 0 Then Return If(j > 0 AndAlso l(j - 1).Tipo = TipoTok.Palabra AndAlso Not NoAlias.Contains(l(j - 1).Texto), j - 1, j)
            Next
            Return -1
        End If
        If l(k).Tipo = TipoTok.Cadena OrElse l(k).Tipo = TipoTok.Variable Then Return k
        If l(k).Tipo <> TipoTok.Palabra Then Return -1
        While k >= 2 AndAlso l(k - 1).EsSimbolo(".") AndAlso l(k - 2).Tipo = TipoTok.Palabra
            k -= 2
        End While
        Return k
    End Function

    ' ---- statement forms ---------------------------------------------------------------------------------

    Private Sub Sentencia(l As List(Of Tok))
        If l.Count < 2 Then Return
        If l(0).Es("UPDATE") Then
            ActualizaDesde(l)
        ElseIf l(0).Es("DELETE") AndAlso Not l(1).Es("FROM") AndAlso Busca(l, 1, "FROM") < 0 Then
            l.Insert(1, Tok.C("FROM"))                                   ' DELETE T WHERE ...
        ElseIf l(0).Es("CREATE", "ALTER") Then
            Ddl(l)
        ElseIf l(0).Es("DROP") AndAlso l(1).Es("INDEX") AndAlso l.Count >= 5 AndAlso l(3).EsSimbolo(".") Then
            Cambia(l, 2, 4, Une(l(4), "ON", l(2)))                     ' DROP INDEX T.I
        End If
    End Sub

    ' UPDATE T SET a = x FROM T [alias] JOIN ... WHERE ...  becomes  UPDATE T [alias] JOIN ... SET alias.a = x WHERE ...
    Private Sub ActualizaDesde(l As List(Of Tok))
        Dim PosSet = Busca(l, 1, "SET")
        Dim PosFrom = If(PosSet < 0, -1, Busca(l, PosSet + 1, "FROM"))
        If PosFrom < 0 Then Return
        Dim PosWhere = Busca(l, PosFrom + 1, "WHERE")
        If PosWhere < 0 Then PosWhere = l.Count
        Dim Objetivo = l.GetRange(1, PosSet - 1)
        Dim Desde = l.GetRange(PosFrom + 1, PosWhere - PosFrom - 1)
        Dim Nombre = Objetivo.Last.Texto
        ' the name the target goes by in the FROM list: an alias after it, or itself
        Dim Califica As String = Nothing
        For k = 0 To Desde.Count - 1
            If Desde(k).Tipo = TipoTok.Palabra AndAlso String.Equals(Desde(k).Texto, Nombre, StringComparison.OrdinalIgnoreCase) AndAlso
                    Not (k > 0 AndAlso Desde(k - 1).EsSimbolo(".")) AndAlso Not (k + 1 < Desde.Count AndAlso Desde(k + 1).EsSimbolo(".")) Then
                Dim Sig = k + 1
                If Sig < Desde.Count AndAlso Desde(Sig).Es("AS") Then Sig += 1
                If Sig < Desde.Count AndAlso Desde(Sig).Tipo = TipoTok.Palabra AndAlso Not NoAlias.Contains(Desde(Sig).Texto) Then
                    Califica = Desde(Sig).Texto
                Else
                    Califica = Nombre
                End If
                Exit For
            End If
        Next
        Dim Tablas = If(Califica Is Nothing, Une(Objetivo, ",", Desde), Desde)
        If Califica Is Nothing Then Califica = Nombre
        Dim Asignaciones As New List(Of Tok)
        For Each a In Partes(l, PosSet + 1, PosFrom)
            If Asignaciones.Count > 0 Then Asignaciones.Add(New Tok(TipoTok.Simbolo, ","))
            If a.Count > 1 AndAlso a(0).Tipo = TipoTok.Palabra AndAlso a(1).EsSimbolo("=") Then
                Asignaciones.AddRange(Une(New Tok(TipoTok.Palabra, Califica, True), New Tok(TipoTok.Simbolo, ".")))
            End If
            Asignaciones.AddRange(a)
        Next
        Dim Nuevo = Une(l(0), Tablas, "SET", Asignaciones, l.GetRange(PosWhere, l.Count - PosWhere))
        l.Clear()
        l.AddRange(Nuevo)
    End Sub

    ' A T-SQL column type in DDL, as MariaDB writes it. Returns how many tokens it took.
    Private Shared Function TipoDdl(l As List(Of Tok), i As Integer, ByRef nuevo As String) As Integer
        Dim Tiene = i + 1 < l.Count AndAlso l(i + 1).EsSimbolo("(")
        Dim Fin = If(Tiene, Cierre(l, i + 1), i)
        Dim Args = If(Tiene, Texto(l.GetRange(i + 2, Fin - i - 2)), "")
        Dim Max = Args.Equals("MAX", StringComparison.OrdinalIgnoreCase)
        Select Case l(i).Texto.ToUpperInvariant()
            Case "SMALLDATETIME" : nuevo = "DATETIME"
            Case "DATETIME" : nuevo = "DATETIME(3)"
            Case "DATETIME2" : nuevo = "DATETIME(6)"
            Case "TEXT", "NTEXT" : nuevo = "LONGTEXT"
            Case "IMAGE" : nuevo = "LONGBLOB"
            Case "NVARCHAR", "VARCHAR" : nuevo = If(Max, "LONGTEXT", "VARCHAR(" & If(Args = "", "1", Args) & ")")
            Case "NCHAR" : nuevo = "CHAR" & If(Args = "", "", "(" & Args & ")")
            Case "VARBINARY" : nuevo = If(Max, "LONGBLOB", "VARBINARY(" & If(Args = "", "1", Args) & ")")
            Case "FLOAT" : nuevo = "DOUBLE"
            Case "REAL" : nuevo = "FLOAT"
            Case "BIT" : nuevo = "TINYINT(1)"
            Case "TINYINT" : nuevo = "TINYINT UNSIGNED"
            Case "MONEY" : nuevo = "DECIMAL(19,4)"
            Case "SMALLMONEY" : nuevo = "DECIMAL(10,4)"
            Case "UNIQUEIDENTIFIER" : nuevo = "CHAR(36)"
            Case "SYSNAME" : nuevo = "VARCHAR(128)"
            Case "DECIMAL", "NUMERIC" : nuevo = "DECIMAL(" & If(Args = "", "18,0", Args) & ")"
            Case Else : Return 0
        End Select
        Return Fin - i + 1
    End Function

    ' Column types at the given depth (1 inside CREATE TABLE's list, 0 in ALTER TABLE), and the words
    ' MariaDB has no use for: CLUSTERED, WITH NOCHECK, ON [PRIMARY], INCLUDE (...), WITH ENCRYPTION...
    Private Sub Ddl(l As List(Of Tok))
        Dim Crear = l(0).Es("CREATE")
        If Crear AndAlso l(1).Es("PROCEDURE", "PROC", "FUNCTION", "TRIGGER") Then Return
        Dim EsTabla = l(1).Es("TABLE")
        Dim Nivel = 0
        Dim i = 1
        While i < l.Count
            Dim t = l(i)
            If t.EsSimbolo("(") Then Nivel += 1
            If t.EsSimbolo(")") Then Nivel -= 1
            If t.Es("CLUSTERED", "NONCLUSTERED") Then
                l.RemoveAt(i)
                Continue While
            End If
            If t.Es("WITH") AndAlso i + 1 < l.Count AndAlso (l(i + 1).Es("NOCHECK", "CHECK", "ENCRYPTION", "SCHEMABINDING", "VALUES")) Then
                l.RemoveRange(i, 2)
                Continue While
            End If
            If Nivel = 0 AndAlso t.Es("INCLUDE") AndAlso i + 1 < l.Count AndAlso l(i + 1).EsSimbolo("(") Then
                ' MariaDB has no included columns: the index keeps them in its comment (sys.index_columns)
                Dim Json = "[" & String.Join(",", Partes(l, i + 2, Cierre(l, i + 1)).Select(Function(p) """" & p.Last.Texto.ToUpperInvariant() & """")) & "]"
                Cambia(l, i, Cierre(l, i + 1), Une(Tok.C("COMMENT"), New Tok(TipoTok.Cadena, Json)))
                Continue While
            End If
            If i + 2 < l.Count AndAlso l(i + 1).EsSimbolo("(") AndAlso ((Nivel = 0 AndAlso t.Es("INCLUDE")) OrElse (t.Es("WITH") AndAlso
                    l(i + 2).Es("PAD_INDEX", "FILLFACTOR", "IGNORE_DUP_KEY", "STATISTICS_NORECOMPUTE", "ALLOW_ROW_LOCKS", "ALLOW_PAGE_LOCKS", "SORT_IN_TEMPDB", "ONLINE", "DROP_EXISTING", "DATA_COMPRESSION"))) Then
                l.RemoveRange(i, Cierre(l, i + 1) - i + 1)
                Continue While
            End If
            If t.Es("ON", "TEXTIMAGE_ON") AndAlso i + 1 < l.Count AndAlso String.Equals(l(i + 1).Texto, "PRIMARY", StringComparison.OrdinalIgnoreCase) AndAlso
                    (i + 2 >= l.Count OrElse Not l(i + 2).Es("KEY")) Then
                l.RemoveRange(i, 2)
                Continue While
            End If
            If EsTabla AndAlso t.Tipo = TipoTok.Palabra AndAlso Not t.Citado AndAlso Nivel = If(Crear, 1, 0) AndAlso
                    i > 0 AndAlso l(i - 1).Tipo = TipoTok.Palabra AndAlso Not l(i - 1).Es("CONSTRAINT", "TABLE", "KEY", "REFERENCES", "ADD", "COLUMN", "DROP") Then
                Dim Nuevo As String = Nothing
                Dim n = TipoDdl(l, i, Nuevo)
                If n > 0 Then
                    Cambia(l, i, i + n - 1, Une(Nuevo))
                End If
            End If
            i += 1
        End While
        If Not Crear AndAlso EsTabla Then AlterTabla(l)
    End Sub

    ' ALTER TABLE: ADD a, b -> ADD a, ADD b; ALTER COLUMN -> MODIFY COLUMN (keeping the default);
    ' ADD CONSTRAINT x DEFAULT v FOR c -> ALTER COLUMN c SET DEFAULT v; DROP CONSTRAINT by its kind.
    Private Sub AlterTabla(l As List(Of Tok))
        If l.Count < 4 Then Return
        Dim PosTabla = 2
        If l.Count > 4 AndAlso l(3).EsSimbolo(".") Then PosTabla = 4
        Dim Tabla = l(PosTabla).Texto
        Dim Accion = PosTabla + 1
        If Accion >= l.Count Then Return
        If l(Accion).Es("ENABLE", "DISABLE", "CHECK", "NOCHECK") AndAlso Accion + 2 < l.Count Then
            ' MariaDB can't switch a trigger or a constraint off: the stand-in keeps them switched off, as
            ' Ejecutor.Dispara and Ejecutor.Comprueba say
            Dim Nombre = l(Accion + 2).Texto
            Dim Todos = l(Accion + 2).Es("ALL")
            If l(Accion).Es("ENABLE", "DISABLE") AndAlso Not S.ExisteDisparador(Tabla, If(Todos, "", Nombre)) AndAlso Not Todos Then
                Throw New ErrorSql(1088, "No se encuentra el objeto """ & Nombre & """ porque no existe o no tiene permisos.")
            ElseIf l(Accion).Es("CHECK", "NOCHECK") AndAlso Not Todos AndAlso S.ClaseRestriccion(Tabla, Nombre) = "" Then
                Throw New ErrorSql(4917, "La restricción '" & Nombre & "' no existe.")
            End If
            If l(Accion).Es("CHECK", "NOCHECK") Then S.Comprueba(Tabla, If(Todos, "", Nombre), l(Accion).Es("CHECK"))
            If l(Accion).Es("ENABLE", "DISABLE") Then S.Dispara(Tabla, If(Todos, "", Nombre), l(Accion).Es("ENABLE"))
            Cambia(l, 0, l.Count - 1, Une("DO 0"))
            Return
        End If
        Dim Ajena = Busca(l, Accion, "FOREIGN")
        Dim Referencia = Busca(l, Accion, "REFERENCES")
        If l(Accion).Es("ADD") AndAlso Ajena > 0 AndAlso Referencia > Ajena AndAlso Referencia + 2 < l.Count AndAlso l(Ajena + 2).EsSimbolo("(") Then
            ' InnoDB wants the referenced columns in the order of one of their keys, SQL Server takes
            ' them in any order: both lists go in that key's order
            Dim Paren = Referencia + 2
            Dim Hijas = Partes(l, Ajena + 3, Cierre(l, Ajena + 2)).Select(Function(p) p.Last.Texto).ToList()
            Dim Padres = Partes(l, Paren + 1, Cierre(l, Paren)).Select(Function(p) p.Last.Texto).ToList()
            Dim Orden = If(Hijas.Count = Padres.Count AndAlso Hijas.Count > 1, S.OrdenIndice(l(Referencia + 1).Texto, Padres), Nothing)
            If Orden IsNot Nothing Then
                Dim Pos = Orden.Select(Function(c) Padres.FindIndex(Function(x) x.Equals(c, StringComparison.OrdinalIgnoreCase))).ToList()
                Cambia(l, Paren + 1, Cierre(l, Paren) - 1, Une(String.Join(", ", Pos.Select(Function(k) "`" & Padres(k) & "`"))))
                Cambia(l, Ajena + 3, Cierre(l, Ajena + 2) - 1, Une(String.Join(", ", Pos.Select(Function(k) "`" & Hijas(k) & "`"))))
            End If
        End If
        If l(Accion).Es("ADD") Then
            If Accion + 4 < l.Count AndAlso l(Accion + 1).Es("CONSTRAINT") AndAlso l(Accion + 3).Es("DEFAULT") Then
                Dim PosFor = Busca(l, Accion + 4, "FOR")
                If PosFor > 0 AndAlso PosFor + 1 < l.Count Then
                    Dim Valor = l.GetRange(Accion + 4, PosFor - Accion - 4)
                    Cambia(l, Accion, l.Count - 1, Une("ALTER COLUMN", l(PosFor + 1), "SET DEFAULT", Valor))
                    Return
                End If
            End If
            For Each Pos In Enumerable.Range(Accion + 1, l.Count - Accion - 1).Reverse()
                If Pos < l.Count AndAlso Nivel0(l, Pos) AndAlso l(Pos).EsSimbolo(",") Then l.Insert(Pos + 1, Tok.C("ADD"))
            Next
        ElseIf l(Accion).Es("ALTER") AndAlso Accion + 2 < l.Count AndAlso l(Accion + 1).Es("COLUMN") Then
            l(Accion + 1) = Tok.C("COLUMN")
            l(Accion) = Tok.C("MODIFY")
            Dim Defecto = S.DefectoColumna(Tabla, l(Accion + 2).Texto)
            If Defecto IsNot Nothing AndAlso Busca(l, Accion, "DEFAULT") < 0 Then l.Add(Tok.C("DEFAULT " & Defecto))
        ElseIf l(Accion).Es("DROP") AndAlso Accion + 1 < l.Count Then
            If l(Accion + 1).Es("COLUMN") Then
                For Each Pos In Enumerable.Range(Accion + 2, l.Count - Accion - 2).Reverse()
                    If Nivel0(l, Pos) AndAlso l(Pos).EsSimbolo(",") Then l.InsertRange(Pos + 1, Une("DROP COLUMN"))
                Next
            Else
                Dim PosNombre = If(l(Accion + 1).Es("CONSTRAINT"), Accion + 2, Accion + 1)
                If PosNombre >= l.Count Then Return
                Dim Nombre = l(PosNombre).Texto
                Select Case S.ClaseRestriccion(Tabla, Nombre)
                    Case "FOREIGN KEY" : Cambia(l, Accion, PosNombre, Une("DROP FOREIGN KEY", l(PosNombre)))
                    Case "PRIMARY KEY" : Cambia(l, Accion, PosNombre, Une("DROP PRIMARY KEY"))
                    Case "UNIQUE" : Cambia(l, Accion, PosNombre, Une("DROP INDEX", l(PosNombre)))
                    Case "CHECK" : Cambia(l, Accion, PosNombre, Une("DROP CONSTRAINT", l(PosNombre)))
                    Case Else : Throw New ErrorSql(3728, "'" & Nombre & "' no es una restricción.")
                End Select
            End If
        End If
    End Sub

    Private Shared Function Nivel0(l As List(Of Tok), pos As Integer) As Boolean
        Dim Nivel = 0
        For k = 0 To pos - 1
            If l(k).EsSimbolo("(") Then Nivel += 1
            If l(k).EsSimbolo(")") Then Nivel -= 1
        Next
        Return Nivel = 0
    End Function
End Class
