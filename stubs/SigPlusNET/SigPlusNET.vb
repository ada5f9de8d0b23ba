' Stand-in for Topaz SigPlusNET, the signature pad control, which no registry serves here.
' Only the types and members that src/ calls.
Namespace Global.Topaz
    Public Class SigPlusNET
        Inherits System.Windows.Forms.Control
        Public Event PenUp As System.EventHandler
        Public Sub ClearSigWindow(a As Integer)
        End Sub
        Public Sub ClearTablet()
        End Sub
        Public Function GetSigImage() As System.Drawing.Bitmap
            Return Nothing
        End Function
        Public Function KeyPadAddHotSpot(key As Integer, coord As Integer, x As Integer, y As Integer, w As Integer, h As Integer) As Boolean
            Return False
        End Function
        Public Sub KeyPadClearHotSpotList()
        End Sub
        Public Function KeyPadQueryHotSpot(key As Integer) As Integer
            Return 0
        End Function
        Public Function LCDRefresh(mode As Integer, x As Integer, y As Integer, w As Integer, h As Integer) As Boolean
            Return False
        End Function
        Public Function LCDSendGraphic(dest As Integer, mode As Integer, x As Integer, y As Integer, img As System.Drawing.Image) As Boolean
            Return False
        End Function
        Public Sub LCDSetWindow(x As Integer, y As Integer, w As Integer, h As Integer)
        End Sub
        Public Sub LCDWriteString(dest As Integer, mode As Integer, x As Integer, y As Integer, f As System.Drawing.Font, s As String)
        End Sub
        Public Function NumberOfTabletPoints() As Integer
            Return 0
        End Function
        Public Sub SetImageFileFormat(f As Integer)
        End Sub
        Public Sub SetImagePenWidth(w As Integer)
        End Sub
        Public Sub SetImageXSize(x As Integer)
        End Sub
        Public Sub SetImageYSize(y As Integer)
        End Sub
        Public Sub SetJustifyMode(m As Integer)
        End Sub
        Public Sub SetLCDCaptureMode(m As Integer)
        End Sub
        Public Sub SetSigWindow(c As Integer, x As Integer, y As Integer, w As Integer, h As Integer)
        End Sub
        Public Sub SetTabletState(s As Integer)
        End Sub
        Public Sub SetTranslateBitmapEnable(b As Boolean)
        End Sub
    End Class
End Namespace
Namespace Global.SigPlusNET
    Public Class SigPlusNET
    End Class
End Namespace
