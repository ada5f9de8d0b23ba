' Stand-in for Microsoft Report Viewer (Microsoft.Reporting.WinForms: ReportViewer, LocalReport), which no
' registry serves here. Only the types and members that src/ calls (FR_IMPRIMIR.Carga_Pantalla.vb,
' FR_IMPRIMIR.RDL_Vista_Previa.vb, Modulo_Impresion_Rdlc.vb).
' A LocalReport reads its parameters and its fixed texts from the RDLC definition it is given, keeps the
' parameter values and data sources set on it, and lays them out as pages of text: the fixed texts, the
' parameters, then each data source's table. Render("Image") hands each page over as an EMF picture
' (Emf.vb), which is what Modulo_Impresion_Rdlc prints; the viewer shows the same pages.
Imports System.Collections.Generic
Imports System.Drawing.Printing
Imports System.Globalization
Imports System.IO
Imports System.Text
Imports System.Xml.Linq

Namespace Global.Microsoft.Reporting.WinForms
    Public Enum DisplayMode
        Normal = 0
        PrintLayout = 1
    End Enum
    Public Enum ZoomMode
        FullPage = 0
        PageWidth = 1
        Percent = 2
    End Enum
    Public Delegate Function CreateStreamCallback(name As String, extension As String, encoding As System.Text.Encoding, mimeType As String, willSeek As Boolean) As System.IO.Stream
    Public Class Warning
    End Class

    ''' <summary>Shows the pages of its local report as text.</summary>
    Public Class ReportViewer
        Inherits System.Windows.Forms.Control

        Private ReadOnly Texto As New System.Windows.Forms.TextBox()

        Public ReadOnly Property LocalReport As New LocalReport()
        Public Property PrinterSettings As New PrinterSettings()
        Public Property ZoomMode As ZoomMode
        Private Modo As DisplayMode

        Public Sub New()
            Texto.Multiline = True
            Texto.AutoSize = False
            Texto.ReadOnly = True
            Texto.WordWrap = False
            Texto.ScrollBars = System.Windows.Forms.ScrollBars.Both
            Texto.Dock = System.Windows.Forms.DockStyle.Fill
            Texto.Font = New System.Drawing.Font(System.Drawing.FontFamily.GenericMonospace, 9)
            Controls.Add(Texto)
        End Sub

        Protected Overrides Sub OnResize(ByVal e As EventArgs)
            MyBase.OnResize(e)
            ' The text fills the control (Mono keeps a docked text box at its single-line height).
            Texto.Bounds = ClientRectangle
        End Sub

        ''' <summary>Lays the report out again with its current definition, parameters and data.</summary>
        Public Sub RefreshReport()
            Dim Paginas As List(Of List(Of String)) = LocalReport.Paginas(LocalReport.Lineas_Por_Pagina_Vista)
            Dim Todo As New StringBuilder
            For I As Integer = 0 To Paginas.Count - 1
                Todo.Append(String.Join(vbCrLf, Paginas(I))).Append(vbCrLf)
                If Modo = DisplayMode.PrintLayout Then Todo.Append(vbCrLf).Append("- " & (I + 1) & " / " & Paginas.Count & " -").Append(vbCrLf).Append(vbCrLf)
            Next
            Texto.Text = Todo.ToString()
        End Sub

        ''' <summary>Drops the report: a new empty local report takes its place.</summary>
        Public Overloads Sub Reset()
            _LocalReport = New LocalReport()
            Texto.Text = ""
        End Sub

        Public Sub SetDisplayMode(ByVal mode As DisplayMode)
            Modo = mode
        End Sub
    End Class

    Public Class LocalReport
        Friend Const Lineas_Por_Pagina_Vista As Integer = 60

        Private Definicion As XDocument
        Private ReadOnly Valores As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        Public ReadOnly Property DataSources As New ReportDataSourceCollection()

        Public Sub LoadReportDefinition(ByVal reader As TextReader)
            Definicion = XDocument.Load(reader)
        End Sub

        ''' <summary>The parameters the definition declares (ReportParameters/ReportParameter Name=...).</summary>
        Public Function GetParameters() As ReportParameterInfoCollection
            Dim Coleccion As New ReportParameterInfoCollection()
            If Definicion IsNot Nothing Then
                For Each P As XElement In Definicion.Descendants()
                    If P.Name.LocalName = "ReportParameter" AndAlso P.Attribute("Name") IsNot Nothing Then
                        Coleccion.Lista.Add(New ReportParameterInfo(P.Attribute("Name").Value))
                    End If
                Next
            End If
            Return Coleccion
        End Function

        Public Sub SetParameters(ByVal parameter As ReportParameter)
            Valores(parameter.Name) = parameter.Value
        End Sub

        ''' <summary>
        ''' Renders the report's pages. Only the format the program asks for is served: "Image", one EMF
        ''' picture per page, each written to a stream from createStream; the page size and margins come
        ''' from the DeviceInfo (PageWidth, PageHeight, MarginTop, MarginLeft, MarginBottom).
        ''' </summary>
        Public Sub Render(ByVal format As String, ByVal deviceInfo As String, ByVal createStream As CreateStreamCallback, ByRef warnings As Warning())
            If Not String.Equals(format, "Image", StringComparison.OrdinalIgnoreCase) Then Throw New NotSupportedException("Render format " & format)
            If Definicion Is Nothing Then Throw New InvalidOperationException("The report definition has not been specified")
            Dim Info As XElement = If(String.IsNullOrEmpty(deviceInfo), New XElement("DeviceInfo"), XElement.Parse(deviceInfo))
            Dim Ancho As Double = Pulgadas(Info.Element("PageWidth"), 8.27)
            Dim Alto As Double = Pulgadas(Info.Element("PageHeight"), 11.69)
            Dim Margen_Izquierdo As Double = Pulgadas(Info.Element("MarginLeft"), 0.4)
            Dim Margen_Superior As Double = Pulgadas(Info.Element("MarginTop"), 0.4)
            Dim Margen_Inferior As Double = Pulgadas(Info.Element("MarginBottom"), 0.4)
            Dim Por_Pagina As Integer = Emf.Lineas_Que_Caben(Alto - Margen_Superior - Margen_Inferior)
            Dim N As Integer = 0
            For Each Pagina As List(Of String) In Paginas(Por_Pagina)
                N += 1
                Dim Flujo As Stream = createStream("Pagina" & N, "emf", Nothing, "image/x-emf", True)
                Emf.Escribe_Pagina(Flujo, Pagina, Ancho, Alto, Margen_Izquierdo, Margen_Superior)
            Next
            warnings = New Warning() {}
        End Sub

        ''' <summary>A size such as "21cm", "8.5in" or "210mm", in inches.</summary>
        Private Shared Function Pulgadas(ByVal Elemento As XElement, ByVal Defecto As Double) As Double
            If Elemento Is Nothing Then Return Defecto
            Dim S As String = Elemento.Value.Trim().ToLowerInvariant().Replace(","c, "."c)
            Dim Factor As Double = 1
            If S.EndsWith("cm") Then
                Factor = 1 / 2.54 : S = S.Substring(0, S.Length - 2)
            ElseIf S.EndsWith("mm") Then
                Factor = 1 / 25.4 : S = S.Substring(0, S.Length - 2)
            ElseIf S.EndsWith("in") Then
                S = S.Substring(0, S.Length - 2)
            ElseIf S.EndsWith("pt") Then
                Factor = 1 / 72 : S = S.Substring(0, S.Length - 2)
            End If
            Dim Valor As Double
            If Not Double.TryParse(S, NumberStyles.Float, CultureInfo.InvariantCulture, Valor) Then Return Defecto
            Return Valor * Factor
        End Function

        ''' <summary>The report as lines of text: fixed texts, parameters, then each data source's table.</summary>
        Friend Function Lineas() As List(Of String)
            Dim L As New List(Of String)
            If Definicion IsNot Nothing Then
                ' Fixed texts of the definition's text boxes (values that are not expressions).
                For Each V As XElement In Definicion.Descendants()
                    If V.Name.LocalName = "Value" AndAlso V.Parent IsNot Nothing AndAlso V.Parent.Name.LocalName = "TextRun" AndAlso
                       V.Value.Trim() <> "" AndAlso Not V.Value.TrimStart().StartsWith("=") Then L.Add(V.Value.Trim())
                Next
            End If
            For Each P As KeyValuePair(Of String, String) In Valores
                L.Add(P.Key & " = " & P.Value)
            Next
            For Each Fuente As ReportDataSource In DataSources.Lista
                Dim Tabla As DataTable = TryCast(Fuente.Value, DataTable)
                If Tabla Is Nothing Then Continue For
                L.Add("")
                L.Add(Fuente.Name & " (" & Tabla.Rows.Count & ")")
                Dim Anchos(Tabla.Columns.Count - 1) As Integer
                For C As Integer = 0 To Tabla.Columns.Count - 1
                    Anchos(C) = Tabla.Columns(C).ColumnName.Length
                    For Each Fila As DataRow In Tabla.Rows
                        Anchos(C) = Math.Max(Anchos(C), Texto(Fila(C)).Length)
                    Next
                    Anchos(C) = Math.Min(Anchos(C), 30)
                Next
                Dim Cabecera As New StringBuilder
                For C As Integer = 0 To Tabla.Columns.Count - 1
                    Cabecera.Append(Ajusta(Tabla.Columns(C).ColumnName, Anchos(C))).Append(" ")
                Next
                L.Add(Cabecera.ToString().TrimEnd())
                For Each Fila As DataRow In Tabla.Rows
                    Dim Linea As New StringBuilder
                    For C As Integer = 0 To Tabla.Columns.Count - 1
                        Linea.Append(Ajusta(Texto(Fila(C)), Anchos(C))).Append(" ")
                    Next
                    L.Add(Linea.ToString().TrimEnd())
                Next
            Next
            Return L
        End Function

        Friend Function Paginas(ByVal Por_Pagina As Integer) As List(Of List(Of String))
            Dim Todas As List(Of String) = Lineas()
            Dim P As New List(Of List(Of String))
            For I As Integer = 0 To Todas.Count - 1 Step Por_Pagina
                P.Add(Todas.GetRange(I, Math.Min(Por_Pagina, Todas.Count - I)))
            Next
            If P.Count = 0 Then P.Add(New List(Of String))
            Return P
        End Function

        Private Shared Function Texto(ByVal Valor As Object) As String
            If Valor Is Nothing OrElse IsDBNull(Valor) Then Return ""
            If TypeOf Valor Is Date Then
                Dim F As Date = CDate(Valor)
                Return If(F.TimeOfDay = TimeSpan.Zero, F.ToString("dd/MM/yyyy"), F.ToString("dd/MM/yyyy HH:mm:ss"))
            End If
            Return Valor.ToString().Replace(vbCr, " ").Replace(vbLf, " ")
        End Function

        Private Shared Function Ajusta(ByVal S As String, ByVal Ancho As Integer) As String
            Return If(S.Length > Ancho, S.Substring(0, Ancho), S.PadRight(Ancho))
        End Function
    End Class

    Public Class ReportDataSourceCollection
        Friend ReadOnly Lista As New List(Of ReportDataSource)
        Public Sub Add(ByVal item As ReportDataSource)
            Lista.Add(item)
        End Sub
    End Class

    Public Class ReportDataSource
        Public Property Name As String
        Public Property Value As Object
    End Class

    Public Class ReportParameter
        Public ReadOnly Property Name As String
        Public ReadOnly Property Value As String
        Public Sub New(ByVal name As String, ByVal value As String)
            Me.Name = name
            Me.Value = value
        End Sub
    End Class

    Public Class ReportParameterInfo
        Public ReadOnly Property Name As String
        Friend Sub New(ByVal Nombre As String)
            Name = Nombre
        End Sub
    End Class

    Public Class ReportParameterInfoCollection
        Friend ReadOnly Lista As New List(Of ReportParameterInfo)
        Public ReadOnly Property Count As Integer
            Get
                Return Lista.Count
            End Get
        End Property
        Default Public ReadOnly Property Item(ByVal index As Integer) As ReportParameterInfo
            Get
                Return Lista(index)
            End Get
        End Property
    End Class
End Namespace
