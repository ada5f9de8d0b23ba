' Brings the database schema and seed data forward one version step per public method, from 117 up
' to 129, while showing progress on the form. Every method follows the same sequence: derive the
' next version string from the shared MiVersion, write an X-prefixed copy of the current version
' to the VERSION table, update the Abriendo label and cursor, run its own ALTER, UPDATE, INSERT or
' index statements through Sql, then store the new version in both MiVersion and VERSION. Each
' step reads MiVersion as the previous step left it, so the methods have to be called in ascending
' order, one per version. When Iniciando7 is true, runtime errors inside the step are skipped
' instead of ending it.
Partial Public Class FR_INICIO
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Changes no schema; it marks the AGE row of CFGRAM by setting SELCFGRAM to an asterisk,
    ''' passing the statement through Arregla_Sql first.
    ''' </summary>
    Public Sub Version_128_129()
        ' The next number comes from characters 3 to 5 of MiVersion. For "01128", Mid gives "128",
        ' Val gives 128, and MVer becomes 129.
        Dim MVer As Integer = CInt(Val(Mid(MiVersion, 3, 3)) + 1)
        ' Keeps the first two characters and pads the number to three digits, so "01128" becomes
        ' "01129". Past 999, Format yields four digits and the string grows by one character.
        Dim MiVersionNew As String = Mid(MiVersion, 1, 2) & Format(MVer, "000")

        ' The current version is written with an X in front before anything changes. If the step
        ' stops partway, VERSION keeps that X-marked value rather than either plain version.
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & MiVersionNew & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiVersionNew & ". Espere..."
        ' The wait cursor plus DoEvents lets the new label text paint before the database
        ' statements block the form's thread.
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        ' While On Error Resume Next is active, a failing statement (for example, adding a column
        ' that already exists) is skipped, and the remaining statements and the version update
        ' still run. Without it, an error leaves the procedure unhandled and the version is not
        ' stored.
        If Iniciando7 Then
            On Error Resume Next
        End If
        Sql(Arregla_Sql("UPDATE CFGRAM SET SELCFGRAM = '*' WHERE FICCFGRAM = 'AGE'"), "", False, True)
        ' MiVersion is updated before VERSION so that the next Version_ call derives its target
        ' from this result. The numbers in the method name are never checked against MiVersion;
        ' only MiVersion decides the target.
        MiVersion = MiVersionNew
        ' Overwrites the X-marked value written at the start, which completes the step.
        Sql("UPDATE VERSION SET VER = '" & MiVersionNew & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & MiVersionNew & " actualizada"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Adds the DECIMAL column VOLFAUETI to FAUETI.
    ''' </summary>
    Public Sub Version_127_128()
        Dim MVer As Integer = CInt(Val(Mid(MiVersion, 3, 3)) + 1)
        Dim MiVersionNew As String = Mid(MiVersion, 1, 2) & Format(MVer, "000")

        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & MiVersionNew & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiVersionNew & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then
            On Error Resume Next
        End If
        Sql(Arregla_Sql("ALTER TABLE FAUETI ADD VOLFAUETI DECIMAL"), "", False, True)
        MiVersion = MiVersionNew
        Sql("UPDATE VERSION SET VER = '" & MiVersionNew & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & MiVersionNew & " actualizada"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Adds VOLETI to ETI in every case, and TXTLAVATUN to LAVATUN only when Empresa("LAVAN") is
    ''' true.
    ''' </summary>
    Public Sub Version_126_127()
        Dim MVer As Integer = CInt(Val(Mid(MiVersion, 3, 3)) + 1)
        Dim MiVersionNew As String = Mid(MiVersion, 1, 2) & Format(MVer, "000")

        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & MiVersionNew & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiVersionNew & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then
            On Error Resume Next
        End If
        ' These two statements go to Sql as written, without passing through Arregla_Sql, unlike
        ' most other steps in this class.
        Sql("ALTER TABLE ETI ADD VOLETI DECIMAL", "", False, True)
        If Empresa("LAVAN") Then
            Sql("ALTER TABLE LAVATUN ADD TXTLAVATUN DECIMAL", "", False, True)
        End If
        MiVersion = MiVersionNew
        Sql("UPDATE VERSION SET VER = '" & MiVersionNew & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & MiVersionNew & " actualizada"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Adds an HOE and an OPE DECIMAL column to each of CRC, CPC, CAC and CFC. Each column name
    ''' ends with its own table name.
    ''' </summary>
    Public Sub Version_125_126()
        Dim MVer As Integer = CInt(Val(Mid(MiVersion, 3, 3)) + 1)
        Dim MiVersionNew As String = Mid(MiVersion, 1, 2) & Format(MVer, "000")

        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & MiVersionNew & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiVersionNew & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then
            On Error Resume Next
        End If
        Sql(Arregla_Sql("ALTER TABLE CRC ADD HOECRC DECIMAL"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE CRC ADD OPECRC DECIMAL"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE CPC ADD HOECPC DECIMAL"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE CPC ADD OPECPC DECIMAL"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE CAC ADD HOECAC DECIMAL"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE CAC ADD OPECAC DECIMAL"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE CFC ADD HOECFC DECIMAL"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE CFC ADD OPECFC DECIMAL"), "", False, True)
        MiVersion = MiVersionNew
        Sql("UPDATE VERSION SET VER = '" & MiVersionNew & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & MiVersionNew & " actualizada"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Adds CONCO1 to CO1 and CONPA1 to PA1, both DECIMAL.
    ''' </summary>
    Public Sub Version_124_125()
        Dim MVer As Integer = CInt(Val(Mid(MiVersion, 3, 3)) + 1)
        Dim MiVersionNew As String = Mid(MiVersion, 1, 2) & Format(MVer, "000")

        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & MiVersionNew & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiVersionNew & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then
            On Error Resume Next
        End If
        Sql(Arregla_Sql("ALTER TABLE CO1 ADD CONCO1 DECIMAL"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE PA1 ADD CONPA1 DECIMAL"), "", False, True)
        MiVersion = MiVersionNew
        Sql("UPDATE VERSION SET VER = '" & MiVersionNew & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & MiVersionNew & " actualizada"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Adds two 50-character columns, NDECA1 and NHACA1, to CA1.
    ''' </summary>
    Public Sub Version_123_124()
        Dim MVer As Integer = CInt(Val(Mid(MiVersion, 3, 3)) + 1)
        Dim MiVersionNew As String = Mid(MiVersion, 1, 2) & Format(MVer, "000")

        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & MiVersionNew & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiVersionNew & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then
            On Error Resume Next
        End If
        Sql(Arregla_Sql("ALTER TABLE CA1 ADD NDECA1 CHAR(50)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE CA1 ADD NHACA1 CHAR(50)"), "", False, True)
        MiVersion = MiVersionNew
        Sql("UPDATE VERSION SET VER = '" & MiVersionNew & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & MiVersionNew & " actualizada"
        Application.DoEvents()
    End Sub

    Public Sub Version_122_123()
        Dim MVer As Integer = CInt(Val(Mid(MiVersion, 3, 3)) + 1)
        Dim MiVersionNew As String = Mid(MiVersion, 1, 2) & Format(MVer, "000")

        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & MiVersionNew & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiVersionNew & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then
            On Error Resume Next
        End If
        ' Resume Next is switched on here whatever Iniciando7 says. A failing DROP INDEX, for
        ' instance when I_PAR does not exist, therefore does not prevent the index from being
        ' created again.
        On Error Resume Next
        ' Only when SqlServer is true, I_PAR is rebuilt as a unique index over USUPAR and CODPAR.
        ' Creating it fails if rows share the same pair, and under Resume Next that failure is
        ' skipped.
        If SqlServer Then
            Sql(Arregla_Sql("DROP INDEX PAR.[I_PAR]"), "", False, True)
            Sql("CREATE UNIQUE INDEX [I_PAR] ON [PAR]([USUPAR],[CODPAR])", "", False, True)
        End If
        ' From here on errors are no longer skipped, even if Iniciando7 enabled skipping above. A
        ' failing CFGLIS statement then leaves the procedure before the new version is stored.
        On Error GoTo 0
        ' Adds six columns to CFGLIS: five DECIMAL columns plus ORICFGLIS as CHAR(1).
        Sql(Arregla_Sql("ALTER TABLE CFGLIS ADD PAPCFGLIS DECIMAL"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE CFGLIS ADD ORICFGLIS CHAR(1)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE CFGLIS ADD MIZCFGLIS DECIMAL"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE CFGLIS ADD MDECFGLIS DECIMAL"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE CFGLIS ADD MSUCFGLIS DECIMAL"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE CFGLIS ADD MINCFGLIS DECIMAL"), "", False, True)
        MiVersion = MiVersionNew
        Sql("UPDATE VERSION SET VER = '" & MiVersionNew & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & MiVersionNew & " actualizada"
        Application.DoEvents()
    End Sub

    Public Sub Version_121_122()
        Dim MVer As Integer = CInt(Val(Mid(MiVersion, 3, 3)) + 1)
        Dim MiVersionNew As String = Mid(MiVersion, 1, 2) & Format(MVer, "000")

        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & MiVersionNew & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiVersionNew & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then
            On Error Resume Next
        End If
        ' Runs only when Empresa("ERES") is true. Dropping and re-adding PprDpc gives it the
        ' DECIMAL type and discards the values it held. The drop must come first because adding a
        ' column under an existing name is rejected.
        If Empresa("ERES") Then
            Sql(Arregla_Sql("ALTER TABLE DPC DROP COLUMN PprDpc"), "", False, True)
            Sql(Arregla_Sql("ALTER TABLE DPC ADD PprDpc DECIMAL"), "", False, True)
        End If
        MiVersion = MiVersionNew
        Sql("UPDATE VERSION SET VER = '" & MiVersionNew & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & MiVersionNew & " actualizada"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Adds ALOETX (35 characters) and TE1ETX (20 characters) to ETX.
    ''' </summary>
    Public Sub Version_120_121()
        Dim MVer As Integer = CInt(Val(Mid(MiVersion, 3, 3)) + 1)
        Dim MiVersionNew As String = Mid(MiVersion, 1, 2) & Format(MVer, "000")

        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & MiVersionNew & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiVersionNew & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then
            On Error Resume Next
        End If
        Sql(Arregla_Sql("ALTER TABLE ETX ADD ALOETX CHAR(35)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE ETX ADD TE1ETX CHAR(20)"), "", False, True)
        MiVersion = MiVersionNew
        Sql("UPDATE VERSION SET VER = '" & MiVersionNew & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & MiVersionNew & " actualizada"
        Application.DoEvents()
    End Sub

    Public Sub Version_119_120()
        Dim MVer As Integer = CInt(Val(Mid(MiVersion, 3, 3)) + 1)
        Dim MiVersionNew As String = Mid(MiVersion, 1, 2) & Format(MVer, "000")

        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & MiVersionNew & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiVersionNew & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then
            On Error Resume Next
        End If
        ' Adds the same CHAR(25) column, named Vdl plus the table name, to eight tables: DRC, DPC,
        ' DAC, DFC, DRP, DPP, DAP and DFP.
        Sql(Arregla_Sql("ALTER TABLE DRC ADD VdlDrc CHAR(25)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE DPC ADD VdlDpc CHAR(25)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE DAC ADD VdlDac CHAR(25)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE DFC ADD VdlDfc CHAR(25)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE DRP ADD VdlDrp CHAR(25)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE DPP ADD VdlDpp CHAR(25)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE DAP ADD VdlDap CHAR(25)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE DFP ADD VdlDfp CHAR(25)"), "", False, True)
        MiVersion = MiVersionNew
        Sql("UPDATE VERSION SET VER = '" & MiVersionNew & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & MiVersionNew & " actualizada"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Seeds ACU with up to two rows instead of changing the schema. Datos holds each lookup result
    ''' only long enough to test its row count.
    ''' </summary>
    Public Sub Version_118_119()
        Dim MVer As Integer = CInt(Val(Mid(MiVersion, 3, 3)) + 1)
        Dim MiVersionNew As String = Mid(MiVersion, 1, 2) & Format(MVer, "000")
        Dim Datos As Data.DataSet

        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & MiVersionNew & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiVersionNew & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then
            On Error Resume Next
        End If
        ' Looks for an ACU row with DRNACU 997 and inserts one only when none exists, so repeating
        ' this step does not duplicate it. The new row starts with NUMACU 0.
        Datos = Sel("SELECT * FROM ACU WHERE DRNACU = 997", "", "", False, False, "", "", False)
        If Datos.Tables(0).Rows.Count = 0 Then
            Sql("INSERT INTO ACU (NUMACU,DESACU,DRNACU) VALUES (0,'SERIE-CRC-R',997)", "", False, True)
        End If
        ' The same check-then-insert for DRNACU 998, with the description SERIE-CFC-R.
        Datos = Sel("SELECT * FROM ACU WHERE DRNACU = 998", "", "", False, False, "", "", False)
        If Datos.Tables(0).Rows.Count = 0 Then
            Sql("INSERT INTO ACU (NUMACU,DESACU,DRNACU) VALUES (0,'SERIE-CFC-R',998)", "", False, True)
        End If
        MiVersion = MiVersionNew
        Sql("UPDATE VERSION SET VER = '" & MiVersionNew & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & MiVersionNew & " actualizada"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Adds the ten-character column GRUUSU to USU.
    ''' </summary>
    Public Sub Version_117_118()
        Dim MVer As Integer = CInt(Val(Mid(MiVersion, 3, 3)) + 1)
        Dim MiVersionNew As String = Mid(MiVersion, 1, 2) & Format(MVer, "000")

        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & MiVersionNew & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiVersionNew & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then
            On Error Resume Next
        End If
        Sql(Arregla_Sql("ALTER TABLE USU ADD GRUUSU CHAR(10)"), "", False, True)
        MiVersion = MiVersionNew
        Sql("UPDATE VERSION SET VER = '" & MiVersionNew & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & MiVersionNew & " actualizada"
        Application.DoEvents()
    End Sub
End Class
