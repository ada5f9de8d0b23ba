Imports System.ComponentModel
Imports System.Data.SqlTypes
Imports System.Data.OleDb
Imports System.Data.Sql
Imports System.Data.SqlClient
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared.ParameterFieldDiscreteValue
Imports System.Security.Cryptography
Imports System.IO.Ports
Imports Gma.QrCodeNet.Encoding
Imports MimeKit
Imports MailKit
Imports System.Net.Mail
Imports System.Net.Mime.MediaTypeNames
Imports System.Data.SqlTypes.SqlString
Partial Module Datos

    ''' <summary>
    ''' Writes the values of one DataRow into the SQL Server table Fic, or passes the work to
    ''' Access_Graba for Access. Columns are matched to Fic by name and then split in two: key
    ''' columns, those listed in Clv.Tables(Fic), form the WHERE clause, and the other columns form
    ''' the SET and INSERT lists. Alta_Modif_Solomodif then picks the statement: "A" inserts and
    ''' fills absent columns from defaults, "S" only updates, and any other value upserts.
    ''' Ha_grabado keeps the caller's value when the permission test fails.
    ''' </summary>
    Public Sub Graba(ByVal Fic As String, ByVal Campos As DataRow, _
                     Optional ByVal Alta_Modif_Solomodif As String = "", _
                     Optional ByVal Cnn_Str As String = "", _
                     Optional ByRef Ha_grabado As Boolean = False, _
                     Optional ByRef Datos_Ant As Object = "", _
                     Optional ByVal Modificados As String = "", _
                     Optional ByVal Fic_Logicos As String = "", _
                     Optional ByVal Campos_A_Eliminar As String = "", _
                     Optional ByVal Nombre_Empresa As String = "")

        ' Str collects value literals and Upd the matching column names for INSERT. ValCol
        ' collects "col = value" pairs for SET, and NomCol collects " AND col = value" key tests
        ' for WHERE.
        Dim Str As String
        Dim Sentencia As String
        Dim NomCol As String
        Dim ValCol As String
        Dim Upd As String
        ' Cmd0 and Ds0 start as empty objects, so the Dispose calls at the end work even when no
        ' statement or query was built.
        Dim Cmd0 As New SqlCommand
        Dim Ds0 As New DataSet
        Dim D As DataColumn = Nothing
        Dim Campos_Son_Intermedias As Boolean

        ' Errores is the retry counter for the upsert and update paths. It starts at 0 and is
        ' reset only before the insert that runs on the shared connection.
        Dim Errores As Short

        ' The write goes ahead in four cases: the user is not limited to queries; Pantallas_Mod
        ' contains "M-" plus the table; the table is CRC or DRC and DsCFGPRE holds the
        ' '(FUN-PERMITEALT=M-CRC)' row; or a CLI write lists RIACLI among the modified fields.
        ' Otherwise the sub does nothing.
        If Not Permiso_Solo_Consultas OrElse (InStr(Pantallas_Mod, "M-" & Fic) > 0) OrElse _
            ((Fic = "CRC" Or Fic = "DRC") And Not UBound(DsCFGPRE.Tables(0).Select("VALCFGPRE='(FUN-PERMITEALT=M-CRC)'")) = -1) _
            OrElse (Fic = "CLI" And InStr(Modificados, "RIACLI") > 0) Then

            ' Access is used unless SqlServer is set and the connection string has no uppercase
            ' ".MDB". An "O" mode is handed to Access_Graba as an empty mode.
            If Not (SqlServer And (InStr(Cnn_Str, ".MDB") = 0)) Then
                If Alta_Modif_Solomodif = "O" Then
                    Alta_Modif_Solomodif = ""
                End If

                Access_Graba(Fic, Campos, Alta_Modif_Solomodif, Cnn_Str, Ha_grabado, Datos_Ant, Modificados, Fic_Logicos)
                Exit Sub
            End If

            Dim Comi As String = "'"

            ' And binds tighter than Or here. The flag is set for a nonempty connection string
            ' containing "CONFIG", or for any of the four CFG tables, and it is only passed on to
            ' Dato_Col.
            If Cnn_Str <> "" And InStr(Cnn_Str, "CONFIG") > 0 Or Fic = "CFGTRI" Or Fic = "CFGTRA" Or Fic = "CFGPRE" Or Fic = "CFGSQL" Then
                Campos_Son_Intermedias = True
            End If

            Ha_grabado = False
            ' "*" means every column counts as modified, so it is cleared, which turns off the
            ' Modificados filter below.
            If Modificados = "*" Then
                Modificados = ""
            End If

            Dim Actualiza_Campo As Boolean

            Str = ""
            Upd = ""
            NomCol = ""
            ValCol = ""
            ' Ct_Len drives the suffix test. For Fic "CLI", the column "NOMCLI" (6 > 3) ends in
            ' "CLI" and belongs to the table, while a column named just "CLI" fails the length
            ' test.
            Dim Ct_Len As Short = Len(Fic)

            Dim Partes As String()
            Dim Actualiza_Esta_Tabla As Boolean
            Dim Fic_Int As Short
            If Not Campos Is Nothing Then
                For Each D In Campos.Table.Columns
                    Actualiza_Campo = False
                    If Len(D.ColumnName) > Ct_Len Then
                        If UCase(Mid(D.ColumnName, Len(D.ColumnName) - Ct_Len + 1, Ct_Len)) = Fic Then
                            Actualiza_Campo = True
                        End If
                    End If
                    ' These two tables take every column of the row.
                    If Fic = "ETIEAN" Or Fic = "CPDIAR" Then
                        Actualiza_Campo = True
                    End If
                    ' For these tables the table name may appear anywhere in the column name, so a
                    ' column named PRECOD matches PRE.
                    If Fic = "PRE" Or Fic = "INM" Or Fic = "HINM" Then
                        If InStr(UCase(D.ColumnName), Fic) > 0 Then
                            Actualiza_Campo = True
                        End If
                    End If
                    If Not Actualiza_Campo Then
                        ' Checked only when no earlier rule matched. For a table name starting
                        ' with FAU, characters 4 to 6 are searched for, so Fic "FAUCLI" takes
                        ' every column whose name contains "CLI".
                        If Mid(Fic, 1, 3) = "FAU" Then
                            If InStr(UCase(D.ColumnName), Mid(Fic, 4, 3)) > 0 Then
                                Actualiza_Campo = True
                            End If
                        End If
                    End If
                    ' A column that is DBNull or not matched is skipped entirely, so it takes part
                    ' neither in the values nor in the WHERE clause.
                    If Not Campos(D) Is DBNull.Value And Actualiza_Campo Then
                        Actualiza_Esta_Tabla = True

                        ' Normalization writes back into Campos: an empty string becomes a single
                        ' space, and an empty non-string, non-date value becomes 0. Empty dates
                        ' and all byte arrays stay out of the value lists, but a date can still
                        ' act as a key below.
                        Select Case D.DataType.ToString
                            Case "System.String"
                                If Cadena(Campos(D)) = "" Then
                                    Campos(D) = " "
                                End If
                            Case "System.DateTime"
                                If Nada(Campos(D), False) Then
                                    Actualiza_Esta_Tabla = False
                                End If
                            Case "System.Byte[]"
                                Actualiza_Esta_Tabla = False
                            Case Else
                                If Nada(Campos(D)) Then
                                    Campos(D) = 0
                                End If
                        End Select

                        ' Modificados may be separated by commas or pipes. Wrapping both sides in
                        ' the delimiter makes the match whole-name, so "CODCLI" does not match
                        ' inside "CODCLI2". A column filtered out here can still serve as a key.
                        If Modificados <> "" Then
                            If ((InStr("," & UCase(Modificados) & ",", "," & UCase(D.ColumnName) & ",") = 0) And _
                                (InStr("|" & UCase(Modificados) & "|", "|" & UCase(D.ColumnName) & "|") = 0)) Then ' No modificado
                                Actualiza_Esta_Tabla = False
                            End If
                        End If


                        If Actualiza_Esta_Tabla Then
                            ' sólo actualizar lo que sea del fic. (ej. IDECLI para facturas que tiene campos de cli y fac)
                            Str = Str & Dato_Col(D, Campos, True, Campos_Son_Intermedias) & ","
                            ' Str gets the insert literal from Dato_Col with True while Upd gets
                            ' the column name, so the two lists stay in the same order.
                            Upd = Upd & D.ColumnName & ","
                        End If
                        ' sólo utilizo el nombre de campo del fic. para el where que se utilizará en el update.
                        If Not Clv.Tables.IndexOf(Fic) <> -1 Then
                            MsgBox("AVISO: El fichero " & Fic & " no está definido en la tabla FIC del CONFIG", vbCritical)
                            Ha_grabado = False
                            Exit Sub
                        End If
                        ' Key columns go only into the WHERE test and never into SET, so an update
                        ' never changes a key value. Non-key columns join SET only when they
                        ' passed the filters above.
                        If Clv.Tables(Fic).Columns.IndexOf(D.ColumnName) <> -1 Then
                            If D.DataType.ToString = "System.String" Then
                                NomCol = NomCol & " AND " & D.ColumnName & " = " & Dato_Col(D, Campos, False, Campos_Son_Intermedias)
                            Else
                                NomCol = NomCol & " AND " & D.ColumnName & " = " & Dato_Col(D, Campos, False, Campos_Son_Intermedias)
                            End If
                        ElseIf Actualiza_Esta_Tabla Then
                            ValCol = ValCol & D.ColumnName & " = " & Dato_Col(D, Campos, False, Campos_Son_Intermedias) & ","
                        End If
                    End If

                Next
                ' Each list was built with a trailing comma, which is dropped here; an empty list
                ' stays empty.
                If Len(Upd) > 0 Then
                    Upd = Mid(Upd, 1, Len(Upd) - 1)
                End If
                If Len(Str) > 0 Then
                    Str = Mid(Str, 1, Len(Str) - 1)
                End If
                If Len(ValCol) > 0 Then
                    ValCol = Mid(ValCol, 1, Len(ValCol) - 1)
                End If

                ' NomCol begins with " AND " from the loop and goes through Quita_and before it is
                ' used as the WHERE clause.
                NomCol = Quita_and(NomCol)

                ' With no key column no WHERE clause can be formed, so nothing is written. Table
                ' "XXX" is treated as a success without touching the database.
                If Nada(NomCol) Then
                    If Fic = "XXX" Then
                        Ha_grabado = True
                        Exit Sub
                    End If
                    Ha_grabado = False
                    If Campos.Table.Columns.Count = 0 Then
                        MsgBox("AVISO: No puede grabar datos en la tabla " & Fic & ". No hay campos para grabar.", vbCritical)
                        Exit Sub

                    End If
                    ' D still holds the last column from the loop, so the message names that
                    ' column. If that column is a key column, no message appears and the sub ends
                    ' with Ha_grabado False.
                    If Not Clv.Tables(Fic).Columns.IndexOf(D.ColumnName) <> -1 Then
                        MsgBox("AVISO: El fichero " & Fic & " ** ESTÁ MAL DEFINIDO ** en la tabla FIC del CONFIG o La grabación de datos no tiene los campos del fichero" & vbCrLf & _
                             "El campo " & D.ColumnName & " no está en el fichero " & Fic, vbCritical)
                        Exit Sub
                    End If
                Else
                    ' Get_Campos returns pairs starting at index 1, and each Partes(X) in the
                    ' table name is replaced by Partes(X + 1). Column matching above used the name
                    ' before this renaming, while every statement below uses the renamed table.
                    If Fic_Logicos <> "" Then
                        Partes = Get_Campos(Fic_Logicos)
                        Dim X As Short
                        For X = 1 To UBound(Partes) Step 2
                            Fic = Replace(Fic, Partes(X), Partes(X + 1))
                        Next

                    End If

                    ' An "M" or "S" request that holds only key values has nothing to SET. It
                    ' reports success without running any statement.
                    If (Alta_Modif_Solomodif = "M" Or Alta_Modif_Solomodif = "S") And Nada(ValCol) Then
                        Ha_grabado = True
                        Exit Sub
                    End If
                    ' After this step the mode is only "O", "S" or "A": "M" and any empty or
                    ' unknown value become the upsert mode "O".
                    If Alta_Modif_Solomodif = "M" Then
                        Alta_Modif_Solomodif = "O"
                    ElseIf Alta_Modif_Solomodif <> "S" And Alta_Modif_Solomodif <> "A" Then
                        Alta_Modif_Solomodif = "O"
                    End If
                    If Alta_Modif_Solomodif = "O" Then
                        ' When only key values are present, as with a row holding just CODCLI for
                        ' CLI, the statement becomes INSERT INTO CLI (CODCLI) SELECT <value> WHERE
                        ' NOT EXISTS (SELECT 1 FROM CLI WHERE CODCLI = <value>).
                        If ValCol = "" Then
                            ' no hay campos que modificar (por tanto alta), pero tengo que comprobar 
                            ' que no exista para insertarlos o no (where not exists)
                            Sentencia = "INSERT INTO " & Fic & " (" & Upd & ")" & _
                                  " SELECT " & Str & _
                                  " WHERE NOT EXISTS (SELECT 1 FROM " & Fic & " WHERE " & NomCol & ")"
                        Else
                            ' Both statements go into one batch separated by carriage returns. The
                            ' UPDATE runs first, and the INSERT of all collected columns runs only
                            ' when the UPDATE touched no row, so one round trip serves both new
                            ' and existing rows.
                            Sentencia = "UPDATE " & Fic & " SET " & ValCol & " WHERE " & NomCol & _
                            vbCr & " IF @@ROWCOUNT = 0 " & _
                            vbCr & "    INSERT INTO " & Fic & " (" & Upd & ")" & _
                                  " VALUES(" & Str & ")"
                        End If
                        ' Only the "INSERT INTO Fic" and "UPDATE Fic" prefixes go through
                        ' Sustituye_Tablas, so column names and values in the rest of the
                        ' statement are not rewritten.
                        If Haz_Susti_Tablas Then
                            Sentencia = Replace(Sentencia, "INSERT INTO " & Fic, Sustituye_Tablas("INSERT INTO " & Fic))
                            Sentencia = Replace(Sentencia, "UPDATE " & Fic, Sustituye_Tablas("UPDATE " & Fic))
                        End If
                        ' 9-7-2019: en 	
                        '	 2013/10/30 | Customizaciones Administrador: actualizar 1 tabla según config.
                        'el sub set_pro_inm_intermedias ponía en elp campo el costo para la tabla inm que ya no existe
                        ' añado lo siguiente:
                        If Campos_Prohibidos_UPDATE <> "" Then
                            Sentencia = Quita_CamposProhibidos_UPDATE(Sentencia)
                        End If
                        Depura("AccesoDatos: " & Sentencia)
                        ' Ha_grabado is set before the statement runs and cleared in the Catch, so
                        ' it ends True only if the statement ran without an exception.
                        Ha_grabado = True
