' Stand-in for Gma.QrCodeNet (its WinForms QrCodeImgControl), which no registry serves here. Only what
' src/ calls (Datos.Imagenes_Archivos.vb): a picture box whose Text is drawn as a QR code into its Image. The encoding is
' handed on to QRCoder, with the control's usual error-correction level M.
Imports QRCoder

Namespace Global.Gma.QrCodeNet.Encoding.Windows.Forms
    Public Class QrCodeImgControl
        Inherits System.Windows.Forms.PictureBox

        Private Const Pixeles_Por_Modulo As Integer = 4

        ''' <summary>Setting the text renders it as a QR code into Image (no text, no image).</summary>
        Public Overrides Property Text As String
            Get
                Return MyBase.Text
            End Get
            Set(value As String)
                MyBase.Text = value
                Dim Anterior As System.Drawing.Image = Image
                If String.IsNullOrEmpty(value) Then
                    Image = Nothing
                Else
                    Using Generador As New QRCodeGenerator(),
                          Datos As QRCodeData = Generador.CreateQrCode(value, QRCodeGenerator.ECCLevel.M),
                          Codigo As New QRCode(Datos)
                        Image = Codigo.GetGraphic(Pixeles_Por_Modulo)
                    End Using
                End If
                If Anterior IsNot Nothing Then Anterior.Dispose()
            End Set
        End Property
    End Class
End Namespace
