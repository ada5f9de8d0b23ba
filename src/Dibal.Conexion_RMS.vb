' Imports sales data from the database file given by UbicacionMDB into the application's own
' tables, using the Datos helpers for every read and write. First the source articles are copied
' into ART. Then each ticket header in a user-chosen date range becomes a TIC header in CAC, with
' its lines in DAC, creating any missing client. Finally totals are recalculated and a collection
' entry is added. Articles go first so that ticket lines can find their codes in ART.
Imports System.ServiceProcess
Imports System.Drawing.Printing
Imports System.Reflection

Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared

Partial Module Dibal

    ''' <summary>
    ''' UbicacionMDB locates the source database for Genera_Cnn. IdPantalla indexes the form whose
    ''' Msg2 label shows progress.
    ''' </summary>
    Public Sub Conexion_RMS(UbicacionMDB As String, IdPantalla As Short)
        Dim oDs As DataSet
        Dim Ds As DataSet
        Dim Ds1 As DataSet
        Dim Ds2 As DataSet

        Dim oTcAr As DataTable

        Dim oArt As DataRow
        Dim Drw As DataRow
        Dim DrwL As DataRow
        Dim DrwC As DataRow
        Dim Drw1 As DataRow

        Dim Str As String
        Dim StrCab As String
        Dim StrCab1 As String
        Dim StrCli As String
        Dim StrCampos As String
        Dim Wcab As String

        Dim iprecio As Double
        Dim idto1 As Double
        Dim idto2 As Double
        Dim idto3 As Double
        Dim idto4 As Double
        Dim bOferta As Boolean
        Dim Ok As Boolean
        Dim OkCli As Boolean

        Dim fecini As String
        Dim fecfin As String

        ' Both prompts default to today. If an entry still isn't a valid date after mk_fec, the
        ' import stops before anything is read or written.
        fecini = Today & ""
        fecini = InputBox("Indique fecha inicial:", "FECHA", fecini)
        fecini = mk_fec(fecini)
        If Not IsDate(fecini) Then MsgBox("Indique una fecha válida") : Exit Sub

        fecfin = Today & ""
        fecfin = InputBox("Indique fecha final:", "FECHA", fecfin)
        fecfin = mk_fec(fecfin)
        If Not IsDate(fecfin) Then MsgBox("Indique una fecha válida") : Exit Sub

        Str = "SELECT * FROM Articulo"
        oDs = Datos.Sel(Str, , Genera_Cnn(UbicacionMDB))

        For Each oArt In oDs.Tables(0).Rows
            ' Nulls are cleared before fields are read, so empty source values don't reach the ART
            ' row.
            QuitarNulos(oArt)
            ' The source code is formatted with the 000000 mask and length 6, so it matches CODART
            ' as stored in ART; ticket lines are formatted the same way.
            Str = formato(oArt("Cod_Articulo"), "000000", 6)
            Ds = Datos.Get_Art(Ok, Str, "CODART", False)
            ' An ART row is built and saved only when Get_Art sets Ok. Otherwise the article is
            ' left as it is.
            If Ok Then
                Drw = Datos.New_row("ART")
                Drw("CODART") = Str
                Drw("DESART") = oArt("Nombre")
                Drw("PV1ART") = oArt("Precio")
                ' Tipo 1 marks a unit-sold article (U); any other value is treated as sold by
                ' weight (K).
                If oArt("Tipo") = 1 Then
                    Drw("KOUART") = "U"
                Else
                    Drw("KOUART") = "K"
                End If
                QuitarNulos(Drw, True)
                Datos.Graba("ART", Drw)
            End If
        Next

        ' Reorders a day/month/year string by character positions: year from 7, month from 4, day
        ' from 1. This gives the year-month-day form used inside the # delimiters of the source
        ' query.
        Wcab = Mid(fecini, 7, 4) & "-" & Mid(fecini, 4, 2) & "-" & Mid(fecini, 1, 2)
        fecfin = Mid(fecfin, 7, 4) & "-" & Mid(fecfin, 4, 2) & "-" & Mid(fecfin, 1, 2)

        StrCab = "SELECT * FROM Cabecera_Ticket_Venta WHERE Fecha >= #" & Wcab & "# AND Fecha <= #" & fecfin & "#"
        Ds1 = Datos.Sel(StrCab, , Genera_Cnn(UbicacionMDB))
        For Each Drw In Ds1.Tables(0).Rows
            ' StrCli and OkCli are reset per ticket. The line pricing below only runs after an
            ' article has set StrCli and Get_Cli has reported through OkCli.
            StrCli = "0"
            OkCli = True
            DrwL = Datos.New_row("CAC")
            DrwL("DOCCAC") = "TIC"
            DrwL("TIPCAC") = "0"
            DrwL("FECCAC") = Drw("Fecha")
            DrwL("SRECAC") = Drw("Cod_Ticket")
            DrwL("NRECAC") = Drw("Num_Ticket")
            ' A ticket whose date and SRECAC already exist in CAC counts as imported and is
            ' skipped whole, so rerunning the same range adds no duplicates.
            StrCab1 = "SELECT NUMCAC FROM CAC WHERE FECCAC = '" & DrwL("FECCAC") & "' AND SRECAC = '" & Replace(DrwL("SRECAC") & "", "'", "''") & "'"
            oTcAr = Datos.Sel(StrCab1).Tables(0)
            If oTcAr.Rows.Count <= 0 Then
                ' Turns a time such as "10:30" into "10,30" before Valor converts it to a number.
                DrwL("HORCAC") = Valor(Replace(Drw("Hora"), ":", ","))
                DrwL("NUMCAC") = Contador_Acu(Ok, "", "G", 2, "", "", "", "", "", "", "")
                DrwL("ESTCAC") = "P"
                DrwL("TXTCAC") = "SECC:" & Cadena(Drw("Seccion"))
                DrwL("EMPCAC") = Drw("Vendedor")
                DrwL("CLICAC") = Valor(Drw("NumeroCliente"))
                ' Tickets with no customer number are assigned to client 9998.
                If DrwL("CLICAC") = 0 Then DrwL("CLICAC") = 9998
                ' When Get_Cli sets Ok, a default client is created and then read back with all
                ' fields. Either way, Ds2 supplies the agent, discount, payment and surcharge
                ' values copied into the header.
                Ds2 = Datos.Get_Cli(Ok, DrwL("CLICAC"), "CODCLI,NOMCLI,IVACLI,AGECLI,DIXCLI,FPACLI,REQCLI", False)
                If Ok Then
                    DrwC = Datos.New_row("CLI")
                    DrwC = Valores_Defecto_Fic(DrwC)
                    DrwC("CODCLI") = DrwL("CLICAC")
                    DrwC("NOMCLI") = "CLIENTE DE BALANZA"
                    DrwC("CIFCLI") = "....."
                    DrwC("IVACLI") = "I"
                    DrwC("FPACLI") = 11
                    'Graba el Cliente antes de buscar sus condiciones
                    Crea_Cli(DrwC)
                    Ds2 = Datos.Get_Cli(Ok, DrwL("CLICAC"), "*", False)
                End If
                DrwL("AGECAC") = Ds2.Tables(0).Rows(0)("AGECLI")
                DrwL("DIECAC") = Ds2.Tables(0).Rows(0)("DIXCLI")
                DrwL("FPACAC") = Ds2.Tables(0).Rows(0)("FPACLI")
                DrwL("IVACAC") = "I"
                DrwL("REQCAC") = Ds2.Tables(0).Rows(0)("REQCLI")
                DrwL("CAJCAC") = 1

                QuitarNulos(DrwL, True)
                'Busco hasta encontrar un número libre
                Do While Existe_Cab(DrwL("DOCCAC"), DrwL("TIPCAC"), DrwL("NUMCAC"), "E")
                    DrwL("NUMCAC") += 1
                    Application.DoEvents()
                Loop
                Datos.Graba("CAC", DrwL, "A")

                Str = "SELECT * FROM Linea_Ticket_Venta WHERE Cod_Ticket = " & Drw("Cod_Ticket") & " ORDER BY Cod_Linea_Ticket"
                Ds = Datos.Sel(Str, , Genera_Cnn(UbicacionMDB))

                For Each Drw1 In Ds.Tables(0).Rows
                    'Creamos las lineas
                    oArt = Datos.New_row("DAC")
                    oArt("DOCDAC") = DrwL("DOCCAC")
                    oArt("TIPDAC") = DrwL("TIPCAC")
                    oArt("CDCDAC") = DrwL("NUMCAC")
                    oArt("LINDAC") = Drw1("Cod_Linea_Ticket")
                    oArt("ALMDAC") = Par("WAL")
                    ' Line codes are formatted to six digits like articles. An unknown code falls
                    ' back to the ART row with code '-'.
                    Str = formato(Drw1("Codigo"), "000000", 6)
                    StrCampos = "CODART, DESART, GLOART, UPCART, KOUART, TE1ART, PROART, FAMART, PV1ART, PV2ART, PV3ART, PV4ART, PV5ART, PV6ART, IVAART, IOFART, FOFART, UNCART, DT1ART"
                    Str = "SELECT " & StrCampos & " FROM ART WHERE CODART = '" & Replace(Str, "'", "''") & "'"
                    oTcAr = Datos.Sel(Str).Tables(0)
                    If oTcAr.Rows.Count = 0 Then
                        Str = "SELECT " & StrCampos & " FROM ART WHERE CODART = '-'"
                        oTcAr = Datos.Sel(Str).Tables(0)
                    End If
                    ' An article whose TE1ART starts with "CLIENTE:" names a client by the number
                    ' after the prefix. That client is created from the article's description if
                    ' missing, and the header is reassigned to it and saved again.
                    If Mid(Cadena(oTcAr.Rows(0)("TE1ART")), 1, 8) = "CLIENTE:" Then
                        StrCli = Valor(Replace(Cadena(oTcAr.Rows(0)("TE1ART")), "CLIENTE:", ""))
                        If Not Nada(StrCli, True) Then
                            If Not Datos.Existe_Cli(StrCli) Then
                                Drw = Datos.New_row("CLI")
                                Drw = Valores_Defecto_Fic(Drw)
                                Drw("CODCLI") = StrCli
                                Drw("NOMCLI") = oTcAr.Rows(0)("DESART")
                                Drw("RZSCLI") = oTcAr.Rows(0)("DESART")
                                Drw("CIFCLI") = "BALANZA"
                                Crea_Cli(Drw)
                            End If
                            If Datos.Existe_Cli(StrCli) Then
                                DrwL("CLICAC") = StrCli
                                Ds2 = Datos.Get_Cli(OkCli, DrwL("CLICAC"), "*", False)
                                DrwL("AGECAC") = Ds2.Tables(0).Rows(0)("AGECLI")
                                DrwL("DIECAC") = Ds2.Tables(0).Rows(0)("DIXCLI")
                                DrwL("FPACAC") = Ds2.Tables(0).Rows(0)("FPACLI")
                                DrwL("IVACAC") = Ds2.Tables(0).Rows(0)("IVACLI")
                                DrwL("REQCAC") = Ds2.Tables(0).Rows(0)("REQCLI")
                                Datos.Graba("CAC", DrwL)
                            End If
                        End If
                    End If
                    oArt("CODDAC") = oTcAr.Rows(0)("CODART")

                    oArt("DESDAC") = Cadena(Drw1("Nombre_Articulo"))
                    ' Operation type 3 stores Peso as a unit quantity in CANDAC. Any other type
                    ' stores it as weight in PESDAC.
                    If Drw1("Tipo_Operacion") = 3 Then
                        oArt("KOUDAC") = "U"
                        oArt("CANDAC") = Drw1("Peso")
                    Else
                        oArt("KOUDAC") = "K"
                        oArt("PESDAC") = Drw1("Peso")
                    End If
                    oArt("PREDAC") = Drw1("Precio")
                    ' Tariff pricing is consulted only for zero-price lines after an article has
                    ' named a client and OkCli is False. Its price and three discounts replace the
                    ' line's only if the returned price is non-zero.
                    If Not Nada(StrCli, True) And Not OkCli And oArt("PREDAC") = 0 Then
                        Precios("E", oArt("CODDAC"), oArt("CANDAC"), Ds2.Tables(0).Rows(0)("CODCLI"), DrwL("FECCAC"), "", "ALB", 0, CDbl(oTcAr.Rows(0)("PROART")), CDbl(oTcAr.Rows(0)("FAMART")), CDbl(oTcAr.Rows(0)("PV1ART")), CDbl(oTcAr.Rows(0)("PV2ART")), CDbl(oTcAr.Rows(0)("PV3ART")), CDbl(oTcAr.Rows(0)("PV4ART")), CDbl(oTcAr.Rows(0)("PV5ART")), CDbl(oTcAr.Rows(0)("PV6ART")), oTcAr.Rows(0)("IVAART"), CDbl(oTcAr.Rows(0)("UNCART")), CDbl(oTcAr.Rows(0)("DT1ART")), Ds2.Tables(0).Rows(0)("TARCLI"), Ds2.Tables(0).Rows(0)("TTACLI"), iprecio, idto1, idto2, idto3, idto4, bOferta, "", Cadena(oTcAr.Rows(0)("IOFART")), Cadena(oTcAr.Rows(0)("FOFART")), 1, -1, False, 0, "", "")
                        If iprecio <> 0 Then
                            oArt("PREDAC") = iprecio
                            oArt("DT1DAC") = idto1
                            oArt("DT2DAC") = idto2
                            oArt("DT3DAC") = idto3
                        End If
                    End If
                    ' The total is computed after any price change, so it reflects the final price
                    ' and discounts.
                    oArt("TOTDAC") = Total_Linea(oArt, "DAC", 2)
                    QuitarNulos(oArt, True)
                    ' Lines whose TE1ART Plu_Especial accepts are priced but not saved to DAC, so
                    ' they add nothing to the recalculated totals.
                    If Not Plu_Especial(Cadena(oTcAr.Rows(0)("TE1ART"))) Then
                        Datos.Graba("DAC", oArt, "A")
                    End If

                Next

                'Actualizamos la cabecera, los totales
                DrwL = Actualiza_Totales_Doc("E", DrwL("DOCCAC"), DrwL("TIPCAC"), DrwL("NUMCAC"), -1, False, True)
                'Añadimos el cobro
                If DrwL("TOTCAC") <> 0 And Mid(DrwL("DOCCAC"), 1, 2) = "TI" Then
                    ' A collection entry is created only when the recalculated total is non-zero.
                    ' It is dated and timed like the ticket, uses its cash desk, and carries
                    ' SRECAC as its reference.
                    Nuevo_Cob_Pag("COB", DrwL("DOCCAC"), DrwL("TIPCAC"), DrwL("NUMCAC"), "1", DrwL("CLICAC"), DrwL("FECCAC"), DrwL("TOTCAC"), "C", DrwL("AGECAC"), Cadena(DrwL("SRECAC")), "", 0, DrwL("FECCAC"), "1", "", 0, "", "", 0, 0, 0, DrwL("CAJCAC"), DrwL("HORCAC"))
                End If

                ' DoEvents lets the form repaint the progress text between tickets.
                Forms(IdPantalla).Panta.Msg2.Text = "Creando ticket ..." & DrwL("NUMCAC")
                System.Windows.Forms.Application.DoEvents()
                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

            End If
        Next

        MsgBox("Proceso finalizado")

    End Sub

End Module
