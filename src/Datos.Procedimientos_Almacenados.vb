Imports System.Data.SqlClient
Imports System.Data.SqlTypes
Imports System.Drawing.Imaging
Imports Microsoft.PointOfService

Partial Module Datos

    Function PA_Existe_Art(CodArt As String) As Boolean
        ' 12/04/2019 Ampliadas las variables a 15 caracteres

        ' Esta función devolverá si el artículo existe o no. Este procedimiento almacenado
        ' servirá para primero comprobar si el artículo existe y en caso de no ser así saber
        ' si hay una ref. externa con código EAN. En caso de no existir se buscará por el código
        ' de barras usado por el vendedor. Nuestro objetivo es que no se generen códigos nuevos 
        ' en la base de datos, así que primero se comprobará que el artículo existe y en caso de
        ' que no exista se comprobará que lo que se escribe no es una referencia externa con un
        ' código reconocido. Esto se hará con el PA_EXISTE_EAN.
        ' Si no se encontrara el código entonces se buscará si es el código de barras y 
        ' devolverá el código de artículo de la ficha del artículo. En caso de que no exista
        ' devolverá 0.
        Dim PaCodart As SqlParameter
        Dim PaRetValue As SqlParameter
        Dim Err As Boolean

        'Defino la instrucción SQL
        Dim SqlComm As New SqlClient.SqlCommand("PA_EXISTE_ART", ConexionSQL)
        SqlComm.CommandType = CommandType.StoredProcedure

        ' declarar los parametros que recibem5os y los que devolvemos
        PaCodart = SqlComm.Parameters.Add("@CODART", SqlDbType.VarChar, 15)
        PaCodart.Value = CodArt

        PaRetValue = SqlComm.Parameters.Add("@RETVALUE", SqlDbType.SmallInt)
        PaRetValue.Direction = Data.ParameterDirection.Output

        Depura("AccesoDatos: PROCEDIMIENTO ALMACENADO " + SqlComm.CommandText + " CODART=" + CodArt, False)

        ' Ejecuto el comando que me ejecute la función SQLSERVER
        If ConexionSQL.State = 0 Then
            ' State 0 is ConnectionState.Closed. The connection is opened only for this call and
            ' closed straight after it.
            ConexionSQL.Open()
        End If

        ' Ejecutar la funcion del procedimiento almacenado
        Try

            SqlComm.ExecuteNonQuery()
            Err = False

        Catch ex As Exception

            ' Messages carrying the application marker or constraint text go to
            ' Mensaje_Jalmera_Sql. Any other error is shown in full, unless it contains NO_ERROR,
            ' in which case nothing is shown. Either way execution continues and the output
            ' parameter is still read.
            If InStr(ex.ToString, "Jalmera:") Or
               InStr(ex.ToString, "COLUMN REFERENCE") Or
               InStr(ex.ToString, "_RESTRICCIONES") Or
               InStr(ex.ToString, "COLUMN CHECK") Or
               InStr(ex.ToString, "FOREIGN KEY") Then     ' Control de errores de FKs
                Mensaje_Jalmera_Sql(ex.ToString, "")
            Else
                If InStr(ex.ToString, "NO_ERROR") = 0 Then
                    ConexionSQL.Close()
                    MsgBox(ex.ToString + " en " + vbCr + SqlComm.CommandText,
                           MsgBoxStyle.Critical, "AVISO IMPORTANTE")
                End If
            End If
        End Try

        ConexionSQL.Close()

        ' comprobar el valor de retorno
        If SqlComm.Parameters("@RETVALUE").Value = 0 Then
            SqlComm.Dispose()
            Return False
        Else
            SqlComm.Dispose()
            Return True
        End If
    End Function

    ''' <summary>
    ''' Returns the article code resolved by PA_BUSCAR_ART, passed through Cadena. Input and output
    ''' are VarChar(20), wider than the 15 used in PA_Existe_Art.
    ''' </summary>
    Function PA_Buscar_Art(CodArt As String) As String
        ' Esta función devolverá si el artículo existe o no. Este procedimiento almacenado
        ' servirá para primero comprobar si el artículo existe y en caso de no ser así saber
        ' si hay una ref. externa con código EAN. En caso de no existir se buscará por el código
        ' de barras usado por el vendedor. Nuestro objetivo es que no se generen códigos nuevos 
        ' en la base de datos, así que primero se comprobará que el artículo existe y en caso de
        ' que no exista se comprobará que lo que se escribe no es una referencia externa con un
        ' código reconocido. Esto se hará con el PA_EXISTE_EAN.
        ' Si no se encontrara el código entonces se buscará si es el código de barras y 
        ' devolverá el código de artículo de la ficha del artículo.
        Dim RetValue As String
        Dim PaCodart As SqlParameter
        Dim PaRetValue As SqlParameter
        Dim Err As Boolean

        'Defino la instrucción SQL
        Dim SqlComm As New SqlClient.SqlCommand("PA_BUSCAR_ART", ConexionSQL)
        SqlComm.CommandType = CommandType.StoredProcedure

        ' declarar los parametros que recibem5os y los que devolvemos
        PaCodart = SqlComm.Parameters.Add("@CODART", SqlDbType.VarChar, 20)
        PaCodart.Value = CodArt

        PaRetValue = SqlComm.Parameters.Add("@RETCODART", SqlDbType.VarChar, 20)
        PaRetValue.Direction = Data.ParameterDirection.Output

        Depura("AccesoDatos: PROCEDIMIENTO ALMACENADO " + SqlComm.CommandText, False)

        ' Ejecuto el comando que me ejecute la función SQLSERVER
        If ConexionSQL.State = 0 Then
            ConexionSQL.Open()
        End If

        ' Ejecutar la funcion del procedimiento almacenado
        Try

            SqlComm.ExecuteNonQuery()
            Err = False

        Catch ex As Exception

            If InStr(ex.ToString, "Jalmera:") Or
               InStr(ex.ToString, "COLUMN REFERENCE") Or
               InStr(ex.ToString, "_RESTRICCIONES") Or
               InStr(ex.ToString, "COLUMN CHECK") Or
               InStr(ex.ToString, "FOREIGN KEY") Then     ' Control de errores de FKs
                Mensaje_Jalmera_Sql(ex.ToString, "")
            Else
                If InStr(ex.ToString, "NO_ERROR") = 0 Then
                    ConexionSQL.Close()
                    MsgBox(ex.ToString + " en " + vbCr + SqlComm.CommandText,
                           MsgBoxStyle.Critical, "AVISO IMPORTANTE")
                End If
            End If
        End Try

        ConexionSQL.Close()

        ' comprobar el valor de retorno
        RetValue = Cadena(SqlComm.Parameters("@RETCODART").Value)

        SqlComm.Dispose()

        Return RetValue
    End Function

    Function PA_Contador_Acu(Operacion As String, Drn_Acu As Integer, Ult_Numero As String, Eor As String,
                             Doc As String, Tip As String, Num As String, Serie As String, Caja As String) As Long
        ' Programso de actualización de los contadores
        Dim PaOperacion As SqlParameter               ' G-Get - Consulta, N-New - Suma1 y consulta
        Dim PaDrn_Acu As SqlParameter                 ' DRNACU - Número del acumulado
        Dim PaUlt_Numero As SqlParameter              ' ULT_NUMERO - En caso de contador externo
        Dim PaEor As SqlParameter                     ' EOR - Externo-E, Interno-I
        Dim PaDoc As SqlParameter                     ' DOC - Tipo de documento
        Dim PaTip As SqlParameter                     ' TIP - T-Tienda, C-Cliente
        Dim PaNum As SqlParameter                     ' NUM - Número externo asignado

        Dim PaRetCont As SqlParameter                 ' @RETCONT - Contador que se nos devuelve
        Dim PaErr As SqlParameter                     ' @ERR - Error 1-Si, 0-No 
        Dim PaSerie As SqlParameter                   ' Código de serie 20 caracteres
        Dim PaCaja As SqlParameter                    ' Número de caja (escritor) de Facturas de Granada

        Dim ContAux As String
        Dim Err As Boolean

        Dim MiCommand As New SqlClient.SqlCommand("PA_CONTADOR_ACU", ConexionSQL)
        MiCommand.CommandType = CommandType.StoredProcedure

        PaOperacion = MiCommand.Parameters.Add("@OPERA", SqlDbType.VarChar, 1)
        PaOperacion.Value = Operacion

        PaDrn_Acu = MiCommand.Parameters.Add("@DRNACU", SqlDbType.SmallInt)
        PaDrn_Acu.Value = Drn_Acu

        PaUlt_Numero = MiCommand.Parameters.Add("@ULT_NUMERO", SqlDbType.Int)
        PaUlt_Numero.Value = Val(Ult_Numero)

        PaEor = MiCommand.Parameters.Add("@EOR", SqlDbType.VarChar, 1)
        PaEor.Value = Eor

        PaDoc = MiCommand.Parameters.Add("@DOC", SqlDbType.VarChar, 3)
        PaDoc.Value = Doc

        PaTip = MiCommand.Parameters.Add("@TIP", SqlDbType.VarChar, 1)
        PaTip.Value = Tip

        PaNum = MiCommand.Parameters.Add("@NUM", SqlDbType.Int)
        PaNum.Value = Val(Num)

        PaCaja = MiCommand.Parameters.Add("@CAJA", SqlDbType.Int)
        PaCaja.Value = Val(Caja)

        PaSerie = MiCommand.Parameters.Add("@SERIE", SqlDbType.VarChar, 20)
        PaSerie.Value = Cadena(Serie)

        PaRetCont = MiCommand.Parameters.Add("@RETCONT", SqlDbType.Int)
        PaRetCont.Direction = Data.ParameterDirection.Output

        PaErr = MiCommand.Parameters.Add("@WERR", SqlDbType.SmallInt)
        PaErr.Direction = Data.ParameterDirection.Output

        Depura("AccesoDatos: PROCEDIMIENTO ALMACENADO " + MiCommand.CommandText + " Operacion=" +
               Operacion + "  Drn_Acu=" + CStr(Drn_Acu) + "  Serie=" + Serie + "  Caja=" + Caja, False)

        ' abrir conexion
        If ConexionSQL.State = 0 Then
            ConexionSQL.Open()

        End If

        Try
            'Ejecutamos la funcion del procedimiento ALMACENADO.
            MiCommand.ExecuteNonQuery()
            Err = False

        Catch ex As Exception
            Err = True

            If InStr(ex.ToString, "Jalmera:") Or
               InStr(ex.ToString, "COLUMN REFERENCE") Or
               InStr(ex.ToString, "_RESTRICCIONES") Or
               InStr(ex.ToString, "COLUMN CHECK") Or
               InStr(ex.ToString, "FOREIGN KEY") Then     ' Control de errores de FKs
                Mensaje_Jalmera_Sql(ex.ToString, "")
            Else
                If InStr(ex.ToString, "NO_ERROR") = 0 Then
                    ConexionSQL.Close()
                    MsgBox(ex.ToString + " en " + vbCr + MiCommand.CommandText,
                           MsgBoxStyle.Critical, "AVISO IMPORTANTE")
                End If
            End If
        End Try

        ConexionSQL.Close()

        If Not Err AndAlso MiCommand.Parameters("@WERR").Value = 0 Then

            PA_Contador_Acu = Valor(MiCommand.Parameters("@RETCONT").Value)

            ' On a Get, counters 80 and 81 restart at 1 once they exceed seven digits, except when
            ' the company flag FRGARCIP is set. For example, 10000000 becomes 1.
            If PA_Contador_Acu > 9999999 And Operacion = "G" And Not Drn_Acu = 35 AndAlso Not Empresa("FRGARCIP") And
                (Drn_Acu = 80 Or Drn_Acu = 81) Then
                If Not Nada(Serie, False) Then
                    Sql_Valores("", "UPDATE ACU SET NUMACU = 1 WHERE DESACU = @P1", Cadena(Serie))
                Else
                    Sql("UPDATE ACU SET NUMACU = 1 WHERE DRNACU = " + CStr(Drn_Acu), "", False, True)
                End If
                PA_Contador_Acu = 1
            End If

            ' Número de Serie para Lotes de mantenimiento
            If Operacion = "G" And Drn_Acu = 35 AndAlso Par("LOTAUTOFOR") = "1" Then   ' Granada
                Dim Inicio As Boolean

                Inicio = False
                ContAux = PA_Contador_Acu
                If Len(ContAux) > 4 Then
                    If Not (Mid(ContAux, 1, 2) = (Year(Glo_Hoy) - 2000)) Or Not (Val(Mid(ContAux, 3, 2)) = Val(Month(Glo_Hoy))) Then
                        Inicio = True
                    End If
                Else
                    Inicio = True
                End If

                ' Si no no ha iniciado con los datos de esta fecha iniciamos
                If Inicio Then
                    ' The user must confirm the restart. The default button is No, and refusing
                    ' keeps the stored counter unchanged.
                    If Not MsgBoxResult.Yes = MsgBox("***AVISO*** LA NUMERACIÓN DEL LOTE VA A CAMBIAR" + vbCrLf + vbCrLf + "FECHA:" + Glo_Hoy + vbCrLf + "Contador:" + ContAux + vbCrLf + vbCrLf + "¿Deseas iniciar lote?", MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2) Then
                        Inicio = False
                    End If
                End If

                If Inicio Then
                    ' First number of the month, for example 25 + 04 + 0001 = 25040001.
                    ContAux = Format(Year(Glo_Hoy) - 2000, "00") + Format(Month(Glo_Hoy), "00") + "0001"
                    PA_Contador_Acu = ContAux

                    ' busco contador máximo con la fecha por si acaso lo han borrado
                    Dim DsCont As DataSet

                    ' If ARA already holds lots with this month's prefix and the same length,
                    ' numbering continues after the highest one instead of reusing numbers. For
                    ' example, a MAX of 25040017 gives 25040018. A non-numeric maximum leaves the
                    ' start at 0001.
                    DsCont = Sel("SELECT MAX(LOTARA) FROM ARA WHERE LOTARA LIKE '" + Mid(ContAux, 1, 4) +
                                 "%' AND LEN(LOTARA) = " + CStr(Len(ContAux)), "", "", False, False, "", "", False)
                    If Not DsCont.Tables(0).Rows.Count = 0 Then
                        If Not Nada(DsCont.Tables(0).Rows(0).Item(0), True) Then
                            If IsNumeric(DsCont.Tables(0).Rows(0).Item(0)) Then
                                PA_Contador_Acu = DsCont.Tables(0).Rows(0).Item(0) + 1
                            End If
                        End If
                    End If

                    ' Stores the chosen start so the next Get continues from it.
                    Sql("UPDATE ACU SET NUMACU = " + CStr(PA_Contador_Acu) + " WHERE DRNACU = " + CStr(Drn_Acu), "", False, True)
                End If
            End If

            ' cerrar la conecxio si todo ha ido bien
            MiCommand.Dispose()
        Else
            MiCommand.Dispose()
            Return 0
        End If

    End Function


    ''' <summary>
    ''' Inserts a till-invoice header through PA_NEW_CAR_TPV. Errors are reported to the user, not
    ''' raised, so the caller can't tell whether the insert happened.
    ''' </summary>
    Public Sub PA_New_Car_Tpv(Doc As String, Tip As String, Cdc As String, Cliente As String, Fec As String,
                              Fpa As String, Fev As String, WImp_Tot As String, WBai_Tot As String, Sre As String)
        ' USO: INSERTAR CABECERA DE FACTURAS DE TPV
        ' sustituyendo la inserción SQL que se hacía directamente sobre la tabla FAC
        ' Válido para las FC con el sistema integrado de Jalmera Facturación

        ' DOC - Tipo de documento
        ' TIP - Tienda o Cliente
        ' CDC - Código del Centro
        ' CLI - Código de Cliente
        ' FEC - Fecha
        ' FPA - Forma de Pago
        Dim PaDoc As SqlParameter
        Dim PaTip As SqlParameter
        Dim PaCdc As SqlParameter
        Dim PaCliente As SqlParameter
        Dim PaFec As SqlParameter
        Dim PaFPa As SqlParameter
        Dim PaFev As SqlParameter
        Dim PaJus As SqlParameter
        Dim PaImp_Tot As SqlParameter   ' El Importe se ha extraido de la tabla BAI.IMP sumados todos
        Dim PaBai_Tot As SqlParameter   ' Para insertar todos los registros se comprueban todos los
        '                                 registros de la tabla PED y PCL y se insertan en BAI
        '                                 si los artículos existen naturalmente.
        '                                 El acumulado WBAI.bai_Tot sirve para obtener el código
        '                                 del acumulado de facturas pendientes para cada Centro
        Dim Err As Boolean

        Dim MiCommand As New SqlClient.SqlCommand("PA_NEW_CAR_TPV", ConexionSQL)
        Dim Fpa1 As String
        Dim Aux As Boolean

        ' A payment method of 0 is replaced by the default held in the document header's FPA
        ' column for this Doc, Tip and Cdc. CDbl throws on a blank or non-numeric Fpa, and a
        ' missing header row throws on Rows(0). If the header also holds 0, the user is warned but
        ' the insert still goes ahead.
        If CDbl(Fpa) = 0 Then
            Fpa1 = Set_Fic_Cab(Doc, "E")
            Fpa = Get_Cab(Aux, Doc, Tip, Cdc, "E", "FPA" + Fpa1, False).Tables(0).Rows(0).Item("FPA" + Fpa1)
            If CDbl(Fpa) = 0 Then
                MsgBox("AVISO: No puede generar recibo con la forma de pago 0")
            End If
        End If

        MiCommand.CommandType = CommandType.StoredProcedure

        ' declarar los parametros que recibem5os y los que devolvemos

        PaDoc = MiCommand.Parameters.Add("@DOC", SqlDbType.VarChar, 3)
        PaDoc.Value = Doc

        PaTip = MiCommand.Parameters.Add("@TIP", SqlDbType.VarChar, 1)
        PaTip.Value = Tip

        PaCdc = MiCommand.Parameters.Add("@CDC", SqlDbType.Int)
        PaCdc.Value = Val(Cdc)

        PaCliente = MiCommand.Parameters.Add("@CLI", SqlDbType.Int)
        PaCliente.Value = Val(Cliente)

        PaFec = MiCommand.Parameters.Add("@FEC", SqlDbType.DateTime)
        PaFec.Value = Fec

        PaFPa = MiCommand.Parameters.Add("@FPA", SqlDbType.Int)
        PaFPa.Value = Val(Fpa)

        PaFev = MiCommand.Parameters.Add("@FEV", SqlDbType.DateTime)
        PaFev.Value = Fev

        ' Para facturación del TPV se podrá dar el caso de que se informe el numero de Fra.
        ' manualmente dentro del campo SRE
        PaJus = MiCommand.Parameters.Add("@JUS", SqlDbType.VarChar, 20)
        ' A manual invoice number in Sre takes precedence over the centre code formatted with
        ' pattern 0000000.
        If Not Nada(Sre, False) Then
            PaJus.Value = Sre
        Else
            ' Si no se informa la REFERENCIA se forma con el código del Centro
            PaJus.Value = formato(Cdc, "0000000", 0)
        End If

        PaImp_Tot = MiCommand.Parameters.Add("@IMP", SqlDbType.Decimal)
        PaImp_Tot.Value = Valor(WImp_Tot)

        PaBai_Tot = MiCommand.Parameters.Add("@COM", SqlDbType.Decimal)
        PaBai_Tot.Value = Valor(WBai_Tot)

        Depura("AccesoDatos: PROCEDIMIENTO ALMACENADO " + MiCommand.CommandText, False)

        ' abrir conexion
        If ConexionSQL.State = 0 Then
            ConexionSQL.Open()
        End If

        Try
            'Ejecutamos la funcion del procedimiento ALMACENADO.
            MiCommand.ExecuteNonQuery()
            Err = False

        Catch ex As Exception
            ConexionSQL.Close()
            If InStr(ex.ToString, "Jalmera:") Or
               InStr(ex.ToString, "COLUMN REFERENCE") Or
               InStr(ex.ToString, "_RESTRICCIONES") Or
               InStr(ex.ToString, "COLUMN CHECK") Or
               InStr(ex.ToString, "FOREIGN KEY") Then     ' Control de errores de FKs
                Mensaje_Jalmera_Sql(ex.ToString, "")
            Else
                If InStr(ex.ToString, "NO_ERROR") = 0 Then
                    ConexionSQL.Close()
                    MsgBox(ex.ToString + " en " + vbCr + MiCommand.CommandText, MsgBoxStyle.Critical, "AVISO IMPORTANTE")
                End If
            End If
        End Try
        ConexionSQL.Close()

        ' cerrar la conecxio si todo ha ido bien
        MiCommand.Dispose()

    End Sub

    ''' <summary>
    ''' Inserts a payment through PA_NEW_COB. It does nothing when not in SQL Server mode and
    ''' refuses a blank Banco with a message. Unlike the other routines here, errors are not routed
    ''' to Mensaje_Jalmera_Sql.
    ''' </summary>
    Public Sub PA_New_Cob(Doc As String, Tip As String, Cdc As String, Nrc As String, Cliente As String, Fec As String, Caja As String,
                          Hora As String, Operacion As String, WImp_Tot As String, Banco As String, Agente As String,
                          Usuario As String, Fpa As String, Fev As String, Obs As String)
        ' Programso de actualización de la cabecera de cobros
        ' VISIÓN SQLSERVER
        Dim PaDoc As SqlParameter
        Dim PaTip As SqlParameter
        Dim PaCdc As SqlParameter
        Dim PaNrc As SqlParameter
        Dim PaCliente As SqlParameter
        Dim PaCaj As SqlParameter
        Dim PaHor As SqlParameter
        Dim PaOpe As SqlParameter
        Dim PaFec As SqlParameter
        Dim PaImp As SqlParameter
        Dim PaBde As SqlParameter
        Dim PaAge As SqlParameter
        Dim PaUsu As SqlParameter
        Dim PaFPa As SqlParameter
        Dim PaFEv As SqlParameter
        Dim Err As Boolean

        Dim MiCommand As New SqlClient.SqlCommand("PA_NEW_COB", ConexionSQL)

        If Not SqlServer Then Exit Sub

        If Nada(Banco, False) Then
            MsgBox("AVISO: El parámetro Banco o Caja está en blanco. No se pudo realizar el cobro")
            Exit Sub
        End If

        MiCommand.CommandType = CommandType.StoredProcedure

        PaDoc = MiCommand.Parameters.Add("@DOC", SqlDbType.VarChar, 3)
        PaDoc.Value = Doc

        PaTip = MiCommand.Parameters.Add("@TIP", SqlDbType.VarChar, 1)
        PaTip.Value = Tip

        PaCdc = MiCommand.Parameters.Add("@CDC", SqlDbType.Int)
        PaCdc.Value = Val(Cdc)

        PaNrc = MiCommand.Parameters.Add("@NRC", SqlDbType.Int)
        PaNrc.Value = Val(Nrc)

        PaCliente = MiCommand.Parameters.Add("@CLI", SqlDbType.Int)
        PaCliente.Value = Val(Cliente)

        PaFec = MiCommand.Parameters.Add("@FEC", SqlDbType.DateTime)
        PaFec.Value = Fec

        PaCaj = MiCommand.Parameters.Add("@CAJ", SqlDbType.Int)
        PaCaj.Value = Val(Caja)

        PaHor = MiCommand.Parameters.Add("@HOR", SqlDbType.Decimal)
        PaHor.Value = Valor(Hora)

        PaOpe = MiCommand.Parameters.Add("@OPE", SqlDbType.VarChar, 2)
        PaOpe.Value = Operacion

        PaImp = MiCommand.Parameters.Add("@IMP", SqlDbType.Decimal)
        PaImp.Value = Valor(WImp_Tot)

        PaBde = MiCommand.Parameters.Add("@BDE", SqlDbType.VarChar, 15)
        PaBde.Value = Banco

        PaAge = MiCommand.Parameters.Add("@AGE", SqlDbType.Int)
        PaAge.Value = Val(Agente)

        PaUsu = MiCommand.Parameters.Add("@USU", SqlDbType.VarChar, 10)
        PaUsu.Value = Usuario

        PaFPa = MiCommand.Parameters.Add("@FPA", SqlDbType.Int)
        PaFPa.Value = Val(Fpa)

        PaFEv = MiCommand.Parameters.Add("@FEV", SqlDbType.DateTime)
        ' A Fev that isn't a valid date is sent as NULL instead of failing the DateTime
        ' conversion.
        If IsDate(Fev) Then
            PaFEv.Value = Fev
        Else
            PaFEv.Value = DBNull.Value
        End If

        Depura("AccesoDatos: PROCEDIMIENTO ALMACENADO " + MiCommand.CommandText, False)

        If ConexionSQL.State = 0 Then
            ConexionSQL.Open()
        End If

        Try

            MiCommand.ExecuteNonQuery()
            Err = False
        Catch ex As Exception
            If InStr(ex.ToString, "NO_ERROR") = 0 Then
                ConexionSQL.Close()
                MsgBox(ex.ToString + " en " + vbCr + MiCommand.CommandText, MsgBoxStyle.Critical, "AVISO IMPORTANTE")
            End If
        End Try

        ConexionSQL.Close()

        ' Observations are written after the insert. The row is matched by document, type, centre,
        ' receipt, time and amount, and only while OBSCOB still reads COBRO, so rows that already
        ' carry other observations are left alone. Quotes in text values are doubled.
        If Not Obs = "" Then
            Sql("UPDATE COB SET OBSCOB = '" + Replace(Obs, "'", "''") + "' WHERE DOCCOB = '" + Replace(Doc, "'", "''") +
                "' AND TIPCOB = '" + Replace(Tip, "'", "''") +
                "' AND CDCCOB = " + CStr(Val(Cdc)) + " AND NRCCOB = " + CStr(Val(Nrc)) + " AND HORCOB = " + Valor_Update(Hora) +
                " AND IMPCOB = " + Valor_Update(WImp_Tot) + " AND OBSCOB = 'COBRO'", "", False, True)
        End If

        MiCommand.Dispose()

    End Sub

    ''' <summary>
    ''' Runs a script file batch by batch on its own connection. That connection is built from
    ''' ConnStr, or from ConexionSQL's connection string when ConnStr is empty, so the shared
    ''' connection is not touched. A failing batch is reported and skipped, and the following
    ''' batches still run.
    ''' </summary>
    Sub Ejecuta_Fichero_Sql(ByVal Fichero As String, ByVal IdPanta As Short, ByVal GeneraInforme As Boolean, ByVal ConnStr As String)
        ' Ejecuta las instrucciones de un fichero SQL separadas por GO
        Dim Sql As String, Ins As String
        Dim VerConn As SqlConnection
        Dim Cmd As SqlCommand
        Dim i As Short
        Dim Abierto As Boolean

        If ConnStr = "" Then
            VerConn = New SqlConnection(ConexionSQL.ConnectionString)
        Else
            VerConn = New SqlConnection(ConnStr)
        End If

        If GeneraInforme Then
            Informe("EJECUCIÓN DE " + Fichero, True, True)
        End If

        Try

            VerConn.Open()

            Sql = ""
            ' File number 1 is fixed, so it must not be open elsewhere while the script runs.
            FileOpen(1, Fichero, OpenMode.Input)
            Abierto = True

            Do While Not EOF(1)
                Ins = LineInput(1)
                ' A batch is sent only when a line is exactly GO, in upper case with no spaces.
                ' Lines after the last GO are never executed.
                If Ins = "GO" Then
                    ' Every occurrence of EMPRESA, including inside names or literals, is replaced
                    ' by the current catalogue, so one script serves any company database.
                    Sql = Replace(Sql, "EMPRESA", Glo_Catalogo)
                    ' i counts failed attempts for this batch only. Timeout, transport and network
                    ' errors allow up to five attempts. Deadlocks allow up to fifteen, with
                    ' Retardo(5) between them. The checks match Spanish message text, so messages
                    ' in another language go straight to the error dialog.
                    i = 0
ReiSql:
                    Try

                        If VerConn.State = 0 Then
                            VerConn.Open()
                        End If

                        ' Shows the batch being sent and lets the form repaint before a possibly
                        ' long command.
                        Forms(IdPanta).Panta.Msg1.Text = Sql
                        System.Windows.Forms.Application.DoEvents()
                        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor

                        Cmd = New SqlCommand(Sql, VerConn)
                        Cmd.ExecuteNonQuery()

                    Catch Excep As Exception
                        i += 1
                        If InStr(Excep.ToString, "tiempo de espera") > 0 AndAlso i < 5 Then
                            GoTo ReiSql
                        End If
                        If InStr(Excep.ToString, "en el nivel del transporte") > 0 AndAlso i < 5 Then
                            GoTo ReiSql
                        End If
                        If InStr(Excep.ToString, "relacionado con la red") > 0 AndAlso i < 5 Then
                            GoTo ReiSql
                        End If
                        If InStr(Excep.ToString, "interbloqueo") > 0 AndAlso i < 15 Then
                            Retardo(5)
                            GoTo ReiSql
                        End If

                        If GeneraInforme Then
                            Informe(" ", False, True)
                            Informe(Excep.ToString + vbCrLf + "Error en la instrucción " + vbCrLf + Sql, False, True)
                        End If
                        MsgBox("AVISO: Ejecute la instrucción desde el analizador de consultas" + vbCr +
                               Excep.ToString + vbCr + "Error en la instrucción " + vbCr + Sql, MsgBoxStyle.Critical,
                               "Error en la instrucción (" + Glo_Catalogo + ")")
                        If Glo_Desarrollo AndAlso MsgBoxResult.Yes = MsgBox("¿*** PARADA PARA DEPURAR ***?", MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2) Then
                            _DepuraParada = ""
                        End If
                    End Try
                    Sql = ""
                Else
                    ' Only lines starting with -- are dropped. A comment after code on the same
                    ' line stays in the batch. Each kept line ends with vbCr.
                    If Not Mid(Ins, 1, 2) = "--" Then
                        Sql = Sql + Ins + vbCr
                    End If
                End If
            Loop

            FileClose(1)
            Abierto = False
            VerConn.Close()

        Catch ex As Exception
            ' Reached when the connection or the file can't be opened. Errors inside a batch are
            ' handled by the inner Try.
            If Abierto Then FileClose(1)
            VerConn.Close()
            MsgBox(ex.ToString, MsgBoxStyle.Critical, "No se ha podido abrir la base de datos")
        End Try

        If GeneraInforme Then
            ' The report is opened even if opening the connection or the file failed.
            Shell("NOTEPAD " + WsofysPath + "\INFORME.TXT", AppWinStyle.MaximizedFocus, False)
        End If
    End Sub

End Module
