Imports Prinerex.Comun_Publico
Imports Prinerex.Version7
Imports Prinerex.Datos
Imports System.Net.Mail
Imports System.Drawing.Printing

Public Partial Class FR_MANT
    Inherits System.Windows.Forms.Form







    ''' <summary>
    ''' Builds the list filter in two forms and then either prints or loads the list. Ci and Cs use
    ''' the {table.field} form, and Ss and Cond_Total_Sql use the plain SQL form. They are built
    ''' from the search text fields, or from Parametros, Wcond or No_Selec. They are then combined
    ''' with Cond_Selec, the form condition in CFOFRM, Cond_Forzado and Cond_Tambien, and passed to
    ''' Imprimir or Lee_Datos.
    ''' </summary>
    Private Sub Selecciona(ByVal No_Selec As Boolean, ByVal Wcond As String,
                           ByVal Cond_Forzado As String, ByVal Cond_Tambien As String, ByVal Parametros As String)
        Dim i As Short
        Dim Ss As String
        Dim Cs As String

        Dim c_selec As String = ""

        Dim Cond_Tambien_Normal As Boolean
        Dim Add_Join As String
        Dim Cond_Frm As String

        ' Without a list there is nothing to filter, so nothing is changed, not even Buscando or
        ' the grid flags.
        If Hay_Lista = False Then Exit Sub

        Dim Tabla_Struct As String
        Dim Aliaserr As String
        Dim Tabla_Alias As String
        Dim Fic_Listado As String
        ' When Cond_Tambien already holds an IN (SELECT ...) subquery, search fields with a Con
        ' formula add nothing to it (see the test on Cond_Tambien_Normal below).
        Cond_Tambien_Normal = True
        If Cond_Tambien <> "" Then
            If InStr(Cond_Tambien, " IN ") > 0 And InStr(Cond_Tambien, "SELECT") > 0 Then
                Cond_Tambien_Normal = False
            End If
        End If
        Add_Join = ""
        ' Each flag set later in the loop marks a grid whose table must be joined, with DISTINCT,
        ' in the final query.
        For i = 1 To Tot_Grids
            Grid_Busqueda(i) = False
        Next
        Buscando = True
        ' The shortcuts are checked in order, so Parametros wins over Wcond, and Wcond wins over
        ' No_Selec. Each skips the field loop and goes straight to combining the conditions.
        If Parametros <> "" Then
            Cs = ""
            Ss = ""
            GoTo control
        End If

        If Wcond <> "" Then
            Cs = Quita_and(Wcond)
            Ss = Quita_and(Wcond)
            GoTo control
        End If
        ' The literal False is used as the condition in both forms.
        If No_Selec Then
            Cs = "False"
            Ss = "False"
            GoTo control
        End If
        Cs = ""
        Ss = ""

        ' The upper bound is UBound − 1, so the last element of MTxt is not visited.
        For i = 0 To UBound(MTxt) - 1

            ' Long text and memo fields without a wildcard get a contains-style search, and the
            ' field text itself is changed. For example, "ROJO" becomes "*ROJO*".
            If MTxt(i).Text <> "" And Not wilcard(MTxt(i).Text) And
       (MTxt(i).Tip = "A" Or MTxt(i).Tip = "M") AndAlso (MTxt(i).Max >= 20 Or
       (MTxt(i).Max = 0 And MTxt(i).Tip = "M")) Then
                MTxt(i).Text = "*" & Trim(MTxt(i).Text) & "*"
            End If

            Dim Es_Fichero As Boolean
            Es_Fichero = False

            ' Es_Fichero is only used in the short-name branch further down, and only the screen
            ' with Fic "BORI01" can set it.
            If Fic = "BORI01" AndAlso
               Es_Del_Fichero(MTxt(i).Nombre, "") Then
                Es_Fichero = True
            End If

            '########    AQUI SI TIENE ERRORES LO PEGAS CORRECTAMENTE
            If Len(MTxt(i).Nombre) > Lfic Or (MTxt(i).Con <> "" And Len(MTxt(i).Nombre) - Lfic + 1 > 0) Then
                ' Outside development FUN- expressions are run through Traduce_Funciones. In
                ' development they are renamed to FUX- so they are not run.
                If InStr(MTxt(i).Text, "FUN-") > 0 Then
                    If Glo_Desarrollo Or Glo_DesarrolloBraletro Then
                        MTxt(i).Text = Replace(MTxt(i).Text, "FUN-", "FUX-")
                        MsgBox("En braletro, al buscar, no pongáis la FUN-XXXXXXX completa porque sino se ejecutará. Se cambiará FUN por FUX : " & vbCrLf & MTxt(i).Text & vbCrLf & vbCrLf & "SI ESTE MENSAJE NO SALE AL ESTAR BUSCANDO UN TEXTO CON FUN- AVISAD A RIGOBERTO")
                    Else
                        MTxt(i).Text = Traduce_Funciones(MTxt(i).Text)
                    End If
                End If

                ' The field counts for this table when its last Lfic characters equal Fic (for
                ' example "CODART" with Fic "ART"), or when it belongs to a list grid that
                ' Es_De_Este_Fichero accepts. Names starting with ENL_ and empty texts never
                ' count.
                If Mid(MTxt(i).Nombre, 1, 4) <> "ENL_" And
                   MTxt(i).Text <> "" And
                   (Mid(MTxt(i).Nombre, Len(MTxt(i).Nombre) - Lfic + 1, Lfic) = Fic Or
                    (MTxt(i).Lis <> "" And Es_De_Este_Fichero(MTxt(i).Nombre, MTxt(i).Lis))) Then
                    If MTxt(i).Lis <> "" Then
                        Cs = Cs & Construct(MTxt(i).Text, "{" & Grid(Gi(MTxt(i).Lis)).Fic & "." & MTxt(i).Nombre & "}", MTxt(i).Tip, Imprimiendo)
                    Else
                        Cs = Cs & Construct(MTxt(i).Text, "{" & Fic & "." & MTxt(i).Nombre & "}", MTxt(i).Tip, Imprimiendo)
                    End If
                    ' Ss is built only when not printing. When printing, the SQL form is later
                    ' derived from Cs by Condicion_Crystal_Sql.
                    If Imprimiendo = False Then


                        ' On SQL Server memo columns are cast so the comparison runs on a VARCHAR
                        ' value.
                        If SqlServer And MTxt(i).Tip = "M" Then 'Cuidado con el "MEMO"
                            Ss = Ss & Construct(MTxt(i).Text, "CAST (" & MTxt(i).Nombre & " AS VARCHAR(8000) )", MTxt(i).Tip, False)
                        Else
                            Ss = Ss & Construct(MTxt(i).Text, MTxt(i).Nombre, MTxt(i).Tip, False)
                        End If

                    End If
                    If MTxt(i).Lis <> "" Then Grid_Busqueda(Gi(MTxt(i).Lis)) = True
                Else
                    'si imprimiendo construyo un filtro con campos buscados
                    If Cond_Tambien_Normal And MTxt(i).Text <> "" AndAlso MTxt(i).Con <> "" Then

                        Dim Campos_con As String()
                        ' Only indexes 1 to 3 of the result are read: 1 is the table or subquery
                        ' head, 2 is the alias, and 3 is a formula containing @CONDCAMPO.
                        Campos_con = Get_Campos(Quita_Parentesis(MTxt(i).Con))
                        Tabla_Struct = Campos_con(1)
                        Aliaserr = MTxt(i).Nombre

                        If UBound(Campos_con) > 1 Then Aliaserr = Campos_con(2)

                        ' Trailing suffixes are trimmed from the alias. Two characters are dropped
                        ' if the rest names an existing text field, otherwise one character,
                        ' otherwise one trailing digit. For example, "NOMCLI12" becomes "NOMCLI"
                        ' when a text NOMCLI exists.
                        If Existe_Texto(Mid(Aliaserr, 1, Len(Aliaserr) - 2)) Then
                            Aliaserr = Mid(Aliaserr, 1, Len(Aliaserr) - 2)
                        ElseIf Existe_Texto(Mid(Aliaserr, 1, Len(Aliaserr) - 1)) Then
                            Aliaserr = Mid(Aliaserr, 1, Len(Aliaserr) - 1)
                        ElseIf IsNumeric(Mid(Aliaserr, Len(Aliaserr), 1)) Then
                            Aliaserr = Mid(Aliaserr, 1, Len(Aliaserr) - 1)
                        End If


                        If Imprimiendo Then

                            ' The three characters after "FROM " are taken as the table alias. For
                            ' example, "SELECT X FROM CLI WHERE" gives "CLI".
                            If InStr(Tabla_Struct, "CCH0..") > 0 Then
                                Tabla_Struct = Replace(Tabla_Struct, "CCH0..", "")
                            End If
                            Dim PosFrom As Short
                            PosFrom = InStr(Tabla_Struct, "FROM")
                            If PosFrom > 0 Then
                                Tabla_Alias = Trim(Mid(Tabla_Struct, PosFrom + 5, 3))
                            Else
                                Tabla_Alias = ""
                            End If
                            If Tabla_Alias <> "" Then
                                ' The column is looked for first in the alias table's row.
                                ' Otherwise the table is taken from the first DsCOL row whose
                                ' NOMCOL matches, and if none matches nothing is added.
                                If Clv.Tables.IndexOf(Tabla_Alias) <> -1 Then
                                    If New_row(Tabla_Alias).Table.Columns.IndexOf(Aliaserr) <> -1 Then
                                        Cond_Tambien &= Construct(MTxt(i).Text, "{" & Tabla_Alias & "." & Aliaserr & "}", MTxt(i).Tip, Imprimiendo)
                                    Else
                                        Dim RowsColum As Integer
                                        RowsColum = UBound(DsCOL.Tables(0).Select("NOMCOL='" & Aliaserr & "'"))
                                        If RowsColum <> -1 Then
                                            Cond_Tambien &= Construct(MTxt(i).Text, "{" & DsCOL.Tables(0).Select("NOMCOL='" & Aliaserr & "'")(0)("FICCOL") & "." & Aliaserr & "}", MTxt(i).Tip, Imprimiendo)
                                        End If
                                    End If
                                End If
                            Else
                                ' This wraps a qualified name in braces. For example, with Fic
                                ' "ART", "ART.CODART" becomes "ART}.CODART}", then "ART.CODART}",
                                ' then "{ART.CODART}".
                                If InStr(Aliaserr, Fic & ".") > 0 Then
                                    Aliaserr = Replace(Aliaserr, Fic, Fic & "}")
                                    Aliaserr = Replace(Aliaserr, "}.", ".")
                                    Aliaserr = Replace(Aliaserr, Fic & ".", "{" & Fic & ".")
                                    Cond_Tambien &= Construct(MTxt(i).Text, Aliaserr, MTxt(i).Tip, Imprimiendo)
                                ElseIf UBound(Campos_con) >= 3 Then
                                    MsgBox("El texto " & MTxt(i).Nombre & " no sirve para filtros de impresión", vbSystemModal)
                                End If
                            End If
                        Else
                            ' The built condition, without its leading and, replaces @CONDCAMPO in
                            ' the formula. The formula is appended to the subquery head and closed
                            ' with ")".
                            If UBound(Campos_con) >= 3 Then 'todo ir bien tiene que tener 4, si no tiene menos de 3 pues si que no sirve y si tiene 3 es un AS sin AS
                                'construimos la condicion con la formula de llave
                                Cond_Tambien = Cond_Tambien & " AND " & Traduce_Campos(Tabla_Struct & Replace(Campos_con(3), "@CONDCAMPO", Quita_and(Construct(MTxt(i).Text, Aliaserr, MTxt(i).Tip, Imprimiendo)), 1) & ")", False)
                            Else
                                ' For this company a search on RZSCLI also matches NOMCLI through
                                ' an OR inside the same parentheses.
                                If Empresa("PELVIVIA") Then
                                    If Aliaserr = "RZSCLI" Then
                                        Cond_Tambien = Cond_Tambien & " AND " & Traduce_Campos(Tabla_Struct & Construct(MTxt(i).Text, Aliaserr, MTxt(i).Tip, Imprimiendo) & " OR " & Quita_and(Construct(MTxt(i).Text, "NOMCLI", MTxt(i).Tip, Imprimiendo)) & ")", False)
                                    Else
                                        Cond_Tambien = Cond_Tambien & " AND " & Traduce_Campos(Tabla_Struct & Construct(MTxt(i).Text, Aliaserr, MTxt(i).Tip, Imprimiendo) & ")", False)
                                    End If
                                Else
                                    Cond_Tambien = Cond_Tambien & " AND " & Traduce_Campos(Tabla_Struct & Construct(MTxt(i).Text, Aliaserr, MTxt(i).Tip, Imprimiendo) & ")", False)
                                End If
                            End If

                            ' These replacements merge ") and (" and collapse doubled ANDs that
                            ' come from appending fragments. The checks use UCase, and the
                            ' replacements ignore case.
                            If Tabla_Struct <> "" AndAlso (Mid(Tabla_Struct, 1, 1) <> "(" And Mid(Tabla_Struct, Len(Tabla_Struct), 1) = ")") Then
                                Cond_Tambien = Replace(Cond_Tambien, ") and (", " and ")
                            End If
                            If InStr(UCase(Cond_Tambien), ") AND  AND (") > 0 Then
                                Cond_Tambien = Replace(Cond_Tambien, ") AND  AND (", ") AND (", 1, -1, CompareMethod.Text)
                            End If
                            If InStr(UCase(Cond_Tambien), "AND AND") > 0 Then
                                Cond_Tambien = Replace(Cond_Tambien, "AND AND", "AND", 1, -1, CompareMethod.Text)
                            End If
                            If InStr(UCase(Cond_Tambien), "AND  AND") > 0 Then
                                Cond_Tambien = Replace(Cond_Tambien, "AND  AND", "AND", 1, -1, CompareMethod.Text)
                            End If
                            ' A closing parenthesis with no opening one at the start is dropped
                            ' from the end.
                            If Mid(Cond_Tambien, 1, 1) <> "(" And Mid(Cond_Tambien, Len(Cond_Tambien), 1) = ")" Then
                                Cond_Tambien = Mid(Cond_Tambien, 1, Len(Cond_Tambien) - 1)
                            End If
                        End If
                    End If
                End If
            Else
                ' Short names only take part for BORI01 fields that Es_Del_Fichero accepted, and
                ' they then follow the same Cs, Ss and grid-flag logic as above.
                If Mid(MTxt(i).Nombre, 1, 4) <> "ENL_" And
                    MTxt(i).Text <> "" And
                    ((Es_Fichero)) Then
                    If MTxt(i).Lis <> "" Then
                        Cs = Cs & Construct(MTxt(i).Text, "{" & Grid(Gi(MTxt(i).Lis)).Fic & "." & MTxt(i).Nombre & "}", MTxt(i).Tip, Imprimiendo)
                    Else
                        Cs = Cs & Construct(MTxt(i).Text, "{" & Fic & "." & MTxt(i).Nombre & "}", MTxt(i).Tip, Imprimiendo)
                    End If
                    If Imprimiendo = False Then
                        If SqlServer And MTxt(i).Tip = "M" Then 'Cuidado con el "MEMO"
                            Ss = Ss & Construct(MTxt(i).Text, "CAST (" & MTxt(i).Nombre & " AS VARCHAR(8000) )", MTxt(i).Tip, False)
                        Else
                            Ss = Ss & Construct(MTxt(i).Text, MTxt(i).Nombre, MTxt(i).Tip, False)
                        End If
                    End If
                    If MTxt(i).Lis <> "" Then Grid_Busqueda(Gi(MTxt(i).Lis)) = True
                End If
            End If
        Next

        ' Each Construct fragment carries its own leading and, which is stripped once here.
        Cs = Quita_and(Cs)
        Ss = Quita_and(Ss)
control:

        Buscando = False
        Dim ci As String
        ' Cond_Selec is combined with the search in three ways. If it is empty, the search alone
        ' is used. If the search is empty, Cond_Selec alone is used. If both are present, the
        ' result is "Cs and (Cond_Selec)". In the SQL form Ss is used, or is derived from Cs when
        ' Ss is empty.
        ci = Cond_Selec
        Cond_Total_Sql = Cond_Selec
        If Cond_Total_Sql = "" Then
            ci = Cs
            Cond_Total_Sql = Ss
            If Cond_Total_Sql = "" Then Cond_Total_Sql = Condicion_Crystal_Sql(ci)
        ElseIf Cs = "" Then
            ci = Cond_Selec
            Cond_Total_Sql = Cond_Selec
        Else
            ci = Cs & " and (" & Cond_Selec & ")"
            If Ss = "" Then Ss = Condicion_Crystal_Sql(Cs)
            Cond_Total_Sql = Ss & " and (" & Cond_Selec & ")"
        End If


        For i = 1 To Tot_Grids
            If Grid_Busqueda(i) = True Then
                ' A joined detail table can repeat header rows, so DISTINCT is added once unless
                ' the selected columns already have it.
                If InStr(c_selec, "DISTINCT") = 0 And InStr(Cols_Selec, "DISTINCT") = 0 Then
                    c_selec = " DISTINCT " & c_selec
                End If
                ' Fics_Selec is padded with a leading space, so a table name matches only at the
                ' start of a word. A grid already in the FROM list gets no extra join.
                If InStr(" " & Fics_Selec, " " & Grid(i).Fic & " ") = 0 Then
                    ' Quotes around % patterns are encoded as #s# before all other quotes are
                    ' removed, and then decoded back. For example, "A='X' AND B LIKE '%Y%'"
                    ' becomes "A=X AND B LIKE '%Y%'". On other screens the join condition is
                    ' expected to carry #s# itself.
                    If Pantalla = "U-CFG-WEB" Then
                        Add_Join = Add_Join & " LEFT JOIN " & Grid(i).Fic & " ON " & Condicion_Grid_Cabecera(i)
                        Add_Join = Replace(Add_Join, "'%", "#s#%")
                        Add_Join = Replace(Add_Join, "%'", "%#s#")
                    Else
                        Dim miduda As String
                        miduda = (Condicion_Grid_Cabecera(i))
                        miduda = Replace(miduda, "'", "")
                        miduda = Replace(miduda, "#s#", "'")
                        Add_Join = Add_Join & " LEFT JOIN " & Grid(i).Fic & " ON " & miduda
                    End If
                End If
            End If
        Next
        If Pantalla = "U-CFG-WEB" Then
            Add_Join = Replace(Add_Join, "'", "")
            Add_Join = Replace(Add_Join, "#s#", "'")
        End If

        Dim Fic1 As String
        If Add_Join <> "" Then
            ' A comma-separated FROM list is put in parentheses, so the LEFT JOINs apply to the
            ' whole list.
            If InStr(Fics_Selec, ",") > 0 Then
                Fic1 = "(" & Fics_Selec & ")" & Add_Join
            Else
                Fic1 = Fics_Selec & Add_Join
            End If
        Else
            Fic1 = Fics_Selec
        End If

        ' A forced condition replaces both the search form and the SQL form of the filter. Only
        ' the form condition and Cond_Tambien are still added to it.
        If Cond_Forzado <> "" Then
            ci = ""
            Cond_Total_Sql = ""
            Cond_Frm = Cond_Forzado
        Else
            Cond_Frm = ""
        End If

        ' The form condition comes from CFOFRM after Procesa_Funcion. An empty "()" is treated as
        ' no condition, and when printing any condition mentioning ESPALM is dropped.
        If Cadena(Fila_Frm(0).Item("CFOFRM")) <> "" Then
            Dim Cond_From As String
            Cond_From = Procesa_Funcion(Cadena(Fila_Frm(0).Item("CFOFRM")))
            If Cond_From = "()" Then Cond_From = ""
            If Imprimiendo And InStr(Cond_From, "ESPALM") > 0 Then Cond_From = ""

            If Cond_From <> "" Then Cond_From = "(" & Cond_From & ")"
            If Imprimiendo Then Cond_From = Condicion_Sql_Crystal(Cond_From)
            Cond_From = Cadena(Cond_From)

            If Cond_From <> "" Then
                ' The condition is concatenated straight after ci and Cond_Total_Sql, so it needs
                ' a leading AND except when nothing comes before it.
                If Cond_Total_Sql = "" And Cond_Frm = "" Then
                    Cond_Frm = Cond_From
                Else
                    Cond_Frm = Cond_Frm & " AND " & Cond_From
                End If
            End If
        End If


        If Cond_Tambien <> "" Then
            Cond_Tambien = " and (" & Quita_and(Cond_Tambien) & ")"
            If Imprimiendo Then
                Cond_Tambien = Condicion_Sql_Crystal(Cond_Tambien)
            End If

        End If

        ' An ORDER clause inside Cond_Tambien is split off and replaces Orde_Selec. For example,
        ' "X = 1 ORDER BY NOMCLI" gives Orde_Selec " ORDER BY NOMCLI" and the condition " and (X =
        ' 1 )".
        If InStr(Cond_Tambien, " ORDER ") > 0 Then
            Cond_Tambien = Trim(Quita_Parentesis(Trim(Quita_and(Cond_Tambien))))
            i = InStr(Cond_Tambien, "ORDER")
            Orde_Selec = " " & Mid(Cond_Tambien, i, Len(Cond_Tambien))
            Cond_Tambien = " and (" & Mid(Cond_Tambien, 1, i - 1) & ")"
        End If


        Dim cio As String, ity As String
        ' Ity is the filter in the {table.field} form, used for printing, and cio is the SQL form
        ' used both for printing and for the query.
        ity = Quita_and(ci & Cond_Frm & Cond_Tambien)
        cio = Quita_and(Cond_Total_Sql & Cond_Frm & Cond_Tambien)
        Rarena()

        If Imprimiendo Then
            ' Report formulas come from the CRYSTALFOR field. The unresolved "@CRYSTALFOR"
            ' placeholder is cleared when no such field exists.
            If Existe_Texto("CRYSTALFOR") Then Loc_Formulas = Texto("CRYSTALFOR").Text
            If Loc_Formulas = "@CRYSTALFOR" And Existe_Texto("CRYSTALFOR") = False Then Loc_Formulas = ""

            Fic_Listado = Fic

            ' With Glo_Tallas these screens print from a different table than Fic. M-DIE-DPY
            ' always prints from DPY.
            If Glo_Tallas Then

                Select Case Pantalla

                    Case "M-PRECLITC"
                        Fic_Listado = "CDCR"
                    Case "M-PEDCLITC", "M-PEDCL1TC"
                        Fic_Listado = "CDCP"
                    Case "M-ALBCLITC"
                        Fic_Listado = "CDCA"
                    Case "M-FACCLITC"
                        Fic_Listado = "CDCF"
                    Case "M-TPVPED"
                        Fic_Listado = "PED"
                    Case "M-PREPROTC"
                        Fic_Listado = "CDPR"
                    Case "M-PEDPROTC"
                        Fic_Listado = "CDPP"
                    Case "M-ALBPROTC"
                        Fic_Listado = "CDPA"
                    Case "M-FACPROTC"
                        Fic_Listado = "CDPF"
                End Select
            End If
            If Pantalla = "M-DIE-DPY" Then Fic_Listado = "DPY"
            Imprimir(Fic_Listado, ity, cio, "", Loc_Formulas, TextoText("COPIAS"), False)
        Else
            Controla("Consulta " & Pantalla & ". " & cio)

            Dim borrar_tabla As Boolean

            borrar_tabla = False
            ' A literal '_' in the filter empties the list by cloning the DataSet's structure
            ' without its rows, and no query is run.
            If Not (ListaDs Is Nothing) AndAlso (InStr(cio, "'_'") > 0 And ListaDs.Tables.Count <> 0) Then
                ListaDs = ListaDs.Clone
                borrar_tabla = True
            End If

            If borrar_tabla = False Then
                Dim Campos_Selec As String

                Campos_Selec = Traduce_Campos(Cols_Selec, False)

                Last_OrderBy = Orde_Selec
                ' C_selec is either empty or " DISTINCT ", and it is placed before the translated
                ' column list.
                ListaDs = Lee_Datos(Fic1, c_selec & Campos_Selec, cio, Parametros, Orde_Selec, Cnn, Fic_Logicos, Ultima_Select)
            End If


            ' A failed read cancels the screen and stops here, before the list is rebound.
            If ListaDs Is Nothing Then
                MsgBox("Selección de datos incorrecta en 'Selecciona'", MsgBoxStyle.SystemModal)
                Call Cancelar()
                Exit Sub
            Else
                If ListaDs.Tables.Count = 0 Then
                    MsgBox("Selección de datos incorrecta en 'Selecciona'", MsgBoxStyle.SystemModal)
                    Call Cancelar()
                    Exit Sub
                End If
            End If

            If Lista Is Nothing Then Exit Sub

            Lista.Enabled = True
            LisCtr_Enable(True)
            Lista.SetDataBinding(Nothing, Nothing)
            ' Origen y miembro a la vez: enlazado primero sin miembro, Mono vacía los estilos de columna.
            Lista.SetDataBinding(ListaDs, "Table")


            If ListaDs Is Nothing OrElse ListaDs.Tables.Count = 0 Then Exit Sub

            ' Ultima_Row_Lista is −1 for an empty result and points to the first row otherwise.
            If ListaDs.Tables(0).Rows.Count = 0 Then
                Ultima_Row_Lista = -1
            Else
                Ultima_Row_Lista = 0
            End If

            coll = Lista.TableStyles(0)


            ' Each data column must have a matching column style, and every column except ESTADOLG
            ' must be a FormattableTextBoxColumn, or the cast fails.
            For i = 0 To ListaDs.Tables(0).Columns.Count - 1
                If coll.GridColumnStyles(i).MappingName <> "ESTADOLG" Then

                    Dim f As FormattableTextBoxColumn = CType(coll.GridColumnStyles.Item(i), FormattableTextBoxColumn)
                    ' The handler is removed before it is added, so repeated searches do not
                    ' attach Lista_KeyDown more than once.
                    RemoveHandler f.TextBox.KeyDown, AddressOf Lista_KeyDown
                    AddHandler f.TextBox.KeyDown, AddressOf Lista_KeyDown

                End If
            Next

            ' Screens whose name contains WINC or PDAT show the grid without row headers, column
            ' headers or caption.
            If InStr(Pantalla, "WINC") > 0 Or InStr(Pantalla, "PDAT") > 0 Then
                Lista.TableStyles(0).RowHeadersVisible = False
                Lista.TableStyles(0).ColumnHeadersVisible = False
                Lista.CaptionVisible = False
            End If

            Registro()

        End If
        Rnormal()

    End Sub


End Class
