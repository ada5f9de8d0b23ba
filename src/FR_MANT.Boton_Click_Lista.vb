' Routes toolbar and link button clicks, tab changes and list-grid events for a data-maintenance
' form, all driven by per-button and per-form action strings. A click first passes the shared
' checks: idle lock, a running process, an unknown or disabled button, an optional button
' password, and optional pre-check functions that may cancel it. Then a fixed command runs
' (search, accept, cancel, navigate, add, delete, save, send, exit, print, help), and a linked
' screen may be opened with its actions handed over through the shared Comm_* fields. Tab changes
' and row changes in the list copy the current row into the edit fields, clear or use Datos_ok,
' and run the form's ATAFRM or ACLFRM action strings.
Option Strict Off
Option Explicit On

Partial Public Class FR_MANT
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Each early Exit Sub or GoTo Sigue leaves the click with no action, so the order of the
    ''' guards below decides which checks a button can skip.
    ''' </summary>
    Private Sub Boton_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim hab_MASTER As Boolean
        Dim Sin_Tocar As Boolean = False
        Dim Tab As Short
        Dim Funciones, Acti, Lined, Busca, Texto2 As String
        Dim Partes_Bot() As String
        Dim Solo_Cons, Modal As Boolean
        Dim b As MiButton = CType(sender, MiButton)

        If sender Is Nothing Then Exit Sub
        Ultimo_Label_Animado = ""
        Ultimo_Texto_Animado = ""
        ' Idle lock: with BloqueoSegundos = 300 and the last key 400 seconds ago, the employee
        ' password is asked before the click goes on. The two password and message screens are
        ' exempt. This handler never resets UltimoSegundoTecleado.
        If BloqueoSegundos Then
            If Pantalla <> "U-USUPAS" And Pantalla <> "U-MENSTAC" Then
                If CInt(System.DateTime.Now.Subtract(UltimoSegundoTecleado).TotalSeconds) >= BloqueoSegundos Then
                    Pide_Empleado_Password()
                End If
            End If
        End If

        Ultimo_Boton = b.Nombre

        ' A non-empty Glo_Proceso blocks every button, including exit, until that process clears
        ' it.
        If Glo_Proceso <> "" Then
            MsgBox("Operación no permitida. El proceso " & Glo_Proceso & " no ha finalizado", MsgBoxStyle.SystemModal)
            Exit Sub
        End If

        If sender Is Nothing Then
            Exit Sub
        End If

        ' Only buttons registered on the screen act; ACERCADE is the one name let through without
        ' being registered.
        If Not (Existe_Boton(b.Nombre)) Then
            If b.Nombre <> "ACERCADE" Then Exit Sub
        End If


        ' HER-ENV is also refused while the screen is not Enviable, even if the button itself is
        ' enabled.
        If Not CType(sender, MiButton).Enabled Or (b.Nombre = "HER-ENV" And Not Enviable) Then
            Exit Sub
        End If

        Depura("     Botón: " & b.Nombre, False)

        If b.Nombre = "HER-SAL" Or b.Nombre = "HER-ENV" Then
            Saliendo = True
        End If

        If b.Nombre = "HER-MIN" Then
            Me.WindowState = FormWindowState.Minimized
        End If
        Try
            Dim Tipo As String
            Tipo = e.GetType.Name

        Catch ex3 As NullReferenceException
            hab_MASTER = False
        Finally
            hab_MASTER = True
            Last_Hora_Actividad = Date.Now
        End Try


        Acti = CType(sender, MiButton).Pas
        ' A button with a Pas value asks for a password and stops unless the answer matches. In
        ' development mode the check is waived except on screens whose name starts with U-CFG.
        If Acti <> "" Then
            Preguntando_Passowrd_Boton = True
            If Procesa_Funcion("(FUN-PIDE-DATOS=U-PASSWORD||)") <> Acti And Not ((Glo_Desarrollo Or Glo_DesarrolloBraletro) And Mid(Pantalla, 1, 5) <> "U-CFG") Then
                Preguntando_Passowrd_Boton = False
                Exit Sub
            End If
            Preguntando_Passowrd_Boton = False
        End If


        Acti = CType(sender, MiButton).Ac1
        Lined = CType(sender, MiButton).Enl
        Modal = False
        ' A link such as "M-CLI|MODAL" keeps its first field as the screen to open and sets Modal
        ' when the second field is MODAL.
        If InStr(Lined, "|") > 0 Then
            Dim capr() As String

            capr = Get_Campos(Lined)
            Lined = capr(1)
            If capr(2) = "MODAL" Then
                Modal = True
            End If
        End If

        Funciones = CType(sender, MiButton).Acc
        Busca = CType(sender, MiButton).Cam
        ' A CONS... or CON... button with no search field borrows Cam from its ABRE... or ABR...
        ' twin, e.g. CON-ART takes it from ABR-ART. The second test runs only if Busca is still
        ' empty.
        If Busca = "" And Mid(b.Nombre, 1, 4) = "CONS" Then
            If Existe_Boton(Replace(b.Nombre, "CONS", "ABRE")) Then
                Busca = Boton(Replace(b.Nombre, "CONS", "ABRE")).Cam
            End If
        End If
        If Busca = "" And Mid(b.Nombre, 1, 3) = "CON" Then
            If Existe_Boton(Replace(b.Nombre, "CON", "ABR")) Then
                Busca = Boton(Replace(b.Nombre, "CON", "ABR")).Cam
            End If
        End If

        ' InStr does a substring test on the comma list. Print, modify and delete need the current
        ' list row in the edit fields first; Copy_Dt_Mk can cancel the click through Cancela_Bot.
        If InStr("HER-IM1,HER-IM2,HER-MOD,HER-BAJ", b.Nombre) > 0 Then
            If Not Es_Alta And Not Datos_ok Then
                Copy_Dt_Mk(True, True)
                If Cancela_Bot Then
                    Cancela_Bot = False
                    Exit Sub
                End If
            End If
        End If

        Solo_Cons = False
        Partes_Bot = Get_Partes(Funciones)
        Cancela_Bot = False

        If InStr(Funciones, "FUN-CANCELABOT") > 0 Then
            Solo_Cons = True
            Haciendo_CancelaBot_Previo = True
            'si hay funcones cancela bot previas deben de ejecutarse antes de evaluar si el boton debe ejecutarse
            For Tab = 1 To UBound(Partes_Bot)
                Resultado_Bot = Procesa_Funcion(Partes_Bot(Tab))
                If Cancela_Bot Then
                    Cancela_Bot = Not hab_MASTER
                    Haciendo_CancelaBot_Previo = False
                    Exit Sub
                End If
            Next Tab
            Haciendo_CancelaBot_Previo = False

        End If

        Select Case b.Nombre
            Case "HER-IM1"
                Dim Tittab As String

                Tittab = TextoText("COPIAS")
                Comm_Par4 = Tittab
                ' The built-in print runs only when the button has no action string. It reads the
                ' key condition for the current record and prints nothing when the key is empty.
                If Funciones = "" Then

                    Dim fi, CLAU As String
                    Dim nada2 As String = ""

                    CLAU = ""
                    fi = ""

                    Condicion_Clave(True, fi, CLAU, nada2, False)

                    If Nada(CLAU, False) Then Exit Select

                    Rarena()

                    Imprime(Fic & "_010.RPT", fi, CLAU, "", "", "", Tittab, False, "", "", "", False, -1)

                    Rnormal()

                End If

            Case "HER-IM2"
                Dim Tittab As String

                Tittab = TextoText("COPIAS")
                Comm_Par4 = Tittab
                If Funciones = "" Then

                    Dim fi, CLAU As String
                    Dim nada2 As String = ""

                    CLAU = ""
                    fi = ""

                    Condicion_Clave(True, fi, CLAU, nada2, False)

                    If Nada(CLAU, False) Then Exit Select

                    Imprime(Fic & "*.RPT", fi, CLAU, "", "", "", Tittab, False, "", "", "", False, -1)

                End If

            Case "HER-IMP"
                Imprimiendo = True
                ' On TPV screens and the listed screens, FUN-IMPRIMEREG may handle printing
                ' itself; "SI" ends the click without running the search.
                If Mid(Pantalla, 1, 5) = "M-TPV" Or InStr("M-CRC,M-CPC,M-CAC,M-CACT,M-CFC,M-CRP,M-CPP,M-CAP,M-CFP,M-CAC-AGRO,M-CAP-AGRO,M-CFC-AGRO,M-CFP-AGRO,M-CPC-ALA,M-CAC-FRUT,M-CFC-FRUT", Pantalla) > 0 Then
                    Dim eli As String

                    eli = Procesa_Funcion("(FUN-IMPRIMEREG=)")
                    If eli = "SI" Then
                        GoTo Sigue
                    End If
                End If
                If Not Procesando_Comm_Pantalla_Acciones Then
                    Procesando_Acciones = False
                End If
                Buscar()
            Case "HER-BUS"
                If Not Procesando_Comm_Pantalla_Acciones Then
                    Procesando_Acciones = False
                End If
                Buscar()
            Case "HER-ACE"
                ' Clearing Funciones after running them keeps the block after the Select from
                ' running them again.
                If Funciones <> "" Then
                    Procesa_Acciones(Funciones)
                    Funciones = ""
                End If
                Aceptar("", "", "")
            Case "HER-CAN"
                If Funciones <> "" Then
                    Procesa_Acciones(Funciones)
                End If
                Cancelar()
                Exit Sub
            Case "HER-PRI"
                MoveFirst()
            Case "HER-ANT"
                MovePrevious()
            Case "HER-SIG"
                MoveNext()
            Case "HER-ULT"
                MoveLast()
            Case "HER-ALT"
                Altas()
                ' After Altas, a button with its own actions runs them and stops; otherwise GoTo
                ' Sigue means a HER-ALT link is never opened.
                If Funciones <> "" And Not Solo_Cons Then
                    Procesa_Acciones(Funciones)
                    Exit Sub
                End If
                GoTo Sigue
            Case "HER-BAJ"
                Bajas(Funciones, False, False)
                Exit Sub
            Case "HER-MOD"
                Modifica()
            Case "HER-GRA"
                Ha_Grabado = Graba_Datos(Funciones)
                Exit Sub
            Case "HER-ENV"
                If Funciones <> "" Then
                    Procesa_Acciones(Funciones)
                    Funciones = ""
                End If
                'una vez se hace muy largo el proceso de envio en largo sobre todo, hay ocasiones que se genera cola de pulsaciones
                'tras llegar al final de la cola se habre pantatas, contenido y enviable
                'si hay esa situación se descarta el abrir pantallas, y cancelar
                If Enviable Then
                    ' Both TACTEC flags are cleared together, and only when both are set.
                    If Glo_PulsandoTeclaTACTEC And Glo_AbriendoPantaPorTeclaTACTEC Then
                        Glo_PulsandoTeclaTACTEC = False
                        Glo_AbriendoPantaPorTeclaTACTEC = False
                    End If
                    Envia()
                    Exit Select
                Else
                    If Not (Existe_Boton("HER-GRA")) Then Exit Select
                    Ha_Grabado = Graba_Datos("")
                    If Es_Modi Or Es_Alta Then
                        Cancelar()
                    End If
                    Last_Pantalla = Pantalla
                    If InStr(Pantallas_Ram, Pantalla) > 0 And IdPantalla <> -1 Then
                        If Not (Empresa("JALTEDOR") Or Empresa("NORRALIN")) Then
                            Me.Visible = False
                        Else
                            Me.WindowState = FormWindowState.Minimized
                        End If
                    Else
                        If Pantalla = Pantalla_Inicial Then
                            Controla("Finaliza Jalmera")
                        End If
                        Me.Close()
                    End If
                    Exit Sub
                End If

            Case "HER-AYU"
                Ayuda_Pantalla(Funciones)
            Case "ACTUASEM"
                Actua_Sema()
            Case "HER-SAL"
                ' Exit is refused while adding or modifying: the buttons to press are animated, a
                ' message is shown, focus goes back to the last text box, and Cancela_Bot is set
                ' so the screen stays open.
                If Es_Modi Or Es_Alta Then
                    If Es_Modi Then
                        If Boton("HER-CAN").Enabled Then
                            Animacion_Boton("HER-CAN")
                            Animacion_Boton("HER-GRA")
                            MsgBox("Pulse Cancelar (no grabar cambios) o Grabar (modificaciones de " & Fi1Frm & ") antes de salir de esta pantalla", MsgBoxStyle.SystemModal + MsgBoxStyle.Critical)
                        Else
                            Animacion_Boton("HER-GRA")
                            MsgBox("Pulse Grabar (modificaciones de " & Fi1Frm & ")  antes de salir de esta pantalla", MsgBoxStyle.SystemModal + MsgBoxStyle.Critical)
                        End If
                    End If
                    If Es_Alta Then
                        Dim hab_ENV As Boolean

                        hab_ENV = False
                        Texto2 = ""

                        If Existe_Boton("HER-ENV") AndAlso Boton("HER-ENV").Enabled Then
                            Texto2 = "Pulse Enviar ( " & Fi1Frm & ") "
                            Animacion_Boton("HER-ENV")
                            hab_ENV = True
                        End If
                        If Not hab_ENV Then
                            Texto2 = "Grabar (nuevo " & Fi1Frm & ")"
                            If Existe_Boton("HER-CAN") AndAlso Boton("HER-CAN").Enabled Then
                                Animacion_Boton("HER-CAN")
                                Texto2 = "Cancelar (finalizar proceso de altas) o " & Texto2
                            End If
                            Animacion_Boton("HER-GRA")
                        End If

                        Texto2 = Texto2 & " antes de salir de esta pantalla"

                        ' On PDA, the warning opens the U-MEN-PDAT screen, with the title and
                        ' message passed as FUN-ASIGNACION actions, instead of a message box.
                        If Glo_Pda Then
                            Abre_Pantalla("U-MEN-PDAT", "(FUN-ASIGNACION=TITULO|******** AVISO ********)" & "(FUN-ASIGNACION=MENSAJE|" & Texto2 & ")", False, True)
                        Else
                            MsgBox(Texto2, MsgBoxStyle.Critical)
                        End If

                    End If

                    If Existe_Texto(Ultimo_Txt) Then
                        Texto(Ultimo_Txt).Focus()
                    End If
                    Cancela_Bot = True
                    GoTo Sigue
                Else
                    If Funciones <> "" Then
                        Procesa_Acciones(Funciones)
                        Funciones = ""
                    End If
                    Last_Pantalla = Pantalla
                    ' A screen kept in Pantallas_Ram is hidden, not closed, after its ACIFRM
                    ' closing actions run; any of them can set Cancela_Accion to keep it visible.
                    If InStr(Pantallas_Ram, Pantalla) > 0 And IdPantalla <> -1 Then
                        If Not (Empresa("JALTEDOR") Or Empresa("NORRALIN")) Then
                            Cancela_Accion = False

                            Funciones = Cadena(Fila_Frm(0)("ACIFRM"))
                            If Funciones <> "" Then
                                Solo_Cons = True
                                If (Glo_Desarrollo Or Glo_DesarrolloBraletro) And Depura_Fic Then
                                    Depura("     PROCESA ACCIONES CLOSING: " & Funciones, False)
                                End If
                                Procesa_Acciones(Funciones)
                            End If
                            If Cancela_Accion Then
                                GoTo Sigue
                            End If
                            Me.Visible = False
                        Else
                            Me.WindowState = FormWindowState.Minimized
                        End If
                    Else
                        ' Closing the initial screen also calls Controla before the form closes.
                        If Pantalla = Pantalla_Inicial Then
                            Controla("Finaliza Jalmera")
                        End If
                        Me.Close()
                        Exit Sub
                    End If
                End If
        End Select

        ' The rest runs only for buttons with a link or actions. Ac1 actions run first, then the
        ' link is resolved into Comm_Pantalla and Comm_Envio.
        If Lined <> "" Or Funciones <> "" Then
            If Nada(Acti, False) = False Then
                Procesa_Acciones(Acti)
            End If

            ' Translated actions are set aside in Loc_Acciones when the button has both a link and
            ' actions, unless Loc_Acciones already mentions BOT-HER-ALT or FRM-.
            If InStr(Loc_Acciones, "BOT-HER-ALT") = 0 And InStr(Loc_Acciones, "FRM-") = 0 Then
                If Lined <> "" And Funciones <> "" Then Loc_Acciones = Traduce_Campos(Funciones, False)
            End If
            If Lined <> "" Then
                Comm_Pantalla = Sustituye_Pantalla(Traduce_Campos(Lined, False))
                If Comm_Pantalla <> "" Then
                    ' Comm_Envio has the form origin|target|0|search field, e.g.
                    ' "M-FAC|M-CLI|0|CODCLI".
                    Comm_Envio = Pantalla & "|" & Comm_Pantalla & "|0|" & Busca
                    If Susti_Frm Then
                        Comm_Envio = Sustituye_Pantalla(Comm_Envio)
                    End If
                End If
            End If

            Comm_Enfoque = ""

            ' Pending Loc_Acciones go to Comm_Pantalla_Acciones and are cleared. Only without them
            ' are the button's actions run here, and only when FUN-CANCELABOT has not already run
            ' them.
            If Loc_Acciones <> "" Then
                Comm_Pantalla_Acciones = Loc_Acciones
                Loc_Acciones = ""
            Else
                If Funciones <> "" And Not Solo_Cons Then Resultado_Bot = Procesa_Acciones(Funciones)
            End If
            ' When the actions contain FUN-ABRE-PANTA, the link is not opened here. U-CFG opens
            ' only in design mode.
            If Lined <> "" And InStr(Funciones, "FUN-ABRE-PANTA") = 0 Then
                If Comm_Pantalla = "U-CFG" Then
                    If Not Glo_Diseño Then
                        MsgBox("AVISO: Tiene que estar en modo diseño para entrar en esta pantalla", MsgBoxStyle.SystemModal)

                    Else
                        Abre_Form(Comm_Pantalla, False, False)
                    End If

                Else
                    If Sin_Tocar And Empresa("MATRIC") Then
                        If Pantalla = "M-CAS" And b.Nombre = "ABRE-CUE" Then
                            If Not wilcard(TextoText("CUEDAS")) Then
                                If Not Existe_Mae(TextoText("CUEDAS")) And Not Nada(TextoText("CUEDAS"), False) Then
                                    Texto("CUEDAS").Text = ""
                                    Modal = True
                                End If
                            End If
                            If wilcard(Texto("CUEDAS").Text) Then
                                Modal = True
                            End If
                        End If
                    End If
                    Abre_Form(Comm_Pantalla, False, Modal)
                    ' After a modal screen returns, focus goes back to the last text box that had
                    ' it.
                    If Modal And Ultimo_Txt <> "" Then
                        Texto(Ultimo_Txt).Focus()
                    End If
                End If
            End If

        End If
