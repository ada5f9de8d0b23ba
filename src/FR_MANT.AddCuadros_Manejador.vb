' Builds the screen's group boxes, with their radio buttons, and its picture boxes from the rows
' of DsCUA and DsGRA whose screen code equals Pantalla, then attaches event handlers to the form's
' control arrays. AddCuadros fills MCua/ICua and MOpt/IOpt, adds one string column per box to the
' Cuadros table, and records in Acciones_Cambio which fields must refresh a box. AddOtrosGraficos
' fills MIma and IndexIma. Manejador reads MBot, MTxt, MLbl, Lista and Grid, so it must run after
' those exist and only once, since each AddHandler call subscribes again. The hover handlers
' enlarge a button's font and then restore it from its fta and fti values.
Partial Public Class FR_MANT
    Inherits System.Windows.Forms.Form

#Region "Declaraciones"

    ' Datos de la pantalla
#End Region

#Region "Para cargar pantalla"

    ''' <summary>
    ''' IpY is the last used index in MCua and Ipo the last used index in MOpt, so both start at -1.
    ''' They are incremented before each ReDim Preserve, so the first box lands at index 0.
    ''' </summary>
    Private Sub AddCuadros()
        Dim MCbxTemp As New MiGroupBox
        Dim MCbx As New MiRadioButton
        Dim Fila As DataRow, Nota As DataColumn
        Dim Filas As DataRow()
        Dim Campo As String, IpX As Short, IpY As Short, Fia As Short, Ipo As Short
        Dim Val1 As String
        Dim ValF2 As FontStyle
        Dim ValN As String
        Dim Fins As String()
        Dim TCua As Short
        Dim Ii As Short
        IpY = -1
        Ipo = -1

        Cuadros = New DataTable("CUADROS")
        ' Each selected row defines one box. If no row matches, UBound is -1 and the loop body
        ' never runs.
        Filas = DsCUA.Tables(0).Select("FRMCUA = '" & Pantalla & "'")

        For Ii = 0 To UBound(Filas)
            Fila = Filas(Ii)
            MCbxTemp = New MiGroupBox()
            MCbxTemp.Nombre = Fila("NOMCUA")
            MCbxTemp.Name = MCbxTemp.Nombre
            MCbxTemp.Text = Cadena(Fila("TXTCUA"))
            If Glo_Idioma Then
                MCbxTemp.Text = Idioma(MCbxTemp.Text)
            End If

            ' Posición
            If Not (Pantalla = "U-CONFIG" AndAlso Environment.MachineName = Glo_Alumno_Practicas) Then
                ' On the U-CONFIG screen on the machine named by Glo_Alumno_Practicas, everything
                ' below is skipped for every row, so no box, option or Cuadros column is created
                ' and IpY stays unchanged.
                MCbxTemp.Location = New Point(Resolu(Fila("POXCUA"), "X", PantaOriginalX, PantaOriginalY, "GROUPBOXLOCATION"), Resolu(Fila("POYCUA"), "Y", PantaOriginalX, PantaOriginalY, "GROUPBOXLOCATION"))
                ' Tamaño
                MCbxTemp.Size = New Size(Resolu(Fila("TAXCUA"), "X", PantaOriginalX, PantaOriginalY, "GROUPBOXSIZE"), Resolu(Fila("TAYCUA"), "Y", PantaOriginalX, PantaOriginalY, "GROUPBOXSIZE"))
                ' Color de Fondo
                If Version11(EstFrm) Then
                    MCbxTemp.BackColor = MiColor("502", "", "")
                End If
                ' Actividad
                MCbxTemp.Act = Cadena(Fila("ACTCUA"))
                ' A box marked "N" is disabled. Its options are disabled further down from the
                ' same flag, not from their own Act value.
                If MCbxTemp.Act = "N" Then
                    MCbxTemp.Enabled = False
                End If
                ' Tipo de letra
                If Not Nada(Fila("FNOCUA"), False) Then
                    ValN = Fila("FNOCUA")
                    ' Codes 1 to 9 set ValF2; any other code gives Regular.
                    ValF2 = FontStyle.Regular
                    If Fila("FTICUA") = "1" Then ValF2 = FontStyle.Bold
                    If Fila("FTICUA") = "2" Then ValF2 = FontStyle.Italic
                    If Fila("FTICUA") = "3" Then ValF2 = FontStyle.Regular
                    If Fila("FTICUA") = "4" Then ValF2 = FontStyle.Strikeout
                    If Fila("FTICUA") = "5" Then ValF2 = FontStyle.Underline
                    If Fila("FTICUA") = "6" Then ValF2 = FontStyle.Bold Or FontStyle.Underline
                    If Fila("FTICUA") = "7" Then ValF2 = FontStyle.Bold Or FontStyle.Italic Or FontStyle.Underline
                    If Fila("FTICUA") = "8" Then ValF2 = FontStyle.Italic Or FontStyle.Underline
                    If Fila("FTICUA") = "9" Then ValF2 = FontStyle.Bold Or FontStyle.Italic
                    ' An empty or zero size falls back to 8 before any scaling. For example, with
                    ' FTACUA 10 and CuaFontSize 20 the row is rewritten to 10 * 1.2 = 12, and that
                    ' value then goes through Resolu.
                    If Valor(Fila("FTACUA")) = 0 Then Fila("FTACUA") = "8"
                    If CuaFontSize <> 0 Then
                        ' This writes the enlarged size back into the DataRow itself, so the row
                        ' no longer holds its stored value after loading.
                        Fila("FTACUA") = Fila("FTACUA") * (1 + (CuaFontSize / 100))
                    End If
                    MCbxTemp.Font = New Font(ValN, Resolu(Fila("FTACUA"), "X", PantaOriginalX, PantaOriginalY, "GROUPFONTSIZE"), ValF2)
                Else
                    ' With no font name defined, the box keeps its current font family and only
                    ' its size is rescaled, with a different Resolu mode.
                    MCbxTemp.Font = New Font(MCbxTemp.Font.Name, Resolu(MCbxTemp.Font.Size, "X", PantaOriginalX, PantaOriginalY, "FONTSIZE"), FontStyle.Regular)
                End If

                ' Up to ten options are read from columns O01CUA to O10CUA. Empty columns are
                ' skipped without a message.
                For IpX = 1 To 10
                    ' Format(IpX, "00") pads the number, so IpX 3 looks up column "O03CUA".
                    Fia = Filas(Ii).Table.Columns.IndexOf("O" & Format(IpX, "00") & "CUA")
                    Campo = Cadena(Fila(Fia))
                    If Not (Campo = "") Then
                        Fins = Get_Partes(Campo)
                        ' A definition needs parts up to index 7. Part 1 is the caption, parts 2
                        ' and 3 the location, 4 and 5 the size, 6 the action and 7 Des. A shorter
                        ' definition is reported and that option is skipped.
                        If UBound(Fins) >= 7 Then
                            MCbx = New MiRadioButton()
                            MCbx.TabStop = False
                            ' The option is named after its box plus the two-digit slot, so slot 3
                            ' of box "X" becomes "X03".
                            MCbx.Nombre = MCbxTemp.Nombre & Format(IpX, "00")
                            MCbx.Name = MCbx.Nombre
                            MCbx.Text = Traduce_Parametros(Fins(1))
                            If Glo_Idioma Then
                                MCbx.Text = Idioma(MCbx.Text)
                            End If
                            MCbx.Font = MCbxTemp.Font
                            ' Posición
                            MCbx.Location = New Point(Resolu(Fins(2), "X", PantaOriginalX, PantaOriginalY, "OPTIONLOCATION"), Resolu(Fins(3), "Y", PantaOriginalX, PantaOriginalY, "OPTIONLOCATION"))
                            ' Tamaño
                            MCbx.Size = New Size(Resolu(Fins(4), "X", PantaOriginalX, PantaOriginalY, "OPTIONSIZE"), Resolu(Fins(5), "Y", PantaOriginalX, PantaOriginalY, "OPTIONSIZE"))
                            ' Actividad
                            MCbx.Act = Cadena(Fins(6))
                            MCbx.Des = Cadena(Fins(7))

                            If MCbxTemp.Act = "N" Then
                                MCbx.Enabled = False
                            End If

                            ' Only the first part of the action string is checked for a FUN-ASIG
                            ' prefix.
                            ValN = Get_Partes(Fins(6))(1)
                            If Mid(Cadena(ValN), 1, 8) = "FUN-ASIG" Then
                                ' The field name is taken from up to 20 characters starting at
                                ' position 16 of the first field part, trimmed. Every "#" and "@"
                                ' is then removed, because the 1 passed to Replace is the start
                                ' position, not a count.
                                Val1 = Strings.Replace(Strings.Replace(Trim(Mid(Cadena(Get_Campos(ValN)(1)), 16, 20)), "#", "", 1), "@", "")
                                If Me.Campos.Columns.IndexOf(Val1) > -1 Then
                                    ' The InStr check keeps each box from being appended twice to
                                    ' the same field's change actions, since a box may have
                                    ' several options naming that field.
                                    If InStr(Acciones_Cambio(Me.Campos.Columns.IndexOf(Val1)), MCbxTemp.Nombre) <= 0 Then
                                        Acciones_Cambio(Me.Campos.Columns.IndexOf(Val1)) = Acciones_Cambio(Me.Campos.Columns.IndexOf(Val1)) & "(FUN-ACTUCUADRO=" & MCbxTemp.Nombre & "|" & Val1 & ")"
                                        ' IpY + 1 is the index this box will take in MCua once the
                                        ' option loop ends, so Texto(Val1).Cua points at the box
                                        ' being built.
                                        Texto(Val1).Cua = IpY + 1
                                    End If
                                End If
                            End If
                            ToolTip1.SetToolTip(MCbx, Cadena(Fins(6)))
                            MCbxTemp.Controls.Add(MCbx)
                            ' Every option shares the RadioChanged handler and is also registered
                            ' by name in IOpt at its MOpt index.
                            AddHandler MCbx.CheckedChanged, AddressOf RadioChanged
                            Ipo = Ipo + 1
                            ReDim Preserve MOpt(Ipo)
                            IOpt.Add(Ipo, MCbx.Nombre)
                            MOpt(Ipo) = MCbx
                        Else
                            MsgBox("Definición inválida de cuadro " & Fila("NOMCUA"), MsgBoxStyle.Information + MsgBoxStyle.SystemModal)
                        End If
                    End If
                Next IpX
                Nota = New DataColumn
                Nota.DataType = System.Type.GetType("System.String")
                Nota.ColumnName = MCbxTemp.Nombre
                ' TABCUA 0 places the box on the form itself. Any other value n places it on tab
                ' page n - 1, so 1 means the first page.
                TCua = Val(Fila("TABCUA"))
                If TCua = 0 Then
                    Controls.Add(MCbxTemp)
                    ' The caption joins the tab number formatted with "00" and the box's index
                    ' within its container formatted with "00000", recording where the box lives.
                    Nota.Caption = formato(Fila("TABCUA"), "00", 0) & formato(Controls.IndexOf(MCbxTemp), "00000", 0)
                Else
                    Tab.TabPages(TCua - 1).Controls.Add(MCbxTemp)
                    Nota.Caption = formato(Fila("TABCUA"), "00", 0) & formato(Tab.TabPages(TCua - 1).Controls.IndexOf(MCbxTemp), "00000", 0)
                End If
                Cuadros.Columns.Add(Nota)
                If Cadena(Fila("VISCUA")) = "N" Then
                    ' Hidden boxes are still fully created and registered, so code that looks them
                    ' up by name still finds them.
                    MCbxTemp.Visible = False
                End If
                IpY = IpY + 1
                ReDim Preserve MCua(IpY)
                ICua.Add(IpY, MCbxTemp.Nombre)
                MCua(IpY) = MCbxTemp
            End If
        Next Ii
        ' After the loop, each array grows by one more element that is left unfilled. With three
        ' boxes, MCua ends at index 3, and index 3 holds Nothing.
        IpY = IpY + 1
        ReDim Preserve MCua(IpY)
        Ipo = Ipo + 1
        ReDim Preserve MOpt(Ipo)
    End Sub

    Private Sub AddOtrosGraficos()
        Dim PartesGra As String()
        Dim Fia As Short, Nite As Integer
        Dim Filas As DataRow()
        ' Each matching row's GRAGRA value is split on commas. Only rows with more than six parts
        ' and type "03" create anything.
        Filas = DsGRA.Tables(0).Select("FRMGRA = '" & Pantalla & "'")
        For Fia = 0 To UBound(Filas)
            PartesGra = Get_Campos_Coma(Filas(Fia).Item("GRAGRA"))
            If UBound(PartesGra) > 5 Then
                If PartesGra(1) = "03" Then
                    ' Part 2 is the image slot. MIma and IndexIma grow to that index when needed,
                    ' and a repeated slot replaces the earlier PictureBox in the array.
                    If PartesGra(2) > UBound(MIma) Then
                        ReDim Preserve MIma(PartesGra(2))
                        ReDim Preserve IndexIma(PartesGra(2))
                    End If
                    MIma(PartesGra(2)) = New PictureBox()
                    ' Size comes from parts 5 and 6 and location from parts 3 and 4, used as
                    ' stored without Resolu scaling, unlike the group boxes.
                    MIma(PartesGra(2)).Size = New Size(PartesGra(5), PartesGra(6))
                    MIma(PartesGra(2)).Location = New Point(PartesGra(3), PartesGra(4))
                    MIma(PartesGra(2)).BorderStyle = BorderStyle.Fixed3D
                    MIma(PartesGra(2)).SizeMode = PictureBoxSizeMode.StretchImage
                    ' TABGRA uses the same rule as TABCUA: 0 means the form and n means tab page n
                    ' - 1. IndexIma keeps the control's position within that container.
                    Nite = Filas(Fia).Item("TABGRA")
                    If Nite = 0 Then
                        Controls.Add(MIma(PartesGra(2)))
                        IndexIma(PartesGra(2)) = Controls.IndexOf(MIma(PartesGra(2)))
                    Else
                        Tab.TabPages(Nite - 1).Controls.Add(MIma(PartesGra(2)))
                        IndexIma(PartesGra(2)) = Tab.TabPages(Nite - 1).Controls.IndexOf(MIma(PartesGra(2)))
                    End If
                End If
            End If
        Next Fia
    End Sub

