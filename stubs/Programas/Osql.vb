' osql, SQL Server's command-line client, which the program runs to create a company (FR_INICIO.Nueva_Empresa_SqlServer.vb:
' osql -Sserver -Uuser -Ppassword -i script -o report). As osql does, it logs in to the server, sends the
' script batch by batch (a batch ends at a line GO) and writes to the report (or the console) each batch's
' result sets and the server's messages; an error does not stop the next batches. Only SQL logins: -E
' (the Windows login) is refused.
Imports System.Data.SqlClient
Imports System.IO
Imports System.Text.RegularExpressions

Partial Module Programas

    Function Osql(Args As String()) As Integer
        Dim Opciones As New Dictionary(Of String, String)
        Dim I As Integer = 0
        While I < Args.Length
            Dim Letra As String = Mid(Args(I), 2, 1), Valor As String = Mid(Args(I), 3)
            If Valor = "" And Letra <> "E" And I + 1 < Args.Length Then I += 1 : Valor = Args(I)
            Opciones(Letra) = Valor
            I += 1
        End While
        Dim Salida As TextWriter = If(Opciones.ContainsKey("o"), New StreamWriter(Ruta(Opciones("o"))), Console.Out)
        Try
            If Opciones.ContainsKey("E") Then Throw New ArgumentException("Este servidor sólo admite inicios de sesión de SQL Server (-U, -P).")
            Using Cnn As New SqlConnection("Data Source=" & Opciones("S") & ";User ID=" & Opciones("U") & ";Password=" & If(Opciones.ContainsKey("P"), Opciones("P"), "") & ";Initial Catalog=" & If(Opciones.ContainsKey("d"), Opciones("d"), ""))
                AddHandler Cnn.InfoMessage, Sub(s, e) Salida.WriteLine(e.Message)
                Cnn.Open()
                For Each Lote As String In Regex.Split(File.ReadAllText(Ruta(Opciones("i"))), "^\s*GO\s*$", RegexOptions.Multiline Or RegexOptions.IgnoreCase)
                    If Lote.Trim() = "" Then Continue For
                    Try
                        Using Rd = New SqlCommand(Lote, Cnn) With {.CommandTimeout = 0}.ExecuteReader()
                            Do
                                If Rd.FieldCount > 0 Then
                                    Salida.WriteLine(String.Join(" ", Enumerable.Range(0, Rd.FieldCount).Select(Function(C) Rd.GetName(C))))
                                    Salida.WriteLine(New String("-"c, 20))
                                    While Rd.Read()
                                        Salida.WriteLine(String.Join(" ", Enumerable.Range(0, Rd.FieldCount).Select(Function(C) Rd(C).ToString())))
                                    End While
                                End If
                            Loop While Rd.NextResult()
                        End Using
                    Catch ex As SqlException
                        For Each E As SqlError In ex.Errors
                            Salida.WriteLine("Mens. " & E.Number & ", Nivel " & E.Class & ", Estado " & E.State & ", Servidor " & E.Server & ", Línea " & E.LineNumber)
                            Salida.WriteLine(E.Message)
                        Next
                    End Try
                Next
            End Using
            Return 0
        Catch ex As Exception
            Salida.WriteLine(ex.Message)
            Return 1
        Finally
            Salida.Flush()
            If Salida IsNot Console.Out Then Salida.Close()
        End Try
    End Function

End Module
