' Stand-in for Microsoft Office Interop (Excel and Outlook), host programs that can't be had here. Only
' the types and members that src/ calls (FR_MANT.Capturador_Recoge_Entrega.vb Capturador_Excel; Datos_Access.vb Excel_Ds;
' Version11_Varios.vb GENERALI_Encargos_Dialogos).
' - Excel: a workbook keeps the cells it is given; SaveAs writes them to the file it names (.xls through
'   NPOI's HSSF, .xlsx through XSSF) and Workbooks.Open reads such a file back, every sheet with its
'   name (a cell's value as Excel gives it: number, date, text or boolean; a formula its last result).
' - Outlook: the inbox is a folder of mail files (.eml, or .txt in the same "Header: value", blank line,
'   body form), named by the setting PRINEREX_OUTLOOK_INBOX (environment variable). A message marked
'   read gets a "<file>.leido" file beside it, so it stays read for the next run.
Imports System.Collections.Generic
Imports System.IO
Imports NPOI.SS.UserModel

Namespace Global.Microsoft.Office.Interop.Excel

    Public Class Application
        Public ReadOnly Property Workbooks As Workbooks
        Public Property Visible As Boolean

        Public Sub New()
            Workbooks = New Workbooks()
        End Sub

        ''' <summary>The cells of the active sheet of the active workbook.</summary>
        Public ReadOnly Property Cells As Range
            Get
                If Workbooks.Activo Is Nothing Then Throw New InvalidOperationException("No hay ningún libro abierto")
                Return Workbooks.Activo.Hoja.Cells
            End Get
        End Property
    End Class

    Public Class Workbooks
        Friend Activo As Workbook

        ''' <summary>A new empty workbook, which becomes the active one.</summary>
        Public Function Add() As Workbook
            Activo = New Workbook()
            Return Activo
        End Function

        ''' <summary>Reads the sheets of an .xls/.xlsx file into a workbook, which becomes the active one.</summary>
        Public Function Open(ByVal fileName As String) As Workbook
            Dim Libro As New Workbook()
            Using Fichero As New FileStream(fileName, FileMode.Open, FileAccess.Read)
                Dim Origen As IWorkbook = WorkbookFactory.Create(Fichero)
                Libro.Worksheets.Lista.Clear()
                For Each Hoja As ISheet In Origen
                    Dim Destino As New Worksheet With {.Name = Hoja.SheetName}
                    Libro.Worksheets.Lista.Add(Destino)
                    For Each Fila As IRow In Hoja
                        For Each Celda As ICell In Fila
                            Dim Valor As Object
                            Select Case If(Celda.CellType = CellType.Formula, Celda.CachedFormulaResultType, Celda.CellType)
                                Case CellType.Numeric : Valor = If(DateUtil.IsCellDateFormatted(Celda), CObj(Celda.DateCellValue), Celda.NumericCellValue)
                                Case CellType.Boolean : Valor = Celda.BooleanCellValue
                                Case CellType.String : Valor = Celda.StringCellValue
                                Case CellType.Blank : Continue For
                                Case Else : Valor = Celda.ToString()
                            End Select
                            Destino.Cells(Fila.RowNum + 1, Celda.ColumnIndex + 1) = Valor
                        Next
                    Next
                Next
            End Using
            Libro.Fichero = fileName
            Activo = Libro
            Return Libro
        End Function
    End Class

    Public Class Workbook
        ''' <summary>The sheets, counted from 1; a new workbook has one, Hoja1.</summary>
        Public ReadOnly Property Worksheets As New Sheets()
        Friend Fichero As String

        Friend ReadOnly Property Hoja As Worksheet
            Get
                Return Worksheets(1)
            End Get
        End Property

        Public ReadOnly Property ActiveSheet As Object
            Get
                Return Hoja
            End Get
        End Property

        ''' <summary>Writes the cells to the file (.xlsx as Office Open XML, any other name as .xls).</summary>
        Public Sub SaveAs(ByVal fileName As Object)
            Dim Nombre As String = CStr(fileName)
            Dim Destino As IWorkbook
            If Nombre.EndsWith(".xlsx", StringComparison.OrdinalIgnoreCase) Then
                Destino = New NPOI.XSSF.UserModel.XSSFWorkbook()
            Else
                Destino = New NPOI.HSSF.UserModel.HSSFWorkbook()
            End If
            Dim HojaDestino As ISheet = Destino.CreateSheet("Hoja1")
            For Each Celda As KeyValuePair(Of (Fila As Integer, Columna As Integer), Object) In Hoja.Cells.Valores
                Dim Fila As IRow = If(HojaDestino.GetRow(Celda.Key.Fila - 1), HojaDestino.CreateRow(Celda.Key.Fila - 1))
                Dim Nueva As ICell = Fila.CreateCell(Celda.Key.Columna - 1)
                Dim Valor As Object = Celda.Value
                If TypeOf Valor Is String OrElse TypeOf Valor Is Char Then
                    Nueva.SetCellValue(CStr(Valor))
                ElseIf TypeOf Valor Is Boolean Then
                    Nueva.SetCellValue(CBool(Valor))
                ElseIf TypeOf Valor Is Date Then
                    Nueva.SetCellValue(CDate(Valor).ToString())
                ElseIf Valor IsNot Nothing AndAlso IsNumeric(Valor) Then
                    Nueva.SetCellValue(CDbl(Valor))
                ElseIf Valor IsNot Nothing Then
                    Nueva.SetCellValue(Valor.ToString())
                End If
            Next
            Using Fichero As New FileStream(Nombre, FileMode.Create, FileAccess.Write)
                Destino.Write(Fichero)
            End Using
            Me.Fichero = Nombre
        End Sub
    End Class

    Public Class Sheets
        Friend ReadOnly Lista As New List(Of Worksheet) From {New Worksheet()}

        Public ReadOnly Property Count As Integer
            Get
                Return Lista.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal index As Object) As Worksheet
            Get
                Return Lista(CInt(index) - 1)
            End Get
        End Property
    End Class

    Public Class Worksheet
        Public Property Name As String = "Hoja1"
        Public ReadOnly Property Cells As New Range()

        ''' <summary>The cells from A1 to the last row and column that hold a value.</summary>
        Public ReadOnly Property UsedRange As Range
            Get
                Return Cells
            End Get
        End Property
    End Class

    ''' <summary>How many rows or columns a range spans.</summary>
    Public Class Medida
        Public ReadOnly Property Count As Integer

        Friend Sub New(ByVal Count As Integer)
            Me.Count = Count
        End Sub
    End Class

    ''' <summary>The cells of a sheet, addressed (row, column) from 1 as in Excel.</summary>
    Public Class Range
        Friend ReadOnly Valores As New SortedDictionary(Of (Fila As Integer, Columna As Integer), Object)

        Public ReadOnly Property Rows As Medida
            Get
                Return New Medida(If(Valores.Count = 0, 0, Valores.Keys.Max(Function(K) K.Fila)))
            End Get
        End Property

        Public ReadOnly Property Columns As Medida
            Get
                Return New Medida(If(Valores.Count = 0, 0, Valores.Keys.Max(Function(K) K.Columna)))
            End Get
        End Property

        Default Public Property Item(ByVal row As Object, ByVal col As Object) As Object
            Get
                Dim Valor As Object = Nothing
                Valores.TryGetValue((CInt(row), CInt(col)), Valor)
                Return Valor
            End Get
            Set(value As Object)
                If value Is Nothing Then
                    Valores.Remove((CInt(row), CInt(col)))
                Else
                    Valores((CInt(row), CInt(col))) = value
                End If
            End Set
        End Property
    End Class

