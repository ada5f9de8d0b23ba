Partial Public Class FR_MANT
    Inherits System.Windows.Forms.Form

#Region "LECTURAS DE FICHEROS"

    ' Cabecera del asiento.
    Private Function Get_Cas(ByRef No_Existe As Boolean, ByVal Tip As Object, ByVal Asi As Object, Optional ByVal Campos As String = "*", Optional ByVal Avisa As Boolean = True) As DataSet
        Return Lee_Fic(No_Existe, "CAS", Campos, "TIPCAS,ASICAS", {Tip, Asi}, Avisa)
    End Function

    ' Todos los apuntes del asiento, por línea.
    Private Function Get_Das_All(ByRef No_Existe As Boolean, ByVal Tip As Object, ByVal Asi As Object, Optional ByVal Campos As String = "*", Optional ByVal Avisa As Boolean = True) As DataSet
        Return Lee_Fic(No_Existe, "DAS", Campos, "TIPDAS,ASIDAS", {Tip, Asi}, Avisa, "", " ORDER BY LINDAS")
    End Function

    ' Concepto contable.
    Private Function Get_Cpt(ByRef No_Existe As Boolean, ByVal Codigo As Object, Optional ByVal Campos As String = "*", Optional ByVal Avisa As Boolean = True) As DataSet
        Return Lee_Fic(No_Existe, "CPT", Campos, "CODCPT", {Codigo}, Avisa)
    End Function

    ' Centro de coste.
    Private Function Get_Cco(ByRef No_Existe As Boolean, ByVal Codigo As Object, Optional ByVal Campos As String = "*", Optional ByVal Avisa As Boolean = True) As DataSet
        Return Lee_Fic(No_Existe, "CCO", Campos, "CODCCO", {Codigo}, Avisa)
    End Function

    ' Semáforo del cuadro de mando.
    Private Function Get_CfgSem(ByRef No_Existe As Boolean, ByVal Codigo As Object, Optional ByVal Campos As String = "*", Optional ByVal Avisa As Boolean = True) As DataSet
        Return Lee_Fic(No_Existe, "CFGSEM", Campos, "CODCFGSEM", {Codigo}, Avisa)
    End Function

    ' Líneas del documento de tallas y colores (DDCTC o DDPTC) con los datos de su modelo (MODE).
    Private Function Get_Det_Mod_All_Tyc(ByRef No_Existe As Boolean, ByVal Doc As Object, ByVal Tip As Object, ByVal Ser As Object, ByVal Num As Object,
                                         ByVal Eor As String, Optional ByVal Campos As String = "*", Optional ByVal Avisa As Boolean = True) As DataSet
        Dim Det As String
        If Eor = "E" Then Det = "DDCTC" Else Det = "DDPTC"
        Return Lee_Fic(No_Existe, Det & " LEFT OUTER JOIN MODE ON MOD" & Det & " = CODMODE", Campos,
                       "DOC" & Det & ",TIP" & Det & ",SER" & Det & ",NUM" & Det, {Doc, Tip, Ser, Num}, Avisa, "", " ORDER BY LIN" & Det)
    End Function

    Private Function Existe_Mae(ByVal Cuenta As Object) As Boolean
        Dim No_Existe As Boolean
        If Nada(Cuenta, False) Then Return False
        Lee_Fic(No_Existe, "MAE", "CLVMAE", "CLVMAE", {Cuenta}, False)
        Return Not No_Existe
    End Function

    Private Function Existe_Age(ByVal Codigo As Object) As Boolean
        Dim No_Existe As Boolean
        Lee_Fic(No_Existe, "AGE", "CODAGE", "CODAGE", {Codigo}, False)
        Return Not No_Existe
    End Function

    ' Movimiento de cobro del recibo con ese orden.
    Private Function Existe_Cob(ByVal Doc As Object, ByVal Tip As Object, ByVal Cdc As Object, ByVal Nrc As Object, ByVal Ord As Object) As Boolean
        Dim No_Existe As Boolean
        Lee_Fic(No_Existe, "COB", "ORDCOB", "DOCCOB,TIPCOB,CDCCOB,NRCCOB,ORDCOB", {Doc, Tip, Cdc, Nrc, Ord}, False)
        Return Not No_Existe
    End Function

    ' Movimiento de pago del recibo con ese orden.
    Private Function Existe_Pag(ByVal Doc As Object, ByVal Tip As Object, ByVal Cdp As Object, ByVal Nrc As Object, ByVal Ord As Object) As Boolean
        Dim No_Existe As Boolean
        Lee_Fic(No_Existe, "PAG", "ORDPAG", "DOCPAG,TIPPAG,CDPPAG,NRCPAG,ORDPAG", {Doc, Tip, Cdp, Nrc, Ord}, False)
        Return Not No_Existe
    End Function

    Private Function Existe_Cfa(ByVal Doc As Object, ByVal Tip As Object, ByVal Num As Object) As Boolean
        Dim No_Existe As Boolean
        Datos.Get_Cfa(No_Existe, Doc, Tip, Num, "NUMCFA", False)
        Return Not No_Existe
    End Function

    Private Function Existe_Det(ByVal Doc As Object, ByVal Tip As Object, ByVal Num As Object, ByVal Lin As Object, ByVal Eor As String) As Boolean
        Dim No_Existe As Boolean
        Datos.Get_Det(No_Existe, Doc, Tip, Num, Lin, Eor, "*", False)
        Return Not No_Existe
    End Function

    Private Function Existe_Cab_Tyc(ByVal Doc As Object, ByVal Tip As Object, ByVal Ser As Object, ByVal Num As Object, ByVal Eor As String) As Boolean
        Dim No_Existe As Boolean
        Datos.Get_Cab_Tyc(No_Existe, Doc, Tip, Ser, Num, Eor, "*", False)
        Return Not No_Existe
    End Function

