' Stand-in for Microsoft Report Viewer (continued): a page of the report as an EMF picture, the form that
' LocalReport.Render("Image") gives and Modulo_Impresion_Rdlc prints with Drawing.Imaging.Metafile.
' The text is drawn at 100 dots per inch and written as filled rectangles (EMR_POLYPOLYGON16), the records
' that both Windows and Mono's libgdiplus play back (libgdiplus draws no EMF text or bitmap records).
Imports System.Collections.Generic
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.IO

Namespace Global.Microsoft.Reporting.WinForms

    Friend Module Emf

        Private Const Puntos_Por_Pulgada As Integer = 100
        Private Const Alto_Linea As Integer = 15
        Private Const Rectangulos_Por_Registro As Integer = 4000

        Friend Function Lineas_Que_Caben(ByVal Alto_Util As Double) As Integer
            Return Math.Max(1, CInt(Math.Floor(Alto_Util * Puntos_Por_Pulgada / Alto_Linea)))
        End Function

        ''' <summary>Writes one page (sizes in inches) to the stream as an enhanced metafile.</summary>
        Friend Sub Escribe_Pagina(ByVal Flujo As Stream, ByVal Lineas As List(Of String), ByVal Ancho As Double, ByVal Alto As Double,
                                  ByVal Izquierdo As Double, ByVal Superior As Double)
            Dim W As Integer = CInt(Math.Ceiling(Ancho * Puntos_Por_Pulgada))
            Dim H As Integer = CInt(Math.Ceiling(Alto * Puntos_Por_Pulgada))
            Dim Rectangulos As List(Of Rectangle)
            Using Imagen As New Bitmap(W, H, PixelFormat.Format24bppRgb)
                Imagen.SetResolution(Puntos_Por_Pulgada, Puntos_Por_Pulgada)
                Using G As Graphics = Graphics.FromImage(Imagen),
                      Letra As New Font(FontFamily.GenericMonospace, 9, FontStyle.Regular, GraphicsUnit.Point)
                    G.Clear(Color.White)
                    G.TextRenderingHint = System.Drawing.Text.TextRenderingHint.SingleBitPerPixelGridFit
                    Dim Y As Single = CSng(Superior * Puntos_Por_Pulgada)
                    ' Unlike Report Viewer, whose image rendering draws the report's designed
                    ' layout, this stub draws each page as plain lines of monospace text, one
                    ' every 15 dots from the top margin, then turns the dark pixels into filled
                    ' black rectangles.
                    For Each Linea As String In Lineas
                        G.DrawString(Linea, Letra, Brushes.Black, CSng(Izquierdo * Puntos_Por_Pulgada), Y)
                        Y += Alto_Linea
                    Next
                End Using
                Rectangulos = Tinta(Imagen)
            End Using

            Dim Registros As New List(Of Byte())
            ' A solid black brush and no pen, so each rectangle is filled and not outlined.
            Registros.Add(Registro(39, Enteros(1, 0, 0, 0)))
            Registros.Add(Registro(37, Enteros(1)))
            Registros.Add(Registro(37, Enteros(&H80000008)))
            For Inicio As Integer = 0 To Rectangulos.Count - 1 Step Rectangulos_Por_Registro
                Registros.Add(Poligonos(Rectangulos.GetRange(Inicio, Math.Min(Rectangulos_Por_Registro, Rectangulos.Count - Inicio)), W, H))
            Next
            Registros.Add(Registro(14, Enteros(0, 16, 20)))

            Dim Total As Integer = 88
            For Each R As Byte() In Registros
                Total += R.Length
            Next
            Dim Escritor As New BinaryWriter(Flujo)
            ' EMR_HEADER: bounds in pixels, frame in hundredths of a millimetre, reference device at 100 dpi.
            Escritor.Write(1) : Escritor.Write(88)
            Escritor.Write(0) : Escritor.Write(0) : Escritor.Write(W - 1) : Escritor.Write(H - 1)
            Escritor.Write(0) : Escritor.Write(0) : Escritor.Write(CInt(W * 2540 / Puntos_Por_Pulgada)) : Escritor.Write(CInt(H * 2540 / Puntos_Por_Pulgada))
            Escritor.Write(&H464D4520) : Escritor.Write(&H10000) : Escritor.Write(Total) : Escritor.Write(Registros.Count + 1)
            Escritor.Write(CShort(2)) : Escritor.Write(CShort(0))
            Escritor.Write(0) : Escritor.Write(0) : Escritor.Write(0)
            Escritor.Write(W) : Escritor.Write(H)
            Escritor.Write(CInt(W * 25.4 / Puntos_Por_Pulgada)) : Escritor.Write(CInt(H * 25.4 / Puntos_Por_Pulgada))
            For Each R As Byte() In Registros
                Escritor.Write(R)
            Next
            Escritor.Flush()
        End Sub

        ''' <summary>The dark pixels as rectangles: runs along each row, joined down while they stay the same.</summary>
        Private Function Tinta(ByVal Imagen As Bitmap) As List(Of Rectangle)
            Dim W As Integer = Imagen.Width, H As Integer = Imagen.Height
            Dim Datos As BitmapData = Imagen.LockBits(New Rectangle(0, 0, W, H), ImageLockMode.ReadOnly, PixelFormat.Format24bppRgb)
            Dim Bytes(Datos.Stride * H - 1) As Byte
            System.Runtime.InteropServices.Marshal.Copy(Datos.Scan0, Bytes, 0, Bytes.Length)
            Dim Paso As Integer = Datos.Stride
            Imagen.UnlockBits(Datos)

            Dim Hechos As New List(Of Rectangle)
            Dim Abiertos As New Dictionary(Of Long, Rectangle)
            For Y As Integer = 0 To H - 1
                Dim Fila As New Dictionary(Of Long, Rectangle)
                Dim X As Integer = 0
                While X < W
                    Dim O As Integer = Y * Paso + X * 3
                    If CInt(Bytes(O)) + Bytes(O + 1) + Bytes(O + 2) < 384 Then
                        Dim X0 As Integer = X
                        While X < W AndAlso CInt(Bytes(Y * Paso + X * 3)) + Bytes(Y * Paso + X * 3 + 1) + Bytes(Y * Paso + X * 3 + 2) < 384
                            X += 1
                        End While
                        Dim Clave As Long = CLng(X0) << 32 Or X
                        Dim Previo As Rectangle
                        If Abiertos.TryGetValue(Clave, Previo) Then
                            Fila(Clave) = New Rectangle(Previo.X, Previo.Y, Previo.Width, Previo.Height + 1)
                            Abiertos.Remove(Clave)
                        Else
                            Fila(Clave) = New Rectangle(X0, Y, X - X0, 1)
                        End If
                    Else
                        X += 1
                    End If
                End While
                Hechos.AddRange(Abiertos.Values)
                Abiertos = Fila
            Next
            Hechos.AddRange(Abiertos.Values)
            Return Hechos
        End Function

        ''' <summary>EMR_POLYPOLYGON16 with one four-corner polygon per rectangle.</summary>
        Private Function Poligonos(ByVal Rectangulos As List(Of Rectangle), ByVal W As Integer, ByVal H As Integer) As Byte()
            Dim M As New MemoryStream, E As New BinaryWriter(M)
            E.Write(0) : E.Write(0) : E.Write(W - 1) : E.Write(H - 1)
            E.Write(Rectangulos.Count) : E.Write(Rectangulos.Count * 4)
            For Each R As Rectangle In Rectangulos
                E.Write(4)
            Next
            For Each R As Rectangle In Rectangulos
                E.Write(CShort(R.Left)) : E.Write(CShort(R.Top))
                E.Write(CShort(R.Right)) : E.Write(CShort(R.Top))
                E.Write(CShort(R.Right)) : E.Write(CShort(R.Bottom))
                E.Write(CShort(R.Left)) : E.Write(CShort(R.Bottom))
            Next
            E.Flush()
            Return Registro(91, M.ToArray())
        End Function

        Private Function Enteros(ParamArray Valores As Integer()) As Byte()
            Dim M As New MemoryStream, E As New BinaryWriter(M)
            For Each V As Integer In Valores
                E.Write(V)
            Next
            E.Flush()
            Return M.ToArray()
        End Function

        Private Function Registro(ByVal Tipo As Integer, ByVal Cuerpo As Byte()) As Byte()
            Dim M As New MemoryStream, E As New BinaryWriter(M)
            E.Write(Tipo) : E.Write(8 + Cuerpo.Length) : E.Write(Cuerpo)
            E.Flush()
            Return M.ToArray()
        End Function

    End Module

End Namespace
