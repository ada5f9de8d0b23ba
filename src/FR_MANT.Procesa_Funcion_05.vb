Partial Public Class FR_MANT
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Quinto grupo de instrucciones FUN- de los guiones: documentos, impresión, correo y cobros o
    ''' pagos. Igual que Procesa_Funcion_01.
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

        ' Todo Case que coincide cuenta como procesado; sólo Case Else lo pone a False.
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
                    ' El listado propio del registro, como lo imprime el botón de imprimir HER-IM1.
                    LListado = Fic & "_010.RPT"
                Else
                    LListado = Traduce_Campos(Cadena(LCampos(1)), False)
                    LCampos(1) = LCampos(2)
                End If

                ' REGACT es el registro de la pantalla. Cualquier otra condición (una FUN-CONSTRUYE- para un
                ' listado, por ejemplo) viene en la forma del listado y también se pasa a SQL.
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

            '   FUN-IMPRIMETXT=TEXTO|IMPRESORA|ANCHO|ALTO   Imprime el texto directamente por esa impresora
            '   (en papel de ese ancho y alto si se dan)
            Case "IMPRIMETXT="

                LCampos = Get_Campos(Traduce_Campos(Parametros, False))
                ReDim Preserve LCampos(4)
                Imprime_Texto_Directamente(Cadena(LCampos(1)), Cadena(LCampos(2)), Valor(LCampos(3)), Valor(LCampos(4)))

            '   FUN-PRINTPDF--=C:\FACTURA.PDF   Imprime el PDF con el Acrobat
            Case "PRINTPDF--="

                PrintPDF(Traduce_Campos(Parametros, False))

            '   FUN-CREA-WORD-=PRE|0|1||PRESUPUESTO.DOC|   Llena con el presupuesto, el cliente (CLI), el proveedor
            '   (PRO) o el artículo (ART) los campos de la plantilla de Word en un .DOC de su carpeta
            Case "CREA-WORD-="

                LCampos = Get_Campos(Traduce_Campos(Parametros, False))
                ReDim Preserve LCampos(6)
                Crea_Documento_Word(Cadena(LCampos(1)), Cadena(LCampos(2)), Cadena(LCampos(3)), Cadena(LCampos(4)), Cadena(LCampos(5)), Cadena(LCampos(6)))

            '   FUN-COPIAR-DOC=E|ALB|0|11111|E|FAC|0|22222   Copia el detalle de un documento en otro
            Case "COPIAR-DOC="

                LCampos = Get_Campos(Traduce_Campos(Parametros, False))
                ReDim Preserve LCampos(8)

                LIni = Set_Fic_Det(LCampos(2), LCampos(1))
                LFin = Set_Fic_Det(LCampos(6), LCampos(5))

                ' Las líneas copiadas van tras las que ya tiene el documento de destino. El
                ' número de cabecera es CDC… en los ficheros de clientes y CDP… en los de proveedores.
                If LCampos(5) = "R" Then LCampo_Num = "CDP" & LFin Else LCampo_Num = "CDC" & LFin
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

                ' La dirección de copia (EMACOPIA) también lo recibe. Lo envían la dirección de correo
                ' y el servidor SMTP de la empresa, como los demás correos del programa.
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
                        If LIni = "ART" Then MBot(I).BackColor = MiColor("512", "", "") Else MBot(I).BackColor = MiColor("561", "", "")
                        MBot(I).ForeColor = MiColor("501", "", "")
                    End If
                Next

            '   FUN-TPV-FR-PRE=0001   Precio del artículo para el cliente del ticket (frutas y verduras)
            Case "TPV-FR-PRE="

                LDs = Get_Art(LOk, Traduce_Campos(Parametros, False), "*", False)
                If LOk Then GoTo Salir_Funcion
                LFila = LDs.Tables(0).Rows(0)
                LDs = Get_Cli(LOk, Valor(TextoText("CLICAC")), "TARCLI,TTACLI", False)
                Dim LPrecio, LDto1, LDto2, LDto3, LOferta, LOfertado, LTarifa, LTipo_Tarifa As Object
                If LOk Then
                    LTarifa = "" : LTipo_Tarifa = ""
                Else
                    LTarifa = LDs.Tables(0).Rows(0)("TARCLI") : LTipo_Tarifa = LDs.Tables(0).Rows(0)("TTACLI")
                End If
                Precios("E", LFila("CODART"), Valor(TextoText("CANTIDAD")), TextoText("CLICAC"), TextoText("FECCAC"), "", "ALB", 0, LFila("PROART"), LFila("FAMART"),
                        LFila("PV1ART"), LFila("PV2ART"), LFila("PV3ART"), LFila("PV4ART"), LFila("PV5ART"), LFila("PV6ART"), LFila("IVAART"), LFila("UNCART"), LFila("DT1ART"),
                        LTarifa, LTipo_Tarifa, LPrecio, LDto1, LDto2, LDto3, LOferta, LOfertado,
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
                    ' El ticket va a la dirección propia del cliente (DIXCLI), como los tickets de las balanzas.
                    LDs = Get_Cli(LOk, Valor(TextoText("CLICAC")), "DIXCLI", False)
                    If Not LOk Then LFila("DIECAC") = LDs.Tables(0).Rows(0)("DIXCLI")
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
                If TextoText("KOUDAC") = "K" Then LFila("PESDAC") = LPeso Else LFila("CANDAC") = LPeso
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
                If Funcion = "HAZ-COBROS=" Then LIni = "E" Else LIni = "R"
                Carga_Co1_Pa1(LIni, Cadena(LCampos(1)), Cadena(LCampos(2)), Cadena(LCampos(3)), Cadena(LCampos(4)), Cadena(LCampos(5)))

            '   FUN-ACTUCO1PA1=E|01   Confirma los cobros del usuario que están en CO1: pasan a COB como
            '   operación 01 sobre sus recibos
            Case "ACTUCO1PA1="

                LCampos = Get_Campos(Traduce_Campos(Parametros, False))
                ReDim Preserve LCampos(2)
                Actualiza_Co1_Pa1(Cadena(LCampos(1)), "N", Cadena(LCampos(2)), False, "", "", "", "", LOk, 0, 0, "N", False, 0)

            '   FUN-UNIONRECIB=S|TIPCAS|ASICAS|ANT|0|1|1|FAC|0|5|1|E|IMPORTE|FECHA   Une el importe
            '   pendiente del recibo inicial al final (S: automático); el asiento, si lo hay, en TIPCAS|ASICAS
            Case "UNIONRECIB="

                LCampos = Get_Campos(Traduce_Campos(Parametros, False))
                ReDim Preserve LCampos(14)
                Union_Recibos(LCampos(1) = "S", LCampos(2), LCampos(3), Cadena(LCampos(4)), Cadena(LCampos(5)), Cadena(LCampos(6)), Cadena(LCampos(7)),
                              Cadena(LCampos(8)), Cadena(LCampos(9)), Cadena(LCampos(10)), Cadena(LCampos(11)), Cadena(LCampos(12)), Valor(LCampos(13)), Cadena(LCampos(14)))

            '   FUN-COMPENSANT=FAC|0|5|1|FECHA|HASTAFECHA   Compensa con la factura de proveedor los
            '   anticipos pagados al proveedor hasta esa fecha
            Case "COMPENSANT="

                LCampos = Get_Campos(Traduce_Campos(Parametros, False))
                ReDim Preserve LCampos(6)
                Compensa_Anticipos_Pro(Cadena(LCampos(1)), Cadena(LCampos(2)), Cadena(LCampos(3)), Cadena(LCampos(4)), Cadena(LCampos(5)), Cadena(LCampos(6)))

            '   FUN-NEWCAR-TPV=FAC|0|5|CLIENTE|FECHA|FPA|VENCIMIENTO|IMPORTE|COMISION|SUREF   Crea el
            '   recibo de una factura del TPV (procedimiento PA_NEW_CAR_TPV)
            Case "NEWCAR-TPV="

                LCampos = Get_Campos(Traduce_Campos(Parametros, False))
                ReDim Preserve LCampos(10)
                Datos.PA_New_Car_Tpv(Cadena(LCampos(1)), Cadena(LCampos(2)), Cadena(LCampos(3)), Cadena(LCampos(4)), Cadena(LCampos(5)),
                                     Cadena(LCampos(6)), Cadena(LCampos(7)), Cadena(LCampos(8)), Cadena(LCampos(9)), Cadena(LCampos(10)))

            '   FUN-CAMBALBC01=FECHA|ALB|0|NUMERO   Pasa de tipo 0 a 1 (o de 1 a 0 las terminadas en 10)
            '   los albaranes o pedidos de clientes (C) o proveedores (P) pendientes que cumplen los datos.
            '   FUN-CAMBLALB01=ALB|0|NUMERO|LINEA   Pasa una línea de albarán, factura o pedido de
            '   cliente a su documento de tipo 1
            Case "CAMBALBC10=", "CAMBALBC01=", "CAMBPEDC10=", "CAMBPEDC01=", "CAMBALBP10=", "CAMBALBP01=", "CAMBPEDP10=", "CAMBPEDP01=",
                 "CAMBLFAC01=", "CAMBLALB01=", "CAMBLPED01="

                LCampos = Get_Campos(Traduce_Campos(Parametros, False))
                ReDim Preserve LCampos(4)
                Select Case Funcion
                    Case "CAMBALBC10=" : Cambia_Tipo_Albaran_Cliente_10(Cadena(LCampos(1)), Cadena(LCampos(2)), Cadena(LCampos(3)), Cadena(LCampos(4)))
                    Case "CAMBALBC01=" : Cambia_Tipo_Albaran_Cliente_01(Cadena(LCampos(1)), Cadena(LCampos(2)), Cadena(LCampos(3)), Cadena(LCampos(4)))
                    Case "CAMBPEDC10=" : Cambia_Tipo_Pedido_Cliente_10(Cadena(LCampos(1)), Cadena(LCampos(2)), Cadena(LCampos(3)), Cadena(LCampos(4)))
                    Case "CAMBPEDC01=" : Cambia_Tipo_Pedido_Cliente_01(Cadena(LCampos(1)), Cadena(LCampos(2)), Cadena(LCampos(3)), Cadena(LCampos(4)))
                    Case "CAMBALBP10=" : Cambia_Tipo_Albaran_Proveedor_10(Cadena(LCampos(1)), Cadena(LCampos(2)), Cadena(LCampos(3)), Cadena(LCampos(4)))
                    Case "CAMBALBP01=" : Cambia_Tipo_Albaran_Proveedor_01(Cadena(LCampos(1)), Cadena(LCampos(2)), Cadena(LCampos(3)), Cadena(LCampos(4)))
                    Case "CAMBPEDP10=" : Cambia_Tipo_Pedido_Proveedor_10(Cadena(LCampos(1)), Cadena(LCampos(2)), Cadena(LCampos(3)), Cadena(LCampos(4)))
                    Case "CAMBPEDP01=" : Cambia_Tipo_Pedido_Proveedor_01(Cadena(LCampos(1)), Cadena(LCampos(2)), Cadena(LCampos(3)), Cadena(LCampos(4)))
                    Case "CAMBLFAC01=" : Cambia_Tipo_Linea_Factura_Cliente_01(Cadena(LCampos(1)), Cadena(LCampos(2)), Cadena(LCampos(3)), Cadena(LCampos(4)))
                    Case "CAMBLALB01=" : Cambia_Tipo_Linea_Albaran_Cliente_01(Cadena(LCampos(1)), Cadena(LCampos(2)), Cadena(LCampos(3)), Cadena(LCampos(4)))
                    Case "CAMBLPED01=" : Cambia_Tipo_Linea_Pedido_Cliente_01(Cadena(LCampos(1)), Cadena(LCampos(2)), Cadena(LCampos(3)), Cadena(LCampos(4)))
                End Select

            '   FUN-PROCESAENT=NUMCEN|ENVCPC   Reparte la entrega a cliente entre sus pedidos pendientes
            '   (sin número, la de la pantalla); lo que sobra va a un albarán
            Case "PROCESAENT="

                LCampos = Get_Campos(Traduce_Campos(Parametros, False))
                ReDim Preserve LCampos(2)
                Procesa_Entrega(Cadena(LCampos(1)), Cadena(LCampos(2)))

            '   FUN-PROCESAREC=      Reparte la recepción de la pantalla entre los pedidos pendientes
            '   del proveedor; lo que sobra va a un albarán de proveedor
            Case "PROCESAREC="

                Procesa_Recepcion()

            '   FUN-GENALBDMED=FECINI|FECFIN|CLIINI|CLIFIN|CCOINI|CCOFIN   Albaranes de las mediciones
            '   FUN-GENALBCERT=NUMCMED|TEXTO|FECHA   Albarán de la medición (certificación) de un contrato
            '   FUN-GENALB-DHO=FECINI|FECFIN|CLIINI|CLIFIN|CCOINI|CCOFIN|FASINI|FASFIN|DIEINI|DIEFIN|PERINI|PERFIN
            '   Albaranes de las horas (DHO)
            '   FUN-GENALB-DFP=FECINI|FECFIN|CLIINI|CLIFIN|CCOINI|CCOFIN|FASINI|FASFIN   Albaranes de las
            '   facturas de proveedor de los centros de coste
            '   FUN-GENALBPART=FECINI|FECFIN|CLIINI|CLIFIN   Albaranes de los partes de trabajo
            '   FUN-GENCFAFANI=CROTAL   Factura de compra del animal
            '   FUN-GENCFAPART=FECINI|FECFIN   Facturas de compra de los partes de trabajo
            '   FUN-GENCFPVELL=FECINI|FECFIN|FECFRA|CLIINI|CLIFIN|MAQINI|MAQFIN   Facturas de proveedor
            '   de las comisiones de las máquinas
            Case "GENALBDMED=", "GENALBCERT=", "GENALB-DHO=", "GENALB-DFP=", "GENALBPART=", "GENCFAFANI=", "GENCFAPART=", "GENCFPVELL="

                LCampos = Get_Campos(Traduce_Campos(Parametros, False))
                ReDim Preserve LCampos(12)
                For LLinea = 1 To 12
                    LCampos(LLinea) = Cadena(LCampos(LLinea))
                Next
                Select Case Funcion
                    Case "GENALBDMED=" : Genera_Albaran_Desde_Dmed(LCampos(1), LCampos(2), LCampos(3), LCampos(4), LCampos(5), LCampos(6))
                    Case "GENALBCERT=" : Genera_Albaran_Desde_Dmed_Certificacion(LCampos(1), LCampos(2), LCampos(3))
                    Case "GENALB-DHO=" : Genera_Albaran_Desde_Dho(LCampos(1), LCampos(2), LCampos(3), LCampos(4), LCampos(5), LCampos(6), LCampos(7), LCampos(8), LCampos(9), LCampos(10), LCampos(11), LCampos(12))
                    Case "GENALB-DFP=" : Genera_Albaran_Desde_Dfp(LCampos(1), LCampos(2), LCampos(3), LCampos(4), LCampos(5), LCampos(6), LCampos(7), LCampos(8))
                    Case "GENALBPART=" : Genera_Albaran_Desde_Parte_Trabajo(LCampos(1), LCampos(2), LCampos(3), LCampos(4))
                    Case "GENCFAFANI=" : Genera_Cfa_Fani(LCampos(1))
                    Case "GENCFAPART=" : Genera_Cfa_Desde_Parte_Trabajo(LCampos(1), LCampos(2))
                    Case "GENCFPVELL=" : Genera_Cfp_Velleza(LCampos(1), LCampos(2), LCampos(3), LCampos(4), LCampos(5), LCampos(6), LCampos(7))
                End Select

            '   FUN-GRABAR-CA1=      Graba como asientos los apuntes rápidos (CA1) del usuario
            '   FUN-COPIARASIE=TIPFIN|ASIFIN|FECHA|DIARIO|TIPINI|ASIINI|EMPRESA   Copia las líneas de un
            '   asiento en el de la pantalla
            '   FUN-DOCESCANEA=      Carga en el texto DOCUMENTO el documento escaneado (.TXT) que se elija
            Case "GRABAR-CA1="

                Grabar_CA1()

            Case "COPIARASIE="

                LCampos = Get_Campos(Traduce_Campos(Parametros, False))
                ReDim Preserve LCampos(7)
                Copiar_Asiento(Cadena(LCampos(1)), Cadena(LCampos(2)), Cadena(LCampos(3)), Cadena(LCampos(4)), Cadena(LCampos(5)), Cadena(LCampos(6)), Cadena(LCampos(7)))

            Case "DOCESCANEA="

                Carga_Documento_Escaneado()

            '   FUN-MUESTRAMES=AÑO|CODIGO|ART|SUFIJO   Muestra las cifras de cada mes del año del
            '   artículo (ART), cliente (CLI) o proveedor (PRO)
            '   FUN-TARIFACLIS=CLIINI|CLIFIN|ARTINI|ARTFIN|DATOS|FECHA|VIGENCIA|EXCEL|FAMINI|FAMFIN|TARART|
            '   SUBINI|SUBFIN|ABREEXCEL|FICHERO|FORMATO|PDF   Tarifa de precios de los clientes. Devuelve el
            '   fichero de Excel
            '   FUN-GARANTICDC=CLIENTE|S   Muestra las garantías en vigor del cliente (S: avisa si no hay)
            Case "MUESTRAMES="

                LCampos = Get_Campos(Traduce_Campos(Parametros, False))
                ReDim Preserve LCampos(4)
                Muestra_Meses(Cadena(LCampos(1)), Cadena(LCampos(2)), Cadena(LCampos(3)), Cadena(LCampos(4)))

            Case "TARIFACLIS="

                LCampos = Get_Campos(Traduce_Campos(Parametros, False))
                ReDim Preserve LCampos(17)
                For LLinea = 1 To 17
                    LCampos(LLinea) = Cadena(LCampos(LLinea))
                Next
                Listado_Tarifa_Clientes(LCampos(1), LCampos(2), LCampos(3), LCampos(4), LCampos(5), LCampos(6), LCampos(7), LCampos(8), LCampos(9), LCampos(10),
                                        LCampos(11), LCampos(12), LCampos(13), LCampos(14), LCampos(15), LCampos(16), LCampos(17))
                LFuncion = LCampos(15)

            Case "GARANTICDC="

                LCampos = Get_Campos(Traduce_Campos(Parametros, False))
                ReDim Preserve LCampos(2)
                Garantias_Cdc(Cadena(LCampos(1)), LCampos(2) = "S")

            '   FUN-VFQRCFC---=FAC|0|1|FECHA|TOTAL   Guarda en la factura (VFQRCFC) el QR Verifactu para imprimirlo
            Case "VFQRCFC---="

                LCampos = Get_Campos(Traduce_Campos(Parametros, False))
                ReDim Preserve LCampos(5)
                Datos.Guarda_VFQRCFC(Cadena(LCampos(1)), Cadena(LCampos(2)), Cadena(LCampos(3)), Cadena(LCampos(4)), Cadena(LCampos(5)))

            '   FUN-GENORD-ESC=0004|0|0   Genera una orden de fabricación del artículo (con el escandallo
            '   del cliente y tipo); pide la cantidad a fabricar
            Case "GENORD-ESC="

                LCampos = Get_Campos(Traduce_Campos(Parametros, False))
                ReDim Preserve LCampos(3)
                Genera_Ordenes_Segun_Escandallo(Cadena(LCampos(1)), Valor(LCampos(2)), Cadena(LCampos(3)))

            '   FUN-GENORD-CPC=FECINI|FECFIN|CLIINI|CLIFIN|DIEINI|DIEFIN|ARTINI|ARTFIN|PRICLI|FAMINI|FAMFIN|
            '   FEEINI|FEEFIN|AGEINI|AGEFIN|TIPCLIINI|TIPCLIFIN|NUMINI|NUMFIN   Genera las órdenes de
            '   fabricación de los artículos de los pedidos de clientes pendientes
            Case "GENORD-CPC="

                LCampos = Get_Campos(Traduce_Campos(Parametros, False))
                ReDim Preserve LCampos(19)
                Genera_Ordenes_Segun_Cpc(Cadena(LCampos(1)), Cadena(LCampos(2)), Cadena(LCampos(3)), Cadena(LCampos(4)), Cadena(LCampos(5)), Cadena(LCampos(6)), Cadena(LCampos(7)), Cadena(LCampos(8)), Cadena(LCampos(9)), Cadena(LCampos(10)), Cadena(LCampos(11)), Cadena(LCampos(12)), Cadena(LCampos(13)), Cadena(LCampos(14)), Cadena(LCampos(15)), Cadena(LCampos(16)), Cadena(LCampos(17)), Cadena(LCampos(18)), Cadena(LCampos(19)))

            '   FUN-NECESIDFAB=ARTINI|ARTFIN|FAMINI|FAMFIN|MATINI|MATFIN   Calcula las necesidades de
            '   fabricación del usuario (NECFAB): lo que está bajo mínimos y tiene escandallo
            Case "NECESIDFAB="

                LCampos = Get_Campos(Traduce_Campos(Parametros, False))
                ReDim Preserve LCampos(6)
                Comprueba_Fabricacion_Necesidad(Cadena(LCampos(1)), Cadena(LCampos(2)), Cadena(LCampos(3)), Cadena(LCampos(4)), Cadena(LCampos(5)), Cadena(LCampos(6)))

            '   FUN-GENORD-NEC=   Genera las órdenes de fabricación de las necesidades del usuario (NECFAB)
            Case "GENORD-NEC="

                Genera_Ordenes_Segun_NecFab()

            '   FUN-FAB-EXISTE=FECINI|FECFIN|CLIINI|CLIFIN|DIEINI|DIEFIN|ARTINI|ARTFIN|PRICLI|FAMINI|FAMFIN|
            '   FEEINI|FEEFIN|AGEINI|AGEFIN|TIPCLIINI|TIPCLIFIN|N|NUMINI|NUMFIN   Elige las líneas de pedido
            '   que se pueden fabricar con las existencias (WCFADPC, WCFAMAT); con N, todas
            Case "FAB-EXISTE="

                LCampos = Get_Campos(Traduce_Campos(Parametros, False))
                ReDim Preserve LCampos(20)
                Comprueba_Fabricacion_Cpc_Existencias(New DataSet, New DataSet, Cadena(LCampos(1)), Cadena(LCampos(2)), Cadena(LCampos(3)), Cadena(LCampos(4)), Cadena(LCampos(5)), Cadena(LCampos(6)), Cadena(LCampos(7)), Cadena(LCampos(8)), Cadena(LCampos(9)), Cadena(LCampos(10)), Cadena(LCampos(11)), Cadena(LCampos(12)), Cadena(LCampos(13)), Cadena(LCampos(14)), Cadena(LCampos(15)), Cadena(LCampos(16)), Cadena(LCampos(17)), Cadena(LCampos(18)), Cadena(LCampos(19)), Cadena(LCampos(20)))

            '   FUN-FAB-MATERI=   Recalcula los materiales (WCFAMAT) de las líneas de pedido elegidas
            Case "FAB-MATERI="

                Comprueba_WCFADPC_WCFAMAT()

            '   FUN-GENORD-WCF=   Genera las órdenes de fabricación de las líneas de pedido elegidas (WCFADPC)
            Case "GENORD-WCF="

                Genera_Ordenes_Segun_WCfaDpc()

            '   FUN-CARGA-WDF4=ARTINI|ARTFIN|PASO|OBSERVACIONES|USUARIO   Carga los pasos en curso de las
            '   órdenes para cambiarlos (WDF4)
            Case "CARGA-WDF4="

                LCampos = Get_Campos(Traduce_Campos(Parametros, False))
                ReDim Preserve LCampos(5)
                Carga_Wdf4(Cadena(LCampos(1)), Cadena(LCampos(2)), Cadena(LCampos(3)), Cadena(LCampos(4)), Cadena(LCampos(5)))

            '   FUN-GRABA-WDF4=!USUARIO   Cierra los pasos elegidos y empieza los siguientes (XXX: orden terminada)
            Case "GRABA-WDF4="

                Graba_Wdf4(Traduce_Campos(Parametros, False))

            '   FUN-DESPIECE--=FAB|0|@NUMCFA|1|TIPO   Calcula lo obtenido (DF1) del despiece de lo consumido (DF2)
            Case "DESPIECE--="

                LCampos = Get_Campos(Traduce_Campos(Parametros, False))
                ReDim Preserve LCampos(5)
                DF2_DF1_Carga_Despiece(Cadena(LCampos(1)), Cadena(LCampos(2)), Cadena(LCampos(3)), Cadena(LCampos(4)), Cadena(LCampos(5)), IdPantalla)

            '   FUN-RECALC-DF2=01/01/2024|31/01/2024   Rehace con los escandallos los consumos de las órdenes de esas fechas
            Case "RECALC-DF2="

                LCampos = Get_Campos(Traduce_Campos(Parametros, False))
                ReDim Preserve LCampos(2)
                Recalcula_Df2(Cadena(LCampos(1)), Cadena(LCampos(2)))

            '   FUN-ENLACE-C-A=CPC|PED|0|CAC|ALB|0|desde|hasta|cliente, dirección, fecha, forma de pago,
            '   agente y serie desde|hasta, estados de la forma de pago|E|tipo (U unificado)|forma|clave de
            '   facturación|imprimir (S)|ruptura|fecha|línea|cantidad|número destino|M manual o A|descuentos
            '   Pasa los documentos elegidos al siguiente (presupuesto, pedido, albarán, factura).
            '   Devuelve los números creados
            Case "ENLACE-C-A="

                LCampos = Get_Campos(Traduce_Campos(Parametros, False))
                ReDim Preserve LCampos(33)
                If Glo_Tallas Then
                    Enlace_Doc_Sel_Tyc(LCampos(1), LCampos(2), LCampos(3), LCampos(4), LCampos(5), LCampos(6), LCampos(7), LCampos(8), LCampos(9), LCampos(10), LCampos(11), LCampos(12), LCampos(13), LCampos(14),
                                       LCampos(15), LCampos(16), LCampos(17), LCampos(18), LCampos(19), LCampos(20), LCampos(21), LCampos(23), LCampos(24), LCampos(32), LDs, LCond_Sql, "", LCampos(25))
                    Enlace_Doc_Tyc(LCampos(1), LCampos(2), LCampos(3), LCampos(4), LCampos(5), LCampos(6), LCampos(22), LCampos(23), LCampos(24), LCampos(25), LCampos(26), LCampos(27), LCampos(33), LCampos(28),
                                   LDs, LCampos(29), LCampos(30), LCampos(31))
                Else
                    Enlace_Doc_Sel(LCampos(1), LCampos(2), LCampos(3), LCampos(4), LCampos(5), LCampos(6), LCampos(7), LCampos(8), LCampos(9), LCampos(10), LCampos(11), LCampos(12), LCampos(13), LCampos(14),
                                   LCampos(15), LCampos(16), LCampos(17), LCampos(18), "", "", LCampos(19), LCampos(20), LCampos(21), LCampos(23), LCampos(24), LCampos(32), LDs, LCond_Sql, "", "", "", "", "",
                                   LCampos(25), True, "", "", "", "", "", "", "")
                    If Mid(LCampos(1), 3, 1) = "C" Then LIni = "E" Else LIni = "R"
                    LFuncion = Enlace_Doc(LCampos(1), LCampos(4), LCampos(5), LCampos(6), LIni, LCampos(23), LCampos(28), LDs, LCampos(29), LCampos(30), LCampos(31))
                    ' Con imprimir "S" salen los documentos creados, como los del enlace de tallas.
                    If LFuncion <> "" And LCampos(26) = "S" Then
                        Imprime_doc_Enlace(LCampos(4), Valor(Split(LFuncion, ",")(0)), Valor(Split(LFuncion, ",").Last), LCampos(6), "1", True, 0, 0, "", "")
                    End If
                End If

            '   FUN-GENALB-TYC=cliente desde|hasta|dirección desde|hasta|entrega desde|hasta|modelo
            '   desde|hasta|series|agentes|ruptura|M o P   Albaranes de tallas y colores de lo que hay
            '   por servir de los pedidos
            Case "GENALB-TYC="

                LCampos = Get_Campos(Traduce_Campos(Parametros, False))
                ReDim Preserve LCampos(12)
                Genera_Albaranes_Tyc(LCampos(1), LCampos(2), LCampos(3), LCampos(4), LCampos(5), LCampos(6), LCampos(7), LCampos(8), LCampos(9), LCampos(10), LCampos(11), LCampos(12))

            '   FUN-TOTALESDO1=E|ALB|0|11111   Recalcula los totales de un documento (E clientes, R
            '   proveedores) desde sus líneas y devuelve su total
            Case "TOTALESDO1="

                LCampos = Get_Campos(Traduce_Campos(Parametros, False))
                ReDim Preserve LCampos(4)
                LFila = Version7.Actualiza_Totales_Doc(LCampos(1), LCampos(2), LCampos(3), LCampos(4), -1, No_Hagas_Activated, True)
                If LFila IsNot Nothing Then LFuncion = Cadena(LFila("TOT" & Set_Fic_Cab(LCampos(2), LCampos(1))))

            '   FUN-IMPRIMEEAN=ETIQUETA.TXT   Imprime con esa plantilla las etiquetas que el usuario
            '   tiene preparadas en ETX, cada una con los datos de su artículo
            Case "IMPRIMEEAN="

                ' Etiquetadora lee también el idioma, el formato (TXT1) y el cliente de cada etiqueta.
                Ds_Comun = Sel_Valores("", "SELECT ETX.*, ART.*, '' AS IDIOMA, '' AS TXT1, 0 AS CLIETI FROM ETX INNER JOIN ART ON ARTETX = CODART WHERE USUETX = @P1 ORDER BY CODETX", Glo_Usu)
                If Ds_Comun.Tables.Count > 0 Then Etiquetadora(Glo_Path & Traduce_Campos(Parametros, False), "", "", "")

            '   FUN-ETIQUET-TC=ETCAR1MODE|ETIQUETA.TXT|cliente|dirección   Imprime las etiquetas de tallas y
            '   colores preparadas en ETXTC, una por talla con cantidad, con la plantilla de ETIQUETAS que
            '   nombra ese campo del modelo (o la fija) y el precio del cliente
            Case "ETIQUET-TC="

                LCampos = Get_Campos(Traduce_Campos(Parametros, False))
                ReDim Preserve LCampos(4)
                Etiquetadora_EtxTC(Cadena(LCampos(1)), Cadena(LCampos(2)), Cadena(LCampos(3)), Cadena(LCampos(4)))

            '   FUN-CODE13PRIN=@EANART|1|2|300|100   Dibuja el código EAN-13 en la imagen 1 de la
            '   pantalla (ancho de barra, ancho y alto); FUN-CODE128PRI= en código 128
            Case "CODE13PRIN=", "CODE128PRI="

                LCampos = Get_Campos(Parametros)
                ReDim Preserve LCampos(5)
                LCampos(1) = Procesa_Funcion(Cadena(LCampos(1)))
                If Funcion = "CODE13PRIN=" Then
                    Code13_Print(Cadena(LCampos(1)), MIma(Valor(LCampos(2))), Valor(LCampos(3)), Valor(LCampos(4)), Valor(LCampos(5)))
                Else
                    Code128_Print(Cadena(LCampos(1)), MIma(Valor(LCampos(2))), Valor(LCampos(3)), Valor(LCampos(4)), Valor(LCampos(5)))
                End If

            '   FUN-FICHAR-CLU=      Ficha la entrada o la salida del usuario (en el registro CTR,
            '   FICHAJE: ENTRADA o SALIDA, alternas en el día). Una vez por pantalla: el texto FICHADO
            '   guarda el fichaje hecho. Devuelve ENTRADA o SALIDA
            Case "FICHAR-CLU="

                If Existe_Texto("FICHADO") AndAlso TextoText("FICHADO") <> "" Then GoTo Salir_Funcion
                LDs = Sel_Valores("", "SELECT COUNT(*) FROM CTR WHERE USUCTR = @P1 AND TXTCTR LIKE @P2 AND HORCTR LIKE @P3",
                                  Mid(Glo_Usu, 1, 8), "FICHAJE%", Format(Now, "dd/MM/yyyy") & "%")
                If Valor(LDs.Tables(0).Rows(0)(0)) Mod 2 = 0 Then LFuncion = "ENTRADA" Else LFuncion = "SALIDA"
                Controla_Braletro(LFuncion, "FICHAJE")
                If Existe_Texto("FICHADO") Then Texto("FICHADO").Text = LFuncion & " " & Format(Now, "HH:mm")

            '   FUN-FICHAR-VER=      Devuelve los fichajes de hoy del usuario (ENTRADA 08:00  SALIDA
            '   14:00...) y los muestra en el texto FICHAJES
            Case "FICHAR-VER="

                LDs = Sel_Valores("", "SELECT HORCTR, TXTCTR FROM CTR WHERE USUCTR = @P1 AND TXTCTR LIKE @P2 AND HORCTR LIKE @P3 ORDER BY CODCTR",
                                  Mid(Glo_Usu, 1, 8), "FICHAJE%", Format(Now, "dd/MM/yyyy") & "%")
                For Each LFila In LDs.Tables(0).Rows
                    LFuncion = Trim(LFuncion & "  " & Trim(Mid(LFila("TXTCTR"), 10)) & " " & Mid(LFila("HORCTR"), 12, 5))
                Next
                If Existe_Texto("FICHAJES") Then Texto("FICHAJES").Text = LFuncion

            '   FUN-TARMARCHAS=      Tareas de las marchas (0MARCHA y 0MARCHA2): da puesto a las
            '   llegadas de la clasificación (M_CLA), por su hora de llegada
            Case "TARMARCHAS="

                For Each LListado In {Par("0MARCHA"), Par("0MARCHA2")}
                    If Nada(LListado, False) Then Continue For
                    LDs = Sel_Valores("", "SELECT DORM_CLA FROM M_CLA WHERE MARM_CLA = @P1 AND POSM_CLA = 0 AND LLEM_CLA IS NOT NULL ORDER BY LLEM_CLA, DORM_CLA", LListado)
                    LLinea = Valor(Sel_Valores("", "SELECT MAX(POSM_CLA) FROM M_CLA WHERE MARM_CLA = @P1", LListado).Tables(0).Rows(0)(0))
                    For Each LFila In LDs.Tables(0).Rows
                        LLinea = LLinea + 1
                        Sql_Valores("", "UPDATE M_CLA SET POSM_CLA = @P1 WHERE MARM_CLA = @P2 AND DORM_CLA = @P3", LLinea, LListado, LFila("DORM_CLA"))
                    Next
                Next

            '   FUN-TOPAZFORM-=      Toma la firma en la tableta de firmas; queda en FIRMA.JPG, en la
            '   carpeta del programa
            Case "TOPAZFORM-="

                Using LFirma As New TopazForm
                    LFirma.ShowDialog()
                End Using

            '   FUN-FIRMAR-BOR=LINEA1|LINEA2|LINEA3   Pone en blanco el recuadro de firma de la
            '   pantalla, con esas líneas de texto arriba
            Case "FIRMAR-BOR="

                LCampos = Get_Campos(Traduce_Campos(Parametros, False))
                ReDim Preserve LCampos(3)
                Firma_Linea1 = Cadena(LCampos(1)) : Firma_Linea2 = Cadena(LCampos(2)) : Firma_Linea3 = Cadena(LCampos(3))
                If Not Controls.Contains(FirmaPicture) Then Controls.Add(FirmaPicture)
                FirmaPicture.BringToFront()
                Firmar_Borrar()

            '   FUN-FIRMAR-GUA=      Guarda la firma del recuadro en FIRMA.jpg, en la carpeta del programa
            Case "FIRMAR-GUA="

                Firmar_Guardar()

            '   FUN-FIRMAR----=      Firma con el certificado del parámetro SIICER el PDF que se elige
            '   (de la carpeta FIRMAR); queda al lado como "_firmado"
            Case "FIRMAR----="

                Firmar()

            '   FUN-WHATSAPP1-=NUMERO|MENSAJE   Envía un WhatsApp a ese teléfono (formato internacional)
            Case "WHATSAPP1-="

                LCampos = Get_Campos(Traduce_Campos(Parametros, False))
                ReDim Preserve LCampos(2)
                Whatsapp1(Cadena(LCampos(1)), Cadena(LCampos(2)))

            '   FUN-ARTCENTROF=C:\FICHERO.TXT   Importa el catálogo de artículos del mayorista farmacéutico
            Case "ARTCENTROF="

                Articulos_Centro_Farmaceutico(Procesa_Funcion(Parametros))

            '   FUN-PEDIDOFARM=PED|0|NUMERO   Envía al mayorista farmacéutico el pedido de proveedor
            '   (cerrado) y apunta sus faltas. Devuelve la respuesta del mayorista
            Case "PEDIDOFARM="

                LCampos = Get_Campos(Traduce_Campos(Parametros, False))
                ReDim Preserve LCampos(3)
                Pedido_Farmaceutico(Cadena(LCampos(1)), Cadena(LCampos(2)), Cadena(LCampos(3)), LFuncion)

            '   FUN-TELEFONO-L=NUMERO   Llama a ese teléfono por la centralita
            '   FUN-TELEFONO-M=NUMERO|MENSAJE   Envía un SMS a ese teléfono
            Case "TELEFONO-L=", "TELEFONO-M="

                LCampos = Get_Campos(Traduce_Campos(Parametros, False))
                ReDim Preserve LCampos(2)
                If Funcion = "TELEFONO-L=" Then Telefono_llamada(Cadena(LCampos(1))) Else Telefono_Mensaje(Cadena(LCampos(1)), Cadena(LCampos(2)))

            '   FUN-FOTOSTECNI=      Guarda en la carpeta de cada pedido las fotos que llegan por
            '   correo (cuenta de los parámetros FOTOSSERV, FOTOSCTA, FOTOSCLA)
            Case "FOTOSTECNI="

                FotosTecnicos_Dorvarix()

            '   FUN-GENERALIED=      Crea los pedidos de los correos de encargos de la bandeja de
            '   entrada y añade los diálogos a sus observaciones
            Case "GENERALIED="

                GENERALI_Encargos_Dialogos()

            Case Else

                Funcion_Procesada = False

        End Select

Salir_Funcion:

        If LCampos IsNot Nothing Then LCampos = Nothing
        If LDs IsNot Nothing Then LDs = Nothing

        Procesa_Funcion_05 = LFuncion

    End Function

End Class
