''' <summary>
''' Extends the standard text box with many stored properties that the control never reads itself,
''' so typing, validation and formatting are unchanged by them. Unlike the button and label, VisSN
''' here is a plain Boolean, with a separate text form in VisSNX.
''' </summary>
Public Class MiTextbox
    Inherits Windows.Forms.TextBox
    Public Property Nombre As String

    Public Property Caption As String
    Public Property VisSN As Boolean
    Public Property VisSNX As String
    Public Property CambiadoEnable As Boolean
    Public Property Rep As String
    Public Property Ant As String
    Public Property Sig As String
    Public Property Col As String
    Public Property Cle As String
    Public Property Cof As String
    Public Property Cld As String
    Public Property Cfd As String
    Public Property Cua As String
    Public Property Lis As String
    Public Property Cal As String
    Public Property Def As String
    Public Property Acm As String
    Public Property Ace As String
    Public Property Act As String
    Public Property Aca As String
    Public Property Wi1 As String
    Public Property Wi2 As String
    Public Property En1 As String
    Public Property En2 As String
    Public Property En3 As String
    Public Property En4 As String
    Public Property Opt As String
    Public Property Txt As String
    Public Property Mav As String
    Public Property Miv As String
    Public Property Formato As String
    Public Property Tip As String
    ''' <summary>
    ''' Int16 limits Max to 32767, and a larger number cannot be assigned.
    ''' </summary>
    Public Property Max As Int16
    Public Property Acd As String
    Public Property Bus As String
    Public Property Con As String
    Public Property Cierto As Boolean
    Public Property LastValue As String
    Public Property Ord As String
    Public Property Fno As String
    Public Property Fti As String
    Public Property Fta As String
    ''' <summary>
    ''' Amed is kept as text starting at "False" and converted to Boolean on read, so it reads False
    ''' until set.
    ''' </summary>
    Private VAmed As String = "False"
    Public Property Amed As Boolean
        Get
            Return VAmed
        End Get
        Set(value As Boolean)
            VAmed = value
        End Set
    End Property
    ''' <summary>
    ''' Setting TabOrd alone leaves the base TabIndex unchanged.
    ''' </summary>
    Public Property TabOrd As Int16
End Class
