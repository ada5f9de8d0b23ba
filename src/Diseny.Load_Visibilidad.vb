' Lets the designer edit visibility, default value and order for the label, text box and button of
' the screen chosen in Forms(Form), and show or enable every control on that screen. Diseny_Load
' wires the shared handlers for the three editor groups (Lbl, Txt, Bot), and each handler branches
' on TipoControl to act on the group being edited. An edit is written to three places in turn: the
' Objetos entry found by Busca_Objeto, the live control on the panel or on a tab page, and the
' matching row in DsLBL, DsTXT or DsBOT. The Activando flag stops that write-back while the fields
' are being filled, and Pend_Grabar counts each object the first time it is modified. The Vis text
' boxes and their S/N radio buttons keep each other in step through their change events.
Partial Public Class Diseny
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' When Enter is pressed in a height box, applies both sizes through Tamaño, passing the
    ''' horizontal value first, unless Nada reports either box as empty. Focus then returns to the
    ''' matching width box with its whole text selected, so the next width can be typed straight
    ''' over it.
    ''' </summary>
    Private Sub Tver_KeyUp(sender As Object, e As KeyEventArgs)
        Select Case TipoControl
            Case "LBL"
                If e.KeyValue = Keys.Enter Then
                    If Not Nada(LblThor.Text, True) And Not Nada(LblTver.Text, True) Then Call Tamaño(LblThor.Text, LblTver.Text)
                    LblThor.Focus() : LblThor.SelectionStart = 0 : LblThor.SelectionLength = Len(LblThor.Text)
                End If
            Case "TXT"
                If e.KeyValue = Keys.Enter Then
                    If Not Nada(TxtThor.Text, True) And Not Nada(TxtTver.Text, True) Then Call Tamaño(TxtThor.Text, TxtTver.Text)
                    TxtThor.Focus() : TxtThor.SelectionStart = 0 : TxtThor.SelectionLength = Len(TxtThor.Text)
                End If
            Case "BOT"
                If e.KeyValue = Keys.Enter Then
                    If Not Nada(BotThor.Text, True) And Not Nada(BotTver.Text, True) Then Call Tamaño(BotThor.Text, BotTver.Text)
                    BotThor.Focus() : BotThor.SelectionStart = 0 : BotThor.SelectionLength = Len(BotThor.Text)
                End If
        End Select
    End Sub

    Private Sub Diseny_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load
        ' Form = -1 means no screen has been chosen yet, and the buttons below check for this. The
        ' counter of objects waiting to be saved starts at zero.
        Form = -1 : Pend_Grabar = 0
        ' The Lbl, Txt and Bot groups share one handler per property, so each handler must read
        ' TipoControl to know which group's controls to use. Several handlers are attached only to
        ' the groups that have that field.
        AddHandler LblTexto.TextChanged, AddressOf Texto_TextChanged
        AddHandler LblVis.TextChanged, AddressOf Vis_TextChanged
        AddHandler LblVisS.CheckedChanged, AddressOf VisS_CheckedChanged
        AddHandler LblVisN.CheckedChanged, AddressOf VisN_CheckedChanged
        AddHandler LblHor.KeyUp, AddressOf Hor_KeyUp
        AddHandler LblVer.KeyUp, AddressOf Ver_KeyUp
        AddHandler LblThor.KeyUp, AddressOf Thor_KeyUp
        AddHandler LblTver.KeyUp, AddressOf Tver_KeyUp
        AddHandler LblCol.TextChanged, AddressOf Col_TextChanged
        AddHandler LblCof.TextChanged, AddressOf Cof_TextChanged
        AddHandler LblFno.TextChanged, AddressOf Fno_TextChanged
        AddHandler LblFti.TextChanged, AddressOf Fti_TextChanged
        AddHandler LblFta.TextChanged, AddressOf Fta_TextChanged
        AddHandler LblTab.TextChanged, AddressOf Tab_TextChanged

        AddHandler TxtDefecto.TextChanged, AddressOf Defecto_TextChanged
        AddHandler TxtOrden.TextChanged, AddressOf Orden_TextChanged
        AddHandler TxtVis.TextChanged, AddressOf Vis_TextChanged
        AddHandler TxtVisS.CheckedChanged, AddressOf VisS_CheckedChanged
        AddHandler TxtVisN.CheckedChanged, AddressOf VisN_CheckedChanged
        AddHandler TxtHor.KeyUp, AddressOf Hor_KeyUp
        AddHandler TxtVer.KeyUp, AddressOf Ver_KeyUp
        AddHandler TxtThor.KeyUp, AddressOf Thor_KeyUp
        AddHandler TxtTver.KeyUp, AddressOf Tver_KeyUp
        AddHandler TxtCol.TextChanged, AddressOf Col_TextChanged
        AddHandler TxtCof.TextChanged, AddressOf Cof_TextChanged
        AddHandler TxtAct.TextChanged, AddressOf Act_TextChanged
        AddHandler TxtFno.TextChanged, AddressOf Fno_TextChanged
        AddHandler TxtFti.TextChanged, AddressOf Fti_TextChanged
        AddHandler TxtFta.TextChanged, AddressOf Fta_TextChanged
        AddHandler TxtTab.TextChanged, AddressOf Tab_TextChanged

        AddHandler BotTexto.TextChanged, AddressOf Texto_TextChanged
        AddHandler BotOrden.TextChanged, AddressOf Orden_TextChanged
        AddHandler BotVis.TextChanged, AddressOf Vis_TextChanged
        AddHandler BotVisS.CheckedChanged, AddressOf VisS_CheckedChanged
        AddHandler BotVisN.CheckedChanged, AddressOf VisN_CheckedChanged
        AddHandler BotHor.KeyUp, AddressOf Hor_KeyUp
        AddHandler BotVer.KeyUp, AddressOf Ver_KeyUp
        AddHandler BotThor.KeyUp, AddressOf Thor_KeyUp
        AddHandler BotTver.KeyUp, AddressOf Tver_KeyUp
        AddHandler BotCol.TextChanged, AddressOf Col_TextChanged
        AddHandler BotCof.TextChanged, AddressOf Cof_TextChanged
        AddHandler BotAct.TextChanged, AddressOf Act_TextChanged
        AddHandler BotFno.TextChanged, AddressOf Fno_TextChanged
        AddHandler BotFti.TextChanged, AddressOf Fti_TextChanged
        AddHandler BotFta.TextChanged, AddressOf Fta_TextChanged
        AddHandler BotTab.TextChanged, AddressOf Tab_TextChanged
    End Sub


    ''' <summary>
    ''' Sets every control on the chosen screen to visible, including those on tab pages, whatever
    ''' its stored VISSN value. VisNormal_Click undoes this.
    ''' </summary>
    Private Sub VisualizaTodo_Click(sender As Object, e As EventArgs) Handles VisualizaTodo.Click
        Dim Num, J As Integer
        If Form = -1 Then
            MsgBox("Elija una pantalla") : Exit Sub
        Else
            For J = 0 To Forms(Form).Panta.Controls.Count - 1
                Forms(Form).Panta.Controls(J).Visible = True
            Next
            ' Tab pages are walked only when the screen reports Tabs > 0, since their controls do
            ' not sit in Panta.Controls.
            If Forms(Form).Panta.Tabs > 0 Then
                For Num = 0 To Forms(Form).Panta.Tab.TabPages.Count - 1
                    For J = 0 To Forms(Form).Panta.Tab.TabPages(Num).Controls.Count - 1
                        Forms(Form).Panta.Tab.TabPages(Num).Controls(J).Visible = True
                    Next
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Enables every control on the chosen screen and on its tab pages. With no screen chosen it
    ''' shows the message and returns before any Forms(Form) access.
    ''' </summary>
    Private Sub HabilitaTodo_Click(sender As Object, e As EventArgs) Handles HabilitaTodo.Click
        Dim Num, J As Integer
        If Form = -1 Then
            MsgBox("Elija una pantalla") : Exit Sub
        End If
        For J = 0 To Forms(Form).Panta.Controls.Count - 1
            Forms(Form).Panta.Controls(J).Enabled = True
        Next
        If Forms(Form).Panta.Tabs > 0 Then
            For Num = 0 To Forms(Form).Panta.Tab.TabPages.Count - 1
                For J = 0 To Forms(Form).Panta.Tab.TabPages(Num).Controls.Count - 1
                    Forms(Form).Panta.Tab.TabPages(Num).Controls(J).Enabled = True
                Next
            Next
        End If
    End Sub

    ''' <summary>
    ''' Runs when a Vis box changes. The Me.Visible guard makes it do nothing while the form is
    ''' still loading. It first moves the S/N radio pair to match the text: "N" checks N, and any
    ''' other value, empty included, checks S.
    ''' </summary>
    Private Sub Vis_TextChanged(sender As Object, e As EventArgs)
        If Me.Visible Then
            Dim Num, I As Integer
            Dim Filas() As DataRow
            If sender.TEXT = "N" Then
                Select Case TipoControl
                    Case "LBL"
                        LblVisN.Checked = True : LblVisS.Checked = False
                    Case "TXT"
                        TxtVisN.Checked = True : TxtVisS.Checked = False
                    Case "BOT"
                        BotVisN.Checked = True : BotVisS.Checked = False
                End Select
            Else
                Select Case TipoControl
                    Case "LBL"
                        LblVisN.Checked = False : LblVisS.Checked = True
                    Case "TXT"
                        TxtVisN.Checked = False : TxtVisS.Checked = True
                    Case "BOT"
                        BotVisN.Checked = False : BotVisS.Checked = True
                End Select
            End If
            ' The write-back is skipped while Activando is set, so filling the fields for a
            ' selected object does not mark it modified or change its data.
            If Not Activando Then
                If TipoControl <> "" Then
                    I = Busca_Objeto(Pantalla, NombreControl)
                    ' Only an index above zero is treated as a found object, so entry 0 of Objetos
                    ' is never edited here.
                    If I > 0 Then
                        If sender.Text = "S" Then
                            Objetos(I).VisSN = True
                        Else
                            Objetos(I).VisSN = False
                        End If
                        ' Campos_Tab returns 0 for a control placed directly on the panel, and
                        ' otherwise a 1-based tab number. Tab 2, for example, reads TabPages(1).
                        ' Campos_Ind then gives the control's position inside that container.
                        Num = Campos_Tab(Objetos(I).Caption)
                        If Num = 0 Then
                            Forms(Form).Panta.Controls(Campos_Ind(Objetos(I).Caption)).Visible = Objetos(I).VisSN
                            ' The flag is also stored on the control itself through late binding,
                            ' because VisNormal_Click later restores visibility from this VISSN
                            ' property.
                            CObj(Forms(Form).Panta.Controls(Campos_Ind(Objetos(I).Caption))).VISSN = Objetos(I).VisSN
                        Else
                            Forms(Form).Panta.Tab.TabPages(Num - 1).Controls(Campos_Ind(Objetos(I).Caption)).Visible = Objetos(I).VisSN
                            CObj(Forms(Form).Panta.Tab.TabPages(Num - 1).Controls(Campos_Ind(Objetos(I).Caption))).VISSN = Objetos(I).VisSN
                        End If

                        ' Modificado ensures each object adds to Pend_Grabar only once, however
                        ' many of its fields are edited. The warning is shown on every new object
                        ' once the count passes 20, so it first appears at 21.
                        If Objetos(I).Modificado = False Then
                            Objetos(I).Modificado = True
                            Pend_Grabar = Pend_Grabar + 1
                            If Pend_Grabar > 20 Then MsgBox("AVISO: Tiene " & Pend_Grabar & " objetos modificados en el diseñador de pantallas pendientes de grabar")
                        End If
                        Select Case TipoControl
                            Case "LBL"
                                ' The row is matched by screen and NombreOk. Only the first match
                                ' is updated, and if none is found the dataset is left as it was,
                                ' although the object and the control have already changed.
                                Filas = DsLBL.Tables(0).Select("FRMLBL = '" & Objetos(I).Pantalla & "' AND NOMLBL = '" & Objetos(I).NombreOk & "'")
                                If UBound(Filas) > -1 Then
                                    If Objetos(I).VisSN Then
                                        Filas(0)("VISLBL") = "S"
                                    Else
                                        Filas(0)("VISLBL") = "N"
                                    End If
                                End If
                            Case "TXT"
                                Filas = DsTXT.Tables(0).Select("FRMTXT = '" & Objetos(I).Pantalla & "' AND NOMTXT = '" & Objetos(I).NombreOk & "'")
                                If UBound(Filas) > -1 Then
                                    If Objetos(I).VisSN Then
                                        Filas(0)("VISTXT") = "S"
                                    Else
                                        Filas(0)("VISTXT") = "N"
                                    End If
                                End If
                            Case "BOT"
                                Filas = DsBOT.Tables(0).Select("FRMBOT = '" & Objetos(I).Pantalla & "' AND NOMBOT = '" & Objetos(I).NombreOk & "'")
                                If UBound(Filas) > -1 Then
                                    If Objetos(I).VisSN Then
                                        Filas(0)("VISBOT") = "S"
                                    Else
                                        Filas(0)("VISBOT") = "N"
                                    End If
                                End If
                        End Select
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Turns the S radio into the Vis text: checked gives "S" and unchecked gives "N". The text
    ''' change then runs Vis_TextChanged, which sets the radios again. This stops once the values no
    ''' longer change, since setting an unchanged Checked or Text value raises no event.
    ''' </summary>
    Private Sub VisS_CheckedChanged(sender As Object, e As EventArgs)
        Select Case TipoControl
            Case "LBL"
                If sender.Checked Then
                    LblVis.Text = "S"
                Else
                    LblVis.Text = "N"
                End If
            Case "TXT"
                If sender.Checked Then
                    TxtVis.Text = "S"
                Else
                    TxtVis.Text = "N"
                End If
            Case "BOT"
                If sender.Checked Then
                    BotVis.Text = "S"
                Else
                    BotVis.Text = "N"
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Mirror of VisS_CheckedChanged, where N checked gives "N". When one radio in the pair flips,
    ''' both handlers fire and write the same letter.
    ''' </summary>
    Private Sub VisN_CheckedChanged(sender As Object, e As EventArgs)
        Select Case TipoControl
            Case "LBL"
                If sender.Checked Then
                    LblVis.Text = "N"
                Else
                    LblVis.Text = "S"
                End If
            Case "TXT"
                If sender.Checked Then
                    TxtVis.Text = "N"
                Else
                    TxtVis.Text = "S"
                End If
            Case "BOT"
                If sender.Checked Then
                    BotVis.Text = "N"
                Else
                    BotVis.Text = "S"
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Restores each control's stored visibility from its VISSN property, reversing
    ''' VisualizaTodo_Click. Only controls whose type name contains MILABEL, MITEXTBOX or MIBUTTON
    ''' are touched, compared in upper case, so other controls keep their current state.
    ''' </summary>
    Private Sub VisNormal_Click(sender As Object, e As EventArgs) Handles VisNormal.Click
        Dim Num, J As Integer
        Dim Obj As Object
        If Form = -1 Then
            MsgBox("Elija una pantalla") : Exit Sub
        End If
        For J = 0 To Forms(Form).Panta.Controls.Count - 1
            Obj = Forms(Form).Panta.Controls(J)
            ' Obj is typed As Object, so nombre and VISSN are resolved at run time and must exist
            ' on these control types.
            If InStr(UCase(Obj.GetType.ToString), "MILABEL") > 0 Or
                InStr(UCase(Obj.GetType.ToString), "MITEXTBOX") > 0 Or
                InStr(UCase(Obj.GetType.ToString), "MIBUTTON") > 0 Then
                'No visu ENL_
                If Mid(Obj.nombre, 1, 4) <> "ENL_" Then Forms(Form).Panta.Controls(J).Visible = Obj.VISSN
            End If
        Next
        If Forms(Form).Panta.Tabs > 0 Then
            For Num = 0 To Forms(Form).Panta.Tab.TabPages.Count - 1
                For J = 0 To Forms(Form).Panta.Tab.TabPages(Num).Controls.Count - 1
                    Obj = Forms(Form).Panta.Tab.TabPages(Num).Controls(J)
                    If InStr(UCase(Obj.GetType.ToString), "MILABEL") > 0 Or
                        InStr(UCase(Obj.GetType.ToString), "MITEXTBOX") > 0 Or
                        InStr(UCase(Obj.GetType.ToString), "MIBUTTON") > 0 Then
                        'No visu ENL_
                        If Mid(Obj.nombre, 1, 4) <> "ENL_" Then Forms(Form).Panta.Tab.TabPages(Num).Controls(J).Visible = Obj.VISSN
                    End If
                Next
            Next
        End If
    End Sub

    ''' <summary>
    ''' Copies an edited default value into the object and into the live control's DEF property, and
    ''' marks the object modified in the same way as the visibility edit. Only text boxes have a
    ''' dataset column for it, so a label or button changes only in memory.
    ''' </summary>
    Private Sub Defecto_TextChanged(sender As Object, e As EventArgs)
        If Not Activando Then
            If TipoControl <> "" Then
                Dim Num, I As Integer
                I = Busca_Objeto(Pantalla, NombreControl)
                If I > 0 Then
                    Objetos(I).Defecto = sender.Text
                    Num = Campos_Tab(Objetos(I).Caption)
                    If Num = 0 Then
                        CObj(Forms(Form).Panta.Controls(Campos_Ind(Objetos(I).Caption))).DEF = Objetos(I).Defecto
                    Else
                        CObj(Forms(Form).Panta.Tab.TabPages(Num - 1).Controls(Campos_Ind(Objetos(I).Caption))).DEF = Objetos(I).Defecto
                    End If
                    If Objetos(I).Modificado = False Then
                        Objetos(I).Modificado = True
                        Pend_Grabar = Pend_Grabar + 1
                        If Pend_Grabar > 20 Then MsgBox("AVISO: Tiene " & Pend_Grabar & " objetos modificados en el diseñador de pantallas pendientes de grabar")
                    End If
                    ' For other control types this step is skipped and no DataRow is touched.
                    If TipoControl = "TXT" Then
                        Dim Filas() As DataRow
                        Filas = DsTXT.Tables(0).Select("FRMTXT = '" & Objetos(I).Pantalla & "' AND NOMTXT = '" & Objetos(I).NombreOk & "'")
                        If UBound(Filas) > -1 Then
                            Filas(0)("DEFTXT") = sender.Text
                        End If
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Copies an edited order value into the object, the control's ORD property and the dataset.
    ''' Text boxes and buttons each have their own ORD column, while labels have none and change
    ''' only in memory and on the control.
    ''' </summary>
    Private Sub Orden_TextChanged(sender As Object, e As EventArgs)
        If Not Activando Then
            If TipoControl <> "" Then
                Dim Num, I As Integer
                I = Busca_Objeto(Pantalla, NombreControl)
                If I > 0 Then
                    ' sender.Text is assigned without any check, so whatever conversion the Orden
                    ' member's type needs happens implicitly at this point.
                    Objetos(I).Orden = sender.Text
                    Num = Campos_Tab(Objetos(I).Caption)
                    If Num = 0 Then
                        CObj(Forms(Form).Panta.Controls(Campos_Ind(Objetos(I).Caption))).ORD = Objetos(I).Orden
                    Else
                        CObj(Forms(Form).Panta.Tab.TabPages(Num - 1).Controls(Campos_Ind(Objetos(I).Caption))).ORD = Objetos(I).Orden
                    End If
                    If Objetos(I).Modificado = False Then
                        Objetos(I).Modificado = True
                        Pend_Grabar = Pend_Grabar + 1
                        If Pend_Grabar > 20 Then MsgBox("AVISO: Tiene " & Pend_Grabar & " objetos modificados en el diseñador de pantallas pendientes de grabar")
                    End If
                    Dim Filas() As DataRow
                    Select Case TipoControl
                        Case "TXT"
                            Filas = DsTXT.Tables(0).Select("FRMTXT = '" & Objetos(I).Pantalla & "' AND NOMTXT = '" & Objetos(I).NombreOk & "'")
                            If UBound(Filas) > -1 Then
                                Filas(0)("ORDTXT") = sender.Text
                            End If
                        Case "BOT"
                            Filas = DsBOT.Tables(0).Select("FRMBOT = '" & Objetos(I).Pantalla & "' AND NOMBOT = '" & Objetos(I).NombreOk & "'")
                            If UBound(Filas) > -1 Then
                                Filas(0)("ORDBOT") = sender.Text
                            End If
                    End Select
                End If
            End If
        End If
    End Sub

End Class
