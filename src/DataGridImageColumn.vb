' Grid column that paints each cell itself. Paint reads the cell's value as text and lets the base
' text column paint. It then clears the cell with the row's back brush and draws the text in bold
' Arial from a MiBrocha brush. CenterImage decides where an image would be placed. Edit is empty,
' so these cells are never edited in place.
Imports System.Drawing
Imports System.Drawing.Color

Public Class DataGridImageColumn
    Inherits DataGridTextBoxColumn

    ''' <summary>
    ''' True centres an image in the cell; False puts it at a fixed left position.
    ''' </summary>
    Private m_bCenterImage As Boolean = True

    Public Property CenterImage() As Boolean
        Get
            Return m_bCenterImage
        End Get
        Set(ByVal Value As Boolean)
            m_bCenterImage = Value
        End Set
    End Property

    Protected Overloads Overrides Sub Paint(ByVal g As Graphics, ByVal bounds As Rectangle, ByVal source As CurrencyManager, ByVal rowNum As Integer, ByVal backBrush As Brush, ByVal foreBrush As Brush, ByVal alignToRight As Boolean)
        Dim imgToDisplay As Image = Nothing
        Dim imgTxt As String
        Dim Imagen As String

        Imagen = "NORMAL"

        imgTxt = GetColumnValueAtRow(source, rowNum).ToString

        ' The base painting is wiped by the fill below, so the text drawn afterwards sits on a
        ' plain background.
        MyBase.Paint(g, bounds, source, rowNum)

        'Borramos la celda antesde nada
        g.FillRectangle(backBrush, bounds.X, bounds.Y, bounds.Width, bounds.Height)

        If Not imgToDisplay Is Nothing Then
            If m_bCenterImage = True Then
                ' Example: a 100-pixel-wide cell and a 20-pixel image give an offset of 40 pixels.
                bounds.X = bounds.X + Int(Math.Floor((bounds.Width - imgToDisplay.Width) / 2))
                bounds.Y = bounds.Y + Int(Math.Floor((bounds.Height - imgToDisplay.Height) / 2))
            Else
                ' X is set to 35 outright, not offset from the cell's left edge.
                bounds.X = 35
                bounds.Y = bounds.Y + Int(Math.Floor((bounds.Height - imgToDisplay.Height) / 2))
            End If

            g.DrawImage(imgToDisplay, bounds.X, bounds.Y)
        End If

        Select Case Imagen
            Case "DERECHA"
                'Meter la descripcion aquí:  Coge su texto y lo pinta a su derecha
                Using fuente As New Font("ARIAL", 8, FontStyle.Bold), brocha As Brush = MiBrocha("501", "", "")
                    g.DrawString(imgTxt, fuente, brocha, bounds.X + 30, bounds.Y + 8)
                End Using
            Case "NORMAL"


                ' Empty text draws nothing, which leaves the cleared cell blank.
                If imgTxt <> "" Then
                    Using fuente As New Font("ARIAL", 14, FontStyle.Bold), brocha As Brush = MiBrocha("501", "", "")
                        g.DrawString(imgTxt, fuente, brocha, bounds.X, bounds.Y)
                    End Using
                End If

        End Select

    End Sub

    ''' <summary>
    ''' With Edit empty, the grid never opens a text box in these cells.
    ''' </summary>
    Protected Overrides Sub Edit(ByVal source As CurrencyManager, ByVal rowNum As Integer, ByVal bounds As Rectangle, ByVal [readOnly] As Boolean, ByVal instantTt As String, ByVal cellIsVisible As Boolean)
        'Lets keep this one short
        'We won't edit these cells
    End Sub 'Edit

End Class 'DataGridImageColumn
