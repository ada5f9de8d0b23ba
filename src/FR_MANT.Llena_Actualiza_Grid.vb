Imports Microsoft.PointOfService
Imports System
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports MailKit
Imports MailKit.Imap
Imports MailKit.Search
Imports MimeKit

Partial Public Class FR_MANT
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Builds the single row of Campos from the on-screen text boxes. Only columns for which
    ''' Campos_Lis returns an empty string for the caption are filled. The others keep the new row's
    ''' column default.
    ''' </summary>
    Private Sub Llena_Campos()
        Dim n, Lin As Short, t As MiTextbox
        Dim Fila As DataRow
        Try
            ' Clearing first means Campos never holds more than the one row added at the end.
            Campos.Clear()
            Fila = Campos.NewRow
            For n = 0 To Fila.Table.Columns.Count - 1
                If Campos_Lis(Campos.Columns.Item(n).Caption) = "" Then
                    t = Texto(Campos.Columns.Item(n).ColumnName)
                    ' "N" fields go through Valor. "F" fields are stored only when IsDate accepts
                    ' the text, so an invalid date leaves the column at its default instead of
                    ' raising. Every other type is stored as text.
                    If t.Tip = "N" Then
                        Fila.Item(n) = Valor(t.Text)
                    ElseIf t.Tip = "F" Then
                        If IsDate(t.Text) Then
                            Fila.Item(n) = t.Text
                        End If
                    Else
                        ' Oversized text is cut in the text box itself, not only in the row. For
                        ' example, with MaxLength 10 and 14 typed characters, the first 10 are
                        ' kept and the warning shows the shortened text and the column name.
                        If (Fila.Table.Columns(n).MaxLength > 0) And Len(t.Text) > Fila.Table.Columns(n).MaxLength Then
                            t.Text = Mid(t.Text, 1, Fila.Table.Columns(n).MaxLength)
                            MsgBox("AVISO: El texto " & vbCr & t.Text & vbCr & " ha sido truncado por exceso de tamaño" & vbCr & "Texto de pantalla : " & Fila.Table.Columns(n).ColumnName, MsgBoxStyle.Critical)
                        End If
                        Fila.Item(n) = t.Text
                    End If
                    ' When editing with a list, the list's current row is updated with the value
                    ' before the null-out step below. The list therefore shows the real value even
                    ' for columns that are later sent as DBNull.
                    If Hay_Lista And Es_Modi Then
                        Lin = ListaDs.Tables(0).Columns.IndexOf(t.Nombre)
                        If Lin <> -1 Then
                            Lista.Item(Lista.CurrentCell.RowNumber, Lin) = Fila.Item(n)
                        End If
                    End If
                    ' Columns that Campos_Mod does not report as modified, and that are not
                    ' Unique, are set to DBNull. The row ends up carrying only changed values plus
                    ' unique columns.
                    If Not (Campos_Mod(Campos.Columns.Item(n).Caption) Or Campos.Columns.Item(n).Unique) Then
                        Fila.Item(n) = System.DBNull.Value
                    End If
                End If
            Next n
            Campos.Rows.Add(Fila)
        Catch EX As Exception
            ' Errors are swallowed silently while Ejecutando_Tarea is set; otherwise the full
            ' exception text is shown.
            If Not Ejecutando_Tarea Then MsgBox("Sub Llena_Campos->" & EX.ToString)

        End Try
    End Sub

    ''' <summary>
    ''' Reloads grid Num_Grid from its Fse/Sel/Con/Cor definitions and rebinds it. It then
    ''' optionally runs the grid's Aac and Acc actions. Cond_Forzado replaces the condition that
    ''' Condicion_Grid would build. Actualiza_Manual lets grids marked "NO ACTUALIZA" refresh when
    ''' Con contains "|" or a forced condition is given.
    ''' </summary>
    Public Sub Actualiza_Grid(ByVal Num_Grid As Short, ByVal Haz_Acciones As Boolean, ByVal Cond_Forzado As String, ByVal Actualiza_Manual As Boolean)
        Dim Nom, Sele, Selec As String, n As Short, Cond_NoListadb As Boolean
        Dim Cor As String = ""
        Dim Cond As String = ""
        Dim Car_NoListdb(0) As String
        ' Early exits leave the grid, its dataset and Listas_Ordenadas untouched, and skip the
        ' actions.
        If Borrando_Linea_Grid And Pantalla = "U-PES-FAB" Then Exit Sub
        If Preguntando_Passowrd_Boton Then Exit Sub
        ' While Procesando_AtaFrm is set, a grid with a pending insert or edit is not reloaded, so
        ' the line being typed is not lost.
        If Procesando_AtaFrm And (Grid_Modif(Num_Grid) Or Grid_Insert(Num_Grid)) Then Exit Sub
        Sele = Grid(Num_Grid).Fse
        ' An empty Fse skips the whole reload and goes straight to the actions. "XXX" becomes
        ' empty so the query path below runs the condition directly.
        If InStr(Sele, "!") > 0 Or InStr(Sele, "@") > 0 Then
            Sele = Traduce_Campos(Sele, False)
        End If
        If Sele <> "" Then
            If Sele = "XXX" Then Sele = ""
            ' Refresh goes ahead when Con lacks "NO ACTUALIZA" or contains "NO ACTUALIZA INICIO",
            ' or on a manual refresh with a "|" in Con or a forced condition. For example, Con "NO
            ' ACTUALIZA" with Actualiza_Manual False is skipped.
            If Not (InStr(Grid(Num_Grid).Con, "NO ACTUALIZA") > 0 And InStr(Grid(Num_Grid).Con, "NO ACTUALIZA INICIO") = 0) OrElse (Actualiza_Manual AndAlso Not (InStr(Grid(Num_Grid).Con, "|") = 0 And Cond_Forzado = "")) Then
                ' "NO ACTUALIZA INICIO" without a forced condition is skipped only while
                ' Primera_Carga is set.
                If (Not (InStr(Grid(Num_Grid).Con, "NO ACTUALIZA INICIO") > 0 And Cond_Forzado = "")) OrElse Not Primera_Carga Then
                    ' An exact "ACTUALIZA SOLO INICIO" exits after first load. Because this is an
                    ' Exit Sub, the actions and the Listas_Ordenadas cleanup at the end are
                    ' skipped too.
                    If Grid(Num_Grid).Con = "ACTUALIZA SOLO INICIO" And Primera_Carga = False Then
                        Exit Sub
                    End If
                    ' Vacia_linea blanks every detail text box, so change events are suppressed
                    ' around it. The pending insert and edit flags are also dropped.
                    Desactiva_TextChange = True
                    Vacia_linea(Num_Grid)
                    Desactiva_TextChange = False
                    Grid_Modif(Num_Grid) = False
                    Grid_Insert(Num_Grid) = False
                    Modificando_Linea = False
                    If Not Grid(Num_Grid).Enabled Then Grid(Num_Grid).Enabled = True
                    If (Cond_Forzado <> "") Then
                        If InStr(Cond_Forzado, "FUN-") <> 0 Then Cond_Forzado = Procesa_Funciones_Internas(Cond_Forzado)
                        Cond = Cond_Forzado
                    Else
                        Desactiva_TextChange = True
                        ' Condicion_Grid fills Cond by reference from the screen's current values.
                        Condicion_Grid(Num_Grid, False, Cond_NoListadb, Cond, Car_NoListdb)
                        Desactiva_TextChange = False
                    End If
                    Dim Forzado_Ds As Boolean = False
                    ' DataSet.Clone copies structure without rows. Forzado_Ds then skips every
                    ' query below and the empty clone is bound.
                    If InStr(Cond, "'_'") > 0 And GridDs(Num_Grid) IsNot Nothing AndAlso GridDs(Num_Grid).Tables.Count <> 0 Then 'Ponemos _ por ejemplo al final para que no devuelva datos pero te genere un ds vacio con las columnas bien.
                        GridDs(Num_Grid) = GridDs(Num_Grid).Clone
                        Forzado_Ds = True
                    End If
                    ' #SELLIS# is replaced by the grid's Sel before the placeholder and function
                    ' translations below.
                    Cond = Replace(Cond, "#SELLIS#", Grid(Num_Grid).Sel)
                    If Not Forzado_Ds Then
                        Selec = Grid(Num_Grid).Sel
                        If InStr(Selec, "!P-") > 0 Or InStr(Selec, "@") > 0 Then
                            Selec = Traduce_Campos(Selec, False)
                        End If
                        If InStr(Cond, "FUN-") > 0 Then Cond = Traduce_Funciones(Cond)
                        ' #s# is the placeholder for a single quote inside stored conditions.
                        Cond = Replace(Cond, "#s#", "'")
                        ' The condition is run as a complete statement through Sel when it does
                        ' not start with WHERE and either there is no Fse, or it contains SELECT
                        ' and FROM but no " IN (SELECT". For example, "SELECT A FROM T" goes here,
                        ' while "WHERE A=1" goes to Lee_Datos.
                        If Mid(Cond, 1, 5) <> "WHERE" And (Sele = "" Or (InStr(Cond, "SELECT ") > 0 And InStr(Cond, " FROM ") > 0 And InStr(Cond, " IN (SELECT") = 0)) Then
                            ' With no condition at all, the statement comes from Con after
                            ' Quita_Parentesis.
                            If Cond = "" Then Cond = Quita_Parentesis(Grid(Num_Grid).Con)
                            If Not IsNothing(GridDs(Num_Grid)) Then
                                GridDs(Num_Grid).Dispose()
                                GridDs(Num_Grid) = Nothing
                            End If
                            GridDs(Num_Grid) = Sel(Cond & Grid(Num_Grid).Cor, "", "", False, False, "", "", False)
                        Else
                            ' A grid with Bda reads through its own connection from Genera_Cnn;
                            ' otherwise the form's Cnn is used.
                            If Grid(Num_Grid).Bda <> "" Then
                                If Not IsNothing(GridDs(Num_Grid)) Then
                                    GridDs(Num_Grid).Dispose()
                                    GridDs(Num_Grid) = Nothing
                                End If
                                Depura("ACTUALIZA GRID:" & Grid(Num_Grid).Nombre, False)
                                ' On screen U-BALPCEPE, grid GEN gets CODART = '' appended
                                ' whenever the condition does not mention CODART.
                                If Grid(Num_Grid).Nombre = "GEN" AndAlso Pantalla = "U-BALPCEPE" And InStr(Cond, "CODART") = 0 Then Cond = Cond & " AND CODART = '' "
                                GridDs(Num_Grid) = Lee_Datos(Sele, Selec, Cond, "", Grid(Num_Grid).Cor, Genera_Cnn(Grid(Num_Grid).Bda, ""), Fic_Logicos, "")
                            Else
                                ' Drops only the keyword; "WHERE A=1" becomes " A=1", keeping the
                                ' leading space.
                                If Mid(Cond, 1, 5) = "WHERE" Then
                                    Cond = Mid(Cond, 6, Len(Cond)) 'NO QUITO EL ESPACIO YA VA
                                End If
                                If Not IsNothing(GridDs(Num_Grid)) Then
                                    GridDs(Num_Grid).Dispose()
                                    GridDs(Num_Grid) = Nothing
                                End If
                                ' A full SELECT in Fse becomes a derived table, e.g. "SELECT *
                                ' FROM T" turns into "(SELECT * FROM T) X".
                                If Mid(Sele, 1, 6) = "SELECT" Then
                                    Sele = "(" & Sele & ") X"
                                End If
                                Cor = Grid(Num_Grid).Cor
                                ' Cor is translated only on this path; the Bda path passes it
                                ' untranslated.
                                If InStr(Cor, "@") > 0 Then Cor = Traduce_Campos(Cor, False)
                                Depura("ACTUALIZA GRID:" & Grid(Num_Grid).Nombre, False)
                                If Grid(Num_Grid).Nombre = "GEN" AndAlso Pantalla = "U-BALPCEPE" And InStr(Cond, "CODART") = 0 Then Cond = Cond & " AND CODART = '' "
                                GridDs(Num_Grid) = Lee_Datos(Sele, Selec, Cond, "", Cor, Cnn, Fic_Logicos, "")
                            End If
                        End If
                    End If
                    ' A dataset with no tables means the query definition failed. The message is
                    ' suppressed during Cargando, and the actions are skipped either way.
                    If GridDs(Num_Grid).Tables.Count = 0 Then
                        If Cargando Then Exit Sub
                        MsgBox("Definición incorrecta de Datos. Lista " & Grid(Num_Grid).Nombre)
                        Exit Sub
                    End If
                    If Ultima_Row_Grid(Num_Grid) > -1 Then Grid(Num_Grid).UnSelect(Ultima_Row_Grid(Num_Grid))   'La fila que dejó seleccionada Graba_Datos es del registro anterior
                    ' The old binding is cleared before binding to the table named "Table" in the
                    ' new dataset.
                    Grid(Num_Grid).SetDataBinding(Nothing, Nothing)
                    Grid(Num_Grid).SetDataBinding(GridDs(Num_Grid), "Table")
                    Grid_Modif(Num_Grid) = False
                    Grid_Insert(Num_Grid) = False
                    Modificando_Linea = False
                    ' Ultima_Row_Grid records the selected row, -1 when empty, so the next refresh
                    ' can unselect it at the start.
                    If GridDs(Num_Grid).Tables(0).Rows.Count = 0 Then
                        Ultima_Row_Grid(Num_Grid) = -1
                    Else
                        Ultima_Row_Grid(Num_Grid) = 0
                    End If
                    ' During Buscando the first row is neither selected nor loaded into the text
                    ' boxes, and no "No hay líneas" message is shown.
                    If GridDs(Num_Grid).Tables(0).Rows.Count > 0 And Buscando = False Then
                        MoveFirst_Detalle(Num_Grid, False)
                        Edita_linea(Num_Grid)
                    ElseIf GridDs(Num_Grid).Tables(0).Rows.Count = 0 And Buscando = False Then
                        If Grid(Num_Grid).Visible Then Msg2.Text = "### " & Grid(Num_Grid).Nombre & " ### No hay líneas"
                    End If
                    coll = Grid(Num_Grid).TableStyles(0)
                    ' Removing before adding keeps one KeyDown subscription per column text box
                    ' across repeated refreshes. Column styles are indexed like the dataset
                    ' columns. Nothing is attached when SqlServer is false or for column PESHCLI.
                    For n = 0 To GridDs(Num_Grid).Tables(0).Columns.Count - 1
                        If SqlServer And GridDs(Num_Grid).Tables(0).Columns(n).ColumnName <> "PESHCLI" Then
                            RemoveHandler DirectCast(coll.GridColumnStyles(n), FormattableTextBoxColumn).TextBox.KeyDown, AddressOf Grid_KeyDown
                            AddHandler DirectCast(coll.GridColumnStyles(n), FormattableTextBoxColumn).TextBox.KeyDown, AddressOf Grid_KeyDown
                        End If
                    Next
                    ' Screens whose name contains WINC or PDAT hide row headers, column headers
                    ' and caption.
                    If InStr(Pantalla, "WINC") > 0 Or InStr(Pantalla, "PDAT") > 0 Then
                        Grid(Num_Grid).TableStyles(0).RowHeadersVisible = False
                        Grid(Num_Grid).TableStyles(0).ColumnHeadersVisible = False
                        Grid(Num_Grid).CaptionVisible = False
                    End If
                End If
            End If
        End If
        ' Actions run whether or not the reload happened, with Aac first and then Acc.
        If Haz_Acciones Then
            Nom = Grid(Num_Grid).Aac
            If Nom <> "" Then Procesa_Acciones(Nom)
            Nom = Grid(Num_Grid).Acc
            If Nom <> "" Then Procesa_Acciones(Nom)
        End If
        ' Removes "name," from Listas_Ordenadas for this grid.
        Listas_Ordenadas = Replace(Listas_Ordenadas, Grid(Num_Grid).Nombre & ",", "")
        If Pantalla = "U-CINTA" Then Grid(Num_Grid).CurrentRowIndex = 9999
    End Sub

    ''' <summary>
    ''' Binds grid Num_Grid to the shared Ds_Comun. Only the reference is assigned, so the grid and
    ''' Ds_Comun are the same object. Unlike Actualiza_Grid, there are no refresh conditions here
    ''' and no Modificando_Linea reset.
    ''' </summary>
    Private Sub Actualiza_Grid_Con_Ds_Comun(ByVal Num_Grid As Short, ByVal Haz_Acciones As Boolean)
        Dim Nom As String, n As Short
        Vacia_linea(Num_Grid)
        Grid(Num_Grid).Enabled = True
        GridDs(Num_Grid) = Ds_Comun
        If GridDs(Num_Grid).Tables.Count = 0 Then
            MsgBox("Definición incorrecta de Datos. Lista " & Grid(Num_Grid).Nombre)
            Exit Sub
        End If
        Grid(Num_Grid).SetDataBinding(Nothing, Nothing)
        Grid(Num_Grid).SetDataBinding(GridDs(Num_Grid), "Table")
        Grid_Modif(Num_Grid) = False
        Grid_Insert(Num_Grid) = False
        If GridDs(Num_Grid).Tables(0).Rows.Count = 0 Then
            Ultima_Row_Grid(Num_Grid) = -1
        Else
            Ultima_Row_Grid(Num_Grid) = 0
        End If
        If GridDs(Num_Grid).Tables(0).Rows.Count > 0 And Buscando = False Then
            MoveFirst_Detalle(Num_Grid, False)
            Edita_linea(Num_Grid)
        End If
        coll = Grid(Num_Grid).TableStyles(0)
        For n = 0 To GridDs(Num_Grid).Tables(0).Columns.Count - 1
            ' Every column gets the handler here, regardless of SqlServer or column name.
            RemoveHandler DirectCast(coll.GridColumnStyles(n), FormattableTextBoxColumn).TextBox.KeyDown, AddressOf Grid_KeyDown
            AddHandler DirectCast(coll.GridColumnStyles(n), FormattableTextBoxColumn).TextBox.KeyDown, AddressOf Grid_KeyDown
        Next
        If InStr(Pantalla, "WINC") > 0 Or InStr(Pantalla, "PDAT") > 0 Then
            Grid(Num_Grid).TableStyles(0).RowHeadersVisible = False
            Grid(Num_Grid).TableStyles(0).ColumnHeadersVisible = False
            Grid(Num_Grid).CaptionVisible = False
        End If
        If Haz_Acciones Then
            Nom = Grid(Num_Grid).Aac
            If Nom <> "" Then Procesa_Acciones(Nom)
            Nom = Grid(Num_Grid).Acc
            If Nom <> "" Then Procesa_Acciones(Nom)
        End If
    End Sub

    ''' <summary>
    ''' For every grid from 1 to Tot_Grids with pending changes, a line that passes Linea_ok is
    ''' saved with Graba_Detalle. A line that fails validation or fails to save is cancelled with
    ''' Wopcion.
    ''' </summary>
    Private Sub Graba_Grids(Optional ByVal Wopcion As String = "")
        Dim Lin As Short
        ' Grabando_Grids blocks reentry while the loop is running, e.g. when saving triggers
        ' another save.
        If Grabando_Grids Then Exit Sub
        Grabando_Grids = True
        For Lin = 1 To Tot_Grids
            If Grid_Modif(Lin) Then
                If Linea_ok(Lin) Then
                    If Not Graba_Detalle(Lin, True, True) Then Cancela_Detalle(Lin, Wopcion)
                Else
                    Cancela_Detalle(Lin, Wopcion)
                End If
            End If
        Next Lin
        Grabando_Grids = False
    End Sub

    ''' <summary>
    ''' Refreshes every grid, passing ActualizaSiempre as the manual-refresh switch. On screen M-ART
    ''' the HVEN and HCOM grids are left as they are.
    ''' </summary>
    Private Sub Actualiza_Grids(Optional ByVal Haz_acciones As Boolean = True, Optional ByVal ActualizaSiempre As Boolean = False)
        Dim Lin As Short
        For Lin = 1 To Tot_Grids
            If Pantalla = "M-ART" And (Grid(Lin).Nombre = "HVEN" Or Grid(Lin).Nombre = "HCOM") Then
            Else
                Actualiza_Grid(Lin, Haz_acciones, "", ActualizaSiempre)
            End If
        Next Lin
    End Sub

    ''' <summary>
    ''' Only the insert flags are reset; Grid_Modif is left as it is.
    ''' </summary>
    Private Sub Restaura_Grids()
        Dim Lin As Short
        For Lin = 1 To Tot_Grids
            Grid_Insert(Lin) = False
        Next Lin
    End Sub

    ''' <summary>
    ''' Clears the text box of every field that Campos_Grid lists for the grid.
    ''' </summary>
    Private Sub Vacia_linea(ByVal Grid_Num As Short)
        Dim i As Short
        For i = 0 To Campos_Grid(Grid_Num).Columns.Count - 1
            Texto(Campos_Grid(Grid_Num).Columns.Item(i).ColumnName).Text = ""
        Next i
    End Sub

    ''' <summary>
    ''' Loads the grid's current row into its detail text boxes. An empty grid opens a new line
    ''' instead, unless Ins is "N".
    ''' </summary>
    Private Sub Edita_linea(ByVal Num_Grid As Short)
        Dim n, Pos As Short, t As MiTextbox, Texto_Campos As String
        Campos_Grid_Disable(Num_Grid, False, True)
        ' Disabling the fields first leaves them disabled even when there are no tables to read.
        If GridDs(Num_Grid).Tables.Count = 0 Then Exit Sub
        If GridDs(Num_Grid).Tables(0).Rows.Count > 0 Then
            Deshabilita_Cambio_Grid = True
            Editando_NumGrid = Num_Grid
            For n = 0 To Campos_Grid(Num_Grid).Columns.Count - 1
                t = Texto(Campos_Grid(Num_Grid).Columns.Item(n).ColumnName)
                ' Fields are matched to dataset columns by the right-trimmed text box name.
                Pos = GridDs(Num_Grid).Tables(0).Columns.IndexOf(RTrim(t.Nombre))
                If Pos <> -1 Then
                    t.Text = RCadena(Grid(Num_Grid).Item(Grid(Num_Grid).CurrentRowIndex, Pos))
                    Edita_Texto(t)

                    ' After loading, the field is flagged unmodified through Set_Campos_Mod.
                    ' Llena_Campos reads that flag through Campos_Mod, so loaded values are not
                    ' treated as edits.
                    Campos.Columns.Item(t.Nombre).Caption = Set_Campos_Mod(Campos.Columns.Item(t.Nombre).Caption, False, Campos.Columns.Item(t.Nombre).ColumnName)
                Else
                    t.ReadOnly = True
                    Color_Texto(t, False)
                    ' Fields missing from the grid's data become read-only and trigger a warning.
                    ' Answering No appends "COLUMN-GRID" to Glo_Avisos with no separator, and
                    ' later InStr matches suppress the warning.
                    If InStr(Glo_Avisos, Campos_Grid(Num_Grid).Columns.Item(n).ColumnName & "-" & Grid(Num_Grid).Nombre) = 0 Then
                        If t.Visible Then
                            If MsgBox("AVISO IMPORTANTE: El campo " & Campos_Grid(Num_Grid).Columns.Item(n).ColumnName & " no puede editarse. Debe incluirlo en la lista " & Grid(Num_Grid).Nombre & vbCr & "¿Pinche en No para que no vuelva a avisar?", MsgBoxStyle.YesNo) = MsgBoxResult.No Then
                                Glo_Avisos = Glo_Avisos & Campos_Grid(Num_Grid).Columns.Item(n).ColumnName & "-" & Grid(Num_Grid).Nombre
                            End If
                        End If
                    End If
                End If
            Next n
            ' Aac runs here only when it contains COND-EDITA.
            Texto_Campos = Grid(Num_Grid).Aac
            If Texto_Campos <> "" Then
                If InStr(Texto_Campos, "COND-EDITA") > 0 Then Procesa_Acciones(Texto_Campos)
            End If
            ' Both guards are restored before the early exit so the insert branch below is not
            ' reached.
            Editando_NumGrid = -1
            Deshabilita_Cambio_Grid = False
            Exit Sub
        End If
        If Grid(Num_Grid).Ins <> "N" Then
            Inserta_Linea(Num_Grid)
        End If
    End Sub

    ''' <summary>
    ''' Sends the current screen's values to another screen by building Comm_Envio from the
    ''' pipe-separated Loc_Envio definition. It then hides, minimizes or closes this form and may
    ''' give focus to the target.
    ''' </summary>
    Private Sub Envia()
        Dim n, j As Short, t, Val As String, Encontrado As Boolean
        Dim Var As String
        Dim Arr() As String
        ' An empty definition, or one that is just "|Fic|", has nothing to send.
        If Loc_Envio = "" Or Loc_Envio = "|" & Fic & "|" Then
            Exit Sub 'Porque ya no vale la pena seguir.
        End If
        ' A touch-key press that is already opening a screen only clears both flags and stops.
        If Glo_PulsandoTeclaTACTEC And Glo_AbriendoPantaPorTeclaTACTEC Then
            Glo_PulsandoTeclaTACTEC = False
            Glo_AbriendoPantaPorTeclaTACTEC = False
            Exit Sub
        End If
        Enviando = True
        If (Es_Modi Or Es_Alta) Then
            ' When adding or editing, the record is saved first, and any save failure aborts the
            ' send.
            If Graba_Datos("") = False Then
                Enviando = False
                Exit Sub
            End If
        End If
        Arr = Get_Campos(Loc_Envio) 'So delimitador "|"
        'Comm_Envio va del 3º al último campos y llegan primero los campos
        Comm_Envio = Arr(1) & "|" & Arr(2) & "|1"
        ' Arr(1) and Arr(2) form the header followed by "|1". From index 4 on, elements come in
        ' pairs: Arr(j) is the target field name and Arr(j+1) is the source. With UBound 7 the
        ' pairs are (4,5) and (6,7); with UBound 6, Arr(6) is ignored.
        For j = 4 To UBound(Arr) - 1 Step 2
            t = Arr(j)
            Var = Arr(j + 1)
            ' Forms of type "X" append only values without target names. A source starting with
            ' FUN or (FUN is evaluated through Procesa_Funcion.
            If Fila_Frm(0).Item("TIPFRM") = "X" Then
                If Mid(Var, 1, 3) = "FUN" Or Mid(Var, 1, 4) = "(FUN" Then
                    Comm_Envio = Comm_Envio & "|" & Procesa_Funcion(Var)
                Else
                    Comm_Envio = Comm_Envio & "|" & Texto(Var).Text
                End If
            Else
                If Hay_Lista Then
                    ' A source that Nada reports as empty adds nothing to the message.
                    If Nada(Var, False) = False Then
                        Encontrado = False
                        ' A source belongs to the list when its name ends with Fic and is longer
                        ' than Lfic. With Fic "CLI" and Lfic 3, "NOMCLI" matches and "CLI" does
                        ' not.
                        If Len(Var) > Lfic Then
                            If Mid(Var, Len(Var) - Lfic + 1, Lfic) = Fic Then Encontrado = True
                        End If
                        If Encontrado Then 'SI SON CAMPOS DE LISTA
                            n = ListaDs.Tables(0).Columns.IndexOf(Var)
                            If n <> -1 Then
                                ' On a new record the value comes from the text box. Otherwise it
                                ' comes from the list's current row, or is empty when no row is
                                ' selected.
                                If Es_Alta Then
                                    Comm_Envio = Comm_Envio & "|" & t & "|" & Texto(Var).Text
                                Else
                                    If Lista.CurrentRowIndex = -1 Then
                                        Comm_Envio = Comm_Envio & "|" & t & "|"
                                    Else
                                        Comm_Envio = Comm_Envio & "|" & t & "|" & Lista.Item(Lista.CurrentRowIndex, n)
                                    End If
                                End If
                            Else
                                Comm_Envio = Comm_Envio & "|" & t & "|" '07/05/2010 Falta esta para crear el campo vacio
                            End If
                        Else
                            ' Sources containing @L- are translated through Traduce_Campos.
                            ' Otherwise a matching text box supplies the value, and failing that
                            ' the source is sent literally.
                            If InStr(Var, "@L-") > 0 Then ''11/12/2010 Pijadicas para poder enviar en lista y que le llegue en la Pantta remota un campo de la pantalla pasarra
                                Comm_Envio = Comm_Envio & Chr(Asc("|")) & t & Chr(Asc("|")) & Traduce_Campos(Var, False)
                            ElseIf Existe_Texto(Var) Then
                                Comm_Envio = Comm_Envio & Chr(Asc("|")) & t & Chr(Asc("|")) & Texto(Var).Text
                            Else
                                Comm_Envio = Comm_Envio & Chr(Asc("|")) & t & Chr(Asc("|")) & Var
                            End If
                        End If
                    End If
                Else
                    If Existe_Texto(Var) Then
                        Val = Texto(Var).Text
                    Else
                        Val = Traduce_Campos(Var, False)
                    End If
                    ' Only this path escapes "|" in values as "\|"; the list paths above append
                    ' values unescaped.
                    Comm_Envio = Comm_Envio & Chr(Asc("|")) & t & Chr(Asc("|")) & Replace(Val, "|", "\|")
                End If
            End If
        Next j
        Enviando = False
        ' Pending edits are cancelled after the message is built.
        If (Es_Modi Or Es_Alta) Then Cancelar()
        Last_Pantalla = Pantalla
        ' Screens listed in Pantallas_Ram with a valid IdPantalla stay alive, hidden or minimized
        ' depending on the two Empresa checks. Other screens are closed, and U-CAL is hidden
        ' first.
        If InStr(Pantallas_Ram, Pantalla) > 0 And IdPantalla <> -1 Then
            If Empresa("JALTEDOR") = False And Empresa("NORRALIN") = False Then
                Me.Visible = False
            Else
                Me.WindowState = System.Windows.Forms.FormWindowState.Minimized
            End If
        Else
            If Pantalla = "U-CAL" Then Me.Visible = False
            Close()
        End If
        ' With TECTAC set to "S", focus moves to the open form whose Nombre equals Arr(1), unless
        ' its Estado is "X" or "D".
        If Par("TECTAC") = "S" And Arr(1) <> "" Then ''25/04/2008 JUSTO PARA QUE PASE EL FOCUS AL TECLA-C
            For n = 1 To UBound(Forms)
                If Forms(n).Nombre = Arr(1) Then
                    If Forms(n).Estado <> "X" And Forms(n).Estado <> "D" Then Forms(n).Panta.Focus()
                End If
            Next
        End If
    End Sub

End Class
