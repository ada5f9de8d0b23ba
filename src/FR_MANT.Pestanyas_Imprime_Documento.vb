' Owner-draws the form's tab headers and starts document printing. OnDrawItem visits every tab
' page, fills its header with a brush chosen from characters 1–3 of the page's Tag (or from fixed
' codes when Version11 holds for EstFrm), picks a text brush from Tag characters 5–7, and draws
' the caption in Arial sized by Resolu. The selected tab is drawn bold or underlined.
' Imprime_Documento builds a report file mask and prefix, then hands them with the document, type
' and number to Procesa_Funcion as one command string.
Partial Public Class FR_MANT
    Inherits System.Windows.Forms.Form

    Private Sub OnDrawItem(sender As Object, e As System.Windows.Forms.DrawItemEventArgs)
        Dim Graphics As Graphics = e.Graphics
        Dim row As TabPage
        Dim r As Rectangle
        Dim TextBrush As Brush
        Dim FontSize As Single
        ' While Saliendo is True, no tab header is painted.
        If Saliendo = True Then
            Exit Sub
        End If
        For Each row In Tab.TabPages
            If Not row Is Nothing Then
                r = Tab.GetTabRect(Tab.TabPages.IndexOf(row))
                ' Under Version11 with ResolucionX other than 1, the header rectangle is narrowed
                ' by 10 pixels.
                If Version11(EstFrm) And ResolucionX <> 1 Then r.Width = r.Width - 10
                ' The header is filled only when Nada finds a code in Tag characters 1–3;
                ' otherwise nothing is filled.
                If Not Nada(Mid(row.Tag, 1, 3), False) Then
                    If Version11(EstFrm) Then
                        If Tab.TabPages.IndexOf(row) = Tab.SelectedIndex Then
                            Graphics.FillRectangle(MiBrocha("501", " COLOR DE PESTAÑA ", Pantalla), r)
                        Else
                            Graphics.FillRectangle(MiBrocha("805", " COLOR DE PESTAÑA ", Pantalla), r)
                        End If
                    Else
                        Graphics.FillRectangle(MiBrocha(Mid(row.Tag, 1, 3), " COLOR DE PESTAÑA ", Pantalla), r)
                    End If
                End If
                ' This default text brush is replaced when Tag characters 5–7 hold a code, and
                ' again for the selected tab under Version11.
                If Version11(EstFrm) Then
                    TextBrush = MiBrocha("801", "", "")
                Else
                    TextBrush = MiBrocha("501", "", "")
                End If
                If Not Nada(Mid(row.Tag, 5, 3), False) Then
                    If Version11(EstFrm) Then
                        TextBrush = MiBrocha("805", " COLOR DE PESTAÑA ", Pantalla)

                    Else
                        TextBrush = MiBrocha(Mid(row.Tag, 5, 3), " COLOR DE PESTAÑA ", Pantalla)
                    End If
                End If
                FontSize = Resolu(TabFontSize, "X", PantaOriginalX, PantaOriginalY, "TABFONTSIZE")
                If Tab.TabPages.IndexOf(row) = Tab.SelectedIndex Then
                    If Version11(EstFrm) Then
                        TextBrush = MiBrocha("502", " COLOR DE PESTAÑA ", Pantalla)
                        Using TabFont As New Font("ARIAL", FontSize, FontStyle.Bold)
                            ' Captions start 4 pixels right of the tab's left edge at y = 2,
                            ' whatever the rectangle's Y is.
                            Graphics.DrawString(row.Text, TabFont, TextBrush, CType(r.X + 4, Single), 2)
                        End Using
                    Else
                        Using TabFont As New Font("ARIAL", FontSize, FontStyle.Underline)
                            Graphics.DrawString(row.Text, TabFont, TextBrush, CType(r.X + 4, Single), 2)
                        End Using
                    End If
                Else
                    Using TabFont As New Font("ARIAL", FontSize, FontStyle.Regular)
                        Graphics.DrawString(row.Text, TabFont, TextBrush, CType(r.X + 4, Single), 2)
                    End Using
                End If
            End If
        Next
    End Sub
    Private Sub Imprime_Documento(ByVal Doc As String, ByVal Tip As String, ByVal Num As String, ByVal Doc_ER As String)
        Dim Fichero As String
        Dim REs As String
        Dim Fich As String
        ' Only "DOC-E" or "E" give "E"; every other value, including an empty one, gives "R".
        If Doc_ER = "DOC-E" Or Doc_ER = "E" Then REs = "E" Else REs = "R"
        Fichero = Set_Fic_Cab(Doc, REs)
        Fich = Fichero & "*.RPT"
        ' Tip "1" narrows the mask, so prefix X becomes "X_10*.RPT".
        If Tip = "1" Then Fich = Fichero & "_10*.RPT"
        ' These size-related overrides discard the Tip mask, and at most one of them applies.
        If Glo_TallasTPV And Doc = "FAC" Then
            Fich = "CDCF*.RPT"
            Fichero = "CDCTC"
        End If
        If Not Glo_TallasTPV And Glo_Tallas And Doc = "ALB" Then
            Fich = "CDCA*.RPT"
            Fichero = "CDCTC"
        End If
        If Not Glo_TallasTPV And Glo_Tallas And Doc = "FAC" Then
            Fich = "CDCF*.RPT"
            Fichero = "CDCTC"
        End If
        ' With Glo_TallasTPV, Doc "FAC", Tip "1" and Num "25", this sends
        ' "(FUN-IMPRIMELIS=CDCF*.RPT|(FUN-CONSTRUYE-=S|DOCCDCTC|FAC|A|TIPCDCTC|1|A|NUMCDCTC|25|N)||)".
        Procesa_Funcion("(FUN-IMPRIMELIS=" & Fich & "|(FUN-CONSTRUYE-=S|DOC" & Fichero & "|" & Doc & "|A|TIP" & Fichero & "|" & Tip & "|A|NUM" & Fichero & "|" & Num & "|N)||)")
    End Sub
End Class
