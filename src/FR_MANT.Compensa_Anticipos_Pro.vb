Partial Public Class FR_MANT
    Inherits Form

    ''' <summary>
    ''' Offsets the supplier's pending advance receipts against receipt Nrc of document Doc/Tip/Num,
    ''' up to date HFecha, linking each pair through Union_Recibos; when Empresa matches its code it
    ''' also writes a list of the offsets and the amount left to pay into the header's AVICFP text.
    ''' </summary>
    Private Sub Compensa_Anticipos_Pro(Doc As String, Tip As String, Num As String, Nrc As String, FechaAnotacion As String, HFecha As String)
        Dim Dsx As DataSet, Dsr As DataSet, Dse As DataSet, Dsa As DataSet
        Dim Dra As DataRow
        Dim Rehacer_Consulta As Boolean, Error_Grabar As Boolean
        Dim Anticipo As Double, Compensado As Double, Cab As Double, Total As Double
        Dim AviTxt As String = ""
        Dim Txt As String, Comp As Short

        ' An empty receipt number falls back to receipt 1.
        If Nada(Nrc, True) Then Nrc = "1"

        Dsx = Datos.Get_Cab(Error_Grabar, Doc, Tip, Num, "R", "*", False)

        If Error_Grabar Then Exit Sub

        ' AviTxt starts with the invoice total only when Empresa matches its code; every later
        ' step that builds or saves this text runs under the same test.
        If Empresa("ASOVEX") Then AviTxt = "Total Fra. " & mk_edit("1", Dsx.Tables(0).Rows(0)("TOTCFP"), False) & "e"

        ' Each Union_Recibos call changes both the advance and the invoice receipt, so after any
        ' offset the advances are queried again; the loop ends after a full pass in which nothing
        ' was offset.
        Do
            Rehacer_Consulta = False
            Dsa = Datos.Sel("SELECT * FROM CPR WHERE PROCPR = " & Dsx.Tables(0).Rows(0)("PROCFP") & Construct("01/01/1999:" & HFecha, "FECCPR", "F", False) & " AND TIPCPR = '0' AND DOCCPR='ANT' AND PAGCPR>0 AND ESTCPR<>'X' AND ESTCPR <>'R' ORDER BY FEVCPR,CDPCPR", "", "", False, False, "", "", False)

            For Each Dra In Dsa.Tables(0).Rows
                Anticipo = Fal_Cpr(Dra)

                ' The invoice receipt is re-read for every advance so that Cab holds what is still
                ' outstanding after the earlier offsets of the same pass.
                Dse = Datos.Get_Cpr(Error_Grabar, Doc, Tip, Num, Nrc, "*", False)
                If Error_Grabar Then Exit Sub

                Cab = Fal_Cpr(Dse.Tables(0).Rows(0))
                ' The offset is capped by the invoice's outstanding amount: with Anticipo -300 and
                ' Cab 200, 300 > 200 so Compensado is -200; with Anticipo -100 it stays -100; with
                ' Cab 0 and Anticipo -50 it becomes 0 and nothing is linked.
                If -Anticipo > Cab Then Compensado = -Cab Else Compensado = Anticipo

                If Compensado <> 0 Then
                    If Empresa("ASOVEX") Then
                        ' The heading is added only once, detected by searching AviTxt for its
                        ' text.
                        If InStr(AviTxt, "compensados") = 0 Then
                            AviTxt &= vbCrLf & vbCrLf & "Anticipos compensados:"
                        End If

                        ' Only the first line of the advance's text, up to the first carriage
                        ' return, goes into the list.
                        Comp = InStr(Cadena(Dra("AVICPR")), vbCr)
                        If Comp > 0 Then
                            Txt = Mid(Cadena(Dra("AVICPR")), 1, Comp - 1)
                        Else
                            Txt = Cadena(Dra("AVICPR"))
                        End If

                        AviTxt &= vbCrLf & vbTab & Dra("FECCPR") & vbTab & mk_edit("1", -Compensado, False) & vbTab & Txt
                    End If

                    Union_Recibos(True, "", "", Dra("DOCCPR"), Dra("TIPCPR"), Dra("CDPCPR"), Dra("NRCCPR"), Doc, Tip, Num, Nrc, "R", Compensado, FechaAnotacion)

                    Rehacer_Consulta = True
                End If
            Next
        Loop While Rehacer_Consulta

        If Empresa("ASOVEX") Then
            If InStr(AviTxt, "compensados") > 0 Then
                ' Unlike the offset query, this list does not exclude status R or require PAGCPR >
                ' 0; it keeps advances whose VA2CPR differs from Num.
                Dsr = Datos.Sel("SELECT * FROM CPR WHERE PROCPR = " & Dsx.Tables(0).Rows(0)("PROCFP") & Construct("01/01/1999:" & HFecha, "FECCPR", "F", False) & " AND DOCCPR = 'ANT' AND ESTCPR <> 'X' AND VA2CPR <> " & Num, "", "", False, False, "", "", False)

                For Each Dra In Dsr.Tables(0).Rows
                    If InStr(AviTxt, "compensados") = 0 Then
                        AviTxt &= vbCrLf & vbCrLf & "Anticipos compensados:"
                    End If

                    Comp = InStr(Cadena(Dra("AVICPR")), vbCr)
                    If Comp > 0 Then
                        Txt = Mid(Cadena(Dra("AVICPR")), 1, Comp - 1)
                    Else
                        Txt = Cadena(Dra("AVICPR"))
                    End If

                    AviTxt &= vbCrLf & vbTab & Dra("FECCPR") & vbTab & mk_edit("1", -Fal_Cpr(Dra), False) & vbTab & Txt
                Next

                Dse = Datos.Get_Cpr(Error_Grabar, Doc, Tip, Num, Nrc, "*", False)
                If Error_Grabar Then Exit Sub

                Cab = Fal_Cpr(Dse.Tables(0).Rows(0))

                ' The amount to pay is the invoice receipt's remaining amount plus the sum of
                ' IMPCPR - PAGCPR over the supplier's advances not in status X; ISNULL makes that
                ' sum 0 when there are none.
                Total = Cab + Datos.Sel("SELECT ISNULL(SUM(IMPCPR-PAGCPR),0) FROM CPR WHERE PROCPR = " & Dsx.Tables(0).Rows(0)("PROCFP") & Construct("01/01/1999:" & HFecha, "FECCPR", "F", False) & " AND DOCCPR = 'ANT' AND ESTCPR <> 'X'", "", "", False, False, "", "", False).Tables(0).Rows(0)(0)

                AviTxt &= vbCrLf & vbCrLf & "Total a pagar:" & mk_edit("1", Total, False) & "e"
            End If

            ' AVICFP is passed to Datos.Graba as the field to store for the header row.
            Dsx.Tables(0).Rows(0)("AVICFP") = AviTxt
            Datos.Graba("CFP", Dsx.Tables(0).Rows(0), "S", "", False, "", "AVICFP", "", "", "")
        End If
    End Sub

End Class
