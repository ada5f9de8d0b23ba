' Copies the rows of every user table of the current Access company into a SQL Server database
' reached through a fixed connection string, then adjusts some document and parameter values
' there. It refuses to run when the company is already on SQL Server, and asks for a key and two
' confirmations first. It then lists the target tables from SYSOBJECTS, reads source and target
' rows with Sel, and writes each source row through Graba. The shared SqlServer flag is True only
' around each Graba call, so reads stay on the Access side.
Imports System.Data.SqlClient
Imports Microsoft.Win32
Imports System.Math

Partial Module Datos
    '----------
    'ACCESS A SQLSERVER
    '----------


    Public Sub Trasvase_Access_Sql2(ByVal IdPanta As Short)

        ' The loop below sets SqlServer to True and back to False around each write, so it must
        ' start as False.
        If SqlServer Then
            MsgBox("Debe estar en la empresa en Access que quieras trasvasar")
            Exit Sub
        End If

        Dim DsTabla1 As DataSet
        Dim DsTabla2 As DataSet
        Dim DsMaster1 As DataSet

        Dim Rw1 As DataRow
        Dim Rw2 As DataRow
        Dim Rw As DataRow

        Dim I As Short

        Dim ok As Boolean
        Dim StrCnn1 As String


        Dim Pos As Integer
        Dim ErrorGrabar As Boolean
        Dim Resp As Object

        If InputBox("CLAVE", "CLAVE") <> "EVALCSQL" Then
            Exit Sub
        End If

        StrCnn1 = Genera_Cnn("SQLSERVER|servidor|empresadestino|sa|password", "")


        MsgBox("Tienes que haber hecho un (FUN-DESACTIVAR=) en " & vbCrLf & vbCrLf & StrCnn1)

        If MsgBoxResult.Yes <> MsgBox("¿ESTÁ SEGURO QUE DESEA BORRAR TODOS LOS DATOS DE " & vbCrLf & vbCrLf & StrCnn1 & vbCrLf & vbCrLf & " ¿Desea continuar?", vbDefaultButton2 + vbYesNo) Then
            Exit Sub
        End If

        No_Carga_Ram = True
        ' The table list comes from the target, so only tables that exist on SQL Server are
        ' copied, and COP_ORICOP, VERSION and dtproperties are left out.
        DsMaster1 = Sel("SELECT NAME FROM SYSOBJECTS WHERE XTYPE = 'U' AND NAME <> 'COP_ORICOP' AND NAME <> 'VERSION' AND NAME <> 'dtproperties'  ORDER BY NAME ", False, StrCnn1, False, False, "", "", False)

        For Each Rw In DsMaster1.Tables(0).Rows

            ok = True
            If UCase(Rw!NAME) = "DTPROPERTIES" Then ok = False
            If ok Then
                ' DsTabla2 is read only so that NewRow has the target schema; its existing rows
                ' are not used.
                DsTabla2 = Sel("SELECT * FROM " & Rw!NAME, "", StrCnn1, False, False, "", "", False)
                DsTabla1 = Sel("SELECT * FROM " & Rw!NAME, "", "", False, False, "", "", False)
                If DsTabla1.Tables.Count > 0 Then

                    Pos = 0
                    For Each Rw1 In DsTabla1.Tables(0).Rows

                        Pos = Pos + 1
                        Forms(IdPanta).Panta.Msg1.Text = "Cargando..." & Rw!NAME & " (" & Pos & "/" & (DsTabla1.Tables(0).Rows.Count) & ")"
                        Application.DoEvents()
                        Cursor.Current = Cursors.WaitCursor
                        Rw2 = DsTabla2.Tables(0).NewRow
                        For I = 0 To DsTabla1.Tables(0).Columns.Count - 1
                            ' Columns are matched by name. Source columns the target lacks are
                            ' dropped, and target columns the source lacks keep the NewRow
                            ' defaults.
                            If Rw2.Table.Columns.IndexOf(DsTabla1.Tables(0).Columns(I).ColumnName) <> -1 Then
                                Rw2(DsTabla1.Tables(0).Columns(I).ColumnName) = Rw1(DsTabla1.Tables(0).Columns(I).ColumnName)
                            End If
                        Next
                        ' MESES is never written; VERSION is already excluded by the table query.
                        If Rw!NAME <> "MESES" And Rw!NAME <> "VERSION" Then
                            ' Graba is called with the flag set and the target connection; the
                            ' flag is reset right after the call.
                            SqlServer = True
                            Graba(Rw!NAME, Rw2, "", StrCnn1, False, "", "", "", "", "")
                            SqlServer = False
                        End If
                    Next
                End If
            End If
        Next

        ' Lines whose header has VD0 = 'ALB' and whose VDL is empty, NULL or '0' get 'ALB',
        ' matched on document, type and number.
        Sql("UPDATE DFC SET VDLDFC = 'ALB' FROM DFC INNER JOIN CFC ON DOCCFC = DOCDFC AND TIPCFC = TIPDFC AND NUMCFC = CDCDFC WHERE VD0CFC = 'ALB' AND (ISNULL(VDLDFC,'') = '' OR VDLDFC = '0')", StrCnn1, False, True)
        Sql("UPDATE DFP SET VDLDFP = 'ALB' FROM DFP INNER JOIN CFP ON DOCCFP = DOCDFP AND TIPCFP = TIPDFP AND NUMCFP = CDPDFP WHERE VD0CFP = 'ALB' AND (ISNULL(VDLDFP,'') = '' OR VDLDFP = '0')", StrCnn1, False, True)
        ' Delivery-note lines whose VDL value starts with 'ALB' have it cleared.
        Sql("UPDATE DAC SET VDLDAC = '' WHERE SUBSTRING(VDLDAC,1,3) = 'ALB'", StrCnn1, False, True)
        Sql("UPDATE DAP SET VDLDAP = '' WHERE SUBSTRING(VDLDAP,1,3) = 'ALB'", StrCnn1, False, True)

        ' These fixed PAR values are written to the target only, after all rows have been copied.
        Sql("UPDATE PAR SET VALPAR = '5' WHERE CODPAR = 'COP1'", StrCnn1, False, True)
        Sql("UPDATE PAR SET VALPAR = ' ' WHERE CODPAR = 'BRALETRO-COP3'", StrCnn1, False, True)
        Sql("UPDATE PAR SET VALPAR = 'S' WHERE CODPAR = 'COLORES'", StrCnn1, False, True)

        MsgBox("Trasvase de datos finalizado. Hacer ahora comprob de bda en la bda de sqlserver.")

    End Sub

End Module
