' Pushes master data from the database to every active Epelsa scale in the BAL code range, and
' logs each step and count through Informe. The article list is loaded once before the scale loop
' and reused for every scale and for the final status clearing. For each scale the EpelTest
' control is reset and configured. Then it is sent articles (or erasures), tiered prices, and,
' when the matching flags are "S", countries, vendors, animal cards and customers, plus ticket
' header and legend texts. The scale row is then stamped with the send date, time and summary.
' Progress goes to the Msg1/Msg2 labels of Forms(Loc_IdPantalla), with DoEvents to keep the screen
' responsive.
Partial Friend Class Epelsa
    Inherits Form

    Public Sub Epelsa_Enviar_Datos(ByVal EstArt As String, ByVal BorraEstados As String, ByVal Envia_Paises As String,
                              ByVal Envia_Animales As String, ByVal Envia_Clientes As String,
                              ByVal Envia_Vendedores As String, ByVal IdPantalla As Int16,
                              ByVal BalIni As String, ByVal BalFin As String, ByVal BorraArt As String)

        ' Stored first because every progress label update below goes through
        ' Forms(Loc_IdPantalla).
        Loc_IdPantalla = IdPantalla

        Dim iRes As String
        Dim Res As String
        Dim iOpcion As Int16

        Dim Art As EpelOcx.Epel_FullItem
        Dim Art_Lim As EpelOcx.Epel_Price_Trm
        Dim Heading As EpelOcx.Epel_HeadingLegend
        Dim Card As EpelOcx.Epel_Card

        Dim CodUsu As String
        Dim CajUsu As Int32

        Dim Art_Limitados As DataSet
        Dim Articulos As DataSet

        Dim sw As Boolean

        Dim Paises As DataSet
        Dim Pais As DataRow
        Dim Usuarios As DataSet
        Dim Usuario As DataRow
        Dim Clientes As DataSet
        Dim Cliente As DataRow
        Dim Fichas_Bancos As DataSet
        Dim Fichas_Bancos_Linea As DataRow
        Dim Ara As DataSet
        Dim Ara_1 As DataRow

        Dim Art_BALART As DataRow
        Dim WhereArt As String
        Dim Bal As DataSet
        Dim Bal_Linea As DataRow
        Dim PVP As Double
        Dim Art_Linea As DataRow
        Dim Num_Art As Int32
        Dim Cli_Datos As DataSet
        Dim Paises_Datos As DataSet

        ' Set only when a scale answers Configure with "7"; item-level send errors do not set it,
        ' so they do not stop the status clearing at the end.
        Dim Error_Envio_Basico As Boolean = False

        ' Only scales with ACTBAL = 'S' are used, further limited by the BalIni:BalFin range on
        ' CODBAL through Construct.
        Dim Sql_Bal As String = "SELECT * FROM BAL WHERE ACTBAL = 'S' " & Construct(BalIni & ":" & BalFin, "CODBAL", "A")
        Dim Campos As String = ""
        Dim Where As String = ""
        Dim Ejec As Boolean = False
        Dim sTot As Double
        Dim Peso As Double
        Dim Unidades As Double
        Dim Importe As Double
        Dim Cobrado As Double
        Dim dto As Boolean
        Dim Fin As Boolean = False
        Dim OidArt As Object = ""

        Bal = Datos.Sel(Sql_Bal, Campos, Where, Ejec, Fin, OidArt)

        ' With no scale rows the routine stops before touching labels, cursor or the report.
        If Bal.Tables(0).Rows.Count = 0 Then
            MsgBox("No hay balanzas definidas o están desactivadas")
            Exit Sub
        End If

        Forms(Loc_IdPantalla).Panta.Msg1.Text = "Buscando balanzas..."
        Forms(Loc_IdPantalla).Panta.Msg2.Text = "Enviando datos..."
        Application.DoEvents()
        Cursor.Current = Cursors.WaitCursor
        Informe("ENVÍO DE DATOS A BALANZAS", True, True)

        'ESTADO DE ARTCIULOS
        If Not Nada(EstArt, False) Then
            ' The pipe-separated EstArt list becomes an ESTART condition that is appended to the
            ' article query; an empty EstArt adds no filter.
            WhereArt = Construct(Condicion_Pipes(EstArt), "ESTART", "A")
        Else
            WhereArt = ""
        End If

        'ARTICULOS CON CODIGO NUMERICO DE HASTA 6 CIFRAS
        If Par("BALCO1ART") = "S" Then
            Articulos = Datos.Sel("SELECT * FROM ART " &
                                   "WHERE ISNULL(CO1ART,'') <> '' AND LEN(CO1ART) <= 6 AND ISNUMERIC(CO1ART) = 1 AND CODART NOT IN ('-') " & WhereArt &
                                   " ORDER BY DESART")
        Else
            Articulos = Datos.Sel("SELECT * FROM ART " &
                                  "WHERE LEN(CODART) <= 6 AND ISNUMERIC(CODART) = 1 AND CODART NOT IN ('-') " & WhereArt &
                                  " ORDER BY DESART")
        End If

        For Each Bal_Linea In Bal.Tables(0).Rows
            Call QuitarNulos(Bal_Linea)

            Forms(Loc_IdPantalla).Panta.Msg2.Text = "Enviando datos a " & Bal_Linea("DESBAL")
            Application.DoEvents()
            ' In the development modes, any scale whose DNSBAL does not start with "192" is
            ' skipped and logged as a customer scale.
            If Glo_Desarrollo Or Glo_DesarrolloBraletro Then
                If Mid(Bal_Linea("DNSBAL"), 1, 3) <> "192" Then
                    Informe("", False, True)
                    Informe("**** No se puede hacer pruebas con la balanza " & Bal_Linea("DESBAL") & " (" & Bal_Linea("DNSBAL") & ") ", False, True)
                    Informe("**** Es una balanza de cliente ****", False, True)
                    GoTo Siguiente_Balanza
                End If
            End If
            Forms(Loc_IdPantalla).Panta.Msg1.Text = "Balanza " & Bal_Linea("DESBAL")
            Application.DoEvents()
            Cursor.Current = Cursors.WaitCursor
            EpelTest.Reset()

            ' Model "C9/C10" is configured with a different first Configure argument. For other
            ' models, a host name recognised by Es_Dyndns is allowed before configuring. Both use
            ' DNSBAL:PUEBAL as the address.
            If Bal_Linea("MODBAL") = "C9/C10" Then
                iRes = EpelTest.Configure(2, 0, Bal_Linea("DNSBAL") & ":" & Bal_Linea("PUEBAL"))
            Else
                If Es_Dyndns(Bal_Linea("DNSBAL")) Then
                    EpelTest.AllowHostName(1)
                End If
                iRes = EpelTest.Configure(0, 0, Bal_Linea("DNSBAL") & ":" & Bal_Linea("PUEBAL"))
            End If
            ' A result of "7" is logged as scale not found or disconnected; the jump skips all
            ' sends and also the BAL stamp at the end of the loop body.
            If iRes = "7" Then
                Error_Envio_Basico = True
                Informe("Balanza Epelsa no encontrada o desconectada : " & Bal_Linea("DESBAL") & " (" & Bal_Linea("DNSBAL") & ") ", False, True)
                GoTo Siguiente_Balanza
            End If
            ' Res collects the per-scale summary lines that are saved into DUEBAL, so it restarts
            ' for each scale.
            Res = ""
            Informe("*** BALANZA: " & Bal_Linea("DESBAL") & " ***", False, True)

            EpelTest.ScaleVersion(1)
            ' Num_Art is reused as the success counter for each data block and reset before each
            ' one.
            Num_Art = 0
            Call Comprueba_Datos_Lotes_Pescaderia_y_FrutasVerduras()

            For Each Art_Linea In Articulos.Tables(0).Rows
                Call QuitarNulos(Art_Linea)

                Art = New EpelOcx.Epel_FullItem

                If Par("BALCO1ART") = "S" Then
                    Art.Code = Art_Linea("CO1ART")
                Else
                    Art.Code = Art_Linea("CODART")
                End If

                ' Blocked articles are only erased from the scale; they are not priced, not sent
                ' and not counted.
                If Art_Linea("BLQART") = "S" Then
                    EpelTest.Erase_Item(1, Art.Code)
                Else
                    ' Without a customer on the scale, the price is the list column chosen by
                    ' PVPBAL; for example PVPBAL = 3 reads PV3ART.
                    If Nada(Bal_Linea("CLIBAL"), True) Then
                        PVP = Art_Linea("PV" & Bal_Linea("PVPBAL") & "ART")
                    Else
                        ' With a customer, PVP is passed to Precios along with the customer's
                        ' tariff data. If Get_Cli leaves Sw True, the list price column is used
                        ' instead.
                        Cli_Datos = Datos.Get_Cli(Sw, Bal_Linea("CLIBAL"))
                        If Not Sw Then
                            Call Precios("E", Art_Linea("CODART"), Importe, Cli_Datos.Tables(0).Rows(0)("CODCLI"),
                                              Today, "", "ALB", 0, Art_Linea("PROART"), Art_Linea("FAMART"),
                                              Art_Linea("PV1ART"), Art_Linea("PV2ART"), Art_Linea("PV3ART"),
                                              Art_Linea("PV4ART"), Art_Linea("PV5ART"), Art_Linea("PV6ART"),
                                              Art_Linea("IVAART"), Art_Linea("UNCART"),
                                              Art_Linea("DT1ART"), Cli_Datos.Tables(0).Rows(0)("TARCLI"), Cli_Datos.Tables(0).Rows(0)("TTACLI"),
                                              PVP, sTot, Peso, Unidades, Cobrado, dto, "", Cadena(Art_Linea("IOFART")), Cadena(Art_Linea("FOFART")),
                                              1, -1, False, 0, "", "")
                        Else
                            PVP = Art_Linea("PV" & Bal_Linea("PVPBAL") & "ART")
                        End If
                    End If

                    ' The scale takes prices in hundredths, so 2.35 becomes 235.
                    PVP = PVP * 100
                    Art.Price = PVP
                    Art.Text = Mid(Art_Linea("DESART"), 1, 25)
                    If Nada(Art_Linea("EANART")) Then
                        ' An article without an EAN gets one built from "840000" plus CODART
                        ' padded to six digits (CODART 123 gives "840000000123") through Ean13,
                        ' and it is saved back to ART at once.
                        Art_Linea("EANART") = Ean13("840000" & formato(Art_Linea("CODART"), "000000"))
                        Call Datos.Graba("ART", Art_Linea, "S", "", True, "", "EANART")
                    End If

                    If Es_Ean13(Art_Linea("EANART")) Then
                        ' Only the first 12 digits are sent, which leaves out the thirteenth
                        ' position that the EAN-13 standard reserves for the check digit.
                        Art.EAN13 = Mid(Art_Linea("EANART"), 1, 12)
                    End If

                    If Art_Linea("KOUART") = "K" Then
                        Art.weight = 1
                    Else
                        Art.weight = 0
                    End If

                    ' Family codes above 255 are sent as 255; for example FAMART 300 is sent as
                    ' family 255.
                    If Art_Linea("FAMART") <= 255 Then
                        Art.Family = Art_Linea("FAMART")
                    Else
                        Art.Family = 255
                    End If

                    Art.Plu = Art.Code
                    Art.Sec = 1
                    Art.subsec = 1
                    ' The array has 21 slots (indexes 0 to 20); only slots 0 to 7 are filled
                    ' below.
                    Art.Desc = New String(20) {}
                    Art.Desc(0) = Art_Linea("DTECART")
                    Ara = Datos.Sel("SELECT * FROM ARA " &
                              "WHERE ARTARA = '" & Replace(Cadena(Art_Linea("CODART")), "'", "''") & "' AND ALMARA = " & Par("WAL") & " AND (PESARA > 0 OR ENTARA > SALARA) ORDER BY FECEARA")
                    If Ara.Tables(0).Rows.Count <> 0 Then
                        Ara_1 = Ara.Tables(0).Rows(0)
                        Call QuitarNulos(Ara_1)
                        ' **** Se hace así porque en la traza solo se guarda el código del país y no se le pude buscar el nombre ****
                        Paises_Datos = Datos.Sel("SELECT NOMPAIANI FROM PAIANI WHERE CODPAIANI = " & Valor(Ara.Tables(0).Rows(0)("PAIORIARA")))
                        ' The country line stays unset when the PAIORIARA code has no PAIANI row.
                        If Paises_Datos.Tables(0).Rows.Count <> 0 Then
                            Art.Desc(1) = Paises_Datos.Tables(0).Rows(0)("NOMPAIANI")
                        End If
                        Art.Desc(2) = Ara.Tables(0).Rows(0)("PUERTOARA")
                        Art.Desc(3) = formato(Today.AddDays(-1), "dd/mm/yyyy")
                        Art.Desc(4) = Ara.Tables(0).Rows(0)("ZONPESARA")
                        Art.Desc(5) = Ara.Tables(0).Rows(0)("LOTARA")
                        Art.Desc(6) = Ara.Tables(0).Rows(0)("PRESENARA")
                        Art.Desc(7) = Ara.Tables(0).Rows(0)("OBTENARA")
                    End If
                    Art.vat = Art_Linea("IVAART")

                    Forms(Loc_IdPantalla).Panta.Msg1.Text = "Balanza " & Bal_Linea("DESBAL")
                    Forms(Loc_IdPantalla).Panta.Msg2.Text = "Enviando artículo " & Art_Linea("DESART")
                    Application.DoEvents()
                    Cursor.Current = Cursors.WaitCursor

                    ' With BorraArt = "S", everything prepared above, including any new EAN saved
                    ' to ART, is still done, but the item is erased instead of sent. Successful
                    ' erasures are counted as sent articles.
                    If BorraArt = "S" Then
                        iRes = EpelTest.Erase_Item(1, Art.Code)
                        If iRes <> "0" Then
                            Informe("" & vbCrLf & "Error al borrar artículo:" & Art_Linea("CODART") & " : " & Art_Linea("DESART") &
                                    vbCrLf & vbCrLf & Epelsa_Err(iRes) & vbCrLf & vbCrLf & "",
                                    False, True)
                        Else
                            Num_Art = Num_Art + 1
                        End If
                    Else
                        ' A non-zero result is logged with the Epelsa_Err text and does not stop
                        ' the loop; only "0" counts as sent.
                        iRes = EpelTest.Send_FullItem(Art)
                        If iRes <> "0" Then
                            Informe("" & vbCrLf &
                                    "Error al enviar Artículo:" & Art_Linea("CODART") & " : " & Art_Linea("DESART") & vbCrLf &
                                    Epelsa_Err(iRes) & vbCrLf &
                                    "P.e. Código de familia demasiado grande ",
                                    False, True
                            )
                        Else
                            Num_Art = Num_Art + 1
                        End If
                    End If
                End If
            Next Art_Linea

            Res = Res & "Enviados " & Num_Art & " artículos" & vbCrLf
            Informe("Enviados " & Num_Art & " artículos", False, True)

            '------ PRECIOS POR TRAMOS -----------------------------------------------------------------------
            ' ====================== PRECIOS POR TRAMOS ==========================================================
            Dim Art_Ant As String = ""
            Dim kou_ant As String = ""
            Dim net1_ant As Double = 0
            Dim caf1_ant As Double = 0
            Dim net2_ant As Double = 0
            Dim caf2_ant As Double = 0
            Dim Num_Tramos As Int32
            Dim Cod_Ant As String = ""
            Dim Col_Cod As String = If(Par("BALCO1ART") = "S", "CO1ART", "CODART")

            ' Loads price tiers by joining CLA to ART on ARICLA = CODART, ordered by article and
            ' then by CAICLA, so each article's rows are consecutive with the lowest threshold
            ' first. The EstArt filter is not applied here. COD_ENV carries the code column chosen
            ' by BALCO1ART.
            Art_Limitados = Datos.Sel("SELECT CLA.*, KOUART, " & Col_Cod & " AS COD_ENV FROM CLA " &
                                      "INNER JOIN ART ON ARICLA = CODART " &
                                      "WHERE LEN(" & Col_Cod & ") <= 6 AND ISNUMERIC(" & Col_Cod & ") = 1 AND CODART NOT IN ('-')" &
                                      " AND (CAICLA > -99999 AND CAFCLA < 99999) ORDER BY ARICLA, CAICLA")

            If Art_Limitados.Tables(0).Rows.Count > 0 Then
                Num_Tramos = 0
                For Each Art_Linea In Art_Limitados.Tables(0).Rows
                    ' A new article flushes the previous one first, because the held values still
                    ' belong to it; overwriting them first would send a tier under the wrong code.
                    If Art_Ant <> Art_Linea("ARICLA") Then
                        'Hay que enviar el anterior antes de cambiar los valores de kou & net & caf
                        'Porque tendría datos del nuevo artículo y mandaría uno que no existe
                        If Art_Ant <> "" And (net1_ant <> 0 Or net2_ant <> 0 Or caf1_ant <> 0 Or caf2_ant <> 0) Then
                            Art_Lim = New EpelOcx.Epel_Price_Trm

                            'Cuando solo hay un tramo
                            If net2_ant = 0 And caf2_ant = 0 Then
                                net2_ant = net1_ant
                                caf2_ant = caf1_ant
                            End If

                            Art_Lim.Code = Cod_Ant
                            Art_Lim.Price1 = net1_ant * 100
                            ' Thresholds for articles sold by unit (KOUART "U") go as they are;
                            ' for other articles they are multiplied by 1000, so 1.5 becomes 1500.
                            ' Prices are sent in hundredths.
                            If kou_ant = "U" Then
                                Art_Lim.Weight1 = caf1_ant
                            Else
                                Art_Lim.Weight1 = caf1_ant * 1000
                            End If
                            Art_Lim.Price2 = net2_ant * 100
                            If kou_ant = "U" Then
                                Art_Lim.Weight2 = caf2_ant
                            Else
                                Art_Lim.Weight2 = caf2_ant * 1000
                            End If
                            Art_Lim.lErase = 0   ' <> 0 pues borrar todos los precios de ese artículo
                            iRes = EpelTest.Send_Price_Trm(Art_Lim)   ' Precios por tramo
                            If iRes <> "0" Then
                                Informe(
                                    "" & vbCrLf & "Error al enviar Precio por tramos :" & Art_Lim.Code & " : error " & vbCrLf & Epelsa_Err(iRes),
                                    False, True
                                )
                            Else
                                Num_Tramos = Num_Tramos + 1
                            End If
                        End If

                        ' The first row of an article becomes tier 1 and clears tier 2, so the
                        ' next row of the same article can fill it.
                        Art_Ant = Art_Linea("ARICLA")
                        Cod_Ant = Cadena(Art_Linea("COD_ENV"))
                        kou_ant = Art_Linea("KOUART")
                        net1_ant = Art_Linea("NETCLA")
                        caf1_ant = Art_Linea("CAICLA")
                        net2_ant = 0
                        caf2_ant = 0
                    ElseIf net2_ant <> 0 Or caf2_ant <> 0 Then
                        Informe(
                                "" & vbCrLf & "Precio por tramos incorrecto. Sólo se acpetan 2 tramos. CODCLA = " & Art_Linea("CODCLA"),
                                False, True
                            )
                    ElseIf net1_ant <> 0 Or caf1_ant <> 0 Then
                        net2_ant = Art_Linea("NETCLA")
                        caf2_ant = Art_Linea("CAICLA")
                    End If
                Next Art_Linea
                ' The last article never meets a change of ARICLA inside the loop, so it is
                ' flushed here with the same rules as inside the loop.
                If Art_Ant <> "" Then
                    If Art_Ant <> "" And (net1_ant <> 0 Or net2_ant <> 0 Or caf1_ant <> 0 Or caf2_ant <> 0) Then
                        Art_Lim = New EpelOcx.Epel_Price_Trm

                        'Cuando solo hay un tramo
                        If net2_ant = 0 And caf2_ant = 0 Then
                            net2_ant = net1_ant
                            caf2_ant = caf1_ant
                        End If

                        Art_Lim.Code = Cod_Ant
                        Art_Lim.Price1 = net1_ant * 100
                        If kou_ant = "U" Then
                            Art_Lim.Weight1 = caf1_ant
                        Else
                            Art_Lim.Weight1 = caf1_ant * 1000
                        End If
                        Art_Lim.Price2 = net2_ant * 100
                        If kou_ant = "U" Then
                            Art_Lim.Weight2 = caf2_ant
                        Else
                            Art_Lim.Weight2 = caf2_ant * 1000
                        End If
                        Art_Lim.lErase = 0   ' <> 0 pues borrar todos los precios de ese artículo
                        iRes = EpelTest.Send_Price_Trm(Art_Lim)   ' Precios por tramo
                        If iRes <> "0" Then
                            Informe(
                                "" & vbCrLf & "Error al enviar Precio por tramos :" & Art_Lim.Code & " : erro " & vbCrLf & Epelsa_Err(iRes),
                                False, True
                            )
                        Else
                            Num_Tramos = Num_Tramos + 1
                        End If
                    End If
                End If
                ' The summary line is added only when CLA returned rows at all.
                Res = Res & "Enviados " & Num_Tramos & " tramos de precios" & vbCrLf
                Informe("Enviados " & Num_Tramos & " tramos de precios", False, True)
            End If

            If Envia_Paises = "S" Then
                ' Países ---------------------------------------------------------------------------------------
                Paises = Datos.Sel("SELECT * FROM PAIANI WHERE CODPAIANI <= 999")
                Num_Art = 0
                For Each Pais In Paises.Tables(0).Rows
                    Call QuitarNulos(Pais)

                    Forms(Loc_IdPantalla).Panta.Msg1.Text = "Balanza " & Bal_Linea("DESBAL")
                    Forms(Loc_IdPantalla).Panta.Msg2.Text = "Enviando pais " & Pais("NOMPAIANI")
                    Application.DoEvents()
                    Cursor.Current = Cursors.WaitCursor

                    iRes = EpelTest.Send_Country(Pais("CODPAIANI"), Pais("NOMPAIANI"), 0)
                    If iRes <> "0" Then
                        Informe("" & vbCrLf & "Error al enviar País " & Pais("CODPAIANI") & vbCrLf & Epelsa_Err(iRes), False, True)
                    Else
                        Num_Art = Num_Art + 1
                    End If
                Next Pais

                Res = Res & "Enviados " & Num_Art & " países" & vbCrLf
                Informe("Enviados " & Num_Art & " países", False, True)
            End If

            ' Empleados ------------------------------------------------------------------------------------
            If Envia_Vendedores = "S" Then
                ' Sends only users of this scale's CAJBAL cash desk with numeric codes and a
                ' non-empty name, excluding names containing "auto".
                Usuarios = Datos.Sel("SELECT * FROM USU " &
                                     "WHERE CAJUSU = " & Bal_Linea("CAJBAL") & " AND ISNUMERIC(CODUSU) = 1" &
                                     " AND ISNULL(NOMUSU,'') <> '' AND NOMUSU NOT LIKE '%auto%'")
                Num_Art = 0
                For Each Usuario In Usuarios.Tables(0).Rows
                    Call QuitarNulos(Usuario)

                    Forms(Loc_IdPantalla).Panta.Msg1.Text = "Balanza " & Bal_Linea("DESBAL")
                    Forms(Loc_IdPantalla).Panta.Msg2.Text = "Enviando empleado " & Usuario("CODUSU") & "  " & Usuario("NOMUSU")
                    Application.DoEvents()
                    Cursor.Current = Cursors.WaitCursor

                    CodUsu = Cadena(Usuario("CODUSU"))
                    ' The last digit of the user code becomes CajUsu; a last digit of 0 falls back
                    ' to the last two digits. For example "12" gives 2, and "10" gives 10.
                    CajUsu = Mid(CodUsu, Len(CodUsu), 1)
                    If CajUsu = 0 Then
                        CajUsu = Strings.Right("0" & CodUsu, 2)
                    End If
                    ' The vendor number is "01" followed by the last two code digits: code "5"
                    ' becomes 0105, that is 105. The name is cut to 30 characters.
                    iRes = EpelTest.Send_Vendor(CInt("01" & Strings.Right("0" & CodUsu, 2)), Cadena(Mid(Usuario("NOMUSU"), 1, 30)), 1, CajUsu, 1, 0)

                    If iRes <> "0" Then
                        Informe("" & vbCrLf & "Error al enviar Empleado " & Usuario("CODUSU") & vbCrLf & Epelsa_Err(iRes), False, True)
                    Else
                        Num_Art = Num_Art + 1
                    End If
                Next Usuario

                Res = Res & "Enviados " & Num_Art & " empleados" & vbCrLf
                Informe("Enviados " & Num_Art & " empleados", False, True)
            End If

            ' ***************** ANIMALES *****************************************************************************
            If Envia_Animales = "S" Then
                Num_Art = 0
                ' Takes distinct animal records whose CROFANI matches both a DAP lot and an ARA
                ' lot with weight left.
                Fichas_Bancos = Datos.Sel("SELECT DISTINCT FANI.* " &
                                          "FROM FANI INNER JOIN ARA ON CROFANI = LOTARA INNER JOIN DAP ON CROFANI = LOTDAP WHERE PESARA > 0")
                For Each Fichas_Bancos_Linea In Fichas_Bancos.Tables(0).Rows
                    Call QuitarNulos(Fichas_Bancos_Linea)

                    Card = New EpelOcx.Epel_Card
                    ' A record without a card number takes the lowest free FICFANI from 1 to 255,
                    ' which is saved to FANI before it is sent. If all 255 are taken, it stays 0
                    ' and the record is logged and skipped.
                    If Fichas_Bancos_Linea("FICFANI") = 0 Then
                        For iOpcion = 1 To 255
                            Ara = Datos.Sel("SELECT FICFANI FROM FANI WHERE FICFANI = " & iOpcion)
                            If Ara.Tables(0).Rows.Count = 0 Then
                                Fichas_Bancos_Linea("FICFANI") = iOpcion
                                Call Datos.Graba("FANI", Fichas_Bancos_Linea, "S")
                                Exit For
                            End If
                        Next iOpcion
                    End If
                    If Fichas_Bancos_Linea("FICFANI") <> 0 Then
                        ' Cards on the scale are numbered from zero, so FICFANI 1 becomes card 0.
                        Card.Number = Fichas_Bancos_Linea("FICFANI") - 1
                    Else
                        Informe("Error: no hay número de ficha disponible para el Crotal " & Fichas_Bancos_Linea("CROFANI"), False, True)
                        Continue For
                    End If

                    Card.Identifier = Fichas_Bancos_Linea("CROFANI")
                    Card.BirthCode = Fichas_Bancos_Linea("PNAFANI")
                    Card.BreedingCode = Fichas_Bancos_Linea("PCRFANI")
                    Card.SlaughterCode = Fichas_Bancos_Linea("PSAFANI")
                    Card.ButcheringCode = Fichas_Bancos_Linea("PDEFANI")
                    Card.ProductionCode = Fichas_Bancos_Linea("PPRFANI")
                    Card.SlaughterReg = Fichas_Bancos_Linea("RSISFANI")
                    Card.ButcheringReg = Fichas_Bancos_Linea("RSIDFANI")
                    Card.Category = Fichas_Bancos_Linea("CATFANI")
                    Card.Race = Fichas_Bancos_Linea("RAZFANI")
                    Card.SlaughterDate = formato(Fichas_Bancos_Linea("FDEFANI"), "ddmmyy")
                    Card.Age = Fichas_Bancos_Linea("EDAFANI")
                    Card.Sex = Fichas_Bancos_Linea("SEXFANI")
                    Card.FreeText = Fichas_Bancos_Linea("OBSFANI")
                    Card.BirthDate = formato(Fichas_Bancos_Linea("FNAFANI"), "ddmmyy")
                    Card.ButcheringDate = formato(Fichas_Bancos_Linea("FSAFANI"), "ddmmyy")
                    Card.SetNumber = Fichas_Bancos_Linea("LOTFANI")
                    ' The weight is sent in hundredths, so 250.5 becomes 25050.
                    Card.weight = Fichas_Bancos_Linea("PESFANI") * 100

                    Forms(Loc_IdPantalla).Panta.Msg1.Text = "Balanza " & Bal_Linea("DESBAL")
                    Forms(Loc_IdPantalla).Panta.Msg2.Text = "Enviando ficha animal " & Card.Number
                    Application.DoEvents()
                    Cursor.Current = Cursors.WaitCursor

                    iRes = EpelTest.Send_Card(Card)
                    If iRes <> "0" Then
                        Informe("" & vbCrLf & "Error al enviar Ficha de animal " & Fichas_Bancos_Linea("CROFANI") & vbCrLf & Epelsa_Err(iRes), False, True)
                    Else
                        Num_Art = Num_Art + 1
                    End If
                Next Fichas_Bancos_Linea

                Res = Res & "Enviadas " & Num_Art & " fichas de animales" & vbCrLf
                Informe("Enviadas " & Num_Art & " fichas de animales", False, True)
            End If

            ' Clientes ---------------------------------------------------------------------------------------
            If Envia_Clientes = "S" Then
                ' Only customers with codes below 99999 are sent; the fifth text argument is
                ' always empty.
                Clientes = Datos.Sel("SELECT * FROM CLI WHERE CODCLI < 99999")
                Num_Art = 0
                For Each Cliente In Clientes.Tables(0).Rows
                    Call QuitarNulos(Cliente)

                    Forms(Loc_IdPantalla).Panta.Msg1.Text = "Balanza " & Bal_Linea("DESBAL")
                    Forms(Loc_IdPantalla).Panta.Msg2.Text = "Enviando cliente " & Cliente("NOMCLI")
                    Application.DoEvents()
                    Cursor.Current = Cursors.WaitCursor

                    iRes = EpelTest.Send_Client(Cliente("CODCLI"), Cliente("NOMCLI"), Cliente("RZSCLI"), Cliente("DIRCLI"), Cliente("POBCLI"), "", 0)

                    If iRes <> "0" Then
                        Informe("" & vbCrLf & "Error al enviar Cliente " & Cliente("CODCLI") & vbCrLf & Epelsa_Err(iRes), False, True)
                    Else
                        Num_Art = Num_Art + 1
                    End If
                Next Cliente

                Res = Res & "Enviados " & Num_Art & " clientes" & vbCrLf
                Informe("Enviados " & Num_Art & " clientes", False, True)
            End If

            ' Header and legend texts are sent only when TSNBAL = "S". Each of the five header
            ' lines and five legend lines is sent with its CL/PL value next to its CT/PT text.
            If Bal_Linea("TSNBAL") = "S" Then
                Heading.Mode = 0  ' Cabecera
                Heading.Number = 1   ' Número de cabecera
                Heading.FHeading1 = Bal_Linea("CL01BAL")
                Heading.Heading1 = Bal_Linea("CT01BAL")
                Heading.FHeading2 = Bal_Linea("CL02BAL")
                Heading.Heading2 = Bal_Linea("CT02BAL")
                Heading.FHeading3 = Bal_Linea("CL03BAL")
                Heading.Heading3 = Bal_Linea("CT03BAL")
                Heading.FHeading4 = Bal_Linea("CL04BAL")
                Heading.Heading4 = Bal_Linea("CT04BAL")
                Heading.FHeading5 = Bal_Linea("CL05BAL")
                Heading.Heading5 = Bal_Linea("CT05BAL")
                Heading.FLegend1 = Bal_Linea("PL01BAL")
                Heading.Legend1 = Bal_Linea("PT01BAL")
                Heading.FLegend2 = Bal_Linea("PL02BAL")
                Heading.Legend2 = Bal_Linea("PT02BAL")
                Heading.FLegend3 = Bal_Linea("PL03BAL")
                Heading.Legend3 = Bal_Linea("PT03BAL")
                Heading.FLegend4 = Bal_Linea("PL04BAL")
                Heading.Legend4 = Bal_Linea("PT04BAL")
                Heading.FLegend5 = Bal_Linea("PL05BAL")
                Heading.Legend5 = Bal_Linea("PT05BAL")
                iRes = EpelTest.Send_HeadingLegend(Heading)
                If iRes <> "0" Then
                    Informe("" & vbCrLf & "No se pudo enviar los datos de CABECERA y PIE del ticket " & vbCrLf & Epelsa_Err(iRes), False, True)
                Else
                    Informe("Enviados textos de CABECERA y PIE de ticket", False, True)
                End If
            End If
            ' Stamps the scale row with the send date, time and the Res summary, and saves it.
            ' Scales that were skipped or not found jump past this and keep their previous stamp.
            Bal_Linea("FUEBAL") = Dato_Especial("!HOY", "", "", True)
            Bal_Linea("HUEBAL") = Hora()
            Bal_Linea("DUEBAL") = Res
            Call Datos.Graba("BAL", Bal_Linea, "S")
            EpelTest.Reset()

