' Handles keystrokes in the record list, checks entered fields before a save, shows the record
' position in captions and the status line, and starts the add and search modes. Campos_Ok walks
' the MTxt fields that belong to the current file (Fic). Each field is checked with Valor_Ok and
' then against its link definitions (En1/En3) through Enlace_Ok. The first failure writes an "<<
' AVISO >>" message to Msg2 and ends the check. Registro and Registro_Msg2 read ListaDs and
' Lista.CurrentRowIndex, while Altas and Buscar set the mode flags (Es_Alta, Es_Modi, Buscando)
' before they reinitialise the screen fields.
Imports Prinerex.Comun_Publico
Imports Prinerex.Imprime

Partial Public Class FR_MANT 'QUITAR INHERITS Y PONER "AS FORM" PARA USAR DESDE DISENO
    Inherits System.Windows.Forms.Form

    Private Sub Lista_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
        If Saliendo Then Return
        ' And binds tighter than Or, so this reads as (D1 to D9) Or (NumPad1 to NumPad9), and the
        ' raw key value is passed on to Activa_Tab_Tecla.
        If e.KeyValue >= Keys.D1 And e.KeyValue <= Keys.D9 Or e.KeyData >= Keys.NumPad1 And e.KeyData <= Keys.NumPad9 Then  '<<<< 1 A 9 ###
            Activa_Tab_Tecla(CShort(e.KeyValue))
        ElseIf e.KeyCode = Keys.F8 AndAlso DateDiff(DateInterval.Second, Cuando_Ha_Borrado, DateTime.Now) < 30 Then
            Exit Sub
        Else
            FR_MANT_KeyDown(sender, e)
        End If
        Texto("LISCTR").Focus()
    End Sub

    '###################### SUBRUTINAS Y FUNCIONES CON PARÁMETROS POR VALOR Y/O RETORNO ##########################
    Private Function Campos_Ok(Enfoca As Boolean) As Boolean 'Si Enfoca=True enfoca el mktext erróneo
        ' Starts True and returns False at the first failing field, so fields after it are not
        ' checked in that call.
        Campos_Ok = True
        Dim Tab_Enfoca As Short, Demasiados_Mensajes As Boolean, Vl_Pte As String, Txt_Tab As TextBox = Nothing
        ' The loop ends at UBound(MTxt) - 1, so the highest index of MTxt is not visited.
        For I = 0 To UBound(MTxt) - 1
            'Subido a V7 en VB6
            If Pantalla = "M-ART" And MTxt(I).Nombre = "CODART" And Par("CODARTAUT") = "S" Then Continue For
            ' Only names longer than Lfic go on, which keeps the start position passed to Mid at 1
            ' or more.
            If Len(MTxt(I).Nombre) > Lfic Then ' ### Controlado esto pq cuando da error y opera con MTXT(I).NOMBRE=ID_ECN ###
                ' Picks fields with no Lis whose name ends in Fic; for example, with Fic = "ART"
                ' and Lfic = 3, "CODART" gives Mid("CODART", 4, 3) = "ART".
                If MTxt(I).Lis = "" And Mid(MTxt(I).Nombre, Len(MTxt(I).Nombre) - Lfic + 1, CInt(Lfic)) = Fic Then
                    '  27/04/10 Para fechas AAAAMMDD

                    If MTxt(I).Tip = "F" And Not Nada(MTxt(I).Text, False) Then
                        ' A date that does not parse is rebuilt with mk_fec, and if it still fails
                        ' it is cleared before Valor_Ok sees it.
                        If Not IsDate(MTxt(I).Text) Then
                            MTxt(I).Text = mk_fec(MTxt(I).Text)
                            If Not IsDate(MTxt(I).Text) Then MTxt(I).Text = ""
                        End If
                    End If

                    ' Valor_Ok can fill Vl_Pte with a message; if it stays empty, the check fails
                    ' but no message is shown.
                    Vl_Pte = "" ' ### "": sin mensaje de error ###
                    If Not Valor_Ok(MTxt(I), Vl_Pte, IdPantalla) Then
                        If Enfoca Then
                            '### Ponemos el tab ###
                            Tab_Enfoca = Campos_Tab(Campos.Columns(MTxt(I).Nombre).Caption) - 1
                            ' The tab number is Campos_Tab minus 1. A result of 1 gives 0, which
                            ' becomes 1, and a result of 0 gives -1, which is then raised to 0.
                            If Tab_Enfoca = 0 Then Tab_Enfoca = 1 '### Antes ponía tab pral hasta que di con este "Tercero"

                            If Tab_Enfoca < 0 Then Tab_Enfoca = 0
                            ' The tab changes only if it differs from Tab_Act and is within Tabs,
                            ' and never moves from tab 1 back to tab 0.
                            If Tab_Act <> Tab_Enfoca _
                                AndAlso Tab_Enfoca <= Tabs - 1 _
                                AndAlso Not (Tab_Enfoca = 0 And Tab_Act = 1) Then '### El signo menos lo pone porque no encuentra ningún campo 1-xxx
                                Tab.SelectedIndex = Tab_Enfoca
                            End If
                            ' Ultimo_Txt is recorded only when the field is visible and can take
                            ' focus.
                            If MTxt(I).Visible Then
                                Ultimo_Txt = MTxt(I).Nombre
                                MTxt(I).Focus()
                            End If
                        End If
                        If Vl_Pte <> "" Then
                            Resalta_Msg2()
                            Msg2.Text = "<< AVISO >>: " & Vl_Pte
                        End If

                        Campos_Ok = False
                        Exit Function
                    End If
                    If MTxt(I).En1 <> "" Or MTxt(I).En3 <> "" Then
                        ' Enl1 and Enl3 are read in parallel from index 1, so Enl3 must have at
                        ' least as many parts as Enl1.
                        Dim Enl1() As String = Get_Partes(MTxt(I).En1)
                        Dim Enl3() As String = Get_Partes(MTxt(I).En3)
                        For J = 1 To UBound(Enl1)
                            Dim Es_Oblig As Boolean = True ' Por defecto es obligatorio
                            ' A link is checked when its En1 part is set and either its En3 part
                            ' is set or the field has a value.
                            If Enl1(J) <> "" And (Enl3(J) <> "" Or Not Nada(MTxt(I).Text, False)) Then
                                Depura("Comprobando enlace: " & MTxt(I).Nombre & " = " & MTxt(I).Text & " con el fichero : " & Enl1(J), False)
                                ' Demasiados_Mensajes allows one retry: the first failure runs
                                ' Haz_Enlazas and jumps back, and a second failure is reported.
                                Demasiados_Mensajes = True
