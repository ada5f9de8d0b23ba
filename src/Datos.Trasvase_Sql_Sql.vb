' Copies every user table, or a chosen subset, from another SQL Server database into the current
' one through a temporary linked server. The operator supplies the source server, database and
' password, an optional table list, start table or start date, and tables to exclude. After two
' confirmations and a key, the local rows of each table are deleted and refilled by an INSERT ...
' SELECT over the columns both sides share. Filters may narrow the copy to rows with a TIP flag of
' '0' or rows from a date on. The linked server is dropped at the end and the run's start and end
' times are reported.
Imports System.Data.SqlClient
Partial Module Datos
    Public Sub Trasvase_Sql_Sql(ByVal IdPanta As Short)
        ' The copy needs the current connection to be SQL Server, since it relies on linked
        ' servers and the system tables.
        If SqlServer = False Then
            MsgBox("Debe estar en una empresa de SqlServer nueva")
            Exit Sub
        End If

        If vbYes = MsgBox("¿Aviso se borrarán los datos de " & Glo_Dns & "-" & Glo_Catalogo & " ¿Desea continuar?", vbYesNo + vbDefaultButton2) Then
            Dim Ds, Ds1, Ds3 As DataSet, Ds2 As DataSet = Nothing
            Dim Dr As DataRow()
            Dim Reg As DataRow
            Dim i, K As Short, CmdSql, CmdSql1, Tabla_Ini, CmdFil, Cad_Orig, Srv_Orig, Db_Orig, Usu_Orig, Pwd_Orig, Lis_Campos As String, Campos() As String
            Dim SqlExpress_Sql05 As String = Nothing, CmdLogin, CmdCrear, FicExcepcion As String, HEor As Double, HFor As Double
            Dim NUM_ROW As Integer = 0
            Dim HD, HH As Double, Chk As Boolean, MedPrm, FecDes As String
            Dim Srv_Tv_Ant, Db_Tv_Ant, Usu_Tv_Ant, Pwd_Tv_Ant, Srv_Tv, Db_Tv, Usu_Tv, Pwd_Tv, Pwd_Final, Catalogo_Sel As String
            Cad_Orig = ""
            Usu_Tv_Ant = "sa"
            Db_Orig = "nombrepc\sqlexpress"
            ' On the development connection or under the development flag, the prompts below get
            ' different default values.
            If InStr(UCase(ConexionSQL.ConnectionString), "OURCE=DEVSERVER.EXAMPLE\SQL2019,1488") > 0 Or InStr(UCase(ConexionSQL.ConnectionString), "OURCE=DEVSERVER.EXAMPLE\SQL2019,1488") > 0 Or Glo_DesarrolloBraletro Then
                Db_Orig = "SERVIDORHP\SQLEXPRESS2012,1433"
            End If
            Srv_Orig = InputBox("Servidor (ORIGEN DE DATOS):", , Db_Orig)
            ' A value containing "|" is a packed connection string: field 2 is the server, 3 the
            ' database, 4 the user and 5 the password. Otherwise the user stays "sa".
            If InStr(Srv_Orig, "|") > 0 Then
                Cad_Orig = Srv_Orig
                Srv_Orig = Get_Campos(Cad_Orig)(2)
                Usu_Tv_Ant = Get_Campos(Cad_Orig)(4)

            End If

            Db_Tv_Ant = "xxxxx"
            If InStr(UCase(ConexionSQL.ConnectionString), "OURCE=DEVSERVER.EXAMPLE\SQL2019,1488") > 0 Or InStr(UCase(ConexionSQL.ConnectionString), "OURCE=DEVSERVER.EXAMPLE\SQL2019,1488") > 0 Or Glo_DesarrolloBraletro Then
                Db_Tv_Ant = Glo_Catalogo
            End If

            If Cad_Orig <> "" Then
                Db_Tv_Ant = Get_Campos(Cad_Orig)(3)

            End If
            Db_Tv_Ant = InputBox("Base de Datos (ORIGEN DE DATOS):", , Db_Tv_Ant)
            Pwd_Tv_Ant = "<DEFAULT_PASSWORD>"
            If InStr(UCase(ConexionSQL.ConnectionString), "OURCE=DEVSERVER.EXAMPLE\SQL2019,1488") > 0 Or InStr(UCase(ConexionSQL.ConnectionString), "OURCE=DEVSERVER.EXAMPLE\SQL2019,1488") > 0 Or Glo_DesarrolloBraletro Then
                Pwd_Tv_Ant = "<DEV_PASSWORD>"
            End If


            If Cad_Orig <> "" Then
                Pwd_Tv_Ant = Get_Campos(Cad_Orig)(5)

            End If
            Pwd_Tv_Ant = InputBox("Password (ORIGEN DE DATOS):", , Pwd_Tv_Ant)
            ' A password starting with "##" is stored encoded and is decoded with the source
            ' database name before it is used.
            If Mid(Pwd_Tv_Ant, 1, 2) = "##" Then
                Pwd_Tv_Ant = Des_Catalogo_Usuario_Password(Db_Tv_Ant, Pwd_Tv_Ant)
            End If

            If Glo_Desarrollo Or Glo_DesarrolloBraletro Then
                Tabla_Ini = InputBox("Indique la tabla inicial o tablas separadas por comas (por si se interrumpió una conexión anterior). Pulse intro para cargar todas las tablas. Para cargar una sola tabla p.e. FPA teclee FPA,FPA" & vbCrLf & vbCrLf _
                                     & "MINIMO (parámetros, cfgpre, etc)" & vbCrLf _
                                      & "RECEXIFECI (Desde última fecha stock)" & vbCrLf _
                                      & "FECHA (Indique una fecha)")
            Else
                Tabla_Ini = InputBox("Indique la tabla inicial o tablas separadas por comas (por si se interrumpió una conexión anterior). Pulse intro para cargar todas las tablas. Para cargar una sola tabla p.e. FPA teclee FPA,FPA", , "")

            End If

            If IsDate(Tabla_Ini) Then
                FecDes = Tabla_Ini
                Tabla_Ini = ""
            End If
            ' The shortcut words expand to a preset list of configuration tables, which the
            ' operator can still edit.
            If Tabla_Ini = "MINIMO" Or Tabla_Ini = "MIN" Or Tabla_Ini = "RAPIDO" Then
                Tabla_Ini = "ACU,ALM,CFGPRE,CFGTAR,CFGTRI,CFGSQL,CFGTRA,PAR,OPE,USU"
                Tabla_Ini = InputBox("Indique la tabla inicial o tablas separadas por comas (por si se interrumpió una conexión anterior). Pulse intro para cargar todas las tablas. Para cargar una sola tabla p.e. FPA teclee FPA,FPA", , Tabla_Ini)
            End If
            ' RECEXIFECI takes the start date from the source database's own PAR row of that code;
            ' if the stored value is not a date, the copy stays full.
            If Tabla_Ini = "RECEXIFECI" Then
                Tabla_Ini = ""
                Ds = Sel("SELECT VALPAR FROM " & Db_Tv_Ant & "..PAR WHERE CODPAR = 'RECEXIFECI'", "", Genera_Cnn(Cad_Orig, ""), False, False, "", "", False)
                If Ds.Tables(0).Rows.Count > 0 Then
                    If IsDate(Ds.Tables(0).Rows(0).Item("VALPAR")) Then FecDes = Ds.Tables(0).Rows(0).Item("VALPAR")
                End If
            End If

            If FecDes IsNot Nothing Then
                Tabla_Ini = InputBox("Indique la tabla inicial o tablas separadas por comas (por si se interrumpió una conexión anterior). Pulse intro para cargar todas las tablas. Para cargar una sola tabla p.e. FPA teclee FPA,FPA", , Tabla_Ini)

                MsgBox("AVISO: Sólo se trasvasan datos desde " & FecDes)

                If vbYes <> MsgBox("¿AVISO TRASVASE PARCIAL SÓLO DATOS DESDE " & FecDes & " ¿Desea continuar?", vbCritical + vbDefaultButton2 + vbYesNo) Then Exit Sub
            End If
            Dim Excluir As String
            Excluir = InputBox("Indique TABLAS a EXCLUIR separadas por comas")
            If Excluir <> "" Then Excluir = "," & Excluir & ","
            If vbYes = MsgBox("ÚLTIMO AVISO **** Se BORRARÁN los datos de " & vbCrLf & vbCrLf & Glo_Dns & "-" & Glo_Catalogo & " ¿DESEA CONTINUAR?", vbYesNo + vbDefaultButton2) Then
                If Mid(Glo_EmpDir, 1, 3) = Mid(Db_Tv_Ant, 1, 3) And Mid(Glo_EmpDir, Len(Glo_EmpDir) - 2, 3) = "000" Then
                    MsgBox("TRASVASE ESPECIAL " & Db_Tv_Ant & " ---> " & Glo_EmpDir)
                    Ds2 = Sel("SELECT SYSOBJECTS.NAME AS FIC, SYSCOLUMNS.NAME AS CAMPO FROM SYSOBJECTS INNER JOIN SYSCOLUMNS ON SYSOBJECTS.[ID] = SYSCOLUMNS.[ID] WHERE SYSOBJECTS.[TYPE] = 'U' AND SYSCOLUMNS.NAME LIKE '%TIP%' AND LENGTH = 1 AND SYSCOLUMNS.NAME = 'TIP'+SYSOBJECTS.NAME ORDER BY SYSOBJECTS.NAME, SYSCOLUMNS.NAME", "", "", False, False, "", "", False)
                End If
                If InputBox("INDIQUE CLAVE", "CARGAR DATOS EN " & Glo_Dns, "") <> "<CONFIRMATION_KEY>" Then Exit Sub

                ' Both debug flags are switched off only while the linked server is rebuilt, then
                ' restored.
                Dim Depura_Fic_Ant As Boolean = Depura_Fic, Depura_Men_Ant As Boolean = Depura_Men
                Depura_Fic = False : Depura_Men = False
                HD = Hora()

                ' Any existing linked server with the source name is dropped first, so the new
                ' definition and login mapping take its place.
                Sql("IF EXISTS (SELECT * FROM MASTER..SYSSERVERS WHERE SRVNAME = '" & Replace(Srv_Orig, "'", "''") & "') BEGIN EXEC sp_dropserver '" & Replace(Srv_Orig, "'", "''") & "', 'droplogins' END", "", False, True)
                Sql("EXEC sp_addlinkedserver '" & Replace(Srv_Orig, "'", "''") & "', 'SQL Server'", "", False, True)
                Sql("EXEC sp_addlinkedsrvlogin '" & Replace(Srv_Orig, "'", "''") & "', false, NULL, '" & Replace(Usu_Tv_Ant, "'", "''") & "', '" & Replace(Pwd_Tv_Ant, "'", "''") & "'", "", False, True)
                Depura_Fic = Depura_Fic_Ant : Depura_Men = Depura_Men_Ant
                ' Triggers and Restricciones are called with False before any table is emptied or
                ' refilled.
                Triggers(False, "")
                Restricciones(False, False, "")

                ' With no answer, all tables are copied. A comma list becomes an IN filter, so
                ' "FPA,FPA" gives IN ('FPA','FPA') and copies only FPA. A single name gives >=,
                ' which resumes the alphabetical run from that table.
                If Tabla_Ini = "" Then
                    CmdFil = ""
                ElseIf InStr(Tabla_Ini, ",") > 0 Then
                    Campos = Get_Campos_Coma(Tabla_Ini)
                    Tabla_Ini = ""
                    ' The loop starts at index 1 of the array returned by Get_Campos_Coma.
                    For i = 1 To UBound(Campos)
                        Tabla_Ini = Tabla_Ini & "'" & Replace(Campos(i), "'", "''") & "',"
                    Next
                    ' Drops the comma left after the last quoted name.
                    Tabla_Ini = Mid(Tabla_Ini, 1, Len(Tabla_Ini) - 1)
                    CmdFil = " AND UPPER(NAME) IN (" & Tabla_Ini & ")"
                Else
                    CmdFil = " AND UPPER(NAME) >= '" & Replace(Tabla_Ini, "'", "''") & "'"
                End If
                Ds1 = Sel("SELECT NAME FROM SYSOBJECTS WHERE XTYPE = 'U' AND (NAME NOT IN('COP_ORICOP','dtproperties','VERSION')) " & CmdFil & " ORDER BY NAME ", False, "", False, False, "", "", False)
                For Each Reg In Ds1.Tables(0).Rows
                    MedPrm = ""
                    ' Tables on the exclusion list are skipped whole: no status, no delete, no
                    ' insert.
                    If InStr(Excluir, "," & Reg("NAME") & ",") <= 0 Then


                        If Version11(Forms(IdPanta).Panta.EstFrm) Then
                            Forms(IdPanta).Panta.LblMenBraletro1.Text = "Cargando..." & Reg("NAME") & " (" & Glo_Catalogo & ")" & " en " & Glo_Dns
                        Else
                            Forms(IdPanta).Panta.Msg1.Text = "Cargando..." & Reg("NAME") & " (" & Glo_Catalogo & ")" & " en " & Glo_Dns
                        End If

                        ' DoEvents lets the status label repaint during the long copy.
                        Application.DoEvents()
                        Cursor.Current = Cursors.WaitCursor
                        ' WHERE 1=0 returns only the source table's columns. An empty result set
                        ' means the table is missing on the source, and that table is skipped.
                        Ds = Sel("SELECT * FROM [" & Srv_Orig & "]." & Db_Tv_Ant & ".dbo." & Reg("NAME") & " WHERE 1=0", "", "", False, False, "", "", False)
                        If Ds.Tables.Count = 0 Then
                            MsgBox("Tabla " & Reg("NAME") & " no encontrada en " & Srv_Orig)
                            Continue For
                        End If
                        Ds3 = Sel("SELECT * FROM " & Reg("NAME") & " WHERE 1=0", "", "", False, False, "", "", False)
                        CmdSql = "INSERT INTO " & Reg("NAME") & " "
                        Lis_Campos = ""
                        ' Only columns present in both the local and source tables are listed, so
                        ' extra columns on either side do not break the INSERT. For ART in two
                        ' development companies the IMAART column is left out.
                        For i = 0 To Ds3.Tables(0).Columns.Count - 1
                            If Ds.Tables(0).Columns.IndexOf(Ds3.Tables(0).Columns(i).ColumnName) <> -1 AndAlso Not (Glo_Desarrollo And (Empresa("NORBEFEN") Or Empresa("GARDEBEX")) And Reg("NAME") = "ART" And UCase(Ds3.Tables(0).Columns(i).ColumnName) = "IMAART") Then
                                Lis_Campos = Lis_Campos & Ds3.Tables(0).Columns(i).ColumnName & ","

                            End If
                        Next
                        ' The local rows are removed before the insert, so a table that fails to
                        ' insert is left empty.
                        Sql("DELETE FROM " & Reg("NAME"), "", False, True)
                        Lis_Campos = Mid(Lis_Campos, 1, Len(Lis_Campos) - 1)
                        If Ds2 IsNot Nothing Then
                            Dr = Ds2.Tables(0).Select("FIC='" & Reg("NAME") & "'")
                            If UBound(Dr) <> -1 Then
                                ' In the special transfer, only source rows whose TIP column
                                ' equals '0' are copied, except for the seven TIP column names
                                ' listed, whose tables are copied whole.
                                If UCase(Dr(0)!CAMPO) <> "TIPDEFCLI" And UCase(Dr(0)!CAMPO) <> "TIPORIALM" And UCase(Dr(0)!CAMPO) <> "TIPCES" And UCase(Dr(0)!CAMPO) <> "TIPICLI" And UCase(Dr(0)!CAMPO) <> "TIPIPRO" And UCase(Dr(0)!CAMPO) <> "TIPCRCCLA" And UCase(Dr(0)!CAMPO) <> "TIP1CFP" Then MedPrm = " WHERE " & Dr(0)!CAMPO & " = '0' "
                            End If
                        End If
                        ' The listed tables are always copied whole. For other tables the date
                        ' filter is added to any TIP filter set just above.
                        Dim MedTip As String = MedPrm
                        If FecDes IsNot Nothing And Reg("NAME") <> "PAG" And Reg("NAME") <> "CPR" And Reg("NAME") <> "COB" And Reg("NAME") <> "CAR" And Reg("NAME") <> "DOP" And Reg("NAME") <> "DPCL" And Reg("NAME") <> "DTC" And Reg("NAME") <> "DTP" And Reg("NAME") <> "RE1" And Reg("NAME") <> "OPE" And Reg("NAME") <> "INM" And Reg("NAME") <> "HVEI" And Reg("NAME") <> "IMA" And Reg("NAME") <> "BCO" And Reg("NAME") <> "ARA" Then
                            ' A table with a FEC-plus-name column is filtered on that date. CLN
                            ' and PRM also keep rows with a serial number or a non-zero net value,
                            ' whatever their date.
                            If Ds.Tables(0).Columns.IndexOf("FEC" & Reg("NAME")) <> -1 Then
                                MedPrm = " WHERE (FEC" & Reg("NAME") & " >= '" & FecDes & "'"
                                If Reg("NAME") = "CLN" Then MedPrm = MedPrm & " OR ISNULL(SRECLN,'') <> '' OR ISNULL(NETCLN,0) <> 0 "
                                If Reg("NAME") = "PRM" Then MedPrm = MedPrm & " OR ISNULL(SREPRM,'') <> '' OR ISNULL(NETPRM,0) <> 0 "
                                MedPrm = MedPrm & ")"
                            ElseIf Ds.Tables(0).Columns.IndexOf("CDC" & Reg("NAME")) <> -1 Or Ds.Tables(0).Columns.IndexOf("CDP" & Reg("NAME")) <> -1 Then
                                Dim Eor, FicCab, Cdc_Cdp As String
                                Eor = Set_Eor(Reg("NAME"))
                                FicCab = Set_Fic_Cab(Reg("NAME"), Eor)
                                Cdc_Cdp = Set_Cdc_Cdp(Eor)

                                MedPrm = " WHERE " & Cdc_Cdp & Reg("NAME") & " IN (SELECT NUM" & FicCab & " FROM " & FicCab & " WHERE FEC" & FicCab & " >= '" & FecDes & "') "
                            End If
                        End If
                        ' Mid(MedPrm, 7) strips the leading " WHERE" so both filters join. For
                        ' example, " WHERE TIPX = '0' " and " WHERE (FECX >= 'd')" give " WHERE
                        ' TIPX = '0'  AND (FECX >= 'd')".
                        If MedTip <> "" And MedPrm <> MedTip Then MedPrm = MedTip & " AND" & Mid(MedPrm, 7)
                        ' Names the source table by linked server, database, dbo and table, so one
                        ' statement moves the rows server to server.
                        CmdSql = CmdSql & "(" & Lis_Campos & ") SELECT " & Lis_Campos & " FROM [" & Srv_Orig & "]." & Db_Tv_Ant & ".dbo." & Reg("NAME") & MedPrm
                        If Reg("NAME") = "XXX" And NUM_ROW <> 0 Then
                            CmdSql = Replace(CmdSql, "SELECT ", "SELECT TOP " & NUM_ROW, 1, -1, CompareMethod.Binary)
                            CmdSql = CmdSql & " ORDER BY XXXXX DESC"
                        End If

                        Sql(CmdSql, "", False, True)
                    End If
                Next
                ' Removes the linked server again so the source login mapping does not stay on the
                ' local server.
                Sql("IF EXISTS (SELECT * FROM MASTER..SYSSERVERS WHERE SRVNAME = '" & Replace(Srv_Orig, "'", "''") & "') BEGIN EXEC sp_dropserver '" & Replace(Srv_Orig, "'", "''") & "', 'droplogins' END", "", False, True)
                ' Blanks two PAR values after the copy.
                Sql("UPDATE PAR SET VALPAR = '' WHERE CODPAR = 'BRALETRO-COP2' OR CODPAR = 'BRALETRO-COP3'", "", False, True)
                Reduce_Log_Mdf(True)
                Comprobacion("S", "N", "S", "N", "N", "", 0)

                HFor = Hora()
                ' Hora values are formatted with two decimals, and the decimal comma is turned
                ' into a colon for display.
                MsgBox("Trasvase de datos finalizado (" & Replace(formato(HD, "00.00", 0), ",", ":") & " a " & Replace(formato(HFor, "00.00", 0), ",", ":") & ")" & " en " & Glo_Dns & " (" & Glo_Catalogo & ")")
            End If


        End If
    End Sub



End Module