' This is the retry target. Errores is not reset here, so it counts every failed try, and the loop
' stops on the fifth failure.
ErrorSql1:
                        Try
                            ' With Cnn_Str, each attempt opens and disposes its own connection.
                            ' Otherwise the shared ConexionSQL is used; it is opened and closed
                            ' here only when Siempre_Abierta is not set, and used as it stands
                            ' when it is. CommandTimeout 0 lets the command wait without limit.
                            If Cnn_Str <> "" Then
                                Using Connexio_t As New SqlConnection(Cnn_Str)
                                Cmd0 = New SqlCommand(Sentencia, Connexio_t)
                                Cmd0.CommandTimeout = 0
                                Connexio_t.Open()
                                Cmd0.ExecuteNonQuery()
                                Connexio_t.Close()
                                End Using
                            Else
                                Cmd0 = New SqlCommand(Sentencia, ConexionSQL)
                                Cmd0.CommandTimeout = 0
                                If Not Siempre_Abierta And ConexionSQL.State = ConnectionState.Closed Then
                                    ConexionSQL.Open()
                                End If
                                Cmd0.ExecuteNonQuery()
                                If Not Siempre_Abierta Then
                                    ConexionSQL.Close()
                                End If
                            End If
                        Catch vEx As System.Exception
                            Ha_grabado = False
                            Errores = Errores + 1
                            ' Only exception text containing these Spanish fragments, about
                            ' rerunning the transaction or a transport-level failure, is retried.
                            ' Errores goes 1, 2, 3 and 4 with a retry each, so at most five
                            ' executions happen.
                            If InStr(vEx.ToString(), "de nuevo la transacc") > 0 Or _
                                InStr(vEx.ToString(), "nivel de transporte") > 0 Then
                                If Errores < 5 Then
                                    GoTo ErrorSql1
                                End If
                            End If
                            ' While Ejecutando_Tarea is set, errors go only to Depura and no
                            ' dialog is shown.
                            If Ejecutando_Tarea Then
                                Depura(vEx.ToString & "  " & Sentencia)
                            ElseIf InStr(vEx.ToString(), "Jalmera:") Or InStr(vEx.ToString(), "COLUMN REFERENCE") Or InStr(vEx.ToString(), "_RESTRICCIONES") Or InStr(vEx.ToString(), "COLUMN CHECK") Or _
                                InStr(vEx.ToString(), "FOREIGN KEY") Then
                                Mensaje_Jalmera_Sql(vEx.ToString(), Sentencia)
                            Else
                                ' 2010/03/25. Quito porque en 1 actualización si deja 1 campo anotacion con comillas simples. Provoca error mensaje ahora.
                                '		En la nueva opción 'alta_planif', pasamos datos de albarán a factura pero no queremos avisar ahora.
                                If Not (InStr(Sentencia, "@@ROWCOUNT") > 0 And (InStr(vEx.ToString(), "Cannot insert the value NULL") > 0 Or InStr(vEx.ToString(), "La columna no admite valores NULL") > 0)) Then
                                    MsgBox("(" & Glo_Catalogo & ") AVISO: La instrucción no se ejecutó correctamente " & vbCr & vEx.ToString & vbCr & "Error en la instrucción " & vbCr & Sentencia, vbCritical, "Error en la instrucción (" & Glo_Catalogo & ")")
                                    If Glo_Desarrollo AndAlso vbYes = MsgBox("¿*** PARADA PARA DEPURAR ***?", vbYesNo + vbDefaultButton2) Then
                                        _DepuraParada = ""
                                    End If
                                End If
                            End If
                            ' After a failure the shared connection is closed, unless it is meant
                            ' to stay open.
                            If Not Siempre_Abierta Then
                                ConexionSQL.Close()
                            End If
                        End Try

                    Else
                        If Alta_Modif_Solomodif = "S" Then
                            ' 22 / 2 / 99. Añado params. lga_modif y lga_compara
                            ' Si no tiene los mismos datos, grabaría.
                            Actualiza_Campo = False

                        ElseIf Alta_Modif_Solomodif = "A" Then
                            Actualiza_Campo = True

                        Else
                            Sentencia = "SELECT " & Upd & " FROM " & Fic & " WHERE " & NomCol

                            Ds0 = Sel(Sentencia, False, Cnn_Str)

                            Datos_Ant = Ds0.Copy

                            If Ds0.Tables.Count = 0 Then
                                MsgBox("Acceso datos erróneo")
                                ' Aquí deberíamos mostrar 1 toquet de error.
                            Else
                                If Ds0.Tables(0).Rows.Count = 0 Then
                                    Actualiza_Campo = True
                                End If
                            End If
                        End If
                        If Actualiza_Campo Then
                            If Alta_Modif_Solomodif = "A" Or Alta_Modif_Solomodif = "" Then
                                ' This is the insert path for mode "A". A fresh DataSet receives a
                                ' clone of the cached schema of Fic, so each column's DefaultValue
                                ' can fill values the row lacks. When Fic is not yet cached,
                                ' Carga_Row_Vacia loads it into Ds_Fic first.
                                Ds0 = New DataSet

                                'Cargamos Ds_fic para que pueda leer su .DefaultValue 2020-6-2
                                If Ds_Fic.Tables.IndexOf(Fic) = -1 Then
                                    Carga_Row_Vacia(Fic)
                                End If

                                Ds0.Tables.Add(Ds_Fic.Tables(Fic).Clone)
                                ' 2-2-00: No lo paso en el insert
                                For Each D In Ds0.Tables(0).Columns
                                    ' A schema column is added when it is not in
                                    ' Campos_A_Eliminar, is not ROWGUID, does not start with
                                    ' UPSIZE, and is either absent from the row or, under a
                                    ' Modificados filter, missing from Upd. Campos_A_Eliminar
                                    ' needs commas at both ends of each name. And binds tighter
                                    ' than Or, and the Upd test is a substring search, so a name
                                    ' contained in another listed name counts as present.
                                    If InStr(Campos_A_Eliminar, "," & UCase(D.ColumnName) & ",") = 0 And _
                                        UCase(D.ColumnName) <> "ROWGUID" And _
                                        UCase(Mid(D.ColumnName, 1, 6)) <> "UPSIZE" And _
                                        (Campos.Table.Columns.IndexOf(D.ColumnName) = -1 Or Modificados <> "" And _
                                        InStr(Upd, D.ColumnName) = 0) Then

                                        ' ValCol and NomCol are no longer needed for SET and
                                        ' WHERE. They are reused as the blank string literal "' '"
                                        ' and the numeric filler "0".
                                        ValCol = Comi & " " & Comi

                                        NomCol = "0"
                                        Select Case D.DataType.ToString
                                            ' A string column gets its default in quotes, or a
                                            ' single space when the default is DBNull.
                                            Case "System.String"
                                                ' Lo pongo así para el approach
                                                Upd = Upd & "," & D.ColumnName
                                                ' Puede tener un default tipo '#12:00:00#' o así
                                                If Ds_Fic.Tables(Fic).Columns(D.ColumnName).DefaultValue Is DBNull.Value Then
                                                    Str = Str & "," & ValCol
                                                Else
                                                    Str = Str & "," & Comi & Ds_Fic.Tables(Fic).Columns(D.ColumnName).DefaultValue & Comi
                                                End If
                                            ' ValCol always holds "' '" here, so the test is met
                                            ' and date columns stay out of the insert, leaving the
                                            ' server to apply its own default or NULL.
                                            Case "System.DateTime"
                                                If Nada(ValCol, False) Or ValCol = Comi & " " & Comi Then
                                                Else
                                                    Upd = Upd & "," & D.ColumnName
                                                    Str = Str & "," & ValCol
                                                End If
                                            ' Byte array columns are never added.
                                            Case "System.Byte[]"
                                            ' Other types get 0, or their default passed through
                                            ' Valor_Str and quoted.
                                            Case Else
                                                Upd = Upd & "," & D.ColumnName
                                                If Ds_Fic.Tables(Fic).Columns(D.ColumnName).DefaultValue Is DBNull.Value Then
                                                    Str = Str & "," & NomCol
                                                Else
                                                    Str = Str & ",'" & Valor_Str(Ds_Fic.Tables(Fic).Columns(D.ColumnName).DefaultValue) & "'"
                                                End If
                                        End Select
                                    End If
                                Next
                                ' Nombre_Empresa turns the target into a "database..table" name on
                                ' the same server.
                                If Nombre_Empresa <> "" Then
                                    Sentencia = "INSERT INTO " & Nombre_Empresa & ".." & Fic & " (" & Upd & ") VALUES(" & Str & ")"

                                Else

                                    ' On the default connection, when Config_ConnSql contains
                                    ' Glo_Dns but not "SOFYSVIRTUAL", the tables FRM, BOT, LBL,
                                    ' LIS and TXT are written to CONFIGCLI instead. Fic itself is
                                    ' changed, which also affects the tests below and the Fics_Ram
                                    ' check at the end.
                                    If Cnn_Str = "" And InStr(Config_ConnSql, Glo_Dns) > 0 _
                                        And InStr(UCase(Config_ConnSql), "SOFYSVIRTUAL") = 0 _
                                        AndAlso (Fic = "FRM" Or Fic = "BOT" Or Fic = "LBL" Or Fic = "LIS" Or Fic = "TXT") Then
                                        Fic = " CONFIGCLI.." & Fic
                                    End If
                                    Sentencia = "INSERT INTO " & Fic & " (" & Upd & ") VALUES(" & Str & ")"
                                End If

                                ' InStr("DAS", Fic) = 0 excludes any Fic that is part of "DAS",
                                ' such as "DAS" or "AS", and the list excludes DRC, DPC, DAC and
                                ' DFC. Only the text up to the column list goes through
                                ' Sustituye_Tablas, and the values are appended unchanged.
                                If Haz_Susti_Tablas AndAlso _
                                        InStr("DAS", Fic) = 0 And _
                                        InStr(",DRC,DPC,DAC,DFC,", "," & Fic & ",") = 0 Then
                                    If Nombre_Empresa <> "" Then
                                        Sentencia = Sustituye_Tablas("INSERT INTO " & Nombre_Empresa & ".." & Fic & " (" & Upd) & _
                                                 ") VALUES(" & Str & ")"
                                    Else
                                        Sentencia = Sustituye_Tablas("INSERT INTO " & Fic & " (" & Upd) & _
                                                 ") VALUES(" & Str & ")"
                                    End If
                                End If

                                Depura("AccesoDatos: " & Sentencia)
