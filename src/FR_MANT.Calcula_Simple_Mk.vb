' Form logic that evaluates simple arithmetic and function expressions held in strings and
' switches the form's controls between modes. Calcula_Simple evaluates a formula strictly left to
' right. Procesa_Funciones_Internas resolves bracketed "FUN" expressions from the innermost
' outwards through Procesa_Funcion_Interna. Mk_Enabled, Mk_Normal and Mk_Select walk the control
' tables MTxt, MCua and MBot, reading each control's Act or VisSNX code to set its enabled,
' read-only, length and visibility state from the flags Es_Modi, Es_Alta, Buscando and
' Imprimiendo. The Disablando flag is set only while a disable pass runs.
Imports Prinerex.Comun_Publico

Partial Public Class FR_MANT
    Inherits System.Windows.Forms.Form
    'Tablas de punteros a controles

    Private Function Calcula_Simple(ByVal Tira As String) As Double
        Dim Nue As Short, Ft0 As Short
        Dim f0 As String, f1 As String
        Dim Vu As Decimal, Vl As Decimal, i As Decimal
        Dim Decim As Boolean, Nega As Boolean

        ' The double-minus rewrite runs before the "FUN" test, so the next replace turns
        ' "FUN-TOTAL+LIS" back into its double-minus form.
        Tira = Replace(Tira, "--", "+")
        If Mid(Tira, 1, 3) = "FUN" Then
            Tira = Replace(Tira, "FUN-TOTAL+LIS", "FUN-TOTAL--LIS")
            Select Case Tira
                Case "FUN-SIVALOR0-1=0"
                    ' The String "1" is converted to the Double 1 on return.
                    Return "1"
                Case "FUN-SIVALOR0-1=1"
                    Return "1"
                Case Else

                    Return Valor(Procesa_Funcion(Tira))
            End Select
        End If

        ' There is no operator precedence, so "2+3*4" gives (2+3)*4 = 20, not 14, and a trailing
        ' operator such as in "5+" is ignored.
        Tira = Replace(Tira, " ", "")
        Nue = 1
        Vu = 0
        Vl = 0.0
        ' The pending operator starts as "+", so the first operand is added to Vu = 0.
        f1 = "+"
        Nega = False
        Do
            Decim = False
            Ft0 = 0
            f0 = Mid(Tira, Nue, 1)
            ' Past the end of Tira, Mid returns "" and InStr of "" returns 1, so this loop also
            ' stops at end of text with f0 = "".
            Do While InStr("+-*/", f0) = 0
                ' Either "," or "." starts the decimal part, and later separators change nothing.
                ' For example, "1,25" builds 1 + 2/10 + 5/100 = 1.25.
                If f0 = "," Or f0 = "." Then
                    Decim = True
                ElseIf Trim(f0) <> "" Then
                    If Decim Then
                        Ft0 = Ft0 + 1
                        i = Val(f0)
                        i = i / (10 ^ Ft0)
                        Vl = Vl + i
                    Else
                        Vl = (Vl * 10) + Val(f0)
                    End If
                End If
                Nue = Nue + 1
                f0 = Mid(Tira, Nue, 1)
            Loop
            ' Nega comes from the minus signs right after the previous operator. For example,
            ' "3*-2" makes Vl = -2, which gives -6.
            If Nega Then
                Vl = -Vl
                Nega = False
            End If
            Select Case f1
                Case "*"
                    Vu = Vu * Vl
                Case "/"
                    ' Dividing by zero gives 0 instead of raising an error.
                    If Vl = 0 Then
                        Vu = 0
                    Else
                        Vu = Vu / Vl
                    End If
                Case "-"
                    Vu = Vu - Vl
                Case "+"
                    Vu = Vu + Vl
                Case Else
                    Vu = Vu
            End Select
            ' At the end of the text, f1 becomes "" and the Case Else leaves Vu unchanged.
            f1 = f0
            Nue = Nue + 1
            If Nue > Len(Tira) Then Exit Do

            ' Each extra "-" flips the sign, and any "+" signs are skipped.
            Do While Mid(Tira, Nue, 1) = "-"
                Nega = Not Nega
                Nue = Nue + 1
            Loop
            Do While Mid(Tira, Nue, 1) = "+"
                Nue = Nue + 1
            Loop
            Vl = 0
        Loop Until 1 = 2

        Return Vu
    End Function
    Private Function Procesa_Funciones_Internas(ByVal Txt As String) As String
        Dim I As Short, I0 As Short, S As String, Car As String
