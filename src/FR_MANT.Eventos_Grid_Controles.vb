' Handles mouse, scroll, focus and cell-change events for the form's data grids, and selection,
' check and click events for combo boxes, radio buttons, buttons and picture boxes. Each grid is
' found by name through Gi, whose index selects its entries in Grid, GridDs and Ultima_Row_Grid.
' Shared flags such as Estaba_En_Campo_Grid, Creando_Nueva_linea and Modificando_Linea decide
' whether a pending edit is saved (Graba_Grids, Graba_Detalle) or dropped (Cancela_Detalle) when
' the user moves into a grid. Many branches depend on the screen code in Pantalla, and late-bound
' calls on sender such as sender.NOMBRE compile only because Option Strict is Off.
Option Strict Off
Option Explicit On

Partial Public Class FR_MANT
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Saves any open grid field, then sends focus back to a text box, and records a left click on
    ''' a column header in Listas_Ordenadas, disabling editing controls on some screens.
    ''' </summary>
    Private Sub Grid_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs)
        Dim LisAnt As MiDataGrid = sender
        Dim i As Short = CShort(Gi.Item(LisAnt.Nombre))

        ' Only when the parameter is "1" and the screen is not U-PES-FAB; that screen cancels in
        ' Grid_Enter instead. Clearing the flag first means a later Grid_Enter does not take its
        ' save branch again.
        If Pantalla <> "U-PES-FAB" And Par("UPESFAB") = "1" Then
            If Estaba_En_Campo_Grid Then
                Estaba_En_Campo_Grid = False
                Graba_Grids("")
            End If
        End If

        Dim Se_Ha_Puesto_El_Foco_en_Last_Texto_Tecleado As Boolean = False

        ' AndAlso keeps Texto from being looked up when the last typed box does not exist; focus
        ' returns to it only if it is bound to this grid and editable.
        If Existe_Texto(Last_Texto_Tecleado) AndAlso (Texto(Last_Texto_Tecleado).Lis = LisAnt.Nombre And Not Texto(Last_Texto_Tecleado).ReadOnly) Then
            Texto(Last_Texto_Tecleado).Focus()
            Se_Ha_Puesto_El_Foco_en_Last_Texto_Tecleado = True
        End If

        If Se_Ha_Puesto_El_Foco_en_Last_Texto_Tecleado = False Then
            ' Otherwise focus goes to the grid's own control box named "LISCTR_" plus the grid
            ' name, except for grid DAC on TPV-TAC, which runs its focus function.
            If Pantalla = "TPV-TAC" And sender.NOMBRE = "DAC" Then
                Procesa_Funcion("FUN-ENFOCA-TXT=!P-TACDEFTXT")
            Else
                Texto("LISCTR_" & sender.NOMBRE).Focus()
            End If
        End If
        If e.Button = MouseButtons.Left Then
            LisAnt = CType(sender, DataGrid)
            If LisAnt.HitTest(e.X, e.Y).Type = DataGrid.HitTestType.ColumnHeader Then
                If Pantalla = "U-DOC-ENL" Or Pantalla = "U-DOP-ENL" Then
                    Boton("SELTOTEMP").Visible = False
                    Boton("QUITOTEMP").Visible = False
                End If
                ' Sorting the EXTRA list turns off data changes; the warning appears only while
                ' AMPDAS is still active, so later header clicks stay silent.
                If Pantalla = "L-EXTEDI" And LisAnt.Nombre = "EXTRA" Then
                    If Texto("AMPDAS").Act <> "N" Then
                        MsgBox("Al ordenar la lista, se deshabilitará la modificación de datos", MsgBoxStyle.SystemModal)
                    End If
                    Texto("AMPDAS").ReadOnly = True
                    Texto("AMPDAS").Act = "N"
                    Texto("JUSDAS").ReadOnly = True
                    Texto("JUSDAS").Act = "N"
                    Texto("PUNDAS").ReadOnly = True
                    Texto("PUNDAS").Act = "N"
                    Boton("PUNTTOT").Enabled = False
                    Boton("PUNTTOT").Act = "N"
                    Boton("DESPUNTEA").Enabled = False
                    Boton("DESPUNTEA").Act = "N"
                    Boton("PUNTEA").Enabled = False
                    Boton("PUNTEA").Act = "N"
                End If
                ' Listas_Ordenadas is a comma-terminated list: starting empty, a click on EXTRA
                ' gives "EXTRA," and a second click leaves it unchanged.
                If InStr(Listas_Ordenadas, LisAnt.Nombre & ",") = 0 Then Listas_Ordenadas = Listas_Ordenadas & LisAnt.Nombre & ","
            End If
        End If
    End Sub


    ''' <summary>
    ''' Uses the scroll bar's value directly as the row index, on the CPC grid for the U-ETI-CPC
    ''' screens and on Lista elsewhere.
    ''' </summary>
    Private Sub VerticalScroll_ValueChanged(ByVal sender As Object, ByVal e As EventArgs)
        If Pantalla = "U-ETI-CPC" Or Pantalla = "U-ETI-CPC2" Or Pantalla = "U-ETI-CPC3" Then
            Texto("CAMBIATAB").Text = "N"
            Grid(CInt(Gi.Item("CPC"))).CurrentRowIndex = sender.Value
        Else
            Lista.CurrentRowIndex = sender.Value
        End If

    End Sub

    ''' <summary>
    ''' Same focus rules as Grid_MouseDown but without saving; Exit Sub keeps the LISCTR_ box from
    ''' taking focus after the TPV-TAC function runs.
    ''' </summary>
    Protected Sub Grid_Scroll(ByVal sender As Object, ByVal e As EventArgs)
        Dim Se_Ha_Puesto_El_Foco_en_Last_Texto_Tecleado As Boolean = False
        If Existe_Texto(Last_Texto_Tecleado) AndAlso (Texto(Last_Texto_Tecleado).Lis = sender.Nombre And Not Texto(Last_Texto_Tecleado).ReadOnly) Then
            Texto(Last_Texto_Tecleado).Focus()
            Se_Ha_Puesto_El_Foco_en_Last_Texto_Tecleado = True
        End If
        If Se_Ha_Puesto_El_Foco_en_Last_Texto_Tecleado = False Then
            If Pantalla = "TPV-TAC" And sender.NOMBRE = "DAC" Then
                Procesa_Funcion("FUN-ENFOCA-TXT=!P-TACDEFTXT")
                Exit Sub
            End If
            Texto("LISCTR_" & sender.NOMBRE).Focus()
        End If

    End Sub

    ''' <summary>
    ''' Decides, on entering a grid, whether the edit left open is saved or cancelled.
    ''' </summary>
    Private Sub Grid_Enter(ByVal sender As Object, ByVal e As EventArgs)
        Dim Dg As MiDataGrid
        Dim nGrid As Short

        Dg = sender
        nGrid = CShort(Gi.Item(Dg.Nombre))
        ' Under Mono the grid takes the focus when Inserta_Linea changes its row: that is not the user
        ' entering it, and nothing is saved or cancelled (as in Grid_GotFocus).
        If Creando_Nueva_linea Then Exit Sub

        'Forzado, para que al salir de un grid, SIEMPRE
        If Pantalla = "U-PES-FAB" And Par("UPESFAB") = "1" Then
            ' With this screen and parameter, entering a grid always discards the detail edit and
            ' never saves.
            Cancela_Detalle(nGrid, "")
            Exit Sub
        End If

        If Estaba_En_Campo_Grid Then
            Estaba_En_Campo_Grid = False
            ' Parsed as Hay_Lista = False Or (Es_Modi Or Es_Alta): with no list the grids are
            ' always saved, otherwise only in modify or add mode.
            If Hay_Lista = False Or (Es_Modi = True Or Es_Alta = True) Then Graba_Grids("")
        ElseIf Grid_Modif(nGrid) And Modificando_Linea Then
            ' A modified line whose save fails is cancelled, so the grid is not left holding
            ' unsaved changes.
            If Graba_Detalle(nGrid, True, True) = False Then Cancela_Detalle(nGrid, "")
        End If

    End Sub

    ''' <summary>
    ''' CurrentRowIndex is -1 when the grid has no current row, and then nothing is remembered or
    ''' highlighted.
    ''' </summary>
    Private Sub Marca_Fila(ByVal Grid_Num As Short)
        If Grid(Grid_Num).CurrentRowIndex <> -1 Then
            Ultima_Row_Grid(Grid_Num) = Grid(Grid_Num).CurrentRowIndex
            Grid(Grid_Num).Select(Ultima_Row_Grid(Grid_Num))
        End If
    End Sub

    Private Sub Grid_BeginEdit(ByVal sender As Object, ByVal e As EventArgs)
        ' Late-bound; puts the caret at the start of the edited cell's text.
        sender.SelectionStart = 0
    End Sub
    ''' <summary>
    ''' Moves the highlight to the new row, opens the line for editing, runs the grid's actions,
    ''' updates the status line and calls Registro_Grid.
    ''' </summary>
    Private Sub Grid_CurrentCellChanged(ByVal sender As Object, ByVal e As EventArgs)
        Dim Dg As MiDataGrid
        Dim nGrid As Short
        Dim Acciones As String

        Dg = sender
        nGrid = CShort(Gi.Item(Dg.Nombre))
        ' The remembered row can lie past the end after rows are deleted; the Try also swallows
        ' any other UnSelect error.
        If Ultima_Row_Grid(nGrid) <= GridDs(nGrid).Tables(0).Rows.Count - 1 Then 'Por "Current cell", que se llamaba al borrar antes de recolocar las filas.
            Try
                Grid(nGrid).UnSelect(Ultima_Row_Grid(nGrid))
            Catch ex As Exception
            End Try
        End If
        Ultima_Row_Grid(nGrid) = Grid(nGrid).CurrentRowIndex
        Grid(nGrid).Select(Ultima_Row_Grid(nGrid))

        If Creando_Nueva_linea = False Then
            ' Editing starts only when no new line is being built and Grid_Insert is off for this
            ' grid.
            If Grid_Insert(nGrid) = False Then Edita_linea(nGrid)
        End If
        Acciones = Dg.Acc
        If Acciones <> "" Then Procesa_Acciones(Acciones)

        ' A warning or a "debe existir en" message in Msg2 is never overwritten.
        If InStr(Msg2.Text, "<< AVISO >>") = 0 Then
            ' Row 2 of 5 shows "Línea 3 de 5"; row 0 shows only if it is not the last row, so a
            ' one-row grid shows nothing.
            If Ultima_Row_Grid(nGrid) <> 0 Then
                If InStr(Msg2.Text, " debe existir en : ") = 0 Then
                    Normal_Msg2()
                    Msg2.Text = "### " & Grid(nGrid).Nombre & " ### Línea " & Grid(nGrid).CurrentRowIndex + 1 & " de " & GridDs(nGrid).Tables(0).Rows.Count
                End If
            ElseIf Grid(nGrid).CurrentRowIndex <> GridDs(nGrid).Tables(0).Rows.Count - 1 Then
                If InStr(Msg2.Text, " debe existir en : ") = 0 Then
                    Normal_Msg2()
                    Msg2.Text = "### " & Grid(nGrid).Nombre & " ### Línea " & Grid(nGrid).CurrentRowIndex + 1 & " de " & GridDs(nGrid).Tables(0).Rows.Count
                End If
            End If
        End If


        Registro_Grid(nGrid)

    End Sub
    Private Sub ComboBoxKeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
        ' Enter copies the selected item into the associated text box unless that box is
        ' read-only; an item containing ";" contributes only the element at index 1 returned by
        ' Get_Campos_PuntiComa.
        If e.KeyValue = Keys.Enter AndAlso Not Texto(MCom(ICom.Item(sender.NAME)).TextoAsoc).ReadOnly Then
            Dim Texto_a_Poner As String
            If InStr(CStr(MCom(ICom.Item(sender.NAME)).SelectedItem), ";") > 0 Then
                Texto_a_Poner = Get_Campos_PuntiComa(CStr(MCom(ICom.Item(sender.NAME)).SelectedItem))(1)
            Else
                Texto_a_Poner = CType(MCom(ICom.Item(sender.NAME)).SelectedItem, String)
            End If
            Texto(MCom(ICom.Item(sender.NAME)).TextoAsoc).Text = Texto_a_Poner
            Texto(MCom(ICom.Item(sender.NAME)).TextoAsoc).Focus()
        End If

    End Sub

    ''' <summary>
    ''' Same copy as ComboBoxKeyDown, run when the user commits a selection.
    ''' </summary>
    Private Sub ComboBoxSelectionChangeCommitted(ByVal sender As Object, ByVal e As EventArgs)
        If Not Texto(MCom(ICom.Item(sender.NAME)).TextoAsoc).ReadOnly Then
            Dim Texto_a_Poner As String
            If InStr(CStr(MCom(ICom.Item(sender.NAME)).SelectedItem), ";") > 0 Then
                Texto_a_Poner = Get_Campos_PuntiComa(CStr(MCom(ICom.Item(sender.NAME)).SelectedItem))(1)
            Else
                Texto_a_Poner = CType(MCom(ICom.Item(sender.NAME)).SelectedItem, String)
            End If
            Texto(MCom(ICom.Item(sender.NAME)).TextoAsoc).Text = Texto_a_Poner
            Texto(MCom(ICom.Item(sender.NAME)).TextoAsoc).Focus()
        End If
    End Sub
    ''' <summary>
    ''' Runs the button's Act actions when it becomes checked and its Des actions when unchecked,
    ''' skipping both while actions are already being processed.
    ''' </summary>
    Private Sub RadioChanged(ByVal sender As Object, ByVal e As EventArgs)
        Dim Rad As MiRadioButton
        Dim Acciones As String

        Rad = CType(sender, MiRadioButton)

        If Not Procesando_Acciones Then
            If Rad.Checked Then
                Acciones = Rad.Act
                If Not Nada(Acciones, False) Then
                    ' Actualizando_Cuadro stays True only while these actions run.
                    Actualizando_Cuadro = True
                    Procesa_Acciones(Acciones)
                    Actualizando_Cuadro = False
                End If
            Else
                Acciones = Rad.Des
                If Not Nada(Acciones, False) Then
                    Actualizando_Cuadro = True
                    Procesa_Acciones(Acciones)
                    Actualizando_Cuadro = False
                End If
            End If
        End If
    End Sub


    ''' <summary>
    ''' Shows the button's help in Msg1, only its definition for Invidente users, and stores it as
    ''' the current help message starting at position 1.
    ''' </summary>
    Private Sub Boton_GotFocus(ByVal sender As Object, ByVal e As EventArgs)
        Dim Bt As MiButton
        Dim emisor As Object

        Bt = sender
        Permite_ActivaTab_Teclado = True

        If Invidente = True Then
            Msg1.Text = Bt.Def
        Else
            Msg1.Text = Bt.Nombre & ":" & Bt.Enl & "." & Bt.Def
        End If

        'mensaje actual del formulario
        Mensaje_Ayuda = Msg1.Text
        iMensaje_Ayuda = 1
    End Sub
    Private Sub Boton_VisibleChanged(ByVal sender As Object, ByVal e As EventArgs)

    End Sub
    Private Sub Boton_EnabledChanged(ByVal sender As Object, ByVal e As EventArgs)


    End Sub

    Private Sub Boton_BackcolorChanged(ByVal sender As Object, ByVal e As EventArgs)

    End Sub
    ''' <summary>
    ''' The picture box's name must also be a key of Boton, whose Acc actions it runs.
    ''' </summary>
    Private Sub PictureBox_Click(ByVal sender As Object, ByVal eventArgs As EventArgs)
        Dim ACC As String
        ACC = Boton(sender.NAME).Acc
        Procesa_Acciones(ACC)
    End Sub
End Class
