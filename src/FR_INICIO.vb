Imports Braletro.Datos.Datos
Imports System.Data.SqlClient

Partial Public Class FR_INICIO
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Short holds at most 32767; larger values overflow.
    ''' </summary>
    Dim MarX As Short
    Dim MarY As Short

    Dim Inicial As String 'Cadena a tratar
    Dim Primera_Carga As Boolean
    Dim No_Enter As Boolean 'Para cancelar el enter cuando me lo indica la API del panto de Venta
    Dim Favoritos() As String 'Imagenes especiales
    Dim i As Integer
    Dim Conexión_erronea As Boolean 'Si el proceso de comprobar conexión da error

    Dim Iniciando As Boolean 'Para que no dispare el evento de Enter al iniciar el formulario

    ''' <summary>
    ''' Assigning a new control to a WithEvents field moves its Handles-bound events to that
    ''' control.
    ''' </summary>
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents LblUSU As System.Windows.Forms.Label
    Friend WithEvents LblPAS As System.Windows.Forms.Label
    Friend WithEvents USUARIO As System.Windows.Forms.TextBox
    Friend WithEvents PASSWORD As System.Windows.Forms.TextBox
    Friend WithEvents Nueva As System.Windows.Forms.Button
    Friend WithEvents Buscar_Empresa As System.Windows.Forms.Button
    Friend WithEvents Abriendo As System.Windows.Forms.Label

    Friend WithEvents CreaConn As System.Windows.Forms.Button
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents DIG7 As System.Windows.Forms.Button
    ''' <summary>
    ''' Not declared WithEvents, so its events cannot use Handles clauses and need AddHandler.
    ''' </summary>
    Dim Boton1 As MiButton
    Friend WithEvents DIG8 As System.Windows.Forms.Button
    Friend WithEvents DIG9 As System.Windows.Forms.Button
    Friend WithEvents DIG6 As System.Windows.Forms.Button
    Friend WithEvents DIG5 As System.Windows.Forms.Button
    Friend WithEvents DIG4 As System.Windows.Forms.Button
    Friend WithEvents DIG3 As System.Windows.Forms.Button
    Friend WithEvents DIG2 As System.Windows.Forms.Button
    Friend WithEvents DIG1 As System.Windows.Forms.Button
    Friend WithEvents DIG0 As System.Windows.Forms.Button
    Friend WithEvents BORDIG As System.Windows.Forms.Button

    'Teclado Alfnumérico incluido desde el 27-04-2013 para Empresarial VBox
    '--------------------------
    Private Ultimo_Texto As String
    Private PantaOriginalX As Integer
    Private PantaOriginalY As Integer

    Friend WithEvents VerPassword As System.Windows.Forms.CheckBox
    Friend WithEvents AZAbajo As System.Windows.Forms.Button
    Friend WithEvents AZArriba As System.Windows.Forms.Button
    Friend WithEvents AZDerecha As System.Windows.Forms.Button
    Friend WithEvents AZIzquierda As System.Windows.Forms.Button
    Friend WithEvents Izquierda As System.Windows.Forms.Button
    Friend WithEvents AZBorra As System.Windows.Forms.Button
    Friend WithEvents Button1 As System.Windows.Forms.Button
    '---------------------------------------------------------------------------------------------


#Region " Código generado por el Diseñador de Windows Forms "

    ''' <summary>
    ''' InitializeComponent must run before any control is used; until then every WithEvents field
    ''' here is Nothing.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'El Diseñador de Windows Forms requiere esta llamada.
        InitializeComponent()
    End Sub

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador de Windows Forms requiere el siguiente procedimiento
    'Puede modificarse utilizando el Diseñador de Windows Forms. 
    'No lo modifique con el editor de código.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Managed objects are released only when disposing is True; from a finalizer they must not
        ' be touched.
        If disposing Then
            ' The container is Nothing when the designer added no components that need one.
            If Not (components Is Nothing) Then
                components.Dispose()
            End If

        End If
        ' The base form is disposed in both cases, so this call stays outside the If.
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents BuscaEmpresa As System.Windows.Forms.OpenFileDialog
    Friend WithEvents Iconos As System.Windows.Forms.ImageList

#End Region

End Class
