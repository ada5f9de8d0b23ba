<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FR_IMPRIMIR
    Inherits System.Windows.Forms.Form

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    Friend WithEvents Tab1 As TabControl
    Friend WithEvents TabPage1 As TabPage
    Friend WithEvents TabPage2 As TabPage
    Friend WithEvents TabPage3 As TabPage
    Friend WithEvents TabPage4 As TabPage
    Friend WithEvents TabPage5 As TabPage
    Friend WithEvents Mensaje As TextBox
    Friend WithEvents Email As TextBox
    Friend WithEvents Asunto As TextBox
    Friend WithEvents LisCtr As TextBox
    Friend WithEvents Listado As TextBox
    Friend WithEvents Titulo As TextBox
    Friend WithEvents Impresora As TextBox
    Friend WithEvents PagFin As TextBox
    Friend WithEvents PagIni As TextBox
    Friend WithEvents Copias As TextBox
    Friend WithEvents ImprimirSalir As Button
    Friend WithEvents Imprimir As Button
    Friend WithEvents Vista_Previa As Button
    Friend WithEvents Salir As Button
    Friend WithEvents AsignarImp_Xtodos As Button
    Friend WithEvents AsignarImp As Button
    Friend WithEvents Panel1 As Panel
    Friend WithEvents Panel2 As Panel
    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents TextosN As RadioButton
    Friend WithEvents TextosS As RadioButton
    Friend WithEvents Documento1 As GroupBox
    Friend WithEvents ValoraPRECIO As RadioButton
    Friend WithEvents ValoraPVP As RadioButton
    Friend WithEvents ValoraN As RadioButton
    Friend WithEvents ValoraS As RadioButton
    Friend WithEvents Label2 As Label
    Friend WithEvents Ayuda_Excel As Button
    Friend WithEvents Conf_Export As Button
    Friend WithEvents Exportar_Tab As Button
    Friend WithEvents Exportar_PDF As Button
    Friend WithEvents Exportar_Word As Button
    Friend WithEvents Exporta_Xls As Button
    Friend WithEvents CarpetaExp As Button
    Friend WithEvents Abre_Fic As CheckBox
    Friend WithEvents Fic_Exportar As TextBox
    Friend WithEvents Label1 As Label
    Friend WithEvents Label5 As Label
    Friend WithEvents Label3 As Label
    Friend WithEvents TxtFormulas As TextBox
    Friend WithEvents TxtCondiciones As TextBox
    Friend WithEvents LblDesa As Label
    Friend WithEvents Vaciar_RPTS As Button
    Friend WithEvents Orden As ListBox
    Friend WithEvents Label4 As Label
    Friend WithEvents CrPanta As CrystalDecisions.Windows.Forms.CrystalReportViewer
    Friend WithEvents Buscar_Impresora As Button
    Friend WithEvents Enviar_ema As Button
    Friend WithEvents RDL_Ultimo_Vista_Previa As Button
    Friend WithEvents RDL_Primero_Vista_Previa As Button
    Friend WithEvents RDL_Siguiente_Vista_Previa As Button
    Friend WithEvents RDL_Anterior_Vista_Previa As Button
    Friend WithEvents Rdl_Registro As TextBox
    Friend WithEvents Label8 As Label
    Friend WithEvents Label7 As Label
    Friend WithEvents Label6 As Label
    Friend WithEvents Label12 As Label
    Friend WithEvents Label11 As Label
    Friend WithEvents Label10 As Label
    Friend WithEvents Label9 As Label
    Friend WithEvents Label15 As Label
    Friend WithEvents Label14 As Label
    Friend WithEvents Label13 As Label
    Friend WithEvents Filtro As TextBox
    Friend WithEvents Enviar_Listado_Amedida As Button
End Class
