' Moves the application's database schema and data forward one version per method, running
' statements through Sql on the shared connection. Every step follows the same sequence: it
' derives the next version string from the shared MiVersion, stamps the VERSION table with an
' X-prefixed copy of the current version, and shows progress on Abriendo. It then runs its own
' statements and finally stores the new version in both MiVersion and the table. Each step
' computes its target from MiVersion rather than from its own name, and later steps use columns
' added by earlier ones, such as PROALM and BLQDORTC, so the steps have to run in ascending order.
' The SqlServer flag chooses between statement variants where the two engines need different DDL.
Partial Public Class FR_INICIO
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Adds MOTCDCTC to CDCTC and a SUIPRA/SUFPRA pair to PRA, with the same engine split that
    ''' Version_433_434 uses for CLA.
    ''' </summary>
    Sub Version_439_440()

        Dim MiNewVersion As String
        Dim VerNum As Integer

        ' Characters 3 to 5 are read as the step number and the first two are kept as a prefix.
        ' For a MiVersion of "01439", VerNum is 440 and MiNewVersion is "01440"; Format$ with
        ' "000" keeps the number three digits wide.
        VerNum = Val(Mid$(MiVersion, 3, 3)) + 1
        MiNewVersion = Mid$(MiVersion, 1, 2) & Format$(VerNum, "000")

        ' The stamp is written before any change and replaced only after all statements have run,
        ' so a step that stops part-way leaves 'X' plus the old version in the table rather than a
        ' plain version string. It runs before the error handler is set, so its own failure is not
        ' skipped.
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & MiNewVersion & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiNewVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        ' DoEvents lets the form repaint the label and the wait cursor before the statements block
        ' the UI thread.
        Application.DoEvents()

        ' Errors in the remaining statements are skipped only while Iniciando7 is set, so the step
        ' still reaches the version update. Otherwise a raised error leaves the method with the
        ' X-prefixed version still stored.
        If Iniciando7 Then On Error Resume Next

        Sql(Arregla_Sql("ALTER TABLE CDCTC ADD MOTCDCTC CHAR(15)"), "", False, True)
        ' On SQL Server the columns are NOT NULL with defaults, so existing rows receive '' and
        ' 'ZZZZZZZZZZ'. On the other engine they are nullable with no default, so existing rows
        ' hold NULL.
        If SqlServer Then
            Sql(Arregla_Sql("ALTER TABLE PRA ADD SUIPRA CHAR(10) NOT NULL DEFAULT ''"), "", False, True)
            Sql(Arregla_Sql("ALTER TABLE PRA ADD SUFPRA CHAR(10) NOT NULL DEFAULT 'ZZZZZZZZZZ'"), "", False, True)
        Else
            Sql(Arregla_Sql("ALTER TABLE PRA ADD SUIPRA CHAR(10)"), "", False, True)
            Sql(Arregla_Sql("ALTER TABLE PRA ADD SUFPRA CHAR(10)"), "", False, True)
        End If

        ' MiVersion is updated here so that the next step derives its target from this step's
        ' result.
        MiVersion = MiNewVersion
        Call Sql("UPDATE VERSION SET VER = '" & MiNewVersion & "'", "", False, True)

        Abriendo.Text = "Nueva versión " & MiNewVersion & " actualizada"
        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Adds two single-character columns, PRECPRO and DRECPRO, to PRO.
    ''' </summary>
    Sub Version_438_439()

        Dim MiNewVersion As String
        Dim VerNum As Integer

        VerNum = Val(Mid$(MiVersion, 3, 3)) + 1
        MiNewVersion = Mid$(MiVersion, 1, 2) & Format$(VerNum, "000")

        Call Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)

        Call Depura("Actualizando versión " & MiVersion & " a " & MiNewVersion & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiNewVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then On Error Resume Next

        ' Both columns are nullable with no default, so existing PRO rows hold NULL in them until
        ' written.
        Call Sql(Arregla_Sql("ALTER TABLE PRO ADD PRECPRO CHAR(1)"), "", False, True)
        Call Sql(Arregla_Sql("ALTER TABLE PRO ADD DRECPRO CHAR(1)"), "", False, True)

        MiVersion = MiNewVersion
        Call Sql("UPDATE VERSION SET VER = '" & MiNewVersion & "'", "", False, True)

        Abriendo.Text = "Nueva versión " & MiNewVersion & " actualizada"
        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Normalises BLQDORTC, adds a description column to DHO and prunes ALM rows flagged through
    ''' PROALM together with their idle ARA rows.
    ''' </summary>
    Sub Version_437_438()

        Dim MiNewVersion As String
        Dim VerNum As Integer

        VerNum = Val(Mid$(MiVersion, 3, 3)) + 1
        MiNewVersion = Mid$(MiVersion, 1, 2) & Format$(VerNum, "000")

        Call Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)

        Call Depura("Actualizando versión " & MiVersion & " a " & MiNewVersion & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiNewVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then On Error Resume Next

        ' Rows where BLQDORTC is NULL fail every <> test, so IS NULL selects them as well.
        Call Sql("UPDATE DORTC SET BLQDORTC = 'N' WHERE BLQDORTC IS NULL OR (BLQDORTC <> 'N' AND BLQDORTC <> 'S' AND BLQDORTC <> 'X')", "", False, True)
        ' This DDL goes through Arregla_Sql, while the updates and deletes around it are sent as
        ' written.
        Call Sql(Arregla_Sql("ALTER TABLE DHO ADD DESARTDHO VARCHAR(65)"), "", False, True)
        ' Removes ARA rows with zero ENTARA and zero SALARA, but only for warehouses whose PROALM
        ' is not 0. The PROALM column comes from Version_436_437.
        Call Sql("DELETE FROM ARA WHERE ENTARA = 0 AND SALARA = 0 AND ALMARA IN (SELECT CODALM FROM ALM WHERE PROALM <> 0)", "", False, True)
        ' The subquery counts only ARA rows with movement, so a flagged ALM row whose ARA rows
        ' were all idle is removed as well. Rows whose PROALM is NULL, as left by the non-SQL
        ' Server path of Version_436_437, fail <> 0 in both deletes and are kept.
        Call Sql("DELETE FROM ALM WHERE PROALM <> 0 AND CODALM NOT IN (SELECT DISTINCT ALMARA FROM ARA WHERE ENTARA <> 0 OR SALARA <> 0)", "", False, True)

        MiVersion = MiNewVersion
        Call Sql("UPDATE VERSION SET VER = '" & MiNewVersion & "'", "", False, True)

        Abriendo.Text = "Nueva versión " & MiNewVersion & " actualizada"
        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Adds the PROALM column, widens NOMALM in ALM and adds DEPPRO to PRO.
    ''' </summary>
    Sub Version_436_437()

        Dim MiNewVersion As String
        Dim VerNum As Integer

        VerNum = Val(Mid$(MiVersion, 3, 3)) + 1
        MiNewVersion = Mid$(MiVersion, 1, 2) & Format$(VerNum, "000")

        Call Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)

        Call Depura("Actualizando versión " & MiVersion & " a " & MiNewVersion & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiNewVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then On Error Resume Next

        ' On SQL Server, NOT NULL DEFAULT 0 makes existing warehouses read 0. On the other engine
        ' they hold NULL, which Version_437_438 treats as not flagged.
        If SqlServer Then
            Sql(Arregla_Sql("ALTER TABLE ALM ADD PROALM INT NOT NULL DEFAULT 0"), "", False, True)
        Else
            Sql(Arregla_Sql("ALTER TABLE ALM ADD PROALM INT"), "", False, True)
        End If
        ' The same ALTER COLUMN text goes to both engines through Arregla_Sql. If it fails, the
        ' step continues past it only while Iniciando7 is set.
        Sql(Arregla_Sql("ALTER TABLE ALM ALTER COLUMN NOMALM VARCHAR(50)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE PRO ADD DEPPRO CHAR(1)"), "", False, True)

        MiVersion = MiNewVersion
        Call Sql("UPDATE VERSION SET VER = '" & MiNewVersion & "'", "", False, True)

        Abriendo.Text = "Nueva versión " & MiNewVersion & " actualizada"
        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Adds four address columns to CLP and four to PRP, each column with its own statement.
    ''' </summary>
    Sub Version_435_436()

        Dim MiNewVersion As String
        Dim VerNum As Integer

        VerNum = Val(Mid$(MiVersion, 3, 3)) + 1
        MiNewVersion = Mid$(MiVersion, 1, 2) & Format$(VerNum, "000")

        Call Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)

        Call Depura("Actualizando versión " & MiVersion & " a " & MiNewVersion & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiNewVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then On Error Resume Next

        ' Because each column has its own ALTER, a skipped failure on one column does not prevent
        ' the others from being added.
        Sql(Arregla_Sql("ALTER TABLE CLP ADD DIRCLP VARCHAR(50)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE CLP ADD POBCLP VARCHAR(35)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE CLP ADD CPOCLP VARCHAR(8)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE CLP ADD PROCLP VARCHAR(12)"), "", False, True)

        Sql(Arregla_Sql("ALTER TABLE PRP ADD DIRPRP VARCHAR(50)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE PRP ADD POBPRP VARCHAR(35)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE PRP ADD CPOPRP VARCHAR(8)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE PRP ADD PRVPRP VARCHAR(12)"), "", False, True)

        MiVersion = MiNewVersion
        Call Sql("UPDATE VERSION SET VER = '" & MiNewVersion & "'", "", False, True)

        Abriendo.Text = "Nueva versión " & MiNewVersion & " actualizada"
        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Appends extra tokens to two comma-separated parameter values in PAR without changing the
    ''' schema.
    ''' </summary>
    Sub Version_434_435()

        Dim MiNewVersion As String
        Dim VerNum As Integer

        VerNum = Val(Mid$(MiVersion, 3, 3)) + 1
        MiNewVersion = Mid$(MiVersion, 1, 2) & Format$(VerNum, "000")

        Call Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)

        Call Depura("Actualizando versión " & MiVersion & " a " & MiNewVersion & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiNewVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then On Error Resume Next

        ' RTRIM strips trailing padding so the token follows the last value directly, for example
        ' 'A,B  ' becomes 'A,B,VPAGCOB'. The NOT LIKE guard stops a rerun from appending it twice,
        ' and a NULL VALPAR fails the guard and stays NULL.
        Sql("UPDATE PAR SET VALPAR = RTRIM(VALPAR)+',VPAGCOB' WHERE CODPAR = 'ERDATOSCOB' AND VALPAR NOT LIKE '%VPAGCOB%'", "", False, True)
        ' Only VIMPPAG is checked, so all three tokens are appended together or not at all.
        Sql("UPDATE PAR SET VALPAR = RTRIM(VALPAR)+',VIMPPAG,VGASPAG,VPAGPAG' WHERE CODPAR = 'ERDATOSPAG' AND VALPAR NOT LIKE '%VIMPPAG%'", "", False, True)

        MiVersion = MiNewVersion
        Call Sql("UPDATE VERSION SET VER = '" & MiNewVersion & "'", "", False, True)

        Abriendo.Text = "Nueva versión " & MiNewVersion & " actualizada"
        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Adds a SUICLA/SUFCLA pair to CLA, following the same NOT NULL and default split as the PRA
    ''' columns in Version_439_440.
    ''' </summary>
    Sub Version_433_434()

        Dim MiNewVersion As String
        Dim VerNum As Integer

        VerNum = Val(Mid$(MiVersion, 3, 3)) + 1
        MiNewVersion = Mid$(MiVersion, 1, 2) & Format$(VerNum, "000")

        Call Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)

        Call Depura("Actualizando versión " & MiVersion & " a " & MiNewVersion & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiNewVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then On Error Resume Next

        If SqlServer Then
            Sql(Arregla_Sql("ALTER TABLE CLA ADD SUICLA CHAR(10) NOT NULL DEFAULT ''"), "", False, True)
            Sql(Arregla_Sql("ALTER TABLE CLA ADD SUFCLA CHAR(10) NOT NULL DEFAULT 'ZZZZZZZZZZ'"), "", False, True)
        Else
            Sql(Arregla_Sql("ALTER TABLE CLA ADD SUICLA CHAR(10)"), "", False, True)
            Sql(Arregla_Sql("ALTER TABLE CLA ADD SUFCLA CHAR(10)"), "", False, True)
        End If

        MiVersion = MiNewVersion
        Call Sql("UPDATE VERSION SET VER = '" & MiNewVersion & "'", "", False, True)

        Abriendo.Text = "Nueva versión " & MiNewVersion & " actualizada"
        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Adds the BLQDORTC column to DORTC.
    ''' </summary>
    Sub Version_432_433()

        Dim MiNewVersion As String
        Dim VerNum As Integer

        VerNum = Val(Mid$(MiVersion, 3, 3)) + 1
        MiNewVersion = Mid$(MiVersion, 1, 2) & Format$(VerNum, "000")

        Call Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)

        Call Depura("Actualizando versión " & MiVersion & " a " & MiNewVersion & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiNewVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then On Error Resume Next

        If SqlServer Then
            ' The column is nullable, so on SQL Server DEFAULT 'N' applies only to later inserts
            ' and existing rows get NULL. Version_437_438 later sets those NULLs, and any value
            ' other than N, S or X, to 'N'.
            Call Sql(Arregla_Sql("ALTER TABLE DORTC ADD BLQDORTC CHAR(1) DEFAULT 'N'"), "", False, True)
        Else
            Call Sql(Arregla_Sql("ALTER TABLE DORTC ADD BLQDORTC CHAR(1)"), "", False, True)
        End If

        MiVersion = MiNewVersion
        Call Sql("UPDATE VERSION SET VER = '" & MiNewVersion & "'", "", False, True)

        Abriendo.Text = "Nueva versión " & MiNewVersion & " actualizada"
        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Adds the OPECAP integer column to CAP.
    ''' </summary>
    Sub Version_431_432()

        Dim MiNewVersion As String
        Dim VerNum As Integer

        VerNum = Val(Mid$(MiVersion, 3, 3)) + 1
        MiNewVersion = Mid$(MiVersion, 1, 2) & Format$(VerNum, "000")

        Call Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)

        Call Depura("Actualizando versión " & MiVersion & " a " & MiNewVersion & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiNewVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then On Error Resume Next

        ' The column is a nullable INT with no default on both engines, so existing CAP rows hold
        ' NULL.
        Call Sql(Arregla_Sql("ALTER TABLE CAP ADD OPECAP INT"), "", False, True)

        MiVersion = MiNewVersion
        Call Sql("UPDATE VERSION SET VER = '" & MiNewVersion & "'", "", False, True)

        Abriendo.Text = "Nueva versión " & MiNewVersion & " actualizada"
        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Drops the FK_ART_TRO constraint from ART on SQL Server and changes nothing on the other
    ''' engine apart from the version stamp.
    ''' </summary>
    Sub Version_430_431()

        Dim MiNewVersion As String
        Dim VerNum As Integer

        VerNum = Val(Mid$(MiVersion, 3, 3)) + 1
        MiNewVersion = Mid$(MiVersion, 1, 2) & Format$(VerNum, "000")

        Call Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)

        Call Depura("Actualizando versión " & MiVersion & " a " & MiNewVersion & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiNewVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then On Error Resume Next

        If SqlServer Then
            ' OBJECT_ID with type 'F' looks up a foreign key of that name, so the DROP runs only
            ' when the constraint exists and a rerun does not raise an error. The text is sent
            ' without Arregla_Sql.
            Sql("IF OBJECT_ID('FK_ART_TRO','F') IS NOT NULL ALTER TABLE ART DROP CONSTRAINT FK_ART_TRO ", "", False, True)
        End If

        MiVersion = MiNewVersion
        Call Sql("UPDATE VERSION SET VER = '" & MiNewVersion & "'", "", False, True)

        Abriendo.Text = "Nueva versión " & MiNewVersion & " actualizada"
        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Adds OBSCLA to CLA and OBSPRA to PRA.
    ''' </summary>
    Sub Version_429_430()

        Dim MiNewVersion As String
        Dim VerNum As Integer

        VerNum = Val(Mid$(MiVersion, 3, 3)) + 1
        MiNewVersion = Mid$(MiVersion, 1, 2) & Format$(VerNum, "000")

        Call Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)

        Call Depura("Actualizando versión " & MiVersion & " a " & MiNewVersion & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiNewVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then On Error Resume Next

        ' Both columns are VARCHAR(50), nullable with no default, so existing CLA and PRA rows
        ' hold NULL in them.
        Call Sql(Arregla_Sql("ALTER TABLE CLA ADD OBSCLA VARCHAR(50)"), "", False, True)
        Call Sql(Arregla_Sql("ALTER TABLE PRA ADD OBSPRA VARCHAR(50)"), "", False, True)

        MiVersion = MiNewVersion
        Call Sql("UPDATE VERSION SET VER = '" & MiNewVersion & "'", "", False, True)

        Abriendo.Text = "Nueva versión " & MiNewVersion & " actualizada"
        Application.DoEvents()

    End Sub

End Class
