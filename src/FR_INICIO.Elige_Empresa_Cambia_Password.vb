Partial Public Class FR_INICIO
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs only while no company is opening. Iniciando is set here and cleared again by Empresa_Ok
    ''' when the open fails, so a second click during an open does nothing.
    ''' </summary>
    Private Sub Boton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If Not Iniciando Then
            Dim txt As String
            If Nada(USUARIO.Text, False) Then USUARIO.Text = "ADMIN"
            ' This runs after the user default, so an entirely empty login becomes ADMIN/ADMIN,
            ' while an empty password for any other user stays empty.
            If Nada(PASSWORD.Text, False) And USUARIO.Text = "ADMIN" Then PASSWORD.Text = "ADMIN"
            Iniciando = True : sender.BACKCOLOR = Color.GreenYellow
            txt = sender.ACC : Path_Completo_Ok(txt)
        End If
    End Sub
    Private Sub Buscar()
        BuscaEmpresa.Filter = "Datos Jalmera|BRALETRO*.TXT"
        If Glo_Desarrollo Then
            BuscaEmpresa.InitialDirectory = "Z:\COMPARTIDO_VIRTUAL\SOFYSDAT"
        Else
            If Existe_dir("C:\MYDEVDIR", False) Then
                BuscaEmpresa.InitialDirectory = "C:\COMPARTIDO_VIRTUAL\SOFYSDAT"
            Else
                BuscaEmpresa.InitialDirectory = (AppDrive & Inicial)
            End If
        End If
        BuscaEmpresa.ShowDialog()
    End Sub
    ''' <summary>
    ''' Splits the chosen file path by walking it from the end. For "C:\SOFYSDAT\EMP1\BRALETRO.TXT"
    ''' the file name is skipped, emp becomes "EMP1\" and pathoriginal "C:\SOFYSDAT\", both ending
    ''' with the backslash Empresa_Ok expects.
    ''' </summary>
    Private Sub Empresa_FileOk(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles BuscaEmpresa.FileOk
        Dim t As Integer, emp As String = "", pathoriginal As String = "", barras As Integer = 0
        For t = Len(BuscaEmpresa.FileName) To 1 Step -1
            If Mid(BuscaEmpresa.FileName, t, 1) = "\" Then barras += 1
            If barras = 1 Then emp = Mid(BuscaEmpresa.FileName, t, 1) & emp
            If barras >= 2 Then pathoriginal = Mid(BuscaEmpresa.FileName, t, 1) & pathoriginal
        Next
        ' Pending window messages are processed first so the dialog can close before the long
        ' company open starts.
        Application.DoEvents() : Empresa_Ok(emp, pathoriginal)
    End Sub
    ''' <summary>
    ''' A user whose CAMPASUSU is above zero must change the password once FULPASUSU is older than
    ''' that many days or is not a date. Example: CAMPASUSU 30 and a change 31 days ago gives 31
    ''' &gt; 30, so the change is required, while exactly 30 days is not.
    ''' </summary>
    Private Sub Cambia_Password()
        Dim Consulta As String, DS As DataSet, Pas2 As Boolean, Nuevo As String, Rep As String
        Consulta = "SELECT CAMPASUSU, FULPASUSU FROM USU WHERE CODUSU = '" & Replace(Glo_Usu, "'", "''") & "'"
        DS = Sel(Consulta, "", "", False, False, "", "", False)
        ' The row count acts as the condition, so an unknown user skips the whole check.
        If DS.Tables(0).Rows.Count Then
            If Valor(DS.Tables(0).Rows(0)("CAMPASUSU")) > 0 Then
                Pas2 = False
                If IsDate(DS.Tables(0).Rows(0)("FULPASUSU")) Then
                    If DateDiff(DateInterval.Day, CDate(DS.Tables(0).Rows(0)("FULPASUSU")), Date.Today) > DS.Tables(0).Rows(0)("CAMPASUSU") Then Pas2 = True
                Else : Pas2 = True
                End If
                If Pas2 Then
                    MsgBox("AVISO: Su password actual ha caducado. Debe usar un password nuevo diferente al actual.", MsgBoxStyle.Critical)
                    ' The loop repeats until a password of 4 to 8 characters is typed twice and
                    ' differs from the stored one. An empty answer from the prompt counts as too
                    ' short.
                    Do
                        Nuevo = InputBox("Nuevo password usuario " & Glo_Usu, "Password para " & Glo_Usu)
                        If Len(Nuevo) > 8 Then
                            MsgBox("Password demasiado largo. Máximo 8 carácteres") : Continue Do
                        End If
                        If Len(Nuevo) < 4 Then
                            MsgBox("Password demasiado corto. Mínimo 4 carácteres") : Continue Do
                        End If
                        Rep = InputBox("Repita password usuario " & Glo_Usu, "Repita password para " & Glo_Usu)
                        If Nuevo <> Rep Then MsgBox("Passwords no coinciden. Repita la operación") : Continue Do
                        If Sel_Valores("", "SELECT CODUSU FROM USU WHERE CODUSU = @P1 AND PASUSU = @P2", Glo_Usu, Nuevo).Tables(0).Rows.Count Then MsgBox("El password nuevo debe ser diferente al actual. Repita la operación") : Continue Do
                        Exit Do
                    Loop
                    ' Stores the new password with today's date. The extra PASUSU condition leaves
                    ' the row unchanged if it already holds the new password.
                    Consulta = "UPDATE USU SET PASUSU = '" & Replace(Nuevo, "'", "''") & "', FULPASUSU = '" & mk_fec(Date.Today) & "' WHERE CODUSU = '" & Replace(Glo_Usu, "'", "''") & "' AND PASUSU <> '" & Replace(Nuevo, "'", "''") & "'"
                    Sql(Consulta, "", False, True) : MsgBox("Password cambiado. Utilice el nuevo password para acceder la próxima vez")
                End If
            End If
        End If
    End Sub
End Class
