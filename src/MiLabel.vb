''' <summary>
''' Extends the standard label with stored text properties. VisSN and Amed keep their Boolean values
''' as strings and convert them on each read and write.
''' </summary>
Public Class MiLabel
    Inherits Windows.Forms.Label

    Public Property Nombre As String

    Public Property Caption As String
    Private VVisSN As String
    Public Property VisSN As Boolean
        Get
            Return VVisSN
        End Get
        Set(value As Boolean)
            VVisSN = value
        End Set
    End Property

    Public Property Col As String
    Public Property Cof As String
    Public Property Fno As String
    Public Property Fti As String
    Public Property Fta As String
    ''' <summary>
    ''' The initial "False" makes Amed read False before any assignment.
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
End Class
