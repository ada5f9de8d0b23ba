' Moves the outstanding amount of one receivable or payable receipt (the origin) into another
' receipt of the same customer or supplier (the destination). When the origin is an advance (ANT),
' it instead offsets the advance against the destination. Union_Recibos checks both receipts and
' their document headers, works out the amount to move, and asks for confirmation unless
' Automatico is set. It then updates both receipt rows and their notes through Graba, posts a
' two-line accounting entry when the receipts carry different accounts, and writes one movement
' row per receipt. Eor_Fac = "E" selects the customer tables (CAR, COB); other values select the
' supplier tables (CPR, PAG), and the prefix strings set at the start build every column name.
' TipCas and AsiCas are ByRef, so a caller can pass an entry header to reuse or receive the one
' created here.
Partial Public Class FR_MANT
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The Ini parameters key the origin receipt and the Fin parameters the destination. A nonzero
    ''' WImporte replaces the computed amount to move. Automatico suppresses most dialogs and
    ''' confirmations, but not the customer or supplier mismatch message, which still blocks the
    ''' merge.
    ''' </summary>
    Private Sub Union_Recibos(ByVal Automatico As Boolean, ByRef TipCas As String, ByRef AsiCas As String, ByVal DocIni As String, ByVal TipIni As String, ByVal CdcIni As String, ByVal NrcIni As String, ByVal DocFin As String, ByVal TipFin As String, ByVal CdcFin As String, ByVal NrcFin As String, ByVal Eor_Fac As String, ByVal WImporte As Double, ByVal WFecha As String)
    Dim Clr_w1 As Double
    Dim Clr_s As Short
    Dim Clr_pc As Boolean
    Dim Clr_R As System.Data.DataRow
    Dim Clr_Rnew As System.Data.DataRow
  Dim CR_Des As String
  Dim CR_Hay As Boolean
    ' WFecha dates the accounting entry header and both movement rows, so an invalid date falls
    ' back to today rather than failing later.
    If Not IsDate(WFecha) Then
      WFecha = Today
    End If

    Dim WMsgBoxResult As Short
    Dim WIm1 As Double = 0
    Dim WIm2 As Double = 0
    Dim WIm3 As Double = 0
    Dim WIm0 As Double
    Dim WImC As Double = 0
    Dim wRecDefecto As System.Data.DataRow = Nothing
    Dim WCar As System.Data.DataSet
    Dim WCpr As System.Data.DataSet
    Dim WCab As System.Data.DataSet
    Dim WFpa As System.Data.DataSet

    Dim Cliente As String
    Dim CarCpr As String
    Dim PagCob As String
    Dim CdpCdc As String
    Dim TxtCobPag As String
    Dim Error_Graba As Boolean

    ' These prefixes are concatenated with field stems such as "IMP", "PAG" or "AVI" to address
    ' columns. For example, "IMP" & "CAR" reads the customer receipt amount and "IMP" & "CPR" the
    ' supplier one.
    If Eor_Fac = "E" Then
      CarCpr = "CAR"
      PagCob = "COB"
      CdpCdc = "CDC"
      Cliente = "CLI"
      TxtCobPag = "Cobrado"
    Else
      CarCpr = "CPR"
      PagCob = "PAG"
      CdpCdc = "CDP"
      Cliente = "PRO"
      TxtCobPag = "Pagado"
    End If
    ' COMPRUEBA QUE NO SE TRATA DEL MISMO RECIBO
    If DocIni = DocFin And CdcIni = CdcFin And NrcIni = NrcFin Then
      '2008.02.15
      If Not Automatico Then
        MsgBox("AVISO: No puede unir. Son el mismo recibo")
      End If
      Exit Sub
    End If

    '2009.01.16
    Dim Dummy7 As String
    ' Set_Fic_Cab gives the suffix used to name the header columns for this document ("FPA" &
    ' suffix, "EST" & suffix). An empty result means there is no header to check, so the
    ' effect-pending check is skipped.
    Dummy7 = Set_Fic_Cab(DocIni, Eor_Fac)
    If Dummy7 <> "" Then
      ' With Glo_Tallas set, the header is only loaded and no blocking rule applies. A COB
      ' document reads its receipt row and takes the payment method from FPACAR instead.
      If Glo_Tallas Then
        WCab = Get_Cab_Tyc(Error_Graba, DocIni, TipIni, "", CdcIni, Eor_Fac, "*", False)
      ElseIf DocIni = "COB" Then
        WCar = Get_Car(Error_Graba, DocIni, TipIni, CdcIni, NrcIni, "*", False)
        WFpa = Get_Fpa(Error_Graba, WCar.Tables(0).Rows(0).Item("FPACAR"), "*", False)
      Else
        WCab = Get_Cab(Error_Graba, DocIni, TipIni, CdcIni, Eor_Fac, "*", False)
        If Not Error_Graba Then
          WFpa = Get_Fpa(Error_Graba, WCab.Tables(0).Rows(0).Item("FPA" & Dummy7), "*", False)
          ' And binds tighter than Or, so this reads: customer side with VTOCLI neither "S" nor
          ' "V", or supplier side with VTOPRO neither "S" nor "V"; in either case, the payment
          ' method must also be flagged EFEFPA = "S".
          If (Eor_Fac = "E" And Par("VTOCLI") <> "S" And Par("VTOCLI") <> "V" Or Eor_Fac = "R" And Par("VTOPRO") <> "S" And Par("VTOPRO") <> "V") And WFpa.Tables(0).Rows(0).Item("EFEFPA") = "S" Then
            ' The merge is refused only while the header status is not "X", and only when neither
            ' of the Empresa settings ETYGRAF and FLEXOLAB is set.
            If WCab.Tables(0).Rows(0).Item("EST" & Dummy7) <> "X" Then
              If Not (Empresa("ETYGRAF") Or Empresa("FLEXOLAB")) Then                    '2011.05.24
                MsgBox("No puede unir el recibo " & DocIni & "-" & CdcIni & "-" & NrcIni & vbCr & "porque pertenece a un documento cuya forma de pago es efecto comercial y está pendiente de enlazar.")
                Exit Sub
              End If
            End If
          End If
        End If
      End If
    End If
    ' The same header rules are applied to the destination receipt; only the message text differs.
    Dummy7 = Set_Fic_Cab(DocFin, Eor_Fac)
    If Dummy7 <> "" Then
      If Glo_Tallas Then
        WCab = Get_Cab_Tyc(Error_Graba, DocFin, TipFin, "", CdcFin, Eor_Fac, "*", False)
      ElseIf DocFin = "COB" Then
        WCpr = Get_Car(Error_Graba, DocFin, TipFin, CdcFin, NrcFin, "*", False)
        WFpa = Get_Fpa(Error_Graba, WCpr.Tables(0).Rows(0).Item("FPACAR"), "*", False)
      Else
        WCab = Get_Cab(Error_Graba, DocFin, TipFin, CdcFin, Eor_Fac, "*", False)
        If Not Error_Graba Then
          WFpa = Get_Fpa(Error_Graba, WCab.Tables(0).Rows(0).Item("FPA" & Dummy7), "*", False)
          If (Eor_Fac = "E" And Par("VTOCLI") <> "S" And Par("VTOCLI") <> "V" Or Eor_Fac = "R" And Par("VTOPRO") <> "S" And Par("VTOPRO") <> "V") And WFpa.Tables(0).Rows(0).Item("EFEFPA") = "S" Then
            If WCab.Tables(0).Rows(0).Item("EST" & Dummy7) <> "X" Then
              If Not (Empresa("ETYGRAF") Or Empresa("FLEXOLAB")) Then                    '2011.05.24
                MsgBox("No puede unir el recibo " & DocFin & "-" & CdcFin & "-" & NrcFin & vbCr & "porque pertenece a un documento pendiente de enlazar.")
                Exit Sub
              End If
            End If
          End If
        End If
      End If
    End If

    ' Both receipt rows are reloaded here. The lookup sets Error_Graba when the row is missing,
    ' and in automatic mode the routine then just returns without any message.
    If Eor_Fac = "E" Then
      WCar = Get_Car(Error_Graba, DocIni, TipIni, CdcIni, NrcIni, "*", False)
    Else
      WCar = Get_Cpr(Error_Graba, DocIni, TipIni, CdcIni, NrcIni, "*", False)
    End If
    If Error_Graba Then
      If Not Automatico Then
        MsgBox("AVISO: Recibo origen no existe")
      End If
      Exit Sub
    End If
    If Eor_Fac = "E" Then
      WCpr = Get_Car(Error_Graba, DocFin, TipFin, CdcFin, NrcFin, "*", False)
    Else
      WCpr = Get_Cpr(Error_Graba, DocFin, TipFin, CdcFin, NrcFin, "*", False)
    End If
    If Error_Graba Then
      If Not Automatico Then
        MsgBox("AVISO: Recibo destino no existe")
      End If
      Exit Sub
    End If
    ' WIm1 and WIm2 are the pending amounts of origin and destination. A zero pending origin
    ' leaves nothing to move, so the routine stops before any write.
    If Eor_Fac = "E" Then
      WIm1 = Fal_Car(WCar.Tables(0).Rows.Item(0))
      WIm2 = Fal_Car(WCpr.Tables(0).Rows.Item(0))
    Else
      WIm1 = Fal_Cpr(WCar.Tables(0).Rows.Item(0))
      WIm2 = Fal_Cpr(WCpr.Tables(0).Rows.Item(0))
    End If
    If WIm1 = 0 Then
      If Not Automatico Then
        MsgBox("No hay importe pendiente en el recibo inicial")
      End If
      Exit Sub
    End If
    WIm3 = WIm1

    '2008.12.03
