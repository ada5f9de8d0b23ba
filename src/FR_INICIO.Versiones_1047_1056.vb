' Each method moves the database schema up one step of the version stored in table VERSION, and
' all of them follow the same sequence. Each computes the next version from MiVersion, writes the
' current version back with a leading X, reports progress through Depura and the Abriendo label,
' applies its schema changes, then stores the new version and updates MiVersion. Because every
' method derives its target from MiVersion as the previous one left it, they must run in ascending
' order. SqlServer chooses SQL Server-specific DDL, and when Iniciando7 is true, On Error Resume
' Next makes a failing statement (for example adding a column that already exists) fall through to
' the next one instead of stopping the upgrade.
Partial Public Class FR_INICIO
    Inherits System.Windows.Forms.Form

    Public Sub Version_1055_1056()

        Dim NewVersion As String
        Dim Nu As Integer

        ' Characters 3 to 6 of MiVersion hold the numeric part. If they read 1055, Nu becomes
        ' 1056; if they are not numeric, Val gives 0 and Nu becomes 1.
        Nu = Val(Mid(MiVersion, 3, 4)) + 1

        ' The first two characters are kept and the number is padded to four digits, so 50 becomes
        ' "0050". A value above 9999 would produce five digits and shift the layout that Mid reads
        ' on the next step.
        NewVersion = Mid(MiVersion, 1, 2) & Format(Nu, "0000")

        ' The leading X marks the upgrade as in progress. If the process stops before the final
        ' UPDATE, VERSION holds neither the old nor the new version but the X-prefixed old one.
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")

        Depura("Actualizando versión " & MiVersion & " a " & NewVersion & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NewVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        ' Lets the label repaint and the wait cursor show before the DDL below blocks the UI
        ' thread.
        Application.DoEvents()

        'INICIO DE ACTUALIZACIÓN

        If Iniciando7 Then On Error Resume Next

        ' Only SQL Server gets this change; on other engines the method only advances the version
        ' number.
        If SqlServer Then

            ' Looks up any default constraint on table CAS whose name contains HOYCAS, so the
            ' existing default can be replaced whatever name it was created with.
            Dim Gen_A As DataSet = Sel("SELECT OBJECT_NAME(OBJECT_ID) AS NameofConstraint FROM sys.objects WHERE OBJECT_NAME(parent_object_id) = 'CAS' AND type_desc = 'DEFAULT_CONSTRAINT' AND OBJECT_NAME(OBJECT_ID) LIKE '%HOYCAS%'")
            ' Guards against Sel returning no table, which can happen when errors are being
            ' skipped.
            If Gen_A.Tables.Count > 0 Then
                If Gen_A.Tables(0).Rows.Count > 0 Then
                    ' Only the first matching constraint is dropped. Its name is concatenated
                    ' straight into the DDL.
                    Sql("ALTER TABLE CAS DROP " & Gen_A.Tables(0).Rows(0).Item(0))
                End If
                Gen_A = Sel("SELECT OBJECT_NAME(OBJECT_ID) AS NameofConstraint FROM sys.objects WHERE OBJECT_NAME(parent_object_id) = 'CAS' AND type_desc = 'DEFAULT_CONSTRAINT' AND OBJECT_NAME(OBJECT_ID) LIKE '%HOYCAS%'")
                ' Sets the default to today's date without a time part, using CONVERT to the date
                ' type.
                Sql("ALTER TABLE CAS ADD CONSTRAINT DEFAULT_HOYCAS DEFAULT CONVERT(date, GETDATE()) FOR HOYCAS")

                ' Queries again to see whether the ADD above actually created the constraint.
                Gen_A = Sel("SELECT OBJECT_NAME(OBJECT_ID) AS NameofConstraint FROM sys.objects WHERE OBJECT_NAME(parent_object_id) = 'CAS' AND type_desc = 'DEFAULT_CONSTRAINT' AND OBJECT_NAME(OBJECT_ID) LIKE '%HOYCAS%'")
                ' If no HOYCAS default exists at this point, the date-only ADD failed. The
                ' fallback uses plain GETDATE(), which includes the time.
                If Gen_A.Tables(0).Rows.Count = 0 Then
                    Sql("ALTER TABLE CAS ADD CONSTRAINT DEFAULT_HOYCAS DEFAULT GETDATE() FOR HOYCAS")
                End If

            End If
        End If

        'FIN DE ACTUALIZACIÓN
        MiVersion = NewVersion
        ' The new version is written only after the changes, so it replaces the X marker set at
        ' the start.
        Sql("UPDATE VERSION SET VER = '" & NewVersion & "'")

        Abriendo.Text = "Nueva versión " & NewVersion & " actualizada"
        Application.DoEvents()

    End Sub
    ''' <summary>
    ''' Adds two scalar SQL functions on SQL Server. Each returns the observation text of a history
    ''' line keyed by document, type and number.
    ''' </summary>
    Public Sub Version_1054_1055()

        Dim NewVersion As String
        Dim Nu As Integer

        Nu = Val(Mid(MiVersion, 3, 4)) + 1

        NewVersion = Mid(MiVersion, 1, 2) & Format(Nu, "0000")

        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")

        Depura("Actualizando versión " & MiVersion & " a " & NewVersion & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NewVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        'INICIO DE ACTUALIZACIÓN

        If Iniciando7 Then On Error Resume Next

        If SqlServer Then

            Dim Proc As String

            Proc = "FN_LAST_SII_HPRO"
            ' Dropping the function first (TYPE 'FN' is a scalar function) lets CREATE FUNCTION
            ' succeed when this step is run again.
            Sql("IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = '" & Proc & "' AND TYPE = 'FN') DROP FUNCTION " & Proc)
            ' The function takes the LINHPRO of a matching HPRO row whose CLVHPRO starts with S.
            ' If several rows match, the assignment keeps whichever row SQL Server returns last,
            ' because there is no ORDER BY. It then returns OBSHPRO for that line. If nothing
            ' matches, @LINHPRO stays 0 and the result is ''.
            Sql("CREATE FUNCTION " & Proc & " (@DOC CHAR(3), @TIP CHAR(1), @NUM INT) RETURNS VARCHAR(200) AS " & _
                " BEGIN " & _
                "    DECLARE @RESULT VARCHAR(200), @LINHPRO INTEGER " & _
                "    SET @RESULT = '' " & _
                "    SET @LINHPRO = 0 " & _
                "    SELECT @LINHPRO = ISNULL(LINHPRO,0) FROM HPRO WHERE DOCHPRO = @DOC AND TIPHPRO = @TIP AND NUMHPRO = @NUM AND CLVHPRO LIKE 'S%'" & _
                "    IF @LINHPRO <> 0 " & _
                "       SELECT @RESULT = OBSHPRO FROM HPRO WHERE DOCHPRO = @DOC AND TIPHPRO = @TIP AND NUMHPRO = @NUM AND LINHPRO = @LINHPRO " & _
                "   RETURN @RESULT " & _
                "END ")

            ' Same logic as the HPRO function, applied to table HCLI and its columns.
            Proc = "FN_LAST_SII_HCLI"
            Sql("IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = '" & Proc & "' AND TYPE = 'FN') DROP FUNCTION " & Proc)
            Sql("CREATE FUNCTION " & Proc & " (@DOC CHAR(3), @TIP CHAR(1), @NUM INT) RETURNS VARCHAR(200) AS " & _
                " BEGIN " & _
                "    DECLARE @RESULT VARCHAR(200), @LINHCLI INTEGER " & _
                "    SET @RESULT = '' " & _
                "    SET @LINHCLI = 0 " & _
                "    SELECT @LINHCLI = ISNULL(LINHCLI,0) FROM HCLI WHERE DOCHCLI = @DOC AND TIPHCLI = @TIP AND NUMHCLI = @NUM AND CLVHCLI LIKE 'S%'" & _
                "    IF @LINHCLI <> 0 " & _
                "       SELECT @RESULT = OBSHCLI FROM HCLI WHERE DOCHCLI = @DOC AND TIPHCLI = @TIP AND NUMHCLI = @NUM AND LINHCLI = @LINHCLI " & _
                "   RETURN @RESULT " & _
                "END ")


        End If

        'FIN DE ACTUALIZACIÓN
        MiVersion = NewVersion
        Sql("UPDATE VERSION SET VER = '" & NewVersion & "'")

        Abriendo.Text = "Nueva versión " & NewVersion & " actualizada"
        Application.DoEvents()


    End Sub
    Public Sub Version_1053_1054()

        Dim NewVersion As String
        Dim Nu As Integer

        Nu = Val(Mid(MiVersion, 3, 4)) + 1

        NewVersion = Mid(MiVersion, 1, 2) & Format(Nu, "0000")

        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")

        Depura("Actualizando versión " & MiVersion & " a " & NewVersion & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NewVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        'INICIO DE ACTUALIZACIÓN

        If Iniciando7 Then On Error Resume Next


        ' This step has no SqlServer branch; the same statement, passed through Arregla_Sql, runs
        ' on every engine.
        Sql(Arregla_Sql("ALTER TABLE SII ADD IDTYPESII CHAR(2)"))

        ' Called after the ALTER, so it runs against SII once the new column exists.
        Version8.Views()

        'FIN DE ACTUALIZACIÓN
        MiVersion = NewVersion
        Sql("UPDATE VERSION SET VER = '" & NewVersion & "'")

        Abriendo.Text = "Nueva versión " & NewVersion & " actualizada"
        Application.DoEvents()


    End Sub
    Public Sub Version_1052_1053()

        Dim NewVersion As String
        Dim Nu As Integer

        Nu = Val(Mid(MiVersion, 3, 4)) + 1

        NewVersion = Mid(MiVersion, 1, 2) & Format(Nu, "0000")

        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")

        Depura("Actualizando versión " & MiVersion & " a " & NewVersion & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NewVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        'INICIO DE ACTUALIZACIÓN

        If Iniciando7 Then On Error Resume Next

        If SqlServer Then

            ' On SQL Server the columns are NOT NULL with defaults, so existing rows receive ''
            ' and twelve Z characters respectively.
            Sql(Arregla_Sql("ALTER TABLE POR ADD DTIPCLIPOR CHAR(12) NOT NULL DEFAULT ''"))
            Sql(Arregla_Sql("ALTER TABLE POR ADD HTIPCLIPOR CHAR(12) NOT NULL DEFAULT 'ZZZZZZZZZZZZ'"))

        Else

            ' Other engines get nullable columns with no default, so existing rows hold NULL in
            ' both.
            Sql(Arregla_Sql("ALTER TABLE POR ADD DTIPCLIPOR CHAR(12)"))
            Sql(Arregla_Sql("ALTER TABLE POR ADD HTIPCLIPOR CHAR(12)"))

        End If

        'FIN DE ACTUALIZACIÓN
        MiVersion = NewVersion
        Sql("UPDATE VERSION SET VER = '" & NewVersion & "'")

        Abriendo.Text = "Nueva versión " & NewVersion & " actualizada"
        Application.DoEvents()


    End Sub
    Public Sub Version_1051_1052()

        Dim NewVersion As String
        Dim Nu As Integer

        Nu = Val(Mid(MiVersion, 3, 4)) + 1

        NewVersion = Mid(MiVersion, 1, 2) & Format(Nu, "0000")

        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")

        Depura("Actualizando versión " & MiVersion & " a " & NewVersion & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NewVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        'INICIO DE ACTUALIZACIÓN

        If Iniciando7 Then On Error Resume Next

        Sql(Arregla_Sql("ALTER TABLE SII ADD CREOTSII CHAR(2)"))
        Sql(Arregla_Sql("ALTER TABLE SII ADD TIPFACSII CHAR(2)"))

        'FIN DE ACTUALIZACIÓN
        MiVersion = NewVersion
        Sql("UPDATE VERSION SET VER = '" & NewVersion & "'")

        Abriendo.Text = "Nueva versión " & NewVersion & " actualizada"
        Application.DoEvents()


    End Sub
    Public Sub Version_1050_1051()

        Dim NewVersion As String
        Dim Nu As Integer

        Nu = Val(Mid(MiVersion, 3, 4)) + 1

        NewVersion = Mid(MiVersion, 1, 2) & Format(Nu, "0000")

        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")

        Depura("Actualizando versión " & MiVersion & " a " & NewVersion & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NewVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        'INICIO DE ACTUALIZACIÓN

        If Iniciando7 Then On Error Resume Next

        If SqlServer Then

            ' DECIMAL without precision is DECIMAL(18,0) on SQL Server, so these columns store
            ' whole numbers. NOT NULL DEFAULT 0 fills existing rows with 0.
            Sql(Arregla_Sql("ALTER TABLE DES ADD DPESDES DECIMAL NOT NULL DEFAULT 0"))
            Sql(Arregla_Sql("ALTER TABLE DES ADD HPESDES DECIMAL NOT NULL DEFAULT 0"))

        Else

            ' Outside SQL Server the columns are added without a default and stay NULL on existing
            ' rows.
            Sql(Arregla_Sql("ALTER TABLE DES ADD DPESDES DECIMAL"))
            Sql(Arregla_Sql("ALTER TABLE DES ADD HPESDES DECIMAL"))

        End If


        'FIN DE ACTUALIZACIÓN
        MiVersion = NewVersion
        Sql("UPDATE VERSION SET VER = '" & NewVersion & "'")

        Abriendo.Text = "Nueva versión " & NewVersion & " actualizada"
        Application.DoEvents()


    End Sub
    Public Sub Version_1049_1050()

        Dim NewVersion As String
        Dim Nu As Integer

        Nu = Val(Mid(MiVersion, 3, 4)) + 1

        NewVersion = Mid(MiVersion, 1, 2) & Format(Nu, "0000")

        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")

        Depura("Actualizando versión " & MiVersion & " a " & NewVersion & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NewVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        'INICIO DE ACTUALIZACIÓN

        If Iniciando7 Then On Error Resume Next

        Dim Num As Short

        ' Adds twelve columns, PV01M01 through PV12M01. Format(Num, "00") pads single digits, so
        ' Num = 1 gives PV01M01.
        For Num = 1 To 12

            Sql(Arregla_Sql("ALTER TABLE M01 ADD PV" & Format(Num, "00") & "M01 DECIMAL"))

        Next

        ' A second set of twelve columns, PC01M01 through PC12M01, built the same way.
        For Num = 1 To 12

            Sql(Arregla_Sql("ALTER TABLE M01 ADD PC" & Format(Num, "00") & "M01 DECIMAL"))

        Next


        'FIN DE ACTUALIZACIÓN
        MiVersion = NewVersion
        Sql("UPDATE VERSION SET VER = '" & NewVersion & "'")

        Abriendo.Text = "Nueva versión " & NewVersion & " actualizada"
        Application.DoEvents()


    End Sub
    Public Sub Version_1048_1049()

        Dim NewVersion As String
        Dim Nu As Integer

        Nu = Val(Mid(MiVersion, 3, 4)) + 1

        NewVersion = Mid(MiVersion, 1, 2) & Format(Nu, "0000")

        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")

        Depura("Actualizando versión " & MiVersion & " a " & NewVersion & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NewVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        'INICIO DE ACTUALIZACIÓN

        If Iniciando7 Then On Error Resume Next

        ' Adds the same two-character column to three tables, each column name ending with its
        ' table's name.
        Sql(Arregla_Sql("ALTER TABLE CFP ADD CREOTCFP CHAR(2)"))
        Sql(Arregla_Sql("ALTER TABLE CAS ADD CREOTCAS CHAR(2)"))
        Sql(Arregla_Sql("ALTER TABLE PRO ADD CREOTPRO CHAR(2)"))

        'FIN DE ACTUALIZACIÓN
        MiVersion = NewVersion
        Sql("UPDATE VERSION SET VER = '" & NewVersion & "'")

        Abriendo.Text = "Nueva versión " & NewVersion & " actualizada"
        Application.DoEvents()


    End Sub
    Public Sub Version_1047_1048()

        Dim NewVersion As String
        Dim Nu As Integer

        Nu = Val(Mid(MiVersion, 3, 4)) + 1

        NewVersion = Mid(MiVersion, 1, 2) & Format(Nu, "0000")

        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")

        Depura("Actualizando versión " & MiVersion & " a " & NewVersion & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NewVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        'INICIO DE ACTUALIZACIÓN

        If Iniciando7 Then On Error Resume Next

        ' CPC receives all six FIRMA columns.
        Sql(Arregla_Sql("ALTER TABLE CPC ADD FIRMA1CPC MEMO"))
        Sql(Arregla_Sql("ALTER TABLE CPC ADD FIRMA2CPC MEMO"))
        Sql(Arregla_Sql("ALTER TABLE CPC ADD FIRMA3CPC MEMO"))
        Sql(Arregla_Sql("ALTER TABLE CPC ADD FIRMA4CPC MEMO"))
        Sql(Arregla_Sql("ALTER TABLE CPC ADD FIRMA5CPC MEMO"))
        Sql(Arregla_Sql("ALTER TABLE CPC ADD FIRMA6CPC MEMO"))

        ' WCPE only receives FIRMA4 to FIRMA6 in this step.
        Sql(Arregla_Sql("ALTER TABLE WCPE ADD FIRMA4WCPE MEMO"))
        Sql(Arregla_Sql("ALTER TABLE WCPE ADD FIRMA5WCPE MEMO"))
        Sql(Arregla_Sql("ALTER TABLE WCPE ADD FIRMA6WCPE MEMO"))

        ' CAC likewise only receives FIRMA4 to FIRMA6.
        Sql(Arregla_Sql("ALTER TABLE CAC ADD FIRMA4CAC MEMO"))
        Sql(Arregla_Sql("ALTER TABLE CAC ADD FIRMA5CAC MEMO"))
        Sql(Arregla_Sql("ALTER TABLE CAC ADD FIRMA6CAC MEMO"))

        'FIN DE ACTUALIZACIÓN
        MiVersion = NewVersion
        Sql("UPDATE VERSION SET VER = '" & NewVersion & "'")

        Abriendo.Text = "Nueva versión " & NewVersion & " actualizada"
        Application.DoEvents()


    End Sub

End Class