#End Region


#Region "Manejador"
    Private Sub Manejador()
        Dim I As Short

        ' This loop stops at UBound - 1, so the last element of MBot gets no handlers.
        For I = 0 To UBound(MBot) - 1
            AddHandler MBot(I).Click, AddressOf Boton_Click
            AddHandler MBot(I).Enter, AddressOf Boton_GotFocus
            ' Hover enlargement is wired only for Version11 screens and when Glo_DesarrolloBraletro
            ' is off.
            If Version11(EstFrm) And Not Glo_DesarrolloBraletro Then
                AddHandler MBot(I).MouseEnter, AddressOf Boton_MouseEnter
                AddHandler MBot(I).MouseLeave, AddressOf Boton_MouseLeave
            End If
        Next

        For I = 0 To UBound(MTxt) - 1
            ' Text boxes with an empty Lis get the plain Text_ handlers. The others get the
            ' GridText_ variants, which include an extra KeyUp handler.
            If MTxt(I).Lis = "" Then
                AddHandler MTxt(I).VisibleChanged, AddressOf Text_VisibleChanged
                AddHandler MTxt(I).TextChanged, AddressOf Text_TextChanged
                AddHandler MTxt(I).KeyPress, AddressOf Text_KeyPress
                AddHandler MTxt(I).KeyDown, AddressOf Text_KeyDown
                AddHandler MTxt(I).LostFocus, AddressOf Text_LostFocus
                AddHandler MTxt(I).GotFocus, AddressOf Text_GotFocus
            Else
                AddHandler MTxt(I).VisibleChanged, AddressOf Text_VisibleChanged
                AddHandler MTxt(I).TextChanged, AddressOf GridText_TextChanged
                AddHandler MTxt(I).KeyPress, AddressOf Text_KeyPress
                AddHandler MTxt(I).KeyDown, AddressOf GridText_KeyDown
                AddHandler MTxt(I).KeyUp, AddressOf GridText_KeyUp
                AddHandler MTxt(I).LostFocus, AddressOf GridText_LostFocus
                AddHandler MTxt(I).GotFocus, AddressOf GridText_GotFocus
            End If
            ' These three handlers are shared by both kinds of text box.
            AddHandler MTxt(I).DoubleClick, AddressOf Text_DoubleClick
            AddHandler MTxt(I).Click, AddressOf Text_Click
            AddHandler MTxt(I).ReadOnlyChanged, AddressOf Text_ReadOnlyChanged
        Next

        If Tabs > 0 Then
            AddHandler Tab.SelectedIndexChanged, AddressOf TabControl_SelectedIndexChanged
        End If
        ' En el caso de que el programador haya definido que hay Lista
        If Hay_Lista Then
            AddHandler Lista.Enter, AddressOf Lista_Enter
            AddHandler Lista.Leave, AddressOf Lista_Leave
            AddHandler Lista.Click, AddressOf Lista_Click
            AddHandler Lista.MouseDown, AddressOf Lista_MouseDown
            AddHandler Lista.Scroll, AddressOf Lista_Scroll
            AddHandler Lista.GotFocus, AddressOf Lista_GotFocus
            AddHandler Lista.CurrentCellChanged, AddressOf Lista_CurrentCellChanged
            AddHandler Lista.DoubleClick, AddressOf Lista_DoubleClick
        End If

        ' Hay Grids secundarios
        For I = 1 To Tot_Grids
            AddHandler Grid(I).Enter, AddressOf Grid_Enter
            AddHandler Grid(I).Click, AddressOf Grid_Click
            AddHandler Grid(I).MouseDown, AddressOf Grid_MouseDown
            AddHandler Grid(I).Scroll, AddressOf Grid_Scroll
            AddHandler Grid(I).GotFocus, AddressOf Grid_GotFocus
            AddHandler Grid(I).CurrentCellChanged, AddressOf Grid_CurrentCellChanged
            AddHandler Grid(I).DoubleClick, AddressOf Grid_DoubleClick
        Next
        ' MouseUp handlers are added only in design mode. The label loop runs through UBound,
        ' while the button loop again stops one short.
        If Glo_Diseño Then
            For I = 0 To UBound(MLbl)
                AddHandler MLbl(I).MouseUp, AddressOf Label_MouseUp
            Next
            For I = 0 To UBound(MBot) - 1
                AddHandler MBot(I).MouseUp, AddressOf Boton_MouseUp
            Next
        End If
        ' Both message boxes share one TextChanged handler.
        AddHandler Msg2.TextChanged, AddressOf MSG_Text_TextChanged
        AddHandler Msg1.TextChanged, AddressOf MSG_Text_TextChanged
    End Sub

