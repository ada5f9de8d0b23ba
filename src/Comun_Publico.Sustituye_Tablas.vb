' Rewrites SQL text and handles small file and server-name chores. Sustituye_Tablas renames tables
' in a query using the name pairs in Susti_Tablas. Se_Sustituye_Tabla reports whether a name is
' one being renamed. Arregla_Sql adapts column type names to SQL Server or to the other engine.
' Traduce_Parametros expands "!" markers through Par and Dato_Especial. Susti_Tablas is shared
' state: position 1, 3, 5 and so on hold an original name and the next position its substitute, so
' it must be filled in pairs before the renaming functions run.
Partial Module Comun_Publico

    ''' <summary>
    ''' Read only by Se_Sustituye_Tabla; Sustituye_Tablas renames whatever this flag says.
    ''' </summary>
    Public Haz_Susti_Tablas As Boolean

    Public Function Sustituye_Tablas(ByVal Query As String) As String

        Dim t As Int16
        Dim SentenciaOriginal As String

        ' A query holding both these qualified columns is returned untouched.
        If InStr(Query, "ARA.ARTARA") > 0 And InStr(Query, "ART.CODART") > 0 Then
            Return Query
        End If

        ' The unrenamed text is kept so the alias check below looks at what the caller wrote.
        SentenciaOriginal = Query

        ' t has not been assigned yet, so this tests element 0 of Susti_Tablas.
        If InStr(Query, "CREATE VIEW " + Susti_Tablas(t)) = 0 Then
            ' Each step takes one pair; with an even UBound the last step reads t + 1 past the
            ' end, so pairs must be complete.
            For t = 1 To UBound(Susti_Tablas) Step 2
                ' A name is renamed only between the delimiters listed here, case-sensitively.
                ' "FROM ART WHERE" with pair ART/X becomes "FROM X WHERE", while "ARTICULO" stays.
                ' In ",ART,ART," only the first ART changes, because the shared comma is consumed
                ' by the first match.
                Query = Replace(Query, " " + Susti_Tablas(t) + vbCrLf, " " + Susti_Tablas(t + 1) + vbCrLf)
                Query = Replace(Query, " " + Susti_Tablas(t) + " ", " " + Susti_Tablas(t + 1) + " ")
                Query = Replace(Query, "," + Susti_Tablas(t) + " ", "," + Susti_Tablas(t + 1) + " ")
                Query = Replace(Query, "," + Susti_Tablas(t) + ",", "," + Susti_Tablas(t + 1) + ",")
                Query = Replace(Query, " " + Susti_Tablas(t) + ".", " " + Susti_Tablas(t + 1) + ".")
                Query = Replace(Query, " " + Susti_Tablas(t) + ",", " " + Susti_Tablas(t + 1) + ",")
                Query = Replace(Query, "(" + Susti_Tablas(t) + ".", "(" + Susti_Tablas(t + 1) + ".")
                Query = Replace(Query, "(" + Susti_Tablas(t) + " ", "(" + Susti_Tablas(t + 1) + " ")
                Query = Replace(Query, "*" + Susti_Tablas(t) + ".", "*" + Susti_Tablas(t + 1) + ".")
                Query = Replace(Query, "," + Susti_Tablas(t) + ".", "," + Susti_Tablas(t + 1) + ".")
                Query = Replace(Query, "= " + Susti_Tablas(t) + ".", "= " + Susti_Tablas(t + 1) + ".")
                Query = Replace(Query, "=" + Susti_Tablas(t) + ".", "=" + Susti_Tablas(t + 1) + ".")

                'Final AS [4MV]
                If InStr(SentenciaOriginal, "AS " + Susti_Tablas(t)) > 0 Then
                    ' If the caller aliased something with the original name, the alias keeps that
                    ' name even though the text before it was renamed.
                    Query = Replace(Query, "AS " + Susti_Tablas(t + 1), "AS " + Susti_Tablas(t))
                End If

                'delegaciones
                If InStr(Query, " DEL " + "CCH0.dbo.MAR") > 0 Then
                    ' These qualifier removals run after every pair, so a rename that produced "
                    ' DEL CCH0.dbo.MAR" ends as " DEL MAR".
                    Query = Replace(Query, " DEL CCH0.dbo.MAR", " DEL MAR")
                End If
                If InStr(Query, ",CCH0..CATART") > 0 Then
                    Query = Replace(Query, ",CCH0..CATART", ",CATART")
                End If
                If InStr(Query, ",ALREDES..CATART") > 0 Then
                    Query = Replace(Query, ",ALREDES..CATART", ",CATART")
                End If

                ' A query that is just a bare name matches none of the delimited patterns, so it
                ' is swapped whole here.
                If Query = Susti_Tablas(t) Then
                    Query = Susti_Tablas(t + 1)
                End If
                'fin
                If InStr(Query, "ARNALSQL..PRO. ") > 0 Then
                    Query = Replace(Query, "ARNALSQL..PRO. ", "PRO. ")
                End If

                If InStr(Query, ", CCH0..CATART,") > 0 Then
                    Query = Replace(Query, ", CCH0..CATART,", ", CATART,")
                End If
                If InStr(Query, ", ALREDES..CATART,") > 0 Then
                    Query = Replace(Query, ", ALREDES..CATART,", ", CATART,")
                End If

                Dim t2 As Integer
                ' Substitute names found after VALUES are turned back into the original names, so
                ' literal data is not renamed. This reverts any occurrence of the substitute text
                ' there. t2 is Integer, so a VALUES position beyond 32767 is held as well.
                t2 = InStr(Query, "INSERT INTO")
                If t2 > 0 Then
                    ' VALUES is searched from the start of the query, and only text from there on
                    ' is reverted; the column list stays renamed.
                    t2 = InStr(Query, "VALUES")
                    If t2 > 0 Then
                        If InStr(Mid(Query, t2, Len(Query)), Susti_Tablas(t + 1)) > 0 Then
                            Query = Mid(Query, 1, t2 - 1) + Replace(Mid(Query, t2, Len(Query)), Susti_Tablas(t + 1), Susti_Tablas(t))
                        End If
                    End If
                End If
            Next t
        End If

        Return Query
    End Function


    ''' <summary>
    ''' True only when the flag is set and Tabla equals an original name. The loop stops at UBound -
    ''' 1, so an unpaired last entry is not counted.
    ''' </summary>
    Public Function Se_Sustituye_Tabla(ByVal Tabla As String) As Boolean

        If Haz_Susti_Tablas = False Then
            Return False
        End If

        Dim t As Int16
        For t = 1 To UBound(Susti_Tablas) - 1 Step 2
            If Susti_Tablas(t) = Tabla Then Return True
        Next t

        Return False
    End Function

    Public Function Arregla_Sql(ByVal Txt As String) As String
        If SqlServer Then
            ' DATETIME goes to a temporary SMALLFECHA first, because the " DATE" step would
            ' otherwise turn it into SMALLDATETIMETIME.
            Txt = Replace(Txt, " DATETIME", " SMALLFECHA")
            Txt = Replace(Txt, " DATE", " SMALLDATETIME")
            Txt = Replace(Txt, " MEMO", " TEXT")
            ' A single sized "DECIMAL(" anywhere means no plain DECIMAL gets the default size.
            If InStr(Txt, "DECIMAL(") = 0 Then
                Txt = Replace(Txt, " DECIMAL", " DECIMAL(19,6)")
            End If
            Txt = Replace(Txt, " SMALLFECHA", " SMALLDATETIME")
            ' Undoes the " DATE" step on functions: " DATEDIFF(" had become " SMALLDATETIMEDIFF(".
            Txt = Replace(Txt, "SMALLDATETIMEDIFF", "DATEDIFF")
            Txt = Replace(Txt, "SMALLDATETIMEADD", "DATEADD")
            If Sql2005("") = False And
                Sql2008("") = False And
                Sql2012("") = False And
                Sql2014("") = False Then
                ' "(max)" sizes are dropped unless one of these version checks returns True.
                Txt = Replace(Txt, "(max)", "")
            End If
        Else
            Txt = Replace(Txt, " DECIMAL", " DOUBLE")
            Txt = Replace(Txt, "(19,6)", "")
            ' Also hits INTEGER and INTO, giving LONGEGER and LONGO, which the last two lines
            ' restore. TINYINT runs after, so it ends as INT, not LONG.
            Txt = Replace(Txt, " INT", " LONG")
            Txt = Replace(Txt, " VARCHAR", " CHAR")
            Txt = Replace(Txt, " TINYINT", " INT")
            Txt = Replace(Txt, " IMAGE", " OLEOBJECT")
        End If
        Txt = Replace(Txt, "LONGEGER", "INTEGER")
        Txt = Replace(Txt, " LONGO ", " INTO ")

        Return Txt
    End Function


    ''' <summary>
    ''' Text without "!" or "@" is returned as is. "@" alone starts the walk but every "@" is copied
    ''' unchanged. "!P-code" is replaced by Par(code). Any other "!name" ends at a character in
    ''' Signos and is replaced by the Dato_Especial result when Version comes back True, else kept
    ''' with its "!". For example "A !X;B" gives "A " + translation + ";B".
    ''' </summary>
    Public Function Traduce_Parametros(ByVal Tira As String) As String
        Dim a As Int16
        Dim Nombre_Constante As String
        Dim Tra As String
        Dim dtd As New DataGridTextBoxColumn
        Dim Version As Boolean
        Dim Traducir As Boolean

        Dim Signos As String
        Dim ult_a As String
        Dim CodCampo As Boolean
        Dim carac As String

        If InStr(Tira, "!") = 0 And InStr(Tira, "@") = 0 Then
            Return Tira
        Else
            Traduce_Parametros = ""
            Signos = "*/()""\' ;,:-+|"
            a = 0
            Traducir = False
            While a < Tira.Length
                a += 1
                carac = Mid(Tira, a, 1)
                'Funcion para variables
                If carac = "!" Then
                    Nombre_Constante = ""
                    CodCampo = False
                    ult_a = Mid(Tira, a, 3)
                    If ult_a = "!P-" Then
                        CodCampo = True
                        a = a + 2
                        Nombre_Constante = ""
                    Else
                        Nombre_Constante = "!"
                    End If
                    a = a + 1
                    'pasamos codigo de campo
                    If CodCampo Then
                        ' In a field code a "-" is kept unless followed by "@" or a digit, so
                        ' "!P-A-B+1" yields code "A-B".
                        While a <= Len(Tira) And InStr("*/()""\' ;,:+|", Mid(Tira, a, 1)) = 0
                            If Mid(Tira, a, 1) = "-" Then
                                If Mid(Tira, a + 1, 1) = "@" Or IsNumeric(Mid(Tira, a + 1, 1)) Then Exit While
                            End If
                            Nombre_Constante = Nombre_Constante + Mid(Tira, a, 1)
                            a = a + 1
                        End While
                        GoTo Otros
                    Else
                        While a <= Len(Tira) And InStr(Signos, Mid(Tira, a, 1)) = 0
                            Nombre_Constante = Nombre_Constante + Mid(Tira, a, 1)
                            a = a + 1
                        End While
                    End If
Otros:
                    Traducir = False
                    If Traducir = False Then
                        If CodCampo Then
                            Traducir = True
                            Traduce_Parametros = Traduce_Parametros + Par(Nombre_Constante)
                        End If
                    End If
                    If Traducir = False Then
                        Traducir = True
                        Tra = Dato_Especial(Nombre_Constante, "", "", Version, "", "", "", "", 0)
                        If Version Then
                            Traduce_Parametros = Traduce_Parametros + Tra
                        Else
                            Traduce_Parametros = Traduce_Parametros + Nombre_Constante
                        End If
                    End If
                    ' The character that ended the name is copied here, because the outer loop
                    ' advances past it.
                    If a <= Len(Tira) Then
                        Traduce_Parametros = Traduce_Parametros + Mid(Tira, a, 1)
                    End If
                Else
                    Traduce_Parametros = Traduce_Parametros + Mid(Tira, a, 1)
                End If
            End While
        End If
    End Function
    ''' <summary>
    ''' Uses file number 11, so it cannot run while that number is open elsewhere. Output mode
    ''' empties or creates the file, then the line is appended.
    ''' </summary>
    Public Sub Linea_Fichero(ByVal Fichero As String, _
                            ByVal Linea As String, _
                            ByVal Inicia As Boolean)

        If Inicia Or Existe_fic(Fichero, False) = False Then
            FileOpen(11, Fichero, OpenMode.Output)
            FileClose(11)
        End If
        FileOpen(11, Fichero, OpenMode.Append)
        PrintLine(11, Linea)
        FileClose(11)
    End Sub

    ''' <summary>
    ''' Index 0 stays empty and names start at 1. These are bare names, not paths, with all spaces
    ''' removed.
    ''' </summary>
    Public Function Lista_Ficheros(ByVal Patron As String) As String()
        Dim Fic As String
        Dim Ficheros(0) As String

        Fic = Dir(Patron, FileAttribute.Archive)
        Do Until Fic = ""
            ReDim Preserve Ficheros(UBound(Ficheros) + 1)
            Ficheros(UBound(Ficheros)) = Replace(Fic, " ", "")
            Fic = Dir()
        Loop
        Return Ficheros
    End Function

    Public Function Lista_Ficheros_Ordenado(ByVal Carpeta As String, Extension As String) As String()
        Dim Folder As System.IO.DirectoryInfo = New System.IO.DirectoryInfo(Carpeta)
        Dim FilesProperties() As System.IO.FileInfo = Folder.GetFiles
        ' Only the 40 most recently written files are kept, before the extension filter, so fewer
        ' than 40 may come back.
        Dim Files() As String = (From file In FilesProperties
                                 Order By file.LastWriteTime Descending
                                 Select file.FullName).Take(40).ToArray
        Dim Ficheros(0) As String
        Dim t As Int16

        For t = 0 To UBound(Files)
            ' The extension is matched anywhere in the full path, ignoring case. Index 0 of the
            ' result stays empty.
            If InStr(UCase(Files(t)), UCase(Extension)) > 0 Then
                ReDim Preserve Ficheros(UBound(Ficheros) + 1)
                Ficheros(UBound(Ficheros)) = Files(t)
            End If
        Next t

        Return Ficheros
    End Function


    ''' <summary>
    ''' Appends to Ficheros one entry at a time and recurses into every subfolder. IdPanta &gt; -1
    ''' shows each path on that form and pumps messages.
    ''' </summary>
    Public Sub Lista_Ficheros_Recursiva(ByVal Ubicacion As String, ByVal Patron As String, ByRef Ficheros() As String, ByVal IdPanta As Int16, ByVal CarpetasExcluidas As String, ByVal SoloCarpetas As Boolean)
        Dim Fic As String
        Dim Dir As String
        Dim t As Int16

        If Not Nada(CarpetasExcluidas, False) Then
            Dim Carpetas() As String = Get_Campos_Coma(CarpetasExcluidas)
            For t = 1 To UBound(Carpetas)
                ' Only Ubicacion is uppercased, so excluded names must be given in capitals.
                ' Matching is by substring, so "TMP" also skips "\TMPX".
                If InStr(UCase(Ubicacion), "\" + Carpetas(t)) > 0 Then Exit Sub
            Next t
        End If

        If SoloCarpetas Then
            ' In folder mode the starting folder itself is listed too, before its subfolders.
            ReDim Preserve Ficheros(UBound(Ficheros) + 1)
            Ficheros(UBound(Ficheros)) = Ubicacion
            If IdPanta > -1 Then
                Forms(IdPanta).Panta.Msg1.Text = "Carpeta " + Ubicacion
                System.Windows.Forms.Application.DoEvents()
                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
            End If
        Else
            Try
                For Each Fic In System.IO.Directory.GetFiles(Ubicacion, Patron)
                    ReDim Preserve Ficheros(UBound(Ficheros) + 1)
                    Ficheros(UBound(Ficheros)) = Fic
                    If IdPanta > -1 Then
                        Forms(IdPanta).Panta.Msg1.Text = "Fichero " + Fic
                        System.Windows.Forms.Application.DoEvents()
                        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
                    End If
                Next
            Catch ex As Exception
                ' A listing error is shown, and the walk still continues into subfolders. Subfolders
                ' that cannot be accessed are skipped.
                MsgBox(ex.ToString)
            End Try
        End If

        Try
            For Each Dir In System.IO.Directory.GetDirectories(Ubicacion, "*.*")
                Lista_Ficheros_Recursiva(Dir, Patron, Ficheros, IdPanta, CarpetasExcluidas, SoloCarpetas)
            Next
        Catch ex As UnauthorizedAccessException
        End Try

    End Sub

    Public Function Servidor_Ok(ByVal Servidor As String) As String
        ' The replacement is case-sensitive. On machine PC1, "SRV(PC1)" becomes "SRV(local)".
        Return Replace(Servidor, "(" + System.Environment.MachineName + ")", "(local)")
    End Function

    ''' <summary>
    ''' Element 0 is read only by the CREATE VIEW check; the pairs start at 1.
    ''' </summary>
    Public Susti_Tablas() As String
End Module