COMPENSAR:
    ' For an advance, WIm1 is expected to be negative. WIm3 ends this block negative, holding the
    ' amount to offset. In automatic mode it jumps straight to MARCA with the full amount,
    ' skipping the final negation.
    If DocIni = "ANT" And DocFin <> "ANT" Then
      WIm3 = Math.Abs(WIm1)
      If Automatico And Glo_Automatico Then
        WIm3 = -WIm3
        GoTo MARCA
      End If
      ' Yes keeps the full amount, which is negated after the Else block. No asks for a partial
      ' amount.
      If MsgBoxResult.No <> MsgBox("¿ Desea compensar el importe total de " & mk_edit("1", WIm3, False) & "e ?" & vbCrLf & " (Pinche en N si quiere variar el importe a compensar)", MsgBoxStyle.YesNo) Then
      Else
        ' An empty reply (Cancel) abandons the merge. Non-numeric text loops back to COMPENSAR and
        ' asks again.
        Dim WTxtIm As String = InputBox("Indique importe a compensar:", "COMPENSAR ANTICIPO", WIm3)
        If WTxtIm = "" Then GoTo FIN
        If Not IsNumeric(WTxtIm) Then
          MsgBox("Importe incorrecto")
          GoTo COMPENSAR
        End If
        WIm3 = WTxtIm
        WIm3 = -WIm3
        ' The entered value is negated and accepted only if it lies between WIm1 and zero.
        ' Example: WIm1 = -300; entering 120 gives -120, which is accepted. Entering 400 gives
        ' -400, which is below -300, so the dialog repeats.
        If WIm3 < 0 And WIm3 >= WIm1 Then
          GoTo MARCA
        Else
          MsgBox("Importe incorrecto")
          GoTo COMPENSAR
        End If
      End If
      ' This is reached only when the full amount was accepted: Abs(WIm1) becomes negative again,
      ' e.g. 300 becomes -300.
      WIm3 = -WIm3
