Imports Prinerex

' Module Version7: its rules as the program calls them (without a database: the
' document tables are passed in memory; lookups that need one come back empty).
Public Class Version7Tests

    Public Sub New()
        Comun_Publico.Avisa_Error = False
        Comun_Publico.Par_Tab = Nothing
        Comun_Publico.SqlServer = False
    End Sub

    Private Function Tabla(Nombre As String, ParamArray Columnas() As String) As DataTable
        Dim T As New DataTable(Nombre)
        For Each C In Columnas
            If C.StartsWith("KOU") Or C.StartsWith("IVA") Or C.StartsWith("REQ") Or C.StartsWith("COD") Then
                T.Columns.Add(C, GetType(String))
            Else
                T.Columns.Add(C, GetType(Double))
            End If
        Next
        Return T
    End Function

    ' A line's total is the rule of the _RESTRICCIONES_TOTLINEA check: units × price with the three
    ' discounts plus the rate per unit, kilos in place of units for KOU "K", CAN/PES × UPC for DMO;
    ' size lines add their sizes.
    <Fact>
    Public Sub Total_Linea_Sigue_La_Regla_De_La_Restriccion()
        Dim Dac As DataTable = Tabla("DAC", "CODDAC", "CANDAC", "UNIDAC", "PREDAC", "DT1DAC", "DT2DAC", "DT3DAC", "KOUDAC", "PESDAC", "TASADAC")
        Dim L As DataRow = Dac.NewRow
        L("CODDAC") = "A1" : L("CANDAC") = 10 : L("UNIDAC") = 0 : L("PREDAC") = 2.5 : L("DT1DAC") = 10 : L("KOUDAC") = "U" : L("TASADAC") = 0.1
        Assert.Equal(23.5, Version7.Total_Linea(L, "DAC", 2))
        Assert.Equal(23.5, Version7.Total_Linea(L))

        L("UNIDAC") = 2
        Assert.Equal(46.0, Version7.Total_Linea(L, "DAC", 2))

        L("KOUDAC") = "K" : L("PESDAC") = 2.5 : L("PREDAC") = 4 : L("DT1DAC") = DBNull.Value : L("DT2DAC") = 50 : L("TASADAC") = DBNull.Value
        Assert.Equal(5.0, Version7.Total_Linea(L, "DAC", 2))

        Dim Dmo As DataTable = Tabla("DMO", "CODDMO", "CANDMO", "PESDMO", "UPCDMO", "KOUDMO")
        Dim M As DataRow = Dmo.NewRow
        M("CODDMO") = "A1" : M("CANDMO") = 3 : M("PESDMO") = 12.5 : M("UPCDMO") = 2 : M("KOUDMO") = "U"
        Assert.Equal(6.0, Version7.Total_Linea(M, "DMO", 2))
        M("KOUDMO") = "K"
        Assert.Equal(25.0, Version7.Total_Linea(M, "DMO", 2))

        Dim Ddctc As DataTable = Tabla("DDCTC", "C01DDCTC", "C02DDCTC", "C03DDCTC", "PREDDCTC", "DT1DDCTC")
        Dim T As DataRow = Ddctc.NewRow
        T("C01DDCTC") = 2 : T("C03DDCTC") = 3 : T("PREDDCTC") = 10 : T("DT1DDCTC") = 10
        Assert.Equal(5.0, Version7.Cantidad_Linea_Tyc(T, "DDCTC"))
        Assert.Equal(45.0, Version7.Total_Linea_Tyc(T, "DDCTC"))
    End Sub

    ' The header totals come from its lines: each line goes to its VAT class (line, then article),
    ' header discounts chain, bases × rates give VAT and surcharge; with IVA "I" the lines already
    ' hold the VAT and the total stays theirs. A document that can't be read gives Nothing.
    <Fact>
    Public Sub Totales_De_Un_Documento_Desde_Sus_Lineas()
        Dim Cac As DataTable = Tabla("CAC", "IVACAC", "REQCAC", "DCOCAC", "DPPCAC", "DESCAC", "BRUCAC", "IDCCAC", "IDPCAC", "IDECAC",
                                     "BA1CAC", "BA2CAC", "IV1CAC", "IV2CAC", "RQ1CAC", "RQ2CAC", "BAICAC", "IIVCAC", "IRECAC", "TOTCAC")
        Dim Dac As DataTable = Tabla("DAC", "TOTDAC", "IVADAC", "IVA_ART")
        Dac.Rows.Add(100, "", "1")
        Dac.Rows.Add(50, "2", "1")
        Dac.Rows.Add(30, "", "2")

        Dim C As DataRow = Cac.NewRow
        C("IVACAC") = "S" : C("REQCAC") = "S" : C("DCOCAC") = 10 : C("DPPCAC") = 2
        C("IV1CAC") = 21 : C("IV2CAC") = 10 : C("RQ1CAC") = 5.2 : C("RQ2CAC") = 1.4
        Dim Columnas As String = Version7.Totales_Documento("E", C, "CAC", Dac, "DAC")
        Assert.Equal(180.0, C("BRUCAC"))
        Assert.Equal(18.0, C("IDCCAC"))
        Assert.Equal(3.24, C("IDPCAC"))
        Assert.Equal(88.2, C("BA1CAC"))
        Assert.Equal(70.56, C("BA2CAC"))
        Assert.Equal(158.76, C("BAICAC"))
        Assert.Equal(25.58, C("IIVCAC"))
        Assert.Equal(5.58, C("IRECAC"))
        Assert.Equal(189.92, C("TOTCAC"))
        Assert.Contains("TOTCAC", Columnas)

        Dac.Rows.Clear()
        Dac.Rows.Add(121, "1", "")
        Dac.Rows.Add(0.01, "1", "")
        C = Cac.NewRow
        C("IVACAC") = "I" : C("REQCAC") = "N" : C("IV1CAC") = 21 : C("IV2CAC") = 10
        Version7.Totales_Documento("E", C, "CAC", Dac, "DAC")
        Assert.Equal(121.01, C("TOTCAC"))
        Assert.Equal(100.01, C("BA1CAC"))
        Assert.Equal(21.0, C("IIVCAC"))
        Assert.Equal(0.0, C("IRECAC"))

        C = Cac.NewRow
        C("IVACAC") = "N" : C("IV1CAC") = 21
        Version7.Totales_Documento("E", C, "CAC", Dac, "DAC")
        Assert.Equal(0.0, C("IIVCAC"))
        Assert.Equal(C("BAICAC"), C("TOTCAC"))

        Assert.Null(Version7.Actualiza_Totales_Doc("E", "ALB", "0", "999999"))
    End Sub

    ' Sales price: the customer's tariff picks PVn (an unknown tariff or an empty PVn falls back to
    ' PV1); the article's discount holds only inside its offer dates. Purchases without a supplier
    ' price take the article's cost.
    <Fact>
    Public Sub Precios_Por_Tarifa_Oferta_Y_Coste()
        Dim Precio As Object = Nothing, D1 As Object = Nothing, D2 As Object = Nothing, D3 As Object = Nothing, Of4 As Object = Nothing, Ofertado As Object = Nothing

        Version7.Precios("E", "A1", 1, 10, "15/03/2024", "", "ALB", 0, 1, 1, 10, 11, 12, 13, 14, 0, "1", 6, 15, "3", 0,
                         Precio, D1, D2, D3, Of4, Ofertado, "", "01/03/2024", "31/03/2024", 1, -1)
        Assert.Equal(12.0, CDbl(Precio))
        Assert.Equal(15.0, CDbl(D1))
        Assert.True(CBool(Ofertado))

        Version7.Precios("E", "A1", 1, 10, "15/04/2024", "", "ALB", 0, 1, 1, 10, 11, 12, 13, 14, 0, "1", 6, 15, "6", 0,
                         Precio, D1, D2, D3, Of4, Ofertado, "", "01/03/2024", "31/03/2024", 1, -1)
        Assert.Equal(10.0, CDbl(Precio))
        Assert.Equal(0.0, CDbl(D1))
        Assert.False(CBool(Ofertado))

        Version7.Precios("E", "A1", 1, 10, "15/04/2024", "", "ALB", 0, 1, 1, 10, 11, 12, 13, 14, 0, "1", 6, 15, "9", 0,
                         Precio, D1, D2, D3, Of4, Ofertado, "", "", "", 1, -1)
        Assert.Equal(10.0, CDbl(Precio))
        Assert.Equal(15.0, CDbl(D1))
        Assert.False(CBool(Ofertado))

        Version7.Precios("R", "A1", 1, 20, "15/04/2024", "", "CAP", 0, 20, 1, 10, 11, 12, 13, 14, 0, "1", 6, 15, "", "",
                         Precio, D1, D2, D3, Of4, Ofertado, "", "", "", 1, -1)
        Assert.Equal(6.0, CDbl(Precio))
        Assert.Equal(0.0, CDbl(D1))
    End Sub

    ' A lot without lot parameters is the line date as yymmdd (the day when no date is given).
    <Fact>
    Public Sub Calcula_Lote_Por_La_Fecha()
        Assert.Equal("240315", Version7.Calcula_Lote("CAP", "DAP", "ALB", "0", 1, "A1", 20, "", "15/03/2024"))
        Assert.Equal(Format(Date.Today, "yyMMdd"), Version7.Calcula_Lote("CFA", "DF2", "FAB", "0", 1, "A1", 20, "", "no es fecha"))
    End Sub

End Class
