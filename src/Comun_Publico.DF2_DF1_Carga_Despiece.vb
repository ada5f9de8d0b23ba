' Rebuilds the breakdown rows (DF1) of one document from its outgoing lines (DF2), using the
' breakdown definitions in CES and the component rows returned by Datos.Get_Des_All. The public
' routine first deletes the document's DF1 rows. It then walks the DF2 lines, chooses a breakdown
' type for each, and writes a header row numbered LINDF2×1000 plus one row per component numbered
' after it. For each component it works out the lot, the expiry, the quantity and the weight,
' sometimes by prompting the user, and drops rows that fall outside the component's quantity or
' weight bounds. Every value placed inside a SQL literal goes through Texto_Sql_Despiece first.
Imports System.Data.SqlClient

Partial Module Comun_Publico

    ''' <summary>
    ''' Doc, Tip and Num identify the document in every query. AlmDes is the warehouse used when a
    ''' component has no ALMDES. A non-empty TipCes forces the breakdown type so the user is not
    ''' asked. IdPantalla indexes Forms for prompts; -1 means no form, and that value is swapped for
    ''' 1 the first time a quantity prompt is needed, then kept for the rest of the run.
    ''' </summary>
    Public Sub DF2_DF1_Carga_Despiece(Doc As String, Tip As String, Num As String, AlmDes As String, TipCes As String, IdPantalla As Short)

        Dim Z As DataRow
        Dim Z_DF1 As DataRow ' Líneas de Despiece en Fractal 1
        Dim ND_DF2 As DataSet ' Líneas de Salida
        Dim Art_Des As DataSet ' Producto obtenido
        Dim Art_Ori As DataSet ' Raiz
        Dim Cfa As DataSet ' Cabecera de factura
        Dim Z_Ara As DataSet ' Articulo de almacén
        Dim Z_Des As DataRow ' Líneas de despiece 2
        Dim Z_Ces As DataSet
        Dim LinDF1 As Integer
        Dim St_Cant As Double
        Dim Err1 As Boolean
        Dim Err2 As Boolean
        Dim Err4 As Boolean
        Dim ErrArt As Boolean
        Dim PideCant As Boolean
        Dim CodDet As Boolean = False
        Dim BrvCant2 As String
        Dim BrvCant3 As String
        Dim texto As String
        Dim Texto2 As String
        Dim Texto3 As String
        Dim CodTrz As String
        Dim St_Orig As Double
        Dim I As Short
        Dim Cad_Ori As String
        Dim Prv_Des As DataSet
        Dim Z_Tmp As DataSet
        Dim Cad As String

        ' Stays "N" unless the user answers exactly "S", so any other answer keeps every component
        ' on its own DF1 row.
        Dim Acum_Yes_No As String = "N"
        St_Cant = 0

        ' Finds product codes that occur on more than one DF2 line of this document; only then can
        ' merging components by product matter, so the question is asked only in that case.
        Cad = "SELECT CODDF2, COUNT(*) FROM DF2 WHERE " &
                 "DOCDF2 = '" & Texto_Sql_Despiece(Doc) & "' AND TIPDF2 = '" & Texto_Sql_Despiece(Tip) & "' AND CFADF2 = '" &
                 Texto_Sql_Despiece(Num) & "' GROUP BY CODDF2 HAVING COUNT(*) > 1"
        Z_Tmp = Datos.Sel(Cad, "", "", False, False, "", "", False)
        If Z_Tmp.Tables(0).Rows.Count > 0 Then
            Acum_Yes_No = InputBox("¿Desea acumular el stock del despiece en función del producto obtenido?", "Acumular despiece obtenido", "N")
        End If

        texto = ""
        ' AndAlso keeps Rows(0) from being read when the header lookup set Err1; documents whose
        ' DOCCFA is "REP" are left untouched.
        Cfa = Datos.Get_Cfa(Err1, Doc, Tip, Num, "*", False)
        If Not Err1 AndAlso Cfa.Tables(0).Rows(0).Item("DOCCFA") <> "REP" Then
            ' Checks whether at least one DF2 line has a breakdown in CES; if none has, the
            ' routine warns and exits before DF1 is touched, except when the Empresa check is
            ' true, where it ends silently with DF1 unchanged.
            ND_DF2 = Datos.Sel("SELECT ARTCES FROM DF2 INNER JOIN CES ON CODDF2 = ARTCES WHERE " &
                "DOCDF2 = '" & Texto_Sql_Despiece(Doc) & "' AND TIPDF2 = '" & Texto_Sql_Despiece(Tip) & "' AND CFADF2 = '" & Texto_Sql_Despiece(Num) & "'", "", "", False, False, "", "", False)
            If ND_DF2.Tables(0).Rows.Count = 0 Then
                If Not Empresa("BELDAVO") Then
                    MsgBox("AVISO: No puede calcular el despiece, no hay artículos de la pestaña DF2 que tengan definido su despiece en escandallos")
                    Exit Sub
                End If
            Else
                ' DF1 is regenerated from scratch, so running the routine twice does not duplicate
                ' rows, but anything previously stored in DF1 for this document is lost.
                Datos.Sql("DELETE FROM DF1 WHERE DOCDF1 = '" & Texto_Sql_Despiece(Doc) & "' AND TIPDF1 = '" & Texto_Sql_Despiece(Tip) & "' AND CFADF1 = '" & Texto_Sql_Despiece(Num) & "'", "", False, True)
                ' The inner join with ART leaves out DF2 lines whose code has no article; the
                ' descending CODDF2 order fixes the order of prompts and of accumulation.
                ND_DF2 = Datos.Sel("SELECT DF2.*, KOUART FROM DF2 INNER JOIN ART ON CODDF2 = CODART WHERE " &
                    "DOCDF2 = '" & Texto_Sql_Despiece(Doc) & "' AND TIPDF2 = '" & Texto_Sql_Despiece(Tip) & "' AND CFADF2 = '" & Texto_Sql_Despiece(Num) & "' ORDER BY CODDF2 DESC", "", "", False, False, "", "", False)
                For Each Z In ND_DF2.Tables(0).Rows
                    QuitarNulos(Z, True, False, "")
                    Cad_Ori = "0"
                    ' With no forced type, the distinct TIPCES values for this article decide:
                    ' several open the U-MENS-OPC choice form listing each type with its OBSCES,
                    ' exactly one is used directly, and none leaves CodTrz as "0".
                    If TipCes = "" Then
                        CodTrz = "0"
                        Prv_Des = Datos.Sel("SELECT DISTINCT TIPCES, CAST(OBSCES AS VARCHAR(100)) AS OBSCES FROM CES WHERE " &
                            "ARTCES = '" & Texto_Sql_Despiece(Z.Item("CODDF2")) & "'", "", "", False, False, "", "", False)
                        If Prv_Des.Tables(0).Rows.Count > 1 Then
                            Texto3 = vbCrLf & "Tipo de despiece de " & Cadena(Z.Item("CODDF2")) & ":" & Cadena(Z.Item("DESDF2")) & vbCrLf & vbCrLf
                            For I = 0 To Prv_Des.Tables(0).Rows.Count - 1
                                Texto3 = Texto3 & Prv_Des.Tables(0).Rows(I)("TIPCES") & ".-" & Cadena(Prv_Des.Tables(0).Rows(I)("OBSCES")) & vbCrLf
                            Next
                            Comm_Pantalla_Acciones = "(FUN-ASIGNACION=TITULO|" & "Elija tipo de despiece)" &
                                "(FUN-ASIGNACION=MENSAJE|" & Texto3 & ")"
                            Comm_Pantalla = "U-MENS-OPC"
                            Comm_Envio = "|" & Comm_Pantalla & "|0||" & "OPCION"
                            Abre_Form(Comm_Pantalla, False, True)
                            ' The chosen option returns in Comm_Envio and is read from field index
                            ' 5; if the form sent back fewer fields, CodTrz keeps "0".
                            If UBound(Get_Campos(Comm_Envio)) >= 5 Then
                                CodTrz = Get_Campos(Comm_Envio)(5)
                            End If
                        ElseIf Prv_Des.Tables(0).Rows.Count > 0 Then
                            CodTrz = Prv_Des.Tables(0).Rows(0).Item("TIPCES")
                        End If
                    Else
                        CodTrz = TipCes
                    End If
                    ' Only the TIPCESDF2 column is written back, so the type chosen here is stored
                    ' on the DF2 line itself.
                    Z.Item("TIPCESDF2") = CodTrz
                    Datos.Graba("DF2", Z, "S", "", False, Nothing, "TIPCESDF2", "", "", "")
                    '
                    Prv_Des = Datos.Get_Des_All(Err1, Z.Item("CODDF2"), Cad_Ori, CodTrz, texto, "*", False)
                    Z_Ces = Datos.Get_Ces(Err1, texto, 0, CodTrz, "*", False)
                    If Not Err1 Then
                        ' Appends "ARTCES : OBSCES" to TXTCFA on a new line only when that exact
                        ' text is not already in it, so reruns do not add it again.
                        If Not Nada(Z_Ces.Tables(0).Rows(0).Item("OBSCES"), False) Then
                            Texto2 = Cfa.Tables(0).Rows(0).Item("TXTCFA")
                            If Not Nada(Texto2, False) Then Texto2 += vbCrLf
                            Texto3 = Z_Ces.Tables(0).Rows(0).Item("ARTCES") & " : " & Z_Ces.Tables(0).Rows(0).Item("OBSCES")
                            If InStr(Texto2, Texto3) = 0 Then
                                Texto2 += Texto3
                                Cfa.Tables(0).Rows(0).Item("TXTCFA") = Texto2
                                Datos.Graba("CFA", Cfa.Tables(0).Rows(0), "S", "", True, "", "TXTCFA", "", "", "")
                            End If
                        End If
                    End If
                    ' An article with no component rows gets neither a header row nor component
                    ' rows.
                    If Prv_Des.Tables(0).Rows.Count <> 0 Then
                        Z_DF1 = Datos.New_row("DF1")
                        Z_DF1.Item("DOCDF1") = Doc
                        Z_DF1.Item("TIPDF1") = Tip
                        Z_DF1.Item("CFADF1") = Num
                        Z_DF1.Item("LINDF1") = Z.Item("LINDF2") * 1000
                        Z_DF1.Item("CODDF1") = "-"
                        Z_DF1.Item("DESDF1") = Mid(Trim(Z.Item("CODDF2")) & " - " & Trim(Z.Item("DESDF2")), 1, 65)
                        ' When the Empresa check is true the row takes the document date FECCFA,
                        ' otherwise today's date; component rows follow the same rule.
                        If Empresa("BELDAVO") Then
                            Z_DF1.Item("FECDF1") = Cfa.Tables(0).Rows(0).Item("FECCFA") 'La del albarán para que le salga automático las del fractal
                        Else
                            Z_DF1.Item("FECDF1") = Date.Today
                        End If
                        Z_DF1.Item("DF2DF1") = Z.Item("CODDF2")
                        QuitarNulos(Z_DF1, True, False, "")
                        Datos.Graba("DF1", Z_DF1, "", "", False, "", "", "", "", "")

                        ' St_Cant holds the share in percent already given out for this DF2 line.
                        ' When the Empresa check is true it starts as the sum of 100×CANDES over
                        ' every component row, including those not copied. For example, CANDES
                        ' values 0.3 and 0.2 give 50, so a variable component is later offered
                        ' "50%".
                        St_Cant = 0
                        If Empresa("BELDAVO") Then
                            For Each Z_Des In Prv_Des.Tables(0).Rows
                                QuitarNulos(Z_Des, True, False, "")
                                St_Cant = St_Cant + (100 * Z_Des.Item("CANDES"))
                            Next
                        End If
                        LinDF1 = 1
                        For Each Z_Des In Prv_Des.Tables(0).Rows
                            QuitarNulos(Z_Des, True, False, "")
                            ' Components flagged COPDF2DES "N" produce no DF1 row but still use up
                            ' a line number.
                            If Z_Des.Item("COPDF2DES") <> "N" Then
                                Z_DF1 = Datos.New_row("DF1")
                                QuitarNulos(Z_DF1, True, False, "")
                                Z_DF1.Item("DOCDF1") = Doc
                                Z_DF1.Item("TIPDF1") = Tip
                                Z_DF1.Item("CFADF1") = Num
                                Z_DF1.Item("LINDF1") = (Z.Item("LINDF2") * 1000) + LinDF1
                                Z_DF1.Item("CODDF1") = Z_Des.Item("MATDES")
                                Z_DF1.Item("TIPCESDF1") = CodTrz
                                ' In accumulation mode an existing DF1 row of this document with
                                ' the same code replaces the new row. Quantity and weight then add
                                ' onto it, its LINDF1 is kept, and DF2DF1 is not overwritten. The
                                ' query reads the database, so rows saved earlier in this run are
                                ' found too.
                                If Acum_Yes_No = "S" Then
                                    Z_Tmp = Datos.Sel("SELECT * FROM DF1 WHERE " &
                                                 "DOCDF1 = '" & Texto_Sql_Despiece(Doc) & "' AND TIPDF1 = '" & Texto_Sql_Despiece(Tip) & "' AND CFADF1 = '" &
                                                 Texto_Sql_Despiece(Num) & "' AND CODDF1 = '" & Texto_Sql_Despiece(Z_Des.Item("MATDES")) & "'", "", "", False, False, "", "", False)
                                    If Z_Tmp.Tables(0).Rows.Count > 0 Then
                                        Z_DF1 = Z_Tmp.Tables(0).Rows(0)
                                    End If
                                End If

                                ' Art_Des is the component's article; Err2 only decides whether
                                ' its nulls are cleared here.
                                Art_Des = Datos.Get_Art(Err2, Z_DF1.Item("CODDF1"), "*", False)
                                If Not Err2 Then QuitarNulos(Art_Des.Tables(0).Rows(0), True, False, "")
                                Z_DF1.Item("DESDF1") = Art_Des.Tables(0).Rows(0).Item("DESART")
                                If Not Nada(Z_Des.Item("ALMDES"), True) Then
                                    Z_DF1.Item("ALMDF1") = Z_Des.Item("ALMDES")
                                Else
                                    Z_DF1.Item("ALMDF1") = AlmDes
                                End If
                                If Empresa("BELDAVO") Then
                                    Z_DF1.Item("FECDF1") = Cfa.Tables(0).Rows(0).Item("FECCFA")
                                Else
                                    Z_DF1.Item("FECDF1") = Date.Today
                                End If

                                ' Art_Ori is the source article of the DF2 line; Err4 decides
                                ' whether the quantity and weight block below runs at all.
                                Art_Ori = Datos.Get_Art(Err4, Z.Item("CODDF2"), "*", False)
                                If Not Err4 Then QuitarNulos(Art_Ori.Tables(0).Rows(0), True, False, "")
                                If Acum_Yes_No <> "S" Then Z_DF1.Item("DF2DF1") = Z.Item("CODDF2")
                                ' Only components whose article has GLOART "S" get a lot; every
                                ' other component gets an empty LOTDF1.
                                If Art_Des.Tables(0).Rows(0).Item("GLOART") = "S" Then
                                    BrvCant2 = Z.Item("LOTDF2")
                                    ' Err2 is reused here: it becomes True when the source lot
                                    ' exists in FANI, which keeps the lot equal to LOTDF2 and
                                    ' skips the rule selection below.
                                    Z_Tmp = Datos.Sel("SELECT * FROM FANI WHERE CROFANI = '" & Texto_Sql_Despiece(BrvCant2) & "'", "", "", False, False, "", "", False)
                                    If Z_Tmp.Tables(0).Rows.Count() = 0 Then
                                        Err2 = False
                                    Else
                                        Err2 = True
                                    End If
                                    If Not Err2 Then
                                        BrvCant3 = Cadena(Z_Des.Item("LOTAUTDES"))
                                        ' LOTAUTDES picks the rule: "1" copies the source lot, and
                                        ' "2" appends the document number, so lot L7 on document
                                        ' 120 gives "L7-120". Any other value falls through to the
                                        ' parameter rules.
                                        Select Case BrvCant3
                                            Case "1"
                                                BrvCant2 = Z.Item("LOTDF2")
                                            Case "2"
                                                BrvCant2 = Z.Item("LOTDF2") & "-" & Z_DF1.Item("CFADF1")
                                            Case Else
                                                ' Parameter rules apply in order, and each can
                                                ' overwrite the one before. LOTFABMAN "B" clears the
                                                ' lot. LOTDF1AUTO "1" builds LOTFABART + "-" + the
                                                ' document date as yymmdd, or just the date when
                                                ' LOTFABART is empty. LOTAUTOCOM "E" replaces all of
                                                ' that with the week and year computed by the form.
                                                If Par("LOTFABMAN") = "B" Then BrvCant2 = ""
                                                If Par("LOTDF1AUTO") = "1" Then
                                                    ' Cogemos la del articulo final
                                                    BrvCant2 = Cadena(Art_Des.Tables(0).Rows(0).Item("LOTFABART"))
                                                    If BrvCant2 <> "" Then BrvCant2 = BrvCant2 & "-"
                                                    BrvCant2 = BrvCant2 & formato(Cfa.Tables(0).Rows(0).Item("FECCFA"), "yymmdd", 0)
                                                End If
                                                ' This rule needs a form, so it is skipped while
                                                ' IdPantalla is still -1; after an earlier quantity
                                                ' prompt has turned it into 1, later components use
                                                ' it.
                                                If Par("LOTAUTOCOM") = "E" And IdPantalla <> -1 Then
                                                    BrvCant2 = Forms(IdPantalla).Panta.Procesa_Funcion("(FUN-CONCATENAR=" &
                                                        "(FUN-SEMANA-AÑO=" & Cfa.Tables(0).Rows(0).Item("FECCFA") &
                                                        ")|(FUN-AÑO-FECHA2=" & Cfa.Tables(0).Rows(0).Item("FECCFA") & "))")
                                                End If
                                        End Select
                                    End If
                                    ' With LOTAUTOFAB "S", a lot still equal to the source lot, or
                                    ' still empty, is replaced by a new value from Contador_Acu.
                                    If Par("LOTAUTOFAB") = "S" And (BrvCant2 = Z.Item("LOTDF2") Or BrvCant2 = "") Then
                                        BrvCant2 = Contador_Acu(Err1, "", "G", 35, "", "", "", "", "", "", "")
                                    End If
                                    Z_DF1.Item("LOTDF1") = BrvCant2
                                Else
                                    Z_DF1.Item("LOTDF1") = ""
                                End If
                                ' When the component has CADART, the expiry is the document date
                                ' plus CADART months (CADUCIDAD "M" or "N") or plus CADART days
                                ' otherwise; "M" then moves the result to the last day of that
                                ' month.
                                If Not Nada(Art_Des.Tables(0).Rows(0).Item("CADART"), True) Then
                                    If Par("CADUCIDAD") = "M" Or Par("CADUCIDAD") = "N" Then
                                        BrvCant3 = CDate(Cfa.Tables(0).Rows(0).Item("FECCFA")).AddMonths(Art_Des.Tables(0).Rows(0).Item("CADART"))
                                        If Par("CADUCIDAD") = "M" Then
                                            BrvCant3 = Ultimo_dia(Month(CDate(BrvCant3)), Year(CDate(BrvCant3))) & "/" & Month(CDate(BrvCant3)) & "/" & Year(CDate(BrvCant3))
                                        End If
                                    Else
                                        BrvCant3 = CDate(Cfa.Tables(0).Rows(0).Item("FECCFA")).AddDays(Art_Des.Tables(0).Rows(0).Item("CADART"))
                                    End If
                                    BrvCant3 = mk_fec(BrvCant3)
                                    ' Takes characters 7-10, 4-5 and 1-2 of mk_fec's text, so a
                                    ' dd/mm/yyyy value is stored as yyyy,mmdd.
                                    BrvCant3 = Mid(BrvCant3, 7, 4) & "," & Mid(BrvCant3, 4, 2) & Mid(BrvCant3, 1, 2)
                                    Z_DF1.Item("CA2DF1") = BrvCant3
                                Else
                                    ' Without CADART, the expiry is copied from the source stock
                                    ' record (article, warehouse and lot of the DF2 line); if that
                                    ' record is missing, CA2DF1 keeps its earlier value.
                                    Z_Ara = Datos.Get_Ara(ErrArt, Z.Item("CODDF2"), Z.Item("ALMDF2"), Z.Item("LOTDF2"), "*", False)
                                    If Not ErrArt Then
                                        Z_DF1.Item("CA2DF1") = Z_Ara.Tables(0).Rows(0).Item("CA2ARA")
                                    End If
                                End If
                                Z_DF1.Item("OBSDF1") = Z_Des.Item("OBSDES")
                                Z_DF1.Item("VARDF1") = Z_Des.Item("VARDES")
                                Z_DF1.Item("IMPDF1") = Z_Des.Item("IMPDF2DES")
                                Z_DF1.Item("DIXDF1") = Z_Des.Item("DIXDES")
                                Z_DF1.Item("DIYDF1") = Z_Des.Item("DIYDES")
                                Z_DF1.Item("DIZDF1") = Z_Des.Item("DIZDES")
                                ' BrvCant2 held the lot text up to here; it is cleared so the lot
                                ' cannot leak into the quantity logic.
                                BrvCant2 = ""
                                If Not Err4 Then
                                    CodDet = False
                                    PideCant = True
                                    ' CANDES 0 means the yield is entered per run. When FABDATDF1
                                    ' is "N" or the ALMEVIO Empresa check is true, there is no
                                    ' prompt and the text stays empty, or stays the remaining
                                    ' share when the first Empresa check is true.
                                    If Z_Des.Item("CANDES") = 0 Then
                                        BrvCant2 = ""
                                        If Empresa("BELDAVO") Then
                                            BrvCant2 = 100 - St_Cant & "%"
                                        End If
                                        Dim EsPorc As Boolean = False
                                        If Par("FABDATDF1") <> "N" And Not Empresa("ALMEVIO") Then
                                            PideCant = False
                                            If Empresa("BELDAVO") Then
                                                BrvCant2 = InputBox("Despiece de: " & Valor(Z.Item("CANDF2")) & " x " & Trim(Z.Item("DESDF2")) & " (" & Valor(Z.Item("PESDF2")) & " Kg)" &
                                                    vbCrLf & vbCrLf & "CANTIDAD o PORCENTAJE(%) obtenido de " & Cadena(Z_Des.Item("MATDES")) & " : " & Cadena(Art_Des.Tables(0).Rows(0).Item("DESART")), , BrvCant2)
                                            Else
                                                If IdPantalla = -1 Then IdPantalla = 1
                                                BrvCant2 = Forms(IdPantalla).Panta.Procesa_Funcion("(FUN-PIDE-DATOS=U-PIDE-NUM|" &
                                                    "(FUN-TEXTOLABEL=DATO|Cantidad)" &
                                                    "(FUN-ASIGNACION=TEXTO1|CANTIDAD o PORCENTAJE(%) obtenido de " & Cadena(Z.Item("DESDF2")) & " (" & Valor(Z.Item("PESDF2")) & " Kg))" &
                                                    "(FUN-ASIGNACION=TEXTO2|Indique cantidad de " & Cadena(Z_Des.Item("MATDES")) & " : " & Cadena(Art_Des.Tables(0).Rows(0).Item("DESART")) & ")||)")
                                                ' CodDet marks a value typed into the form as an
                                                ' absolute quantity, which is later added to CANDF1
                                                ' without being multiplied by source units; a
                                                ' percentage answer clears it again.
                                                CodDet = True
                                            End If
                                            EsPorc = InStr(BrvCant2, "%") > 0
                                            BrvCant2 = Replace(BrvCant2, "%", "")
                                            St_Orig = Valor(BrvCant2)
                                        End If
                                        ' When the Empresa check is true every answer counts as a
                                        ' percentage. Otherwise only an answer that had a "%"
                                        ' does. St_Cant grows with each percentage, so if the
                                        ' first answer is 60 with St_Cant at 0, the next variable
                                        ' component is offered "40%".
                                        If EsPorc Or InStr(BrvCant2, "%") > 0 Or Empresa("BELDAVO") Then
                                            St_Cant = St_Cant + Valor(BrvCant2)
                                            ' A percentage becomes a fraction of each source unit, so 40 becomes 0.4,
                                            ' and is multiplied like any yield, not added as a typed quantity.
                                            St_Orig = Valor(BrvCant2) / 100
                                            CodDet = False
                                        End If
                                        ' St_Cant is nonzero only after some percentage has been
                                        ' counted for this DF2 line, and only then is the
                                        ' "PORCENTAJE n%" note written into OBSDF1, replacing the
                                        ' OBSDES copied above.
                                        BrvCant2 = Valor(BrvCant2)
                                        If BrvCant2 <> 0 And St_Cant <> 0 Then
                                            Z_DF1.Item("OBSDF1") = "PORCENTAJE " & mk_edit("1", BrvCant2, False) & "%"
                                        End If
                                    Else
                                        ' A fixed yield is CANDES less the component's loss MERART
                                        ' percent: CANDES 2 with MERART 10 gives 1.8. When the
                                        ' Empresa check is true, a nonzero result is used without
                                        ' asking.
                                        St_Orig = Z_Des.Item("CANDES") * (1 - (Art_Des.Tables(0).Rows(0).Item("MERART") / 100))
                                        If Empresa("BELDAVO") And St_Orig <> 0 Then
                                            PideCant = False
                                        End If
                                    End If

                                    ' Asks the user to confirm the fixed yield, with St_Orig as
                                    ' the default; a "%" typed here is removed and the number is
                                    ' used as a plain yield, not divided by 100.
                                    If PideCant AndAlso (Par("FABDATDF1") <> "N" And Not Empresa("ALMEVIO")) Then
                                        If IdPantalla = -1 Then IdPantalla = 1
                                        If Empresa("BELDAVO") Then
                                            BrvCant2 = InputBox("Despiece de: " & Valor(Z.Item("CANDF2")) & " x " & Trim(Z.Item("DESDF2")) & " (" & Valor(Z.Item("PESDF2")) & " Kg)" &
                                                    vbCrLf & vbCrLf & "CANTIDAD o PORCENTAJE(%) obtenido de " & Cadena(Z_Des.Item("MATDES")) & " : " & Cadena(Art_Des.Tables(0).Rows(0).Item("DESART")), , St_Orig)
                                        Else
                                            BrvCant2 = Forms(IdPantalla).Panta.Procesa_Funcion("(FUN-PIDE-DATOS=U-PIDE-NUM|" &
                                                    "(FUN-TEXTOLABEL=DATO|Cantidad)" &
                                                    "(FUN-ASIGNACION=DATO|" & St_Orig & ")" &
                                                    "(FUN-ASIGNACION=TEXTO1|CANTIDAD o PORCENTAJE(%) obtenido de " & Cadena(Z.Item("DESDF2")) & " (" & Valor(Z.Item("PESDF2")) & " Kg))" &
                                                    "(FUN-ASIGNACION=TEXTO2|Indique cantidad de " & Cadena(Z_Des.Item("MATDES")) & " : " & Cadena(Art_Des.Tables(0).Rows(0).Item("DESART")) & ")||)")
                                        End If
                                        BrvCant2 = Replace(BrvCant2, "%", "")
                                        St_Orig = Valor(BrvCant2)
                                    End If

                                    ' Weight is only computed when FABDATDF1 is not "N". With
                                    ' PESDES 0, only components whose KOUART is "K" get a weight.
                                    ' M2 uses CANDF2 × St_Orig × DIX × DIY, so 5 × 0.5 × 2 × 3
                                    ' adds 15. M3 also multiplies by DIZ. Any other unit prompts
                                    ' for the weight.
                                    If Par("FABDATDF1") <> "N" Then
                                        If Z_Des.Item("PESDES") = 0 Then
                                            Select Case Art_Des.Tables(0).Rows(0).Item("KOUART")
                                                Case "K"
                                                    Select Case Cadena(Art_Des.Tables(0).Rows(0).Item("MEDART"))
                                                        Case "M2"
                                                            Z_DF1.Item("PESDF1") = Z_DF1.Item("PESDF1") + (Z.Item("CANDF2") * St_Orig * Z_DF1.Item("DIXDF1") * Z_DF1.Item("DIYDF1"))
                                                        Case "M3"
                                                            Z_DF1.Item("PESDF1") = Z_DF1.Item("PESDF1") + (Z.Item("CANDF2") * St_Orig * Z_DF1.Item("DIXDF1") * Z_DF1.Item("DIYDF1") * Z_DF1.Item("DIZDF1"))
                                                        Case Else
                                                            ' BrvCant2 still holds the quantity text, so the
                                                            ' suggested weight is that quantity × PESART × (1 −
                                                            ' MERART/100). When the text is empty or PESART is
                                                            ' 0, the prompt opens with no default.
                                                            If BrvCant2 <> "" And Art_Des.Tables(0).Rows(0).Item("PESART") <> 0 Then
                                                                BrvCant2 = BrvCant2 * Art_Des.Tables(0).Rows(0).Item("PESART") * (1 - (Art_Des.Tables(0).Rows(0).Item("MERART") / 100))
                                                            Else
                                                                BrvCant2 = ""
                                                            End If
                                                            BrvCant2 = Forms(IdPantalla).Panta.Procesa_Funcion("(FUN-PIDE-DATOS=U-PIDE-NUM|" &
                                                        "(FUN-TEXTOLABEL=DATO|Peso:)" &
                                                        "(FUN-ASIGNACION=DATO|" & BrvCant2 & ")" &
                                                        "(FUN-ASIGNACION=TEXTO1|Despiece de: " & Valor(Z.Item("CANDF2")) & " x " & Trim(Z.Item("DESDF2")) & " (" & Valor(Z.Item("PESDF2")) & " Kg))" &
                                                        "(FUN-ASIGNACION=TEXTO2|PESO TOTAL de " & St_Orig * Z.Item("CANDF2") & " unidades de " & Cadena(Z_Des.Item("MATDES")) & " : " & Cadena(Art_Des.Tables(0).Rows(0).Item("DESART")) & ")" &
                                                        "(BOT-PESO)||)")
                                                            Z_DF1.Item("PESDF1") = Z_DF1.Item("PESDF1") + Valor(BrvCant2)
                                                    End Select
                                            End Select
                                        Else
                                            ' With a nonzero PESDES, VARDES "N" adds it as a fixed
                                            ' weight. A source article whose KOUART is "K" scales
                                            ' PESDES by the source weight less loss, so 0.4 × 50
                                            ' kg × 0.9 gives 18. Otherwise PESDES is scaled by the
                                            ' source quantity, or by St_Orig when the Empresa
                                            ' check is true, and that branch replaces the weight
                                            ' instead of adding to it.
                                            If Z_Des.Item("VARDES") = "N" Then
                                                Z_DF1.Item("PESDF1") = Z_DF1.Item("PESDF1") + Z_Des.Item("PESDES")
                                            ElseIf Art_Ori.Tables(0).Rows(0).Item("KOUART") = "K" Then
                                                Z_DF1.Item("PESDF1") = Z_DF1.Item("PESDF1") + (Z_Des.Item("PESDES") * Z.Item("PESDF2") * (1 - (Art_Des.Tables(0).Rows(0).Item("MERART") / 100)))
                                            Else
                                                If Empresa("FENVILIA") Then
                                                    Z_DF1.Item("PESDF1") = Z_Des.Item("PESDES") * St_Orig * (1 - (Art_Des.Tables(0).Rows(0).Item("MERART") / 100))
                                                Else
                                                    Z_DF1.Item("PESDF1") = Z_DF1.Item("PESDF1") + (Z_Des.Item("PESDES") * Z.Item("CANDF2") * (1 - (Art_Des.Tables(0).Rows(0).Item("MERART") / 100)))
                                                End If
                                            End If
                                        End If
                                    End If
                                    ' Both cost fields are reset, so only one of them is set:
                                    ' DESPORDES is copied as a percentage when it is nonzero,
                                    ' otherwise IMPDES is copied as a fixed amount but only for
                                    ' CALDES "MAN".
                                    Z_DF1.Item("DESPORDF1") = 0
                                    Z_DF1.Item("DESCOSDF1") = 0
                                    If Z_Des.Item("DESPORDES") = 0 Then
                                        If Cadena(Z_Des.Item("CALDES")) = "MAN" And Valor(Z_Des.Item("IMPDES")) <> 0 Then
                                            Z_DF1.Item("DESCOSDF1") = Z_Des.Item("IMPDES")
                                        End If
                                    Else
                                        Z_DF1.Item("DESPORDF1") = Z_Des.Item("DESPORDES")
                                    End If
                                    ' VARDES "N", or an absolute quantity typed into the form,
                                    ' adds St_Orig directly. Otherwise the quantity is St_Orig ×
                                    ' the source UNMART × CANDF2, so 0.4 × 12 × 5 adds 24. When
                                    ' the Empresa check is true, St_Orig replaces the value
                                    ' instead.
                                    If Z_Des.Item("VARDES") = "N" Or CodDet Then
                                        Z_DF1.Item("CANDF1") = Z_DF1.Item("CANDF1") + St_Orig
                                    Else
                                        If Empresa("FENVILIA") Then
                                            Z_DF1.Item("CANDF1") = St_Orig
                                        Else
                                            Z_DF1.Item("CANDF1") = Z_DF1.Item("CANDF1") + (St_Orig * Art_Ori.Tables(0).Rows(0).Item("UNMART") * Z.Item("CANDF2"))
                                        End If
                                    End If
                                End If
                                ' ORIDF1 keeps a copy of the computed quantity; when Err4 skipped
                                ' the block above, it copies whatever CANDF1 already held.
                                Z_DF1.Item("ORIDF1") = Z_DF1.Item("CANDF1")
                                ' AndAlso binds tighter than OrElse, so each bound pair only
                                ' applies when one of its two limits is nonzero. Failing either
                                ' the quantity range or the weight range drops the row: with
                                ' bounds 10-20 and CANDF1 24, nothing is saved. In accumulation
                                ' mode the merged totals are the ones checked.
                                If (Z_Des.Item("DCANDES") <> 0 Or Z_Des.Item("HCANDES") <> 0) AndAlso Not (Z_DF1.Item("CANDF1") >= Z_Des.Item("DCANDES") And Z_DF1.Item("CANDF1") <= Z_Des.Item("HCANDES")) OrElse
                                            (Z_Des.Item("DPESDES") <> 0 Or Z_Des.Item("HPESDES") <> 0) AndAlso Not (Z_DF1.Item("PESDF1") >= Z_Des.Item("DPESDES") And Z_DF1.Item("PESDF1") <= Z_Des.Item("HPESDES")) Then
                                    ' El articulo no es el que debe salir como resultado
                                    Continue For
                                Else
                                    QuitarNulos(Z_DF1, True, False, "")
                                    ' With VARUPCARA "U", an existing stock record for the same
                                    ' component, warehouse and lot is deleted before the row is
                                    ' saved, but only when Ara_Borrable allows it.
                                    If Not Nada(Z_DF1.Item("LOTDF1"), False) And Par("VARUPCARA") = "U" Then
                                        If Ara_Borrable(Z_DF1.Item("CODDF1"), Z_DF1.Item("ALMDF1"), Z_DF1.Item("LOTDF1")) Then
                                            Datos.Sql("DELETE FROM ARA WHERE ARTARA = '" & Texto_Sql_Despiece(Z_DF1.Item("CODDF1")) & "' AND ALMARA = '" &
                                                  Texto_Sql_Despiece(Z_DF1.Item("ALMDF1")) & "' AND LOTARA = '" & Texto_Sql_Despiece(Z_DF1.Item("LOTDF1")) & "'", "", False, True)
                                        End If
                                    End If
                                    ' When Glo_FrutasVerduras is set, rows with neither quantity
                                    ' nor weight are not saved; in every other case the row is
                                    ' written with Datos.Graba.
                                    If Glo_FrutasVerduras And Nada(Z_DF1.Item("CANDF1"), True) And Nada(Z_DF1.Item("PESDF1"), True) Then
                                    Else
                                        Datos.Graba("DF1", Z_DF1, "", "", False, "", "", "", "", "")
                                    End If
                                End If
                            End If
                            ' Reached after saved rows and after COPDF2DES "N" rows, but not after
                            ' the range check's Continue For, so the next component reuses the
                            ' number of a dropped one.
                            LinDF1 = LinDF1 + 1
                        Next
                    End If
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Doubles each single quote so the value can sit inside a '...' SQL literal; Convert.ToString
    ''' turns Nothing and DBNull into an empty string first.
    ''' </summary>
    Private Function Texto_Sql_Despiece(Valor_Sql As Object) As String
        Return Replace(Convert.ToString(Valor_Sql), "'", "''")
    End Function

End Module
