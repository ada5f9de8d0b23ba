' Builds the Crystal Reports on-screen preview for the listing chosen in the form, and handles the
' form's tab, button and check-box events around it. The preview either reuses a report already
' held by Rpts_Ram_Cargado or loads the .RPT file and applies that listing's CFGLIS row:
' visibility, printer, paper, orientation, margins and copies. It then gives the report to the
' CrPanta viewer with a selection formula built from Condiciones. Condiciones comes from
' Actualiza_Condiciones, and Formulas is rebuilt by LLena_Formulas, so both must be current before
' a preview reads them.
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared

Partial Public Class FR_IMPRIMIR
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Everything is shown through CrPanta; only the .RPT path loads, configures and caches a new
    ''' ReportDocument through Rpts_Ram_Añade.
    ''' </summary>
    Private Sub Sql_CR_Vista_Previa()
        Dim Rp As New ReportDocument
        Dim Err_ As Exception
        Dim RptCarg As Short
        Dim CFGLIS As String
        ' Inside this method this local string hides the form's Copias text box used elsewhere.
        Dim Copias As String
        Dim i As Short
        Dim Rgos As DataRow()
        Dim Fld As DatabaseFieldDefinition

        ' An empty listing name leaves the viewer untouched.
        If Listado.Text = "" Then Exit Sub

        ' Only names containing ".RPT" are previewed here; other formats get a message pointing to
        ' the RB tab.
        If InStr(Listado.Text, ".RPT") = 0 Then
            MsgBox("Este listado no está en formato CRYSTAL REPORTS" + vbCrLf + vbCrLf + "Pinche en la pestaña Vista Previa RB")
            Exit Sub
        End If

        ' The cache is consulted only when View_Change_Loc is empty; otherwise RptCarg keeps its
        ' default 0, so the file is reloaded and reconnected to that location.
        If View_Change_Loc = "" Then RptCarg = Rpts_Ram_Cargado(Listado.Text)

        ' A cached report keeps the printer and paper settings it got when first loaded; only its
        ' record selection is cleared and refreshed, and its formulas are reapplied so earlier
        ' values don't carry over.
        If RptCarg > 0 Then
            Rp = Rpts(RptCarg)
            Rp.RecordSelectionFormula = ""
            Rp.Refresh()
            Carga_Formulas_RPT(Rp, Formulas, Cond_Adic)
        Else
            Cursor.Current = Cursors.WaitCursor
            Try
                ' OpenReportByTempCopy opens a temporary copy rather than the .RPT file itself; a
                ' load failure shows the exception and stops the preview.
                Rp.Load(Listado.Text, OpenReportMethod.OpenReportByTempCopy)
            Catch ex As System.Exception
                Err_ = ex
                MsgBox(Err_.ToString)
                Exit Sub
            End Try
            Carga_Formulas_RPT(Rp, Formulas, Cond_Adic)
            Conecta_Servidor(Rp, View_Change_Loc)

            ' The report's own printer is kept unless the Impresora box has a value, which
            ' Busca_Impresora resolves.
            If Not Nada(Impresora.Text, False) Then
                Rp.PrintOptions.PrinterName = Busca_Impresora(Impresora.Text)
            End If

            Añade_Cfglis(Listado.Text)
            ' Single quotes in the file name are doubled so the DataTable filter string stays
            ' valid; only the first matching row is read.
            Rgos = Ds_Lis.Tables(0).Select("NOMCFGLIS = '" + Replace(Nombre_Fichero(Listado.Text), "'", "''") + "'")
            CFGLIS = ""

            ' A listing marked "N" is closed before leaving, so it never reaches the cache.
            If Cadena(Rgos(0).Item("VISCFGLIS")) = "N" Then
                MsgBox("Tiene desactivada la visualización de este listado.")
                Rp.Close()
                Exit Sub
            End If
            CFGLIS = Cadena(Rgos(0).Item("CONCFGLIS"))
            ' Papel 0 keeps the report's paper size, -1 forces DefaultPaperSize, and any other
            ' number is applied as a PaperSize value.
            Dim Papel As Short = Valor(Rgos(0).Item("PAPCFGLIS"))

            ' When Glo_PideImpresora is set the stored paper type is offered as the InputBox
            ' default and the typed text goes through Valor.
            If Glo_PideImpresora Then
                Papel = Valor(InputBox("TIPO DE PAPEL 0,1,2,3,....", "TIPO DE PAPEL 0,1,2,3,....", Papel))
            End If

            If Papel = 0 Then
            ElseIf Papel = -1 Then
                Rp.PrintOptions.PaperSize = PaperSize.DefaultPaperSize
            Else
                Rp.PrintOptions.PaperSize = Papel
            End If

            If Glo_PideImpresora Then MsgBox("Impresora elegida:" + Rp.PrintOptions.PrinterName.ToString + vbCrLf + "Papel elegido:" + Rp.PrintOptions.PaperSize.ToString)

            ' An orientation of 0 keeps the orientation saved in the report.
            If Valor(Rgos(0).Item("ORICFGLIS")) <> 0 Then Rp.PrintOptions.PaperOrientation = Valor(Rgos(0).Item("ORICFGLIS"))

            ' If any one margin is non-zero, all four are applied; e.g. left 500 with the rest 0
            ' sets right, top and bottom to 0 as well.
            If Valor(Rgos(0).Item("MIZCFGLIS")) <> 0 Or
                Valor(Rgos(0).Item("MDECFGLIS")) <> 0 Or
                Valor(Rgos(0).Item("MSUCFGLIS")) <> 0 Or
                Valor(Rgos(0).Item("MINCFGLIS")) <> 0 Then
                ' PageMargins is a structure, so the With block fills a ready value without New.
                Dim Margenes As PageMargins
                With Margenes
                    .leftMargin = Valor(Rgos(0).Item("MIZCFGLIS"))
                    .rightMargin = Valor(Rgos(0).Item("MDECFGLIS"))
                    .topMargin = Valor(Rgos(0).Item("MSUCFGLIS"))
                    .bottomMargin = Valor(Rgos(0).Item("MINCFGLIS"))
                End With
                Rp.PrintOptions.ApplyPageMargins(Margenes)
            End If

            Copias = Cadena(Rgos(0).Item("COPCFGLIS"))
            ' The configured report is stored with its CFGLIS string and copy count so later
            ' previews take the cached branch.
            Rpts_Ram_Añade(Rp, CFGLIS, Copias)
            Cursor.Current = Cursors.Arrow
        End If

        ' The sort field is looked up table by table and the first table whose lookup returns a
        ' field is used; it replaces the report's first sort field, so a report with no default
        ' sort cannot be reordered.
        If Not Nada(Ordenacion, False) Then

            Fld = Nothing

            For i = 0 To Rp.Database.Tables.Count - 1
                Fld = Rp.Database.Tables(i).Fields(Ordenacion)
                If Not IsNothing(Fld) Then Exit For
            Next

            If Not IsNothing(Fld) Then
                If Rp.DataDefinition.SortFields.Count = 0 Then
                    MsgBox("AVISO: No existe una ordenación por defecto. Los registros no se ordenarán")
                Else
                    Rp.DataDefinition.SortFields(0).Field = Fld
                End If
            Else
                MsgBox("AVISO: Campo " + Ordenacion + " no encontrado en listado " + Rp.Name)
            End If
        End If

        ' XML listings take their rows from Ds_Comun in memory; a SetDataSource error is shown but
        ' the preview continues.
        If Listado_Es_Xml(Listado.Text) Then
            If Ds_Comun Is Nothing Then
                MsgBox("No hay datos para mostrar. Vuelva a obtener el listado.")
                Exit Sub
            End If
            Try
                Rp.SetDataSource(Ds_Comun)
            Catch ex As System.Exception
                Err_ = ex
                MsgBox(Err_.ToString)
            End Try


            Dim _subReport As New ReportDocument
            Dim _reportDefinition As Sections = Rp.ReportDefinition.Sections
            Dim _sectionContainsSubreport As ReportObjects


            ' Subreports do not receive the main report's data source, so every section is scanned
            ' and each subreport found is given Ds_Comun too.
            For Each s As Section In _reportDefinition

                _sectionContainsSubreport = s.ReportObjects

                For Each reportObj As ReportObject In _sectionContainsSubreport

                    If reportObj.Kind = ReportObjectKind.SubreportObject Then

                        Dim _subReportObj As SubreportObject = CType(reportObj, SubreportObject)

                        Dim _reportDoc As ReportDocument = _subReportObj.OpenSubreport(_subReportObj.SubreportName)

                        _reportDoc.SetDataSource(Ds_Comun)

                    End If
                Next
            Next
            Conecta_Servidor(Rp, View_Change_Loc)

            ' The viewer formula is cleared before the new source is set; if it still holds one
            ' afterwards it becomes "(old) AND (Condiciones)", otherwise Condiciones is used
            ' alone.
            CrPanta.SelectionFormula = ""
            CrPanta.ReportSource = Rp

            If Not Nada(CrPanta.SelectionFormula, False) Then
                If Condiciones <> "" Then
                    CrPanta.SelectionFormula = "(" & CrPanta.SelectionFormula & ") AND (" & Condiciones & ")"
                End If
            Else
                CrPanta.SelectionFormula = Condiciones
            End If

            ' Cond_Adic is added only for XML listings and is appended with no separator, so it
            ' must carry its own connector.
            CrPanta.SelectionFormula = CrPanta.SelectionFormula & Cond_Adic

        Else
            CrPanta.SelectionFormula = ""
            CrPanta.ReportSource = Rp

            If Not Nada(CrPanta.SelectionFormula, False) Then
                If Condiciones <> "" Then
                    CrPanta.SelectionFormula = "(" & CrPanta.SelectionFormula & ") AND (" & Condiciones & ")"
                End If
            Else
                CrPanta.SelectionFormula = Condiciones
            End If
        End If

        ' Either company flag gives the OPERADOR user 100 percent zoom; everyone else gets
        ' Zoom(1), the viewer's page-width fit.
        If ((Empresa("NORDEDEX")) Or Empresa("RENRARIX")) And Glo_Usu = "OPERADOR" Then
            CrPanta.Zoom(100)
        Else
            CrPanta.Zoom(1)
        End If

        ' With PELVIVIA, a DESCFGLIS containing "ZOOM" sets the zoom from the four characters
        ' starting five after the Z; e.g. "Ventas ZOOM 80" has Z at 8, so Mid from 13 gives "80".
        If Empresa("PELVIVIA") Then
            Rgos = Ds_Lis.Tables(0).Select("NOMCFGLIS = '" + Replace(Nombre_Fichero(Listado.Text), "'", "''") + "'")
            If InStr(Cadena(Rgos(0).Item("DESCFGLIS")), "ZOOM") > 0 Then
                CrPanta.Zoom(Mid(Cadena(Rgos(0).Item("DESCFGLIS")), InStr(Cadena(Rgos(0).Item("DESCFGLIS")), "ZOOM") + 5, 4))
            End If
        End If

        CrPanta.DisplayToolbar = True

    End Sub

    ''' <summary>
    ''' Tab 0 returns to the listing grid, tab 1 shows the Crystal preview, tab 2 clears
    ''' Permite_CambiarTab before the RDL preview, and tab 3 prepares export and fills the sort
    ''' list.
    ''' </summary>
    Private Sub Tab1_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Tab1.SelectedIndexChanged

        If Tab1.SelectedIndex = 0 Then
            LisCtr.Focus()
            If ListadosTabla.Rows.Count > 0 Then
                ' With rows present and no current row, the first row is selected.
                If Listados.CurrentRowIndex = -1 Then Listados.CurrentRowIndex = 0
                Listados.Select(Listados.CurrentRowIndex)
            End If
        End If

        If Tab1.SelectedIndex = 1 Then
            CR_Vista_Previa()
        End If

        If Tab1.SelectedIndex = 2 Then
            Permite_CambiarTab = False

            RDL_Vista_Previa()
        End If

        If Tab1.SelectedIndex = 3 Then

            Tab1.Focus()

            Poner_Fic_Exportar()

            ' The sort list is built once; Ordenacion_Ok stays set until something clears it, and
            ' Ordenacion is reset so no stale field is applied.
            If Ordenacion_Ok = False Then
                Orden.Items.Clear()
                Ordenacion = ""
                Dim ExRpt As Short

                ' A cached report is read directly; otherwise the file is loaded only to read its
                ' fields and is closed afterwards.
                ExRpt = Rpts_Ram_Cargado(Listado.Text)
                Dim n As Short 'contador
                Dim NomCampoNuevo As String

                If ExRpt > 0 Then
                    ' Fields are offered only when the report has no groups, so a grouped report
                    ' leaves the list empty.
                    If Rpts(ExRpt).DataDefinition.Groups.Count = 0 Then
                        For n = 0 To Rpts(ExRpt).Database.Tables.Count - 1
                            For Each fd As FieldDefinition In Rpts(ExRpt).Database.Tables(n).Fields
                                NomCampoNuevo = UCase(fd.Name)
                                ' Each entry is "NAME; description" from DsCOL, e.g. field CODART
                                ' with TXTCOL "Código" gives "CODART; Código", and a field with no
                                ' DsCOL row gives "CODART; ". Fields described as "NO USADO" are
                                ' skipped.
                                Dim rgosCol As DataRow() = DsCOL.Tables(0).Select("NOMCOL='" & NomCampoNuevo & "'")
                                If UBound(rgosCol) <> -1 Then
                                    If UCase(rgosCol(0)("TXTCOL")) = "NO USADO" Then Continue For
                                    NomCampoNuevo = NomCampoNuevo & "; " & rgosCol(0)("TXTCOL")
                                Else
                                    NomCampoNuevo = NomCampoNuevo & "; "
                                End If
                                Orden.Items.Add(NomCampoNuevo)
                            Next
                        Next
                    End If
                Else
                    If Existe_fic(Listado.Text, True) = True Then
                        ' Leaving here keeps Ordenacion_Ok false, so the next visit to the tab
                        ' tries again.
                        If InStr(Listado.Text, ".RPT") = 0 Then
                            Exit Sub
                        End If
                        Cursor.Current = Cursors.WaitCursor
                        Dim Rp As New ReportDocument
                        Rp.Load(Listado.Text, OpenReportMethod.OpenReportByTempCopy)
                        If Rp.DataDefinition.Groups.Count = 0 Then
                            For n = 0 To Rp.Database.Tables.Count - 1
                                For Each fd As FieldDefinition In Rp.Database.Tables(n).Fields
                                    NomCampoNuevo = UCase(fd.Name)
                                    Dim rgosCol As DataRow() = DsCOL.Tables(0).Select("NOMCOL='" & NomCampoNuevo & "'")
                                    If UBound(rgosCol) <> -1 Then
                                        If UCase(rgosCol(0)("TXTCOL")) = "NO USADO" Then Continue For
                                        NomCampoNuevo = NomCampoNuevo & "; " & rgosCol(0)("TXTCOL")
                                    Else
                                        NomCampoNuevo = NomCampoNuevo & "; "
                                    End If
                                    Orden.Items.Add(NomCampoNuevo)
                                Next
                            Next
                        End If
                        Rp.Close()
                        Cursor.Current = Cursors.Arrow
                    End If
                End If
                Ordenacion_Ok = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' RDL listings use the SQL form of the global conditions and the rest use the Crystal form; a
    ''' fixed condition is appended after a space and the result passed to Quita_and, while an empty
    ''' one leaves the globals unchanged.
    ''' </summary>
    Private Sub Actualiza_Condiciones(ByVal Condicion_Fija As String)
        Dim Cnds As String

        If InStr(Listado.Text, ".RDL") > 0 Then
            Cnds = Condiciones_Glo_Sql
        Else
            Cnds = Condiciones_Glo
        End If

        If Not Nada(Condicion_Fija, False) Then
            Condiciones = Quita_and(Cnds + " " + Condicion_Fija)
        Else
            Condiciones = Cnds
        End If
    End Sub


    ''' <summary>
    ''' Copies come from grid column 4 when non-zero, else from Copias_Llamada, else the box keeps
    ''' its value; a result of 0 becomes "1".
    ''' </summary>
    Private Sub Listados_CurrentCellChanged(sender As Object, e As EventArgs)
        Listado.Text = Cadena(Listados.Item(Listados.CurrentRowIndex, 0))
        ' The " #" marker is removed so the name matches the file on disk.
        Listado.Text = Replace(Listado.Text, " #", "")
        Impresora.Text = Cadena(Listados.Item(Listados.CurrentRowIndex, 2))


        Dim Cnds As String = Cadena(Listados.Item(Listados.CurrentRowIndex, 3))
        Actualiza_Condiciones(Cnds)


        Dim Copi As String = Copias.Text
        Dim TxtIni As String = PagIni.Text
        Dim TxtFin As String = PagIni.Text
        If Valor(Cadena(Listados.Item(Listados.CurrentRowIndex, 4))) <> 0 Then
            Copias.Text = Cadena(Listados.Item(Listados.CurrentRowIndex, 4))
        ElseIf Copias_Llamada <> "" Then
            Copias.Text = Copias_Llamada
        Else
            Copias.Text = Copi
        End If
        If Valor(Copias.Text) = 0 Then Copias.Text = "1"
    End Sub

    ''' <summary>
    ''' Both print buttons go through Imprime_Y_Sal; ImprimirSalir passes True where this one passes
    ''' False.
    ''' </summary>
    Private Sub Imprimir_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Imprimir.Click
        Imprime_Y_Sal(False, Pantalla)
    End Sub

    Private Sub AsignarImp_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles AsignarImp.Click
        ' No is the default button, so pressing Enter cancels.
        If MsgBoxResult.Yes = MsgBox("¿Deseas especificar impresora o cambiar descripción para el usuario " + Glo_Usu + " ?", MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2) Then
            Cambiar_CfgLis(Glo_Usu)
        End If
    End Sub

    Private Sub AsignarImp_Xtodos_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles AsignarImp_Xtodos.Click
        If MsgBoxResult.Yes = MsgBox("¿Deseas especificar impresora o cambiar descripción para XTODOS los usuarios ?", MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2) Then
            Cambiar_CfgLis("XTODOS")
        End If
    End Sub

    ''' <summary>
    ''' Makes sure a CFGLIS row exists for this user and listing, then opens M-CFGLIS scripted to
    ''' find and edit it.
    ''' </summary>
    Private Sub Cambiar_CfgLis(ByVal Usu As String)
        Dim UsuSql As String = Replace(Usu, "'", "''")
        Dim NomSql As String = Replace(Nombre_Fichero(Listado.Text), "'", "''")
        Dim SelCfg As String = "SELECT * FROM CFGLIS WHERE USUCFGLIS = '" + UsuSql + "' AND NOMCFGLIS = '" + NomSql + "'"
        Dim OrdSCF As String = ""
        Dim AgrSCF As String = ""
        Dim DistSCF As Boolean = False
        Dim DsCfg As DataSet = Sel(SelCfg, OrdSCF, AgrSCF, DistSCF, False, "", "", False)
        Dim Desc As String

        ' A new row copies its description from the XTODOS row when there is one; it starts with a
        ' blank printer, 0 copies and visibility 'S'.
        If DsCfg.Tables(0).Rows.Count = 0 Then

            Dim SelCfg2 As String = "SELECT * FROM CFGLIS WHERE USUCFGLIS = 'XTODOS' AND NOMCFGLIS = '" + NomSql + "'"
            Dim DsCfg2 As DataSet = Sel(SelCfg2, "", "", False, False, "", "", False)

            If DsCfg2.Tables(0).Rows.Count > 0 Then
                Desc = DsCfg2.Tables(0).Rows(0).Item("DESCFGLIS")
            Else
                Desc = " "
            End If

            ' A description that Nada treats as empty is stored as "Sin descripción".
            If Nada(Desc, False) Then Desc = "Sin descripción"

            Dim InsCfg As String = "INSERT INTO CFGLIS " +
                                   "(USUCFGLIS, NOMCFGLIS, IMPCFGLIS, COPCFGLIS, POICFGLIS, DESCFGLIS, VISCFGLIS) VALUES " +
                                   "('" + UsuSql + "','" + NomSql + "',' ',0,' ','" + Replace(Desc, "'", "''") + "','S')"
            Sql(InsCfg, "", False, True)
        End If

        ' The action script is carried out by the opened screen in order: search, fill user and
        ' listing name, accept, modify, switch to tab 2, refresh and focus the description.
        Comm_Pantalla_Acciones = "(BOT-HER-BUS)" _
                               & "(FUN-ASIGNACION=USUCFGLIS|" + Usu + ")" _
                               & "(FUN-ASIGNACION=NOMCFGLIS|" + Nombre_Fichero(Listado.Text) + ")" _
                               & "(BOT-HER-ACE)" _
                               & "(BOT-HER-MOD)" _
                               & "(FUN-ACTIVA-TAB=2)" _
                               & "(BOT-ACTUALIZ)" _
                               & "(FUN-ENFOCA-TXT=DESCFGLIS)"
        ' Comm_Pantalla and Comm_Envio must be set before Abre_Form opens the screen.
        Comm_Pantalla = "M-CFGLIS"
        Comm_Envio = "FR_IMPRIMIR|" + Comm_Pantalla + "|0|BOTON"
        Abre_Form(Comm_Pantalla, False, False)
    End Sub

    Private Sub ImprimirSalir_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ImprimirSalir.Click
        Imprime_Y_Sal(True, Pantalla)
    End Sub

    Private Sub Salir_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Salir.Click
        Close()
    End Sub

    ''' <summary>
    ''' Each option handler clears the valuation first and rebuilds the formulas only for the box
    ''' being checked, so unchecking just clears.
    ''' </summary>
    Private Sub ValoraS_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ValoraS.CheckedChanged
        Vacia_Valora()
        If sender.checked Then LLena_Formulas()
    End Sub

    Private Sub ValoraN_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ValoraN.CheckedChanged
        Vacia_Valora()
        If sender.checked Then LLena_Formulas()
    End Sub

    Private Sub ValoraPVP_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ValoraPVP.CheckedChanged
        Vacia_Valora()
        If sender.checked Then LLena_Formulas()
    End Sub

    Private Sub ValoraPRECIO_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ValoraPRECIO.CheckedChanged
        Vacia_Valora()
        If sender.checked Then LLena_Formulas()
    End Sub

    ''' <summary>
    ''' Builds the pipe-separated formula string; e.g. no Formulas_Llamada, ValoraS, TextosN and
    ''' title "X" give "(|VALORA|S|TEXTOS|N|TITULO|X)", which the final Replace turns into
    ''' "(VALORA|S|TEXTOS|N|TITULO|X)".
    ''' </summary>
    Private Sub LLena_Formulas()
        Dim Formulas_Nuevo As String = "("

        If Not Nada(Formulas_Llamada, False) Then
            ' Outer parentheses of the caller's formulas are removed so the whole string ends with
            ' one pair.
            If Mid(Formulas_Llamada, 1, 1) = "(" And Mid(Formulas_Llamada, Len(Formulas_Llamada), 1) = ")" Then
                Formulas_Nuevo = Formulas_Nuevo + Mid(Formulas_Llamada, 2, Len(Formulas_Llamada) - 2)
            Else
                Formulas_Nuevo = Formulas_Nuevo + Formulas_Llamada
            End If
        End If

        ' A VALORA already supplied by the caller takes precedence over the check boxes.
        If InStr(Formulas_Nuevo, "VALORA") = 0 Then
            If ValoraN.Checked = True Then Formulas_Nuevo = Formulas_Nuevo + "|VALORA|N"
            If ValoraS.Checked = True Then Formulas_Nuevo = Formulas_Nuevo + "|VALORA|S"
            If ValoraPVP.Checked = True Then Formulas_Nuevo = Formulas_Nuevo + "|VALORA|X"
            If ValoraPRECIO.Checked = True Then Formulas_Nuevo = Formulas_Nuevo + "|VALORA|Y"
        End If

        ' An existing TEXTOS pair is switched in place instead of being added twice.
        If InStr(Formulas_Nuevo, "TEXTOS") = 0 Then
            If TextosN.Checked = True Then Formulas_Nuevo = Formulas_Nuevo + "|TEXTOS|N"
            If TextosS.Checked = True Then Formulas_Nuevo = Formulas_Nuevo + "|TEXTOS|S"
        Else
            If TextosN.Checked = True Then Formulas_Nuevo = Replace(Formulas_Nuevo, "TEXTOS|S", "TEXTOS|N")
            If TextosS.Checked = True Then Formulas_Nuevo = Replace(Formulas_Nuevo, "TEXTOS|N", "TEXTOS|S")
        End If

        ' A title is appended when none exists or the Titulo box has text, so a caller's TITULO is
        ' kept only when the box is empty.
        If InStr(Formulas_Nuevo, "TITULO|") = 0 Or Not Nada(Titulo.Text, False) Then Formulas_Nuevo = Formulas_Nuevo + "|TITULO|" + Titulo.Text
        Formulas_Nuevo = Formulas_Nuevo + ")"
        Formulas = Formulas_Nuevo
        Formulas = Replace(Formulas, "(|", "(")
        TxtFormulas.Text = Formulas
    End Sub

End Class
