' Draws configured lines and boxes on the form's tab pages and turns keystrokes into actions.
' TabPage_Paint reads DsGRA rows for the current Pantalla and tab and scales them through Resolu.
' FR_MANT_KeyDown first looks up the key name, optionally prefixed CTR+, ALT+, MAY+ or ALTGR+, as
' a column of the Teclas table, whose Caption holds a BOT-/FUN- action for Procesa_Acciones. Where
' no such mapping applies, it falls back to fixed HER- toolbar buttons. FR_Mant_Tecla replays a
' key name into the last text box through SendKeys, and ProcessTabKey steps focus through
' Busca_Txt. FR_MANT_KeyPress swallows keys that KeyDown marked in Ha_Procesado_Tecla and applies
' an idle lock timed by UltimoSegundoTecleado.
Imports CrystalDecisions.CrystalReports.Engine
Imports System.Drawing.Printing
Imports System.Drawing.Imaging
Imports System.Drawing.Text
Imports System.Drawing
Imports Gma.QrCodeNet.Encoding
Imports Gma.QrCodeNet.Encoding.Windows.Render
Imports System.IO.Ports
Imports System.Windows
Imports System.Management
Imports CrystalDecisions.Shared
Imports AxEpelOcx
'Imports Interop.EpelOcx
Imports System.ComponentModel
Imports System.Data.SqlClient

Partial Public Class FR_MANT
    Inherits System.Windows.Forms.Form

    Private Sub TabPage_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs)
        'Muy importante no debe poner Handles y el init_tabs debe estar registrado en LoadTabs
        'Simplemente es llamado cuando se creen controles ActiveX.

        Dim drTab As DataRow()
        Dim drTab0 As DataRow
        Dim i As Short
        Dim MyPen As Pen = New Pen(Color.Black, 1.0F)
        Dim Trozos() As String

        Dim x1 As Short
        Dim y1 As Short
        Dim x2 As Short
        Dim y2 As Short
        Dim MiTab As TabPage = sender

        ' Nothing is drawn without a licence, or once Saliendo has been set on the way out of the
        ' form.
        If Sin_Licencia Then Exit Sub
        If Saliendo Then Exit Sub
        Dim Columna As Short
        Arregla_Captions(False)

        ' The tab number comes from two characters of the tab name starting at position 4: a tab
        ' named "TAB03" gives Val("03") = 3, so Columna is 4 and is matched against TABGRA "04".
        Columna = 1 + Val(Mid(MiTab.Name, 4, 2))


        ' PASO 1 : COMPRUEBO SI TIENE DIBUJOS QUE INCLUIR


        drTab = DsGRA.Tables(0).Select("FRMGRA = '" & Pantalla & "' AND TABGRA = '" & Format(Columna, "00") & "'")

        ' Matching rows are drawn in table order, so later rows paint over earlier ones; pieces 2
        ' to 5 of GRAGRA are design coordinates scaled by Resolu from PantaOriginalX and
        ' PantaOriginalY.
        For i = 0 To UBound(drTab)
            drTab0 = drTab(i)
            Trozos = Get_Campos_Coma(drTab0("GRAGRA"))
            ' Entries with five or fewer comma pieces are skipped. Trozos(1) holds the shape
            ' code: "01" for a line and "02" for a box.
            If UBound(Trozos) <= 4 Then GoTo sigo
            Select Case Trozos(1)
                Case "01"
                    ' MyPen is shared by every row, so colour and width are set again for each
                    ' shape before drawing.
                    MyPen.Color = MiColor(drTab0("COLGRA"), "GRAFICOS", Pantalla)
                    MyPen.Width = Val(Resolu(drTab0("ANCGRA"), "X", PantaOriginalX, PantaOriginalY, "PENSIZE"))
                    x1 = Val(Trozos(2))
                    y1 = Val(Trozos(3))
                    x2 = Val(Trozos(4))
                    y2 = Val(Trozos(5))
                    ' For a line, the four values are two end points.
                    e.Graphics.DrawLine(MyPen, Resolu(x1, "X", PantaOriginalX, PantaOriginalY, "LINESIZE"), Resolu(y1, "Y", PantaOriginalX, PantaOriginalY, "LINESIZE"), Resolu(x2, "X", PantaOriginalX, PantaOriginalY, "LINESIZE"), Resolu(y2, "Y", PantaOriginalX, PantaOriginalY, "LINESIZE"))
                Case "02"
                    MyPen.Color = MiColor(drTab0("COLGRA"), "GRAFICOS", Pantalla)
                    MyPen.Width = Val(Resolu(drTab0("ANCGRA"), "X", PantaOriginalX, PantaOriginalY, "PENSIZE"))
                    x1 = Val(Trozos(2))
                    y1 = Val(Trozos(3))
                    x2 = Val(Trozos(4))
                    y2 = Val(Trozos(5))
                    ' For a box, the third and fourth values are width and height, not a second
                    ' corner: pieces 10,20,100,50 give a 100 by 50 box at (10,20) before scaling.
                    e.Graphics.DrawRectangle(MyPen, Resolu(x1, "X", PantaOriginalX, PantaOriginalY, "RECTANGLESIZE"), Resolu(y1, "Y", PantaOriginalX, PantaOriginalY, "RECTANGLESIZE"), Resolu(x2, "X", PantaOriginalX, PantaOriginalY, "RECTANGLESIZE"), Resolu(y2, "Y", PantaOriginalX, PantaOriginalY, "RECTANGLESIZE"))
                    ' Only boxes with a non-empty CORGRA are filled, and the brush is disposed
                    ' after each row by Using.
                    If Not Nada(drTab0("CORGRA")) Then
                        Using MiBrocha As New System.Drawing.SolidBrush(MiColor(drTab0("CORGRA"), "GRAFICOS", Pantalla))
                            e.Graphics.FillRectangle(MiBrocha, Resolu(x1, "X", PantaOriginalX, PantaOriginalY, "RECTANGLESIZE"), Resolu(y1, "Y", PantaOriginalX, PantaOriginalY, "RECTANGLESIZE"), Resolu(x2, "X", PantaOriginalX, PantaOriginalY, "RECTANGLESIZE"), Resolu(y2, "Y", PantaOriginalX, PantaOriginalY, "RECTANGLESIZE"))
                        End Using
                    End If
            End Select
