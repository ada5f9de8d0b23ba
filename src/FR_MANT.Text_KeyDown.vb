Partial Public Class FR_MANT
    Inherits System.Windows.Forms.Form

    '*****************************************************************************
    '****************************** VARIABLES ************************************
    '*****************************************************************************
    '/* Por si el mantenimiento tiene Pestañas */
    '/**/

    '/* Por si el mantenimiento es 'M' o 'C-LISTA' */
    '/**/

    '/* Grid detalle */
    '/**/

    '*****************************************************************************
    '****************************** EVENTOS **************************************
    '*****************************************************************************
    Private Sub Text_KeyDown(sender As Object, e As KeyEventArgs)
        Dim Nregsgrid As Short
        Dim i As Short
        Dim j As Short
        Dim k As Short
        Dim Txt_Destino As MiTextbox
        Dim Txt_Vecino As MiTextbox
        Dim Partes() As String
        Dim Acd As String
        Dim Partes_Fun() As String
        Dim hay As Boolean
        Dim CampoTecla As String

        Dim Txt As MiTextbox = CType(sender, MiTextbox)

        k = 0

        ' para el numerico
        If e.KeyValue = Keys.Decimal Then
            ' Key code 110 is the numeric keypad decimal key. The mark is reset on every
            ' keystroke, so it reflects only the last key.
            Punto_Coma = True
        Else
            Punto_Coma = False
        End If

        ' Keys in the detail grid controls ("LISCTR_") don't update the typing tracking. For other
        ' fields, Last_Texto_Tecleado falls back to the current field when nothing was typed
        ' before.
        If Mid(Txt.Nombre, 1, 7) <> "LISCTR_" Then
            Last_Texto_Tecleado = Texto_Tecleado
            If Last_Texto_Tecleado = "" Then Last_Texto_Tecleado = Txt.Nombre
            Last_Hora_Actividad = Date.Now
            Texto_Tecleado = ""
        End If

        Nregsgrid = 0
        CampoTecla = ""
        ' Nregsgrid is the focus step: 1 for the next field, -1 for the previous, 0 to stay.
        Select Case e.KeyValue
            Case Keys.Left ' <-
                ' Si hay seleccionado todo el texto, y le das a esta tecla, significa que quieres mover el foco a la izquierda
                If Txt.SelectionLength = Len(Txt.Text) Then
                    ' Quita la marca, porque si no me pasa el foco un campo abajo
                    Ha_Enfocado_Txt_En_Txt_Acd = False
                    ' Mueve el foco a la izquierda
                    Nregsgrid = -1
                End If

            Case Keys.Enter ' intro
                If Pantalla = "TPV-TAC" And Txt.Nombre = "CANTIDAD" Then
                    Exit Sub
                End If

                CampoTecla = "INTRO"
                Ha_Enfocado_Txt_En_Txt_Acd = False
                Nregsgrid = 1
                No_Enfoque1 = False
                No_Enfoque = False

            Case Keys.Down ' |
                CampoTecla = "BAJAR"
                Nregsgrid = 1

            Case Keys.Up ' |
                CampoTecla = "SUBIR"
                Nregsgrid = -1

            Case Keys.Right ' ------>

        End Select
        ' Any key that doesn't move focus clears the mark left by an action that focused a field.
        If Nregsgrid = 0 Then
            If Ha_Enfocado_Txt_En_Txt_Acd Then Ha_Enfocado_Txt_En_Txt_Acd = False
        End If

        ' SI ESTOY EN EL GRID LISTA
        If Mid(Txt.Nombre, 1, 6) = "LISCTR" Then

            If Txt.Nombre = "LISCTR" Then
                ' While the list grid is disabled every key in it is ignored, Enter included.
                If Not Lista.Enabled Then Exit Sub ' Por si hace From y se ha desactivado el grid para que no se pueda mover

                ' el siguiente, el anterior, la primera y la última
                If e.KeyValue = Keys.PageDown Then ' av. pag.
                    Dim indice As Integer = Lista.CurrentRowIndex
                    ' Page down jumps VisibleRowCount - 2 rows. With row 5 current and 12 rows
                    ' visible it goes to row 15; past the last row it goes to the last.
                    indice = indice + Lista.VisibleRowCount - 2
                    If indice > ListaDs.Tables(0).Rows.Count - 1 Then
                        MoveLast()
                    Else
                        Lista.CurrentRowIndex = indice
                    End If
                    Registro_Msg2()
                    Exit Sub
                ElseIf e.KeyValue = Keys.PageUp Then ' re. pag.
                    Dim indice As Integer = Lista.CurrentRowIndex
                    ' Page up mirrors page down: from row 15 with 12 visible it goes to row 5, and
                    ' below 0 to the first row.
                    indice = indice - Lista.VisibleRowCount + 2
                    If indice < 0 Then
                        MoveFirst()
                    Else
                        Lista.CurrentRowIndex = indice
                    End If

                    Registro_Msg2()
                    Exit Sub
                ElseIf e.KeyValue = Keys.End Then ' end
                    MoveLast()
                    Exit Sub
                ElseIf e.KeyValue = Keys.Home Then ' home
                    MoveFirst()
                    Exit Sub
                ElseIf CampoTecla = "INTRO" AndAlso Existe_Boton("HER-ENV") AndAlso Boton("HER-ENV").Enabled AndAlso Enviable Then
                    ' el boton de enviar debe quedarse el último.
                    Saliendo = True
                    Boton("HER-ENV").PerformClick()
                    Exit Sub
                ElseIf (CampoTecla = "INTRO" Or e.KeyValue = Keys.Right) And Not Saliendo Then
                    ' si estamos puliando la tecla de cerrar el tpv y le estamos dando al enter... salimos
                    If Glo_PulsandoTeclaTACTEC Or Glo_AbriendoPantaPorTeclaTACTEC Then
                        Glo_PulsandoTeclaTACTEC = False
                        Glo_AbriendoPantaPorTeclaTACTEC = False
                        Exit Sub
                    End If

                    ' On a tabbed screen, Enter or Right in the list while on page 0 moves to page
                    ' 1. Otherwise the key is swallowed.
                    If Tabs > 0 Then
                        If Tab_Act() = 0 Then
                            Tab.SelectedIndex = 1
                            Tab.Focus()
                            Exit Sub
                        End If
                    End If
                    Exit Sub
                ElseIf CampoTecla = "INTRO" And Not Saliendo Then
                    Exit Sub
                ElseIf CampoTecla = "BAJAR" Then
                    MoveNext()
                    Exit Sub
                ElseIf CampoTecla = "SUBIR" Then
                    MovePrevious()
                    Exit Sub
                End If
            Else
                ' Detail grid controls are named "LISCTR_" plus the grid key, so "LISCTR_LINEAS"
                ' looks up "LINEAS" in Gi.
                Dim idxgrid As Short = Gi.Item(Mid(Txt.Nombre, 8, 10))
                If e.KeyValue = Keys.PageDown Then ' av. pag.
                    Dim indice As Integer = Grid(idxgrid).CurrentRowIndex
                    indice = indice + Grid(idxgrid).VisibleRowCount - 2
                    If indice > GridDs(idxgrid).Tables(0).Rows.Count - 1 Then
                        MoveLast_Detalle(idxgrid, False)
                    Else
                        Grid(idxgrid).CurrentRowIndex = indice
                    End If
                    Exit Sub
                ElseIf e.KeyValue = Keys.PageUp Then ' re. pag.
                    Dim indice As Integer = Grid(idxgrid).CurrentRowIndex
                    indice = indice - Grid(idxgrid).VisibleRowCount + 2
                    If indice < 0 Then
                        MoveFirst_Detalle(idxgrid, False)
                    Else
                        Grid(idxgrid).CurrentRowIndex = indice
                    End If

                    Exit Sub
                ElseIf e.KeyValue = Keys.End Then ' end
                    MoveLast_Detalle(idxgrid, False)
                    Exit Sub
                ElseIf e.KeyValue = Keys.Home Then ' home
                    MoveFirst_Detalle(idxgrid, False)
                    Exit Sub
                ElseIf CampoTecla = "INTRO" Then
                    If Existe_Boton("HER-ENV") Then
                        If Boton("HER-ENV").Enabled Then
                            If Enviable Then
                                Dim encontrado As Boolean
                                encontrado = False
                                If Pantalla = "C-LISTA" Then
                                    ' In C-LISTA, Enter sends only when no editable field exists
                                    ' outside the grids; otherwise it goes into grid editing.
                                    For i = 0 To MTxt.GetUpperBound(0) - 1
                                        If Mid(MTxt(i).Nombre, 1, 6) <> "LISCTR" And MTxt(i).Enabled And Not MTxt(i).ReadOnly Then
                                            encontrado = True
                                        End If
                                    Next
                                End If
                                If Not encontrado Then
                                    ' el boton de enviar debe quedarse el último. y no hay ningun otro campo editable (en C-LISTA)
                                    Saliendo = True
                                    Boton("HER-ENV").PerformClick()
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                    ' When HER-GRA exists, Enter edits the grid only while saving is enabled.
                    ' Without HER-GRA it always does.
                    If Existe_Boton("HER-GRA") Then

                        If Boton("HER-GRA").Enabled Then
                            Activa_Primer_Campo_Grid(idxgrid)
                            Exit Sub
                        End If
                    Else
                        Activa_Primer_Campo_Grid(idxgrid)
                        Exit Sub
                    End If
                    Exit Sub
                ElseIf e.KeyValue = Keys.Left Then
                    If Existe_Boton("HER-GRA") Then
                        If Boton("HER-GRA").Enabled Then
                            If Existe_Texto(Ultimo_Campo_Grid(idxgrid)) Then
                                Texto(Ultimo_Campo_Grid(idxgrid)).Focus()
                                Ultimo_Txt_Clickeado = Ultimo_Campo_Grid(idxgrid)
                                Exit Sub
                            End If
                        End If
                    Else
                        Activa_Primer_Campo_Grid(idxgrid)
                        Exit Sub
                    End If
                    Exit Sub
                ElseIf CampoTecla = "BAJAR" Then
                    ' hay is set by Mueve_Detalle, and a line is inserted only when it reports
                    ' true.
                    Mueve_Detalle(idxgrid, 1, hay)
                    If Not hay Then Exit Sub
                    Inserta_Linea(idxgrid)

                    Exit Sub
                ElseIf CampoTecla = "SUBIR" Then
                    Mueve_Detalle(idxgrid, -1, hay)
                    If Not hay Then Exit Sub
                    Inserta_Linea(idxgrid)
                    Exit Sub
                ElseIf e.KeyValue = Keys.B Then
                    Bajas_Grid_Linea(Grid(idxgrid).Nombre, False)
                    Exit Sub
                ElseIf e.KeyValue = Keys.A Then
                    Inserta_Linea(idxgrid)
                    Exit Sub
                End If

            End If
        End If

        '/* Si hay una evento para esta tecla, lo procesamos primero */
        ' Si se pulsa una tecla las acciones machacan la funcionalidad para ver si tienen algo especifico (como enter, etc)
        If Txt.Ace <> "" Then
            ' "!TECLA" in the Ace actions is replaced by the key name: INTRO, BAJAR, SUBIR, or
            ' empty for any other key.
            If InStr(Txt.Ace, "!TECLA") > 0 Then
                Partes_Fun = Get_Partes(Txt.Ace)
                For i = 1 To UBound(Partes_Fun)
                    If InStr(Partes_Fun(i), "!TECLA") > 0 Then
                        Partes_Fun(i) = Replace(Partes_Fun(i), "!TECLA", CampoTecla)
                        Procesa_Funcion(Partes_Fun(i))
                    End If
                Next
            End If
        End If

        If Nregsgrid <> 0 Then
            Ultimo_Txt = Txt.Nombre
            ' SI EL CONTROL TIENE UN ENTER... pues se hacen los multiples saltos de línea CorrigeTextoAceptaEnter

            ' Si algun campo es multiline, no se quita el enter, porque se vé mejor (por ejemplo las observaciones en el tpv)
            If Txt.Multiline Then
                Nregsgrid = 0
            Else
                ' Si el campo no es multiline, descartamos, porque asi se salta al siguiente campo
                If Empresa("DALTATIA") Then
                    ' On these screens for DALTATIA, "]C1" is rewritten as "+C1", and only Enter
                    ' moves focus; arrow keys leave it in place.
                    If Pantalla = "U-STO-TABT" And Txt.Nombre = "CODART" And CampoTecla <> "INTRO" Then
                        If InStr(Txt.Text, "]C1") > 0 Then
                            Txt.Text = Replace(Txt.Text, "]C1", "+C1")
                        End If
                        Nregsgrid = 0
                    End If
                    If Pantalla = "U-PED-PREP" And Txt.Nombre = "CODDPC" And CampoTecla <> "INTRO" Then
                        Nregsgrid = 0
                        If InStr(Txt.Text, "]C1") > 0 Then
                            Txt.Text = Replace(Txt.Text, "]C1", "+C1")
                        End If
                    End If
                    If Pantalla = "M-ART" And Txt.Nombre = "EANART" And CampoTecla <> "INTRO" Then
                        Nregsgrid = 0
                        If InStr(Txt.Text, "]C1") > 0 Then
                            Txt.Text = Replace(Txt.Text, "]C1", "+C1")
                        End If
                    End If
                End If

            End If
        End If

        ' Guardamos las teclas
        If Nregsgrid = 0 Then
            ' Key code 16 is Shift and 112 to 135 are F1 to F24. These keys don't count as typing
            ' in the field.
            If e.KeyValue = Keys.ShiftKey Or (e.KeyValue >= Keys.F1 And e.KeyValue <= Keys.F24) Then
                Texto_Tecleado = ""
            Else
                Texto_Tecleado = Txt.Nombre
            End If
        End If

        ' por si se ha pulsado alguna tecla especial... wilcard o signo de '*' sobre algun campo
        hay = False
        ' Searches start only on a movement key and never while a search is running.
        If Not Buscando Then
            If Nregsgrid <> 0 Then
                ' The field being left is the one just typed in, so its text can trigger its Wi1
                ' search or the button search.
                If Txt.Nombre = Last_Texto_Tecleado Then
                    If wilcard(Txt.Text) Then
                        If Cumple_Wi1(Txt.Wi1, "") Then hay = True
                    Else
                        ' si es un boton y el siguiente campo está vacio, pongo * y la variable hay
                        If Existe_Boton(Txt.Wi1) And Txt.Wi1 <> "" Then
                            Partes = Get_Campos(Boton(Txt.Wi1).Cam)
                            If UBound(Partes) = 2 And Partes(1) <> Txt.Nombre Then
                                If Existe_Texto(Partes(1)) Then
                                    ' VB gives And priority over Or, so this reads as (empty text
                                    ' field "A" or zero numeric field "N"), and this field has
                                    ' text, and En3 has no NO-ASTERI. When it holds, "ABC" becomes
                                    ' "*ABC*".
                                    If (TextoText(Partes(1)) = "" And Texto(Partes(1)).Tip = "A" Or Valor(TextoText(Partes(1))) = 0 And Texto(Partes(1)).Tip = "N") And Txt.Text <> "" And InStr(Txt.En3, "NO-ASTERI") = 0 Then
                                        Txt.Text = "*" & Txt.Text & "*"
                                        hay = True
                                    End If
                                End If
                            End If
                        End If
                    End If
                Else
                    ' A field not typed in searches only when Wi1, En1 and En2 are all set.
                    If Not Nada(Txt.Wi1, False) And Not Nada(Txt.En1, False) And Not Nada(Txt.En2, False) Then
                        If wilcard(Txt.Text) Then
                            If Cumple_Wi1(Txt.Wi1, "") Then hay = True
                        End If
                    End If
                End If
                If hay Then ' a buscar os mandan!!
                    ' When a search starts, focus goes to the form and the field move below is
                    ' skipped.
                    Me.Focus()
                    Exit Sub
                End If
                Edita_Texto(sender)
            End If
        End If

        ' dentro de un grid que esta editado, nos movemos con insert para moverte entre Label y concepto.
        If No_Enfoque Or No_Enfoque1 Or Nregsgrid = 0 Then
            Exit Sub
        End If
        i = Campos.Columns.IndexOf(Txt.Nombre)
        ' Walks the fields in Campos order, one column per pass, in the direction of Nregsgrid,
        ' wrapping at both ends. k caps the walk at 2001 passes, so a screen with no field that
        ' can take focus ends the loop instead of hanging.
        Do
            ' Limpio el foco en txt
            If Ha_Enfocado_Txt_En_Txt_Acd Then
                Ha_Enfocado_Txt_En_Txt_Acd = False
                Exit Sub
            End If

            If No_Enfoque Then Exit Do
            If No_Enfoque1 Then
                No_Enfoque1 = False
                Exit Sub
            End If

            i = i + Nregsgrid
            ' With no columns there is nothing to move to, and exiting here keeps the indexing
            ' below from failing.
            If Campos.Columns.Count = 0 Then Exit Do
            If i < 0 Then i = Campos.Columns.Count - 1
            If i > Campos.Columns.Count - 1 Then i = 0

            Txt_Destino = Texto(Campos.Columns(i).ColumnName)

            If Nregsgrid > 0 Then
                ' An explicit Sig field wins over column order when it is visible, editable and
                ' single line. i is reset to its column so any further passes go on from there.
                If Txt.Sig <> "" Then
                    Txt_Vecino = Texto(Txt.Sig)
                    ' Si el siguiente es un ctro. IPC con @TODO, no pasaria por aqui...
                    ' Si ha pasado (se ha insertado un FOR) y por la accion aca/acd.txt nos movemos al siguiente
                    If Not Buscando Then
                        ' When Sig names the field itself, its Acd and then Aca actions run again
                        ' and the text is reselected, so the same field takes the next entry.
                        ' Procesando_Txt_Acd is true only while Acd runs.
                        If Txt.Nombre = Txt.Sig Then
                            Acd = Txt.Acd
                            If Acd <> "" Then
                                Procesando_Txt_Acd = True
                                Procesando_Txt_Acd_Nombre = Txt.Nombre
                                If (Glo_Desarrollo Or Glo_DesarrolloBraletro) And Depura_Fic Then
                                    Depura("     PROCESA ACCIONES " & Txt.Nombre & ".ACDTXTsig: " & Acd, False)
                                End If
                                Procesa_Acciones(Acd)
                                Procesando_Txt_Acd = False
                                Procesando_Txt_Acd_Nombre = ""
                                If Cancela_Bot Then
                                    Cancela_Bot = False
                                End If
                            End If
                            Acd = Txt.Aca
                            If Acd <> "" Then
                                If (Glo_Desarrollo Or Glo_DesarrolloBraletro) And Depura_Fic Then
                                    Depura("     PROCESA ACCIONES " & Txt.Nombre & ".ACATXT: " & Acd, False)
                                End If
                                Procesa_Acciones(Acd)
                            End If
                            If Not Txt.Multiline Then
                                Txt.SelectionStart = 0
                                Txt.SelectionLength = Len(Txt.Text)
                            End If
                        End If
                    End If
                    If (Txt_Vecino.VisSN Or Txt_Vecino.Visible) And Not Txt_Vecino.ReadOnly And Not Txt_Vecino.Multiline Then
                        Txt_Destino = Txt_Vecino
                        i = Campos.Columns.IndexOf(Txt_Destino.Nombre)
                    End If


                End If
            ElseIf Txt.Ant <> "" Then
                Txt_Vecino = Texto(Txt.Ant)
                ' Si ha pasado (se ha insertado un FOR) y por la accion aca/acd.txt nos movemos al siguiente
                If Not Buscando Then
                    ' Same rule as for Sig, for the backward direction through Ant.
                    If Txt.Nombre = Txt.Ant Then
                        Acd = Txt.Acd
                        If Acd <> "" Then
                            Procesando_Txt_Acd = True
                            Procesando_Txt_Acd_Nombre = Txt.Nombre
                            If (Glo_Desarrollo Or Glo_DesarrolloBraletro) And Depura_Fic Then
                                Depura("     PROCESA ACCIONES " & Txt.Nombre & ".ACDTXTsig: " & Acd, False)
                            End If
                            Procesa_Acciones(Acd)
                            Procesando_Txt_Acd = False
                            Procesando_Txt_Acd_Nombre = ""
                            If Cancela_Bot Then
                                Cancela_Bot = False
                            End If
                        End If
                        Acd = Txt.Aca
                        If Acd <> "" Then
                            If (Glo_Desarrollo Or Glo_DesarrolloBraletro) And Depura_Fic Then
                                Depura("     PROCESA ACCIONES " & Txt.Nombre & ".ACATXT: " & Acd, False)
                            End If
                            Procesa_Acciones(Acd)
                        End If
                        If Not Txt.Multiline Then
                            Txt.SelectionStart = 0
                            Txt.SelectionLength = Len(Txt.Text)
                        End If
                    End If
                End If
                If (Txt_Vecino.VisSN Or Txt_Vecino.Visible) And Not Txt_Vecino.ReadOnly And Not Txt_Vecino.Multiline Then
                    Txt_Destino = Txt_Vecino
                    i = Campos.Columns.IndexOf(Txt_Destino.Nombre)
                End If
            End If


            ' todos los campos de lista son spin o no soportan multilinea.
            ' Caso especial: Si el campo es multiline y estamos en el grid del tpv (cuando
            ' generemos el grid dinámico, ver si tiene IPC), movemos el foco y pos a tomar por culo
            If Mid(Txt_Destino.Nombre, 1, 6) <> "LISCTR" And Txt_Destino.Lis = "" And (Txt_Destino.VisSN Or Txt_Destino.Visible) And Not Txt_Destino.ReadOnly And Not Txt_Destino.Multiline Then
                If Tabs > 0 Then
                    ' recorremos el siguiente cambio de pagina.
                    j = Campos_Tab(Campos.Columns(i).Caption) - 1
                    If j < 0 Then j = 0
                    If Not No_Enfoque And Not No_Enfoque1 Then
                        ' Going back to page 0 from a page beyond 1 lands on page 1 instead.
                        If Tab_Act() > 1 And j = 0 Then ' Cuando salimos de la pag1 a la 0, porque hay botones que llevan las acciones puestas (son algunos) y cuando las ejecuta sale de la pag 0 siempre, esto para que se quede en 1
                            If Txt_Destino.Nombre = "LISCTR" Then
                                Tab.SelectedIndex = 0
                            Else
                                Tab.SelectedIndex = 1
                            End If
                        ElseIf Tab_Act() <> j And Not (Tab_Act() = 1 And j = 0) Then
                            ' The mark skips one tab change and is cleared, so the next move
                            ' switches pages normally.
                            If Tab_Cambiado_Acciones Then
                                ' No se han actualizado los datos de los datagrid y evitamos un Null reference, ya que no se ha creado el datagrid al cambiar de ficha al ejecutar las acciones
                                Tab_Cambiado_Acciones = False ' Reset a la marca
                            Else
                                Tab.SelectedIndex = j
                            End If
                        End If
                    End If
                End If
                If No_Enfoque Then
                    Exit Do
                ElseIf No_Enfoque1 Then
                    No_Enfoque1 = False
                    Exit Sub
                End If
                ' Focus returns False when the control can't take focus. In that case the loop
                ' goes on to the next candidate rather than stopping on it.
                If Not Txt_Destino.ReadOnly AndAlso Txt_Destino.Focus Then
                    Ultimo_Txt_Clickeado = Txt_Destino.Nombre
                    ' Si estabamos existiendo un código, nos vamos al campo de la clave, pero solo si no ha cancelado en campo de acceso... (que hayan borrado todo)
                    If Existiendo_Clave Then
                        Existiendo_Clave = False
                        ' Esto es: Si existe el código en la tabla, nos vamos a los detalles y no al código del artículo
                        ' si esta el Toolbar de tpv hay un desplegable de familias, que siempre esta offsting y lo que hace es darnos al enter. entonces si no hemos
                        ' puesto enter y estamos en esta pantalla, nos liamos pq nos salta al tpv, o al control de tpv
                        If Not (Pantalla = "M-ART" And Ultimo_Campo_Clave = "CODART" And Par("CODARTAUT") = "S") And Par("TECTAC") <> "S" Then
                            Texto(Ultimo_Campo_Clave).Focus()
                            Ultimo_Txt_Clickeado = Ultimo_Campo_Clave
                            Exit Sub
                        End If
                    End If
                    ' Tras cancelar en modo buscar, el campo debe ser el último que editaste
                    If Cancela_Accion Then
                        Cancela_Accion = False
                        Ultimo_Txt_Clickeado = Txt.Nombre
                        Txt.Focus()
                        Exit Sub
                    End If


                    Exit Do
                ElseIf Abriendo_Otra Then
                    Exit Do
                ElseIf No_Enfoque Then
                    Exit Do
                ElseIf No_Enfoque1 Then
                    No_Enfoque1 = False
                    Exit Sub
                End If
            End If

            k = k + 1
        Loop While k <= 2000
    End Sub

    Private Sub Text_DoubleClick(sender As Object, e As EventArgs)
        Dim Txt As MiTextbox
        Dim mTop As Integer

        Txt = CType(sender, MiTextbox)

        ' The touch keyboard opens at the top (0) when the field is below 320 pixels, and at 400
        ' otherwise, so it doesn't cover the field.
        If Par("TECTAC") = "S" And Mid(Pantalla, 1, 5) <> "U-CFG" And Pantalla <> "TAC-TEC" And Pantalla <> "M-CFGPRE" Then
            ' On a tab page the field position is relative to the page, so the Tab's Y is added. A
            ' Tab at 100 and a field at 250 give 350, which puts the keyboard at 0.
            If Campos_Tab(CType(Campos.Columns(Txt.Nombre), DataColumn).Caption) <> 0 Then
                If Tab.Location.Y + Txt.Location.Y > 320 Then
                    mTop = 0
                Else
                    mTop = 400

                End If
            Else
                If Txt.Location.Y > 320 Then
                    mTop = 0
                Else
                    mTop = 400

                End If

            End If
            Procesa_Funcion("(FUN-TECLADOTAC=" & Txt.Nombre & "|" & 0 & "|" & mTop & ")")
        End If
    End Sub

    Private Sub Text_Click(sender As Object, e As EventArgs)
        Dim Txt As MiTextbox

        Txt = CType(sender, MiTextbox)

        ' Seleccionamos el texto y guardamos cual ha sido el último txt clickeado
        If Mid(Pantalla, 1, 5) <> "U-CFG" Then
            ' The text is selected only on the first click into a field, so a second click can
            ' place the caret.
            If Txt.Nombre <> Ultimo_Txt_Clickeado Then
                If Not Txt.Multiline And Not Txt.ReadOnly Then
                    Txt.Select(0, Len(Txt.Text))
                End If
                Ultimo_Txt_Clickeado = Txt.Nombre
            End If
        End If

    End Sub

    Private Sub Text_EnabledChanged(sender As Object, e As EventArgs)
        Dim Txt As MiTextbox = CType(sender, MiTextbox)
    End Sub

    Private Sub Text_ReadOnlyChanged(sender As Object, e As EventArgs)
        Dim Txt As MiTextbox = CType(sender, MiTextbox)
        ' The field that last moved focus keeps its active colour when its read-only state
        ' changes; any other field gets the normal one.
        If Txt.Nombre = Ultimo_Txt Then
            Color_Texto(Txt, True)
        Else
            Color_Texto(Txt, False)
        End If
    End Sub

End Class
