Partial Public Class FR_MANT
    Inherits Form

    'Grab Array fas_bot(Int16): estados de los botones. Cada botón tiene un indice asignado en la pantalla U-Bot-Men
    '1:Visible y habilitado
    '2:Visible y deshabilitado
    '3:Invisible

    '  independientemente de las posiciones en l,c. Esto es así para las pantallas que han sido generadas por el
    '  cliente
#Disable Warning IDE1006 ' Estilos de nombres: Hay que poner en mayúsculas porque este nombre se usa en el script
#Enable Warning IDE1006 ' Estilos de nombres

    ''' <summary>
    ''' Builds the filter for grid Num_Grid from its Con definition and hands it back through
    ''' Wcondicion. When Con is empty, is one of the NO ACTUALIZA markers, or the grid's Fic is XXX,
    ''' nothing is assigned, so the caller's Wcondicion, Wpcampos and Estaban_Vacios keep the values
    ''' they were passed with.
    ''' </summary>
    Private Sub Condicion_Grid(Num_Grid As Int16, ByVal Asigna_Textos_Cabecera_Detalle As Boolean, ByRef Estaban_Vacios As Boolean,
                               ByRef Wcondicion As String, ByRef Wpcampos() As String)
        'La condición puede ser:
        '1)Una simple. Por ejemplo "NUMDEPTO=0" o "' ' + c.NOMCLI + ' ' IS NOT NULL"  - Esta se devuelve procesada
        '2)Simple con contenedor ( + ) Por ejemplo "f.NUMCLI=@NUMCLI"                  - Esta se devuelve procesada
        '3)Con funciones FUN-                                                          - Esta se devuelve como la ha recibido
        '4)Con where o "Adicionales"                                                   - Esta se devuelve procesada
        If Grid(Num_Grid).Con <> "" AndAlso Grid(Num_Grid).Con <> "NO ACTUALIZA" AndAlso Grid(Num_Grid).Con <> "NO ACTUALIZA INICIO" AndAlso Grid(Num_Grid).Con <> "ACTUALIZA SOLO INICIO" AndAlso
         Grid(Num_Grid).Fic <> "XXX" Then
            ' Cleared for every processed condition; only the pair loop below can set it back to
            ' True, when a header text it overwrites was blank.
            Estaban_Vacios = False
            Dim I As Int16
            Dim S, Cad, W As String
            ' Fields are translated into W for the branches below, while Wpcampos, further down,
            ' is split from the untranslated Con.
            W = Traduce_Campos(Grid(Num_Grid).Con, False)

            If InStr(W, "NO ACTUALIZA INICIO", CompareMethod.Binary) > 0 Then
                ' Only the marker followed by a bar is removed; a bare NO ACTUALIZA INICIO without
                ' the bar stays in W.
                W = Replace(W, "NO ACTUALIZA INICIO|", "")
            End If
            ' Quita_Parentesis runs only when the condition holds both WHERE and GROUP.
            If InStr(W, "WHERE", CompareMethod.Binary) > 0 And InStr(W, "GROUP", CompareMethod.Binary) > 0 Then W = Quita_Parentesis(W)

            ' A condition starting with WHERE is returned with the WHERE keyword still in front
            ' and leaves Wpcampos unassigned; the later WHERE branches strip the keyword instead.
            If Mid(W, 1, 5) = "WHERE" Then
                ' With a bar and a NO ACTUALIZA marker, only element 1 of the split is kept as the
                ' condition.
                If InStr(W, "|", CompareMethod.Binary) > 0 And InStr(W, "NO ACTUALIZA", CompareMethod.Binary) > 0 Then
                    Dim Campos() As String = Get_Campos(W)
                    W = Campos(1)
                End If

                Wcondicion = W
                Exit Sub
            End If
            ' From here on Wpcampos is always filled, on every remaining path.
            Wpcampos = Get_Campos(Grid(Num_Grid).Con)
            ' WHERE is matched here with a trailing space anywhere in W, since a leading WHERE has
            ' already returned above.
            If InStr(W, "FUN-", CompareMethod.Binary) > 0 Or InStr(W, "WHERE ", CompareMethod.Binary) > 0 Then
                'Graba_Grids debe procesar

                If InStr(Mid(W, 1, 15), "CONDVALOR", CompareMethod.Binary) > 0 Then W = Traduce_Funciones(W)
                If InStr(W, "|", CompareMethod.Binary) > 0 And InStr(W, "NO ACTUALIZA", CompareMethod.Binary) > 0 Then
                    Dim Campos() As String = Get_Campos(W)
                    W = Campos(1)
                End If
                If InStr(W, "FUN-", CompareMethod.Binary) > 0 Then
                    ' Each part from index 1 on goes through Procesa_Funcion and the results are
                    ' joined before Quita_and. Element 0 of Get_Partes is not used, and this path
                    ' exits before the @ translation at the end of the branch.
                    Dim Partes() As String = Get_Partes(W)
                    Cad = ""
                    For I = 1 To UBound(Partes)
                        Cad = Cad & Procesa_Funcion(Partes(I))
                    Next
                    Cad = Quita_and(Cad)
                    Wcondicion = Cad
                    Exit Sub
                ElseIf InStr(W, " IN (SELECT", CompareMethod.Binary) > 0 Then
                    ' For a subquery only a leading WHERE is cut, with Mid from position 6, so the
                    ' space that followed it stays; WHERE words inside the subquery are kept.
                    If Mid(W, 1, 5) = "WHERE" Then
                        Wcondicion = Mid(W, 6, Len(W))
                    Else
                        Wcondicion = W
                    End If
                Else
                    ' Replace removes every WHERE in the text, not only a leading one.
                    Wcondicion = Replace(W, "WHERE", "")
                End If

                'Pueden venir con condiciones tipo "IN (SELECT....)" con variableinycorporadas de la pantalla
                If InStr(Wcondicion, "@", CompareMethod.Binary) > 0 Then Wcondicion = Traduce_Campos(Wcondicion, False)
            Else
                Cad = ""
                Dim Campos() As String = Get_Campos(W)

                ' Pairs sit at indexes 1 and 2, 3 and 4 and so on, so an even upper bound means
                ' complete name and value pairs. For example NUMDEPTO with an empty value gets the
                ' value 0 and adds ' and NUMDEPTO = 0'.
                If UBound(Campos) Mod 2 = 0 Then
                    For I = 1 To UBound(Campos) Step 2
                        ' A pair whose name is NO ACTUALIZA adds nothing to the condition and
                        ' fills no text.
                        If Campos(I) <> "NO ACTUALIZA" Then
                            ' Empty values never reach the condition as written: a blank becomes
                            ' 0, and an empty quoted string becomes '_', or '01/01/1900' when the
                            ' matching text has type F.
                            If Campos(I + 1) = "" Then
                                Campos(I + 1) = "0"
                            ElseIf Campos(I + 1) = "''" Then
                                If Existe_Texto(Campos(I)) Then
                                    If Texto(Campos(I)).Tip = "F" Then
                                        Campos(I + 1) = "'01/01/1900'"
                                    Else
                                        Campos(I + 1) = "'_'"
                                    End If
                                Else
                                    Campos(I + 1) = "'_'"
                                End If
                            End If

                            ' A value holding > or < carries its own operator, so it is appended
                            ' without ' = ' after one pair of enclosing quotes is stripped;
                            ' IMPORTE with '>100' becomes ' and IMPORTE>100'.
                            If InStr(Campos(I + 1), ">", CompareMethod.Binary) > 0 Or InStr(Campos(I + 1), "<", CompareMethod.Binary) > 0 Then
                                If Mid(Campos(I + 1), 1, 1) = "'" And Mid(Campos(I + 1), Len(Campos(I + 1)), 1) = "'" Then
                                    Campos(I + 1) = Mid(Campos(I + 1), 2, Len(Campos(I + 1)) - 2)
                                End If
                                Cad = Cad & " and " & Campos(I) & Campos(I + 1)
                            Else
                                Cad = Cad & " and " & Campos(I) & " = " & Campos(I + 1)
                            End If
                            'Pone los nombres de los datos detalle en los controles

                            If Asigna_Textos_Cabecera_Detalle Then
                                ' A text named like the field receives the value with single and
                                ' double quotes removed, so '_' shows as _ and 0 stays 0.
                                ' Estaban_Vacios is raised when that text was blank beforehand.
                                If Existe_Texto(Campos(I)) Then
                                    If Nada(Texto(Campos(I)).Text) Then Estaban_Vacios = True

                                    Texto(Campos(I)).Text = Replace(Replace(Campos(I + 1), "'", ""), Chr(34), "")
                                End If
                            End If
                        End If
                    Next
                Else
                    ' With an odd upper bound only Campos(1) is used. If it already holds an
                    ' equals sign it is the condition; otherwise it is compared with '0'. The
                    ' remaining elements are ignored.
                    If InStr(Campos(1), "=") > 0 Then
                        Cad = Cad & " and " & Campos(1)
                    Else
                        Cad = Cad & " and " & Campos(1) & " = '0'"
                    End If
                End If
                S = Quita_and(Cad)
                Wcondicion = S
            End If
        End If
    End Sub
    ''' <summary>
    ''' Returns the join condition between the header file Fic and grid Num_Grid's file, built from
    ''' the Con pairs, each a grid column followed by a header column or value.
    ''' </summary>
    Private Function Condicion_Grid_Cabecera(Num_Grid As Int16) As String
        Dim W As String
        Dim I As Int16
        Dim S, Cad As String

        '@MODULO
        If Pantalla = "U-CFG-WEB" Then
            ' Only U-CFG-WEB substitutes @MODULO with the MODULO text; every other @ is simply
            ' removed, so @NUMCLI becomes the column name NUMCLI.
            W = Replace(Grid(Num_Grid).Con, "@MODULO", TextoText("MODULO"))
            W = Replace(W, "@", "")
        Else
            W = Replace(Grid(Num_Grid).Con, "@", "")
        End If
        W = Replace(W, "''", "#dob#")
        W = Replace(W, "#dob#", "''")
        S = ""
        Dim Campos() As String = Get_Campos(W)

        ' An odd upper bound means an incomplete pair. Text containing AND or OR is treated as a
        ' full expression and translated. Otherwise a non-empty W warns and the last element is
        ' dropped, so an upper bound of 3 keeps only the pair at 1 and 2. Campos was split before
        ' the UCase, so the pairs keep their case.
        If UBound(Campos) Mod 2 <> 0 Then
            W = UCase(W)
            If InStr(W, " AND ") > 0 Or InStr(W, " OR ") > 0 Then
                S = Traduce_Campos(W, False)
                Return Quita_and(S)
            Else
                If W <> "" Then MsgBox("Aviso definición incorrecta de CONLIS. Lista " & Grid(Num_Grid).Nombre & " debe tener un número par de campos", MsgBoxStyle.SystemModal)
                ReDim Preserve Campos(UBound(Campos) - 1)
            End If
        End If

        ' An upper bound of 0 or less leaves S empty, so an empty condition is returned.
        If UBound(Campos) > 0 Then
            For I = 1 To UBound(Campos) Step 2
                If Campos(I) <> "NO ACTUALIZA" Then

                    If Campos(I + 1) = "" Then Campos(I + 1) = "0"
                    ' A field containing WHERE replaces everything built so far in S instead of
                    ' being appended to it.
                    If InStr(Campos(I), "WHERE") > 0 Then
                        S = Replace(Campos(I), "WHERE", "")
                    Else
                        Cad = Replace(Campos(I + 1), "'", "")
                        ' When DsCOL lists the value as a column of Fic, it is qualified with Fic;
                        ' otherwise it is used as written. With Fic FAC, grid file LFA and the
                        ' pair NUMFAC, 'NUMFAC', the piece added is ' and FAC.NUMFAC =
                        ' LFA.NUMFAC'.
                        If UBound(DsCOL.Tables(0).Select("FICCOL='" & Fic & "' AND NOMCOL='" & Cad & "'")) <> -1 Then
                            S = S & " and " & Fic & "." & Cad & " = " & Grid(Num_Grid).Fic & "." & Campos(I)
                        Else
                            S = S & " and " & Campos(I + 1) & " = " & Grid(Num_Grid).Fic & "." & Campos(I)
                        End If
                    End If
                End If
            Next
        End If
        Return Quita_and(S)
    End Function
    ''' <summary>
    ''' Runs the main list query through Selecciona with Cond_Total plus the extra condition. It
    ''' then either reports an empty result or runs the list actions and shows the current row.
    ''' Nothing happens when the screen has no list.
    ''' </summary>
    Private Sub Aceptar(Fic_forzado As String, Cond_Tambien As String, Parametros As String)
        If Hay_Lista Then
            If Empresa("IXNERIO") AndAlso Not Version7.Fichado_Inicio() Then
                MsgBox("Usuario " & Glo_Usu & ". Debe fichar inicio jornada. Operación cancelada.", MsgBoxStyle.OkOnly)
                Exit Sub
            End If
            Dim Formula, Fichero As String
            Dim Sin_Registros As Boolean
            Dim Ini, Fin As Int16
            ' A non-empty CONDADIC text is joined to the extra condition with ' and '.
            Dim Condadic As String = Cadena(TextoText("CONDADIC"))
            If Condadic <> "" Then Cond_Tambien = Cond_Tambien & " and " & Condadic
            Depura("Aceptar en pantalla : " & Pantalla, False)
            Normal_Msg2()
            Msg2.Text = ""
            Buscando = False
            ' Aceptando is cleared again on each path that follows: after printing, after an empty
            ' result and after the rows are shown.
            Aceptando = True
            Habilitando_Aceptar = True
            Mk_Enabled(False)
            Habilitando_Aceptar = False
            Mk_Normal()
            Datos_ok = False
            ' Escaped brackets \( and \) in the extra condition become plain brackets before the
            ' query is built.
            Cond_Tambien = Replace(Cond_Tambien, "\(", "(")
            Cond_Tambien = Replace(Cond_Tambien, "\)", ")")
            Selecciona(False, Cond_Total, Fic_forzado, Cond_Tambien, Parametros)
            ' When Imprimiendo is set after Selecciona, the flag is cleared, the normal toolbar is
            ' restored and no result is shown.
            If Imprimiendo Then
                Imprimiendo = False
                Tb_Normal()
                Aceptando = False
                Exit Sub
            End If
            Scr_Init(False, False)
            Sin_Registros = False
            ' A missing table and a table with no rows are both treated as an empty result.
            If ListaDs.Tables.Count = 0 Then Sin_Registros = True
            If Not Sin_Registros AndAlso ListaDs.Tables(0).Rows.Count = 0 Then Sin_Registros = True
            If Sin_Registros Then
                Resalta_Msg2()
                Msg2.Text = "NO HAY REGISTROS PARA MOSTRAR"
                If Ultimo_Txt <> "" Then Texto(Ultimo_Txt).Focus()
                Aceptando = False
                Enfoque_Defecto(True, "")
                ' For MELLENIA on M-CAC or M-TPV screens, an empty result looks for a saved
                ' ticket: the text between 'NUMCAC = ' (9 characters, hence Ini += 9) and the next
                ' ')' in Cond_Total_Sql names the file. So '(NUMCAC = 125)' opens
                ' TICKETS\TIC_125.PDF under Glo_Path when it exists.
                If Empresa("MELLENIA") AndAlso (Mid(Pantalla, 1, 5) = "M-CAC" Or Mid(Pantalla, 1, 5) = "M-TPV") Then
                    Ini = InStr(Cond_Total_Sql, "NUMCAC = ", CompareMethod.Binary)
                    If Ini > 0 Then
                        Ini += 9
                        Fin = InStr(Ini, Cond_Total_Sql, ")", CompareMethod.Binary)
                        If Fin > 0 Then
                            Fichero = Glo_Path & "TICKETS\TIC_" & Mid(Cond_Total_Sql, Ini, Fin - Ini) & ".PDF"
                            If Existe_fic(Fichero, False) Then
                                Version7.Abre_Fichero(Fichero, "", False, "")
                                Exit Sub
                            End If
                        End If
                    End If
                End If
            Else
                ' With rows, the AACFRM actions run first and then the ACLFRM actions, both before
                ' the toolbar switches to consult mode.
                Formula = Cadena(Fila_Frm(0)("AACFRM"))
                If Formula <> "" Then
                    Depura("     #### PROCESA ACCIONES ACTUALIZAR LA LISTA AACFRM ####", False)
                    Procesa_Acciones(Formula)
                End If
                Formula = Cadena(Fila_Frm(0)("ACLFRM"))
                If Formula <> "" Then
                    Depura("     #### PROCESA ACCIONES AL CAMBIAR DE LINEA EN LA LISTA ACLFRM ####", False)
                    Procesa_Acciones(Formula)
                End If
                Tb_Consulta()
                ' The row is copied to the controls when the screen is not activating or is on a
                ' tab past the first, and it has fewer than two tabs, is running actions, or is
                ' M-PAR with its texts on the first tab. During activation the row is also copied
                ' for a screen with no tabs.
                If (Not Activando_Pantalla Or Tab_Act() > 0) And (Tabs < 2 Or Procesando_Acciones Or (Textos_En_Pestaña1 And Pantalla = "M-PAR")) Then
                    Copy_Dt_Mk(True, False)
                ElseIf Activando_Pantalla And Aceptando And Tabs = 0 Then
                    Copy_Dt_Mk(True, False)
                End If
                ' Tabbed screens return to the first tab, except while actions run on a result of
                ' a single row.
                If Tabs <> 0 And (Not Procesando_Acciones Or ListaDs.Tables(0).Rows.Count > 1) Then
                    Tab.SelectedIndex = 0
                End If
                ' No_Listafocus skips focusing the list once and is cleared here.
                If Not No_Listafocus Then
                    Texto("LISCTR").Focus()
                    If Lista.CurrentRowIndex > -1 Then Lista.Select(Lista.CurrentRowIndex)
                Else
                    No_Listafocus = False
                End If
                ' Ultimo_Txt is cleared only when a current row exists.
                If Lista.CurrentRowIndex > -1 Then
                    Lista.Select(Lista.CurrentRowIndex)
                    Ultimo_Txt = ""
                End If
                Aceptando = False
            End If
        End If
    End Sub
    ''' <summary>
    ''' Undoes the current mode. A modification is closed through Graba_Grids with an empty argument
    ''' and a reload of the row. A new record is dropped. Otherwise the screen is reset only when
    ''' the HER-CAN button is enabled.
    ''' </summary>
    Private Sub Cancelar()
        Dim Recupera_CambiaTab As Boolean
        'Cancela todos los botones que se activaron al entrar en modo modificación o primeros campos de cada botón
        '  en el modo modificación
        Depura("      Cancelar en pantalla : " & Pantalla, False)

        ' Cancelando is True for the whole cancel and is lowered on both exits.
        Cancelando = True
        Documento_Avisado = ""
        Ha_Enfocado_Txt_En_Acciones = False
        ' Every column caption of Campos is passed through Set_Campos_Mod with False.
        For I As Int16 = 0 To Campos.Columns.Count - 1
            Campos.Columns(I).Caption = Set_Campos_Mod(Campos.Columns(I).Caption, False, Campos.Columns(I).ColumnName)
        Next
        If Buscando Then
            Mk_Normal()
            Buscando = False
            Imprimiendo = False
        End If

        ' In modification the grids go through Graba_Grids before the row is copied back and the
        ' grids are restored, and the save button's phase returns to 1.
        If Es_Modi Then
            Graba_Grids("")
            Copy_Dt_Mk(True, False)
            Tb_Consulta()
            Es_Modi = False
            Mk_Enabled(False)
            Restaura_Grids()
            Registro()
            Fas_Bot(IBot("HER-GRA")) = 1
        ElseIf Es_Alta Then
            ' Una cabecera ya escrita en este alta (pasada la fase 1) se borra, con las líneas escritas
            ' en ella, como un documento vaciado: sin preguntar, y la lista se queda como está.
            If Fas_Bot(IBot("HER-GRA")) > 1 Then Bajas("", True, True)
            Scr_Init(True, False)
            Tb_Normal()
            Es_Alta = False
            Mk_Enabled(False)
            Select_Actual = ""
            Restaura_Grids()
            Fas_Bot(IBot("HER-GRA")) = 1
        Else
            ' Outside modification and new-record mode, a missing HER-CAN only warns and the
            ' message and focus steps still run. A disabled HER-CAN ends the cancel with nothing
            ' reset.
            If Not Existe_Boton("HER-CAN") Then
                MsgBox("Aviso : No existe el botón cancelar", MsgBoxStyle.SystemModal)
            Else
                If Boton("HER-CAN").Enabled Then
                    Scr_Init(True, False)
                    Tb_Normal()
                    Mk_Enabled(False)
                    Select_Actual = ""
                Else
                    Cancelando = False
                    Exit Sub
                End If
            End If
        End If
        ' A message containing << AVISO >> survives the cancel; any other message is cleared.
        If InStr(Msg2.Text, "<< AVISO >>", CompareMethod.Binary) = 0 Then
            Normal_Msg2()
            Msg2.Text = ""
        End If
        Ultimo_Txt_Clickeado = ""
        ' Preservamos el estado previo de No_CambiaTab para que quede como estaba antes de llamar al Cancelar
        Recupera_CambiaTab = No_CambiaTab
        No_CambiaTab = True
        Enfoque_Defecto(False, "")
        No_CambiaTab = Recupera_CambiaTab
        Cancelando = False
    End Sub
    ''' <summary>
    ''' Focuses the list of the current tab. The main LISCTR list is used on the first tab, or on an
    ''' untabbed screen that has a list. Otherwise focus goes to the LISCTR_ control of the grid
    ''' assigned to the tab, if there is one. Tab_Act counts from 0 while Grid_Tab counts from 1,
    ''' hence the +1.
    ''' </summary>
    Private Sub Enfoca_Lista()
        Dim Tabx As Int16 = Tab_Act() + 1
        If (Tabx = 1 Or Tabs = 0) And Hay_Lista Then
            Texto("LISCTR").Focus()
        Else
            If Not Nada(Grid_Tab(Tabx)) Then
                Texto("LISCTR_" & Grid(Gi(Grid_Tab(Tabx))).Nombre).Focus()
                ' Con Mono una rejilla vacía tiene CurrentRowIndex 0: no se selecciona nada en ella.
                If Grid(Gi(Grid_Tab(Tabx))).CurrentRowIndex > -1 AndAlso GridDs(Gi(Grid_Tab(Tabx))).Tables(0).Rows.Count > 0 Then
                    Grid(Gi(Grid_Tab(Tabx))).Select(Grid(Gi(Grid_Tab(Tabx))).CurrentRowIndex)
                End If
            End If
        End If
    End Sub
    Private Sub MoveFirst()
        'Utilizo Datos_ok para que el programa pueda distinguir cuándo el registro actual ha cambiado por
        '  un movimiento del usuario o por el propio programa
        Rarena()
        Datos_ok = False
        ' The old row is unselected before the jump to row 0; with 12 rows the message reads
        ' '<Fic> PRIMER REGISTRO 1 DE 12'.
        If Lista.CurrentRowIndex <> -1 Then Lista.UnSelect(Lista.CurrentRowIndex)
        Lista.CurrentRowIndex = 0
        Lista.Select(Lista.CurrentRowIndex)
        Normal_Msg2()
        Msg2.Text = Fic & " PRIMER REGISTRO " & CStr(Lista.CurrentRowIndex + 1) & " DE " & CStr(ListaDs.Tables(0).Rows.Count)
        Enfoca_Lista()
        Rnormal()
    End Sub
    Private Sub MovePrevious()
        Rarena()
        ' At row 0 only the message changes: nothing moves and Datos_ok keeps its value.
        If Lista.CurrentRowIndex = 0 Then
            Normal_Msg2()
            Msg2.Text = Fic & " PRIMER REGISTRO " & CStr(Lista.CurrentRowIndex + 1) & " DE " & CStr(ListaDs.Tables(0).Rows.Count)
        Else
            If InStr(Msg2.Text, "<< AVISO >>", CompareMethod.Binary) = 0 Then
                Normal_Msg2()
                Msg2.Text = ""
            End If
            Datos_ok = False
            ' No move happens when there is no current row, index -1.
            If Lista.CurrentRowIndex > 0 Then
                Lista.CurrentRowIndex -= 1
                Lista.Select(Lista.CurrentRowIndex)
                If ListaDs.Tables(0).Rows.Count = 0 Then
                    Msg2.Text = Fic & " NO HAY REGISTROS SELECCIONADOS"
                Else
                    Msg2.Text = Fic & " REGISTRO " & CStr(Lista.CurrentRowIndex + 1) & " DE " & CStr(ListaDs.Tables(0).Rows.Count)
                End If
            End If
        End If
        Enfoca_Lista()
        Rnormal()
    End Sub
    Private Sub MoveNext()
        Rarena()
        ' At the last row only the message changes. With an empty table Count - 1 is -1, so an
        ' index of -1 also lands here and reads 'ÚLTIMO REGISTRO 0 DE 0'.
        If Lista.CurrentRowIndex = ListaDs.Tables(0).Rows.Count - 1 Then
            Normal_Msg2()
            Msg2.Text = Fic & " ÚLTIMO REGISTRO " & CStr(Lista.CurrentRowIndex + 1) & " DE " & CStr(ListaDs.Tables(0).Rows.Count)
        Else
            If InStr(Msg2.Text, "<< AVISO >>", CompareMethod.Binary) = 0 Then
                Normal_Msg2()
            End If
            Datos_ok = False
            Lista.CurrentRowIndex += 1
            Lista.Select(Lista.CurrentRowIndex)
            If ListaDs.Tables(0).Rows.Count = 0 Then
                Msg2.Text = Fic & " NO HAY REGISTROS SELECCIONADOS"
            Else
                Msg2.Text = Fic & " REGISTRO " & CStr(Lista.CurrentRowIndex + 1) & " DE " & CStr(ListaDs.Tables(0).Rows.Count)
            End If
        End If
        Enfoca_Lista()
        Rnormal()
    End Sub
    Private Sub MoveLast()
        Rarena()
        Datos_ok = False
        If Lista.CurrentRowIndex <> -1 Then Lista.UnSelect(Lista.CurrentRowIndex)
        ' Jumps to index Count - 1: with 12 rows index 11 is selected and the message reports 12
        ' DE 12.
        Lista.CurrentRowIndex = ListaDs.Tables(0).Rows.Count - 1
        Lista.Select(Lista.CurrentRowIndex)
        Normal_Msg2()
        Msg2.Text = Fic & " ÚLTIMO REGISTRO " & CStr(Lista.CurrentRowIndex + 1) & " DE " & CStr(ListaDs.Tables(0).Rows.Count)
        Enfoca_Lista()
        Rnormal()
    End Sub
    ''' <summary>
    ''' Enters modification mode after the shift, permission and ownership checks. It then runs the
    ''' AIMFRM actions and puts focus on a default field or on the current tab's grid line.
    ''' </summary>
    Private Sub Modifica()
        If Empresa("IXNERIO") AndAlso Not Version7.Fichado_Inicio() Then
            MsgBox("Usuario " & Glo_Usu & ". Debe fichar inicio jornada. Operación cancelada.", MsgBoxStyle.OkOnly)
            Exit Sub
        End If
        Documento_Avisado = ""
        ' Read-only users may still modify screens whose name appears in Pantallas_Mod, matched as
        ' a substring.
        If (Permiso_Solo_Consultas AndAlso InStr(Pantallas_Mod, Pantalla, CompareMethod.Binary) = 0) Then
            MsgBox("El usuario " & Glo_Usu & " no tiene activada esta opción", MsgBoxStyle.Critical + MsgBoxStyle.SystemModal)
            Exit Sub
        End If
        ' For users limited to their own documents who are not administrators, a USU<Fic> text
        ' that differs from Glo_Usu refuses the change. Otherwise an EMP<Fic> text that differs
        ' also refuses it. With Fic FAC these texts are USUFAC and EMPFAC.
        If Permiso_Solo_Mis_Documentos And Not Glo_EsAdmin Then

            If Existe_Texto("USU" & Fic) AndAlso (Texto("USU" & Fic).Text <> Glo_Usu And Texto("USU" & Fic).Text <> Glo_Usu) Then
                MsgBox("Sólo puede modificar sus " & Fi2Frm, MsgBoxStyle.Critical + MsgBoxStyle.SystemModal)
                Exit Sub
            ElseIf Existe_Texto("EMP" & Fic) AndAlso (Texto("EMP" & Fic).Text <> Glo_Usu And Texto("EMP" & Fic).Text <> Glo_Usu) Then
                MsgBox("Sólo puede modificar sus " & Fi2Frm, MsgBoxStyle.Critical + MsgBoxStyle.SystemModal)
                Exit Sub
            End If
        End If
        Tb_Modifica()
        No_Enfoque = False
        No_Enfoque1 = False
        Es_Modi = True
        Mk_Enabled(True)
        Campos_Grid_Disable(0, False, True)

        ' On a screen with more than one tab, editing from the first tab moves to the second. This
        ' does not happen while actions run, or for M-PAR and U-PES-FAB screens that keep their
        ' texts on the first tab.
        If Tabs > 1 AndAlso Tab.SelectedIndex = 0 And Not Procesando_Acciones And
         Not (Textos_En_Pestaña1 And (Pantalla = "M-PAR" Or Mid(Pantalla, 1, 9) = "U-PES-FAB")) Then
            Tab.SelectedIndex = 1
        End If
        ' A Cancela_Bot set by this point aborts through Cancelar, which takes its modification
        ' branch because Es_Modi is already True.
        If Cancela_Bot Then
            Cancelar()
            Exit Sub
        End If
        ' No_CambiaTab stays True while the actions and the default focus run, and is cleared at
        ' the end.
        No_CambiaTab = True
        Ha_Enfocado_Txt_En_Acciones = False
        Dim Formula As String = Cadena(Fila_Frm(0)("AIMFRM"))
        If Formula <> "" Then
            Depura("     #### PROCESA ACCIONES AL INICIO DE LAS MODIFICACIONES AIMFRM ####", False)
            Procesa_Acciones(Formula)
        End If
        ' Default focus is skipped when the actions already focused a text. On a tabbed screen
        ' with a grid on the current tab, a line is opened for editing unless the grid is
        ' inserting, and the grid's first field is then activated.
        If Not Ha_Enfocado_Txt_En_Acciones Then
            Enfoque_Defecto(False, "")

            If Tabs > 0 Then
                If Grid_Tab(Tab_Act() + 1) <> "" Then
                    If Not Grid_Insert(Gi(Grid_Tab(Tab_Act() + 1))) Then
                        Edita_linea(Gi(Grid_Tab(Tab_Act() + 1)))
                    End If
                    Activa_Primer_Campo_Grid(Gi(Grid_Tab(Tab_Act() + 1)))
                End If
            End If

        End If
        No_CambiaTab = False
    End Sub
End Class
