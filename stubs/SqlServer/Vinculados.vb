' Part of the SQL Server stand-in (see Servidor.vb): linked servers.
'   EXEC sp_addlinkedserver 'name', 'SQL Server'          a linked SQL Server (another product or a provider,
'                                                         such as Jet's, is not admitted)
'   EXEC sp_addlinkedsrvlogin / sp_droplinkedsrvlogin     the server must exist; the login mapped is not used
'   EXEC sp_dropserver 'name' [, 'droplogins']            the server is removed
'   MASTER..SYSSERVERS                                    the linked servers
'   name.db.dbo.table ([name].db..table)                  the table db.table of this server
' Every linked server is this same server, the MariaDB of --mariadb (or PRINEREX_MARIADB), whatever host
' its name gives: no statement reaches another host, and the session's own login reads the tables. The
' linked servers are kept while the stand-in runs.

Imports System.Collections.Concurrent

Partial Friend Class Ejecutor

    Private Shared ReadOnly Vinculados As New ConcurrentDictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
    ' The parameters of each procedure that this file reads, in their order.
    Private Shared ReadOnly ParametrosVinculo As New Dictionary(Of String, String())(StringComparer.OrdinalIgnoreCase) From {
        {"sp_addlinkedserver", {"@server", "@srvproduct", "@provider"}}, {"sp_dropserver", {"@server"}},
        {"sp_addlinkedsrvlogin", {"@rmtsrvname"}}, {"sp_droplinkedsrvlogin", {"@rmtsrvname"}}}

    ' EXEC of a procedure of linked servers (False for any other procedure).
    Private Function Vinculado(nombre As String, args As List(Of KeyValuePair(Of String, String))) As Boolean
        Dim Nombres As String() = Nothing
        If Not ParametrosVinculo.TryGetValue(nombre, Nombres) Then Return False
        Dim PorNombre = args.Any(Function(a) a.Key <> "")
        Dim Valor = Function(n As Integer) As String
                        Dim a = If(PorNombre, args.FirstOrDefault(Function(x) x.Key.Equals(Nombres(n), StringComparison.OrdinalIgnoreCase)),
                                   If(n < args.Count, args(n), Nothing))
                        Dim v = If(a.Value Is Nothing, Nothing, Escalar("SELECT " & a.Value))
                        Return If(v Is Nothing OrElse IsDBNull(v), "", Convert.ToString(v).Trim())
                    End Function
        Dim Servidor = Valor(0)
        If nombre.Equals("sp_addlinkedserver", StringComparison.OrdinalIgnoreCase) Then
            If Vinculados.ContainsKey(Servidor) Then Throw New ErrorSql(15028, "El servidor '" & Servidor & "' ya existe.")
            If Not Valor(1).Equals("SQL Server", StringComparison.OrdinalIgnoreCase) OrElse Valor(2) <> "" Then
                Throw NoAdmitido("servidores vinculados que no son SQL Server (" & Valor(1) & " " & Valor(2) & ")")
            End If
            Vinculados(Servidor) = Valor(1)
        ElseIf Not Vinculados.ContainsKey(Servidor) Then
            Throw New ErrorSql(15015, "El servidor '" & Servidor & "' no existe. Use sp_helpserver para mostrar los servidores disponibles.")
        ElseIf nombre.Equals("sp_dropserver", StringComparison.OrdinalIgnoreCase) Then
            Vinculados.TryRemove(Servidor, Nothing)
        End If
        R.FinSentencia(0, 0, False)
        Return True
    End Function

    ' MASTER..SYSSERVERS: a row for each linked server.
    Shared Function Servidores() As String
        Dim Filas = Vinculados.Select(Function(s, n) "SELECT " & Literal(s.Key) & " AS SRVNAME, " & (n + 1) & " AS SRVID, " & Literal(s.Value) &
                                          " AS SRVPRODUCT, 'SQLNCLI' AS PROVIDERNAME, " & Literal(s.Key) & " AS DATASOURCE").ToList()
        If Filas.Count = 0 Then Filas.Add("SELECT CAST(NULL AS CHAR(128)) AS SRVNAME, 0 AS SRVID, CAST(NULL AS CHAR(128)) AS SRVPRODUCT, " &
                                          "CAST(NULL AS CHAR(128)) AS PROVIDERNAME, CAST(NULL AS CHAR(128)) AS DATASOURCE FROM DUAL WHERE 1 = 0")
        Return String.Join(" UNION ALL ", Filas)
    End Function

    ' srv.db.dbo.t (its parts, the empty ones Nothing): db.t, when srv is a linked server.
    Shared Function TablaVinculada(piezas As List(Of Tok)) As List(Of Tok)
        If Not Vinculados.ContainsKey(piezas(0).Texto) Then
            Throw New ErrorSql(7202, "No se encontró el servidor '" & piezas(0).Texto & "' en sys.servers. Compruebe que se especificó el nombre de servidor " &
                "correcto. Si es necesario, ejecute el procedimiento almacenado sp_addlinkedserver para agregar el servidor a sys.servers.")
        End If
        If piezas(1) Is Nothing OrElse piezas(3) Is Nothing Then Throw New ErrorSql(7312, "Uso no válido de esquema o catálogo para el servidor '" & piezas(0).Texto & "'.")
        Return Une(piezas(1), New Tok(TipoTok.Simbolo, "."), piezas(3))
    End Function

End Class
