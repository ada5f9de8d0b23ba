Imports Microsoft.PointOfService
Partial Class FR_MANT
	Inherits System.Windows.Forms.Form

    Private Reloj As System.Windows.Forms.Timer
    Private Ejecutando_Acciones_Reloj As Boolean
    Private Esperando_RS232 As Boolean
    Private Haz_Acciones_Reloj As Boolean = False
    Private Acciones_Temporizador As String
    Private com1 As System.IO.Ports.SerialPort = Nothing
    Private Loc As Point
    Private Cnn As String
    Private MTxt As MiTextbox()
    Private ReadOnly ITxt As New Collection()
    Private MBot As MiButton()
    Private ReadOnly IBot As New Collection()
    Private MCua As MiGroupBox()
    Private ReadOnly ICua As New Collection()
    Private MOpt As MiRadioButton()
    Private ReadOnly IOpt As New Collection()
    Private Fas_Bot As Short()
    Private MLbl As MiLabel()
    Private ReadOnly ILbl As New Collection()
    Private MCom As MiCombo()
    Private ReadOnly ICom As New Collection()
    Private MIma As PictureBox()
    Private IndexIma As Integer()
    Private TpvIma As Image()
    Public LblMenBraletro1 As MiLabel
    Public LblMenBraletro2 As MiLabel
    Private Cal As MonthCalendar
    Public Ultimo_Boton As String
    Public Ultimo_Texto_Animado As String
    Public Ultimo_Label_Animado As String
    Private MiPanel As Panel
    Public Tab As TabControl
    Public Tabs As Short
    Private TabPag As TabPage
    Private Campos As DataTable
    Private Campos_Str As String
    Private Campos_Lista As String
    Private CamposNse As String()
    Private CamposLis As String()
    Private Acciones_Cambio As String()
    Private Ultima_Row_Lista As Integer
    Private Lista As MiDataGrid
    Private ListaDs As New DataSet()
    Private Fics_Selec As String
    Private Cols_Selec As String
    Private Cond_Selec As String
    Private Orde_Selec As String
    Private Ultima_Row_Grid As Integer()
    Private Posicion_Row_Grid As Integer()
    Private Campos_Grid As DataTable()
    Private Grid As MiDataGrid()
    Private GridDs As DataSet()
    Public Gi As New Collection()
    Private Grid_Modif As Boolean()
    Private Grid_Insert As Boolean()
    Private Grid_Editable As Boolean()
    Private Grid_Borrable As Boolean()
    Private Grid_Busqueda As Boolean()
    Private Ultimo_Campo_Clave_Grid As String()
    Private Grids_Con_Botones As String
    Private Grid_Tab As String()
    Private Tot_Grids As Short
    Private Cancelando_Boton As Boolean
    Private Cancelando_Detalle As Boolean
    Private Creando_Nueva_linea As Boolean
    Private Actualizando_Cuadro As Boolean
    Private Existiendo_Clave As Boolean
    Private Saliendo As Boolean
    Private Abriendo_Otra As Boolean
    Private Punto_Coma As Boolean
    Private Estaba_En_Lista As Boolean
    Private Estaba_En_Campo_Grid As Boolean
    Private Ha_Pulsado_F4 As Boolean
    Private Procesando_Envio As Boolean
    Private Procesando_AbrFrm As Boolean
    Private Procesando_AtaFrm As Boolean
    Private Activando_Pantalla As Boolean
    Private No_Te_Salgas As Boolean
    Private Cancela_Bot As Boolean
    Private No_Hagas_Activated As Boolean
    Private No_Hagas_Enlaza As Boolean
    Private Ha_Enfocado_Txt_En_Acciones As Boolean
    Private Ha_Enfocado_Txt_En_Txt_Acd As Boolean
    Private Procesando_Txt_Acd As Boolean
    Private Nueva_Linea As Boolean
    Private Modificando_Linea As Boolean
    Private Tab_Cambiado_Acciones As Boolean
    Private Cancela_Accion As Boolean
    Private Cancela_Gr As Boolean
    Private Ha_Sido_Cancela_Gr As Boolean
    Private Borrando_Grid As Boolean
    Private Borrando_Linea_Grid As Boolean
    Private Permite_ActivaTab_Teclado As Boolean
    Private Ha_Procesado_Tecla As Boolean
    Private Sin_Licencia As Boolean
    Private Haciendo_CancelaBot_Previo As Boolean
    Private OverWriteMode As Boolean
    Private Activando_Primer_Campo_Grid As Boolean
    Private Textos_En_Pestaña1 As Boolean
    Private Pantalla_Limpia As Boolean
    Private Cambiando_de_Tab As Boolean
    Private Cancelando As Boolean
    Private Quitar_Reloj_AlSalir As Boolean
    Private Preguntando_Passowrd_Boton As Boolean
    Public Grabando_Datos As Boolean
    Public Grabando_Grids As Boolean
    Private Last_Calendar_Click As Long
    Private Cuando_Ha_Borrado As DateTime
    Private Loc_Formulas As String
    Private Documento_Avisado As String
    Private Ultima_Lista As String
    Private Ultimo_Aviso_DOC As String
    Private Cogiendo_Foco_De As String
    Private Cond_Total_Sql As String
    Private Sistema_Paint2_Comm_Envio As String
    Private Sistema_Paint2_Comm_Pantalla_Acciones As String
    Private Cuadros As DataTable
    Private ReadOnly AyudaCtr As New HelpProvider()
    Private Mensaje_Ayuda As String
    Private iMensaje_Ayuda As Short
    Private ColorL_Disable As String
    Private ColorF_Disable As String
    Private ColorL_Enable As String
    Private ColorF_Enable As String
    Private Colores_Listas As String
    Private Acc_AbrFrm_Pendientes As String
    Private Pantalla_Abierta_Por As String
    Private Ultima_Select As String
    Private Si_Va_A As String
    Private Debe_Ir_A As String
    Private Dt_Mk As DataSet
    Public Fic As String
    Public Fic_Logicos As String
    Private Lfic As Short
    Private No_Listafocus As Boolean
    Private Permite_Insertar_Linea As Boolean
    Private Automatico As Boolean
    Private No_Canceles As Boolean
    Private Abriendo_Pantalla_Modal As Boolean
    Private Procesando_Txt_Acd_Nombre As String
    Private Ultimo_Campo_Clave As String
    Private TitFrm As String
    Private Fi1Frm As String
    Private Fi2Frm As String
    Public EstFrm As String
    Private Primera_Carga As Boolean
    Private Haciendo_Scr_Defecto As Boolean
    Private Disablando As Boolean
    Private Cargando As Boolean
    Private Pantalla As String
    Private IdPantalla As Short
    Private Tamx As Short
    Private Tamy As Short
    Private Editando_NumGrid As Short
    Private Ha_Grabado As Boolean
    Private No_Mensaje_Linea_Ok As Boolean
    Private Hay_Lista As Boolean
    Private Hay_Reloj As Boolean
    Private Tab_Lista As Short
    Private Datos_ok As Boolean
    Private Datos_ant As Boolean
    Private Desactiva_TextChange As Boolean
    Private Desactiva_Acciones_Cambios As Boolean
    Private Acumula_Cambios As Boolean
    Private Copiando_Dt_Mk As Boolean
    Private Otra_Pasada As Boolean
    Private Procesando_Acciones As Boolean
    Private Procesando_Comm_Pantalla_Acciones As Boolean
    Private Fila_Frm As DataRow()
    Private Loc_Envio As String
    Private Loc_Acciones As String
    Private Select_Actual As String
    Private Cond_Total As String
    Private Ultimo_Txt As String
    Private Ultimo_Txt_Clickeado As String
    Private Texto_Tecleado As String
    Private Last_Texto_Tecleado As String
    Private Defecto_Enlazados_Cambiados As String
    Private Textos_Deshabilitados_Enlaza As String
    Private Listas_Ordenadas As String
    Private Last_OrderBy As String
    Private Deshabilita_Cambio_Grid As Boolean
    Private Es_Alta As Boolean
    Private Es_Modi As Boolean
    Private Enviando As Boolean
    Private Enviable As Boolean
    Private Buscando As Boolean
    Private Aceptando As Boolean
    Private Deshabilita_Edicion As Boolean
    Private Habilitando_Aceptar As Boolean
    Private Imprimiendo As Boolean
    Private TabOcultos As String
    Private Resultado_Bot As String
    Private Teclas As New DataTable()
    Private No_Enfoque As Boolean
    Private No_Enfoque1 As Boolean
    Private No_CambiaTab As Boolean
    Private Pru_Accion As String
    Private coll As DataGridTableStyle
    Private MiScrollBar As VScrollBar
    Public MiRtf As New RichTextBox()
    Private CampoRtf As String
    Private Botones As DataTable
    Private Ind_Imp As Short
    Private Ind_Im1 As Short
    Private Ind_Im2 As Short
    Private Ind_Bus As Short
    Private Ind_Ace As Short
    Private Ind_Can As Short
    Private Ind_Pri As Short
    Private Ind_Ant As Short
    Private Ind_Sig As Short
    Private Ind_Ult As Short
    Private Ind_Alt As Short
    Private Ind_Baj As Short
    Private Ind_Mod As Short
    Private Ind_Gra As Short
    Private Ind_Env As Short
    Private Ind_Ayu As Short
    Private Ind_Sal As Short
    Private PesoEstable As Boolean
    Private DebePasarPorCero As Boolean
    Private PantaOriginalX As Double
    Private PantaOriginalY As Double
    Private FormFontSize As Double
    Private TxtFontSize As Double
    Private LblFontSize As Double
    Private CuaFontSize As Double
    Private TabFontSize As Double
    Private GridFontSize As Double
    Private ListaPrinFontSize As Double
    Private Last_Hora_Actividad As DateTime
    Private FirmaPicture As PictureBox
    Private Firmar_lastx As Short
    Private Firmar_lasty As Short
    Private Firmar_bit As Bitmap
    Private Firmar_mdown As Boolean
    Private Firma_Linea1 As String
    Private Firma_Linea2 As String
    Private Firma_Linea3 As String

