' Stand-in for the WhatsApp messages' service that the program posts its messages to (Whatsapp1 in
' src/Version11_Varios.vb, FUN-WHATSAPP1-; the company parameter SERVWHATS points it here); a service
' that sends messages to phones is not rebuilt. Usage:
'   ServidorWhatsapp <port> <folder>      (listens on http://127.0.0.1:<port>/)
' Each POST to /<instance>/messages/chat brings a form (token, to, body): the message is kept as the
' line "date;number;text" of <folder>/WHATSAPP.TXT (line breaks of the text as spaces) and the answer
' is {"sent":"true","message":"ok","id":n}, n the number of messages kept; a form without token or
' with a number with no digit is refused with {"error":"..."} and nothing is kept. Another path: 404.
Imports System.IO
Imports System.Net
Imports System.Text

Public Module Servidor

    Public Sub Main(Argumentos() As String)
        Dim Carpeta As String = Argumentos(1)
        Directory.CreateDirectory(Carpeta)
        Dim Mensajes As String = Path.Combine(Carpeta, "WHATSAPP.TXT")
        Dim Escucha As New HttpListener()
        Escucha.Prefixes.Add("http://127.0.0.1:" & Argumentos(0) & "/")
        Escucha.Start()
        Do
            Dim Contexto As HttpListenerContext = Escucha.GetContext()
            Try
                Dim Respuesta As String
                If Contexto.Request.HttpMethod <> "POST" OrElse Not Contexto.Request.Url.AbsolutePath.EndsWith("/messages/chat") Then
                    Contexto.Response.StatusCode = 404
                    Respuesta = "{""error"":""not found""}"
                Else
                    Dim Formulario As String
                    Using Lector As New StreamReader(Contexto.Request.InputStream, Encoding.UTF8)
                        Formulario = Lector.ReadToEnd()
                    End Using
                    Dim Token As String = Campo(Formulario, "token")
                    Dim Numero As String = Campo(Formulario, "to")
                    Dim Texto As String = Campo(Formulario, "body")
                    If Token = "" Then
                        Respuesta = "{""error"":""Wrong token. Please provide token as a GET parameter.""}"
                    ElseIf Not Numero.Any(AddressOf Char.IsDigit) Then
                        Respuesta = "{""error"":""invalid number""}"
                    Else
                        File.AppendAllText(Mensajes, Date.Now.ToString("yyyy-MM-dd HH:mm:ss") & ";" & Numero & ";" & Texto.Replace(vbCrLf, " ").Replace(vbLf, " ") & vbLf, New UTF8Encoding(False))
                        Respuesta = "{""sent"":""true"",""message"":""ok"",""id"":" & File.ReadAllLines(Mensajes).Length & "}"
                    End If
                End If
                Dim Datos() As Byte = Encoding.UTF8.GetBytes(Respuesta)
                Contexto.Response.ContentType = "application/json"
                Contexto.Response.OutputStream.Write(Datos, 0, Datos.Length)
                Contexto.Response.Close()
            Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is HttpListenerException
                Console.Error.WriteLine("ServidorWhatsapp: " & ex.Message)
            End Try
        Loop
    End Sub

    ' The value of a field of a form (name=value&...), decoded; empty when the form has none.
    Private Function Campo(Formulario As String, Nombre As String) As String
        For Each Par As String In Formulario.Split("&"c)
            Dim Igual As Integer = Par.IndexOf("="c)
            If Igual > 0 AndAlso Par.Substring(0, Igual) = Nombre Then Return WebUtility.UrlDecode(Par.Substring(Igual + 1))
        Next
        Return ""
    End Function

End Module
