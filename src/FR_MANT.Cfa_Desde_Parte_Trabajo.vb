' Builds one fabrication document from finished work-report lines in a date range: a CFA header,
' one DF1 line per produced article and DF2 sub-lines loaded from each article's breakdown. It
' stops without writing if the range's reference already exists in CFA, if any report line is
' unfinished, or if nothing qualifies. The order of steps matters. The header is saved before its
' lines, and the breakdown is loaded before the DF2 quantity and price updates, because those
' updates only change existing rows. The header is then re-saved with state "X" and the period
' handed to Actualiza_Cfa_Segun_Dpar_Periodo.
Partial Public Class FR_MANT
    Inherits Form

    ''' <summary>
    ''' The range bounds feed both the reference string and every Construct date filter, so
    ''' rerunning the same range is recognised by its reference.
    ''' </summary>
    Private Sub Genera_Cfa_Desde_Parte_Trabajo(ByVal FecIni As String, ByVal FecFin As String)
        Dim DS As DataSet
        Dim DSx As DataSet
        Dim DR1 As DataRow
        Dim DRCFA As DataRow
        Dim DR As DataRow
        ' Only one header is created here, so Primera and Ultima both end up holding that single
        ' NUMCFA.
        Dim Primera As Integer = 0
        Dim Ultima As Integer
        Dim Cadena, Referencia As String
        Dim Lineas As Integer
        Dim Pvp As Double
        Dim Modificado As Boolean

        ''>> Creación de referencia
        Referencia = "DPA" + formato(FecIni, "yyyymmdd", 0) + "-" + formato(FecFin, "yyyymmdd", 0)

        ''>> Si ya se generó un parte con esa referencia, no permito generarlo de nuevo.
        DS = Datos.Sel("SELECT * FROM CFA WHERE NRECFA = '" & Referencia & "'", "", "", False, False, "", "", False)
        ' Any CFA row with this NRECFA blocks generation.
        If DS.Tables(0).Rows.Count > 0 Then
            MsgBox("AVISO: Parte de fabricación referencia " & Referencia & " ya había sido generado")
            Exit Sub
        End If

        ''>> Si hay algún parte de trabajo sin finalizar, no permito generar fra.
        DS = Datos.Sel("SELECT * FROM DPAR WHERE ISNULL(HFIRDPAR,0) = 0 " & Construct(FecIni & ":" & FecFin, "FECDPAR", "F", False), "", "", False, False, "", "", False)
        ' A null or zero HFIRDPAR counts as an unfinished report line.
        If DS.Tables(0).Rows.Count > 0 Then
            MsgBox("AVISO: Hat partes de trabajo sin finalizar en ese periodo. Finalice los trabajos antes de generar los partes")
            Exit Sub
        End If

        ' Each exit after this point calls Rnormal before leaving.
        Rarena()

        ''>> Selecciono todo lo que haya que lleve a partes.
        DS = Datos.Sel("SELECT ARTCESDPAR, SUM(CANCESDPAR) AS CANTIDAD" & _
                       " FROM CPAR INNER JOIN CLI ON CLICPAR = CODCLI INNER JOIN DPAR ON NUMCPAR = NUMDPAR  " & _
                       " WHERE ISNULL(BLQCLI,'') <> 'S' AND ISNULL(NUMCFADPAR,0) = 0 " & Construct(FecIni & ":" & FecFin, "FECCPAR", "F", False) & _
                       " AND ISNULL(HFIRDPAR,0) <> 0 " & _
                       " GROUP BY ARTCESDPAR", "", "", False, False, "", "", False)

        ' Only finished lines not yet linked to a CFA (NUMCFADPAR null or 0), from clients whose
        ' BLQCLI is not "S", are summed per article.
        If DS.Tables(0).Rows.Count = 0 Then
            Rnormal()
            MsgBox("No hay datos para generar partes de fabricación")
            Exit Sub
        End If

        ''>> Cargo cabecera parte
        DRCFA = Datos.New_row("CFA")
        DRCFA("DOCCFA") = Par("FABTIPORD")
        DRCFA("TIPCFA") = "0"
        DRCFA("NUMCFA") = Contador_Acu(Modificado, "", "G", 96, "", "", "", "", "", "", "")
        If Primera = 0 Then
            Primera = DRCFA("NUMCFA")
        End If
        Ultima = DRCFA("NUMCFA")
        ' The header is first written with state "P" and closed with "X" at the end.
        DRCFA("ESTCFA") = "P"
        DRCFA("FECCFA") = FecFin
        DRCFA("HORCFA") = Valor_00(Dato_Especial("!HORA", "", "", True, "", "", "", "", 0))
        DRCFA("NRECFA") = Referencia

        ' The value "!P-WAL" redirects the origin to Par("WAL").
        If Par("CFAALMORI") = "!P-WAL" Then
            DRCFA("ORICFA") = Par("WAL")
        Else
            DRCFA("ORICFA") = Par("CFAALMORI")
        End If
        DRCFA("DESCFA") = Par("WAL")
        DRCFA("EMPCFA") = Glo_Usu
        DRCFA("PROCFA") = 999999
        QuitarNulos(DRCFA, True, False, "")
        Datos.Graba("CFA", DRCFA, "A", "", False, "", "", "", "", "")

        ''>> Líneas fijas
        Lineas = 0
        For Each DR1 In DS.Tables(0).Rows
            ' Lines are numbered 10, 20, 30… in query order.
            Lineas = Lineas + 10
            DR = Datos.New_row("DF1")
            DR("DOCDF1") = DRCFA("DOCCFA")
            DR("TIPDF1") = DRCFA("TIPCFA")
            DR("CFADF1") = DRCFA("NUMCFA")
            DR("LINDF1") = Lineas
            DR("CODDF1") = DR1("ARTCESDPAR")
            DR("CANDF1") = DR1("CANTIDAD")
            DR("ALMDF1") = Par("WAL")
            DR("FECDF1") = DRCFA("FECCFA")
            Cadena = Comun_Publico.Cadena(DR1("ARTCESDPAR"))
            ' An empty article string is replaced by "-" before the article lookup.
            If Cadena = "" Then
                Cadena = "-"
            End If
            DR("DESDF1") = Cadena
            DSx = Datos.Get_Art(Modificado, Cadena, "*", False)
            ' When Get_Art leaves Modificado False, the first row's DESART is appended and the
            ' text is cut to 65 characters.
            If Modificado = False Then
                DR("DESDF1") = Mid(DR("DESDF1") + " " & DSx.Tables(0).Rows(0)("DESART"), 1, 65)
            End If
            QuitarNulos(DR, True, False, "")
            Datos.Graba("DF1", DR, "A", "", False, "", "", "", "", "")
        Next

        ' Creates the DF2 rows that the following UPDATE statements locate by DF1DF2 and CODDF2.
        Comun_Publico.Df1_Df2_Carga_Escandallo(DRCFA("DOCCFA"), DRCFA("TIPCFA"), DRCFA("NUMCFA"), Par("WAL"), DRCFA("CLICFA"), "", 0)

        ''>> Actualizo cantidades indicando las horas empleadas en la línea
        DS = Datos.Sel("SELECT ARTCESDPAR, ARTDPAR, SUM(CANCESDPAR) AS CANTIDADFABRICADA, SUM(CANDPAR) AS CANTIDADHORAS, SUM(CANDPAR*PREDPAR) AS IMPORTE" & _
                       " FROM CPAR INNER JOIN DPAR ON NUMCPAR = NUMDPAR  " & _
                       " WHERE ISNULL(NUMCFADPAR,0) = 0 " & Construct(FecIni & ":" & FecFin, "FECCPAR", "F", False) & _
                       " AND ISNULL(HFIRDPAR,0) <> 0 " & _
                       " GROUP BY ARTCESDPAR, ARTDPAR", "", "", False, False, "", "", False)
        For Each DR1 In DS.Tables(0).Rows
            ' Zero hours give Pvp 0, which also avoids dividing by zero.
            If DR1("CANTIDADHORAS") = 0 Then
                Pvp = 0
            Else
                ' Average price per hour, e.g. IMPORTE 120 over 8 hours gives 15.
                Pvp = DR1("IMPORTE") / DR1("CANTIDADHORAS")
            End If
            ' With Pvp 0 only the quantity is overwritten and the price from the breakdown is
            ' kept.
            If Pvp = 0 Then
                Datos.Sql("UPDATE DF2 SET CANDF2 = " & Valor_Update(DR1("CANTIDADHORAS")) & _
                          " WHERE DOCDF2 = '" & DRCFA("DOCCFA") & "' AND TIPDF2 = '" & DRCFA("TIPCFA") & _
                          "' AND CFADF2 = " & DRCFA("NUMCFA") & " AND DF1DF2 = '" & DR1("ARTCESDPAR") & _
                          "' AND CODDF2 = '" & DR1("ARTDPAR") & "'", "", False, True)
            Else
                Datos.Sql("UPDATE DF2 SET CANDF2 = " & Valor_Update(DR1("CANTIDADHORAS")) & _
                          ", PREDF2 = " & Valor_Update(Pvp) & _
                          " WHERE DOCDF2 = '" & DRCFA("DOCCFA") & "' AND TIPDF2 = '" & DRCFA("TIPCFA") & _
                          "' AND CFADF2 = " & DRCFA("NUMCFA") & " AND DF1DF2 = '" & DR1("ARTCESDPAR") & _
                          "' AND CODDF2 = '" & DR1("ARTDPAR") & "'", "", False, True)
            End If
        Next

        ''>> Bloqueo la cabecera'
        Actualiza_Cfa(DRCFA("DOCCFA"), DRCFA("TIPCFA"), DRCFA("NUMCFA"), 0)
        ' Actualiza_Cfa runs on the saved document before the header is marked "X" and saved
        ' again.
        DRCFA("ESTCFA") = "X"
        QuitarNulos(DRCFA, True, False, "")
        Datos.Graba("CFA", DRCFA, "S", "", True, "", "ESTCFA", "", "", "")

        ' Runs only after the header has been closed, over the same period.
        Actualiza_Cfa_Segun_Dpar_Periodo(FecIni, FecFin)
        Rnormal()

        ' Both numbers are the same here because one header is generated.
        MsgBox("Parte de fabricación generado " & Primera & " al " & Ultima)
        MsgBox("Puede usar ahora la opción 'Actualiza Costes según Contab. y Horas Trabajadores' para actualizar los tiempos en los escandallos estándar.")

    End Sub

End Class
