' Brings orders into the CPC and DPC tables from mail and from two HTTP services, and also signs
' PDFs and sends chat messages. Order mails in the Outlook inbox create CPC rows labelled
' NUEVOENCARGO, and dialog mails add notes to those rows. A second step later fetches each
' NUEVOENCARGO row's details over HTTP, matches or creates its CLI customer, and relabels the row
' ENCARGO, so the inbox reader has to run first. A third routine pulls pending order ids from
' another API and writes a header plus one line per cart reference. All JSON and mail bodies are
' read by substring search (InStr, Mid or Get_XmlItem), so any change in spacing, quoting or key
' order changes what is read.
Imports Prinerex.Version7
Imports System.Windows.Forms
Imports Prinerex.Comun_Publico
Imports System.IO

Module Version11_Varios

    ''' <summary>
    ''' Sets the wait cursor for a long run; Rnormal puts the arrow back, and the inbox reader calls
    ''' the two around its loop.
    ''' </summary>
    Friend Sub Rarena()
        Cursor.Current = Cursors.WaitCursor
    End Sub
    Friend Sub Rnormal()
        Cursor.Current = Cursors.Arrow
    End Sub

    ''' <summary>
    ''' Reads unread inbox mail and turns it into order rows. A mail whose subject holds "Nuevo
    ''' encargo" and whose body holds &lt;ORDER&gt; creates a CPC row, unless a row already exists
    ''' for the same order id. A "Nuevo diálogo" mail with &lt;MESSAGE&gt; adds its text to the
    ''' matching row. Every mail handled by either branch is marked read, so a later run does not
    ''' see it again.
    ''' </summary>
    Public Sub GENERALI_Encargos_Dialogos()

        ' Either development flag stops the run with a message before Outlook is opened.
        If Glo_Desarrollo Or Glo_DesarrolloBraletro Then
            MsgBox("No permitido desde oficinas de Braletro")
            Exit Sub
        End If

        ' This is reset to "K" for each order mail, so an order mail without a <COMPANY> tag
        ' gets the default value.
        Dim Separador As String = "K"

        'Instanciamos el objeto Outlook para poder manipular los elementos del mismo
        Dim olApp As New Microsoft.Office.Interop.Outlook.Application
        'Llamamos al nombre de espacio MAPI que se utiliza para administrar las aplicaciones y fuentes de datos
        Dim olnamespace As Microsoft.Office.Interop.Outlook.NameSpace = olApp.GetNamespace("mapi")
        'Abrimos el perfil de Microsoft Outlook mediante la función logon de la anterior llamada
        olnamespace.Logon()

        'Hacemos que el objeto "myfolder" apunte a la carpeta de la bandeja de entrada que deseamos volcar en la tabla de 
        'la base de datos
        Dim myFolder As Microsoft.Office.Interop.Outlook.Items = olnamespace.GetDefaultFolder(Microsoft.Office.Interop.Outlook.OlDefaultFolders.olFolderInbox).Items
        Dim Html_Body As String
        Dim Fecha As String
        Dim Cad1 As String
        Dim Cad2 As String
        Dim I As Integer
        Dim J As Integer
        Dim Creados As Int16
        Dim Leido As Boolean
        ' Dcpc holds the CPC row built or updated for the current mail, and the totals step after
        ' both branches works on it.
        Dim Dcpc As System.Data.DataRow = Nothing
        Dim Item As Microsoft.Office.Interop.Outlook.MailItem = Nothing
        Dim H_desde As String
        Dim Crea As Boolean
        Dim Ds As DataSet
        Dim Ds_Cli As DataSet
        Call Rarena()
        ' Outlook item collections are 1-based, hence 1 to Count.
        For I = 1 To myFolder.Count
            Leido = True
            Try
                Item = myFolder.Item(I)
            Catch ex As Exception
                ' An inbox entry that cannot be cast to MailItem raises InvalidCastException;
                ' clearing Leido skips that entry.
                If InStr(ex.ToString, "System.InvalidCastException") Then
                    Leido = False
                End If
            End Try
            If Leido Then
                ' Shows the subject in the main form's status text and lets the UI repaint. The
                ' wait cursor is set again after DoEvents.
                Forms(1).Panta.Msg1.Text = "Revisando email " & Item.Subject
                System.Windows.Forms.Application.DoEvents()
                Cursor.Current = Cursors.WaitCursor

                ' UnRead is part of the test. This branch marks the mail read at its end, so the
                ' dialog test below cannot also fire on the same mail.
                If Item.UnRead = True And InStr(Item.Subject, "Nuevo encargo") > 0 And InStr(Item.Body, "<ORDER>") > 0 Then
                    Html_Body = Item.Body
                    ' Datos.New_row gives a fresh CPC row, and any field whose tag is missing from
                    ' the body stays unset.
                    Dcpc = Datos.New_row("CPC")
                    Separador = "K"
                    ' At each position J the four tags are tested in turn. On a match, J jumps
                    ' past the opening tag and collects characters until the closing tag, leaving
                    ' J on the closing tag so the scan resumes after it. For example,
                    ' "<ID_ORDER>123</ID_ORDER>" stores "123". If a tag appears twice, the later
                    ' value overwrites the earlier one.
                    For J = 1 To Len(Html_Body)
                        Cad1 = "<ID_ORDER>"
                        Cad2 = "</ID_ORDER>"
                        If Mid(Html_Body, J, Len(Cad1)) = Cad1 Then
                            H_desde = ""
                            J = J + Len(Cad1)
                            ' The J <= Len check ends the loop on an unclosed tag. Mid past the
                            ' end returns an empty string, which never equals the closing tag, so
                            ' without the check the loop would not stop.
                            Do While J <= Len(Html_Body) AndAlso Mid(Html_Body, J, Len(Cad2)) <> Cad2
                                H_desde = H_desde & Mid(Html_Body, J, 1)
                                J = J + 1
                            Loop
                            Dcpc.Item("SRECPC") = H_desde
                        End If
                        Cad1 = "<ID_CLAIM>"
                        Cad2 = "</ID_CLAIM>"
                        If Mid(Html_Body, J, Len(Cad1)) = Cad1 Then
                            H_desde = ""
                            J = J + Len(Cad1)
                            Do While J <= Len(Html_Body) AndAlso Mid(Html_Body, J, Len(Cad2)) <> Cad2
                                H_desde = H_desde & Mid(Html_Body, J, 1)
                                J = J + 1
                            Loop
                            Dcpc.Item("NRECPC") = H_desde
                        End If
                        Cad1 = "<OPERATION_DATE>"
                        Cad2 = "</OPERATION_DATE>"
                        If Mid(Html_Body, J, Len(Cad1)) = Cad1 Then
                            H_desde = ""
                            J = J + Len(Cad1)
                            Do While J <= Len(Html_Body) AndAlso Mid(Html_Body, J, Len(Cad2)) <> Cad2
                                H_desde = H_desde & Mid(Html_Body, J, 1)
                                J = J + 1
                            Loop
                            ' FEECPC gets the operation date as converted by mk_fec, and FECCPC
                            ' gets the run date from Glo_Hoy.
                            Dcpc.Item("FEECPC") = mk_fec(H_desde)
                            Dcpc.Item("FECCPC") = Glo_Hoy
                        End If

                        Cad1 = "<COMPANY>"
                        Cad2 = "</COMPANY>"
                        If Mid(Html_Body, J, Len(Cad1)) = Cad1 Then
                            H_desde = ""
                            J = J + Len(Cad1)
                            Do While J <= Len(Html_Body) AndAlso Mid(Html_Body, J, Len(Cad2)) <> Cad2
                                H_desde = H_desde & Mid(Html_Body, J, 1)
                                J = J + 1
                            Loop
                            ' Only an exact "C" selects company C; any other text, including an
                            ' empty tag, keeps "K".
                            If H_desde = "C" Then
                                Separador = "C"
                            Else
                                Separador = "K"
                            End If
                        End If
                    Next
                    Dcpc.Item("TXTCPC") = "NUEVOENCARGO"
                    Dcpc.Item("C_GARCPC") = "N"
                    ' The company picks one of two fixed customer codes, stored here in CLIFACCPC
                    ' and below in CLICPC.
                    If Separador = "C" Then
                        Dcpc.Item("CLIFACCPC") = 62087
                    Else
                        Dcpc.Item("CLIFACCPC") = 50493
                    End If
                    Dcpc.Item("C_PRICPC") = "N"

                    'SRECPC Identificador del encargo
                    'NRECPC Número de encargo

                    Dim S_sql As String = "SELECT NUMCPC FROM CPC WHERE SRECPC = '" & Replace(Dcpc.Item("SRECPC").ToString, "'", "''") & "' AND TXTCPC IN ('NUEVOENCARGO','ENCARGO') "
                    ' Duplicate check: a row with the same SRECPC that is still NUEVOENCARGO, or
                    ' already relabelled ENCARGO, blocks a second insert. Single quotes in the id
                    ' are doubled so the value stays inside the SQL literal.
                    Ds = Datos.Sel(S_sql)
                    If Ds.Tables(0).Rows.Count = 0 Then
                        Dcpc.Item("DOCCPC") = "PED"
                        Dcpc.Item("TIPCPC") = "0"
                        ' NUMCPC comes from Contador_Acu on counter "G". Crea is passed along here
                        ' and read again after the customer lookup.
                        Dcpc.Item("NUMCPC") = Contador_Acu(Crea, "", "G", 1)
                        Dcpc.Item("EMPCPC") = Glo_Usu
                        Dcpc.Item("C_ESTCPC") = "PCI"
                        Dcpc.Item("C_ESTNCPC") = "PENDIENTE DE CITA"
                        Dcpc.Item("C_MARCPC") = "V"
                        Dcpc.Item("C_SUBCPC") = "V"
                        Dcpc.Item("C_MODCPC") = "VARIOS"
                        Dcpc.Item("C_DESCPC") = "S"
                        ' Same company rule as for CLIFACCPC. The code goes through the string
                        ' H_desde, so the warning below can show it.
                        If Separador = "C" Then
                            H_desde = 62087
                        Else
                            H_desde = 50493
                        End If


                        Dcpc.Item("CLICPC") = H_desde
                        S_sql = "SELECT * FROM CLI WHERE CODCLI = " & Dcpc.Item("CLICPC")
                        Ds_Cli = Datos.Sel(S_sql)
                        ' A customer code that is missing from CLI raises a warning, and the row
                        ' falls back to customer 9999, read through Get_Cli.
                        If Ds_Cli.Tables(0).Rows.Count = 0 Then
                            MsgBox("AVISO: Cliente " & Valor(H_desde) & " no existe")
                            Dcpc.Item("CLICPC") = 9999
                            Ds_Cli = Get_Cli(Crea, "9999")
                        End If
                        ' Customer terms are copied only when Crea is False. Crea was last handed
                        ' to Contador_Acu or, for a missing customer, to Get_Cli. DIXCLI feeds
                        ' DIECPC; the other columns map name for name.
                        If Crea = False Then
                            Dcpc.Item("CLICPC") = Ds_Cli.Tables(0).Rows(0).Item("CODCLI")
                            Dcpc.Item("FPACPC") = Ds_Cli.Tables(0).Rows(0).Item("FPACLI")
                            Dcpc.Item("AGECPC") = Ds_Cli.Tables(0).Rows(0).Item("AGECLI")
                            Dcpc.Item("DCOCPC") = Ds_Cli.Tables(0).Rows(0).Item("DCOCLI")
                            Dcpc.Item("DPPCPC") = Ds_Cli.Tables(0).Rows(0).Item("DPPCLI")
                            Dcpc.Item("DESCPC") = Ds_Cli.Tables(0).Rows(0).Item("DESCLI")
                            Dcpc.Item("IVACPC") = Ds_Cli.Tables(0).Rows(0).Item("IVACLI")
                            Dcpc.Item("REQCPC") = Ds_Cli.Tables(0).Rows(0).Item("REQCLI")
                            Dcpc.Item("DIECPC") = Ds_Cli.Tables(0).Rows(0).Item("DIXCLI")
                        End If
                        Dcpc.Item("ESTCPC") = "P"
                        Dcpc.Item("HORCPC") = Hora()
                        ' Saves the whole row in mode "A". The later save in mode "S" is limited
                        ' to the FEECPC field.
                        Datos.Graba("CPC", Dcpc, "A")
                        Creados = Creados + 1

                        ' After the insert, the date is read back as text. Only when IsDate
                        ' accepts it is it written again by a second save limited to FEECPC; text
                        ' that is not a date skips this save.
                        Fecha = Dcpc.Item("FEECPC")
                        If IsDate(Fecha) Then
                            Dcpc.Item("FEECPC") = Fecha
                            Datos.Graba("CPC", Dcpc, "S", "", False, Nothing, "FEECPC")
                        End If
                    End If
                    ' The mail is marked read even when the duplicate check skipped the insert, so
                    ' a repeated mail is used up without creating a row.
                    Item.UnRead = False

                End If
                ' Dcpc starts as Nothing and is set only by a known order id. So <MESSAGE> tags
                ' are used only after an <ID_ORDER> earlier in the same body has matched.
                If Item.UnRead = True And InStr(Item.Subject, "Nuevo diálogo") > 0 And InStr(Item.Body, "<MESSAGE>") > 0 Then
                    Html_Body = Item.Body
                    Dcpc = Nothing
                    For J = 1 To Len(Html_Body)
                        Cad1 = "<ID_ORDER>"
                        Cad2 = "</ID_ORDER>"
                        If Mid(Html_Body, J, Len(Cad1)) = Cad1 Then
                            H_desde = ""
                            J = J + Len(Cad1)
                            Do While J <= Len(Html_Body) AndAlso Mid(Html_Body, J, Len(Cad2)) <> Cad2
                                H_desde = H_desde & Mid(Html_Body, J, 1)
                                J = J + 1
                            Loop
                            Dim S_sql As String = "SELECT * FROM CPC WHERE SRECPC = '" & Replace(H_desde, "'", "''") & "' AND (NRECPC LIKE 'G%' OR TXTCPC IN ('ENCARGO','NUEVOENCARGO'))"
                            ' The order is looked up by SRECPC among rows whose NRECPC starts with
                            ' G or whose TXTCPC is ENCARGO or NUEVOENCARGO; the first row returned
                            ' is the one updated.
                            Ds = Datos.Sel(S_sql)
                            ' For an unknown order, the mail is marked read and GoTo Salto skips
                            ' the rest, including the totals step.
                            If Ds.Tables(0).Rows.Count = 0 Then
                                Item.UnRead = False
                                GoTo Salto
                            End If
                            Dcpc = Ds.Tables(0).Rows(0)
                        End If


                        If Dcpc IsNot Nothing Then
                            Cad1 = "<MESSAGE>"
                            Cad2 = "</MESSAGE>"
                            If Mid(Html_Body, J, Len(Cad1)) = Cad1 Then
                                H_desde = ""
                                J = J + Len(Cad1)
                                Do While J <= Len(Html_Body) AndAlso Mid(Html_Body, J, Len(Cad2)) <> Cad2
                                    H_desde = H_desde & Mid(Html_Body, J, 1)
                                    J = J + 1
                                Loop
                                ' Each message is put on top of the existing notes with a blank
                                ' line between, and the whole mail body is appended to C_XMLCPC.
                                ' The save writes only those two fields, and each MESSAGE tag in
                                ' the body prepends and saves on its own.
                                Dcpc.Item("C_OBSCPC") = H_desde & vbNewLine & vbNewLine & Dcpc.Item("C_OBSCPC")
                                Dcpc.Item("C_XMLCPC") = Dcpc.Item("C_XMLCPC") & vbNewLine & vbNewLine & Html_Body
                                Datos.Graba("CPC", Dcpc, "S", "", False, Nothing, "C_OBSCPC,C_XMLCPC")
                            End If
                        End If
                    Next
                    ' The mail is marked read once the body has been scanned, whether or not a
                    ' message was found.
                    Item.UnRead = False
                End If

                'Para todos los casos si ha creado dcpc recalcula totales

                If Dcpc IsNot Nothing Then
                    ' Recalculates the document totals by document, type and number, and only when
                    ' NUMCPC holds a value.
                    If Not Nada(Dcpc.Item("NUMCPC"), True) Then Actualiza_Totales_Doc("E", Dcpc.Item("DOCCPC"), Dcpc.Item("TIPCPC"), Dcpc.Item("NUMCPC"))
                End If
            End If
' Target of the GoTo for dialog mails whose order is unknown; control moves on to the next inbox
' item.
Salto:
        Next

        ' Ends the MAPI session and drops the Outlook object references.
        olnamespace.Logoff()
        olnamespace = Nothing
        myFolder = Nothing
        Item = Nothing

        Call Rnormal()
    End Sub

    ''' <summary>
    ''' Completes rows labelled NUEVOENCARGO. It logs on for a session token, requests each row's
    ''' order detail, builds or matches a CLI customer from the reply, and saves the row as ENCARGO
    ''' with notes and the raw reply. It then runs the assignment function and prints the order. A
    ''' row whose detail request fails stays NUEVOENCARGO and is picked up again next run.
    ''' </summary>
    Public Sub GENERALI_Avisos()

        ' Runs only when the company flag is set or in development.
        If Not Empresa("DORVARIX") And Not Glo_Desarrollo Then Exit Sub

        Dim Response As System.Net.HttpWebResponse
        Dim cadena_json As String
        Dim Pos As Int16
        Dim Tokensesion As String
        Dim Cadena As String
        Dim data As Byte()
        Dim Ds_Enc As DataSet
        Dim Dr_Enc As DataRow
        Dim Ds_Cli As DataSet
        Dim Dr_Cli As DataRow
        Dim Resultado As String
        Dim Encontrado As Boolean
        Dim Item As String
        Dim Crea As Boolean
        cadena_json = ""
        Tokensesion = ""
        ' Creates the working folder under Glo_Path on first use.
        If Not Existe_dir(Glo_Path & "GENERALI", False) Then
            FileSystem.MkDir(Glo_Path & "GENERALI")
        End If
        '1. Conecta con servidor
        System.Net.ServicePointManager.SecurityProtocol = Net.SecurityProtocolType.Tls12
        Response = Nothing

        ' The login request posts a JSON body with company "K" and the account; the reply carries
        ' the session token.
        Dim request As Net.HttpWebRequest = Net.WebRequest.Create("https://www.generali.es/seg_authWebServices/rest/loginUserService")
        request.Method = "POST"
        request.Headers.Add("X-VinShieldPublic", "vinshield")

        '2 . Envia XML
        Cadena = "{""company"":""K"",""user"":""<GENERALI_USER>"",""password"":""<GENERALI_PASSWORD>""}"
        ' ContentLength is taken from the UTF-8 byte count because it must equal the bytes
        ' written, which exceeds the character count when the text has accented letters.
        data = System.Text.Encoding.UTF8.GetBytes(Cadena)

        request.ContentType = "application/json"
        request.ContentLength = data.Length
        ' The body is written and the stream closed before GetResponse, which sends the request.
        Dim stream As Stream = request.GetRequestStream()
        stream.Write(data, 0, data.Length)
        stream.Close()

        Response = request.GetResponse
        Using Reader_Login As New System.IO.StreamReader(Response.GetResponseStream())
            cadena_json = Reader_Login.ReadToEnd
        End Using
        Response.Close()
        ' The token is everything after the "sesion" key, minus the last two characters. For
        ' {"sesion":"abc"}, Pos is 3, so the text from position 12 is abc"}, and trimming two
        ' characters leaves abc.
        Pos = InStr(cadena_json, "sesion")
        If Pos > 0 Then
            Tokensesion = Mid(cadena_json, Pos + 3 + Len("sesion"), Len(cadena_json))
            Tokensesion = Mid(Tokensesion, 1, Len(Tokensesion) - 2)
        Else
            ' With no token, two messages are shown and the run stops before any row is touched.
            MsgBox("AVISO: Error al conectar con servidor de Generali")
            MsgBox("Se interrumpirá la comunicación")
            Exit Sub
        End If

        ' Picks NUEVOENCARGO rows whose ESTCPC is not X. In development, the query below drops the
        ' status filter.
        Ds_Enc = Datos.Sel("SELECT DOCCPC, TIPCPC, NUMCPC, NRECPC, SRECPC, CLICPC, C_AVICPC, C_XMLCPC, TXTCPC, C_OBSCPC FROM CPC WHERE ESTCPC <> 'X' AND TXTCPC = 'NUEVOENCARGO'")
        If Glo_Desarrollo Then
            Ds_Enc = Datos.Sel("SELECT DOCCPC, TIPCPC, NUMCPC, NRECPC, SRECPC, CLICPC, C_AVICPC, C_XMLCPC, TXTCPC, C_OBSCPC FROM CPC WHERE TXTCPC = 'NUEVOENCARGO'")
        End If

        For Each Dr_Enc In Ds_Enc.Tables(0).Rows
            Dim Request2 As Net.HttpWebRequest
            Dim Response2 As System.Net.HttpWebResponse = Nothing

            Request2 = Net.WebRequest.Create("https://www.generali.es/cla_claimsManagementWebServices/rest/order/detail")
            Request2.Method = "POST"
            ' Each detail request reuses the login token as a bearer header.
            Request2.Headers.Add("Authorization", "Bearer " + Tokensesion)

            Dim Srecpc As String = Dr_Enc.Item("SRECPC")
            Dim Nrecpc As String = Dr_Enc.Item("NRECPC")
            ' Company "C" is sent for rows whose customer is 62087, the code the inbox reader
            ' gives company C orders. Any other customer, including the 9999 fallback, is sent as
            ' "K".
            If Dr_Enc.Item("CLICPC") = 62087 Then
                Cadena = "{""orderID"":""" + Srecpc + """,""company"":""C"",""claimNumber"":""" + Nrecpc + """,""professionalID"":""<PROFESSIONAL_ID>""}"
            Else
                Cadena = "{""orderID"":""" + Srecpc + """,""company"":""K"",""claimNumber"":""" + Nrecpc + """,""professionalID"":""<PROFESSIONAL_ID>""}"
            End If

            data = System.Text.Encoding.UTF8.GetBytes(Cadena)

            Request2.ContentType = "application/json"
            Request2.ContentLength = data.Length
            Dim stream2 As Stream = Request2.GetRequestStream()
            stream2.Write(data, 0, data.Length)
            stream2.Close()
            ' A failed request shows the exception and leaves Response2 Nothing, so the row is
            ' skipped.
            Try
                Response2 = Request2.GetResponse
            Catch ex As Exception
                MsgBox(ex.ToString)
            End Try
            If Response2 IsNot Nothing Then
                '4. Obtiene orden
                Using Reader2 As New System.IO.StreamReader(Response2.GetResponseStream())
                    cadena_json = Reader2.ReadToEnd
                End Using
                Response2.Close()

                ' A new CLI row with default values collects the reply's fields. It is saved only
                ' when no single existing customer matches.
                Dr_Cli = Datos.New_row("CLI")
                Dr_Cli = Valores_Defecto_Fic(Dr_Cli)

                Resultado = ""

                ' Each address part is the text between "key":" and the next ",". A part
                ' containing null becomes empty, and the parts are joined with spaces. For
                ' example, "street":"Mayor","numberStreet":"5", yields Mayor and 5.
                Item = Get_XmlItem(cadena_json, """typeStreet"":""", """,""", 1, Encontrado)
                If InStr(Item, "null") > 0 Then Item = ""
                Resultado = Resultado & " " & Item

                Item = Get_XmlItem(cadena_json, """street"":""", """,""", 1, Encontrado)
                If InStr(Item, "null") > 0 Then Item = ""
                Resultado = Resultado & " " & Item

                Item = Get_XmlItem(cadena_json, """numberStreet"":""", """,""", 1, Encontrado)
                If InStr(Item, "null") > 0 Then Item = ""
                Resultado = Resultado & " " & Item

                Item = Get_XmlItem(cadena_json, """restStreet"":""", """,""", 1, Encontrado)
                If InStr(Item, "null") > 0 Then Item = ""
                Resultado = Resultado & " " & Item

                ' Comun_Publico.Cadena is written in full because the local variable Cadena hides
                ' the function name inside this method.
                Resultado = Comun_Publico.Cadena(Resultado)
                ' Mid with Lon_Campo cuts the text to the column's length; the same cut is applied
                ' to every CLI field below.
                Dr_Cli.Item("DIRCLI") = Mid(Resultado, 1, Lon_Campo("DIRCLI"))


                Resultado = ""
                Item = Get_XmlItem(cadena_json, """codePostal"":""", """,""", 1, Encontrado)
                If InStr(Item, "null") > 0 Then Item = ""
                Resultado = Resultado & " " & Item
                Resultado = Comun_Publico.Cadena(Resultado)
                Dr_Cli.Item("CPOCLI") = Mid(Resultado, 1, Lon_Campo("CPOCLI"))

                Resultado = ""
                Item = Get_XmlItem(cadena_json, """population"":""", """,""", 1, Encontrado)
                If InStr(Item, "null") > 0 Then Item = ""
                Resultado = Resultado & " " & Item
                Resultado = Comun_Publico.Cadena(Resultado)
                Dr_Cli.Item("POBCLI") = Mid(Resultado, 1, Lon_Campo("POBCLI"))

                Resultado = ""
                Item = Get_XmlItem(cadena_json, """province"":""", """,""", 1, Encontrado)
                If InStr(Item, "null") > 0 Then Item = ""
                Resultado = Resultado & " " & Item
                Resultado = Comun_Publico.Cadena(Resultado)
                Dr_Cli.Item("PROCLI") = Mid(Resultado, 1, Lon_Campo("PROCLI"))

                Resultado = ""
                ' The customer name joins name, both surnames and company name. The same text
                ' fills NOMCLI and RZSCLI, each cut to its own length.
                Item = Get_XmlItem(cadena_json, """name"":""", """,""", 1, Encontrado)
                If InStr(Item, "null") > 0 Then Item = ""
                Resultado = Resultado & " " & Item
                Item = Get_XmlItem(cadena_json, """surname1"":""", """,""", 1, Encontrado)
                If InStr(Item, "null") > 0 Then Item = ""
                Resultado = Resultado & " " & Item
                Item = Get_XmlItem(cadena_json, """surname2"":""", """,""", 1, Encontrado)
                If InStr(Item, "null") > 0 Then Item = ""
                Resultado = Resultado & " " & Item
                Item = Get_XmlItem(cadena_json, """CompanyName"":""", """,""", 1, Encontrado)
                If InStr(Item, "null") > 0 Then Item = ""
                Resultado = Resultado & " " & Item
                Resultado = Comun_Publico.Cadena(Resultado)
                Dr_Cli.Item("NOMCLI") = Mid(Resultado, 1, Lon_Campo("NOMCLI"))
                Dr_Cli.Item("RZSCLI") = Mid(Resultado, 1, Lon_Campo("RZSCLI"))


                Resultado = ""
                ' Phone numbers are read as bare values ending at the next comma. The first
                ' numberPhone goes to TE1CLI and the second to TELCLI.
                Item = Get_XmlItem(cadena_json, """numberPhone"":", ",", 1, Encontrado)
                If InStr(Item, "null") > 0 Then Item = ""
                Resultado = Resultado & " " & Item
                Resultado = Comun_Publico.Cadena(Resultado)
                Dr_Cli.Item("TE1CLI") = Mid(Resultado, 1, Lon_Campo("TE1CLI"))

                Resultado = ""
                Item = Get_XmlItem(cadena_json, """numberPhone"":", ",", 2, Encontrado)
                If InStr(Item, "null") > 0 Then Item = ""
                Resultado = Resultado & " " & Item
                Resultado = Comun_Publico.Cadena(Resultado)
                Dr_Cli.Item("TELCLI") = Mid(Resultado, 1, Lon_Campo("TELCLI"))


                Resultado = ""
                Item = Get_XmlItem(cadena_json, """email"":""", """,""", 1, Encontrado)
                If InStr(Item, "null") > 0 Then Item = ""
                Resultado = Resultado & " " & Item
                Resultado = Comun_Publico.Cadena(Resultado)
                Dr_Cli.Item("EMACLI") = Mid(Resultado, 1, Lon_Campo("EMACLI"))

                Resultado = ""
                ' The tax id tries the first identityCard, then the second and third occurrences
                ' while the field is still empty by Nada.
                Item = Get_XmlItem(cadena_json, """identityCard"":""", """,""", 1, Encontrado)
                If InStr(Item, "null") > 0 Then Item = ""
                Resultado = Resultado & " " & Item
                Resultado = Comun_Publico.Cadena(Resultado)
                Dr_Cli.Item("CIFCLI") = Mid(Resultado, 1, Lon_Campo("CIFCLI"))

                If Nada(Dr_Cli.Item("CIFCLI")) Then
                    Resultado = ""
                    Item = Get_XmlItem(cadena_json, """identityCard"":""", """,""", 2, Encontrado)
                    If InStr(Item, "null") > 0 Then Item = ""
                    Resultado = Resultado & " " & Item
                    Resultado = Comun_Publico.Cadena(Resultado)
                    Dr_Cli.Item("CIFCLI") = Mid(Resultado, 1, Lon_Campo("CIFCLI"))
                End If

                If Nada(Dr_Cli.Item("CIFCLI")) Then
                    Resultado = ""
                    Item = Get_XmlItem(cadena_json, """identityCard"":""", """,""", 3, Encontrado)
                    If InStr(Item, "null") > 0 Then Item = ""
                    Resultado = Resultado & " " & Item
                    Resultado = Comun_Publico.Cadena(Resultado)
                    Dr_Cli.Item("CIFCLI") = Mid(Resultado, 1, Lon_Campo("CIFCLI"))
                End If

                ' Customers are matched by name and address. With several matches, the search is
                ' repeated by name and e-mail, then by name and tax id. Only exactly one match
                ' reuses an existing customer; zero or several create a new one.
                Ds_Cli = Datos.Sel("SELECT CODCLI FROM CLI WHERE NOMCLI = '" & Replace(Dr_Cli.Item("NOMCLI").ToString, "'", "''") & "' AND DIRCLI = '" & Replace(Dr_Cli.Item("DIRCLI"), "'", "''") & "'")

                If Ds_Cli.Tables(0).Rows.Count > 1 AndAlso Not Nada(Dr_Cli.Item("EMACLI")) Then Ds_Cli = Datos.Sel("SELECT CODCLI FROM CLI WHERE NOMCLI = '" & Replace(Dr_Cli.Item("NOMCLI").ToString, "'", "''") & "' AND EMACLI = '" & Replace(Dr_Cli.Item("EMACLI").ToString, "'", "''") & "'")
                If Ds_Cli.Tables(0).Rows.Count > 1 AndAlso Not Nada(Dr_Cli.Item("CIFCLI")) Then Ds_Cli = Datos.Sel("SELECT CODCLI FROM CLI WHERE NOMCLI = '" & Replace(Dr_Cli.Item("NOMCLI").ToString, "'", "''") & "' AND CIFCLI = '" & Replace(Dr_Cli.Item("CIFCLI").ToString, "'", "''") & "'")
                If Ds_Cli.Tables(0).Rows.Count = 1 Then
                    Dr_Cli = Ds_Cli.Tables(0).Rows(0)
                Else
                    ' Contador_Acu on counter G with 50 is called again until Datos.Existe_Cli
                    ' finds the code unused.
                    Do
                        Dr_Cli.Item("CODCLI") = Contador_Acu(Crea, "", "G", 50)
                    Loop While Datos.Existe_Cli(Dr_Cli.Item("CODCLI"))

                    ' The account code comes from Puntet on "43." plus the customer code. Crea_Mae
                    ' receives account, name, tax id and postcode before the CLI row is saved.
                    Dr_Cli.Item("CUECLI") = Puntet("43." & Dr_Cli.Item("CODCLI"))
                    Datos.Crea_Mae(Dr_Cli.Item("CUECLI"), Dr_Cli.Item("RZSCLI"), Dr_Cli.Item("CIFCLI"), Dr_Cli.Item("CPOCLI"))
                    Datos.Graba("CLI", Dr_Cli, "A")
                End If
                ' The order now points at the matched or new customer.
                Dr_Enc.Item("CLICPC") = Dr_Cli.Item("CODCLI")

                ' Relabelling to ENCARGO removes the row from this method's selection on later
                ' runs, while the inbox reader's duplicate check still counts it.
                Dr_Enc.Item("TXTCPC") = "ENCARGO"
                Resultado = ""
                ' The text between "observations":[ and "]," goes below the existing notes after a
                ' blank line.
                Item = Get_XmlItem(cadena_json, """observations"":[", """],""", 1, Encontrado)
                If InStr(Item, "null") > 0 Then Item = ""
                Resultado = Resultado & " " & Item
                Resultado = Comun_Publico.Cadena(Resultado)
                Dr_Enc.Item("C_OBSCPC") = Dr_Enc.Item("C_OBSCPC") & vbNewLine & vbNewLine & Resultado


                ' Replaces C_XMLCPC with the full reply, dropping any mail bodies the dialog
                ' handling had appended.
                Dr_Enc.Item("C_XMLCPC") = cadena_json

                'Tratamiento de observaciones
                Dr_Enc.Item("C_AVICPC") = Get_XmlItem(cadena_json, """cause"":""", """,""", 1, Encontrado) & " " & Get_XmlItem(cadena_json, """description"":""", """,""", 1, Encontrado) & " " & Get_XmlItem(cadena_json, "Pers.Contacto:", "]", 1, Encontrado)
                ' Saves the whole order row in mode "S".
                Datos.Graba("CPC", Dr_Enc, "S")

                ' After the save, the main form runs FUN-ASIGNAOPEA with document|type|number.
                ' Imprime then uses the report named by Par("LISCPC") and a selection built from
                ' the same three key fields, passed twice.
                Call Forms(1).Panta.Procesa_Funcion("(FUN-ASIGNAOPEA=" & Dr_Enc.Item("DOCCPC") & "|" & Dr_Enc.Item("TIPCPC") & "|" & Dr_Enc.Item("NUMCPC") & ")")
                Call Imprime(Par("LISCPC"), Quita_and(Construct(Dr_Enc.Item("DOCCPC"), "{CPC.DOCCPC}", "A") & Construct(Dr_Enc.Item("TIPCPC"), "{CPC.TIPCPC}", "A") & Construct(Dr_Enc.Item("NUMCPC"), "{CPC.NUMCPC}", "N")), Quita_and(Construct(Dr_Enc.Item("DOCCPC"), "{CPC.DOCCPC}", "A") & Construct(Dr_Enc.Item("TIPCPC"), "{CPC.TIPCPC}", "A") & Construct(Dr_Enc.Item("NUMCPC"), "{CPC.NUMCPC}", "N")))

            End If
        Next
        ' The summary is skipped when Ejecutando_Tarea is set. The count is the number of rows
        ' selected, including those whose detail request failed.
        If Not Ejecutando_Tarea Then
            If Ds_Enc.Tables(0).Rows.Count > 0 Then
                MsgBox("Se han incorporado " & Ds_Enc.Tables(0).Rows.Count & " encargos nuevos ")
            Else
                MsgBox("No se incorporó ningún encargo nuevo")
            End If
        End If

    End Sub
    ''' <summary>
    ''' Returns the text after the Ocurrencia-th Tag1, up to the next Tag2 or the end of the data,
    ''' passed through Cadena. Encontrado tells whether that occurrence exists. For
    ''' a"x":"1","x":"2", with Tag1 "x":" and Ocurrencia 2, the first match raises contador to 2 and
    ''' the second returns 2. An Ocurrencia of 0, or one above the count, gives "" and False.
    ''' </summary>
    Public Function Get_XmlItem(XmlData As String, Tag1 As String, Tag2 As String, Ocurrencia As Int16, ByRef Encontrado As Boolean) As String
        Dim I As Long
        Dim Resultado As String

        Encontrado = False
        Resultado = ""
        Dim contador As Int16 = 1
        For I = 1 To Len(XmlData)
            ' Not Encontrado stops matching once the value is taken, so later Tag1 copies are not
            ' counted.
            If Mid(XmlData, I, Len(Tag1)) = Tag1 And Not Encontrado Then
                If contador = Ocurrencia Then
                    Encontrado = True
                    I = I + Len(Tag1)
                    Do While Mid(XmlData, I, Len(Tag2)) <> Tag2 And I <= Len(XmlData)
                        Resultado = Resultado + Mid(XmlData, I, 1)
                        I += 1
                    Loop
                Else
                    contador = contador + 1
                End If
            End If
        Next
        Resultado = Cadena(Resultado)
        Return Resultado
    End Function
    ''' <summary>
    ''' Imports pending orders from the orders API for the flagged company. It gets the list of
    ''' order ids and downloads each one, checking that the reply carries the same id. It then saves
    ''' the raw reply to a text file, writes a PEW header with the customer's terms, and writes one
    ''' DPC line per cart reference, priced by Precios. A missing field, a mismatched id, or an
    ''' unknown customer or article shows a message and ends the whole run. Rows already saved stay,
    ''' the remaining ids are not fetched, and no count is shown.
    ''' </summary>
    Public Sub ACM_Pedidos()

        ' Runs only for the flagged company.
        If Not Empresa("BELROTIX") Then Exit Sub

        Dim Response As System.Net.HttpWebResponse
        Dim Resultado As String
        Dim L_Request As String()
        Dim cadena_json As String
        Dim Cadena As String
        Dim AX As String
        Dim Pos As Int16
        Dim PosF As Int16
        Dim I As Int16
        Dim Dr_Cpc As DataRow
        Dim Dr_Dpc As DataRow
        Dim Ds_Cli As DataSet
        Dim Ds_Art As DataSet
        Dim Val_Int As Int16
        Dim Num_pedidos As Int16
        Dim Cantidad As Double
        Dim Ot As Double
        Dim Of1 As Double
        Dim Of2 As Double
        Dim Of3 As Double
        Dim Of4 As Double
        Dim Error_de_Proceso As Boolean
        Dim Error_Cli As Boolean
        Dim Oferta As Boolean
        cadena_json = ""

        ' The folder keeps a raw copy of each downloaded order reply.
        If Not Existe_dir(Glo_Path & "ACMAPP", False) Then
            FileSystem.MkDir(Glo_Path & "ACMAPP")
        End If

        '*******************************************************************************************************************
        'CONSULTA LISTA DE PEDIDOS PENDIENTES
        '*******************************************************************************************************************
        If "CONSULTA" = "CONSULTA" Then
            Response = Nothing
            System.Net.ServicePointManager.SecurityProtocol = Net.SecurityProtocolType.Tls12
            ' The GET request carries the API key and customer identifier headers; its reply lists
            ' the pending order ids.
            Dim request As Net.HttpWebRequest = Net.WebRequest.Create("https://api.acm.app/plugins/pending-orders")
            request.Method = "GET"
            request.Headers.Add("ContentType", "application/json")
            request.Headers.Add("X-Api-Key", "<ACM_API_KEY>")
            request.Headers.Add("Customer-Identificator", "belrotix")
            Response = request.GetResponse
            Using Reader_Lista As New System.IO.StreamReader(Response.GetResponseStream())
                cadena_json = Reader_Lista.ReadToEnd
            End Using
            Response.Close()
        End If

        'Obtiene lista con pedidos pendientes
        'Variable con los números a descargar
        ReDim L_Request(0)
        ' The ids are the text between the first "[" and the next "]", split by Get_Campos_Coma.
        ' For {"data":[101,102]}, "101,102" is split. L_Request starts with one element, so UBound
        ' 0 means no ids, and elements from index 1 on are processed.
        Pos = InStr(cadena_json, "[")
        If Pos > 0 Then
            Pos = Pos + 1
            PosF = InStr(Pos, cadena_json, "]")
        End If
        If Pos > 0 And PosF > Pos Then L_Request = Get_Campos_Coma(Mid(cadena_json, Pos, PosF - Pos))

        '*******************************************************************************************************************
        'DESCARGA PEDIDOS
        '*******************************************************************************************************************

        If "DESCARGAR" = "DESCARGAR" And UBound(L_Request) > 0 Then
            For I = 1 To UBound(L_Request)
                System.Net.ServicePointManager.SecurityProtocol = Net.SecurityProtocolType.Tls12
                ' Requests one order per call with a body such as {"ids": [101]}.
                AX = ACM_SendRequest(Text.Encoding.UTF8.GetBytes("{""ids"": [" & L_Request(I) & "]}"), "application/json", "POST")


                '2.ª LLAMADA REST
                Cadena = """id"":"
                ' The value after "id": up to the next comma must equal the requested id text
                ' exactly; "id":101, gives 101. A missing key or a mismatch stops the run.
                Pos = InStr(AX, Cadena)
                If Pos = 0 Then
                    MsgBox("Campo " & Cadena & " no encontrado. Error en recepción pedido " & L_Request(I))
                    Exit Sub
                End If
                Pos = Pos + Len(Cadena)
                PosF = InStr(Pos, AX, ",")
                Resultado = Mid(AX, Pos, PosF - Pos)
                If Resultado <> L_Request(I) Then
                    'Junio 2020 Petición mediante email
                    MsgBox("Número de pedido solicitado y Campo id no coinciden. Error en recepción pedido " & L_Request(I))
                    Exit Sub
                End If

                Dr_Cpc = Datos.New_row("CPC")
                Dr_Cpc.Item("DOCCPC") = "PEW"
                Dr_Cpc.Item("TIPCPC") = "0"
                ' NUMCPC comes from Contador_Acu. Error_de_Proceso is handed in here and reused by
                ' Get_Art for each line.
                Dr_Cpc.Item("NUMCPC") = Contador_Acu(Error_de_Proceso, "", "G", 1)
                Dr_Cpc.Item("ESTCPC") = "P"
                Dr_Cpc.Item("NRECPC") = L_Request(I)
                ' The raw reply is written to file number 1 before any field is checked. The file
                ' is named Pedido_, the id, then date and time from formato, with the time's comma
                ' removed.
                FileOpen(1, Glo_Path & "ACMAPP\" & "Pedido_" & L_Request(I) & "_" & formato(Today, "yyyymmdd") & Replace(formato(Hora(), "00.00"), ",", "") & ".txt", OpenMode.Output)
                PrintLine(1, AX)
                FileClose(1)


                'Creado at
                Cadena = """createdAt"":"
                Pos = InStr(AX, Cadena)
                If Pos = 0 Then
                    MsgBox("Campo " & Cadena & " no encontrado. Error en recepción pedido " & L_Request(I))
                    Exit Sub
                End If
                Pos = Pos + Len(Cadena)
                PosF = InStr(Pos, AX, ",")
                Resultado = Mid(AX, Pos, PosF - Pos)
                Resultado = Replace(Resultado, """", "")
                ' With quotes removed, a value shaped yyyy-mm-ddThh:mm is rearranged as dd/mm/yyyy
                ' for mk_fec.
                Dr_Cpc.Item("FECCPC") = mk_fec(Mid(Resultado, 9, 2) & "/" & Mid(Resultado, 6, 2) & "/" & Mid(Resultado, 1, 4))

                '28/04/2020
                Dr_Cpc.Item("HORCPC") = Replace(Mid(Resultado, 12, 5), ":", ",")

                'clientNumber
                Cadena = """clientNumber"":"
                Pos = InStr(AX, Cadena)
                If Pos = 0 Then
                    MsgBox("Campo " & Cadena & " no encontrado. Error en recepción pedido " & L_Request(I))
                    Exit Sub
                End If
                Pos = Pos + Len(Cadena)
                PosF = InStr(Pos, AX, ",")
                Resultado = Mid(AX, Pos, PosF - Pos)
                Resultado = Replace(Resultado, """", "")
                ' The clientNumber value, with quotes removed, becomes CLICPC and is used to look
                ' up the customer.
                Dr_Cpc.Item("CLICPC") = Resultado
                ' An unknown customer raises a warning and ends the run before the header is
                ' saved.
                Ds_Cli = Get_Cli(Error_Cli, Dr_Cpc.Item("CLICPC"))
                If Not Error_Cli Then
                    Dr_Cpc.Item("FPACPC") = Ds_Cli.Tables(0).Rows(0).Item("FPACLI")
                    Dr_Cpc.Item("AGECPC") = Ds_Cli.Tables(0).Rows(0).Item("AGECLI")
                    Dr_Cpc.Item("DCOCPC") = Ds_Cli.Tables(0).Rows(0).Item("DCOCLI")
                    Dr_Cpc.Item("DPPCPC") = Ds_Cli.Tables(0).Rows(0).Item("DPPCLI")
                    Dr_Cpc.Item("DESCPC") = Ds_Cli.Tables(0).Rows(0).Item("DESCLI")
                    Dr_Cpc.Item("IVACPC") = Ds_Cli.Tables(0).Rows(0).Item("IVACLI")
                    Dr_Cpc.Item("REQCPC") = Ds_Cli.Tables(0).Rows(0).Item("REQCLI")
                    Dr_Cpc.Item("DIECPC") = Ds_Cli.Tables(0).Rows(0).Item("DIXCLI")
                Else
                    MsgBox("Cliente " & Resultado & " no encontrado. Pedido " & L_Request(I))
                    Exit Sub
                End If

                Dr_Cpc.Item("EMPCPC") = Glo_Usu
                ' DO1CPC, TI1CPC and NU1CPC repeat the order's own document, type and number.
                Dr_Cpc.Item("DO1CPC") = Dr_Cpc.Item("DOCCPC")
                Dr_Cpc.Item("TI1CPC") = Dr_Cpc.Item("TIPCPC")
                Dr_Cpc.Item("NU1CPC") = Dr_Cpc.Item("NUMCPC")
                Dr_Cpc.Item("TXTCPC") = "ACMAPP"
                ' QuitarNulos is applied to the header before its insert, as it is to each line
                ' below.
                QuitarNulos(Dr_Cpc)
                Datos.Graba("CPC", Dr_Cpc, "A")
                Num_pedidos = Num_pedidos + 1

                'LINEAS
                Cadena = """cart"":"
                ' The "cart" key must exist. The line search starts from its position, so
                ' references before the cart are not read.
                Pos = InStr(AX, Cadena)
                If Pos = 0 Then
                    MsgBox("Campo " & Cadena & " no encontrado. Error en recepción pedido " & L_Request(I))
                    Exit Sub
                End If

                Cadena = """reference"":"
                ' Reads the first reference after the cart, up to the next comma, with quotes
                ' removed.
                Pos = InStr(Pos, AX, Cadena)
                Pos = Pos + Len(Cadena)
                PosF = InStr(Pos, AX, ",")
                Resultado = Mid(AX, Pos, PosF - Pos)
                Resultado = Replace(Resultado, """", "")
                Val_Int = 0
                ' Each pass writes one line and then looks for the next "reference" from the
                ' current position; the loop ends when InStr returns 0. LINDPC runs 10, 20, 30 and
                ' so on.
                Do While Pos > 0
                    Dr_Dpc = Datos.New_row("DPC")
                    Dr_Dpc.Item("DOCDPC") = Dr_Cpc.Item("DOCCPC")
                    Dr_Dpc.Item("TIPDPC") = Dr_Cpc.Item("TIPCPC")
                    Dr_Dpc.Item("CDCDPC") = Dr_Cpc.Item("NUMCPC")
                    Val_Int = Val_Int + 10
                    Dr_Dpc.Item("LINDPC") = Val_Int
                    Dr_Dpc.Item("CODDPC") = Resultado

                    ' An article missing from Get_Art stops the run. The header and any earlier
                    ' lines stay saved.
                    Ds_Art = Get_Art(Error_de_Proceso, Dr_Dpc.Item("CODDPC"), "DESART,LINART,KOUART,PESART,CODART,PROART,FAMART,PV1ART,PV2ART,PV3ART,PV4ART,PV5ART,PV6ART,CATART,DIFART,IVAART,UNCART,DT1ART,IOFART,FOFART")
                    If Error_de_Proceso Then
                        MsgBox("Artículo " & Resultado & " no encontrado. Error en recepción pedido " & L_Request(I))
                        Exit Sub
                    End If

                    Cadena = """quantity"":"
                    Pos = InStr(Pos, AX, Cadena)
                    Pos = Pos + Len(Cadena)
                    PosF = InStr(Pos, AX, ",")
                    Resultado = Mid(AX, Pos, PosF - Pos)
                    Resultado = Replace(Resultado, """", "")
                    ' Parsing with the invariant culture reads "2.5" as 2.5, whatever the regional
                    ' decimal sign.
                    Cantidad = Double.Parse(Resultado, System.Globalization.CultureInfo.InvariantCulture)

                    'unitType
                    Cadena = """unitType"":"
                    Pos = InStr(Pos, AX, Cadena)
                    Pos = Pos + Len(Cadena)
                    ' The unitType value ends at the closing brace of the line object.
                    PosF = InStr(Pos, AX, "}")
                    Resultado = Mid(AX, Pos, PosF - Pos)
                    Resultado = Replace(Resultado, """", "")
                    ' Only exactly "Uds." is stored as a unit count in CANDPC; any other unit
                    ' stores the quantity as weight in PESDPC.
                    If Resultado = "Uds." Then
                        Dr_Dpc.Item("CANDPC") = Cantidad
                        Dr_Dpc.Item("KOUDPC") = "U"
                    Else
                        Dr_Dpc.Item("PESDPC") = Cantidad
                        Dr_Dpc.Item("KOUDPC") = "K"
                    End If
                    Dr_Dpc.Item("ALMDPC") = Par("WAL")
                    Dr_Dpc.Item("DESDPC") = Ds_Art.Tables(0).Rows(0).Item("DESART")

                    ' The values left in Ot, Of1, Of2 and Of3 after Precios become the price and
                    ' three discounts; Of4 and Oferta are not stored on the line.
                    Call Precios("E", Ds_Art.Tables(0).Rows(0).Item("CODART"), Dr_Dpc.Item("CANDPC"), Ds_Cli.Tables(0).Rows(0).Item("CODCLI"), Today, "", "ALB", 0, Ds_Art.Tables(0).Rows(0).Item("PROART"), Ds_Art.Tables(0).Rows(0).Item("FAMART"), Ds_Art.Tables(0).Rows(0).Item("PV1ART"), Ds_Art.Tables(0).Rows(0).Item("PV2ART"), Ds_Art.Tables(0).Rows(0).Item("PV3ART"), Ds_Art.Tables(0).Rows(0).Item("PV4ART"), Ds_Art.Tables(0).Rows(0).Item("PV5ART"), Ds_Art.Tables(0).Rows(0).Item("PV6ART"), Ds_Art.Tables(0).Rows(0).Item("IVAART"), Ds_Art.Tables(0).Rows(0).Item("UNCART"), Ds_Art.Tables(0).Rows(0).Item("DT1ART"), Ds_Cli.Tables(0).Rows(0).Item("TARCLI"), Ds_Cli.Tables(0).Rows(0).Item("TTACLI"), Ot, Of1, Of2, Of3, Of4, Oferta, "", Comun_Publico.Cadena(Ds_Art.Tables(0).Rows(0).Item("IOFART")), Comun_Publico.Cadena(Ds_Art.Tables(0).Rows(0).Item("FOFART")), 1)
                    Dr_Dpc.Item("PREDPC") = Ot
                    Dr_Dpc.Item("DT1DPC") = Of1
                    Dr_Dpc.Item("DT2DPC") = Of2
                    Dr_Dpc.Item("DT3DPC") = Of3
                    ' TOTDPC comes from Total_Linea on the line as filled so far.
                    Dr_Dpc.Item("TOTDPC") = Total_Linea(Dr_Dpc)
                    Dr_Dpc.Item("UNICAJDPC") = 1
                    ' With UNICAJDPC set to 1, an empty CAJDPC takes the same value as CANDPC.
                    If Nada(Dr_Dpc.Item("CAJDPC"), True) Then Dr_Dpc.Item("CAJDPC") = Dr_Dpc.Item("CANDPC") / Dr_Dpc.Item("UNICAJDPC")
                    QuitarNulos(Dr_Dpc)
                    Call Datos.Graba("DPC", Dr_Dpc, "A")

                    Cadena = """reference"":"
                    ' Searches for the next reference from the current position. When none is
                    ' left, Pos is 0 and the loop ends.
                    Pos = InStr(Pos, AX, Cadena)

                    If Pos > 0 Then
                        Pos = Pos + Len(Cadena)
                        PosF = InStr(Pos, AX, ",")
                        Resultado = Mid(AX, Pos, PosF - Pos)
                        Resultado = Replace(Resultado, """", "")
                    End If
                Loop
            Next
        End If
        ' Reports how many headers were saved in this run.
        MsgBox("Generados " & Num_pedidos & " pedidos")
    End Sub
    ''' <summary>
    ''' Sends the given bytes with the given method and content type to the pending-orders address,
    ''' using the same headers as the list request, and returns the reply body as text. The request
    ''' stream is closed before GetResponse, so the whole body goes out.
    ''' </summary>
    Private Function ACM_SendRequest(ByVal jsonDataBytes() As Byte, ByVal contentType As String, ByVal method As String) As String
        Dim Resultado As String
        Dim request As Net.WebRequest = Net.WebRequest.Create("https://api.acm.app/plugins/pending-orders")
        request.Headers.Add("ContentType", "application/json")
        request.Headers.Add("X-Api-Key", "<ACM_API_KEY>")
        request.Headers.Add("Customer-Identificator", "belrotix")
        request.ContentLength = jsonDataBytes.Length
        request.ContentType = contentType
        request.Method = method
        Using requestStream As Stream = request.GetRequestStream()
            requestStream.Write(jsonDataBytes, 0, jsonDataBytes.Length)
            requestStream.Close()
            Using responseStream As Stream = request.GetResponse().GetResponseStream()
                Using responseReader As StreamReader = New StreamReader(responseStream)
                    Resultado = responseReader.ReadToEnd()
                End Using
            End Using
        End Using
        Return Resultado
    End Function

    ''' <summary>
    ''' Lets the user pick a PDF and places a 100 by 100 image at the top left of the first page. It
    ''' adds a digital signature from a .p12 certificate file over the same area, then saves a copy
    ''' next to the original with _firmado in the name.
    ''' </summary>
    Public Sub Firmar()
        Dim File_Pdf As String
        Dim File_Salida As String
        Dim Pass As String
        Dim Path As String
        Dim Num_cert As String
        If Glo_Desarrollo Then
            ' Development browses Glo_Path; otherwise the FIRMAR folder under Glo_PathSinEmp is
            ' used.
            File_Pdf = Buscar_Fic("Fichero PDF", "*.PDF", Glo_Path, "Fichero PDF")
        Else
            File_Pdf = Buscar_Fic("Fichero PDF", "*.PDF", Glo_PathSinEmp & "\FIRMAR", "Fichero PDF")
        End If
        ' An empty name, as when the dialog is cancelled, ends the method without opening any PDF.
        If File_Pdf = "" Then Exit Sub

        Dim document As New SelectPdf.PdfDocument(File_Pdf)

        ' The certificate path comes from parameter SIICER. Development and the flagged company
        ' override it below.
        Path = Par("SIICER")
        If Glo_Desarrollo Then
            Path = "c:\mis textos\braletro\CERTIFICADO PABLO 05-11-2022.p12"
            Path = "c:\mis textos\braletro\11111111H_PABLO_RUIZ__R__B00000000_.p12"
            ' In development, the user confirms the path; the suggested value appends a file name
            ' to the path set just before.
            Path = InputBox("Indique certificado", "Certificado", Path & "\11111111H_PABLO_RUIZ__R__B00000000_.p12", , )
        End If
        If Empresa("CALVALIA") Then Path = "c:\SOFYSDAT\FIRMAR\11111111H_PABLO_RUIZ__R__B00000000_.p12"


        Dim pdfSignature As New SelectPdf.PdfImageElement(0, 0, 100, 100, "C:\WSOFYS-7\FIRMA_V.PNG")
        Dim metrics As New SelectPdf.PdfMargins()
        Dim myPageSize As New SelectPdf.PdfCustomPageSize()
        ' PdfPageLastRectangle of this result is the area where the image was drawn, so the
        ' signature placed there sits over the image.
        Dim results As SelectPdf.PdfRenderingResult = document.Pages(0).Add(pdfSignature)

        Pass = "<CERTIFICATE_PASSWORD>"
        If Empresa("CALVALIA") Then Pass = "<COMPANY_CERTIFICATE_PASSWORD>"
        If Glo_Desarrollo Then Pass = InputBox("Indique password del certificado", "Password", Pass, , )
        ' Loads the certificates held in the file, opened with the password.
        Dim certificates As SelectPdf.PdfDigitalCertificatesCollection = SelectPdf.PdfDigitalCertificatesStore.GetCertificates(Path, Pass)
        Num_cert = "0"
        If Empresa("CALVALIA") Then Num_cert = "2"
        If Glo_Desarrollo Then Num_cert = InputBox("Número de certificado", "Núm.certif.", Num_cert, , )
        ' Num_cert is a string converted to the collection index: "0" by default, "2" for the
        ' flagged company, or typed by the user in development.
        Dim certificado1 As SelectPdf.PdfDigitalCertificate = certificates(Num_cert)
        Dim signature1 As New SelectPdf.PdfDigitalSignatureElement(results.PdfPageLastRectangle, certificado1)
        ' The company name fills reason, contact info and location.
        signature1.Reason = Glo_Empresa
        signature1.ContactInfo = Glo_Empresa
        signature1.Location = Glo_Empresa
        document.Pages(0).Add(signature1)

        ' ".pdf" matches in any case, and the path keeps its own case, which Linux tells apart. Every
        ' ".PDF" in the path is replaced, not only the extension.
        File_Salida = Replace(File_Pdf, ".PDF", "_firmado.PDF", , , CompareMethod.Text)

        ' For c:\x\Factura.pdf the output is c:\x\Factura_firmado.PDF.
        document.Save(File_Salida)
        document.Close()
    End Sub

    ''' <summary>
    ''' Same signing as Firmar for a given file. The path comes from SIICER outside development.
    ''' Only the last assignment of password and certificate position takes effect.
    ''' </summary>
    Public Sub Firmar_PDF(FicheroPdf As String)

        ' An empty path ends the method before any PDF is opened.
        If FicheroPdf = "" Then Exit Sub

        Dim document As New SelectPdf.PdfDocument(FicheroPdf)
        Dim File_Salida As String
        Dim Pass As String
        Dim Path As String
        Dim Num_cert As String

        ' Outside development, the certificate path is parameter SIICER; in development, a fixed
        ' file is used.
        Path = Par("SIICER")
        If Glo_Desarrollo Then
            Path = "c:\mis textos\braletro\CERTIFICADO PABLO 05-11-2022.p12"
            Path = "c:\mis textos\braletro\11111111H_PABLO_RUIZ__R__B00000000_.p12"
        End If


        Dim pdfSignature As New SelectPdf.PdfImageElement(0, 0, 100, 100, "C:\WSOFYS-7\FIRMA_V.PNG")
        Dim metrics As New SelectPdf.PdfMargins()
        Dim myPageSize As New SelectPdf.PdfCustomPageSize()
        ' As in Firmar, the signature is placed over the rectangle where the image was drawn.
        Dim results As SelectPdf.PdfRenderingResult = document.Pages(0).Add(pdfSignature)

        Pass = "<CERTIFICATE_PASSWORD>"
        Pass = "<COMPANY_CERTIFICATE_PASSWORD>"
        Dim certificates As SelectPdf.PdfDigitalCertificatesCollection = SelectPdf.PdfDigitalCertificatesStore.GetCertificates(Path, Pass)
        Num_cert = "0"
        Num_cert = "2"
        Dim certificado1 As SelectPdf.PdfDigitalCertificate = certificates(Num_cert)
        Dim signature1 As New SelectPdf.PdfDigitalSignatureElement(results.PdfPageLastRectangle, certificado1)
        signature1.Reason = Glo_Empresa
        signature1.ContactInfo = Glo_Empresa
        signature1.Location = Glo_Empresa
        document.Pages(0).Add(signature1)

        ' UCase converts the whole path before the replace, so the output name is in capitals:
        ' c:\doc\a.pdf becomes C:\DOC\A_firmado.PDF.
        File_Salida = Replace(UCase(FicheroPdf), ".PDF", "_firmado.PDF")

        document.Save(File_Salida)
        document.Close()
    End Sub
    ''' <summary>
    ''' Posts a text message to the chat endpoint of the configured messaging instance and reports
    ''' the outcome in a message box.
    ''' </summary>
    Public Sub Whatsapp1(ByVal mobile_number As String, ByVal TextoMensaje As String)

        Dim instance_id As String = "<ULTRAMSG_INSTANCE_ID>" 'Your instance id here
        Dim token As String = "<ULTRAMSG_TOKEN>" 'Your token here
        Dim Servidor As String = "https://api.ultramsg.com/"
        ' Con el parámetro SERVWHATS (servidor:puerto) el mensaje va a ese servidor en lugar del de la mensajería.
        If InStr(Par("SERVWHATS"), ":") > 0 Then Servidor = "http://" & Par("SERVWHATS") & "/"
        Dim request As Net.HttpWebRequest = Net.WebRequest.Create(Servidor & instance_id & "/messages/chat")
        'Number in international format
        Dim postData As String = "token=" & token & "&to=" & Net.WebUtility.UrlEncode(mobile_number) & "&body=" & Net.WebUtility.UrlEncode(TextoMensaje)
        Dim data As Byte() = New System.Text.UTF8Encoding().GetBytes(postData)
        request.Method = "POST"
        request.ContentType = "application/x-www-form-urlencoded"
        ' The Using block closes the request stream before GetResponse sends the form.
        Using requestStream As Stream = request.GetRequestStream()
            requestStream.Write(data, 0, data.Length)
        End Using

        Dim responseString As String
        Using response As Net.WebResponse = request.GetResponse()
            Using reader As New IO.StreamReader(response.GetResponseStream())
                responseString = reader.ReadToEnd
            End Using
        End Using
        ' Success requires both "sent":"true" and "message":"ok" in the reply. Otherwise the raw
        ' reply is shown as a critical message; an HTTP error instead throws from GetResponse
        ' above.
        If InStr(responseString, "sent"":""true") = 0 Or InStr(responseString, "message"":""ok") = 0 Then
            MsgBox(responseString, vbCritical)
        Else
            MsgBox("Mensaje enviado correctamente")
        End If
    End Sub
End Module
