' Downloads every ticket from the active Epelsa scale into a text file and, for the ticket number
' the caller asks for, stores a delivery-note header (CAC), a fixed marker line (DAC) and the
' ticket's item lines in the DEN or DRR table. The Epel_CabTick helpers turn ticket header fields
' into the codes, dates and numbers the stored rows use. The file must be closed before another
' FileOpen(1) elsewhere in the program.
Imports EpelOcx

Partial Class Epelsa
    Inherits Form

    Public WithEvents EpelTest As New AxEpelOcx.AxEpel

    ''' <summary>
    ''' Reads the scale's ticket file line by line. Header lines start with "C" and item lines start
    ''' with "L". Reading stops at the first header whose number does not end up equal to NumTicket.
    ''' </summary>
    Public Sub Epelsa_Recoger_Den_Drr(NumTicket As String, Den_Drr As String, IdPantalla As Short)
        Dim No_Existe_CLI As Boolean, Ticket_Cargado As Boolean
        Loc_IdPantalla = IdPantalla
        Dim Estado As String, Mensaje As String
        Dim LineaTXT As String
        Dim ArticuloLetra As String
        Dim Existe_Cab_Drr As Boolean = False
        Dim Existe_Lin_Drr As Boolean

        ' The status text goes to the screen whose index the caller passed in IdPantalla.
        Forms(Loc_IdPantalla).Panta.Msg2.Text = "Recibiendo datos..."
        Dim NumLetra As String
        ' For "DEN" the number comes from screen field NUMCEN, and otherwise from NUMCRR. That
        ' value is written as the document number of every item line.
        If Den_Drr = "DEN" Then NumLetra = "CEN" Else NumLetra = "CRR"
        Dim Num_Den_Drr As String
        Num_Den_Drr = Forms(Loc_IdPantalla).Panta.TextoText("NUM" & NumLetra)

        Dim Dr_BAL As DataRow, RegistroDEN_DRR As DataRow, RegistroDAC As DataRow, RegistroCLI As DataRow
        Dim DsART As DataSet

        Dim Ds_Src As DataSet

        Dim DsFANI As DataSet
        Dim Ruta_Fich_Epel_Tickets As String
        Dim NumTickets_Recibidos As Integer
        Dim LogBalanza As String = ""

        Dim Im2 As String


        Mensaje = "SELECT * FROM BAL WHERE ACTBAL = 'S'"
        Dim DsBAL As DataSet = Datos.Sel(Mensaje)
        ' With no active scale the method returns at once and shows no message. Only the first
        ' active row is used.
        If DsBAL.Tables(0).Rows.Count = 0 Then Exit Sub
        Dr_BAL = DsBAL.Tables(0).Rows(0)

        LogBalanza &= "*** BALANZA: " & Dr_BAL("DESBAL") & " ***"


        ' When Es_Dyndns is true, host names are allowed before Configure receives the address as
        ' "host:port".
        If Version7.Es_Dyndns(Dr_BAL("DNSBAL")) Then EpelTest.AllowHostName(1)
        Estado = EpelTest.Configure(0, 0, Dr_BAL("DNSBAL") & ":" & Dr_BAL("PUEBAL"))
        ' Status "7" is treated as scale not found. Ticket_Cargado then stays False, so the "no
        ' recibido" box also appears.
        If Estado = "7" Then
            MsgBox("AVISO Balanza Epelsa no encontrada en " & Dr_BAL("DESBAL"))
        Else
            Ruta_Fich_Epel_Tickets = WsofysPath & "\TICKETS.TXT"
            ' An old file is deleted first, so lines from an earlier download are never read
            ' again.
            If Existe_fic(Ruta_Fich_Epel_Tickets, False) Then Kill(Ruta_Fich_Epel_Tickets)
            EpelTest.Query_All_Tickets(0, 1, Ruta_Fich_Epel_Tickets)
            NumTickets_Recibidos = 0
            Ticket_Cargado = False

            FileOpen(1, Ruta_Fich_Epel_Tickets, OpenMode.Input)
            ' El fichero se cierra aunque falle una línea: si no, el siguiente FileOpen(1) del programa
            ' encontraría el número ocupado.
            Try
            Do While (Not EOF(1))
                LineaTXT = LineInput(1)
                If Mid(LineaTXT, 1, 1) = "C" Then
                    Existe_Cab_Drr = False

                    ' Each header starts a fresh CAC row with fixed document "ALB" and type "0".
                    RegistroDEN_DRR = Datos.New_row("CAC")

                    RegistroDEN_DRR("DOCCAC") = "ALB"
                    RegistroDEN_DRR("TIPCAC") = "0"
                    RegistroDEN_DRR("NUMCAC") = Numero_Ticket_Epelsa_All_Tickets(Dr_BAL("BASBAL"), LineaTXT, Dr_BAL("NUMTICBAL"))
                    ' Lines are skipped until a header carries the requested number. Item lines of
                    ' other tickets are read and discarded, because the number changes only on "C"
                    ' lines.
                    Do While Valor(NumTicket) <> RegistroDEN_DRR("NUMCAC") And Not EOF(1)
                        LineaTXT = LineInput(1)
                        If Mid(LineaTXT, 1, 1) = "C" Then
                            RegistroDEN_DRR("NUMCAC") = Numero_Ticket_Epelsa_All_Tickets(Dr_BAL("BASBAL"), LineaTXT, Dr_BAL("NUMTICBAL"))
                        End If
                    Loop
                    ' The requested number, when a delivery note header has it already, is raised
                    ' past it, so that ticket is not loaded again.
                    Do While Valor(NumTicket) = RegistroDEN_DRR("NUMCAC") And Datos.Existe_Cab(RegistroDEN_DRR("DOCCAC"), RegistroDEN_DRR("TIPCAC"), RegistroDEN_DRR("NUMCAC"), "E")
                        RegistroDEN_DRR("NUMCAC") += 1
                        Dim i As Integer = RegistroDEN_DRR("NUMCAC")
                    Loop
                    ' When the search ends at EOF, at a later header with another number, or at a
                    ' number already taken, reading stops. Only the item lines between the matched
                    ' header and the next header get stored.
                    If Valor(NumTicket) = RegistroDEN_DRR("NUMCAC") Then
                        Ticket_Cargado = True
                        Im2 = RegistroDEN_DRR("NUMCAC")
                        RegistroDEN_DRR("ESTCAC") = "P"
                        RegistroDEN_DRR("EMPCAC") = Empleado_Epelsa_All_Tickets(LineaTXT, Dr_BAL("CAJBAL"))
                        RegistroDEN_DRR("CLICAC") = Cliente_Epelsa_All_Tickets(LineaTXT)
                        ' A ticket with client 0 is filed under client 9998.
                        If RegistroDEN_DRR("CLICAC") = 0 Then RegistroDEN_DRR("CLICAC") = 9998
                        Ds_Src = Datos.Get_Cli(No_Existe_CLI, RegistroDEN_DRR("CLICAC"), "*", False)
                        ' An unknown client is created with default values and fixed name, tax and
                        ' payment fields. It is then read again so Ds_Src has a row for the fields
                        ' below.
                        If No_Existe_CLI Then
                            RegistroCLI = Datos.New_row("CLI")
                            RegistroCLI = Version7.Valores_Defecto_Fic(RegistroCLI)
                            RegistroCLI("CODCLI") = RegistroDEN_DRR("CLICAC")
                            RegistroCLI("NOMCLI") = "CLIENTE DE BALANZA"
                            RegistroCLI("CIFCLI") = "....."
                            RegistroCLI("IVACLI") = "I"
                            RegistroCLI("FPACLI") = 11
                            Version7.Crea_Cli(RegistroCLI)
                            Ds_Src = Datos.Get_Cli(No_Existe_CLI, RegistroDEN_DRR("CLICAC"), "*", False)
                        End If

                        ' Parameter IVAPREC = "I" forces tax mode "I" whatever the client has.
                        If Comun_Publico.Par("IVAPREC") = "I" Then
                            RegistroDEN_DRR("IVACAC") = "I"
                        Else
                            RegistroDEN_DRR("IVACAC") = Ds_Src.Tables(0).Rows(0)("IVACLI")
                        End If
                        RegistroDEN_DRR("AGECAC") = Ds_Src.Tables(0).Rows(0)("AGECLI")
                        RegistroDEN_DRR("DIECAC") = Ds_Src.Tables(0).Rows(0)("DIXCLI")
                        RegistroDEN_DRR("FPACAC") = Ds_Src.Tables(0).Rows(0)("FPACLI")
                        RegistroDEN_DRR("CLIFACCAC") = Ds_Src.Tables(0).Rows(0)("CLIFACCLI")
                        ' Characters 21 to 26 all zero mean the header has no date, so today's
                        ' date is used.
                        If Mid(LineaTXT, 21, 6) = "000000" Then
                            RegistroDEN_DRR("FECCAC") = Dato_Especial("!HOY")
                        Else
                            RegistroDEN_DRR("FECCAC") = Fecha_Epelsa_All_Tickets(LineaTXT)
                        End If
                        RegistroDEN_DRR("HORCAC") = Hora_Epelsa_All_Tickets(LineaTXT)
                        RegistroDEN_DRR("NRECAC") = "BAL" & Mostrador_Balanza_Epelsa_All_Tickets(LineaTXT)
                        ' SERCAC takes the fifth character of NRECAC. That is the second character
                        ' after the three-letter "BAL" prefix.
                        RegistroDEN_DRR("SERCAC") = Mid(RegistroDEN_DRR("NRECAC"), 5, 1)
                        ' With BALCAJA = "V" the cash desk code is the employee code. Otherwise it
                        ' is the counter read from the header.
                        If Comun_Publico.Par("BALCAJA") = "V" Then
                            RegistroDEN_DRR("CAJCAC") = RegistroDEN_DRR("EMPCAC")
                        Else
                            RegistroDEN_DRR("CAJCAC") = Mostrador_Epelsa_All_Tickets(LineaTXT)
                        End If
                        Dim MostradorTicket As String = RegistroDEN_DRR("CAJCAC")
                        If Den_Drr = "DEN" Then
                            RegistroDEN_DRR("SRECAC") = "ENTREGA"
                        Else
                            RegistroDEN_DRR("SRECAC") = "RECEPCION"
                        End If

                        Version7.QuitarNulos(RegistroDEN_DRR)
                        ' The header is saved with state "P". After its marker line is saved, the
                        ' UPDATE below moves it to "X".
                        Datos.Graba("CAC", RegistroDEN_DRR)
                        NumTickets_Recibidos += 1

                        RegistroDAC = Datos.New_row("DAC")
                        RegistroDAC("DOCDAC") = RegistroDEN_DRR("DOCCAC")
                        RegistroDAC("TIPDAC") = RegistroDEN_DRR("TIPCAC")
                        RegistroDAC("CDCDAC") = RegistroDEN_DRR("NUMCAC")
                        RegistroDAC("LINDAC") = 10
                        RegistroDAC("CODDAC") = "-"
                        If Den_Drr = "DEN" Then
                            RegistroDAC("DESDAC") = "F.SIMP DE ENTREGA DE PEDIDO"
                        Else
                            RegistroDAC("DESDAC") = "F.SIMP DE RECEPCION DE PEDIDO"
                        End If

                        RegistroDAC("ALMDAC") = Par("WAL")
                        ' A stock record for article "-" in warehouse WAL is created when missing,
                        ' before the line that refers to it is saved.
                        If Not Datos.Existe_Ara(RegistroDAC("CODDAC"), RegistroDAC("ALMDAC"), RegistroDAC("LOTDAC")) Then
                            Datos.Crea_Ara(RegistroDAC("CODDAC"), RegistroDAC("ALMDAC"), RegistroDAC("LOTDAC"))
                        End If
                        Version7.QuitarNulos(RegistroDAC)
                        Datos.Graba("DAC", RegistroDAC)
                        Datos.Sql("UPDATE CAC SET ESTCAC = 'X' WHERE DOCCAC = '" & RegistroDEN_DRR("DOCCAC") & "' AND TIPCAC = '" & RegistroDEN_DRR("TIPCAC") & "' AND NUMCAC = " & RegistroDEN_DRR("NUMCAC"), "", False, True)
                    Else
                        ' Leaves the file-reading loop, and the Finally block still closes file 1.
                        Exit Do
                    End If
                End If
                ' Field names are built from Den_Drr. For "DEN" they are NUMDEN, LINDEN, ARTDEN
                ' and so on, in table DEN.
                If Mid(LineaTXT, 1, 1) = "L" And Not Existe_Cab_Drr Then
                    RegistroDAC = Datos.New_row(Den_Drr)
                    RegistroDAC("NUM" & Den_Drr) = Num_Den_Drr
                    RegistroDAC("LIN" & Den_Drr) = CDbl(Mid(LineaTXT, 2, 4)) * 10
                    ArticuloLetra = Mid(LineaTXT, 8, 6)
                    ' With BALCO1ART = "S" the article is matched on CO1ART using the numeric
                    ' value of the six scale digits. Otherwise Lee_Art_Epelsa tries zero-padded
                    ' codes.
                    If Par("BALCO1ART") = "S" Then
                        DsART = Sel_Valores("", "SELECT CODART,DESART FROM ART WHERE CO1ART = @P1", CStr(Val(ArticuloLetra)))
                    Else
                        DsART = Lee_Art_Epelsa(ArticuloLetra, "CODART,DESART")
                    End If
                    ' An unknown article is reported. The description keeps the unknown code, and
                    ' the line is stored against article "-".
                    If DsART.Tables(0).Rows.Count = 0 Then
                        Informe("ARTICULO " & ArticuloLetra & " NO EXISTENTE", False, True)
                        RegistroDAC("DES" & Den_Drr) = "ARTICULO " & ArticuloLetra & " NO EXISTENTE"
                        ArticuloLetra = "-"
                        DsART = Datos.Sel("SELECT CODART, DESART FROM ART WHERE CODART = '" & ArticuloLetra & "'")
                    Else
                        RegistroDAC("DES" & Den_Drr) = DsART.Tables(0).Rows(0)("DESART")
                    End If
                    RegistroDAC("ART" & Den_Drr) = DsART.Tables(0).Rows(0)("CODART")
                    ' Character 21 = "1" marks a weighed item. Its nine digits are scaled by
                    ' DECBAL, so "000001250" with DECBAL 3 gives 1.25. Any other value stores the
                    ' digits as a unit count.
                    If Mid(LineaTXT, 21, 1) = "1" Then
                        RegistroDAC("KOU" & Den_Drr) = "K"
                        RegistroDAC("PES" & Den_Drr) = Mid(LineaTXT, 22, 9) / (10 ^ Dr_BAL("DECBAL"))
                    Else
                        RegistroDAC("KOU" & Den_Drr) = "U"
                        RegistroDAC("CAN" & Den_Drr) = Mid(LineaTXT, 22, 9)
                    End If
                    ' Character 6 = "0" turns both quantity and weight negative.
                    If Mid(LineaTXT, 6, 1) = "0" Then
                        RegistroDAC("CAN" & Den_Drr) = -RegistroDAC("CAN" & Den_Drr)
                        RegistroDAC("PES" & Den_Drr) = -RegistroDAC("PES" & Den_Drr)
                    End If
                    ' A nonzero five-digit value at character 40 is looked up in FANI by FICFANI.
                    ' Its CROFANI becomes the lot, or "0" when there is no match.
                    If Mid(LineaTXT, 40, 5) <> "00000" Then
                        DsFANI = Datos.Sel("SELECT CROFANI FROM FANI WHERE FICFANI = " & Valor(Mid(LineaTXT, 40, 5)))
                        If DsFANI.Tables(0).Rows.Count = 0 Then
                            RegistroDAC("LOT" & Den_Drr) = "0"
                        Else
                            RegistroDAC("LOT" & Den_Drr) = DsFANI.Tables(0).Rows(0)("CROFANI")
                        End If
                    End If
                    RegistroDAC("ALM" & Den_Drr) = Par("WAL")
                    Version7.QuitarNulos(RegistroDAC)
                    Existe_Lin_Drr = False
                    If Not Existe_Lin_Drr Then
                        Datos.Graba(Den_Drr, RegistroDAC)
                        If Mid(LineaTXT, 7, 1) = "1" Then
                            RegistroDAC("LIN" & Den_Drr) += 1
                            RegistroDAC("CAN" & Den_Drr) = -RegistroDAC("CAN" & Den_Drr)
                            RegistroDAC("PES" & Den_Drr) = -RegistroDAC("PES" & Den_Drr)
                            Datos.Graba(Den_Drr, RegistroDAC)
                        End If
                    End If
                End If
            Loop
            Finally
                FileClose(1)
            End Try

            LogBalanza &= vbCrLf & "Recibidos " & NumTickets_Recibidos & " tickets"
            ' The scale control is reset after the file has been read, whether or not a ticket
            ' matched.
            EpelTest.Reset()
        End If
        LogBalanza &= vbCrLf
        System.Windows.Forms.Cursor.Current = Cursors.Arrow
        ' The message depends only on whether a header matched NumTicket, not on how many item
        ' lines were stored.
        If Not Ticket_Cargado Then
            MsgBox("Ticket " & NumTicket & " no recibido")
        Else
            MsgBox("Ticket " & NumTicket & " recibido")
        End If
        System.Windows.Forms.Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Val drops leading zeros, and the code is then tried with 0 to 5 zeros added back, six
    ''' lookups in all. For example, "000123" is tried as "123", "0123" … "00000123". If none match,
    ''' the last empty DataSet is returned.
    ''' </summary>
    Public Function Lee_Art_Epelsa(Codigo As String, Campos_Art As String) As DataSet
        Dim DsART As DataSet = Nothing
        Dim CODART As String
        Dim Ceros As Short = 0
        Do
            CODART = Val(Codigo)
            For Cont As Short = 1 To Ceros
                CODART = "0" & CODART
            Next
            DsART = Datos.Sel("SELECT " & Campos_Art & " FROM ART WHERE CODART = '" & CODART & "'")
            If DsART.Tables(0).Rows.Count = 0 Then
                Ceros += 1
                If Ceros > 5 Then
                    Exit Do
                End If
            Else
                Exit Do
            End If
        Loop

        Return DsART
    End Function

    ''' <summary>
    ''' Section as two digits, so 3 gives "03".
    ''' </summary>
    Public Function Mostrador_Epelsa(EpelItem As Epel_CabTick) As String
        Mostrador_Epelsa = formato(EpelItem.Section, "00", 2)
    End Function

    Public Function Mostrador_Balanza_Epelsa(EpelItem As Epel_CabTick) As String
        ' Section then machine, two digits each, so section 3 and machine 12 give "0312".
        Mostrador_Balanza_Epelsa = formato(EpelItem.Section, "00", 2) & formato(EpelItem.Machine, "00", 2)
    End Function
    Public Function Numero_Ticket_Epelsa(Base As Integer, EpelItem As Epel_CabTick) As Integer
        ' Base 0 takes the next value from counter "G" through Contador_Acu. Any other Base is
        ' returned unchanged.
        If Base = 0 Then Numero_Ticket_Epelsa = Contador_Acu(False, "", "G", 2) Else Numero_Ticket_Epelsa = Base
    End Function
    Public Function Numero_Ticket_Epelsa_Original(EpelItem As Epel_CabTick) As String
        ' Ticket number padded to five digits.
        Numero_Ticket_Epelsa_Original = formato(EpelItem.NTicket, "00000", 5)
    End Function

    Public Function Empleado_Epelsa(EpelItem As Epel_CabTick, Caja As Short) As String
        Dim Empleado_Ticket As String
        Empleado_Ticket = formato(EpelItem.Vendor, "0000000", 0)
        ' Desk 0 returns the vendor as four digits. Otherwise the result is the desk number
        ' formatted "00" followed by the last two characters of the seven-digit vendor, so vendor
        ' 45 contributes "45".
        If Caja = 0 Then
            Empleado_Epelsa = formato(EpelItem.Vendor, "0000", 4)
        Else
            Empleado_Epelsa = formato(Caja, "00", 0) & Mid(Empleado_Ticket, Len(Empleado_Ticket) - 1, 2)
        End If
    End Function

    Public Function Cliente_Epelsa(EpelItem As Epel_CabTick) As String
        Cliente_Epelsa = formato(EpelItem.Client, "00000", 5)
    End Function
    Public Function Fecha_Epelsa(EpelItem As Epel_CabTick) As String
        ' "000000" means no date, so today's value is used. Any other value AABBCC becomes
        ' "AA/BB/20CC".
        If EpelItem.date = "000000" Then
            Fecha_Epelsa = Dato_Especial("!HOY")
        Else
            Fecha_Epelsa = Mid(EpelItem.date, 1, 2) & "/" & Mid(EpelItem.date, 3, 2) & "/20" & Mid(EpelItem.date, 5, 2)
        End If
    End Function
    Public Function Hora_Epelsa(EpelItem As Epel_CabTick) As Double
        ' Dividing by 10000 turns 143015 into 14.3015 before Valor_00 is applied.
        Hora_Epelsa = Valor_00(EpelItem.Hour / 10000)
    End Function
    Public Function Cancelado_Epelsa(EpelItem As Epel_CabTick) As Boolean
        ' Any nonzero Cancelled value counts as cancelled.
        If EpelItem.Cancelled = 0 Then
            Cancelado_Epelsa = False
        Else
            Cancelado_Epelsa = True
        End If
    End Function

End Class
