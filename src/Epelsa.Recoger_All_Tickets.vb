Partial Friend Class Epelsa
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Collects tickets from every active scale in BAL whose CODBAL falls in BalIni:BalFin. For
    ''' each scale it either downloads two ticket files through EpelTest or, when Comprueba is "S",
    ''' reads files already in the EPELSA folder. Each "C" line opens a ticket or a warehouse
    ''' movement and each "L" line adds one of its lines. It then saves the scale's reception data
    ''' and can erase its totals. Borra_Totales "S" erases totals after a reception that brought
    ''' tickets, and "X" skips reading entirely and only erases.
    ''' </summary>
    Sub Epelsa_Recoger_All_Tickets(ByVal IdPantalla As Short, ByVal Borra_Totales As String, ByVal Fecha_Balanzas As String, ByVal Hora_Balanzas As String,
                                       ByVal BalIni As String, ByVal BalFin As String, ByVal Comprueba As String)

        Dim No_Existe, Descuento_Lineas, Borrando_Lineas As Boolean
        Dim Pos_Cob As Short
        ' Doc, Tip and Num are the key of the document being filled. They carry over from line to
        ' line and from file to file, and Num = "" means no document has been started since
        ' Inicio.
        Dim Fichero, Resultado, Art, Doc, Tip, Num, Caja_Ticket, Doc_Nuevo, Tip_Nuevo, Num_Nuevo, Id_Entrega, Fecha_Entrega, Error_Ticket, Linea As String
        Dim Hora_Ticket As Double
        Dim Cab, Lin, Cab_Tic, Lin_Simple As DataRow
        Dim DS_Art, DS_Cab, DS_Car, DS_Ara, DS_Cli As DataSet
        ' Descargar_Fichero marks a communication error on the current scale. At En_Serio it
        ' blocks the erasing of totals and leads to the retry question.
        Dim Descargar_Fichero, Dos_Decimales, Borra As Boolean
        Dim NumTickets As Integer
        Dim Campos, Mercancia, CaE, Cliente As String
        Dim Cabeceras_Fich(), Lan(), Ficheros() As String
        Dim Patron As String
        Dim DS As DataSet
        Dim Fil As DataRow
        Dim Pos As Short
        ' BaseAnt holds the header's discount, worked out as value minus 128. When it is not zero
        ' it replaces the discount of every line of that ticket.
        Dim BaseAnt As Double
        Dim Ctd As Long
        Dim NumFich As Long
        Dim Fecha_Partes, Hora_Partes As String
        ' UltRegFicheros keeps the last ticket number that had to be moved up to find a free slot.
        ' It is written back to BASBAL when the scale is saved.
        Dim UltRegFicheros As Integer
        ' Totales_Tickets holds the two values 0 and 4. Each value is passed to Query_All_Tickets
        ' and is also placed in the file name, so each scale is read once per value.
        Dim Totales_Tickets As New Collection

        Fecha_Partes = ""
        Hora_Partes = ""

        Informe("RECEPCIÓN DE DATOS DE BALANZAS", True)

