Imports System.Drawing.Imaging
Public Class TopazForm
    Inherits System.Windows.Forms.Form
    Dim Fondo As Bitmap
    Dim Fichero_Firma As String
    Dim BorPosX As Integer
    Dim BorPosY As Integer
    Dim BorTamX As Integer
    Dim BorTamY As Integer
    Dim OKPosX As Integer
    Dim OKPosY As Integer
    Dim OKTamX As Integer
    Dim OKTamY As Integer
    Dim FirPosX As Integer
    Dim FirPosY As Integer
    Dim FirTamX As Integer
    Dim FirTamY As Integer
    ''' <summary>
    ''' Sets up the pad: blank LCD, touch zones for clear and OK, and a signature area. If the
    ''' background bitmap is missing it returns early, before any hot spots or the signature window
    ''' are set.
    ''' </summary>
    Private Sub Iniciar()
        Dim ValoresP() As String
        SigPlusNET1.SetTabletState(1)
        SigPlusNET1.SetLCDCaptureMode(2)
        SigPlusNET1.LCDSetWindow(0, 0, 1, 1)
        SigPlusNET1.SetSigWindow(1, 0, 0, 1, 1)
        SigPlusNET1.LCDRefresh(0, 0, 0, 240, 128)
        SigPlusNET1.SetTranslateBitmapEnable(False)
        SigPlusNET1.ClearTablet()
        If Empresa("MELLENIA") Then
            ' The second argument of Existe_fic is True here and False elsewhere.
            If Not Existe_fic(WsofysPath & "\" & "Firma1.bmp", True) Then
                Exit Sub
            End If
            Fondo = New Bitmap(IO.Path.Combine(WsofysPath, "Firma1.bmp"))
        Else
            If Not Existe_fic(WsofysPath & "\" & "Firma.bmp", True) Then
                Exit Sub
            End If
            Fondo = New Bitmap(IO.Path.Combine(WsofysPath, "Firma.bmp"))
        End If

        SigPlusNET1.LCDSendGraphic(1, 2, 0, 0, Fondo)

        ' Cuando se estaba en Sigma, La resolucion de pantalla era 800x600 y clicaban en el corner superior derecho de la pantalla para estas
        ' y seleccionaban con el stylus. Además, llevaban el protector de caída del stylus a la derecha. Ahora, con Oficce, la resolución es más
        ' pequeña, 1024x768, y, o no toca, o toca en la zona de Ok.
        ' Ambas limitaciones lastran su uso. Para la primera, se pone el ratón justo sobre la zona de borrar y se hace click izq.
        ' Para superarlas, a mayores, la zona de borrar y OK se han colocado centradas en el eje horizontal, y van cambiando su colocación
        ' para evitar el efecto de click/toque permanente. Se cambian desde FIRMA.INI.

        ' OJO: En la toma de firma hemos quitado la escritura de esos botones.
        SigPlusNET1.KeyPadClearHotSpotList()
        ' The defaults on the 240x128 LCD put Clear at x 20 to 55 and OK at x 100 to 130, both at
        ' y 25 to 41.
        BorPosX = 20 : BorPosY = 25 : BorTamX = 35 : BorTamY = 16
        If Not Nada(Par("FIRMABOR"), False) Then
            ValoresP = Get_Campos_Coma(Par("FIRMABOR"))
            ' Fields 1 to 4 are read and field 0 is skipped, so the parameter needs at least five
            ' comma-separated fields. The strings are converted implicitly, so a non-numeric field
            ' throws.
            BorPosX = ValoresP(1) : BorPosY = ValoresP(2) : BorTamX = ValoresP(3) : BorTamY = ValoresP(4)
        End If
        OKPosX = 100 : OKPosY = 25 : OKTamX = 30 : OKTamY = 16
        If Not Nada(Par("FIRMAOK"), False) Then
            ValoresP = Get_Campos_Coma(Par("FIRMAOK"))
            OKPosX = ValoresP(1) : OKPosY = ValoresP(2) : OKTamX = ValoresP(3) : OKTamY = ValoresP(4)
        End If
        ' The default signature area covers x 1 to 236 and y 45 to 125, below both buttons, so
        ' signing strokes never land in a touch zone.
        FirPosX = 1 : FirPosY = 45 : FirTamX = 235 : FirTamY = 80
        If Not Nada(Par("FIRMAFIR"), False) Then
            ValoresP = Get_Campos_Coma(Par("FIRMAFIR"))
            FirPosX = ValoresP(1) : FirPosY = ValoresP(2) : FirTamX = ValoresP(3) : FirTamY = ValoresP(4)
        End If

        ' The ids 5 and 6 must match the KeyPadQueryHotSpot calls in PenUp.
        SigPlusNET1.KeyPadAddHotSpot(5, Par("FIRMASPOT"), BorPosX, BorPosY, BorTamX, BorTamY)
        SigPlusNET1.KeyPadAddHotSpot(6, Par("FIRMASPOT"), OKPosX, OKPosY, OKTamX, OKTamY)
        SigPlusNET1.LCDRefresh(2, 0, 0, 240, 128)
        SigPlusNET1.LCDSetWindow(FirPosX, FirPosY, FirTamX, FirTamY)
        SigPlusNET1.SetSigWindow(1, FirPosX, FirPosY, FirTamX, FirTamY)
    End Sub

    Private Sub TopazForm_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' clear the screen by making the LCD blank and returning to scrolling mode
        SigPlusNET1.SetTabletState(1)
        SigPlusNET1.LCDRefresh(0, 0, 0, 240, 128)
        SigPlusNET1.LCDSetWindow(0, 0, 240, 128)
        SigPlusNET1.SetSigWindow(1, 0, 0, 240, 128)
        ' clear the hot spot list 
        SigPlusNET1.KeyPadClearHotSpotList()
        ' The file is already on disk when OK saved it, so GrabaFirma runs here only when the
        ' window was closed some other way, and only with a signature on the pad.
        SigPlusNET1.SetLCDCaptureMode(1)
        SigPlusNET1.SetTabletState(0)
        If Not Existe_fic(Fichero_Firma, False) And SigPlusNET1.NumberOfTabletPoints() > 0 Then
            GrabaFirma()
        End If
        ' This check runs again because the save above is skipped with nothing signed, and
        ' GrabaFirma skips it when the path is empty.
        If Not Existe_fic(Fichero_Firma, False) Then
            MsgBox("AVISO: Firma no capturada")
        End If
    End Sub

    ''' <summary>
    ''' The caller owns the returned bitmap. The first 1x1 bitmap exists only to measure the text.
    ''' </summary>
    Public Function Text_To_Bitmap(ByVal Texto As String) As System.Drawing.Bitmap
        ' Crea un control bitmap temporal
        Dim bmp As New Bitmap(1, 1)
        ' Crea una fuente para definir el tamaño del bitmap
        Dim tmpFuente As New Font("Arial", 25, FontStyle.Regular, GraphicsUnit.Pixel)
        ' Crea un control graphics temporal
        Dim tmpGraphics As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(bmp)
        ' Define el ancho del bitmap
        Dim ancho As Integer = tmpGraphics.MeasureString(Texto, tmpFuente).Width
        ' Define el alto del bitmap
        Dim alto As Integer = tmpGraphics.MeasureString(Texto, tmpFuente).Height
        ' Redimensiona el bitmap
        bmp = New Bitmap(bmp, New Size(ancho, alto))
        ' Crea un control graphics para cargar el bitmap
        tmpGraphics = Graphics.FromImage(bmp)
        ' Limpia el contenido del bitmap con fondo blanco
        tmpGraphics.Clear(Color.White)
        ' Suaviza el gráfico
        tmpGraphics.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
        ' Be sure to use System.Drawing.Text.TextRenderingHint.AntiAlias for the best results
        tmpGraphics.TextRenderingHint = Drawing.Text.TextRenderingHint.AntiAlias
        tmpGraphics.DrawString(Texto, tmpFuente, New SolidBrush(Color.FromArgb(255, 0, 0)), 0, 0)
        tmpGraphics.Flush()
        tmpGraphics.Dispose()

        ' Retorna el resultado.
        Return bmp

    End Function

    Private Sub SigPlusNET1_PenUp(sender As System.Object, e As System.EventArgs) Handles SigPlusNET1.PenUp
        Dim fuente As Font
        Dim LCDSign As Integer

        ' siguiente línea intenta ver si se han pulsado las zonas de Borrar o de OK
        LCDSign = SigPlusNET1.KeyPadQueryHotSpot(5)
        ' mirar si le han dado en el botón BORRAR
        If LCDSign > 0 Then
            'borra el dibujo del área de firma
            SigPlusNET1.ClearSigWindow(1)
            ' limpia el lápiz
            SigPlusNET1.ClearTablet()
            ' Sleep blocks the UI thread, holding the pressed zone's refresh for 200 ms before the
            ' full background is redrawn.
            SigPlusNET1.LCDRefresh(1, BorPosX, BorPosY, BorTamX, BorTamY)
            System.Threading.Thread.Sleep(200)
            SigPlusNET1.LCDRefresh(2, 0, 0, 240, 128)
        End If

        ' siguiente línea intenta ver si se ha pulsado la zona de OK
        LCDSign = SigPlusNET1.KeyPadQueryHotSpot(6)
        ' mirar si le han dado en el botón OK
        If LCDSign > 0 Then
            SigPlusNET1.ClearSigWindow(1)
            SigPlusNET1.LCDRefresh(1, OKPosX, OKPosY, OKTamX, OKTamY)
            System.Threading.Thread.Sleep(200)
            ' limpia el LCD
            SigPlusNET1.LCDRefresh(0, 0, 0, 240, 128)
            ' va a ver si se ha pulsado el OK sin que este registrada ninguna firma, en cuyo caso no recoge el valor y continua
            If SigPlusNET1.NumberOfTabletPoints() > 0 Then
                GrabaFirma()
                Close()
            Else
                ' avisa de que antes debe escribir
                fuente = New Font("Arial", 16, FontStyle.Regular)
                SigPlusNET1.LCDWriteString(0, 2, 55, 38, fuente, "Por favor")
                SigPlusNET1.LCDWriteString(0, 2, 30, 63, fuente, "Firme antes de OK...")
                ' Sleep blocks the UI thread for 2.5 s while the prompt is shown. The capture mode
                ' is then restored for a new attempt.
                System.Threading.Thread.Sleep(2500)
                SigPlusNET1.ClearTablet()
                ' refresca la pantalla preparada para firmar
                SigPlusNET1.LCDRefresh(2, 0, 0, 240, 128)
                SigPlusNET1.SetLCDCaptureMode(2)
            End If
        End If
        SigPlusNET1.ClearSigWindow(1)
    End Sub

    Private Sub GrabaFirma()
        Dim Formato As Short
        Dim Destino As String

        ' pasa algunos parámetros útiles
        SigPlusNET1.SetImageXSize(450)
        SigPlusNET1.SetImageYSize(150)
        SigPlusNET1.SetJustifyMode(5)
        SigPlusNET1.SetImagePenWidth(5)

        ' Formato is fixed at 2, so only the JPEG branch runs.
        Formato = 2
        Destino = Fichero_Firma
        If Destino <> "" Then
            Select Case Formato

                Case 1  ' BMP
                    SigPlusNET1.SetImageFileFormat(0)
                    SigPlusNET1.GetSigImage().Save(Destino, System.Drawing.Imaging.ImageFormat.Bmp)
                Case 2  ' JPG
                    SigPlusNET1.SetImageFileFormat(4)
                    SigPlusNET1.GetSigImage().Save(Destino, System.Drawing.Imaging.ImageFormat.Jpeg)
                Case 3  ' TIF
                    SigPlusNET1.SetImageFileFormat(6)
                    SigPlusNET1.GetSigImage().Save(Destino, System.Drawing.Imaging.ImageFormat.Tiff)
            End Select
        End If
        ' Resets the justify mode so that later image requests are not justified.
        SigPlusNET1.SetJustifyMode(0)
    End Sub

    Private Sub TopazForm_Load(sender As System.Object, e As System.EventArgs) Handles Me.Load
        ' Unido para este sistema: la imagen se lee y se escribe con System.Drawing, que toma la
        ' ruta tal cual ("\" no separa en Linux).
        Fichero_Firma = IO.Path.Combine(WsofysPath, "FIRMA.JPG")
        ' Deletes any earlier file so the existence checks in FormClosing reflect only this
        ' session. A missing file raises no error here.
        On Error Resume Next
        Kill(Fichero_Firma)
        On Error GoTo 0
        ' Fichero_Firma must be set before Iniciar and before any save.
        Iniciar()
    End Sub
End Class
