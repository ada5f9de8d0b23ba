Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Data.SqlClient
Imports Gma.QrCodeNet.Encoding
Imports System.Drawing

Partial Public Class FR_MANT
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Builds and runs the header query that picks documents of table Cdc_ini for linking into
    ''' Cdc_fin, then prepares the result for a selection grid. Each non-empty argument or screen
    ''' range appends a condition twice: once to the SQL text Wor and once, in `{CDC.xxx}`
    ''' report-formula form, to Wsel_Imp, which goes back to the caller ByRef. Both strings are
    ''' written against the placeholder names CDC and CLI, which are swapped for Cdc_ini, and for
    ''' PRO on the supplier side, only after every filter and ORDER BY clause has been added. The
    ''' query result comes back in DsIni with two added columns, SEL and DATOS. Rows that fail the
    ''' per-document checks are removed. Several steps also write to the database before the query
    ''' runs: they mark headers with state X, blank null SRE/NRE columns and fill missing FEE dates.
    ''' </summary>
    Private Sub Enlace_Doc_Sel(ByVal Cdc_ini As String, ByVal Doc_ini As String, ByVal Tip_ini As String, ByVal Cdc_fin As String _
            , ByVal Doc_fin As String, ByVal Tip_fin As String, ByVal Num_ini As String, ByVal Num_fin As String, ByVal Cli_ini As String _
            , ByVal Cli_fin As String, ByVal Die_ini As String, ByVal Die_fin As String, ByVal Fec_ini As String, ByVal Fec_fin As String _
            , ByVal Fpa_ini As String, ByVal Fpa_fin As String, ByVal Age_ini As String, ByVal Age_fin As String, ByVal Nre_ini As String _
            , ByVal Nre_fin As String, ByVal Sre_ini As String, ByVal Sre_fin As String, ByVal Estados_fpa As String, ByVal Tipo_Enlace As String _
            , ByVal Forma_Enlace As String, ByVal Man_Aut As String, ByRef DsIni As DataSet, ByRef Wsel_Imp As String, ByVal Estado As String _
            , ByVal Serie As String, ByVal ClaCli As String, ByVal ImpIni As String, ByVal ImpFin As String, ByVal Clave_Fac As String _
            , ByVal Check_Blq As Boolean, ByVal ArtIni As String, ByVal ArtFin As String, ByVal FamIni As String, ByVal FamFin As String _
            , ByVal Clientes As String _
            , ByVal Env_Ini As String, ByVal Env_Fin As String _
            )


        ' row and rowe are reused by every loop below. rowe is only used for the detail rows of
        ' the current row.
        Dim row, rowe As DataRow

        Dim sel, Qso, Wor, Wsel, PROORDEN, Art_Fic, Art_Nid, Datos_Aux As String
        Dim IPosCli, IPosPro As Int16
        Dim DatosAux As String
        Dim Facturar As New DataColumn

        Dim DsAux, DsAux2 As DataSet
        Dim Panta_Enlace As Boolean 'Si existe el formulario de Albarán_o_Factura enmascarado
        Dim Filtrar_Doc As Boolean
        Dim Facturar_varios As Boolean
        Dim wPreparado As Boolean

        ' Configured pre-actions run first. If any of them sets Cancela_Accion, the flag is
        ' cleared and the method returns without touching DsIni or Wsel_Imp.
        Procesa_Acciones(Acc_CfgPre("ACC-ENLDOC-CLI-ANTSEL"))
        If Cancela_Accion Then
            Cancela_Accion = False
            Exit Sub
        End If

        ' The third character of Cdc_ini picks the side. For example, "CPC" has "C" and gives sel
        ' "E", the client side, while "CAP" has "P" and gives "R", the supplier side. A trailing
        ' comma is added to a non-empty PROORDEN so it can be placed directly in front of further
        ' ORDER BY fields.
        Select Case Mid(Cdc_ini, 3, 1)
            Case "C"
                sel = "E"
                PROORDEN = Par("ORDENENL")
                Art_Nid = "CDC"
                If PROORDEN <> "" Then PROORDEN += ","
            Case Else
                sel = "R"
                PROORDEN = Par("ORDENENLP")
                Art_Nid = "CDP"
                If PROORDEN <> "" Then PROORDEN += ","
        End Select

        ' Art_Fic is the detail table name for this header and side. The article and family
        ' subqueries near the end of the method rely on it.
        Art_Fic = Set_Fic_Det(Cdc_ini, sel)


        'Proceso Entrada o Salida
        Dim FecIni, FecFin, OpeIni, OpeFin As String
        ' The entry-date and operation ranges come from screen text boxes, not from the arguments.
        FecIni = TextoText("FEEINI")
        FecFin = TextoText("FEEFIN")
        OpeIni = TextoText("OPEINI")
        OpeFin = TextoText("OPEFIN")


#Region " Borra cabeceras CAC "

            ' Under one company flag, CAC headers with a zero total are set to state X. The ESTCDC
            ' <> 'X' condition below then leaves them out.
            If Empresa("DALDENOR") And Cdc_ini = "CAC" Then
                Datos.Sql("UPDATE CAC SET ESTCAC = 'X' WHERE ESTCAC <> 'X' AND TOTCAC = 0", "", False, True)
            End If

            ' Looks for DPCM rows with CANPEDDPCM = 0 that still join to DPC lines of the starting
            ' document. If any are found, the loop keeps asking until the user types exactly
            ' SEGUIR. Cancelling the InputBox returns an empty string, so the loop does not end.
            If (Empresa("CELDA") Or (Empresa("BRASADEX"))) AndAlso Cdc_ini = "CPC" Then
                DsAux2 = Datos.Sel("SELECT EMPCPC, * " _
                & "FROM DPCM" _
                & " INNER JOIN CPC ON" _
                & " DOCDPCM = DOCCPC AND TIPDPCM = TIPCPC AND CDCDPCM = NUMCPC" _
                & " INNER JOIN DPC ON" _
                & " DOCDPCM = DOCDPC AND TIPDPCM = TIPDPC AND CDCDPCM = CDCDPC" _
                & " AND LINPEDDPCM = LINDPC" _
                & " AND CANPEDDPCM = 0" _
                & " WHERE" _
                & " DOCDPC = '" & Doc_ini & "' AND TIPDPC = '" & Tip_ini & "' AND CDCDPC = " & Num_ini, "", "", False, False, "", "", False)
                If DsAux2.Tables(0).Rows.Count > 0 Then
                    DatosAux = ""
                    Do While DatosAux <> "SEGUIR"
                        DatosAux = InputBox("AVISO IMPORTANTE: Hay líneas en DPC que no se han borrado correctamente" & vbCrLf _
                        & vbCrLf _
                        & "Teclee SEGUIR para continuar", "Pestaña CAMBIOS")
                    Loop
                End If
            End If
#End Region

        'Poner el Estado de las cabeceras si es oferta del proveedor y únicamente se quiere hacer entradas desde la última oferta
        If (Empresa("IXBERIX") Or Glo_FrutasVerduras) AndAlso sel = "R" Then
            ' The CAP search is narrowed by supplier and date only when both supplier bounds and
            ' both date bounds are given. Otherwise only the number range is applied.
            If Not Nada(Cli_ini, True) And (Not Nada(Cli_fin, True) And Not Nada(Fec_ini, False) And Not Nada(Fec_fin, False)) Then
                DsAux = Datos.Sel("SELECT DOCCAP, TIPCAP, NUMCAP, ESTCAP FROM CAP WHERE ESTCAP < 'X' " & Construct(Cli_ini & ":" & Cli_fin, "PROCAP", "N", False) & Construct(Num_ini & ":" & Num_fin, "NUMCAP", "N", False) & Construct(Fec_ini & ":" & Fec_fin, "FECCAP", "F", False), "", "", False, False, "", "", False)
            Else
                DsAux = Datos.Sel("SELECT DOCCAP, TIPCAP, NUMCAP, ESTCAP FROM CAP WHERE ESTCAP < 'X' " & Construct(Num_ini & ":" & Num_fin, "NUMCAP", "N", False), "", "", False, False, "", "", False)
            End If

            ' An open CAP header that has no DAP line with A_COFDAP other than 'C' is set to state
            ' X. Only ESTCAP is written through Datos.Graba, so the header drops out of the
            ' selection that follows.
            For Each row In DsAux.Tables(0).Rows
                DsAux2 = Datos.Sel("SELECT TOP 1 CODDAP FROM DAP WHERE DOCDAP = '" & row("DOCCAP") & "' AND TIPDAP = '" & row("TIPCAP") & "'" _
                & " AND CDPDAP = " & row("NUMCAP") _
                & " AND A_COFDAP <> 'C'", "", "", False, False, "", "", False)
                If DsAux2.Tables(0).Rows.Count = 0 Then
                    row("ESTCAP") = "X"
                    Datos.Graba("CAP", row, "S", "", True, "", "ESTCAP", "", "", "")
                End If
            Next
        End If

        'Inicializar Figura de Control 1 y Número de Registro nulos en Oracle
        If Not SqlServer Then
            ' On non-SQL Server databases, null SRE/NRE values are set to a single space so the
            ' range conditions added later can match them. This only happens when one of those
            ' ranges is in use.
            If Not Nada(Sre_ini, False) Or Not Nada(Sre_fin, False) Or Not Nada(Nre_ini, False) Or Not Nada(Nre_fin, False) Then
                Datos.Sql("UPDATE " & Cdc_ini & " SET SRE" & Cdc_ini & " = ' ' WHERE ( SRE" & Cdc_ini & " IS NULL )", "", False, True)
                Datos.Sql("UPDATE " & Cdc_ini & " SET NRE" & Cdc_ini & " = ' ' WHERE ( NRE" & Cdc_ini & " IS NULL )", "", False, True)
            End If
        End If


        'ESTADOS
        '----------------------
        If Nada(Estado, False) Then
            'Quitar documentos anulados por error: únicamente hay que elegir
            'esa opción en búsqueda donde pregunta si quiere perdir estado
            Qso = "AND ESTCDC <> 'X'"
            ' Qso is the state condition in SQL. Wsel is the same condition in report-formula
            ' syntax, which the True argument of Construct selects. It goes through Quita_and
            ' because it is the first term of the formula. Without a state, only documents in
            ' state X are excluded.
            Wsel = Quita_and(Construct("<>X", "{CDC.ESTCDC}", "A", True))
        Else
            Qso = Construct(Estado, "ESTCDC", "A", False) & " " _
                & "AND ESTCDC <> 'X'"

            Wsel = Quita_and(Construct(Estado, "{CDC.ESTCDC}", "A", True)) & Construct("<>X", "{CDC.ESTCDC}", "A", True)
        End If

        ' Only the supplier side adds PROFACPRO to the select list.
        If sel = "R" Then
            Datos_Aux = ", PROFACPRO"
        Else
            Datos_Aux = ""
        End If
        If sel = "E" Then
            ' This query is written with placeholder names. For example, with Cdc_ini "CAC",
            ' "CLICDC = CODCLI" later becomes "CLICAC = CODCLI". On the supplier side with "CAP",
            ' it becomes "PROCAP = CODPRO".
            Wor = "SELECT CDC.*, CODCLI AS COPORI, TOTCDC AS TOT, " _
            & "CLI.NOMCLI, CLI.CIFCLI, CLIFACCDC" _
            & Datos_Aux _
            & " FROM CDC,CLI " _
            & "WHERE CLICDC = CODCLI " _
            & Qso

        Else
            ' The supplier query also uses CLI names on purpose: "CLI.CLIFACPRO" ends up as
            ' "PRO.PROFACPRO" after the global CLI-to-PRO replacement.
            Wor = "SELECT CDC.*, CODPRO AS COPORI, TOTCDC AS TOT, " _
            & "CLI.NOMCLI, CLI.CIFCLI, CLI.CLIFACPRO" _
            & Datos_Aux _
            & " FROM CDC,CLI " _
            & "WHERE CLICDC = CODCLI " _
            & Qso
        End If
        ' When a range of CPC orders is searched under one company flag, the user may keep only
        ' orders that have no line with A_PESOKDPC = 'F'. The condition is added to Qso as well as
        ' Wor because the rebuilt queries below append Qso again.
        If sel = "E" And Cdc_ini = "CPC" And Empresa("BELROTIX") _
        And Num_ini <> Num_fin Then
            If MsgBox("¿Desea buscar SÓLO PEDIDOS SIN FALTAS?", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                Qso = Qso & " AND NUMCDC NOT IN (SELECT NUMCPC FROM VI_CPC_DPC WHERE ESTCPC <> 'X' AND A_PESOKDPC = 'F' ) "
                Wor = Wor & " AND NUMCDC NOT IN (SELECT NUMCPC FROM VI_CPC_DPC WHERE ESTCPC <> 'X' AND A_PESOKDPC = 'F' ) "
            End If
        End If

        'Para que enlace con la albaranes y facturas por separado
        If Empresa("MELLENIA") And Cdc_ini = "CAC" Then Wor = Replace(Wor, "CDC,CLI", "CDC INNER JOIN CLI ON CLICAC = CODCLI LEFT OUTER JOIN AFC ON DOCCAC = DOCAFC AND TIPCAC = TIPAFC AND NUMCAC = NUMAFC ")

        'Para que enlace sólo las cabeceras que han sido previamente pesadas
        If sel = "E" And (Empresa("IXBERIX") Or Glo_FrutasVerduras) And Cdc_ini = "CAC" And Cdc_fin = "CFC" And Par("CTRPESPRE") = "S" Then
            ' Replaces Wor completely. The left join plus IS NULL keeps only headers that are
            ' absent from the not-weighed view. Everything added to Wor so far survives only
            ' through Qso.
            Wor = "SELECT CDC.*,TOTCDC AS TOT, " _
                & "CLI.NOMCLI, CLI.CIFCLI, CLIFACCDC " _
                & "FROM CDC " _
                & "INNER JOIN CLI ON CLICDC = CLI.CODCLI " _
                & "LEFT OUTER JOIN VI_A_NOPESADOS X ON CAC.DOCCAC = X.DOC_NOPESADOS AND CAC.TIPCAC = X.TIP_NOPESADOS AND CAC.NUMCAC = X.NUM_NOPESADOS " _
                & "WHERE X.DOC_NOPESADOS IS NULL " _
            & Qso
        End If

        ' Does the same for CPC orders against the CPC version of the view. This only applies when
        ' the CTRPESPRE parameter is "S".
        If sel = "E" And (Empresa("IXBERIX") Or Glo_FrutasVerduras) And Cdc_ini = "CPC" And Par("CTRPESPRE") = "S" Then
            Wor = "SELECT CDC.*,TOTCDC AS TOT, " _
                & "CLI.NOMCLI, CLI.CIFCLI, CLIFACCDC " _
                & "FROM CDC " _
                & "INNER JOIN CLI ON CDC.CLICDC = CLI.CODCLI " _
                & "LEFT OUTER JOIN VI_A_NOPESADOS_CPC X ON CPC.DOCCPC = X.DOC_NOPESADOS AND CPC.TIPCPC = X.TIP_NOPESADOS AND CPC.NUMCPC = X.NUM_NOPESADOS " _
                & "WHERE X.DOC_NOPESADOS IS NULL " _
            & Qso
        End If

        ' Adds the DIE address description to the name for CPC under one flag. The Replace calls
        ' match whichever query form is present: the INNER JOIN form or the comma form. The last
        ' Replace puts the DIE join conditions at the start of the WHERE clause.
        If Empresa("BELROTIX") And Cdc_ini = "CPC" Then
            Wor = Replace(Wor, "CLI.NOMCLI", "RTRIM(CLI.NOMCLI) + ' ' + RTRIM(DIE.DESDIE) AS NOMCLI")
            Wor = Replace(Wor, "INNER JOIN CLI", "INNER JOIN DIE ON CLICDC = CLIDIE AND DIECDC = CODDIE INNER JOIN CLI")
            Wor = Replace(Wor, "CDC,CLI", "CDC,CLI,DIE")
            Wor = Replace(Wor, " WHERE ", " WHERE CDC.CLICDC = DIE.CLIDIE AND CDC.DIECDC = DIE.CODDIE AND ")
        End If

        ' From here on, every filter is appended to both Wor and Wsel_Imp, starting from the state
        ' formula.
        Wsel_Imp = Wsel
        'Cabeceras
        '----------------------

        Filtrar_Doc = True
        'Albaran Unico'
        If Cdc_ini = "CAC" And Par("SERIEUNCAC") = "S" Then
            ' When the single-series parameter for CAC is "S", the document-code filter below is
            ' skipped.
            Filtrar_Doc = False
        End If

        'Si la empresa usa Series
        If Empresa("QUALEBEX") Or (Par("SERIEDOC") = "S" And Filtrar_Doc) Then
            ' The series box holds a comma list, which becomes a pipe list for SQL only. For
            ' example, "AB,CD" becomes "AB|CD". The report formula gets the raw text. Once series
            ' are applied, the document-code filter is skipped.
            If TextoText("SERIEDOC") <> "" Then
                Wor = Wor & Construct(Replace(TextoText("SERIEDOC"), ",", "|"), "DOCCDC", "A", False)
                Wsel_Imp = Wsel_Imp & Construct(TextoText("SERIEDOC"), "{CDC.DOCCDC}", "A", True)
                Filtrar_Doc = False
            End If
        End If

        'Pizza al Peso: No Enlaza con Albaranes
        If Empresa("PIZZA") Then Filtrar_Doc = False

        'Numeros
        If Not Nada(Num_ini, False) And Not Nada(Num_fin, False) Then
            ' A single number uses the "=" form. A range uses the "ini:fin" form, which every
            ' range below also uses.
            If Num_ini = Num_fin Then
                Wor = Wor & Construct("=" & Num_ini, "NUMCDC", "N", False)
                Wsel_Imp = Wsel_Imp & Construct("=" & Num_ini, "{CDC.NUMCDC}", "N", True)
            Else
                Wor = Wor & Construct(Num_ini & ":" & Num_fin, "NUMCDC", "N", False)
                Wsel_Imp = Wsel_Imp & Construct(Num_ini & ":" & Num_fin, "{CDC.NUMCDC}", "N", True)
            End If
        End If

        If Filtrar_Doc Then
            'Documentos
            If Doc_ini = "TIC" Then
                ' "TIC" is widened to the pattern "TI*", which Mid builds from the first two
                ' characters.
                Wor = Wor & Construct(Mid(Doc_ini, 1, 2) & "*", "DOCCDC", "A", False)
                Wsel_Imp = Wsel_Imp & Construct(Mid(Doc_ini, 1, 2) & "*", "{CDC.DOCCDC}", "A", True)
            Else
                If Doc_ini = "PED" Then
                    ' "PED" is widened to a pipe list of order codes, and the list depends on
                    ' company flags. Doc_ini is ByVal, so the new value stays local to this
                    ' method.
                    Doc_ini = "PED|PEW|PEA"
                    If Empresa("BELDERIX") Then Doc_ini = "PED|PEW|PEV"
                    If Empresa("CELDA") Or Empresa("BRASADEX") Then Doc_ini = "PED|PEW|PEX|PEH"
                End If
                Wor = Wor & Construct(Doc_ini, "DOCCDC", "A", False)
                Wsel_Imp = Wsel_Imp & Construct(Doc_ini, "{CDC.DOCCDC}", "A", True)
            End If
            ' Client-side ALB selections also exclude TIC explicitly.
            If Doc_ini = "ALB" And sel = "E" Then
                Wor = Wor & Construct("<>TIC", "DOCCDC", "A", False)
                Wsel_Imp = Wsel_Imp & Construct("<>TIC", "{CDC.DOCCDC}", "A", True)
            End If

        End If

        'Refencia de cliente
        If Cadena(TextoText("TXTINI")) <> "" Then
            ' Customer reference filter taken from the TXTINI text box.
            Wor = Wor & Construct(TextoText("TXTINI"), "TXTCDC", "A", False)
            Wsel_Imp = Wsel_Imp & Construct(TextoText("TXTINI"), "{CDC.TXTCDC}", "A", True)
        End If

        'Sólo Pedidos
        If Not Nada(Tip_ini, False) Then
            ' Document type filter. It is used only when Tip_ini has a value.
            Wor = Wor & Construct(Tip_ini, "TIPCDC", "A", False)
            Wsel_Imp = Wsel_Imp & Construct(Tip_ini, "{CDC.TIPCDC}", "A", True)
        End If

        'CLIENTE O PROVEEDOR
        If Not Nada(Cli_ini, False) And Not Nada(Cli_fin, False) Then
            ' Client range, or supplier range once CLI has been renamed to PRO.
            Wor = Wor & Construct(Cli_ini & ":" & Cli_fin, "CLICDC", "N", False)
            Wsel_Imp = Wsel_Imp & Construct(Cli_ini & ":" & Cli_fin, "{CDC.CLICDC}", "N", True)
        End If

        If Not Nada(Clientes, False) Then
            ' The Clientes comma list becomes a pipe list. It is combined with AND alongside the
            ' range above, so both must hold.
            Wor = Wor & Construct(Replace(Clientes, ",", "|"), "CLICDC", "N", False)
            Wsel_Imp = Wsel_Imp & Construct(Replace(Clientes, ",", "|"), "{CDC.CLICDC}", "N", True)
        End If

        'Envio
        If Not Nada(Env_Ini, False) And Not Nada(Env_Fin, False) Then
            ' Shipping range on ENVCDC, compared as text.
            Wor = Wor & Construct(Env_Ini & ":" & Env_Fin, "ENVCDC", "A", False)
            Wsel_Imp = Wsel_Imp & Construct(Env_Ini & ":" & Env_Fin, "{CDC.ENVCDC}", "A", True)
        End If

        'DIRECCION
        If Not Nada(Die_ini, False) And Not Nada(Die_fin, False) Then
            ' Delivery address range on DIECDC.
            Wor = Wor & Construct(Die_ini & ":" & Die_fin, "DIECDC", "N", False)
            Wsel_Imp = Wsel_Imp & Construct(Die_ini & ":" & Die_fin, "{CDC.DIECDC}", "N", True)
        End If


        'Fecha Estimada
        If Not Nada(Fec_ini, False) And Not Nada(Fec_fin, False) Then
            ' Date range on FECCDC, using the date form "F".
            Wor = Wor & Construct(Fec_ini & ":" & Fec_fin, "FECCDC", "F", False)
            Wsel_Imp = Wsel_Imp & Construct(Fec_ini & ":" & Fec_fin, "{CDC.FECCDC}", "F", True)
        End If

        'Fecha Entrada
        If Not Nada(FecIni, False) And Not Nada(FecFin, False) Then
            ' Before the FEECDC range is applied, headers that are not in state X and have a null
            ' FEECDC get FECCDC copied into it, one UPDATE per row, so the range can match them.
            ' The SQL template is rewritten from CDC to Cdc_ini, and the column names are read
            ' from the row as DOC, TIP or NUM followed by Cdc_ini.
            DsAux = Datos.Sel(Replace("SELECT DOCCDC,TIPCDC,NUMCDC FROM CDC WHERE FEECDC IS NULL AND ESTCDC <> 'X'", "CDC", Cdc_ini), "", "", False, False, "", "", False)
            For Each row In DsAux.Tables(0).Rows
                Datos.Sql(Replace("UPDATE CDC SET FEECDC = FECCDC WHERE DOCCDC = '" & row("DOC" & Cdc_ini) & "'" _
                    & " AND TIPCDC = '" & row("TIP" & Cdc_ini) & "'" _
                    & " AND NUMCDC = " & row("NUM" & Cdc_ini), "CDC", Cdc_ini), "", False, True)
            Next
            Wor = Wor & Construct(FecIni & ":" & FecFin, "FEECDC", "F", False)
            Wsel_Imp = Wsel_Imp & Construct(FecIni & ":" & FecFin, "{CDC.FEECDC}", "F", True)
        End If

        'Rango de importes
        If Not Nada(ImpIni, True) Or Not Nada(ImpFin, True) Then
            ' Unlike most ranges, this one is added when either bound is set, because it uses Or.
            ' Both bounds pass through Valor_00 before Construct.
            Wor = Wor & Construct(Valor_00(ImpIni) & ":" & Valor_00(ImpFin), "TOTCDC", "N", False)
            Wsel_Imp = Wsel_Imp & Construct(Valor_00(ImpIni) & ":" & Valor_00(ImpFin), "{CDC.TOTCDC}", "N", True)
        End If

        'Forma de pago
        If Not Nada(Fpa_ini, False) And Not Nada(Fpa_fin, False) Then
            Wor = Wor & Construct(Fpa_ini & ":" & Fpa_fin, "FPACDC", "N", False)
            Wsel_Imp = Wsel_Imp & Construct(Fpa_ini & ":" & Fpa_fin, "{CDC.FPACDC}", "N", True)
        End If

        'Proceso Entrada o Salida
        If Not Nada(OpeIni, False) And Not Nada(OpeFin, False) Then
            ' Operation range taken from the OPEINI/OPEFIN text boxes.
            Wor = Wor & Construct(OpeIni & ":" & OpeFin, "OPECDC", "N", False)
            Wsel_Imp = Wsel_Imp & Construct(OpeIni & ":" & OpeFin, "{CDC.OPECDC}", "N", True)
        End If


        'AGENTE
        If Not Nada(Age_ini, False) And Not Nada(Age_fin, False) Then
            ' Agent range on AGECDC.
            Wor = Wor & Construct(Age_ini & ":" & Age_fin, "AGECDC", "N", False)
            Wsel_Imp = Wsel_Imp & Construct(Age_ini & ":" & Age_fin, "{CDC.AGECDC}", "N", True)
        End If

        'NÚMERO DE REGISTRO
        If Not Nada(Nre_ini, False) Or Not Nada(Nre_fin, False) Then
            ' The NRE and SRE ranges also apply when only one bound is given. This matches the
            ' space-filling step earlier for Oracle.
            Wor = Wor & Construct(Nre_ini & ":" & Nre_fin, "NRECDC", "A", False)
            Wsel_Imp = Wsel_Imp & Construct(Nre_ini & ":" & Nre_fin, "{CDC.NRECDC}", "A", True)
        End If

        'Figura de control 1
        If Not Nada(Sre_ini, False) Or Not Nada(Sre_fin, False) Then
            Wor = Wor & Construct(Sre_ini & ":" & Sre_fin, "SRECDC", "A", False)
            Wsel_Imp = Wsel_Imp & Construct(Sre_ini & ":" & Sre_fin, "{CDC.SRECDC}", "A", True)
        End If

        'Serie
        If Not Nada(Serie, False) Then
            ' Serie "b" asks for documents with an empty series. Any other value goes through
            ' Condicion_Pipes before Construct.
            If Serie = "b" Then
                Wor = Wor & " AND SERCDC = ''"
                Wsel_Imp = Wsel_Imp & " and {CDC.SERCDC} = ''"
            Else
                Wor = Wor & Construct(Condicion_Pipes(Serie), "SERCDC", "A", False)
                Wsel_Imp = Wsel_Imp & Construct(Condicion_Pipes(Serie), "{CDC.SERCDC}", "A", True)
            End If
        End If

        'Clase Cliente
        If Not Nada(ClaCli, False) Then
            ' The client class is filtered in SQL only, and not under one company flag. Wsel_Imp
            ' gets no matching condition.
            If Not Empresa("TALTELIO") Then
                Wor = Wor & Construct(ClaCli, "CLACLI", "A", False)

            End If
        End If

        'Estados de forma de pago
        If Not Nada(Estados_fpa, False) Then
            ' Each character of Estados_fpa is one state code. For example, "AB" yields "AND
            ' EXISTS (SELECT * FROM FPA WHERE CODFPA = FPACDC AND (ESTFPA = 'A' OR ESTFPA =
            ' 'B'))". The loop starts at 2 because the first code is written before it.
            Wor = Wor & " AND EXISTS (SELECT * FROM FPA WHERE CODFPA = FPACDC AND (ESTFPA = '" & Mid(Estados_fpa, 1, 1) & "'"
            Wsel_Imp = Wsel_Imp & " and (" & Quita_and(Construct("'" & Mid(Estados_fpa, 1, 1) & "'", "{CDC.ESTFPA}", "A", True))
            For IPosCli = 2 To Len(Estados_fpa)
                Wor = Wor & " OR ESTFPA = '" & Mid(Estados_fpa, IPosCli, 1) & "'"
                Wsel_Imp = Wsel_Imp & " OR " & Quita_and(Construct("'" & Mid(Estados_fpa, IPosCli, 1) & "'", "{CDC.ESTFPA}", "A", True))
            Next IPosCli
            Wor = Wor & ")) "
            Wsel_Imp = Wsel_Imp & ")"
        End If

        If Not Nada(Clave_Fac, False) Then
            ' The invoice-key list is added to SQL only, as a pipe list on FACCLI.
            Wor = Wor & Construct(Replace(Clave_Fac, ",", "|"), "FACCLI", "A", False)
        End If

        'Orden de los documentos '
        If Tipo_Enlace = "U" Then
            'Exige campos: TIPCDC, SERCDC, FECCDC, AGECDC, FPACDC, CLICDC, NUMCDC
            If (Empresa("PIZZA") Or Doc_ini = "TIC" And Par("TICRUPDIA") = "S") AndAlso Par("ORDENENL") = "" Then
                ' Tickets split by day, or one company flag, are ordered by every field that
                ' separates one generated document from the next. This applies only when no
                ' ORDENENL order is configured.
                Wor = Wor & " ORDER BY TIPCDC, SERCDC, FECCDC, AGECDC, FPACDC, CLICDC, DIECDC, NUMCDC"
                If Empresa("MELLENIA") And Cdc_ini = "CAC" Then
                    ' Adds the AFC name and CIF after DIECDC, relying on the AFC join added for
                    ' the same flag and CAC.
                    Wor = Replace(Wor, "DIECDC,", "DIECDC, RZSAFC, CIFAFC,")
                End If
            ElseIf Forma_Enlace = "SRE" Then
                ' SRE mode groups by series reference and then by client. Any configured PROORDEN
                ' fields come before the agent.
                Wor = Wor + " ORDER BY TIPCDC, SRECDC, CLICDC, " & PROORDEN & "AGECDC, FPACDC, DCOCDC, DPPCDC, DESCDC"
            ElseIf Forma_Enlace = "DIR" Then
                If sel = "E" And Par("ENLCLIORD") = "F" Then
                    ' When ENLCLIORD is "F", FECCDC is put before NUMCDC so documents within a
                    ' group come in date order.
                    Wor = Wor & " ORDER BY CLICDC, DIECDC, TIPCDC, SERCDC, " & PROORDEN & "AGECDC, FPACDC, DCOCDC, DPPCDC, " & "DESCDC, FECCDC, NUMCDC"
                Else
                    Wor = Wor & " ORDER BY CLICDC, DIECDC, TIPCDC, SERCDC, " & PROORDEN & "AGECDC, FPACDC, DCOCDC, DPPCDC, " & "DESCDC, NUMCDC"
                End If
            Else
                If sel = "E" And Par("ENLCLIORD") = "F" Then
                    Wor = Wor & " ORDER BY " & PROORDEN & "CLICDC, TIPCDC, SERCDC, FPACDC, AGECDC, DCOCDC, DPPCDC, " & "DESCDC, FECCDC, DIECDC, NUMCDC"
                ElseIf sel = "R" Then
                    ' On the supplier side, a configured order replaces the default order entirely
                    ' once its trailing comma is removed. For example, "FECCDC," becomes "ORDER BY
                    ' FECCDC".
                    If PROORDEN <> "" Then
                        ' Quitar la última coma
                        PROORDEN = Mid(PROORDEN, 1, Len(PROORDEN) - 1)
                        Wor = Wor & " ORDER BY " & PROORDEN
                    Else
                        Wor = Wor & " ORDER BY " & PROORDEN & "CLICDC, TIPCDC, SERCDC, FPACDC, AGECDC, DCOCDC, DPPCDC, " & "DESCDC, DIECDC, FECCDC, NUMCDC"
                    End If
                Else
                    If PROORDEN <> "" Then
                        ' When linking into CFC, a configured order that names no client column
                        ' gets client, type and series put in front. For example, "FECCDC,"
                        ' becomes "CLICDC,TIPCDC,SERCDC,FECCDC". Then the final comma is removed.
                        If Cdc_fin = "CFC" And InStr(PROORDEN, "CLICDC") = 0 And InStr(PROORDEN, "CLI" & Cdc_ini) = 0 Then PROORDEN = "CLICDC,TIPCDC,SERCDC," & PROORDEN
                        PROORDEN = Mid(PROORDEN, 1, Len(PROORDEN) - 1)
                        Wor = Wor & " ORDER BY " & PROORDEN
                    Else
                        Wor = Wor & " ORDER BY CLICDC, TIPCDC, SERCDC, FPACDC, AGECDC, DCOCDC, DPPCDC, DESCDC, DIECDC, NUMCDC"
                    End If

                    ' On SQL Server, for CFC outside the listed flags, every occurrence of CLICDC
                    ' in the select, join, filters and ORDER BY becomes the invoice client when
                    ' one is set. The client range and the join to CLI then work on that invoice
                    ' client.
                    If SqlServer And Cdc_fin = "CFC" And Not Empresa("IXBERIX") And Not (Glo_FrutasVerduras And Not Empresa("BELDERIX")) And Not Empresa("CALVALIA") And Not Empresa("ALROTEC") And Not Empresa("OLIVAS") And Not Empresa("MELLENIA") And Not Empresa("DALVONO") And Not Empresa("VELRALIO") Then
                        If Cdc_fin = "CFC" And Empresa("BELRALIO") Then
                            ' Under one flag the user chooses. No is the default button, and any
                            ' answer other than Yes switches to the invoice client.
                            If MsgBox("¿Desea buscar y filtrar documentos por cliente final?", MsgBoxStyle.DefaultButton2 + MsgBoxStyle.YesNo) <> MsgBoxResult.Yes Then
                                Wor = Replace(Wor, "CLICDC", "CASE ISNULL(CLIFACCDC,0) WHEN 0 THEN CLICDC ELSE CLIFACCDC END")
                            End If
                        Else
                            Wor = Replace(Wor, "CLICDC", "CASE ISNULL(CLIFACCDC,0) WHEN 0 THEN CLICDC ELSE CLIFACCDC END")
                        End If
                    End If

                End If

                'Comprobar si la generación tiene Factura\Cliente Final, en este caso,
                'modificar el campo Cliente por el que está almacenado en el, siempre y cuándo, este Informado.

                If SqlServer And sel = "E" Then
                    ' This runs when the 413 condition, listed here with slightly fewer
                    ' exclusions, does not hold. Only an ORDER BY that starts with CLICDC changes,
                    ' so filters keep the document client. With ENLCLIORD "F" and a non-empty
                    ' PROORDEN, "BY CLICDC" is not present and nothing changes.
                    If Not (SqlServer And Cdc_fin = "CFC" And Not Empresa("IXBERIX") And Not Glo_FrutasVerduras And Not Empresa("CALVALIA") And Not Empresa("ALROTEC") And Not Empresa("OLIVAS") And Not Empresa("MELLENIA")) Then
                        If Empresa("MELLENIA") Or Empresa("BELRALIO") Then
                            ' For these two flags the document client stays as a second sort key
                            ' after the invoice client.
                            Wor = Replace(Wor, "BY CLICDC", "BY CASE ISNULL(CLIFACCDC,0) WHEN 0 THEN CLICDC ELSE CLIFACCDC END, CLICDC")
                        Else
                            Wor = Replace(Wor, "BY CLICDC", "BY CASE ISNULL(CLIFACCDC,0) WHEN 0 THEN CLICDC ELSE CLIFACCDC END")
                        End If
                    End If

                End If

            End If
        ElseIf Num_ini <> Num_fin Then 'Rango de documentos
            ' VB gives And higher precedence than Or, so this reads as client side with ENLCLIORD
            ' "F" or supplier side with ENLPROORD "F". FECCDC,NUMCDC is appended only when neither
            ' field already appears after the last ORDER BY.
            If sel = "E" And Par("ENLCLIORD") = "F" Or sel = "R" And Par("ENLPROORD") = "F" Then
                Wor = Wor & " ORDER BY TIPCDC, SERCDC, " & PROORDEN
                If InStr(Mid(Wor, InStrRev(Wor, " ORDER BY ")), "FECCDC") = 0 And InStr(Mid(Wor, InStrRev(Wor, " ORDER BY ")), "NUMCDC") = 0 Then Wor = Wor & "FECCDC,NUMCDC"
            Else
                Wor = Wor & " ORDER BY TIPCDC, SERCDC," & PROORDEN
                ' Without PROORDEN, this gives "TIPCDC, SERCDC,NUMCDC". With PROORDEN "NUMCDC,",
                ' nothing is appended.
                If InStr(Mid(Wor, InStrRev(Wor, " ORDER BY ")), "NUMCDC") = 0 Then Wor = Wor & "NUMCDC"
            End If
            Wor = Cadena(Wor)
            ' Removes a trailing comma left when PROORDEN already held the final field. For
            ' example, "TIPCDC, SERCDC,NUMCDC," loses its last comma.
            If Mid(Wor, Len(Wor), 1) = "," Then Wor = Mid(Wor, 1, Len(Wor) - 1)
        End If

        ' This substitution must come after every clause written with CDC and before the article
        ' subqueries, which use the Cdc_ini names directly. For example, with "CAC", "DCOCDC"
        ' becomes "DCOCAC".
        Wor = Replace(Wor, "CDC", Cdc_ini)
        Wsel_Imp = Replace(Wsel_Imp, "CDC", Cdc_ini)
        If sel = "R" Then
            ' On the supplier side every CLI text becomes PRO. This turns "CODCLI" into "CODPRO"
            ' and "CLICAP" into "PROCAP".
            Wor = Replace(Wor, "CLI", "PRO")
            Wsel_Imp = Replace(Wsel_Imp, "CLI", "PRO")
        End If

        ' The article and family filters are inserted by replacing "ORDER BY". When the query has
        ' none, a temporary one is appended and cut off again after the inserts.
        Dim Sin_Orden As Boolean = InStr(Wor, "ORDER BY") = 0
        If Sin_Orden Then Wor = Wor & " ORDER BY "

        If ArtIni <> "" Or ArtFin <> "" Then
            ' Keeps only headers that have a detail line whose article code is in range. The link
            ' column name is Art_Nid followed by the detail table name.
            Wor = Replace(Wor, "ORDER BY", " AND NUM" & Cdc_ini & " IN (SELECT DISTINCT " & Art_Nid & Art_Fic & " FROM " & Art_Fic & " WHERE " & Quita_and(Construct(ArtIni & ":" & ArtFin, "COD" & Art_Fic, "A", False)) & ") ORDER BY ")
        End If

        If FamIni <> "" Or FamFin <> "" Then
            ' Keeps only headers that have a detail line whose article belongs to a family in the
            ' FAMART range of ART.
            Wor = Replace(Wor, "ORDER BY", " AND NUM" & Cdc_ini & " IN (SELECT DISTINCT " & Art_Nid & Art_Fic & " FROM " & Art_Fic & " WHERE COD" & Art_Fic & " IN (SELECT CODART FROM ART WHERE " & Quita_and(Construct(FamIni & ":" & FamFin, "FAMART", "N", False)) & ") ) ORDER BY ")
        End If
        ' InStrRev finds the temporary ORDER BY at the end, and the query is cut just before it.
        If Sin_Orden Then Wor = Mid(Wor, 1, InStrRev(Wor, "ORDER BY") - 1)

        'Documentos
        '----------------------
        DsIni = Datos.Sel(Wor, "", "", False, False, "", "", False)

        ' For weighed-order control on CPC, an empty result is reported. On the label screens it
        ' appears as a message screen and sets the button-cancel flags. Elsewhere it is a MsgBox,
        ' but not while a task is running.
        If sel = "E" And (Empresa("IXBERIX") Or Glo_FrutasVerduras) And Cdc_ini = "CPC" Then
            If DsIni.Tables(0).Rows.Count = 0 Then
                If Pantalla = "U-ETI-CPC" Or Pantalla = "U-ETI-CPC2" Then
                    Abre_Pantalla("U-MENSTAC", "(FUN-ASIGNACION=TITULO|NO SE GENERARÁ EL DOCUMENTO)" _
                    & "(FUN-ASIGNACION=MENSAJE|PEDIDO INCORRECTO o NO PESADO o BULTOS POR CONFIRMAR)", True, True)
                    Cancela_Bot = True
                    Cancelando_Boton = True
                Else
                    If Not Ejecutando_Tarea Then
                        MsgBox("AVISO: PEDIDO INCORRECTO o NO PESADO o BULTOS POR CONFIRMAR")
                    End If
                End If
            End If
        End If

        ' Comprobar cajas en la cinta antes de servir el albarán
        If sel = "E" And Empresa("BELDERIX") And Cdc_ini = "CPC" Then
            If DsIni.Tables(0).Rows.Count <> 0 Then
                ' Only the first selected order is checked against the box belt. If that order has
                ' open boxes, the same query is rerun with "1=0 AND" after WHERE, so DsIni keeps
                ' its columns but has no rows.
                DsAux = Datos.Sel("SELECT CODCINCAJ FROM CINCAJ WHERE PEDCINCAJ = " & DsIni.Tables(0).Rows(0)("NUMCPC") & " AND ESTCINCAJ <> 'X'", "", "", False, False, "", "", False)
                If DsAux.Tables(0).Rows.Count > 0 Then
                    DsIni = Datos.Sel(Replace(Wor, " WHERE ", " WHERE 1=0 AND "), "", "", False, False, "", "", False)
                    Abre_Pantalla("U-MENSTAC", "(FUN-ASIGNACION=TITULO|NO SE GENERARÁ EL DOCUMENTO)" _
                      & "(FUN-ASIGNACION=MENSAJE|Hay cajas en la cinta que no han salido todavía. No se puede hacer el albarán)", True, True)
                    Cancela_Bot = True
                    Cancelando_Boton = True
                End If
            End If
        End If

        ' Without a result table, the columns and checks below are skipped.
        If DsIni.Tables.Count = 0 Then GoTo FinEnlaceDoc_Sel
        If sel = "E" Then
            If Par("ENLAVIDIE") = "S" Then
                If DsIni.Tables(0).Rows.Count > 1 Then
                    ' When ENLAVIDIE is "S" and several documents are selected, the text of Wor
                    ' between FROM and ORDER BY is reused to count distinct delivery addresses.
                    ' This only warns and keeps the rows. Without an ORDER BY after FROM, no check
                    ' is made.
                    IPosCli = InStr(Wor, "FROM", CompareMethod.Binary)
                    If IPosCli > 0 Then
                        IPosPro = InStr(Wor, "ORDER BY", CompareMethod.Binary)
                        If IPosPro > IPosCli Then
                            DsAux = Datos.Sel("SELECT DISTINCT (DIE" & Cdc_ini & ") " & Mid(Wor, IPosCli, IPosPro - IPosCli), "", "", False, False, "", "", False)
                            If DsAux.Tables(0).Rows.Count > 1 Then
                                MsgBox("*** AVISO *** Existen " & DsAux.Tables(0).Rows.Count & " diferentes direcciones de envío en los documentos seleccionados", MsgBoxStyle.Information)
                            End If
                        End If
                    End If
                End If
            End If
        End If

        ' Panta_Enlace is true when the current screen has the GENDOC1 text and both buttons. It
        ' is passed on to the lock check.
        If Existe_Texto("GENDOC1") And Existe_Boton("ACEPTAR") And Existe_Boton("HER-SAL") Then
            Panta_Enlace = True
        Else
            Panta_Enlace = False
        End If

        'comporbar si alguna de las cabecéras es bloqueada revisar bloqueos activos
        If Check_Blq Then
            ' The lock check may remove rows from DsIni. If none remain, the method ends without
            ' adding columns.
            Check_Bloqueados_Enlace(Cdc_ini, Tip_ini, Panta_Enlace, DsIni)
            If DsIni.Tables(0).Rows.Count = 0 Then GoTo FinEnlaceDoc_Sel
        End If

        'Columna de selección
        Facturar = New DataColumn()
        Facturar.DataType = System.Type.GetType("System.String")
        Facturar.ColumnName = "SEL"
        ' In manual mode, rows start unselected ("N"). Otherwise every row starts selected ("S").
        If Man_Aut = "M" Then
            Facturar.DefaultValue = "N"
        Else
            Facturar.DefaultValue = "S"
        End If
        DsIni.Tables(0).Columns.Add(Facturar)

        'No se permite generar el albarán si hay líneas con peso o precio 0
        Facturar_varios = False
        Facturar = New DataColumn()
        Facturar.DataType = System.Type.GetType("System.String")
        ' DATOS gathers per-row notes shown next to each document. The loop below builds it by
        ' appending text.
        Facturar.ColumnName = "DATOS"
        Facturar.DefaultValue = ""
        DsIni.Tables(0).Columns.Add(Facturar)
        ' Rows to drop are collected here and removed after the loop, because removing them inside
        ' For Each over Rows would break the enumeration.
        Dim Quitar As New System.Collections.Generic.List(Of DataRow)

SiguientePrep:
        For Each row In DsIni.Tables(0).Rows

            If sel = "E" Then
                If Cdc_ini = "CPC" Then
                    If Glo_FrutasVerduras Then
                        If Par("CTRPESPRE") = "S" Then
                            Datos_Aux = ""
                            ' Lists order lines that are not containers, not fully discounted, not
                            ' in warehouse 3 and still marked for weighing. These are kilo lines
                            ' with a missing weight, missing A_PESNDPC, or zero price or total,
                            ' and unit lines with a quantity but zero price or total.
                            DsAux2 = Datos.Sel("SELECT LINDPC, CODDPC, DESDPC, PREDPC, DT1DPC, TOTDPC " _
                                & "FROM DPC LEFT OUTER JOIN ENVA ON CODDPC = CODENVA " _
                                & "WHERE CODENVA IS NULL" _
                                & " AND ISNULL(A_PESOKDPC,'S') = 'S'" _
                                & " AND ISNULL(TEXDPC,'') <> 'ENVASE'" _
                                & " AND DT1DPC <> 100" _
                                & " AND ALMDPC <> 3" _
                                & " AND " _
                                & "                        (    (KOUDPC = 'K' AND ((ISNULL(PESDPC,0) = 0 OR ISNULL(A_PESNDPC,0) = 0) OR (PREDPC = 0 OR TOTDPC = 0))) OR " _
                                & "                             (KOUDPC = 'U' AND CANDPC <> 0 AND (PREDPC = 0 OR TOTDPC = 0)) )" _
                                & " AND DOCDPC = '" & row("DOCCPC") & "' AND TIPDPC = '" & row("TIPCPC") & "' AND CDCDPC = " & row("NUMCPC"), "", "", False, False, "", "", False)
                            If DsAux2.Tables(0).Rows.Count > 0 Then
                                For Each rowe In DsAux2.Tables(0).Rows
                                    wPreparado = True
                                    ' A line with a price and a discount below 100 is excused when
                                    ' a DPCPREP record exists for its line number. Lines with a
                                    ' zero price are always listed.
                                    If rowe("PREDPC") <> 0 And rowe("DT1DPC") <> 100 Then
                                        DsAux = Datos.Sel("SELECT TOP 1 LLLDPCPREP FROM DPCPREP WHERE DOCDPCPREP = '" & row("DOCCPC") & "'" _
                                            & " AND TIPDPCPREP = '" & row("TIPCPC") & "'" _
                                            & " AND NUMDPCPREP = " & row("NUMCPC") _
                                            & " AND LLLDPCPREP = " & rowe("LINDPC"), "", "", False, False, "", "", False)
                                        If DsAux.Tables(0).Rows.Count > 0 Then wPreparado = False
                                    End If
                                    If wPreparado Then
                                        If Datos_Aux = "" Then
                                            Datos_Aux = "# " & row("NUMCPC") & " Artículos que no tienen correcto su peso o precio #" & vbCrLf & vbCrLf
                                        End If
                                        Datos_Aux = Datos_Aux & rowe("CODDPC") & "-" & rowe("DESDPC") & vbCrLf
                                    End If
                                Next
                                ' Any listed line puts text in Datos_Aux. The order is then shown,
                                ' queued for removal, and skips the rest of the loop body.
                                If Len(Datos_Aux) > 1 Then
                                    Datos_Aux = Datos_Aux & vbCrLf & "***** NO SE PERMITE EL ENLACE *****"
                                    MsgBox(Datos_Aux)
                                    Quitar.Add(row)
                                    Continue For
                                End If
                            End If

                            'Líneas con Precios y 0 Unidades por Pasos Previos
                            DsAux2 = Datos.Sel("SELECT LINDPC, CODDPC, DESDPC, PREDPC, DT1DPC, TOTDPC " _
                                & "FROM DPC INNER JOIN DPCPREP" _
                                & " ON DOCDPC = DOCDPCPREP AND TIPDPC = TIPDPCPREP AND CDCDPC = NUMDPCPREP" _
                                & " AND LINDPC = LLLDPCPREP AND PESDPCPREP < 0 " _
                                & " AND DOCDPC = '" & row("DOCCPC") & "' AND TIPDPC = '" & row("TIPCPC") & "' AND CDCDPC = " & row("NUMCPC"), "", "", False, False, "", "", False)
                            If DsAux2.Tables(0).Rows.Count > 0 Then
                                For Each rowe In DsAux2.Tables(0).Rows
                                    wPreparado = True
                                    If wPreparado Then
                                        If Datos_Aux = "" Then
                                            Datos_Aux = "# Artículos que no tienen correcto su peso o precio #" & vbCrLf & vbCrLf
                                        End If
                                        Datos_Aux = Datos_Aux & rowe("CODDPC") & "-" & rowe("DESDPC") & vbCrLf
                                    End If
                                Next
                                If Len(Datos_Aux) > 1 Then
                                    Datos_Aux = Datos_Aux & vbCrLf & "***** NO SE PERMITE EL ENLACE *****"
                                    MsgBox(Datos_Aux)
                                    Quitar.Add(row)
                                    Continue For
                                End If
                            End If
                        End If

                        ' Mode "A" runs the same line check without the A_PESNDPC condition. It
                        ' only warns, and the order stays in the selection.
                        If Par("CTRPESPRE") = "A" Then
                            Datos_Aux = ""
                            DsAux2 = Datos.Sel("SELECT LINDPC, CODDPC, DESDPC, PREDPC, DT1DPC, TOTDPC " _
                                & "FROM DPC LEFT OUTER JOIN ENVA ON CODDPC = CODENVA " _
                                & "WHERE CODENVA IS NULL" _
                                & " AND ISNULL(A_PESOKDPC,'S') = 'S'" _
                                & " AND ISNULL(TEXDPC,'') <> 'ENVASE'" _
                                & " AND DT1DPC <> 100" _
                                & " AND ALMDPC <> 3" _
                                & " AND " _
                                & "                        (    (KOUDPC = 'K' AND ( (ISNULL(PESDPC,0) = 0) OR (PREDPC = 0 OR TOTDPC = 0))) OR " _
                                & "                             (KOUDPC = 'U' AND CANDPC <> 0 AND (PREDPC = 0 OR TOTDPC = 0)) )" _
                                & " AND DOCDPC = '" & row("DOCCPC") & "' AND TIPDPC = '" & row("TIPCPC") & "' AND CDCDPC = " & row("NUMCPC"), "", "", False, False, "", "", False)
                            If DsAux2.Tables(0).Rows.Count > 0 Then
                                For Each rowe In DsAux2.Tables(0).Rows
                                    wPreparado = True
                                    If rowe("PREDPC") <> 0 And rowe("DT1DPC") <> 100 Then
                                        DsAux = Datos.Sel("SELECT TOP 1 LLLDPCPREP FROM DPCPREP WHERE DOCDPCPREP = '" & row("DOCCPC") & "'" _
                                            & " AND TIPDPCPREP = '" & row("TIPCPC") & "'" _
                                            & " AND NUMDPCPREP = " & row("NUMCPC") _
                                            & " AND LLLDPCPREP = " & rowe("LINDPC"), "", "", False, False, "", "", False)
                                        If DsAux.Tables(0).Rows.Count > 0 Then wPreparado = False
                                    End If
                                    If wPreparado Then
                                        If Datos_Aux = "" Then
                                            Datos_Aux = "# " & row("NUMCPC") & " Artículos que no tienen correcto su peso o precio #" & vbCrLf & vbCrLf
                                        End If
                                        Datos_Aux = Datos_Aux & rowe("CODDPC") & "-" & rowe("DESDPC") & vbCrLf
                                    End If
                                Next
                                If Len(Datos_Aux) > 1 Then
                                    Datos_Aux = Datos_Aux & vbCrLf & "***** AVISO IMPORTANTE *****"
                                    MsgBox(Datos_Aux)
                                End If
                            End If
                        End If
                    End If

                    'No deben servirse pedidos que tengan albaranes
                    'previamente confirmados en la misma fecha y ubicación
                    If Pantalla <> "U-CINTA" Then
                        ' Outside the belt screen, an order with a location is dropped when any
                        ' CAC albaran exists for the same date and location.
                        If Not Nada(row("UBICPC"), True) Then
                            DsAux2 = Datos.Sel("SELECT FECCAC, NUMCAC, UBICAC FROM CAC WHERE FECCAC = '" & row("FECCPC") & "'" _
                                & " AND UBICAC = " & row("UBICPC"), "", "", False, False, "", "", False)
                            If DsAux2.Tables(0).Rows.Count > 0 Then
                                MsgBox("AVISO: No puede enlazar el pedido porque existe el albarán " & vbCrLf _
                                    & DsAux2.Tables(0).Rows(0)("NUMCAC") & " de fecha " & DsAux2.Tables(0).Rows(0)("FECCAC") _
                                    & " en la ubicación " & DsAux2.Tables(0).Rows(0)("UBICAC") & vbCrLf _
                                    & "Debe borrar el albarán para poder servir el pedido" & vbCrLf _
                                    & "Compruebe pesos del pedido después de borrar el albarán de ubicación " & row("UBICPC"))
                                Quitar.Add(row)
                                Continue For
                            End If
                        End If
                    End If
                End If

                If SqlServer Then
                    ' On SQL Server, a set invoice-to client is noted in DATOS.
                    If Not Nada(row("CLIFAC" & Cdc_ini), True) Then
                        row("DATOS") = row("DATOS") & " Facturar a " & row("CLIFAC" & Cdc_ini)
                    End If
                End If

                If Par("PABCLI") = "S" Or Par("PABENVIS") = "S" Then
                    ' Appends the PAB percentage, formatted through mk_edit with format "2".
                    row("DATOS") = row("DATOS") & mk_edit("2", Valor_00(row("PAB" & Cdc_ini)), True) & "%" & "   "
                End If

                If Empresa("CELDA") Or Empresa("BRASADEX") Or Empresa("MELRILIX") Then
                    If Not Nada(row("AVI" & Cdc_ini), False) Then
                        ' Appends at most the first 10 characters of the AVI field.
                        row("DATOS") = row("DATOS") & "A:" & Mid(row("AVI" & Cdc_ini), 1, 10)
                    End If
                End If

                ' For a client whose CIF is "VARIOS", the AFC business name of this document is
                ' appended when one exists.
                If Cadena(row("CIFCLI")) = "VARIOS" Then
                    Facturar_varios = True
                    DsAux = Datos.Sel("SELECT RZSAFC FROM AFC WHERE DOCAFC = '" & row("DOC" & Cdc_ini) & "'" _
                        & " AND TIPAFC = '" & row("TIP" & Cdc_ini) & "'" _
                        & " AND NUMAFC = " & row("NUM" & Cdc_ini), "", "", False, False, "", "", False)
                    If DsAux.Tables(0).Rows.Count > 0 Then row("DATOS") = row("DATOS") & DsAux.Tables(0).Rows(0)("RZSAFC") & "   "
                End If
                ' Every client-side row ends its notes with the document state.
                row("DATOS") = row("DATOS") & " Est.: " & row("EST" & Cdc_ini)
            End If
            '---
            If Mid(row("DOC" & (Cdc_ini)), 1, 2) = "TI" And sel = "E" And Not Empresa("CYRIRIO") Then
                'Indicar el importe pendiente de cobro de los tickets
                DsAux = Datos.Sel("SELECT SUM(DBO.FN_FAL(IMPCAR,PAGCAR,SGACAR,GASCAR)) FROM CAR WHERE DOCCAR = '" & row("DOC" & Cdc_ini) _
                    & "' AND TIPCAR = '" & row("TIP" & Cdc_ini) _
                    & "' AND CDCCAR = " & row("NUM" & Cdc_ini), "", "", False, False, "", "", False)
                ' For ticket documents, the pending amount is the sum of DBO.FN_FAL over the CAR
                ' rows of that ticket. It is shown only when it is not zero.
                If (Valor(DsAux.Tables(0).Rows(0)(0)) <> 0) Then
                    row("DATOS") = row("DATOS") & "### Pendiente " & mk_edit("1", CStr(DsAux.Tables(0).Rows(0)(0)), False) & "€ ###"
                End If
            End If
            '---
            If sel = "R" Then
                ' Supplier-side rows show BI, formatted through mk_edit.
                row("DATOS") = row("DATOS") & " BI: " & mk_edit("1", row("BAI" & Cdc_ini), False)
            End If
        Next
        For Each row In Quitar
            ' Removal happens only now that the loop has finished. Removed rows never reach the
            ' caller's grid.
            DsIni.Tables(0).Rows.Remove(row)
        Next
' Every early exit lands here. Wsel_Imp is already set, and DsIni holds whatever state it had
' reached.
FinEnlaceDoc_Sel:
    End Sub

End Class
