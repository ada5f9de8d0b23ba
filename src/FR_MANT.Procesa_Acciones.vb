' Runs the form's scripted actions and sets where focus starts. Procesa_Acciones walks an action
' string part by part. It sends function parts to Procesa_Funcion, button parts to Boton_Click and
' focus parts to a text box, and reports "FIN-FASES" when a phase-conditional part ends the
' phases. Traduce_Funciones replaces each "(FUN" group in a text with what Procesa_Funcion returns
' for it. Activa_Calculos adds assignment actions to Acciones_Cambio, so that editing a field
' named in a text box's formula recomputes that box. Enfoque_Defecto picks the starting text box
' and tab, and does nothing while Procesando_Acciones is set by Procesa_Acciones unless it is
' forced.
Imports System.Text

Partial Public Class FR_MANT
    Inherits Form

    ''' <summary>
    ''' Returns "FIN-FASES" when a phase-conditional part signalled the end of phases, otherwise the
    ''' result of the last function part that ran, or an empty string if none ran. It stops early on
    ''' "FINALIZA-ACCIONES", or when Cancela_Bot or Cancela_Accion is set after a part.
    ''' </summary>
    Public Function Procesa_Acciones(ByVal Acciones As String) As String
        Dim Partes() As String
        Dim I As Short, Valor As Short, Antes_Fase As Short
        Dim Boton_Fase As MiButton
        Dim Ret As String
        Dim Args As EventArgs = New EventArgs()
        Dim Fases_Finales As Boolean

        Procesa_Acciones = ""

        If Acciones = "" Then Return ""

        ' The previous flag is saved and restored at the end rather than cleared, so a nested
        ' call, such as the recursive one for phase actions, does not clear it for the outer run.
        Dim Proc_Acc As Boolean = Procesando_Acciones
        Procesando_Acciones = True

        Partes = Get_Partes(Acciones)

        ' Parts are read from index 1, so element 0 of Get_Partes' result is never run as an
        ' action.
        For I = 1 To UBound(Partes)
            Dim Parte = Partes(I)
            Select Case Mid(Parte, 1, 3)
                Case "FUN" ' ACCION ES UNA FUNCION
                    ' Only the single character after "=" (position 16) is read as the expected
                    ' phase, so phases 0–9 can be tested, and Val of a non-digit gives 0. For
                    ' example, "FUN-SI-ES-FASE=2…" runs field 3 only while the button named in
                    ' field 2 is at phase 2.
                    If Mid(Parte, 1, 15) = "FUN-SI-ES-FASE=" Then
                        Dim Partes2() As String = Get_Campos(Parte)
                        Boton_Fase = Boton(Partes2(2))

                        Antes_Fase = CShort(Val(Mid(Parte, 16, 1)))
                        Valor = CShort(Fas_Bot(CInt(IBot(Boton_Fase.Nombre))))
                        If Antes_Fase = Valor Then
                            ' End of phases is flagged in three cases: field 3 is itself the
                            ' marker, the recursive run of field 3 returns it, or the last part of
                            ' field 3 is the marker and the button was not cancelled.
                            If Partes2(3) = "FIN-FASES" Or Partes2(3) = "(FIN-FASES)" Then
                                Ret = Partes2(3)
                                Fases_Finales = True
                            Else
                                Ret = Procesa_Acciones(Partes2(3))
                                If Ret = "FIN-FASES" Then Fases_Finales = True
                                Dim Partes4() As String = Get_Partes(Partes2(3))
                                If Not Cancela_Bot And (Partes4(UBound(Partes4)) = "FIN-FASES" Or Partes4(UBound(Partes4)) = "(FIN-FASES)") Then
                                    Ret = Partes4(UBound(Partes4))
                                    Fases_Finales = True
                                End If
                                Procesa_Acciones = Ret
                            End If
                        End If
                    Else
                        Ret = Procesa_Funcion(Parte)
                        Procesa_Acciones = Ret
                        ' "FINALIZA-ACCIONES" skips the remaining parts and is still returned
                        ' unless phases ended.
                        If Ret = "FINALIZA-ACCIONES" Then Exit For
                    End If
                Case "BOT" ' ACCION ES UN BOTON
                    ' Fields are translated first. The button name is the text after the
                    ' three-letter code and its separator, and the click goes through Boton_Click
                    ' as a normal press would.
                    Parte = Traduce_Campos(Parte, False)
                    Boton_Fase = Boton(Mid(Parte, 5, Len(Parte) - 4))
                    Boton_Click(Boton_Fase, Args)
                Case "FOC" ' SE TRATA DE PONER EL FOCO EN UN TEXTO
                    Texto(Mid(Parte, 5, Len(Parte) - 4)).Focus()
            End Select
            ' Checked after every part, so a cancellation raised by a click or a function skips
            ' the rest, while the flag restore below still runs.
            If Cancela_Bot Or Cancela_Accion Then
                Depura("      ***** SALE DE LAS ACCIONES PORQUE ES Cancela_Bot O Cancela_Accion *****", False)
                Exit For
            End If
        Next

        If Fases_Finales Then
            Procesa_Acciones = "FIN-FASES"
        Else
            Procesa_Acciones = Procesa_Acciones
        End If

        Procesando_Acciones = Proc_Acc

    End Function

    ''' <summary>
    ''' Groups that contain "CANCELA" are copied unchanged. Text is returned as is when it is over
    ''' 30000 characters, has no "(FUN", or contains both "SELECT" and "CFGPRE", since And binds
    ''' tighter than OrElse here.
    ''' </summary>
    Public Function Traduce_Funciones(Tira As String) As String
        Dim Sec = New StringBuilder
        Dim Grupo = New StringBuilder
        ' The length cap also keeps every position inside the Short range of I.
        If Len(Tira) > 30000 OrElse InStr(Tira, "(FUN") = 0 OrElse InStr(Tira, "SELECT") > 0 And InStr(Tira, "CFGPRE") > 0 Then
            Return Tira
        End If
        Sec.Clear()
        Dim I As Short = 0
        While I < Len(Tira)
            I += 1
            Dim Cad As String = Mid(Tira, I, 4)
            If Cad = "(FUN" Then
                Dim Cont As Short = 0
                Grupo.Clear()
                ' For example, in "(FUN-A=(B))" Cont rises to 2 at the inner "(". The inner ")"
                ' drops it to 1 and is copied, then the outer ")" stops the loop uncopied with
                ' Cont at 1.
                While I <= Len(Tira) And (InStr(")", Mid(Tira, I, 1)) = 0 OrElse Cont > 1)
                    If Mid(Tira, I, 1) = "(" Then Cont += 1
                    If Mid(Tira, I, 1) = ")" Then Cont -= 1
                    Grupo.Append(Mid(Tira, I, 1))
                    I += 1
                End While
                ' One ")" is appended per level still open, which closes the outer group again and
                ' also any groups left open at the end of the text.
                For J As Short = 1 To Cont
                    Grupo.Append(")")
                Next
                I += Cont - 1
                If InStr(Grupo.ToString, "CANCELA") = 0 Then
                    Sec = Sec.Append(Procesa_Funcion(Grupo.ToString()))
                Else
                    Sec.Append(Grupo)
                End If
            Else
                Sec.Append(Mid(Tira, I, 1))
            End If
        End While
        Return Sec.ToString
    End Function

    Private Sub Activa_Calculos()
        Dim Tx As MiTextbox
        Dim Cal As String
        Dim Cod As String
        For I = 0 To UBound(MTxt) - 1
            Tx = MTxt(I)
            Cal = Tx.Cal
            If Cal = "" Then Continue For
            Dim J As Short = 0
            While J < Len(Cal)
                J += 1
                If Mid(Cal, J, 1) = "@" Then
                    Cod = ""
                    J += 1
                    ' The code runs while characters compare between "0" and "z", which covers
                    ' digits and letters; for example, "@IMPORTE*2" yields "IMPORTE".
                    While J <= Len(Cal) And Mid(Cal, J, 1) >= "0" And Mid(Cal, J, 1) <= "z"
                        Cod = Cod & Mid(Cal, J, 1)
                        J += 1
                    End While
                    ' With "(REM-COND-VALOR=)", only part 1 of the formula goes into the
                    ' assignment, and each later part is appended as its own parenthesised action.
                    If InStr(Cal, "(REM-COND-VALOR=)") > 0 Then
                        Dim Partes = Get_Partes(Cal)
                        Dim Tira = "(FUN-ASIGNACION=" & Tx.Nombre & "|" & Partes(1) & ")"
                        If Campos.Columns.IndexOf(Cod) <> -1 Then
                        ' The InStr check keeps repeated calls from appending the same action
                        ' twice.
                        If InStr(Acciones_Cambio(Campos.Columns.IndexOf(Cod)), Tira) = 0 Then
                            Acciones_Cambio(Campos.Columns.IndexOf(Cod)) = Acciones_Cambio(Campos.Columns.IndexOf(Cod)) & Tira
                        End If
                        If UBound(Partes) > 1 Then
                            For K As Short = 2 To UBound(Partes)
                                Tira = "(" & Partes(K) & ")"
                                If InStr(Acciones_Cambio(Campos.Columns.IndexOf(Cod)), Tira) = 0 Then
                                    Acciones_Cambio(Campos.Columns.IndexOf(Cod)) = Acciones_Cambio(Campos.Columns.IndexOf(Cod)) & Tira
                                End If
                            Next
                        End If
                        End If
                    Else
                        If (Glo_Desarrollo Or Glo_DesarrolloBraletro) And Depura_Fic Then
                            Depura("     activando cálculos de: " & Cod, False)
                        End If
                        If Campos.Columns.IndexOf(Cod) <> -1 Then
                            ' Otherwise the whole formula is the assigned value; for example,
                            ' "(FUN-ASIGNACION=TOTAL|@A+@B)" is appended to both A and B.
                            Dim Tira = "(FUN-ASIGNACION=" & Tx.Nombre & "|" & Cal & ")"
                            If InStr(Acciones_Cambio(Campos.Columns.IndexOf(Cod)), Tira) = 0 Then
                                Acciones_Cambio(Campos.Columns.IndexOf(Cod)) = Acciones_Cambio(Campos.Columns.IndexOf(Cod)) & Tira
                            End If
                        End If
                    End If
                End If
            End While
        Next
    End Sub

    ''' <summary>
    ''' Skipped while actions run unless Hazlo_Siempre is set, and on first load once an action has
    ''' already focused a text box. "GRABANDO" as Desde_Donde keeps the current tab.
    ''' </summary>
    Private Sub Enfoque_Defecto(Optional Hazlo_Siempre As Boolean = False, Optional Desde_Donde As String = "")
        Dim Tx As MiTextbox = Nothing
        Dim NomTab As String
        Dim Num_Tab As Short

        If Not Hazlo_Siempre And Procesando_Acciones Then Exit Sub
        If Ha_Enfocado_Txt_En_Acciones And Desde_Donde = "PRIMERA-CARGA" Then Exit Sub

        ' The focus column is chosen by Es_Alta, Es_Modi and Buscando, checked in that order, with
        ' FOCFRM as the fallback.
        If Es_Alta Then
            NomTab = Cadena(Fila_Frm(0).Item("FOAFRM"))
        ElseIf Es_Modi Then
            NomTab = Cadena(Fila_Frm(0).Item("FOMFRM"))
        ElseIf Buscando Then
            NomTab = Cadena(Fila_Frm(0).Item("FOBFRM"))
        Else
            NomTab = Cadena(Fila_Frm(0).Item("FOCFRM"))
        End If
        If NomTab = "" And Desde_Donde = "PRIMERA-CARGA" Then Exit Sub

        ' In modification mode, focus is left alone while any grid is inserting a row.
        If Es_Modi Then
            For I = 1 To Tot_Grids
                If Grid_Insert(I) Then Exit Sub
            Next
        End If

        ' Without a configured field, the first editable text box that accepts focus is used.
        If NomTab = "" Then
            For I = 0 To Campos.Columns.Count - 1
                Tx = MTxt(I)
                If Not Tx.ReadOnly AndAlso Tx.Focus() Then
                    ' Marks the first-load focus so that a later "PRIMERA-CARGA" call exits at the
                    ' top; names starting with "LISCTR" do not count.
                    If Primera_Carga And Mid(Tx.Nombre, 1, 6) <> "LISCTR" Then Ha_Enfocado_Txt_En_Acciones = True
                    If Not No_CambiaTab Then
                        If Tabs > 0 Then
                            If (Tab.SelectedIndex = 0 Or Es_Alta) AndAlso Campos.Columns.IndexOf(Tx.Nombre) <> -1 Then
                                ' Campos_Tab is one-based, so 3 selects tab index 2. Results of 0
                                ' or less become 1 unless text boxes are allowed on tab 0 in
                                ' "M-PAR", and an index past the last tab is ignored.
                                Num_Tab = CShort(Campos_Tab(Campos.Columns(Tx.Nombre).Caption) - 1)
                                If Num_Tab <= 0 AndAlso Not (Textos_En_Pestaña1 AndAlso Pantalla = "M-PAR") Then Num_Tab = 1
                                If Num_Tab <= Tabs - 1 Then Tab.SelectedIndex = Num_Tab
                            End If
                            If Tab.SelectedIndex <> 1 And Buscando Then
                                If Campos.Columns.IndexOf(Tx.Nombre) <> -1 Then
                                    Num_Tab = CShort(Campos_Tab(Campos.Columns(Tx.Nombre).Caption) - 1)
                                    If Num_Tab <= 0 AndAlso Not (Textos_En_Pestaña1 AndAlso Pantalla = "M-PAR") Then Num_Tab = 1
                                    If Num_Tab <= Tabs - 1 Then Tab.SelectedIndex = Num_Tab
                                End If
                            End If
                        End If
                    End If
                    ' Focus is requested again after a possible tab change so that the chosen box
                    ' ends up focused.
                    Tx.Focus()
                    Ultimo_Txt_Clickeado = Tx.Nombre
                    Exit For
                End If
                ' Cleared so that Tx is Nothing after the loop when no box took focus, which skips
                ' the Text_GotFocus call below.
                Tx = Nothing
            Next
            If Tabs = 0 And Hay_Lista AndAlso Not Buscando AndAlso Not Es_Modi AndAlso Not Es_Alta Then
                Texto("LISCTR").Focus()
            End If
        Else
            Tx = Texto(NomTab)
            If Not No_CambiaTab Then
                If Tab_Lista <> 0 AndAlso Campos.Columns.IndexOf(Tx.Nombre) <> -1 Then
                    Num_Tab = CShort(Campos_Tab(Campos.Columns(Tx.Nombre).Caption) - 1)
                    If Num_Tab <= 0 Then Num_Tab = 1
                    If Desde_Donde <> "GRABANDO" Then Tab.SelectedIndex = Num_Tab
                End If
            End If
            Tx.Focus()
            Ultimo_Txt_Clickeado = Tx.Nombre
        End If

        ' In search mode, Text_GotFocus is called directly for the chosen box.
        If Buscando AndAlso Not Tx Is Nothing Then
            Dim Args As EventArgs = New EventArgs()
            Text_GotFocus(Tx, Args)
        End If

    End Sub


End Class
