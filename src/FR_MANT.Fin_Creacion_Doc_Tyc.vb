' Finishes a sales or purchase document once it has been created, prints a range of documents, and
' checks that a grid's fields match its linked table. Fin_creacion_doc_Tyc recomputes totals
' through Version7.Actualiza_Totales_Doc_Tyc. It may then pick the customer's payment method by
' amount, save it to CFC and recompute after each save, and may move a negative invoice to series
' R. Imprime_doc_Tyc turns its arguments into a selection filter for Imprimir, and Grid_Config_Ok
' only shows warnings.
Imports Microsoft.VisualBasic.CallType
Imports System.Runtime.InteropServices
Partial Public Class FR_MANT
    Inherits System.Windows.Forms.Form


    Public Function Fin_creacion_doc_Tyc(ByVal Eor_Fac As String, ByVal Cdc As String, ByVal Doc As String, ByVal Tip As String, ByVal Ser As String, ByVal Num As String, ByVal Vd3 As Double, ByVal SumaPortes As Double) As DataRow

        Dim Dt, Dt2 As DataSet
        Dim Fil As DataRow
        Dim Fila3 As DataRow
        Dim Att As String

        ' Att is the party table's field suffix: CLI (customers) for "E" documents, PRO
        ' (suppliers) for any other value.
        If Eor_Fac = "E" Then Att = "CLI" Else Att = "PRO"
        ' Fil is the recomputed header row, and its column names are a base name plus Cdc, such as
        ' "TOT" & Cdc.
        Fil = Version7.Actualiza_Totales_Doc_Tyc(Eor_Fac, Doc, Tip, Ser, Num, Vd3, SumaPortes, False)

        If Eor_Fac = "E" Then
            Dt = Datos.Get_Cli(False, Fil("CLI" & Cdc), "*", False)
        Else
            Dt = Datos.Get_Pro(False, Fil("PRO" & Cdc), "*", False)
        End If

        If Eor_Fac = "E" And Doc = "FAC" Then

            ' Amount bands apply only to positive customer invoices whose party has both a first
            ' threshold and a first payment method set.
            If Fil("TOT" & Cdc) > 0 And Not Nada(Dt.Tables(0).Rows(0)("IM1FPA" & Att), True) And Not Nada(Dt.Tables(0).Rows(0)("CODFP1" & Att), True) Then

                ' The first band runs from IM1FPA up to IM2FPA, with no upper limit when IM2FPA is
                ' 0. With IM1=100 and IM2=500, a total of 300 gets CODFP1, while 600 skips this
                ' band and reaches the second one.
                If Fil("TOT" & Cdc) >= Valor_00(Dt.Tables(0).Rows(0)("IM1FPA" & Att)) And (Fil("TOT" & Cdc) <= Valor_00(Dt.Tables(0).Rows(0)("IM2FPA" & Att)) _
                Or Valor_00(Dt.Tables(0).Rows(0)("IM2FPA" & Att)) = 0) Then

                    Fil("FPA" & Cdc) = Dt.Tables(0).Rows(0)("CODFP1" & Att)
                    Sql("UPDATE CFC SET FPACFC = " & CLng(Fil("FPA" & Cdc)) & " WHERE DOCCFC = '" & Replace(Doc, "'", "''") & "' AND TIPCFC = '" & Replace(Tip, "'", "''") & "' AND SERCFC = '" & Replace(Ser, "'", "''") & "' AND NUMCFC = " & CLng(Num), "", False, True)
                    ' Totals are recomputed after the payment method is saved, so Fil and the next
                    ' comparison use the new figures.
                    Fil = Version7.Actualiza_Totales_Doc_Tyc(Eor_Fac, Doc, Tip, Ser, Num, Vd3, SumaPortes, False)

                End If

                If Not Nada(Dt.Tables(0).Rows(0)("IM2FPA" & Att), True) And Not Nada(Dt.Tables(0).Rows(0)("CODFP2" & Att), True) Then

                    ' This check runs after the first band. A total exactly at IM2FPA (500 in the
                    ' example, if recomputation leaves it there) first gets CODFP1 and then ends
                    ' with CODFP2.
                    If Fil("TOT" & Cdc) >= Valor_00(Dt.Tables(0).Rows(0)("IM2FPA" & Att)) Then

                        Fil("FPA" & Cdc) = Dt.Tables(0).Rows(0)("CODFP2" & Att)
                        Sql("UPDATE CFC SET FPACFC = " & CLng(Fil("FPA" & Cdc)) & " WHERE DOCCFC = '" & Replace(Doc, "'", "''") & "' AND TIPCFC = '" & Replace(Tip, "'", "''") & "' AND SERCFC = '" & Replace(Ser, "'", "''") & "' AND NUMCFC = " & CLng(Num), "", False, True)
                        Fil = Version7.Actualiza_Totales_Doc_Tyc(Eor_Fac, Doc, Tip, Ser, Num, Vd3, SumaPortes, False)

                    End If
                End If

            End If

        End If

        ' This uses the latest Fil, so the sign tested is that of the total after any payment
        ' method change.
        If Doc = "FAC" And Fil("TOT" & Cdc) < 0 Then
            Dim Wop As Boolean = False
            ' FAC-RECTIF works as follows: "S" always moves the invoice, "N" never moves it, "X"
            ' neither moves nor asks, and any other value asks the user with No as the default.
            If Par("FAC-RECTIF") = "S" Then
                Wop = True
            ElseIf Par("FAC-RECTIF") = "N" Then
                Wop = False
            ElseIf Par("FAC-RECTIF") <> "X" Then
                If MsgBoxResult.Yes = MsgBox("AVISO : El documento " & Fil("DOC" & Cdc) & "-" & Fil("TIP" & Cdc) & "-" & Fil("NUM" & Cdc) & " es negativo. ¿Desea pasarlo a la serie de facturas rectificativas?" & vbCr &
                                             "Modifique el parámetro FAC-RECTIF para que no salga esta pregunta", vbDefaultButton2 + vbYesNo) Then Wop = True
            End If
            If Wop Then
                ' The document is moved to series "R", and its keys are taken from Fil rather than
                ' from the arguments.
                Version7.Cambia_Serie_Tyc(Eor_Fac, Fil("DOC" & Cdc), Fil("TIP" & Cdc), Fil("SER" & Cdc), Fil("NUM" & Cdc), "R", 0, 0)
                MsgBox("Vaya a selección de facturas para el listado de las rectificativas")
            End If
        End If

        Return Fil

    End Function

    Private Sub Imprime_doc_Tyc(ByVal Cdc As String, ByVal Ser As String, ByVal Doc As String, ByVal Num_Ini As Double, ByVal Num_Fin As Double, ByVal Tipo As String, ByVal Eor As String)

        Dim Enl As String
        ' The filter joins the series, document and type conditions, applies Quita_and to them,
        ' and then appends the number range. Str puts a leading space before positive numbers, so
        ' a range of 5 to 9 becomes " 5: 9".
        Enl = Quita_and(Construct(Ser, "{" & Cdc & ".SER" & Cdc & "}", "A", True) & Construct(Doc, "{" & Cdc & ".DOC" & Cdc & "}", "A", True) & Construct(Tipo, "{" & Cdc & ".TIP" & Cdc & "}", "A", True)) & Construct(Str(Num_Ini) & ":" & Str(Num_Fin), "{" & Cdc & ".NUM" & Cdc & "}", "N", True)
        ' The number of copies comes from the COPIAS text.
        Imprimir(Listados_Cdctc(Doc, Tipo, "S", Eor), Enl, Enl, "", "", TextoText("COPIAS"), True)

    End Sub

    Private Function Grid_Config_Ok(ByVal Num_Grid As Short) As Boolean

        Dim Campos() As String
        Dim Kk As Short
        Dim Ok As Boolean = True

        Campos = Get_Campos(Grid(Num_Grid).Con)
        ' Stepping by 2 from index 1 reads every second entry of the Get_Campos result, and those
        ' entries are looked up as text names.
        For Kk = 1 To UBound(Campos) Step 2
            If Existe_Texto(Campos(Kk)) Then
                ' Warns when a text in the grid's layout belongs to another list but is also a
                ' column of the grid's table, unless the grid is marked disconnected with Ins "X".
                If Texto(Campos(Kk)).Lis <> Grid(Num_Grid).Nombre And Grid(Num_Grid).Fic <> "" Then
                    If Clv.Tables(Grid(Num_Grid).Fic).Columns.IndexOf(Campos(Kk)) <> -1 Then
                        If Grid(Num_Grid).Ins <> "X" Then
                            MsgBox("AVISO: El texto " & Texto(Campos(Kk)).Nombre & " debe pertenecer a la lista " & Grid(Num_Grid).Nombre & vbCr & "Ponga X en la casilla Ins de la lista para que sea una lista desconectada (no modificable)", MsgBoxStyle.Critical)
                        End If
                    End If
                End If
            End If
        Next Kk

        If Grid(Num_Grid).Fic <> "" Then
            ' Only editable, connected grids require every table column to exist as a text
            ' belonging to this grid.
            If Grid(Num_Grid).Ins <> "X" And Grid_Editable(Num_Grid) Then
                For Kk = 0 To Clv.Tables(Grid(Num_Grid).Fic).Columns.Count - 1
                    If Not Existe_Texto(Clv.Tables(Grid(Num_Grid).Fic).Columns(Kk).ColumnName) Then
                        MsgBox("AVISO: El texto " & Clv.Tables(Grid(Num_Grid).Fic).Columns(Kk).ColumnName & " debe existir y pertenecer a la lista " & Grid(Num_Grid).Nombre & vbCr & "Ponga X en la casilla Ins de la lista para que sea una lista desconectada (no modificable)")
                    Else
                        If Texto(Clv.Tables(Grid(Num_Grid).Fic).Columns(Kk).ColumnName).Lis <> Grid(Num_Grid).Nombre Then
                            MsgBox("AVISO: El texto " & Clv.Tables(Grid(Num_Grid).Fic).Columns(Kk).ColumnName & " debe pertenecer a la lista " & Grid(Num_Grid).Nombre & vbCr & "Ponga X en la casilla Ins de la lista para que sea una lista desconectada (no modificable)")
                        End If
                    End If
                Next Kk
            End If
        End If

        ' The warnings shown above do not change the value returned.
        Return Ok

    End Function

End Class
