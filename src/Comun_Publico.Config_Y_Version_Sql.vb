Partial Module Comun_Publico

    '------------------------------------------------------------------------------------------------------------
    '-- CONFIGURACIÓN: LÍNEA |CONFIG, CONFIGCLI, CATEGORÍA DE LICENCIA Y VERSIÓN DEL SERVIDOR
    '------------------------------------------------------------------------------------------------------------

    ''' <summary>
    ''' Prepara la línea |CONFIG de CONFIG.TXT antes de conectar con ella, como se hace con las de
    ''' SOFYSSQL.TXT: el servidor "(nombre de esta máquina)" pasa a "(local)" (Servidor_Ok) y una
    ''' contraseña guardada con "##" se pasa por Des_Catalogo_Usuario_Password con su catálogo.
    ''' Una línea sin los cinco campos SQLSERVER|servidor|catálogo|usuario|contraseña vuelve igual.
    ''' </summary>
    Public Function Cambiazo_CONFIG(ByVal Linea As String) As String
        Dim Partes() As String = Get_Campos(Linea)
        Dim Cambiada As Boolean = False

        If UBound(Partes) < 5 Then Return Linea
        If Servidor_Ok(Partes(2)) <> Partes(2) Then
            Partes(2) = Servidor_Ok(Partes(2))
            Cambiada = True
        End If
        If Mid(Partes(5), 1, 2) = "##" Then
            Partes(5) = Des_Catalogo_Usuario_Password(Partes(3), Partes(5))
            Cambiada = True
        End If
        If Not Cambiada Then Return Linea
        Return String.Join("|", Partes, 1, UBound(Partes))
    End Function

    ''' <summary>
    ''' Toma la configuración de pantallas del CONFIGCLI del servidor virtual de Braletro, el mismo
    ''' que usa la descarga de ficheros de CONFIGCLI (Datos.Campos_Prohibidos_ConfigCLI) cuando no hay CONFIG propio.
    ''' </summary>
    Public Sub Usa_CONFIGCLI_ServidorVirtual()
        Glo_Dns_Config = "dbserver.example,1433"
        Config_ConnSql = Genera_Cnn("SQLSERVER|" & Glo_Dns_Config & "|CONFIGCLI|userconfigcli|<password>|CONFIGCLI SERVIDOR VIRTUAL", "")
        Config_Sql = True
        Depura("Configuración desde CONFIGCLI del servidor virtual " & Glo_Dns_Config, False)
    End Sub

    ''' <summary>
    ''' Descarga CONFIGCLI.BAK a WSOFYS-7 y lo restaura como base de datos CONFIGCLI en el servidor
    ''' de la empresa (ficheros C:\SQLDATOS\CONFIGCLI_DATA.mdf y _LOG.ldf). IdPanta -1 sin pantalla.
    ''' </summary>
    Public Sub Carga_Config_bak(ByVal IdPanta As Short)
        Dim Bak As String = AppDrive & "\WSOFYS-7\CONFIGCLI.BAK"
        Dim FtpError As Boolean

        If IdPanta > 0 Then
            Forms(IdPanta).Panta.Msg1.Text = "Descargando CONFIGCLI.BAK"
            Application.DoEvents()
        End If
        Cursor.Current = Cursors.WaitCursor
        FtpBraletro.Get_Fic("CONFIGCLI.BAK", Bak, "ftp.braletro.example", "/wsofys-7", FtpError, True)
        If FtpError Or Not Existe_fic(Bak, False) Then
            MsgBox("AVISO: No se pudo descargar " & Bak)
            Exit Sub
        End If

        If IdPanta > 0 Then
            Forms(IdPanta).Panta.Msg1.Text = "Restaurando CONFIGCLI"
            Application.DoEvents()
        End If
        If Sql_Valores(Genera_Cnn("SQLSERVER|" & Glo_Dns & "||" & Glo_SqlUser & "|" & Glo_SqlPass, ""),
                       "RESTORE DATABASE CONFIGCLI FROM DISK = @P1 WITH REPLACE, MOVE 'CONFIGCLI_DATA' TO @P2, MOVE 'CONFIGCLI_LOG' TO @P3",
                       Bak, "C:\SQLDATOS\CONFIGCLI_DATA.mdf", "C:\SQLDATOS\CONFIGCLI_LOG.ldf") Then
            Depura("Restaurado CONFIGCLI desde " & Bak, False)
        End If
        Cursor.Current = Cursors.Arrow
    End Sub

    ''' <summary>
    ''' Tipo de programa de la categoría de licencia Cat_Prg (sus cuatro primeras letras: "CGPT" en
    ''' "CGPT--T00"). Sólo la lee.
    ''' </summary>
    Public Function Cat_Prg_Tipo() As String
        Return Mid(Cadena(Cat_Prg), 1, 4)
    End Function

    ''' <summary>
    ''' Versión especial de la categoría de licencia Cat_Prg (sus dos últimas cifras: "00" en
    ''' "CGPT--T00"). Sólo la lee.
    ''' </summary>
    Public Function Cat_Prg_Especial() As String
        Return Mid(Cadena(Cat_Prg), 8, 2)
    End Function

    ' Versión principal del SQL Server de cada conexión ya consultada (9 = 2005, 10 = 2008, 11 = 2012,
    ' 12 = 2014...).
    Private Versiones_Servidor As New Collection

    Friend Function Version_Servidor(ByVal Cnn As String) As Integer
        Dim Ds As DataSet
        Dim Avisa_Ant As Boolean = Avisa_Error

        If Not SqlServer And InStr(Cnn, "Catalog=") = 0 Then Return 0
        If Not Versiones_Servidor.Contains(Cnn) Then
            Avisa_Error = False
            Ds = Sel("SELECT CAST(SERVERPROPERTY('ProductVersion') AS VARCHAR(20))", "", Cnn, False, False, "", "", False)
            Avisa_Error = Avisa_Ant
            If Ds.Tables.Count = 0 OrElse Ds.Tables(0).Rows.Count = 0 Then
                Versiones_Servidor.Add(0, Cnn)
            Else
                Versiones_Servidor.Add(CInt(Val(Cadena(Ds.Tables(0).Rows(0)(0)))), Cnn)
            End If
        End If
        Return Versiones_Servidor(Cnn)
    End Function

    ''' <summary>
    ''' True si el servidor de Cnn (la empresa si va vacía) es SQL Server 2005 o posterior.
    ''' </summary>
    Public Function Sql2005(Optional ByVal Cnn As String = "") As Boolean
        Return Version_Servidor(Cnn) >= 9
    End Function

    Public Function Sql2008(Optional ByVal Cnn As String = "") As Boolean
        Return Version_Servidor(Cnn) >= 10
    End Function

    Public Function Sql2012(Optional ByVal Cnn As String = "") As Boolean
        Return Version_Servidor(Cnn) >= 11
    End Function

    Public Function Sql2014(Optional ByVal Cnn As String = "") As Boolean
        Return Version_Servidor(Cnn) >= 12
    End Function

    '------------------------------------------------------------------------------------------------------------
    '-- LISTADOS
    '------------------------------------------------------------------------------------------------------------

    ''' <summary>
    ''' Un listado es XML cuando toma sus datos de Ds_Comun y no de la base de datos: su nombre de
    ''' fichero empieza por el de una tabla XML, "L" y dos cifras (L06, L11, L68..., cuyo esquema
    ''' escriben las rutinas en WSOFYS-7\Lnn.XSD).
    ''' </summary>
    Public Function Listado_Es_Xml(ByVal Listado As String) As Boolean
        Return UCase(Trim(Nombre_Fichero(Cadena(Listado)))) Like "L##*"
    End Function

    ''' <summary>
    ''' Descarga de memoria los listados Crystal (Rpts) y Report Builder (Rdls) ya cargados, para que
    ''' el siguiente uso los vuelva a leer del disco.
    ''' </summary>
    Public Sub Vacia_Listados_Ram()
        Dim I As Integer
        If Rpts IsNot Nothing Then
            For I = 1 To UBound(Rpts)
                If Rpts(I) IsNot Nothing Then
                    Rpts(I).Close()
                    Rpts(I).Dispose()
                End If
            Next
        End If
        ReDim Rpts(0)
        ReDim RptsCondicionFija(0)
        ReDim RptsCopias(0)
        ReDim Rdls(0)
    End Sub

End Module
