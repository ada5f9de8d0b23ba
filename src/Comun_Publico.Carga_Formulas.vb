' Fills the formula fields of a Crystal Reports document and of every subreport inside it, using
' company data held in globals, the output of Hora(), values from Par for formulas whose names
' start with LIB, and name|value pairs passed in by the caller. Pairs whose name contains a dot do
' not set a formula. Instead they add a record condition to Cond_Adic, which the caller reads
' after the call. The pair list is parsed once in the main pass and the same parsed list is used
' again for each subreport. An RDL variant puts the company fields and the caller's pairs into a
' single pipe-separated string for Recorre_Rdl, and a small helper returns a file's last write
' time as text.
Imports System.IO
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine
Imports System.Drawing.Printing
Imports System.Security.Cryptography
Imports System.Runtime.InteropServices
Partial Module Comun_Publico

    Public Sub Carga_Formulas_RPT(ByRef Report As ReportDocument, ByVal Formulas As String, ByRef Cond_Adic As String)
        ' *********************************************************************************
        '           Carga los datos de la empresa en el informe si existen
        ' *********************************************************************************
        Dim k As Integer
        ' Starting as a one-element array keeps UBound at 0, so when Formulas is empty the pair
        ' loop in the subreport pass runs zero times instead of failing.
        Dim uCampos(0) As String

        ' Only for company BELDERIX and report files whose name contains "CAC_", and only when the
        ' caller passed no VALORA. An empty list becomes "(VALORA|)", which gives VALORA an empty
        ' value. Otherwise "|VALORA|S" is appended, so "(A|1)" becomes "(A|1|VALORA|S)".
        If Empresa("BELDERIX") And InStr(Report.FileName, "CAC_") > 0 AndAlso InStr(Formulas, "VALORA") = 0 Then
            If Nada(Formulas, False) Then
                Formulas = "(VALORA|)"
            Else
                Formulas = "(" & Quita_Parentesis(Formulas) & "|VALORA|S)"
            End If
        End If

        ' Cond_Adic is ByRef and is cleared on every call, so conditions from an earlier report
        ' never carry over into this one.
        Cond_Adic = ""

        For k = 0 To Report.DataDefinition.FormulaFields.Count - 1
            ' Each field has its own Try, so a field that throws is skipped without stopping the
            ' loop over the remaining fields.
            Try
                Dim a = Report.DataDefinition.FormulaFields(k).Name
                Select Case Report.DataDefinition.FormulaFields(k).Name
                    Case "EMP_NOM"
                        ' The value is wrapped in double quotes to make a Crystal string literal,
                        ' and any inner double quotes become single quotes so the literal cannot
                        ' end early, e.g. ACME "SA" gives "ACME 'SA'".
                        Report.DataDefinition.FormulaFields(k).Text = """" & Replace(Glo_Empresa, """", "'") & """"
                    Case "EMP_SUB"
                        Report.DataDefinition.FormulaFields(k).Text = """" & Replace(Glo_Emp_sub, """", "'") & """"
                    Case "EMP_CIF"
                        Report.DataDefinition.FormulaFields(k).Text = """" & Replace(Glo_Emp_cif, """", "'") & """"
                    Case "EMP_DIR"
                        Report.DataDefinition.FormulaFields(k).Text = """" & Replace(Glo_Emp_dir, """", "'") & """"
                    Case "EMP_CPO"
                        Report.DataDefinition.FormulaFields(k).Text = """" & Replace(Glo_Emp_cpo, """", "'") & """"
                    Case "EMP_POB"
                        Report.DataDefinition.FormulaFields(k).Text = """" & Replace(Glo_Emp_pob, """", "'") & """"
                    Case "EMP_PRV"
                        Report.DataDefinition.FormulaFields(k).Text = """" & Replace(Glo_Emp_prv, """", "'") & """"
                    Case "EMP_TEL"
                        Report.DataDefinition.FormulaFields(k).Text = """" & Replace(Glo_Emp_tel, """", "'") & """"
                    Case "EMP_FAX"
                        Report.DataDefinition.FormulaFields(k).Text = """" & Replace(Glo_Emp_fax, """", "'") & """"
                    Case "EMP_EMA"
                        Report.DataDefinition.FormulaFields(k).Text = """" & Replace(Glo_Emp_ema, """", "'") & """"
                    Case "EMP_WEB"
                        Report.DataDefinition.FormulaFields(k).Text = """" & Replace(Glo_Emp_web, """", "'") & """"
                    Case "EMP_RE1"
                        ' The RE1 and RE2 fields are only overwritten when the global has content,
                        ' so otherwise the formula keeps the text saved in the report file.
                        If Not Nada(Glo_Emp_re1, False) Then Report.DataDefinition.FormulaFields(k).Text = """" & Replace(Glo_Emp_re1, """", "'") & """"
                    Case "EMP_RE2"
                        If Not Nada(Glo_Emp_re2, False) Then Report.DataDefinition.FormulaFields(k).Text = """" & Replace(Glo_Emp_re2, """", "'") & """"

                    Case "HORA"
                        ' Commas from Hora() become colons, so a result such as 10,30 is shown as
                        ' "10:30".
                        Report.DataDefinition.FormulaFields(k).Text = """" & Replace(Hora(), ",", ":") & """"
                    Case Else
                        If Mid(Report.DataDefinition.FormulaFields(k).Name, 1, 3) = "LIB" Then
                            ' The formula's own name is the argument to Par, and the result is
                            ' quoted without the quote replacement used for the company fields.
                            Report.DataDefinition.FormulaFields(k).Text = """" & Par(Report.DataDefinition.FormulaFields(k).Name) & """"
                        End If
                End Select

            Catch ex As Exception

            End Try
        Next

        'CARGA LAS FORMULAS DEFINIDAS EN PARÁMETROS
        If Not Nada(Formulas, False) Then
            ' Removes the enclosing parentheses. "(A|1)" becomes "A|1)" after the Mid from
            ' position 2, and then the last character is cut off whatever it is, so a list that
            ' opens with "(" must also end with ")".
            If Mid(Formulas, 1, 1) = "(" Then
                Formulas = Trim(Mid(Formulas, 2, Len(Formulas)))
                Formulas = Mid(Formulas, 1, Len(Formulas) - 1)
            End If

            uCampos = Get_Campos(Formulas)
            ' Names are read at indices 1, 3, 5… and each value sits just after its name. A name
            ' with no value makes k+1 go out of range, and the Catch silently skips that pair.
            For k = 1 To UBound(uCampos) Step 2
                Try
                    If InStr(uCampos(k), ".") > 0 Then
                        ' A dotted name is treated as a database field in braces, e.g.
                        ' "CLI.CODIGO|5" calls Construct("5", "{CLI.CODIGO}", "N", True). Its
                        ' result is appended to Cond_Adic and no formula is touched.
                        Cond_Adic &= Construct(uCampos(k + 1), "{" & uCampos(k) & "}", "N", True)
                    Else
                        ' Numeric values go through Valor_Str so that the formula holds a number.
                        ' Any other value is quoted as a string as it stands, e.g. S becomes "S".
                        If IsNumeric(uCampos(k + 1)) Then
                            ' The formula is looked up by name. If the report has no formula with
                            ' that name the lookup throws, and the pair is skipped for this
                            ' report.
                            Report.DataDefinition.FormulaFields(uCampos(k)).Text = Valor_Str(uCampos(k + 1))
                        Else
                            Report.DataDefinition.FormulaFields(uCampos(k)).Text = """" & uCampos(k + 1) & """"
                        End If
                    End If


                    ' This check runs after the assignment in the same Try, so if the assignment
                    ' threw for VALORA, the warning is never shown.
                    If uCampos(k) = "VALORA" AndAlso InStr(Report.FileName, "CFC") > 0 AndAlso (uCampos(k + 1) <> "S" And uCampos(k + 1) <> "Y") Then
                        MsgBox("AVISO IMPORTANTE: Intenta imprimir factura sin valorar." & vbCrLf &
                               "FÓRMULA VALORA=(" & uCampos(k + 1) & ")" & vbCrLf &
                               "Llame al servicio técnico y comente esta incidencia")
                    End If

                Catch ex As Exception

                End Try
            Next
        End If

        'AHORA LO HACE PARA LAS FORMULAS DE LOS SUBINFORMES

        Dim rsubreporte As New ReportDocument
        Dim Sections As Sections
        Dim Sc As ReportObjects
        Dim S As ReportObject

        ' Every object in every section is checked, because subreports can only be reached through
        ' their SubreportObject.
        Sections = Report.ReportDefinition.Sections
        For Each Section As Section In Sections
            Sc = Section.ReportObjects
            For Each S In Sc
                If S.Kind = ReportObjectKind.SubreportObject Then
                    'Accede al subreporte y actualiza las variables que vayan igual que las del principal
                    Dim subsection As SubreportObject
                    subsection = CType(S, SubreportObject)
                    ' The formula changes below are made on the document that OpenSubreport
                    ' returns for this subreport.
                    rsubreporte = subsection.OpenSubreport(subsection.SubreportName)

                    ' This repeats the main report's company, HORA and LIB handling, so any change
                    ' to that Select Case has to be made here as well.
                    For k = 0 To rsubreporte.DataDefinition.FormulaFields.Count - 1
                        Try
                            Dim b = rsubreporte.DataDefinition.FormulaFields(k).Name
                            Select Case rsubreporte.DataDefinition.FormulaFields(k).Name
                                Case "EMP_NOM"
                                    rsubreporte.DataDefinition.FormulaFields(k).Text = """" & Replace(Glo_Empresa, """", "'") & """"
                                Case "EMP_SUB"
                                    rsubreporte.DataDefinition.FormulaFields(k).Text = """" & Replace(Glo_Emp_sub, """", "'") & """"
                                Case "EMP_CIF"
                                    rsubreporte.DataDefinition.FormulaFields(k).Text = """" & Replace(Glo_Emp_cif, """", "'") & """"
                                Case "EMP_DIR"
                                    rsubreporte.DataDefinition.FormulaFields(k).Text = """" & Replace(Glo_Emp_dir, """", "'") & """"
                                Case "EMP_CPO"
                                    rsubreporte.DataDefinition.FormulaFields(k).Text = """" & Replace(Glo_Emp_cpo, """", "'") & """"
                                Case "EMP_POB"
                                    rsubreporte.DataDefinition.FormulaFields(k).Text = """" & Replace(Glo_Emp_pob, """", "'") & """"
                                Case "EMP_PRV"
                                    rsubreporte.DataDefinition.FormulaFields(k).Text = """" & Replace(Glo_Emp_prv, """", "'") & """"
                                Case "EMP_TEL"
                                    rsubreporte.DataDefinition.FormulaFields(k).Text = """" & Replace(Glo_Emp_tel, """", "'") & """"
                                Case "EMP_FAX"
                                    rsubreporte.DataDefinition.FormulaFields(k).Text = """" & Replace(Glo_Emp_fax, """", "'") & """"
                                Case "EMP_EMA"
                                    rsubreporte.DataDefinition.FormulaFields(k).Text = """" & Replace(Glo_Emp_ema, """", "'") & """"
                                Case "EMP_WEB"
                                    rsubreporte.DataDefinition.FormulaFields(k).Text = """" & Replace(Glo_Emp_web, """", "'") & """"
                                Case "EMP_RE1"
                                    If Not Nada(Glo_Emp_re1, False) Then rsubreporte.DataDefinition.FormulaFields(k).Text = """" & Replace(Glo_Emp_re1, """", "'") & """"
                                Case "EMP_RE2"
                                    If Not Nada(Glo_Emp_re2, False) Then rsubreporte.DataDefinition.FormulaFields(k).Text = """" & Replace(Glo_Emp_re2, """", "'") & """"

                                Case "HORA"
                                    rsubreporte.DataDefinition.FormulaFields(k).Text = """" & Replace(Hora(), ",", ":") & """"
                                Case Else
                                    If Mid(rsubreporte.DataDefinition.FormulaFields(k).Name, 1, 3) = "LIB" Then
                                        rsubreporte.DataDefinition.FormulaFields(k).Text = """" & Par(rsubreporte.DataDefinition.FormulaFields(k).Name) & """"
                                    End If
                            End Select

                        Catch ex As Exception

                        End Try
                    Next
                    'CARGA LAS FORMULAS DEFINIDAS EN PARÁMETROS
                    For k = 1 To UBound(uCampos) Step 2
                        Try
                            ' The pairs parsed in the main pass are used again here. Because
                            ' Cond_Adic is not reset, each dotted pair adds its condition once
                            ' more for every subreport, e.g. three times in a report with two
                            ' subreports.
                            If InStr(uCampos(k), ".") > 0 Then
                                Cond_Adic &= Construct(uCampos(k + 1), "{" & uCampos(k) & "}", "N", True)
                            Else
                                If IsNumeric(uCampos(k + 1)) Then
                                    rsubreporte.DataDefinition.FormulaFields(uCampos(k)).Text = Valor_Str(uCampos(k + 1))
                                Else
                                    rsubreporte.DataDefinition.FormulaFields(uCampos(k)).Text = """" & uCampos(k + 1) & """"
                                End If

                            End If
                        Catch ex As Exception

                        End Try
                    Next


                End If
            Next

        Next

    End Sub
    ''' <summary>
    ''' Builds an alternating name|value string from the company globals. Unlike the RPT version,
    ''' there is no HORA, EMP_RE1/EMP_RE2 or LIB handling, and values are neither quoted nor
    ''' changed.
    ''' </summary>
    Public Sub Carga_Formulas_RDL(iRdl As Integer, Formulas As String)
        ' *********************************************************************************
        '           Carga los datos de la empresa en el informe si existen
        ' *********************************************************************************
        Dim sFormulas As String = "EMP_NOM|" & Glo_Empresa & "|EMP_SUB|" & Glo_Emp_sub & "|EMP_CIF|" & Glo_Emp_cif & "|EMP_DIR|" & Glo_Emp_dir &
               "|EMP_CPO|" & Glo_Emp_cpo & "|EMP_POB|" & Glo_Emp_pob & "|EMP_PRV|" & Glo_Emp_prv &
               "|EMP_TEL|" & Glo_Emp_tel & "|EMP_FAX|" & Glo_Emp_fax & "|EMP_EMA|" & Glo_Emp_ema & "|EMP_WEB|" & Glo_Emp_web

        ' The caller's pairs are added after the company pairs with their parentheses removed, so
        ' "(TITULO|X)" puts "|TITULO|X" after the EMP_WEB value.
        If Not Nada(Formulas, False) Then sFormulas = sFormulas & "|" & Quita_Parentesis(Formulas)
        Recorre_Rdl(False, "", True, sFormulas, iRdl)


    End Sub
    ''' <summary>
    ''' Returns the last write time converted with CStr, which uses the current culture's date
    ''' format, or an empty string when Existe_fic reports that the file does not exist.
    ''' </summary>
    Public Function Ultima_Modif(Fichero As String) As String
        ' *********************************************************************************
        '         Saca la fecha de última modificación del fichero que se le pasa
        ' *********************************************************************************
        Dim fich = New FileInfo(Fichero)
        ' The FileInfo is created before the existence check, but LastWriteTime is only read when
        ' the file exists.
        If Existe_fic(Fichero, False) Then Return CStr(fich.LastWriteTime) Else Return ""

    End Function


End Module
