Partial Class FR_IMPRIMIR
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FR_IMPRIMIR))
        Me.Tab1 = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.Filtro = New System.Windows.Forms.TextBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Buscar_Impresora = New System.Windows.Forms.Button()
        Me.AsignarImp_Xtodos = New System.Windows.Forms.Button()
        Me.AsignarImp = New System.Windows.Forms.Button()
        Me.Vista_Previa = New System.Windows.Forms.Button()
        Me.Salir = New System.Windows.Forms.Button()
        Me.ImprimirSalir = New System.Windows.Forms.Button()
        Me.Imprimir = New System.Windows.Forms.Button()
        Me.PagFin = New System.Windows.Forms.TextBox()
        Me.PagIni = New System.Windows.Forms.TextBox()
        Me.Copias = New System.Windows.Forms.TextBox()
        Me.Titulo = New System.Windows.Forms.TextBox()
        Me.Impresora = New System.Windows.Forms.TextBox()
        Me.Listado = New System.Windows.Forms.TextBox()
        Me.LisCtr = New System.Windows.Forms.TextBox()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.CrPanta = New CrystalDecisions.Windows.Forms.CrystalReportViewer()
        Me.TabPage3 = New System.Windows.Forms.TabPage()
        Me.RDL_Ultimo_Vista_Previa = New System.Windows.Forms.Button()
        Me.RDL_Primero_Vista_Previa = New System.Windows.Forms.Button()
        Me.RDL_Siguiente_Vista_Previa = New System.Windows.Forms.Button()
        Me.RDL_Anterior_Vista_Previa = New System.Windows.Forms.Button()
        Me.Rdl_Registro = New System.Windows.Forms.TextBox()
        Me.Cr = New Microsoft.Reporting.WinForms.ReportViewer()
        Me.TabPage4 = New System.Windows.Forms.TabPage()
        Me.Orden = New System.Windows.Forms.ListBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.TxtFormulas = New System.Windows.Forms.TextBox()
        Me.TxtCondiciones = New System.Windows.Forms.TextBox()
        Me.LblDesa = New System.Windows.Forms.Label()
        Me.Vaciar_RPTS = New System.Windows.Forms.Button()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.TextosN = New System.Windows.Forms.RadioButton()
        Me.TextosS = New System.Windows.Forms.RadioButton()
        Me.Documento1 = New System.Windows.Forms.GroupBox()
        Me.ValoraPRECIO = New System.Windows.Forms.RadioButton()
        Me.ValoraPVP = New System.Windows.Forms.RadioButton()
        Me.ValoraN = New System.Windows.Forms.RadioButton()
        Me.ValoraS = New System.Windows.Forms.RadioButton()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.Ayuda_Excel = New System.Windows.Forms.Button()
        Me.Conf_Export = New System.Windows.Forms.Button()
        Me.Exportar_Tab = New System.Windows.Forms.Button()
        Me.Exportar_PDF = New System.Windows.Forms.Button()
        Me.Exportar_Word = New System.Windows.Forms.Button()
        Me.Exporta_Xls = New System.Windows.Forms.Button()
        Me.CarpetaExp = New System.Windows.Forms.Button()
        Me.Abre_Fic = New System.Windows.Forms.CheckBox()
        Me.Fic_Exportar = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.TabPage5 = New System.Windows.Forms.TabPage()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.Enviar_ema = New System.Windows.Forms.Button()
        Me.Mensaje = New System.Windows.Forms.TextBox()
        Me.Email = New System.Windows.Forms.TextBox()
        Me.Asunto = New System.Windows.Forms.TextBox()
        Me.Enviar_Listado_Amedida = New System.Windows.Forms.Button()
        Me.Tab1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.TabPage3.SuspendLayout()
        Me.TabPage4.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.Documento1.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.TabPage5.SuspendLayout()
        Me.SuspendLayout()
        '
        'Tab1
        '
        Me.Tab1.Controls.Add(Me.TabPage1)
        Me.Tab1.Controls.Add(Me.TabPage2)
        Me.Tab1.Controls.Add(Me.TabPage3)
        Me.Tab1.Controls.Add(Me.TabPage4)
        Me.Tab1.Controls.Add(Me.TabPage5)
        Me.Tab1.ItemSize = New System.Drawing.Size(63, 21)
        Me.Tab1.Location = New System.Drawing.Point(0, -1)
        Me.Tab1.Name = "Tab1"
        Me.Tab1.SelectedIndex = 0
        Me.Tab1.Size = New System.Drawing.Size(1008, 702)
        Me.Tab1.TabIndex = 0
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.Enviar_Listado_Amedida)
        Me.TabPage1.Controls.Add(Me.Filtro)
        Me.TabPage1.Controls.Add(Me.Label12)
        Me.TabPage1.Controls.Add(Me.Label11)
        Me.TabPage1.Controls.Add(Me.Label10)
        Me.TabPage1.Controls.Add(Me.Label9)
        Me.TabPage1.Controls.Add(Me.Label8)
        Me.TabPage1.Controls.Add(Me.Label7)
        Me.TabPage1.Controls.Add(Me.Label6)
        Me.TabPage1.Controls.Add(Me.Buscar_Impresora)
        Me.TabPage1.Controls.Add(Me.AsignarImp_Xtodos)
        Me.TabPage1.Controls.Add(Me.AsignarImp)
        Me.TabPage1.Controls.Add(Me.Vista_Previa)
        Me.TabPage1.Controls.Add(Me.Salir)
        Me.TabPage1.Controls.Add(Me.ImprimirSalir)
        Me.TabPage1.Controls.Add(Me.Imprimir)
        Me.TabPage1.Controls.Add(Me.PagFin)
        Me.TabPage1.Controls.Add(Me.PagIni)
        Me.TabPage1.Controls.Add(Me.Copias)
        Me.TabPage1.Controls.Add(Me.Titulo)
        Me.TabPage1.Controls.Add(Me.Impresora)
        Me.TabPage1.Controls.Add(Me.Listado)
        Me.TabPage1.Controls.Add(Me.LisCtr)
        Me.TabPage1.Location = New System.Drawing.Point(4, 25)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(1000, 673)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Listados"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'Filtro
        '
        Me.Filtro.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.Filtro.Location = New System.Drawing.Point(335, 40)
        Me.Filtro.Name = "Filtro"
        Me.Filtro.Size = New System.Drawing.Size(70, 20)
        Me.Filtro.TabIndex = 22
        Me.Filtro.Text = "Filtro"
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold)
        Me.Label12.Location = New System.Drawing.Point(670, 541)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(19, 20)
        Me.Label12.TabIndex = 21
        Me.Label12.Text = "a"
        '
        'Label11
        '
        Me.Label11.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold)
        Me.Label11.Location = New System.Drawing.Point(584, 541)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(45, 20)
        Me.Label11.TabIndex = 20
        Me.Label11.Text = "Pag."
        '
        'Label10
        '
        Me.Label10.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold)
        Me.Label10.Location = New System.Drawing.Point(464, 541)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(64, 20)
        Me.Label10.TabIndex = 19
        Me.Label10.Text = "Copias"
        '
        'Label9
        '
        Me.Label9.Location = New System.Drawing.Point(264, 565)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(619, 100)
        Me.Label9.TabIndex = 18
        Me.Label9.Text = resources.GetString("Label9.Text")
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold)
        Me.Label8.Location = New System.Drawing.Point(24, 541)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(53, 20)
        Me.Label8.TabIndex = 17
        Me.Label8.Text = "Título"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold)
        Me.Label7.Location = New System.Drawing.Point(408, 8)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(90, 20)
        Me.Label7.TabIndex = 16
        Me.Label7.Text = "Impresora"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold)
        Me.Label6.Location = New System.Drawing.Point(28, 8)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(135, 20)
        Me.Label6.TabIndex = 15
        Me.Label6.Text = "Nombre Listado"
        '
        'Buscar_Impresora
        '
        Me.Buscar_Impresora.Image = CType(resources.GetObject("Buscar_Impresora.Image"), System.Drawing.Image)
        Me.Buscar_Impresora.Location = New System.Drawing.Point(496, 8)
        Me.Buscar_Impresora.Name = "Buscar_Impresora"
        Me.Buscar_Impresora.Size = New System.Drawing.Size(32, 24)
        Me.Buscar_Impresora.TabIndex = 14
        Me.Buscar_Impresora.UseVisualStyleBackColor = True
        '
        'AsignarImp_Xtodos
        '
        Me.AsignarImp_Xtodos.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.AsignarImp_Xtodos.Location = New System.Drawing.Point(136, 573)
        Me.AsignarImp_Xtodos.Name = "AsignarImp_Xtodos"
        Me.AsignarImp_Xtodos.Size = New System.Drawing.Size(104, 72)
        Me.AsignarImp_Xtodos.TabIndex = 13
        Me.AsignarImp_Xtodos.Text = "Características listado XTODOS"
        Me.AsignarImp_Xtodos.UseVisualStyleBackColor = True
        '
        'AsignarImp
        '
        Me.AsignarImp.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.AsignarImp.Location = New System.Drawing.Point(24, 573)
        Me.AsignarImp.Name = "AsignarImp"
        Me.AsignarImp.Size = New System.Drawing.Size(104, 72)
        Me.AsignarImp.TabIndex = 12
        Me.AsignarImp.Text = "Características listado USUARIO"
        Me.AsignarImp.UseVisualStyleBackColor = True
        '
        'Vista_Previa
        '
        Me.Vista_Previa.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.Vista_Previa.Location = New System.Drawing.Point(173, 8)
        Me.Vista_Previa.Name = "Vista_Previa"
        Me.Vista_Previa.Size = New System.Drawing.Size(86, 24)
        Me.Vista_Previa.TabIndex = 11
        Me.Vista_Previa.Text = "Vista Previa"
        Me.Vista_Previa.UseVisualStyleBackColor = True
        '
        'Salir
        '
        Me.Salir.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.Salir.Location = New System.Drawing.Point(272, 8)
        Me.Salir.Name = "Salir"
        Me.Salir.Size = New System.Drawing.Size(131, 23)
        Me.Salir.TabIndex = 10
        Me.Salir.Text = "Salir sin imprimir (ESC)"
        Me.Salir.UseVisualStyleBackColor = True
        '
        'ImprimirSalir
        '
        Me.ImprimirSalir.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.ImprimirSalir.Location = New System.Drawing.Point(656, 8)
        Me.ImprimirSalir.Name = "ImprimirSalir"
        Me.ImprimirSalir.Size = New System.Drawing.Size(120, 24)
        Me.ImprimirSalir.TabIndex = 9
        Me.ImprimirSalir.Text = "Imprimir y Salir (F10)"
        Me.ImprimirSalir.UseVisualStyleBackColor = True
        '
        'Imprimir
        '
        Me.Imprimir.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.Imprimir.Location = New System.Drawing.Point(536, 8)
        Me.Imprimir.Name = "Imprimir"
        Me.Imprimir.Size = New System.Drawing.Size(104, 24)
        Me.Imprimir.TabIndex = 8
        Me.Imprimir.Text = "Imprimir"
        Me.Imprimir.UseVisualStyleBackColor = True
        '
        'PagFin
        '
        Me.PagFin.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.PagFin.Location = New System.Drawing.Point(696, 541)
        Me.PagFin.Name = "PagFin"
        Me.PagFin.Size = New System.Drawing.Size(24, 20)
        Me.PagFin.TabIndex = 7
        '
        'PagIni
        '
        Me.PagIni.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.PagIni.Location = New System.Drawing.Point(640, 541)
        Me.PagIni.Name = "PagIni"
        Me.PagIni.Size = New System.Drawing.Size(24, 20)
        Me.PagIni.TabIndex = 6
        '
        'Copias
        '
        Me.Copias.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.Copias.Location = New System.Drawing.Point(536, 541)
        Me.Copias.Name = "Copias"
        Me.Copias.Size = New System.Drawing.Size(24, 20)
        Me.Copias.TabIndex = 5
        '
        'Titulo
        '
        Me.Titulo.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.Titulo.Location = New System.Drawing.Point(80, 541)
        Me.Titulo.Name = "Titulo"
        Me.Titulo.Size = New System.Drawing.Size(368, 20)
        Me.Titulo.TabIndex = 4
        '
        'Impresora
        '
        Me.Impresora.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.Impresora.Location = New System.Drawing.Point(408, 40)
        Me.Impresora.Name = "Impresora"
        Me.Impresora.Size = New System.Drawing.Size(368, 20)
        Me.Impresora.TabIndex = 3
        '
        'Listado
        '
        Me.Listado.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.Listado.Location = New System.Drawing.Point(30, 40)
        Me.Listado.Name = "Listado"
        Me.Listado.Size = New System.Drawing.Size(300, 20)
        Me.Listado.TabIndex = 2
        '
        'LisCtr
        '
        Me.LisCtr.Location = New System.Drawing.Point(300, 160)
        Me.LisCtr.Name = "LisCtr"
        Me.LisCtr.Size = New System.Drawing.Size(29, 22)
        Me.LisCtr.TabIndex = 0
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.CrPanta)
        Me.TabPage2.Location = New System.Drawing.Point(4, 25)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(1000, 673)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "Vista Previa CR"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'CrPanta
        '
        Me.CrPanta.ActiveViewIndex = -1
        Me.CrPanta.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.CrPanta.Cursor = System.Windows.Forms.Cursors.Default
        Me.CrPanta.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CrPanta.Location = New System.Drawing.Point(3, 3)
        Me.CrPanta.Name = "CrPanta"
        Me.CrPanta.ShowCloseButton = False
        Me.CrPanta.ShowGotoPageButton = False
        Me.CrPanta.ShowGroupTreeButton = False
        Me.CrPanta.ShowParameterPanelButton = False
        Me.CrPanta.Size = New System.Drawing.Size(994, 667)
        Me.CrPanta.TabIndex = 0
        Me.CrPanta.ToolPanelView = CrystalDecisions.Windows.Forms.ToolPanelViewType.None
        '
        'TabPage3
        '
        Me.TabPage3.Controls.Add(Me.RDL_Ultimo_Vista_Previa)
        Me.TabPage3.Controls.Add(Me.RDL_Primero_Vista_Previa)
        Me.TabPage3.Controls.Add(Me.RDL_Siguiente_Vista_Previa)
        Me.TabPage3.Controls.Add(Me.RDL_Anterior_Vista_Previa)
        Me.TabPage3.Controls.Add(Me.Rdl_Registro)
        Me.TabPage3.Controls.Add(Me.Cr)
        Me.TabPage3.Location = New System.Drawing.Point(4, 25)
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.Size = New System.Drawing.Size(1000, 673)
        Me.TabPage3.TabIndex = 2
        Me.TabPage3.Text = "Vista Previa RB"
        Me.TabPage3.UseVisualStyleBackColor = True
        '
        'RDL_Ultimo_Vista_Previa
        '
        Me.RDL_Ultimo_Vista_Previa.Location = New System.Drawing.Point(674, 104)
        Me.RDL_Ultimo_Vista_Previa.Name = "RDL_Ultimo_Vista_Previa"
        Me.RDL_Ultimo_Vista_Previa.Size = New System.Drawing.Size(81, 23)
        Me.RDL_Ultimo_Vista_Previa.TabIndex = 18
        Me.RDL_Ultimo_Vista_Previa.Text = "-->>"
        Me.RDL_Ultimo_Vista_Previa.UseVisualStyleBackColor = True
        '
        'RDL_Primero_Vista_Previa
        '
        Me.RDL_Primero_Vista_Previa.Location = New System.Drawing.Point(580, 104)
        Me.RDL_Primero_Vista_Previa.Name = "RDL_Primero_Vista_Previa"
        Me.RDL_Primero_Vista_Previa.Size = New System.Drawing.Size(81, 23)
        Me.RDL_Primero_Vista_Previa.TabIndex = 17
        Me.RDL_Primero_Vista_Previa.Text = "<<--"
        Me.RDL_Primero_Vista_Previa.UseVisualStyleBackColor = True
        '
        'RDL_Siguiente_Vista_Previa
        '
        Me.RDL_Siguiente_Vista_Previa.Location = New System.Drawing.Point(676, 72)
        Me.RDL_Siguiente_Vista_Previa.Name = "RDL_Siguiente_Vista_Previa"
        Me.RDL_Siguiente_Vista_Previa.Size = New System.Drawing.Size(81, 23)
        Me.RDL_Siguiente_Vista_Previa.TabIndex = 16
        Me.RDL_Siguiente_Vista_Previa.Text = "-->"
        Me.RDL_Siguiente_Vista_Previa.UseVisualStyleBackColor = True
        '
        'RDL_Anterior_Vista_Previa
        '
        Me.RDL_Anterior_Vista_Previa.Location = New System.Drawing.Point(582, 72)
        Me.RDL_Anterior_Vista_Previa.Name = "RDL_Anterior_Vista_Previa"
        Me.RDL_Anterior_Vista_Previa.Size = New System.Drawing.Size(81, 23)
        Me.RDL_Anterior_Vista_Previa.TabIndex = 15
        Me.RDL_Anterior_Vista_Previa.Text = "<--"
        Me.RDL_Anterior_Vista_Previa.UseVisualStyleBackColor = True
        '
        'Rdl_Registro
        '
        Me.Rdl_Registro.Location = New System.Drawing.Point(621, 39)
        Me.Rdl_Registro.Name = "Rdl_Registro"
        Me.Rdl_Registro.Size = New System.Drawing.Size(108, 22)
        Me.Rdl_Registro.TabIndex = 14
        '
        'Cr
        '
        Me.Cr.Location = New System.Drawing.Point(0, 0)
        Me.Cr.Name = "Cr"
        Me.Cr.Size = New System.Drawing.Size(900, 600)
        Me.Cr.TabIndex = 0
        '
        'TabPage4
        '
        Me.TabPage4.Controls.Add(Me.Orden)
        Me.TabPage4.Controls.Add(Me.Label4)
        Me.TabPage4.Controls.Add(Me.Label3)
        Me.TabPage4.Controls.Add(Me.TxtFormulas)
        Me.TabPage4.Controls.Add(Me.TxtCondiciones)
        Me.TabPage4.Controls.Add(Me.LblDesa)
        Me.TabPage4.Controls.Add(Me.Vaciar_RPTS)
        Me.TabPage4.Controls.Add(Me.Panel2)
        Me.TabPage4.Controls.Add(Me.Panel1)
        Me.TabPage4.Location = New System.Drawing.Point(4, 25)
        Me.TabPage4.Name = "TabPage4"
        Me.TabPage4.Size = New System.Drawing.Size(1000, 673)
        Me.TabPage4.TabIndex = 3
        Me.TabPage4.Text = "Utilidades"
        Me.TabPage4.UseVisualStyleBackColor = True
        '
        'Orden
        '
        Me.Orden.FormattingEnabled = True
        Me.Orden.ItemHeight = 16
        Me.Orden.Location = New System.Drawing.Point(614, 72)
        Me.Orden.Name = "Orden"
        Me.Orden.Size = New System.Drawing.Size(164, 404)
        Me.Orden.TabIndex = 23
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(611, 43)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(149, 16)
        Me.Label4.TabIndex = 22
        Me.Label4.Text = "Campos de ordenación"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(623, 17)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(136, 16)
        Me.Label3.TabIndex = 21
        Me.Label3.Text = "ORDENAR LISTADO"
        '
        'TxtFormulas
        '
        Me.TxtFormulas.Location = New System.Drawing.Point(40, 522)
        Me.TxtFormulas.Name = "TxtFormulas"
        Me.TxtFormulas.Size = New System.Drawing.Size(402, 22)
        Me.TxtFormulas.TabIndex = 20
        '
        'TxtCondiciones
        '
        Me.TxtCondiciones.Location = New System.Drawing.Point(43, 491)
        Me.TxtCondiciones.Name = "TxtCondiciones"
        Me.TxtCondiciones.Size = New System.Drawing.Size(402, 22)
        Me.TxtCondiciones.TabIndex = 19
        '
        'LblDesa
        '
        Me.LblDesa.AutoSize = True
        Me.LblDesa.Location = New System.Drawing.Point(148, 470)
        Me.LblDesa.Name = "LblDesa"
        Me.LblDesa.Size = New System.Drawing.Size(99, 16)
        Me.LblDesa.TabIndex = 18
        Me.LblDesa.Text = "DESARROLLO"
        '
        'Vaciar_RPTS
        '
        Me.Vaciar_RPTS.Location = New System.Drawing.Point(99, 415)
        Me.Vaciar_RPTS.Name = "Vaciar_RPTS"
        Me.Vaciar_RPTS.Size = New System.Drawing.Size(408, 48)
        Me.Vaciar_RPTS.TabIndex = 17
        Me.Vaciar_RPTS.Text = "Vaciar listados cargados en memoria RAM"
        Me.Vaciar_RPTS.UseVisualStyleBackColor = True
        '
        'Panel2
        '
        Me.Panel2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel2.Controls.Add(Me.GroupBox1)
        Me.Panel2.Controls.Add(Me.Documento1)
        Me.Panel2.Controls.Add(Me.Label2)
        Me.Panel2.Location = New System.Drawing.Point(3, 277)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(602, 132)
        Me.Panel2.TabIndex = 15
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.TextosN)
        Me.GroupBox1.Controls.Add(Me.TextosS)
        Me.GroupBox1.Location = New System.Drawing.Point(313, 45)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(269, 69)
        Me.GroupBox1.TabIndex = 16
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Imprime Texto1 y Texto2 artículos"
        '
        'TextosN
        '
        Me.TextosN.AutoSize = True
        Me.TextosN.Location = New System.Drawing.Point(69, 40)
        Me.TextosN.Name = "TextosN"
        Me.TextosN.Size = New System.Drawing.Size(36, 20)
        Me.TextosN.TabIndex = 1
        Me.TextosN.TabStop = True
        Me.TextosN.Text = "N"
        Me.TextosN.UseVisualStyleBackColor = True
        '
        'TextosS
        '
        Me.TextosS.AutoSize = True
        Me.TextosS.Location = New System.Drawing.Point(21, 41)
        Me.TextosS.Name = "TextosS"
        Me.TextosS.Size = New System.Drawing.Size(35, 20)
        Me.TextosS.TabIndex = 0
        Me.TextosS.TabStop = True
        Me.TextosS.Text = "S"
        Me.TextosS.UseVisualStyleBackColor = True
        '
        'Documento1
        '
        Me.Documento1.Controls.Add(Me.ValoraPRECIO)
        Me.Documento1.Controls.Add(Me.ValoraPVP)
        Me.Documento1.Controls.Add(Me.ValoraN)
        Me.Documento1.Controls.Add(Me.ValoraS)
        Me.Documento1.Location = New System.Drawing.Point(16, 40)
        Me.Documento1.Name = "Documento1"
        Me.Documento1.Size = New System.Drawing.Size(269, 74)
        Me.Documento1.TabIndex = 15
        Me.Documento1.TabStop = False
        Me.Documento1.Text = "Valora Documento"
        '
        'ValoraPRECIO
        '
        Me.ValoraPRECIO.AutoSize = True
        Me.ValoraPRECIO.Location = New System.Drawing.Point(175, 40)
        Me.ValoraPRECIO.Name = "ValoraPRECIO"
        Me.ValoraPRECIO.Size = New System.Drawing.Size(65, 20)
        Me.ValoraPRECIO.TabIndex = 3
        Me.ValoraPRECIO.TabStop = True
        Me.ValoraPRECIO.Text = "Precio"
        Me.ValoraPRECIO.UseVisualStyleBackColor = True
        '
        'ValoraPVP
        '
        Me.ValoraPVP.AutoSize = True
        Me.ValoraPVP.Location = New System.Drawing.Point(114, 40)
        Me.ValoraPVP.Name = "ValoraPVP"
        Me.ValoraPVP.Size = New System.Drawing.Size(53, 20)
        Me.ValoraPVP.TabIndex = 2
        Me.ValoraPVP.TabStop = True
        Me.ValoraPVP.Text = "PVP"
        Me.ValoraPVP.UseVisualStyleBackColor = True
        '
        'ValoraN
        '
        Me.ValoraN.AutoSize = True
        Me.ValoraN.Location = New System.Drawing.Point(69, 40)
        Me.ValoraN.Name = "ValoraN"
        Me.ValoraN.Size = New System.Drawing.Size(36, 20)
        Me.ValoraN.TabIndex = 1
        Me.ValoraN.TabStop = True
        Me.ValoraN.Text = "N"
        Me.ValoraN.UseVisualStyleBackColor = True
        '
        'ValoraS
        '
        Me.ValoraS.AutoSize = True
        Me.ValoraS.Location = New System.Drawing.Point(21, 41)
        Me.ValoraS.Name = "ValoraS"
        Me.ValoraS.Size = New System.Drawing.Size(35, 20)
        Me.ValoraS.TabIndex = 0
        Me.ValoraS.TabStop = True
        Me.ValoraS.Text = "S"
        Me.ValoraS.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(44, 12)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(423, 16)
        Me.Label2.TabIndex = 14
        Me.Label2.Text = "Impresión documentos (presupuestos, pedidos, albaranes y facturas) "
        '
        'Panel1
        '
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel1.Controls.Add(Me.Ayuda_Excel)
        Me.Panel1.Controls.Add(Me.Conf_Export)
        Me.Panel1.Controls.Add(Me.Exportar_Tab)
        Me.Panel1.Controls.Add(Me.Exportar_PDF)
        Me.Panel1.Controls.Add(Me.Exportar_Word)
        Me.Panel1.Controls.Add(Me.Exporta_Xls)
        Me.Panel1.Controls.Add(Me.CarpetaExp)
        Me.Panel1.Controls.Add(Me.Abre_Fic)
        Me.Panel1.Controls.Add(Me.Fic_Exportar)
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Controls.Add(Me.Label5)
        Me.Panel1.Location = New System.Drawing.Point(3, 17)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(602, 251)
        Me.Panel1.TabIndex = 14
        '
        'Ayuda_Excel
        '
        Me.Ayuda_Excel.Image = CType(resources.GetObject("Ayuda_Excel.Image"), System.Drawing.Image)
        Me.Ayuda_Excel.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Ayuda_Excel.Location = New System.Drawing.Point(367, 160)
        Me.Ayuda_Excel.Name = "Ayuda_Excel"
        Me.Ayuda_Excel.Size = New System.Drawing.Size(124, 70)
        Me.Ayuda_Excel.TabIndex = 21
        Me.Ayuda_Excel.Text = "Ayuda EXCEL"
        Me.Ayuda_Excel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.Ayuda_Excel.UseVisualStyleBackColor = True
        '
        'Conf_Export
        '
        Me.Conf_Export.Location = New System.Drawing.Point(203, 164)
        Me.Conf_Export.Name = "Conf_Export"
        Me.Conf_Export.Size = New System.Drawing.Size(124, 70)
        Me.Conf_Export.TabIndex = 20
        Me.Conf_Export.Text = "Confirgurar exportación EXCEL"
        Me.Conf_Export.UseVisualStyleBackColor = True
        '
        'Exportar_Tab
        '
        Me.Exportar_Tab.Location = New System.Drawing.Point(43, 160)
        Me.Exportar_Tab.Name = "Exportar_Tab"
        Me.Exportar_Tab.Size = New System.Drawing.Size(124, 70)
        Me.Exportar_Tab.TabIndex = 19
        Me.Exportar_Tab.Text = "Formato compatible EXCEL"
        Me.Exportar_Tab.UseVisualStyleBackColor = True
        '
        'Exportar_PDF
        '
        Me.Exportar_PDF.Location = New System.Drawing.Point(367, 106)
        Me.Exportar_PDF.Name = "Exportar_PDF"
        Me.Exportar_PDF.Size = New System.Drawing.Size(124, 48)
        Me.Exportar_PDF.TabIndex = 18
        Me.Exportar_PDF.Text = "Exportar a PDF"
        Me.Exportar_PDF.UseVisualStyleBackColor = True
        '
        'Exportar_Word
        '
        Me.Exportar_Word.Location = New System.Drawing.Point(203, 106)
        Me.Exportar_Word.Name = "Exportar_Word"
        Me.Exportar_Word.Size = New System.Drawing.Size(124, 48)
        Me.Exportar_Word.TabIndex = 17
        Me.Exportar_Word.Text = "Exportar a WORD"
        Me.Exportar_Word.UseVisualStyleBackColor = True
        '
        'Exporta_Xls
        '
        Me.Exporta_Xls.Location = New System.Drawing.Point(43, 106)
        Me.Exporta_Xls.Name = "Exporta_Xls"
        Me.Exporta_Xls.Size = New System.Drawing.Size(124, 48)
        Me.Exporta_Xls.TabIndex = 16
        Me.Exporta_Xls.Text = "Exportar a EXCEL"
        Me.Exporta_Xls.UseVisualStyleBackColor = True
        '
        'CarpetaExp
        '
        Me.CarpetaExp.Location = New System.Drawing.Point(451, 44)
        Me.CarpetaExp.Name = "CarpetaExp"
        Me.CarpetaExp.Size = New System.Drawing.Size(124, 23)
        Me.CarpetaExp.TabIndex = 15
        Me.CarpetaExp.Text = "Guardar como"
        Me.CarpetaExp.UseVisualStyleBackColor = True
        '
        'Abre_Fic
        '
        Me.Abre_Fic.AutoSize = True
        Me.Abre_Fic.Checked = True
        Me.Abre_Fic.CheckState = System.Windows.Forms.CheckState.Checked
        Me.Abre_Fic.Location = New System.Drawing.Point(43, 79)
        Me.Abre_Fic.Name = "Abre_Fic"
        Me.Abre_Fic.Size = New System.Drawing.Size(261, 20)
        Me.Abre_Fic.TabIndex = 14
        Me.Abre_Fic.Text = "Abrir el fichero al finalizar la exportación"
        Me.Abre_Fic.UseVisualStyleBackColor = True
        '
        'Fic_Exportar
        '
        Me.Fic_Exportar.Location = New System.Drawing.Point(43, 45)
        Me.Fic_Exportar.Name = "Fic_Exportar"
        Me.Fic_Exportar.Size = New System.Drawing.Size(402, 22)
        Me.Fic_Exportar.TabIndex = 13
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(40, 26)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(100, 16)
        Me.Label1.TabIndex = 12
        Me.Label1.Text = "Fichero destino"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold)
        Me.Label5.Location = New System.Drawing.Point(180, 14)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(186, 20)
        Me.Label5.TabIndex = 11
        Me.Label5.Text = "EXPORTAR LISTADO"
        '
        'TabPage5
        '
        Me.TabPage5.Controls.Add(Me.Label15)
        Me.TabPage5.Controls.Add(Me.Label14)
        Me.TabPage5.Controls.Add(Me.Label13)
        Me.TabPage5.Controls.Add(Me.Enviar_ema)
        Me.TabPage5.Controls.Add(Me.Mensaje)
        Me.TabPage5.Controls.Add(Me.Email)
        Me.TabPage5.Controls.Add(Me.Asunto)
        Me.TabPage5.Location = New System.Drawing.Point(4, 25)
        Me.TabPage5.Name = "TabPage5"
        Me.TabPage5.Size = New System.Drawing.Size(1000, 673)
        Me.TabPage5.TabIndex = 4
        Me.TabPage5.Text = "Email"
        Me.TabPage5.UseVisualStyleBackColor = True
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Location = New System.Drawing.Point(69, 232)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(66, 16)
        Me.Label15.TabIndex = 14
        Me.Label15.Text = "Mensaje :"
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Location = New System.Drawing.Point(79, 174)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(55, 16)
        Me.Label14.TabIndex = 13
        Me.Label14.Text = "Asunto :"
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Location = New System.Drawing.Point(88, 107)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(48, 16)
        Me.Label13.TabIndex = 12
        Me.Label13.Text = "Email :"
        '
        'Enviar_ema
        '
        Me.Enviar_ema.Image = CType(resources.GetObject("Enviar_ema.Image"), System.Drawing.Image)
        Me.Enviar_ema.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.Enviar_ema.Location = New System.Drawing.Point(154, 56)
        Me.Enviar_ema.Name = "Enviar_ema"
        Me.Enviar_ema.Size = New System.Drawing.Size(131, 23)
        Me.Enviar_ema.TabIndex = 11
        Me.Enviar_ema.Text = "Mandar Email"
        Me.Enviar_ema.UseVisualStyleBackColor = True
        '
        'Mensaje
        '
        Me.Mensaje.Location = New System.Drawing.Point(154, 232)
        Me.Mensaje.Multiline = True
        Me.Mensaje.Name = "Mensaje"
        Me.Mensaje.Size = New System.Drawing.Size(774, 195)
        Me.Mensaje.TabIndex = 2
        '
        'Email
        '
        Me.Email.Location = New System.Drawing.Point(154, 107)
        Me.Email.Name = "Email"
        Me.Email.Size = New System.Drawing.Size(774, 22)
        Me.Email.TabIndex = 1
        '
        'Asunto
        '
        Me.Asunto.Location = New System.Drawing.Point(154, 174)
        Me.Asunto.Name = "Asunto"
        Me.Asunto.Size = New System.Drawing.Size(774, 22)
        Me.Asunto.TabIndex = 0
        '
        'Enviar_Listado_Amedida
        '
        Me.Enviar_Listado_Amedida.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!)
        Me.Enviar_Listado_Amedida.Location = New System.Drawing.Point(791, 7)
        Me.Enviar_Listado_Amedida.Name = "Enviar_Listado_Amedida"
        Me.Enviar_Listado_Amedida.Size = New System.Drawing.Size(120, 24)
        Me.Enviar_Listado_Amedida.TabIndex = 24
        Me.Enviar_Listado_Amedida.Text = "*Enviar Listado*"
        Me.Enviar_Listado_Amedida.UseVisualStyleBackColor = True
        '
        'FR_IMPRIMIR
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.ClientSize = New System.Drawing.Size(1008, 701)
        Me.Controls.Add(Me.Tab1)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!)
        Me.KeyPreview = True
        Me.Name = "FR_IMPRIMIR"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Imprimir"
        Me.Tab1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage1.PerformLayout()
        Me.TabPage2.ResumeLayout(False)
        Me.TabPage3.ResumeLayout(False)
        Me.TabPage3.PerformLayout()
        Me.TabPage4.ResumeLayout(False)
        Me.TabPage4.PerformLayout()
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.Documento1.ResumeLayout(False)
        Me.Documento1.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.TabPage5.ResumeLayout(False)
        Me.TabPage5.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

End Class
