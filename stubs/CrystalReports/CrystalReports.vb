' Stand-in for Crystal Reports (CrystalDecisions.CrystalReports.Engine, .Shared, .Windows.Forms), which no
' registry serves here. Only the types and members that src/ calls.
' A .rpt file is the report designer's own binary form, which can't be read here: a ReportDocument keeps the
' file it loaded, the data it was given (SetDataSource: its tables and columns are the report's database
' tables and fields), its selection formula, the formula fields set on it and its print options. Export
' writes that to the file its ExportOptions name (Salida.vb: PDF through PDFsharp, Excel .xls through NPOI,
' Word as plain text); PrintToPrinter hands the same pages to the printer its PrintOptions name; the viewer
' shows them.
Imports System.Collections.Generic
Imports System.IO

Namespace Global.CrystalDecisions.CrystalReports.Engine

    Public Class ReportDocument
        Implements IDisposable

        Private Datos As DataSet

        Public ReadOnly Property DataDefinition As New DataDefinition()
        Public ReadOnly Property Database As New Database()
        Public ReadOnly Property ExportOptions As New CrystalDecisions.Shared.ExportOptions()
        Public ReadOnly Property PrintOptions As New PrintOptions()
        Public ReadOnly Property ReportDefinition As New ReportDefinition()
        Public Property RecordSelectionFormula As String = ""
        Public Property FileName As String = ""
        Public ReadOnly Property FilePath As String = ""

        Public ReadOnly Property Name As String
            Get
                Return Path.GetFileName(FilePath)
            End Get
        End Property

        Public Sub Load(ByVal filename As String)
            Load(filename, CrystalDecisions.Shared.OpenReportMethod.OpenReportByDefault)
        End Sub

        Public Sub Load(ByVal filename As String, ByVal openMethod As CrystalDecisions.Shared.OpenReportMethod)
            ' Only the file's existence is checked and the open method is ignored; the .rpt is
            ' never read. A missing file throws FileNotFoundException, whereas the real engine
            ' parses the report and reports a failed load with its own LoadSaveReportException.
            If Not File.Exists(Path.GetFullPath(filename)) Then Throw New FileNotFoundException("Load report failed: " & filename, filename)
            _FilePath = filename
            Me.FileName = filename
        End Sub

        ''' <summary>The report's data: each table is one of its database tables.</summary>
        Public Sub SetDataSource(ByVal dataSet As DataSet)
            Datos = dataSet
            ' Each call replaces the table list with the tables of the given data, so
            ' Database.Tables always mirrors the last DataSet. In the real engine the tables come
            ' from the report's design, and the data is matched to them.
            Database.Tables.Lista.Clear()
            If dataSet IsNot Nothing Then
                For Each Tabla As DataTable In dataSet.Tables
                    Database.Tables.Lista.Add(New Table(Tabla))
                Next
            End If
        End Sub

        Public Sub SetDataSource(ByVal dataTable As DataTable)
            Dim Ds As DataSet = dataTable.DataSet
            If Ds Is Nothing Then
                Ds = New DataSet()
                Ds.Tables.Add(dataTable)
            End If
            SetDataSource(Ds)
        End Sub

        ''' <summary>Nothing is kept from an earlier run of the report, so there is nothing to discard.</summary>
        Public Sub Refresh()
        End Sub

        ''' <summary>Writes the report to the disk file its ExportOptions name, in their format.</summary>
        Public Sub Export()
            Dim Destino As CrystalDecisions.Shared.DiskFileDestinationOptions = TryCast(ExportOptions.DestinationOptions, CrystalDecisions.Shared.DiskFileDestinationOptions)
            If ExportOptions.ExportDestinationType <> CrystalDecisions.Shared.ExportDestinationType.DiskFile OrElse Destino Is Nothing OrElse
               String.IsNullOrEmpty(Destino.DiskFileName) Then
                Throw New InvalidOperationException("Export: no disk file given")
            End If
            Select Case ExportOptions.ExportFormatType
                Case CrystalDecisions.Shared.ExportFormatType.PortableDocFormat
                    Salida.Escribe_Pdf(Me, Destino.DiskFileName)
                Case CrystalDecisions.Shared.ExportFormatType.Excel
                    Salida.Escribe_Xls(Me, Destino.DiskFileName, TryCast(ExportOptions.FormatOptions, CrystalDecisions.Shared.ExcelFormatOptions))
                Case CrystalDecisions.Shared.ExportFormatType.WordForWindows
                    Salida.Escribe_Texto(Me, Destino.DiskFileName)
                Case Else
                    ' Only disk-file exports in PDF, Excel or Word are handled here. Any other
                    ' format or destination that the real engine supports throws in this stub.
                    Throw New NotSupportedException("Export format " & ExportOptions.ExportFormatType.ToString())
            End Select
        End Sub

        ''' <summary>Prints the report on the printer of its PrintOptions (0, 0 for the pages: all of them).</summary>
        Public Sub PrintToPrinter(ByVal nCopies As Integer, ByVal collated As Boolean, ByVal startPageN As Integer, ByVal endPageN As Integer)
            Salida.Imprime(Me, nCopies, collated, startPageN, endPageN)
        End Sub

        Friend ReadOnly Property Conjunto As DataSet
            Get
                Return Datos
            End Get
        End Property

        Public Sub Close()
            Datos = Nothing
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Close()
        End Sub
    End Class

    Public Class DataDefinition
        Public ReadOnly Property FormulaFields As New FormulaFieldDefinitions()
        ''' <summary>
        ''' Nothing in this stub ever adds to Groups or SortFields, so both stay empty. The real
        ''' collections list the groups and sort fields of the report's design.
        ''' </summary>
        Public ReadOnly Property Groups As New Groups()
        Public ReadOnly Property SortFields As New SortFields()
    End Class

    ''' <summary>A list of the report's items, as the engine's collections are.</summary>
    Public MustInherit Class Coleccion(Of T)
        Implements IEnumerable
        Friend ReadOnly Lista As New List(Of T)
        Public ReadOnly Property Count As Integer
            Get
                Return Lista.Count
            End Get
        End Property
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Lista.GetEnumerator()
        End Function
    End Class

    ''' <summary>The formula fields set on the report; one named for the first time is added.</summary>
    Public Class FormulaFieldDefinitions
        Inherits Coleccion(Of FormulaFieldDefinition)
        Default Public Overloads ReadOnly Property Item(ByVal index As Integer) As FormulaFieldDefinition
            Get
                Return Lista(index)
            End Get
        End Property
        Default Public Overloads ReadOnly Property Item(ByVal name As String) As FormulaFieldDefinition
            Get
                Dim Formula As FormulaFieldDefinition = Lista.Find(Function(F) String.Equals(F.Name, name, StringComparison.OrdinalIgnoreCase))
                If Formula Is Nothing Then
                    Formula = New FormulaFieldDefinition(name)
                    Lista.Add(Formula)
                End If
                Return Formula
            End Get
        End Property
    End Class

    Public Class FieldDefinition
        Public ReadOnly Property Name As String
        Friend Sub New(ByVal Nombre As String)
            Name = Nombre
        End Sub
    End Class

    Public Class FormulaFieldDefinition
        Inherits FieldDefinition
        Public Property Text As String = ""
        Friend Sub New(ByVal Nombre As String)
            MyBase.New(Nombre)
        End Sub
    End Class

    Public Class DatabaseFieldDefinition
        Inherits FieldDefinition
        Friend Sub New(ByVal Nombre As String)
            MyBase.New(Nombre)
        End Sub
    End Class

    Public Class Groups
        Inherits Coleccion(Of Group)
        Default Public Overloads ReadOnly Property Item(ByVal index As Integer) As Group
            Get
                Return Lista(index)
            End Get
        End Property
    End Class

    Public Class Group
    End Class

    Public Class SortFields
        Inherits Coleccion(Of SortField)
        Default Public Overloads ReadOnly Property Item(ByVal index As Integer) As SortField
            Get
                Return Lista(index)
            End Get
        End Property
    End Class

    Public Class SortField
        Public Property Field As FieldDefinition
    End Class

    Public Class Database
        Public ReadOnly Property Tables As New Tables()
    End Class

    Public Class Tables
        Inherits Coleccion(Of Table)
        Default Public Overloads ReadOnly Property Item(ByVal index As Integer) As Table
            Get
                Return Lista(index)
            End Get
        End Property
    End Class

    Public Class Table
        Public ReadOnly Property Name As String
        Public Property Location As String
        Public ReadOnly Property Fields As New DatabaseFieldDefinitions()
        Private Conexion As New CrystalDecisions.Shared.TableLogOnInfo()

        Friend Sub New(ByVal Tabla As DataTable)
            Name = Tabla.TableName
            Location = Tabla.TableName
            For Each Columna As DataColumn In Tabla.Columns
                Fields.Lista.Add(New DatabaseFieldDefinition(Columna.ColumnName))
            Next
        End Sub

        Public ReadOnly Property LogOnInfo As CrystalDecisions.Shared.TableLogOnInfo
            Get
                Return Conexion
            End Get
        End Property

        Public Sub ApplyLogOnInfo(ByVal info As CrystalDecisions.Shared.TableLogOnInfo)
            ' The connection details are only stored, and nothing here connects to a database. The
            ' real engine logs the table on to its server with them.
            Conexion = info
        End Sub
    End Class

    ''' <summary>The fields of a table; a name the table lacks gives Nothing.</summary>
    Public Class DatabaseFieldDefinitions
        Inherits Coleccion(Of DatabaseFieldDefinition)
        Default Public Overloads ReadOnly Property Item(ByVal index As Integer) As DatabaseFieldDefinition
            Get
                Return Lista(index)
            End Get
        End Property
        Default Public Overloads ReadOnly Property Item(ByVal name As String) As DatabaseFieldDefinition
            Get
                Return Lista.Find(Function(F) String.Equals(F.Name, name, StringComparison.OrdinalIgnoreCase))
            End Get
        End Property
    End Class

    Public Class PrintOptions
        Public Property PrinterName As String = ""
        Public Property PaperSize As CrystalDecisions.Shared.PaperSize
        Public Property PaperOrientation As CrystalDecisions.Shared.PaperOrientation
        Friend Margenes As CrystalDecisions.Shared.PageMargins
        Public Sub ApplyPageMargins(ByVal margins As CrystalDecisions.Shared.PageMargins)
            Margenes = margins
        End Sub
    End Class

    ''' <summary>The report's sections; a report read from this stand-in has no subreports to show.</summary>
    Public Class ReportDefinition
        Public ReadOnly Property Sections As New Sections()
    End Class

    Public Class Sections
        Inherits Coleccion(Of Section)
        Default Public Overloads ReadOnly Property Item(ByVal index As Integer) As Section
            Get
                Return Lista(index)
            End Get
        End Property
    End Class

    Public Class Section
        Public ReadOnly Property ReportObjects As New ReportObjects()
    End Class

    Public Class ReportObjects
        Inherits Coleccion(Of ReportObject)
        Default Public Overloads ReadOnly Property Item(ByVal index As Integer) As ReportObject
            Get
                Return Lista(index)
            End Get
        End Property
    End Class

    Public Class ReportObject
        Public ReadOnly Property Kind As CrystalDecisions.Shared.ReportObjectKind
    End Class

    Public Class SubreportObject
        Inherits ReportObject
        Public ReadOnly Property SubreportName As String
        Private ReadOnly Subinforme As New ReportDocument()
        ''' <summary>
        ''' The name is ignored, and every call returns the same empty document. The real engine
        ''' opens the subreport with that name.
        ''' </summary>
        Public Function OpenSubreport(ByVal name As String) As ReportDocument
            Return Subinforme
        End Function
    End Class

