' Builds sales delivery notes and breakdown documents out of rows already stored, writing each
' document as a header row followed by numbered detail rows. The delivery-note routine sums
' work-part lines per client and article for a date range and writes one CAC header with DAC lines
' for each client that has lines in the range. The breakdown routine reads stock rows for one lot
' that are linked to both sales (DAC) and purchase (DAP) lines, writes one CFA header, and then
' writes DF1 lines with negated amounts and DF2 lines with positive amounts. Both routines fill a
' row from Datos.New_row, run QuitarNulos and pass it to Datos.Graba. The header must be numbered
' and written first because every line copies its DOC, TIP and NUM values, and the totals call
' comes only after all lines exist.
Partial Public Class FR_MANT
    Inherits Form

#Region "Genera albaranes desde parte de trabajo"
    Private Sub Genera_Albaran_Desde_Parte_Trabajo(ByVal FecIni As String, ByVal FecFin As String, ByVal CliIni As String, ByVal CliFin As String)
        Dim SQL As String
        Dim Mi_Dsel1 As DataSet
        Dim Mi_Dsel2 As DataSet
        Dim Mi_Dsel3 As DataSet
        Dim mi_drow_obj As DataRow
        Dim Mi_Drow2 As DataRow
        Dim Mi_Drow As DataRow
        Dim Lin_Cot As Integer
        Dim ArtDes As String
        Dim Contador As Boolean
        Dim Primer_Alb As Integer = 0
        Dim Ultimo_Alb As Integer = 0
        Dim Nre_Cac As String
        Dim Ds_Clientes As DataSet
        Dim Dr_Cliente As DataRow
        ' Blocked clients (BLQCLI = 'S') are left out, and ISNULL makes a NULL flag count as not
        ' blocked; the client code range comes from CliIni:CliFin.
        SQL = "SELECT * FROM CLI WHERE ISNULL(BLQCLI,'') <> 'S' AND " & Quita_and(Construct(CliIni & ":" & CliFin, "CODCLI", "N", False))
        Ds_Clientes = Datos.Sel(SQL, "", "", False, False, "", "", False)
        For Each Dr_Cliente In Ds_Clientes.Tables(0).Rows
            ' The reference depends only on the two dates, so running the same range again for the
            ' same client gives the same NRECAC, which the next query uses to detect a repeat.
            Nre_Cac = "DPA" & formato(FecIni, "yyyymmdd", 0) & ":" & formato(FecFin, "yyyymmdd", 0)
            ' If this client already has a CAC header with this reference, the client is skipped
            ' with a warning, so repeated runs do not duplicate delivery notes.
            If Datos.Sel("SELECT * FROM CAC WHERE CLICAC = " & Dr_Cliente("CODCLI") & " AND NRECAC = '" & Nre_Cac & "'", "", "", False, False, "", "", False).Tables(0).Rows.Count > 0 Then
                MsgBox("AVISO: Albarán del cliente " & Dr_Cliente("NOMCLI") & " referencia " & Nre_Cac & " ya había sido generado")
                GoTo Otro_Cliente
            End If
            Rarena()
            ' Summing CANDPAR grouped by client, article and PV1ART gives one row per article and
            ' price, however many work-part lines carried that article in the range.
            SQL = "SELECT CLICPAR, ARTDPAR, PV1ART, SUM(CANDPAR) AS CANTIDAD FROM CPAR INNER JOIN DPAR ON NUMCPAR = NUMDPAR" &
                                  " INNER JOIN ART ON CODART = ARTDPAR " &
                                  Construct(FecIni & ":" & FecFin, "FECCPAR", "F", False) &
                                  Construct(Dr_Cliente("CODCLI"), "CLICPAR", "N", False) &
                                  " GROUP BY CLICPAR, ARTDPAR, PV1ART"
            Mi_Dsel1 = Datos.Sel(SQL, "", "", False, False, "", "", False)
            ' A client with no lines in the range is skipped before Contador_Acu runs, so no
            ' document number is used up for it.
            If Mi_Dsel1.Tables(0).Rows.Count = 0 Then GoTo Otro_Cliente
            mi_drow_obj = Datos.New_row("CAC")
            mi_drow_obj("DOCCAC") = "ALB"
            mi_drow_obj("TIPCAC") = "0"
            mi_drow_obj("NUMCAC") = Contador_Acu(Contador, "", "G", 2, "", "", "", "", "", "", "")
            ' Primer_Alb keeps the first number issued and Ultimo_Alb the latest, so the closing message
            ' can report both.
            If Primer_Alb = 0 Then Primer_Alb = mi_drow_obj("NUMCAC")
            Ultimo_Alb = mi_drow_obj("NUMCAC")
            ' CLICPAR equals the current client here, because the query filtered on that client
            ' code.
            mi_drow_obj("CLICAC") = Mi_Dsel1.Tables(0).Rows(0)("CLICPAR")
            mi_drow_obj("FPACAC") = Dr_Cliente("FPACLI")
            mi_drow_obj("AGECAC") = Dr_Cliente("AGECLI")
            mi_drow_obj("DCOCAC") = Dr_Cliente("DCOCLI")
            mi_drow_obj("DPPCAC") = Dr_Cliente("DPPCLI")
            mi_drow_obj("DESCAC") = Dr_Cliente("DESCLI")
            mi_drow_obj("IVACAC") = Dr_Cliente("IVACLI")
            mi_drow_obj("REQCAC") = Dr_Cliente("REQCLI")
            mi_drow_obj("DIECAC") = Dr_Cliente("DIXCLI")
            mi_drow_obj("ESTCAC") = "P"
            ' The delivery note is dated at the end of the range, not at the run date.
            mi_drow_obj("FECCAC") = FecFin
            mi_drow_obj("HORCAC") = Hora()
            mi_drow_obj("NRECAC") = Nre_Cac
            mi_drow_obj("EMPCAC") = Glo_Usu
            QuitarNulos(mi_drow_obj, True, False, "")
            Datos.Graba("CAC", mi_drow_obj, "A", "", False, "", "", "", "", "")
            ' Line numbers restart for each delivery note and go up in steps of ten: 10, 20, 30.
            Lin_Cot = 0
            For Each Mi_Drow In Mi_Dsel1.Tables(0).Rows
                Lin_Cot = Lin_Cot + 10
                Mi_Drow2 = Datos.New_row("DAC")
                Mi_Drow2("DOCDAC") = mi_drow_obj("DOCCAC")
                Mi_Drow2("TIPDAC") = mi_drow_obj("TIPCAC")
                Mi_Drow2("CDCDAC") = mi_drow_obj("NUMCAC")
                Mi_Drow2("LINDAC") = Lin_Cot
                ' The article code is not stored in CODDAC, which is fixed to "-"; the code goes
                ' into the description text instead.
                Mi_Drow2("CODDAC") = "-"
                Mi_Drow2("CANDAC") = Mi_Drow("CANTIDAD")
                Mi_Drow2("ALMDAC") = Par("WAL")
                ' An empty article code becomes "-" so that the description and the Get_Art lookup
                ' always get a value.
                ArtDes = Cadena(Mi_Drow("ARTDPAR"))
                If ArtDes = "" Then ArtDes = "-"
                Mi_Drow2("DESDAC") = ArtDes
                Mi_Dsel3 = Datos.Get_Art(Contador, ArtDes, "*", False)
                ' When Get_Art leaves Contador False, the description becomes code + space +
                ' DESART, cut to 65 characters; for example, code "A12" with a 70-character name
                ' keeps "A12 " and the first 61 characters of the name.
                If Contador = False Then Mi_Drow2("DESDAC") = Mid(Mi_Drow2("DESDAC") + " " & Mi_Dsel3.Tables(0).Rows(0)("DESART"), 1, 65)
                Mi_Drow2("PREDAC") = Mi_Drow("PV1ART")
                ' The line total is price times summed quantity passed through Valor_00; for
                ' example, 2.5 × 4 gives 10.
                Mi_Drow2("TOTDAC") = Valor_00(Mi_Drow2("PREDAC") * Mi_Drow2("CANDAC"))
                QuitarNulos(Mi_Drow2, True, False, "")
                Datos.Graba("DAC", Mi_Drow2, "A", "", False, "", "", "", "", "")
            Next
            ' Header totals are recalculated only after every DAC line of this note has been
            ' written.
            Actualiza_Totales_Doc("E", mi_drow_obj("DOCCAC"), mi_drow_obj("TIPCAC"), mi_drow_obj("NUMCAC"), -1, No_Hagas_Activated, True)
