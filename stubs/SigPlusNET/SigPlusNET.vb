' Stand-in for Topaz SigPlusNET, the signature pad control, which can't be had here. Only the members
' that src/ calls (TopazForm*.vb). The pad is this control: its surface is the pad's 240x128 LCD, strokes
' are drawn on it with the mouse (pen down, move, pen up raises PenUp), the LCD shows the graphic and the
' texts sent to it, and GetSigImage returns the strokes inside the signature window as a picture.
Imports System.Collections.Generic
Imports System.Drawing
Imports System.Windows.Forms

Namespace Global.Topaz
    ''' <summary>
    ''' Keeps every stroke as a list of points in the pad's own 240x128 grid: the mouse handlers
    ''' scale the client area onto that grid, so stored ink does not depend on the control's size.
    ''' Hot spots, the signature window and the clearing calls all test those stored points. OnPaint
    ''' and GetSigImage both draw through Dibuja_Trazos. OnPaint draws the whole LCD onto the
    ''' control. GetSigImage draws only the points inside the signature window onto a new bitmap,
    ''' and fits them to the ink when the justify mode is not 0. LCDSetWindow, SetLCDCaptureMode,
    ''' SetTranslateBitmapEnable and SetImageFileFormat have empty bodies.
    ''' </summary>
    Public Class SigPlusNET
        Inherits System.Windows.Forms.Control

        Private Const Ancho_LCD As Integer = 240
        Private Const Alto_LCD As Integer = 128

        Private ReadOnly Trazos As New List(Of List(Of PointF))
        Private Trazo As List(Of PointF)
        Private ReadOnly Zonas As New Dictionary(Of Integer, RectangleF)
        Private Ventana_Firma As New RectangleF(0, 0, Ancho_LCD, Alto_LCD)
        Private Estado_Tableta As Integer
        Private Fondo As Image
        Private Posicion_Fondo As Point
        Private Ver_Fondo As Boolean
        Private ReadOnly Textos As New List(Of Tuple(Of Point, Font, String))
        Private Ancho_Imagen As Integer
        Private Alto_Imagen As Integer
        Private Ancho_Trazo As Integer = 1
        Private Modo_Ajuste As Integer

        Public Event PenUp As System.EventHandler

        Public Sub New()
            SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.UserPaint, True)
            BackColor = Color.White
        End Sub

        ' ---- Tablet -------------------------------------------------------------------------------

        ''' <summary>1 takes strokes, 0 stops taking them.</summary>
        Public Sub SetTabletState(ByVal s As Integer)
            Estado_Tableta = s
        End Sub

        Public Sub SetLCDCaptureMode(ByVal m As Integer)
        End Sub

        Public Sub SetSigWindow(ByVal c As Integer, ByVal x As Integer, ByVal y As Integer, ByVal w As Integer, ByVal h As Integer)
            Ventana_Firma = New RectangleF(x, y, w, h)
        End Sub

        Public Sub SetTranslateBitmapEnable(ByVal b As Boolean)
        End Sub

        Public Sub ClearTablet()
            Trazos.Clear()
            Invalidate()
        End Sub

        ''' <summary>Removes the ink inside (0) or outside (1) the signature window.</summary>
        Public Sub ClearSigWindow(ByVal a As Integer)
            For Each T As List(Of PointF) In Trazos
                T.RemoveAll(Function(P) Ventana_Firma.Contains(P) = (a = 0))
            Next
            Trazos.RemoveAll(Function(T) T.Count = 0)
            Invalidate()
        End Sub

        Public Function NumberOfTabletPoints() As Integer
            Dim N As Integer = 0
            For Each T As List(Of PointF) In Trazos
                N += T.Count
            Next
            Return N
        End Function

        ' ---- Hot spots ----------------------------------------------------------------------------

        Public Sub KeyPadClearHotSpotList()
            Zonas.Clear()
        End Sub

        Public Function KeyPadAddHotSpot(ByVal key As Integer, ByVal coord As Integer, ByVal x As Integer, ByVal y As Integer,
                                         ByVal w As Integer, ByVal h As Integer) As Boolean
            Zonas(key) = New RectangleF(x, y, w, h)
            Return True
        End Function

        ''' <summary>How many points of ink lie in the hot spot (0 when it was not touched).</summary>
        Public Function KeyPadQueryHotSpot(ByVal key As Integer) As Integer
            If Not Zonas.ContainsKey(key) Then Return 0
            Dim N As Integer = 0
            For Each T As List(Of PointF) In Trazos
                For Each P As PointF In T
                    If Zonas(key).Contains(P) Then N += 1
                Next
            Next
            Return N
        End Function

        ' ---- LCD ----------------------------------------------------------------------------------

        Public Sub LCDSetWindow(ByVal x As Integer, ByVal y As Integer, ByVal w As Integer, ByVal h As Integer)
        End Sub

        ''' <summary>Mode 0 blanks the LCD; any other mode shows again the graphic it was sent.</summary>
        Public Function LCDRefresh(ByVal mode As Integer, ByVal x As Integer, ByVal y As Integer, ByVal w As Integer, ByVal h As Integer) As Boolean
            If mode = 0 Then
                Ver_Fondo = False
                Textos.Clear()
            Else
                Ver_Fondo = Fondo IsNot Nothing
            End If
            Invalidate()
            Return True
        End Function

        Public Function LCDSendGraphic(ByVal dest As Integer, ByVal mode As Integer, ByVal x As Integer, ByVal y As Integer, ByVal img As Image) As Boolean
            Fondo = img
            Posicion_Fondo = New Point(x, y)
            Return True
        End Function

        Public Sub LCDWriteString(ByVal dest As Integer, ByVal mode As Integer, ByVal x As Integer, ByVal y As Integer, ByVal f As Font, ByVal s As String)
            Textos.Add(Tuple.Create(New Point(x, y), f, s))
            Invalidate()
            Update()
        End Sub

        ' ---- Signature image ----------------------------------------------------------------------

        Public Sub SetImageXSize(ByVal x As Integer)
            Ancho_Imagen = x
        End Sub
        Public Sub SetImageYSize(ByVal y As Integer)
            Alto_Imagen = y
        End Sub
        Public Sub SetImagePenWidth(ByVal w As Integer)
            Ancho_Trazo = w
        End Sub
        ''' <summary>0 draws the signature window as it is; any other mode fits the ink to the picture.</summary>
        Public Sub SetJustifyMode(ByVal m As Integer)
            Modo_Ajuste = m
        End Sub
        Public Sub SetImageFileFormat(ByVal f As Integer)
        End Sub

        ''' <summary>The ink inside the signature window, black on white, at the size set.</summary>
        Public Function GetSigImage() As Bitmap
            Dim Ancho As Integer = If(Ancho_Imagen > 0, Ancho_Imagen, CInt(Ventana_Firma.Width))
            Dim Alto As Integer = If(Alto_Imagen > 0, Alto_Imagen, CInt(Ventana_Firma.Height))
            Dim Origen As RectangleF = Ventana_Firma
            If Modo_Ajuste <> 0 Then
                ' The box around the ink, with a margin, kept in the picture's proportions.
                Dim Puntos As New List(Of PointF)
                For Each T As List(Of PointF) In Trazos
                    Puntos.AddRange(T.FindAll(Function(P) Ventana_Firma.Contains(P)))
                Next
                If Puntos.Count > 0 Then
                    Dim X0 As Single = Puntos.Min(Function(P) P.X), X1 As Single = Puntos.Max(Function(P) P.X)
                    Dim Y0 As Single = Puntos.Min(Function(P) P.Y), Y1 As Single = Puntos.Max(Function(P) P.Y)
                    Origen = RectangleF.FromLTRB(X0 - 2, Y0 - 2, X1 + 2, Y1 + 2)
                    Dim Escala As Single = Math.Max(Origen.Width / Ancho, Origen.Height / Alto)
                    Origen = New RectangleF(Origen.X + Origen.Width / 2 - Ancho * Escala / 2, Origen.Y + Origen.Height / 2 - Alto * Escala / 2,
                                            Ancho * Escala, Alto * Escala)
                End If
            End If
            Dim Imagen As New Bitmap(Ancho, Alto)
            Using G As Graphics = Graphics.FromImage(Imagen),
                  Lapiz As New Pen(Color.Black, Ancho_Trazo)
                G.Clear(Color.White)
                G.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
                Lapiz.StartCap = Drawing2D.LineCap.Round : Lapiz.EndCap = Drawing2D.LineCap.Round
                Dibuja_Trazos(G, Lapiz, Origen, New RectangleF(0, 0, Ancho, Alto), True)
            End Using
            Return Imagen
        End Function

        ' ---- The control as the pad ---------------------------------------------------------------

        Private Function A_Tableta(ByVal P As Point) As PointF
            Return New PointF(P.X * Ancho_LCD / CSng(Math.Max(1, ClientSize.Width)), P.Y * Alto_LCD / CSng(Math.Max(1, ClientSize.Height)))
        End Function

        Protected Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
            MyBase.OnMouseDown(e)
            If Estado_Tableta = 0 OrElse e.Button <> MouseButtons.Left Then Return
            Trazo = New List(Of PointF) From {A_Tableta(e.Location)}
            Trazos.Add(Trazo)
        End Sub

        Protected Overrides Sub OnMouseMove(ByVal e As MouseEventArgs)
            MyBase.OnMouseMove(e)
            If Trazo Is Nothing Then Return
            Trazo.Add(A_Tableta(e.Location))
            Invalidate()
        End Sub

        Protected Overrides Sub OnMouseUp(ByVal e As MouseEventArgs)
            MyBase.OnMouseUp(e)
            If Trazo Is Nothing Then Return
            Trazo.Add(A_Tableta(e.Location))
            Trazo = Nothing
            Invalidate()
            RaiseEvent PenUp(Me, EventArgs.Empty)
        End Sub

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            MyBase.OnPaint(e)
            Dim Lcd As New RectangleF(0, 0, Ancho_LCD, Alto_LCD)
            Dim Pantalla As New RectangleF(0, 0, ClientSize.Width, ClientSize.Height)
            Dim Sx As Single = Pantalla.Width / Ancho_LCD, Sy As Single = Pantalla.Height / Alto_LCD
            e.Graphics.Clear(BackColor)
            If Ver_Fondo AndAlso Fondo IsNot Nothing Then
                e.Graphics.DrawImage(Fondo, Posicion_Fondo.X * Sx, Posicion_Fondo.Y * Sy, Fondo.Width * Sx, Fondo.Height * Sy)
            End If
            For Each T As Tuple(Of Point, Font, String) In Textos
                Using Letra As New Font(T.Item2.FontFamily, T.Item2.Size * Sy, T.Item2.Style, T.Item2.Unit)
                    e.Graphics.DrawString(T.Item3, Letra, Brushes.Black, T.Item1.X * Sx, T.Item1.Y * Sy)
                End Using
            Next
            Using Lapiz As New Pen(Color.Black, 2)
                Dibuja_Trazos(e.Graphics, Lapiz, Lcd, Pantalla, False)
            End Using
        End Sub

        Private Sub Dibuja_Trazos(ByVal G As Graphics, ByVal Lapiz As Pen, ByVal Origen As RectangleF, ByVal Destino As RectangleF, ByVal Solo_Firma As Boolean)
            Dim Sx As Single = Destino.Width / Origen.Width, Sy As Single = Destino.Height / Origen.Height
            For Each T As List(Of PointF) In Trazos
                Dim Puntos As List(Of PointF) = If(Solo_Firma, T.FindAll(Function(P) Ventana_Firma.Contains(P)), T)
                Dim Escalados As PointF() = Puntos.ConvertAll(Function(P) New PointF(Destino.X + (P.X - Origen.X) * Sx, Destino.Y + (P.Y - Origen.Y) * Sy)).ToArray()
                If Escalados.Length = 1 Then
                    G.FillEllipse(Brushes.Black, Escalados(0).X - Lapiz.Width / 2, Escalados(0).Y - Lapiz.Width / 2, Lapiz.Width, Lapiz.Width)
                ElseIf Escalados.Length > 1 Then
                    G.DrawLines(Lapiz, Escalados)
                End If
            Next
        End Sub
    End Class
End Namespace