ErrorSql2:
                                ' With Cnn_Str, each attempt opens and disposes its own
                                ' connection, including a retry the user asks for.
                                If Cnn_Str <> "" Then
                                    Try
                                        Using Connexio_t As New SqlConnection(Cnn_Str)
                                        Cmd0 = New SqlCommand(Sentencia, Connexio_t)
                                        Cmd0.CommandTimeout = 0
                                        Connexio_t.Open()
                                        Cmd0.ExecuteNonQuery()
                                        Connexio_t.Close()
                                        End Using
                                        ' Ha_grabado becomes True only after ExecuteNonQuery has
                                        ' returned.
                                        Ha_grabado = True
                                    Catch vEx As System.Exception
                                        Ha_grabado = False
                                        ' A truncation error ("se truncarían") is always shown,
                                        ' even when Avisa_Error is off. Constraint errors go to
                                        ' Mensaje_Jalmera_Sql.
                                        If InStr(vEx.ToString(), "se truncarían") > 0 Then
                                            MsgBox("AVISO IMPORTANTE : ERROR en la instrucción (" & Glo_Catalogo & ") : " & vbCr & Sentencia & vbCr & vEx.ToString())
                                        ElseIf InStr(vEx.ToString(), "Jalmera:") Or InStr(vEx.ToString(), "COLUMN REFERENCE") Or InStr(vEx.ToString(), "_RESTRICCIONES") Or InStr(vEx.ToString(), "COLUMN CHECK") Or _
                                            InStr(vEx.ToString(), "FOREIGN KEY") Then
                                            Mensaje_Jalmera_Sql(vEx.ToString(), Sentencia)
                                        Else
                                            ' Other errors are logged when Avisa_Error is off.
                                            ' When it is on they are shown only in development
                                            ' mode, and answering yes repeats the whole attempt
                                            ' from ErrorSql2 with no retry limit.
                                            If Not Avisa_Error Then
                                                Depura("### Error sub Graba ### " & Sentencia)
                                            End If
                                            If Avisa_Error And (Glo_Desarrollo Or Glo_DesarrolloBraletro) Then
                                                MsgBox("DESARROLLO AVISO : ERROR en la instrucción (" & Glo_Catalogo & ") : " & vbCr & Sentencia & vbCr & vEx.ToString() _
                                                       & vbCr & "Posible duplicado, datos erróneos, nombres de campo equivocados, etc.")
                                                If Avisa_Error And Not Ejecutando_Tarea Then

                                                    If vbYes = MsgBox("(" & Glo_Catalogo & ") ¿Desea reintentar?" + vbCrLf + vbCrLf + Sentencia, vbDefaultButton2 Or vbYesNo) Then
                                                        GoTo ErrorSql2

                                                    ElseIf Glo_Desarrollo AndAlso vbYes = MsgBox("¿*** PARADA PARA DEPURAR ***?", vbYesNo + vbDefaultButton2) Then
                                                        _DepuraParada = ""

                                                    End If
                                                End If
                                            End If

                                        End If
                                    End Try
                                Else
                                    ' The shared connection is opened once before the retry label,
                                    ' so retries reuse the same command and connection.
                                    Cmd0 = New SqlCommand(Sentencia, ConexionSQL)
                                    Cmd0.CommandTimeout = 0
                                    If Not Siempre_Abierta And ConexionSQL.State = ConnectionState.Closed Then ConexionSQL.Open()
                                    ' Errores restarts at 0 and is shared by every retry kind
                                    ' below, so mixed failures count together.
                                    Errores = 0
