' Two routines move data into the current SQL Server catalog. Ejecuta_Instrucciones_Sql cuts a
' script into batches at lines ending in GO, rewrites double quotes and the #s#/#d# markers, and
' runs each batch in turn on one SqlConnection, retrying certain failures. Trasvase_Access_Sql
' registers a chosen .mdb file as the linked server SOFYSMDB, then goes through the user tables of
' the catalog. For each one it checks the Access dates, empties the SQL table and copies in the
' columns both sides share. It then drops the linked server and runs fixed updates and maintenance
' calls, so the linked server must exist for the whole table loop.
Partial Module Datos
    ''' <summary>
    ''' An empty ConnStr uses ConexionSQL's connection string. Batches are stored from index 1 of
    ''' Instruc, and both the splitting and the execution loops rely on that.
    ''' </summary>
    Public Sub Ejecuta_Instrucciones_Sql(Instrucciones As String, Optional ConnStr As String = "")
        Dim Instruc() As String
        Dim W_Cnn_Bd As SqlClient.SqlConnection
        Dim Linea As String
        Dim intentos As Short
        Dim Esta_bien As Boolean

        ' Returns at once, with no connection created, when Nada reports the script as empty.
        If Nada(Instrucciones) = True Then Exit Sub
        'Filtramos los bloques de instrucciones
        If ConnStr = "" Then
            W_Cnn_Bd = New SqlClient.SqlConnection(ConexionSQL.ConnectionString)
        Else
            W_Cnn_Bd = New SqlClient.SqlConnection(ConnStr)
        End If
        Linea = ""
        ' Slot 0 is never filled, so a script with no text after splitting runs nothing.
        ReDim Instruc(0)
        ' Characters pile up in Linea and only vbCr triggers the GO check. The vbLf of a CRLF pair
        ' therefore starts the next piece of text, which is why the tests below look for vbLf
        ' before GO.
        For I = 1 To Len(Instrucciones)
            If Mid(Instrucciones, I, 1) = vbCr Then
                If Len(Linea) > 1 Then
                    Esta_bien = False
                    ' Example: Linea = "SELECT 1" & vbCr & vbLf & "GO" has length 12, and the
                    ' character before GO is vbLf. Keeping the first 8 characters drops GO, vbLf
                    ' and vbCr, which stores "SELECT 1".
                    If Mid(Linea, Len(Linea) - 1, 2) = "GO" Then
                        If Len(Linea) > 4 Then
                            If (Mid(Linea, Len(Linea) - 2, 1) = " ") Or (Mid(Linea, Len(Linea) - 2, 1) = vbLf) Then Esta_bien = True Else Esta_bien = False
                            If Esta_bien Then
                                Linea = Mid(Linea, 1, Len(Linea) - 4) ' Quitamos el Go
                                ReDim Preserve Instruc(UBound(Instruc) + 1)
                                Instruc(UBound(Instruc)) = Linea
                                Linea = ""
                            End If
                        Else
                            ' A GO alone at the start (Linea of 4 or fewer characters) is
                            ' discarded rather than stored as a batch. The vbCr is still appended
                            ' below, so Linea restarts as vbCr.
                            If Replace(Linea, " ", "") = vbLf & "GO" Or Replace(Linea, " ", "") = "GO" Then
                                Linea = ""
                            End If
                        End If
                    End If
                    ' When no batch was closed, the vbCr is kept so that line breaks inside a
                    ' batch survive.
                    If Not Esta_bien Then Linea = Linea & Mid(Instrucciones, I, 1)
                Else
                    Linea = Linea & Mid(Instrucciones, I, 1)
                End If
            Else
                Linea = Linea & Mid(Instrucciones, I, 1)
            End If
        Next I
        ' Text after the last vbCr becomes the final batch, with a trailing GO removed by the same
        ' rule as above.
        If Nada(Linea) = False And Len(Linea) > 1 Then
            If Mid(Linea, Len(Linea) - 1, 2) = "GO" AndAlso Len(Linea) > 4 AndAlso ((Mid(Linea, Len(Linea) - 2, 1) = " ") Or (Mid(Linea, Len(Linea) - 2, 1) = vbLf)) Then Linea = Mid(Linea, 1, Len(Linea) - 4)
            ReDim Preserve Instruc(UBound(Instruc) + 1)
            Instruc(UBound(Instruc)) = Linea
        End If
        Try

            ' If opening fails, the outer Catch shows the error and no batch runs. Failures of
            ' single batches are handled inside the retry loop instead.
            W_Cnn_Bd.Open()
            For I = 1 To UBound(Instruc)
                ' A batch with a double quote but no INSERT or UPDATE has all its double quotes
                ' turned into single quotes. INSERT and UPDATE batches are converted only when
                ' quote patterns such as ("...") or = "..." appear.
                If InStr(Instruc(I), Chr(34)) And InStr(Instruc(I), "INSERT") = 0 And InStr(Instruc(I), "UPDATE") = 0 Then
                    Instruc(I) = Replace(Instruc(I), Chr(34), "'")
                ElseIf InStr(Instruc(I), "('") = 0 And InStr(Instruc(I), "')") > 0 And (InStr(Instruc(I), "(" & Chr(34)) > 0 Or InStr(Instruc(I), Chr(34) & ")") > 0) And InStr(Instruc(I), "INSERT ") > 0 Or (InStr(Instruc(I), " = """) > 0 Or InStr(Instruc(I), "=" & Chr(34)) > 0) And (InStr(Instruc(I), "UPDATE") > 0 Or InStr(Instruc(I), "INSERT") > 0) Then
                    Instruc(I) = Replace(Instruc(I), Chr(34), "'")
                End If
                ' The markers are replaced after the quote conversion, so a #d# still reaches the
                ' server as a real double quote.
                If InStr(Instruc(I), "#") > 0 Then
                    Instruc(I) = Replace(Instruc(I), "#" & "s" & "#", Chr(39))
                    Instruc(I) = Replace(Instruc(I), "#" & "d" & "#", Chr(34))
                End If
                Depura("AccesoDatos: " & Instruc(I))
                ' intentos counts every failure of this batch, whatever its kind. Timeout,
                ' transport and network messages get at most 5 attempts in all, and deadlocks up
                ' to 15 with Retardo(5) between them. Matching is on Spanish message text, so
                ' messages in other languages fall through to the dialog.
                intentos = 0
                Do
                    Try
                        ' State 0 is ConnectionState.Closed. The connection is reopened when an
                        ' earlier failure has closed it.
                        If W_Cnn_Bd.State = 0 Then W_Cnn_Bd.Open()
                        Dim cmd As SqlClient.SqlCommand
                        cmd = New SqlClient.SqlCommand(Instruc(I), W_Cnn_Bd)
                        cmd.CommandTimeout() = 0 ' Sin limite de tiempo
                        cmd.ExecuteNonQuery()
                        Exit Do
                    Catch ex As Exception
                        intentos = intentos + 1
                        If InStr(ex.ToString, "tiempo de espera") > 0 And intentos < 5 Then
                            Continue Do
                        ElseIf InStr(ex.ToString, "en el nivel del transporte") > 0 And intentos < 5 Then
                            Continue Do
                        ElseIf InStr(ex.ToString, "relacionado con la red") > 0 And intentos < 5 Then
                            Continue Do
                        ElseIf InStr(ex.ToString, "interbloqueo") > 0 And intentos < 15 Then
                            Retardo(5)
                            Continue Do
                        Else
                            ' Any other error, or retries used up, shows the batch and skips it.
                            ' The remaining batches still run.
                            MsgBox("AVISO: Ejecute la instrucción desde el analizador de consultas (" & Glo_Catalogo & ")" & vbCr & ex.ToString & vbCr & "Error en la instrucción " & vbCr & Instruc(I), MsgBoxStyle.Critical, "Error en la instrucción (" & Glo_Catalogo & ")")
                            Exit Do
                        End If
                    End Try
                Loop
            Next
            W_Cnn_Bd.Close()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical, "No se ha podido abrir la base de datos")
        End Try
    End Sub
    ''' <summary>
    ''' IdPanta picks the entry of Forms whose Msg1 label shows which table is loading.
    ''' </summary>
    Public Sub Trasvase_Access_Sql(ByVal IdPanta As Short)
        If Not SqlServer Then
            MsgBox("Debe estar en una empresa de SqlServer nueva")
            Exit Sub
        End If
        MsgBox("AVISO: El archivo debe estar ubicado en el disco duro del servidor SqlServer" & vbCr & "La empresa de Access debe estar convertida a la versión 7" & vbCr & "Debe haber hecho una comprobación de base de datos en la empresa Access" & vbCr & "No debe haber ningún usuario utilizando la aplicación.")
        ' The transfer goes on only if the user answers Yes to both confirmations and enters the
        ' expected key. No is the default button.
        If (MsgBoxResult.Yes = MsgBox("¿Aviso se borrarán los datos de " & Glo_Dns & "-" & Glo_Catalogo & " ¿Desea continuar?", MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2)) = False Then Exit Sub
        If InputBox("CLAVE", "CLAVE") <> "EVALCSQL" Then Exit Sub
        Dim R_Sql As DataSet
        Dim Selec, Inser, Access_Fichero As String, Qry_row As DataRow
        Dim Aux As DataSet, Aux2 As DataSet
        Dim C1 As Short
        ' The file is opened by the SQL Server service through the linked server, which is why the
        ' earlier warning says it must be on the server's own disk.
        Access_Fichero = Buscar_Fic("Bases de datos", "*.MDB", AppDrive & "\")
        If Existe_fic(Access_Fichero) = False Then Exit Sub
        If MsgBoxResult.Yes = MsgBox("¿ESTÁ SEGURO QUE DESEA BORRAR TODOS LOS DATOS DE " & Glo_Dns & "-" & Glo_Catalogo & " ¿Desea continuar?", MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2) = False Then Exit Sub
        'Preparamos las tablas de la empresa
        Sql("IF EXISTS (SELECT * FROM MASTER..SYSSERVERS WHERE SRVNAME = 'SOFYSMDB') BEGIN EXEC sp_droplinkedsrvlogin 'SOFYSMDB', 'sa' EXEC sp_dropserver 'SOFYSMDB' END")
        ' Any old SOFYSMDB registration is dropped first, so running this again does not fail on a
        ' duplicate server name. Single quotes in the path are doubled to keep the T-SQL literal
        ' intact.
        Sql("EXEC sp_addlinkedserver 'SOFYSMDB', 'OLE DB Provider for Jet', 'Microsoft.Jet.OLEDB.4.0', '" & Replace(Access_Fichero, "'", "''") & "'")
        ' Maps the local login sa to the Access user Admin with a NULL password.
        Sql("EXEC sp_addlinkedsrvlogin 'SOFYSMDB', false, 'sa', 'Admin', NULL")
        Triggers(False)
        Restricciones(False)
        Dim PidoVaciarDatos As Boolean = True
        ' COP_ORICOP is created with its two rows only if missing. It and VERSION are left out of
        ' the list below, so they are never emptied or reloaded.
        Sql("IF NOT EXISTS ( SELECT NAME FROM SYSOBJECTS WHERE XTYPE = 'U' AND NAME = 'COP_ORICOP') BEGIN CREATE TABLE COP_ORICOP (COD SMALLINT, DES CHAR(20)) INSERT INTO COP_ORICOP VALUES (1, 'ORIGINAL') INSERT INTO COP_ORICOP VALUES (2, 'COPIA') END ")
        R_Sql = Sel("SELECT NAME FROM SYSOBJECTS WHERE XTYPE = 'U' AND NAME <> 'COP_ORICOP' AND NAME <> 'VERSION'  ORDER BY NAME ", False)
        Dim VaciarDatos As Boolean
        For Each Qry_row In R_Sql.Tables(0).Rows
            VaciarDatos = True
            If UCase(Qry_row("NAME")) = "DTPROPERTIES" Then VaciarDatos = False
            If VaciarDatos Then
                Forms(IdPanta).Panta.Msg1.Text = "Cargando..." & Qry_row("NAME") & " (" & Glo_Catalogo & ")" & " en " & Glo_Dns
                ' DoEvents lets the label repaint during the long per-table work.
                System.Windows.Forms.Application.DoEvents()
                Cursor.Current = Cursors.WaitCursor
                'PreparaFechas
                Aux = Sel("SELECT * FROM SOFYSMDB..." & Qry_row("NAME") & " WHERE 1=0")
                ' Aux holds only the column layout of the Access table, since WHERE 1=0 returns no
                ' rows.
                If Aux.Tables.Count > 0 Then
                    For C1 = 0 To Aux.Tables(0).Columns.Count - 1
                        If Aux.Tables(0).Columns(C1).DataType.ToString = "System.DateTime" Then
                            'Cambiamos a null las que tienen hora 00:00:00
                            Sql("UPDATE " & Qry_row("NAME") & " SET " & Aux.Tables(0).Columns(C1).ColumnName & " = NULL WHERE " & Aux.Tables(0).Columns(C1).ColumnName & " = #0:00:00#", Genera_Cnn(Access_Fichero))
                            ' These checks run against the Access file and only warn; the data is
                            ' not changed. Because of MONTH > 1, a date such as 15 January 2060 is
                            ' not counted.
                            If Valor(Sel("SELECT COUNT(*) FROM " & Qry_row("NAME") & " WHERE YEAR(" & Aux.Tables(0).Columns(C1).ColumnName & ") > 2050 AND MONTH(" & Aux.Tables(0).Columns(C1).ColumnName & ") > 1", "", Genera_Cnn(Access_Fichero)).Tables(0).Rows(0).Item(0)) > 0 Then MsgBox("AVISO: Valores de año incorrectos en " & Aux.Tables(0).Columns(C1).ColumnName)
                            If Valor(Sel("SELECT COUNT(*) FROM " & Qry_row("NAME") & " WHERE YEAR(" & Aux.Tables(0).Columns(C1).ColumnName & ") < 1900", "", Genera_Cnn(Access_Fichero)).Tables(0).Rows(0).Item(0)) > 0 Then MsgBox("AVISO: Valores de año incorrectos en " & Aux.Tables(0).Columns(C1).ColumnName)
                        End If
                    Next
                    ' Comprobamos que todas las columnas de la tabla detino estén en la de origen y avisamos de posibles errores al trasvasar datos
                    Aux2 = Sel("SELECT * FROM " & Qry_row("NAME") & " WHERE 1=0")
                    ' Access columns missing from the SQL table are listed only if their names do
                    ' not occur in the exempt list. The match is a substring search of that
                    ' comma-separated text.
                    If Aux.Tables(0).Columns.Count <> Aux2.Tables(0).Columns.Count Then
                        Dim ABorrar As String
                        ABorrar = ""
                        For C1 = 0 To Aux.Tables(0).Columns.Count - 1
                            If Aux2.Tables(0).Columns.IndexOf(Aux.Tables(0).Columns(C1).ColumnName) = -1 And InStr("LT1AGE,LT2AGE,LT3AGE,LT4AGE,LT5AGE,AR1ARA,ACEART,VA2BCO,VA1BCO,CL2CLF,XXXX,CL2CLN,NUM1DES,NUM2DES,NUM3DES,DPOMAE,HPOMAE,DPPMAE,HPPMAE,DAOMAE,HAOMAE,DAPMAE,HAPMAE,DUOMAE,HUOMAE,DUPMAE,HUPMAE,HJOMAE,HJPMAE,SUOMAE,SUPMAE,PR2PRF,PR2PRM,VA1RAP,IMPUSU,ELEUSU,TICUSU,RECUSU,FPAUSU,ARTUSU,FAMUSU,AGEUSU,CLIUSU,DIEUSU,PROUSU,DIPUSU,DOCCLIUSU,TIPCLIUSU,NUMCLIUSU,NRCCLIUSU,DOCPROUSU,TIPPROUSU,NUMPROUSU,NRCPROUSU,VA1USU,CFGLISUSU,VA1Z03,VA2Z03,VA3Z03,VA1Z09,VA2Z09,VA3Z09", UCase(Aux.Tables(0).Columns(C1).ColumnName)) = 0 Then
                                ABorrar = ABorrar & Aux.Tables(0).Columns(C1).ColumnName & ","
                            End If
                        Next
                        If Len(ABorrar) > 1 Then
                            ABorrar = Mid(ABorrar, 1, Len(ABorrar) - 1) ' Quitamos la última coma
                            ' This is only a warning; the table is still emptied and loaded.
                            MsgBox("AVISO IMPORTANTE: La tabla " & Qry_row("NAME") & " NO tiene los mismos campos en Access que en Sql." & vbCrLf & vbCrLf & "       ***** NO SE TRASVASARÁN TODOS LOS DATOS *****" & vbCrLf & vbCrLf & "Campos origen que no se trasvasarán:" & ABorrar, MsgBoxStyle.Critical)
                        End If
                    End If
                    Inser = "INSERT INTO " & Qry_row("NAME") & " "
                    Selec = ""
                    ' The column list follows the SQL table's order and keeps only names also
                    ' found in Access, minus a second exclusion list. SQL columns left out receive
                    ' whatever the table supplies on insert.
                    For C1 = 0 To Aux2.Tables(0).Columns.Count - 1
                        If Aux.Tables(0).Columns.IndexOf(Aux2.Tables(0).Columns(C1).ColumnName) <> -1 Then
                            If InStr("UFCART,UFVART,FEICLA,FEFCLA,CARDOMCLI,CARCLI,CYCDECLI,IMPFACCLI,KMDCLI,REFECDAC,CODIMADRC,CARDOMPRO,", UCase(Aux2.Tables(0).Columns(C1).ColumnName)) = 0 Then
                                Selec = Selec & Aux2.Tables(0).Columns(C1).ColumnName & ","
                            End If
                        End If
                    Next
                    ' PidoVaciarDatos is set True above and never changed, so every processed
                    ' table is emptied, even one with no columns to copy.
                    If PidoVaciarDatos Then Sql("DELETE FROM " & Qry_row("NAME"))
                    ' With no usable column the INSERT is skipped and the table stays empty.
                    If Len(Selec) > 3 Then
                        Selec = Mid(Selec, 1, Len(Selec) - 1) ' Quitamos la última coma
                        ' Example: Selec "COD,DES" gives INSERT INTO T (COD,DES) SELECT COD,DES
                        ' FROM SOFYSMDB...T. The same list on both sides keeps the positions
                        ' matched.
                        Inser = Inser & "(" & Selec & ") SELECT " & Selec & " FROM SOFYSMDB..." & Qry_row("NAME")
                        Sql(Inser)
                    End If
                End If
            End If

        Next
        ' The linked server is removed once every table has been copied.
        Sql("IF EXISTS (SELECT * FROM MASTER..SYSSERVERS WHERE SRVNAME = 'SOFYSMDB') BEGIN EXEC sp_droplinkedsrvlogin 'SOFYSMDB', 'sa' EXEC sp_dropserver 'SOFYSMDB' END")
        ' Detail rows take 'ALB' when their header's VD0CFC is 'ALB' and their own value is empty,
        ' NULL or '0'. The next line does the same for DFP and CFP.
        Sql("UPDATE DFC SET VDLDFC = 'ALB' FROM DFC INNER JOIN CFC ON DOCCFC = DOCDFC AND TIPCFC = TIPDFC AND NUMCFC = CDCDFC WHERE VD0CFC = 'ALB' AND (ISNULL(VDLDFC,'') = '' OR VDLDFC = '0')")
        Sql("UPDATE DFP SET VDLDFP = 'ALB' FROM DFP INNER JOIN CFP ON DOCCFP = DOCDFP AND TIPCFP = TIPDFP AND NUMCFP = CDPDFP WHERE VD0CFP = 'ALB' AND (ISNULL(VDLDFP,'') = '' OR VDLDFP = '0')")
        Sql("UPDATE DAC SET VDLDAC = '' WHERE SUBSTRING(VDLDAC,1,3) = 'ALB'")
        Sql("UPDATE DAP SET VDLDAP = '' WHERE SUBSTRING(VDLDAP,1,3) = 'ALB'")
        Sql("UPDATE PAR SET VALPAR = '5' WHERE CODPAR = 'COP1'")
        Sql("UPDATE PAR SET VALPAR = ' ' WHERE CODPAR = 'BRALETRO-COP3'")
        ' These calls run only after all tables are loaded and the fixed updates are done.
        Reduce_Log_Mdf(True)
        Comprobacion("S", "N", "S", "N", "N")
        Sql("UPDATE PAR SET VALPAR = 'S' WHERE CODPAR = 'COLORES'")
        MsgBox("Trasvase de datos finalizado.")
    End Sub
End Module