#End Region

#Region "DOCUMENTOS"

    ' Da de alta la fila en Tabla; Error si no se grabó.
    Private Sub Inserta(ByVal Tabla As String, ByVal Fila As DataRow, ByRef Error_Inserta As Boolean)
        Dim Grabado As Boolean = False
        QuitarNulos(Fila, True, False, "")
        Graba(Tabla, Fila, "A", "", Grabado)
        Error_Inserta = Not Grabado
    End Sub

    ' Una tabla con una copia de la fila (para pasarla a las rutinas que trabajan con tablas).
    Private Function Convierte_Row_Table(ByVal Fila As DataRow) As DataTable
        Dim Tabla As DataTable = Fila.Table.Clone()
        Tabla.ImportRow(Fila)
        Return Tabla
    End Function

    ''' <summary>
    ''' Estado del pedido tras enlazar sus líneas, como Graba_Docu_Tyc: un pedido (PED) en P o A
    ''' pasa a X cuando todas sus líneas están servidas (unidades y peso) y a A si alguna lo está en
    ''' parte. Cab es la cabecera (CPC, CPP...) y sus líneas, la D de la misma familia (DPC, DPP...).
    ''' </summary>
    Private Sub Graba_Docu(ByVal Doc As Object, ByVal Tip As Object, ByVal Num As Object, ByVal Cab As String)
        Dim Det As String = "D" & Mid(Cab, 2)
        Dim Cdx As String
        If Mid(Cab, 3, 1) = "P" Then Cdx = "CDP" Else Cdx = "CDC"
        Dim Ds As DataSet
        Dim Lineas As DataSet
        Dim No_Existe As Boolean
        Dim Estado As String
        Dim Pendientes As Integer = 0
        Dim Servidas As Integer = 0

        If Cadena(Doc) <> "PED" Or Nada(Num, True) Then Exit Sub
        Ds = Lee_Fic(No_Existe, Cab, "*", "DOC" & Cab & ",TIP" & Cab & ",NUM" & Cab, {Doc, Tip, Num}, False)
        If No_Existe Then Exit Sub
        Estado = Cadena(Ds.Tables(0).Rows(0)("EST" & Cab))
        If Estado <> "P" And Estado <> "A" Then Exit Sub

        Lineas = Lee_Fic(No_Existe, Det, "CAN" & Det & ",CA1" & Det & ",PES" & Det & ",PE1" & Det,
                         "DOC" & Det & ",TIP" & Det & "," & Cdx & Det, {Doc, Tip, Num}, False)
        If No_Existe Then Exit Sub
        For Each Lin As DataRow In Lineas.Tables(0).Rows
            If Valor(Lin(0)) > Valor(Lin(1)) Or Valor(Lin(2)) > Valor(Lin(3)) Then Pendientes += 1
            If Valor(Lin(1)) <> 0 Or Valor(Lin(3)) <> 0 Then Servidas += 1
        Next

        If Pendientes = 0 Then
            Estado = "X"
        ElseIf Servidas > 0 Then
            Estado = "A"
        End If
        If Estado = Cadena(Ds.Tables(0).Rows(0)("EST" & Cab)) Then Exit Sub
        Sql_Valores("", "UPDATE " & Cab & " SET EST" & Cab & " = @P1 WHERE DOC" & Cab & " = @P2 AND TIP" & Cab & " = @P3 AND NUM" & Cab & " = @P4", Estado, Doc, Tip, Num)
        If Existe_Texto("EST" & Cab) AndAlso Fic = Cab AndAlso TextoText("NUM" & Cab) = Cadena(Num) Then Texto("EST" & Cab).Text = Estado
    End Sub

    ' Quita el bloqueo (BLQ) que el usuario tenía sobre el documento; con Todos, el de cualquier usuario.
    Private Sub DesBloquea_Doc(ByVal Fic_Doc As String, ByVal Doc As Object, ByVal Tip As Object, ByVal Num As Object, ByVal Usuario As String,
                               Optional ByVal Todos As Boolean = False, Optional ByVal Ser As String = "")
        Dim Query As String = "DELETE FROM BLQ WHERE FICBLQ = @P1 AND DOCBLQ = @P2 AND TIPBLQ = @P3 AND NUMBLQ = @P4"
        Dim Valores() As Object = {Fic_Doc, Cadena(Doc), Cadena(Tip), Valor(Num)}

        If Not Todos Then Añade_Valor(Valores, Usuario) : Query &= " AND USUBLQ = @P" & (UBound(Valores) + 1)
        If Not Nada(Ser, False) Then Añade_Valor(Valores, Ser) : Query &= " AND SERBLQ = @P" & (UBound(Valores) + 1)
        Sql_Valores("", Query, Valores)
    End Sub

    ''' <summary>
    ''' Falso si la fecha cae en el período bloqueado del parámetro (FECHDOCCLI): una fecha
    ''' (bloqueado hasta ese día incluido) o desde:hasta (bloqueado ese intervalo). Sin límite, vale.
    ''' </summary>
    Private Function Fecha_Permitida(ByVal Fecha As Object, ByVal Bloqueo As String) As Boolean
        Dim Desde As String = "", Hasta As String
        Dim Dia As Date

        If Nada(Bloqueo, False) Or Not IsDate(Fecha) Then Return True
        Dia = CDate(Fecha).Date
        Hasta = Trim(Bloqueo)
        If InStr(Hasta, ":") > 0 Then
            Desde = Trim(Mid(Hasta, 1, InStr(Hasta, ":") - 1))
            Hasta = Trim(Mid(Hasta, InStr(Hasta, ":") + 1))
        End If
        If IsDate(Desde) AndAlso Dia < CDate(Desde).Date Then Return True
        If IsDate(Hasta) AndAlso Dia > CDate(Hasta).Date Then Return True
        Return Not (IsDate(Desde) Or IsDate(Hasta))
    End Function

    ''' <summary>
    ''' Listado de los documentos de tallas y colores: CDC (clientes) o CDP (proveedores) más la
    ''' letra del documento (R presupuesto, P pedido, A albarán, F factura). Con Elegir = S, todos
    ''' sus formatos (*).
    ''' </summary>
    Private Function Listados_Cdctc(ByVal Doc As String, ByVal Tip As String, ByVal Elegir As String, ByVal Eor As String) As String
        Dim Letra As String
        Select Case Doc
            Case "PRE" : Letra = "R"
            Case "PED" : Letra = "P"
            Case "ALB" : Letra = "A"
            Case "FAC" : Letra = "F"
            Case Else : Letra = Mid(Doc, 1, 1)
        End Select
        If Elegir = "S" Then Letra = Letra & "*"
        If Eor = "R" Then Return "CDP" & Letra & ".RPT" Else Return "CDC" & Letra & ".RPT"
    End Function

    ' Origen de una línea que viene de otro documento (VDL): DOC-TIP-SER-NUM.
    Private Function Viene_De_Documento_Tyc(ByVal Doc As Object, ByVal Tip As Object, ByVal Ser As Object, ByVal Num As Object, ByVal Cli_Pro As String) As String
        Return Mid(Trim(Cadena(Doc)) & "-" & Trim(Cadena(Tip)) & "-" & Trim(Cadena(Ser)) & "-" & Trim(Cadena(Num)), 1, 25)
    End Function

    ' Origen de una línea que viene de otra línea (VDL): DOC-TIP-SER-NUM-LIN de la línea de origen.
    Private Function Viene_De_Linea_TyC(ByVal Linea As DataRow, ByVal Cli_Pro As String) As String
        Dim Det As String
        If Linea.Table.Columns.IndexOf("DOCDDCTC") <> -1 Then Det = "DDCTC" Else Det = "DDPTC"
        Return Mid(Viene_De_Documento_Tyc(Linea("DOC" & Det), Linea("TIP" & Det), Linea("SER" & Det), Linea("NUM" & Det), Cli_Pro) &
                   "-" & Trim(Cadena(Linea("LIN" & Det))), 1, 25)
    End Function

