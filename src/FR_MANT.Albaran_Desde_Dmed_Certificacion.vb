' Builds an ALB document in CAC, with its DAC lines, from a CMED measurement tied to a DIE record,
' then stores the new document's keys back on that CMED row. It reads the CMED header, the client
' joined to the DIE record and the existing CAC documents of that DIE. It then writes the header,
' two separator lines, one summary line per article/description pair, and the remaining quantity
' of each pair. That remaining quantity is first linked to pending VI_CPC_DPC lines through
' Procesa_Funcion, and only the rest becomes a priced line. Every early exit happens before
' anything is saved.
Partial Public Class FR_MANT
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' NumCmed goes through Val before it is placed in the query. TxtCac and FecCac are copied into
    ''' the header, and FecCac must also pass Fecha_Permitida.
    ''' </summary>
    Private Sub Genera_Albaran_Desde_Dmed_Certificacion(ByVal NumCmed As String, ByVal TxtCac As String, ByVal FecCac As String)
        Dim DsCmed As DataSet
        Dim DsCli As DataSet
        Dim DsCac As DataSet
        Dim DsCpc As DataSet
        Dim DsDmed As DataSet
        Dim dr_cac As DataRow
        Dim DrCac As DataRow
        Dim DrMerma As DataRow
        Dim DrDmed As DataRow
        Dim Instruccion As String

        Dim i As Short

        Dim LinAlb As Integer
        Dim CodCli As Integer

        Dim Total As Boolean

        Dim SwCarga As Boolean


        Dim Trob_ant As Double
        Dim Tsuma As Double


        ' These four arrays run in parallel: the same index refers to the same article/description
        ' pair. Index 0 is never filled, so entries live at 1..UBound and every loop starts at 1.
        ' Cat_falta holds the highest measured quantity and Cantidad the unit price.
        Dim Codigo(0) As String
        Dim Descripcion(0) As String

        Dim Cantidad(0) As Double
        Dim Cat_falta(0) As Double

        Dim NumDie As Integer


        Dim Resta As Double
        Dim NO_Salir As Boolean

        Instruccion = "SELECT * FROM CMED WHERE NUMCMED = " & Val(NumCmed)

        DsCmed = Datos.Sel(Instruccion)

        If DsCmed.Tables(0).Rows.Count = 0 Then
            Exit Sub
        End If

        NumDie = Valor(DsCmed.Tables(0).Rows(0).Item("DIECMED"))


        If NumDie = 0 Then
            'Si no hay contrato de alquiler
            Exit Sub
        End If


        Instruccion = "SELECT CLI.* FROM DIE INNER JOIN CLI ON CLIDIE = CODCLI WHERE CODDIE = " & NumDie

        DsCli = Datos.Sel(Instruccion)

        If DsCli.Tables(0).Rows.Count = 0 Then
            Exit Sub
        End If
        ' A filled VA2CMED means a document was already generated, because the same fields are
        ' written further down. This check stops a second document being made for the same
        ' measurement.
        If Not Nada(DsCmed.Tables(0).Rows(0).Item("VA2CMED")) Then
            MsgBox("AVISO: Ya existe el albarán de esta medición " & DsCmed.Tables(0).Rows(0).Item("VA0CMED") & "-" & DsCmed.Tables(0).Rows(0).Item("VA1CMED") & "-" & DsCmed.Tables(0).Rows(0).Item("VA2CMED"), MsgBoxStyle.Exclamation)
            Exit Sub
        End If

        CodCli = DsCli.Tables(0).Rows(0).Item("CODCLI")

        ' The date is checked against the FECHDOCCLI parameter before any write, so a blocked date
        ' leaves no partial document.
        If Not Fecha_Permitida(FecCac, Traduce_Campos(Par("FECHDOCCLI"))) Then
            MsgBox("Aviso. Fecha " & FecCac & " bloqueada. Revise sus parámetros. No se generará el albarán")
            Exit Sub
        End If

        ' This query runs before the new header is saved, so the list at the end holds only
        ' documents that already existed for this DIE.
        Instruccion = "SELECT * FROM CAC WHERE DIECAC = " & CStr(NumDie) & " ORDER BY FECCAC"

        DsCac = Datos.Sel(Instruccion)


        dr_cac = Datos.New_row("CAC")

        dr_cac.Item("DOCCAC") = "ALB"
        dr_cac.Item("TIPCAC") = CStr(0)
        ' The number from Contador_Acu becomes CDCDAC on every line of this document. It is also
        ' written back to CMED and shown in the final message.
        dr_cac.Item("NUMCAC") = Comun_Publico.Contador_Acu(Total, , "G", 2)

        dr_cac.Item("CLICAC") = DsCli.Tables(0).Rows(0).Item("CODCLI")
        dr_cac.Item("FPACAC") = DsCli.Tables(0).Rows(0).Item("FPACLI")
        dr_cac.Item("AGECAC") = DsCli.Tables(0).Rows(0).Item("AGECLI")
        dr_cac.Item("DCOCAC") = DsCli.Tables(0).Rows(0).Item("DCOCLI")
        dr_cac.Item("DPPCAC") = DsCli.Tables(0).Rows(0).Item("DPPCLI")
        dr_cac.Item("DESCAC") = DsCli.Tables(0).Rows(0).Item("DESCLI")
        dr_cac.Item("IVACAC") = DsCli.Tables(0).Rows(0).Item("IVACLI")
        dr_cac.Item("REQCAC") = DsCli.Tables(0).Rows(0).Item("REQCLI")
        dr_cac.Item("DIECAC") = NumDie
        dr_cac.Item("ESTCAC") = "P"
        dr_cac.Item("TXTCAC") = TxtCac
        dr_cac.Item("FECCAC") = FecCac
        dr_cac.Item("HORCAC") = Comun_Publico.Hora()
        ' For example, NUMCMED 42 gives NRECAC "CMED-0000042".
        dr_cac.Item("NRECAC") = "CMED-" & Comun_Publico.formato(DsCmed.Tables(0).Rows(0).Item("NUMCMED"), "0000000")
        dr_cac.Item("EMPCAC") = Comun_Publico.Glo_Usu

        QuitarNulos(dr_cac)

        Datos.Graba("CAC", dr_cac, "A")

        LinAlb = 0

        ' Saving with "S" after copying DOCCAC, TIPCAC and NUMCAC is what makes the VA2CMED check
        ' refuse a repeat run.
        DsCmed.Tables(0).Rows(0).Item("VA0CMED") = dr_cac.Item("DOCCAC")
        DsCmed.Tables(0).Rows(0).Item("VA1CMED") = dr_cac.Item("TIPCAC")
        DsCmed.Tables(0).Rows(0).Item("VA2CMED") = dr_cac.Item("NUMCAC")
        Datos.Graba("CMED", DsCmed.Tables(0).Rows(0), "S")

        LinAlb += 10

        DrCac = Datos.New_row("DAC")

        DrCac.Item("DOCDAC") = dr_cac.Item("DOCCAC")
        DrCac.Item("TIPDAC") = dr_cac.Item("TIPCAC")
        DrCac.Item("CDCDAC") = dr_cac.Item("NUMCAC")
        DrCac.Item("LINDAC") = LinAlb

        DrCac.Item("CODDAC") = "-"
        DrCac.Item("ALMDAC") = Par("WAL")


        QuitarNulos(DrCac)

        Datos.Graba("DAC", DrCac, "A")

        LinAlb += 10

        DrCac = Datos.New_row("DAC")

        DrCac.Item("DOCDAC") = dr_cac.Item("DOCCAC")
        DrCac.Item("TIPDAC") = dr_cac.Item("TIPCAC")
        DrCac.Item("CDCDAC") = dr_cac.Item("NUMCAC")
        DrCac.Item("LINDAC") = LinAlb

        DrCac.Item("CODDAC") = "-"
        DrCac.Item("ALMDAC") = Par("WAL")
        DrCac.Item("DESDAC") = Space(10) & "----- MEDICIÓN -----" & Space(10)


        QuitarNulos(DrCac)

        Datos.Graba("DAC", DrCac, "A")


        'Sólo se cogen las mediciones anteriores a la seleccionada
        'Y de esa misma fecha, sólo las anteriores al NUMERO
        'Se puede llegar a romper si el numero de medición no coincide con el orden, deberia hacerse con secuencias

        Instruccion = "SELECT * FROM DMED INNER JOIN CMED ON NUMDMED = NUMCMED " & _
          "WHERE DIECMED = " & NumDie & " AND (" & Quita_and(Construct(CStr("<" & DsCmed.Tables(0).Rows(0).Item("FECCMED")), "FECCMED", "F", False)) & _
          " OR (" & Quita_and(Construct(CStr("=" & DsCmed.Tables(0).Rows(0).Item("FECCMED")), "FECCMED", "F", False)) & " AND NUMCMED <= " & DsCmed.Tables(0).Rows(0).Item("NUMCMED") & _
          ")) ORDER BY FECCMED, NUMCMED"

        ' The result holds the selected measurement and every earlier one for the DIE, ordered by
        ' date and then by number.
        DsDmed = Datos.Sel(Instruccion)

        For Each DrDmed In DsDmed.Tables(0).Rows

            SwCarga = False

            ' Pairs are matched on both ARTDMED and DESDMED. The same article with a different
            ' description counts as a separate entry.
            For i = 1 To UBound(Codigo)
                If Codigo(i) = DrDmed.Item("ARTDMED") And Descripcion(i) = DrDmed.Item("DESDMED") Then
                    SwCarga = True

                    ' Cat_falta keeps the largest value seen. With measurements 5, 8, 6 it becomes
                    ' 5, then 8, and the 6 triggers the warning while the value stays 8.
                    If Cat_falta(i) < DrDmed.Item("CANDMED") Then
                        Cat_falta(i) = DrDmed.Item("CANDMED")
                    End If

                    If Cat_falta(i) > DrDmed.Item("CANDMED") Then
                        MsgBox("AVISO: La medición " & DrDmed.Item("FECCMED") & " número " & DrDmed.Item("NUMCMED") & " artículo " & DrDmed.Item("ARTDMED") & " es errónea por ser inferior a mediciones anteriores" & vbCrLf & _
                               "Revise el albarán generado para comprobar y modificar las cantidades a facturar.")
                    End If

                End If
            Next


            ' A pair seen for the first time is appended. Its price comes from the first
            ' measurement in which it appears.
            If Not SwCarga Then
                ReDim Preserve Codigo(UBound(Codigo) + 1)
                ReDim Preserve Descripcion(UBound(Codigo) + 1)
                ReDim Preserve Cat_falta(UBound(Cat_falta) + 1)
                ReDim Preserve Cantidad(UBound(Cantidad) + 1)
                Codigo(UBound(Codigo)) = DrDmed.Item("ARTDMED")
                Descripcion(UBound(Codigo)) = DrDmed.Item("DESDMED")
                Cat_falta(UBound(Cat_falta)) = DrDmed.Item("CANDMED")
                Cantidad(UBound(Cantidad)) = DrDmed.Item("PREDMED")
            End If

        Next


        For i = 1 To UBound(Codigo)

            LinAlb += 10

            DrCac = Datos.New_row("DAC")

            DrCac.Item("DOCDAC") = dr_cac.Item("DOCCAC")
            DrCac.Item("TIPDAC") = dr_cac.Item("TIPCAC")
            DrCac.Item("CDCDAC") = dr_cac.Item("NUMCAC")
            DrCac.Item("LINDAC") = LinAlb

            DrCac.Item("CODDAC") = "-"
            DrCac.Item("ALMDAC") = Par("WAL")
            ' formato fits the description to 35 characters, followed by "Total" and the edited
            ' quantity.
            DrCac.Item("DESDAC") = formato(Descripcion(i), , 35) & " Total" & mk_edit("1", CStr(Cat_falta(i)), True)

            QuitarNulos(DrCac)

            Datos.Graba("DAC", DrCac, "A")

        Next

        'Linea a vacío

        LinAlb += 10

        DrCac = Datos.New_row("DAC")

        DrCac.Item("DOCDAC") = dr_cac.Item("DOCCAC")
        DrCac.Item("TIPDAC") = dr_cac.Item("TIPCAC")
        DrCac.Item("CDCDAC") = dr_cac.Item("NUMCAC")
        DrCac.Item("LINDAC") = LinAlb

        DrCac.Item("CODDAC") = "-"
        DrCac.Item("ALMDAC") = Par("WAL")


        QuitarNulos(DrCac)

        Datos.Graba("DAC", DrCac, "A")

        'Buscar la cantidad ya servida y restarla

        For i = 1 To UBound(Codigo)
            ' Trob_ant is the CANDAC already recorded for this pair across the DIE's documents.
            ' Tsuma is what is still due, with a floor of 0: Cat_falta 8 with 5 served gives 3,
            ' and with 10 served gives 0.
            Instruccion = "SELECT ISNULL(SUM(CANDAC),0) FROM VI_CAC_DAC WHERE DIECAC = " & NumDie & _
             " AND CODDAC = '" & Replace(Codigo(i), "'", "''") & "' AND DESDAC = '" & Replace(Descripcion(i), "'", "''") & "'"
            Trob_ant = Valor(Datos.Sel(Instruccion, , , , , , , True).Tables(0).Rows(0).Item(0))
            Tsuma = Cat_falta(i) - Trob_ant

            If Tsuma < 0 Then
                Tsuma = 0
            End If

            ' Each pass takes the first pending line (CANDPC > CA1DPC, lowest LINDPC) and links at
            ' most Tsuma of it. The loop stops once Tsuma reaches 0 or the query returns no row.
            ' Example: with Tsuma 3 and a line of CANDPC 10 and CA1DPC 8, Resta is 2 and Tsuma
            ' becomes 1.
            Do
                NO_Salir = False

                Instruccion = "SELECT * FROM VI_CPC_DPC WHERE CLICPC = " & CodCli & " AND DIECPC = " & NumDie & _
                 " AND CODDPC = '" & Replace(Codigo(i), "'", "''") & "' AND DESDPC = '" & Replace(Descripcion(i), "'", "''") & "' AND CANDPC > CA1DPC ORDER BY LINDPC"
                DsCpc = Datos.Sel(Instruccion, , , , , , , True)

                If DsCpc.Tables(0).Rows.Count > 0 Then

                    NO_Salir = True

                    ' A nonzero PREDPC replaces the measured price. That price is used if a
                    ' remainder line is written below.
                    If DsCpc.Tables(0).Rows(0).Item("PREDPC") <> 0 Then
                        Cantidad(i) = CDbl(DsCpc.Tables(0).Rows(0).Item("PREDPC"))
                    End If


                    Resta = DsCpc.Tables(0).Rows(0).Item("CANDPC") - DsCpc.Tables(0).Rows(0).Item("CA1DPC")

                    If Resta > Tsuma Then
                        Resta = Tsuma
                    End If

                    If Resta > 0 Then
                        comm_par4 = ""
                        comm_par5 = ""
                        ' Glo_Automatico is true only for the duration of this call and is reset
                        ' right after it.
                        Glo_Automatico = True
                        ' The fields in this command string are positional. They carry the CPC
                        ' document, its line LINDPC, the quantity Resta formatted by Valor_00, the
                        ' date and the new NUMCAC.
                        Procesa_Funcion("(FUN-ENLACE-C-A=CPC|" & DsCpc.Tables(0).Rows(0).Item("DOCCPC") & "|" & DsCpc.Tables(0).Rows(0).Item("TIPCPC") & "|CAC|ALB|0|" & DsCpc.Tables(0).Rows(0).Item("NUMCPC") & _
                            "|" & DsCpc.Tables(0).Rows(0).Item("NUMCPC") & "||||||||||||||E||||N||" & FecCac & "|" & DsCpc.Tables(0).Rows(0).Item("LINDPC") & "|" & Valor_00(Resta) & "|" & dr_cac.Item("NUMCAC") & "|A|0||0)")
                        Glo_Automatico = False

                    End If

                    ' Graba_Docu runs on every pass that found a pending line, whether or not a
                    ' link was made.
                    Graba_Docu(DsCpc.Tables(0).Rows(0).Item("DOCDPC"), DsCpc.Tables(0).Rows(0).Item("TIPDPC"), DsCpc.Tables(0).Rows(0).Item("CDCDPC"), "CPC")

                    Tsuma -= Resta
                End If
            Loop While Tsuma <> 0 And NO_Salir


            ' The counter is reset to the highest LINDAC now stored for this document, so the next
            ' number follows every saved line.
            LinAlb = Datos.Max_Campo("DAC", "LINDAC", "DOCDAC='ALB' AND TIPDAC ='0' AND CDCDAC = " & dr_cac.Item("NUMCAC"))

            ' Any quantity not covered by pending lines becomes a line priced with Cantidad(i).
            ' Its total comes from Total_Linea.
            If Tsuma <> 0 Then

                LinAlb += 10

                DrCac = Datos.New_row("DAC")

                DrCac.Item("DOCDAC") = dr_cac.Item("DOCCAC")
                DrCac.Item("TIPDAC") = dr_cac.Item("TIPCAC")
                DrCac.Item("CDCDAC") = dr_cac.Item("NUMCAC")
                DrCac.Item("LINDAC") = LinAlb

                DrCac.Item("CODDAC") = Codigo(i)
                DrCac.Item("DESDAC") = Descripcion(i)

                DrCac.Item("CANDAC") = Tsuma
                DrCac.Item("ALMDAC") = Par("WAL")

                DrCac.Item("PREDAC") = Cantidad(i)

                DrCac.Item("TOTDAC") = Total_Linea(DrCac, "DAC", 2)

                QuitarNulos(DrCac)

                Datos.Graba("DAC", DrCac, "A")

            End If

        Next

        'Mermas
        If DsCac.Tables(0).Rows.Count <> 0 Then
            ' Only when the DIE already had CAC documents: a blank line, then one line per
            ' document showing its date, the first 30 characters of TXTCAC and the edited BAICAC.
            LinAlb += 10

            DrCac = Datos.New_row("DAC")

            DrCac.Item("DOCDAC") = dr_cac.Item("DOCCAC")
            DrCac.Item("TIPDAC") = dr_cac.Item("TIPCAC")
            DrCac.Item("CDCDAC") = dr_cac.Item("NUMCAC")
            DrCac.Item("LINDAC") = LinAlb

            DrCac.Item("CODDAC") = "-"
            DrCac.Item("ALMDAC") = Par("WAL")

            QuitarNulos(DrCac)

            Datos.Graba("DAC", DrCac, "A")

            For Each DrMerma In DsCac.Tables(0).Rows

                ' Nulls are cleared before the row's fields are joined into a string.
                QuitarNulos(DrMerma)


                LinAlb += 10

                DrCac = Datos.New_row("DAC")

                DrCac.Item("DOCDAC") = dr_cac.Item("DOCCAC")
                DrCac.Item("TIPDAC") = dr_cac.Item("TIPCAC")
                DrCac.Item("CDCDAC") = dr_cac.Item("NUMCAC")
                DrCac.Item("LINDAC") = LinAlb

                DrCac.Item("CODDAC") = "-"
                DrCac.Item("ALMDAC") = Par("WAL")
                DrCac.Item("DESDAC") = "Fecha:" & formato(DrMerma.Item("FECCAC"), "dd/mm/yyyy") & "  " & Mid(DrMerma.Item("TXTCAC"), 1, 30) & mk_edit("1", CStr(DrMerma.Item("BAICAC")), True)


                QuitarNulos(DrCac)

                Datos.Graba("DAC", DrCac, "A")

            Next

        End If

        ' The routine reports the generated number only on this path. Every early exit ends
        ' without a success message.
        MsgBox("Se generó el albarán " & dr_cac.Item("NUMCAC"))

    End Sub

End Class
