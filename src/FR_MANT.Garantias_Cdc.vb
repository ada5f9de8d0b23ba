' Checks one customer's delivery notes and invoices for warranties still running and offers to
' show them in a message screen. Garantias_Cdc runs four queries in turn and appends one text
' block per qualifying document to a single string. The first two use the warranty stored on the
' document header. The last two use the per-article warranty from ART, joined through the detail
' lines. Each block can include the linked order or delivery note, the vehicle matched by plate
' and the detail lines, and in the article sections Gar_Linea looks up each line's own warranty in
' the same query result.
Imports Prinerex.Version7
Imports System.Math
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine
Imports MailKit
Imports MimeKit
Imports Prinerex.Constantes
Imports System.Net.Mail
Imports System.Windows.Forms.VisualStyles.VisualStyleElement.Rebar

Partial Public Class FR_MANT
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Cliente is the customer code as text; Avisa_No_Hay decides whether a "nothing pending"
    ''' message appears when no document qualifies.
    ''' </summary>
    Private Sub Garantias_Cdc(ByVal Cliente As String, ByVal Avisa_No_Hay As Boolean)
        Dim Ds, Ds_det, DSCli, Ds_vei As DataSet
        Dim Dr, drDet As DataRow
        Dim lsalida, lNomCli As String
        Dim lUltDoc As String = ""
        ' Passed to Get_Det_All and Get_Cli; the customer name is read only when it is False after
        ' Get_Cli.
        Dim Esta_Cerrado As Boolean

        ' The whole check is skipped unless parameter GAR is "S", and also whenever company
        ' setting MAQUINA4 is on.
        If Par("GAR") <> "S" Or Empresa("MAQUINA4") Then Exit Sub
        If Nada(Cliente, True) Then Exit Sub
        ' Cliente is concatenated unquoted into every WHERE clause below, so a non-numeric value
        ' ends the method before any query is built.
        If Not IsNumeric(Cliente) Then Exit Sub

        ' All four sections append here; whether it is still empty at the end decides between the
        ' "none" message and the Yes/No prompt.
        lsalida = ""

        '############################################# ALBARANES
        Ds = Sel("SELECT DOCCAC,TIPCAC,NUMCAC,SRECAC,FECCAC,GARCAC,VD0CAC,VD1CAC,VD2CAC FROM CAC " &
                 "WHERE GARCAC > 0 AND CLICAC = " & Cliente, "", "", False, False, "", "", False)
        ' A document qualifies while its age in days divided by 30 stays below its warranty
        ' months, with no rounding. For example, 179 days gives 5.97 and falls inside a 6-month
        ' warranty, while 185 days gives 6.17 and is dropped.
        For Each Dr In Ds.Tables(0).Rows
            '.............................................CABECERA
            If DateDiff(DateInterval.Day, Dr("FECCAC"), Date.Today) / 30 < Dr("GARCAC") Then
                lsalida &= vbCrLf & "Albarán " & Dr("NUMCAC") & " Fecha " & Dr("FECCAC") & " Garantía " & Dr("GARCAC") & " meses"
                If Not Nada(Dr("VD0CAC"), False) Then
                    ' The linked order is found in CPC through the VD0/VD1/VD2 reference fields.
                    ' Single quotes in the text keys are doubled for the SQL literal, and the
                    ' number is appended as is.
                    DsCli = Sel("SELECT NUMCPC,FECCPC,FEECPC FROM CPC WHERE DOCCPC = '" & Replace(Dr("VD0CAC") & "", "'", "''") & "' AND TIPCPC = '" & Replace(Dr("VD1CAC") & "", "'", "''") & "' AND NUMCPC = " & Dr("VD2CAC"), "", "", False, False, "", "", False)
                    If DsCli.Tables(0).Rows.Count > 0 Then
                        lsalida &= vbCrLf & " (pedido : " & DsCli.Tables(0).Rows(0)("NUMCPC") & " - " & DsCli.Tables(0).Rows(0)("FECCPC") & " )"
                    End If
                End If
                If Not Nada(Dr("SRECAC"), False) Then
                    ' The document's SRECAC value is matched against MATVEI, and only the first
                    ' vehicle row found is printed.
                    Ds_vei = Sel("SELECT * FROM VEI WHERE MATVEI= '" & Replace(Dr("SRECAC") & "", "'", "''") & "'", "", "", False, False, "", "", False)
                    If Ds_vei.Tables(0).Rows.Count > 0 Then
                        lsalida &= vbCrLf & "Vehículo: " & Cadena(Ds_vei.Tables(0).Rows(0)("MODVEI")) & " Matrícula: " & Ds_vei.Tables(0).Rows(0)("MATVEI") & " Próx.Rev.: " & Ds_vei.Tables(0).Rows(0)("KPRVEI")
                    End If
                End If
                '.............................................DETALLE MAQUINA
                Ds_det = Get_Det_All(Esta_Cerrado, Dr("DOCCAC"), Dr("TIPCAC"), Dr("NUMCAC"), "E", "*", False)
                For Each drDet In Ds_det.Tables(0).Rows
                    QuitarNulos(drDet, True, False, "")
                    ' Detail lines whose description contains "****" are left out of the list.
                    If InStr(drDet("DESDAC"), "****") = 0 Then
                        lsalida &= vbCrLf & "     " & drDet("CODDAC") & " - " & drDet("DESDAC")
                    End If
                Next
                ' The trailing line break separates this document's block from the next.
                lsalida &= vbCrLf
            End If
        Next

        '############################################# FACTURAS
        Ds = Sel("SELECT DOCCFC,TIPCFC,NUMCFC,SRECFC,FECCFC,GARCFC,VD0CFC,VD1CFC,VD2CFC FROM CFC " &
                 "WHERE ((VD0CFC <> 'ALB' AND VD0CFC <> 'TIC') OR VD0CFC IS NULL) AND GARCFC > 0 AND CLICFC = " & Cliente, "", "", False, False, "", "", False)
        ' The query keeps invoices with a null VD0CFC through the explicit IS NULL test, because
        ' the two <> comparisons are not true for null in SQL. Invoices whose VD0CFC is "ALB" or
        ' "TIC" are excluded.
        For Each Dr In Ds.Tables(0).Rows
            '.............................................CABECERA
            If DateDiff(DateInterval.Day, Dr("FECCFC"), Date.Today) / 30 < Dr("GARCFC") Then
                lsalida &= vbCrLf & "Factura " & Dr("NUMCFC") & " Fecha " & Dr("FECCFC") & " Garantía " & Dr("GARCFC") & " meses"
                ' Here the reference is tested on VD2CFC. The same VD0/VD1/VD2 triple is tried
                ' first against delivery notes (CAC) and then against orders (CPC), and each match
                ' adds its own line.
                If Not Nada(Dr("VD2CFC"), False) Then
                    DsCli = Sel("SELECT NUMCAC,FECCAC FROM CAC WHERE DOCCAC = '" & Replace(Dr("VD0CFC") & "", "'", "''") & "' AND TIPCAC = '" & Replace(Dr("VD1CFC") & "", "'", "''") & "' AND NUMCAC = " & Dr("VD2CFC"), "", "", False, False, "", "", False)
                    If DsCli.Tables(0).Rows.Count > 0 Then
                        lsalida &= vbCrLf & " (albarán : " & DsCli.Tables(0).Rows(0)("NUMCAC") & " - " & DsCli.Tables(0).Rows(0)("FECCAC") & " )"
                    End If
                    DsCli = Sel("SELECT NUMCPC,FECCPC FROM CPC WHERE DOCCPC = '" & Replace(Dr("VD0CFC") & "", "'", "''") & "' AND TIPCPC = '" & Replace(Dr("VD1CFC") & "", "'", "''") & "' AND NUMCPC = " & Dr("VD2CFC"), "", "", False, False, "", "", False)
                    If DsCli.Tables(0).Rows.Count > 0 Then
                        lsalida &= vbCrLf & " (pedido : " & DsCli.Tables(0).Rows(0)("NUMCPC") & " - " & DsCli.Tables(0).Rows(0)("FECCPC") & " )"
                    End If
                End If
                If Not Nada(Dr("SRECFC"), False) Then
                    Ds_vei = Sel("SELECT * FROM VEI WHERE MATVEI= '" & Replace(Dr("SRECFC") & "", "'", "''") & "'", "", "", False, False, "", "", False)
                    If Ds_vei.Tables(0).Rows.Count > 0 Then
                        lsalida &= vbCrLf & "Vehículo: " & Cadena(Ds_vei.Tables(0).Rows(0)("MODVEI")) & " Matrícula: " & Ds_vei.Tables(0).Rows(0)("MATVEI") & " Próx.Rev.: " & Ds_vei.Tables(0).Rows(0)("KPRVEI")
                    End If
                End If
                Ds_det = Get_Det_All(Esta_Cerrado, Dr("DOCCFC"), Dr("TIPCFC"), Dr("NUMCFC"), "E", "*", False)
                For Each drDet In Ds_det.Tables(0).Rows
                    QuitarNulos(drDet, True, False, "")
                    If InStr(drDet("DESDFC"), "****") = 0 Then
                        lsalida &= vbCrLf & "     " & drDet("CODDFC") & " - " & drDet("DESDFC")
                    End If
                Next
                lsalida &= vbCrLf
            End If
        Next

        '############################################# GARANTIAS POR ARTICULO ####################################
        '############################################# ALBARANES
        Ds = Sel("SELECT DISTINCT DOCCAC,TIPCAC,NUMCAC,SRECAC,FECCAC,GARART,CODDAC,VD0CAC,VD1CAC,VD2CAC FROM CAC,DAC,ART " &
                 "WHERE DOCCAC = DOCDAC AND TIPCAC = TIPDAC AND NUMCAC = CDCDAC AND CODDAC = CODART AND GARART > 0 AND CLICAC = " & Cliente & " ORDER BY DOCCAC, TIPCAC, NUMCAC", "", "", False, False, "", "", False)
        ' The DISTINCT join returns one row per document and warranted article, ordered so that a
        ' document's rows are adjacent. lUltDoc keeps the DOC|TIP|NUM key of the last printed
        ' document. A document is printed by the first of its rows whose article warranty is still
        ' running, and once printed, its later rows fail the key comparison. IsDate is checked
        ' before DateDiff, so rows without a valid date are skipped.
        For Each Dr In Ds.Tables(0).Rows
            '.............................................CABECERA
            If (Dr("DOCCAC") & "|" & Dr("TIPCAC") & "|" & Dr("NUMCAC")) <> lUltDoc AndAlso IsDate(Dr("FECCAC")) AndAlso DateDiff(DateInterval.Day, Dr("FECCAC"), Date.Today) / 30 < Dr("GARART") Then
                lUltDoc = Dr("DOCCAC") & "|" & Dr("TIPCAC") & "|" & Dr("NUMCAC")
                lsalida &= vbCrLf & "Albarán " & Dr("NUMCAC") & " Fecha " & Dr("FECCAC")
                If Not Nada(Dr("SRECAC"), False) Then
                    Ds_vei = Sel("SELECT * FROM VEI WHERE MATVEI= '" & Replace(Dr("SRECAC") & "", "'", "''") & "'", "", "", False, False, "", "", False)
                    If Ds_vei.Tables(0).Rows.Count > 0 Then
                        lsalida &= vbCrLf & "Vehículo: " & Cadena(Ds_vei.Tables(0).Rows(0)("MODVEI")) & " Matrícula: " & Ds_vei.Tables(0).Rows(0)("MATVEI") & " Próx.Rev.: " & Ds_vei.Tables(0).Rows(0)("KPRVEI")
                    End If
                End If
                If Not Nada(Dr("VD0CAC"), False) Then
                    DsCli = Sel("SELECT NUMCPC,FECCPC,FEECPC FROM CPC WHERE DOCCPC = '" & Replace(Dr("VD0CAC") & "", "'", "''") & "' AND TIPCPC = '" & Replace(Dr("VD1CAC") & "", "'", "''") & "' AND NUMCPC = " & Dr("VD2CAC"), "", "", False, False, "", "", False)
                    If DsCli.Tables(0).Rows.Count > 0 Then
                        lsalida &= vbCrLf & " (pedido : " & DsCli.Tables(0).Rows(0)("NUMCPC") & " - " & DsCli.Tables(0).Rows(0)("FECCPC") & " )"
                        ' Only in this section, and only with company setting TALLER on, a
                        ' non-empty FEECPC is appended after "Entrega:".
                        If Empresa("TALLER") And Not Nada(DsCli.Tables(0).Rows(0)("FEECPC"), False) Then lsalida &= " Entrega:" & DsCli.Tables(0).Rows(0)("FEECPC")
                    End If
                End If
                '.............................................DETALLE MAQUINA
                Ds_det = Get_Det_All(Esta_Cerrado, Dr("DOCCAC"), Dr("TIPCAC"), Dr("NUMCAC"), "E", "*", False)
                ' The lines come from Get_Det_All rather than from Ds, so lines whose article has
                ' no warranty are listed too, with Gar_Linea adding nothing to them.
                For Each drDet In Ds_det.Tables(0).Rows
                    QuitarNulos(drDet, True, False, "")
                    If InStr(drDet("DESDAC"), "****") = 0 Then
                        ' Each detail line shows the warranty of its own article, if it has one.
                        lsalida &= vbCrLf & "     " & drDet("CODDAC") & " - " & drDet("DESDAC") & Gar_Linea(Ds, Dr, "AC", drDet("CODDAC"))
                    End If
                Next
                lsalida &= vbCrLf
            End If
        Next

        '############################################# FACTURAS
        Ds = Sel("SELECT DISTINCT DOCCFC,TIPCFC,NUMCFC,SRECFC,FECCFC,GARART,CODDFC FROM CFC,DFC,ART " &
                 "WHERE ((VD0CFC <> 'ALB' AND VD0CFC <> 'TIC') OR VD0CFC IS NULL) AND DOCCFC = DOCDFC AND TIPCFC = TIPDFC AND NUMCFC = CDCDFC AND CODDFC = CODART AND GARART > 0 AND CLICFC = " & Cliente & " ORDER BY DOCCFC, TIPCFC, NUMCFC", "", "", False, False, "", "", False)
        ' Reset so the invoice section does not start with the last delivery-note key.
        lUltDoc = ""
        ' Blocks in this section show vehicle and lines but no linked document, because this query
        ' does not select the VD fields.
        For Each Dr In Ds.Tables(0).Rows
            '.............................................CABECERA
            If (Dr("DOCCFC") & "|" & Dr("TIPCFC") & "|" & Dr("NUMCFC")) <> lUltDoc AndAlso DateDiff(DateInterval.Day, Dr("FECCFC"), Date.Today) / 30 < Dr("GARART") Then
                lUltDoc = Dr("DOCCFC") & "|" & Dr("TIPCFC") & "|" & Dr("NUMCFC")
                lsalida &= vbCrLf & "Factura " & Dr("NUMCFC") & " Fecha " & Dr("FECCFC")
                If Not Nada(Dr("SRECFC"), False) Then
                    Ds_vei = Sel("SELECT * FROM VEI WHERE MATVEI= '" & Replace(Dr("SRECFC") & "", "'", "''") & "'", "", "", False, False, "", "", False)
                    If Ds_vei.Tables(0).Rows.Count > 0 Then
                        lsalida &= vbCrLf & "Vehículo: " & Cadena(Ds_vei.Tables(0).Rows(0)("MODVEI")) & " Matrícula: " & Ds_vei.Tables(0).Rows(0)("MATVEI") & " Próx.Rev.: " & Ds_vei.Tables(0).Rows(0)("KPRVEI")
                    End If
                End If
                Ds_det = Get_Det_All(Esta_Cerrado, Dr("DOCCFC"), Dr("TIPCFC"), Dr("NUMCFC"), "E", "*", False)
                For Each drDet In Ds_det.Tables(0).Rows
                    QuitarNulos(drDet, True, False, "")
                    If InStr(drDet("DESDFC"), "****") = 0 Then
                        lsalida &= vbCrLf & "     " & drDet("CODDFC") & " - " & drDet("DESDFC") & Gar_Linea(Ds, Dr, "FC", drDet("CODDFC"))
                    End If
                Next
                lsalida &= vbCrLf
            End If
        Next

        ' The "none" message only appears when the caller asks for it, so a silent call with
        ' nothing found does nothing visible.
        If lsalida = "" Then
            If Avisa_No_Hay Then
                MsgBox("No existen garantías pendientes de este cliente")
            End If
        Else
            lNomCli = ""
            DSCli = Get_Cli(Esta_Cerrado, Cliente, "NOMCLI", False)
            ' Only the first customer row is read; if Esta_Cerrado is True, the title is shown
            ' without a name.
            If Not Esta_Cerrado Then lNomCli = DSCli.Tables(0).Rows(0)("NOMCLI")
            If MsgBoxResult.Yes = MsgBox("Existen garantías del cliente pendientes. ¿Desea visualizarlas?", MsgBoxStyle.YesNo) Then
                ' The title and the accumulated text are passed to the U-MENSAJE screen as
                ' FUN-ASIGNACION groups in one parameter string.
                Abre_Pantalla("U-MENSAJE", "(FUN-ASIGNACION=TITULO|G A R A N T Í A S  DE " & lNomCli & ")(FUN-ASIGNACION=MENSAJE|" & lsalida & ")", False, True)
                ' Set only when the user answered Yes and the screen was opened.
                No_Enfoque1 = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Suf ("AC" or "FC") completes the column names, for example "DOCC" &amp; "AC" gives DOCCAC.
    ''' It scans every row of the article query for one with the same document key as Dr and an
    ''' article code equal to Codigo, and returns the first match's GARART. The scan repeats for
    ''' each detail line printed.
    ''' </summary>
    Private Function Gar_Linea(ByVal Ds As DataSet, ByVal Dr As DataRow, ByVal Suf As String, ByVal Codigo As Object) As String
        For Each drArt As DataRow In Ds.Tables(0).Rows
            ' Equals compares the key values as stored in each row, while the codes are compared
            ' as strings, with & "" turning a null into an empty string.
            If drArt("DOCC" & Suf).Equals(Dr("DOCC" & Suf)) AndAlso drArt("TIPC" & Suf).Equals(Dr("TIPC" & Suf)) AndAlso drArt("NUMC" & Suf).Equals(Dr("NUMC" & Suf)) AndAlso (drArt("CODD" & Suf) & "") = (Codigo & "") Then
                Return " Garantía " & drArt("GARART") & " meses"
            End If
        Next
        ' If no row matches, for example for an article without warranty, the line gets no suffix.
        Return ""
    End Function

End Class