' Each pass restarts the scan from the beginning of the rewritten text.
Busca_Mas:
        I = 0
        S = ""
        Do While I <= Len(Txt)
            I = I + 1
            Car = Mid(Txt, I, 1)
            ' A "(" resets S and records the position just before it, so the first ")" met always
            ' closes the innermost group. For example, "A(B(C))" becomes "A(B" & result of "C" &
            ' ")".
            If Car = "(" Then
                I0 = I - 1
                S = ""
            End If
            If Car = ")" Then
                S = Procesa_Funcion_Interna(S)
                ' The "(...)" group is replaced by its result. At most 500 characters after the
                ' ")" are kept.
                Txt = Trim(Mid(Txt, 1, I0) & S & Mid(Txt, I + 1, 500))
                GoTo Busca_Mas
            End If
            ' This skips the "(" itself, since S was just reset to "".
            If S = "" And Car = "(" Then
            Else
                S = S & Car
            End If
        Loop
        ' Once no ")" is left, the whole remaining text gets one last resolution pass.
        Return Procesa_Funcion_Interna(Txt)
    End Function
    Private Function Procesa_Funcion_Interna(ByVal Tira As String) As String
        ' Text that does not start with "FUN" is passed back unchanged.
        If Mid(Tira, 1, 3) = "FUN" Then

            Return Valor(Procesa_Funcion(Tira))
        Else
            Return Tira
        End If
    End Function

    Private Sub Mk_Normal()
        Dim Ko As Short

        ' Indices run from 0 to UBound - 1, and Mk_Select walks the same range.
        For Ko = 0 To UBound(MTxt) - 1
            With MTxt(Ko)

                Color_Texto(MTxt(Ko), False)
                MTxt(Ko).MaxLength = .Max
                ' "B" and "U" boxes are hidden, "A" boxes are shown, and other codes keep their
                ' visibility. Mk_Select reverses this.
                If .VisSNX = "B" Or .VisSNX = "U" Then .Visible = False
                If .VisSNX = "A" Then .Visible = True
            End With
        Next Ko


    End Sub
    Private Sub Mk_Enabled(ByVal Enablados As Boolean)
        Dim ko As Short
        Dim Act As String
        Dim t As MiTextbox
        Dim B As MiButton
        Dim C As MiGroupBox

        ' Disablando stays True for the whole disable pass and is cleared at the end of the
        ' method.
        If Not Enablados Then Disablando = True
        If CampoRtf <> "" Then
            If Enablados Then
                MiRtf.Enabled = True
            Else
                MiRtf.Enabled = False

            End If
        End If
        If Not Enablados Then
            ' When disabling, the edit-key hints are cut from the help text, and the shortened
            ' text is stored in Mensaje_Ayuda.
            If InStr(Msg1.Text, "Intro(modificar)") > 0 Then
                Msg1.Text = Replace(Msg1.Text, "Teclas cursor, Intro(modificar), B(borrar), A(añadir)", "Teclas cursor")
                Mensaje_Ayuda = Msg1.Text
                iMensaje_Ayuda = 1
            End If
            For ko = 1 To Tot_Grids
                Registro_Grid(ko)
            Next ko
        Else
            For ko = 1 To Tot_Grids
                Grid(ko).Enabled = True
            Next ko
        End If
        For ko = 0 To UBound(MCua) - 1
            C = MCua(ko)
            Act = C.Act
            ' "M" is disabled only in modify mode and otherwise follows Enablados. "N" is always
            ' disabled, and "S" is always enabled.
            If Act = "M" And Es_Modi Then
                C.Enabled = False
            ElseIf Act = "N" Then
                C.Enabled = False
            ElseIf Act = "S" Then
                C.Enabled = True
            Else
                C.Enabled = Enablados
            End If
            C = Nothing
        Next ko
        For ko = 0 To UBound(MTxt) - 1
            If Mid(MTxt(ko).Nombre, 1, 6) <> "LISCTR" Then
                t = MTxt(ko)
                Act = MTxt(ko).Act

                ' Disabling clears CambiadoEnable, so every box then gets the Act rules below.
                ' When enabling, boxes flagged CambiadoEnable keep their current ReadOnly state.
                If Not Enablados Then MTxt(ko).CambiadoEnable = False
                If Not MTxt(ko).CambiadoEnable Then
                    If Act = "M" And Es_Modi Then
                        t.ReadOnly = True
                    ElseIf Act = "N" Then
                        If Buscando And t.Con <> "" Then
                            ToolTip1.SetToolTip(MTxt(ko), MTxt(ko).Nombre & ": Utilice > < : para buscar")
                            t.ReadOnly = False
                        Else
                            If t.Con <> "" Then ToolTip1.SetToolTip(MTxt(ko), MTxt(ko).Nombre & ":" & MTxt(ko).Txt)
                            t.ReadOnly = True
                        End If
                    ElseIf Act = "S" Then
                        t.ReadOnly = False
                    Else
                        If Buscando Then
                            If t.Con <> "" Then
                                ToolTip1.SetToolTip(MTxt(ko), MTxt(ko).Nombre & ": Utilice > < : para buscar")
                                t.ReadOnly = Not Enablados
                            ElseIf Fic = "BORI01" Then
                                If Not Es_Del_Fichero(t.Nombre, t.Lis) Then
                                    t.ReadOnly = True
                                Else
                                    t.ReadOnly = False
                                End If
                            Else
                                t.ReadOnly = False
                            End If
                        Else
                            If t.Con <> "" Then ToolTip1.SetToolTip(MTxt(ko), MTxt(ko).Nombre & ":" & MTxt(ko).Txt)
                            If t.Act <> "L" Then t.ReadOnly = Not Enablados
                        End If
                    End If
                End If
                ' A "C" box overrides the result above: it is read-only in modify, add or search
                ' mode.
                If Act = "C" Then
                    If Es_Modi Or Es_Alta Or Buscando Then
                        t.ReadOnly = True
                    Else
                        t.ReadOnly = False
                    End If
                End If
                If Buscando Then
                    ' And binds tighter than Or here. Both alternatives keep the Mid start at 230
                    ' at 1 or above, which Mid requires.
                    If Len(t.Nombre) > Lfic Or t.Con <> "" And Len(MTxt(ko).Nombre) - Lfic + 1 > 0 Then
                        ' This tests whether the name ends with Fic. For example, with Fic = "CLI"
                        ' and Lfic = 3, "NOMCLI" gives Mid(name, 4, 3) = "CLI".
                        If t.Lis <> "" And Es_De_Este_Fichero(t.Nombre, t.Lis) Or Mid(MTxt(ko).Nombre, Len(MTxt(ko).Nombre) - Lfic + 1, Lfic) = Fic Then
                            If t.Lis <> "" Then
                                If InStr(Grid(Gi(t.Lis)).Con, "GROUP") > 0 Then
                                    t.ReadOnly = True
                                Else
                                    t.ReadOnly = False
                                End If
                            Else
                                t.ReadOnly = False
                            End If
                        Else
                            If Not Automatico Then
                                If MTxt(ko).Nombre = "BUS01" Or MTxt(ko).Nombre = "BUS02" Then
                                    t.ReadOnly = True
                                End If
                            End If
                        End If
                    Else
                        If Not Es_Del_Fichero(MTxt(ko).Nombre, "") Then t.ReadOnly = True
                    End If
                    ' During a search the box's MaxLength is widened to 32000. Otherwise its own
                    ' Max is restored.
                    t.MaxLength = 32000
                Else
                    t.MaxLength = t.Max
                End If
                t = Nothing
                ' Color_Texto and Enable_Cuadro run after ReadOnly is final for this box.
                Color_Texto(MTxt(ko), False)
                Enable_Cuadro(MTxt(ko))
            End If

        Next ko
        For ko = 0 To UBound(MBot) - 1
            B = MBot(ko)
            Act = B.Act
            ' "A" buttons, and "HER" buttons unless their code is "N", keep their current state.
            If Act <> "A" And (Mid(B.Nombre, 1, 3) <> "HER" Or Act = "N") Then
                If Act = "M" Then
                    If Es_Modi Then
                        B.Enabled = True
                    Else
                        B.Enabled = False
                    End If
                Else
                    If Act = "N" Then
                        B.Enabled = False
                    ElseIf Act = "S" Then
                        B.Enabled = True
                    ElseIf Act = "C" Then
                        ' A "C" button works only when the form is in neither modify nor add mode.
                        ' A "B" button works only while searching.
                        If Not Es_Modi And Not Es_Alta Then
                            B.Enabled = True
                        Else
                            B.Enabled = False
                        End If
                    Else
                        If Act = "B" Then
                            If Buscando Then
                                B.Enabled = True
                            Else
                                B.Enabled = False
                            End If
                        Else
                            B.Enabled = Enablados
                        End If
                    End If
                End If
            End If
            B = Nothing
        Next ko


        If Not Enablados Then Disablando = False


    End Sub

    Private Sub Mk_Select()
        Dim Ko As Short

        For Ko = 0 To UBound(MTxt) - 1
            With MTxt(Ko)

                Color_Texto(MTxt(Ko), False)
                ' Editable boxes get MaxLength 0.
                If Not .ReadOnly Then MTxt(Ko).MaxLength = 0
                If .VisSNX = "B" Then .Visible = True
                ' "U" boxes are shown, and "A" boxes are hidden, only when not printing. "B" boxes
                ' are always shown.
                If .VisSNX = "U" And Not Imprimiendo Then .Visible = True
                If .VisSNX = "A" And Not Imprimiendo Then .Visible = False
            End With
        Next Ko

    End Sub

End Class
