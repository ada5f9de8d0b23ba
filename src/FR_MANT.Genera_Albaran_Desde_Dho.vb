' Turns pending DHO rows into delivery notes (CAC headers with DAC lines). Rows are filtered by
' date, cost centre, phase, client, delivery address and period. Cost centres with AOPCCO 'P' are
' left out, as are rows already linked to a document (NUMCACDHO = 0). Each client and
' delivery-address pair gets one header, its lines are summarised from the matching rows, and
' those rows are then stamped with the new document key so a later run skips them. SQL_From is
' shared by the grouping query, the per-group summary and the final re-select, so all three see
' the same rows. The order is header, lines, DHO stamping, then the totals update.
Option Strict Off
Option Explicit On
Partial Public Class FR_MANT
    Inherits Form

    '--------------------------------------------------------------------------------------------------------------------------------------
    '   Genera ALBARANES y FACTURAS a partir de los "DHO" que se encuentran en la tabla
    '--------------------------------------------------------------------------------------------------------------------------------------
    Private Sub Genera_Albaran_Desde_Dho(ByVal FecIni As String, ByVal FecFin As String,
                                         ByVal CliIni As String, ByVal CliFin As String,
                                         ByVal CcoIni As String, ByVal CcoFin As String,
                                         ByVal FasIni As String, ByVal FasFin As String,
                                         ByVal DieIni As String, ByVal DieFin As String,
                                         ByVal PerIni As String, ByVal PerFin As String)


        Dim DS_Dho_Gen As DataSet
        Dim DR_Dho_Gen As DataRow
        Dim DS_Cco As DataSet
        Dim SQL_From As String
        Dim SQL_Dho_Gen As String
        ' Prec to Prec3 receive the price and three discounts that Precios works out for a line.
        Dim Prec As Double
        ' Acu is passed to Contador_Acu, Get_Cco and Get_Art and is read after some of those
        ' calls, so its value at each test comes from the most recent call.
        Dim Acu As Boolean
        Dim DS_Dho As DataSet
        Dim DR_Dho As DataRow
        Dim DR_Dho_Act As DataRow
        Dim DR_Dac As DataRow
        Dim DR_Linea As DataRow
        Dim SQL As String
        Dim Lin As Integer
        Dim Cod As String
        Dim No_Aut As Boolean
        ' AlbMin holds the first document number generated and AlbMax the last one; both still 0
        ' at the end means no header was created.
        Dim AlbMin As Integer
        Dim AlbMax As Integer
        Dim DS_Dho_Fac As DataSet
        Dim DR_Clientes As DataRow
        Dim Prec1 As Double
        Dim Prec2 As Double
        Dim Prec3 As Double
        Dim Prec4 As Double

        '(*) Control de Albaranes Minimo y Máximo
        AlbMin = 0
        AlbMax = 0
        '--------------------------------------------------------------------------------------------------------------------------------------
        '   1ª FASE obtenemos los DHO "padres" que hay dentro de las condiciones para generar los Albaranes
        '--------------------------------------------------------------------------------------------------------------------------------------
        SQL_From = " FROM CHO INNER JOIN DHO ON NUMCHO = CHODHO " &
                   "INNER JOIN ART ON CODART = ARTDHO " &
                   "INNER JOIN CLI ON CLIDHO = CODCLI " &
                   "INNER JOIN CCO ON CCODHO = CODCCO " &
                   "WHERE " &
                   Quita_and(Construct(FecIni & ":" & FecFin, "FECDHO", "F", False)) &
                   Construct(CcoIni & ":" & CcoFin, "CCODHO", "A", False) &
                   Construct(FasIni & ":" & FasFin, "FASDHO", "A", False) &
                   Construct(CliIni & ":" & CliFin, "CLIDHO", "N", False) &
                   Construct(DieIni & ":" & DieFin, "DIEDHO", "N", False) &
                   Construct(PerIni & ":" & PerFin, "PERCHO", "A", False) &
                   " AND ISNULL(AOPCCO,'') <> 'P' AND NUMCACDHO = 0 "
        ' The inner DISTINCT gives one row per client and delivery address, with a NULL DIEDHO
        ' folded to 0 so address-less rows form a single group. Joining back to CLI supplies the
        ' client defaults for the header, and a client with two addresses appears twice and gets
        ' two notes.
        SQL = "SELECT CLI.*, DIEDHO FROM CLI INNER JOIN (" &
              "SELECT DISTINCT CLIDHO AS CLIDHO, ISNULL(DIEDHO,0) AS DIEDHO " &
              SQL_From &
              ") X ON CLI.CODCLI = X.CLIDHO"

        DS_Dho_Gen = Sel(SQL, "", "", False, False, "", "", False)
        For Each DR_Dho_Gen In DS_Dho_Gen.Tables(0).Rows
            ' FFin becomes the header's NRECAC reference: "DHO", the start and end dates as yymmdd
            ' joined by ":", plus ",<address>" when DIEDHO is not 0, e.g. ",3" for address 3.
            Dim FFin As String = "DHO" & formato(FecIni, "yymmdd", 0) & ":" & formato(FecFin, "yymmdd", 0)
            If DR_Dho_Gen.Item("DIEDHO") <> 0 Then
                FFin = FFin & "," & DR_Dho_Gen.Item("DIEDHO")
            End If
            Rarena()
            ' SQLAlb narrows the shared filter to this group's client and address. Both the
            ' summary query and the later re-select use it, so the rows summarised are exactly the
            ' rows that get stamped.
            Dim SQLAlb As String = SQL_From & Construct(DR_Dho_Gen.Item("CODCLI"), "CLIDHO", "N", False) & " AND ISNULL(DIEDHO,0) = " & DR_Dho_Gen.Item("DIEDHO")
            SQL_Dho_Gen = "SELECT DHO.* " & SQLAlb
            '-----------------------------------------------------------------------------------------------------------------------------------
            '   Cargamos el "return" Hijo para tener los datos necesarios y poder generar los Datos de los Albaranes
            '-----------------------------------------------------------------------------------------------------------------------------------
            DS_Dho_Fac = Sel("SELECT CLIDHO, DIEDHO, CCODHO, FASDHO, CPOCCO, ARTDHO, ISNULL(DESARTDHO,'') AS DESARTDHO, " &
                             "PREVDHO, DT1DHO, DT2DHO, DT3DHO, SUM(ISNULL(CANDHO,0)) AS CANTIDAD, " &
                             "MAX(FAMART) AS FAMART, MAX(PHORCCO) AS PHORCCO, MAX(PREDHO) AS PREDHO, " &
                             "MAX(PV1ART) AS PV1ART, MAX(PV2ART) AS PV2ART, MAX(PV3ART) AS PV3ART, " &
                             "MAX(PV4ART) AS PV4ART, MAX(PV5ART) AS PV5ART, MAX(PV6ART) AS PV6ART, " &
                             "MAX(IVAART) AS IVAART, MAX(UNCART) AS UNCART, MAX(DT1ART) AS DT1ART, " &
                             "MAX(IOFART) AS IOFART, MAX(FOFART) AS FOFART, MAX(TARCLI) AS TARCLI, " &
                             "MAX(TTACLI) AS TTACLI " & SQLAlb &
                             " GROUP BY CLIDHO, DIEDHO, CCODHO, FASDHO, CPOCCO, ARTDHO, ISNULL(DESARTDHO,''), " &
                             "PREVDHO, DT1DHO, DT2DHO, DT3DHO", "", "", False, False, "", "", False)
            ' A group with no summary rows jumps to the end of the loop before any counter is
            ' consumed.
            If DS_Dho_Fac.Tables(0).Rows.Count = 0 Then
                GoTo Fin_Bucle_Dho_Gen
            End If
            DR_Dac = New_row("CAC")
            DR_Dac.Item("DOCCAC") = "ALB"
            Dim Tdoc As String = "0"
            '-----------------------------------------------------------------------------------------------------------------------------------
            '   Obtenemos el tipo de Documento Nuevo, Contador de Albaranes o Facturas según corresponda.
            '-----------------------------------------------------------------------------------------------------------------------------------
            If Empresa("VERBENA") Then
                ' In VERBENA, a client code below 10001 switches the document to type "1". The
                ' first summary row is enough because every row in the group has the same client.
                If DS_Dho_Fac.Tables(0).Rows(0).Item("CLIDHO") < 10001 Then
                    Tdoc = "1"
                End If
            End If
            ' Each type and company combination passes a different counter identifier to
            ' Contador_Acu. VERBENA also sets series "B" or "D".
            If Tdoc = "0" Then
                DR_Dac.Item("TIPCAC") = "0"
                If Empresa("VERBENA") Then
                    DR_Dac.Item("NUMCAC") = Contador_Acu(Acu, "", "G", 1402, "", "", "", "", "", "", "")
                    DR_Dac.Item("SERCAC") = "B"
                Else
                    DR_Dac.Item("NUMCAC") = Contador_Acu(Acu, "", "G", 2, "", "", "", "", "", "", "")
                End If
            Else
                DR_Dac.Item("TIPCAC") = "1"
                If Empresa("VERBENA") Then
                    DR_Dac.Item("NUMCAC") = Contador_Acu(Acu, "", "G", 1404, "", "", "", "", "", "", "")
                    DR_Dac.Item("SERCAC") = "D"
                Else
                    DR_Dac.Item("NUMCAC") = Contador_Acu(Acu, "", "G", 12, "", "", "", "", "", "", "")
                End If
            End If
            ' AlbMin is set only once because NUMCAC is non-zero, so if both types are generated
            ' the message shows first and last, not a true range. For example, type 0 numbered 500
            ' followed by type 1 numbered 80 reports "500 al 80".
            If AlbMin = 0 Then AlbMin = DR_Dac.Item("NUMCAC")
            AlbMax = DR_Dac.Item("NUMCAC")
            '-----------------------------------------------------------------------------------------------------------------------------------
            '   Montamos el ALBARAN (CAC) Asignando todos los valores
            '-----------------------------------------------------------------------------------------------------------------------------------
            DR_Dac.Item("CLICAC") = DS_Dho_Fac.Tables(0).Rows(0).Item("CLIDHO")
            ' Payment, agent, discounts and description are copied from the client row of the
            ' grouping query.
            DR_Dac.Item("FPACAC") = DR_Dho_Gen.Item("FPACLI")
            DR_Dac.Item("AGECAC") = DR_Dho_Gen.Item("AGECLI")
            DR_Dac.Item("DCOCAC") = DR_Dho_Gen.Item("DCOCLI")
            DR_Dac.Item("DPPCAC") = DR_Dho_Gen.Item("DPPCLI")
            DR_Dac.Item("DESCAC") = DR_Dho_Gen.Item("DESCLI")

            ' Type "1" headers always carry "N" for IVA and surcharge, whatever the client has.
            If DR_Dac.Item("TIPCAC") = "1" Then
                DR_Dac.Item("IVACAC") = "N"
                DR_Dac.Item("REQCAC") = "N"
            Else
                DR_Dac.Item("IVACAC") = DR_Dho_Gen.Item("IVACLI")
                DR_Dac.Item("REQCAC") = DR_Dho_Gen.Item("REQCLI")
            End If
            '-----------------------------------------------------------------------------------------------------------------------------------
            '   Comprobamos si es centro de Coste (A) y comprobamos el Direccionamiento
            '-----------------------------------------------------------------------------------------------------------------------------------
            If Par("CCODIR") = "S" And IsNumeric(DS_Dho_Fac.Tables(0).Rows(0).Item("CCODHO")) And Val(DS_Dho_Fac.Tables(0).Rows(0).Item("CCODHO")) <> 0 Then
                '--------------------------------------------------------------------------------------------------------------------------------------
                '   Añadimos el Centro de Coste de DESTINO
                '--------------------------------------------------------------------------------------------------------------------------------------
                If Nada(DS_Dho_Fac.Tables(0).Rows(0).Item("DIEDHO"), True) = False Then
                    DR_Dac.Item("DIECAC") = DS_Dho_Fac.Tables(0).Rows(0).Item("DIEDHO")
                Else
                    DR_Dac.Item("DIECAC") = DS_Dho_Fac.Tables(0).Rows(0).Item("CCODHO")
                End If
                ' The DIE record is created only when Existe_Die finds no match, so repeated runs
                ' do not add duplicates.
                If Not Existe_Die(DR_Dac.Item("CLICAC"), DR_Dac.Item("DIECAC")) Then
                    DR_Clientes = New_row("DIE")
                    DR_Clientes.Item("CLIDIE") = DR_Dac.Item("CLICAC")
                    DR_Clientes.Item("CODDIE") = DR_Dac.Item("DIECAC")
                    DS_Cco = Get_Cco(Acu, DS_Dho_Fac.Tables(0).Rows(0).Item("CCODHO"), "*", False)
                    ' Address fields are copied from the cost centre only when Get_Cco leaves Acu
                    ' False. Otherwise the DIE row is saved with just client and code after
                    ' QuitarNulos.
                    If Not Acu Then
                        DR_Clientes.Item("CPEDIE") = DS_Cco.Tables(0).Rows(0).Item("CPOCCO")
                        DR_Clientes.Item("POEDIE") = DS_Cco.Tables(0).Rows(0).Item("POBCCO")
                        DR_Clientes.Item("PREDIE") = DS_Cco.Tables(0).Rows(0).Item("PROCCO")
                        DR_Clientes.Item("DIEDIE") = DS_Cco.Tables(0).Rows(0).Item("DIRCCO")
                        DR_Clientes.Item("TELDIE") = DS_Cco.Tables(0).Rows(0).Item("TELCCO")
                        DR_Clientes.Item("TE1DIE") = DS_Cco.Tables(0).Rows(0).Item("TE1CCO")
                        DR_Clientes.Item("TEXDIE") = DS_Cco.Tables(0).Rows(0).Item("TEXCCO")
                        DR_Clientes.Item("EMADIE") = DS_Cco.Tables(0).Rows(0).Item("EMACCO")
                        DR_Clientes.Item("PERDIE") = DS_Cco.Tables(0).Rows(0).Item("PERCCO")
                    End If
                    QuitarNulos(DR_Clientes, True, False, "")
                    Graba("DIE", DR_Clientes, "A", "", False, "", "", "", "", "")
                End If
            Else
                ' Without cost-centre addressing, an empty DIEDHO falls back to the client's
                ' DIXCLI.
                If Nada(DS_Dho_Fac.Tables(0).Rows(0).Item("DIEDHO"), True) = False Then
                    DR_Dac.Item("DIECAC") = DS_Dho_Fac.Tables(0).Rows(0).Item("DIEDHO")
                Else
                    DR_Dac.Item("DIECAC") = DR_Dho_Gen.Item("DIXCLI")
                End If
            End If

            ' The header is dated with the end of the requested range, not with the DHO dates.
            DR_Dac.Item("ESTCAC") = "P"
            DR_Dac.Item("FECCAC") = FecFin
            DR_Dac.Item("HORCAC") = Hora()
            DR_Dac.Item("NRECAC") = FFin
            DR_Dac.Item("EMPCAC") = Glo_Usu
            QuitarNulos(DR_Dac, True, False, "")
            ' The header is saved before its lines, which point to it through DOCDAC, TIPDAC and
            ' CDCDAC.
            Graba("CAC", DR_Dac, "A", "", False, "", "", "", "", "")

            '-----------------------------------------------------------------------------------------------------------------------------------
            '   Montamos los Hijos, "DAC" Los DETALLES de este nuevo ALBARAN (CAC)
            '-----------------------------------------------------------------------------------------------------------------------------------
            Lin = 0
            ' SQL is reused further down for the client's AVICLI text.
            SQL = ""
            For Each DR_Dho In DS_Dho_Fac.Tables(0).Rows
                ' Nulls are cleared on the summary row so the zero comparisons on CANTIDAD,
                ' PHORCCO and PREVDHO below work on values.
                QuitarNulos(DR_Dho, True, False, "")
                ' Lin advances before the quantity check, so a skipped zero-quantity row leaves a
                ' gap in numbering, e.g. 10 then 30.
                Lin += 10
                DR_Linea = New_row("DAC")
                DR_Linea.Item("DOCDAC") = DR_Dac.Item("DOCCAC")
                DR_Linea.Item("TIPDAC") = DR_Dac.Item("TIPCAC")
                DR_Linea.Item("CDCDAC") = DR_Dac.Item("NUMCAC")
                DR_Linea.Item("LINDAC") = Lin
                Cod = Cadena(DR_Dho.Item("ARTDHO"))
                ' An empty article code is stored as "-".
                If Cod = "" Then
                    Cod = "-"
                End If
                DR_Linea.Item("CODDAC") = Cod
                ' A summed quantity of 0 produces no line, though the DHO rows behind it are still
                ' stamped below.
                If Not DR_Dho.Item("CANTIDAD") = 0 Then
                    DR_Linea.Item("CANDAC") = DR_Dho.Item("CANTIDAD")
                    DR_Linea.Item("CCODAC") = DR_Dho.Item("CCODHO")
                    DR_Linea.Item("FASDAC") = DR_Dho.Item("FASDHO")
                    DR_Linea.Item("ALMDAC") = Par("WAL")
                    DR_Linea.Item("DESDAC") = DR_Dho.Item("DESARTDHO")
                    Get_Art(Acu, Cod, "*", False)
                    ' Pricing order: a cost-centre surcharge PHORCCO is applied to PREDHO (PREDHO
                    ' 20 with PHORCCO 15 gives 23, rounded by Valor_00) with no discounts set.
                    ' Otherwise, if Acu is False after Get_Art and no given price exists, Precios
                    ' computes price and discounts. Otherwise PREVDHO and its discounts are
                    ' copied.
                    If DR_Dho.Item("PHORCCO") <> 0 Then
                        DR_Linea.Item("PREDAC") = Valor_00(DR_Dho.Item("PREDHO") * (1 + DR_Dho.Item("PHORCCO") / 100))
                    ElseIf (Not Acu) And (DR_Dho.Item("PREVDHO") = 0) Then
                        Precios("E", Cod, DR_Linea.Item("CANDAC"), DR_Dac.Item("CLICAC"), DR_Dac.Item("FECCAC"), DR_Dho.Item("CPOCCO"), "CAC", 0, 0, DR_Dho.Item("FAMART"), DR_Dho.Item("PV1ART"), DR_Dho.Item("PV2ART"), DR_Dho.Item("PV3ART"), DR_Dho.Item("PV4ART"), DR_Dho.Item("PV5ART"), DR_Dho.Item("PV6ART"), DR_Dho.Item("IVAART"), DR_Dho.Item("UNCART"), DR_Dho.Item("DT1ART"), DR_Dho.Item("TARCLI"), DR_Dho.Item("TTACLI"), Prec, Prec1, Prec2, Prec3, Prec4, No_Aut, "", Cadena(DR_Dho.Item("IOFART")), Cadena(DR_Dho.Item("FOFART")), 1, IdPantalla, False, 0, "", Par("WAL"))
                        DR_Linea.Item("PREDAC") = Prec
                        DR_Linea.Item("DT1DAC") = Prec1
                        DR_Linea.Item("DT2DAC") = Prec2
                        DR_Linea.Item("DT3DAC") = Prec3
                    Else
                        DR_Linea.Item("PREDAC") = DR_Dho.Item("PREVDHO")
                        DR_Linea.Item("DT1DAC") = DR_Dho.Item("DT1DHO")
                        DR_Linea.Item("DT2DAC") = DR_Dho.Item("DT2DHO")
                        DR_Linea.Item("DT3DAC") = DR_Dho.Item("DT3DHO")
                    End If

                    ' TOTDAC is computed only after price and discounts are in place, since
                    ' Total_Linea reads them from the row.
                    DR_Linea.Item("TOTDAC") = Total_Linea(DR_Linea, "DAC", 2)
                    QuitarNulos(DR_Linea, True, False, "")
                    Graba("DAC", DR_Linea, "A", "", False, "", "", "", "", "")
                End If
            Next ' del bucle de hijos (DAC)
            '-----------------------------------------------------------------------------------------------------------------------------------
            '   Actualizamos los DHOs con el Documento (CAC) Generado
            '-----------------------------------------------------------------------------------------------------------------------------------
            DS_Dho = Sel(SQL_Dho_Gen, "", "", False, False, "", "", False)
            For Each DR_Dho_Act In DS_Dho.Tables(0).Rows
                DR_Dho_Act.Item("DOCCACDHO") = DR_Dac.Item("DOCCAC")
                DR_Dho_Act.Item("TIPCACDHO") = DR_Dac.Item("TIPCAC")
                DR_Dho_Act.Item("NUMCACDHO") = DR_Dac.Item("NUMCAC")
                ' Mode "S" with a field list saves only the three document-key columns of each DHO
                ' row.
                Graba("DHO", DR_Dho_Act, "S", "", True, "", "DOCCACDHO,TIPCACDHO,NUMCACDHO", "", "", "")
            Next
            ' Header totals are recalculated once all lines are saved.
            Actualiza_Totales_Doc("E", DR_Dac.Item("DOCCAC"), DR_Dac.Item("TIPCAC"), DR_Dac.Item("NUMCAC"), -1, No_Hagas_Activated, True)
            ' A client with AVICLI text gets one notice per generated document, headed by code and
            ' name.
            SQL = Sql_Sel_Dr("SELECT AVICLI FROM CLI WHERE CODCLI = " & DR_Dac.Item("CLICAC"), Cnn)
            If Not Nada(SQL, False) Then
                SQL = Cadena("Cliente " & DR_Dho_Gen.Item("CODCLI") & " - " & DR_Dho_Gen.Item("NOMCLI") & vbCrLf & SQL)
                MsgBox(SQL, MsgBoxStyle.Information)
            End If
' Groups without summary rows land here and go straight to the next client and address pair.
Fin_Bucle_Dho_Gen:
        Next
        Rnormal()
        ' Both counters at 0 means every group was skipped or none matched the filters.
        If AlbMin = 0 And AlbMax = 0 Then
            MsgBox("No generó ningún albarán. Revise los parámetros de Fechas, Clientes, Centro de Coste y Fases para ver si incluyen todos los datos necesarios")
        Else
            MsgBox("Albaranes generados " & AlbMin & " al " & AlbMax)
        End If
    End Sub

End Class
