' Handles keyboard, focus and click events for the per-column MiTextbox editors and the MiDataGrid
' lists of this form. GridText_KeyDown turns Enter, Tab and Left into moves between fields (Sig)
' and Up and Down into moves between rows (Sal). A row move commits the value, runs the field's
' Acd actions and links, then saves or cancels the line before Mueve_Detalle changes row.
' GridText_GotFocus may insert a first line, GridText_LostFocus runs actions, wildcard lookups and
' duplicate-key and value checks, and the grid handlers save pending edits with Graba_Grids before
' passing focus on. The handlers share form-level flags such as Texto_Tecleado,
' Estaba_En_Campo_Grid, Deshabilita_Cambio_Grid and Procesando_Txt_Acd_Nombre, which are raised
' and cleared around nested calls so that re-entrant events can see what is already under way.
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports CrystalDecisions.Shared
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Net.Mail
Imports CrystalDecisions.CrystalReports.Engine
Imports System.Security.Cryptography
Imports System.Collections.ObjectModel
Imports System.Management
Imports System.Data.Common

Partial Public Class FR_MANT
    Inherits System.Windows.Forms.Form

    'INTERFACE-GRIDS

    Private Sub GridText_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        'Eventos de la TextBox de GRID que se va a crear una por cada columna

        'Para manejar las teclas de la línea

        Dim Sal As Short, Inser As Boolean
        Dim Sig As Short
        Dim Txt_Tecla As MiTextbox
        Dim Insertando_Una_Linea As Boolean
        Dim Sal_Y_Entra As Boolean
        Dim Ha_Sido_Nueva_Linea As Boolean
        Dim str_Aca As String
        Dim i As Short
        Dim Cont As Short
        Dim Existe_Obj As MiTextbox
        Dim Campo_Tab As Short
        Dim Txt As MiTextbox
        Dim ActualLIS As Short

        Dim c As String() = Nothing, ok As Boolean
        Dim array_parametros() As String, s_condicion As String

        Txt_Tecla = CType(sender, MiTextbox)

        Cont = 0

        ' Punto_Coma records whether this keystroke is the numeric-keypad decimal key, and is
        ' reset by any other key.
        If e.KeyValue = Keys.Decimal Then Punto_Coma = True Else Punto_Coma = False
        ' Texto_Tecleado names the field that got a plain keystroke on the previous KeyDown. It is
        ' copied to Last_Texto_Tecleado before being cleared, so the wildcard checks below can
        ' tell whether the user typed in this field; when nothing was recorded, the current field
        ' is assumed.
        Last_Texto_Tecleado = Texto_Tecleado
        If Last_Texto_Tecleado = "" Then Last_Texto_Tecleado = Txt_Tecla.Nombre

        Last_Hora_Actividad = DateTime.Now
        Texto_Tecleado = ""

        Sig = 0
        Sal = 0
        'Ver si se ha pasado del último campo de la clave 
        Sal_Y_Entra = False
        ' Gi maps the textbox's list name to the index used for the per-list arrays below (Grid,
        ' Grid_Modif, Grid_Insert, Campos_Grid).
        ActualLIS = Gi(Txt_Tecla.Lis)
        ' Sig is the step between fields (-1 back, 1 forward) and Sal the step between rows (-1
        ' up, 1 down); for any other key both stay 0, which leads to the typing branch further
        ' down.
        Select Case e.KeyValue
            Case Keys.Left
                ' Left only steps back when the whole text is selected, so the caret can still
                ' move inside a partly selected value.
                If Txt_Tecla.SelectionLength = Len(Txt_Tecla.Text) Then
                    Ha_Enfocado_Txt_En_Txt_Acd = False
                    Sig = -1
                End If
            Case Keys.Enter
                Ha_Enfocado_Txt_En_Txt_Acd = False
                ' In fields whose name starts with DESD, a '#' in the text runs the letter search
                ' instead of moving on.
                If Mid(Txt_Tecla.Name, 1, 4) = "DESD" Then
                    If InStr(Txt_Tecla.Text, "#") > 0 Then
                        Procesa_Funcion("(FUN-BUSCA-LETR=" & Txt_Tecla.Nombre & "|#)")
                        Exit Sub
                    End If
                End If
                ' With FUN-BAJARINTRO in Ace, Enter on a line that is not being inserted is resent
                ' as Down, so the row-change path handles it on the next KeyDown.
                If InStr(Txt_Tecla.Ace, "FUN-BAJARINTRO=") > 0 Then
                    If Grid_Insert(Gi(Txt_Tecla.Lis)) = False Then
                        SendKeys.Send("{DOWN}")
                        Exit Sub
                    End If
                End If
                Sig = 1
                No_Enfoque1 = False
                No_Enfoque = False
            ' Tab follows exactly the same steps as Enter.
            Case Keys.Tab
                Ha_Enfocado_Txt_En_Txt_Acd = False
                If Mid(Txt_Tecla.Name, 1, 4) = "DESD" Then
                    If InStr(Txt_Tecla.Text, "#") > 0 Then
                        Procesa_Funcion("(FUN-BUSCA-LETR=" & Txt_Tecla.Nombre & "|#)")
                        Exit Sub
                    End If
                End If
                If InStr(Txt_Tecla.Ace, "FUN-BAJARINTRO=") > 0 Then
                    If Grid_Insert(Gi(Txt_Tecla.Lis)) = False Then
                        SendKeys.Send("{DOWN}")
                        Exit Sub
                    End If
                End If
                Sig = 1
                No_Enfoque1 = False
                No_Enfoque = False
            Case Keys.Down
                Sal = 1
                ' With LINAUT set to S, No_Canceles makes Down leave an incomplete line in place
                ' instead of cancelling it in the Linea_ok branch below.
                If TextoText("LINAUT") = "S" Then No_Canceles = True
            Case Keys.Up
                Sal = -1
                No_Canceles = False
            Case Keys.Right
        End Select

        ' Going forward out of the list's last field becomes a Down move; e.g. Enter on the last
        ' column with Buscando False gives Sig=0 and Sal=1, and Sal_Y_Entra asks for focus to go
        ' to the list control later unless a line gets inserted.
        If Txt_Tecla.Multiline = False And Buscando = False And Txt_Tecla.Nombre = Ultimo_Campo_Grid(ActualLIS) And Sig = 1 Then
            'Parar justo al primer campo
            Sig = 0
            Sal = 1
            Sal_Y_Entra = True
        End If

        ' Ultimo_Txt is only updated for keys that do not navigate, ignoring F10 and F1.
        If Sig = 0 And Sal = 0 And e.KeyData.ToString <> "F10" And e.KeyData.ToString <> "F1" Then
            Ultimo_Txt = Txt_Tecla.Nombre
        End If

        ' Multiline fields keep Enter, Tab and arrows for their own text, so all navigation is
        ' dropped for them.
        If (Sig <> 0 Or Sal <> 0) AndAlso Txt_Tecla.Multiline = True Then
            Sig = 0 : Sal = 0
        End If

        If Sal <> 0 Then
            Texto_Tecleado = ""
            ' Only a line with pending edits is committed. Deshabilita_Cambio_Grid is raised
            ' around Edita_Texto so that any handler reached during it skips the block below that
            ' marks the line modified.
            If Grid_Modif(ActualLIS) = True Then
                Deshabilita_Cambio_Grid = True
                Edita_Texto(CType(sender, MiTextbox))
                Deshabilita_Cambio_Grid = False
                '************ Aqui recupera las editadas **************
                If Txt_Tecla.Acd <> "" Then
                    ' Procesando_Txt_Acd_Nombre lets GridText_LostFocus ignore focus losses caused
                    ' by these actions for this same field.
                    Procesando_Txt_Acd = True
                    Procesando_Txt_Acd_Nombre = Txt_Tecla.Nombre
                    If Glo_Desarrollo Or Glo_DesarrolloBraletro Then
                        If Depura_Fic Then
                            Depura("     PROCESA ACCIONES " & Txt_Tecla.Nombre & ".ACDTXTkeydown : " & Txt_Tecla.Acd, False)
                        End If
                    End If
                    Procesa_Acciones(Txt_Tecla.Acd)
                    Procesando_Txt_Acd_Nombre = ""
                    Procesando_Txt_Acd = False
                End If

                If Txt_Tecla.En1 <> "" Then
                    Haz_Enlazas(CType(sender, MiTextbox), False, False)
                    ' Abriendo_Otra means a link opened another screen, so nothing more is done
                    ' here.
                    If Abriendo_Otra Then Exit Sub
                End If
                Ha_Sido_Nueva_Linea = True

                ' On the M-CRC screen under two Empresa flags, an incomplete line runs the grid's
                ' Aag actions first, with Nueva_Linea set from Grid_Insert; afterwards
                ' Ha_Sido_Nueva_Linea is False when it reaches Graba_Detalle, and any
                ' Cancela_Accion raised by the actions is cleared.
                If Pantalla = "M-CRC" And (Empresa("GALNONOR") Or Empresa("GALVITIX")) Then
                    If Linea_ok(ActualLIS) = False Then
                        If Grid_Insert(ActualLIS) Then
                            Nueva_Linea = True
                        Else
                            Nueva_Linea = False
                        End If
                        str_Aca = Grid(ActualLIS).Aag
                        If str_Aca <> "" Then
                            Procesa_Acciones(str_Aca)
                            Ha_Sido_Nueva_Linea = False
                            If Cancela_Accion = True Then Cancela_Accion = False
                        End If
                    End If

                End If

                ' A complete line is saved; if saving fails, an inserted line is cancelled and a
                ' modified one left as it is, and either way the move stops. An incomplete line is
                ' cancelled unless No_Canceles is set or one Empresa and user combination applies.
                If Linea_ok(ActualLIS) = True Then
                    If Graba_Detalle(ActualLIS, True, Ha_Sido_Nueva_Linea) = False Then
                        If Grid_Insert(ActualLIS) Then
                            Cancela_Detalle(ActualLIS, "GRIDTEXT_KEYDOWN")
                            Exit Sub
                        Else
                            Exit Sub
                        End If
                    End If
                Else
                    If No_Canceles Then
                        No_Canceles = False
                        Exit Sub
                    End If
                    If Empresa("VELVIBEX") And Glo_Usu = "2" Then
                        Exit Sub
                    End If
                    Cancela_Detalle(ActualLIS, "GRIDTEXT_KEYDOWN")
                    Exit Sub
                End If

            Else
                ' No pending edits, so only the message area is reset before moving.
                Normal_Msg2()
                Msg2.Text = ""
            End If

            ' A raised Ha_Sido_Cancela_Gr is consumed here and stops the move.
            If Ha_Sido_Cancela_Gr Then
                Ha_Sido_Cancela_Gr = False
                Exit Sub
            End If

            ' Insertando_Una_Linea, passed to Mueve_Detalle, decides whether a new line is
            ' inserted or the same field is focused again on the new row.
            Mueve_Detalle(ActualLIS, Sal, Insertando_Una_Linea)
            If Insertando_Una_Linea Then
                Sal_Y_Entra = False 'y entra en new
                Inserta_Linea(ActualLIS)
            Else
                ' When actions already placed focus, the flag is consumed instead of refocusing
                ' this field.
                If Not Ha_Enfocado_Txt_En_Acciones Then
                    Txt_Tecla.Focus()
                    Color_Texto(Txt_Tecla, True)
                Else
                    Ha_Enfocado_Txt_En_Acciones = False
                End If
            End If

            ' The field's Aca actions run after every row change that gets this far.
            str_Aca = Txt_Tecla.Aca
            If str_Aca <> "" Then
                If Glo_Desarrollo Or Glo_DesarrolloBraletro Then
                    If Depura_Fic Then
                        Depura("     PROCESA ACCIONES " & Txt_Tecla.Nombre & ".ACATXT: " & str_Aca, False)
                    End If
                End If
                Procesa_Acciones(str_Aca)
            End If
        Else
            ' Shift and function keys do not count as typing; any other key records this field in
            ' Texto_Tecleado for the next KeyDown, for LostFocus and for Grid_Click.
            If e.KeyValue = Keys.ShiftKey Or (e.KeyValue >= Keys.F1 And e.KeyValue <= Keys.F24) Then
                Texto_Tecleado = ""
            Else
                Texto_Tecleado = Txt_Tecla.Nombre
            End If
        End If

        If Not Abriendo_Otra Then

            'Miramos si tiene wildcard ok, para comprobarlo.


            If Buscando = False And (Sig <> 0 Or Sal <> 0) Then
                ok = False


                If Txt_Tecla.Nombre = Last_Texto_Tecleado Then
                    If wilcard(Txt_Tecla.Text) Then
                        Dim Par As String
                        Par = ""
                        If Cumple_Wi1(Txt_Tecla.Wi1, Par) Then ok = True
                    Else
                        ' Without a wildcard and when no line is being inserted: if Wi1 names a
                        ' button whose Cam splits into three entries (UBound 2) and the second is
                        ' another field that is empty (type A) or zero (type N), a non-empty text
                        ' is wrapped in asterisks, e.g. ABC becomes *ABC*.
                        If Insertando_Una_Linea = False AndAlso Existe_Boton(Txt_Tecla.Wi1) And Txt_Tecla.Wi1 <> "" Then  'Directamente por el botón de la derecha.
                            c = Get_Campos(Boton(Txt_Tecla.Wi1).Cam)
                            If UBound(c) = 2 And c(1) <> Txt_Tecla.Nombre Then

                                If Existe_Texto(c(1)) Then
                                    If (TextoText(c(1)) = "" And Texto(c(1)).Tip = "A") Or (Valor(TextoText(c(1))) = 0 And Texto(c(1)).Tip = "N") Then
                                        If Txt_Tecla.Text <> "" Then
                                            Txt_Tecla.Text = "*" & Txt_Tecla.Text & "*"
                                            ok = True
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                Else
                    ' For a field the user did not type in, the lookup is tried only when Wi1, En1
                    ' and En2 are all non-empty by Nada.
                    If Not Nada(Txt_Tecla.Wi1, False) And Not Nada(Txt_Tecla.En1, False) And Not Nada(Txt_Tecla.En2, False) Then
                        If wilcard(Txt_Tecla.Text) Then
                            Dim Par As String
                            Par = ""
                            If Cumple_Wi1(Txt_Tecla.Wi1, Par) Then ok = True
                        End If
                    End If
                End If

                If ok Then
                    Focus()
                    Exit Sub
                End If
            End If

            ' First keystroke on a line that is neither inserting nor modified: Condicion_Grid
            ' reports through Inser whether a line must be inserted first, with the condition and
            ' parameter array reset beforehand; then the line is marked modified.
            If Buscando = False And e.KeyValue <> 121 And e.KeyValue <> 116 Then
                'Después del Ctrl+TAB(121) y la Rueda del raton(116) no se puede ejecutar ninguna acción.
                If Deshabilita_Cambio_Grid = False Then
                    If Sig = 0 And Sal = 0 Then
                        If Grid_Insert(ActualLIS) = False Then
                            If Grid_Modif(ActualLIS) = False Then
                                s_condicion = ""
                                ReDim array_parametros(0)
                                Condicion_Grid(ActualLIS, True, Inser, s_condicion, array_parametros)

                                If Inser = True Then
                                    Sal_Y_Entra = False
                                    Inserta_Linea(ActualLIS)
                                End If
                            End If
                        End If

                        Grid_Modif(ActualLIS) = True
                    End If
                End If
            End If


            ' Moving between fields walks the list's columns from the current one by Sig, wrapping
            ' at both ends, until a visible, editable, single-line textbox takes focus.
            If No_Enfoque = False And No_Enfoque1 = False And Sig <> 0 Then
                i = Campos_Grid(ActualLIS).Columns.IndexOf(Txt_Tecla.Nombre)

                ' Cont limits the walk to about 2000 steps, so a list with no focusable field
                ' cannot loop forever.
                Do While True
                    If Abriendo_Otra Then Exit Do
                    If Ha_Enfocado_Txt_En_Txt_Acd Then
                        Ha_Enfocado_Txt_En_Txt_Acd = False
                        Exit Sub
                    End If

                    ' Example with four columns: Sig=-1 from index 0 gives -1, wrapped to 3; Sig=1
                    ' from index 3 gives 4, wrapped to 0.
                    i = i + Sig
                    If i < 0 Then
                        i = Campos_Grid(ActualLIS).Columns.Count - 1
                    End If

                    If i > Campos_Grid(ActualLIS).Columns.Count - 1 Then
                        i = 0
                    End If

                    Txt = Texto(Campos_Grid(ActualLIS).Columns(i).ColumnName)
                    ' The textbox's own Sig (forward) or Ant (backward) field, when visible,
                    ' editable and single-line, replaces the next column, and i is resynchronised
                    ' to that field's column.
                    If Sig > 0 Then
                        If Txt_Tecla.Sig <> "" Then
                            Existe_Obj = Texto(Txt_Tecla.Sig)
                            If Existe_Obj.Visible = True And Existe_Obj.ReadOnly = False And Existe_Obj.Multiline = False Then
                                Txt = Existe_Obj
                                i = Campos_Grid(ActualLIS).Columns.IndexOf(Txt.Nombre)
                            End If
                        End If
                    Else
                        If Txt_Tecla.Ant <> "" Then
                            Existe_Obj = Texto(Txt_Tecla.Ant)
                            If Existe_Obj.Visible = True And Existe_Obj.ReadOnly = False And Existe_Obj.Multiline = False Then
                                Txt = Existe_Obj
                                i = Campos_Grid(ActualLIS).Columns.IndexOf(Txt.Nombre)
                            End If
                        End If
                    End If

                    ' Reaching a read-only last field going forward sends Down, so the row-change
                    ' path runs on that key.
                    If Txt.ReadOnly And Txt.Nombre = Ultimo_Campo_Grid(ActualLIS) And Sig = 1 Then
                        Txt.Focus()
                        SendKeys.Send("{DOWN}")
                        Exit Sub
                    Else
                        If Txt.Visible = True And Txt.ReadOnly = False And Txt.Multiline = False Then 'Sig es como avanza o retrocede if.
                            '04-07-2018 comprobar campos_tab
                            If Tabs > 0 Then
                                ' Campos_Tab gives the one-based tab of the column's caption; it
                                ' is made zero-based, clamped at 0, and the tab page is selected
                                ' before focusing, since a control on a hidden tab page cannot
                                ' take focus.
                                Campo_Tab = Campos_Tab(Campos_Grid(ActualLIS).Columns(i).Caption) - 1
                                If Campo_Tab < 0 Then Campo_Tab = 0
                                If Tab_Act() <> Campo_Tab Then
                                    Tab.SelectedIndex = Campo_Tab
                                End If
                            End If
                            ' Focus returns False when the control cannot take focus, and the walk
                            ' then goes on to the next column.
                            If Txt.ReadOnly = False AndAlso Txt.Focus() Then
                                Exit Do
                            End If

                            ' Another screen opening or the No_Enfoque flags being raised while
                            ' focusing ends the walk.
                            If Abriendo_Otra Then
                                Exit Do
                            End If
                            If No_Enfoque = True Then Exit Do
                            If No_Enfoque1 = True Then
                                No_Enfoque1 = False
                                Exit Sub
                            End If
                        End If

                        'contar para salir
                        Cont = Cont + 1
                        If Cont > 2000 Then Exit Sub
                    End If
                Loop
            Else
                ' Sal_Y_Entra still True means the last field was left forward without a line
                ' insert, so focus moves to the list's LISCTR_ control.
                If Sal_Y_Entra AndAlso Txt_Tecla.Lis <> "" Then
                    Texto("LISCTR_" & Txt_Tecla.Lis).Focus() 'Hay que saltar al control de LIS.
                    Exit Sub
                End If

            End If

        End If
    End Sub

    Private Sub GridText_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs)

        'Insertar una linea cuando se enfoca un campo del GRID

        Cogiendo_Foco_De = sender.nombre
        ' Common focus handling runs first; Cogiendo_Foco_De names the field taking focus while
        ' this handler runs and is cleared on each way out.
        Me.Text_GotFocus(sender, e)

        ' No line is inserted during the first load, tab changes or searches, on a disabled grid,
        ' or when Ins is X.
        If Primera_Carga = False And Cambiando_de_Tab = False And Buscando = False And Grid(Gi(sender.LIS)).Enabled And Grid(Gi(sender.LIS)).Ins <> "X" Then

            ' One Empresa and screen pair reloads the grid with Actualiza_Grid when its DataSet
            ' has no tables.
            If GridDs(Gi(sender.LIS)).Tables.Count = 0 And (Empresa("BRANORIX") = True And Pantalla = "M-OPE") Then ' Para que compruebe la suma pregunte si quiere insertar y la compruebe al aceptar.
                Actualiza_Grid(Gi(sender.LIS), False, "", True)
            End If

            ' Still no tables means no line can be inserted, so focus goes to the default field
            ' around a warning.
            If GridDs(Gi(sender.LIS)).Tables.Count = 0 Then
                Enfoque_Defecto(False, "")
                MsgBox("AVISO: Lista " & Grid(Gi(sender.LIS)).Nombre & ". Definición incorrecta de datos. No puede insertar línea", MsgBoxStyle.SystemModal)
                Enfoque_Defecto(False, "")
                Cogiendo_Foco_De = ""
                Exit Sub
            End If

            ' With an empty grid key, the first line is inserted unless data is being saved, the
            ' first grid field is being activated, the screen is M-EDIF or C-LISTA, or Clv has no
            ' table named after the list.
            If Clave_Grid_Vacia(Gi(sender.LIS)) = True Then 'Inserto la primera línea
                If Grabando_Datos = False And Activando_Primer_Campo_Grid = False Then
                    If Pantalla <> "M-EDIF" And Pantalla <> "C-LISTA" And Clv.Tables.IndexOf(sender.LIS) <> -1 Then
                        Inserta_Linea(Gi(sender.LIS))
                    End If
                End If
            End If
        End If

        Cogiendo_Foco_De = ""
    End Sub

    Private Sub GridText_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim Txt As MiTextbox
        Dim ActualLIS As Short

        Txt = CType(sender, MiTextbox)

        ' Focus lost because this field's own Acd actions moved it is ignored, so they do not run
        ' twice.
        If Procesando_Txt_Acd_Nombre = Txt.Nombre Then Exit Sub

        OverWriteMode = False
        ' Estaba_En_Campo_Grid tells Grid_GotFocus and Grid_Click that grid edits must be saved
        ' with Graba_Grids; one screen and list pair does not set it.
        If Not (Pantalla = "U-PES-FAB" And Txt.Lis = "DF3") Then
            Estaba_En_Campo_Grid = True
        End If

        ActualLIS = Gi(Txt.Lis)
        ' A list that Gi resolves to 0 is only logged; the handler goes on.
        If ActualLIS = 0 Then
            If Depuracion Then Depura("AVISO: La lista " & Txt.Lis & " no existe", False)
        End If
        Color_Texto(Txt, False)

        Msg1.Text = ""
        Mensaje_Ayuda = ""
        iMensaje_Ayuda = 0

        ' All checks are skipped during searches and while Aceptar is being enabled.
        If Buscando = False And Habilitando_Aceptar = False Then

            Dim Str_Acd As String

            Dim ok As Boolean

            'If estem a rep i ens mengem l'ultim text tocat cal fer un enlaç i una acció.
            Str_Acd = Txt.Acd

            If Str_Acd <> "" Then
                Procesando_Txt_Acd = True
                Procesando_Txt_Acd_Nombre = Txt.Nombre
                If Glo_Desarrollo Or Glo_DesarrolloBraletro Then
                    If Depura_Fic Then
                        Depura("     PROCESA ACCIONES " & Txt.Nombre & ".ACDTXTlostfoc : " & Str_Acd, False)
                    End If
                End If
                Procesa_Acciones(Str_Acd)
                Procesando_Txt_Acd_Nombre = ""
                Procesando_Txt_Acd = False
            End If

            ok = False

            ' A wildcard in a typed field, or in an untyped one with Wi1, En1 and En2 set, runs
            ' Cumple_Wi1; on success the button named by Str_Acd is clicked with Wi2 translated
            ' into Loc_Acciones and the text is cleared. Without a wildcard, En1 links run
            ' instead.
            If Last_Texto_Tecleado = Txt.Nombre Then
                If wilcard(Txt.Text) Then
                    ok = True
                End If
            Else
                If Not Nada(Txt.Wi1, False) And Not Nada(Txt.En1, False) And Not Nada(Txt.En2, False) Then
                    If wilcard(Txt.Text) Then
                        ok = True
                    End If
                End If
            End If

            If ok Then
                If Cumple_Wi1(Txt.Wi1, Str_Acd) Then
                    Loc_Acciones = Traduce_Campos(Txt.Wi2, False)
                    Boton_Click(Boton(Str_Acd), e)
                    Txt.Text = "" 'Si estem al ultim text, no ens liem
                    Exit Sub
                End If
            Else
                If Txt.En1 <> "" Then
                    Haz_Enlazas(CType(sender, MiTextbox), False, False)
                    If Abriendo_Otra Then Exit Sub
                End If
            End If


            ' On the last key field, an existing key keeps focus here and Msg2 shows the duplicate
            ' line's key, unless Disablando is set.
            If Ultimo_Campo_Clave_Grid(ActualLIS) = Txt.Nombre And Txt.Text <> "" And Txt.ReadOnly = False Then
                If Existe_Clave_Grid(ActualLIS) = True Then
                    If Disablando = True Then
                    Else
                        Txt.Focus()
                        Resalta_Msg2()
                        Msg2.Text = "*** Línea " & Clave_Txt_Grid_Textos(ActualLIS) & " ya existente ***"
                        Exit Sub
                    End If
                End If
            End If

            ' Valor_Ok checks the edited value and leaves its message in Str_Acd; on failure in a
            ' modified or inserted line, focus returns unless the text is empty or the first field
            ' is being activated, and the message is shown if there is one.
            Deshabilita_Cambio_Grid = True
            Edita_Texto(CType(sender, MiTextbox))
            Deshabilita_Cambio_Grid = False
            If Valor_Ok(CType(sender, MiTextbox), Str_Acd, IdPantalla) = False Then
                If Grid_Modif(ActualLIS) = True Or Grid_Insert(ActualLIS) = True Then 'hay que controlar que se haya modificado algún campo de la línea.
                    If Txt.Text <> "" And Activando_Primer_Campo_Grid = False Then
                        Txt.Focus()
                    End If

                    If Str_Acd = "" Then Exit Sub
                    Resalta_Msg2()
                    Msg2.Text = "<< AVISO >>: " & Str_Acd
                    Exit Sub
                End If
            End If
        End If

        ' Selection colours are restored: black on white on PDA, white on blue otherwise.
        If Glo_Pda Then
            Grid(Gi(Txt.Lis)).TableStyles(0).SelectionForeColor = Color.Black
            Grid(Gi(Txt.Lis)).TableStyles(0).SelectionBackColor = Color.White
        Else
            Grid(Gi(Txt.Lis)).TableStyles(0).SelectionForeColor = Color.White
            Grid(Gi(Txt.Lis)).TableStyles(0).SelectionBackColor = Color.Blue
        End If
    End Sub

    Private Sub Grid_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim a As String, G As MiDataGrid
        G = CType(sender, MiDataGrid)

        ' On a sendable screen outside add and modify, a double-click presses HER-ENV with
        ' Saliendo set; the grid's Ado actions run afterwards either way.
        If Enviable And Not Es_Alta And Not Es_Modi Then
            Saliendo = True
            Boton("HER-ENV").PerformClick()
        End If

        a = G.Ado
        If a <> "" Then
            Procesa_Acciones(a)
        End If
    End Sub

    Private Sub Grid_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs)

        ' U-BALPC screens keep focus on the grid itself.
        If Mid(Pantalla, 1, 7) = "U-BALPC" Then Exit Sub

        Permite_ActivaTab_Teclado = True

        ' Pending textbox edits are saved unless a new line is being created.
        If Creando_Nueva_linea = False Then

            If Estaba_En_Campo_Grid Then
                Estaba_En_Campo_Grid = False
                Graba_Grids("")
            End If
        End If
        ' Focus is passed on: to the list's LISCTR_ control, or, for the DAC list on TPV-TAC, to
        ' the text named by FUN-ENFOCA-TXT.
        If Pantalla = "TPV-TAC" And sender.NOMBRE = "DAC" Then

            Procesa_Funcion("FUN-ENFOCA-TXT=!P-TACDEFTXT")

        Else

            Texto("LISCTR_" & sender.NOMBRE).Focus() 'Hay que saltar al control de LIS.
        End If
    End Sub

    Private Sub Grid_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim G As MiDataGrid
        G = CType(sender, MiDataGrid)
        Dim ActualLIS As Short
        ActualLIS = Gi(G.Nombre)

        ' Pending textbox edits are saved before the click is handled.
        If Estaba_En_Campo_Grid Then
            Estaba_En_Campo_Grid = False
            Graba_Grids("")
        End If

        Dim fi As Boolean
        fi = False
        ' If the last typed field belongs to this grid and is editable, focus returns to it;
        ' otherwise focus is redirected as in Grid_GotFocus.
        If Existe_Texto(Last_Texto_Tecleado) = True Then
            If Texto(Last_Texto_Tecleado).Lis = G.Nombre And Texto(Last_Texto_Tecleado).ReadOnly = False Then
                Texto(Last_Texto_Tecleado).Focus()
                fi = True
            End If
        End If

        If fi = False Then
            If Pantalla = "TPV-TAC" And sender.NOMBRE = "DAC" Then
                Procesa_Funcion("FUN-ENFOCA-TXT=!P-TACDEFTXT")
            Else
                Texto("LISCTR_" & sender.NOMBRE).Focus() 'Hay que saltar al control de LIS.
            End If
        End If
    End Sub
End Class
