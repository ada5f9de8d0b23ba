' Generates supplier invoices from unbilled delivery notes of vehicles that carry a percentage or
' fixed amount, one invoice header per client, with the client copied into the supplier table. The
' rows from the main query are sorted by client, vehicle and article, so a change of client closes
' the previous invoice and opens the next one. Headers, lines and supplier records are written
' through Graba. After the loop, the source delivery notes are marked as invoiced and advances are
' offset against the new invoice number range.
Partial Public Class FR_MANT
    Inherits System.Windows.Forms.Form

    Private Sub Genera_Cfp_Velleza(ByVal FecIni As String, ByVal FecFin As String, ByVal FecFra As String, ByVal CliIni As String, ByVal CliFin As String, ByVal MaqIni As String, ByVal MaqFin As String)
        Rarena()
        Dim Ds, Ds1, Ds2, Ds3 As DataSet
        Dim R, RdfP, Ralb, rMae As DataRow
        Dim RcFP As DataRow = Nothing
        Dim C As Integer
        Dim Cli_Ant, Cli_Act, NumIni, NumFin As Integer
        Dim Ok As Boolean
        Dim Mensaje, Txt, Sql As String
        Dim Por_Ant, Fij_Ant, Descuento As Double
        ' The percentage must be a whole number because it is pasted into the SQL as Descuento &
        ' ".00"; 10 becomes "10.00/100", while 10.5 would produce the invalid literal "10.5.00".
        Descuento = InputBox("Indique porcentaje de descuento:", "DESCUENTO", 0)
        If Descuento <> Int(Descuento) Then
            MsgBox("AVISO: NO ADMITE DECIMALES EN EL PORCENTAJE")
            Exit Sub
        End If
        If Descuento <> 0 Then
            If MsgBoxResult.Yes <> MsgBox("AVISO: Ha tecleado un porcentaje de descuento de " & Descuento & "% ¿Desea continuar?", MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2) Then Exit Sub
        End If
        ' Base filter: the vehicle has a nonzero percentage or fixed amount, the client's A_GFACLI
        ' is not 'N', and STOCK-INI notes are left out.
        Sql = "(A_PORVEI <> 0 OR A_FIJVEI <> 0) AND A_GFACLI <> 'N' AND NRECAC <> 'STOCK-INI'"
        C = 0
        NumIni = 0
        NumFin = 0
        Mensaje = formato(FecIni, "dd/mm/yy") & ":" & formato(FecFin, "dd/mm/yy")
        Txt = ""
        ' Date, already-invoiced, vehicle-range and client-range conditions are appended directly
        ' after the base filter, and every later query reuses the combined filter.
        Txt = Txt & Construct(FecIni & ":" & FecFin, "FECCAC", "F")
        Txt = Txt & Construct("<>FACTURADO", "NRECAC", "A")
        Txt = Txt & Construct(MaqIni & ":" & MaqFin, "SRECAC", "A")
        Txt = Txt & Construct(CliIni & ":" & CliFin, "CODCLI", "N")

        ' The insert trigger on DFP is switched off before the invoice lines below are written.
        Datos.Sql("ALTER TABLE DFP DISABLE TRIGGER TR_DFP_INS")
        Cli_Ant = 0
        Por_Ant = 0
        Fij_Ant = 0
        'porcentaje
        Ds = Sel("SELECT CLICAC AS CLI, MATVEI, A_PORVEI, A_FIJVEI, CODDAC AS COD, ROUND(SUM(A_VENDAC)*(1.00-" & Descuento & ".00/100),0) AS CAN, SUM(TOTDAC) AS TOT" &
             " FROM VI_CAC_DAC INNER JOIN VEI ON SRECAC = MATVEI INNER JOIN VI_A_TABACO ON CODDAC = VI_A_TABACO.CODART INNER JOIN CLI ON CLICAC = CODCLI INNER JOIN ART ON CODDAC = ART.CODART" &
             " WHERE " & Sql & Txt & " AND ISNULL(LC4ART,0) IN (0, 0.15)" &
             " GROUP BY CLICAC, MATVEI, A_PORVEI, A_FIJVEI, CODDAC ORDER BY CLICAC, MATVEI, CODDAC")
        For Each R In Ds.Tables(0).Rows
            ' CAN is the quantity after the discount is applied and rounded, so small sums can
            ' drop to zero and are skipped. With a 60% discount, SUM 1 gives 0.4, which rounds to
            ' 0 and creates no line. With 10%, SUM 20 gives 18.
            If R.Item("CAN") <> 0 Then
                ' Cli_Act receives the client code, so one invoice is opened per client. The ORDER
                ' BY on CLICAC keeps each client's rows together, which this change check relies
                ' on.
                Cli_Act = R.Item("CLI")
                ' Cli_Ant starts at 0, so the first client only opens an invoice. Each later
                ' change first closes the previous client's invoice and then opens the new one.
                If Cli_Ant <> Cli_Act Then
                    If Cli_Ant <> 0 Then
                        ' Closes the previous invoice with four total lines, for the 0.15, 0.4,
                        ' 0.35 and 0.3 groups, using codes 5 to 8. Fij_Ant and Por_Ant come from
                        ' the row that opened that invoice, so later vehicles of the same client
                        ' do not change them.
                        Crea_Total_Servicios_Velleza(RcFP.Item("DOCCFP"), RcFP.Item("TIPCFP"), RcFP.Item("NUMCFP"), Fij_Ant, Por_Ant, 0.15, 5)
                        Crea_Total_Servicios_Velleza(RcFP.Item("DOCCFP"), RcFP.Item("TIPCFP"), RcFP.Item("NUMCFP"), Fij_Ant, Por_Ant, 0.4, 6)
                        Crea_Total_Servicios_Velleza(RcFP.Item("DOCCFP"), RcFP.Item("TIPCFP"), RcFP.Item("NUMCFP"), Fij_Ant, Por_Ant, 0.35, 7)
                        Crea_Total_Servicios_Velleza(RcFP.Item("DOCCFP"), RcFP.Item("TIPCFP"), RcFP.Item("NUMCFP"), Fij_Ant, Por_Ant, 0.3, 8)
                        ' Totals are recalculated only after the four total lines exist, so they
                        ' include those lines.
                        Actualiza_Totales_Doc("R", RcFP.Item("DOCCFP"), RcFP.Item("TIPCFP"), RcFP.Item("NUMCFP"))
                    End If
                    Ds1 = Get_Pro(Ok, Cli_Act)
                    ' When Ok comes back True, a new supplier row is built from the client's data
                    ' and an account is created with Crea_Mae. Otherwise the existing supplier row
                    ' only has its name, tax id and address refreshed from the client.
                    If Ok Then
                        rMae = New_row("PRO")
                        rMae = Valores_Defecto_Fic(rMae)
                        rMae.Item("CODPRO") = Cli_Act
                        Ds2 = Get_Cli(Ok, R.Item("CLI"))
                        rMae.Item("NOMPRO") = Ds2.Tables(0).Rows(0).Item("NOMCLI")
                        rMae.Item("RZSPRO") = Ds2.Tables(0).Rows(0).Item("RZSCLI")
                        rMae.Item("CIFPRO") = Ds2.Tables(0).Rows(0).Item("CIFCLI")
                        rMae.Item("DIRPRO") = Ds2.Tables(0).Rows(0).Item("DIRCLI")
                        rMae.Item("CPOPRO") = Ds2.Tables(0).Rows(0).Item("CPOCLI")
                        rMae.Item("POBPRO") = Ds2.Tables(0).Rows(0).Item("POBCLI")
                        rMae.Item("PROPRO") = Ds2.Tables(0).Rows(0).Item("PROCLI")
                        rMae.Item("FPAPRO") = 22
                        ' The subtraction is evaluated before the concatenation, so client 300123
                        ' gives "41.123" before Puntet is applied.
                        rMae.Item("CUEPRO") = Puntet("41." & Cli_Act - 300000)
                        rMae.Item("CCOPRO") = "6211000000"
                        rMae.Item("FACAPRO") = "S"
                        Crea_Mae(rMae.Item("CUEPRO"), rMae.Item("RZSPRO"), rMae.Item("CIFPRO"))
                    Else
                        Ds2 = Get_Cli(Ok, R.Item("CLI"))
                        rMae = Ds1.Tables(0).Rows(0)
                        rMae.Item("NOMPRO") = Ds2.Tables(0).Rows(0).Item("NOMCLI")
                        rMae.Item("RZSPRO") = Ds2.Tables(0).Rows(0).Item("RZSCLI")
                        rMae.Item("CIFPRO") = Ds2.Tables(0).Rows(0).Item("CIFCLI")
                        rMae.Item("DIRPRO") = Ds2.Tables(0).Rows(0).Item("DIRCLI")
                        rMae.Item("CPOPRO") = Ds2.Tables(0).Rows(0).Item("CPOCLI")
                        rMae.Item("POBPRO") = Ds2.Tables(0).Rows(0).Item("POBCLI")
                        rMae.Item("PROPRO") = Ds2.Tables(0).Rows(0).Item("PROCLI")
                    End If
                    QuitarNulos(rMae)
                    Graba("PRO", rMae)
                    'Crea cabecera
                    RcFP = New_row("CFP")
                    RcFP.Item("DOCCFP") = "FAC"
                    RcFP.Item("TIPCFP") = "0"
                    ' The invoice number is taken from Contador_Acu and is reused as the link for
                    ' every DFP line and for the number range at the end.
                    RcFP.Item("NUMCFP") = Contador_Acu(Ok, "", "G", 4)
                    RcFP.Item("SIISNCFP") = "N"
                    RcFP.Item("PROCFP") = Cli_Act
                    RcFP.Item("FECCFP") = FecFra
                    RcFP.Item("HORCFP") = Hora()
                    RcFP.Item("EMPCFP") = Comun_Publico.Glo_Usu
                    RcFP.Item("AGECFP") = 1
                    ' Falls back to payment method 22 when the supplier row has none.
                    If Nada(rMae.Item("FPAPRO"), True) Then
                        RcFP.Item("FPACFP") = 22
                    Else
                        RcFP.Item("FPACFP") = rMae.Item("FPAPRO")
                    End If
                    RcFP.Item("DIECFP") = 1
                    RcFP.Item("IVACFP") = "I"
                    RcFP.Item("REQCFP") = "N"
                    RcFP.Item("ESTCFP") = "P"
                    ' The header records the vehicle of the row that opened it, even when the same
                    ' client's later rows belong to other vehicles.
                    RcFP.Item("NRECFP") = R.Item("MATVEI")
                    RcFP.Item("TXTCFP") = Mensaje
                    RcFP.Item("SRECFP") = Factura_Recibida_Automatica(RcFP.Item("PROCFP"), RcFP.Item("FECCFP"))
                    QuitarNulos(RcFP)
                    Graba("CFP", RcFP, "A")
                    'Cuenta cabeceras generados y guarda numero factura
                    C = C + 1
                    If NumIni = 0 Then
                        NumIni = RcFP.Item("NUMCFP")
                    End If
                    NumFin = RcFP.Item("NUMCFP")
                    'BONIFICACIONES
                    Ds2 = Sel("SELECT CLICAC AS CLI, MATVEI, A_PORVEI, A_FIJVEI, CODDAC AS COD, ROUND(SUM(A_VENDAC)*(1.00-" & Descuento & ".00/100),0) AS CAN, SUM(TOTDAC) AS TOT" &
             " FROM VI_CAC_DAC INNER JOIN VEI ON SRECAC = MATVEI INNER JOIN VI_A_TABACO ON CODDAC = VI_A_TABACO.CODART INNER JOIN CLI ON CLICAC = CODCLI INNER JOIN ART ON CODDAC = ART.CODART" &
             " WHERE " & Sql & Txt & " AND ( ISNULL(LC4ART,0) = 0.30 ) AND CLICAC = " & R.Item("CLI") & " AND SRECAC = '" & Replace(R.Item("MATVEI") & "", "'", "''") & "'" &
             " GROUP BY CLICAC, MATVEI, A_PORVEI, A_FIJVEI, CODDAC ORDER BY CLICAC, MATVEI, CODDAC")
                    For Each Ralb In Ds2.Tables(0).Rows
                        RdfP = New_row("DFP")
                        RdfP.Item("DOCDFP") = RcFP.Item("DOCCFP")
                        RdfP.Item("TIPDFP") = RcFP.Item("TIPCFP")
                        RdfP.Item("CDPDFP") = RcFP.Item("NUMCFP")
                        RdfP.Item("LINDFP") = 10 + Max_Campo("DFP", "LINDFP", "DOCDFP = 'FAC' AND TIPDFP = '0' AND CDPDFP = " & RcFP.Item("NUMCFP"))
                        RdfP.Item("CODDFP") = Ralb.Item("COD")
                        RdfP.Item("ALMDFP") = 0
                        RdfP.Item("DESDFP") = Get_Art(Ok, Ralb.Item("COD")).Tables(0).Rows(0).Item("DESART")
                        RdfP.Item("CANDFP") = Ralb.Item("CAN")
                        QuitarNulos(RdfP)
                        Graba("DFP", RdfP, "A")
                    Next
                    'SERVICIOS
                    Ds2 = Sel("SELECT CLICAC AS CLI, MATVEI, A_PORVEI, A_FIJVEI, CODDAC AS COD, ROUND(SUM(A_VENDAC)*(1.00-" & Descuento & ".00/100),0) AS CAN, SUM(TOTDAC) AS TOT" &
             " FROM VI_CAC_DAC INNER JOIN VEI ON SRECAC = MATVEI INNER JOIN VI_A_TABACO ON CODDAC = VI_A_TABACO.CODART INNER JOIN CLI ON CLICAC = CODCLI INNER JOIN ART ON CODDAC = ART.CODART" &
             " WHERE " & Sql & Txt & " AND ( ISNULL(LC4ART,0) = 0.35 ) AND CLICAC = " & R.Item("CLI") & " AND SRECAC = '" & Replace(R.Item("MATVEI") & "", "'", "''") & "'" &
             " GROUP BY CLICAC, MATVEI, A_PORVEI, A_FIJVEI, CODDAC ORDER BY CLICAC, MATVEI, CODDAC")
                    For Each Ralb In Ds2.Tables(0).Rows
                        RdfP = New_row("DFP")
                        RdfP.Item("DOCDFP") = RcFP.Item("DOCCFP")
                        RdfP.Item("TIPDFP") = RcFP.Item("TIPCFP")
                        RdfP.Item("CDPDFP") = RcFP.Item("NUMCFP")
                        RdfP.Item("LINDFP") = 10 + Max_Campo("DFP", "LINDFP", "DOCDFP = 'FAC' AND TIPDFP = '0' AND CDPDFP = " & RcFP.Item("NUMCFP"))
                        RdfP.Item("CODDFP") = Ralb.Item("COD")
                        RdfP.Item("ALMDFP") = 0
                        RdfP.Item("DESDFP") = Get_Art(Ok, Ralb.Item("COD")).Tables(0).Rows(0).Item("DESART")
                        RdfP.Item("CANDFP") = Ralb.Item("CAN")
                        QuitarNulos(RdfP)
                        Graba("DFP", RdfP, "A")
                    Next
                    'SEGURIDAD
                    Ds2 = Sel("SELECT CLICAC AS CLI, MATVEI, A_PORVEI, A_FIJVEI, CODDAC AS COD, ROUND(SUM(A_VENDAC)*(1.00-" & Descuento & ".00/100),0) AS CAN, SUM(TOTDAC) AS TOT" &
             " FROM VI_CAC_DAC INNER JOIN VEI ON SRECAC = MATVEI INNER JOIN VI_A_TABACO ON CODDAC = VI_A_TABACO.CODART INNER JOIN CLI ON CLICAC = CODCLI INNER JOIN ART ON CODDAC = ART.CODART" &
             " WHERE " & Sql & Txt & " AND ( ISNULL(LC4ART,0) = 0.4 ) AND CLICAC = " & R.Item("CLI") & " AND SRECAC = '" & Replace(R.Item("MATVEI") & "", "'", "''") & "'" &
             " GROUP BY CLICAC, MATVEI, A_PORVEI, A_FIJVEI, CODDAC ORDER BY CLICAC, MATVEI, CODDAC")
                    For Each Ralb In Ds2.Tables(0).Rows
                        RdfP = New_row("DFP")
                        RdfP.Item("DOCDFP") = RcFP.Item("DOCCFP")
                        RdfP.Item("TIPDFP") = RcFP.Item("TIPCFP")
                        RdfP.Item("CDPDFP") = RcFP.Item("NUMCFP")
                        RdfP.Item("LINDFP") = 10 + Max_Campo("DFP", "LINDFP", "DOCDFP = 'FAC' AND TIPDFP = '0' AND CDPDFP = " & RcFP.Item("NUMCFP"))
                        RdfP.Item("CODDFP") = Ralb.Item("COD")
                        RdfP.Item("ALMDFP") = 0
                        RdfP.Item("DESDFP") = Get_Art(Ok, Ralb.Item("COD")).Tables(0).Rows(0).Item("DESART")
                        RdfP.Item("CANDFP") = Ralb.Item("CAN")
                        QuitarNulos(RdfP)
                        Graba("DFP", RdfP, "A")
                    Next
                    ' These values are kept so that the close-out of this invoice, at the next
                    ' client change or after the loop, uses this client's data.
                    Cli_Ant = Cli_Act
                    Por_Ant = R.Item("A_PORVEI")
                    Fij_Ant = R.Item("A_FIJVEI")
                End If
                'Crea dfp
                RdfP = New_row("DFP")
                RdfP.Item("DOCDFP") = RcFP.Item("DOCCFP")
                RdfP.Item("TIPDFP") = RcFP.Item("TIPCFP")
                RdfP.Item("CDPDFP") = RcFP.Item("NUMCFP")
                RdfP.Item("LINDFP") = 10 + Max_Campo("DFP", "LINDFP", "DOCDFP = 'FAC' AND TIPDFP = '0' AND CDPDFP = " & RcFP.Item("NUMCFP"))
                RdfP.Item("CODDFP") = R.Item("COD")
                RdfP.Item("ALMDFP") = 0
                RdfP.Item("DESDFP") = Get_Art(Ok, R.Item("COD")).Tables(0).Rows(0).Item("DESART")
                RdfP.Item("CANDFP") = R.Item("CAN")
                QuitarNulos(RdfP)
                Graba("DFP", RdfP, "A")
            End If
        Next
        ' Closes the last open invoice, which no client change inside the loop reaches. Cli_Ant
        ' stays 0 when no row had a quantity, so nothing is closed then.
        If Cli_Ant <> 0 Then
            Crea_Total_Servicios_Velleza(RcFP.Item("DOCCFP"), RcFP.Item("TIPCFP"), RcFP.Item("NUMCFP"), Fij_Ant, Por_Ant, 0.15, 5)
            Crea_Total_Servicios_Velleza(RcFP.Item("DOCCFP"), RcFP.Item("TIPCFP"), RcFP.Item("NUMCFP"), Fij_Ant, Por_Ant, 0.4, 6)
            Crea_Total_Servicios_Velleza(RcFP.Item("DOCCFP"), RcFP.Item("TIPCFP"), RcFP.Item("NUMCFP"), Fij_Ant, Por_Ant, 0.35, 7)
            Crea_Total_Servicios_Velleza(RcFP.Item("DOCCFP"), RcFP.Item("TIPCFP"), RcFP.Item("NUMCFP"), Fij_Ant, Por_Ant, 0.3, 8)
            Actualiza_Totales_Doc("R", RcFP.Item("DOCCFP"), RcFP.Item("TIPCFP"), RcFP.Item("NUMCFP"))
        End If
        ' The marking must run after every query above, because the combined filter excludes notes
        ' already set to FACTURADO. The "#001#" calls wrap the updates to CAC.
        Deshabilita_Tri_Res("#001#")
        ' This query has no ART join and no LC4ART condition. It therefore marks every delivery
        ' note that matches the filter, including notes whose lines produced no invoice line.
        Ds = Sel("SELECT DISTINCT NUMCAC FROM VI_CAC_DAC INNER JOIN VEI ON SRECAC = MATVEI INNER JOIN VI_A_TABACO ON CODDAC = CODART INNER JOIN CLI ON CLICAC = CODCLI" &
                 " WHERE " & Sql & Txt)
        For Each R In Ds.Tables(0).Rows
            Datos.Sql("UPDATE CAC SET NRECAC = 'FACTURADO' WHERE DOCCAC = 'ALB' AND TIPCAC = '0' AND NUMCAC = " & R.Item(0))
        Next
        Deshabilita_Tri_Res("#001#", False)
        ' Selects the invoices numbered from NumIni to NumFin and offsets advances on each one up
        ' to FecFin. With no invoice generated, the range is 0:0.
        Ds3 = Sel("SELECT DOCCFP,TIPCFP,NUMCFP,PROCFP,FECCFP,SRECFP,TOTCFP FROM CFP WHERE DOCCFP = 'FAC' AND TIPCFP = '0' " & Construct(NumIni & ":" & NumFin, "NUMCFP", "N"))
        For Each R In Ds3.Tables(0).Rows
            Compensa_Anticipos_Pro(R.Item("DOCCFP"), R.Item("TIPCFP"), R.Item("NUMCFP"), "1", R.Item("FECCFP"), FecFin)
        Next
        Rnormal()
        ' C counts invoice headers, not lines, so the message reports one invoice per client
        ' processed.
        If C = 0 Then
            MsgBox("NO SE GENERÓ NINGUNA FACTURA")
        Else
            MsgBox("Han sido generadas " & C & " facturas de proveedor")
        End If
    End Sub

End Class
