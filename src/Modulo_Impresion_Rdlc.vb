' Prints RDLC reports held in the shared Rdls cache. Imprime loads the cached definition and fills
' its parameters from the formula string. It then builds one data source per table, by running SQL
' or by taking Ds_Comun for XML listings, and picks the printer. Export renders each page to an
' EMF memory stream, and Print then sends the streams to the printer one PrintPage event at a
' time, so Export must run first. For CAC_TIC listings, Arreglos_Rdl stretches the page height by
' row count, and printing uses zero margins and an image sized from the page dimensions.
Imports System.IO
Imports System.Text
Imports System.Drawing.Imaging
Imports Microsoft.Reporting.WinForms

Module Modulo_Impresion_Rdlc
  ''' <summary>
  ''' Grows the page height of report iRdl by LinVar per line, always starting from its original
  ''' height, so repeated calls do not accumulate. For example, an original height of 10 with 20
  ''' lines gives 10 + 1 × 20 = 30, or 10 + 0.6 × 20 = 22 for MIVIDEX.
  ''' </summary>
  Public Sub Arreglos_Rdl(Lineas As Integer, iRdl As Integer)
    Dim tamV As String
    Dim LinVar As Double

    If Empresa("MIVIDEX") Then
      LinVar = 0.6
    Else
      LinVar = 1
    End If
    tamV = Valor_Update(Valor(Rdls(iRdl).OriginalPageHeight) + LinVar * Lineas) & "cm"
    With Rdls(iRdl)
      Dim Rdl As String = Replace(.XmlRdl.OuterXml, "<PageHeight>" & .PageHeight, "<PageHeight>" & tamV)
      .XmlRdl.LoadXml(Rdl)
      ' PageHeight is updated after the XML so that the next call's Replace finds the height
      ' currently written in the XML.
      .PageHeight = tamV
    End With
  End Sub

  Public Class Impresion_Rdlc
    Implements IDisposable
    ''' <summary>
    ''' Index of the next stream PrintPage draws; Print resets it to 0 before each job.
    ''' </summary>
    Private m_currentPageIndex As Integer
    ''' <summary>
    ''' Holds one memory stream per rendered page, in render order.
    ''' </summary>
    Private m_streams As IList(Of Stream)
    ''' <summary>
    ''' Render callback, called once for each page the renderer produces; every stream is kept in
    ''' m_streams so PrintPage can read it and Dispose can close it.
    ''' </summary>
    Private Function CreateStream(ByVal name As String, ByVal fileNameExtension As String, ByVal encoding As Encoding,
                                  ByVal mimeType As String, ByVal willSeek As Boolean) As Stream
      Dim stream As Stream = New MemoryStream()
      m_streams.Add(stream)
      Return stream
    End Function
    Private Sub Export(ByVal Report As LocalReport, ByVal deviceInfo As String)
      Dim warnings As Warning() = Nothing
      m_streams = New List(Of Stream)()

      Report.Render("Image", deviceInfo, AddressOf CreateStream, warnings)
      For Each stream As Stream In m_streams
        ' Rewinds each stream after rendering so that Metafile reads each page from its start.
        stream.Position = 0
      Next
    End Sub
    Private Sub PrintPage(sender As Object, ev As System.Drawing.Printing.PrintPageEventArgs)
      Dim pageImage As New Drawing.Imaging.Metafile(m_streams(m_currentPageIndex))
      Dim Ancho_Pagina As Integer
      Dim Alto_Pagina As Integer
      Dim myRectangle As Rectangle
      Dim Ancho_Imagen As Integer
      Dim Alto_Imagen As Integer
      ' Outside CAC_TIC, the rectangle is shifted back by the hard margins so the image covers the
      ' whole physical page; for example, HardMarginX 25 gives a left edge of -25.
      If InStr(Listado_Modulo, "CAC_TIC") = 0 Then
        myRectangle = New Rectangle(ev.PageBounds.Left - CType(ev.PageSettings.HardMarginX, Integer),
                                                ev.PageBounds.Top - CType(ev.PageSettings.HardMarginY, Integer),
                                                ev.PageBounds.Width,
                                                ev.PageBounds.Height)
      Else
        Ancho_Pagina = 40
        Alto_Pagina = 39
        ' For example, MyWidth 8 and MyHeight 10 give a 320 × 390 rectangle at the origin.
        Ancho_Imagen = MyWidth * Ancho_Pagina
        Alto_Imagen = MyHeight * Alto_Pagina
        myRectangle = New Rectangle(0, 0, Ancho_Imagen, Alto_Imagen)
      End If
      ev.Graphics.FillRectangle(Brushes.White, myRectangle)
      ev.Graphics.DrawImage(pageImage, myRectangle)
      pageImage.Dispose()
      m_currentPageIndex += 1
      ' With 3 streams, the third call sets the index to 3 and stops the job, so PrintPage runs
      ' once per stream.
      ev.HasMorePages = (m_currentPageIndex < m_streams.Count)
    End Sub

    ''' <summary>
    ''' Impresora, MyWidth and MyHeight are set in Imprime, and Listado_Modulo in Print; PrintPage
    ''' later reads the size fields and Listado_Modulo.
    ''' </summary>
    Dim Impresora As String
    Dim MyWidth As Integer
    Dim MyHeight As Integer
    Dim Listado_Modulo As String
    ''' <summary>
    ''' Needs Export to have filled m_streams and throws otherwise. An empty Impresora keeps the
    ''' default printer, and an invalid printer setting throws before any page prints.
    ''' </summary>
    Private Sub Print(ByVal Listado As String)
      Listado_Modulo = Listado
      If m_streams Is Nothing OrElse m_streams.Count = 0 Then
        Throw New Exception("Error: no stream to print.")
      End If
      Dim printDoc As New System.Drawing.Printing.PrintDocument
      If Impresora <> "" Then
        printDoc.PrinterSettings.PrinterName = Impresora
      End If
      If Not printDoc.PrinterSettings.IsValid Then
        Throw New Exception("Error: cannot find the default printer.")
      Else
        AddHandler printDoc.PrintPage, AddressOf PrintPage
        m_currentPageIndex = 0
        printDoc.DocumentName = Glo_Usu & " (" & Environment.MachineName & ") : " & Nombre_Fichero(Listado)
        ' CAC_TIC listings print with zero margins and a 0 × 0 paper size.
        If InStr(Listado_Modulo, "CAC_TIC") <> 0 Then
          Dim noMargins As Drawing.Printing.Margins = New Drawing.Printing.Margins(0, 0, 0, 0)
          Dim nopapersize As Drawing.Printing.PaperSize = New Drawing.Printing.PaperSize("", 0, 0)
          printDoc.DefaultPageSettings.PaperSize = nopapersize
          printDoc.DefaultPageSettings.Margins = noMargins
        End If
        printDoc.Print()
      End If
    End Sub
    ''' <summary>
    ''' Builds, renders and prints a listing in one pass. When data definitions are wrong, it shows
    ''' a message and returns before anything prints.
    ''' </summary>
    Public Sub Imprime(ByVal Nombre_Listado As String, ByVal Condiciones_Sql As String, ByVal Formulas As String, ByVal NombreImpresora As String, ByVal View_Change As String, ByVal IdPantalla As Short)
      Dim i As Integer
      Dim joy As Integer
      Dim l As Integer
      Dim Report As LocalReport = New LocalReport()
      Dim Ds() As ReportDataSource
      Dim Ds_Rdlc() As DataSet
      Dim NumRdl As Integer
      Dim Campos As String
      Dim Tablas As String
      Dim Condiciones_Crystal As String
      Dim Fila() As DataRow
      Dim Select_Rdl As String
      Dim Split_Main() As String
      Dim DeviceInfo As String

      Dim pd As New Printing.PrintDocument

      Ds_Rdlc = Nothing

      Condiciones_Crystal = Condicion_Crystal_Sql(Condiciones_Sql)
      NumRdl = RdlsRam_Cargado(Nombre_Listado)
      Carga_Formulas_RDL(NumRdl, Formulas)
      Report.LoadReportDefinition(New StringReader(Rdls(NumRdl).XmlRdl.OuterXml))

      If Report.GetParameters.Count > 0 Then
        Split_Main = Get_Campos(Quita_Parentesis(Formulas))
        For i = 0 To Report.GetParameters.Count - 1
          ' Split_Main is read in pairs from index 1, with a name at odd l and its value at l + 1.
          ' A pair whose name equals a report parameter sets that parameter, and unmatched
          ' parameters keep their defaults.
          For l = 1 To UBound(Split_Main) Step 2
            If Report.GetParameters(i).Name = Split_Main(l) Then
              Report.SetParameters(New ReportParameter(Report.GetParameters(i).Name, Split_Main(l + 1)))
            End If
          Next
        Next
      End If
      If Listado_Es_Xml(Nombre_Listado) Then
        ReDim Ds(0)
        Ds(0) = New ReportDataSource()
        Ds(0).Value = Ds_Comun.Tables(0)
        Ds(0).Name = "DataSet1"
        Report.DataSources.Add(Ds(0))
      Else
        ' Index 0 stays unused. Data sources are named DataSet1 to DataSetN to match the table
        ' index.
        ReDim Ds(UBound(Rdls(NumRdl).TablasRdl))
        ReDim Ds_Rdlc(UBound(Rdls(NumRdl).TablasRdl))
        For joy = 1 To UBound(Rdls(NumRdl).TablasRdl)
          ' For L11_ and L12_ listings, Campos, Select_Rdl and Tablas are cleared and then passed
          ' to CamposSel_View_Change together with View_Change.
          If InStr(Nombre_Listado, "\L11_") > 0 Or InStr(Nombre_Listado, "\L12_") > 0 Then
            Campos = ""
            Select_Rdl = ""
            Tablas = ""
            CamposSel_View_Change(Nombre_Listado, Condiciones_Crystal, Campos, Rdls(NumRdl).CamposRdl(joy), Select_Rdl, Rdls(NumRdl).TablasRdl(joy) & " " & Rdls(NumRdl).JoinsRdl(joy), Tablas, View_Change)
          Else
            Select_Rdl = Rdls(NumRdl).CamposRdl(joy)
            Tablas = Rdls(NumRdl).TablasRdl(joy) & " " & Rdls(NumRdl).JoinsRdl(joy)
            Campos = Condiciones_Crystal
          End If
          Dim sel_crystal As String
          sel_crystal = "SELECT " & Select_Rdl & " FROM "
          ' If the tables text already has a WHERE, the conditions are added with AND; for
          ' example, "T WHERE X=1" with "Y=2" gives "T WHERE X=1 AND (Y=2)".
          If CInt(InStr(Tablas, " WHERE ")) > 0 Then
            sel_crystal = sel_crystal & Tablas & " AND (" & Campos & ")"
          Else
            sel_crystal = sel_crystal & Tablas & " WHERE " & Campos
          End If
          ' When the stored select has this marker, the stored select plus Group_Order is used
          ' instead, without the built conditions. With a screen index other than -1, that form's
          ' Panta translates its fields.
          If InStr(Rdls(NumRdl).SelectRdl(joy), "/*JALMERA") > 0 Then
            sel_crystal = Rdls(NumRdl).SelectRdl(joy) & Rdls(NumRdl).Group_Order(joy)
            If IdPantalla <> -1 Then
              With Forms(IdPantalla)
                sel_crystal = .Panta.Traduce_Campos(sel_crystal, False)
              End With
            End If
          End If
          Ds_Rdlc(joy) = Sel(sel_crystal, "", "", False, False, "", "", False)
          Ds(joy) = New ReportDataSource()
          If Ds_Rdlc(joy).Tables.Count <> 0 Then
            Ds(joy).Value = Ds_Rdlc(joy).Tables(0)
            Ds(joy).Name = "DataSet" & joy
            Report.DataSources.Add(Ds(joy))
          Else
            MsgBox("AVISO: Definición incorrecta de datos para el listado")
            Exit Sub
          End If
        Next
      End If

      Impresora = ""
      ' Single quotes are doubled for the DataTable filter. Fila(0) is read only when the caller
      ' passed no printer name.
      Fila = Ds_Lis.Tables(0).Select("NOMCFGLIS = '" & Replace(Nombre_Fichero(Nombre_Listado), "'", "''") & "'")
      If NombreImpresora = "" Then
        NombreImpresora = Cadena(Fila(0)("IMPCFGLIS"))
      End If
      If NombreImpresora <> "" Then
        ' The resolved name is kept in Impresora for Print; if no name is found anywhere, Print
        ' uses the default printer.
        Impresora = Version7.Busca_Impresora(NombreImpresora)
        pd.PrinterSettings.PrinterName = Impresora
      End If

      If InStr(Nombre_Listado, "CAC_TIC") > 0 Then
        ' Must run before the page sizes and DeviceInfo below are read, since it rewrites
        ' PageHeight using the row count of the first table.
        Modulo_Impresion_Rdlc.Arreglos_Rdl(Ds_Rdlc(1).Tables(0).Rows.Count, NumRdl)
      End If

      ' Dots become commas before Valor converts the size; for example, "8.5cm" becomes "8,5cm".
      MyWidth = Valor(Replace(Rdls(NumRdl).PageWidth, ".", ","))
      MyHeight = Valor(Replace(Rdls(NumRdl).PageHeight, ".", ","))

      ' Asks the Image renderer for EMF pages with the cached page size and margins, which is the
      ' format PrintPage loads as a Metafile.
      DeviceInfo = "<DeviceInfo><OutputFormat>EMF</OutputFormat><PageWidth>" & Rdls(NumRdl).PageWidth & "</PageWidth><PageHeight>" &
        Rdls(NumRdl).PageHeight & "</PageHeight><MarginTop>" & Rdls(NumRdl).TopMargin &
        "</MarginTop><MarginLeft>" & Rdls(NumRdl).LeftMargin & "</MarginLeft><MarginRight>" & Rdls(NumRdl).RightMargin &
        "</MarginRight><MarginBottom>" & Rdls(NumRdl).BottomMargin & "</MarginBottom></DeviceInfo>"

      Depura("      IMPRESORA : " & pd.PrinterSettings.PrinterName, False)
      Depura("      PAPEL : " & DeviceInfo, False)

      Export(Report, DeviceInfo)
      Print(Nombre_Listado)
    End Sub
    ''' <summary>
    ''' Closes every page stream; a second call does nothing because the list is set to Nothing.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
      If m_streams IsNot Nothing Then
        For Each stream As Stream In m_streams
          stream.Close()
        Next
        m_streams = Nothing
      End If
    End Sub
  End Class

End Module
