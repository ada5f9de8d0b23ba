' Stand-in for SMSServerAPI.dll, the client library of the SMS server that Centralita.vb calls. A module
' in the global namespace, so the unqualified calls of Centralita.vb bind to it. Every message goes to
' the server of the setting PRINEREX_SMS (environment variable, "host:port": the stand-in server of
' stubs/ServidorSms on this machine), never to the address the program passes. One connection per
' message: the line "number<TAB>text in Base64" goes out, the server's answer line is the result (0
' sent). Without the setting, or with no server there, the call gives RPC error 1722 (server not
' available), as the DLL does.
Imports System.IO
Imports System.Net.Sockets
Imports System.Text

Namespace Global

Public Module SMSServerAPI

    Private Const RPC_S_SERVER_UNAVAILABLE As Long = 1722

    Private Servidor As String

    Public Sub SMSServerBindRpc(ByVal pszIPAddress As String, ByVal pszTCPPort As String)
        Servidor = Environment.GetEnvironmentVariable("PRINEREX_SMS")
    End Sub

    Public Sub SMSServerUnbindRpc()
        Servidor = Nothing
    End Sub

    Public Function SMSServerSendMessage(ByVal pszPhoneNumber As String, ByVal pszMessageText As String, ByRef ulRPCExceptionCode As Long) As Integer
        ulRPCExceptionCode = 0
        If String.IsNullOrEmpty(Servidor) OrElse Not Servidor.Contains(":") Then
            ulRPCExceptionCode = RPC_S_SERVER_UNAVAILABLE
            Return 0
        End If
        Try
            Dim Partes() As String = Servidor.Split(":"c)
            Using Cliente As New TcpClient(Partes(0), CInt(Partes(1)))
                Dim Canal As NetworkStream = Cliente.GetStream()
                Dim Escritor As New StreamWriter(Canal, New UTF8Encoding(False))
                Escritor.Write(pszPhoneNumber & vbTab & Convert.ToBase64String(Encoding.UTF8.GetBytes(If(pszMessageText, ""))) & vbLf)
                Escritor.Flush()
                Return CInt(New StreamReader(Canal).ReadLine())
            End Using
        Catch ex As SocketException
            ulRPCExceptionCode = RPC_S_SERVER_UNAVAILABLE
            Return 0
        End Try
    End Function

End Module

End Namespace
