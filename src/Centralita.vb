''' <summary>
''' Places phone calls and sends SMS messages through native RPC libraries. Each public routine
''' binds its RPC connection, makes one request, reports any failure in a message box and then
''' unbinds.
''' </summary>
Module Centralita
    ' Las funciones de las librerías nativas las da aquí su sustituto (stubs/Centralita), con sus mismos nombres.
#If False Then
    'Llamadas
    Declare Sub PhoneLinkBindRpc Lib "PhoneLinkAPI.dll" ()
    Declare Sub PhoneLinkUnbindRpc Lib "PhoneLinkAPI.dll" ()
    ''' <summary>
    ''' The exception code is passed ByRef so the call can fill it with the transport error, while
    ''' the Integer return holds the call's own result.
    ''' </summary>
    Declare Function PhoneLinkMakeCall Lib "PhoneLinkAPI.dll" (ByVal pszPhoneNumber As String, ByRef ulRPCExceptionCode As Long) As Integer
    
    'Mensajes
    Declare Sub SMSServerBindRpc Lib "SMSServerAPI.dll" (ByVal pszIPAddress As String, ByVal pszTCPPort As String)
    Declare Sub SMSServerUnbindRpc Lib "SMSServerAPI.dll" ()
    Declare Function SMSServerSendMessage Lib "SMSServerAPI.dll" (ByVal pszPhoneNumber As String, ByVal pszMessageText As String, ByRef ulRPCExceptionCode As Long) As Integer
#End If

    Public Sub Telefono_llamada(Numero As String)
        Dim Rpc_Exc_Code As Long, Call_Ret_Val As Integer
        PhoneLinkBindRpc()
        Call_Ret_Val = PhoneLinkMakeCall(Numero, Rpc_Exc_Code)
        ' A nonzero RPC code is checked first, so a transport failure is reported alone and the
        ' return value is not examined.
        If (Rpc_Exc_Code <> 0) Then
            MsgBox("Imposible ejecutar la función, error: " & Rpc_Exc_Code, MsgBoxStyle.Critical, "MakeCall()")
        Else
            ' The exclamation style marks this as a warning rather than the critical icon
            ' used above.
            If (Call_Ret_Val <> 0) Then
                MsgBox("Error" & Call_Ret_Val, MsgBoxStyle.Exclamation, "MakeCall()")
            End If
        End If
        ' Unbinding runs after every reported outcome, but an exception raised earlier would skip
        ' it.
        PhoneLinkUnbindRpc()
    End Sub


    Public Sub Telefono_Mensaje(Numero As String, Mensaje As String)

        Dim Rpc_Exc_Code As Long, Call_Ret_Val As Integer
        Dim Server, Puerto As String
        ' Both values are asked for on every send, and an empty or cancelled prompt is passed to
        ' the bind call unchanged.
        Server = InputBox("Servidor:", "SERVIDOR", "192.168.0.88")
        Puerto = InputBox("Puerto:", "PUERTO", "65005")

        SMSServerBindRpc(Server, Puerto)
        Call_Ret_Val = SMSServerSendMessage(Numero, Mensaje, Rpc_Exc_Code)
        If (Rpc_Exc_Code <> 0) Then
            MsgBox("Imposible ejecutar la función, error: " & Rpc_Exc_Code, MsgBoxStyle.Critical, "Enviar mensaje SMS")
        Else
            If (Call_Ret_Val <> 0) Then
                MsgBox("Error" & Call_Ret_Val, MsgBoxStyle.Exclamation, "Enviar mensaje SMS")
            End If
        End If
        SMSServerUnbindRpc()
    End Sub

End Module
