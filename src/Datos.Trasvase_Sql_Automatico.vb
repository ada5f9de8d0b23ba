' Copies table contents between the local SQL Server database and a second server reached as a
' linked server, in either direction, and turns SQL error texts into messages for the user. Both
' copy routines register the other server under the name from Get_Campos and call Triggers and
' Restricciones with False on the side being written. For each user table they then delete the
' target rows and run one INSERT ... SELECT over the columns both sides share, and drop the linked
' server at the end. The error routine rewrites known foreign-key failures into readable text and
' can hand FOREIGN KEY texts to Mensaje_Foreign_Key, which shows its own box. Paiani_cod resolves
' a PAIANI code from any of three text columns.
Option Strict Off
Option Explicit On
Imports System.Data
Imports System.Globalization.CultureInfo
Imports System.Drawing.Printing
Imports System.Data.SqlClient
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine

Partial Module Datos

    ''' <summary>
    ''' Pushes local tables to the server described by Servidor_Destino. Ficheros filters the
    ''' tables, and IdPanta picks the form whose Msg1 and Msg2 labels show progress. Nothing happens
    ''' unless SqlServer is set.
    ''' </summary>
    Sub Trasvase_Sql_Sql_Automatico_Loc_Dest(ByVal IdPanta As Short, ByVal Servidor_Destino As String, ByVal Ficheros As String)
        Dim Trasvase As String
        Dim Variables As String
        Dim i As Short
        Dim Orden As String
        Dim Qy_Orig As DataSet
        Dim Filas As DataRow
        Dim Qy_Dest As DataSet
        Dim Cnn_d(8) As String

        Dim Servidor As String
        Dim Catalogo As String
        Dim Usuario As String
        Dim Password As String
        Dim Depura_Fic_Ant As Boolean
        Dim Depura_Men_Ant As Boolean
        Dim Ok As Boolean


        If SqlServer Then
            Cnn_d = Get_Campos(Servidor_Destino)
            ' A password field starting with ## is passed, together with the catalog, to
            ' Des_Catalogo_Usuario_Password and replaced by its result before use.
            If Mid(Cnn_d(5), 1, 2) = "##" Then
                Cnn_d(5) = Des_Catalogo_Usuario_Password(Cnn_d(3), Cnn_d(5))
            End If

            Servidor = Cnn_d(2)
            Catalogo = Cnn_d(3)
            Usuario = Cnn_d(4)
            Password = Cnn_d(5)

            ' The debug flags are cleared only around the three linked-server statements and
            ' restored right after, so the copy statements below run with the caller's settings.
            Depura_Fic_Ant = Depura_Fic
            Depura_Men_Ant = Depura_Men
            Depura_Fic = False
            Depura_Men = False

            ' Any linked server already registered under this name is dropped with its logins
            ' first, so sp_addlinkedserver does not meet an existing entry. The login call maps
            ' all local logins (NULL, false) to the given user and password.
            Sql("IF EXISTS (SELECT * FROM MASTER..SYSSERVERS WHERE SRVNAME = '" & Servidor & "') BEGIN EXEC sp_dropserver '" & Servidor & "', 'droplogins' END", "", False, True)
            Sql("EXEC sp_addlinkedserver '" & Servidor & "', 'SQL Server'", "", False, True)
            Sql("EXEC sp_addlinkedsrvlogin '" & Servidor & "', false, NULL, '" & Usuario & "', '" & Password & "'", "", False, True)

            Depura_Fic = Depura_Fic_Ant
            Depura_Men = Depura_Men_Ant

            ' The destination connection gets Triggers and Restricciones with False before any row
            ' is deleted, and with True again after the linked server is dropped.
            Triggers(False, Genera_Cnn(Servidor_Destino, ""))
            Restricciones(False, True, Genera_Cnn(Servidor_Destino, ""))

            ' Lists only the local database's user tables (XTYPE U), in name order and minus three
            ' named tables.
            Orden = "SELECT NAME FROM SYSOBJECTS WHERE XTYPE = 'U' AND NAME <> 'COP_ORICOP' AND NAME <> 'VERSION' AND NAME <> 'dtproperties'   ORDER BY NAME "
            Qy_Orig = Sel(Orden, False)
            ' For Each reads Qy_Orig.Tables(0).Rows once at loop start, so reassigning Qy_Orig
            ' inside the loop does not change which tables are visited.
            For Each Filas In Qy_Orig.Tables(0).Rows
                Ok = True
                ' An empty Ficheros (per Nada) copies every table. Otherwise the match is by
                ' substring, so a Ficheros of "ARTICULOS" also selects a table named ART.
                If Not Nada(Ficheros) Then
                    If InStr(Ficheros, Filas.Item("NAME")) = 0 Then Ok = False
                End If
                If Ok Then
                    ' WHERE 1=0 returns no rows, only the column schema, which gives the
                    ' destination's columns through the linked server. A result with no tables is
                    ' taken to mean the table is missing there, and the table is skipped.
                    Orden = "SELECT * FROM [" & Servidor & "]." & Catalogo & ".dbo." & Filas.Item("NAME") & " WHERE 1=0"
                    Qy_Dest = Sel(Orden)
                    If Qy_Dest.Tables.Count = 0 Then
                        MsgBox("Tabla " & Filas.Item("NAME") & " no encontrada en " & Servidor)
                    Else
                        Orden = "SELECT * FROM " & Filas.Item("NAME") & " WHERE 1=0"
                        Qy_Orig = Sel(Orden)
                        Trasvase = "INSERT INTO [" & Servidor & "]." & Catalogo & ".dbo." & Filas.Item("NAME") & " "
                        Variables = ""
                        ' Only local columns whose names also exist on the destination enter the
                        ' list. For example, local A,B,C against destination A,C,D gives "A,C,",
                        ' and the trailing comma is cut below.
                        For i = 0 To Qy_Orig.Tables(0).Columns.Count - 1
                            If Qy_Dest.Tables(0).Columns.IndexOf(Qy_Orig.Tables(0).Columns(i).ColumnName) <> -1 Then
                                Variables = Variables & Qy_Orig.Tables(0).Columns(i).ColumnName & ","
                            End If
                        Next i

                        ' The destination table is emptied through its own connection before the
                        ' insert, so the copy replaces its rows rather than appending.
                        Sql("DELETE FROM " & Filas.Item("NAME"), Genera_Cnn(Servidor_Destino, ""), False, True)

                        Variables = Mid(Variables, 1, Len(Variables) - 1)

                        Comun_Publico.Forms(IdPanta).Panta.Msg1.Text = "Cargando..." & Filas.Item("NAME") & " (" & Glo_Catalogo & ")" & " en " & Get_Campos(Servidor_Destino)(2)
                        Comun_Publico.Forms(IdPanta).Panta.Msg2.Text = ""
                        ' DoEvents lets the labels repaint before the long insert starts.
                        System.Windows.Forms.Application.DoEvents()
                        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

                        ' Builds one INSERT ... SELECT per table, run on the local connection,
                        ' which moves all rows across the linked server with the same column list
                        ' on both sides.
                        Trasvase = Trasvase & "(" & Variables & ") SELECT " & Variables & " FROM " & Filas.Item("NAME")

                        Sql(Trasvase, "", False, True)
                    End If
                End If
            Next Filas

            ' The linked server registration is removed once all tables are done.
            Sql("IF EXISTS (SELECT * FROM MASTER..SYSSERVERS WHERE SRVNAME = '" & Servidor & "') BEGIN EXEC sp_dropserver '" & Servidor & "', 'droplogins' END", "", False, True)

            Triggers(True, Genera_Cnn(Servidor_Destino, ""))
            Restricciones(True, True, Genera_Cnn(Servidor_Destino, ""))

        End If

    End Sub

    ''' <summary>
    ''' Works the other way round: Servidor_Origen is linked and its rows replace the local ones,
    ''' while the table list is still taken from the local database.
    ''' </summary>
    Sub Trasvase_Sql_Sql_Automatico_Dest_Loc(ByVal IdPanta As Short, ByVal Servidor_Origen As String, ByVal Ficheros As String)
        Dim Trasvase As String
        Dim Variables As String
        Dim i As Short
        Dim Orden As String
        Dim Qy_Orig As DataSet
        Dim Filas As DataRow
        Dim Qy_Dest As DataSet
        Dim Cnn_d(8) As String

        Dim Servidor As String
        Dim Catalogo As String
        Dim Usuario As String
        Dim Password As String
        Dim Depura_Fic_Ant As Boolean
        Dim Depura_Men_Ant As Boolean

        Dim Ok As Boolean


        If SqlServer Then
            Cnn_d = Get_Campos(Servidor_Origen)
            If Mid(Cnn_d(5), 1, 2) = "##" Then
                Cnn_d(5) = Des_Catalogo_Usuario_Password(Cnn_d(3), Cnn_d(5))
            End If

            Servidor = Cnn_d(2)
            Catalogo = Cnn_d(3)
            Usuario = Cnn_d(4)
            Password = Cnn_d(5)

            Depura_Fic_Ant = Depura_Fic
            Depura_Men_Ant = Depura_Men
            Depura_Fic = False
            Depura_Men = False

            Sql("IF EXISTS (SELECT * FROM MASTER..SYSSERVERS WHERE SRVNAME = '" & Servidor & "') BEGIN EXEC sp_dropserver '" & Servidor & "', 'droplogins' END", "", False, True)
            Sql("EXEC sp_addlinkedserver '" & Servidor & "', 'SQL Server'", "", False, True)
            Sql("EXEC sp_addlinkedsrvlogin '" & Servidor & "', false, NULL, '" & Usuario & "', '" & Password & "'", "", False, True)

            Depura_Fic = Depura_Fic_Ant
            Depura_Men = Depura_Men_Ant


            ' Triggers and Restricciones get the empty connection string here because the local
            ' database is the one being written.
            Triggers(False, "")
            Restricciones(False, True, "")

            Orden = "SELECT NAME FROM SYSOBJECTS WHERE XTYPE = 'U' AND NAME <> 'COP_ORICOP' AND NAME <> 'VERSION' AND NAME <> 'dtproperties'  ORDER BY NAME "
            Qy_Orig = Sel(Orden, False)
            For Each Filas In Qy_Orig.Tables(0).Rows
                Ok = True
                If Not Nada(Ficheros) Then
                    If InStr(Ficheros, Filas.Item("NAME")) = 0 Then Ok = False
                End If
                If Ok Then
                    Orden = "SELECT * FROM [" & Servidor & "]." & Catalogo & ".dbo." & Filas.Item("NAME") & " WHERE 1=0"
                    Qy_Dest = Sel(Orden)
                    If Qy_Dest.Tables.Count = 0 Then
                        MsgBox("Tabla " & Filas.Item("NAME") & " no encontrada en " & Servidor)
                    Else
                        Orden = "SELECT * FROM " & Filas.Item("NAME") & " WHERE 1=0"
                        Qy_Orig = Sel(Orden)
                        Trasvase = "INSERT INTO " & Filas.Item("NAME") & " "
                        Variables = ""
                        For i = 0 To Qy_Orig.Tables(0).Columns.Count - 1
                            If Qy_Dest.Tables(0).Columns.IndexOf(Qy_Orig.Tables(0).Columns(i).ColumnName) <> -1 Then
                                Variables = Variables & Qy_Orig.Tables(0).Columns(i).ColumnName & ","
                            End If
                        Next i
                        ' The local table is emptied before the insert pulls rows from the linked
                        ' server.
                        Sql("DELETE FROM " & Filas.Item("NAME"), "", False, True)

                        Variables = Mid(Variables, 1, Len(Variables) - 1)

                        ' Progress names Glo_Dns as the target, since rows land in the local
                        ' database.
                        Comun_Publico.Forms(IdPanta).Panta.Msg1.Text = "Cargando..." & Filas.Item("NAME") & " (" & Glo_Catalogo & ")" & " en " & Glo_Dns
                        System.Windows.Forms.Application.DoEvents()
                        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

                        Trasvase = Trasvase & "(" & Variables & ") SELECT " & Variables & " FROM [" & Servidor & "]." & Catalogo & ".dbo." & Filas.Item("NAME")
                        Sql(Trasvase, "", False, True)
                    End If
                End If
            Next Filas

            Sql("IF EXISTS (SELECT * FROM MASTER..SYSSERVERS WHERE SRVNAME = '" & Servidor & "') BEGIN EXEC sp_dropserver '" & Servidor & "', 'droplogins' END", "", False, True)

            ' After the linked server is dropped, Reduce_Log_Mdf and Comprobacion are called. This
            ' routine does not call Triggers or Restricciones with True afterwards.
            Reduce_Log_Mdf(True)
            Comprobacion("S", "N", "S", "N", "N", "", 0)

        End If

    End Sub


    ''' <summary>
    ''' Shows, or withholds, a SQL error message Mensaje for the failed statement Instruccion,
    ''' depending on global flags and the message text.
    ''' </summary>
    Private Sub Mensaje_Jalmera_Sql(ByVal Mensaje As String, ByVal Instruccion As String)
        Dim Pos As Short

        If Par("BALPC") <> "" Then
            Activa_Pantalla_Tpv_Tac()
        End If

        ' Nothing is shown while Ejecutando_Tarea is set under the FLOR Empresa flag. Nothing is
        ' shown either when the text holds NO_ERROR or when Avisa_Error is off.
        If (Not (Empresa("FLOR") And Ejecutando_Tarea)) AndAlso InStr(Mensaje, "NO_ERROR") = 0 And Avisa_Error Then
            ' Under either of two Empresa flags, messages about (CFA) or a document header are
            ' shown at once with the statement, and the routine returns without the handling
            ' below.
            If (InStr(Mensaje, "(CFA)") > 0 Or InStr(Mensaje, "Cabecera de documento") > 0) And (Empresa("OBMETOR") Or Empresa("OLMEDOTI")) Then
                MsgBox("HAGA FOTO A ESTE MENSAJE Y ENVIAR A RAMIRO" & vbNewLine & Instruccion & vbNewLine & Mensaje)
                Exit Sub
            End If

            ' Messages carrying the "Jalmera:" marker are cut to start at the marker. Outside
            ' development the trailing "La transacción terminó" text is removed; in development
            ' the statement is appended instead.
            Pos = InStr(Mensaje, "Jalmera:")
            If Pos > 0 Then
                Mensaje = Mid(Mensaje, Pos, Len(Mensaje) - Pos + 1)
                If Glo_Desarrollo Or Glo_DesarrolloBraletro Then
                    Mensaje = Mensaje & vbNewLine & vbNewLine & Instruccion
                Else
                    Pos = InStr(Mensaje, "La transacción terminó")
                    If Pos > 0 Then
                        Mensaje = Mid(Mensaje, 1, Pos - 1)
                    End If
                End If
                ' While a task is running, the rewritten text is built but not shown.
                If Not Ejecutando_Tarea Then
                    MsgBox(Mensaje, MsgBoxStyle.Critical, "Mensaje Jalmera")
                    If Glo_Desarrollo AndAlso vbYes = MsgBox("¿*** PARADA PARA DEPURAR ***?", MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2) Then _DepuraParada = ""
                End If
            Else
                ' Without the marker, the text from "Se terminó la instrucción" on is cut off. The
                ' FK checks below are independent of each other, so several prefixes can stack.
                Pos = InStr(Mensaje, "Se terminó la instrucción")
                If Pos > 0 Then
                    Mensaje = Mid(Mensaje, 1, Pos - 1)
                    If InStr(Mensaje, "FK_CRC_CLI") > 0 Then
                        Mensaje = "SE INTENTA INSERTAR UN PRESUPUESTO DE UN CLIENTE QUE NO EXISTE" & vbNewLine & vbNewLine & Mensaje
                    End If
                    If InStr(Mensaje, "FK_CPC_CLI") > 0 Then
                        Mensaje = "SE INTENTA INSERTAR UN PEDIDO DE UN CLIENTE QUE NO EXISTE" & vbNewLine & vbNewLine & Mensaje
                    End If
                    If InStr(Mensaje, "FK_CAC_CLI") > 0 Then
                        Mensaje = "SE INTENTA INSERTAR UN ALBARÁN DE UN CLIENTE QUE NO EXISTE" & vbNewLine & vbNewLine & Mensaje
                    End If
                    If InStr(Mensaje, "FK_CFC_CLI") > 0 Then
                        Mensaje = "SE INTENTA INSERTAR UNA FACTURA DE UN CLIENTE QUE NO EXISTE" & vbNewLine & vbNewLine & Mensaje
                    End If
                    If InStr(Mensaje, "FK_DRC_ART") > 0 Then
                        Mensaje = "SE INTENTA INSERTAR UNA LÍNEA DE PRESUPUESTO DE UN ARTÍCULO QUE NO EXISTE" & vbNewLine & vbNewLine & Mensaje
                    End If
                    If InStr(Mensaje, "FK_DPC_ART") > 0 Then
                        Mensaje = "SE INTENTA INSERTAR UNA LÍNEA DE PEDIDO DE UN ARTÍCULO QUE NO EXISTE" & vbNewLine & vbNewLine & Mensaje
                    End If
                    If InStr(Mensaje, "FK_DAC_ART") > 0 Then
                        Mensaje = "SE INTENTA INSERTAR UNA LÍNEA DE ALBARÁN DE UN ARTÍCULO QUE NO EXISTE" & vbNewLine & vbNewLine & Mensaje
                    End If
                    If InStr(Mensaje, "FK_DFC_ART") > 0 Then
                        Mensaje = "SE INTENTA INSERTAR UNA LÍNEA DE FACTURA DE UN ARTÍCULO QUE NO EXISTE" & vbNewLine & vbNewLine & Mensaje
                    End If
                    If InStr(Mensaje, "FK_DRC_CRC") > 0 Then
                        Mensaje = "SE INTENTA INSERTAR UNA LÍNEA DE UN PRESUPUESTO QUE NO EXISTE" & vbNewLine & vbNewLine & Mensaje
                    End If
                    If InStr(Mensaje, "FK_DPC_CPC") > 0 Then
                        Mensaje = "SE INTENTA INSERTAR UNA LÍNEA DE UN PEDIDO QUE NO EXISTE" & vbNewLine & vbNewLine & Mensaje
                    End If
                    If InStr(Mensaje, "FK_DAC_CAC") > 0 Then
                        Mensaje = "SE INTENTA INSERTAR UNA LÍNEA DE UN ALBARÁN QUE NO EXISTE" & vbNewLine & vbNewLine & Mensaje
                    End If
                    If InStr(Mensaje, "FK_DFC_CFC") > 0 Then
                        Mensaje = "SE INTENTA INSERTAR UNA LÍNEA DE UNA FACTURA QUE NO EXISTE" & vbNewLine & vbNewLine & Mensaje
                    End If
                    ' Any message containing FOREIGN also gets a general explanation with two
                    ' examples appended.
                    If InStr(Mensaje, "FOREIGN") > 0 Then
                        Mensaje = Mensaje & vbNewLine & "Un mensaje FOREIGN indica que alguna información o referencia es necesaria para grabar los datos"
                        Mensaje = Mensaje & vbNewLine & "P.e. FOREIGN FK_CAC_AGE significa que no puede introducir un albarán de un agente que no existe"
                        Mensaje = Mensaje & vbNewLine & "P.e. FOREIGN FK_ART_FAM significa que no puede introducir un artículo de una familia inexistente"
                    End If
                    Mensaje = Mensaje & vbNewLine & vbNewLine & Instruccion
                    ' By operator precedence this reads: not (PORTA is S and one of the four
                    ' listed names appears), not FK_COB_CAR, and not the TABLET user on TELBETRA.
                    If Not (Par("PORTA") = "S" And (InStr(Mensaje, "ART_UPC_RESTRICCIONES") > 0 Or InStr(Mensaje, "FK_CPC_CLI") > 0 Or InStr(Mensaje, "FK_DPC_CPC") > 0 Or InStr(Mensaje, "FK_CPC_DIE") > 0) Or InStr(Mensaje, "FK_COB_CAR") > 0) And Not (Glo_Usu = "TABLET" And Empresa("TELBETRA")) Then
                        ' The client-related prefixes added above contain "CLIENTE QUE NO EXISTE",
                        ' so such messages are not shown here and Mensaje_Foreign_Key is not
                        ' reached. Otherwise that function shows its own box for FOREIGN KEY
                        ' texts, and its True result skips the generic box.
                        If InStr(Mensaje, "CLIENTE QUE NO EXISTE") <= 0 AndAlso Not Mensaje_Foreign_Key(Mensaje) Then
                            MsgBox(Mensaje, MsgBoxStyle.Critical, "Mensaje Jalmera")
                        End If
                    End If
                Else
                    ' Messages with neither marker are shown whole, with the statement appended
                    ' only in development.
                    If Glo_Desarrollo Or Glo_DesarrolloBraletro Then
                        Mensaje = Mensaje & vbNewLine & vbNewLine & Instruccion
                    End If
                    MsgBox(Mensaje, MsgBoxStyle.Critical, "Mensaje Jalmera")
                End If

                ' In development, unless PORTA is S, the user is asked whether to stop, and
                ' answering Yes sets _DepuraParada.
                If Glo_Desarrollo And Par("PORTA") <> "S" Then
                    If vbYes = MsgBox("¿*** PARADA PARA DEPURAR ***?", MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2) Then _DepuraParada = ""
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Returns False and shows nothing unless the text holds both FOREIGN KEY and FK_. Otherwise it
    ''' splits the first FK_ name. For ...FK_CAC_CLI". The..., Tabla_Orig is CAC, taken up to the
    ''' first _ found from four characters after FK_. Tabla_Dest is CLI, because its length leaves
    ''' out the two characters before the next space.
    ''' </summary>
    Public Function Mensaje_Foreign_Key(ByVal Mensaje As String) As Boolean
        Dim Posicion As Short
        Dim Hasta As Short
        Dim Tabla_Orig As String
        Dim Tabla_Dest As String
        Dim TextoAviso As String

        If InStr(Mensaje, "FOREIGN KEY") > 0 And InStr(Mensaje, "FK_") > 0 Then
            Posicion = InStr(Mensaje, "FK_")
            Hasta = InStr(Posicion + 4, Mensaje, "_")
            Tabla_Orig = Mid(Mensaje, Posicion + 3, Hasta - (Posicion + 3))
            Posicion = Hasta + 1
            Hasta = InStr(Posicion, Mensaje, " ") - 1
            Tabla_Dest = Mid(Mensaje, Posicion, Hasta - Posicion - 1)

            TextoAviso = "Se intenta crear un registro" & vbNewLine & vbNewLine & Tabla_Orig & " : " & Nombre_Tabla(Tabla_Orig) & vbNewLine & vbNewLine & "     Con" & vbNewLine & vbNewLine & Tabla_Dest & " : " & Nombre_Tabla(Tabla_Dest) & " *** NO EXISTENTE ***" & vbNewLine & vbNewLine & Mensaje
            MsgBox(TextoAviso, MsgBoxStyle.Critical, "Mensaje Jalmera")
            Mensaje_Foreign_Key = True
        Else
            Mensaje_Foreign_Key = False
        End If

    End Function

    ''' <summary>
    ''' Returns the CODPAIANI of the first PAIANI row whose ABRPAIANI, then NOMPAIANI, then
    ''' ID2PAIANI equals the input. Single quotes are doubled to build the literal. The result is 0
    ''' when the input is empty per Nada or no column matches.
    ''' </summary>
    Function Paiani_cod(ByVal DatoPaiAni As String) As Integer
        Dim Rs As DataSet
        Paiani_cod = 0

        If Nada(DatoPaiAni) = False Then

            If Paiani_cod = 0 Then
                Rs = Sel("SELECT CODPAIANI FROM PAIANI WHERE ABRPAIANI = " & "'" & Replace(DatoPaiAni, "'", "''") & "'")
                If Rs.Tables(0).Rows.Count <> 0 Then
                    Paiani_cod = Rs.Tables(0).Rows(0).Item("CODPAIANI")
                End If
            End If
            ' Each later lookup runs only while the result is still 0, so a match found earlier
            ' wins, and a stored code of 0 lets the next column be tried.
            If Paiani_cod = 0 Then
                Rs = Sel("SELECT CODPAIANI FROM PAIANI WHERE NOMPAIANI = " & "'" & Replace(DatoPaiAni, "'", "''") & "'")
                If Rs.Tables(0).Rows.Count <> 0 Then
                    Paiani_cod = Rs.Tables(0).Rows(0).Item("CODPAIANI")
                End If
            End If
            If Paiani_cod = 0 Then
                Rs = Sel("SELECT CODPAIANI FROM PAIANI WHERE ID2PAIANI = " & "'" & Replace(DatoPaiAni, "'", "''") & "'")
                If Rs.Tables(0).Rows.Count <> 0 Then
                    Paiani_cod = Rs.Tables(0).Rows(0).Item("CODPAIANI")
                End If
            End If

        End If

    End Function

End Module
