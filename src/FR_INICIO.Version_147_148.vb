' Moves the database schema up one version step: it marks the stored version, changes columns on
' CLI and CEN, then records the new version.
Imports MailKit.Net.Smtp
Imports MimeKit
Imports MailKit

Partial Public Class FR_INICIO
    Inherits System.Windows.Forms.Form

    Sub Version_147_148()
        Dim MiNueVersion As String
        Dim MiNueVersio As Integer
        ' Characters 3 to 5 hold the step number, so "1.147" gives 147 + 1 = 148, and the next
        ' line rebuilds it as "1.148".
        MiNueVersio = Val(Mid(MiVersion, 3, 3)) + 1
        MiNueVersion = Mid(MiVersion, 1, 2) & Format(MiNueVersio, "000")
        ' The stored version keeps this X prefix until the final UPDATE writes the new number.
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & MiNueVersion & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " + MiVersion + " a " + MiNueVersion + ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        ' Only when Iniciando7 is set are failing ALTER statements skipped instead of raising an
        ' error.
        If Iniciando7 Then
            On Error Resume Next
        End If
        Sql(Arregla_Sql("ALTER TABLE CLI DROP COLUMN PABBCO"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE CLI ADD PABCLI DECIMAL"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE CEN ADD DIECEN INT"), "", False, True)
        MiVersion = MiNueVersion
        Sql("UPDATE VERSION SET VER = '" + MiNueVersion + "'", "", False, True)
        Abriendo.Text = "Nueva versión " + MiNueVersion + " actualizada" : Application.DoEvents()
    End Sub
End Class
