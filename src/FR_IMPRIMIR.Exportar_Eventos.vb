' Event handlers for the print form: exporting the chosen listing to XLS, DOC or PDF, printing it,
' and moving through the listing grid from the keyboard. The text boxes and the order list copy
' their values into form fields (Condiciones, Condiciones_Glo, Formulas, Ordenacion). The export
' and print calls read those fields, so they always use whatever the user last typed or picked.
' Each export handler runs the same steps: authorization check, visibility check against the
' listing's configuration row, building the file name, calling Exportar_Listado, then an optional
' FTP upload that builds its folder name from Condiciones_Glo.
Option Strict Off
Option Explicit On

Imports System.Net.Mime.MediaTypeNames
Imports System.Windows.Forms.ComponentModel.Com2Interop
Imports System.Windows.Forms.VisualStyles.VisualStyleElement
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.[Shared]
Imports CrystalDecisions.Windows.Forms
Imports CrystalInstance = CrystalDecisions.CrystalReports.Engine.ReportDocument
Imports CrystalDecisions.Enterprise

Partial Public Class FR_IMPRIMIR
    Inherits System.Windows.Forms.Form

    Private Sub Exporta_Xls_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Exporta_Xls.Click
        ' Any export or print work happens only after the authorization check passes.
        If Listado_Autorizado(Listado.Text) = False Then Exit Sub
        MsgBox("ADVERTENCIA: La exportación a excel desde este botón crea celdas combinadas y carácteres de control que pueden dificultar el tratamiento de los datos Si desea hacer una exportación para usar fórmulas, ordenar datos, etc. utilice la exportación a Formato Compatible Excel", MsgBoxStyle.Information)
        Añade_Cfglis(Listado.Text)
        ' Añade_Cfglis runs first so the configuration row for this listing can be looked up.
        ' Single quotes in the file name are doubled so the DataTable filter stays valid. Indexing
        ' (0) assumes at least one row matches, and a VISCFGLIS of "N" stops the export.
        If Cadena(Ds_Lis.Tables(0).Select("NOMCFGLIS = '" & Replace(Nombre_Fichero(Listado.Text), "'", "''") & "'")(0)("VISCFGLIS")) = "N" Then
            MsgBox("Tiene desactivada la visualización de este listado.")
            Exit Sub
        End If

        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
        ' The extension is removed here and added back below, so it is not doubled. Replace
        ' ignores case here, so a lower-case ".xls" is removed as well.
        Fic_Exportar.Text = Replace(Fic_Exportar.Text, ".XLS", "", 1, -1, CompareMethod.Text)
        Dim mAbreFic As String
        ' Exportar_Listado takes the open-after-export choice as the string "S" or "N", not a
        ' Boolean.
        If Abre_Fic.Checked Then
            mAbreFic = "S"
        Else
            mAbreFic = "N"
        End If
        Dim mNoAplicarFiltros As Boolean
        mNoAplicarFiltros = False
        ' Trim is applied to the name with the extension already added, so only leading spaces and
        ' trailing spaces after the extension are removed.
        Exportar_Listado("XLS", Listado.Text, Trim(Fic_Exportar.Text & ".XLS"), mAbreFic, Condiciones, Formulas, Cond_Adic, View_Change_Loc, Ordenacion, mNoAplicarFiltros)
        ' A confirmation is shown only when the file is not opened, because otherwise the user
        ' sees it open.
        If mAbreFic = "N" Then
            MsgBox("Ha generado el fichero : " & Trim(Fic_Exportar.Text & ".XLS"))
        End If
        ' The upload is offered only when the EXPORTDIR parameter is exactly "ftp".
        If Par("EXPORTDIR") = "ftp" Then
            Sube_Ftp_Fichero_Exportado(Trim(Fic_Exportar.Text & ".XLS"))
        End If
        System.Windows.Forms.Cursor.Current = Cursors.Arrow
    End Sub
    Private Sub Exportar_Word_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Exportar_Word.Click
        If Listado_Autorizado(Listado.Text) = False Then Exit Sub

        Añade_Cfglis(Listado.Text)
        If Cadena(Ds_Lis.Tables(0).Select("NOMCFGLIS = '" & Replace(Nombre_Fichero(Listado.Text), "'", "''") & "'")(0)("VISCFGLIS")) = "N" Then
            MsgBox("Tiene desactivada la visualización de este listado.")
            Exit Sub
        End If

        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
        ' Replace here uses the default binary comparison, so only the upper-case ".DOC" is
        ' removed before it is added back below.
        Fic_Exportar.Text = Replace(Fic_Exportar.Text, ".DOC", "")
        Dim mAbreFic As String
        If Abre_Fic.Checked Then
            mAbreFic = "S"
        Else
            mAbreFic = "N"
        End If
        Dim mNoAplicarFiltros As Boolean
        mNoAplicarFiltros = False
        Exportar_Listado("DOC", Listado.Text, Trim(Fic_Exportar.Text & ".DOC"), mAbreFic, Condiciones, Formulas, Cond_Adic, View_Change_Loc, Ordenacion, mNoAplicarFiltros)
        If mAbreFic = "N" Then
            MsgBox("Ha generado el fichero : " & Trim(Fic_Exportar.Text & ".DOC"))
        End If
        If Par("EXPORTDIR") = "ftp" Then
            Sube_Ftp_Fichero_Exportado(Trim(Fic_Exportar.Text & ".DOC"))
        End If
        System.Windows.Forms.Cursor.Current = Cursors.Arrow
    End Sub
    Private Sub Exportar_PDF_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Exportar_PDF.Click
        If Listado_Autorizado(Listado.Text) = False Then Exit Sub

        Añade_Cfglis(Listado.Text)
        If Cadena(Ds_Lis.Tables(0).Select("NOMCFGLIS = '" & Replace(Nombre_Fichero(Listado.Text), "'", "''") & "'")(0)("VISCFGLIS")) = "N" Then
            MsgBox("Tiene desactivada la visualización de este listado.")
            Exit Sub
        End If

        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
        ' As with the Word export, only the upper-case ".PDF" is removed here before the extension
        ' is appended again.
        Fic_Exportar.Text = Replace(Fic_Exportar.Text, ".PDF", "")
        Dim mAbreFic As String
        If Abre_Fic.Checked Then
            mAbreFic = "S"
        Else
            mAbreFic = "N"
        End If
        Dim mNoAplicarFiltros As Boolean
        mNoAplicarFiltros = False

        Exportar_Listado("PDF", Listado.Text, Trim(Fic_Exportar.Text & ".PDF"), mAbreFic, Condiciones, Formulas, Cond_Adic, View_Change_Loc, Ordenacion, mNoAplicarFiltros)
        If mAbreFic = "N" Then
            MsgBox("Ha generado el fichero : " & vbCr & vbCr & Trim(Fic_Exportar.Text & ".PDF"))
        End If
        If Par("EXPORTDIR") = "ftp" Then
            Sube_Ftp_Fichero_Exportado(Trim(Fic_Exportar.Text & ".PDF"))
        End If
        System.Windows.Forms.Cursor.Current = Cursors.Arrow
    End Sub

    ''' <summary>
    ''' Builds a folder name from the document selection held in Condiciones_Glo and, after the user
    ''' confirms, asks the main form to upload the exported file there.
    ''' </summary>
    Private Sub Sube_Ftp_Fichero_Exportado(ByVal FicheroExportado As String)
        ' Forma el fichero ftp con la serie/documento seleccionados
        ' y pregunta si quiere llevar la carpeta actual al ftp
        Dim OkPreg As Boolean
        Dim Jfrom As Short
        Dim Jp1 As Short
        Dim Lp2 As Short
        Dim Resul As Short
        Dim Sfich As String = ""
        Dim Sper As String = ""
        Dim Snpar As String = ""

        ' OJO : distintas carpetas segun sea emitidos o recibidos
        Resul = 1
        ' Tries the eight prefix/code pairs in order and stops at the first code for which all
        ' three parts (series, series type, number) are found. If none matches, OkPreg is False
        ' after the last pass and no question is asked.
        Do While Resul <= 8
            OkPreg = True
            Sfich = ""
            Sper = ""
            Snpar = ""
            Select Case Resul
                Case 1
                    Sper = "DOCE-" : Snpar = "CRC"
                Case 2
                    Sper = "DOCE-" : Snpar = "CPC"
                Case 3
                    Sper = "DOCE-" : Snpar = "CAC"
                Case 4
                    Sper = "DOCE-" : Snpar = "CFC"
                Case 5
                    Sper = "DOCR-" : Snpar = "CRP"
                Case 6
                    Sper = "DOCR-" : Snpar = "CPP"
                Case 7
                    Sper = "DOCR-" : Snpar = "CAP"
                Case 8
                    Sper = "DOCR-" : Snpar = "CFP"
            End Select
            If Snpar = "" Then OkPreg = False
            If OkPreg = True Then Sfich = Sfich & Sper
            ' serie
            If OkPreg = True Then
                ' Finds the "DOC<code>}" marker and takes the text between the next two double
                ' quotes as the series. If either quote is missing, this pair is dropped.
                Jfrom = InStr(Condiciones_Glo, "DOC" & Snpar & "}")
                If Jfrom = 0 Then OkPreg = False
                If OkPreg = True Then
                    Jp1 = InStr(Jfrom, Condiciones_Glo, Chr(34))
                    Lp2 = InStr(Jp1 + 1, Condiciones_Glo, Chr(34))
                    If Jp1 = 0 Or Lp2 = 0 Then OkPreg = False
                    If OkPreg = True Then Sfich = Sfich & Mid(Condiciones_Glo, Jp1 + 1, Lp2 - Jp1 - 1)
                End If
            End If
            ' tipo serie
            If OkPreg = True Then
                ' The series type is extracted the same way as the series, from the "TIP<code>}"
                ' marker.
                Jfrom = InStr(Condiciones_Glo, "TIP" & Snpar & "}")
                If Jfrom = 0 Then OkPreg = False
                If OkPreg = True Then
                    Jp1 = InStr(Jfrom, Condiciones_Glo, Chr(34))
                    Lp2 = InStr(Jp1 + 1, Condiciones_Glo, Chr(34))
                    If Jp1 = 0 Or Lp2 = 0 Then OkPreg = False
                    If OkPreg = True Then Sfich = Sfich & Mid(Condiciones_Glo, Jp1 + 1, Lp2 - Jp1 - 1)
                End If
            End If
            ' numero documento
            If OkPreg = True Then
                Jfrom = InStr(Condiciones_Glo, "NUM" & Snpar & "}")
                If Jfrom = 0 Then OkPreg = False
                If OkPreg = True Then
                    ' The number is everything from the first "=" after the "NUM<code>}" marker to
                    ' the end of the text, passed through Valor and then Cadena. Example: if
                    ' Condiciones_Glo holds DOCCRC} = "A", TIPCRC} = "B" and NUMCRC} = 12, pair 1
                    ' gives Sfich "DOCE-AB" plus the converted number.
                    Jp1 = InStr(Jfrom, Condiciones_Glo, "=")
                    Lp2 = Len(Condiciones_Glo)
                    If Jp1 = 0 Or Lp2 = 0 Then OkPreg = False
                    If OkPreg = True Then Sfich = Sfich & Cadena(Valor(Mid(Condiciones_Glo, Jp1 + 1, Lp2 - Jp1)))
                End If
            End If
            If OkPreg = True Then Exit Do
            Resul = Resul + 1
        Loop

        If OkPreg = True Then
            If MsgBoxResult.Yes = MsgBox("¿Desea subir el archivo generado a la carpeta ftp  " & vbCr & vbCr & Sfich, MsgBoxStyle.YesNo) Then
                ' The command string joins the folder (catalog plus Sfich), the SUBE action and
                ' the exported file path, separated by "|", for Procesa_Funcion on the first open
                ' form.
                Forms(1).Panta.Procesa_Funcion("(FUN-CARPETAFTP=http://www.braletro.example/jalmera/archivos/" & Glo_Catalogo & "/" & Sfich & "|SUBE|" & FicheroExportado & ")")
            End If
        End If
    End Sub
    Private Sub Orden_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Orden.SelectedIndexChanged
        ' Ordenacion takes the second element that Get_Campos_PuntiComa returns for the selected
        ' order entry. Print and export calls later read this field.
        Ordenacion = Get_Campos_PuntiComa(Orden.Items(Orden.SelectedIndex))(1)
    End Sub

    ''' <summary>
    ''' Prints the listing, then closes the form when SalirAuto is True.
    ''' </summary>
    Private Sub Imprime_Y_Sal(ByVal SalirAuto As Boolean, ByVal Pantalla As String)
        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor

        ' Printing one document at a time applies only to listings whose file name starts with one
        ' of the eight document codes. The ENLIMPRIND parameter must be "S" and the listing name
        ' must not contain CPC_15; every other case goes through Imprime.
        If InStr("CRC,CPC,CAC,CFC,CRP,CPP,CAP,CFP", Mid(Nombre_Fichero(Listado.Text), 1, 3)) > 0 And Par("ENLIMPRIND") = "S" And InStr(Listado.Text, "CPC_15") <= 0 Then
            Imprime_Docs_Uno_A_Uno(Listado.Text, "", Condiciones_Glo_Sql, Mid(Nombre_Fichero(Listado.Text), 1, 3), Impresora.Text, "")
        Else
            Imprime(Listado.Text, Condiciones, Condiciones_Glo_Sql, Impresora.Text, Formulas, Ordenacion, Copias.Text, False, PagIni.Text, PagFin.Text, View_Change_Loc, True)
        End If

        If SalirAuto Then
            System.Windows.Forms.Cursor.Current = Cursors.Arrow
            Me.Close()
        End If
    End Sub
    Private Sub Listado_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Listado.TextChanged
        ' The caption is rebuilt on every listing change from the file name, company folder, user
        ' and company.
        Me.Text = "Imprimir " & Nombre_Fichero(Listado.Text) & " (" & Glo_EmpDir & ") " & Glo_Usu & " : " & Glo_Empresa
        ' Mirar si en la empresa el campo de clientes VALCLI se usa o no porque muchos valores vacios.
        If Mid(Nombre_Fichero(Listado.Text), 1, 3) = "CAC" AndAlso InStr(Accesos_Varios, "CAMPOVALCLI") = 0 Then
            Dim mHaVal As Boolean
            mHaVal = Glo_DesarrolloBraletro Or Glo_Desarrollo Or Empresa("JALVIVO") Or Empresa("RALVAVIA")

            Dim CadenaSelect As String = "SELECT DISTINCT VALCLI FROM CLI"
            Dim OpcSelect As String = ""
            Dim MasTablasSelect As String = ""
            Dim Onlywhere As Boolean = False
            Dim HayXML As Boolean = False
            Dim DatosPassword As Object = ""
            ' The flag becomes "S" only when mHaVal is True and CLI has more than one distinct
            ' VALCLI value. One distinct value, or none, gives "N".
            If mHaVal And Sel(CadenaSelect, OpcSelect, MasTablasSelect, Onlywhere, HayXML, DatosPassword).Tables(0).Rows.Count > 1 Then
                Accesos_Varios = Accesos_Varios + "|" + "CAMPOVALCLI=S"
            Else
                Accesos_Varios = Accesos_Varios + "|" + "CAMPOVALCLI=N"
            End If
        End If
    End Sub
    Private Sub Vaciar_RPTS_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Vaciar_RPTS.Click
        ' Listings held in memory are unloaded, so the next print loads them again.
        Vacia_Listados_Ram()
        MsgBox("Los listados han sido descargados de la memoria RAM")
    End Sub

    Private Sub Titulo_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Titulo.TextChanged
        ' Editing the title rebuilds the formulas, since LLena_Formulas is run on each change.
        LLena_Formulas()
    End Sub

    Private Sub FR_IMPRIMIR_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        ' The report viewer is disposed and cleared so it is not reused after the form closes.
        If CrPanta IsNot Nothing Then CrPanta.Dispose() : CrPanta = Nothing
        ' The shared dataset is released only for XML-based listings.
        If Listado_Es_Xml(Listado.Text) Then Ds_Comun = Nothing
    End Sub
    Private Sub TxtCondiciones_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TxtCondiciones.TextChanged
        ' Both condition fields take the same text; the FTP folder logic reads Condiciones_Glo and
        ' the exports read Condiciones.
        Condiciones_Glo = TxtCondiciones.Text
        Condiciones = TxtCondiciones.Text
    End Sub
    Private Sub TxtFormulas_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TxtFormulas.TextChanged
        Formulas = TxtFormulas.Text
    End Sub
    Private Sub PagIni_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PagIni.TextChanged
        ' The end page follows the start page, so typing a start page prints that single page
        ' unless the end page is then changed.
        PagFin.Text = PagIni.Text
    End Sub

    Private Sub LisCtr_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles LisCtr.KeyDown

        ' The current row is unselected first and reselected at the end, so the highlight follows
        ' the row index set in between.
        If Listados.CurrentRowIndex <> -1 Then Listados.UnSelect(Listados.CurrentRowIndex)

        If e.KeyValue = Keys.PageDown Then ' Pagina siguiente
            ' Paging moves by the visible row count minus two and is clamped to the last row.
            ' Example: row 10 with 20 visible rows gives 28; with 25 rows in the table it becomes
            ' 24.
            Dim NReg As Integer = Listados.CurrentRowIndex + Listados.VisibleRowCount - 2
            If NReg > ListadosTabla.Rows.Count - 1 Then Listados.CurrentRowIndex = ListadosTabla.Rows.Count - 1 Else Listados.CurrentRowIndex = NReg
        End If
        If e.KeyValue = Keys.PageUp Then ' Pagina anterior
            Dim NReg As Integer = Listados.CurrentRowIndex - Listados.VisibleRowCount + 2
            If NReg < 0 Then Listados.CurrentRowIndex = 0 Else Listados.CurrentRowIndex = NReg
        End If
        If e.KeyValue = Keys.End Then ' final
            Listados.CurrentRowIndex = ListadosTabla.Rows.Count - 1
        End If
        If e.KeyValue = Keys.Home Then ' principio
            Listados.CurrentRowIndex = 0
        End If
        If e.KeyValue = Keys.Enter Or e.KeyValue = Keys.Down Then
            If Listados.CurrentRowIndex < ListadosTabla.Rows.Count - 1 Then
                Listados.CurrentRowIndex = Listados.CurrentRowIndex + 1
            End If
        End If
        If e.KeyValue = Keys.Up Then
            If Listados.CurrentRowIndex > 0 Then
                Listados.CurrentRowIndex = Listados.CurrentRowIndex - 1
            End If
        End If

        Dim Digito As Short = 0
        ' For numpad keys this first subtraction gives a wrong value, which the next line
        ' overwrites. Keys.D0 is 48 and Keys.NumPad0 is 96, so numpad 2 first gives 50 and then 2.
        If (e.KeyValue >= Keys.D0 And e.KeyValue <= Keys.D9) Or
            (e.KeyValue >= Keys.NumPad0 And e.KeyValue <= Keys.NumPad9) Then Digito = e.KeyValue - Keys.D0
        If e.KeyValue >= Keys.NumPad0 And e.KeyValue <= Keys.NumPad9 Then Digito = e.KeyValue - Keys.NumPad0

        ' Digits 1 to 3 select tabs 0 to 2. This is ignored while tab 3 is showing or while
        ' Permite_CambiarTab is False; 0 and 4 to 9 do nothing.
        If Digito >= 1 And Digito <= 3 Then
            If Tab1.SelectedIndex <> 3 Then
                If Permite_CambiarTab Then
                    Tab1.SelectedIndex = Digito - 1
                End If
            End If
        End If

        If Listados.CurrentRowIndex <> -1 Then Listados.Select(Listados.CurrentRowIndex)
    End Sub
    Private Sub CarpetaExp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CarpetaExp.Click
        ' Tiene que sacar un cuadro de dialogo para que eliga la carpeta y una vez elegida poner solo el nombre del archivo marcado
        Dim Carpeta As String
        Carpeta = Par("EXPORTDIR")
        ' "!DIR" in the EXPORTDIR parameter is replaced by the application path. A trailing
        ' backslash is removed before checking whether the folder exists.
        Carpeta = Replace(Carpeta, "!DIR", Glo_Path)
        If Len(Carpeta) > 0 AndAlso Mid(Carpeta, Len(Carpeta), 1) = "\" Then Carpeta = Mid(Carpeta, 1, Len(Carpeta) - 1)
        If Not Nada(Carpeta) Then
            If Not Existe_dir(Carpeta) Then
                ' Errors while creating the folder are ignored, so the save dialog still opens
                ' with the configured folder even if it could not be created.
                On Error Resume Next
                MkDir(Carpeta)
                On Error GoTo 0
            End If
        End If
        ' The dialog starts in the export folder with the current file name suggested, and its
        ' result replaces the file name box.
        Fic_Exportar.Text = Grabar_Como("Carpetas", "*.*", Carpeta, "Carpeta destino", Fic_Exportar.Text)
    End Sub

    Private Sub Lista_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If Listados.CurrentRowIndex <> -1 Then
            ' Focus is moved to LisCtr so that keys reach LisCtr_KeyDown while the grid row stays
            ' highlighted.
            LisCtr.Focus() 'CHANGE THE FOCUS TO TEXTBOX
            Listados.Select(Listados.CurrentRowIndex)
        End If
    End Sub
    Private Sub Lista_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If Listados.CurrentRowIndex <> -1 Then
            LisCtr.Focus() 'CHANGE THE FOCUS TO TEXTBOX
            Listados.Select(Listados.CurrentRowIndex)
        End If
    End Sub
    Private Sub Lista_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        If Listados.CurrentRowIndex <> -1 Then
            LisCtr.Focus() 'CHANGE THE FOCUS TO TXTBOX
            Listados.Select(Listados.CurrentRowIndex)
        End If
    End Sub
    Private Sub Lista_Gotfocus(ByVal sender As System.Object, ByVal e As System.EventArgs)
        LisCtr.Focus()
    End Sub
    Protected Sub Lista_Scroll(ByVal sender As System.Object, ByVal e As System.EventArgs)
        LisCtr.Focus()
    End Sub
    Private Sub Lista_CurrentCellChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Changing cell resets Ordenacion_Ok and sends focus back to the key-handling box.
        Ordenacion_Ok = False
        LisCtr.Focus()
    End Sub

    Private Sub Lista_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Listings whose name contains "RDL" open tab 2 on double-click; all others open tab 1.
        If InStr(Listado.Text, "RDL") > 0 Then
            Tab1.SelectedIndex = 2
        Else
            Tab1.SelectedIndex = 1
        End If
    End Sub
    Private Sub CambiarTab_False(ByVal sender As Object, ByVal e As System.EventArgs)
        ' While this flag is False, the digit keys in LisCtr_KeyDown cannot change the tab.
        Permite_CambiarTab = False
    End Sub
    Private Sub CambiarTab_True(ByVal sender As Object, ByVal e As System.EventArgs)
        Permite_CambiarTab = True
    End Sub

    Private Sub Buscar_Impresora_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Buscar_Impresora.Click
        ' The printer box takes whatever Elije_Impresora returns.
        Impresora.Text = Elije_Impresora()
    End Sub
End Class
