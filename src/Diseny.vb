' Declares a Windows Forms form with its component cleanup, WithEvents fields for buttons, text
' boxes, a label and tab pages, and private state fields; the constructor builds the controls.
Imports System.Math

Partial Public Class Diseny
    Inherits System.Windows.Forms.Form

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Components are disposed only on explicit disposal, not during finalization, and the
        ' Nothing check covers a form that never created a container.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        ' The base call runs in every case so the form's own resources are released.
        MyBase.Dispose(disposing)
    End Sub

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    Friend WithEvents Graba As Button
    Friend WithEvents MenosX As Button
    Friend WithEvents MasX As Button
    Friend WithEvents MasY As Button
    Friend WithEvents MenosY As Button
    Friend WithEvents Paso As TextBox
    Friend WithEvents VisualizaTodo As Button
    Friend WithEvents HabilitaTodo As Button
    Friend WithEvents VisNormal As Button
    Friend WithEvents PanCon As Label
    Friend WithEvents TabControl1 As TabControl
    Friend WithEvents TabPage1 As TabPage
    Friend WithEvents TabPage2 As TabPage
    Friend WithEvents TabPage3 As TabPage
    Friend WithEvents LblTexto As TextBox
    Friend WithEvents Label3 As Label
    Friend WithEvents BotTexto As TextBox

    ''' <summary>
    ''' Upper bound 0 gives one slot, index 0, holding Nothing at start.
    ''' </summary>
    Dim Objetos(0) As Sobjeto
    Dim Activando As Boolean
    Const Max_Grabar As Short = 20     'Máximo número de objetos a grabar
    Dim Pend_Grabar As Integer
    Dim Form As Short
    Dim Pantalla As String
    Dim TipoControl As String
    Dim LblControl As String
    Dim TxtControl As String
    Dim BotControl As String
    Dim NombreControl As String
    Dim CopiaPosX As String
    Dim CopiaTamX As String

    ''' <summary>
    ''' The control fields stay Nothing until InitializeComponent runs.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

End Class
