' Runs a maintenance form's detail grids: it moves the current row, appends or cancels a new line,
' puts focus on its first editable field, saves the line, and sets the toolbar for add, modify and
' idle modes. Each routine works on one grid chosen by GridNum, across the parallel arrays Grid,
' GridDs, Campos_Grid, Grid_Insert and Grid_Modif. Inserta_Linea appends a row and sets
' Grid_Insert. Graba_Detalle then writes Campos_Grid(GridNum).Rows(0) in mode "A" or "M" and, once
' it is saved, clears the flags, while Cancela_Detalle removes the appended row instead. When
' Mueve_Detalle moves down from the last row, it reports through Genera_Insercion that the caller
' may start a new insertion.
Imports System.Drawing.Imaging
Imports System.Data.SqlClient
Imports Prinerex.Comun_Publico
Imports Microsoft
Imports MimeKit
Imports MailKit
Imports MailKit.Security
Imports MailKit.Net.Smtp
Imports System.Web
Imports System.Net.Mime
Imports System.Management

Partial Public Class FR_MANT
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Steps one row down and never past the end: on the last row it only re-selects that row and
    ''' reports. With an empty table, CurrentRowIndex -1 equals Rows.Count - 1 = -1, so that case
    ''' takes the last-row branch and shows "No hay líneas".
    ''' </summary>
    Private Sub MoveNext_Detalle(ByVal GridNum As Short, ByVal Enfoca As Boolean)
        ' Tables.Count is used as a Boolean: any nonzero count runs the body, and a DataSet with
        ' no table does nothing.
        If GridDs(GridNum).Tables.Count Then
            If Grid(GridNum).CurrentRowIndex = GridDs(GridNum).Tables(0).Rows.Count - 1 Then
                If Grid(GridNum).CurrentRowIndex <> -1 Then Grid(GridNum).Select(Grid(GridNum).CurrentRowIndex)
                Normal_Msg2()
                If Grid(GridNum).Visible Then
                    If GridDs(GridNum).Tables(0).Rows.Count = 0 Then
                        Msg2.Text = "### " & Grid(GridNum).Nombre & " ### No hay líneas"
                    Else
                        Msg2.Text = "Última línea ### " & Grid(GridNum).Nombre & " ### " & (Grid(GridNum).CurrentRowIndex + 1) & " de " & GridDs(GridNum).Tables(0).Rows.Count
                    End If
                End If
            Else
                ' A message marked "<< AVISO >>" is not cleared here, but the counter below still
                ' replaces it whenever the row moves.
                If InStr(Msg2.Text, "<< AVISO >>") = 0 Then
                    Normal_Msg2()
                    Msg2.Text = ""
                End If
                ' With no current row (-1) the position stays unchanged.
                If Grid(GridNum).CurrentRowIndex <> -1 Then
                    Grid(GridNum).UnSelect(Grid(GridNum).CurrentRowIndex)
                    Grid(GridNum).CurrentRowIndex += 1
                    ' The counter is one-based: moving from index 1 to 2 in a 5-row table gives
                    ' "Línea 3 de 5".
                    Msg2.Text = "### " & Grid(GridNum).Nombre & " ### Línea " & (Grid(GridNum).CurrentRowIndex + 1) & " de " & GridDs(GridNum).Tables(0).Rows.Count
                End If
            End If
            If Enfoca Then
                ' Focus goes to the text named "LISCTR_" plus the grid's name, as in every move
                ' routine here.
                Texto("LISCTR_" & Grid(GridNum).Nombre).Focus()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Unselects the current row, jumps to row 0 and calls Registro_Grid for it; an empty table
    ''' leaves the index as it was and only the message is updated.
    ''' </summary>
    Private Sub MoveFirst_Detalle(ByVal GridNum As Short, ByVal Enfoca As Boolean)
        If GridDs(GridNum).Tables.Count Then
            If Grid(GridNum).CurrentRowIndex <> -1 Then Grid(GridNum).UnSelect(Grid(GridNum).CurrentRowIndex)
            If GridDs(GridNum).Tables(0).Rows.Count > 0 Then
                Grid(GridNum).CurrentRowIndex = 0
                Grid(GridNum).Select(Grid(GridNum).CurrentRowIndex)
                Registro_Grid(GridNum)
            End If
            Normal_Msg2()
            If Grid(GridNum).Visible Then
                Msg2.Text = "Primera línea ### " & Grid(GridNum).Nombre & " ### " & (Grid(GridNum).CurrentRowIndex + 1) & " de " & GridDs(GridNum).Tables(0).Rows.Count
            End If
            If Enfoca Then
                Texto("LISCTR_" & Grid(GridNum).Nombre).Focus()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same steps as MoveFirst_Detalle toward the last row, index Rows.Count - 1 (4 for a 5-row
    ''' table), but without a Registro_Grid call.
    ''' </summary>
    Private Sub MoveLast_Detalle(ByVal GridNum As Short, ByVal Enfoca As Boolean)
        If GridDs(GridNum).Tables.Count Then
            If Grid(GridNum).CurrentRowIndex <> -1 Then Grid(GridNum).UnSelect(Grid(GridNum).CurrentRowIndex)
            If GridDs(GridNum).Tables(0).Rows.Count > 0 Then
                Grid(GridNum).CurrentRowIndex = GridDs(GridNum).Tables(0).Rows.Count - 1
                Grid(GridNum).Select(Grid(GridNum).CurrentRowIndex)
            End If
            Normal_Msg2()
            If Grid(GridNum).Visible Then
                If GridDs(GridNum).Tables(0).Rows.Count = 0 Then
                    Msg2.Text = "### " & Grid(GridNum).Nombre & " ### No hay líneas"
                Else
                    Msg2.Text = "Última línea ### " & Grid(GridNum).Nombre & " ### " & (Grid(GridNum).CurrentRowIndex + 1) & " de " & GridDs(GridNum).Tables(0).Rows.Count
                End If
            End If
            If Enfoca Then
                Texto("LISCTR_" & Grid(GridNum).Nombre).Focus()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Starts a new detail line: after a chain of guards it sets the insert flags, appends a blank
    ''' row and focuses the first editable field; Graba_Detalle or Cancela_Detalle later ends the
    ''' insertion.
    ''' </summary>
    Private Sub Inserta_Linea(ByVal GridNum As Short)
        ' Listas_Ordenadas is a comma-separated list; a grid whose name appears there followed by
        ' a comma is reloaded through Actualiza_Grid before any guard runs.
        If InStr(Listas_Ordenadas, Grid(GridNum).Nombre & ",") > 0 Then Actualiza_Grid(GridNum, True, "", True)
        If Grid(GridNum).Enabled = False Or Permite_Insertar_Linea = False Then Exit Sub
        ' On a form of type "M", lines can be added only while adding or modifying the record.
        If Cadena(Fila_Frm(0)("TIPFRM")) = "M" And Es_Alta = False And Es_Modi = False Then Exit Sub
        ' Ins values "N", "O" and "X" forbid insertion: the grid's Acc actions run and a message
        ' is shown instead of a row being added.
        If Grid(GridNum).Ins = "N" Or Grid(GridNum).Ins = "O" Or Grid(GridNum).Ins = "X" Then
            Texto("LISCTR_" & Grid(GridNum).Nombre).Focus()
            Dim AccCan As String
            AccCan = Grid(GridNum).Acc
            If AccCan <> "" Then Procesa_Acciones(AccCan)
            Msg2.Text = "No está permitido insertar líneas en " & Grid(GridNum).Nombre
            Texto("LISCTR_" & Grid(GridNum).Nombre).Focus()
            Exit Sub
        End If
        ' When the form has a HER-GRA button, a disabled one blocks insertion; forms without it
        ' skip this check.
        If Existe_Boton("HER-GRA") Then
            If Boton("HER-GRA").Enabled = False Then Exit Sub
        End If

        ' Creando_Nueva_linea stays True while the row is being built and is cleared at the end of
        ' the normal path.
        Creando_Nueva_linea = True
        Dim AccNOut As String
        Grid_Insert(GridNum) = True
        Nueva_Linea = True
        ' Called with (True, False) here; after a save Graba_Detalle calls it with (False, True).
        Campos_Grid_Disable(GridNum, True, False)
        Textos_Lista_Defecto(GridNum)
        If Not GridDs(GridNum) Is Nothing Then

            If GridDs(GridNum).Tables.Count = 0 Then
                MsgBox("AVISO: Lista " & Grid(GridNum).Nombre & ". Definición incorrecta de datos. No puede insertar línea", MsgBoxStyle.SystemModal)
                Exit Sub
            End If

            ' The new row is always appended last. Cancela_Detalle relies on this when it removes
            ' the last row.
            ' Con Mono, una rejilla enlazada a una tabla vacía se queda en la fila 0 tras añadirle la
            ' primera: esa se añade con la rejilla desenlazada y, enlazada de nuevo como en Actualiza_Grid,
            ' ya es la actual.
            Dim Primera As Boolean = GridDs(GridNum).Tables(0).Rows.Count = 0
            If Primera Then Grid(GridNum).SetDataBinding(Nothing, Nothing)
            GridDs(GridNum).Tables(0).Rows.Add(GridDs(GridNum).Tables(0).NewRow)
            ' The blank row just added is the last one, and Version7.QuitarNulos is applied to it
            ' before the grid is refreshed.
            Version7.QuitarNulos(GridDs(GridNum).Tables(0).Rows(GridDs(GridNum).Tables(0).Rows.Count - 1), True, False, "")
            If Primera Then Grid(GridNum).SetDataBinding(GridDs(GridNum), "Table")

            Grid(GridNum).Refresh()
            ' For a first row the rebinding already makes it current, so the index is set only
            ' when rows existed before: with 3 rows, the new one is index 3.
            If Not Primera Then Grid(GridNum).CurrentRowIndex = GridDs(GridNum).Tables(0).Rows.Count - 1
            ' The grid has a line now: the status line no longer says it has none.
            If Primera AndAlso InStr(Msg2.Text, "No hay líneas") > 0 Then Msg2.Text = ""
            Activa_Primer_Campo_Grid(GridNum)
            ' Aan actions run once the row is in place; if one sets Cancela_Accion, the flag is
            ' reset and the routine returns at once.
            AccNOut = Grid(GridNum).Aan
            If AccNOut <> "" Then
                Procesa_Acciones(AccNOut)
                If Cancela_Accion Then
                    Cancela_Accion = False
                    Exit Sub
                End If
            End If
            Permite_ActivaTab_Teclado = False
            Creando_Nueva_linea = False
        End If
    End Sub

    ''' <summary>
    ''' Chooses where the cursor goes on a new line, in this order: the grid's Foa field, then the
    ''' last key field, then the first visible editable column of Campos_Grid.
    ''' Activando_Primer_Campo_Grid is True for the whole call.
    ''' </summary>
    Private Sub Activa_Primer_Campo_Grid(ByVal GridNum As Short)
        Activando_Primer_Campo_Grid = True
        Dim i As Short, Campo As String

        Campo = Grid(GridNum).Foa
        ' AndAlso tests for an empty Foa first, so ITxt is never looked up with an empty name.
        If Campo <> "" AndAlso MTxt(ITxt(Campo)).Visible AndAlso MTxt(ITxt(Campo)).ReadOnly = False Then
            ' With Deshabilita_Edicion set around the focus, the Foa field gets focus and
            ' highlight, and the routine ends without trying the other fields.
            Deshabilita_Edicion = True
            MTxt(ITxt(Campo)).Focus()
            Color_Texto(MTxt(ITxt(Campo)), True)
            Deshabilita_Edicion = False
            Activando_Primer_Campo_Grid = False
            Exit Sub
        End If

        ' Focus on the last key field is not final: the loop below moves it again whenever any
        ' column is visible and editable.
        Campo = Ultimo_Campo_Clave_Grid(GridNum)
        If Campo <> "" AndAlso MTxt(ITxt(Campo)).Visible AndAlso MTxt(ITxt(Campo)).ReadOnly = False Then
            MTxt(ITxt(Campo)).Focus()
        End If

        For i = 0 To Campos_Grid(GridNum).Columns.Count - 1
            ' Columns are checked in table order, so the first qualifying one wins; And evaluates
            ' both sides.
            If MTxt(ITxt(Campos_Grid(GridNum).Columns(i).ColumnName)).Visible And MTxt(ITxt(Campos_Grid(GridNum).Columns(i).ColumnName)).ReadOnly = False Then
                MTxt(ITxt(Campos_Grid(GridNum).Columns(i).ColumnName)).Focus()
                Exit For
            End If
        Next i
        Activando_Primer_Campo_Grid = False
    End Sub

    ''' <summary>
    ''' Returns the grid's last editable field by scanning Campos_Grid's columns from the end:
    ''' columns A, B and C with C read-only give "B". The first hit is stored in Grid(GridNum).Ult,
    ''' and later calls return it without scanning again; with no editable column the result is ""
    ''' and nothing is stored.
    ''' </summary>
    Private Function Ultimo_Campo_Grid(ByVal GridNum As Short) As String
        Dim i As Short
        If Grid(GridNum).Ult <> "" Then
            Ultimo_Campo_Grid = Grid(GridNum).Ult
            Exit Function
        End If
        For i = Campos_Grid(GridNum).Columns.Count - 1 To 0 Step -1
            If MTxt(ITxt(Campos_Grid(GridNum).Columns(i).ColumnName)).ReadOnly = False Then
                Grid(GridNum).Ult = Campos_Grid(GridNum).Columns(i).ColumnName
                Ultimo_Campo_Grid = Grid(GridNum).Ult
                Exit Function
            End If
        Next i
        Ultimo_Campo_Grid = ""
    End Function

    ''' <summary>
    ''' Saves the detail line held in Campos_Grid(GridNum).Rows(0) and returns True when it counts
    ''' as written. HazAag controls the Aag actions before the save, and HazAcciones controls the
    ''' Acm and Aac actions after it. A grid with Ins "X" writes nothing but still runs the
    ''' after-save steps.
    ''' </summary>
    Private Function Graba_Detalle(ByVal GridNum As Short, Optional ByVal HazAcciones As Boolean = True, Optional ByVal HazAag As Boolean = True) As Boolean
        Dim Error_Grabando As Boolean
        Dim CondicionTabla As String, Errorr As Boolean
        Dim AccMod As String, Haz_Susti As Boolean, Sin_Codigo As Boolean
        Dim AccNOut As String, Condiciones() As String, Valores As String
        Dim cambiado As Boolean = False
        CondicionTabla = ""
        ReDim Condiciones(0)
        Dim dss As Object = Nothing

        If Grid(GridNum).Ins <> "X" Then
            Condicion_Grid(GridNum, True, Errorr, CondicionTabla, Condiciones)
            ' Grid_Insert decides the write mode: "A" for a line being added, "M" for one being
            ' edited; Nueva_Linea follows it.
            If Grid_Insert(GridNum) Then
                Valores = "A"
                Nueva_Linea = True
            Else
                Valores = "M"
                Nueva_Linea = False
            End If
            If HazAag Then
                AccNOut = Grid(GridNum).Aag
                If AccNOut <> "" Then
                    Procesa_Acciones(AccNOut)
                    ' A cancelled Aag action stops the save before anything is written: the stop
                    ' is logged, Cancela_Accion is reset, and False is returned with the insert
                    ' and modify flags untouched.
                    If Cancela_Accion Then
                        Depura("##### AVISO: Cancelando la grabación del detalle " & Grid(GridNum).Nombre & " " & Clave_Txt_Grid_Textos(GridNum) & " no se grabará la línea ##### ", False)
                        Depura("#####        No ha grabado por esto ----> " & AccNOut, False)
                        Cancela_Accion = False
                        Graba_Detalle = cambiado
                        Exit Function
                    End If
                End If
            End If

            ' Llena_Campos_Detalle is called before Campos_Grid(GridNum).Rows(0) is read or
            ' written below.
            Llena_Campos_Detalle(GridNum)

            ' Cancela_Gr is consumed here: it is recorded in Ha_Sido_Cancela_Gr, cleared, and the
            ' line is counted as changed without being written.
            If Cancela_Gr Then
                Ha_Sido_Cancela_Gr = True
                Cancela_Gr = False
                cambiado = True
            Else
                ' A grid with no table name is treated as saved.
                If Grid(GridNum).Fic = "" Then
                    Error_Grabando = True
                Else
                    ' On the U-CFG screen, Comun_Publico.Haz_Susti_Tablas is switched off for this
                    ' save and restored from Haz_Susti after it.
                    If Pantalla = "U-CFG" Then
                        Haz_Susti = Comun_Publico.Haz_Susti_Tablas
                        Comun_Publico.Haz_Susti_Tablas = False
                    End If
                    ' For one configured company only, new lines in eight table codes whose grid
                    ' has the COD, TOT, CAN, PRE and KOU columns get their units and total set
                    ' before writing.
                    If Comun_Publico.Empresa("MELLENIA") Then
                        ' Si nos hemos cambiado alguna unidad de NULL a 1 y el Total=0, ponemos la línea en no imprimibles. Es por el tema de los cambios
                        ' de código que sólo deben ser impresos pero no calculados ni incorporados a Albaranes y Facturas.
                        If Grid_Insert(GridNum) AndAlso (Grid(GridNum).Fic = "DFC" Or Grid(GridNum).Fic = "DAC" Or Grid(GridNum).Fic = "DPC" Or Grid(GridNum).Fic = "DRC" Or Grid(GridNum).Fic = "DFP" Or Grid(GridNum).Fic = "DAP" Or Grid(GridNum).Fic = "DPP" Or Grid(GridNum).Fic = "DRP") Then
                            If (Grid_Modif(GridNum) OrElse Grid_Insert(GridNum)) AndAlso Not Campos_Grid(GridNum).Columns.IndexOf("COD" & Grid(GridNum).Fic) = -1 And Not Campos_Grid(GridNum).Columns.IndexOf("TOT" & Grid(GridNum).Fic) = -1 And Not Campos_Grid(GridNum).Columns.IndexOf("CAN" & Grid(GridNum).Fic) = -1 And Not Campos_Grid(GridNum).Columns.IndexOf("PRE" & Grid(GridNum).Fic) = -1 And Not Campos_Grid(GridNum).Columns.IndexOf("KOU" & Grid(GridNum).Fic) = -1 Then
                                If Nada(Campos_Grid(GridNum).Rows(0).Item("COD" & Grid(GridNum).Fic), False) = False Then
                                    ' KOU becomes "U" when the total is 0 and KOU is empty; this
                                    ' uses TOT as it stands before the recalculation below.
                                    If CDbl(Valor(Campos_Grid(GridNum).Rows(0).Item("TOT" & Grid(GridNum).Fic))) = 0 And Nada(Campos_Grid(GridNum).Rows(0).Item("COD" & Grid(GridNum).Fic), False) = False Then
                                        If Nada(Campos_Grid(GridNum).Rows(0).Item("KOU" & Grid(GridNum).Fic), False) Then
                                            Campos_Grid(GridNum).Rows(0).Item("KOU" & Grid(GridNum).Fic) = "U"
                                        End If
                                    End If
                                    ' Empty units take the quantity, or 1 if that is 0 too: CAN 3
                                    ' gives UNI 3, and CAN 0 gives UNI 1.
                                    If Valor(Campos_Grid(GridNum).Rows(0).Item("UNI" & Grid(GridNum).Fic)) = 0 And Nada(Campos_Grid(GridNum).Rows(0).Item("COD" & Grid(GridNum).Fic), False) = False Then
                                        Campos_Grid(GridNum).Rows(0).Item("UNI" & Grid(GridNum).Fic) = Campos_Grid(GridNum).Rows(0).Item("CAN" & Grid(GridNum).Fic)
                                        If Valor(Campos_Grid(GridNum).Rows(0).Item("UNI" & Grid(GridNum).Fic)) = 0 Then Campos_Grid(GridNum).Rows(0).Item("UNI" & Grid(GridNum).Fic) = 1
                                    End If
                                    ' The total is recomputed with Total_Linea from the adjusted
                                    ' row.
                                    Campos_Grid(GridNum).Rows(0).Item("TOT" & Grid(GridNum).Fic) = Total_Linea(Campos_Grid(GridNum).Rows(0), Grid(GridNum).Fic, 2)
                                Else
                                    ' A new line without a code is not written, and Error_Grabando
                                    ' stays False, so it takes the failed-save path below.
                                    Sin_Codigo = True
                                End If
                            End If
                        End If
                    End If
                    If Not Sin_Codigo Then
                        ' A new document's lines need their header: it is written before its first line when its
                        ' fields pass Grabar's checks, and from then on the save only updates it, as in a later
                        ' phase of HER-GRA. A header not written keeps the line from being written, with
                        ' Grabar's message.
                        If Es_Alta AndAlso Fas_Bot(IBot("HER-GRA")) = 1 AndAlso Campos_Ok(True) Then
                            Llena_Campos()
                            Graba(Fic, Campos.Rows(0), "A", Cnn, Error_Grabando, "", "", Fic_Logicos, "", "")
                            If Error_Grabando Then
                                ' Phase 2 marks the header as written: later lines skip this
                                ' block, and the line write just below runs.
                                Fas_Bot(IBot("HER-GRA")) = 2
                                ' Once written its key no longer changes: the texts of the table's key are locked.
                                For Each Clave As DataColumn In Clv.Tables(Fic).Columns
                                    If Existe_Texto(Clave.ColumnName) Then Texto(Clave.ColumnName).ReadOnly = True : Color_Texto(Texto(Clave.ColumnName), False)
                                Next
                            Else
                                Resalta_Msg2()
                                Msg2.Text = "<< AVISO >> *** " & Fi1Frm & " " & Clave_Txt_Textos() & " no se pudo grabar ***"
                            End If
                        End If
                        ' The line is written when the record is not new, or when its header has
                        ' reached phase 2 or later.
                        If Not Es_Alta OrElse Fas_Bot(IBot("HER-GRA")) > 1 Then Graba(Grid(GridNum).Fic, Campos_Grid(GridNum).Rows(0), Valores, Cnn, Error_Grabando, dss, "", Fic_Logicos, "", "")
                    End If
                    If Pantalla = "U-CFG" Then
                        Comun_Publico.Haz_Susti_Tablas = Haz_Susti
                    End If
                End If
                ' cambiado takes the result Graba left in Error_Grabando.
                cambiado = Error_Grabando
            End If
            ' Only a modification clears Nueva_Linea here; a new line keeps it set.
            If Valores <> "A" Then Nueva_Linea = False
            Modificando_Linea = False

            ' Graba sets Error_Grabando True when the line was saved. On a failed save the function
            ' returns here with False, and the caller cancels the line; a saved line or an "X" grid
            ' goes on to clear the flags and run the Acm/Aac actions below.
            If Error_Grabando = False Then
                ' For an unsaved insert, Existe_Clave_Grid checks whether the key is already in
                ' the grid and says so in Msg2; for an unsaved modification, Edita_linea runs and
                ' Grid_Modif is cleared.
                If Grid_Insert(GridNum) Then
                    If Existe_Clave_Grid(GridNum) Then
                        Resalta_Msg2()
                        Msg2.Text = "*** Línea " & Clave_Txt_Grid_Textos(GridNum) & " ya existente ***"
                    End If
                ElseIf Grid_Modif(GridNum) Then
                    Edita_linea(GridNum)
                    Grid_Modif(GridNum) = False
                End If
                ' SendKeys.Send queues a Right then a Left key for the focused control.
                SendKeys.Send("{RIGHT}")
                SendKeys.Send("{LEFT}")
                Graba_Detalle = cambiado
                Exit Function
            End If

        Else
            ' "X" grids skip writing and are treated as changed.
            cambiado = True
        End If

        ' The paths that reach here are an "X" grid or a line that Graba reported written, both
        ' with cambiado True.
        If cambiado Then
            Quita_Campos_Modi_Deta(GridNum)
            Copia_Txt_Detalle(GridNum)
        End If

        If HazAcciones Then
            AccMod = Grid(GridNum).Acm
            If AccMod <> "" Then
                Procesa_Acciones(AccMod)
                ' And binds tighter than Or, so ACTLIN-DCT and ACTLIN-DPT always lead to the
                ' ACTLIN functions, while any other "ACTLIN-" entry does so only when SqlServer is
                ' False.
                If InStr(AccMod, "ACTLIN-DCT") > 0 Or InStr(AccMod, "ACTLIN-DPT") > 0 Or InStr(AccMod, "ACTLIN-") > 0 And SqlServer = False Then
                    ' If dss is still Nothing after Graba, a DataSet holding an empty copy of
                    ' Campos_Grid's schema is used instead, since DataTable.Clone copies no rows.
                    If IsNothing(dss) Then
                        dss = New DataSet
                        dss.Tables.Add(Campos_Grid(GridNum).Clone)
                    End If
                    If dss.Tables.count > 0 Then
                        Procesa_Funciones_ActLin(AccMod, dss.Tables(0), Campos_Grid(GridNum), GridNum)
                    End If
                End If
            End If
        End If

        If HazAcciones Then
            ' Aac actions run after the Acm ones.
            AccMod = Grid(GridNum).Aac
            If AccMod <> "" Then
                Procesa_Acciones(AccMod)
            End If
        End If

        ' Reached only after a save or for an "X" grid: the insert and modify flags are cleared,
        ' and the fields are reset with Campos_Grid_Disable(False, True).
        Grid_Modif(GridNum) = False
        Grid_Insert(GridNum) = False
        Estaba_En_Campo_Grid = False
        Campos_Grid_Disable(GridNum, False, True)
        dss = Nothing
        Graba_Detalle = cambiado
    End Function

    ''' <summary>
    ''' Drops the line in progress. Only a new line is removed; an edited one just loses its
    ''' Grid_Modif flag and its modified-field marks and keeps its row. Wopcion "NO-EDITA" skips
    ''' Edita_linea, and "GRIDTEXT_KEYDOWN" starts a fresh insertion when the grid ends up empty.
    ''' </summary>
    Private Sub Cancela_Detalle(ByVal GridNum As Short, Optional ByVal Wopcion As String = "")
        Dim NlineasViejo As Short
        If GridDs(GridNum).Tables.Count = 0 Then Exit Sub

        ' Cancelando_Detalle is True for the whole cancel.
        Cancelando_Detalle = True
        ' The row count before removal decides what follows: a count of 1 means the grid is empty
        ' afterwards.
        NlineasViejo = GridDs(GridNum).Tables(0).Rows.Count
        Grid_Modif(GridNum) = False
        Quita_Campos_Modi_Deta(GridNum)

        If Grid_Insert(GridNum) = True Then
            Grid_Insert(GridNum) = False
            Nueva_Linea = False
            If GridDs(GridNum).Tables(0).Rows.Count > 0 Then
                ' Con Mono la rejilla falla si la fila que se quita es la actual: antes se pasa a la anterior,
                ' y sin filas no se elige ninguna.
                If GridDs(GridNum).Tables(0).Rows.Count > 1 Then Grid(GridNum).CurrentRowIndex = GridDs(GridNum).Tables(0).Rows.Count - 2
                ' Removes the last row, the one Inserta_Linea appended: with 4 rows the current
                ' index first moves to 2, then row 3 is removed.
                GridDs(GridNum).Tables(0).Rows.RemoveAt(GridDs(GridNum).Tables(0).Rows.Count - 1)
                Grid(GridNum).Refresh()
                ' With rows left, the last one becomes current.
                If GridDs(GridNum).Tables(0).Rows.Count > 0 Then Grid(GridNum).CurrentRowIndex = GridDs(GridNum).Tables(0).Rows.Count - 1
            End If
            ' NlineasViejo 3 leaves 2 rows, and Edita_linea runs for the current last row unless
            ' Wopcion is "NO-EDITA"; NlineasViejo 1 leaves none, and the else branch empties the
            ' fields.
            If NlineasViejo > 1 Then
                If Wopcion <> "NO-EDITA" Then Edita_linea(GridNum)
                Texto("LISCTR_" & Grid(GridNum).Nombre).Focus()
                If Grid(GridNum).CurrentRowIndex <> -1 Then Grid(GridNum).Select(Grid(GridNum).CurrentRowIndex)
            Else
                Campos_Grid_Disable(GridNum, False, False)
                Vacia_linea(GridNum)
                If Wopcion = "GRIDTEXT_KEYDOWN" Then
                    Texto("LISCTR_" & Grid(GridNum).Nombre).Focus()
                    ' Inserta_Linea applies its own guards, so a fresh row is added only if they
                    ' all pass.
                    Inserta_Linea(GridNum)
                End If
            End If
        End If

        Cancelando_Detalle = False
    End Sub


    ''' <summary>
    ''' Moves one row up (Direcc -1) or down (1) in a grid; any other value moves nothing. A new
    ''' line in progress must pass Linea_ok first; otherwise it is cancelled and the routine returns
    ''' without moving, leaving Genera_Insercion as the caller passed it.
    ''' </summary>
    Private Sub Mueve_Detalle(ByVal GridNum As Short, ByVal Direcc As Short, ByRef Genera_Insercion As Boolean)
        'Genera_Insercion: True -> Genera Inserción de nueva línea en el Grid tras el Movimiento siguiente

        If Grid_Insert(GridNum) Then
            'Si el GR está en modo Inserción val que la línea está OK
            If Not Linea_ok(GridNum) Then
                Cancela_Detalle(GridNum, "")
                Exit Sub
            End If
        End If

        ' From here, Genera_Insercion becomes True only when moving down from the last row.
        Genera_Insercion = False

        If Direcc = -1 Then 'flecha arriba
            ' At row 0 nothing moves and "Primera línea" is shown; with no current row, no message
            ' is shown.
            If Grid(GridNum).CurrentRowIndex > 0 Then
                If Grid(GridNum).CurrentRowIndex <> -1 Then Grid(GridNum).UnSelect(Grid(GridNum).CurrentRowIndex)
                Grid(GridNum).CurrentRowIndex -= 1
                Grid(GridNum).Select(Grid(GridNum).CurrentRowIndex)
            Else
                Normal_Msg2()
                If Grid(GridNum).Visible Then
                    If Grid(GridNum).CurrentRowIndex <> -1 Then
                        Msg2.Text = "Primera línea ### " & Grid(GridNum).Nombre & " ### " & (Grid(GridNum).CurrentRowIndex + 1) & " de " & GridDs(GridNum).Tables(0).Rows.Count
                    End If
                End If
            End If
        Else
            If Direcc = 1 Then 'flecha abajo
                ' A grid with no table does nothing on a down move.
                If GridDs(GridNum).Tables.Count > 0 Then
                    If Grid(GridNum).CurrentRowIndex < GridDs(GridNum).Tables(0).Rows.Count - 1 Then
                        If Grid(GridNum).CurrentRowIndex <> -1 Then Grid(GridNum).UnSelect(Grid(GridNum).CurrentRowIndex)
                        Grid(GridNum).CurrentRowIndex += 1
                        Grid(GridNum).Select(Grid(GridNum).CurrentRowIndex)
                    Else
                        Normal_Msg2()
                        If Grid(GridNum).Visible Then
                            If GridDs(GridNum).Tables(0).Rows.Count = 0 Then
                                Msg2.Text = "### " & Grid(GridNum).Nombre & " ### No hay líneas"
                            Else
                                Msg2.Text = "Última línea ### " & Grid(GridNum).Nombre & " ### " & (Grid(GridNum).CurrentRowIndex + 1) & " de " & GridDs(GridNum).Tables(0).Rows.Count
                            End If
                        End If
                        ' Example: with 3 rows and current index 2, nothing moves, "Última línea
                        ' ... 3 de 3" is shown, and Genera_Insercion becomes True. An empty table
                        ' also ends up here.
                        Genera_Insercion = True
                    End If
                End If
            End If
        End If
    End Sub


    ''' <summary>
    ''' Sets the toolbar for adding a record: Cambia_Estado_Pantalla gets "M", and save, cancel and
    ''' send are enabled unless their button's Act is "N". Navigation, search, add, delete, modify
    ''' and print controls are disabled.
    ''' </summary>
    Private Sub Tb_Altas()
        Titulo_Pantalla("Altas")
        Lista.Enabled = False
        LisCtr_Enable(False)

        Controls(Ind_Ace).Enabled = False
        If Boton("HER-GRA").Act <> "N" Then Controls(Ind_Gra).Enabled = True
        Cambia_Estado_Pantalla(IdPantalla, "M")
        If Boton("HER-CAN").Act <> "N" Then Controls(Ind_Can).Enabled = True
        Controls(Ind_Bus).Enabled = False
        Controls(Ind_Pri).Enabled = False
        Controls(Ind_Ant).Enabled = False
        Controls(Ind_Sig).Enabled = False
        Controls(Ind_Ult).Enabled = False
        Controls(Ind_Alt).Enabled = False
        Controls(Ind_Baj).Enabled = False
        Controls(Ind_Mod).Enabled = False

        If Boton("HER-ENV").Act <> "N" Then Controls(Ind_Env).Enabled = True
        ' This runs after the Act check, so a form that is not Enviable always leaves HER-ENV
        ' disabled.
        If Not Enviable Then Boton("HER-ENV").Enabled = False

        Controls(Ind_Imp).Enabled = False
        Controls(Ind_Im1).Enabled = False
        Controls(Ind_Im2).Enabled = False
    End Sub

    ''' <summary>
    ''' Same toolbar as Tb_Altas under the "Modificar" title, except that a cancel button with Act
    ''' "M" is disabled in this mode.
    ''' </summary>
    Private Sub Tb_Modifica()
        Titulo_Pantalla("Modificar")
        Lista.Enabled = False
        LisCtr_Enable(False)

        Controls(Ind_Ace).Enabled = False
        If Boton("HER-GRA").Act <> "N" Then Controls(Ind_Gra).Enabled = True
        Call Cambia_Estado_Pantalla(IdPantalla, "M")
        If Boton("HER-CAN").Act <> "N" Then
            If Boton("HER-CAN").Act = "M" Then
                Controls(Ind_Can).Enabled = False
            Else
                Controls(Ind_Can).Enabled = True
            End If

        End If
        Controls(Ind_Bus).Enabled = False
        Controls(Ind_Pri).Enabled = False
        Controls(Ind_Ant).Enabled = False
        Controls(Ind_Sig).Enabled = False
        Controls(Ind_Ult).Enabled = False
        Controls(Ind_Alt).Enabled = False
        Controls(Ind_Baj).Enabled = False
        Controls(Ind_Mod).Enabled = False

        If Boton("HER-ENV").Act <> "N" Then Controls(Ind_Env).Enabled = True
        If Not Enviable Then Boton("HER-ENV").Enabled = False

        Controls(Ind_Imp).Enabled = False
        Controls(Ind_Im1).Enabled = False
        Controls(Ind_Im2).Enabled = False
    End Sub

    ''' <summary>
    ''' Idle toolbar: Cambia_Estado_Pantalla gets "-", and save, cancel and send are disabled.
    ''' Search and add follow their Act, and the three print controls are always enabled.
    ''' </summary>
    Private Sub Tb_Normal()
        Titulo_Pantalla("")
        Lista.Enabled = False
        LisCtr_Enable(False)

        Controls(Ind_Ace).Enabled = False
        Controls(Ind_Gra).Enabled = False
        Call Cambia_Estado_Pantalla(IdPantalla, "-")
        Controls(Ind_Can).Enabled = False
        If Boton("HER-BUS").Act <> "N" Then Controls(Ind_Bus).Enabled = True
        Controls(Ind_Pri).Enabled = False
        Controls(Ind_Ant).Enabled = False
        Controls(Ind_Sig).Enabled = False
        Controls(Ind_Ult).Enabled = False
        ' HER-ALT is optional on a form, so its Act is read only after Existe_Boton finds it.
        If Existe_Boton("HER-ALT") Then If Boton("HER-ALT").Act <> "N" Then Controls(Ind_Alt).Enabled = True
        Controls(Ind_Baj).Enabled = False
        Controls(Ind_Mod).Enabled = False

        Controls(Ind_Env).Enabled = False
        Controls(Ind_Imp).Enabled = True
        Controls(Ind_Im1).Enabled = True
        Controls(Ind_Im2).Enabled = True
    End Sub

End Class