MARCA:
    End If

    ' Agent mismatch is checked only for customer receipts and can be overridden by the user.
    If Eor_Fac = "E" And WCar.Tables(0).Rows.Item(0).Item("AGE" & CarCpr) <> WCpr.Tables(0).Rows.Item(0).Item("AGE" & CarCpr) Then
      If MsgBoxResult.No <> MsgBox("AVISO : No coinciden los agentes de los recibos. ¿Desea unirlos de todos modos? ", MsgBoxStyle.YesNo) Then
      Else
        GoTo FIN
      End If
    End If
    If Eor_Fac = "E" Then
      ' A different customer or supplier always blocks the merge, even in automatic mode.
      If WCar.Tables(0).Rows.Item(0).Item("CLI" & CarCpr) <> WCpr.Tables(0).Rows.Item(0).Item("CLI" & CarCpr) Then
        MsgBox("AVISO : No coinciden los clientes de los recibos. No se permite la unión ")
        Exit Sub
      End If
    Else
      If WCar.Tables(0).Rows.Item(0).Item("PRO" & CarCpr) <> WCpr.Tables(0).Rows.Item(0).Item("PRO" & CarCpr) Then
        MsgBox("AVISO : No coinciden los proveedores de los recibos. No se permite la unión ")
        Exit Sub
      End If
    End If
    ' The offset is capped at the destination's pending amount. Example: WIm3 = -300, WIm2 = 200;
    ' since 200 < 300, WIm3 becomes -200.
    If DocIni = "ANT" And WIm2 < -WIm3 Then
      WIm3 = -WIm2
    End If
    ' WIm0 is the amount actually written to rows, the entry and the movements. WIm3 is the figure
    ' quoted in the notes.
    If WImporte <> 0 Then
      WIm0 = WImporte
    Else
      WIm0 = WIm3
    End If
    If WIm0 = 0 And Automatico Then
      GoTo FIN
    End If

    ' WImC is only shown in the confirmation. For an advance, 200 + (-200) = 0; for a normal
    ' merge, 100 + 150 = 250.
    WImC = WIm0 + WIm2

    If Automatico Then
      ' 6 is the value of MsgBoxResult.Yes, so automatic runs pass the check below.
      WMsgBoxResult = 6       '2015.08.28
    Else
      '2018.11.19
      WMsgBoxResult = MsgBox("Desea unir el recibo " & DocIni & "-" & CdcIni & "-" & NrcIni & " con importe pendiente de " & mk_edit("1", WIm3, True) & vbCr _
       & "con el recibo            " & DocFin & "-" & CdcFin & "-" & NrcFin & " con importe pendiente de " & mk_edit("1", WIm2, True) & vbCr & vbCr _
       & "quedando el resultado en " & DocFin & "-" & CdcFin & "-" & NrcFin & " con importe pendiente de " & mk_edit("1", WImC, True), MsgBoxStyle.YesNo)
    End If
    If WMsgBoxResult <> MsgBoxResult.Yes Then
      GoTo FIN
    End If

    '###### recibo reducción anticipo
    If DocIni = "ANT" Then
      ' Clr_R refers to the same DataRow as WCar's first row, so edits made through it are what
      ' Graba saves.
      Clr_R = WCar.Tables(0).Rows.Item(0)
      If Not SqlServer Then
        ' Amounts and status are changed here only when SqlServer is false. Example: advance IMP
        ' -300 with WIm0 -200 becomes -100. When the recomputed pending is zero, the row is marked
        ' EST "X" and MOD "S".
        Clr_R("IMP" & CarCpr) = Clr_R("IMP" & CarCpr) - WIm0
        If Eor_Fac = "E" Then Clr_w1 = Fal_Car(WCar.Tables(0).Rows.Item(0)) Else Clr_w1 = Fal_Cpr(WCar.Tables(0).Rows.Item(0))
        If Clr_w1 = 0 Then
          Clr_R("EST" & CarCpr) = "X"
          Clr_R("MOD" & CarCpr) = "S"
        End If
      End If
      ' VA0 to VA3 record the destination key on the origin row.
      Clr_R("VA0" & CarCpr) = DocFin
      Clr_R("VA1" & CarCpr) = TipFin
      Clr_R("VA2" & CarCpr) = CdcFin
      Clr_R("VA3" & CarCpr) = NrcFin

      '2009.01.16
      CR_Des = Clr_R("AVI" & CarCpr)
      ' The earlier note is kept in CR_Des, and the new text is added on its own line.
      If Not Nada(Clr_R("AVI" & CarCpr), False) Then
        Clr_R("AVI" & CarCpr) = Clr_R("AVI" & CarCpr) & vbCrLf
      End If
      If DocIni = "ANT" Then
        Clr_R("AVI" & CarCpr) = Clr_R("AVI" & CarCpr) & "Compensado con " & DocFin & "-" & CdcFin & "-" & NrcFin & " (" & mk_edit("1", WIm3, False) & "€)" & " Su/Ref: " & WCpr.Tables(0).Rows.Item(0).Item("SRE" & CarCpr) & " Fecha " & WCpr.Tables(0).Rows.Item(0).Item("FEC" & CarCpr)
      Else
        Clr_R("AVI" & CarCpr) = Clr_R("AVI" & CarCpr) & "Pasa al recibo " & DocFin & "-" & CdcFin & "-" & NrcFin & " (" & mk_edit("1", WIm3, False) & "€)" & " Su/Ref: " & WCpr.Tables(0).Rows.Item(0).Item("SRE" & CarCpr) & " Fecha " & WCpr.Tables(0).Rows.Item(0).Item("FEC" & CarCpr)
      End If
      ' The origin row is saved before the destination is touched.
      Graba(CarCpr, WCar.Tables(0).Rows.Item(0), "S", "", False, "", "", "", "", "")                                                       'NORMAL
      Clr_R = Nothing

      '###### recibo destino
      Clr_R = WCpr.Tables(0).Rows.Item(0)
      '2008.02.13
      If Not SqlServer Then
        ' Subtracting a negative WIm0 raises the destination's paid amount. Example: PAG 0 with
        ' WIm0 -200 becomes 200.
        Clr_R("PAG" & CarCpr) = Clr_R("PAG" & CarCpr) - WIm0
        If Eor_Fac = "E" Then Clr_w1 = Fal_Car(WCpr.Tables(0).Rows.Item(0)) Else Clr_w1 = Fal_Cpr(WCpr.Tables(0).Rows.Item(0))
        If Clr_w1 = 0 Then
          Clr_R("EST" & CarCpr) = "X"
          Clr_R("MOD" & CarCpr) = "S"
        End If
      End If

      If Not Nada(CR_Des, False) And DocIni <> "ANT" Then                               '2015.02.17
        If Not Nada(Clr_R("AVI" & CarCpr), False) Then
          Clr_R("AVI" & CarCpr) = Clr_R("AVI" & CarCpr) & vbCrLf
        End If
        Clr_R("AVI" & CarCpr) = Clr_R("AVI" & CarCpr) & CR_Des
      End If
      ' With no existing notes, a header line describing the destination is built first. Because
      ' Clr_R is the same row, the PAG value read here already includes the update above.
      If Nada(Clr_R("AVI" & CarCpr), False) Then                               ' 2013.09.27
        If WCpr.Tables(0).Rows.Item(0).Item("PAG" & CarCpr) <> 0 Then '2014.03.26
          Clr_R("AVI" & CarCpr) = "Recibo inicial " & DocFin & "-" & CdcFin & "-" & NrcFin & " (" & mk_edit("1", Valor_00(WCpr.Tables(0).Rows.Item(0).Item("IMP" & CarCpr)), False) & "€) Su/Ref: " & WCpr.Tables(0).Rows.Item(0).Item("SRE" & CarCpr) & " Fecha " & WCpr.Tables(0).Rows.Item(0).Item("FEC" & CarCpr)
          Clr_R("AVI" & CarCpr) = Clr_R("AVI" & CarCpr) & vbCrLf & TxtCobPag & " " & Valor_00(WCpr.Tables(0).Rows.Item(0).Item("PAG" & CarCpr)) & " Pendiente " & DocFin & "-" & CdcFin & "-" & NrcFin & " (" & mk_edit("1", WIm2, False) & "€)" & " Su/Ref: " & WCpr.Tables(0).Rows.Item(0).Item("SRE" & CarCpr) & " Fecha " & WCpr.Tables(0).Rows.Item(0).Item("FEC" & CarCpr)
        Else
          Clr_R("AVI" & CarCpr) = "Recibo inicial " & DocFin & "-" & CdcFin & "-" & NrcFin & " (" & mk_edit("1", WIm2, False) & "€) Su/Ref: " & WCpr.Tables(0).Rows.Item(0).Item("SRE" & CarCpr) & " Fecha " & WCpr.Tables(0).Rows.Item(0).Item("FEC" & CarCpr)
        End If
      End If

      If Not Nada(Clr_R("AVI" & CarCpr), False) Then
        Clr_R("AVI" & CarCpr) = Clr_R("AVI" & CarCpr) & vbCrLf
      End If
      ' The offset line names the advance and quotes WIm3 together with the advance's own
      ' reference and date.
      If DocIni = "ANT" Then                                                            '2015.02.24
        Clr_R("AVI" & CarCpr) = Clr_R("AVI" & CarCpr) & "Compensa anticipo " & DocIni & "-" & CdcIni & "-" & NrcIni & " (" & mk_edit("1", WIm3, False) & "€)" & " Su/Ref: " & WCar.Tables(0).Rows.Item(0).Item("SRE" & CarCpr) & " Fecha " & WCar.Tables(0).Rows.Item(0).Item("FEC" & CarCpr)
      Else
        Clr_R("AVI" & CarCpr) = Clr_R("AVI" & CarCpr) & "Incluye el recibo " & DocIni & "-" & CdcIni & "-" & NrcIni & " (" & mk_edit("1", WIm3, False) & "€)" & " Su/Ref: " & WCar.Tables(0).Rows.Item(0).Item("SRE" & CarCpr) & " Fecha " & WCar.Tables(0).Rows.Item(0).Item("FEC" & CarCpr)
      End If
      ' The destination is saved only after its notes are complete.
      Graba(CarCpr, WCpr.Tables(0).Rows.Item(0), "S", "", False, "", "", "", "", "")                               'NORMAL
      Clr_R = Nothing
      '2016.07.14
      '##################################################################
    Else

      '###### recibo origen
      '2014.02.18
      Clr_R = WCar.Tables(0).Rows.Item(0)

      '2008.02.13
      If Not SqlServer Then
        ' For a normal merge, the moved amount counts as paid on the origin (non-SqlServer only).
        ' Example: IMP 150, PAG 0, WIm0 150 gives PAG 150; pending becomes 0, so EST is set to
        ' "X".
        Clr_R("PAG" & CarCpr) = Clr_R("PAG" & CarCpr) + WIm0
        If Eor_Fac = "E" Then Clr_w1 = Fal_Car(WCar.Tables(0).Rows.Item(0)) Else Clr_w1 = Fal_Cpr(WCar.Tables(0).Rows.Item(0))
        If Clr_w1 = 0 Then
          Clr_R("EST" & CarCpr) = "X"
          Clr_R("MOD" & CarCpr) = "S"
        End If
      End If

      '2009.01.16
      Clr_R("VA0" & CarCpr) = DocFin
      Clr_R("VA1" & CarCpr) = TipFin
      Clr_R("VA2" & CarCpr) = CdcFin
      Clr_R("VA3" & CarCpr) = NrcFin

      ' CR_Des captures the origin notes before the "Pasa al recibo" line is added; they are later
      ' copied onto the destination.
      CR_Des = Clr_R("AVI" & CarCpr)
      CR_Hay = False

      If Not Nada(Clr_R("AVI" & CarCpr), False) Then
        Clr_R("AVI" & CarCpr) = Clr_R("AVI" & CarCpr) & vbCrLf
        ' CR_Hay marks an origin that already contains a merged receipt. This changes which key
        ' the destination's note quotes below.
        If InStr(Clr_R("AVI" & CarCpr), "Incluye el recibo") > 0 Then
          CR_Hay = True
        End If
      End If

      Clr_R("AVI" & CarCpr) = Clr_R("AVI" & CarCpr) & _
                              "Pasa al recibo " & DocFin & "-" & CdcFin & "-" & NrcFin & " (" & mk_edit("1", WIm3, False) & "€)" & " Su/Ref: " & WCpr.Tables(0).Rows.Item(0).Item("SRE" & CarCpr) & " Fecha " & WCpr.Tables(0).Rows.Item(0).Item("FEC" & CarCpr)
      Graba(CarCpr, WCar.Tables(0).Rows.Item(0), "S", "", False, "", "", "", "", "")                                    'NORMAL
      Clr_R = Nothing

      '###### recibo destino
      '2014.02.18
      Clr_R = WCpr.Tables(0).Rows.Item(0)

      If Not SqlServer Then
        ' The destination absorbs the amount. Example: IMP 100 plus WIm0 150 gives 250.
        Clr_R("IMP" & CarCpr) = Clr_R("IMP" & CarCpr) + WIm0
        If Eor_Fac = "E" Then Clr_w1 = Fal_Car(WCpr.Tables(0).Rows.Item(0)) Else Clr_w1 = Fal_Cpr(WCpr.Tables(0).Rows.Item(0))
        If Clr_w1 = 0 Then
          Clr_R("EST" & CarCpr) = "X"
          Clr_R("MOD" & CarCpr) = "S"
        End If
      End If

      '2009.01.16
      If Not Nada(CR_Des, False) Then
        ' The origin's earlier notes are carried into the destination's notes.
        If Not Nada(Clr_R("AVI" & CarCpr), False) Then
          Clr_R("AVI" & CarCpr) = Clr_R("AVI" & CarCpr) & vbCrLf
        End If
        Clr_R("AVI" & CarCpr) = Clr_R("AVI" & CarCpr) & CR_Des
      End If
      ' This uses the same header rule as the advance branch, again reading the already updated
      ' row.
      If Nada(Clr_R("AVI" & CarCpr), False) Then                               ' 2013.09.27
        If WCpr.Tables(0).Rows.Item(0).Item("PAG" & CarCpr) <> 0 Then '2014.03.26
          Clr_R("AVI" & CarCpr) = "Recibo inicial " & DocFin & "-" & CdcFin & "-" & NrcFin & " (" & mk_edit("1", Valor_00(WCpr.Tables(0).Rows.Item(0).Item("IMP" & CarCpr)), False) & "€) Su/Ref: " & WCpr.Tables(0).Rows.Item(0).Item("SRE" & CarCpr) & " Fecha " & WCpr.Tables(0).Rows.Item(0).Item("FEC" & CarCpr)
          Clr_R("AVI" & CarCpr) = Clr_R("AVI" & CarCpr) & vbCrLf & TxtCobPag & " " & Valor_00(WCpr.Tables(0).Rows.Item(0).Item("PAG" & CarCpr)) & " Pendiente " & DocFin & "-" & CdcFin & "-" & NrcFin & " (" & mk_edit("1", WIm2, False) & "€)" & " Su/Ref: " & WCpr.Tables(0).Rows.Item(0).Item("SRE" & CarCpr) & " Fecha " & WCpr.Tables(0).Rows.Item(0).Item("FEC" & CarCpr)
        Else
          Clr_R("AVI" & CarCpr) = "Recibo inicial " & DocFin & "-" & CdcFin & "-" & NrcFin & " (" & mk_edit("1", WIm2, False) & "€) Su/Ref: " & WCpr.Tables(0).Rows.Item(0).Item("SRE" & CarCpr) & " Fecha " & WCpr.Tables(0).Rows.Item(0).Item("FEC" & CarCpr)
        End If
      End If

      If Not Nada(Clr_R("AVI" & CarCpr), False) Then                                   '2013.12.10
        Clr_R("AVI" & CarCpr) = Clr_R("AVI" & CarCpr) & vbCrLf
      End If
      ' When the origin was itself a merged receipt, the line quotes the destination's own key and
      ' WIm2; otherwise it quotes the origin key and WIm3.
      If CR_Hay Then
        Clr_R("AVI" & CarCpr) = Clr_R("AVI" & CarCpr) & "Incluye el recibo " & DocFin & "-" & CdcFin & "-" & NrcFin & " (" & mk_edit("1", WIm2, False) & "€)" & " Su/Ref: " & WCpr.Tables(0).Rows.Item(0).Item("SRE" & CarCpr) & " Fecha " & WCpr.Tables(0).Rows.Item(0).Item("FEC" & CarCpr)
      Else
        Clr_R("AVI" & CarCpr) = Clr_R("AVI" & CarCpr) & "Incluye el recibo " & DocIni & "-" & CdcIni & "-" & NrcIni & " (" & mk_edit("1", WIm3, False) & "€)" & " Su/Ref: " & WCar.Tables(0).Rows.Item(0).Item("SRE" & CarCpr) & " Fecha " & WCar.Tables(0).Rows.Item(0).Item("FEC" & CarCpr)
      End If

      Graba(CarCpr, WCpr.Tables(0).Rows.Item(0), "S", "", False, "", "", "", "", "")                               'NORMAL
      Clr_R = Nothing
    End If

    ' An accounting entry is posted only when the two receipts use different accounts. An existing
    ' header is reused only if both TipCas and AsiCas were passed.
    If WCar.Tables(0).Rows.Item(0).Item("CUE" & CarCpr) <> WCpr.Tables(0).Rows.Item(0).Item("CUE" & CarCpr) Then
      If Not Nada(TipCas, False) And Not Nada(AsiCas, False) Then
        Clr_R = Get_Cas(Error_Graba, TipCas, AsiCas, "*", False).Tables(0).Rows.Item(0)
      Else
        Clr_R = New_row("CAS")
        Clr_R("USUCAS") = Glo_Usu
        ' The diary is "HIS" when Par("ASI") is "3" and "APU" otherwise.
        If Par("ASI") = "3" Then Clr_R("DIACAS") = "HIS" Else Clr_R("DIACAS") = "APU"
        Clr_R("TIPCAS") = TipIni
        Clr_R("FECCAS") = WFecha

        '2016.07.14
        Crea_Apunte(Error_Graba, "C", Clr_R, wRecDefecto, "", True, False)
        ' Crea_Apunte fills in the header keys, which are handed back through ByRef so later calls
        ' can reuse this entry.
        TipCas = Clr_R("TIPCAS")
        AsiCas = Clr_R("ASICAS")
      End If
      ' The first detail line carries WIm0 on the origin account. It goes to "H" for customers and
      ' "D" for suppliers; the second line below uses the opposite side.
      wRecDefecto = New_row("DAS")
      wRecDefecto("IMPDAS") = WIm0
      wRecDefecto("CONDAS") = 50                                       ' tipo de apunte
      wRecDefecto("JUSDAS") = "UNION"
      ' The description joins each receipt's first document letter with CDC and number, using
      ' seven-digit and two-digit masks, origin first, then destination.
      wRecDefecto("AMPDAS") = Mid(DocIni, 1, 1) & formato(CdcIni, "0000000", 0) & "-" & formato(NrcIni, "00", 0) & Mid(DocFin, 1, 1) & formato(CdcFin, "0000000", 0) & "-" & formato(NrcFin, "00", 0)
      If Eor_Fac = "E" Then                                        '2010.03.16
        wRecDefecto("COADAS") = "H"
      Else
        wRecDefecto("COADAS") = "D"
      End If

      '2015.10.20
      wRecDefecto("CUEDAS") = WCar.Tables(0).Rows.Item(0).Item("CUE" & CarCpr)

      '2009.01.16
      Crea_Apunte(Error_Graba, "D", Clr_R, wRecDefecto, "", True, False)
      ' A fresh row is built for the second line, which carries the destination account on the
      ' opposite side.
      wRecDefecto = New_row("DAS")                                      '2010.03.29
      wRecDefecto("IMPDAS") = WIm0
      wRecDefecto("CONDAS") = 50                                       ' tipo de apunte
      wRecDefecto("JUSDAS") = "UNION"
      wRecDefecto("AMPDAS") = Mid(DocIni, 1, 1) & formato(CdcIni, "0000000", 0) & "-" & formato(NrcIni, "00", 0) & Mid(DocFin, 1, 1) & formato(CdcFin, "0000000", 0) & "-" & formato(NrcFin, "00", 0)
      If Eor_Fac = "E" Then                                        '2010.03.16
        wRecDefecto("COADAS") = "D"
      Else
        wRecDefecto("COADAS") = "H"
      End If

      '2015.10.20
      wRecDefecto("CUEDAS") = WCpr.Tables(0).Rows.Item(0).Item("CUE" & CarCpr)

      '2009.01.16
      Crea_Apunte(Error_Graba, "D", Clr_R, wRecDefecto, "", True, False)
    End If

    '2009.01.16
    Clr_Rnew = New_row(PagCob)
    ' This is the movement row for the origin in COB or PAG. Its type comes from the receipt row,
    ' not from TipIni.
    Clr_Rnew("DOC" & PagCob) = DocIni
    Clr_Rnew("TIP" & PagCob) = WCar.Tables(0).Rows.Item(0).Item("TIP" & CarCpr)
    Clr_Rnew(CdpCdc & PagCob) = CdcIni
    Clr_Rnew("NRC" & PagCob) = NrcIni
    Clr_Rnew("FEC" & PagCob) = WFecha
    ' The origin movement is negative and the destination one positive. Example: WIm0 150 writes
    ' -150 and +150.
    Clr_Rnew("IMP" & PagCob) = -WIm0
    Clr_Rnew("OPE" & PagCob) = "UN"

    '2009.01.19
    Clr_Rnew((Cliente) & PagCob) = WCar.Tables(0).Rows.Item(0).Item((Cliente) & CarCpr)
    '2009.01.19
    Clr_Rnew("AGE" & PagCob) = WCar.Tables(0).Rows.Item(0).Item("AGE" & CarCpr)
    Clr_Rnew("OBS" & PagCob) = DocIni & "-" & formato(CdcIni, "0000000", 0) & "-" & formato(NrcIni, "00", 0) & " y " & DocFin & "-" & formato(CdcFin, "0000000", 0) & "-" & formato(NrcFin, "00", 0)
    If SqlServer Then
      ' The ESTC status is set only under SqlServer: "P" when CONTACYP is "N", otherwise "X".
      If Par("CONTACYP") = "N" Then Clr_Rnew("ESTC" & PagCob) = "P" Else Clr_Rnew("ESTC" & PagCob) = "X"                           '2017.11.23
    End If

    If SqlServer Then Clr_Rnew("HOR" & PagCob) = Valor_00(Dato_Especial("!HORA", "", "", True, "", "", "", "", 0))
    Clr_Rnew("HOY" & PagCob) = Dato_Especial("!HOY", "", "", True, "", "", "", "", 0)
    ' TipCas and AsiCas link the movement to the accounting entry. They stay as passed when no
    ' entry was posted.
    Clr_Rnew("TIPA" & PagCob) = TipCas

    Clr_Rnew("ASIA" & PagCob) = Valor(AsiCas)
    '2009.01.16
    QuitarNulos(Clr_Rnew, True, False, "")
    ' The first order number from Base_Ord() to 999 that is not yet used for this receipt is
    ' taken. If all are used, no movement is written.
    For Clr_s = Base_Ord() To 999
      Clr_Rnew("ORD" & PagCob) = Clr_s
      If Eor_Fac = "E" Then
        If Existe_Cob(Clr_Rnew("DOC" & PagCob), Clr_Rnew("TIP" & PagCob), Clr_Rnew(CdpCdc & PagCob), Clr_Rnew("NRC" & PagCob), Clr_Rnew("ORD" & PagCob)) Then
        Else
          Graba(PagCob, Clr_Rnew, "A", "", False, "", "", "", "", "")                                                  'NORMAL
          Exit For
        End If
      Else
        If Existe_Pag(Clr_Rnew("DOC" & PagCob), Clr_Rnew("TIP" & PagCob), Clr_Rnew(CdpCdc & PagCob), Clr_Rnew("NRC" & PagCob), Clr_Rnew("ORD" & PagCob)) Then
        Else
          Graba(PagCob, Clr_Rnew, "A", "", False, "", "", "", "", "")                                                  'NORMAL
          Exit For
        End If
      End If
    Next

    ' This is the destination movement, built the same way but with the destination key, its own
    ' customer or supplier, and its own agent.
    Clr_Rnew = New_row(PagCob)

    Clr_Rnew("DOC" & PagCob) = DocFin
    Clr_Rnew("TIP" & PagCob) = WCpr.Tables(0).Rows.Item(0).Item("TIP" & CarCpr)
    Clr_Rnew(CdpCdc & PagCob) = CdcFin
    Clr_Rnew("NRC" & PagCob) = NrcFin
    Clr_Rnew("FEC" & PagCob) = WFecha
    ' This is the positive counterpart of the origin's -WIm0.
    Clr_Rnew("IMP" & PagCob) = WIm0
    Clr_Rnew("OPE" & PagCob) = "UN"
    Clr_Rnew((Cliente) & PagCob) = WCpr.Tables(0).Rows.Item(0).Item((Cliente) & CarCpr)
    Clr_Rnew("AGE" & PagCob) = WCpr.Tables(0).Rows.Item(0).Item("AGE" & CarCpr)
    Clr_Rnew("OBS" & PagCob) = DocIni & "-" & formato(CdcIni, "0000000", 0) & "-" & formato(NrcIni, "00", 0) & " y " & DocFin & "-" & formato(CdcFin, "0000000", 0) & "-" & formato(NrcFin, "00", 0)
    If SqlServer Then
      If Par("CONTACYP") = "N" Then Clr_Rnew("ESTC" & PagCob) = "P" Else Clr_Rnew("ESTC" & PagCob) = "X"                           '2017.11.23
    End If

    If SqlServer Then Clr_Rnew("HOR" & PagCob) = Valor_00(Dato_Especial("!HORA", "", "", True, "", "", "", "", 0))
    Clr_Rnew("HOY" & PagCob) = Dato_Especial("!HOY", "", "", True, "", "", "", "", 0)
    Clr_Rnew("TIPA" & PagCob) = TipCas

    Clr_Rnew("ASIA" & PagCob) = Valor(AsiCas)
    '2009.01.16
    QuitarNulos(Clr_Rnew, True, False, "")
    For Clr_s = Base_Ord() To 999
      Clr_Rnew("ORD" & PagCob) = Clr_s
      If Eor_Fac = "E" Then
        If Existe_Cob(Clr_Rnew("DOC" & PagCob), Clr_Rnew("TIP" & PagCob), Clr_Rnew(CdpCdc & PagCob), Clr_Rnew("NRC" & PagCob), Clr_Rnew("ORD" & PagCob)) Then
        Else
          Graba(PagCob, Clr_Rnew, "A", "", False, "", "", "", "", "")                                                  'NORMAL
          Exit For
        End If
      Else
        If Existe_Pag(Clr_Rnew("DOC" & PagCob), Clr_Rnew("TIP" & PagCob), Clr_Rnew(CdpCdc & PagCob), Clr_Rnew("NRC" & PagCob), Clr_Rnew("ORD" & PagCob)) Then
        Else
          Graba(PagCob, Clr_Rnew, "A", "", False, "", "", "", "", "")                                                  'NORMAL
          Exit For
        End If
      End If
    Next

    ' The letter offer and grid refresh happen only in interactive mode.
    If Not Automatico Then
      If Eor_Fac = "E" Then
        ' For customers, the letter is offered only when Par("IMPUNICAR") is "S".
        If Par("IMPUNICAR") = "S" Then
          If MsgBoxResult.Yes = MsgBox("Desea imprimir una carta de notificación al cliente", MsgBoxStyle.YesNo) Then
            Imprime("CAR_055*.RPT", Quita_and(Construct(DocFin, "{CAR.DOCCAR}", "A", True) & Construct(CdcFin, "{CAR.CDCCAR}", "N", True) & Construct(NrcFin, "{CAR.NRCCAR}", "N", True)), Quita_and(Construct(DocFin, "{CAR.DOCCAR}", "A", True) & Construct(CdcFin, "{CAR.CDCCAR}", "N", True) & Construct(NrcFin, "{CAR.NRCCAR}", "N", True)), "", "", "", TextoText("COPIAS"), False, "", "", "", False, -1)
          End If
        End If
        ' The search is re-run so the grids show the updated receipts before reselection.
        Procesa_Funcion("(BOT-BUSCAR)")
        ' The first origin-grid row that is not the destination receipt is selected.
        For Clr_s = 0 To GridDs(Gi("CARINI")).Tables(0).Rows.Count - 1
          If Not (GridDs(Gi("CARINI")).Tables(0).Rows(Clr_s).Item("DOCCAR") = DocFin And GridDs(Gi("CARINI")).Tables(0).Rows(Clr_s).Item("TIPCAR") = TipFin And GridDs(Gi("CARINI")).Tables(0).Rows(Clr_s).Item("CDCCAR") = CdcFin And GridDs(Gi("CARINI")).Tables(0).Rows(Clr_s).Item("NRCCAR") = NrcFin) Then
            Grid(Gi("CARINI")).CurrentRowIndex = Clr_s
            Grid(Gi("CARINI")).Select(Clr_s)
            Exit For
          End If
        Next
        ' Clr_pc records whether the destination receipt was found in the destination grid.
        Clr_pc = False
        For Clr_s = 0 To GridDs(Gi("CARFIN")).Tables(0).Rows.Count - 1
          If GridDs(Gi("CARFIN")).Tables(0).Rows(Clr_s).Item("DOCCAR") = DocFin And GridDs(Gi("CARFIN")).Tables(0).Rows(Clr_s).Item("TIPCAR") = TipFin And GridDs(Gi("CARFIN")).Tables(0).Rows(Clr_s).Item("CDCCAR") = CdcFin And GridDs(Gi("CARFIN")).Tables(0).Rows(Clr_s).Item("NRCCAR") = NrcFin Then
            Clr_pc = True
            Grid(Gi("CARFIN")).CurrentRowIndex = Clr_s
            Grid(Gi("CARFIN")).Select(Clr_s)
            Exit For
          End If
        Next
        ' If the destination isn't listed, the first row is selected, provided the grid has any
        ' rows.
        If Not Clr_pc And GridDs(Gi("CARFIN")).Tables(0).Rows.Count > 0 Then
          Grid(Gi("CARFIN")).CurrentRowIndex = 0
          Grid(Gi("CARFIN")).Select(0)
        End If
      Else
        ' For suppliers, the letter is offered without checking a parameter.
        If MsgBoxResult.Yes = MsgBox("Desea imprimir una carta de notificación al proveedor", MsgBoxStyle.YesNo) Then
          Imprime("CPR_055*.RPT", Quita_and(Construct(DocFin, "{CPR.DOCCPR}", "A", True) & Construct(CdcFin, "{CPR.CDPCPR}", "N", True) & Construct(NrcFin, "{CPR.NRCCPR}", "N", True)), Quita_and(Construct(DocFin, "{CPR.DOCCPR}", "A", True) & Construct(CdcFin, "{CPR.CDPCPR}", "N", True) & Construct(NrcFin, "{CPR.NRCCPR}", "N", True)), "", "", "", TextoText("COPIAS"), False, "", "", "", False, -1)
        End If

        Procesa_Funcion("(BOT-BUSCAR)")
        ' The grids are reselected exactly as on the customer side, using the CPR grids and column
        ' names.
        For Clr_s = 0 To GridDs(Gi("CPRINI")).Tables(0).Rows.Count - 1
          If Not (GridDs(Gi("CPRINI")).Tables(0).Rows(Clr_s).Item("DOCCPR") = DocFin And GridDs(Gi("CPRINI")).Tables(0).Rows(Clr_s).Item("TIPCPR") = TipFin And GridDs(Gi("CPRINI")).Tables(0).Rows(Clr_s).Item("CDPCPR") = CdcFin And GridDs(Gi("CPRINI")).Tables(0).Rows(Clr_s).Item("NRCCPR") = NrcFin) Then
            Grid(Gi("CPRINI")).CurrentRowIndex = Clr_s
            Grid(Gi("CPRINI")).Select(Clr_s)
            Exit For
          End If
        Next
        Clr_pc = False
        For Clr_s = 0 To GridDs(Gi("CPRFIN")).Tables(0).Rows.Count - 1
          If GridDs(Gi("CPRFIN")).Tables(0).Rows(Clr_s).Item("DOCCPR") = DocFin And GridDs(Gi("CPRFIN")).Tables(0).Rows(Clr_s).Item("TIPCPR") = TipFin And GridDs(Gi("CPRFIN")).Tables(0).Rows(Clr_s).Item("CDPCPR") = CdcFin And GridDs(Gi("CPRFIN")).Tables(0).Rows(Clr_s).Item("NRCCPR") = NrcFin Then
            Clr_pc = True
            Grid(Gi("CPRFIN")).CurrentRowIndex = Clr_s
            Grid(Gi("CPRFIN")).Select(Clr_s)
            Exit For
          End If
        Next
        If Not Clr_pc And GridDs(Gi("CPRFIN")).Tables(0).Rows.Count > 0 Then
          Grid(Gi("CPRFIN")).CurrentRowIndex = 0
          Grid(Gi("CPRFIN")).Select(0)
        End If
      End If
    End If
' Every jump here happens before any row is written, so cancelling leaves both receipts unchanged.
FIN:
  End Sub

End Class
