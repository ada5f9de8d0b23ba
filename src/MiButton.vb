''' <summary>
''' Extends the standard button with settable text properties that the control itself never reads.
''' Only VisSN and Amed have explicit backing, storing a Boolean as text and converting it back on
''' each read.
''' </summary>
Public Class MiButton
    Inherits Windows.Forms.Button
    Public Property Nombre As String

    Public Property Caption As String
    Public Property Def As String
    Public Property Act As String
    Public Property Pas As String
    Public Property Acc As String
    Public Property OtrasAcc As String
    Public Property Cam As String
    Public Property Ac1 As String
    Public Property Enl As String
    Private VVisSN As String
    Public Property VisSN As Boolean
        Get
            Return VVisSN
        End Get
        Set(value As Boolean)
            VVisSN = value
        End Set
    End Property


    Public Property Ord As String
    Public Property Col As String
    Public Property Cof As String
    Public Property Fno As String
    Public Property Fti As String
    Public Property Fta As String
    ''' <summary>
    ''' Starts as "False", so Amed reads False until it is set.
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
    ''' Int16 limits the stored order to -32768 through 32767.
    ''' </summary>
    Public Property TabOrd As Int16
    Public Property Datos As String
End Class
