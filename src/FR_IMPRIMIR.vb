' Holds the state of a form: flags, strings, a grid with its own table, a dataset with a current
' row and index, a zoom value and two stored screen coordinates.
Partial Public Class FR_IMPRIMIR
    Private Primera_Carga As Boolean
    Private Permite_CambiarTab As Boolean
    Private Ordenacion_Ok As Boolean
    Private Condiciones_Glo As String
    Private Condiciones_Glo_Sql As String
    Private Condiciones As String
    Private Patron As String
    Private Listados_Sueltos As String
    Private Pantalla As String
    Private Formulas_Llamada As String
    Private Formulas As String
    Private Ordenacion As String
    Private Cond_Adic As String
    Private Copias_Llamada As String
    Private View_Change_Loc As String
    Private Listado_Origen As String
    ''' <summary>
    ''' Created with the form, before the constructor body calls InitializeComponent.
    ''' </summary>
    Private Listados As DataGrid = New DataGrid()
    Private ListadosTabla As DataTable = New DataTable()
    ''' <summary>
    ''' Starts at 110 on each new instance.
    ''' </summary>
    Private Zoom As Integer = 110
    Private Condicion_Documento_Vista_Previa As String
    Private Docs As DataSet
    Private Doc As DataRow
    Private iDoc As Integer
    Private PantaOriginalX As Integer
    Private PantaOriginalY As Integer

    ''' <summary>
    ''' Field initializers have already run when InitializeComponent sets up the designer controls.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub
End Class
