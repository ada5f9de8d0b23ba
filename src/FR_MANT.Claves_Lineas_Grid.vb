' Part of the FR_MANT form that switches its toolbar between selection and consultation states,
' decides which header and detail-line text boxes are editable, and moves detail-line values
' between the text boxes, the Campos_Grid tables, the grids and their GridDs datasets. Detail
' lines are keyed by the Unique columns of Campos_Grid(n). The key and filter builders read key
' values from the text boxes or from the current Grid or Lista row, depending on the mode.
' Grid(n).Sel lists the grid's fields in grid column order, so its entry x maps to grid column x -
' 1. Linea_ok validates a line's boxes before Act_Des_Lis saves it with Graba_Detalle or drops it
' with Cancela_Detalle, and Copia_Txt_Detalle writes box values back into the current grid row.
Partial Public Class FR_MANT
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Puts the form into selection mode and does nothing when Hay_Lista is false. Lista and its
    ''' controls are locked. Only Ind_Ace and Ind_Can can stay usable, each unless its HER- entry
    ''' has Act "N". Ind_Gra, Ind_Bus, the Ind_Imp/Im1/Im2 controls, Ind_Pri/Ant/Sig/Ult and
    ''' Ind_Alt/Baj/Mod/Env are all disabled.
    ''' </summary>
    Private Sub Tb_Selecc()
        If Not Hay_Lista Then Exit Sub
        Call Titulo_Pantalla("Seleccionar")
        Lista.Enabled = False
        Me.LisCtr_Enable(False)

        If Me.Boton("HER-ACE").Act <> "N" Then
            Me.Controls(Me.Ind_Ace).Enabled = True
        End If

        Me.Controls(Me.Ind_Gra).Enabled = False
        Call Version7.Cambia_Estado_Pantalla(IdPantalla, "-")

        If Me.Boton("HER-CAN").Act <> "N" Then
            Me.Controls(Me.Ind_Can).Enabled = True
        End If

        Me.Controls(Me.Ind_Bus).Enabled = False
        Me.Controls(Me.Ind_Imp).Enabled = False
        Me.Controls(Me.Ind_Im1).Enabled = False
        Me.Controls(Me.Ind_Im2).Enabled = False
        Me.Controls(Me.Ind_Pri).Enabled = False
        Me.Controls(Me.Ind_Ant).Enabled = False
        Me.Controls(Me.Ind_Sig).Enabled = False
        Me.Controls(Me.Ind_Ult).Enabled = False
        Me.Controls(Me.Ind_Alt).Enabled = False
        Me.Controls(Me.Ind_Baj).Enabled = False
        Me.Controls(Me.Ind_Mod).Enabled = False
        Me.Controls(Me.Ind_Env).Enabled = False

    End Sub

    ''' <summary>
    ''' Puts the form into consultation mode, the inverse of Tb_Selecc. Lista is usable, and Ind_Ace
    ''' and Ind_Gra are off. Each other button is enabled only if its Act is not "N". HER-CAN and
    ''' HER-BUS are read without Existe_Boton, so those entries must exist. The other buttons are
    ''' also skipped when their entry is absent. The three print controls are enabled
    ''' unconditionally.
    ''' </summary>
    Private Sub Tb_Consulta()
        Call Titulo_Pantalla("Consultar")
        Lista.Enabled = True
        Me.LisCtr_Enable(True)
        Me.Controls(Me.Ind_Ace).Enabled = False
        Me.Controls(Me.Ind_Gra).Enabled = False
        Call Version7.Cambia_Estado_Pantalla(IdPantalla, "-")

        If Me.Boton("HER-CAN").Act <> "N" Then
            Me.Controls(Me.Ind_Can).Enabled = True
        End If

        If Me.Boton("HER-BUS").Act <> "N" Then
            Me.Controls(Me.Ind_Bus).Enabled = True
        End If

        If Me.Existe_Boton("HER-ALT") Then
            If Me.Boton("HER-ALT").Act <> "N" Then
                Me.Controls(Me.Ind_Alt).Enabled = True
            End If
        End If

        If Me.Existe_Boton("HER-BAJ") Then
            If Me.Boton("HER-BAJ").Act <> "N" Then
                Me.Controls(Me.Ind_Baj).Enabled = True
            End If
        End If

        If Me.Existe_Boton("HER-MOD") Then
            If Me.Boton("HER-MOD").Act <> "N" Then
                Me.Controls(Me.Ind_Mod).Enabled = True
            End If
        End If

        ' Two things are set here. The control at Ind_Env follows Act, while the HER-ENV entry's
        ' own Enabled flag follows Enviable, and that flag is set even when Act is "N".
        If Me.Existe_Boton("HER-ENV") Then
            If Me.Boton("HER-ENV").Act <> "N" Then
                Me.Controls(Me.Ind_Env).Enabled = True
            End If

            'si el albaran no es enviable anulare la posibilidad de enviar
            If Not Me.Enviable Then
                Me.Boton("HER-ENV").Enabled = False
            Else
                Me.Boton("HER-ENV").Enabled = True
            End If

        End If

        Me.Controls(Me.Ind_Imp).Enabled = True
        Me.Controls(Me.Ind_Im1).Enabled = True
        Me.Controls(Me.Ind_Im2).Enabled = True

    End Sub
    ''' <summary>
    ''' Sets ReadOnly and colour on the detail-line text boxes by mode. When NumGrid is 0 and not
    ''' inserting, it also does this for the header key boxes. NumGrid 0 means every grid from 1 to
    ''' Tot_Grids; any other value processes only that grid. Inserta and Modifica select the insert
    ''' or modify rules below.
    ''' </summary>
    Private Sub Campos_Grid_Disable(ByVal NumGrid As Short, ByVal Inserta As Boolean, ByVal Modifica As Boolean)
        Dim x As Short
        Dim y As Short
        Dim ValGri As String
        Dim z As MiTextbox
        Dim Grid_Inicio As Short
        Dim Act As String
        Dim Es_Alt_Modi As Boolean

        ' 06/05/2010: no se en que mantenimiento se necesita esto, pero en el de mercancias da problemas
        If Pantalla = "U-DPCM" Then
            Return
        End If

        ' ValGri starts empty, so the "*" tests in the header loop and before the grid loop are
        ' false on entry. It only takes a grid's Pa1 value inside the grid loop.
        ValGri = ""

        ' Outside insert mode, header columns listed in CamposLis that are Unique in Campos become
        ' read-only, so a stored record's key cannot be typed over.
        If NumGrid = 0 And Not Inserta Then

            For x = 1 To UBound(Me.CamposLis)
                If Me.Campos.Columns.IndexOf(Me.CamposLis(x)) <> -1 Then
                    If Me.Campos.Columns(Me.CamposLis(x)).Unique Or ValGri = "*" Then
                        Texto(Me.CamposLis(x)).ReadOnly = True

                        ' The box named by Cogiendo_Foco_De keeps its colour; the same check is
                        ' repeated for the grid fields.
                        If Cogiendo_Foco_De <> CamposLis(x) Then
                            Color_Texto(Texto(Me.CamposLis(x)), False)
                        End If

                        Call Enable_Cuadro(Texto(Me.CamposLis(x)))
                    End If
                End If
            Next x
        End If
        If ValGri <> "*" Then
            If NumGrid = 0 Then
                ' NumGrid is ByVal, so reusing it as the loop's upper bound does not affect the
                ' caller.
                NumGrid = Me.Tot_Grids
                Grid_Inicio = 1
            Else
                Grid_Inicio = NumGrid
            End If

            For x = Grid_Inicio To NumGrid
                ValGri = Grid(x).Pa1

                For y = 0 To Campos_Grid(x).Columns.Count - 1
                    z = Texto(Campos_Grid(x).Columns(y).ColumnName)

                    ' Key columns of a line are read-only by default. While inserting, a key
                    ' column that does not appear in Grid(x).Con and whose Act is not "N" is
                    ' reopened for typing. InStr is a substring test, so a name contained in a
                    ' longer name also counts as present; for example, column LIN matches a Con
                    ' containing LINEA.
                    If Campos_Grid(x).Columns(y).Unique Then
                        z.ReadOnly = True
                        If Cogiendo_Foco_De <> z.Nombre Then
                            Color_Texto(z, False)
                        End If
                        If Inserta Then
                            If InStr(Me.Grid(x).Con, Me.Campos_Grid(x).Columns(y).ColumnName) = 0 Then
                                If z.Act <> "N" Then
                                    Texto(Me.Campos_Grid(x).Columns(y).ColumnName).ReadOnly = False
                                    Color_Texto(Texto(Me.Campos_Grid(x).Columns(y).ColumnName), False)
                                End If
                            End If
                        End If
                    Else
                        ' Act "L" leaves the box as it was. While inserting, "N" forces read-only,
                        ' and any other value opens the box unless Saliendo is set. Outside insert
                        ' mode, "N" is read-only and "M" is editable only while Grid_Insert(x).
                        ' Any other value depends on Modifica.
                        Act = z.Act
                        If Act <> "L" Then
                            If Inserta Then
                                If Act = "N" Then
                                    z.ReadOnly = True
                                Else
                                    ' 28/08/2009 SEGURO QUE PETA PERO NO ENTIENDO QUE PUEDE HACER ESTE CODIGO
                                    If Not Saliendo Then
                                        z.ReadOnly = False
                                    End If
                                End If
                            Else
                                If Act = "N" Then
                                    z.ReadOnly = True
                                ElseIf Act = "M" Then
                                    If Me.Grid_Insert(x) Then
                                        z.ReadOnly = False
                                    Else
                                        z.ReadOnly = True
                                    End If
                                Else
                                    If Not Modifica Then
                                        z.ReadOnly = True
                                    Else
                                        ' 23/02/2015 no comprendo muy bien este codigo
                                        Es_Alt_Modi = False
                                        ' When Modifica is true but these checks fail, ReadOnly is
                                        ' left unchanged rather than forced to True. Es_Alt_Modi
                                        ' needs Es_Alta or Es_Modi only when both HER-ALT and
                                        ' HER-MOD exist; otherwise Modifica, already true here, is
                                        ' enough. The grid must also be enabled.
                                        If Me.Existe_Boton("HER-ALT") And Me.Existe_Boton("HER-MOD") Then
                                            If Es_Alta Or Es_Modi Then
                                                Es_Alt_Modi = True
                                            End If
                                        Else
                                            If Modifica Then
                                                Es_Alt_Modi = True
                                            End If
                                        End If
                                        If Me.Grid(x).Enabled And Es_Alt_Modi Then
                                            z.ReadOnly = False
                                        End If
                                    End If
                                End If
                            End If
                        End If

                        If Cogiendo_Foco_De <> z.Nombre Then
                            Color_Texto(z, False)
                        End If
                        Call Enable_Cuadro(z)
                    End If

                    ' A Pa1 value of "*" makes every field of that grid read-only outside insert
                    ' mode, unless Glo_Desarrollo or Glo_DesarrolloBraletro is set.
                    If ValGri = "*" And Not Inserta Then
                        If Not (Glo_Desarrollo Or Glo_DesarrolloBraletro) Then 'Por si acaso
                            z.ReadOnly = True
                            Call Color_Texto(z, False)
                        End If
                    End If
                    ' If Texto_Tecleado names a box that is now read-only, it is cleared.
                    If z.ReadOnly Then
                        If Me.Texto_Tecleado = z.Nombre Then
                            Me.Texto_Tecleado = ""
                        End If
                    End If
                    Call Enable_Cuadro(z)
                Next y
            Next x
        End If
    End Sub
    Private Function Pone_Param(ByVal Tira As String) As String
        Dim x As Short
        Dim Car As String
        Dim Txt As String

        Txt = ""
        x = 1
        Do While x <= Len(Tira)
            Car = Mid(Tira, x, 1)
            If Car = "@" Then
                Txt = Txt & """" & Texto(Mid(Tira, x + 1, 6)).Text & """"
                x = x + 6
            Else
                Txt = Txt & Car
            End If
            x = x + 1
        Loop

        Return Txt
    End Function
    ''' <summary>
    ''' Each header column whose Caption gives "" from Campos_Lis has its Caption rewritten by
    ''' Set_Campos_Mod with False. The CampoRtf column is skipped. The Caption holds these per-field
    ''' flags, and Campos_Lis and Campos_Mod take it as input in this form.
    ''' </summary>
    Private Sub Quita_Campos_Modi()
        Dim Num_Campos As Short
        Dim x As Short

        Num_Campos = Me.Campos.Columns.Count - 1

        For x = 0 To Num_Campos
            If Comun_Publico.Campos_Lis(Campos.Columns(x).Caption) = "" And Campos.Columns(x).ColumnName <> CampoRtf Then
                Texto(Campos.Columns(x).ColumnName)
                Campos.Columns(x).Caption = Comun_Publico.Set_Campos_Mod(Campos.Columns(x).Caption, False, Me.Campos.Columns(x).ColumnName)
            End If
        Next x
    End Sub
    ''' <summary>
    ''' Rebuilds Campos_Grid(GridNum) as a single row of the current box values, converted by each
    ''' box's Tip. "N" goes through Valor. "F" is stored only when IsDate accepts the text;
    ''' otherwise the cell keeps its default. Anything else is stored as text. The table is cleared
    ''' first, so it holds only this one row.
    ''' </summary>
    Private Sub Llena_Campos_Detalle(ByVal GridNum As Short)
        Dim z As MiTextbox
        Dim Linea As DataRow
        Dim x As Short
        Dim Num_Campos As Short
        Dim Longitud As Short

        Campos_Grid(GridNum).Clear()
        Linea = Campos_Grid(GridNum).NewRow

        Num_Campos = Linea.Table.Columns.Count - 1

        For x = 0 To Num_Campos
            z = Texto(Campos_Grid(GridNum).Columns(x).ColumnName)
            If z.Tip = "N" Then
                Linea.Item(x) = Comun_Publico.Valor(z.Text)
            ElseIf z.Tip = "F" Then
                If IsDate(z.Text) Then
                    Linea.Item(x) = z.Text
                End If
            Else
                ' Text longer than a positive MaxLength is cut both in the row and in the box
                ' itself. A system-modal warning then names the field and its limit; for example,
                ' 45 characters into MaxLength 40 keeps the first 40.
                If Linea.Table.Columns(x).MaxLength > 0 And Len(z.Text) > Linea.Table.Columns(x).MaxLength Then
                    Longitud = Len(z.Text)
                    z.Text = Mid(z.Text, 1, Linea.Table.Columns(x).MaxLength)
                    MsgBox("AVISO: El texto " & vbCr & z.Text & vbCr & vbCr & _
                    "de longitud " & Longitud & vbCr & vbCr & _
                    "Ha sido truncado por exceso de tamaño" & vbCr & vbCr & _
                    "Texto de pantalla : " & Linea.Table.Columns(x).ColumnName & " longitud máx. " & Linea.Table.Columns(x).MaxLength, MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal)
                End If
                Linea.Item(x) = z.Text
            End If
            Dim Modificable_campo As Boolean
            Modificable_campo = Comun_Publico.Campos_Mod(Campos.Columns(z.Nombre).Caption)
            ' nos aseguramos que el campo donde guardara sera null, sino luego haru case con el pk
            If Comun_Publico.SqlServer AndAlso Not (Modificable_campo Or Campos.Columns(z.Nombre).Unique) Then
                Linea.Item(z.Nombre) = System.DBNull.Value
            End If
        Next x

        Campos_Grid(GridNum).Rows.Add(Linea)
    End Sub
    ''' <summary>
    ''' Clears the modifiable flag in the Campos caption of each field of the detail grid, through
    ''' Set_Campos_Mod with False. NewRow only gives access to the table's columns; the row is never
    ''' added.
    ''' </summary>
    Private Sub Quita_Campos_Modi_Deta(ByVal GridNum As Short)
        Dim nc As Short
        Dim x As Short
        Dim MTex As MiTextbox
        Dim Linea As DataRow

        Linea = Campos_Grid(GridNum).NewRow()
        nc = Linea.Table.Columns.Count - 1

        For x = 0 To nc
            MTex = Texto(Campos_Grid(GridNum).Columns(x).ColumnName)
            Campos.Columns(MTex.Nombre).Caption = Comun_Publico.Set_Campos_Mod(Campos.Columns(MTex.Nombre).Caption, False, Campos.Columns(MTex.Nombre).ColumnName)
        Next x

    End Sub
    ''' <summary>
    ''' Enables or disables a detail grid and its boxes. A line being inserted or modified is
    ''' settled first. It is saved through Graba_Detalle when Linea_ok passes, and cancelled through
    ''' Cancela_Detalle when validation or the save fails. Only then is Campos_Grid cleared. The
    ''' boxes end up editable exactly when Activa is true.
    ''' </summary>
    Private Sub Act_Des_Lis(ByVal GridNum As Short, ByVal Activa As Boolean)
        Dim x As Short
        Dim z As MiTextbox

        If Grid_Insert(GridNum) Or Grid_Modif(GridNum) Then
            If Linea_ok(GridNum) Then
                If Not Graba_Detalle(GridNum, True, True) Then
                    Call Cancela_Detalle(GridNum, "")
                End If
            Else
                Call Cancela_Detalle(GridNum, "")
            End If
        End If

        If Activa Then
            Grid(GridNum).Enabled = True
        Else
            Grid(GridNum).Enabled = False
        End If
        Campos_Grid(GridNum).Clear()
        For x = 0 To Campos_Grid(GridNum).Columns.Count - 1
            z = Texto(Campos_Grid(GridNum).Columns(x).ColumnName)
            If Activa Then
                z.ReadOnly = False
            Else
                z.ReadOnly = True
            End If
            Color_Texto(z, False)
        Next x
    End Sub
    ''' <summary>
    ''' Writes the line's text boxes back into the grid, converting values as Llena_Campos_Detalle
    ''' does. Each value goes into the current grid cell of every column that also exists in
    ''' GridDs(GridNum).Tables(0), and into the chosen DataRow. Does nothing when the grid has no
    ''' dataset or no table.
    ''' </summary>
    Private Sub Copia_Txt_Detalle(ByVal GridNum As Short)
        Dim Linea As DataRow
        Dim y As Short
        Dim MTxt As MiTextbox
        Dim Col_Num As Short
        Dim DRow() As DataRow
        Dim [Select] As String

        If GridDs(GridNum) Is Nothing Then Exit Sub
        If GridDs(GridNum).Tables.Count = 0 Then Exit Sub

        ' The target row depends on the mode. While inserting, or when Ins is "X", it is the row
        ' at the grid's current index. Otherwise rows are found with the key filter from
        ' Condicion_Detalle, falling back to the current index when that filter is empty.
        If Me.Grid_Insert(GridNum) Then
            ReDim DRow(0)
            'Si el grid es PAN-LIS no hay dr 
            If GridDs(GridNum).Tables(0).Rows.Count > 0 Then
                DRow(0) = GridDs(GridNum).Tables(0).Rows(Grid(GridNum).CurrentRowIndex)
            End If
        ElseIf Grid(GridNum).Ins = "X" Then
            ReDim DRow(0)
            'Si el grid es PAN-LIS no hay dr 
            If GridDs(GridNum).Tables(0).Rows.Count > 0 Then
                DRow(0) = GridDs(GridNum).Tables(0).Rows(Grid(GridNum).CurrentRowIndex)
            End If
        Else
            [Select] = Condicion_Detalle(GridNum)
            If [Select] = "" Then
                ReDim DRow(0)
                If Grid(GridNum).CurrentRowIndex <> -1 Then
                    DRow(0) = GridDs(GridNum).Tables(0).Rows(Grid(GridNum).CurrentRowIndex)
                End If
            Else
                ' Select returns an empty array when nothing matches, giving UBound -1. That skips
                ' the DataRow update below, but the grid cell is still written.
                DRow = GridDs(GridNum).Tables(0).Select([Select])
            End If
        End If

        Linea = Campos_Grid(GridNum).NewRow

        For y = 0 To Linea.Table.Columns.Count - 1

            MTxt = Texto(Campos_Grid(GridNum).Columns(y).ColumnName)
            If MTxt.Tip = "N" Then
                Linea.Item(y) = Comun_Publico.Valor(MTxt.Text)
            ElseIf MTxt.Tip = "F" Then
                If IsDate(MTxt.Text) Then
                    Linea.Item(y) = MTxt.Text
                End If
            Else
                Linea.Item(y) = MTxt.Text
            End If

            If GridDs(GridNum).Tables.Count > 0 Then
                Col_Num = GridDs(GridNum).Tables(0).Columns.IndexOf(Campos_Grid(GridNum).Columns(y).ColumnName)
                If Col_Num <> -1 And GridDs(GridNum).Tables(0).Rows.Count > 0 Then
                    Me.Grid(GridNum).Item(Me.Grid(GridNum).CurrentCell.RowNumber, Col_Num) = Linea.Item(y)
                    If UBound(DRow) <> -1 Then
                        DRow(0).Item(Col_Num) = Linea.Item(y)
                    End If
                End If
            End If
        Next y
        ' AcceptChanges makes the written values the table's original state, so these edits are
        ' not reported as pending changes in GridDs.
        GridDs(GridNum).Tables(0).AcceptChanges()
    End Sub
    ''' <summary>
    ''' Builds a DataTable filter for the current grid row from its key columns. For each Sel entry
    ''' y that is a key, the value comes from grid column y - 1, and the name comes from the same
    ''' column in GridDs. Strings are quoted with inner quotes doubled, an empty string becomes '',
    ''' and an empty non-string becomes 0. For example, keys NUM = 7 and REF = O'K give the clauses
    ''' NUM = 7 and REF = 'O''K', each led by AND and passed through Quita_and and Trim. Sele stays
    ''' empty when no row is current or no Sel entry is a key.
    ''' </summary>
    Private Function Condicion_Detalle(ByVal Num_Grid As Short) As String
        Dim Txt As String
        Dim y As Short
        Dim Sele As String
        Dim M_Val As String()

        Txt = ""
        M_Val = Comun_Publico.Get_Campos_Coma(Grid(Num_Grid).Sel)
        Sele = ""
        If Me.Grid(Num_Grid).CurrentCell.RowNumber <> -1 Then
            For y = 1 To UBound(M_Val)
                If Me.Campos_Grid(Num_Grid).Columns.IndexOf(M_Val(y)) <> -1 Then
                    If Me.Campos_Grid(Num_Grid).Columns(M_Val(y)).Unique Then
                        ' A cell that cannot be read or converted counts as empty, so the filter
                        ' is still built.
                        Try
                            Txt = CStr(Me.Grid(Num_Grid).Item(Me.Grid(Num_Grid).CurrentCell.RowNumber, y - 1))
                        Catch ex As Exception
                            Txt = ""
                        End Try
                        If Me.Campos_Grid(Num_Grid).Columns(M_Val(y)).DataType.ToString = "System.String" Then
                            If Comun_Publico.Nada(Txt, False) Then
                                Txt = ""
                            End If
                            Sele = Sele & " AND " & Me.GridDs(Num_Grid).Tables(0).Columns(y - 1).ColumnName & " = '" & Replace(Txt, "'", "''") & "' "
                        Else
                            If Comun_Publico.Nada(Txt, False) Then
                                Txt = "0"
                            End If
                            Sele = Sele & " AND " & Me.GridDs(Num_Grid).Tables(0).Columns(y - 1).ColumnName & " = " & Txt & " "
                        End If
                    End If
                End If
            Next
        End If

        Return Trim(Comun_Publico.Quita_and(Sele))

    End Function
    ''' <summary>
    ''' Joins the header key values from their text boxes, in CamposLis order from index 1. Values
    ''' are separated by single spaces, with the trailing space removed.
    ''' </summary>
    Private Function Clave_Txt_Textos() As String
        Dim x As Short
        Dim Txt As String

        Txt = ""
        For x = 1 To UBound(Me.CamposLis)
            If Me.Campos.Columns.IndexOf(Me.CamposLis(x)) <> -1 Then
                If Me.Campos.Columns(Me.CamposLis(x)).Unique Then
                    Txt = Txt & Me.Texto(Me.CamposLis(x)).Text & " "
                End If
            End If
        Next x

        Return RTrim(Txt)
    End Function
    ''' <summary>
    ''' Builds the same key text as Clave_Txt_Textos. Outside add mode it reads the values from the
    ''' current Lista row, where CamposLis(x) sits in column x - 1. In add mode it uses the text
    ''' boxes.
    ''' </summary>
    Private Function Clave_Txt() As String
        Dim x As Short
        Dim Txt As String

        Txt = ""
        For x = 1 To UBound(Me.CamposLis)
            If Me.Campos.Columns.IndexOf(Me.CamposLis(x)) <> -1 Then
                If Me.Campos.Columns(Me.CamposLis(x)).Unique Then
                    If Not Me.Es_Alta Then
                        Txt = Txt & Me.Lista(Me.Lista.CurrentCell.RowNumber, (x - 1)) & " "
                    Else
                        Txt = Txt & Me.Texto(Me.CamposLis(x)).Text & " "
                    End If
                End If
            End If
        Next x
        Return RTrim(Txt)
    End Function
    ''' <summary>
    ''' Joins the key values of the current grid row. Sel entry x maps to grid column x - 1, and
    ''' only Sel entries that are key columns of Campos_Grid are used.
    ''' </summary>
    Private Function Clave_Txt_Grid(ByVal Num_Grid As Short) As String
        Dim x As Short
        Dim M_Val As String()
        Dim Txt As String

        M_Val = Comun_Publico.Get_Campos_Coma(Grid(Num_Grid).Sel)
        Txt = ""
        For x = 1 To UBound(M_Val)
            If Me.Campos_Grid(Num_Grid).Columns.IndexOf(M_Val(x)) <> -1 Then
                If Me.Campos_Grid(Num_Grid).Columns(M_Val(x)).Unique Then
                    Txt = Txt & Me.Grid(Num_Grid).Item(Me.Grid(Num_Grid).CurrentCell.RowNumber, x - 1) & " "
                End If
            End If
        Next x
        Return RTrim(Txt)
    End Function
    ''' <summary>
    ''' Joins the line's key values from its text boxes, in Campos_Grid column order, separated by
    ''' spaces.
    ''' </summary>
    Private Function Clave_Txt_Grid_Textos(ByVal Grid_Num As Short) As String
        Dim x As Short
        Dim Txt As String

        Txt = ""
        For x = 0 To Me.Campos_Grid(Grid_Num).Columns.Count - 1
            If Me.Campos_Grid(Grid_Num).Columns(x).Unique Then
                Txt = Txt & Me.Texto(Me.Campos_Grid(Grid_Num).Columns(x).ColumnName).Text & " "
            End If
        Next x

        Return RTrim(Txt)
    End Function
    ''' <summary>
    ''' Describes the current grid row by its non-key Sel fields whose names start with CODD, ARTD
    ''' or DESD. The first pass collects those names into a comma list. The second pass reads each
    ''' matching non-key field from grid column x - 1. Matching is by substring. For example, with
    ''' Sel entries LIN (a key), CODD1 and DESD1, the result is grid columns 1 and 2 joined by a
    ''' space. Returns "" when no name qualifies.
    ''' </summary>
    Private Function Datos_Linea_Grid(ByVal Num_Grid As Short) As String
        Dim x As Short
        Dim ValGri, Txt As String
        Dim M_Val As String()

        Txt = ""
        M_Val = Comun_Publico.Get_Campos_Coma(Grid(Num_Grid).Sel)

        For x = 1 To UBound(M_Val)
            If Mid(M_Val(x), 1, 4) = "CODD" Or Mid(M_Val(x), 1, 4) = "ARTD" Or Mid(M_Val(x), 1, 4) = "DESD" Then
                Txt = Txt & (M_Val(x)) & ","
            End If
        Next x

        ValGri = ""
        For x = 1 To UBound(M_Val)
            If Me.Campos_Grid(Num_Grid).Columns.IndexOf(M_Val(x)) <> -1 Then
                If Not Me.Campos_Grid(Num_Grid).Columns(M_Val(x)).Unique Then
                    If Txt <> "" Then
                        If InStr(Txt, Me.Campos_Grid(Num_Grid).Columns(M_Val(x)).ColumnName) > 0 Then
                            ValGri = ValGri & Me.Grid(Num_Grid).Item(Me.Grid(Num_Grid).CurrentCell.RowNumber, x - 1) & " "
                        End If
                    End If
                End If
            End If
        Next x

        Return RTrim(ValGri)
    End Function
    ''' <summary>
    ''' Checks the line's boxes in column order and stops at the first failure. A failure is an
    ''' empty key field (LOTARA exempt), a value rejected by Valor_Ok, or a failed link check.
    ''' Warnings go to Msg2 only when No_Mensaje_Linea_Ok is false and the grid is visible. The
    ''' empty-key warning also requires Grid_Modif.
    ''' </summary>
    Private Function Linea_ok(ByVal Num_Grid As Short) As Boolean
        Dim x, y As Short
        Dim z As MiTextbox
        Dim ValRst As String
        Dim Msg As String
        Dim Ent_Vals As String()
        Dim Ent_Vals_2 As String()
        Dim Ent_Camps As String()
        Dim Enl_Ok_Si_Vacio As Boolean

        Linea_ok = True
        ValRst = ""

        For x = 0 To Campos_Grid(Num_Grid).Columns.Count - 1
            z = Texto(Campos_Grid(Num_Grid).Columns(x).ColumnName)
            ' 14/01/2013 soluciona el que habian 2 campos en un mant uno logico y otro numerico
            If Campos_Grid(Num_Grid).Columns(x).Unique AndAlso (z.Text = "" And z.Nombre <> "LOTARA") Then
                If Not No_Mensaje_Linea_Ok Then
                    If Grid_Modif(Num_Grid) And Grid(Num_Grid).Visible Then
                        Call Comun_Publico.Depura("##### AVISO: El campo " & z.Nombre & " no puede quedarse en blanco ##### ", False)
                        Resalta_Msg2()
                        Me.Msg2.Text = "AVISO: El campo " & z.Nombre & " no puede quedarse en blanco"
                    End If
                End If
                Linea_ok = False
                Exit For
            Else

                If Not Comun_Publico.Valor_Ok(z, ValRst, IdPantalla) Then
                    If Not No_Mensaje_Linea_Ok And ValRst <> "" Then
                        If Grid(Num_Grid).Visible = True Then
                            Resalta_Msg2()
                            Me.Msg2.Text = "<< AVISO >>: " & ValRst
                            Call Comun_Publico.Depura("AVISO: " & ValRst, False)
                        End If
                    End If
                    Linea_ok = False
                    Exit For
                End If

                ' En1 and En3 are split into parallel parts, and En3 part y is read for each En1
                ' part y, so En3 needs at least as many parts as En1. A link is checked when its
                ' En1 part is set and either its En3 part is set or the field is not empty. So an
                ' empty field passes links that have no En3 part.
                Ent_Vals = Comun_Publico.Get_Partes(z.En1)
                Ent_Vals_2 = Comun_Publico.Get_Partes(z.En3)
                For y = 1 To UBound(Ent_Vals)
                    Enl_Ok_Si_Vacio = True
                    If Ent_Vals(y) <> "" And (Ent_Vals_2(y) <> "" Or Not Comun_Publico.Nada(z.Text, False)) Then
                        Call Comun_Publico.Depura("      Comprobando enlace: " & z.Nombre & " = " & z.Text & " con el fichero : " & Ent_Vals(y), False)
                        If Not Enlace_Ok(z, Ent_Vals(y), Ent_Vals_2(y), y) Then
                            ' For the box named by Ultimo_Txt, Haz_Enlazas runs and the check is
                            ' repeated. If it then passes, Continue For moves on to the next link
                            ' part.
                            If z.Nombre = Me.Ultimo_Txt Then
                                Call Haz_Enlazas(z, True, False)
                                If Enlace_Ok(z, Ent_Vals(y), Ent_Vals_2(y), y) Then
                                    Continue For
                                End If
                            End If
                            Ent_Camps = Comun_Publico.Get_Campos(Ent_Vals_2(y))
                            ' A fourth element "NO-OBLIGA" in the En3 part (index 3 from
                            ' Get_Campos) lets a failed link pass without failing the line.
                            If UBound(Ent_Camps) > 2 Then
                                If Ent_Camps(3) = "NO-OBLIGA" Then
                                    Enl_Ok_Si_Vacio = False
                                End If
                            End If
                            If Enl_Ok_Si_Vacio Then
                                Linea_ok = False
                                If Not No_Mensaje_Linea_Ok Then
                                    If Grid(Num_Grid).Visible = True Then
                                        Resalta_Msg2()
                                        Msg = Ent_Vals(y)
                                        If Mid(Ent_Vals(y), 1, 1) = "=" Then
                                            Dim Parte1 As String = "", Parte2 As String = "", Parte3 As String = "", Num_Parte As Short = 0
                                            Call Traduce_Enlace(Msg, Parte1, Parte2, Parte3, Num_Parte, z)
                                        End If
                                        ' The warning uses the text of label LBL plus the field
                                        ' name when that label exists, otherwise the field name
                                        ' itself.
                                        If Existe_Label(z.Nombre) Then
                                            Me.Msg2.Text = "<< AVISO >>: " & Me.MLbl(ILbl("LBL" & z.Nombre)).Text & " " & Chr(34) & z.Text & Chr(34) & " debe existir en : " & Msg
                                        Else
                                            Me.Msg2.Text = "<< AVISO >>: " & z.Nombre & " " & Chr(34) & z.Text & Chr(34) & " debe existir en : " & Msg
                                        End If
                                        Call Comun_Publico.Depura(Me.Msg2.Text, False)
                                    End If
                                End If
                                ' This leaves only the link loop; the Linea_ok test below then
                                ' leaves the column loop as well.
                                Exit For
                            End If
                        End If
                    End If
                Next y
            End If
            If Not Linea_ok Then
                Exit For
            End If
        Next x

        ' A previous "<< AVISO >>" warning is cleared once the line passes. The empty-key warning
        ' starts with a different prefix, so this does not clear it.
        If Linea_ok And InStr(Me.Msg2.Text, "<< AVISO >>") > 0 Then
            Normal_Msg2()
            Me.Msg2.Text = ""
        End If

    End Function
    ''' <summary>
    ''' Resets each key field of the line to its default through Pon_Defecto; non-key fields keep
    ''' their values.
    ''' </summary>
    Private Sub Borra_Clave_Linea(ByVal Num_Grid As Short)
        Dim x As Short

        For x = 0 To Me.Campos_Grid(Num_Grid).Columns.Count - 1
            If Me.Campos_Grid(Num_Grid).Columns(x).Unique Then
                Call Pon_Defecto(Me.Campos_Grid(Num_Grid).Columns(x).ColumnName)
            End If
        Next x
    End Sub

End Class
