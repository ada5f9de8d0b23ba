' Upgrades the database schema by one version step by adding paired text columns to the ETIEAN
' table. The stored version is first rewritten with an X prefix and the schema changes run. Only
' after that are the shared MiVersion variable and the VERSION row set to the next number, while
' the Abriendo label reports progress.
Imports Prinerex.Datos
Imports Pabellon_11
Imports System.Management
Imports MailKit
Imports MimeKit
Imports MailKit.Security
Imports System.Security.Cryptography
Imports System.IO.Compression

Partial Class FR_INICIO
    Inherits System.Windows.Forms.Form

    Sub Version_1150_1151()
        Dim MiNumero As Integer
        Dim Siguiente As String

        ' Takes the four characters starting at position 3, adds one, and rebuilds the string
        ' behind the first two characters; for example, "AB1150" gives 1151 and then "AB1151".
        ' Non-numeric text makes Val return 0, so the result would be "AB0001".
        MiNumero = Val(Mid(MiVersion, 3, 4)) + 1
        Siguiente = Mid(MiVersion, 1, 2) & Format(MiNumero, "0000")

        ' The X prefix marks the stored version as in progress until the final UPDATE below
        ' replaces it. This runs before On Error Resume Next, so an error raised here is not
        ' suppressed.
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & Siguiente & "(" & Glo_Catalogo & ")", False)

        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Siguiente & ". Espere..."

        Cursor.Current = Cursors.WaitCursor
        ' Lets the form repaint the label and the wait cursor before the statements start.
        Application.DoEvents()

        If Iniciando7 Then
        End If

        '----------------------- Aquí hacemos el cambio ----------------------------------------------
        On Error Resume Next

        ' Adds fifteen NT/NV pairs, numbered 01 to 15, each VARCHAR(50). Under On Error Resume
        ' Next, an error raised by any one of these calls moves on to the next statement.
        Sql("ALTER TABLE ETIEAN ADD NT01ETIEAN VARCHAR(50)", "", False, True)
        Sql("ALTER TABLE ETIEAN ADD NV01ETIEAN VARCHAR(50)", "", False, True)
        Sql("ALTER TABLE ETIEAN ADD NT02ETIEAN VARCHAR(50)", "", False, True)
        Sql("ALTER TABLE ETIEAN ADD NV02ETIEAN VARCHAR(50)", "", False, True)
        Sql("ALTER TABLE ETIEAN ADD NT03ETIEAN VARCHAR(50)", "", False, True)
        Sql("ALTER TABLE ETIEAN ADD NV03ETIEAN VARCHAR(50)", "", False, True)
        Sql("ALTER TABLE ETIEAN ADD NT04ETIEAN VARCHAR(50)", "", False, True)
        Sql("ALTER TABLE ETIEAN ADD NV04ETIEAN VARCHAR(50)", "", False, True)
        Sql("ALTER TABLE ETIEAN ADD NT05ETIEAN VARCHAR(50)", "", False, True)
        Sql("ALTER TABLE ETIEAN ADD NV05ETIEAN VARCHAR(50)", "", False, True)
        Sql("ALTER TABLE ETIEAN ADD NT06ETIEAN VARCHAR(50)", "", False, True)
        Sql("ALTER TABLE ETIEAN ADD NV06ETIEAN VARCHAR(50)", "", False, True)
        Sql("ALTER TABLE ETIEAN ADD NT07ETIEAN VARCHAR(50)", "", False, True)
        Sql("ALTER TABLE ETIEAN ADD NV07ETIEAN VARCHAR(50)", "", False, True)
        Sql("ALTER TABLE ETIEAN ADD NT08ETIEAN VARCHAR(50)", "", False, True)
        Sql("ALTER TABLE ETIEAN ADD NV08ETIEAN VARCHAR(50)", "", False, True)
        Sql("ALTER TABLE ETIEAN ADD NT09ETIEAN VARCHAR(50)", "", False, True)
        Sql("ALTER TABLE ETIEAN ADD NV09ETIEAN VARCHAR(50)", "", False, True)
        Sql("ALTER TABLE ETIEAN ADD NT10ETIEAN VARCHAR(50)", "", False, True)
        Sql("ALTER TABLE ETIEAN ADD NV10ETIEAN VARCHAR(50)", "", False, True)
        Sql("ALTER TABLE ETIEAN ADD NT11ETIEAN VARCHAR(50)", "", False, True)
        Sql("ALTER TABLE ETIEAN ADD NV11ETIEAN VARCHAR(50)", "", False, True)
        Sql("ALTER TABLE ETIEAN ADD NT12ETIEAN VARCHAR(50)", "", False, True)
        Sql("ALTER TABLE ETIEAN ADD NV12ETIEAN VARCHAR(50)", "", False, True)
        Sql("ALTER TABLE ETIEAN ADD NT13ETIEAN VARCHAR(50)", "", False, True)
        Sql("ALTER TABLE ETIEAN ADD NV13ETIEAN VARCHAR(50)", "", False, True)
        Sql("ALTER TABLE ETIEAN ADD NT14ETIEAN VARCHAR(50)", "", False, True)
        Sql("ALTER TABLE ETIEAN ADD NV14ETIEAN VARCHAR(50)", "", False, True)
        Sql("ALTER TABLE ETIEAN ADD NT15ETIEAN VARCHAR(50)", "", False, True)
        Sql("ALTER TABLE ETIEAN ADD NV15ETIEAN VARCHAR(50)", "", False, True)

        ' The shared variable changes before the table does, and both take the same Siguiente
        ' value.
        MiVersion = Siguiente
        Sql("UPDATE VERSION SET VER = '" & Siguiente & "'", "", False, True)

        '----------------------- Fin de cambio -------------------------------------------------------

        Abriendo.Text = "Nueva versión " & Siguiente & " actualizada"
        Application.DoEvents()
    End Sub
End Class
