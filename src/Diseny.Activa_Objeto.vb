' Keeps an in-memory list, Objetos, of screen controls being edited in a form designer, and shows
' the chosen control's properties in the LBL, TXT or BOT tab of this editor. Activa_Objeto stores
' the current screen, form index, control type and name in shared fields. It adds the control to
' Objetos the first time it is seen, then copies the stored values into the editor fields.
' Texto_TextChanged reads those shared fields to find the entry again. It pushes edited text to
' the live control on Forms(Form), to Objetos and to the matching row of DsLBL, DsTXT or DsBOT.
' The Activando flag keeps the handler from reacting while Activa_Objeto fills the editor.
Partial Public Class Diseny
    Inherits System.Windows.Forms.Form

#Region "Procesos Publicos"

    ''' <summary>
    ''' Must run before any edit, because Texto_TextChanged relies on the Pantalla, Form,
    ''' TipoControl and NombreControl fields set here. Obj is read late-bound, so it needs the
    ''' members used below (NOMBRE, location, SIZE, Amed, COL and so on), or the call fails at run
    ''' time.
    ''' </summary>
    Public Sub Activa_Objeto(ByVal WPantalla As String, ByVal IdPantalla As String, ByVal Nombre As String, ByVal Obj As Object, ByVal AnchoPantalla As Integer, ByVal AltoPantalla As Integer, ByVal EstFrm As String)
        Dim J As Int16
        Pantalla = WPantalla
        Form = CShort(IdPantalla)
        ' The first three characters of the name give the control type, so a name like
        ' "LBLCLIENTE" is handled as "LBL". Other prefixes leave the tab page unchanged and fill
        ' no editor fields.
        TipoControl = Mid(Nombre, 1, 3)
        NombreControl = Nombre
        Select Case TipoControl
            Case "LBL"
                LblControl = Nombre
                Me.TabControl1.SelectedIndex = 0
                Me.LblTexto.Focus()
            Case "TXT"
                TxtControl = Nombre
                Me.TabControl1.SelectedIndex = 1
            Case "BOT"
                BotControl = Nombre
                Me.TabControl1.SelectedIndex = 2
                Me.BotTexto.Focus()
        End Select
        Me.PanCon.Text = "(" & Pantalla & ") " & Nombre

        ' The search starts at index 1, so slot 0 of Objetos is never matched. A match jumps
        ' straight to Encontrado, so a control is added only once per screen and name pair.
        For J = 1 To UBound(Objetos)
            If Objetos(J).Pantalla = WPantalla And Nombre = Objetos(J).Nombre Then GoTo Encontrado
        Next J

        'Si el control subido es del tipo BOTC_, no lo subo.
        If Mid(Nombre, 1, 5) = "BOTC_" Then Exit Sub

        ' The array grows by one slot, and every following assignment targets that new last slot
        ' through UBound.
        ReDim Preserve Objetos(UBound(Objetos) + 1)
        Objetos(UBound(Objetos)).Nombre = Nombre
        Objetos(UBound(Objetos)).NombreOk = Obj.NOMBRE
        Objetos(UBound(Objetos)).Pantalla = WPantalla
        Objetos(UBound(Objetos)).Modificado = False 'Para controlar los que he modificado en local.
        Objetos(UBound(Objetos)).Caption = Obj.caption
        ' Position and size are stored as Resolu_Real returns them for this screen width and axis
        ' tag, not as the raw control values. AnchoPantalla and AltoPantalla are kept as well, so
        ' the entry carries the screen size it was measured on.
        Objetos(UBound(Objetos)).PosX = Resolu_Real(Obj.location.x, AnchoPantalla, "X")
        Objetos(UBound(Objetos)).PosY = Resolu_Real(Obj.location.y, AnchoPantalla, "Y")
        Objetos(UBound(Objetos)).TamX = Resolu_Real(Obj.SIZE.WIDTH, AnchoPantalla, "X")
        Objetos(UBound(Objetos)).TamY = Resolu_Real(Obj.SIZE.HEIGHT, AnchoPantalla, "Y")
        Objetos(UBound(Objetos)).Text = Obj.text
        Objetos(UBound(Objetos)).VisSN = Obj.VisSN

        ' The A medida radio buttons are set here for a new entry and set again after Encontrado
        ' from the stored value.
        Objetos(UBound(Objetos)).Amed = Obj.Amed
        If Obj.Amed Then
            Me.AmedidaS.Checked = True
            Me.AmedidaN.Checked = False
        Else
            Me.AmedidaS.Checked = False
            Me.AmedidaN.Checked = True
        End If

        Objetos(UBound(Objetos)).AnchoPanta = AnchoPantalla
        Objetos(UBound(Objetos)).AltoPanta = AltoPantalla

        Select Case TipoControl
            Case "LBL"
                ' For labels, NombreOk comes from the name rather than from Obj.NOMBRE. For
                ' "LBLCLIENTE", Mid from position 4 for 10 characters gives "CLIENTE".
                ' Texto_TextChanged uses this value to find the NOMLBL row.
                Objetos(UBound(Objetos)).NombreOk = Trim(Mid(Nombre, 4, 10))
                Objetos(UBound(Objetos)).Col = Obj.COL
                Objetos(UBound(Objetos)).Cof = Obj.COF
                Objetos(UBound(Objetos)).Fno = Obj.FNO
                Objetos(UBound(Objetos)).Fti = Obj.FTI
                ' Tabulador del objeto
                Objetos(UBound(Objetos)).Tab = Format(Campos_Tab(Obj.Caption), "00")
                Objetos(UBound(Objetos)).EstFrm = EstFrm
                ' With EstFrm "W", the font size is taken from Obj.Fta as it is. Otherwise the
                ' real font size is truncated with Int (9.75 becomes 9) and then passed through
                ' Resolu_Real with the "FTA" tag.
                If Objetos(UBound(Objetos)).EstFrm = "W" Then
                    Objetos(UBound(Objetos)).Fta = Obj.Fta
                Else
                    Objetos(UBound(Objetos)).Fta = Int(Obj.Font.size)
                    Objetos(UBound(Objetos)).Fta = Resolu_Real(CInt(Objetos(UBound(Objetos)).Fta), Objetos(UBound(Objetos)).AnchoPanta, "FTA")
                End If
            Case "TXT"
                Objetos(UBound(Objetos)).Defecto = Obj.DEF
                Objetos(UBound(Objetos)).Orden = Obj.ORD
                Objetos(UBound(Objetos)).Col = Obj.COL
                Objetos(UBound(Objetos)).Cof = Obj.COF

                Objetos(UBound(Objetos)).Act = Obj.ACT
                Objetos(UBound(Objetos)).Fno = Obj.FNO
                Objetos(UBound(Objetos)).Fti = Obj.FTI
                Objetos(UBound(Objetos)).EstFrm = EstFrm
                If Objetos(UBound(Objetos)).EstFrm = "W" Then
                    Objetos(UBound(Objetos)).Fta = Obj.Fta
                Else
                    Objetos(UBound(Objetos)).Fta = Int(Obj.Font.size)
                    Objetos(UBound(Objetos)).Fta = Resolu_Real(CInt(Objetos(UBound(Objetos)).Fta), Objetos(UBound(Objetos)).AnchoPanta, "FTA")
                End If
                ' Tabulador del objeto
                Objetos(UBound(Objetos)).Tab = Format(Campos_Tab(Obj.Caption), "00")
            Case "BOT"
                Objetos(UBound(Objetos)).Orden = Obj.ORD
                Objetos(UBound(Objetos)).Col = Obj.COL
                Objetos(UBound(Objetos)).Cof = Obj.COF
                Objetos(UBound(Objetos)).Act = Obj.ACT
                Objetos(UBound(Objetos)).Fno = Obj.FNO
                Objetos(UBound(Objetos)).Fti = Obj.FTI
                Objetos(UBound(Objetos)).EstFrm = EstFrm
                If Objetos(UBound(Objetos)).EstFrm = "W" Then
                    Objetos(UBound(Objetos)).Fta = Obj.Fta
                Else
                    Objetos(UBound(Objetos)).Fta = Int(Obj.Font.size)
                    Objetos(UBound(Objetos)).Fta = Resolu_Real(CInt(Objetos(UBound(Objetos)).Fta), Objetos(UBound(Objetos)).AnchoPanta, "FTA")
                End If
                ' Tabulador del objeto
                Objetos(UBound(Objetos)).Tab = Format(Campos_Tab(Obj.Caption), "00")
        End Select