End Namespace

Namespace Global.Microsoft.Office.Interop.Outlook

    Public Class Application
        Public Function GetNamespace(ByVal type As String) As [NameSpace]
            Return New [NameSpace]()
        End Function
    End Class

    Public Class [NameSpace]
        Private Carpeta As String

        ''' <summary>Opens the mail profile: the inbox folder that PRINEREX_OUTLOOK_INBOX names.</summary>
        Public Sub Logon()
            Carpeta = Environment.GetEnvironmentVariable("PRINEREX_OUTLOOK_INBOX")
            If String.IsNullOrEmpty(Carpeta) OrElse Not Directory.Exists(Carpeta) Then
                Throw New InvalidOperationException("No hay perfil de correo: PRINEREX_OUTLOOK_INBOX no nombra una carpeta")
            End If
        End Sub

        Public Sub Logoff()
            Carpeta = Nothing
        End Sub

        Public Function GetDefaultFolder(ByVal folder As OlDefaultFolders) As MAPIFolder
            If Carpeta Is Nothing Then Logon()
            Return New MAPIFolder(Carpeta)
        End Function
    End Class

    Public Class MAPIFolder
        Private ReadOnly Carpeta As String

        Friend Sub New(ByVal Carpeta As String)
            Me.Carpeta = Carpeta
        End Sub

        ''' <summary>The messages of the folder, in file-name order.</summary>
        Public ReadOnly Property Items As Items
            Get
                Dim Ficheros As New List(Of String)
                Ficheros.AddRange(Directory.GetFiles(Carpeta, "*.eml"))
                Ficheros.AddRange(Directory.GetFiles(Carpeta, "*.txt"))
                Ficheros.Sort(StringComparer.Ordinal)
                Return New Items(Ficheros)
            End Get
        End Property
    End Class

    Public Class Items
        Private ReadOnly Ficheros As List(Of String)

        Friend Sub New(ByVal Ficheros As List(Of String))
            Me.Ficheros = Ficheros
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return Ficheros.Count
            End Get
        End Property

        ''' <summary>The message at a position counted from 1, as Outlook counts.</summary>
        Public Function Item(ByVal index As Object) As Object
            Return New MailItem(Ficheros(CInt(index) - 1))
        End Function
    End Class

    Public Class MailItem
        Private ReadOnly Fichero As String
        Public Property Subject As String
        Public Property Body As String

        Friend Sub New(ByVal Fichero As String)
            Me.Fichero = Fichero
            Dim Mensaje As MimeKit.MimeMessage = MimeKit.MimeMessage.Load(Fichero)
            Subject = If(Mensaje.Subject, "")
            Body = If(Mensaje.TextBody, If(Mensaje.HtmlBody, ""))
        End Sub

        ''' <summary>Unread until marked read; the mark is the file "&lt;message&gt;.leido".</summary>
        Public Property UnRead As Boolean
            Get
                Return Not File.Exists(Fichero & ".leido")
            End Get
            Set(value As Boolean)
                If value Then
                    File.Delete(Fichero & ".leido")
                Else
                    File.WriteAllText(Fichero & ".leido", "")
                End If
            End Set
        End Property
    End Class

    Public Enum OlDefaultFolders
        olFolderInbox = 6
    End Enum

End Namespace
