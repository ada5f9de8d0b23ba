' Turns pending customer order lines into manufacturing orders, one article at a time. It picks
' the articles in the filter ranges that appear on open 'PED' lines of unblocked customers. For
' each article it fetches that article's order lines, asks for confirmation, then opens or reuses
' a CFA header and adds a DF1 line with the summed quantity and weight. When lot control is on,
' stock batches are first put on the order lines, splitting lines a batch only partly covers, and
' only the remainder is ordered. The header row, the running line number and the first and last
' header numbers carry over between articles, and a final pass works through that number range.
Imports System.Data.SqlClient
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Drawing.Printing

Partial Public Class FR_MANT
    Inherits Form

#Region "MANTENIMIENTO"
    ''' <summary>
    ''' Parameters are start/end pairs of range filters, all passed on to Lineas_DPC_Fabricacion;
    ''' only the article, family, order date and order number ranges also shape the article query
    ''' built here.
    ''' </summary>
    Public Sub Genera_Ordenes_Segun_Cpc(FecIni As String, FecFin As String, CliIni As String, CliFin As String, DieIni As String, DieFin As String, ArtIni As String, ArtFin As String, PriCli As String, FamIni As String, FamFin As String, FeeIni As String, FeeFin As String, AgeIni As String, AgeFin As String, TipCliIni As String, TipCliFin As String, NumIni As String, NumFin As String)
        Dim rs_lin_dpc As DataSet, rc As DataSet
        ' num_row_df1 keeps the first header number created in this run and stays 0 until one is
        ' created.
        Dim i As Integer, num_row_df1 As Integer = 0, row_dpc As DataRow, sql_sel As String
        Dim Data_Set_Sel1 As DataSet
        ' flag_primer_reg tells whether a header is open for appending; lin_num_ord_ini holds the
        ' last header number created; r_dpc is the running DF1 line number, in steps of 10.
        Dim flag_primer_reg As Boolean = False, lin_num_ord_ini As Integer = 0, r_dpc As Integer
        Dim primer_registro_ord_fab As Boolean, j As Integer, rs_lot_5 As DataSet, k As Integer
        Dim rc_cfa As DataRow, rdf1 As DataRow, row_c As DataRow, r_art As DataRow, row_lot As DataRow, ssql As String
        Dim A As Double, B As Double, Al As Short
        Dim flag_contador As Boolean
        Rarena()
        primer_registro_ord_fab = False
        rc_cfa = Nothing
        rdf1 = Nothing
        rs_lot_5 = Nothing
        ssql = ""
        ' The article range always applies, while the family range is added only when either bound
        ' is given.
        ssql = ssql & Construct(ArtIni & ":" & ArtFin, "CODART", "A")
        If Not Nada(FamIni) Or Not Nada(FamFin) Then ssql = ssql & Construct(FamIni & ":" & FamFin, "FAMART", "N")
        ' The subquery keeps only articles that have lines on 'PED' documents of orders not in
        ' state 'X', for customers whose BLQCLI is not 'S', within the order date and number
        ' ranges.
        ssql = ssql & " AND CODART IN (SELECT DISTINCT CODDPC FROM VI_CPC_DPC INNER JOIN CLI ON CLICPC = CODCLI WHERE ISNULL(BLQCLI,'') <> 'S' AND " & Quita_and(Construct(FecIni & ":" & FecFin, "FECCPC", "F")) & Construct(NumIni & ":" & NumFin, "NUMCPC", "N") & " AND DOCDPC = 'PED' AND ESTCPC <> 'X') "
        sql_sel = "SELECT CODART, DESART, GLOART FROM ART WHERE " & Quita_and(ssql)
        Data_Set_Sel1 = Sel(sql_sel)
        For Each r_art In Data_Set_Sel1.Tables(0).Rows
            ' The article's own code is passed as both bounds, so the returned lines belong to
            ' this article alone; the other filters still apply.
            rs_lin_dpc = Lineas_DPC_Fabricacion(FecIni, FecFin, CliIni, CliFin, DieIni, DieFin, r_art("CODART"), r_art("CODART"), PriCli, FamIni, FamFin, FeeIni, FeeFin, "", AgeIni, AgeFin, TipCliIni, TipCliFin, NumIni, NumFin)
            If rs_lin_dpc.Tables(0).Rows.Count > 0 Then
                ' GALLATIA generates without asking. Elsewhere the prompt defaults to No.
                If Empresa("GALLATIA") Then
                    Al = vbYes
                Else
                    Al = MsgBox("¿Generar orden de fabricación del Artículo " & Trim(r_art("CODART")) & vbNewLine & Trim(r_art("DESART")) & " ?", vbYesNo + vbDefaultButton2)
                End If
                If Al = vbYes Then
                    ' GARDANO reuses an open order that already holds this article, but only when
                    ' it has no DF3 and no DF5 rows. New lines then continue after its highest
                    ' LINDF1.
                    If Empresa("GARDANO") Then
                        ' When several open headers hold the article, only the first returned row
                        ' is tested for DF3 and DF5 rows; the others are never considered.
                        rc = Sel("SELECT CFA.* FROM CFA INNER JOIN DF1 ON DOCCFA = DOCDF1 AND TIPCFA = TIPDF1 AND NUMCFA = CFADF1 WHERE ESTCFA <> 'X' AND CODDF1 = '" & Texto_Sql(r_art("CODART")) & "'")
                        If rc.Tables(0).Rows.Count > 0 Then
                            If Sel("SELECT COUNT(*) FROM DF3 WHERE DOCDF3 = '" & Texto_Sql(rc.Tables(0).Rows(0)("DOCCFA")) & "' AND TIPDF3 = '" & Texto_Sql(rc.Tables(0).Rows(0)("TIPCFA")) & "' AND CFADF3 = '" & Texto_Sql(rc.Tables(0).Rows(0)("NUMCFA")) & "'").Tables(0).Rows(0)(0) = 0 Then
                                If Sel("SELECT COUNT(*) FROM DF5 WHERE DOCDF5 = '" & Texto_Sql(rc.Tables(0).Rows(0)("DOCCFA")) & "' AND TIPDF5 = '" & Texto_Sql(rc.Tables(0).Rows(0)("TIPCFA")) & "' AND CFADF5 = '" & Texto_Sql(rc.Tables(0).Rows(0)("NUMCFA")) & "'").Tables(0).Rows(0)(0) = 0 Then
                                    flag_primer_reg = True
                                    rc_cfa = rc.Tables(0).Rows(0)
                                    ' Starting from the highest existing LINDF1 means the first
                                    ' new line is that value plus 10; for example, a highest line
                                    ' of 30 gives 40.
                                    r_dpc = Max_Campo("DF1", "LINDF1", "DOCDF1 = '" & Texto_Sql(rc_cfa("DOCCFA")) & "' AND TIPDF1 = '" & Texto_Sql(rc_cfa("TIPCFA")) & "' AND CFADF1 = " & rc_cfa("NUMCFA"))
                                End If
                            End If
                        End If
                    End If
                    ' flag_primer_reg goes back to False only when a DRARETO header is deleted
                    ' below. Otherwise only the first confirmed article gets a new header, and later
                    ' articles append lines to the same rc_cfa, with r_dpc continuing from its last value.
                    If flag_primer_reg = False Then
                        rc_cfa = New_Row("CFA")
                        rc_cfa("DOCCFA") = Par("FABTIPORD")
                        rc_cfa("TIPCFA") = "0"
                        ' The new header takes its number from Contador_Acu, and the loop further
                        ' down keeps drawing numbers until Existe_Cfa rejects the drawn one.
                        rc_cfa("NUMCFA") = Contador_Acu(flag_contador, "", "G", 96)
                        rc_cfa("ESTCFA") = "P"
                        ' Customer and the DO1/TI1/CD1/LI1 reference come from the first order
                        ' line of this article only, even when several customers' lines are
                        ' gathered.
                        rc_cfa("CLICFA") = rs_lin_dpc.Tables(0).Rows(0)("CLICPC")
                        rc_cfa("FECCFA") = Date.Today
                        rc_cfa("HORCFA") = Valor_00(Dato_Especial("!HORA"))
                        If Empresa("DRARETO") Then rc_cfa("HINCFA") = 99
                        ' A CFAALMORI value of "!P-WAL" means the origin is taken from the WAL
                        ' parameter instead of the literal setting.
                        If Par("CFAALMORI") = "!P-WAL" Then
                            rc_cfa("ORICFA") = Par("WAL")
                        Else
                            rc_cfa("ORICFA") = Par("CFAALMORI")
                        End If
                        ' The destination warehouse is copied into each DF1 line's ALMDF1, and the
                        ' lot search then looks for batches in that warehouse.
                        rc_cfa("DESCFA") = Par("WAL")
                        rc_cfa("EMPCFA") = Glo_Usu
                        rc_cfa("TXTCFA") = "Desde " & FecIni & " hasta " & FecFin
                        rc_cfa("PROCFA") = 999999
                        rc_cfa("DO1CFA") = rs_lin_dpc.Tables(0).Rows(0)("DOCDPC")
                        rc_cfa("TI1CFA") = rs_lin_dpc.Tables(0).Rows(0)("TIPDPC")
                        rc_cfa("CD1CFA") = rs_lin_dpc.Tables(0).Rows(0)("CDCDPC")
                        rc_cfa("LI1CFA") = rs_lin_dpc.Tables(0).Rows(0)("LINDPC")
                        QuitarNulos(rc_cfa)
                        If Empresa("DRARETO") Then
                            ' InputBox returns an empty string on Cancel, so the prompt repeats
                            ' until a non-empty line is typed.
                            Do While Nada(rc_cfa("SECCFA"))
                                rc_cfa("SECCFA") = InputBox("INDIQUE LÍNEA DE FABRICACIÓN" & vbNewLine & Trim(r_art("CODART")) & vbNewLine & Trim(r_art("DESART")), "LÍNEA DE FABRICACIÓN")
                            Loop
                        End If
                        Do While Existe_Cfa(rc_cfa("DOCCFA"), rc_cfa("TIPCFA"), rc_cfa("NUMCFA"))
                            rc_cfa("NUMCFA") = Contador_Acu(flag_contador, "", "G", 96)
                        Loop
                        Graba("CFA", rc_cfa, "A")
                        ' Resetting to 0 makes the first line of a new header number 10.
                        r_dpc = 0
                        ' Only the first created header sets num_row_df1, while lin_num_ord_ini
                        ' follows every new header, so together they bound the range processed
                        ' after the loop.
                        If num_row_df1 = 0 Then num_row_df1 = rc_cfa("NUMCFA")
                        lin_num_ord_ini = rc_cfa("NUMCFA")
                        primer_registro_ord_fab = True
                        flag_primer_reg = True
                    End If
                    Dim cant_cpc As Double, peso_cpc As Double
                    ' Quantity and weight are summed over all of this article's order lines; when
                    ' both totals are 0 or less, nothing is written for the article.
                    cant_cpc = Total_Ds(rs_lin_dpc, "CANDPC")
                    peso_cpc = Total_Ds(rs_lin_dpc, "PESDPC")
                    If (cant_cpc > 0 Or peso_cpc > 0) Then
                        r_dpc = r_dpc + 10
                        rdf1 = New_Row("DF1")
                        rdf1("DOCDF1") = rc_cfa("DOCCFA")
                        rdf1("TIPDF1") = rc_cfa("TIPCFA")
                        rdf1("CFADF1") = rc_cfa("NUMCFA")
                        rdf1("LINDF1") = r_dpc
                        rdf1("FECDF1") = Date.Today
                        rdf1("CODDF1") = r_art("CODART")
                        rdf1("DESDF1") = r_art("DESART")
                        rdf1("ALMDF1") = rc_cfa("DESCFA")
                        rdf1("CANDF1") = cant_cpc
                        rdf1("PESDF1") = peso_cpc
                        If Par("LOT") = "S" And Nada(rdf1("LOTDF1")) Then
                            ' k indexes the order line currently being matched against batches,
                            ' starting from the first.
                            k = 0
otra_lote_linea_df1:
                            ' Par("FABTIPORD") being "FAB" selects "S" as the last argument of the
                            ' batch search, and any other value selects "N".
                            If Par("FABTIPORD") = "FAB" Then
                                Busca_Lotes_Disponibles(rdf1("CODDF1"), rdf1("ALMDF1"), 0, 0, "", rs_lot_5, , , , , "S")
                            Else
                                Busca_Lotes_Disponibles(rdf1("CODDF1"), rdf1("ALMDF1"), 0, 0, "", rs_lot_5, , , , , "N")
                            End If
                            For Each row_lot In rs_lot_5.Tables(0).Rows
                                ' A batch that covers both quantity and weight of the current order
                                ' line puts its lot on that line, and those amounts no longer need
                                ' to be produced.
                                If row_lot("EXIS") >= rs_lin_dpc.Tables(0).Rows(k)("CANDPC") And row_lot("PESO") >= rs_lin_dpc.Tables(0).Rows(k)("PESDPC") Then
                                    A = rs_lin_dpc.Tables(0).Rows(k)("CANDPC")
                                    B = rs_lin_dpc.Tables(0).Rows(k)("PESDPC")
                                    cant_cpc = cant_cpc - A
                                    peso_cpc = peso_cpc - B
                                    rs_lin_dpc.Tables(0).Rows(k)("LOTDPC") = row_lot("LOTARA")
                                    Graba("DPC", rs_lin_dpc.Tables(0).Rows(k), "S")
                                    ' k and the batch loop move on together, so each batch row is
                                    ' tested against one order line only.
                                    k = k + 1
                                Else
                                    ' When no batch covers the whole current order line, that line
                                    ' is split: a copy carries this batch's full quantity and lot,
                                    ' and the original keeps the rest. For example, a line of 100
                                    ' units with a 30-unit batch becomes a new line of 30 with the
                                    ' lot and the original reduced to 70.
                                    rc = Sel("SELECT * FROM DPC WHERE DOCDPC = '" & Texto_Sql(rs_lin_dpc.Tables(0).Rows(k)("DOCDPC")) & "' AND TIPDPC = '" & Texto_Sql(rs_lin_dpc.Tables(0).Rows(k)("TIPDPC")) & "' AND CDCDPC = " & rs_lin_dpc.Tables(0).Rows(k)("CDCDPC") & " AND LINDPC = " & rs_lin_dpc.Tables(0).Rows(k)("LINDPC"))
                                    row_c = New_Row("DPC")
                                    ' Columns are copied by position from the stored row, so the
                                    ' new row starts as an exact copy before the lot, line number
                                    ' and amounts change.
                                    For j = 0 To rc.Tables(0).Columns.Count - 1
                                        row_c(j) = rc.Tables(0).Rows(0)(j)
                                    Next
                                    row_c("LOTDPC") = row_lot("LOTARA")
otra_linea_con_otro_lote:
                                    If Existe_Det(row_c("DOCDPC"), row_c("TIPDPC"), row_c("CDCDPC"), row_c("LINDPC"), "E") Then
                                        row_c("LINDPC") = row_c("LINDPC") + 10
                                        GoTo otra_linea_con_otro_lote
                                    End If
                                    A = row_lot("EXIS")
                                    B = row_lot("PESO")
                                    row_c("CANDPC") = A
                                    row_c("PESDPC") = B
                                    ' Boxes are recomputed as units divided by units per box, the
                                    ' same formula used for the reduced original below.
                                    row_c("CAJDPC") = row_c("CANDPC") / row_c("UNICAJDPC")
                                    cant_cpc = cant_cpc - A
                                    peso_cpc = peso_cpc - B
                                    row_c("TOTDPC") = Total_Linea(row_c, "DPC")
                                    QuitarNulos(row_c)
                                    Graba("DPC", row_c, "A")
                                    ' The stored original loses exactly what the copy took, and
                                    ' the in-memory row at index k is synced so later sums and the
                                    ' DF1 link see the reduced amounts; the copy itself is not
                                    ' added to rs_lin_dpc.
                                    rc.Tables(0).Rows(0)("CANDPC") = rc.Tables(0).Rows(0)("CANDPC") - A
                                    rc.Tables(0).Rows(0)("PESDPC") = rc.Tables(0).Rows(0)("PESDPC") - B
                                    rc.Tables(0).Rows(0)("CAJDPC") = rc.Tables(0).Rows(0)("CANDPC") / rc.Tables(0).Rows(0)("UNICAJDPC")
                                    rc.Tables(0).Rows(0)("TOTDPC") = Total_Linea(rc.Tables(0).Rows(0), "DPC")
                                    rs_lin_dpc.Tables(0).Rows(k)("CANDPC") = rc.Tables(0).Rows(0)("CANDPC")
                                    rs_lin_dpc.Tables(0).Rows(k)("PESDPC") = rc.Tables(0).Rows(0)("PESDPC")
                                    rs_lin_dpc.Tables(0).Rows(k)("CAJDPC") = rc.Tables(0).Rows(0)("CAJDPC")
                                    rs_lin_dpc.Tables(0).Rows(k)("TOTDPC") = rc.Tables(0).Rows(0)("TOTDPC")
                                    Graba("DPC", rc.Tables(0).Rows(0), "S")
                                    ' With more than one batch listed, the search restarts from
                                    ' the first batch for the same reduced line k; with one batch
                                    ' or none, the loop simply runs out.
                                    If Not rs_lot_5.Tables(0).Rows.Count <= 1 Then GoTo otra_lote_linea_df1
                                End If
                                If (cant_cpc = 0 And peso_cpc = 0) Or k >= rs_lin_dpc.Tables(0).Rows.Count Then Exit For
                            Next
                        End If
                            ' Only the uncovered remainder is ordered: CANDF1 and PESDF1 are
                            ' overwritten with what batches did not supply.
                            If cant_cpc > 0 Or peso_cpc > 0 Then
                                rdf1("CANDF1") = cant_cpc
                                rdf1("PESDF1") = peso_cpc
                                QuitarNulos(rdf1)
                                Graba("DF1", rdf1, "A")
                                For Each row_dpc In rs_lin_dpc.Tables(0).Rows
                                    row_dpc("DF1DDPC") = rdf1("DOCDF1")
                                    row_dpc("DF1TDPC") = rdf1("TIPDF1")
                                    row_dpc("DF1CDPC") = rdf1("CFADF1")
                                    row_dpc("DF1LDPC") = rdf1("LINDF1")
                                    QuitarNulos(row_dpc)
                                    ' Each order line is saved with just the four link fields,
                                    ' pointing it at the new DF1 line; split copies are not in
                                    ' this set and get no link here.
                                    Graba("DPC", row_dpc, "S", , , , "DF1DDPC,DF1TDPC,DF1CDPC,DF1LDPC")
                                Next
                            Else
                                ' When stock covers everything, no DF1 line is written. For
                                ' DRARETO the header is deleted and the counter is called with "R"
                                ' and that number. The next article that needs manufacturing opens a
                                ' new header; without one, the final loop and message are skipped.
                                MsgBox("Hay suficiente stock y no generará línea de fabricación")
                                If Empresa("DRARETO") Then
                                    MsgBox("Se eliminará el parte " & num_row_df1)
                                    Sql("DELETE FROM CFA WHERE DOCCFA = '" & Texto_Sql(rc_cfa("DOCCFA")) & "' AND TIPCFA = '" & Texto_Sql(rc_cfa("TIPCFA")) & "' AND NUMCFA = " & rc_cfa("NUMCFA"))
                                    Contador_Acu(flag_contador, "", "R", 96, rc_cfa("NUMCFA"), , rc_cfa("DOCCFA"), rc_cfa("TIPCFA"), rc_cfa("NUMCFA"))
                                    primer_registro_ord_fab = False
                                    flag_primer_reg = False
                                End If
                            End If
                            ' For DRARETO, an article with a bill of materials and GLOART other
                            ' than "N" gets a calculated lot. That lot is written to the DF1 line
                            ' and to the first order line together with its link.
                            If cant_cpc > 0 And Empresa("DRARETO") Then
                                If Cadena(r_art("GLOART")) <> "N" Then
                                    If Tiene_Escandallo(r_art("CODART")) Then
                                        ' The lot is calculated from the header's key, the
                                        ' article, PROCFA and FECCFA.
                                        rdf1("LOTDF1") = Calcula_Lote("CFA", "DF2", rc_cfa("DOCCFA"), rc_cfa("TIPCFA"), rc_cfa("NUMCFA"), r_art("CODART"), rc_cfa("PROCFA"), , rc_cfa("FECCFA"))
                                        Graba("DF1", rdf1, "S", , , , "LOTDF1")
                                        Sql("UPDATE DPC SET LOTDPC = '" & Texto_Sql(rdf1("LOTDF1")) & "', DF1DDPC = '" & Texto_Sql(rdf1("DOCDF1")) & "', DF1TDPC = '" & Texto_Sql(rdf1("TIPDF1")) & "', DF1CDPC = " & rdf1("CFADF1") & ", DF1LDPC = " & rdf1("LINDF1") & " WHERE DOCDPC = '" & Texto_Sql(rs_lin_dpc.Tables(0).Rows(0)("DOCDPC")) & "' AND TIPDPC = '" & Texto_Sql(rs_lin_dpc.Tables(0).Rows(0)("TIPDPC")) & "' AND CDCDPC = " & rs_lin_dpc.Tables(0).Rows(0)("CDCDPC") & " AND LINDPC = " & rs_lin_dpc.Tables(0).Rows(0)("LINDPC"))
                                    End If
                                End If
                            End If
                    End If
                End If
            End If
        Next
        If primer_registro_ord_fab Then
            ' Every number from the first through the last created header is processed in steps of
            ' 1, using the document, type, origin and customer of the last header row; for
            ' example, headers 500 and 502 give passes for 500, 501 and 502.
            For i = num_row_df1 To lin_num_ord_ini
                ' A DF1DF2 parameter of "X" turns off only the Df1_Df2_Carga_Escandallo call,
                ' while Actualiza_Cfa still runs for each number.
                If Par("DF1DF2") <> "X" Then
                    Df1_Df2_Carga_Escandallo(rc_cfa("DOCCFA"), rc_cfa("TIPCFA"), i, rc_cfa("ORICFA"), rc_cfa("CLICFA"), , 0)
                End If
                Actualiza_Cfa(rc_cfa("DOCCFA"), rc_cfa("TIPCFA"), i, 0)
                ' For the company that gets the line prompt, each order number is also passed as a
                ' "FUN-DESDOB-CFA" call with document, type, number and 1, separated by "|".
                If Empresa("DRARETO") Then Forms(1).Panta.Procesa_Funcion("(FUN-DESDOB-CFA=" & rc_cfa("DOCCFA") & "|" & rc_cfa("TIPCFA") & "|" & i & "|1)")
            Next
        End If
        ' No summary is shown for the company that skips the confirmation prompt, or when no
        ' header was created.
        If primer_registro_ord_fab And Not Empresa("GALLATIA") Then
            If num_row_df1 = 0 And lin_num_ord_ini = 0 Then
                MsgBox("Pedidos del " & NumIni & " al " & NumFin & " : No se generó ninguna orden de fabricación")
            Else
                MsgBox("Se ha generado desde la orden de fabricación número :" & num_row_df1 & " hasta la " & lin_num_ord_ini)
            End If
        End If
        Rnormal()
    End Sub

#If False Then ' DUPLICADO Texto_Sql: la copia compilada está en FR_MANT.Carga_Co1_Pa1.vb:221-224 (ver README.md)
    Private Function Texto_Sql(valor As Object) As String
        Return Replace("" & valor, "'", "''")
    End Function
#End If
#End Region
End Class
