Imports System.Data.OleDb
Imports System.Data.SqlClient

Partial Module Comun_Publico

    '------------------------------------------------------------------------------------------------------------
    '-- DEPURACIÓN Y CONTROL
    '-- DEPURA-FIC en CONFIG.TXT (o FUN-DEPURAFIC) escribe la traza en WsofysPath\DEPURA.TXT.
    '-- DEPURA-MEN (o FUN-DEPURAMEN) la muestra además en pantalla.
    '------------------------------------------------------------------------------------------------------------

    ''' <summary>
    ''' Empieza DEPURA.TXT de nuevo. Main lo llama al arrancar con Depura_Fic; sin él borra el fichero.
    ''' </summary>
    Public Sub Inicia_Depura()
        Dim Nf As Integer = FreeFile()
        FileOpen(Nf, WsofysPath & "\DEPURA.TXT", OpenMode.Output)
        PrintLine(Nf, "---------------------------------------------------------------------------------------------------------")
        PrintLine(Nf, Today & " - " & TimeOfDay & "  DEPURACIÓN " & WsofysPath)
        PrintLine(Nf, "---------------------------------------------------------------------------------------------------------")
        FileClose(Nf)
    End Sub

    ''' <summary>
    ''' Traza del programa: con Depura_Fic añade la línea a DEPURA.TXT con la hora; con Depura_Men y
    ''' Mensaje la enseña también. Sin ninguno de los dos no hace nada.
    ''' </summary>
    Public Sub Depura(Optional ByVal Texto As String = "", Optional ByVal Mensaje As Boolean = True)
        If Depura_Fic Then
            Dim Nf As Integer = FreeFile()
            FileOpen(Nf, WsofysPath & "\DEPURA.TXT", OpenMode.Append)
            PrintLine(Nf, Format(Now, "dd/MM/yyyy HH:mm:ss") & " " & Texto)
            FileClose(Nf)
        End If
        If Depura_Men And Mensaje Then
            MsgBox(Texto, MsgBoxStyle.Information, "DEPURACIÓN (" & Glo_Catalogo & ")")
        End If
    End Sub

    ''' <summary>
    ''' Registro de control de Braletro (tiempos, SQL lanzado desde iSql, impresiones, tareas,
    ''' errores de balanza) en la tabla CTR de la empresa, con el tipo delante del texto.
    ''' </summary>
    Public Sub Controla_Braletro(ByVal Texto As String, ByVal Tipo As String)
        Dim Txt As String = Trim(Tipo & ": " & Texto)
        Dim Avisa_Ant As Boolean = Avisa_Error

        Depura("CONTROL " & Txt, False)
        Avisa_Error = False
        Sql_Valores("", "INSERT INTO CTR (CODCTR, USUCTR, HORCTR, TXTCTR) SELECT ISNULL(MAX(CODCTR),0)+1, @P1, @P2, @P3 FROM CTR",
                    Mid(Glo_Usu, 1, 8), Format(Now, "dd/MM/yyyy HH:mm:ss"), Mid(Txt, 1, 250))
        Avisa_Error = Avisa_Ant
    End Sub

    ''' <summary>
    ''' Espera Segundos sin bloquear la pantalla.
    ''' </summary>
    Public Sub Retardo(ByVal Segundos As Double)
        Dim Fin As Date = Now.AddSeconds(Segundos)
        Do While Now < Fin
            Application.DoEvents()
            Threading.Thread.Sleep(50)
        Loop
    End Sub

    '------------------------------------------------------------------------------------------------------------
    '-- SQL CON LOS VALORES COMO PARÁMETROS @P1, @P2... EN EL ORDEN DADO.
    '-- Cnn vacío es la empresa en uso; una cadena .MDB (o empresa Access) va por Jet.
    '------------------------------------------------------------------------------------------------------------

    Public Function Sel_Valores(ByVal Cnn As String, ByVal Query As String, ByVal ParamArray Valores() As Object) As DataSet
        Dim Ds As New DataSet
        Dim Da As Common.DbDataAdapter = Nothing
        Dim I As Integer

        If Haz_Susti_Tablas Then Query = Sustituye_Tablas(Query)
        Depura("AccesoDatos: " & Query, False)
        Try
            If Es_Cnn_Sql(Cnn) Then
                If Cnn = "" Then Cnn = Genera_Cnn("", "")
                Dim DaSql As New SqlDataAdapter(Query, Cnn)
                For I = 0 To UBound(Valores)
                    DaSql.SelectCommand.Parameters.AddWithValue("@P" & (I + 1), Valor_Sql(Valores(I)))
                Next
                DaSql.SelectCommand.CommandTimeout = 300
                Da = DaSql
            Else
                ' Jet toma los parámetros por su orden.
                If Cnn = "" Then Cnn = Genera_Cnn("", "")
                Dim DaOle As New OleDbDataAdapter(Query, Cnn)
                For I = 0 To UBound(Valores)
                    DaOle.SelectCommand.Parameters.AddWithValue("@P" & (I + 1), Valor_Sql(Valores(I)))
                Next
                Da = DaOle
            End If
            Da.Fill(Ds)
            Da.Dispose()
        Catch ex As Exception
            Error_Valores(Query, ex)
        End Try
        Return Ds
    End Function

    Public Function Sql_Valores(ByVal Cnn As String, ByVal Query As String, ByVal ParamArray Valores() As Object) As Boolean
        Dim Cmd As Common.DbCommand
        Dim I As Integer

        If Haz_Susti_Tablas Then Query = Sustituye_Tablas(Query)
        Depura("AccesoDatos: " & Query, False)
        Try
            If Es_Cnn_Sql(Cnn) Then
                If Cnn = "" Then Cnn = Genera_Cnn("", "")
                Cmd = New SqlCommand(Query, New SqlConnection(Cnn))
                Cmd.CommandTimeout = 0
            Else
                If Cnn = "" Then Cnn = Genera_Cnn("", "")
                Cmd = New OleDbCommand(Query, New OleDbConnection(Cnn))
            End If
            For I = 0 To UBound(Valores)
                Dim P As Common.DbParameter = Cmd.CreateParameter()
                P.ParameterName = "@P" & (I + 1)
                P.Value = Valor_Sql(Valores(I))
                Cmd.Parameters.Add(P)
            Next
            Cmd.Connection.Open()
            Try
                Cmd.ExecuteNonQuery()
            Finally
                Cmd.Connection.Close()
            End Try
            Return True
        Catch ex As Exception
            Error_Valores(Query, ex)
            Return False
        End Try
    End Function

    ' Añade Dato al final de los valores de una consulta (Valores se declara vacío: Valores(-1)).
    Public Sub Añade_Valor(ByRef Valores() As Object, ByVal Dato As Object)
        ReDim Preserve Valores(UBound(Valores) + 1)
        Valores(UBound(Valores)) = Dato
    End Sub

    Private Function Es_Cnn_Sql(ByVal Cnn As String) As Boolean
        Return (SqlServer And InStr(UCase(Cnn), ".MDB") = 0) Or InStr(Cnn, "Catalog=") > 0
    End Function

    Private Function Valor_Sql(ByVal Dato As Object) As Object
        If Dato Is Nothing Then Return DBNull.Value
        Return Dato
    End Function

    Private Sub Error_Valores(ByVal Query As String, ByVal ex As Exception)
        Depura("### Error SQL ### " & Query & " " & ex.Message, False)
        If Avisa_Error And Not Ejecutando_Tarea Then
            MsgBox(ex.ToString & " en " & vbLf & Query, MsgBoxStyle.Critical, "AVISO IMPORTANTE")
        End If
    End Sub

End Module
