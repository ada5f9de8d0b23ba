Imports System.Net
Imports System.Net.Sockets

Module JalmeraSockets

    Private Function ConnectSocket(server As String, port As Integer) As Socket
        Dim s As Socket = Nothing
        Dim hostEntry As IPHostEntry = Nothing

        ' Get host related information; an IP address is taken as it is, with no reverse lookup.
        hostEntry = New IPHostEntry With {.AddressList = Dns.GetHostAddresses(server)}

        ' Loop through the AddressList to obtain the supported AddressFamily. This is to avoid
        ' an exception that occurs when the host IP Address is not compatible with the address family
        ' (typical in the IPv6 case).
        For Each address As IPAddress In hostEntry.AddressList
            Dim ipe As New IPEndPoint(address, port)
            Dim tempSocket As _
                New Socket(ipe.AddressFamily, SocketType.Stream, ProtocolType.Tcp)

            ' A failed Connect is shown and the next address is tried; Nothing is returned when no
            ' address connects.
            On Error Resume Next
            tempSocket.Connect(ipe)
            If Err.Number <> 0 Then
                MsgBox(Err.Description)
                Err.Clear()
            End If
            On Error GoTo 0

            If tempSocket.Connected Then
                s = tempSocket
                Exit For
            Else
                Continue For
            End If
        Next
        Return s
    End Function

    ''' <summary>
    ''' Resultado returns the raw reply, "Connection failed" when no address connects, or stays
    ''' empty when a check exits early.
    ''' </summary>
    Public Sub Pedido_Farmaceutico(ByVal Doc As String, ByVal Tip As String, ByVal Num As String, ByRef Resultado As String)
        Dim Servidor As String
        Dim Conexion As String
        Dim Puerto As Integer
        Dim NuevaLinea As String
        Dim ASCIIEncoder As System.Text.Encoding = System.Text.Encoding.ASCII
        Dim Usuario As String
        Dim Pass As String
        Dim Dato As String
        Dim Pedido As String
        Dim BytesToSend() As Byte
        Dim ReceiveBytes(255) As Byte
        Dim NumberOfBytesReceived As Integer
        Dim Cab As DataSet
        Dim Det As DataSet
        Dim Art As DataSet
        Dim Lin As DataRow
        Dim Pro As DataSet
        Dim EAN As String
        Dim Pos As Integer
        Dim Importe As Double
        Dim Descuento As Double

        Importe = 0
        Pos = 0
        Descuento = 0
        Resultado = ""
        Usuario = ""
        Pass = ""
        Pedido = ""
        Dim Fal As Double
        Dim Enc As Boolean
        ' For these Get_ helpers Enc set to True means not found.
        Cab = Get_Cab(Enc, Doc, Tip, Num, "R", "*", False)
        If Enc Then
            MsgBox("Pedido de proveedor " & Num & " no encontrado")
            Exit Sub
        End If

        If Cab.Tables(0).Rows(0).Item("NRECPP") <> "CERRADO" Then
            MsgBox("Pedido " & Num & " no está CERRADO")
            Exit Sub
        End If

        ' ENVSNCPP = "S" blocks a resend even while the status still reads CERRADO.
        If Cab.Tables(0).Rows(0).Item("NRECPP") = "ENVIADO" Or Cab.Tables(0).Rows(0).Item("ENVSNCPP") = "S" Then
            MsgBox("Pedido " & Num & " ya ha sido ENVIADO")
            Exit Sub
        End If


        Pro = Get_Pro(Enc, Cab.Tables(0).Rows(0).Item("PROCPP"), "*", False)
        If Enc Then
            MsgBox("Proveedor no encontrado")
            Exit Sub
        End If

        Conexion = ""
        Servidor = ""
        If InStr(Pro.Tables(0).Rows(0).Item("NOMPRO"), "CENTRO") > 0 Then
            Conexion = "<CONEXION_1>"
            Usuario = "<USUARIO_1>"
            Pass = "<CLAVE_1>"
            Pedido = "9016"
            Servidor = "www.centrofarmaceutico.es"
            Puerto = 8777
        End If
        ' If the supplier name contains both words, this block's settings replace the first.
        If InStr(Pro.Tables(0).Rows(0).Item("NOMPRO"), "HEFAME") > 0 Then
            ' The message box waits for OK, so the private network must be connected before it is
            ' dismissed.
            MsgBox("Vaya a conexiones de red y conecte la red privada virtual y pulse intro")
            Conexion = "<CONEXION_2>"
            Usuario = "<USUARIO_2>"
            Pass = "<CLAVE_2>"
            Pedido = "0000"
            Servidor = "192.168.168.192"
            Puerto = 5000
        End If
        ' Con el parámetro SERVFARMA (servidor:puerto) el pedido va a ese servidor en lugar del del mayorista.
        If Servidor <> "" And InStr(Par("SERVFARMA"), ":") > 0 Then
            Servidor = Mid(Par("SERVFARMA"), 1, InStr(Par("SERVFARMA"), ":") - 1)
            Puerto = Val(Mid(Par("SERVFARMA"), InStr(Par("SERVFARMA"), ":") + 1))
        End If
        If Conexion = "" Or Servidor = "" Then
            MsgBox("Datos de conexión al proveedor incorrectos")
            Exit Sub
        End If

        Dim s As Socket
        s = ConnectSocket(Servidor, Puerto)
        If s Is Nothing Then
            Resultado = "Connection failed"
            Exit Sub
        End If

        ' Records go out in a fixed order before any reply is read: 0101 with user and password,
        ' 1010 order header, one 1020 per line, 1050 totals, 0199 end.
        NuevaLinea = "0101"
        NuevaLinea = NuevaLinea & formato(Cab.Tables(0).Rows(0).Item("FECCPP"), "yyyymmdd", 0)
        ' The comma from the formatted time is removed and two zeros appended, so "09,30" becomes
        ' "093000".
        NuevaLinea = NuevaLinea & Replace(formato(Hora(), "00.00", 0), ",", "") & "00"
        NuevaLinea = NuevaLinea & formato(Usuario, "", 16)
        NuevaLinea = NuevaLinea & formato(Pass, "", 8)
        Dato = NuevaLinea & vbCrLf       ' Concat with a carriage return and line feed.

        ' Translate the passed message into ASCII and store it as a Byte array.
        BytesToSend = ASCIIEncoder.GetBytes(Dato)

        ' Send it to the server using the connected socket.
        s.Send(BytesToSend, BytesToSend.Length, System.Net.Sockets.SocketFlags.None)

        NuevaLinea = "1010"
        NuevaLinea = NuevaLinea & formato(Conexion, "", 16)
        NuevaLinea = NuevaLinea & formato(Cab.Tables(0).Rows(0).Item("NUMCPP"), "", 10)
        NuevaLinea = NuevaLinea & formato("", "", 6)
        NuevaLinea = NuevaLinea & formato("", "", 6)
        NuevaLinea = NuevaLinea & formato("0", "", 1)
        NuevaLinea = NuevaLinea & formato("000", "", 3)
        NuevaLinea = NuevaLinea & formato("000", "", 3)
        NuevaLinea = NuevaLinea & formato("0000", "", 4)
        NuevaLinea = NuevaLinea & formato("", "", 3)
        NuevaLinea = NuevaLinea & formato(Pedido, "", 4)
        ' A missing or invalid FEECPP is sent as today's date.
        If IsDate(Cab.Tables(0).Rows(0).Item("FEECPP")) Then
            NuevaLinea = NuevaLinea & formato(Cab.Tables(0).Rows(0).Item("FEECPP"), "yyyymmdd", 0)
        Else
            NuevaLinea = NuevaLinea & formato(Today, "yyyymmdd", 0)
        End If
        NuevaLinea = NuevaLinea & formato("", "", 2)
        Dato = NuevaLinea & vbCrLf

        ' Translate the passed message into ASCII and store it as a Byte array.
        BytesToSend = ASCIIEncoder.GetBytes(Dato)

        ' Send it to the server using the connected socket.
        s.Send(BytesToSend, BytesToSend.Length, System.Net.Sockets.SocketFlags.None)

        ' Articulos
        Det = Get_Det_Art_All(Enc, Doc, Tip, Num, "R", "*", False)
        For Each Lin In Det.Tables(0).Rows
            NuevaLinea = "1020"
            If Valor(Lin("EANART")) > 0 Then
                EAN = Lin("EANART")
            Else
                ' A line without an EAN uses CODDPP left-padded with zeros to 12 characters plus a
                ' trailing "0": "123456" gives "0000001234560", which is then passed to Ean13.
                EAN = Replace(Space(12 - Len(Lin("CODDPP"))), " ", "0") & Lin("CODDPP") & "0"
                EAN = Ean13(EAN)
            End If
            NuevaLinea = NuevaLinea & formato(EAN, "", 13)
            NuevaLinea = NuevaLinea & formato(Lin("CANDPP"), "0000", 0)
            Dato = NuevaLinea & vbCrLf       ' Concat with a carriage return and line feed.

            ' Translate the passed message into ASCII and store it as a Byte array.
            BytesToSend = ASCIIEncoder.GetBytes(Dato)

            ' Send it to the server using the connected socket.
            s.Send(BytesToSend, BytesToSend.Length, System.Net.Sockets.SocketFlags.None)
            Pos = Pos + 1
            ' Importe accumulates quantities, not amounts, so the 1050 record carries the line
            ' count and total units.
            Importe = Importe + Lin("CANDPP")

        Next

        NuevaLinea = "1050"
        NuevaLinea = NuevaLinea & formato(Pos, "0000", 0)
        NuevaLinea = NuevaLinea & formato(Importe, "000000", 0)
        NuevaLinea = NuevaLinea & formato(Descuento, "000000", 0)
        Dato = NuevaLinea & vbCrLf       ' Concat with a carriage return and line feed.

        ' Translate the passed message into ASCII and store it as a Byte array.
        BytesToSend = ASCIIEncoder.GetBytes(Dato)

        ' Send it to the server using the connected socket.
        s.Send(BytesToSend, BytesToSend.Length, System.Net.Sockets.SocketFlags.None)

        NuevaLinea = "0199"
        Dato = NuevaLinea & vbCrLf       ' Concat with a carriage return and line feed.

        ' Translate the passed message into ASCII and store it as a Byte array.
        BytesToSend = ASCIIEncoder.GetBytes(Dato)

        ' Send it to the server using the connected socket.
        s.Send(BytesToSend, BytesToSend.Length, System.Net.Sockets.SocketFlags.None)

        ' The client can proceed to receive data in a similar fashion, using a loop construct.
        Do
            ' Receive returns 0 only when the server closes the connection, so this loop blocks
            ' until then and gathers the whole reply in 256-byte chunks.
            NumberOfBytesReceived = s.Receive(ReceiveBytes, ReceiveBytes.Length, System.Net.Sockets.SocketFlags.None)
            Resultado = Resultado & ASCIIEncoder.GetString(ReceiveBytes, 0, NumberOfBytesReceived)
        Loop While NumberOfBytesReceived > 0

        Dim Despacho As String
        Despacho = ""

        ' Hay que leer el fichero de recepción obtenido, para realizar
        ' los descuentos en las líneas de pedidos enviadas.
        Pos = 1
        ' Por cada salto de línea, se lee una línea
        Dim Codigo As String, Cantidad As Double
        Dim CabCPP As DataSet
        Do
            If Mid(Resultado, Pos, 1) = vbCr Then
                If Mid(Despacho, 1, 4) = "2015" Then
                    ' In a 2015 record, characters 5-17 hold the 13-character article code and
                    ' characters 18-21 the shortage quantity.
                    Codigo = Mid(Despacho, 5, 13)
                    Cantidad = 0
                    Art = Get_Art_Codigos(Enc, Codigo, Cantidad, "*", False, 0)
                    If Enc Then
                        ' Retries with leading zeros removed: "0000000123456" becomes "123456";
                        ' Str puts a leading space before positive numbers, which Trim drops.
                        Codigo = Trim(Str(Val(Mid(Despacho, 5, 13))))
                        Cantidad = 0
                        Art = Get_Art_Codigos(Enc, Codigo, Cantidad, "*", False, 0)
                    End If
                    If Enc Then
                        MsgBox("Pedido " & Num & ".Artículo " & Mid(Despacho, 5, 13) & " no encontrado")
                        GoTo SiguienteLinea
                    End If

                    ' Las cantidades FALTAS se incorporan a las líneas de
                    ' pedidos, descontándoselo a la cantidad pedida (CANDPP).
                    Dim Q As String
                    Q = "SELECT * FROM DPP WHERE DOCDPP = '" & Replace(Doc, "'", "''") & "' AND TIPDPP = '" & Replace(Tip, "'", "''") & "' AND CDPDPP = " & Val(Num) & " AND CODDPP = '" & Art.Tables(0).Rows(0).Item("CODART") & "'"
                    CabCPP = Sel(Q, "", "", False, False, "", "", False)
                    If CabCPP.Tables(0).Rows.Count > 0 Then
                        Fal = Valor(Mid(Despacho, 18, 4))
                        CabCPP.Tables(0).Rows(0).Item("FALDPP") = Fal
                        ' FALDPP is overwritten with the latest shortage while CANDPP is reduced
                        ' by it, so two 2015 records for the same article subtract twice. Only the
                        ' first matching DPP row is updated.
                        CabCPP.Tables(0).Rows(0).Item("CANDPP") = CabCPP.Tables(0).Rows(0).Item("CANDPP") - Fal
                        Graba("DPP", CabCPP.Tables(0).Rows(0), "S", "", False, "", "", "", "", "")
                    End If
                End If
