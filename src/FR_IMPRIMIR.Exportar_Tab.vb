Partial Public Class FR_IMPRIMIR
    Inherits System.Windows.Forms.Form

    ' Datos de impresión
    '
    Private Sub Exportar_Tab_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Exportar_Tab.Click
        If Version7.Listado_Autorizado(Listado.Text) = False Then Exit Sub
        Cursor.Current = Cursors.WaitCursor
        Dim Dts As System.Data.DataSet
        Dim Ds_Resultados As System.Data.DataSet
        Dim Campos As String
        Dim Alias_Tabla As String
        Dim Tipo_Separ As String
        Dim Where As String
        Dim Vec_Campos() As String
        Dim Nombres_Par As String
        Dim Fic_Export_Resultados As String = ""
        '
        Dts = Nothing
        Campos = ""
        Nombres_Par = ""
        Alias_Tabla = ""
        ' Tipo_Separ is passed to Comun_Publico.Exportar_Tabulaciones as "S" or "N", following the
        ' Abre_Fic check box.
        If Abre_Fic.Checked Then
            Tipo_Separ = "S"
        Else
            Tipo_Separ = "N"
        End If
        Dim A As Integer
        Dim B As Integer
        ' Diferente stays True whenever the columns and rows must come from a database query. It
        ' becomes False only when an XML listing other than L11 or L12 reuses the rows already
        ' held in Comun_Publico.Ds_Comun.
        Dim Diferente As Boolean = True
        Dim Existe As Boolean
        Dim Selec() As System.Data.DataRow
        ' For XML listings, L11 and L12 take their table names from View_Change_Loc. Vec_Campos(1)
        ' is the first table, and for L12 Vec_Campos(3) is joined to it on the DOC, TIP and NUM
        ' keys. The export code gets a C or P suffix depending on whether Listado_Origen contains
        ' "C.".
        If Version7.Tabla_Es_Xml(Listado_Origen) Then
            Select Case Mid(Listado_Origen, 1, 3)
                Case "L11"
                    Vec_Campos = Comun_Publico.Get_Campos(View_Change_Loc)
                    Alias_Tabla = Vec_Campos(1)
                    If InStr(Listado_Origen, "C.") > 0 Then
                        Fic_Export_Resultados = "L11C"
                    Else
                        Fic_Export_Resultados = "L11P"
                    End If
                    GoTo Prepara
                Case "L12"
                    Vec_Campos = Comun_Publico.Get_Campos(View_Change_Loc)
                    Alias_Tabla = Vec_Campos(1) & " INNER JOIN " & Vec_Campos(3) & " ON DOCL11 = DOCL12 AND TIPL11 = TIPL12 AND NUML11 = NUML12"
                    If InStr(Listado_Origen, "C.") > 0 Then
                        Fic_Export_Resultados = "L12C"
                    Else
                        Fic_Export_Resultados = "L12P"
                    End If
                    GoTo Prepara
                ' If Ds_Comun is Nothing here, Diferente stays True and Alias_Tabla is derived
                ' from the listing name below, so a query is still run.
                Case Else ' VER FICHEROS XLS Y CONTROL
                    If Not IsNothing(Comun_Publico.Ds_Comun) Then
                        Dts = Comun_Publico.Ds_Comun
                        Diferente = False
                    End If
            End Select
        End If
