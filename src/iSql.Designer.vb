<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class iSql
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

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(iSql))
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.Exportar = New System.Windows.Forms.Button()
        Me.Registros = New System.Windows.Forms.Label()
        Me.DELUPD = New System.Windows.Forms.Button()
        Me.Modificar = New System.Windows.Forms.Button()
        Me.Grabar = New System.Windows.Forms.Button()
        Me.Salir = New System.Windows.Forms.Button()
        Me.Ejecutar = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.SqlTxt = New System.Windows.Forms.TextBox()
        Me.GridDatos = New System.Windows.Forms.DataGrid()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.Seleccionar = New System.Windows.Forms.Button()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.S4 = New System.Windows.Forms.Button()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.L4 = New System.Windows.Forms.Label()
        Me.S3 = New System.Windows.Forms.Button()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.L3 = New System.Windows.Forms.Label()
        Me.S2 = New System.Windows.Forms.Button()
        Me.S1 = New System.Windows.Forms.Button()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.L2 = New System.Windows.Forms.Label()
        Me.L1 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        CType(Me.GridDatos, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPage2.SuspendLayout()
        Me.SuspendLayout()
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabControl1.Location = New System.Drawing.Point(0, 0)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(1399, 845)
        Me.TabControl1.TabIndex = 3
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.Button1)
        Me.TabPage1.Controls.Add(Me.Exportar)
        Me.TabPage1.Controls.Add(Me.Registros)
        Me.TabPage1.Controls.Add(Me.DELUPD)
        Me.TabPage1.Controls.Add(Me.Modificar)
        Me.TabPage1.Controls.Add(Me.Grabar)
        Me.TabPage1.Controls.Add(Me.Salir)
        Me.TabPage1.Controls.Add(Me.Ejecutar)
        Me.TabPage1.Controls.Add(Me.Label1)
        Me.TabPage1.Controls.Add(Me.SqlTxt)
        Me.TabPage1.Controls.Add(Me.GridDatos)
        Me.TabPage1.Location = New System.Drawing.Point(4, 22)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Size = New System.Drawing.Size(1391, 819)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "SQL"
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(811, 8)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(181, 32)
        Me.Button1.TabIndex = 12
        Me.Button1.Text = "Repetir Última Instrucción"
        '
        'Exportar
        '
        Me.Exportar.Location = New System.Drawing.Point(1009, 60)
        Me.Exportar.Name = "Exportar"
        Me.Exportar.Size = New System.Drawing.Size(96, 32)
        Me.Exportar.TabIndex = 11
        Me.Exportar.Text = "Exportar"
        '
        'Registros
        '
        Me.Registros.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Registros.Location = New System.Drawing.Point(281, 16)
        Me.Registros.Name = "Registros"
        Me.Registros.Size = New System.Drawing.Size(152, 16)
        Me.Registros.TabIndex = 10
        Me.Registros.Text = "Registros"
        '
        'DELUPD
        '
        Me.DELUPD.Location = New System.Drawing.Point(1009, 95)
        Me.DELUPD.Name = "DELUPD"
        Me.DELUPD.Size = New System.Drawing.Size(270, 32)
        Me.DELUPD.TabIndex = 9
        Me.DELUPD.Text = "DELETE O UPDATE"
        Me.DELUPD.Visible = False
        '
        'Modificar
        '
        Me.Modificar.Location = New System.Drawing.Point(1111, 60)
        Me.Modificar.Name = "Modificar"
        Me.Modificar.Size = New System.Drawing.Size(80, 32)
        Me.Modificar.TabIndex = 8
        Me.Modificar.Text = "Modificar"
        '
        'Grabar
        '
        Me.Grabar.Location = New System.Drawing.Point(1199, 60)
        Me.Grabar.Name = "Grabar"
        Me.Grabar.Size = New System.Drawing.Size(80, 32)
        Me.Grabar.TabIndex = 7
        Me.Grabar.Text = "Grabar"
        '
        'Salir
        '
        Me.Salir.Location = New System.Drawing.Point(1199, 20)
        Me.Salir.Name = "Salir"
        Me.Salir.Size = New System.Drawing.Size(80, 32)
        Me.Salir.TabIndex = 6
        Me.Salir.Text = "Salir"
        '
        'Ejecutar
        '
        Me.Ejecutar.Location = New System.Drawing.Point(1009, 20)
        Me.Ejecutar.Name = "Ejecutar"
        Me.Ejecutar.Size = New System.Drawing.Size(182, 32)
        Me.Ejecutar.TabIndex = 5
        Me.Ejecutar.Text = "Ejecutar"
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(16, 18)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(152, 16)
        Me.Label1.TabIndex = 4
        Me.Label1.Text = "Instrucción Sql"
        '
        'SqlTxt
        '
        Me.SqlTxt.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.SqlTxt.Location = New System.Drawing.Point(16, 41)
        Me.SqlTxt.Multiline = True
        Me.SqlTxt.Name = "SqlTxt"
        Me.SqlTxt.Size = New System.Drawing.Size(976, 198)
        Me.SqlTxt.TabIndex = 3
        '
        'GridDatos
        '
        Me.GridDatos.DataMember = ""
        Me.GridDatos.Font = New System.Drawing.Font("Microsoft Sans Serif", 10.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GridDatos.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.GridDatos.Location = New System.Drawing.Point(16, 253)
        Me.GridDatos.Name = "GridDatos"
        Me.GridDatos.ReadOnly = True
        Me.GridDatos.Size = New System.Drawing.Size(1358, 544)
        Me.GridDatos.TabIndex = 1
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.Seleccionar)
        Me.TabPage2.Controls.Add(Me.Label7)
        Me.TabPage2.Controls.Add(Me.S4)
        Me.TabPage2.Controls.Add(Me.Label5)
        Me.TabPage2.Controls.Add(Me.L4)
        Me.TabPage2.Controls.Add(Me.S3)
        Me.TabPage2.Controls.Add(Me.Label4)
        Me.TabPage2.Controls.Add(Me.L3)
        Me.TabPage2.Controls.Add(Me.S2)
        Me.TabPage2.Controls.Add(Me.S1)
        Me.TabPage2.Controls.Add(Me.Label6)
        Me.TabPage2.Controls.Add(Me.L2)
        Me.TabPage2.Controls.Add(Me.L1)
        Me.TabPage2.Controls.Add(Me.Label3)
        Me.TabPage2.Controls.Add(Me.Label2)
        Me.TabPage2.Location = New System.Drawing.Point(4, 22)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Size = New System.Drawing.Size(1391, 819)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "Ayuda"
        '
        'Seleccionar
        '
        Me.Seleccionar.Location = New System.Drawing.Point(24, 360)
        Me.Seleccionar.Name = "Seleccionar"
        Me.Seleccionar.Size = New System.Drawing.Size(152, 56)
        Me.Seleccionar.TabIndex = 19
        Me.Seleccionar.Text = "Seleccionar Base de Datos"
        '
        'Label7
        '
        Me.Label7.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.Location = New System.Drawing.Point(24, 440)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(712, 64)
        Me.Label7.TabIndex = 18
        Me.Label7.Text = resources.GetString("Label7.Text")
        '
        'S4
        '
        Me.S4.Location = New System.Drawing.Point(584, 272)
        Me.S4.Name = "S4"
        Me.S4.Size = New System.Drawing.Size(56, 24)
        Me.S4.TabIndex = 17
        Me.S4.Text = "Copia"
        '
        'Label5
        '
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(16, 280)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(510, 16)
        Me.Label5.TabIndex = 16
        Me.Label5.Text = "Última vez que se ha usado cada artículo en albaranes de cliente  (ACCESS)"
        '
        'L4
        '
        Me.L4.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.L4.Location = New System.Drawing.Point(16, 304)
        Me.L4.Name = "L4"
        Me.L4.Size = New System.Drawing.Size(712, 32)
        Me.L4.TabIndex = 15
        Me.L4.Text = "SELECT MAX(FECCAC), CODDAC FROM CAC, DAC WHERE DOCCAC = DOCDAC AND TIPCAC = TIPDAC AND NUMCAC = CDCDAC GROUP BY CODDAC ORDER BY 1"
        '
        'S3
        '
        Me.S3.Location = New System.Drawing.Point(584, 216)
        Me.S3.Name = "S3"
        Me.S3.Size = New System.Drawing.Size(56, 24)
        Me.S3.TabIndex = 14
        Me.S3.Text = "Copia"
        '
        'Label4
        '
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(16, 200)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(552, 16)
        Me.Label4.TabIndex = 13
        Me.Label4.Text = "Selecciona todas las facturas del mes de diciembre del 2004 (SQL SERVER)"
        '
        'L3
        '
        Me.L3.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.L3.Location = New System.Drawing.Point(16, 224)
        Me.L3.Name = "L3"
        Me.L3.Size = New System.Drawing.Size(720, 16)
        Me.L3.TabIndex = 12
        Me.L3.Text = "SELECT * FROM CFC WHERE FECCFC >= '01/12/2004' and FECCFC <= '31/12/2004'"
        '
        'S2
        '
        Me.S2.Location = New System.Drawing.Point(584, 144)
        Me.S2.Name = "S2"
        Me.S2.Size = New System.Drawing.Size(56, 24)
        Me.S2.TabIndex = 11
        Me.S2.Text = "Copia"
        '
        'S1
        '
        Me.S1.Location = New System.Drawing.Point(480, 88)
        Me.S1.Name = "S1"
        Me.S1.Size = New System.Drawing.Size(56, 24)
        Me.S1.TabIndex = 10
        Me.S1.Text = "Copia"
        '
        'Label6
        '
        Me.Label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(16, 128)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(440, 16)
        Me.Label6.TabIndex = 9
        Me.Label6.Text = "Selecciona todas las facturas del mes de diciembre del 2004 (ACCESS)"
        '
        'L2
        '
        Me.L2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.L2.Location = New System.Drawing.Point(16, 152)
        Me.L2.Name = "L2"
        Me.L2.Size = New System.Drawing.Size(712, 16)
        Me.L2.TabIndex = 8
        Me.L2.Text = "SELECT * FROM CFC WHERE FECCFC >= #2004-12-01# and FECCFC <= #2004-12-31#"
        '
        'L1
        '
        Me.L1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.L1.Location = New System.Drawing.Point(16, 88)
        Me.L1.Name = "L1"
        Me.L1.Size = New System.Drawing.Size(728, 16)
        Me.L1.TabIndex = 7
        Me.L1.Text = "SELECT * FROM ART WHERE CODART LIKE '1%' ORDER BY DESART"
        '
        'Label3
        '
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(16, 64)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(448, 16)
        Me.Label3.TabIndex = 6
        Me.Label3.Text = "Selecciona los artículos que empiezan por 1 ordenados por descripción"
        '
        'Label2
        '
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(16, 24)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(352, 16)
        Me.Label2.TabIndex = 5
        Me.Label2.Text = "EJEMPLOS :"
        '
        'iSql
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(1399, 845)
        Me.Controls.Add(Me.TabControl1)
        Me.Name = "iSql"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "iSql"
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage1.PerformLayout()
        CType(Me.GridDatos, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPage2.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents GridDatos As System.Windows.Forms.DataGrid
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Salir As System.Windows.Forms.Button
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents L2 As System.Windows.Forms.Label
    Friend WithEvents L1 As System.Windows.Forms.Label
    Friend WithEvents S1 As System.Windows.Forms.Button
    Friend WithEvents S2 As System.Windows.Forms.Button
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents L3 As System.Windows.Forms.Label
    Friend WithEvents S3 As System.Windows.Forms.Button
    Friend WithEvents Grabar As System.Windows.Forms.Button
    Friend WithEvents Modificar As System.Windows.Forms.Button
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents S4 As System.Windows.Forms.Button
    Friend WithEvents L4 As System.Windows.Forms.Label
    Friend WithEvents DELUPD As System.Windows.Forms.Button
    Friend WithEvents Ejecutar As System.Windows.Forms.Button
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Seleccionar As System.Windows.Forms.Button
    Friend WithEvents Exportar As System.Windows.Forms.Button
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Registros As System.Windows.Forms.Label
    Friend WithEvents SqlTxt As System.Windows.Forms.TextBox
End Class
