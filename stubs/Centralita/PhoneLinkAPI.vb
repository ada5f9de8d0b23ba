' Stand-in for PhoneLinkAPI.dll, the library through which the program dials a number on the phone
' linked to this PC (a device, which can't be had here). A module in the global namespace, so the
' unqualified calls of Centralita.vb bind to it. The phone is the folder of the setting
' PRINEREX_TELEFONO (environment variable): each call made is a line "date;number" of its LLAMADAS.TXT.
' Without the setting the phone is not reachable: the call gives RPC error 1722, as the DLL does when
' its service does not answer.
Imports System.IO

Namespace Global

Public Module PhoneLinkAPI

    Private Const RPC_S_SERVER_UNAVAILABLE As Long = 1722
    Private Const ERROR_INVALID_PARAMETER As Integer = 87

    Private Telefono As String

    Public Sub PhoneLinkBindRpc()
        Telefono = Environment.GetEnvironmentVariable("PRINEREX_TELEFONO")
    End Sub

    Public Sub PhoneLinkUnbindRpc()
        Telefono = Nothing
    End Sub

    ''' <summary>0 when the number was dialled; 87 when it holds no digit.</summary>
    Public Function PhoneLinkMakeCall(ByVal pszPhoneNumber As String, ByRef ulRPCExceptionCode As Long) As Integer
        ulRPCExceptionCode = 0
        If String.IsNullOrEmpty(Telefono) OrElse Not Directory.Exists(Telefono) Then
            ulRPCExceptionCode = RPC_S_SERVER_UNAVAILABLE
            Return 0
        End If
        If pszPhoneNumber Is Nothing OrElse Not pszPhoneNumber.Any(AddressOf Char.IsDigit) Then Return ERROR_INVALID_PARAMETER
        File.AppendAllText(Path.Combine(Telefono, "LLAMADAS.TXT"), Date.Now.ToString("yyyy-MM-dd HH:mm:ss") & ";" & pszPhoneNumber & vbLf)
        Return 0
    End Function

End Module

End Namespace