#End Region

#Region "VentanasBotones+++"
    Private Sub Boton_MouseEnter(sender As Object, e As EventArgs)
        Dim Tam As Single
        Dim Nomb As String
        ' The hover size is 10% larger than the button's stored fta: 10 becomes 11. An empty value
        ' falls back to 7.
        Tam = sender.fta * 1.1
        If Nada(Tam, True) Then
            Tam = "7"
        End If
        Nomb = sender.font.fontfamily.ToString
        ' On "W" screens the size is used as is; on other screens it is scaled through Resolu. The
        ' hover font is always bold.
        If EstFrm = "W" Then
            sender.font = New Font(Nomb, Tam, FontStyle.Bold)
        Else
            sender.font = New Font(Nomb, Resolu(Tam, "X", PantaOriginalX, PantaOriginalY, "BOTFONTSIZE"), FontStyle.Bold)
        End If
    End Sub

    Private Sub Boton_MouseLeave(sender As Object, e As EventArgs)
        Dim Tam As Single
        Dim Nomb As String
        ' MouseLeave restores the font from the stored fta, with no 10% growth, falling back to 7
        ' when empty.
        Tam = sender.fta
        If Nada(Tam, True) Then
            Tam = 7
        End If
        Nomb = sender.font.fontfamily.ToString
        If Not Nada(Nomb, False) Then
            Dim I As FontStyle
            If sender.fti = "1" Then I = FontStyle.Bold
            If sender.fti = "2" Then I = FontStyle.Italic
            If sender.fti = "3" Or Nada(sender.fti, False) Then I = FontStyle.Regular
            If sender.fti = "4" Then I = FontStyle.Strikeout
            If sender.fti = "5" Then I = FontStyle.Underline
            If sender.fti = "6" Then I = FontStyle.Bold Or FontStyle.Underline
            If sender.fti = "7" Then I = FontStyle.Bold Or FontStyle.Italic Or FontStyle.Underline
            If sender.fti = "8" Then I = FontStyle.Italic Or FontStyle.Underline
            If sender.fti = "9" Then I = FontStyle.Bold Or FontStyle.Italic
            ' The restore uses the same "W" rule as MouseEnter, so the two handlers scale the size
            ' the same way.
            If EstFrm = "W" Then
                sender.Font = New Font(Nomb, Tam, I)
            Else
                sender.Font = New Font(Nomb, Resolu(Tam, "X", PantaOriginalX, PantaOriginalY, "BOTFONTSIZE"), I)
            End If
        End If
    End Sub

#End Region
End Class
