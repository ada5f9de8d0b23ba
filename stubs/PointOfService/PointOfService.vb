' Stand-in for POS for .NET (Microsoft.PointOfService), which no registry serves here.
' Only the types and members that src/ calls.
Namespace Global.Microsoft.PointOfService
    Public Enum DeviceCompatibilities
        Opos = 1
        CompatibilityLevel1 = 2
        OposAndCompatibilityLevel1 = 3
    End Enum
    Public Enum PrinterStation
        None = 0
        Journal = 1
        Receipt = 2
        Slip = 4
    End Enum
    Public Enum PrinterMarkFeeds
        ToTakeUp = 1
        ToCutter = 2
        ToCurrentTopOfForm = 4
        ToNextTopOfForm = 8
    End Enum
    Public Class PosExplorer
        Public Function GetDevices(compatibility As DeviceCompatibilities) As DeviceCollection
            Return Nothing
        End Function
        Public Function CreateInstance(device As DeviceInfo) As PosDevice
            Return Nothing
        End Function
    End Class
    Public Class DeviceCollection
        Public Function GetEnumerator() As System.Collections.IEnumerator
            Return Nothing
        End Function
    End Class
    Public Class DeviceInfo
        Public ReadOnly Property HardwarePath As String
        Public ReadOnly Property ServiceObjectName As String
    End Class
    Public Class DirectIOData
    End Class
    Public Delegate Sub DirectIOEventHandler(sender As Object, e As DirectIOEventArgs)
    Public Delegate Sub StatusUpdateEventHandler(sender As Object, e As StatusUpdateEventArgs)
    Public MustInherit Class PosDevice
    End Class
    Public MustInherit Class PosCommon
        Inherits PosDevice
        Public Sub Open()
        End Sub
        Public Sub Close()
        End Sub
        Public Sub Claim(timeout As Integer)
        End Sub
        Public Property DeviceEnabled As Boolean
        Public Function DirectIO(command As Integer, data As Integer, obj As Object) As DirectIOData
            Return Nothing
        End Function
        Public Event DirectIOEvent As DirectIOEventHandler
        Public Event StatusUpdateEvent As StatusUpdateEventHandler
    End Class
    Public MustInherit Class Scale
        Inherits PosCommon
        Public Sub DisplayText(data As String)
        End Sub
        Public Function ReadWeight(timeout As Integer) As Decimal
            Return 0
        End Function
        Public ReadOnly Property SalesPrice As Decimal
        Public Property UnitPrice As Decimal
        Public Sub ZeroScale()
        End Sub
    End Class
    Public MustInherit Class PosPrinter
        Inherits PosCommon
        Public Sub PrintBitmap(station As PrinterStation, fileName As String, width As Integer, alignment As Integer)
        End Sub
        Public Sub MarkFeed(type As PrinterMarkFeeds)
        End Sub
    End Class
    Public MustInherit Class CashDrawer
        Inherits PosCommon
    End Class
    Public Class DirectIOEventArgs
        Inherits System.EventArgs
    End Class
    Public Class StatusUpdateEventArgs
        Inherits System.EventArgs
    End Class
End Namespace
