' Reads date and time from fixed positions of a ticket record string.
Option Strict Off
Option Explicit On

Partial Module Dibal
    Public Function Fecha_Dibal(ByVal Tira As String) As String
        ' Characters 27-32 hold yymmdd, so "240315" gives "15/03/2024".
        Fecha_Dibal = Mid(Tira, 31, 2) & "/" & Mid(Tira, 29, 2) & "/20" & Mid(Tira, 27, 2)
    End Function
    Public Function Hora_Dibal(ByVal Tira As String) As Double
        ' Minutes become hundredths, so "1430" gives 14.30.
        Hora_Dibal = Val(Mid(Tira, 33, 2)) + Val(Mid(Tira, 35, 2) / 100)
    End Function
    Public Function Numero_Ticket_Dibal() As Integer
        Dim Obsoleto As Boolean
        Numero_Ticket_Dibal = Contador_Acu(Obsoleto, "", "G", 2, "", "", "", "", "", "", "")
    End Function
End Module
