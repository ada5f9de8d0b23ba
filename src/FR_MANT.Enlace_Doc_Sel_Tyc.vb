' Builds and prints the documents handled when linking sales or purchase documents, and generates
' an expense invoice from a supplier document. The selection routine builds a SQL filter and a
' matching report formula from the same ranges, then returns the loaded header rows with a SEL
' flag column. The print routine either prints one document at a time using SQL column names, or
' passes a report selection formula built from {table.field} names. The invoice routine writes a
' header, an AFC record and one DFC line per lot, in that order, then recalculates totals. Shared
' state includes the Accesos_Varios flag string, Par parameters and the Ejecutando_Tarea flag.
Imports Microsoft.VisualBasic.ControlChars
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Drawing.Printing
Imports System.Runtime.InteropServices
Imports System.Data.SqlClient

Partial Public Class FR_MANT
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Creates a customer invoice for the nonzero expenses of supplier document Doc/Tip/Num, using
    ''' Proveedor's name and address in the AFC record; the invoice is keyed by the reference
    ''' "FGAS-" &amp; Num.
    ''' </summary>
    Private Sub Genera_Factura_Gastos_FrutasVerduras(ByVal Doc As String, ByVal Tip As String, ByVal Num As String, ByVal Proveedor As String)
        Dim DsFGas As DataSet, DsCli As DataSet
        Dim DsAra As DataSet
        Dim DsPro As DataSet
        Dim Sql As String

        Dim ERROR_ As Boolean

        Dim Rw_Elj As DataRow
        Dim Rw_Cab As DataRow = Nothing
        Dim Rw_Lin As DataRow
        Dim Rw_Aln As DataRow

        Dim Lin As Short
        Dim Facturar_Columna_Nume As Boolean
        Dim F_Autom As Boolean
        Dim F_Envio As Boolean

        Dim Estado_Fac As String

        Dim Importe_Calculado As Double

        Dim Fecha_Defecto As Date
        Dim Fecha As String

        ' Reference NRECFC is written as "FGAS-" & Num further down, so this lookup stops a second
        ' invoice for the same Num and leads to the notice at the end instead.
        Sql = "SELECT NUMCFC FROM CFC WHERE NRECFC = 'FGAS-" & Replace(Num, "'", "''") & "'"
        DsFGas = Datos.Sel(Sql, "", "", False, False, "", "", False)

        If DsFGas.Tables(0).Rows.Count = 0 Then

            ' Only lots found in ARA with a nonzero FN_A_GASTOS are taken; the same function value
            ' is returned as GASTOS and becomes the line price.
            Sql = "SELECT CODDFP, LOTDFP, DESDFP, FECEARA, A_BULIARA, " &
                        "DBO.FN_A_GASTOS(CODDFP, LOTDFP) AS GASTOS " &
                  "FROM DFP INNER JOIN ARA ON CODDFP = ARTARA AND LOTDFP = LOTARA " &
                  "WHERE DOCDFP = '" & Replace(Doc, "'", "''") & "' AND TIPDFP = '" & Replace(Tip, "'", "''") & "' AND CDPDFP = '" & Replace(Num, "'", "''") & "'" &
                  " AND DBO.FN_A_GASTOS(CODDFP, LOTDFP) <> 0 "
            ' When no lot qualifies, nothing is written and Facturar_Columna_Nume stays False, so
            ' no totals are recalculated and no message is shown.
            DsAra = Datos.Sel(Sql, "", "", False, False, "", "", False)
            If DsAra.Tables(0).Rows.Count > 0 Then

                ' Unless Comun_Publico.Glo_Desarrollo is set, the method leaves here before
                ' writing any row, even though qualifying lots exist.
                If Not Comun_Publico.Glo_Desarrollo Then Exit Sub

                Rw_Cab = Datos.New_row("CFC")
                Rw_Cab("DOCCFC") = "FAC"
                Rw_Cab("TIPCFC") = "0"
                ' The number from Contador_Acu becomes the key that the AFC and DFC rows copy, so
                ' it must be assigned before those rows are built.
                Rw_Cab("NUMCFC") = Comun_Publico.Contador_Acu(F_Autom, "", "G", 3, "", "", "", "", "", "", "")
                Rw_Cab("CLICFC") = 8888
                ' Customer 8888 is fixed; its payment, agent, address, VAT and surcharge values
                ' are copied when Get_Cli reports no error, otherwise the constant values below
                ' are used.
                DsCli = Datos.Get_Cli(ERROR_, CStr(Rw_Cab("CLICFC")), "*", False)
                If Not ERROR_ Then
                    Rw_Cab("FPACFC") = DsCli.Tables(0).Rows(0).Item("FPACLI")
                    Rw_Cab("AGECFC") = DsCli.Tables(0).Rows(0).Item("AGECLI")
                    Rw_Cab("DIECFC") = DsCli.Tables(0).Rows(0).Item("DIXCLI")
                    Rw_Cab("IVACFC") = DsCli.Tables(0).Rows(0).Item("IVACLI")
                    Rw_Cab("REQCFC") = DsCli.Tables(0).Rows(0).Item("REQCLI")
                Else
                    Rw_Cab("FPACFC") = 1
                    Rw_Cab("AGECFC") = 1
                    Rw_Cab("DIECFC") = 1
                    Rw_Cab("IVACFC") = "S"
                    Rw_Cab("REQCFC") = "N"
                End If
                Rw_Cab("ESTCFC") = "P"
                Rw_Cab("FECCFC") = Date.Today
                Rw_Cab("HORCFC") = Hora()
                Rw_Cab("NRECFC") = "FGAS-" & Num
                Rw_Cab("EMPCFC") = Glo_Usu
                Rw_Cab("TXTCFC") = "GASTOS FRA." & Num
                Rw_Cab("SIISNCFC") = "N"
                ' Each row passes through QuitarNulos immediately before Datos.Graba, and the AFC
                ' and DFC rows follow the same order.
                QuitarNulos(Rw_Cab, True, False, "")
                Datos.Graba("CFC", Rw_Cab, "A", "", False, "", "", "", "", "")

                ' Cabecera alb prov
                Facturar_Columna_Nume = True
                ' Only the first row of the supplier dataset is read for the name, tax id and
                ' address fields.
                DsPro = Datos.Get_Pro(F_Autom, Proveedor, "*", False)

                Rw_Elj = Datos.New_row("AFC")
                Rw_Elj("DOCAFC") = Rw_Cab("DOCCFC")
                Rw_Elj("TIPAFC") = Rw_Cab("TIPCFC")
                Rw_Elj("NUMAFC") = Rw_Cab("NUMCFC")
                Rw_Elj("RZSAFC") = Cadena(DsPro.Tables(0).Rows(0).Item("RZSPRO"))
                Rw_Elj("CIFAFC") = Cadena(DsPro.Tables(0).Rows(0).Item("CIFPRO"))
                Rw_Elj("DIRAFC") = Cadena(DsPro.Tables(0).Rows(0).Item("DIRPRO"))
                Rw_Elj("POBAFC") = Cadena(DsPro.Tables(0).Rows(0).Item("POBPRO"))
                Rw_Elj("CPOAFC") = Cadena(DsPro.Tables(0).Rows(0).Item("CPOPRO"))
                Rw_Elj("OBSAFC") = "GASTOS FRA." & Num
                QuitarNulos(Rw_Elj, True, False, "")
                Datos.Graba("AFC", Rw_Elj, "", "", False, "", "", "", "", "")

                ' Líneas alb prov
                Lin = 10

                For Each Rw_Aln In DsAra.Tables(0).Rows

                    Rw_Elj = Datos.New_row("DFC")
                    Rw_Elj("DOCDFC") = Rw_Cab("DOCCFC")
                    Rw_Elj("TIPDFC") = Rw_Cab("TIPCFC")
                    Rw_Elj("CDCDFC") = Rw_Cab("NUMCFC")
                    Rw_Elj("LINDFC") = Lin : Lin += 10
                    ' If article ZGAS does not exist, the message appears once per line and code
                    ' "-" is stored, but the line is still saved.
                    If Not Datos.Existe_Art("ZGAS") Then
                        MsgBox("DEBE DAR DE ALTA EL ARTÍCULO ZGAS")
                        Rw_Elj("CODDFC") = "-"
                    Else
                        Rw_Elj("CODDFC") = "ZGAS"
                    End If
                    ' The warehouse comes from parameter WAL; the quantity is fixed at 1 and the
                    ' price is the lot's GASTOS value, so Total_Linea works from the expense
                    ' amount alone.
                    Rw_Elj("ALMDFC") = Comun_Publico.Par("WAL")

                    'Descripcion----------------------------
                    Rw_Elj("DESDFC") = Cadena(Rw_Aln("DESDFP")) & " " & Rw_Aln("FECEARA") & " Bultos " & Comun_Publico.formato(Rw_Aln("A_BULIARA"), "000", 0)

                    'Cantidad-------------------------------
                    Rw_Elj("CANDFC") = 1

                    'Precio---------------------------------
                    Rw_Elj("PREDFC") = Rw_Aln("GASTOS")

                    'Total----------------------------------
                    Rw_Elj("TOTDFC") = Total_Linea(Rw_Elj, "DFC", 2)

                    'GrabaLin------------------------------
                    QuitarNulos(Rw_Elj, True, False, "")
                    Datos.Graba("DFC", Rw_Elj, "A", "", False, "", "", "", "", "")
                Next

            End If
            ' This runs only after the header, AFC and lines exist; totals are recalculated with
            ' state "E" and the new number is reported.
            If Facturar_Columna_Nume Then
                Estado_Fac = "E"
                Actualiza_Totales_Doc(Estado_Fac, CStr(Rw_Cab("DOCCFC")), CStr(Rw_Cab("TIPCFC")), CStr(Rw_Cab("NUMCFC")), CDbl(0), True, True)
                MsgBox("AVISO: Se ha generado la factura de gastos de cliente número " & Rw_Cab("NUMCFC"))
            End If
        Else
            MsgBox("AVISO: Ya existe la factura de gastos (en clientes) " & DsFGas.Tables(0).Rows(0).Item("NUMCFC"))
        End If


    End Sub

    ''' <summary>
    ''' Prints documents of table Cdc with type Tipo and numbers Num_Ini to Num_Fin, optionally
    ''' restricted by hour range, date condition and an extra condition.
    ''' </summary>
    Private Sub Imprime_doc_Enlace(ByVal Cdc As String, ByVal Num_Ini As Double, ByVal Num_Fin As Double, ByVal Tipo As String, ByVal Copias As String, ByVal Modal As Boolean, ByVal Hora_Ini As Double, ByVal Hora_Fin As Double, ByVal Cond_Fecha As String, ByVal Cond_Adic As String)
        Dim Listado As String
        Dim Eor As String
        Dim Wsel As String
        Dim Aviso As String

        Dim Selection_Formula As String

        ' An Eor value of "E", together with ENLIMPRIND starting with "S", sends printing through
        ' the one-by-one path and ends the method there.
        Eor = Set_Eor(Cdc)

        Selection_Formula = TextoText("CRYSTALFOR")
        ' An empty CRYSTALFOR text falls back to "(TEXTOS|N)".
        If Nada(Selection_Formula, False) Then Selection_Formula = "(TEXTOS|N)"
        ' For CAC only, the CAMPOVALCLI decision is cached in Accesos_Varios as "=S" or "=N", so
        ' the DISTINCT VALCLI query runs only while neither marker is present; "=S" needs one of
        ' the listed flags and more than one distinct VALCLI value.
        If Cdc = "CAC" And InStr(Selection_Formula, "VALORA") = 0 Then
            If InStr(Accesos_Varios, "CAMPOVALCLI") = 0 Then
                If (Glo_DesarrolloBraletro Or Glo_Desarrollo Or Empresa("JALVIVO") Or Empresa("EMPRESAB")) _
                  And Datos.Sel("SELECT DISTINCT VALCLI FROM CLI", "", "", False, False, "", "", False).Tables(0).Rows.Count > 1 Then
                    Accesos_Varios = Accesos_Varios & "|CAMPOVALCLI=S"
                Else
                    Accesos_Varios = Accesos_Varios & "|CAMPOVALCLI=N"
                End If
            End If
            ' With CAMPOVALCLI=S, VALORA is added inside the formula's parentheses.
            If InStr(Accesos_Varios, "CAMPOVALCLI=S") > 0 Then Selection_Formula = "(" & Quita_Parentesis(Selection_Formula) & "|VALORA|)"
        End If
        Aviso = ""

        ' The listing name is read from a parameter; for example, Cdc "CAC" with Tipo "1" reads
        ' "LISCAC1", and any other Tipo reads "LISCAC".
        If Tipo = "1" Then
            Listado = Par("LIS" & Cdc & "1")
        Else
            Listado = Par("LIS" & Cdc)
        End If

        ' The one-by-one path uses plain column names (last Construct argument False), so
        ' Cond_Adic is converted by Condicion_Crystal_Sql; the hour range is added only when both
        ' ends are nonzero.
        If Eor = "E" And Mid(Par("ENLIMPRIND"), 1, 1) = "S" Then
            Wsel = Quita_and(Construct(Tipo, "TIP" & Cdc, "A", FALSE)) &
                   Construct(Str(Num_Ini) & ":" & Str(Num_Fin), "NUM" & Cdc, "N", FALSE) &
                   Condicion_Crystal_Sql(Cond_Adic)
            If Hora_Ini <> 0 And Hora_Fin <> 0 Then
                Wsel = Wsel & Construct(Str(Hora_Ini) & ":" & Str(Hora_Fin), "HOR" & Cdc, "N", FALSE)
            End If
            If Cond_Fecha <> "" Then
                Wsel = Wsel & Construct(Cond_Fecha, "FEC" & Cdc, "F", FALSE)
            End If
            ' With ENLIMPRIND exactly "S*" outside a task, only the first three characters of the
            ' listing are kept, plus "*"; for example, "FAC01" becomes "FAC*".
            If Par("ENLIMPRIND") = "S*" And Not Ejecutando_Tarea Then
                Listado = Mid(Listado, 1, 3) & "*"
            End If
            Imprime_Docs_Uno_A_Uno(Listado, Copias, Wsel, Cdc, "", "")
            Exit Sub
        Else
            ' The report path uses {Cdc.FIELD} names and appends Cond_Adic unchanged.
            Wsel = Quita_and(Construct(Tipo, "{" & Cdc & ".TIP" & Cdc & "}", "A", TRUE)) &
                   Construct(Str(Num_Ini) & ":" & Str(Num_Fin), "{" & Cdc & ".NUM" & Cdc & "}", "N", TRUE) & Cond_Adic

            ' The hour range applies only when the numbers differ as text, so a single document is
            ' never filtered by hour.
            If Cadena(Num_Ini) <> Cadena(Num_Fin) Then
                If Hora_Ini <> 0 And Hora_Fin <> 0 Then
                    Wsel = Wsel & Construct(Str(Hora_Ini) & ":" & Str(Hora_Fin), "{" & Cdc & ".HOR" & Cdc & "}", "N", TRUE)
                End If
            End If
            If Cond_Fecha <> "" Then
                Wsel = Wsel & Construct(Cond_Fecha, "{" & Cdc & ".FEC" & Cdc & "}", "F", TRUE)
            End If
        End If
        ' With ENLIMPRAUT "S", the caller's Modal is ignored: it becomes True only when the
        ' listing name contains "*".
        If Par("ENLIMPRAUT") = "S" Then
            Modal = FALSE
            If Tipo = "1" Then
                Listado = Par("LIS" & Cdc & "1")
                If InStr(Listado, "*") > 0 Then Modal = TRUE
                Imprime(Listado, Wsel, Aviso, "", Selection_Formula, "", Copias, Modal, "", "", "", False, -1)
            Else
                Listado = Par("LIS" & Cdc)
                If InStr(Listado, "*") > 0 Then Modal = TRUE
                Imprime(Listado, Wsel, Aviso, "", Selection_Formula, "", Copias, Modal, "", "", "", False, -1)
            End If
        Else
            ' Inside a task, the parameter listing is printed directly; otherwise Imprimir
            ' receives a name built from Cdc, such as "CAC_1*" for Tipo "1", or LISCFC when called
            ' from M-CAC under EMPRESAC.
            If Ejecutando_Tarea Then
                Imprime(Listado, Wsel, Aviso, "", Selection_Formula, "", Copias, Modal, "", "", "", False, -1)
            Else
                If Tipo = "1" Then
                    Imprimir(Cdc & "_1*", Wsel, Aviso, "", Selection_Formula, Copias, Modal)
                ElseIf Comm_Par5 = "DESDE M-CAC" And Empresa("EMPRESAC") Then
                    Imprimir(Par("LISCFC"), Wsel, Aviso, "", Selection_Formula, Copias, Modal)
                Else
                    Imprimir(Cdc & "*", Wsel, Aviso, "", Selection_Formula, Copias, Modal)
                End If
            End If
        End If


    End Sub

    ''' <summary>
    ''' Loads the header rows to be linked into DsIni and returns a report formula for the same rows
    ''' in Wsel_Imp; both are written against the placeholder table CDCTC and the customer table,
    ''' then renamed at the end.
    ''' </summary>
    Private Sub Enlace_Doc_Sel_Tyc(ByVal Cdc_ini As String, ByVal Doc_ini As String, ByVal Tip_ini As String, ByVal Cdc_fin As String, ByVal Doc_fin As String, ByVal Tip_fin As String, ByVal Num_ini As String, ByVal Num_fin As String, ByVal Cli_ini As String, ByVal Cli_fin As String, ByVal Die_ini As String, ByVal Die_fin As String, ByVal Fec_ini As String, ByVal Fec_fin As String, ByVal Fpa_ini As String, ByVal Fpa_fin As String, ByVal Age_ini As String, ByVal Age_fin As String, ByVal Sre_ini As String, ByVal Sre_fin As String, ByVal Estados_fpa As String, ByVal Tipo_Enlace As String, ByVal Forma_Enlace As String, ByVal Man_Aut As String, ByRef DsIni As DataSet, ByRef Wsel_Imp As String, ByVal Estado As String, ByVal Clave_Fac As String)
        Dim Fs As String
        Dim Tbl As String
        Dim Lst_Est As String
        Dim Tbl_Doc As String
        Dim Nom_Campo_Cabecera As String

        Dim Lp_1 As Short
        Dim Instr_Ini As Short
        Dim Instr_Fin As Short

        Dim V_Col As DataColumn = New DataColumn

        ' The third character of Cdc_ini picks the side: "C" uses header CDCTC and customers,
        ' anything else uses CDPTC and switches CLI to PRO.
        If Mid(Cdc_ini, 3, 1) = "C" Then
            Tbl_Doc = "E"
            Nom_Campo_Cabecera = "CDCTC"
        Else
            Tbl_Doc = "R"
            Nom_Campo_Cabecera = "CDPTC"
        End If

        ' Null series and reference values are set to ' ' before filtering, because a NULL would
        ' fail the range comparison and those rows would silently drop out.
        If Not Nada(Sre_ini, False) Or Not Nada(Sre_fin, False) Then
            Datos.Sql("UPDATE " & Nom_Campo_Cabecera & " SET SRE" & Nom_Campo_Cabecera & " = ' ' WHERE ( SRE" & Nom_Campo_Cabecera & " IS NULL )", "", False, True)
            Datos.Sql("UPDATE " & Nom_Campo_Cabecera & " SET NRE" & Nom_Campo_Cabecera & " = ' ' WHERE ( NRE" & Nom_Campo_Cabecera & " IS NULL )", "", False, True)
        End If

        ' With no Estado, state 'X' is excluded; otherwise the listed states are used. The print
        ' formula always starts with "<X", whatever Estado holds.
        If Nada(Estado, False) Then
            Lst_Est = "AND ESTCDCTC <> 'X'"
        Else
            Lst_Est = Construct(Condicion_Pipes(Estado), "ESTCDCTC", "A", FALSE)
        End If

        Fs = "SELECT CDCTC.*,TOTCDCTC AS TOT, CLI.NOMCLI FROM CDCTC,CLI WHERE CLICDCTC = CODCLI " & Lst_Est

        Wsel_Imp = Quita_and(Construct("<X", "{CDCTC.ESTCDCTC}", "A", TRUE))

        ' The document code filters the query only, not the print formula.
        Fs = Fs &
            Construct(Doc_ini, "DOCCDCTC", "A", FALSE)

        ' Each range applies only when both ends are non-empty; the series filter further down
        ' needs just one end.
        If Not Nada(Tip_ini, False) And Not Nada(Tip_fin, False) Then
            Fs = Fs & Construct(Tip_ini, "TIPCDCTC", "A", FALSE)
            Wsel_Imp = Wsel_Imp & Construct(Tip_ini, "{CDCTC.TIPCDCTC}", "A", TRUE)
        End If


        If Not Nada(Num_ini, False) And Not Nada(Num_fin, False) Then
            ' Equal numbers give an "=" condition, different ones a range; for example, "100" and
            ' "120" become "100:120".
            If Num_ini = Num_fin Then
                Fs = Fs & Construct("=" & Num_ini, "NUMCDCTC", "N", FALSE)
                Wsel_Imp = Wsel_Imp & Construct("=" & Num_ini, "{CDCTC.NUMCDCTC}", "N", TRUE)
            Else
                Fs = Fs & Construct(Num_ini & ":" & Num_fin, "NUMCDCTC", "N", FALSE)
                Wsel_Imp = Wsel_Imp & Construct(Num_ini & ":" & Num_fin, "{CDCTC.NUMCDCTC}", "N", TRUE)
            End If
        End If


        If Not Nada(Cli_ini, False) And Not Nada(Cli_fin, False) Then
            Fs = Fs & Construct(Cli_ini & ":" & Cli_fin, "CLICDCTC", "N", FALSE)
            Wsel_Imp = Wsel_Imp & Construct(Cli_ini & ":" & Cli_fin, "{CDCTC.CLICDCTC}", "N", TRUE)
        End If
        If Not Nada(Die_ini, False) And Not Nada(Die_fin, False) Then
            Fs = Fs & Construct(Die_ini & ":" & Die_fin, "DIECDCTC", "N", FALSE)
            Wsel_Imp = Wsel_Imp & Construct(Die_ini & ":" & Die_fin, "{CDCTC.DIECDCTC}", "N", TRUE)
        End If
        If Not Nada(Fec_ini, False) And Not Nada(Fec_fin, False) Then
            Fs = Fs & Construct(Fec_ini & ":" & Fec_fin, "FECCDCTC", "F", FALSE)
            Wsel_Imp = Wsel_Imp & Construct(Fec_ini & ":" & Fec_fin, "{CDCTC.FECCDCTC}", "F", TRUE)
        End If
        If Not Nada(Fpa_ini, False) And Not Nada(Fpa_fin, False) Then
            Fs = Fs & Construct(Fpa_ini & ":" & Fpa_fin, "FPACDCTC", "N", FALSE)
            Wsel_Imp = Wsel_Imp & Construct(Fpa_ini & ":" & Fpa_fin, "{CDCTC.FPACDCTC}", "N", TRUE)
        End If
        If Not Nada(Age_ini, False) And Not Nada(Age_fin, False) Then
            Fs = Fs & Construct(Age_ini & ":" & Age_fin, "AGECDCTC", "N", FALSE)
            Wsel_Imp = Wsel_Imp & Construct(Age_ini & ":" & Age_fin, "{CDCTC.AGECDCTC}", "N", TRUE)
        End If
        If Not Nada(Sre_ini, False) Or Not Nada(Sre_fin, False) Then
            Fs = Fs & Construct(Sre_ini & ":" & Sre_fin, "SRECDCTC", "A", FALSE)
            Wsel_Imp = Wsel_Imp & Construct(Sre_ini & ":" & Sre_fin, "{CDCTC.SRECDCTC}", "A", TRUE)
        End If

        If Not Nada(Clave_Fac, False) Then
            ' Commas in Clave_Fac become pipes ("A,B" gives "A|B"), and the filter goes into the
            ' query only.
            Fs = Fs & Construct(Replace(Clave_Fac, ",", "|"), "FACCLI", "A", FALSE)
        End If

        ' Each character of Estados_fpa is one FPA state: "AB" yields EXISTS(... AND (ESTFPA = 'A'
        ' OR ESTFPA = 'B')), with a matching OR group on {CDCTC.ESTFPA} in the print formula.
        If Not Nada(Estados_fpa, False) Then
            Fs = Fs & " AND EXISTS (SELECT * FROM FPA WHERE CODFPA = FPACDCTC AND (ESTFPA = '" & Replace(Mid(Estados_fpa, 1, 1), "'", "''") & "'"
            Wsel_Imp = Wsel_Imp & " AND (" & Quita_and(Construct("'" & Mid(Estados_fpa, 1, 1) & "'", "{CDCTC.ESTFPA}", "A", TRUE))
            For Lp_1 = 2 To Len(Estados_fpa)
                Fs = Fs & " OR ESTFPA = '" & Replace(Mid(Estados_fpa, Lp_1, 1), "'", "''") & "'"
                Wsel_Imp = Wsel_Imp & " OR " & Quita_and(Construct("'" & Mid(Estados_fpa, Lp_1, 1) & "'", "{CDCTC.ESTFPA}", "A", TRUE))
            Next
            Fs = Fs & ")) "
            Wsel_Imp = Wsel_Imp & ")"
        End If

        ' For link type "U", rows are sorted by customer and by the fields of the chosen
        ' Forma_Enlace, with the PIZZA flag taking precedence; otherwise they are sorted by number
        ' only when the numbers differ.
        If Tipo_Enlace = "U" Then
            If Empresa("PIZZA") Then
                Fs = Fs & " ORDER BY CLICDCTC, DIECDCTC, FECCDCTC, AGECDCTC, FPACDCTC, NUMCDCTC"
            ElseIf Forma_Enlace = "SRE" Then
                Fs = Fs & " ORDER BY SRECDCTC, CLICDCTC"
            Else
                If Forma_Enlace = "DIR" Then
                    Fs = Fs & " ORDER BY CLICDCTC, DIECDCTC, NUMCDCTC"
                Else
                    Fs = Fs & " ORDER BY CLICDCTC, FPACDCTC, AGECDCTC, FECCDCTC, NUMCDCTC"
                End If
            End If
        ElseIf Num_ini <> Num_fin Then
            Fs = Fs & " ORDER BY NUMCDCTC"
        End If

        ' The renaming order matters: CDCTC is replaced first, and on the supplier side every
        ' "CLI" substring is then swapped, so CLICDPTC becomes PROCDPTC and NOMCLI becomes NOMPRO.
        Fs = Replace(Fs, "CDCTC", Nom_Campo_Cabecera)

        Wsel_Imp = Replace(Wsel_Imp, "CDCTC", Nom_Campo_Cabecera)

        If Tbl_Doc = "R" Then
            Fs = Replace(Fs, "CLI", "PRO")
            Wsel_Imp = Replace(Wsel_Imp, "CLI", "PRO")
        End If

        DsIni = Datos.Sel(Fs, "", "", False, False, "", "", False)

        ' With several rows, the query's FROM-to-ORDER BY part is reused under SELECT DISTINCT on
        ' the address column to count distinct delivery addresses; more than one triggers a
        ' notice.
        If DsIni.Tables(0).Rows.Count > 1 Then
            Instr_Ini = InStr(Fs, "FROM")
            If Instr_Ini > 0 Then
                Instr_Fin = InStr(Fs, "ORDER BY")
                ' Without ORDER BY, the slice runs to the end of the query.
                If Instr_Fin = 0 Then Instr_Fin = Len(Fs) + 1
                Dim Ds_Tmp As DataSet = Datos.Sel(Replace("SELECT DISTINCT (DIECDCTC) " & Mid(Fs, Instr_Ini, Instr_Fin - Instr_Ini), "CDCTC", Nom_Campo_Cabecera), "", "", False, False, "", "", False)
                If Ds_Tmp.Tables(0).Rows.Count > 1 Then
                    MsgBox("*** AVISO *** Existen " & Ds_Tmp.Tables(0).Rows.Count & " diferentes direcciones de envío en los documentos seleccionados", MsgBoxStyle.Information)
                End If
            End If
        End If

        ' The SEL column is added after loading and existing rows take its default: "N" for manual
        ' mode, so the user ticks rows, and "S" otherwise, so every row starts selected.
        V_Col = New DataColumn
        V_Col.DataType = System.Type.GetType("System.String")
        V_Col.ColumnName = "SEL"
        If Man_Aut = "M" Then
            V_Col.DefaultValue = "N"
        Else
            V_Col.DefaultValue = "S"
        End If

        DsIni.Tables(0).Columns.Add(V_Col)

    End Sub


End Class