sigo:
        Next


        MyPen.Dispose()
        MyPen = Nothing




        ' TabOcultos holds pipe-delimited tab numbers, so "|4|" hides the tab whose Columna is 4;
        ' this is checked on every paint, after drawing.
        If InStr(TabOcultos, "|" & Columna & "|") Then MiTab.Hide()

    End Sub

    ''' <summary>
    ''' ENTER first runs the Acd action of the last text box. Focus then returns to Ultimo_Txt, or
    ''' else to Glo_TextoOriginal, so the sent key lands in that box.
    ''' </summary>
    Public Sub FR_Mant_Tecla(ByVal Tecla As String)
        If Tecla = "ENTER" Then
            If Existe_Texto(Ultimo_Txt) Then
                Procesa_Acciones(Texto(Ultimo_Txt).Acd)
            End If
        End If
        If Ultimo_Txt <> "" Then
            Texto(Ultimo_Txt).Focus()
        ElseIf Existe_Texto(Glo_TextoOriginal) Then
            Texto(Glo_TextoOriginal).Focus()
        End If
        ' The flag is raised before SendKeys.Send, which does not wait for the key to be handled,
        ' so handlers reached by the sent key already see it set.
        Glo_PulsandoTeclaTACTEC = True
        ' Un carácter suelto va sin llaves: Mono sólo admite entre llaves los nombres de tecla.
        If Len(Tecla) = 1 Then SendKeys.Send(Tecla) Else SendKeys.Send("{" & Tecla & "}")
    End Sub

    Private Sub FR_MANT_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Me.KeyDown

        Dim Tecla As String
        Dim Accion As String
        Dim Accion0 As String
        Dim Campo As Object
        Dim Mi_Boton As MiButton
        Dim AccionF1 As String
        ' Ha_Pulsado_F4 is cleared on every key and set again only by the F4 fallback below.
        Ha_Pulsado_F4 = False
        Dim controlTecla As Boolean = False

        Tecla = ""

        Dim Procesada As Boolean

		' For Escape, a BOT- or FUN- mapping for "ESC" wins; other captions fall through. Outside
		' alta and modi the HER-SAL path runs; in alta or modi HER-CAN is clicked.
		If e.KeyCode = Keys.Escape Then 'ESC
			Tecla = "ESC"
			If Teclas.Columns.IndexOf(Tecla) <> -1 Then
				Accion = Teclas.Columns(Tecla).Caption
				If Accion <> "" Then
					If InStr(Accion, "BOT-") > 0 Or InStr(Accion, "FUN-") > 0 Then
						Procesa_Acciones(Accion)
						Cancela_Accion = False
						Exit Sub
					End If
				End If
			End If
			If Not Es_Alta And Not Es_Modi Then
				If Existe_Boton("HER-SAL") Then
					Mi_Boton = Boton("HER-SAL")
					Dim Procesado_Click As Boolean = False
					'Agosto 2022 En el movil NO ESTO NO LO TOCO : En el ESC si pulsa SALIR TENGO QUE IR A LA PESTAÑA 1
					If Not Mi_Boton.Visible And Not Glo_Pda AndAlso Val(Mid(Botones.Columns.Item(Mi_Boton.Nombre).Caption, 1, 2)) <> Tab_Act() + 1 Then
						Procesado_Click = True
					End If
					If (Mi_Boton.Visible Or Glo_Pda Or Procesado_Click) And Mi_Boton.Enabled Then
						' With Estaba_En_Lista, the form's ACIFRM action runs instead of the
						' click. The form is then hidden or minimized if Pantalla is in
						' Pantallas_Ram and IdPantalla is not -1; otherwise Saliendo is set, which
						' stops TabPage_Paint, and the form closes.
						If Not Estaba_En_Lista Then
							Call Boton_Click(Mi_Boton, e)
						Else
							'PASO WHERE WHERE PORQUE NO LO PONGA
							Accion = Cadena(Fila_Frm(0)("ACIFRM"))
							If Accion <> "" Then
								If (Glo_Desarrollo Or Glo_DesarrolloBraletro) And Depura_Fic Then Depura("     PROCESA ACCIONES CLOSING: " & Accion)
								Procesa_Acciones(Accion)
							End If
							If InStr(Pantallas_Ram, Pantalla) > 0 And IdPantalla <> -1 Then
								' de los padres del FR_MANT
								If Not Empresa("JALTEDOR") And Not Empresa("NORRALIN") Then
									Me.Visible = False
								Else
									Me.WindowState = FormWindowState.Minimized
								End If
							Else
								Saliendo = True
								Me.Close()
							End If
						End If
					End If
				ElseIf InStr(Pantallas_Ram, Pantalla) > 0 And IdPantalla <> -1 Then
					' de los padres del FR_MANT
					Me.WindowState = FormWindowState.Minimized
				Else
					Saliendo = True
					Me.Close()
				End If
			Else
				Call Boton("HER-CAN").PerformClick()
			End If
		Else
			Dim NumTecla As Boolean = False
			' Keys 1 to 9 from the top row or numpad become "1" to "9": NumPad3 gives "NUMPAD3"
			' and then "3", and D3 gives "3"; zero is not in the range. Without a caption for that
			' digit, Activa_Tab_Tecla gets the key instead.
			If (e.KeyValue >= Keys.D1 And e.KeyValue <= Keys.D9) Or (e.KeyData >= Keys.NumPad1 And e.KeyData <= Keys.NumPad9) Then
				Tecla = e.KeyCode.ToString
				Tecla = Replace(Replace(UCase(Tecla), "NUMPAD", ""), "D", "")
				If Teclas.Columns.IndexOf(Tecla) <> -1 AndAlso Not Nada(Teclas.Columns(Tecla).Caption) Then
					NumTecla = True
				End If
				If Not NumTecla Then Activa_Tab_Tecla(e.KeyValue)
			End If

			' Letters use their Keys name, such as "A"; mapped digits also arrive here. A
			' BOT-/FUN- mapping ends the handling.
			If (e.KeyValue >= Keys.A And e.KeyValue <= Keys.Z) Or NumTecla Then
				If Not NumTecla Then Tecla = e.KeyCode.ToString
				If Teclas.Columns.IndexOf(Tecla) <> -1 Then 'COGE TECLA
					Accion = Teclas.Columns(Tecla).Caption
					If Accion <> "" Then
						If InStr(Accion, "BOT-") > 0 Or InStr(Accion, "FUN-") > 0 Then
							Procesa_Acciones(Accion)
							Exit Sub
						End If
					End If
				End If
			End If

			' Function keys F1 to F12 (key codes 112 to 123) or any modifier build a composite
			' name. Ctrl+Alt alone gives ALTGR+; otherwise prefixes stack as MAY+ALT+CTR+, so
			' Ctrl+Shift+S becomes "MAY+CTR+S".
			If (e.KeyCode >= 112 And e.KeyCode <= 123) Or e.Alt Or e.Control Or e.Shift Or controlTecla Then
				Tecla = e.KeyCode.ToString
				If e.Modifiers = Keys.Control + Keys.Alt Then
					Tecla = "ALTGR+" & Tecla
				Else

					If e.Control Then Tecla = "CTR+" & Tecla
					If e.Alt Then Tecla = "ALT+" & Tecla
					If e.Shift Then Tecla = "MAY+" & Tecla
				End If
				If Teclas.Columns.IndexOf(Tecla) <> -1 Then 'COGE TECLA
					Accion0 = Teclas.Columns(Tecla).Caption
					' ALT+F1 opens U-CFG-ACC modally to edit a test action kept in Pru_Accion,
					' which persists between presses. Outside development the first use needs
					' Clave_Diaria; a refused key jumps past, keeping the table's own caption.
					If Tecla = "ALT+F1" Or Tecla = "ALTGR+F1" Then
						If Glo_Desarrollo Or Glo_DesarrolloBraletro Then
							If Glo_Desarrollo Then
								If Pru_Accion = "" Then
									Pru_Accion = "(FUN-PRUEBAS001=)"
								End If
							Else
								If Pru_Accion = "" Then
									Pru_Accion = "(FUN-XXXXXXXXXX=)"
								End If
							End If
						Else
							If Pru_Accion = "" Then
								If Not Clave_Diaria("Indique clave servicio técnico") Then GoTo NO_PRUEBAS
								Pru_Accion = "(FUN-XXXXXXXXXX=)"
							End If
						End If
						No_Hagas_Activated = True
						Cancela_Bot = False
						Fila_Comun = Nothing
						Fila_Comu2 = Nothing
						Procesa_Funcion("(FUN-ABRE-PANTA=U-CFG-ACC|(FUN-ASIGNACION=ACCIONES|" & Pru_Accion & ")(FUN-PREP-ENVIO=" & Pantalla & "|U-CFG-ACC|0|Comm_UCFGACC|ACCIONES)|SI|MODAL)")
						' The edited action returns in Comm_UCFGACC; FUN- results get a closing
						' parenthesis appended, and an empty result clears Pru_Accion, so the
						' default is seeded again next time.
						If Not Nada(Comm_UCFGACC) Then
							If InStr(Comm_UCFGACC, "FUN-") > 0 Then
								Pru_Accion = Comm_UCFGACC & ")"
							Else
								Pru_Accion = Comm_UCFGACC
							End If
						Else
							Pru_Accion = ""
						End If
						Accion0 = Pru_Accion

						If InStr(Pru_Accion, "TOTALESDO1") > 0 Then Comm_Par6 = "RECALCULA SI O SI"


					End If

