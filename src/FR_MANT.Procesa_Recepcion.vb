' Turns a goods receipt (a CRR header with DRR lines) into a purchase delivery note and links it
' to the supplier's open purchase orders. Procesa_Recepcion first matches receipt lines against
' pending CPP/DPP order lines of the same supplier and DIECRR, passing each matched amount to
' Procesa_Funcion and recording it in ASIDRR/ASIPESDRR. It then writes any unmatched remainder as
' new DAP lines on the note held in VA2CPP, creating a CAP header when none exists. It stores the
' note's ALB/0/number on the receipt and recomputes totals. Optionally it generates and prints
' labels.
Imports System.Data.SqlClient
Imports System.Drawing.Printing
Imports System.Data.OleDb
Imports System.Drawing.Text
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.ComponentModel.TypeConverter
Imports MailKit.Net.Smtp
Imports MimeKit
Imports System.Security.Cryptography
Imports [Select].Pdf

Partial Public Class FR_MANT
    Inherits System.Windows.Forms.Form

#Region "********** CALCULOS **********"


#If False Then ' DUPLICADO Texto_Sql: la copia compilada está en FR_MANT.Carga_Co1_Pa1.vb:221-224 (ver README.md)
    ''' <summary>
    ''' Inside #If False, so it is never compiled. It doubles every single quote so the value can
    ''' sit inside a SQL string literal, e.g. O'Neil becomes O''Neil.
    ''' </summary>
    Private Function Texto_Sql(ByVal valor As Object) As String
        Return Replace(Convert.ToString(valor), "'", "''")
    End Function
