Partial Class Epelsa

    ''' <summary>
    ''' Antes de mandar artículos a una balanza: avisa en el informe de los lotes con existencias
    ''' del almacén WAL, de artículos con lotes, que no tienen país de origen, el dato de
    ''' trazabilidad que la etiqueta de pescadería y de frutas y verduras toma del lote.
    ''' </summary>
    Private Sub Comprueba_Datos_Lotes_Pescaderia_y_FrutasVerduras()
        Dim Ds As DataSet
        If Par("LOT") <> "S" Then Exit Sub
        Ds = Sel_Valores("", "SELECT ARTARA, DESART, LOTARA FROM ARA INNER JOIN ART ON ARTARA = CODART " &
                         "WHERE ALMARA = @P1 AND GLOART = 'S' AND (ISNULL(ENTARA,0) - ISNULL(SALARA,0) > 0 OR ISNULL(PESARA,0) > 0) " &
                         "AND ISNULL(PAIORIARA,0) = 0 ORDER BY ARTARA, LOTARA", Par("WAL"))
        If Ds.Tables.Count = 0 Then Exit Sub
        For Each Fila As DataRow In Ds.Tables(0).Rows
            Informe("AVISO: Lote " & Trim(Cadena(Fila("LOTARA"))) & " del artículo " & Trim(Cadena(Fila("ARTARA"))) & " " &
                    Trim(Cadena(Fila("DESART"))) & " sin país de origen", False, True)
        Next
    End Sub

    ' Líneas del ticket con la descripción y el proveedor de su artículo.
    Private Function Lineas_Ticket(ByVal Doc As String, ByVal Tip As String, ByVal Num As String) As DataSet
        Return Sel_Valores("", "SELECT DAC.*, DESART AS DES_ART, PROART AS PRO_ART FROM DAC INNER JOIN ART ON CODDAC = CODART " &
                           "WHERE DOCDAC = @P1 AND TIPDAC = @P2 AND CDCDAC = @P3 ORDER BY LINDAC", Doc, Tip, Num)
    End Function

    ''' <summary>
    ''' Un ticket con el artículo "INVENTARIO" es un recuento: las existencias de cada artículo,
    ''' almacén y lote de sus líneas pasan a ser las contadas (unidades y peso), y el ticket queda
    ''' anulado (ESTCAC "X") porque no es una venta.
    ''' </summary>
    Private Sub Albaran_Inventario(ByVal Doc As String, ByVal Tip As String, ByVal Num As String)
        Dim Ds As DataSet = Lineas_Ticket(Doc, Tip, Num)
        If Ds.Tables.Count = 0 Then Exit Sub
        For Each Lin As DataRow In Ds.Tables(0).Rows
            If Cadena(Lin("DES_ART")) = "INVENTARIO" Or Cadena(Lin("CODDAC")) = "-" Then Continue For
            If Not Datos.Existe_Ara(Lin("CODDAC"), Lin("ALMDAC"), Lin("LOTDAC")) Then Datos.Crea_Ara(Lin("CODDAC"), Lin("ALMDAC"), Lin("LOTDAC"))
            Sql_Valores("", "UPDATE ARA SET ENTARA = ISNULL(SALARA,0) + @P1, PESARA = @P2 WHERE ARTARA = @P3 AND ALMARA = @P4 AND LOTARA = @P5",
                        Math.Abs(Valor(Lin("CANDAC"))), Math.Abs(Valor(Lin("PESDAC"))), Lin("CODDAC"), Lin("ALMDAC"), Lin("LOTDAC"))
        Next
        Sql_Valores("", "UPDATE CAC SET ESTCAC = 'X' WHERE DOCCAC = @P1 AND TIPCAC = @P2 AND NUMCAC = @P3", Doc, Tip, Num)
        Informe("Inventario recogido en " & Doc & "-" & Tip & "-" & Num, False, True)
    End Sub

    ''' <summary>
    ''' Un ticket con un artículo "ALBARAN..." de un proveedor (PROART) es una entrada de mercancía:
    ''' sus demás líneas pasan a un albarán de compra (CAP/DAP, documento ALB del mismo tipo) de
    ''' ese proveedor, y el ticket queda anulado (ESTCAC "X").
    ''' </summary>
    Private Sub Albaran_Compra(ByVal Doc As String, ByVal Tip As String, ByVal Num As String)
        Dim Cab As DataSet
        Dim Ds As DataSet = Lineas_Ticket(Doc, Tip, Num)
        Dim Proveedor As Double = 0
        Dim Numero As Double
        Dim Rcap As DataRow
        Dim Rdap As DataRow

        Cab = Sel_Valores("", "SELECT * FROM CAC WHERE DOCCAC = @P1 AND TIPCAC = @P2 AND NUMCAC = @P3", Doc, Tip, Num)
        If Ds.Tables.Count = 0 OrElse Cab.Tables.Count = 0 OrElse Cab.Tables(0).Rows.Count = 0 Then Exit Sub
        For Each Lin As DataRow In Ds.Tables(0).Rows
            If InStr(Cadena(Lin("DES_ART")), "ALBARAN") > 0 And Valor(Lin("PRO_ART")) <> 0 Then Proveedor = Valor(Lin("PRO_ART")) : Exit For
        Next
        If Proveedor = 0 Then Exit Sub

        Numero = Valor(Sel_Valores("", "SELECT ISNULL(MAX(NUMCAP),0) + 1 FROM CAP WHERE DOCCAP = 'ALB' AND TIPCAP = @P1", Tip).Tables(0).Rows(0)(0))
        Rcap = Datos.Copy_Row(Cab.Tables(0).Rows(0), "CAC", "CAP")
        Rcap("DOCCAP") = "ALB"
        Rcap("TIPCAP") = Tip
        Rcap("NUMCAP") = Numero
        Rcap("PROCAP") = Proveedor
        QuitarNulos(Rcap)
        Datos.Graba("CAP", Rcap, "A")

        For Each Lin As DataRow In Ds.Tables(0).Rows
            If InStr(Cadena(Lin("DES_ART")), "ALBARAN") > 0 Or Cadena(Lin("CODDAC")) = "-" Then Continue For
            Rdap = Datos.Copy_Row(Lin, "DAC", "DAP")
            Rdap("DOCDAP") = "ALB"
            Rdap("TIPDAP") = Tip
            Rdap("CDPDAP") = Numero
            Rdap("CANDAP") = Math.Abs(Valor(Lin("CANDAC")))
            Rdap("PESDAP") = Math.Abs(Valor(Lin("PESDAC")))
            QuitarNulos(Rdap)
            Rdap("TOTDAP") = Total_Linea(Rdap, "DAP", 2)
            Datos.Graba("DAP", Rdap, "A")
        Next
        Actualiza_Totales_Doc("R", "ALB", Tip, Numero)
        Sql_Valores("", "UPDATE CAC SET ESTCAC = 'X' WHERE DOCCAC = @P1 AND TIPCAC = @P2 AND NUMCAC = @P3", Doc, Tip, Num)
        Informe("Albarán de compra ALB-" & Tip & "-" & Numero & " del proveedor " & Proveedor & " desde " & Doc & "-" & Tip & "-" & Num, False, True)
    End Sub

End Class
