Imports System.ComponentModel
Imports System.Windows.Forms
Partial Class Diseny
    Inherits System.Windows.Forms.Form

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.Graba = New System.Windows.Forms.Button()
        Me.MenosX = New System.Windows.Forms.Button()
        Me.MasX = New System.Windows.Forms.Button()
        Me.MasY = New System.Windows.Forms.Button()
        Me.MenosY = New System.Windows.Forms.Button()
        Me.Paso = New System.Windows.Forms.TextBox()
        Me.VisualizaTodo = New System.Windows.Forms.Button()
        Me.HabilitaTodo = New System.Windows.Forms.Button()
        Me.VisNormal = New System.Windows.Forms.Button()
        Me.PanCon = New System.Windows.Forms.Label()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.CalcLblThor = New System.Windows.Forms.Button()
        Me.LblAviso = New System.Windows.Forms.TextBox()
        Me.Label34 = New System.Windows.Forms.Label()
        Me.LblTab = New System.Windows.Forms.TextBox()
        Me.LblFta = New System.Windows.Forms.TextBox()
        Me.LblFti = New System.Windows.Forms.TextBox()
        Me.LblFno = New System.Windows.Forms.TextBox()
        Me.Label31 = New System.Windows.Forms.Label()
        Me.Label23 = New System.Windows.Forms.Label()
        Me.LblCof = New System.Windows.Forms.TextBox()
        Me.Label22 = New System.Windows.Forms.Label()
        Me.LblCol = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.LblTver = New System.Windows.Forms.TextBox()
        Me.LblThor = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.LblVer = New System.Windows.Forms.TextBox()
        Me.LblHor = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Vertical = New System.Windows.Forms.Label()
        Me.Horizontal = New System.Windows.Forms.Label()
        Me.LblVis = New System.Windows.Forms.TextBox()
        Me.Groupbox1 = New System.Windows.Forms.GroupBox()
        Me.LblVisN = New System.Windows.Forms.RadioButton()
        Me.LblVisS = New System.Windows.Forms.RadioButton()
        Me.LblTexto = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.TxtAviso = New System.Windows.Forms.TextBox()
        Me.TxtTab = New System.Windows.Forms.TextBox()
        Me.Label35 = New System.Windows.Forms.Label()
        Me.TxtFta = New System.Windows.Forms.TextBox()
        Me.TxtFti = New System.Windows.Forms.TextBox()
        Me.TxtFno = New System.Windows.Forms.TextBox()
        Me.Label30 = New System.Windows.Forms.Label()
        Me.Label28 = New System.Windows.Forms.Label()
        Me.TxtAct = New System.Windows.Forms.TextBox()
        Me.Label24 = New System.Windows.Forms.Label()
        Me.TxtCof = New System.Windows.Forms.TextBox()
        Me.Label25 = New System.Windows.Forms.Label()
        Me.TxtCol = New System.Windows.Forms.TextBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.TxtTver = New System.Windows.Forms.TextBox()
        Me.TxtThor = New System.Windows.Forms.TextBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.TxtVer = New System.Windows.Forms.TextBox()
        Me.TxtHor = New System.Windows.Forms.TextBox()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.TxtVis = New System.Windows.Forms.TextBox()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.TxtVisN = New System.Windows.Forms.RadioButton()
        Me.TxtVisS = New System.Windows.Forms.RadioButton()
        Me.TxtOrden = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.TxtDefecto = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.TabPage3 = New System.Windows.Forms.TabPage()
        Me.BotAviso = New System.Windows.Forms.TextBox()
        Me.Label33 = New System.Windows.Forms.Label()
        Me.BotTab = New System.Windows.Forms.TextBox()
        Me.BotFta = New System.Windows.Forms.TextBox()
        Me.BotFti = New System.Windows.Forms.TextBox()
        Me.BotFno = New System.Windows.Forms.TextBox()
        Me.Label32 = New System.Windows.Forms.Label()
        Me.Label29 = New System.Windows.Forms.Label()
        Me.BotAct = New System.Windows.Forms.TextBox()
        Me.Label26 = New System.Windows.Forms.Label()
        Me.BotCof = New System.Windows.Forms.TextBox()
        Me.Label27 = New System.Windows.Forms.Label()
        Me.BotCol = New System.Windows.Forms.TextBox()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.BotTver = New System.Windows.Forms.TextBox()
        Me.BotThor = New System.Windows.Forms.TextBox()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.BotVer = New System.Windows.Forms.TextBox()
        Me.BotHor = New System.Windows.Forms.TextBox()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.BotVis = New System.Windows.Forms.TextBox()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.BotVisN = New System.Windows.Forms.RadioButton()
        Me.BotVisS = New System.Windows.Forms.RadioButton()
        Me.BotOrden = New System.Windows.Forms.TextBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.BotTexto = New System.Windows.Forms.TextBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.CopiarPosXTax = New System.Windows.Forms.Button()
        Me.PegarPosXTamX = New System.Windows.Forms.Button()
        Me.Amedida = New System.Windows.Forms.GroupBox()
        Me.AmedidaN = New System.Windows.Forms.RadioButton()
        Me.AmedidaS = New System.Windows.Forms.RadioButton()
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.Groupbox1.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.TabPage3.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.Amedida.SuspendLayout()
        Me.SuspendLayout()
        '
        'Graba
        '
        Me.Graba.Location = New System.Drawing.Point(240, 32)
        Me.Graba.Name = "Graba"
        Me.Graba.Size = New System.Drawing.Size(144, 40)
        Me.Graba.TabIndex = 7
        Me.Graba.Text = "Graba todo"
        '
        'MenosX
        '
        Me.MenosX.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MenosX.Location = New System.Drawing.Point(8, 80)
        Me.MenosX.Name = "MenosX"
        Me.MenosX.Size = New System.Drawing.Size(32, 24)
        Me.MenosX.TabIndex = 8
        Me.MenosX.Text = "-"
        '
        'MasX
        '
        Me.MasX.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MasX.Location = New System.Drawing.Point(48, 80)
        Me.MasX.Name = "MasX"
        Me.MasX.Size = New System.Drawing.Size(32, 24)
        Me.MasX.TabIndex = 9
        Me.MasX.Text = "+"
        '
        'MasY
        '
        Me.MasY.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MasY.Location = New System.Drawing.Point(168, 80)
        Me.MasY.Name = "MasY"
        Me.MasY.Size = New System.Drawing.Size(32, 24)
        Me.MasY.TabIndex = 13
        Me.MasY.Text = "+"
        '
        'MenosY
        '
        Me.MenosY.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MenosY.Location = New System.Drawing.Point(128, 80)
        Me.MenosY.Name = "MenosY"
        Me.MenosY.Size = New System.Drawing.Size(32, 24)
        Me.MenosY.TabIndex = 12
        Me.MenosY.Text = "-"
        '
        'Paso
        '
        Me.Paso.Location = New System.Drawing.Point(88, 80)
        Me.Paso.Name = "Paso"
        Me.Paso.Size = New System.Drawing.Size(24, 20)
        Me.Paso.TabIndex = 14
        Me.Paso.Text = "5"
        '
        'VisualizaTodo
        '
        Me.VisualizaTodo.Location = New System.Drawing.Point(8, 32)
        Me.VisualizaTodo.Name = "VisualizaTodo"
        Me.VisualizaTodo.Size = New System.Drawing.Size(64, 40)
        Me.VisualizaTodo.TabIndex = 18
        Me.VisualizaTodo.Text = "Visualiza todo"
        '
        'HabilitaTodo
        '
        Me.HabilitaTodo.Location = New System.Drawing.Point(152, 32)
        Me.HabilitaTodo.Name = "HabilitaTodo"
        Me.HabilitaTodo.Size = New System.Drawing.Size(64, 40)
        Me.HabilitaTodo.TabIndex = 19
        Me.HabilitaTodo.Text = "Habilita todo"
        '
        'VisNormal
        '
        Me.VisNormal.Location = New System.Drawing.Point(72, 32)
        Me.VisNormal.Name = "VisNormal"
        Me.VisNormal.Size = New System.Drawing.Size(64, 40)
        Me.VisNormal.TabIndex = 22
        Me.VisNormal.Text = "Situación normal"
        '
        'PanCon
        '
        Me.PanCon.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PanCon.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.PanCon.Location = New System.Drawing.Point(8, 0)
        Me.PanCon.Name = "PanCon"
        Me.PanCon.Size = New System.Drawing.Size(376, 16)
        Me.PanCon.TabIndex = 34
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Controls.Add(Me.TabPage3)
        Me.TabControl1.Location = New System.Drawing.Point(8, 169)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(376, 399)
        Me.TabControl1.TabIndex = 35
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.CalcLblThor)
        Me.TabPage1.Controls.Add(Me.LblAviso)
        Me.TabPage1.Controls.Add(Me.Label34)
        Me.TabPage1.Controls.Add(Me.LblTab)
        Me.TabPage1.Controls.Add(Me.LblFta)
        Me.TabPage1.Controls.Add(Me.LblFti)
        Me.TabPage1.Controls.Add(Me.LblFno)
        Me.TabPage1.Controls.Add(Me.Label31)
        Me.TabPage1.Controls.Add(Me.Label23)
        Me.TabPage1.Controls.Add(Me.LblCof)
        Me.TabPage1.Controls.Add(Me.Label22)
        Me.TabPage1.Controls.Add(Me.LblCol)
        Me.TabPage1.Controls.Add(Me.Label7)
        Me.TabPage1.Controls.Add(Me.LblTver)
        Me.TabPage1.Controls.Add(Me.LblThor)
        Me.TabPage1.Controls.Add(Me.Label5)
        Me.TabPage1.Controls.Add(Me.Label6)
        Me.TabPage1.Controls.Add(Me.LblVer)
        Me.TabPage1.Controls.Add(Me.LblHor)
        Me.TabPage1.Controls.Add(Me.Label4)
        Me.TabPage1.Controls.Add(Me.Vertical)
        Me.TabPage1.Controls.Add(Me.Horizontal)
        Me.TabPage1.Controls.Add(Me.LblVis)
        Me.TabPage1.Controls.Add(Me.Groupbox1)
        Me.TabPage1.Controls.Add(Me.LblTexto)
        Me.TabPage1.Controls.Add(Me.Label3)
        Me.TabPage1.Location = New System.Drawing.Point(4, 22)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Size = New System.Drawing.Size(368, 373)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Label"
        '
        'CalcLblThor
        '
        Me.CalcLblThor.Location = New System.Drawing.Point(256, 40)
        Me.CalcLblThor.Name = "CalcLblThor"
        Me.CalcLblThor.Size = New System.Drawing.Size(40, 24)
        Me.CalcLblThor.TabIndex = 79
        Me.CalcLblThor.Text = "Calc"
        '
        'LblAviso
        '
        Me.LblAviso.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblAviso.Location = New System.Drawing.Point(24, 288)
        Me.LblAviso.Name = "LblAviso"
        Me.LblAviso.Size = New System.Drawing.Size(272, 22)
        Me.LblAviso.TabIndex = 77
        '
        'Label34
        '
        Me.Label34.Location = New System.Drawing.Point(8, 152)
        Me.Label34.Name = "Label34"
        Me.Label34.Size = New System.Drawing.Size(120, 16)
        Me.Label34.TabIndex = 76
        Me.Label34.Text = "Pestaña  (deberá salir)"
        '
        'LblTab
        '
        Me.LblTab.Location = New System.Drawing.Point(128, 152)
        Me.LblTab.Name = "LblTab"
        Me.LblTab.Size = New System.Drawing.Size(24, 20)
        Me.LblTab.TabIndex = 74
        '
        'LblFta
        '
        Me.LblFta.Location = New System.Drawing.Point(304, 120)
        Me.LblFta.Name = "LblFta"
        Me.LblFta.Size = New System.Drawing.Size(24, 20)
        Me.LblFta.TabIndex = 65
        '
        'LblFti
        '
        Me.LblFti.Location = New System.Drawing.Point(280, 120)
        Me.LblFti.Name = "LblFti"
        Me.LblFti.Size = New System.Drawing.Size(16, 20)
        Me.LblFti.TabIndex = 64
        '
        'LblFno
        '
        Me.LblFno.Location = New System.Drawing.Point(120, 120)
        Me.LblFno.Name = "LblFno"
        Me.LblFno.Size = New System.Drawing.Size(152, 20)
        Me.LblFno.TabIndex = 62
        '
        'Label31
        '
        Me.Label31.Location = New System.Drawing.Point(8, 120)
        Me.Label31.Name = "Label31"
        Me.Label31.Size = New System.Drawing.Size(104, 16)
        Me.Label31.TabIndex = 63
        Me.Label31.Text = "Fuente/tipo/tamaño"
        '
        'Label23
        '
        Me.Label23.Location = New System.Drawing.Point(112, 96)
        Me.Label23.Name = "Label23"
        Me.Label23.Size = New System.Drawing.Size(64, 16)
        Me.Label23.TabIndex = 45
        Me.Label23.Text = "Color fondo"
        '
        'LblCof
        '
        Me.LblCof.Location = New System.Drawing.Point(176, 96)
        Me.LblCof.Name = "LblCof"
        Me.LblCof.Size = New System.Drawing.Size(24, 20)
        Me.LblCof.TabIndex = 44
        '
        'Label22
        '
        Me.Label22.Location = New System.Drawing.Point(8, 96)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(56, 16)
        Me.Label22.TabIndex = 43
        Me.Label22.Text = "Color letra"
        '
        'LblCol
        '
        Me.LblCol.Location = New System.Drawing.Point(72, 96)
        Me.LblCol.Name = "LblCol"
        Me.LblCol.Size = New System.Drawing.Size(24, 20)
        Me.LblCol.TabIndex = 42
        '
        'Label7
        '
        Me.Label7.Location = New System.Drawing.Point(232, 8)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(24, 16)
        Me.Label7.TabIndex = 41
        Me.Label7.Text = "Hor"
        '
        'LblTver
        '
        Me.LblTver.Location = New System.Drawing.Point(320, 8)
        Me.LblTver.Name = "LblTver"
        Me.LblTver.Size = New System.Drawing.Size(32, 20)
        Me.LblTver.TabIndex = 40
        '
        'LblThor
        '
        Me.LblThor.Location = New System.Drawing.Point(256, 8)
        Me.LblThor.Name = "LblThor"
        Me.LblThor.Size = New System.Drawing.Size(32, 20)
        Me.LblThor.TabIndex = 39
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(296, 8)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(24, 16)
        Me.Label5.TabIndex = 38
        Me.Label5.Text = "Ver"
        '
        'Label6
        '
        Me.Label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.Location = New System.Drawing.Point(192, 8)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(32, 16)
        Me.Label6.TabIndex = 37
        Me.Label6.Text = "Tam"
        '
        'LblVer
        '
        Me.LblVer.Location = New System.Drawing.Point(144, 8)
        Me.LblVer.Name = "LblVer"
        Me.LblVer.Size = New System.Drawing.Size(32, 20)
        Me.LblVer.TabIndex = 35
        '
        'LblHor
        '
        Me.LblHor.Location = New System.Drawing.Point(80, 8)
        Me.LblHor.Name = "LblHor"
        Me.LblHor.Size = New System.Drawing.Size(32, 20)
        Me.LblHor.TabIndex = 34
        '
        'Label4
        '
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(8, 8)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(32, 16)
        Me.Label4.TabIndex = 36
        Me.Label4.Text = "Pos."
        '
        'Vertical
        '
        Me.Vertical.Location = New System.Drawing.Point(120, 8)
        Me.Vertical.Name = "Vertical"
        Me.Vertical.Size = New System.Drawing.Size(32, 16)
        Me.Vertical.TabIndex = 33
        Me.Vertical.Text = "Ver"
        '
        'Horizontal
        '
        Me.Horizontal.Location = New System.Drawing.Point(48, 8)
        Me.Horizontal.Name = "Horizontal"
        Me.Horizontal.Size = New System.Drawing.Size(24, 16)
        Me.Horizontal.TabIndex = 32
        Me.Horizontal.Text = "Hor"
        '
        'LblVis
        '
        Me.LblVis.Location = New System.Drawing.Point(168, 56)
        Me.LblVis.Name = "LblVis"
        Me.LblVis.Size = New System.Drawing.Size(24, 20)
        Me.LblVis.TabIndex = 31
        Me.LblVis.Visible = False
        '
        'Groupbox1
        '
        Me.Groupbox1.Controls.Add(Me.LblVisN)
        Me.Groupbox1.Controls.Add(Me.LblVisS)
        Me.Groupbox1.Location = New System.Drawing.Point(8, 40)
        Me.Groupbox1.Name = "Groupbox1"
        Me.Groupbox1.Size = New System.Drawing.Size(144, 48)
        Me.Groupbox1.TabIndex = 30
        Me.Groupbox1.TabStop = False
        Me.Groupbox1.Text = "Visible"
        '
        'LblVisN
        '
        Me.LblVisN.Location = New System.Drawing.Point(80, 24)
        Me.LblVisN.Name = "LblVisN"
        Me.LblVisN.Size = New System.Drawing.Size(40, 16)
        Me.LblVisN.TabIndex = 1
        Me.LblVisN.Text = "N"
        '
        'LblVisS
        '
        Me.LblVisS.Location = New System.Drawing.Point(16, 24)
        Me.LblVisS.Name = "LblVisS"
        Me.LblVisS.Size = New System.Drawing.Size(40, 16)
        Me.LblVisS.TabIndex = 0
        Me.LblVisS.Text = "S"
        '
        'LblTexto
        '
        Me.LblTexto.Location = New System.Drawing.Point(104, 184)
        Me.LblTexto.Name = "LblTexto"
        Me.LblTexto.Size = New System.Drawing.Size(248, 20)
        Me.LblTexto.TabIndex = 28
        Me.LblTexto.Text = "Texto"
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(8, 184)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(88, 16)
        Me.Label3.TabIndex = 29
        Me.Label3.Text = "Texto del Label"
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.TxtAviso)
        Me.TabPage2.Controls.Add(Me.TxtTab)
        Me.TabPage2.Controls.Add(Me.Label35)
        Me.TabPage2.Controls.Add(Me.TxtFta)
        Me.TabPage2.Controls.Add(Me.TxtFti)
        Me.TabPage2.Controls.Add(Me.TxtFno)
        Me.TabPage2.Controls.Add(Me.Label30)
        Me.TabPage2.Controls.Add(Me.Label28)
        Me.TabPage2.Controls.Add(Me.TxtAct)
        Me.TabPage2.Controls.Add(Me.Label24)
        Me.TabPage2.Controls.Add(Me.TxtCof)
        Me.TabPage2.Controls.Add(Me.Label25)
        Me.TabPage2.Controls.Add(Me.TxtCol)
        Me.TabPage2.Controls.Add(Me.Label10)
        Me.TabPage2.Controls.Add(Me.TxtTver)
        Me.TabPage2.Controls.Add(Me.TxtThor)
        Me.TabPage2.Controls.Add(Me.Label11)
        Me.TabPage2.Controls.Add(Me.Label12)
        Me.TabPage2.Controls.Add(Me.TxtVer)
        Me.TabPage2.Controls.Add(Me.TxtHor)
        Me.TabPage2.Controls.Add(Me.Label14)
        Me.TabPage2.Controls.Add(Me.Label15)
        Me.TabPage2.Controls.Add(Me.TxtVis)
        Me.TabPage2.Controls.Add(Me.GroupBox2)
        Me.TabPage2.Controls.Add(Me.TxtOrden)
        Me.TabPage2.Controls.Add(Me.Label2)
        Me.TabPage2.Controls.Add(Me.TxtDefecto)
        Me.TabPage2.Controls.Add(Me.Label1)
        Me.TabPage2.Controls.Add(Me.Label18)
        Me.TabPage2.Location = New System.Drawing.Point(4, 22)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Size = New System.Drawing.Size(368, 373)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "Texto"
        '
        'TxtAviso
        '
        Me.TxtAviso.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxtAviso.Location = New System.Drawing.Point(48, 304)
        Me.TxtAviso.Name = "TxtAviso"
        Me.TxtAviso.Size = New System.Drawing.Size(272, 22)
        Me.TxtAviso.TabIndex = 78
        '
        'TxtTab
        '
        Me.TxtTab.Location = New System.Drawing.Point(128, 152)
        Me.TxtTab.Name = "TxtTab"
        Me.TxtTab.Size = New System.Drawing.Size(24, 20)
        Me.TxtTab.TabIndex = 74
        '
        'Label35
        '
        Me.Label35.Location = New System.Drawing.Point(8, 152)
        Me.Label35.Name = "Label35"
        Me.Label35.Size = New System.Drawing.Size(120, 16)
        Me.Label35.TabIndex = 75
        Me.Label35.Text = "Pestaña  (deberá salir)"
        '
        'TxtFta
        '
        Me.TxtFta.Location = New System.Drawing.Point(304, 120)
        Me.TxtFta.Name = "TxtFta"
        Me.TxtFta.Size = New System.Drawing.Size(24, 20)
        Me.TxtFta.TabIndex = 61
        '
        'TxtFti
        '
        Me.TxtFti.Location = New System.Drawing.Point(280, 120)
        Me.TxtFti.Name = "TxtFti"
        Me.TxtFti.Size = New System.Drawing.Size(16, 20)
        Me.TxtFti.TabIndex = 60
        '
        'TxtFno
        '
        Me.TxtFno.Location = New System.Drawing.Point(120, 120)
        Me.TxtFno.Name = "TxtFno"
        Me.TxtFno.Size = New System.Drawing.Size(152, 20)
        Me.TxtFno.TabIndex = 58
        '
        'Label30
        '
        Me.Label30.Location = New System.Drawing.Point(8, 120)
        Me.Label30.Name = "Label30"
        Me.Label30.Size = New System.Drawing.Size(104, 16)
        Me.Label30.TabIndex = 59
        Me.Label30.Text = "Fuente/tipo/tamaño"
        '
        'Label28
        '
        Me.Label28.Location = New System.Drawing.Point(232, 56)
        Me.Label28.Name = "Label28"
        Me.Label28.Size = New System.Drawing.Size(40, 16)
        Me.Label28.TabIndex = 57
        Me.Label28.Text = "Activo"
        '
        'TxtAct
        '
        Me.TxtAct.Location = New System.Drawing.Point(280, 56)
        Me.TxtAct.Name = "TxtAct"
        Me.TxtAct.Size = New System.Drawing.Size(24, 20)
        Me.TxtAct.TabIndex = 56
        '
        'Label24
        '
        Me.Label24.Location = New System.Drawing.Point(112, 96)
        Me.Label24.Name = "Label24"
        Me.Label24.Size = New System.Drawing.Size(64, 16)
        Me.Label24.TabIndex = 55
        Me.Label24.Text = "Color fondo"
        '
        'TxtCof
        '
        Me.TxtCof.Location = New System.Drawing.Point(176, 96)
        Me.TxtCof.Name = "TxtCof"
        Me.TxtCof.Size = New System.Drawing.Size(24, 20)
        Me.TxtCof.TabIndex = 54
        '
        'Label25
        '
        Me.Label25.Location = New System.Drawing.Point(8, 96)
        Me.Label25.Name = "Label25"
        Me.Label25.Size = New System.Drawing.Size(56, 16)
        Me.Label25.TabIndex = 53
        Me.Label25.Text = "Color letra"
        '
        'TxtCol
        '
        Me.TxtCol.Location = New System.Drawing.Point(72, 96)
        Me.TxtCol.Name = "TxtCol"
        Me.TxtCol.Size = New System.Drawing.Size(24, 20)
        Me.TxtCol.TabIndex = 52
        '
        'Label10
        '
        Me.Label10.Location = New System.Drawing.Point(232, 8)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(24, 16)
        Me.Label10.TabIndex = 51
        Me.Label10.Text = "Hor."
        '
        'TxtTver
        '
        Me.TxtTver.Location = New System.Drawing.Point(320, 8)
        Me.TxtTver.Name = "TxtTver"
        Me.TxtTver.Size = New System.Drawing.Size(32, 20)
        Me.TxtTver.TabIndex = 50
        '
        'TxtThor
        '
        Me.TxtThor.Location = New System.Drawing.Point(256, 8)
        Me.TxtThor.Name = "TxtThor"
        Me.TxtThor.Size = New System.Drawing.Size(32, 20)
        Me.TxtThor.TabIndex = 49
        '
        'Label11
        '
        Me.Label11.Location = New System.Drawing.Point(296, 8)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(24, 16)
        Me.Label11.TabIndex = 48
        Me.Label11.Text = "Ver"
        '
        'Label12
        '
        Me.Label12.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label12.Location = New System.Drawing.Point(192, 8)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(32, 16)
        Me.Label12.TabIndex = 47
        Me.Label12.Text = "Tam"
        '
        'TxtVer
        '
        Me.TxtVer.Location = New System.Drawing.Point(144, 8)
        Me.TxtVer.Name = "TxtVer"
        Me.TxtVer.Size = New System.Drawing.Size(32, 20)
        Me.TxtVer.TabIndex = 45
        '
        'TxtHor
        '
        Me.TxtHor.Location = New System.Drawing.Point(80, 8)
        Me.TxtHor.Name = "TxtHor"
        Me.TxtHor.Size = New System.Drawing.Size(32, 20)
        Me.TxtHor.TabIndex = 44
        '
        'Label14
        '
        Me.Label14.Location = New System.Drawing.Point(120, 8)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(24, 16)
        Me.Label14.TabIndex = 43
        Me.Label14.Text = "Ver"
        '
        'Label15
        '
        Me.Label15.Location = New System.Drawing.Point(48, 8)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(24, 16)
        Me.Label15.TabIndex = 42
        Me.Label15.Text = "Hor"
        '
        'TxtVis
        '
        Me.TxtVis.Location = New System.Drawing.Point(168, 56)
        Me.TxtVis.Name = "TxtVis"
        Me.TxtVis.Size = New System.Drawing.Size(24, 20)
        Me.TxtVis.TabIndex = 33
        Me.TxtVis.Visible = False
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.TxtVisN)
        Me.GroupBox2.Controls.Add(Me.TxtVisS)
        Me.GroupBox2.Location = New System.Drawing.Point(8, 40)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(144, 48)
        Me.GroupBox2.TabIndex = 32
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Visible"
        '
        'TxtVisN
        '
        Me.TxtVisN.Location = New System.Drawing.Point(80, 24)
        Me.TxtVisN.Name = "TxtVisN"
        Me.TxtVisN.Size = New System.Drawing.Size(40, 16)
        Me.TxtVisN.TabIndex = 1
        Me.TxtVisN.Text = "N"
        '
        'TxtVisS
        '
        Me.TxtVisS.Location = New System.Drawing.Point(16, 24)
        Me.TxtVisS.Name = "TxtVisS"
        Me.TxtVisS.Size = New System.Drawing.Size(40, 16)
        Me.TxtVisS.TabIndex = 0
        Me.TxtVisS.Text = "S"
        '
        'TxtOrden
        '
        Me.TxtOrden.Location = New System.Drawing.Point(168, 216)
        Me.TxtOrden.Name = "TxtOrden"
        Me.TxtOrden.Size = New System.Drawing.Size(40, 20)
        Me.TxtOrden.TabIndex = 27
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(8, 216)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(160, 16)
        Me.Label2.TabIndex = 28
        Me.Label2.Text = "Orden de intros (deberá salir)"
        '
        'TxtDefecto
        '
        Me.TxtDefecto.Location = New System.Drawing.Point(120, 184)
        Me.TxtDefecto.Name = "TxtDefecto"
        Me.TxtDefecto.Size = New System.Drawing.Size(152, 20)
        Me.TxtDefecto.TabIndex = 25
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(8, 184)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(96, 16)
        Me.Label1.TabIndex = 26
        Me.Label1.Text = "Texto por defecto"
        '
        'Label18
        '
        Me.Label18.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label18.Location = New System.Drawing.Point(8, 8)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(40, 16)
        Me.Label18.TabIndex = 46
        Me.Label18.Text = "Pos"
        '
        'TabPage3
        '
        Me.TabPage3.Controls.Add(Me.BotAviso)
        Me.TabPage3.Controls.Add(Me.Label33)
        Me.TabPage3.Controls.Add(Me.BotTab)
        Me.TabPage3.Controls.Add(Me.BotFta)
        Me.TabPage3.Controls.Add(Me.BotFti)
        Me.TabPage3.Controls.Add(Me.BotFno)
        Me.TabPage3.Controls.Add(Me.Label32)
        Me.TabPage3.Controls.Add(Me.Label29)
        Me.TabPage3.Controls.Add(Me.BotAct)
        Me.TabPage3.Controls.Add(Me.Label26)
        Me.TabPage3.Controls.Add(Me.BotCof)
        Me.TabPage3.Controls.Add(Me.Label27)
        Me.TabPage3.Controls.Add(Me.BotCol)
        Me.TabPage3.Controls.Add(Me.Label13)
        Me.TabPage3.Controls.Add(Me.BotTver)
        Me.TabPage3.Controls.Add(Me.BotThor)
        Me.TabPage3.Controls.Add(Me.Label16)
        Me.TabPage3.Controls.Add(Me.Label17)
        Me.TabPage3.Controls.Add(Me.BotVer)
        Me.TabPage3.Controls.Add(Me.BotHor)
        Me.TabPage3.Controls.Add(Me.Label19)
        Me.TabPage3.Controls.Add(Me.Label20)
        Me.TabPage3.Controls.Add(Me.Label21)
        Me.TabPage3.Controls.Add(Me.BotVis)
        Me.TabPage3.Controls.Add(Me.GroupBox3)
        Me.TabPage3.Controls.Add(Me.BotOrden)
        Me.TabPage3.Controls.Add(Me.Label9)
        Me.TabPage3.Controls.Add(Me.BotTexto)
        Me.TabPage3.Controls.Add(Me.Label8)
        Me.TabPage3.Location = New System.Drawing.Point(4, 22)
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.Size = New System.Drawing.Size(368, 373)
        Me.TabPage3.TabIndex = 2
        Me.TabPage3.Text = "Botón"
        '
        'BotAviso
        '
        Me.BotAviso.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BotAviso.Location = New System.Drawing.Point(48, 304)
        Me.BotAviso.Name = "BotAviso"
        Me.BotAviso.Size = New System.Drawing.Size(272, 22)
        Me.BotAviso.TabIndex = 78
        '
        'Label33
        '
        Me.Label33.Location = New System.Drawing.Point(8, 152)
        Me.Label33.Name = "Label33"
        Me.Label33.Size = New System.Drawing.Size(120, 16)
        Me.Label33.TabIndex = 76
        Me.Label33.Text = "Pestaña  (deberá salir)"
        '
        'BotTab
        '
        Me.BotTab.Location = New System.Drawing.Point(128, 152)
        Me.BotTab.Name = "BotTab"
        Me.BotTab.Size = New System.Drawing.Size(24, 20)
        Me.BotTab.TabIndex = 72
        '
        'BotFta
        '
        Me.BotFta.Location = New System.Drawing.Point(304, 120)
        Me.BotFta.Name = "BotFta"
        Me.BotFta.Size = New System.Drawing.Size(24, 20)
        Me.BotFta.TabIndex = 71
        '
        'BotFti
        '
        Me.BotFti.Location = New System.Drawing.Point(280, 120)
        Me.BotFti.Name = "BotFti"
        Me.BotFti.Size = New System.Drawing.Size(16, 20)
        Me.BotFti.TabIndex = 70
        '
        'BotFno
        '
        Me.BotFno.Location = New System.Drawing.Point(120, 120)
        Me.BotFno.Name = "BotFno"
        Me.BotFno.Size = New System.Drawing.Size(152, 20)
        Me.BotFno.TabIndex = 68
        '
        'Label32
        '
        Me.Label32.Location = New System.Drawing.Point(8, 120)
        Me.Label32.Name = "Label32"
        Me.Label32.Size = New System.Drawing.Size(104, 16)
        Me.Label32.TabIndex = 69
        Me.Label32.Text = "Fuente/tipo/tamaño"
        '
        'Label29
        '
        Me.Label29.Location = New System.Drawing.Point(232, 56)
        Me.Label29.Name = "Label29"
        Me.Label29.Size = New System.Drawing.Size(40, 16)
        Me.Label29.TabIndex = 67
        Me.Label29.Text = "Activo"
        '
        'BotAct
        '
        Me.BotAct.Location = New System.Drawing.Point(280, 56)
        Me.BotAct.Name = "BotAct"
        Me.BotAct.Size = New System.Drawing.Size(24, 20)
        Me.BotAct.TabIndex = 66
        '
        'Label26
        '
        Me.Label26.Location = New System.Drawing.Point(112, 96)
        Me.Label26.Name = "Label26"
        Me.Label26.Size = New System.Drawing.Size(64, 16)
        Me.Label26.TabIndex = 65
        Me.Label26.Text = "Color fondo"
        '
        'BotCof
        '
        Me.BotCof.Location = New System.Drawing.Point(176, 96)
        Me.BotCof.Name = "BotCof"
        Me.BotCof.Size = New System.Drawing.Size(24, 20)
        Me.BotCof.TabIndex = 64
        '
        'Label27
        '
        Me.Label27.Location = New System.Drawing.Point(8, 96)
        Me.Label27.Name = "Label27"
        Me.Label27.Size = New System.Drawing.Size(56, 16)
        Me.Label27.TabIndex = 63
        Me.Label27.Text = "Color letra"
        '
        'BotCol
        '
        Me.BotCol.Location = New System.Drawing.Point(72, 96)
        Me.BotCol.Name = "BotCol"
        Me.BotCol.Size = New System.Drawing.Size(24, 20)
        Me.BotCol.TabIndex = 62
        '
        'Label13
        '
        Me.Label13.Location = New System.Drawing.Point(232, 8)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(24, 16)
        Me.Label13.TabIndex = 61
        Me.Label13.Text = "Hor"
        '
        'BotTver
        '
        Me.BotTver.Location = New System.Drawing.Point(320, 8)
        Me.BotTver.Name = "BotTver"
        Me.BotTver.Size = New System.Drawing.Size(32, 20)
        Me.BotTver.TabIndex = 60
        '
        'BotThor
        '
        Me.BotThor.Location = New System.Drawing.Point(256, 8)
        Me.BotThor.Name = "BotThor"
        Me.BotThor.Size = New System.Drawing.Size(32, 20)
        Me.BotThor.TabIndex = 59
        '
        'Label16
        '
        Me.Label16.Location = New System.Drawing.Point(296, 8)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(32, 16)
        Me.Label16.TabIndex = 58
        Me.Label16.Text = "Ver"
        '
        'Label17
        '
        Me.Label17.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label17.Location = New System.Drawing.Point(192, 8)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(40, 16)
        Me.Label17.TabIndex = 57
        Me.Label17.Text = "Tam"
        '
        'BotVer
        '
        Me.BotVer.Location = New System.Drawing.Point(144, 8)
        Me.BotVer.Name = "BotVer"
        Me.BotVer.Size = New System.Drawing.Size(32, 20)
        Me.BotVer.TabIndex = 55
        '
        'BotHor
        '
        Me.BotHor.Location = New System.Drawing.Point(80, 8)
        Me.BotHor.Name = "BotHor"
        Me.BotHor.Size = New System.Drawing.Size(32, 20)
        Me.BotHor.TabIndex = 54
        '
        'Label19
        '
        Me.Label19.Location = New System.Drawing.Point(120, 8)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(32, 16)
        Me.Label19.TabIndex = 53
        Me.Label19.Text = "Ver"
        '
        'Label20
        '
        Me.Label20.Location = New System.Drawing.Point(48, 8)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(24, 16)
        Me.Label20.TabIndex = 52
        Me.Label20.Text = "Hor"
        '
        'Label21
        '
        Me.Label21.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label21.Location = New System.Drawing.Point(8, 8)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(32, 16)
        Me.Label21.TabIndex = 56
        Me.Label21.Text = "Pos"
        '
        'BotVis
        '
        Me.BotVis.Location = New System.Drawing.Point(168, 56)
        Me.BotVis.Name = "BotVis"
        Me.BotVis.Size = New System.Drawing.Size(24, 20)
        Me.BotVis.TabIndex = 35
        Me.BotVis.Visible = False
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.BotVisN)
        Me.GroupBox3.Controls.Add(Me.BotVisS)
        Me.GroupBox3.Location = New System.Drawing.Point(8, 40)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(144, 48)
        Me.GroupBox3.TabIndex = 34
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Visible"
        '
        'BotVisN
        '
        Me.BotVisN.Location = New System.Drawing.Point(80, 24)
        Me.BotVisN.Name = "BotVisN"
        Me.BotVisN.Size = New System.Drawing.Size(40, 16)
        Me.BotVisN.TabIndex = 1
        Me.BotVisN.Text = "N"
        '
        'BotVisS
        '
        Me.BotVisS.Location = New System.Drawing.Point(16, 24)
        Me.BotVisS.Name = "BotVisS"
        Me.BotVisS.Size = New System.Drawing.Size(40, 16)
        Me.BotVisS.TabIndex = 0
        Me.BotVisS.Text = "S"
        '
        'BotOrden
        '
        Me.BotOrden.Location = New System.Drawing.Point(184, 216)
        Me.BotOrden.Name = "BotOrden"
        Me.BotOrden.Size = New System.Drawing.Size(40, 20)
        Me.BotOrden.TabIndex = 32
        '
        'Label9
        '
        Me.Label9.Location = New System.Drawing.Point(8, 216)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(168, 16)
        Me.Label9.TabIndex = 33
        Me.Label9.Text = "Orden de botones (deberá salir)"
        '
        'BotTexto
        '
        Me.BotTexto.Location = New System.Drawing.Point(100, 184)
        Me.BotTexto.Name = "BotTexto"
        Me.BotTexto.Size = New System.Drawing.Size(252, 20)
        Me.BotTexto.TabIndex = 30
        Me.BotTexto.Text = "Texto"
        '
        'Label8
        '
        Me.Label8.Location = New System.Drawing.Point(8, 184)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(88, 16)
        Me.Label8.TabIndex = 31
        Me.Label8.Text = "Texto del Botón"
        '
        'CopiarPosXTax
        '
        Me.CopiarPosXTax.Location = New System.Drawing.Point(224, 78)
        Me.CopiarPosXTax.Name = "CopiarPosXTax"
        Me.CopiarPosXTax.Size = New System.Drawing.Size(76, 40)
        Me.CopiarPosXTax.TabIndex = 78
        Me.CopiarPosXTax.Text = "Copiar PosX TamX"
        '
        'PegarPosXTamX
        '
        Me.PegarPosXTamX.Location = New System.Drawing.Point(303, 80)
        Me.PegarPosXTamX.Name = "PegarPosXTamX"
        Me.PegarPosXTamX.Size = New System.Drawing.Size(81, 40)
        Me.PegarPosXTamX.TabIndex = 79
        Me.PegarPosXTamX.Text = "Pegar PosX TamX"
        '
        'Amedida
        '
        Me.Amedida.Controls.Add(Me.AmedidaN)
        Me.Amedida.Controls.Add(Me.AmedidaS)
        Me.Amedida.Location = New System.Drawing.Point(16, 115)
        Me.Amedida.Name = "Amedida"
        Me.Amedida.Size = New System.Drawing.Size(144, 48)
        Me.Amedida.TabIndex = 80
        Me.Amedida.TabStop = False
        Me.Amedida.Text = "Amedida"
        '
        'AmedidaN
        '
        Me.AmedidaN.Location = New System.Drawing.Point(80, 24)
        Me.AmedidaN.Name = "AmedidaN"
        Me.AmedidaN.Size = New System.Drawing.Size(40, 16)
        Me.AmedidaN.TabIndex = 1
        Me.AmedidaN.Text = "N"
        '
        'AmedidaS
        '
        Me.AmedidaS.Location = New System.Drawing.Point(16, 24)
        Me.AmedidaS.Name = "AmedidaS"
        Me.AmedidaS.Size = New System.Drawing.Size(40, 16)
        Me.AmedidaS.TabIndex = 0
        Me.AmedidaS.Text = "S"
        '
        'Diseny
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.BackColor = System.Drawing.Color.Wheat
        Me.ClientSize = New System.Drawing.Size(392, 573)
        Me.Controls.Add(Me.Amedida)
        Me.Controls.Add(Me.PegarPosXTamX)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.CopiarPosXTax)
        Me.Controls.Add(Me.PanCon)
        Me.Controls.Add(Me.Paso)
        Me.Controls.Add(Me.VisNormal)
        Me.Controls.Add(Me.HabilitaTodo)
        Me.Controls.Add(Me.VisualizaTodo)
        Me.Controls.Add(Me.MasY)
        Me.Controls.Add(Me.MenosY)
        Me.Controls.Add(Me.MasX)
        Me.Controls.Add(Me.MenosX)
        Me.Controls.Add(Me.Graba)
        Me.Location = New System.Drawing.Point(800, 0)
        Me.Name = "Diseny"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Diseñador"
        Me.TopMost = True
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage1.PerformLayout()
        Me.Groupbox1.ResumeLayout(False)
        Me.TabPage2.ResumeLayout(False)
        Me.TabPage2.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.TabPage3.ResumeLayout(False)
        Me.TabPage3.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.Amedida.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