' Reached both when the control was already listed and right after a new entry is appended.
Encontrado:
        ' While Activando is True, Texto_TextChanged returns at once. Filling LblTexto, TxtDefecto
        ' or BotTexto below would otherwise count as a user edit and mark the entry as modified.
        Activando = True
        ' The index is looked up again because the jump to Encontrado skips past the loop
        ' variable. A result of 0 or less leaves the editor fields as they were.
        J = Busca_Objeto(WPantalla, Nombre)
        If J > 0 Then
            Form = CShort(IdPantalla)
            Me.PanCon.Text = "(" & Pantalla & ") " & Nombre
            TipoControl = Mid(Nombre, 1, 3)
            NombreControl = Nombre
            Select Case TipoControl
                Case "LBL"
                    If Objetos(J).Amed = True Then
                        Me.AmedidaS.Checked = True
                        Me.AmedidaN.Checked = False
                        Me.LblAviso.Text = "*** A MEDIDA CFGPRE ***"
                    Else
                        Me.AmedidaS.Checked = False
                        Me.AmedidaN.Checked = True
                        Me.LblAviso.Text = ""
                    End If
                    Me.LblTexto.Text = Objetos(J).Text
                    If Objetos(J).VisSN = True Then
                        Me.LblVis.Text = "S"
                    Else
                        Me.LblVis.Text = "N"
                    End If
                    Me.LblHor.Text = CStr(Objetos(J).PosX)
                    Me.LblVer.Text = CStr(Objetos(J).PosY)
                    Me.LblThor.Text = CStr(Objetos(J).TamX)
                    Me.LblTver.Text = CStr(Objetos(J).TamY)
                    Me.LblCol.Text = Objetos(J).Col
                    Me.LblCof.Text = Objetos(J).Cof
                    Me.LblFno.Text = Objetos(J).Fno
                    Me.LblFti.Text = Objetos(J).Fti
                    Me.LblFta.Text = CStr(Objetos(J).Fta)
                    Me.LblTab.Text = Format(Campos_Tab(Objetos(J).Caption), "00")
                Case "TXT"
                    If Objetos(J).Amed = True Then
                        Me.AmedidaS.Checked = True
                        Me.AmedidaN.Checked = False
                        Me.TxtAviso.Text = "*** A MEDIDA CFGPRE ***"
                    Else
                        Me.AmedidaS.Checked = False
                        Me.AmedidaN.Checked = True
                        Me.TxtAviso.Text = ""
                    End If
                    Me.TxtDefecto.Text = Objetos(J).Defecto
                    Me.TxtOrden.Text = Objetos(J).Orden
                    If Objetos(J).VisSN = True Then
                        Me.TxtVis.Text = "S"
                    Else
                        Me.TxtVis.Text = "N"
                    End If
                    Me.TxtHor.Text = CStr(Objetos(J).PosX)
                    Me.TxtVer.Text = CStr(Objetos(J).PosY)
                    Me.TxtThor.Text = CStr(Objetos(J).TamX)
                    Me.TxtTver.Text = CStr(Objetos(J).TamY)
                    Me.TxtCol.Text = Objetos(J).Col
                    Me.TxtCof.Text = Objetos(J).Cof
                    Me.TxtAct.Text = Objetos(J).Act
                    Me.TxtFno.Text = Objetos(J).Fno
                    Me.TxtFti.Text = Objetos(J).Fti
                    Me.TxtFta.Text = CStr(Objetos(J).Fta)
                    Me.TxtTab.Text = CStr(Campos_Tab(Objetos(J).Caption))
                Case "BOT"
                    If Objetos(J).Amed = True Then
                        Me.AmedidaS.Checked = True
                        Me.AmedidaN.Checked = False
                        Me.BotAviso.Text = "*** A MEDIDA CFGPRE ***"
                    Else
                        Me.AmedidaS.Checked = False
                        Me.AmedidaN.Checked = True
                        Me.BotAviso.Text = ""
                    End If
                    Me.BotTexto.Text = Objetos(J).Text
                    Me.BotOrden.Text = Objetos(J).Orden
                    If Objetos(J).VisSN = True Then
                        Me.BotVis.Text = "S"
                    Else
                        Me.BotVis.Text = "N"
                    End If
                    Me.BotHor.Text = CStr(Objetos(J).PosX)
                    Me.BotVer.Text = CStr(Objetos(J).PosY)
                    Me.BotThor.Text = CStr(Objetos(J).TamX)
                    Me.BotTver.Text = CStr(Objetos(J).TamY)
                    Me.BotCol.Text = Objetos(J).Col
                    Me.BotCof.Text = Objetos(J).Cof
                    Me.BotAct.Text = Objetos(J).Act
                    Me.BotFno.Text = Objetos(J).Fno
                    Me.BotFti.Text = Objetos(J).Fti
                    Me.BotFta.Text = CStr(Objetos(J).Fta)
                    Me.BotTab.Text = Format(Campos_Tab(Objetos(J).Caption), "00")
            End Select
        End If
        ' Reset so that later typing in the editor fields is handled as a real edit.
        Activando = False
    End Sub