#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

	'Form overrides dispose to clean up the component list.
	<System.Diagnostics.DebuggerNonUserCode()> _
	Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
            Cambia_Estado_Pantalla(IdPantalla, "X")
        End If
        MyBase.Dispose(disposing)
	End Sub

	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer

    Friend WithEvents Msg1 As System.Windows.Forms.TextBox
    Friend WithEvents Msg2 As System.Windows.Forms.TextBox
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.Msg1 = New System.Windows.Forms.TextBox()
        Me.Msg2 = New System.Windows.Forms.TextBox()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.FirmaPicture = New System.Windows.Forms.PictureBox()
        Me.SuspendLayout()
        '
        'Msg1
        '
        Me.Msg1.BackColor = System.Drawing.SystemColors.ActiveBorder
        Me.Msg1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Msg1.Location = New System.Drawing.Point(8, 264)
        Me.Msg1.Name = "Msg1"
        Me.Msg1.Size = New System.Drawing.Size(256, 20)
        Me.Msg1.TabIndex = 0
        Me.Msg1.Text = ""
        '
        'Msg2
        '
        Me.Msg2.BackColor = System.Drawing.SystemColors.ActiveBorder
        Me.Msg2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Msg2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold)
        Me.Msg2.Location = New System.Drawing.Point(272, 264)
        Me.Msg2.Name = "Msg2"
        Me.Msg2.Size = New System.Drawing.Size(256, 20)
        Me.Msg2.TabIndex = 1
        Me.Msg2.Text = ""
        '
        'FirmaPicture: el recuadro de la firma en pantalla; FUN-FIRMAR-BOR= lo pone en la pantalla.
        '
        Me.FirmaPicture.BackColor = System.Drawing.Color.White
        Me.FirmaPicture.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.FirmaPicture.Location = New System.Drawing.Point(8, 80)
        Me.FirmaPicture.Name = "FirmaPicture"
        Me.FirmaPicture.Size = New System.Drawing.Size(600, 200)
        AddHandler Me.FirmaPicture.MouseDown, AddressOf FirmaPicture_MouseDown
        AddHandler Me.FirmaPicture.MouseMove, AddressOf FirmaPicture_MouseMove
        AddHandler Me.FirmaPicture.MouseUp, AddressOf FirmaPicture_MouseUp
        '
        'FR_MANT
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(576, 309)
        Me.Controls.Add(Me.Msg2)
        Me.Controls.Add(Me.Msg1)
        Me.KeyPreview = True
        Me.Name = "FR_MANT"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "MANTENIMIENTO"
        Me.ResumeLayout(False)

    End Sub
#End Region


End Class
