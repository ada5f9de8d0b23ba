' Both functions require the PABTIPO parameter to match DocFin's first two characters ("01" with
' "FA", "02" with "AL"), then Es_Todo_1 needs Pab exactly 100 and Es_Algo_1 any positive Pab.
Imports System.IO.Ports

Imports System.Data.OleDb
Imports Prinerex.Funciones

Partial Public Class FR_MANT
    Inherits System.Windows.Forms.Form

    Function Es_Todo_1(DocFin As String, Pab As Integer) As Boolean

        ' For example, PABTIPO "01", DocFin "FA7" and Pab 50 give False here but True in
        ' Es_Algo_1.
        If (((Comun_Publico.Par("PABTIPO") = "01") And (Mid(DocFin, 1, 2) = "FA")) Or ((Comun_Publico.Par("PABTIPO") = "02") And (Mid(DocFin, 1, 2) = "AL"))) And Pab = 100 Then
            Es_Todo_1 = True
        Else
            Es_Todo_1 = False
        End If

    End Function

    Function Es_Algo_1(DocFin As String, Pab As Integer) As Boolean

        If (((Comun_Publico.Par("PABTIPO") = "01") And (Mid(DocFin, 1, 2) = "FA")) Or ((Comun_Publico.Par("PABTIPO") = "02") And (Mid(DocFin, 1, 2) = "AL"))) And Pab > 0 Then
            Es_Algo_1 = True
        Else
            Es_Algo_1 = False
        End If

    End Function


End Class