Prepara:
        ' Derives the alias from the listing name. It removes "*", removes "_" and "." only when
        ' both appear, then removes RPT. For example, "CRC_010.RPT" becomes "CRC010RPT" and then
        ' "CRC010". The same string becomes the export code looked up in CFGEXP.
        If Alias_Tabla = "" Then
            Alias_Tabla = Listado_Origen
            Alias_Tabla = Replace(Alias_Tabla, "*", "")
            If InStr(Alias_Tabla, "_") > 0 And InStr(Alias_Tabla, ".") > 0 Then
                Alias_Tabla = Replace(Alias_Tabla, "_", "")
                Alias_Tabla = Replace(Alias_Tabla, ".", "")
            End If
            Alias_Tabla = Replace(Alias_Tabla, ".RPT", "")
            Alias_Tabla = Replace(Alias_Tabla, "RPT", "")
            Fic_Export_Resultados = Alias_Tabla
        Else
            ' Applies the View_Change_Loc substitutions in pairs: each entry at index 1, 3, 5 and
            ' so on is replaced in the alias by the entry after it.
            If View_Change_Loc <> "" Then
                Vec_Campos = Comun_Publico.Get_Campos(View_Change_Loc)
                For A = 1 To UBound(Vec_Campos) Step 2
                    Alias_Tabla = Replace(Alias_Tabla, Vec_Campos(A), Vec_Campos(A + 1))
                Next
            End If
        End If
        ' Expands known short aliases into a full FROM clause with their joins, so the schema and
        ' the final SELECT also cover the detail and related tables. Any other alias is used as it
        ' stands.
        Select Case Alias_Tabla
            Case "ART"
                Alias_Tabla = "ART LEFT OUTER JOIN PRM ON CODART = ARTPRM AND PROART = PROPRM LEFT OUTER JOIN PRO ON CODPRO = PROPRM "
            Case "CRC"
                Alias_Tabla = "VI_CRC_DRC AS CRC INNER JOIN ART ON CODDRC = CODART LEFT OUTER JOIN CLN ON CLICRC = CLICLN AND CODDRC = ARTCLN"
            Case "CPC"
                Alias_Tabla = "VI_CPC_DPC AS CPC INNER JOIN ART ON CODDPC = CODART"
            Case "CAC"
                Alias_Tabla = "VI_CAC_DAC AS CAC INNER JOIN ART ON CODDAC = CODART"
            Case "CFC"
                Alias_Tabla = "VI_CFC_DFC AS CFC INNER JOIN ART ON CODDFC = CODART"
            Case "CRP"
                Alias_Tabla = "VI_CRP_DRP AS CRP INNER JOIN ART ON CODDRP = CODART LEFT OUTER JOIN PRM ON PROCRP = PROPRM AND CODDRP = ARTPRM"
            Case "CPP"
                Alias_Tabla = "VI_CPP_DPP AS CPP INNER JOIN ART ON CODDPP = CODART LEFT OUTER JOIN PRM ON PROCPP = PROPRM AND CODDPP = ARTPRM"
            Case "CAP"
                Alias_Tabla = "VI_CAP_DAP AS CAP INNER JOIN ART ON CODDAP = CODART LEFT OUTER JOIN PRM ON PROCAP = PROPRM AND CODDAP = ARTPRM"
            Case "CFP"
                Alias_Tabla = "VI_CFP_DFP AS CFP INNER JOIN ART ON CODDFP = CODART LEFT OUTER JOIN PRM ON PROCFP = PROPRM AND CODDFP = ARTPRM"
            Case "CTAR"
                Alias_Tabla = "CTAR LEFT OUTER JOIN DTAR ON CODCTAR = CODDTAR LEFT OUTER JOIN DTAP ON CODCTAR = CODDTAP "
            Case "CCO"
                Alias_Tabla = "CCO INNER JOIN DCO ON CODCCO = CCODCO "
            Case "CVCCO"
                Alias_Tabla = "CVCCO INNER JOIN DVCCO ON NUMCVCCO = NUMDVCCO "
            Case "CEN"
                Alias_Tabla = "CEN INNER JOIN DEN ON NUMCEN = NUMDEN "
            Case "CRR"
                Alias_Tabla = "CRR INNER JOIN DRR ON NUMCRR = NUMDRR "
            Case "CFA"
                Alias_Tabla = "CFA LEFT OUTER JOIN DF1 ON DOCCFA = DOCDF1 AND TIPCFA = TIPDF1 AND NUMCFA = CFADF1 LEFT OUTER JOIN DF2 ON DOCCFA = DOCDF2 AND TIPCFA = TIPDF2 AND NUMCFA = CFADF2 "
            Case "CHO"
                Alias_Tabla = "CHO INNER JOIN DHO ON NUMCHO = NUMDHO "
            Case "DOP"
                Alias_Tabla = "DOP "
            Case "CPA"
                Alias_Tabla = "CPA LEFT OUTER JOIN DPA ON DOCCPA = DOCDPA AND TIPCPA = TIPDPA AND NUMCPA = NUMDPA LEFT OUTER JOIN DPD ON DOCCPA = DOCDPD AND TIPCPA = TIPDPD AND NUMCPA = NUMDPD "
            Case "CPK"
                Alias_Tabla = "CPK INNER JOIN DPK ON ARTCPK = ARTDPK AND TIPCPK = TIPDPK "
            Case "CPL"
                Alias_Tabla = "CPL INNER JOIN DPL ON DOCCPL = DOCDPL AND TIPCPL = TIPDPL AND NUMCPL = NUMDPL "
            Case "WCPE"
                Alias_Tabla = "WCPE INNER JOIN WDPE ON NUMWCPE = NUMWDPE "
            Case "CDCTC"
                Alias_Tabla = "CDCTC LEFT OUTER JOIN DDCTC ON DOCCDCTC = DOCDDCTC AND TIPCDCTC = TIPDDCTC AND SERCDCTC = SERDDCTC AND NUMCDCTC = NUMDDCTC "
            Case "CDPTC"
                Alias_Tabla = "CDPTC LEFT OUTER JOIN DDPTC ON DOCCDPTC = DOCDDPTC AND TIPCDPTC = TIPDDPTC AND SERCDPTC = SERDDPTC AND NUMCDPTC = NUMDDPTC "
            Case "CAR"
                Alias_Tabla = "CAR LEFT OUTER JOIN CLI ON CLICAR = CODCLI"
            Case "CPR"
                Alias_Tabla = "CPR LEFT OUTER JOIN PRO ON PROCPR = CODPRO"
        End Select
        ' The WHERE 1=0 query returns no rows but gives the column schema of the FROM clause. That
        ' schema drives the default field list and the later field check.
        If Diferente Then
            Dim Q As String
            Q = "SELECT * FROM " & Alias_Tabla & " WHERE 1=0"
            Dts = Datos.Sel(Q, "", "", False, False, "", "", False)
            If Dts.Tables.Count = 0 Then
                MsgBox("Fichero incorrecto. No es posible la exportación")
                Cursor.Current = Cursors.Arrow
                Exit Sub
            End If
        End If
        ' Builds two parallel comma lists: Campos holds column names and Nombres_Par holds
        ' headings. Byte-typed columns are skipped. A column whose DsCOL heading (TXTCOL) reads
        ' "NO USADO" is left out of both lists. A column with no DsCOL row uses its own name as
        ' its heading.
        For A = 0 To Dts.Tables(0).Columns.Count - 1
            If InStr(Dts.Tables(0).Columns(A).DataType.ToString, ".Byte") = 0 Then
                Selec = Comun_Publico.DsCOL.Tables(0).Select("NOMCOL='" & Dts.Tables(0).Columns(A).ColumnName & "'")
                If UBound(Selec) <> -1 Then
                    If UCase(Comun_Publico.Cadena(Selec(0).Item("TXTCOL"))) = "NO USADO" Then GoTo Sigue
                    Nombres_Par = Nombres_Par & Selec(0).Item("TXTCOL") & ","
                Else
                    Nombres_Par = Nombres_Par & Dts.Tables(0).Columns(A).ColumnName & ","
                End If
                Campos = Campos & Dts.Tables(0).Columns(A).ColumnName & ","
