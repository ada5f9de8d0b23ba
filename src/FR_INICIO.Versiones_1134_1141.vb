' Upgrades the database schema one version step at a time, with one public method per step that
' adds or drops columns and may rebuild views through Views(). Every method follows the same
' pattern: it derives the next version string from the shared MiVersion, writes an "X"-prefixed
' marker into VERSION.VER, shows progress on the Abriendo label, runs its schema changes, and then
' stores the new version in both MiVersion and VERSION.VER. No method checks that MiVersion
' matches the version in its own name, so the caller has to run them in ascending order for each
' step to apply once. When Iniciando7 is True, any error raised during a step's schema work is
' skipped and the step still records the new version.
Partial Public Class FR_INICIO
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Adds the integer columns ALM21MODE through ALM40MODE to MODE, each NOT NULL with default 0,
    ''' but only on SQL Server. It then calls Views() only if MODE has at least ten rows.
    ''' </summary>
    Public Sub Version_1140_1141()
        Dim Nueva As String
        Dim Actu As Integer
        ' Characters 3 to 6 of MiVersion hold the numeric part. For example, with MiVersion
        ' "ab1140", Mid gives "1140" and Actu becomes 1141. If those characters are not numeric,
        ' Val returns 0 and Actu becomes 1.
        Actu = Val(Mid(MiVersion, 3, 4)) + 1
        ' The first two characters are kept, and Format pads the number back to four digits. For
        ' example, Actu 1141 gives "ab1141", and Actu 99 would give "ab0099", so the string keeps
        ' a fixed width of six characters.
        Nueva = Mid(MiVersion, 1, 2) & Format(Actu, "0000")
        ' VER is written as "X" plus the old version before any schema change. If the step stops
        ' before the final UPDATE, the table still holds this marked value instead of either clean
        ' version.
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & Nueva & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Nueva & ". Espere..."
        ' The wait cursor and DoEvents let the label text above repaint before the long run of
        ' ALTER statements blocks the UI thread.
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        ' From here on, a failing statement, such as adding a column that already exists on a
        ' re-run, is skipped and the step continues. This happens only when Iniciando7 is True.
        ' Otherwise the error leaves the method before MiVersion changes.
        If Iniciando7 Then On Error Resume Next
        If SqlServer Then
            Dim Sql1 As String
            Dim Registros As DataSet
            ' Every column is added as NOT NULL with a DEFAULT, so existing MODE rows receive 0
            ' and the ALTER does not fail on rows that are already filled.
            Sql1 = "ALTER TABLE MODE ADD ALM21MODE INTEGER NOT NULL DEFAULT 0"
            Sql(Arregla_Sql(Sql1), "", False, True)
            Sql1 = "ALTER TABLE MODE ADD ALM22MODE INTEGER NOT NULL DEFAULT 0"
            Sql(Arregla_Sql(Sql1), "", False, True)
            Sql1 = "ALTER TABLE MODE ADD ALM23MODE INTEGER NOT NULL DEFAULT 0"
            Sql(Arregla_Sql(Sql1), "", False, True)
            Sql1 = "ALTER TABLE MODE ADD ALM24MODE INTEGER NOT NULL DEFAULT 0"
            Sql(Arregla_Sql(Sql1), "", False, True)
            Sql1 = "ALTER TABLE MODE ADD ALM25MODE INTEGER NOT NULL DEFAULT 0"
            Sql(Arregla_Sql(Sql1), "", False, True)
            Sql1 = "ALTER TABLE MODE ADD ALM26MODE INTEGER NOT NULL DEFAULT 0"
            Sql(Arregla_Sql(Sql1), "", False, True)
            Sql1 = "ALTER TABLE MODE ADD ALM27MODE INTEGER NOT NULL DEFAULT 0"
            Sql(Arregla_Sql(Sql1), "", False, True)
            Sql1 = "ALTER TABLE MODE ADD ALM28MODE INTEGER NOT NULL DEFAULT 0"
            Sql(Arregla_Sql(Sql1), "", False, True)
            Sql1 = "ALTER TABLE MODE ADD ALM29MODE INTEGER NOT NULL DEFAULT 0"
            Sql(Arregla_Sql(Sql1), "", False, True)
            Sql1 = "ALTER TABLE MODE ADD ALM30MODE INTEGER NOT NULL DEFAULT 0"
            Sql(Arregla_Sql(Sql1), "", False, True)
            Sql1 = "ALTER TABLE MODE ADD ALM31MODE INTEGER NOT NULL DEFAULT 0"
            Sql(Arregla_Sql(Sql1), "", False, True)
            Sql1 = "ALTER TABLE MODE ADD ALM32MODE INTEGER NOT NULL DEFAULT 0"
            Sql(Arregla_Sql(Sql1), "", False, True)
            Sql1 = "ALTER TABLE MODE ADD ALM33MODE INTEGER NOT NULL DEFAULT 0"
            Sql(Arregla_Sql(Sql1), "", False, True)
            Sql1 = "ALTER TABLE MODE ADD ALM34MODE INTEGER NOT NULL DEFAULT 0"
            Sql(Arregla_Sql(Sql1), "", False, True)
            Sql1 = "ALTER TABLE MODE ADD ALM35MODE INTEGER NOT NULL DEFAULT 0"
            Sql(Arregla_Sql(Sql1), "", False, True)
            Sql1 = "ALTER TABLE MODE ADD ALM36MODE INTEGER NOT NULL DEFAULT 0"
            Sql(Arregla_Sql(Sql1), "", False, True)
            Sql1 = "ALTER TABLE MODE ADD ALM37MODE INTEGER NOT NULL DEFAULT 0"
            Sql(Arregla_Sql(Sql1), "", False, True)
            Sql1 = "ALTER TABLE MODE ADD ALM38MODE INTEGER NOT NULL DEFAULT 0"
            Sql(Arregla_Sql(Sql1), "", False, True)
            Sql1 = "ALTER TABLE MODE ADD ALM39MODE INTEGER NOT NULL DEFAULT 0"
            Sql(Arregla_Sql(Sql1), "", False, True)
            Sql1 = "ALTER TABLE MODE ADD ALM40MODE INTEGER NOT NULL DEFAULT 0"
            Sql(Arregla_Sql(Sql1), "", False, True)
            ' TOP 10 caps the read, so the count below can be at most 10. The test is therefore
            ' true only when MODE has at least ten rows.
            Sql1 = "SELECT TOP 10 CODMODE FROM MODE"
            Registros = Sel(Sql1, "", "", False, False, "", "", False)
            If Registros.Tables(0).Rows.Count > 9 Then
                Views()
            End If

        End If
        ' MiVersion is advanced only after the schema work, so the next step method computes its
        ' own target from this new value.
        MiVersion = Nueva
        Sql("UPDATE VERSION SET VER = '" & MiVersion & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & MiVersion & " actualizada"
        Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Drops F_TPALDAP from DAP only if that column is present, so running the step again changes
    ''' nothing. It rebuilds views only on SQL Server and only when the drop happened.
    ''' </summary>
    Public Sub Version_1139_1140()
        Dim Nueva As String
        Dim Actu As Integer
        Actu = Val(Mid(MiVersion, 3, 4)) + 1
        Nueva = Mid(MiVersion, 1, 2) & Format(Actu, "0000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & Nueva & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Nueva & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next
        Dim Registros As DataSet
        Dim Sql1 As String
        ' WHERE 1=0 returns no rows but still fills the table's column list. The existence check
        ' below therefore reads the schema without loading any data.
        Sql1 = "SELECT * FROM DAP WHERE 1=0"
        Registros = Sel(Sql1, "", "", False, False, "", "", False)
        ' IndexOf returns -1 when the column name is missing, which skips both the DROP and the
        ' view rebuild.
        If Registros.Tables(0).Columns.IndexOf("F_TPALDAP") <> -1 Then
            ' This statement is passed to Sql directly instead of through Arregla_Sql, unlike the
            ' ALTER statements in the other steps.
            Sql("ALTER TABLE DAP DROP COLUMN F_TPALDAP", "", False, True)
            If SqlServer Then
                Views()
            End If
        End If
        MiVersion = Nueva
        Sql("UPDATE VERSION SET VER = '" & MiVersion & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & MiVersion & " actualizada"
        Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Adds F_CPALDAP, F_NPALDAP and F_ORIDAP to DAP. These columns are added only when DAP already
    ''' has the F_PESBDAP column, as detected through an empty schema query.
    ''' </summary>
    Public Sub Version_1138_1139()
        Dim Nueva As String
        Dim Actu As Integer
        Actu = Val(Mid(MiVersion, 3, 4)) + 1
        Nueva = Mid(MiVersion, 1, 2) & Format(Actu, "0000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & Nueva & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Nueva & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next
        Dim Registros As DataSet
        Dim Sql1 As String
        Sql1 = "SELECT * FROM DAP WHERE 1=0"
        Registros = Sel(Sql1, "", "", False, False, "", "", False)
        ' The guard tests F_PESBDAP, not the columns being added. If F_PESBDAP is absent, the step
        ' adds nothing but still advances the version.
        If Registros.Tables(0).Columns.IndexOf("F_PESBDAP") <> -1 Then
            Sql("ALTER TABLE DAP ADD F_CPALDAP CHAR(5)", "", False, True)
            Sql("ALTER TABLE DAP ADD F_NPALDAP DECIMAL", "", False, True)
            Sql("ALTER TABLE DAP ADD F_ORIDAP VARCHAR(50)", "", False, True)
            If SqlServer Then
                Views()
            End If
        End If
        MiVersion = Nueva
        Sql("UPDATE VERSION SET VER = '" & MiVersion & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & MiVersion & " actualizada"
        Application.DoEvents()
    End Sub
    ''' <summary>
    ''' On SQL Server, adds sixty VARCHAR(15) EAN columns to MODE. It then rebuilds views only when
    ''' MODE holds more than one row.
    ''' </summary>
    Public Sub Version_1137_1138()
        Dim Nueva As String
        Dim Sql1 As String
        Dim Actu As Integer
        Actu = Val(Mid(MiVersion, 3, 4)) + 1
        Nueva = Mid(MiVersion, 1, 2) & Format(Actu, "0000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & Nueva & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Nueva & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next
        Dim NumCam As Short
        If SqlServer Then
            ' The outer loop runs for NumCam 5, 6 and 7, and each pass adds twenty columns. For
            ' example, NumCam 6 produces names from EAN601MODE through EAN620MODE, for 3 × 20 = 60
            ' columns in total.
            For NumCam = 5 To 7
                ' Concatenating the Short NumCam gives a single digit with no padding, so the
                ' names are EAN501MODE and so on, not EAN0501MODE.
                Sql1 = "ALTER TABLE MODE ADD EAN" & NumCam & "01MODE VARCHAR(15)"
                Sql(Arregla_Sql(Sql1), "", False, True)
                Sql1 = "ALTER TABLE MODE ADD EAN" & NumCam & "02MODE VARCHAR(15)"
                Sql(Arregla_Sql(Sql1), "", False, True)
                Sql1 = "ALTER TABLE MODE ADD EAN" & NumCam & "03MODE VARCHAR(15)"
                Sql(Arregla_Sql(Sql1), "", False, True)
                Sql1 = "ALTER TABLE MODE ADD EAN" & NumCam & "04MODE VARCHAR(15)"
                Sql(Arregla_Sql(Sql1), "", False, True)
                Sql1 = "ALTER TABLE MODE ADD EAN" & NumCam & "05MODE VARCHAR(15)"
                Sql(Arregla_Sql(Sql1), "", False, True)
                Sql1 = "ALTER TABLE MODE ADD EAN" & NumCam & "06MODE VARCHAR(15)"
                Sql(Arregla_Sql(Sql1), "", False, True)
                Sql1 = "ALTER TABLE MODE ADD EAN" & NumCam & "07MODE VARCHAR(15)"
                Sql(Arregla_Sql(Sql1), "", False, True)
                Sql1 = "ALTER TABLE MODE ADD EAN" & NumCam & "08MODE VARCHAR(15)"
                Sql(Arregla_Sql(Sql1), "", False, True)
                Sql1 = "ALTER TABLE MODE ADD EAN" & NumCam & "09MODE VARCHAR(15)"
                Sql(Arregla_Sql(Sql1), "", False, True)
                Sql1 = "ALTER TABLE MODE ADD EAN" & NumCam & "10MODE VARCHAR(15)"
                Sql(Arregla_Sql(Sql1), "", False, True)
                Sql1 = "ALTER TABLE MODE ADD EAN" & NumCam & "11MODE VARCHAR(15)"
                Sql(Arregla_Sql(Sql1), "", False, True)
                Sql1 = "ALTER TABLE MODE ADD EAN" & NumCam & "12MODE VARCHAR(15)"
                Sql(Arregla_Sql(Sql1), "", False, True)
                Sql1 = "ALTER TABLE MODE ADD EAN" & NumCam & "13MODE VARCHAR(15)"
                Sql(Arregla_Sql(Sql1), "", False, True)
                Sql1 = "ALTER TABLE MODE ADD EAN" & NumCam & "14MODE VARCHAR(15)"
                Sql(Arregla_Sql(Sql1), "", False, True)
                Sql1 = "ALTER TABLE MODE ADD EAN" & NumCam & "15MODE VARCHAR(15)"
                Sql(Arregla_Sql(Sql1), "", False, True)
                Sql1 = "ALTER TABLE MODE ADD EAN" & NumCam & "16MODE VARCHAR(15)"
                Sql(Arregla_Sql(Sql1), "", False, True)
                Sql1 = "ALTER TABLE MODE ADD EAN" & NumCam & "17MODE VARCHAR(15)"
                Sql(Arregla_Sql(Sql1), "", False, True)
                Sql1 = "ALTER TABLE MODE ADD EAN" & NumCam & "18MODE VARCHAR(15)"
                Sql(Arregla_Sql(Sql1), "", False, True)
                Sql1 = "ALTER TABLE MODE ADD EAN" & NumCam & "19MODE VARCHAR(15)"
                Sql(Arregla_Sql(Sql1), "", False, True)
                Sql1 = "ALTER TABLE MODE ADD EAN" & NumCam & "20MODE VARCHAR(15)"
                Sql(Arregla_Sql(Sql1), "", False, True)
            Next
        End If
        ' This is a second, separate SQL Server check. On other databases, neither the columns nor
        ' the view rebuild run, but the version is still advanced below.
        If SqlServer Then
            Sql1 = "select count(*) from mode"
            Dim Registros As DataSet
            Registros = Sel(Sql1, "", "", False, False, "", "", False)
            ' The single cell holds the count from count(*). A table with zero or one rows skips
            ' Views().
            If Registros.Tables(0).Rows(0).Item(0) > 1 Then
                Views()
            End If
        End If
        MiVersion = Nueva
        Sql("UPDATE VERSION SET VER = '" & MiVersion & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & MiVersion & " actualizada"
        Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Adds the integer column AGEHPRO to HPRO. It then calls Views() on every database type,
    ''' because this step has no SqlServer guard.
    ''' </summary>
    Public Sub Version_1136_1137()
        Dim Nueva As String
        Dim Sql1 As String
        Dim Actu As Integer
        Actu = Val(Mid(MiVersion, 3, 4)) + 1
        Nueva = Mid(MiVersion, 1, 2) & Format(Actu, "0000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & Nueva & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Nueva & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next
        Sql1 = "ALTER TABLE HPRO ADD AGEHPRO INT"
        Sql(Arregla_Sql(Sql1), "", False, True)
        ' Views() is called unconditionally here, and when Iniciando7 is True it still runs even
        ' if the ALTER above failed.
        Views()
        MiVersion = Nueva
        Sql("UPDATE VERSION SET VER = '" & MiVersion & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & MiVersion & " actualizada"
        Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Adds five descriptive columns to VEI: three VARCHAR(35) fields, a fourth VARCHAR(35) field
    ''' and one SMALLDATETIME. No view rebuild follows.
    ''' </summary>
    Public Sub Version_1135_1136()
        Dim Nueva As String
        Dim Sql1 As String
        Dim Actu As Integer
        Actu = Val(Mid(MiVersion, 3, 4)) + 1
        Nueva = Mid(MiVersion, 1, 2) & Format(Actu, "0000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & Nueva & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Nueva & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next
        ' Each ALTER goes through Arregla_Sql before it runs, as in the other Arregla_Sql-based
        ' steps, and is not limited to SQL Server.
        Sql1 = "ALTER TABLE VEI ADD MARVEI VARCHAR(35)"
        Sql(Arregla_Sql(Sql1), "", False, True)
        Sql1 = "ALTER TABLE VEI ADD COMBVEI VARCHAR(35)"
        Sql(Arregla_Sql(Sql1), "", False, True)
        Sql1 = "ALTER TABLE VEI ADD ESTVEI VARCHAR(35)"
        Sql(Arregla_Sql(Sql1), "", False, True)
        Sql1 = "ALTER TABLE VEI ADD MOTENTVEI VARCHAR(35)"
        Sql(Arregla_Sql(Sql1), "", False, True)
        Sql1 = "ALTER TABLE VEI ADD FECADQVEI SMALLDATETIME"
        Sql(Arregla_Sql(Sql1), "", False, True)

        ' This step never calls Views(), so any view that depends on VEI is left as it was.
        MiVersion = Nueva
        Sql("UPDATE VERSION SET VER = '" & MiVersion & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & MiVersion & " actualizada"
        Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Adds eleven VEI columns of mixed types (CHAR, VARCHAR, DECIMAL, INT and SMALLDATETIME)
    ''' without any existence check or view rebuild.
    ''' </summary>
    Public Sub Version_1134_1135()
        Dim Nueva As String
        Dim Sql1 As String
        Dim Actu As Integer
        Actu = Val(Mid(MiVersion, 3, 4)) + 1
        Nueva = Mid(MiVersion, 1, 2) & Format(Actu, "0000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & Nueva & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Nueva & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        ' When Iniciando7 is True, a column that already exists makes only its own ALTER fail, and
        ' the remaining columns are still added.
        If Iniciando7 Then On Error Resume Next
        Sql1 = "ALTER TABLE VEI ADD CPAIVEI CHAR(2)"
        Sql(Arregla_Sql(Sql1), "", False, True)
        Sql1 = "ALTER TABLE VEI ADD TBAJAVEI VARCHAR(35)"
        Sql(Arregla_Sql(Sql1), "", False, True)
        Sql1 = "ALTER TABLE VEI ADD FECENTVEI SMALLDATETIME"
        Sql(Arregla_Sql(Sql1), "", False, True)
        Sql1 = "ALTER TABLE VEI ADD PROCEVEI VARCHAR(35)"
        Sql(Arregla_Sql(Sql1), "", False, True)
        ' DECIMAL is declared here without a precision or scale, so the database engine's default
        ' precision and scale apply.
        Sql1 = "ALTER TABLE VEI ADD IMPVEI DECIMAL"
        Sql(Arregla_Sql(Sql1), "", False, True)
        Sql1 = "ALTER TABLE VEI ADD ITPVEI CHAR(1)"
        Sql(Arregla_Sql(Sql1), "", False, True)
        Sql1 = "ALTER TABLE VEI ADD PRPVEI INT"
        Sql(Arregla_Sql(Sql1), "", False, True)
        Sql1 = "ALTER TABLE VEI ADD TRAFNUMVEI VARCHAR(35)"
        Sql(Arregla_Sql(Sql1), "", False, True)
        Sql1 = "ALTER TABLE VEI ADD TRAFFEIVEI SMALLDATETIME"
        Sql(Arregla_Sql(Sql1), "", False, True)
        Sql1 = "ALTER TABLE VEI ADD TRAFFENVEI SMALLDATETIME"
        Sql(Arregla_Sql(Sql1), "", False, True)
        Sql1 = "ALTER TABLE VEI ADD CMEDFECVEI SMALLDATETIME"
        Sql(Arregla_Sql(Sql1), "", False, True)
        ' The version advances even if some ALTER statements were skipped, so later steps assume
        ' that these VEI columns exist.
        MiVersion = Nueva
        Sql("UPDATE VERSION SET VER = '" & MiVersion & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & MiVersion & " actualizada"
        Application.DoEvents()
    End Sub
End Class
