' Colours grid cells from text rules, turns the mouse wheel into record moves or arrow keys, and
' paints the form's extra bands, borders and configured graphics. FormatGridRow splits
' Colores_Listas into rules, puts the current row's cell values into each rule, compares the two
' operands and picks a brush for the whole row or for one column. OnPaint runs a one-time setup
' while Primera_Carga is set: tab stops, initial focus, and the keyboard, load and pending
' actions, any of which can close the form through Cancela_Bot. On every paint it then handles a
' pending Comm_Envio or Comm_Enfoque request and draws the DsGRA lines and rectangles for this
' screen.
Imports System.Data.SqlClient
Imports System.Drawing.Imaging
Imports System.Windows.Forms.ToolBarButton
Imports Prinerex.Comun_Publico

Partial Public Class FR_MANT
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

#End Region

    ''' <summary>
    ''' Runs once per cell that is formatted. Each rule's fields are read from index 1 as grid name,
    ''' left operand, operator, right operand and colour target. A rule only takes effect when it
    ''' matches, and a later match replaces an earlier one's BackBrush.
    ''' </summary>
    Private Sub FormatGridRow(ByVal sender As Object, ByVal e As DataGridFormatCellEventArgs)
        Dim x As System.Windows.Forms.DataGrid
        ' Starts with one empty element so the catch message can still read PC(i) if Get_Partes
        ' throws while i is 0.
        Dim PC() As String = {""}
        Dim Tra() As String
        Dim Sol As String = ""

        Dim Glo_Posic_X As Integer
        Dim Glo_Posic_Y As Integer

        ' NombreGrid is read late-bound on an Object, so this only resolves at run time.
        If sender.NombreGrid = "LISTA" Then
            x = Lista
        Else
            x = Grid(Gi(sender.NombreGrid))
        End If

        Dim Sol_Pos As String
        Dim i As Integer

        Try
            PC = Get_Partes(Colores_Listas)
            ' Starts at 1, so element 0 of the split result is never treated as a rule.
            For i = 1 To UBound(PC)
                Sol_Pos = ""
                Tra = Get_Campos(PC(i))
                If Tra(1) = sender.NombreGrid Then
                    ' Replaces every "!X-COLnn" token with the value at the current row and column
                    ' nn, and strips all parentheses from the rule. For example, "!X-COL03" with
                    ' "120" in column 3 of this row becomes "120".
                    Do
                        Glo_Posic_X = InStr(PC(i), "!X-COL")
                        If Glo_Posic_X > 0 Then
                            Glo_Posic_Y = Val(Mid(PC(i), Glo_Posic_X + 6, 2))
                            ' A token not followed by two digits, such as "!X-COL3,", gives Val 3
                            ' and Format "03", which differs from "3,". The loop stops and leaves
                            ' the token, which the warning below catches.
                            If Mid(PC(i), Glo_Posic_X + 6, 2) <> Format(Glo_Posic_Y, "00") Then Exit Do
                            PC(i) = Replace(Replace(Replace(PC(i), "!X-COL" & Format(Glo_Posic_Y, "00"), Cadena(x(e.Row, Glo_Posic_Y))), ")", ""), "(", "")
                        End If
                    Loop While Glo_Posic_X > 0

                    Sol_Pos = ""
                    ' The rule is split again because the substitution changed its operand fields.
                    Tra = Get_Campos(PC(i))


                    ' Only the last unresolved rule's text survives in Sol, and it is shown once
                    ' after all rules are checked.
                    If InStr(Tra(2), "!X-") <> 0 Then
                        Sol = "AVISO: El dato " & Tra(2) & " no existe en la lista " & Tra(1) & vbCrLf & "Definición incorrecta de COLOR-GRID. Pulse Esc repetidamente para salir y cambie su configuración."
                    End If

                    ' Both operands must be numeric for a numeric compare, so "120" > "100" is
                    ' numeric. If either one is text, the plain string comparison below is used
                    ' instead.
                    If IsNumeric(Tra(2)) And IsNumeric(Tra(4)) Then
                        'SOLO COMPARACIONES CON NUMEROS
                        If Tra(1) = sender.NombreGrid Then
                            ' Only >, <, = and <> are recognised; any other operator leaves
                            ' Sol_Pos empty and the rule does nothing.
                            If Tra(3) = ">" Then            'MAYOR
                                If Valor_00(Tra(2)) > Valor_00(Tra(4)) Then
                                    Sol_Pos = Tra(5)
                                End If
                            ElseIf Tra(3) = "<" Then        'MENOR
                                If Valor_00(Tra(2)) < Valor_00(Tra(4)) Then
                                    Sol_Pos = Tra(5)
                                End If
                            ElseIf Tra(3) = "=" Then        'IGUAL
                                If Valor_00(Tra(2)) = Valor_00(Tra(4)) Then
                                    Sol_Pos = Tra(5)
                                End If
                            ElseIf Tra(3) = "<>" Then
                                If Not Valor_00(Tra(2)) = Valor_00(Tra(4)) Then
                                    Sol_Pos = Tra(5)
                                End If
                            End If
                        End If
                    Else
                        'SOLO COMPARACIONES CON TEXTOS
                        If Tra(1) = sender.NombreGrid Then
                            ' String comparison follows the file's Option Compare setting,
                            ' character by character.
                            If Tra(3) = ">" Then            'MAYOR
                                If Tra(2) > Tra(4) Then
                                    Sol_Pos = Tra(5)
                                End If
                            ElseIf Tra(3) = "<" Then        'MENOR
                                If Tra(2) < Tra(4) Then
                                    Sol_Pos = Tra(5)
                                End If
                            ElseIf Tra(3) = "=" Then        'IGUAL
                                If Tra(2) = Tra(4) Then
                                    Sol_Pos = Tra(5)
                                End If
                            ElseIf Tra(3) = "<>" Then
                                If Not Tra(2) = Tra(4) Then
                                    Sol_Pos = Tra(5)
                                End If
                            End If
                        End If
                    End If

                    ' The colour code is read by position. "FIL" takes characters 5 to 7 as the
                    ' colour for the whole row. "COL" takes characters 5 and 6 as the column and 8
                    ' to 10 as the colour, so "COL,02,123" colours column 2 with "123".
                    If Not Sol_Pos = "" Then
                        If Mid(Sol_Pos, 1, 3) = "FIL" Then
                            ' The selected row keeps its selection colour, except on the listed
                            ' screens, where the rule colour is applied to it too.
                            If x.CurrentRowIndex <> e.Row Or Pantalla = "U-ETI-CPC" Or Pantalla = "U-ETI-CPC2" Or Pantalla = "U-ETI-CPC3" Or Pantalla = "U-CINTA" Then
                                e.BackBrush = MiBrocha(Mid(Sol_Pos, 5, 3), sender.NombreGrid, Pantalla)
                            End If
                        ElseIf Mid(Sol_Pos, 1, 3) = "COL" Then
                            If e.Column = Val(Mid(Sol_Pos, 5, 2)) Then
                                e.BackBrush = MiBrocha(Mid(Sol_Pos, 8, 3), sender.NombreGrid, Pantalla)
                            End If
                        End If
                    End If
                End If
            Next

        Catch ex As System.IndexOutOfRangeException
            ' A rule with too few fields ends up here and stops the remaining rules for this cell.
            ' The text shown is the rule after placeholder substitution.
            MsgBox("AVISO: Fallo en la configuración de colores " & PC(i), MsgBoxStyle.SystemModal)
        End Try

        ' Shown outside the Try, so the warning also appears when an index error cut the loop
        ' short.
        If Not Sol = "" Then
            MsgBox(Sol, MsgBoxStyle.Critical)
        End If
    End Sub

    ''' <summary>
    ''' A negative Delta (wheel turned down) means the next record or a {DOWN} key. Any other value
    ''' means the previous record or {UP}.
    ''' </summary>
    Private Sub FR_MANT_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseWheel

        ' While a search is running, the keys go to whatever control has focus, so the search
        ' results scroll rather than the records.
        If Buscando Then
            If Valor(e.Delta) < 0 Then
                System.Windows.Forms.SendKeys.Send("{DOWN}")
            Else
                System.Windows.Forms.SendKeys.Send("{UP}")
            End If
            Exit Sub
        End If

        ' Record navigation only happens when the main list is the last list used, the current tab
        ' is not the list tab, and no edit or insert is in progress. Focus returns to LISCTR after
        ' each move.
        If Ultima_Lista = "LISTA" And Hay_Lista And Tab_Lista - 1 <> Tab_Act() And Not Es_Modi And Not Es_Alta Then
            If Valor(e.Delta) < 0 Then
                MoveNext()
                Texto("LISCTR").Focus()
            Else
                MovePrevious()
                Texto("LISCTR").Focus()
            End If
        Else
            If Valor(e.Delta) < 0 Then
                System.Windows.Forms.SendKeys.Send("{DOWN}")
            Else
                System.Windows.Forms.SendKeys.Send("{UP}")
            End If
        End If


    End Sub


    ''' <summary>
    ''' MyBase.OnPaint is never called, so all painting of this form's extra surface happens here.
    ''' </summary>
    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        ' While Cargando is set, painting does nothing at all, including the first-load setup
        ' below.
        If Cargando Then
            Exit Sub
        End If

        ' When the M-CPC-PORT form is open and its CODDPC box is editable, a U-CAL screen closes
        ' itself on paint.
        If IForm("M-CPC-PORT") <> -1 Then
            If Pantalla = "U-CAL" And Not Forms(IForm("M-CPC-PORT")).Panta.Texto("CODDPC").ReadOnly Then
                Me.Close()
                Exit Sub
            End If
        End If


        If Not Depura_Men Then Depura("#-PAINT " & Pantalla, False)

        ' Without a licence, the paint stops here, before the setup and the drawing below.
        If Sin_Licencia Then
            Exit Sub    '''''''''''' OJO
        End If

        Dim Acc As String

        ' Draws a 50-pixel band across the full width in colour "802", at the scaled Y position.
        ' U-PES-FAB screens are left out.
        If Version11(EstFrm) And Hay_Lista Then
            If Mid(Pantalla, 1, 9) = "U-PES-FAB" Then
                'OJO NO PONER PILATUNA
            Else
                Dim Dibujo As SolidBrush
                Dibujo = New SolidBrush(MiColor("802", "", Pantalla))


                Dim g As Graphics
                g = Me.CreateGraphics
                g.FillRectangle(Dibujo, New Rectangle(0, Resolu(71, "Y", 100, 100, "TEXTSIZE"), Me.Width, 50))

                Dibujo.Dispose()
                Dibujo = Nothing

                g.Dispose()
            End If
        End If

        Dim XX As Integer
        Dim YY As Integer

        Dim Iz As Short
        Dim De As Short
        Dim Ho As Short
        Dim Ba As Short

        ' Runs on the first paint only, because Primera_Carga is cleared further down. The Exit
        ' Sub paths below close the form before that point is reached.
        If Primera_Carga Then
            Dim i1 As Integer
            'Lo Pongo así porque no se si UBound(MTxt) es cte
            For i1 = 0 To UBound(MTxt) - 1
                ' The loop bound stops before the last index of MTxt, and the MBot loop does the
                ' same.
                MTxt(i1).TabStop = True
            Next

            For i1 = 0 To UBound(MBot) - 1
                MBot(i1).TabStop = True
            Next

            If Me.Tabs > 0 And Hay_Lista And Lista IsNot Nothing Then
                ' Focus goes to the list's selected row only when TAAFRM is 1, a row is selected,
                ' and no action or search has already claimed focus. Otherwise the default focus
                ' is used, unless the actions changed the tab.
                If Not Ha_Enfocado_Txt_En_Acciones And Not Buscando And Not Es_Alta And Fila_Frm(0)("TAAFRM") = 1 And Lista.CurrentRowIndex > -1 Then
                    Texto("LISCTR").Focus()
                    Lista.Select(Lista.CurrentRowIndex)

                ElseIf Not Tab_Cambiado_Acciones Then
                    Enfoque_Defecto(True, "PRIMERA-CARGA")
                End If

            Else
                Enfoque_Defecto(True, "PRIMERA-CARGA")
            End If

            'PROCESO ACCIONES DEL TECLADO
            Acc = Cadena(Fila_Frm(0)("TECFRM"))
            ' Keyboard actions from TECFRM run before the load actions from ABRFRM.
            If Not Acc = "" Then
                If (Glo_Desarrollo Or Glo_DesarrolloBraletro) And Depura_Fic Then
                    Depura("     PROCESA ACCIONES TECLADO: " & Acc, False)
                End If
                Procesa_Acciones(Acc)
            End If

            'PROCESO ACCIONES DEL LOAD FORM
            Acc = Cadena(Fila_Frm(0)("ABRFRM"))
            ' Procesando_AbrFrm blocks a second run of the ABRFRM actions if they cause another
            ' paint while they are running.
            If Not Acc = "" And Not Procesando_AbrFrm And Not Cargando Then
                If (Glo_Desarrollo Or Glo_DesarrolloBraletro) And Depura_Fic Then
                    Depura("     PROCESA ACCIONES LOAD: " & Acc, False)
                End If
                Procesando_AbrFrm = True
                Procesa_Acciones(Acc)
                Procesando_AbrFrm = False

                ' An action that set Cancela_Bot closes the form. Saliendo is set before Close so
                ' that exit is marked as intended.
                If Cancela_Bot Then
                    Saliendo = True
                    Me.Close()
                    Exit Sub
                Else
                    Cancela_Bot = False
                End If
            End If

            'PROCESO ACCIONES DE FUN-ACC-ABRFRM=   -  SOLO DE USUARIO
            If Not Acc_AbrFrm_Pendientes = "" Then
                ' The field is cleared before the actions run, so a queued action set is processed
                ' only once.
                Acc = Acc_AbrFrm_Pendientes
                Acc_AbrFrm_Pendientes = ""
                If (Glo_Desarrollo Or Glo_DesarrolloBraletro) And Depura_Fic Then
                    Depura("     PROCESA ACCIONES (FUN-ACC-ABRFRM=) LOAD: " & Acc, False)
                End If
                Procesa_Acciones(Acc)
                If Cancela_Bot Then
                    Saliendo = True
                    Me.Close()
                    Exit Sub
                Else
                    Cancela_Bot = False
                End If
            End If

            If Pantalla = "U-CAL" Then
                Cal.Focus()
            End If

            If Existe_Texto(Ultimo_Txt) Then
                Color_Texto(Texto(Ultimo_Txt), True)
            End If

            If Version11(EstFrm) Then
                Me.FormBorderStyle = Windows.Forms.FormBorderStyle.None
            End If


            ' Loads the stored send request and screen actions into Comm_Envio and
            ' Comm_Pantalla_Acciones, then processes the send immediately.
            If Glo_Sistema_Paint2 Then
                Comm_Envio = Sistema_Paint2_Comm_Envio
                Comm_Pantalla_Acciones = Sistema_Paint2_Comm_Pantalla_Acciones
                Depura("#-Procesa_Envio " & Pantalla, False)
                Procesa_Envio()
            End If


        Else
            ' After the first paint, a TAC-TEC form is moved on every repaint to the Comm_Par1 and
            ' Comm_Par2 position, scaled by Resolu. Both values must be present and numeric.
            If Pantalla = "TAC-TEC" Then
                If Not Nada(Comm_Par1, False) And Not Nada(Comm_Par2, False) Then
                    If IsNumeric(Comm_Par1) And IsNumeric(Comm_Par2) Then
                        XX = Resolu(Comm_Par1, "X", PantaOriginalX, PantaOriginalY, "FORMLOCATION")
                        YY = Resolu(Comm_Par2, "Y", PantaOriginalX, PantaOriginalY, "FORMLOCATION")
                        Me.Location = New Point(XX, YY)
                    End If
                End If
            End If
        End If

        If Not Comm_Envio = "" Then
            Dim XPar() As String = Get_Campos(Comm_Envio)
            ' Field 2 of the request names its target screen. A request for another screen is left
            ' in Comm_Envio for that screen to pick up.
            If UBound(XPar) >= 2 Then
                If XPar(2) = Pantalla Then
                    Loc_Envio = Comm_Envio
                    ' With fewer than six fields (UBound below 5), the request can't be sent. The
                    ' HER-ENV button and the help text follow that decision.
                    If UBound(Get_Campos(Loc_Envio)) < 5 Then
                        Enviable = False
                    Else
                        Enviable = True
                        If Not Es_Alta And Not Es_Modi Then
                            Msg1.Text = "F12 o Enter para seleccionar o dobleclick en indicador"
                        Else
                            Msg1.Text = "F12 o Enter para guardar y enviar"
                        End If


                        Mensaje_Ayuda = Msg1.Text
                        iMensaje_Ayuda = 1
                    End If

                    If Existe_Boton("HER-ENV") Then
                        If Not Enviable Then
                            Boton("HER-ENV").Enabled = False
                        Else
                            Boton("HER-ENV").Enabled = True
                        End If
                    End If

                    ' Cleared only once this screen has taken the request, so it is handled a
                    ' single time.
                    Comm_Envio = ""
                End If
            End If

        End If

        ' Only a "LISTA" request is consumed here; any other value stays pending.
        If Not Comm_Enfoque = "" Then
            If Hay_Lista And Comm_Enfoque = "LISTA" Then
                Comm_Enfoque = ""
                Texto("LISCTR").Focus()
                If Lista.CurrentRowIndex > -1 Then
                    Lista.Select(Lista.CurrentRowIndex)
                End If
            End If
        End If

        Primera_Carga = False

        ' The graphics are skipped only for U-CONFIG on the machine named in Glo_Alumno_Practicas.
        If Not Pantalla = "U-CONFIG" OrElse Not System.Environment.MachineName = Glo_Alumno_Practicas Then
            Dim l As Pen
            Dim dr() As DataRow
            Dim aGra() As String

            l = New Pen(Color.Black, 1)
            Dim Superficie As Graphics = Me.CreateGraphics

            'Tengo que leer los gráficos de cada pantalla
            dr = DsGRA.Tables(0).Select("FRMGRA = '" & Pantalla & "' AND TABGRA = '00'")
            ' Only graphics for tab "00" of this screen are drawn. GRAGRA is comma-separated,
            ' holding the type in field 1 and four values in fields 2 to 5, so fewer than six
            ' fields are ignored.
            For Each Fila_Sel As DataRow In dr
                aGra = Get_Campos_Coma(CStr(Fila_Sel("GRAGRA")))
                If UBound(aGra) >= 5 Then
                    Select Case aGra(1)
                        Case "01"       'LINE (2,3,4,5)   3030
                            l.Color = MiColor(CStr(Fila_Sel("COLGRA")), "GRAFICOS", Pantalla)
                            l.Width = Val(Resolu(CStr(Fila_Sel("ANCGRA")), "X", PantaOriginalX, PantaOriginalY, "PENSIZE"))

                            ' The values go into Short variables and are scaled by Resolu. A line
                            ' uses them as x1, y1, x2, y2, while DrawRectangle takes them as x, y,
                            ' width, height.
                            Iz = Val(aGra(2))
                            De = Val(aGra(3))
                            Ho = Val(aGra(4))
                            Ba = Val(aGra(5))
                            Superficie.DrawLine(l, Resolu(Iz, "X", PantaOriginalX, PantaOriginalY, "LINESIZE"), Resolu(De, "Y", PantaOriginalX, PantaOriginalY, "LINESIZE"), Resolu(Ho, "X", PantaOriginalX, PantaOriginalY, "LINESIZE"), Resolu(Ba, "Y", PantaOriginalX, PantaOriginalY, "LINESIZE"))

                        Case "02"       'RECTANGULO
                            l.Color = MiColor(CStr(Fila_Sel("COLGRA")), "GRAFICOS", Pantalla)
                            l.Width = Val(Resolu(CStr(Fila_Sel("ANCGRA")), "X", PantaOriginalX, PantaOriginalY, "PENSIZE"))

                            Iz = Val(aGra(2))
                            De = Val(aGra(3))
                            Ho = Val(aGra(4))
                            Ba = Val(aGra(5))
                            Superficie.DrawRectangle(l, Resolu(Iz, "X", PantaOriginalX, PantaOriginalY, "RECTANGLESIZE"), Resolu(De, "Y", PantaOriginalX, PantaOriginalY, "RECTANGLESIZE"), Resolu(Ho, "X", PantaOriginalX, PantaOriginalY, "RECTANGLESIZE"), Resolu(Ba, "Y", PantaOriginalX, PantaOriginalY, "RECTANGLESIZE"))

                            ' The optional CORGRA fill is painted after the outline, so it covers
                            ' the outline wherever the two overlap.
                            If Not Nada(Fila_Sel("CORGRA"), False) Then
                                Using Brocha As New SolidBrush(MiColor(CStr(Fila_Sel("CORGRA")), "GRAFICOS", Pantalla))
                                    Superficie.FillRectangle(Brocha, Resolu(Iz, "X", PantaOriginalX, PantaOriginalY, "RECTANGLESIZE"), Resolu(De, "Y", PantaOriginalX, PantaOriginalY, "RECTANGLESIZE"), Resolu(Ho, "X", PantaOriginalX, PantaOriginalY, "RECTANGLESIZE"), Resolu(Ba, "Y", PantaOriginalX, PantaOriginalY, "RECTANGLESIZE"))
                                End Using
                            End If
                    End Select
                End If
            Next

            If Not Pantalla = Pantalla_Inicial Then
                ' Screens other than the initial one with background colour "502" get 3-pixel
                ' left, right and bottom border lines below MiPanel. The Width - 2 and Height - 2
                ' offsets keep the lines on the form.
                If BackColor = MiColor("502", "", "") And Version11(EstFrm) Then

                    l.Color = MiColor("803", "GRAFICOS", Pantalla)
                    l.Width = 3

                    Superficie.DrawLine(l, 0, MiPanel.Height, 0, Me.Height)
                    Superficie.DrawLine(l, Me.Width - 2, MiPanel.Height, Me.Width - 2, Me.Height)
                    Superficie.DrawLine(l, 0, Me.Height - 2, Me.Width, Me.Height - 2)

                End If
            End If

            Superficie.Dispose()
            l.Dispose()
            l = Nothing
        End If

        ' These animation markers and Abriendo_Otra are reset after every paint that gets this
        ' far.
        Ultimo_Label_Animado = ""
        Ultimo_Texto_Animado = ""
        Abriendo_Otra = False
    End Sub
End Class
