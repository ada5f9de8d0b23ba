' Builds one fixed-width text file of article records for the active scales whose description or
' DNS field contains DIBAL. Each model letter selects its own line layout, and one line is written
' per article per scale. The send routine reads the scales from BAL and the eligible articles from
' ART once. It then loops over scales on the outside and articles on the inside, pricing each
' article either from a price column or through the client tariff logic. Progress goes to status
' labels on the form chosen by IdPantalla and to a report that is opened in Notepad at the end.
Imports Microsoft.PointOfService


Partial Module Dibal
    Dim PosExplorer As PosExplorer

    'DEVICES
    Dim BalPcInfo As DeviceInfo
    Dim BalPrinterInfo As DeviceInfo
    Dim BalTicketInfo As DeviceInfo
    Dim BalPrinterSecondInfo As DeviceInfo
    Dim BalCashDrawerInfo As DeviceInfo

    'DEVICES ID PANTALLA EN PANTALLA BALANZAS
    Dim Loc_IdPantalla As Short
    Dim PosDevice As PosCommon


    Dim DibalPc As Scale
    Dim DibalPrinter As PosPrinter
    Dim DibalTicket As PosPrinter
    Dim DibalPrinterSecond As PosPrinter
    Dim DibalCashDrawer As CashDrawer

    Dim ScaleActive As Boolean = False
    Dim PrinterActive As Boolean = False
    Dim PrinterSecondActive As Boolean = False
    Dim CashDrawerActive As Boolean = False

    Dim TicketActive As Boolean = False


    ''' <summary>
    ''' EstArt goes through Condicion_Pipes to restrict the articles by ESTART, BorraEstados set to
    ''' "S" clears ESTART on the selected articles after sending, and IdPantalla picks the form
    ''' whose labels show progress.
    ''' </summary>
    Public Sub Dibal_Enviar_Datos_OLD(EstArt As String, BorraEstados As String, IdPantalla As Short)
        Dim Sql As String
        Dim Where As String
        Dim OrderBy As String
        Dim Left As Boolean

        Sql = "SELECT * FROM BAL WHERE ACTBAL = 'S' AND (DESBAL LIKE '%DIBAL%' OR DNSBAL LIKE '%DIBAL%')"
        Where = ""
        OrderBy = ""
        Left = False

        Dim RdoEntidades As DataSet

        Dim BalPrecio, BalPrecioIva, BalPrecioTarifa, BalPrecioOferta, BalRecargoEquivalencia As Double
        Dim Ofertado As Boolean
        Dim Dto As Double

        Dim gr As String
        Dim Linea As String
        Dim RdoArticulos As DataSet
        Dim la As DataRow
        Dim CondEst As String

        RdoEntidades = Datos.Sel(Sql, Where, OrderBy, Left)

        '03-10-03
        If RdoEntidades.Tables(0).Rows.Count = 0 Then
            MsgBox("No hay balanzas definidas o están desactivadas")
            Exit Sub
        End If

        Forms(IdPantalla).Panta.Msg1.Text = "Buscando balanzas..."
        Forms(IdPantalla).Panta.Msg2.Text = "Enviando datos..."
        ' DoEvents lets the labels repaint before the long queries and loops run.
        Application.DoEvents()
        Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

        ' A non-empty EstArt becomes an extra condition appended to the article query; an empty
        ' one leaves every status in.
        If Not Nada(EstArt, False) Then
            CondEst = Comun_Publico.Construct(Comun_Publico.Condicion_Pipes(EstArt), "ESTART", "A")
        Else
            CondEst = ""
        End If

        ' Codes are limited to numeric values of at most four characters, so the six-character
        ' padding below never gets a negative length.
        Sql = "SELECT * FROM ART WHERE LEN(CODART) <= 4 AND ISNUMERIC(CODART) = 1 AND CODART NOT IN ('-') AND BLQART <> 'S' " & CondEst & _
              " ORDER BY DESART"

        Where = ""
        OrderBy = ""
        Left = False

        RdoArticulos = Datos.Sel(Sql, Where, OrderBy, Left)

        Comun_Publico.Informe("ENVÍO DE DATOS A BALANZAS", True, True)

        ' Every scale receives the whole article list, so the file ends up with scales times
        ' articles lines.
        For Each l As DataRow In RdoEntidades.Tables(0).Rows
            Version7.QuitarNulos(l)

            Forms(IdPantalla).Panta.Msg1.Text = "Balanza " & l.Item("DESBAL")
            Application.DoEvents()
            Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

            gr = ""

            Comun_Publico.Informe("*** BALANZA: " & l.Item("DESBAL") & " ***", , True)

            Try
                ' Output truncates TX.TXT once; every scale's records follow in the same file.
                If RdoEntidades.Tables(0).Rows.IndexOf(l) = 0 Then FileOpen(1, Comun_Publico.Par("DIBALDIR") & "\TX.TXT", OpenMode.Output)
            Catch ex As Exception
                For i = 1 To 10000
                    For j = 1 To 10000
                        For k = 1 To 10
                        Next k
                    Next j
                Next i
                ' When the file can't be opened, a message is shown and the routine ends with no
                ' records written.
                MsgBox("No se puede abrir " & Comun_Publico.Par("DIBALDIR") & "\TX.TXT: " & ex.Message)
                Cursor.Current = Cursors.Arrow
                Exit Sub
            End Try
            ' Cont counts the articles written for the current scale and restarts at zero for each
            ' scale.
            Dim Cont As Integer = 0

            For Each la In RdoArticulos.Tables(0).Rows
                Version7.QuitarNulos(la)

                ' Without a client on the scale, PVPBAL picks the price column; for example,
                ' PVPBAL "3" reads PV3ART.
                If Nada(l.Item("CLIBAL"), True) Then
                    BalPrecio = la.Item("PV" & l.Item("PVPBAL") & "ART")
                Else
                    Dim RecoEnti As Boolean
                    ' With a client, Get_Cli loads it. When RecoEnti comes back False,
                    ' Version7.Precios gets the client's tariff fields plus the article's six
                    ' prices, VAT, units, discount and offer dates along with BalPrecio. Otherwise
                    ' the scale's price column is used as above.
                    Dim RdoCliente = Datos.Get_Cli(RecoEnti, l.Item("CLIBAL"), "*")
                    If Not RecoEnti Then
                        Version7.Precios("E",
                                         la.Item("CODART"), BalRecargoEquivalencia, RdoCliente.Tables(0).Rows(0).Item("CODCLI"), Date.Today, "", _
                                         "ALB", 0, la.Item("PROART"), la.Item("FAMART"), la.Item("PV1ART"), la.Item("PV2ART"), la.Item("PV3ART"), la.Item("PV4ART"), la.Item("PV5ART"), la.Item("PV6ART"), la.Item("IVAART"), la.Item("UNCART"), la.Item("DT1ART"), _
                                         RdoCliente.Tables(0).Rows(0).Item("TARCLI"), RdoCliente.Tables(0).Rows(0).Item("TTACLI"), _
                                         BalPrecio, BalPrecioIva, BalPrecioTarifa, BalPrecioOferta, Dto, Ofertado, "", _
                                         Comun_Publico.Cadena(la.Item("IOFART")), Comun_Publico.Cadena(la.Item("FOFART")), "1", -1)
                    Else
                        BalPrecio = la.Item("PV" & l.Item("PVPBAL") & "ART")
                    End If
                End If

                ' Only the first character of MODBAL chooses the record layout.
                Select Case Mid$(CStr(l.Item("MODBAL")), 1, 1)
                    Case "K"
                        'DKCMDCOD DKCMDDES6 DKCMDPRA DKCMDFILLER(7) DKCMDSUM A2 DKCMDREDONDEO DKCMDATR DKCMDDUM(5) A1
                        'DKCMDDUM2(3) DKCMDUNI1 DKCMDUNI2 DKCMDUNI3 DKCMDUNI4 DKCMDDES1 DKCMDMOV1 DKCMDDES2 DKCMDMOV2
                        'DKCMDDES3 DKCMDMOV3 A1 A2 A3 A4 A5 A6 A7 A8 A9
                        'DKCMDTIPODES2 DKCMDTIPODES3 DKCMDFLAGS A1 A2 A3 A4 A5 A6 A7 A8 DKCMDTIPODES1
                        'DKCMDDUM3(3) DKCMDHORA DKCMDFECHA A100 DKCMDTIPO1 DKCMDTIPO2 DKCMDTIPO3 DKCMDMODO A1 A2
                        'DKCMDMENSAJE(16) DKCMDDIGITOCTRL USREXTSECCION DKCMDCONFIG DKCMDDUM4 DKCMDRETARDO A1 A2 DKCMDDUMA(4) DKCMDDUMB(4) DKCMDTIPO4 DKCMDTIPO5 DKCMDTIPO6 DKCMDAVERIA A1 A2 DKCMDTIPO7 DKCMDLOTE A4

                        'PLUNUM SECCION SECCIONHIJO PLUPLU DBLDBL VALSTR
                        Dim Codart As String = Replace(Space(6 - Len(Comun_Publico.Cadena(la.Item("CODART")))) & Comun_Publico.Cadena(la.Item("CODART")), " ", "0")
                        ' Codart left-pads the code to six digits, so "57" becomes four spaces
                        ' plus "57", then "000057". The section is three blank spaces.
                        Dim Secc As String = Space(3)
                        Dim U1 As String
                        ' KOUART "U" sets U1 to "1"; any other value gives "0".
                        If la.Item("KOUART") = "U" Then U1 = "1" Else U1 = "0"

                        Dim Codigo_Interno_Config As String = "00"
                        ' The K line joins a fixed prefix, the code, the section and the
                        ' description fitted to 48 characters by formato. Then come the price
                        ' through Formato_Cobol with 4 and 2 and constant zero fillers around U1
                        ' and the configuration code "00".
                        Linea = "00X" & "100" & "M" & Codart & Secc & formato(la.Item("DESART"), "", 48) & Formato_Cobol(BalPrecio, 4, 2) _
                             & "000000000000" & U1 & "00000000000000000000000000000" & Codigo_Interno_Config & "0000000000000000"
                        PrintLine(1, Linea)
                    Case "L"
                        'DKCMDCOD DKCMDDES6 DKCMDPRA DKCMDFILLER(7) DKCMDOPCIONES DKCMDANO DKCMDPESO DKCMDSECCION
                        'DKCMDSECCIONHIJO DKCMDPLU DKCMDDESC12 DKCMDPRECIO DKCMDDUM2(18) DKCMDFECHA(2) DKCMDCODOF(2)
                        'DKCMDPRECIOOF(6) DKCMDRES7(11)
                        'codart    desct12         precio              
                        Dim Codart As String = Replace(Space(6 - Len(Comun_Publico.Cadena(la.Item("CODART")))) & Comun_Publico.Cadena(la.Item("CODART")), " ", "0")
                        Dim SECC As String = Space(3)
                        ' The L line takes 72 description characters and formats the price with 6
                        ' and 2, followed by zero filler.
                        Linea = "00L200A" & Codart & SECC & formato(la.Item("DESART"), "", 72) & Formato_Cobol(BalPrecio, 6, 2) _
                             & "0000000000000000000000000000000000"
                        PrintLine(1, Linea)
                    Case Else
                        ' Any other model shows a warning, closes the file and exits. Later
                        ' articles and scales are then not written, statuses are not cleared and
                        ' the report is not opened.
                        MsgBox("AVISO IMPORTANTE. Balanza " & l.Item("CODBAL") & " Modelo " & l.Item("MODBAL") & " no contemplado")
                        FileClose(1)
                        Exit Sub
                End Select

                Cont = Cont + 1
                Forms(IdPantalla).Panta.Msg2.Text = "Enviando artículo " & la.Item("DESART")
                Application.DoEvents()
                Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

            Next

            gr = gr & "Enviados " & Cont & " artículos" & vbCrLf
            ' The per-scale count goes into the report, followed by a blank line to separate
            ' scales.
            Comun_Publico.Informe("Enviados " & Cont & " artículos", , True)

            Comun_Publico.Informe(vbCrLf, , True)

        Next

        ' A single close after all scales matches the single open made on the first scale.
        FileClose(1)

        If BorraEstados = "S" Then
            For Each la In RdoArticulos.Tables(0).Rows
                ' Statuses are cleared once per selected article, not per scale. Quotes in the
                ' code are doubled to keep the SQL literal intact.
                Dim Sql2 As String = "UPDATE ART SET ESTART = '' WHERE CODART = '" & Replace(la.Item("CODART") & "", "'", "''") & "'"
                Dim Where2 As String = ""
                Dim Left2 As Boolean = False
                Dim ControlarErrores2 As Boolean = True

                Datos.Sql(Sql2, Where2, Left2, ControlarErrores2)
            Next
        End If

        Cursor.Current = Cursors.Arrow

        Forms(IdPantalla).Panta.Msg1.Text = "Proceso finalizado"
        Forms(IdPantalla).Panta.Msg2.Text = "Proceso finalizado"
        Application.DoEvents()
        Cursor.Current = Cursors.Arrow
        ' The report is shown in Notepad only when no scheduled task is running.
        If Not Ejecutando_Tarea Then Shell("NOTEPAD " & WsofysPath & "\INFORME.TXT", AppWinStyle.MaximizedFocus)
    End Sub

End Module
