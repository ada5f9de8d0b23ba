Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Data.SqlClient
Partial Module Comun_Publico

#Region "Funciones Locales"

    ''' <summary>
    ''' Returns a month number from 1 up to the month before today's; in January, 1.
    ''' </summary>
    Public Function Mes_demo() As Short
        Dim Mes As Short
        Dim generador As New Random
        Do
            ' Next Mod 12 yields 0 to 11; the loop retries until in range.
            Mes = generador.Next Mod 12

        Loop While Mes = 0 Or (Mes >= Date.Today.Month And Mes > 1)
        Return Mes
    End Function


#End Region

End Module
