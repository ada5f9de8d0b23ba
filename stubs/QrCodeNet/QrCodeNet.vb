' Stand-in for Gma.QrCodeNet (QrCodeImgControl), which no registry serves here.
' Only the types and members that src/ calls.
Namespace Global.Gma.QrCodeNet.Encoding.Windows.Forms
    Public Class QrCodeImgControl
        Inherits System.Windows.Forms.PictureBox
    End Class
End Namespace