Sigue:
            End If
        Next
        ' Drops the trailing comma left by the loop in each list.
        Campos = Mid(Campos, 1, Len(Campos) - 1)
        Nombres_Par = Mid(Nombres_Par, 1, Len(Nombres_Par) - 1)
' Looks up the saved export definition for this code, for either the current user or XTODOS. The
' label is the return point after the definition screen has been opened.
repite23456:
        Dim Dfg As String
        Dfg = "SELECT * FROM CFGEXP WHERE CODCFGEXP = '" & Replace(Fic_Export_Resultados, "'", "''") & "' AND (USUCFGEXP = 'XTODOS' OR USUCFGEXP = '" & Replace(Comun_Publico.Glo_Usu, "'", "''") & "')"
        Ds_Resultados = Datos.Sel(Dfg, "", "", False, False, "", "", False)
        If Ds_Resultados.Tables(0).Rows.Count = 0 Then
            ' With no definition, the user may open M-CFGEXP prefilled with the code, user, a name
            ' and the default field and heading lists; the lookup then runs again. Declining goes
            ' on to export with the default lists.
            If vbYes = MsgBox("No existe ninguna definición de exportación del fichero " & Alias_Tabla & vbCrLf & "¿Desea crearla ahora?", MsgBoxStyle.YesNo) Then
                Comun_Publico.Comm_Pantalla_Acciones = "(BOT-HER-ALT)(FUN-ASIGNACION=CODCFGEXP|" & Fic_Export_Resultados & ")(FUN-ASIGNACION=USUCFGEXP|" & Comun_Publico.Glo_Usu & ")(FUN-ASIGNACION=NOMCFGEXP|EXPORTACIÓN DE " & Fic_Export_Resultados & ")(FUN-ASIGNACION=CAMCFGEXP|" & Campos & ")(FUN-ASIGNACION=COLCFGEXP|" & Nombres_Par & ")"
                Comun_Publico.Comm_Pantalla = "M-CFGEXP"
                Comun_Publico.Abre_Form(Comun_Publico.Comm_Pantalla, False, True)
                GoTo repite23456
            Else
                GoTo Salir2
            End If
        ElseIf Ds_Resultados.Tables(0).Rows.Count > 1 Then
            MsgBox("Elija el formato que desee usar para exportación y teclee <intro> o pinche en el botón de Enviar")
            ' With several definitions, the user picks one in M-CFGEXP. The chosen line number is
            ' read from element 5 of the fields in Comm_Envio and used to reload that single row.
            Comun_Publico.Comm_Pantalla_Acciones = "(FUN-PREP-ENVIO=FR_IMPRIMIR|M-CFGEXP|0|#T-01|LINCFGEXP)(BOT-HER-BUS)(FUN-ASIGNACION=CODCFGEXP|" & Fic_Export_Resultados & ")(FUN-ASIGNACION=USUCFGEXP|" & Comun_Publico.Glo_Usu & "#p#XTODOS)(BOT-HER-ACE)"
            Comun_Publico.Comm_Pantalla = "M-CFGEXP"
            Comun_Publico.Abre_Form(Comun_Publico.Comm_Pantalla, False, True)
            Vec_Campos = Comun_Publico.Get_Campos(Comun_Publico.Comm_Envio)
            If UBound(Vec_Campos) >= 5 Then
                Dfg = "SELECT * FROM CFGEXP WHERE (USUCFGEXP = '" & Replace(Comun_Publico.Glo_Usu, "'", "''") & "' OR USUCFGEXP = 'XTODOS') AND CODCFGEXP = '" & Replace(Fic_Export_Resultados, "'", "''") & "' AND LINCFGEXP = " & Comun_Publico.Valor(Comun_Publico.Get_Campos(Comun_Publico.Comm_Envio)(5)) & " ORDER BY USUCFGEXP"
                Ds_Resultados = Datos.Sel(Dfg, "", "", False, False, "", "", False)
                If Ds_Resultados.Tables(0).Rows.Count = 0 Then
                    MsgBox("No pudo cargar la definición de exportación")
                    Exit Sub
                Else
                    If Not Comun_Publico.Nada(Ds_Resultados.Tables(0).Rows(0).Item("CAMCFGEXP"), False) Then Campos = Ds_Resultados.Tables(0).Rows(0).Item("CAMCFGEXP")
                    If Not Comun_Publico.Nada(Ds_Resultados.Tables(0).Rows(0).Item("COLCFGEXP"), False) Then Nombres_Par = Ds_Resultados.Tables(0).Rows(0).Item("COLCFGEXP")
                End If

            Else
                MsgBox("No pudo cargar la definición de exportación")
                Exit Sub
            End If
        Else
            ' With exactly one definition, its stored field and heading lists replace the
            ' defaults, but only where the stored values are not empty.
            If Not Comun_Publico.Nada(Ds_Resultados.Tables(0).Rows(0).Item("CAMCFGEXP"), False) Then Campos = Ds_Resultados.Tables(0).Rows(0).Item("CAMCFGEXP")
            If Not Comun_Publico.Nada(Ds_Resultados.Tables(0).Rows(0).Item("COLCFGEXP"), False) Then Nombres_Par = Ds_Resultados.Tables(0).Rows(0).Item("COLCFGEXP")
        End If

