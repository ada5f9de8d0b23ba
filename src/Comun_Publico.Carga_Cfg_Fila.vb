' Applies one configuration-preference row to module-level settings or to the in-memory screen
' definitions in DsFRM, DsTXT, DsLBL, DsBOT, DsLIS, DsCUA and DsGRA. The key in CLACFGPRE is cut
' into pieces, with dots inside parentheses kept. The first piece picks the action: INICIO keys
' set global permissions or lists. FRM, TXT, LBL, BOT, LIS, CUA and GRA keys change one column of
' an existing row, after Carga_Panta_Config has loaded that screen when No_Cargada asks for it.
' NBOT, NLBL and NTXT build a new row from name/value pieces and add it only when no row with the
' same form and name exists. Problems are reported with MsgBox.
Imports System.ServiceProcess
Imports System.Drawing.Printing
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Drawing.Text
Imports Gma.QrCodeNet.Encoding
Imports System.Drawing.Drawing2D
Partial Module Comun_Publico

    ''' <summary>
    ''' Fila is a preference row read through the columns CLACFGPRE (key), VALCFGPRE (value),
    ''' AOSCFGPRE (edit mode) and REECFGPRE (replacement pairs). Config_Conectado is passed on to
    ''' Carga_Panta_Config for every type except FRM, which always passes True. Only the first row
    ''' matched by each Select is changed.
    ''' </summary>
    Public Sub Carga_Cfg_Fila(ByVal Fila As DataRow, ByVal Config_Conectado As Boolean)
        Dim Nom_Campo As String
        Dim Va_Campo As String
        Dim Indices() As String
        Dim Partes() As String
        Dim Campos() As String
        Dim Val_Ant() As String
        Dim Fila_Objetivo() As DataRow
        Dim Pos As Int16, Pos2 As Int16
        Dim AOS_CFGBOT As String
        Dim CadRef As String
        Dim AOS_Campo As String

        Dim Nulo_Permitido As Boolean = True
        Dim Permitir_Blancos As Boolean = False
        ' Called before any column is read, so the later string operations on CLACFGPRE, VALCFGPRE
        ' and REECFGPRE work on the row as QuitarNulos leaves it.
        QuitarNulos(Fila, Nulo_Permitido, Permitir_Blancos, "")

        AOS_CFGBOT = Cadena(Fila("CLACFGPRE"))
        CadRef = ""
        Dim Pos_Pare As Int16 = 0
        ' Top-level dots become "|" and dots nested in parentheses stay as they are, so a piece
        ' such as a filter expression is not cut. For example, "NBOT.A(B.C).D" becomes
        ' "NBOT|A(B.C)|D". Pos_Pare is the current nesting depth.
        If InStr(AOS_CFGBOT, "(") > 0 Or InStr(AOS_CFGBOT, ")") > 0 Then
            For Pos = 1 To Len(AOS_CFGBOT)
                If Mid(AOS_CFGBOT, Pos, 1) = "(" Then
                    Pos_Pare = Pos_Pare + 1
                End If
                If Mid(AOS_CFGBOT, Pos, 1) = ")" Then
                    Pos_Pare = Pos_Pare - 1
                End If
                If Mid(AOS_CFGBOT, Pos, 1) = "." Then
                    If Pos_Pare = 0 Then
                        CadRef = CadRef + "|"

                    Else
                        CadRef = CadRef + "."
                    End If
                Else
                    CadRef = CadRef + Mid(AOS_CFGBOT, Pos, 1)

                End If
            Next
        Else
            ' With no parentheses every dot is a separator. "TXT.F1.T1.TEXTO" becomes
            ' "TXT|F1|T1|TEXTO".
            CadRef = Replace(AOS_CFGBOT, ".", "|")

        End If
        ' The pieces are read from index 1. Indices(1) is the type and Indices(2) the form.
        ' Indices(3) is the control (or the column, for FRM), and Indices(4) is the column.
        Indices = Get_Campos(CadRef)
        ' The comparison uses the untrimmed first piece and only its first six characters, so any
        ' key starting with INICIO enters here. Such a key then matches no case of the later
        ' Select and does nothing more.
        If Mid(Indices(1), 1, 6) = "INICIO" Then
            ' Line breaks are removed and the value is trimmed before the fixed-position cuts
            ' below, so stray CR/LF pairs cannot shift the tag.
            Va_Campo = Replace(Trim(Fila("VALCFGPRE")), vbCrLf, "")
            ' The closing ")" is removed only when an opening "(" was removed first. A value
            ' ending in ")" without a leading "(" keeps it.
            If Mid(Va_Campo, 1, 1) = "(" Then
                Va_Campo = Mid(Va_Campo, 2, Len(Va_Campo) - 1)
                If Mid(Va_Campo, Len(Va_Campo), 1) = ")" Then
                    Va_Campo = Mid(Va_Campo, 1, Len(Va_Campo) - 1)
                End If
            End If
            ' The tag is the eleven characters at positions 5 to 15, and the argument starts at
            ' position 16. For example, "(abcdLISTADOS-N=X)" becomes "abcdLISTADOS-N=X", which
            ' gives the tag "LISTADOS-N=" and the argument "X". Any other tag matches no case and
            ' is ignored.
            AOS_Campo = Mid(Va_Campo, 5, 11)
            Va_Campo = RTrim(Mid(Va_Campo, 16, Len(Va_Campo)))
            Partes = Get_Partes(Va_Campo)
            Select Case AOS_Campo
                ' The argument is a list of old/new screen-name pairs. Susti_Frms keeps the whole
                ' list for other code, and Susti_Frm marks that substitutions exist.
                Case "SUSTIT-FRM="
                    Campos = Get_Campos(Va_Campo)
                    Susti_Frm = True
                    Susti_Frms = Campos
                    ' Pairs start at index 1, and an unpaired last entry is skipped. A pair is
                    ' applied to Pantallas_Ram only if ",new" is not already in it, so the same
                    ' preference applied twice does not rename twice.
                    For Pos = 1 To UBound(Susti_Frms) - 1 Step 2
                        If InStr(Pantallas_Ram, "," & Susti_Frms(Pos + 1)) = 0 Then
                            Pantallas_Ram = Replace(Pantallas_Ram, Susti_Frms(Pos), Susti_Frms(Pos + 1))
                        End If
                    Next
                    ' This entry is removed from Pantallas_Ram every time this tag is processed,
                    ' whatever pairs were given.
                    Pantallas_Ram = Replace(Pantallas_Ram, ",M-CLI-OFTA", "")
                ' Once Listados_No is "*", it stays "*" and further entries are ignored.
                Case "LISTADOS-N="
                    If Listados_No = "*" Then
                    Else
                        Listados_No = Listados_No & "," & UCase(Va_Campo)
                        ' Appending "*" to an empty list gives ",*", which is collapsed to "*" so
                        ' the check above catches it next time.
                        If Listados_No = ",*" Then
                            Listados_No = "*"
                        End If
                        ' The leading comma is dropped only when a star is present. "" plus "A*"
                        ' gives ",A*" and then "A*", while "" plus "A" stays ",A".
                        If InStr(Listados_No, "*") > 0 Then
                            If Mid(Listados_No, 1, 1) = "," Then
                                Listados_No = Mid(Listados_No, 2, Len(Listados_No))
                            End If
                        End If
                    End If
                ' Entries are always appended with a leading comma, and no "*" handling applies
                ' here.
                Case "LISTADOS-S="
                    Listados_Si = Listados_Si & "," & UCase(Va_Campo)
                Case "SOLO-MISDO="
                    Permiso_Solo_Mis_Documentos = True
                ' Only the first piece of the argument is kept. A later preference with the same
                ' tag overwrites the earlier one rather than adding to it.
                Case "PERMITEALT="
                    Campos = Get_Campos(Va_Campo)
                    Pantallas_Alt = Campos(1)
                Case "PERMITEMOD="
                    Campos = Get_Campos(Va_Campo)
                    Pantallas_Mod = Campos(1)
                Case "PERMITEBAJ="
                    Campos = Get_Campos(Va_Campo)
                    Pantallas_Baj = Campos(1)
                Case "PERMIBAJNO="
                    Campos = Get_Campos(Va_Campo)
                    Pantallas_NoBaj = Campos(1)
                ' Only "S" sets the flag. No value here turns it back off.
                Case "PERMISOCON="
                    Campos = Get_Campos(Va_Campo)
                    If Campos(1) = "S" Then
                        Permiso_Solo_Consultas = True
                    End If
                ' The argument text after the tag is passed unchanged to Sql on StdConn.
                Case "INSTRUCSQL="
                    Sql(Va_Campo, StdConn, False, True)
            End Select
        End If

        ' Pieces are trimmed only here. The form, control and column pieces used in the filters
        ' below are not trimmed, but column names are trimmed each time they are used.
        Nom_Campo = Trim(Indices(1))
        Select Case Nom_Campo
            Case "FRM"
                ' For FRM the screen is loaded with True rather than Config_Conectado, unlike
                ' every other type.
                If No_Cargada(Indices(2)) Then
                    Carga_Panta_Config(Indices(2), True)
                End If
                ' For FRM the third piece is the column name, because a form row has no control
                ' name.
                Fila_Objetivo = DsFRM.Tables(0).Select("NOMFRM = '" & Indices(2) & "'")
                ' An XSUSTITUYE= value edits the current text instead of replacing it. A value
                ' without the marker falls to the AOSCFGPRE modes. When no form row matches, both
                ' branches are skipped.
                If UBound(Fila_Objetivo) <> -1 AndAlso InStr(Fila("VALCFGPRE"), "XSUSTITUYE=") > 0 Then
                    Partes = Get_Partes(Fila("VALCFGPRE"))
                    CadRef = Fila_Objetivo(0)(Trim(Indices(3)))
                    ' The value parts are processed in order from index 1. A marked part is split
                    ' into old and new text and replaced inside the accumulated text. An unmarked
                    ' part is appended. For example, with the text "ABC", a part split as
                    ' "XSUSTITUYE=B","Y" gives "AYC", and a following part "Z" gives "AYCZ".
                    For Pos = 1 To UBound(Partes)
                        If InStr(Partes(Pos), "XSUSTITUYE=") > 0 Then
                            Val_Ant = Get_Campos(Partes(Pos))
                            Val_Ant(1) = Replace(Val_Ant(1), "XSUSTITUYE=", "")
                            CadRef = Replace(CadRef, Val_Ant(1), Val_Ant(2))
                        Else
                            CadRef = CadRef + Partes(Pos)
                        End If
                    Next
                    Fila_Objetivo(0)(Trim(Indices(3))) = CadRef

                ElseIf UBound(Fila_Objetivo) = -1 Then
                Else
                    ' AOSCFGPRE chooses the edit. Blank or "S" overwrites, "A" appends, "I"
                    ' prepends and "R" replaces text pairs. Any other code leaves the row
                    ' untouched. With "AB " and "CD", mode "A" gives "ABCD" and mode "I" gives
                    ' "CDAB", because both sides are trimmed.
                    AOS_CFGBOT = Cadena(Fila("AOSCFGPRE"))
                    Select Case AOS_CFGBOT
                        Case "", "S"
                            Fila_Objetivo(0)(Trim(Indices(3))) = Fila("VALCFGPRE")
                        Case "A"
                            Fila_Objetivo(0)(Trim(Indices(3))) = Trim(Fila_Objetivo(0)(Trim(Indices(3)))) & Trim(Fila("VALCFGPRE"))
                        Case "I"
                            Fila_Objetivo(0)(Trim(Indices(3))) = Trim(Fila("VALCFGPRE")) & Trim(Fila_Objetivo(0)(Trim(Indices(3))))
                        Case "R"
                            ' A blank REECFGPRE only raises a warning. The code still goes on to
                            ' split it.
                            If Nada(Fila("REECFGPRE"), False) Then
                                MsgBox("AVISO IMPORTANTE, en la preferencia " & Fila("CLACFGPRE") & " debe poner correctamente el campo REECFGPRE")
                            End If
                            Campos = Get_Campos(Trim(Fila("REECFGPRE")))
                            ' REECFGPRE holds old/new pairs at odd/even positions, each with its
                            ' parentheses removed. "(X)","(Y)" replaces every X with Y. An odd
                            ' count leaves the last entry unpaired, which raises a warning after
                            ' the earlier pairs have been applied.
                            For Pos = 1 To UBound(Campos) Step 2
                                If Pos + 1 <= UBound(Campos) Then
                                    Campos(Pos) = Quita_Parentesis(Campos(Pos))
                                    Campos(Pos + 1) = Quita_Parentesis(Campos(Pos + 1))
                                    Fila_Objetivo(0)(Trim(Indices(3))) = Replace(Fila_Objetivo(0)(Trim(Indices(3))), Campos(Pos), Campos(Pos + 1))
                                Else
                                    MsgBox("AVISO: Sustitución incorrecta en " & Fila("CLACFGPRE"))

                                End If
                            Next

                    End Select
                End If
            Case "TXT"
                If No_Cargada(Indices(2)) Then
                    Carga_Panta_Config(Indices(2), Config_Conectado)
                End If
                ' Text boxes are matched by form and control name. The column to change is the
                ' fourth piece.
                Fila_Objetivo = DsTXT.Tables(0).Select("FRMTXT = '" & Indices(2) & "' AND NOMTXT = '" & Indices(3) & "'")
                ' The column piece must exist. Both conditions are always evaluated, since And
                ' does not short-circuit, and UBound works on any array.
                If UBound(Fila_Objetivo) <> -1 And UBound(Indices) >= 4 Then
                    ' The matched row is flagged through AMED before its column is changed. The
                    ' flag is set even if the column check below ends the procedure.
                    Fila_Objetivo(0)("AMED") = True
                    If InStr(Fila("VALCFGPRE"), "XSUSTITUYE=") > 0 Then
                        Partes = Get_Partes(Fila("VALCFGPRE"))
                        CadRef = Fila_Objetivo(0)(Trim(Indices(4)))
                        For Pos = 1 To UBound(Partes)
                            If InStr(Partes(Pos), "XSUSTITUYE=") > 0 Then
                                Val_Ant = Get_Campos(Partes(Pos))
                                Val_Ant(1) = Replace(Val_Ant(1), "XSUSTITUYE=", "")
                                CadRef = Replace(CadRef, Val_Ant(1), Val_Ant(2))
                            Else
                                CadRef = CadRef + Partes(Pos)
                            End If
                        Next
                        Fila_Objetivo(0)(Trim(Indices(4))) = CadRef
                    Else

                        ' A column name missing from the table is reported and the procedure ends,
                        ' so no later step runs for this preference.
                        If Fila_Objetivo(0).Table.Columns.IndexOf(Trim(Indices(4))) = -1 Then
                            MsgBox("AVISO: No existe la columna " & Trim(Indices(4)) & vbCrLf & "Preferencia:" & Fila("CLACFGPRE"))
                            Exit Sub

                        End If
                        AOS_CFGBOT = Cadena(Fila("AOSCFGPRE"))
                        Select Case AOS_CFGBOT
                            Case "", "S"
                                Fila_Objetivo(0)(Trim(Indices(4))) = Fila("VALCFGPRE")
                            Case "A"
                                Fila_Objetivo(0)(Trim(Indices(4))) = Trim(Fila_Objetivo(0)(Trim(Indices(4)))) & Trim(Fila("VALCFGPRE"))
                            Case "I"
                                Fila_Objetivo(0)(Trim(Indices(4))) = Trim(Fila("VALCFGPRE")) & Trim(Fila_Objetivo(0)(Trim(Indices(4))))
                            Case "R"
                                If Nada(Fila("REECFGPRE"), False) Then
                                    MsgBox("AVISO IMPORTANTE, en la preferencia " & Fila("CLACFGPRE") & " debe poner correctamente el campo REECFGPRE")
                                End If
                                Campos = Get_Campos(Trim(Fila("REECFGPRE")))
                                For Pos = 1 To UBound(Campos) Step 2
                                    If Pos + 1 <= UBound(Campos) Then
                                        Campos(Pos) = Quita_Parentesis(Campos(Pos))
                                        Campos(Pos + 1) = Quita_Parentesis(Campos(Pos + 1))
                                        Fila_Objetivo(0)(Trim(Indices(4))) = Replace(Fila_Objetivo(0)(Trim(Indices(4))), Campos(Pos), Campos(Pos + 1))
                                    Else
                                        MsgBox("AVISO: Sustitución incorrecta en " & Fila("CLACFGPRE"))

                                    End If
                                Next
                                ' Writes the result of the replacements through Depura. Only the
                                ' TXT "R" mode does this.
                                Depura("Resultado del reemplazo:" & Fila("CLACFGPRE") & " -----> " & Fila_Objetivo(0)(Trim(Indices(4))), False)
                        End Select
                    End If
                End If
            Case "LBL"
                If No_Cargada(Indices(2)) Then
                    Carga_Panta_Config(Indices(2), Config_Conectado)
                End If
                ' Labels follow the TXT pattern. A missing fourth piece or an unknown column ends
                ' the procedure without a message.
                Fila_Objetivo = DsLBL.Tables(0).Select("FRMLBL = '" & Indices(2) & "' AND NOMLBL = '" & Indices(3) & "'")
                If UBound(Fila_Objetivo) <> -1 Then
                    Fila_Objetivo(0)("AMED") = True
                    If InStr(Fila("VALCFGPRE"), "XSUSTITUYE=") > 0 Then
                        Partes = Get_Partes(Fila("VALCFGPRE"))
                        CadRef = Fila_Objetivo(0)(Trim(Indices(4)))
                        For Pos = 1 To UBound(Partes)
                            If InStr(Partes(Pos), "XSUSTITUYE=") > 0 Then
                                Val_Ant = Get_Campos(Partes(Pos))
                                Val_Ant(1) = Replace(Val_Ant(1), "XSUSTITUYE=", "")
                                CadRef = Replace(CadRef, Val_Ant(1), Val_Ant(2))
                            Else
                                CadRef = CadRef + Partes(Pos)
                            End If
                        Next
                        Fila_Objetivo(0)(Trim(Indices(4))) = CadRef
                    Else
                        ' 20220704
                        If UBound(Indices) < 4 OrElse Fila_Objetivo(0).Table.Columns.IndexOf(Trim(Indices(4))) = -1 Then
                            ' 20240705 sin aviso, son datos antiguos y luego por el programa se quitan
                            Exit Sub
                        End If
                        AOS_CFGBOT = Cadena(Fila("AOSCFGPRE"))
                        Select Case AOS_CFGBOT
                            Case "", "S"
                                Fila_Objetivo(0)(Trim(Indices(4))) = Fila("VALCFGPRE")
                            Case "A"
                                Fila_Objetivo(0)(Trim(Indices(4))) = Trim(Fila_Objetivo(0)(Trim(Indices(4)))) & Trim(Fila("VALCFGPRE"))
                            Case "I"
                                Fila_Objetivo(0)(Trim(Indices(4))) = Trim(Fila("VALCFGPRE")) & Trim(Fila_Objetivo(0)(Trim(Indices(4))))
                            Case "R"
                                If Nada(Fila("REECFGPRE"), False) Then
                                    MsgBox("AVISO IMPORTANTE, en la preferencia " & Fila("CLACFGPRE") & " debe poner correctamente el campo REECFGPRE")
                                End If
                                Campos = Get_Campos(Trim(Fila("REECFGPRE")))
                                For Pos = 1 To UBound(Campos) Step 2
                                    If Pos + 1 <= UBound(Campos) Then
                                        Campos(Pos) = Quita_Parentesis(Campos(Pos))
                                        Campos(Pos + 1) = Quita_Parentesis(Campos(Pos + 1))
                                        Fila_Objetivo(0)(Trim(Indices(4))) = Replace(Fila_Objetivo(0)(Trim(Indices(4))), Campos(Pos), Campos(Pos + 1))
                                    Else
                                        MsgBox("AVISO: Sustitución incorrecta en " & Fila("CLACFGPRE"))

                                    End If
                                Next

                        End Select
                    End If
                End If
            ' Buttons follow the TXT pattern, but a short key and an unknown column each give
            ' their own warning before the procedure ends.
            Case "BOT"
                If No_Cargada(Indices(2)) Then
                    Carga_Panta_Config(Indices(2), Config_Conectado)
                End If
                Fila_Objetivo = DsBOT.Tables(0).Select("FRMBOT = '" & Indices(2) & "' AND NOMBOT = '" & Indices(3) & "'")
                If UBound(Fila_Objetivo) <> -1 Then
                    Fila_Objetivo(0)("AMED") = True
                    If InStr(Fila("VALCFGPRE"), "XSUSTITUYE=") > 0 Then
                        Partes = Get_Partes(Fila("VALCFGPRE"))
                        CadRef = Fila_Objetivo(0)(Trim(Indices(4)))
                        For Pos = 1 To UBound(Partes)
                            If InStr(Partes(Pos), "XSUSTITUYE=") > 0 Then
                                Val_Ant = Get_Campos(Partes(Pos))
                                Val_Ant(1) = Replace(Val_Ant(1), "XSUSTITUYE=", "")
                                CadRef = Replace(CadRef, Val_Ant(1), Val_Ant(2))
                            Else
                                CadRef = CadRef + Partes(Pos)
                            End If
                        Next
                        Fila_Objetivo(0)(Trim(Indices(4))) = CadRef
                    Else
                        If UBound(Indices) < 4 Then
                            MsgBox("AVISO: Preferencia " & Fila("CLACFGPRE") & " configuración incorrecta")
                            Exit Sub
                        End If
                        If Fila_Objetivo(0).Table.Columns.IndexOf(Trim(Indices(4))) = -1 Then
                            MsgBox("AVISO: No existe la columna " & Trim(Indices(4)) & vbCrLf & "Preferencia:" & Fila("CLACFGPRE"))
                            Exit Sub
                        End If
                        AOS_CFGBOT = Cadena(Fila("AOSCFGPRE"))
                        Select Case AOS_CFGBOT
                            Case "", "S"
                                Fila_Objetivo(0)(Trim(Indices(4))) = Fila("VALCFGPRE")
                            Case "A"
                                Fila_Objetivo(0)(Trim(Indices(4))) = Trim(Fila_Objetivo(0)(Trim(Indices(4)))) & Trim(Fila("VALCFGPRE"))
                            Case "I"
                                Fila_Objetivo(0)(Trim(Indices(4))) = Trim(Fila("VALCFGPRE")) & Trim(Fila_Objetivo(0)(Trim(Indices(4))))
                            Case "R"
                                If Nada(Fila("REECFGPRE"), False) Then
                                    MsgBox("AVISO IMPORTANTE, en la preferencia " & Fila("CLACFGPRE") & " debe poner correctamente el campo REECFGPRE")
                                End If
                                Campos = Get_Campos(Trim(Fila("REECFGPRE")))
                                For Pos = 1 To UBound(Campos) Step 2
                                    If Pos + 1 <= UBound(Campos) Then
                                        Campos(Pos) = Quita_Parentesis(Campos(Pos))
                                        Campos(Pos + 1) = Quita_Parentesis(Campos(Pos + 1))
                                        Fila_Objetivo(0)(Trim(Indices(4))) = Replace(Fila_Objetivo(0)(Trim(Indices(4))), Campos(Pos), Campos(Pos + 1))
                                    Else
                                        MsgBox("AVISO: Sustitución incorrecta en " & Fila("CLACFGPRE"))

                                    End If
                                Next


                        End Select
                    End If
                End If
            ' Lists use the same edits as TXT. No AMED flag is set and no column check is made
            ' here.
            Case "LIS"
                If No_Cargada(Indices(2)) Then
                    Carga_Panta_Config(Indices(2), Config_Conectado)
                End If
                Fila_Objetivo = DsLIS.Tables(0).Select("FRMLIS = '" & Indices(2) & "' AND NOMLIS = '" & Indices(3) & "'")
                If UBound(Fila_Objetivo) <> -1 Then
                    If InStr(Fila("VALCFGPRE"), "XSUSTITUYE=") > 0 Then
                        Partes = Get_Partes(Fila("VALCFGPRE"))
                        CadRef = Fila_Objetivo(0)(Trim(Indices(4)))
                        For Pos = 1 To UBound(Partes)
                            If InStr(Partes(Pos), "XSUSTITUYE=") > 0 Then
                                Val_Ant = Get_Campos(Partes(Pos))
                                Val_Ant(1) = Replace(Val_Ant(1), "XSUSTITUYE=", "")
                                CadRef = Replace(CadRef, Val_Ant(1), Val_Ant(2))
                            Else
                                CadRef = CadRef + Partes(Pos)
                            End If
                        Next
                        Fila_Objetivo(0)(Trim(Indices(4))) = CadRef
                    Else

                        AOS_CFGBOT = Cadena(Fila("AOSCFGPRE"))
                        Select Case AOS_CFGBOT
                            Case "", "S"
                                Fila_Objetivo(0)(Trim(Indices(4))) = Fila("VALCFGPRE")
                            Case "A"
                                Fila_Objetivo(0)(Trim(Indices(4))) = Trim(Fila_Objetivo(0)(Trim(Indices(4)))) & Trim(Fila("VALCFGPRE"))
                            Case "I"
                                Fila_Objetivo(0)(Trim(Indices(4))) = Trim(Fila("VALCFGPRE")) & Trim(Fila_Objetivo(0)(Trim(Indices(4))))
                            Case "R"
                                If Nada(Fila("REECFGPRE"), False) Then
                                    MsgBox("AVISO IMPORTANTE, en la preferencia " & Fila("CLACFGPRE") & " debe poner correctamente el campo REECFGPRE")
                                End If
                                Campos = Get_Campos(Trim(Fila("REECFGPRE")))
                                For Pos = 1 To UBound(Campos) Step 2
                                    If Pos + 1 <= UBound(Campos) Then
                                        Campos(Pos) = Quita_Parentesis(Campos(Pos))
                                        Campos(Pos + 1) = Quita_Parentesis(Campos(Pos + 1))
                                        Fila_Objetivo(0)(Trim(Indices(4))) = Replace(Fila_Objetivo(0)(Trim(Indices(4))), Campos(Pos), Campos(Pos + 1))
                                    Else
                                        MsgBox("AVISO: Sustitución incorrecta en " & Fila("CLACFGPRE"))

                                    End If
                                Next
                        End Select
                    End If
                End If
            ' CUA uses the same edits as FRM, with the column in the fourth piece and no AMED
            ' flag. No match does nothing.
            Case "CUA"
                If No_Cargada(Indices(2)) Then
                    Carga_Panta_Config(Indices(2), Config_Conectado)
                End If
                Fila_Objetivo = DsCUA.Tables(0).Select("FRMCUA = '" & Indices(2) & "' AND NOMCUA = '" & Indices(3) & "'")
                If UBound(Fila_Objetivo) <> -1 AndAlso InStr(Fila("VALCFGPRE"), "XSUSTITUYE=") > 0 Then
                    Partes = Get_Partes(Fila("VALCFGPRE"))
                    CadRef = Fila_Objetivo(0)(Trim(Indices(4)))
                    For Pos = 1 To UBound(Partes)
                        If InStr(Partes(Pos), "XSUSTITUYE=") > 0 Then
                            Val_Ant = Get_Campos(Partes(Pos))
                            Val_Ant(1) = Replace(Val_Ant(1), "XSUSTITUYE=", "")
                            CadRef = Replace(CadRef, Val_Ant(1), Val_Ant(2))
                        Else
                            CadRef = CadRef + Partes(Pos)
                        End If
                    Next
                    Fila_Objetivo(0)(Trim(Indices(4))) = CadRef
                Else
                    If UBound(Fila_Objetivo) = -1 Then
                    Else
                        AOS_CFGBOT = Cadena(Fila("AOSCFGPRE"))
                        Select Case AOS_CFGBOT
                            Case "", "S"
                                Fila_Objetivo(0)(Trim(Indices(4))) = Fila("VALCFGPRE")
                            Case "A"
                                Fila_Objetivo(0)(Trim(Indices(4))) = Trim(Fila_Objetivo(0)(Trim(Indices(4)))) & Trim(Fila("VALCFGPRE"))
                            Case "I"
                                Fila_Objetivo(0)(Trim(Indices(4))) = Trim(Fila("VALCFGPRE")) & Trim(Fila_Objetivo(0)(Trim(Indices(4))))
                            Case "R"
                                If Nada(Fila("REECFGPRE"), False) Then
                                    MsgBox("AVISO IMPORTANTE, en la preferencia " & Fila("CLACFGPRE") & " debe poner correctamente el campo REECFGPRE")
                                End If
                                Campos = Get_Campos(Trim(Fila("REECFGPRE")))
                                For Pos = 1 To UBound(Campos) Step 2
                                    If Pos + 1 <= UBound(Campos) Then
                                        Campos(Pos) = Quita_Parentesis(Campos(Pos))
                                        Campos(Pos + 1) = Quita_Parentesis(Campos(Pos + 1))
                                        Fila_Objetivo(0)(Trim(Indices(4))) = Replace(Fila_Objetivo(0)(Trim(Indices(4))), Campos(Pos), Campos(Pos + 1))
                                    Else
                                        MsgBox("AVISO: Sustitución incorrecta en " & Fila("CLACFGPRE"))

                                    End If
                                Next
                        End Select
                    End If
                End If
            Case "GRA"
                If No_Cargada(Indices(2)) Then
                    Carga_Panta_Config(Indices(2), Config_Conectado)
                End If


                ' Graphics are matched on LINGRA rather than a name column. Unlike the other
                ' types, a missing row is reported.
                Fila_Objetivo = DsGRA.Tables(0).Select("FRMGRA = '" & Indices(2) & "' AND LINGRA = '" & Indices(3) & "'")

                If UBound(Fila_Objetivo) = -1 Then
                    MsgBox("AVISO: No existe el Gráfico " & Indices(3) & " en " & Indices(2))
                Else
                    If InStr(Fila("VALCFGPRE"), "XSUSTITUYE=") > 0 Then
                        Partes = Get_Partes(Fila("VALCFGPRE"))
                        CadRef = Fila_Objetivo(0)(Trim(Indices(4)))
                        For Pos = 1 To UBound(Partes)
                            If InStr(Partes(Pos), "XSUSTITUYE=") > 0 Then
                                Val_Ant = Get_Campos(Partes(Pos))
                                Val_Ant(1) = Replace(Val_Ant(1), "XSUSTITUYE=", "")
                                CadRef = Replace(CadRef, Val_Ant(1), Val_Ant(2))
                            Else
                                CadRef = CadRef + Partes(Pos)
                            End If
                        Next
                        Fila_Objetivo(0)(Trim(Indices(4))) = CadRef
                    Else
                        AOS_CFGBOT = Cadena(Fila("AOSCFGPRE"))
                        Select Case AOS_CFGBOT
                            Case "", "S"
                                Fila_Objetivo(0)(Trim(Indices(4))) = Fila("VALCFGPRE")
                            Case "A"
                                Fila_Objetivo(0)(Trim(Indices(4))) = Trim(Fila_Objetivo(0)(Trim(Indices(4)))) & Trim(Fila("VALCFGPRE"))
                            Case "I"
                                Fila_Objetivo(0)(Trim(Indices(4))) = Trim(Fila("VALCFGPRE")) & Trim(Fila_Objetivo(0)(Trim(Indices(4))))
                            Case "R"
                                If Nada(Fila("REECFGPRE"), False) Then
                                    MsgBox("AVISO IMPORTANTE, en la preferencia " & Fila("CLACFGPRE") & " debe poner correctamente el campo REECFGPRE")
                                End If
                                Campos = Get_Campos(Trim(Fila("REECFGPRE")))
                                For Pos = 1 To UBound(Campos) Step 2
                                    If Pos + 1 <= UBound(Campos) Then
                                        Campos(Pos) = Quita_Parentesis(Campos(Pos))
                                        Campos(Pos + 1) = Quita_Parentesis(Campos(Pos + 1))
                                        Fila_Objetivo(0)(Trim(Indices(4))) = Replace(Fila_Objetivo(0)(Trim(Indices(4))), Campos(Pos), Campos(Pos + 1))
                                    Else
                                        MsgBox("AVISO: Sustitución incorrecta en " & Fila("CLACFGPRE"))

                                    End If
                                Next
                        End Select
                    End If

                End If
            ' Builds a new button row in the DsBOT schema from the key pieces after the type. It
            ' then applies the value pieces and adds the row unless a button with the same FRMBOT
            ' and NOMBOT already exists.
            Case "NBOT"
                Dim Fila_Bot As DataRow
                Fila_Bot = DsBOT.Tables(0).NewRow
                ' Each piece is treated as a column name with the suffix "BOT" and the next piece
                ' as its value. The loop moves one piece at a time, so values are also tried as
                ' names. They only take effect if a matching column exists.
                For Pos2 = 2 To UBound(Indices) - 1
                    ' DESDEFRM copies every column of an existing button as a starting template.
                    ' Its form is the next piece and its button name is the third piece after it.
                    ' For example, from Pos2 = 2 the form is Indices(3), the button is Indices(5),
                    ' and the pairs resume at Indices(6).
                    If Indices(Pos2) = "DESDEFRM" Then
                        Fila_Objetivo = DsBOT.Tables(0).Select("FRMBOT = '" & Indices(Pos2 + 1) & "' AND NOMBOT = '" & Indices(Pos2 + 3) & "'")
                        If UBound(Fila_Objetivo) <> -1 Then
                            For Pos = 0 To Fila_Objetivo(0).Table.Columns.Count - 1
                                Fila_Bot(Pos) = Fila_Objetivo(0)(Pos)
                            Next
                        End If
                        ' The template pieces are skipped. The check below then still reads the
                        ' pair at the new position, which the key-building code relies on.
                        Pos2 = Pos2 + 4
                    End If
                    If Pos2 < UBound(Indices) AndAlso Fila_Bot.Table.Columns.IndexOf(Indices(Pos2) & "BOT") <> -1 Then
                        Fila_Bot(Indices(Pos2) & "BOT") = Indices(Pos2 + 1)
                    End If
                Next
                ' The value is read with its parentheses removed first, then cut at top-level dots
                ' like the key. It is read from index 1 because it carries no type or form prefix.
                AOS_CFGBOT = Cadena(Fila("VALCFGPRE"))
                AOS_CFGBOT = Quita_Parentesis(AOS_CFGBOT)
                CadRef = ""
                Pos_Pare = 0
                For Pos = 1 To Len(AOS_CFGBOT)
                    If Mid(AOS_CFGBOT, Pos, 1) = "(" Then
                        Pos_Pare = Pos_Pare + 1
                    End If
                    If Mid(AOS_CFGBOT, Pos, 1) = ")" Then
                        Pos_Pare = Pos_Pare - 1
                    End If
                    If Mid(AOS_CFGBOT, Pos, 1) = "." Then
                        If Pos_Pare = 0 Then
                            CadRef = CadRef + "|"

                        Else
                            CadRef = CadRef + "."
                        End If
                    Else
                        CadRef = CadRef + Mid(AOS_CFGBOT, Pos, 1)

                    End If
                Next
                Indices = Get_Campos(CadRef)
                Dim Símbolos As Boolean = False
                ' A "#" anywhere in the value makes every value piece pass through
                ' Traduce_Simbolos. Without it, pieces are copied as they are, and a piece read as
                ' Nothing is skipped.
                If InStr(CadRef, "#") > 0 Then
                    Símbolos = True
                End If
                For Pos2 = 1 To UBound(Indices) - 1
                    If Símbolos Then
                        If Fila_Bot.Table.Columns.IndexOf(Indices(Pos2) & "BOT") <> -1 Then
                            Fila_Bot(Indices(Pos2) & "BOT") = Traduce_Simbolos(Indices(Pos2 + 1), False)
                        End If
                    Else
                        If Fila_Bot.Table.Columns.IndexOf(Indices(Pos2) & "BOT") <> -1 AndAlso Not IsNothing(Indices(Pos2 + 1)) Then
                            Fila_Bot(Indices(Pos2) & "BOT") = Indices(Pos2 + 1)
                        End If
                    End If
                Next
                Nulo_Permitido = True
                Permitir_Blancos = False
                '20220924
                QuitarNulos(Fila_Bot, Nulo_Permitido, Permitir_Blancos, "")
                ' The form comes from the built row, so the key or the value may supply it, or the
                ' DESDEFRM template. Its configuration is loaded before the duplicate lookup.
                If No_Cargada(Fila_Bot("FRMBOT")) Then
                    Carga_Panta_Config(Fila_Bot("FRMBOT"), Config_Conectado)
                End If
                '20220924
                Fila_Objetivo = DsBOT.Tables(0).Select("FRMBOT = '" & Fila_Bot("FRMBOT") & "' AND NOMBOT = '" & Fila_Bot("NOMBOT") & "'")
                '20220924
                If UBound(Fila_Objetivo) = -1 Then
                    ' A new row is flagged through AMED and added. If a row with the same form and
                    ' name already exists, the built row is dropped and the existing one is not
                    ' changed.
                    Fila_Bot("AMED") = True
                    DsBOT.Tables(0).Rows.Add(Fila_Bot)
                End If
                ' This check runs after the row was added, so a blank-named button is still added.
                ' The warning appears only when Glo_Desarrollo or Glo_DesarrolloBraletro is set.
                If Glo_Desarrollo Or Glo_DesarrolloBraletro Then
                    If Nada(Fila_Bot("NOMBOT"), False) Then
                        MsgBox("AVISO: Nombre de botón en blanco. " & vbCr & vbCr & Cadena(Fila("CLACFGPRE")) & Cadena(Fila("VALCFGPRE")))

                    End If
                End If
            ' Builds a new label the same way as NBOT, without DESDEFRM, the parenthesis removal
            ' on the value, or symbol translation. An existing label with the same form and name
            ' is kept.
            Case "NLBL"
                Dim Fila_LBL As DataRow
                Fila_LBL = DsLBL.Tables(0).NewRow
                ' Pieces from index 2 are read as name/value pairs, with the suffix "LBL" on the
                ' name. A name with no matching column is ignored.
                For Pos2 = 2 To UBound(Indices) - 1
                    If Fila_LBL.Table.Columns.IndexOf(Indices(Pos2) & "LBL") <> -1 Then

                        Fila_LBL(Indices(Pos2) & "LBL") = Indices(Pos2 + 1)
                    End If
                Next
                ' The value uses the same top-level dot cutting as the key, so dots inside
                ' parentheses remain part of a piece.
                AOS_CFGBOT = Cadena(Fila("VALCFGPRE"))
                CadRef = ""
                Pos_Pare = 0
                For Pos = 1 To Len(AOS_CFGBOT)
                    If Mid(AOS_CFGBOT, Pos, 1) = "(" Then
                        Pos_Pare = Pos_Pare + 1
                    End If
                    If Mid(AOS_CFGBOT, Pos, 1) = ")" Then
                        Pos_Pare = Pos_Pare - 1
                    End If
                    If Mid(AOS_CFGBOT, Pos, 1) = "." Then
                        If Pos_Pare = 0 Then
                            CadRef = CadRef + "|"

                        Else
                            CadRef = CadRef + "."
                        End If
                    Else
                        CadRef = CadRef + Mid(AOS_CFGBOT, Pos, 1)

                    End If
                Next
                Indices = Get_Campos(CadRef)
                For Pos2 = 1 To UBound(Indices) - 1
                    If Fila_LBL.Table.Columns.IndexOf(Indices(Pos2) & "LBL") <> -1 Then
                        Fila_LBL(Indices(Pos2) & "LBL") = Indices(Pos2 + 1)
                    End If

                Next
                Permitir_Blancos = True
                Nulo_Permitido = False
                ' The variables are passed in the opposite order to the other calls. Because
                ' Permitir_Blancos is True and Nulo_Permitido is False here, QuitarNulos still
                ' receives True then False, the same values as elsewhere.
                QuitarNulos(Fila_LBL, Permitir_Blancos, Nulo_Permitido, "")
                If No_Cargada(Fila_LBL("FRMLBL")) Then
                    Carga_Panta_Config(Fila_LBL("FRMLBL"), Config_Conectado)
                End If
                Fila_Objetivo = DsLBL.Tables(0).Select("FRMLBL = '" & Fila_LBL("FRMLBL") & "' AND NOMLBL = '" & Fila_LBL("NOMLBL") & "'")
                '20220924
                If UBound(Fila_Objetivo) <> -1 Then
                    ' A duplicate label ends the processing without adding the new row.
                    GoTo Salir
                End If
                Fila_LBL("AMED") = True
                DsLBL.Tables(0).Rows.Add(Fila_LBL)
            ' Builds a new text box from the key and value pairs with the suffix "TXT", in the
            ' same way as NLBL. It is added only when no text box with that form and name exists.
            Case "NTXT"
                Dim Fila_TXT As DataRow
                Fila_TXT = DsTXT.Tables(0).NewRow
                For Pos2 = 2 To UBound(Indices) - 1
                    If Fila_TXT.Table.Columns.IndexOf(Indices(Pos2) & "TXT") <> -1 Then

                        Fila_TXT(Indices(Pos2) & "TXT") = Indices(Pos2 + 1)
                    End If
                Next

                AOS_CFGBOT = Cadena(Fila("VALCFGPRE"))
                CadRef = ""
                Pos_Pare = 0
                For Pos = 1 To Len(AOS_CFGBOT)
                    If Mid(AOS_CFGBOT, Pos, 1) = "(" Then
                        Pos_Pare = Pos_Pare + 1
                    End If
                    If Mid(AOS_CFGBOT, Pos, 1) = ")" Then
                        Pos_Pare = Pos_Pare - 1
                    End If
                    If Mid(AOS_CFGBOT, Pos, 1) = "." Then
                        If Pos_Pare = 0 Then
                            CadRef = CadRef + "|"

                        Else
                            CadRef = CadRef + "."
                        End If
                    Else
                        CadRef = CadRef + Mid(AOS_CFGBOT, Pos, 1)

                    End If
                Next
                Indices = Get_Campos(CadRef)
                For Pos2 = 1 To UBound(Indices) - 1
                    If Fila_TXT.Table.Columns.IndexOf(Indices(Pos2) & "TXT") <> -1 Then

                        Fila_TXT(Indices(Pos2) & "TXT") = Indices(Pos2 + 1)
                    End If
                Next
                Nulo_Permitido = True
                Permitir_Blancos = False
                QuitarNulos(Fila_TXT, Nulo_Permitido, Permitir_Blancos, "")
                If No_Cargada(Fila_TXT("FRMTXT")) Then
                    Carga_Panta_Config(Fila_TXT("FRMTXT"), Config_Conectado)
                End If
                Fila_Objetivo = DsTXT.Tables(0).Select("FRMTXT = '" & Fila_TXT("FRMTXT") & "' AND NOMTXT = '" & Fila_TXT("NOMTXT") & "'")
                '20220924
                If UBound(Fila_Objetivo) = -1 Then
                    ' A new row is flagged through AMED and added. When the text box already
                    ' exists, nothing is changed.
                    Fila_TXT("AMED") = True
                    DsTXT.Tables(0).Rows.Add(Fila_TXT)
                End If

        End Select
' NLBL jumps here on a duplicate. Nothing runs after the label, so the jump and a normal end give
' the same result.
Salir:
    End Sub

End Module