' Clients that are skipped jump here and continue with the next client row.
Otro_Cliente:
        Next
        Rnormal()
        ' Both counters stay 0 only when no header was numbered during the run.
        If Primer_Alb = 0 And Ultimo_Alb = 0 Then
            MsgBox("No generó ningún albarán")
        Else
            MsgBox("Albaranes generados " & Primer_Alb & " al " & Ultimo_Alb)
        End If
    End Sub

#End Region


#Region "Genera comprobante de FANI"
    Private Sub Genera_Cfa_Fani(ByVal CroFani As String)
        Dim SQL As String
        Dim Mi_Dsel1 As DataSet
        Dim Mi_Dsel2 As DataSet
        Dim Mi_Dsel3 As DataSet
        Dim mi_drow_obj As DataRow
        Dim Mi_Drow2 As DataRow
        Dim Mi_Drow As DataRow
        Dim Lin_Cot As Integer
        Dim ArtDes As String
        Dim Contador As Boolean
        ' The parameter is spliced into the SQL as a column name (UPCART or PMCART) and is later
        ' used to read that column, so only these two values are accepted.
        If Par("COSTE-ESC") <> "UPC" And Par("COSTE-ESC") <> "PMC" Then
            MsgBox("Parámetro COSTE-ESC inválido")
            Exit Sub
        End If
        ' Sales side: ARA rows for the lot that match a DAC line on article and lot and have
        ' nonzero weight or nonzero net units; DISTINCT stops an ARA row from repeating when
        ' several DAC lines match it.
        SQL = "SELECT DISTINCT ARA.*," & Par("COSTE-ESC") & "ART FROM ARA INNER JOIN FANI ON LOTARA = CROFANI INNER JOIN DAC ON ARTARA = CODDAC AND LOTARA = LOTDAC" &
                              " INNER JOIN ART ON ARTARA = CODART" &
                              " WHERE LOTARA = '" & Replace(CroFani, "'", "''") & "' AND (PESARA <> 0 OR ENTARA-SALARA <> 0)"
        Mi_Dsel1 = Datos.Sel(SQL, "", "", False, False, "", "", False)
        ' Both checks run before anything is written, so a lot that lacks either side leaves no
        ' partial document.
        If Mi_Dsel1.Tables(0).Rows.Count = 0 Then
            MsgBox("No existen existencias de venta de la pieza " & CroFani)
            Exit Sub
        End If
        ' Purchase side: the same query, matched against DAP lines instead of DAC.
        SQL = "SELECT DISTINCT ARA.*," & Par("COSTE-ESC") & "ART FROM ARA INNER JOIN FANI ON LOTARA = CROFANI INNER JOIN DAP ON ARTARA = CODDAP AND LOTARA = LOTDAP" &
                              " INNER JOIN ART ON ARTARA = CODART" &
                              " WHERE LOTARA = '" & Replace(CroFani, "'", "''") & "' AND (PESARA <> 0 OR ENTARA-SALARA <> 0)"
        Mi_Dsel2 = Datos.Sel(SQL, "", "", False, False, "", "", False)
        If Mi_Dsel2.Tables(0).Rows.Count = 0 Then
            MsgBox("No existen existencias de compra de la pieza " & CroFani)
            Exit Sub
        End If
        mi_drow_obj = Datos.New_row("CFA")
        mi_drow_obj("DOCCFA") = Par("FABTIPORD")
        mi_drow_obj("TIPCFA") = "0"
        ' The document number comes from Contador_Acu with series 96 and is reused by every DF1
        ' and DF2 line.
        mi_drow_obj("NUMCFA") = Contador_Acu(Contador, "", "G", 96, "", "", "", "", "", "", "")
        mi_drow_obj("ESTCFA") = "P"
        mi_drow_obj("FECCFA") = Dato_Especial("!HOY", "", "", True, "", "", "", "", 0)
        mi_drow_obj("HORCFA") = Valor_00(Dato_Especial("!HORA", "", "", True, "", "", "", "", 0))
        mi_drow_obj("NRECFA") = "CROTAL " & CroFani
        ' The value "!P-WAL" means the origin warehouse is taken from the WAL parameter; any other
        ' value is used directly as the warehouse.
        If Par("CFAALMORI") = "!P-WAL" Then
            mi_drow_obj("ORICFA") = Par("WAL")
        Else
            mi_drow_obj("ORICFA") = Par("CFAALMORI")
        End If
        mi_drow_obj("DESCFA") = Par("WAL")
        mi_drow_obj("EMPCFA") = Glo_Usu
        mi_drow_obj("PROCFA") = 999999
        QuitarNulos(mi_drow_obj, True, False, "")
        Datos.Graba("CFA", mi_drow_obj, "A", "", False, "", "", "", "", "")
        Lin_Cot = 0
        For Each Mi_Drow In Mi_Dsel1.Tables(0).Rows
            Lin_Cot = Lin_Cot + 10
            Mi_Drow2 = Datos.New_row("DF1")
            Mi_Drow2("DOCDF1") = mi_drow_obj("DOCCFA")
            Mi_Drow2("TIPDF1") = mi_drow_obj("TIPCFA")
            Mi_Drow2("CFADF1") = mi_drow_obj("NUMCFA")
            Mi_Drow2("LINDF1") = Lin_Cot
            Mi_Drow2("CODDF1") = Mi_Drow("ARTARA")
            ' DF1 takes stock out: net units and weight are negated, so ENTARA 10, SALARA 4 and
            ' PESARA 120 give CANDF1 -6 and PESDF1 -120.
            Mi_Drow2("CANDF1") = -(Mi_Drow("ENTARA") - Mi_Drow("SALARA"))
            Mi_Drow2("PESDF1") = -Mi_Drow("PESARA")
            Mi_Drow2("ALMDF1") = Mi_Drow("ALMARA")
            Mi_Drow2("LOTDF1") = Mi_Drow("LOTARA")
            Mi_Drow2("FECDF1") = mi_drow_obj("FECCFA")
            ' The unit cost is read from the column chosen by COSTE-ESC, which is the same column
            ' added to the SELECT.
            Mi_Drow2("PREDF1") = Mi_Drow(Par("COSTE-ESC") & "ART")
            ArtDes = Cadena(Mi_Drow2("CODDF1"))
            Mi_Dsel3 = Datos.Get_Art(Contador, ArtDes, "*", False)
            ' The description is filled only when Get_Art leaves Contador False; otherwise it
            ' keeps whatever QuitarNulos sets.
            If Contador = False Then Mi_Drow2("DESDF1") = Mi_Dsel3.Tables(0).Rows(0)("DESART")
            QuitarNulos(Mi_Drow2, True, False, "")
            Datos.Graba("DF1", Mi_Drow2, "A", "", False, "", "", "", "", "")
        Next
        ' Numbering restarts, so the DF1 and DF2 lines both begin at 10 under the same header.
        Lin_Cot = 0
        For Each Mi_Drow In Mi_Dsel2.Tables(0).Rows
            Lin_Cot = Lin_Cot + 10
            Mi_Drow2 = Datos.New_row("DF2")
            Mi_Drow2("DOCDF2") = mi_drow_obj("DOCCFA")
            Mi_Drow2("TIPDF2") = mi_drow_obj("TIPCFA")
            Mi_Drow2("CFADF2") = mi_drow_obj("NUMCFA")
            Mi_Drow2("LINDF2") = Lin_Cot
            Mi_Drow2("CODDF2") = Mi_Drow("ARTARA")
            ' DF2 records the same quantities as DF1 with a positive sign: ENTARA 10, SALARA 4
            ' gives 6.
            Mi_Drow2("CANDF2") = Mi_Drow("ENTARA") - Mi_Drow("SALARA")
            Mi_Drow2("PESDF2") = Mi_Drow("PESARA")
            Mi_Drow2("ALMDF2") = Mi_Drow("ALMARA")
            Mi_Drow2("LOTDF2") = Mi_Drow("LOTARA")
            Mi_Drow2("FECDF2") = mi_drow_obj("FECCFA")
            Mi_Drow2("PREDF2") = Mi_Drow(Par("COSTE-ESC") & "ART")
            ArtDes = Cadena(Mi_Drow2("CODDF2"))
            Mi_Dsel3 = Datos.Get_Art(Contador, ArtDes, "*", False)
            If Contador = False Then Mi_Drow2("DESDF2") = Mi_Dsel3.Tables(0).Rows(0)("DESART")
            QuitarNulos(Mi_Drow2, True, False, "")
            Datos.Graba("DF2", Mi_Drow2, "A", "", False, "", "", "", "", "")
        Next
        ' Actualiza_Cfa runs after both line sets exist, so it sees all DF1 and DF2 rows.
        Actualiza_Cfa(mi_drow_obj("DOCCFA"), mi_drow_obj("TIPCFA"), mi_drow_obj("NUMCFA"), 0)
        ' FICFANI is set to 0 for the lot only after the document and all its lines have been
        ' written.
        Datos.Sql("UPDATE FANI SET FICFANI = 0 WHERE CROFANI = '" & Replace(CroFani, "'", "''") & "'", "", False, True)
        MsgBox("Parte de despiece generado del crotal " & CroFani)
    End Sub
#End Region
End Class