NO_PRUEBAS:
					' Captions without BOT- or FUN- are evaluated by Traduce_Campos; for ALT+F1
					' any result is shown in a message box.
					If Accion0 <> "" Then
						If InStr(Accion0, "BOT-") > 0 Or InStr(Accion0, "FUN-") > 0 Then
							Campo = Procesa_Acciones(Accion0)
							Cancela_Accion = False
						Else
							Campo = Traduce_Campos(Accion0)
						End If
						If (Tecla = "ALTGR+F1" Or Tecla = "ALT+F1") And Not Nada(Campo) Then MsgBox("Resultado : " & Campo, MsgBoxStyle.SystemModal Or MsgBoxStyle.Information)

						' With Shift held, Ha_Procesado_Tecla makes KeyPress swallow the typed
						' character, and the Ctrl and function-key fallbacks below are skipped.
						If e.Shift Then
							Ha_Procesado_Tecla = True
							Exit Sub
						End If
					End If
				End If
				'miro los modificadores

				If e.Control Then
					' The Ctrl shortcuts and the function-key buttons below still run after a
					' Teclas mapping for the same key, unless Shift was held.
					Select Case e.KeyCode
						Case Keys.I
							If Existe_Boton("HER-IM1") Then
								Mi_Boton = Boton("HER-IM1")
								If Mi_Boton.Visible And Mi_Boton.Enabled Then
									Boton("HER-IM1").PerformClick()
								End If
							End If
						Case Keys.O
							If Existe_Boton("HER-IM2") Then
								Mi_Boton = Boton("HER-IM2")
								If Mi_Boton.Visible And Mi_Boton.Enabled Then Boton("HER-IM2").PerformClick()
							End If
						Case Keys.P
							If Existe_Boton("HER-IMP") Then
								Mi_Boton = Boton("HER-IMP")
								If Mi_Boton.Visible And Mi_Boton.Enabled Then
									Boton("HER-IMP").PerformClick()
								End If
							End If
					End Select
				End If
				Select Case e.KeyCode
					Case Keys.F1
						AccionF1 = ""
						If Existe_Boton("HER-AYU") Then AccionF1 = Boton("HER-AYU").Acc
						Ayuda_Pantalla(AccionF1)
					Case Keys.F4
						' Alt+F4 skips the F-key buttons entirely.
						If e.Alt Then GoTo SIGO_TECLAS
						Procesada = False
						If Existe_Boton("HER-BUS") Then
							Mi_Boton = Boton("HER-BUS")
							If Mi_Boton.Visible And Mi_Boton.Enabled Then
								Call Boton_Click(Mi_Boton, e)
								Procesada = True
							End If
						End If
						' Without a usable HER-BUS, F4 tries buttons named after the last text
						' box, in order. Ultimo_Txt "CLIENTE01" tries C_CLIENTE01, ABCLIENTE01,
						' ABRCLIENTE01, ABRCLIENTE, ABRE-CLI and ABCLIENT; failing those, a combo
						' of that name gets focus and F4 is re-sent to it.
						If Not Procesada Then
							If Existe_Texto(Ultimo_Txt) Then
								Ha_Pulsado_F4 = True
								'POR COMPATIBILIDAD VALE
								If Existe_Boton("C_" & Ultimo_Txt) Then
									Boton("C_" & Ultimo_Txt).PerformClick()
								ElseIf Existe_Boton("AB" & Ultimo_Txt) Then
									Boton("AB" & Ultimo_Txt).PerformClick()
								ElseIf Existe_Boton("ABR" & Ultimo_Txt) Then
									Boton("ABR" & Ultimo_Txt).PerformClick()
								ElseIf Existe_Boton("ABR" & Mid(Ultimo_Txt, 1, 7)) Then
									Boton("ABR" & Mid(Ultimo_Txt, 1, 7)).PerformClick()
								ElseIf Existe_Boton("ABRE-" & Mid(Ultimo_Txt, 1, 3)) Then
									Boton("ABRE-" & Mid(Ultimo_Txt, 1, 3)).PerformClick()
								ElseIf Existe_Boton("AB" & Mid(Ultimo_Txt, 1, 6)) Then
									Boton("AB" & Mid(Ultimo_Txt, 1, 6)).PerformClick()
								ElseIf Existe_Combo(Ultimo_Txt) Then
									MCom(ICom.Item(Ultimo_Txt)).Focus()
									SendKeys.Send("{F4}")
								End If
							End If
						End If
					Case Keys.F5
						Dim Pulsado_Activado As Boolean = False
						If Existe_Boton("HER-ACE") Then
							Mi_Boton = Boton("HER-ACE")
							If Mi_Boton.Visible And Mi_Boton.Enabled Then
								Pulsado_Activado = True
								Call Boton_Click(Mi_Boton, e)
							End If
						End If
						' F5 refreshes data through FUN-REFRES-DAT only when HER-ACE was not
						' clicked and the form is neither in alta nor in modi.
						If Not Pulsado_Activado And Not Es_Modi And Not Es_Alta Then
							Procesa_Funcion("(FUN-REFRES-DAT=" & ")")
						End If

					Case Keys.F6
						If Existe_Boton("HER-CAN") Then
							Mi_Boton = Boton("HER-CAN")
							If Mi_Boton.Visible And Mi_Boton.Enabled Then Call Boton_Click(Mi_Boton, e)
						End If
					Case Keys.F7
						If Existe_Boton("HER-ALT") Then
							Mi_Boton = Boton("HER-ALT")
							If Mi_Boton.Visible And Mi_Boton.Enabled Then Call Boton_Click(Mi_Boton, e)
						End If
					Case Keys.F8
						If Existe_Boton("HER-BAJ") Then
							Mi_Boton = Boton("HER-BAJ")
							If Mi_Boton.Visible And Mi_Boton.Enabled Then Call Boton_Click(Mi_Boton, e)
						End If
					Case Keys.F9
						If Existe_Boton("HER-MOD") Then
							Mi_Boton = Boton("HER-MOD")
							If Mi_Boton.Visible And Mi_Boton.Enabled Then Call Boton_Click(Mi_Boton, e)
						End If
					Case Keys.F10
						If Existe_Boton("HER-GRA") Then
							Mi_Boton = Boton("HER-GRA")
							If Mi_Boton.Visible And Mi_Boton.Enabled Then Call Boton_Click(Mi_Boton, e)
						End If
					Case Keys.F12
						' F12 also requires Enviable.
						If Existe_Boton("HER-ENV") And Enviable Then
							Mi_Boton = Boton("HER-ENV")
							If Mi_Boton.Visible And Mi_Boton.Enabled Then Call Boton_Click(Mi_Boton, e)
						End If
				End Select
			End If
