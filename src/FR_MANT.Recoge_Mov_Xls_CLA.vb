' Adds two import routines to a Windows form. Recoge_Mov runs an external program with a COM port
' and a batch file, waits for the text file CAP-STO.TXT, and turns each line into a saved detail
' line of grid "DMO", resolving article codes and optional lots. Recoge_Fichero_Xls_CLA reads an
' Excel sheet, renames its columns through the parameter lists EXCELCLA1/EXCELCLA2, and creates or
' updates rows of table CLA. An existing CLA row is found either by CODCLA or by matching its
' article, client and date ranges. Both routines depend on the form's shared helpers (Texto, Par,
' Datos, Graba_Detalle, Inserta_Linea) and on the current record held in the form's text boxes.
Partial Public Class FR_MANT
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Stops before any transfer unless both the origin and destination warehouses exist, because
    ''' every imported line copies both into the detail row.
    ''' </summary>
    Private Sub Recoge_Mov()

        Dim Sigue As Boolean

        If Not (Datos.Existe_Alm(Texto("AORDMO").Text)) Then
            MsgBox("Debe existir el almacén origen") : Exit Sub
        End If

        If Not (Datos.Existe_Alm(Texto("ADEDMO").Text)) Then
            MsgBox("Debe existir el almacén destino") : Exit Sub
        End If

        ' COM port for the external program comes from parameter CAPCOM and falls back to "2" when
        ' it is empty.
        Dim Com As String = Par("CAPCOM")
        If Nada(Com, False) Then Com = "2"

        ' When ptcomm3.exe is missing but ptcomm.exe exists, ptcomm.exe is copied under the new
        ' name and the user is asked to retry. No transfer runs on that call, but the wait loop
        ' below still runs.
        If Not (Empresa("MELLENIA")) Then   ' En mellenia hay versión
            If Existe_fic(AppDrive & "\jgplus5\ptcomm3.exe", True) Then
                ' Wait=True with timeout -1 blocks until the external program exits, so the
                ' capture file can be read right afterwards.
                Shell(AppDrive & "\jgplus5\ptcomm3 /exit /comport:" & Com & " /ptaddr:A /batch:" & AppDrive & "\wsofys-7\PT600REC.TXT", AppWinStyle.MinimizedNoFocus, True, -1)
            Else
                If Existe_fic(AppDrive & "\jgplus5\ptcomm.exe", False) Then
                    FileCopy(AppDrive & "\jgplus5\ptcomm.exe", AppDrive & "\jgplus5\ptcomm3.exe")
                    MsgBox("Ha sido configurado ptcomm.exe. Inténtelo de nuevo.")
                End If
            End If
        End If

        ' Waiting repeats while the file is absent and the user answers Yes. Answering No leaves
        ' the loop with no file, and the If below then skips the whole import.
        Do
            Espera_Archivo(AppDrive & "\WSOFYS-7\CAP-STO.TXT")
        Loop While Not Existe_fic(AppDrive & "\WSOFYS-7\CAP-STO.TXT", True) AndAlso
            MsgBoxResult.Yes = MsgBox("(" & Glo_Catalogo & ") " & "¿Desea reintentar?", MsgBoxStyle.YesNo)

        If Existe_fic(AppDrive & "\WSOFYS-7\CAP-STO.TXT", False) Then
            Dim LI As String, LC As String
            Dim CAMP() As String
            ' File number 1 is fixed. Finally closes it even when a line fails, but the file is
            ' deleted only after a full pass, so a failed import leaves it in place for another
            ' attempt.
            FileOpen(1, AppDrive & "\WSOFYS-7\CAP-STO.TXT", OpenMode.Input)
            Try
            ' When the current detail line has no code, it is filled with "-" and saved (or
            ' cancelled if the save fails), and a new line is inserted, so imported lines start on
            ' an empty line.
            If Nada(Texto("CODDMO").Text, False) Then
                Texto("CODDMO").Text = "-"
                If Not Graba_Detalle(Gi("DMO"), True, True) Then Cancela_Detalle(Gi("DMO"), "")
                Inserta_Linea(Gi("DMO"))
            End If
            Do Until EOF(1)
                LI = LineInput(1)
                ' A line without a tab is joined to the following line once, so a record split
                ' over two lines is read whole.
                If InStr(LI, vbTab) = 0 AndAlso Not EOF(1) Then LI = LI + LineInput(1)
                LI = Replace(LI, Chr(14), "")
                CAMP = Get_Campos_Tab(LI)
                Dim Lote As String = " "
                ' With lots enabled and LOTPUNT not "N", the code is split at its first dot. For
                ' example, "ABC.L12" gives code "ABC" and lot "L12". The lot is capped at 20
                ' characters, and an empty lot becomes a single space.
                If Par("LOT") = "S" AndAlso Par("LOTPUNT") <> "N" Then
                    Dim Pu As Short = InStr(CAMP(1), ".")
                    If Pu > 0 Then
                        Lote = Trim(Mid(CAMP(1), Pu + 1, 20))
                        CAMP(1) = Trim(Mid(CAMP(1), 1, Pu - 1))
                        If Lote = "" Then Lote = " "
                    End If
                End If
                LC = CAMP(1)
                Dim Ds As DataSet = Datos.Get_Art_Codigos(Sigue, LC, 0, "*", False, 0)
                ' Runs only when the first lookup leaves Sigue False, the code is not empty and
                ' the line has at least three fields.
                If Not Sigue And Not Nada(CAMP(1), False) And UBound(CAMP) >= 2 Then


                    LC = CAMP(1)
                    Ds = Datos.Get_Art_Codigos(Sigue, LC, 0, "*", False, 0)
                    ' An unknown article is recorded with code "-"; otherwise the first match's
                    ' CODART is used.
                    If Ds.Tables(0).Rows.Count = 0 Then
                        Texto("CODDMO").Text = "-"
                    Else
                        Texto("CODDMO").Text = Ds.Tables(0).Rows(0)("CODART")
                    End If
                    Texto("AORDMO").Text = Valor_00(Texto("AORDMO").Text)
                    Texto("ADEDMO").Text = Valor_00(Texto("ADEDMO").Text)

                    ' A dot is turned into a comma before Valor_00, so "2.5" is read as 2,5.
                    Texto("CANDMO").Text = Valor_00(Replace(CAMP(2), ".", ","))
                    If Par("LOT") = "S" AndAlso Existe_Texto("LOTDMO") Then Texto("LOTDMO").Text = Lote
                    ' Every accepted line is saved (or cancelled on failure), and a new line is
                    ' always inserted after it.
                    If Not Graba_Detalle(Gi("DMO"), True, True) Then Cancela_Detalle(Gi("DMO"), "")
                    Inserta_Linea(Gi("DMO"))
                End If
            Loop

            Finally
                FileClose(1)
            End Try
            Kill(AppDrive & "\WSOFYS-7\CAP-STO.TXT")

        End If

    End Sub

    ''' <summary>
    ''' With Actualizar = "N", sheet rows matching an existing CLA row, by CODCLA or by ranges, are
    ''' skipped instead of updated.
    ''' </summary>
    Public Sub Recoge_Fichero_Xls_CLA(ByVal Fichero As String, ByVal Actualizar As String)
        Rarena()
        Dim Ds As DataSet, Ds1 As DataSet
        Dim dr0 As DataRow = Nothing
        Dim Cr As DataRow
        Dim W As String
        Dim NCA() As String, NCO() As String
        Dim I As Short, I1 As Short
        Dim Pasa As Boolean
        Dim NULO As Boolean = True


        Ds = Datos_Access.Excel_Ds(Fichero, "", True)

        ' EXCELCLA1 holds sheet headers and EXCELCLA2 the CLA field names at the same positions.
        ' Index 0 is never used. Headers are compared in upper case with dots written as "#", so a
        ' listed "Cod.Art" matches column "COD#ART".
        NCA = Get_Campos_Coma(Par("EXCELCLA1"))
        NCO = Get_Campos_Coma(Par("EXCELCLA2"))

        For I = 0 To Ds.Tables(0).Columns.Count - 1
            For I1 = 1 To UBound(NCO)
                If UCase(Ds.Tables(0).Columns(I).ColumnName) = Replace(UCase(NCA(I1)), ".", "#") Then
                    Ds.Tables(0).Columns(I).ColumnName = NCO(I1)
                End If
            Next
        Next


        If Empresa("FENVILIA") Or Empresa("TARIFAS") Then
            MsgBox("Opción no habilitada en FENVILIA o TARIFAS")
            Rnormal()
            Exit Sub
        End If

        ' Any SUICLA holding '!b' is cleared before the import starts.
        Datos.Sql("UPDATE CLA SET SUICLA = '' WHERE SUICLA = '!b'", "", False, True)

        Datos.Sel("SELECT * FROM CLA WHERE 1=0", "", "", False, False, "", "", False)

        I1 = 0
        Dim IND As Short = 0
        For Each Cr In Ds.Tables(0).Rows
            IND = IND + 1

            ' The window title shows the row number, and DoEvents keeps the form repainting during
            ' long imports.
            Titulo_Pantalla("### Fila " & IND & " ###")

            System.Windows.Forms.Application.DoEvents()

            ' When the sheet has a MODIFICADO column, only rows marked "S" are imported.
            If Cr.Table.Columns.IndexOf("MODIFICADO") <> -1 AndAlso Cadena(Cr("MODIFICADO")) <> "S" Then Continue For

            Call QuitarNulos(Cr, True, False, "")

            NULO = True
            dr0 = Nothing

            If Cr.Table.Columns.IndexOf("CODCLA") <> -1 AndAlso Not Nada(Cr("CODCLA"), True) Then
                Ds = Datos.Sel("SELECT * FROM CLA WHERE CODCLA=" & CLng(Valor(Cr("CODCLA"))), "", "", False, False, "", "", False)
                If Ds.Tables(0).Rows.Count > 0 Then
                    If Actualizar = "N" Then Continue For
                    dr0 = Ds.Tables(0).Rows(0)
                End If
            End If


            ' A new row starts with the widest ranges, so any limit the sheet leaves out matches
            ' everything. For example, clients run from 0 to 9999999 and articles from "-" to
            ' "ZZZZZZZZZZZZZZZ".
            If dr0 Is Nothing Then
                dr0 = Datos.New_row("CLA")
                dr0("PRICLA") = 0
                dr0("PRFCLA") = 9999999
                dr0("ARICLA") = "-"
                dr0("ARFCLA") = "ZZZZZZZZZZZZZZZ"
                dr0("FAICLA") = 0
                dr0("FAFCLA") = 9999
                dr0("CLICLA") = 0
                dr0("CLFCLA") = 9999999
                dr0("CAICLA") = -99999999.0
                dr0("CAFCLA") = 99999999.0
                dr0("CPICLA") = "0"
                dr0("CPFCLA") = "zzzzzzzz"
                dr0("SUICLA") = ""
                dr0("SUFCLA") = "ZZZZZZZZZZ"
                dr0("ENV1CLA") = "N"
                dr0("ENV2CLA") = "N"
                dr0("CPAICLA") = ""
                dr0("CPAFCLA") = "ZZ"
                dr0("ALICLA") = 0
                dr0("ALFCLA") = 9999999


                Call QuitarNulos(dr0, True, False, "")
            End If


            ' Date-typed fields take only values IsDate accepts. Other fields are written only
            ' when the sheet value is not empty, converted by Tipo_Dato_Campo ("N" numeric, "F"
            ' date, else text). NULO turns False once any field receives a non-empty value.
            For I = 1 To UBound(NCA)
                If dr0.Table.Columns.IndexOf(NCO(I)) <> -1 Then
                    If dr0.Table.Columns.IndexOf(NCO(I)) = -1 Or Cr.Table.Columns.IndexOf(NCO(I)) = -1 Then
                        MsgBox("AVISO: Configuración incorrecta de parámetros EXCELCLA* o en fichero " & Fichero & vbLf & "La columna " & NCA(I) & " debe existir")
                        Exit Sub
                    End If
                    If dr0(NCO(I)).GetType Is GetType(Date) Then
                        If IsDate(Cr(NCO(I))) Then
                            dr0(NCO(I)) = Cr(NCO(I))
                            If Not Nada(dr0(NCO(I)), False) Then NULO = False
                        End If
                    Else
                        If Not Nada(Cr(NCO(I)), False) Then

                            Select Case Tipo_Dato_Campo(NCO(I))

                                Case "N"
                                    dr0(NCO(I)) = Valor(Cr(NCO(I)))
                                    If Not Nada(Cr(NCO(I)), True) Then NULO = False
                                Case "F"
                                    If IsDate(Cr(NCO(I))) Then dr0(NCO(I)) = Cr(NCO(I))
                                    If Not Nada(Cr(NCO(I)), False) Then NULO = False
                                Case Else
                                    dr0(NCO(I)) = Cadena(Cr(NCO(I)))
                                    If Not Nada(Cr(NCO(I)), False) Then NULO = False
                            End Select
                        End If
                    End If
                End If

                ' A lower limit given without its upper column becomes a single value. For
                ' example, CLICLA 120 alone gives clients 120..120.
                If NCO(I) = "CLICLA" AndAlso Cr.Table.Columns.IndexOf("CLFCLA") = -1 Then
                    dr0("CLFCLA") = dr0("CLICLA")
                End If
                If NCO(I) = "ARICLA" AndAlso Cr.Table.Columns.IndexOf("ARFCLA") = -1 Then
                    dr0("ARFCLA") = dr0("ARICLA")
                End If
                If NCO(I) = "CPICLA" AndAlso Cr.Table.Columns.IndexOf("CPFCLA") = -1 Then
                    dr0("CPFCLA") = dr0("CPICLA")
                End If


            Next

            ' A quantity range of 0..0 is treated as unset and reopened to the full range.
            If dr0("CAICLA") = 0 And dr0("CAFCLA") = 0 Then
                dr0("CAICLA") = -99999999.0
                dr0("CAFCLA") = 99999999.0
            End If

            ' Empty rows are counted; 50 in a row end the import, and any filled row resets the
            ' count.
            If NULO Then
                I1 = I1 + 1
                If I1 >= 50 Then Exit For
                Continue For
            End If

            I1 = 0

            ' A row carrying CODCLA is saved at once with flag "S", skipping the range match and
            ' the discount check below.
            If Cr.Table.Columns.IndexOf("CODCLA") <> -1 AndAlso Not Nada(Cr("CODCLA"), True) Then
                Datos.Graba("CLA", dr0, "S", "", False, "", "", "", "", "")
                Continue For
            End If

            ' Each condition starts with " AND "; Quita_and is applied before the query is run.
            W = ""


            ' Article match: ARICLA <= the sheet's lower limit and ARFCLA >= its upper limit. For
            ' example, ARICLA "A10" with no ARFCLA column gives ARICLA <= 'A10' AND ARFCLA >=
            ' 'A10', which finds a rule whose range covers A10.
            If Cr.Table.Columns.IndexOf("ARICLA") <> -1 Then
                W = W & " AND ARICLA <= '" & Replace(Cadena(dr0("ARICLA")), "'", "''") & "'"
            Else
                W = W & " AND ARICLA <= '" & Replace(Cadena(dr0("ARFCLA")), "'", "''") & "'"
            End If
            If Cr.Table.Columns.IndexOf("ARICLA") <> -1 Or Cr.Table.Columns.IndexOf("ARFCLA") <> -1 Then
                If Cr.Table.Columns.IndexOf("ARFCLA") <> -1 Then
                    W = W & " AND ARFCLA >= '" & Replace(Cadena(dr0("ARFCLA")), "'", "''") & "'"
                Else
                    If Cr.Table.Columns.IndexOf("ARICLA") <> -1 Then
                        W = W & " AND ARFCLA >= '" & Replace(Cadena(Cr("ARICLA")), "'", "''") & "'"
                    Else
                        W = W & " AND ARFCLA >= '" & Replace(Cadena(dr0("ARFCLA")), "'", "''") & "'"
                    End If
                End If
            End If

            ' Both branches add the same lower client condition.
            If Cr.Table.Columns.IndexOf("CLICLA") <> -1 Then
                W = W & " AND CLICLA <= '" & dr0("CLICLA") & "'"
            Else
                W = W & " AND CLICLA <= '" & dr0("CLICLA") & "'"
            End If
            If Cr.Table.Columns.IndexOf("CLICLA") <> -1 Or Cr.Table.Columns.IndexOf("CLFCLA") <> -1 Then
                If Cr.Table.Columns.IndexOf("CLFCLA") <> -1 Then
                    W = W & " AND CLFCLA >= '" & dr0("CLFCLA") & "'"
                Else
                    Pasa = False
                    If Cr.Table.Columns.IndexOf("CLICLA") <> -1 AndAlso Not Nada(Cr("CLICLA"), True) Then
                        Pasa = True
                        W = W & " AND CLFCLA >= '" & dr0("CLICLA") & "'"
                    End If
                    If Not Pasa Then
                        W = W & " AND CLFCLA >= '" & dr0("CLFCLA") & "'"
                    End If
                End If
            End If

            Pasa = False
            ' A valid sheet start date requires an exact FEICLA match; otherwise the row's own
            ' value is used as an upper bound. Dates are inserted in their default text form.
            If Cr.Table.Columns.IndexOf("FEICLA") <> -1 AndAlso IsDate(Cr("FEICLA")) Then
                Pasa = True
                W = W & " AND FEICLA = '" & dr0("FEICLA") & "'"
            End If
            If Not Pasa Then
                W = W & " AND FEICLA <= '" & dr0("FEICLA") & "'"
            End If

            Pasa = False
            ' FEFCLA must match exactly when the sheet gives a valid end date. Without an FEFCLA
            ' column, a given start date becomes the lower bound for FEFCLA.
            If Cr.Table.Columns.IndexOf("FEFCLA") <> -1 Then
                If IsDate(Cr("FEFCLA")) Then
                    Pasa = True
                    W = W & " AND FEFCLA = '" & dr0("FEFCLA") & "'"
                End If
            Else
                If Cr.Table.Columns.IndexOf("FEICLA") <> -1 AndAlso Not Nada(Cr("FEICLA"), True) Then
                    Pasa = True
                    W = W & " AND FEFCLA >= '" & dr0("FEICLA") & "'"
                End If
            End If
            If Not Pasa Then
                W = W & " AND FEFCLA >= '" & dr0("FEFCLA") & "'"
            End If

            Pasa = True
            ' A row is neither matched nor saved when both article limits are empty or both client
            ' limits are empty.
            If (Nada(dr0("ARICLA"), False) And Nada(dr0("ARFCLA"), False) Or Nada(dr0("CLICLA"), True) And Nada(dr0("CLFCLA"), True)) Then
                Pasa = False
            End If
            If Pasa Then

                Call QuitarNulos(dr0, True, False, "")

                W = Quita_and(W)
                ' The first matching row supplies CODCLA; with no match, the new code is the
                ' current maximum plus 1. OBSCLA records the user, the date and the file name.
                Ds1 = Datos.Sel("SELECT CODCLA FROM CLA WHERE " & W, "", "", False, False, "", "", False)
                If Ds1.Tables(0).Rows.Count > 0 Then
                    If Actualizar = "N" Then Continue For
                    dr0("CODCLA") = Ds1.Tables(0).Rows(0)("CODCLA")
                    dr0("OBSCLA") = Glo_Usu & " - " & Glo_Hoy & " " & Fichero
                Else
                    dr0("CODCLA") = 1 + Datos.Max_Campo("CLA", "CODCLA", "", "")
                    dr0("OBSCLA") = Glo_Usu & " - " & Glo_Hoy & " " & Fichero
                End If
                ' Rows whose net price and three discounts are all zero are not saved. A net of
                ' 0.01 passes this check and is then stored as 0, so a zero-net rule can still be
                ' saved.
                If Not (dr0("NETCLA") = 0 And dr0("DT1CLA") = 0 And dr0("DT2CLA") = 0 And dr0("DT3CLA") = 0) Then
                    If dr0("NETCLA") = 0.01 Then dr0("NETCLA") = 0

                    dr0("CPICLA") = Cadena(dr0("CPICLA"))
                    dr0("CPFCLA") = Cadena(dr0("CPFCLA"))

                    ' Empty postal-code limits, or a 0..0 pair, become the full range
                    ' "0".."zzzzzzzz".
                    If Nada(dr0("CPICLA"), False) Then dr0("CPICLA") = "0"
                    If Nada(dr0("CPFCLA"), False) Then dr0("CPFCLA") = "zzzzzzzz"
                    If dr0("CPICLA") = dr0("CPFCLA") And dr0("CPICLA") = "0" Then
                        dr0("CPICLA") = "0"
                        dr0("CPFCLA") = "zzzzzzzz"
                    End If

                    ' A warehouse range of 0..0 gets upper limit 9999 before saving.
                    If dr0("ALICLA") = 0 And dr0("ALFCLA") = 0 Then dr0("ALFCLA") = 9999
                    Datos.Graba("CLA", dr0, "", "", False, "", "", "", "", "")
                End If

            End If
        Next

        Ds = Nothing

        MsgBox("Proceso finalizado")

        Rnormal()
    End Sub

End Class
