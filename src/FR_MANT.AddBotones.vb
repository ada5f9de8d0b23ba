' Builds the buttons of the current screen at run time from the button-definition rows in DsBOT,
' plus an optional CONFIG button and one calendar button for each date text box. Each MiButton is
' positioned and scaled through Resolu, given its text, checked with Pantalla_Autorizada, placed
' on the form or on a tab page, and given an embedded or file image, a font and tooltips. It is
' then registered in three shared places that must stay aligned: a column in the Botones table
' whose caption encodes tab and control index, a slot in the MBot array, and an entry in IBot. The
' Ind_ fields keep the form control index of the standard HER- tool buttons. Calendar buttons take
' their colours from an ABRE button already registered on the same tab, so they are built after
' the definition rows, and the routine ends by sizing Fas_Bot to MBot.
Partial Public Class FR_MANT
    Inherits System.Windows.Forms.Form

#Region "Rutinas"

    ''' <summary>
    ''' Each call replaces Botones with a new table and restarts MBot from an empty array, while
    ''' IBot is only added to here. Pantalla, Tabs, Tab, MTxt, Campos and DsBOT are read as they
    ''' stand, so they must be filled before the call.
    ''' </summary>
    Private Sub AddBotones()

        Dim MiFontSty As FontStyle

        Dim MiBot As MiButton
        Dim MiPicBox As PictureBox
        Dim Columna As DataColumn


        ' Imagen_Boton holds the upper-cased image path of the current row, and is later reused to
        ' hold the font family name read from FNOBOT.
        Dim Imagen_Boton As String

        ' One colour pair for each tab number from 0 to 20, used only by the calendar buttons. An
        ' entry still equal to the form's own colours means no ABRE button has yet been found for
        ' that tab.
        Dim NColor(20) As Color
        Dim NForeColor(20) As Color
        ' All counters and the tab number are Short. I6 is reused for loop counts, string
        ' positions and the fixed 0 in the CONFIG caption.
        Dim I6, Tb, I81, I82, IR, TabNo, KP3 As Short
        Dim Filas_Bot() As DataRow
        ' AMED_TAM decides whether the current row's button is registered, ViVible whether a
        ' picture may be loaded, and IU whether a picture has already been assigned, which stops
        ' the later image checks.
        Dim AMED_TAM, ViVible, IU As Boolean

        'Selecciono los colores del Boton Abre de cada pestaña

        For I6 = 0 To 20
            ' Starting every tab at the form's colours marks it as not yet resolved. The calendar
            ' section compares against Me.BackColor to detect this.
            NColor(I6) = Me.BackColor
            NForeColor(I6) = Me.ForeColor
        Next I6

        ' KP3 is the index of the last filled MBot slot. Setting it to -1 and using ReDim (0 To
        ' -1) gives an empty array, so the first registered button lands in slot 0.
        KP3 = -1
        ReDim MBot(0 To KP3)

        Dim MiXX, MiYY As Integer


        Dim DEnl_Act As String
        Dim NomEnl_Act As String
        Dim Bitmap As System.IO.MemoryStream
        Dim ByteArray As Byte()

        Dim TxtSize As Single = 0
        ' RESTAMBOT is a percentage added to every font size below. For example, 25 turns an
        ' 8-point font into 8 × 1.25 = 10. When the parameter is empty the factor stays 0 and
        ' sizes are left untouched.
        If Not Nada(Par("RESTAMBOT")) Then TxtSize = Valor(Par("RESTAMBOT"))

        ' The table holds no rows, only one column for each registered button. The column is named
        ' after the button, and its caption is the two-digit tab number followed by the control's
        ' index as given by formato.
        Botones = New DataTable("BOTONES")
        ' The CONFIG button exists only on the initial screen, only when not on a PDA and only
        ' when Glo_Diseño is set. It is registered before any definition row, so a row also named
        ' CONFIG is later reported as a repeated button.
        If Pantalla = Pantalla_Inicial And Not Glo_Pda And Glo_Diseño Then
            MiBot = New MiButton
            MiBot.Nombre = "CONFIG"
            MiBot.Name = MiBot.Nombre

            ' Placed at 55% of the form width and 20 pixels down, with a fixed 250×40 size that
            ' Resolu does not scale. For a 1200-pixel-wide form, X is 660.
            MiBot.Location = New System.Drawing.Point(Me.Width * 0.55, 20)
            MiBot.Size = New Size(250, 40)
            MiBot.Text = ""
            MiBot.BackColor = MiColor("801",, Pantalla)
            MiBot.ForeColor = Color.White

            MiBot.TextAlign = ContentAlignment.MiddleCenter
            MiBot.FlatStyle = FlatStyle.Flat
            MiBot.FlatAppearance.BorderSize = 0
            ToolTip1.SetToolTip(MiBot, MiBot.Nombre & ":" & "CONFIG PANTALLAS")
            MiBot.Visible = True
            MiBot.VisSN = True

            MiBot.Act = "S"
            MiBot.Enabled = True
            ' Only the recorded Fta size goes through Resolu; the button's own Font is left as it
            ' is.
            MiBot.Fta = Resolu(MiBot.Font.Size, "X", PantaOriginalX, PantaOriginalY, "BOTFONTSIZE")

            ' U-CONFIG is stored in Enl, the same field that definition rows fill from ENLBOT.
            MiBot.Enl = "U-CONFIG"
            Columna = New DataColumn
            Columna.ColumnName = MiBot.Name
            Me.Controls.Add(MiBot)
            MiBot.BringToFront()
            I6 = 0
            ' The caption is built after Controls.Add because IndexOf returns -1 for a control not
            ' yet in the collection. Tab 00 stands for the form itself.
            Columna.Caption = Format(I6, "00") + formato(Me.Controls.IndexOf(MiBot), "00000")
            Botones.Columns.Add(Columna)
            MiBot.Caption = Campos_Caption(0, Me.Controls.IndexOf(MiBot), "")

            ' Registration keeps MBot and IBot in step: KP3 grows by one, the array is extended
            ' with Preserve, and the same slot number goes to IBot together with the name.
            KP3 = KP3 + 1
            ReDim Preserve MBot(0 To KP3)
            IBot.Add(KP3, MiBot.Nombre)
            MBot(KP3) = MiBot

        End If

        ' DataTable.Select returns the live DsBOT rows, so values written into Filas_Bot below
        ' (COFBOT, IMABOT, FTABOT) change the shared table too. Sorting by TABBOT then ORDBOT
        ' fixes the order in which buttons are added to each container, and with it their control
        ' indexes and MBot slots.
        Filas_Bot = DsBOT.Tables(0).Select("FRMBOT = '" & Pantalla & "'", "TABBOT,ORDBOT")

        ' With no matching rows UBound is -1 and the loop body never runs.
        For IR = 0 To UBound(Filas_Bot)
            MiBot = New MiButton
            MiBot.Nombre = (Filas_Bot(IR)("NOMBOT"))
            MiBot.Name = MiBot.Nombre

            ' This case covers HER- tool buttons, and IMPRIMIR on M-ETI, on a type M form in
            ' Version11 style. They skip horizontal scaling: X is the raw POXBOT times 1.75 and
            ' the size is taken unscaled, while Y is still scaled. POXBOT 100 gives X 175.
            If (Mid(MiBot.Nombre, 1, 4) = "HER-" Or (MiBot.Nombre = "IMPRIMIR" And Pantalla = "M-ETI")) And Cadena(Fila_Frm(0)("TIPFRM")) = "M" And Version11(EstFrm) Then
                MiBot.Location = New Point(1.75 * Filas_Bot(IR)("POXBOT"), Resolu(Filas_Bot(IR)("POYBOT"), "Y", PantaOriginalX, PantaOriginalY, "BOTLOCATION"))
                MiBot.Size = New Size(Filas_Bot(IR)("TAXBOT"), Filas_Bot(IR)("TAYBOT"))
            Else
                ' All other buttons have position and size scaled by Resolu from the original
                ' screen size PantaOriginalX × PantaOriginalY, with X and Y handled separately.
                MiBot.Location = New Point(Resolu(Filas_Bot(IR)("POXBOT"), "X", PantaOriginalX, PantaOriginalY, "BOTLOCATION"), Resolu(Filas_Bot(IR)("POYBOT"), "Y", PantaOriginalX, PantaOriginalY, "BOTLOCATION"))
                MiBot.Size = New Size(Resolu(Filas_Bot(IR)("TAXBOT"), "X", PantaOriginalX, PantaOriginalY, "BOTSIZE"), Resolu(Filas_Bot(IR)("TAYBOT"), "Y", PantaOriginalX, PantaOriginalY, "BOTSIZE"))
            End If



            ' The Then branch is empty. On U-CONFIG, on the machine named by Glo_Alumno_Practicas,
            ' every button except CFGWEB keeps only its name, position and size: it is never added
            ' to a container or registered, and control goes straight to Siguiente_Boton.
            If Pantalla = "U-CONFIG" AndAlso System.Environment.MachineName = Glo_Alumno_Practicas And MiBot.Nombre <> "CFGWEB" Then
            Else
                MiBot.Text = Traduce_Campos(Cadena(Filas_Bot(IR)("TXTBOT"))) 'no corta el texto
                ' Text passes through Traduce_Campos and, with Glo_Idioma, through Idioma. It is
                ' passed to Idioma again after the FUN- and server-label steps below.
                If Glo_Idioma Then MiBot.Text = Idioma(MiBot.Text)
                If Glo_FormatoPantallas = 1 And MiBot.Name = "HER-BAJ" Then
                    ' With Glo_FormatoPantallas 1 the HER-BAJ button is pinned to the right at X =
                    ' form width − 1.5 × button width, and Y is kept. A 40-pixel button on a
                    ' 1000-pixel form goes to X 940.
                    MiBot.Location = New Point(Me.Width - 1.5 * MiBot.Size.Width, MiBot.Location.Y)
                End If
                ' On PRIN-PORT, when any of the three Empresa checks holds, the two server buttons
                ' get labels built from element 2 of Get_Campos on the server parameters.
                ' ACTSERREM shows SERVIDOR1's element and ACTSERLOC shows SERVIDOR2's. Both choose
                ' between the connection label and the ready label by whether SERVIDOR1's element
                ' contains 1466.
                If Pantalla = "PRIN-PORT" AndAlso (Empresa("CCH0") Or Empresa("CELDA") Or Empresa("PROFESA")) Then
                    If MiBot.Nombre = "ACTSERREM" Then
                        If InStr(Get_Campos(Par("SERVIDOR1"))(2), "1466") > 0 Then
                            MiBot.Text = " *** CONEXIÓN " + Get_Campos(Par("SERVIDOR1"))(2) + " *** "
                        Else
                            MiBot.Text = " *** PREPARADO NUEVO REMOTO *** "
                        End If
                    End If
                    If MiBot.Nombre = "ACTSERLOC" Then
                        If InStr(Get_Campos(Par("SERVIDOR1"))(2), "1466") > 0 Then
                            MiBot.Text = " *** CONEXIÓN " + Get_Campos(Par("SERVIDOR2"))(2) + " *** "
                        Else
                            MiBot.Text = " *** PREPARADO NUEVO LOCAL *** "
                        End If
                    End If
                End If
                ' Text containing FUN- is replaced by the result of Traduce_Funciones, so a label
                ' can be computed when the button is built.
                If InStr(MiBot.Text, "FUN-") > 0 Then MiBot.Text = Traduce_Funciones(MiBot.Text)
                If Glo_Idioma Then MiBot.Text = Idioma(MiBot.Text)

                ' Buttons with the EMA prefix whose label contains @ are shown in lower case,
                ' after translation.
                If Mid(MiBot.Nombre, 1, 3) = "EMA" And InStr(MiBot.Text, "@") > 0 Then
                    MiBot.Text = LCase(MiBot.Text)
                End If
                ' The action fields are copied from the row as strings. CAMBOT passes through
                ' Quita_Intros and then Quita_Parentesis before being stored in Cam.
                MiBot.Ac1 = Cadena(Filas_Bot(IR)("AC1BOT"))
                MiBot.Enl = Cadena(Filas_Bot(IR)("ENLBOT"))
                MiBot.Cam = Quita_Parentesis(Quita_Intros(Cadena(Filas_Bot(IR)("CAMBOT"))))
                MiBot.Acc = Cadena(Filas_Bot(IR)("ACCBOT"))
                MiBot.Act = Cadena(Filas_Bot(IR)("ACTBOT"))
                MiBot.Ord = Cadena(Filas_Bot(IR)("ORDBOT"))
                ' Version11 style centres the text and draws the button flat with no border. On
                ' PRIN screens the text is left-aligned instead and padded with four leading
                ' spaces, which shifts it away from the left edge.
                If Version11(EstFrm) Then
                    MiBot.TextAlign = ContentAlignment.MiddleCenter
                    If Mid(Pantalla, 1, 4) = "PRIN" Then
                        MiBot.TextAlign = ContentAlignment.MiddleLeft
                        MiBot.Text = "    " & MiBot.Text
                    End If
                    MiBot.FlatStyle = FlatStyle.Flat
                    MiBot.FlatAppearance.BorderSize = 0
                End If
                ' ACTBOT A disables the button but keeps Act as A. The authorisation checks below
                ' may still change Act to N.
                If MiBot.Act = "A" Then
                    MiBot.Enabled = False
                End If
                ' Buttons that open a screen through Enl are checked with Pantalla_Autorizada
                ' after Sustituye_Pantalla. When refused, colour code 560 is written into the
                ' shared row's COFBOT, which the later MiColor call turns into the back colour,
                ' and the button is disabled with Act N. The marker AUTORIZADO skips this check.
                If MiBot.Enl <> "" And MiBot.Enl <> "AUTORIZADO" Then
                    If Not Pantalla_Autorizada(Sustituye_Pantalla(MiBot.Enl)) Then
                        Filas_Bot(IR)("COFBOT") = "560"
                        MiBot.Enabled = False
                        MiBot.Act = "N"
                    End If
                End If
                ' For a non-tool button whose action opens a screen, the screen name is read from
                ' just after FUN-ABRE-PANTA= up to the first ) or |. With Acc
                ' "(FUN-ABRE-PANTA=M-CLI)" the match is at 2, reading starts at 17 and yields
                ' M-CLI, which is then checked the same way as Enl.
                I6 = InStr(MiBot.Acc, "FUN-ABRE-PANTA=")
                If I6 > 0 And Mid(MiBot.Name, 1, 4) <> "HER-" Then
                    NomEnl_Act = ""
                    ' When neither ) nor | follows, the name runs to the end of Acc.
                    For I81 = I6 + 15 To Len(MiBot.Acc)
                        If Mid(MiBot.Acc, I81, 1) = ")" Or Mid(MiBot.Acc, I81, 1) = "|" Then
                            Exit For
                        Else
                            NomEnl_Act = NomEnl_Act & Mid(MiBot.Acc, I81, 1)
                        End If
                    Next
                    If Not Pantalla_Autorizada(Sustituye_Pantalla(NomEnl_Act)) Then
                        Filas_Bot(IR)("COFBOT") = "560"
                        MiBot.Enabled = False
                        MiBot.Act = "N"
                    End If
                Else
                    ' Otherwise, when Pantallas_No is *, plain buttons with no Enl are disabled
                    ' the same way as refused ones. This applies on the initial screen or any
                    ' screen whose name contains PRIN. HER buttons are excluded, as are SEM and
                    ' EMA prefixes and a short list of named buttons such as ACTUASEM, LOGO and
                    ' YOUTUBE.
                    If Pantallas_No = "*" And MiBot.Enl = "" Then
                        If Mid(MiBot.Nombre, 1, 3) <> "HER" Then
                            If (Pantalla = Pantalla_Inicial Or InStr(Pantalla, "PRIN") > 0) And Not Mid(MiBot.Nombre, 1, 3) = "SEM" And Not MiBot.Nombre = "ACTUASEM" And Not Mid(MiBot.Nombre, 1, 3) = "EMA" And Not MiBot.Nombre = "WEBSOFYS" And Not MiBot.Nombre = "LOGO" And Not MiBot.Nombre = "YOUTUBE" Then
                                Filas_Bot(IR)("COFBOT") = "560"
                                MiBot.Enabled = False
                                MiBot.Act = "N"
                            End If
                        End If
                    End If
                End If
                ' Once the checks are done, the AUTORIZADO marker is cleared, leaving Enl empty on
                ' the button.
                If MiBot.Enl = "AUTORIZADO" Then
                    MiBot.Enl = ""
                End If
                MiBot.Pas = Cadena(Filas_Bot(IR)("PASBOT"))
                ' AMED_TAM starts true and is cleared only when the tab number is out of range. It
                ' decides whether the button gets a Botones column, an MBot slot and an IBot
                ' entry.
                AMED_TAM = True
                ' Val reads TABBOT: 0 puts the button on the form, and 1 to Tabs puts it on that
                ' tab page.
                TabNo = Val(Filas_Bot(IR)("TABBOT"))
                If Version11(EstFrm) Then MiBot.Cursor = Cursors.Hand
                ' Grid line buttons (first line, last line, add line and delete line) are shrunk
                ' to 25×25 and laid along the top of their grid. U-PES-FAB screens are excluded.
                ' FUX- actions are accepted as well as FUN-.
                If Mid(Pantalla, 1, 9) <> "U-PES-FAB" And (InStr(MiBot.Acc, "FUN-PRIMER-LIN") > 0 Or InStr(MiBot.Acc, "FUN-ULTIMA-LIN") > 0 Or InStr(MiBot.Acc, "FUN-AÑADELINEA") > 0 Or InStr(MiBot.Acc, "FUN-BORRALINEA") > 0) Then
                    DEnl_Act = Quita_Parentesis(MiBot.Acc)
                    If Mid(DEnl_Act, 1, 4) = "FUN-" Or Mid(DEnl_Act, 1, 4) = "FUX-" Then
                        NomEnl_Act = ""
                        ' The grid name follows the 15-character prefix. For
                        ' "FUN-AÑADELINEA=GRID1)" the closing ) is at 21, so the name is Mid(16,
                        ' 5) = GRID1. Without a ), ten characters are taken.
                        I6 = InStr(16, DEnl_Act, ")")
                        If I6 > 0 Then
                            NomEnl_Act = Mid(DEnl_Act, 16, I6 - 16)
                        Else
                            NomEnl_Act = Mid(DEnl_Act, 16, 10)
                        End If

                        ' Only names that Gi contains are laid out. Any other name leaves the
                        ' button where its row placed it.
                        If Gi.Contains(NomEnl_Act) Then
                            MiBot.TextAlign = ContentAlignment.MiddleLeft
                            MiBot.FlatStyle = FlatStyle.Flat
                            MiBot.FlatAppearance.BorderSize = 0
                            MiBot.Size = New Size(25, 25)
                            MiXX = 10
                            MiYY = 0
                            ' These are the X offsets from the grid edge with width 25: ULTIMA 10,
                            ' PRIMER 20 + 37.5, AÑADE 30 + 75 = 105, BORRA 40 + 112.5. Assigning
                            ' to the Integer MiXX rounds halves to even, giving 58 and 152.
                            ' Replacing FUX with FUN lets both prefixes share these cases.
                            Select Case Replace(Mid(DEnl_Act, 1, 15), "FUX", "FUN")
                                Case "FUN-ULTIMA-LIN="
                                    MiXX = 10 + 0 * MiBot.Size.Width
                                Case "FUN-PRIMER-LIN="
                                    MiXX = 20 + 1.5 * MiBot.Size.Width
                                Case "FUN-AÑADELINEA="
                                    MiXX = 30 + 3 * MiBot.Size.Width
                                Case "FUN-BORRALINEA="
                                    MiXX = 40 + 4.5 * MiBot.Size.Width
                            End Select
                            If Par("POSICBOT") = "I" Then
                                MiBot.Location = New Point(MiXX + Grid(Gi(NomEnl_Act)).Location.X, Grid(Gi(NomEnl_Act)).Location.Y)
                            Else
                                MiBot.Location = New Point(Grid(Gi(NomEnl_Act)).Width - 5 - (MiXX + Grid(Gi(NomEnl_Act)).Location.X), Grid(Gi(NomEnl_Act)).Location.Y)
                            End If
                            ' Grids_Con_Botones is a comma-delimited list. Wrapping each name in
                            ' commas, as in ",GRID1,", keeps GRID1 from matching inside
                            ' ",GRID10,", and the InStr test stops a grid from being listed twice.
                            If InStr(Grids_Con_Botones, "," & NomEnl_Act & ",") = 0 Then
                                Grids_Con_Botones = Grids_Con_Botones & "," & NomEnl_Act & ","
                            End If
                        End If
                    End If
                End If

                ' The YOUTUBE button takes its picture from the base64 text in T_YouTube, read
                ' through a memory stream. IU is reset when the IMABOT block below runs, so an
                ' IMABOT value can still replace this picture.
                If MiBot.Nombre = "YOUTUBE" Then
                    ByteArray = Convert.FromBase64String(T_YouTube)
                    Bitmap = New System.IO.MemoryStream()
                    Bitmap.Write(ByteArray, 0, ByteArray.Length)
                    MiBot.Image = System.Drawing.Bitmap.FromStream(Bitmap, True, False)
                    IU = True
                    MiBot.Image = System.Drawing.Bitmap.FromStream(Bitmap, True, False)
                    IU = True
                    ViVible = True
                End If
                ' TabNo 0, or a form without tabs, puts the button on the form and forces TabNo to
                ' 0 for the caption. A number from 1 to Tabs puts it on page TabNo − 1. A larger
                ' number only warns in development mode, and the button is left out of every
                ' container and every registry.
                If TabNo = 0 Or Tabs = 0 Then 'pone el boton en la parte de abajo
                    Me.Controls.Add(MiBot)
                    TabNo = 0
                    ' For LOGO, when Existe_Logo is set, a stretched, sunken picture box showing
                    ' i_logo is added at the button's exact bounds, in the same container as the
                    ' button.
                    If MiBot.Nombre = "LOGO" And Existe_Logo Then
                        MiPicBox = New PictureBox
                        MiPicBox.Location = MiBot.Location
                        MiPicBox.Size = MiBot.Size
                        MiPicBox.BorderStyle = BorderStyle.Fixed3D
                        MiPicBox.SizeMode = PictureBoxSizeMode.StretchImage
                        MiPicBox.Image = i_logo

                        MiPicBox.SendToBack()
                        Me.Controls.Add(MiPicBox)
                    End If
                ElseIf TabNo <= Tabs Then
                    Tab.TabPages(TabNo - 1).Controls.Add(MiBot)
                    ' On the first tab, when Hay_Lista is set, the button is taken out of the
                    ' keyboard tab order.
                    If TabNo = 1 And Hay_Lista Then MiBot.TabStop = False
                    If MiBot.Nombre = "LOGO" And Existe_Logo Then
                        MiPicBox = New PictureBox
                        MiPicBox.Location = MiBot.Location
                        MiPicBox.Size = MiBot.Size
                        MiPicBox.BorderStyle = BorderStyle.Fixed3D
                        MiPicBox.SizeMode = PictureBoxSizeMode.StretchImage
                        MiPicBox.Image = i_logo
                        MiPicBox.SendToBack()
                        Tab.TabPages(TabNo - 1).Controls.Add(MiPicBox)
                    End If
                Else
                    If Glo_Desarrollo Or Glo_DesarrolloBraletro Then MsgBox("AVISO: El botón " + MiBot.Nombre + " está en una pestaña incorrecta (la " & TabNo & ")", MsgBoxStyle.SystemModal)
                    AMED_TAM = False
                End If
                ' VisSN keeps the configured visibility apart from Visible, which a later step,
                ' such as the TAREAS rule, may still change.
                If Cadena(Filas_Bot(IR)("VISBOT")) = "N" Then
                    MiBot.Visible = False
                    MiBot.VisSN = False
                Else
                    MiBot.VisSN = True
                End If
                ' BORBOT codes are 1 Flat, 2 Popup, 3 Standard and 4 System. Any other non-empty
                ' value leaves the style set above.
                If Cadena(Filas_Bot(IR)("BORBOT")) <> "" Then
                    If Cadena(Filas_Bot(IR)("BORBOT")) = "1" Then MiBot.FlatStyle = FlatStyle.Flat
                    If Cadena(Filas_Bot(IR)("BORBOT")) = "2" Then MiBot.FlatStyle = FlatStyle.Popup
                    If Cadena(Filas_Bot(IR)("BORBOT")) = "3" Then MiBot.FlatStyle = FlatStyle.Standard
                    If Cadena(Filas_Bot(IR)("BORBOT")) = "4" Then MiBot.FlatStyle = FlatStyle.System
                End If

                ' Colours are resolved through MiColor with a label naming the button, and the raw
                ' codes are kept in Col and Cof. A refused button reaches here with COFBOT already
                ' set to 560.
                If Not Nada(Filas_Bot(IR)("COLBOT")) Then MiBot.ForeColor = MiColor(Filas_Bot(IR)("COLBOT"), "BOTON " & MiBot.Nombre, Pantalla)
                If Not Nada(Filas_Bot(IR)("COFBOT")) Then MiBot.BackColor = MiColor(Filas_Bot(IR)("COFBOT"), "BOTON " & MiBot.Nombre, Pantalla)
                MiBot.Col = Cadena(Filas_Bot(IR)("COLBOT"))
                MiBot.Cof = Cadena(Filas_Bot(IR)("COFBOT"))

                ' AMED is assigned from the row as it is, without Cadena, so the value's type
                ' follows the column.
                MiBot.Amed = Filas_Bot(IR)("AMED")

                ' Tooltips start with the button name and ENLBOT.DEFBOT. ABR buttons add the F4
                ' search hint and CONS buttons the Shift+F4 hint. For others, the text goes
                ' through Traduce_Campos when it contains !, and through Idioma with Glo_Idioma.
                ' The image checks below may replace this tooltip.
                If Mid(MiBot.Nombre, 1, 3) = "ABR" Then
                    ToolTip1.SetToolTip(MiBot, MiBot.Nombre & ":" & Cadena(Filas_Bot(IR)("ENLBOT")) & "." & Cadena(Filas_Bot(IR)("DEFBOT")) & " (F4 Buscar)")
                ElseIf Mid(MiBot.Nombre, 1, 4) = "CONS" Then
                    ToolTip1.SetToolTip(MiBot, MiBot.Nombre & ":" & Cadena(Filas_Bot(IR)("ENLBOT")) & "." & Cadena(Filas_Bot(IR)("DEFBOT")) & " (May+F4 Abrir)")
                Else
                    Dim C_Def As String = Cadena(Filas_Bot(IR)("ENLBOT")) & "." & Cadena(Filas_Bot(IR)("DEFBOT"))
                    If InStr(C_Def, "!") > 0 Then C_Def = Traduce_Campos(C_Def)
                    If Glo_Idioma Then C_Def = Idioma(C_Def)
                    ToolTip1.SetToolTip(MiBot, MiBot.Nombre & ":" & C_Def)
                End If


                MiBot.Def = Cadena(Filas_Bot(IR)("DEFBOT"))

                ' The image block runs when IMABOT is set or the button is a HER- tool. A HER-
                ' button without IMABOT gets ViVible false, so no picture is loaded, but its
                ' name-based tooltip and Ind_ index are still set.
                If Not Nada(Filas_Bot(IR)("IMABOT")) Or Mid(MiBot.Name, 1, 4) = "HER-" Then
                    ViVible = True
                    If Nada(Filas_Bot(IR)("IMABOT")) Then
                        ViVible = False
                    Else
                        ' On another application drive the stored path is upper-cased and C: is
                        ' replaced, and the result is written back into the row. With AppDrive D:,
                        ' c:\img\x.gif becomes D:\IMG\X.GIF.
                        If AppDrive <> "C:" Then
                            Filas_Bot(IR)("IMABOT") = Replace(UCase(Filas_Bot(IR)("IMABOT")), "C:", AppDrive)
                        End If
                    End If
                    ' IU becomes true only when a picture is actually assigned, and each later
                    ' check runs only while it is false. With ViVible true the first match wins;
                    ' with ViVible false every check runs and only the name-based tooltip and Ind_
                    ' parts take effect.
                    IU = False
                    ' The path may come out of Procesa_Funcion, and it is upper-cased so that the
                    ' .GIF names below compare in one case.
                    Imagen_Boton = UCase(Quita_Parentesis(Procesa_Funcion(Cadena(Filas_Bot(IR)("IMABOT")))))
                    If Not IU Then
                        ' Matching is by substring of the full path, so a file whose name ends
                        ' with a listed name also matches: C:\IMG\XDESPLE.GIF counts as
                        ' DESPLE.GIF. Matched pictures are decoded from the embedded base64 text,
                        ' so the file itself is not read.
                        If InStr(Imagen_Boton, "DESPLE.GIF") <> 0 Then
                            If Nada(Cadena(Filas_Bot(IR)("DEFBOT"))) Then ToolTip1.SetToolTip(MiBot, "Abrir " & Cadena(Filas_Bot(IR)("ENLBOT")))
                            If ViVible Then
                                ByteArray = Convert.FromBase64String(T_des) 'cargamos el des
                                Bitmap = New System.IO.MemoryStream()
                                Bitmap.Write(ByteArray, 0, ByteArray.Length)
                                MiBot.Image = System.Drawing.Bitmap.FromStream(Bitmap, True, False)
                                IU = True
                            End If
                        End If
                    End If

                    If Not IU Then
                        If InStr(Imagen_Boton, "CONSULP.GIF") <> 0 Then
                            If ViVible Then
                                ByteArray = Convert.FromBase64String(T_conp)
                                Bitmap = New System.IO.MemoryStream()
                                Bitmap.Write(ByteArray, 0, ByteArray.Length)
                                MiBot.Image = System.Drawing.Bitmap.FromStream(Bitmap, True, False)
                                IU = True
                            End If
                        End If
                    End If

                    If Not IU Then
                        ' The print case matches either the IMPRIMIR.GIF image or any name
                        ' starting HER-IM. HER-IM1, HER-IM2 and HER-IMP each get their own
                        ' picture, tooltip from DEFBOT and Ind_ index.
                        If InStr(Imagen_Boton, "IMPRIMIR.GIF") > 0 Or Mid(MiBot.Name, 1, 6) = "HER-IM" Then
                            If MiBot.Nombre = "HER-IM1" Then
                                ToolTip1.SetToolTip(MiBot, Cadena(Filas_Bot(IR)("DEFBOT")))
                                If ViVible Then
                                    ByteArray = Convert.FromBase64String(T_im1)
                                    Bitmap = New System.IO.MemoryStream()
                                    Bitmap.Write(ByteArray, 0, ByteArray.Length)
                                    MiBot.Image = System.Drawing.Bitmap.FromStream(Bitmap, True, False)
                                    IU = True
                                End If
                                ' Ind_Im1 and the other Ind_ fields hold the button's index in
                                ' Me.Controls. For a button placed on a tab page, IndexOf returns
                                ' -1.
                                Ind_Im1 = Me.Controls.IndexOf(MiBot)
                            End If
                            If MiBot.Nombre = "HER-IM2" Then
                                ToolTip1.SetToolTip(MiBot, Cadena(Filas_Bot(IR)("DEFBOT")))
                                If ViVible Then
                                    ByteArray = Convert.FromBase64String(T_im2)
                                    Bitmap = New System.IO.MemoryStream()
                                    Bitmap.Write(ByteArray, 0, ByteArray.Length)
                                    MiBot.Image = System.Drawing.Bitmap.FromStream(Bitmap, True, False)
                                    IU = True
                                End If
                                Ind_Im2 = Me.Controls.IndexOf(MiBot)
                            End If
                            If MiBot.Nombre = "HER-IMP" Then
                                ToolTip1.SetToolTip(MiBot, Cadena(Filas_Bot(IR)("DEFBOT")))
                                If ViVible Then
                                    ByteArray = Convert.FromBase64String(T_imp)
                                    Bitmap = New System.IO.MemoryStream()
                                    Bitmap.Write(ByteArray, 0, ByteArray.Length)
                                    MiBot.Image = System.Drawing.Bitmap.FromStream(Bitmap, True, False)
                                    IU = True
                                End If
                                Ind_Imp = Me.Controls.IndexOf(MiBot)
                            End If
                            ' Any other button reaching the print case, whether a non-HER button
                            ' with the print image or another HER-IM name, falls back to the T_imp
                            ' picture.
                            If ViVible And Not IU Then
                                ByteArray = Convert.FromBase64String(T_imp)
                                Bitmap = New System.IO.MemoryStream()
                                Bitmap.Write(ByteArray, 0, ByteArray.Length)
                                MiBot.Image = System.Drawing.Bitmap.FromStream(Bitmap, True, False)
                                IU = True
                            End If
                        End If
                    End If

                    If Not IU Then
                        ' Here and in the checks below, InStr's position is used directly as a
                        ' truth value: any non-zero position, combined with Or and the name test,
                        ' counts as a match.
                        If (InStr(Imagen_Boton, "SALIR.GIF")) Or MiBot.Name = "HER-SAL" Then
                            If ViVible Then
                                If InStr(Imagen_Boton, "SALIR.GIF") <> 0 Then
                                    ByteArray = Convert.FromBase64String(T_sal)
                                    Bitmap = New System.IO.MemoryStream()
                                    Bitmap.Write(ByteArray, 0, ByteArray.Length)
                                    MiBot.Image = System.Drawing.Bitmap.FromStream(Bitmap, True, False)
                                    IU = True
                                Else
                                    ' HER-SAL with some other image loads that file.
                                    ' A path that does not exist leaves the button without an
                                    ' image, and Image.FromFile keeps the file locked while the
                                    ' image lives.
                                    If Existe_fic(Imagen_Boton) Then MiBot.Image = System.Drawing.Image.FromFile(Imagen_Boton)
                                    IU = True
                                End If
                            End If
                            If MiBot.Nombre = "HER-SAL" Then
                                ToolTip1.SetToolTip(MiBot, "Salir de pantalla " + Pantalla + ". Esc")
                                Ind_Sal = Me.Controls.IndexOf(MiBot)
                            End If
                        End If
                    End If

                    If Not IU Then
                        If InStr(Imagen_Boton, "AYUDA.GIF") Or MiBot.Name = "HER-AYU" Then
                            If ViVible Then
                                ByteArray = Convert.FromBase64String(T_ayu)
                                Bitmap = New System.IO.MemoryStream()
                                Bitmap.Write(ByteArray, 0, ByteArray.Length)
                                MiBot.Image = System.Drawing.Bitmap.FromStream(Bitmap, True, False)
                                IU = True
                            End If
                            If MiBot.Nombre = "HER-AYU" Then
                                ToolTip1.SetToolTip(MiBot, "Ayuda - F1")
                                Ind_Ayu = Me.Controls.IndexOf(MiBot)
                            End If
                        End If
                    End If

                    If Not IU Then
                        If InStr(Imagen_Boton, "ALTAS.GIF") Or MiBot.Name = "HER-ALT" Then
                            If ViVible Then
                                ' In Version11 style, non-tool buttons with the altas picture get
                                ' the T_altd data, while HER-ALT and older styles use T_alt. The
                                ' bajas, último and primero checks below split the same way.
                                If MiBot.Name <> "HER-ALT" And Version11(EstFrm) Then
                                    ByteArray = Convert.FromBase64String(T_altd)
                                Else
                                    ByteArray = Convert.FromBase64String(T_alt)
                                End If

                                Bitmap = New System.IO.MemoryStream()
                                Bitmap.Write(ByteArray, 0, ByteArray.Length)
                                MiBot.Image = System.Drawing.Bitmap.FromStream(Bitmap, True, False)
                                IU = True
                            End If
                            If MiBot.Nombre = "HER-ALT" Then
                                ToolTip1.SetToolTip(MiBot, "Altas. Crear " & Fi1Frm & " --> F7")
                                Ind_Alt = Me.Controls.IndexOf(MiBot)
                            End If
                        End If
                    End If

                    If Not IU Then
                        ' A button also named ENTRAOK that is given this picture shows a message
                        ' box once the picture is loaded.
                        If InStr(Imagen_Boton, "ACEPTAR.GIF") Or MiBot.Name = "HER-ACE" Then

                            If ViVible Then
                                ByteArray = Convert.FromBase64String(T_ace)
                                Bitmap = New System.IO.MemoryStream()
                                Bitmap.Write(ByteArray, 0, ByteArray.Length)
                                MiBot.Image = System.Drawing.Bitmap.FromStream(Bitmap, True, False)
                                IU = True
                                If MiBot.Name = "ENTRAOK" Then
                                    MsgBox("TAMAÑO")
                                End If
                            End If


                            If MiBot.Nombre = "HER-ACE" Then
                                ToolTip1.SetToolTip(MiBot, "Aceptar la búsqueda o Refrescar Información --> F5")
                                Ind_Ace = Me.Controls.IndexOf(MiBot)
                            End If
                        End If
                    End If

                    If Not IU Then
                        If InStr(Imagen_Boton, "BAJAS.GIF") Or MiBot.Name = "HER-BAJ" Then
                            If ViVible Then
                                If MiBot.Name <> "HER-BAJ" And Version11(EstFrm) Then
                                    ByteArray = Convert.FromBase64String(T_bajd)
                                Else
                                    ByteArray = Convert.FromBase64String(T_baj)
                                End If
                                Bitmap = New System.IO.MemoryStream()
                                Bitmap.Write(ByteArray, 0, ByteArray.Length)
                                MiBot.Image = System.Drawing.Bitmap.FromStream(Bitmap, True, False)
                                IU = True
                            End If
                            If MiBot.Nombre = "HER-BAJ" Then
                                ToolTip1.SetToolTip(MiBot, "Borrar. Eliminar " & Fi1Frm & " --> F8")
                                Ind_Baj = Me.Controls.IndexOf(MiBot)
                            End If
                        End If
                    End If

                    If Not IU Then
                        If InStr(Imagen_Boton, "ULTIMO.GIF") Or MiBot.Name = "HER-ULT" Then
                            If ViVible Then
                                If MiBot.Name <> "HER-ULT" And Version11(EstFrm) Then
                                    ByteArray = Convert.FromBase64String(T_ultd)
                                Else
                                    ByteArray = Convert.FromBase64String(T_ult)
                                End If
                                Bitmap = New System.IO.MemoryStream()
                                Bitmap.Write(ByteArray, 0, ByteArray.Length)
                                MiBot.Image = System.Drawing.Bitmap.FromStream(Bitmap, True, False)
                                IU = True
                            End If
                            If MiBot.Nombre = "HER-ULT" Then
                                ToolTip1.SetToolTip(MiBot, "Último registro. Tecla Fin")
                                Ind_Ult = Me.Controls.IndexOf(MiBot)
                            End If
                        End If
                    End If

                    If Not IU Then
                        If InStr(Imagen_Boton, "PRIMERO.GIF") Or MiBot.Name = "HER-PRI" Then
                            If ViVible Then
                                If MiBot.Name <> "HER-PRI" And Version11(EstFrm) Then
                                    ByteArray = Convert.FromBase64String(T_prid)
                                Else
                                    ByteArray = Convert.FromBase64String(T_pri)
                                End If
                                Bitmap = New System.IO.MemoryStream()
                                Bitmap.Write(ByteArray, 0, ByteArray.Length)
                                MiBot.Image = System.Drawing.Bitmap.FromStream(Bitmap, True, False)
                                IU = True
                            End If
                            If MiBot.Nombre = "HER-PRI" Then
                                ToolTip1.SetToolTip(MiBot, "Primer registro. Tecla Inicio")
                                Ind_Pri = Me.Controls.IndexOf(MiBot)
                            End If
                        End If
                    End If

                    If Not IU Then
                        If InStr(Imagen_Boton, "COPIAR.GIF") Then
                            If ViVible Then
                                ByteArray = Convert.FromBase64String(T_cop)
                                Bitmap = New System.IO.MemoryStream()
                                Bitmap.Write(ByteArray, 0, ByteArray.Length)
                                MiBot.Image = System.Drawing.Bitmap.FromStream(Bitmap, True, False)
                                IU = True
                            End If
                        End If
                    End If

                    If Not IU Then
                        If InStr(Imagen_Boton, "ENVIAR.GIF") Or MiBot.Name = "HER-ENV" Then
                            If ViVible Then
                                ByteArray = Convert.FromBase64String(T_env)
                                Bitmap = New System.IO.MemoryStream()
                                Bitmap.Write(ByteArray, 0, ByteArray.Length)
                                MiBot.Image = System.Drawing.Bitmap.FromStream(Bitmap, True, False)
                                IU = True
                            End If
                            If MiBot.Nombre = "HER-ENV" Then
                                ToolTip1.SetToolTip(MiBot, "Grabar y Enviar a la pantalla anterior --> F12")
                                Ind_Env = Me.Controls.IndexOf(MiBot)
                            End If
                        End If
                    End If

                    If Not IU Then
                        If InStr(Imagen_Boton, "BUSCAR.GIF") Or MiBot.Name = "HER-BUS" Then
                            If ViVible Then
                                ByteArray = Convert.FromBase64String(T_bus)
                                Bitmap = New System.IO.MemoryStream()
                                Bitmap.Write(ByteArray, 0, ByteArray.Length)
                                MiBot.Image = System.Drawing.Bitmap.FromStream(Bitmap, True, False)
                                IU = True
                            End If
                            If MiBot.Nombre = "HER-BUS" Then
                                ToolTip1.SetToolTip(MiBot, "(Buscar para seleccionar " & Fi2Frm & " --> F4). (Buscar todo --> Mayús+F4)")
                                Ind_Bus = Me.Controls.IndexOf(MiBot)
                            End If
                        End If
                    End If

                    If Not IU Then
                        If InStr(Imagen_Boton, "CANCELAR.GIF") Or MiBot.Name = "HER-CAN" Then
                            If ViVible Then
                                ByteArray = Convert.FromBase64String(T_can)
                                Bitmap = New System.IO.MemoryStream()
                                Bitmap.Write(ByteArray, 0, ByteArray.Length)
                                MiBot.Image = System.Drawing.Bitmap.FromStream(Bitmap, True, False)
                                IU = True
                            End If
                            If MiBot.Nombre = "HER-CAN" Then
                                ToolTip1.SetToolTip(MiBot, "Cancelar proceso actual --> F6")
                                Ind_Can = Me.Controls.IndexOf(MiBot)
                            End If
                        End If
                    End If

                    If Not IU Then
                        If InStr(Imagen_Boton, "GRABAR.GIF") Or MiBot.Name = "HER-GRA" Then
                            If ViVible Then
                                ByteArray = Convert.FromBase64String(T_gra)
                                Bitmap = New System.IO.MemoryStream()
                                Bitmap.Write(ByteArray, 0, ByteArray.Length)
                                MiBot.Image = System.Drawing.Bitmap.FromStream(Bitmap, True, False)
                                IU = True

                            End If
                            If MiBot.Nombre = "HER-GRA" Then
                                ToolTip1.SetToolTip(MiBot, "Grabar " & Fi1Frm & " --> F10")
                                Ind_Gra = Me.Controls.IndexOf(MiBot)
                            End If
                        End If
                    End If

                    If Not IU Then
                        If InStr(Imagen_Boton, "ANTERIOR.GIF") Or MiBot.Name = "HER-ANT" Then
                            If ViVible Then
                                ByteArray = Convert.FromBase64String(T_ant)
                                Bitmap = New System.IO.MemoryStream()
                                Bitmap.Write(ByteArray, 0, ByteArray.Length)
                                MiBot.Image = System.Drawing.Bitmap.FromStream(Bitmap, True, False)
                                IU = True

                            End If
                            If MiBot.Nombre = "HER-ANT" Then
                                ToolTip1.SetToolTip(MiBot, "Anterior registro. Tecla -")
                                Ind_Ant = Me.Controls.IndexOf(MiBot)
                            End If
                        End If
                    End If

                    If Not IU Then
                        If InStr(Imagen_Boton, "SIGUIENT.GIF") Or MiBot.Name = "HER-SIG" Then
                            If ViVible Then
                                ByteArray = Convert.FromBase64String(T_sig)
                                Bitmap = New System.IO.MemoryStream()
                                Bitmap.Write(ByteArray, 0, ByteArray.Length)
                                MiBot.Image = System.Drawing.Bitmap.FromStream(Bitmap, True, False)
                                IU = True
                            End If
                            If MiBot.Nombre = "HER-SIG" Then
                                ToolTip1.SetToolTip(MiBot, "Siguiente registro. Tecla +")
                                Ind_Sig = Me.Controls.IndexOf(MiBot)
                            End If
                        End If
                    End If

                    If Not IU Then
                        If InStr(Imagen_Boton, "MODIFICA.GIF") Or MiBot.Name = "HER-MOD" Then
                            If ViVible Then
                                ByteArray = Convert.FromBase64String(T_mod)
                                Bitmap = New System.IO.MemoryStream()
                                Bitmap.Write(ByteArray, 0, ByteArray.Length)
                                MiBot.Image = System.Drawing.Bitmap.FromStream(Bitmap, True, False)
                                IU = True
                            End If
                            If MiBot.Nombre = "HER-MOD" Then
                                ToolTip1.SetToolTip(MiBot, "Modificar " & Fi1Frm & " --> F9")
                                Ind_Mod = Me.Controls.IndexOf(MiBot)
                            End If
                        End If
                    End If

                    If Not IU Then
                        If InStr(Imagen_Boton, "MTEXTO.GIF") Then
                            If ViVible Then
                                ByteArray = Convert.FromBase64String(T_mtexto)
                                Bitmap = New System.IO.MemoryStream()
                                Bitmap.Write(ByteArray, 0, ByteArray.Length)
                                MiBot.Image = System.Drawing.Bitmap.FromStream(Bitmap, True, False)
                                IU = True
                            End If
                        End If
                    End If

                    If Not IU Then
                        If InStr(Imagen_Boton, "BUSCARP.GIF") Then
                            If ViVible Then
                                ByteArray = Convert.FromBase64String(T_buscarp)
                                Bitmap = New System.IO.MemoryStream()
                                Bitmap.Write(ByteArray, 0, ByteArray.Length)
                                MiBot.Image = System.Drawing.Bitmap.FromStream(Bitmap, True, False)
                                IU = True
                            End If
                        End If
                    End If

                    If Not IU Then
                        If InStr(Imagen_Boton, "ACEPTARP.GIF") Then
                            If ViVible Then
                                ByteArray = Convert.FromBase64String(T_aceptarp)
                                Bitmap = New System.IO.MemoryStream()
                                Bitmap.Write(ByteArray, 0, ByteArray.Length)
                                MiBot.Image = System.Drawing.Bitmap.FromStream(Bitmap, True, False)
                                IU = True
                            End If
                        End If
                    End If

                    If Not IU Then
                        If InStr(Imagen_Boton, "IMPRIMIP.GIF") Then
                            If ViVible Then
                                ByteArray = Convert.FromBase64String(T_imprimip)
                                Bitmap = New System.IO.MemoryStream()
                                Bitmap.Write(ByteArray, 0, ByteArray.Length)
                                MiBot.Image = System.Drawing.Bitmap.FromStream(Bitmap, True, False)
                                IU = True
                            End If
                        End If
                    End If
                    If Not IU Then
                        If InStr(Imagen_Boton, "ACTUALIZ.GIF") Then
                            If ViVible Then
                                ' In Version11 style, ACTUALIZ.GIF takes the same T_actualip data
                                ' used further down for ACTUALIP.GIF.
                                If Version11(EstFrm) Then
                                    ByteArray = Convert.FromBase64String(T_actualip)
                                Else
                                    ByteArray = Convert.FromBase64String(T_actualiz)

                                End If
                                Bitmap = New System.IO.MemoryStream()
                                Bitmap.Write(ByteArray, 0, ByteArray.Length)
                                MiBot.Image = System.Drawing.Bitmap.FromStream(Bitmap, True, False)
                                IU = True
                            End If
                        End If
                    End If

                    If Not IU Then
                        If InStr(Imagen_Boton, "MAS.GIF") Then
                            If ViVible Then
                                ByteArray = Convert.FromBase64String(T_mas)
                                Bitmap = New System.IO.MemoryStream()
                                Bitmap.Write(ByteArray, 0, ByteArray.Length)
                                MiBot.Image = System.Drawing.Bitmap.FromStream(Bitmap, True, False)
                                IU = True
                            End If
                        End If
                    End If

                    If Not IU Then
                        If InStr(Imagen_Boton, "MENOS.GIF") Then
                            If ViVible Then
                                ByteArray = Convert.FromBase64String(T_menos)
                                Bitmap = New System.IO.MemoryStream()
                                Bitmap.Write(ByteArray, 0, ByteArray.Length)
                                MiBot.Image = System.Drawing.Bitmap.FromStream(Bitmap, True, False)
                                IU = True
                            End If
                        End If
                    End If

                    If Not IU Then
                        If InStr(Imagen_Boton, "CONSUL.GIF") Then
                            If ViVible Then
                                ByteArray = Convert.FromBase64String(T_con)
                                Bitmap = New System.IO.MemoryStream()
                                Bitmap.Write(ByteArray, 0, ByteArray.Length)
                                MiBot.Image = System.Drawing.Bitmap.FromStream(Bitmap, True, False)
                                IU = True
                            End If
                        End If
                    End If

                    If Not IU Then
                        If InStr(Imagen_Boton, "VERIMA.GIF") Then
                            If ViVible Then
                                ByteArray = Convert.FromBase64String(T_verima)
                                Bitmap = New System.IO.MemoryStream()
                                Bitmap.Write(ByteArray, 0, ByteArray.Length)
                                MiBot.Image = System.Drawing.Bitmap.FromStream(Bitmap, True, False)
                                IU = True
                            End If
                        End If
                    End If

                    If Not IU Then
                        If InStr(Imagen_Boton, "EXCEL.GIF") Then
                            If ViVible Then
                                ByteArray = Convert.FromBase64String(T_excel)
                                Bitmap = New System.IO.MemoryStream()
                                Bitmap.Write(ByteArray, 0, ByteArray.Length)
                                MiBot.Image = System.Drawing.Bitmap.FromStream(Bitmap, True, False)
                                IU = True
                            End If
                        End If
                    End If

                    If Not IU Then
                        If InStr(Imagen_Boton, "EMAIL.GIF") Then
                            If ViVible Then
                                ByteArray = Convert.FromBase64String(T_email)
                                Bitmap = New System.IO.MemoryStream()
                                Bitmap.Write(ByteArray, 0, ByteArray.Length)
                                MiBot.Image = System.Drawing.Bitmap.FromStream(Bitmap, True, False)
                                IU = True
                            End If
                        End If
                    End If

                    If Not IU Then
                        If InStr(Imagen_Boton, "FICDOC.GIF") Then
                            If ViVible Then
                                ByteArray = Convert.FromBase64String(T_ficdoc)
                                Bitmap = New System.IO.MemoryStream()
                                Bitmap.Write(ByteArray, 0, ByteArray.Length)
                                MiBot.Image = System.Drawing.Bitmap.FromStream(Bitmap, True, False)
                                IU = True
                            End If
                        End If
                    End If

                    If Not IU Then
                        If InStr(Imagen_Boton, "CAPTURA.GIF") Then
                            If ViVible Then
                                ByteArray = Convert.FromBase64String(T_captura)
                                Bitmap = New System.IO.MemoryStream()
                                Bitmap.Write(ByteArray, 0, ByteArray.Length)
                                MiBot.Image = System.Drawing.Bitmap.FromStream(Bitmap, True, False)
                                IU = True
                            End If
                        End If
                    End If

                    If Not IU Then
                        If InStr(Imagen_Boton, "CANIMA.GIF") Then
                            If ViVible Then
                                ByteArray = Convert.FromBase64String(T_canima)
                                Bitmap = New System.IO.MemoryStream()
                                Bitmap.Write(ByteArray, 0, ByteArray.Length)
                                MiBot.Image = System.Drawing.Bitmap.FromStream(Bitmap, True, False)
                                IU = True
                            End If
                        End If
                    End If

                    If Not IU Then
                        If InStr(Imagen_Boton, "ALTASP.GIF") Then
                            If ViVible Then
                                ByteArray = Convert.FromBase64String(T_altasp)
                                Bitmap = New System.IO.MemoryStream()
                                Bitmap.Write(ByteArray, 0, ByteArray.Length)
                                MiBot.Image = System.Drawing.Bitmap.FromStream(Bitmap, True, False)
                                IU = True
                            End If
                        End If
                    End If

                    If Not IU Then
                        If InStr(Imagen_Boton, "CODBAR.GIF") Then
                            If ViVible Then
                                ByteArray = Convert.FromBase64String(T_codbar)
                                Bitmap = New System.IO.MemoryStream()
                                Bitmap.Write(ByteArray, 0, ByteArray.Length)
                                MiBot.Image = System.Drawing.Bitmap.FromStream(Bitmap, True, False)
                                IU = True
                            End If
                        End If
                    End If

                    If Not IU Then
                        If InStr(Imagen_Boton, "IMAGEN.GIF") Then
                            If ViVible Then
                                ByteArray = Convert.FromBase64String(T_imagen)
                                Bitmap = New System.IO.MemoryStream()
                                Bitmap.Write(ByteArray, 0, ByteArray.Length)
                                MiBot.Image = System.Drawing.Bitmap.FromStream(Bitmap, True, False)
                                IU = True
                            End If
                        End If
                    End If

                    If Not IU Then
                        If InStr(Imagen_Boton, "CALCU.GIF") Then
                            If ViVible Then
                                ByteArray = Convert.FromBase64String(T_calcu)
                                Bitmap = New System.IO.MemoryStream()
                                Bitmap.Write(ByteArray, 0, ByteArray.Length)
                                MiBot.Image = System.Drawing.Bitmap.FromStream(Bitmap, True, False)
                                IU = True
                            End If
                        End If
                    End If

                    If Not IU Then
                        If InStr(Imagen_Boton, "CANCELAP.GIF") Then
                            If ViVible Then
                                ByteArray = Convert.FromBase64String(T_cancelap)
                                Bitmap = New System.IO.MemoryStream()
                                Bitmap.Write(ByteArray, 0, ByteArray.Length)
                                MiBot.Image = System.Drawing.Bitmap.FromStream(Bitmap, True, False)
                                IU = True
                            End If
                        End If
                    End If

                    If Not IU Then
                        If InStr(Imagen_Boton, "WORD.GIF") Then
                            If ViVible Then
                                ByteArray = Convert.FromBase64String(T_word)
                                Bitmap = New System.IO.MemoryStream()
                                Bitmap.Write(ByteArray, 0, ByteArray.Length)
                                MiBot.Image = System.Drawing.Bitmap.FromStream(Bitmap, True, False)
                                IU = True
                            End If
                        End If
                    End If

                    If Not IU Then
                        If InStr(Imagen_Boton, "GPS.GIF") Then
                            If ViVible Then
                                ByteArray = Convert.FromBase64String(T_gps)
                                Bitmap = New System.IO.MemoryStream()
                                Bitmap.Write(ByteArray, 0, ByteArray.Length)
                                MiBot.Image = System.Drawing.Bitmap.FromStream(Bitmap, True, False)
                                IU = True
                            End If
                        End If
                    End If

                    If Not IU Then
                        If InStr(Imagen_Boton, "ARRIBA.GIF") Then
                            If ViVible Then
                                ByteArray = Convert.FromBase64String(T_arriba)
                                Bitmap = New System.IO.MemoryStream()
                                Bitmap.Write(ByteArray, 0, ByteArray.Length)
                                MiBot.Image = System.Drawing.Bitmap.FromStream(Bitmap, True, False)
                                IU = True
                            End If
                        End If
                    End If

                    If Not IU Then
                        If InStr(Imagen_Boton, "ABAJO.GIF") Then
                            If ViVible Then
                                ByteArray = Convert.FromBase64String(T_abajo)
                                Bitmap = New System.IO.MemoryStream()
                                Bitmap.Write(ByteArray, 0, ByteArray.Length)
                                MiBot.Image = System.Drawing.Bitmap.FromStream(Bitmap, True, False)
                                IU = True
                            End If
                        End If
                    End If


                    If Not IU Then
                        If InStr(Imagen_Boton, "ACTUALIP.GIF") Then
                            If ViVible Then
                                ByteArray = Convert.FromBase64String(T_actualip)
                                Bitmap = New System.IO.MemoryStream()
                                Bitmap.Write(ByteArray, 0, ByteArray.Length)
                                MiBot.Image = System.Drawing.Bitmap.FromStream(Bitmap, True, False)
                                IU = True
                            End If
                        End If
                    End If


                    If Not IU Then
                        If InStr(Imagen_Boton, "IMAGENES.GIF") Then
                            If ViVible Then
                                ByteArray = Convert.FromBase64String(T_imagenes)
                                Bitmap = New System.IO.MemoryStream()
                                Bitmap.Write(ByteArray, 0, ByteArray.Length)
                                MiBot.Image = System.Drawing.Bitmap.FromStream(Bitmap, True, False)
                                IU = True
                            End If
                        End If
                    End If

                    If Not IU Then

                        ' A name under MESAS\ with no extension points into WsofysPath as a PNG:
                        ' MESAS\M1 becomes WsofysPath\MESAS\M1.PNG.
                        If Mid(Imagen_Boton, 1, 6) = "MESAS\" And (InStr(Imagen_Boton, ".") = 0) Then
                            Imagen_Boton = WsofysPath & "\" & Imagen_Boton & ".PNG"
                        End If


                        ' Only existing files are loaded. N_MES buttons show the file as a
                        ' stretched background with left-aligned text and no border; other buttons
                        ' use it as their image.
                        If Existe_fic(Imagen_Boton) Then
                            If Mid(MiBot.Nombre, 1, 5) <> "N_MES" Then
                                MiBot.Image = System.Drawing.Bitmap.FromFile(Imagen_Boton)
                                IU = True
                            Else
                                IU = True
                                MiBot.BackgroundImage = System.Drawing.Bitmap.FromFile(Imagen_Boton)
                                MiBot.BackgroundImageLayout = ImageLayout.Stretch
                                MiBot.ImageAlign = ContentAlignment.MiddleRight
                                MiBot.TextAlign = ContentAlignment.MiddleLeft
                                MiBot.FlatStyle = FlatStyle.Flat
                                MiBot.FlatAppearance.BorderSize = 0
                            End If
                        End If
                    End If
                End If

                ' With both a picture and text, the text goes below the picture. A button whose
                ' text is SAT keeps the picture on the left, and N_MES buttons centre both over
                ' their background.
                If Not Nada(Filas_Bot(IR)("IMABOT")) And Not Nada(Filas_Bot(IR)("TXTBOT")) Then
                    MiBot.TextAlign = ContentAlignment.BottomCenter
                    MiBot.ImageAlign = ContentAlignment.TopCenter
                    If MiBot.Text = "SAT" Then
                        MiBot.ImageAlign = ContentAlignment.MiddleLeft

                    End If
                    If Mid(MiBot.Nombre, 1, 5) = "N_MES" Then
                        MiBot.TextAlign = ContentAlignment.MiddleCenter
                        MiBot.ImageAlign = ContentAlignment.MiddleCenter
                    End If

                End If

                ' A non-zero ORTBOT sets the keyboard tab order through TabOrd and TabIndex; 0
                ' leaves TabIndex as it was.
                If Valor(Filas_Bot(IR)("ORTBOT")) <> 0 Then
                    MiBot.TabOrd = Filas_Bot(IR)("ORTBOT")
                    MiBot.TabIndex = MiBot.TabOrd
                End If

                Dim Tamfont As Single = 0

                ' FNOBOT names a font family, held in Imagen_Boton for reuse. FTIBOT selects the
                ' style and FTABOT the size, and an FTABOT of 0 or empty is written back to the
                ' row as 8.
                If Not Nada(Filas_Bot(IR)("FNOBOT")) Then
                    Imagen_Boton = Filas_Bot(IR)("FNOBOT")
                    ' A style code outside 1 to 9 gives Regular.
                    MiFontSty = FontStyle.Regular
                    If Filas_Bot(IR)("FTIBOT") = "1" Then MiFontSty = FontStyle.Bold
                    If Filas_Bot(IR)("FTIBOT") = "2" Then MiFontSty = FontStyle.Italic
                    If (Filas_Bot(IR)("FTIBOT") = "3") Or Nada(Filas_Bot(IR)("FTIBOT")) Then MiFontSty = FontStyle.Regular
                    If Filas_Bot(IR)("FTIBOT") = "4" Then MiFontSty = FontStyle.Strikeout
                    If Filas_Bot(IR)("FTIBOT") = "5" Then MiFontSty = FontStyle.Underline
                    If Filas_Bot(IR)("FTIBOT") = "6" Then MiFontSty = FontStyle.Bold Or FontStyle.Underline
                    If Filas_Bot(IR)("FTIBOT") = "7" Then MiFontSty = FontStyle.Bold Or FontStyle.Italic Or FontStyle.Underline
                    If Filas_Bot(IR)("FTIBOT") = "8" Then MiFontSty = FontStyle.Italic Or FontStyle.Underline
                    If Filas_Bot(IR)("FTIBOT") = "9" Then MiFontSty = FontStyle.Bold Or FontStyle.Italic
                    If Valor(Filas_Bot(IR)("FTABOT")) = 0 Then Filas_Bot(IR)("FTABOT") = "8"
                    ' Version11 uses the stored size as it is, while older styles scale it with
                    ' Resolu. RESTAMBOT then applies: a size scaled to 9 with TxtSize 20 becomes
                    ' 10.8.
                    If Version11(EstFrm) Then
                        Tamfont = Filas_Bot(IR)("FTABOT")
                    Else
                        Tamfont = Resolu(Filas_Bot(IR)("FTABOT"), "X", PantaOriginalX, PantaOriginalY, "BOTFONTSIZE")
                    End If

                    If TxtSize <> 0 Then
                        Tamfont = Tamfont * (1 + TxtSize / 100)
                    End If
                    MiBot.Font = New System.Drawing.Font(Imagen_Boton, Tamfont, MiFontSty)
                Else
                    ' Without FNOBOT the button keeps its default font, and the adjusted size goes
                    ' only into Fta, not into the button's Font.
                    Tamfont = MiBot.Font.Size
                    If TxtSize <> 0 Then
                        Tamfont = Tamfont * (1 + TxtSize / 100)
                    End If
                End If
                MiBot.Fno = Cadena(Filas_Bot(IR)("FNOBOT"))
                MiBot.Fti = Cadena(Filas_Bot(IR)("FTIBOT"))
                ' An empty FTIBOT is recorded as 3, the Regular code, so Fti is never empty.
                If MiBot.Fti = "" Then MiBot.Fti = "3"
                ' When Nada reports the size as empty, 7 is recorded instead.
                If Nada(Tamfont, True) Then Tamfont = 7
                MiBot.Fta = Tamfont

                If AMED_TAM Then
                    Columna = New DataColumn
                    ' Only buttons with a valid tab get a column. The caption pairs the tab with
                    ' the control's index in its own container: the form's Controls for tab 0, the
                    ' tab page's Controls otherwise. Campos_Caption receives the same pair.
                    Columna.ColumnName = (Filas_Bot(IR)("NOMBOT"))
                    If TabNo = 0 Then
                        Columna.Caption = Format(TabNo, "00") + formato(Me.Controls.IndexOf(MiBot), "00000")
                        ' A repeated name is reported and skipped before Columns.Add, which would
                        ' throw on a duplicate column name. The button stays in its container but
                        ' gets no MBot slot and no IBot entry.
                        If Botones.Columns.IndexOf(Columna.ColumnName) = -1 Then
                            Botones.Columns.Add(Columna)
                            MiBot.Caption = Campos_Caption(0, Me.Controls.IndexOf(MiBot), "")
                        Else
                            MsgBox("AVISO: El botón " & Columna.ColumnName & " ya existe." & vbCrLf & "Si tiene creada una preferencia NBOT para " & Pantalla & " y " & Columna.ColumnName & " elimínela", MsgBoxStyle.SystemModal)
                            GoTo Siguiente_Boton
                        End If
                    Else


                        ' A repeated name on a tab page is handled as on the form: a warning,
                        ' and the button is not registered.
                        Columna.Caption = Format(TabNo, "00") + formato(Tab.TabPages(TabNo - 1).Controls.IndexOf(MiBot), "00000")
                        If Botones.Columns.IndexOf(Columna.ColumnName) = -1 Then
                            Botones.Columns.Add(Columna)
                            MiBot.Caption = Campos_Caption(TabNo, Tab.TabPages(TabNo - 1).Controls.IndexOf(MiBot), "")
                        Else
                            MsgBox("AVISO: El botón " & Columna.ColumnName & " ya existe." & vbCrLf & "Si tiene creada una preferencia NBOT para " & Pantalla & " y " & Columna.ColumnName & " elimínela", MsgBoxStyle.SystemModal)
                            GoTo Siguiente_Boton
                        End If
                    End If

                    ' For users whose name starts with TAREAS, only HER-SAL, ACERCADE, ACTUV7 and
                    ' ACTUV7T stay visible. VisSN still holds the configured visibility.
                    If Mid(Glo_Usu, 1, 6) = "TAREAS" And MiBot.Nombre <> "HER-SAL" And MiBot.Nombre <> "ACERCADE" And MiBot.Nombre <> "ACTUV7" And MiBot.Nombre <> "ACTUV7T" Then
                        MiBot.Visible = False
                    End If


                    ' The MBot slot and the IBot entry share the number KP3. Keep the increment,
                    ' the ReDim Preserve and both assignments together so the two stay aligned.
                    KP3 = KP3 + 1
                    ReDim Preserve MBot(0 To KP3)
                    IBot.Add(KP3, MiBot.Nombre)
                    MBot(KP3) = MiBot
                End If


            End If
Siguiente_Boton:
            ' Every row reaches this label, including rows skipped for a repeated name. Only this
            ' entry of the local array is cleared; the DataRow stays in DsBOT.
            Filas_Bot(IR) = Nothing
        Next
        Dim NomCajONo As String
        'Asigno bot Botones Calendario
        For I6 = 0 To UBound(MTxt) - 1
            ' Text boxes in MTxt with Tip F, scanned from index 0 to UBound − 1, get a calendar
            ' button named C_ plus the box name. It is linked to U-CAL, with Cam set to the box
            ' name and FECHA.
            If MTxt(I6).Tip = "F" Then
                MiBot = New MiButton
                MiBot.TabStop = False
                MiBot.Nombre = "C_" & MTxt(I6).Nombre
                MiBot.Name = MiBot.Nombre
                MiBot.FlatStyle = FlatStyle.Flat
                ' The button sits flush with the box's right edge, 20 pixels wide and as tall as
                ' the box.
                MiBot.Location = New System.Drawing.Point(MTxt(I6).Location.X + MTxt(I6).Width, MTxt(I6).Location.Y)
                MiBot.Size = New Size(20, MTxt(I6).Height)
                MiBot.Enl = "U-CAL"
                MiBot.Cam = MTxt(I6).Nombre + "|FECHA"
                ' MiXX and MiYY end up in Ac1 as two FUN-ASIGNACION actions for O-PAR1 and O-PAR2.
                ' X moves 250 left when the box lies within 300 pixels of the right edge. Y starts
                ' 20 below the box and is pulled up to height − 300 if 200 more would pass the
                ' bottom. If Y is still above 750, it goes 330 above the box, so height 800 with
                ' box Y 600 gives 620, then 500.
                MiXX = MTxt(I6).Location.X
                If MiXX > Me.Size.Width - 300 Then MiXX = MiXX - 250

                MiYY = MTxt(I6).Location.Y + 20
                If MiYY + 200 > Me.Size.Height Then MiYY = Me.Size.Height - 300

                If MiYY > 750 Then MiYY = MTxt(I6).Location.Y - 330
                MiBot.Ac1 = "(FUN-ASIGNACION=!O-PAR1|" & MiXX & ")(FUN-ASIGNACION=!O-PAR2|" & MiYY & ")"

                MiBot.Act = "S"
                ' The tab is taken from the Campos column named after the box: Campos_Tab derives
                ' it from that column's caption, so the calendar button joins the box's container.
                NomCajONo = Campos.Columns(Campos.Columns.IndexOf(MTxt(I6).Nombre)).Caption
                TabNo = Campos_Tab(NomCajONo)
                If TabNo = 0 Or Tabs = 0 Then 'pone el boton en la parte de abajo
                    Me.Controls.Add(MiBot)
                    TabNo = 0
                    ' Colours are looked up once for each tab. While NColor(0) still equals the
                    ' form's colour, the first ABRE button whose Botones caption starts with tab
                    ' 00 supplies back and fore colours, which are cached for later calendar
                    ' buttons. If no such button exists, the form's colours stay.
                    If NColor(0).ToString = Me.BackColor.ToString Then
                        For I82 = 0 To UBound(MBot)
                            If Mid(MBot(I82).Nombre, 1, 4) = "ABRE" Then
                                If Val(Mid(Botones.Columns(MBot(I82).Nombre).Caption, 1, 2)) = 0 Then
                                    NColor(0) = MBot(I82).BackColor
                                    NForeColor(0) = MBot(I82).ForeColor
                                    Exit For
                                End If
                            End If
                        Next
                    End If
                    MiBot.BackColor = NColor(0)
                    MiBot.ForeColor = NForeColor(0)
                ElseIf TabNo <= Tabs Then
                    Tab.TabPages(TabNo - 1).Controls.Add(MiBot)
                    ' The same lookup runs for a tab page, comparing the two-digit tab prefix of
                    ' each ABRE caption with TabNo. NColor has room for tabs up to 20.
                    If NColor(TabNo).ToString = Me.BackColor.ToString Then
                        For I82 = 0 To UBound(MBot)
                            If Mid(MBot(I82).Nombre, 1, 4) = "ABRE" Then
                                If Val(Mid(Botones.Columns(MBot(I82).Nombre).Caption, 1, 2)) = TabNo Then
                                    NColor(TabNo) = MBot(I82).BackColor
                                    NForeColor(TabNo) = MBot(I82).ForeColor
                                    Exit For
                                End If
                            End If
                        Next
                    End If
                    MiBot.BackColor = NColor(TabNo)
                    MiBot.ForeColor = NForeColor(TabNo)
                End If
                ' An empty VisSNX counts as visible, like S.
                MiBot.VisSN = (MTxt(I6).VisSNX = "S" Or MTxt(I6).VisSNX = "")
                If MiBot.VisSN Then
                    MiBot.Visible = True
                Else
                    MiBot.Visible = False
                End If
                ToolTip1.SetToolTip(MiBot, "Calendario " + MTxt(I6).Nombre)

                ' Every calendar button shows the T_des picture, the same data used for
                ' DESPLE.GIF. The memory stream is left open, as Image.FromStream requires for the
                ' image's lifetime.
                ByteArray = Convert.FromBase64String(T_des) 'cargamos el des
                Bitmap = New System.IO.MemoryStream()
                Bitmap.Write(ByteArray, 0, ByteArray.Length)
                MiBot.Image = System.Drawing.Bitmap.FromStream(Bitmap, True, False)

                IU = True
                MiBot.ImageAlign = ContentAlignment.MiddleCenter

                Columna = New DataColumn
                Columna.ColumnName = MiBot.Name
                ' The caption and registration follow the same tab-and-index format as the
                ' definition buttons, so the ABRE colour lookup and Campos_Caption read them in
                ' the same way.
                If TabNo = 0 Then
                    Columna.Caption = Format(TabNo, "00") + formato(Me.Controls.IndexOf(MiBot), "00000")
                    Botones.Columns.Add(Columna)
                    MiBot.Caption = Campos_Caption(0, Me.Controls.IndexOf(MiBot), "")
                Else
                    Columna.Caption = Format(TabNo, "00") + formato(Tab.TabPages(TabNo - 1).Controls.IndexOf(MiBot), "00000")
                    Botones.Columns.Add(Columna)
                    MiBot.Caption = Campos_Caption(TabNo, Tab.TabPages(TabNo - 1).Controls.IndexOf(MiBot), "")
                End If
                KP3 = KP3 + 1
                ReDim Preserve MBot(0 To KP3)
                IBot.Add(KP3, MiBot.Nombre)
                MBot(KP3) = MiBot

            End If
        Next 'fin calendario
        ' After all buttons, MBot grows by one more slot, which stays Nothing, and Fas_Bot is
        ' sized to the same bounds. Slots 1 to the end of Fas_Bot are set to 1, while slot 0 keeps
        ' its earlier value, or the default when the array was empty.
        KP3 = KP3 + 1
        ReDim Preserve MBot(0 To KP3)
        ReDim Preserve Fas_Bot(0 To KP3)
        For Tb = 1 To UBound(Fas_Bot)
            Fas_Bot(Tb) = 1
        Next

    End Sub

#End Region

End Class
