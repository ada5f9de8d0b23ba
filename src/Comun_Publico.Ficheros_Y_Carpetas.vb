Imports System.Net.Mail

Partial Module Comun_Publico

    '------------------------------------------------------------------------------------------------------------
    '-- FICHEROS, CARPETAS Y NOMBRES
    '------------------------------------------------------------------------------------------------------------

    ''' <summary>
    ''' MkDir con barras "/", que valen en Windows y en Mono (la MkDir de Microsoft.VisualBasic en Mono
    ''' no traduce las "\" y crea una sola carpeta con ellas en el nombre); sirve a todo el programa.
    ''' </summary>
    Public Sub MkDir(ByVal Carpeta As String)
        FileSystem.MkDir(Replace(Carpeta, "\", "/"))
    End Sub

    ''' <summary>
    ''' True si existe el fichero que se nombra (un patrón con * o ? no nombra ninguno). La ruta se
    ''' completa antes, para que una relativa como "C:\SOFYSDAT\EMP1\X.RPT" se busque como tal.
    ''' </summary>
    Function Existe_fic(ByVal Fichero As String, Optional ByVal Avisa As Boolean = False) As Boolean
        If Not Nada(Fichero, False) AndAlso IO.File.Exists(IO.Path.GetFullPath(Fichero)) Then
            Existe_fic = True
        Else
            If Avisa Then
                MsgBox("AVISO: El fichero " & Fichero & " no existe")
            End If
            Existe_fic = False
        End If
    End Function

    ''' <summary>
    ''' El nombre tras la última barra: "C:\SOFYSDAT\EMP1" da "EMP1"; sin barra, el texto entero.
    ''' </summary>
    Function Nombre_Fichero(ByVal Fichero As String) As String
        Return Mid(Fichero, InStrRev(Fichero, "\") + 1)
    End Function

    ''' <summary>
    ''' La carpeta con su barra final: "C:\A\B.RPT" da "C:\A\"; sin barra, "".
    ''' </summary>
    Function Path_Fichero(ByVal Fichero As String) As String
        Return Mid(Fichero, 1, InStrRev(Fichero, "\"))
    End Function

    ''' <summary>
    ''' Carpetas que cumplen Patron, con su ruta completa desde el índice 1. Con un solo argumento
    ''' son todas las subcarpetas de esa carpeta; con Carpeta, las de Carpeta que casan con el
    ''' nombre de Patron ("X:\ZACT7*" en "X:\" da "X:\ZACT7", "X:\ZACT7.ANT"...).
    ''' </summary>
    Function Directorios(ByVal Patron As String, Optional ByVal Carpeta As String = "") As String()
        Dim Lista(0) As String
        Dim Nombres() As String

        If Carpeta = "" Then
            Carpeta = Patron
            Patron = "*"
        Else
            Patron = Nombre_Fichero(Patron)
        End If
        If Mid(Carpeta, Len(Carpeta), 1) <> "\" Then Carpeta = Carpeta & "\"
        If Not Existe_dir(Carpeta, False) Then Return Lista

        Nombres = IO.Directory.GetDirectories(Replace(Carpeta, "\", "/"), Patron)
        Array.Sort(Nombres)
        For Each Dir_Hallado As String In Nombres
            ReDim Preserve Lista(UBound(Lista) + 1)
            Lista(UBound(Lista)) = Carpeta & IO.Path.GetFileName(Dir_Hallado)
        Next
        Return Lista
    End Function

    ''' <summary>
    ''' Cambia las vocales acentuadas o con diéresis por las simples; la Ñ se queda.
    ''' </summary>
    Function Quita_Acentos(ByVal Texto As String) As String
        Dim Con As String = "ÁÉÍÓÚÀÈÌÒÙÄËÏÖÜÂÊÎÔÛáéíóúàèìòùäëïöüâêîôû"
        Dim Sin As String = "AEIOUAEIOUAEIOUAEIOUaeiouaeiouaeiouaeiou"
        Dim I As Integer
        For I = 1 To Len(Con)
            Texto = Replace(Texto, Mid(Con, I, 1), Mid(Sin, I, 1))
        Next
        Return Texto
    End Function

    ''' <summary>
    ''' Diálogo Guardar como. Devuelve el fichero elegido, o Fichero tal cual si se cancela.
    ''' </summary>
    Function Grabar_Como(ByVal Descripcion As String, ByVal Patron As String, ByVal Carpeta As String, ByVal Titulo As String, ByVal Fichero As String) As String
        Dim Dialogo As New SaveFileDialog
        Dialogo.Filter = Descripcion & "|" & Patron
        Dialogo.InitialDirectory = Carpeta
        Dialogo.Title = Titulo
        Dialogo.FileName = Nombre_Fichero(Fichero)
        Dialogo.OverwritePrompt = False
        If Dialogo.ShowDialog() = DialogResult.OK Then Fichero = Dialogo.FileName
        Dialogo.Dispose()
        Return Fichero
    End Function

    '------------------------------------------------------------------------------------------------------------
    '-- CAMPOS Y CÓDIGOS
    '------------------------------------------------------------------------------------------------------------

    ''' <summary>
    ''' Longitud del campo en la base de datos (la más larga con ese nombre, de DsTAM, que Carga_Cfg
    ''' llena de SYSCOLUMNS); -1 si no se conoce.
    ''' </summary>
    Function Lon_Campo(ByVal Campo As String) As Integer
        If DsTAM Is Nothing OrElse DsTAM.Tables.Count = 0 Then Return -1
        Dim Filas() As DataRow = DsTAM.Tables(0).Select("NOMTXT = '" & Replace(UCase(Campo), "'", "''") & "'")
        If UBound(Filas) = -1 Then Return -1
        Return Valor(Filas(0)(1))
    End Function

    ''' <summary>
    ''' Número en campo fijo a lo COBOL: Enteros cifras y Decimales cifras, con ceros a la izquierda
    ''' y sin coma (Separador la pone entre ambas partes). 12,5 con (4, 2) da "001250". Un negativo
    ''' lleva "-" en la primera posición.
    ''' </summary>
    Function Formato_Cobol(ByVal Numero As Double, ByVal Enteros As Integer, ByVal Decimales As Integer, Optional ByVal Separador As String = "") As String
        Dim Cifras As String
        Cifras = CStr(CLng(Math.Round(Math.Abs(Numero) * 10 ^ Decimales, MidpointRounding.AwayFromZero)))
        If Len(Cifras) < Enteros + Decimales Then Cifras = New String("0"c, Enteros + Decimales - Len(Cifras)) & Cifras
        Cifras = Right(Cifras, Enteros + Decimales)
        If Numero < 0 Then Cifras = "-" & Mid(Cifras, 2)
        If Separador <> "" Then Cifras = Mid(Cifras, 1, Enteros) & Separador & Mid(Cifras, Enteros + 1)
        Return Cifras
    End Function

    ''' <summary>
    ''' True si Codigo son 13 cifras y la última es el dígito de control EAN-13 de las doce primeras.
    ''' </summary>
    Function Es_Ean13(ByVal Codigo As Object) As Boolean
        Dim Txt As String = Trim(Cadena(Codigo))
        Dim Suma As Integer = 0
        Dim I As Integer
        ' Un UPC-A de 12 cifras es el EAN-13 con un cero delante.
        If Len(Txt) = 12 Then Txt = "0" & Txt
        If Len(Txt) <> 13 Then Return False
        For I = 1 To 13
            If Not Char.IsDigit(Txt, I - 1) Then Return False
        Next
        For I = 1 To 12
            If I Mod 2 = 0 Then Suma = Suma + Val(Mid(Txt, I, 1)) * 3 Else Suma = Suma + Val(Mid(Txt, I, 1))
        Next
        Return (10 - Suma Mod 10) Mod 10 = Val(Mid(Txt, 13, 1))
    End Function

    '------------------------------------------------------------------------------------------------------------
    '-- CORREO
    '------------------------------------------------------------------------------------------------------------

    ''' <summary>
    ''' Envía un correo por el servidor SMTP dado ("servidor" o "servidor:puerto"). "#NL#" en el
    ''' texto es un salto de línea; Adjuntos, ficheros separados por ";"; Html "S" lo manda como
    ''' HTML. Con Password entra en el servidor como Usuario. Devuelve False si no se pudo enviar.
    ''' </summary>
    Function Enviar_Email(ByVal Destino As String, ByVal Asunto As String, ByVal Texto As String, ByVal Remitente As String,
                          ByVal Servidor As String, ByVal Adjuntos As String, ByVal Html As String,
                          ByVal Usuario As String, ByVal Password As String) As Boolean
        Dim Correo As New MailMessage
        Dim Cliente As SmtpClient
        Try
            Correo.From = New MailAddress(Remitente)
            For Each Dir_Destino As String In Split(Replace(Destino, ",", ";"), ";")
                If Trim(Dir_Destino) <> "" Then Correo.To.Add(Trim(Dir_Destino))
            Next
            ' Sin destinatario no se envía, como hace SmtpClient en Windows.
            If Correo.To.Count = 0 Then Throw New InvalidOperationException("Debe especificarse un destinatario.")
            Correo.Subject = Asunto
            ' Replace da Nothing con un texto vacío, y un correo con adjuntos necesita cuerpo.
            Correo.Body = Replace(Texto, "#NL#", vbCrLf) & ""
            Correo.IsBodyHtml = (Html = "S")
            For Each Adjunto As String In Split(Adjuntos, ";")
                If Trim(Adjunto) <> "" Then Correo.Attachments.Add(New Attachment(Trim(Adjunto)))
            Next
            If InStr(Servidor, ":") > 0 Then
                Cliente = New SmtpClient(Mid(Servidor, 1, InStr(Servidor, ":") - 1), Val(Mid(Servidor, InStr(Servidor, ":") + 1)))
            Else
                Cliente = New SmtpClient(Servidor)
            End If
            If Password <> "" Then Cliente.Credentials = New Net.NetworkCredential(Usuario, Password)
            Cliente.Send(Correo)
            Correo.Dispose()
            Depura("EMAIL enviado a " & Destino & ": " & Asunto, False)
            Return True
        Catch ex As Exception
            Correo.Dispose()
            Depura("### Error EMAIL ### " & Destino & ": " & ex.Message, False)
            If Not Ejecutando_Tarea Then MsgBox("AVISO: No se pudo enviar el correo a " & Destino & vbCrLf & ex.Message)
            Return False
        End Try
    End Function

End Module