Graba_Reintentado:

                                ' 20/08/2013 Nueva forma. ¿ Se han enlazado todos los contadores en algún consumos.mov ?
                                If Enlace_Ok(MTxt(I), Enl1(J), Enl3(J), J) Then
                                    ' Va bien
                                ElseIf Demasiados_Mensajes Then
                                    Haz_Enlazas(MTxt(I), True, False)
                                    Demasiados_Mensajes = False
                                    GoTo Graba_Reintentado
                                Else
                                    Dim Enl As String() = Get_Campos(Enl3(J))
                                    ' A fourth item "NO-OBLIGA" in the En3 part makes the link
                                    ' optional, so its failure is ignored and the loop goes on.
                                    If UBound(Enl) > 2 AndAlso Enl(3) = "NO-OBLIGA" Then Es_Oblig = False
                                    If Es_Oblig Then
                                        Resalta_Msg2()
                                        Dim Msg3 = Enl1(J)
                                        ' A link starting with "=" is translated first, so the
                                        ' message names the real target.
                                        If Mid(Enl1(J), 1, 1) = "=" Then Call Traduce_Enlace(Msg3, "", "", "", CShort(0), Txt_Tab) 'Para mostrar en el message el enlace correcto
                                        ' Para dar color de error a los labels con errores
                                        ' 06/03/2014 Añadido para marcar también el de texto que hay a la derecha
                                        If Existe_Label(MTxt(I).Nombre) Then
                                            Msg2.Text = "<< AVISO >>: " & MLbl(ILbl("LBL" & MTxt(I).Nombre)).Text & " """ & MTxt(I).Text & """ debe existir en : " & Msg3
                                        Else
                                            Msg2.Text = "<< AVISO >>: " & MTxt(I).Nombre & " """ & MTxt(I).Text & """ debe existir en : " & Msg3
                                        End If
                                        Enl = Get_Campos(Msg3)
                                        ' Fields of the translated link from index 2 onward get
                                        ' the error animation on their label and text.
                                        For W = 2 To UBound(Enl)
                                            If Existe_Label(Enl(W)) Then Call Animacion_Label(Enl(W))
                                            If Existe_Texto(Enl(W)) Then Call Animacion_Texto(Enl(W))
                                        Next W
                                        Depura(Msg2.Text, False)
                                        Campos_Ok = False
                                        Exit Function
                                    End If
                                End If
                            End If
                        Next J
                    End If
                End If
            End If
        Next I
    End Function

    ''' <summary>
    ''' For U-BALPC screens the caption shows the sub-company, or the company if it is empty, and
    ''' nothing else. For U-CINTA screens the caption is left unchanged.
    ''' </summary>
    Private Sub Registro_Grid(ByVal GridNum As Short) 'Muestra el registro actual en el título y CurrentRowIndex=0
        If Mid(Pantalla, 1, 7) = "U-BALPC" Then
            If Not Nada(Glo_Emp_sub, False) Then
                Grid(GridNum).CaptionText = "* " & Trim(Glo_Emp_sub) & " *   Su compra..."
            Else
                Grid(GridNum).CaptionText = "* " & Trim(Glo_Empresa) & " *   Su compra..."
            End If
            Exit Sub
        End If
        If GridDs(GridNum) Is Nothing Then Exit Sub
        If GridDs(GridNum).Tables.Count > 0 Then
            If GridDs(GridNum).Tables(0).Rows.Count = 0 Then
                If Pantalla <> "U-CINTA" Then
                    Grid(GridNum).CaptionText = "LISTA " & Grid(GridNum).Nombre & " NO HAY REGISTROS"
                    Exit Sub
                End If
            Else
                If Pantalla <> "U-CINTA" Then
                    ' CurrentRowIndex is zero-based, so row index 0 of 5 shows "1 DE 5".
                    Grid(GridNum).CaptionText = "LISTA " & Grid(GridNum).Nombre & " " & Grid(GridNum).CurrentRowIndex + 1 & " DE " & GridDs(GridNum).Tables(0).Rows.Count
                    Exit Sub
                End If
            End If
        Else
            If Pantalla <> "U-CINTA" Then
                Grid(GridNum).CaptionText = "LISTA " & Grid(GridNum).Nombre & " NO HAY REGISTROS"
                Exit Sub
            End If
        End If
    End Sub
    Private Sub Registro() 'Muestra el registro actual en el título y CurrentRowIndex=0
        ' Assumes ListaDs has at least one table, unlike Registro_Grid, which checks for it.
        If ListaDs.Tables(0).Rows.Count = 0 Then
            Lista.CaptionText = Fic & " No hay registros seleccionados"
        Else
            Lista.CaptionText = Fic & " REGISTRO NÚM. " & Lista.CurrentRowIndex + 1 & " DE " & ListaDs.Tables(0).Rows.Count
        End If
        ' An empty list runs Cancelar before the buttons are updated, and in that case the buttons
        ' are not touched.
        If ListaDs.Tables(0).Rows.Count = 0 Then Call Cancelar() 'Cambio de sitio desde el último If
        If ListaDs.Tables(0).Rows.Count > 0 Then
            ' With 3 rows and index 2, Last and Next are disabled. Elsewhere each button is
            ' re-enabled only if its Act is not "N".
            If Lista.CurrentRowIndex = ListaDs.Tables(0).Rows.Count - 1 Then
                Boton("HER-ULT").Enabled = False : Boton("HER-SIG").Enabled = False
            Else
                If Boton("HER-ULT").Act <> "N" Then Boton("HER-ULT").Enabled = True
                If Boton("HER-SIG").Act <> "N" Then Boton("HER-SIG").Enabled = True
            End If
            If Lista.CurrentRowIndex = 0 Then
                Boton("HER-PRI").Enabled = False : Boton("HER-ANT").Enabled = False
            Else
                If Boton("HER-PRI").Act <> "N" Then Boton("HER-PRI").Enabled = True
                If Boton("HER-ANT").Act <> "N" Then Boton("HER-ANT").Enabled = True
            End If
        End If
        ' Runs after the caption and buttons reflect the current row.
        Procesa_AtaFrm()
    End Sub
    Private Sub Registro_Msg2()
        ' The last row always resets the highlight. Other rows keep an existing "<< AVISO >>"
        ' highlight but still overwrite the text.
        If ListaDs.Tables(0).Rows.Count > 0 AndAlso Lista.CurrentRowIndex = ListaDs.Tables(0).Rows.Count - 1 Then
            Normal_Msg2()
            Msg2.Text = Fic & " ÚLTIMO REGISTRO " & Lista.CurrentRowIndex + 1 & " DE " & ListaDs.Tables(0).Rows.Count
            Exit Sub
        Else
            If InStr(Msg2.Text, "<< AVISO >>") = 0 Then Call Normal_Msg2()
            If ListaDs.Tables(0).Rows.Count = 0 Then
                Msg2.Text = Fic & " NO HAY REGISTROS SELECCIONADOS"
                Exit Sub
            End If
            Msg2.Text = Fic & " REGISTRO " & Lista.CurrentRowIndex + 1 & " DE " & ListaDs.Tables(0).Rows.Count

        End If
    End Sub
    Private Sub Altas()
        ' On IXNERIO companies the user must have clocked in before adding.
        If Empresa("IXNERIO") AndAlso Not Fichado_Inicio() Then
            MsgBox("Usuario " & Glo_Usu & ". Debe fichar inicio jornada. Operación cancelada.")
            Exit Sub
        End If
        Depura("Altas : " & Pantalla, False)

        Permite_ActivaTab_Teclado = False

        ' The tab moves to 1 before the permission check, so it switches even when the add is then
        ' refused.
        If Tabs > 0 And Not (Textos_En_Pestaña1 = True And Pantalla = "M-PAR") Then
            Tab.SelectedIndex = 1
        End If
        If Permiso_Solo_Consultas Then
            ' A read-only user may add only if Pantalla appears as a substring of Pantallas_Alt.
            If InStr(Pantallas_Alt, Pantalla) = 0 Then
                MsgBox("El usuario " & Glo_Usu & " no tiene activada esta opción" & vbCrLf & "Usuario de sólo consultas", MsgBoxStyle.Critical + MsgBoxStyle.SystemModal)
                Exit Sub
            End If
        End If
        No_Enfoque = False : No_Enfoque1 = False
        Select_Actual = ""
        ' These flags tell the rest of the form that the next accept is an insert, not an edit or
        ' a search.
        Es_Alta = True : Es_Modi = False : Buscando = False
        Normal_Msg2() : Msg2.Text = ""
        Mk_Enabled(True)
        ' Order matters: fields are initialised, then filled with defaults, then set to normal
        ' appearance.
        Scr_Init(True, False) : Scr_Defecto() : Mk_Normal()
        Tb_Altas()
        Enfoque_Defecto(True, "")
        ' Actions stored in AIAFRM on the first form row run once the blank record is ready.
        Dim Vl As String = Cadena(Fila_Frm(0)("AIAFRM"))
        If Vl <> "" Then
            Depura("     #### PROCESA ACCIONES AL INICIO ALTAS AIAFRM ####", False)
            Call Procesa_Acciones(Vl)
        End If
        ' An action can set Cancela_Bot, which abandons the add straight away.
        If Cancela_Bot Then Cancelar()
    End Sub
    Private Sub Buscar()
        Depura("Inicia buscar en pantalla : " & Pantalla, False)
        If Imprimiendo Then
            Msg2.Text = "Impresión. Seleccione reg. usando > < * : y pinche Aceptar"
        Else
            Msg2.Text = "Seleccione registros usando > < * : y pinche Aceptar"
        End If

        No_Enfoque = False : No_Enfoque1 = False

        Buscando = True
        ' The tab is not switched while actions are being processed. Otherwise tab 0 moves to tab
        ' 1 except on M-PAR or U-PES-FAB screens with texts on tab 1.
        If Tabs > 0 And Not Procesando_Acciones Then
            If Tab.SelectedIndex = 0 And Tabs > 1 Then
                If Not (Textos_En_Pestaña1 = True And (Pantalla = "M-PAR" Or Mid(Pantalla, 1, 9) = "U-PES-FAB")) Then
                    Tab.SelectedIndex = 1
                End If
            End If
        End If

        Scr_Init(True, False)
        ' The fields are enabled and put in selection mode before the search defaults and focus
        ' are applied.
        Tb_Selecc() : Mk_Enabled(True) : Mk_Select() : Busqueda_Defecto() : Enfoque_Defecto(False, "")
    End Sub

End Class
