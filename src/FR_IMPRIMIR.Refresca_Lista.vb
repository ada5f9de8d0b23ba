' Builds the list of printable reports for this print form and shows a chosen Crystal report in
' the viewer. Refresca_Lista sets up the grid styles and the ListadosTabla columns, then scans
' folders for report files that match Patron. It joins each file to its settings row in Ds_Lis,
' filters and sorts the rows, and binds them to the Listados grid. On the first paint, the Paint
' handler derives Patron and Listados_Sueltos from Listado_Origen, calls Crea_Lista and then
' Refresca_Lista, and selects a starting report. CR_Vista_Previa then loads or reuses the report
' named in Listado.Text, applies paper, margins, sort field and selection formula, and hands it to
' CrPanta.
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared

Partial Public Class FR_IMPRIMIR
    Inherits System.Windows.Forms.Form



    ''' <summary>
    ''' Adds styles and columns to Listados and ListadosTabla on every call. The DataGrid rejects a
    ''' second style with the same MappingName, and DataColumnCollection rejects a duplicate column
    ''' name, so this expects both to be empty on entry.
    ''' </summary>
    Private Sub Refresca_Lista()
        Dim Glo_Path As String
        Dim Fichero As String
        Dim NFichero As String
        Dim RowX As DataRow
        Dim Fila() As DataRow
        Dim Añadir As Boolean
        Dim Añadir1 As Boolean
        Dim Patron2 As String
        Dim Estilo As New DataGridTableStyle
        Dim Columna As New DataGridTextBoxColumn
        Dim I As Short

        Glo_Path = ""
        Patron2 = ""
        RowX = Nothing

        Estilo = New DataGridTableStyle
        Columna = New DataGridTextBoxColumn

        ' The DataGrid applies this style only because ListadosTabla.TableName is also set to
        ' "Table" further down.
        Estilo.MappingName = "Table"
        Estilo.PreferredColumnWidth = 0

        Columna = New DataGridTextBoxColumn
        Columna.MappingName = "NOMCFGLIS"
        Columna.Alignment = HorizontalAlignment.Left
        Columna.HeaderText = "Listado"
        ' The three visible text columns get their widths from Resolu using the original screen
        ' size. The other columns use literal widths.
        Columna.Width = Resolu(220, "X", PantaOriginalX, PantaOriginalY, "GRIDCOLSIZE")

        Estilo.GridColumnStyles.Add(Columna)

        Columna = New DataGridTextBoxColumn
        Columna.MappingName = "DESCFGLIS"
        Columna.Alignment = HorizontalAlignment.Left
        Columna.HeaderText = "Descripción"
        Columna.Width = Resolu(560, "X", PantaOriginalX, PantaOriginalY, "GRIDCOLSIZE")

        Estilo.GridColumnStyles.Add(Columna)

        Columna = New DataGridTextBoxColumn
        Columna.MappingName = "IMPCFGLIS"
        Columna.Alignment = HorizontalAlignment.Left
        Columna.HeaderText = "Impresora"
        Columna.Width = Resolu(100, "X", PantaOriginalX, PantaOriginalY, "GRIDCOLSIZE")

        Estilo.GridColumnStyles.Add(Columna)

        Columna = New DataGridTextBoxColumn
        Columna.MappingName = "CONCFGLIS"
        Columna.Alignment = HorizontalAlignment.Left
        Columna.HeaderText = "Condición"
        ' A width of 0 hides the column but keeps it in the style, so the value is still bound to
        ' the row.
        Columna.Width = 0

        Estilo.GridColumnStyles.Add(Columna)

        Columna = New DataGridTextBoxColumn
        Columna.MappingName = "COPCFGLIS"
        Columna.Alignment = HorizontalAlignment.Left
        Columna.HeaderText = "Copias"
        Columna.Width = 0

        Estilo.GridColumnStyles.Add(Columna)

        Columna = New DataGridTextBoxColumn
        Columna.MappingName = "ORDCFGLIS"
        Columna.Alignment = HorizontalAlignment.Left
        Columna.HeaderText = "Orden"
        Columna.Width = 50

        Estilo.GridColumnStyles.Add(Columna)

        Columna = New DataGridTextBoxColumn
        Columna.MappingName = "PRIORIDAD"
        Columna.Alignment = HorizontalAlignment.Left
        Columna.HeaderText = "Prioridad"
        Columna.Width = 0

        Estilo.GridColumnStyles.Add(Columna)

        Listados.TableStyles.Add(Estilo)

        Dim Columna3 As New DataColumn
        Columna3.DataType = System.Type.GetType("System.String")
        Columna3.ColumnName = "NOMCFGLIS"
        ListadosTabla.Columns.Add(Columna3)

        Columna3 = New DataColumn
        Columna3.DataType = System.Type.GetType("System.String")
        Columna3.ColumnName = "DESCFGLIS"
        ListadosTabla.Columns.Add(Columna3)

        Columna3 = New DataColumn
        Columna3.DataType = System.Type.GetType("System.String")
        Columna3.ColumnName = "IMPCFGLIS"
        ListadosTabla.Columns.Add(Columna3)

        Columna3 = New DataColumn
        Columna3.DataType = System.Type.GetType("System.String")
        Columna3.ColumnName = "CONCFGLIS"
        ListadosTabla.Columns.Add(Columna3)

        Columna3 = New DataColumn
        Columna3.DataType = System.Type.GetType("System.String")
        Columna3.ColumnName = "COPCFGLIS"
        ListadosTabla.Columns.Add(Columna3)

        Columna3 = New DataColumn
        ' ORDCFGLIS is Int32, so the final sort orders it numerically: 2 comes before 10.
        ' PRIORIDAD is a string, but every value it receives here has two digits (10, 11, 20 or
        ' 21), so sorting it as text gives the same order as sorting it as a number.
        Columna3.DataType = System.Type.GetType("System.Int32")
        Columna3.ColumnName = "ORDCFGLIS"
        ListadosTabla.Columns.Add(Columna3)

        Columna3 = New DataColumn
        Columna3.DataType = System.Type.GetType("System.String")
        Columna3.ColumnName = "PRIORIDAD"
        ListadosTabla.Columns.Add(Columna3)

        Columna3 = New DataColumn
        Columna3.DataType = System.Type.GetType("System.String")
        ' NOMBREFICHERO has no grid column style, so it is never shown. It serves only as the last
        ' sort key.
        Columna3.ColumnName = "NOMBREFICHERO"
        ListadosTabla.Columns.Add(Columna3)

        ListadosTabla.TableName = "Table"

        Dim Ds_Lis_Copia As New DataTable

        ' Clone copies the schema without any rows. Rows are collected here in scan order and
        ' copied into ListadosTabla in sorted order at the end.
        Ds_Lis_Copia = ListadosTabla.Clone

        ' Runs four passes. Passes 1 and 2 both search Glo_PathSin, the second with RPT replaced
        ' by RDL. Pass 3 searches for RDL files under AppDrive. Pass 4 searches a folder that
        ' depends on Comun_Publico.SqlServer, using the original pattern.
        For I = 1 To 4
            Select Case I
                Case 1 'Fuentes VBNET
                    Glo_Path = Glo_PathSin
                    Patron2 = Patron
                Case 2 'RPT FUENTES VBNET
                    Glo_Path = Glo_PathSin
                    If InStr(UCase(Patron), "RPT") > 0 Then
                        Patron2 = Replace(UCase(Patron), "RPT", "RDL")
                    Else
                        ' "_._" contains neither .RPT nor .RDL, so any file Dir returns for it is
                        ' rejected by the extension check below.
                        Patron2 = "_._"
                    End If
                Case 3   'LISTADOS
                    Glo_Path = AppDrive + "\BRALETRO-10"
                    ' Replaces RPT unconditionally, so "*.RPT" becomes "*.RDL". A pattern without
                    ' RPT is used unchanged.
                    Patron2 = Replace(UCase(Patron), "RPT", "RDL")
                Case 4   'LISTADOS ADAL
                    If Comun_Publico.SqlServer Then
                        Glo_Path = AppDrive + "\BRALETRO-S7"

                    Else
                        Glo_Path = AppDrive + "\WSOFYS-7"

                    End If
                    Patron2 = Patron
            End Select

            Añade_Cfglis(Patron2)

            '…………………………………………………………………………………………………………

            Fichero = Dir(Glo_Path + "\" + Patron2, vbArchive)

            ' Dir called with a path starts the enumeration, and Dir() at the end of the loop
            ' fetches the next match. The loop stops when Dir returns an empty string.
            Do While Fichero <> ""                                                                      ' Comenzar con DIR.
                ' Only the file name is upper-cased. Listados_Sueltos is compared as it was set,
                ' so that list is matched case-sensitively.
                Fichero = UCase(Fichero)
                Añadir = True
                'PANEL DE CONTROL DE SOLDAVO
                If InStr(UCase(Patron2), "CES*") > 0 Then
                    ' When the pattern contains "CES*", files whose names contain SOLDAVO are
                    ' left out.
                    If InStr(Fichero, "SOLDAVO") > 0 Then
                        Añadir = False
                    End If
                End If

                ' An empty Listados_Sueltos disables this filter. Otherwise the file name only has
                ' to appear as a substring somewhere in the comma list.
                If Listados_Sueltos <> "" Then
                    If InStr(Listados_Sueltos, Fichero) = 0 Then
                        Añadir = False
                    End If
                End If

                If Not (Listado_Autorizado(Fichero)) Then
                    Añadir = False
                End If

                ' Keeps only names that contain .RPT or .RDL anywhere.
                If InStr(UCase(Fichero), ".RPT") = 0 And InStr(UCase(Fichero), ".RDL") = 0 Then
                    Añadir = False
                End If

                If Añadir Then

                    NFichero = Glo_Path + "\" + Fichero


                    If (GetAttr(NFichero) And vbNormal) = 0 Or (GetAttr(NFichero) And vbArchive) = vbArchive Then

                        Añadir1 = True
                        ' Fila(0) is read below without a length check, so the lookup must find a
                        ' Ds_Lis row for this name.
                        Añade_Cfglis(NFichero)

                        ' Ds_Lis is keyed by the bare file name, while the grid row stores the
                        ' full path. Doubling quotes keeps the filter expression valid: O'X.RPT
                        ' becomes 'O''X.RPT'.
                        Fila = Ds_Lis.Tables(0).Select("NOMCFGLIS = '" & Replace(Nombre_Fichero(NFichero), "'", "''") & "'")

                        ' A VISCFGLIS value of "N" hides the report. RowX may still hold the
                        ' previous file's row, but Añadir1 being False keeps it from being used.
                        If Cadena(Fila(0).Item("VISCFGLIS")) <> "N" Then
                            RowX = Ds_Lis_Copia.NewRow
                            RowX.Item("NOMCFGLIS") = NFichero
                            RowX.Item("DESCFGLIS") = Cadena(Fila(0).Item("DESCFGLIS"))
                            RowX.Item("IMPCFGLIS") = Cadena(Fila(0).Item("IMPCFGLIS"))
                            RowX.Item("CONCFGLIS") = Cadena(Fila(0).Item("CONCFGLIS"))
                            RowX.Item("COPCFGLIS") = Cadena(Fila(0).Item("COPCFGLIS"))
                            RowX.Item("ORDCFGLIS") = Valor(Fila(0).Item("ORDCFGLIS"))

                        Else
                            Añadir1 = False
                        End If

                        If Añadir1 Then
                            ' Files from passes 1 and 2 get priority 10, and files from passes 3
                            ' and 4 get 20, so the first group always sorts first.
                            If I = 1 Or I = 2 Then
                                RowX.Item("PRIORIDAD") = 10
                            Else
                                RowX.Item("PRIORIDAD") = 20
                            End If

                            'SI NO TIENE ORDEN LO PONEMOS EL ULTIMO EN SU PRIORIDAD

                            If Valor(RowX.Item("ORDCFGLIS")) = 0 Then
                                ' Late binding turns "20" + 1 into 21, which is stored back as
                                ' "21". This sorts a report with no order value after the ordered
                                ' reports of its own group.
                                RowX.Item("PRIORIDAD") = RowX.Item("PRIORIDAD") + 1
                            End If


                            RowX.Item("NOMBREFICHERO") = (Nombre_Fichero(NFichero))

                            'SI TENEMOS UN FILTRO PARA FILTRAR LOS LISTADOS

                            If Not (Nada(Filtro.Text)) Then

                                ' "Filtro" is treated like an empty box and filters nothing.
                                If (Filtro.Text <> "Filtro") Then
                                    If Añadir1 Then


                                        ' InStr is case-sensitive, so the description is tried
                                        ' three ways: against the text as typed, without accents,
                                        ' and upper-cased. Typing "marzo" matches "MARZO" only
                                        ' through the upper-cased form. The row is dropped only
                                        ' when all three miss.
                                        If InStr(RowX.Item("DESCFGLIS"), Filtro.Text) = 0 And
                                       InStr(RowX.Item("DESCFGLIS"), Quita_Acentos(Filtro.Text)) = 0 And
                                       InStr(RowX.Item("DESCFGLIS"), UCase(Filtro.Text)) = 0 Then

                                            Añadir1 = False

                                        End If

                                    End If

                                End If

                            End If

                            If Añadir1 Then

                                ' Marks RDL reports by appending " #" to the displayed path. The
                                ' test looks at the whole path, so "RDL" in a folder name also
                                ' triggers it.
                                If InStr(RowX.Item("NOMCFGLIS"), "RDL") > 0 Then

                                    RowX.Item("NOMCFGLIS") = RowX.Item("NOMCFGLIS") & " #"

                                End If


                                Ds_Lis_Copia.Rows.Add(RowX)


                            End If

                        End If

                    End If

                End If

                Fichero = Dir()

            Loop

        Next I

        '…………………………………………………………………………………………………………


        AddHandler Listados.Enter, AddressOf Lista_Enter
        ' AddHandler does not check for an earlier subscription, so each call of this method
        ' attaches one more copy of each handler.
        AddHandler Listados.Click, AddressOf Lista_Click
        AddHandler Listados.MouseDown, AddressOf Lista_MouseDown
        AddHandler Listados.GotFocus, AddressOf Lista_Gotfocus
        AddHandler Listados.Scroll, AddressOf Lista_Scroll
        AddHandler Listados.CurrentCellChanged, AddressOf Lista_CurrentCellChanged
        AddHandler Listados.DoubleClick, AddressOf Lista_DoubleClick


        '…………………………………………………………………………………………………………

        AddHandler Titulo.GotFocus, AddressOf CambiarTab_False
        ' Every editable box gets the same pair: CambiarTab_False when it gains focus and
        ' CambiarTab_True when it loses focus.
        AddHandler Titulo.LostFocus, AddressOf CambiarTab_True
        AddHandler Copias.GotFocus, AddressOf CambiarTab_False
        AddHandler Copias.LostFocus, AddressOf CambiarTab_True
        AddHandler PagIni.GotFocus, AddressOf CambiarTab_False
        AddHandler PagIni.LostFocus, AddressOf CambiarTab_True
        AddHandler PagFin.GotFocus, AddressOf CambiarTab_False
        AddHandler PagFin.LostFocus, AddressOf CambiarTab_True
        AddHandler Listado.GotFocus, AddressOf CambiarTab_False
        AddHandler Listado.LostFocus, AddressOf CambiarTab_True
        AddHandler Impresora.GotFocus, AddressOf CambiarTab_False
        AddHandler Impresora.LostFocus, AddressOf CambiarTab_True
        AddHandler Fic_Exportar.GotFocus, AddressOf CambiarTab_False
        AddHandler Fic_Exportar.LostFocus, AddressOf CambiarTab_True
        AddHandler Email.GotFocus, AddressOf CambiarTab_False
        AddHandler Email.LostFocus, AddressOf CambiarTab_True
        AddHandler Asunto.GotFocus, AddressOf CambiarTab_False
        AddHandler Asunto.LostFocus, AddressOf CambiarTab_True
        AddHandler Mensaje.GotFocus, AddressOf CambiarTab_False
        AddHandler Mensaje.LostFocus, AddressOf CambiarTab_True
        AddHandler TxtCondiciones.GotFocus, AddressOf CambiarTab_False
        AddHandler TxtCondiciones.LostFocus, AddressOf CambiarTab_True
        AddHandler TxtFormulas.GotFocus, AddressOf CambiarTab_False
        AddHandler TxtFormulas.LostFocus, AddressOf CambiarTab_True


        Dim RowY As DataRow
        Dim Filas As DataRow()
        Dim II As Short

        ' An empty filter returns all rows. For example, the rows (21, 0, A), (10, 5, C), (10, 2,
        ' D) come back as D, C, A.
        Filas = Ds_Lis_Copia.Select("", "PRIORIDAD, ORDCFGLIS, NOMBREFICHERO")

        ' UBound of an empty array is -1, so nothing is copied when no report qualified.
        For I = 0 To UBound(Filas)

            RowY = ListadosTabla.NewRow
            ' Copies by column position. This works because Ds_Lis_Copia was cloned from
            ' ListadosTabla and has the same column order.
            For II = 0 To RowY.Table.Columns.Count - 1
                RowY.Item(II) = Filas(I).Item(II)
            Next II
            ListadosTabla.Rows.Add(RowY)

        Next I


        Listados.DataSource = ListadosTabla

        Listados.Refresh()

    End Sub


    ''' <summary>
    ''' Each wheel event sends a single key, whatever the size of Delta. A Delta of -120 sends DOWN,
    ''' and a Delta of 0 or more sends UP.
    ''' </summary>
    Private Sub FR_IMPRIMIR_MouseWheel(sender As Object, e As MouseEventArgs) Handles Me.MouseWheel
        If Valor(e.Delta) < 0 Then
            SendKeys.Send("{DOWN}")
        Else
            SendKeys.Send("{UP}")

        End If
    End Sub

    Private Sub FR_IMPRIMIR_Paint(sender As Object, e As PaintEventArgs) Handles Me.Paint
        Dim sender1 As Object = New Object
        Dim e1 As EventArgs = New EventArgs

        ' Primera_Carga limits the list setup to the first paint. The tab check at the end runs on
        ' every paint.
        If Primera_Carga Then
            Primera_Carga = False
            If Par("TXTART") = "S" Then
                TextosS.Checked = True
            End If


            Listados_Sueltos = ""
            ' Listado_Origen decides the search. With "*" it is the pattern itself. With commas,
            ' every RPT file is scanned and the list restricts the result. If it names an existing
            ' file, it is used as is. Otherwise it is a prefix: "FACT" becomes "FACT*.RPT".
            If InStr(Listado_Origen, "*") > 0 Then
                Patron = Listado_Origen
            Else
                If InStr(Listado_Origen, ",") > 0 Then
                    Patron = "*.RPT"
                    Listados_Sueltos = Listado_Origen
                Else
                    If Not (Existe_fic(Listado_Origen)) Then
                        Patron = Listado_Origen & "*.RPT"
                    Else
                        Patron = Listado_Origen
                    End If
                End If
            End If


            Crea_Lista()

            Refresca_Lista()

            ' If the origin is an existing file, it goes straight into Listado.Text. Otherwise the
            ' current-cell handler is invoked with placeholder arguments to pick up the grid's
            ' current row.
            If ListadosTabla.Rows.Count > 0 Then
                If Not (Existe_fic(Listado_Origen)) Then
                    Listados_CurrentCellChanged(sender1, e1)
                Else
                    Listado.Text = Listado_Origen
                End If

            Else
                Listado.Text = ""
                Impresora.Text = ""
            End If
            ' Glo_No_Hagas_El_1 suppresses the "1" keystroke for one first load only, and is
            ' cleared here.
            If Glo_No_Hagas_El_1 Then
                Glo_No_Hagas_El_1 = False
            Else
                SendKeys.Send("1")

            End If
        End If
        ' While the first tab is shown, each paint reselects the current row, falling back to row
        ' 0 when none is set, and moves focus to LisCtr.
        If Tab1.SelectedIndex = 0 Then
            If ListadosTabla.Rows.Count > 0 Then
                If Listados.CurrentRowIndex = -1 Then
                    Listados.CurrentRowIndex = 0
                End If
                Listados.Select(Listados.CurrentRowIndex)
            End If

            LisCtr.Focus()
        End If

    End Sub

    ''' <summary>
    ''' Shows Listado.Text in the CrPanta viewer. On SqlServer, all of the work is handed to
    ''' Sql_CR_Vista_Previa instead.
    ''' </summary>
    Private Sub CR_Vista_Previa()
        Dim Vista_Condiciones As String
        Dim copias As String
        Dim Fila() As DataRow
        Dim Ctr As Short
        Dim I As Short
        Dim Campo As CrystalDecisions.CrystalReports.Engine.DatabaseFieldDefinition
        Dim Rpt As ReportDocument
        Dim MyPageMargins As PageMargins
        Dim Papel As Short


        If Not (Listado_Autorizado(Listado.Text)) Then
            Exit Sub
        End If

        Controla("Imprime (visualiza) " & Listado.Text & ". " & Condiciones)

        If SqlServer Then
            Cursor.Current = Cursors.WaitCursor

            Sql_CR_Vista_Previa()
            Exit Sub


        End If

        Rpt = New ReportDocument

        ' A result above 0 is the report's index in Rpts. A cached report keeps the paper, margins
        ' and printer it got when it was first loaded. Only its selection formula is cleared and
        ' its formulas are reloaded.
        I = Rpts_Ram_Cargado(Listado.Text)

        If I > 0 Then

            Rpt = Rpts(I)
            Rpt.RecordSelectionFormula = ""
            Rpt.Refresh()
            Carga_Formulas_RPT(Rpt, Formulas, Cond_Adic)


        Else

            Cursor.Current = Cursors.WaitCursor

            ' OpenReportByTempCopy makes the engine open a temporary copy of the file rather than
            ' the file itself.
            Rpt.Load(Listado.Text, OpenReportMethod.OpenReportByTempCopy)

            Carga_Formulas_RPT(Rpt, Formulas, Cond_Adic)

            If Not (Nada(Impresora.Text)) Then
                Rpt.PrintOptions.PrinterName = Busca_Impresora(Impresora.Text)
            End If

            'PAPER SIZE .........................................................................................     

            Añade_Cfglis(Listado.Text)

            Fila = Ds_Lis.Tables(0).Select("NOMCFGLIS = '" & Replace(Nombre_Fichero(Listado.Text), "'", "''") & "'")

            Vista_Condiciones = ""

            ' Viewing is refused when VISCFGLIS is "N". The report was loaded but is not added to
            ' the cache in that case.
            If Cadena(Fila(0).Item("VISCFGLIS")) = "N" Then
                MsgBox("Tiene desactivada la visualización de este listado.")
                Exit Sub
            Else
                Vista_Condiciones = Cadena(Fila(0).Item("CONCFGLIS"))
            End If

            Nada(Vista_Condiciones)

            Papel = Valor(Fila(0).Item("PAPCFGLIS"))



            If Glo_PideImpresora Then
                ' Cancel or a non-number gives 0, the report's own paper size.
                Papel = Valor(InputBox("TIPO DE PAPEL 0,1,2,3,....", "TIPO DE PAPEL 0,1,2,3,....", Papel))
            End If


            ' A value of 0 keeps the report's own paper size, and -1 selects the printer default.
            ' Any other number is cast to PaperSize.
            If Papel <> 0 Then
                If Papel = -1 Then
                    Rpt.PrintOptions.PaperSize = PaperSize.DefaultPaperSize
                Else
                    Rpt.PrintOptions.PaperSize = Papel

                End If
            End If

            If Glo_PideImpresora Then
                MsgBox("Papel elegido:" & Rpt.PrintOptions.PaperSize.ToString)
            End If

            ' Positive values are set again after the message. Negative values other than -1 keep
            ' the cast made above.
            If Papel > 0 Then
                Rpt.PrintOptions.PaperSize = Papel
            End If


            ' Orientation is changed only when ORICFGLIS is nonzero.
            If Valor(Fila(0).Item("ORICFGLIS")) <> 0 Then
                Rpt.PrintOptions.PaperOrientation = Valor(Fila(0).Item("ORICFGLIS"))
            End If
            'MARGENES........................................................................
            If Not (Valor(Fila(0).Item("MIZCFGLIS")) = 0) Or
            Not (Valor(Fila(0).Item("MDECFGLIS")) = 0) Or
            Not (Valor(Fila(0).Item("MSUCFGLIS")) = 0) Or
            Not (Valor(Fila(0).Item("MINCFGLIS")) = 0) Then

                ' Once any one of the four margins is nonzero, all four are applied, so the others
                ' become zero margins.
                MyPageMargins.leftMargin = Valor(Fila(0).Item("MIZCFGLIS"))
                MyPageMargins.rightMargin = Valor(Fila(0).Item("MDECFGLIS"))
                MyPageMargins.topMargin = Valor(Fila(0).Item("MSUCFGLIS"))
                MyPageMargins.bottomMargin = Valor(Fila(0).Item("MINCFGLIS"))
                Rpt.PrintOptions.ApplyPageMargins(MyPageMargins)


            End If

            'MARGENES........................................................................

            copias = Cadena(Fila(0).Item("COPCFGLIS"))
            ' Caches the report with its conditions and copies, so later previews take the faster
            ' path above.
            Rpts_Ram_Añade(Rpt, Vista_Condiciones, copias)

            Cursor.Current = Cursors.Arrow


        End If

        ' Uses the first report table that has a field named Ordenacion, and replaces only the
        ' first existing sort field. A report with no sort fields only gets a warning.
        If Not (Nada(Ordenacion)) Then

            Campo = Nothing
            For Ctr = 0 To Rpt.Database.Tables.Count - 1
                Campo = Rpt.Database.Tables(Ctr).Fields(Ordenacion)
                If Not IsNothing(Campo) Then
                    Exit For
                End If
            Next

            If Not IsNothing(Campo) Then
                If Rpt.DataDefinition.SortFields.Count = 0 Then
                    MsgBox("AVISO: No existe una ordenación por defecto. Los registros no se ordenarán")
                Else
                    Rpt.DataDefinition.SortFields(0).Field = Campo
                End If
            Else
                MsgBox("AVISO: Campo " + Ordenacion + " no encontrado en listado " & Rpt.Name)

            End If

        End If

        ' XML-based reports take Ds_Comun as data for the main report and for each subreport. They
        ' are shown without the password step.
        If Listado_Es_Xml(Listado.Text) Then

            If Ds_Comun Is Nothing Then
                MsgBox("No hay datos para mostrar. Vuelva a obtener el listado.")
                Exit Sub
            End If

            Rpt.SetDataSource(Ds_Comun)

            Dim Otro_Rpt As ReportDocument = New ReportDocument

            Dim secs As Sections = Rpt.ReportDefinition.Sections
            Dim sec As Section
            Dim ros As ReportObjects
            Dim ro As ReportObject
            For Each sec In secs
                ros = sec.ReportObjects
                For Each ro In ros
                    If ro.Kind = ReportObjectKind.SubreportObject Then
                        Dim subrpt As _
                         SubreportObject = _
                         DirectCast(ro, SubreportObject)
                        Dim rd As _
                         ReportDocument = _
                         subrpt.OpenSubreport(subrpt.SubreportName)
                        rd.SetDataSource(Ds_Comun)
                    End If
                Next
            Next

            ' Condiciones is wrapped in parentheses and joined with AND to any existing formula.
            ' Cond_Adic is then appended with no separator, so it has to carry its own joining
            ' text.
            CrPanta.SelectionFormula = ""
            CrPanta.ReportSource = Rpt
            CrPanta.SelectionFormula = ""

            If Not (Nada(CrPanta.SelectionFormula)) Then
                If Condiciones <> "" Then
                    CrPanta.SelectionFormula = "(" & CrPanta.SelectionFormula & ")" & " AND " & "(" & Condiciones & ")"
                End If
            Else
                CrPanta.SelectionFormula = Condiciones
            End If

            CrPanta.SelectionFormula = CrPanta.SelectionFormula & Cond_Adic
            ' The fixed user and company flags checked here get zoom 100. Every other case passes
            ' 1.
            If (Empresa("NORDEDEX") Or Empresa("RENRARIX")) And Glo_Usu = "LUCIA" Then
                CrPanta.Zoom(100)
            Else
                CrPanta.Zoom(1)
            End If
            CrPanta.DisplayToolbar = True
            Exit Sub

        End If

        ' For protected databases, the report shown is the one that Password_Access returns.
        If Protegida Then
            Rpt = Password_Access(Rpt)
        End If

        ' Same formula and zoom steps as the XML branch above, applied to the normal report.
        CrPanta.SelectionFormula = ""
        CrPanta.ReportSource = Rpt
        CrPanta.SelectionFormula = ""
        If Not (Nada(CrPanta.SelectionFormula)) Then
            If Condiciones <> "" Then
                CrPanta.SelectionFormula = "(" & CrPanta.SelectionFormula & ")" & " AND " & "(" & Condiciones & ")"
            End If
        Else
            CrPanta.SelectionFormula = Condiciones
        End If

        CrPanta.SelectionFormula = CrPanta.SelectionFormula & Cond_Adic

        If (Empresa("NORDEDEX") Or Empresa("RENRARIX")) And Glo_Usu = "LUCIA" Then
            CrPanta.Zoom(100)
        Else
            CrPanta.Zoom(1)
        End If
        CrPanta.DisplayToolbar = True

    End Sub


End Class
