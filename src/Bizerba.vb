''' <summary>
''' Exchanges data between the program's database and networked weighing scales through files in a
''' fixed folder and an external program started from a batch file. Each public routine loops over
''' the active scales of a code range in BAL and writes a per-scale XML configuration with
''' Bizerba_CambiaXML. It then normally drops a trigger file, starts the batch with that XML and
''' polls until the trigger disappears. Bizerba_Enviar_Datos writes the article file sent to the
''' scale, and Bizerba_Recoger_Productos imports the scale's product file into ART and FAM.
''' Bizerba_Recoger_Tickets turns ticket files into CAC header and DAC line documents with their
''' collections. BIZERBA.XML is shared state that is rewritten per scale and set back to placeholder
''' values after use.
''' </summary>
Module Bizerba

    ''' <summary>
    ''' Sends the article list to each active scale whose code lies between BalIni and BalFin.
    ''' IdPantalla picks the form whose Msg1/Msg2 labels show progress. EstArt optionally limits
    ''' articles by their ESTART value. BorraEstados "S" clears ESTART afterwards, but only when
    ''' every scale accepted its file. Each scale's outcome is written back to its BAL row.
    ''' </summary>
    Public Sub Bizerba_Enviar_Datos(ByVal IdPantalla As Int16, ByVal EstArt As String, ByVal BorraEstados As String, ByVal BalIni As String, ByVal BalFin As String)

        Dim LinP As String, i As Int16, WDirPath As String
        WDirPath = "C:\BIZERBA\BALANZAS\"

        Dim WDatosBal As Data.DataSet, R_Bal As Data.DataRow, Err As Boolean
        Dim WCadena As String, WResumen As String, R_Art As Data.DataRow, WPreArt As Double
        Dim WPreArt1 As Double, WPreArt2 As Double, WPreArt3 As Double, WPreArt4 As Double
        Dim WPre_Exp As Boolean
        Dim WEnvioOk As Boolean = True
        Dim WDatosArticulos As Data.DataSet, WSel As String
        Dim WDatosCliente As Data.DataSet, WCli As Double

        Dim WCond_Pipes As String, WSql_Ins As String
        ' When EstArt is empty no ESTART filter is added; otherwise Condicion_Pipes and Construct
        ' turn it into an extra SQL condition that is appended to the article query below.
        If Not Nada(EstArt, False) Then WCond_Pipes = Construct(Condicion_Pipes(EstArt), "ESTART", "A", False) Else WCond_Pipes = ""

        ' Starts with an empty result, so if no scale matches, the ESTART clean-up at the end runs
        ' over no rows instead of an unset data set.
        WSql_Ins = "SELECT * FROM ART WHERE 1=0"
        WDatosArticulos = sel(WSql_Ins)

        ' Only active scales of model BIZERBA are used; Construct adds the CODBAL range built from
        ' the text "BalIni:BalFin".
        WSel = "SELECT * FROM BAL WHERE MODBAL = 'BIZERBA' AND ACTBAL = 'S' " & Construct(BalIni + ":" + BalFin, "CODBAL", "A", False)
        WDatosBal = sel(WSel)


        For Each R_Bal In WDatosBal.Tables(0).Rows

            ' WResumen holds the text stored in DUEBAL for the current scale only, so it is
            ' cleared per scale.
            WResumen = ""
            Forms(IdPantalla).Panta.Msg1.Text = "Balanza ..." & R_Bal("CODBAL") & "-" & R_Bal("DESBAL")
            Forms(IdPantalla).Panta.Msg2.Text = "Enviando artículos a " & R_Bal("DESBAL")
            Application.DoEvents()
            Cursor.Current = Cursors.WaitCursor

            'Copio la configuración del terminal
            If Not Existe_fic(WDirPath & "BIZERBA" & R_Bal("CODBAL") & ".XML") Then
                ' The per-scale file BIZERBA<CODBAL>.XML is built only once. Bizerba_CambiaXML
                ' fills the template into BIZERBA.XML with this scale's code, DNSBAL address and
                ' PUEBAL port, and that file is copied. BIZERBA.XML is then rewritten with
                ' placeholder values. An existing per-scale file is reused as it is, so later
                ' changes to DNSBAL or PUEBAL only take effect once that file is gone.
                Bizerba_CambiaXML(R_Bal("CODBAL"), R_Bal("DNSBAL"), R_Bal("PUEBAL"))
                If Existe_fic(WDirPath & "BIZERBA.XML") Then
                    FileCopy(WDirPath & "BIZERBA.XML", WDirPath & "BIZERBA" & R_Bal("CODBAL") & ".XML")
                End If
                Bizerba_CambiaXML("00", "0.0.0.0", "0")
            End If

            ' The same article query runs for every scale. It requires a CO1ART that, with "PLU"
            ' removed, is numeric and at most six characters long, excludes article "-", and
            ' applies the optional ESTART filter. For example CO1ART "PLU1234" passes as 1234.
            WSel = "SELECT * FROM ART WHERE ISNULL(CO1ART,'') <> '' AND LEN(REPLACE(CO1ART,'PLU','')) <= 6 AND ISNUMERIC(REPLACE(CO1ART,'PLU','')) = 1 AND CODART NOT IN ('-') " & WCond_Pipes & " ORDER BY DESART"

            WDatosArticulos = sel(WSel)

            ' Product_enviar.txt in the TO BIZERBA folder is rewritten from scratch for each scale
            ' through file number 1, which must be free at this point. It gets one pipe-separated
            ' line per article.
            FileOpen(1, WDirPath & "TO BIZERBA\Product_enviar.txt", OpenMode.Output)

            For Each R_Art In WDatosArticulos.Tables(0).Rows

                QuitarNulos(R_Art)

                WCadena = ""

                ' The line is built field by field in a fixed order, each field ending with a
                ' pipe, so inserting or dropping a field shifts every field after it.
                WCadena = WCadena & "0|"

                ' The PLU is written twice without its prefix: CO1ART "PLU123" gives "123|123|".
                WCadena = WCadena & Replace(R_Art("CO1ART"), "PLU", "") & "|" & Replace(R_Art("CO1ART"), "PLU", "") & "|"

                WCadena = WCadena & "1|"

                WCadena = WCadena & R_Art("FAMART") & "|"


                WCadena = WCadena & "0|"

                ' Without a client on the scale (CLIBAL empty), the price is the article column
                ' chosen by PVPBAL; for example PVPBAL 3 reads PV3ART. With a client, Precios
                ' works out that client's price, and if the client cannot be read the tariff
                ' column is used instead.
                If Nada(R_Bal("CLIBAL"), True) Then

                    WPreArt = R_Art.Item("PV" & R_Bal("PVPBAL") & "ART")

                Else

                    'precio de cliente/producto
                    WDatosCliente = Get_Cli(Err, R_Bal("CLIBAL"))

                    If Not Err Then

                        ' Precios receives the article's six tariff prices, VAT type, units and
                        ' discount together with the client's TARCLI and TTACLI. Only WPreArt is
                        ' read after the call.
                        Call Precios("E", R_Art("CODART"), WCli, WDatosCliente.Tables(0).Rows(0).Item("CODCLI"), CStr(Today), "", "ALB", 0, R_Art("PROART"), R_Art("FAMART"), R_Art("PV1ART"), R_Art("PV2ART"), R_Art("PV3ART"), R_Art("PV4ART"), R_Art("PV5ART"), R_Art("PV6ART"), R_Art("IVAART"), R_Art("UNCART"), R_Art("DT1ART"), WDatosCliente.Tables(0).Rows(0).Item("TARCLI"), WDatosCliente.Tables(0).Rows(0).Item("TTACLI"), WPreArt, WPreArt1, WPreArt2, WPreArt3, WPreArt4, WPre_Exp, "", cadena(R_Art("IOFART")), cadena(R_Art("FOFART")), 1, -1, False, 0, "", "")

                    Else
                        WPreArt = R_Art.Item("PV" & R_Bal("PVPBAL") & "ART")
                    End If

                End If

                'Venta sin Iva?
                If Par("IVAPREC") <> "I" Then
                    ' When IVAPREC is not "I", stored prices exclude VAT, so the rate chosen by
                    ' IVAART (parameters IV1 to IV5) is added before sending. Example: 10.00 with
                    ' IV1 = 21 becomes 12.10, and F_Redon is then given a step of 1/10^REDART,
                    ' which is 0.01 when REDART is 2. An IVAART outside 1 to 5 leaves the price
                    ' unchanged, but it is still rounded.
                    Select Case R_Art("IVAART")
                        Case "1"
                            WPreArt *= 1 + Par("IV1") / 100
                        Case "2"
                            WPreArt *= 1 + Par("IV2") / 100
                        Case "3"
                            WPreArt *= 1 + Par("IV3") / 100
                        Case "4"
                            WPreArt *= 1 + Par("IV4") / 100
                        Case "5"
                            WPreArt *= 1 + Par("IV5") / 100

                    End Select
                    WPreArt = Valor_00(F_Redon(WPreArt, 1 / (10 ^ R_Art("REDART"))))
                End If

                ' The price goes through Formato_Cobol with the arguments 5 and 2; it is the only
                ' field taken from the price calculation.
                WCadena = WCadena & Formato_Cobol(WPreArt, 5, 2) & "|"

                WCadena = WCadena & "0|"  'tipo venta Pesar

                WCadena = WCadena & "0|" 'Tipo de Identificador

                WCadena = WCadena & "0|" 'Varias Unidades por peso

                WCadena = WCadena & "0|" 'Tara

                WCadena = WCadena & "0|" 'Nombre del ingrediente

                ' And binds tighter than Or. The price is therefore locked when TE1ART contains
                ' "NO COBRADO", or for every article under MANOS, or under RALVAVIA only when the
                ' PLU without "PLU" lies between "999000" and "999999". That range test compares
                ' text, not numbers.
                If InStr(R_Art("TE1ART"), "NO COBRADO") > 0 Or Empresa("MANOS") Or Empresa("RALVAVIA") And Replace(R_Art("CO1ART"), "PLU", "") >= "999000" And Replace(R_Art("CO1ART"), "PLU", "") <= "999999" Then
                    WCadena = WCadena & "1|" 'Precio Bloqueado
                Else
                    WCadena = WCadena & "0|" 'Precio Bloqueado
                End If

                WCadena = WCadena & "1|" 'Venta para Congelar

                ' KOUART "U" marks a unit sale and any other value a weighed sale; they are sent
                ' as 1 and 0.
                If R_Art("KOUART") = "U" Then
                    WCadena = WCadena & "1|" 'Tipo de venta U
                Else
                    WCadena = WCadena & "0|" 'Tipo de venta K
                End If

                ' Under PRILAREN, VAT type 5 is sent as 4. The change is made only to the
                ' in-memory row, since nothing in this routine saves the article.
                If Empresa("PRILAREN") Then
                    If R_Art("IVAART") = "5" Then R_Art("IVAART") = "4"
                End If
                WCadena = WCadena & R_Art("IVAART") & "|" 'Tipo de IVA
                WCadena = WCadena & R_Art("TE1ART") & "|" 'Texto adicional

                ' After each line the labels are refreshed, and DoEvents lets the form repaint
                ' while a long list is written.
                PrintLine(1, WCadena)
                Forms(IdPantalla).Panta.Msg1.Text = "Balanza " & R_Bal("CODBAL") & "-" & R_Bal("DESBAL")
                Forms(IdPantalla).Panta.Msg2.Text = "Enviando artículo " & R_Art("DESART")
                Application.DoEvents()
                Cursor.Current = Cursors.WaitCursor
            Next
            ' File 1 is closed before the trigger is created, so the article file is complete when
            ' the external program starts.
            FileClose(1)

            ' enviar.txt is created empty as a trigger. The wait loop below treats its
            ' disappearance as the sign that the external program has taken the articles.
            FileOpen(1, WDirPath & "TO BIZERBA\enviar.txt", OpenMode.Output)
            FileClose(1)

            ' The batch file is created only if it is missing. It runs the executable in the same
            ' folder with -config and the XML path passed as its first argument.
            If Not Existe_fic("C:\BIZERBA\BALANZAS\BIZERBASOFYS.BAT") Then
                FileOpen(1, "C:\BIZERBA\BALANZAS\BIZERBASOFYS.BAT", OpenMode.Output)
                PrintLine(1, "C:\BIZERBA\BALANZAS\bizerba.exe -config %1")
                FileClose(1)
            End If

            ' A new process is started per scale with BIZERBA<CODBAL>.XML as its argument. It is
            ' never waited on; it is only asked to close its main window once the polling ends.
            Dim P As New System.Diagnostics.Process()
            P.StartInfo.FileName = "C:\BIZERBA\BALANZAS\BIZERBASOFYS.BAT"
            ' La ruta va entre comillas: sin ellas el arranque por el shell de Mono le quita las barras
            P.StartInfo.Arguments = """C:\BIZERBA\BALANZAS\BIZERBA" & R_Bal("CODBAL") & ".XML"""
            P.StartInfo.WindowStyle = ProcessWindowStyle.Normal
            P.Start()

            ' Polls up to 100 times with a Retardo(10) pause between checks, and stops early as
            ' soon as enviar.txt is gone.
            i = 1

            While Existe_fic(WDirPath & "TO BIZERBA\enviar.txt") And i <= 100
                Forms(IdPantalla).Panta.Msg2.Text = "Conectando con balanza " & R_Bal("CODBAL") & "-" & R_Bal("DESBAL") & "... Intento- " & i
                Application.DoEvents()
                Cursor.Current = Cursors.WaitCursor
                i = i + 1
                Retardo(10)
            End While
            ' Either file left behind counts as a failed transfer. The failure is logged with the
            ' scale's address and noted in DUEBAL. It also clears WEnvioOk, which blocks the
            ' ESTART clean-up for the whole run even if other scales succeeded.
            If Existe_fic(WDirPath & "TO BIZERBA\enviar.txt") Or Existe_fic(WDirPath & "TO BIZERBA\Product_enviar.txt") Then
                Depura("No pudo enviar el fichero de Productos. " & WDirPath & "TO BIZERBA\Product_enviar.txt   IP:" & R_Bal("DNSBAL"))
                WResumen = WResumen & "No pudo enviar el fichero de Productos."
                P.CloseMainWindow()
                WEnvioOk = False
            Else

                P.CloseMainWindow()

                ' On success the count reported is the number of rows selected, which equals the
                ' number of lines written for this scale.
                WResumen = WResumen & "Enviados " & WDatosArticulos.Tables(0).Rows.Count & " artículos" & vbCrLf
            End If
            ' FUEBAL, HUEBAL and DUEBAL are updated for every scale, whether or not the transfer
            ' worked, and saved with Graba mode "S".
            R_Bal("FUEBAL") = Dato_Especial("!HOY")
            R_Bal("HUEBAL") = Hora()
            R_Bal("DUEBAL") = WResumen
            Graba("BAL", R_Bal, "S")
        Next

        ' The clean-up uses the rows of the last article query. Those rows are the same for every
        ' scale, because the query does not depend on the scale; with no matching scales they are
        ' the empty set from the start. Codes are quoted with doubled apostrophes.
        If BorraEstados = "S" And WEnvioOk Then
            For Each R_Borrar As Object In WDatosArticulos.Tables(0).Rows
                Sql("UPDATE ART SET ESTART = '' WHERE CODART = '" & Replace(Cadena(R_Borrar.Item("CODART")), "'", "''") & "'")
            Next
        End If

        ' Glo_No_Hagas_El_1 is set only when the routine runs outside Ejecutando_Tarea.
        If Not Ejecutando_Tarea Then Glo_No_Hagas_El_1 = True

    End Sub


    ''' <summary>
    ''' Imports the product master of each active scale in the code range into ART. Articles are
    ''' matched by PLU, missing ones are created with an automatic code, and family, price, sale
    ''' type and text are overwritten from the scale. Missing families are created. The number of
    ''' new articles goes to the report, and each received file is archived with a timestamp.
    ''' </summary>
    Public Sub Bizerba_Recoger_Productos(ByVal IdPantalla As Int16, ByVal BalIni As String, ByVal BalFin As String)

        Dim i As Int16, WLineaArray() As String, WDirPath As String
        Dim Rado_Art As Double, W_Long As Double, WSel As String
        Dim WNArt As Int32 = 0

        WDirPath = "C:\BIZERBA\BALANZAS\"

        Dim WDatosBal As Data.DataSet, R_Bal As Data.DataRow
        Dim R_Art As Data.DataRow, WDatosArticulo As Data.DataSet

        WSel = "SELECT * FROM BAL WHERE MODBAL = 'BIZERBA' AND ACTBAL = 'S' " & Construct(BalIni + ":" + BalFin, "CODBAL", "A", False)
        WDatosBal = sel(WSel)

        For Each R_Bal In WDatosBal.Tables(0).Rows

            Forms(IdPantalla).Panta.Msg1.Text = "Balanza ..." & R_Bal("CODBAL") & "-" & R_Bal("DESBAL")
            Forms(IdPantalla).Panta.Msg2.Text = "Recogiendo datos maestros de " & R_Bal("DESBAL")
            Application.DoEvents()
            Cursor.Current = Cursors.WaitCursor


            ' Old Department_.txt, Product_.txt and Text_.txt files are deleted first, so a
            ' Product_.txt found later can only come from this scale's transfer.
            If Existe_fic(WDirPath & "TO HOST\Department_.txt") Then Kill(WDirPath & "TO HOST\Department_.txt")
            If Existe_fic(WDirPath & "TO HOST\Product_.txt") Then Kill(WDirPath & "TO HOST\Product_.txt")
            If Existe_fic(WDirPath & "TO HOST\Text_.txt") Then Kill(WDirPath & "TO HOST\Text_.txt")

            'Copio la configuración del terminal
            Bizerba_CambiaXML(R_Bal("CODBAL"), R_Bal("DNSBAL"), R_Bal("PUEBAL"))
            ' BIZERBA.XML has just been rewritten for this scale. When the per-scale file is
            ' missing, the block repeats that, copies the result and resets the shared file;
            ' otherwise BIZERBA.XML keeps this scale's values until the reset after the loop.
            If Not Existe_fic(WDirPath & "BIZERBA" & R_Bal("CODBAL") & ".XML") Then
                Bizerba_CambiaXML(R_Bal("CODBAL"), R_Bal("DNSBAL"), R_Bal("PUEBAL"))
                If Existe_fic(WDirPath & "BIZERBA.XML") Then
                    FileCopy(WDirPath & "BIZERBA.XML", WDirPath & "BIZERBA" & R_Bal("CODBAL") & ".XML")
                End If
                Bizerba_CambiaXML("00", "0.0.0.0", "0")
            End If

            ' Without a per-scale XML no transfer is started. Because Product_.txt was deleted
            ' above, the open further down then fails and the scale is skipped.
            If Existe_fic(WDirPath & "BIZERBA" & R_Bal("CODBAL") & ".XML") Then
                ' recuperardatos.txt is the request trigger for this direction. If opening it
                ' fails, the empty nested loops only spend time as a pause, and the routine still
                ' goes on to start the program.
                Try
                    FileOpen(1, WDirPath & "TO HOST\recuperardatos.txt", OpenMode.Output)
                Catch ex As Exception
                    For t As Integer = 1 To 10000
                        For e As Integer = 1 To 10000
                            For u As Integer = 1 To 10
                            Next
                        Next
                    Next
                End Try
                FileClose(1)

                If Not Existe_fic("C:\BIZERBA\BALANZAS\BIZERBASOFYS.BAT") Then
                    FileOpen(1, "C:\BIZERBA\BALANZAS\BIZERBASOFYS.BAT", OpenMode.Output)
                    PrintLine(1, "C:\BIZERBA\BALANZAS\bizerba.exe -config %1")
                    FileClose(1)
                End If

                Dim P As New System.Diagnostics.Process()
                P.StartInfo.FileName = "C:\BIZERBA\BALANZAS\BIZERBASOFYS.BAT"
                P.StartInfo.Arguments = """C:\BIZERBA\BALANZAS\BIZERBA" & R_Bal("CODBAL") & ".XML"""
                P.StartInfo.WindowStyle = ProcessWindowStyle.Normal
                P.Start()

                i = 1
                ' Same polling as when sending: up to 100 checks with Retardo(10), ending as soon
                ' as the trigger is gone.
                While Existe_fic(WDirPath & "TO HOST\recuperardatos.txt") And i <= 100
                    Forms(IdPantalla).Panta.Msg2.Text = "Conectando con balanza " & R_Bal("CODBAL") & "-" & R_Bal("DESBAL") & "... Intento- " & i
                    Application.DoEvents()
                    Cursor.Current = Cursors.WaitCursor
                    i = i + 1
                    Retardo(10)
                End While

                ' Success is judged by the arrival of Product_.txt, not by the trigger. Without
                ' that file the failure is logged and the next scale is taken; this routine never
                ' updates BAL.
                If Not Existe_fic(WDirPath & "TO HOST\Product_.txt") Then
                    P.CloseMainWindow()
                    Depura("No pudo recibir el fichero de Productos. " & WDirPath & "TO HOST\Product_.txt   IP:" & R_Bal("DNSBAL"))
                    Continue For
                Else
                    P.CloseMainWindow()
                End If

            End If

            ' A failed open spends the same pause, is logged, and moves on to the next scale.
            Try
                FileOpen(1, WDirPath & "TO HOST\Product_.txt", OpenMode.Input)
            Catch ex As Exception
                For t As Integer = 1 To 10000
                    For e As Integer = 1 To 10000
                        For u As Integer = 1 To 10
                        Next
                    Next
                Next
                Depura("No pudo abrir el fichero de Productos. " & WDirPath & "TO HOST\Product_.txt   IP:" & R_Bal("DNSBAL"))
                Continue For
            End Try

            Informe("*** RECOGER ARTÍCULOS", True, True)
            While Not EOF(1)
                ' Fields are used by position: index 3 is the PLU, 5 the family, 7 the price in
                ' cents, 15 the sale type and 17 the text.
                WLineaArray = Get_Campos(LineInput(1))

                ' Articles are matched on CO1ART with "PLU" removed, so "PLU123" and "123" both
                ' match a scale PLU of 123. Only the first row found is updated.
                WSel = "SELECT CODART,CO1ART,FAMART,PV1ART,KOUART,IVAART,DESART,TE1ART FROM ART WHERE REPLACE(CO1ART,'PLU','') = '" & Replace(WLineaArray(3), "'", "''") & "'"
                WDatosArticulo = sel(WSel)

                If WDatosArticulo.Tables(0).Rows.Count = 0 Then

                    R_Art = New_row("ART")

                    R_Art = Valores_Defecto_Fic(R_Art)

                    ' The new code follows the CODARTAUTO pattern: each "n" becomes the SQL
                    ' single-character wildcard, and the next code is the highest numeric code of
                    ' that length plus one. Example: pattern "nnnnn" with a maximum of "00041"
                    ' gives 42, formatted with the mask "00000" as "00042".
                    W_Long = Len(Par("CODARTAUTO"))
                    Dim Patron As String
                    Patron = Replace(Par("CODARTAUTO"), "n", "_")
                    Rado_Art = CDbl(Valor(cadena(sel("SELECT MAX(CODART) FROM ART WHERE LEN(CODART) = " & W_Long & " AND CODART LIKE '" & Patron & "' AND ISNUMERIC(CODART) = 1").Tables(0).Rows(0).Item(0))))
                    Rado_Art = Rado_Art + 1
                    R_Art("CODART") = formato(Rado_Art, Replace(Space(Len(Par("CODARTAUTO"))), " ", "0"))

                    ' Under RALVAVIA the PLU is stored with the "PLU" prefix, which is the form
                    ' both the send query and the lookup above strip off.
                    If Empresa("RALVAVIA") Then
                        R_Art("CO1ART") = "PLU" + WLineaArray(3)
                    Else
                        R_Art("CO1ART") = WLineaArray(3)
                    End If
                    ' Only new articles get a description, cleaned by Quitar_Caracteres_Bizerba
                    ' and cut to the length of DESART; existing descriptions are kept.
                    R_Art("DESART") = Mid(Quitar_Caracteres_Bizerba(WLineaArray(17)), 1, Lon_Campo("DESART"))

                    ' WNArt counts created articles only, summed over all scales.
                    WNArt = WNArt + 1
                Else

                    R_Art = WDatosArticulo.Tables(0).Rows(0)
                End If

                Forms(IdPantalla).Panta.Msg2.Text = "Cargando artículo " & R_Bal("CODBAL") & "-" & R_Bal("DESBAL") & "... " & WLineaArray(3)
                Application.DoEvents()
                Cursor.Current = Cursors.WaitCursor


                ' The scale's family replaces FAMART on new and existing articles alike. A missing
                ' family is first created with a fixed name, so the article always refers to an
                ' existing family.
                R_Art("FAMART") = WLineaArray(5)

                If Not Existe_Fam(R_Art("FAMART")) Then
                    Dim R_Fam As Data.DataRow
                    R_Fam = New_row("FAM")
                    R_Fam("CODFAM") = R_Art("FAMART")
                    R_Fam("NOMFAM") = "CREADO AUTOMATICAMENTE"
                    QuitarNulos(R_Fam)
                    Graba("FAM", R_Fam)
                End If

                ' The price arrives in cents: "1250" becomes 12.5 in PV1ART.
                R_Art("PV1ART") = Valor(WLineaArray(7)) / 100

                ' Sale type "2" means a unit sale; any other value is stored as weighed (K).
                If WLineaArray(15) = "2" Then
                    R_Art("KOUART") = "U"
                Else
                    R_Art("KOUART") = "K"
                End If
                ' TE1ART gets the raw, uncleaned field 17, cut to the length of DESART rather than
                ' of its own column.
                R_Art("TE1ART") = Mid(WLineaArray(17), 1, Lon_Campo("DESART"))

                QuitarNulos(R_Art)
                Graba("ART", R_Art)
            End While
            FileClose(1)


            ' The processed file is kept as TO HOST\BALANZA<CODBAL>\Product_<yyyyMMddHHmmss>.txt;
            ' the original stays in TO HOST until the next run deletes it.
            If Not Existe_dir(WDirPath & "TO HOST\BALANZA" & R_Bal("CODBAL")) Then MkDir(WDirPath & "TO HOST\BALANZA" & R_Bal("CODBAL"))
            FileCopy(WDirPath & "TO HOST\Product_.txt", WDirPath & "TO HOST\BALANZA" & R_Bal("CODBAL") & "\Product_" & Format(Date.Now, "yyyyMMddHHmmss") & ".txt")
        Next

        Informe("ARTÍCULOS CREADOS: " & WNArt, False, True)

        ' BIZERBA.XML keeps the last scale's values during the loop and is set back to
        ' placeholders only here.
        Bizerba_CambiaXML("00", "0.0.0.0", "0")

        If Not Ejecutando_Tarea Then
            Glo_No_Hagas_El_1 = True
            ' Outside a scheduled task, the report file is opened in Notepad.
            Shell("NOTEPAD " + WsofysPath + "\INFORME.TXT", AppWinStyle.MaximizedFocus)
        End If

    End Sub

    ''' <summary>
    ''' Imports sales tickets from each active scale in the code range. Unless Comprueba is "S", the
    ''' scale is first asked to deliver its ticket files. Every extension-less file in
    ''' TICKETS\BALANZA&lt;CODBAL&gt; is then backed up, read line by line into CAC headers and DAC
    ''' lines, and renamed to .bak. After all scales, manufacturing parts are generated for the date
    ''' range of the accepted tickets.
    ''' </summary>
    Public Sub Bizerba_Recoger_Tickets(ByVal IdPantalla As Int16, ByVal BalIni As String, ByVal BalFin As String, ByVal Comprueba As String)


        Dim WDirPath As String
        Dim WCadena As String, WLineaArray() As String
        ' Column list used for every article lookup on a ticket line; a null DT1ART is read as 0,
        ' so Precios always gets a number.
        Dim WArtCompleto = "CODART,TE1ART,GLOART,UPCART,MEDART,EANART,DESART,ENVART,PROART,FAMART,PV1ART,PV2ART,PV3ART,PV4ART,PV5ART,PV6ART,IVAART,UNCART,ISNULL(DT1ART,0) AS DT1ART,IOFART,FOFART,SUBART"
        Dim WDia As String = "", WDiaF As String = ""


        Dim WDatosCliente As Data.DataSet, VCAC As Data.DataRow, VAGE As Data.DataSet
        Dim WDatosLote As Data.DataSet, WDatosArticulo As Data.DataSet, WDatosCab As Data.DataSet
        Dim WDatosBal As Data.DataSet, R_Bal As Data.DataRow, WLinA As Int32
        Dim WFecha As String, WBcoCaja As String
        Dim Lin_Especial() As Data.DataRow, W_Artes As Data.DataSet

        Dim F As Integer, WCli As Double, Error_Cliente As Boolean
        Dim WNro_Vuelta As Int32, WFechaFin As String
        Dim W_Precio As Double, W_Dto1 As Double, W_Dto2 As Double, W_Dto3 As Double, W_DtoPP As Double, W_Afecta_Ofertas As Boolean
        Dim Fichero() As String, D As Int16
        Dim WCodart As String = ""
        Dim Error_Proceso As Boolean, Nro_Error As Int16
        Dim DSAgentes As Data.DataSet
        Dim TotalTicketBalanza As Double
        Dim DTLot As Data.DataSet
        Dim WSel As String, W_Long As Double, WCompDatos As Data.DataSet, department3 As String, newF As String

        Dim R_CAC As Data.DataRow
        Dim R_DAC As Data.DataRow
        Dim R_Cli As Data.DataRow
        Dim R_Art As Data.DataRow

        WDirPath = "C:\BIZERBA\BALANZAS\"

        R_CAC = Nothing
        WDatosCliente = Nothing
        DSAgentes = Nothing

        TotalTicketBalanza = 0
        Dim Venta_No_Cobrada As Boolean = False
        Dim Duplicado As Boolean = False

        ' Articles listed in VI_CES_DES take their lot from the related MATDES material instead of
        ' from their own stock; the list is loaded once for all scales.
        WSel = "SELECT ARTCES, MATDES, CFACES FROM VI_CES_DES"
        W_Artes = sel(WSel)

        ' WFecha and WFechaFin hold the earliest and latest accepted ticket dates over all scales
        ' and feed Genera_Cfa_Ces at the end; while empty, no ticket has been accepted.
        WFechaFin = ""
        WFecha = ""

        Fichero = Nothing

        Informe("*** RECOGER TICKETS ***", True, True)

        WSel = "SELECT * FROM BAL WHERE MODBAL = 'BIZERBA' AND ACTBAL = 'S' " & Construct(BalIni + ":" + BalFin, "CODBAL", "A", False)
        WDatosBal = sel(WSel)

        For Each R_Bal In WDatosBal.Tables(0).Rows

            Informe("Balanza ..." & R_Bal("CODBAL") & "-" & R_Bal("DESBAL"), False, True)

            ' WNro_Vuelta counts accepted headers for this scale, and WCadena collects the
            ' missing-article notes that end up in DURBAL.
            WNro_Vuelta = 0
            WCadena = ""
            Forms(IdPantalla).Panta.Msg1.Text = "Balanza ..." & R_Bal("CODBAL") & "-" & R_Bal("DESBAL")
            Forms(IdPantalla).Panta.Msg2.Text = "Recogiendo tickets de " & R_Bal("CODBAL") & "-" & R_Bal("DESBAL")
            Application.DoEvents()
            Cursor.Current = Cursors.WaitCursor


            If Not Existe_dir(WDirPath & "TICKETS\BALANZA" & R_Bal("CODBAL")) Then MkDir(WDirPath & "TICKETS\BALANZA" & R_Bal("CODBAL"))

            ' With Comprueba "S" the scale is not contacted, and only files already in its folder
            ' are processed.
            If Comprueba <> "S" Then
                newF = Format(Date.Now, "yyyyMMddHHmmss")

                Bizerba_CambiaXML(R_Bal("CODBAL"), R_Bal("DNSBAL"), R_Bal("PUEBAL"))
                If Not Existe_fic(WDirPath & "BIZERBA" & R_Bal("CODBAL") & ".XML") Then
                    Bizerba_CambiaXML(R_Bal("CODBAL"), R_Bal("DNSBAL"), R_Bal("PUEBAL"))
                    If Existe_fic(WDirPath & "BIZERBA.XML") Then
                        FileCopy(WDirPath & "BIZERBA.XML", WDirPath & "BIZERBA" & R_Bal("CODBAL") & ".XML")
                    End If
                    Bizerba_CambiaXML("00", "0.0.0.0", "0")
                End If

                If Existe_fic(WDirPath & "BIZERBA" & R_Bal("CODBAL") & ".XML") Then

                    'Si existe recuperartickets no conectar
                    If Existe_fic(WDirPath & "TICKETS\BALANZA" & R_Bal("CODBAL") & "\recuperartickets.txt") Then
                        ' A leftover recuperartickets.txt means an earlier request never
                        ' completed. The scale is then skipped with a note in BAL instead of
                        ' starting another transfer.
                        R_Bal("FURBAL") = Dato_Especial("!HOY")
                        R_Bal("HURBAL") = Hora()
                        R_Bal("DURBAL") = "Existe el fichero recuperartickets.txt, NO SE INTENTA CONECTAR"
                        Graba("BAL", R_Bal, "S")
                        Informe("         EXISTE recuperartickets.txt, NO SE INTENTA CONECTAR ", False, True)
                        Continue For
                    End If


                    ' P counts polling attempts here; the process object is R.
                    Dim P As Int16 = 1
                    ' The request trigger sits inside the scale's own ticket folder, which is the
                    ' folder the rewritten ticket path in its XML points to.
                    Try
                        FileOpen(1, WDirPath & "TICKETS\BALANZA" & R_Bal("CODBAL") & "\recuperartickets.txt", OpenMode.Output)
                    Catch ex As Exception
                        For t As Integer = 1 To 10000
                            For en As Integer = 1 To 10000
                                For u As Integer = 1 To 10
                                Next
                            Next
                        Next
                    End Try
                    FileClose(1)
                    Depura("Llamada a recuperación de tickets")

                    If Not Existe_fic("C:\BIZERBA\BALANZAS\BIZERBASOFYS.BAT") Then
                        FileOpen(1, "C:\BIZERBA\BALANZAS\BIZERBASOFYS.BAT", OpenMode.Output)
                        PrintLine(1, "C:\BIZERBA\BALANZAS\bizerba.exe -config %1")
                        FileClose(1)
                    End If

                    Dim R As New System.Diagnostics.Process()
                    R.StartInfo.FileName = "C:\BIZERBA\BALANZAS\BIZERBASOFYS.BAT"
                    R.StartInfo.Arguments = """C:\BIZERBA\BALANZAS\BIZERBA" & R_Bal("CODBAL") & ".XML"""
                    R.StartInfo.WindowStyle = ProcessWindowStyle.Normal
                    R.Start()
                    P = 1

                    ' Polls up to 100 times with Retardo(10); Retardo(3) then adds a short pause
                    ' before the trigger is checked one last time.
                    While Existe_fic(WDirPath & "TICKETS\BALANZA" & R_Bal("CODBAL") & "\recuperartickets.txt") And P <= 100
                        Forms(IdPantalla).Panta.Msg2.Text = "Conectando con balanza " & R_Bal("CODBAL") & "-" & R_Bal("DESBAL") & "... Intento- " & P
                        Application.DoEvents()
                        Cursor.Current = Cursors.WaitCursor
                        P = P + 1
                        Retardo(10)
                    End While
                    Retardo(3)
                    ' A trigger that is still present means no connection. The error is reported
                    ' with the user and scale code, and the trigger is deleted so the check above
                    ' does not block the next run. BAL then records "NO SE PUDO CONECTAR" and the
                    ' scale is skipped.
                    If Existe_fic(WDirPath & "TICKETS\BALANZA" & R_Bal("CODBAL") & "\recuperartickets.txt") Then
                        Controla_Braletro(Glo_Usu & " ERROR EN RECOGER TICKETS BALANZA " & R_Bal("CODBAL"), "ERROR BALANZA")
                        Kill(WDirPath & "TICKETS\BALANZA" & R_Bal("CODBAL") & "\recuperartickets.txt")
                        R_Bal("FURBAL") = Dato_Especial("!HOY")
                        R_Bal("HURBAL") = Hora()
                        R_Bal("DURBAL") = "NO SE PUDO CONECTAR"
                        Graba("BAL", R_Bal, "S")
                        Informe("         NO SE PUDO CONECTAR ", False, True)
                        R.CloseMainWindow()
                        Continue For
                    Else
                        R.CloseMainWindow()
                    End If
                End If

            End If

            Depura("Finaliza llamada a recuperación de tickets")

            ReDim Fichero(0)
            ' The file list is used from index 1, so a result whose upper bound is 0 means there
            ' are no files. The "*." pattern asks for names without an extension, which leaves out
            ' the renamed .bak files.
            Fichero = Lista_Ficheros(WDirPath & "TICKETS\BALANZA" & R_Bal("CODBAL") & "\*.")

            ' newF is taken again here, so the backup folder is named after the moment the files
            ' are listed.
            newF = Format(Date.Now, "yyyyMMddHHmmss")
            If UBound(Fichero) > 0 Then
                Depura("Tickets para procesar : " & UBound(Fichero))
                MkDir(WDirPath & "TICKETS\BALANZA" & R_Bal("CODBAL") & "\" & newF)
            End If

            ' Every ticket file is first copied into the timestamped subfolder, and processing
            ' starts only once all the copies exist.
            For D = 1 To UBound(Fichero)

                FileCopy(WDirPath & "TICKETS\BALANZA" & R_Bal("CODBAL") & "\" & Fichero(D), WDirPath & "TICKETS\BALANZA" & R_Bal("CODBAL") & "\" & newF & "\" & Fichero(D))
                Forms(IdPantalla).Panta.Msg1.Text = "Balanza ..." & R_Bal("CODBAL") & "-" & R_Bal("DESBAL")
                Forms(IdPantalla).Panta.Msg2.Text = "Haciendo copia del ticket " & Fichero(D)
                Application.DoEvents()
                Cursor.Current = Cursors.WaitCursor

            Next

            Dim WBorrarSalidaProg As Boolean = True

            For D = 1 To UBound(Fichero)
                If Not Existe_fic(WDirPath & "TICKETS\BALANZA" & R_Bal("CODBAL") & "\" & newF & "\" & Fichero(D)) Then
                    WBorrarSalidaProg = False
                End If
            Next

            ' A single missing copy ends the whole routine through Exit Sub. The remaining scales,
            ' the BAL summary, the XML reset and the final generation steps are all skipped.
            If Not WBorrarSalidaProg Then
                MsgBox("AVISO: No se pudo hacer copia de los tickets" & vbCrLf & "Se interrumpirá la recepción")
                Exit Sub
            End If

            For D = 1 To UBound(Fichero)

                ' A file that cannot be opened is logged after the pause and keeps its name, so it
                ' is not renamed to .bak.
                Try
                    FileOpen(1, WDirPath & "TICKETS\BALANZA" & R_Bal("CODBAL") & "\" & Fichero(D), OpenMode.Input)

                Catch ex As Exception
                    For t As Integer = 1 To 10000
                        For e As Integer = 1 To 10000
                            For u As Integer = 1 To 10
                            Next
                        Next
                    Next
                    Depura("No se pudo abrir el fichero de tickets " & Fichero(D))
                    Continue For
                End Try

                ' The flag is reset per file and again at each header, so a "NO COBRADO" article
                ' only skips the collection of its own ticket at 965.
                Venta_No_Cobrada = False
                Duplicado = False

                While Not EOF(1)

                    WLineaArray = Get_Campos(LineInput(1))
                    ' Lines of a rejected duplicate ticket are ignored until the next header.
                    If Duplicado AndAlso WLineaArray(1) <> "1" Then Continue While

                    ' The record type is field 1. "1" starts a ticket, "2" is a sale line, "10000"
                    ' closes the ticket and "8" is ignored; any other type raises a message, and
                    ' reading then continues.
                    Select Case WLineaArray(1)

                        Case "1" 'Cabecera

                            Venta_No_Cobrada = False
                            Duplicado = False
                            R_CAC = New_row("CAC")

                            R_CAC("DOCCAC") = "TIC"
                            R_CAC("TIPCAC") = "0"
                            R_CAC("SERCAC") = cadena(R_Bal("SERBAL"))
                            R_CAC("ESTCAC") = "P"

                            ' EMPCAC joins the scale code with field 6. Numeric values are padded
                            ' to three digits ("02" and "7" give "02007"); other values are joined
                            ' with a dash ("02-A").
                            If IsNumeric(WLineaArray(6)) Then
                                R_CAC("EMPCAC") = R_Bal("CODBAL") & Format(Val(WLineaArray(6)), "000")
                            Else
                                R_CAC("EMPCAC") = R_Bal("CODBAL") & "-" & WLineaArray(6)
                            End If
                            R_CAC("CLICAC") = WLineaArray(7)
                            ' A client 0 from the scale is replaced by client 9998.
                            If R_CAC("CLICAC") = 0 Then R_CAC("CLICAC") = 9998

                            'Buscamos datos del cliente
                            WDatosCliente = Get_Cli(Error_Cliente, R_CAC("CLICAC"), "CODCLI,NOMCLI,IVACLI,REQCLI,AGECLI,DIXCLI,FPACLI,TARCLI,TTACLI")

                            ' An unknown client is created with default values and payment form
                            ' 11, then read again, so the fields below always come from the client
                            ' table.
                            If Error_Cliente Then
                                VCAC = Valores_Defecto_Fic(New_row("CLI"))
                                VCAC("CODCLI") = R_CAC("CLICAC")
                                VCAC("NOMCLI") = "CLIENTE DE BALANZA"
                                VCAC("CIFCLI") = "....."
                                VCAC("IVACLI") = "I"
                                VCAC("FPACLI") = 11
                                Crea_Cli(VCAC)
                                WDatosCliente = Get_Cli(Error_Cliente, R_CAC("CLICAC"))
                            End If

                            ' With IVAPREC "I" the ticket is always VAT-inclusive; otherwise the
                            ' client's VAT setting applies.
                            If Par("IVAPREC") = "I" Then
                                R_CAC("IVACAC") = "I"
                            Else
                                R_CAC("IVACAC") = WDatosCliente.Tables(0).Rows(0).Item("IVACLI")
                            End If

                            R_CAC("REQCAC") = WDatosCliente.Tables(0).Rows(0).Item("REQCLI")
                            R_CAC("AGECAC") = WDatosCliente.Tables(0).Rows(0).Item("AGECLI")
                            R_CAC("DIECAC") = WDatosCliente.Tables(0).Rows(0).Item("DIXCLI")
                            R_CAC("FPACAC") = WDatosCliente.Tables(0).Rows(0).Item("FPACLI")

                            ' Field 17 holds the start stamp and field 18 the end stamp.
                            ' Fecha_Bizerba and Hora_Bizerba split them into date text and an
                            ' hours.minutes number.
                            R_CAC("FECCAC") = Fecha_Bizerba(WLineaArray(17))
                            R_CAC("NRECAC") = ""
                            R_CAC("HORCAC") = Hora_Bizerba(WLineaArray(17))
                            R_CAC("HOECAC") = Hora_Bizerba(WLineaArray(17))      'ligado con LDP - VEN
                            R_CAC("HOFCAC") = Hora_Bizerba(WLineaArray(18))       'ligado con LDP - VEN
                            R_CAC("SRECAC") = WLineaArray(4)

                            ' The scale's own total, given in cents, is kept so the header can be
                            ' checked against it at the closing record.
                            TotalTicketBalanza = Valor(WLineaArray(12)) / 100

                            R_CAC("CAJCAC") = R_Bal("CAJBAL")

                            ' A ticket counts as a duplicate when a header already exists with the
                            ' same date, time, cash desk, SRECAC receipt number and empty NRECAC.
                            ' Reading the same file again therefore does not create the ticket
                            ' twice.
                            DSAgentes = sel("SELECT NUMCAC FROM CAC WHERE FECCAC = '" & Replace(CStr(R_CAC("FECCAC")), "'", "''") & "' " & "AND HORCAC = " & Valor_Update(R_CAC("HORCAC")) & " " & "AND CAJCAC = " & R_CAC("CAJCAC") & " " & "AND SRECAC = '" & Replace(R_CAC("SRECAC"), "'", "''") & "' " & "AND NRECAC = '" & R_CAC("NRECAC") & "'")

                            If DSAgentes.Tables(0).Rows.Count > 0 Then

                                Forms(IdPantalla).Panta.Msg2.Text = "Rechazando duplicado ..." & R_CAC("SRECAC")
                                Application.DoEvents()
                                Cursor.Current = Cursors.WaitCursor
                                ' Only the duplicate ticket is skipped; its lines are ignored
                                ' until the next header in this file.
                                Duplicado = True
                                Exit Select

                            End If

                            ' These comparisons run only for accepted headers, so rejected
                            ' duplicates do not widen the date range.
                            If IsDate(WFecha) = False Then WFecha = R_CAC("FECCAC")
                            If CDate(R_CAC("FECCAC")) < CDate(WFecha) Then WFecha = R_CAC("FECCAC")

                            If IsDate(WFechaFin) = False Then WFechaFin = R_CAC("FECCAC")
                            If CDate(R_CAC("FECCAC")) > CDate(WFechaFin) Then WFechaFin = CDate(R_CAC("FECCAC"))


                            ' The number comes from the counter and is raised one by one until no
                            ' TIC header of type 0 uses it.
                            R_CAC("NUMCAC") = Numero_Ticket_Bizerba()

                            While Existe_Cab(R_CAC("DOCCAC"), R_CAC("TIPCAC"), R_CAC("NUMCAC"), "E")

                                R_CAC("NUMCAC") = R_CAC("NUMCAC") + 1
                                Forms(IdPantalla).Panta.Msg2.Text = "Buscando hueco..." & R_CAC("NUMCAC")
                                Application.DoEvents()
                                Cursor.Current = Cursors.WaitCursor

                            End While
                            Forms(IdPantalla).Panta.Msg2.Text = "Creando ticket ..." & R_CAC("NUMCAC") & " " & D & "/" & UBound(Fichero)
                            Application.DoEvents()
                            Cursor.Current = Cursors.WaitCursor


                            QuitarNulos(R_CAC)

                            ' The header is saved at once with mode "A", before its lines, because
                            ' the lines and a later client change refer to it by number.
                            Graba("CAC", R_CAC, "A")
                            ' Line numbers restart for each ticket and advance by 10: 10, 20, 30.
                            WLinA = 0
                            WNro_Vuelta = WNro_Vuelta + 1


                        Case "2" 'Venta Normal

                            R_DAC = New_row("DAC")

                            R_DAC("DOCDAC") = R_CAC("DOCCAC")
                            R_DAC("TIPDAC") = R_CAC("TIPCAC")
                            R_DAC("CDCDAC") = R_CAC("NUMCAC")

                            WLinA = WLinA + 10
                            R_DAC("LINDAC") = WLinA

                            ' BALCO1ART decides whether the scale code is looked up as CO1ART
                            ' without "PLU" or directly as CODART. In the first case WCodart keeps
                            ' its previous value when nothing matches.
                            If Par("BALCO1ART") = "S" Then
                                'El código de la balanza es el Co1Art
                                WSel = "SELECT " & WArtCompleto & " FROM ART WHERE REPLACE(CO1ART,'PLU','') = '" & Replace(WLineaArray(7), "'", "''") & "'"
                                WDatosArticulo = sel(WSel)
                                If WDatosArticulo.Tables(0).Rows.Count Then WCodart = WDatosArticulo.Tables(0).Rows(0).Item("CODART")
                            Else
                                'El código de la balanza es el codart
                                WCodart = WLineaArray(7)
                                WSel = "SELECT " & WArtCompleto & " FROM ART WHERE CODART = '" & Replace(WCodart, "'", "''") & "'"
                                WDatosArticulo = sel(WSel)
                            End If

                            ' If nothing matched and the code is an EAN-13, Get_Art_Codigos
                            ' searches the article codes. Error_Cliente is reused as its error
                            ' flag, and on error an empty result sends the line into the creation
                            ' branch.
                            If WDatosArticulo.Tables(0).Rows.Count = 0 AndAlso Es_Ean13(WLineaArray(7)) Then

                                Dim WRadoNegativo As Double = 1

                                WDatosArticulo = Get_Art_Codigos(Error_Cliente, WLineaArray(7), WRadoNegativo, WArtCompleto)

                                If Not Error_Cliente Then
                                    If WDatosArticulo.Tables(0).Rows.Count Then WCodart = WDatosArticulo.Tables(0).Rows(0).Item("CODART")
                                Else
                                    WDatosArticulo = sel("SELECT " & WArtCompleto & " FROM ART WHERE 1=0")
                                End If

                            End If


                            ' An unknown article is created with the next automatic code, using
                            ' the same rule as Bizerba_Recoger_Productos. It gets a placeholder
                            ' description, its sale type from the weight field and its price from
                            ' field 11 in cents. The scale code goes into CO1ART (with "PLU" under
                            ' RALVAVIA) only when BALCO1ART is "S" and the code is not an EAN-13;
                            ' an EAN-13 goes into EANART.
                            If WDatosArticulo.Tables(0).Rows.Count = 0 Then 'No existe el Artículo crearlo


                                Dim Rado As Double


                                R_Art = New_row("ART")
                                R_Art = Valores_Defecto_Fic(R_Art)

                                W_Long = Len(Par("CODARTAUTO"))
                                Dim Patron As String
                                Patron = Replace(Par("CODARTAUTO"), "n", "_")
                                Rado = CDbl(Valor(cadena(sel("SELECT MAX(CODART) FROM ART WHERE LEN(CODART) = " & W_Long & " AND CODART LIKE '" & Patron & "' AND ISNUMERIC(CODART) = 1").Tables(0).Rows(0).Item(0))))
                                Rado = Rado + 1

                                R_Art("CODART") = formato(Rado, Replace(Space(Len(Par("CODARTAUTO"))), " ", "0"))
                                WCodart = R_Art("CODART")



                                R_Art("DESART") = "CREADO AUTOMATICAMENTE"

                                If WLineaArray(10) <> 0 Then
                                    R_Art("KOUART") = "K"
                                Else
                                    R_Art("KOUART") = "U"
                                End If

                                R_Art("PV1ART") = WLineaArray(11) / 100

                                If Par("BALCO1ART") = "S" Then
                                    If Not Es_Ean13(WLineaArray(7)) Then
                                        If Empresa("RALVAVIA") Then
                                            R_Art("CO1ART") = "PLU" + WLineaArray(7)
                                        Else
                                            R_Art("CO1ART") = WLineaArray(7)
                                        End If
                                    End If
                                End If

                                If Es_Ean13(WLineaArray(7)) Then R_Art("EANART") = WLineaArray(7)

                                QuitarNulos(R_Art)
                                Graba("ART", R_Art, "A")

                                ' The missing article is noted in DURBAL, in the report and in the
                                ' line's description.
                                WCadena = WCadena & "Artículo " & WCodart & " no existe" & vbCrLf
                                Informe("         Artículo " & WCodart & " NO EXISTE", False, True)
                                R_DAC("DESDAC") = "ARTÍCULO " & WCodart & " NO EXISTE"

                                ' The new article is read back with the full column list; if it
                                ' cannot be found, the line falls back to article "-".
                                WDatosArticulo = sel("SELECT " & WArtCompleto & " FROM ART WHERE CODART = '" & WCodart & "'")

                                If WDatosArticulo.Tables(0).Rows.Count = 0 Then
                                    WCodart = "-"
                                    WDatosArticulo = sel("SELECT " & WArtCompleto & " FROM ART WHERE CODART = '" & WCodart & "'")
                                End If

                            Else

                                R_DAC("DESDAC") = WDatosArticulo.Tables(0).Rows(0).Item("DESART")

                                ' A TE1ART starting with "NO COBRADO" marks the whole ticket, so
                                ' no collection is created at its closing record.
                                If Mid(cadena(WDatosArticulo.Tables(0).Rows(0).Item("TE1ART")), 1, 10) = "NO COBRADO" Then
                                    Venta_No_Cobrada = True
                                End If

                                ' A TE1ART of the form "CLIENTE:<code>" moves the ticket to that
                                ' client; for example "CLIENTE:123" gives client 123. A missing
                                ' client is created from the article's description. The header is
                                ' then saved again with mode "S", with AGECLI, DIXCLI and FPACLI
                                ' copied in.
                                If Mid(cadena(WDatosArticulo.Tables(0).Rows(0).Item("TE1ART")), 1, 8) = "CLIENTE:" Then
                                    department3 = Valor(Replace(cadena(WDatosArticulo.Tables(0).Rows(0).Item("TE1ART")), "CLIENTE:", ""))
                                    If Not Nada(department3, True) Then
                                        If Not Existe_Cli(department3) Then
                                            R_Cli = Valores_Defecto_Fic(New_row("CLI"))
                                            R_Cli("CODCLI") = department3
                                            R_Cli("NOMCLI") = WDatosArticulo.Tables(0).Rows(0).Item("DESART")
                                            R_Cli("RZSCLI") = WDatosArticulo.Tables(0).Rows(0).Item("DESART")
                                            R_Cli("CIFCLI") = "BALANZA"
                                            Crea_Cli(R_Cli)
                                        End If
                                        If Existe_Cli(department3) Then
                                            R_CAC("CLICAC") = department3
                                            WDatosCliente = Get_Cli(Error_Cliente, R_CAC("CLICAC"))
                                            R_CAC("AGECAC") = WDatosCliente.Tables(0).Rows(0).Item("AGECLI")
                                            R_CAC("DIECAC") = WDatosCliente.Tables(0).Rows(0).Item("DIXCLI")
                                            R_CAC("FPACAC") = WDatosCliente.Tables(0).Rows(0).Item("FPACLI")
                                            Graba("CAC", R_CAC, "S")
                                        End If
                                    End If
                                End If

                            End If

                            R_DAC("CODDAC") = WDatosArticulo.Tables(0).Rows(0).Item("CODART")

                            ' Field 11 is the price in cents: 350 becomes 3.50.
                            R_DAC("PREDAC") = WLineaArray(11) / 100

                            Nada(WLineaArray(20), True)

                            ' A non-zero field 10 is the weight in grams, so 1500 becomes 1.5 with
                            ' quantity 0; otherwise field 9 is the unit count and the weight is 0.
                            If WLineaArray(10) <> 0 Then
                                R_DAC("KOUDAC") = "K"
                                R_DAC("PESDAC") = WLineaArray(10) / 1000
                                R_DAC("CANDAC") = 0
                            Else
                                R_DAC("KOUDAC") = "U"
                                R_DAC("CANDAC") = WLineaArray(9)
                                R_DAC("PESDAC") = 0
                            End If

                            R_DAC("ALMDAC") = R_Bal("ALMBAL")

                            ' With OBLDCODOCU "S", the line takes CCOALM and FASALM from its
                            ' store, and if either is empty both become "00000". The same block is
                            ' repeated for the discount and adjustment lines.
                            If Par("OBLDCODOCU") = "S" Then
                                WCompDatos = sel("SELECT CCOALM, FASALM FROM ALM WHERE CODALM = " & R_DAC("ALMDAC"))
                                If WCompDatos.Tables(0).Rows.Count > 0 Then
                                    R_DAC("CCODAC") = cadena(WCompDatos.Tables(0).Rows(0).Item("CCOALM"))
                                    R_DAC("FASDAC") = cadena(WCompDatos.Tables(0).Rows(0).Item("FASALM"))
                                    If Nada(R_DAC("CCODAC"), 0) Or Nada(R_DAC("FASDAC"), 0) Then
                                        R_DAC("CCODAC") = "00000"
                                        R_DAC("FASDAC") = "00000"
                                    End If
                                End If
                            End If


                            ' Get_Ara is read with the line's current LOTDAC. The UPC comes from
                            ' it when USAUPCARA is "S" and the read succeeded; otherwise it comes
                            ' from the article.
                            WDatosLote = Get_Ara(Error_Proceso, R_DAC("CODDAC"), R_DAC("ALMDAC"), R_DAC("LOTDAC"), "UPCARA")

                            ' A weighed sale of an article measured in units gets quantity 1.
                            If R_DAC("KOUDAC") = "K" And cadena(WDatosArticulo.Tables(0).Rows(0).Item("MEDART")) = "U" Then
                                R_DAC("CANDAC") = 1
                            End If

                            If Par("USAUPCARA") = "S" Then
                                If Not Error_Proceso Then
                                    R_DAC("UPCDAC") = WDatosLote.Tables(0).Rows(0).Item("UPCARA")
                                End If
                            Else
                                R_DAC("UPCDAC") = WDatosArticulo.Tables(0).Rows(0).Item("UPCART")
                            End If

                            If Not Existe_Ara(R_DAC("CODDAC"), R_DAC("ALMDAC"), R_DAC("LOTDAC")) Then
                                Crea_Ara(R_DAC("CODDAC"), R_DAC("ALMDAC"), R_DAC("LOTDAC"))
                            End If


                            ' Precios works out the client's tariff price and three discounts for
                            ' this article. These are stored next to the scale's PREDAC, which is
                            ' kept.
                            Call Precios("E", WDatosArticulo.Tables(0).Rows(0).Item("CODART"), WCli, WDatosCliente.Tables(0).Rows(0).Item("CODCLI"), CStr(Today), "", "ALB", 0, WDatosArticulo.Tables(0).Rows(0).Item("PROART"), WDatosArticulo.Tables(0).Rows(0).Item("FAMART"), WDatosArticulo.Tables(0).Rows(0).Item("PV1ART"), WDatosArticulo.Tables(0).Rows(0).Item("PV2ART"), WDatosArticulo.Tables(0).Rows(0).Item("PV3ART"), WDatosArticulo.Tables(0).Rows(0).Item("PV4ART"), WDatosArticulo.Tables(0).Rows(0).Item("PV5ART"), WDatosArticulo.Tables(0).Rows(0).Item("PV6ART"), WDatosArticulo.Tables(0).Rows(0).Item("IVAART"), WDatosArticulo.Tables(0).Rows(0).Item("UNCART"), WDatosArticulo.Tables(0).Rows(0).Item("DT1ART"), WDatosCliente.Tables(0).Rows(0).Item("TARCLI"), WDatosCliente.Tables(0).Rows(0).Item("TTACLI"), W_Precio, W_Dto1, W_Dto2, W_Dto3, W_DtoPP, W_Afecta_Ofertas, "", cadena(WDatosArticulo.Tables(0).Rows(0).Item("IOFART")), cadena(WDatosArticulo.Tables(0).Rows(0).Item("FOFART")), 1, -1, False, 0, "", "")

                            R_DAC("PVPARTDAC") = W_Precio
                            R_DAC("DT1ARTDAC") = W_Dto1
                            R_DAC("DT2ARTDAC") = W_Dto2
                            R_DAC("DT3ARTDAC") = W_Dto3


                            QuitarNulos(R_DAC)

                            ' Total_Linea computes the line total with 2 decimals from the row
                            ' after QuitarNulos.
                            R_DAC("TOTDAC") = Total_Linea(R_DAC, "DAC", 2)


                            ' A negative scale total together with a positive computed total marks
                            ' a return. Quantity and weight are made negative and the total is
                            ' recomputed; for example quantity 2 becomes -2.
                            If Valor(WLineaArray(12)) < 0 And R_DAC("TOTDAC") > 0 Then

                                R_DAC("CANDAC") = -Math.Abs(R_DAC("CANDAC"))
                                R_DAC("PESDAC") = -Math.Abs(R_DAC("PESDAC"))

                                R_DAC("TOTDAC") = Total_Linea(R_DAC, "DAC", 2)

                            End If

                            'sacar los lotes disponibles
                            If Not Plu_Especial(cadena(WDatosArticulo.Tables(0).Rows(0).Item("TE1ART"))) Then
                                ' Lines whose TE1ART Plu_Especial accepts are not written at all.
                                ' With lots enabled, an empty lot and GLOART "S", articles without
                                ' a VI_CES_DES entry are passed to Linea_Segun_Lotes_Disponibles,
                                ' and no Graba follows here. Listed articles take the first
                                ' available lot of their MATDES material and are saved. All other
                                ' lines are saved as they are.
                                If Par("LOT") = "S" And R_DAC("LOTDAC") = "" And WDatosArticulo.Tables(0).Rows(0).Item("GLOART") = "S" Then
                                    Lin_Especial = W_Artes.Tables(0).Select("ARTCES = '" & R_DAC("CODDAC") & "'")
                                    If UBound(Lin_Especial) = -1 Then
                                        Linea_Segun_Lotes_Disponibles("DAC", R_DAC, R_CAC("FECCAC"))
                                    Else
                                        Busca_Lotes_Disponibles(Lin_Especial(0).Item("MATDES"), R_DAC("ALMDAC"), 0, 0, "", DTLot, "", R_CAC("FECCAC"), R_CAC("HORCAC"), "", "N", "")
                                        If DTLot.Tables(0).Rows.Count > 0 Then R_DAC("LOTDAC") = DTLot.Tables(0).Rows(0).Item("LOTARA")
                                        Graba("DAC", R_DAC, "A")

                                    End If
                                Else
                                    Graba("DAC", R_DAC, "A")
                                End If
                            End If

                            'Había devolución????
                            If Not Valor(WLineaArray(13)) < 0 Then Continue While

                            ' Only a negative field 13 adds a second line. It uses article "-"
                            ' named DESCUENTO, with price 1 and field 13 in cents as its quantity,
                            ' so -250 gives -2.50.
                            R_DAC = New_row("DAC")
                            R_DAC("DOCDAC") = R_CAC("DOCCAC")
                            R_DAC("TIPDAC") = R_CAC("TIPCAC")
                            R_DAC("CDCDAC") = R_CAC("NUMCAC")


                            WLinA = WLinA + 10
                            R_DAC("LINDAC") = WLinA

                            R_DAC("CODDAC") = "-"
                            R_DAC("DESDAC") = "DESCUENTO"
                            R_DAC("CANDAC") = WLineaArray(13) / 100
                            R_DAC("PREDAC") = 1
                            R_DAC("KOUDAC") = "U"
                            R_DAC("ALMDAC") = R_Bal("ALMBAL")
                            If Par("OBLDCODOCU") = "S" Then
                                WCompDatos = sel("SELECT CCOALM, FASALM FROM ALM WHERE CODALM = " & R_DAC("ALMDAC"))
                                If WCompDatos.Tables(0).Rows.Count > 0 Then
                                    R_DAC("CCODAC") = cadena(WCompDatos.Tables(0).Rows(0).Item("CCOALM"))
                                    R_DAC("FASDAC") = cadena(WCompDatos.Tables(0).Rows(0).Item("FASALM"))
                                    If Nada(R_DAC("CCODAC"), 0) Or Nada(R_DAC("FASDAC"), 0) Then
                                        R_DAC("CCODAC") = "00000"
                                        R_DAC("FASDAC") = "00000"
                                    End If
                                End If
                            End If
                            R_DAC("TOTDAC") = Total_Linea(R_DAC, "DAC", 2)
                            QuitarNulos(R_DAC)
                            Graba("DAC", R_DAC, "A")


                        Case "10000"

                            ' At the closing record the totals are first refreshed from the saved
                            ' lines, so the comparison uses current figures.
                            Call Actualiza_Totales_Doc("E", R_CAC("DOCCAC"), R_CAC("TIPCAC"), R_CAC("NUMCAC"))

                            'Chequeo total Cabecera
                            WDatosCab = sel("SELECT TOTCAC, IVACAC FROM CAC WHERE DOCCAC = '" & R_CAC("DOCCAC") & "' AND TIPCAC = '" & R_CAC("TIPCAC") & "' AND NUMCAC = " & R_CAC("NUMCAC"))

                            If WDatosCab.Tables(0).Rows.Count > 0 Then
                                ' For a VAT-inclusive ticket whose total differs from the scale's,
                                ' a CUADRE TICKET line priced at the scale total minus the
                                ' computed total is added after the highest line number, and the
                                ' totals are refreshed. Example: a scale total of 25.00 against a
                                ' computed 24.98 gives a line of 0.02.
                                If WDatosCab.Tables(0).Rows(0).Item("TOTCAC") <> TotalTicketBalanza AndAlso WDatosCab.Tables(0).Rows(0).Item("IVACAC") = "I" Then

                                    R_DAC = New_row("DAC")
                                    R_DAC("DOCDAC") = R_CAC("DOCCAC")
                                    R_DAC("TIPDAC") = R_CAC("TIPCAC")
                                    R_DAC("CDCDAC") = R_CAC("NUMCAC")

                                    R_DAC("LINDAC") = Valor(sel("SELECT 10+ISNULL(MAX(LINDAC),0) FROM DAC WHERE DOCDAC = '" & R_CAC("DOCCAC") & "' AND TIPDAC = '" & R_CAC("TIPCAC") & "' AND CDCDAC = " & R_CAC("NUMCAC")).Tables(0).Rows(0).Item(0))

                                    R_DAC("CODDAC") = "-"
                                    R_DAC("DESDAC") = "CUADRE TICKET"
                                    R_DAC("CANDAC") = 1
                                    R_DAC("PREDAC") = TotalTicketBalanza - WDatosCab.Tables(0).Rows(0).Item("TOTCAC")
                                    R_DAC("KOUDAC") = "U"
                                    R_DAC("ALMDAC") = R_Bal("ALMBAL")
                                    If Par("OBLDCODOCU") = "S" Then
                                        WCompDatos = sel("SELECT CCOALM, FASALM FROM ALM WHERE CODALM = " & R_DAC("ALMDAC"))
                                        If WCompDatos.Tables(0).Rows.Count > 0 Then
                                            R_DAC("CCODAC") = cadena(WCompDatos.Tables(0).Rows(0).Item("CCOALM"))
                                            R_DAC("FASDAC") = cadena(WCompDatos.Tables(0).Rows(0).Item("FASALM"))
                                            If Nada(R_DAC("CCODAC"), 0) Or Nada(R_DAC("FASDAC"), 0) Then
                                                R_DAC("CCODAC") = "00000"
                                                R_DAC("FASDAC") = "00000"
                                            End If
                                        End If
                                    End If
                                    QuitarNulos(R_DAC)

                                    R_DAC("TOTDAC") = Total_Linea(R_DAC, "DAC", 2)

                                    Graba("DAC", R_DAC, "A")

                                    Call Actualiza_Totales_Doc("E", R_CAC("DOCCAC"), R_CAC("TIPCAC"), R_CAC("NUMCAC"))

                                End If
                            End If

                            'Venta Rapel es una factura.. creamos el cobro
                            If R_CAC("FPACAC") = 11 Then

                                ' For payment form 11, one collection is created per ticket from
                                ' the first CAR record of the document. None is created when COB
                                ' already has one or when the ticket holds a NO COBRADO article.
                                WDatosCab = sel("SELECT CDCCOB FROM COB WHERE DOCCOB = '" & R_CAC("DOCCAC") & "' AND TIPCOB = '" & R_CAC("TIPCAC") & "' AND CDCCOB = " & R_CAC("NUMCAC"))

                                If WDatosCab.Tables(0).Rows.Count = 0 Then

                                    VAGE = sel("SELECT FECCAR,CLICAR,IMPCAR,AGECAR,JUSCAR,FEVCAR FROM CAR WHERE DOCCAR = '" & R_CAC("DOCCAC") & "' AND TIPCAR = '" & R_CAC("TIPCAC") & "' AND CDCCAR = " & R_CAC("NUMCAC"))

                                    ' The collection goes to cash "C" unless the ticket's CAJM row
                                    ' has a BCOCAJM value.
                                    WBcoCaja = "C" 'Caja 

                                    Dim DBcoCaja As Data.DataSet
                                    DBcoCaja = sel("SELECT BCOCAJM FROM CAJM WHERE CODCAJM = " & R_CAC("CAJCAC"))
                                    If DBcoCaja.Tables(0).Rows.Count > 0 Then
                                        If Not Nada(DBcoCaja.Tables(0).Rows(0).Item("BCOCAJM"), 0) Then WBcoCaja = DBcoCaja.Tables(0).Rows(0).Item("BCOCAJM")
                                    End If

                                    If VAGE.Tables(0).Rows.Count > 0 And Not (Venta_No_Cobrada) Then
                                        Nuevo_Cob_Pag("COB", R_CAC("DOCCAC"), R_CAC("TIPCAC"), R_CAC("NUMCAC"), "1", VAGE.Tables(0).Rows(0).Item("CLICAR"), VAGE.Tables(0).Rows(0).Item("FECCAR"), VAGE.Tables(0).Rows(0).Item("IMPCAR"), WBcoCaja, VAGE.Tables(0).Rows(0).Item("AGECAR"), cadena(VAGE.Tables(0).Rows(0).Item("JUSCAR")), "", 0, cadena(VAGE.Tables(0).Rows(0).Item("FEVCAR")), "1", "", Nro_Error, WDia, WDiaF, 0, 0, 0, R_CAC("CAJCAC"), R_CAC("HORCAC"))
                                    End If

                                End If

                            End If

                        Case "8"

                        Case Else

                            MsgBox("AVISO: Tipo de dato en fichero de tickets:" & WLineaArray(1) & ": no contemplado")


                    End Select

                End While
                FileClose(1)

                ' Processed files are renamed: "X" becomes "X.bak", or, when that name is taken,
                ' the first free name from "X.bak1" to "X.bak100". If all of those are taken, the
                ' file keeps its name.
                If Existe_fic(WDirPath & "TICKETS\BALANZA" & R_Bal("CODBAL") & "\" & Fichero(D) & ".bak") Then
                    For F = 1 To 100
                        If Not Existe_fic(WDirPath & "TICKETS\BALANZA" & R_Bal("CODBAL") & "\" & Fichero(D) & ".bak" & F) Then
                            Rename(WDirPath & "TICKETS\BALANZA" & R_Bal("CODBAL") & "\" & Fichero(D), WDirPath & "TICKETS\BALANZA" & R_Bal("CODBAL") & "\" & Fichero(D) & ".bak" & F)
                            Exit For
                        End If
                    Next
                Else
                    Rename(WDirPath & "TICKETS\BALANZA" & R_Bal("CODBAL") & "\" & Fichero(D), WDirPath & "TICKETS\BALANZA" & R_Bal("CODBAL") & "\" & Fichero(D) & ".bak")
                End If

            Next

            ' The BAL summary is written for every scale that reached the listing step, with the
            ' missing-article notes and the ticket count.
            WCadena = WCadena & "Recibidos " & WNro_Vuelta & " tickets / operaciones" & vbCrLf


            R_Bal("FURBAL") = Dato_Especial("!HOY")
            R_Bal("HURBAL") = Hora()
            R_Bal("DURBAL") = WCadena
            Graba("BAL", R_Bal, "S")

            Informe("      Tickets Creados: " & WNro_Vuelta, False, True)
        Next

        ' BIZERBA.XML is set back to placeholders once all scales are done.
        Bizerba_CambiaXML("00", "0.0.0.0", "0")

        Forms(IdPantalla).Panta.Msg1.Text = "Generando partes fabricación....Espere"
        Forms(IdPantalla).Panta.Msg2.Text = "Generando partes fabricación....Espere"
        Application.DoEvents()
        Cursor.Current = Cursors.Arrow

        ' Genera_Cfa_Ces runs only when at least one ticket was accepted, over the range from the
        ' earliest to the latest ticket date.
        If WFecha <> "" And WFechaFin <> "" Then Call Genera_Cfa_Ces(formato(WFecha, "dd/mm/yyyy"), formato(WFechaFin, "dd/mm/yyyy"), IdPantalla)

        Crea_Empleados_Cajas()


        Cursor.Current = Cursors.Arrow
        If Not Ejecutando_Tarea Then Shell("NOTEPAD " + WsofysPath + "\INFORME.TXT", AppWinStyle.MaximizedFocus)

        Forms(IdPantalla).Panta.Msg1.Text = "Proceso finalizado"
        Forms(IdPantalla).Panta.Msg2.Text = "Proceso finalizado"
        Application.DoEvents()
        Cursor.Current = Cursors.Arrow

    End Sub

    ''' <summary>
    ''' Cleans a description from the scale. It removes every "^5" and every literal backslash-n
    ''' pair, since VB does not treat "\n" as an escape, and then one leading semicolon. Example:
    ''' ";PAN^5" becomes "PAN".
    ''' </summary>
    Function Quitar_Caracteres_Bizerba(ByVal Txt As String) As String

        Txt = Replace(Txt, "^5", "")
        Txt = Replace(Txt, "\n", "")
        If Mid(Txt, 1, 1) = ";" Then
            Txt = Mid(Txt, 2, Len(Txt) - 1)
        End If
        Quitar_Caracteres_Bizerba = Txt
    End Function

    ''' <summary>
    ''' Turns a stamp whose first eight characters are year, month and day into day/month/year text;
    ''' characters after position 8 are ignored.
    ''' </summary>
    Function Fecha_Bizerba(ByVal Tira As String) As String
        Fecha_Bizerba = Mid(Tira, 7, 2) & "/" & Mid(Tira, 5, 2) & "/" & Mid(Tira, 1, 4)
    End Function

    ''' <summary>
    ''' Reads characters 9-10 as hours and 11-12 as minutes and returns hours plus minutes/100, so
    ''' "1435" in those positions gives 14.35. Non-numeric minutes make CDbl throw.
    ''' </summary>
    Function Hora_Bizerba(ByVal Tira As String) As Double
        Hora_Bizerba = CDbl(Val(Mid(Tira, 9, 2)) + Val(CDbl(Mid(Tira, 11, 2)) / 100))
    End Function


    ''' <summary>
    ''' Takes the next ticket number from Contador_Acu; the flag B that the call fills is not
    ''' examined.
    ''' </summary>
    Function Numero_Ticket_Bizerba() As Integer
        Dim B As Boolean
        Numero_Ticket_Bizerba = Contador_Acu(B, "", "G", 2)
    End Function


    Public Sub Bizerba_CambiaXML(ByVal Balanza As String, ByVal DireccionIP As String, ByVal Puerto As String)

        'Copia el fichero BIZERBA y lo modifica
        Dim ficherotXT As String, fichero As String
        fichero = "C:\BIZERBA\BALANZAS\BIZERBA_BRALETRO.XML"
        ficherotXT = "C:\BIZERBA\BALANZAS\BIZERBA.XML"

        If Not Existe_fic(fichero) Then
            MsgBox("AVISO: Es necesario el fichero " & fichero & vbCrLf & "Póngase en contacto con el servicio técnico de Braletro Informática")
            Exit Sub
        End If

        ' The template is read into a string and parsed from memory. With XmlResolver set to
        ' Nothing, no external entities or DTDs are fetched while loading.
        Dim sr As New System.IO.StreamReader(fichero)
        Dim Txt As String = sr.ReadToEnd()
        sr.Close()

        'Referenciamos un XML en memoria 
        Dim my_doc As New Xml.XmlDocument
        'Cargamos el XML en memoria 
        my_doc.Load(New Xml.XmlTextReader(New System.IO.StringReader(Txt)) With {.XmlResolver = Nothing})

        Dim Ch As Xml.XmlNode
        For Each Ch In my_doc.ChildNodes
            Recorre_Nodos_Bizerba(Ch.Name, Ch, Balanza, DireccionIP, Puerto)
        Next

        ' Saving overwrites BIZERBA.XML with the whole document each time.
        my_doc.Save(ficherotXT)
    End Sub

    ''' <summary>
    ''' Walks the tree depth-first and replaces node values that equal, ignoring case, the
    ''' template's ticket folder, "BALANZAXX" or "PUERTOXX". Only nodes in ChildNodes are visited,
    ''' so text inside elements changes but attribute values do not; elements have no value of their
    ''' own and never match. Example: Balanza "02" turns the ticket folder into
    ''' c:\bizerba\balanzas\tickets\BALANZA02\.
    ''' </summary>
    Private Sub Recorre_Nodos_Bizerba(ByVal WPath As String, ByRef XCh As Xml.XmlNode, ByVal Balanza As String, ByVal DireccionIP As String, ByVal Puerto As String)


        Dim Wpath_aux As String = WPath
        Dim W As Xml.XmlNode
        If XCh.ChildNodes.Count > 0 Then
            For Each W In XCh.ChildNodes
                If UCase(W.Value) = "C:\BIZERBA\BALANZAS\TICKETS\" Then W.Value = "c:\bizerba\balanzas\tickets\BALANZA" + Balanza + "\"
                If UCase(W.Value) = "BALANZAXX" Then W.Value = DireccionIP
                If UCase(W.Value) = "PUERTOXX" Then W.Value = Puerto
                Recorre_Nodos_Bizerba(Wpath_aux + "/" + W.Name, W, Balanza, DireccionIP, Puerto)
            Next
        End If

    End Sub

End Module
