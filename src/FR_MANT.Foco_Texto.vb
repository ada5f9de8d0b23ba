Imports System.Runtime.CompilerServices
Imports System.Data.SqlClient
Imports System.Drawing.Printing
Imports System.Management
Imports MailKit.Net.Smtp
Imports MimeKit
Imports System.Net.Mail
Imports Gma.QrCodeNet.Encoding.Windows
Imports Gma.QrCodeNet.Encoding
Imports System.ComponentModel
Imports EpelOcx
Imports System.Math
Imports System.Data

Partial Public Class FR_MANT
    Inherits System.Windows.Forms.Form

#Region " Windows Controls "

#End Region

#Region " Declaraciones "

    ' default

    ' Quien la lanza

    ' Por si hay que resetear el temporizador de sesión...

    '' ESTA PARA QUE NO SE CONTROLE EN TEXTCHANGED(SENDER,E)

    '' PARA BUSCAR AUTOENLAZANTE
    '' Var Globales a Frm Abierto
    ' Var Globales Mantenimiento

    ' indica si no se debe refrescar la grid(se está actualizando)

    ' Para saber si se está intentando cancelar después de un alta(De <AYUDA)
    ' Para que cuando entre en KEY_PREVIEW busque con más exactitud

#End Region

#Region " Cuando gana o pierden el foco PROPIO CONTROL "
    Private Sub Text_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim ws_ACA As String
        Dim Txt As MiTextbox
        Txt = sender

        ' When a redirect is pending for this field, focus jumps to Debe_Ir_A. The No_Enfoque
        ' flags are set before Focus() so the events it raises can see them. Debe_Ir_A is cleared
        ' afterwards so the redirect happens once. The rest of this method still runs for the
        ' original field.
        If Debe_Ir_A <> "" And Txt.Nombre = Si_Va_A Then
            No_Enfoque = True
            No_Enfoque1 = True
            Texto(Debe_Ir_A).Focus()
            Debe_Ir_A = ""
        End If

        'Al pulsar TAB, si se va a un campo ReadOnly entonces no genera evento gotfocus:(   
        Color_Texto(Txt, True)

        'Si esta ReadOnly, hay autorización para modificar y el botón está visible(No está autorizado a modificar). No permite esto...!
        If Txt.ReadOnly And Existe_Boton("HER-MOD") Then
            If Boton("HER-MOD").Enabled Then
            End If
        End If

        ' Proc GotFocus especifico segun textbox.
        If Mid(Txt.Nombre, 1, 6) = "LISCTR" Then
            Permite_ActivaTab_Teclado = True

            If Txt.Nombre = "LISCTR" Then
                Ultima_Lista = "LISTA"

                If Enviable Then
                    If Not Es_Alta And Not Es_Modi Then
                        Msg1.Text = "F12 o Enter para seleccionar o dobleclick en indicador"
                    Else
                        Msg1.Text = "F12 o Enter para guardar y enviar"
                    End If
                ElseIf Invidente Then
                    Msg1.Text = "Teclas cursor. 1,2,3..Cambia pestaña"
                Else
                    Msg1.Text = "### Lista ### Teclas cursor. 1,2,3..Cambia pestaña"

                    If Lista.CurrentRowIndex = 0 Then
                        Msg2.Text = Fic & " PRIMER REGISTRO " & Lista.CurrentRowIndex + 1 & " de " & ListaDs.Tables(0).Rows.Count
                    ElseIf ListaDs.Tables(0).Rows.Count = 0 Then
                        Msg2.Text = Fic & " NO HAY REGISTROS SELECCIONADOS"
                    Else
                        Msg2.Text = Fic & " REGISTRO " & Lista.CurrentRowIndex + 1 & " de " & ListaDs.Tables(0).Rows.Count
                    End If
                End If

                Lista.TableStyles.Item(0).SelectionForeColor = MiColor("501")

                Lista.TableStyles.Item(0).SelectionBackColor = MiColor("503")
            Else
                Dim Ii As Short
                If Invidente Then
                    Msg1.Text = "LISTA " & Txt.Nombre
                Else
                    ' Characters 8 onward of the name are the grid key in Gi; for example
                    ' "LISCTR_DPC" gives "DPC".
                    Ii = Gi.Item(Mid(Txt.Nombre, 8, 10))
                    If Grid_Modificable(Ii) Then
                        Msg1.Text = "### " & Mid(Txt.Nombre, 8, 10) & " ### : Teclas cursor, Intro(modificar), B(borrar), A(añadir)"
                    Else
                        Msg1.Text = "### " & Mid(Txt.Nombre, 8, 10) & " ### : Teclas cursor"
                    End If
                    ' Rows are read only when the grid's dataset exists, has a table and the grid
                    ' is visible.
                    If Not GridDs(Gi.Item(Mid(Txt.Nombre, 8, 10))) Is Nothing AndAlso GridDs(Gi.Item(Mid(Txt.Nombre, 8, 10))).Tables.Count > 0 AndAlso Grid(Gi.Item(Mid(Txt.Nombre, 8, 10))).Visible Then
                        If GridDs(Gi.Item(Mid(Txt.Nombre, 8, 10))).Tables(0).Rows.Count = 0 Then
                            Msg2.Text = "### " & Grid(Gi.Item(Mid(Txt.Nombre, 8, 10))).Nombre & " ### No hay líneas"
                        ElseIf InStr(Msg2.Text, " debe existir en : ") = 0 Then
                            Msg2.Text = "### " & Grid(Gi.Item(Mid(Txt.Nombre, 8, 10))).Nombre & " ### Línea " & Grid(Gi.Item(Mid(Txt.Nombre, 8, 10))).CurrentRowIndex + 1 & " de " & GridDs(Gi.Item(Mid(Txt.Nombre, 8, 10))).Tables(0).Rows.Count
                        End If

                    End If

                    'Para las listas : Pinta el registro apuntado con el foco del grid correspondiente.
                    ' SI TENIAR 2 LISTAS EN UNA PANTALLA HABRIA PROBLEMA , ULTIMA LISTA NO TENDRIA PORQUE SER LA ULTIMA
                    ' A LA QUE SE LE HA DADO FOCUS

                    Registro_Grid(Gi.Item(Mid(Txt.Nombre, 8, 10)))

                    ' 04/11/2022
                    'ultima_Lista se utiliza para cuando encender luz del grid
                    'se accione luz de lista y se apague la anterior - TEMA CARRITO
                    Ultima_Lista = Txt.Nombre

                    Grid(Gi.Item(Mid(Txt.Nombre, 8, 10))).TableStyles.Item(0).SelectionForeColor = MiColor("501")
                    ' On the U-ETI-CPC screens the DPC list always uses fixed blue and white
                    ' selection colours.
                    If (Pantalla = "U-ETI-CPC" Or Pantalla = "U-ETI-CPC2" Or Pantalla = "U-ETI-CPC3") And Txt.Nombre = "LISCTR_DPC" Then
                        Grid(Gi.Item(Mid(Txt.Nombre, 8, 10))).TableStyles.Item(0).SelectionBackColor = Color.Blue
                        Grid(Gi.Item(Mid(Txt.Nombre, 8, 10))).TableStyles.Item(0).SelectionForeColor = Color.White
                    Else
                        Grid(Gi.Item(Mid(Txt.Nombre, 8, 10))).TableStyles.Item(0).SelectionBackColor = MiColor("503")
                    End If
                End If
            End If

            Ultimo_Txt = ""
        Else 'SI NO ES LISTA.
            ' Only editable fields turn off list keyboard mode, so passing through a read-only
            ' field keeps it.
            If Not Txt.ReadOnly Then Permite_ActivaTab_Teclado = False

            ' A read-only field bound to a grid shows that grid's current record when it gets
            ' focus.
            If Txt.Lis <> "" AndAlso Txt.ReadOnly Then
                Registro_Grid(Gi.Item(Txt.Lis))
            End If

            'SI POR ESTE CONTROL SE LLEGA A GRID PORQ TIENE MISMA CLAVE, EL GRID NO SE PINTE
            If Txt.Lis <> "" Then
                Grid(Gi.Item(Txt.Lis)).TableStyles.Item(0).SelectionForeColor = MiColor("501")
                Grid(Gi.Item(Txt.Lis)).TableStyles.Item(0).SelectionBackColor = MiColor("503")
            End If

            If Pantalla <> "TAC-TEC" Then
                Ultimo_Txt = Txt.Nombre

                Dim aaa As Boolean
                If Mid(Pantalla, 1, 5) <> "U-CFG" Then
                    Glo_TextoOriginal = Ultimo_Txt ' Variable Global que utilizará el Web Browser su propiedad DocumentComplete
                    ' If the form at Glo_PantaTacTec no longer has a TEXTO field, the index is
                    ' reset to 0 so later focus changes stop copying text into it.
                    If Glo_PantaTacTec > 0 Then
                        aaa = Forms(Glo_PantaTacTec).Panta.Existe_Texto("TEXTO")
                        If aaa Then
                            Forms(Glo_PantaTacTec).Panta.Texto("TEXTO").Text = Txt.Text
                        Else
                            Glo_PantaTacTec = 0
                        End If
                    End If
                End If
            End If

            If (Glo_Diseño) Then
                If (Mid(Txt.Nombre, 1, 6) <> "LISCTR") Then
                    ' ENL_ fields are not activated for design.
                    If Mid(Ultimo_Txt, 1, 4) <> "ENL_" Then
                        DiseñoFrm.Activa_Objeto(Pantalla, CStr(IdPantalla), "TXT" & sender.NOMBRE, sender, Tamx, Tamy, EstFrm)
                    End If
                End If
            End If

            ' Si viene de Grid no haga esto
            If Not Creando_Nueva_linea And Txt.Lis = "" And Estaba_En_Campo_Grid Then   'Si creando no borre.esta var 'Creando'en 'CREAR_NEW_LINEA' y leave 
                ' The flag is cleared before Graba_Grids so grid lines are saved once per return
                ' from a grid, and never while a new line is being created.
                Estaba_En_Campo_Grid = False
                Graba_Grids("")
            End If

            If Pantalla <> "TAC-TEC" Then
                If Not Txt.Multiline Then
                    If Pantalla = "U-CALC" Then
                        Txt.Select(0, 0)
                    Else
                        Txt.Select(0, Len(Txt.Text))

                    End If
                Else
                    ' Multiline fields put the caret at the end. AppendText("") scrolls the box to
                    ' the caret.
                    If Pantalla <> "U-CFG-WEB" Then
                        Txt.Select(Len(Txt.Text), 0)
                        Txt.AppendText("")
                    End If
                End If
            End If

            ' While Msg2 shows a non-grid duplicate-key message, the help text is left alone and
            ' the field's ACA actions are not run.
            If InStr(Msg2.Text, "ya existente", CompareMethod.Binary) > 0 And InStr(Msg2.Text, "Línea", CompareMethod.Binary) = 0 Then

            Else
                If Buscando And Txt.Con <> "" Then
                    '******************************************************************************************************************************
                    ' 'Buscando... Utilice > < : para buscar' facilita dudas sobre como buscar y buscar_en_marcha
                    '******************************************************************************************************************************
                    If Invidente Then
                        Msg1.Text = RTrim(Txt.Txt) & ". Utilice > < : para buscar"
                    Else
                        Msg1.Text = "(" & RTrim(Txt.Nombre) & ") Utilice > < : para buscar"
                    End If

                ElseIf Invidente Then
                    Msg1.Text = Txt.Txt
                ElseIf Txt.Wi1 <> "" Then ' Si es tipo alfanumér., se permite * como principio y final.
                    If Txt.Tip = "A" Then
                        Msg1.Text = "(" & RTrim(Txt.Nombre) & ") " & Txt.Txt & " Use * > < : para buscar"
                    Else
                        Msg1.Text = "(" & RTrim(Txt.Nombre) & ") " & Txt.Txt & " Use > < : para buscar"
                    End If
                Else
                    Msg1.Text = "(" & RTrim(Txt.Nombre) & ") " & Txt.Txt
                End If

                If Existe_Boton("ABRE-" & Mid(Txt.Nombre, 1, 3)) Then
                    Msg1.Text = RTrim(Msg1.Text) & " (F4 Buscar)"
                ElseIf Existe_Boton("ABR" & Txt.Nombre) Then
                    Msg1.Text = RTrim(Msg1.Text) & " (F4 Buscar)"
                End If

                If Existe_Boton("CONS-" & Mid(Txt.Nombre, 1, 3)) Then
                    Msg1.Text = RTrim(Msg1.Text) & " (May+F4 Abrir)"
                End If

                ' The help text is stored and the counter reset to 1 so the status bar alternation
                ' starts again from this field's message.
                Mensaje_Ayuda = Msg1.Text
                iMensaje_Ayuda = 1

                ' ACA actions run on entering the field only when not searching.
                If Not Buscando Then
                    ws_ACA = Txt.Aca   'Acciones que se van a ejecutar.LLama a procesa_acciones.
                    If ws_ACA <> "" Then
                        If (Glo_Desarrollo Or Glo_DesarrolloBraletro) And Depura_Fic Then
                            Depura("     PROCESA ACCIONES " & Txt.Nombre & ".ACATXT: " & ws_ACA, False)
                        End If
                        Procesa_Acciones(ws_ACA)
                    End If
                End If
                Last_Hora_Actividad = Date.Now
            End If
        End If

    End Sub


    Private Sub Text_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs)

        ' While a modal screen is opening, leaving a field does nothing at all, not even the
        ' colour reset or the field's actions.
        If Abriendo_Pantalla_Modal Then Exit Sub
        Dim ws_ACD As String, Txt As MiTextbox

        'Habilitando_Aceptar : Para cuando coge foco, no desea actuar con acciones.
        Txt = sender

        ' On U-USU-PAS the USU field keeps focus until it has a value.
        If Pantalla = "U-USU-PAS" Then
            If Txt.Nombre = "USU" AndAlso Txt.Text = "" Then
                Txt.Focus()
                Exit Sub
            End If
        End If

        Ultimo_Txt_Clickeado = ""
        OverWriteMode = False

        ' The field whose ACD actions are running is skipped here. If those actions move focus
        ' away from the same field, the nested LostFocus does not repeat the colours, the key
        ' check or the actions.
        If Procesando_Txt_Acd_Nombre <> Txt.Nombre Then

            Texto_Tecleado = ""
            Color_Texto(Txt, False)
            ' La primera parte es para detectar cuando va a añadirse un registro Pulsando F1
            If Not Buscando And Not Txt.ReadOnly And Ultimo_Campo_Clave = Txt.Nombre And Txt.Text <> "" And Es_Alta And Not Existiendo_Clave Then
                'Avisa si el registro ya existe.

                If Existe_Clave() Then
                    Existiendo_Clave = True
                    Resalta_Msg2()
                    Msg2.Text = "*** " & Fi1Frm & " " & Clave_Txt_Textos() & " ya existente ***"
                Else
                    Normal_Msg2()
                    Msg2.Text = ""
                End If

            End If


            ' LostFocus specific proc.
            If Not Buscando Then
                If Not Habilitando_Aceptar Then
                    ws_ACD = Txt.Acd
                    If ws_ACD <> "" Then
                        ' Both flags are set before Procesa_Acciones and cleared after it. Any
                        ' LostFocus raised inside the actions therefore sees this field as busy.
                        Procesando_Txt_Acd = True ' No lanze Haz_Mascara_Campo dentro de acciones.
                        Procesando_Txt_Acd_Nombre = Txt.Nombre


                        If (Glo_Desarrollo Or Glo_DesarrolloBraletro) And Depura_Fic Then
                            Depura("     PROCESA ACCIONES " & Txt.Nombre & ".ACDTXTlostfoc : " & ws_ACD, False)
                        End If
                        Procesa_Acciones(ws_ACD)

                        Procesando_Txt_Acd_Nombre = ""
                        Procesando_Txt_Acd = False
                        ' Cancela_Bot is only cleared here when no button cancel is in progress.
                        If Cancela_Bot And Not Cancelando_Boton Then Cancela_Bot = False ' Acabo de cancelar. Me han lanzado aqui desde BotClick.
                    End If

                    ' SI SE HA TECLEADO EN TEXTBOX WILCARD (*) Y SELECC EN LISTA --> PONERLO EN TEXTBOX 
                    ' (08/07/2013)

                    Dim Lanz_Buscardr As Boolean

                    Lanz_Buscardr = False

                    ' A wildcard in the field the user last typed into always launches the search.
                    ' For any other field it launches only when Nada is false for all three of
                    ' Wi1, En1 and En2.
                    If Last_Texto_Tecleado = Txt.Nombre Then
                        If wilcard(Txt.Text) Then Lanz_Buscardr = True
                    Else
                        If Not Nada(Txt.Wi1, False) And Not Nada(Txt.En1, False) And Not Nada(Txt.En2, False) Then
                            If wilcard(Txt.Text) Then

                                Lanz_Buscardr = True
                            End If
                        End If
                    End If

                    If Lanz_Buscardr Then
                        ' The button to click is the one named by the field's ACD value.
                        ' Loc_Acciones is filled first so the click handler finds the actions to
                        ' run.
                        If Cumple_Wi1(Txt.Wi1, ws_ACD) Then
                            Loc_Acciones = Traduce_Campos(Txt.Wi2, False)
                            Boton_Click(Boton(ws_ACD), e)
                            If Txt.Nombre <> "C_MODCPC" Then
                                Txt.Text = ""
                            End If
                            ' Leaving here skips Edita_Texto, validation and the list colour
                            ' handling for this exit. The text is cleared except on C_MODCPC.
                            Exit Sub
                        End If
                    Else
                        ' SOLO ENLAZO SI LE HE DADO F4
                        If Txt.En1 <> "" Then
                            ' No_Hagas_Enlaza is a one-shot skip and is consumed on the first exit
                            ' that reaches it.
                            If No_Hagas_Enlaza Then
                                No_Hagas_Enlaza = False
                            Else
                                ' If this screen was opened from this field, its first exit
                                ' consumes Pantalla_Abierta_Por and does not run Haz_Enlazas
                                ' again.
                                If Pantalla_Abierta_Por = Txt.Nombre Then
                                    Pantalla_Abierta_Por = ""
                                Else
                                    Haz_Enlazas(sender, False, False)
                                End If

                                ' The screen is about to close, so editing and validation are not
                                ' done.
                                If Abriendo_Otra Then Exit Sub 'Va a salir corriendo de la pantalla.
                            End If
                        End If
                    End If

                    ' se edita el texto en FR_MAntRef según el tipo dl campo.
                    Edita_Texto(sender)

                    ' Funcion en 4F.vb, si devuelve mensaje de error para un campo( valtot, tlftot, ..), si lo pongo en el evento textChange cada vez q deciferro pone msg error.
                    If Not Txt.ReadOnly And Not Valor_Ok(sender, ws_ACD, IdPantalla) Then
                        ' cancela_accion true es para campos clave,que ya gestiona en el Carga_Registro
                        ' si es true salir, para que no tabule a una clave no modificable...
                        If Not Cancela_Accion Then   ' Lo he cancelado porque no se muestra en la grid!!!!
                            If Txt.Lis = "" Then
                                ' If adicional para que en campos grid no ponga <<existiendo_clave>>.
                                If Txt.Nombre = Ultimo_Campo_Clave Then
                                    Existiendo_Clave = True
                                End If

                            Else
                                If Txt.Nombre = Ultimo_Campo_Clave_Grid(Gi.Item(Txt.Lis)) Then
                                    Existiendo_Clave = True
                                End If
                            End If

                            ' 06/04/2006
                            If ws_ACD <> "" And Msg2.Text <> "<< AVISO >>: " & ws_ACD Then
                                Resalta_Msg2()
                                Msg2.Text = "<< AVISO >>: " & ws_ACD
                            End If
                        End If

                    Else
                        '' PARA QUE EN EL CAMPO SER_INF DE APUNPAP NO SE QUEDE EL MENSAJE DE AVISO. (02/10/2011)
                        If Not Existiendo_Clave Then
                            If InStr(Msg2.Text, "<< AVISO >>", CompareMethod.Binary) > 0 Then
                                If InStr(Msg2.Text, Txt.Nombre, CompareMethod.Binary) > 0 Then
                                    Normal_Msg2()
                                    Msg2.Text = ""
                                End If
                            End If
                        End If
                    End If

                End If
            End If
            If Mid(Txt.Nombre, 1, 6) = "LISCTR" Then
                ' The main list gets white on blue and returns before Registro_Grid. Other lists
                ' are repainted with their current record.
                If Txt.Nombre = "LISCTR" Then
                    Lista.TableStyles.Item(0).SelectionForeColor = Color.White
                    Lista.TableStyles.Item(0).SelectionBackColor = Color.Blue
                    Glo_TextoOriginal = "LISCTR"
                    Exit Sub
                ElseIf Glo_Pda Then
                    Grid(Gi.Item(Mid(Txt.Nombre, 8, 10))).TableStyles.Item(0).SelectionForeColor = Color.Black
                    Grid(Gi.Item(Mid(Txt.Nombre, 8, 10))).TableStyles.Item(0).SelectionBackColor = Color.White
                Else
                    Grid(Gi.Item(Mid(Txt.Nombre, 8, 10))).TableStyles.Item(0).SelectionForeColor = Color.White
                    Grid(Gi.Item(Mid(Txt.Nombre, 8, 10))).TableStyles.Item(0).SelectionBackColor = Color.Blue
                End If
                Registro_Grid(Gi.Item(Mid(Txt.Nombre, 8, 10)))
            End If
        End If
    End Sub

    Private Sub Color_Texto(ByVal Txt As MiTextbox, ByVal Enfocado As Boolean)
        ' Lists are not coloured here; their selection colours are set in the focus handlers.
        If Mid(Txt.Nombre, 1, 6) <> "LISCTR" Then
            If Txt.ReadOnly Then
                ' Read-only fields leave the tab order, except for Invidente users, who can still
                ' tab to them.
                If Not Invidente Then Txt.TabStop = False
            Else
                Txt.TabStop = True
            End If

            ' While searching, the search colours replace all configured colours.
            If Buscando Then
                If Txt.ReadOnly Then
                    Txt.ForeColor = Color.Black

                    Txt.BackColor = Color.White
                ElseIf Enfocado Then
                    Txt.ForeColor = MiColor("508")
                    Txt.BackColor = MiColor("509")
                Else
                    Txt.ForeColor = MiColor("510")
                    Txt.BackColor = MiColor("511")
                End If
            Else
                If Txt.ReadOnly Then
                    If Txt.Cld = "" Then
                        Txt.ForeColor = MiColor(ColorL_Disable, "TEXTO " & Txt.Nombre, Pantalla)
                    Else
                        Txt.ForeColor = MiColor(Txt.Cld, "TEXTO " & Txt.Nombre, Pantalla)
                    End If

                    If Txt.Cfd = "" Then
                        Txt.BackColor = MiColor(ColorF_Disable, "TEXTO " & Txt.Nombre, Pantalla)
                    Else

                        Txt.BackColor = MiColor(Txt.Cfd, "TEXTO " & Txt.Nombre, Pantalla)
                    End If
                Else ' montar condiciones...
                    ' The focused colour Cle is used only when Col is set. Without Col, a focused
                    ' field is black.
                    If Txt.Col = "" Then
                        If Enfocado Then
                            Txt.ForeColor = Color.Black
                        Else
                            Txt.ForeColor = MiColor(ColorL_Enable, "TEXTO " & Txt.Nombre, Pantalla)
                        End If
                    Else
                        If Enfocado Then
                            Txt.ForeColor = MiColor(Txt.Cle, "TEXTO " & Txt.Nombre, Pantalla)
                        Else
                            Txt.ForeColor = MiColor(Txt.Col, "TEXTO " & Txt.Nombre, Pantalla)
                        End If
                    End If

                    ' A configured Cof background applies both focused and unfocused.
                    If Txt.Cof = "" Then
                        If Enfocado Then
                            Txt.BackColor = MiColor("805")
                        Else
                            Txt.BackColor = MiColor(ColorF_Enable, "TEXTO " & Txt.Nombre, Pantalla)
                        End If
                    Else
                        Txt.BackColor = MiColor(Txt.Cof, "TEXTO " & Txt.Nombre, Pantalla)
                    End If
                End If
            End If

        End If
    End Sub

    ''' <summary>
    ''' A grid accepts changes when it is enabled and the record is being added or modified, or when
    ''' it is enabled and no selection list is shown.
    ''' </summary>
    Private Function Grid_Modificable(ByVal Grid_Num As Short) As Boolean
        If Grid(Grid_Num).Enabled And (Es_Alta Or Es_Modi) Then
            Grid_Modificable = True
        ElseIf Grid(Grid_Num).Enabled And Not Hay_Lista Then
            Grid_Modificable = True
        Else
            Grid_Modificable = False
        End If
    End Function

    Private Sub GridText_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Identifica cuando se está modificando una fila del grid(para salvar)
        Dim Txt As MiTextbox
        Dim Grid_Num As Short
        Txt = sender
        ' A row is marked modified only for typed changes, not while the grid is being refreshed,
        ' text-change handling is off, or a search is running. Modificando_Linea lets a cancel
        ' check Grid_Modif.
        If Not Deshabilita_Cambio_Grid And Not Desactiva_TextChange And Not Buscando Then
            Grid_Num = Gi.Item(Txt.Lis)
            Grid_Modif(Grid_Num) = True
            Modificando_Linea = True ' para comprobar el grid_modif al cancelar
        End If

        ' Para que lo ejecute, aunque los controles del grid no tengan un ACD, para que enable/disable, etc...
        Text_TextChanged(sender, e)
    End Sub

    Private Sub GridText_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        Dim Txt As MiTextbox
        Txt = sender
        If e.KeyValue = Keys.Down Or e.KeyValue = Keys.Up Then  ' Arriba y abajo
            ' After moving rows, the whole text is reselected so the next keystroke replaces the
            ' value.
            If Not Txt.Multiline Then
                Txt.SelectionStart = 0
                Txt.SelectionLength = Len(Txt.Text)
            End If
        End If

    End Sub

#End Region


End Class
