' Stand-in for SelectPdf (PDF signing), which no registry serves here.
' Only the types and members that src/ calls.
Namespace Global.SelectPdf
    Public Class PdfDocument
        Public Sub New(fileName As String)
        End Sub
        Public ReadOnly Property Pages As PdfPageCollection
        Public Sub Save(fileName As String)
        End Sub
        Public Sub Close()
        End Sub
    End Class
    Public Class PdfPageCollection
        Default Public ReadOnly Property Item(index As Integer) As PdfPage
            Get
                Return Nothing
            End Get
        End Property
    End Class
    Public Class PdfPage
        Public Function Add(element As PdfPageElement) As PdfRenderingResult
            Return Nothing
        End Function
    End Class
    Public MustInherit Class PdfPageElement
    End Class
    Public Class PdfImageElement
        Inherits PdfPageElement
        Public Sub New(x As Single, y As Single, w As Single, h As Single, imagePath As String)
        End Sub
    End Class
    Public Class PdfMargins
    End Class
    Public Class PdfCustomPageSize
    End Class
    Public Class PdfRenderingResult
        Public ReadOnly Property PdfPageLastRectangle As System.Drawing.RectangleF
    End Class
    Public Class PdfDigitalCertificatesStore
        Public Shared Function GetCertificates(path As String, password As String) As PdfDigitalCertificatesCollection
            Return Nothing
        End Function
    End Class
    Public Class PdfDigitalCertificatesCollection
        Default Public ReadOnly Property Item(index As Integer) As PdfDigitalCertificate
            Get
                Return Nothing
            End Get
        End Property
    End Class
    Public Class PdfDigitalCertificate
    End Class
    Public Class PdfDigitalSignatureElement
        Inherits PdfPageElement
        Public Sub New(bounds As System.Drawing.RectangleF, certificate As PdfDigitalCertificate)
        End Sub
        Public Property Reason As String
        Public Property ContactInfo As String
        Public Property Location As String
    End Class
End Namespace