Sigue:
    End Sub

    ''' <summary>
    ''' Ayuda de la pantalla (HER-AYU, F1): con un tema (vídeo o página) la de Ayuda; sin él, la de
    ''' FR_AYUDA para esta pantalla y su último campo.
    ''' </summary>
    Private Sub Ayuda_Pantalla(ByVal Tema As String)
        ' A non-empty topic goes to Ayuda; only an empty one opens FR_AYUDA, which is shown
        ' non-modally, so this returns at once.
        If Tema <> "" Then Ayuda(Tema) : Exit Sub
        ' FR_AYUDA gets the screen and the last field through Comm_Par1 and Comm_Par2, so these
        ' must be set before it is created.
        Comm_Par1 = Pantalla : Comm_Par2 = Ultimo_Txt
        Dim Ventana As New FR_AYUDA
        Ventana.Show()
    End Sub

    Private Sub TabPage_Click(sender As Object, e As EventArgs)
        Permite_ActivaTab_Teclado = True

    End Sub

    ''' <summary>
    ''' Uses the same idle-lock rule as the button handler, but unlike it, this resets the idle
    ''' clock after the check.
    ''' </summary>
    Private Sub TabControl_SelectedIndexChanged(sender As Object, e As EventArgs)
        If BloqueoSegundos Then
            If Pantalla <> "U-USUPAS" And Pantalla <> "U-MENSTAC" Then
                If CInt(System.DateTime.Now.Subtract(UltimoSegundoTecleado).TotalSeconds) >= BloqueoSegundos Then
                    Pide_Empleado_Password()
                End If
            End If
        End If
        UltimoSegundoTecleado = System.DateTime.Now

        ' Tab_Act() is zero-based; Tab_Nuevo is one-based, so tab 1 is the list tab.
        Dim Tab_Nuevo As Short = CShort(Tab_Act() + 1)
        If Hay_Lista And Not (Buscando) Then
            ' Leaving the list for another tab loads the current row into the fields when they are
            ' stale and not adding. With no result table, an unlicensed run skips straight to the
            ' end, missing Enfoca_Lista and ATAFRM; otherwise it warns and stops.
            If Not (Datos_ok) And Not (Es_Alta) Then
                If ListaDs.Tables.Count = 0 Then
                    If Sin_Licencia Then
                        GoTo Sigue
                    Else
                        MsgBox("Selección de datos incorrecta en 'Selecciona'", MsgBoxStyle.SystemModal)
                    End If
                    Exit Sub
                Else
                    If Tab_Nuevo <> 1 And ListaDs.Tables(0).Rows.Count > 0 Then
                        Copy_Dt_Mk(True, False)
                    End If
                End If
            End If

            ' Coming back to the list tab reselects the current row so it shows highlighted.
            If Tab_Nuevo = 1 Then

                If ListaDs.Tables.Count = 0 Then
                    MsgBox("Selección de datos incorrecta en 'Selecciona'", MsgBoxStyle.SystemModal)
                    Exit Sub
                Else
                    If ListaDs.Tables(0).Rows.Count > 0 AndAlso Lista.CurrentRowIndex > -1 Then
                        Lista.Select(Lista.CurrentRowIndex)
                    End If
                End If
            End If
        End If

        Enfoca_Lista()

        Procesa_AtaFrm()

