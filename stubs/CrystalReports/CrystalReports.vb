' Stand-in for Crystal Reports (CrystalDecisions.CrystalReports.Engine, .Shared, .Windows.Forms), which no registry serves here.
' Only the types and members that src/ calls.
Namespace Global.CrystalDecisions.CrystalReports.Engine
    Public Class ReportDocument
        Implements IDisposable
        Public Sub Close()
        End Sub
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
        Public ReadOnly Property DataDefinition As DataDefinition
        Public ReadOnly Property Database As Database
        Public Sub Export()
        End Sub
        Public ReadOnly Property ExportOptions As CrystalDecisions.Shared.ExportOptions
        Public Property FileName As String
        Public ReadOnly Property FilePath As String
        Public Sub Load(filename As String)
        End Sub
        Public Sub Load(filename As String, openMethod As CrystalDecisions.Shared.OpenReportMethod)
        End Sub
        Public ReadOnly Property Name As String
        Public ReadOnly Property PrintOptions As PrintOptions
        Public Sub PrintToPrinter(nCopies As Integer, collated As Boolean, startPageN As Integer, endPageN As Integer)
        End Sub
        Public Property RecordSelectionFormula As String
        Public Sub Refresh()
        End Sub
        Public ReadOnly Property ReportDefinition As ReportDefinition
        Public Sub SetDataSource(dataSet As DataSet)
        End Sub
        Public Sub SetDataSource(dataTable As DataTable)
        End Sub
    End Class
    Public Class DataDefinition
        Public ReadOnly Property FormulaFields As FormulaFieldDefinitions
        Public ReadOnly Property Groups As Groups
        Public ReadOnly Property SortFields As SortFields
    End Class
    Public Class FormulaFieldDefinitions
        Public ReadOnly Property Count As Integer
        Default Public Overloads ReadOnly Property Item(index As Integer) As FormulaFieldDefinition
            Get
                Return Nothing
            End Get
        End Property
        Default Public Overloads ReadOnly Property Item(name As String) As FormulaFieldDefinition
            Get
                Return Nothing
            End Get
        End Property
        Public Function GetEnumerator() As System.Collections.IEnumerator
            Return Nothing
        End Function
    End Class
    Public Class FormulaFieldDefinition
        Inherits FieldDefinition
        Public Property Text As String
    End Class
    Public Class Groups
        Public ReadOnly Property Count As Integer
        Default Public Overloads ReadOnly Property Item(index As Integer) As Group
            Get
                Return Nothing
            End Get
        End Property
        Public Function GetEnumerator() As System.Collections.IEnumerator
            Return Nothing
        End Function
    End Class
    Public Class Group
    End Class
    Public Class SortFields
        Public ReadOnly Property Count As Integer
        Default Public Overloads ReadOnly Property Item(index As Integer) As SortField
            Get
                Return Nothing
            End Get
        End Property
        Public Function GetEnumerator() As System.Collections.IEnumerator
            Return Nothing
        End Function
    End Class
    Public Class SortField
        Public Property Field As FieldDefinition
    End Class
    Public Class Database
        Public ReadOnly Property Tables As Tables
    End Class
    Public Class PrintOptions
        Public Property PrinterName As String
        Public Property PaperSize As CrystalDecisions.Shared.PaperSize
        Public Property PaperOrientation As CrystalDecisions.Shared.PaperOrientation
        Public Sub ApplyPageMargins(margins As CrystalDecisions.Shared.PageMargins)
        End Sub
    End Class
    Public Class ReportDefinition
        Public ReadOnly Property Sections As Sections
    End Class
    Public Class Sections
        Public ReadOnly Property Count As Integer
        Default Public Overloads ReadOnly Property Item(index As Integer) As Section
            Get
                Return Nothing
            End Get
        End Property
        Public Function GetEnumerator() As System.Collections.IEnumerator
            Return Nothing
        End Function
    End Class
    Public Class Section
        Public ReadOnly Property ReportObjects As ReportObjects
    End Class
    Public Class ReportObjects
        Public ReadOnly Property Count As Integer
        Default Public Overloads ReadOnly Property Item(index As Integer) As ReportObject
            Get
                Return Nothing
            End Get
        End Property
        Public Function GetEnumerator() As System.Collections.IEnumerator
            Return Nothing
        End Function
    End Class
    Public Class ReportObject
        Public ReadOnly Property Kind As CrystalDecisions.Shared.ReportObjectKind
    End Class
    Public Class SubreportObject
        Inherits ReportObject
        Public ReadOnly Property SubreportName As String
        Public Function OpenSubreport(name As String) As ReportDocument
            Return Nothing
        End Function
    End Class
    Public Class Tables
        Public ReadOnly Property Count As Integer
        Default Public Overloads ReadOnly Property Item(index As Integer) As Table
            Get
                Return Nothing
            End Get
        End Property
        Public Function GetEnumerator() As System.Collections.IEnumerator
            Return Nothing
        End Function
    End Class
    Public Class Table
        Public Property Location As String
        Public ReadOnly Property Name As String
        Public ReadOnly Property LogOnInfo As CrystalDecisions.Shared.TableLogOnInfo
        Public Sub ApplyLogOnInfo(info As CrystalDecisions.Shared.TableLogOnInfo)
        End Sub
        Public ReadOnly Property Fields As DatabaseFieldDefinitions
    End Class
    Public Class DatabaseFieldDefinitions
        Public ReadOnly Property Count As Integer
        Default Public Overloads ReadOnly Property Item(index As Integer) As DatabaseFieldDefinition
            Get
                Return Nothing
            End Get
        End Property
        Default Public Overloads ReadOnly Property Item(name As String) As DatabaseFieldDefinition
            Get
                Return Nothing
            End Get
        End Property
        Public Function GetEnumerator() As System.Collections.IEnumerator
            Return Nothing
        End Function
    End Class
    Public Class FieldDefinition
        Public ReadOnly Property Name As String
    End Class
    Public Class DatabaseFieldDefinition
        Inherits FieldDefinition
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
        Public Property ExcelTabHasColumnHeadings As Boolean
        Public Property ExcelUseConstantColumnWidth As Boolean
        Public Property ExcelConstantColumnWidth As Double
    End Class
    Public Class TableLogOnInfo
        Public Property ConnectionInfo As ConnectionInfo
    End Class
    Public Class ConnectionInfo
        Public Property ServerName As String
        Public Property DatabaseName As String
        Public Property UserID As String
        Public Property Password As String
    End Class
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
    Public Enum PaperSize
        DefaultPaperSize = 0
    End Enum
    Public Enum ReportObjectKind
        SubreportObject = 5
    End Enum
End Namespace
Namespace Global.CrystalDecisions.Windows.Forms
    Public Enum ToolPanelViewType
        None = 0
    End Enum
    Public Class CrystalReportViewer
        Inherits System.Windows.Forms.Control
        Public Property ReportSource As Object
        Public Property SelectionFormula As String
        Public Sub Zoom(zoomLevel As Integer)
        End Sub
        Public Property DisplayToolbar As Boolean
        Public Property ShowCloseButton As Boolean
        Public Property ShowGotoPageButton As Boolean
        Public Property ShowGroupTreeButton As Boolean
        Public Property ShowParameterPanelButton As Boolean
        Public Property ToolPanelView As ToolPanelViewType
        Public Property ActiveViewIndex As Integer
        Public Property BorderStyle As System.Windows.Forms.BorderStyle
        Public Sub ShowFirstPage()
        End Sub
        Public Sub ShowLastPage()
        End Sub
        Public Sub ShowNextPage()
        End Sub
        Public Sub ShowPreviousPage()
        End Sub
    End Class
End Namespace
