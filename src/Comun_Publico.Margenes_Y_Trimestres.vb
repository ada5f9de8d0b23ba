' Computes an article's six sale prices from its margins, cost, supplier price and VAT, and builds
' quarter and fiscal-year date strings as "dd/MM/yyyy" text. Calcula_Margenes works on the first
' row of the first table and calls Calcula_Margen once per price level, in order from 1 to 6,
' writing each result back into that row. Calcula_Margen picks a formula from the level's CALMG
' parameter, multiplies in VAT, then rounds, either through a database function on SQL Server or
' locally with F_Redon. The date helpers read the MES and ANO parameters and choose calendar-year
' or split-year quarter arithmetic.
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared


Partial Module Comun_Publico

    Function Calcula_Margenes(ByVal Wart As DataSet, ByVal Precio_Proveedor As Double) As DataSet

        ' Level 1 must be computed first: PV1ART is passed as Pv1Art to every call, so levels 2 to
        ' 6 that use the CALMG "4" formula discount from the freshly recalculated level 1 price.
        ' REDART is passed as Decimales, the extra discounts are 0 and AplicaDtsPRM is "N".
        Wart.Tables(0).Rows(0).Item("PV1ART") = Calcula_Margen("1", Wart.Tables(0).Rows(0).Item("MG1ART"), Wart.Tables(0).Rows(0).Item("UPCART"), Precio_Proveedor, Wart.Tables(0).Rows(0).Item("IVAART"), Wart.Tables(0).Rows(0).Item("PV1ART"), Wart.Tables(0).Rows(0).Item("PROART"), Wart.Tables(0).Rows(0).Item("CODART"), Wart.Tables(0).Rows(0).Item("REDART"), Wart.Tables(0).Rows(0).Item("PV1ART"), 0, 0, 0, "N", Wart.Tables(0).Rows(0).Item("REDCALART"))
        Wart.Tables(0).Rows(0).Item("PV2ART") = Calcula_Margen("2", Wart.Tables(0).Rows(0).Item("MG2ART"), Wart.Tables(0).Rows(0).Item("UPCART"), Precio_Proveedor, Wart.Tables(0).Rows(0).Item("IVAART"), Wart.Tables(0).Rows(0).Item("PV2ART"), Wart.Tables(0).Rows(0).Item("PROART"), Wart.Tables(0).Rows(0).Item("CODART"), Wart.Tables(0).Rows(0).Item("REDART"), Wart.Tables(0).Rows(0).Item("PV1ART"), 0, 0, 0, "N", Wart.Tables(0).Rows(0).Item("REDCALART"))
        Wart.Tables(0).Rows(0).Item("PV3ART") = Calcula_Margen("3", Wart.Tables(0).Rows(0).Item("MG3ART"), Wart.Tables(0).Rows(0).Item("UPCART"), Precio_Proveedor, Wart.Tables(0).Rows(0).Item("IVAART"), Wart.Tables(0).Rows(0).Item("PV3ART"), Wart.Tables(0).Rows(0).Item("PROART"), Wart.Tables(0).Rows(0).Item("CODART"), Wart.Tables(0).Rows(0).Item("REDART"), Wart.Tables(0).Rows(0).Item("PV1ART"), 0, 0, 0, "N", Wart.Tables(0).Rows(0).Item("REDCALART"))
        Wart.Tables(0).Rows(0).Item("PV4ART") = Calcula_Margen("4", Wart.Tables(0).Rows(0).Item("MG4ART"), Wart.Tables(0).Rows(0).Item("UPCART"), Precio_Proveedor, Wart.Tables(0).Rows(0).Item("IVAART"), Wart.Tables(0).Rows(0).Item("PV4ART"), Wart.Tables(0).Rows(0).Item("PROART"), Wart.Tables(0).Rows(0).Item("CODART"), Wart.Tables(0).Rows(0).Item("REDART"), Wart.Tables(0).Rows(0).Item("PV1ART"), 0, 0, 0, "N", Wart.Tables(0).Rows(0).Item("REDCALART"))
        Wart.Tables(0).Rows(0).Item("PV5ART") = Calcula_Margen("5", Wart.Tables(0).Rows(0).Item("MG5ART"), Wart.Tables(0).Rows(0).Item("UPCART"), Precio_Proveedor, Wart.Tables(0).Rows(0).Item("IVAART"), Wart.Tables(0).Rows(0).Item("PV5ART"), Wart.Tables(0).Rows(0).Item("PROART"), Wart.Tables(0).Rows(0).Item("CODART"), Wart.Tables(0).Rows(0).Item("REDART"), Wart.Tables(0).Rows(0).Item("PV1ART"), 0, 0, 0, "N", Wart.Tables(0).Rows(0).Item("REDCALART"))
        Wart.Tables(0).Rows(0).Item("PV6ART") = Calcula_Margen("6", Wart.Tables(0).Rows(0).Item("MG6ART"), Wart.Tables(0).Rows(0).Item("UPCART"), Precio_Proveedor, Wart.Tables(0).Rows(0).Item("IVAART"), Wart.Tables(0).Rows(0).Item("PV6ART"), Wart.Tables(0).Rows(0).Item("PROART"), Wart.Tables(0).Rows(0).Item("CODART"), Wart.Tables(0).Rows(0).Item("REDART"), Wart.Tables(0).Rows(0).Item("PV1ART"), 0, 0, 0, "N", Wart.Tables(0).Rows(0).Item("REDCALART"))
        ' ESTART gets "+" only when Nada returns True for its current value; otherwise the stored
        ' value is kept.
        If Nada(Wart.Tables(0).Rows(0).Item("ESTART"), False) Then Wart.Tables(0).Rows(0).Item("ESTART") = "+"
        Return Wart

    End Function
    Function Calcula_Margen(ByVal Que_Margen As String, ByVal Margen As Double, ByVal Coste As Double, ByVal Precio_Proveedor As Double,
                            ByVal Tiva As String, ByVal Pvp As Double, ByVal Pro As String, ByVal Art As String, ByVal Decimales As Integer,
                             ByVal Pv1Art As Double, ByVal Dt1Prm As Double, ByVal Dt2Prm As Double, ByVal Dt3Prm As Double,
                             ByVal AplicaDtsPRM As String, ByVal Redon_Llamada As Double) As Double
        Dim s As DataSet
        Dim w_Margen As Double
        Dim Iva As Double
        Dim Redondeo As Double
        Dim t, D1, D2 As Double
        Dim Reg As DataRow
        Dim Hay As Boolean
        Dim error_bd As Boolean
        Dim Precio_Venta As Double
        'Cuando viene el margen a 999.99 se pasa a calcular con el margen del Art o parámetro MG1....
        If Margen = 0 Or Margen = 999.99 Then
            ' Dots in the MGn parameter text are turned into commas before Valor converts it.
            w_Margen = Valor(Replace(Par("MG" & Que_Margen), ".", ","))
            ' When Nada rejects the fallback margin, the incoming Pvp is returned as it is, with
            ' no VAT multiplied in and no rounding.
            If Not Nada(w_Margen, True) Then
                Margen = w_Margen
            Else
                Return Pvp
            End If
        End If

        Precio_Venta = Pvp
        ' Iva stays 1 unless IVM is "S" and Tiva is "1", "2" or "3"; for example, IV1 = 21 gives
        ' 1.21, and any other Tiva means no VAT.
        Iva = 1
        If Par("IVM") = "S" Then
            If Tiva = "1" Then Iva = 1 + (Par("IV1")) / 100
            If Tiva = "2" Then Iva = 1 + (Par("IV2")) / 100
            If Tiva = "3" Then Iva = 1 + (Par("IV3")) / 100
        End If

        'pv1,2,3,4,5,6----------------------------------------------------------------------
        If Margen < 999 Then
            ' CALMG "2" marks up the supplier price, "3" marks up the supplier price after
            ' supplier and article discounts, "4" discounts from Pv1Art, and any other value marks
            ' up Coste.
            Select Case Par("CALMG" & Que_Margen)

                Case "2"

                    ' Example: supplier price 100 with margin 30 gives 130 before VAT.
                    Precio_Venta = Precio_Proveedor * (1 + Margen / 100)

                Case "3"

                    '% DESCUENTO PROVEEDOR
                    t = 0
                    '% DESCUENTO PROVEEDOR
                    s = Datos.Sel("SELECT DCOPRO, DPPPRO, DESPRO, DT1PRM, DT2PRM, DT3PRM " &
                                  "FROM PRO INNER JOIN PRM ON PRO.CODPRO = PRM.PROPRM WHERE CODPRO = " & Codigo_Numerico(Pro) & " AND ARTPRM = '" & Replace(Art, "'", "''") & "'", "", "", False, False, "", "", False)
                    If s.Tables(0).Rows.Count > 0 Then

                        Reg = s.Tables(0).Rows(0)
                        Hay = True
                        Version7.QuitarNulos(Reg, Hay, error_bd, "")
                        t = s.Tables(0).Rows(0).Item("DCOPRO")
                        D1 = s.Tables(0).Rows(0).Item("DPPPRO")
                        D2 = s.Tables(0).Rows(0).Item("DESPRO")

                        ' Example: supplier price 100, DCOPRO 10, DT1PRM 5, other discounts 0,
                        ' margin 20 gives 100 × 0.9 × 0.95 × 1.2 = 102.6.
                        Precio_Venta = Precio_Proveedor * (1 - t / 100) * (1 - s.Tables(0).Rows(0).Item("DT1PRM") / 100) * (1 - s.Tables(0).Rows(0).Item("DT2PRM") / 100) * (1 - s.Tables(0).Rows(0).Item("DT3PRM") / 100) * (1 + Margen / 100)

                    Else

                        ' With no article row, the caller's Dt1Prm to Dt3Prm are used; if the
                        ' supplier is also missing, t stays 0 and only those discounts and the
                        ' margin apply.
                        s = Datos.Sel("SELECT DCOPRO, DPPPRO, DESPRO FROM PRO WHERE CODPRO = " & Codigo_Numerico(Pro), "", "", False, False, "", "", False)
                        If s.Tables(0).Rows.Count > 0 Then
                            t = s.Tables(0).Rows(0).Item("DCOPRO")
                            D1 = s.Tables(0).Rows(0).Item("DPPPRO")
                            D2 = s.Tables(0).Rows(0).Item("DESPRO")
                        End If
                        Precio_Venta = Precio_Proveedor * (1 - t / 100) * (1 - Dt1Prm / 100) * (1 - Dt2Prm / 100) * (1 - Dt3Prm / 100) * (1 + Margen / 100)

                    End If
                    ' With AplicaDtsPRM "S", the price is computed again from the supplier
                    ' discount and the caller's discounts, whether or not an article row was
                    ' found.
                    If AplicaDtsPRM = "S" Then

                        s = Datos.Sel("SELECT DCOPRO, DPPPRO, DESPRO FROM PRO WHERE CODPRO = " & Codigo_Numerico(Pro), "", "", False, False, "", "", False)
                        If s.Tables(0).Rows.Count > 0 Then
                            t = s.Tables(0).Rows(0).Item("DCOPRO")
                            D1 = s.Tables(0).Rows(0).Item("DPPPRO")
                            D2 = s.Tables(0).Rows(0).Item("DESPRO")
                        End If
                        Precio_Venta = Precio_Proveedor * (1 - t / 100) * (1 - Dt1Prm / 100) * (1 - Dt2Prm / 100) * (1 - Dt3Prm / 100) * (1 + Margen / 100)
                    End If

                Case "4"

                    ' Example: Pv1Art 200 with margin 10 gives 180.
                    Precio_Venta = Pv1Art * (1 - Margen / 100)

                Case Else

                    Precio_Venta = Coste * (1 + Margen / 100)

            End Select

        Else
            ' 999.11 takes the supplier price and 999.12 takes the cost, unchanged; any other code
            ' leaves Precio_Venta at Pvp, which is still multiplied by Iva below.
            Select Case Margen

                Case 999.11

                    Precio_Venta = Precio_Proveedor
                Case 999.12
                    Precio_Venta = Coste
            End Select
        End If

        Precio_Venta *= Iva

        ' A Decimales of 0 falls back to the DEC parameter.
        If Decimales = 0 Then Decimales = Par("DEC")

        If SqlServer Then

            ' On SQL Server, rounding is done by the database function FN_REDONDEA with the price,
            ' the decimals, this level's REDPVPn parameter and Redon_Llamada.
            Dim Funcion = "SELECT DBO.FN_REDONDEA(" & Valor_Str(Precio_Venta) & "," & Decimales & ",'" & Par("REDPVP" & Que_Margen) & "', " & Valor_Str(Redon_Llamada) & ")"

            Precio_Venta = Datos.Sel(Funcion, "", "", False, False, "", "", False).Tables(0).Rows(0)(0)
        Else

            ' Local rounding uses a step of 10^-Decimales; for example, 2 gives 0.01, and a
            ' Decimales still 0 after the DEC fallback also gives 0.01.
            If Decimales = 0 Then
                Redondeo = 0.01
            Else
                Redondeo = 1 / 10 ^ Decimales
            End If
            Precio_Venta = F_Redon(Precio_Venta, Redondeo, False) : GoTo Margen_Aceptado

        End If

