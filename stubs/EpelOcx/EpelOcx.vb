' Stand-in for the Epelsa scale ActiveX (AxEpelOcx, EpelOcx, Interop.EpelOcx), which no registry serves here.
' Only the types and members that src/ calls.
Namespace Global.AxEpelOcx
    Public Class AxEpel
        Inherits System.Windows.Forms.Control
        Public Event TicketReceived As __Epel_TicketReceivedEventHandler
        Public Function AllowHostName(v As Integer) As Integer
            Return 0
        End Function
        Public Function Configure(a As Integer, b As Integer, host As String) As Integer
            Return 0
        End Function
        Public Function Erase_Item(a As Integer, code As Integer) As Integer
            Return 0
        End Function
        Public Function Erase_Totals(a As Integer) As Integer
            Return 0
        End Function
        Public Function Get_Status() As Integer
            Return 0
        End Function
        Public Function Query_All_Tickets(a As Integer, b As Integer, file As String) As Integer
            Return 0
        End Function
        Public Function Query_All_Tickets_Struct(ByRef nSerie As Integer, file As String) As Integer
            Return 0
        End Function
        Public Function Query_Item_GA(code As Integer, b As Integer) As Integer
            Return 0
        End Function
        Public Sub Reset()
        End Sub
        Public Function ScaleVersion(a As Integer) As Integer
            Return 0
        End Function
        Public Function Send_Card(ByRef card As Global.EpelOcx.Epel_Card) As Integer
            Return 0
        End Function
        Public Function Send_Client(code As Integer, name As String, rzs As String, dir As String, pob As String, s As String, n As Integer) As Integer
            Return 0
        End Function
        Public Function Send_Country(code As Integer, name As String, n As Integer) As Integer
            Return 0
        End Function
        Public Function Send_FullItem(ByRef item As Global.EpelOcx.Epel_FullItem) As Integer
            Return 0
        End Function
        Public Function Send_HeadingLegend(ByRef h As Global.EpelOcx.Epel_HeadingLegend) As Integer
            Return 0
        End Function
        Public Function Send_Price_Trm(ByRef p As Global.EpelOcx.Epel_Price_Trm) As Integer
            Return 0
        End Function
        Public Function Send_Vendor(code As Integer, name As String, a As Integer, b As Integer, c As Integer, d As Integer) As Integer
            Return 0
        End Function
    End Class
    Public Delegate Sub __Epel_TicketReceivedEventHandler(sender As Object, e As __Epel_TicketReceivedEvent)
    Public Class __Epel_TicketReceivedEvent
        Inherits System.EventArgs
        Public nTicket As Integer
    End Class
End Namespace
Namespace Global.EpelOcx
    Public Structure Epel_FullItem
        Dim Code As Integer
        Dim Desc() As String
        Dim EAN13 As String
        Dim Family As Integer
        Dim Plu As Integer
        Dim Price As Integer
        Dim Sec As Integer
        Dim Text As String
        Dim subsec As Integer
        Dim vat As Integer
        Dim weight As Integer
    End Structure
    Public Structure Epel_Price_Trm
        Dim Code As Integer
        Dim Price1 As Integer
        Dim Price2 As Integer
        Dim Weight1 As Integer
        Dim Weight2 As Integer
        Dim lErase As Integer
    End Structure
    Public Structure Epel_HeadingLegend
        Dim Mode As Integer
        Dim Number As Integer
        Dim FHeading1 As Integer
        Dim FHeading2 As Integer
        Dim FHeading3 As Integer
        Dim FHeading4 As Integer
        Dim FHeading5 As Integer
        Dim Heading1 As String
        Dim Heading2 As String
        Dim Heading3 As String
        Dim Heading4 As String
        Dim Heading5 As String
        Dim FLegend1 As Integer
        Dim FLegend2 As Integer
        Dim FLegend3 As Integer
        Dim FLegend4 As Integer
        Dim FLegend5 As Integer
        Dim Legend1 As String
        Dim Legend2 As String
        Dim Legend3 As String
        Dim Legend4 As String
        Dim Legend5 As String
    End Structure
    Public Structure Epel_Card
        Dim Number As Integer
        Dim Identifier As String
        Dim BirthCode As String
        Dim BreedingCode As String
        Dim SlaughterCode As String
        Dim ButcheringCode As String
        Dim ProductionCode As String
        Dim SlaughterReg As String
        Dim ButcheringReg As String
        Dim Category As String
        Dim Race As String
        Dim SlaughterDate As String
        Dim Age As String
        Dim Sex As String
        Dim FreeText As String
        Dim BirthDate As String
        Dim ButcheringDate As String
        Dim SetNumber As String
        Dim weight As Integer
    End Structure
    Public Structure Epel_CabTick
    End Structure
End Namespace
