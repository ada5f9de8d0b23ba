' Part of the SQL Server stand-in (see Servidor.vb): OPENQUERY(server, 'query') of a linked server
' (Vinculados.vb). The query, a SELECT of one table (columns FROM table [WHERE ...]), runs on this same
' server, in the database of the linked server's name (here no data source gives another one):
'   ... FROM OPENQUERY(srv, 'SELECT c FROM t WHERE w') ...     ... FROM (SELECT c FROM srv.t WHERE w) AS OPENQUERY ...
'   UPDATE OPENQUERY(srv, 'SELECT c FROM t WHERE w') SET ...   UPDATE srv.t SET ... WHERE w
'   INSERT OPENQUERY(srv, 'SELECT c FROM t') VALUES (...)      INSERT srv.t (c) VALUES (...)

Partial Friend Class Ejecutor

    Shared Sub ConsultaVinculada(l As List(Of Tok))
        Dim i = l.FindIndex(Function(t) t.Es("OPENQUERY"))
        If i < 0 OrElse i + 5 >= l.Count OrElse Not l(i + 1).EsSimbolo("(") OrElse l(i + 4).Tipo <> TipoTok.Cadena Then Return
        Dim Q = Tokens(l(i + 4).Texto)
        Dim Desde = Busca(Q, 1, "FROM")
        If Desde < 1 OrElse Desde + 1 >= Q.Count Then Throw NoAdmitido("OPENQUERY de otra consulta que un SELECT de una tabla")
        Dim Tabla = TablaVinculada(New List(Of Tok) From {l(i + 2), l(i + 2), Nothing, Q(Desde + 1)})
        Dim Columnas = Texto(Q.GetRange(1, Desde - 1))
        Dim Resto = Texto(Q.GetRange(Desde + 2, Q.Count - Desde - 2))
        Dim Nuevo = Une("(SELECT " & Columnas & " FROM", Tabla, Resto & ") AS OPENQUERY")
        If i > 0 AndAlso l(i - 1).Es("UPDATE") Then
            Nuevo = Tabla
            l.Add(Tok.C(Resto))
        ElseIf i > 0 AndAlso l(i - 1).Es("INSERT", "INTO") Then
            Nuevo = Une(Tabla, "(" & Columnas & ")")
        End If
        Cambia(l, i, Cierre(l, i + 1), Nuevo)
    End Sub

End Class