End Namespace

Namespace Global.CrystalDecisions.Shared
    Public Enum ExportFormatType
        NoFormat = 0
        CrystalReport = 1
        RichText = 2
        WordForWindows = 3
        Excel = 4
        PortableDocFormat = 5
    End Enum
    Public Enum ExportDestinationType
        NoDestination = 0
        DiskFile = 1
    End Enum
    Public Enum PaperOrientation
        DefaultPaperOrientation = 0
        Portrait = 1
        Landscape = 2
    End Enum
    Public Class ExportOptions
        Public Property ExportFormatType As ExportFormatType
        Public Property ExportDestinationType As ExportDestinationType
        Public Property DestinationOptions As Object
        Public Property FormatOptions As Object
    End Class
    Public Class DiskFileDestinationOptions
        Public Property DiskFileName As String
    End Class
    Public Class ExcelFormatOptions
        Public Property ExcelTabHasColumnHeadings As Boolean = True
        Public Property ExcelUseConstantColumnWidth As Boolean
        Public Property ExcelConstantColumnWidth As Double
    End Class
    Public Class TableLogOnInfo
        Public Property ConnectionInfo As New ConnectionInfo()
    End Class
    Public Class ConnectionInfo
        Public Property ServerName As String
        Public Property DatabaseName As String
        Public Property UserID As String
        Public Property Password As String
    End Class
    ''' <summary>Page margins in twips (1/1440 inch).</summary>
    Public Structure PageMargins
        Public leftMargin As Integer
        Public topMargin As Integer
        Public rightMargin As Integer
        Public bottomMargin As Integer
    End Structure
    Public Enum OpenReportMethod
        OpenReportByDefault = 0
        OpenReportByTempCopy = 1
    End Enum
    ''' <summary>Paper sizes, numbered as the printer's paper kinds (System.Drawing.Printing.PaperKind).</summary>
    Public Enum PaperSize
        DefaultPaperSize = 0
        PaperLetter = 1
        PaperLegal = 5
        PaperA3 = 8
        PaperA4 = 9
        PaperA5 = 11
    End Enum
    Public Enum ReportObjectKind
        SubreportObject = 5
    End Enum
