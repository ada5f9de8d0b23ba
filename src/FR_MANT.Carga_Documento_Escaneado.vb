' Appends every line of a .TXT file picked through Buscar_Fic to the DOCUMENTO text control, then
' asks the user to identify the scanned document's data there.
Imports Prinerex.Comun_Publico
Imports Prinerex.DB_Comun
Partial Public Class FR_MANT
    Inherits System.Windows.Forms.Form

    Private Sub Carga_Documento_Escaneado()
        Dim D As String
        Dim Ncarp = Buscar_Fic("Documento Escaneado", "*.TXT", AppDrive & "\", "")
        If Existe_fic(Ncarp, True) Then
            Dim CP = Texto("DOCUMENTO")
            ' Fixed file number 1 must not already be open.
            FileOpen(1, Ncarp, OpenMode.Input)
            Rarena()
            Do Until EOF(1)
                D = LineInput(1)
                ' Existing text is kept, and every line, the last included, ends with CrLf.
                CP.Text = CP.Text & D & vbCrLf
            Loop
            FileClose(1)
            Rnormal()
            MsgBox("Proceda ahora a la identificación de los datos del Documento Escaneado")
            CP.Focus()
            CP.SelectionLength = 0
        End If
    End Sub

End Class
