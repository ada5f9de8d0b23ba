' Provides the login form's handlers for creating a new company connection and for an on-screen
' keyboard that edits the user and password boxes. CreaConn_Click asks for a company folder and
' builds a pipe-separated SQL Server connection line that the user can edit. Only after that line
' is confirmed does it create the folder, write the line to SOFYSSQL.TXT inside it and, when
' needed, register the folder in CONFIG.TXT. The keyboard handlers share Ultimo_Texto, which is
' set when either text box gains focus, to decide which box a key acts on. The letter keys step
' characters through a combined A–Z, 0–9 cycle via Busca_Car.
Partial Public Class FR_INICIO
    Inherits System.Windows.Forms.Form

    Private Sub CreaConn_Click(ByVal sender As Object, ByVal e As EventArgs) Handles CreaConn.Click
        Dim Dir, NomFichero, Conecta As String
        Dim Virtual As Boolean = False
        Dir = InputBox("Nueva conexión a servidor SQL :" + Environment.MachineName, "CREAR CONEXIÓN", AppDrive + "\SOFYSDAT\DEMO")
        Dir = UCase(Dir)

        ' When the input contains this word, it is replaced entirely by a fixed company folder,
        ' which later steps recognise by its C0000000 component.
        If InStr(Dir, "CALVALIA") > 0 Then Dir = "C:\SOFYSDAT\C0000000"

        If InStr(Dir, "VIRTUAL") > 0 Then
            If InputBox("CLAVE DE ACCESO AL SERVIDOR VIRTUAL", "CLAVE ACCESO SERVIDOR VIRTUAL") <> "LAUTRIV" Then
                MsgBox("Clave errónea")
                Exit Sub
            End If
            Virtual = True
            ' The "VIRTUAL " and "VIRTUAL-" forms are removed before the bare word so no separator
            ' is left behind; for example "VIRTUAL C:\X" becomes "C:\X".
            Dir = Replace(Dir, "VIRTUAL ", "")
            Dir = Replace(Dir, "VIRTUAL-", "")
            Dir = Replace(Dir, "VIRTUAL", "")

        End If

        If Nada(Dir) Then Exit Sub
        If Not Arj_Compatible(Dir) Then Exit Sub

        If Existe_dir(Dir) Then
            MsgBox("AVISO: EMPRESA YA EXISTENTE. CARPETA " + Dir)
            Exit Sub
        End If

        ' The name taken from the folder must be at least 4 characters long, so "C:\SOFYSDAT\ABC"
        ' is rejected.
        If Len(Nombre_Fichero(Dir)) <= 3 Then
            MsgBox("La empresa tiene que tener al menos 4 carácteres")
            Exit Sub
        End If

        ' A path such as "C:\SOFYSDAT\DEMO" sets Glo_Unidad to "C:"; paths without a drive letter
        ' leave it empty.
        If Mid(Dir, 2, 2) = ":\" Then
            Glo_Unidad = UCase(Mid(Dir, 1, 2))
        Else
            Glo_Unidad = ""
        End If
        NomFichero = Nombre_Fichero(Dir)

        ' The arguments are in this order, so this rejects any name that occurs inside
        ' "SQLEXPRESS", for example "EXPRESS".
        If InStr("SQLEXPRESS", UCase(NomFichero)) > 0 Then
            MsgBox("Nombre " + NomFichero + " incorrecto")
            Exit Sub
        End If

        ' The connection line has the fields type|server|database|user|password. The cases below
        ' override it for specific folders or names before the user sees it.
        If Virtual Then
            Conecta = "SQLSERVER|sofysvirtual.example\sqlexpress,1433|" + NomFichero + "|sa|" + Mod_Catalogo_Usuario_Password(NomFichero, "CLAVE_SA_SERVIDOR_VIRTUAL")
        Else
            Conecta = "SQLSERVER|SERVIDOR|" + NomFichero + "|sa|password"
        End If

        If InStr(Dir, "C0000000") > 0 Then
            Conecta = "SQLSERVER|calvalia.example,1433|C0000000|userC0000000|##CLAVE_CIFRADA_C0000000"
        End If


        If NomFichero = "DEMO113" Then
            Conecta = "SQLSERVER|sofysvirtual.example\sqlexpress,1433|DEMO113|userdemo113|##CLAVE_CIFRADA_DEMO113"
        End If


        ' The user can edit the proposed line. If they clear it, a second default is offered. A
        ' blank answer both times aborts before anything is written to disk.
        Conecta = InputBox("Datos conexión:", "Conexión SqlServer", Conecta)
        If Conecta = "" Then
            Conecta = "SQLSERVER|sofysvirtual.example\sqlexpress2017,1460|DEMOS|userdemos|##CLAVE_CIFRADA_DEMOS"
            Conecta = InputBox("Datos conexión:", "Conexión SqlServer", Conecta)
        End If
        If Conecta = "" Then Exit Sub

        ' The folder is created only after the connection is confirmed, so cancelling earlier
        ' leaves nothing behind.
        MkDir(Dir)

        If Not Existe_dir(Dir) Then
            MsgBox("AVISO: NO SE PUDO CREAR LA CARPETA " + Dir)
            Exit Sub
        End If


        ' File number 1 is opened and then closed, one use after another. SOFYSSQL.TXT holds the
        ' connection line, plus a CONFIGCLI line for the fixed company folder.
        FileOpen(1, Dir + "\SOFYSSQL.TXT", OpenMode.Output)
        PrintLine(1, Conecta)
        If InStr(Dir, "C0000000") > 0 Then
            PrintLine(1, "CONFIGCLI")
        End If

        FileClose(1)
        ' The folder is appended to CONFIG.TXT only when Config finds no entry for it, which
        ' avoids duplicates. Each entry is preceded by a blank line and has the form name|folder.
        If Nada(Config(UCase(Dir))) Then
            FileOpen(1, WsofysPath + "\CONFIG.TXT", OpenMode.Append)
            If InStr(Dir, "C0000000") > 0 Then
                PrintLine(1, "")
                PrintLine(1, "TARIFA CALVALIA|" + Dir)
            Else
                PrintLine(1, "")
                PrintLine(1, Nombre_Fichero(Dir) + "|" + Dir)
            End If
            FileClose(1)
        End If


        MsgBox("Conexión creada. Cierre esta ventana y vuelva a entrar a la aplicación." + vbCr + vbCr)
    End Sub


    Private Sub USUARIO_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles USUARIO.GotFocus
        ' Records which box the on-screen keys act on.
        Ultimo_Texto = "USUARIO"
        USUARIO.SelectAll()
    End Sub

    Private Sub PASSWORD_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles PASSWORD.GotFocus
        Ultimo_Texto = "PASSWORD"
        PASSWORD.SelectAll()
    End Sub

    ''' <summary>
    ''' Handles digit buttons: whatever follows "DIG" in the sender's name is appended, so a button
    ''' named DIG7 adds "7". If neither box was focused last, nothing happens.
    ''' </summary>
    Private Sub DIGITOS_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        If Ultimo_Texto = "USUARIO" Then
            USUARIO.Text = USUARIO.Text + Replace(sender.name, "DIG", "")
        End If

        If Ultimo_Texto = "PASSWORD" Then
            PASSWORD.Text = PASSWORD.Text + Replace(sender.name, "DIG", "")
        End If
    End Sub

    Private Sub BORDIG_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BORDIG.Click
        If Ultimo_Texto = "USUARIO" Then
            USUARIO.Text = ""
        End If

        If Ultimo_Texto = "PASSWORD" Then
            PASSWORD.Text = ""
        End If
    End Sub

    Private Sub Button1_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button1.Click
        ' A parameter value of "N" blocks this option before any key is asked for.
        If Par("BRALETRO-ACT") = "N" Then
            MsgBox("No dispone de mantenimiento para actualizarse esta versión. Utilice una versión anterior")
            Exit Sub
        End If

        If Mid(InputBox("CLAVE DE ACCESO A CONFIGCLI", "CLAVE"), 1, 5) = "EVALC" + "CONFIG" Then
            Usa_CONFIGCLI_ServidorVirtual()
            USUARIO.Focus()
        End If
    End Sub

    Private Sub VerPassword_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles VerPassword.CheckedChanged
        If sender.checked Then
            PASSWORD.PasswordChar = ""
        Else
            PASSWORD.PasswordChar = "*"
        End If
    End Sub
    Private Sub AZArriba_Click(ByVal sender As Object, ByVal e As EventArgs) Handles AZArriba.Click

        Dim I As Integer
        Dim Texto As String
        Dim Control As TextBox

        ' Unlike the digit keys, these letter keys fall back to USUARIO when the password box was
        ' not focused last.
        If Ultimo_Texto = "PASSWORD" Then Control = PASSWORD Else Control = USUARIO

        I = Control.SelectionStart

        ' A caret at the start is treated as being at the end, so the last character is the one
        ' changed.
        If I = 0 Then I = Len(Control.Text)

        Texto = Control.Text

        If Texto = "" Then
            Texto = "A"
            I = 1
        Else
            Texto = Mid(Texto, 1, I - 1) + Busca_Car(Mid(Texto, I, 1), 1) + Mid(Texto, I + 1, 10)
        End If

        Control.Text = Texto
        Control.SelectionStart = I
    End Sub
    Private Sub AZAbajo_Click(ByVal sender As Object, ByVal e As EventArgs) Handles AZAbajo.Click

        Dim I As Integer
        Dim Texto As String
        Dim Control As TextBox
        If Ultimo_Texto = "PASSWORD" Then Control = PASSWORD Else Control = USUARIO

        I = Control.SelectionStart

        If I = 0 Then I = Len(Control.Text)

        Texto = Control.Text

        If Texto = "" Then
            Texto = "Z"
            I = 1
        Else
            Texto = Mid(Texto, 1, I - 1) + Busca_Car(Mid(Texto, I, 1), -1) + Mid(Texto, I + 1, 10)
        End If

        Control.Text = Texto
        Control.SelectionStart = I
    End Sub

    Private Sub AZBorra_Click(ByVal sender As Object, ByVal e As EventArgs) Handles AZBorra.Click
        Dim I As Integer
        Dim Texto As String
        Dim Control As TextBox

        If Ultimo_Texto = "PASSWORD" Then Control = PASSWORD Else Control = USUARIO

        I = Control.SelectionStart

        If I = 0 Then I = Len(Control.Text)

        Texto = Control.Text
        If Texto = "" Then
        Else
            ' Deletes the character left of the caret, or the last character when the caret is at
            ' the start. Empty text is left unchanged.
            Texto = Mid(Texto, 1, I - 1) + Mid(Texto, I + 1, 10)
        End If

        Control.Text = Texto
        Control.SelectionStart = I
    End Sub
    Private Sub AZDerecha_Click(ByVal sender As Object, ByVal e As EventArgs) Handles AZDerecha.Click
        Dim Control As TextBox

        If Ultimo_Texto = "PASSWORD" Then Control = PASSWORD Else Control = USUARIO

        If Control.Text <> "" Then
            ' Repeats the last character, starting with "A" when the box is empty, and moves the
            ' caret to the end.
            Control.Text += Mid(Control.Text, Len(Control.Text), 1)
        Else
            Control.Text += "A"
        End If

        Control.SelectionStart = Len(Control.Text)

    End Sub
    Private Sub AZIzquierda_Click(ByVal sender As Object, ByVal e As EventArgs) Handles AZIzquierda.Click
        Dim Control As TextBox

        If Ultimo_Texto = "PASSWORD" Then Control = PASSWORD Else Control = USUARIO

        If Control.SelectionStart > 0 Then
            Control.SelectionStart -= 1
        End If
    End Sub
    ''' <summary>
    ''' Steps a character one place forward (Direcc 1) or back (-1) through the cycle A–Z, 0–9,
    ''' wrapping Z→0, 9→A, A→9 and 0→Z. Other characters move by one character code and are
    ''' upper-cased, so "b" forward gives "C".
    ''' </summary>
    Private Function Busca_Car(ByVal Car As String, ByVal Direcc As Integer) As String
        Busca_Car = UCase(Car)

        If Busca_Car = "Z" And Direcc = 1 Then
            Busca_Car = "0"
        ElseIf Busca_Car = "A" And Direcc = -1 Then
            Busca_Car = "9"
        ElseIf Busca_Car = "9" And Direcc = 1 Then
            Busca_Car = "A"
        ElseIf Busca_Car = "0" And Direcc = -1 Then
            Busca_Car = "Z"
        Else
            Busca_Car = UCase(Chr(Asc(Car) + Direcc))
        End If
    End Function


End Class
