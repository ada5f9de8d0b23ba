Partial Public Class FR_MANT
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Fifth group of scripted FUN- instructions: documents, printing, e-mail and collections or
    ''' payments. Same contract as Procesa_Funcion_01.
    ''' </summary>
    Private Function Procesa_Funcion_05(ByVal LParametros_Llamada As String, ByVal Parametros As String, ByVal Funcion As String, ByRef Funcion_Procesada As Boolean) As String

        Dim LFuncion As String
        Dim LCampos() As String
        Dim LListado As String
        Dim LCond_Crystal As String = ""
        Dim LCond_Sql As String = ""
        Dim LNada As String = ""
        Dim LIni As String
        Dim LFin As String
        Dim LCampo_Num As String
        Dim LLinea As Double
        Dim LDs As DataSet
        Dim LFila As DataRow
        Dim LOk As Boolean

        ' Every matched Case counts as handled; only Case Else clears it.
        Funcion_Procesada = True

        LFuncion = ""

        Select Case Funcion

            '   FUN-IMPRIMELIS=CAC_010.RPT|REGACT|ALBARANES|(VALORA|N|TEXTOS|N)   Imprime un listado
            '   con una condición por una impresora con unas fórmulas (CRC_010*: se elige el listado)
            '   FUN-IMPRIMIR--=REGACT   Imprime el registro actual
            Case "IMPRIMELIS=", "IMPRIMIR--="

                LCampos = Get_Campos(Parametros)
                ReDim Preserve LCampos(4)
                If Funcion = "IMPRIMIR--=" Then
                    ' The record's own listing, as the print button HER-IM1 prints it.
                    LListado = Fic & "_010.RPT"
                Else
                    LListado = Traduce_Campos(Cadena(LCampos(1)), False)
                    LCampos(1) = LCampos(2)
                End If

                ' REGACT is the record on screen. Any other condition (a FUN-CONSTRUYE- for a
                ' listing, say) is in the listing's form and is also turned into SQL.
                If Cadena(LCampos(1)) = "REGACT" Then
                    Condicion_Clave(True, LCond_Crystal, LCond_Sql, LNada, False)
                    If Nada(LCond_Sql, False) Then GoTo Salir_Funcion
                Else
                    LCond_Crystal = Procesa_Funcion(Cadena(LCampos(1)))
                    LCond_Sql = Condicion_Crystal_Sql(LCond_Crystal)
                End If

                If Funcion = "IMPRIMIR--=" Then
                    Imprimir(LListado, LCond_Crystal, LCond_Sql, "", "", TextoText("COPIAS"), False)
                Else
                    Imprimir(LListado, LCond_Crystal, LCond_Sql, Traduce_Campos(Cadena(LCampos(3)), False), Cadena(LCampos(4)), TextoText("COPIAS"), False)
                End If

            '   FUN-IMPRIMEREG=      Imprime el documento que está en pantalla. Devuelve SI si lo
            '   imprimió, y entonces el botón de imprimir no abre la búsqueda
            Case "IMPRIMEREG="

                If Datos_ok AndAlso Existe_Texto("NUM" & Fic) AndAlso Not Nada(TextoText("NUM" & Fic), True) Then
                    Imprime_Documento(TextoText("DOC" & Fic), TextoText("TIP" & Fic), TextoText("NUM" & Fic), Set_Eor(Fic))
                    LFuncion = "SI"
                End If

            '   FUN-COPIAR-DOC=E|ALB|0|11111|E|FAC|0|22222   Copia el detalle de un documento en otro
            Case "COPIAR-DOC="

                LCampos = Get_Campos(Traduce_Campos(Parametros, False))
                ReDim Preserve LCampos(8)

                LIni = Set_Fic_Det(LCampos(2), LCampos(1))
                LFin = Set_Fic_Det(LCampos(6), LCampos(5))

                ' The copied lines go after the lines the target document already has. The
                ' header number is CDC… in customer files and CDP… in supplier files.
                LCampo_Num = If(LCampos(5) = "R", "CDP", "CDC") & LFin
                LDs = Sel_Valores("", "SELECT MAX(LIN" & LFin & ") FROM " & LFin & " WHERE DOC" & LFin & " = @P1 AND TIP" & LFin & " = @P2 AND " & LCampo_Num & " = @P3", LCampos(6), LCampos(7), Valor(LCampos(8)))
                If LDs.Tables.Count = 0 Then GoTo Salir_Funcion
                If LDs.Tables(0).Rows.Count > 0 AndAlso LDs.Tables(0).Rows(0).Item(0) IsNot DBNull.Value Then LLinea = LDs.Tables(0).Rows(0).Item(0)

                LDs = Datos.Get_Det_All(LOk, LCampos(2), LCampos(3), LCampos(4), LCampos(1), "*", False)
                For Each LFila In LDs.Tables(0).Rows
                    LFila = Copy_Row(LFila, LIni, LFin)
                    LFila.Item("DOC" & LFin) = LCampos(6)
                    LFila.Item("TIP" & LFin) = LCampos(7)
                    LFila.Item(LCampo_Num) = Valor(LCampos(8))
                    LFila.Item("LIN" & LFin) = LLinea + Valor(LFila.Item("LIN" & LFin))
                    Graba(LFin, LFila, "A", Cnn)
                Next

                Version7.Actualiza_Totales_Doc(LCampos(5), LCampos(6), LCampos(7), LCampos(8), -1, No_Hagas_Activated, True)

            '   FUN-PROXIMODOC=PED   El documento que sigue en la cadena presupuesto, pedido,
            '   albarán, factura
            Case "PROXIMODOC="

                Select Case Traduce_Campos(Parametros, False)
                    Case "PRE"
                        LFuncion = "PED"
                    Case "PED"
                        LFuncion = "ALB"
                    Case "ALB"
                        LFuncion = "FAC"
                    Case Else
                        LFuncion = Traduce_Campos(Parametros, False)
                End Select

            '   FUN-ENVIAR-EMA=ASUNTO|MENSAJE|EMAIL|FICHEROS|COPIA|||DOCUMENTO   Envía un e-mail con
            '   los ficheros (separados por ;). Devuelve NO si no se pudo enviar
            Case "ENVIAR-EMA="

                LCampos = Get_Campos(Parametros)
                ReDim Preserve LCampos(8)

                ' The copy address (EMACOPIA) receives it too. The company's mail address
                ' and SMTP server send it, as the other mails of the program.
                LListado = Cadena(LCampos(3))
                If Not Nada(LCampos(5), False) Then LListado = LListado & ";" & Cadena(LCampos(5))

                If Enviar_Email(LListado, Cadena(LCampos(1)), Cadena(LCampos(2)), Par("EMAEMAIL"), Par("EMASMTP"), Cadena(LCampos(4)), "N", Par("EMAEMAIL"), "") Then
                    LFuncion = "SI"
                Else
                    LFuncion = "NO"
                End If

            '   FUN-TPV-TACFUN=FAMACT|7 / ARTPAG02 / FAMPAG02 / USUPAG02 / ARTGRUPO|0006   Muestra en el
            '   TPV táctil los artículos de una familia, una página de artículos (de la familia WFAM),
            '   de familias o de empleados, o los artículos que agrupa un artículo
            Case "TPV-TACFUN="

                LCampos = Get_Campos(Traduce_Campos(Parametros, False))
                ReDim Preserve LCampos(2)
                Select Case Mid(LCampos(1), 1, 6)
                    Case "FAMACT"
                        LIni = "ARTPAG" & Format(Valor(LCampos(2)), "0000000") & "01"
                    Case "ARTPAG"
                        LIni = "ARTPAG" & Format(Valor(TextoText("WFAM")), "0000000") & Mid(LCampos(1), 7, 2)
                    Case "ARTGRU"
                        LIni = "ARTPAG"
                    Case Else
                        LIni = LCampos(1)
                End Select
                ' Del grupo de botones (los Datos que empiezan como LIni) se ven los de esa página, sin
                ' los hijos de un artículo agrupado, o sólo esos hijos; artículos y familias se ven
                ' por su imagen (IMAnnn de Datos).
                For I As Integer = 1 To UBound(MBot)
                    If MBot(I) Is Nothing OrElse Mid(MBot(I).Datos, 1, 6) <> Mid(LIni, 1, 6) Then Continue For
                    If Mid(LCampos(1), 1, 6) = "ARTGRU" Then
                        LOk = InStr(MBot(I).Datos, "|ARTPADRE=" & LCampos(2) & "|") > 0
                    Else
                        LOk = Mid(MBot(I).Datos, 1, Len(LIni)) = LIni And InStr(MBot(I).Datos, "AGRSNMAT=T") = 0
                    End If
                    LLinea = InStr(MBot(I).Datos, "|IMA")
                    If LLinea > 0 Then MIma(Val(Mid(MBot(I).Datos, LLinea + 4, 3))).Visible = LOk Else MBot(I).Visible = LOk
                Next

            '   FUN-TAC-BORCOL=ART   Vuelve a su color el botón marcado de los artículos, las familias
            '   (FAM) o los empleados (USU) del TPV táctil, antes de marcar el elegido
            Case "TAC-BORCOL="

                LIni = Traduce_Campos(Parametros, False)
                For I As Integer = 1 To UBound(MBot)
                    If MBot(I) IsNot Nothing AndAlso Mid(MBot(I).Nombre, 1, 3) = LIni AndAlso MBot(I).BackColor = MiColor("503", "", "") Then
                        MBot(I).BackColor = MiColor(If(LIni = "ART", "512", "561"), "", "")
                        MBot(I).ForeColor = MiColor("501", "", "")
                    End If
                Next

            '   FUN-TPV-FR-PRE=0001   Precio del artículo para el cliente del ticket (frutas y verduras)
            Case "TPV-FR-PRE="

                LDs = Get_Art(LOk, Traduce_Campos(Parametros, False), "*", False)
                If LOk Then GoTo Salir_Funcion
                LFila = LDs.Tables(0).Rows(0)
                LDs = Get_Cli(LOk, Valor(TextoText("CLICAC")), "TARCLI,TTACLI", False)
                Dim LPrecio, LDto1, LDto2, LDto3, LOferta, LOfertado As Object
                Precios("E", LFila("CODART"), Valor(TextoText("CANTIDAD")), TextoText("CLICAC"), TextoText("FECCAC"), "", "ALB", 0, LFila("PROART"), LFila("FAMART"),
                        LFila("PV1ART"), LFila("PV2ART"), LFila("PV3ART"), LFila("PV4ART"), LFila("PV5ART"), LFila("PV6ART"), LFila("IVAART"), LFila("UNCART"), LFila("DT1ART"),
                        If(LOk, "", LDs.Tables(0).Rows(0)("TARCLI")), If(LOk, "", LDs.Tables(0).Rows(0)("TTACLI")), LPrecio, LDto1, LDto2, LDto3, LOferta, LOfertado,
                        "", LFila("IOFART"), LFila("FOFART"))
                Texto("PREDAC").Text = LPrecio

            '   FUN-TAC-LINDAC=      Añade al ticket del TPV la línea del artículo de CODDAC con la
            '   CANTIDAD, o con el peso de la báscula del TPV (BALPC) si se vende por kilos. La primera
            '   línea abre el ticket
            Case "TAC-LINDAC="

                ' La línea se comprueba como las de la lista (el código ha de ser un artículo), con
                ' la clave que va a tener.
                LLinea = Gi("DAC")
                Texto("DOCDAC").Text = TextoText("DOCCAC")
                Texto("TIPDAC").Text = TextoText("TIPCAC")
                Texto("CDCDAC").Text = Valor(TextoText("NUMCAC"))
                Texto("LINDAC").Text = Valor(GridDs(LLinea).Tables(0).Compute("MAX(LINDAC)", "")) + 1
                If Not Linea_ok(LLinea) Then
                    MsgBox(Msg2.Text)
                    GoTo Salir_Funcion
                End If

                Dim LPeso As Double = Valor(TextoText("CANTIDAD"))
                Dim LImporte As Double
                If TextoText("KOUDAC") = "K" And Par("BALPC") = "DIBAL" Then
                    LListado = DibalBalPC(19, 0, 0, "", LOk, LPeso, LImporte, LImporte, LImporte, 0, Nothing)
                    If LListado <> "0" Then
                        Msg2.Text = LListado
                        GoTo Salir_Funcion
                    End If
                End If

                If Valor(TextoText("NUMCAC")) = 0 Then
                    Texto("NUMCAC").Text = Contador_Acu(LOk, "", "G", 2)
                    LFila = New_row("CAC")
                    For Each LCampo_Num In Split("DOCCAC,TIPCAC,NUMCAC,CLICAC,FPACAC,AGECAC,ESTCAC,IVACAC,EMPCAC,CAJCAC", ",")
                        If TextoText(LCampo_Num) <> "" Then LFila(LCampo_Num) = TextoText(LCampo_Num)
                    Next
                    LFila("FECCAC") = Today
                    LFila("HORCAC") = Hora()
                    Graba("CAC", LFila, "A", Cnn)
                End If

                LFila = New_row("DAC")
                For Each LCampo_Num In Split("DOCDAC,TIPDAC,CODDAC,DESDAC,KOUDAC", ",")
                    LFila(LCampo_Num) = TextoText(LCampo_Num)
                Next
                LFila("CDCDAC") = Valor(TextoText("NUMCAC"))
                LFila("LINDAC") = Valor(TextoText("LINDAC"))
                LFila("PREDAC") = Valor(TextoText("PREDAC"))
                LFila(If(TextoText("KOUDAC") = "K", "PESDAC", "CANDAC")) = LPeso
                LFila("ALMDAC") = Valor(Par("WAL"))
                LFila("TOTDAC") = Total_Linea(LFila, "DAC")
                QuitarNulos(LFila)
                Graba("DAC", LFila, "A", Cnn)

                Texto("TOTCAC").Text = Actualiza_Totales_Doc("E", TextoText("DOCCAC"), TextoText("TIPCAC"), TextoText("NUMCAC"))("TOTCAC")
                Edita_Texto(Texto("TOTCAC"))
                Actualiza_Grid(LLinea, False, "", True)

            '   FUN-TAC-COBCAC=      Cobra en caja el ticket del TPV, como los tickets de las balanzas,
            '   y deja el TPV para el siguiente
            Case "TAC-COBCAC="

                If Valor(TextoText("NUMCAC")) = 0 Then GoTo Salir_Funcion
                LFila = Actualiza_Totales_Doc("E", TextoText("DOCCAC"), TextoText("TIPCAC"), Valor(TextoText("NUMCAC")))
                If LFila Is Nothing Then GoTo Salir_Funcion
                Nuevo_Cob_Pag("COB", LFila("DOCCAC"), LFila("TIPCAC"), LFila("NUMCAC"), "1", LFila("CLICAC"), LFila("FECCAC"), LFila("TOTCAC"), "C", LFila("AGECAC"),
                              Cadena(LFila("SRECAC")), "", LFila("FPACAC"), LFila("FECCAC"), "1", "", Caja:=LFila("CAJCAC"), Hora:=LFila("HORCAC"))
                Texto("NUMCAC").Text = ""
                Texto("TOTCAC").Text = ""
                Actualiza_Grid(Gi("DAC"), False, "", True)

            '   FUN-HAZ-COBROS=@ACUMULA / FUN-HAZ-PAGOS-=@ACUMULA   Carga para su confirmación los
            '   cobros (CO1) o los pagos (PA1) que cumplen la condición
            Case "HAZ-COBROS=", "HAZ-PAGOS-="

                LCampos = Get_Campos(Traduce_Campos(Parametros, False))
                ReDim Preserve LCampos(5)
                Carga_Co1_Pa1(If(Funcion = "HAZ-COBROS=", "E", "R"), Cadena(LCampos(1)), Cadena(LCampos(2)), Cadena(LCampos(3)), Cadena(LCampos(4)), Cadena(LCampos(5)))

            Case Else

                Funcion_Procesada = False

        End Select

Salir_Funcion:

        If LCampos IsNot Nothing Then LCampos = Nothing
        If LDs IsNot Nothing Then LDs = Nothing

        Procesa_Funcion_05 = LFuncion

    End Function

End Class
