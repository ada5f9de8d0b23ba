Partial Public Class FR_INICIO
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Abre la empresa de un botón: "C:\SOFYSDAT\EMP1" se parte en la carpeta "C:\SOFYSDAT\" y la
    ''' empresa "EMP1\" para Empresa_Ok. Sin carpeta se usa la empresa de la línea de órdenes
    ''' (Glo_MainEmpresa); un nombre sin carpeta va en AppDrive\SOFYSDAT. Con "SOFYSDAT" (o nada)
    ''' se busca la empresa. Si no entra, el formulario admite otro intento.
    ''' </summary>
    Public Function Path_Completo_Ok(ByVal Acc As String) As Boolean
        Dim Barra As Integer
        Acc = Trim(Cadena(Acc))
        If Acc = "" Then Acc = Trim(Cadena(Glo_MainEmpresa))
        If Acc = "" Or UCase(Acc) = "SOFYSDAT" Then
            Iniciando = False
            Call Buscar()
            Return Glo_Usu <> ""
        End If
        If Mid(Acc, Len(Acc), 1) = "\" Then Acc = Mid(Acc, 1, Len(Acc) - 1)
        If InStr(Acc, "\") = 0 Then Acc = AppDrive & "\SOFYSDAT\" & Acc
        Barra = InStrRev(Acc, "\")
        Path_Completo_Ok = Empresa_Ok(Mid(Acc, Barra + 1) & "\", Mid(Acc, 1, Barra))
        If Not Path_Completo_Ok Then Iniciando = False
    End Function

    ' Esc cierra el formulario (KeyPreview: llega desde cualquier control)
    Private Sub FR_INICIO_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Escape Then
            e.Handled = True
            Me.Close()
        End If
    End Sub

    ' Intro (o flecha abajo) en el usuario pasa al password
    Private Sub USUARIO_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles USUARIO.KeyDown
        If e.KeyCode = Keys.Enter Or e.KeyCode = Keys.Down Then
            e.Handled = True
            PASSWORD.Focus()
        End If
    End Sub

    ' Intro en el password entra en la empresa (el primer botón, como la entrada automática);
    ' flecha arriba vuelve al usuario
    Private Sub PASSWORD_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles PASSWORD.KeyDown
        If e.KeyCode = Keys.Up Then
            e.Handled = True
            USUARIO.Focus()
        ElseIf e.KeyCode = Keys.Enter Then
            e.Handled = True
            If Not Iniciando And Boton1 IsNot Nothing Then Boton1.PerformClick()
        End If
    End Sub

    ' Con No_Enter el carácter Intro no llega a las cajas de texto
    Private Sub Texto_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles USUARIO.KeyPress, PASSWORD.KeyPress
        If e.KeyChar = ChrW(Keys.Enter) And No_Enter Then e.Handled = True
    End Sub

End Class