SiguienteLinea:
                ' The CR branch advances Pos an extra step, skipping the LF that follows each CR,
                ' so a reply line "2015...<CR><LF>" is parsed once and the next record starts
                ' clean.
                Pos = Pos + 1
                Despacho = ""
            Else
                Despacho = Despacho & Mid(Resultado, Pos, 1)
            End If
            Pos = Pos + 1
        Loop While Pos < Len(Resultado)
        ' The header is marked ENVIADO once the reply is read, whatever it contained, including an
        ' empty reply or one with no 2015 records.
        Cab.Tables(0).Rows(0).Item("NRECPP") = "ENVIADO"
        Cab.Tables(0).Rows(0).Item("FENVCPP") = Dato_Especial("!HOY", "", "", False, "", "", "", "", 0)
        Cab.Tables(0).Rows(0).Item("ENVSNCPP") = "S"
        Graba("CPP", Cab.Tables(0).Rows(0), "S", "", False, "", "", "", "", "")

    End Sub

    ''' <summary>
    ''' Reads a fixed-width catalogue file; existing articles update only the listed fields, new
    ''' ones are inserted with defaults.
    ''' </summary>
    Public Sub Articulos_Centro_Farmaceutico(ByVal Fichero As String)
        Dim Linea As String
        Dim Valor As String
        Dim Art As DataSet
        Dim Fila As DataRow

        ' Escribe las familias cuyo código no existe.
        ' Se ponen nombres provisionales

        Familia_Farmacia(1, "ESPECIALIDADES")
        Familia_Farmacia(4, "ESP.GENÉRICA")
        Familia_Farmacia(5, "ESP.PUBLICITARIA")
        Familia_Farmacia(10, "DIETÉTICA")
        Familia_Farmacia(11, "DIETÉTICA AFARIN")
        Familia_Farmacia(12, "DIETÉTICA NUTRICIÓN")
        Familia_Farmacia(13, "DIETÉTICA RÉGIMEN")
        Familia_Farmacia(14, "ENDULZANTES")
        Familia_Farmacia(15, "VITAMINAS")
        Familia_Farmacia(16, "DIET.VARIOS")
        Familia_Farmacia(20, "ORTOPEDIA")
        Familia_Farmacia(21, "ORTOPEDIA TÉCNICA")
        Familia_Farmacia(22, "INCONTINENTES")
        Familia_Farmacia(23, "APÓSITOS")
        Familia_Farmacia(24, "SERIE BLANCA")
        Familia_Farmacia(25, "HIGIÉNICOS")
        Familia_Farmacia(26, "APARATOS ORTOPÉDICOS")
        Familia_Farmacia(27, "ESTÉTICOS")
        Familia_Farmacia(28, "PUERICULTURA")
        Familia_Farmacia(29, "OSTOMIA")
        Familia_Farmacia(30, "DERMOFARMACIA")
        Familia_Farmacia(31, "DENTRÍFICOS")
        Familia_Farmacia(32, "CAPILARES")
        Familia_Farmacia(40, "PRODUCTOS")
        Familia_Farmacia(41, "HOMEOPATÍA")
        Familia_Farmacia(42, "REACTIVOS")
        Familia_Farmacia(50, "VETERINARIA")
        Familia_Farmacia(55, "ENVASES CLÍNICOS")
        Familia_Farmacia(60, "ÓPTICA")
        Familia_Farmacia(70, "VARIOS")
        Familia_Farmacia(72, "CONSUM.SIN RECARGO")
        Familia_Farmacia(73, "HERBORISTERÍA")
        Familia_Farmacia(74, "AGUAS Y ALCOHOLES")

        FileOpen(1, Fichero, OpenMode.Input)
        Dim Alta As String
        Dim CampPen As String
        Dim Enc As Boolean

        ' El fichero se cierra también cuando una línea falla, para que la próxima importación lo abra.
        Try
        Do While Not EOF(1)
            Linea = LineInput(1)
            Valor = Mid(Linea, 1, 1)
            Valor = Mid(Linea, 2, 8)
            ' Only characters 10-15, the article code, are used as the lookup key.
            Valor = Mid(Linea, 10, 6)
            Art = Get_Art(Enc, Valor, "*", False)
            If Enc Then
                Alta = "A"
                Fila = New_row("ART")
                Fila("CODART") = Valor
                Fila = Valores_Defecto_Fic(Fila)
                ' "*" marks a new article; for an existing one CampPen lists only the fields this
                ' import may write.
                CampPen = "*"
            Else
                Alta = "S"
                Fila = Art.Tables(0).Rows(0)
                CampPen = ""
            End If

            ' Tipo de Código Alternativo (06,07,08,11)
            Valor = Mid(Linea, 16, 1)

            ' Description and family are set only for new articles, so existing ones keep their
            ' own.
            If Alta = "A" Then
                ' Descripción del Artículo
                Valor = Mid(Linea, 17, 40)
                Fila("DESART") = Valor
                ' Familia
                Valor = Mid(Linea, 57, 1)
                Valor = Mid(Linea, 58, 2)
                Fila("FAMART") = Comun_Publico.Valor(Valor)
                If Nada(Fila("FAMART"), True) Then
                    Fila("FAMART") = 1
                End If

            End If
            ' Tipo de Envase del Artículo 
            Valor = Mid(Linea, 60, 3)
            Fila("ENVART") = Valor
            If CampPen <> "*" Then CampPen = CampPen & "ENVART,"
            ' Tipo del Lote del Artículo 
            Valor = Mid(Linea, 63, 3)
            Fila("LOTART") = Valor
            If CampPen <> "*" Then CampPen = CampPen & "LOTART,"
            ' PVP1
            Valor = Mid(Linea, 66, 3) ' Circuito Cerrado ( 001 - 999 )
            Valor = Mid(Linea, 69, 8) ' PVP de farmacia
            ' Eight characters hold 6 integer and 2 decimal digits: "00012345" gives 123 + 45/100
            ' = 123.45.
            Fila("PV1ART") = Comun_Publico.Valor(Mid(Valor, 1, 6)) + Comun_Publico.Valor(Mid(Valor, 7, 2)) / 100
            If CampPen <> "*" Then CampPen = CampPen & "PV1ART,"
            ' When Nada reports the pharmacy price empty, the PVL in characters 77-84 is used
            ' instead.
            If Nada(Fila("PV1ART"), True) Then
                Valor = Mid(Linea, 77, 8) ' PVL
                Fila("PV1ART") = Comun_Publico.Valor(Mid(Valor, 1, 6)) + Comun_Publico.Valor(Mid(Valor, 7, 2)) / 100
                If CampPen <> "*" Then CampPen = CampPen & "PV1ART,"
            End If
            ' Tipo de IVA
            Valor = Mid(Linea, 85, 1)
            Fila("IVAART") = Valor
            If CampPen <> "*" Then CampPen = CampPen & "IVAART,"
            ' Conexión al Proveedor 06
            Valor = Mid(Linea, 86, 6)
            Fila("CO1ART") = Valor
            If CampPen <> "*" Then CampPen = CampPen & "CO1ART,"
            ' Código Ean13
            Valor = Mid(Linea, 93, 13)
            Fila("EANART") = Valor
            If CampPen <> "*" Then CampPen = CampPen & "EANART,"
            ' Conexión al Proveedor 07
            Valor = Mid(Linea, 106, 6)
            ' Código de Producto de Entidad de Seguridad Social 11
            Valor = Mid(Linea, 112, 1)
            Valor = Mid(Linea, 113, 4)
            ' Fecha de Baja del Artículo
            Valor = Mid(Linea, 117, 1)
            Valor = Mid(Linea, 118, 1)
            ' F_DISART is written only when character 118 is not blank, so a blank never clears an
            ' existing value.
            If Trim(Valor) <> "" Then
                Fila("F_DISART") = Valor
                If CampPen <> "*" Then CampPen = CampPen & "F_DISART,"
            End If
            ' Tipo de Alta
            Valor = Mid(Linea, 119, 1)
            ' Fecha de Alta del Artículo
            Valor = Mid(Linea, 120, 1)
            Valor = Mid(Linea, 121, 4)
            QuitarNulos(Fila, True, False, "")
            Graba("ART", Fila, Alta, "", False, "", CampPen, "", "", "")
        Loop
        Finally
        FileClose(1)
        End Try
    End Sub

    ''' <summary>
    ''' Inserts the family only when its code is missing; an existing family keeps its current name.
    ''' </summary>
    Private Sub Familia_Farmacia(ByVal Codigo As Integer, ByVal Nombre As String)
        Dim Fila As DataRow

        If Not Existe_Fam(Codigo) Then
            Fila = New_row("FAM")
            Fila("CODFAM") = Codigo
            Fila("NOMFAM") = Nombre
            Fila = Valores_Defecto_Fic(Fila)
            QuitarNulos(Fila, True, False, "")
            Graba("FAM", Fila, "", "", False, "", "", "", "", "")
        End If
    End Sub

End Module
