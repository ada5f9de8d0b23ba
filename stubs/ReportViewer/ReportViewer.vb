' Stand-in for Microsoft Report Viewer (Microsoft.Reporting.WinForms), which no registry serves here.
' Only the types and members that src/ calls.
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
    Public Class ReportViewer
        Inherits System.Windows.Forms.Control
        Public ReadOnly Property LocalReport As LocalReport
        Public Property PrinterSettings As System.Drawing.Printing.PrinterSettings
        Public Sub RefreshReport()
        End Sub
        Public Overloads Sub Reset()
        End Sub
        Public Sub SetDisplayMode(mode As DisplayMode)
        End Sub
        Public Property ZoomMode As ZoomMode
    End Class
    Public Class LocalReport
        Public ReadOnly Property DataSources As ReportDataSourceCollection
        Public Function GetParameters() As ReportParameterInfoCollection
            Return Nothing
        End Function
        Public Sub LoadReportDefinition(reader As System.IO.TextReader)
        End Sub
        Public Sub Render(format As String, deviceInfo As String, createStream As CreateStreamCallback, ByRef warnings As Warning())
        End Sub
        Public Sub SetParameters(parameter As ReportParameter)
        End Sub
    End Class
    Public Class ReportDataSourceCollection
        Public Sub Add(item As ReportDataSource)
        End Sub
    End Class
    Public Class ReportDataSource
        Public Property Name As String
        Public Property Value As Object
    End Class
    Public Class ReportParameter
        Public Sub New(name As String, value As String)
        End Sub
    End Class
    Public Class ReportParameterInfo
        Public ReadOnly Property Name As String
    End Class
    Public Class ReportParameterInfoCollection
        Public ReadOnly Property Count As Integer
        Default Public ReadOnly Property Item(index As Integer) As ReportParameterInfo
            Get
                Return Nothing
            End Get
        End Property
    End Class
End Namespace
