' Fills the form's text boxes with their default values, clears the screen between records, loads
' search values, and provides maintenance tools that find or replace a string across fields and
' grid rows, delete rows by code and copy one screen definition to another. Pon_Defecto does the
' per-box default work: Scr_Defecto, Textos_Libres_Defecto and Textos_Lista_Defecto pick which
' boxes in MTxt get it. Scr_Init clears boxes with Desactiva_TextChange raised, then applies
' free-box defaults unless it is only moving through a list. The shared flags Texto_Tecleado,
' Haciendo_Scr_Defecto and Defecto_Enlazados_Cambiados are reset around these passes.
Imports System.Data.OleDb
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine
Partial Public Class FR_MANT
    Inherits System.Windows.Forms.Form

#Region "GENERALES O DECLARACIONES"

#End Region

#Region "DEFECTO, MOVIMIENTO DE PANTALLA, BÚSQUEDA"

    ''' <summary>
    ''' Applies defaults to the boxes bound to grid GridNum, then runs Haz_Enlazas for boxes with an
    ''' En1 link. It warns when a Unique column named in the grid's Con string has no Def, except on
    ''' screen U-DPCM.
    ''' </summary>
    Private Sub Textos_Lista_Defecto(ByVal GridNum As Short)
        Texto_Tecleado = ""
        For I As Short = 0 To UBound(MTxt) - 1
            If MTxt(I).Lis <> "" Then
                If Gi(MTxt(I).Lis) = GridNum Then
                    If Campos_Grid(Gi(MTxt(I).Lis)).Columns(MTxt(I).Nombre).Unique AndAlso MTxt(I).Def = "" AndAlso InStr(Grid(Gi(MTxt(I).Lis)).Con, MTxt(I).Nombre) > 0 AndAlso Pantalla <> "U-DPCM" Then
                        MsgBox("AVISO: El texto " & MTxt(I).Nombre & " debería tener un valor por defecto para poder añadir líneas")
                    End If
                    Pon_Defecto(MTxt(I).Nombre)
                    If MTxt(I).En1 <> "" Then Haz_Enlazas(MTxt(I), True, False)
                End If
            End If
        Next
    End Sub

    Private Sub Textos_Libres_Defecto()
        For I As Short = 0 To UBound(MTxt) - 1
            ' Boxes whose name is no longer than Lfic are skipped. And binds tighter than Or, so
            ' the test reads Fic = "" Or (Lis = "" And suffix <> Fic): with Lfic 3 and Fic "ART",
            ' "CODART" ends in "ART" and is skipped, but when Fic is empty every longer box,
            ' grid-bound ones included, gets its default.
            If Len(MTxt(I).Nombre) > Lfic Then
                If Fic = "" Or MTxt(I).Lis = "" And Mid(MTxt(I).Nombre, Len(MTxt(I).Nombre) - Lfic + 1, Lfic) <> Fic Then Pon_Defecto(MTxt(I).Nombre)
            End If
        Next
    End Sub

    Private Sub Scr_Defecto()
        ' Haciendo_Scr_Defecto stays True only while the free boxes (empty Lis) receive defaults,
        ' and the changed-links list is cleared before and after.
        Defecto_Enlazados_Cambiados = "" : Texto_Tecleado = "" : Haciendo_Scr_Defecto = True
        For I As Short = 0 To UBound(MTxt) - 1
            If MTxt(I).Lis = "" Then Pon_Defecto(MTxt(I).Nombre)
        Next
        Defecto_Enlazados_Cambiados = "" : Haciendo_Scr_Defecto = False
    End Sub

    Private Sub Pon_Defecto(ByVal Txt As String)
        Dim Dato_Ant As String, Defecto As String, Prim_Car As String
        Dim E As New EventArgs
        ' Names starting with "ENL_" never receive a default.
        If Mid(Txt, 1, 4) = "ENL_" Then Exit Sub
        Dato_Ant = MTxt(ITxt(Txt)).Text
        Dim DatosAnt As Boolean
        ' Grid-bound boxes always count as having previous data; free boxes use the form-wide
        ' Datos_ant.
        If MTxt(ITxt(Txt)).Lis <> "" Then
            DatosAnt = True
        Else
            DatosAnt = Datos_ant
        End If
        ' En la búsqueda no se pone valor por defecto en la pantalla (M), responsables o firmas (S) si ya existía
        If Not (MTxt(ITxt(Txt)).Rep = "F" And MTxt(ITxt(Txt)).Text <> "") And
                                    (Not DatosAnt And Cadena(Fila_Frm(0).Item("TIPFRM")) = "M" Or MTxt(ITxt(Txt)).Rep <> "S" Or Nada(MTxt(ITxt(Txt)).Text, False)) Then
            ' Reached unless the box is Rep "F" with text, and only if there is no previous data
            ' on an "M" form, the box is not Rep "S", or its text is empty.
            Defecto = MTxt(ITxt(Txt)).Def
            If Defecto <> "" Then
                ' Symbols are translated first, then field references, so a default can name other
                ' fields.
                Defecto = Traduce_Campos(Traduce_Simbolos(Defecto, True), False)
                Prim_Car = Mid(Defecto, 1, 1)
                ' A default beginning with "=" assigns nothing here but still reaches the
                ' unchanged-text check below.
                If Prim_Car <> "=" Then
                    ' A default starting with "(" is evaluated by Procesa_Funcion and its result
                    ' becomes the text.
                    If Mid(Defecto, 1, 1) = "(" Then
                        MTxt(ITxt(Txt)).Text = Procesa_Funcion(Defecto)
                    Else
                        ' For date boxes (Tip "F") a default that is not already a date goes
                        ' through mk_fec.
                        If Defecto <> "" And MTxt(ITxt(Txt)).Tip = "F" Then
                            If Not IsDate(Defecto) Then Defecto = mk_fec(Defecto)
                        End If
                        ' The literal "NULL" leaves the current text untouched.
                        If Defecto <> "NULL" Then
                            Defecto = Traduce_Campos(Defecto, False)
                            MTxt(ITxt(Txt)).Text = Defecto
                        End If
                    End If
                End If
                ' If the text ended up equal to its old value no TextChanged event fires, so the
                ' matching handler is called directly to let dependent logic run anyway.
                If MTxt(ITxt(Txt)).Text = Dato_Ant Then
                    If MTxt(ITxt(Txt)).Lis <> "" Then GridText_TextChanged(MTxt(ITxt(Txt)), E) Else Text_TextChanged(MTxt(ITxt(Txt)), E)
                End If
            Else
                If MTxt(ITxt(Txt)).Rep <> "F" Then
                    ' InStr matches substrings, so a name contained in any name already listed in
                    ' Defecto_Enlazados_Cambiados is also skipped.
                    If InStr(Defecto_Enlazados_Cambiados, Txt) <= 0 Then
                        If MTxt(ITxt(Txt)).Rep = "S" Then
                            Text_TextChanged(MTxt(ITxt(Txt)), E)
                        Else
                            If MTxt(ITxt(Txt)).Def <> "NULL" Then MTxt(ITxt(Txt)).Text = ""
                        End If
                    End If
                End If
            End If
        Else
            ' When the default is skipped for a Rep "S" box, its column caption is passed through
            ' Set_Campos_Mod and its links are refreshed.
            If MTxt(ITxt(Txt)).Rep = "S" Then
                Campos.Columns(Txt).Caption = Set_Campos_Mod(Campos.Columns(Txt).Caption, True, Campos.Columns(Txt).ColumnName)
                If MTxt(ITxt(Txt)).En1 <> "" AndAlso MTxt(ITxt(Txt)).Rep = "S" Then Haz_Enlazas(MTxt(ITxt(Txt)), True, False)
            End If
        End If
        ' Any value longer than Max is cut to Max characters; in development builds a warning is
        ' shown first, except on screen U-COM-PORT.
        If Len(MTxt(ITxt(Txt)).Text) > MTxt(ITxt(Txt)).Max Then
            If Glo_Desarrollo Or Glo_DesarrolloBraletro Then If Pantalla <> "U-COM-PORT" Then MsgBox("**** AVISO IMPORTANTE **** Texto " & MTxt(ITxt(Txt)).Nombre & " EL VALOR POR DEFECTO ES MÁS LARGO QUE EL MAXTXT #" & MTxt(ITxt(Txt)).Text & "# MAX:" & CStr(MTxt(ITxt(Txt)).Max))
            MTxt(ITxt(Txt)).Text = Mid(MTxt(ITxt(Txt)).Text, 1, MTxt(ITxt(Txt)).Max)
        End If
    End Sub

    ''' <summary>
    ''' Clears the screen; Moviendo_Lista keeps some values while stepping through a list, and
    ''' Refresca_Grids reloads the grids afterwards.
    ''' </summary>
    Private Sub Scr_Init(ByVal Refresca_Grids As Boolean, ByVal Moviendo_Lista As Boolean)
        Dim I, J As Short
        Texto_Tecleado = ""
        ' Handlers stay off while boxes are blanked so clearing does not trigger change logic.
        Desactiva_TextChange = True : Acumula_Cambios = False
        For I = 0 To UBound(MCua) - 1
            For J = 0 To MCua(I).Controls.Count - 1
                ' Every child of each MCua container is cast to RadioButton; any other control
                ' type there would throw.
                DirectCast(MCua(I).Controls(J), RadioButton).Checked = False
            Next
        Next
        For I = 0 To UBound(MTxt) - 1
            ' Rep "F" boxes are never cleared; Rep "S" boxes and, on a new record, boxes whose Def
            ' contains "FUN-" are cleared only while searching or accepting.
            If MTxt(I).Rep <> "F" And (Buscando Or Aceptando Or (MTxt(I).Rep <> "S" And Not (Es_Alta And InStr(MTxt(I).Def, "FUN-") > 0))) Then
                If Mid(MTxt(I).Nombre, 1, 4) <> "ENL_" Then
                    If Moviendo_Lista Then
                        ' While moving through a list, a box is kept when its caption maps to 1 in
                        ' Campos_Tab and Es_Del_Fichero says it is not of the file.
                        If Not (Campos_Tab(Campos.Columns(MTxt(I).Nombre).Caption) = 1 And Not Es_Del_Fichero(MTxt(I).Nombre, "")) Then MTxt(I).Text = ""
                    Else
                        MTxt(I).Text = ""
                    End If
                Else
                    ' Link boxes ("ENL_") are reset to "0" only while moving through a list.
                    If Moviendo_Lista Then MTxt(I).Text = "0"
                End If
            End If
        Next
        Desactiva_TextChange = False
        ' Defaults are applied only on a full clear, after handlers are re-enabled so they fire.
        If Not Moviendo_Lista Then Textos_Libres_Defecto()
        If Refresca_Grids Then Actualiza_Grids(True, False)
        Pantalla_Limpia = True
    End Sub

    Private Sub Busqueda_Defecto()
        Desactiva_TextChange = True
        For I As Short = 0 To UBound(MTxt) - 1
            ' Each selected box gets the result of evaluating its Bus expression; Rep "F" boxes
            ' qualify only when searching and still empty.
            If (MTxt(I).Rep <> "F" Or (Buscando And MTxt(I).Text = "")) And (Buscando Or MTxt(I).Rep <> "S" And Not (Es_Alta And InStr(MTxt(I).Def, "FUN-") > 0)) Then MTxt(I).Text = Procesa_Funcion(MTxt(I).Bus)
        Next
        Desactiva_TextChange = False
    End Sub

#End Region

#Region "BÚSQUEDA DE UN TEXTO EN UNA PANTALLA"

    Private Sub Busca_Texto(ByVal Texto As String)
        Dim I, J, K, L, W As Short
        Dim Fecha As String, Txt As MiTextbox, Partes() As String, Texto2 As String, Texto3 As String
        Dim Procesar As Boolean
        ' The timestamp gives each report its own file name under WsofysPath.
        Fecha = Format(Date.Now, "yyyyMMddHHmmssms")
        FileOpen(1, WsofysPath & "\WTEXTO_" & Fecha & ".TXT", OpenMode.Output)
        ' MTxt is indexed by the column position in Campos, so both are expected to line up;
        ' grid-bound boxes and AVIFRM are skipped.
        For J = 0 To Campos.Columns.Count - 1
            Txt = MTxt(J)
            If Txt.Nombre <> "AVIFRM" And Txt.Lis = "" And InStr(Txt.Text, Texto) > 0 Then
                PrintLine(1, "### Campo : " & formato(Txt.Nombre, "", 15) & " : " & Txt.Text)
                PrintLine(1, "")
            End If
        Next
        ' Each row is loaded with Edita_linea as CurrentRowIndex advances, so
        ' Clave_Txt_Grid_Textos reflects the row being reported; the "CSS" grid is skipped.
        For I = 1 To Tot_Grids
            Procesar = True
            If Grid(I).Nombre = "CSS" Then Procesar = False
            If Procesar Then
                Grid(I).CurrentRowIndex = 0
                For L = 0 To GridDs(I).Tables(0).Rows.Count - 1
                    Edita_linea(I)
                    For K = 0 To GridDs(I).Tables(0).Columns.Count - 1
                        If InStr(Cadena(GridDs(I).Tables(0).Rows(L).Item(K)), Texto) > 0 Then
                            Texto2 = "### Lista(" & Trim(Grid(I).Nombre) & ") [" & Clave_Txt_Grid_Textos(I) & " " & GridDs(I).Tables(0).Columns(K).ColumnName & "] "
                            ' Values over 200 characters are split with Get_Partes and scanned
                            ' from index 1; a part without a match is retried with the outer
                            ' parentheses removed, so "(ABC)", "(ABC" and "ABC)" all become "ABC".
                            If Len(GridDs(I).Tables(0).Rows(L).Item(K)) > 200 Then
                                Partes = Get_Partes(GridDs(I).Tables(0).Rows(L).Item(K))
                                For W = 1 To UBound(Partes)
                                    If InStr(Partes(W), Texto) > 0 Then
                                        PrintLine(1, Texto2 & " : ...(" & Partes(W) & ")...")
                                        PrintLine(1, "")
                                    Else
                                        Texto3 = Texto
                                        If Mid(Texto3, 1, 1) = "(" And Mid(Texto3, Len(Texto3), 1) = ")" Then
                                            Texto3 = Mid(Texto3, 2, Len(Texto3) - 2)
                                        Else
                                            If Mid(Texto3, 1, 1) = "(" Then Texto3 = Mid(Texto3, 2, Len(Texto3))
                                            If Mid(Texto3, Len(Texto3), 1) = ")" Then Texto3 = Mid(Texto3, 1, Len(Texto3) - 1)
                                        End If
                                        If InStr(Partes(W), Texto3) > 0 Then
                                            PrintLine(1, Texto2 & " : ..." & Partes(W) & "...")
                                        End If
                                    End If
                                Next
                            Else
                                PrintLine(1, Texto2 & Trim(GridDs(I).Tables(0).Columns(K).ColumnName) & " : " & GridDs(I).Tables(0).Rows(L).Item(K))
                                PrintLine(1, "")
                            End If
                        End If
                    Next
                    Grid(I).CurrentRowIndex += 1
                Next
            End If
        Next
        ' Every grid is returned to its first row and that row reloaded.
        For I = 1 To Tot_Grids
            Grid(I).CurrentRowIndex = 0
            Edita_linea(I)
        Next
        FileClose(1)
        Shell("NOTEPAD " & WsofysPath & "\WTEXTO_" & Fecha & ".TXT", AppWinStyle.MaximizedFocus)
    End Sub

    ''' <summary>
    ''' Replaces Texto1 with Texto2 in editable free boxes and in every grid cell that contains it,
    ''' saving each changed row.
    ''' </summary>
    Private Sub Cambia_Texto(ByVal Texto1 As String, ByVal Texto2 As String)
        Dim I, J, L As Short, Txt As MiTextbox, M As Boolean
        For I = 0 To Campos.Columns.Count - 1
            Txt = MTxt(I)
            If Not Txt.ReadOnly And Txt.Lis = "" And InStr(Txt.Text, Texto1) > 0 Then Txt.Text = Replace(Txt.Text, Texto1, Texto2)
        Next
        For I = 1 To Tot_Grids
            Grid(I).CurrentRowIndex = 0
            For J = 0 To GridDs(I).Tables(0).Rows.Count - 1
                M = False
                For L = 0 To GridDs(I).Tables(0).Columns.Count - 1
                    If InStr(Cadena(GridDs(I).Tables(0).Rows(J).Item(L)), Texto1) > 0 Then
                        ' Both statements follow the If, so a row is loaded only on its first
                        ' match; the edit goes through the column's text box, not the dataset.
                        If Not M Then Edita_linea(I) : M = True
                        Txt = Texto(GridDs(I).Tables(0).Columns(L).ColumnName)
                        If Not Txt.ReadOnly Then Txt.Text = Replace(Txt.Text, Texto1, Texto2)
                    End If
                Next
                ' A row that fails Graba_Detalle is cancelled so the grid is not left mid-edit.
                If M Then If Not Graba_Detalle(I, True, True) Then Cancela_Detalle(I, "")
                Grid(I).CurrentRowIndex += 1
            Next
        Next
        For I = 1 To Tot_Grids
            Grid(I).CurrentRowIndex = 0
            Edita_linea(I)
        Next
    End Sub

    ''' <summary>
    ''' Runs only when not on SqlServer; a non-numeric code exits because it is placed unquoted in
    ''' the statement.
    ''' </summary>
    Private Sub Borra_Pcl(ByVal Codigo As String)
        Dim Consulta As String
        If Not SqlServer Then
            If Not IsNumeric(Codigo) Then Exit Sub
            Consulta = "DELETE FROM PCL WHERE CLIPCL = " & Codigo
            Sql(Consulta, Cnn, False, True)
        End If
    End Sub

    Private Sub Borra_Ppl(ByVal Codigo As String)
        Dim Consulta As String
        If Not SqlServer Then
            If Not IsNumeric(Codigo) Then Exit Sub
            Consulta = "DELETE FROM PPL WHERE PROPPL = " & Codigo
            Sql(Consulta, Cnn, False, True)
        End If
    End Sub

    Private Sub Borra_Pal(ByVal Codigo As String)
        Dim Consulta As String
        If Not SqlServer Then
            ' The code is quoted with apostrophes doubled, so no numeric check is needed here.
            Consulta = "DELETE FROM PAL WHERE ARTPAL = '" & Replace(Codigo, "'", "''") & "'"
            Sql(Consulta, Cnn, False, True)
        End If
    End Sub

    ''' <summary>
    ''' Prompts for source and target screens and files plus three optional extra replacements, then
    ''' copies between Rarena and Rnormal; the target name is limited to 10 characters.
    ''' </summary>
    Public Sub Copiar_Una_Pantalla()
        Dim PantalInic As String, Fic_Inic As String, PantalFin As String, Fic_Fin As String
        Dim CO As String, CP As String, CO2 As String, CP2 As String, CO3 As String, CP3 As String
        MsgBox("AVISO, LA PANTALLA FINAL SE BORRARÁ POR COMPLETO")

        PantalInic = InputBox("PANTALLA INICIAL:")
        Fic_Inic = InputBox("NOMBRE DEL FICHERO INICIAL:")

        PantalFin = InputBox("PANTALLA FINAL:")
        If Len(PantalFin) > 10 Then MsgBox("La pantalla final tiene que tener máximo 10 caracteres") : Exit Sub
        Fic_Fin = InputBox("NOMBRE DEL FICHERO FINAL:")

        CO = InputBox("1.-CAMBIO ADICIONAL DE :")
        CP = InputBox("1.-CAMBIO ADICIONAL POR :")
        CO2 = InputBox("2.-CAMBIO ADICIONAL DE :")
        CP2 = InputBox("2.-CAMBIO ADICIONAL POR :")
        CO3 = InputBox("3.-CAMBIO ADICIONAL DE :")
        CP3 = InputBox("3.-CAMBIO ADICIONAL POR :")

        Rarena()
        Copiar_Pantalla(PantalInic, Fic_Inic, PantalFin, Fic_Fin, False, False, False, CO, CP, CO2, CP2, CO3, CP3)
        Rnormal()
        MsgBox("PROCESO FINALIZADO. DEBERÁ SALIR DE LA APLICACIÓN PARA PODER ACTIVAR LA NUEVA PANTALLA")
    End Sub

#End Region

End Class