#End If

    ''' <summary>
    ''' Runs as one pass over the receipt shown in the form. Form fields NUMCRR, PROCRR, DIECRR and
    ''' VA2CPP drive every query. VA2CPP must hold the delivery note number, or be empty so a new
    ''' one is created. When Glo_Tallas is True the linking is skipped and only the label step can
    ''' run.
    ''' </summary>
    Private Sub Procesa_Recepcion()

        ' Used only as a switch alongside Empresa("MIVAZA"). It is never set to False here, so the
        ' MIVAZA lot override always applies for that company.
        Dim eliminar_sin_sal As Boolean = True
        Dim Par4 As String
        Dim ds_pedf As DataSet
        Dim ds_der As DataSet
        Dim ds_pro As DataSet
        Dim ds_art As DataSet

        Dim Dr_cap As DataRow
        Dim Dr_dap As DataRow
        Dim dr_fani As DataRow

        Dim Num_dap As Integer
        Dim Cant As Double
        Dim Pes As Double
        Dim PedOk As Boolean
        Dim Err As Boolean
        ' Assigned False here and again below, and never set True. Every branch guarded by "=
        ' False" therefore always runs.
        Dim Sumar_Totales_Bruto As Boolean = False

        ' Cleared before the first link, so FUN-ENLACE-C-A never sees lot values left over from an
        ' earlier receipt.
        Comm_Par4 = ""
        Comm_Par5 = ""

        ' Keeps the current ST0 parameter, because the ST0 caption is forced to "N" while the
        ' receipt is processed. It is put back just before Rnormal at the end.
        Par4 = Par("ST0")
        Par_Tab.Columns("ST0").Caption = "N"

        Sumar_Totales_Bruto = False
        ' Paired with Rnormal at the end of the method. An exception in between skips both that
        ' call and the caption restore.
        Rarena()

        ' Glo_Tallas True skips both the order linking and the delivery note generation.
        If Glo_Tallas = False Then

            'RECORREMOS TODOS LOS PEDIDOS PENDIENTES DEL MISMO CLIENTE DE ESTE ALBARAN DE COMPRA
            Do
                ' Each pass re-reads the pending orders, because the previous pass changed
                ' ASIDRR/ASIPESDRR and the links. The loop ends on the first pass that links
                ' nothing, whether the reason is no quantity or weight left on either side or no
                ' more matches.
                PedOk = False
                ' Open order lines are those with ESTCPP below 'X' and quantity or weight still
                ' pending (CANDPP > CA1DPP or PESDPP > PE1DPP). They are joined to their header
                ' and taken oldest first by date, number and line, so older orders are filled
                ' first.
                ds_pedf = Sel("SELECT * FROM CPP, DPP WHERE ESTCPP < 'X' AND (CANDPP > CA1DPP OR PESDPP > PE1DPP) AND DOCCPP = DOCDPP AND TIPCPP = TIPDPP AND NUMCPP = CDPDPP AND PROCPP = " & Valor(Texto("PROCRR").Text) & " AND DIECPP = " & Valor(Texto("DIECRR").Text) & " ORDER BY FECCPP,NUMCPP,LINDPP", "", "", False, False, "", "", False)


                ' For each order line, only the first DRR line (lowest LINDRR) of this receipt
                ' with the same article and something still unassigned is used.
                For Each Dr_cap In ds_pedf.Tables(0).Rows
                    'LEEMOS EL DETALLE DEL PEDIDO CON MAS PENDIENTE DE SERVIR
                    ds_der = Sel("SELECT * FROM DRR WHERE " & _
              "NUMDRR = " & Valor(Texto("NUMCRR").Text) & " AND (ISNULL(ASIDRR,0) < ISNULL(CANDRR,0) OR ISNULL(ASIPESDRR,0) < ISNULL(PESDRR,0)) AND " & _
              "ARTDRR = '" & Texto_Sql(Dr_cap("CODDPP")) & "' ORDER BY LINDRR", "", "", False, False, "", "", False)

                    'SI ENCUENTRA ARTICULO IGUAL ASIGNAMOS LA LINEA DEL PEDIDO A LA QUE SE LE QUITE LA ALBARAN
                    If ds_der.Tables(0).Rows.Count > 0 Then

                        '------------------------------------------------------------------------------------------------------------------------
                        ' quitarnulos
                        QuitarNulos(ds_der.Tables(0).Rows(0), True, False, "")

                        ' Links the smaller of the order's pending quantity and the receipt line's
                        ' unassigned quantity. Example: order 10 with 4 served gives 6, receipt 5
                        ' with 2 assigned gives 3, so Cant is 3.
                        Cant = Dr_cap("CANDPP") - Dr_cap("CA1DPP")
                        If Cant > (ds_der.Tables(0).Rows(0)("CANDRR") - ds_der.Tables(0).Rows(0)("ASIDRR")) Then
                            Cant = ds_der.Tables(0).Rows(0)("CANDRR") - ds_der.Tables(0).Rows(0)("ASIDRR")
                        End If
                        ' For these two companies the cap by order is dropped, and the whole
                        ' unassigned receipt quantity is linked even when it exceeds what the
                        ' order still needs.
                        If Empresa("NORDEDEX") Or Empresa("RENRARIX") Then
                            Cant = ds_der.Tables(0).Rows(0)("CANDRR") - ds_der.Tables(0).Rows(0)("ASIDRR")
                        End If

                        ' Weight follows the same min rule. When the order carries no weight but
                        ' quantity is being linked, the receipt's unassigned weight is taken
                        ' whole.
                        Pes = Dr_cap("PESDPP") - Dr_cap("PE1DPP")
                        If (Dr_cap("PESDPP") = 0 And Cant > 0) Or Pes > (ds_der.Tables(0).Rows(0)("PESDRR") - ds_der.Tables(0).Rows(0)("ASIPESDRR")) Then
                            Pes = ds_der.Tables(0).Rows(0)("PESDRR") - ds_der.Tables(0).Rows(0)("ASIPESDRR")
                        End If

                        ' A zero or negative result in both measures links nothing, and this order
                        ' line does not set PedOk.
                        If Cant > 0 Or Pes > 0 Then
                            ' These shared fields pass the receipt line's lot data to the
                            ' FUN-ENLACE-C-A call just below, so they must be set before it.
                            Comm_Par4 = ds_der.Tables(0).Rows(0)("LOTDRR")
                            Comm_Par5 = ds_der.Tables(0).Rows(0)("CA2DRR")
                            Comm_Par6 = ds_der.Tables(0).Rows(0)("LOTPRODRR")
                            ' Builds the pipe-separated link command from the order document,
                            ' type, number and line, today's date, the quantity, the delivery note
                            ' number in VA2CPP, and the weight. The position of each field in the
                            ' string matters.
                            Procesa_Funcion("(FUN-ENLACE-C-A=" & _
                            "CPP|" & Dr_cap("DOCCPP") & "|" & Dr_cap("TIPCPP") & "|CAP|ALB|0" & "|" & Dr_cap("NUMCPP") & "|" & Dr_cap("NUMCPP") & "||||||||||||||E||||N||" & Date.Today & "|" & Dr_cap("LINDPP") & "|" & Valor_00(Cant) & "|" & Texto("VA2CPP").Text & "|A|0||" & (Valor_00(Pes)) & ")")
                            ' Marks the linked amounts as assigned on the receipt line. Once
                            ' CANDRR/PESDRR are reached, later passes and the leftover query no
                            ' longer select this line.
                            ds_der.Tables(0).Rows(0)("ASIDRR") = ds_der.Tables(0).Rows(0)("ASIDRR") + Cant
                            ds_der.Tables(0).Rows(0)("ASIPESDRR") = ds_der.Tables(0).Rows(0)("ASIPESDRR") + Pes

                            ' Saves the updated DRR line. PedOk then forces another pass over the
                            ' orders.
                            Graba("DRR", ds_der.Tables(0).Rows(0), "S", "", False, "", "", "", "", "")
                            'ENLAZAMOS EL ALBARAN CON EL PEDIDO
                            PedOk = True
                            ' With lot control on, the receipt's DIX/DIY/DIZ values are copied to
                            ' every DAP line of the note with the same article and lot.
                            If Comun_Publico.Par("LOT") = "S" And ds_der.Tables(0).Rows(0)("LOTDRR") <> "" Then
                                Sql("UPDATE DAP SET DIXDAP = " & Valor_Str(ds_der.Tables(0).Rows(0)("DIXDRR")) & _
                                ", DIYDAP = " & Valor_Str(ds_der.Tables(0).Rows(0)("DIYDRR")) & _
                                ", DIZDAP = " & Valor_Str(ds_der.Tables(0).Rows(0)("DIZDRR")) & _
                                " WHERE DOCDAP = 'ALB'" & _
                                " AND TIPDAP = '0'" & _
                                " AND CDPDAP = " & Valor(Texto("VA2CPP").Text) & _
                                " AND CODDAP = '" & Texto_Sql(ds_der.Tables(0).Rows(0)("ARTDRR")) & "'" & _
                                " AND LOTDAP = '" & Texto_Sql(ds_der.Tables(0).Rows(0)("LOTDRR")) & "'", "", False, True)

                            End If

                        End If


                        '----------------------------------' CREA FICHERO DE ANIMALES --------------------------
                        If Nada(ds_der.Tables(0).Rows(0)("PNADRR"), True) = False Or Nada(ds_der.Tables(0).Rows(0)("PSADRR"), True) = False Or Nada(ds_der.Tables(0).Rows(0)("PCRDRR"), True) = False Then
                            ' Builds an animal record for each matched receipt line that has
                            ' PNADRR, PSADRR or PCRDRR, even when nothing was linked above.
                            dr_fani = New_row("FANI")
                            dr_fani("CROFANI") = ds_der.Tables(0).Rows(0)("LOTDRR")
                            dr_fani("DENVENFANI") = ds_der.Tables(0).Rows(0)("DENVENDRR")
                            dr_fani("ET1FANI") = ds_der.Tables(0).Rows(0)("ET1DRR")
                            dr_fani("ET2FANI") = ds_der.Tables(0).Rows(0)("ET2DRR")
                            dr_fani("ET3FANI") = ds_der.Tables(0).Rows(0)("ET3DRR")
                            dr_fani("ET4FANI") = ds_der.Tables(0).Rows(0)("ET4DRR")
                            dr_fani("PNAFANI") = ds_der.Tables(0).Rows(0)("PNADRR")
                            dr_fani("PCRFANI") = ds_der.Tables(0).Rows(0)("PCRDRR")
                            dr_fani("PSAFANI") = ds_der.Tables(0).Rows(0)("PSADRR")
                            dr_fani("PDEFANI") = ds_der.Tables(0).Rows(0)("PDEDRR")
                            dr_fani("PESFANI") = ds_der.Tables(0).Rows(0)("PESDRR")
                            dr_fani("RSISFANI") = ds_der.Tables(0).Rows(0)("RSISDRR")
                            dr_fani("RSIDFANI") = ds_der.Tables(0).Rows(0)("RSIDDRR")
                            ' When ET1 contains the MILOTE= marker, the lot is ET1 with the marker
                            ' removed. For example, "MILOTE=A12" gives "A12".
                            If InStr(dr_fani("ET1FANI"), "MILOTE=") > 0 Then
                                dr_fani("LOTFANI") = Replace(dr_fani("ET1FANI"), "MILOTE=", "")
                            End If


                            ' For this company the lot is PNADRR followed by today's date in the
                            ' formato pattern. It overrides the ET1-derived lot.
                            If Empresa("MIVAZA") And eliminar_sin_sal Then
                                dr_fani("LOTFANI") = ds_der.Tables(0).Rows(0)("PNADRR") & formato(Glo_Hoy, "yyyymmdd", 0)
                            End If

                            ' This company gets a fixed RSID value when RSIS is empty, plus
                            ' today's date in FDEFANI and a fixed PDEFANI.
                            If Empresa("ELSARIA") Then
                                If Comun_Publico.Nada(dr_fani("RSISFANI"), False) Then
                                    dr_fani("RSIDFANI") = "1011555/V"
                                End If
                                dr_fani("FDEFANI") = Date.Today
                                dr_fani("PDEFANI") = 724
                            End If

                            ' Falls back to the receipt line's lot when no other rule produced
                            ' one.
                            If Comun_Publico.Nada(dr_fani("LOTFANI"), False) Then
                                dr_fani("LOTFANI") = ds_der.Tables(0).Rows(0)("LOTDRR")
                            End If
                            QuitarNulos(dr_fani, True, False, "")
                            Graba("FANI", dr_fani, "", "", False, "", "", "", "", "")
                        End If
                        '------------------------------------------------------------------------------------------------

                        ' ENLAZAMOS EL ALBARAN CON EL PEDIDO
                        '*************************************
                        Graba_Docu(Dr_cap("DOCDPP"), Dr_cap("TIPDPP"), Dr_cap("CDPDPP"), "CPP")

                    End If
                Next
            Loop While PedOk = True
            'FIN RECORREMOS TODOS LOS PEDIDOS PENDIENTES DEL MISMO CLIENTE DE ESTE ALBARAN DE COMPRA
            '***************************************************************************************

            'SI SIGUE EXISTIENDO ALGUN ARTICULO SOLICITADO POR EL CLIENTE Y QUE NO EXISTIA EN NINGUN PEDIDO DE COMPRA
            '*********************************************************************************************************
            ds_der = Sel("SELECT * FROM DRR WHERE " & _
            "NUMDRR = '" & Texto_Sql(Texto("NUMCRR").Text) & "' AND (ISNULL(ASIDRR,0) < ISNULL(CANDRR,0) OR ISNULL(ASIPESDRR,0) < ISNULL(PESDRR,0))" & _
            " ORDER BY LINDRR", "", "", False, False, "", "", False)

            ' GENERAMOS AUTOMATICAMENTE EL ALBARAN DE COMPRA
            ' Y SI YA EXISTE LO ENLAZAMOS AQUI
            '*************************************************
            If ds_der.Tables(0).Rows.Count > 0 Then

                '------------------------------------------------------------------------------------------------------------------------
                ' quitarnulos
                QuitarNulos(ds_der.Tables(0).Rows(0), True, False, "")

                ' Whatever is still unassigned after order linking becomes lines on the delivery
                ' note. The supplier row supplies header defaults and the tariff fields for
                ' pricing.
                ds_pro = Get_Pro(Err, TextoText("PROCRR"), "*", False)

                ' Creates the ALB/0 header only when the form has no note number. A new counter
                ' value becomes the number, and the header takes its payment, agent, discount and
                ' tax defaults from the supplier, with state "P".
                If Nada(Texto("VA2CPP").Text, True) Then
                    Dr_cap = New_row("CAP")
                    Dr_cap("DOCCAP") = "ALB"
                    Dr_cap("TIPCAP") = "0"
                    Dr_cap("NUMCAP") = Contador_Acu(Err, "", "G", 8, "", "", "", "", "", "", "")
                    Dr_cap("PROCAP") = ds_pro.Tables(0).Rows(0)("CODPRO")
                    Dr_cap("FPACAP") = ds_pro.Tables(0).Rows(0)("FPAPRO")
                    Dr_cap("AGECAP") = ds_pro.Tables(0).Rows(0)("AGEPRO")
                    Dr_cap("DCOCAP") = ds_pro.Tables(0).Rows(0)("DCOPRO")
                    Dr_cap("DPPCAP") = ds_pro.Tables(0).Rows(0)("DPPPRO")
                    Dr_cap("DESCAP") = ds_pro.Tables(0).Rows(0)("DESPRO")
                    Dr_cap("IVACAP") = ds_pro.Tables(0).Rows(0)("IVAPRO")
                    Dr_cap("REQCAP") = ds_pro.Tables(0).Rows(0)("REQPRO")
                    Dr_cap("DIECAP") = ds_pro.Tables(0).Rows(0)("DIXPRO")
                    Dr_cap("ESTCAP") = "P"
                    Dr_cap("FECCAP") = Date.Today
                    Dr_cap("HORCAP") = Hora()
                    Dr_cap("EMPCAP") = Glo_Usu
                    QuitarNulos(Dr_cap, True, False, "")
                    Graba("CAP", Dr_cap, "A", "", False, "", "", "", "", "")

                    ' Writing the new number back to VA2CPP lets every later DAP insert, update
                    ' and total refer to this header.
                    Texto("VA2CPP").Text = Dr_cap("NUMCAP")
                End If

                ' Dr_cap is reused here to hold each remaining DRR row, not a CAP row.
                For Each Dr_cap In ds_der.Tables(0).Rows
                    QuitarNulos(Dr_cap, True, False, "")
                    Dr_dap = New_row("DAP")
                    Num_dap = Max_Campo("DAP", "LINDAP", "DOCDAP = 'ALB' AND TIPDAP = '0' AND CDPDAP = " & Valor(Texto("VA2CPP").Text), "") + 10
                    Dr_dap("DOCDAP") = "ALB"
                    Dr_dap("TIPDAP") = "0"
                    Dr_dap("CDPDAP") = Texto("VA2CPP").Text
                    Dr_dap("LINDAP") = Num_dap
                    Dr_dap("CODDAP") = Dr_cap("ARTDRR")
                    If Sumar_Totales_Bruto = False Then
                        ' The line carries only the unassigned remainder. For example, received 12
                        ' with 9 already linked gives 3.
                        Dr_dap("CANDAP") = Dr_cap("CANDRR") - Dr_cap("ASIDRR")
                        Dr_dap("PESDAP") = Dr_cap("PESDRR") - Dr_cap("ASIPESDRR")
                    End If
                    ' The production lot comes from LOTPRODRR, or from LOTDRR when that is empty.
                    ' LOTDAP always starts as LOTDRR.
                    If Nada(Dr_cap("LOTPRODRR"), False) = False Then
                        Dr_dap("LOTPRODAP") = Dr_cap("LOTPRODRR")
                    Else
                        Dr_dap("LOTPRODAP") = Dr_cap("LOTDRR")
                    End If
                    Dr_dap("LOTDAP") = Dr_cap("LOTDRR")

                    If Empresa("MIVAZA") And eliminar_sin_sal Then
                        Dr_dap("LOTDAP") = Dr_cap("PNADRR") & formato(Glo_Hoy, "yyyymmdd", 0)
                    End If

                    Dr_dap("CA2DAP") = Dr_cap("CA2DRR")
                    Dr_dap("ALMDAP") = Dr_cap("ALMDRR")
                    Dr_dap("DESDAP") = Dr_cap("DESDRR")
                    If Sumar_Totales_Bruto = False Then
                        ds_art = Get_Art(Err, Dr_cap("ARTDRR"), "*", False)
                        ' Prices the line for this supplier, article, quantity and date into
                        ' PREDAP and its three discounts, using the article's price columns and
                        ' the supplier's tariff.
                        Precios("R", ds_art.Tables(0).Rows(0)("CODART"), Dr_dap("CANDAP"), TextoText("PROCRR"), Date.Today, "", "CAP", "0", ds_art.Tables(0).Rows(0)("PROART"), ds_art.Tables(0).Rows(0)("FAMART"), ds_art.Tables(0).Rows(0)("PV1ART"), ds_art.Tables(0).Rows(0)("PV2ART"), ds_art.Tables(0).Rows(0)("PV3ART"), ds_art.Tables(0).Rows(0)("PV4ART"), ds_art.Tables(0).Rows(0)("PV5ART"), ds_art.Tables(0).Rows(0)("PV6ART"), ds_art.Tables(0).Rows(0)("IVAART"), ds_art.Tables(0).Rows(0)("UNCART"), ds_art.Tables(0).Rows(0)("DT1ART"), ds_pro.Tables(0).Rows(0)("TARPRO"), ds_pro.Tables(0).Rows(0)("TTAPRO"), Dr_dap("PREDAP"), Dr_dap("DT1DAP"), Dr_dap("DT2DAP"), Dr_dap("DT3DAP"), 0, False, "", Cadena(ds_art.Tables(0).Rows(0)("IOFART")), Cadena(ds_art.Tables(0).Rows(0)("FOFART")), TextoText("DIECRR"), IdPantalla, False, 0, "", Dr_dap("ALMDAP"))
                    End If
                    ' A zero price falls back to the PRM row for the article's PROART and code. If
                    ' that row is missing, the price stays zero.
                    If Dr_dap("PREDAP") = 0 And Sumar_Totales_Bruto = False Then
                        Dim ds_pres = Sel("SELECT PREPRM, DT1PRM, DT2PRM, DT3PRM FROM PRM WHERE PROPRM = " & ds_art.Tables(0).Rows(0)("PROART") & " AND ARTPRM = '" & Texto_Sql(ds_art.Tables(0).Rows(0)("CODART")) & "'", "", "", False, False, "", "", False)
                        If ds_pres.Tables(0).Rows.Count > 0 Then
                            QuitarNulos(ds_pres.Tables(0).Rows(0), True, False, "")
                            Dr_dap("PREDAP") = ds_pres.Tables(0).Rows(0)("PREPRM")
                            Dr_dap("DT1DAP") = ds_pres.Tables(0).Rows(0)("DT1PRM")
                            Dr_dap("DT2DAP") = ds_pres.Tables(0).Rows(0)("DT2PRM")
                            Dr_dap("DT3DAP") = ds_pres.Tables(0).Rows(0)("DT3PRM")
                        End If
                    End If
                    Dr_dap("KOUDAP") = Dr_cap("KOUDRR")
                    Dr_dap("DIXDAP") = Dr_cap("DIXDRR")
                    Dr_dap("DIYDAP") = Dr_cap("DIYDRR")
                    Dr_dap("DIZDAP") = Dr_cap("DIZDRR")

                    ' The line total is computed after the price, discounts and quantity are
                    ' final, then the row is added with mode "A".
                    Dr_dap("TOTDAP") = Total_Linea(Dr_dap, "DAP", 2)
                    QuitarNulos(Dr_dap, True, False, "")
                    Graba("DAP", Dr_dap, "A", "", False, "", "", "", "", "")


                    '-------------------------------------------------------------------' CREA FICHERO DE ANIMALES --------------------------
                    If Nada(Dr_cap("PNADRR"), True) = False Or Nada(Dr_cap("PSADRR"), True) = False Or Nada(Dr_cap("PCRDRR"), True) = False Then
                        ' Builds the same animal record as in the order loop, using the same lot
                        ' rules, for each leftover line.
                        dr_fani = New_row("FANI")
                        dr_fani("CROFANI") = Dr_cap("LOTDRR")
                        dr_fani("DENVENFANI") = Dr_cap("DENVENDRR")
                        dr_fani("ET1FANI") = Dr_cap("ET1DRR")
                        dr_fani("ET2FANI") = Dr_cap("ET2DRR")
                        dr_fani("ET3FANI") = Dr_cap("ET3DRR")
                        dr_fani("ET4FANI") = Dr_cap("ET4DRR")
                        dr_fani("PNAFANI") = Dr_cap("PNADRR")
                        dr_fani("PCRFANI") = Dr_cap("PCRDRR")
                        dr_fani("PSAFANI") = Dr_cap("PSADRR")
                        dr_fani("PDEFANI") = Dr_cap("PDEDRR")
                        dr_fani("PESFANI") = Dr_cap("PESDRR")
                        dr_fani("RSISFANI") = Dr_cap("RSISDRR")
                        dr_fani("RSIDFANI") = Dr_cap("RSIDDRR")

                        If InStr(dr_fani("ET1FANI"), "MILOTE=") > 0 Then
                            dr_fani("LOTFANI") = Replace(dr_fani("ET1FANI"), "MILOTE=", "")
                        End If

                        If Empresa("MIVAZA") And eliminar_sin_sal Then
                            dr_fani("LOTFANI") = Dr_cap("PNADRR") & formato(Glo_Hoy, "yyyymmdd", 0)
                        End If

                        If Empresa("ELSARIA") Then
                            If Comun_Publico.Nada(dr_fani("RSISFANI"), False) Then
                                dr_fani("RSIDFANI") = "1011555/V"
                            End If
                            dr_fani("FDEFANI") = Date.Today
                            dr_fani("PDEFANI") = 724

                        End If

                        If Comun_Publico.Nada(dr_fani("LOTFANI"), False) Then
                            dr_fani("LOTFANI") = Dr_cap("LOTDRR")
                        End If
                        QuitarNulos(dr_fani, True, False, "")
                        Graba("FANI", dr_fani, "", "", False, "", "", "", "", "")
                    End If
                    '------------------------------------------------------------------------------------------------
                Next
                ' Shown once after all leftover lines are written, because those lines had no
                ' pending purchase order to match.
                MsgBox("AVISO: Se recibieron más artículos de los pendientes de recibir en pedidos de proveedor")
            End If

            ' Grabamos el albaran en el CAP
            Graba_Docu("ALB", "0", TextoText("VA2CPP"), "CAP")
            ' After the note is registered, the receipt is tied to it both in the form fields and
            ' in its CRR row. The promotions text is then copied to the CAP header with quotes
            ' removed.
            Texto("VA0CRR").Text = "ALB"
            Texto("VA1CRR").Text = "0"
            Texto("VA3CRR").Text = Texto("VA2CPP").Text

            Sql("UPDATE CRR SET VA0CRR = 'ALB', VA1CRR = '0', VA3CRR = " & Valor(Texto("VA2CPP").Text) & " WHERE NUMCRR = '" & Texto_Sql(Texto("NUMCRR").Text) & "'", "", False, True)
            'Grabamos las promociones del pedido en el albaran 
            Sql("UPDATE CAP SET SRECAP = '" & Replace(TextoText("SRECRR"), "'", "") & "'" & _
                " WHERE DOCCAP = 'ALB'" & _
                " AND TIPCAP = '0'" & _
                " AND NUMCAP = " & Valor(Texto("VA2CPP").Text), "", False, True)

            ' Actualizamos el encabezado
            Actualiza_Totales_Doc("R", Texto("VA0CRR").Text, Texto("VA1CRR").Text, Texto("VA3CRR").Text, -1, No_Hagas_Activated, True)

            ' The note's totals are recomputed from its lines before the document is unlocked for
            ' the current user.
            DesBloquea_Doc("CAP", Texto("VA0CRR").Text, Texto("VA1CRR").Text, Texto("VA3CRR").Text, Glo_Usu, False, "")
        End If

        'IMPRIMIR ETIQUETAS SI ESTAN PARAMETRIZADAS EN SI
        If Comun_Publico.Par("ETIQCRR") = "S" And Nada(Texto("VA3CRR").Text, True) = False Then
            ' Clears this user's previous label rows so the print job only contains labels
            ' generated from the note's DAP lines.
            Sql("DELETE FROM ETX WHERE USUETX = '" & Texto_Sql(Glo_Usu) & "'", "", False, True)
            Genera_Etiquetas_Etx("", "", Texto("VA0CRR").Text, Texto("VA1CRR").Text, Texto("VA3CRR").Text, Texto("VA3CRR").Text, "P", "", "", "", "", "", "", "", "", "", "", 0, 0, "", "", "", "", "", "", "", "", "", 0, 0, "", "", Texto("VA0CRR").Text, Texto("VA1CRR").Text, Texto("VA3CRR").Text, "", "", "", "", "", "", "", "", "", "DAP")
            Forms(IdPantalla).Panta.Procesa_Funcion("(FUN-IMPRIMEEAN=" & Par("FORETXPES") & ")")
        End If

        ' Restores the ST0 caption saved at the start, before Rnormal ends the pairing begun by
        ' Rarena.
        Par_Tab.Columns("ST0").Caption = Par4

        Rnormal()

    End Sub

#End Region

End Class
