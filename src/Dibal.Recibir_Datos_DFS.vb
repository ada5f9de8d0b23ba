' Imports sale tickets from a scale system reached through a linked server, fetching them with
' OPENQUERY and storing them as local CAC header and DAC line rows. The BAL row for the given
' store or scale holds the series, till, warehouse and the last imported IdTicket, so each run
' only fetches tickets after that one. Each new ticket gets a local number, a client (created if
' missing), its lines matched to ART articles, recalculated totals and a collection record. After
' the loop the last processed IdTicket is written back to BAL so the next run continues from
' there.
Partial Module Dibal


    ''' <summary>
    ''' Servidor is inserted unquoted into OPENQUERY as the linked server name. IdPantalla selects
    ''' the form whose Msg1/Msg2 labels show progress. Nt counts created tickets for the final
    ''' report.
    ''' </summary>
    Public Sub Recibir_Datos_DFS_MySQL(ByVal Servidor As String, ByVal Tienda As String, ByVal FecIni As String, ByVal FecFin As String, ByVal IdPantalla As Short)

        If Servidor = "" Then
            MsgBox("AVISO: Debe especificar la conexión al servidor en DNSBAL ")
            Exit Sub
        End If

        Dim DatosBal As DataSet
        Dim Ds As DataSet
        Dim Datos As DataSet
        Dim D As DataRow
        Dim L As DataRow
        Dim Ld As DataRow
        Dim DatosArt As DataSet
        Dim Bal As DataRow = Nothing

        Dim UltTic As String = ""
        Dim Cli As DataSet
        Dim Blq As String
        Dim SqlTxt As String
        Dim Err As Boolean

        Dim Nt As Short
        Dim Fwhe As String
        'Rellena ultimo ticket con BAL

        SqlTxt = "SELECT CODBAL, DESBAL, SERBAL, CAJBAL, ALMBAL, ULTTICBAL FROM BAL WHERE CODBAL = '" & Replace(Tienda, "'", "''") & "'"
        DatosBal = Sel(SqlTxt)
        ' Exiting here happens before any trigger is disabled, so nothing needs restoring.
        If DatosBal.Tables(0).Rows.Count = 0 Then
            MsgBox("Tienda o balanza " & Tienda & " no existe")
            Exit Sub
        End If
        Bal = DatosBal.Tables(0).Rows(0)

        ' Fills CO1ART with the integer value of all-digit codes; LEN <= 9 keeps the value below
        ' the INT limit (999999999 < 2147483647).
        If Empresa("FENBERA") Then Sql("UPDATE ART SET CO1ART = CAST(CODART AS INT) FROM ART WHERE ISNUMERIC(CODART) = 1 AND CODART <> '-' AND CODART NOT LIKE '%[^0-9]%' AND LEN(CODART) <= 9")
        If Empresa("FENBERA") Then
            ' Insert triggers on CAC and DAC stay off for the whole import and are turned back on
            ' both at the normal end and on the early exit after a failed fetch.
            Sql("ALTER TABLE CAC DISABLE TRIGGER TR_CAC_INS", , False, True)
            Sql("ALTER TABLE DAC DISABLE TRIGGER TR_DAC_INS", , False, True)
        End If

        If Empresa("JALRORO") Then
            'Migracion del otro tipo
            Migracion_DibalMysql(Servidor)
        End If

        Nt = 0

        Fwhe = ""
        ' The extra year condition is spliced into the remote MySQL text, so it uses MySQL's
        ' year() function.
        If Empresa("CYRIRIO") Then
            Fwhe = " AND year(Fecha) >= 2022 "
        End If

        ' Quotes inside the remote query are doubled for the T-SQL literal, so a store code is
        ' escaped twice: O'N becomes O''''N here, O''N for MySQL, and MySQL reads O'N. idTicket is
        ' compared as a string against ULTTICBAL. Ordering by idTicket with LIMIT 0,10000 fetches
        ' at most 10000 tickets per run in ascending order. Later runs continue from the saved
        ' value. Running in 2025 keeps tickets from 2024 onward.
        SqlTxt = "SELECT Fecha, IdSeccion, IdTicket, IdBalanzaMaestra, NumTicket, IdVendedor, IdCliente, Tipo " &
                    "FROM OPENQUERY(" & Servidor & ", 'select Fecha, IdSeccion, IdTicket, IdBalanzaMaestra, NumTicket, " &
                    "IdVendedor, IdCliente, Tipo from dat_ticket_cabecera  where " &
                    "idEmpresa = 1 and IdTienda = ''" & Replace(Tienda, "'", "''''") & "'' and  " &
                    "idTicket > ''" & Valor(Bal("ULTTICBAL")) & "''" &
                    " and year(Fecha) >= " & (Date.Today.Year - 1) & Fwhe & " order by " &
                    "idTicket LIMIT 0,10000 ')"

        If Empresa("JALRORO") Then
            ' Replaces the remote IdSeccion column with a constant 0 while keeping the same column
            ' name for the code below.
            SqlTxt = Replace(SqlTxt, ", 'select Fecha, IdSeccion", ", 'select Fecha, 0 AS IdSeccion")
        End If
        Ds = Sel(SqlTxt)
        ' A result with no tables is treated as a failed remote query. The message is suppressed
        ' when running as a scheduled task.
        If Ds.Tables.Count = 0 Then
            If Not Ejecutando_Tarea Then

                MsgBox("Error al acceder a datos de balanzas (tickets)", MsgBoxStyle.Critical)
            End If
            If Empresa("FENBERA") Then
                Sql("ALTER TABLE CAC ENABLE TRIGGER TR_CAC_INS", , False, True)
                Sql("ALTER TABLE DAC ENABLE TRIGGER TR_DAC_INS")
            End If
            Exit Sub
        End If
        For Each L In Ds.Tables(0).Rows
            If Not L("Tipo") = "E" Then '14/03/2024 no recibimos tickets de empleado
                D = New_row("CAC")
                D("DOCCAC") = "TIC"
                D("TIPCAC") = "0"
                ' The date is rebuilt as a d/m/yyyy string and passed to mk_fec, and the time is
                ' dropped.
                D("FECCAC") = mk_fec(CDate(L("Fecha")).Day & "/" & CDate(L("Fecha")).Month & "/" & CDate(L("Fecha")).Year)
                D("ESTCAC") = "P"
                D("SERCAC") = Cadena(Bal("SERBAL"))
                D("TXTCAC") = "SECC:" & Cadena(L("IdSeccion")) & " IDTICKET:" & Cadena(L("IdTicket"))
                D("NRECAC") = L("IdBalanzaMaestra")
                D("SRECAC") = formato(L("NumTicket"), "000000")
                ' Time is stored as hour plus minutes/100, so 14:35 becomes 14.35. The duplicate
                ' check below compares against this exact value.
                D("HORCAC") = CDate(L("Fecha")).Hour + (CDate(L("Fecha")).Minute / 100)

                ' A numeric vendor 7 at scale B1 gives EMPCAC "B1007". A non-numeric vendor X
                ' gives "B1-X".
                If IsNumeric(L("IdVendedor")) Then
                    D("EMPCAC") = Bal("CODBAL") & Format(Val(L("IdVendedor")), "000")
                Else
                    D("EMPCAC") = Bal("CODBAL") & "-" & L("IdVendedor")
                End If

                D("ESTCAC") = "P"
                D("CLICAC") = Valor(L("IdCliente"))
                If D("CLICAC") = 0 Then D("CLICAC") = 9998 'Por si acaso
                If Empresa("AZAHARA") Or Empresa("CYRIRIO") Then D("CLICAC") = 9998 'Todos a mostador
                Cli = Get_Cli(Err, D("CLICAC"), "CODCLI,NOMCLI,IVACLI,AGECLI,DIXCLI,FPACLI,REQCLI") 'REQCLI (para portes) 18/01/2022
                ' When the client cannot be read, a minimal client is created with the same code
                ' and then read again with all columns.
                If Err Then
                    Dim Dc As DataRow
                    Dc = Valores_Defecto_Fic(New_row("CLI"))
                    Dc("CODCLI") = D("CLICAC")
                    Dc("NOMCLI") = "CLIENTE DE BALANZA"
                    Dc("CIFCLI") = "....."
                    Dc("IVACLI") = "I"
                    Dc("FPACLI") = 11 'contado
                    Crea_Cli(Dc)
                    Cli = Get_Cli(Err, D("CLICAC"), "*")
                End If

                ' With parameter IVAPREC = "I" every ticket gets IVACAC "I", whatever the client's
                ' setting.
                If Par("IVAPREC") = "I" Then
                    D("IVACAC") = "I"
                Else
                    D("IVACAC") = Cli.Tables(0).Rows(0)("IVACLI")
                End If
                D("AGECAC") = Cli.Tables(0).Rows(0)("AGECLI")
                D("DIECAC") = Cli.Tables(0).Rows(0)("DIXCLI")
                D("FPACAC") = Cli.Tables(0).Rows(0)("FPACLI")
                D("REQCAC") = Cli.Tables(0).Rows(0)("REQCLI")
                D("CAJCAC") = Bal("CAJBAL")
                ' A ticket counts as already received when date, time, till and the six-digit
                ' ticket number all match, regardless of IdTicket.
                SqlTxt = "SELECT NUMCAC FROM CAC WHERE FECCAC = '" & D("FECCAC") & "' " &
                    "AND HORCAC = " & Valor_Update(D("HORCAC")) & " " &
                    "AND CAJCAC = " & D("CAJCAC") & " " &
                    "AND SRECAC = '" & Replace(Cadena(D("SRECAC")), "'", "''") & "'"
                Datos = Sel(SqlTxt)
                If Datos.Tables(0).Rows.Count > 0 Then
                    'Ya esta recibido ....
                    Forms(IdPantalla).Panta.Msg2.Text = "Rechazando duplicado ..." & D("SRECAC") & " " & D("FECCAC") & " IdTicket:" & Cadena(L("IdTicket"))
                    Application.DoEvents()
                    Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
                    Datos.Dispose()
                    Datos = Nothing
                ElseIf Empresa("CYRIRIO") And Year(D("FECCAC")) < 2022 Then
                    'Rechaza los anteriores a 2022
                    Forms(IdPantalla).Panta.Msg2.Text = "Rechazando ticket antiguo ..." & D("SRECAC") & " " & D("FECCAC") & " IdTicket:" & Cadena(L("IdTicket"))
                    Application.DoEvents()
                    Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
                    Datos.Dispose()
                    Datos = Nothing
                    ' Rejected old tickets move ULTTICBAL forward at once, so they are not fetched
                    ' again.
                    UltTic = L("idTicket")
                    SqlTxt = "UPDATE BAL SET ULTTICBAL = '" & Replace(UltTic, "'", "''") & "' WHERE CODBAL = '" & Replace(Cadena(Bal("CODBAL")), "'", "''") & "'"
                    Sql(SqlTxt, , False, True)
                Else
                    Datos.Dispose()
                    Datos = Nothing
                    ' Contador_Acu is called again on each pass until Existe_Cab reports that no
                    ' header exists for the number. Only then is the header written.
                    Do
                        D("NUMCAC") = Contador_Acu(Err, , "G", 2)
                        If Not Existe_Cab(D("DOCCAC"), D("TIPCAC"), D("NUMCAC"), "E") Then
                            Exit Do
                        End If
                        D("NUMCAC") = D("NUMCAC") + 1
                        Forms(IdPantalla).Panta.Msg2.Text = "Buscando hueco..." & D("NUMCAC")
                        Application.DoEvents()
                        Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
                    Loop
                    Forms(IdPantalla).Panta.Msg1.Text = "Balanza ..." & Bal("CODBAL") & "-" & Bal("DESBAL") & "    " & L("NumTicket")
                    Forms(IdPantalla).Panta.Msg2.Text = "Ticket ... " & D("NUMCAC") & " " & L("NumTicket") & " " & D("FECCAC")
                    Application.DoEvents()
                    Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
                    ' Nulls are cleared on the header before it is saved. The lines below are
                    ' cleaned the same way.
                    QuitarNulos(D)
                    Graba("CAC", D, "A")
                    Nt += 1

                    ' Lines are fetched per ticket by store, master scale and IdTicket.
                    ' Literal_OpenQuery escapes both values for the two quoting levels.
                    SqlTxt = "SELECT IdLineaTicket, IdArticulo, Descripcion, EstadoLinea, Comportamiento, Precio, Peso, Importe " &
                        "FROM OPENQUERY(" & Servidor & ", 'select IdLineaTicket, IdArticulo, Descripcion, " &
                        "EstadoLinea, Comportamiento, Precio, Peso, Importe from dat_ticket_linea where " &
                        "idEmpresa = 1 and IdTienda = ''" & Replace(Tienda, "'", "''''") & "'' and idBalanzaMaestra = ''" & Literal_OpenQuery(L("idBalanzaMaestra")) & "'' and " &
                        "IdTicket = ''" & Literal_OpenQuery(L("IdTicket")) & "''  ')"
                    Datos = Sel(SqlTxt)
                    For Each Ld In Datos.Tables(0).Rows
                        ' Lines with EstadoLinea = 1 are dropped only under one Empresa setting.
                        ' Otherwise they are imported like any other line.
                        If Ld("EstadoLinea") = 1 Then
                            If Empresa("HORNOMAR") Then
                                Continue For
                            End If

                        End If
                        Dim F As DataRow
                        F = New_row("DAC")
                        F("DOCDAC") = D("DOCCAC")
                        F("TIPDAC") = D("TIPCAC")
                        F("CDCDAC") = D("NUMCAC")
                        F("LINDAC") = Ld("IdLineaTicket")
                        F("ALMDAC") = Bal("ALMBAL")
                        Blq = "CODART,TE1ART,GLOART,UPCART,MEDART,EANART,DESART,ENVART,PROART,FAMART,PV1ART,PV2ART,PV3ART,PV4ART,PV5ART,PV6ART," &
                            "IVAART,UNCART,ISNULL(DT1ART,0) AS DT1ART,IOFART,FOFART,SUBART"
                        ' Articles are matched either by CO1ART, filled from numeric codes at the
                        ' start, or by the code zero-padded to six digits (42 becomes "000042").
                        ' When nothing matches, the article with code '-' is used.
                        If Empresa("FENBERA") Or Par("BALCO1ART") = "S" Then
                            DatosArt = Sel("SELECT " & Blq & " FROM ART WHERE CO1ART = '" & Replace(Cadena(Ld("IdArticulo")), "'", "''") & "'")
                        Else
                            DatosArt = Sel("SELECT " & Blq & " FROM ART WHERE CODART = '" & formato(Ld("IdArticulo"), "000000") & "'")
                        End If
                        If DatosArt.Tables(0).Rows.Count = 0 Then
                            DatosArt = Sel("SELECT " & Blq & " FROM ART WHERE CODART = '-'")
                        End If
                        F("CODDAC") = DatosArt.Tables(0).Rows(0)("CODART")
                        F("DESDAC") = Cadena(Ld("Descripcion"))
                        If Empresa("JALRORO") Then
                            If Ld("Comportamiento") = 0 Then
                                F("KOUDAC") = "U"
                                F("CANDAC") = Ld("Peso")
                            Else
                                F("KOUDAC") = "K"
                                F("PESDAC") = Ld("Peso")
                            End If

                        Else
                            ' Comportamiento 0 marks a unit line whose quantity arrives in Peso
                            ' scaled by 1/1000, so 0.002 becomes CANDAC 2. Any other value is a
                            ' weighed line that keeps Peso as is.
                            If Ld("Comportamiento") = 0 Then
                                F("KOUDAC") = "U"
                                F("CANDAC") = Ld("Peso") * 1000
                            Else
                                F("KOUDAC") = "K"
                                F("PESDAC") = Ld("Peso")
                            End If
                        End If
                        F("PREDAC") = Ld("Precio")
                        F("TOTDAC") = Ld("Importe")
                        QuitarNulos(F)
                        Graba("DAC", F, "A")
                    Next
                    Datos.Dispose()
                    Datos = Nothing
                    ' Totals are recalculated from the saved lines. TOTCAC keeps its earlier value
                    ' if no totals row is returned, and it is then used for the collection record.
                    Dim Totales As DataRow = Actualiza_Totales_Doc("E", D("DOCCAC"), D("TIPCAC"), D("NUMCAC"), -1, False)
                    If Totales IsNot Nothing Then D("TOTCAC") = Totales("TOTCAC")
                    Nuevo_Cob_Pag("COB", D("DOCCAC"), D("TIPCAC"), D("NUMCAC"), "1", D("CLICAC"), D("FECCAC"), D("TOTCAC"), "C", D("AGECAC"), Cadena(D("SRECAC")), "", 0, D("FECCAC"), "1", "", 0, , , , , , D("CAJCAC"), D("HORCAC"))
                    ' Set only after the header, lines and collection are written, so an
                    ' interruption leaves the ticket to be fetched again and caught by the
                    ' duplicate check.
                    UltTic = L("idTicket")
                    Forms(IdPantalla).Panta.Msg2.Text = "Creando ticket ..." & D("NUMCAC") & " / " & D("FECCAC")
                End If
            End If
            Application.DoEvents()
            Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        Next

        ' ULTTICBAL is updated once after the loop and only when some ticket advanced UltTic.
        If UltTic <> "" Then
            'Actualiza ultimo ticket
            SqlTxt = "UPDATE BAL SET ULTTICBAL = '" & Replace(UltTic, "'", "''") & "' WHERE CODBAL = '" & Replace(Cadena(Bal("CODBAL")), "'", "''") & "'"
            Sql(SqlTxt)
        End If

        If Empresa("FENBERA") Then
            Sql("ALTER TABLE CAC ENABLE TRIGGER TR_CAC_INS", , False, True)
            Sql("ALTER TABLE DAC ENABLE TRIGGER TR_DAC_INS")
        End If

        Informe("Recibidos " & CInt(Nt) & " tickets de balanza/tienda " & Bal("CODBAL") & " - " & Bal("DESBAL"))

    End Sub

    ''' <summary>
    ''' Backslashes are doubled for MySQL string literals and single quotes are quadrupled for the
    ''' two quoting levels, so A\B'C becomes A\\B''''C.
    ''' </summary>
    Private Function Literal_OpenQuery(ByVal V As Object) As String
        Return Replace(Replace(Cadena(V), "\", "\\"), "'", "''''")
    End Function

End Module
