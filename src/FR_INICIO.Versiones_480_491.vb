' Upgrades the database one version step at a time; each Version_ method moves from the version
' held in MiVersion to the next number. Every step follows the same sequence: derive the next
' version string, write the current version into VERSION with an X prefix, log and show progress,
' run its schema or data changes, then set MiVersion and write the new version without the prefix.
' Each method reads MiVersion as the previous step left it, so running them in ascending order
' keeps each step's changes paired with the number it records. Version_481_482 uses EsExtAntigua
' to renumber old extension values.
Partial Public Class FR_INICIO
    Inherits System.Windows.Forms.Form

#Region "Declaraciones"

#End Region

#Region "metodos"

    Sub Version_490_491()
        Dim MiVersionNueva As String
        Dim VerAct As Integer
        Dim cmd As String
        ' Characters 3 to 5 of MiVersion hold the step number. If they are 490, VerAct is 491 and
        ' the new string is the first two characters followed by 491. Format pads small numbers,
        ' so 7 would become 007. The target comes from MiVersion, not from the method name.
        VerAct = Val(Mid(MiVersion, 3, 3)) + 1
        MiVersionNueva = Mid(MiVersion, 1, 2) & Format(VerAct, "000")

        ' Before any change, VER is set to the old version with an X prefix. Only the final update
        ' replaces it, so if the step stops midway the table still shows the X-marked old version.
        cmd = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Sql(cmd, "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & MiVersionNueva & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiVersionNueva & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        ' DoEvents lets the label and wait cursor repaint before the statements that follow.
        Application.DoEvents() ' permite procesar eventos

        ' With Iniciando7 set, any error raised from here on is passed over and execution resumes
        ' at the next statement. For example, an ALTER TABLE that fails because the column already
        ' exists would not stop the step. The X marker written above lies outside this trap.
        If Iniciando7 Then On Error Resume Next

        ' EMBCFC is added with no default, so existing CFC rows hold null in it.
        cmd = Arregla_Sql("ALTER TABLE CFC ADD EMBCFC INTEGER")
        Sql(cmd, "", False, True)

        ' MiVersion changes before the VERSION row is written, so the next step's calculation
        ' starts from this new value.
        MiVersion = MiVersionNueva
        cmd = "UPDATE VERSION SET VER = '" & MiVersionNueva & "'"
        Sql(cmd, "", False, True)
        Abriendo.Text = "Nueva versión " & MiVersionNueva & " actualizada"
        Application.DoEvents() ' permite procesar eventos

    End Sub

    Sub Version_489_490()
        Dim MiVersionNueva As String
        Dim VerAct As Integer
        Dim cmd As String
        VerAct = Val(Mid(MiVersion, 3, 3)) + 1
        MiVersionNueva = Mid(MiVersion, 1, 2) & Format(VerAct, "000")

        cmd = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Sql(cmd, "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & MiVersionNueva & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiVersionNueva & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents() ' permite procesar eventos

        If Iniciando7 Then On Error Resume Next

        ' As in the neighbouring steps for CFC and CAC, the new integer column gets no default and
        ' existing CPC rows hold null.
        cmd = Arregla_Sql("ALTER TABLE CPC ADD EMBCPC INTEGER")
        Sql(cmd, "", False, True)

        MiVersion = MiVersionNueva
        cmd = "UPDATE VERSION SET VER = '" & MiVersionNueva & "'"
        Sql(cmd, "", False, True)
        Abriendo.Text = "Nueva versión " & MiVersionNueva & " actualizada"
        Application.DoEvents() ' permite procesar eventos

    End Sub

    Sub Version_488_489()
        Dim MiVersionNueva As String
        Dim VerAct As Integer
        Dim cmd As String
        VerAct = Val(Mid(MiVersion, 3, 3)) + 1
        MiVersionNueva = Mid(MiVersion, 1, 2) & Format(VerAct, "000")

        cmd = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Sql(cmd, "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & MiVersionNueva & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiVersionNueva & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents() ' permite procesar eventos

        If Iniciando7 Then On Error Resume Next

        ' EMBCAC is added with no default, so existing CAC rows hold null in it.
        cmd = Arregla_Sql("ALTER TABLE CAC ADD EMBCAC INTEGER")
        Sql(cmd, "", False, True)

        MiVersion = MiVersionNueva
        cmd = "UPDATE VERSION SET VER = '" & MiVersionNueva & "'"
        Sql(cmd, "", False, True)
        Abriendo.Text = "Nueva versión " & MiVersionNueva & " actualizada"
        Application.DoEvents() ' permite procesar eventos

    End Sub

    Sub Version_487_488()
        Dim MiVersionNueva As String
        Dim VerAct As Integer
        Dim cmd As String
        VerAct = Val(Mid(MiVersion, 3, 3)) + 1
        MiVersionNueva = Mid(MiVersion, 1, 2) & Format(VerAct, "000")

        cmd = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Sql(cmd, "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & MiVersionNueva & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiVersionNueva & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents() ' permite procesar eventos

        If Iniciando7 Then On Error Resume Next

        ' This step makes no schema or data change; it only moves the version marker from the
        ' X-prefixed old value to the new number.
        MiVersion = MiVersionNueva
        cmd = "UPDATE VERSION SET VER = '" & MiVersionNueva & "'"
        Sql(cmd, "", False, True)
        Abriendo.Text = "Nueva versión " & MiVersionNueva & " actualizada"
        Application.DoEvents() ' permite procesar eventos

    End Sub

    Sub Version_486_487()
        Dim MiVersionNueva As String
        Dim VerAct As Integer
        Dim cmd As String
        VerAct = Val(Mid(MiVersion, 3, 3)) + 1
        MiVersionNueva = Mid(MiVersion, 1, 2) & Format(VerAct, "000")

        cmd = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Sql(cmd, "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & MiVersionNueva & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiVersionNueva & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents() ' permite procesar eventos

        If Iniciando7 Then On Error Resume Next

        ' COSGOPE and HOROPE are both added with no default, so existing OPE rows hold null in
        ' them.
        cmd = Arregla_Sql("ALTER TABLE OPE ADD COSGOPE DECIMAL")
        Sql(cmd, "", False, True)
        cmd = Arregla_Sql("ALTER TABLE OPE ADD HOROPE DECIMAL")
        Sql(cmd, "", False, True)

        ' The view is rebuilt only on SQL Server. Dropping it first when SYSOBJECTS lists it as
        ' type 'V' lets CREATE VIEW succeed when the step runs again.
        If SqlServer Then
            Dim Vista_OP As String
            Vista_OP = "VI_CHO_DHO"
            cmd = "IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = '" & Vista_OP & "' AND TYPE = 'V') DROP VIEW " & Vista_OP & " "
            Sql(cmd, "", False, True)
            ' The inner join returns the columns of both CHO and DHO, matched on CHO.NUMCHO =
            ' DHO.CHODHO. CHO rows with no DHO row are left out of the view.
            cmd = "CREATE VIEW " & Vista_OP & " AS " &
            "SELECT * FROM CHO " &
            "INNER JOIN DHO ON CHO.NUMCHO = DHO.CHODHO "
            Sql(cmd, "", False, True)
        End If

        MiVersion = MiVersionNueva
        cmd = "UPDATE VERSION SET VER = '" & MiVersionNueva & "'"
        Sql(cmd, "", False, True)
        Abriendo.Text = "Nueva versión " & MiVersionNueva & " actualizada"
        Application.DoEvents() ' permite procesar eventos

    End Sub

    Sub Version_485_486()
        Dim MiVersionNueva As String
        Dim VerAct As Integer
        Dim cmd As String
        VerAct = Val(Mid(MiVersion, 3, 3)) + 1
        MiVersionNueva = Mid(MiVersion, 1, 2) & Format(VerAct, "000")

        cmd = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Sql(cmd, "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & MiVersionNueva & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiVersionNueva & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents() ' permite procesar eventos

        If Iniciando7 Then On Error Resume Next

        ' Only the SQL Server branch declares defaults, so rows inserted later without these
        ' columns get the -99999999 to 99999999 range there. On the other engine those columns
        ' stay null unless a value is set.
        If SqlServer Then
            cmd = Arregla_Sql("ALTER TABLE TC1 ADD DCATC1 DECIMAL DEFAULT -99999999")
            Sql(cmd, "", False, True)
            cmd = Arregla_Sql("ALTER TABLE TC1 ADD HCATC1 DECIMAL DEFAULT 99999999")
            Sql(cmd, "", False, True)
        Else
            cmd = Arregla_Sql("ALTER TABLE TC1 ADD DCATC1 DECIMAL")
            Sql(cmd, "", False, True)
            cmd = Arregla_Sql("ALTER TABLE TC1 ADD HCATC1 DECIMAL")
            Sql(cmd, "", False, True)
        End If
        ' This update runs on both engines and on every TC1 row, filling rows that existed before
        ' the columns were added. It also overwrites any values already stored there if the step
        ' runs again.
        cmd = "UPDATE TC1 SET DCATC1 = -99999999, HCATC1 = 99999999"
        Sql(cmd, "", False, True)

        MiVersion = MiVersionNueva
        cmd = "UPDATE VERSION SET VER = '" & MiVersionNueva & "'"
        Sql(cmd, "", False, True)
        Abriendo.Text = "Nueva versión " & MiVersionNueva & " actualizada"
        Application.DoEvents() ' permite procesar eventos

    End Sub

    Sub Version_484_485()
        Dim MiVersionNueva As String
        Dim VerAct As Integer
        Dim cmd As String
        VerAct = Val(Mid(MiVersion, 3, 3)) + 1
        MiVersionNueva = Mid(MiVersion, 1, 2) & Format(VerAct, "000")

        cmd = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Sql(cmd, "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & MiVersionNueva & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiVersionNueva & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents() ' permite procesar eventos

        If Iniciando7 Then On Error Resume Next

        ' Like the 487 to 488 step, this one only moves the version marker and changes no table.
        MiVersion = MiVersionNueva
        cmd = "UPDATE VERSION SET VER = '" & MiVersionNueva & "'"
        Sql(cmd, "", False, True)
        Abriendo.Text = "Nueva versión " & MiVersionNueva & " actualizada"
        Application.DoEvents() ' permite procesar eventos

    End Sub

    Sub Version_483_484()
        Dim MiVersionNueva As String
        Dim VerAct As Integer
        Dim cmd As String
        VerAct = Val(Mid(MiVersion, 3, 3)) + 1
        MiVersionNueva = Mid(MiVersion, 1, 2) & Format(VerAct, "000")

        cmd = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Sql(cmd, "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & MiVersionNueva & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiVersionNueva & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents() ' permite procesar eventos

        If Iniciando7 Then On Error Resume Next

        ' CUECAR is filled from the client's CUECLI, joined through CLICAR = CODCLI, but only
        ' where CUECAR is null or blank after trimming. Rows that already hold an account keep it,
        ' and CAR rows with no matching client are untouched.
        cmd = Arregla_Sql("UPDATE CAR, CLI SET CUECAR = CUECLI  WHERE CAR.CLICAR = CLI.CODCLI AND ((CUECAR IS NULL) OR (RTRIM(CUECAR) = ''))")
        Sql(cmd, "", False, True)

        MiVersion = MiVersionNueva
        cmd = "UPDATE VERSION SET VER = '" & MiVersionNueva & "'"
        Sql(cmd, "", False, True)
        Abriendo.Text = "Nueva versión " & MiVersionNueva & " actualizada"
        Application.DoEvents() ' permite procesar eventos

    End Sub


    Sub Version_482_483()
        Dim MiVersionNueva As String
        Dim VerAct As Integer
        Dim cmd As String
        VerAct = Val(Mid(MiVersion, 3, 3)) + 1
        MiVersionNueva = Mid(MiVersion, 1, 2) & Format(VerAct, "000")

        cmd = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Sql(cmd, "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & MiVersionNueva & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiVersionNueva & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents() ' permite procesar eventos

        If Iniciando7 Then On Error Resume Next

        ' AMOMAQ and HORMAQ start null for existing rows; the third statement changes NOMMAQ's
        ' type in place rather than adding a column.
        cmd = Arregla_Sql("ALTER TABLE MAQ ADD AMOMAQ DECIMAL")
        Sql(cmd, "", False, True)
        cmd = Arregla_Sql("ALTER TABLE MAQ ADD HORMAQ DECIMAL")
        Sql(cmd, "", False, True)
        cmd = Arregla_Sql("ALTER TABLE MAQ ALTER COLUMN NOMMAQ VARCHAR(35)")
        Sql(cmd, "", False, True)

        MiVersion = MiVersionNueva
        cmd = "UPDATE VERSION SET VER = '" & MiVersionNueva & "'"
        Sql(cmd, "", False, True)
        Abriendo.Text = "Nueva versión " & MiVersionNueva & " actualizada"
        Application.DoEvents() ' permite procesar eventos

    End Sub

    Sub Version_481_482()
        Dim MiVersionNueva As String
        Dim VerAct As Integer
        Dim cmd As String
        Dim dt As DataSet
        Dim dr As DataRow
        VerAct = Val(Mid(MiVersion, 3, 3)) + 1
        MiVersionNueva = Mid(MiVersion, 1, 2) & Format(VerAct, "000")

        cmd = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Sql(cmd, "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & MiVersionNueva & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiVersionNueva & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents() ' permite procesar eventos

        If Iniciando7 Then On Error Resume Next

        ' EXT maps each integer code to the original text value. Its key is created separately:
        ' SQL Server gets a clustered primary key and the other engine a unique index, both named
        ' I_EXT.
        cmd = Arregla_Sql("CREATE TABLE EXT ( " &
            "CODEXT INT NOT NULL , " &
            " NOMEXT VARCHAR(50) " &
            ")  ")
        Sql(cmd, "", False, True)

        If SqlServer Then
            cmd = "ALTER TABLE [EXT] WITH NOCHECK ADD CONSTRAINT [I_EXT] PRIMARY KEY CLUSTERED ([CODEXT]) ON [PRIMARY]"
            Sql(cmd, "", False, True)
        Else
            cmd = "CREATE UNIQUE INDEX [I_EXT] ON [EXT]([CODEXT])"
            Sql(cmd, "", False, True)
        End If

        ' extensiones  antiguas para nuevas
        If SqlServer Then
            ' Null or empty EMPOPE values become '0' first. That leaves a number in those rows for
            ' the final integer conversion, and the distinct query then excludes '0', so it gets
            ' no EXT row.
            cmd = "UPDATE OPE SET EMPOPE = '0' WHERE ISNULL(EMPOPE,'') = ''"
            Sql(cmd, "", False, True)
            cmd = "SELECT DISTINCT ISNULL(EMPOPE,'0') FROM OPE WHERE ISNULL(EMPOPE,'0') <> '0'"
            dt = Sel(cmd, "", "", False, False, "", "", False)
        Else
            cmd = "UPDATE OPE SET EMPOPE = '0' WHERE EMPOPE IS NULL OR EMPOPE = ''"
            Sql(cmd, "", False, True)
            cmd = "SELECT DISTINCT EMPOPE FROM OPE WHERE EMPOPE <> '0'"
            dt = Sel(cmd, "", "", False, False, "", "", False)
        End If

        ' Extensions are numbered 1, 2, 3 in the order the query returns them, passing over
        ' any number that is itself one of the old values. For example,
        ' distinct values 'A' and 'B' become EXT rows 1 and 2, and the OPE rows are rewritten
        ' to '1' and '2'.
        Dim cnt As Integer = 0
        ' Skipping codes that equal an old value keeps a rewritten group from being caught by a
        ' later UPDATE. With old values 'A' then '1': 'A' skips code 1 and becomes '2', then '1'
        ' becomes '3'. Without the skip, 'A' would become '1', and the next UPDATE would turn both
        ' groups into the same code.
        For Each dr In dt.Tables(0).Rows
            Do
                cnt += 1
            Loop While EsExtAntigua(dt, cnt.ToString())
            With dr
                Dim dr1 As DataRow = New_row("EXT")
                dr1("CODEXT") = cnt
                dr1("NOMEXT") = dr(0)
                Graba("EXT", dr1, "A", "", False, "", "", "", "", "")
                ' Quotes inside the old value are doubled so the literal stays intact. The WHERE
                ' match uses the value as read, without the trailing-space trim that EsExtAntigua
                ' applies.
                cmd = "UPDATE OPE SET EMPOPE = '" & cnt & "' WHERE EMPOPE = '" & Replace(dr(0).ToString(), "'", "''") & "'"
                Sql(cmd, "", False, True)

            End With
        Next dr
        ' The column becomes integer only after every text value has been replaced by a numeric
        ' code or '0'.
        cmd = Arregla_Sql("ALTER TABLE OPE ALTER COLUMN EMPOPE INTEGER")
        Sql(cmd, "", False, True)

        MiVersion = MiVersionNueva
        cmd = "UPDATE VERSION SET VER = '" & MiVersionNueva & "'"
        Sql(cmd, "", False, True)
        Abriendo.Text = "Nueva versión " & MiVersionNueva & " actualizada"
        Application.DoEvents() ' permite procesar eventos

    End Sub

    ''' <summary>
    ''' Tells whether a value is one of the old extension values read in Version_481_482.
    ''' </summary>
    Private Function EsExtAntigua(ByVal dt As DataSet, ByVal valor As String) As Boolean
        ' Every old value is scanned for each candidate code, with trailing spaces trimmed, and
        ' compared exactly with the code's digits. For an empty result set the loop doesn't run
        ' and the result is False.
        For Each r As DataRow In dt.Tables(0).Rows
            If r(0).ToString().TrimEnd() = valor Then Return True
        Next
        Return False
    End Function

    Sub Version_480_481()
        Dim MiVersionNueva As String
        Dim VerAct As Integer
        Dim cmd As String
        Dim dr As DataRow
        VerAct = Val(Mid(MiVersion, 3, 3)) + 1
        MiVersionNueva = Mid(MiVersion, 1, 2) & Format(VerAct, "000")

        cmd = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Sql(cmd, "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & MiVersionNueva & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiVersionNueva & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents() ' permite procesar eventos

        If Iniciando7 Then On Error Resume Next

        '==========  cambio de tarifas ========
        Dim dt1 As DataSet
        ' Only CFGPRE rows whose CLACFGPRE contains COF are read; each is changed in memory and
        ' saved back through Graba.
        cmd = "SELECT * FROM CFGPRE WHERE CLACFGPRE LIKE '%COF%'"
        dt1 = Sel(cmd, "", "", False, False, "", "", False)
        For Each dr In dt1.Tables(0).Rows
            With dr
                ' Values that are not numeric, including null, skip the rewrite and are not saved.
                If IsNumeric(.Item("VALCFGPRE")) Then
                    ' Each Replace matches its three-digit pattern anywhere in the text, not only
                    ' as the whole value, and works on the result of the line above. So 098
                    ' becomes 571, and 1098 becomes 1571.
                    .Item("VALCFGPRE") = Replace(.Item("VALCFGPRE"), "098", "571")
                    .Item("VALCFGPRE") = Replace(.Item("VALCFGPRE"), "020", "570")
                    .Item("VALCFGPRE") = Replace(.Item("VALCFGPRE"), "072", "561")
                    .Item("VALCFGPRE") = Replace(.Item("VALCFGPRE"), "014", "591")
                    .Item("VALCFGPRE") = Replace(.Item("VALCFGPRE"), "074", "521")
                    .Item("VALCFGPRE") = Replace(.Item("VALCFGPRE"), "073", "512")
                    .Item("VALCFGPRE") = Replace(.Item("VALCFGPRE"), "094", "564")
                    .Item("VALCFGPRE") = Replace(.Item("VALCFGPRE"), "026", "524")
                    .Item("VALCFGPRE") = Replace(.Item("VALCFGPRE"), "001", "520")
                    .Item("VALCFGPRE") = Replace(.Item("VALCFGPRE"), "055", "560")
                    .Item("VALCFGPRE") = Replace(.Item("VALCFGPRE"), "072", "561")
                    .Item("VALCFGPRE") = Replace(.Item("VALCFGPRE"), "093", "541")
                    .Item("VALCFGPRE") = Replace(.Item("VALCFGPRE"), "017", "535")
                    .Item("VALCFGPRE") = Replace(.Item("VALCFGPRE"), "081", "533")
                    .Item("VALCFGPRE") = Replace(.Item("VALCFGPRE"), "065", "572")
                    .Item("VALCFGPRE") = Replace(.Item("VALCFGPRE"), "044", "541")
                    ' Graba runs once per row that passed the IsNumeric test, after all the
                    ' replacements have been applied.
                    Graba("CFGPRE", dr, "S", "", False, "", "", "", "", "")
                End If
            End With
        Next

        MiVersion = MiVersionNueva
        cmd = "UPDATE VERSION SET VER = '" & MiVersionNueva & "'"
        Sql(cmd, "", False, True)
        Abriendo.Text = "Nueva versión " & MiVersionNueva & " actualizada"
        Application.DoEvents() ' permite procesar eventos

    End Sub

#End Region

End Class