Reinstru14:
                                    Try
                                        Ha_grabado = True
                                        Cmd0.ExecuteNonQuery()
                                    Catch vEx As System.Exception
                                        Ha_grabado = False
                                        Errores = Errores + 1
                                        ' Timeouts ("tiempo de espera"), transport failures and
                                        ' network errors are retried at once while Errores is
                                        ' under 5, which allows up to five executions.
                                        If InStr(vEx.ToString(), "tiempo de espera") > 0 Then
                                            If Errores < 5 Then
                                                GoTo Reinstru14
                                            End If
                                        End If

                                        If InStr(vEx.ToString(), "en el nivel del transporte") > 0 Then
                                            If Errores < 5 Then
                                                GoTo Reinstru14
                                            End If
                                        End If

                                        If InStr(vEx.ToString(), "relacionado con la red") > 0 Then
                                            If Errores < 5 Then
                                                GoTo Reinstru14
                                            End If
                                        End If

                                        ' Deadlocks ("interbloqueo") wait through Retardo(5)
                                        ' before each retry and allow up to 15 executions:
                                        ' failures 1 to 14 retry, and the fifteenth is reported.
                                        If InStr(vEx.ToString(), "interbloqueo") > 0 Then
                                            If Errores < 15 Then
                                                Retardo(5)
                                                GoTo Reinstru14
                                            End If
                                        End If
                                        ' No automatic retries remain at this point. The shared
                                        ' connection is closed before any message appears, unless
                                        ' it stays open.
                                        If Not Siempre_Abierta Then
                                            ConexionSQL.Close()
                                        End If
                                        ' While Ejecutando_Tarea is set, the truncation message
                                        ' goes to Depura instead of a dialog.
                                        If InStr(vEx.ToString(), "se truncarían") > 0 Then
                                            If Ejecutando_Tarea Then
                                                Depura("AVISO IMPORTANTE : ERROR en la instrucción (" & Glo_Catalogo & ") : " & vbCr & Sentencia & vbCr & vEx.ToString)
                                            Else
                                                MsgBox("AVISO IMPORTANTE : ERROR en la instrucción (" & Glo_Catalogo & ") : " & vbCr & Sentencia & vbCr & vEx.ToString())
                                            End If
                                        ElseIf InStr(vEx.ToString(), "Jalmera:") Or InStr(vEx.ToString(), "COLUMN REFERENCE") Or InStr(vEx.ToString(), "_RESTRICCIONES") Or InStr(vEx.ToString(), "COLUMN CHECK") Or _
                                            InStr(vEx.ToString(), "FOREIGN KEY") Then
                                            Mensaje_Jalmera_Sql(vEx.ToString(), Sentencia)
                                        Else
                                            If Not Avisa_Error Then
                                                Depura("### Error sub Graba ### " & Sentencia)
                                            End If
                                            If Avisa_Error And (Glo_Desarrollo Or Glo_DesarrolloBraletro) Then
                                                MsgBox("DESARROLLO AVISO : ERROR en la instrucción (" & Glo_Catalogo & ") : " & vbCr & Sentencia & vbCr & vEx.ToString() _
                                                       & vbCr & "Posible duplicado, datos erróneos, nombres de campo equivocados, etc.")
                                                If Avisa_Error And Not Ejecutando_Tarea Then

                                                    If vbYes = MsgBox("(" & Glo_Catalogo & ") ¿Desea reintentar?" + vbCrLf + vbCrLf + Sentencia, vbDefaultButton2 Or vbYesNo) Then
                                                        GoTo Reinstru14

                                                    ElseIf Glo_Desarrollo AndAlso vbYes = MsgBox("¿*** PARADA PARA DEPURAR ***?", vbYesNo + vbDefaultButton2) Then
                                                        _DepuraParada = ""

                                                    End If
                                                End If
                                            End If

                                        End If

                                    End Try
                                    ' The shared connection is closed after success or after a
                                    ' reported failure, unless Siempre_Abierta is set.
                                    If Siempre_Abierta Then
                                    Else
                                        ConexionSQL.Close()
                                    End If
                                End If

                            End If
                        Else
                            If Alta_Modif_Solomodif = "A" Then
                                Ha_grabado = False
                            Else
                                ' This is mode "S". ValCol cannot be empty here, because that case
                                ' returned earlier. The UPDATE only changes existing rows and
                                ' never inserts, and Ha_grabado becomes True when the statement
                                ' runs even if no row matched.
                                If Nada(ValCol) Then
                                Else
                                    Sentencia = "UPDATE " & Fic & " SET " & ValCol & " WHERE " & NomCol

                                    ' Substitution happens only when Fic appears at an odd index
                                    ' of Susti_Tablas (1, 3, 5 and so on), stepping through it in
                                    ' pairs. Only "UPDATE Fic SET " is passed in, so the SET and
                                    ' WHERE text stays as built.
                                    If Haz_Susti_Tablas Then
                                        Dim Cambiar_Tabla As Boolean = False
                                        For Fic_Int = 1 To UBound(Susti_Tablas) - 1 Step 2
                                            If Susti_Tablas(Fic_Int) = Fic Then
                                                Cambiar_Tabla = True
                                                Exit For
                                            End If
                                        Next
                                        If Cambiar_Tabla Then
                                            Sentencia = Sustituye_Tablas("UPDATE " & Fic & " SET ") & ValCol & _
                                                " WHERE " & NomCol

                                        End If
                                    End If
                                    ' 9-7-2019: en 	
                                    '	 2013/10/30 | Customizaciones Administrador: actualizar 1 tabla según config.
                                    'el sub set_pro_inm_intermedias ponía en elp campo el costo para la tabla inm que ya no existe
                                    ' añado lo siguiente:
                                    If Campos_Prohibidos_UPDATE <> "" Then
                                        Sentencia = Quita_CamposProhibidos_UPDATE(Sentencia)
                                    End If


                                    Depura("AccesoDatos: " & Sentencia)
                                    Ha_grabado = True
