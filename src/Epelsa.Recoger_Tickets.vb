Imports EpelOcx

Partial Friend Class Epelsa
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Downloads tickets from each active Epelsa scale in the BalIni to BalFin range and turns them
    ''' into records. When Comprueba is "S", it rereads files already saved under the EPELSA folder
    ''' instead. A sales ticket becomes a CAC header with DAC lines, a totals adjustment and a
    ''' receipt. A ticket whose operator setting says MOV becomes a warehouse movement instead.
    ''' Borra_Totales = "S" erases the scale's totals after a download without errors. Progress goes
    ''' to Informe and to the Msg1/Msg2 labels of the form at IdPantalla.
    ''' </summary>
    Sub Epelsa_Recoger_Tickets(ByVal IdPantalla As Short, Borra_Totales As String, Fecha_Balanzas As String, Hora_Balanzas As String, BalIni As String, BalFin As String, Comprueba As String)
        Dim Error_Datos, Error_Ara As Boolean
        Dim NumeroPeri As Short
        Dim Nom_Fic, Fic, codart, descrip, Doc, Tip, Num, Caja, DocMov, NumMov, REFPERI, DESPERI, cli_error, lineas_fic As String
        Dim Lineas() As String
        Dim Hora_Doc, P1 As Double
        Dim Dr, Rowdac, Rowmed, rowTot, RowDacMov, Rowart As DataRow
        Dim Ds, Ds_s, ds_apu, Ds_Art, Rowara, Rows As DataSet
        Dim Hubo_Errores_Comunicación, Cabtra, cancel, es_inventario, es_albaran_de_compra, cabecera_cliente As Boolean
        Dim Cont, Vez, Ist As Integer
        Dim Campos, Tipo_Operador, Empleado, descliente, FORMA_COBRO, texto_estacion, Linea_Avi, fecini, Fecha1 As String
        Dim numera(), Optempar(), arc() As String
        Dim Ds_Bal As DataSet
        Dim rowser As DataRow
        Dim ii As Short
        Dim HstgrPar As Double
        Dim Cab_Tick As Epel_CabTick
        Dim Lin_Tick() As Epel_LinTick
        Dim NSerie, ret, Lin As Long
        ' Holds the series numbers requested from each scale. Each value is passed to
        ' Query_All_Tickets_Struct and embedded in the file name, so every scale is read once per
        ' series.
        Dim tickets As New Collection

        ' fecini, Fecha1 and P1 are set before the Empezar label. A retry after a communication
        ' error therefore keeps the earliest and latest ticket dates already gathered, which later
        ' bound Genera_Cfa_Ces.
        fecini = ""
        Fecha1 = ""
        P1 = 0

        Informe("RECEPCIÓN DE DATOS DE BALANZAS", True)
' Retry entry point. Everything below is reset, and all active scales are processed again starting
' with the first one.
Empezar:
        Cab_Tick = Nothing
        Lin_Tick = Nothing
        rowTot = Nothing
        ' A one-element array, so UBound is 0. In normal mode Vuelve_sol raises Ist to at least 1,
        ' the UBound(arc) >= Ist test fails, and control moves to the next series. Only check mode
        ' replaces this with a real file list.
        arc = New String(0) {}
        codart = ""
        REFPERI = ""
        DESPERI = ""
        descliente = ""
        Empleado = ""
        Rowdac = Nothing
        numera = Nothing
        HstgrPar = 0
        Hubo_Errores_Comunicación = False
        Doc = ""
        Tip = ""
        Num = ""
        Caja = ""
        Hora_Doc = 0
        Ist = 0
        cli_error = ""
        texto_estacion = ""
        Nom_Fic = ""
        cabecera_cliente = False

        ' The collection is cleared because a retry comes back here. Without it, series 0 and 4
        ' would be added again and each scale read twice per series.
        tickets.Clear()
        tickets.Add(0)
        tickets.Add(4)

        ' Loc_IdPantalla is the screen index used by every Msg1/Msg2 progress update in this
        ' routine.
        Loc_IdPantalla = IdPantalla
        Tipo_Operador = ""
        'Seleccionamos las balanzas activas.
        Ds_Bal = Datos.Sel("SELECT * FROM BAL WHERE ACTBAL = 'S' " & Construct(BalIni & ":" & BalFin, "CODBAL", "A"))
        ' Only scales with ACTBAL = 'S' are read, narrowed by the BalIni:BalFin range that
        ' Construct turns into a CODBAL condition. An empty result stops the run before any
        ' progress label is touched.
        If Ds_Bal.Tables(0).Rows.Count = 0 Then
            MsgBox("No hay balanzas definidas o están desactivadas")
            Exit Sub
        Else
            ' DoEvents after each label change lets the form repaint between the long blocking
            ' calls to the scale and the database.
            Forms(Loc_IdPantalla).Panta.Msg1.Text = "Buscando balanzas..."
            Forms(Loc_IdPantalla).Panta.Msg2.Text = "Recibiendo datos..."
            System.Windows.Forms.Application.DoEvents()
            System.Windows.Forms.Cursor.Current = Windows.Forms.Cursors.WaitCursor

            ' In check mode no scale is contacted. The user types a file-name prefix, today's
            ' yyyymmdd by default, and files starting with it and ending in _series_CODBAL. are
            ' imported again.
            If Comprueba = "S" Then
                texto_estacion = InputBox("Indique patrón ficheros a comprobar", "Patrón ficheros", formato(Today, "yyyymmdd"))
            End If

            ' Per-scale state starts here. Cont counts headers written. Vez keeps the last ticket
            ' number tried while searching for a free one. cli_error collects the status text that
            ' COMP stores in DURBAL.
            For Each rowser In Ds_Bal.Tables(0).Rows
                Rowdac = Nothing
                cli_error = ""
                Cont = 0
                Hubo_Errores_Comunicación = False
                Vez = 0
                QuitarNulos(rowser, True, False, "")
                ' Outside check mode, with either development flag on, a scale whose DNSBAL does
                ' not start with "192" is only reported. Control still reaches COMP, so its BAL
                ' row is saved with zero tickets, and nothing is erased because Cont stays 0.
                If Comprueba <> "S" And (Glo_Desarrollo Or Glo_DesarrolloBraletro) AndAlso Mid(rowser("DNSBAL"), 1, 3) <> "192" Then
                    Informe("")
                    Informe("**** No se puede hacer pruebas con la balanza " & rowser("DESBAL") & " (" & rowser("DNSBAL") & ") ")
                    Informe("**** Es una balanza de cliente ****")
                Else
                    Forms(Loc_IdPantalla).Panta.Msg1.Text = "Balanza ..." & rowser("DESBAL")
                    Forms(Loc_IdPantalla).Panta.Msg2.Text = "Recogiendo datos de " & rowser("DESBAL")
                    System.Windows.Forms.Application.DoEvents()
                    System.Windows.Forms.Cursor.Current = Windows.Forms.Cursors.WaitCursor

                    If Comprueba <> "S" Then
                        ' EpelTest is a single control shared by all scales. It is reset and
                        ' configured with this scale's DNSBAL:PUEBAL address on every pass.
                        EpelTest.Reset()
                        ' The C9/C10 model is configured with first argument 2 and other models
                        ' with 0. For other models, AllowHostName(1) is called first whenever
                        ' Es_Dyndns accepts the DNSBAL value.
                        If rowser("MODBAL") = "C9/C10" Then
                            Fic = EpelTest.Configure(2, 0, rowser("DNSBAL") & ":" & rowser("PUEBAL"))
                        Else
                            If Es_Dyndns(rowser("DNSBAL")) Then
                                EpelTest.AllowHostName(1)
                            End If
                            Fic = EpelTest.Configure(0, 0, rowser("DNSBAL") & ":" & rowser("PUEBAL"))
                        End If

                        ' A "7" from Configure is only logged. The test that decides is
                        ' Get_Status: a "0" skips every series of this scale and jumps to COMP
                        ' with Cont still 0.
                        If Fic = "7" Then
                            Informe("Balanza Epelsa no encontrada o desconectada : " & rowser("DESBAL") & " (" & rowser("DNSBAL") & ") ")
                        End If
                        If EpelTest.Get_Status.ToString = "0" Then
                            Informe("Error en comunicación con balanza " & rowser("DESBAL"))
                            GoTo COMP
                        End If
                    End If

                    Informe("*** BALANZA: " & rowser("DESBAL") & " ***")
                    ' Each series is fetched into its own file and fully parsed before the next
                    ' series is requested from the same scale.
                    For Each NSerie In tickets
                        Forms(Loc_IdPantalla).Panta.Msg1.Text = "Balanza ..." & rowser("DESBAL")
                        System.Windows.Forms.Application.DoEvents()
                        System.Windows.Forms.Cursor.Current = Windows.Forms.Cursors.WaitCursor
