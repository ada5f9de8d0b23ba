' Helpers for the printing form that remove VALORA markers from the shared Formulas_Llamada string
' and, after confirmation, send the listing named in Listado to the client in Glo_Catalogo.
Imports System.Data.SqlClient
Imports System.Math
Imports System.IO.Ports
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared

Partial Public Class FR_IMPRIMIR
    Inherits System.Windows.Forms.Form


    Private Sub Vacia_Valora()
        Formulas_Llamada = Replace(Formulas_Llamada, "|VALORA|S", "")
        Formulas_Llamada = Replace(Formulas_Llamada, "|VALORA|S)", ")")
        Formulas_Llamada = Replace(Formulas_Llamada, "(VALORA|S|", "(")
        Formulas_Llamada = Replace(Formulas_Llamada, "|VALORA|N", "")
        Formulas_Llamada = Replace(Formulas_Llamada, "|VALORA|N)", ")")
        Formulas_Llamada = Replace(Formulas_Llamada, "(VALORA|N|", "(")
        Formulas_Llamada = Replace(Formulas_Llamada, "|VALORA|", "")
        Formulas_Llamada = Replace(Formulas_Llamada, "|VALORA|)", ")")
        Formulas_Llamada = Replace(Formulas_Llamada, "(VALORA||", "(")
    End Sub

    Private Sub Enviar_Listado_Amedida_Click(sender As Object, e As EventArgs) Handles Enviar_Listado_Amedida.Click
        ' DefaultButton2 makes No the default, so pressing Enter sends nothing.
        If vbYes = MsgBox("¿Deseas enviar al cliente " + Glo_Catalogo + vbCrLf & vbCrLf & "El listado " & Listado.Text & " ?", MsgBoxStyle.DefaultButton2 + MsgBoxStyle.YesNo) Then
            Sincroniza_Sube_Listados_Amedida(Listado.Text, False, False, 0)
            MsgBox("Comunicación finalizada" + vbCrLf & vbCrLf & Listado.Text & " ---> " & Glo_Catalogo)
        End If

    End Sub

End Class
