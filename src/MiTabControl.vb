' Owner-draws the tab strip by painting a background band, then filling a rectangle for each page
' in a colour looked up by code and drawing the page caption centred in Arial 10. The selected tab
' gets a larger rectangle, a bold caption and its own colour codes. Pages whose first three Tag
' characters fail the Nada check skip the fill but still get a caption.
Imports System.Drawing.Drawing2D
Public Class MiTabControl
    Inherits Windows.Forms.TabControl

    Private _BackColor As Color
    ''' <summary>
    ''' Keeps the colour in its own field and returns it, without passing it to the base control.
    ''' </summary>
    Public Overrides Property BackColor() As Color
        Get
            Return _BackColor
        End Get
        Set(ByVal value As Color)
            _BackColor = value
        End Set
    End Property
    Protected Overrides Sub OnDrawItem(e As Windows.Forms.DrawItemEventArgs)
        ' Nothing is drawn while Glo_Cerrando is set.
        If Not Glo_Cerrando Then
            Using backBrush As New SolidBrush(MiColor("803", " COLOR DE PESTAÑA ", "")) 'color de pestaña
                ' The band starts 10 pixels to the right of the client area's left edge.
                e.Graphics.FillRectangle(backBrush, New Rectangle(ClientRectangle.Location.X + 10, ClientRectangle.Y, ClientRectangle.Width - 10, ClientRectangle.Height))

            End Using


            Dim Grafico As Graphics = e.Graphics
            For Each tb As TabPage In TabPages
                If Not tb Is Nothing Then
                    Dim oRect As Rectangle

                    ' Each tab rectangle loses 5 pixels of width and gains 5 of height before any
                    ' colour is filled.
                    oRect = GetTabRect(TabPages.IndexOf(tb))
                    oRect.Width = oRect.Width - 5
                    oRect.Height = oRect.Height + 5
                    Dim Ele = Mid(tb.Tag, 1, 3)
                    If Not Nada(Ele, False) Then
                        If TabPages.IndexOf(tb) = SelectedIndex Then
                            ' The selected tab grows a further 10 pixels wide and 15 pixels tall.
                            oRect.Size = New Size(oRect.Width + 10, oRect.Height + 15)
                            Dim FondoBrush As Brush = MiBrocha("502", " COLOR DE PESTAÑA ", "")
                            Grafico.FillRectangle(FondoBrush, oRect)
                        Else
                            If TabPages.IndexOf(tb) = 0 Then
                                ' An unselected first tab moves 5 pixels up and left and grows 5
                                ' pixels each way.
                                oRect.Location = New Point(oRect.Location.X - 5, oRect.Location.Y - 5)
                                oRect.Size = New Size(oRect.Width + 5, oRect.Height + 5)
                            End If

                            Dim FondoBrush As Brush = MiBrocha("805", " COLOR DE PESTAÑA ", "")
                            Grafico.FillRectangle(FondoBrush, oRect)
                        End If
                    End If
                    Dim fsize As Single
                    fsize = 10
                    Dim x As Decimal

                    Using measureFont As New Font("ARIAL", fsize, FontStyle.Regular)
                        x = (Grafico.MeasureString(tb.Text, measureFont).Width / 2)
                    End Using
                    ' Centres the caption by subtracting half the measured width from the
                    ' rectangle's middle: X 100, width 75 and text 40 wide gives 100 + 37.5 - 20 =
                    ' 117.5.
                    x = CType(oRect.X + (oRect.Width / 2) - x, Decimal)

                    Dim FontTextBrush As Brush

                    If TabPages.IndexOf(tb) = SelectedIndex Then
                        FontTextBrush = MiBrocha("801", " COLOR DE PESTAÑA ", "")   'letras de pestaña
                        Using boldFont As New Font("ARIAL", fsize, FontStyle.Bold)
                            ' Bold text is measured with the regular font and drawn 5 pixels
                            ' further left. Every caption sits at y 5.
                            Grafico.DrawString(tb.Text, boldFont, FontTextBrush, x - 5, 5)
                        End Using
                    Else
                        FontTextBrush = MiBrocha("801", "", "")
                        Using regularFont As New Font("ARIAL", fsize, FontStyle.Regular)
                            Grafico.DrawString(tb.Text, regularFont, FontTextBrush, x, 5)
                        End Using
                    End If

                End If

            Next

        End If
    End Sub
End Class
