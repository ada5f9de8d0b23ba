' Stand-in for SelectPdf (opening a PDF, stamping an image on a page, signing it with a certificate),
' which no registry serves here. Only the types and members that src/ calls (Version11_Varios.vb Firmar,
' Firmar_PDF). The work is handed on to PDFsharp: the image is drawn on the page, and a signature element
' makes Save sign the document (PDFsharp's digital signature handler, with the certificate's key, SHA-256)
' with its visible mark on the element's rectangle. Page coordinates are points from the top-left corner.
Imports System.Collections.Generic
Imports System.IO
Imports System.Security.Cryptography.X509Certificates
Imports PdfSharp.Drawing
Imports PdfSharp.Fonts
Imports PdfSharp.Pdf.IO
Imports PdfSharp.Pdf.Signatures

Namespace Global.SelectPdf

    Public Class PdfDocument
        Private ReadOnly Documento As PdfSharp.Pdf.PdfDocument
        Friend Firma As PdfDigitalSignatureElement
        Friend Pagina_Firma As Integer

        ''' <summary>Opens an existing PDF to change it.</summary>
        Public Sub New(ByVal fileName As String)
            Documento = PdfReader.Open(fileName, PdfDocumentOpenMode.Modify)
            Pages = New PdfPageCollection(Me, Documento)
        End Sub

        Public ReadOnly Property Pages As PdfPageCollection

        ''' <summary>Saves the document, signed when a signature element was added to one of its pages.</summary>
        Public Sub Save(ByVal fileName As String)
            If Firma IsNot Nothing Then
                Fuentes.Prepara()
                Dim R As System.Drawing.RectangleF = Firma.Rectangulo
                ' PDFsharp places the signature mark in PDF space, which counts up from the bottom.
                Dim Alto As Double = Documento.Pages(Pagina_Firma).Height.Point
                Dim Opciones As New DigitalSignatureOptions With {
                    .Reason = Firma.Reason,
                    .ContactInfo = Firma.ContactInfo,
                    .Location = Firma.Location,
                    .PageIndex = Pagina_Firma,
                    .Rectangle = New XRect(R.X, Alto - R.Y - R.Height, R.Width, R.Height)}
                DigitalSignatureHandler.ForDocument(Documento, New PdfSharpDefaultSigner(Firma.Certificado.Certificado, PdfMessageDigestType.SHA256), Opciones)
            End If
            Documento.Save(fileName)
        End Sub

        Public Sub Close()
            Documento.Dispose()
        End Sub
    End Class

    Public Class PdfPageCollection
        Private ReadOnly Dueño As PdfDocument
        Private ReadOnly Documento As PdfSharp.Pdf.PdfDocument

        Friend Sub New(ByVal Dueño As PdfDocument, ByVal Documento As PdfSharp.Pdf.PdfDocument)
            Me.Dueño = Dueño
            Me.Documento = Documento
        End Sub

        Default Public ReadOnly Property Item(ByVal index As Integer) As PdfPage
            Get
                Return New PdfPage(Dueño, Documento.Pages(index), index)
            End Get
        End Property
    End Class

    Public Class PdfPage
        Private ReadOnly Dueño As PdfDocument
        Private ReadOnly Pagina As PdfSharp.Pdf.PdfPage
        Private ReadOnly Indice As Integer

        Friend Sub New(ByVal Dueño As PdfDocument, ByVal Pagina As PdfSharp.Pdf.PdfPage, ByVal Indice As Integer)
            Me.Dueño = Dueño
            Me.Pagina = Pagina
            Me.Indice = Indice
        End Sub

        ''' <summary>Draws an image element on the page, or marks the page for a signature element.</summary>
        Public Function Add(ByVal element As PdfPageElement) As PdfRenderingResult
            If TypeOf element Is PdfImageElement Then
                Dim Imagen As PdfImageElement = CType(element, PdfImageElement)
                Using G As XGraphics = XGraphics.FromPdfPage(Pagina, XGraphicsPdfPageOptions.Append),
                      Dibujo As XImage = XImage.FromFile(Imagen.Fichero)
                    G.DrawImage(Dibujo, Imagen.Rectangulo.X, Imagen.Rectangulo.Y, Imagen.Rectangulo.Width, Imagen.Rectangulo.Height)
                End Using
            ElseIf TypeOf element Is PdfDigitalSignatureElement Then
                Dueño.Firma = CType(element, PdfDigitalSignatureElement)
                Dueño.Pagina_Firma = Indice
            End If
            Return New PdfRenderingResult(element.Rectangulo)
        End Function
    End Class

    Public MustInherit Class PdfPageElement
        Friend Rectangulo As System.Drawing.RectangleF
    End Class

    Public Class PdfImageElement
        Inherits PdfPageElement
        Friend ReadOnly Fichero As String
        Public Sub New(ByVal x As Single, ByVal y As Single, ByVal w As Single, ByVal h As Single, ByVal imagePath As String)
            Rectangulo = New System.Drawing.RectangleF(x, y, w, h)
            Fichero = imagePath
        End Sub
    End Class

    Public Class PdfMargins
    End Class

    Public Class PdfCustomPageSize
    End Class

    Public Class PdfRenderingResult
        Public ReadOnly Property PdfPageLastRectangle As System.Drawing.RectangleF
        Friend Sub New(ByVal Rectangulo As System.Drawing.RectangleF)
            PdfPageLastRectangle = Rectangulo
        End Sub
    End Class

    Public Class PdfDigitalCertificatesStore
        ''' <summary>The certificates of a .pfx/.p12 file, opened with its password.</summary>
        Public Shared Function GetCertificates(ByVal path As String, ByVal password As String) As PdfDigitalCertificatesCollection
            Dim Certificados As New X509Certificate2Collection()
            Certificados.Import(path, password, X509KeyStorageFlags.Exportable Or X509KeyStorageFlags.PersistKeySet)
            Dim Coleccion As New PdfDigitalCertificatesCollection()
            For Each C As X509Certificate2 In Certificados
                Coleccion.Lista.Add(New PdfDigitalCertificate(C))
            Next
            Return Coleccion
        End Function
    End Class

    Public Class PdfDigitalCertificatesCollection
        Friend ReadOnly Lista As New List(Of PdfDigitalCertificate)
        Default Public ReadOnly Property Item(ByVal index As Integer) As PdfDigitalCertificate
            Get
                Return Lista(index)
            End Get
        End Property
    End Class

    Public Class PdfDigitalCertificate
        Friend ReadOnly Certificado As X509Certificate2
        Friend Sub New(ByVal Certificado As X509Certificate2)
            Me.Certificado = Certificado
        End Sub
    End Class

    Public Class PdfDigitalSignatureElement
        Inherits PdfPageElement
        Friend ReadOnly Certificado As PdfDigitalCertificate
        Public Sub New(ByVal bounds As System.Drawing.RectangleF, ByVal certificate As PdfDigitalCertificate)
            Rectangulo = bounds
            Certificado = certificate
        End Sub
        Public Property Reason As String
        Public Property ContactInfo As String
        Public Property Location As String
    End Class

    ''' <summary>
    ''' The font PDFsharp writes the signature's visible text with: a TrueType font of this machine (DejaVu
    ''' Sans on Debian, Arial on Windows, any other when those are missing).
    ''' </summary>
    Friend Class Fuentes
        Implements IFontResolver

        Private Shared Datos As Byte()

        Friend Shared Sub Prepara()
            If GlobalFontSettings.FontResolver Is Nothing Then GlobalFontSettings.FontResolver = New Fuentes()
        End Sub

        Public Function ResolveTypeface(ByVal familyName As String, ByVal isBold As Boolean, ByVal isItalic As Boolean) As FontResolverInfo Implements IFontResolver.ResolveTypeface
            Return New FontResolverInfo("Firma")
        End Function

        Public Function GetFont(ByVal faceName As String) As Byte() Implements IFontResolver.GetFont
            If Datos Is Nothing Then
                Dim Candidatos As New List(Of String) From {
                    "/usr/share/fonts/truetype/dejavu/DejaVuSans.ttf",
                    Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Fonts), "arial.ttf")}
                If Directory.Exists("/usr/share/fonts") Then Candidatos.AddRange(Directory.GetFiles("/usr/share/fonts", "*.ttf", SearchOption.AllDirectories))
                Dim Fichero As String = Candidatos.Find(Function(F) File.Exists(F))
                If Fichero Is Nothing Then Throw New FileNotFoundException("No TrueType font on this machine")
                Datos = File.ReadAllBytes(Fichero)
            End If
            Return Datos
        End Function
    End Class

End Namespace
