' Rebuilds the Caption of each control in the MBot, MTxt and MLbl arrays from where the control
' actually sits: its index in the form's own Controls collection, or, when Tabs is positive, its
' index on whichever page of Tab holds it. Before rewriting, the index that Campos_Ind gives for
' the current caption is compared with the real one, and a mismatch shows a message box only when
' Avisa is true. The new caption comes from Campos_Caption, given a page number, that index, a
' list value and Campos_Mod_Txt applied to the old caption.
Partial Public Class FR_MANT
    Inherits System.Windows.Forms.Form

    Private Sub Arregla_Captions(ByVal Avisa As Boolean)
        Dim Pag As Short
        Dim Ico As Short
        Dim Objet As System.Windows.Forms.TabPage
        ' Counting starts at 1, so element 0 is never processed, and an array whose upper bound is
        ' 0 runs no iterations.
        For Ico = 1 To UBound(MBot)
            ' IndexOf gives -1 for controls that are not direct children of the form, so controls
            ' placed on a tab page skip this branch and are handled by the page loop.
            If Me.Controls.IndexOf(MBot(Ico)) <> -1 Then

                If Me.Controls.IndexOf(MBot(Ico)) <> Campos_Ind(MBot(Ico).Caption) Then
                    If Avisa Then MsgBox("AVISO DESARROLLO HA CAMBIADO EL INDICE DE : " & MBot(Ico).Name & " " & "AVISA A RAMIRO DE ESTE MENSAJE")
                End If
                ' Page 0 stands for the form itself, and buttons pass an empty list value.
                MBot(Ico).Caption = Campos_Caption(0, Me.Controls.IndexOf(MBot(Ico)), "", Campos_Mod_Txt(MBot(Ico).Caption))
            End If
            ' When Tabs is zero or less, Tab is never touched.
            If Tabs > 0 Then
                For Each Objet In Tab.TabPages
                    If Objet.Controls.IndexOf(MBot(Ico)) <> -1 Then
                        ' Characters 4 and 5 of the page name give the page, plus one: a page
                        ' named Pag03 gives Val("03") = 3, so Pag = 4. Without digits there, Val
                        ' returns 0 and Pag is 1, which stays apart from the form's 0.
                        Pag = Val(Mid(Objet.Name, 4, 2)) + 1
                        If Objet.Controls.IndexOf(MBot(Ico)) <> Campos_Ind(MBot(Ico).Caption) Then
                            If Avisa Then MsgBox("AVISO DESARROLLO HA CAMBIADO EL INDICE DE : " & MBot(Ico).Name & ". DE " & Campos_Ind(MBot(Ico).Caption) & " A " & Objet.Controls.IndexOf(MBot(Ico)) & " " & "AVISA A RAMIRO DE ESTE MENSAJE")
                        End If
                        MBot(Ico).Caption = Campos_Caption(Pag, Objet.Controls.IndexOf(MBot(Ico)), "", Campos_Mod_Txt(MBot(Ico).Caption))
                    End If
                Next
            End If
        Next
        For Ico = 1 To UBound(MTxt)
            If Me.Controls.IndexOf(MTxt(Ico)) <> -1 Then

                If Me.Controls.IndexOf(MTxt(Ico)) <> Campos_Ind(MTxt(Ico).Caption) Then
                    If Avisa Then MsgBox("AVISO DESARROLLO HA CAMBIADO EL INDICE DE : " & MTxt(Ico).Name & " " & "AVISA A RAMIRO DE ESTE MENSAJE")
                End If
                ' Only text controls pass their own Lis value into the rebuilt caption.
                MTxt(Ico).Caption = Campos_Caption(0, Me.Controls.IndexOf(MTxt(Ico)), MTxt(Ico).Lis, Campos_Mod_Txt(MTxt(Ico).Caption))
            End If
            If Tabs > 0 Then
                For Each Objet In Tab.TabPages
                    If Objet.Controls.IndexOf(MTxt(Ico)) <> -1 Then
                        Pag = Val(Mid(Objet.Name, 4, 2)) + 1
                        If Objet.Controls.IndexOf(MTxt(Ico)) <> Campos_Ind(MTxt(Ico).Caption) Then
                            If Avisa Then MsgBox("AVISO DESARROLLO HA CAMBIADO EL INDICE DE : " & MTxt(Ico).Name & ". DE " & Campos_Ind(MTxt(Ico).Caption) & " A " & Objet.Controls.IndexOf(MTxt(Ico)) & " " & "AVISA A RAMIRO DE ESTE MENSAJE")
                        End If
                        MTxt(Ico).Caption = Campos_Caption(Pag, Objet.Controls.IndexOf(MTxt(Ico)), MTxt(Ico).Lis, Campos_Mod_Txt(MTxt(Ico).Caption))
                    End If
                Next
            End If
        Next
        For Ico = 1 To UBound(MLbl)
            If Me.Controls.IndexOf(MLbl(Ico)) <> -1 Then

                If Me.Controls.IndexOf(MLbl(Ico)) <> Campos_Ind(MLbl(Ico).Caption) Then
                    If Avisa Then MsgBox("AVISO DESARROLLO HA CAMBIADO EL INDICE DE : " & MLbl(Ico).Name & " " & "AVISA A RAMIRO DE ESTE MENSAJE")
                End If
                MLbl(Ico).Caption = Campos_Caption(0, Me.Controls.IndexOf(MLbl(Ico)), "", Campos_Mod_Txt(MLbl(Ico).Caption))
            End If
            If Tabs > 0 Then
                For Each Objet In Tab.TabPages
                    If Objet.Controls.IndexOf(MLbl(Ico)) <> -1 Then
                        Pag = Val(Mid(Objet.Name, 4, 2)) + 1
                        If Objet.Controls.IndexOf(MLbl(Ico)) <> Campos_Ind(MLbl(Ico).Caption) Then
                            If Avisa Then MsgBox("AVISO DESARROLLO HA CAMBIADO EL INDICE DE : " & MLbl(Ico).Name & " " & "AVISA A RAMIRO DE ESTE MENSAJE")
                        End If
                        ' Labels, like buttons, pass an empty list value.
                        MLbl(Ico).Caption = Campos_Caption(Pag, Objet.Controls.IndexOf(MLbl(Ico)), "", Campos_Mod_Txt(MLbl(Ico).Caption))
                    End If
                Next
            End If
        Next
    End Sub
End Class
