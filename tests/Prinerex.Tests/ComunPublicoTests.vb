Imports Prinerex

' Module Comun_Publico: the trace log and the shared rules of issue 6, as the program calls them.
Public Class ComunPublicoTests

    Private Function Carpeta_Nueva(Nombre As String) As String
        Dim Ruta As String = Path.Combine(Path.GetTempPath(), "cp6_" & Nombre & "_" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(Ruta)
        Return Ruta
    End Function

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

    ' Printing: a listing named after an XML table (L and two digits) takes Ds_Comun.
    <Theory>
    <InlineData("C:\SOFYSDAT\EMP1\L06TARIFA.RPT", True)>
    <InlineData("l68.rdl", True)>
    <InlineData("CAC_010.RPT", False)>
    <InlineData("C:\L06\LISTADO.RPT", False)>
    <InlineData("", False)>
    Public Sub Listado_Es_Xml_Por_El_Nombre_Del_Fichero(Listado As String, Esperado As Boolean)
        Assert.Equal(Esperado, Comun_Publico.Listado_Es_Xml(Listado))
    End Sub

    ' Update folders and company lists: the folders matching the pattern, full paths from index 1;
    ' a missing folder gives an empty list.
    <Fact>
    Public Sub Directorios_Lista_Las_Carpetas_Del_Patron()
        Dim Base As String = Carpeta_Nueva("dirs") & "\"
        Directory.CreateDirectory(Base & "ZACT7")
        Directory.CreateDirectory(Base & "ZACT7.ANT")
        Directory.CreateDirectory(Base & "OTRA")
        File.WriteAllText(Base & "ZACT7.TXT", "")

        Dim Lista() As String = Comun_Publico.Directorios(Base & "ZACT7*", Base)
        Assert.Equal(2, UBound(Lista))
        Assert.Equal(Base & "ZACT7", Lista(1))
        Assert.Equal(Base & "ZACT7.ANT", Lista(2))
        Assert.Equal(3, UBound(Comun_Publico.Directorios(Mid(Base, 1, Len(Base) - 1))))
        Assert.Equal(0, UBound(Comun_Publico.Directorios(Base & "NO_EXISTE")))
        Assert.Equal("ZACT7", Comun_Publico.Nombre_Fichero(Lista(1)))
        Assert.Equal(Base, Comun_Publico.Path_Fichero(Lista(1)))
    End Sub

    ' Scale files: EAN-13 check digit and COBOL fixed-width numbers.
    <Fact>
    Public Sub Codigos_De_Balanza()
        Assert.True(Comun_Publico.Es_Ean13("4006381333931"))
        Assert.False(Comun_Publico.Es_Ean13("4006381333932"))
        Assert.False(Comun_Publico.Es_Ean13("400638133393"))
        Assert.False(Comun_Publico.Es_Ean13("40063813339A1"))
        Assert.Equal("001250", Comun_Publico.Formato_Cobol(12.5, 4, 2))
        Assert.Equal("0012,50", Comun_Publico.Formato_Cobol(12.5, 4, 2, ","))
        Assert.Equal("0000346", Comun_Publico.Formato_Cobol(3.456, 5, 2))
    End Sub

    ' Texts cut to the database column (DsTAM from SYSCOLUMNS); an unknown column gives -1.
    <Fact>
    Public Sub Lon_Campo_Lee_DsTAM()
        Dim T As New DataTable
        T.Columns.Add("NOMTXT", GetType(String))
        T.Columns.Add("LONG", GetType(Integer))
        T.Rows.Add("DESART", 40)
        Dim Anterior As DataSet = Comun_Publico.DsTAM
        Comun_Publico.DsTAM = New DataSet
        Comun_Publico.DsTAM.Tables.Add(T)

        Assert.Equal(40, Comun_Publico.Lon_Campo("desart"))
        Assert.Equal(-1, Comun_Publico.Lon_Campo("NOEXISTE"))
        Comun_Publico.DsTAM = Anterior
    End Sub

    ' First screen: the licence category is only read (type and special version); without one, nothing.
    <Fact>
    Public Sub Categoria_De_Licencia_Se_Lee_De_Cat_Prg()
        Comun_Publico.Cat_Prg = "FONT--A01"
        Assert.Equal("FONT", Comun_Publico.Cat_Prg_Tipo())
        Assert.Equal("01", Comun_Publico.Cat_Prg_Especial())
        Comun_Publico.Cat_Prg = Nothing
        Assert.Equal("", Comun_Publico.Cat_Prg_Tipo())
        Assert.Equal("", Comun_Publico.Cat_Prg_Especial())
    End Sub

End Class