Salir2:
        ' Every field in the chosen list is cleared of line breaks and checked against the schema
        ' columns. One unknown field stops the export with a warning, so a stored definition must
        ' only name columns of this FROM clause.
        Dim Lista_Select As String = ""
        Vec_Campos = Comun_Publico.Get_Campos_Coma(Campos)
        For A = 1 To UBound(Vec_Campos)
            Vec_Campos(A) = Version7.Quita_Intros(Vec_Campos(A))
            Vec_Campos(A) = Comun_Publico.Cadena(Vec_Campos(A))
            If Dts.Tables(0).Columns.IndexOf(Vec_Campos(A)) = -1 Then
                MsgBox("AVISO IMPORTANTE: El campo " & Vec_Campos(A) & " no pertenece a los datos", MsgBoxStyle.Critical)
                Cursor.Current = Cursors.Arrow
                Exit Sub
            End If
            If Lista_Select <> "" Then Lista_Select = Lista_Select & ","
            Lista_Select = Lista_Select & Vec_Campos(A)
        Next
        If Diferente Then
            ' The query path reuses Condiciones_Glo with the L11. and L12. prefixes removed. It
            ' falls back to 1=1 when the conditions are empty and converts them with
            ' Condicion_Crystal_Sql before selecting just the chosen fields.
            Where = Condiciones_Glo
            Where = Replace(Where, "L11.", "")
            Where = Replace(Where, "L12.", "")
            If Comun_Publico.Nada(Where, False) Then Where = "1=1"
            Where = Comun_Publico.Condicion_Crystal_Sql(Where)
            ' ARA is joined with ART only here, after the field check has run against the bare ARA
            ' schema.
            If Alias_Tabla = "ARA" Then Alias_Tabla = "ARA INNER JOIN ART ON ARTARA = CODART"
            Dts = Datos.Sel("SELECT " & Lista_Select & " FROM " & Alias_Tabla & " WHERE " & Where, "", "", False, False, "", "", False)
        Else