Margen_Aceptado:

        Return Precio_Venta

    End Function
    Private Function Codigo_Numerico(ByVal Codigo As String) As String
        ' Val reads the leading number and the invariant culture keeps a dot as the decimal
        ' separator, so "0012" becomes "12" and non-numeric text becomes "0" in the SQL.
        Return Val(Codigo).ToString(Globalization.CultureInfo.InvariantCulture)
    End Function
    ''' <summary>
    ''' Maps months 1–3, 4–6, 7–9 and 10–12 to "01" to "04"; the initial "00" is overwritten for any
    ''' valid Date.
    ''' </summary>
    Function Trimestre(ByVal Fecha As Date) As String
        Trimestre = "00"
        If Month(Fecha) >= 1 And Month(Fecha) <= 3 Then Trimestre = "01"
        If Month(Fecha) >= 4 And Month(Fecha) <= 6 Then Trimestre = "02"
        If Month(Fecha) >= 7 And Month(Fecha) <= 9 Then Trimestre = "03"
        If Month(Fecha) >= 10 And Month(Fecha) <= 12 Then Trimestre = "04"
    End Function
    Function Fecha_Ini_Trimestre(ByVal Trimestre As Short, ByVal Ejercicio As Integer, ByVal FecIniPeriodo As String, ByVal FecFinPeriodo As String) As String

        ' The period counts as a calendar year only when the start string begins "01/01" and the
        ' end string begins "31/12", compared as dd/MM text.
        If Mid(FecIniPeriodo, 1, 5) = "01/01" And Mid(FecFinPeriodo, 1, 5) = "31/12" Then

            Fecha_Ini_Trimestre = Fecha_Ini_Trimestre_AñoNatural(Trimestre, Ejercicio)

        Else

            Fecha_Ini_Trimestre = Fecha_Ini_Trimestre_EjercicioPartido(Trimestre, Ejercicio)

        End If

    End Function
    Function Fecha_Fin_Trimestre(ByVal Trimestre As Short, ByVal Ejercicio As Integer, ByVal FecIniPeriodo As String, ByVal FecFinPeriodo As String) As String

        If Mid(FecIniPeriodo, 1, 5) = "01/01" And Mid(FecFinPeriodo, 1, 5) = "31/12" Then

            Fecha_Fin_Trimestre = Fecha_Fin_Trimestre_AñoNatural(Trimestre, Ejercicio)

        Else

            Fecha_Fin_Trimestre = Fecha_Fin_Trimestre_EjercicioPartido(Trimestre, Ejercicio)

        End If
    End Function
    Function Fecha_Ini_Trimestre_AñoNatural(ByVal Trimestre As Short, ByVal Ejercicio As Integer) As String

        ' Example: quarter 3 gives day 01 and month 1 + 2 × 3 = 07 of Ejercicio.
        Return Format(Dia_Ini_Par(), "00") & "/" & Format(1 + (Trimestre - 1) * 3, "00") & "/" & Ejercicio

    End Function
    Function Fecha_Fin_Trimestre_AñoNatural(ByVal Trimestre As Short, ByVal Ejercicio As Integer) As String

        Dim Ultimo As Integer

        ' The quarter's last month is 3 × Trimestre, so quarter 2 ends on the last day of month
        ' 06.
        Ultimo = Ultimo_dia(3 + (Trimestre - 1) * 3, Ejercicio)
        Return Format(Ultimo, "00") & "/" & Format(3 + (Trimestre - 1) * 3, "00") & "/" & Ejercicio

    End Function
    Function Fecha_Ini_Trimestre_EjercicioPartido(ByVal Trimestre As Short, ByVal Ejercicio As Integer) As String

        Dim Mes As Short

        ' Quarters count from the fiscal start month; with MES 7, quarter 3 gives month 13, which
        ' wraps to month 1 of Ejercicio + 1.
        Mes = Mes_Ini_Par() + (Trimestre - 1) * 3

        If Mes > 12 Then
            Mes = Mes - 12
            Ejercicio += 1
        End If
        Return Format(Dia_Ini_Par(), "00") & "/" & Format(Mes, "00") & "/" & Ejercicio

    End Function
    Function Fecha_Fin_Trimestre_EjercicioPartido(ByVal Trimestre As Short, ByVal Ejercicio As Integer) As String

        Dim Mes As Integer
        Dim ultimo As Integer

        ' The end month is two months after the quarter's start; with MES 7, quarter 2 gives 11
        ' and quarter 3 gives 15, which wraps to 3 of the next year.
        Mes = Format(2 + Mes_Ini_Par() + (Trimestre - 1) * 3, "00")

        If Mes > 12 Then
            Mes = Mes - 12
            Ejercicio += 1
        End If

        ultimo = Ultimo_dia(Mes, Ejercicio)

        Return Format(ultimo, "00") & "/" & Format(Mes, "00") & "/" & Ejercicio

    End Function
    Function Fecha_Ini_Ejercicio_Anterior() As String
        ' Same day and month as the current fiscal start, one year earlier.
        Fecha_Ini_Ejercicio_Anterior = Format(Dia_Ini_Par(), "00") & "/" & Format(Mes_Ini_Par(), "00") & "/" & Ano_Ini_Par() - 1

    End Function

    Function Fecha_Ini_Ejercicio() As String
        Fecha_Ini_Ejercicio = Format(Dia_Ini_Par(), "00") & "/" & Format(Mes_Ini_Par(), "00") & "/" & Ano_Ini_Par()
    End Function
    Function Fecha_Fin_Ejercicio() As String
        Fecha_Fin_Ejercicio = Format(Dia_Fin_Par(), "00") & "/" & Format(Mes_Fin_Par(), "00") & "/" & Ano_Fin_Par()
    End Function
    Function Dia_Ini_Par() As Short

        Dia_Ini_Par = 1

    End Function
    Function Dia_Fin_Par() As Short

        ' The fiscal year ends on the last day of its end month, taken in the end year.
        Dia_Fin_Par = Ultimo_dia(Mes_Fin_Par(), Ano_Fin_Par())

    End Function
    Function Mes_Ini_Par() As Short

        Dim Mes As Short

        Mes = Val(Par("MES"))

        ' A MES value outside 1 to 12, including non-numeric text read as 0, makes the fiscal year
        ' start in January.
        If Mes < 1 Or Mes > 12 Then
            Mes_Ini_Par = 1
        Else
            Mes_Ini_Par = Mes
        End If

    End Function
    Function Mes_Fin_Par() As Short

        Dim Mes As Short

        Mes = Val(Par("MES"))

        ' The end month is the month before MES; MES 1 or an invalid value gives December.
        If Mes < 2 Or Mes > 12 Then
            Mes_Fin_Par = 12
        Else
            Mes_Fin_Par = Mes - 1
        End If
    End Function
    Function Ano_Ini_Par() As Short

        Ano_Ini_Par = Val(Par("ANO"))

    End Function
    Function Ano_Fin_Par() As Short

        ' A year starting in January ends in the same ANO; any later start month ends in ANO + 1.
        If Mes_Ini_Par() = 1 Then
            Ano_Fin_Par = Val(Par("ANO"))
        Else
            Ano_Fin_Par = Val(Par("ANO")) + 1
        End If

    End Function

End Module