End Namespace

Namespace Global.CrystalDecisions.Windows.Forms
    Public Enum ToolPanelViewType
        None = 0
    End Enum

    ''' <summary>Shows the pages of the report it is given, as text, one page after another.</summary>
    Public Class CrystalReportViewer
        Inherits System.Windows.Forms.Control

        Private ReadOnly Texto As New System.Windows.Forms.TextBox()
        Private Informe As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Private Paginas As List(Of List(Of String))
        Private Pagina As Integer
        Private Formula As String = ""

        ''' <summary>
        ''' These viewer settings are stored but change nothing on screen. The real viewer shows or
        ''' hides its toolbar, buttons and panels with them.
        ''' </summary>
        Public Property DisplayToolbar As Boolean
        Public Property ShowCloseButton As Boolean
        Public Property ShowGotoPageButton As Boolean
        Public Property ShowGroupTreeButton As Boolean
        Public Property ShowParameterPanelButton As Boolean
        Public Property ToolPanelView As ToolPanelViewType
        Public Property ActiveViewIndex As Integer
        Public Property BorderStyle As System.Windows.Forms.BorderStyle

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

        Public Property ReportSource As Object
            Get
                Return Informe
            End Get
            Set(value As Object)
                Informe = TryCast(value, CrystalDecisions.CrystalReports.Engine.ReportDocument)
                Pagina = 0
                Muestra()
            End Set
        End Property

        ''' <summary>The selection formula of the report shown (of the viewer itself while it has none).</summary>
        Public Property SelectionFormula As String
            Get
                Return If(Informe Is Nothing, Formula, Informe.RecordSelectionFormula)
            End Get
            Set(value As String)
                If Informe Is Nothing Then Formula = value Else Informe.RecordSelectionFormula = value
                Muestra()
            End Set
        End Property

        ''' <summary>Zoom in percent; 1 (page width) and 2 (whole page) show the page at 100%.</summary>
        Public Sub Zoom(ByVal zoomLevel As Integer)
            Dim Porcentaje As Integer = If(zoomLevel <= 2, 100, zoomLevel)
            Texto.Font = New System.Drawing.Font(System.Drawing.FontFamily.GenericMonospace, Math.Max(2.0F, 9.0F * Porcentaje / 100))
        End Sub

        Public Sub ShowFirstPage()
            Pagina = 0 : Muestra_Pagina()
        End Sub
        Public Sub ShowLastPage()
            If Paginas IsNot Nothing Then Pagina = Paginas.Count - 1
            Muestra_Pagina()
        End Sub
        Public Sub ShowNextPage()
            If Paginas IsNot Nothing AndAlso Pagina < Paginas.Count - 1 Then Pagina += 1
            Muestra_Pagina()
        End Sub
        Public Sub ShowPreviousPage()
            If Pagina > 0 Then Pagina -= 1
            Muestra_Pagina()
        End Sub

        Private Sub Muestra()
            Paginas = If(Informe Is Nothing, Nothing, CrystalDecisions.CrystalReports.Engine.Salida.Paginas(Informe, CrystalDecisions.CrystalReports.Engine.Salida.Lineas_Por_Pagina))
            If Paginas IsNot Nothing AndAlso Pagina >= Paginas.Count Then Pagina = Paginas.Count - 1
            Muestra_Pagina()
        End Sub

        Private Sub Muestra_Pagina()
            If Paginas Is Nothing OrElse Paginas.Count = 0 Then
                Texto.Text = ""
            Else
                Texto.Text = String.Join(vbCrLf, Paginas(Pagina)) & vbCrLf & vbCrLf & "- " & (Pagina + 1) & " / " & Paginas.Count & " -"
            End If
        End Sub
    End Class
End Namespace
