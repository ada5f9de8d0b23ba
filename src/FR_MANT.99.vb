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

            '   FUN-HAZ-COBROS=@ACUMULA / FUN-HAZ-PAGOS-=@ACUMULA   Carga para su confirmación los
            '   cobros (CO1) o los pagos (PA1) que cumplen la condición
            Case "HAZ-COBROS=", "HAZ-PAGOS-="

                LCampos = Get_Campos(Traduce_Campos(Parametros, False))
                ReDim Preserve LCampos(5)
                Carga_Co1_Pa1(If(Funcion = "HAZ-COBROS=", "E", "R"), Cadena(LCampos(1)), Cadena(LCampos(2)), Cadena(LCampos(3)), Cadena(LCampos(4)), Cadena(LCampos(5)))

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
                    LFuncion = Enlace_Doc(LCampos(1), LCampos(4), LCampos(5), LCampos(6), LCampos(22), LCampos(23), LCampos(28), LDs, LCampos(29), LCampos(30), LCampos(31))
                    ' Con imprimir "S" salen los documentos creados, como los del enlace de tallas.
                    If LFuncion <> "" And LCampos(26) = "S" Then
                        Imprime_doc_Enlace(LCampos(4), Valor(Split(LFuncion, ",")(0)), Valor(Split(LFuncion, ",").Last), LCampos(6), "1", True, 0, 0, "", "")
                    End If
                End If

            '   FUN-TOTALESDO1=E|ALB|0|11111   Recalcula los totales de un documento (E clientes, R
            '   proveedores) desde sus líneas y devuelve su total
            Case "TOTALESDO1="

                LCampos = Get_Campos(Traduce_Campos(Parametros, False))
                ReDim Preserve LCampos(4)
                LFila = Version7.Actualiza_Totales_Doc(LCampos(1), LCampos(2), LCampos(3), LCampos(4), -1, No_Hagas_Activated, True)
                If LFila IsNot Nothing Then LFuncion = Cadena(LFila("TOT" & Set_Fic_Cab(LCampos(2), LCampos(1))))

            Case Else

                Funcion_Procesada = False

        End Select

Salir_Funcion:

        If LCampos IsNot Nothing Then LCampos = Nothing
        If LDs IsNot Nothing Then LDs = Nothing

        Procesa_Funcion_05 = LFuncion

    End Function

End Class