' The shared data set path removes every column that is not in the chosen list, comparing
' case-insensitively. After each removal the scan restarts from column 0 because the indexes
' shift. It ends when a full pass removes nothing.
bucle:
            Do
                For A = 0 To Dts.Tables(0).Columns.Count - 1
                    Existe = False
                    For B = 1 To UBound(Vec_Campos)
                        If UCase(Vec_Campos(B)) = UCase(Dts.Tables(0).Columns(A).ColumnName) Then Existe = True
                    Next
                    If Existe = False Then
                        Dts.Tables(0).Columns.Remove(Dts.Tables(0).Columns(A).ColumnName)
                        GoTo bucle
                    End If
                Next
                Exit Do
            Loop
        End If
        ' A path ending in a backslash gets RESULT as its file name, and .TXT is always appended.
        If Strings.Right(Fic_Exportar.Text, 1) = "\" Then Fic_Exportar.Text = Fic_Exportar.Text & "RESULT"
        Comun_Publico.Exportar_Tabulaciones(Trim(Fic_Exportar.Text) & ".TXT", Dts, Tipo_Separ, Nombres_Par, Campos)
        ' Clears the shared data set so a later export or preview does not reuse these rows.
        Comun_Publico.Ds_Comun = Nothing
        Cursor.Current = Cursors.Arrow
    End Sub
    Private Sub Conf_Export_Click(sender As Object, e As EventArgs) Handles Conf_Export.Click
        ' Opens M-CFGEXP already searched for the current user's definitions and the XTODOS ones.
        Comun_Publico.Comm_Pantalla = "M-CFGEXP"
        Comun_Publico.Comm_Pantalla_Acciones = "(BOT-HER-BUS)(FUN-ASIGNACION=USUCFGEXP|" & Comun_Publico.Glo_Usu & "#p#XTODOS)(BOT-HER-ACE)"
        Comun_Publico.Abre_Form(Comun_Publico.Comm_Pantalla, False, True)
    End Sub
    Private Sub Ayuda_Excel_Click(sender As Object, e As EventArgs) Handles Ayuda_Excel.Click
        ' Opens the topic named by Cadena("A-X-EXCEL") inside Ayuda.chm in the WsofysPath folder.
        Dim Ayudas As System.Windows.Forms.HelpProvider = New HelpProvider()
        Ayudas.HelpNamespace = Comun_Publico.WsofysPath & "\Ayuda.chm"
        Help.ShowHelp(Me, Ayudas.HelpNamespace, "Ayuda.chm::/" & Comun_Publico.Cadena("A-X-EXCEL") & ".htm")
    End Sub
    '
End Class
