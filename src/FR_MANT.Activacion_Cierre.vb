' Handles activation, deactivation and closing of the maintenance form, with the form's data row
' (Fila_Frm) driving which actions run. Activation refreshes shared globals, enforces the idle
' password lock and runs the row's AATFRM actions before Procesa_Envio. Closing is a two-pass
' protocol keyed on Saliendo: a close the user starts is first routed through the HER-SAL button
' or turned into a minimize, and only a pass with Saliendo set runs the ACIFRM actions and the
' final checks. Closing the initial screen ends the whole application.
Imports System.ComponentModel

Partial Public Class FR_MANT
    Inherits System.Windows.Forms.Form

#Region "Variables formulario"

#End Region

#Region "Eventos formulario"
    Private Sub FR_MANT_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        If Pantalla = "TAC-TEC" Then
            If Not Depura_Men Then Depura("#-ACTIVACION " & Pantalla, False)
            Exit Sub
        End If
        If Pantalla = "TPV-TAC-SN" Or Pantalla = "U-USUPAS" Then
            ' While the password or TPV-TAC-SN screen is active, the form registered in
            ' Glo_PantaTacTec is minimized so it does not stay on top.
            If Glo_PantaTacTec > 0 Then Forms(Glo_PantaTacTec).Panta.WindowState = FormWindowState.Minimized
        End If
        If Mid(Pantalla, 1, 5) <> "U-CFG" And IdPantalla <> 0 Then
            If Glo_PantaOriginal <> "ID-" & IdPantalla Then Glo_PantaOriginal = "ID-" & IdPantalla
        End If
        'RUTINAS DE CONTROL DE TIEMPO SIN USO PARA PEDIR PASSWORD
        If BloqueoSegundos <> 0 Then
            If Pantalla <> "U-USUPAS" And Pantalla <> "U-MENSTAC" Then
                ' CInt rounds the elapsed seconds. With BloqueoSegundos = 300, an idle time of
                ' 299.6 s rounds to 300 and already asks for the password.
                If CInt((Now - UltimoSegundoTecleado).TotalSeconds) >= BloqueoSegundos Then
                    Pide_Empleado_Password()
                End If
            End If
        End If

        If Not Abriendo_Pantalla_Modal Then
            If Fila_Frm IsNot Nothing Then
                ' A detached row means the form's definition no longer exists. Its slot in Forms
                ' is cleared and Saliendo is set first, so FR_MANT_Closing leaves the close
                ' uncancelled at its Detached check.
                If Fila_Frm(0).RowState = DataRowState.Detached Then
                    Es_Modi = False
                    Es_Alta = False
                    Forms(IdPantalla).Estado = ""
                    Forms(IdPantalla).Nombre = Nothing
                    Forms(IdPantalla).Panta = Nothing
                    Saliendo = True
                    Me.Close()
                    Me.Finalize()

                    Exit Sub
                End If
                ' This is a one-shot flag. It skips the full activation once and only sends
                ' pending communication, except on TPV-TAC-ME.
                If No_Hagas_Activated And Pantalla <> "TPV-TAC-ME" Then
                    No_Hagas_Activated = False
                    Procesa_Envio()
                    Exit Sub
                End If
                ' Activando_Pantalla stays True only while the activation steps below run and is
                ' reset at the end.
                Activando_Pantalla = True

                ' In design mode without SQL Server or a config connection string, the U-CFG
                ' screen connects to CONFIG.MDB under Config_Path, and every other screen passes
                ' an empty string.
                If Glo_Diseño And Not SqlServer And Config_ConnSql = "" Then
                    If Pantalla = "U-CFG" Then
                        Conexion_Config(Genera_Cnn(Config_Path & "CONFIG.MDB", ""))
                    Else
                        Conexion_Config("")
                    End If
                End If
                Pantalla_Activa = IdPantalla
                If Not Depura_Men And Not Glo_Desarrollo Then Depura("#-ACTIVACION " & Pantalla, False)

                Dim Acciones As String = Cadena(Fila_Frm(0).Item("AATFRM"))
                If Acciones <> "" Then
                    Depura("     #### PROCESA ACCIONES AL ACTIVAR PANTALLA AATFRM ####", False)
                    Procesa_Acciones(Acciones)
                End If

                Saliendo = False


                If Pantalla = "TPV-TAC" Then
                    ' On tab 0 with TPVTACSIS = "M", after the first load, with pending actions
                    ' and an empty DAC grid, the screen switches to the table query on tab 3 with
                    ' table number 0.
                    If Tab_Act() = 0 AndAlso (Par("TPVTACSIS") = "M" And Not Primera_Carga) AndAlso (Comm_Pantalla_Acciones <> "" And GridDs(CInt(Gi("DAC"))).Tables(0).Rows.Count = 0) Then
                        CType(Texto("OPERACION"), TextBox).Text = "CONSULTA MESAS"
                        CType(Texto("MESACAC"), TextBox).Text = ""
                        CType(Texto("NUMCAC"), TextBox).Text = "0"
                        Tab.SelectedIndex = 3
                    End If
                    ' Pending actions that contain REFRES are consumed here so they do not fire on
                    ' the next activation.
                    If InStr(Comm_Pantalla_Acciones, "REFRES") > 0 Then Comm_Pantalla_Acciones = ""
                End If

                If Glo_Sistema_Paint2 Then
                    Sistema_Paint2_Comm_Envio = Comm_Envio
                    Sistema_Paint2_Comm_Pantalla_Acciones = Comm_Pantalla_Acciones
                    'ANTES DE REFRESCAR COMPRUEBA QUE NO TENGA MAS PANTALLAS
                    If InStr(Comm_Envio, Pantalla) > 0 And InStr(Comm_Envio, "|1|") > 0 Then   'comprueba que hay mas pantallas
                        Procesa_Envio()
                    End If
                Else
                    Depura("#-Procesa_Envio " & Pantalla, False)
                    Procesa_Envio()
                End If

                If Tabs > 0 Then Procesa_AtaFrm()
                Activando_Pantalla = False
            End If
        End If
    End Sub

    Private Sub FR_MANT_Deactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate
        If Not Depura_Men And Not Glo_Desarrollo Then Depura("  #-DESACTIVACION " & Pantalla, False)
        ' Clears the keys typed so far, so partial input does not carry over to another window.
        Texto_Tecleado = ""
    End Sub

    Private Sub FR_MANT_Closing(ByVal sender As Object, ByVal e As CancelEventArgs) Handles Me.Closing
        ' While a named global process is running, every close is refused, including closes with
        ' Saliendo set.
        If Glo_Proceso <> "" Then
            MsgBox("No se permite el cierre de esta ventana. El proceso " & Glo_Proceso & " no ha finalizado", MsgBoxStyle.SystemModal)
            e.Cancel = True
            Exit Sub
        End If
        If Not Saliendo Then
            ' The close is cancelled up front. The branches below either let the HER-SAL click set
            ' Saliendo, minimize screens listed in Pantallas_Ram, or re-enter Close with Saliendo
            ' set.
            e.Cancel = True
            If Existe_Boton("HER-SAL") Then
                Boton_Click(Boton("HER-SAL"), e)
                If Cancela_Bot Then
                    e.Cancel = True
                ElseIf InStr(Pantallas_Ram, Pantalla) > 0 And IdPantalla <> -1 Then
                    Me.WindowState = FormWindowState.Minimized
                ElseIf Saliendo Then
                    e.Cancel = False
                End If
            Else
                If InStr(Pantallas_Ram, Pantalla) > 0 And IdPantalla <> -1 Then
                    Me.WindowState = FormWindowState.Minimized
                Else
                    Saliendo = True
                    ' This nested Close runs the Saliendo branch. The outer event stays cancelled,
                    ' so the real close happens in the nested call.
                    Me.Close()
                End If
            End If
        Else
            Dim Acciones As String
            If Pantalla = Pantalla_Inicial Then
                If Not Check_Pantallas() Then
                    e.Cancel = True
                    Exit Sub
                End If
            End If
            If Not Saliendo Then
                ' Here closing has to go through a visible and enabled HER-SAL button. Otherwise
                ' it is refused with a message.
                If Existe_Boton("HER-SAL") Then
                    With Boton("HER-SAL")
                        If .Visible And .Enabled Then
                            Boton_Click(Boton("HER-SAL"), e)
                            If Cancela_Bot Or InStr(Pantallas_Ram, Pantalla) > 0 And IdPantalla <> -1 Then e.Cancel = True
                        Else
                            MsgBox("No se permite cerrar desde aquí. Pulse el botón de salir.", MsgBoxStyle.SystemModal + MsgBoxStyle.Critical)
                            e.Cancel = True
                        End If
                    End With
                Else
                    MsgBox("Debe salir haciendo click en el botón correspondiente.", MsgBoxStyle.SystemModal + MsgBoxStyle.Critical)
                    e.Cancel = True
                End If
            Else
                ' An empty or detached form row skips the close actions, and the close goes ahead.
                If Fila_Frm.Length = 0 Then Exit Sub
                If Fila_Frm(0).RowState.ToString() = "Detached" Then Exit Sub
                Acciones = Cadena(Fila_Frm(0).Item("ACIFRM"))
                If Acciones <> "" Then
                    If (Glo_Desarrollo Or Glo_DesarrolloBraletro) And Depura_Fic Then
                        Depura("     PROCESA ACCIONES CLOSING: " & Acciones, False)
                    End If
                    Procesa_Acciones(Acciones)
                End If
                ' A pending edit or insert blocks the close until the user saves or cancels.
                If Es_Modi Or Es_Alta Then
                    MsgBox("Pulse Grabar o Cancelar antes de salir de esta pantalla", MsgBoxStyle.SystemModal + MsgBoxStyle.Critical)
                    e.Cancel = True
                End If
                ' Cancela_Accion and No_Te_Salgas below are one-shot flags, presumably set by the
                ' ACIFRM actions. Each cancels this close and is then cleared.
                If Cancela_Accion Then
                    Cancela_Accion = False
                    e.Cancel = True
                End If
            End If
            If No_Te_Salgas Then
                No_Te_Salgas = False
                e.Cancel = True
            End If
            ' Saliendo is reset on a cancelled close, so the next close attempt starts again from
            ' the user path.
            Saliendo = Not e.Cancel
            If Saliendo Then
                If Quitar_Reloj_AlSalir Then RemoveHandler Reloj.Tick, AddressOf Reloj_Tick
                If Pantalla = Pantalla_Inicial Then
                    ' Users whose name starts with TAREAS run scheduled tasks. The app cannot
                    ' close while a task runs, and otherwise only closes after a Yes answer, with
                    ' No as the default button.
                    If Mid(Glo_Usu, 1, 6) = "TAREAS" Then
                        If Ejecutando_Tarea Then
                            MsgBox("AVISO: " & Glo_Catalogo & " - " & Glo_Usu & " Ejecutando tareas ahora mismo. No puede cerrar la aplicación", MsgBoxStyle.Critical)
                            e.Cancel = True
                        ElseIf MsgBoxResult.Yes = MsgBox("AVISO: " & Glo_Catalogo & " Si cierra esta pantalla dejarán de ejecutarse las tareas programadas." & vbCr & "¿Desea cerrar " & Glo_Catalogo & " - " & Glo_Usu & " de todos modos?", MsgBoxStyle.YesNo + MsgBoxStyle.Critical + MsgBoxStyle.DefaultButton2 + MsgBoxStyle.SystemModal) Then
                            End
                        Else
                            e.Cancel = True
                            Me.WindowState = FormWindowState.Minimized
                        End If
                    Else
                        Glo_Cerrando = True
                        ' DIBAL devices are released before End terminates the process, because
                        ' End skips any later cleanup.
                        If Par("BALPC") = "DIBAL" Then Dibal_Cierra_Dispositivos()
                        End
                    End If
                End If
            End If
        End If
    End Sub
#End Region

End Class
