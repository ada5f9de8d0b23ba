' Builds the form's data-entry controls and the matching column schema from the configuration rows
' in DsTXT for the current screen (Pantalla). In inline mode it only adds one navigation textbox
' for the list and one per grid, then returns. In full mode it turns each row into a RichTextBox
' (type R) or a MiTextbox that carries the row's settings. It places each control on the form or
' on a tab page and gives each MiTextbox a typed column in Campos, plus a copy in the grid's own
' column table when LISTXT names a grid. Each MiTextbox is stored in MTxt and its index is
' recorded under its name in ITxt. The full pass leaves one empty trailing MTxt slot, which the
' inline pass then fills.
Imports Prinerex.Comun_Publico
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine
Imports Ini
Imports System.Drawing.Printing
Imports Microsoft.PointOfService
Imports System.Net.Mail
Imports System.Net.Http
'Imports Interop.EpelOcx
Imports System.ServiceProcess
Imports MailKit.Net.Pop3
Imports MailKit.Net.Imap
Imports MailKit
Imports MailKit.Security
Imports MimeKit
Imports MimeKit.Text


Partial Public Class FR_MANT
    Inherits System.Windows.Forms.Form


    '''<summary>
    ''' Añade TextBox en pantalla
    '''</summary>
    '''<param name="Solo_LisCtr">SI TRAE TRUE NO CREA LOS TEXTOS FÍSICOS, SOLAMENTE LOS CAMPOS Y MANEJO ANCHO PARA FORMATEAR ETC SE UTILIZA PARA LOS MANTENIMIENTOS INLINE</param>
    Private Sub AddTextos(ByVal Solo_LisCtr As Boolean)

        Dim Mtx As New MiTextbox

        Dim Its As Short
        Dim Col_Campo As DataColumn, Col_CampoAux As DataColumn
        Dim Fil_Txt As System.Data.DataRow

        ' Index of the last filled MTxt slot; both branches grow MTxt with ReDim Preserve around
        ' it.
        Dim Num_Mtx As Short

        Dim Fuente_Combo As String

        Dim Estilo_Fuente As FontStyle
        Dim FilTxt() As System.Data.DataRow, Tab_Txt As Integer
        Dim It As Short

        ' Font size before screen scaling, kept in Mtx.Fta so the unscaled value stays available
        ' after Resolu resizes the real font.
        Dim Tamañox As Single

        Dim Fil_Grid As Short


        ' Inline mode adds to the Campos table and MTxt array already built by a full pass; it
        ' creates no controls from DsTXT.
        If Solo_LisCtr Then
            If Hay_Lista Then
                Mtx = New MiTextbox
                Mtx.Nombre = "LISCTR"                 'Nombre del Campo de la lista
                Mtx.Name = Mtx.Nombre
                Mtx.ReadOnly = False
                Mtx.Location = New Point(10 + Lista.Location.X, 10 + Lista.Location.Y)
                ' A fixed 20 by 20 design size is passed through Resolu with the original screen
                ' dimensions, as every other size and position here is.
                Mtx.Size = New Size(Resolu(20, "X", PantaOriginalX, PantaOriginalY, "TEXTSIZE"), Resolu(20, "Y", PantaOriginalX, PantaOriginalY, "TEXTSIZE"))
                Mtx.VisSN = True

                ' On screens whose name starts with U-PES-FAB the list's navigation textbox is
                ' still registered and gets a column, but it stays hidden.
                If Mid(Pantalla, 1, 9) = "U-PES-FAB" Then
                    'nueva funcionalidad para poder hacer estudio de pesos de varias máquinas a la vez
                    ' Esto no es la mejor solución pero ya se modificará en caso de que se quieran usar con fabricacion este lo ha
                    Mtx.VisSN = False
                    Mtx.Visible = False

                End If

                ToolTip1.SetToolTip(Mtx, Mtx.Nombre & ": Utilice las teclas de subir o bajar")

                'Caption por donde va (el ToolTips son una posibilidad, pero puede también el Caption
                If Tab_Lista <> 0 Then
                    ' Tab numbers are 1-based, so tab N is TabPages(N - 1); 0 means the control
                    ' sits directly on the form.
                    Me.Tab.TabPages(Tab_Lista - 1).Controls.Add(Mtx)
                Else
                    Me.Controls.Add(Mtx)
                End If


                Col_Campo = New System.Data.DataColumn
                Col_Campo.DataType = System.Type.GetType("System.String")
                Col_Campo.ColumnName = Mtx.Nombre
                If Tab_Lista = 0 Then
                    ' Campos_Caption receives the control's position inside its container, so this
                    ' must run after Controls.Add; before that, IndexOf would return -1.
                    Col_Campo.Caption = Campos_Caption(0, Me.Controls.IndexOf(Mtx), "", "0")
                Else
                    Col_Campo.Caption = Campos_Caption(Tab_Lista, Me.Tab.TabPages(Tab_Lista - 1).Controls.IndexOf(Mtx), "", "0")
                End If

                If Glo_Idioma Then Col_Campo.Caption = Idioma(Col_Campo.Caption)
                Mtx.Caption = Col_Campo.Caption


                Me.Campos.Columns.Add(Col_Campo)
                ' Writes into the spare last slot left by the earlier pass, then grows the array
                ' by one so a spare slot remains for the next grid.
                Num_Mtx = UBound(MTxt)

                ITxt.Add(Num_Mtx, Mtx.Nombre)
                MTxt(Num_Mtx) = Mtx
                Num_Mtx = Num_Mtx + 1
                ReDim Preserve MTxt(Num_Mtx)
            End If

            ' Grids are numbered from 1; with Tot_Grids at 0 this loop does not run.
            For Fil_Grid = 1 To Tot_Grids
                Mtx = New MiTextbox
                Mtx.Nombre = "LISCTR_" + Grid(Fil_Grid).Nombre                 'Nombre del Campo de la lista
                Mtx.Name = Mtx.Nombre
                Mtx.ReadOnly = False
                Mtx.Location = New Point(10 + Grid(Fil_Grid).Location.X, 10 + Grid(Fil_Grid).Location.Y)
                Mtx.Size = New Size(Resolu(20, "X", PantaOriginalX, PantaOriginalY, "TEXTSIZE"), Resolu(20, "Y", PantaOriginalX, PantaOriginalY, "TEXTSIZE"))
                ' A grid sized 0 by 0 gets a hidden, non-visible navigation textbox that is still
                ' registered and still gets a column.
                If Grid(Fil_Grid).Size.Width = 0 And Grid(Fil_Grid).Size.Height = 0 Then
                    Mtx.VisSN = False
                    Mtx.Visible = False
                Else
                    Mtx.VisSN = True
                End If
                ToolTip1.SetToolTip(Mtx, Mtx.Nombre & ": Utilice las teclas de subir o bajar")

                'Caption por donde va (el ToolTips son una posibilidad, pero puede también el Caption
                If Grid(Fil_Grid).Tab <> 0 Then
                    Me.Tab.TabPages(Grid(Fil_Grid).Tab - 1).Controls.Add(Mtx)
                Else
                    Me.Controls.Add(Mtx)
                End If


                Col_Campo = New System.Data.DataColumn
                Col_Campo.DataType = System.Type.GetType("System.String")
                Col_Campo.ColumnName = Mtx.Nombre
                If Grid(Fil_Grid).Tab = 0 Then
                    Col_Campo.Caption = Campos_Caption(0, Me.Controls.IndexOf(Mtx), "", "0")
                Else
                    Col_Campo.Caption = Campos_Caption(Grid(Fil_Grid).Tab, Me.Tab.TabPages(Grid(Fil_Grid).Tab - 1).Controls.IndexOf(Mtx), "", "0")
                End If
                If Glo_Idioma Then Col_Campo.Caption = Idioma(Col_Campo.Caption)
                ' When the grid's Ult field exists, the navigation box takes the next tab index
                ' after it, so tabbing from that field enters the grid.
                If Existe_Texto(Grid(Fil_Grid).Ult) Then
                    Mtx.TabIndex = Texto(Grid(Fil_Grid).Ult).TabIndex + 1
                End If
                Mtx.Caption = Col_Campo.Caption


                Me.Campos.Columns.Add(Col_Campo)




                Num_Mtx = UBound(MTxt)

                ITxt.Add(Num_Mtx, Mtx.Nombre)
                MTxt(Num_Mtx) = Mtx
                ' A non-zero TabOrd on the grid overrides the tab index set from Ult above.
                If Grid(Fil_Grid).TabOrd <> 0 Then Me.Texto("LISCTR_" & Grid(Fil_Grid).Nombre).TabIndex = Grid(Fil_Grid).TabOrd
                Num_Mtx = Num_Mtx + 1
                ReDim Preserve MTxt(Num_Mtx)


            Next

            ' Inline mode ends here and skips the reset below, which would discard the columns
            ' built by the full pass.
            Exit Sub
        End If
        ' A full pass starts from an empty Campos table, an empty field list and no RTF field
        ' name.
        CampoRtf = ""
        Me.Campos = New DataTable("CAMPOS")
        Campos_Str = ""

        ' Starting at -1 makes the first registered textbox land in MTxt(0); the ReDim Preserve
        ' below trims any larger array left from an earlier run.
        Num_Mtx = -1

        ' Sorting by tab, then order, then name fixes the order in which controls join each
        ' container, which Campos_Caption uses as a position and which also decides the last key
        ' field found.
        FilTxt = DsTXT.Tables(0).Select("FRMTXT = '" & Pantalla & "'", "TABTXT,ORDTXT,NOMTXT")
        DsLIS.Tables(0).Select("FRMLIS = '" & Pantalla & "'")

        ' If the filter returns no rows, UBound is -1 and the loop is skipped, leaving only the
        ' final trailing slot.
        For It = 0 To (UBound(FilTxt))

            Fil_Txt = FilTxt(It)

            ' RTF rows get no Campos column and no MTxt slot; only their name goes into
            ' Campos_Str, and MiRtf and CampoRtf keep only the last such row.
            If Fil_Txt("TIPTXT") = "R" Then
                MiRtf = New RichTextBox
                MiRtf.Name = Fil_Txt("NOMTXT")
                CampoRtf = Fil_Txt("NOMTXT")
                MiRtf.Location = New Point(Resolu(Fil_Txt("POXTXT"), "X", PantaOriginalX, PantaOriginalY, "TEXTLOCATION"), Resolu(Fil_Txt("POYTXT"), "Y", PantaOriginalX, PantaOriginalY, "TEXTLOCATION"))
                MiRtf.Size = New Drawing.Size(Resolu(Fil_Txt("TAXTXT"), "X", PantaOriginalX, PantaOriginalY, "TEXTSIZE"), Resolu(Fil_Txt("TAYTXT"), "Y", PantaOriginalX, PantaOriginalY, "TEXTSIZE"))
                Tab_Txt = Microsoft.VisualBasic.Val(Fil_Txt("TABTXT"))
                If Tab_Txt <> 0 Then
                    ' A tab number above Tabs is reported, moved to tab 1 (or to the form when
                    ' there are no tabs) and written back to the row, so the later TABTXT reads
                    ' agree.
                    If Tab_Txt > Tabs Then
                        MsgBox("AVISO: La pestaña " & Tab_Txt & " del texto " & MiRtf.Name & " no existe.", MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal)
                        If Tabs > 0 Then
                            Tab_Txt = 1
                            Fil_Txt("TABTXT") = 1
                        Else
                            Tab_Txt = 0
                            Fil_Txt("TABTXT") = 0
                        End If
                    End If

                    ' Textos_En_Pestaña1 records that a screen with a list also has fields on the
                    ' first tab.
                    If Tab_Txt = 1 And Hay_Lista Then
                        Textos_En_Pestaña1 = True
                    End If

                    If Tab_Txt = 0 Then
                        Me.Controls.Add(MiRtf)
                    Else
                        Its = Fil_Txt("TABTXT") - 1
                        Me.Tab.TabPages(Its).Controls.Add(MiRtf)
                    End If
                Else
                    Me.Controls.Add(MiRtf)
                End If
                Campos_Str = Campos_Str & Fil_Txt("NOMTXT") & ","

            Else


                Mtx = New MiTextbox
                Mtx.Nombre = Fil_Txt("NOMTXT")
                Mtx.Name = Mtx.Nombre

                ' When Pantalla is U-CONFIG and the machine name equals Glo_Alumno_Practicas,
                ' these rows create nothing: no control, no column and no MTxt entry.
                If Not (Pantalla = "U-CONFIG" AndAlso Environment.MachineName = Glo_Alumno_Practicas) Then

                    'Posible borde
                    If Not Nada(Fil_Txt("BORTXT"), False) Then
                        ' BORTXT codes 1, 2 and 3 map to Fixed3D, FixedSingle and None; any other
                        ' value keeps the default border.
                        If Fil_Txt("BORTXT") = "1" Then
                            Mtx.BorderStyle = BorderStyle.Fixed3D
                        End If
                        If Fil_Txt("BORTXT") = "2" Then
                            Mtx.BorderStyle = BorderStyle.FixedSingle
                        End If
                        If Fil_Txt("BORTXT") = "3" Then
                            Mtx.BorderStyle = BorderStyle.None
                        End If
                    End If


                    'FNOTXT,FTITXT
                    If Not Nada(Fil_Txt("FNOTXT"), False) Then
                        Fuente_Combo = Fil_Txt("FNOTXT")
                        Estilo_Fuente = FontStyle.Regular
                        ' FTITXT codes 1 to 9 pick a style; for example 6 gives Bold plus
                        ' Underline and 9 gives Bold plus Italic, while unknown codes stay
                        ' Regular.
                        If Fil_Txt("FTITXT") = "1" Then Estilo_Fuente = FontStyle.Bold
                        If Fil_Txt("FTITXT") = "2" Then Estilo_Fuente = FontStyle.Italic
                        If Fil_Txt("FTITXT") = "3" Then Estilo_Fuente = FontStyle.Regular
                        If Fil_Txt("FTITXT") = "4" Then Estilo_Fuente = FontStyle.Strikeout
                        If Fil_Txt("FTITXT") = "5" Then Estilo_Fuente = FontStyle.Underline
                        If Fil_Txt("FTITXT") = "6" Then Estilo_Fuente = FontStyle.Bold Or FontStyle.Underline
                        If Fil_Txt("FTITXT") = "7" Then Estilo_Fuente = FontStyle.Bold Or FontStyle.Italic Or FontStyle.Underline
                        If Fil_Txt("FTITXT") = "8" Then Estilo_Fuente = FontStyle.Italic Or FontStyle.Underline
                        If Fil_Txt("FTITXT") = "9" Then Estilo_Fuente = FontStyle.Bold Or FontStyle.Italic

                        ' A size of zero or one that does not parse becomes 8 and is written back
                        ' to the row.
                        If Valor(Fil_Txt("FTATXT")) = 0 Then Fil_Txt("FTATXT") = "8"
                        Tamañox = Valor(Fil_Txt("FTATXT"))
                        ' TxtFontSize is a percentage increase; for example, size 8 with
                        ' TxtFontSize 25 gives 8 × 1.25 = 10 before screen scaling.
                        If TxtFontSize <> 0 Then
                            Tamañox = Tamañox * (1 + TxtFontSize / 100)
                        End If

                        ' Version11(EstFrm) decides whether the size is scaled with Resolu_V10 or
                        ' with Resolu.
                        If Version11(EstFrm) Then
                            Mtx.Font = New Font(Fuente_Combo, Resolu_V10(Tamañox, "X", PantaOriginalX, PantaOriginalY, "TXTFONTSIZE"), Estilo_Fuente)
                        Else
                            Mtx.Font = New Font(Fuente_Combo, Resolu(Tamañox, "X", PantaOriginalX, PantaOriginalY, "TXTFONTSIZE"), Estilo_Fuente)

                        End If


                    Else
                        ' Without a font name, the default font is kept and only its size is
                        ' scaled, and Fta records the size before scaling.
                        Tamañox = Mtx.Font.Size
                        Mtx.Font = New Font(Mtx.Font.Name, Resolu(Mtx.Font.Size, "X", PantaOriginalX, PantaOriginalY, "FONTSIZE"), FontStyle.Regular)
                    End If
                    Mtx.Fno = Cadena(Fil_Txt("FNOTXT"))
                    Mtx.Fti = Cadena(Fil_Txt("FTITXT"))
                    Mtx.Fta = Tamañox


                    Mtx.Location = New Point(Resolu(Fil_Txt("POXTXT"), "X", PantaOriginalX, PantaOriginalY, "TEXTLOCATION"), Resolu(Fil_Txt("POYTXT"), "Y", PantaOriginalX, PantaOriginalY, "TEXTLOCATION"))

                    ' A design height above 50 makes the box multiline and lets Enter add new
                    ' lines; this is set before Size so the requested height is kept.
                    If Val(Fil_Txt("TAYTXT")) > 50 Then
                        Mtx.Multiline = True
                        Mtx.AcceptsReturn = True
                    End If
                    Mtx.Size = New Size(Resolu(Fil_Txt("TAXTXT"), "X", PantaOriginalX, PantaOriginalY, "TEXTSIZE"), Resolu(Fil_Txt("TAYTXT"), "Y", PantaOriginalX, PantaOriginalY, "TEXTSIZE"))

                    Mtx.Acd = Cadena(Fil_Txt("ACDTXT"))
                    Mtx.Max = Val(Cadena(Fil_Txt("MAXTXT")))
                    If Mtx.Max = 9999 Then Mtx.Max = 32000
                    Mtx.Tip = Cadena(Fil_Txt("TIPTXT"))
                    Mtx.Formato = Cadena(Fil_Txt("FORTXT"))
                    ' Type A with format M forces typed text to upper case.
                    If Mtx.Tip = "A" And Mtx.Formato = "M" Then Mtx.CharacterCasing = CharacterCasing.Upper
                    Mtx.Col = Cadena(Fil_Txt("COLTXT"))
                    Mtx.Cle = Cadena(Fil_Txt("CLETXT"))
                    Mtx.Cof = Cadena(Fil_Txt("COFTXT"))
                    Mtx.Cld = Cadena(Fil_Txt("CLDTXT"))
                    Mtx.Cfd = Cadena(Fil_Txt("CFDTXT"))
                    Mtx.Amed = CBool(Fil_Txt("AMED"))


                    ' Only in development runs, a field whose format passes the Nada check while
                    ' its type is not N triggers a warning; production runs skip this.
                    If Glo_Desarrollo Or Glo_DesarrolloBraletro Then
                        If Not Nada(Mtx.Formato, True) And Mtx.Tip <> "N" Then
                            MsgBox("DESARROLLO AVISO: El campo " & Mtx.Nombre & " no tiene correcto su tipo/formato " & Mtx.Tip & "/" & Mtx.Formato, MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal)
                        End If
                    End If

                    ' Format P masks the input with asterisks.
                    If Mtx.Formato = "P" Then
                        Mtx.PasswordChar = "*"
                    End If

                    Mtx.Ord = Cadena(Fil_Txt("ORDTXT"))
                    Mtx.Ant = Cadena(Fil_Txt("ANTTXT"))
                    Mtx.Sig = Cadena(Fil_Txt("SIGTXT"))
                    Mtx.Miv = Cadena(Fil_Txt("MIVTXT"))
                    Mtx.Mav = Cadena(Fil_Txt("MAVTXT"))
                    ' Date fields get " (F4 calendario)" added to their help text, cut to 100
                    ' characters; because the row is updated and already-marked text is skipped,
                    ' the hint is never added twice.
                    If Fil_Txt("TIPTXT") = "F" Then
                        If InStr(Cadena(Fil_Txt("TXTTXT")), "calendario") = 0 Then
                            Fil_Txt("TXTTXT") = Mid(Cadena(Fil_Txt("TXTTXT")) & " (F4 calendario)", 1, 100)
                        End If
                    End If

                    Mtx.Txt = Cadena(Fil_Txt("TXTTXT"))
                    If Glo_Idioma Then Mtx.Txt = Idioma(Mtx.Txt)
                    Mtx.Opt = Cadena(Fil_Txt("OPTTXT"))
                    Mtx.En1 = Cadena(Fil_Txt("EN1TXT"))
                    Mtx.En2 = Cadena(Fil_Txt("EN2TXT"))
                    ' After reading EN3TXT, the token UVXXM04|0 is expanded into the twelve
                    ' entries UV01M04|0 through UV12M04|0.
                    Mtx.En3 = Cadena(Fil_Txt("EN3TXT"))
                    'Caso excepcional para tipo XX
                    Mtx.En3 = Replace(Mtx.En3, "UVXXM04|0", "UV01M04|0|UV02M04|0|UV03M04|0|UV04M04|0|UV05M04|0|UV06M04|0|UV07M04|0|UV08M04|0|UV09M04|0|UV10M04|0|UV11M04|0|UV12M04|0")
                    Mtx.En4 = Cadena(Fil_Txt("EN4TXT"))
                    Mtx.Wi1 = Cadena(Fil_Txt("WI1TXT"))
                    Mtx.Wi2 = Cadena(Fil_Txt("WI2TXT"))
                    Mtx.Aca = Cadena(Fil_Txt("ACATXT"))
                    Mtx.Act = Cadena(Fil_Txt("ACTTXT"))
                    Mtx.Ace = Cadena(Fil_Txt("ACETXT"))
                    Mtx.Acm = Cadena(Fil_Txt("ACMTXT"))
                    Mtx.Def = Cadena(Fil_Txt("DEFTXT"))
                    Mtx.Lis = Cadena(Fil_Txt("LISTXT"))


                    Mtx.Cal = Cadena(Fil_Txt("CALTXT"))
                    ' Line breaks are removed from the calculation text only when a CR LF pair is
                    ' present; a lone LF is left as it is.
                    If InStr(Mtx.Cal, vbCrLf) > 0 Then
                        Mtx.Cal = Replace(Mtx.Cal, vbCr, "")
                        Mtx.Cal = Replace(Mtx.Cal, vbLf, "")
                    End If

                    Mtx.Rep = Cadena(Fil_Txt("REPTXT"))
                    Mtx.Bus = Cadena(Fil_Txt("BUSTXT"))
                    Mtx.Con = Cadena(Fil_Txt("CONTXT"))


                    'Funcionalidad para cuestionario
                    If Cadena(Fil_Txt("FORTXT")) >= "1" And Cadena(Fil_Txt("FORTXT")) <= "9" Or
                       Cadena(Fil_Txt("FORTXT")) = "D" Or
                       Cadena(Fil_Txt("FORTXT")) = "K" Or
                       Cadena(Fil_Txt("FORTXT")) = "G" Or
                       Cadena(Fil_Txt("FORTXT")) = "H" Or
                       Cadena(Fil_Txt("FORTXT")) = "I" Or
                       Cadena(Fil_Txt("FORTXT")) = "N" Or
                       Cadena(Fil_Txt("FORTXT")) = "T" Or
                       Cadena(Fil_Txt("FORTXT")) = "U" Or
                       Cadena(Fil_Txt("FORTXT")) = "A" Or
                       Cadena(Fil_Txt("FORTXT")) = "V" Or
                       Cadena(Fil_Txt("FORTXT")) = "W" Then
                        ' Format codes that fall between "1" and "9" in string order, or that are
                        ' one of the listed letters, are right-aligned.
                        Mtx.TextAlign = HorizontalAlignment.Right
                    End If
                    ' VISTXT values N, B and U hide the box, and VisSNX keeps the raw code so
                    ' later code can tell them apart.
                    If Cadena(Fil_Txt("VISTXT")) = "N" Or Cadena(Fil_Txt("VISTXT")) = "B" Or Cadena(Fil_Txt("VISTXT")) = "U" Then
                        Mtx.Visible = False
                        Mtx.VisSN = False
                    Else
                        Mtx.VisSN = True
                    End If
                    Mtx.VisSNX = Cadena(Fil_Txt("VISTXT"))


                    'Pequeña funcionalidad para que se vea, o no, un campo en determinado menu
                    'Al ser muy distinto andar añadiendo al excel, se ha puestodirectamente desde aqui
                    If UBound(DsCFGPRE.Tables(0).Select("CLACFGPRE='INICIO-PANT-COSTES'")) <> -1 Then
                        ' When the INICIO-PANT-COSTES setting exists, fields whose names contain
                        ' UPC, PMC, COST or PRM are hidden, as is OBSHART on M-ART. And binds
                        ' tighter than Or, so the SREPRM exception applies only to the PRM test.
                        If InStr(Mtx.Nombre, "UPC") > 0 Or
                           InStr(Mtx.Nombre, "PMC") > 0 Or
                           InStr(Mtx.Nombre, "COST") > 0 Or
                           InStr(Mtx.Nombre, "PRM") > 0 And Mtx.Nombre <> "SREPRM" Or
                           Pantalla = "M-ART" And Mtx.Nombre = "OBSHART" Then
                            Mtx.Visible = False
                            Mtx.VisSN = False
                            Mtx.VisSNX = "N"
                        End If

                    End If

                    Dim TxtAux As String
                    TxtAux = Cadena(Fil_Txt("TXTTXT"))
                    If Glo_Idioma Then
                        TxtAux = Idioma(TxtAux)
                    End If

                    ' The tooltip shows the field name followed by the help text, translated when
                    ' Glo_Idioma is set.
                    ToolTip1.SetToolTip(Mtx, Mtx.Nombre & ":" & TxtAux)
                    'Para lectura del texto/descripcion del campo
                    If Invidente Then Mtx.AccessibleName = TxtAux


                    'Grabamos el contador de pestaña
                    Tab_Txt = Microsoft.VisualBasic.Val(Fil_Txt("TABTXT"))
                    ' Applies the same tab check, correction and placement as the RTF branch.
                    If Tab_Txt <> 0 Then
                        If Tab_Txt > Tabs Then
                            MsgBox("AVISO: La pestaña " & Tab_Txt & " del texto " & Mtx.Nombre & " no existe.", MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal)
                            If Tabs > 0 Then
                                Tab_Txt = 1
                                Fil_Txt("TABTXT") = 1
                            Else
                                Tab_Txt = 0
                                Fil_Txt("TABTXT") = 0
                            End If
                        End If

                        If Tab_Txt = 1 And Hay_Lista Then
                            Textos_En_Pestaña1 = True
                        End If

                        If Tab_Txt = 0 Then
                            Me.Controls.Add(Mtx)
                        Else
                            Its = Fil_Txt("TABTXT") - 1
                            Me.Tab.TabPages(Its).Controls.Add(Mtx)
                        End If
                    Else
                        Me.Controls.Add(Mtx)
                    End If


                    Col_Campo = New System.Data.DataColumn
                    Col_Campo.DataType = System.Type.GetType("System.String")
                    Col_Campo.ColumnName = Fil_Txt("NOMTXT")

                    ' The caption uses the control's position inside its container, so it is
                    ' computed after the Add above; the corrected TABTXT value is read back here.
                    If Val(Fil_Txt("TABTXT")) = 0 Then
                        Col_Campo.Caption = Campos_Caption(0, Me.Controls.IndexOf(Mtx), Cadena(Fil_Txt("LISTXT")), "0")
                    Else
                        Its = Fil_Txt("TABTXT")
                        Col_Campo.Caption = Campos_Caption(Its, Me.Tab.TabPages(Its - 1).Controls.IndexOf(Mtx), Cadena(Fil_Txt("LISTXT")), "0")
                    End If
                    If Glo_Idioma Then Col_Campo.Caption = Idioma(Col_Campo.Caption)
                    Mtx.Caption = Col_Campo.Caption

                    ' TIPTXT N gives a Double column and F gives a DateTime column; every other
                    ' type gives a String column, limited only when MAXTXT is positive.
                    If Fil_Txt("TIPTXT") = "N" Then
                        Col_Campo.DataType = System.Type.GetType("System.Double")
                    ElseIf Fil_Txt("TIPTXT") = "F" Then
                        Col_Campo.DataType = System.Type.GetType("System.DateTime")
                    Else
                        Col_Campo.DataType = System.Type.GetType("System.String")
                        If Val(Cadena(Fil_Txt("MAXTXT"))) > 0 Then
                            Col_Campo.MaxLength = Val(Cadena(Fil_Txt("MAXTXT")))
                            If Col_Campo.MaxLength = 9999 Then Col_Campo.MaxLength = 32000
                        End If
                    End If


                    ' Only names that Es_Del_Fichero accepts for the field and its list go into
                    ' the comma-separated Campos_Str.
                    If Es_Del_Fichero(Fil_Txt("NOMTXT"), Mtx.Lis) Then Campos_Str = Campos_Str & Fil_Txt("NOMTXT") & ","
                    Col_Campo.Unique = False
                    ' A non-zero ORTTXT sets both TabOrd and the actual TabIndex.
                    If Valor(Fil_Txt("ORTTXT")) <> 0 Then
                        Mtx.TabOrd = Fil_Txt("ORTTXT")
                        Mtx.TabIndex = Mtx.TabOrd
                    End If

                    'La entrada a Usuario deberia tener también un calificador adicional, pero no habia ningun campo libre 
                    'y es conveniente a petición de la imagen
                    If Nada(Fil_Txt("LISTXT"), False) Or Cadena(Fila_Frm(0)("TIPFRM")) = "X" Then
                        ' A field outside any list, or on a type X form, is a key when the Clv
                        ' table named by Fic has a column with its name. The last key not marked
                        ' N, in sort order, becomes Ultimo_Campo_Clave, so fields hidden with B or
                        ' U still count.
                        If Fic <> "" Then
                            If Clv.Tables(Fic).Columns.IndexOf(Fil_Txt("NOMTXT")) <> -1 Then
                                Col_Campo.Unique = True
                                If Cadena(Fil_Txt("VISTXT")) <> "N" Then Ultimo_Campo_Clave = Mtx.Nombre
                            End If
                        End If
                    Else
                        Try
                            ' The Try only checks that LISTXT names a known grid and shows a
                            ' message when it does not.
                            Its = Gi(Fil_Txt("LISTXT"))
                        Catch ex As Exception
                            If Err.Number <> 0 Then MsgBox(Fil_Txt("NOMTXT") & " lista " & Fil_Txt("LISTXT") & " inexistente", MsgBoxStyle.Critical)
                        End Try

                        Dim Lista_Txt As String
                        Lista_Txt = Fil_Txt("LISTXT")
                        ' Key detection for grid fields uses the grid's own Fic table in Clv, and
                        ' the last key found per grid is stored in Ultimo_Campo_Clave_Grid.
                        Its = Clv.Tables.IndexOf(Grid(Gi(Lista_Txt)).Fic)
                        If Its <> -1 Then
                            If Clv.Tables(Its).Columns.IndexOf(Fil_Txt("NOMTXT")) <> -1 Then
                                Col_Campo.Unique = True
                                'El campo clave es el ultimo dentro de la superficie del grid
                                Ultimo_Campo_Clave_Grid(Gi(Fil_Txt("LISTXT"))) = Mtx.Nombre
                            End If
                        End If
                        ' A DataColumn can belong to only one DataTable, so the grid's column
                        ' table receives a copy. MaxLength is copied only for String columns, and
                        ' adding any field makes the grid editable.
                        Col_CampoAux = New System.Data.DataColumn
                        Col_CampoAux.DataType = Col_Campo.DataType
                        Col_CampoAux.ColumnName = Col_Campo.ColumnName
                        Col_CampoAux.Caption = Col_Campo.Caption
                        Col_CampoAux.Unique = Col_Campo.Unique
                        If Col_Campo.DataType.ToString = "System.String" Then
                            Col_CampoAux.MaxLength = Col_Campo.MaxLength
                        End If

                        Campos_Grid(Gi(Fil_Txt("LISTXT"))).Columns.Add(Col_CampoAux)
                        Grid_Editable(Gi(Fil_Txt("LISTXT"))) = True
                    End If

                    ' Campos gets every textbox field, including fields that belong to grids.
                    Me.Campos.Columns.Add(Col_Campo)

                    ' The array is grown by one before the assignment so the new index is valid,
                    ' and ITxt records that index under the field name.
                    Num_Mtx = Num_Mtx + 1
                    ReDim Preserve MTxt(Num_Mtx)
                    ITxt.Add(Num_Mtx, Mtx.Nombre)
                    MTxt(Num_Mtx) = Mtx

                    ' Each En1 part from index 1 whose first field does not start with = gets a
                    ' hidden, read-only 5 by 5 helper box on the form. For example, part 2 with
                    ' field CODCLI on field X is named ENL_2CODCLI_X. These boxes are registered
                    ' in MTxt but get no column.
                    If Mtx.En1 <> "" Then
                        Dim Mi_Partes As String(), Mis_Campos() As String, IE As Short

                        Mi_Partes = Get_Partes(Mtx.En1)

                        For IE = 1 To UBound(Mi_Partes)
                            Mis_Campos = Get_Campos(Mi_Partes(IE))
                            If Mid(Mis_Campos(1), 1, 1) <> "=" Then
                                Mtx = New MiTextbox
                                Mtx.Nombre = "ENL_" & IE & Mis_Campos(1) & "_" & Fil_Txt("NOMTXT")
                                Mtx.Name = Mtx.Nombre
                                Mtx.Location = New Point(Resolu(5, "X", PantaOriginalX, PantaOriginalY, "TEXTLOCATION"), Resolu(5, "Y", PantaOriginalX, PantaOriginalY, "TEXTLOCATION"))
                                Mtx.Size = New Size(Resolu(5, "X", PantaOriginalX, PantaOriginalY, "TEXTSIZE"), Resolu(5, "Y", PantaOriginalX, PantaOriginalY, "TEXTSIZE"))
                                Mtx.ReadOnly = True
                                Color_Texto(Mtx, False)
                                Mtx.Visible = False
                                Me.Controls.Add(Mtx)
                                Num_Mtx = Num_Mtx + 1
                                ReDim Preserve MTxt(Num_Mtx)
                                ITxt.Add(Num_Mtx, Mtx.Nombre)
                                MTxt(Num_Mtx) = Mtx
                            End If
                        Next
                    End If


                End If
            End If


            Fil_Txt = Nothing

        Next

        ' Drops the trailing comma; for example, "A,B," becomes "A,B".
        If Len(Campos_Str) > 0 Then Campos_Str = Mid(Campos_Str, 1, Len(Campos_Str) - 1)

        ' Acciones_Cambio gets one slot per Campos column, indexed from 0.
        ReDim Acciones_Cambio(Campos.Columns.Count - 1)

        ' Adds the empty trailing MTxt slot that the inline pass fills with its first navigation
        ' box.
        Num_Mtx = Num_Mtx + 1
        ReDim Preserve MTxt(Num_Mtx)

    End Sub
End Class
