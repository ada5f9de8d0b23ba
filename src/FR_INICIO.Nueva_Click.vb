' Lets the user create a new company database on a SQL Server instance, picks a company-search
' login, and handles form closing. Nueva_Click builds a list of connection strings shaped
' "kind|server||login|password". It takes them from development entries, from connection files
' found under the local data folder, and from fixed local defaults. It then offers each one in
' turn, probing it with a query on the server's database list. The first probe that works and that
' the user confirms goes to Nueva_Empresa_SqlServer. If none is accepted, the user can type a
' connection string instead.
Imports System.Data.SqlClient
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Partial Public Class FR_INICIO
    Inherits System.Windows.Forms.Form

    Private Sub Nueva_Click(sender As Object, e As EventArgs) Handles Nueva.Click
        Dim CADENA As String
        Dim i As Short
        Dim Listado_Grupo(0) As String

        Dim Maquina_Local As String = System.Environment.MachineName

        ' Nothing happens unless the setup script exists under WsofysPath, and the flags below are
        ' set only when it does.
        If Existe_fic(WsofysPath & "\CREATE7.SQL", False) Then
            Cursor.Current = Cursors.WaitCursor
            Dim Encontrado_Server1 As Boolean = False
            SqlServer = True
            SqlExpress = True
            If Glo_Desarrollo Then
                ' Entries start at index 1 because element 0 stays empty; the probe loop skips it.
                ' In development mode these three entries come first, so they are offered first.
                ReDim Preserve Listado_Grupo(UBound(Listado_Grupo) + 1)
                Listado_Grupo(UBound(Listado_Grupo)) = "SQLSERVER|DEVHOST.example\SQL2019,1488||sa|<SQL_PASSWORD>"
                ReDim Preserve Listado_Grupo(UBound(Listado_Grupo) + 1)
                Listado_Grupo(UBound(Listado_Grupo)) = "SQLSERVER|DEVHOST.example\SQL2019,1488||sa|<SQL_PASSWORD>"
                ReDim Preserve Listado_Grupo(UBound(Listado_Grupo) + 1)
                Listado_Grupo(UBound(Listado_Grupo)) = "SQLSERVER|DEVHOST.example\SQL2019,1488||sa|<SQL_PASSWORD_2>"
            End If
            Dim Ficheros(0) As String
            ' Outside both development modes the file search always runs; in those modes it runs
            ' only if the user answers Yes.
            If Not (Glo_Desarrollo Or Glo_DesarrolloBraletro) OrElse MsgBoxResult.Yes = MsgBox("¿Deseas buscar posibles conexiones ahora en todos los SOFYSSQL.TXT (puede tardar...)?", MsgBoxStyle.Critical + MsgBoxStyle.YesNo + MsgBoxStyle.Question) Then
                ' The folder is created if missing so that the recursive listing has a root to
                ' walk.
                If Not Existe_dir("C:\SOFYSDAT", False) Then
                    MkDir("C:\SOFYSDAT")
                End If
                ' Con "/" la lista de carpetas (Directory.GetFiles) también vale en Mono
                Lista_Ficheros_Recursiva("C:/SOFYSDAT", "SOFYSSQL.TXT", Ficheros, -1, "", False)
                Dim Candidatos As String
                Dim Candidato As String
                Candidatos = ""
                Dim Campos() As String
                Dim i_2 As Short
                ' Like Listado_Grupo, Ficheros is read from index 1.
                For i_2 = 1 To UBound(Ficheros)
                    Campos = Get_Campos(System.IO.File.ReadAllText(Ficheros(i_2)))
                    ' Only files whose fields split up to index 5 are used. Field 3 is not copied
                    ' into the candidate, which leaves the third slot empty.
                    If UBound(Campos) = 5 Then
                        ' When field 5 contains "##", it is passed with field 3 through
                        ' Des_Catalogo_Usuario_Password and that result is used. Otherwise field 5
                        ' is used as read.
                        If InStr(Campos(5), "##") > 0 Then
                            Candidato = Campos(1) & "|" & Campos(2) & "||" & Campos(4) & "|" & Des_Catalogo_Usuario_Password(Campos(3), Campos(5))
                        Else
                            Candidato = Campos(1) & "|" & Campos(2) & "||" & Campos(4) & "|" & Campos(5)
                        End If
                        ' Duplicates are dropped by searching the tab-joined list for the whole
                        ' candidate between tabs, so only an equal entry is skipped.
                        If InStr(vbTab & Candidatos, vbTab & Candidato & vbTab) = 0 Then
                            Candidatos = Candidatos & Candidato & vbTab
                        End If
                    End If
                Next
                ' The tab-joined list is split back into entries. With Candidatos "A<tab>B<tab>",
                ' Campos(1) is A and Campos(2) is B. Only entries mentioning SQLSERVER are kept.
                Campos = Get_Campos_Tab(Candidatos)
                For i_2 = 1 To UBound(Campos)
                    If InStr(Campos(i_2), "SQLSERVER") > 0 Then
                        ReDim Preserve Listado_Grupo(UBound(Listado_Grupo) + 1)
                        Listado_Grupo(UBound(Listado_Grupo)) = Campos(i_2)
                    End If
                Next

            End If

            ' The fixed local and machine-named instance variants are appended after any
            ' discovered entries, so they are offered last.
            ReDim Preserve Listado_Grupo(UBound(Listado_Grupo) + 1)
            Listado_Grupo(UBound(Listado_Grupo)) = "SQLSERVER|(local)\sqlexpress||sa|braletro"
            ReDim Preserve Listado_Grupo(UBound(Listado_Grupo) + 1)
            Listado_Grupo(UBound(Listado_Grupo)) = "SQLSERVER|" & Maquina_Local & "\sqlexpress||sa|braletro"
            ReDim Preserve Listado_Grupo(UBound(Listado_Grupo) + 1)
            Listado_Grupo(UBound(Listado_Grupo)) = "SQLSERVER|(local)\sqlexpress||sa|BRALETRO"
            ReDim Preserve Listado_Grupo(UBound(Listado_Grupo) + 1)
            Listado_Grupo(UBound(Listado_Grupo)) = "SQLSERVER|" & Maquina_Local & "\sqlexpress||sa|BRALETRO"
            ReDim Preserve Listado_Grupo(UBound(Listado_Grupo) + 1)
            Listado_Grupo(UBound(Listado_Grupo)) = "SQLSERVER|(local)||sa|braletro"
            ReDim Preserve Listado_Grupo(UBound(Listado_Grupo) + 1)
            Listado_Grupo(UBound(Listado_Grupo)) = "SQLSERVER|(local)||sa|BRALETRO"
            ReDim Preserve Listado_Grupo(UBound(Listado_Grupo) + 1)
            Listado_Grupo(UBound(Listado_Grupo)) = "SQLSERVER|(local)\sqlexpress\sqlexpress||sa|BRALETRO"
            ReDim Preserve Listado_Grupo(UBound(Listado_Grupo) + 1)
            Listado_Grupo(UBound(Listado_Grupo)) = "SQLSERVER|" & Maquina_Local & "\sqlexpress\sqlexpress||sa|BRALETRO"

            ' Avisa_Error is held False while servers are probed and set back to True on every
            ' path that leaves after probing.
            Avisa_Error = False
            For i = 1 To UBound(Listado_Grupo)
                CADENA = Listado_Grupo(i)
                If MsgBoxResult.Yes = MsgBox("¿Desea conectar con el servidor " & Get_Campos(CADENA)(2) & "?", MsgBoxStyle.Critical + MsgBoxStyle.YesNo + MsgBoxStyle.Question) Then
                    ' A returned table is taken as proof that the connection and login work. A
                    ' failed probe only shows a message, and the loop continues with the next
                    ' entry.
                    If Sel("SELECT * FROM MASTER..SYSDATABASES", "", Genera_Cnn(CADENA, ""), False, False, "", "", False).Tables.Count > 0 Then
                        If MsgBoxResult.Yes = MsgBox("¿Desea crear la empresa en el servidor " & Get_Campos(CADENA)(2) & "?", MsgBoxStyle.YesNo + MsgBoxStyle.Question) Then
                            Encontrado_Server1 = True
                            Nueva_Empresa_SqlServer(CADENA)
                            Avisa_Error = True
                            ' The first confirmed server ends the handler, so later entries are
                            ' never offered.
                            Exit Sub
                        End If
                    Else
                        MsgBox("ERROR al conectar con servidor " & Get_Campos(CADENA)(2), MsgBoxStyle.Critical)
                    End If
                End If
            Next
            If Not Encontrado_Server1 Then
                'Si no hay ningun SOFYSSQL para crear una nueva empresa
                CADENA = InputBox("NUEVA EMPRESA", "Indique datos de conexión", "SQLSERVER|(local)\sqlexpress||sa|braletro")
                If Sel("SELECT * FROM MASTER..SYSDATABASES", "", Genera_Cnn(CADENA, ""), False, False, "", "", False).Tables.Count > 0 Then
                    If MsgBoxResult.Yes = MsgBox("¿Desea intentar la conexión con?" & vbCrLf & vbCrLf & CADENA, MsgBoxStyle.YesNo) Then
                        Encontrado_Server1 = True
                        Nueva_Empresa_SqlServer(CADENA)
                        Avisa_Error = True
                        Exit Sub
                    End If
                Else
                    MsgBox("Datos de conexión erróneos. Revise el nombre del servidor, password, etc.")
                End If
            End If
        Avisa_Error = True
        End If
    End Sub

    Private Sub Buscar_Empresa_Click(sender As Object, e As EventArgs) Handles Buscar_Empresa.Click

        ' A blank user or password is replaced with ADMIN before Buscar runs, so the search always
        ' has some credentials.
        If Nada(USUARIO.Text, False) Then
            USUARIO.Text = "ADMIN"
        End If
        If Nada(PASSWORD.Text, False) Then
            PASSWORD.Text = "ADMIN"
        End If

        Call Buscar()


    End Sub
    Private Sub FR_INICIO_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        ' When a connection error has been flagged, End stops the whole process at once instead of
        ' letting the form close normally.
        If Conexión_erronea Then 'En caso de Darse el caso de Error en conexión, terminará de manera Forzada
            End
        End If
    End Sub

    ''' <summary>
    ''' Returns True for the bare folder name, compared case-insensitively. It also returns True for
    ''' a "\\" path that contains that name, or for a drive path (":\") that also holds "|". And
    ''' binds tighter than Or, so the two pairs are tested separately; for example, "C:\X|Y" returns
    ''' True.
    ''' </summary>
    Private Function Es_Empresa(Tira As String) As Boolean

        If UCase(Tira) = "SOFYSDAT" Then
            Return True
        ElseIf InStr(Tira, "\\") > 0 And InStr(UCase(Tira), "SOFYSDAT") > 0 Or InStr(Tira, ":\") > 0 And InStr(Tira, "|") > 0 Then
            Return True
        Else
            Es_Empresa = False
        End If

    End Function


End Class
