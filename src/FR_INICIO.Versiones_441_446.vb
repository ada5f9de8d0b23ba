' Upgrades the database one version per method, from 441 to 446, with Version_441_442 up to
' Version_445_446. Each method takes the next number from the shared MiVersion field and writes
' the in-progress value to the VERSION table. It then applies its schema or data change and
' records the new number. Finally it sets MiVersion and the Abriendo label. Because each step
' reads MiVersion as the previous step left it, the steps must be called in ascending order.
Imports System.Data.SqlClient

Partial Public Class FR_INICIO
    Inherits System.Windows.Forms.Form

    Public Sub Version_445_446()
        ' Characters 3 to 5 of MiVersion are the numeric part and the first two are kept as a
        ' prefix. For example, "AB445" gives K = 446 and NEWVER = "AB446".
        Dim NEWVER As String, K As Integer = CInt(Val(Mid(MiVersion, 3, 3)) + 1)
        NEWVER = Mid(MiVersion, 1, 2) + Format(K, "000")
        ' Until the step finishes, VER holds the old version prefixed with 'X'. If the step stops
        ' before the final update, that marked value remains.
        Datos.Sql("UPDATE VERSION SET VER = 'X" + MiVersion + "'", "", False, True)
        Depura("Actualizando versión " + MiVersion + " a " + NEWVER + "(" + Glo_Catalogo + ")", False)
        Abriendo.Text = "(" + Glo_Catalogo + ") Actualizando versión " + MiVersion + " a " + NEWVER + ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        ' Lets the form repaint so the new label text and wait cursor show before the long SQL
        ' work starts.
        Application.DoEvents()
        '(* ACTUALIZACIÓN *)
        If Iniciando7 Then On Error Resume Next

        If SqlServer Then

            ' This runs on SQL Server only. Pending 'P' collection rows that match both the OBSCOB
            ' and OPECOB filters get status 'X'.
            Datos.Sql("UPDATE COB SET ESTCCOB = 'X' WHERE ESTCCOB = 'P' AND OBSCOB = 'SGA:S' AND OPECOB = '22'", "", False, True)

        End If


        'FIN ACTUALIZACIÓN  
        MiVersion = NEWVER
        ' MiVersion is already set to NEWVER here, so the next step in the chain starts from this
        ' value.
        Datos.Sql("UPDATE VERSION SET VER = '" + NEWVER + "'", "", False, True)
        Abriendo.Text = "Nueva versión " + NEWVER + " actualizada"
        Application.DoEvents()
    End Sub
    Public Sub Version_444_445()
        Dim NEWVER As String, K As Integer = CInt(Val(Mid(MiVersion, 3, 3)) + 1)
        NEWVER = Mid(MiVersion, 1, 2) + Format(K, "000")
        Datos.Sql("UPDATE VERSION SET VER = 'X" + MiVersion + "'", "", False, True)
        Depura("Actualizando versión " + MiVersion + " a " + NEWVER + "(" + Glo_Catalogo + ")", False)
        Abriendo.Text = "(" + Glo_Catalogo + ") Actualizando versión " + MiVersion + " a " + NEWVER + ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        '(* ACTUALIZACIÓN *)

        If Iniciando7 Then On Error Resume Next

        If SqlServer Then

            ' The account reformat applies only to the listed companies or when the PORTA
            ' parameter is "S".
            If Empresa("CELDA") Or Empresa("BRASADEX") Or Empresa("CCH0") Or Par("PORTA") = "S" Then

                ' Disabling TR_CAR_UPD keeps the trigger from firing for every row touched by the
                ' bulk update below.
                Datos.Sql("ALTER TABLE CAR DISABLE TRIGGER TR_CAR_UPD", "", False, True)

                ' Inserts a '0' after the fourth character of every 9-character account, making it
                ' 10 long. For example, "123456789" becomes "1234056789". Accounts of any other
                ' trimmed length are left unchanged.
                Datos.Sql("UPDATE CAR SET CUECAR = SUBSTRING(CUECAR,1,4) + '0'+ SUBSTRING(CUECAR,5,5) WHERE LEN(RTRIM(CUECAR)) = 9", "", False, True)

                ' The trigger is enabled again even if the update failed, as long as errors are
                ' being skipped.
                Datos.Sql("ALTER TABLE CAR ENABLE TRIGGER TR_CAR_UPD", "", False, True)

            End If

        End If

        'FIN ACTUALIZACIÓN  
        MiVersion = NEWVER
        Datos.Sql("UPDATE VERSION SET VER = '" + NEWVER + "'", "", False, True)
        Abriendo.Text = "Nueva versión " + NEWVER + " actualizada"
        Application.DoEvents()
    End Sub
    Public Sub Version_443_444()
        Dim NEWVER As String, K As Integer = CInt(Val(Mid(MiVersion, 3, 3)) + 1), StSql As String
        NEWVER = Mid(MiVersion, 1, 2) + Format(K, "000")
        Datos.Sql("UPDATE VERSION SET VER = 'X" + MiVersion + "'", "", False, True)
        Depura("Actualizando versión " + MiVersion + " a " + NEWVER + "(" + Glo_Catalogo + ")", False)
        Abriendo.Text = "(" + Glo_Catalogo + ") Actualizando versión " + MiVersion + " a " + NEWVER + ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        '(* ACTUALIZACIÓN *)

        If Iniciando7 Then On Error Resume Next

        ' Unlike the other steps, this column is added the same way regardless of SqlServer.
        StSql = "ALTER TABLE DPP ADD CANMLDPP DECIMAL"
        Datos.Sql(Arregla_Sql(StSql), "", False, True)

        'FIN ACTUALIZACIÓN  
        MiVersion = NEWVER
        Datos.Sql("UPDATE VERSION SET VER = '" + NEWVER + "'", "", False, True)
        Abriendo.Text = "Nueva versión " + NEWVER + " actualizada"
        Application.DoEvents()
    End Sub
    Public Sub Version_442_443()
        Dim NEWVER As String, K As Integer = CInt(Val(Mid(MiVersion, 3, 3)) + 1), StSql As String
        NEWVER = Mid(MiVersion, 1, 2) + Format(K, "000")
        Datos.Sql("UPDATE VERSION SET VER = 'X" + MiVersion + "'", "", False, True)
        Depura("Actualizando versión " + MiVersion + " a " + NEWVER + "(" + Glo_Catalogo + ")", False)
        Abriendo.Text = "(" + Glo_Catalogo + ") Actualizando versión " + MiVersion + " a " + NEWVER + ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        '(* ACTUALIZACIÓN *)

        If Iniciando7 Then On Error Resume Next


        StSql = "ALTER TABLE TRO ADD RECTRO CHAR(1)"
        Datos.Sql(Arregla_Sql(StSql), "", False, True)


        'FIN ACTUALIZACIÓN  
        MiVersion = NEWVER
        Datos.Sql("UPDATE VERSION SET VER = '" + NEWVER + "'", "", False, True)
        Abriendo.Text = "Nueva versión " + NEWVER + " actualizada"
        Application.DoEvents()
    End Sub
    Public Sub Version_441_442()
        Dim NEWVER As String, K As Integer = CInt(Val(Mid(MiVersion, 3, 3)) + 1), StSql As String
        NEWVER = Mid(MiVersion, 1, 2) + Format(K, "000")
        Datos.Sql("UPDATE VERSION SET VER = 'X" + MiVersion + "'", "", False, True)
        Depura("Actualizando versión " + MiVersion + " a " + NEWVER + "(" + Glo_Catalogo + ")", False)
        Abriendo.Text = "(" + Glo_Catalogo + ") Actualizando versión " + MiVersion + " a " + NEWVER + ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        '(* ACTUALIZACIÓN *)

        If Iniciando7 Then On Error Resume Next

        If SqlServer Then
            ' On SQL Server the column is NOT NULL with DEFAULT 0, so existing rows get 0.
            StSql = "ALTER TABLE DES ADD PESDES DECIMAL NOT NULL DEFAULT 0"
            Datos.Sql(Arregla_Sql(StSql), "", False, True)
        Else
            ' On other engines the column is added without a default, so existing rows are left
            ' empty.
            StSql = "ALTER TABLE DES ADD PESDES DECIMAL"
            Datos.Sql(Arregla_Sql(StSql), "", False, True)
        End If

        'FIN ACTUALIZACIÓN  
        MiVersion = NEWVER
        Datos.Sql("UPDATE VERSION SET VER = '" + NEWVER + "'", "", False, True)
        Abriendo.Text = "Nueva versión " + NEWVER + " actualizada"
        Application.DoEvents()
    End Sub

End Class
