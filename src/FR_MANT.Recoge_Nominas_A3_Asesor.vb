Imports System.Management
Imports System.Security.Cryptography
Imports System.Drawing.Imaging
Imports MailKit.Net.Smtp
Imports MailKit
Imports MimeKit
Imports Gma.QrCodeNet.Encoding
Imports System.Net.Mail

Partial Public Class FR_MANT
    Inherits Form

    ''' <summary>
    ''' Loads a payroll spreadsheet for month Mes into each worker's OPE record, then copies those
    ''' OPE figures into NOM rows for year Par("ANO") and that month. The sheet is read by column:
    ''' one header row gives a worker identifier in each column from index 3 on, and each later row
    ''' whose label matches one of the fixed texts puts that column's value into one OPE field of
    ''' that worker. Rarena is called on entry and Rnormal on both exit paths.
    ''' </summary>
    Public Sub Recoge_Nominas_A3_Asesor(Fichero As String, Mes As String)
        Rarena()
        Dim Excel_Ds, Ds As DataSet
        Dim Row, Row_Mis As DataRow
        Dim Nom As DataRow = Nothing
        ' Column index into the header row; it starts at 3 because columns 0 to 2 hold the row
        ' labels, not workers.
        Dim i As Int16
        ' Gri3 is never assigned here, so it reaches Graba with its default value False.
        Dim Gri3 As Boolean
        Excel_Ds = Datos_Access.Excel_Ds(Fichero, "", True)
        ' No table means the workbook gave nothing to read; Rnormal is still called so this early
        ' exit matches the normal end.
        If Excel_Ds.Tables.Count = 0 Then
            MsgBox("Error en fichero excel : " & Fichero)
            Rnormal()
            Exit Sub
        End If
        ' No_Carga_Ram stays True for the whole load and is reset only after the NOM rows are
        ' written.
        No_Carga_Ram = True
        Informe("ABSORCIÓN DE FICHERO DE NÓMINAS DE LOGIC CONTROL", True, True)
        ' Answering Yes starts the month from scratch: NOM rows for the current year and this
        ' month are deleted, and the seven indicator fields and PTSOPE are zeroed on every OPE
        ' row. This matters for IN4OPE, which the rows below add to rather than overwrite. With
        ' No, a second sheet adds onto what an earlier one left for the same worker, e.g. 150 from
        ' the first load plus 150 again gives 300. The default button is No.
        If MsgBoxResult.Yes = MsgBox("¿Es la primera hoja de cálculo del mes de " & Mes & " que carga?", CType(MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2, MsgBoxStyle)) Then
            ' The month text is passed through Val here but is stored unchanged in MESNOM at the
            ' end.
            Sql("DELETE FROM NOM WHERE ANONOM = " & Par("ANO") & " AND MESNOM = " & Val(Mes), "", False, True)
            Sql("UPDATE OPE SET IN1OPE = 0, IN2OPE = 0, IN3OPE = 0, IN4OPE = 0, IN5OPE = 0, IN6OPE = 0, IN7OPE = 0, PTSOPE = 0", "", False, True)
        End If
        For Each Row In Excel_Ds.Tables(0).Rows
            QuitarNulos(Row, True, False, "")
            ' Rows are skipped until a header is found; the first row with a non-empty column 3
            ' becomes Nom, and every row after it is treated as a data row.
            If Nom Is Nothing Then
                If Not Nada(Row(3), True) Then Nom = Row
            Else
                ' Each label test below scans every worker column and looks the worker up again.
                ' The pattern repeats for each concept; only the label, the label column (0 or 2)
                ' and the target field change.
                If Row(0) = "TOTAL BRUTO" Then
                    For i = 3 To Nom.Table.Columns.Count - 1
                        ' For the company selected by this Empresa check, the header holds the
                        ' value kept in FAXOPE, compared as text. Otherwise it holds the numeric
                        ' CODOPE, so a header cell "0012" matches CODOPE 12.
                        If Empresa("GARBEBEX") Then
                            Ds = Sel("SELECT * FROM OPE WHERE FAXOPE = '" & Valor(Nom(i)) & "'", "", "", False, False, "", "", False)
                        Else
                            Ds = Sel("SELECT * FROM OPE WHERE CODOPE = " & Val(Nom(i)), "", "", False, False, "", "", False)
                        End If
                        ' A header column with no matching worker is reported through Informe and
                        ' skipped; the remaining columns of the row are still processed.
                        If Ds.Tables(0).Rows.Count = 0 Then
                            Informe("El Trabajador : " & Nom(i) & " no existe en el fichero de Operarios", False, True)
                            Continue For
                        End If
                        Row_Mis = Ds.Tables(0).Rows(0)
                        QuitarNulos(Row_Mis, True, False, "")
                        ' Overwritten, not accumulated. For example, if header column 5 is worker
                        ' 12 and this row's column 5 holds 1500, that worker's IN1OPE becomes
                        ' 1500.
                        Ds.Tables(0).Rows(0)("IN1OPE") = Valor(Row(i))
                        Graba("OPE", Ds.Tables(0).Rows(0), "S", "", Gri3, Nothing, "IN1OPE,IN4OPE", "", "", "")
                    Next
                End If
                If Row(0) = "SEGURIDAD SOCIAL EMPRESA" Then
                    For i = 3 To Nom.Table.Columns.Count - 1
                        If Empresa("GARBEBEX") Then
                            Ds = Sel("SELECT * FROM OPE WHERE FAXOPE = '" & Valor(Nom(i)) & "'", "", "", False, False, "", "", False)
                        Else
                            Ds = Sel("SELECT * FROM OPE WHERE CODOPE = " & Val(Nom(i)), "", "", False, False, "", "", False)
                        End If
                        If Ds.Tables(0).Rows.Count = 0 Then
                            Informe("El Trabajador : " & Nom(i) & " no existe en el fichero de Operarios", False, True)
                            Continue For
                        End If
                        Row_Mis = Ds.Tables(0).Rows(0)
                        QuitarNulos(Row_Mis, True, False, "")
                        Ds.Tables(0).Rows(0)("IN2OPE") = Valor(Row(i))
                        Graba("OPE", Ds.Tables(0).Rows(0), "S", "", Gri3, Nothing, "IN2OPE", "", "", "")
                    Next
                End If
                ' The tax, advance and absence rows are recognised by their text in column 2
                ' instead of column 0.
                If Row(2) = "TRIBUTACION I.R.P.F." Then
                    For i = 3 To Nom.Table.Columns.Count - 1
                        If Empresa("GARBEBEX") Then
                            Ds = Sel("SELECT * FROM OPE WHERE FAXOPE = '" & Valor(Nom(i)) & "'", "", "", False, False, "", "", False)
                        Else
                            Ds = Sel("SELECT * FROM OPE WHERE CODOPE = " & Val(Nom(i)), "", "", False, False, "", "", False)
                        End If
                        If Ds.Tables(0).Rows.Count = 0 Then
                            Informe("El Trabajador : " & Nom(i) & " no existe en el fichero de Operarios", False, True)
                            Continue For
                        End If
                        Row_Mis = Ds.Tables(0).Rows(0)
                        QuitarNulos(Row_Mis, True, False, "")
                        Ds.Tables(0).Rows(0)("IN3OPE") = Valor(Row(i))
                        Graba("OPE", Ds.Tables(0).Rows(0), "S", "", Gri3, Nothing, "IN3OPE", "", "", "")
                    Next
                End If
                If Row(2) = "COTIZACION CONT.COMUNES" Then
                    For i = 3 To Nom.Table.Columns.Count - 1
                        If Empresa("GARBEBEX") Then
                            Ds = Sel("SELECT * FROM OPE WHERE FAXOPE = '" & Valor(Nom(i)) & "'", "", "", False, False, "", "", False)
                        Else
                            Ds = Sel("SELECT * FROM OPE WHERE CODOPE = " & Val(Nom(i)), "", "", False, False, "", "", False)
                        End If
                        If Ds.Tables(0).Rows.Count = 0 Then
                            Informe("El Trabajador : " & Nom(i) & " no existe en el fichero de Operarios", False, True)
                            Continue For
                        End If
                        Row_Mis = Ds.Tables(0).Rows(0)
                        QuitarNulos(Row_Mis, True, False, "")
                        ' IN4OPE sums several rows: common contributions, vocational training,
                        ' unemployment and, further down, the employer social security row. With
                        ' 100, 10 and 20 from these three rows and 300 from the employer row,
                        ' IN4OPE ends at 430 for a sheet loaded after a reset.
                        Ds.Tables(0).Rows(0)("IN4OPE") = Ds.Tables(0).Rows(0)("IN4OPE") + Valor(Row(i))
                        Graba("OPE", Ds.Tables(0).Rows(0), "S", "", Gri3, Nothing, "IN4OPE", "", "", "")
                    Next
                End If
                If Row(2) = "COTIZACION FORMACION PRO" Then
                    For i = 3 To Nom.Table.Columns.Count - 1
                        If Empresa("GARBEBEX") Then
                            Ds = Sel("SELECT * FROM OPE WHERE FAXOPE = '" & Valor(Nom(i)) & "'", "", "", False, False, "", "", False)
                        Else
                            Ds = Sel("SELECT * FROM OPE WHERE CODOPE = " & Val(Nom(i)), "", "", False, False, "", "", False)
                        End If
                        If Ds.Tables(0).Rows.Count = 0 Then
                            Informe("El Trabajador : " & Nom(i) & " no existe en el fichero de Operarios", False, True)
                            Continue For
                        End If
                        Row_Mis = Ds.Tables(0).Rows(0)
                        QuitarNulos(Row_Mis, True, False, "")
                        Ds.Tables(0).Rows(0)("IN4OPE") = Ds.Tables(0).Rows(0)("IN4OPE") + Valor(Row(i))
                        Graba("OPE", Ds.Tables(0).Rows(0), "S", "", Gri3, Nothing, "IN4OPE", "", "", "")
                    Next
                End If
                If Row(2) = "COTIZACION DESEMPLEO" Then
                    For i = 3 To Nom.Table.Columns.Count - 1
                        If Empresa("GARBEBEX") Then
                            Ds = Sel("SELECT * FROM OPE WHERE FAXOPE = '" & Valor(Nom(i)) & "'", "", "", False, False, "", "", False)
                        Else
                            Ds = Sel("SELECT * FROM OPE WHERE CODOPE = " & Val(Nom(i)), "", "", False, False, "", "", False)
                        End If
                        If Ds.Tables(0).Rows.Count = 0 Then
                            Informe("El Trabajador : " & Nom(i) & " no existe en el fichero de Operarios", False, True)
                            Continue For
                        End If
                        Row_Mis = Ds.Tables(0).Rows(0)
                        QuitarNulos(Row_Mis, True, False, "")
                        Ds.Tables(0).Rows(0)("IN4OPE") = Ds.Tables(0).Rows(0)("IN4OPE") + Valor(Row(i))
                        Graba("OPE", Ds.Tables(0).Rows(0), "S", "", Gri3, Nothing, "IN4OPE", "", "", "")
                    Next

                End If
                ' This is the second test on the same label: the employer social security value
                ' already stored in IN2OPE above is also added to IN4OPE.
                If Row(0) = "SEGURIDAD SOCIAL EMPRESA" Then
                    For i = 3 To Nom.Table.Columns.Count - 1
                        If Empresa("GARBEBEX") Then
                            Ds = Sel("SELECT * FROM OPE WHERE FAXOPE = '" & Valor(Nom(i)) & "'", "", "", False, False, "", "", False)
                        Else
                            Ds = Sel("SELECT * FROM OPE WHERE CODOPE = " & Val(Nom(i)), "", "", False, False, "", "", False)
                        End If
                        If Ds.Tables(0).Rows.Count = 0 Then
                            Informe("El Trabajador : " & Nom(i) & " no existe en el fichero de Operarios", False, True)
                            Continue For
                        End If
                        Row_Mis = Ds.Tables(0).Rows(0)
                        QuitarNulos(Row_Mis, True, False, "")
                        Ds.Tables(0).Rows(0)("IN4OPE") = Ds.Tables(0).Rows(0)("IN4OPE") + Valor(Row(i))
                        Graba("OPE", Ds.Tables(0).Rows(0), "S", "", Gri3, Nothing, "IN4OPE", "", "", "")
                    Next
                End If
                If Row(0) = "TOTAL LIQUIDO" Then
                    For i = 3 To Nom.Table.Columns.Count - 1
                        If Empresa("GARBEBEX") Then
                            Ds = Sel("SELECT * FROM OPE WHERE FAXOPE = '" & Valor(Nom(i)) & "'", "", "", False, False, "", "", False)
                        Else
                            Ds = Sel("SELECT * FROM OPE WHERE CODOPE = " & Val(Nom(i)), "", "", False, False, "", "", False)
                        End If
                        If Ds.Tables(0).Rows.Count = 0 Then
                            Informe("El Trabajador : " & Nom(i) & " no existe en el fichero de Operarios", False, True)
                            Continue For
                        End If
                        Row_Mis = Ds.Tables(0).Rows(0)
                        QuitarNulos(Row_Mis, True, False, "")
                        ' PTSOPE receives the net total; it is also one of the fields that decide
                        ' below whether the worker gets a NOM row.
                        Ds.Tables(0).Rows(0)("PTSOPE") = Valor(Row(i))
                        Graba("OPE", Ds.Tables(0).Rows(0), "S", "", Gri3, Nothing, "PTSOPE", "", "", "")
                    Next
                End If
                If Row(2) = "ANTICIPOS" Then
                    For i = 3 To Nom.Table.Columns.Count - 1
                        If Empresa("GARBEBEX") Then
                            Ds = Sel("SELECT * FROM OPE WHERE FAXOPE = '" & Valor(Nom(i)) & "'", "", "", False, False, "", "", False)
                        Else
                            Ds = Sel("SELECT * FROM OPE WHERE CODOPE = " & Val(Nom(i)), "", "", False, False, "", "", False)
                        End If
                        If Ds.Tables(0).Rows.Count = 0 Then
                            Informe("El Trabajador : " & Nom(i) & " no existe en el fichero de Operarios", False, True)
                            Continue For
                        End If
                        Row_Mis = Ds.Tables(0).Rows(0)
                        QuitarNulos(Row_Mis, True, False, "")
                        Ds.Tables(0).Rows(0)("IN5OPE") = Valor(Row(i))
                        Graba("OPE", Ds.Tables(0).Rows(0), "S", "", Gri3, Nothing, "IN5OPE", "", "", "")
                    Next
                End If
                If Row(2) = "Descuento por Absentismo" Then
                    For i = 3 To Nom.Table.Columns.Count - 1
                        If Empresa("GARBEBEX") Then
                            Ds = Sel("SELECT * FROM OPE WHERE FAXOPE = '" & Valor(Nom(i)) & "'", "", "", False, False, "", "", False)
                        Else
                            Ds = Sel("SELECT * FROM OPE WHERE CODOPE = " & Val(Nom(i)), "", "", False, False, "", "", False)
                        End If
                        If Ds.Tables(0).Rows.Count = 0 Then
                            Informe("El Trabajador : " & Nom(i) & " no existe en el fichero de Operarios", False, True)
                            Continue For
                        End If
                        Row_Mis = Ds.Tables(0).Rows(0)
                        QuitarNulos(Row_Mis, True, False, "")
                        Ds.Tables(0).Rows(0)("IN7OPE") = Valor(Row(i))
                        Graba("OPE", Ds.Tables(0).Rows(0), "S", "", Gri3, Nothing, "IN7OPE", "", "", "")
                    Next
                End If

            End If
        Next

        ' Only workers whose ESTOPE is not 'X' and who have a positive PTSOPE, IMP01OPE or
        ' IMP11OPE get a NOM row. A worker with zero net pay and zero in both IMP fields is left
        ' out, even if other fields were loaded.
        Ds = Sel("SELECT * FROM OPE WHERE ESTOPE <> 'X' AND (PTSOPE > 0 OR IMP01OPE > 0 OR IMP11OPE > 0)", "", "", False, False, "", "", False)
        For Each Row In Ds.Tables(0).Rows
            QuitarNulos(Row, True, False, "")
            ' One NOM row is created per selected worker, keyed by year, month and CODOPE. IN6OPE
            ' is copied too although this method never sets it, so after a reset it is 0.
            Row_Mis = New_row("NOM")
            Row_Mis("ANONOM") = Par("ANO")
            Row_Mis("MESNOM") = Mes
            Row_Mis("OPENOM") = Row("CODOPE")
            Row_Mis("IN1NOM") = Row("IN1OPE")
            Row_Mis("IN2NOM") = Row("IN2OPE")
            Row_Mis("IN3NOM") = Row("IN3OPE")
            Row_Mis("IN4NOM") = Row("IN4OPE")
            Row_Mis("PTSNOM") = Row("PTSOPE")
            Row_Mis("IN6NOM") = Row("IN6OPE")
            Row_Mis("IN5NOM") = Row("IN5OPE")
            Row_Mis("IN7NOM") = Row("IN7OPE")
            QuitarNulos(Row_Mis, True, False, "")
            Graba("NOM", Row_Mis, "", "", False, "", "", "", "", "")
        Next
        No_Carga_Ram = False
        Excel_Ds = Nothing

        ' Opens INFORME.TXT under WsofysPath in Notepad without waiting, because the Wait argument
        ' is False.
        Shell("NOTEPAD " & WsofysPath & "\INFORME.TXT", AppWinStyle.MaximizedFocus, False, -1)
        Rnormal()
        MsgBox("Procesao finalizado")
    End Sub
End Class