' Both skip paths land here, so every scale still ends with a blank line in the report.
Siguiente_Balanza:
            ' ----------------- RESULTADO -----------------------------------------
            Informe(vbCrLf, False, True)

        Next Bal_Linea

        ' ------ BORRAR ESTADOS TRAS GRABAR ---------------------------------------------------------------------------------
        If Not Error_Envio_Basico And BorraEstados = "S" Then
            For Each Art_BALART In Articulos.Tables(0).Rows
                Call Datos.Sql("UPDATE ART SET ESTART = '' WHERE CODART = '" & Replace(Cadena(Art_BALART("CODART")), "'", "''") & "'", "", False, True)
            Next Art_BALART
        End If
        Cursor.Current = Cursors.Arrow
        Forms(Loc_IdPantalla).Panta.Msg1.Text = "Proceso finalizado"
        Forms(Loc_IdPantalla).Panta.Msg2.Text = "Proceso finalizado"

        Application.DoEvents()

        Cursor.Current = Cursors.Arrow
        ' The report file is opened in Notepad only in interactive runs, not when the routine runs
        ' as a task.
        If Not Ejecutando_Tarea Then
            Call Shell("NOTEPAD " & WsofysPath & "\INFORME.TXT", AppWinStyle.MaximizedFocus)
        End If

    End Sub

End Class