' Retries happen only on the rerun-transaction message, up to five executions. Errores is still 0
' on the first try because no other attempt ran in this mode.
ErrorSql:
                                    Try
                                        If Cnn_Str <> "" Then
                                            Using Connexio_t As New SqlConnection(Cnn_Str)
                                            Cmd0 = New SqlCommand(Sentencia, Connexio_t)
                                            Cmd0.CommandTimeout = 0
                                            Connexio_t.Open()
                                            Cmd0.ExecuteNonQuery()
                                            Connexio_t.Close()
                                            End Using
                                        Else
                                            Cmd0 = New SqlCommand(Sentencia, ConexionSQL)
                                            Cmd0.CommandTimeout = 0
                                            If Not Siempre_Abierta And ConexionSQL.State = ConnectionState.Closed Then
                                                ConexionSQL.Open()
                                            End If
                                            Cmd0.ExecuteNonQuery()
                                            If Not Siempre_Abierta Then
                                                ConexionSQL.Close()
                                            End If
                                        End If
                                    Catch vEx As System.Exception
                                        Ha_grabado = False
                                        Errores = Errores + 1
                                        If InStr(vEx.ToString(), "de nuevo la transacc") > 0 Then
                                            If Errores < 5 Then
                                                GoTo ErrorSql
                                            End If
                                        End If
                                        If Ejecutando_Tarea Then
                                            Depura(vEx.ToString & "  " & Sentencia)
                                        ElseIf InStr(vEx.ToString(), "Jalmera:") Or InStr(vEx.ToString(), "COLUMN REFERENCE") Or InStr(vEx.ToString(), "_RESTRICCIONES") Or InStr(vEx.ToString(), "COLUMN CHECK") Or _
                                            InStr(vEx.ToString(), "FOREIGN KEY") Then
                                            Mensaje_Jalmera_Sql(vEx.ToString(), Sentencia)
                                        Else
                                            MsgBox("(" & Glo_Catalogo & ") AVISO: La instrucción no se ejecutó correctamente " & vbCr & vEx.ToString() & vbCr & "Error en la instrucción " & vbCr & Sentencia, vbCritical, "Error en la instrucción (" & Glo_Catalogo & ")")
                                            ' On truncation, each string column that belongs to
                                            ' the table by the suffix or PRE/INM/HINM rules is
                                            ' checked; the FAU rule is not repeated. A trimmed
                                            ' value longer than Lon_Campo for its column is
                                            ' reported, such as a 12-character value for a
                                            ' 10-character field, and the test uses Fic after any
                                            ' logical renaming.
                                            If InStr(vEx.ToString(), "truncar") > 0 Then
                                                For Each D In Campos.Table.Columns
                                                    Select Case D.DataType.ToString
                                                        Case "System.String"
                                                            Actualiza_Campo = False
                                                            If Len(D.ColumnName) > Ct_Len Then
                                                                If UCase(Mid(D.ColumnName, Len(D.ColumnName) - Ct_Len + 1, Ct_Len)) = Fic Then
                                                                    Actualiza_Campo = True
                                                                End If
                                                            End If
                                                            If Fic = "ETIEAN" Or Fic = "CPDIAR" Then
                                                                Actualiza_Campo = True
                                                            End If
                                                            If Fic = "PRE" Or Fic = "INM" Or Fic = "HINM" Then
                                                                If InStr(UCase(D.ColumnName), Fic) > 0 Then
                                                                    Actualiza_Campo = True
                                                                End If
                                                            End If
                                                            If Actualiza_Campo Then
                                                                If Len(Campos.Item(D.ColumnName).ToString.Trim) > Lon_Campo(D.ColumnName) Then
                                                                    MsgBox("Posiblemente demasiado largo [" & D.ColumnName & "] = " & Campos.Item(D.ColumnName).ToString.Trim _
                                                                    & vbCrLf & vbCrLf & "Long.dato:" & Len(Campos.Item(D.ColumnName).ToString.Trim) & _
                                                                    "   Long.campo:" & Lon_Campo(D.ColumnName))
                                                                End If
                                                            End If
                                                    End Select
                                                Next
                                            End If
                                            If Glo_Desarrollo AndAlso vbYes = MsgBox("¿*** PARADA PARA DEPURAR ***?", vbYesNo + vbDefaultButton2) Then
                                                _DepuraParada = ""
                                            End If
                                        End If
                                        If Not Siempre_Abierta Then
                                            ConexionSQL.Close()
                                        End If
                                    End Try
                                End If
                            End If
                        End If
                    End If

                    ' Fics_Ram is searched as a substring. Listed tables are reloaded through
                    ' Carga_Ram(Fic, "*") after every attempt in this branch, successful or not,
                    ' using Fic as changed above.
                    If InStr(Fics_Ram, Fic) > 0 Then
                        Carga_Ram(Fic, "*")

                    End If
                    ' Disposal happens only on paths that reach this point; the early Exit Sub
                    ' returns skip it.
                    Cmd0.Dispose()
                    Ds0.Dispose()
                End If
            End If
        End If
    End Sub


End Module
