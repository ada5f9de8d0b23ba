Partial Public Class FR_INICIO
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Removes five price columns from OTR and adds five columns of the same prefixes to OPE. No
    ''' statement here copies values between the two tables.
    ''' </summary>
    Public Sub Version_46_47()
        'Subir una versión a la ver.0.46.nnn
        Dim MiV As String
        Dim MiInt As Integer
        Dim MiSql As String
        ' MiVersion is read as two leading characters kept as they are plus three digits that are
        ' incremented. For example, "38002" gives MiInt 3 and MiV "38003". At 999 the result is
        ' "1000", so MiV grows by one character.
        MiInt = Val(Mid(MiVersion, 3, 3)) + 1
        MiV = Mid(MiVersion, 1, 2) & Format(MiInt, "000")
        'Ponemos una "X" al principio de la versión para saber
        'que se está actualizando, y si se queda así es que ha habido fallo
        MiSql = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        ' This runs before any On Error Resume Next, so a failure here is raised even during
        ' automatic updates, and nothing below it runs.
        Sql(MiSql, "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & MiV & "(" & Glo_Catalogo & ")", False)
        ' Glo_Catalogo is shown because the same step may run for more than one catalog.
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiV & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        ' This lets the label and wait cursor repaint before the SQL statements below block the UI
        ' thread.
        Application.DoEvents()
        ' Without Iniciando7, any failing statement below, such as adding a column that already
        ' exists, stops the procedure and leaves VER with its X prefix. With it, every failure is
        ' skipped silently.
        If Iniciando7 Then
            'Se quitan los errores del Sql para evitar problemas en actualizaciones automáticas
            On Error Resume Next
        End If
        'Actualizaciones x cambios en tablas, columnas etc. Solo se hace la 1ª vez 
        '--> # -->
        MiSql = "ALTER TABLE OTR DROP COLUMN PV1OTR"
        ' The drops run before the adds. Each one is sent separately, so one failing does not
        ' block the others when errors are suppressed.
        MiSql = Arregla_Sql(MiSql)
        Sql(MiSql, "", False, True)
        MiSql = "ALTER TABLE OTR DROP COLUMN PV2OTR"
        MiSql = Arregla_Sql(MiSql)
        Sql(MiSql, "", False, True)
        MiSql = "ALTER TABLE OTR DROP COLUMN PV3OTR"
        MiSql = Arregla_Sql(MiSql)
        Sql(MiSql, "", False, True)
        MiSql = "ALTER TABLE OTR DROP COLUMN PV4OTR"
        MiSql = Arregla_Sql(MiSql)
        Sql(MiSql, "", False, True)
        MiSql = "ALTER TABLE OTR DROP COLUMN PCOOTR"
        MiSql = Arregla_Sql(MiSql)
        Sql(MiSql, "", False, True)
        '----
        MiSql = "ALTER TABLE OPE ADD PV1OPE DECIMAL"
        ' The new OPE columns are only added. No UPDATE follows, so existing rows get whatever the
        ' database gives a new DECIMAL column.
        MiSql = Arregla_Sql(MiSql)
        Sql(MiSql, "", False, True)
        MiSql = "ALTER TABLE OPE ADD PV2OPE DECIMAL"
        MiSql = Arregla_Sql(MiSql)
        Sql(MiSql, "", False, True)
        MiSql = "ALTER TABLE OPE ADD PV3OPE DECIMAL"
        MiSql = Arregla_Sql(MiSql)
        Sql(MiSql, "", False, True)
        MiSql = "ALTER TABLE OPE ADD PV4OPE DECIMAL"
        MiSql = Arregla_Sql(MiSql)
        Sql(MiSql, "", False, True)
        MiSql = "ALTER TABLE OPE ADD PCOOPE DECIMAL"
        MiSql = Arregla_Sql(MiSql)
        Sql(MiSql, "", False, True)

        '--> # -->
        'Actualiza el número de versión
        MiVersion = MiV
        ' This overwrites the X-prefixed value. It is only reached when every step above completed
        ' or had its error suppressed, so under Iniciando7 a failed ALTER still ends with the new
        ' number recorded.
        MiSql = "UPDATE VERSION SET VER = '" & MiV & "'"
        Sql(MiSql, "", False, True)
        Abriendo.Text = "Nueva versión " & MiV & " actualizada"
        Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Adds two DECIMAL columns to ARA and zeroes them for existing rows.
    ''' </summary>
    Public Sub Version_45_46()
        'Subir una versión a la ver.0.45.nnn
        Dim MiV As String
        Dim MiInt As Integer
        Dim MiSql As String
        MiInt = Val(Mid(MiVersion, 3, 3)) + 1
        MiV = Mid(MiVersion, 1, 2) & Format(MiInt, "000")
        'Ponemos una "X" al principio de la versión para saber
        'que se está actualizando, y si se queda así es que ha habido fallo
        MiSql = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Sql(MiSql, "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & MiV & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiV & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then
            'Se quitan los errores del Sql para evitar problemas en actualizaciones automáticas
            On Error Resume Next
        End If
        'Actualizaciones x cambios en tablas, columnas etc. Solo se hace la 1ª vez 
        '--> # -->
        MiSql = "ALTER TABLE ARA ADD PESARA DECIMAL"
        MiSql = Arregla_Sql(MiSql)
        Sql(MiSql, "", False, True)
        MiSql = "ALTER TABLE ARA ADD PEIARA DECIMAL"
        MiSql = Arregla_Sql(MiSql)
        Sql(MiSql, "", False, True)
        ' This must follow both ADDs. It sets every existing ARA row to zero in the two new
        ' columns.
        MiSql = "UPDATE ARA SET PESARA = 0, PEIARA = 0"
        Sql(MiSql, "", False, True)

        '--> # -->
        'Actualiza el número de versión
        MiVersion = MiV
        MiSql = "UPDATE VERSION SET VER = '" & MiV & "'"
        Sql(MiSql, "", False, True)
        Abriendo.Text = "Nueva versión " & MiV & " actualizada"
        Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Adds stock limit columns to ARA and two DECIMAL columns to DAP, then calls Get_Par.
    ''' </summary>
    Public Sub Version_44_45()
        'Subir una versión a la ver.0.44.nnn
        Dim MiV As String
        Dim MiInt As Integer
        Dim MiSql As String
        MiInt = Val(Mid(MiVersion, 3, 3)) + 1
        MiV = Mid(MiVersion, 1, 2) & Format(MiInt, "000")
        'Ponemos una "X" al principio de la versión para saber
        'que se está actualizando, y si se queda así es que ha habido fallo
        MiSql = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Sql(MiSql, "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & MiV & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiV & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then
            'Se quitan los errores del Sql para evitar problemas en actualizaciones automáticas
            On Error Resume Next
        End If
        'Actualizaciones x cambios en tablas, columnas etc. Solo se hace la 1ª vez 
        '--> # -->
        MiSql = "ALTER TABLE ARA ADD MAXARA DECIMAL"
        MiSql = Arregla_Sql(MiSql)
        Sql(MiSql, "", False, True)
        MiSql = "ALTER TABLE ARA ADD MINARA DECIMAL"
        MiSql = Arregla_Sql(MiSql)
        Sql(MiSql, "", False, True)
        'Niveles de stock para generar Propuestas de pedido
        MiSql = "ALTER TABLE DAP ADD PCODAP DECIMAL"
        MiSql = Arregla_Sql(MiSql)
        Sql(MiSql, "", False, True)
        MiSql = "ALTER TABLE DAP ADD ICODAP DECIMAL"
        MiSql = Arregla_Sql(MiSql)
        Sql(MiSql, "", False, True)

        ' Get_Par is called here although this step inserts nothing into PAR.
        Get_Par(False)
        '--> # -->

        'Actualiza el número de versión
        MiVersion = MiV
        MiSql = "UPDATE VERSION SET VER = '" & MiV & "'"
        Sql(MiSql, "", False, True)
        Abriendo.Text = "Nueva versión " & MiV & " actualizada"
        Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Creates the CTR table and the CTR parameter in PAR.
    ''' </summary>
    Public Sub Version_43_44()
        'Subir una versión a la ver.0.43.nnn
        Dim MiV As String
        Dim MiInt As Integer
        Dim MiSql As String
        MiInt = Val(Mid(MiVersion, 3, 3)) + 1
        MiV = Mid(MiVersion, 1, 2) & Format(MiInt, "000")
        'Ponemos una "X" al principio de la versión para saber
        'que se está actualizando, y si se queda así es que ha habido fallo
        MiSql = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Sql(MiSql, "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & MiV & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiV & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then
            'Se quitan los errores del Sql para evitar problemas en actualizaciones automáticas
            On Error Resume Next
        End If
        'Actualizaciones x cambios en tablas, columnas etc. Solo se hace la 1ª vez 
        '--> # -->
        MiSql = "CREATE TABLE CTR ( USUCTR CHAR(8),  HORCTR CHAR(25),  TXTCTR CHAR(250) )  "
        MiSql = Arregla_Sql(MiSql)
        Sql(MiSql, "", False, True)
        'Creamos un parámetro que se usará para controlar las operaciones de los usuarios
        MiSql = "INSERT INTO PAR (CODPAR,VALPAR,NOMPAR) VALUES ('CTR','N','Control de operaciones de usuarios')"
        ' This inserts the CTR row with 'N'. Running it again when the row exists depends on PAR's
        ' constraints and on error suppression.
        Sql(MiSql, "", False, True)
        ' This runs after the insert, so the new CTR row is already in PAR when Get_Par reads it.
        Get_Par(False)
        '--> # -->

        'Actualiza el número de versión
        MiVersion = MiV
        MiSql = "UPDATE VERSION SET VER = '" & MiV & "'"
        Sql(MiSql, "", False, True)
        Abriendo.Text = "Nueva versión " & MiV & " actualizada"
        Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Adds one DECIMAL column each to OTR and DPA. Version_46_47 later drops PCOOTR again.
    ''' </summary>
    Public Sub Version_42_43()
        'Subir una versión a la ver.0.42.nnn
        Dim MiV As String
        Dim MiInt As Integer
        Dim MiSql As String
        MiInt = Val(Mid(MiVersion, 3, 3)) + 1
        MiV = Mid(MiVersion, 1, 2) & Format(MiInt, "000")
        'Ponemos una "X" al principio de la versión para saber
        'que se está actualizando, y si se queda así es que ha habido fallo
        MiSql = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Sql(MiSql, "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & MiV & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiV & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then
            'Se quitan los errores del Sql para evitar problemas en actualizaciones automáticas
            On Error Resume Next
        End If
        'Actualizaciones x cambios en tablas, columnas etc. Solo se hace la 1ª vez 
        '--> # -->
        MiSql = "ALTER TABLE OTR ADD PCOOTR DECIMAL"
        MiSql = Arregla_Sql(MiSql)
        Sql(MiSql, "", False, True)
        MiSql = "ALTER TABLE DPA ADD PCODPA DECIMAL"
        MiSql = Arregla_Sql(MiSql)
        Sql(MiSql, "", False, True)
        '--> # -->

        'Actualiza el número de versión
        MiVersion = MiV
        MiSql = "UPDATE VERSION SET VER = '" & MiV & "'"
        Sql(MiSql, "", False, True)
        Abriendo.Text = "Nueva versión " & MiV & " actualizada"
        Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Adds TOTDES to DES and computes it from existing quantities and amounts.
    ''' </summary>
    Public Sub Version_41_42()
        'Subir una versión a la ver.0.41.nnn
        Dim MiV As String
        Dim MiInt As Integer
        Dim MiSql As String
        MiInt = Val(Mid(MiVersion, 3, 3)) + 1
        MiV = Mid(MiVersion, 1, 2) & Format(MiInt, "000")
        'Ponemos una "X" al principio de la versión para saber
        'que se está actualizando, y si se queda así es que ha habido fallo
        MiSql = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Sql(MiSql, "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & MiV & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiV & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then
            'Se quitan los errores del Sql para evitar problemas en actualizaciones automáticas
            On Error Resume Next
        End If
        'Actualizaciones x cambios en tablas, columnas etc. Solo se hace la 1ª vez 
        '--> # -->
        MiSql = "ALTER TABLE DES ADD TOTDES DECIMAL"
        MiSql = Arregla_Sql(MiSql)
        Sql(MiSql, "", False, True)
        ' This fills the new column for existing rows. For example, CANDES 3 and IMPDES 2.5 give
        ' TOTDES 7.5. It must come after the ADD above.
        MiSql = "UPDATE DES SET TOTDES = CANDES * IMPDES"
        MiSql = Arregla_Sql(MiSql)
        Sql(MiSql, "", False, True)
        '--> # -->

        'Actualiza el número de versión
        MiVersion = MiV
        MiSql = "UPDATE VERSION SET VER = '" & MiV & "'"
        Sql(MiSql, "", False, True)
        Abriendo.Text = "Nueva versión " & MiV & " actualizada"
        Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Adds one CHAR(15) column to ART.
    ''' </summary>
    Public Sub Version_40_41()
        'Subir una versión a la ver.0.40.nnn
        Dim MiV As String
        Dim MiInt As Integer
        Dim MiSql As String
        MiInt = Val(Mid(MiVersion, 3, 3)) + 1
        MiV = Mid(MiVersion, 1, 2) & Format(MiInt, "000")
        'Ponemos una "X" al principio de la versión para saber
        'que se está actualizando, y si se queda así es que ha habido fallo
        MiSql = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Sql(MiSql, "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & MiV & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiV & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then
            'Se quitan los errores del Sql para evitar problemas en actualizaciones automáticas
            On Error Resume Next
        End If
        'Actualizaciones x cambios en tablas, columnas etc. Solo se hace la 1ª vez 
        '--> # -->
        MiSql = "ALTER TABLE ART ADD CESART CHAR(15)"
        MiSql = Arregla_Sql(MiSql)
        Sql(MiSql, "", False, True)
        '--> # -->

        'Actualiza el número de versión
        MiVersion = MiV
        MiSql = "UPDATE VERSION SET VER = '" & MiV & "'"
        Sql(MiSql, "", False, True)
        Abriendo.Text = "Nueva versión " & MiV & " actualizada"
        Application.DoEvents()
    End Sub
    'Subir una versión a la ver.0.39.nnn
    Public Sub Version_39_40()
        ' This step changes no schema. It only writes the marker, shows progress and records the
        ' next number.
        Dim MiV As String
        Dim MiInt As Integer
        Dim MiSql As String
        MiInt = Val(Mid(MiVersion, 3, 3)) + 1
        MiV = Mid(MiVersion, 1, 2) & Format(MiInt, "000")
        'Ponemos una "X" al principio de la versión para saber
        'que se está actualizando, y si se queda así es que ha habido fallo
        MiSql = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Sql(MiSql, "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & MiV & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiV & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then
            'Se quitan los errores del Sql para evitar problemas en actualizaciones automáticas
            On Error Resume Next
        End If
        'Actualizaciones x cambios en tablas, columnas etc. Solo se hace la 1ª vez 
        '--> # -->

        '--> # -->

        'Actualiza el número de versión
        MiVersion = MiV
        MiSql = "UPDATE VERSION SET VER = '" & MiV & "'"
        Sql(MiSql, "", False, True)
        Abriendo.Text = "Nueva versión " & MiV & " actualizada"
        Application.DoEvents()
    End Sub
    'Subir una versión a la ver.0.38.002
    Public Sub Version_38_39()
        ' Adds a column to CFGLIS and two 'S' parameters to PAR for ENLACE.
        Dim MiV As String
        Dim MiInt As Integer
        Dim MiSql As String
        MiInt = Val(Mid(MiVersion, 3, 3)) + 1
        MiV = Mid(MiVersion, 1, 2) & Format(MiInt, "000")
        'Ponemos una "X" al principio de la versión para saber
        'que se está actualizando, y si se queda así es que ha habido fallo
        MiSql = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Sql(MiSql, "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & MiV & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiV & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then
            'Se quitan los errores del Sql para evitar problemas en actualizaciones automáticas
            On Error Resume Next
        End If
        'Actualizaciones x cambios en tablas, columnas etc. Solo se hace la 1ª vez
        'Mostrar registros anulados en la gestión x listas
        'Columna en CFGLIS para lista de clientes
        MiSql = "ALTER TABLE CFGLIS ADD VISCFGLIS CHAR(1)"
        MiSql = Arregla_Sql(MiSql)
        Sql(MiSql, "", False, True)
        'Flag para ENLACE, par para incluir textos legales de origen del documento destino
        MiSql = "INSERT INTO PAR (CODPAR,VALPAR,NOMPAR) " &
               "VALUES ('ENL-SRETXT','S','(ENLACE) Añade SRE en la línea informativa del documento origen')"
        Sql(MiSql, "", False, True)
        MiSql = "INSERT INTO PAR (CODPAR,VALPAR,NOMPAR) " &
               "VALUES ('ENL-NRETXT','S','(ENLACE) Añade NRE en la línea informativa del documento origen')"
        Sql(MiSql, "", False, True)
        'Actualiza el número de versión
        MiVersion = MiV
        MiSql = "UPDATE VERSION SET VER = '" & MiV & "'"
        Sql(MiSql, "", False, True)
        Abriendo.Text = "Nueva versión " & MiV & " actualizada"
        Application.DoEvents()
    End Sub
    'Subir una versión a la ver.0.37.002
    Public Sub Version_37_38()
        ' Drops SEM, and for LAVAN only, adds three DOUBLE columns to CLN.
        Dim MiV As String
        Dim MiInt As Integer
        Dim MiSql As String
        MiInt = Val(Mid(MiVersion, 3, 3)) + 1
        MiV = Mid(MiVersion, 1, 2) & Format(MiInt, "000")
        'Ponemos una "X" al principio de la versión para saber
        'que se está actualizando, y si se queda así es que ha habido fallo
        MiSql = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Sql(MiSql, "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & MiV & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiV & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then
            'Se quitan los errores del Sql para evitar problemas en actualizaciones automáticas
            On Error Resume Next
        End If
        'Actualizaciones x cambios en tablas, columnas etc. Solo se hace la 1ª vez
        'Eliminamos la tabla de sinónimos de abreviaturas
        On Error Resume Next
        ' This has its own On Error Resume Next, so a missing SEM table never stops the upgrade,
        ' whatever Iniciando7 is.
        MiSql = "DROP TABLE SEM"
        Sql(MiSql, "", False, True)
        ' These client columns are only added when Empresa("LAVAN") is true. In other catalogs CLN
        ' is left unchanged, yet the version is still raised, so rerunning this step later will
        ' not add them.
        If Empresa("LAVAN") Then
            'Columnas para tener el aviso de stock mini en el cliente
            MiSql = "ALTER TABLE CLN ADD STMCLN DOUBLE"
            Sql(MiSql, "", False, True)
            MiSql = "ALTER TABLE CLN ADD STACLN DOUBLE"
            Sql(MiSql, "", False, True)
            MiSql = "ALTER TABLE CLN ADD SMICLN DOUBLE"
            Sql(MiSql, "", False, True)
        End If
        ' This ends error suppression for the rest of the procedure, even when Iniciando7 had
        ' turned it on. A failure writing the final version is therefore raised here, unlike in
        ' the other steps.
        On Error GoTo 0
        'Actualiza el número de versión
        MiVersion = MiV
        MiSql = "UPDATE VERSION SET VER = '" & MiV & "'"
        Sql(MiSql, "", False, True)
        Abriendo.Text = "Nueva versión " & MiV & " actualizada"
        Application.DoEvents()
    End Sub
End Class