Sigue:
    End Sub

    ''' <summary>
    ''' Runs the form's ATAFRM action string on every tab change, while Procesando_AtaFrm is set.
    ''' </summary>
    Private Sub Procesa_AtaFrm()
        Dim Funciones As String

        Funciones = Cadena(Fila_Frm(0)("ATAFRM"))
        If Funciones <> "" Then
            Dim i As Short
            Dim Partes_Bot(), Texto, Condicion_Pest() As String

            Procesando_AtaFrm = True
            Depura("     #### PROCESA ACCIONES AL CAMBIAR DE TAB ATAFRM ####", False)
            Partes_Bot = Get_Partes(Funciones)
            For i = 1 To UBound(Partes_Bot)
                Texto = Partes_Bot(i)
                ' A part "FUN-SI-ES-PEST=2|actions" runs its actions only on the second tab
                ' (Tab_Act() = 1). Mid from 16 drops the 15-character prefix; every other part
                ' runs unconditionally.
                If Mid(Texto, 1, 15) = "FUN-SI-ES-PEST=" Then
                    Condicion_Pest = Get_Campos(Mid(Texto, 16, Len(Texto)))
                    If Val(Condicion_Pest(1)) = Tab_Act() + 1 Then Procesa_Acciones(Condicion_Pest(2))
                Else
                    Procesa_Acciones(Texto)
                End If
            Next i
            Procesando_AtaFrm = False
        End If
    End Sub

    ''' <summary>
    ''' Keyboard focus never stays in the grid; it goes to the LISCTR text box, and Estaba_En_Lista
    ''' records that the user is working in the list.
    ''' </summary>
    Private Sub Lista_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Texto("LISCTR").Focus()
        Estaba_En_Lista = True
    End Sub

    Private Sub Lista_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Estaba_En_Lista = False
    End Sub

    Private Sub Lista_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Texto("LISCTR").Focus()
    End Sub

    Private Sub Lista_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Texto("LISCTR").Focus()
        If e.Button = MouseButtons.Left Then
            Dim Dg As MiDataGrid = sender
            Dim hti As DataGrid.HitTestInfo = Dg.HitTest(e.X, e.Y)
            ' A left click on a column header marks the fields stale, so the tab-change and button
            ' paths call Copy_Dt_Mk again before using them.
            If hti.Type = DataGrid.HitTestType.ColumnHeader Then
                Datos_ok = False
            End If
        End If
    End Sub

    Protected Sub Lista_Scroll(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Texto("LISCTR").Focus()
    End Sub

    Private Sub Lista_GotFocus(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Texto("LISCTR").Focus()
    End Sub

    Private Sub Lista_CurrentCellChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim Funciones As String

        ' On the list tab, when fields sit on the first tab (except on M-PAR), they are reset with
        ' Scr_Init before the new row loads.
        If Tab_Act() = 0 And Not Pantalla_Limpia Then
            If Textos_En_Pestaña1 And Pantalla <> "M-PAR" Then
                Scr_Init(True, True)
            End If
        End If

        Datos_ok = False

        ' The previous row is unselected only if it is still within the row count, and any failure
        ' is ignored; then the new current row is selected and remembered.
        If Ultima_Row_Lista <= ListaDs.Tables(0).Rows.Count - 1 Then
            Try
                Lista.UnSelect(Ultima_Row_Lista)
            Catch ex As Exception
            End Try
        End If
        Ultima_Row_Lista = Lista.CurrentRowIndex
        Lista.Select(Ultima_Row_Lista)

        ' And binds tighter than Or: copy when there is one tab, when on a tab other than the
        ' list, or on M-PAR with fields on the first tab.
        If Tabs < 2 Or Tabs > 1 And Tab_Act() > 0 Or Textos_En_Pestaña1 And Pantalla = "M-PAR" Then
            Copy_Dt_Mk(False, False)
        End If
        Registro()
        ' The ACLFRM action string runs after every row change, once Registro has run.
        Funciones = Cadena(Fila_Frm(0)("ACLFRM"))
        If Funciones <> "" Then
            Depura("     #### PROCESA ACCIONES AL CAMBIAR DE LINEA EN LA LISTA ACLFRM ####", False)
            Procesa_Acciones(Funciones)
        End If
        Texto("LISCTR").Focus() 'asigna el control al contador de puntero

    End Sub

    Private Sub Lista_DoubleClick(ByVal sender As Object, ByVal e As EventArgs)
        ' A double click on a sendable screen marks it as exiting and clicks HER-ENV, so sending
        ' follows the same path as the toolbar button.
        If Enviable Then
            Saliendo = True
            Boton("HER-ENV").PerformClick()
        End If

    End Sub

End Class
