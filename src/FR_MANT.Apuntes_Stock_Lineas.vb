Partial Public Class FR_MANT
    Inherits System.Windows.Forms.Form

#Region "COBROS, PAGOS Y ASIENTOS"

    ' Lo que falta por cobrar del recibo (CAR): importe - pagado + gastos, como DBO.FN_FAL.
    Private Function Fal_Car(ByVal Recibo As DataRow) As Double
        Return Valor_00(Valor(Recibo("IMPCAR")) - Valor(Recibo("PAGCAR")) + Valor(Recibo("GASCAR")))
    End Function

    ' Lo que falta por pagar del recibo del proveedor (CPR).
    Private Function Fal_Cpr(ByVal Recibo As DataRow) As Double
        Return Valor_00(Valor(Recibo("IMPCPR")) - Valor(Recibo("PAGCPR")) + Valor(Recibo("GASCPR")))
    End Function

    ' Primer orden libre que se prueba para un movimiento de cobro o pago de un recibo.
    Private Function Base_Ord() As Integer
        Return 1
    End Function

    ''' <summary>
    ''' Graba un asiento. Tipo C: la cabecera Cas (si no trae número, el siguiente de su tipo
    ''' TIPCAS). Tipo D: el apunte Das en el asiento Cas, tras su última línea (de 10 en 10).
    ''' Error queda True si no se grabó.
    ''' </summary>
    Private Sub Crea_Apunte(ByRef Error_Apunte As Boolean, ByVal Tipo As String, ByVal Cas As DataRow, ByVal Das As DataRow,
                            Optional ByVal Texto_Apunte As String = "", Optional ByVal Graba_Ya As Boolean = True, Optional ByVal Avisa As Boolean = False)
        Dim Grabado As Boolean = False
        Dim Ds As DataSet
        Dim Ultimo As Double = 0

        Error_Apunte = True
        If Tipo = "C" Then
            If Nada(Cas("ASICAS"), True) Then
                Ds = Sel_Valores("", "SELECT MAX(ASICAS) FROM CAS WHERE TIPCAS = @P1", Cas("TIPCAS"))
                If Ds.Tables.Count > 0 AndAlso Ds.Tables(0).Rows.Count > 0 Then Ultimo = Valor(Ds.Tables(0).Rows(0)(0))
                Cas("ASICAS") = Ultimo + 1
            End If
            If Not Nada(Texto_Apunte, False) Then Cas("JUSCAS") = Texto_Apunte
            QuitarNulos(Cas, True, False, "")
            If Graba_Ya Then Graba("CAS", Cas, "A", "", Grabado) Else Grabado = True
        Else
            Das("TIPDAS") = Cas("TIPCAS")
            Das("ASIDAS") = Cas("ASICAS")
            Das("FECDAS") = Cas("FECCAS")
            Das("DIADAS") = Cas("DIACAS")
            Ds = Sel_Valores("", "SELECT MAX(LINDAS) FROM DAS WHERE TIPDAS = @P1 AND ASIDAS = @P2", Cas("TIPCAS"), Cas("ASICAS"))
            If Ds.Tables.Count > 0 AndAlso Ds.Tables(0).Rows.Count > 0 Then Ultimo = Valor(Ds.Tables(0).Rows(0)(0))
            Das("LINDAS") = Ultimo + 10
            If Nada(Das("PUNDAS"), False) Then Das("PUNDAS") = "N"
            If Not Nada(Texto_Apunte, False) And Nada(Das("AMPDAS"), False) Then Das("AMPDAS") = Texto_Apunte
            QuitarNulos(Das, True, False, "")
            If Graba_Ya Then Graba("DAS", Das, "A", "", Grabado) Else Grabado = True
        End If
        Error_Apunte = Not Grabado
        If Error_Apunte And Avisa Then MsgBox("AVISO: No se pudo grabar el asiento " & Cadena(Cas("TIPCAS")) & "-" & Cadena(Cas("ASICAS")))
    End Sub

    ' Reparto por centros de coste (DASC) del asiento, que hace el procedimiento PA_GENERA_DASC.
    Private Sub Genera_Dasc(ByVal Tip As Object, ByVal Asi As Object)
        If Not SqlServer Then Exit Sub
        Sql_Valores("", "EXEC PA_GENERA_DASC @P1, @P2", Cadena(Tip), Cadena(Asi))
    End Sub

#End Region

#Region "ACUMULADOS DE LÍNEAS (ACTLIN)"

    ' Las ACTLIN llevan a los acumulados lo que cambia una línea: se resta la fila anterior (Ant) y
    ' se suma la nueva (Nue). Con SQL Server lo hacen los disparadores de la base de datos, salvo
    ' las de tallas y colores (ACTLIN-DCT / ACTLIN-DPT).

    ' Suma Signo × cantidades de la fila (columnas Pre01Fic..Pre20Fic) al grupo Grupo de ARACO.
    Private Sub Suma_Araco(ByVal Fila As DataRow, ByVal Fic As String, ByVal Prefijo As String, ByVal Grupo As String, ByVal Signo As Integer)
        Dim Asignaciones As String = ""
        Dim Valores(-1) As Object
        Dim Cantidad As Double

        If Fila.Table.Columns.IndexOf("MOD" & Fic) = -1 Then Exit Sub
        For Talla As Integer = 1 To 20
            If Fila.Table.Columns.IndexOf(Prefijo & Format(Talla, "00") & Fic) = -1 Then Continue For
            Cantidad = Valor(Fila(Prefijo & Format(Talla, "00") & Fic))
            If Cantidad = 0 Then Continue For
            Añade_Valor(Valores, Signo * Cantidad)
            Asignaciones &= ", " & Grupo & Format(Talla, "00") & "ARACO = ISNULL(" & Grupo & Format(Talla, "00") & "ARACO,0) + @P" & (UBound(Valores) + 1)
        Next
        If UBound(Valores) = -1 Then Exit Sub

        Dim Modelo As Object = Fila("MOD" & Fic), Color_Mod As Object = Fila("COL" & Fic)
        Dim Almacen As Object
        If Fila.Table.Columns.IndexOf("ALM" & Fic) <> -1 Then Almacen = Fila("ALM" & Fic) Else Almacen = Par("WAL")
        If Nada(Almacen, True) Then Almacen = Par("WAL")
        Dim Ds As DataSet = Sel_Valores("", "SELECT MODARACO FROM ARACO WHERE MODARACO = @P1 AND COLARACO = @P2 AND ALMARACO = @P3", Modelo, Color_Mod, Almacen)
        If Ds.Tables.Count > 0 AndAlso Ds.Tables(0).Rows.Count = 0 Then
            Sql_Valores("", "INSERT INTO ARACO (MODARACO, COLARACO, ALMARACO) VALUES (@P1, @P2, @P3)", Modelo, Color_Mod, Almacen)
        End If
        Añade_Valor(Valores, Modelo) : Añade_Valor(Valores, Color_Mod) : Añade_Valor(Valores, Almacen)
        Sql_Valores("", "UPDATE ARACO SET " & Mid(Asignaciones, 3) & " WHERE MODARACO = @P" & (UBound(Valores) - 1) &
                    " AND COLARACO = @P" & UBound(Valores) & " AND ALMARACO = @P" & (UBound(Valores) + 1), Valores)
    End Sub

    ' Suma a las existencias del artículo (ARA) entradas, salidas y peso.
    Private Sub Suma_Ara(ByVal Articulo As Object, ByVal Almacen As Object, ByVal Lote As Object, ByVal Entradas As Double, ByVal Salidas As Double, ByVal Peso As Double)
        If Nada(Articulo, False) Or Cadena(Articulo) = "-" Then Exit Sub
        If Entradas = 0 And Salidas = 0 And Peso = 0 Then Exit Sub
        If Lote Is Nothing OrElse Lote Is DBNull.Value Then Lote = ""
        If Not Datos.Existe_Ara(Articulo, Almacen, Lote) Then Datos.Crea_Ara(Articulo, Almacen, Lote)
        Sql_Valores("", "UPDATE ARA SET ENTARA = ISNULL(ENTARA,0) + @P1, SALARA = ISNULL(SALARA,0) + @P2, PESARA = ISNULL(PESARA,0) + @P3 " &
                    "WHERE ARTARA = @P4 AND ALMARA = @P5 AND LOTARA = @P6", Entradas, Salidas, Peso, Articulo, Almacen, Lote)
    End Sub

    Private Function Columna_Fila(ByVal Fila As DataRow, ByVal Columna As String) As Object
        If Fila.Table.Columns.IndexOf(Columna) = -1 Then Return ""
        Return Fila(Columna)
    End Function

    ''' <summary>
    ''' Tallas y colores: las cantidades por talla (C01..C20) de las líneas de DDCTC/DDPTC van al
    ''' almacén por modelo y color (ARACO): en clientes los pedidos a PC y lo que sale (albaranes,
    ''' tickets, facturas que no vienen de albarán) a S; en proveedores los pedidos a PP y lo que
    ''' entra a E. Los presupuestos no cuentan. Las órdenes de corte (DORTC) no se tocan aquí.
    ''' </summary>
    Private Sub ActLin_Ddctc_Ddptc(ByVal Ant As DataTable, ByVal Nue As DataTable, ByVal Eor As String, ByVal Opcion As String)
        Dim Tablas As DataTable() = {Ant, Nue}
        Dim Fic As String
        Dim Grupo As String
        Dim Signo As Integer

        For K As Integer = 0 To 1
            If Tablas(K) Is Nothing Then Continue For
            If K = 0 Then Signo = -1 Else Signo = 1
            If Tablas(K).Columns.IndexOf("DOCDDCTC") <> -1 Then Fic = "DDCTC" Else Fic = "DDPTC"
            For Each Fila As DataRow In Tablas(K).Rows
                If Fila.RowState = DataRowState.Deleted Then Continue For
                Select Case Cadena(Fila("DOC" & Fic))
                    Case "PED" : If Eor = "E" Then Grupo = "PC" Else Grupo = "PP"
                    Case "PRE" : Continue For
                    Case Else
                        If Mid(Cadena(Columna_Fila(Fila, "VDL" & Fic)), 1, 3) = "ALB" Then Continue For
                        If Eor = "E" Then Grupo = "S" Else Grupo = "E"
                End Select
                Suma_Araco(Fila, Fic, "C", Grupo, Signo)
            Next
        Next
    End Sub

    ' Órdenes de corte (DORTC): lo ordenado (O) y lo fabricado (F) por talla, a ARACO.
    Private Sub ActLin_Dortc(ByVal Ant As DataTable, ByVal Nue As DataTable)
        Dim Tablas As DataTable() = {Ant, Nue}
        Dim Signo As Integer
        For K As Integer = 0 To 1
            If Tablas(K) Is Nothing Then Continue For
            If K = 0 Then Signo = -1 Else Signo = 1
            For Each Fila As DataRow In Tablas(K).Rows
                If Fila.RowState = DataRowState.Deleted Then Continue For
                Suma_Araco(Fila, "DORTC", "O", "O", Signo)
                Suma_Araco(Fila, "DORTC", "F", "F", Signo)
            Next
        Next
    End Sub

    ' Órdenes extraordinarias (DORTE): sus cantidades por talla son prendas fabricadas (F).
    Private Sub ActLin_Dorte(ByVal Ant As DataTable, ByVal Nue As DataTable)
        Dim Tablas As DataTable() = {Ant, Nue}
        Dim Signo As Integer
        For K As Integer = 0 To 1
            If Tablas(K) Is Nothing Then Continue For
            If K = 0 Then Signo = -1 Else Signo = 1
            For Each Fila As DataRow In Tablas(K).Rows
                If Fila.RowState = DataRowState.Deleted Then Continue For
                Suma_Araco(Fila, "DORTE", "C", "F", Signo)
            Next
        Next
    End Sub

    ' Materiales de las órdenes (DORTM): salen del almacén del artículo.
    Private Sub ActLin_Dortm(ByVal Ant As DataTable, ByVal Nue As DataTable)
        Dim Tablas As DataTable() = {Ant, Nue}
        Dim Signo As Integer
        For K As Integer = 0 To 1
            If Tablas(K) Is Nothing Then Continue For
            If K = 0 Then Signo = -1 Else Signo = 1
            For Each Fila As DataRow In Tablas(K).Rows
                If Fila.RowState = DataRowState.Deleted Then Continue For
                Suma_Ara(Fila("ARTDORTM"), Columna_Fila(Fila, "ALMDORTM"), Columna_Fila(Fila, "LOTDORTM"), 0, Signo * Valor(Fila("CANDORTM")), 0)
            Next
        Next
    End Sub

    ' Movimientos entre almacenes (DMO): salen del de origen (AOR) y entran en el de destino (ADE).
    Private Sub ActLin_Dmo(ByVal Ant As DataTable, ByVal Nue As DataTable)
        Dim Tablas As DataTable() = {Ant, Nue}
        Dim Signo As Integer
        Dim Cantidad, Peso As Double
        For K As Integer = 0 To 1
            If Tablas(K) Is Nothing Then Continue For
            If K = 0 Then Signo = -1 Else Signo = 1
            For Each Fila As DataRow In Tablas(K).Rows
                If Fila.RowState = DataRowState.Deleted Then Continue For
                Cantidad = Signo * Valor(Columna_Fila(Fila, "CANDMO"))
                Peso = Signo * Valor(Columna_Fila(Fila, "PESDMO"))
                Suma_Ara(Fila("CODDMO"), Columna_Fila(Fila, "AORDMO"), Columna_Fila(Fila, "LOTDMO"), 0, Cantidad, -Peso)
                Suma_Ara(Fila("CODDMO"), Columna_Fila(Fila, "ADEDMO"), Columna_Fila(Fila, "LOTDMO"), Cantidad, 0, Peso)
            Next
        Next
    End Sub

    ''' <summary>
    ''' Líneas de documentos de venta o compra en una base Access: las que mueven mercancía
    ''' (albaranes, tickets y facturas que no vienen de albarán) cambian las existencias del
    ''' artículo: las de venta como salidas y las de compra como entradas. Stock dice si se hace;
    ''' los demás acumulados de la base Access (estadísticas por cliente, fecha, importes I1..I6 y
    ''' demás) son de los disparadores de la base y aquí no se tocan.
    ''' </summary>
    Private Sub ActLin_Ddc_Ddp_Access(ByVal Ant As DataTable, ByVal Nue As DataTable, ByVal Stock As Boolean, ByVal A2 As Boolean, ByVal A3 As Boolean,
                                      ByVal A4 As Boolean, ByVal A5 As Boolean, ByVal A6 As Boolean, ByVal A7 As Boolean, ByVal N1 As String, ByVal N2 As String,
                                      ByVal Tip As String, ByVal F As String, ByVal I1 As Double, ByVal I2 As Double, ByVal I3 As Double, ByVal I4 As Double,
                                      ByVal I5 As Double, ByVal I6 As Double, ByVal Opc As String)
        Dim Tablas As DataTable() = {Ant, Nue}
        Dim Det, Doc As String
        Dim Signo As Integer
        Dim Cantidad, Peso As Double

        If Not Stock Then Exit Sub
        For K As Integer = 0 To 1
            If Tablas(K) Is Nothing Then Continue For
            If K = 0 Then Signo = -1 Else Signo = 1
            For Each Fila As DataRow In Tablas(K).Rows
                If Fila.RowState = DataRowState.Deleted Then Continue For
                Det = ""
                For Each Col As DataColumn In Fila.Table.Columns
                    If Mid(Col.ColumnName, 1, 3) = "COD" Then Det = Mid(Col.ColumnName, 4) : Exit For
                Next
                If Det = "" Then Continue For
                Doc = Cadena(Columna_Fila(Fila, "DOC" & Det))
                If Doc = "PED" Or Doc = "PRE" Or Mid(Cadena(Columna_Fila(Fila, "VDL" & Det)), 1, 3) = "ALB" Then Continue For
                Cantidad = Signo * Valor(Columna_Fila(Fila, "CAN" & Det))
                Peso = Signo * Valor(Columna_Fila(Fila, "PES" & Det))
                If Set_Eor(Det) = "E" Then
                    Suma_Ara(Fila("COD" & Det), Columna_Fila(Fila, "ALM" & Det), Columna_Fila(Fila, "LOT" & Det), 0, Cantidad, -Peso)
                Else
                    Suma_Ara(Fila("COD" & Det), Columna_Fila(Fila, "ALM" & Det), Columna_Fila(Fila, "LOT" & Det), Cantidad, 0, Peso)
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Apuntes contables (DAS): los saldos de las cuentas los lleva la base de datos (disparadores
    ''' de SQL Server). En una base Access no hay nada que los lleve y las reglas de esos saldos no
    ''' están en el programa, así que sólo queda anotado en la depuración.
    ''' </summary>
    Private Sub ActLin_Pre(ByVal Ant As DataTable, ByVal Nue As DataTable)
        If SqlServer Then Exit Sub
        If Nue Is Nothing Then
            Depura("ACTLIN-DAS: saldos de cuentas no actualizados en base Access (0 apuntes)", False)
        Else
            Depura("ACTLIN-DAS: saldos de cuentas no actualizados en base Access (" & Nue.Rows.Count & " apuntes)", False)
        End If
    End Sub

#End Region

End Class
