' Stand-in for POS for .NET (Microsoft.PointOfService) and the device service objects it would find,
' which can't be had here. Only the types and members that src/ calls (Dibal.vb, Dibal.Campos_KL_DibalPC.vb).
' Settings (environment variables):
' - PRINEREX_POS_DISPOSITIVOS: the service objects attached to this machine, separated by ";", for
'   example "DIBAL SCALE;DIBAL POSPRINTER EXTERNAL". A name with SCALE is a scale, with DRAWER a cash
'   drawer, any other a receipt printer. Unset: no devices.
' - PRINEREX_POS_PESO: the weight on the scale's plate, in kilograms ("1.250"); read at each ReadWeight.
'   Unset or 0: the scale reports "Peso cero".
' The scale reports weights in grams and takes its unit price in thousandths, as the program's calls
' expect; its sale price is the unit price times the weight.
Imports System.Collections.ObjectModel
Imports System.Globalization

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
        ''' <summary>The devices that the setting PRINEREX_POS_DISPOSITIVOS names.</summary>
        Public Function GetDevices(ByVal compatibility As DeviceCompatibilities) As DeviceCollection
            Dim Dispositivos As New DeviceCollection
            Dim Lista As String = Environment.GetEnvironmentVariable("PRINEREX_POS_DISPOSITIVOS")
            If Not String.IsNullOrEmpty(Lista) Then
                For Each Nombre As String In Lista.Split(";"c)
                    If Nombre.Trim() <> "" Then Dispositivos.Add(New DeviceInfo(Nombre.Trim()))
                Next
            End If
            Return Dispositivos
        End Function

        Public Function CreateInstance(ByVal device As DeviceInfo) As PosDevice
            Dim Nombre As String = device.ServiceObjectName.ToUpperInvariant()
            If Nombre.Contains("SCALE") Then Return New Scale(device)
            If Nombre.Contains("DRAWER") Then Return New CashDrawer(device)
            Return New PosPrinter(device)
        End Function
    End Class

    Public Class DeviceCollection
        Inherits Collection(Of DeviceInfo)
    End Class

    Public Class DeviceInfo
        Public ReadOnly Property ServiceObjectName As String
        Public ReadOnly Property HardwarePath As String

        Friend Sub New(ByVal Nombre As String)
            ServiceObjectName = Nombre
            HardwarePath = "PRINEREX_POS_DISPOSITIVOS:" & Nombre
        End Sub
    End Class

    Public Structure DirectIOData
        Public ReadOnly Data As Integer
        Public ReadOnly [Object] As Object
        Public Sub New(ByVal data As Integer, ByVal obj As Object)
            Me.Data = data
            Me.Object = obj
        End Sub
    End Structure

    Public Delegate Sub DirectIOEventHandler(sender As Object, e As DirectIOEventArgs)
    Public Delegate Sub StatusUpdateEventHandler(sender As Object, e As StatusUpdateEventArgs)

    Public MustInherit Class PosDevice
        Public ReadOnly Property DeviceInfo As DeviceInfo
        Protected Sub New(ByVal Info As DeviceInfo)
            DeviceInfo = Info
        End Sub
    End Class

    Public MustInherit Class PosCommon
        Inherits PosDevice

        Protected Abierto As Boolean

        Protected Sub New(ByVal Info As DeviceInfo)
            MyBase.New(Info)
        End Sub

        Public Sub Open()
            Abierto = True
        End Sub
        Public Sub Close()
            Abierto = False
            DeviceEnabled = False
        End Sub
        Public Sub Claim(ByVal timeout As Integer)
            If Not Abierto Then Throw New InvalidOperationException(DeviceInfo.ServiceObjectName & " no está abierto")
        End Sub
        Public Property DeviceEnabled As Boolean

        ''' <summary>A vendor command; the device answers with the data and object it was given.</summary>
        Public Function DirectIO(ByVal command As Integer, ByVal data As Integer, ByVal obj As Object) As DirectIOData
            If Not Abierto Then Throw New InvalidOperationException(DeviceInfo.ServiceObjectName & " no está abierto")
            Return New DirectIOData(data, obj)
        End Function

        Public Event DirectIOEvent As DirectIOEventHandler
        Public Event StatusUpdateEvent As StatusUpdateEventHandler
    End Class

    Public Class Scale
        Inherits PosCommon

        Private Texto As String = ""

        Friend Sub New(ByVal Info As DeviceInfo)
            MyBase.New(Info)
        End Sub

        Public Sub DisplayText(ByVal data As String)
            Texto = data
        End Sub

        ''' <summary>The weight on the plate (setting PRINEREX_POS_PESO, in kilograms), in grams.</summary>
        Public Function ReadWeight(ByVal timeout As Integer) As Decimal
            If Not Abierto Then Throw New InvalidOperationException(DeviceInfo.ServiceObjectName & " no está abierto")
            Dim Peso As Decimal = 0
            Decimal.TryParse(Environment.GetEnvironmentVariable("PRINEREX_POS_PESO"), NumberStyles.Number, CultureInfo.InvariantCulture, Peso)
            If Peso <= 0 Then Throw New InvalidOperationException("Peso cero")
            Return Peso * 1000
        End Function

        ''' <summary>Unit price (thousandths, per kilogram) times the weight on the plate.</summary>
        Public ReadOnly Property SalesPrice As Decimal
            Get
                Return Math.Round(UnitPrice / 1000 * ReadWeight(0) / 1000, 2)
            End Get
        End Property

        Public Property UnitPrice As Decimal

        ''' <summary>The plate is what the setting says it holds, so there is nothing to zero.</summary>
        Public Sub ZeroScale()
            If Not Abierto Then Throw New InvalidOperationException(DeviceInfo.ServiceObjectName & " no está abierto")
        End Sub
    End Class

    Public Class PosPrinter
        Inherits PosCommon

        Friend Sub New(ByVal Info As DeviceInfo)
            MyBase.New(Info)
        End Sub

        Public Sub PrintBitmap(ByVal station As PrinterStation, ByVal fileName As String, ByVal width As Integer, ByVal alignment As Integer)
            If Not DeviceEnabled Then Throw New InvalidOperationException(DeviceInfo.ServiceObjectName & " no está habilitado")
            If Not System.IO.File.Exists(fileName) Then Throw New System.IO.FileNotFoundException(fileName)
        End Sub

        Public Sub MarkFeed(ByVal type As PrinterMarkFeeds)
            If Not DeviceEnabled Then Throw New InvalidOperationException(DeviceInfo.ServiceObjectName & " no está habilitado")
        End Sub
    End Class

    Public Class CashDrawer
        Inherits PosCommon

        Friend Sub New(ByVal Info As DeviceInfo)
            MyBase.New(Info)
        End Sub
    End Class

    Public Class DirectIOEventArgs
        Inherits System.EventArgs
    End Class
    Public Class StatusUpdateEventArgs
        Inherits System.EventArgs
    End Class
End Namespace
