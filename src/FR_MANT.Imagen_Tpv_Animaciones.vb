' Draws a code, price and wrapped description onto point-of-sale button images, rotates two sets
' of advertised articles through picture boxes and text fields, locks the screen until a user is
' entered, and nudges labels, text boxes and buttons up and back as a visual alert.
' Datos_Imagen_Tpv hands all its drawing to Dibuja_Texto, and Añade_Boton grows the shared MBot
' array and IBot in step and wires each button to Boton_Click and Boton_GotFocus. The rotation
' keeps its row index and seconds countdown in text fields, so each call moves it one step. The
' three animation methods busy-wait between one-pixel moves, scaled by Par("AVISOMOV").
Imports System.Drawing.Imaging
Imports System.IO
Imports Microsoft.PointOfService
Imports Gma.QrCodeNet.Encoding
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Net.Mail
Imports MailKit.Net.Smtp
Imports MimeKit
Imports System.Security.Cryptography
Imports [Select].Pdf
Imports System.Net.Http
Imports System.Timers

Partial Public Class FR_MANT
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Draws onto Img itself and returns the same object, so the caller sees the change even
    ''' through the return value. Formato "1" scales text sizes as a percentage of the image height.
    ''' Formato "2" scales them from width over horizontal DPI, and nothing is drawn for any other
    ''' value. Any exception during drawing is caught, and Img comes back in whatever state it
    ''' reached.
    ''' </summary>
    Function Datos_Imagen_Tpv(ByVal Pantalla As String, ByVal TipoBoton As String, ByVal Img As Image, ByVal Codigo As String, ByVal Descripcion As String, ByVal Precio As Double, ByVal Formato As String) As Image
        Dim MyGraph As Graphics = Nothing
        Try
            MyGraph = Graphics.FromImage(Img)
            ' Slots 1 to 3 hold up to three wrapped description lines, and slot 0 is never used.
            Dim Descr(3) As String
            Dim Cade As String
            Dim i As Int16
            Dim j As Int16
            Dim Nlin As Int16
            Dim AltoFuente As Int16
            Dim W_Sep As Int16
            Select Case Formato
                Case "1"
                    If TipoBoton = "ART" Then
                        Dibuja_Texto(MyGraph, Codigo, "COURIER NEW", 7, Brushes.Black, New Point(0, 0))
                        If Pantalla = "TPV-TAC-FR" Then
                            AltoFuente = 12
                        Else
                            AltoFuente = 9
                        End If
                        ' The percentage becomes a font size in points, rounded to Int16, e.g. 12
                        ' on a 100 px tall image gives 12, and on 80 px gives 9.6, rounded to 10.
                        AltoFuente = AltoFuente * Img.Height / 100
                        ' A price of -1 shows ">>>>" in place of an amount.
                        If Precio = -1 Then
                            Dibuja_Texto(MyGraph, ">>>>", "COURIER NEW", AltoFuente, Brushes.Black, New Point(50, 0))
                        Else
                            Dibuja_Texto(MyGraph, mk_edit("1", Precio, False), "COURIER NEW", AltoFuente, Brushes.Black, New Point(50, 0))
                        End If
                    End If
                    ' Wraps the description into at most three lines. A space ends a line only
                    ' once at least four characters are gathered, and any run longer than ten
                    ' characters is cut. E.g. "PAN DE MOLDE INTEGRAL" gives "PAN DE", "MOLDE",
                    ' "INTEGRAL", because the space after "PAN" is kept while the line is only
                    ' three long.
                    Nlin = 1
                    Cade = ""
                    For i = 1 To Len(Descripcion)
                        If Mid(Descripcion, i, 1) = " " And Len(Cade) > 3 Then
                            Descr(Nlin) = Cade
                            Cade = ""
                            Nlin = Nlin + 1
                            If Nlin > 3 Then Exit For
                        Else
                            Cade = Cade & Mid(Descripcion, i, 1)
                        End If
                        If Len(Cade) > 10 Then
                            Descr(Nlin) = Cade
                            Cade = ""
                            Nlin = Nlin + 1
                        End If
                        ' Stops as soon as three lines are filled, so any remaining text is
                        ' dropped.
                        If Nlin > 3 Then Exit For
                    Next i
                    W_Sep = 0
                    If Pantalla = "TPV-TAC-FR" Then
                        AltoFuente = 14
                    Else
                        If TipoBoton = "FAM" Then
                            AltoFuente = 15
                            W_Sep = 10
                        Else
                            AltoFuente = 10
                        End If
                    End If
                    AltoFuente = AltoFuente * Img.Height / 100
                    ' The trailing partial line goes into the last free slot, and the Nlin check
                    ' keeps it from writing past Descr(3).
                    If Cade <> "" And Nlin <= 3 Then Descr(Nlin) = Cade
                    If Descr(1) <> "" Then
                        Dibuja_Texto(MyGraph, Descr(1), "ARIAL", AltoFuente, Brushes.Black, New Point(5, Img.Height - 85 * Img.Height / 100))
                    End If
                    If Descr(2) <> "" Then
                        Dibuja_Texto(MyGraph, Descr(2), "ARIAL", AltoFuente, Brushes.Black, New Point(5, Img.Height + W_Sep - 70 * Img.Height / 100))
                    End If
                    If Descr(3) <> "" Then
                        Dibuja_Texto(MyGraph, Descr(3), "ARIAL", AltoFuente, Brushes.Black, New Point(5, Img.Height + W_Sep + W_Sep - 55 * Img.Height / 100))
                    End If
                Case "2"
                    If TipoBoton = "ART" And Par("TPVTACARTI") = "N" Then
                        Return Img
                    End If
                    If TipoBoton = "FAM" And Par("TPVTACFAMI") = "N" Then
                        Return Img
                    End If
                    ' E.g. a 192 px wide image at 96 DPI gives 7 * 192 / 96 = 14 points.
                    AltoFuente = 7 * Img.Width / Img.HorizontalResolution
                    If Precio = -1 Then
                        If Empresa("DEMO129") Then
                            Dibuja_Texto(MyGraph, Codigo & " >>>", "COURIER NEW", AltoFuente, Brushes.Black, New Point(0, 0))
                        Else
                            Dibuja_Texto(MyGraph, Codigo & " >>>", "COURIER NEW", AltoFuente, Brushes.White, New Point(0, 0))
                        End If
                    Else
                        If Empresa("MILARIA") Or Empresa("DEMO129") Then
                            Dibuja_Texto(MyGraph, Codigo & " " & mk_edit("1", Precio, False) & "€", "COURIER NEW", AltoFuente, Brushes.Black, New Point(0, 0))
                        Else
                            Dibuja_Texto(MyGraph, Codigo & " " & mk_edit("1", Precio, False) & "€", "COURIER NEW", AltoFuente, Brushes.White, New Point(0, 0))
                        End If
                    End If
                    AltoFuente = 7 * Img.Width / Img.HorizontalResolution
                    If Empresa("MILARIA") Or Empresa("DEMO129") Then
                        ' The description sits below the code line at AltoFuente *
                        ' VerticalResolution / 60, e.g. 14 * 96 / 60 = 22 px.
                        Dibuja_Texto(MyGraph, Descripcion, "ARIAL", AltoFuente, Brushes.Black, New Point(15, AltoFuente * Img.VerticalResolution / 60))
                    Else
                        Dibuja_Texto(MyGraph, Descripcion, "ARIAL", AltoFuente, Brushes.White, New Point(15, AltoFuente * Img.VerticalResolution / 60))
                    End If
            End Select
            ' Setting MyGraph to Nothing after disposing keeps the Finally block from disposing it
            ' a second time on the normal path.
            MyGraph.Dispose()
            MyGraph = Nothing
        Catch ex As Exception

        Finally
            If MyGraph IsNot Nothing Then MyGraph.Dispose()
        End Try
        Return Img
    End Function

    ''' <summary>
    ''' Alto is passed as the Font size in its default unit, points, and the bold font is released
    ''' right after the single DrawString.
    ''' </summary>
    Private Sub Dibuja_Texto(ByVal Grafico As Graphics, ByVal TextoDib As String, ByVal Fuente As String, ByVal Alto As Single, ByVal Pincel As Brush, ByVal Punto As Point)
        Using F As New Font(Fuente, Alto, FontStyle.Bold)
            Grafico.DrawString(TextoDib, F, Pincel, Punto)
        End Using
    End Sub

    ''' <summary>
    ''' Contador is the caller's running count and is raised before use, so the first button lands
    ''' at index 1 and MBot slot 0 is left as it was. ReDim Preserve keeps earlier buttons, and IBot
    ''' gets the new index under the button's Nombre.
    ''' </summary>
    Private Sub Añade_Boton(ByRef Contador As Int16, ByRef NewBot As MiButton)
        Contador = Contador + 1
        ReDim Preserve MBot(Contador)
        IBot.Add(Contador, NewBot.Nombre)
        MBot(Contador) = NewBot
        AddHandler NewBot.Click, AddressOf Boton_Click
        AddHandler NewBot.Enter, AddressOf Boton_GotFocus

    End Sub

    ''' <summary>
    ''' Runs one step of two independent rotations, GEN into MIma(1)/INFOGEN and CRU into
    ''' MIma(2)/INFOCRU. ISEG* is a countdown and I* is the row index. When the countdown is 0 the
    ''' current row is shown, the countdown is set to its SEGUNDOS and the index advances. Otherwise
    ''' the countdown only drops by one, so a row with SEGUNDOS = 3 stays for 4 calls.
    ''' </summary>
    Private Sub Muestra_Publi_BalanzaPc_General()
        Empresa("QUALEBEX")
        Dim St As System.IO.MemoryStream
        Dim ImagenDeBytes() As Byte
        Dim DesPubli As String
        If GridDs(Gi("GEN")).Tables(0).Rows.Count <> 0 Then
            If Texto("ISEGGEN").Text = 0 Then
                If GridDs(Gi("GEN")).Tables(0).Rows(TextoText("IGEN"))("ISNART") = "S" Then
                    If Not GridDs(Gi("GEN")).Tables(0).Rows(TextoText("IGEN"))("IMAART") Is System.DBNull.Value Then
                        ImagenDeBytes = GridDs(Gi("GEN")).Tables(0).Rows(TextoText("IGEN"))("IMAART")
                        ' The stream is not closed, since an Image built by FromStream needs its
                        ' stream for as long as the image lives.
                        St = New System.IO.MemoryStream(ImagenDeBytes)
                        Dim ImagenAnterior As Image = MIma(1).Image
                        MIma(1).Image = System.Drawing.Image.FromStream(St)
                        ' The old image is disposed only after the new one is assigned, so the
                        ' picture box never holds a disposed image.
                        If ImagenAnterior IsNot Nothing Then ImagenAnterior.Dispose()
                    Else
                        MIma(1).Image = Nothing
                    End If
                Else
                    MIma(1).Image = Nothing
                End If
                DesPubli = GridDs(Gi("GEN")).Tables(0).Rows(TextoText("IGEN"))("DESART")
                DesPubli = DesPubli & vbNewLine & Cadena(GridDs(Gi("GEN")).Tables(0).Rows(TextoText("IGEN"))("DTECART"))
                DesPubli = DesPubli & vbNewLine & GridDs(Gi("GEN")).Tables(0).Rows(TextoText("IGEN"))("OFERTAS")
                Texto("INFOGEN").Text = DesPubli
                Texto("ISEGGEN").Text = GridDs(Gi("GEN")).Tables(0).Rows(TextoText("IGEN"))("SEGUNDOS")
                Texto("IGEN").Text = Texto("IGEN").Text + 1
                ' The index wraps to 0 after the last row, which restarts the rotation.
                If TextoText("IGEN") > GridDs(Gi("GEN")).Tables(0).Rows.Count - 1 Then
                    Texto("IGEN").Text = 0
                End If
            Else
                If Texto("ISEGGEN").Text > 0 Then
                    Texto("ISEGGEN").Text = Texto("ISEGGEN").Text - 1
                End If
            End If
        End If
        If GridDs(Gi("CRU")).Tables(0).Rows.Count <> 0 Then
            If Texto("ISEGCRU").Text = 0 Then
                If GridDs(Gi("CRU")).Tables(0).Rows(TextoText("ICRU"))("ISNART") = "S" Then
                    If GridDs(Gi("CRU")).Tables(0).Rows(TextoText("ICRU"))("IMAART") Is System.DBNull.Value Then
                        MIma(2).Image = Nothing
                    Else
                        ImagenDeBytes = GridDs(Gi("CRU")).Tables(0).Rows(TextoText("ICRU"))("IMAART")
                        St = New System.IO.MemoryStream(ImagenDeBytes)
                        Dim ImagenAnterior As Image = MIma(2).Image
                        MIma(2).Image = System.Drawing.Image.FromStream(St)
                        If ImagenAnterior IsNot Nothing Then ImagenAnterior.Dispose()
                    End If
                Else
                    MIma(2).Image = Nothing
                End If
                DesPubli = GridDs(Gi("CRU")).Tables(0).Rows(TextoText("ICRU"))("DESART")
                DesPubli = DesPubli & vbNewLine & Cadena(GridDs(Gi("CRU")).Tables(0).Rows(TextoText("ICRU"))("DTECART"))
                DesPubli = DesPubli & vbNewLine & GridDs(Gi("CRU")).Tables(0).Rows(TextoText("ICRU"))("OFERTAS")
                Texto("INFOCRU").Text = DesPubli
                Texto("ISEGCRU").Text = GridDs(Gi("CRU")).Tables(0).Rows(TextoText("ICRU"))("SEGUNDOS")
                Texto("ICRU").Text = Texto("ICRU").Text + 1
                If TextoText("ICRU") > GridDs(Gi("CRU")).Tables(0).Rows.Count - 1 Then
                    Texto("ICRU").Text = 0
                End If
            Else
                If Texto("ISEGCRU").Text > 0 Then
                    Texto("ISEGCRU").Text = Texto("ISEGCRU").Text - 1
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' EstaBloqueado stops re-entry while the prompt is showing. The loop asks again until
    ''' Procesa_Funcion returns a non-empty string, and that string becomes Glo_Usu.
    ''' </summary>
    Private Sub Pide_Empleado_Password()
        Dim StrAls As String
        If Not EstaBloqueado Then
            StrAls = ""
            Do While StrAls = ""
                EstaBloqueado = True
                StrAls = Procesa_Funcion("(FUN-PIDE-DATOS=U-USUPAS||)")
            Loop
            Glo_Usu = StrAls
            If Not Empresa("DALTATIA") Then
                Get_Par(True)
            End If
            ' Resets UltimoSegundoTecleado to now once a user is accepted, then clears the lock.
            UltimoSegundoTecleado = Date.Now
            EstaBloqueado = False

        End If
    End Sub

    ''' <summary>
    ''' Repeated calls for the same label do nothing until a different label has been animated. The
    ''' name is recorded before the AVISOMOV check, so this holds even when animation is switched
    ''' off.
    ''' </summary>
    Sub Animacion_Label(ByVal NombreLabel As String)
        If Ultimo_Label_Animado = NombreLabel Then
            Exit Sub
        End If
        Ultimo_Label_Animado = NombreLabel
        If Par("AVISOMOV") = "N" Then Exit Sub
        Dim i As Int16, j As Int16, k As Int16
        Dim x As MiLabel = Label(NombreLabel)
        Dim Mueve As Int16
        Dim LMueve As Int16
        If Existe_Texto(NombreLabel) Then
            ' A non-zero number in the first two characters of the field's column caption selects
            ' the larger setting, desp 40 with step 5, which gives 8 one-pixel moves. Otherwise
            ' the label makes 20 one-pixel moves.
            Mueve = Val(Mid(Campos.Columns(NombreLabel).Caption, 1, 2))
        Else
            Mueve = 0
        End If
        LMueve = 1
        Dim desp As Int16 : desp = 20
        Dim TBucle As Int16 : TBucle = 10000
        Dim TBucle1 As Int16 : TBucle1 = 1000
        ' A numeric AVISOMOV replaces the outer delay count, so each step spins TBucle1 * TBucle
        ' empty iterations, 1000 * 10000 by default.
        If IsNumeric(Par("AVISOMOV")) Then TBucle1 = Par("AVISOMOV")
        If Mueve <> 0 Then
            desp = 40
            LMueve = 5
        End If
        For i = 1 To desp Step LMueve
            x.Location = New Point(x.Location.X, x.Location.Y - 1)
            ' DoEvents lets the form repaint the new position before the delay spins.
            Application.DoEvents()
            For j = 1 To TBucle1
                For k = 1 To TBucle
                Next k
            Next j
        Next i
        ' The return loop makes the same number of moves as the rise, so the control ends where it
        ' started. Its delay is half as long.
        For i = 1 To desp Step LMueve
            x.Location = New Point(x.Location.X, x.Location.Y + 1)
            Application.DoEvents()
            For j = 1 To TBucle1
                For k = 1 To TBucle / 2
                Next k
            Next j
        Next i
    End Sub

    ''' <summary>
    ''' Works like Animacion_Label but for a text box. The caption is always read through x.Nombre,
    ''' with no Existe_Texto check, so the field is expected to have a column in Campos.
    ''' </summary>
    Sub Animacion_Texto(ByVal NombreTexto As String)
        If Ultimo_Texto_Animado = NombreTexto Then
            Exit Sub
        End If
        Ultimo_Texto_Animado = NombreTexto
        If Par("AVISOMOV") = "N" Then Exit Sub
        Dim i As Int16
        Dim j As Int16
        Dim k As Int16
        Dim x As MiTextbox = Texto(NombreTexto)
        Dim Mueve As Int16 = Val(Mid(Campos.Columns(x.Nombre).Caption, 1, 2))
        Dim LMueve As Int16 = 1
        Dim desp As Int16 = 20
        Dim TBucle As Int16 = 10000
        Dim TBucle1 As Int16 = 1000
        If IsNumeric(Par("AVISOMOV")) Then TBucle1 = Par("AVISOMOV")
        If Mueve <> 0 Then
            desp = 40
            LMueve = 5
        End If
        For i = 1 To desp Step LMueve
            x.Location = New Point(x.Location.X, x.Location.Y - 1)
            Application.DoEvents()
            For j = 1 To TBucle1
                For k = 1 To TBucle
                Next k
            Next j
        Next i
        For i = 1 To desp Step LMueve
            x.Location = New Point(x.Location.X, x.Location.Y + 1)
            Application.DoEvents()
            For j = 1 To TBucle1
                For k = 1 To TBucle / 2
                Next k
            Next j
        Next i
    End Sub

    ''' <summary>
    ''' Has no last-name guard, so the same button can bounce on every call. It always moves a fixed
    ''' 20 pixels up and back.
    ''' </summary>
    Public Sub Animacion_Boton(ByVal NombreBoton As String)
        If Par("AVISOMOV") = "N" Then Exit Sub
        Dim i As Int16
        Dim j As Int16
        Dim k As Int16
        Dim TBucle1 As Int16 : TBucle1 = 1000
        If IsNumeric(Par("AVISOMOV")) Then TBucle1 = Par("AVISOMOV")
        Dim x As MiButton = Boton(NombreBoton)
        For i = 1 To 20
            x.Location = New Point(x.Location.X, x.Location.Y - 1)
            Application.DoEvents()
            For j = 1 To TBucle1
                For k = 1 To 10000
                Next k
            Next j
        Next i
        For i = 1 To 20
            x.Location = New Point(x.Location.X, x.Location.Y + 1)

            Application.DoEvents()
            For j = 1 To TBucle1
                For k = 1 To 5000
                Next k

            Next j
        Next i
    End Sub


End Class
