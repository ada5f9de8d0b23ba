Imports System.IO
Imports System.Text
Imports System.Net.Sockets

''' <summary>
''' Holds one TcpClient shared by the scale-PC and display routines below. Each send routine
''' reconnects it when needed. Lee_Peso_TCPIP sets it aside for a short-lived connection and puts it
''' back afterwards.
''' </summary>
Module ComTcpiP
    ' *************** definir un objeto socket tcp/ip global ****************************

    ' Conexión de la balanza PC y el visor: se abre (Comm_Par1, Comm_Par2) al usarla cuando no está abierta
    Dim serverListener As TcpClient

    ''' <summary>
    ''' Runs one numbered scale-PC command. The Select picks the case from MsgBal and builds
    ''' "EPLCMD" plus the three-digit code and any payload. It sends this with Envia_Msg_BalanzaPC
    ''' and checks the reply. A failing reply is reported with a message box or on the calling form.
    ''' Only the sale cases 13, 19 and 21 copy reply fields into the Dev* ByRef arguments.
    ''' </summary>
    Public Function EpelsaBalPC(ByVal MsgBal As Short, ByVal Cantidad As Integer, ByVal Precio As Double, ByVal Descripcion As String,
                                ByRef DatosDevueltos As Boolean, ByRef DevPeso As Double, ByRef DevCant As Double, ByRef DevPrecio As Double,
                                ByRef DevTotal As Double, ByRef DevTransacc As Integer, ByVal ErrorTxt As String, ByVal IdPantalla As Short,
                                ByVal MensajeBox As String) As String
        Dim Cmd As String
        Dim MsgName As String
        Dim MsgResp As String
        ErrorTxt = ""
        ' Because MsgResp starts empty, a MsgBal with no matching case sends nothing and returns
        ' "".
        MsgResp = ""
        ' Reset first, so only a sale reply with a nonzero transaction number leaves it True.
        DatosDevueltos = False
        Select Case MsgBal
            Case 50
                MsgName = "Ocultar panel pesaje"
                ' Format pads the code to three digits, so 50 gives "EPLCMD050". The reply is
                ' compared against this text with "EPL" removed, which is "CMD050".
                Cmd = "EPLCMD" & Format(MsgBal, "000")
                MsgResp = Envia_Msg_BalanzaPC(Cmd & vbCrLf)
                ' An error is shown only when all three tests hold: the reply is not exactly
                ' "CMD050", it does not hold "OK" without "KO", and it is not "CMD050KO055". So
                ' "CMD050", "CMD050OK" and "CMD050KO055" all pass, while "CMD050KO" is an error.
                ' An empty reply from a failed send is also an error. The cases below use the same
                ' first two tests.
                If MsgResp <> Replace(Cmd, "EPL", "") And Not (InStr(MsgResp, "OK") > 0 And InStr(MsgResp, "KO") = 0) And MsgResp <> "CMD050KO055" Then
                    ' "S" pops a modal message. Any other value writes the text into Msg2 of the
                    ' form in slot IdPantalla of Forms, the array Abre_Form fills. IdPantalla must
                    ' therefore be a slot whose Panta is set.
                    If MensajeBox = "S" Then
                        MsgBox("Error en " & MsgName)
                    Else
                        Forms(IdPantalla).Panta.Msg2.Text = "Error en " & MsgName
                    End If
                End If
            Case 51
                MsgName = "Mostrar panel pesaje"
                Cmd = "EPLCMD" & Format(MsgBal, "000")
                MsgResp = Envia_Msg_BalanzaPC(Cmd & vbCrLf)
                If MsgResp <> Replace(Cmd, "EPL", "") And Not (InStr(MsgResp, "OK") > 0 And InStr(MsgResp, "KO") = 0) And MsgResp <> "CMD051" Then
                    If MensajeBox = "S" Then
                        MsgBox("Error en " & MsgName)
                    Else
                        Forms(IdPantalla).Panta.Msg2.Text = "Error en " & MsgName
                    End If
                End If
            Case 52
                MsgName = "Forzar formulario Minimizado"
                Cmd = "EPLCMD" & Format(MsgBal, "000")
                MsgResp = Envia_Msg_BalanzaPC(Cmd & vbCrLf)
                If MsgResp <> Replace(Cmd, "EPL", "") And Not (InStr(MsgResp, "OK") > 0 And InStr(MsgResp, "KO") = 0) Then
                    If MensajeBox = "S" Then
                        MsgBox("Error en " & MsgName)
                    Else
                        Forms(IdPantalla).Panta.Msg2.Text = "Error en " & MsgName
                    End If
                End If
            Case 53
                MsgName = "Forzar formulario Maximizado"
                Cmd = "EPLCMD" & Format(MsgBal, "000")
                MsgResp = Envia_Msg_BalanzaPC(Cmd & vbCrLf)
                If MsgResp <> Replace(Cmd, "EPL", "") And Not (InStr(MsgResp, "OK") > 0 And InStr(MsgResp, "KO") = 0) Then
                    If MensajeBox = "S" Then
                        MsgBox("Error en " & MsgName)
                    Else
                        Forms(IdPantalla).Panta.Msg2.Text = "Error en " & MsgName
                    End If
                End If
            Case 61
                MsgName = "Realizar Beep acumular"
                Cmd = "EPLCMD" & Format(MsgBal, "000")
                MsgResp = Envia_Msg_BalanzaPC(Cmd & vbCrLf)
                If MsgResp <> Replace(Cmd, "EPL", "") And Not (InStr(MsgResp, "OK") > 0 And InStr(MsgResp, "KO") = 0) Then
                    If MensajeBox = "S" Then
                        MsgBox("Error en " & MsgName)
                    Else
                        Forms(IdPantalla).Panta.Msg2.Text = "Error en " & MsgName
                    End If
                End If
            Case 99
                MsgName = "Finalizar ejecución BAL.EXE"
                Cmd = "EPLCMD" & Format(MsgBal, "000")
                MsgResp = Envia_Msg_BalanzaPC(Cmd & vbCrLf)
                If MsgResp <> Replace(Cmd, "EPL", "") And Not (InStr(MsgResp, "OK") > 0 And InStr(MsgResp, "KO") = 0) Then
                    If MensajeBox = "S" Then
                        MsgBox("Error en " & MsgName)
                    Else
                        Forms(IdPantalla).Panta.Msg2.Text = "Error en " & MsgName
                    End If
                End If
            ' Codes 1 to 3 and 5 to 9, like 50 to 99 above, send only the bare command and use the
            ' shared reply check.
            Case 1
                MsgName = "Solicitud de Display"
                Cmd = "EPLCMD" & Format(MsgBal, "000")
                MsgResp = Envia_Msg_BalanzaPC(Cmd & vbCrLf)
                If MsgResp <> Replace(Cmd, "EPL", "") And Not (InStr(MsgResp, "OK") > 0 And InStr(MsgResp, "KO") = 0) Then
                    If MensajeBox = "S" Then
                        MsgBox("Error en " & MsgName)
                    Else
                        Forms(IdPantalla).Panta.Msg2.Text = "Error en " & MsgName
                    End If
                End If
            Case 2
                MsgName = "Efectuar Tara Pesada"
                Cmd = "EPLCMD" & Format(MsgBal, "000")
                MsgResp = Envia_Msg_BalanzaPC(Cmd & vbCrLf)
                If MsgResp <> Replace(Cmd, "EPL", "") And Not (InStr(MsgResp, "OK") > 0 And InStr(MsgResp, "KO") = 0) Then
                    If MensajeBox = "S" Then
                        MsgBox("Error en " & MsgName)
                    Else
                        Forms(IdPantalla).Panta.Msg2.Text = "Error en " & MsgName
                    End If
                End If
            Case 3
                MsgName = "Fijar/Desfijar Tara Pesada"
                Cmd = "EPLCMD" & Format(MsgBal, "000")
                MsgResp = Envia_Msg_BalanzaPC(Cmd & vbCrLf)
                If MsgResp <> Replace(Cmd, "EPL", "") And Not (InStr(MsgResp, "OK") > 0 And InStr(MsgResp, "KO") = 0) Then
                    If MensajeBox = "S" Then
                        MsgBox("Error en " & MsgName)
                    Else
                        Forms(IdPantalla).Panta.Msg2.Text = "Error en " & MsgName
                    End If
                End If
            Case 4
                MsgName = "Tara Numérica (Es fija)"
                ' Here Cmd itself holds the tare taken from Cantidad. It is formatted by formato
                ' with the pattern "00000". An exact echo must therefore repeat "CMD004" followed
                ' by that tare text, although a reply with "OK" and no "KO" still passes.
                Cmd = "EPLCMD" & Format(MsgBal, "000") & formato(Cantidad, "00000", 0)
                MsgResp = Envia_Msg_BalanzaPC(Cmd & vbCrLf)
                If MsgResp <> Replace(Cmd, "EPL", "") And Not (InStr(MsgResp, "OK") > 0 And InStr(MsgResp, "KO") = 0) Then
                    If MensajeBox = "S" Then
                        MsgBox("Error en " & MsgName)
                    Else
                        Forms(IdPantalla).Panta.Msg2.Text = "Error en " & MsgName
                    End If
                End If
            Case 5
                MsgName = "Eliminar Tara (Pesada-Numérica)"
                Cmd = "EPLCMD" & Format(MsgBal, "000")
                MsgResp = Envia_Msg_BalanzaPC(Cmd & vbCrLf)
                If MsgResp <> Replace(Cmd, "EPL", "") And Not (InStr(MsgResp, "OK") > 0 And InStr(MsgResp, "KO") = 0) Then
                    If MensajeBox = "S" Then
                        MsgBox("Error en " & MsgName)
                    Else
                        Forms(IdPantalla).Panta.Msg2.Text = "Error en " & MsgName
                    End If
                End If
            Case 6
                MsgName = "Expandir/Contraer Formulario"
                Cmd = "EPLCMD" & Format(MsgBal, "000")
                MsgResp = Envia_Msg_BalanzaPC(Cmd & vbCrLf)
                If MsgResp <> Replace(Cmd, "EPL", "") And Not (InStr(MsgResp, "OK") > 0 And InStr(MsgResp, "KO") = 0) Then
                    If MensajeBox = "S" Then
                        MsgBox("Error en " & MsgName)
                    Else
                        Forms(IdPantalla).Panta.Msg2.Text = "Error en " & MsgName
                    End If
                End If
            Case 7
                MsgName = "Habilitar/Deshabilitar Botones Funciones Formulario"
                Cmd = "EPLCMD" & Format(MsgBal, "000")
                MsgResp = Envia_Msg_BalanzaPC(Cmd & vbCrLf)
                If MsgResp <> Replace(Cmd, "EPL", "") And Not (InStr(MsgResp, "OK") > 0 And InStr(MsgResp, "KO") = 0) Then
                    If MensajeBox = "S" Then
                        MsgBox("Error en " & MsgName)
                    Else
                        Forms(IdPantalla).Panta.Msg2.Text = "Error en " & MsgName
                    End If
                End If
            Case 8
                MsgName = "Efectuar Cero de Tecla"
                Cmd = "EPLCMD" & Format(MsgBal, "000")
                MsgResp = Envia_Msg_BalanzaPC(Cmd & vbCrLf)
                If MsgResp <> Replace(Cmd, "EPL", "") And Not (InStr(MsgResp, "OK") > 0 And InStr(MsgResp, "KO") = 0) Then
                    If MensajeBox = "S" Then
                        MsgBox("Error en " & MsgName)
                    Else
                        Forms(IdPantalla).Panta.Msg2.Text = "Error en " & MsgName
                    End If
                End If
            Case 9
                MsgName = "Apertura Cajón monedero"
                Cmd = "EPLCMD" & Format(MsgBal, "000")
                MsgResp = Envia_Msg_BalanzaPC(Cmd & vbCrLf)
                If MsgResp <> Replace(Cmd, "EPL", "") And Not (InStr(MsgResp, "OK") > 0 And InStr(MsgResp, "KO") = 0) Then
                    If MensajeBox = "S" Then
                        MsgBox("Error en " & MsgName)
                    Else
                        Forms(IdPantalla).Panta.Msg2.Text = "Error en " & MsgName
                    End If
                End If
            Case 10
                MsgName = "Artículo Pesado venta por Kg."
                Cmd = "EPLCMD" & Format(MsgBal, "000")
                ' The payload is the price through Formato_Cobol with arguments 4 and 2, then the
                ' first 16 characters of Descripcion through formato with width 16, then the fixed
                ' flags "TTTTTF". Cmd keeps only the code, so the echo test below compares against
                ' "CMD010" alone. The text is sent as ASCII, so accented letters go out as "?".
                MsgResp = Envia_Msg_BalanzaPC(Cmd & Formato_Cobol(Precio, 4, 2, "") &
                    formato(Mid(Descripcion, 1, 16), "", 16) & "TTTTTF" & vbCrLf)
                If MsgResp <> Replace(Cmd, "EPL", "") And Not (InStr(MsgResp, "OK") > 0 And InStr(MsgResp, "KO") = 0) Then
                    ' For the company checked here, a reply holding both "CMD010" and "KO" sets
                    ' MensajeBox to "N", which moves the report to Msg2. Any other failing reply
                    ' is opened in an InputBox. Whatever is left there, empty if cancelled,
                    ' replaces the reply this function returns.
                    If Empresa("DORTELOR") Then
                        If InStr(MsgResp, "CMD010") > 0 And InStr(MsgResp, "KO") > 0 Then
                            MensajeBox = "N"
                        Else
                            MsgResp = InputBox("MENSAJE DEVUELTO", "MENSAJE DEVUELTO", MsgResp)
                        End If
                    End If
                    If MensajeBox = "S" Then
                        MsgBox("Error en " & MsgName & vbCrLf & "### Visualice la ventana Metrológica ###" & vbCrLf & "### Pase la balanza por peso 0 ###")
                    Else
                        Forms(IdPantalla).Panta.Msg2.Text = "Error en " & MsgName & vbCrLf & "### Visualice la ventana Metrológica ###" & vbCrLf & "### Pase la balanza por peso 0 ###"
                    End If
                End If
            Case 11
                MsgName = "Artículo Pesado venta por 100g."
                Cmd = "EPLCMD" & Format(MsgBal, "000")
                MsgResp = Envia_Msg_BalanzaPC(Cmd & Formato_Cobol(Precio, 4, 2, "") &
                    formato(Mid(Descripcion, 1, 16), "", 16) & "TTTTTF" & vbCrLf)
                If MsgResp <> Replace(Cmd, "EPL", "") And Not (InStr(MsgResp, "OK") > 0 And InStr(MsgResp, "KO") = 0) Then
                    If MensajeBox = "S" Then
                        MsgBox("Error en " & MsgName & vbCrLf & "### Visualice la ventana Metrológica ###" & vbCrLf & "### Pase la balanza por peso 0 ###")
                    Else
                        Forms(IdPantalla).Panta.Msg2.Text = "Error en " & MsgName & vbCrLf & "### Visualice la ventana Metrológica ###" & vbCrLf & "### Pase la balanza por peso 0 ###"
                    End If
                End If
            Case 12
                MsgName = "Artículo no Pesado (Venta Unidades)"
                Cmd = "EPLCMD" & Format(MsgBal, "000")
                ' Cantidad is padded to two digits, so 3 becomes "03". A value of 100 or more
                ' widens the field to three digits and shifts every later field. Descripcion is
                ' cut to 16 characters but not padded, so a short description shortens the message
                ' and "F" follows it directly.
                MsgResp = Envia_Msg_BalanzaPC(Cmd & Format(Cantidad, "00") & Formato_Cobol(Precio, 4, 2, "") & Mid(Descripcion, 1, 16) & "F" & vbCrLf)
                If MsgResp <> Replace(Cmd, "EPL", "") And Not (InStr(MsgResp, "OK") > 0 And InStr(MsgResp, "KO") = 0) Then
                    If MensajeBox = "S" Then
                        MsgBox("Error en " & MsgName & vbCrLf & "### Visualice la ventana Metrológica ###")
                    Else
                        Forms(IdPantalla).Panta.Msg2.Text = "Error en " & MsgName & vbCrLf & "### Visualice la ventana Metrológica ###"
                    End If
                End If
            ' Sends only the code. On success the reply carries the sale data read below.
            Case 13
                MsgName = "Realizar Venta"
                Cmd = "EPLCMD" & Format(MsgBal, "000")
                MsgResp = Envia_Msg_BalanzaPC(Cmd & vbCrLf)
                If MsgResp <> Replace(Cmd, "EPL", "") And Not (InStr(MsgResp, "OK") > 0 And InStr(MsgResp, "KO") = 0) Then
                    If MensajeBox = "S" Then
                        MsgBox("Error en " & MsgName & vbCrLf & "### Visualice la ventana Metrológica ###" & vbCrLf & "### Pase la balanza por peso 0 ###")
                    Else
                        Forms(IdPantalla).Panta.Msg2.Text = "Error en " & MsgName & vbCrLf & "### Visualice la ventana Metrológica ###" & vbCrLf & "### Pase la balanza por peso 0 ###"
                    End If
                Else
                    ' A good sale reply is read at fixed 1-based positions: 7-13 weight, 14-15
                    ' quantity, 16-23 price, 25-32 total and 33-37 transaction number. Positions
                    ' 1-6 and 24 are not read. Each slice goes through Valor. A bare "CMD013" echo
                    ' passes the check but yields empty slices, and a reply accepted only for
                    ' holding "OK" is sliced the same way.
                    DevPeso = Valor(Mid(MsgResp, 7, 7))
                    DevCant = Valor(Mid(MsgResp, 14, 2))
                    DevPrecio = Valor(Mid(MsgResp, 16, 8))
                    DevTotal = Valor(Mid(MsgResp, 25, 8))
                    ' CInt rounds the parsed value to the nearest integer.
                    DevTransacc = CInt(Valor(Mid(MsgResp, 33, 5)))
                    ' An Integer used as a condition counts as True when nonzero. So any nonzero
                    ' transaction number, including a negative one, marks the data as returned.
                    If DevTransacc Then
                        DatosDevueltos = True
                    Else
                        ErrorTxt = "TRANSACCIÓN ES 0"
                        DatosDevueltos = False
                    End If
                End If
            Case 14
                MsgName = "Recarga skin.cfg (Fichero configuración aspecto)"
                Cmd = "EPLCMD" & Format(MsgBal, "000")
                MsgResp = Envia_Msg_BalanzaPC(Cmd & vbCrLf)
                If MsgResp <> Replace(Cmd, "EPL", "") And Not (InStr(MsgResp, "OK") > 0 And InStr(MsgResp, "KO") = 0) Then
                    If MensajeBox = "S" Then
                        MsgBox("Error en " & MsgName)
                    Else
                        Forms(IdPantalla).Panta.Msg2.Text = "Error en " & MsgName
                    End If
                End If
            ' There is no reply check here. The raw reply is returned for the caller to read, and
            ' nothing is shown on failure.
            Case 15
                MsgName = "Solicitar Total Genérico"
                Cmd = "EPLCMD" & Format(MsgBal, "000")
                MsgResp = Envia_Msg_BalanzaPC(Cmd & vbCrLf)
            Case 16
                MsgName = "Borrado del Total Genérico"
                Cmd = "EPLCMD" & Format(MsgBal, "000")
                MsgResp = Envia_Msg_BalanzaPC(Cmd & vbCrLf)
                If MsgResp <> Replace(Cmd, "EPL", "") And Not (InStr(MsgResp, "OK") > 0 And InStr(MsgResp, "KO") = 0) Then
                    If MensajeBox = "S" Then
                        MsgBox("Error en " & MsgName)
                    Else
                        Forms(IdPantalla).Panta.Msg2.Text = "Error en " & MsgName
                    End If
                End If
            Case 17
                MsgName = "Escritura en Display"
                Cmd = "EPLCMD" & Format(MsgBal, "000")
                ' Padding with 100 spaces before taking 34 characters makes the display text
                ' exactly 34 long. Shorter text is space-filled and longer text is cut.
                Descripcion = Descripcion & Space(100)
                MsgResp = Envia_Msg_BalanzaPC(Cmd & Mid(Descripcion, 1, 34) & vbCrLf)
                If MsgResp <> Replace(Cmd, "EPL", "") And Not (InStr(MsgResp, "OK") > 0 And InStr(MsgResp, "KO") = 0) Then
                    If MensajeBox = "S" Then
                        MsgBox("Error en " & MsgName)
                    Else
                        Forms(IdPantalla).Panta.Msg2.Text = "Error en " & MsgName
                    End If
                End If
            Case 1017
                MsgName = "Escritura en Display"
                ' Subtracting 1000 sends command "EPLCMD017", the same display write as case 17,
                ' but with text composed from Descripcion.
                Cmd = "EPLCMD" & Format(MsgBal - 1000, "000")
                ' Only fields 1 and 2 of the semicolon list are used.
                Dim campos() As String = Get_Campos_PuntiComa(Descripcion)
                ' Field 1 is right-aligned in 8 characters. A field longer than 8 gives Space a
                ' negative count, which raises an error.
                Dim textoop As String = "OP." & Space(8 - Len(campos(1))) & campos(1)
                textoop += "lineas "
                ' For example, fields "42" and "12,50" give "OP.      42lineas Total 12,50". That
                ' is 29 characters, which the padding below fills to 34.
                textoop = textoop & "Total " & campos(2)
                textoop += Space(100)
                MsgResp = Envia_Msg_BalanzaPC(Cmd & Mid(textoop, 1, 34) & vbCrLf)
                If MsgResp <> Replace(Cmd, "EPL", "") And Not (InStr(MsgResp, "OK") > 0 And InStr(MsgResp, "KO") = 0) Then
                    If MensajeBox = "S" Then
                        MsgBox("Error en " & MsgName)
                    Else
                        Forms(IdPantalla).Panta.Msg2.Text = "Error en " & MsgName
                    End If
                End If
            Case 18
                MsgName = "Borrado de Display"
                Cmd = "EPLCMD" & Format(MsgBal, "000")
                MsgResp = Envia_Msg_BalanzaPC(Cmd & vbCrLf)
                If MsgResp <> Replace(Cmd, "EPL", "") And Not (InStr(MsgResp, "OK") > 0 And InStr(MsgResp, "KO") = 0) Then
                    If MensajeBox = "S" Then
                        MsgBox("Error en " & MsgName)
                    Else
                        Forms(IdPantalla).Panta.Msg2.Text = "Error en " & MsgName
                    End If
                End If
            Case 19
                ' Sends the same payload as case 10 and reads the reply like case 13.
                MsgName = "Artículo Pesado venta por Kg. y Acumular Transacción"
                Cmd = "EPLCMD" & Format(MsgBal, "000")
                MsgResp = Envia_Msg_BalanzaPC(Cmd & Formato_Cobol(Precio, 4, 2, "") & formato(Mid(Descripcion, 1, 16), "", 16) & "TTTTTF" & vbCrLf)
                If MsgResp <> Replace(Cmd, "EPL", "") And Not (InStr(MsgResp, "OK") > 0 And InStr(MsgResp, "KO") = 0) Then
                    If MensajeBox = "S" Then
                        MsgBox("Error en " & MsgName & vbCrLf & "### Visualice la ventana Metrológica ###" & vbCrLf & "### Pase la balanza por peso 0 ###")
                    Else
                        Forms(IdPantalla).Panta.Msg2.Text = "Error en " & MsgName & vbCrLf & "### Visualice la ventana Metrológica ###" & vbCrLf & "### Pase la balanza por peso 0 ###"
                    End If
                Else
                    DevPeso = Valor(Mid(MsgResp, 7, 7))
                    DevCant = Valor(Mid(MsgResp, 14, 2))
                    DevPrecio = Valor(Mid(MsgResp, 16, 8))
                    DevTotal = Valor(Mid(MsgResp, 25, 8))
                    DevTransacc = CInt(Valor(Mid(MsgResp, 33, 5)))
                    If DevTransacc Then
                        DatosDevueltos = True
                    Else
                        ErrorTxt = "TRANSACCIÓN ES 0"
                        DatosDevueltos = False
                    End If
                End If
            ' Sends the case 10 payload but does not parse the reply. The Dev* arguments keep
            ' their incoming values and DatosDevueltos stays False.
            Case 20
                MsgName = "Artículo Pesado venta por 100g. y Acumular Transacción"
                Cmd = "EPLCMD" & Format(MsgBal, "000")
                MsgResp = Envia_Msg_BalanzaPC(Cmd & Formato_Cobol(Precio, 4, 2, "") &
                    formato(Mid(Descripcion, 1, 16), "", 16) & "TTTTTF" & vbCrLf)
                If MsgResp <> Replace(Cmd, "EPL", "") And Not (InStr(MsgResp, "OK") > 0 And InStr(MsgResp, "KO") = 0) Then
                    If MensajeBox = "S" Then
                        MsgBox("Error en " & MsgName & vbCrLf & "### Visualice la ventana Metrológica ###" & vbCrLf & "### Pase la balanza por peso 0 ###")
                    Else
                        Forms(IdPantalla).Panta.Msg2.Text = "Error en " & MsgName & vbCrLf & "### Visualice la ventana Metrológica ###" & vbCrLf & "### Pase la balanza por peso 0 ###"
                    End If
                End If
            ' Sends the case 12 payload and reads the reply like case 13.
            Case 21
                MsgName = "Artículo no Pesado (Venta Unidades) y Acumular Transacción"
                Cmd = "EPLCMD" & Format(MsgBal, "000")
                MsgResp = Envia_Msg_BalanzaPC(Cmd & Format(Cantidad, "00") & Formato_Cobol(Precio, 4, 2, "") & Mid(Descripcion, 1, 16) & "F" & vbCrLf)
                If MsgResp <> Replace(Cmd, "EPL", "") And Not (InStr(MsgResp, "OK") > 0 And InStr(MsgResp, "KO") = 0) Then
                    If MensajeBox = "S" Then
                        MsgBox("Error en " & MsgName & vbCrLf & "### Visualice la ventana Metrológica ###" & vbCrLf & "### Pase la balanza por peso 0 ###")
                    Else
                        Forms(IdPantalla).Panta.Msg2.Text = "Error en " & MsgName & vbCrLf & "### Visualice la ventana Metrológica ###" & vbCrLf & "### Pase la balanza por peso 0 ###"
                    End If
                Else
                    DevPeso = Valor(Mid(MsgResp, 7, 7))
                    DevCant = Valor(Mid(MsgResp, 14, 2))
                    DevPrecio = Valor(Mid(MsgResp, 16, 8))
                    DevTotal = Valor(Mid(MsgResp, 25, 8))
                    DevTransacc = CInt(Valor(Mid(MsgResp, 33, 5)))
                    If DevTransacc Then
                        DatosDevueltos = True
                    Else
                        ErrorTxt = "TRANSACCIÓN ES 0"
                        DatosDevueltos = False
                    End If
                End If
            Case 96
                MsgName = "Desactivar Retroceso Impresora/Etiquetadora al inicio Impresión"
                Cmd = "EPLCMD" & Format(MsgBal, "000")
                MsgResp = Envia_Msg_BalanzaPC(Cmd & vbCrLf)
                If MsgResp <> Replace(Cmd, "EPL", "") And Not (InStr(MsgResp, "OK") > 0 And InStr(MsgResp, "KO") = 0) Then
                    If MensajeBox = "S" Then
                        MsgBox("Error en " & MsgName)
                    Else
                        Forms(IdPantalla).Panta.Msg2.Text = "Error en " & MsgName
                    End If
                End If
            Case 97
                MsgName = "Test Etiquetadora"
                Cmd = "EPLCMD" & Format(MsgBal, "000")
                MsgResp = Envia_Msg_BalanzaPC(Cmd & vbCrLf)
                If MsgResp <> Replace(Cmd, "EPL", "") And Not (InStr(MsgResp, "OK") > 0 And InStr(MsgResp, "KO") = 0) Then
                    If MensajeBox = "S" Then
                        MsgBox("Error en " & MsgName)
                    Else
                        Forms(IdPantalla).Panta.Msg2.Text = "Error en " & MsgName
                    End If
                End If
            Case 98
                MsgName = "Test Impresora"
                Cmd = "EPLCMD" & Format(MsgBal, "000")
                MsgResp = Envia_Msg_BalanzaPC(Cmd & vbCrLf)
                ' Only the first six reply characters are compared with "CMD098" here, so an echo
                ' followed by extra text also passes.
                If Mid(MsgResp, 1, 6) <> Replace(Cmd, "EPL", "") And Not (InStr(MsgResp, "OK") > 0 And InStr(MsgResp, "KO") = 0) Then
                    If MensajeBox = "S" Then
                        MsgBox("Error en " & MsgName)
                    Else
                        Forms(IdPantalla).Panta.Msg2.Text = "Error en " & MsgName
                    End If
                End If
        End Select
        ' The trimmed reply is returned in every case, including after a reported error.
        EpelsaBalPC = MsgResp
    End Function

    ''' <summary>
    ''' Sends Msg over the shared connection and returns the reply read up to LF, trimmed. A client
    ''' is created from Comm_Par1 and Comm_Par2 only when none exists or it reports not connected.
    ''' Consecutive commands therefore reuse one socket. Msg is encoded as ASCII, one byte per
    ''' character.
    ''' </summary>
    Function Envia_Msg_BalanzaPC(ByVal Msg As String) As String
        Dim Visor As Stream
        Dim bytesToSend As Byte()
        Dim DataSent As String = ""
        Try
            ' Connected reflects the socket state as of its last operation. A peer that dropped
            ' silently is therefore only noticed when the write or read below fails.
            If serverListener Is Nothing OrElse Not serverListener.Connected Then serverListener = New TcpClient(Comm_Par1, Comm_Par2)
            Visor = serverListener.GetStream()
            serverListener.SendBufferSize = 256
            bytesToSend = System.Text.Encoding.ASCII.GetBytes(Msg)
            Visor.Write(bytesToSend, 0, bytesToSend.Length)
            DataSent = Escucha_BalanzaPC()
        Catch ex As Exception
            ' Any failure to connect, write or read lands here. The full exception text is shown,
            ' and the function carries on with whatever DataSent held, normally "". EpelsaBalPC
            ' then treats that as a failed reply.
            MsgBox("AVISO: " & ex.ToString)
        End Try
        ' The final Trim removes the CR that Escucha_BalanzaPC keeps before the LF.
        DataSent = Cadena(DataSent).Trim
        Envia_Msg_BalanzaPC = DataSent
    End Function

    ''' <summary>
    ''' Reads one byte at a time until LF and returns everything before it, CR included. For
    ''' example, "CMD050" CR LF gives "CMD050" plus CR. If the peer closes the stream, ReadByte
    ''' returns -1, which does not fit a Byte. That raises an error the caller's Try catches. No
    ''' timeout is set here, so an open but silent connection keeps the loop waiting.
    ''' </summary>
    Function Escucha_BalanzaPC() As String
        Dim Visor As NetworkStream = serverListener.GetStream()
        Dim data As String
        Dim bytes(0) As Byte
        Escucha_BalanzaPC = ""
        Do
            bytes(0) = Visor.ReadByte
            ' Trimming NUL means a zero byte adds nothing to the reply.
            data = System.Text.Encoding.ASCII.GetString(bytes, 0, bytes.Length).Trim(ChrW(0))
            If data = vbLf Then Exit Do
            data = System.Text.Encoding.ASCII.GetString(bytes, 0, bytes.Length).Trim(ChrW(0))
            Escucha_BalanzaPC = Escucha_BalanzaPC + data
        Loop
        serverListener.GetStream().Flush()
    End Function

    ''' <summary>
    ''' Uses the same connect-and-send path as Envia_Msg_BalanzaPC on the same client. The reply is
    ''' read by Escucha_Visor, which returns a weight string instead of the raw text.
    ''' </summary>
    Function Envia_Msg_Visor(ByVal Msg As String) As String
        Dim Visor As Stream
        Dim bytesToSend As Byte()
        Dim DataSent As String = ""
        Try
            If serverListener Is Nothing OrElse Not serverListener.Connected Then serverListener = New TcpClient(Comm_Par1, Comm_Par2)
            Visor = serverListener.GetStream()
            serverListener.SendBufferSize = 256
            bytesToSend = System.Text.Encoding.ASCII.GetBytes(Msg)
            Visor.Write(bytesToSend, 0, bytesToSend.Length)
            DataSent = Escucha_Visor()
        Catch ex As Exception
            MsgBox("AVISO: " & ex.ToString)
        End Try
        DataSent = Cadena(DataSent).Trim
        Envia_Msg_Visor = DataSent
    End Function

    ''' <summary>
    ''' Reads until CR (byte 13) and keeps only the bytes after the first STX (byte 2). The STX
    ''' itself is left out because the flag is set after the append.
    ''' </summary>
    Function Escucha_Visor() As String
        Dim Visor As NetworkStream = serverListener.GetStream()
        Dim data As String
        Dim bytes(0) As Byte
        Dim Start_String As Boolean = False
        Escucha_Visor = ""
        Do
            bytes(0) = Visor.ReadByte
            If bytes(0) = 13 Then Exit Do
            data = System.Text.Encoding.ASCII.GetString(bytes, 0, bytes.Length).Trim(ChrW(0))
            If Start_String Then
                Escucha_Visor = Escucha_Visor + data
            End If
            If bytes(0) = 2 Then Start_String = True
        Loop
        serverListener.GetStream().Flush()
        ' A frame starting with "A" and holding a dot yields characters 5 to 9. For example, "A
        ' 1.250" gives "1.250". Any other frame gives the zero weight.
        If Mid(Escucha_Visor, 1, 1) = "A" And InStr(Escucha_Visor, ".") > 0 Then
            Escucha_Visor = Mid(Escucha_Visor, 5, 5)
        Else
            Escucha_Visor = "0.000"
        End If
        ' The dot becomes a comma, so both branches return comma decimals, "1,250" or "0,000".
        Escucha_Visor = Replace(Escucha_Visor, ".", ",")
    End Function

    ''' <summary>
    ''' Reads over a separate, short-lived connection. The shared client is kept in BalanzaPC while
    ''' serverListener points at a new client to the same Comm_Par1 and Comm_Par2. The saved client
    ''' is put back at the end. The swap is needed because Escucha_TCPIP reads and closes whatever
    ''' serverListener holds.
    ''' </summary>
    Function Lee_Peso_TCPIP(ByVal Msg As String) As String
        ' La lectura del peso usa su propia conexión; la de la balanza PC y el visor sigue abierta
        Dim BalanzaPC As TcpClient = serverListener
        ' This connect sits outside the Try. A refused connection therefore raises to the caller
        ' and leaves serverListener unchanged.
        serverListener = New TcpClient(Comm_Par1, Comm_Par2)
        Dim Visor As Stream = serverListener.GetStream()
        Dim bytesToSend As Byte()
        Dim DataSent As String = ""
        serverListener.SendBufferSize = 256
        Try
            bytesToSend = System.Text.Encoding.ASCII.GetBytes(Msg)
            Visor.Write(bytesToSend, 0, bytesToSend.Length)
            DataSent = Escucha_TCPIP()
        Catch ex As Exception
            MsgBox("AVISO: " & ex.ToString)
        End Try
        DataSent = Cadena(DataSent).Trim
        Lee_Peso_TCPIP = DataSent
        ' This also runs after a caught write or read error, so the shared client is restored in
        ' that case too.
        serverListener = BalanzaPC
    End Function

    ''' <summary>
    ''' Reads until CR, and an LF clears whatever was gathered, so only text after the last LF
    ''' counts. For example, LF "0012.5" CR gives "0012.5", and "xx" LF "1.2" CR gives "1.2". It
    ''' then closes the client, so it must only run on the temporary connection Lee_Peso_TCPIP
    ''' installs.
    ''' </summary>
    Function Escucha_TCPIP() As String
        Dim Visor As NetworkStream = serverListener.GetStream()
        Dim data As String
        Dim bytes(0) As Byte
        Escucha_TCPIP = ""
        Do
            bytes(0) = Visor.ReadByte
            If System.Text.Encoding.ASCII.GetString(bytes, 0, bytes.Length).Trim(ChrW(0)) = vbLf Then
                Escucha_TCPIP = ""
            Else
                If System.Text.Encoding.ASCII.GetString(bytes, 0, bytes.Length).Trim(ChrW(0)) = vbCr Then
                    Exit Do
                End If
                data = System.Text.Encoding.ASCII.GetString(bytes, 0, bytes.Length).Trim(ChrW(0))
                Escucha_TCPIP = Escucha_TCPIP + data
            End If
        Loop
        serverListener.GetStream().Flush()
        ' Closing here ends only the temporary connection, because Lee_Peso_TCPIP restores the
        ' shared one afterwards.
        serverListener.Close()
    End Function

End Module
