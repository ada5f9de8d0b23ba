' Handlers for the form's own window bar and for moving its controls at run time. The buttons open
' a support page, minimize the form, or close it after running any cancellable actions tied to the
' exit button. Double-clicking the panel toggles between maximized and normal. A control is moved
' by pressing on it and releasing elsewhere: `ObjetoMouseDown` records the press point in the
' shared field `Loc`, and `ObjetoMouseUp` reads it, works out the new position, saves it and
' resets `Loc` to (0,0). A release does nothing unless a press has recorded a non-zero `Loc`
' first.
Imports CrystalDecisions.CrystalReports.Engine
Imports Microsoft

Partial Public Class FR_MANT
    Inherits Form

    Private Sub Asistencia_Online(sender As Object, e As EventArgs)
        ' Hands the support address to the shared function dispatcher in the same
        ' "(FUN-...=value)" text form used elsewhere, instead of opening it directly.
        Procesa_Funcion("(FUN-ABRE-EXPLO=www.soporte.example)")
    End Sub

    Private Sub MinimizaMe(sender As Object, e As EventArgs)
        Me.WindowState = FormWindowState.Minimized
    End Sub

    Private Sub SalirMe(sender As Object, e As EventArgs)
        ' Stays empty when there is no "HER-SAL" button, so the `InStr` test below fails and the
        ' form closes straight away.
        Dim Funciones_HER_SAL As String = ""

        If Existe_Boton("HER-SAL") Then
            Funciones_HER_SAL = Boton("HER-SAL").Acc
        End If

        If InStr(Funciones_HER_SAL, "FUN-CANCELABOT") > 0 Then
            Dim Partes() As String
            ' The loop starts at index 1, so the element at index 0 of the split action string is
            ' never run.
            Partes = Get_Partes(Funciones_HER_SAL)

            For K As Integer = 1 To UBound(Partes)
                ' Each part runs in order, and its result is kept in `Resultado_Bot`. If a part
                ' sets `Cancela_Bot`, the method returns before the flag reset and `Me.Close()`,
                ' and the form stays open.
                Resultado_Bot = Procesa_Funcion(Partes(K))
                If Cancela_Bot Then
                    Exit Sub
                End If
            Next K
            ' This reset is reached only when every part ran without cancelling.
            Haciendo_CancelaBot_Previo = False
        End If

        ' `Saliendo` is cleared just before closing, so any close-time handling sees it as False.
        Saliendo = False
        Me.Close()

    End Sub

    Private Sub ObjetoMouseDown(sender As Object, e As MouseEventArgs)
        ' A left press on the panel, the logo or the message label records the start point. These
        ' three are the areas that can start a drag. `And`/`Or` do not short-circuit, and
        ' `sender.name` is late-bound, so every name test is evaluated.
        If e.Button = MouseButtons.Left And (sender.name = "MIPANEL" Or sender.name = "NUEVOLOGO" Or
           sender.name = "LBL_MENSOFYS") Then
            Loc = e.Location
        End If

        ' A right press on any other control also records the start point and shows that control's
        ' message. Because `Loc` is now non-zero, the matching mouse-up will move the control.
        If e.Button = MouseButtons.Right And sender.name <> "MIPANEL" And sender.name <> "FR_MANT" Then
            Loc = e.Location
            Mensaje_Objeto(sender, Loc)
        End If
    End Sub

    Private Sub ObjetoMouseUp(sender As Object, e As MouseEventArgs)
        ' The offset is press minus release. For example, press (10,5) and release (30,20) gives
        ' dX=-20 and dY=-15.
        Dim dX As Int32 = Loc.X - e.Location.X
        Dim dY As Int32 = Loc.Y - e.Location.Y
        Dim Modifica() As DataRow
        Dim i As Int16
        Dim POS As Int16
        Dim I_POS As Int16
        Dim Cambio_Pos As Boolean

        ' A (0,0) `Loc` means no press was recorded, so the release is ignored.
        If Loc.X <> 0 Or Loc.Y <> 0 Then
            If sender.NAME <> "MIPANEL" And sender.NAME <> "NUEVOLOGO" And sender.name <> "LBL_MENSOFYS" Then
                ' Subtracting the negative offset moves the control by the drag distance. A
                ' control at (100,50) in the example above becomes (120,65). The result is then
                ' passed through `Resolu_Real` before it is stored.
                dX = sender.Location.X - dX
                dY = sender.Location.Y - dY
                dX = Resolu_Real(dX, CInt(PantaOriginalX), "X")
                dY = Resolu_Real(dY, CInt(PantaOriginalX), "Y")
                Cambio_Pos = False
                If InStr(UCase(sender.GetType.ToString), "MILABEL") > 0 Then
                    ' For labels the key uses the control name from its fourth character onward,
                    ' so "LBLNOMBRE" looks up "LBL.<screen>.NOMBRE.PO*". The text box, button and
                    ' grid blocks below use the full name.
                    Modifica = DsCFGPRE.Tables(0).Select("CLACFGPRE LIKE 'LBL." & Pantalla & "." & Mid(sender.name, 4, Len(sender.name)) & ".PO*'")
                    If UBound(Modifica) <> -1 Then
                        For i = 0 To UBound(Modifica)
                            ' `POS` is the 1-based position of "POXLBL" in the key, and `I_POS` is
                            ' the first "." at or after it. With no dot, the new X goes into the
                            ' row's value. With a dot, the key itself is rebuilt: it keeps the
                            ' first `POS` characters, appends "POX." and the number, then
                            ' reattaches the key from that dot onward, passing the whole string
                            ' through `Cadena`.
                            POS = InStr(Modifica(i).Item("CLACFGPRE"), "POXLBL")
                            If POS > 0 Then
                                I_POS = InStr(POS, Modifica(i).Item("CLACFGPRE"), ".")
                                If I_POS = 0 Then
                                    Modifica(i).Item("VALCFGPRE") = dX
                                Else
                                    Modifica(i).Item("CLACFGPRE") = Cadena(Mid(Modifica(i).Item("CLACFGPRE"), 1, POS) & "POX." & dX & Mid(Modifica(i).Item("CLACFGPRE"), I_POS, Len(Modifica(i).Item("CLACFGPRE"))))
                                End If

                                Cambio_Pos = True
                                ' Each matching row is written back through `Graba` as soon as it
                                ' changes, so a key with both X and Y parts is saved twice.
                                Graba("CFGPRE", Modifica(i), "S", "", False, "", "", "", "", "")
                            End If
                            POS = InStr(Modifica(i).Item("CLACFGPRE"), "POYLBL")
                            If POS > 0 Then
                                I_POS = InStr(POS, Modifica(i).Item("CLACFGPRE"), ".")
                                If I_POS = 0 Then
                                    Modifica(i).Item("VALCFGPRE") = dY
                                Else
                                    Modifica(i).Item("CLACFGPRE") = Cadena(Mid(Modifica(i).Item("CLACFGPRE"), 1, POS) & "POY." & dY & Mid(Modifica(i).Item("CLACFGPRE"), I_POS, Len(Modifica(i).Item("CLACFGPRE"))))
                                End If

                                Cambio_Pos = True
                                Graba("CFGPRE", Modifica(i), "S", "", False, "", "", "", "", "")
                            End If
                        Next i
                    End If

                    ' Only when no preference row held a position is the base `LBL` table updated
                    ' directly. Single quotes in the names are doubled so they stay inside the SQL
                    ' string literals.
                    If Not Cambio_Pos Then
                        Sql("UPDATE LBL SET " &
                                "POXLBL = " & dX & ", " &
                                "POYLBL = " & dY & " " &
                            "WHERE NOMLBL = '" & Replace(Mid(sender.name, 4, Len(sender.name)), "'", "''") & "' AND " &
                                  "FRMLBL = '" & Replace(Pantalla, "'", "''") & "'", Config_ConnSql, False, True)
                    End If
                End If

                If InStr(UCase(sender.GetType.ToString), "MITEXTBOX") > 0 Then
                    ' This block follows the label pattern, with "TXT"/"POXTXT"/"POYTXT" keys and
                    ' the unstripped control name.
                    Modifica = DsCFGPRE.Tables(0).Select("CLACFGPRE LIKE '" & "TXT." & Pantalla & "." & sender.name & ".PO*'")
                    If UBound(Modifica) <> -1 Then
                        For i = 0 To UBound(Modifica)
                            POS = InStr(Modifica(i).Item("CLACFGPRE"), "POXTXT")
                            If POS > 0 Then
                                I_POS = InStr(POS, Modifica(i).Item("CLACFGPRE"), ".")
                                If I_POS = 0 Then
                                    Modifica(i).Item("VALCFGPRE") = dX
                                Else
                                    Modifica(i).Item("CLACFGPRE") = Cadena(Mid(Modifica(i).Item("CLACFGPRE"), 1, POS) & "POX." & dX & Mid(Modifica(i).Item("CLACFGPRE"), I_POS, Len(Modifica(i).Item("CLACFGPRE"))))
                                End If

                                Cambio_Pos = True
                                Graba("CFGPRE", Modifica(i), "S", "", False, "", "", "", "", "")
                            End If
                            POS = InStr(Modifica(i).Item("CLACFGPRE"), "POYTXT")
                            If POS > 0 Then
                                I_POS = InStr(POS, Modifica(i).Item("CLACFGPRE"), ".")
                                If I_POS = 0 Then
                                    Modifica(i).Item("VALCFGPRE") = dY
                                Else
                                    Modifica(i).Item("CLACFGPRE") = Cadena(Mid(Modifica(i).Item("CLACFGPRE"), 1, POS) & "POY." & dY & Mid(Modifica(i).Item("CLACFGPRE"), I_POS, Len(Modifica(i).Item("CLACFGPRE"))))
                                End If

                                Cambio_Pos = True
                                Graba("CFGPRE", Modifica(i), "S", "", False, "", "", "", "", "")
                            End If
                        Next i
                    End If

                    ' Falls back to the `TXT` table, keyed on the full control name and the
                    ' current screen.
                    If Not Cambio_Pos Then
                        Sql("UPDATE TXT SET " &
                                "POXTXT = " & dX & ", " &
                                "POYTXT = " & dY & " " &
                            "WHERE NOMTXT = '" & Replace(sender.NAME, "'", "''") & "' AND " &
                                  "FRMTXT = '" & Replace(Pantalla, "'", "''") & "'", Config_ConnSql, False, True)
                    End If
                End If

                If InStr(UCase(sender.GetType.ToString), "MIBUTTON") > 0 Then
                    ' This block follows the same pattern with "BOT" keys, for button controls.
                    Modifica = DsCFGPRE.Tables(0).Select("CLACFGPRE LIKE '" & "BOT." & Pantalla & "." & sender.name & ".PO*'")
                    If UBound(Modifica) <> -1 Then
                        For i = 0 To UBound(Modifica)
                            POS = InStr(Modifica(i).Item("CLACFGPRE"), "POXBOT")
                            If POS > 0 Then
                                I_POS = InStr(POS, Modifica(i).Item("CLACFGPRE"), ".")
                                If I_POS = 0 Then
                                    Modifica(i).Item("VALCFGPRE") = dX
                                Else
                                    Modifica(i).Item("CLACFGPRE") = Cadena(Mid(Modifica(i).Item("CLACFGPRE"), 1, POS) & "POX." & dX & Mid(Modifica(i).Item("CLACFGPRE"), I_POS, Len(Modifica(i).Item("CLACFGPRE"))))
                                End If

                                Cambio_Pos = True
                                Graba("CFGPRE", Modifica(i), "S", "", False, "", "", "", "", "")
                            End If
                            POS = InStr(Modifica(i).Item("CLACFGPRE"), "POYBOT")
                            If POS > 0 Then
                                I_POS = InStr(POS, Modifica(i).Item("CLACFGPRE"), ".")
                                If I_POS = 0 Then
                                    Modifica(i).Item("VALCFGPRE") = dY
                                Else
                                    Modifica(i).Item("CLACFGPRE") = Cadena(Mid(Modifica(i).Item("CLACFGPRE"), 1, POS) & "POY." & dY & Mid(Modifica(i).Item("CLACFGPRE"), I_POS, Len(Modifica(i).Item("CLACFGPRE"))))
                                End If

                                Cambio_Pos = True
                                Graba("CFGPRE", Modifica(i), "S", "", False, "", "", "", "", "")
                            End If
                        Next i
                    End If

                    ' Falls back to the `BOT` table when no preference row held a button position.
                    If Not Cambio_Pos Then
                        Sql("UPDATE BOT SET " &
                                "POXBOT = " & dX & ", " &
                                "POYBOT = " & dY & " " &
                            "WHERE NOMBOT = '" & Replace(sender.NAME, "'", "''") & "' AND " &
                                  "FRMBOT = '" & Replace(Pantalla, "'", "''") & "'", Config_ConnSql, False, True)
                    End If
                End If

                If InStr(UCase(sender.GetType.ToString), "MIDATAGRID") > 0 Then
                    ' This block follows the same pattern with "LIS" keys, for grid controls.
                    Modifica = DsCFGPRE.Tables(0).Select("CLACFGPRE LIKE '" & "LIS." & Pantalla & "." & sender.name & ".PO*'")
                    If UBound(Modifica) <> -1 Then
                        For i = 0 To UBound(Modifica)
                            POS = InStr(Modifica(i).Item("CLACFGPRE"), "POXLIS")
                            If POS > 0 Then
                                I_POS = InStr(POS, Modifica(i).Item("CLACFGPRE"), ".")
                                If I_POS = 0 Then
                                    Modifica(i).Item("VALCFGPRE") = dX
                                Else
                                    Modifica(i).Item("CLACFGPRE") = Cadena(Mid(Modifica(i).Item("CLACFGPRE"), 1, POS) & "POX." & dX & Mid(Modifica(i).Item("CLACFGPRE"), I_POS, Len(Modifica(i).Item("CLACFGPRE"))))
                                End If

                                Cambio_Pos = True
                                Graba("CFGPRE", Modifica(i), "S", "", False, "", "", "", "", "")
                            End If
                            POS = InStr(Modifica(i).Item("CLACFGPRE"), "POYLIS")
                            If POS > 0 Then
                                I_POS = InStr(POS, Modifica(i).Item("CLACFGPRE"), ".")
                                If I_POS = 0 Then
                                    Modifica(i).Item("VALCFGPRE") = dY
                                Else
                                    Modifica(i).Item("CLACFGPRE") = Cadena(Mid(Modifica(i).Item("CLACFGPRE"), 1, POS) & "POY." & dY & Mid(Modifica(i).Item("CLACFGPRE"), I_POS, Len(Modifica(i).Item("CLACFGPRE"))))
                                End If

                                Cambio_Pos = True
                                Graba("CFGPRE", Modifica(i), "S", "", False, "", "", "", "", "")
                            End If
                        Next i
                    End If

                    ' Falls back to the `LIS` table when no preference row held a grid position.
                    If Not Cambio_Pos Then
                        Sql("UPDATE LIS SET " &
                                "POXLIS = " & dX & ", " &
                                "POYLIS = " & dY & " " &
                            "WHERE NOMLIS = '" & Replace(sender.NAME, "'", "''") & "' AND " &
                                  "FRMLIS = '" & Replace(Pantalla, "'", "''") & "'", Config_ConnSql, False, True)
                    End If
                End If

                ' Clearing `Loc` means a later release without a new recorded press moves nothing.
                ' After the save, the screen title is refreshed with an empty argument.
                Loc.X = 0
                Loc.Y = 0
                Titulo_Pantalla("")
            End If
        End If
    End Sub

    Private Sub MiPanel_DoubleClick(sender As Object, e As EventArgs)
        ' Each double-click toggles the state. A minimized form goes to maximized, because only
        ' the maximized state maps back to normal.
        If Me.WindowState = FormWindowState.Maximized Then
            Me.WindowState = FormWindowState.Normal
        Else
            Me.WindowState = FormWindowState.Maximized
        End If
    End Sub

End Class
