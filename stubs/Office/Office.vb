' Stand-in for Microsoft Office Interop (Excel and Outlook), which no registry serves here.
' Only the types and members that src/ calls.
Namespace Global.Microsoft.Office.Interop.Excel
    Public Class Application
        Public ReadOnly Property Cells As Range
        Public Property Visible As Boolean
        Public ReadOnly Property Workbooks As Workbooks
    End Class
    Public Class Range
        Default Public Property Item(row As Object, col As Object) As Object
            Get
                Return Nothing
            End Get
            Set(value As Object)
            End Set
        End Property
    End Class
    Public Class Workbooks
        Public Function Add() As Workbook
            Return Nothing
        End Function
        Public Function Open(fileName As String) As Workbook
            Return Nothing
        End Function
    End Class
    Public Class Workbook
        Public ReadOnly Property ActiveSheet As Object
        Public Sub SaveAs(fileName As Object)
        End Sub
    End Class
    Public Class Worksheet
    End Class
End Namespace
Namespace Global.Microsoft.Office.Interop.Outlook
    Public Class Application
        Public Function GetNamespace(type As String) As [NameSpace]
            Return Nothing
        End Function
    End Class
    Public Class [NameSpace]
        Public Sub Logon()
        End Sub
        Public Sub Logoff()
        End Sub
        Public Function GetDefaultFolder(folder As OlDefaultFolders) As MAPIFolder
            Return Nothing
        End Function
    End Class
    Public Class MAPIFolder
        Public ReadOnly Property Items As Items
    End Class
    Public Class Items
        Public ReadOnly Property Count As Integer
        Public Function Item(index As Object) As Object
            Return Nothing
        End Function
    End Class
    Public Class MailItem
        Public Property Body As String
        Public Property Subject As String
        Public Property UnRead As Boolean
    End Class
    Public Enum OlDefaultFolders
        olFolderInbox = 6
    End Enum
End Namespace
