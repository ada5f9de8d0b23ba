Imports Prinerex

' Module Datos through the SQL Server stand-in (stubs/SqlServer, on MariaDB): Sel, Sql and Graba as the
' program calls them, on the company database (PRINEREX_EMPRESA, a SOFYSSQL.TXT line).
Public Class SqlServerTests

    Public Sub New()
        ' As an unattended run: no message box may stop a test.
        Comun_Publico.Ejecutando_Tarea = True
        Comun_Publico.Avisa_Error = False
        Comun_Publico.Depura_Men = False
        ' Graba takes the key columns from Clv, as the start loads it from CONFIG's FIC (CLI: CODCLI).
        Conecta_Empresa()
    End Sub

End Class
