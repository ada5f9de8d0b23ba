' Walks XML trees recursively, carrying a slash-separated path of element names so that each text
' or element node can be matched by where it sits. Recorre_Nodos_Rdl works on the report document
' in Rdls(iRdl). Depending on its flags, it writes formula text into parameter and variable
' values, rewrites texts and join clauses, or removes listed fields. Otherwise it collects
' per-dataset SQL pieces into the Rdls(iRdl) arrays indexed by the module-level iDs.
' Recorre_Devoluciones loads a returns file and gathers id/amount pairs through
' Recorre_Nodos_Devoluciones. It then writes one CO1 row per receipt it finds and finishes with
' Actualiza_Co1_Pa1.
Imports System.Xml

Partial Module Comun_Publico

    ''' <summary>
    ''' Visits every child of XCh and then recurses into it with the child's name added to the path.
    ''' Within one dataset, the DataSet element sets iDs before its CommandText, Fields and
    ''' rd:TableName descendants are reached, so those branches depend on that document order.
    ''' </summary>
    Private Sub Recorre_Nodos_Rdl(ByVal Saber_Tablas_Campos As Boolean, ByVal WPath As String, ByRef XCh As XmlNode, ByVal Depth As Short, ByVal Campos_A_Quitar As String, ByVal Carga_Formulas As Boolean, ByVal Formulas() As String, iRdl As Integer)
        Dim i As Short
        Dim j As Short
        Dim Desde As Short
        Dim Hasta As Short
        Dim XChN As XmlNode
        Dim XChT As XmlNode
        Dim Where_Rdl As String = ""
        Dim Tabla_Rdl As String = ""
        Dim Tabla_Bien As Boolean
        Dim WPath_Hijo As String
        Dim Hay_Campos() As String
        Dim Where_Rdl_Mayusculas As String
        Dim Parentesis As Short = 0

        Dim vFinWhere As Short

        ' WPath_Hijo is set only here, so once a Textbox child rewrites it, later siblings in the
        ' same call also get the bracketed path.
        WPath_Hijo = WPath
        ' Removing a child ends the For Each early and sets Tabla_Bien, so the children are
        ' scanned again from the start until a pass removes nothing.
        Do
            Tabla_Bien = False
            If XCh.ChildNodes.Count > 0 Then
                For Each XChN In XCh.ChildNodes
                    If Carga_Formulas Then
                        ' Formulas holds name/value pairs at odd/even indices from 1 upward, and
                        ' index 0 is skipped. A parameter is matched by the first attribute of
                        ' XCh's grandparent, and its text is replaced or added.
                        If InStr(WPath_Hijo, "Parameters", vbBinaryCompare) > 0 And XChN.Name = "Value" Then
                            For i = 1 To UBound(Formulas) - 1 Step 2
                                If XCh.ParentNode.ParentNode.Attributes(0).Value = Formulas(i) Then
                                    XChT = Rdls(iRdl).XmlRdl.CreateNode(Xml.XmlNodeType.Text, "Value", Nothing)
                                    XChT.Value = Formulas(i + 1)
                                    If XChN.HasChildNodes Then
                                        XChN.ReplaceChild(XChT, XChN.FirstChild)
                                    Else
                                        XChN.AppendChild(XChT)
                                    End If
                                End If
                            Next i
                        End If
                        ' Unlike parameters, a variable is matched by the first attribute of XCh
                        ' itself.
                        If InStr(WPath_Hijo, "Variable", vbBinaryCompare) > 0 And XChN.Name = "Value" Then
                            For i = 1 To UBound(Formulas) - 1 Step 2
                                If XCh.Attributes(0).Value = Formulas(i) Then
                                    XChT = Rdls(iRdl).XmlRdl.CreateNode(Xml.XmlNodeType.Text, "Value", Nothing)
                                    XChT.Value = Formulas(i + 1)
                                    If XChN.HasChildNodes Then
                                        XChN.ReplaceChild(XChT, XChN.FirstChild)
                                    Else
                                        XChN.AppendChild(XChT)
                                    End If
                                End If
                            Next i
                        End If

                    Else
                        If Not Saber_Tablas_Campos Then
                            ' Expects Ds_Lis to hold a row whose NOMCFGLIS equals
                            ' Nombre_Fichero(Comm_Par1), because the (0) index takes the first
                            ' match. Single quotes are doubled inside the Select filter
                            ' expression.
                            If InStr(WPath_Hijo, "DatosListado", vbBinaryCompare) > 0 And InStr(WPath_Hijo, "TextRun/Value", vbBinaryCompare) > 0 And XChN.Name = "#text" Then
                                Añade_Cfglis(Comm_Par1)
                                XChN.Value = Comm_Par1 & "  " & Ds_Lis.Tables(0).Select("NOMCFGLIS = '" & Replace(Nombre_Fichero(Comm_Par1), "'", "''") & "'")(0).Item("DESCFGLIS")
                            End If
                            If InStr(WPath_Hijo, "Pagina", vbBinaryCompare) > 0 And InStr(WPath_Hijo, "TextRun/Value", vbBinaryCompare) > 0 And XChN.Name = "#text" Then
                                XChN.Value = Replace(XChN.Value, "Pagina", "Página")
                            End If

                            ' The "[" comes from the Textbox rule below, and the last seven path
                            ' characters must be "TextRun". For a textbox named JOIN_A_B, the text
                            ' from JOIN_ up to the "]" is "JOIN_A_B", which becomes "JOIN|A|B"
                            ' before it is passed to Get_Campos.
                            If InStr(WPath_Hijo, "[", vbBinaryCompare) > 0 And XChN.Name = "Value" Then
                                If Mid(WPath_Hijo, Len(WPath_Hijo) - 6, 7) = "TextRun" Then
                                    Desde = InStr(WPath_Hijo, "JOIN_")
                                    If Desde > 0 Then
                                        Hasta = InStr(Desde, WPath_Hijo, "]")
                                        Hay_Campos = Get_Campos(Replace(Mid(WPath_Hijo, Desde, Hasta - Desde), "_", "|"))
                                        For i = 1 To UBound(Rdls(iRdl).TablasRdl)
                                            ' Hay_Campos(3) must equal a table already stored in
                                            ' TablasRdl. Hay_Campos(2) is the name used inside the
                                            ' join text.
                                            If Rdls(iRdl).TablasRdl(i) = Hay_Campos(3) Then
                                                Rdls(iRdl).JoinsRdl(i) = XChN.FirstChild.Value
                                                ' Text without "JOIN" is taken as a bare ON
                                                ' condition and gets an INNER JOIN prefix.
                                                If InStr(Rdls(iRdl).JoinsRdl(i), "JOIN") = 0 Then
                                                    Rdls(iRdl).JoinsRdl(i) = "INNER JOIN " & Hay_Campos(2) & " ON " & Rdls(iRdl).JoinsRdl(i)
                                                End If
                                                ' Each join is appended to JoinsRdl(1) with the
                                                ' space-delimited name Hay_Campos(2) swapped for
                                                ' Hay_Campos(3).
                                                Rdls(iRdl).JoinsRdl(1) = Rdls(iRdl).JoinsRdl(1) + Replace(Rdls(iRdl).JoinsRdl(i), " " & Hay_Campos(2) & " ", " " & Hay_Campos(3) & " ")
                                            End If
                                        Next i
                                    End If
                                End If
                            End If

                            If WPath_Hijo = "Report/DataSets/DataSet/Fields" Then
                                ' The match looks for the whole name in the comma-separated list.
                                If InStr("," & Campos_A_Quitar & ",", "," & XChN.Attributes(0).Value & ",") > 0 Then
                                    ' Removing a node during For Each breaks the enumeration, so
                                    ' the loop exits here and sets Tabla_Bien to force a rescan.
                                    XCh.RemoveChild(XChN)
                                    Tabla_Bien = True
                                    Exit For
                                End If
                            End If
                        Else
                            If XCh.Name = "DataSet" Then
                                If Mid(XCh.Attributes(0).Value, 1, 7) = "DataSet" Then 'Este sería el Marcador de entrada a un nuevo Dataset
                                    ' A name such as "DataSet2" gives iDs 2, and every per-dataset
                                    ' array is grown to that bound while earlier entries are kept.
                                    iDs = Replace(XCh.Attributes(0).Value, "DataSet", "")
                                    ReDim Preserve Rdls(iRdl).ComandTextRdl(iDs)
                                    ReDim Preserve Rdls(iRdl).TablasRdl(iDs)
                                    ReDim Preserve Rdls(iRdl).JoinsRdl(iDs)
                                    ReDim Preserve Rdls(iRdl).CamposRdl(iDs)
                                    ReDim Preserve Rdls(iRdl).SelectRdl(iDs)
                                    ReDim Preserve Rdls(iRdl).WhereRdl(iDs)
                                    ReDim Preserve Rdls(iRdl).Group_Order(iDs)
                                    ReDim Preserve Rdls(iRdl).Hay_WHERE(iDs)
                                    ' Starting CamposRdl at "," means appended names build
                                    ' ",A,B,", so any name can be looked up whole between commas.
                                    If Rdls(iRdl).CamposRdl(iDs) = "" Then Rdls(iRdl).CamposRdl(iDs) = ","
                                End If
                            End If

                            If InStr(WPath_Hijo, "CommandText", vbBinaryCompare) > 0 And XChN.Name = "#text" Then
                                Rdls(iRdl).ComandTextRdl(iDs) = XChN.Value

                                Where_Rdl_Mayusculas = UCase(XChN.Value)
                                Rdls(iRdl).Hay_WHERE(iDs) = False

                                ' Scans backwards from the end. Parentesis goes up on ")" and down
                                ' on "(", so it is 0 only outside brackets, and a WHERE or FROM
                                ' inside a subquery is ignored. Each ORDER BY or GROUP BY hit
                                ' overwrites Group_Order, so the leftmost one reached before the
                                ' exit wins. For "SELECT A FROM T WHERE X=1 ORDER BY A",
                                ' Group_Order becomes "ORDER BY A", Hay_WHERE becomes True, and
                                ' the loop stops with i at FROM.
                                For i = Len(Where_Rdl_Mayusculas) To 1 Step -1
                                    If Mid(Where_Rdl_Mayusculas, i, "8") = "ORDER BY" Then Rdls(iRdl).Group_Order(iDs) = Mid(XChN.Value, i, Len(XChN.Value)).Trim
                                    If Mid(Where_Rdl_Mayusculas, i, "8") = "GROUP BY" Then Rdls(iRdl).Group_Order(iDs) = Mid(XChN.Value, i, Len(XChN.Value)).Trim
                                    If Mid(Where_Rdl_Mayusculas, i, 5) = "WHERE" And Parentesis = 0 Then
                                        Rdls(iRdl).Hay_WHERE(iDs) = True
                                    End If
                                    If Mid(Where_Rdl_Mayusculas, i, 4) = "FROM" And Parentesis = 0 Then
                                        Exit For
                                    End If
                                    If Mid(Where_Rdl_Mayusculas, i, 1) = ")" Then Parentesis += 1
                                    If Mid(Where_Rdl_Mayusculas, i, 1) = "(" Then Parentesis -= 1

                                Next i

                                Where_Rdl = ""
                                Tabla_Rdl = ""

                                ' i is 0 when no top-level FROM was found. Text containing either
                                ' marker comment keeps its tables and where clause unparsed.
                                If i > 0 And InStr(XChN.Value, "/*JALMERA_001*/") = 0 And InStr(XChN.Value, "/*JALMERA_002*/") = 0 Then

                                    If Rdls(iRdl).Hay_WHERE(iDs) Then
                                        ' Takes everything after the four letters of FROM. The
                                        ' backward j scan is case-sensitive on the original text,
                                        ' and because each hit overwrites the last, the leftmost
                                        ' "WHERE" decides the split. For "FROM T WHERE X=1 GROUP
                                        ' BY A", Tabla_Rdl is "T " and Where_Rdl is " X=1 ".
                                        Rdls(iRdl).TablasRdl(iDs) = Mid(XChN.Value, i + 4, Len(XChN.Value) - (i + 4 - 1)).Trim
                                        For j = Len(Rdls(iRdl).TablasRdl(iDs)) To 1 Step -1
                                            If Mid(Rdls(iRdl).TablasRdl(iDs), j, 5) = "WHERE" Then
                                                Where_Rdl = Mid(Rdls(iRdl).TablasRdl(iDs), j + 5, Len(Rdls(iRdl).TablasRdl(iDs)))
                                                vFinWhere = InStr(UCase(Where_Rdl), "GROUP BY")
                                                If vFinWhere > 0 Then
                                                    Where_Rdl = Mid(Where_Rdl, 1, vFinWhere - 1)
                                                End If
                                                Tabla_Rdl = Mid(Rdls(iRdl).TablasRdl(iDs), 1, j - 1)
                                            End If
                                        Next j
                                    Else
                                        ' Without a top-level WHERE, the tables are the text after
                                        ' FROM with the Group_Order clause cut out, unless Nada
                                        ' flags that clause.
                                        Rdls(iRdl).TablasRdl(iDs) = Mid(XChN.Value, i + 4, Len(XChN.Value) - (i + 4 - 1)).Trim
                                        If Not Nada(Rdls(iRdl).Group_Order(iDs), False) Then
                                            Rdls(iRdl).TablasRdl(iDs) = Replace(Rdls(iRdl).TablasRdl(iDs), Rdls(iRdl).Group_Order(iDs), "")
                                        End If
                                    End If
                                End If

                                ' Empty results leave the stored where clause and tables
                                ' unchanged.
                                If Where_Rdl <> "" Then
                                    Rdls(iRdl).WhereRdl(iDs) = Where_Rdl
                                End If

                                If Tabla_Rdl <> "" Then
                                    Rdls(iRdl).TablasRdl(iDs) = Tabla_Rdl
                                End If

                                ' SelectRdl keeps the whole statement apart from the Group_Order
                                ' clause.
                                Rdls(iRdl).SelectRdl(iDs) = XChN.Value

                                If Not Nada(Rdls(iRdl).Group_Order(iDs), False) Then
                                    Rdls(iRdl).SelectRdl(iDs) = Replace(Rdls(iRdl).SelectRdl(iDs), Rdls(iRdl).Group_Order(iDs), "")
                                End If
                            End If


                            ' A designer table name overrides whatever the CommandText parse
                            ' stored for the current dataset.
                            If InStr(WPath_Hijo, "rd:TableName", vbBinaryCompare) > 0 And XChN.Name = "#text" Then
                                Rdls(iRdl).TablasRdl(iDs) = XChN.Value
                            End If


                            If WPath_Hijo = "Report/DataSets/DataSet/Fields" Then
                                ' Fields whose name contains "CAL_" are left out of CamposRdl.
                                If InStr(XChN.Attributes(0).Value, "CAL_") <= 0 Then
                                    Rdls(iRdl).CamposRdl(iDs) = Rdls(iRdl).CamposRdl(iDs) + XChN.Attributes(0).Value + ","
                                End If
                            End If
                        End If
                    End If


                    ' Descendants of a textbox carry "/[name]" in their path, which is what the
                    ' "[" and JOIN_ test above relies on.
                    If InStr(XChN.Name, "Textbox") > 0 Then
                        If XChN.Attributes.Count > 0 Then
                            WPath_Hijo = WPath & "/[" & XChN.Attributes(0).Value & "]"
                        End If
                    End If


                    Recorre_Nodos_Rdl(Saber_Tablas_Campos, WPath_Hijo & "/" & XChN.Name, XChN, Depth + 1, Campos_A_Quitar, Carga_Formulas, Formulas, iRdl)
                Next XChN
            End If
        Loop While Tabla_Bien


    End Sub
    ''' <summary>
    ''' Resultado_Xml slot 0 is never filled. Odd slots hold an end-to-end id and the next slot
    ''' holds its amount, provided the file lists each id before its amount.
    ''' </summary>
    Public Sub Recorre_Devoluciones(ByVal Fichero As String)
        Dim XmlDoc As XmlDocument
        Dim XmlCh As XmlNode
        Dim Resultado_Xml(0) As String
        Dim RowCo1 As DataRow
        Dim Contador As Short
        Dim Primer_Recibo As Short
        Dim Segundo_Recibo As Short
        Dim SelecCo1 As String
        Dim Error_Car As Boolean
        Dim Codcco1 As Short

        Dim fich As System.IO.StreamReader
        Dim Texto As String
        ' The whole file is read as text first and then parsed with DTD processing prohibited.
        fich = New System.IO.StreamReader(Fichero)
        Texto = fich.ReadToEnd
        fich.Close()

        XmlDoc = New XmlDocument
        Dim Lector As New XmlTextReader(New IO.StringReader(Texto))
        Lector.DtdProcessing = DtdProcessing.Prohibit
        XmlDoc.Load(Lector)


        For Each XmlCh In XmlDoc.ChildNodes
            Recorre_Nodos_Devoluciones(XmlCh.Name, XmlCh, 0, Resultado_Xml)
        Next XmlCh
        ' Any CO1 row already owned by Glo_Usu blocks the run before anything is written.
        SelecCo1 = "SELECT DOCCO1 FROM CO1 WHERE USUCO1 = '" & Replace(Glo_Usu, "'", "''") & "'"
        If Datos.Sel(SelecCo1, "", "", False, False, "", "", False).Tables(0).Rows.Count > 0 Then
            MsgBox("No puede contabilizar las devoluciones. Hay cobros pendientes de confirmar del usuario " & Glo_Usu)
            Exit Sub
        End If

        ' DefaultButton2 makes No the preselected answer.
        If Microsoft.VisualBasic.MsgBoxResult.Yes = MsgBox("AVISO: Va a contabilizar las devoluciones del fichero " & Fichero & vbCr & vbCr & "El usuario " & Glo_Usu & " no debe estar realizando cobros ni devoluciones en este momento" & vbCr & "¿Desea continuar?", MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2) Then
            Error_Car = False
            Codcco1 = 0
            For Contador = 1 To UBound(Resultado_Xml) - 1 Step 2
                RowCo1 = Datos.New_row("CO1")
                ' The id is cut by position. For "ABC:123/001", DOCCO1 is "ABC", CDCCO1 is the
                ' text between the first ":" and the first "/" ("123"), and NRCCO1 is the three
                ' characters after "/" ("001").
                RowCo1.Item("DOCCO1") = Mid(Resultado_Xml(Contador), 1, 3)
                RowCo1.Item("TIPCO1") = "0"
                Primer_Recibo = InStr(Resultado_Xml(Contador), ":")
                Segundo_Recibo = InStr(Resultado_Xml(Contador), "/")
                RowCo1.Item("CDCCO1") = Mid(Resultado_Xml(Contador), Primer_Recibo + 1, Segundo_Recibo - Primer_Recibo - 1)
                RowCo1.Item("NRCCO1") = Mid(Resultado_Xml(Contador), Segundo_Recibo + 1, 3)
                ' Get_Car reports failure through Error_Car. An unfound receipt gets a message and
                ' no row, and Codcco1 does not advance, so the saved codes stay consecutive from
                ' 1.
                Dim _Car As System.Data.DataSet = Datos.Get_Car(Error_Car, RowCo1.Item("DOCCO1"), RowCo1.Item("TIPCO1"), RowCo1.Item("CDCCO1"), RowCo1.Item("NRCCO1"), "*", False)
                If Error_Car Then
                    MsgBox("RECIBO " & RowCo1.Item("CDCCO1") & " no encontrado")
                Else
                    RowCo1.Item("USUCO1") = Glo_Usu
                    Codcco1 = Codcco1 + 1
                    RowCo1.Item("CODCO1") = Codcco1
                    RowCo1.Item("BDECO1") = _Car.Tables(0).Rows(0)("BDECAR")
                    ' The amount's "." is turned into "," before it is stored.
                    RowCo1.Item("IMPCO1") = Replace(Resultado_Xml(Contador + 1), ".", ",")
                    RowCo1.Item("FECCO1") = Glo_Hoy
                    RowCo1.Item("FPACO1") = _Car.Tables(0).Rows(0)("FPACAR")
                    RowCo1.Item("AUTCO1") = "D"
                    QuitarNulos(RowCo1, True, False, "")
                    Datos.Graba("CO1", RowCo1, "A", "", False, "", "", "", "", "")
                End If
            Next
            ' Runs once after all pairs, receiving Error_Car as left by the last Get_Car call.
            Actualiza_Co1_Pa1("E", "N", "DEV", False, "", "", "", "", Error_Car, 0, 0, "N", False, 0)
        End If
    End Sub
    ''' <summary>
    ''' Adds the text of any node under an OrgnlEndToEndId or InstdAmt element in document order,
    ''' growing Resultado by one slot for each.
    ''' </summary>
    Private Sub Recorre_Nodos_Devoluciones(ByVal WPath As String, ByVal XCh As XmlNode, ByVal Depth As Short, ByRef Resultado() As String)
        Dim XChN As XmlNode
        Dim WPath_Hijo As String

        WPath_Hijo = WPath
        For Each XChN In XCh.ChildNodes
            If InStr(WPath_Hijo, "/OrgnlEndToEndId") > 0 And XChN.Name = "#text" Then
                ReDim Preserve Resultado(UBound(Resultado) + 1)
                Resultado(UBound(Resultado)) = XChN.Value
            End If
            If InStr(WPath_Hijo, "/InstdAmt") > 0 And XChN.Name = "#text" Then
                ReDim Preserve Resultado(UBound(Resultado) + 1)
                Resultado(UBound(Resultado)) = XChN.Value
            End If
            Recorre_Nodos_Devoluciones(WPath_Hijo & "/" & XChN.Name, XChN, Depth + 1, Resultado)
        Next XChN
    End Sub

End Module
