Partial Module Dibal

    ''' <summary>
    ''' Reads the ticket text files of each active DFS scale in the BalIni..BalFin range from the
    ''' input folder. It copies them to a timestamped backup folder first, then turns each one into
    ''' a TIC header in CAC with its lines in DAC. In a batch run (Doc and NumTicket empty) it also
    ''' balances the total, creates the cash payment and renames the file to .bak. When Doc, Tip,
    ''' Num and NumTicket are given, only files whose name ends with NumTicket are read, and their
    ''' lines go into that existing document. Cogido_Ticket tells the caller whether any line was
    ''' read.
    ''' </summary>
    Public Sub Dibal_Recoger_Tickets(ByVal IdPantalla As Short,
                                     ByVal BalIni As String, ByVal BalFin As String,
                                     ByVal Eor As String,
                                     ByVal Doc As String, ByVal Tip As String, ByVal Num As String,
                                     ByVal NumTicket As String,
                                     ByRef Cogido_Ticket As Boolean)


        Dim i As Short, Linea As String
        Dim Tickets() As String = Nothing
        Dim DR_Cab As DataRow = Nothing
        Dim DR_Lin, DR_Art As DataRow
        Dim DS_Cab As DataSet = Nothing
        Dim DS_Cli As DataSet = Nothing
        Dim DS_Ces_Dis As DataSet = Nothing
        Dim DS_Art, DS_Ara, DS_ALM, DS_Pre, DS_Car As DataSet
        ' Retencion_File is reset for each ticket file. It becomes True when any article of the
        ' ticket has TE1ART starting with "NO COBRADO", and then no payment is created for that
        ' ticket.
        Dim Dl As Boolean, Retencion_File As Boolean = False
        Dim Errores_Art As Boolean
        Dim DirEntrada As String
        Dim FecFin As String, FecIni As String, CodArt As String, QueTickets As String
        Dim FecFab_Ces As String
        Dim Mas As Double
        Dim PrecioDescomp, Dto1, Dto2, Dto3, PrecioAux As Double, EstadoMax As Short
        Dim Tarifa As String, Texto_Linea As String, Tot_Ticket As Double
        Dim Descompuesto As Boolean
        Dim Col_Art As String
        Dim Hay_Balanzas As Boolean = False


        ' Ticket files are read from the root of this folder. Each scale gets a BALANZA<code>
        ' subfolder that holds the timestamped backups and the processed .bak files.
        DirEntrada = "C:\DIBAL_DFS\BALANZAS\"


        FecIni = ""
        FecFin = ""
        Texto_Linea = ""
        Tarifa = ""
        CodArt = ""

        Cogido_Ticket = False

        ' The lot-to-material view is only loaded when lots are in use. It is only read again
        ' under the same LOT = "S" test, when lines are saved.
        If Par("LOT") = "S" Then
            DS_Ces_Dis = Datos.Sel("SELECT ARTCES, MATDES, CFACES FROM VI_CES_DES")
        End If


        ' Doc and NumTicket both empty marks a batch run. Only a batch run writes report headings
        ' and progress messages, balances totals and creates payments.
        If Doc = "" And NumTicket = "" Then
            Informe("*** RECOGER TICKETS ***", True)
        End If
        Dim DS_Bal As DataSet
        DS_Bal = Datos.Sel("SELECT CODBAL,DESBAL,SERBAL,CAJBAL,ALMBAL,FURBAL,HURBAL,DURBAL FROM BAL WHERE ACTBAL = 'S' AND MODBAL = 'DFS' " & _
                           Construct(BalIni & ":" & BalFin, "CODBAL", "A"))


        Dim QueNum As Integer

        Dim DR_Bal As DataRow

        Dim FecFabCes As String

        For Each DR_Bal In DS_Bal.Tables(0).Rows
            Hay_Balanzas = True
            ' QueNum counts the tickets read for this scale, including ones added to an existing
            ' document. QueTickets collects the messages that end up in DURBAL.
            QueNum = 0

            QueTickets = ""
            If Doc = "" And NumTicket = "" Then
                Informe("Balanza ..." & DR_Bal("CODBAL") & "-" & DR_Bal("DESBAL"))
                Forms(IdPantalla).Panta.Msg1.Text = "Balanza ..." & DR_Bal("CODBAL") & "-" & DR_Bal("DESBAL")
                Forms(IdPantalla).Panta.Msg2.Text = "Recogiendo tickets de " & DR_Bal("CODBAL") & "-" & DR_Bal("DESBAL")
                Application.DoEvents()
                Cursor.Current = Cursors.WaitCursor
            End If

            If Not Existe_dir(DirEntrada & "BALANZA" & DR_Bal("CODBAL")) Then
                MkDir(DirEntrada & "BALANZA" & DR_Bal("CODBAL"))
            End If
            ' The stamp is taken again after the listing, and that later value names the backup
            ' folder. It has 14 digits, year to second.
            FecFabCes = Format(Date.Now, "yyyyMMddHHmmss")

            ReDim Tickets(0)

            ' Lists the files whose names start with the scale code. The loops below read entries
            ' from index 1 up to UBound.
            Tickets = Lista_Ficheros(DirEntrada & "\" & DR_Bal("CODBAL") & "*.")

            FecFabCes = Format(Date.Now, "yyyyMMddHHmmss")

            ' The backup folder is only created when at least one file was found.
            If UBound(Tickets, 1) > 0 Then
                If Doc = "" And NumTicket = "" Then
                    Depura("Tickets para procesar : " & UBound(Tickets, 1))
                Else
                    Depura("Se cargará el ticket : " & NumTicket & " en el documento " & Doc & "-" & Tip & "-" & Num)
                End If

                MkDir(DirEntrada & "BALANZA" & DR_Bal("CODBAL") & "\" & FecFabCes)


            End If

            ' When one ticket is being loaded into a document, every file whose name does not end
            ' with NumTicket is blanked out, e.g. NumTicket "123" keeps "01A00123". Blank entries
            ' are skipped by the copy and read loops.
            If Doc <> "" And NumTicket <> "" Then
                For i = 1 To UBound(Tickets, 1)
                    If Right(Tickets(i), Len(NumTicket)) <> NumTicket Then
                        Tickets(i) = ""
                    End If
                Next
            End If

            ' Every remaining file is copied to the backup folder before any of them is read.
            For i = 1 To UBound(Tickets, 1)
                If Tickets(i) <> "" Then


                    FileCopy(DirEntrada & Tickets(i), DirEntrada & "BALANZA" & DR_Bal("CODBAL") & "\" & FecFabCes & "\" & Tickets(i))
                    If Doc = "" And NumTicket = "" Then
                        Forms(IdPantalla).Panta.Msg1.Text = "Balanza ..." & DR_Bal("CODBAL") & "-" & DR_Bal("DESBAL")
                        Forms(IdPantalla).Panta.Msg2.Text = "Haciendo copia del ticket " & Tickets(i)
                        Application.DoEvents()
                        Cursor.Current = Cursors.WaitCursor
                    End If


                End If
            Next

            ' In a batch run, any copy missing from the backup folder ends the whole method before
            ' a single ticket is read, and later scales are not processed either.
            Dl = True
            If Doc = "" And NumTicket = "" Then
                For i = 1 To UBound(Tickets, 1)
                    If Not Existe_fic(DirEntrada & "BALANZA" & DR_Bal("CODBAL") & "\" & FecFabCes & "\" & Tickets(i)) Then Dl = False
                Next
                If Not Dl Then
                    MsgBox("AVISO: No se pudo hacer copia de los tickets" & vbNewLine & "Se interrumpirá la recepción")
                    Exit Sub
                End If

            End If

            For i = 1 To UBound(Tickets, 1)

                If Tickets(i) <> "" Then

                    Try
                        ' File number 1 is used for every ticket, so only one file is open at a
                        ' time. Each path out of the read closes it: bad date, the error handler
                        ' and the normal close. A file that cannot be opened is reported and
                        ' skipped. It is not renamed, so it stays in the input folder.
                        FileOpen(1, DirEntrada & Tickets(i), OpenMode.Input)
                    Catch ex As Exception
                        For a10000 = 1 To 10000
                            For b10000 = 1 To 10000
                                For a10 = 1 To 10
                                Next
                            Next
                        Next
                        Informe(DirEntrada & Tickets(i) & vbNewLine & ex.Message)
                        GoTo sig_ticket
                    End Try
                    Try
                    Retencion_File = False
                    Do While Not EOF(1)
                        ' Set as soon as the first line is read, even if the ticket later turns
                        ' out to be a duplicate.
                        Cogido_Ticket = True
                        Linea = LineInput(1)
                        ' Drops leading characters that are not digits, so the fixed columns below
                        ' line up, e.g. "##0012..." becomes "0012...". At least one character is
                        ' always kept.
                        If Mid(Linea, 1, 1) < "0" Or Mid(Linea, 1, 1) > "9" Then
                            Do While Len(Linea) > 1 And (Mid(Linea, 1, 1) < "0" Or Mid(Linea, 1, 1) > "9")
                                If Mid(Linea, 1, 1) < "0" Or Mid(Linea, 1, 1) > "9" Then
                                    Linea = Mid(Linea, 2, Len(Linea))
                                End If
                            Loop
                        End If
                        ' When the target document exists, no header is created. DR_Cab becomes
                        ' that header, its customer is read, and reading goes straight to the item
                        ' lines.
                        If Doc <> "" And Tip <> "" And Num <> "" Then
                            DS_Cab = Datos.Sel("SELECT * FROM CAC WHERE DOCCAC = '" & Doc & "' AND TIPCAC = '" & Tip & "' AND NUMCAC = " & Num)
                            If DS_Cab.Tables(0).Rows.Count > 0 Then
                                DR_Cab = DS_Cab.Tables(0).Rows(0)
                                DS_Cli = Datos.Get_Cli(Errores_Art, DR_Cab("CLICAC"), "CODCLI,NOMCLI,IVACLI,REQCLI,AGECLI,DIXCLI,FPACLI,TARCLI,TTACLI")
                                GoTo ya_cogido_lot
                            End If
                        End If


                        ' Each ticket file holds one ticket. This first line is its header, and
                        ' the inner loop below reads every remaining line up to the end, so the
                        ' outer loop runs once per file.
                        DR_Cab = Datos.New_row("CAC")
                        DR_Cab("DOCCAC") = "TIC"
                        DR_Cab("TIPCAC") = "0"
                        DR_Cab("ESTCAC") = "P"

                        DR_Cab("SERCAC") = Cadena(DR_Bal("SERBAL"))
                        ' Columns 9-13 hold the vendor. A numeric vendor is padded to three digits
                        ' after the scale code, e.g. scale 02 and "00007" give 02007. Any other
                        ' value is kept after a dash.
                        If IsNumeric(Mid(Linea, 9, 5)) Then
                            DR_Cab("EMPCAC") = DR_Bal("CODBAL") & Format(Val(Mid(Linea, 9, 5)), "000")
                        Else
                            DR_Cab("EMPCAC") = DR_Bal("CODBAL") & "-" & Mid(Linea, 9, 5)
                        End If

                        DR_Cab("CLICAC") = 0

                        ' New headers always start with customer 9998. An article whose TE1ART
                        ' starts with "CLIENTE:" can change it later.
                        DR_Cab("CLICAC") = 9998
                        DS_Cli = Datos.Get_Cli(Errores_Art, DR_Cab("CLICAC"), "CODCLI,NOMCLI,IVACLI,REQCLI,AGECLI,DIXCLI,FPACLI,TARCLI,TTACLI")
                        ' Get_Cli reports through Errores_Art. A missing counter customer is
                        ' created with cash-payment defaults and read again, so the customer rows
                        ' used below exist.
                        If Errores_Art Then
                            Dim DR_Cli As DataRow
                            DR_Cli = Valores_Defecto_Fic(Datos.New_row("CLI"))
                            DR_Cli("CODCLI") = DR_Cab("CLICAC")
                            DR_Cli("NOMCLI") = "CLIENTE DE BALANZA"
                            DR_Cli("CIFCLI") = "....."
                            DR_Cli("IVACLI") = "I"
                            DR_Cli("FPACLI") = 11
                            Crea_Cli(DR_Cli)

                            DS_Cli = Datos.Get_Cli(Errores_Art, DR_Cab("CLICAC"))
                        End If


                        ' With IVAPREC "I", prices include tax whatever the customer says.
                        ' Otherwise the customer's tax mode is copied.
                        If Par("IVAPREC") = "I" Then
                            DR_Cab("IVACAC") = "I"
                        Else
                            DR_Cab("IVACAC") = DS_Cli.Tables(0).Rows(0)("IVACLI")
                        End If
                        DR_Cab("REQCAC") = DS_Cli.Tables(0).Rows(0)("REQCLI")
                        DR_Cab("AGECAC") = DS_Cli.Tables(0).Rows(0)("AGECLI")
                        DR_Cab("DIECAC") = DS_Cli.Tables(0).Rows(0)("DIXCLI")
                        DR_Cab("FPACAC") = DS_Cli.Tables(0).Rows(0)("FPACLI")
                        ' Fecha_Dibal takes the date from the header line. An invalid date is
                        ' reported, the file is closed and left unrenamed, and no header is saved.
                        FecFab_Ces = Fecha_Dibal(Linea)


                        If Not IsDate(FecFab_Ces) Then
                            Informe(DirEntrada & Tickets(i) & vbNewLine & "Fecha incorrecta:" & FecFab_Ces)
                            FileClose(1)
                            GoTo sig_ticket
                        End If
                        DR_Cab("FECCAC") = FecFab_Ces
                        ' The scale id comes from characters 7-8 of the file name, and the ticket
                        ' number from columns 71-76 of the header line.
                        DR_Cab("NRECAC") = Mid(Tickets(i), 7, 2)
                        DR_Cab("HORCAC") = Hora_Dibal(Linea)
                        DR_Cab("SRECAC") = Mid(Linea, 71, 6)

                        DR_Cab("CAJCAC") = DR_Bal("CAJBAL")
                        ' A ticket counts as already received when date, time, till and ticket
                        ' number all match an existing header. Exit Do leaves the read loop, so in
                        ' a batch run the file is still closed and renamed to .bak and the
                        ' duplicate is dropped.
                        DS_Cab = Datos.Sel("SELECT NUMCAC FROM CAC WHERE FECCAC = '" & DR_Cab("FECCAC") & "' " & _
                                           "AND HORCAC = " & Valor_Update(DR_Cab("HORCAC")) & " " & _
                                           "AND CAJCAC = " & DR_Cab("CAJCAC") & " " & _
                                           "AND SRECAC = '" & Replace(Cadena(DR_Cab("SRECAC")), "'", "''") & "'")
                        If DS_Cab.Tables(0).Rows.Count > 0 Then
                            Forms(IdPantalla).Panta.Msg2.Text = "Rechazando duplicado ..." & DR_Cab("SRECAC")
                            Application.DoEvents()
                            Cursor.Current = Cursors.WaitCursor
                            Exit Do
                        End If

                        ' Asks Numero_Ticket_Dibal for a number until Existe_Cab reports it
                        ' unused.
                        Do
                            DR_Cab("NUMCAC") = Numero_Ticket_Dibal()
                            If Not Datos.Existe_Cab(DR_Cab("DOCCAC"), DR_Cab("TIPCAC"), DR_Cab("NUMCAC"), "E") Then Exit Do
                            DR_Cab("NUMCAC") = DR_Cab("NUMCAC") + 1
                            Forms(IdPantalla).Panta.Msg2.Text = "Buscando hueco..." & DR_Cab("NUMCAC")
                            Application.DoEvents()
                            Cursor.Current = Cursors.WaitCursor
                        Loop

                        Forms(IdPantalla).Panta.Msg1.Text = "Balanza ..." & DR_Bal("CODBAL") & "-" & DR_Bal("DESBAL") & "    " & DirEntrada & Tickets(i)
                        Forms(IdPantalla).Panta.Msg2.Text = "Ticket ... " & DR_Cab("NUMCAC") & " " & i & "/" & UBound(Tickets, 1)
                        Application.DoEvents()
                        Cursor.Current = Cursors.WaitCursor

                        ' The header is saved before its lines so each line can refer to NUMCAC.
                        QuitarNulos(DR_Cab, True)
                        Datos.Graba("CAC", DR_Cab, "A")
ya_cogido_lot:
                        ' Both paths meet here. Columns 46-54 of the header hold the ticket total
                        ' in cents, e.g. "000001250" gives 12.5. The balancing step below compares
                        ' it with the computed total.
                        Mas = Valor(Mid(Linea, 46, 9)) / 100

                        ' FecIni and FecFin keep the earliest and latest header date over every
                        ' scale. They bound the manufacturing run at the end.
                        If Not IsDate(FecIni) Then FecIni = DR_Cab("FECCAC")
                        If CDate(DR_Cab("FECCAC")) < CDate(FecIni) Then FecIni = DR_Cab("FECCAC")
                        If Not IsDate(FecFin) Then FecFin = DR_Cab("FECCAC")
                        If CDate(DR_Cab("FECCAC")) > CDate(FecFin) Then FecFin = CDate(DR_Cab("FECCAC"))

                        QueNum = QueNum + 1
                        Do While Not EOF(1)
                            Linea = LineInput(1)
                            ' Item lines are trimmed like the header, except that a leading "-" is
                            ' kept, so negative quantities keep their sign.
                            If Mid(Linea, 1, 1) < "0" Or Mid(Linea, 1, 1) > "9" Then
                                Do While Len(Linea) > 1 And (Mid(Linea, 1, 1) < "0" Or Mid(Linea, 1, 1) > "9") And Mid(Linea, 1, 1) <> "-"
                                    If (Mid(Linea, 1, 1) < "0" Or Mid(Linea, 1, 1) > "9") And Mid(Linea, 1, 1) <> "-" Then
                                        Linea = Mid(Linea, 2, Len(Linea))
                                    End If
                                Loop
                            End If
                            DR_Lin = Datos.New_row("DAC")
                            DR_Lin("DOCDAC") = DR_Cab("DOCCAC")
                            DR_Lin("TIPDAC") = DR_Cab("TIPCAC")
                            DR_Lin("CDCDAC") = DR_Cab("NUMCAC")
                            ' In a batch run the line number comes from columns 77-78. When lines
                            ' are added to an existing document, each one takes the highest number
                            ' plus 10, e.g. 30 gives 40, so existing lines are not overwritten.
                            If NumTicket = "" Then
                                DR_Lin("LINDAC") = Mid(Linea, 77, 2)
                            Else
                                DR_Lin("LINDAC") = Valor(Datos.Sel("SELECT 10+ISNULL(MAX(LINDAC),0) FROM DAC WHERE DOCDAC = '" & DR_Cab("DOCCAC") & "' AND TIPDAC = '" & DR_Cab("TIPCAC") & "' AND CDCDAC = " & DR_Cab("NUMCAC")).Tables(0).Rows(0).Item(0))
                            End If

                            Col_Art = "CODART,TE1ART,GLOART,UPCART,MEDART,EANART,DESART,ENVART,PROART,FAMART,PV1ART,PV2ART,PV3ART,PV4ART,PV5ART,PV6ART,IVAART,UNCART,ISNULL(DT1ART,0) AS DT1ART,IOFART,FOFART,SUBART"

                            ' Columns 13-18 hold the scale's article code. With BALCO1ART the code
                            ' is matched against CO1ART, and then again with its leading zeros
                            ' removed, e.g. "000042" becomes "42". Without it, the six characters
                            ' must equal CODART.
                            If Par("BALCO1ART") = "S" Then
                                DS_Art = Datos.Sel("SELECT " & Col_Art & " FROM ART WHERE CO1ART = '" & Replace(Mid(Linea, 13, 6), "'", "''") & "'")
                                If DS_Art.Tables(0).Rows.Count > 0 Then
                                    CodArt = DS_Art.Tables(0).Rows(0)("CODART")
                                Else
                                    CodArt = Mid(Linea, 13, 6)
                                    Do While Mid(CodArt, 1, 1) = "0"
                                        CodArt = Mid(CodArt, 2, Len(CodArt))
                                    Loop
                                    DS_Art = Datos.Sel("SELECT " & Col_Art & " FROM ART WHERE CO1ART = '" & Replace(CodArt, "'", "''") & "'")
                                End If
                            Else
                                CodArt = Mid(Linea, 13, 6)
                                DS_Art = Datos.Sel("SELECT " & Col_Art & " FROM ART WHERE CODART = '" & Replace(CodArt, "'", "''") & "'")

                            End If

                            ' An unknown article is created automatically. CODARTAUTO is used as a
                            ' LIKE pattern with each "n" as a one-character wildcard, e.g. "9nnnn"
                            ' becomes '9____'. The highest numeric code of that length plus one is
                            ' the new number, e.g. 90041 gives 90042.
                            If DS_Art.Tables(0).Rows.Count = 0 Then
                                DR_Art = Datos.New_row("ART")
                                DR_Art = Valores_Defecto_Fic(DR_Art)
                                Dim Largo, Nuevo_Cod_Art As Double
                                Dim Cod_Art As String

                                Largo = Len(Par("CODARTAUTO"))
                                Cod_Art = Replace(Par("CODARTAUTO"), "n", "_")
                                Nuevo_Cod_Art = Valor(Cadena(Datos.Sel("SELECT MAX(CODART) FROM ART WHERE LEN(CODART) = " & Largo & " AND CODART LIKE '" & Cod_Art & "' AND ISNUMERIC(CODART) = 1").Tables(0).Rows(0).Item(0)))
                                Nuevo_Cod_Art = Nuevo_Cod_Art + 1

                                DR_Art("DESART") = "CREADO AUTOMATICAMENTE"
                                ' Column 98 set to "1" marks a weighed article (K). Columns 90-96
                                ' hold its price in cents.
                                If Mid(Linea, 98, 1) = "1" Then
                                    DR_Art("KOUART") = "K"
                                Else
                                    DR_Art("KOUART") = "U"
                                End If

                                DR_Art("PV1ART") = Valor(Mid(Linea, 90, 7)) / 100

                                ' With BALCO1ART the new code is zero-padded to the pattern's
                                ' length, e.g. 42 with a five-character pattern gives "00042", and
                                ' CO1ART keeps the scale code. Otherwise the scale code itself
                                ' becomes CODART.
                                If Par("BALCO1ART") = "S" Then
                                    DR_Art("CODART") = formato(Nuevo_Cod_Art, Replace(Space(Len(Par("CODARTAUTO"))), " ", "0"))
                                    DR_Art("CO1ART") = Mid(Linea, 13, 6)
                                Else
                                    DR_Art("CODART") = Mid(Linea, 13, 6)

                                End If
                                QuitarNulos(DR_Art, True)
                                Datos.Graba("ART", DR_Art, "A")

                                QueTickets = QueTickets & "Artículo " & CodArt & " no existe" & vbNewLine

                                If Doc = "" And NumTicket = "" Then
                                    Informe("         Artículo " & CodArt & " NO EXISTE")
                                End If
                                ' The line is marked as an unknown article. The new article is
                                ' then read back by its code, so DS_Art has a row for the rest of
                                ' the line.
                                DR_Lin("DESDAC") = "ARTÍCULO " & CodArt & " NO EXISTE"
                                CodArt = DR_Art("CODART")
                                DS_Art = Datos.Sel("SELECT " & Col_Art & " FROM ART WHERE CODART = '" & Replace(CodArt, "'", "''") & "'")
                            Else
                                DR_Lin("DESDAC") = DS_Art.Tables(0).Rows(0)("DESART")

                                If Mid(Cadena(DS_Art.Tables(0).Rows(0)("TE1ART")), 1, 10) = "NO COBRADO" Then
                                    Retencion_File = True
                                End If

                                ' TE1ART of the form "CLIENTE:<number>" moves the whole ticket to
                                ' that customer, e.g. "CLIENTE:123" gives 123. A missing customer
                                ' is created and named after the article, and the header is saved
                                ' again with the new customer's agent, discount and payment
                                ' method.
                                If Mid(Cadena(DS_Art.Tables(0).Rows(0)("TE1ART")), 1, 8) = "CLIENTE:" Then
                                    Dim CliTe1ART As String
                                    CliTe1ART = Valor(Replace(Cadena(DS_Art.Tables(0).Rows(0)("TE1ART")), "CLIENTE:", ""))
                                    If Not Nada(CliTe1ART, True) Then

                                        If Not Datos.Existe_Cli(CliTe1ART) Then
                                            Dim DR_Cli As DataRow

                                            DR_Cli = Valores_Defecto_Fic(Datos.New_row("CLI"))
                                            DR_Cli("CODCLI") = CliTe1ART
                                            DR_Cli("NOMCLI") = DS_Art.Tables(0).Rows(0)("DESART")
                                            DR_Cli("RZSCLI") = DS_Art.Tables(0).Rows(0)("DESART")
                                            DR_Cli("CIFCLI") = "BALANZA"
                                            Crea_Cli(DR_Cli)
                                        End If
                                        If Datos.Existe_Cli(CliTe1ART) Then
                                            DR_Cab("CLICAC") = CliTe1ART
                                            DS_Cli = Datos.Get_Cli(Errores_Art, DR_Cab("CLICAC"))
                                            DR_Cab("AGECAC") = DS_Cli.Tables(0).Rows(0)("AGECLI")
                                            DR_Cab("DIECAC") = DS_Cli.Tables(0).Rows(0)("DIXCLI")
                                            DR_Cab("FPACAC") = DS_Cli.Tables(0).Rows(0)("FPACLI")
                                            Datos.Graba("CAC", DR_Cab, "S")
                                        End If
                                    End If
                                End If

                            End If
                            DR_Lin("CODDAC") = DS_Art.Tables(0).Rows(0)("CODART")
                            DR_Lin("PREDAC") = Valor(Mid(Linea, 90, 7)) / 100
                            ' When both amounts in columns 46-54 and 55-63 are present, the
                            ' discount is 100 - 100*B/(A+B), e.g. A 800 and B 200 give 80. A value
                            ' in columns 79-80 replaces it.
                            If Not Nada(Mid(Linea, 46, 9), True) AndAlso Not Nada(Mid(Linea, 55, 9), True) Then
                                DR_Lin("DT1DAC") = 100 - ((100 * Valor(Mid(Linea, 55, 9))) / (Valor(Mid(Linea, 46, 9)) + Valor(Mid(Linea, 55, 9))))
                            End If
                            If Not Nada(Mid(Linea, 79, 2), True) Then
                                DR_Lin("DT1DAC") = Mid(Linea, 79, 2)
                            End If
                            ' For weighed lines, columns 1-6 hold the weight divided by 1000 here,
                            ' e.g. "001250" gives 1.25, and the quantity is 0. For unit lines the
                            ' same columns are the quantity.
                            If Mid(Linea, 98, 1) = "1" Then
                                DR_Lin("KOUDAC") = "K"
                                DR_Lin("PESDAC") = CDbl(Mid(Linea, 1, 6)) / 1000
                                DR_Lin("CANDAC") = 0
                            Else
                                DR_Lin("KOUDAC") = "U"
                                DR_Lin("CANDAC") = Mid(Linea, 1, 6)
                                DR_Lin("PESDAC") = 0
                            End If


                            DR_Lin("ALMDAC") = DR_Bal("ALMBAL")
                            ' When OBLDCODOCU is on, the line takes the cost centre and phase of
                            ' its warehouse. If either one is blank, both become "00000".
                            If Par("OBLDCODOCU") = "S" Then
                                DS_ALM = Datos.Sel("SELECT CCOALM, FASALM FROM ALM WHERE CODALM = " & DR_Lin("ALMDAC"))
                                If DS_ALM.Tables(0).Rows.Count > 0 Then
                                    DR_Lin("CCODAC") = Cadena(DS_ALM.Tables(0).Rows(0)("CCOALM"))
                                    DR_Lin("FASDAC") = Cadena(DS_ALM.Tables(0).Rows(0)("FASALM"))
                                    If Nada(DR_Lin("CCODAC")) Or Nada(DR_Lin("FASDAC")) Then
                                        DR_Lin("CCODAC") = "00000"
                                        DR_Lin("FASDAC") = "00000"
                                    End If
                                End If
                            End If


                            Dim Sin_Upc_Ara As Boolean


                            DS_Ara = Datos.Get_Ara(Sin_Upc_Ara, DR_Lin("CODDAC"), DR_Lin("ALMDAC"), DR_Lin("LOTDAC"), "UPCARA")

                            ' A weighed line of an article measured in units still counts as one
                            ' unit.
                            If DR_Lin("KOUDAC") = "K" And Cadena(DS_Art.Tables(0).Rows(0)("MEDART")) = "U" Then DR_Lin("CANDAC") = 1

                            ' Unit cost comes from the stock row when USAUPCARA is on and a row
                            ' was found. Otherwise it comes from the article column named by
                            ' TIPOCOS plus "ART", e.g. "UPC" reads UPCART.
                            If Par("USAUPCARA") = "S" Then
                                If Not Sin_Upc_Ara Then
                                    DR_Lin("UPCDAC") = DS_Ara.Tables(0).Rows(0)("UPCARA")
                                End If
                            Else
                                DR_Lin("UPCDAC") = DS_Art.Tables(0).Rows(0)(Par("TIPOCOS") & "ART")
                            End If

                            ' Makes sure a stock row exists for article, warehouse and lot before
                            ' the line is saved.
                            If Not Datos.Existe_Ara(DR_Lin("CODDAC"), DR_Lin("ALMDAC"), DR_Lin("LOTDAC")) Then
                                Datos.Crea_Ara(DR_Lin("CODDAC"), DR_Lin("ALMDAC"), DR_Lin("LOTDAC"))
                            End If

                            QuitarNulos(DS_Art.Tables(0).Rows(0), True)


                            ' After this call PrecioDescomp and Dto1..Dto3 hold the article's base
                            ' price and discounts for this customer's rate. They are stored on the
                            ' line, while the line's own price still comes from the scale.
                            Call Precios("E", DS_Art.Tables(0).Rows(0)("CODART"),
                                     Tot_Ticket, DS_Cli.Tables(0).Rows(0)("CODCLI"),
                                     Date.Today, "", "ALB", 0, DS_Art.Tables(0).Rows(0)("PROART"),
                                     DS_Art.Tables(0).Rows(0)("FAMART"), DS_Art.Tables(0).Rows(0)("PV1ART"),
                                     DS_Art.Tables(0).Rows(0)("PV2ART"), DS_Art.Tables(0).Rows(0)("PV3ART"),
                                     DS_Art.Tables(0).Rows(0)("PV4ART"), DS_Art.Tables(0).Rows(0)("PV5ART"),
                                     DS_Art.Tables(0).Rows(0)("PV6ART"), DS_Art.Tables(0).Rows(0)("IVAART"),
                                     DS_Art.Tables(0).Rows(0)("UNCART"), DS_Art.Tables(0).Rows(0)("DT1ART"),
                                     DS_Cli.Tables(0).Rows(0)("TARCLI"), DS_Cli.Tables(0).Rows(0)("TTACLI"),
                                     PrecioDescomp,
                                     Dto1, Dto2, Dto3,
                                     PrecioAux, Descompuesto,
                                     "", Cadena(DS_Art.Tables(0).Rows(0)("IOFART")), Cadena(DS_Art.Tables(0).Rows(0)("FOFART")),
                                     1,
                                     -1)

                            DR_Lin("PVPARTDAC") = PrecioDescomp
                            DR_Lin("DT1ARTDAC") = Dto1
                            DR_Lin("DT2ARTDAC") = Dto2
                            DR_Lin("DT3ARTDAC") = Dto3
                            ' Column 73 set to "1" turns the line into a text line. Article,
                            ' quantity, weight and price are kept in TEXDAC separated by "|", and
                            ' the line itself becomes article "-" with zero amounts.
                            If Mid(Linea, 73, 1) = "1" Then
                                DR_Lin("TEXDAC") = Cadena(DR_Lin("CODDAC")) & "|" & DR_Lin("CANDAC") & "|" & DR_Lin("PESDAC") & "|" & DR_Lin("PREDAC")
                                DR_Lin("CODDAC") = "-"
                                DR_Lin("CANDAC") = 0
                                DR_Lin("PESDAC") = 0
                                DR_Lin("PREDAC") = 0
                            End If

                            QuitarNulos(DR_Lin, True)
                            ' The total is computed after nulls are removed, so every amount field
                            ' has a value.
                            DR_Lin("TOTDAC") = Total_Linea(DR_Lin, "DAC", 2)
                            ' Lines whose TE1ART Plu_Especial accepts are never saved.
                            If Not Plu_Especial(Cadena(DS_Art.Tables(0).Rows(0)("TE1ART"))) Then
                                ' With lots in use, a batch-managed article with no lot is handled
                                ' by Linea_Segun_Lotes_Disponibles when the view has no row for
                                ' it. Otherwise its material is looked up, the first lot
                                ' Busca_Lotes_Disponibles returns in DS_Cab is taken, and the line
                                ' is saved.
                                If Par("LOT") = "S" And DR_Lin("LOTDAC") = "" And DS_Art.Tables(0).Rows(0)("GLOART") = "S" Then
                                    Dim DS_Ces_Dis_Art() As DataRow

                                    DS_Ces_Dis_Art = DS_Ces_Dis.Tables(0).Select("ARTCES = '" & DR_Lin("CODDAC") & "'")
                                    If UBound(DS_Ces_Dis_Art, 1) = -1 Then
                                        Linea_Segun_Lotes_Disponibles("DAC", DR_Lin, DR_Cab("FECCAC"))
                                    Else
                                        Busca_Lotes_Disponibles(DS_Ces_Dis_Art(0).Item("MATDES"), DR_Lin("ALMDAC"), 0, 0, "", DS_Cab, "", DR_Cab("FECCAC"), DR_Cab("HORCAC"))
                                        If DS_Cab.Tables(0).Rows.Count > 0 Then DR_Lin("LOTDAC") = DS_Cab.Tables(0).Rows(0)("LOTARA")
                                        Datos.Graba("DAC", DR_Lin, "A")
                                    End If
                                Else
                                    Datos.Graba("DAC", DR_Lin, "A")
                                End If
                            End If
                        Loop

                        ' Batch runs only: when the recalculated total differs from the scale
                        ' total and prices include tax, a "CUADRE TICKET" line for the difference
                        ' is added, e.g. 12.50 against 12.47 gives 0.03. Totals are then
                        ' recalculated.
                        If Doc = "" And NumTicket = "" Then
                            Call Actualiza_Totales_Doc("E", DR_Cab("DOCCAC"), DR_Cab("TIPCAC"), DR_Cab("NUMCAC"), -1)
                            DS_Cab = Datos.Sel("SELECT TOTCAC, IVACAC FROM CAC WHERE DOCCAC = '" & DR_Cab("DOCCAC") & "' AND TIPCAC = '" & DR_Cab("TIPCAC") & "' AND NUMCAC = " & DR_Cab("NUMCAC"))
                            If DS_Cab.Tables(0).Rows.Count > 0 Then
                                If DS_Cab.Tables(0).Rows(0)("TOTCAC") <> Mas AndAlso DS_Cab.Tables(0).Rows(0)("IVACAC") = "I" Then
                                    DR_Lin = Datos.New_row("DAC")
                                    DR_Lin("DOCDAC") = DR_Cab("DOCCAC")
                                    DR_Lin("TIPDAC") = DR_Cab("TIPCAC")
                                    DR_Lin("CDCDAC") = DR_Cab("NUMCAC")
                                    DR_Lin("LINDAC") = Valor(Datos.Sel("SELECT 10+ISNULL(MAX(LINDAC),0) FROM DAC WHERE DOCDAC = '" & DR_Cab("DOCCAC") & "' AND TIPDAC = '" & DR_Cab("TIPCAC") & "' AND CDCDAC = " & DR_Cab("NUMCAC")).Tables(0).Rows(0).Item(0))
                                    DR_Lin("CODDAC") = "-"
                                    DR_Lin("DESDAC") = "CUADRE TICKET"
                                    DR_Lin("CANDAC") = 1
                                    DR_Lin("PREDAC") = Mas - DS_Cab.Tables(0).Rows(0)("TOTCAC")
                                    DR_Lin("KOUDAC") = "U"
                                    DR_Lin("ALMDAC") = DR_Bal("ALMBAL")
                                    If Par("OBLDCODOCU") = "S" Then
                                        DS_ALM = Datos.Sel("SELECT CCOALM, FASALM FROM ALM WHERE CODALM = " & DR_Lin("ALMDAC"))
                                        If DS_ALM.Tables(0).Rows.Count > 0 Then
                                            DR_Lin("CCODAC") = Cadena(DS_ALM.Tables(0).Rows(0)("CCOALM"))
                                            DR_Lin("FASDAC") = Cadena(DS_ALM.Tables(0).Rows(0)("FASALM"))
                                            If Nada(DR_Lin("CCODAC")) Or Nada(DR_Lin("FASDAC")) Then
                                                DR_Lin("CCODAC") = "00000"
                                                DR_Lin("FASDAC") = "00000"
                                            End If
                                        End If
                                    End If
                                    QuitarNulos(DR_Lin, True)
                                    DR_Lin("TOTDAC") = Total_Linea(DR_Lin, "DAC", 2)
                                    Datos.Graba("DAC", DR_Lin, "A")
                                    Call Actualiza_Totales_Doc("E", DR_Cab("DOCCAC"), DR_Cab("TIPCAC"), DR_Cab("NUMCAC"), -1)
                                End If
                            End If
                            ' Payment method 11 is the one given to counter customers above. A
                            ' payment is created only when the document has none yet, has a
                            ' receivable row in CAR, and held no "NO COBRADO" article. It uses the
                            ' till's bank, or "C" when none is set.
                            If DR_Cab("FPACAC") = 11 Then
                                DS_Cab = Datos.Sel("SELECT CDCCOB FROM COB WHERE DOCCOB = '" & DR_Cab("DOCCAC") & "' AND TIPCOB = '" & DR_Cab("TIPCAC") & "' AND CDCCOB = " & DR_Cab("NUMCAC"))
                                If DS_Cab.Tables(0).Rows.Count = 0 Then
                                    DS_Car = Datos.Sel("SELECT FECCAR,CLICAR,IMPCAR,AGECAR,JUSCAR,FEVCAR FROM CAR WHERE DOCCAR = '" & DR_Cab("DOCCAC") & "' AND TIPCAR = '" & DR_Cab("TIPCAC") & "' AND CDCCAR = " & DR_Cab("NUMCAC"))
                                    Dim Ban_Usu As String
                                    Ban_Usu = "C"
                                    DS_Pre = Datos.Sel("SELECT BCOCAJM FROM CAJM WHERE CODCAJM = " & DR_Cab("CAJCAC"))
                                    If DS_Pre.Tables(0).Rows.Count > 0 Then
                                        If Not Nada(DS_Pre.Tables(0).Rows(0)("BCOCAJM"), False) Then
                                            Ban_Usu = DS_Pre.Tables(0).Rows(0)("BCOCAJM")
                                        End If
                                    End If
                                    If DS_Car.Tables(0).Rows.Count > 0 And Not Retencion_File Then
                                        Call Nuevo_Cob_Pag("COB", DR_Cab("DOCCAC"), DR_Cab("TIPCAC"), DR_Cab("NUMCAC"),
                                                           "1",
                                                           DS_Car.Tables(0).Rows(0)("CLICAR"), DS_Car.Tables(0).Rows(0)("FECCAR"), DS_Car.Tables(0).Rows(0)("IMPCAR"), Ban_Usu,
                                                           DS_Car.Tables(0).Rows(0)("AGECAR"), Cadena(DS_Car.Tables(0).Rows(0)("JUSCAR")), "", 0,
                                                           Cadena(DS_Car.Tables(0).Rows(0)("FEVCAR")), "1", "", EstadoMax, Texto_Linea, Tarifa,
                                                           0, 0, 0, DR_Cab("CAJCAC"), DR_Cab("HORCAC"))
                                    End If
                                End If
                            End If

                        End If

                    Loop
                    Catch
                        ' Any error closes the file and is rethrown, so the ticket stays in the
                        ' input folder unrenamed.
                        FileClose(1)
                        Throw
                    End Try

                    FileClose(1)

                    ' In a batch run the processed file is moved into the scale folder as .bak. If
                    ' a .bak of that name already exists, the file stays where it is.
                    If Doc = "" And NumTicket = "" Then
                        If Not Existe_fic(DirEntrada & "BALANZA" & DR_Bal("CODBAL") & "\" & Tickets(i) & ".bak") Then
                            Rename(DirEntrada & Tickets(i), DirEntrada & "BALANZA" & DR_Bal("CODBAL") & "\" & Tickets(i) & ".bak")
                        End If
                    End If

                End If
sig_ticket:
            Next

            ' The summary and the last-receipt date and time are saved on the scale row. Only
            ' FURBAL, HURBAL and DURBAL are written.
            QueTickets = QueTickets & "Recibidos " & QueNum & " tickets / operaciones" & vbNewLine

            DR_Bal("FURBAL") = Dato_Especial("!HOY")
            DR_Bal("HURBAL") = Hora()
            DR_Bal("DURBAL") = QueTickets
            Datos.Graba("BAL", DR_Bal, "S", "", False, Nothing, "FURBAL,HURBAL,DURBAL")
            If Doc = "" And NumTicket = "" Then
                Informe("      Tickets Creados: " & QueNum)
            End If
        Next

        ' Only an interactive batch run ends with the manufacturing orders for the date range of
        ' the tickets read, then Crea_Empleados_Cajas, then the report opened in Notepad when any
        ' scale matched.
        If Not Ejecutando_Tarea And Doc = "" And NumTicket = "" Then
            If FecIni <> "" And FecFin <> "" Then
                Forms(IdPantalla).Panta.Msg1.Text = "Generando partes fabricación....Espere"
                Forms(IdPantalla).Panta.Msg2.Text = "Generando partes fabricación....Espere"
                Application.DoEvents()
                Cursor.Current = Cursors.Arrow
                Genera_Cfa_Ces(formato(FecIni, "dd/mm/yyyy"), formato(FecFin, "dd/mm/yyyy"), IdPantalla)
            End If
            Crea_Empleados_Cajas()
            Cursor.Current = Cursors.Arrow
            If Hay_Balanzas Then
                Shell("NOTEPAD " & WsofysPath & "\INFORME.TXT", AppWinStyle.MaximizedFocus)
            End If
        End If
    End Sub


End Module
