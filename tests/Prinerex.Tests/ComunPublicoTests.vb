Imports Prinerex

' Module Comun_Publico: the trace log and the shared rules of issue 6, as the program calls them.
Public Class ComunPublicoTests

    ' DEPURA-FIC: Main starts DEPURA.TXT and every Depura call adds its line; with the flags off
    ' nothing is written, and no file appears.
    <Fact>
    Public Sub Depura_Escribe_Solo_Con_Depura_Fic()
        Comun_Publico.WsofysPath = Carpeta_Nueva("depura")
        Dim Fichero As String = Comun_Publico.WsofysPath & "\DEPURA.TXT"
        Comun_Publico.Depura_Men = False

        Comun_Publico.Depura_Fic = False
        Comun_Publico.Depura("ANTES DE ACTIVAR")
        Assert.False(File.Exists(Fichero))

        Comun_Publico.Depura_Fic = True
        Comun_Publico.Inicia_Depura()
        Comun_Publico.Depura("AccesoDatos: SELECT 1", False)
        Comun_Publico.Depura("Fin de inicio")
        Comun_Publico.Depura_Fic = False
        Comun_Publico.Depura("YA DESACTIVADA", False)

        Dim Texto As String = File.ReadAllText(Fichero)
        Assert.Contains("AccesoDatos: SELECT 1", Texto)
        Assert.Contains("Fin de inicio", Texto)
        Assert.DoesNotContain("ANTES DE ACTIVAR", Texto)
        Assert.DoesNotContain("YA DESACTIVADA", Texto)
    End Sub

    ' The |CONFIG line of CONFIG.TXT: this machine's name becomes (local) as on SOFYSSQL lines;
    ' a line with nothing to change, or without its five fields, comes back as it was.
    <Fact>
    Public Sub Cambiazo_CONFIG_Reescribe_El_Servidor_De_La_Linea()
        Dim Maquina As String = Environment.MachineName
        Assert.Equal("SQLSERVER|(local)\SQLEXPRESS|CONFIG|sa|clave|CONFIG LOCAL",
                     Comun_Publico.Cambiazo_CONFIG("SQLSERVER|(" & Maquina & ")\SQLEXPRESS|CONFIG|sa|clave|CONFIG LOCAL"))
        Assert.Equal("SQLSERVER|127.0.0.1,1433|CONFIG|sa|clave", Comun_Publico.Cambiazo_CONFIG("SQLSERVER|127.0.0.1,1433|CONFIG|sa|clave"))
        Assert.Equal("SQLSERVER|(" & Maquina & ")|CONFIG", Comun_Publico.Cambiazo_CONFIG("SQLSERVER|(" & Maquina & ")|CONFIG"))
    End Sub

End Class
