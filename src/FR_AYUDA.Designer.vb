<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FR_AYUDA
    Inherits System.Windows.Forms.Form

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    Friend WithEvents Tabs As System.Windows.Forms.TabControl
    Friend WithEvents PantallaTxt As System.Windows.Forms.RichTextBox
    Friend WithEvents CampoTxt As System.Windows.Forms.RichTextBox
    Friend WithEvents GuardaPantalla As System.Windows.Forms.Button
    Friend WithEvents GuardaCampo As System.Windows.Forms.Button
    Friend WithEvents CampoFic As System.Windows.Forms.TextBox
    Friend WithEvents PantallaFic As System.Windows.Forms.TextBox
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage3 As System.Windows.Forms.TabPage
    Friend WithEvents GuardaNotas As System.Windows.Forms.Button
    Friend WithEvents NotasTxt As System.Windows.Forms.RichTextBox
    Friend WithEvents NotasFic As System.Windows.Forms.TextBox
    Friend WithEvents WordPantalla As System.Windows.Forms.Button
    Friend WithEvents WordCampo As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Ejercicios As Button

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Tabs = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.WordPantalla = New System.Windows.Forms.Button()
        Me.PantallaFic = New System.Windows.Forms.TextBox()
        Me.GuardaPantalla = New System.Windows.Forms.Button()
        Me.PantallaTxt = New System.Windows.Forms.RichTextBox()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.WordCampo = New System.Windows.Forms.Button()
        Me.CampoFic = New System.Windows.Forms.TextBox()
        Me.GuardaCampo = New System.Windows.Forms.Button()
        Me.CampoTxt = New System.Windows.Forms.RichTextBox()
        Me.TabPage3 = New System.Windows.Forms.TabPage()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.NotasFic = New System.Windows.Forms.TextBox()
        Me.GuardaNotas = New System.Windows.Forms.Button()
        Me.NotasTxt = New System.Windows.Forms.RichTextBox()
        Me.Ejercicios = New System.Windows.Forms.Button()
        Me.Tabs.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.TabPage3.SuspendLayout()
        Me.SuspendLayout()
        '
        'Tabs
        '
        Me.Tabs.Controls.Add(Me.TabPage1)
        Me.Tabs.Controls.Add(Me.TabPage2)
        Me.Tabs.Controls.Add(Me.TabPage3)
        Me.Tabs.Location = New System.Drawing.Point(0, 0)
        Me.Tabs.Name = "Tabs"
        Me.Tabs.SelectedIndex = 0
        Me.Tabs.Size = New System.Drawing.Size(792, 568)
        Me.Tabs.TabIndex = 0
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.Ejercicios)
        Me.TabPage1.Controls.Add(Me.Label1)
        Me.TabPage1.Controls.Add(Me.WordPantalla)
        Me.TabPage1.Controls.Add(Me.PantallaFic)
        Me.TabPage1.Controls.Add(Me.GuardaPantalla)
        Me.TabPage1.Controls.Add(Me.PantallaTxt)
        Me.TabPage1.Location = New System.Drawing.Point(4, 22)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Size = New System.Drawing.Size(784, 542)
        Me.TabPage1.TabIndex = 1
        Me.TabPage1.Text = "Pantalla"
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(688, 8)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(64, 16)
        Me.Label1.TabIndex = 11
        Me.Label1.Text = "<Esc> Salir"
        '
        'WordPantalla
        '
        Me.WordPantalla.Location = New System.Drawing.Point(456, 8)
        Me.WordPantalla.Name = "WordPantalla"
        Me.WordPantalla.Size = New System.Drawing.Size(104, 24)
        Me.WordPantalla.TabIndex = 10
        Me.WordPantalla.Text = "Imprimir Ayuda"
        '
        'PantallaFic
        '
        Me.PantallaFic.Enabled = False
        Me.PantallaFic.Location = New System.Drawing.Point(104, 8)
        Me.PantallaFic.Name = "PantallaFic"
        Me.PantallaFic.Size = New System.Drawing.Size(344, 20)
        Me.PantallaFic.TabIndex = 9
        Me.PantallaFic.Text = ""
        '
        'GuardaPantalla
        '
        Me.GuardaPantalla.Location = New System.Drawing.Point(8, 8)
        Me.GuardaPantalla.Name = "GuardaPantalla"
        Me.GuardaPantalla.Size = New System.Drawing.Size(80, 24)
        Me.GuardaPantalla.TabIndex = 6
        Me.GuardaPantalla.Text = "Guardar"
        '
        'PantallaTxt
        '
        Me.PantallaTxt.Location = New System.Drawing.Point(8, 36)
        Me.PantallaTxt.Name = "PantallaTxt"
        Me.PantallaTxt.Size = New System.Drawing.Size(768, 504)
        Me.PantallaTxt.TabIndex = 5
        Me.PantallaTxt.Text = ""
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.Label2)
        Me.TabPage2.Controls.Add(Me.WordCampo)
        Me.TabPage2.Controls.Add(Me.CampoFic)
        Me.TabPage2.Controls.Add(Me.GuardaCampo)
        Me.TabPage2.Controls.Add(Me.CampoTxt)
        Me.TabPage2.Location = New System.Drawing.Point(4, 22)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Size = New System.Drawing.Size(784, 542)
        Me.TabPage2.TabIndex = 2
        Me.TabPage2.Text = "Campo"
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(592, 8)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(184, 16)
        Me.Label2.TabIndex = 12
        Me.Label2.Text = "Pulse <Esc> para salir de la ayuda"
        '
        'WordCampo
        '
        Me.WordCampo.Location = New System.Drawing.Point(456, 8)
        Me.WordCampo.Name = "WordCampo"
        Me.WordCampo.Size = New System.Drawing.Size(104, 24)
        Me.WordCampo.TabIndex = 11
        Me.WordCampo.Text = "Imprimir Ayuda"
        '
        'CampoFic
        '
        Me.CampoFic.Enabled = False
        Me.CampoFic.Location = New System.Drawing.Point(104, 8)
        Me.CampoFic.Name = "CampoFic"
        Me.CampoFic.Size = New System.Drawing.Size(336, 20)
        Me.CampoFic.TabIndex = 8
        Me.CampoFic.Text = ""
        '
        'GuardaCampo
        '
        Me.GuardaCampo.Location = New System.Drawing.Point(8, 8)
        Me.GuardaCampo.Name = "GuardaCampo"
        Me.GuardaCampo.Size = New System.Drawing.Size(80, 24)
        Me.GuardaCampo.TabIndex = 7
        Me.GuardaCampo.Text = "Guardar"
        '
        'CampoTxt
        '
        Me.CampoTxt.Location = New System.Drawing.Point(8, 38)
        Me.CampoTxt.Name = "CampoTxt"
        Me.CampoTxt.Size = New System.Drawing.Size(768, 504)
        Me.CampoTxt.TabIndex = 6
        Me.CampoTxt.Text = ""
        '
        'TabPage3
        '
        Me.TabPage3.Controls.Add(Me.Label3)
        Me.TabPage3.Controls.Add(Me.NotasFic)
        Me.TabPage3.Controls.Add(Me.GuardaNotas)
        Me.TabPage3.Controls.Add(Me.NotasTxt)
        Me.TabPage3.Location = New System.Drawing.Point(4, 22)
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.Size = New System.Drawing.Size(784, 542)
        Me.TabPage3.TabIndex = 3
        Me.TabPage3.Text = "Notas personales"
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(352, 8)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(416, 16)
        Me.Label3.TabIndex = 12
        Me.Label3.Text = "Haga sus anotaciones sobre el uso de esta pantalla, criterios de codificación, et" &
    "c."
        '
        'NotasFic
        '
        Me.NotasFic.Enabled = False
        Me.NotasFic.Location = New System.Drawing.Point(104, 8)
        Me.NotasFic.Name = "NotasFic"
        Me.NotasFic.Size = New System.Drawing.Size(240, 20)
        Me.NotasFic.TabIndex = 10
        Me.NotasFic.Text = ""
        '
        'GuardaNotas
        '
        Me.GuardaNotas.Location = New System.Drawing.Point(8, 8)
        Me.GuardaNotas.Name = "GuardaNotas"
        Me.GuardaNotas.Size = New System.Drawing.Size(80, 24)
        Me.GuardaNotas.TabIndex = 9
        Me.GuardaNotas.Text = "Guardar"
        '
        'NotasTxt
        '
        Me.NotasTxt.Location = New System.Drawing.Point(8, 34)
        Me.NotasTxt.Name = "NotasTxt"
        Me.NotasTxt.Size = New System.Drawing.Size(768, 504)
        Me.NotasTxt.TabIndex = 8
        Me.NotasTxt.Text = ""
        '
        'Ejercicios
        '
        Me.Ejercicios.Location = New System.Drawing.Point(568, 8)
        Me.Ejercicios.Name = "Ejercicios"
        Me.Ejercicios.Size = New System.Drawing.Size(104, 24)
        Me.Ejercicios.TabIndex = 12
        Me.Ejercicios.Text = "Ejercicios"
        '
        'FR_AYUDA
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(792, 573)
        Me.Controls.Add(Me.Tabs)
        Me.KeyPreview = True
        Me.Name = "FR_AYUDA"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Ayuda"
        Me.Tabs.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage2.ResumeLayout(False)
        Me.TabPage3.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
