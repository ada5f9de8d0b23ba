' Upgrades the database schema and data from one program version to the next, one step per method,
' each raising the version number by one. Every step follows the same order: compute the next
' version from MiVersion, write an "X"-prefixed marker into VERSION, log the step, show progress
' in the Abriendo label, apply its own changes, then store the new version and update MiVersion.
' When Iniciando7 is set, errors in the remaining statements are skipped so the final version
' write still runs. Because each step reads MiVersion as left by the previous one, the steps must
' run in ascending order.
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.IO.Ports
Partial Public Class FR_INICIO
    Inherits System.Windows.Forms.Form

#Region "Actualización versión "
    Sub Version_18_19()
        'Acciones especificas de versión
        Dim SQL As String

        Dim Ver As String
        Dim I As Integer

        ' The version is a two-character prefix plus a three-digit counter; for example "01018"
        ' gives Mid(…,3,3) = "018", so I = 19 and Ver = "01019".
        I = Val(Mid(MiVersion, 3, 3)) + 1
        Ver = Mid(MiVersion, 1, 2) & Format(I, "000")

        'Modifica la versión para que no la vuelva a aplicar
        SQL = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        ' If a later statement fails without error skipping, the stored version keeps the "X"
        ' prefix and no longer equals the plain earlier version.
        Datos.Sql(SQL, "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & Ver & "(" & Glo_Catalogo & ")", False)
        Me.Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Ver & ". Espere..."
        ' DoEvents lets the label and wait cursor repaint before the database work blocks the
        ' form.
        Cursor.Current = Cursors.WaitCursor : Application.DoEvents()

        If Iniciando7 Then : On Error Resume Next : End If

        'Acciones especificas de versión
        If Empresa("LAVAN") Then
            Dim MiRow As DataRow
            MiRow = Datos.New_row("CFGTRA")
            MiRow("CODCFGTRA") = "LAVATUN1"
            MiRow("DESCFGTRA") = "RECOGE INFORMACION DEL TUNEL DE LAVADO 1"
            MiRow("EN1CFGTRA") = "I:\SOFYSDATCLI\LAVAN\LAVANDERIA3.MDB"
            MiRow("EN2CFGTRA") = "TUNEL1"
            ' EN3CFGTRA and SA3CFGTRA each hold six comma-separated column names in the same
            ' order.
            MiRow("EN3CFGTRA") = "ID,PESADAS,CODIGO,NETO,HORA,FECHA"
            MiRow("SA1CFGTRA") = "BRALETRO.MDB"
            MiRow("SA2CFGTRA") = "LAVATUN"
            MiRow("SA3CFGTRA") = "CODLAVATUN,PESLAVATUN,CLILAVATUN,NETLAVATUN,HORLAVATUN,FECLAVATUN"
            MiRow("GRACFGTRA") = "A"
            Datos.Graba("CFGTRA", MiRow, "", "", False, "", "", "", "", "")
            '
            MiRow = Datos.New_row("CFGTRA")
            ' This second row differs from the first only in its code, its description and the
            ' source table TUNEL2.
            MiRow("CODCFGTRA") = "LAVATUN2"
            MiRow("DESCFGTRA") = "RECOGE INFORMACION DEL TUNEL DE LAVADO 2"
            MiRow("EN1CFGTRA") = "I:\SOFYSDATCLI\LAVAN\LAVANDERIA3.MDB"
            MiRow("EN2CFGTRA") = "TUNEL2"
            MiRow("EN3CFGTRA") = "ID,PESADAS,CODIGO,NETO,HORA,FECHA"
            MiRow("SA1CFGTRA") = "BRALETRO.MDB"
            MiRow("SA2CFGTRA") = "LAVATUN"
            MiRow("SA3CFGTRA") = "CODLAVATUN,PESLAVATUN,CLILAVATUN,NETLAVATUN,HORLAVATUN,FECLAVATUN"
            MiRow("GRACFGTRA") = "A"
            Datos.Graba("CFGTRA", MiRow, "", "", False, "", "", "", "", "")
        End If

        'Cambia versión final
        MiVersion = Ver
        SQL = "UPDATE VERSION SET VER = '" & Ver & "'"
        Datos.Sql(SQL, "", False, True)
        Me.Abriendo.Text = "Nueva versión " & Ver & " actualizada" : Application.DoEvents()
    End Sub

    Sub Version_17_18()
        'Acciones especificas de versión
        Dim SQL As String

        Dim Ver As String
        Dim I As Integer

        I = Val(Mid(MiVersion, 3, 3)) + 1
        Ver = Mid(MiVersion, 1, 2) & Format(I, "000")

        'Modifica la versión para que no la vuelva a aplicar
        SQL = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Datos.Sql(SQL, "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & Ver & "(" & Glo_Catalogo & ")", False)
        Me.Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Ver & ". Espere..."
        Cursor.Current = Cursors.WaitCursor : Application.DoEvents()

        If Iniciando7 Then : On Error Resume Next : End If

        'Acciones especificas de versión
        Dim MiRow As DataRow
        ' The new row is only used to read the current CAS column set, so the column is added only
        ' when it is missing and a rerun does not fail.
        MiRow = Datos.New_row("CAS")
        If MiRow.Table.Columns.IndexOf("DECCAS") = -1 Then
            SQL = "ALTER TABLE CAS ADD DecCas CHAR(1)"
            Datos.Sql(SQL, "", False, True)
        End If

        ' The IVM parameter row is inserted only when Par_Tab has no column named IVM.
        If Par_Tab.Columns.IndexOf("IVM") = -1 Then
            SQL = "INSERT INTO PAR (CODPAR,VALPAR,NOMPAR) VALUES ('IVM',' ','Añade IVA a Márgenes en artículos')"
            Datos.Sql(SQL, "", False, True)
        End If

        'Cambia versión final
        MiVersion = Ver
        SQL = "UPDATE VERSION SET VER = '" & Ver & "'"
        Datos.Sql(SQL, "", False, True)
        Me.Abriendo.Text = "Nueva versión " & Ver & " actualizada" : Application.DoEvents()
    End Sub

    Sub Version_16_17()
        'Acciones especificas de versión
        Dim SQL As String

        Dim Ver As String = ""
        Dim I As Integer

        I = Val(Mid(MiVersion, 3, 3)) + 1
        Ver = Mid(MiVersion, 1, 2) & Format(I, "000")

        Me.Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Ver & ". Espere..."
        Cursor.Current = Cursors.WaitCursor : Application.DoEvents()

        ' Here error skipping starts before the marker write, unlike the other steps.
        If Iniciando7 Then : On Error Resume Next : End If

        'Modifica la versión para que no la vuelva a aplicar
        SQL = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Datos.Sql(SQL, "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & Ver & "(" & Glo_Catalogo & ")", False)

        'Acciones especificas de versión
        SQL = "ALTER TABLE CFGLIS ADD AUXCFGLIS CHAR(50)"
        Datos.Sql(SQL, "", False, True)
        SQL = "UPDATE CFGLIS SET AUXCFGLIS = DESCFGLIS"
        Datos.Sql(SQL, "", False, True)
        SQL = "ALTER TABLE CFGLIS DROP DESCFGLIS"
        Datos.Sql(SQL, "", False, True)
        SQL = "ALTER TABLE CFGLIS ADD DESCFGLIS CHAR(50)"
        Datos.Sql(SQL, "", False, True)
        SQL = "UPDATE CFGLIS SET DESCFGLIS = AUXCFGLIS"
        Datos.Sql(SQL, "", False, True)
        ' The temporary column is removed last, once DESCFGLIS holds the copied values again.
        SQL = "ALTER TABLE CFGLIS DROP COLUMN AUXCFGLIS"
        Datos.Sql(SQL, "", False, True)

        'Cambia versión final
        MiVersion = Ver
        SQL = "UPDATE VERSION SET VER = '" & Ver & "'"
        Datos.Sql(SQL, "", False, True)
        Me.Abriendo.Text = "Nueva versión " & Ver & " actualizada" : Application.DoEvents()
    End Sub

    Sub Version_15_16()
        'Acciones especificas de versión
        Dim SQL As String
        Dim MITAB As DataSet
        Dim Ver As String
        Dim I As Integer
        I = Val(Mid(MiVersion, 3, 3)) + 1
        Ver = Mid(MiVersion, 1, 2) & Format(I, "000")
        'Modifica la versión para que no la vuelva a aplicar
        SQL = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Datos.Sql(SQL, "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & Ver & "(" & Glo_Catalogo & ")", False)
        Me.Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Ver & ". Espere..."
        Cursor.Current = Cursors.WaitCursor : Application.DoEvents()
        If Iniciando7 Then : On Error Resume Next : End If
        'Acciones especificas de versión
        SQL = "SELECT * FROM CPO"
        ' The full CPO select is used only to inspect its columns, so PROCPO is added only if
        ' missing.
        MITAB = Datos.Sel(SQL, "", "", False, False, "", "", False)
        If MITAB.Tables(0).Columns.IndexOf("PROCPO") = -1 Then
            SQL = "ALTER TABLE CPO ADD PROCPO CHAR(20)"
            Datos.Sql(SQL, "", False, True)
        End If
        'Cambia versión final
        MiVersion = Ver
        SQL = "UPDATE VERSION SET VER = '" & Ver & "'"
        Datos.Sql(SQL, "", False, True)
        ' The label shows the new version as soon as this step finishes, before any later step
        ' starts.
        Me.Abriendo.Text = "Nueva versión " & Ver & " actualizada" : Application.DoEvents()
    End Sub
#End Region

End Class
