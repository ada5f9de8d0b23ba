' Event handlers for the text boxes, buttons and labels of the FR_MANT maintenance form. A right
' click on a button or label passes the control to DiseñoFrm.Activa_Objeto. Each text change marks
' its field as modified in the Campos column captions and runs action strings through
' Procesa_Acciones. The shared flags Buscando, Desactiva_TextChange and Texto_Tecleado decide
' which actions run, and LastValue is saved at the end so the next change can be compared with it.
' Key presses are filtered for numeric fields, read-only fields and single-line fields.
Imports System.ComponentModel
Imports System.Drawing.Printing
Imports Microsoft.Reporting.WinForms
Imports Microsoft.Win32
Imports Prinerex.Comun_Publico.DiseñoFrm

Partial Public Class FR_MANT
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    '
    ' Requerido por el Diseñador de Windows Forms
    '

    Private Sub Boton_MouseUp(sender As Object, e As MouseEventArgs)
        ' Only a right click is acted on; buttons are passed with "BOT" put before their NOMBRE,
        ' while labels pass NOMBRE as it stands.
        If e.Button.ToString = "Right" Then
            Call DiseñoFrm.Activa_Objeto(Pantalla, IdPantalla, "BOT" & sender.NOMBRE, sender, Tamx, Tamy, EstFrm)
        End If
    End Sub
    Private Sub Label_MouseUp(sender As Object, e As MouseEventArgs)
        If e.Button.ToString = "Right" Then
            Call DiseñoFrm.Activa_Objeto(Pantalla, IdPantalla, sender.NOMBRE, sender, Tamx, Tamy, EstFrm)
        End If
    End Sub
    Private Sub Text_VisibleChanged(sender As Object, e As EventArgs)
        Dim a As MiTextbox

        a = CType(sender, MiTextbox)
        ' Only "F" fields have a companion button named "C_" plus the field name; Existe_Boton is
        ' checked before Boton looks it up, and the button then copies the field's visibility.
        If a.Tip = "F" AndAlso Existe_Boton("C_" & a.Nombre) Then
            Boton("C_" & a.Nombre).Visible = a.Visible
        End If
    End Sub
    '----
    Private Sub MSG_Text_TextChanged(sender As Object, e As EventArgs)

        ' The banner is updated only when Version11 holds for EstFrm; Msg2 goes first, so Msg2
        ' "Aviso:" and Msg1 "X" give "Aviso: X".
        If Version11(EstFrm) Then
            If Cadena(Msg2.Text) <> "" Then
                LblMenBraletro2.Text = Cadena(Msg2.Text) & " " & Cadena(Msg1.Text)
            Else
                LblMenBraletro2.Text = Cadena(Msg1.Text)
            End If
            ' The search ignores case through UCase; text containing "AVISO" is drawn red, and any
            ' other text white, both on colour "801".
            If InStr(UCase(LblMenBraletro2.Text), "AVISO") Then
                LblMenBraletro2.BackColor = MiColor("801", "", Pantalla)
                LblMenBraletro2.ForeColor = Color.Red
            Else
                LblMenBraletro2.BackColor = MiColor("801", "", Pantalla)
                LblMenBraletro2.ForeColor = Color.White
            End If

        End If
    End Sub
    Private Sub Text_TextChanged(sender As Object, e As EventArgs)
        Dim a As MiTextbox
        Dim ac As String
        Dim i, id, p As Short
        Dim Partes() As String

        a = CType(sender, MiTextbox)
        If a.Nombre = "CODDAC" Then
            ' Long IXVINIA input that has no "+C1" moves focus off the field. If "+C1" appears a
            ' second time, the text is cut to start at that second occurrence, keeping up to 100
            ' characters. For example, "+C1aaa+C1bbb" becomes "+C1bbb".
            If Empresa("IXVINIA") And Len(a.Text) >= 37 Then
                p = InStr(UCase(a.Text), "+C1")
                If p = 0 Then
                    Me.Focus()
                Else
                    ' The search starts at p + 1 so that the first "+C1" is not found again.
                    id = InStr(p + 1, UCase(a.Text), "+C1")
                    If id <> 0 Then
                        a.Text = Mid(a.Text, id, 100)
                    End If
                End If
            End If
        End If
        If Mid(a.Nombre, 1, 4) = "CODD" Then   'SOLO CODIGOS Y NO CAMPOS QUE EMPIECEN POR C
            If Empresa("SELROTRO") Or Empresa("NOSTRUM") Or Empresa("BIOTECH") Then  'No puede contener apóstrofes en los campos de la GPO de códigos 
                a.Text = Replace(a.Text, "'", "-") 'pero sólo en los códigos. Los campos de la GPO de descripciones sí. 
            End If
        End If
        If Not (Mid(a.Nombre, 1, 4) = "ENL_" Or Mid(a.Nombre, 1, 6) = "LISCTR") Then 'Los llama el botón 'ENLAZAR' y no se deben tener en cuenta en esta rutina
            If Not Buscando And Not (Desactiva_TextChange Or (Deshabilita_Cambio_Grid And a.Lis <> "")) And Not (Copiando_Dt_Mk) Then 'SI LAS ACCIONES TEXTCHANGED LAS PUSE REPETIDAS, SÓLO PONGO ESTOS CAMPOS COMO MODIFICADOS.()
                Campos.Columns(a.Nombre).Caption = Set_Campos_Mod(Campos.Columns(a.Nombre).Caption, True, Campos.Columns(a.Nombre).ColumnName)
            Else
                ' While text changes are suppressed, a field tied to a grid list (Lis) is still
                ' marked as modified when Grid_Insert returns True for its grid.
                If a.Lis <> "" And Desactiva_TextChange Then
                    If Grid_Insert(Gi.Item(a.Lis)) = True Then
                        Campos.Columns(a.Nombre).Caption = Set_Campos_Mod(Campos.Columns(a.Nombre).Caption, True, Campos.Columns(a.Nombre).ColumnName)
                    End If
                End If
            End If
            ' And binds tighter than Or, so this reads as (not searching and Texto_Tecleado is
            ' this field) or (searching, not suppressed, not sending, not from the file and no
            ' Lis).
            If (Not Buscando) And Texto_Tecleado = a.Nombre Or (Not Desactiva_TextChange And Not Procesando_Envio And Buscando) And Not Es_Del_Fichero(a.Nombre, a.Lis) And a.Lis = "" Then
                '-----------------------------------------
                ac = a.Ace
                If ac <> "" Then
                    If ((Glo_Desarrollo Or Glo_DesarrolloBraletro) And Depura_Fic) Then Depura(New String(" "c, 5) & "PROCESA ACCIONES " & a.Nombre & ".ACETXT: " & ac, False)
                    Call Procesa_Acciones(ac)
                End If
            End If
            ' During a search, Ace runs only if it holds the "(BUSQUEDAS)" key.
            If (Buscando) Then 'Preparamos las acciones que se disparan tras una búsqueda. En ellas habrá un key="(BUSQUEDAS)"
                If InStr(a.Ace, "(BUSQUEDAS)") > 0 Then
                    ac = a.Ace
                    If ac <> "" Then
                        If ((Glo_Desarrollo Or Glo_DesarrolloBraletro) And Depura_Fic) Then Depura(New String(" "c, 5) & "PROCESA ACCIONES " & a.Nombre & ".ACETXT: " & ac, False)
                        Call Procesa_Acciones(ac)
                    End If
                End If
            End If
            '-----------------------------------------
            If (Not Buscando) And Not Desactiva_TextChange And (a.Text <> a.LastValue) And Not (Desactiva_Acciones_Cambios) Then
                ' Change actions run only outside a search and when the text differs from
                ' LastValue, so setting the same text again triggers nothing; Acciones_Cambio is
                ' indexed by the field's column position in Campos.
                i = Campos.Columns.IndexOf(a.Nombre)
                If i <> -1 Then
                    ac = Acciones_Cambio(i)
                    If ac <> "" Then
                        If ((Glo_Desarrollo Or Glo_DesarrolloBraletro) And Depura_Fic) Then Depura(New String(" "c, 5) & "PROCESA ACCIONES TEXTCHANGED " & a.Nombre & ".ACCIONES_CAMBIO: " & ac, False)
                        Cancela_Accion = False
                        ' When "(REM-COND-VALOR=)" is present, part 1 runs normally, then parts 2
                        ' to UBound run with Desactiva_TextChange set, so the changes they make do
                        ' not mark fields or run actions here; the flag is cleared afterwards, and
                        ' p is reused as the loop counter.
                        If InStr(ac, "(REM-COND-VALOR=)") > 0 Then
                            Partes = Get_Partes(ac)
                            Call Procesa_Acciones(Partes(1))
                            Desactiva_TextChange = True
                            For p = 2 To UBound(Partes)
                                Call Procesa_Acciones(Partes(p))
                            Next
                            Desactiva_TextChange = False
                        Else
                            Call Procesa_Acciones(ac)
                        End If
                    End If
                End If
                If a.Nombre <> "EANAUT" Then 'El campo EANAUT hasta que no se cumpla una condición no debe provocar la generación de un código de barras. Cuando se cumpla, se generará mediante las acciones intrínsecas del mantenimiento.
                    ac = a.Acm
                    If ac <> "" Then
                        Call Procesa_Acciones(ac)
                    End If
                End If
            End If
            '-----------------------------------------
            If a.En1 <> "" Then
                ' Haz_Enlazas is always called once with True as the third argument, and a second
                ' time with False only when Texto_Tecleado names a different field.
                Call Haz_Enlazas(sender, False, True)
                If Texto_Tecleado <> a.Nombre Then Call Haz_Enlazas(sender, False, False)
            End If
            '-----------------------------------------
            a.LastValue = a.Text
        End If
    End Sub
    Private Sub Text_KeyPress(sender As Object, e As KeyPressEventArgs)
        Dim a As MiTextbox
        a = CType(sender, MiTextbox)
        ' On screen "U-MENSTAC", every key press plays WARN.WAV before any other handling.
        If Pantalla = "U-MENSTAC" Then MiBeep(0, 0, "WARN.WAV")
        ' For list controls, Enter runs the Ado actions of the grid whose key is the name without
        ' "LISCTR_", for example "LISCTR_LIN" gives key "LIN".
        If Mid(a.Name, 1, 6) = "LISCTR" And Len(a.Name) > 6 Then
            If e.KeyChar = ChrW(Keys.Enter) Then
                Call Procesa_Acciones(Grid(Gi(Replace(a.Name, "LISCTR_", ""))).Ado)
            End If
        End If
        If Mid(a.Name, 1, 6) <> "LISCTR" And Not Char.IsControl(e.KeyChar) Then
            ' A printable key in a read-only field animates each enabled toolbar button among
            ' HER-BUS, HER-CAN, HER-ALT and HER-MOD; HER-GRA is animated only when HER-ALT exists
            ' and is disabled.
            If a.ReadOnly = True Then
                If Existe_Boton("HER-BUS") Then If Boton("HER-BUS").Enabled = True Then Call Animacion_Boton("HER-BUS")
                If Existe_Boton("HER-CAN") Then If Boton("HER-CAN").Enabled = True Then Call Animacion_Boton("HER-CAN")
                If Existe_Boton("HER-ALT") Then If Boton("HER-ALT").Enabled = True Then Call Animacion_Boton("HER-ALT")
                If Existe_Boton("HER-GRA") Then
                    If Boton("HER-GRA").Enabled = True Then
                        If Existe_Boton("HER-ALT") Then
                            If Boton("HER-ALT").Enabled = False Then Call Animacion_Boton("HER-GRA")
                        End If
                    End If
                End If
                If Existe_Boton("HER-MOD") Then If Boton("HER-MOD").Enabled = True Then Call Animacion_Boton("HER-MOD")
            End If
        End If
        ' Selecting one character makes the typed key replace it, giving overwrite behaviour.
        If OverWriteMode = True Then
            a.SelectionLength = 1
        End If
        If a.Tip = "N" Or Empresa("TALBENIA") Or Pantalla = "U-CALC" Then
            ' With Punto_Coma set, a "." is dropped and "," is sent in its place; the flag is
            ' cleared, so only one point is converted until something sets it again.
            If Punto_Coma And e.KeyChar = "." Then
                Punto_Coma = False
                SendKeys.Send(",")
                e.Handled = True
            End If

            If Not Char.IsControl(e.KeyChar) Then
                ' In "N" fields, printable characters that Key_Numero rejects for the current
                ' Buscando state are discarded.
                If a.Tip = "N" And Not Key_Numero(e.KeyChar, Buscando) Then
                    SendKeys.Send("")
                    e.Handled = True
                End If
            End If
        End If
        ' Single-line boxes mark Enter as handled, so the key is not processed further by the text
        ' box.
        If a.Multiline = False Then
            If e.KeyChar = ChrW(Keys.Enter) Then
                e.Handled = True
            End If
        End If
    End Sub

#End Region

End Class
