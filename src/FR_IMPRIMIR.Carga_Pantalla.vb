' Loads and drives the print dialog form: on load it takes the parameters the caller left in
' shared Comm_ variables into form fields and clears them, applies any queued text actions, and
' scales the form, tab pages and their controls from an 800x600 design. Keyboard handling closes
' the form, prints and exits on F10, switches tabs with digit keys 1 to 5, and on the second tab
' pages and zooms the report preview. Crea_Lista places the Listados grid on the first tab and
' hooks its cell-change handler.
Imports System.Data.SqlClient
Imports SelectPdf
Imports System.Math

Partial Public Class FR_IMPRIMIR
    Inherits System.Windows.Forms.Form

    Private WithEvents Cr As Microsoft.Reporting.WinForms.ReportViewer

    Private Sub FR_IMPRIMIR_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Escape Then Me.Close()
        ' F10 prints and exits through Imprime_Y_Sal, passing True and Pantalla, while the rest of
        ' this handler still runs for the same keystroke.
        If e.KeyCode = Keys.F10 Then Imprime_Y_Sal(True, Pantalla)

        ' Stays 0 for any key that is not a digit, so the tab switch below does nothing for those
        ' keys.
        Dim accion As Short = 0

        ' And binds tighter than Or, so this accepts either the top-row digits or the keypad
        ' digits; top-row codes 48 to 57 give 0 to 9 after subtracting 48.
        If e.KeyValue >= Keys.D0 And e.KeyValue <= Keys.D9 Or
            e.KeyValue >= Keys.NumPad0 And e.KeyValue <= Keys.NumPad9 Then
            accion = e.KeyValue - 48
        End If

        ' Keypad codes run from 96 to 105, so the value from the line above is wrong for them and
        ' is replaced; for example NumPad3 (99) first gives 51, then 99 - 96 = 3.
        If (e.KeyValue >= Keys.NumPad0 And e.KeyValue <= Keys.NumPad9) Then
            accion = e.KeyValue - 96
        End If
        ' Digits 1 to 5 pick tab indexes 0 to 4, and only while Permite_CambiarTab is set; 0 and 6
        ' to 9 are ignored.
        If (accion >= 1 And accion <= 5) AndAlso Permite_CambiarTab Then
            Tab1.SelectedIndex = accion - 1
        End If
        ' Navigation and zoom keys act only on the second tab; each Left or Right press changes
        ' Zoom by 10 before it is passed to CrPanta.Zoom.
        If Tab1.SelectedIndex() = 1 Then
            If e.KeyCode = Keys.Down Or e.KeyCode = Keys.PageDown Then CrPanta.ShowNextPage()
            If e.KeyCode = Keys.Up Or e.KeyCode = Keys.PageUp Then CrPanta.ShowPreviousPage()
            If e.KeyCode = Keys.End Then CrPanta.ShowLastPage()
            If e.KeyCode = Keys.Home Then CrPanta.ShowFirstPage()
            If e.KeyCode = Keys.Left Then Zoom = Zoom - 10 : CrPanta.Zoom(Zoom)
            If e.KeyCode = Keys.Right Then Zoom = Zoom + 10 : CrPanta.Zoom(Zoom)
        End If

    End Sub

    ''' <summary>
    ''' Applies one queued action by substring match, taking the value from element 2 of what
    ''' Get_Campos returns; an action that matches none of the three markers changes nothing.
    ''' </summary>
    Private Sub Mini_Procesa_Funcion(Accion As String)
        Dim vCampos() As String
        If InStr(Accion, "FUN-ASIGNACION=EMAIL") > 0 Then
            vCampos = Get_Campos(Accion)
            Email.Text = vCampos(2)
        End If
        If InStr(Accion, "FUN-ASIGNACION=ASUNTO") > 0 Then
            vCampos = Get_Campos(Accion)
            Asunto.Text = vCampos(2)
        End If
        If InStr(Accion, "FUN-ASIGNACION=MENSAJE") > 0 Then
            vCampos = Get_Campos(Accion)
            Mensaje.Text = vCampos(2)
            ' The #NL# marker lets a single-line action carry line breaks into the message body.
            Mensaje.Text = Replace(Mensaje.Text, "#NL#", vbNewLine)
        End If

    End Sub

    Private Sub FR_IMPRIMIR_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load

        ' Every Resolu call below scales from this 800x600 design size.
        PantaOriginalX = 800
        PantaOriginalY = 600

        Dim ctl As Control
        Dim Tab As TabPage
        Dim ctlTab As Control
        Dim Factor As Single

        Dim x As Integer
        Dim y As Integer
        Dim vDatos() As String

        ' Queued actions run before the default subject and message are set, so values they assign
        ' are kept; the loop starts at index 1 and never reads element 0.
        If Not Nada(Comm_Pantalla_Acciones, False) Then
            vDatos = Get_Partes(Comm_Pantalla_Acciones)
            For x = 1 To UBound(vDatos)
                Mini_Procesa_Funcion(vDatos(x))
            Next
            ' Cleared so a later opening of the form does not replay the same actions.
            Comm_Pantalla_Acciones = ""
        End If

        If Nada(Asunto.Text, False) Then
            Asunto.Text = Cadena(Par("EMP01")) + ". Le envío fichero adjunto."
        End If

        If Nada(Mensaje.Text, False) Then
            Mensaje.Text = Par("EMASAL")
        End If


        Permite_CambiarTab = True
        Ordenacion_Ok = False

        LisCtr.TabIndex = 0
        Titulo.TabIndex = 1
        Copias.TabIndex = 2
        PagIni.TabIndex = 3
        PagFin.TabIndex = 4
        Listado.TabIndex = 5
        Impresora.TabIndex = 6
        Imprimir.TabIndex = 7
        ImprimirSalir.TabIndex = 8
        Salir.TabIndex = 9
        AsignarImp.TabIndex = 10

        Docs = Nothing
        Doc = Nothing
        iDoc = -1

        ' Each Comm_ value is copied into a form field and then emptied, which means callers have
        ' to set them again before every opening.
        Listado_Origen = Comm_Listado
        Comm_Listado = ""
        Condiciones_Glo = Comm_Par1
        Condiciones_Glo_Sql = Comm_Par1b
        Condiciones = Condiciones_Glo
        Comm_Par1 = ""
        Comm_Par1b = ""

        Impresora.Text = Comm_Par2
        Comm_Par2 = ""
        Formulas_Llamada = Comm_Par3
        Comm_Par3 = ""
        Copias_Llamada = Comm_Par4
        If Copias_Llamada <> "" Then Copias.Text = Copias_Llamada
        Comm_Par4 = ""
        View_Change_Loc = Comm_Par5
        Comm_Par5 = ""

        ' With no VALORA marker in the formulas, ValoraS is chosen; for listings whose origin
        ' contains CFC, a VALORA|N request becomes VALORA|S.
        If Not Nada(Formulas_Llamada, False) Then
            If InStr(Formulas_Llamada, "VALORA") = 0 Then
                ValoraS.Checked = True
            Else
                If InStr(Listado_Origen, "CFC") > 0 Then
                    Formulas_Llamada = Replace(Formulas_Llamada, "VALORA|N", "VALORA|S")
                End If
                If InStr(Formulas_Llamada, "VALORA|N") > 0 Then
                    ValoraN.Checked = True
                End If
                If InStr(Formulas_Llamada, "VALORA|S") > 0 Then
                    ValoraS.Checked = True
                End If
                If InStr(Formulas_Llamada, "VALORA|Y") > 0 Then
                    ValoraPRECIO.Checked = True
                End If
            End If
            LLena_Formulas()
        Else
            Formulas = ""
        End If

        ' Condition and formula fields, along with the custom-listing button, are hidden unless
        ' one of the development flags is set.
        If Not Glo_Desarrollo And Not Glo_DesarrolloBraletro Then
            LblDesa.Visible = False
            TxtCondiciones.Visible = False
            TxtFormulas.Visible = False
            Enviar_Listado_Amedida.Visible = False
        End If

        If Empresa("CCH0") And Glo_Usu = "USR" Then
            TxtFormulas.Visible = True
        End If

        Primera_Carga = True
        Me.Location = New Point(0, 0)

        ' Scaling runs level by level: the form, its direct controls, Tab1's own controls (the tab
        ' pages themselves), then each page's controls and their direct children; controls nested
        ' deeper are not resized.
        Size = New Size(Resolu(Size.Width, "X", PantaOriginalX, PantaOriginalY, "FORMSIZE"), Resolu(Size.Height, "Y", PantaOriginalX, PantaOriginalY, "FORMSIZE"))
        For Each ctl In Controls
            ctl.Size = New Size(Resolu(ctl.Size.Width, "X", PantaOriginalX, PantaOriginalY, "CONTROLSIZE"), Resolu(ctl.Size.Height, "Y", PantaOriginalX, PantaOriginalY, "CONTROLSIZE"))
            ctl.Location = New Point(Resolu(ctl.Location.X, "X", PantaOriginalX, PantaOriginalY, "CONTROLSIZE"),
                                     Resolu(ctl.Location.Y, "Y", PantaOriginalX, PantaOriginalY, "CONTROLSIZE"))
        Next

        For Each ctl In Tab1.Controls
            ctl.Size = New Size(Resolu(ctl.Size.Width, "X", PantaOriginalX, PantaOriginalY, "CONTROLSIZE"), Resolu(ctl.Size.Height, "Y", PantaOriginalX, PantaOriginalY, "CONTROLSIZE"))
            ctl.Location = New Point(Resolu(ctl.Location.X, "X", PantaOriginalX, PantaOriginalY, "CONTROLSIZE"),
                                     Resolu(ctl.Location.Y, "Y", PantaOriginalX, PantaOriginalY, "CONTROLSIZE"))
        Next

        For Each Tab In Tab1.TabPages
            For Each ctl In Tab.Controls
                ctl.Size = New Size(Resolu(ctl.Size.Width, "X", PantaOriginalX, PantaOriginalY, "CONTROLSIZE"), Resolu(ctl.Size.Height, "Y", PantaOriginalX, PantaOriginalY, "CONTROLSIZE"))
                ctl.Location = New Point(Resolu(ctl.Location.X, "X", PantaOriginalX, PantaOriginalY, "CONTROLSIZE"),
                                         Resolu(ctl.Location.Y, "Y", PantaOriginalX, PantaOriginalY, "CONTROLSIZE"))
                For Each ctlTab In ctl.Controls
                    ctlTab.Size = New Size(Resolu(ctlTab.Size.Width, "X", PantaOriginalX, PantaOriginalY, "CONTROLSIZE"), Resolu(ctlTab.Size.Height, "Y", PantaOriginalX, PantaOriginalY, "CONTROLSIZE"))
                    ctlTab.Location = New Point(Resolu(ctlTab.Location.X, "X", PantaOriginalX, PantaOriginalY, "CONTROLSIZE"),
                                             Resolu(ctlTab.Location.Y, "Y", PantaOriginalX, PantaOriginalY, "CONTROLSIZE"))

                Next
            Next

            ' A factor above 50 leads to the warning shown, which tells the user to set '.' as the
            ' decimal symbol and ',' as the thousands separator; the font is applied even after
            ' the warning.
            Factor = Resolu(Tab.Font.Size, "X", PantaOriginalX, PantaOriginalY, "FONTSIZE")
            If Factor > 50 Then
                MsgBox("AVISO: Revise en Panel de Control / Configuración regional la configuración del " &
                       "Símbolo decimal (debe ser .) y Símbolo de separación de miles (debe ser ,) para el funcionamiento correcto de Prinerex")
            End If
            Tab.Font = New Font(Tab.Font.Name, Factor, FontStyle.Regular)

        Next

        Me.Text = "Imprimir (" + Glo_EmpDir + ") " + Glo_Usu + " : " + Glo_Empresa

        Factor = Resolu(Me.Font.Size, "X", PantaOriginalX, PantaOriginalY, "FONTSIZE")
        If Factor > 50 Then
            MsgBox("AVISO: Revise en Panel de Control / Configuración regional la configuración del " &
                   "Símbolo decimal (debe ser .) y Símbolo de separación de miles (debe ser ,) para el funcionamiento correcto de Prinerex")
        End If
        Me.Font = New Font(Me.Font.Name, Factor, FontStyle.Regular)

        AsignarImp_Xtodos.Text = "Impresora / Descripción / Orden (XTODOS)"
        AsignarImp.Text = "Impresora / Descripción / Orden (" + Glo_Usu + ")"

        ' Only administrators see the option that assigns printers for all users; everyone else
        ' gets only their own.
        If Not Glo_EsAdmin Then
            AsignarImp_Xtodos.Visible = False
        End If
        Cr.RefreshReport()

    End Sub

    Private Sub Crea_Lista()
        ' The grid's position and size come from 800x600 design values scaled the same way as the
        ' other controls.
        Listados.Location() = New Point(Resolu(30, "X", PantaOriginalX, PantaOriginalY, "GRIDLOCATION"),
                                    Resolu(65, "Y", PantaOriginalX, PantaOriginalY, "GRIDLOCATION"))
        Listados.Size() = New Size(Resolu(940, "X", PantaOriginalX, PantaOriginalY, "GRIDSIZE"),
                                       Resolu(460, "Y", PantaOriginalX, PantaOriginalY, "GRIDSIZE"))
        Listados.ReadOnly() = True

        ' BringToFront keeps the grid above the controls already on TabPage1, and TabStop False
        ' leaves it out of the keyboard tab order set in Load.
        TabPage1.Controls.Add(Listados)
        Listados.BringToFront()
        Listados.TabStop = False
        ' The handler is added on each call, so each call to Crea_Lista adds one more
        ' subscription.
        AddHandler Listados.CurrentCellChanged, AddressOf Listados_CurrentCellChanged
    End Sub

End Class
