Imports System.Runtime.InteropServices
Imports Microsoft.Win32
Imports Gma.QrCodeNet.Encoding
Imports Gma.QrCodeNet.Encoding.Windows.Forms
Imports System.Drawing
Imports Microsoft.ReportingServices


Partial Public Class FR_INICIO
    Inherits System.Windows.Forms.Form

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FR_INICIO))
        Me.BuscaEmpresa = New System.Windows.Forms.OpenFileDialog()
        Me.Iconos = New System.Windows.Forms.ImageList(Me.components)
        Me.Label1 = New System.Windows.Forms.Label()
        Me.LblUSU = New System.Windows.Forms.Label()
        Me.LblPAS = New System.Windows.Forms.Label()
        Me.USUARIO = New System.Windows.Forms.TextBox()
        Me.PASSWORD = New System.Windows.Forms.TextBox()
        Me.Nueva = New System.Windows.Forms.Button()
        Me.Buscar_Empresa = New System.Windows.Forms.Button()
        Me.Abriendo = New System.Windows.Forms.Label()
        Me.CreaConn = New System.Windows.Forms.Button()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.DIG7 = New System.Windows.Forms.Button()
        Me.DIG8 = New System.Windows.Forms.Button()
        Me.DIG9 = New System.Windows.Forms.Button()
        Me.DIG6 = New System.Windows.Forms.Button()
        Me.DIG5 = New System.Windows.Forms.Button()
        Me.DIG4 = New System.Windows.Forms.Button()
        Me.DIG3 = New System.Windows.Forms.Button()
        Me.DIG2 = New System.Windows.Forms.Button()
        Me.DIG1 = New System.Windows.Forms.Button()
        Me.DIG0 = New System.Windows.Forms.Button()
        Me.BORDIG = New System.Windows.Forms.Button()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.VerPassword = New System.Windows.Forms.CheckBox()
        Me.AZAbajo = New System.Windows.Forms.Button()
        Me.AZArriba = New System.Windows.Forms.Button()
        Me.AZDerecha = New System.Windows.Forms.Button()
        Me.AZIzquierda = New System.Windows.Forms.Button()
        Me.Izquierda = New System.Windows.Forms.Button()
        Me.AZBorra = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'Iconos
        '
        Me.Iconos.ImageStream = CType(resources.GetObject("Iconos.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.Iconos.TransparentColor = System.Drawing.Color.White
        Me.Iconos.Images.SetKeyName(0, "")
        Me.Iconos.Images.SetKeyName(1, "")
        Me.Iconos.Images.SetKeyName(2, "")
        Me.Iconos.Images.SetKeyName(3, "")
        Me.Iconos.Images.SetKeyName(4, "")
        Me.Iconos.Images.SetKeyName(5, "")
        Me.Iconos.Images.SetKeyName(6, "")
        Me.Iconos.Images.SetKeyName(7, "")
        Me.Iconos.Images.SetKeyName(8, "")
        Me.Iconos.Images.SetKeyName(9, "")
        Me.Iconos.Images.SetKeyName(10, "")
        Me.Iconos.Images.SetKeyName(11, "")
        Me.Iconos.Images.SetKeyName(12, "")
        Me.Iconos.Images.SetKeyName(13, "")
        Me.Iconos.Images.SetKeyName(14, "")
        Me.Iconos.Images.SetKeyName(15, "")
        Me.Iconos.Images.SetKeyName(16, "")
        Me.Iconos.Images.SetKeyName(17, "")
        Me.Iconos.Images.SetKeyName(18, "")
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.SystemColors.GrayText
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 20.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(4, 10)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(1003, 36)
        Me.Label1.TabIndex = 7
        Me.Label1.Text = "Jalmera  versión  xx.y"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'LblUSU
        '
        Me.LblUSU.Font = New System.Drawing.Font("Microsoft Sans Serif", 13.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblUSU.Location = New System.Drawing.Point(225, 554)
        Me.LblUSU.Name = "LblUSU"
        Me.LblUSU.Size = New System.Drawing.Size(106, 25)
        Me.LblUSU.TabIndex = 2
        Me.LblUSU.Text = "Usuario"
        '
        'LblPAS
        '
        Me.LblPAS.Font = New System.Drawing.Font("Microsoft Sans Serif", 13.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblPAS.Location = New System.Drawing.Point(225, 586)
        Me.LblPAS.Name = "LblPAS"
        Me.LblPAS.Size = New System.Drawing.Size(106, 24)
        Me.LblPAS.TabIndex = 2
        Me.LblPAS.Text = "Password"
        '
        'USUARIO
        '
        Me.USUARIO.BackColor = System.Drawing.Color.Aqua
        Me.USUARIO.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.USUARIO.Location = New System.Drawing.Point(330, 554)
        Me.USUARIO.Name = "USUARIO"
        Me.USUARIO.Size = New System.Drawing.Size(128, 26)
        Me.USUARIO.TabIndex = 1
        '
        'PASSWORD
        '
        Me.PASSWORD.BackColor = System.Drawing.Color.Aqua
        Me.PASSWORD.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.PASSWORD.Location = New System.Drawing.Point(330, 586)
        Me.PASSWORD.Name = "PASSWORD"
        Me.PASSWORD.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.PASSWORD.Size = New System.Drawing.Size(128, 26)
        Me.PASSWORD.TabIndex = 2
        '
        'Nueva
        '
        Me.Nueva.BackColor = System.Drawing.Color.AntiqueWhite
        Me.Nueva.Location = New System.Drawing.Point(613, 575)
        Me.Nueva.Name = "Nueva"
        Me.Nueva.Size = New System.Drawing.Size(128, 32)
        Me.Nueva.TabIndex = 0
        Me.Nueva.TabStop = False
        Me.Nueva.Text = "Crear Empresa"
        Me.Nueva.UseVisualStyleBackColor = False
        '
        'Buscar_Empresa
        '
        Me.Buscar_Empresa.BackColor = System.Drawing.Color.AntiqueWhite
        Me.Buscar_Empresa.Location = New System.Drawing.Point(276, 617)
        Me.Buscar_Empresa.Name = "Buscar_Empresa"
        Me.Buscar_Empresa.Size = New System.Drawing.Size(203, 40)
        Me.Buscar_Empresa.TabIndex = 0
        Me.Buscar_Empresa.TabStop = False
        Me.Buscar_Empresa.Text = "Buscar Empresa"
        Me.Buscar_Empresa.UseVisualStyleBackColor = False
        '
        'Abriendo
        '
        Me.Abriendo.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Abriendo.Location = New System.Drawing.Point(171, 662)
        Me.Abriendo.Name = "Abriendo"
        Me.Abriendo.Size = New System.Drawing.Size(464, 32)
        Me.Abriendo.TabIndex = 5
        Me.Abriendo.Text = "Abriendo empresa"
        Me.Abriendo.Visible = False
        '
        'CreaConn
        '
        Me.CreaConn.BackColor = System.Drawing.Color.AntiqueWhite
        Me.CreaConn.Location = New System.Drawing.Point(613, 621)
        Me.CreaConn.Name = "CreaConn"
        Me.CreaConn.Size = New System.Drawing.Size(128, 32)
        Me.CreaConn.TabIndex = 0
        Me.CreaConn.TabStop = False
        Me.CreaConn.Text = "Crear Conexión SQL"
        Me.CreaConn.UseVisualStyleBackColor = False
        '
        'DIG7
        '
        Me.DIG7.BackColor = System.Drawing.Color.WhiteSmoke
        Me.DIG7.Location = New System.Drawing.Point(10, 543)
        Me.DIG7.Name = "DIG7"
        Me.DIG7.Size = New System.Drawing.Size(35, 35)
        Me.DIG7.TabIndex = 9
        Me.DIG7.Text = "7"
        Me.DIG7.UseVisualStyleBackColor = False
        '
        'DIG8
        '
        Me.DIG8.BackColor = System.Drawing.Color.WhiteSmoke
        Me.DIG8.Location = New System.Drawing.Point(45, 543)
        Me.DIG8.Name = "DIG8"
        Me.DIG8.Size = New System.Drawing.Size(35, 35)
        Me.DIG8.TabIndex = 10
        Me.DIG8.Text = "8"
        Me.DIG8.UseVisualStyleBackColor = False
        '
        'DIG9
        '
        Me.DIG9.BackColor = System.Drawing.Color.WhiteSmoke
        Me.DIG9.Location = New System.Drawing.Point(80, 543)
        Me.DIG9.Name = "DIG9"
        Me.DIG9.Size = New System.Drawing.Size(35, 35)
        Me.DIG9.TabIndex = 11
        Me.DIG9.Text = "9"
        Me.DIG9.UseVisualStyleBackColor = False
        '
        'DIG6
        '
        Me.DIG6.BackColor = System.Drawing.Color.WhiteSmoke
        Me.DIG6.Location = New System.Drawing.Point(80, 578)
        Me.DIG6.Name = "DIG6"
        Me.DIG6.Size = New System.Drawing.Size(35, 34)
        Me.DIG6.TabIndex = 8
        Me.DIG6.Text = "6"
        Me.DIG6.UseVisualStyleBackColor = False
        '
        'DIG5
        '
        Me.DIG5.BackColor = System.Drawing.Color.WhiteSmoke
        Me.DIG5.Location = New System.Drawing.Point(45, 578)
        Me.DIG5.Name = "DIG5"
        Me.DIG5.Size = New System.Drawing.Size(35, 34)
        Me.DIG5.TabIndex = 7
        Me.DIG5.Text = "5"
        Me.DIG5.UseVisualStyleBackColor = False
        '
        'DIG4
        '
        Me.DIG4.BackColor = System.Drawing.Color.WhiteSmoke
        Me.DIG4.Location = New System.Drawing.Point(10, 578)
        Me.DIG4.Name = "DIG4"
        Me.DIG4.Size = New System.Drawing.Size(35, 34)
        Me.DIG4.TabIndex = 6
        Me.DIG4.Text = "4"
        Me.DIG4.UseVisualStyleBackColor = False
        '
        'DIG3
        '
        Me.DIG3.BackColor = System.Drawing.Color.WhiteSmoke
        Me.DIG3.Location = New System.Drawing.Point(80, 612)
        Me.DIG3.Name = "DIG3"
        Me.DIG3.Size = New System.Drawing.Size(35, 36)
        Me.DIG3.TabIndex = 5
        Me.DIG3.Text = "3"
        Me.DIG3.UseVisualStyleBackColor = False
        '
        'DIG2
        '
        Me.DIG2.BackColor = System.Drawing.Color.WhiteSmoke
        Me.DIG2.Location = New System.Drawing.Point(45, 612)
        Me.DIG2.Name = "DIG2"
        Me.DIG2.Size = New System.Drawing.Size(35, 36)
        Me.DIG2.TabIndex = 4
        Me.DIG2.Text = "2"
        Me.DIG2.UseVisualStyleBackColor = False
        '
        'DIG1
        '
        Me.DIG1.BackColor = System.Drawing.Color.WhiteSmoke
        Me.DIG1.Location = New System.Drawing.Point(10, 612)
        Me.DIG1.Name = "DIG1"
        Me.DIG1.Size = New System.Drawing.Size(35, 36)
        Me.DIG1.TabIndex = 3
        Me.DIG1.Text = "1"
        Me.DIG1.UseVisualStyleBackColor = False
        '
        'DIG0
        '
        Me.DIG0.BackColor = System.Drawing.Color.WhiteSmoke
        Me.DIG0.Location = New System.Drawing.Point(10, 648)
        Me.DIG0.Name = "DIG0"
        Me.DIG0.Size = New System.Drawing.Size(35, 34)
        Me.DIG0.TabIndex = 12
        Me.DIG0.Text = "0"
        Me.DIG0.UseVisualStyleBackColor = False
        '
        'BORDIG
        '
        Me.BORDIG.BackColor = System.Drawing.Color.WhiteSmoke
        Me.BORDIG.Location = New System.Drawing.Point(45, 648)
        Me.BORDIG.Name = "BORDIG"
        Me.BORDIG.Size = New System.Drawing.Size(35, 34)
        Me.BORDIG.TabIndex = 13
        Me.BORDIG.Text = "C"
        Me.BORDIG.UseVisualStyleBackColor = False
        '
        'Button1
        '
        Me.Button1.BackColor = System.Drawing.Color.AntiqueWhite
        Me.Button1.Location = New System.Drawing.Point(496, 618)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(91, 40)
        Me.Button1.TabIndex = 0
        Me.Button1.TabStop = False
        Me.Button1.Text = "Activar Config SQLServer"
        Me.Button1.UseVisualStyleBackColor = False
        '
        'VerPassword
        '
        Me.VerPassword.AutoSize = True
        Me.VerPassword.Location = New System.Drawing.Point(287, 589)
        Me.VerPassword.Name = "VerPassword"
        Me.VerPassword.Size = New System.Drawing.Size(42, 17)
        Me.VerPassword.TabIndex = 20
        Me.VerPassword.Text = "Ver"
        Me.VerPassword.UseVisualStyleBackColor = True
        '
        'AZAbajo
        '
        Me.AZAbajo.BackColor = System.Drawing.Color.WhiteSmoke
        Me.AZAbajo.Image = CType(resources.GetObject("AZAbajo.Image"), System.Drawing.Image)
        Me.AZAbajo.Location = New System.Drawing.Point(126, 584)
        Me.AZAbajo.Name = "AZAbajo"
        Me.AZAbajo.Size = New System.Drawing.Size(35, 34)
        Me.AZAbajo.TabIndex = 15
        Me.AZAbajo.UseVisualStyleBackColor = False
        '
        'AZArriba
        '
        Me.AZArriba.BackColor = System.Drawing.Color.WhiteSmoke
        Me.AZArriba.Image = CType(resources.GetObject("AZArriba.Image"), System.Drawing.Image)
        Me.AZArriba.Location = New System.Drawing.Point(126, 549)
        Me.AZArriba.Name = "AZArriba"
        Me.AZArriba.Size = New System.Drawing.Size(35, 35)
        Me.AZArriba.TabIndex = 14
        Me.AZArriba.UseVisualStyleBackColor = False
        '
        'AZDerecha
        '
        Me.AZDerecha.BackColor = System.Drawing.Color.WhiteSmoke
        Me.AZDerecha.Image = CType(resources.GetObject("AZDerecha.Image"), System.Drawing.Image)
        Me.AZDerecha.Location = New System.Drawing.Point(160, 620)
        Me.AZDerecha.Name = "AZDerecha"
        Me.AZDerecha.Size = New System.Drawing.Size(35, 35)
        Me.AZDerecha.TabIndex = 17
        Me.AZDerecha.UseVisualStyleBackColor = False
        '
        'AZIzquierda
        '
        Me.AZIzquierda.BackColor = System.Drawing.Color.WhiteSmoke
        Me.AZIzquierda.Image = CType(resources.GetObject("AZIzquierda.Image"), System.Drawing.Image)
        Me.AZIzquierda.Location = New System.Drawing.Point(121, 620)
        Me.AZIzquierda.Name = "AZIzquierda"
        Me.AZIzquierda.Size = New System.Drawing.Size(35, 35)
        Me.AZIzquierda.TabIndex = 16
        Me.AZIzquierda.UseVisualStyleBackColor = False
        '
        'Izquierda
        '
        Me.Izquierda.BackColor = System.Drawing.Color.WhiteSmoke
        Me.Izquierda.Image = CType(resources.GetObject("Izquierda.Image"), System.Drawing.Image)
        Me.Izquierda.Location = New System.Drawing.Point(121, 484)
        Me.Izquierda.Name = "Izquierda"
        Me.Izquierda.Size = New System.Drawing.Size(35, 35)
        Me.Izquierda.TabIndex = 24
        Me.Izquierda.UseVisualStyleBackColor = False
        '
        'AZBorra
        '
        Me.AZBorra.BackColor = System.Drawing.Color.WhiteSmoke
        Me.AZBorra.Image = CType(resources.GetObject("AZBorra.Image"), System.Drawing.Image)
        Me.AZBorra.Location = New System.Drawing.Point(166, 571)
        Me.AZBorra.Name = "AZBorra"
        Me.AZBorra.Size = New System.Drawing.Size(35, 35)
        Me.AZBorra.TabIndex = 18
        Me.AZBorra.UseVisualStyleBackColor = False
        '
        'FR_INICIO
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.BackColor = System.Drawing.SystemColors.GradientInactiveCaption
        Me.ClientSize = New System.Drawing.Size(1008, 701)
        Me.Controls.Add(Me.AZBorra)
        Me.Controls.Add(Me.AZIzquierda)
        Me.Controls.Add(Me.AZDerecha)
        Me.Controls.Add(Me.AZAbajo)
        Me.Controls.Add(Me.AZArriba)
        Me.Controls.Add(Me.VerPassword)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.DIG0)
        Me.Controls.Add(Me.BORDIG)
        Me.Controls.Add(Me.DIG3)
        Me.Controls.Add(Me.DIG2)
        Me.Controls.Add(Me.DIG1)
        Me.Controls.Add(Me.DIG6)
        Me.Controls.Add(Me.DIG5)
        Me.Controls.Add(Me.DIG4)
        Me.Controls.Add(Me.DIG9)
        Me.Controls.Add(Me.DIG8)
        Me.Controls.Add(Me.DIG7)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.CreaConn)
        Me.Controls.Add(Me.Buscar_Empresa)
        Me.Controls.Add(Me.Nueva)
        Me.Controls.Add(Me.PASSWORD)
        Me.Controls.Add(Me.USUARIO)
        Me.Controls.Add(Me.LblPAS)
        Me.Controls.Add(Me.LblUSU)
        Me.Controls.Add(Me.Abriendo)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Name = "FR_INICIO"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    ''' <summary>
    ''' Sets up the form before its first paint: it scales the form and its designer controls from
    ''' their designer sizes, wires and colours the keypad, clears the sign-in fields and fills
    ''' Favoritos from CONFIG.TXT. FR_INICIO_Paint then reads Favoritos and Primera_Carga to build
    ''' one button per company.
    ''' </summary>
    Private Sub Inicio_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim Vari As String
        Dim Bot As Control
        ' The designer size is captured before the form is resized and serves as the baseline for
        ' every later Resolu call, including those in Paint, so it must be read first.
        PantaOriginalX = Me.Size.Width
        PantaOriginalY = Me.Size.Height
        ' Width goes through Resolu with "X" and height with "Y", both measured against the same
        ' baseline pair, so each axis is scaled on its own.
        Me.Size = New System.Drawing.Size(Resolu(CStr(Me.Size.Width), "X", PantaOriginalX, PantaOriginalY, "FORMSIZE"), Resolu(CStr(Me.Size.Height), "Y", PantaOriginalX, PantaOriginalY, "FORMSIZE"))

        ' This rescales only the designer controls; the company buttons are added later in Paint
        ' and get their own Resolu calls.
        For Each Bot In Me.Controls
            ' Each size and position value is passed to Resolu as a string and scaled on its own
            ' axis, so a control's size and position stay consistent with each other.
            Bot.Size = New System.Drawing.Size(Resolu(CStr(Bot.Size.Width), "X", PantaOriginalX, PantaOriginalY, "NOFUENTESGRANDES"), Resolu(CStr(Bot.Size.Height), "Y", PantaOriginalX, PantaOriginalY, "NOFUENTESGRANDES"))
            Bot.Location = New Drawing.Point(Resolu(CStr(Bot.Location.X), "X", PantaOriginalX, PantaOriginalY, "NOFUENTESGRANDES"), Resolu(CStr(Bot.Location.Y), "Y", PantaOriginalX, PantaOriginalY, "NOFUENTESGRANDES"))
        Next


        ' On a narrow, tall screen the user and password boxes are moved right after scaling.
        If Ancho_Pantalla <= 800 And Alto_Pantalla >= 1280 Then
            ' These offsets are added after the scaling loop, so the 50 and 30 are screen pixels
            ' that Resolu does not scale.
            USUARIO.Location = New Point(USUARIO.Location.X + 50, USUARIO.Location.Y)
            PASSWORD.Location = New Point(PASSWORD.Location.X + 50, PASSWORD.Location.Y)
            VerPassword.Location = New Point(VerPassword.Location.X + 30, VerPassword.Location.Y)
        End If

        ' Primera_Carga set here makes the next Paint take its first-load branch, which builds the
        ' company buttons.
        Primera_Carga = True
        Conexión_erronea = True
        ' All ten digit keys share Digitos_Click; BORDIG is only recoloured here.
        AddHandler Me.DIG0.Click, AddressOf Digitos_Click
        AddHandler Me.DIG1.Click, AddressOf Digitos_Click
        AddHandler Me.DIG2.Click, AddressOf Digitos_Click
        AddHandler Me.DIG3.Click, AddressOf Digitos_Click
        AddHandler Me.DIG4.Click, AddressOf Digitos_Click
        AddHandler Me.DIG5.Click, AddressOf Digitos_Click
        AddHandler Me.DIG6.Click, AddressOf Digitos_Click
        AddHandler Me.DIG7.Click, AddressOf Digitos_Click
        AddHandler Me.DIG8.Click, AddressOf Digitos_Click
        AddHandler Me.DIG9.Click, AddressOf Digitos_Click

        Me.BORDIG.BackColor = Color.LightSteelBlue
        Me.DIG1.BackColor = Color.LightSteelBlue
        Me.DIG2.BackColor = Color.LightSteelBlue
        Me.DIG3.BackColor = Color.LightSteelBlue
        Me.DIG4.BackColor = Color.LightSteelBlue
        Me.DIG5.BackColor = Color.LightSteelBlue
        Me.DIG6.BackColor = Color.LightSteelBlue
        Me.DIG7.BackColor = Color.LightSteelBlue
        Me.DIG8.BackColor = Color.LightSteelBlue
        Me.DIG9.BackColor = Color.LightSteelBlue
        Me.DIG0.BackColor = Color.LightSteelBlue

        ' Paint tests these fields with Nada, so leaving them empty lets it later fill them from
        ' stored or command-line credentials.
        Me.USUARIO.Text = ""
        Me.PASSWORD.Text = ""
        Me.Label1.Text = "Jalmera  versión 11.8"
        ' Crea_Config runs before Abrira_Config is tested, and is called again in the open loop if
        ' the file is missing.
        Call Crea_Config()
        If Abrira_Config Then
            ' Index 0 of Favoritos stays unused, so UBound equals the number of companies, which
            ' Paint relies on.
            i = 0
            ReDim Favoritos(i)
            ' Each Continue Do goes back to FileOpen; Exit Do is reached only after FileOpen
            ' succeeds, so the read loop below always has file number 1 open.
            Do
                Try
                    ' Errors are matched on their Spanish message text: a file in use waits and
                    ' retries, a missing file calls Crea_Config and retries, and any other error
                    ' leaves one empty entry, as without a config.
                    FileOpen(1, "" & WsofysPath & "\CONFIG.TXT", OpenMode.Input)
                Catch ex As Exception

                    If InStr(ex.ToString, "siendo utilizado") <> 0 Then
                        Retardo(1)
                        Continue Do
                    Else
                        If InStr(ex.ToString, "No se pudo encontrar") <> 0 Then
                            Crea_Config()
                            Continue Do
                        End If
                        ' Exit Sub returns before the read loop, so no file is left open on this
                        ' path.
                        ReDim Favoritos(1)
                        Favoritos(1) = ""
                        Exit Sub
                    End If
                End Try
                Exit Do
            Loop

            Do Until EOF(1)
                Vari = LineInput(1)
                ' Lines starting with "-" are skipped, entries containing CONFIG.MDB are never
                ' listed, and kept entries are stored upper-cased.
                If Mid(Vari, 1, 1) <> "-" Then
                    ' Es_Empresa must accept the line and the line must not mention CONFIG.MDB in
                    ' any letter case, because the test is done on the upper-cased text.
                    If Es_Empresa(Vari) And InStr(UCase(Vari), "CONFIG.MDB") = 0 Then
                        i += 1
                        ReDim Preserve Favoritos(i)
                        Favoritos(i) = UCase(Vari)
                    End If
                End If
            Loop
            FileClose(1) ' Cerrar archivo.
        Else
            ' Without a config, one empty entry still yields one company button.
            ReDim Favoritos(1)
            Favoritos(1) = ""
        End If

    End Sub

    ''' <summary>
    ''' On the first paint this builds the company buttons from Favoritos. On later paints it tries
    ''' the stored sign-in. Every paint applies any command-line company and redraws the separator
    ''' line.
    ''' </summary>
    Private Sub FR_INICIO_Paint(sender As Object, e As PaintEventArgs) Handles Me.Paint 'Inserta todas las Empresas y al final crea un pen para pintar una linea separando el Titulo y el dibujo

        Dim Campos() As String
        Dim Vari As String
        Dim Acceso As String
        Dim Bot As MiButton
        Dim PosX As Int16
        Dim PosY As Int16
        Dim FConX As Int16
        Dim ColumnasConX As Int16
        Dim LineasSepY As Int16
        Dim Font_X As Int16
        Dim Tamamx As Int16
        Dim Tamamy As Int16
        Dim NumeroEmp As Int16
        Dim NumEmp As Int16
        Dim Grosor As Int16
        Dim MiLapiz As Pen

        ' Paint runs on every repaint; the flag keeps the company buttons from being added again
        ' each time.
        If Primera_Carga Then
            Primera_Carga = False

            Vari = Config("USUARIO:")

            Me.Text = "Elección de empresa"
            Inicial = "\SOFYSDAT"

            Tamamx = 140
            Tamamy = 55
            Font_X = 14
            PosX = 20
            PosY = 60
            FConX = 20
            ' MarX and MarY are shared with the rest of the form: MarX limits how far a row may
            ' run before it wraps, and MarY limits the rows and places the separator line.
            MarX = 800
            MarY = 450

            ' On screens under 480 wide, both limits drop to a third, so MarX goes from 800 to
            ' about 267 and MarY from 450 to 150, and the row starts at 40.
            If Ancho_Pantalla < 480 Then
                PosX = 40
                FConX = 40
                MarX = MarX / 3
                MarY = MarY / 3
            End If
            ColumnasConX = 20
            LineasSepY = 10
            ' With the single empty entry left by a missing or unreadable config, NumEmp is 1 and
            ' the Case 1 layout applies.
            NumEmp = UBound(Favoritos)

            ' Layout is tuned for one to six companies; seven or more keep the defaults.
            Select Case NumEmp
                ' As the count grows from one to four, the starting X moves left (300, 230, 140,
                ' 40) while the 150 by 80 buttons stay the same size.
                Case 1
                    FConX = 300
                    PosX = FConX
                    PosY = 200
                    Tamamx = 150
                    Tamamy = 80
                    Font_X = 20


                Case 2
                    FConX = 230
                    PosX = FConX
                    PosY = 200
                    Tamamx = 150
                    Tamamy = 80
                    Font_X = 20

                Case 3
                    FConX = 140
                    PosX = FConX
                    PosY = 200
                    Tamamx = 150
                    Tamamy = 80
                    Font_X = 20

                Case 4
                    FConX = 40
                    PosX = FConX
                    PosY = 200
                    Tamamx = 150
                    Tamamy = 80
                    Font_X = 20

                Case 5
                    FConX = 40
                    PosX = FConX
                    PosY = 150
                    Tamamx = 120
                    Tamamy = 50
                    Font_X = 15

                ' Case 6 keeps the default 140 by 55 buttons and font 14; lowering MarX alone
                ' makes it wrap after five buttons.
                Case 6
                    FConX = 20
                    MarX = 700
                    PosX = FConX
                    PosY = 150

            End Select

            ' Each button is placed at the current PosX and PosY in designer units, and Resolu
            ' scales them. The cursor then moves on for the next button.
            For NumeroEmp = 1 To NumEmp
                Bot = New MiButton
                Bot.Name = "Empresa_" & NumeroEmp
                Bot.Location = New Point(Resolu(CStr(PosX), "X", PantaOriginalX, PantaOriginalY, "BOTLOCATION"), Resolu(CStr(PosY), "Y", PantaOriginalX, PantaOriginalY, "BOTLOCATION"))
                Bot.Size = New Size(Resolu(CStr(Tamamx), "X", PantaOriginalX, PantaOriginalY, "BOTSIZE"), Resolu(CStr(Tamamy), "Y", PantaOriginalX, PantaOriginalY, "BOTSIZE"))
                ' With the defaults, each column takes 140 + 20 = 160, and the row wraps once PosX
                ' passes 800 + 20 = 820. That gives six buttons per row, or five when Case 6 sets
                ' MarX to 700.
                PosX = PosX + Tamamx + ColumnasConX

                ' For example, in Case 4 the step is 150 + 20 = 170, so X runs 40, 210, 380, 550,
                ' and the next value of 720 stays under 800 + 40 = 840, so all four share one row.
                If PosX > (MarX + FConX) Then
                    PosX = FConX
                    PosY = PosY + Tamamy + LineasSepY
                End If
                ' Campos comes from the stored upper-cased favourite line, so both the caption and
                ' Acc are upper case.
                Campos = Get_Campos(Favoritos(NumeroEmp))

                Acceso = ""
                ' With two fields, the caption, tooltip and Acc all take field 1; otherwise field
                ' 1 is the caption and field 2 is the tooltip and Acc.
                If UBound(Campos) = 1 Then
                    ToolTip1.SetToolTip(Bot, Campos(1))
                    Acceso = Campos(1)
                    Bot.Acc = Campos(1)
                Else
                    ToolTip1.SetToolTip(Bot, Campos(2))
                    Acceso = Campos(1)
                    Bot.Acc = Campos(2)
                End If
                Bot.Text = Acceso
                Bot.BackColor = Color.LightGreen
                Bot.ForeColor = Color.Black
                Bot.Font = New Font("COURIER NEW", Font_X, FontStyle.Bold)

                Me.Controls.Add(Bot)                                            'Incluye los botones calculados en la tabla dando acceso a dichas empresas
                ' Every company button shares Boton_Click; the buttons differ only in Text, Acc
                ' and the tooltip.
                AddHandler Bot.Click, AddressOf Boton_Click
                ' Boton1 holds the first company button, which the automatic sign-in clicks.
                If NumeroEmp = 1 Then
                    Boton1 = Bot
                End If
                ' Companies past the MarY limit get no button.
                If PosY > MarY Then
                    Exit For
                End If
            Next
            No_Enter = True
            USUARIO.Focus()

        Else
            ' On later repaints, stored credentials are split on commas, the "USUARIO:" prefix is
            ' stripped, and the first company is opened.
            If Nada(USUARIO.Text) = True Then
                ' This branch runs only on a later paint, so Boton1 has already been set by the
                ' first-load branch before PerformClick uses it.
                Vari = Config("USUARIO:")
                If Nada(Vari) = False Then
                    If USUARIO.Text = "" Then
                        Campos = Get_Campos_Coma(Vari)
                        ' The first comma field carries the "USUARIO:" prefix, and the second
                        ' field is taken as the password.
                        USUARIO.Text = Replace(Campos(1), "USUARIO:", "")
                        PASSWORD.Text = Campos(2)
                        Boton1.PerformClick()
                    End If
                End If
            End If
        End If
        ' The Glo_Main values are used only when all three are set, and this check runs on every
        ' paint.
        If Nada(USUARIO.Text) = True Then
            If Glo_MainEmpresa <> "" And Glo_MainUsuario <> "" And Glo_MainPassword <> "" Then
                USUARIO.Text = Glo_MainUsuario
                PASSWORD.Text = Glo_MainPassword
                ' Entra en la empresa nombrada en la línea de órdenes
                For Each Bot In Me.Controls.OfType(Of MiButton)()
                    ' The match ignores case and tries the caption, then the file name taken from
                    ' Acc; Exit For means only the first matching button is clicked.
                    If UCase(Bot.Text) = UCase(Glo_MainEmpresa) Or UCase(Nombre_Fichero(Bot.Acc)) = UCase(Glo_MainEmpresa) Then Bot.PerformClick() : Exit For
                Next
            End If
        End If

        ' With the default MarY of 450 the line sits at 450 + 60 = 510 in designer units, or at
        ' 210 when narrow screens reduce MarY to 150. Resolu scales it after that.
        Grosor = 60
        MiLapiz = New Pen(Color.Black, 3)
        ' The separator is drawn just below MarY, so it follows any change to MarY made above.
        Using Superficie As Graphics = Me.CreateGraphics
            Superficie.DrawLine(MiLapiz, Resolu(CStr(0), "X", PantaOriginalX, PantaOriginalY, "DRAWLINE"), Resolu(CStr(MarY + Grosor), "Y", PantaOriginalX, PantaOriginalY, "DRAWLINE"), Resolu(CStr(Ancho_Pantalla), "X", PantaOriginalX, PantaOriginalY, "DRAWLINE"), Resolu(CStr(MarY + Grosor), "Y", PantaOriginalX, PantaOriginalY, "DRAWLINE"))
        End Using
        MiLapiz.Dispose()
    End Sub


End Class
