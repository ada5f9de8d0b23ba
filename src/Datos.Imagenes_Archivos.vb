Imports System.IO
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports Microsoft.VisualBasic.ApplicationServices
Imports CrystalDecisions.ReportSource
Imports System.Drawing
Imports System.Drawing.Image
Imports System.Drawing.Imaging
Imports Gma.QrCodeNet.Encoding.Windows.Forms
Imports System
Imports System.Data.Sql

Partial Module Datos

    ''' <summary>
    ''' Runs the statement batched when on SQL Server. SET ROWCOUNT caps each run at 10000 rows, and
    ''' the WHILE repeats the statement until a run touches no rows. Example: a DELETE matching
    ''' 25000 rows runs as 10000, 10000, 5000 and then 0. On Access the statement runs once as
    ''' given.
    ''' </summary>
    Sub Gran_Sql(ByVal Instruc As String)
        Dim i1 As String, d1 As Boolean, d2 As Boolean, Rdo As DataSet
        If SqlServer Then
            i1 = "SET ROWCOUNT 10000 " & Instruc & " " & "WHILE @@ROWCOUNT!=0 " & Instruc
            Sql(i1, "", False, True)
        Else
            Sql(Instruc, "", True, False)
        End If
    End Sub

    ''' <summary>
    ''' Reads the database version into MiVersion and normalises it. On SQL Server a missing VERSION
    ''' table is created and seeded with "7.000", and No_existia is set to True. A version that does
    ''' not start with "7." ends the application.
    ''' </summary>
    Sub Open_Version(ByRef No_existia As Boolean)
        Dim CnnV As New SqlClient.SqlConnection(), Da As New SqlClient.SqlDataAdapter(), cm As New SqlClient.SqlCommand()
        Dim Rs As New DataSet()
        No_existia = False
        MiVersion = ""
        ' Clears Err so that an earlier error cannot send a successful read into the
        ' table-creation branch.
        Err().Clear()
        If SqlServer Then
            CnnV.ConnectionString = Genera_Cnn("", "")
            Da.SelectCommand = New SqlCommand("SELECT * FROM VERSION", CnnV) : CnnV.Open()
            Try
                ' When Fill throws, for example because VERSION does not exist, the Catch block is
                ' where the table gets created. Inside Try, Err stays zero after a successful
                ' Fill.
                Da.Fill(Rs)
                If Err().Number <> 0 Then
                    No_existia = True
                    cm = New SqlClient.SqlCommand("CREATE TABLE VERSION ( VER CHAR(10) )", CnnV) : cm.ExecuteNonQuery()
                    cm = New SqlClient.SqlCommand("CREATE UNIQUE INDEX I_VERSION ON VERSION ([VER])", CnnV) : cm.ExecuteNonQuery()
                    MiVersion = "7.000"
                    cm = New SqlClient.SqlCommand("INSERT INTO VERSION ( VER ) VALUES ( '" & Trim(MiVersion) & "')", CnnV) : cm.ExecuteNonQuery()
                Else
                    ' The marker file is deleted only after the table has actually been read.
                    If Existe_fic(Glo_Path & "VERSION7.DAT", False) Then Kill(Glo_Path & "VERSION7.DAT") 'Así se sabe fiable 
                    If Rs.Tables(0).Rows.Count > 0 Then MiVersion = Trim(Rs.Tables(0).Rows(0)(0))
                End If
            Catch ex As Exception
                If Err().Number <> 0 Then
                    No_existia = True
                    cm = New SqlClient.SqlCommand("CREATE TABLE VERSION ( VER CHAR(10) )", CnnV) : cm.ExecuteNonQuery()
                    cm = New SqlClient.SqlCommand("CREATE UNIQUE INDEX I_VERSION ON VERSION ([VER])", CnnV) : cm.ExecuteNonQuery()
                    MiVersion = "7.000"
                    cm = New SqlClient.SqlCommand("INSERT INTO VERSION ( VER ) VALUES ( '" & Trim(MiVersion) & "')", CnnV) : cm.ExecuteNonQuery()
                Else
                    If Existe_fic(Glo_Path & "VERSION7.DAT", False) Then Kill(Glo_Path & "VERSION7.DAT") 'Así se sabe fiable 
                    MiVersion = Trim(Rs.Tables(0).Rows(0)(0))
                End If
            End Try
            CnnV.Close()
        Else
            Datos_Access.Open_Version_Access(No_existia)
        End If
        ' Both the SQL Server and Access paths meet here, so every rule below applies to either
        ' source.
        MiVersion = Trim(MiVersion)
        If Nada(MiVersion, False) Then MsgBox("**************************************************************************" & vbCr & "AVISO IMPORTANTE: No se pudo detectar la versión. Tabla VERSION. Contacte con el servicio técnico." & vbCr & "**************************************************************************")
        If Mid(MiVersion, 1, 2) = "7." And Len(Trim(MiVersion)) = 4 Then MiVersion = Mid(MiVersion, 1, 2) & "0" & Mid(MiVersion, 3, 2)
        If Mid(MiVersion, 1, 3) = "X7." And Len(Trim(MiVersion)) = 5 Then MiVersion = Mid(MiVersion, 1, 3) & "0" & Mid(MiVersion, 4, 2)
        ' A leading X marks a flagged update. Two known values are accepted silently. Any other
        ' value is accepted only if the user answers Yes. In either case the X is removed and the
        ' table is rewritten.
        If Mid(MiVersion, 1, 1) = "X" Then
            If MiVersion = "X7.095" Or MiVersion = "X7.690" Then
                MiVersion = Replace(MiVersion, "X", "")
                Sql("UPDATE VERSION SET VER = '" & MiVersion & "'", "", False, True)
            Else
                MsgBox("AVISO: Error en la actualización de la versión " & MiVersion)
                If MsgBoxResult.Yes = MsgBox("¿Deseas intentar con una versión anterior?", MsgBoxStyle.DefaultButton2 + MsgBoxStyle.YesNo) Then
                    MiVersion = Replace(MiVersion, "X", "")
                    Sql("UPDATE VERSION SET VER = '" & MiVersion & "'", "", False, True)
                Else
                    If System.Diagnostics.Debugger.IsAttached Then System.Diagnostics.Debugger.Break()
                End If
            End If
        End If
        ' End stops the whole process at once, so no caller code runs after a version that is not
        ' 7.x.
        If Mid(MiVersion, 1, 2) <> "7." Then
            MsgBox("Esta aplicación necesita trabajar con una base de datos de la versión 7.x" & vbCr & "Contacte con el servicio técnico para convertir su base de datos de versión " & MiVersion)
            End
        End If
        ' These objects are disposed on the Access path too, where they were created but never
        ' opened.
        CnnV.Dispose() : CnnV = Nothing
        cm.Dispose() : cm = Nothing
        Rs.Dispose() : Rs = Nothing
    End Sub

    ''' <summary>
    ''' Decodes the given bytes as an image, re-encodes it as JPEG and writes it into one column
    ''' through a parameterised UPDATE. The table, column and WHERE text are joined in as raw SQL,
    ''' so the caller must pass valid SQL fragments.
    ''' </summary>
    Sub Guarda_Imagen_Campo(ByRef Werr As Boolean, ByVal Tabla As String, ByVal CamposClave As String, ByVal CampoImagen As String, ByVal Condicion As String, ByVal DatoCampoImagen As Byte())
        Dim MsgTexto As String, Pic As New PictureBox(), Mi_Byte As Byte(), m As MemoryStream, lstrLigaBBDD As String
        Mi_Byte = DatoCampoImagen
        m = New MemoryStream(Mi_Byte, 0, Mi_Byte.Length)
        m.Write(Mi_Byte, 0, Mi_Byte.Length)
        ' Write leaves the position at the end of the stream. It must go back to 0 or FromStream
        ' would read nothing.
        m.Position = 0
        Pic.Image = Image.FromStream(m)
        Dim Comando As New SqlCommand("UPDATE " & Tabla & " SET " & CampoImagen & " = @BLOBData WHERE " & Condicion, ConexionSQL)
        Dim MemStream As New MemoryStream
        ' The stored value is always JPEG, whatever format the input bytes had.
        Pic.Image.Save(MemStream, Drawing.Imaging.ImageFormat.Jpeg)
        ' VB array bounds are inclusive, so an upper bound of Length - 1 gives exactly Length
        ' bytes.
        Dim Datos(CInt(MemStream.Length - 1)) As Byte
        MemStream.Position = 0
        MemStream.Read(Datos, 0, CInt(MemStream.Length))
        ' The full constructor sets the VarBinary size to the exact byte count, so the value is
        ' sent without truncation.
        Dim ParametroBLOB As New SqlParameter("@BLOBData", SqlDbType.VarBinary, Datos.Length, ParameterDirection.Input, False, 0, 0, Nothing, DataRowVersion.Current, Datos)
        Comando.Parameters.Add(ParametroBLOB)
        ' Uses the shared ConexionSQL, which must be closed on entry because Open throws on an
        ' open connection. An exception in ExecuteNonQuery leaves it open.
        ConexionSQL.Open()
        Comando.ExecuteNonQuery()
        ConexionSQL.Close()
    End Sub

    ''' <summary>
    ''' Stores an image column from one of two sources. With an empty Fichero and a bitmap on the
    ''' clipboard, the clipboard image is encoded and stored. Otherwise the named file's bytes are
    ''' stored unchanged on SQL Server, or the work is handed to the Access routine.
    ''' </summary>
    Sub Guarda_Imagen(ByRef Werr As Boolean, ByVal Tabla As String, ByVal CamposClave As String, ByVal CampoImagen As String, ByVal Condicion As String, ByVal Fichero As String)
        Dim MsgTexto As String, lstrLigaBBDD As String,
            Mi_Byte As Byte(), m As MemoryStream, MemoryImage As Bitmap

        If Fichero = "" And Clipboard.GetDataObject().GetDataPresent(DataFormats.Bitmap) Then
            Dim Pic As New PictureBox()
            Pic.Image = Clipboard.GetDataObject().GetData(DataFormats.Bitmap)
            Dim Comando As New SqlCommand("UPDATE " & Tabla & " SET " & CampoImagen & " = @BLOBData WHERE " & Condicion, ConexionSQL)
            Dim MemStream As New MemoryStream
            ' One company configuration keeps clipboard images as PNG. All others use JPEG.
            If Empresa("IXNERIO") Then
                Pic.Image.Save(MemStream, Drawing.Imaging.ImageFormat.Png)  'ENGANCHE IXNERIO
            Else
                Pic.Image.Save(MemStream, Drawing.Imaging.ImageFormat.Jpeg) 'ó Jpeg ó Png
            End If
            Dim Datos(CInt(MemStream.Length - 1)) As Byte
            MemStream.Position = 0
            MemStream.Read(Datos, 0, CInt(MemStream.Length))
            Dim ParametroBLOB As New SqlParameter("@BLOBData", SqlDbType.VarBinary, Datos.Length, ParameterDirection.Input, False, 0, 0, Nothing, DataRowVersion.Current, Datos)
            Comando.Parameters.Add(ParametroBLOB)
            ConexionSQL.Open()
            Comando.ExecuteNonQuery()
            ConexionSQL.Close()
        Else
            If Cadena(Fichero) <> "" Then
                ' The file is not decoded or re-encoded here, so any file type is accepted as it
                ' is.
                If SqlServer Then
                    Dim Comando As New SqlCommand("UPDATE " & Tabla & " SET " & CampoImagen & " = @BLOBData WHERE " & Condicion, ConexionSQL)
                    Dim RutaArchivo As String = Fichero
                    Dim MiFileStream As New FileStream(RutaArchivo, FileMode.Open, FileAccess.Read)
                    Dim Datos(CInt(MiFileStream.Length - 1)) As Byte
                    MiFileStream.Read(Datos, 0, Datos.Length)
                    MiFileStream.Close()
                    Dim ParametroBLOB As New SqlParameter("@BLOBData", SqlDbType.VarBinary, Datos.Length, ParameterDirection.Input, False, 0, 0, Nothing, DataRowVersion.Current, Datos)
                    Comando.Parameters.Add(ParametroBLOB)
                    ConexionSQL.Open()
                    Comando.ExecuteNonQuery()
                    ConexionSQL.Close()
                Else
                    Datos_Access.Guarda_Imagen_Access(Werr, Tabla, CamposClave, CampoImagen, Condicion, Fichero)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Loads one image from a table. Werr is True on a query failure, a NULL value or bytes that
    ''' are not an image. When no row matches, Werr stays False and Imagen is left unchanged.
    ''' </summary>
    Sub Carga_Imagen(ByRef Werr As Boolean, ByVal Tabla As String, ByVal CamposClave As String,
                     ByVal CampoImagen As String, ByVal Condicion As String, ByRef Imagen As Image)
        ' For two company configurations, the IMA table is read from another database through a
        ' three-part name.
        If (Empresa("CELDA") Or Empresa("BRASADEX")) And Tabla = "IMA" Then Tabla = "CCH0..IMA"
        Werr = False
        If SqlServer Then
            Dim Cmm As New SqlCommand("SELECT " & CamposClave & "," & CampoImagen & " FROM " & Tabla & " WHERE " & Condicion, ConexionSQL)
            Dim Da As New SqlDataAdapter(Cmm)
            Dim Imagenes As New DataSet
            Dim Li As Integer
            Try : Da.Fill(Imagenes, "BLOB")
            Catch ex As Exception
                ' Unattended runs (automatic mode or a running task) skip the message box but
                ' still report the failure through Werr.
                If Not Glo_Automatico And Not Ejecutando_Tarea Then MsgBox("Error al cargar imagen en " & Tabla & " -> " & Condicion)
                Werr = True : Imagen = Nothing
                Exit Sub
            End Try
            Li = Imagenes.Tables("BLOB").Rows.Count
            If Li > 0 Then
                ' When several rows match, only the last one is used. A NULL image sets Werr and
                ' leaves Imagen untouched.
                If Imagenes.Tables("BLOB").Rows(Li - 1)(CampoImagen) Is System.DBNull.Value Then Werr = True : Exit Sub  ' Evita imagenes nulas
                Dim Binario As Byte() = Imagenes.Tables("BLOB").Rows(Li - 1)(CampoImagen)
                Dim m As New MemoryStream(Binario)
                ' The stream is not disposed. An Image created by FromStream keeps reading from
                ' its stream for its lifetime.
                Try : Imagen = Image.FromStream(m)
                Catch ex As Exception : Err().Clear() : Werr = True : Exit Sub  ' Evita imagenes incorrectas
                End Try
                m = Nothing
            End If
            Imagenes.Clear()
        Else
            Datos_Access.Carga_Imagen_Access(Werr, Tabla, CamposClave, CampoImagen, Condicion, Imagen)
        End If
    End Sub

    ''' <summary>
    ''' Turns an image column of a row into an Image. NULL gives Nothing. Undecodable bytes show a
    ''' message and also give Nothing. For the IMAART column the message includes the row's CODART.
    ''' </summary>
    Function Convierte_Dato_Imagen(ByVal Fila As DataRow, ByVal Campo As String) As Image
        Dim MsgTexto As String, Pic As PictureBox, Binario As Byte(), m As MemoryStream, Imagen As Image
        ' Carga imagen
        If Fila(Campo) Is System.DBNull.Value Then
            Convierte_Dato_Imagen = Nothing
        Else
            Binario = Fila(Campo)
            m = New MemoryStream(Binario)
            Try
                Imagen = Image.FromStream(m)
            Catch ex As Exception
                MsgTexto = "Error en imagen"
                If Campo = "IMAART" Then MsgTexto = MsgTexto & " Artículo: " & Fila("CODART")
                MsgBox(MsgTexto)
                Imagen = Nothing
            End Try
            Convierte_Dato_Imagen = Imagen
        End If
    End Function

    ''' <summary>
    ''' Stores a file in table ARC. When CodARC is 0, a new ARC row is created first, linked to
    ''' Tabla and Codigo. Then the name, extension and content are written inside a transaction.
    ''' CodARC is passed ByVal, so a newly assigned code does not reach the caller.
    ''' </summary>
    Sub Guarda_Archivo(ByRef Werr As Boolean, ByVal CodARC As Integer, ByVal Tabla As String, ByVal Codigo As String, ByVal Fichero As String)
        Dim i As Short, Ext As String = "", StrSql As String, Im_ARC As DataRow
        Dim cm As SqlCommand, tr As SqlTransaction
        If Existe_fic(Fichero, True) Then
            Dim Fic As FileInfo = New FileInfo(Fichero), Longitud As Long = Fic.Length
            Dim fs As FileStream = New FileStream(Fichero, FileMode.Open, FileAccess.Read)
            Dim br As BinaryReader = New BinaryReader(fs)
            Dim Arc As Byte() = br.ReadBytes(CInt(Longitud))
            br.Close()
            fs.Close()

            ' Collects characters from the end back to the last dot. Example: "C:\d\a.pdf" gives
            ' Ext "pdf". A path with no dot makes the whole path the extension.
            For i = Len(Fichero) To 1 Step -1
                If Mid(Fichero, i, 1) = "." Then Exit For
                Ext = Mid(Fichero, i, 1) & Ext
            Next
            If CodARC = 0 Then
                Im_ARC = New_row("ARC")
                ' The new code is the current maximum plus 1. Example: with CODARC values 1 to 7
                ' in the table, the new row gets 8.
                Im_ARC("CODARC") = 1 + Max_Campo("ARC", "CODARC", "", "") : CodARC = Im_ARC("CODARC")
                Im_ARC("FICARC") = Tabla
                Im_ARC("CLVARC") = Codigo
                Im_ARC("FECARC") = Glo_Hoy
                Version7.QuitarNulos(Im_ARC, True, False, "")
                Graba("ARC", Im_ARC, "A", "", False, "", "", "", "", "")
            End If
            'Inserta
            StrSql = "UPDATE ARC SET NOMARCARC = @Filename, EXTARCARC = @Extension, ARCARC = @Content, FECARC = '" & Glo_Hoy & "' WHERE CODARC = " & CodARC
            cm = New SqlCommand()
            With cm
                .Connection = ConexionSQL
                .CommandType = CommandType.Text
                .CommandText = StrSql
                .Parameters.Add(New SqlParameter("@FileName", Fichero))
                .Parameters.Add(New SqlParameter("@Extension", Ext))
                .Parameters.Add(New SqlParameter("@Content", Arc))
            End With
            ConexionSQL.Open()
            Try
                ' The single UPDATE runs in a transaction. Only SqlException is caught, rolled
                ' back and reported through Werr. Other exception types propagate, although
                ' Finally still closes the connection.
                tr = cm.Connection.BeginTransaction()
                cm.Transaction = tr
                cm.ExecuteNonQuery()
                tr.Commit()
            Catch ex As SqlException
                ' tr is still Nothing when BeginTransaction itself failed, so Rollback is skipped
                ' in that case.
                If tr IsNot Nothing Then tr.Rollback()
                Werr = True
            Finally
                tr = Nothing
                ConexionSQL.Close()
            End Try
            cm = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Writes the stored bytes of ARC row CodARC to Fichero and opens the file with its associated
    ''' program. It never overwrites an existing file, and every error ends up in one message box.
    ''' </summary>
    Sub Recupera_Archivo(ByVal CodARC As Integer, ByVal Fichero As String)
        Dim StrSql As String, ds As DataSet, Ext As String, DataBuffer() As Byte
        Try
            StrSql = "SELECT ARCARC, NOMARCARC, EXTARCARC FROM ARC WHERE CODARC = " & CodARC
            ds = Sel(StrSql, "", "", False, False, "", "", False)
            ' comprobar que existan registros en el dataset
            If ds.Tables(0).Rows.Count = 0 Then
                MsgBox("Código de archivo " & CodARC & " no encontrado")
            Else
                Ext = "." & ds.Tables(0).Rows(0)("EXTARCARC")
                ' The stored extension is added only when the path has no dot anywhere. A dot in a
                ' folder name also suppresses it. Example: "C:\tmp\doc" with "pdf" gives
                ' "C:\tmp\doc.pdf".
                If InStr(Fichero, ".") = 0 Then Fichero = Fichero & Ext
                If Existe_fic(Fichero, False) Then
                    MsgBox("El fichero ya existe. Elija otra ubicación")
                Else
                    DataBuffer = CType(ds.Tables(0).Rows(0)("ARCARC"), Byte())
                    File.WriteAllBytes(Fichero, DataBuffer)
                    Using Proceso As New Process()
                        Proceso.StartInfo = New ProcessStartInfo(Fichero)
                        Proceso.Start()
                        ' Blocks the calling thread until the opened program exits.
                        Proceso.WaitForExit()
                    End Using
                End If
            End If
        Catch ex As Exception
            MsgBox("Error en la recuperación del archivo - " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Builds the invoice's validation address from the company tax ID, series (Doc &amp; Tip &amp;
    ''' Num), date and amount. It renders that address as a QR image and stores the image as JPEG in
    ''' the CFC row keyed by Doc, Tip and Num.
    ''' </summary>
    Sub Guarda_VFQRCFC(ByVal Doc As String, ByVal Tip As String, ByVal Num As String, ByVal Fec As String, ByVal Tot As String)
        'Aqui se arma el QR Verifactu para impresión en las facturas no en el momento de la emisión de verifactu. Esto es porque, a pesar de las exigencias 
        '  de que no se emita la factura sin su QR, funciona porque no es pieza mandataria inicial. Si intentas emitirla sin QR el SCI se daña por falta de conexión

        Dim url As String, Qr As New QrCodeImgControl
        Depura("Generando VFQRCFC QR Verifactu " & Doc & "-" & Tip & "-" & Num & " " & Fec & " " & Tot, False)
        ' Fec is parsed with CDate under the current culture and written as dd-MM-yyyy. Replace
        ' turns a decimal comma into a dot. Example: 1234,5 is sent as 1234.5.
        url = "https://prewww2.aeat.es/wlpl/TIKE-CONT/ValidarQR" & "?nif=" & Arr_Nif(Glo_Emp_cif) & "&numserie=" & Doc & Tip & Num & "&fecha=" & Format(CDate(Fec), "dd-MM-yyyy") & "&importe=" & Replace(Valor(Tot), ",", ".")
        ' Cloning gives an image that does not depend on the control that rendered it.
        Qr.Text = url : Dim QrImage As Image = Qr.Image.Clone

        Dim Comando As New SqlCommand("UPDATE CFC SET VFQRCFC = @BLOBData WHERE DOCCFC = @Doc AND TIPCFC = @Tip AND NUMCFC = @Num", ConexionSQL)
        Dim MemStream As New MemoryStream
        QrImage.Save(MemStream, System.Drawing.Imaging.ImageFormat.Jpeg)
        Dim Datos(CInt(MemStream.Length - 1)) As Byte
        MemStream.Position = 0 : MemStream.Read(Datos, 0, CInt(MemStream.Length))
        Dim ParametroBLOB As New SqlParameter("@BLOBData", SqlDbType.VarBinary, Datos.Length, ParameterDirection.Input, False, 0, 0, Nothing, DataRowVersion.Current, Datos)
        Comando.Parameters.Add(ParametroBLOB)
        ' Concatenating with "" turns a Nothing argument into an empty string, so the parameter
        ' always has a value.
        Comando.Parameters.AddWithValue("@Doc", Doc & "")
        Comando.Parameters.AddWithValue("@Tip", Tip & "")
        Comando.Parameters.AddWithValue("@Num", Num)
        ConexionSQL.Open() : Comando.ExecuteNonQuery() : ConexionSQL.Close()

        'Liberando objetos
        Qr = Nothing : QrImage = Nothing : MemStream = Nothing : ParametroBLOB = Nothing
        Exit Sub

    End Sub

    ''' <summary>
    ''' Runs a stored procedure and returns its DataSet, either on Cnn_Str or, when that is empty,
    ''' on the shared ConexionSQL. Werr is True on failure and also when the first result table has
    ''' no rows.
    ''' </summary>
    Function Proc_Alm_Generico(ByRef Werr As Boolean, ByVal Nombre_Proc_Alm As String, ByVal Cnn_Str As String,
                    Optional ByVal Par1 As String = "", Optional ByVal Par2 As String = "", Optional ByVal Par3 As String = "", Optional ByVal Par4 As String = "") As DataSet
        'Devuelve el dataset y comunica en Werr si hay error
        Dim Da As New SqlDataAdapter(), Rs As New DataSet(), CnnSql As SqlConnection, cm As SqlCommand
        Werr = False
        If Cnn_Str <> "" Then
            CnnSql = New SqlConnection(Cnn_Str)
            Da = New SqlDataAdapter(Nombre_Proc_Alm, CnnSql)
        Else
            Da = New SqlDataAdapter(Nombre_Proc_Alm, ConexionSQL)
        End If

        Da.SelectCommand.CommandType = CommandType.StoredProcedure
        ' Only Par1 is sent, always as @CODART (varchar, 15 characters).
        Da.SelectCommand.Parameters.Add("@CODART", SqlDbType.VarChar, 15).Value = Par1

        Da.SelectCommand.CommandTimeout = 300   'defecto es 30
        Depura("AccesoDatos: PROCEDIMIENTO ALMACENADO " & Nombre_Proc_Alm & " PARÁMETROS : " & Par1, False)

        Dim Reintentos As Int16 = 0
        ' Faults are recognised by Spanish message text. Time-outs, transport faults and network
        ' faults retry at once until 5 attempts have failed. A deadlock waits before retrying and
        ' allows up to 15 attempts.
        Do

            Try
                Werr = False
                Da.Fill(Rs) : If Rs.Tables(0).Rows.Count = 0 Then Werr = True
            Catch ex As Exception
                Werr = True
                Reintentos = Reintentos + 1
                If InStr(ex.ToString, "tiempo de espera") > 0 And Reintentos < 5 Then Continue Do
                If InStr(ex.ToString, "en el nivel del transporte") > 0 And Reintentos < 5 Then Continue Do
                If InStr(ex.ToString, "relacionado con la red") > 0 And Reintentos < 5 Then Continue Do
                If InStr(ex.ToString, "interbloqueo") > 0 And Reintentos < 15 Then Retardo(5) : Continue Do ' Interbloqueo
                ' Avisa_Error decides whether an unretried error is shown to the user or only
                ' written to the debug log.
                If Avisa_Error Then MsgBox(ex.ToString & " en " & vbCr & Nombre_Proc_Alm & " : " & Par1, vbCritical, "AVISO IMPORTANTE")
                If Not Avisa_Error Then Depura("### Error sub Proc_Alm_Generico ### " & Nombre_Proc_Alm, False)

            End Try
            ' Reached after a successful fill or after an error that is not retried, so the loop
            ' always ends here.
            Exit Do
        Loop

        Return (Rs)
    End Function

End Module
