' Builds a maintenance screen at run time from one configuration row in DsFRM, chosen by the
' requested screen name. The Load handler reads that row to size and place the form and to add a
' header bar, message labels and tab pages. It also picks a polling timer and creates the labels,
' text boxes, grids, buttons and the optional main list through helper routines. It then checks
' the key fields and the licence, and fills the screen either from the list query (Selecciona) or
' as a blank entry (Scr_Init). Many shared fields are set here, such as Pantalla, Fic, Tabs,
' Hay_Lista, Hay_Reloj and Cargando, and the helpers called later rely on them.
Partial Public Class FR_MANT
    Inherits Form

    ''' <summary>
    ''' The order of steps matters. The configuration row must be found before any layout, and the
    ''' timer is chosen before the controls exist. Labels, texts, grids and buttons come before the
    ''' list. The list query runs only after Manejador and Mk_Normal, and Cargando stays True until
    ''' the last line of the normal path.
    ''' </summary>
    Private Sub FR_MANT_Load(sender As Object, ev As EventArgs) Handles MyBase.Load
        Dim I, A, K, M As Short, E As String, Alab() As String, Wfor() As String
        Dim estfuefrm As String, ElTEXTO As String, YY As String, ZZ As String
        Dim fsize As FontStyle, Rf1, Rf2 As Single
        Dim Encontrado As Boolean, X, Y As Integer, FaceName As String, BotPanel As MiButton

        ' When the screen being opened appears in Pantallas_Ram, the Paint2 mode is switched off
        ' for this load. InStr returns its 1-based position, or 0 when the name is absent.
        If Glo_Sistema_Paint2 AndAlso InStr(Pantallas_Ram, Comm_Pantalla) > 0 Then
            Glo_Sistema_Paint2 = False
        End If
        Cargando = True
        If Glo_Sistema_Paint2 Then
            ' In Paint2 mode the pending send and action strings are saved before the load can
            ' overwrite the shared Comm_ values.
            Sistema_Paint2_Comm_Envio = Comm_Envio
            Sistema_Paint2_Comm_Pantalla_Acciones = Comm_Pantalla_Acciones
        End If
        ' None of these flags is declared in this method. Resetting them here means each load
        ' starts from known values, whatever a previous screen left behind.
        Ejecutando_Acciones_Reloj = False : Esperando_RS232 = False
        Ultimo_Label_Animado = "" : Ultimo_Texto_Animado = "" : Last_OrderBy = ""
        DebePasarPorCero = False : PesoEstable = False
        Si_Va_A = "" : Debe_Ir_A = ""
        ' Each size parameter is read as a percentage adjustment, and 0 means no change. For
        ' example, FormFontSize is later applied as Rf1 * (1 + FormFontSize / 100), so a value of
        ' 25 turns a 12-point base into 15 points.
        FormFontSize = Valor(Par("RESTAMPAN"))
        TxtFontSize = Valor(Par("RESTAMTXT"))
        LblFontSize = Valor(Par("RESTAMLBL"))
        CuaFontSize = Valor(Par("RESTAMCUA"))
        TabFontSize = Valor(Par("RESTAMPES"))
        GridFontSize = Valor(Par("RESTAMLIS"))
        ListaPrinFontSize = Valor(Par("RESTAMLIP"))
        Grids_Con_Botones = "" : Ultima_Select = ""

        Dim FormFactor As Single = 1
        ' The control arrays are cut back to a single slot, so the Add routines rebuild them from
        ' scratch for this screen.
        ReDim MTxt(0), MBot(0), MCua(0), MOpt(0), MCom(0), Fas_Bot(0), MIma(0), IndexIma(0)

        If Glo_Tpv Then Glo_Hoy = ""
        ' These colour codes are strings handed to MiColor, not colour values themselves.
        ColorL_Disable = "504" : ColorF_Disable = "505"
        ColorL_Enable = "506" : ColorF_Enable = "507"

        Permite_ActivaTab_Teclado = True

        OverWriteMode = False
        If Existe_Icono Then
            Me.Icon = i_icono
        End If
        ' A value of -1 means no grid is being edited yet.
        Editando_NumGrid = -1
        Permite_Insertar_Linea = True
        Primera_Carga = True : Pantalla_Limpia = True : TabOcultos = ""
        ' Pantalla drives almost every later branch, and the configuration lookup, timers and
        ' layout all key on this name.
        Pantalla = Comm_Pantalla : IdPantalla = Comm_IdPantalla : Select_Actual = "" : Colores_Listas = ""
        If Not Depura_Men Then Depura("#-LOAD " & Pantalla, False)
        Fic = "" : Loc_Acciones = "" : Datos_ok = False : Datos_ant = False : Buscando = False : Enviando = False
        Es_Alta = False : Es_Modi = False : Textos_En_Pestaña1 = False : Procesando_AbrFrm = False

        'Buscamos los datos de este Formulario en DSFrm
        Fila_Frm = DsFRM.Tables(0).Select("NOMFRM = '" & Pantalla & "'")

        If UBound(Fila_Frm) = -1 Then
            'No existe la pantalla pedida.Si en la programación de la pantalla que llama no puso 
            'bien el nombre, informamos y continuamos, si no le hemos programado intentamos crearle una pantalla basica
            'para que no pare la actividad....
            Carga_Panta_Config(Pantalla, False)
            Fila_Frm = DsFRM.Tables(0).Select("NOMFRM = '" & Pantalla & "'")
            If UBound(Fila_Frm) = -1 Then
                MsgBox("La pantalla " & Pantalla & " no existe", MsgBoxStyle.Critical + MsgBoxStyle.SystemModal, "AVISO")
                Me.Close() : Exit Sub
            End If
        End If

        Teclas = Teclado.Copy

        With Fila_Frm(0)
            'Colocamos la pantalla en su sitio
            If .Item("POSFRM") = "1" Then Me.StartPosition = FormStartPosition.CenterScreen
            If .Item("POSFRM") = "2" Then Me.StartPosition = FormStartPosition.CenterParent
            EstFrm = Cadena(Fila_Frm(0).Item("ESTFRM"))
            TitFrm = Cadena(Fila_Frm(0).Item("TITFRM")) : If Glo_Idioma Then TitFrm = Idioma(TitFrm)


            Fi1Frm = Cadena(Fila_Frm(0).Item("FI1FRM"))
            Fi2Frm = Cadena(Fila_Frm(0).Item("FI2FRM"))

            ' A zero tab font size is replaced by a default. Layout version 11 uses 10 points when
            ' ResolucionX is 1 and 7 points otherwise, and other layouts use 10.
            If TabFontSize = 0 Then 'Nos aseguramos que tenga un tamaño minimo de letra 
                If Version11(EstFrm) Then
                    If ResolucionX = 1 Then ' 1280 x 1024
                        TabFontSize = 10
                    Else
                        TabFontSize = 7
                    End If
                Else
                    TabFontSize = 10
                End If
            End If

            Carga_Iconos(Version11(EstFrm))
            'Conectamos a la conf
            estfuefrm = Cadena(.Item("DATFRM"))
            ' Las Pantallas de Configuracion como DAT_ENL tiene la Cnn de datos y 
            ' para enlazar a las pantallas de mantenimiento necesitamos guardarla
            If estfuefrm <> "" Then Cnn = Genera_Cnn(Cadena(.Item("DATFRM")), "")

            ' The design size from TAXFRM/TAYFRM is kept in PantaOriginalX/Y. Every later Resolu
            ' call in this method passes that pair, so all positions and sizes are converted from
            ' the same design dimensions.
            Tamx = .Item("TAXFRM") : Tamy = .Item("TAYFRM")

            PantaOriginalX = .Item("TAXFRM") : PantaOriginalY = .Item("TAYFRM")
            Me.Size = New System.Drawing.Size(Resolu(Cadena(.Item("TAXFRM")), "X", CInt(PantaOriginalX), CInt(PantaOriginalY), "FORMSIZE"),
                                              Resolu(Cadena(.Item("TAYFRM")), "Y", CInt(PantaOriginalX), CInt(PantaOriginalY), "FORMSIZE"))

            ' A maximized window is brought back to normal when the design is smaller than 1000 by
            ' 600. A 800x600 design, for example, opens normal.
            If Me.WindowState = FormWindowState.Maximized And (PantaOriginalX < 1000 Or PantaOriginalY < 600) Then
                Me.WindowState = FormWindowState.Normal
            End If

            If Pantalla = "U-CAL" Or Pantalla = "TAC-TEC" Then 'Objeto reducido para minimizado 
                ' For U-CAL and TAC-TEC the position comes from Comm_Par1/Comm_Par2, which default
                ' to "10". TAC-TEC passes them through Resolu, while U-CAL uses them raw. Both are
                ' cleared afterwards so the next screen does not pick them up.
                If Nada(Comm_Par1, True) Then Comm_Par1 = "10"
                If Nada(Comm_Par2, True) Then Comm_Par2 = "10"
                If Pantalla = "TAC-TEC" Then
                    X = Resolu(Comm_Par1, "X", CInt(PantaOriginalX), CInt(PantaOriginalY), "FORMLOCATION")
                    Y = Resolu(Comm_Par2, "Y", CInt(PantaOriginalX), CInt(PantaOriginalY), "FORMLOCATION")
                    Me.Location = New System.Drawing.Point(X, Y)
                Else
                    Me.Location = New System.Drawing.Point(Comm_Par1, Comm_Par2)
                End If
                Comm_Par1 = "" : Comm_Par2 = "" : 'Para evitar dejarlo puesto
            Else
                X = Resolu(.Item("POXFRM"), "X", CInt(PantaOriginalX), CInt(PantaOriginalY), "FORMLOCATION")
                Y = Resolu(.Item("POYFRM"), "Y", CInt(PantaOriginalX), CInt(PantaOriginalY), "FORMLOCATION")
                ' Outside development mode, screens whose names start with U-BALPC are placed at
                ' the fixed point (1025, 225) when Monitores reports more than one monitor. This
                ' overrides the configured position.
                If Mid(Pantalla, 1, 7) = "U-BALPC" And Not (Glo_Desarrollo Or Glo_DesarrolloBraletro) Then
                    If Monitores() > 1 Then
                        X = 1025 : Y = 225
                    End If
                End If
                Me.Location = New System.Drawing.Point(X, Y)
            End If

            If Version11(EstFrm) Then
                MiPanel = New Panel  'Creamos un panel en la parte superior donde situar los iconos Min y cerrar
                MiPanel.Name = "MIPANEL"

                ' The header panel is 113 design units high on PRIN screens without tabs and 71
                ' otherwise. On the taller panel FormFactor becomes 1.2, which scales every header
                ' button. The 140x60 button, for example, becomes 168x72 and is placed at panel
                ' width minus 288.
                If Mid(Pantalla, 1, 4) = "PRIN" And Val(.Item("TABFRM")) = 0 Then
                    MiPanel.Size = New System.Drawing.Size(Me.Size.Width, Resolu(113, "Y", CInt(PantaOriginalX), CInt(PantaOriginalY), "TEXTSIZE"))
                    FormFactor = 1.2
                Else
                    MiPanel.Size = New System.Drawing.Size(Me.Size.Width, Resolu(71, "Y", CInt(PantaOriginalX), CInt(PantaOriginalY), "TEXTSIZE"))
                End If
                MiPanel.Location = New System.Drawing.Point(0, 0)
                MiPanel.BackColor = MiColor("801", "", Pantalla)

                'Añadimos Botones de minimizar y salir de pantalla
                If Pantalla <> "U-PIST-CLU" Then
                    If Pantalla = Pantalla_Inicial Then 'Menu principal enlace a Acerca de 02/10/2022
                        BotPanel = New MiButton
                        BotPanel.Text = "Acerca de"
                        BotPanel.BackColor = MiColor("801", "", Pantalla)
                        BotPanel.ForeColor = Color.White
                        BotPanel.Size = New Size(110 * FormFactor, 60 * FormFactor)
                        BotPanel.Location = New Point(MiPanel.Size.Width - 350 * FormFactor, 25 * FormFactor)
                        BotPanel.Font = New Font("ARIAL", Resolu(8 * FormFactor, "X", CInt(PantaOriginalX), CInt(PantaOriginalY), "FONTSIZE"), FontStyle.Regular)
                        BotPanel.TextAlign = ContentAlignment.MiddleCenter
                        BotPanel.FlatStyle = FlatStyle.Flat
                        BotPanel.FlatAppearance.BorderSize = 0
                        ToolTip1.SetToolTip(BotPanel, BotPanel.Nombre & ":Acerca de Jalmera")
                        MiPanel.Controls.Add(BotPanel)
                        ' The link target is stored in Enl and the button shares the generic
                        ' Boton_Click handler, so it opens U-ACERCADE like any configured link
                        ' button.
                        BotPanel.Enl = "U-ACERCADE" : BotPanel.Name = "ACERCADE" : BotPanel.Nombre = "ACERCADE"
                        AddHandler BotPanel.Click, AddressOf Boton_Click
                    End If
                    BotPanel = New MiButton
                    BotPanel.Text = "Asist.Online"
                    BotPanel.BackColor = MiColor("801", "", Pantalla)
                    BotPanel.ForeColor = Color.White
                    BotPanel.Size = New Size(140 * FormFactor, 60 * FormFactor)
                    BotPanel.Location = New Point(MiPanel.Size.Width - 240 * FormFactor, 25 * FormFactor)
                    BotPanel.Font = New Font("ARIAL", Resolu(8 * FormFactor, "X", CInt(PantaOriginalX), CInt(PantaOriginalY), "FONTSIZE"), FontStyle.Regular)
                    BotPanel.TextAlign = ContentAlignment.MiddleCenter
                    BotPanel.FlatStyle = FlatStyle.Flat
                    BotPanel.FlatAppearance.BorderSize = 0
                    ToolTip1.SetToolTip(BotPanel, BotPanel.Nombre & ":Ayuda Online Braletro Informática")
                    MiPanel.Controls.Add(BotPanel)
                    AddHandler BotPanel.Click, AddressOf Asistencia_Online
                    ' The button is still created and handled on U-USUPAS and is only hidden
                    ' there.
                    If Pantalla = "U-USUPAS" Then BotPanel.Visible = False ' No le permitimos para seguridad
                    BotPanel = New MiButton
                    BotPanel.Text = "_"
                    BotPanel.BackColor = MiColor("801", "", Pantalla)
                    BotPanel.ForeColor = Color.White
                    BotPanel.Location = New Point(MiPanel.Size.Width - 100 * FormFactor, 5 * FormFactor)
                    BotPanel.Size = New Size(30 * FormFactor, 60 * FormFactor)
                    BotPanel.Font = New Font("ARIAL", Resolu(20 * FormFactor, "X", CInt(PantaOriginalX), CInt(PantaOriginalY), "FONTSIZE"), FontStyle.Regular)
                    BotPanel.TextAlign = ContentAlignment.MiddleCenter
                    BotPanel.FlatStyle = FlatStyle.Flat
                    BotPanel.FlatAppearance.BorderSize = 0
                    MiPanel.Controls.Add(BotPanel)
                    ToolTip1.SetToolTip(BotPanel, BotPanel.Nombre & ":Minimizar " & Pantalla)
                    AddHandler BotPanel.Click, AddressOf MinimizaMe

                    BotPanel = New MiButton
                    BotPanel.Text = "X"
                    BotPanel.BackColor = MiColor("801", "", Pantalla)
                    BotPanel.ForeColor = Color.White
                    BotPanel.Location = New Point(MiPanel.Size.Width - 50 * FormFactor, 15 * FormFactor)
                    BotPanel.Size = New Size(30 * FormFactor, 60 * FormFactor)
                    BotPanel.Font = New Font("ARIAL", Resolu(18 * FormFactor, "X", CInt(PantaOriginalX), CInt(PantaOriginalY), "FONTSIZE"), FontStyle.Regular)
                    BotPanel.TextAlign = ContentAlignment.MiddleCenter
                    BotPanel.FlatStyle = FlatStyle.Flat
                    BotPanel.FlatAppearance.BorderSize = 0
                    ToolTip1.SetToolTip(BotPanel, BotPanel.Nombre & ":Salir de " & Pantalla)
                    MiPanel.Controls.Add(BotPanel)
                    AddHandler BotPanel.Click, AddressOf SalirMe
                    Dim PrintBraletro As New PictureBox
                    ' The logo comes from the Base64 string T_Logo. It is a square whose side is
                    ' 80 design units on the Y scale, and its left edge sits 50 pixels left of the
                    ' panel's centre.
                    PrintBraletro.Image = Base64_Imagen(T_Logo)
                    PrintBraletro.SizeMode = PictureBoxSizeMode.StretchImage
                    PrintBraletro.Size = New Size(Resolu(80, "Y", CInt(PantaOriginalX), CInt(PantaOriginalY), "BOTSIZE"), Resolu(80, "Y", CInt(PantaOriginalX), CInt(PantaOriginalY), "BOTSIZE"))
                    PrintBraletro.Location = New Point(-50 + MiPanel.Size.Width / 2, 0)
                    PrintBraletro.BackColor = Color.Black
                    PrintBraletro.Name = "NUEVOLOGO"
                    MiPanel.Controls.Add(PrintBraletro)
                End If
                LblMenBraletro1 = New MiLabel
                LblMenBraletro1.Nombre = "LBL_MENSOFYS"
                LblMenBraletro1.Name = LblMenBraletro1.Nombre
                LblMenBraletro1.Text = ""
                LblMenBraletro1.ForeColor = Color.White
                LblMenBraletro1.BackColor = MiColor("801", "", Pantalla)
                LblMenBraletro1.Font = New Font("ARIAL", Resolu(6, "X", CInt(PantaOriginalX), CInt(PantaOriginalY), "FONTSIZE"), FontStyle.Regular)
                ' Screens wider than 1.6:1 (1920/1080 is about 1.78) put the message labels higher
                ' in the header than screens at 4:3 or 5:4.
                If (Ancho_Pantalla / Alto_Pantalla) > 1.6 Then
                    LblMenBraletro1.Location = New Point(10, 10)
                Else
                    LblMenBraletro1.Location = New Point(10, 20)
                End If
                LblMenBraletro1.Size = New Size(Me.Width - 10, 25)
                MiPanel.Controls.Add(LblMenBraletro1)

                LblMenBraletro2 = New MiLabel
                LblMenBraletro2.Nombre = "LBL_MENSOFYS2"
                LblMenBraletro2.Name = LblMenBraletro2.Nombre
                LblMenBraletro2.Text = "" : LblMenBraletro2.TextAlign = ContentAlignment.BottomLeft
                LblMenBraletro2.ForeColor = Color.White
                LblMenBraletro2.BackColor = MiColor("801", "", Pantalla)
                LblMenBraletro2.Font = New Font("ARIAL", Resolu(5, "X", CInt(PantaOriginalX), CInt(PantaOriginalY), "FONTSIZE"), FontStyle.Regular)
                If (Ancho_Pantalla / Alto_Pantalla) > 1.6 Then
                    LblMenBraletro2.Location = New Point(10, Resolu(10, "Y", CInt(PantaOriginalX), CInt(PantaOriginalY), "LBLLOCATION"))
                    ' The second label is about half the form width, narrowed by 70 or 50 pixels
                    ' so it stays clear of the centred logo.
                    LblMenBraletro2.Size = New Size(Me.Width / 2 - 70, 50)
                Else
                    LblMenBraletro2.Location = New Point(10, Resolu(5, "Y", CInt(PantaOriginalX), CInt(PantaOriginalY), "LBLLOCATION"))
                    LblMenBraletro2.Size = New Size(Me.Width / 2 - 50, 50)
                End If
                MiPanel.Controls.Add(LblMenBraletro2)
                ' Mouse and double-click events on the header panel are routed to the form's own
                ' handlers, because the panel covers the top of the form.
                Me.Controls.Add(MiPanel)
                AddHandler MiPanel.MouseDown, AddressOf Me.ObjetoMouseDown
                AddHandler MiPanel.MouseUp, AddressOf Me.ObjetoMouseUp
                AddHandler MiPanel.MouseMove, AddressOf Me.ObjetoMouseMove
                AddHandler MiPanel.DoubleClick, AddressOf Me.MiPanel_DoubleClick
            End If

            'Recupera el reloj desde fuera
            Quitar_Reloj_AlSalir = False : Hay_Reloj = False


            AddHandler Me.TextChanged, AddressOf Me_Text_TextChanged

            Titulo_Pantalla("") 'Le damos el titulo con variable.
            If Not Nada(.Item("COLFRM"), False) Then Me.ForeColor = MiColor(.Item("COLFRM"), ":COLFRM", Pantalla)
            If Not Nada(.Item("COFFRM"), False) Then Me.BackColor = MiColor(.Item("COFFRM"), ":COFFRM", Pantalla)
            ' Under layout version 11 the configured background colour from COFFRM is overridden
            ' by colour code 803.
            If Version11(EstFrm) Then Me.BackColor = MiColor("803", "", Pantalla)
            Fic = Cadena(.Item("FICFRM"))
            Lfic = Len(Fic)
            ' The file named in FICFRM must exist as a table in Clv. If it does not, the user is
            ' only warned here, and the key checks further down use the same table.
            If Fic <> "" Then
                If Clv.Tables.IndexOf(Fic) = -1 Then
                    MsgBox("AVISO: El fichero " & Fic & " no está definido correctamente", MsgBoxStyle.Critical + MsgBoxStyle.SystemModal)
                End If
            End If

            ' The row in DsFRM is changed in place, so later loads of this screen find "1" there.
            ' This load has already read POSFRM above.
            If Nada(.Item("POSFRM"), False) Then .Item("POSFRM") = "1" 'Para que nunca este uno blanco

            ' Msg1 and Msg2 each take half the design width minus 30 and sit side by side near the
            ' bottom. For a 1024x768 design, each is 482 wide, Msg1 is at x 20 and Msg2 at x 522,
            ' both at y 702 (768 minus 66).
            Msg1.Size = New System.Drawing.Size(Resolu(.Item("TAXFRM") / 2 - 30, "X", CInt(PantaOriginalX), CInt(PantaOriginalY), "TEXTSIZE"), Resolu(30, "Y", CInt(PantaOriginalX), CInt(PantaOriginalY), "TEXTSIZE"))
            Msg1.TabStop = False ' No pare en el
            Msg2.Size = New System.Drawing.Size(Resolu(.Item("TAXFRM") / 2 - 30, "X", CInt(PantaOriginalX), CInt(PantaOriginalY), "TEXTSIZE"), Resolu(30, "Y", CInt(PantaOriginalX), CInt(PantaOriginalY), "TEXTSIZE"))
            ' Both message labels get the same scaled size taken from Msg2's current font. Msg2 is
            ' drawn bold so the two can be told apart.
            Rf1 = Resolu(Msg2.Font.Size, "X", CInt(PantaOriginalX), CInt(PantaOriginalY), "TXTFONTSIZE")
            Msg1.Font = New Font(Msg2.Font.Name, Rf1, FontStyle.Regular)
            Msg2.Font = New Font(Msg2.Font.Name, Rf1, FontStyle.Bold)

            Msg2.TabStop = False ' No pare en el


            If Valor(.Item("TAYFRM")) >= 700 Then
                Msg1.Location = New System.Drawing.Point(Resolu(20, "X", CInt(PantaOriginalX), CInt(PantaOriginalY), "TEXTLOCATION"), Resolu(Fila_Frm(0).Item("TAYFRM") - 66, "Y", CInt(PantaOriginalX), CInt(PantaOriginalY), "TEXTLOCATION"))
                Msg2.Location = New System.Drawing.Point(Resolu(10 + Fila_Frm(0).Item("TAXFRM") / 2, "X", CInt(PantaOriginalX), CInt(PantaOriginalY), "TEXTLOCATION"), Resolu(Fila_Frm(0).Item("TAYFRM") - 66, "Y", CInt(PantaOriginalX), CInt(PantaOriginalY), "TEXTLOCATION"))
            Else
                Msg1.Location = New System.Drawing.Point(Resolu(20, "X", CInt(PantaOriginalX), CInt(PantaOriginalY), "TEXTLOCATION"), Resolu(Fila_Frm(0).Item("TAYFRM") - 60, "Y", CInt(PantaOriginalX), CInt(PantaOriginalY), "TEXTLOCATION"))
                Msg2.Location = New System.Drawing.Point(Resolu(10 + Fila_Frm(0).Item("TAXFRM") / 2, "X", CInt(PantaOriginalX), CInt(PantaOriginalY), "TEXTLOCATION"), Resolu(Fila_Frm(0).Item("TAYFRM") - 60, "Y", CInt(PantaOriginalX), CInt(PantaOriginalY), "TEXTLOCATION"))
            End If

            ' Ponemos a la panta de Conf un reloj que vaya actualizando por si cambian las Config de Usuario
            If Fila_Frm(0).Item("NOMFRM") = "U-PED-PREF" Then
                Hay_Reloj = True
                Reloj = New System.Windows.Forms.Timer()
                Reloj.Interval = 60000
                Reloj.Start()
                Quitar_Reloj_AlSalir = True
                AddHandler Reloj.Tick, AddressOf Reloj_Tick
            End If
            If Fila_Frm(0).Item("NOMFRM") = "U-CON-DOMI" Then
                Hay_Reloj = True
                Reloj = New System.Windows.Forms.Timer()
                Reloj.Interval = 60000
                Reloj.Start()
                Quitar_Reloj_AlSalir = True
                AddHandler Reloj.Tick, AddressOf Reloj_Tick
            End If

            If Fila_Frm(0).Item("NOMFRM") = "U-PRI-CPC" Then
                Hay_Reloj = True 'Ponemos a la panta de Conf un reloj que vaya actualizando por si cambian las Config de Usuario
                Reloj = New System.Windows.Forms.Timer()
                Reloj.Interval = 30000
                Reloj.Start()
                Quitar_Reloj_AlSalir = True
                AddHandler Reloj.Tick, AddressOf Reloj_Tick
            End If
            If Mid(Fila_Frm(0).Item("NOMFRM"), 1, 7) = "U-BALPC" Then   '+++++95.00  digo el reloj pues existe una pantalla sincrom que se hara mediante reloj
                Hay_Reloj = True                                         'Ponemos a la panta de Balance un reloj que vaya actualizando
                Reloj = New System.Windows.Forms.Timer()
                Reloj.Interval = 1000
                Reloj.Start()
                Quitar_Reloj_AlSalir = True
                AddHandler Reloj.Tick, AddressOf Reloj_Tick
            End If

            If Fila_Frm(0).Item("NOMFRM") = "U-CPC-EST" Then
                Hay_Reloj = True                 ' Ponemos un reloj a este mantenimiento para que Haga 1/s la Sync
                Reloj = New System.Windows.Forms.Timer()
                Reloj.Interval = 1000
                Reloj.Start()
                Quitar_Reloj_AlSalir = True
                AddHandler Reloj.Tick, AddressOf Reloj_Tick
            End If

            If Fila_Frm(0).Item("NOMFRM") = "U-IMPETI" Then
                Hay_Reloj = True                 ' Ponemos un reloj a este mantenimiento para que actualice la propiedad
                Reloj = New System.Windows.Forms.Timer()
                Reloj.Interval = 250
                Reloj.Start()
                Quitar_Reloj_AlSalir = True
                AddHandler Reloj.Tick, AddressOf Reloj_Tick
            End If

            If Fila_Frm(0).Item("NOMFRM") = "U-M_TAREAS" Then
                Hay_Reloj = True                 ' Ponemos un reloj a este mantenimiento para que actualice la propiedad
                Reloj = New System.Windows.Forms.Timer()
                ' U-M_TAREAS polls every 5 s when parameter 0TIPO is "V" and every 15 s otherwise.
                If Not Par("0TIPO") = "V" Then
                    Reloj.Interval = 15000
                Else
                    Reloj.Interval = 5000
                End If
                Reloj.Start()
                Quitar_Reloj_AlSalir = True
                AddHandler Reloj.Tick, AddressOf Reloj_Tick
            End If
            If Fila_Frm(0).Item("NOMFRM") = "U-CINTA" Then
                Hay_Reloj = True                 ' Ponemos un reloj a este mantenimiento para que actualice la propiedad
                Reloj = New System.Windows.Forms.Timer()
                Reloj.Interval = 5000
                Reloj.Start()
                AddHandler Reloj.Tick, AddressOf Reloj_Tick
                Quitar_Reloj_AlSalir = True
                Msg1.Visible = False : Msg2.Visible = False
            End If

            ' Here the timer is tied to PRIN-TPV and to the result of Empresa.
            ' Quitar_Reloj_AlSalir is not set in this block.
            If Fila_Frm(0).Item("NOMFRM") = "PRIN-TPV" And Empresa("ALVADEX") Then
                Hay_Reloj = True
                Reloj = New System.Windows.Forms.Timer()
                Reloj.Interval = 60000
                Reloj.Start()
                AddHandler Reloj.Tick, AddressOf Reloj_Tick
            End If

            If Fila_Frm(0).Item("NOMFRM") = "U-M_CRONO" Then
                Hay_Reloj = True                 ' Ponemos un reloj a este mantenimiento para que actualice la propiedad
                Reloj = New System.Windows.Forms.Timer()
                Reloj.Interval = 1000
                Reloj.Start()
                AddHandler Reloj.Tick, AddressOf Reloj_Tick
                Quitar_Reloj_AlSalir = True
                Msg1.Visible = False : Msg2.Visible = False
            End If
            If Fila_Frm(0).Item("NOMFRM") = "U-TAC-CLU" Then
                Hay_Reloj = True                 ' Ponemos un reloj a este mantenimiento para que actualice la propiedad
                Reloj = New System.Windows.Forms.Timer()
                ' In development mode the timer slows to 10 s instead of 1 s.
                If Glo_Desarrollo Or Glo_DesarrolloBraletro Then
                    Reloj.Interval = 10000
                Else
                    Reloj.Interval = 1000
                End If
                Reloj.Start()
                AddHandler Reloj.Tick, AddressOf Reloj_Tick
                Quitar_Reloj_AlSalir = True
                Msg1.Visible = False : Msg2.Visible = False
            End If
            If Fila_Frm(0).Item("NOMFRM") = "U-PIST-CLU" Then
                Hay_Reloj = True                 ' Ponemos un reloj a este mantenimiento para que actualice la propiedad
                Reloj = New System.Windows.Forms.Timer()
                Reloj.Interval = 60000
                Reloj.Start()
                Quitar_Reloj_AlSalir = True
                AddHandler Reloj.Tick, AddressOf Reloj_Tick
                Msg1.Visible = False : Msg2.Visible = False
            End If

            If Fila_Frm(0).Item("NOMFRM") = Pantalla_Inicial Then
                ' The initial screen polls only when tasks exist: every 5 s for tasks that run by
                ' the second and every 60 s otherwise.
                If Existen_Tareas Then
                    Hay_Reloj = True                 ' Ponemos un reloj al menú para que actualice las tareas
                    Reloj = New System.Windows.Forms.Timer()
                    If Existen_Tareas_PorSegundos Then
                        Reloj.Interval = 5000
                    Else
                        Reloj.Interval = 60000
                    End If
                    Reloj.Start()
                    AddHandler Reloj.Tick, AddressOf Reloj_Tick
                End If
                If SqlServer Then

                    Dim Restado As Short

                    ' The licence and version tag is pushed toward column 70 of the title. A
                    ' 60-character title gets 10 spaces, and anything from 67 characters up gets
                    ' the minimum of 3.
                    Restado = 70 - Len(Me.Text)
                    If Restado < 3 Then Restado = 3


                    Me.Text = Trim(Me.Text) & Space(Restado) & "Lic. #" & Glo_Licencia & " " & Cat_Prg & "   EXE:" & Mid(Ultima_Modif(WsofysPath & "\ZENVAVIK.EXE"), 1, 5) &
                              "  CFG:" & Mid(Ultima_Modif(Config_Path & "CONFIG.MDB"), 1, 5)
                Else
                    Me.Text = Trim(Me.Text) & Space(30) & Cat_Prg & "   " & Glo_PathSin
                End If
                If Invidente Then Me.Text = TitFrm
                ' The counter text "Tareas 000" is added only for users whose name does not start
                ' with TAREAS.
                If Existen_Tareas And Not Mid(Glo_Usu, 1, 6) = "TAREAS" Then Me.Text = Me.Text & "   Tareas 000"
                Msg1.Visible = False : Msg2.Visible = False
            End If

            ' Si es una pantalla grafica no ponemos el mensaje abajo
            If InStr(Pantalla, "WINC") > 0 Or Pantalla = "TPV-PED" Or InStr(Pantalla, "PDAT") > 0 Or
            Pantalla = "U-CAL" Or Mid(Pantalla, 1, 4) = "PRIN" Or InStr(Pantalla, "-TAC") > 0 Or
            InStr(Pantalla, "TAC-") > 0 Or Mid(Pantalla, 1, 7) = "U-BALPC" Then
                Msg1.Visible = False : Msg2.Visible = False
            End If

            'Ponemos como Rfs la fuente basica y aumentamos o disminuimos todos los textos de la pantalla 
            'en nº puntos que se incrementalos Textos 8 disminuyen y si son -8 aumentan
            Rf1 = 12
            If Not Version11(EstFrm) Then
                Rf1 = Resolu(Rf1, "X", CInt(PantaOriginalX), CInt(PantaOriginalY), "FORMFONTSIZE")
            End If

            ' A 12-point base that scales to more than 50 points is taken as a sign of misread
            ' numbers, so the regional number settings are flagged.
            If Rf1 > 50 Then
                MsgBox("AVISO: Revise en Panel de Control / Configuración regional la configuración del Símbolo decimal (debe ser .) y Símbolo de separación de miles (debe ser ,) para el funcionamiento correcto de Prinerex", MsgBoxStyle.Critical + MsgBoxStyle.SystemModal)
            End If

            If FormFontSize <> 0 Then Rf1 = Rf1 * (1 + FormFontSize / 100)

            Me.Font = New Font(Me.Font.Name, Rf1, FontStyle.Regular) 'Se lo aplicamos a toda la pantalla

            Tabs = 0
            ' TABFRM holds the number of tab pages. Layout version 11 uses MiTabControl, other
            ' layouts use a plain TabControl, and both are owner drawn. Only the older layouts
            ' attach OnDrawItem here.
            If Val(.Item("TABFRM")) <> 0 Then 'Si tiene Tabs los meto todos con el mismo nombre 
                If Version11(EstFrm) Then
                    Tab = New MiTabControl
                Else
                    Tab = New TabControl
                End If
                Tab.TabStop = False
                Tab.Location = New Point(Resolu(.Item("PTXFRM"), "X", CInt(PantaOriginalX), CInt(PantaOriginalY), "TABLOCATION"), Resolu(.Item("PTYFRM"), "Y", CInt(PantaOriginalX), CInt(PantaOriginalY), "TABLOCATION"))
                Tab.Size = New Size(Resolu(.Item("TTXFRM"), "X", CInt(PantaOriginalX), CInt(PantaOriginalY), "TABSIZE"), Resolu(.Item("TTYFRM"), "Y", CInt(PantaOriginalX), CInt(PantaOriginalY), "TABSIZE"))
                Rf1 = Resolu(TabFontSize, "X", CInt(PantaOriginalX), CInt(PantaOriginalY), "TABFONTSIZE")
                Tab.SizeMode = TabSizeMode.Normal ' Fit To Page
                If Rf1 > 50 Then
                    MsgBox("AVISO: Revise en Panel de Control / Configuración regional la configuración del Símbolo decimal (debe ser .) y Símbolo de separación de miles (debe ser ,) para el funcionamiento correcto de Prinerex", MsgBoxStyle.Critical + MsgBoxStyle.SystemModal)
                End If
                ' Screens whose names contain PDAT use a fixed 4-point tab font, whatever the
                ' configured size.
                If InStr(Pantalla, "PDAT") > 0 Then Rf1 = 4
                Tab.Font = New Font(Tab.Font.Name, Rf1, FontStyle.Regular)
                Me.Controls.Add(Tab)
                Tab.DrawMode = TabDrawMode.OwnerDrawFixed
                If Not Version11(EstFrm) Then AddHandler Tab.DrawItem, AddressOf OnDrawItem

                Tabs = Fila_Frm(0).Item("TABFRM")
                ReDim Grid_Tab(Tabs)
                ' Each page is described in a field named from its zero-based index, so page 1
                ' reads T00FRM and page 3 reads T02FRM. Get_Campos is indexed from 1 here: item 1
                ' is the caption, item 2 the colour code and item 3 an extra value. Fewer than
                ' three items only raises a warning in development mode.
                For I = 1 To Tabs
                    Alab = Get_Campos(.Item("T" & Format(I - 1, "00") & "FRM"))
                    If UBound(Alab) < 2 Then
                        If Glo_Desarrollo Or Glo_DesarrolloBraletro Then
                            MsgBox("AVISO: Error de configuración en T" & Format(I - 1, "00") & "FRM")
                        End If
                    End If
                    TabPag = New TabPage
                    TabPag.Name = "TAB" & Format(I - 1, "00")
                    Rf1 = Resolu(TabFontSize, "X", CInt(PantaOriginalX), CInt(PantaOriginalY), "FONTSIZE")
                    TabPag.Font = New Font(TabPag.Font.Name, Rf1, FontStyle.Regular)

                    TabPag.Tag = "" : 'añadido para colores 21/04/2022
                    If Not Nada(Alab(1), False) Then
                        If Glo_Idioma Then Alab(1) = Idioma(Alab(1))
                        If Pantalla <> "PRINCIPAL" Then   ''  ---------- Para braletro 3 Test
                            ' The caption gets four trailing spaces when it is shorter than 8
                            ' characters or the design is wider than 850, unless ResolucionX is 1.
                            ' Otherwise it gets one space. "Datos", for example, becomes "Datos"
                            ' followed by four spaces.
                            If (Len(Alab(1)) < 8 Or Tamx > 850) And Not ResolucionX = 1 Then
                                TabPag.Text = Alab(1) & "    "
                            Else
                                TabPag.Text = Alab(1) & " "
                            End If
                        Else    '-----Braletro 3
                            TabPag.Text = Alab(1)
                        End If
                        If UBound(Alab) > 1 Then
                            ' Calculamos el color
                            TabPag.Tag = Alab(2)
                            If Glo_Pda Then
                                TabPag.BackColor = Color.White
                            Else
                                TabPag.BackColor = MiColor(Alab(2), ":TAB" & CStr(I), Pantalla)
                            End If
                        End If
                        If UBound(Alab) > 2 Then TabPag.Tag = TabPag.Tag & "|" & Alab(3)
                    End If
                    Tab.TabPages.Add(TabPag)
                    AddHandler TabPag.Paint, AddressOf Me.TabPage_Paint
                    ' The Click handler goes on the tab control, not on each page, so it is
                    ' attached only once, on the first pass.
                    If I = 1 Then AddHandler Tab.Click, AddressOf TabPage_Click
                Next
            Else
                If Version11(EstFrm) Then Me.BackColor = MiColor("502", "", Pantalla)
            End If

        End With

        ' On the label screens the interval depends on the company and the user. When
        ' ParPesajeLecturas is set, it is the reads per second: "4" gives 1000 / 4 = 250 ms. If no
        ' rule applies, the timer keeps the Windows Forms default of 100 ms.
        If Pantalla = "U-ETI-CPC" Or Pantalla = "U-ETI-CPC2" Or Pantalla = "U-ETI-CPC3" Or Pantalla = "U-ETI-DPC" Then
            Hay_Reloj = True
            Reloj = New System.Windows.Forms.Timer()
            If Empresa("BELDERIX") And (Glo_Usu = "001" Or Glo_Usu = "004") Then Reloj.Interval = 500
            If Empresa("BELDERIX") And (Glo_Usu = "101" Or Glo_Usu = "102" Or Glo_Usu = "103") Then Reloj.Interval = 333 ' Una lectura cada 1/3 segundo
            If ParPesajeLecturas <> "" Then Reloj.Interval = 1000 / ParPesajeLecturas
            Reloj.Start()
            Quitar_Reloj_AlSalir = True
            AddHandler Reloj.Tick, AddressOf Reloj_Tick
        End If

        ' Ponemos un reloj a este mantenimiento para que actualice la propiedad TEMP del text
        If Pantalla = "U-PED-PES" Then
            Hay_Reloj = True
            Reloj = New System.Windows.Forms.Timer()
            Reloj.Interval = 500
            Reloj.Start()
            Quitar_Reloj_AlSalir = True
            AddHandler Reloj.Tick, AddressOf Reloj_Tick
        End If

        'Pantallas de Pesaje Recogida de ParPesaje
        ' Ponemos un reloj a este mantenimiento para que actualice la propiedad TEMP del text
        If Pantalla = "U-JAM-PAL" And ParPesaje <> "" Then
            Hay_Reloj = True
            Reloj = New System.Windows.Forms.Timer()
            Reloj.Interval = 2000
            Reloj.Start()
            Quitar_Reloj_AlSalir = True
            AddHandler Reloj.Tick, AddressOf Reloj_Tick
        End If
        ' Ponemos un reloj a este mantenimiento para que actualice la propiedad TEMP del text
        If Pantalla = "U-PES-TAC" Then
            Hay_Reloj = True
            Reloj = New System.Windows.Forms.Timer()
            Reloj.Interval = 333 ' Un 3 lecturas por segundo
            Reloj.Start()
            Quitar_Reloj_AlSalir = True
            AddHandler Reloj.Tick, AddressOf Reloj_Tick
        End If

        ' Ponemos un reloj a este mantenimiento para que actualice la propiedad TEMP del text
        If Pantalla = "U-PESBAL" Then
            Hay_Reloj = True
            Reloj = New System.Windows.Forms.Timer()
            Reloj.Interval = 1000
            Reloj.Start()
            Quitar_Reloj_AlSalir = True
            AddHandler Reloj.Tick, AddressOf Reloj_Tick
        End If

        ' Layout version 11 screens that got no timer above get a generic 333 ms timer, except in
        ' development mode.
        If Not Hay_Reloj And Version11(EstFrm) And Not Glo_Desarrollo Then   ' Reloj Generico para Braletro 3
            Hay_Reloj = True
            Reloj = New System.Windows.Forms.Timer()
            Reloj.Interval = 333 ' 3 lecturas por segundo
            Reloj.Start()
            Quitar_Reloj_AlSalir = True
            AddHandler Reloj.Tick, AddressOf Reloj_Tick
        End If

        With Fila_Frm(0)
            Hay_Lista = False
            ' Hay_Lista and Tab_Lista are set before the controls are built, so the Add routines
            ' can already tell whether a main list will exist.
            If .Item("LISFRM") = "S" Then
                Tab_Lista = Val(.Item("TALFRM"))
                Hay_Lista = True
            End If
        End With

        'Antes de añadir nada a la pantalla vemos si hemos de poner Grid con campos fijos
        AddGrids_Previo()
        ' The creation order matters. Grids come after labels and texts, and buttons come last so
        ' they sit above grids.
        AddLabels() : AddTextos(False) : AddGrids() : AddBotones()
        If Grids_Con_Botones <> "" Then
            ' SendToBack reorders Me.Controls, so the stored button indexes can go stale. The name
            ' found at Ind_Baj before the move is compared with the name found after it. When they
            ' differ, all the HER- button indexes are looked up again.
            E = "" : If Ind_Baj > -1 Then E = Me.Controls(Ind_Baj).Name
            For K = 1 To Tot_Grids
                If InStr(Grids_Con_Botones, "," & Grid(K).Name & ",") > 0 Then
                    Grid(K).SendToBack()
                End If
            Next
            ' Esto es para mandar para atrás los grids y después los botones, si no el editor de botones los "manosea"
            ' Así damos prioridad a los botones que pueda haber encima de los Grids con botones fijos.
            If Ind_Baj > 0 Then
                If E <> Me.Controls(Ind_Baj).Name Then
                    Ind_Imp = Me.Controls.IndexOf(MBot(IBot("HER-IMP")))
                    Ind_Im1 = Me.Controls.IndexOf(MBot(IBot("HER-IM1")))
                    Ind_Im2 = Me.Controls.IndexOf(MBot(IBot("HER-IM2")))
                    Ind_Bus = Me.Controls.IndexOf(MBot(IBot("HER-BUS")))
                    Ind_Ace = Me.Controls.IndexOf(MBot(IBot("HER-ACE")))
                    Ind_Can = Me.Controls.IndexOf(MBot(IBot("HER-CAN")))
                    Ind_Pri = Me.Controls.IndexOf(MBot(IBot("HER-PRI")))
                    Ind_Ant = Me.Controls.IndexOf(MBot(IBot("HER-ANT")))
                    Ind_Sig = Me.Controls.IndexOf(MBot(IBot("HER-SIG")))
                    Ind_Ult = Me.Controls.IndexOf(MBot(IBot("HER-ULT")))
                    Ind_Alt = Me.Controls.IndexOf(MBot(IBot("HER-ALT")))
                    Ind_Baj = Me.Controls.IndexOf(MBot(IBot("HER-BAJ")))
                    Ind_Mod = Me.Controls.IndexOf(MBot(IBot("HER-MOD")))
                    Ind_Gra = Me.Controls.IndexOf(MBot(IBot("HER-GRA")))
                    Ind_Env = Me.Controls.IndexOf(MBot(IBot("HER-ENV")))
                    Ind_Ayu = Me.Controls.IndexOf(MBot(IBot("HER-AYU")))
                    Ind_Sal = Me.Controls.IndexOf(MBot(IBot("HER-SAL")))
                End If
            End If
        End If
        AddOtrosGraficos()
        ' Saliendo may have been set by one of the Add routines. In that case the rest of the
        ' setup is skipped.
        If Not Saliendo Then

            AddCuadros()
            With Fila_Frm(0)
                'Cargamos primero los datos para el Grid si lo tiene
                If .Item("LISFRM") = "S" Then
                    Cols_Selec = Quita_Parentesis(Quita_Intros(Replace(.Item("SELFRM"), "|", ",")))

                    ' When the column list uses aliases, the format suffixes _NB, _NC, _NN, _ND,
                    ' _NK and _N0 to _N6 are stripped first. An alias that then repeats its own
                    ' column is collapsed. For example, "CODART AS CODART,NOMBRE": " AS " is found
                    ' at 7 and the comma at 17, so YY is "CODART". The six characters before " AS
                    ' " are also "CODART", so the pair becomes "CODART".
                    If InStr(Cols_Selec, " AS ") > 0 Then
                        Cols_Selec = Replace(Cols_Selec, "_NB", "") : Cols_Selec = Replace(Cols_Selec, "_NC", "")
                        Cols_Selec = Replace(Cols_Selec, "_NN", "") : Cols_Selec = Replace(Cols_Selec, "_ND", "")
                        Cols_Selec = Replace(Cols_Selec, "_NK", "")
                        Cols_Selec = Replace(Cols_Selec, "_N0", "") : Cols_Selec = Replace(Cols_Selec, "_N1", "")
                        Cols_Selec = Replace(Cols_Selec, "_N2", "") : Cols_Selec = Replace(Cols_Selec, "_N3", "")
                        Cols_Selec = Replace(Cols_Selec, "_N4", "") : Cols_Selec = Replace(Cols_Selec, "_N5", "")
                        Cols_Selec = Replace(Cols_Selec, "_N6", "")
                        Encontrado = False : I = 1
                        Do While Not Encontrado
                            K = InStr(I, Cols_Selec, " AS ")
                            If K > 0 Then
                                M = InStr(K, Cols_Selec, ",")
                                If M > 0 Then
                                    YY = Mid(Cols_Selec, K + 4, M - K - 4)
                                    ZZ = ""
                                    ' ZZ is the stretch just before " AS " with the same length as
                                    ' the alias. It is read only when that stretch starts inside
                                    ' the string and the alias is not empty. An alias followed by
                                    ' no comma ends the search.
                                    If K - (M - K) + 4 > 0 And M - K - 4 > 0 Then
                                        ZZ = Mid(Cols_Selec, K - (M - K) + 4, M - K - 4)
                                    End If
                                    If YY = ZZ Then Cols_Selec = Replace(Cols_Selec, YY & " AS " & YY, YY)
                                Else
                                    Encontrado = True
                                End If
                            Else
                                Encontrado = True
                            End If
                            If I = Len(Cols_Selec) Then
                                Encontrado = True
                            Else
                                I = K + 1
                            End If

                        Loop
                    End If

                    'Ponemos los campos que faltan variable
                    If InStr(Cols_Selec, "!") > 0 Then
                        Cols_Selec = Traduce_Campos(Cols_Selec, False)
                    End If


                    Fics_Selec = Cadena(.Item("FSEFRM"))
                    If Fics_Selec = "" Then Fics_Selec = Fic
                    Cond_Selec = ""
                    Orde_Selec = Cadena(.Item("CORFRM"))
                    'ponemos las condiciones de dobles Nuloes del SQLSERVER
                    If SqlServer Then
                        ' SQL Server sorts two-digit codes after one-digit ones by prefixing them.
                        ' For example, 'IV10' is sorted as 'IV9XIV10', so the order runs IV1, IV2,
                        ' ... IV9, IV10 instead of IV1, IV10, IV11, ... IV2. Other databases sort
                        ' on plain CODPAR.
                        Orde_Selec = Replace(Orde_Selec, "CODPAR_ESP", "CASE WHEN CODPAR IN ('IV10', 'IV11', 'IV12', 'IV13') THEN 'IV9X' + CODPAR ELSE CASE WHEN CODPAR IN ('RQ10', 'RQ11', 'RQ12', 'RQ13') THEN 'RQ9X' + CODPAR ELSE CASE WHEN CODPAR IN ('CC10', 'CC11', 'CC12', 'CC13') THEN 'CC9X' + CODPAR ELSE CASE WHEN CODPAR IN ('CR10', 'CR11', 'CR12', 'CR13') THEN 'CR9X' + CODPAR ELSE CODPAR END END END END")
                    Else
                        Orde_Selec = Replace(Orde_Selec, "CODPAR_ESP", "CODPAR")

                    End If
                    ' An ORDER BY entry containing "!P-" is not used as written. The whole clause
                    ' is replaced by the value of the parameter named after the marker.
                    If InStr(Orde_Selec, "!P-") > 0 Then 'Campos de texto iniciales, no leibles por el usuario
                        Orde_Selec = Par(Replace(Orde_Selec, "!P-", ""))
                    End If

                    If Orde_Selec <> "" Then Orde_Selec = " ORDER BY " & Orde_Selec

                    '--------------DEJAR VER----------------
                    Lista = New MiDataGrid
                    Lista.TabStop = False 'Si no nos para en el grid no entran los textos 
                    Lista.Nombre = "LISTA"
                    Lista.Name = Lista.Nombre
                    Lista.Location = New Point(Resolu(.Item("PLXFRM"), "X", CInt(PantaOriginalX), CInt(PantaOriginalY), "GRIDLOCATION"), Resolu(.Item("PLYFRM"), "Y", CInt(PantaOriginalX), CInt(PantaOriginalY), "GRIDLOCATION"))
                    Lista.Size = New System.Drawing.Size(Resolu(.Item("TLXFRM"), "X", CInt(PantaOriginalX), CInt(PantaOriginalY), "GRIDSIZE"), Resolu(.Item("TLYFRM"), "Y", CInt(PantaOriginalX), CInt(PantaOriginalY), "GRIDSIZE"))

                    'New 25.00 Set the read-only state to true.
                    Lista.ReadOnly = True
                    'Posición y color de la linea seleccionada
                    Lista.SelectionForeColor = Color.White
                    Lista.SelectionBackColor = Color.Blue

                    'Instanciamos las columnas del grid 11/03/2011
                    Dim ts As New System.Windows.Forms.DataGridTableStyle
                    ts.MappingName = "Table"
                    Dim CampoActual As String
                    A = 0 : 'Montamos los Campos Select con los Camops de la Select  17.06.11
                    Campos_Lista = Quita_Parentesis(Quita_Intros(.Item("SELFRM")))

                    If InStr(.Item("NSEFRM"), "!") > 0 Then
                        .Item("NSEFRM") = Traduce_Campos(.Item("NSEFRM"), False)
                    End If

                    CamposNse = Get_Campos(Quita_Parentesis(Quita_Intros(.Item("NSEFRM"))))
                    Wfor = Get_Campos(Quita_Parentesis(Quita_Intros(.Item("TSEFRM"))))
                    CamposLis = Get_Campos(Quita_Parentesis(Campos_Lista))

                    ' Every key column of the screen's file must appear in SELFRM and have a
                    ' matching text control. A blank key column name also counts as an error. Any
                    ' failure shows a message, sets Saliendo and leaves the load early.
                    If Fic <> "" Then
                        For K = 0 To Clv.Tables(Fic).Columns.Count - 1
                            If Not Nada(Clv.Tables(Fic).Columns(K).ColumnName, False) Then
                                If InStr(Campos_Lista, Clv.Tables(Fic).Columns(K).ColumnName) = 0 Then
                                    MsgBox("AVISO: El campo " & Clv.Tables(Fic).Columns(K).ColumnName & " debe incluirlo en la lista principal aunque sea oculto. Pantalla " & Pantalla, MsgBoxStyle.Critical + MsgBoxStyle.SystemModal)
                                    Saliendo = True : Exit Sub
                                End If

                                If Not Existe_Texto(Clv.Tables(Fic).Columns(K).ColumnName) And Not Nada(Clv.Tables(Fic).Columns(K).ColumnName, False) Then
                                    MsgBox("AVISO: El texto " & Clv.Tables(Fic).Columns(K).ColumnName & " debe existir. Pantalla " & Pantalla, MsgBoxStyle.Critical + MsgBoxStyle.SystemModal)
                                    Saliendo = True : Exit Sub
                                End If
                            Else
                                MsgBox("AVISO: El fichero " & Fic & " debe tener campos clave", MsgBoxStyle.SystemModal)
                                Saliendo = True : Exit Sub
                            End If
                        Next

                    End If
                    ' The column loop reads CamposNse and Wfor at the same index as CamposLis, so
                    ' the three lists must have the same length. A mismatch only raises a warning
                    ' here.
                    If UBound(CamposNse) <> UBound(Wfor) Or UBound(CamposNse) <> UBound(CamposLis) Then
                        MsgBox("AVISO: Definición incorrecta de la lista. El número de campos de SELFRM(" & UBound(CamposLis) &
                                           "),NSEFRM(" & UBound(CamposNse) & "),TSEFRM(" & UBound(Wfor) & ") debe ser igual.", MsgBoxStyle.Critical + MsgBoxStyle.SystemModal)
                    End If
                    For I = 1 To UBound(CamposLis)
                        Dim Txc As New FormattableTextBoxColumn
                        Txc.NombreGrid = "LISTA"
                        CampoActual = ""
                        A = A + 1
                        CampoActual = CamposNse(A)
                        Txc.MappingName = Trim(Replace(CamposLis(I), "DISTINCT ", ""))
                        ' " AS VARCHAR" is masked with a string of the same length, so a CAST(...
                        ' AS VARCHAR) is not taken for an alias and the positions found stay valid
                        ' in the original item. The alias is read as up to 20 characters after "
                        ' AS ".
                        X = InStr(Replace(CamposLis(I), " AS VARCHAR", " XX VARCHAR"), " AS ")
                        If X > 0 Then
                            Txc.MappingName = Trim(Mid(CamposLis(I), X + 4, 20))
                        End If
                        If Glo_Idioma Then CampoActual = Idioma(CampoActual)
                        Txc.HeaderText = CampoActual
                        Txc.Width = Resolu(Wfor(A), "X", CInt(PantaOriginalX), CInt(PantaOriginalY), "GRIDCOLSIZE")
                        FaceName = ""
                        ElTEXTO = ""
                        If Existe_Texto(Txc.MappingName) Then
                            FaceName = Texto(Txc.MappingName).Tip
                            ElTEXTO = Texto(Txc.MappingName).Formato
                        Else
                            If X > 0 Then
                                ' Without a text control for the column, the last two characters
                                ' of the alias give the alignment type and the number format.
                                ' "TOTAL_N2" gives "N" and "2", and the mapping is cut at the
                                ' last underscore from position 3, so it becomes "TOTAL". That
                                ' matches the column name left in Cols_Selec once the _N2 suffix
                                ' has been stripped.
                                FaceName = Mid(Txc.MappingName, Len(Txc.MappingName) - 1, 1)
                                ElTEXTO = Mid(Txc.MappingName, Len(Txc.MappingName), 1)
                                X = InStrRev(Txc.MappingName, "_")
                                If X > 2 Then Txc.MappingName = Trim(Mid(Txc.MappingName, 1, X - 1))
                            End If

                        End If

                        ' An "N" alignment code right-aligns the column. Format codes 1 to 9, D,
                        ' K, N, C and T are turned into a number format by Formato_Numero, with T
                        ' treated as 3.
                        If FaceName = "N" Then
                            Txc.Alignment = HorizontalAlignment.Right
                        End If

                        If (ElTEXTO >= "1" And ElTEXTO <= "9") Or ElTEXTO = "D" Or ElTEXTO = "K" Or
                        ElTEXTO = "N" Or ElTEXTO = "C" Or ElTEXTO = "T" Then
                            If ElTEXTO = "T" Then ElTEXTO = "3"
                            If ElTEXTO = "U" Then ElTEXTO = "1"
                            Txc.Format = Formato_Numero(ElTEXTO)
                        End If
                        ' The ESTADOLG column is shown with an image column instead of text, and
                        ' the row height becomes half the column width.
                        If Txc.MappingName = "ESTADOLG" Then
                            Dim imagec As New DataGridImageColumn
                            imagec.CenterImage = False : imagec.Width = Txc.Width
                            imagec.MappingName = Txc.MappingName
                            ts.GridColumnStyles.Add(imagec)
                            ts.PreferredRowHeight = Txc.Width / 2
                        Else
                            ts.GridColumnStyles.Add(Txc)
                        End If

                    Next
                    ' The header font is fixed at 12-point bold Arial and is not scaled.
                    ts.HeaderFont = New Font("ARIAL", 12, FontStyle.Bold)

                    'CLL : COLOR DE LETRA SUPERIOR
                    If Not Nada(.Item("CLLFRM"), False) Then  'Color de letra en el caption del grid
                        ts.ForeColor = MiColor(.Item("CLLFRM"), ":CLLFRM", Pantalla)
                        Lista.CaptionForeColor = MiColor(.Item("CLLFRM"), ":CLLFRM", Pantalla)
                    End If

                    'CFL : COLOR DE FONDO SUPERIOR
                    If Not Nada(.Item("CFLFRM"), False) Then  'Color de letra en el caption del grid
                        If Glo_Pda Then
                            ts.BackColor = Color.White
                        Else
                            ts.BackColor = MiColor(.Item("CFLFRM"), ":CFLFRM", Pantalla)
                        End If
                        Lista.CaptionBackColor = MiColor(.Item("CFLFRM"), ":CFLFRM", Pantalla)
                    End If

                    'CLT : COLOR DE LETRA DE LOS TITULOS 
                    If Not Nada(.Item("CLTFRM"), False) Then
                        ts.HeaderForeColor = MiColor(.Item("CLTFRM"), "", "")
                        Lista.CaptionForeColor = MiColor(.Item("CLTFRM"), "", "")
                    Else
                        If Not Nada(.Item("CLLFRM"), False) Then
                            ts.HeaderForeColor = MiColor(.Item("CLLFRM"), ":CLLFRM", Pantalla)
                            Lista.CaptionForeColor = MiColor(.Item("CLLFRM"), ":CLLFRM", Pantalla)
                        End If
                    End If
                    'CFT : COLOR DE FONDO DE LOS TITULOS 
                    If Not Nada(.Item("CFTFRM"), False) Then
                        If Glo_Pda Then
                            ts.HeaderBackColor = Color.White
                        Else
                            ts.HeaderBackColor = MiColor(.Item("CFTFRM"), "", "")
                        End If
                        Lista.CaptionBackColor = MiColor(.Item("CFTFRM"), "", "")
                    Else
                        If Not Nada(.Item("CFLFRM"), False) Then
                            If Glo_Pda Then
                                ts.HeaderBackColor = Color.White
                            Else
                                ts.HeaderBackColor = MiColor(.Item("CFLFRM"), ":CFLFRM", Pantalla)
                            End If
                            Lista.CaptionBackColor = MiColor(.Item("CFLFRM"), ":CFLFRM", Pantalla)
                        End If
                    End If
                    ' Under layout version 11 the caption colours set above are overridden: white
                    ' text on colour code 801.
                    If Version11(EstFrm) Then       ' Ponemos el color defecto 801 al caption
                        Lista.CaptionForeColor = Color.White
                        Lista.CaptionBackColor = MiColor("801", "LISTA", Pantalla)
                    End If

                    'CLS : COLOR DE LETRA DE LOS SELECCIONADOS 
                    If Not Nada(.Item("CLSFRM"), False) Then
                        ts.SelectionForeColor = MiColor(.Item("CLSFRM"), ":CLSFRM", Pantalla)
                    End If
                    'CFS : COLOR DE FONDO DE LOS SELECCIONADOS 
                    If Not Nada(.Item("CFSFRM"), False) Then
                        ts.SelectionBackColor = MiColor(.Item("CFSFRM"), ":CFSFRM", Pantalla)
                    End If

                    Lista.TableStyles.Add(ts)



                    ' FTIFRM codes 1 to 9 choose bold, italic, strikeout, underline or a
                    ' combination. Any other code leaves fsize at its default, Regular.
                    ' ListaPrinFontSize, when not zero, replaces FTAFRM as the size, and only the
                    ' older layouts scale it.
                    If Not Nada(.Item("FNOFRM"), False) Then
                        estfuefrm = Cadena(.Item("FTIFRM"))
                        If estfuefrm = "1" Then fsize = FontStyle.Bold
                        If estfuefrm = "2" Then fsize = FontStyle.Italic
                        If estfuefrm = "3" Then fsize = FontStyle.Regular
                        If estfuefrm = "4" Then fsize = FontStyle.Strikeout
                        If estfuefrm = "5" Then fsize = FontStyle.Underline
                        If estfuefrm = "6" Then fsize = FontStyle.Bold Or FontStyle.Underline
                        If estfuefrm = "7" Then fsize = FontStyle.Bold Or FontStyle.Italic Or FontStyle.Underline
                        If estfuefrm = "8" Then fsize = FontStyle.Italic Or FontStyle.Underline
                        If estfuefrm = "9" Then fsize = FontStyle.Bold Or FontStyle.Italic

                        estfuefrm = Cadena(.Item("FNOFRM"))
                        If ListaPrinFontSize <> 0 Then
                            Rf2 = ListaPrinFontSize
                        Else
                            Rf2 = .Item("FTAFRM")
                        End If

                        If Not Version11(EstFrm) Then
                            Rf2 = Resolu(Rf2, "X", CInt(PantaOriginalX), CInt(PantaOriginalY), "FONTSIZE")
                        End If

                        Lista.Font = New Font(estfuefrm, Rf2, fsize)
                    Else

                        Rf2 = Resolu(GridFontSize, "X", CInt(PantaOriginalX), CInt(PantaOriginalY), "FONTSIZE")
                        Lista.Font = New Font(Lista.Font.Name, Rf2, FontStyle.Regular)
                    End If

                    ' TALFRM is a 1-based tab number, so 2 places the list on TabPages(1). A value
                    ' of 0 puts the list directly on the form.
                    Tab_Lista = Val(.Item("TALFRM")) 'Si alguna vez hay lista con tab..
                    If Tab_Lista = 0 Then
                        Me.Controls.Add(Lista)
                    Else
                        Tab.TabPages(Tab_Lista - 1).Controls.Add(Lista) 'Tab Origen 0..n-1 falta destino
                    End If
                End If
            End With

            ' The second AddTextos pass runs after the list columns exist.
            AddTextos(True)  ' Para no repetir libres iniciales con las opciones extra
            Activa_Calculos()
            If Pantalla = "M-CLI-OFTA" Then
                Cal = New MonthCalendar
                Cal.Location = New Point(Resolu(780, "X", CInt(PantaOriginalX), CInt(PantaOriginalY), "CALENDARLOCATION"),
                                         Resolu(0, "Y", CInt(PantaOriginalX), CInt(PantaOriginalY), "CALENDARLOCATION"))
                AddHandler Cal.DateChanged, AddressOf Calendario_FechaCambiada
                AddHandler Cal.MouseDown, AddressOf Calendario_MouseDown
                ' TabPages(12) is the thirteenth page, so the M-CLI-OFTA configuration needs at
                ' least 13 tabs.
                Tab.TabPages(12).Controls.Add(Cal)
            End If

            If Pantalla = "U-CAL" Then
                Cal = New MonthCalendar
                ' U-CAL places its calendar at fixed pixel coordinates, without going through
                ' Resolu.
                Cal.Location = New Point(20, 40)

                AddHandler Cal.DateChanged, AddressOf Calendario_FechaCambiada
                AddHandler Cal.MouseDown, AddressOf Calendario_MouseDown
                Me.Controls.Add(Cal)
            End If

            'Rutina que enbrolla y desembrolla Botones y Textos dejándolos libres si no corresponden
            Manejador()

            'Si no tenemos una licencia válida 2020 desabilitamos todo lo que pueda modificar la BB.DD 21/05/2020
            If Not Cat_Prg = "---------" And Not Cat_Prg = "CGPT--T00" And Not Pantalla = "U-ACERCADE" Then
                If Not Check_Licen(Pantalla) Then
                    Comm_Pantalla_Acciones = "" : Comm_Envio = "" : Comm_Enfoque = ""
                    For I = 0 To UBound(MBot) - 1
                        If MBot(I).Nombre <> "HER-SAL" And MBot(I).Nombre <> "HER-AYU" Then
                            MBot(I).Enabled = False
                            If MBot(I).Name = "CLAVE" Or MBot(I).Name = "ACERCADE" Then MBot(I).Enabled = True
                        End If
                    Next
                    For I = 0 To UBound(MTxt) - 1
                        MTxt(I).Enabled = False
                    Next
                    For I = 0 To UBound(MCua) - 1
                        MCua(I).Enabled = False
                    Next
                    Sin_Licencia = True : Exit Sub
                End If
            End If

            Mk_Normal()

            ' With a main list, the fields are locked and the query mode is set. Default search
            ' values are applied, and the list is read with the CONFRM condition after
            ' Traduce_Campos has filled its "!" fields.
            If Hay_Lista Then
                Mk_Enabled(False)
                Tb_Consulta()

                Busqueda_Defecto()

                Selecciona(False, Traduce_Campos(Cadena(Fila_Frm(0).Item("CONFRM")), False), "", "", "")

                If ListaDs.Tables.Count > 0 Then
                    Dim Lista_Aclfrm As String

                    'Lanzamos las secuencias de fnval de Datos Originales para controlar las teclas evitando operaciones y flujos no 
                    'programados que pudieran generar campos no válidos.

                    Lista_Aclfrm = Cadena(Fila_Frm(0).Item("ACLFRM"))


                    ' The ACLFRM actions, which normally run on a change of list row, also run
                    ' once after the first read.
                    If Lista_Aclfrm <> "" Then
                        Depura("     #### PROCESA ACCIONES AL CAMBIAR DE LINEA EN LA LISTA ACLFRM ####", False)
                        Procesa_Acciones(Lista_Aclfrm)
                    End If


                    'Esto trae los campos afectados por una lista en su globlos
                    'Cargamos los valores en los textos
                    If ListaDs.Tables(0).Rows.Count > 0 Then
                        Textos_Libres_Defecto()

                        If Lista.CurrentRowIndex > -1 Then
                            Lista.Select(Lista.CurrentRowIndex)
                        End If


                    End If


                    '03.11.17 Si tiene 0 pestañas movemos los datos de la consulta a Mk para que aparezcan en pantalla
                    'Primera instancia. Respecto al def
                    If Tabs < 2 And ListaDs.Tables(0).Rows.Count > 0 Then
                        Copy_Dt_Mk(True, False)
                    End If
                End If
            Else
                ' Without a list the screen opens ready for input, with the fields enabled and
                ' cleared by Scr_Init.
                Mk_Enabled(True)
                Scr_Init(True, False)

            End If

            ' Las pantallas táctiles (las que tienen los textos de sus botones) montan sus botones
            ' con las listas ya leídas.
            If Existe_Texto("BOTINIFAM") Then TpvTac_Inicio()


            'Esto se hace para que coincidan con posción de la Pag0  ' y hay algunos cambios que se realizan
            'por ejemplo el campo BAR de articulos y el del botón.Mejor de esta manera aunque se vea el detodo proceso
            If Tabs > 0 Then
                Dim T0, T1 As String
                Dim Tab00() As String = New String(Tabs) {}
                Dim Tab01() As String = New String(Tabs) {}

                If Not (Glo_Desarrollo Or Glo_DesarrolloBraletro) Then
                    ' TAAFRM is the 1-based tab shown on opening, so the index is one less.
                    Tab.SelectedIndex = Fila_Frm(0).Item("TAAFRM") - 1
                Else : 'Hacemos un precálculo y mostramos solo si hay diferencias
                    ' In development mode each page's controls are listed as "index:name " before
                    ' and after the tab is selected. For pages whose listings differ, the text
                    ' from the first differing character on is collected.
                    For I = 0 To Tabs - 1
                        For K = 0 To Tab.TabPages(I).Controls.Count - 1
                            Tab00(I) = Tab00(I) & CInt(K) & ":" & Tab.TabPages(I).Controls.Item(K).Name & " "
                        Next
                    Next
                    Tab.SelectedIndex = Fila_Frm(0).Item("TAAFRM") - 1
                    For I = 0 To Tabs - 1
                        For K = 0 To Tab.TabPages(I).Controls.Count - 1
                            Tab01(I) = Tab01(I) & CInt(K) & ":" & Tab.TabPages(I).Controls.Item(K).Name & " "
                        Next
                    Next

                    Dim Poso1 As Boolean
                    For I = 0 To Tabs - 1
                        If Tab00(I) <> Tab01(I) Then
                            T0 = ""
                            T1 = ""
                            For K = 1 To Len(Tab01(I))
                                If Mid(Tab00(I), K, 1) <> Mid(Tab01(I), K, 1) Then
                                    Poso1 = True
                                End If
                                If Poso1 Then
                                    T0 = T0 & Mid(Tab00(I), K, 1)
                                    T1 = T1 & Mid(Tab01(I), K, 1)
                                End If
                            Next
                        End If
                    Next
                End If
            End If

            If Fila_Frm(0).Item("NOMFRM") = Pantalla_Inicial Or Pantalla = "PRINCIPAL" Then
                Actualiza_Semaforos()
            End If
            ' Users whose names start with TAREAS get the tabs hidden. On the initial screen the
            ' window is also minimized and set to a 1024x250 design size.
            If Mid(Glo_Usu, 1, 6) = "TAREAS" Then
                If Tabs > 0 Then Tab.Hide()
                If Pantalla = Pantalla_Inicial Then
                    Me.WindowState = FormWindowState.Minimized
                    Me.Size = New System.Drawing.Size(Resolu(1024, "X", CInt(PantaOriginalX), CInt(PantaOriginalY), "FORMSIZE"),
                                                      Resolu(250, "Y", CInt(PantaOriginalX), CInt(PantaOriginalY), "FORMSIZE"))
                End If
            End If

            If Version11(EstFrm) Then
                Msg1.Visible = False : Msg2.Visible = False
            End If

            ' Cargando is cleared only after Rnormal, and only on this path. Every earlier exit
            ' leaves it True.
            Rnormal()

            Cargando = False
        End If
    End Sub

End Class
