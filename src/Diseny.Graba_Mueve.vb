' Handles the screen designer's saving and positioning of designed controls (labels "LBL", text
' boxes "TXT", buttons "BOT"), which are held in the shared Objetos array. Arrow buttons and Enter
' in the coordinate and size boxes call Mueve or Tamaño. These find the selected entry through
' Busca_Objeto using the form's Pantalla and NombreControl, then update the live control, the
' entry's values and the matching row of the cached DsLBL/DsTXT/DsBOT table. Each of those edits
' sets the entry's Modificado flag and counts it in Pend_Grabar. Graba_Click later writes every
' flagged entry to the database, clears the flags and resets the counter.
Imports Prinerex.Comun_Publico

Partial Public Class Diseny
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Doubles each single quote so the text can sit inside a quoted SQL literal; for example
    ''' O'Neil becomes O''Neil.
    ''' </summary>
    Private Function Comillas(ByVal Texto As String) As String
        Return Replace(Texto, "'", "''")
    End Function


    ''' <summary>
    ''' Insert-or-update of one key in CFGPRE. It first selects by key and updates when any row
    ''' exists, otherwise it inserts a new row. The update matches on CLACFGPRE alone, so every row
    ''' carrying that key receives the value whatever its USUCFGPRE.
    ''' </summary>
    Private Sub Actualiza_CFGPRE(ByVal ClaCFGPRE As String, ByVal ValCFGPRE As String)

        Dim Sql As String

        Sql = "SELECT * FROM CFGPRE WHERE CLACFGPRE = '" & Comillas(ClaCFGPRE) & "'"

        If Datos.Sel(Sql, "", "", False, False, "", "", False).Tables(0).Rows.Count > 0 Then
            Sql = "UPDATE CFGPRE SET VALCFGPRE = '" & Comillas(ValCFGPRE) & "' WHERE CLACFGPRE = '" & Comillas(ClaCFGPRE) & "'"
            Datos.Sql(Sql, "", False, True)
        Else
            ' New keys are stored for the user value 'XTODOS', with the last two columns left as
            ' empty strings.
            Sql = "INSERT INTO CFGPRE (USUCFGPRE,CLACFGPRE,VALCFGPRE,AOSCFGPRE,REECFGPRE) VALUES('XTODOS','" & Comillas(ClaCFGPRE) & "','" & Comillas(ValCFGPRE) & "','','')"
            Datos.Sql(Sql, "", False, True)
        End If


    End Sub


    ''' <summary>
    ''' Writes every entry flagged Modificado back to the database. The loop starts at 1, matching
    ''' Busca_Objeto, which uses 0 to mean not found. Entries whose Amed is set only save their
    ''' position, as CFGPRE keys. Other entries rewrite their whole LBL, TXT or BOT row, matched on
    ''' name and screen. An entry of any other type gets no statement but still has its flag
    ''' cleared.
    ''' </summary>
    Private Sub Graba_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Graba.Click

        Dim Actual As Short
        Dim Tipo As String
        Dim Visible As String
        Dim Defecto As String
        Dim Ordren As String
        Dim Columnas As String
        Dim Compleadfin As String
        Dim Acceso As String
        Dim Fuenomb As String
        Dim Fuetip As String
        Dim Fuetam As String
        Dim Tabulacion As String
        Dim posX As Integer
        Dim posY As Integer
        Dim tamX As Integer
        Dim tamY As Integer
        Dim Sql As String
        Dim Clave As String
        Dim Valor As String

        ' Shows the wait cursor for the length of the save; Rnormal restores the arrow at the end.
        Rarena()

        For Actual = 1 To UBound(Objetos)

            If Objetos(Actual).Modificado Then

                If Objetos(Actual).Amed Then
                    Tipo = Mid(Objetos(Actual).Nombre, 1, 3)
                    ' The key is type, screen, name and a POX/POY suffix joined by dots. For
                    ' example, type TXT on screen F1 named Cliente gives TXT.F1.Cliente.POXTXT.
                    ' The value saved is the unscaled PosX.
                    Clave = Tipo & "." & Objetos(Actual).Pantalla & "." & Objetos(Actual).NombreOk & ".POX" & Tipo
                    Valor = CStr(Objetos(Actual).PosX)
                    Actualiza_CFGPRE(Clave, Valor)
                    Clave = Tipo & "." & Objetos(Actual).Pantalla & "." & Objetos(Actual).NombreOk & ".POY" & Tipo
                    Valor = CStr(Objetos(Actual).PosY)
                    Actualiza_CFGPRE(Clave, Valor)
                Else
                    Tipo = Mid(Objetos(Actual).Nombre, 1, 3)

                    If Nada(Objetos(Actual).Text, False) Then
                        ' Blank text is stored as a single space rather than an empty string.
                        Objetos(Actual).Text = " "
                    End If

                    If Objetos(Actual).VisSN Then
                        Visible = "S"
                    Else
                        Visible = "N"
                    End If

                    'Modificar objetos (qquitar puntos que rezone)

                    Defecto = Cadena(Objetos(Actual).Defecto)
                    ' Each empty text field is replaced by a single space before it goes into the
                    ' statement. The font size, which is spliced in unquoted through Valor_Str,
                    ' falls back to "0" instead.
                    If Defecto = "" Then Defecto = " "
                    Ordren = Cadena(Objetos(Actual).Orden)
                    If Ordren = "" Then Ordren = " "
                    Columnas = Cadena(Objetos(Actual).Col)
                    If Columnas = "" Then Columnas = " "
                    Compleadfin = Cadena(Objetos(Actual).Cof)
                    If Compleadfin = "" Then Compleadfin = " "
                    Acceso = Cadena(Objetos(Actual).Act)
                    If Acceso = "" Then Acceso = " "
                    Fuenomb = Cadena(Objetos(Actual).Fno)
                    If Fuenomb = "" Then Fuenomb = " "
                    Fuetip = Cadena(Objetos(Actual).Fti)
                    If Fuetip = "" Then Fuetip = " "
                    Fuetam = Cadena(Objetos(Actual).Fta)
                    If Fuetam = "" Then Fuetam = "0"
                    ' Tab order is written as two digits, so a value of 3 is saved as '03'.
                    Tabulacion = Format(Comun_Publico.Valor(Objetos(Actual).Tab), "00")
                    If Tabulacion = "" Then Tabulacion = "0"
                    posX = Objetos(Actual).PosX
                    posY = Objetos(Actual).PosY
                    tamX = Objetos(Actual).TamX
                    tamY = Objetos(Actual).TamY
                    Fuetam = Objetos(Actual).Fta

                    ' The three blocks differ in the columns they set. Labels have no order,
                    ' default or access column, and text boxes save DEFTXT but not the text
                    ' itself.
                    If Tipo = "LBL" Then
                        Sql = "UPDATE LBL SET VISLBL = '" & Visible & "',TAXLBL = " & Objetos(Actual).TamX & ", TAYLBL = " & Objetos(Actual).TamY & ", POXLBL = " & posX & ", POYLBL = " & posY & ",TXTLBL = '" & Comillas(Objetos(Actual).Text) & "',COLLBL = '" & Comillas(Columnas) & "', COFLBL = '" & Comillas(Compleadfin) & "',FNOLBL = '" & Comillas(Fuenomb) & "', FTILBL = '" & Comillas(Fuetip) & "',FTALBL = " & Valor_Str(Fuetam) & ",TABLBL = '" & Tabulacion & "' WHERE NOMLBL = '" & Objetos(Actual).NombreOk & "' AND FRMLBL = '" & Objetos(Actual).Pantalla & "'"
                        Datos.Sql(Sql, Config_ConnSql, False, True)
                    End If

                    If Tipo = "TXT" Then
                        Sql = "UPDATE TXT SET VISTXT = '" & Visible & "',ORDTXT = '" & Comillas(Ordren) & "',DEFTXT = '" & Comillas(Defecto) & "',TAXTXT = " & tamX & ", TAYTXT = " & tamY & ",POXTXT = " & posX & ", POYTXT = " & posY & ",COLTXT = '" & Comillas(Columnas) & "', COFTXT = '" & Comillas(Compleadfin) & "',ACTTXT = '" & Comillas(Acceso) & "',FNOTXT = '" & Comillas(Fuenomb) & "', FTITXT = '" & Comillas(Fuetip) & "',FTATXT = " & Valor_Str(Fuetam) & ",TABTXT = '" & Tabulacion & "' WHERE NOMTXT = '" & Objetos(Actual).NombreOk & "' AND FRMTXT = '" & Objetos(Actual).Pantalla & "'"
                        Datos.Sql(Sql, Config_ConnSql, False, True)
                    End If

                    If Tipo = "BOT" Then
                        Sql = "UPDATE BOT SET VISBOT = '" & Visible & "',ORDBOT = '" & Comillas(Ordren) & "',TAXBOT = " & tamX & ", TAYBOT = " & tamY & ", POXBOT = " & posX & ", POYBOT = " & posY & ",TXTBOT = '" & Comillas(Objetos(Actual).Text) & "',COLBOT = '" & Comillas(Columnas) & "', COFBOT = '" & Comillas(Compleadfin) & "',ACTBOT = '" & Comillas(Acceso) & "',FNOBOT = '" & Comillas(Fuenomb) & "', FTIBOT = '" & Comillas(Fuetip) & "',FTABOT = " & Valor_Str(Fuetam) & ",TABBOT = '" & Tabulacion & "' WHERE NOMBOT = '" & Objetos(Actual).NombreOk & "' AND FRMBOT = '" & Objetos(Actual).Pantalla & "'"
                        Datos.Sql(Sql, Config_ConnSql, False, True)
                    End If

                End If

                ' The flag is cleared whether or not a statement was run, so each entry is written
                ' at most once per save.
                Objetos(Actual).Modificado = False

            End If

        Next Actual

        ' Resets the pending count that Mueve and Tamaño use for their warning, since no flagged
        ' entries remain.
        Pend_Grabar = 0

        Rnormal()

    End Sub


    ''' <summary>
    ''' Linear search for the first entry whose screen and full name both match. It returns 0 when
    ''' nothing matches, and Mueve and Tamaño then do nothing. With duplicate entries, only the
    ''' first one is ever found.
    ''' </summary>
    Private Function Busca_Objeto(ByVal Pantalla As String, ByVal Nombre As String) As Short

        Dim Actual As Short

        For Actual = 1 To UBound(Objetos)
            If Objetos(Actual).Pantalla = Pantalla And Objetos(Actual).Nombre = Nombre Then
                Return Actual
            End If
        Next Actual

        Return 0

    End Function


    Private Sub Rarena()
        Cursor.Current = Cursors.WaitCursor
    End Sub


    Private Sub Rnormal()
        Cursor.Current = Cursors.Arrow
    End Sub


    ''' <summary>
    ''' Paso.Text is converted implicitly to a number and negated, so a step of "5" moves the
    ''' control 5 units left. All four arrow handlers make relative moves, passing Absoluta = False.
    ''' </summary>
    Private Sub MenosX_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenosX.Click
        Mueve(-Paso.Text, 0, False)
    End Sub


    Private Sub MasX_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MasX.Click
        Mueve(Paso.Text, 0, False)
    End Sub


    Private Sub MenosY_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenosY.Click
        Mueve(0, -Paso.Text, False)
    End Sub


    Private Sub MasY_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MasY.Click
        Mueve(0, Paso.Text, False)
    End Sub


    ''' <summary>
    ''' Moves the selected control, either to X,Y when Absoluta is set or by X,Y from its stored
    ''' position. Nothing happens when no control type is selected or the entry is not found.
    ''' </summary>
    Private Sub Mueve(ByVal X As Integer, ByVal Y As Integer, ByVal Absoluta As Boolean)

        Dim Indice As Short
        Dim Actual As Short
        Dim TabInd As Short
        Dim Filita(0) As DataRow
        Dim ImX As Integer
        Dim ImY As Integer


        If TipoControl <> "" Then
            Indice = Busca_Objeto(Pantalla, NombreControl)
            If Indice > 0 Then
                ' A Campos_Tab result of 0 means the control sits directly on the panel. Any other
                ' value n places it on tab page n-1.
                TabInd = Campos_Tab(Objetos(Indice).Caption)
                If TabInd = 0 Then
                    If Absoluta Then
                        ImX = X
                        ImY = Y
                    Else
                        ImX = Objetos(Indice).PosX + X
                        ImY = Objetos(Indice).PosY + Y
                    End If
                    ' Coordinates are clamped to at least 1. For example, PosX 3 moved by -5 gives
                    ' -2, which becomes 1.
                    If ImX < 1 Then ImX = 1
                    If ImY < 1 Then ImY = 1
                    ' The stored coordinates pass through Resolu with the entry's panel width and
                    ' height before being set as the control's Location. PosX and PosY keep the
                    ' unconverted values.
                    Forms(Form).Panta.Controls(Campos_Ind(Objetos(Indice).Caption)).Location = New Point(Resolu(CStr(ImX), "X", Objetos(Indice).AnchoPanta, Objetos(Indice).AltoPanta, "LABELLOCATION"), Resolu(CStr(ImY), "Y", Objetos(Indice).AnchoPanta, Objetos(Indice).AltoPanta, "LABELLOCATION"))
                Else
                    If Absoluta Then
                        ImX = X
                        ImY = Y
                    Else
                        ImX = Objetos(Indice).PosX + X
                        ImY = Objetos(Indice).PosY + Y
                    End If
                    If ImX < 1 Then ImX = 1
                    If ImY < 1 Then ImY = 1
                    Forms(Form).Panta.Tab.TabPages(TabInd - 1).Controls(Campos_Ind(Objetos(Indice).Caption)).Location = New Point(Resolu(CStr(ImX), "X", Objetos(Indice).AnchoPanta, Objetos(Indice).AltoPanta, "LABELLOCATION"), Resolu(CStr(ImY), "Y", Objetos(Indice).AnchoPanta, Objetos(Indice).AltoPanta, "LABELLOCATION"))
                End If

                ' Only the first change to an entry counts toward Pend_Grabar, so repeated moves
                ' of the same control do not raise it. Once more than 20 entries are pending, the
                ' warning appears on each newly flagged entry.
                If Not Objetos(Indice).Modificado Then

                    Objetos(Indice).Modificado = True
                    Pend_Grabar = Pend_Grabar + 1

                    If Pend_Grabar > 20 Then
                        MsgBox("AVISO: Tiene " & Pend_Grabar & " objetos modificados en el diseñador de pantallas pendientes de grabar")
                    End If

                End If

                Objetos(Indice).PosX = ImX
                Objetos(Indice).PosY = ImY

                ' Keeps the cached dataset row in step with the new position. When no row matches
                ' the screen and name, only the row update is skipped.
                Select Case TipoControl
                    Case "LBL"
                        Filita = DsLBL.Tables(0).Select("FRMLBL = '" & Objetos(Indice).Pantalla & "' AND NOMLBL = '" & Objetos(Indice).NombreOk & "'")
                        If UBound(Filita) <= -1 Then Exit Select
                        Filita(0)("POXLBL") = Objetos(Indice).PosX
                        Filita(0)("POYLBL") = Objetos(Indice).PosY
                    Case "TXT"
                        Filita = DsTXT.Tables(0).Select("FRMTXT = '" & Objetos(Indice).Pantalla & "' AND NOMTXT = '" & Objetos(Indice).NombreOk & "'")
                        If UBound(Filita) <= -1 Then Exit Select
                        Filita(0)("POXTXT") = Objetos(Indice).PosX
                        Filita(0)("POYTXT") = Objetos(Indice).PosY
                    Case "BOT"
                        Filita = DsBOT.Tables(0).Select("FRMBOT = '" & Objetos(Indice).Pantalla & "' AND NOMBOT = '" & Objetos(Indice).NombreOk & "'")
                        If UBound(Filita) <= -1 Then Exit Select
                        Filita(0)("POXBOT") = Objetos(Indice).PosX
                        Filita(0)("POYBOT") = Objetos(Indice).PosY
                End Select

                ' Relative moves copy the new position into the type's coordinate boxes. Absolute
                ' moves come from those boxes, so they already show the typed values.
                If Not Absoluta Then

                    Select Case TipoControl
                        Case "LBL"
                            LblHor.Text = Objetos(Indice).PosX
                            LblVer.Text = Objetos(Indice).PosY
                        Case "TXT"
                            TxtHor.Text = Objetos(Indice).PosX
                            TxtVer.Text = Objetos(Indice).PosY
                        Case "BOT"
                            BotHor.Text = Objetos(Indice).PosX
                            BotVer.Text = Objetos(Indice).PosY
                    End Select

                End If

            End If
        End If

    End Sub

    Private Sub Hor_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)

        ' Enter (key 13) applies both coordinates only when both boxes hold a number. Focus then goes
        ' to the vertical box with its text selected, so typing replaces it; Ver_KeyUp sends focus
        ' back, and Enter alternates between the two.
        If e.KeyValue = Keys.Enter Then

            Select Case TipoControl

                Case "LBL"

                    ' The boxes are only applied when both hold non-blank numeric text. The text
                    ' is converted implicitly to Integer when it is passed to Mueve.
                    If Not Nada(LblHor.Text, True) And Not Nada(LblVer.Text, True) And IsNumeric(LblHor.Text) And IsNumeric(LblVer.Text) Then
                        Mueve(LblHor.Text, LblVer.Text, True)
                    End If

                    LblVer.Focus()
                    LblVer.SelectionStart = 0
                    LblVer.SelectionLength = Len(LblVer.Text)
                    Exit Sub

                Case "TXT"

                    If Not Nada(TxtHor.Text, True) And Not Nada(TxtVer.Text, True) And IsNumeric(TxtHor.Text) And IsNumeric(TxtVer.Text) Then
                        Mueve(TxtHor.Text, TxtVer.Text, True)
                    End If

                    TxtVer.Focus()
                    TxtVer.SelectionStart = 0
                    TxtVer.SelectionLength = Len(TxtVer.Text)
                    Exit Sub

                Case "BOT"

                    If Not Nada(BotHor.Text, True) And Not Nada(BotVer.Text, True) And IsNumeric(BotHor.Text) And IsNumeric(BotVer.Text) Then
                        Mueve(BotHor.Text, BotVer.Text, True)
                    End If

                    BotVer.Focus()
                    BotVer.SelectionStart = 0
                    BotVer.SelectionLength = Len(BotVer.Text)
                    Exit Sub

            End Select

        End If

    End Sub


    ''' <summary>
    ''' Mirror of Hor_KeyUp for the vertical box. Enter applies both boxes, then sends focus to the
    ''' horizontal box with its text selected. Other keys do nothing.
    ''' </summary>
    Private Sub Ver_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)

        Select Case TipoControl

            Case "LBL"

                If e.KeyValue = Keys.Enter Then
                    If Not Nada(LblHor.Text, True) And Not Nada(LblVer.Text, True) And IsNumeric(LblHor.Text) And IsNumeric(LblVer.Text) Then
                        Mueve(LblHor.Text, LblVer.Text, True)
                    End If

                    LblHor.Focus()
                    LblHor.SelectionStart = 0
                    LblHor.SelectionLength = Len(LblHor.Text)

                End If

                Exit Sub

            Case "TXT"

                If e.KeyValue = Keys.Enter Then
                    If Not Nada(TxtHor.Text, True) And Not Nada(TxtVer.Text, True) And IsNumeric(TxtHor.Text) And IsNumeric(TxtVer.Text) Then
                        Mueve(TxtHor.Text, TxtVer.Text, True)
                    End If

                    TxtHor.Focus()
                    TxtHor.SelectionStart = 0
                    TxtHor.SelectionLength = Len(TxtHor.Text)

                End If

                Exit Sub

            Case "BOT"

                If e.KeyValue = Keys.Enter Then
                    If Not Nada(BotHor.Text, True) And Not Nada(BotVer.Text, True) And IsNumeric(BotHor.Text) And IsNumeric(BotVer.Text) Then
                        Mueve(BotHor.Text, BotVer.Text, True)
                    End If

                    BotHor.Focus()
                    BotHor.SelectionStart = 0
                    BotHor.SelectionLength = Len(BotHor.Text)

                End If

                Exit Sub

        End Select

    End Sub


    ''' <summary>
    ''' Resizes the selected control to the absolute size X,Y. It follows the same lookup, tab-page
    ''' placement, clamping to 1 and pending-count rules as Mueve.
    ''' </summary>
    Private Sub Tamaño(ByVal X As Integer, ByVal Y As Integer)

        Dim Indice As Short
        Dim Actual As Short
        Dim TabInd As Short
        Dim Filita(0) As DataRow
        Dim ImX As Integer
        Dim ImY As Integer

        If TipoControl <> "" Then

            Indice = Busca_Objeto(Pantalla, NombreControl)

            If Indice > 0 Then

                TabInd = Campos_Tab(Objetos(Indice).Caption)

                If TabInd = 0 Then

                    ImX = X
                    ImY = Y

                    If ImX < 1 Then ImX = 1
                    If ImY < 1 Then ImY = 1

                    ' The size passes through Resolu with the same "LABELLOCATION" argument used
                    ' for positions. TamX and TamY store the values before conversion.
                    Forms(Form).Panta.Controls(Campos_Ind(Objetos(Indice).Caption)).Size = New Size(Resolu(CStr(ImX), "X", Objetos(Indice).AnchoPanta, Objetos(Indice).AltoPanta, "LABELLOCATION"), Resolu(CStr(ImY), "Y", Objetos(Indice).AnchoPanta, Objetos(Indice).AltoPanta, "LABELLOCATION"))

                Else

                    ImX = X
                    ImY = Y

                    If ImX < 1 Then ImX = 1
                    If ImY < 1 Then ImY = 1

                    Forms(Form).Panta.Tab.TabPages(TabInd - 1).Controls(Campos_Ind(Objetos(Indice).Caption)).Size = New Size(Resolu(CStr(ImX), "X", Objetos(Indice).AnchoPanta, Objetos(Indice).AltoPanta, "LABELLOCATION"), Resolu(CStr(ImY), "Y", Objetos(Indice).AnchoPanta, Objetos(Indice).AltoPanta, "LABELLOCATION"))

                End If

                If Not Objetos(Indice).Modificado Then

                    Objetos(Indice).Modificado = True
                    Pend_Grabar = Pend_Grabar + 1

                    If Pend_Grabar > 20 Then
                        MsgBox("AVISO: Tiene " & Pend_Grabar & " objetos modificados en el diseñador de pantallas pendientes de grabar")
                    End If

                End If

                Objetos(Indice).TamX = ImX
                Objetos(Indice).TamY = ImY

                ' These two Resolu calls use "LABELSIZE", but their results are not assigned to
                ' anything here.
                Resolu(CStr(Objetos(Indice).TamX), "X", Objetos(Indice).AnchoPanta, Objetos(Indice).AltoPanta, "LABELSIZE")

                Resolu(CStr(Objetos(Indice).TamY), "Y", Objetos(Indice).AnchoPanta, Objetos(Indice).AltoPanta, "LABELSIZE")

                Select Case TipoControl
                    Case "LBL"
                        Filita = DsLBL.Tables(0).Select("FRMLBL = '" & Objetos(Indice).Pantalla & "' AND NOMLBL = '" & Objetos(Indice).NombreOk & "'")
                        ' When no cached row matches, the method returns. This is its last step,
                        ' so only the dataset update is skipped.
                        If UBound(Filita) <= -1 Then Exit Sub
                        Filita(0)("TAXLBL") = Objetos(Indice).TamX
                        Filita(0)("TAYLBL") = Objetos(Indice).TamY
                    Case "TXT"
                        Filita = DsTXT.Tables(0).Select("FRMTXT = '" & Objetos(Indice).Pantalla & "' AND NOMTXT = '" & Objetos(Indice).NombreOk & "'")
                        If UBound(Filita) <= -1 Then Exit Sub
                        Filita(0)("TAXTXT") = Objetos(Indice).TamX
                        Filita(0)("TAYTXT") = Objetos(Indice).TamY
                    Case "BOT"
                        Filita = DsBOT.Tables(0).Select("FRMBOT = '" & Objetos(Indice).Pantalla & "' AND NOMBOT = '" & Objetos(Indice).NombreOk & "'")
                        If UBound(Filita) <= -1 Then Exit Sub
                        Filita(0)("TAXBOT") = Objetos(Indice).TamX
                        Filita(0)("TAYBOT") = Objetos(Indice).TamY
                End Select

            End If

        End If

    End Sub

    ''' <summary>
    ''' Enter in the horizontal size box applies both size boxes through Tamaño when neither is
    ''' blank. Focus then moves to the vertical size box with its text selected. The text is
    ''' converted implicitly to Integer when it is passed.
    ''' </summary>
    Private Sub Thor_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)

        Select Case TipoControl

            Case "LBL"

                If e.KeyValue = Keys.Enter Then
                    If Not Nada(LblThor.Text, True) And Not Nada(LblTver.Text, True) Then
                        Tamaño(LblThor.Text, LblTver.Text)
                    End If

                    LblTver.Focus()
                    LblTver.SelectionStart = 0
                    LblTver.SelectionLength = Len(LblTver.Text)

                End If

                Exit Sub

            Case "TXT"

                If e.KeyValue = Keys.Enter Then
                    If Not Nada(TxtThor.Text, True) And Not Nada(TxtTver.Text, True) Then
                        Tamaño(TxtThor.Text, TxtTver.Text)
                    End If

                    TxtTver.Focus()
                    TxtTver.SelectionStart = 0
                    TxtTver.SelectionLength = Len(TxtTver.Text)

                End If

                Exit Sub

            Case "BOT"

                If e.KeyValue = Keys.Enter Then
                    If Not Nada(BotThor.Text, True) And Not Nada(BotTver.Text, True) Then
                        Tamaño(BotThor.Text, BotTver.Text)
                    End If

                    BotTver.Focus()
                    BotTver.SelectionStart = 0
                    BotTver.SelectionLength = Len(BotTver.Text)

                End If

                Exit Sub

        End Select

    End Sub

End Class
