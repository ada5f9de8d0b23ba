' Translates document type codes into Spanish display names, builds and tests warehouse range
' filters, and repairs day/month/year triples into valid dates. Nom_Fic, Nombre_Documento and
' Nom_Fic3 each read the same code sets, and Nom_Fic3 reduces the paired C/D codes to the generic
' three-letter codes that the other two also accept. Condicion_Almacen and Actua_Almacen both
' depend on the Par values ALI and ALF as lower and upper warehouse bounds.
' FechaValida_o_UltimoDia relies on Ultimo_dia and mk_fec to turn an impossible date into the last
' day of its month.
Partial Module Comun_Publico
    ''' <summary>
    ''' Returns a singular or plural name. Paired codes fix client or supplier on their own, while
    ''' generic codes use Eor, where "E" means client and any other value means supplier. Doc only
    ''' matters for CAC/DAC, where "TIC" yields tickets instead of delivery notes.
    ''' </summary>
    Public Function Nom_Fic(Cdc_Ddc_o_Doc As String, Eor As String, Plural As Boolean, Optional Doc As String = "") As String
        Dim Salida As String
        If Plural Then
            Select Case Cdc_Ddc_o_Doc
                Case "CRC", "DRC" : Salida = "Presupuestos de cliente"
                Case "CPC", "DPC" : Salida = "Pedidos de cliente"
                Case "CAC", "DAC" : If Doc = "TIC" Then Salida = "Tickets de cliente" Else Salida = "Albaranes de cliente"
                Case "CFC", "DFC" : Salida = "Facturas de cliente"
                Case "CRP", "DRP" : Salida = "Presupuestos de proveedor"
                Case "CPP", "DPP" : Salida = "Pedidos de proveedor"
                Case "CAP", "DAP" : Salida = "Albaranes de proveedor"
                Case "CFP", "DFP" : Salida = "Facturas de proveedor"
                Case "PRE" : If Eor = "E" Then Salida = "Presupuestos de cliente" Else Salida = "Presupuestos de proveedor"
                Case "PED", "TIP" : If Eor = "E" Then Salida = "Pedidos de cliente" Else Salida = "Pedidos de proveedor"
                Case "ALB", "TIC" : If Eor = "E" Then Salida = "Albaranes de cliente" Else Salida = "Albaranes de proveedor"
                Case "FAC" : If Eor = "E" Then Salida = "Facturas de cliente" Else Salida = "Facturas de proveedor"
                Case Else
                    ' Unknown codes are matched on their first two letters, so "ALB2" with Eor "E"
                    ' gives "Albaranes de cliente". Anything still unmatched is returned
                    ' unchanged.
                    Select Case Mid(Cdc_Ddc_o_Doc, 1, 2)
                        Case "PR" : If Eor = "E" Then Salida = "Presupuestos de cliente" Else Salida = "Presupuestos de proveedor"
                        Case "PE" : If Eor = "E" Then Salida = "Pedidos de cliente" Else Salida = "Pedidos de proveedor"
                        Case "AL", "TI" : If Eor = "E" Then Salida = "Albaranes de cliente" Else Salida = "Albaranes de proveedor"
                        Case "FA" : If Eor = "E" Then Salida = "Facturas de cliente" Else Salida = "Facturas de proveedor"
                        Case Else : Salida = Cdc_Ddc_o_Doc
                    End Select
            End Select
        Else
            Select Case Cdc_Ddc_o_Doc
                Case "CRC", "DRC" : Salida = "Presupuesto de cliente"
                Case "CPC", "DPC" : Salida = "Pedido de cliente"
                Case "CAC", "DAC" : If Doc = "TIC" Then Salida = "Ticket de cliente" Else Salida = "Albarán de cliente"
                Case "CFC", "DFC" : Salida = "Factura de cliente"
                Case "CRP", "DRP" : Salida = "Presupuesto de proveedor"
                Case "CPP", "DPP" : Salida = "Pedido de proveedor"
                Case "CAP", "DAP" : Salida = "Albarán de proveedor"
                Case "CFP", "DFP" : Salida = "Factura de proveedor"
                Case "PRE" : If Eor = "E" Then Salida = "Presupuesto de cliente" Else Salida = "Presupuesto de proveedor"
                Case "PED", "TIP" : If Eor = "E" Then Salida = "Pedido de cliente" Else Salida = "Pedido de proveedor"
                Case "ALB", "TIC" : If Eor = "E" Then Salida = "Albarán de cliente" Else Salida = "Albarán de proveedor"
                Case "FAC" : If Eor = "E" Then Salida = "Factura de cliente" Else Salida = "Factura de proveedor"
                Case Else
                    ' Same two-letter prefix fallback as the plural branch, with singular names.
                    Select Case Mid(Cdc_Ddc_o_Doc, 1, 2)
                        Case "PR" : If Eor = "E" Then Salida = "Presupuesto de cliente" Else Salida = "Presupuesto de proveedor"
                        Case "PE" : If Eor = "E" Then Salida = "Pedido de cliente" Else Salida = "Pedido de proveedor"
                        Case "AL", "TI" : If Eor = "E" Then Salida = "Albarán de cliente" Else Salida = "Albarán de proveedor"
                        Case "FA" : If Eor = "E" Then Salida = "Factura de cliente" Else Salida = "Factura de proveedor"
                        Case Else : Salida = Cdc_Ddc_o_Doc
                    End Select
            End Select
        End If
        Nom_Fic = Salida
    End Function
    ''' <summary>
    ''' Gives only the document kind, with no client or supplier part. TIC and TIP are not listed,
    ''' so they are returned as given.
    ''' </summary>
    Public Function Nombre_Documento(Cdc_Ddc_o_Doc As String) As String
        Dim Salida As String
        Select Case Cdc_Ddc_o_Doc
            Case "CRC", "DRC", "CRP", "DRP", "PRE" : Salida = "Presupuesto"
            Case "CPC", "DPC", "CPP", "DPP", "PED" : Salida = "Pedido"
            Case "CAC", "DAC", "CAP", "DAP", "ALB" : Salida = "Albarán"
            Case "CFC", "DFC", "CFP", "DFP", "FAC" : Salida = "Factura"
            Case "ANT" : Salida = "Anticipo"
            Case Else : Salida = Cdc_Ddc_o_Doc
        End Select
        Nombre_Documento = Salida
    End Function
    ''' <summary>
    ''' Collapses each C/D pair to its generic code, so "DFP" becomes "FAC". Other inputs, generic
    ''' codes included, pass through unchanged.
    ''' </summary>
    Public Function Nom_Fic3(Cdc_Ddc_o_Doc As String) As String
        Dim Salida As String
        Select Case Cdc_Ddc_o_Doc
            Case "CRC", "DRC", "CRP", "DRP" : Salida = "PRE"
            Case "CPC", "DPC", "CPP", "DPP" : Salida = "PED"
            Case "CAC", "DAC", "CAP", "DAP" : Salida = "ALB"
            Case "CFC", "DFC", "CFP", "DFP" : Salida = "FAC"
            Case Else : Salida = Cdc_Ddc_o_Doc
        End Select
        Nom_Fic3 = Salida
    End Function
    Public Function Condicion_Almacen(Campo As String) As String
        ' Builds a SQL condition text. For Campo "ALM" it produces "ALM >= " followed by the ALI
        ' value, " AND ALM <= " and the ALF value. The values are pasted in verbatim, so they must
        ' already be valid SQL literals.
        Dim Salida As String = Campo & " >= " & Par("ALI") & " AND " & Campo & " <= " & Par("ALF") & " "
        ' The ALN value follows NOT IN as it stands, so it must already be in a form SQL accepts
        ' there, such as a parenthesised list.
        If Not Nada(Par("ALN"), False) Then Salida = Salida & " AND " & Campo & " NOT IN " & Par("ALN") & " "
        Condicion_Almacen = Salida
    End Function
    Public Function Actua_Almacen(Almacen As Double) As Boolean
        ' Val yields 0 for empty or non-numeric text. When both bounds come out as 0, every
        ' warehouse passes.
        Dim Ali As Double = Val(Par("ALI")), Alf As Double = Val(Par("ALF"))
        If Ali = 0 And Alf = 0 Then
            Actua_Almacen = True
        ElseIf Almacen >= Ali And Almacen <= Alf Then
            Actua_Almacen = True
        Else
            Actua_Almacen = False
        End If
    End Function
    Public Function Ultimo_dia(Mes As Integer, Ano As Integer) As Integer

        Dim Dia As Integer, AnoN As Integer = Val(Ano)
        ' A month outside 1 to 12 matches no case, so Dia keeps its default and the function
        ' returns 0. For February, 1900 gives 28 because it is divisible by 100 but not by 400,
        ' while 2000 gives 29.
        Select Case Val(Mes)
            Case 1, 3, 5, 7, 8, 10, 12 : Dia = 31
            Case 4, 6, 9, 11 : Dia = 30
            ' February has 29 days in leap years under the Gregorian rule; any other year gives 28.
            Case 2 : If (Ano Mod 4 = 0 And Ano Mod 100 <> 0) Or Ano Mod 400 = 0 Then Dia = 29 Else Dia = 28
        End Select
        Ultimo_dia = Val(Dia)
    End Function
    Public Function FechaValida_o_UltimoDia(ByVal Dia As String, Mes As String, Año As String) As String
        ' The text is returned only when the assembled date is valid; otherwise the month and year
        ' are adjusted before the day is clamped.
        If IsDate(mk_fec(Dia & "/" & Mes & "/" & Año)) Then
            FechaValida_o_UltimoDia = mk_fec(Dia & "/" & Mes & "/" & Año)
        Else
            ' Month 0 rolls back to December of the previous year. Day 31 with month 0 of 2024
            ' becomes 31/12/2023.
            If Mes = 0 Then
                Mes = 12
                Año = Año - 1
                If IsDate(mk_fec(Dia & "/" & Mes & "/" & Año)) Then
                    FechaValida_o_UltimoDia = mk_fec(Dia & "/" & Mes & "/" & Año)
                    Exit Function
                End If
            End If
            ' Month 13 rolls forward to January of the next year, so a caller can step past
            ' December without working out the new year itself.
            If Mes = 13 Then
                Mes = 1
                Año = Año + 1
                If IsDate(mk_fec(Dia & "/" & Mes & "/" & Año)) Then
                    FechaValida_o_UltimoDia = mk_fec(Dia & "/" & Mes & "/" & Año)
                    Exit Function
                End If
            End If
            ' Falls back to the month's last day, using the adjusted month and year. Day 31, month
            ' 2, year 2023 becomes 28/2/2023.
            FechaValida_o_UltimoDia = mk_fec(Ultimo_dia(Mes, Año) & "/" & Mes & "/" & Año)
        End If
    End Function
End Module