' GoTo Inicio, from the retry question, comes back here. All state is reset and every scale in
' range is processed again, including the ones already done.
Inicio:
        ' This loop runs a single pass, which ends at Exit Do. It only gives the retry a place to
        ' restart.
        Do

            Cab_Tic = Nothing
            Art = ""
            Id_Entrega = ""
            Fecha_Entrega = ""
            Cliente = ""
            CaE = ""
            Cab = Nothing
            Cabeceras_Fich = Nothing
            BaseAnt = 0
            Descargar_Fichero = False
            Doc = ""
            Tip = ""
            Num = ""
            Caja_Ticket = ""
            Hora_Ticket = 0
            Error_Ticket = ""
            Patron = ""
            Fichero = ""

            Dos_Decimales = False
            Borra = False

            ' The collection is cleared before 0 and 4 are added again, so a retry does not repeat
            ' the values.
            Totales_Tickets.Clear()
            Totales_Tickets.Add(0)
            Totales_Tickets.Add(4)

            ' EpelTest_TicketReceived reads this screen index to show the progress of each ticket
            ' while a download runs.
            Loc_IdPantalla = IdPantalla

            Mercancia = ""

            DS = Sel("SELECT * FROM BAL WHERE ACTBAL = 'S' " & Construct(BalIni & ":" & BalFin, "CODBAL", "A"))

            ' Exit Sub leaves before Final, so no report is opened and no messages are reset.
            If DS.Tables(0).Rows.Count = 0 Then
                MsgBox("No hay balanzas definidas o están desactivadas")
                Exit Sub
            End If

            Forms(Loc_IdPantalla).Panta.Msg1.Text = "Buscando balanzas..."
            Forms(Loc_IdPantalla).Panta.Msg2.Text = "Recibiendo datos..."

            Application.DoEvents()

            Cursor.Current = Cursors.WaitCursor

            ' In check mode no scale is contacted. Only files whose names start with this pattern
            ' are read, and the pattern defaults to today's date in yyyymmdd form.
            If Comprueba = "S" Then
                Patron = InputBox("Indique patrón ficheros a comprobar", "Patrón ficheros", formato(Today, "yyyymmdd"))
            End If

            If Not Existe_dir(Glo_Path & "EPELSA") Then
                MkDir(Glo_Path & "EPELSA")
            End If

            For Each Fil In DS.Tables(0).Rows

                Cab = Nothing

                Error_Ticket = ""
                Descargar_Fichero = False

                NumTickets = 0
                UltRegFicheros = 0

                QuitarNulos(Fil)

                ' In development mode, outside check mode, only scales whose DNSBAL starts with
                ' "192" are contacted. Any other scale jumps to Siguiente, where it is still saved
                ' with 0 tickets.
                If Not (Comprueba = "S") And (Glo_Desarrollo Or Glo_DesarrolloBraletro) Then
                    If Not (Mid(Fil("DNSBAL"), 1, 3) = "192") Then
                        Informe("")
                        Informe("**** No se puede hacer pruebas con la balanza " & Fil("DESBAL") & " (" & Fil("DNSBAL") & ") ")
                        Informe("**** Es una balanza de cliente ****")
                        GoTo Siguiente
                    End If
                End If

                Forms(Loc_IdPantalla).Panta.Msg1.Text = "Balanza ..." & Fil("DESBAL")
                Forms(Loc_IdPantalla).Panta.Msg2.Text = "Recogiendo datos de " & Fil("DESBAL")
                Application.DoEvents()
                Cursor.Current = Cursors.WaitCursor

                If Not (Comprueba = "S") Then

                    ' The control is reset before each scale is configured, so the settings of the
                    ' previous scale do not carry over.
                    Call EpelTest.Reset()

                    ' C9/C10 models are configured with a first argument of 2 and the rest with 0.
                    ' For the rest, host names are allowed first when Es_Dyndns accepts DNSBAL.
                    ' The address is always "DNSBAL:PUEBAL".
                    If Fil("MODBAL") = "C9/C10" Then
                        Resultado = EpelTest.Configure(2, 0, Fil("DNSBAL") & ":" & Fil("PUEBAL"))
                    Else
                        If Es_Dyndns(Fil("DNSBAL")) Then
                            Call EpelTest.AllowHostName(1)
                        End If
                        Resultado = EpelTest.Configure(0, 0, Fil("DNSBAL") & ":" & Fil("PUEBAL"))
                    End If

                    ' A result of "7" is only reported. Whether processing goes on is decided by
                    ' the status check that follows.
                    If Resultado = "7" Then
                        Informe("Balanza Epelsa no encontrada o desconectada : " & Fil("DESBAL") & " (" & Fil("DNSBAL") & ") ")
                    End If

                    ' Status "0" skips this scale without setting Descargar_Fichero, so there is
                    ' no retry question. NumTickets stays at 0, so at En_Serio totals are erased
                    ' only under "X".
                    If EpelTest.Get_Status().ToString = "0" Then
                        Informe("Error en comunicación con balanza " & Fil("DESBAL"))
                        GoTo Siguiente
                    End If

                End If

                Informe("*** BALANZA: " & Fil("DESBAL") & " ***")

                ' "X" goes straight to En_Serio. This skips reading and also the update of FURBAL,
                ' HURBAL and DURBAL at Siguiente.
                If Borra_Totales = "X" Then
                    GoTo En_Serio
                End If

                For Each Ctd In Totales_Tickets

                    Do

                        ' Lista_Ficheros is used here as a 1-based list, with the first name at
                        ' index 1. An upper bound of 0 means no file matched and 1 means exactly
                        ' one. Anything above 1 means several matched, and the rest of this scale
                        ' is abandoned. When no file matches the value 0, the value 4 is not
                        ' looked at either.
                        If Comprueba = "S" Then

                            Ficheros = Lista_Ficheros(Glo_Path & "EPELSA\" & Patron & "*" & Ctd & "_" & Fil("CODBAL") & ".")

                            If UBound(Ficheros, 1) > 1 Then
                                MsgBox("AVISO Hay varios ficheros de la balanza " & Fil("CODBAL") & " del día " & Patron & " deberá volver a repetir la operación")
                                GoTo Siguiente
                            ElseIf UBound(Ficheros, 1) > 0 Then
                                Fichero = Glo_Path & "EPELSA\" & Ficheros(1)
                                GoTo OtroFicheros
                            Else
                                GoTo Siguiente
                            End If

                        Else
                            ' The name is date, time with its comma removed, "_", the value and
                            ' "_", then CODBAL. If the time formats as 14,30, scale 12 and value 0
                            ' give 202403011430_0_12 for that day.
                            Fichero = Glo_Path & "EPELSA\" & formato(Today, "yyyymmdd") & Replace(formato(Hora(), "00.00"), ",", "") & "_" & Ctd & "_" & Fil("CODBAL")
                        End If

OtroFicheros:

                        ' The loop ends at once in check mode, or when the name is not yet in use.
                        ' Otherwise it waits and builds the name again, so the time part can move
                        ' past the existing file.
                        If Not (Not (Comprueba = "S") And Existe_fic(Fichero)) Then
                            Exit Do
                        End If

                        Retardo(60)

                    Loop

                    Forms(Loc_IdPantalla).Panta.Msg1.Text = "Balanza ..." & Fil("DESBAL")
                    Application.DoEvents()
                    Cursor.Current = Cursors.WaitCursor

                    If Not (Comprueba = "S") Then

                        ' Query_All_Tickets writes the tickets into Fichero, and only a return of
                        ' 4 counts as success. Returns below 1000 other than 4 fall through, and
                        ' the file is still read.
                        NumFich = EpelTest.Query_All_Tickets(Ctd, 1, Fichero)

                        If Not (NumFich = 4) Then

                            ' 1100 gives an extra hint about the folder, shown only when the
                            ' process is not running as a task.
                            If NumFich = 1100 And Not Ejecutando_Tarea Then
                                MsgBox("Posiblemente la carpeta " & Fichero & " no exista")
                            End If

                            ' Any code of 1000 or more is reported through Epelsa_Err. It is then
                            ' added to DURBAL, and the scale is skipped with Descargar_Fichero
                            ' set.
                            If NumFich >= 1000 Then
                                Error_Ticket = Error_Ticket & "Error " & NumFich & " en comunicación con balanza"
                                Informe("Error en comunicación con balanza " & Fil("DESBAL") & vbNewLine & vbNewLine & Epelsa_Err(NumFich))
                                Descargar_Fichero = True
                                GoTo Siguiente
                            End If

                        End If

                    End If

                    ' File number 1 is fixed. It is closed after each value's file and again at
                    ' the end of each scale.
                    FileOpen(1, Fichero, OpenMode.Input)

                    While Not EOF(1)

                        Linea = LineInput(1)

                        ' A "C" header sets CaE, the box from CAJBAL followed by characters 14-15,
                        ' and Cliente, characters 16-20. Both stay in force for the "L" lines that
                        ' follow.
                        If Mid(Linea, 1, 1) = "C" Then

                            ' "TIC" is the default. A matching OPEBAL entry can switch Mercancia,
                            ' for example to "MOV", and the choice holds until the next header.
                            Mercancia = "TIC"

                            CaE = Empleado_Epelsa_All_Tickets(Linea, Fil("CAJBAL"))
                            Cliente = Cliente_Epelsa_All_Tickets(Linea)

                            ' OPEBAL is split into entries on semicolons, and the split arrays are
                            ' 1-based. "V0102,MOV,1,2" matches employee 102, because the
                            ' comparison is numeric, and sets Mercancia "MOV". In that case
                            ' Cabeceras_Fich(3) is "1" and (4) is "2". A later matching entry,
                            ' whether for an employee or a client, overrides an earlier one.
                            Lan = Get_Campos_PuntiComa(Quita_Intros(Fil("OPEBAL")))

                            For Pos = 1 To UBound(Lan, 1)

                                If Mid(Lan(Pos), 1, 1) = "V" And Valor(Mid(Lan(Pos), 2, 4)) = Valor(CaE) Then
                                    Cabeceras_Fich = Get_Campos_Coma(Lan(Pos))
                                    Mercancia = Cabeceras_Fich(2)
                                End If

                                If Mid(Lan(Pos), 1, 1) = "C" And Valor(Mid(Lan(Pos), 2, 4)) = Valor(Cliente) Then
                                    Cabeceras_Fich = Get_Campos_Coma(Lan(Pos))
                                    Mercancia = Cabeceras_Fich(2)
                                End If

                            Next Pos

                        End If

                        If Mercancia = "TIC" Then  ' Proceso de Tickets

                            If Mid(Linea, 1, 1) = "C" Then

                                ' Each "-0" in a long header becomes "-". Each replacement
                                ' shortens the line by one character, so every position after it
                                ' moves one place to the left.
                                If Len(Linea) > 65 And InStr(Linea, "-0") > 0 Then
                                    Linea = Replace(Linea, "-0", "-")
                                End If

                                ' A new header closes the document before it. Its totals are
                                ' recalculated, and a TIC that has no COB yet gets a collection
                                ' record built from its CAR row. The last document of a file is
                                ' closed after the read loop instead.
                                If Not (Num = "") Then
                                    Call Actualiza_Totales_Doc("E", Doc, Tip, Num, -1, False)

                                    If Doc = "TIC" Then
                                        DS_Cab = Sel("SELECT * FROM COB WHERE DOCCOB = '" & Doc & "' AND TIPCOB = '" & Tip & "' AND CDCCOB = " & Num)
                                        If DS_Cab.Tables(0).Rows.Count = 0 Then
                                            DS_Car = Sel("SELECT * FROM CAR WHERE DOCCAR = '" & Doc & "' AND TIPCAR = '" & Tip & "' AND CDCCAR = " & Num)
                                            If DS_Car.Tables(0).Rows.Count > 0 Then
                                                Call Nuevo_Cob_Pag("COB", Doc, Tip, Num, "1", DS_Car.Tables(0).Rows(0).Item("CLICAR"), DS_Car.Tables(0).Rows(0).Item("FECCAR"),
                                                               DS_Car.Tables(0).Rows(0).Item("IMPCAR"), "C", DS_Car.Tables(0).Rows(0).Item("AGECAR"), Cadena(DS_Car.Tables(0).Rows(0).Item("JUSCAR")), "", 0, Cadena(DS_Car.Tables(0).Rows(0).Item("FEVCAR")),
                                                               "1", "", Pos_Cob, Id_Entrega, Fecha_Entrega, 0, 0, 0, Caja_Ticket, Hora_Ticket)
                                            End If
                                        End If
                                    End If
                                End If

                                ' Borra marks a rejected header, so the "L" lines under it are
                                ' skipped until the next "C".
                                Borra = False

                                Cab = New_row("CAC")

                                Cab("TIPCAC") = "0"
                                Cab("ESTCAC") = "P"

                                Cab("EMPCAC") = Empleado_Epelsa_All_Tickets(Linea, Fil("CAJBAL"))
                                Cab("CLICAC") = Cliente

                                ' Client code 0 becomes the generic client 9998.
                                If Cab("CLICAC") = 0 Then
                                    Cab("CLICAC") = 9998
                                End If

                                DS_Cli = Get_Cli(No_Existe, Cab("CLICAC"))

                                ' A client the scale knows but the database does not is created
                                ' with defaults. Its FPACLI of 11 means its tickets will be filed
                                ' as TIC.
                                If No_Existe Then
                                    Dim L_DR_Cli As DataRow = Valores_Defecto_Fic(New_row("CLI"))
                                    L_DR_Cli("CODCLI") = Cab("CLICAC")
                                    L_DR_Cli("NOMCLI") = "CLIENTE DE BALANZA"
                                    L_DR_Cli("CIFCLI") = "....."
                                    L_DR_Cli("IVACLI") = "I"
                                    L_DR_Cli("FPACLI") = 11
                                    Crea_Cli(L_DR_Cli)
                                    DS_Cli = Get_Cli(No_Existe, Cab("CLICAC"))
                                End If

                                Cab("AGECAC") = DS_Cli.Tables(0).Rows(0)("AGECLI")
                                Cab("DIECAC") = DS_Cli.Tables(0).Rows(0)("DIXCLI")
                                Cab("FPACAC") = DS_Cli.Tables(0).Rows(0)("FPACLI")
                                Cab("CLIFACCAC") = DS_Cli.Tables(0).Rows(0)("CLIFACCLI")
                                ' When IVAPREC is "I", every ticket gets IVACAC "I", whatever the
                                ' client's setting.
                                If Par("IVAPREC") = "I" Then
                                    Cab("IVACAC") = "I"
                                Else
                                    Cab("IVACAC") = DS_Cli.Tables(0).Rows(0)("IVACLI")
                                End If
                                Cab("REQCAC") = DS_Cli.Tables(0).Rows(0)("REQCLI")

                                ' Characters 57-65 minus 128 give the ticket discount, so
                                ' "000000138" gives 10. Both zero and 128 leave BaseAnt at 0, so
                                ' no override is applied.
                                If Val(Mid(Linea, 57, 9)) <> 0 Then
                                    BaseAnt = Val(Mid(Linea, 57, 9)) - 128
                                Else
                                    BaseAnt = 0
                                End If

                                ' Payment method 11 files the ticket as TIC. Any other method
                                ' makes it an ALB delivery note.
                                If Cab("FPACAC") = 11 Then
                                    Cab("DOCCAC") = "TIC"
                                Else
                                    Cab("DOCCAC") = "ALB"
                                End If

                                Cab("FECCAC") = Fecha_Epelsa_All_Tickets(Linea)
                                Cab("HORCAC") = Hora_Epelsa_All_Tickets(Linea)
                                ' NRECAC is "BAL" plus characters 8-11, and SERCAC is the fifth
                                ' character of that string, which is line character 9. So
                                ' "BAL0312" gives series "3".
                                Cab("NRECAC") = "BAL" & Mostrador_Balanza_Epelsa_All_Tickets(Linea)
                                Cab("SRECAC") = Numero_Ticket_Epelsa_All_Tickets_Original(Linea)
                                Cab("SERCAC") = Mid(CType(Cab("NRECAC"), String), 5, 1)

                                ' The box comes from CAJBAL when it is set. Otherwise, when
                                ' BALCAJA is "V", it is the CAJUSU of the employee, or 0 if no
                                ' user has that code. In every other case it is characters 8-9 of
                                ' the line.
                                If Fil("CAJBAL") <> 0 Then

                                    Cab("CAJCAC") = Fil("CAJBAL")

                                ElseIf Par("BALCAJA") = "V" Then

                                    DS_Cab = Sel("SELECT CAJUSU FROM USU WHERE CODUSU = '" & Replace(Cab("EMPCAC"), "'", "''") & "'")

                                    If DS_Cab.Tables(0).Rows.Count = 0 Then
                                        Cab("CAJCAC") = 0
                                    Else
                                        Cab("CAJCAC") = DS_Cab.Tables(0).Rows(0)("CAJUSU")
                                    End If

                                Else

                                    Cab("CAJCAC") = Mostrador_Epelsa_All_Tickets(Linea)

                                End If

                                ' The box and time are kept because the collection record for this
                                ' ticket is only created when the next header arrives or the file
                                ' ends.
                                Caja_Ticket = Cab("CAJCAC")
                                Hora_Ticket = Cab("HORCAC")

                                ' A ticket with the same date, time, box, SRECAC and NRECAC is
                                ' already stored. It is rejected, which makes a second read of the
                                ' same file harmless.
                                DS_Cab = Sel("SELECT NUMCAC FROM CAC WHERE FECCAC = '" & Replace(Cab("FECCAC"), "'", "''") & "' " & "AND HORCAC = " & Valor_Update(Cab("HORCAC")) & " " & "AND CAJCAC = " & Cab("CAJCAC") & " " & "AND SRECAC = '" & Replace(Cab("SRECAC"), "'", "''") & "' " & "AND NRECAC = '" & Replace(Cab("NRECAC"), "'", "''") & "'")
                                If DS_Cab.Tables(0).Rows.Count > 0 Then

                                    Forms(Loc_IdPantalla).Panta.Msg1.Text = "Balanza ..." & Fil("DESBAL")
                                    Forms(Loc_IdPantalla).Panta.Msg2.Text = "Rechazando duplicado ..." & Cab("CAJCAC") & "/" & Cab("SRECAC")
                                    Application.DoEvents()

                                    Borra = True
                                    Continue While

                                End If

                                ' Base plus characters 3-7 gives the number, or Contador_Acu gives
                                ' it when NUMTICBAL is "S". With Base 100000 and "00042" the
                                ' number is 100042.
                                Cab("NUMCAC") = Numero_Ticket_Epelsa_All_Tickets(Fil("BASBAL"), Linea, Fil("NUMTICBAL"))

                                ' The number is raised one at a time until no CAC with that
                                ' document and type exists. For example, if 100042 is taken,
                                ' 100043 is tried next. When BASBAL is not 0, the row's base
                                ' becomes the number found, and the next tickets of this scale use
                                ' that base.
                                Do

                                    Forms(Loc_IdPantalla).Panta.Msg2.Text = "Creando ticket ..." & Cab("NUMCAC")
                                    Cursor.Current = Cursors.WaitCursor
                                    Application.DoEvents()

                                    If Not Existe_Cab(Cab("DOCCAC"), Cab("TIPCAC"), Cab("NUMCAC")) Then
                                        Exit Do
                                    End If

                                    Cab("NUMCAC") = Cab("NUMCAC") + 1
                                    UltRegFicheros = Cab("NUMCAC")
                                    Forms(Loc_IdPantalla).Panta.Msg2.Text = "Buscando hueco..." & Cab("NUMCAC")

                                    If Fil("BASBAL") <> 0 Then
                                        Fil("BASBAL") = Cab("NUMCAC")
                                    End If

                                    Application.DoEvents()

                                Loop

                                Doc = Cab("DOCCAC")
                                Tip = Cab("TIPCAC")
                                Num = Cab("NUMCAC")

                                ' For a cancelled ticket, its first "L" line is replaced by a
                                ' single "-" line marked "F.SIMP CANCELADA". All its later lines
                                ' are skipped through Borrando_Lineas.
                                If Cancelado_Epelsa_All_Tickets(Linea) Then
                                    Descuento_Lineas = True
                                Else
                                    Descuento_Lineas = False
                                End If

                                Borrando_Lineas = False

                                Call QuitarNulos(Cab)

                                Call Graba("CAC", Cab)

                                NumTickets = NumTickets + 1

                            End If

                            If Mid(Linea, 1, 1) = "L" And Not Borra Then

                                If Descuento_Lineas Then

                                    If Borrando_Lineas Then

                                        Continue While

                                    End If

                                    Lin_Simple = New_row("DAC")

                                    Lin_Simple("DOCDAC") = Cab("DOCCAC")
                                    Lin_Simple("TIPDAC") = Cab("TIPCAC")
                                    Lin_Simple("CDCDAC") = Cab("NUMCAC")
                                    Lin_Simple("LINDAC") = 10
                                    Lin_Simple("CODDAC") = "-"
                                    Lin_Simple("DESDAC") = "F.SIMP CANCELADA"
                                    Lin_Simple("ALMDAC") = Fil("ALMBAL")

                                    If Not Existe_Ara(Lin_Simple("CODDAC"), Lin_Simple("ALMDAC"), Lin_Simple("LOTDAC")) Then
                                        Call Crea_Ara(Lin_Simple("CODDAC"), Lin_Simple("ALMDAC"), Lin_Simple("LOTDAC"))
                                    End If

                                    Call QuitarNulos(Lin_Simple)

                                    Call Graba("DAC", Lin_Simple)

                                    Borrando_Lineas = True

                                    Continue While

                                End If

                                Lin = New_row("DAC")

                                Lin("DOCDAC") = Cab("DOCCAC")
                                Lin("TIPDAC") = Cab("TIPCAC")
                                Lin("CDCDAC") = Cab("NUMCAC")
                                ' Characters 2-5 times 10 give the line number, so "0003" gives
                                ' 30. This leaves room for the opposite line added as 31 below.
                                Lin("LINDAC") = Mid(Linea, 2, 4) * 10

                                ' Characters 8-13 are the article code. With BALCO1ART "S" it is
                                ' looked up by CO1ART without leading zeros, so "000123" becomes
                                ' "123". Otherwise Lee_Art_Epelsa finds it.
                                Art = Mid(Linea, 8, 6)

                                Campos = "CODART, DESART, GLOART, UPCART"
                                If Par("BALCO1ART") = "S" Then
                                    DS_Art = Sel_Valores("", "SELECT " & Campos & " FROM ART WHERE CO1ART = @P1", CStr(Val(Art)))
                                Else
                                    DS_Art = Lee_Art_Epelsa(Art, Campos)
                                End If

                                ' An unknown article is kept as a line on article "-", with the
                                ' failure written in its description. An ART row with code "-"
                                ' must exist, because its row is read straight after.
                                If DS_Art.Tables(0).Rows.Count = 0 Then
                                    Informe("ARTÍCULO " & Art & " NO EXISTE")
                                    Lin("DESDAC") = "ARTÍCULO " & Art & " NO EXISTE"
                                    Art = "-"
                                    DS_Art = Sel("SELECT " & Campos & " FROM ART WHERE CODART = '" & Art & "'")
                                Else
                                    Lin("DESDAC") = DS_Art.Tables(0).Rows(0)("DESART")
                                End If

                                Lin("CODDAC") = DS_Art.Tables(0).Rows(0)("CODART")
                                ' Characters 14-20 over 100 give the price, so "0001250" gives
                                ' 12.5.
                                Lin("PREDAC") = Mid(Linea, 14, 7) / 100

                                ' A "1" at character 21 marks a weighed line, whose characters
                                ' 22-30 over 1000 give kilos, so "000001250" gives 1.25. Otherwise
                                ' the same characters are taken as units.
                                If Mid(Linea, 21, 1) = "1" Then
                                    Lin("KOUDAC") = "K"
                                    If Dos_Decimales Then
                                        Lin("PESDAC") = Mid(Linea, 22, 9) / 100
                                    Else
                                        Lin("PESDAC") = Mid(Linea, 22, 9) / 1000
                                    End If
                                Else
                                    Lin("KOUDAC") = "U"
                                    Lin("CANDAC") = Mid(Linea, 22, 9)
                                End If

                                ' A "0" at character 6 makes the quantity and weight negative.
                                If Mid(Linea, 6, 1) = "0" Then
                                    Lin("CANDAC") = -Lin("CANDAC")
                                    Lin("PESDAC") = -Lin("PESDAC")
                                End If

                                ' With no price, characters 31-39 over 100 give the line total,
                                ' and the price is worked back from it. For example, total
                                ' "000000750" gives 7.5, and over 1.5 kilos that is a price of 5.
                                If Lin("PREDAC") = 0 Then

                                    Lin("TOTDAC") = Mid(Linea, 31, 9) / 100

                                    If (Lin("KOUDAC") = "K" And Lin("PESDAC") <> 0) Then
                                        Lin("PREDAC") = Valor_00(Lin("TOTDAC")) / Lin("PESDAC")
                                    End If

                                    If (Lin("KOUDAC") <> "K" And Lin("CANDAC") <> 0) Then
                                        Lin("PREDAC") = Valor_00(Lin("TOTDAC")) / Lin("CANDAC")
                                    End If

                                End If

                                Lin("ALMDAC") = Fil("ALMBAL")

                                ' A non-zero number in characters 40-44 is looked up as FICFANI,
                                ' and its CROFANI becomes the lot. If no row matches, the lot is
                                ' "0". Without such a number the lot stays empty, which allows lot
                                ' distribution further down.
                                If Not (Mid(Linea, 40, 5) = "00000") Then

                                    DS_Cab = Sel("SELECT CROFANI FROM FANI WHERE FICFANI = " & CType(Valor(Mid(Linea, 40, 5)), String))

                                    If DS_Cab.Tables(0).Rows.Count = 0 Then
                                        Lin("LOTDAC") = "0"
                                    Else
                                        Lin("LOTDAC") = DS_Cab.Tables(0).Rows(0).Item("CROFANI")
                                    End If

                                End If

                                ' With USAUPCARA "S", units per box come from the stock row and
                                ' are left unset if that row does not exist. Otherwise they come
                                ' from the article.
                                If Par("USAUPCARA") = "S" Then
                                    DS_Ara = Get_Ara(No_Existe, Lin("CODDAC"), Lin("ALMDAC"), Lin("LOTDAC"))
                                    If Not No_Existe Then
                                        Lin("UPCDAC") = DS_Ara.Tables(0).Rows(0)("UPCARA")
                                    End If
                                Else
                                    Lin("UPCDAC") = DS_Art.Tables(0).Rows(0)("UPCART")
                                End If

                                ' Characters 45-49 minus 128 give the line discount, so "00138"
                                ' gives 10. A zero stays 0, and a header discount replaces either
                                ' value.
                                Lin("DT1DAC") = Mid(Linea, 45, 5)

                                If Lin("DT1DAC") <> 0 Then
                                    Lin("DT1DAC") = Lin("DT1DAC") - 128
                                End If

                                If Not (BaseAnt = 0) Then
                                    Lin("DT1DAC") = BaseAnt
                                End If

                                ' A stock row for the article, warehouse and lot must exist before
                                ' the line is saved.
                                If Not Existe_Ara(Lin("CODDAC"), Lin("ALMDAC"), Lin("LOTDAC")) Then
                                    Call Crea_Ara(Lin("CODDAC"), Lin("ALMDAC"), Lin("LOTDAC"))
                                End If

                                Call QuitarNulos(Lin)

                                ' When the units are negative, a negative price is turned
                                ' positive, so the sign is kept once, on the quantity. Weight is
                                ' not part of this test.
                                If Lin("CANDAC") < 0 And Lin("PREDAC") < 0 Then
                                    Lin("PREDAC") = -Lin("PREDAC")
                                End If

                                ' The total is always recalculated from the row, which replaces
                                ' any total read from the file.
                                Lin("TOTDAC") = Total_Linea(Lin, "DAC", 2)

                                ' A batch-managed article without a lot is handed to
                                ' Linea_Segun_Lotes_Disponibles, using the ticket date, instead of
                                ' being saved directly.
                                If Par("LOT") = "S" And Lin("LOTDAC") = "" And DS_Art.Tables(0).Rows(0)("GLOART") = "S" Then
                                    Linea_Segun_Lotes_Disponibles("DAC", Lin, Cab("FECCAC"))
                                Else
                                    Call Graba("DAC", Lin)
                                End If

                                If Mid(Linea, 7, 1) = "1" Then

                                    Lin("LINDAC") = Lin("LINDAC") + 1
                                    Lin("CANDAC") = -Lin("CANDAC")
                                    Lin("PESDAC") = -Lin("PESDAC")

                                    Lin("TOTDAC") = Total_Linea(Lin, "DAC", 2)

                                    If Par("LOT") = "S" And Lin("LOTDAC") = "" And DS_Art.Tables(0).Rows(0)("GLOART") = "S" Then
                                        Linea_Segun_Lotes_Disponibles("DAC", Lin, Cab("FECCAC"))
                                    Else
                                        Call Graba("DAC", Lin)
                                    End If

                                End If
                            End If
                        End If

                        If Mercancia = "MOV" Then  ' Proceso de Movimientos de almacén

                            If Mid(Linea, 1, 1) = "C" Then

                                ' When the next movement header arrives, the previous movement is
                                ' marked "X".
                                If Not (Num = "") Then
                                    Call Sql("UPDATE CMO SET ESTCMO = 'X' WHERE DOCCMO = '" & Doc & "' AND TIPCMO = '" & Tip & "' AND NUMCMO = " & Num)
                                End If

                                Borra = False

                                Cab = New_row("CMO")

                                Doc_Nuevo = "MOV"
                                Tip_Nuevo = "0"
                                ' This number is checked against existing TIC and ALB documents
                                ' only. If either exists, the movement and all its lines are
                                ' rejected.
                                Num_Nuevo = Numero_Ticket_Epelsa_All_Tickets(Fil("BASBAL"), Linea, Fil("NUMTICBAL"))

                                If Existe_Cab("TIC", Tip_Nuevo, Num_Nuevo) Or Existe_Cab("ALB", Tip_Nuevo, Num_Nuevo) Then
                                    Informe(" ** Ticket ** " & Num_Nuevo & " ya existe. Se rechaza.")
                                    Borra = True
                                    Continue While
                                End If

                                Cab("DOCCMO") = "MOV"
                                Cab("TIPCMO") = "0"
                                ' The movement's own number comes from Contador_Acu, and the
                                ' scale's ticket number is kept in NRECMO.
                                Cab("NUMCMO") = Contador_Acu(No_Existe, , "G", 5)
                                Cab("EMPCMO") = CaE
                                Cab("FECCMO") = Fecha_Epelsa_All_Tickets(Linea)
                                Cab("CLICMO") = Cliente
                                Cab("HORCMO") = Hora_Epelsa_All_Tickets(Linea)
                                Cab("ESTCMO") = "P"
                                Cab("NRECMO") = Num_Nuevo
                                ' Cabeceras_Fich is always filled here, because Mercancia only
                                ' becomes "MOV" through an OPEBAL entry. Fields 3 and 4 of that
                                ' entry are the origin and destination warehouses.
                                Cab("OBSCMO") = "MOV.ALM. " & Cabeceras_Fich(3) & " --> " & Cabeceras_Fich(4)

                                Call QuitarNulos(Cab)

                                Call Graba("CMO", Cab, "A")

                                Doc = Doc_Nuevo
                                Tip = Tip_Nuevo
                                Num = Cab("NUMCMO")

                                ' A TIC header with the scale's number is also written. It gets a
                                ' single "-" line and is then set to "X" at once. This takes up
                                ' the number, so a repeated movement is rejected, and it counts as
                                ' one operation.
                                Cab_Tic = New_row("CAC")

                                Cab_Tic("DOCCAC") = "TIC"
                                Cab_Tic("TIPCAC") = "0"
                                Cab_Tic("NUMCAC") = Num_Nuevo
                                Cab_Tic("ESTCAC") = "P"
                                Cab_Tic("EMPCAC") = Empleado_Epelsa_All_Tickets(Linea, Fil("CAJBAL"))
                                Cab_Tic("CLICAC") = Cliente_Epelsa_All_Tickets(Linea)

                                If Cab_Tic("CLICAC") = 0 Then
                                    Cab_Tic("CLICAC") = 9998
                                End If

                                DS_Cli = Get_Cli(No_Existe, Cab_Tic("CLICAC"))

                                If No_Existe Then
                                    Dim L_DR_Cli As DataRow = Valores_Defecto_Fic(New_row("CLI"))
                                    L_DR_Cli("CODCLI") = Cab_Tic("CLICAC")
                                    L_DR_Cli("NOMCLI") = "CLIENTE DE BALANZA"
                                    L_DR_Cli("CIFCLI") = "....."
                                    L_DR_Cli("IVACLI") = "I"
                                    L_DR_Cli("FPACLI") = 11
                                    Crea_Cli(L_DR_Cli)
                                    DS_Cli = Get_Cli(No_Existe, Cab_Tic("CLICAC"))
                                End If

                                Cab_Tic("AGECAC") = DS_Cli.Tables(0).Rows(0)("AGECLI")
                                Cab_Tic("DIECAC") = DS_Cli.Tables(0).Rows(0)("DIXCLI")
                                Cab_Tic("FPACAC") = DS_Cli.Tables(0).Rows(0)("FPACLI")
                                Cab_Tic("CLIFACCAC") = DS_Cli.Tables(0).Rows(0)("CLIFACCLI")

                                Cab_Tic("FECCAC") = Fecha_Epelsa_All_Tickets(Linea)
                                Cab_Tic("HORCAC") = Hora_Epelsa_All_Tickets(Linea)
                                Cab_Tic("NRECAC") = "BAL" & Mostrador_Balanza_Epelsa_All_Tickets(Linea)
                                Cab_Tic("SERCAC") = Mid(CType(Cab_Tic("NRECAC"), String), 5, 1)

                                If Fil("CAJBAL") <> 0 Then
                                    Cab_Tic("CAJCAC") = Fil("CAJBAL")
                                End If

                                Cab_Tic("SRECAC") = "MOV.ALM."

                                Call QuitarNulos(Cab_Tic)

                                Call Graba("CAC", Cab_Tic)

                                NumTickets = NumTickets + 1

                                Lin_Simple = New_row("DAC")

                                Lin_Simple("DOCDAC") = Cab_Tic("DOCCAC")
                                Lin_Simple("TIPDAC") = Cab_Tic("TIPCAC")
                                Lin_Simple("CDCDAC") = Cab_Tic("NUMCAC")
                                Lin_Simple("LINDAC") = 10
                                Lin_Simple("CODDAC") = "-"
                                Lin_Simple("DESDAC") = "F.SIMP DE MOVIMIENTO DE ALMACEN " & Cabeceras_Fich(3) & " ---> " & Cabeceras_Fich(4)
                                Lin_Simple("ALMDAC") = Par("WAL")

                                If Not Existe_Ara(Lin_Simple("CODDAC"), Lin_Simple("ALMDAC"), Lin_Simple("LOTDAC")) Then
                                    Call Crea_Ara(Lin_Simple("CODDAC"), Lin_Simple("ALMDAC"), Lin_Simple("LOTDAC"))
                                End If

                                Call QuitarNulos(Lin_Simple)

                                Call Graba("DAC", Lin_Simple)

                                Call Sql("UPDATE CAC SET ESTCAC = 'X' WHERE DOCCAC = '" & Cab_Tic("DOCCAC") & "' AND TIPCAC = '" & Cab_Tic("TIPCAC") & "' AND NUMCAC = " & Cab_Tic("NUMCAC"))

                            End If

                            If Mid(Linea, 1, 1) = "L" And Not Borra Then

                                ' Movement lines are read as sale lines are, but the weight is
                                ' always divided by 1000. Each line also gets the origin and
                                ' destination warehouses, state "X" and the time of the companion
                                ' ticket.
                                Lin = New_row("DMO")

                                Lin("DOCDMO") = Cab("DOCCMO")
                                Lin("TIPDMO") = Cab("TIPCMO")
                                Lin("NUMDMO") = Cab("NUMCMO")
                                Lin("LINDMO") = Mid(Linea, 2, 4) * 10
                                Art = Mid(Linea, 8, 6)
                                Campos = "CODART, DESART, GLOART, UPCART"
                                If Par("BALCO1ART") = "S" Then
                                    DS_Art = Sel_Valores("", "SELECT " & Campos & " FROM ART WHERE CO1ART = @P1", CStr(Val(Art)))
                                Else
                                    DS_Art = Lee_Art_Epelsa(Art, Campos)
                                End If

                                If DS_Art.Tables(0).Rows.Count = 0 Then
                                    Informe("ARTÍCULO " & Art & " NO EXISTE")
                                    Lin("DESDMO") = "ARTÍCULO " & Art & " NO EXISTE"
                                    Art = "-"
                                    DS_Art = Sel("SELECT " & Campos & " FROM ART WHERE CODART = '" & Art & "'")
                                Else
                                    Lin("DESDMO") = DS_Art.Tables(0).Rows(0)("DESART")
                                End If

                                Lin("CODDMO") = DS_Art.Tables(0).Rows(0)("CODART")

                                Lin("AORDMO") = Cabeceras_Fich(3)
                                Lin("ADEDMO") = Cabeceras_Fich(4)
                                Lin("ESTDMO") = "X"

                                Lin("UPCDMO") = DS_Art.Tables(0).Rows(0)("UPCART")

                                If Mid(Linea, 21, 1) = "1" Then
                                    Lin("KOUDMO") = "K"
                                    Lin("PESDMO") = Mid(Linea, 22, 9) / 1000
                                Else
                                    Lin("KOUDMO") = "U"
                                    Lin("CANDMO") = Mid(Linea, 22, 9)
                                End If

                                If Mid(Linea, 6, 1) = "0" Then
                                    Lin("CANDMO") = -Lin("CANDMO")
                                    Lin("PESDMO") = -Lin("PESDMO")
                                End If

                                Lin("TOTDMO") = Total_Linea(Lin, "DMO", 2)
                                Lin("HORDMO") = Cab_Tic("HORCAC")

                                Call QuitarNulos(Lin)

                                ' Lots are distributed as for tickets, using the movement date.
                                If Par("LOT") = "S" And Lin("LOTDMO") = "" And DS_Art.Tables(0).Rows(0)("GLOART") = "S" Then
                                    Linea_Segun_Lotes_Disponibles("DMO", Lin, Cab("FECCMO"))
                                Else
                                    Call Graba("DMO", Lin)
                                End If

                            End If

                        End If
                    End While

                    ' El último ticket del fichero: sus totales y su cobro, que los demás reciben al empezar el siguiente
                    If Mercancia = "TIC" And Not (Num = "") Then
                        ' The last ticket of the file is closed in the same way as a new header
                        ' closes the one before it: totals first, then a COB from CAR when none
                        ' exists.
                        Call Actualiza_Totales_Doc("E", Doc, Tip, Num, -1, False)
                        If Doc = "TIC" AndAlso Sel_Valores("", "SELECT * FROM COB WHERE DOCCOB = @P1 AND TIPCOB = @P2 AND CDCCOB = @P3", Doc, Tip, Num).Tables(0).Rows.Count = 0 Then
                            DS_Car = Sel_Valores("", "SELECT * FROM CAR WHERE DOCCAR = @P1 AND TIPCAR = @P2 AND CDCCAR = @P3", Doc, Tip, Num)
                            If DS_Car.Tables(0).Rows.Count > 0 Then
                                Call Nuevo_Cob_Pag("COB", Doc, Tip, Num, "1", DS_Car.Tables(0).Rows(0).Item("CLICAR"), DS_Car.Tables(0).Rows(0).Item("FECCAR"),
                                               DS_Car.Tables(0).Rows(0).Item("IMPCAR"), "C", DS_Car.Tables(0).Rows(0).Item("AGECAR"), Cadena(DS_Car.Tables(0).Rows(0).Item("JUSCAR")), "", 0, Cadena(DS_Car.Tables(0).Rows(0).Item("FEVCAR")),
                                               "1", "", Pos_Cob, Id_Entrega, Fecha_Entrega, 0, 0, 0, Caja_Ticket, Hora_Ticket)
                            End If
                        End If
                    End If

                    FileClose(1)

                Next Ctd

' Siguiente is reached after both files, or straight away when the scale is skipped or fails.
' Either way it records the count in DURBAL.
Siguiente:

                Error_Ticket = Error_Ticket & "Recibidos " & NumTickets & " tickets / operaciones" & vbNewLine

                Informe("Recibidos " & NumTickets & " tickets / operaciones")
                Informe("")

                ' FURBAL, HURBAL and DURBAL store the date, time and result of this reception on
                ' the scale's row.
                Fil("FURBAL") = Dato_Especial("!HOY")
                Fil("HURBAL") = Hora()
                Fil("DURBAL") = Error_Ticket

                ' When the ticket numbers had to be moved up, BASBAL keeps the last number used.
                If Fil("BASBAL") <> 0 AndAlso UltRegFicheros <> 0 Then
                    Fil("BASBAL") = UltRegFicheros
                End If

                Call Graba("BAL", Fil, "S")

' En_Serio is reached by every scale and directly under "X".
En_Serio:

                If Not (Comprueba = "S") Then

                    ' Totals are erased only when there was no communication error. The argument
                    ' is 1 when the scale numbers its own tickets (NUMTICBAL "S") and 0 otherwise.
                    If Not Descargar_Fichero Then

                        If (Borra_Totales = "S" And NumTickets <> 0) Or (Borra_Totales = "X") Then
                            If Fil("NUMTICBAL") = "S" Then
                                Call EpelTest.Erase_Totals(1)
                            Else
                                Call EpelTest.Erase_Totals(0)
                            End If
                        End If

                    ElseIf Not Ejecutando_Tarea Then

                        If MsgBoxResult.Yes <> MsgBox("Hubo errores en la comunicación." & vbNewLine & "¿Desea reintentar ahora?",
                                               MsgBoxStyle.Critical Or MsgBoxStyle.YesNo) Then
                            MsgBox("Es posible que no se haya recogido todos los tickets")
                            GoTo Final
                        End If
                        GoTo Inicio

                    End If

                    Informe(vbNewLine)

                End If

                FileClose(1)

            Next Fil

            Exit Do

        Loop

' Final is reached after the last scale, or when the user declines a retry.
Final:
        Forms(Loc_IdPantalla).Panta.Msg1.Text = "Generando partes fabricación....Espere"
        Forms(Loc_IdPantalla).Panta.Msg2.Text = "Generando partes fabricación....Espere"

        Application.DoEvents()
        Cursor.Current = Cursors.Arrow
        If Not Fecha_Partes = "" And Not Hora_Partes = "" Then
            Call Genera_Cfa_Ces(formato(Fecha_Partes, "dd/mm/yyyy"), formato(Hora_Partes, "dd/mm/yyyy"), Loc_IdPantalla)
        End If
        Crea_Empleados_Cajas()
        Cursor.Current = Cursors.Arrow
        ' The report is opened in Notepad only when the code is not running as a task.
        If Not Ejecutando_Tarea Then
            Call Shell("NOTEPAD " & WsofysPath & "\INFORME.TXT", AppWinStyle.MaximizedFocus)
        End If

        Forms(Loc_IdPantalla).Panta.Msg1.Text = "Proceso finalizado"
        Forms(Loc_IdPantalla).Panta.Msg2.Text = "Proceso finalizado"
        Application.DoEvents()
        Cursor.Current = Cursors.Arrow

    End Sub


End Class