Vuelve:
                        If Comprueba = "S" Then
                            ' File list for this series and scale. Entries are used from index 1
                            ' up to UBound(arc), and Continue For moves to the next series once
                            ' they run out.
                            arc = Lista_Ficheros(Glo_Path & "EPELSA\" & texto_estacion & "*_" & NSerie & "_" & rowser("CODBAL") & ".")
                            Ist = 0
Vuelve_sol:
                            Ist += 1
                            If UBound(arc) >= Ist Then
                                Nom_Fic = Glo_Path & "EPELSA\" & arc(Ist)
                                Forms(Loc_IdPantalla).Panta.Msg1.Text = " Fichero " & Nom_Fic
                                System.Windows.Forms.Application.DoEvents()
                                System.Windows.Forms.Cursor.Current = Windows.Forms.Cursors.WaitCursor
                                GoTo llega
                            Else
                                Continue For
                            End If
                        End If

                        ' The name combines today's date, the current Hora() value with its comma
                        ' removed, the series and the scale code. Downloads of different series or
                        ' scales therefore never share a file.
                        Nom_Fic = Glo_Path & "EPELSA\" & formato(Today, "yyyymmdd") & Replace(formato(Hora(), "00.00"), ",", "") & "_" & NSerie & "_" & rowser("CODBAL")
llega:
                        'Esto te compara si el fichero de Nom_fic existe o no. Existe_fic = true o false si existe o no
                        If Comprueba <> "S" And Existe_fic(Nom_Fic, False) Then
                            ' If a file with this name already exists, the code waits and jumps
                            ' back to Vuelve, which rebuilds the name from the new time, so an
                            ' earlier download is not overwritten. Check mode skips this because
                            ' it reads existing files on purpose.
                            Retardo(60)
                            GoTo Vuelve
                        End If

                        If Comprueba <> "S" Then
                            'Obtenemos todos los tickets
                            ret = EpelTest.Query_All_Tickets_Struct(NSerie, Nom_Fic)
                            ' A return of 4 goes straight on. A return of 1100 in an interactive
                            ' run first shows a folder warning. Any value of 1000 or more is
                            ' logged through Epelsa_Err, flags a communication error and abandons
                            ' the rest of this scale at COMP. Other values fall through, and the
                            ' file is read anyway.
                            If ret <> 4 Then
                                If ret = 1100 And Not Ejecutando_Tarea Then
                                    MsgBox("Posiblemente la carpeta " & Nom_Fic & " no exista")
                                End If
                                If ret >= 1000 Then
                                    cli_error = cli_error & "Error " & CStr(ret) & " en comunicación con balanza"
                                    Informe("Error en comunicación con balanza " & rowser("DESBAL") & vbCrLf & vbCrLf & Epelsa_Err(ret))
                                    Hubo_Errores_Comunicación = True
                                    GoTo COMP
                                End If
                            End If
                        End If

                        ' File number 1 is fixed. It is closed after each series, and before each
                        ' jump to the next check-mode file, so only one file is ever open.
                        FileOpen(1, Nom_Fic, OpenMode.Input)
                        ' Each pass handles one ticket: a header line, then normally a second line
                        ' holding all of its item lines. The per-ticket flags are reset here
                        ' because the code below only ever sets them to True.
                        Do While True
                            es_inventario = False
                            es_albaran_de_compra = False
                            cabecera_cliente = False
                            ' At end of file, check mode moves to the next listed file while any
                            ' remain (UBound(arc) > Ist). Otherwise the ticket loop ends.
                            If Not EOF(1) Then
                                lineas_fic = LineInput(1)
                            Else
                                If Comprueba = "S" Then
                                    If UBound(arc) > Ist Then
                                        FileClose(1)
                                        GoTo Vuelve_sol
                                    End If
                                End If
                                Exit Do
                            End If
                            ' Header fields come from indexes 1 to 16 of the comma split. P1 is
                            ' the scale's own total: Amount divided by 100 through Valor_00, with
                            ' the sign flipped when Positive is False. For example, Amount 1234
                            ' with Positive False gives -12.34.
                            Lineas = Get_Campos_Coma(lineas_fic)
                            Cab_Tick = New EpelOcx.Epel_CabTick
                            Cab_Tick.Type = Lineas(1)
                            Cab_Tick.NTicket = Lineas(2)
                            Cab_Tick.Section = Lineas(3)
                            Cab_Tick.Vendor = Lineas(4)
                            Cab_Tick.Client = Lineas(5)
                            Cab_Tick.Machine = Lineas(6)
                            Cab_Tick.nLines = Lineas(7)
                            Cab_Tick.Positive = Lineas(8)  'Con este valor positivo o negativo
                            Cab_Tick.Amount = Lineas(9)
                            P1 = Valor_00(Cab_Tick.Amount / 100)
                            If Cab_Tick.Positive = False Then P1 = -P1
                            Cab_Tick.Hour = Lineas(10)
                            Cab_Tick.date = Lineas(11)
                            Cab_Tick.Cancelled = Lineas(12)
                            Cab_Tick.P1 = Lineas(13)
                            Cab_Tick.P2 = Lineas(14)
                            Cab_Tick.Task = Lineas(15)
                            Cab_Tick.tipoPago = Lineas(16)

                            ' If the file ends right after a header, nLines is forced to 0, so
                            ' none of the line loops below run for that ticket.
                            If Not EOF(1) Then
                                If Not EOF(1) Then
                                    lineas_fic = LineInput(1)
                                Else
                                    GoTo COMP
                                End If
                                Lineas = Get_Campos_Coma(lineas_fic)
                                ' Each item line uses ten consecutive fields starting at Lin*10+1,
                                ' and the tenth field of each group is not read. For example, the
                                ' second line (Lin = 1) uses fields 11 to 19. ReDim makes nLines+1
                                ' slots, of which only 0 to nLines-1 are filled.
                                ReDim Lin_Tick(Cab_Tick.nLines)
                                For Lin = 0 To Cab_Tick.nLines - 1
                                    Lin_Tick(Lin).amount = Lineas(Lin * 10 + 1)
                                    Lin_Tick(Lin).Number = Lineas(Lin * 10 + 2)
                                    Lin_Tick(Lin).Item_Code = Lineas(Lin * 10 + 3)
                                    Lin_Tick(Lin).Item_Price = Lineas(Lin * 10 + 4)
                                    Lin_Tick(Lin).Item_Pes = Lineas(Lin * 10 + 5)
                                    Lin_Tick(Lin).Positive = Lineas(Lin * 10 + 6)
                                    Lin_Tick(Lin).Weighted = Lineas(Lin * 10 + 7)
                                    Lin_Tick(Lin).Cancelled = Lineas(Lin * 10 + 8)
                                    Lin_Tick(Lin).BovineCard = Lineas(Lin * 10 + 9)
                                Next
                            Else
                                Cab_Tick.nLines = 0
                            End If

                            ' TIC is the default route. A matching entry in the scale's OPEBAL
                            ' setting can replace it.
                            Linea_Avi = ""
                            Tipo_Operador = "TIC"
                            ' Employee and client come from the ticket header; both are matched
                            ' against the OPEBAL entries below and reused in the CAC or CMO
                            ' header.
                            Empleado = Empleado_Epelsa(Cab_Tick, rowser("CAJBAL"))
                            descliente = Cliente_Epelsa(Cab_Tick)

                            ' OPEBAL is split on semicolons after line breaks are removed, then
                            ' scanned from index 1. A match is an entry starting with V whose
                            ' characters 2 to 5 give the employee (V0012 for employee 12), or one
                            ' starting with C giving the client. It is split on commas: field 2
                            ' becomes Tipo_Operador, and fields 3 and 4 later serve as origin and
                            ' destination warehouses. A later match overrides an earlier one, and
                            ' any result other than TIC or MOV writes nothing for the ticket.
                            Optempar = Get_Campos_PuntiComa(Quita_Intros(Cadena(rowser("OPEBAL"))))
                            'Recorremos todos los códigos de los posibles camareros, o cajeros u dependientes de la tienda o de al lado o todo lo que sea operador, todo lo que haya que ccontrolar además de la caja
                            For ii = 1 To UBound(Optempar)
                                'Buscamos cual es el código V (Vendedor) de la caja que estamos tratando
                                If Mid(Optempar(ii), 1, 1) = "V" And Valor(Mid(Optempar(ii), 2, 4)) = Valor(Empleado) Then
                                    numera = Get_Campos_Coma(Optempar(ii))
                                    Tipo_Operador = numera(2)
                                End If
                                'Buscamos cual es el C (código) del Cliente que estamos tratando
                                If Mid(Optempar(ii), 1, 1) = "C" And Valor(Mid(Optempar(ii), 2, 4)) = Valor(descliente) Then
                                    numera = Get_Campos_Coma(Optempar(ii))
                                    Tipo_Operador = numera(2)
                                End If
                            Next

                            ' Sales route. It builds a CAC header, drops the ticket if it was
                            ' already imported, finds a free number, writes the DAC lines, then
                            ' balances totals and records the receipt.
                            If Tipo_Operador = "TIC" Then
                                Rowdac = New_row("CAC")

                                Rowdac("TIPCAC") = "0"
                                Rowdac("ESTCAC") = "P"

                                Rowdac("EMPCAC") = Empleado_Epelsa(Cab_Tick, rowser("CAJBAL"))
                                Rowdac("SERCAC") = Cadena(rowser("SERBAL"))
                                Rowdac("CLICAC") = descliente
                                ' A client code of 0 becomes 9998. If Get_Cli reports the client
                                ' missing, a minimal client with FPACLI 11 and IVACLI "I" is
                                ' created and read back, so the Rows(0) reads below find a row.
                                If (Rowdac("CLICAC") = 0) Then
                                    Rowdac("CLICAC") = 9998
                                End If
                                Rows = Get_Cli(Error_Datos, Rowdac("CLICAC"), "CODCLI,NOMCLI,IVACLI,REQCLI,AGECLI,DIXCLI,FPACLI,CLIFACCLI,DCOCLI")
                                If Error_Datos Then
                                    Dr = Valores_Defecto_Fic(New_row("CLI"))
                                    Dr("CODCLI") = Rowdac("CLICAC")
                                    Dr("NOMCLI") = "CLIENTE DE BALANZA"
                                    Dr("CIFCLI") = "....."
                                    Dr("IVACLI") = "I"
                                    Dr("FPACLI") = 11
                                    Crea_Cli(Dr)
                                    Rows = Get_Cli(Error_Datos, Rowdac("CLICAC"))
                                End If
                                ' With IVAPREC = "I", every imported ticket gets IVA mode "I",
                                ' whatever the client's own setting is.
                                If Par("IVAPREC") = "I" Then
                                    Rowdac("IVACAC") = "I"
                                Else
                                    Rowdac("IVACAC") = Rows.Tables(0).Rows(0).Item("IVACLI")
                                End If
                                Rowdac("REQCAC") = Rows.Tables(0).Rows(0).Item("REQCLI")
                                Rowdac("AGECAC") = Rows.Tables(0).Rows(0).Item("AGECLI")
                                Rowdac("DIECAC") = Rows.Tables(0).Rows(0).Item("DIXCLI")
                                Rowdac("FPACAC") = Rows.Tables(0).Rows(0).Item("FPACLI")
                                Rowdac("CLIFACCAC") = Rows.Tables(0).Rows(0).Item("CLIFACCLI")
                                Rowdac("DCOCAC") = Rows.Tables(0).Rows(0).Item("DCOCLI")
                                Rowdac("TXTCAC") = ""

                                ' A cancelled ticket is labelled in TXTCAC. When the MORAMART
                                ' company flag is set, the ticket is dropped entirely and the next
                                ' one is read.
                                If Cab_Tick.Cancelled <> 0 Then
                                    Rowdac("TXTCAC") = Rowdac("TXTCAC") & "F.SIMP CANCELADA"
                                    If Empresa("MORAMART") Then
                                        Forms(Loc_IdPantalla).Panta.Msg2.Text = "Rechazando reapertura de ticket ..." & Rowdac("SRECAC")
                                        System.Windows.Forms.Application.DoEvents()
                                        Continue Do
                                    End If
                                End If
                                Rowdac("TXTCAC") = Rowdac("TXTCAC") & "TIPO PAGO=" & Cab_Tick.tipoPago

                                ' Cargamos las variables del P2
                                If Cab_Tick.P2 <> 0 Then
                                    ' A nonzero P2 is stored minus 128 and later written as DT1DAC
                                    ' on every line, so P2 = 138 gives 10. A P2 of zero leaves
                                    ' DT1DAC untouched.
                                    HstgrPar = Cab_Tick.P2 - 128
                                Else
                                    HstgrPar = 0
                                End If

                                ' Payment method 11 yields a TIC document and anything else yields
                                ' ALB. The same value 11 later decides whether a receipt is
                                ' created.
                                If Rowdac("FPACAC") = 11 Then
                                    Rowdac("DOCCAC") = "TIC"
                                Else
                                    Rowdac("DOCCAC") = "ALB"
                                End If
                                Rowdac("FECCAC") = Fecha_Epelsa(Cab_Tick)
                                Rowdac("HORCAC") = Hora_Epelsa(Cab_Tick)
                                ' NRECAC is "BAL" plus the counter from Mostrador_Balanza_Epelsa.
                                ' SERCAC, first set from SERBAL, is replaced by the fifth
                                ' character of NRECAC, so "BAL12" gives "2". SRECAC joins the
                                ' scale's own ticket number and the machine, and is the key for
                                ' duplicate detection.
                                Rowdac("NRECAC") = Cadena("BAL" & Mostrador_Balanza_Epelsa(Cab_Tick))
                                Rowdac("SRECAC") = Cadena(Cadena(Numero_Ticket_Epelsa_Original(Cab_Tick)) & "-" & Cab_Tick.Machine)
                                Rowdac("SERCAC") = Mid(Rowdac("NRECAC"), 5, 1)

                                ' The cash register comes from the scale's CAJBAL when that is
                                ' nonzero. Otherwise, with BALCAJA = "V", it is the CAJUSU of the
                                ' user whose code equals the employee (0 if none). Otherwise it is
                                ' the counter from Mostrador_Epelsa.
                                If rowser.Item("CAJBAL") <> 0 Then
                                    Rowdac("CAJCAC") = rowser("CAJBAL")

                                ElseIf Par("BALCAJA") = "V" Then
                                    Ds_s = Datos.Sel("SELECT CAJUSU FROM USU WHERE CODUSU = '" & Replace(Cadena(Rowdac("EMPCAC")), "'", "''") & "'")
                                    If Ds_s.Tables(0).Rows.Count = 0 Then
                                        Rowdac("CAJCAC") = 0
                                    Else
                                        Rowdac("CAJCAC") = Ds_s.Tables(0).Rows(0)("CAJUSU")
                                    End If
                                Else
                                    Rowdac("CAJCAC") = Mostrador_Epelsa(Cab_Tick)
                                End If

                                ' Duplicate lookup. With the FLOR company flag, a ticket matches
                                ' on date, cash register and SRECAC alone; otherwise hour and
                                ' NRECAC must match too.
                                If Empresa("FLOR") Then
                                    Ds = Datos.Sel("SELECT DOCCAC,TIPCAC,NUMCAC,CLICAC,AGECAC,DIECAC,FPACAC,IVACAC,SRECAC,NRECAC,CLIFACCAC,DCOCAC,ESTCAC FROM CAC WHERE FECCAC = '" & Replace(Cadena(Rowdac("FECCAC")), "'", "''") & "' " &
                  "AND CAJCAC = " & Rowdac("CAJCAC") & " " &
                  "AND SRECAC = '" & Replace(Cadena(Rowdac("SRECAC")), "'", "''") & "' ")
                                Else
                                    Ds = Datos.Sel("SELECT DOCCAC,TIPCAC,NUMCAC,CLICAC,AGECAC,DIECAC,FPACAC,IVACAC,SRECAC,NRECAC,CLIFACCAC,DCOCAC,ESTCAC FROM CAC WHERE FECCAC = '" & Replace(Cadena(Rowdac("FECCAC")), "'", "''") & "' " &
                  "AND HORCAC = " & Valor_Update(Rowdac("HORCAC")) & " " &
                  "AND CAJCAC = " & Rowdac("CAJCAC") & " " &
                  "AND SRECAC = '" & Replace(Cadena(Rowdac("SRECAC")), "'", "''") & "' " &
                  "AND NRECAC = '" & Replace(Cadena(Rowdac("NRECAC")), "'", "''") & "'")
                                End If

                                'Si la consulta interior da alguna línea, es que existe, y por tanto no hay que hacerlo
                                If Ds.Tables(0).Rows.Count > 0 Then
                                    If Comprueba <> "S" Then
                                        Forms(Loc_IdPantalla).Panta.Msg1.Text = "Balanza ..." & rowser("DESBAL")
                                    End If
                                    ' Rowdac now holds the stored header, so edits below change
                                    ' the existing document. Any line whose article text starts
                                    ' with CLIENTE: and a code gets that client created if needed
                                    ' and copied into the header, saved with Graba in mode S and
                                    ' the client field list, unless ESTCAC is X. The ticket itself
                                    ' is then skipped.
                                    Rowdac = Ds.Tables(0).Rows(0)

                                    For Lin = 0 To Cab_Tick.nLines - 1
                                        codart = formato(Lin_Tick(Lin).Item_Code, "000000", 6)
                                        Campos = "CODART, DESART, TE1ART, GLOART, UPCART, MEDART, PROART"
                                        If Par("BALCO1ART") = "S" Then
                                            Ds_Art = Sel_Valores("", "SELECT " & Campos & " FROM ART WHERE CO1ART = @P1", Cadena(Lin_Tick(Lin).Item_Code))
                                        Else
                                            Ds_Art = Lee_Art_Epelsa(codart, Campos)
                                        End If
                                        If Ds_Art.Tables(0).Rows.Count > 0 AndAlso Mid(Cadena(Ds_Art.Tables(0).Rows(0)("TE1ART")), 1, 8) = "CLIENTE:" Then
                                            descliente = Valor(Replace(Cadena(Ds_Art.Tables(0).Rows(0)("TE1ART")), "CLIENTE:", ""))
                                            If Not Nada(descliente, True) Then
                                                If Not Existe_Cli(descliente) Then
                                                    Dr = Valores_Defecto_Fic(New_row("CLI"))
                                                    Dr("CODCLI") = descliente
                                                    Dr("NOMCLI") = Ds_Art.Tables(0).Rows(0)("DESART")
                                                    Dr("RZSCLI") = Ds_Art.Tables(0).Rows(0)("DESART")
                                                    Dr("CIFCLI") = "BALANZA"
                                                    Crea_Cli(Dr)
                                                End If
                                                If Existe_Cli(descliente) Then
                                                    Rowdac("CLICAC") = descliente
                                                    Rows = Get_Cli(Error_Datos, Rowdac("CLICAC"))
                                                    Rowdac("AGECAC") = Rows.Tables(0).Rows(0).Item("AGECLI")
                                                    Rowdac("DIECAC") = Rows.Tables(0).Rows(0).Item("DIXCLI")
                                                    Rowdac("FPACAC") = Rows.Tables(0).Rows(0).Item("FPACLI")
                                                    Rowdac("IVACAC") = Rows.Tables(0).Rows(0).Item("IVACLI")
                                                    Rowdac("CLIFACCAC") = Rows.Tables(0).Rows(0).Item("CLIFACCLI")
                                                    Rowdac("DCOCAC") = Rows.Tables(0).Rows(0).Item("DCOCLI")

                                                    If Rowdac("ESTCAC") <> "X" Then
                                                        Graba("CAC", Rowdac, "S", "", False, Nothing, "CLICAC,AGECAC,DIECAC,FPACAC,IVACAC,CLIFACCAC,DCOCAC")
                                                    End If
                                                End If
                                            End If
                                        End If
                                    Next
                                    Forms(Loc_IdPantalla).Panta.Msg2.Text = "Rechazando duplicado ..." & Rowdac("SRECAC")
                                    System.Windows.Forms.Application.DoEvents()
                                    Continue Do
                                End If

                                ' fecini and Fecha1 are widened only by tickets that pass the
                                ' duplicate check, ending as the earliest and latest dates among
                                ' newly imported tickets.
                                If Not IsDate(fecini) Then
                                    fecini = Rowdac("FECCAC")
                                End If
                                If CDate(Rowdac("FECCAC")) < CDate(fecini) Then
                                    fecini = Rowdac("FECCAC")
                                End If

                                If Not IsDate(Fecha1) Then
                                    Fecha1 = Rowdac("FECCAC")
                                End If
                                If CDate(Rowdac("FECCAC")) > CDate(Fecha1) Then
                                    Fecha1 = CDate(Rowdac("FECCAC"))
                                End If
                                ' Numbering starts at Numero_Ticket_Epelsa with the scale's BASBAL
                                ' and climbs past existing headers of the same document and type.
                                ' For example, start 500 with 500 and 501 taken gives 502. Vez
                                ' follows each try, as does the in-memory BASBAL when nonzero, and
                                ' COMP saves Vez back into BASBAL.
                                Rowdac("NUMCAC") = Numero_Ticket_Epelsa(rowser("BASBAL"), Cab_Tick)
                                Do While Existe_Cab(Rowdac("DOCCAC"), Rowdac("TIPCAC"), Rowdac("NUMCAC"), "E")
                                    Rowdac("NUMCAC") = Rowdac("NUMCAC") + 1
                                    Vez = Rowdac("NUMCAC")
                                    Forms(Loc_IdPantalla).Panta.Msg2.Text = "Buscando hueco..." & Rowdac("NUMCAC")
                                    If rowser("BASBAL") <> 0 Then
                                        rowser("BASBAL") = Rowdac("NUMCAC")
                                    End If
                                    System.Windows.Forms.Application.DoEvents()
                                Loop
                                If Comprueba <> "S" Then
                                    Forms(Loc_IdPantalla).Panta.Msg1.Text = "Balanza ..." & rowser("DESBAL")
                                End If
                                Forms(Loc_IdPantalla).Panta.Msg2.Text = "Creando ticket ..." & Rowdac("NUMCAC")
                                System.Windows.Forms.Application.DoEvents()

                                'Guardamos estos valores en unas auxiliares porque hay que volver al ticket
                                Doc = Rowdac("DOCCAC")
                                ' These copies outlive this ticket. The receipt, adjustment and
                                ' totals calls below use them, and a later MOV ticket uses Num to
                                ' close a CMO.
                                Tip = Rowdac("TIPCAC")
                                Num = Rowdac("NUMCAC")
                                Hora_Doc = Rowdac("HORCAC")
                                Caja = Rowdac("CAJCAC")

                                Rowdac("AVICAC") = Linea_Avi
                                ' Cabtra says whether the whole ticket counts as cancelled.
                                ' Together with each line's own cancel flag, it blanks line
                                ' amounts below.
                                Cabtra = Cancelado_Epelsa(Cab_Tick)
                                QuitarNulos(Rowdac, True, False, "")
                                ' The header is written before its lines, and Cont counts it as
                                ' one received ticket for the report, the e-mail and the erase
                                ' decision.
                                Graba("CAC", Rowdac, "A", "")
                                Cont = Cont + 1

                                For Lin = 0 To Cab_Tick.nLines - 1
                                    cancel = Lin_Tick(Lin).Cancelled
                                    Rowmed = New_row("DAC")
                                    Rowmed("DOCDAC") = Rowdac("DOCCAC")
                                    Rowmed("TIPDAC") = Rowdac("TIPCAC")
                                    Rowmed("CDCDAC") = Rowdac("NUMCAC")
                                    ' Line numbers are the scale's line number times 10, so 3
                                    ' gives 30. This leaves 31 free for the reversal line written
                                    ' further down.
                                    Rowmed("LINDAC") = Lin_Tick(Lin).Number * 10

                                    ' With BALCO1ART = "S", the scale code is looked up in CO1ART
                                    ' and the real CODART is taken from the match. Otherwise the
                                    ' code is padded to six digits (42 becomes 000042) and read
                                    ' through Lee_Art_Epelsa.
                                    If Par("BALCO1ART") = "S" Then
                                        descrip = Lin_Tick(Lin).Item_Code
                                        Campos = "CODART, DESART, TE1ART, GLOART, UPCART, MEDART, PROART"
                                        Ds_Art = Datos.Sel("SELECT " & Campos & " FROM ART WHERE CO1ART = '" & Replace(Cadena(descrip), "'", "''") & "'")
                                        If Not Error_Datos AndAlso Ds_Art.Tables(0).Rows.Count > 0 Then
                                            codart = Ds_Art.Tables(0).Rows(0)("CODART")
                                        End If
                                    Else
                                        codart = formato(Lin_Tick(Lin).Item_Code, "000000", 6)
                                        Campos = "CODART, DESART, TE1ART, GLOART, UPCART, MEDART, PROART"
                                        Ds_Art = Lee_Art_Epelsa(codart, Campos)
                                    End If

                                    'Si no existe el artículo lo creamos
                                    If (Ds_Art.Tables(0).Rows.Count = 0) Then
                                        ' For an unknown article, a new ART record is built from
                                        ' the scale data. This line is still booked to article "-"
                                        ' with a not-found description, and Ds_Art is reloaded
                                        ' with that row for the reads below.
                                        Rowart = New_row("ART")
                                        Rowart = Valores_Defecto_Fic(Rowart)
                                        If Par("BALCO1ART") = "S" Then
                                            Rowart("CODART") = formato(Lin_Tick(Lin).Item_Code, "000000", 6)
                                            Rowart("CO1ART") = Lin_Tick(Lin).Item_Code
                                        Else
                                            Rowart("CODART") = Lin_Tick(Lin).Item_Code
                                        End If
                                        ' The scale is asked about the item. Characters 20 to 44
                                        ' of its reply become the description, or a fixed text
                                        ' when the reply is empty.
                                        cli_error = EpelTest.Query_Item_GA(Lin_Tick(Lin).Item_Code, 0)
                                        If Not Nada(cli_error) Then
                                            Rowart("DESART") = Mid(cli_error, 20, 25)
                                        Else
                                            Rowart("DESART") = "CREADO AUTOMATICAMENTE"
                                        End If

                                        If Lin_Tick(Lin).Weighted = 1 Then
                                            Rowart("KOUART") = "K"
                                        Else
                                            Rowart("KOUART") = "U"
                                        End If

                                        ' Scale prices are integers with DECBAL decimals, so 1250
                                        ' with DECBAL 2 gives 12.50.
                                        Rowart("PV1ART") = Lin_Tick(Lin).Item_Price / (10 ^ rowser("DECBAL"))

                                        QuitarNulos(Rowart, True, False, "")
                                        Graba("ART", Rowart, "A", "")
                                        Informe("ARTÍCULO " & codart & " NO EXISTE")
                                        Rowmed("DESDAC") = "ARTÍCULO " & codart & " NO EXISTE"
                                        codart = "-"
                                        Ds_Art = Datos.Sel("SELECT " & Campos & " FROM ART WHERE CODART = '" & codart & "'")
                                    Else
                                        Rowmed("DESDAC") = Ds_Art.Tables(0).Rows(0)("DESART")
                                        ' A NO COBRADO article marks the ticket so no receipt is
                                        ' made at the end. A CLIENTE: article reassigns the
                                        ' header's client as in the duplicate case, here without
                                        ' the ESTCAC check.
                                        If Mid(Cadena(Ds_Art.Tables(0).Rows(0)("TE1ART")), 1, 10) = "NO COBRADO" Then
                                            cabecera_cliente = True
                                        End If
                                        If Mid(Cadena(Ds_Art.Tables(0).Rows(0)("TE1ART")), 1, 8) = "CLIENTE:" Then
                                            descliente = Valor(Replace(Cadena(Ds_Art.Tables(0).Rows(0)("TE1ART")), "CLIENTE:", ""))
                                            If Not Nada(descliente, True) Then
                                                If Not Existe_Cli(descliente) Then
                                                    Dr = Valores_Defecto_Fic(New_row("CLI"))
                                                    Dr("CODCLI") = descliente
                                                    Dr("NOMCLI") = Ds_Art.Tables(0).Rows(0)("DESART")
                                                    Dr("RZSCLI") = Ds_Art.Tables(0).Rows(0)("DESART")
                                                    Dr("CIFCLI") = "BALANZA"
                                                    Crea_Cli(Dr)
                                                End If
                                                If Existe_Cli(descliente) Then
                                                    Rowdac("CLICAC") = descliente
                                                    Rows = Get_Cli(Error_Datos, Rowdac("CLICAC"))
                                                    Rowdac("AGECAC") = Rows.Tables(0).Rows(0).Item("AGECLI")
                                                    Rowdac("DIECAC") = Rows.Tables(0).Rows(0).Item("DIXCLI")
                                                    Rowdac("FPACAC") = Rows.Tables(0).Rows(0).Item("FPACLI")
                                                    Rowdac("IVACAC") = Rows.Tables(0).Rows(0).Item("IVACLI")
                                                    Rowdac("CLIFACCAC") = Rows.Tables(0).Rows(0).Item("CLIFACCLI")
                                                    Rowdac("DCOCAC") = Rows.Tables(0).Rows(0).Item("DCOCLI")

                                                    Graba("CAC", Rowdac, "S", "", False, Nothing, "CLICAC,AGECAC,DIECAC,FPACAC,IVACAC,CLIFACCAC,DCOCAC")
                                                End If
                                            End If
                                        End If
                                    End If

                                    ' Ticket-level flags are set here. An article described
                                    ' exactly INVENTARIO, or one whose description contains
                                    ' ALBARAN with a nonzero PROART, sends the whole ticket
                                    ' through Albaran_Inventario or Albaran_Compra once all lines
                                    ' are written.
                                    If Cadena(Ds_Art.Tables(0).Rows(0)("DESART")) = "INVENTARIO" Then
                                        es_inventario = True
                                    End If

                                    If (InStr(Ds_Art.Tables(0).Rows(0)("DESART"), "ALBARAN") > 0) AndAlso Ds_Art.Tables(0).Rows(0)("PROART") <> 0 Then
                                        es_albaran_de_compra = True
                                    End If

                                    Rowmed("CODDAC") = Ds_Art.Tables(0).Rows(0)("CODART")
                                    ' Weights carry one more decimal than prices: 1234 with DECBAL
                                    ' 2 gives 1.234, with quantity 0. Unit lines keep Item_Pes as
                                    ' the quantity, with weight 0.
                                    Rowmed("PREDAC") = (Lin_Tick(Lin).Item_Price) / (10 ^ rowser("DECBAL"))
                                    If Lin_Tick(Lin).Weighted = 1 Then
                                        Rowmed("KOUDAC") = "K"
                                        Rowmed("PESDAC") = (Lin_Tick(Lin).Item_Pes) / (10 * (10 ^ rowser("DECBAL")))
                                        Rowmed("CANDAC") = 0
                                    Else
                                        Rowmed("KOUDAC") = "U"
                                        Rowmed("CANDAC") = (Lin_Tick(Lin).Item_Pes)
                                        Rowmed("PESDAC") = 0
                                    End If
                                    ' Negativas
                                    If Lin_Tick(Lin).Positive = False Then
                                        ' Negative lines flip the sign of both quantity and
                                        ' weight; one of the two is always 0 at this point.
                                        Rowmed("CANDAC") = -Rowmed("CANDAC")
                                        Rowmed("PESDAC") = -Rowmed("PESDAC")
                                    End If
                                    Rowmed("ALMDAC") = rowser("ALMBAL")

                                    ' With OBLDCODOCU = "S", CCODAC and FASDAC come from the line
                                    ' warehouse's CCOALM and FASALM. If either is empty, both are
                                    ' set to 00000.
                                    If Par("OBLDCODOCU") = "S" Then
                                        Ds_s = Datos.Sel("SELECT CCOALM, FASALM FROM ALM WHERE CODALM = " & Rowmed("ALMDAC"))
                                        If Ds_s.Tables(0).Rows.Count > 0 Then
                                            Rowmed("CCODAC") = Cadena(Ds_s.Tables(0).Rows(0)("CCOALM"))
                                            Rowmed("FASDAC") = Cadena(Ds_s.Tables(0).Rows(0)("FASALM"))
                                            If Nada(Rowmed("CCODAC")) Or Nada(Rowmed("FASDAC")) Then
                                                Rowmed("CCODAC") = "00000"
                                                Rowmed("FASDAC") = "00000"
                                            End If
                                        End If
                                    End If

                                    'Bovine Card
                                    If Lin_Tick(Lin).BovineCard <> 0 Then
                                        ' A nonzero BovineCard is looked up in FANI, and its
                                        ' CROFANI becomes the lot. An unknown card gives lot "0".
                                        Ds = Datos.Sel("SELECT CROFANI FROM FANI WHERE FICFANI = " & Lin_Tick(Lin).BovineCard)
                                        If Ds.Tables(0).Rows.Count = 0 Then
                                            Rowmed("LOTDAC") = "0"
                                        Else
                                            Rowmed("LOTDAC") = Ds.Tables(0).Rows(0)("CROFANI")
                                        End If
                                    End If
                                    ' The ARA record is read with the real article, before any
                                    ' cancellation blanking, for the UPC choice below.
                                    Rowara = Datos.Get_Ara(Error_Ara, Rowmed("CODDAC"), Rowmed("ALMDAC"), Rowmed("LOTDAC"), "UPCARA")

                                    ' A weighted line whose article has MEDART "U" also gets
                                    ' quantity 1.
                                    If Rowmed("KOUDAC") = "K" And Cadena(Ds_Art.Tables(0).Rows(0)("MEDART")) = "U" Then
                                        Rowmed("CANDAC") = 1
                                    End If
                                    ' With USAUPCARA = "S", UPCDAC comes from the ARA record and
                                    ' stays unset when Get_Ara reported an error. Otherwise it
                                    ' comes from the article.
                                    If Par("USAUPCARA") = "S" Then
                                        If Not Error_Ara Then
                                            Rowmed("UPCDAC") = Rowara.Tables(0).Rows(0).Item("UPCARA")
                                        End If
                                    Else
                                        Rowmed("UPCDAC") = Ds_Art.Tables(0).Rows(0).Item("UPCART")
                                    End If

                                    If HstgrPar <> 0 Then
                                        Rowmed("DT1DAC") = HstgrPar
                                    End If

                                    ' A cancelled ticket or line keeps its original code,
                                    ' quantity, weight and price in TEXDAC, separated by "|". The
                                    ' line is then booked as article "-" with zero amounts.
                                    If Cabtra = True Or cancel = True Then
                                        Rowmed("TEXDAC") = Cadena(Rowmed("CODDAC")) & "|" & Rowmed("CANDAC") & "|" & Rowmed("PESDAC") & "|" & Rowmed("PREDAC")
                                        Rowmed("CODDAC") = "-"
                                        Rowmed("CANDAC") = 0
                                        Rowmed("PESDAC") = 0
                                        Rowmed("PREDAC") = 0
                                    End If

                                    ' An ARA record for the final code, warehouse and lot is
                                    ' created if missing, so it exists before the line is written.
                                    If Not Datos.Existe_Ara(Rowmed("CODDAC"), Rowmed("ALMDAC"), Rowmed("LOTDAC")) Then
                                        Datos.Crea_Ara(Rowmed("CODDAC"), Rowmed("ALMDAC"), Rowmed("LOTDAC"))
                                    End If
                                    QuitarNulos(Rowmed, True, False, "")
                                    Rowmed("TOTDAC") = Total_Linea(Rowmed, "DAC", 2)
                                    ' With LOT = "S", an article with GLOART = "S" and no lot yet
                                    ' goes to Linea_Segun_Lotes_Disponibles with the ticket date
                                    ' instead of being written directly.
                                    If Par("LOT") = "S" And Rowmed("LOTDAC") = "" And Cadena(Ds_Art.Tables(0).Rows(0)("GLOART")) = "S" Then
                                        Linea_Segun_Lotes_Disponibles("DAC", Rowmed, Rowdac("FECCAC"))
                                    Else
                                        Graba("DAC", Rowmed, "A", "")
                                    End If

                                    ' This applies when the line's cancel flag is 1 and the
                                    ' article is neither NO COBRADO nor CLIENTE:. A second line
                                    ' one number higher is added, with the just-written quantity
                                    ' and weight sign-flipped and the total recomputed.
                                    If Not (Mid(Cadena(Ds_Art.Tables(0).Rows(0)("TE1ART")), 1, 10) = "NO COBRADO" Or Mid(Cadena(Ds_Art.Tables(0).Rows(0)("TE1ART")), 1, 8) = "CLIENTE:") AndAlso Lin_Tick(Lin).Cancelled = 1 Then
                                        Rowmed("LINDAC") = Rowmed("LINDAC") + 1
                                        Rowmed("CANDAC") = -Rowmed("CANDAC")
                                        Rowmed("PESDAC") = -Rowmed("PESDAC")
                                        Rowmed("TOTDAC") = Total_Linea(Rowmed, "DAC", 2)
                                        If Par("LOT") = "S" And Rowmed("LOTDAC") = "" And Cadena(Ds_Art.Tables(0).Rows(0)("GLOART")) = "S" Then
                                            Linea_Segun_Lotes_Disponibles("DAC", Rowmed, Rowdac("FECCAC"))
                                        Else
                                            Graba("DAC", Rowmed, "A", "")
                                        End If
                                    End If
                                Next

                                ' Runs only after every line exists, using the saved Doc, Tip and
                                ' Num.
                                If es_inventario Then
                                    Albaran_Inventario(Doc, Tip, Num)
                                End If

                                If es_albaran_de_compra = True Then
                                    Albaran_Compra(Doc, Tip, Num)
                                End If

                                ' Totals are recomputed from the lines first, so TOTCAC can be
                                ' compared with the scale's own total P1.
                                Actualiza_Totales_Doc("E", Doc, Tip, Num)

                                'Comprobar descuadre
                                Ds = Datos.Sel("SELECT TOTCAC, IVACAC FROM CAC WHERE DOCCAC = '" & Doc & "' AND TIPCAC = '" & Tip & "' AND NUMCAC = " & Num)

                                If Ds.Tables(0).Rows.Count > 0 Then
                                    If Cab_Tick.Cancelled <> 1 And Ds.Tables(0).Rows(0)("TOTCAC") <> P1 Then
                                        If Ds.Tables(0).Rows(0)("IVACAC") = "I" Then
                                            'Graba linea de ajuste
                                            Rowmed = New_row("DAC")
                                            Rowmed("DOCDAC") = Doc
                                            Rowmed("TIPDAC") = Tip
                                            Rowmed("CDCDAC") = Num

                                            Rowmed("LINDAC") = Valor(Datos.Sel("SELECT 10+ISNULL(MAX(LINDAC),0) FROM DAC WHERE DOCDAC = '" & Doc & "' AND TIPDAC = '" & Tip & "' AND CDCDAC = " & Num).Tables(0).Rows(0).Item(0))
                                            Rowmed("CODDAC") = "-"
                                            Rowmed("DESDAC") = "CUADRE TICKET"

                                            Rowmed("CANDAC") = 1
                                            Rowmed("PREDAC") = P1 - Ds.Tables(0).Rows(0)("TOTCAC")

                                            Rowmed("KOUDAC") = "U"
                                            Rowmed("ALMDAC") = rowser("ALMBAL")

                                            If Par("OBLDCODOCU") = "S" Then
                                                Ds_s = Datos.Sel("SELECT CCOALM, FASALM FROM ALM WHERE CODALM = " & Rowmed("ALMDAC"))
                                                If Ds_s.Tables(0).Rows.Count > 0 Then
                                                    Rowmed("CCODAC") = Cadena(Ds_s.Tables(0).Rows(0)("CCOALM"))
                                                    Rowmed("FASDAC") = Cadena(Ds_s.Tables(0).Rows(0)("FASALM"))
                                                    If Nada(Rowmed("CCODAC")) Or Nada(Rowmed("FASDAC")) Then
                                                        Rowmed("CCODAC") = "00000"
                                                        Rowmed("FASDAC") = "00000"
                                                    End If
                                                End If
                                            End If

                                            QuitarNulos(Rowmed, True, False, "")
                                            Rowmed("TOTDAC") = Total_Linea(Rowmed, "DAC", 2)
                                            Graba("DAC", Rowmed, "A", "")

                                            Actualiza_Totales_Doc("E", Doc, Tip, Num)
                                        End If
                                    End If
                                End If
                                'Para facturación automática
                                If Rowdac("FPACAC") = 11 Then
                                    ' The receipt applies only to payment method 11, read after
                                    ' any CLIENTE: reassignment, and only when no COB row exists
                                    ' yet. The CAR receivable supplies client, date, amount, agent
                                    ' and due date. No receipt is made when that row is missing or
                                    ' the ticket held a NO COBRADO article.
                                    Ds = Datos.Sel("SELECT CDCCOB FROM COB WHERE DOCCOB = '" & Doc & "' AND TIPCOB = '" & Tip & "' AND CDCCOB = " & Num)

                                    If Ds.Tables(0).Rows.Count = 0 Then
                                        ds_apu = Datos.Sel("SELECT FECCAR,CLICAR,IMPCAR,AGECAR,JUSCAR,FEVCAR FROM CAR WHERE DOCCAR = '" & Doc & "' AND TIPCAR = '" & Tip & "' AND CDCCAR = " & Num)
                                        If Cab_Tick.tipoPago = "2" Then '2 Tarjeta de crédito.
                                            FORMA_COBRO = "1"
                                        Else
                                            ' Any tipoPago other than 2 gives form C. A non-empty
                                            ' BCOCAJM on the ticket's cash register then overrides
                                            ' either choice.
                                            FORMA_COBRO = "C"
                                        End If
                                        ds_s = Datos.Sel("SELECT BCOCAJM FROM CAJM WHERE CODCAJM = " & Caja)
                                        If ds_s.Tables(0).Rows.Count > 0 Then
                                            If Not Nada(ds_s.Tables(0).Rows(0)("BCOCAJM")) Then
                                                FORMA_COBRO = ds_s.Tables(0).Rows(0)("BCOCAJM")
                                            End If
                                        End If

                                        If ds_apu.Tables(0).Rows.Count > 0 And Not cabecera_cliente Then
                                            Nuevo_Cob_Pag("COB", Doc, Tip, Num, "1", ds_apu.Tables(0).Rows(0).Item("CLICAR"), ds_apu.Tables(0).Rows(0).Item("FECCAR"), ds_apu.Tables(0).Rows(0).Item("IMPCAR"), FORMA_COBRO, ds_apu.Tables(0).Rows(0).Item("AGECAR"), Cadena(ds_apu.Tables(0).Rows(0).Item("JUSCAR")), "", 0, Cadena(ds_apu.Tables(0).Rows(0).Item("FEVCAR")), "1", "", NumeroPeri, REFPERI, DESPERI, 0, 0, 0, Caja, Hora_Doc)
                                        End If
                                    End If
                                End If
                            End If

                            ' Movement route, taken when OPEBAL gave MOV for this employee or
                            ' client. It writes a CMO movement header, a TIC header set to X that
                            ' holds its place in the ticket series, and one DMO line per item.
                            If Tipo_Operador = "MOV" Then
                                If Num <> "" Then
                                    ' Num still holds the last document number written in this
                                    ' run. The CMO matching the current Doc, Tip and Num is set to
                                    ' X before a new one starts.
                                    Datos.Sql("UPDATE CMO SET ESTCMO = 'X' WHERE DOCCMO = '" & Doc & "' AND TIPCMO = '" & Tip & "' AND NUMCMO = " & Num)
                                End If
                                Rowdac = New_row("CMO")
                                DocMov = "MOV"
                                Dim TipMov As String = "0"
                                NumMov = Numero_Ticket_Epelsa(rowser("BASBAL"), Cab_Tick)
                                Rowdac("DOCCMO") = "MOV"
                                Rowdac("TIPCMO") = "0"
                                ' The CMO number comes from Contador_Acu. The scale's own ticket
                                ' number goes to NRECMO and seeds the number of the companion TIC
                                ' header.
                                Rowdac("NUMCMO") = Contador_Acu(Error_Datos, "", "G", 5, "", "", "", "", "", "", "")
                                Rowdac("EMPCMO") = Empleado
                                Rowdac("FECCMO") = Fecha_Epelsa(Cab_Tick)
                                Rowdac("CLICMO") = descliente
                                Rowdac("HORCMO") = Hora_Epelsa(Cab_Tick)
                                Rowdac("ESTCMO") = "P"
                                Rowdac("NRECMO") = NumMov
                                Rowdac("OBSCMO") = "MOV.ALM. " & numera(3) & " --> " & numera(4)
                                QuitarNulos(Rowdac, True, False, "")
                                Graba("CMO", Rowdac, "A", "")
                                ' Doc, Tip and Num now point at the new movement, so the UPDATE
                                ' after this branch sets this same CMO to X.
                                Doc = DocMov
                                Tip = TipMov
                                Num = Rowdac("NUMCMO")

                                rowTot = New_row("CAC")
                                rowTot("DOCCAC") = "TIC"
                                rowTot("TIPCAC") = "0"
                                rowTot("NUMCAC") = NumMov
                                ' As on the sales route, the TIC header climbs from the scale
                                ' number past existing headers. The client default, client
                                ' creation and IVA mode follow the same rules as for sales
                                ' tickets.
                                Do While Existe_Cab(rowTot("DOCCAC"), rowTot("TIPCAC"), rowTot("NUMCAC"), "E")
                                    rowTot("NUMCAC") = rowTot("NUMCAC") + 1
                                    Vez = rowTot("NUMCAC")
                                Loop
                                rowTot("ESTCAC") = "P"
                                rowTot("EMPCAC") = Empleado_Epelsa(Cab_Tick, rowser("CAJBAL"))
                                rowTot("CLICAC") = Cliente_Epelsa(Cab_Tick)
                                If rowTot("CLICAC") = 0 Then
                                    rowTot("CLICAC") = 9998
                                End If
                                Rows = Get_Cli(Error_Datos, rowTot("CLICAC"))
                                If Error_Datos Then
                                    Dr = Valores_Defecto_Fic(New_row("CLI"))
                                    Dr("CODCLI") = rowTot("CLICAC")
                                    Dr("NOMCLI") = "CLIENTE DE BALANZA"
                                    Dr("CIFCLI") = "....."
                                    Dr("IVACLI") = "I"
                                    Dr("FPACLI") = 11
                                    Crea_Cli(Dr)
                                    Rows = Get_Cli(Error_Datos, rowTot("CLICAC"))
                                End If
                                If Par("IVAPREC") = "I" Then
                                    rowTot("IVACAC") = "I"
                                Else
                                    rowTot("IVACAC") = Rows.Tables(0).Rows(0).Item("IVACLI")
                                End If
                                rowTot("REQCAC") = Rows.Tables(0).Rows(0).Item("REQCLI")
                                rowTot("AGECAC") = Rows.Tables(0).Rows(0).Item("AGECLI")
                                rowTot("DIECAC") = Rows.Tables(0).Rows(0).Item("DIXCLI")
                                rowTot("FPACAC") = Rows.Tables(0).Rows(0).Item("FPACLI")
                                rowTot("CLIFACCAC") = Rows.Tables(0).Rows(0).Item("CLIFACCLI")
                                rowTot("DCOCAC") = Rows.Tables(0).Rows(0).Item("DCOCLI")
                                rowTot("FECCAC") = Fecha_Epelsa(Cab_Tick)
                                rowTot("HORCAC") = Hora_Epelsa(Cab_Tick)
                                rowTot("NRECAC") = Cadena("BAL" & Mostrador_Balanza_Epelsa(Cab_Tick))
                                ' SERCAC is again the fifth character of NRECAC. CAJCAC is set
                                ' only from a nonzero CAJBAL.
                                rowTot("SERCAC") = Mid(rowTot("NRECAC"), 5, 1)
                                If rowser("CAJBAL") <> 0 Then
                                    rowTot("CAJCAC") = rowser("CAJBAL")
                                End If
                                rowTot("SRECAC") = "MOV.ALM."
                                QuitarNulos(rowTot, True, False, "")
                                Graba("CAC", rowTot, "A", "")
                                Cont = Cont + 1

                                ' A single descriptive "-" line in warehouse WAL names origin and
                                ' destination. The header is set to X right after it is written.
                                RowDacMov = New_row("DAC")
                                RowDacMov("DOCDAC") = rowTot("DOCCAC")
                                RowDacMov("TIPDAC") = rowTot("TIPCAC")
                                RowDacMov("CDCDAC") = rowTot("NUMCAC")
                                RowDacMov("LINDAC") = 10
                                RowDacMov("CODDAC") = "-"
                                RowDacMov("DESDAC") = "F.SIMP DE MOVIMIENTO DE ALMACEN " & numera(3) & " ---> " & numera(4)
                                RowDacMov("ALMDAC") = Par("WAL")
                                If Not Datos.Existe_Ara(RowDacMov("CODDAC"), RowDacMov("ALMDAC"), RowDacMov("LOTDAC")) Then
                                    Datos.Crea_Ara(RowDacMov("CODDAC"), RowDacMov("ALMDAC"), RowDacMov("LOTDAC"))
                                End If
                                QuitarNulos(RowDacMov, True, False, "")
                                Graba("DAC", RowDacMov, "A", "")
                                Datos.Sql("UPDATE CAC SET ESTCAC = 'X' WHERE DOCCAC = '" & rowTot("DOCCAC") & "' AND TIPCAC = '" & rowTot("TIPCAC") & "' AND NUMCAC = " & rowTot("NUMCAC"))

                                For Lin = 0 To Cab_Tick.nLines - 1
                                    Rowmed = New_row("DMO")
                                    Rowmed("DOCDMO") = Rowdac("DOCCMO")
                                    Rowmed("TIPDMO") = Rowdac("TIPCMO")
                                    Rowmed("NUMDMO") = Rowdac("NUMCMO")
                                    ' Movement lines use the same numbering, article lookup and
                                    ' unit conversion as sales lines. They do not read PROART or
                                    ' create missing articles, and they take origin and
                                    ' destination from fields 3 and 4 of the OPEBAL entry.
                                    Rowmed("LINDMO") = Lin_Tick(Lin).Number * 10
                                    If Par("BALCO1ART") = "S" Then
                                        descrip = Lin_Tick(Lin).Item_Code
                                        Campos = "CODART, DESART, TE1ART, GLOART, UPCART, MEDART"
                                        Ds_Art = Datos.Sel("SELECT " & Campos & " FROM ART WHERE CO1ART = '" & Replace(Cadena(descrip), "'", "''") & "'")
                                        If Not Error_Datos AndAlso Ds_Art.Tables(0).Rows.Count > 0 Then
                                            codart = Ds_Art.Tables(0).Rows(0)("CODART")
                                        End If
                                    Else
                                        codart = formato(Lin_Tick(Lin).Item_Code, "000000", 6)
                                        Campos = "CODART, DESART, TE1ART, GLOART, UPCART, MEDART"
                                        Ds_Art = Lee_Art_Epelsa(codart, Campos)
                                    End If
                                    If Ds_Art.Tables(0).Rows.Count = 0 Then
                                        Informe("ARTÍCULO " & codart & " NO EXISTE")
                                        Rowmed("DESDMO") = "ARTÍCULO " & codart & " NO EXISTE"
                                        codart = "-"
                                        Ds_Art = Datos.Sel("SELECT " & Campos & " FROM ART WHERE CODART = '" & codart & "'")
                                    Else
                                        Rowmed("DESDMO") = Ds_Art.Tables(0).Rows(0)("DESART")
                                    End If
                                    Rowmed("CODDMO") = Ds_Art.Tables(0).Rows(0)("CODART")
                                    Rowmed("AORDMO") = numera(3)
                                    Rowmed("ADEDMO") = numera(4)
                                    Rowmed("ESTDMO") = "X"
                                    Rowmed("UPCDMO") = Ds_Art.Tables(0).Rows(0)("UPCART")
                                    If Lin_Tick(Lin).Weighted = 1 Then
                                        Rowmed("KOUDMO") = "K"
                                        Rowmed("PESDMO") = Lin_Tick(Lin).Item_Pes / (10 * (10 ^ rowser("DECBAL")))
                                    Else
                                        Rowmed("KOUDMO") = "U"
                                        Rowmed("CANDMO") = Lin_Tick(Lin).Item_Pes
                                    End If
                                    If Lin_Tick(Lin).Positive = 0 Then
                                        Rowmed("CANDMO") = -Rowmed("CANDMO")
                                        Rowmed("PESDMO") = -Rowmed("PESDMO")
                                    End If
                                    Rowmed("TOTDMO") = Total_Linea(Rowmed, "DMO", 2)
                                    Rowmed("HORDMO") = rowTot("HORCAC")
                                    QuitarNulos(Rowmed, True, False, "")
                                    ' Lots are handled as on sales lines, but dated with the
                                    ' movement date FECCMO.
                                    If Par("LOT") = "S" And Rowmed("LOTDMO") = "" And Ds_Art.Tables(0).Rows(0)("GLOART") = "S" Then
                                        Linea_Segun_Lotes_Disponibles("DMO", Rowmed, Rowdac("FECCMO"))
                                    Else
                                        Graba("DMO", Rowmed, "A", "")
                                    End If
                                Next
                            End If

                            ' For a movement ticket, Doc, Tip and Num now name the CMO just
                            ' written, which is set to X here.
                            If Tipo_Operador = "MOV" And Num <> "" Then
                                Datos.Sql("UPDATE CMO SET ESTCMO = 'X' WHERE DOCCMO = '" & Doc & "' AND TIPCMO = '" & Tip & "' AND NUMCMO = " & Num)
                            End If
                            ' Leaves the loop as soon as the ticket just handled was the last one
                            ' in the file.
                            If EOF(1) Then Exit Do
                        Loop

                        ' After the file, Vuelve_sol either opens the next check-mode file or,
                        ' through Continue For, moves to the next series.
                        FileClose(1)
                        GoTo Vuelve_sol
                    Next NSerie
                End If
' Reached after all series, after a Get_Status failure, after a return of 1000 or more, or for a
' skipped development scale. The e-mail is sent only when the EMAIL parameter is not empty, with
' the EMAEMAIL and EMASMTP settings.
COMP:
                If Par("EMAIL") <> "" Then
                    Enviar_Email(Par("EMAEMAIL"), "Balanza " & rowser("DESBAL") & "  Recibidos " & Cont & " tickets",
                        Glo_Empresa & "#NL#Balanza " & rowser("DESBAL") & "  Recibidos " & Cont & " tickets", Par("EMAEMAIL"), Par("EMASMTP"), "", "N", Par("EMAEMAIL"), "")
                End If

                cli_error = cli_error & "Recibidos " & Cont & " tickets / operaciones" & vbCrLf

                Informe("Recibidos " & Cont & " tickets / operaciones")
                Informe("")
                ' The BAL row records this run's date, time and status text. BASBAL takes Vez when
                ' both are nonzero, so the next run hands that number to Numero_Ticket_Epelsa.
                rowser("FURBAL") = Dato_Especial("!HOY")
                rowser("HURBAL") = Hora()
                rowser("DURBAL") = cli_error
                If rowser("BASBAL") <> 0 Then If Vez <> 0 Then rowser("BASBAL") = Vez
                Graba("BAL", rowser, "S")

                ' Check mode never erases totals and never offers a retry.
                If Comprueba = "S" Then GoTo Siguiente

                ' Scale totals are erased only after an error-free download that wrote at least
                ' one header. The argument is 1 when NUMTICBAL is "S" and 0 otherwise.
                If Not Hubo_Errores_Comunicación Then
                    If Borra_Totales = "S" And Cont <> 0 Then
                        If rowser("NUMTICBAL") = "S" Then
                            EpelTest.Erase_Totals(1)
                        Else
                            EpelTest.Erase_Totals(0)
                        End If
                    End If
                Else
                    ' Interactive runs offer a retry, which restarts at Empezar with every scale.
                    ' Declining ends the run at Fin_Recogida. Runs under Ejecutando_Tarea just go
                    ' on to the next scale.
                    If Not Ejecutando_Tarea Then
                        If vbYes = MsgBox("Hubo errores en la comunicación." & vbCrLf & "¿Desea reintentar ahora?", MsgBoxStyle.Critical + vbYesNo) Then
                            GoTo Empezar
                        Else
                            MsgBox("Es posible que no se haya recogido todos los tickets")
                            GoTo Fin_Recogida
                        End If
                    End If
                End If
                Informe(vbCrLf)

Siguiente:
                ' The check-mode jump lands here, skipping the erase and retry steps, before the
                ' next scale.
                FileClose(1)
            Next rowser
        End If

Fin_Recogida:
        Dim SqlPrivado1 As String

        ' Runs once after all scales, at database level. Headers from the last 10 days not set to
        ' X take the client code that follows CLIENTE: in the TE1ART of any of their articles,
        ' when that code is numeric, nonzero and different from the current one.
        SqlPrivado1 = "UPDATE CAC SET CLICAC = REPLACE(TE1ART,'CLIENTE:','') FROM CAC INNER JOIN DAC ON " &
            "DOCCAC = DOCDAC AND TIPCAC = TIPDAC AND NUMCAC = CDCDAC INNER JOIN ART ON CODDAC = CODART " &
            "INNER JOIN (SELECT DOCCAC AS DOC, TIPCAC AS TIP, NUMCAC AS NUM FROM CAC INNER JOIN DAC ON " &
            "DOCCAC = DOCDAC AND TIPCAC = TIPDAC AND NUMCAC = CDCDAC INNER JOIN ART ON CODDAC = CODART " &
            "WHERE ISNUMERIC(REPLACE(TE1ART,'CLIENTE:','')) = 1 ) X ON DOCCAC = DOC AND TIPCAC = TIP AND NUMCAC = NUM " &
            "WHERE ESTCAC <> 'X' AND TE1ART LIKE 'CLIENTE:%' AND CLICAC <> REPLACE(TE1ART,'CLIENTE:','') " &
            "AND CAST(REPLACE(TE1ART,'CLIENTE:','') AS INTEGER) <> 0 AND DATEDIFF(DAY,FECCAC,GETDATE()) <= 10"
        Datos.Sql(SqlPrivado1)

        Forms(Loc_IdPantalla).Panta.Msg1.Text = "Generando partes fabricación....Espere"
        Forms(Loc_IdPantalla).Panta.Msg2.Text = "Generando partes fabricación....Espere"
        System.Windows.Forms.Application.DoEvents()
        System.Windows.Forms.Cursor.Current = Windows.Forms.Cursors.Arrow

        ' Genera_Cfa_Ces runs only when at least one new sales ticket set both dates, covering the
        ' earliest to the latest imported ticket date.
        If fecini <> "" And Fecha1 <> "" Then
            Genera_Cfa_Ces(formato(fecini, "dd/mm/yyyy"), formato(Fecha1, "dd/mm/yyyy"), Loc_IdPantalla)
        End If

        'Obtenemos el empleado dúmmi y las diferentes cajas.
        Crea_Empleados_Cajas()
        System.Windows.Forms.Cursor.Current = Windows.Forms.Cursors.Arrow
        If Not Ejecutando_Tarea Then
            ' Interactive runs open INFORME.TXT from WsofysPath in Notepad at the end.
            Shell("NOTEPAD " & WsofysPath & "\INFORME.TXT", 3)
        End If

        Forms(Loc_IdPantalla).Panta.Msg1.Text = "Proceso finalizado"
        Forms(Loc_IdPantalla).Panta.Msg2.Text = "Proceso finalizado"
        System.Windows.Forms.Application.DoEvents()
        System.Windows.Forms.Cursor.Current = Windows.Forms.Cursors.Arrow

    End Sub

End Class
