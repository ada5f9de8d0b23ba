' Prints a report that is already loaded in memory and checks documents before they are emailed.
' Rpts_Ram_Imprime searches the Rpts array for a report by path. It then sets the printer, record
' selection, formulas, sort field and XML data source, and prints through Crystal Reports. Rpts,
' RptsCondicionFija and RptsCopias are read as parallel arrays under the same index. Ds_Comun,
' CTSTiempos and Glo_Desarrollo are shared state that control the data, the timing log and
' development prompts. Previa_Envio_Email is independent: it runs SQL checks for zero-total
' document lines when parameter IMPDOC0 is "N".
Partial Module Comun_Publico

  ''' <summary>
  ''' Applies filter, formulas, sort and copies to the loaded report whose path is Listado, then
  ''' prints it. Returns False only when no loaded report matches, the XML data is
  ''' missing or the pre-print check fails.
  ''' </summary>
  Public Function Rpts_Ram_Imprime(ByVal Listado As String, ByVal Condiciones As String, ByVal Formulas As String,
        ByVal Ordenacion As String, ByVal CopiasManual As String, ByVal Impresora As String, ByVal Pantalla As String,
        Optional ByVal PagIni As String = "", Optional ByVal PagFin As String = "") As Boolean

    Dim i As Integer
    Dim errores As String = ""
    Dim Copias As String
    Dim ImpresoraActual As String
    Dim TA As Integer                                                 'Para medir tiempos de respuesta
    Dim TB As Integer
    Dim I1 As Integer
    Dim PI As Integer
    Dim PF As Integer

    ' The search starts at index 1, so slot 0 of Rpts is never matched. The first report whose
    ' FilePath equals Listado is used, and the function returns from inside the loop.
    For i = 1 To UBound(Rpts)
      If Rpts(i).FilePath = Listado Then
        ' The printer is replaced only when a name is given and the current printer name does not
        ' contain it. For example, "HP" already matches "HP LaserJet 4", so no lookup is made.
        If (Not Nada(Impresora, False)) And InStr(Rpts(i).PrintOptions.PrinterName, Impresora) = 0 Then
          ImpresoraActual = Busca_Impresora(Impresora)
          Rpts(i).PrintOptions.PrinterName = ImpresoraActual
        End If

        Depura("LISTADO DE RAM:" & Rpts(i).FilePath & " Impresora :" & Rpts(i).PrintOptions.PrinterName &
               ": Papel:" & Rpts(i).PrintOptions.PaperSize.ToString, False)

        ' The caller's condition and the report's fixed condition are joined with no separator, so
        ' any joining operator must already be inside those strings.
        Rpts(i).RecordSelectionFormula = Condiciones & RptsCondicionFija(i)
        Carga_Formulas_RPT(Rpts(i), Formulas, "") : Dim FDN As CrystalDecisions.CrystalReports.Engine.FieldDefinition = Nothing

        ' When a sort field is named, tables are searched in order and the first table that has
        ' the field supplies it. Only the report's first existing sort field is replaced; none is
        ' ever added.
        If Not Nada(Ordenacion, False) Then
          If Not Nada(Ordenacion, False) Then
            For I1 = 0 To Rpts(i).Database.Tables.Count - 1
              FDN = Rpts(i).Database.Tables(I1).Fields(Ordenacion)
              If Not IsNothing(FDN) Then Exit For
            Next
            If Not IsNothing(FDN) Then
              If Rpts(i).DataDefinition.SortFields.Count = 0 Then
                MsgBox("AVISO: No existe una ordenación por defecto. Los registros no se ordenarán")
              Else
                Rpts(i).DataDefinition.SortFields(0).Field = FDN
              End If
            Else
              MsgBox("AVISO: Campo " & Ordenacion & " no encontrado en listado " & Rpts(i).Name)
            End If
          End If
        End If

        ' XML-backed reports take their data from Ds_Comun. If it is Nothing, the function returns
        ' False before anything prints.
        If Listado_Es_Xml(Listado) Then
          If Ds_Comun Is Nothing Then
            MsgBox("No hay datos para mostrar. Vuelva a obtener el listado.")
            Return False
          End If
          Rpts(i).SetDataSource(Ds_Comun)

          Dim RDSUB As New CrystalDecisions.CrystalReports.Engine.ReportDocument
          Dim Secciones As CrystalDecisions.CrystalReports.Engine.Sections = Rpts(i).ReportDefinition.Sections
          Dim Seccion As CrystalDecisions.CrystalReports.Engine.Section
          Dim Objetos As CrystalDecisions.CrystalReports.Engine.ReportObjects
          Dim Objeto As CrystalDecisions.CrystalReports.Engine.ReportObject
          Dim Sub_informe As CrystalDecisions.CrystalReports.Engine.SubreportObject
          ' Walks every object in every section. Each subreport is opened by its name and given
          ' the same Ds_Comun dataset as the main report.
          For Each Seccion In Secciones
            Objetos = Seccion.ReportObjects
            For Each Objeto In Objetos
              If Objeto.Kind = CrystalDecisions.Shared.ReportObjectKind.SubreportObject Then
                Sub_informe = Objeto
                RDSUB = Sub_informe.OpenSubreport(Sub_informe.SubreportName)
                RDSUB.SetDataSource(Ds_Comun)
              End If

            Next
          Next

        End If

        Controla("Imprime " & Listado & ". " & Condiciones)

        ' Refresh runs after selection, formulas, sort and data are set, so the print uses them.
        Rpts(i).Refresh()
        ' A manual copy count wins. Otherwise the report's stored count is used, and "1" is used
        ' when that is blank. Example: CopiasManual "" and RptsCopias(i) "" gives Copias "1".
        If Not Nada(CopiasManual, True) Then
          Copias = CopiasManual
        Else
          Copias = RptsCopias(i)
          If Nada(Copias, True) Then Copias = "1"
        End If

        If Not Nada(Impresora, False) Then
          If InStr(Rpts(i).PrintOptions.PrinterName, Impresora) = 0 Then
            ImpresoraActual = Busca_Impresora(Impresora)
          End If
        End If

        ' If the report is not authorised, nothing is printed, but the function still returns True
        ' below.
        If Listado_Autorizado(Rpts(i).FilePath) Then
          ' PI and PF stay 0 unless either page bound is given. In PrintToPrinter, 0 for both
          ' start and end page prints the whole report.
          PI = 0 : PF = 0
          If PagIni <> "" Or PagFin <> "" Then
            PI = Valor(PagIni)
            PF = Valor(PagFin)
          End If
          If PI > PF Then MsgBox("AVISO: La página inicial (" & PI & ") no puede ser menor que la página final (" & PF & ")")

          ' The pre-print hook can stop the job; that returns False before anything reaches the
          ' printer.
          If Not Previa_Documentos_Impresion(errores, Condiciones, Rpts(i).FilePath) Then
            MsgBox("No pudo imprimir")
            Return False
          End If

          ' From here on, errors do not throw. They are recorded in Err and checked once after the
          ' loop, so a failed job does not stop later jobs.
          On Error Resume Next : Dim I3 As Short = 1 : Dim I4 As Short = 1
          ' For paths containing CAC_TIC, compared in upper case, several copies are split into
          ' separate one-copy jobs. Example: Copias "3" gives I4 = 3 and three PrintToPrinter
          ' calls, each with 1 copy. Other reports send all copies in a single job.
          If InStr(UCase(Rpts(i).FilePath), "CAC_TIC") > 0 And Copias > 1 Then
            I3 = 1 : I4 = Copias : Copias = 1
          End If

          For I3 = 1 To I4
            ' In development mode, each job asks for confirmation with No as the default.
            ' Answering No skips only that job.
            If Glo_Desarrollo Then
              If MsgBoxResult.Yes = MsgBox("¿IMPRIMIR " & Rpts(i).FileName & "?", MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2) Then

                If CTSTiempos <> 0 Then
                  ' TA and TB are millisecond tick counts, so the gap holds across minute changes.
                  ' A job is logged when the gap is over CTSTiempos.
                  TA = Environment.TickCount
                End If
                ' Copies are sent uncollated, and the page range PI to PF is applied.
                Rpts(i).PrintToPrinter(Copias, False, PI, PF)
                If CTSTiempos <> 0 Then
                  TB = Environment.TickCount
                  If CLng(TB) - TA > CTSTiempos Then
                    Controla_Braletro("LISTADO:" & Rpts(i).FilePath & " Impresora :" & Rpts(i).PrintOptions.PrinterName &
                                   ": Papel:" & Rpts(i).PrintOptions.PaperSize.ToString, "TIEMPOS")
                  End If
                End If
              End If
            Else
              ' This branch applies the same timing log as the development branch, but without the
              ' confirmation prompt.
              If CTSTiempos <> 0 Then
                TA = Environment.TickCount
              End If
              Rpts(i).PrintToPrinter(Copias, False, PI, PF)
              If CTSTiempos <> 0 Then
                TB = Environment.TickCount
                If CLng(TB) - TA > CTSTiempos Then
                  Controla_Braletro("LISTADO:" & Rpts(i).FilePath & " Impresora :" & Rpts(i).PrintOptions.PrinterName &
                                 ": Papel:" & Rpts(i).PrintOptions.PaperSize.ToString, "TIEMPOS")
                End If
              End If
            End If
          Next

          ' A non-zero Err means at least one job in the loop failed. The reports loaded in memory
          ' are cleared, and the user may retry through Imprime with the original arguments. The
          ' post-print hook runs only when no error occurred.
          If Err.Number <> 0 Then
            MsgBox("***AVISO*** No pudo imprimir el listado " & Rpts(i).FilePath & " en la impresora " & Rpts(i).PrintOptions.PrinterName &
                   vbCr & vbCr & "   Revise la conexión de su impresora, compruebe la conexión de red, verifique que está activa en Windows. " & vbCr &
                   "   Imprima una página de prueba y asegúrese que el formato del listado es compatible con el tipo de impresora seleccionado." & vbCr &
                   "   Puede ocurrir también que la fórmula de selección de registros sea incorrecta (no tenga el FIC. para filtrar los campos). " & vbCr &
                   vbCr & Err.Description)
            Vacia_Listados_Ram()
            If MsgBoxResult.Yes = MsgBox("¿Desea reintentar impresión?", MsgBoxStyle.YesNo) Then
              Imprime(Listado, Condiciones, "", Impresora, Formulas, Ordenacion, CopiasManual, False, PagIni, PagFin, "", True, -1)
            End If
          Else
            Post_Documentos_Impresion(errores, Condiciones, Rpts(i).FilePath)
          End If
          ' Restores normal exception handling before returning True, whether printing worked or
          ' not.
          On Error GoTo 0
        End If

        Return True
      End If
    Next

    ' Reached only when no loaded report has the requested path.
    Return False

  End Function

  ''' <summary>
  ''' Starts as True, and each failing check sets it to False. All applicable checks still run, so
  ''' one call can show more than one warning.
  ''' </summary>
  Public Function Previa_Envio_Email(ByVal Fic As String, ByVal Doc As String, ByVal Tip As String, ByVal Num As String, ByVal Condiciones As String) As Boolean

    Dim sql As String
    Previa_Envio_Email = True
    ' The direct document check needs all four keys: file, document, type and number. Single
    ' quotes in each key are doubled before being placed in the SQL.
    If Fic <> "" And Doc <> "" And Tip <> "" And Num <> "" Then

      ' With IMPDOC0 "N", a CAC document fails if any DAC line has a zero total, a discount other
      ' than 100, a code other than '-', text other than ENVASE or OFERTA, and no matching ENVA
      ' entry.
      If Par("IMPDOC0") = "N" And Fic = "CAC" Then
        'Comprobar si debe enviar el envase de clientes
        sql = "SELECT CODDAC FROM DAC LEFT OUTER JOIN ENVA ON CODDAC = CODENVA WHERE DOCDAC = '" & Replace(Doc, "'", "''") & "' AND TIPDAC = '" & Replace(Tip, "'", "''") & "' AND CDCDAC = '" & Replace(Num, "'", "''") & "' AND TOTDAC = 0 AND DT1DAC <> 100 AND CODDAC <> '-' AND ISNULL(TEXDAC,'') NOT IN ('ENVASE','OFERTA') AND CODENVA IS NULL"
        If Datos.Sel(sql, "", "", False, False, "", "", False).Tables(0).Rows.Count > 0 Then
          ' The warning is suppressed while a task is running, but the result is still False.
          If Not Ejecutando_Tarea Then
            MsgBox("ADVERTENCIA: El documento " & Num & " tiene líneas con total 0" & vbCr & vbCr &
                   "               *** El listado no se puede enviar por email ***", MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly, "IMPRESIÓN DE DOCUMENTOS")
          End If
          Previa_Envio_Email = False
        End If
      End If

      ' Same rule as above, applied to supplier lines in DFC for CFC documents.
      If Par("IMPDOC0") = "N" And Fic = "CFC" Then
        'Comprobar si debe enviar el envase de proveedores
        sql = "SELECT CODDFC FROM DFC LEFT OUTER JOIN ENVA ON CODDFC = CODENVA WHERE DOCDFC = '" & Replace(Doc, "'", "''") & "' AND TIPDFC = '" & Replace(Tip, "'", "''") & "' AND CDCDFC = '" & Replace(Num, "'", "''") & "' AND TOTDFC = 0 AND DT1DFC <> 100 AND CODDFC <> '-' AND ISNULL(TEXDFC,'') NOT IN ('ENVASE','OFERTA') AND CODENVA IS NULL"
        If Datos.Sel(sql, "", "", False, False, "", "", False).Tables(0).Rows.Count > 0 Then
          If Not Ejecutando_Tarea Then
            MsgBox("ADVERTENCIA: El documento " & Num & " tiene líneas con total 0" & vbCr & vbCr &
                   "               *** El listado no se puede enviar por email ***", MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly, "IMPRESIÓN DE DOCUMENTOS")
          End If
          Previa_Envio_Email = False
        End If
      End If

    End If

    ' Condition-based checks turn the Crystal condition into SQL through Condicion_Crystal_Sql and
    ' use it as the WHERE clause. The CAC or CFC check is chosen by whether the condition text
    ' contains CAC.DOCCAC or CFC.DOCCFC.
    If Condiciones <> "" Then
      Dim C As String = Condicion_Crystal_Sql(Condiciones)
      If Par("IMPDOC0") = "N" And InStr(Condiciones, "CAC.DOCCAC") > 0 Then
        'Comprobar si debe enviar el envase de clientes
        sql = "SELECT CODDAC FROM CAC INNER JOIN DAC ON DOCCAC = DOCDAC AND TIPCAC = TIPDAC AND NUMCAC = CDCDAC LEFT OUTER JOIN ENVA ON CODDAC = CODENVA WHERE " & C & " AND TOTDAC = 0 AND DT1DAC <> 100 AND CODDAC <> '-' AND ISNULL(TEXDAC,'') NOT IN ('ENVASE','OFERTA') AND CODENVA IS NULL"
        If Datos.Sel(sql, "", "", False, False, "", "", False).Tables(0).Rows.Count > 0 Then
          If Not Ejecutando_Tarea Then
            MsgBox("ADVERTENCIA: El documento " & Num & " tiene líneas con total 0" & vbCr & vbCr &
                   "               *** El listado no se puede enviar por email ***", MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly, "IMPRESIÓN DE DOCUMENTOS")
          End If
          Previa_Envio_Email = False
        End If
      End If

      ' The supplier check uses the same join through CFC and DFC. If the condition names both
      ' tables, both checks run.
      If Par("IMPDOC0") = "N" And InStr(Condiciones, "CFC.DOCCFC") > 0 Then
        'Comprobar si debe enviar el envase de proveedores
        sql = "SELECT CODDFC FROM CFC INNER JOIN DFC ON DOCCFC = DOCDFC AND TIPCFC = TIPDFC AND NUMCFC = CDCDFC LEFT OUTER JOIN ENVA ON CODDFC = CODENVA WHERE " & C & " AND TOTDFC = 0 AND DT1DFC <> 100 AND CODDFC <> '-' AND ISNULL(TEXDFC,'') NOT IN ('ENVASE','OFERTA') AND CODENVA IS NULL"
        If Datos.Sel(sql, "", "", False, False, "", "", False).Tables(0).Rows.Count > 0 Then
          If Not Ejecutando_Tarea Then
            MsgBox("ADVERTENCIA: El documento " & Num & " tiene líneas con total 0" & vbCr & vbCr &
                   "               *** El listado no se puede enviar por email ***", MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly, "IMPRESIÓN DE DOCUMENTOS")
          End If
          Previa_Envio_Email = False
        End If
      End If
    End If

  End Function


End Module