#End Region

#Region "ALMACENES Y EXISTENCIAS"

    ' Crea el almacén que aparece en un documento y no existía.
    Private Sub Crea_Alm(ByVal Codigo As Object)
        Dim Fila As DataRow
        If Nada(Codigo, False) Then Exit Sub
        Fila = Valores_Defecto_Fic(New_row("ALM"))
        Fila("CODALM") = Codigo
        Fila("NOMALM") = "ALMACÉN " & Cadena(Codigo)
        QuitarNulos(Fila, True, False, "")
        Graba("ALM", Fila, "A")
    End Sub

    ''' <summary>
    ''' Deja las existencias del artículo en el almacén y lote en Unidades y Peso (regularización:
    ''' merma, recuento...). Motivo queda en la depuración.
    ''' </summary>
    Private Sub Regulariza_Stock(ByVal Articulo As Object, ByVal Almacen As Object, ByVal Lote As Object, ByVal Motivo As String,
                                 ByVal Unidades As Double, Optional ByVal Peso As Double = 0, Optional ByVal Observaciones As String = "")
        If Not Datos.Existe_Ara(Articulo, Almacen, Lote) Then Datos.Crea_Ara(Articulo, Almacen, Lote)
        Sql_Valores("", "UPDATE ARA SET ENTARA = ISNULL(SALARA,0) + @P1, PESARA = @P2 WHERE ARTARA = @P3 AND ALMARA = @P4 AND LOTARA = @P5",
                    Unidades, Peso, Articulo, Almacen, Lote)
        Depura("Regularización " & Motivo & " " & Cadena(Articulo) & " alm " & Cadena(Almacen) & " lote " & Cadena(Lote) &
               ": " & Unidades & " uds " & Peso & " kg " & Observaciones, False)
    End Sub

#End Region

#Region "FACTURAS, FABRICACIÓN, PIZZERÍAS"

    ' Número de la factura que se da por recibida del proveedor: año/orden de sus facturas del año.
    Private Function Factura_Recibida_Automatica(ByVal Proveedor As Object, ByVal Fecha As Object) As String
        Dim Ds As DataSet
        Dim Año As Integer
        If IsDate(Fecha) Then Año = CDate(Fecha).Year Else Año = Date.Today.Year
        Dim Numero As Double = 0

        Ds = Sel_Valores("", "SELECT COUNT(*) FROM CFP WHERE PROCFP = @P1 AND FECCFP >= @P2 AND FECCFP < @P3",
                         Proveedor, New Date(Año, 1, 1), New Date(Año + 1, 1, 1))
        If Ds.Tables.Count > 0 AndAlso Ds.Tables(0).Rows.Count > 0 Then Numero = Valor(Ds.Tables(0).Rows(0)(0))
        Return Año & "/" & Format(Numero + 1, "00000")
    End Function

    ' Los partes de trabajo terminados del período quedan enlazados al parte de fabricación que los recoge.
    Private Sub Actualiza_Cfa_Segun_Dpar_Periodo(ByVal FecIni As String, ByVal FecFin As String)
        Dim Ds As DataSet
        Dim Referencia As String = "DPA" + formato(FecIni, "yyyymmdd", 0) + "-" + formato(FecFin, "yyyymmdd", 0)

        Ds = Sel_Valores("", "SELECT DOCCFA, TIPCFA, NUMCFA FROM CFA WHERE NRECFA = @P1", Referencia)
        If Ds.Tables.Count = 0 OrElse Ds.Tables(0).Rows.Count = 0 Then Exit Sub
        Sql_Valores("", "UPDATE DPAR SET DOCCFADPAR = @P1, TIPCFADPAR = @P2, NUMCFADPAR = @P3 WHERE ISNULL(NUMCFADPAR,0) = 0 AND ISNULL(HFIRDPAR,0) <> 0 " &
                    "AND NUMDPAR IN (SELECT NUMCPAR FROM CPAR WHERE FECCPAR >= @P4 AND FECCPAR <= @P5)",
                    Ds.Tables(0).Rows(0)("DOCCFA"), Ds.Tables(0).Rows(0)("TIPCFA"), Ds.Tables(0).Rows(0)("NUMCFA"), CDate(FecIni), CDate(FecFin))
    End Sub

    ''' <summary>
    ''' Ventas de la pizzería en el período: Q, sus albaranes (serie A y número de pizzería) y
    ''' Total, lo que suman los artículos que no se prorratean (PIAGA con PROPIAGA = N).
    ''' </summary>
    Private Sub Pizzeria_Imp_No_Prorra(ByVal FecIni As String, ByVal FecFin As String, ByVal Pizzeria As String, ByRef Total As Double, ByRef Q As DataSet)
        Dim Serie As String = "A" & Format(Val(Pizzeria), "00")
        Dim Ds As DataSet

        Q = Sel_Valores("", "SELECT * FROM CAC WHERE DOCCAC = @P1 AND TIPCAC = '0' AND FECCAC >= @P2 AND FECCAC <= @P3 ORDER BY NUMCAC",
                        Serie, CDate(FecIni), CDate(FecFin))
        If Q.Tables.Count = 0 Then Q.Tables.Add(New DataTable("CAC"))
        Ds = Sel_Valores("", "SELECT SUM(TOTDAC) FROM DAC INNER JOIN CAC ON DOCCAC = DOCDAC AND TIPCAC = TIPDAC AND NUMCAC = CDCDAC " &
                         "WHERE DOCCAC = @P1 AND TIPCAC = '0' AND FECCAC >= @P2 AND FECCAC <= @P3 " &
                         "AND CODDAC IN (SELECT ARTPIAGA FROM PIAGA WHERE AGEPIAGA = @P4 AND PROPIAGA = 'N')",
                         Serie, CDate(FecIni), CDate(FecFin), Val(Pizzeria))
        Total = 0
        If Ds.Tables.Count > 0 AndAlso Ds.Tables(0).Rows.Count > 0 Then Total = Valor(Ds.Tables(0).Rows(0)(0))
    End Sub

#End Region

End Class
