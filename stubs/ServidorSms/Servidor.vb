' Stand-in for the SMS server that the program sends its text messages through (Telefono_Mensaje in
' src/Centralita.vb, by the stand-in of SMSServerAPI.dll in stubs/Centralita); a server that sends
' messages to phones is not rebuilt. Usage:
'   ServidorSms <port> <folder>      (listens on 127.0.0.1)
' Each connection brings one message, the line "number<TAB>text in Base64": the message is kept as the
' line "date;number;text" of <folder>/SMS.TXT (line breaks of the text as spaces) and the answer is 0;
' a number with no digit is refused with 1 and nothing is kept.
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text

Public Module Servidor

    Public Sub Main(Argumentos() As String)
        Dim Carpeta As String = Argumentos(1)
        Directory.CreateDirectory(Carpeta)
        Dim Escucha As New TcpListener(IPAddress.Loopback, CInt(Argumentos(0)))
        Escucha.Start()
        Do
            Using Cliente As TcpClient = Escucha.AcceptTcpClient()
                Try
                    Dim Canal As NetworkStream = Cliente.GetStream()
                    Dim Partes() As String = (If(New StreamReader(Canal, Encoding.UTF8).ReadLine(), "") & vbTab).Split(vbTab(0))
                    Dim Resultado As String = "1"
                    If Partes(0).Any(AddressOf Char.IsDigit) Then
                        Dim Texto As String = Encoding.UTF8.GetString(Convert.FromBase64String(Partes(1)))
                        File.AppendAllText(Path.Combine(Carpeta, "SMS.TXT"), Date.Now.ToString("yyyy-MM-dd HH:mm:ss") & ";" & Partes(0) & ";" & Texto.Replace(vbCrLf, " ").Replace(vbLf, " ") & vbLf, Encoding.UTF8)
                        Resultado = "0"
                    End If
                    Dim Respuesta() As Byte = Encoding.ASCII.GetBytes(Resultado & vbLf)
                    Canal.Write(Respuesta, 0, Respuesta.Length)
                Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is FormatException
                    Console.Error.WriteLine("ServidorSms: " & ex.Message)
                End Try
            End Using
        Loop
    End Sub

End Module
