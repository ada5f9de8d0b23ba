' Copies photo and video files that arrive by email into per-order document folders on disk. The
' code logs on to an IMAP inbox and walks every message in order. It takes the order number from
' the digits in the subject and looks it up in table CPC. It then pulls a file name and the base64
' body out of each attachment or media body part, decodes the body and writes it into a folder
' built from the CPC row. Contador and Carga count new and already-present files across the whole
' run, and the message index is shared between reading a message and flagging it as Seen.
Imports MailKit.Net.Imap
Imports MimeKit
Imports MailKit
Imports System.IO
Imports IO = System.IO
Imports Prinerex.Comun_Publico
Imports Prinerex.Datos
Module EmailImap

    ''' <summary>
    ''' Runs interactively: progress, missing orders and errors are shown with MsgBox, which waits
    ''' for the user each time, while Depura gets a trace of each message analysed and each file
    ''' loaded. It needs parameters FOTOSCTA, FOTOSCLA and FOTOSSERV, the global Glo_Path, and a
    ''' working Datos.Sel connection.
    ''' </summary>
    Public Sub FotosTecnicos_Dorvarix()

        ' Cuenta y clave del correo de las fotos: parámetros FOTOSCTA y FOTOSCLA.
        Dim Cuenta As String = Par("FOTOSCTA")
        Dim Clave As String = Par("FOTOSCLA")
        Dim Servidor As String = ""
        Dim Mensaje As MimeMessage
        Dim Puerto As Integer
        Dim b As Boolean       'Boolean común
        Dim ContI As Short     'contador de iteraciones del mensaje
        Dim Cont As Short      'contador de iteraciones de bodyparts
        Dim CarpetaActiva As MailFolder    'carpeta de correo activa
        Dim Asunto As String, Campo As String, Dato As String
        Dim Donde As String, Que As String, Largo As Short, op As String, Hasta As Short, DatoCompleto As String
        Dim base64 As String, Nombre As String, sep As String = "", FichText As String
        Dim Ruta As String, Pedido As String
        Dim Extens As String
        Dim ImagenBinaria() As Byte
        Dim Car As Short
        Dim Ds_CPC01 As DataSet = Nothing
        Dim Pr_Error As Boolean
        Dim Contador As Short, Carga As Short
        Dim NoHayPedido As Boolean

        Contador = 0                'ficheros cargados con éxito
        Carga = 0                   'ficheros ya existían

        ' The split takes the text before the first colon as Host and the rest as Puerto; for
        ' "srv:993" that gives "srv" and 993. Without a colon the appended ":" is found at the
        ' end, so Host is the whole value and Val("") gives port 0.
        Dim Host As String
        ' Servidor IMAP del parámetro FOTOSSERV (servidor:puerto).
        Host = Mid(Par("FOTOSSERV"), 1, InStr(Par("FOTOSSERV") & ":", ":") - 1) : Puerto = Val(Mid(Par("FOTOSSERV"), InStr(Par("FOTOSSERV") & ":", ":") + 1))

        ' Both Using blocks dispose the client and the token source even if Connect, Authenticate
        ' or a GetMessage call throws, but such an exception is not caught here and ends the whole
        ' run.
        Using Cliente As New ImapClient()             'información extra

            Using Cancelacion As New Threading.CancellationTokenSource()

                ' El puerto 993 abre la conexión cifrada (TLS) desde el principio; los demás, sin cifrar.
                Cliente.Connect(Host, Puerto, Puerto = 993, Cancelacion.Token)
                Cliente.Authenticate(Cuenta, Clave, Cancelacion.Token)

                CarpetaActiva = Cliente.Inbox

                ' ReadWrite access is required because messages are later flagged as Seen on the
                ' server; a read-only open would make AddFlags fail.
                CarpetaActiva.Open(FolderAccess.ReadWrite, Cancelacion.Token)

                ' Modal box: processing of the inbox only starts after the user closes it.
                MsgBox("Total Emails cuenta : " & Cuenta & " = " & CarpetaActiva.Count)

                ' MENSAJES is the zero-based index in the open folder, used both to fetch the
                ' message and, at the end of the iteration, to flag it. Messages are never deleted
                ' or moved here, so the indexes stay valid for the whole loop.
                For MENSAJES As Short = 0 To CarpetaActiva.Count - 1
                    'Obtener el email
                    Mensaje = CarpetaActiva.GetMessage(MENSAJES, Cancelacion.Token)

                    'Filtramos por MENSAJES que nos interesen

                    b = False
                    ' Pr_Error is reset for each message; when it is True after the parts are
                    ' processed, the message is flagged Seen. Each part resets it again, so the
                    ' flag reflects the last part that went through the checks.
                    Pr_Error = False
                    ' The sender text is matched case-sensitively as a substring of the whole From
                    ' list, display names included.
                    If InStr(Mensaje.From.ToString, "fotostecnicos") > 0 Then b = True
                    If InStr(Mensaje.From.ToString, "tecnico.externo") > 0 Then b = True 'para que no pase por la bandeja del correo
                    If InStr(Mensaje.From.ToString, "mellaren") > 0 Then b = True 'viene de SAT
                    ' From here b is True, so every message is logged as analysed and goes on to
                    ' the attachment and body-part steps.
                    If Not b Then b = True

                    If b Then
                        Depura("Analizando email (rutina2) " & Mensaje.Subject & " de " & Mensaje.From.ToString, False)
                    Else
                        Depura("Descartando email (rutina2) " & Mensaje.Subject & " de " & Mensaje.From.ToString, False)
                    End If
                    'Como Asunto ponemos el número de aviso/parte 
                    Asunto = ""
                    ' Keeps only the digit characters of the subject, in order; "Parte 205/6951"
                    ' gives Asunto "2056951". An empty or digit-free subject leaves Asunto as "".
                    For ContI = 1 To Len(Mensaje.Subject)
                        If Mid(Mensaje.Subject, ContI, 1) >= "0" And Mid(Mensaje.Subject, ContI, 1) <= "9" Then
                            Asunto = Asunto & Mid(Mensaje.Subject, ContI, 1)
                        End If
                    Next
                    If Not b Then
                        'para los mail cuando hay un número con los ceros (ej pedido 2056951) que lo interprete y lo guarde
                        If Asunto <> "" Then
                            If IsNumeric(Asunto) Then
                                If CDbl(Asunto) > 2000000 And CDbl(Asunto) < 2999999 Then
                                    b = True
                                End If
                            End If
                        End If
                    End If
                    If b Then
                        'si el mensaje tiene adjunto
                        For Cont = 0 To Mensaje.Attachments.Count - 1
                            ' Only parts marked as attachments go through this name search and
                            ' store step; inline parts are handled by the body-part loop further
                            ' down.
                            If Mensaje.Attachments(Cont).IsAttachment Then

                                'Se hace una inspección para saber cuál es el nombre del archivo adjunto

                                Pr_Error = False
                                ' base64 holds the whole MIME entity as text (headers plus encoded
                                ' body). It is used for the name search, for the BASE64 test and
                                ' as input to Base64_de_DatoCompleto.
                                base64 = Mensaje.Attachments(Cont).ToString
                                ' Only the first header of the part is kept, so a name is found
                                ' here only if that header carries the name parameter.
                                DatoCompleto = Mensaje.Attachments(Cont).Headers(0).ToString
                                'Buscamos la última información del FileName

                                Nombre = ""
                                ' First try: a quoted name in the first header. With name="foto
                                ' 1.jpg", ContI points at name=", Hasta at the closing quote, and
                                ' Mid returns foto 1.jpg.
                                If Nombre = "" Then
                                    sep = "name="""  'buscamos primero con comillas
                                    ContI = InStr(DatoCompleto, sep)
                                    If ContI > 0 Then
                                        Hasta = InStr(ContI + Len(sep), DatoCompleto, """")
                                        Nombre = Mid(DatoCompleto, ContI + Len(sep), Hasta - ContI - Len(sep))
                                    End If
                                End If

                                ' Second try: an unquoted name, cut at the next ";" or at the end
                                ' of the header text, so name=foto.jpg with nothing after it gives
                                ' foto.jpg.
                                If Nombre = "" Then
                                    sep = "name="
                                    ContI = InStr(DatoCompleto, sep)
                                    If ContI > 0 Then
                                        Hasta = InStr(ContI + Len(sep), DatoCompleto, ";")
                                        If Hasta = 0 Then
                                            Hasta = Len(DatoCompleto) + 1
                                        End If
                                        Nombre = Mid(DatoCompleto, ContI + Len(sep), Hasta - ContI - Len(sep))
                                    End If
                                End If

                                ' Third and fourth tries search the full entity text, which also
                                ' includes headers after the first one.
                                If Nombre = "" Then
                                    sep = "name="""  'buscamos primero con comillas
                                    ContI = InStr(base64, sep)
                                    If ContI > 0 Then
                                        Hasta = InStr(ContI + Len(sep), base64, """")
                                        Nombre = Mid(base64, ContI + Len(sep), Hasta - ContI - Len(sep))
                                    End If
                                End If

                                If Nombre = "" Then
                                    'ahora buscamos otra forma
                                    sep = "name="
                                    ContI = InStr(base64, sep)
                                    If ContI > 0 Then
                                        ' When ".JPG" follows name=, the +4 keeps the extension,
                                        ' so name=abc.jpg gives abc.jpg; the search uses the
                                        ' upper-cased text, but Mid takes the original case.
                                        Hasta = InStr(ContI + Len(sep), UCase(base64), ".JPG")
                                        If Hasta > 0 Then
                                            Hasta = Hasta + 4
                                        Else
                                            Hasta = InStr(ContI + Len(sep), DatoCompleto, ";")
                                            If Hasta = 0 Then
                                                Hasta = Len(DatoCompleto) + 1
                                            End If
                                        End If
                                        If Hasta = 0 Then
                                            Hasta = Len(base64) + 1
                                        End If
                                        Nombre = Mid(base64, ContI + Len(sep), Hasta - ContI - Len(sep))
                                    End If
                                End If
                                ' Same search as above, but for video names ending in .mp4.
                                If Nombre = "" Then
                                    'ahora buscamos otra forma
                                    sep = "name="
                                    ContI = InStr(base64, sep)
                                    If ContI > 0 Then 'pueden ser más de uno
                                        Hasta = InStr(ContI + Len(sep), UCase(base64), ".MP4")
                                        If Hasta > 0 Then
                                            Hasta = Hasta + 4
                                        Else
                                            Hasta = InStr(ContI + Len(sep), DatoCompleto, ";")
                                            If Hasta = 0 Then
                                                Hasta = Len(DatoCompleto) + 1
                                            End If
                                        End If
                                        If Hasta = 0 Then
                                            Hasta = Len(base64) + 1
                                        End If
                                        Nombre = Mid(base64, ContI + Len(sep), Hasta - ContI - Len(sep))
                                    End If
                                End If

                                ' With no name found the order digits become the name, so a part
                                ' without any name stores as date_2056951 with no extension.
                                If Nombre = "" Then
                                    Nombre = Asunto
                                End If
                                ' Only the last path segment is kept, so a name carrying folders
                                ' cannot place the file outside Ruta.
                                Nombre = NombreFichero(Nombre)

                                'Hay adjunto
                                'Comprobar si el aviso asociado al adjunto está registrado
                                'Si no está presentado no podrá cargar nada
                                'si no se pudiera cargar el fichero se retornaría

                                NoHayPedido = True
                                ' When Valor gives zero for Asunto, no lookup is made and
                                ' NoHayPedido stays True, which blocks every store step below for
                                ' this part.
                                If Valor(Asunto) = 0 Then
                                    NoHayPedido = True
                                Else
                                    Dim Consulta2 As String : Dim Orden_SQL As String
                                    Dim Donde2 As String : Dim Casos_SQL As String : Dim Pr_Error3 As Boolean
                                    ' Asunto holds only digits here, so the query compares NUMCPC
                                    ' to a plain number. Ds_CPC01 is overwritten on each lookup
                                    ' and read only when this lookup returned rows.
                                    Consulta2 = "SELECT DOCCPC,TIPCPC,NUMCPC FROM CPC WHERE NUMCPC = " & Asunto
                                    Orden_SQL = "" : Donde2 = ""
                                    Pr_Error3 = False
                                    Ds_CPC01 = Datos.Sel(Consulta2, Orden_SQL, Donde2, Pr_Error3, False, "")
                                    ' Only the first returned row is used later, for DOCCPC and
                                    ' TIPCPC; extra rows with the same NUMCPC are ignored.
                                    If Ds_CPC01.Tables(0).Rows.Count > 0 Then NoHayPedido = False
                                End If

                                ' An empty subject gives no box here, but nothing is stored for it
                                ' either.
                                If NoHayPedido And Asunto <> "" Then
                                    MsgBox("EMAIL de : " & Mensaje.From.ToString & " " & Mensaje.Subject & " pedido " & Asunto & " no encontrado")
                                End If

                                'Comprobamos que el fichero adjunto sea una imagen y lo cargemos
                                If Not Pr_Error And (InStr(UCase(DatoCompleto), "JPEG") > 0 Or InStr(UCase(base64), "BASE64") > 0) _
                                    And Not NoHayPedido Then

                                    ' The folder name is Glo_Path, "DOCE-", the row's DOCCPC and
                                    ' TIPCPC, and Asunto formatted with the mask 0000000, so all
                                    ' files for one order land in the same folder.
                                    Ruta = Glo_Path & "DOCE-" & Ds_CPC01.Tables(0).Rows(0).Item("DOCCPC") & Ds_CPC01.Tables(0).Rows(0).Item("TIPCPC") & formato(Asunto, "0000000")

                                    ' MkDir creates only the last level, so Glo_Path must already
                                    ' exist.
                                    If Not Existe_dir(Ruta) Then
                                        MkDir(Ruta)  'Crear el directorio 
                                    End If

                                    ' The prefix comes from the first 10 characters of the message
                                    ' date text, passed to formato with the mask yyyymmdd. The
                                    ' same file name sent on another day gives a separate file,
                                    ' and a repeat on the same day is taken as already loaded.
                                    FichText = Ruta & "\" & formato(Mid(Mensaje.Date.ToString, 1, 10), "yyyymmdd") & "_" & Nombre
                                    ' An existing file is never overwritten; it only raises Carga.
                                    If Not Existe_fic(FichText) Then
                                        ' An empty result means no "base64" marker was found in
                                        ' the entity text, which leads to the data error box
                                        ' instead of a write.
                                        Dato = Base64_de_DatoCompleto(base64)
                                        'Cargamos la imagen
                                        If Dato <> "" Then
                                            Depura("      Cargando imagen (rutina2) " & FichText & " de aviso " & Asunto, False)
                                            Try

                                                ' FromBase64String throws a FormatException on text
                                                ' that is not valid base64; the Catch below turns
                                                ' that, and any file error, into a message box, and
                                                ' the loop goes on with the next part.
                                                ImagenBinaria = Convert.FromBase64String(Dato)   'Codificar de base 64 a binario (bytes) 

                                                ' The bytes are staged in a MemoryStream and copied
                                                ' to the file in one WriteTo call; FileMode.Create
                                                ' makes an empty or partial file impossible to keep
                                                ' from a previous run, since any existing file was
                                                ' already skipped above.
                                                Dim memoryStream As New IO.MemoryStream
                                                memoryStream.Write(ImagenBinaria, 0, ImagenBinaria.Length)
                                                ' Escribir el array de bytes en un archivo físico
                                                Using fileStream As New IO.FileStream(FichText, IO.FileMode.Create, IO.FileAccess.Write)
                                                    memoryStream.WriteTo(fileStream)
                                                End Using 'Envia la imagen al Disco Duro
                                                memoryStream.Close() 'Liberamos la memoria

                                                ' Contador only increases after the file stream has
                                                ' been closed without an exception.
                                                Contador = Contador + 1
                                            Catch ex As Exception
                                                MsgBox("Error al cargar el fichero adjunto:" & Mensaje.Subject)
                                            End Try
                                        Else
                                            MsgBox("Error al cargar datos del fichero adjunto:" & Mensaje.Subject)
                                        End If
                                    Else
                                        'si ya está cargada cuenta Carga
                                        Carga = Carga + 1
                                    End If

                                    ' Set whether the write succeeded, failed or was skipped as
                                    ' already present, so the message is flagged Seen and the
                                    ' following fallback and error box for this part are skipped.
                                    Pr_Error = True
                                Else
                                    'no se cargó nada
                                End If

                                'si falló la descarga del attach guardamos cómo fichero de texto
                                If Not Pr_Error And InStr(UCase(base64), "BASE64") > 0 And Not NoHayPedido Then
                                    'grabar la parte bodyparts

                                    Ruta = Glo_Path & "DOCE-" & Ds_CPC01.Tables(0).Rows(0).Item("DOCCPC") & Ds_CPC01.Tables(0).Rows(0).Item("TIPCPC") & formato(Asunto, "0000000")

                                    ' Same folder and file name rules as the first store step
                                    ' above.
                                    If Not Existe_dir(Ruta) Then
                                        MkDir(Ruta)  'Crear el directorio 
                                    End If

                                    FichText = Ruta & "\" & formato(Mid(Mensaje.Date.ToString, 1, 10), "yyyymmdd") & "_" & Nombre
                                    If Not Existe_fic(FichText) Then
                                        Contador = Contador + 1
                                        Dato = Base64_de_DatoCompleto(base64)
                                        'Cargamos la imagen
                                        If Dato <> "" Then
                                            Try
                                                ImagenBinaria = Convert.FromBase64String(Dato)   'Codificar de base 64 a binario (bytes) 

                                                Dim memoryStream As New IO.MemoryStream
                                                memoryStream.Write(ImagenBinaria, 0, ImagenBinaria.Length)
                                                ' Escribir el array de bytes en un archivo físico
                                                Dim fileStream As New IO.FileStream(FichText, IO.FileMode.Create, IO.FileAccess.Write)
                                                memoryStream.WriteTo(fileStream)
                                                ' Closing the file stream flushes the bytes to disk;
                                                ' if WriteTo throws, the Catch skips these Close
                                                ' calls.
                                                fileStream.Close() 'Envia la imagen al Disco Duro
                                                memoryStream.Close() 'Liberamos la memoria

                                                Contador = Contador + 1
                                            Catch ex As Exception
                                                MsgBox("Error al cargar el fichero adjunto:" & Mensaje.Subject)
                                            End Try
                                        Else
                                            MsgBox("Error al cargar datos del fichero adjunto:" & Mensaje.Subject)
                                        End If
                                    Else
                                        'si ya está cargada cuenta Carga
                                        Carga = Carga + 1
                                    End If

                                    ' Marks this part as handled, with the same effect on the Seen
                                    ' flag as the first store step.
                                    Pr_Error = True
                                End If


                                'si falló el proceso de carga y no se pudo descargar!!!
                                If Not Pr_Error And Asunto <> "" Then
                                    ' Reached when the part was not stored: no order found, or
                                    ' neither a JPEG header nor a base64 marker.
                                    MsgBox("EMAIL de : " & Mensaje.From.ToString & " " & Mensaje.Subject & " NO SE PUDO DESCARGAR EL FICHERO " & Nombre)
                                End If
                            End If
                        Next

                        'PARA CASOS que no tengan adjuntos y sí partes o imagenes publicitarias
                        For Cont = 0 To Mensaje.BodyParts.Count - 1
                            Extens = ""
                            ' The tests run in this order, so the last match wins: a part whose
                            ' text mentions both .jpg and .mp4 is treated as .mp4. ".JPEG" does
                            ' not contain ".JPG", so the two are told apart.
                            If InStr(UCase(Mensaje.BodyParts(Cont).ToString), ".JPG") > 0 Then Extens = ".jpg"
                            If InStr(UCase(Mensaje.BodyParts(Cont).ToString), ".JPEG") > 0 Then Extens = ".jpeg"
                            If InStr(UCase(Mensaje.BodyParts(Cont).ToString), ".MP4") > 0 Then Extens = ".mp4"
                            ' MimeKit's BodyParts also lists attachment parts, so a file already
                            ' written by the loop above is found by Existe_fic and counted in
                            ' Carga instead of being written twice.
                            If Extens <> "" Then
                                Pr_Error = False

                                ' As in the attachment loop, base64 is the whole entity text and
                                ' DatoCompleto only its first header.
                                base64 = Mensaje.BodyParts(Cont).ToString
                                DatoCompleto = Mensaje.BodyParts(Cont).Headers(0).ToString

                                'Buscamos la última información del FileName

                                Nombre = ""
                                If Nombre = "" Then
                                    sep = "name="""  'buscamos primero con comillas
                                    ContI = InStr(DatoCompleto, sep)
                                    If ContI > 0 Then
                                        Hasta = InStr(ContI + Len(sep), DatoCompleto, """")
                                        Nombre = Mid(DatoCompleto, ContI + Len(sep), Hasta - ContI - Len(sep))
                                    End If
                                End If

                                ' Without a ";" the name is cut just before a known extension; the
                                ' checks run .JPG, .JPEG, then .MP4, and the last one found sets
                                ' Nombre. With name=clip.mp4 and no ";" Nombre becomes "clip", and
                                ' the extension is added back further down.
                                If Nombre = "" Then
                                    sep = "name="
                                    ContI = InStr(DatoCompleto, sep)
                                    If ContI > 0 Then
                                        Hasta = InStr(ContI + Len(sep), DatoCompleto, ";")
                                        If Hasta > 0 Then
                                            Nombre = Mid(DatoCompleto, ContI + Len(sep), Hasta - ContI - Len(sep))
                                        Else
                                            Hasta = InStr(ContI + Len(sep), UCase(DatoCompleto), ".JPG")
                                            If Hasta > 0 Then
                                                Nombre = Mid(DatoCompleto, ContI + Len(sep), Hasta - ContI - Len(sep))
                                            End If

                                            Hasta = InStr(ContI + Len(sep), UCase(DatoCompleto), ".JPEG")
                                            If Hasta > 0 Then
                                                Nombre = Mid(DatoCompleto, ContI + Len(sep), Hasta - ContI - Len(sep))
                                            End If
                                            'pueden ser más de uno
                                            Hasta = InStr(ContI + Len(sep), UCase(DatoCompleto), ".MP4")
                                            If Hasta > 0 Then
                                                Nombre = Mid(DatoCompleto, ContI + Len(sep), Hasta - ContI - Len(sep))
                                            End If

                                        End If
                                    End If
                                End If

                                ' Fallback over the whole entity text; an .mp4 ending keeps its
                                ' extension through the +4, and other names are cut at the ";" or
                                ' end position taken from the header text.
                                If Nombre = "" Then
                                    sep = "name="
                                    ContI = InStr(base64, sep)
                                    If ContI > 0 Then
                                        Hasta = InStr(ContI + Len(sep), UCase(base64), ".MP4")
                                        If Hasta > 0 Then 'no coja siempre el primero
                                            Hasta = Hasta + 4
                                        Else
                                            Hasta = InStr(ContI + Len(sep), DatoCompleto, ";")
                                            If Hasta = 0 Then
                                                Hasta = Len(DatoCompleto) + 1
                                            End If
                                        End If
                                        If Hasta = 0 Then
                                            Hasta = Len(base64) + 1
                                        End If
                                        Nombre = Mid(base64, ContI + Len(sep), Hasta - ContI - Len(sep))
                                    End If
                                End If

                                ' Repeats the search above with the same rules.
                                If Nombre = "" Then
                                    sep = "name="
                                    ContI = InStr(base64, sep)
                                    If ContI > 0 Then
                                        Hasta = InStr(ContI + Len(sep), UCase(base64), ".MP4")
                                        If Hasta > 0 Then
                                            Hasta = Hasta + 4
                                        Else
                                            Hasta = InStr(ContI + Len(sep), DatoCompleto, ";")
                                            If Hasta = 0 Then
                                                Hasta = Len(DatoCompleto) + 1
                                            End If
                                        End If
                                        If Hasta = 0 Then
                                            Hasta = Len(base64) + 1
                                        End If
                                        Nombre = Mid(base64, ContI + Len(sep), Hasta - ContI - Len(sep))
                                    End If
                                End If

                                If Nombre = "" Then
                                    Nombre = Asunto
                                End If
                                Nombre = NombreFichero(Nombre)

                                ' Adds the extension found for the part when the name lacks it;
                                ' "clip" with Extens ".mp4" becomes "clip.mp4", while "foto.JPG"
                                ' is left as it is because the test ignores case.
                                If InStr(UCase(Nombre), UCase(Extens)) = 0 Then
                                    Nombre = Nombre & Extens
                                End If

                                'Hay adjunto
                                'Comprobar si el aviso asociado al adjunto está registrado
                                'Si no está presentado no podrá cargar nada

                                NoHayPedido = True
                                ' Same order lookup as in the attachment loop; here a missing
                                ' order also shows a box naming the order and the subject.
                                If Valor(Asunto) = 0 Then
                                    NoHayPedido = True
                                Else
                                    Dim Consulta2 As String : Dim Orden_SQL As String
                                    Dim Donde2 As String : Dim Casos_SQL As String : Dim Pr_Error3 As Boolean
                                    Consulta2 = "SELECT DOCCPC,TIPCPC,NUMCPC FROM CPC WHERE NUMCPC = " & Asunto
                                    Orden_SQL = "" : Donde2 = ""
                                    Pr_Error3 = False
                                    Ds_CPC01 = Datos.Sel(Consulta2, Orden_SQL, Donde2, Pr_Error3, False, "")
                                    If Ds_CPC01.Tables(0).Rows.Count > 0 Then
                                        NoHayPedido = False
                                    Else
                                        MsgBox("AVISO:" & Asunto & " no encontrado" & vbCrLf & vbCrLf & "En mensaje:" & vbCr & Mensaje.Subject)
                                    End If
                                End If

                                ' Shown for every media part whose order is missing or whose
                                ' subject has no usable number, in addition to the box above when
                                ' the lookup ran.
                                If NoHayPedido Then
                                    MsgBox("EMAIL de : " & Mensaje.From.ToString & " " & Mensaje.Subject & " pedido no encontrado")
                                End If
                                'Comprobamos que el fichero adjunto sea una imagen y lo cargemos
                                If Not Pr_Error And InStr(UCase(base64), "BASE64") > 0 And Not NoHayPedido Then
                                    'grabar la parte bodyparts
                                    Ruta = Glo_Path & "DOCE-" & Ds_CPC01.Tables(0).Rows(0).Item("DOCCPC") & Ds_CPC01.Tables(0).Rows(0).Item("TIPCPC") & formato(Asunto, "0000000")

                                    ' Only a base64-encoded part of a found order is stored; other
                                    ' encodings fall through without a write and leave Pr_Error
                                    ' False.
                                    If Not Existe_dir(Ruta) Then
                                        MkDir(Ruta)  'Crear el directorio 
                                    End If
                                    ' File name built as in the attachment loop, so a media part
                                    ' that is also an attachment maps to the same path.
                                    FichText = Ruta & "\" & formato(Mid(Mensaje.Date.ToString, 1, 10), "yyyymmdd") & "_" & Nombre
                                    If Not Existe_fic(FichText) Then
                                        Dato = Base64_de_DatoCompleto(base64)
                                        'Cargamos la imagen
                                        If Dato <> "" Then
                                            Try
                                                ImagenBinaria = Convert.FromBase64String(Dato)   'Codificar de base 64 a binario (bytes) 

                                                Dim memoryStream As New IO.MemoryStream
                                                memoryStream.Write(ImagenBinaria, 0, ImagenBinaria.Length)
                                                ' Escribir el array de bytes en un archivo físico
                                                Using fileStream As New IO.FileStream(FichText, IO.FileMode.Create, IO.FileAccess.Write)
                                                    memoryStream.WriteTo(fileStream)
                                                End Using 'Envia la imagen al Disco Duro
                                                memoryStream.Close() 'Liberamos la memoria

                                                Contador = Contador + 1
                                            Catch ex As Exception
                                                MsgBox("Error al cargar el fichero adjunto:" & Mensaje.Subject)
                                            End Try
                                        Else
                                            MsgBox("Error al cargar datos del fichero adjunto:" & Mensaje.Subject)
                                        End If
                                    Else
                                        'si ya está cargada cuenta Carga
                                        Carga = Carga + 1
                                    End If

                                    ' Marks the part as handled so the message is flagged Seen
                                    ' when this is the last part examined.
                                    Pr_Error = True
                                End If
                            End If
                        Next
                    End If

                    'Si se cargó algún fichero marcamos el Mensaje como leído

                    If Pr_Error Then CarpetaActiva.AddFlags(MENSAJES, MessageFlags.Seen, True)

                Next

                'abandonamos la Bandeja de entrada

                Cliente.Disconnect(True, Cancelacion.Token)

            End Using

        End Using

        ' Totals cover all messages of this run: files written and files skipped because they
        ' already existed.
        MsgBox(Contador & " ficheros cargados" & vbCrLf & vbCrLf & Carga & " ficheros ya existían")


    End Sub
    'Deja solo el nombre del fichero, sin carpetas delante
    Private Function NombreFichero(Nombre As String) As String
        ' Takes the text after the last backslash or slash: "C:\fotos\a.jpg" gives "a.jpg",
        ' "x/y.mp4" gives "y.mp4", and a name with no separator is returned unchanged.
        Dim I As Integer = Nombre.LastIndexOfAny(New Char() {"\"c, "/"c})
        If I >= 0 Then Return Nombre.Substring(I + 1)
        Return Nombre
    End Function

    ''' <summary>
    ''' Takes the text of a whole MIME entity and returns the part that should be the encoded body,
    ''' or "" when the text has no lowercase "base64" marker.
    ''' </summary>
    Public Function Base64_de_DatoCompleto(DatoCompleto As String) As String

        Const c_base64 As String = "base64"
        Dim I As Long
        Dim Base64 As String
        Base64 = ""
        ' InStr compares case-sensitively by default, so only the lowercase marker, as in a
        ' Content-Transfer-Encoding header value, is found.
        I = InStr(DatoCompleto, c_base64)
        If I > 0 Then
            ' Starts one character after the marker, which skips the character that follows
            ' "base64" (usually the line break or a ";"); Trim removes only spaces, not line
            ' breaks.
            Base64 = Trim(Mid(DatoCompleto, I + Len(c_base64) + 1, Len(DatoCompleto)))
            ' Ahora buscamos el size (si va delante del name)
            Const c_size As String = "size="
            ' When a size= parameter appears anywhere in the text, the start point moves to just
            ' after it plus one more character, replacing the position found from the marker.
            I = InStr(DatoCompleto, c_size)
            If I > 0 Then
                Base64 = Trim(Mid(DatoCompleto, I + Len(c_size) + 1, Len(DatoCompleto)))
            End If
            ' Cada corte quita el texto hasta un fin de línea, sea CRLF o LF solo.
            ' Convert.FromBase64String salta los saltos de línea y los espacios, así que los que
            ' quedan en el cuerpo no paran la decodificación.
            I = InStr(Base64, vbLf)
            ' The first cut drops the rest of the current header line, up to and including its
            ' line feed.
            If I > 0 Then
                Base64 = Trim(Mid(Base64, I + 1, Len(Base64)))
            End If
            ' The second cut drops one more line, so at most two lines are removed after the start
            ' point, whatever header lines remain.
            I = InStr(Base64, vbLf)
            If I > 0 Then
                Base64 = Trim(Mid(Base64, I + 1, Len(Base64)))
            End If
            ' When a quoted .jpg name still follows, everything up to and including the closing
            ' quote is removed, so a name left before the body does not reach the decoder.
            Const c_jpg As String = ".jpg"""
            I = InStr(Base64, c_jpg)
            If I > 0 Then
                Base64 = Trim(Mid(Base64, I + Len(c_jpg), Len(Base64)))
            End If
        End If
        ' The result may still start with line breaks or header text; callers pass it straight to
        ' Convert.FromBase64String, and any text it cannot parse ends in their Catch.
        Base64_de_DatoCompleto = Base64

    End Function

End Module
