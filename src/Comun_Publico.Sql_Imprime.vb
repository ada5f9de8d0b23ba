Partial Module Comun_Publico

    ' cdc,cod,rei,sub Con sql
    Public Sub Imprime_Docs_Uno_A_Uno(ByVal Listado As String, ByVal Copias As String, ByVal Cond As String, ByVal Cdc As String, ByVal Impresora As String, ByVal MiOrden As String)
        Dim Sql As String
        Dim Cnd As String
        Dim Campos As String
        Dim Campos_MRE As String
        Dim Formato As String
        Dim Clientecop As String = ""
        Dim Se_Imprime As Boolean
        Dim Eor As String

        ' Set_Eor gives "E" for customer tables and "R" for supplier ones, and that side decides
        ' which query is built below. Campos starts as the caller's copies value and is later
        ' selected as a column.
        Campos = Copias : Eor = Set_Eor(Cdc)

        ' An empty copies value becomes the literal 1, which the query then selects as a constant
        ' column.
        If Nada(Campos, True) Then Campos = "1"
        ' Customer delivery notes and invoices instead take the copy count from a client column,
        ' CO2CLI or CO1CLI, unless Comm_Par5 names one of the two listed modes. That column is
        ' read back for each row further down.
        If Cdc = "CAC" And Comm_Par5 <> "U-CINTA" And Comm_Par5 <> "U-ETI-CPC" Then Campos = "CO2CLI"
        If Cdc = "CFC" Then Campos = "CO1CLI"

        ' Default ordering is by the header number, so "CAC" gives " ORDER BY NUMCAC".
        If MiOrden = "" Then MiOrden = " ORDER BY NUM" & Cdc

        Dim IMPFACCLI As String
        IMPFACCLI = ""

        ' Turns a Crystal-style filter into SQL: "{CAC.NUMCAC} = 5" becomes "CAC.NUMCAC = 5", and
        ' the wildcard "*" becomes "%".
        Cond = Replace(Cond, "{", "") : Cond = Replace(Cond, "}", "") : Cond = Replace(Cond, "*", "%")

        ' Only the customer side joins CLI, which supplies the per-client layout F<table>CLI as
        ' FORMATO and, for invoices, the IMPFACCLI flag.
        If Eor = "E" Then
            If Cdc = "CFC" Then IMPFACCLI = ",IMPFACCLI"
            ' A filter that mentions DAC needs the detail table joined. DISTINCT keeps one row per
            ' header even when the header has several detail lines.
            If InStr(Cond, "DAC") > 0 Then
                ' The template is written for "CDC", and Replace renames every occurrence before
                ' Cond and MiOrden are appended, so those two are never renamed. For "CAC" this
                ' also turns the join column CDCDAC into CACDAC, and the next line turns it back.
                Sql = Replace("SELECT DISTINCT DOCCDC,TIPCDC,NUMCDC,SERCDC,F" & Cdc & "CLI AS FORMATO," & Campos & IMPFACCLI & " FROM CDC INNER JOIN DAC ON DOCCDC = DOCDAC AND TIPCDC = TIPDAC AND NUMCDC = CDCDAC INNER JOIN CLI ON CLICDC = CODCLI WHERE ", "CDC", Cdc) & Cond & " " & MiOrden
                Sql = Replace(Sql, "CACDAC", "CDCDAC")
            Else
                Sql = Replace("SELECT DOCCDC,TIPCDC,NUMCDC,SERCDC,F" & Cdc & "CLI AS FORMATO," & Campos & IMPFACCLI & " FROM CDC INNER JOIN CLI ON CLICDC = CODCLI WHERE ", "CDC", Cdc) & Cond & " " & MiOrden
            End If
        Else
            ' Supplier and other tables take the layout from Listado itself, upper-cased and
            ' without ".RPT", so "cap_010.rpt" gives FORMATO "CAP_010".
            Sql = Replace("SELECT DOCCDC,TIPCDC,NUMCDC,SERCDC,'" & Replace(UCase(Listado), ".RPT", "") & "' AS FORMATO," & Campos & " FROM CDC WHERE ", "CDC", Cdc) & Cond & " " & MiOrden
        End If

        Dim MiConsulta As String
        MiConsulta = Sql
        Dim DsTmp As DataSet
        Dim DrTmp As DataRow
        Dim Serie_Cac_Rectificativos As Boolean
        Serie_Cac_Rectificativos = False
        Dim Accion_Cursores As Object
        Accion_Cursores = ""
        DsTmp = Sel(MiConsulta, "", "", False, Serie_Cac_Rectificativos, Accion_Cursores, "", False)
        For Each DrTmp In DsTmp.Tables(0).Rows
            Se_Imprime = True
            ' Client invoices whose client has IMPFACCLI set to "N" are skipped.
            If Eor = "E" And Cdc = "CFC" Then
                If Cadena(DrTmp("IMPFACCLI")) = "N" Then
                    Se_Imprime = False
                End If
            End If

            If Se_Imprime Then
                ' ".RPT" is appended to the stored layout. A client with no layout therefore
                ' yields just ".RPT", which is then replaced by Listado. A FORMATO such as "X.RDL"
                ' becomes "X.RDL.RPT", which still contains ".RDL" and so takes the RDL branch
                ' below.
                Formato = Cadena(DrTmp("FORMATO") & ".RPT")

                ' Under one Empresa setting, the three listed users always print with the passed
                ' Listado instead of the client's layout.
                If Empresa("BELDERIX") And (Glo_Usu = "SALIZQ" Or Glo_Usu = "SALDER" Or Glo_Usu = "SALTRE") Then Formato = Listado

                If Formato = ".RPT" Then Formato = Listado

                ' When LISCFCR is set and the layout is the LISCFC one, a row with series "R"
                ' switches to LISCFCR. The next block does the same for CAC with LISCAC and
                ' LISCACR.
                If Cdc = "CFC" Then
                    If Par("LISCFCR") <> "" Then
                        If Formato = Par("LISCFC") Then
                            If DrTmp("SERCFC") = "R" Then Formato = Par("LISCFCR")
                        End If
                    End If
                End If

                If Cdc = "CAC" Then
                    If Par("LISCACR") <> "" Then
                        If Formato = Par("LISCAC") Then
                            If DrTmp("SERCAC") = "R" Then Formato = Par("LISCACR")
                        End If
                    End If
                End If

                ' When Campos is a client column, that column's value for this row becomes the
                ' copy count. Otherwise Clientecop keeps its earlier value, which starts as "".
                If InStr(Campos, "CLI") > 0 Then
                    Clientecop = Cadena(DrTmp(Campos))
                End If

                ' Both filters pick this one header by document, type and number. Campos_MRE uses
                ' braced Crystal names such as {CAC.DOCCAC} for Imprime, and Cnd uses plain
                ' CAC.DOCCAC names for the RDL path.
                Campos_MRE = Quita_and(Construct(DrTmp("DOC" & Cdc), "{" & Cdc & ".DOC" & Cdc & "}", "A", True) & Construct(DrTmp("TIP" & Cdc), "{" & Cdc & ".TIP" & Cdc & "}", "A", True) & Construct(DrTmp("NUM" & Cdc), "{" & Cdc & ".NUM" & Cdc & "}", "N", True))
                Cnd = Quita_and(Construct(DrTmp("DOC" & Cdc), Cdc & ".DOC" & Cdc, "A", False) & Construct(DrTmp("TIP" & Cdc), Cdc & ".TIP" & Cdc, "A", False) & Construct(DrTmp("NUM" & Cdc), Cdc & ".NUM" & Cdc, "N", False))

                ' A copy count of -1 suppresses printing of this document.
                If Not IsNumeric(Clientecop) Then Clientecop = Valor(Clientecop)
                If Clientecop <> -1 Then
                    ' RDL layouts are passed an empty printer, so Sql_Imprime_RDL falls back to
                    ' the printer stored for that listing in CFGLIS.
                    If InStr(Formato, ".RDL") <> 0 Then
                        Sql_Imprime_RDL(Formato, Cnd, "", "", "", Cnd, Clientecop, "", -1)
                    Else
                        ' The two Imprime calls differ only in the eighth argument, which is True
                        ' when the layout name contains "*".
                        If InStr(Formato, "*") > 0 Then
                            Imprime(Formato, Campos_MRE, Cnd, Impresora, "", "", Clientecop, True, "", "", "", True, -1)
                        Else
                            Imprime(Formato, Campos_MRE, Cnd, Impresora, "", "", Clientecop, False, "", "", "", True, -1)
                        End If
                    End If
                End If

            End If
        Next


    End Sub

    Public Sub Sql_Imprime(ByVal Listado As String, ByVal Condiciones_Crystal As String, ByVal Condiciones_Sql As String, ByVal Impresora As String, ByVal Formulas As String, ByVal Condicion_Fija As String, ByVal Ordenacion As String, ByVal Pap As Short, ByVal Ori As Double, ByVal Miz As Double, ByVal Mde As Double, ByVal Msu As Double, ByVal Min As Double, ByVal CopiasManual As String, Optional ByVal PagIni As String = "", Optional ByVal PagFin As String = "", Optional ByVal View_Change As String = "", Optional IdPantalla As Short = -1)
        Dim Previa As String = ""

        If InStr(Listado, ".RDL") > 0 Then
            ' An RDL whose file name starts with one of the eight header table codes is printed
            ' document by document between the Previa and Post hooks. A failed Previa stops the
            ' print.
            If InStr("CRC,CPC,CAC,CFC,CRP,CPP,CAP,CFP", Mid(Nombre_Fichero(Listado), 1, 3)) > 0 Then
                If Not Previa_Documentos_Impresion(Previa, Condiciones_Sql, Listado) Then
                    MsgBox("No pudo imprimir")
                    Exit Sub

                Else
                    ' The first three letters give the table, so "CFC_010.RDL" prints each CFC
                    ' header matching Condiciones_Sql. Each gets one copy unless the client column
                    ' overrides it.
                    Imprime_Docs_Uno_A_Uno(Listado, "1", Condiciones_Sql, Mid(Nombre_Fichero(Listado), 1, 3), Impresora, "")
                    Post_Documentos_Impresion(Previa, Condiciones_Sql, Listado)

                End If
            Else
                ' Other RDL listings print in a single run.
                Sql_Imprime_RDL(Listado, Condiciones_Sql, Impresora, Formulas, Ordenacion, CopiasManual, False, View_Change, IdPantalla)
            End If

        Else
            ' Every non-RDL listing takes the Crystal path.
            Sql_Imprime_RPT(Listado, Condiciones_Crystal, Condiciones_Sql, Impresora, Formulas, Condicion_Fija, Ordenacion, Pap, Ori, Miz, Mde, Msu, Min, CopiasManual, PagIni, PagFin, View_Change)
            ' Under one Empresa setting, a listing whose name contains CPC_010 is printed a second
            ' time with CPC_321 in its place, using the same arguments.
            If Empresa("BELVIMEX") Then If InStr(Listado, "CPC_010") > 0 Then Sql_Imprime_RPT(Replace(Listado, "CPC_010", "CPC_321"), Condiciones_Crystal, Condiciones_Sql, Impresora, Formulas, Condicion_Fija, Ordenacion, Pap, Ori, Miz, Mde, Msu, Min, CopiasManual, PagIni, PagFin, View_Change)

        End If

    End Sub
    Public Sub Sql_Imprime_RDL(ByVal Listado As String, ByVal Condiciones_Sql As String, ByVal Impresora As String, ByVal Formulas As String, ByVal Ordenacion As String, ByVal CopiasManual As String, ByVal Modal As Boolean, ByVal View_Change As String, ByVal IdPantalla As Short)
        Dim Cop As String
        Dim Nombre_Listado As String

        Cop = "" : Nombre_Listado = Nombre_Fichero(Listado)

        Añade_Cfglis(Nombre_Listado) ' Entra en la tabla CFGLIS a crear un registro.

        Dim DrTmp() As DataRow
        Dim Fsuperado As Boolean

        ' Looks up the listing's CFGLIS row by file name. Quotes are doubled so that a name such
        ' as O'X stays a valid filter literal.
        DrTmp = Ds_Lis.Tables(0).Select("NOMCFGLIS = '" & Replace(Nombre_Listado, "'", "''") & "'")

        ' An empty printer argument is replaced by the stored IMPCFGLIS when a row exists.
        If Nada(Impresora, False) Then If Not UBound(DrTmp) = -1 Then Impresora = Cadena(DrTmp(0)("IMPCFGLIS"))
        ' "1>0" is always true, so an empty condition selects every row.
        If Condiciones_Sql = "" Then Condiciones_Sql = "1>0"

        ' Names holding "*" or "," go to Imprimir with at least one copy, and they return before
        ' the visibility check and the file search below.
        If InStr(Listado, "*") > 0 Or InStr(Listado, ",") > 0 Then
            If Valor(CopiasManual) = 0 Then CopiasManual = "1"
            Call Imprimir(Listado, "", Condiciones_Sql, Impresora, Formulas, CopiasManual, Modal)
            Exit Sub
        End If

        ' A stored VISCFGLIS of "N" blocks the listing. Of the values read from the row, only
        ' COPCFGLIS is used afterwards, as the copy count when the caller's count is zero.
        If Not UBound(DrTmp) = -1 Then
            If Cadena(DrTmp(0)("VISCFGLIS")) = "N" Then
                MsgBox("Tiene desactivada la visualización de este listado.")
                Exit Sub
            End If
            Dim Pap, Ori, Miz, Mde, Msu, Min As Integer
            Dim Pie, Cop_Pie As String

            Pap = Valor(DrTmp(0)("PAPCFGLIS"))
            Ori = Valor(DrTmp(0)("ORICFGLIS"))
            Miz = Valor(DrTmp(0)("MIZCFGLIS"))
            Mde = Valor(DrTmp(0)("MDECFGLIS"))
            Msu = Valor(DrTmp(0)("MSUCFGLIS"))
            Min = Valor(DrTmp(0)("MINCFGLIS"))
            Pie = Cadena(DrTmp(0)("CONCFGLIS"))
            Cop_Pie = Cadena(DrTmp(0)("COPCFGLIS"))


            If Valor(CopiasManual) = 0 Then CopiasManual = Cop_Pie

        End If

        Controla("Imprime " & Listado & ". " & Condiciones_Sql)
        Depura("LISTADO DIRECTO: " & Listado & " Condiciones : " & Condiciones_Sql, False)

        Dim Carpeta_Y_El_Listado As String

        Carpeta_Y_El_Listado = Listado
        ' Names without a backslash are taken as relative to Glo_Path.
        If InStr(Listado, "\") = 0 Then Carpeta_Y_El_Listado = Glo_Path & Listado


        Fsuperado = True


        ' Search order: the name as built, then Glo_Path plus Listado, then a fixed folder under
        ' AppDrive on SQL Server or WsofysPath otherwise. The warning appears only when the last
        ' candidate is missing.
        If Not Existe_fic(Carpeta_Y_El_Listado, False) Then
            Carpeta_Y_El_Listado = Glo_Path & Listado
            If Not Existe_fic(Carpeta_Y_El_Listado, False) Then
                If SqlServer Then
                    Carpeta_Y_El_Listado = AppDrive & "\BRALETRO-10\" & Listado
                    If Not Existe_fic(Carpeta_Y_El_Listado, False) Then Fsuperado = False
                Else
                    Carpeta_Y_El_Listado = WsofysPath & "\" & Listado
                    If Not Existe_fic(Carpeta_Y_El_Listado, False) Then Fsuperado = False
                End If
            End If
        End If

        If Fsuperado Then
            ' A fresh Impresion_Rdlc prints from the found file and is disposed right after.
            Dim ImpresionRDLC As New Modulo_Impresion_Rdlc.Impresion_Rdlc
            ImpresionRDLC.Imprime(Carpeta_Y_El_Listado, Condiciones_Sql, Formulas, Impresora, View_Change, IdPantalla)

            ImpresionRDLC.Dispose()

        Else

            MsgBox("** AVISO IMPORTANTE ** No se ha encontrado el archivo " & Listado)

        End If

    End Sub

    Public Sub Sql_Imprime_RPT(ByVal Listado As String, ByVal Condiciones_Crystal As String, ByVal Condiciones_Sql As String, ByVal Impresora As String, ByVal Formulas As String, ByVal Condicion_Fija As String, ByVal Ordenacion As String, ByVal Pap As Short, ByVal Ori As Double, ByVal Miz As Double, ByVal Mde As Double, ByVal Msu As Double, ByVal Min As Double, ByVal CopiasManual As String, Optional PagIni As String = "", Optional PagFin As String = "", Optional ByVal View_Change As String = "")
        Dim T1 As Integer, Reloj As New Stopwatch
        Dim MyReport As CrystalDecisions.CrystalReports.Engine.ReportDocument
        MyReport = New CrystalDecisions.CrystalReports.Engine.ReportDocument

        Dim CampoSort As CrystalDecisions.CrystalReports.Engine.FieldDefinition
        Dim Formula_Sel As String

        Dim PagIni_Int, PagFin_int, T2 As Integer
        Dim I, J, R As Short
        Dim Actuales_Copias, Previa, Copias_integer As String
' A retry after a print error jumps back here, resetting these values and loading the report again
' into the same ReportDocument.
InicioListado: Previa = "" : Actuales_Copias = CopiasManual : Formula_Sel = ""

        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor

        ' OpenReportByTempCopy makes Crystal work on a temporary copy rather than on the file
        ' itself.
        MyReport.Load(Listado, CrystalDecisions.Shared.OpenReportMethod.OpenReportByTempCopy)


        ' Formula_Sel starts empty and is appended to the record selection formula further down,
        ' so anything Carga_Formulas_RPT leaves in it also filters records.
        Carga_Formulas_RPT(MyReport, Formulas, Formula_Sel)

        ' The first table that holds a field named Ordenacion supplies it, and that field replaces
        ' only the first existing sort field. A report with no sort fields, or with no such field,
        ' only shows a warning.
        If Not Nada(Ordenacion, False) Then

            CampoSort = Nothing

            For I = 0 To MyReport.Database.Tables.Count - 1
                CampoSort = MyReport.Database.Tables(I).Fields(Ordenacion)
                If Not IsNothing(CampoSort) Then Exit For
            Next

            If Not IsNothing(CampoSort) Then
                If MyReport.DataDefinition.SortFields.Count = 0 Then
                    MsgBox("AVISO: No existe una ordenación por defecto. Los registros no se ordenarán")
                Else
                    MyReport.DataDefinition.SortFields(0).Field = CampoSort
                End If
            Else
                MsgBox("AVISO: Campo " & Ordenacion & " no encontrado en listado " & MyReport.Name)
            End If


        End If
        '**************************************************************
        '   Asigna valores a las variables del LISTADO CRYSTAL 
        '**************************************************************
        If Listado_Es_Xml(Listado) Then
            If Ds_Comun Is Nothing Then
                MsgBox("No hay datos para mostrar. Vuelva a obtener el listado.")
                Exit Sub
            End If
            MyReport.SetDataSource(Ds_Comun)

            Dim Mysubreport As New CrystalDecisions.CrystalReports.Engine.ReportDocument
            Dim MySections As CrystalDecisions.CrystalReports.Engine.Sections = MyReport.ReportDefinition.Sections
            Dim MyReportObjects As CrystalDecisions.CrystalReports.Engine.ReportObjects
            Dim MyReportObject As CrystalDecisions.CrystalReports.Engine.ReportObject
            Dim MySubreportObject As CrystalDecisions.CrystalReports.Engine.SubreportObject
            For Each MySection As CrystalDecisions.CrystalReports.Engine.Section In MySections
                MyReportObjects = MySection.ReportObjects
                For Each MyReportObject In MyReportObjects
                    If MyReportObject.Kind = CrystalDecisions.[Shared].ReportObjectKind.SubreportObject Then
                        MySubreportObject = CType(MyReportObject, CrystalDecisions.CrystalReports.Engine.SubreportObject)
                        Mysubreport = MySubreportObject.OpenSubreport(MySubreportObject.SubreportName)
                        Mysubreport.SetDataSource(Ds_Comun)
                    End If
                Next
            Next

            Conecta_Servidor(MyReport, View_Change)
        Else
            Conecta_Servidor(MyReport, View_Change)
        End If
        '*********************************************************
        If Glo_PideImpresora Then Impresora = InputBox("NOMBRE IMPRESORA", "NOMBRE IMPRESORA", Impresora)
        ' FORMULA RECSEL
        MyReport.RecordSelectionFormula = Condiciones_Crystal & Formula_Sel

        If Not Nada(Impresora, False) Then MyReport.PrintOptions.PrinterName = Busca_Impresora(Impresora)

        If Glo_PideImpresora Then Pap = Valor(InputBox("TIPO DE PAPEL 0,1,2,3,....", "TIPO DE PAPEL 0,1,2,3,....", Pap))

        ' Pap 0 keeps the report's paper, -1 selects the printer default, and any other value is
        ' cast to PaperSize.
        If Not Pap = 0 Then If Pap = -1 Then MyReport.PrintOptions.PaperSize = CrystalDecisions.Shared.PaperSize.DefaultPaperSize Else MyReport.PrintOptions.PaperSize = Pap
        If Glo_PideImpresora Then MsgBox("Papel elegido:" & MyReport.PrintOptions.PaperSize.ToString)
        If Ori <> 0 Then MyReport.PrintOptions.PaperOrientation = Ori

        ' All four margins are set together once any of them is nonzero, so Miz 500 with the rest
        ' at 0 also sets right, top and bottom to 0.
        If Miz <> 0 Or Mde <> 0 Or Msu <> 0 Or Min <> 0 Then

            Dim MarginSetting As CrystalDecisions.Shared.PageMargins

            MarginSetting.leftMargin = Miz
            MarginSetting.rightMargin = Mde
            MarginSetting.topMargin = Msu
            MarginSetting.bottomMargin = Min
            MyReport.PrintOptions.ApplyPageMargins(MarginSetting)     'set the new margins to take effect'

        End If

        Depura("LISTADO:" & MyReport.FilePath & " Impresora :" & MyReport.PrintOptions.PrinterName & ": Papel:" & MyReport.PrintOptions.PaperSize.ToString, False)

        ' An empty or zero copy count becomes 1. A negative count, or a listing that
        ' Listado_Autorizado rejects, ends the print without a message.
        If Not Nada(CopiasManual, True) Then Actuales_Copias = CopiasManual Else Actuales_Copias = "1"
        If Valor(Actuales_Copias) = 0 Then Actuales_Copias = 1

        If Actuales_Copias < 0 Or Not Listado_Autorizado(MyReport.FilePath) Then Exit Sub

        PagIni_Int = 0 : PagFin_int = 0

        ' Both pages stay 0 unless a page bound is given, and PrintToPrinter treats 0 and 0 as all
        ' pages.
        If Not PagIni = "" Or Not PagFin = "" Then
            PagIni_Int = Valor(PagIni)
            PagFin_int = Valor(PagFin)
        End If

        ' An inverted page range only warns, and printing continues with those bounds.
        If PagIni_Int > PagFin_int Then
            MsgBox("AVISO: La página inicial (" & PagIni_Int & ") no puede ser menor que la página final (" & PagFin_int & ")")
        End If

        ' Printing runs only after Previa_Documentos_Impresion succeeds. Its failure message is
        ' suppressed while Ejecutando_Tarea is set.
        If Not Previa_Documentos_Impresion(Previa, Condiciones_Crystal, MyReport.FilePath) Then
            If Not Ejecutando_Tarea Then MsgBox("No pudo imprimir")
            Exit Sub
        End If

        ' Errors in the print loop do not stop it. Err.Number is checked once, after the loop.
        On Error Resume Next

        J = 1 : R = 1

        ' CAC_TIC layouts print several copies as separate one-copy jobs, so 3 copies become three
        ' PrintToPrinter calls of 1.
        If InStr(UCase(MyReport.FileName), "CAC_TIC") > 0 And Actuales_Copias > 1 Then
            J = 1 : R = Actuales_Copias : Actuales_Copias = 1
        End If

        For J = 1 To R
            If CTSTiempos Then
                Reloj.Restart()
            End If
            MyReport.PrintToPrinter(Actuales_Copias, False, PagIni_Int, PagFin_int)
            If CTSTiempos Then
                T2 = CInt(Reloj.ElapsedMilliseconds)
                ' With T1 at its default of zero, each print's elapsed milliseconds are compared
                ' with CTSTiempos. For example, 3500 against 3000 logs the listing, printer and
                ' paper.
                If (T2 - T1) > CTSTiempos Then
                    Controla_Braletro("LISTADO:" & MyReport.FilePath & " Impresora :" & MyReport.PrintOptions.PrinterName & ": Papel:" & MyReport.PrintOptions.PaperSize.ToString, "TIEMPOS")
                End If
            End If
        Next

        ' After an error the in-memory listings are emptied and the user may retry from
        ' InicioListado. Declining the retry skips Post_Documentos_Impresion.
        If Err.Number Then
            MsgBox("***AVISO*** No pudo imprimir el listado " & MyReport.FilePath & _
                " en la impresora " & MyReport.PrintOptions.PrinterName & vbCr & vbCr & _
                "   Revise la conexión de su impresora, compruebe la conexión de red, verifique que está activa en Windows. " & vbCr & _
                "   Imprima una página de prueba y asegúrese que el formato del listado es compatible con el tipo de impresora seleccionado." & vbCr & _
                "   Puede ocurrir también que la fórmula de selección de registros sea incorrecta (no tenga el FIC. para filtrar los campos). " & vbCr & vbCr & _
                Err.Description)
            Vacia_Listados_Ram()

            If MsgBoxResult.Yes = MsgBox("¿Desea reintentar impresión?", MsgBoxStyle.YesNo) Then
                GoTo InicioListado
            Else
                GoTo FinListado
            End If

        End If

        ' Post_Documentos_Impresion runs only when the loop raised no error.
        Post_Documentos_Impresion(Previa, Condiciones_Crystal, MyReport.FilePath)

FinListado:

        On Error GoTo 0

        ' The recorded count is the caller's when it matches what each call printed, and 1
        ' otherwise. For example, CAC_TIC with "3" printed one copy per call, so 1 is recorded.
        If Not Nada(CopiasManual, True) Then
            If Valor(CopiasManual) = Actuales_Copias Then
                Copias_integer = Actuales_Copias
            Else
                Copias_integer = 1
            End If
        Else
            Copias_integer = Actuales_Copias
        End If

        ' Rpts_Ram_Añade receives the report with Condicion_Fija and that count, even after a
        ' declined retry.
        Rpts_Ram_Añade(MyReport, Condicion_Fija, Copias_integer)
        System.Windows.Forms.Cursor.Current = Cursors.Arrow


    End Sub


End Module
