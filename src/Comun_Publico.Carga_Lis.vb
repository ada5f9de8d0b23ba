' Keeps an in-memory cache of listing configuration rows (Ds_Lis) that the rest of the module
' reads. Carga_Lis must run first: it loads the base rows and gives each row with a blank printer
' the printer from a matching XTODOS row. Añade_Cfglis is then called once per listing file to add
' rows missing from the cache. It fetches XTODOS and current-user rows from CFGLIS, or adds a
' default row when the database has none. All queries list the same columns in the same order,
' because rows are copied by column index.
Partial Module Comun_Publico
    Public Sub Carga_Lis()
        Depura("Cargando el CFGLIS ", False)

        Dim Sql As String = "SELECT " +
            "CONCFGLIS," +
            "COPCFGLIS," +
            "DESCFGLIS," +
            "IMPCFGLIS," +
            "MDECFGLIS," +
            "MINCFGLIS," +
            "MIZCFGLIS," +
            "MSUCFGLIS," +
            "NOMCFGLIS," +
            "ORICFGLIS," +
            "PAPCFGLIS," +
            "POICFGLIS," +
            "USUCFGLIS," +
            "VISCFGLIS," +
            "ORDCFGLIS " +
            "FROM CFGLIS " +
            "WHERE (USUCFGLIS = '_' )"
        Dim Where As String = ""
        Dim Orden As String = ""
        Ds_Lis = Sel(Sql, Where, Orden, False, False, "", "", False)
        'Paso todos los con impresora en blanco a que tengan la impresora del todos 
        Dim D_Im() As DataRow = Ds_Lis.Tables(0).Select("USUCFGLIS <> 'XTODOS' AND IMPCFGLIS = ''")
        ' When Select finds no rows, UBound returns -1 and the loop body never runs.
        For i As Short = 0 To UBound(D_Im)
            ' Apostrophes are doubled so a name containing one cannot break the filter expression.
            ' When several XTODOS rows match, only the first one's printer is copied.
            Dim D_Tod() As DataRow = Ds_Lis.Tables(0).Select("USUCFGLIS = 'XTODOS' AND IMPCFGLIS <> '' AND NOMCFGLIS = '" & Replace(D_Im(i)("NOMCFGLIS"), "'", "''") & "'")
            If UBound(D_Tod) <> -1 Then
                D_Im(i)("IMPCFGLIS") = D_Tod(0)("IMPCFGLIS")
            End If
        Next
        ' Runs after the printer fill-in, and only when CFGLIS_En_Config is set.
        If CFGLIS_En_Config Then Config("(CFGLIS)")
    End Sub
    ''' <summary>
    ''' Returns without changes when a row with the exact file name is already cached, so repeated
    ''' calls for the same listing add nothing.
    ''' </summary>
    Public Sub Añade_Cfglis(Listado As String)
        Dim Nombre_Listado As String = Nombre_Fichero(Listado)
        'Aquí hay que buscar todos los CFGLIS con extensiones
        If UBound(Ds_Lis.Tables(0).Select("NOMCFGLIS = '" & Replace(Nombre_Listado, "'", "''") & "'")) = -1 Then
            'Puede ser que sea un listado con , y al principio
            Dim Donde As String
            ' For example, "VENTAS_A" becomes "VENTAS*A". Pos is then 7, and Mid keeps "VENTAS*"
            ' including the asterisk. The LIKE filter therefore matches any cached name starting
            ' with "VENTAS". A name without an underscore is matched exactly instead.
            Dim Listado1 As String = Replace(Nombre_Listado, "_", "*")
            Dim Pos As Short = InStr(Listado1, "*")
            Dim ListadoSinExt As String
            If Pos > 0 Then
                ListadoSinExt = Mid(Listado1, 1, Pos)
                Donde = "NOMCFGLIS LIKE '" & Replace(ListadoSinExt, "'", "''") & "'"
            Else
                ListadoSinExt = Listado1
                Donde = "NOMCFGLIS = '" & Replace(ListadoSinExt, "'", "''") & "'"
            End If
            ' The database is queried only when no cached row matches the prefix or the exact
            ' name.
            If UBound(Ds_Lis.Tables(0).Select(Donde)) = -1 Then ' No hay un listado sin extensiones ni ninguna con extensiones
                Dim Sql_Lis As String = "SELECT " +
                "CONCFGLIS," +
                "COPCFGLIS," +
                "DESCFGLIS," +
                "IMPCFGLIS," +
                "MDECFGLIS," +
                "MINCFGLIS," +
                "MIZCFGLIS," +
                "MSUCFGLIS," +
                "NOMCFGLIS," +
                "ORICFGLIS," +
                "PAPCFGLIS," +
                "POICFGLIS," +
                "USUCFGLIS," +
                "VISCFGLIS," +
                "ORDCFGLIS " +
                "FROM CFGLIS " +
                "WHERE (USUCFGLIS = 'XTODOS' OR USUCFGLIS = '" & Replace(Glo_Usu, "'", "''") & "') " & Construct(ListadoSinExt, "NOMCFGLIS", "A", False) & " ORDER BY USUCFGLIS"
                Dim Ds_Cfg As DataSet = Sel(Sql_Lis, "", "", False, False, "", "", False)
                'En el orden por USUCFGLIS no hace falta mirar si hay más de uno porque hemos puesto el de Glo_Usu el último
                'por lo que sobreescribirá al de XTODOS cuando lo haya. Menos el de impresora que hay que ver que no esté vacío.
                For Each Fila As DataRow In Ds_Cfg.Tables(0).Rows
                    ' NewRow takes Ds_Lis's schema. The copy by index is correct only because this
                    ' select list has the same columns, in the same order, as the one in
                    ' Carga_Lis.
                    Dim NewFila As DataRow = Ds_Lis.Tables(0).NewRow
                    For i2 As Short = 0 To Fila.Table.Columns.Count - 1
                        NewFila(i2) = Fila(i2)
                    Next
                    QuitarNulos(NewFila, True, False, "")
                    Ds_Lis.Tables(0).Rows.Add(NewFila)
                Next
            End If
            ' This check still applies after the prefix load above, because that load can bring
            ' sibling names without bringing the exact one.
            If InStr(Nombre_Listado, "*") = 0 Then 'El sin extensiones
                If UBound(Ds_Lis.Tables(0).Select("NOMCFGLIS = '" & Replace(Nombre_Listado, "'", "''") & "'")) = -1 Then
                    Dim NewFila As DataRow = Ds_Lis.Tables(0).NewRow
                    Dim Sql_Lis As String = "SELECT " +
                    "CONCFGLIS," +
                    "COPCFGLIS," +
                    "DESCFGLIS," +
                    "IMPCFGLIS," +
                    "MDECFGLIS," +
                    "MINCFGLIS," +
                    "MIZCFGLIS," +
                    "MSUCFGLIS," +
                    "NOMCFGLIS," +
                    "ORICFGLIS," +
                    "PAPCFGLIS," +
                    "POICFGLIS," +
                    "USUCFGLIS," +
                    "VISCFGLIS," +
                    "ORDCFGLIS " +
                    "FROM CFGLIS " +
                    "WHERE (USUCFGLIS = 'XTODOS' OR USUCFGLIS = '" & Replace(Glo_Usu, "'", "''") & "') " & " AND NOMCFGLIS = '" & Replace(Nombre_Listado, "'", "''") & "'"
                    Dim Ds_Cfg As DataSet = Sel(Sql_Lis, "", "", False, False, "", "", False)
                    If Ds_Cfg.Tables(0).Rows.Count > 0 Then
                        Dim Fila_Cfg As DataRow = Ds_Cfg.Tables(0).Rows(0)
                        For Each F As DataRow In Ds_Cfg.Tables(0).Rows
                            ' Keeps the last row whose user is not XTODOS, so a user-specific
                            ' configuration wins over the shared one. RTrim ignores trailing
                            ' spaces in the user code. If only XTODOS rows exist, the first row is
                            ' kept.
                            If RTrim(F("USUCFGLIS").ToString) <> "XTODOS" Then Fila_Cfg = F
                        Next
                        For i2 As Short = 0 To Ds_Cfg.Tables(0).Columns.Count - 1
                            NewFila(i2) = Fila_Cfg.Item(i2)
                        Next
                    Else
                        ' With no database row, a default row is cached with the file name, one
                        ' copy and a placeholder description. The next call then finds the exact
                        ' name and returns early.
                        NewFila("NOMCFGLIS") = Nombre_Listado
                        NewFila("COPCFGLIS") = "1"
                        NewFila("DESCFGLIS") = "Sin Descripción"
                    End If

                    Ds_Lis.Tables(0).Rows.Add(NewFila)
                End If
            End If
        End If
    End Sub
End Module
