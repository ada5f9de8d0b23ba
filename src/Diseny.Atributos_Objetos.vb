' Edits the attributes of the object selected in the screen designer: foreground colour,
' background colour, Act, font and tab value. Each handler applies a change in three places: the
' entry in Objetos, the live control on the previewed form (Forms(Form).Panta or one of its tab
' pages), and the matching row in DsLBL, DsTXT or DsBOT. TabControl1_SelectedIndexChanged must run
' first, because it sets TipoControl and NombreControl, and every handler reads them to find the
' object. Activando suppresses all handlers while the fields are being filled. Pend_Grabar counts
' objects changed but not yet saved. The late-bound assignments such as .COL and .FNO on plain
' controls depend on Option Strict Off.
Option Strict Off
Option Explicit On
Imports System.Data.OleDb
Imports System.Drawing.Drawing2D
Imports System.Data.SqlClient
Partial Public Class Diseny
    Inherits System.Windows.Forms.Form

#Region "ATRIBUTOS OBJETOS"

    ''' <summary>
    ''' Handles a new foreground colour value typed for the selected object. The handler stores the
    ''' raw text, pushes the colour that MiColor converts from it onto the live control, and writes
    ''' the same text into the data row of the current control type.
    ''' </summary>
    Private Sub Col_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim Ind As Integer
        Dim Ctl As String
        Dim Ft As Integer
        Dim Lin As DataRow()
        ' Lets the form fill these fields programmatically without each assignment being treated
        ' as a user edit.
        If Activando Then Exit Sub
        If TipoControl = "" Then Exit Sub
        Ind = Busca_Objeto(Pantalla, NombreControl)
        ' A result of zero or less means the object is not in Objetos, so nothing is touched.
        If Ind <= 0 Then Exit Sub
        Objetos(Ind).Col = sender.Text
        ' Campos_Tab returns 0 when the control sits directly on Panta. Any other value is a
        ' 1-based tab page number, so a result of 2 addresses TabPages(1).
        Ft = Campos_Tab(Objetos(Ind).Caption)
        If Ft = 0 Then
            Forms(Form).Panta.Controls(Campos_Ind(Objetos(Ind).Caption)).ForeColor = MiColor(Objetos(Ind).Col, Objetos(Ind).Nombre, Pantalla)
            CObj(Forms(Form).Panta.Controls(Campos_Ind(Objetos(Ind).Caption))).COL = Objetos(Ind).Col
        Else
            Forms(Form).Panta.Tab.TabPages(Ft - 1).Controls(Campos_Ind(Objetos(Ind).Caption)).ForeColor = MiColor(Objetos(Ind).Col, Objetos(Ind).Nombre, Pantalla)
            CObj(Forms(Form).Panta.Tab.TabPages(Ft - 1).Controls(Campos_Ind(Objetos(Ind).Caption))).COL = Objetos(Ind).Col
        End If
        ' Only the first change to an object raises Pend_Grabar, so editing several attributes of
        ' one object counts once. From the 21st pending object on, every further first change
        ' shows the warning.
        If Objetos(Ind).Modificado = False Then
            Objetos(Ind).Modificado = True
            Pend_Grabar += 1
            If Pend_Grabar > 20 Then MsgBox("AVISO: Tiene " & Pend_Grabar & " objetos modificados en el diseñador de pantallas pendientes de grabar")
        End If
        If TipoControl = "LBL" Then
            ' Finds the row by screen and NombreOk. Only the first match is updated, and if no row
            ' matches, the in-memory object and the control still keep the new value.
            Lin = DsLBL.Tables(0).Select("FRMLBL = '" & Objetos(Ind).Pantalla & "' AND NOMLBL = '" & Objetos(Ind).NombreOk & "'")
            If UBound(Lin) > -1 Then Lin(0).Item("COLLBL") = sender.TEXT
        ElseIf TipoControl = "TXT" Then
            Lin = DsTXT.Tables(0).Select("FRMTXT = '" & Objetos(Ind).Pantalla & "' AND NOMTXT = '" & Objetos(Ind).NombreOk & "'")
            If UBound(Lin) > -1 Then Lin(0).Item("COLTXT") = sender.TEXT
        ElseIf TipoControl = "BOT" Then
            Lin = DsBOT.Tables(0).Select("FRMBOT = '" & Objetos(Ind).Pantalla & "' AND NOMBOT = '" & Objetos(Ind).NombreOk & "'")
            If UBound(Lin) > -1 Then Lin(0).Item("COLBOT") = sender.TEXT
        End If
    End Sub

    ''' <summary>
    ''' Works the same way as Col_TextChanged, but sets BackColor and the COF columns from the
    ''' background colour value.
    ''' </summary>
    Private Sub Cof_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim Ind As Integer
        Dim Ctl As String
        Dim Ft As Integer
        Dim Lin As DataRow()
        If Activando Then Exit Sub
        If TipoControl = "" Then Exit Sub
        Ind = Busca_Objeto(Pantalla, NombreControl)
        If Ind <= 0 Then Exit Sub
        Objetos(Ind).Cof = sender.Text
        Ft = Campos_Tab(Objetos(Ind).Caption)
        If Ft = 0 Then
            Forms(Form).Panta.Controls(Campos_Ind(Objetos(Ind).Caption)).BackColor = MiColor(Objetos(Ind).Cof, Objetos(Ind).Nombre, Pantalla)
            CObj(Forms(Form).Panta.Controls(Campos_Ind(Objetos(Ind).Caption))).COF = Objetos(Ind).Cof
        Else
            Forms(Form).Panta.Tab.TabPages(Ft - 1).Controls(Campos_Ind(Objetos(Ind).Caption)).BackColor = MiColor(Objetos(Ind).Cof, Objetos(Ind).Nombre, Pantalla)
            CObj(Forms(Form).Panta.Tab.TabPages(Ft - 1).Controls(Campos_Ind(Objetos(Ind).Caption))).COF = Objetos(Ind).Cof
        End If
        If Objetos(Ind).Modificado = False Then
            Objetos(Ind).Modificado = True
            Pend_Grabar += 1
            If Pend_Grabar > 20 Then MsgBox("AVISO: Tiene " & Pend_Grabar & " objetos modificados en el diseñador de pantallas pendientes de grabar")
        End If
        If TipoControl = "LBL" Then
            Lin = DsLBL.Tables(0).Select("FRMLBL = '" & Objetos(Ind).Pantalla & "' AND NOMLBL = '" & Objetos(Ind).NombreOk & "'")
            If UBound(Lin) > -1 Then Lin(0).Item("COFLBL") = sender.TEXT
        ElseIf TipoControl = "TXT" Then
            Lin = DsTXT.Tables(0).Select("FRMTXT = '" & Objetos(Ind).Pantalla & "' AND NOMTXT = '" & Objetos(Ind).NombreOk & "'")
            If UBound(Lin) > -1 Then Lin(0).Item("COFTXT") = sender.TEXT
        ElseIf TipoControl = "BOT" Then
            Lin = DsBOT.Tables(0).Select("FRMBOT = '" & Objetos(Ind).Pantalla & "' AND NOMBOT = '" & Objetos(Ind).NombreOk & "'")
            If UBound(Lin) > -1 Then Lin(0).Item("COFBOT") = sender.TEXT
        End If
    End Sub

    ''' <summary>
    ''' Does not convert the Act value to a colour; it only copies it to the object, the control's
    ''' ACT property and the row.
    ''' </summary>
    Private Sub Act_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim Ind As Integer
        Dim Ctl As String
        Dim Ft As Integer
        Dim Lin As DataRow()
        If Activando Then Exit Sub
        If TipoControl = "" Then Exit Sub
        Ind = Busca_Objeto(Pantalla, NombreControl)
        If Ind <= 0 Then Exit Sub
        Objetos(Ind).Act = sender.Text
        Ft = Campos_Tab(Objetos(Ind).Caption)
        If Ft = 0 Then
            CObj(Forms(Form).Panta.Controls(Campos_Ind(Objetos(Ind).Caption))).ACT = Objetos(Ind).Act
        Else
            CObj(Forms(Form).Panta.Tab.TabPages(Ft - 1).Controls(Campos_Ind(Objetos(Ind).Caption))).ACT = Objetos(Ind).Act
        End If
        If Objetos(Ind).Modificado = False Then
            Objetos(Ind).Modificado = True
            Pend_Grabar += 1
            If Pend_Grabar > 20 Then MsgBox("AVISO: Tiene " & Pend_Grabar & " objetos modificados en el diseñador de pantallas pendientes de grabar")
        End If
        ' Labels have no ACT column in this branch, so a label's Act change reaches only Objetos
        ' and the live control.
        If TipoControl = "TXT" Then
            Lin = DsTXT.Tables(0).Select("FRMTXT = '" & Objetos(Ind).Pantalla & "' AND NOMTXT = '" & Objetos(Ind).NombreOk & "'")
            If UBound(Lin) > -1 Then Lin(0).Item("ACTTXT") = sender.TEXT
        ElseIf TipoControl = "BOT" Then
            Lin = DsBOT.Tables(0).Select("FRMBOT = '" & Objetos(Ind).Pantalla & "' AND NOMBOT = '" & Objetos(Ind).NombreOk & "'")
            If UBound(Lin) > -1 Then Lin(0).Item("ACTBOT") = sender.TEXT
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the whole font from the three font fields of the active tab (name, style code,
    ''' size), whichever of them changed. The Fti and Fta handlers route here too.
    ''' </summary>
    Private Sub Fno_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim Ind As Integer
        Dim Ft As Integer
        Dim CtlObj As Object
        Dim Tamaño As Integer
        Dim FSyle As FontStyle
        Dim Fuente As Font
        Dim Lin As DataRow()
        Dim Ctl As String
        If Activando Then Exit Sub
        If TipoControl = "" Then Exit Sub
        Ind = Busca_Objeto(Pantalla, NombreControl)
        If Ind <= 0 Then Exit Sub
        Ft = Campos_Tab(Objetos(Ind).Caption)
        If Ft = 0 Then
            CtlObj = Forms(Form).Panta.Controls(Campos_Ind(Objetos(Ind).Caption))
        Else
            CtlObj = Forms(Form).Panta.Tab.TabPages(Ft - 1).Controls(Campos_Ind(Objetos(Ind).Caption))
        End If
        ' The object is flagged as modified before the empty-name check below, so clearing the
        ' font name still counts as a pending change.
        If Objetos(Ind).Modificado = False Then
            Objetos(Ind).Modificado = True
            Pend_Grabar += 1
            If Pend_Grabar > 20 Then MsgBox("AVISO: Tiene " & Pend_Grabar & " objetos modificados en el diseñador de pantallas pendientes de grabar")
        End If
        Select Case TipoControl
            Case "LBL"
                ' With an empty font name no Font is built and neither the control nor the row is
                ' changed.
                If Nada(LblFno.Text, False) Then Exit Sub
                Objetos(Ind).Fno = LblFno.Text
                Objetos(Ind).Fti = LblFti.Text
                ' Fta on the object keeps the number read here, before the empty-size default
                ' below is applied to the field.
                Objetos(Ind).Fta = Valor(LblFta.Text)
                Ctl = LblFno.Text
                ' Style codes 1 to 5 map to single FontStyle values. Any other code leaves FSyle
                ' at its default, which is Regular.
                If LblFti.Text = "1" Then FSyle = FontStyle.Bold
                If LblFti.Text = "2" Then FSyle = FontStyle.Italic
                If LblFti.Text = "3" Then FSyle = FontStyle.Regular
                If LblFti.Text = "4" Then FSyle = FontStyle.Strikeout
                If LblFti.Text = "5" Then FSyle = FontStyle.Underline
                ' An empty or zero size becomes 8. For example, style "2" with an empty size
                ' yields Italic at 8 points before any scaling.
                If Valor(LblFta.Text) = 0 Then LblFta.Text = "8"
                Tamaño = LblFta.Text
                ' Sizes of objects whose EstFrm is "W" are used as typed; all others go through
                ' Resolu with the object's TamX and TamY and a per-type key.
                If Objetos(Ind).EstFrm <> "W" Then
                    Tamaño = Resolu(Tamaño, "X", Objetos(Ind).TamX, Objetos(Ind).TamY, "LABELFONTSIZE")
                End If
                ' The Integer size is widened to Single for the Font constructor, so any
                ' fractional size is lost at the earlier integer assignment.
                Fuente = New Font(Ctl, Tamaño, FSyle)
                CtlObj.FNO = Objetos(Ind).Fno
                CtlObj.FTI = Objetos(Ind).Fti
                CtlObj.FTA = Objetos(Ind).Fta
                CtlObj.FONT = Fuente
                Lin = DsLBL.Tables(0).Select("FRMLBL = '" & Objetos(Ind).Pantalla & "' AND NOMLBL = '" & Objetos(Ind).NombreOk & "'")
                If UBound(Lin) > -1 Then
                    Lin(0).Item("FNOLBL") = LblFno.Text
                    Lin(0).Item("FTILBL") = LblFti.Text
                    Lin(0).Item("FTALBL") = LblFta.Text
                End If
            Case "TXT"
                If Nada(TxtFno.Text, False) Then Exit Sub
                Objetos(Ind).Fno = TxtFno.Text
                Objetos(Ind).Fti = TxtFti.Text
                Objetos(Ind).Fta = Valor(TxtFta.Text)
                Ctl = TxtFno.Text
                If TxtFti.Text = "1" Then FSyle = FontStyle.Bold
                If TxtFti.Text = "2" Then FSyle = FontStyle.Italic
                If TxtFti.Text = "3" Then FSyle = FontStyle.Regular
                If TxtFti.Text = "4" Then FSyle = FontStyle.Strikeout
                If TxtFti.Text = "5" Then FSyle = FontStyle.Underline
                If Valor(TxtFta.Text) = 0 Then TxtFta.Text = "8"
                Tamaño = TxtFta.Text
                If Objetos(Ind).EstFrm <> "W" Then
                    Tamaño = Resolu(Tamaño, "X", Objetos(Ind).TamX, Objetos(Ind).TamY, "TEXTFONTSIZE")
                End If
                Fuente = New Font(Ctl, Tamaño, FSyle)
                CtlObj.FNO = Objetos(Ind).Fno
                CtlObj.FTI = Objetos(Ind).Fti
                CtlObj.FTA = Objetos(Ind).Fta
                CtlObj.FONT = Fuente
                Lin = DsTXT.Tables(0).Select("FRMTXT = '" & Objetos(Ind).Pantalla & "' AND NOMTXT = '" & Objetos(Ind).NombreOk & "'")
                If UBound(Lin) > -1 Then
                    Lin(0).Item("FNOTXT") = TxtFno.Text
                    Lin(0).Item("FTITXT") = TxtFti.Text
                    ' The text-box row stores the size through Valor_00, while the label and
                    ' button rows store the field text unchanged.
                    Lin(0).Item("FTATXT") = Valor_00(TxtFta.Text)
                End If
            Case "BOT"
                If Nada(BotFno.Text, False) Then Exit Sub
                Objetos(Ind).Fno = BotFno.Text
                Objetos(Ind).Fti = BotFti.Text
                Objetos(Ind).Fta = Valor(BotFta.Text)
                Ctl = BotFno.Text
                If BotFti.Text = "1" Then FSyle = FontStyle.Bold
                If BotFti.Text = "2" Then FSyle = FontStyle.Italic
                If BotFti.Text = "3" Then FSyle = FontStyle.Regular
                If BotFti.Text = "4" Then FSyle = FontStyle.Strikeout
                If BotFti.Text = "5" Then FSyle = FontStyle.Underline
                If Valor(BotFta.Text) = 0 Then BotFta.Text = "8"
                Tamaño = BotFta.Text
                If Objetos(Ind).EstFrm <> "W" Then
                    Tamaño = Resolu(Tamaño, "X", Objetos(Ind).TamX, Objetos(Ind).TamY, "BOTFONTSIZE")
                End If
                Fuente = New Font(Ctl, Tamaño, FSyle)
                CtlObj.FNO = Objetos(Ind).Fno
                CtlObj.FTI = Objetos(Ind).Fti
                CtlObj.FTA = Objetos(Ind).Fta
                CtlObj.FONT = Fuente
                Lin = DsBOT.Tables(0).Select("FRMBOT = '" & Objetos(Ind).Pantalla & "' AND NOMBOT = '" & Objetos(Ind).NombreOk & "'")
                If UBound(Lin) > -1 Then
                    Lin(0).Item("FNOBOT") = BotFno.Text
                    Lin(0).Item("FTIBOT") = BotFti.Text
                    Lin(0).Item("FTABOT") = BotFta.Text
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Lets a style change rebuild the font through the shared handler, which reads all three font
    ''' fields again.
    ''' </summary>
    Private Sub Fti_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If Activando Then Exit Sub
        Fno_TextChanged(sender, e)
    End Sub

    ''' <summary>
    ''' Lets a size change rebuild the font through the shared handler, which reads all three font
    ''' fields again.
    ''' </summary>
    Private Sub Fta_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If Activando Then Exit Sub
        Fno_TextChanged(sender, e)
    End Sub

    ''' <summary>
    ''' Stores the tab value on the object and writes it to the data row of the current type. The
    ''' live control receives no tab property here.
    ''' </summary>
    Private Sub Tab_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim Ind As Integer
        Dim Ft As Integer
        Dim CtlTxt As Object
        Dim CtlObj As Object
        Dim Lin As DataRow()
        Dim Ctl As String
        If Activando Then Exit Sub
        If TipoControl = "" Then Exit Sub
        Ind = Busca_Objeto(Pantalla, NombreControl)
        If Ind <= 0 Then Exit Sub
        Objetos(Ind).Tab = sender.Text
        Ft = Campos_Tab(Objetos(Ind).Caption)
        If Ft = 0 Then
            CtlTxt = Forms(Form).Panta.Controls(Campos_Ind(Objetos(Ind).Caption))
        Else
            CtlTxt = Forms(Form).Panta.Tab.TabPages(Ft - 1).Controls(Campos_Ind(Objetos(Ind).Caption))
        End If
        If Objetos(Ind).Modificado = False Then
            Objetos(Ind).Modificado = True
            Pend_Grabar += 1
            If Pend_Grabar > 20 Then MsgBox("AVISO: Tiene " & Pend_Grabar & " objetos modificados en el diseñador de pantallas pendientes de grabar")
        End If
        Select Case TipoControl
            Case "LBL"
                Lin = DsLBL.Tables(0).Select("FRMLBL = '" & Objetos(Ind).Pantalla & "' AND NOMLBL = '" & Objetos(Ind).NombreOk & "'")
                If UBound(Lin) > -1 Then
                    ' The value is written through the "00" format pattern so that the column gets
                    ' a two-character form.
                    Lin(0).Item("TABLBL") = Format(sender.TEXT, "00")
                End If
            Case "TXT"
                Lin = DsTXT.Tables(0).Select("FRMTXT = '" & Objetos(Ind).Pantalla & "' AND NOMTXT = '" & Objetos(Ind).NombreOk & "'")
                If UBound(Lin) > -1 Then
                    Lin(0).Item("TABTXT") = Format(sender.TEXT, "00")
                End If
            Case "BOT"
                Lin = DsBOT.Tables(0).Select("FRMBOT = '" & Objetos(Ind).Pantalla & "' AND NOMBOT = '" & Objetos(Ind).NombreOk & "'")
                If UBound(Lin) > -1 Then
                    Lin(0).Item("TABBOT") = Format(sender.TEXT, "00")
                End If
        End Select
    End Sub


#End Region

    ''' <summary>
    ''' Maps tab pages 0, 1 and 2 to the label, text and button types and picks the matching
    ''' selected-object name. Any other index leaves the previous type and name in place.
    ''' </summary>
    Private Sub TabControl1_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TabControl1.SelectedIndexChanged
        'TABCONTROL
        If TabControl1.SelectedIndex = 0 Then
            TipoControl = "LBL"
            NombreControl = LblControl
        End If
        If TabControl1.SelectedIndex = 1 Then
            TipoControl = "TXT"
            NombreControl = TxtControl
        End If
        If TabControl1.SelectedIndex = 2 Then
            TipoControl = "BOT"
            NombreControl = BotControl
        End If
    End Sub

    ''' <summary>
    ''' Turns off the attribute tabs and the four position nudge controls together. Habilita
    ''' re-enables exactly the same set, so both lists must change together.
    ''' </summary>
    Private Sub Deshabilita()
        TabControl1.Enabled = False
        MenosX.Enabled = False
        MasX.Enabled = False
        MenosY.Enabled = False
        MasY.Enabled = False
    End Sub

    Private Sub Habilita()
        TabControl1.Enabled = True
        MenosX.Enabled = True
        MasX.Enabled = True
        MenosY.Enabled = True
        MasY.Enabled = True
    End Sub

    ''' <summary>
    ''' Remembers the horizontal position and width fields of the active type for a later paste.
    ''' When no type is active, the earlier copy is kept.
    ''' </summary>
    Private Sub CopiarPosXTax_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CopiarPosXTax.Click
        Select Case TipoControl
            Case "LBL"
                CopiaPosX = LblHor.Text
                CopiaTamX = LblThor.Text
            Case "TXT"
                CopiaPosX = TxtHor.Text
                CopiaTamX = TxtThor.Text
            Case "BOT"
                CopiaPosX = BotHor.Text
                CopiaTamX = BotThor.Text
        End Select
    End Sub

End Class
