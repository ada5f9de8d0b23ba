Option Explicit On
Option Infer Off
Imports System.Data.OleDb
Imports System.Globalization
''' <summary>
''' Wraps OleDb access to Access/Jet databases. It rewrites SQL Server-style statements into forms
''' Jet accepts, then runs selects, scalar reads, inserts, updates and deletes, and it also reads
''' Excel and CSV files and stores or loads images. The methods share one module-level connection
''' together with program-wide flags. Usa_Conexion says whether that shared connection is the one to
''' use. Conexion_Siempre_Config, Siempre_Abierta, SqlServer and Glo_Diseño decide when it is
''' opened, closed or switched to the CONFIG.MDB database. Conecta_Access must create the shared
''' connection before Conexion_Abre or Conexion_Config run, because both use it without a null
''' check. Each data method reuses the shared connection only when Usa_Conexion is set, and
''' otherwise opens and closes its own.
''' </summary>
Module Datos_Access

    ''' <summary>
    ''' Shared connection used whenever Usa_Conexion is True. Conecta_Access assigns it, and
    ''' Access_Graba replaces it when it opens its own connection. Conexion_Cierra checks it for
    ''' Nothing, but Conexion_Abre and Conexion_Config do not.
    ''' </summary>
    Dim Conexion As OleDbConnection
    ''' <summary>
    ''' Only builds the connection object from the given string. Opening it is left to Conexion_Abre
    ''' or to the data methods.
    ''' </summary>
    Public Sub Conecta_Access(ByVal ConnStr As String)

        Conexion = New OleDbConnection(ConnStr)

    End Sub
    ''' <summary>
    ''' Switches the shared connection between the config database and the main one. The choice
    ''' rests on whether "CONFIG" appears in the requested string and in the current one. Example:
    ''' requested "...CONFIG.MDB" while the current string lacks CONFIG gives close,
    ''' Conecta(requested), open as config. An empty request while the current string is the config
    ''' one gives a switch back to Genera_Cnn("", ""). When both sides agree, nothing happens.
    ''' </summary>
    Public Sub Conexion_Config(Optional ByVal ConnStr As String = "")

        If InStr(ConnStr, "CONFIG") > 0 And InStr(Conexion.ConnectionString, "CONFIG") = 0 Then
            Conexion_Cierra(True)
            Conecta(ConnStr)
            Conexion_Abre(True)
        End If

        If InStr(ConnStr, "CONFIG") = 0 And InStr(Conexion.ConnectionString, "CONFIG") > 0 Then
            Conexion_Cierra(True)
            Conecta(Genera_Cnn("", ""))
            Conexion_Abre(True)
        End If

    End Sub
    ''' <summary>
    ''' Opens the shared connection only for Access (not SqlServer) or for a config open, and only
    ''' if it is Closed, so repeated calls are harmless. Afterwards Usa_Conexion is True if
    ''' Siempre_Abierta or EsConfig is set. Otherwise it is False, so the other methods open their
    ''' own connections even though this one is now open.
    ''' </summary>
    Public Sub Conexion_Abre(Optional ByVal EsConfig As Boolean = False)

        If Not SqlServer Or EsConfig Then
            If Conexion.State = System.Data.ConnectionState.Closed Then
                If EsConfig Then
                    Depura("Abriendo conexión config " & Config_Path & "CONFIG.MDB", False)
                Else
                    Depura("Abriendo conexión", False)
                End If
                Conexion.Open()
            End If
        End If

        If Siempre_Abierta Then
            Usa_Conexion = True
        Else
            If EsConfig Then
                Usa_Conexion = True
            Else
                Usa_Conexion = False
            End If
        End If
    End Sub
    ''' <summary>
    ''' Closes the shared connection under the same Access-or-config condition used by
    ''' Conexion_Abre. Usa_Conexion is cleared in every case, even when SqlServer is set and nothing
    ''' was closed, so later calls stop reusing the shared connection.
    ''' </summary>
    Public Sub Conexion_Cierra(Optional ByVal Config As Boolean = False)


        If Not SqlServer Or Config Then
            If Config Then
                Depura("Cerrando conexión config " & Config_Path & "CONFIG.MDB", False)
            Else
                Depura("Cerrando conexión", False)
            End If
            If Not Conexion Is Nothing Then Conexion.Close()
        End If

        Usa_Conexion = False

    End Sub

    ''' <summary>
    ''' Runs a select and returns its rows in a new DataSet. The query is first rewritten step by
    ''' step so that SQL Server-specific constructs become Jet SQL. The connection is then chosen
    ''' (shared, config or own), and the fill is retried on one specific error. On any other failure
    ''' the DataSet comes back empty or only partly filled, and a message appears only when
    ''' Avisa_Error is set.
    ''' </summary>
    Public Function Access_Sel(ByVal Query As String,
                             ByVal Parametros As String,
                             ByVal ConnStr As String,
                             ByVal Coge_Ram As Boolean,
                             Optional ByRef Ha_grabado As Boolean = False,
                             Optional ByRef Datos_Ant As Object = "",
                             Optional ByVal Modificados As String = "") As DataSet

        Dim EstavaConectado As Boolean
        Dim i As Short
        Dim Ds As New DataSet
        ' This local shadows the module field. Datos_Access.Conexion is written out in full below
        ' wherever the shared connection is meant.
        Dim Conexion As New OleDbConnection
        Dim DaComunes As New OleDbDataAdapter

        Depura("AccesoDatos: " & Query, False)

        ' Only these two fixed dates, quoted as day/month/year, are turned into Jet #yyyy-mm-dd#
        ' literals. Other quoted dates pass through unchanged.
        Query = Replace(Query, "'01/01/2011'", "#2011-01-01#")
        Query = Replace(Query, "'31/12/2011'", "#2011-12-31#")

        ' Removing " TOP 1 " makes such queries return every matching row instead of one.
        Query = Replace(Query, " TOP 1 ", " ")

        ' This join is replaced outright. What comes back is whatever HCLI rows have CLIHCLI = 0,
        ' with HCLI's columns only.
        If InStr(Query, "FROM HCLI LEFT JOIN ART ON HCLI.ARTHCLI=ART.CODART") > 0 Then
            Query = "SELECT * FROM HCLI WHERE CLIHCLI = 0"
        End If

        If InStr(Query, "FROM CLA LEFT JOIN ART ON ARICLA=CODART") > 0 Then
            Query = Replace(Query, "FROM CLA LEFT JOIN ART ON ARICLA=CODART", "FROM CLA INNER JOIN ART ON CLA.ARICLA=ART.CODART")
        End If

        ' Rebuilds the query as a cross product filtered by the WHERE clause. Example: "SELECT X
        ' FROM DASC INNER JOIN FAS ON ... WHERE A=1" becomes "SELECT X FROM  DASC,FAS,CCO WHERE
        ' A=1". Mid up to InStr("FROM")+4 keeps "FROM" plus one character, and only the first 200
        ' characters from WHERE onward are kept.
        If InStr(Query, "DASC INNER") > 0 Then
            Query = Mid(Query, 1, InStr(Query, "FROM") + 4) & " DASC,FAS,CCO " & Mid(Query, InStr(Query, "WHERE"), 200)
        End If

        ' Replaced by a query with a false condition, so the result has MAECCO's columns and no
        ' rows.
        If InStr(Query, "MAECCO INNER") > 0 Then
            Query = "SELECT * FROM MAECCO WHERE 1=0"
        End If
        ' SQL Server user functions do not exist in Jet, so these specific calls become the
        ' equivalent inline arithmetic. Calls with other arguments are left as they are.
        If InStr(Query, "DBO.") > 0 Then
            Query = Replace(Query, "DBO.FN_FAL(CAR.IMPCAR,CAR.PAGCAR,CAR.SGACAR,CAR.GASCAR)", "IMPCAR-PAGCAR+GASCAR")
            Query = Replace(Query, "DBO.FN_FAL(CPR.IMPCPR,CPR.PAGCPR,CPR.SGACPR,CPR.GASCPR)", "IMPCPR-PAGCPR+GASCPR")
        End If

        If InStr(Query, "DBO.FN_EMAIL") > 0 Then
            Query = Replace(Query, "DBO.FN_EMAIL_CRC(DOCCRC,TIPCRC,NUMCRC)", "EMACLI")
            Query = Replace(Query, "DBO.FN_EMAIL_CPC(DOCCPC,TIPCPC,NUMCPC)", "EMACLI")
            Query = Replace(Query, "DBO.FN_EMAIL_CAC(DOCCAC,TIPCAC,NUMCAC)", "EMACLI")
            Query = Replace(Query, "DBO.FN_EMAIL_CFC(DOCCFC,TIPCFC,NUMCFC)", "EMACLI")
        End If

        ' Undoes the per-article, per-warehouse aggregation. Each SUM/MAX becomes its bare column,
        ' the GROUP BY and the join to ALM are dropped, and the result has one row per ARA record
        ' rather than one per ARTARA/ALMARA pair.
        If InStr(Query, "GROUP BY ARTARA, ALMARA ORDER BY ALMARA") > 0 Then
            Query = Replace(Query, "SUM(ENTARA-SALARA) AS EXIS", "ENTARA-SALARA AS EXIS")
            Query = Replace(Query, "MAX(NOMALM) AS NOMALM", "NOMALM")
            Query = Replace(Query, "MAX(FECARA)", "FECARA")
            Query = Replace(Query, "SUM(INIARA) AS INIARA", "INIARA")
            Query = Replace(Query, "SUM(ENTARA) AS ENTARA", "ENTARA")
            Query = Replace(Query, "SUM(SALARA) AS SALARA", "SALARA")
            Query = Replace(Query, "SUM(MAXARA) AS MAXARA", "MAXARA")
            Query = Replace(Query, "SUM(PESARA) AS PESARA", "PESARA")
            Query = Replace(Query, "MAX(LOCARA) AS LOCARA", "LOCARA")
            Query = Replace(Query, "SUM(PSCARA) AS PSCARA", "PSCARA")
            Query = Replace(Query, "SUM(MINARA) AS MINARA", "MINARA")
            Query = Replace(Query, "SUM(PSPARA) AS PSPARA", "PSPARA")
            Query = Replace(Query, "SUM(PSCPARA) AS PSCPARA", "PSCPARA")
            Query = Replace(Query, "SUM(PSPPARA) AS PSPPARA", "PSPPARA")
            Query = Replace(Query, "GROUP BY ARTARA, ALMARA ORDER BY ALMARA", "")
            Query = Replace(Query, "MAX(FECARA)", "")
            Query = Replace(Query, "MAX(NOMALM) AS NOMALM", "''")
            Query = Replace(Query, "INNER JOIN ALM ON ARA.ALMARA = ALM.CODALM", "")
        End If

        ' The ALM join is removed from any other query too, so NOMALM cannot be selected through
        ' it here.
        If InStr(Query, "INNER JOIN ALM ON ARA.ALMARA = ALM.CODALM") > 0 Then
            Query = Replace(Query, "INNER JOIN ALM ON ARA.ALMARA = ALM.CODALM", "")
        End If

        ' Replace acts on every occurrence of the substring. A PENDCPR or PENDCAR anywhere in the
        ' query, including inside a WHERE, is expanded into the aliased expression.
        Query = Replace(Query, "PENDCPR", "IMPCPR-PAGCPR+GASCPR AS PENDCPR")
        Query = Replace(Query, "PENDCAR", "IMPCAR-PAGCAR+GASCAR AS PENDCAR")
        ' Jet's IsNull takes one argument and returns a Boolean, so each two-argument SQL Server
        ' form is swapped for an empty string literal or for the bare column.
        Query = Replace(Query, "ISNULL(NOMBCO,'')", "''")
        Query = Replace(Query, "ISNULL(CATART,'')", "''")
        Query = Replace(Query, "ISNULL(SUBART,'')", "''")
        Query = Replace(Query, "ISNULL(LT0ART,'')", "''")
        Query = Replace(Query, "ISNULL(LOCARA,'')", "''")
        Query = Replace(Query, "ISNULL(INVART,'S')", "INVART")
        Query = Replace(Query, "ISNULL(ISNULL(NOMCLI,NOMPRO),'')", "NOMCLI")

        ' These columns are supplied as constants under the same alias, so callers still find them
        ' by name in the result.
        Query = Replace(Query, "VOLMASART", "0 AS VOLMASART")
        Query = Replace(Query, "EFAC01CLI", "'' AS EFAC01CLI")
        Query = Replace(Query, "EFAC02CLI", "'' AS EFAC02CLI")
        Query = Replace(Query, "EFAC03CLI", "'' AS EFAC03CLI")
        Query = Replace(Query, "EFAC04CLI", "'' AS EFAC04CLI")
        Query = Replace(Query, "EFAC05CLI", "'' AS EFAC05CLI")
        Query = Replace(Query, "EFAC06CLI", "'' AS EFAC06CLI")
        Query = Replace(Query, "EFAC07CLI", "'' AS EFAC07CLI")

        ' Jet SQL has no CASE expression, so the whole CASE is collapsed to the raw CLVHART code.
        Query = Replace(Query, "CASE CLVHART WHEN " & Chr(34) & "00" & Chr(34) & " THEN 'SIN CLAVE' WHEN " & Chr(34) & "01" & Chr(34) & " THEN " & Chr(34) & "CAMBIO DE PRECIO" & Chr(34) & " ELSE " & Chr(34) & Chr(34) & " END AS TXT", "CLVHART")
        ' La instrucción CASE no da igual cuando se carga muchísima información, tal vez afecte en rendimiento

        EstavaConectado = Usa_Conexion

        ' In design mode a CONFIG.MDB request is served in one of two ways. With
        ' Conexion_Siempre_Config set, the shared connection is opened as config and ConnStr is
        ' cleared, so the branch below reuses it. Otherwise Conexion_Config switches the shared
        ' connection while ConnStr stays set.
        If Glo_Diseño Then

            If InStr(ConnStr, "CONFIG.MDB") > 0 Then
                If Conexion_Siempre_Config Then
                    If Not EstavaConectado Then Conexion_Abre(True)
                    ConnStr = ""
                Else
                    Conexion_Config(ConnStr)
                End If
            End If

        End If

        ' Checked after the earlier FN_EMAIL rewrites. This query becomes a constant single-row
        ' select with an empty EMAIL column.
        If InStr(Query, "FN_EMAIL") > 0 And InStr(Query, " AS EMAIL") > 0 Then
            Query = "SELECT '' AS EMAIL"
        End If
        ' The shared connection is reused only when Usa_Conexion is True and no explicit string
        ' was given. Otherwise a private connection is opened, using StdConn when ConnStr is
        ' empty.
        If Usa_Conexion And ConnStr = "" Then
            Conexion = Datos_Access.Conexion
        Else
            If ConnStr = "" Then ConnStr = StdConn
            Conexion.ConnectionString = ConnStr
            Conexion.Open()
        End If

        DaComunes.SelectCommand = New OleDbCommand(Query, Conexion)

        i = 0

        ' Retry loop. A failure whose text contains "es un valor no válido" is retried while fewer
        ' than 5 failures have occurred, so i = 1..4 retries and the fifth failure falls through.
        ' Success or any other error reaches Exit Do.
        Do

            Try
                DaComunes.Fill(Ds)
                ' Only a private connection is closed here. The shared one stays open for the next
                ' call.
                If Usa_Conexion = False Then
                    Conexion.Close()
                End If
                ' Closes the config connection when this call opened it itself, that is, when it
                ' was not in use before.
                If Not Siempre_Abierta And Conexion_Siempre_Config Then
                    If Not EstavaConectado Then
                        Conexion_Cierra(True)
                    End If
                End If

            Catch e As Exception
                i = i + 1
                If InStr(e.ToString, "es un valor no válido") > 0 And i < 5 Then Continue Do
                If Avisa_Error Then
                    MsgBox(e.ToString & " en " & vbCr & Query, MsgBoxStyle.Critical, "AVISO IMPORTANTE")
                End If
            End Try

            Exit Do

        Loop

        Return Ds

    End Function

    ''' <summary>
    ''' Writes one DataRow to table Fic. Columns belonging to Fic are picked by name and split into
    ''' an insert list, a SET list and a key WHERE built from Clv.Tables(Fic). Alta_Modif_Solomodif
    ''' "A" inserts. "S" only updates. "" selects the row by key and updates it, or inserts it when
    ''' it is missing. "M" does the same but skips the insert when the row is missing. Ha_grabado
    ''' reports the outcome, and tables listed in Fics_Ram are reloaded afterwards.
    ''' </summary>
    Public Sub Access_Graba(ByVal Fic As String,
                                     ByVal Campos As DataRow,
                                     ByVal Alta_Modif_Solomodif As String,
                                     ByVal ConnStr As String,
                                     Optional ByRef Ha_grabado As Boolean = False,
                                     Optional ByRef Datos_Ant As Object = "",
                                     Optional ByVal Modificados As String = "",
                                     Optional ByVal Fic_Logicos As String = "")

        Dim Conexion As New OleDbConnection
        Dim ComandOledb As New OleDbCommand
        Dim Ds As New DataSet
        Dim Col As DataColumn
        Dim Dato As String
        Dim Cadena_Campos As String
        Dim Cadena_Valores As String
        Dim Cadena_Modificados As String = ""
        Dim Cadena_Where As String
        Dim TxtComa As String
        Dim TxtCom As String = Chr(34)
        Dim L() As String
        Dim Valida_Col As Boolean
        Dim Hay_que_grabar As Boolean
        Dim Sentencia As String
        Dim Modificar As Boolean
        Dim Len_Fic, i, j As Short
        Dim Estaba_Abierta As Boolean
        Dim n_campos As Short = 0

        ' "*" means all columns, the same as an empty list.
        If Modificados = "*" Then Modificados = ""

        Ha_grabado = False

        Cadena_Campos = ""
        Cadena_Valores = ""
        Cadena_Modificados = ""
        Cadena_Where = ""
        Len_Fic = Len(Fic)
        For Each Col In Campos.Table.Columns
            Valida_Col = False
            ' A column belongs to Fic when its name is longer than Fic and ends with it. Example:
            ' Fic "CLI" accepts NOMCLI (last 3 characters "CLI") but not a column named just CLI.
            ' Only the column name is upper-cased, so Fic must already be upper case.
            If Len(Col.ColumnName) > Len_Fic Then
                If UCase(Mid(Col.ColumnName, Len(Col.ColumnName) - Len_Fic + 1, Len_Fic)) = Fic Then
                    Valida_Col = True
                End If
            End If
            If Not Valida_Col Then
                ' For these three tables the name may appear anywhere in the column name.
                If Fic = "PRE" Or Fic = "INM" Or Fic = "HINM" Then
                    If InStr(UCase(Col.ColumnName), Fic) > 0 Then
                        Valida_Col = True
                    End If
                End If
            End If
            If Not Valida_Col Then
                ' For names starting with FAU, characters 4 to 6 of Fic are searched in the column
                ' name. Example: Fic "FAUXYZ" accepts any column containing "XYZ".
                If Mid(Fic, 1, 3) = "FAU" Then
                    If InStr(UCase(Col.ColumnName), Mid(Fic, 4, 3)) > 0 Then
                        Valida_Col = True
                    End If
                End If
            End If

            ' A DBNull column is skipped completely, even a key column, so it takes part in
            ' neither the values nor the WHERE.
            If Campos(Col) IsNot DBNull.Value And Valida_Col Then

                Hay_que_grabar = True
                ' These defaults are written back into the caller's row. An empty string becomes "
                ' ", and an empty non-date, non-binary value becomes 0. Empty dates and every
                ' byte-array column are left out of the write.
                Select Case Col.DataType.ToString
                    Case "System.String"
                        If Cadena(Campos(Col)) = "" Then
                            Campos(Col) = " "
                        End If
                    Case "System.DateTime"
                        If Nada(Campos(Col), False) Then Hay_que_grabar = False
                    Case "System.Byte[]"
                        Hay_que_grabar = False
                    Case Else
                        If Nada(Campos(Col), False) Then
                            Campos(Col) = 0
                        End If
                End Select

                ' With Glo_Tallas on Access and more than 125 columns in the row's table, any
                ' column whose name contains 16, 17, 18, 19 or 20 is not written.
                If Glo_Tallas And Not SqlServer Then
                    If Campos.Table.Columns.Count > 125 Then
                        If InStr(Col.ColumnName, "16") > 0 Or InStr(Col.ColumnName, "17") > 0 Or InStr(Col.ColumnName, "18") > 0 _
                        Or InStr(Col.ColumnName, "19") > 0 Or InStr(Col.ColumnName, "20") > 0 Then
                            Hay_que_grabar = False
                        End If
                    End If
                End If

                ' The filter matches by substring. Modificados "NOMCLI,TELCLI" keeps TELCLI, and
                ' would also keep a column named just CLI.
                If Modificados <> "" Then
                    If InStr(UCase(Modificados), UCase(Col.ColumnName)) = 0 Then
                        Hay_que_grabar = False
                    End If
                End If

                If Hay_que_grabar Then
                    n_campos = n_campos + 1
                    Cadena_Valores = Cadena_Valores & Dato_Col(Col, Campos, True, False) & ","
                    Cadena_Campos = Cadena_Campos & Col.ColumnName & ","
                End If

                ' A key column always goes into the WHERE, while a written non-key column goes
                ' into the SET list. A key column can also appear in the insert list.
                If Clv.Tables(Fic).Columns.IndexOf(Col.ColumnName) <> -1 Then
                    If Col.DataType.ToString = "System.String" Then
                        Cadena_Where = Cadena_Where & " AND " & Col.ColumnName & " = " & Dato_Col(Col, Campos, False, False)
                    ElseIf Col.DataType.ToString = "System.DateTime" Then
                        Cadena_Where &= Construct(Dato_Col(Col, Campos, False, False), Col.ColumnName, "F", False)
                    Else
                        Cadena_Where = Cadena_Where & " AND " & Col.ColumnName & " = " & Dato_Col(Col, Campos, False, False)
                    End If
                Else
                    If Hay_que_grabar Then
                        Cadena_Modificados = Cadena_Modificados & Col.ColumnName & " = " & Dato_Col(Col, Campos, False, False) & ","
                    End If
                End If
            End If
            ' The loop stops once 126 columns have been added. Columns after that point, keys
            ' included, are not considered.
            If n_campos > 125 Then Exit For
        Next

        ' Each list was built with a trailing comma, which is removed here.
        If Len(Cadena_Campos) > 0 Then Cadena_Campos = Mid(Cadena_Campos, 1, Len(Cadena_Campos) - 1)
        If Len(Cadena_Valores) > 0 Then Cadena_Valores = Mid(Cadena_Valores, 1, Len(Cadena_Valores) - 1)
        If Len(Cadena_Modificados) > 0 Then Cadena_Modificados = Mid(Cadena_Modificados, 1, Len(Cadena_Modificados) - 1)
        Cadena_Where = Quita_and(Cadena_Where)

        ' Without a key condition nothing is written, because neither the existence check nor an
        ' update could target a row.
        If Nada(Cadena_Where, False) Then
            Ha_grabado = False
            Exit Sub
        End If

        ' A computed pending column set to 0 is dropped from the SET list. Only a non-first entry
        ' (one preceded by a comma) matches.
        Cadena_Modificados = Replace(Cadena_Modificados, ",PENDCPR = 0", "")
        Cadena_Modificados = Replace(Cadena_Modificados, ",PENDCAR = 0", "")

        ' An update that has nothing to change is counted as written.
        If (Alta_Modif_Solomodif = "M" Or Alta_Modif_Solomodif = "S") And Nada(Cadena_Modificados, False) Then
            Ha_grabado = True
            Exit Sub
        End If
        If Glo_Diseño Then
            If InStr(ConnStr, "CONFIG.MDB") > 0 Then
                If Conexion_Siempre_Config Then
                    Conexion_Abre(True)
                    ConnStr = ""
                Else
                    Conexion_Config(ConnStr)
                End If
            End If
        End If

        ' When a private connection is opened, it also replaces the shared connection and sets
        ' Usa_Conexion. Nested calls then reuse it until it is closed at the end of this method.
        If Usa_Conexion And ConnStr = "" Then
            Conexion = Datos_Access.Conexion
            Estaba_Abierta = True
        Else
            Conexion.ConnectionString = ConnStr
            Estaba_Abierta = False
            Conexion.Open()
            Datos_Access.Conexion = Conexion
            Usa_Conexion = True
        End If

        ' The list from Get_Campos is read from index 1 in pairs, and each pair renames part of
        ' Fic. This happens after column selection, so column matching uses the original name
        ' while the SQL uses the replaced one.
        If Fic_Logicos <> "" Then
            L = Get_Campos(Fic_Logicos)
            For i = 1 To UBound(L) Step 2
                Fic = Replace(Fic, L(i), L(i + 1))
            Next
        End If

        Dim Cs_Dr As String

        If Alta_Modif_Solomodif <> "S" Then
            If Alta_Modif_Solomodif = "A" Then
                Modificar = True
            Else
                ' The existence check reads back only the columns about to be written, filtered by
                ' the key. Its copy is handed to the caller through Datos_Ant.
                Cs_Dr = "SELECT " & Cadena_Campos & " FROM " & Fic & " WHERE " & Cadena_Where
                Ds = Sel(Cs_Dr, "", ConnStr, False, False, "", "", False)
                Datos_Ant = Ds.Copy

                If Ds.Tables(0).Rows.Count = 0 Then
                    Modificar = True
                End If
            End If
        Else
            Modificar = False
        End If

        If Modificar Then
            ' In mode "M" a missing row ends up here and nothing is inserted, so Ha_grabado stays
            ' False.
            If Alta_Modif_Solomodif = "A" Or Alta_Modif_Solomodif = "" Then

                ' The full column layout comes from Ds_Fic, which Carga_Row_Vacia loads when the
                ' table is not there yet.
                Ds = New DataSet
                If Ds_Fic.Tables.IndexOf(Fic) = -1 Then
                    Carga_Row_Vacia(Fic)
                End If
                Ds.Tables.Add(Ds_Fic.Tables(Fic).Clone)

                ' Table columns that are absent from the row, or left out by Modificados, get
                ' defaults so the INSERT covers the whole table: strings get a quoted space and
                ' numbers get 0. Dato is fixed to a quoted space, so date columns always take
                ' Continue For and are omitted, and byte arrays add nothing. The InStr test
                ' against Cadena_Campos works on substrings.
                For Each Col In Ds.Tables(0).Columns
                    If Campos.Table.Columns.IndexOf(Col.ColumnName) = -1 Or (Modificados <> "" And InStr(Cadena_Campos, Col.ColumnName) = 0) Then
                        Dato = Chr(34) & " " & Chr(34)
                        TxtComa = "0"
                        Select Case (Col.DataType.ToString)
                            Case "System.String"
                                Cadena_Campos = Cadena_Campos & "," & Col.ColumnName
                                Cadena_Valores = Cadena_Valores & "," & Dato
                                Continue For
                            Case "System.DateTime"
                                If Nada(Dato, False) Or Dato = Chr(34) & " " & Chr(34) Then
                                    Continue For
                                Else
                                    Cadena_Campos = Cadena_Campos & "," & Col.ColumnName
                                    Cadena_Valores = Cadena_Valores & "," & Dato
                                    Continue For
                                End If
                            Case "System.Byte[]"
                            Case Else
                                Cadena_Campos = Cadena_Campos & "," & Col.ColumnName
                                Cadena_Valores = Cadena_Valores & "," & TxtComa
                        End Select
                    End If
                Next Col
                Sentencia = "INSERT INTO " & Fic & " (" & Cadena_Campos & ") VALUES(" & Cadena_Valores & ")"

                Depura("AccesoDatos: " & Sentencia, False)
                j = 0
                ' Ha_grabado is set before each attempt and cleared on failure. A timeout ("tiempo
                ' de espera") is retried while fewer than 5 failures have occurred, and any other
                ' error ends the loop.
                Do
                    Try
                        Ha_grabado = True
                        ComandOledb = New OleDbCommand(Sentencia, Conexion)
                        ComandOledb.ExecuteNonQuery()
                    Catch ex2 As Exception
                        Ha_grabado = False
                        j = j + 1
                        If InStr(ex2.ToString, "tiempo de espera") > 0 And j < 5 Then Continue Do
                        ' A "demasiado peque" error is always reported. Other errors are reported
                        ' only when Avisa_Error is on together with a development flag.
                        If InStr(ex2.ToString, "demasiado peque") > 0 Then
                            MsgBox("AVISO IMPORTANTE : ERROR en la instrucción : " & vbCr & Sentencia & vbCr & ex2.ToString)
                        ElseIf Avisa_Error And (Glo_Desarrollo Or Glo_DesarrolloBraletro) Then
                            MsgBox("DESARROLLO AVISO : ERROR en la instrucción : " & vbCr & Sentencia & vbCr & ex2.ToString & vbCr & "Posible duplicado, datos erróneos, nombres de campo equivocados, etc.")
                        End If
                    End Try
                    Exit Do
                Loop
            End If
        Else
            If Alta_Modif_Solomodif = "A" Then
                Ha_grabado = False
            Else
                ' The update runs once, with no retry, and every failure is shown to the user.
                Sentencia = "UPDATE " & Fic & " SET " & Cadena_Modificados & " WHERE " & Cadena_Where
                Depura("AccesoDatos: " & Sentencia, False)
                ComandOledb = New OleDbCommand(Sentencia, Conexion)
                Try
                    Ha_grabado = True
                    ComandOledb.ExecuteNonQuery()
                Catch ex2 As Exception
                    Ha_grabado = False
                    MsgBox(Sentencia & vbCrLf & ex2.ToString)
                End Try
            End If
        End If

        ' Fics_Ram is tested by substring, and a match reloads the in-memory copy of Fic.
        If InStr(Fics_Ram, Fic) > 0 Then
            Carga_Ram(Fic, "*")
        End If

        ' When this call opened the connection, it closes it (the shared field and the local point
        ' to the same object) and rebuilds the shared one from Genera_Cnn("", "") through Conecta.
        If Not Estaba_Abierta Then
            Datos_Access.Conexion.Close()
            Conexion.Close()
            Conecta(Genera_Cnn("", ""))
        End If

        If Conexion_Siempre_Config Then
            Conexion_Cierra(True)
        End If

    End Sub

    ''' <summary>
    ''' Indexes the words of Nom, Rzs and Tel in PPL under a numeric code. Text is split at the
    ''' characters Separa accepts. Words shorter than 2 characters are ignored, and longer ones are
    ''' cut to 15. Each word is deleted and then re-inserted, so repeating a call does not duplicate
    ''' pairs.
    ''' </summary>
    Public Sub Crea_Ppl(ByVal Codigo As String,
                        ByVal Nom As String,
                        ByVal Rzs As String,
                        ByVal Tel As String,
                        ByVal ConnStr As String)

        Dim ComandOledb As OleDbCommand
        Dim Dato As String = ""
        Dim Palabra As String
        Dim i, j, Letra As Short
        Dim Cenp As String
        Dim Pas_Ppl As Boolean
        Dim Num_Codigo As Long

        If SqlServer Then
            Exit Sub
        End If

        ' A non-numeric code ends the call. Example: "0042" is parsed and rewritten as "42", so
        ' the SQL always carries a plain integer.
        If Not Long.TryParse(Codigo, NumberStyles.Integer, CultureInfo.InvariantCulture, Num_Codigo) Then Exit Sub
        Codigo = Num_Codigo.ToString(CultureInfo.InvariantCulture)

        i = 1
        Do
            If i = 1 Then Dato = Nom
            If i = 2 Then Dato = Rzs
            If i = 3 Then Dato = Tel
            Pas_Ppl = True
            If Nada(Dato, False) Then Pas_Ppl = False
            ' Rzs is not indexed again when it equals Nom.
            If i = 2 And Nom = Rzs Then Pas_Ppl = False

            If Pas_Ppl Then

                Palabra = ""
                ' Separa treats both the single and double quote as separators, so Palabra never
                ' contains a quote when it is placed inside the SQL literal.
                For Letra = 1 To Len(Dato)
                    If (Separa(Mid(Dato, Letra, 1))) Then
                        If Not Nada(Palabra, False) And Len(Palabra) >= 2 Then
                            If Len(Palabra) > 15 Then Palabra = Mid(Palabra, 1, 15)
                            Sql("DELETE FROM PPL WHERE PPLPPL = '" & Palabra & "' AND PROPPL = " & Codigo, ConnStr, False, True)
                            Sql("INSERT INTO PPL (PPLPPL,PROPPL) VALUES ('" & Palabra & "'," & Codigo & ")", ConnStr, False, True)
                        End If
                        Palabra = ""
                    Else
                        Palabra = Palabra & Mid(Dato, Letra, 1)
                    End If
                Next

                ' Flushes the last word, which has no separator after it.
                If Not Nada(Palabra, False) And Len(Palabra) >= 2 Then
                    If Len(Palabra) > 15 Then Palabra = Mid(Palabra, 1, 15)
                    Sql("DELETE FROM PPL WHERE PPLPPL = '" & Palabra & "' AND PROPPL = " & Codigo, ConnStr, False, True)
                    Sql("INSERT INTO PPL (PPLPPL,PROPPL) VALUES ('" & Palabra & "'," & Codigo & ")", ConnStr, False, True)
                    Palabra = ""
                End If

            End If

            i = i + 1
        Loop Until i > 3

    End Sub

    ''' <summary>
    ''' Same word indexing into PAL for an article code, which is embedded as a quoted string.
    ''' </summary>
    Public Sub Crea_Pal(ByVal Codigo As String,
                        ByVal Des As String,
                        ByVal Te1 As String,
                        ByVal Te2 As String,
                        ByVal Pro As String,
                        ByVal ConnStr As String)

        Dim ComandOledb As OleDbCommand
        Dim Dato As String = ""
        Dim Palabra As String
        Dim i, j, Letra As Short
        Dim Cenp As String

        If SqlServer Then Exit Sub

        ' A code containing a single quote ends the call, because the code is embedded between
        ' single quotes.
        If InStr(Codigo, Chr(39)) > 0 Then Exit Sub

        ' Pro is cleared before the loop, so the fourth pass finds empty data and adds no words.
        Pro = ""
        i = 1
        Do
            If i = 1 Then Dato = Des
            If i = 2 Then Dato = Te1
            If i = 3 Then Dato = Te2
            If i = 4 Then Dato = Pro
            If Not Nada(Dato, False) Then
                Palabra = ""
                For Letra = 1 To Len(Dato)
                    If (Separa(Mid(Dato, Letra, 1))) Then
                        If Not Nada(Palabra, False) And Len(Palabra) >= 2 Then
                            If Len(Palabra) > 15 Then Palabra = Mid(Palabra, 1, 15)
                            Sql("DELETE FROM PAL WHERE PALPAL = '" & Palabra & "' AND ARTPAL = '" & Codigo & "'", ConnStr, False, True)
                            Sql("INSERT INTO PAL (PALPAL,ARTPAL) VALUES ('" & Palabra & "','" & Codigo & "')", ConnStr, False, True)
                        End If
                        Palabra = ""
                    Else
                        Palabra = Palabra & Mid(Dato, Letra, 1)
                    End If
                Next

                If Not Nada(Palabra, False) And Len(Palabra) >= 2 Then
                    If Len(Palabra) > 15 Then Palabra = Mid(Palabra, 1, 15)
                    Sql("DELETE FROM PAL WHERE PALPAL = '" & Palabra & "' AND ARTPAL = '" & Codigo & "'", ConnStr, False, True)
                    Sql("INSERT INTO PAL (PALPAL,ARTPAL) VALUES ('" & Palabra & "','" & Codigo & "')", ConnStr, False, True)
                    Palabra = ""
                End If
            End If
            i = i + 1
        Loop Until i > 4

    End Sub

    ''' <summary>
    ''' Same word indexing into PCL, keyed by a numeric client code that is parsed and normalized as
    ''' in Crea_Ppl.
    ''' </summary>
    Public Sub Crea_Pcl(ByVal Codigo As String,
                        ByVal Nom As String,
                        ByVal Rzs As String,
                        ByVal Tel As String,
                        ByVal ConnStr As String)

        Dim Dato As String = ""
        Dim Palabra As String
        Dim i, j, Letra As Integer
        Dim Cenp As String
        Dim Pas_Pcl As Boolean
        Dim Num_Codigo As Long

        If SqlServer Then
            Exit Sub
        End If

        If Not Long.TryParse(Codigo, NumberStyles.Integer, CultureInfo.InvariantCulture, Num_Codigo) Then Exit Sub
        Codigo = Num_Codigo.ToString(CultureInfo.InvariantCulture)

        i = 1
        Do
            If i = 1 Then Dato = Nom
            If i = 2 Then Dato = Rzs
            If i = 3 Then Dato = Tel
            Pas_Pcl = True
            If Nada(Dato, False) Then Pas_Pcl = False
            If i = 2 And Nom = Rzs Then Pas_Pcl = False
            If Pas_Pcl Then
                Palabra = ""
                For Letra = 1 To Len(Dato)
                    If (Separa(Mid(Dato, Letra, 1))) Then
                        If Not Nada(Palabra, False) And Len(Palabra) >= 2 Then
                            If Len(Palabra) > 15 Then Palabra = Mid(Palabra, 1, 15)
                            Sql("DELETE FROM PCL WHERE PCLPCL = '" & Palabra & "' AND CLIPCL = " & Codigo, ConnStr, False, True)
                            Sql("INSERT INTO PCL (PCLPCL,CLIPCL) VALUES ('" & Palabra & "'," & Codigo & ")", ConnStr, False, True)
                        End If
                        Palabra = ""
                    Else
                        Palabra = Palabra & Mid(Dato, Letra, 1)
                    End If
                Next

                If Not Nada(Palabra, False) And Len(Palabra) >= 2 Then
                    If Len(Palabra) > 15 Then Palabra = Mid(Palabra, 1, 15)
                    Sql("DELETE FROM PCL WHERE PCLPCL = '" & Palabra & "' AND CLIPCL = " & Codigo, ConnStr, False, True)
                    Sql("INSERT INTO PCL (PCLPCL,CLIPCL) VALUES ('" & Palabra & "'," & Codigo & ")", ConnStr, False, True)
                    Palabra = ""
                End If
            End If
            i = i + 1
        Loop Until i > 3

    End Sub

    ''' <summary>
    ''' Executes a statement that returns no rows. Ok starts True and is cleared on failure.
    ''' Timeouts are retried while fewer than 5 failures have occurred. A connection that was
    ''' switched to config or opened privately is closed at the end.
    ''' </summary>
    Public Sub Access_Sql(ByVal Sentencia As String,
                          ByVal ConnStr As String,
                          Optional ByRef Ok As Boolean = False)

        Dim Conexion As New OleDbConnection
        Dim ComandOledb As New OleDbCommand
        Dim EstavaConectado As Boolean
        Dim i As Short

        ' Statements starting "UPDATE VI_C" are skipped, and Ok keeps the caller's value.
        If InStr(Sentencia, "UPDATE VI_C") > 0 Then
            Exit Sub
        End If

        If Glo_Diseño Then
            If Not Config_Sql Then
                If InStr(ConnStr, "CONFIG.MDB") > 0 Then
                    If Conexion_Siempre_Config Then
                        Conexion_Abre(True)
                        ConnStr = ""
                    Else
                        Conexion_Config(ConnStr)
                    End If
                End If
            End If
        End If

        ' Here the flag means a private connection was opened by this call, unlike in Access_Sel,
        ' where it records prior use of the shared one.
        EstavaConectado = False

        Ok = True

        If Usa_Conexion And ConnStr = "" Then
            Conexion = Datos_Access.Conexion
        Else
            Conexion = New OleDbConnection(ConnStr)
            Conexion.Open()
            EstavaConectado = True
        End If

        If SqlServer Then
            ' For SqlServer, double-quoted literals become single-quoted.
            Sentencia = Replace(Sentencia, Chr(34), "'")
        End If

        Depura("AccesoDatos: " & Sentencia, False)
        ComandOledb = New OleDbCommand(Sentencia, Conexion)

        If Usa_Conexion = False Then
            If Conexion.State = ConnectionState.Closed Then
                Conexion.Open()
            End If
        End If

        i = 0
        Do
            Try
                ComandOledb.ExecuteNonQuery()
            Catch ex2 As Exception
                i = i + 1
                If InStr(ex2.ToString, "tiempo de espera") > 0 And i < 5 Then Continue Do
                Ok = False
                ' On Access, failures of CFGLIS statements are not reported, though Ok still turns
                ' False.
                If Not SqlServer And InStr(Sentencia, "CFGLIS") > 0 Then
                Else
                    MsgBox("(" & Glo_Catalogo & ") AVISO: La instrucción " & vbCr & Sentencia & vbCr & "no se realizó correctamente en " & i & " intentos " & vbCr & ex2.ToString)
                End If
            End Try
            Exit Do
        Loop

        ' A config-mode setting closes the shared connection, even if it was already open before
        ' this call.
        If Conexion_Siempre_Config Then
            Conexion_Cierra(True)
        Else
            If (Usa_Conexion = False) Or EstavaConectado Then
                Conexion.Close()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Returns the first column of the first row as a string. The result is "" when there is no
    ''' row, when the value is DBNull, or when the shared-connection path fails. Some SQL Server
    ''' function calls are replaced by constant selects before running.
    ''' </summary>
    Public Function Access_Sql_Sel_Dr(ByVal Query As String,
                                  ByVal ConnStr As String) As String

        Dim Dr As OleDbDataReader = Nothing
        Dim Retorno As String
        Dim Vcoma As String

        Retorno = ""

        If InStr(Query, "DBO.FN_EMAIL") > 0 Then
            Query = "SELECT 0"
        End If

        If InStr(Query, "DBO.FN_ULT_EJER_APERTUR") > 0 Then
            Query = "SELECT 9999"
        End If

        If InStr(Query, "VI_SALDO_COSTE") > 0 Then
            Query = "SELECT 0"
        End If

        ' Both replacements act on the whole query. Example: "SUM(ISNULL(PREMEDFC,0))" becomes
        ' "SUM(PREMEDFC,0))" and then "SUM(PREMEDFC)". Any other ",0))" in the query is also
        ' shortened.
        If InStr(Query, "ISNULL(PREMED") > 0 Then
            Query = Replace(Query, "ISNULL(PREMED", "PREMED")
            Query = Replace(Query, ",0))", ")")
        End If

        Query = Replace(Query, "SUM(ISNULL(PREMEDFC,0))", "SUM(PREMEDFC)")
        Query = Replace(Query, "SUM(ISNULL(PREMEDFP,0))", "SUM(PREMEDFP)")
        Query = Replace(Query, "ISNULL(LOCARA,'')", "LOCARA")
        Query = Replace(Query, "ISNULL(INVART,'S')", "INVART")
        Query = Replace(Query, "ISNULL(ASIACOB,0)", "ASIACOB")

        ' An explicit string goes to Sql_Sel_Dr_CnnStr. Otherwise the shared connection is used
        ' without opening it, so it must already be open.
        If ConnStr <> "" Then
            Access_Sql_Sel_Dr = Sql_Sel_Dr_CnnStr(Query, ConnStr)
        Else
            Query = Replace(Query, Chr(34), Chr(39))

            If Haz_Susti_Tablas Then
                Query = Sustituye_Tablas(Query)
            End If

            Dim COmandOledb As New OleDbCommand(Query, Conexion)

            Try
                ' SingleRow asks the provider for one row only. The assignment below converts the
                ' value to String implicitly.
                Dr = COmandOledb.ExecuteReader(CommandBehavior.SingleRow)
                If Dr.Read Then
                    If Dr(0) IsNot DBNull.Value Then
                        Retorno = Dr(0)
                    End If
                End If
                Dr.Close()
            Catch ex2 As Exception
                MsgBox(ex2.ToString & vbCrLf & Query)
            End Try
            Access_Sql_Sel_Dr = Retorno

        End If

    End Function

    ''' <summary>
    ''' Deletes the rows matching the key columns (those named in Claves) of Campos. Conditions from
    ''' every row are joined with AND into one WHERE. String keys are bound as positional
    ''' parameters, while other keys are inlined, with DBNull inlined as 0. No Try surrounds the
    ''' execution, so an error propagates and Ha_Borrado stays False.
    ''' </summary>
    Public Sub Access_Borra(ByVal Fic As String,
                                     ByVal Campos As DataTable,
                                     ByVal Claves As DataTable,
                                     ByVal ConnStr As String,
                                     ByRef Ha_Borrado As Boolean,
                                     ByVal Fic_Logicos As String)

        Dim Col As DataColumn
        Dim Dr As DataRow
        Dim Conexion As New OleDbConnection
        Dim ComandOledb As New OleDbCommand
        Dim Clausula_Where As String = ""
        Dim Sentencia, L() As String
        Dim i As Short
        Dim Valores(-1) As Object

        Ha_Borrado = False

        For Each Dr In Campos.Rows
            For Each Col In Campos.Columns
                If Claves.Columns.IndexOf(Col.ColumnName) <> -1 Then

                    If Col.DataType.ToString = "System.String" Then
                        ' Each placeholder number is the new value count. Example: the first
                        ' string key makes UBound 0 and gives "@P1". A DBNull string becomes ""
                        ' through the concatenation.
                        Añade_Valor(Valores, Dr(Col) & "") : Clausula_Where = Clausula_Where & " AND " & Col.ColumnName & " = @P" & (UBound(Valores) + 1)
                    Else
                        If Dr(Col) Is DBNull.Value Then
                            Clausula_Where = Clausula_Where & " AND " & Col.ColumnName & " = " & 0
                        Else
                            Clausula_Where = Clausula_Where & " AND " & Col.ColumnName & " = " & Dr(Col)
                        End If
                    End If
                End If
            Next
        Next

        Clausula_Where = Quita_and(Clausula_Where)

        If Fic_Logicos <> "" Then
            L = Get_Campos(Fic_Logicos)
            For i = 1 To UBound(L) Step 2
                Fic = Replace(Fic, L(i), L(i + 1))
            Next
        End If

        If Glo_Diseño Then
            If InStr(ConnStr, "CONFIG.MDB") > 0 Then
                If Conexion_Siempre_Config Then
                    Conexion_Abre(True)
                    ConnStr = ""
                Else
                    Conexion_Config(ConnStr)
                End If
            End If
        End If

        ' Usa_Conexion alone decides here, so a given ConnStr is ignored while the shared
        ' connection is in use.
        If Usa_Conexion Then
            Conexion = Datos_Access.Conexion
        Else
            Conexion = New OleDbConnection(ConnStr)
        End If

        Sentencia = "DELETE FROM " & Fic & " WHERE " & Clausula_Where
        If SqlServer Then
            Sentencia = Replace(Sentencia, Chr(34), "'")
        End If
        Depura("BORRADO : " & Sentencia, False)
        ComandOledb = New OleDbCommand(Sentencia, Conexion)
        ' Jet takes the parameters by their order.
        For i = 0 To UBound(Valores)
            ComandOledb.Parameters.AddWithValue("@P" & (i + 1), Valores(i))
        Next

        If Usa_Conexion = False Then
            Conexion.Open()
        End If

        ComandOledb.ExecuteNonQuery()
        Ha_Borrado = True

        If InStr(Fics_Ram, Fic) > 0 Then
            Carga_Ram(Fic, "*")
        End If

        If Conexion_Siempre_Config Then
            Conexion_Cierra(True)
        Else
            If Usa_Conexion = False Then
                Conexion.Close()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Inserts one row from field and value lists that the caller has already formatted as SQL
    ''' text. Errors are shown in a message and not raised. The private connection, when used, is
    ''' closed afterwards.
    ''' </summary>
    Public Sub Access_Ins(ByVal Fic As String, ByVal Lista_Campos As String, ByVal Lista_Valores As String, ByVal ConnStr As String)

        Dim Conexion As New OleDbConnection
        Dim ComandOledb As New OleDbCommand
        Dim Ds As New DataSet
        Dim Sentencia As String

        If ConnStr = "" Then ConnStr = StdConn

        If Glo_Diseño Then
            If InStr(ConnStr, "CONFIG.MDB") > 0 Then
                If Conexion_Siempre_Config Then
                    Conexion_Abre(True)
                    ConnStr = ""
                Else
                    Conexion_Config(ConnStr)
                End If
            End If
        End If

        If Usa_Conexion Then
            Conexion = Datos_Access.Conexion
        Else
            Conexion.ConnectionString = ConnStr
        End If

        Sentencia = "INSERT INTO " & Fic & " (" & Lista_Campos & ") VALUES(" & Lista_Valores & ")"
        Depura("AccesoDatos: " & Sentencia, False)
        ComandOledb = New OleDbCommand(Sentencia, Conexion)

        If Usa_Conexion = False Then
            Conexion.Open()
        End If

        Try
            ComandOledb.ExecuteNonQuery()
        Catch ex2 As Exception
            MsgBox(ex2.ToString & " en " & vbCr & Sentencia, MsgBoxStyle.Critical, "AVISO IMPORTANTE")
        End Try

        If Conexion_Siempre_Config Then
            Conexion_Cierra(True)
        Else
            If Usa_Conexion = False Then
                Conexion.Close()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Returns the provider's primary-key schema rows, one per key column, for every table of the
    ''' database built from Datos. Nothing as restrictions means no filter.
    ''' </summary>
    Public Function Get_Tablas(ByVal Datos As String) As DataTable

        Dim DtEsquema As DataTable
        Dim Restrictions() As String = Nothing
        Dim ConnStr As String
        Dim Conexion As OleDbConnection

        ConnStr = Genera_Cnn(Datos, "")
        Conexion = New OleDbConnection

        Conexion.ConnectionString = ConnStr
        Conexion.Open()
        DtEsquema = Conexion.GetOleDbSchemaTable(OleDbSchemaGuid.Primary_Keys, Restrictions)
        Conexion.Close()

        Return (DtEsquema)

    End Function

    ''' <summary>
    ''' Loads the stored version into MiVersion from table VERSION. If the read fails, it creates
    ''' the table and a unique index, stores "7.000" and sets No_existia. Otherwise it deletes
    ''' VERSION7.DAT if present. No_existia is never cleared, so the caller's value stays when the
    ''' table exists.
    ''' </summary>
    Public Sub Open_Version_Access(ByRef No_existia As Boolean)

        Dim Conexion As New OleDbConnection
        Dim Da As New OleDbDataAdapter
        Dim Ds As New DataSet
        Dim ComandOledb As New OleDbCommand

        Conexion.ConnectionString = Genera_Cnn("", "")
        Da.SelectCommand = New OleDbCommand("SELECT * FROM VERSION", Conexion)
        Conexion.Open()
        ' Resume Next covers the fill and the else branch. An empty VERSION table therefore leaves
        ' MiVersion unchanged, because the failing Rows(0) access is skipped. The error branch
        ' restores normal handling, so its CREATE or INSERT failures raise.
        On Error Resume Next
        Da.Fill(Ds)
        If Err.Number <> 0 Then
            On Error GoTo 0
            Err.Clear()
            No_existia = True
            ComandOledb = New Data.OleDb.OleDbCommand
            ComandOledb = New OleDbCommand("CREATE TABLE VERSION ( VER CHAR(10) )", Conexion)
            ComandOledb.ExecuteNonQuery()
            ComandOledb = New OleDbCommand("CREATE UNIQUE INDEX I_VERSION ON VERSION ([VER])", Conexion)
            ComandOledb.ExecuteNonQuery()
            MiVersion = "7.000"
            ComandOledb = New OleDbCommand("INSERT INTO VERSION ( VER ) VALUES ( '" & Trim(MiVersion) & "')", Conexion)
            ComandOledb.ExecuteNonQuery()
        Else
            If Existe_fic(Glo_Path & "VERSION7.DAT", False) Then Kill(Glo_Path & "VERSION7.DAT")
            MiVersion = Trim(Ds.Tables(0).Rows(0).Item(0))
        End If

        On Error GoTo 0

        Conexion.Close()

    End Sub

    ''' <summary>
    ''' Reads a sheet or range through the Jet Excel 8.0 provider. Nombre is used as the table in
    ''' the select, and the rows land in table "XLData".
    ''' </summary>
    Public Function Excel(ByVal Fichero As String, ByVal Nombre As String) As DataSet
        Dim Str_Cnn As String
        Dim Conex As OleDbConnection
        Dim Cmm As OleDbCommand
        Dim Da As OleDbDataAdapter
        Dim Dataset As New DataSet
        Str_Cnn = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & Fichero & ";Extended Properties=Excel 8.0;"
        Conex = New OleDbConnection(Str_Cnn)
        Conex.Open()
        Cmm = New OleDbCommand("select * from " & Nombre, Conex)
        Da = New OleDbDataAdapter()
        Da.SelectCommand = Cmm
        Da.Fill(Dataset, "XLData")
        Conex.Close()
        Return Dataset
    End Function

    ''' <summary>
    ''' Lee una hoja de un libro de Excel (.xls, .xlsx) con el Excel del programa: la primera fila da los
    ''' nombres de las columnas (el punto pasa a #, una columna sin nombre es F1, F2...) y cada fila
    ''' siguiente es una fila de la tabla. Una columna sólo de números es numérica, sólo de fechas es de
    ''' fechas, y si no es de texto. Si la hoja pedida no existe se lee la primera (Existia_Hoja = False).
    ''' </summary>
    Public Function Excel_Ds(ByVal Fichero As String _
                            , Optional ByVal Hoja As String = "" _
                            , Optional ByRef Existia_Hoja As Boolean = True) As DataSet

        Dim Libro As Microsoft.Office.Interop.Excel.Workbook
        Dim Datos_Hoja As Microsoft.Office.Interop.Excel.Worksheet
        Dim Tabla As New DataTable("Table")
        Dim Fila As DataRow
        Dim Valor As Object
        Dim Tipo As Type
        Dim Nombre As String
        Dim F, C, Filas, Columnas As Integer

        Try
            ' Opens the workbook in a new Excel instance. If it cannot be opened, both messages
            ' are shown and Nothing is returned.
            Libro = New Microsoft.Office.Interop.Excel.Application().Workbooks.Open(Fichero)
        Catch ex As Exception
            MsgBox(ex.ToString)
            MsgBox("Se ha producido un error, " & vbCrLf & vbCrLf & "Es posible que el archivo esté abierto por otro programa o por Excel" & vbCrLf & vbCrLf & "Intente guardar el archivo como Libro de Excel 97-2003")
            Return Nothing
        End Try

        Datos_Hoja = Libro.Worksheets(1)
        ' Existia_Hoja starts True only when no sheet was requested. Sheet names are compared
        ' without case, and the last match wins.
        Existia_Hoja = (Hoja = "")
        For F = 1 To Libro.Worksheets.Count
            If UCase(Libro.Worksheets(F).Name) = UCase(Hoja) Then
                Datos_Hoja = Libro.Worksheets(F)
                Existia_Hoja = True
            End If
        Next

        Filas = Datos_Hoja.UsedRange.Rows.Count
        Columnas = Datos_Hoja.UsedRange.Columns.Count
        For C = 1 To Columnas
            Tipo = Nothing
            ' The first non-Nothing result below the header fixes the column type, and any later
            ' result of another type turns it into String. No values at all, or Boolean, also give
            ' String.
            For F = 2 To Filas
                Valor = Datos_Hoja.Cells(F, C)
                If Valor Is Nothing Then Continue For
                If Tipo Is Nothing Then Tipo = Valor.GetType()
                If Tipo IsNot Valor.GetType() Then Tipo = GetType(String)
            Next
            If Tipo Is Nothing OrElse Tipo Is GetType(Boolean) Then Tipo = GetType(String)
            ' Example: a second column headed "Importe" at C = 5 becomes "F5", and a header
            ' "Ref.Int" becomes "Ref#Int".
            Nombre = Replace(Cadena(Datos_Hoja.Cells(1, C)), ".", "#")
            If Nombre = "" Or Tabla.Columns.Contains(Nombre) Then Nombre = "F" & C
            Tabla.Columns.Add(Nombre, Tipo)
        Next
        For F = 2 To Filas
            Fila = Tabla.NewRow
            For C = 1 To Columnas
                Valor = Datos_Hoja.Cells(F, C)
                If Valor IsNot Nothing Then
                    ' String columns store CStr of the value. Other columns store it as it is, and
                    ' Nothing leaves the field DBNull.
                    If Tabla.Columns(C - 1).DataType Is GetType(String) Then Fila(C - 1) = CStr(Valor) Else Fila(C - 1) = Valor
                End If
            Next
            Tabla.Rows.Add(Fila)
        Next

        Excel_Ds = New DataSet
        Excel_Ds.Tables.Add(Tabla)
    End Function
    ''' <summary>
    ''' Loads a text file into a DataSet of string columns, splitting each line with the helper for
    ''' ";" or "," and with or without double-quote qualifiers. With "N", columns COL1..n are
    ''' created from the first line and that line is still added as data. With "S", the first line
    ''' supplies the column names and is not added as a row.
    ''' </summary>
    Public Function Csv_Ds(ByVal Fichero As String, ByVal Nombres_Columna_SN As String, ByVal Separador As String _
                                                  , ByVal Cualificador As String) As DataSet

        Dim Ds As New DataSet
        Dim Datos() As String = Nothing
        Dim Colum As DataColumn
        Dim Tabl As New DataTable
        Dim Drw As DataRow
        Dim Cadena As String
        Dim i As Short
        Dim Prim_vez As Boolean

        ' A missing file gives an empty DataSet with no tables.
        If Not Existe_fic(Fichero, False) Then
            Return (Ds)
        End If

        If Separador = "" Then
            MsgBox("Debe especificar un separador p.e. ; o ,")
            Return (Ds)
        End If

        Prim_vez = True

        Do
            Try
                ' The file number is fixed at 1. On failure the user may retry, and refusing
                ' returns Nothing.
                FileOpen(1, Fichero, OpenMode.Input)
                Exit Do
            Catch e As Exception
                MsgBox(e.ToString)
                If vbYes = MsgBox(Fichero & " no puede abrirse" & vbCrLf & "¿Desea reintentar?" & "", MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2) Then Continue Do
                Return Nothing
            End Try
        Loop

        Do While Not EOF(1)

            Cadena = LineInput(1)
            ' Parentheses are masked as #a# and #b# before splitting and restored in every field
            ' afterwards. A literal #a# in the file therefore comes back as "(".
            Cadena = Replace(Cadena, "(", "#a#")
            Cadena = Replace(Cadena, ")", "#b#")

            If Separador = ";" Then
                If Cualificador = Chr(34) Then
                    Datos = Get_Campos_PuntiComa_Cualificador(Cadena)
                Else
                    Datos = Get_Campos_PuntiComa(Cadena)
                End If
            End If

            If Separador = "," Then
                If Cualificador = Chr(34) Then
                    Datos = Get_Campos_Coma_Cualificador(Cadena)
                Else
                    Datos = Get_Campos_Coma(Cadena)
                End If
            End If

            If Nombres_Columna_SN = "N" And Prim_vez Then
                Prim_vez = False
                ' Fields are read from index 1, so COL1 holds Datos(1) and row position i - 1
                ' receives field i.
                For i = 1 To UBound(Datos)
                    Colum = New DataColumn
                    Colum.DataType = System.Type.GetType("System.String")
                    Colum.ColumnName = "COL" & i
                    Tabl.Columns.Add(Colum)
                Next i
                Ds.Tables.Add(Tabl)
            End If

            If Nombres_Columna_SN = "S" And Prim_vez Then
                Prim_vez = False
                For i = 1 To UBound(Datos)
                    Datos(i) = Replace(Datos(i), "#a#", "(")
                    Datos(i) = Replace(Datos(i), "#b#", ")")
                    Colum = New DataColumn
                    Colum.DataType = System.Type.GetType("System.String")
                    Colum.ColumnName = Datos(i)
                    Tabl.Columns.Add(Colum)
                Next i
                Ds.Tables.Add(Tabl)
            Else
                Drw = Ds.Tables(0).NewRow
                For i = 1 To UBound(Datos)
                    Datos(i) = Replace(Datos(i), "#a#", "(")
                    Datos(i) = Replace(Datos(i), "#b#", ")")
                    Drw(i - 1) = Datos(i)
                Next i
                Ds.Tables(0).Rows.Add(Drw)
            End If

        Loop

        FileClose(1)

        Return (Ds)

    End Function

    ''' <summary>
    ''' Stores a whole file as a binary parameter in CampoImagen for the rows matching Condicion. It
    ''' runs on the shared connection, which must already be open. The array is sized to the file
    ''' length, so one Read call fills it.
    ''' </summary>
    Public Sub Guarda_Imagen_Access(ByRef Werr As Boolean, ByVal Tabla As String, ByVal CamposClave As String _
                                         , ByVal CampoImagen As String, ByVal Condicion As String _
                                         , ByVal Fichero As String)

        Dim StrFic As String
        Dim TblCmd As OleDbCommand
        Dim FS As System.IO.FileStream
        Dim MyData() As Byte
        Dim NumBytes As Long
        Dim PrmBLOBData As OleDbParameter

        StrFic = Fichero
        TblCmd = New OleDbCommand("UPDATE " & Tabla & " SET " & CampoImagen & " = @BLOBData WHERE " & Condicion, Conexion)
        FS = New System.IO.FileStream(StrFic, System.IO.FileMode.Open, System.IO.FileAccess.Read)
        ReDim MyData(FS.Length - 1)
        NumBytes = FS.Read(MyData, 0, MyData.Length)
        FS.Close()
        PrmBLOBData = New OleDbParameter("@BLOBData", System.Data.OleDb.OleDbType.VarBinary, MyData.Length, ParameterDirection.Input, False, 0, 0, vbNullString, DataRowVersion.Current, MyData)
        TblCmd.Parameters.Add(PrmBLOBData)
        TblCmd.ExecuteNonQuery()
    End Sub

    ''' <summary>
    ''' Loads the image from the last row matching Condicion through the shared connection. A DBNull
    ''' image sets Werr. No rows leaves Imagen unchanged and Werr False. The MemoryStream stays
    ''' open, as Image.FromStream requires for the image's lifetime.
    ''' </summary>
    Public Sub Carga_Imagen_Access(ByRef Werr As Boolean, ByVal Tabla As String, ByVal CamposClave As String _
                                      , ByVal CampoImagen As String, ByVal Condicion As String _
                                      , ByRef Imagen As Image)

        Dim TblCmd As OleDbCommand
        Dim TblDa As OleDbDataAdapter
        Dim FS As System.IO.FileStream
        Dim MyData() As Byte
        Dim NumReg As Integer
        Dim MS As System.IO.MemoryStream
        Dim WDs As DataSet

        Werr = False
        TblCmd = New OleDbCommand("SELECT " & CamposClave & "," & CampoImagen & " FROM " & Tabla & " WHERE " & _
        Condicion, Conexion)
        TblDa = New OleDbDataAdapter(TblCmd)
        WDs = New DataSet
        TblDa.Fill(WDs, "BLOB")
        NumReg = WDs.Tables("BLOB").Rows.Count
        If NumReg > 0 Then
            If WDs.Tables("BLOB").Rows(NumReg - 1)(CampoImagen) Is DBNull.Value Then
                Werr = True
                Exit Sub
            End If
            MyData = WDs.Tables("BLOB").Rows(NumReg - 1)(CampoImagen)
            MS = New System.IO.MemoryStream(MyData)
            Imagen = Image.FromStream(MS)
        End If
    End Sub

    ''' <summary>
    ''' Returns True for the characters that end a word in Crea_Ppl, Crea_Pal and Crea_Pcl. Anything
    ''' else, letters and digits included, is part of a word.
    ''' </summary>
    Private Function Separa(ByVal car As String) As Boolean
        If car = " " Or _
           car = "(" Or _
           car = ")" Or _
           car = ";" Or _
           car = "," Or _
           car = "=" Or _
           car = ">" Or _
           car = "<" Or _
           car = "/" Or _
           car = "·" Or _
           car = "=" Or _
           car = "[" Or _
           car = "]" Or _
           car = "-" Or _
           car = "_" Or _
           car = "*" Or _
           car = "#" Or _
           car = "'" Or _
           car = Chr(34) Or _
           car = "." Then
            Separa = True
        Else
            Separa = False
        End If

    End Function
End Module
