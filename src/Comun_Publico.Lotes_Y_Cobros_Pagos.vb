Partial Module Comun_Publico

    '------------------------------------------------------------------------------------------------------------
    '-- LOTES DE ALMACÉN (ARA) EN LAS LÍNEAS DE DOCUMENTO
    '------------------------------------------------------------------------------------------------------------

    ''' <summary>
    ''' Lote de Articulo en Almacen con existencias (el primero que entró, FECEARA), que además
    ''' esté dado de alta en la Fecha del documento si la hay. Se prefiere el primero que cubra
    ''' Cantidad; si ninguno llega, el primero con existencias; sin ninguno, "".
    ''' </summary>
    Private Function Lote_Disponible(ByVal Articulo As Object, ByVal Almacen As Object, ByVal Cantidad As Double, ByVal Fecha As Object) As String
        Dim Ds As DataSet
        Dim Query As String = "SELECT LOTARA, ISNULL(ENTARA,0) - ISNULL(SALARA,0) AS EXIS FROM ARA " &
                              "WHERE ARTARA = @P1 AND ALMARA = @P2 AND ISNULL(LOTARA,'') <> '' " &
                              "AND (ISNULL(ENTARA,0) - ISNULL(SALARA,0) > 0 OR ISNULL(PESARA,0) > 0)"
        If IsDate(Fecha) Then
            Ds = Sel_Valores("", Query & " AND (FECEARA IS NULL OR FECEARA <= @P3) ORDER BY FECEARA, LOTARA", Articulo, Almacen, CDate(Fecha))
        Else
            Ds = Sel_Valores("", Query & " ORDER BY FECEARA, LOTARA", Articulo, Almacen)
        End If
        If Ds.Tables.Count = 0 OrElse Ds.Tables(0).Rows.Count = 0 Then Return ""
        For Each Fila As DataRow In Ds.Tables(0).Rows
            If Valor(Fila("EXIS")) >= Cantidad Then Return Trim(Cadena(Fila("LOTARA")))
        Next
        Return Trim(Cadena(Ds.Tables(0).Rows(0)("LOTARA")))
    End Function

    ''' <summary>
    ''' Al imprimir un pedido de cliente (parámetro LOTCPCLIS): cada línea sin lote de un artículo
    ''' con lotes (GLOART "S") recibe el lote disponible en su almacén.
    ''' </summary>
    Public Sub Asigna_Lotes_Dpc(ByVal Doc As Object, ByVal Tip As Object, ByVal Num As Object)
        Dim Ds As DataSet
        Dim Lote As String

        Ds = Sel_Valores("", "SELECT LINDPC, CODDPC, ALMDPC, CANDPC FROM DPC INNER JOIN ART ON CODDPC = CODART " &
                         "WHERE DOCDPC = @P1 AND TIPDPC = @P2 AND CDCDPC = @P3 AND ISNULL(LOTDPC,'') = '' AND GLOART = 'S' ORDER BY LINDPC",
                         Doc, Tip, Num)
        If Ds.Tables.Count = 0 Then Exit Sub
        For Each Fila As DataRow In Ds.Tables(0).Rows
            Lote = Lote_Disponible(Fila("CODDPC"), Fila("ALMDPC"), Math.Abs(Valor(Fila("CANDPC"))), Nothing)
            If Lote <> "" Then
                Sql_Valores("", "UPDATE DPC SET LOTDPC = @P1 WHERE DOCDPC = @P2 AND TIPDPC = @P3 AND CDCDPC = @P4 AND LINDPC = @P5",
                            Lote, Doc, Tip, Num, Fila("LINDPC"))
            End If
        Next
    End Sub

    ''' <summary>
    ''' Graba (alta) la línea Linea de la tabla de detalle Tabla ("DAC", "DMO"...) con el lote
    ''' disponible de su artículo y almacén en la Fecha del documento.
    ''' </summary>
    Public Sub Linea_Segun_Lotes_Disponibles(ByVal Tabla As String, ByVal Linea As DataRow, ByVal Fecha As Object)
        Dim Lote As String
        Lote = Lote_Disponible(Linea("COD" & Tabla), Linea("ALM" & Tabla), Math.Abs(Valor(Linea("CAN" & Tabla))), Fecha)
        If Lote <> "" Then Linea("LOT" & Tabla) = Lote
        Datos.Graba(Tabla, Linea, "A")
    End Sub

    ''' <summary>
    ''' Un lote de almacén se puede borrar cuando nunca tuvo entradas, salidas ni peso.
    ''' </summary>
    Public Function Ara_Borrable(ByVal Articulo As Object, ByVal Almacen As Object, ByVal Lote As Object) As Boolean
        Dim Ds As DataSet
        Ds = Sel_Valores("", "SELECT ISNULL(ENTARA,0) AS E, ISNULL(SALARA,0) AS S, ISNULL(PESARA,0) AS P FROM ARA " &
                         "WHERE ARTARA = @P1 AND ALMARA = @P2 AND LOTARA = @P3", Articulo, Almacen, Lote)
        If Ds.Tables.Count = 0 OrElse Ds.Tables(0).Rows.Count = 0 Then Return False
        With Ds.Tables(0).Rows(0)
            Return Valor(.Item("E")) = 0 And Valor(.Item("S")) = 0 And Valor(.Item("P")) = 0
        End With
    End Function

    '------------------------------------------------------------------------------------------------------------
    '-- COBROS
    '------------------------------------------------------------------------------------------------------------

    ''' <summary>
    ''' Cobro de un recibo (Tipo "COB") por el procedimiento PA_NEW_COB: documento Doc-Tip-Num,
    ''' recibo Nrc, cliente, fecha, importe, banco o caja, agente, forma de pago, vencimiento y
    ''' código de operación ("1" es la 01), en la Caja y Hora dadas. Los pagos no tienen
    ''' procedimiento y ningún llamador los pide. Los argumentos 16 a 22 no se leen.
    ''' </summary>
    Public Sub Nuevo_Cob_Pag(ByVal Tipo As String, ByVal Doc As Object, ByVal Tip As Object, ByVal Num As Object, ByVal Nrc As Object,
                             ByVal Cliente As Object, ByVal Fecha As Object, ByVal Importe As Object, ByVal Banco As Object,
                             ByVal Agente As Object, ByVal Justificante As Object, ByVal Observaciones As Object, ByVal Fpa As Object,
                             ByVal Vencimiento As Object, ByVal Operacion As Object, ByVal Texto As Object,
                             Optional ByVal Dato1 As Object = Nothing, Optional ByVal Dato2 As Object = Nothing, Optional ByVal Dato3 As Object = Nothing,
                             Optional ByVal Valor1 As Object = 0, Optional ByVal Valor2 As Object = 0, Optional ByVal Valor3 As Object = 0,
                             Optional ByVal Caja As Object = 0, Optional ByVal Hora As Object = 0)
        If Tipo <> "COB" Then Exit Sub
        Depura("NUEVO COBRO " & Cadena(Doc) & "-" & Cadena(Tip) & "-" & Cadena(Num) & "/" & Cadena(Nrc) & " " & Cadena(Importe) & " " & Cadena(Justificante), False)
        Datos.PA_New_Cob(Cadena(Doc), Cadena(Tip), Cadena(Num), Cadena(Nrc), Cadena(Cliente), Cadena(Fecha), Cadena(Caja),
                         Cadena(Hora), Format(Val(Cadena(Operacion)), "00"), Cadena(Importe), Cadena(Banco), Cadena(Agente),
                         Glo_Usu, Cadena(Fpa), Cadena(Vencimiento), Cadena(Observaciones))
    End Sub

    ''' <summary>
    ''' Contabiliza los cobros pendientes de confirmar del usuario (tabla CO1, Eor "E"): cada uno
    ''' con importe tecleado pasa a COB como operación del Tipo dado ("DEV", devolución, es la 33;
    ''' "01" un cobro, el botón CONFIRMAR de M-CO1) sobre su recibo de CAR, y se borra de CO1; los
    ''' que quedan a 0 no se tocan (la siguiente carga los borra). Error_Car queda True
    ''' si alguno no se pudo grabar. Los pagos (PA1, Eor "R") no los pide ningún llamador. Los
    ''' demás argumentos no se leen.
    ''' </summary>
    Public Sub Actualiza_Co1_Pa1(ByVal Eor As String, ByVal Opcion As String, ByVal Tipo As String, ByVal Avisa As Boolean,
                                 ByVal Dato1 As String, ByVal Dato2 As String, ByVal Dato3 As String, ByVal Dato4 As String,
                                 ByRef Error_Car As Boolean, ByVal Valor1 As Double, ByVal Valor2 As Double, ByVal Dato5 As String,
                                 ByVal Dato6 As Boolean, ByVal Valor3 As Double)
        Dim Ds As DataSet
        Dim Car As DataSet
        Dim Sin_Recibo As Boolean
        Dim Importe As Double
        Dim Fecha As Object
        Dim Operacion As String = Tipo, Observacion As String = "COBRO"
        If Tipo = "DEV" Then Operacion = "33" : Observacion = "DEVOLUCIÓN"

        If Eor <> "E" Then Exit Sub
        Ds = Sel_Valores("", "SELECT * FROM CO1 WHERE USUCO1 = @P1 ORDER BY CODCO1", Glo_Usu)
        If Ds.Tables.Count = 0 Then Error_Car = True : Exit Sub

        For Each Fila As DataRow In Ds.Tables(0).Rows
            Importe = Valor(Fila("IMPCO1"))
            If Importe = 0 Then Continue For
            Car = Datos.Get_Car(Sin_Recibo, Fila("DOCCO1"), Fila("TIPCO1"), Fila("CDCCO1"), Fila("NRCCO1"), "*", False)
            If Sin_Recibo Then
                Error_Car = True
                Continue For
            End If
            ' Sin fecha tecleada se cobra hoy.
            Fecha = Fila("FECCO1")
            If Not IsDate(Fecha) Then Fecha = Today
            If Sql_Valores("", "INSERT INTO COB (DOCCOB, TIPCOB, CDCCOB, NRCCOB, ORDCOB, CLICOB, FPACOB, FECCOB, HOYCOB, CAJCOB, HORCOB, " &
                           "OPECOB, IMPCOB, BDECOB, AGECOB, USUCOB, JUSCOB, OBSCOB) " &
                           "SELECT @P1, @P2, @P3, @P4, ISNULL(MAX(ORDCOB),0)+1, @P5, @P6, @P7, @P8, 0, @P9, @P10, @P11, @P12, @P13, @P14, @P15, @P16 " &
                           "FROM COB WHERE DOCCOB = @P1 AND TIPCOB = @P2 AND CDCCOB = @P3 AND NRCCOB = @P4",
                           Fila("DOCCO1"), Fila("TIPCO1"), Fila("CDCCO1"), Fila("NRCCO1"), Car.Tables(0).Rows(0)("CLICAR"),
                           Valor(Fila("FPACO1")), Fecha, Today, Hora(), Operacion, Importe,
                           Cadena(Fila("BDECO1")), Valor(Car.Tables(0).Rows(0)("AGECAR")), Glo_Usu, Cadena(Car.Tables(0).Rows(0)("JUSCAR")),
                           Observacion) Then
                Sql_Valores("", "DELETE FROM CO1 WHERE USUCO1 = @P1 AND CODCO1 = @P2", Glo_Usu, Fila("CODCO1"))
            Else
                Error_Car = True
            End If
        Next
    End Sub

End Module
