' Moves files between local folders and SQL Server tables, and strips listed columns out of UPDATE
' statement text. Quita_CamposProhibidos_UPDATE cuts each listed field's assignment out of the SET
' list and calls Patron to find leftover "SET ... WHERE" or ", ... WHERE" gaps.
' Subir_Ficheros_ConfigCLI and Descargar_Ficheros_CONFIGCLI form a round trip over the FICH table
' in the CONFIGCLI database. The upload stores each file's last write time in OBSFICH as
' yyyyMMddHHmmss, and the download parses that text back onto the written file. Upload_Fichero_SQL
' and Download_Fichero_SQL do the same blob transfer for one fixed row of IMA through the shared
' ConexionSQL.
Imports System.Data.SqlClient
Imports System.IO

Partial Module Datos

    ''' <summary>
    ''' Returns the statement with each listed field's "FIELD = value" text and its trailing comma
    ''' removed, or an empty string when nothing is left between SET and WHERE. For example, with
    ''' the list holding B, "UPDATE T SET A = 1, B = 'x,y', C = 2 WHERE K=1" becomes "UPDATE T SET A
    ''' = 1, C = 2 WHERE K=1" (with a doubled space after the comma).
    ''' </summary>
    Public Function Quita_CamposProhibidos_UPDATE(ByVal Sentencia As String) As String

        Dim h, f, INIPOSQUITA, FINPOSQUITA As Short
        Dim Quita() As String
        Dim FinPosContiene As Short

        Quita = Get_Campos_Coma(Campos_Prohibidos_UPDATE)

        ' Only elements from index 1 upward are used, here and in the field loop below.
        For h = 1 To UBound(Quita)
            Quita(h) = Cadena(Quita(h))
        Next

        UCase(Sentencia)

        For f = 1 To UBound(Quita)

            For h = 1 To Len(Sentencia)
                INIPOSQUITA = InStr(Sentencia, " SET ")
                If INIPOSQUITA > 0 Then

                    ' The field is searched for from the " SET " position onward, so a match in
                    ' the table name before SET is not taken.
                    INIPOSQUITA = InStr(INIPOSQUITA, Sentencia, Quita(f))
                    If INIPOSQUITA > 0 Then

                        FINPOSQUITA = INIPOSQUITA
                        FINPOSQUITA = FINPOSQUITA + Len(Quita(f))

                        'MOVER A LA PRIMERA COMA ENCONTRADA (NO HAY COMILLAS)
                        'QUE PUEDA INTERPRETAR QUE ES UNA COMA DEL DATO
                        While Mid(Sentencia, FINPOSQUITA, 1) = " "
                            FINPOSQUITA = FINPOSQUITA + 1
                        End While

                        ' Without a quote, this stops on the comma that ends the assignment, or on
                        ' the space just before WHERE when the field is the last one in the list.
                        While Mid(Sentencia, FINPOSQUITA, 1) <> "'" And Mid(Sentencia, FINPOSQUITA, 1) <> "," And Mid(Sentencia, FINPOSQUITA + 1, 5) <> "WHERE" And FINPOSQUITA < Len(Sentencia)
                            FINPOSQUITA = FINPOSQUITA + 1
                        End While
                        If Mid(Sentencia, FINPOSQUITA, 1) = "'" Then ' Comilla
                            ' Starts on the opening quote and stops on the closing one, so commas
                            ' inside a quoted value such as 'x,y' do not end the cut.
                            Do
                                FINPOSQUITA = FINPOSQUITA + 1
                            Loop While Mid(Sentencia, FINPOSQUITA, 1) <> "'"

                            'MOVER A LA SIGUIENTE COMA QUE NO ESTE EN EL DATO ENTRE COMILLAS
                            While Mid(Sentencia, FINPOSQUITA, 1) <> "," And Mid(Sentencia, FINPOSQUITA + 1, 5) <> "WHERE" And FINPOSQUITA < Len(Sentencia)
                                FINPOSQUITA = FINPOSQUITA + 1
                            End While

                            FinPosContiene = FINPOSQUITA
                            ' Replace removes every occurrence of the cut text, not only the one
                            ' found. Exit For then ends the scan for this field, so each listed
                            ' field triggers at most one cut per call.
                            Sentencia = Replace(Sentencia, Mid(Sentencia, INIPOSQUITA, FinPosContiene - INIPOSQUITA + 1), "")
                            Exit For
                        Else
                            FinPosContiene = FINPOSQUITA
                            Sentencia = Replace(Sentencia, Mid(Sentencia, INIPOSQUITA, FinPosContiene - INIPOSQUITA + 1), "")
                            Exit For
                        End If

                    End If

                End If
            Next

        Next

        Dim ini, fin As Integer
        ' When every assignment has been cut, only "SET" plus spaces and "WHERE" remain, and the
        ' whole statement is dropped.
        Patron(Sentencia, "SETespaciosWHERE", ini, fin)

        If ini > 0 Then
            Sentencia = ""
        End If
        ' Removing the last field before WHERE leaves a trailing comma, as in "A = 1, WHERE". This
        ' turns the comma and the spaces that follow it into " WHERE".
        Patron(Sentencia, ",espaciosWHERE", ini, fin)
        If ini > 0 Then
            Sentencia = Replace(Sentencia, Mid(Sentencia, ini, fin - ini + 1), " WHERE")
        End If

        Return Sentencia

    End Function

    ''' <summary>
    ''' Returns 1-based inclusive start and end positions in PosContiene and FinPosContiene, or 0
    ''' and 0 when there is no match. When Busca contains the word "espacios", that word stands for
    ''' any run of spaces, possibly none. For example, with Txt "A = 1,  WHERE X" and Busca
    ''' ",espaciosWHERE", the result is start 6 and end 13.
    ''' </summary>
    Public Sub Patron(ByVal Txt As String, ByVal Busca As String, ByRef PosContiene As Integer, ByRef FinPosContiene As Integer)

        Dim Otro, Mas As String
        Dim Y As Short

        Mas = ""

        PosContiene = 0
        FinPosContiene = 0
        If InStr(Busca, "espacios") > 0 Then
            'LOCALIZAR LAS DOS (OTRO Y MAS) CADENAS SEPARADAS POR ESPACIOS
            Otro = Mid(Busca, 1, InStr(Busca, "espacios") - 1)
            Mas = Mid(Busca, InStr(Busca, "espacios") + Len("espacios"), Len(Busca))
            Y = 1
            While Y < Len(Txt)
                ' Each pass finds the next occurrence of the text before "espacios". If no match
                ' follows, the search moves one character past the skipped spaces and tries again.
                Y = InStr(Y, Txt, Otro)
                If Y <= 0 Then
                    Exit Sub
                End If

                PosContiene = Y
                Y = Y + Len(Otro)
                While Mid(Txt, Y, 1) = " " And Y < Len(Txt)
                    Y = Y + 1
                End While
                'SI LA SIGUIENTE CADENA TRAS LOS ESPACIOS ES LA BUSCADA DEVOLVER SU INI...FIN
                If Mid(Txt, Y, Len(Mas)) = Mas Then
                    FinPosContiene = Y + Len(Mas) - 1
                    Exit Sub
                End If

                PosContiene = 0
                FinPosContiene = 0

                Y = Y + 1

            End While
            'NO ENCONTRADO
            Exit Sub
        Else
            If InStr(Txt, Busca) > 0 Then
                PosContiene = InStr(Txt, Busca)
                FinPosContiene = PosContiene + Len(Busca) - 1
                Exit Sub
            End If
        End If

        'NO ENCONTRADO
        Exit Sub

    End Sub

    ''' <summary>
    ''' Upserts each file matching MiFiltro in MiPath\Carpeta into FICH under the client value
    ''' 'XTODOS'. It writes the file bytes to DATFICH and the file's last write time to OBSFICH.
    ''' </summary>
    Public Sub Subir_Ficheros_ConfigCLI(ByVal MiPath As String, ByVal Carpeta As String, ByVal MiFiltro As String, ByVal GuardaEnCARFICH As String, ByVal IdPanta As Short)
        'DECLARAR VARIABLES
        Dim MiConn2 As SqlConnection
        Dim MiArray() As String
        Dim MiCommand2 As SqlCommand
        Dim CurrentDataTable As Byte()
        Dim Bucle As Integer

        ' Unless Glo_Desarrollo is set, uploads are refused when the current connection string
        ' does not mention SOFYSVIRTUAL.
        If InStr(UCase(Config_ConnSql), "SOFYSVIRTUAL") = 0 And Glo_Desarrollo = False Then
            MsgBox("Sólo se pueden subir ficheros al CONFIGCLI de SOFYSVIRTUAL" & vbNewLine & vbNewLine & "Conexión actual:" & vbNewLine & Config_ConnSql)
            Exit Sub
        End If

        'ARMO CONEXIÓN SERVIDOR CONFIGCLI
        MiConn2 = New SqlConnection(Replace(Config_ConnSql, "=CONFIG;", "=CONFIGCLI;"))

        ' Items from index 1 of the returned array are uploaded, each joined to the folder path as
        ' a bare file name.
        MiArray = Lista_Ficheros(MiPath + "\" + Carpeta + "\" & MiFiltro)

        MiConn2.Open()
        For Bucle = 1 To UBound(MiArray)

            Forms(IdPanta).Panta.Text = "Subiendo fichero " + MiPath + "\" + Carpeta + "\" + MiArray(Bucle)
            Application.DoEvents()
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

            CurrentDataTable = GetFicheroParaUpload(MiPath + "\" + Carpeta + "\" + MiArray(Bucle))

            Dim x = My.Computer.FileSystem.GetFileInfo(MiPath + "\" + Carpeta + "\" + MiArray(Bucle))

            Dim MiFecha = x.LastWriteTime.ToString("yyyyMMddHHmmss")

            Dim CarGuarda As String = Carpeta
            ' The stored folder defaults to ZACT7 and is overridden by GuardaEnCARFICH.
            ' Descargar_Ficheros_CONFIGCLI gives ZACT7 its own target paths.
            If CarGuarda = "" Then CarGuarda = "ZACT7"
            If GuardaEnCARFICH <> "" Then CarGuarda = GuardaEnCARFICH

            ' The UPDATE branch leaves CARFICH untouched, so an existing row keeps its folder.
            ' Only a newly inserted row gets CarGuarda.
            MiCommand2 = New SqlCommand("UPDATE FICH SET DATFICH = @BLOBData, OBSFICH = @OBSFICH WHERE NOMFICH = @NOMFICH AND CLIFICH = 'XTODOS' IF @@ROWCOUNT = 0 INSERT INTO FICH(NOMFICH, CLIFICH, CARFICH, DATFICH, OBSFICH) VALUES (@NOMFICH, 'XTODOS', @CARFICH, @BLOBData, @OBSFICH) ", MiConn2)
            MiCommand2.Parameters.Add("@BLOBData", SqlDbType.Image, CurrentDataTable.Length).Value = CurrentDataTable
            MiCommand2.Parameters.AddWithValue("@OBSFICH", MiFecha)
            MiCommand2.Parameters.AddWithValue("@NOMFICH", MiArray(Bucle))
            MiCommand2.Parameters.AddWithValue("@CARFICH", CarGuarda)
            MiCommand2.ExecuteNonQuery()

        Next
        MiConn2.Close()

    End Sub

    Public Sub Upload_Fichero_SQL(ByVal MiFichero As String)

        Dim CurrentDataTable As Byte()

        CurrentDataTable = GetFicheroParaUpload(MiFichero)

        Dim MiComm As SqlCommand

        ' Always writes CODIMA 1 with fixed FICIMA, CLVIMA and FECIMA values. Download_Fichero_SQL
        ' reads back rows with that same code.
        MiComm = New SqlCommand("INSERT INTO IMA(CODIMA, FICIMA, CLVIMA, FECIMA, IMAIMA) VALUES (1, 'FIC', 'FICHERO', '23-11-2021', @BLOBData) ", ConexionSQL)
        MiComm.Parameters.Add("@BLOBData", SqlDbType.Image, CurrentDataTable.Length).Value = CurrentDataTable
        ConexionSQL.Open()
        Try
            MiComm.ExecuteNonQuery()
        Finally
            ConexionSQL.Close()
        End Try

    End Sub

    ''' <summary>
    ''' Writes every FICH row whose NOMFICH matches the LIKE pattern to disk, optionally limited to
    ''' one CARFICH. Rows whose name or folder fail Es_Ruta_Relativa_Valida are skipped without
    ''' notice.
    ''' </summary>
    Public Sub Descargar_Ficheros_CONFIGCLI(ByVal Patron_Nomfich As String, ByVal CliFich As String, ByVal Carpeta As String, ByVal IdPanta As Short)

        Dim outfile As FileStream
        Dim Writer As BinaryWriter
        Dim buffersize As Integer
        Dim outbyte As Long
        Dim StartAt As Long
        Dim sql3 As String
        Dim Nom_Fich1 As String
        Dim Car_Fich1 As String
        Dim ObsFich1 As String
        Dim CondCar As String
        Dim MiConn2 As SqlConnection
        Dim MiComm As SqlCommand
        Dim MiReader As SqlDataReader

        buffersize = 100
        Dim outbuff(buffersize - 1) As Byte
        StartAt = 0
        Nom_Fich1 = ""

        Car_Fich1 = ""
        ObsFich1 = ""
        CondCar = ""

        If Carpeta <> "" Then CondCar = " AND CARFICH = @CARFICH"

        'ARMO CONEXIÓN SERVIDOR CONFIGCLI
        If InStr(Config_ConnSql, "=CONFIG;") > 0 Then
            MiConn2 = New SqlConnection(Replace(Config_ConnSql, "=CONFIG;", "=CONFIGCLI;"))
        Else
            MiConn2 = New SqlConnection("Data Source=dbserver.example,1433;Initial Catalog=CONFIGCLI;User ID=userconfigcli;Password=<password>;persist security info=True;packet size=4096;Connect Timeout=300;APP=Jalmera_ADMIN;WSID=CONFIGCLISTD|CONFIGCLI")
        End If

        MiConn2.Open()

        sql3 = "SELECT '' AS A, NOMFICH, CARFICH, OBSFICH, DATFICH FROM FICH WHERE NOMFICH LIKE @PATRON" & CondCar & " ORDER BY NOMFICH"

        MiComm = New SqlCommand(sql3, MiConn2)
        MiComm.Parameters.AddWithValue("@PATRON", Patron_Nomfich)
        If Carpeta <> "" Then MiComm.Parameters.AddWithValue("@CARFICH", Carpeta)
        ' SequentialAccess requires columns to be read in ascending order. That is why the three
        ' text columns are read before the DATFICH blob at index 4.
        MiReader = MiComm.ExecuteReader(CommandBehavior.SequentialAccess)

        While MiReader.Read
            Dim NomLeido As String = MiReader.GetString(1)
            Dim CarLeido As String = MiReader.GetString(2)
            Dim ObsLeido As String = MiReader.GetString(3)
            If Not Es_Ruta_Relativa_Valida(CarLeido, NomLeido) Then Continue While
            Nom_Fich1 = NomLeido
            Car_Fich1 = CarLeido
            ObsFich1 = ObsLeido
            If Car_Fich1 = "ZACT7" Then
                ' In ZACT7, a name containing EXE is saved upper-cased under WsofysPath with EXE
                ' replaced, so "setup.exe" becomes "SETUP.EXEOK". Other ZACT7 files go to WSOFYS-7
                ' on Glo_Unidad.
                If InStr(UCase(Nom_Fich1), "EXE") > 0 Then
                    outfile = New FileStream(WsofysPath & "\" & Replace(UCase(Nom_Fich1), "EXE", "EXEOK"), FileMode.Create, FileAccess.Write)
                Else
                    outfile = New FileStream(Glo_Unidad & "\WSOFYS-7\" & Nom_Fich1, FileMode.Create, FileAccess.Write)
                End If
            Else
                outfile = New FileStream(Glo_Unidad & "\" & Car_Fich1 & "\" & Nom_Fich1, FileMode.Create, FileAccess.Write)
            End If
            Writer = New BinaryWriter(outfile)
            StartAt = 0
            outbyte = MiReader.GetBytes(4, StartAt, outbuff, 0, buffersize)
            ' Full 100-byte chunks are written while GetBytes fills the buffer, and the short
            ' final chunk is written after the loop. A blob whose length is an exact multiple of
            ' 100 ends with a zero-byte write.
            Do Until outbyte < buffersize
                Writer.Write(outbuff)
                Writer.Flush()
                StartAt = StartAt + buffersize
                outbyte = MiReader.GetBytes(4, StartAt, outbuff, 0, buffersize)
                ' An IdPanta of -1 disables the on-screen progress updates.
                If IdPanta <> -1 Then
                    ' The count is StartAt in units of 100000 bytes and is shown only from 11
                    ' upward, for example 11 at StartAt 1,100,000.
                    If Int(StartAt / 100000) > 10 Then ' por mb
                        Forms(IdPanta).Panta.Msg1.Text = "Descargando " & Nom_Fich1 & " " & Int(StartAt / 100000)
                    Else
                        Forms(IdPanta).Panta.Msg1.Text = "Descargando " & Nom_Fich1
                    End If
                    System.Windows.Forms.Application.DoEvents()
                    System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
                End If
            Loop
            Writer.Write(outbuff, 0, outbyte)
            Writer.Flush()
            Writer.Close()
            Dim RutaFich As String = outfile.Name
            outfile.Close()
            ' Each written file gets back the time stored in its own row.
            If ObsFich1 <> "" Then
                ' Characters 1-4, 5-6, 7-8, 9-10, 11-12 and 13-14 of OBSFICH are taken as year,
                ' month, day, hour, minute and second. This matches the yyyyMMddHHmmss format
                ' written on upload.
                My.Computer.FileSystem.GetFileInfo(RutaFich).LastWriteTime = New DateTime(CInt(Mid(ObsFich1, 1, 4)), CInt(Mid(ObsFich1, 5, 2)), CInt(Mid(ObsFich1, 7, 2)), CInt(Mid(ObsFich1, 9, 2)), CInt(Mid(ObsFich1, 11, 2)), CInt(Mid(ObsFich1, 13, 2)))
            End If
        End While
        MiReader.Close()
        MiConn2.Close()

    End Sub

    ''' <summary>
    ''' Returns False for an empty, "." or ".." name, for a name with invalid file-name characters
    ''' (which include path separators), and for a folder that has invalid path characters, a colon,
    ''' or any ".." segment. A Nothing or empty folder passes.
    ''' </summary>
    Private Function Es_Ruta_Relativa_Valida(ByVal Carpeta As String, ByVal Nombre As String) As Boolean
        If String.IsNullOrEmpty(Nombre) OrElse Nombre = "." OrElse Nombre = ".." Then Return False
        If Nombre.IndexOfAny(Path.GetInvalidFileNameChars()) >= 0 Then Return False
        If Carpeta Is Nothing Then Return True
        If Carpeta.IndexOfAny(Path.GetInvalidPathChars()) >= 0 OrElse Carpeta.IndexOf(":"c) >= 0 Then Return False
        For Each Parte As String In Carpeta.Split("\"c, "/"c)
            If Parte.Trim() = ".." Then Return False
        Next
        Return True
    End Function

    ''' <summary>
    ''' Reads the whole file into memory. A length above Integer.MaxValue makes CInt throw an
    ''' OverflowException.
    ''' </summary>
    Public Function GetFicheroParaUpload(filePath As String) As Byte()

        Dim fs As FileStream = New FileStream(filePath, FileMode.Open, FileAccess.Read)
        Dim br As BinaryReader = New BinaryReader(fs)

        GetFicheroParaUpload = br.ReadBytes(CInt(fs.Length))
        br.Close()
        fs.Close()

    End Function

    ''' <summary>
    ''' Writes the IMAIMA blob of each IMA row with code 1 to one fixed file path, so a later row
    ''' overwrites an earlier one. It uses the same 100-byte chunk loop as
    ''' Descargar_Ficheros_CONFIGCLI.
    ''' </summary>
    Public Sub Download_Fichero_SQL()
        ' del blob a un fichero

        Dim MiComm As SqlCommand
        Dim MiReader As SqlDataReader

        MiComm = New SqlCommand("SELECT CODIMA, IMAIMA FROM IMA WHERE CODIMA = 1 ", ConexionSQL)

        Dim outfile As FileStream
        Dim Writer As BinaryWriter
        Dim buffersize As Integer
        Dim outbyte As Long
        Dim StartAt As Long

        buffersize = 100
        Dim outbuff(buffersize - 1) As Byte
        StartAt = 0

        ConexionSQL.Open()

        MiReader = MiComm.ExecuteReader(CommandBehavior.SequentialAccess)

        While MiReader.Read

            MiReader.GetInt32(0).ToString()

            outfile = New FileStream("c:\BRALETRO-S7\art_000.rpt", FileMode.Create, FileAccess.Write)
            Writer = New BinaryWriter(outfile)
            StartAt = 0
            outbyte = MiReader.GetBytes(1, StartAt, outbuff, 0, buffersize)

            Do Until outbyte < buffersize
                Writer.Write(outbuff)
                Writer.Flush()
                StartAt = StartAt + buffersize
                outbyte = MiReader.GetBytes(1, StartAt, outbuff, 0, buffersize)
            Loop
            Writer.Write(outbuff, 0, outbyte)
            Writer.Flush()
            Writer.Close()
            outfile.Close()
        End While
        MiReader.Close()
        ConexionSQL.Close()

    End Sub
End Module
