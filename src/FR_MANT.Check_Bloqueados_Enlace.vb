' Removes from the caller's dataset any document that another user has locked, warning about each
' one before linking.
Partial Public Class FR_MANT
    Inherits System.Windows.Forms.Form

#Region "Funciones y procedimientos locales"

    Private Sub Check_Bloqueados_Enlace(ByVal Cdc_Ini As String, ByVal Tip_Ini As String, ByVal Panta_Enlace As Boolean, ByRef DsIni As DataSet)
        ' Quotes are doubled so that a quote inside the code or type does not end the SQL literal.
        Dim Sql As String = "SELECT USUBLQ,NUMBLQ FROM BLQ WHERE FICBLQ = '" & Replace(Cdc_Ini, "'", "''") & "' AND TIPBLQ = '" & Replace(Tip_Ini, "'", "''") & "'"
        Dim Ds_Blqs As DataSet = Datos.Sel(Sql, "", "", False, False, "", "", False)
        For Each row As DataRow In Ds_Blqs.Tables(0).Rows
            ' This builds a filter such as "NUMFAC = 25" for code FAC and lock number 25.
            Dim Lin_Blqs() As DataRow = DsIni.Tables(0).Select("NUM" & Cdc_Ini & " = " & row("NUMBLQ"))
            ' UBound is -1 when nothing matches. Only the first matching row is removed, so any
            ' duplicates stay.
            If UBound(Lin_Blqs) <> -1 Then
                MsgBox("AVISO: El documento " & row("NUMBLQ") & " está siendo editado por el usuario " & row("USUBLQ") & vbCr & "No será tenido en cuenta para el enlace", MsgBoxStyle.Critical)
                DsIni.Tables(0).Rows.Remove(Lin_Blqs(0))
            End If
        Next
    End Sub

#End Region

End Class
