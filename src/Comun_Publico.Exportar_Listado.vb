' Exports Crystal Reports files to PDF, Excel or Word files on disk, and opens help pages or
' videos in the browser named by Par("NAVEGADOR"). Exportar_Listado finds the report file and
' loads it. It binds data either from the shared Ds_Comun data set or through Conecta_Servidor,
' merges the selection conditions, can apply printer and paper settings from Ds_Lis, exports with
' retries and can open the result. Both routines read module state such as Ejecutando_Tarea,
' Procesando_Bucle, SqlServer and Glo_Path. Exportar_Listado reports the failures it checks
' through Hay_Error and message boxes, and Ayuda splits its topic string on "|" and ";" to decide
' what to open.
Imports Microsoft.PointOfService
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports
Imports MimeKit
Imports MailKit.Net.Smtp
Imports MailKit.Security
Imports MailKit
Imports System.Windows.Forms
Imports System.Drawing.Imaging
Imports Gma.QrCodeNet.Encoding
Imports [Select].Pdf
Imports System.Environment


Imports System.Net.WebRequestMethods

Imports System.Management
Imports System.Threading.Thread
Imports System.Math
Imports System.Net.Mail
Imports System.Xml.Serialization
Imports System.Net.Http


Partial Module Comun_Publico

    '-----------------------------------------------------------------------------------
    Public Sub Exportar_Listado(ByVal Formato As String, ByVal Listado As String, ByVal Ubicacion As String, ByVal Abre_Fic As String, ByVal Condiciones As String, ByVal Formulas As String,
                                ByVal Cond_Adic As String, ByVal View_Change As String, ByVal Ordenacion As String, ByRef Hay_Error As Boolean)
        Dim Listado_Objeto As New ReportDocument
        Dim CRExportOptions As New ExportOptions
        Dim CRDiskFileDestinationOptions As New DiskFileDestinationOptions
        Dim CRExcelFormatOptions As New ExcelFormatOptions

        Hay_Error = False
        ' An empty report name fails at once, before the existing output file is touched.
        If Listado = "" Then Hay_Error = True : Exit Sub
        ' InStr returns a position, so any name containing ".RDL" is refused here, again before
        ' the target file is deleted.
        If InStr(Listado, ".RDL") Then
            MsgBox("Este sistema de exportación es sólo válido para los listados Crystal Reports CR. Para los listados Report Builder RB utilice el desplegable del disquette que hay en la pestaña Vista Previa RB.")
            Hay_Error = True : Exit Sub
        End If
        ' An existing output file is deleted first. In an unattended task a failed delete is
        ' retried with no prompt up to 10 more times, with Retardo(30) between tries, and then
        ' gives up with Hay_Error set. Interactively the user chooses between retrying and
        ' giving up with Hay_Error set.
        Dim Int_Borrado As Short = 0
        Do
            If Existe_fic(Ubicacion) Then
                Try
                    Kill(Ubicacion)
                Catch ex As Exception
                    If Ejecutando_Tarea Then
                        If Int_Borrado < 10 Then Int_Borrado += 1 : Retardo(30) : Continue Do
                        Hay_Error = True : Exit Sub
                    End If
                    If vbYes = MsgBox(ex.ToString + vbCrLf + vbCrLf + vbCrLf + "¿Desea reintentar?", vbYesNo) Then
                        Continue Do
                    Else
                        Hay_Error = True
                        Exit Sub
                    End If
                End Try
            End If
            Exit Do
        Loop

        Dim Listado_Aux As String

        ' A bare name is looked up first in Glo_Path and otherwise placed in a fixed folder under
        ' AppDrive that SqlServer chooses. A full path that doesn't exist falls back the same way.
        ' For example, "Ventas.rpt" becomes Glo_Path + "Ventas.rpt" when that file exists.
        If InStr(Listado, "\") = 0 Then
            Listado_Aux = Glo_Path + Nombre_Fichero(Listado)
            If Existe_fic(Listado_Aux) Then
                Listado = Listado_Aux
            ElseIf SqlServer Then
                Listado = AppDrive + "\BRALETRO-S7\" + Nombre_Fichero(Listado)
            Else
                Listado = AppDrive + "\WSOFYS-7\" + Nombre_Fichero(Listado)
            End If
        ElseIf Not Existe_fic(Listado) Then 'Si no existe en la ruta ubicada, buscar en Glo_Path.
            Listado = Glo_Path + Nombre_Fichero(Listado)
            If Not Existe_fic(Listado) Then
                If SqlServer Then
                    Listado = AppDrive + "\BRALETRO-S7\" + Nombre_Fichero(Listado)
                Else
                    Listado = AppDrive + "\WSOFYS-7\" + Nombre_Fichero(Listado)
                End If
            End If
        End If
        ' This is the final check after every fallback. In an unattended task it fails silently
        ' with only Hay_Error set.
        If Not Existe_fic(Listado, True) Then
            If Not Ejecutando_Tarea Then
                MsgBox("Listado no encontrado. No se pudo generar el archivo " + Nombre_Fichero(Ubicacion))
            End If
            Hay_Error = True : Exit Sub
        End If
        ' The wait cursor stays on until the export starts, except when Procesando_Bucle keeps it
        ' for a surrounding loop.
        Cursor.Current = Cursors.WaitCursor
        ' Without SqlServer the report keeps its own sort order and no server connection is
        ' applied.
        If Not SqlServer Then
            ' OpenReportByTempCopy works on a temporary copy of the .rpt file.
            Listado_Objeto.Load(Listado, OpenReportMethod.OpenReportByTempCopy)
            Carga_Formulas_RPT(Listado_Objeto, Formulas, Cond_Adic)
            ' XML-based reports read their data from Ds_Comun, which must already be filled. If it
            ' is Nothing, the document is closed and disposed and the export stops with Hay_Error
            ' set.
            If Listado_Es_Xml(Listado) Then
                If Ds_Comun Is Nothing Then
                    MsgBox("No hay datos para mostrar. Vuelva a obtener el listado.")
                    Listado_Objeto.Close() : Listado_Objeto.Dispose()
                    If Not Comun_Publico.Procesando_Bucle Then Cursor.Current = Cursors.Arrow
                    Hay_Error = True : Exit Sub
                End If
                Listado_Objeto.SetDataSource(Ds_Comun)
                Dim ReportDocument As New ReportDocument
                ' Each subreport needs its own SetDataSource, because binding the main document
                ' does not reach them. Only subreports placed in the main report's sections are
                ' visited.
                For Each Seccion As Section In Listado_Objeto.ReportDefinition.Sections
                    For Each Objeto As ReportObject In Seccion.ReportObjects
                        If Objeto.Kind = ReportObjectKind.SubreportObject Then
                            Dim SubreportObject As SubreportObject = CType(Objeto, SubreportObject)
                            Dim Subreport As ReportDocument = SubreportObject.OpenSubreport(SubreportObject.SubreportName)
                            Subreport.SetDataSource(Ds_Comun)
                        End If
                    Next
                Next
            ElseIf Protegida Then
                ' Password_Access returns the document that is used from here on.
                Listado_Objeto = Password_Access(Listado_Objeto)
            End If
            ' Conditions are ANDed onto any formula the report already has. For example, "{T.A}=1"
            ' with Condiciones "{T.B}>0" gives "({T.A}=1) AND ({T.B}>0)".
            If Not Nada(Listado_Objeto.RecordSelectionFormula) Then
                If Condiciones <> "" Then Listado_Objeto.RecordSelectionFormula = "(" + Listado_Objeto.RecordSelectionFormula + ") AND (" + Condiciones + ")"
            Else
                Listado_Objeto.RecordSelectionFormula = Condiciones
            End If
            ' Cond_Adic is appended verbatim, so it must carry its own leading operator, such as "
            ' AND ...".
            Listado_Objeto.RecordSelectionFormula += Cond_Adic
            ' If the formula is still empty but the conditions are not, they are set directly.
            If Nada(Listado_Objeto.RecordSelectionFormula) And Not Nada(Condiciones + Cond_Adic) Then
                Listado_Objeto.RecordSelectionFormula = Condiciones + Cond_Adic
            End If
        '-----------------------------------------------------------
        Else
            Listado_Objeto.Load(Listado, OpenReportMethod.OpenReportByTempCopy)
            If Not Nada(Ordenacion) Then
                Dim Campos() As String = Get_Campos(Ordenacion)
                Dim I As Short, J As Short
                For I = 1 To UBound(Campos)
                    If Not Nada(Campos(I)) Then
                        Dim Campo As FieldDefinition = Nothing
                        ' The first table that returns the named field is the one used.
                        For J = 0 To Listado_Objeto.Database.Tables.Count - 1
                            Campo = Listado_Objeto.Database.Tables(J).Fields(Campos(I))
                            If Not IsNothing(Campo) Then Exit For
                        Next J
                        If Not IsNothing(Campo) Then
                            If Listado_Objeto.DataDefinition.SortFields.Count < I Then
                                MsgBox("AVISO: No existe una ordenación por defecto. Los registros no se ordenarán")
                            Else
                                Listado_Objeto.DataDefinition.SortFields(I - 1).Field = Campo
                            End If
                        Else
                            MsgBox("AVISO: Campo " + Campos(I) + " no encontrado en listado " + Listado_Objeto.Name)
                        End If
                    End If
                Next I
            End If
            ' Formulas are loaded after any sort changes and before the data is bound.
            Carga_Formulas_RPT(Listado_Objeto, Formulas, Cond_Adic)
            If Listado_Es_Xml(Listado) Then
                If Ds_Comun Is Nothing Then
                    MsgBox("No hay datos para mostrar. Vuelva a obtener el listado.")
                    Listado_Objeto.Close() : Listado_Objeto.Dispose()
                    If Not Comun_Publico.Procesando_Bucle Then Cursor.Current = Cursors.Arrow
                    Hay_Error = True : Exit Sub
                End If
                Listado_Objeto.SetDataSource(Ds_Comun)
                Dim ReportDocument As New ReportDocument
                For Each Seccion As Section In Listado_Objeto.ReportDefinition.Sections
                    For Each Objeto As ReportObject In Seccion.ReportObjects
                        If Objeto.Kind = ReportObjectKind.SubreportObject Then
                            Dim SubreportObject As SubreportObject = CType(Objeto, SubreportObject)
                            Dim Subreport As ReportDocument = SubreportObject.OpenSubreport(SubreportObject.SubreportName)
                            Subreport.SetDataSource(Ds_Comun)
                        End If
                    Next
                Next
                ' Both the XML and the non-XML report are connected to the server with
                ' View_Change.
                Conecta_Servidor(Listado_Objeto, View_Change)
            Else
                Conecta_Servidor(Listado_Objeto, View_Change)
            End If
            ' The same merging rules as the other branch apply here.
            If Not Nada(Listado_Objeto.RecordSelectionFormula) Then
                If Condiciones <> "" Then Listado_Objeto.RecordSelectionFormula = "(" + Listado_Objeto.RecordSelectionFormula + ") AND (" + Condiciones + ")"
            Else
                Listado_Objeto.RecordSelectionFormula = Condiciones
            End If
            Listado_Objeto.RecordSelectionFormula += Cond_Adic
            If Nada(Listado_Objeto.RecordSelectionFormula) And Not Nada(Condiciones + Cond_Adic) Then
                Listado_Objeto.RecordSelectionFormula = Condiciones + Cond_Adic
            End If
        End If
        ' For a few Empresa values, printer and paper are taken from the first Ds_Lis row whose
        ' NOMCFGLIS equals the report file name. Añade_Cfglis runs first with that name.
        If Empresa("MORENO") Or Empresa("SORIANO") Or Empresa("MELRILIX") Or Empresa("CELDA") Or Empresa("PROFESA") Then
            Dim Impresora As String
            Dim Dattile As String = Nombre_Fichero(Listado)
            Dim Select_str As String

            Añade_Cfglis(Dattile)
            ' Single quotes are doubled so the name is valid inside the DataTable.Select filter.
            Select_str = "NOMCFGLIS = '" + Replace(Dattile, "'", "''") + "'"

            Dim Filterrows() As DataRow = Ds_Lis.Tables(0).Select(Select_str)
            If UBound(Filterrows) <> -1 Then
                Impresora = Cadena(Filterrows(0).Item("IMPCFGLIS"))
                If Impresora <> "" Then
                    ' The stored printer name goes through Busca_Impresora before it is assigned.
                    Listado_Objeto.PrintOptions.PrinterName = Busca_Impresora(Impresora)
                End If
                ' A PAPCFGLIS of zero or less leaves the report's paper size unchanged.
                If Valor(Filterrows(0).Item("PAPCFGLIS")) > 0 Then
                    Listado_Objeto.PrintOptions.PaperSize = Valor(Filterrows(0).Item("PAPCFGLIS"))
                End If
            End If
        End If
        ' From here CRExportOptions refers to the document's own ExportOptions, so every setting
        ' below applies to this report.
        CRExportOptions = Listado_Objeto.ExportOptions
        Select Case Formato
            Case "PDF"
                CRExportOptions.ExportFormatType = ExportFormatType.PortableDocFormat
            Case "XLS"
                CRExportOptions.ExportFormatType = ExportFormatType.Excel
            Case "DOC"
                CRExportOptions.ExportFormatType = ExportFormatType.WordForWindows
            Case Else
                ' An unknown format shows a message and stops before anything is exported.
                MsgBox("Formato " + Formato + " no válido. Formatos posibles: PDF, XLS, DOC")
                Exit Sub
        End Select
        CRExportOptions.ExportDestinationType = ExportDestinationType.DiskFile
        CRDiskFileDestinationOptions.DiskFileName = Ubicacion
        CRExportOptions.DestinationOptions = CRDiskFileDestinationOptions
        ' Excel output has no column headings and a fixed column width of 300.
        If Formato = "XLS" Then
            CRExcelFormatOptions.ExcelTabHasColumnHeadings = False
            CRExcelFormatOptions.ExcelUseConstantColumnWidth = True
            CRExcelFormatOptions.ExcelConstantColumnWidth = 300
            Listado_Objeto.ExportOptions.FormatOptions = CRExcelFormatOptions
        End If
        ' The log shows the final selection formula, printer and paper after every change above.
        Depura("Exportando listado " + Listado + " en fichero " + Ubicacion +
               ". Formulas : " + Formulas +
               " Condiciones : " + Listado_Objeto.RecordSelectionFormula +
               " Impresora : " + Listado_Objeto.PrintOptions.PrinterName + " Papel : " + Listado_Objeto.PrintOptions.PaperSize.ToString, False)
        If Not Comun_Publico.Procesando_Bucle Then Cursor.Current = Cursors.Arrow
        ' In an unattended task a failed export is retried up to 10 more times, with Retardo(30)
        ' between tries. After that, or at the first failure when interactive, it gives up with
        ' Hay_Error set, without raising the error.
        Dim Int_Exportado As Short = 0
        Do
            Try
                Listado_Objeto.Export()
            Catch ex As Exception
                If Ejecutando_Tarea Then
                    If Int_Exportado < 10 Then
                        Int_Exportado += 1 : Retardo(30) : Continue Do
                    End If
                Else
                    MsgBox(Glo_Catalogo + " " + ex.Message + vbCrLf + "No se pudo generar el archivo " + Nombre_Fichero(Ubicacion))
                End If
                Hay_Error = True
            End Try
            Exit Do
        Loop
        ' The document is closed and disposed whether or not the export succeeded.
        Listado_Objeto.Close()
        Listado_Objeto.Dispose() : Listado_Objeto = Nothing

        ' Firmar_PDF runs on the output file only under Glo_Desarrollo and one Empresa check.
        If Glo_Desarrollo And Empresa("CALVALIA") Then
            Firmar_PDF(Ubicacion)
        End If

        If Not Comun_Publico.Procesando_Bucle Then Cursor.Current = Cursors.Arrow
        ' The file is opened only when Abre_Fic is "S" and the export left a file behind.
        If Abre_Fic = "S" And Existe_fic(Ubicacion) Then Abre_Fichero(Ubicacion, "", False, "")
        ' Inside a processing loop, the wait cursor is put back for the caller's next step.
        If Comun_Publico.Procesando_Bucle Then Cursor.Current = Cursors.WaitCursor
    End Sub
    '-----------------------------------------------------------------------------------
    Public Sub Ayuda(ByVal Tema_Pantalla As String)
        Dim Version As String, Nombre_Fichero As String
        Dim Campos() As String, Campos_Puntic() As String
        Dim Ix As Short, Abierta As Boolean  'Abierta = Html abierto en modo Online Google Web Braletro
        ' A topic with no "|" is normalised to two fields. Video links become "link|" and screen
        ' names become "|name", so the link is always in Campos(1) and the screen name in
        ' Campos(2). For example, "CLIENTES" becomes "|CLIENTES".
        If InStr(Tema_Pantalla, "|") = 0 Then
            If InStr(Tema_Pantalla, "youtu") > 0 Then
                Tema_Pantalla = Tema_Pantalla + "|"
            Else
                Tema_Pantalla = "|" + Tema_Pantalla
            End If
        End If
        Campos = Get_Campos(Tema_Pantalla)
        If InStr(Tema_Pantalla, "youtu") > 0 Then
            ' The default is to play the video. Only in development, and only when a second field
            ' exists, is the user asked, with "A" as the proposed answer. Any answer other than
            ' "V" falls through to the help page.
            Version = "V"
            If UBound(Campos) >= 2 AndAlso (Glo_Desarrollo Or Glo_DesarrolloBraletro) Then
                Version = InputBox("Ver vídeo Youtube o Ayuda (V/A)", "Youtube / Ayuda (V/A)", "A")
            End If
            If Version = "V" Then
                If InStr(LCase(Par("NAVEGADOR")), "safari") > 0 Then
                    ' With Safari a scheme is added when the field has no "http". This applies to
                    ' the whole field, so only the first URL of a ";" list gets it.
                    If InStr(Campos(1), "http") = 0 Then Campos(1) = "http://" + Campos(1)
                End If
                Abierta = True
                ' Each ";"-separated URL starts its own browser process, one second apart.
                Campos_Puntic = Get_Campos_PuntiComa(Campos(1))
                For Ix = 1 To UBound(Campos_Puntic)
                    Process.Start(Par("NAVEGADOR"), Campos_Puntic(Ix))
                    Sleep(1000)
                Next Ix
            End If
        End If
        ' The help page is reached when no video was opened.
        If Not Abierta Then
            ' Online help is the default, and only development builds ask for it.
            Version = "S"
            If Glo_Desarrollo Or Glo_DesarrolloBraletro Then
                Version = InputBox("Versión Online (S/N)", "Versión Online (S/N)", "S")
            End If
            ' The "N" answer works with the local help file for the screen in Campos(2) on the
            ' shared help folder.
            If Version = "N" Then
                Nombre_Fichero = "\\ayuda-red.example\COMPARTIDO\AYUDA-7OK\" + Cadena(Campos(2)) + ".htm"
                Do
                    If Not Existe_fic(Nombre_Fichero) Then
                        ' When the file is missing the user may create it. The default button is
                        ' No, and declining leaves the loop and ends at the warning below.
                        If vbYes <> MsgBox("¿Desea crear ahora el fichero de ayuda de la pantalla " + Cadena(Campos(2)) + "?", vbYesNo + vbDefaultButton2) Then
                            Exit Do
                        End If
                        ' A blank template is copied, and the loop then finds the new file and
                        ' opens it with the WORD option.
                        FileCopy("\\ayuda-red.example\COMPARTIDO\AYUDA-7OK\A-VACIA.htm", Nombre_Fichero)
                    Else
                        Abre_Fichero(Nombre_Fichero, "WORD", False, "")
                        Exit Sub
                    End If
                Loop
                MsgBox("AVISO: El fichero " + Nombre_Fichero + " NO EXISTE" + vbCrLf + "Hay que mirar si está en la carpeta AYUDA-7 y pasarlo a AYUDA-7OK convirtiéndolo con el Html Worksop", vbCritical + vbSystemModal)
                Exit Sub
            End If
            ' The online address is built from the screen name, with the same Safari scheme rule
            ' and one browser process per ";" part, but with no pause between them.
            Campos(2) = "www.ayuda-programa.example/ayuda/" + Campos(2) + ".htm"
            If InStr(LCase(Par("NAVEGADOR")), "safari") > 0 Then
                If InStr(Campos(2), "http") = 0 Then Campos(2) = "http://" + Campos(2)
            End If
            Campos_Puntic = Get_Campos_PuntiComa(Campos(2))
            For Ix = 1 To UBound(Campos_Puntic)
                Process.Start(Par("NAVEGADOR"), Campos_Puntic(Ix))
            Next Ix
        End If
    End Sub
    '-----------------------------------------------------------------------------------
End Module