SIGO_TECLAS:
			' On U-CAL, Enter always clicks HER-ENV; elsewhere only a BOT- or FUN- mapping for
			' "ENTER" is run.
			If e.KeyCode = Keys.Enter Then
				If Pantalla = "U-CAL" Then
					Boton("HER-ENV").PerformClick()
					Exit Sub
				End If
				Tecla = "ENTER"

				If Teclas.Columns.IndexOf(Tecla) <> -1 Then 'COGE TECLA
					Accion = Teclas.Columns(Tecla).Caption
					If Accion <> "" Then
						If InStr(Accion, "BOT-") > 0 Or InStr(Accion, "FUN-") > 0 Then
							Procesa_Acciones(Accion)
							Cancela_Accion = False
							Exit Sub
						End If
					End If
				End If
			End If
			' Plus and minus step through HER-SIG and HER-ANT only when no text box is current or
			' it is read-only, so signs typed into editable fields are left alone.
			If ((e.KeyCode = Keys.Add Or e.KeyCode = Keys.Oemplus) AndAlso Existe_Boton("HER-SIG") AndAlso Boton("HER-SIG").Enabled) Then
				If Ultimo_Txt = "" Then
					Boton("HER-SIG").PerformClick()
				ElseIf Texto(Ultimo_Txt).ReadOnly Then
					Boton("HER-SIG").PerformClick()
				End If
			End If
			If ((e.KeyCode = Keys.Subtract Or e.KeyCode = Keys.OemMinus) AndAlso Existe_Boton("HER-ANT") AndAlso Boton("HER-ANT").Enabled) Then
				If Ultimo_Txt = "" Then
					Boton("HER-ANT").PerformClick()
				ElseIf Texto(Ultimo_Txt).ReadOnly Then
					Boton("HER-ANT").PerformClick()
				End If
			End If
		End If

		Exit Sub
	End Sub

	''' <summary>
	''' Tab and Shift+Tab move through Busca_Txt with +1 or -1 from the last text box. Returning
	''' True marks the key handled, so default tab order does not also run.
	''' </summary>
	Protected Overrides Function ProcessTabKey(ByVal forward As Boolean) As Boolean
		If Existe_Texto(Ultimo_Txt) Then
			If forward Then
				Busca_Txt(Ultimo_Txt, 1)
			Else
				Busca_Txt(Ultimo_Txt, -1)
			End If
		Else
			MyBase.ProcessTabKey(forward)
		End If
		Return True
    End Function

	Private Sub FR_MANT_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles Me.KeyPress
		If Esperando_RS232 Then
			' While waiting for the scale, "I" stops the wait for CYSANOR, closes the port and
			' re-enables N_ETIPESO on M-CAC and M-CFC.
			If Empresa("CYSANOR") And e.KeyChar = "I" Then
				Esperando_RS232 = False
				Cierra_Com1()
				e.Handled = True
				If Pantalla = "M-CAC" Or Pantalla = "M-CFC" Then
					Boton("N_ETIPESO").Enabled = True
				End If

			End If
		End If
		' The Tab character itself is dropped, because ProcessTabKey already moved focus.
		If Asc(e.KeyChar) = Keys.Tab Then e.Handled = True
		' The flag is consumed once, swallowing the single character that follows a Shift mapping
		' in KeyDown.
		If Ha_Procesado_Tecla Then
			Ha_Procesado_Tecla = False
			SendKeys.Send("")
			e.Handled = True
		End If

		' Idle lock: with BloqueoSegundos at 300 and the last key 301 seconds ago, the key is
		' dropped and Pide_Empleado_Password runs. The U-USUPAS and U-MENSTAC screens are exempt.
		If BloqueoSegundos <> 0 Then
			If Pantalla <> "U-USUPAS" And Pantalla <> "U-MENSTAC" Then
				If CInt((DateTime.Now - UltimoSegundoTecleado).TotalSeconds) >= BloqueoSegundos Then
					e.Handled = True
					Pide_Empleado_Password()
				End If
			End If
		End If
		' The time is stored after every key, swallowed ones included, so the next key starts a
		' fresh interval.
		UltimoSegundoTecleado = DateTime.Now
	End Sub


End Class
