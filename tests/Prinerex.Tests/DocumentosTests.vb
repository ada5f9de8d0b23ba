Imports System.Reflection
Imports Prinerex

' Lists, grids and documents on the shipped screens (db/config.sql), opened as ScreensTests opens
' them. Past the licence gate the tests take the steps the load and the buttons take: Selecciona
' is the load's first read of the list, Buscar/Aceptar HER-BUS/HER-ACE, Altas HER-ALT,
' Inserta_Linea and Graba_Detalle a new line of a grid, Graba_Datos HER-GRA, Cancelar HER-CAN.
Public Class DocumentosTests

    Private Shared Function Codigos(F As FR_MANT, Columna As String) As String
        Dim Lista As DataSet = GetType(FR_MANT).GetField("ListaDs", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(F)
        Return String.Join(",", Lista.Tables(0).Rows.Cast(Of DataRow).Select(Function(R) Trim(R(Columna))))
    End Function

    ' The list read again (a second search) keeps its column styles and finds the rows of each
    ' condition; the first condition does not carry into the second.
    <Fact>
    Public Sub Busqueda_Repetida_Encuentra_Cada_Condicion()
        Using F As FR_MANT = ScreensTests.Abre("M-ART")
            ScreensTests.Paso(F, "Selecciona", False, "", "", "", "")
            ScreensTests.Paso(F, "Buscar")
            F.Texto("DESART").Text = "*NARANJA*"
            ScreensTests.Paso(F, "Aceptar", "", "", "")
            Assert.Equal("0002,0004", Codigos(F, "CODART"))
            ScreensTests.Paso(F, "Buscar")
            F.Texto("CODART").Text = "0002:0004"
            ScreensTests.Paso(F, "Aceptar", "", "", "")
            Assert.Equal("0002,0003,0004", Codigos(F, "CODART"))
        End Using
    End Sub

    ' A new delivery note with two lines is saved (its grid read again after each step) and found
    ' again with its lines.
    <Fact>
    Public Sub Albaran_Nuevo_Con_Dos_Lineas()
        Using F As FR_MANT = ScreensTests.Abre("M-CAC"), M As New Mensajes_Del_Programa
            ScreensTests.Paso(F, "Selecciona", False, "", "", "", "")
            ScreensTests.Paso(F, "Altas")
            F.Texto("NUMCAC").Text = "2"
            F.Texto("CLICAC").Text = "3"
            Dim G As Short = F.Gi("DAC")
            For Each Linea In {"1|0002|NARANJA VALENCIA KG|2|1,80|3,60", "2|0004|ZUMO DE NARANJA 1 L|1|1,95|1,95"}
                Dim V() As String = Linea.Split("|"c)
                ScreensTests.Paso(F, "Inserta_Linea", G)
                F.Texto("LINDAC").Text = V(0) : F.Texto("CODDAC").Text = V(1) : F.Texto("DESDAC").Text = V(2)
                F.Texto("CANDAC").Text = V(3) : F.Texto("PREDAC").Text = V(4) : F.Texto("TOTDAC").Text = V(5)
                ScreensTests.Paso(F, "Graba_Detalle", G, True, True)
            Next
            Assert.True(ScreensTests.Paso(F, "Graba_Datos", ""))
            ScreensTests.Paso(F, "Cancelar")
            ScreensTests.Paso(F, "Buscar")
            F.Texto("NUMCAC").Text = "2"
            ScreensTests.Paso(F, "Aceptar", "", "", "")
            F.Tab.SelectedIndex = 1
            Assert.Equal("3", Trim(F.Texto("CLICAC").Text))
            Assert.Equal("0002,0004", String.Join(",", ScreensTests.Lineas(F, "DAC").Rows.Cast(Of DataRow).Select(Function(R) Trim(R("CODDAC")))))
            Assert.Empty(M.Textos)
        End Using
    End Sub

End Class
