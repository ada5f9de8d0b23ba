' Exports the selected listing to a PDF and e-mails it from the print form, then marks any
' invoices it covers as e-mailed. The click handler checks that the listing is authorized and
' visible in its per-listing configuration, builds the export file name and asks
' Previa_Envio_Email to confirm. It then exports with Exportar_Listado and sends a pipe-separated
' request through Forms(1).Panta.Procesa_Funcion. Salto_Envio is read after the export to decide
' whether the send happens.
Imports System.Windows.Forms
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared

Partial Public Class FR_IMPRIMIR
    Inherits System.Windows.Forms.Form

    Private Sub Enviar_ema_Click(sender As Object, e As EventArgs) Handles Enviar_ema.Click
        Dim Salto_Envio As Boolean, Cond_Crys As String
        '----------------------------------------
        Cursor.Current = Cursors.WaitCursor
        If Listado_Autorizado(Listado.Text) = False Then GoTo Salir
        ' Añade_Cfglis runs before the lookup below, which reads the first configuration row whose
        ' name matches the listing's file name, with quotes doubled for the filter expression.
        Añade_Cfglis(Listado.Text)
        If Cadena(Ds_Lis.Tables(0).Select("NOMCFGLIS = '" & Replace(Nombre_Fichero(Listado.Text), "'", "''") & "'")(0)("VISCFGLIS")) = "N" Then
            MsgBox("Tiene desactivada la visualización de este listado.")
            GoTo Salir
        End If
        Cursor.Current = Cursors.WaitCursor
        Poner_Fic_Exportar()
        ' Strips the extension so ".PDF" is appended exactly once later. Replace here is
        ' case-sensitive, so ".pdf" in lower case stays.
        Fic_Exportar.Text = Replace(Fic_Exportar.Text, ".PDF", "")
        Salto_Envio = False
        If Previa_Envio_Email("", "", "", "", Condiciones) = True Then
            Exportar_Listado("PDF", Listado.Text, Trim(Fic_Exportar.Text & ".PDF"), "N", Condiciones, Formulas, Cond_Adic, View_Change_Loc, Ordenacion, Salto_Envio)

            ' Only a False flag after the export leads to sending; any other value shows the
            ' failure message instead.
            If Salto_Envio = False Then
                ' Turns the record-selection formula into a short label for the e-mail. For
                ' example, {CFC.NUM} = "123" becomes CFC.NUM = "123", gets the "DOC-E " prefix,
                ' loses CFC, quotes, .NUM and "=", and ends as "DOC-E 123" after the space
                ' collapsing.
                Cond_Crys = Condiciones
                Cond_Crys = Replace(Cond_Crys, "{", "")
                Cond_Crys = Replace(Cond_Crys, "}", "")
                ' InStr returns a position, so any match gives a non-zero value and the prefix is
                ' added. If codes from both lines appear, the prefix is added twice.
                If InStr(Cond_Crys, "CRC") Or InStr(Cond_Crys, "CPC") Or InStr(Cond_Crys, "CAC") Or InStr(Cond_Crys, "CFC") Then Cond_Crys = "DOC-E " & Cond_Crys
                If InStr(Cond_Crys, "CRP") Or InStr(Cond_Crys, "CPP") Or InStr(Cond_Crys, "CAP") Or InStr(Cond_Crys, "CFP") Then Cond_Crys = "DOC-E " & Cond_Crys

                Cond_Crys = Replace(Cond_Crys, "CRC", "")
                Cond_Crys = Replace(Cond_Crys, "CPC", "")
                Cond_Crys = Replace(Cond_Crys, "CAC", "")
                Cond_Crys = Replace(Cond_Crys, "CFC", "")
                Cond_Crys = Replace(Cond_Crys, "CRP", "")
                Cond_Crys = Replace(Cond_Crys, "CPP", "")
                Cond_Crys = Replace(Cond_Crys, "CAP", "")
                Cond_Crys = Replace(Cond_Crys, "CFP", "")

                Cond_Crys = Replace(Cond_Crys, Chr(34), "")
                Cond_Crys = Replace(Cond_Crys, ".DOC", "")
                Cond_Crys = Replace(Cond_Crys, ".TIP", "")
                Cond_Crys = Replace(Cond_Crys, ".NUM", "")
                Cond_Crys = Replace(Cond_Crys, "=", "")
                Cond_Crys = Replace(Cond_Crys, " AND ", "")
                ' Each pass roughly halves every run of spaces, so five passes reduce runs of up
                ' to 32 spaces to one.
                Cond_Crys = Replace(Cond_Crys, "  ", " ")
                Cond_Crys = Replace(Cond_Crys, "  ", " ")
                Cond_Crys = Replace(Cond_Crys, "  ", " ")
                Cond_Crys = Replace(Cond_Crys, "  ", " ")
                Cond_Crys = Replace(Cond_Crys, "  ", " ")

                Dim ficheros_adicionales As String
                ficheros_adicionales = ""
                If Glo_Desarrollo And Empresa("IXNERIO") Then
                    If InStr(Cond_Crys, "3051685") > 0 Then
                        ficheros_adicionales = ";" & "C:\SOFYSDAT\IXNERIO\DOCE-PED01323124\DOCE-ALB03193595.PDF" & ";" & "C:\SOFYSDAT\IXNERIO\DOCE-PED01323152\DOCE-ALB03193602.PDF" & ";" & "C:\SOFYSDAT\IXNERIO\DOCE-PED01323206\DOCE-ALB03193606.PDF" & ";" & "C:\SOFYSDAT\IXNERIO\DOCE-PED01323207\DOCE-ALB03193607.PDF"
                    End If
                End If

                ' The fields are subject, message, recipient, attachment path, copy address, two
                ' empty fields and the label. A result of "NO" is the only value treated as
                ' failure.
                If Forms(1).Panta.Procesa_Funcion("(FUN-ENVIAR-EMA=" & Asunto.Text & "|" & Mensaje.Text & "|" & Email.Text & "|" & Trim(Fic_Exportar.Text & ".PDF") & ficheros_adicionales & "|" & Par("EMACOPIA") & "|||" & Cond_Crys & ")") = "NO" Then
                    Cursor.Current = Cursors.Arrow
                    MsgBox("No se pudo enviar el email")
                Else
                    Dim Condi_Crystal As String
                    ' Invoices are marked as e-mailed only once the message is sent.
                    If InStr(Condiciones, "CFC.") > 0 Then
                        Condi_Crystal = Condicion_Crystal_Sql(Condiciones)
                        ' Neutralizes the client print-flag test so the update reaches every
                        ' invoice the selection covers.
                        Condi_Crystal = Replace(Condi_Crystal, "CLI.IMPFACCLI <> 'N'", "1=1")
                        ' Records the sent flag, today's date and the user, with quotes doubled in
                        ' both values.
                        Sql("UPDATE CFC SET EMSONCFC = '" & "S" & "', EMFECCFC = '" & Replace(Glo_Hoy, "'", "''") & "', EMUSUCFC = '" & Replace(Glo_Usu, "'", "''") & "' WHERE " & Condi_Crystal, "", False, True)
                    End If
                    Cursor.Current = Cursors.Arrow
                    MsgBox("Envío realizado")
                End If
            Else
                MsgBox("No se pudo realizar el envío")
            End If
        End If
' Unauthorized or hidden listings jump here without exporting or sending.
Salir:
    End Sub
End Class
