' Shows help text for the current screen and field in a tabbed form. The RTF files are located
' from Comm_Par1, Comm_Par2 and the install drive. Load sets a flag, and the first Paint then
' loads each file that exists, picks a tab and clears the flag. Buttons save each box back to its
' path, open it in WordPad for printing, or open an exercises document.
Imports CrystalDecisions.CrystalReports.Engine
Public Class FR_AYUDA
    ''' <summary>
    ''' Set by Load and cleared after the first Paint, so later repaints do not reload the files
    ''' over the user's edits.
    ''' </summary>
    Dim Primera_Carga As Boolean

    Private Sub FR_AYUDA_Paint(ByVal sender As Object, ByVal e As PaintEventArgs) Handles MyBase.Paint
        Dim Carga_Pantalla As Boolean
        Dim Carga_Campo As Boolean
        Dim Carga_Nota As Boolean
        Dim Pestaña As Integer
        If Primera_Carga Then
            ' Outside both development modes the screen and field save buttons are hidden, while
            ' the notes save button stays visible.
            If (Glo_Desarrollo = False) And (Glo_DesarrolloBraletro = False) Then
                GuardaPantalla.Visible = False
                GuardaCampo.Visible = False
            End If
            'Comprobar si existe la ayuda para clave > Opcion_Anterior
            Dim Drive As String = Version7.Drive(Config_Path) 'config_path: drive de instalación
            If Glo_Desarrollo = True Or Glo_DesarrolloBraletro = True Then Drive = "\\FILESERVER.EXAMPLE\COMPARTIDO" 'Pruebas desarrollo

            ' Screen help is keyed by Comm_Par1 alone, and field help by both parameters after
            ' trimming. For example, "X " and "Y" give A-X.RTF and A-X-Y.RTF. Notes sit under
            ' Glo_Path.
            PantallaFic.Text = Drive & "\AYUDA-7\A-" & Trim(Comm_Par1) & ".RTF"
            If Existe_fic(PantallaFic.Text, False) Then
                Carga_Pantalla = True
                Pestaña = 0
            End If
            CampoFic.Text = Drive & "\AYUDA-7\A-" & Trim(Comm_Par1) & "-" & Trim(Comm_Par2) & ".RTF"
            If Existe_fic(CampoFic.Text, False) Then
                Carga_Campo = True
                Pestaña = 1
            End If
            NotasFic.Text = Glo_Path & Trim(Comm_Par1) & ".RTF"
            If Existe_fic(NotasFic.Text, False) Then
                Carga_Nota = True
                Pestaña = 2
            End If
            ' The last existing file wins. If screen and field help exist but notes do not, tab 1
            ' is shown. If no file exists, tab 0 is shown.
            Tabs.SelectedTab = Tabs.TabPages.Item(Pestaña)

            ' Missing files leave their box empty, but the path boxes still hold the names, so
            ' saving creates the file there.
            If Carga_Pantalla Then PantallaTxt.LoadFile(PantallaFic.Text)
            If Carga_Campo Then CampoTxt.LoadFile(CampoFic.Text)
            If Carga_Nota Then NotasTxt.LoadFile(NotasFic.Text)
            PantallaTxt.Focus()
            Primera_Carga = False
        End If
    End Sub

    Private Sub GuardaPantalla_Click(sender As Object, e As EventArgs) Handles GuardaPantalla.Click
        ' Overwrites the file at the path shown in PantallaFic.
        PantallaTxt.SaveFile(PantallaFic.Text)
    End Sub

    Private Sub GuardaCampo_Click(sender As Object, e As EventArgs) Handles GuardaCampo.Click
        CampoTxt.SaveFile(CampoFic.Text)
    End Sub

    Private Sub GuardaNotas_Click(sender As Object, e As EventArgs) Handles GuardaNotas.Click
        NotasTxt.SaveFile(NotasFic.Text)
    End Sub

    Private Sub FR_AYUDA_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Escape Then Me.Close()
    End Sub

    Private Sub FR_AYUDA_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Primera_Carga = True
    End Sub

    Private Sub WordCampo_Click(sender As Object, e As EventArgs) Handles WordCampo.Click
        Dim fic As String
        Dim Valida As Boolean
        If Glo_Desarrollo = False And Glo_DesarrolloBraletro = False Then
            MsgBox("Se abrirá WordPad para poder imprimir. No debe realizar cambios sobre el texto.")
        End If
        Valida = False
        fic = AppDrive & "\Archivos de programa\Windows NT\Accesorios\Wordpad.exe"
        If Existe_fic(fic, False) = True Then
            ' The path is wrapped in quotes so that spaces in it reach WordPad as one argument.
            Shell(fic & " """ & CampoFic.Text & """", AppWinStyle.MaximizedFocus)
            Valida = True
        End If
        If Valida = False Then MsgBox("Wordpad.exe no encontrado")
    End Sub

    Private Sub WordPantalla_Click(sender As Object, e As EventArgs) Handles WordPantalla.Click
        Dim fic As String
        Dim Valida As Boolean
        If Glo_Desarrollo = False And Glo_DesarrolloBraletro = False Then
            MsgBox("Se abrirá WordPad para poder imprimir. No debe realizar cambios sobre el texto.")
        End If
        Valida = False
        fic = AppDrive & "\Archivos de programa\Windows NT\Accesorios\Wordpad.exe"
        If Existe_fic(fic, False) = True Then
            Shell(fic & " """ & PantallaFic.Text & """", AppWinStyle.MaximizedFocus)
            Valida = True
        End If
        If Valida = False Then MsgBox("Wordpad.exe no encontrado")
    End Sub

    Private Sub Ejercicios_Click(sender As Object, e As EventArgs) Handles Ejercicios.Click
        ' Opens the exercises document through the shared file-opening helper.
        Call Version7.Abre_Fichero(AppDrive & "\WSOFYS-7\EJERCICIOSJALMERA.DOC", "WORD", False, "")
    End Sub
End Class