#End Region

#Region "Funciones Privadas"

    ''' <summary>
    ''' Reads the new text late-bound from sender, so it works for any control with a Text property.
    ''' It uses the control that was last selected through Activa_Objeto, not the sender, to decide
    ''' which entry to update.
    ''' </summary>
    Private Sub Texto_TextChanged(sender As Object, e As EventArgs)
        'Aquí voy a actualizar los cambios en los objetos
        Dim J, Tab As Int16
        Dim DRow() As DataRow

        ' Does nothing while Activa_Objeto is filling fields, or before any control has been
        ' selected.
        If Activando = True Then Exit Sub
        If TipoControl = "" Then Exit Sub

        ' An index of 0 or less means the selected control is not in Objetos, so nothing is
        ' changed.
        J = Busca_Objeto(Pantalla, NombreControl)
        If J <= 0 Then Exit Sub
        Tab = Campos_Tab(Objetos(J).Caption)
        ' Tab 0 means the control sits directly on Forms(Form).Panta. Tab n means it sits on tab
        ' page n-1 of Panta.TAB, so tab 1 uses TabPages(0). Campos_Ind of the caption gives its
        ' index inside that container.
        If Tab = 0 Then
            Forms(Form).Panta.Controls(Campos_Ind(Objetos(J).Caption)).Text = Trim(sender.Text)
        Else
            Forms(Form).Panta.TAB.TabPages(Tab - 1).Controls(Campos_Ind(Objetos(J).Caption)).Text = Trim(sender.Text)
        End If

        'Activo cuando he modificado un objeto, para grabar en la BD.
        If Objetos(J).Modificado = False Then
            Objetos(J).Modificado = True
            Pend_Grabar = Pend_Grabar + 1
            If Pend_Grabar > 20 Then MsgBox("AVISO: Tiene " & Pend_Grabar & " objetos modificados en el diseñador de pantallas pendientes de grabar")
        End If

        'Grabo en el arrayObjetos el texto modificado para que quede grabado si se sale de la pantalla.
        Objetos(J).Text = Trim(sender.Text)

        'MODIFICO EL QRY con los cambios que se hagan.
        Select Case TipoControl
            Case "LBL"
                ' The filter is built from the screen and the NombreOk value in single quotes.
                ' Only the first matching row is updated, and if no row matches, only the live
                ' control and Objetos carry the change.
                DRow = DsLBL.Tables(0).Select("FRMLBL = '" & Objetos(J).Pantalla & "' AND NOMLBL = '" & Objetos(J).NombreOk & "'")
                If UBound(DRow) > -1 Then
                    DRow(0)("TXTLBL") = Objetos(J).Text
                End If
            Case "TXT"
                DRow = DsTXT.Tables(0).Select("FRMTXT = '" & Objetos(J).Pantalla & "' AND NOMTXT = '" & Objetos(J).NombreOk & "'")
                If UBound(DRow) > -1 Then
                    DRow(0)("TXTTXT") = Objetos(J).Text
                End If
            Case "BOT"
                DRow = DsBOT.Tables(0).Select("FRMBOT = '" & Objetos(J).Pantalla & "' AND NOMBOT = '" & Objetos(J).NombreOk & "'")
                If UBound(DRow) > -1 Then
                    DRow(0)("TXTBOT") = Objetos(J).Text
                End If
        End Select


    End Sub

#End Region

End Class
