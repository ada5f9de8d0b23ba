' Upgrades the database schema one step at a time: each public method raises the stored version
' number by one and applies that step's table changes. Every method runs the same sequence. It
' works out the next version from the shared MiVersion string, writes the current version with an
' X in front into the VERSION table, and shows progress on the Abriendo label. It then runs its
' ALTER or UPDATE statements through Datos.Sql and stores the new version both in MiVersion and in
' the VERSION table. Because the target comes from MiVersion and not from the method name, the
' methods must be called in ascending order, each after the one before has advanced MiVersion.
' When Iniciando7 is true, errors after the progress display are skipped, so one failing statement
' does not stop the version from advancing.
Partial Public Class FR_INICIO
    Inherits System.Windows.Forms.Form

#Region "Cambio Versión"

    'Cambio de versión
    Public Sub Version_240_241()
        Dim ImpTxt As String
        Dim MasUni As Double
        ' Takes characters 3 to 5 of MiVersion as the step number and adds one: with MiVersion
        ' "02240", Mid gives "240", Val gives 240 and MasUni becomes 241. Val stops at the first
        ' non-numeric character, so "02X40" gives 0 here and the target becomes "02001".
        MasUni = CInt(Val(Mid(MiVersion, 3, 3)) + 1)
        ' Keeps the first two characters and pads the new number to three digits, so 241 gives
        ' "02241". At 999 the result is 1000 and the string grows by one character, which changes
        ' what Mid(MiVersion, 3, 3) reads on the next call.
        ImpTxt = Mid(MiVersion, 1, 2) & Format(MasUni, "000")
        Dim MiVer As String
        Dim BBDD_Local As Boolean
        Dim Mostrarmsgerror As Boolean
        ' Writes the old version with an X in front before any change runs. Only the final UPDATE
        ' replaces it, so a method that stops partway leaves the X value in the table. This call
        ' comes before the Resume Next below, so an error raised here is not skipped.
        Datos.Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & ImpTxt & "(" & Comun_Publico.Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Comun_Publico.Glo_Catalogo & ")" & " Actualizando versión " & MiVersion & " a " & ImpTxt & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        ' DoEvents lets the form repaint the label and cursor before the blocking statements
        ' start; without it the old text would stay on screen until the method returns.
        Application.DoEvents()
        If Iniciando7 Then
            ' Once reached, Resume Next stays in force for the rest of the method. With Iniciando7
            ' set, a failing statement, such as adding a column that is already there, is passed
            ' over and the version still advances. Without it, the first error leaves MiVersion
            ' unchanged and the table at the X value.
            On Error Resume Next
        End If
        ' Schema statements go through Arregla_Sql, and its returned string is what Datos.Sql
        ' runs. The plain UPDATE statements in these methods are passed to Datos.Sql directly.
        MiVer = Arregla_Sql("ALTER TABLE FPA ADD MIFFPA DECIMAL")
        Datos.Sql(MiVer, "", False, True)
        MiVer = Arregla_Sql("ALTER TABLE FPA ADD MIVFPA DECIMAL")
        Datos.Sql(MiVer, "", False, True)
        ' MiVersion advances before the VERSION row is written, so under Resume Next a failed
        ' final UPDATE still leaves the in-memory version one step ahead of the table. The next
        ' method computes its target from this new value.
        MiVersion = ImpTxt
        ' Overwrites the X marker written at the start; this is the only place the new version
        ' reaches the table.
        Datos.Sql("UPDATE VERSION SET VER = '" & ImpTxt & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & ImpTxt & " actualizada"
        Application.DoEvents()
    End Sub

    Public Sub Version_239_240()
        Dim ImpTxt As String
        Dim MasUni As Double
        ' Same derivation as in Version_240_241: from "02239" the target is "02240", whatever the
        ' method name says.
        MasUni = CInt(Val(Mid(MiVersion, 3, 3)) + 1)
        ImpTxt = Mid(MiVersion, 1, 2) & Format(MasUni, "000")
        Dim MiVer As String
        Dim BBDD_Local As Boolean
        Dim Mostrarmsgerror As Boolean
        Datos.Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & ImpTxt & "(" & Comun_Publico.Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Comun_Publico.Glo_Catalogo & ")" & " Actualizando versión " & MiVersion & " a " & ImpTxt & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then
            On Error Resume Next
        End If
        ' Changes the definition of an existing column instead of adding one; whether the current
        ' LIBRE1 values fit VARCHAR(50) decides whether it succeeds.
        MiVer = Arregla_Sql("ALTER TABLE RE1 ALTER COLUMN LIBRE1 VARCHAR(50)")
        Datos.Sql(MiVer, "", False, True)
        ' Touches only the NOMPAR text of the row whose CODPAR is COBFEC. A database without that
        ' row is left as it is, and the step still counts as done because an UPDATE matching no
        ' rows raises no error.
        Datos.Sql("UPDATE PAR SET NOMPAR = 'Fecha cobros defecto ( !HOY, @FEVCAR )' WHERE CODPAR = 'COBFEC'", "", False, True)
        MiVersion = ImpTxt
        Datos.Sql("UPDATE VERSION SET VER = '" & ImpTxt & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & ImpTxt & " actualizada"
        Application.DoEvents()
    End Sub

    Public Sub Version_238_239()
        Dim ImpTxt As String
        Dim MasUni As Double
        MasUni = CInt(Val(Mid(MiVersion, 3, 3)) + 1)
        ImpTxt = Mid(MiVersion, 1, 2) & Format(MasUni, "000")
        Dim MiVer As String
        Dim BBDD_Local As Boolean
        Dim Mostrarmsgerror As Boolean
        Datos.Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & ImpTxt & "(" & Comun_Publico.Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Comun_Publico.Glo_Catalogo & ")" & " Actualizando versión " & MiVersion & " a " & ImpTxt & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then
            On Error Resume Next
        End If
        ' The two DES columns are added in separate statements, so with Resume Next active one can
        ' fail while the other is still added.
        MiVer = Arregla_Sql("ALTER TABLE DES ADD CUESALDES DECIMAL")
        Datos.Sql(MiVer, "", False, True)
        MiVer = Arregla_Sql("ALTER TABLE DES ADD UNIFABDES DECIMAL")
        Datos.Sql(MiVer, "", False, True)
        MiVersion = ImpTxt
        Datos.Sql("UPDATE VERSION SET VER = '" & ImpTxt & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & ImpTxt & " actualizada"
        Application.DoEvents()
    End Sub
    Public Sub Version_237_238()
        Dim ImpTxt As String
        Dim MasUni As Double
        MasUni = CInt(Val(Mid(MiVersion, 3, 3)) + 1)
        ImpTxt = Mid(MiVersion, 1, 2) & Format(MasUni, "000")
        Dim MiVer As String
        Dim BBDD_Local As Boolean
        Dim Mostrarmsgerror As Boolean
        Datos.Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & ImpTxt & "(" & Comun_Publico.Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Comun_Publico.Glo_Catalogo & ")" & " Actualizando versión " & MiVersion & " a " & ImpTxt & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then
            On Error Resume Next
        End If
        ' Adds a single fixed-length column with no backfill UPDATE after it, so existing DES rows
        ' hold NULL in it, unlike the BCO steps that set a value.
        MiVer = Arregla_Sql("ALTER TABLE DES ADD CUEDES CHAR(10)")
        Datos.Sql(MiVer, "", False, True)
        MiVersion = ImpTxt
        Datos.Sql("UPDATE VERSION SET VER = '" & ImpTxt & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & ImpTxt & " actualizada"
        Application.DoEvents()
    End Sub

    Public Sub Version_236_237()
        Dim ImpTxt As String
        Dim MasUni As Double
        MasUni = CInt(Val(Mid(MiVersion, 3, 3)) + 1)
        ImpTxt = Mid(MiVersion, 1, 2) & Format(MasUni, "000")
        Dim MiVer As String
        Dim BBDD_Local As Boolean
        Dim Mostrarmsgerror As Boolean
        Datos.Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & ImpTxt & "(" & Comun_Publico.Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Comun_Publico.Glo_Catalogo & ")" & " Actualizando versión " & MiVersion & " a " & ImpTxt & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then
            On Error Resume Next
        End If
        MiVer = Arregla_Sql("ALTER TABLE BCO ADD PGAS1BCO DECIMAL")
        Datos.Sql(MiVer, "", False, True)
        ' Sets 0 on every existing BCO row so the new column is not left NULL. It must follow the
        ' ALTER, since the column does not exist before it.
        Datos.Sql("UPDATE BCO SET PGAS1BCO = 0", "", False, True)
        MiVersion = ImpTxt
        Datos.Sql("UPDATE VERSION SET VER = '" & ImpTxt & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & ImpTxt & " actualizada"
        Application.DoEvents()
    End Sub

    Public Sub Version_235_236()
        Dim ImpTxt As String
        Dim MasUni As Double
        MasUni = CInt(Val(Mid(MiVersion, 3, 3)) + 1)
        ImpTxt = Mid(MiVersion, 1, 2) & Format(MasUni, "000")
        Dim MiVer As String
        Dim BBDD_Local As Boolean
        Dim Mostrarmsgerror As Boolean
        Datos.Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & ImpTxt & "(" & Comun_Publico.Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Comun_Publico.Glo_Catalogo & ")" & " Actualizando versión " & MiVersion & " a " & ImpTxt & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then
            On Error Resume Next
        End If
        ' Redefines the existing DIRETI column rather than adding one; rows whose current value
        ' does not fit CHAR(50) decide whether this succeeds.
        MiVer = Arregla_Sql("ALTER TABLE ETI ALTER COLUMN DIRETI CHAR(50)")
        Datos.Sql(MiVer, "", False, True)
        MiVersion = ImpTxt
        Datos.Sql("UPDATE VERSION SET VER = '" & ImpTxt & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & ImpTxt & " actualizada"
        Application.DoEvents()
    End Sub

    Public Sub Version_234_235()
        Dim ImpTxt As String
        Dim MasUni As Double
        MasUni = CInt(Val(Mid(MiVersion, 3, 3)) + 1)
        ImpTxt = Mid(MiVersion, 1, 2) & Format(MasUni, "000")
        Dim MiVer As String
        Dim BBDD_Local As Boolean
        Dim Mostrarmsgerror As Boolean
        Datos.Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & ImpTxt & "(" & Comun_Publico.Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Comun_Publico.Glo_Catalogo & ")" & " Actualizando versión " & MiVersion & " a " & ImpTxt & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then
            On Error Resume Next
        End If
        MiVer = Arregla_Sql("ALTER TABLE BCO ADD SUFBCO CHAR(3)")
        Datos.Sql(MiVer, "", False, True)
        ' Gives every existing BCO row the value '000' in the new column, which fills the CHAR(3)
        ' width just added.
        Datos.Sql("UPDATE BCO SET SUFBCO = '000'", "", False, True)
        ' Changes only the NOMPAR text of the PAR row whose CODPAR is AMP; other columns of that
        ' row are not touched, and a missing row raises no error.
        Datos.Sql("UPDATE PAR SET NOMPAR = 'Ampliación en enlace contable' WHERE CODPAR = 'AMP'", "", False, True)
        MiVersion = ImpTxt
        Datos.Sql("UPDATE VERSION SET VER = '" & ImpTxt & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & ImpTxt & " actualizada"
        Application.DoEvents()
    End Sub

    Public Sub Version_233_234()
        Dim ImpTxt As String
        Dim MasUni As Double
        MasUni = CInt(Val(Mid(MiVersion, 3, 3)) + 1)
        ImpTxt = Mid(MiVersion, 1, 2) & Format(MasUni, "000")
        Dim MiVer As String
        Dim BBDD_Local As Boolean
        Dim Mostrarmsgerror As Boolean
        Datos.Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & ImpTxt & "(" & Comun_Publico.Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Comun_Publico.Glo_Catalogo & ")" & " Actualizando versión " & MiVersion & " a " & ImpTxt & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then
            On Error Resume Next
        End If
        ' A single-character PRO column added without a backfill, so existing rows hold NULL until
        ' other code writes it.
        MiVer = Arregla_Sql("ALTER TABLE PRO ADD TIPIPRO CHAR(1)")
        Datos.Sql(MiVer, "", False, True)
        MiVersion = ImpTxt
        Datos.Sql("UPDATE VERSION SET VER = '" & ImpTxt & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & ImpTxt & " actualizada"
        Application.DoEvents()
    End Sub

    Public Sub Version_232_233()
        Dim ImpTxt As String
        Dim MasUni As Double
        MasUni = CInt(Val(Mid(MiVersion, 3, 3)) + 1)
        ImpTxt = Mid(MiVersion, 1, 2) & Format(MasUni, "000")
        Dim MiVer As String
        Dim BBDD_Local As Boolean
        Dim Mostrarmsgerror As Boolean
        Datos.Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & ImpTxt & "(" & Comun_Publico.Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Comun_Publico.Glo_Catalogo & ")" & " Actualizando versión " & MiVersion & " a " & ImpTxt & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then
            On Error Resume Next
        End If
        ' Like BDEPRO in Version_229_230, this PRO column gets no backfill, so existing rows keep
        ' it NULL.
        MiVer = Arregla_Sql("ALTER TABLE PRO ADD BCEPRO VARCHAR(40)")
        Datos.Sql(MiVer, "", False, True)
        MiVersion = ImpTxt
        Datos.Sql("UPDATE VERSION SET VER = '" & ImpTxt & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & ImpTxt & " actualizada"
        Application.DoEvents()
    End Sub

    Public Sub Version_231_232()
        Dim ImpTxt As String
        Dim MasUni As Double
        MasUni = CInt(Val(Mid(MiVersion, 3, 3)) + 1)
        ImpTxt = Mid(MiVersion, 1, 2) & Format(MasUni, "000")
        Dim MiVer As String
        Dim BBDD_Local As Boolean
        Dim Mostrarmsgerror As Boolean
        Datos.Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & ImpTxt & "(" & Comun_Publico.Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Comun_Publico.Glo_Catalogo & ")" & " Actualizando versión " & MiVersion & " a " & ImpTxt & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then
            On Error Resume Next
        End If
        ' Adds twenty INT columns, A01DDCTC to A20DDCTC, each in its own statement. With Resume
        ' Next active, columns already present are passed over and the missing ones are still
        ' added. Without it, the first failure stops the rest and the version is not advanced.
        MiVer = Arregla_Sql("ALTER TABLE DDCTC ADD A01DDCTC INT")
        Datos.Sql(MiVer, "", False, True)
        MiVer = Arregla_Sql("ALTER TABLE DDCTC ADD A02DDCTC INT")
        Datos.Sql(MiVer, "", False, True)
        MiVer = Arregla_Sql("ALTER TABLE DDCTC ADD A03DDCTC INT")
        Datos.Sql(MiVer, "", False, True)
        MiVer = Arregla_Sql("ALTER TABLE DDCTC ADD A04DDCTC INT")
        Datos.Sql(MiVer, "", False, True)
        MiVer = Arregla_Sql("ALTER TABLE DDCTC ADD A05DDCTC INT")
        Datos.Sql(MiVer, "", False, True)
        MiVer = Arregla_Sql("ALTER TABLE DDCTC ADD A06DDCTC INT")
        Datos.Sql(MiVer, "", False, True)
        MiVer = Arregla_Sql("ALTER TABLE DDCTC ADD A07DDCTC INT")
        Datos.Sql(MiVer, "", False, True)
        MiVer = Arregla_Sql("ALTER TABLE DDCTC ADD A08DDCTC INT")
        Datos.Sql(MiVer, "", False, True)
        MiVer = Arregla_Sql("ALTER TABLE DDCTC ADD A09DDCTC INT")
        Datos.Sql(MiVer, "", False, True)
        MiVer = Arregla_Sql("ALTER TABLE DDCTC ADD A10DDCTC INT")
        Datos.Sql(MiVer, "", False, True)
        MiVer = Arregla_Sql("ALTER TABLE DDCTC ADD A11DDCTC INT")
        Datos.Sql(MiVer, "", False, True)
        MiVer = Arregla_Sql("ALTER TABLE DDCTC ADD A12DDCTC INT")
        Datos.Sql(MiVer, "", False, True)
        MiVer = Arregla_Sql("ALTER TABLE DDCTC ADD A13DDCTC INT")
        Datos.Sql(MiVer, "", False, True)
        MiVer = Arregla_Sql("ALTER TABLE DDCTC ADD A14DDCTC INT")
        Datos.Sql(MiVer, "", False, True)
        MiVer = Arregla_Sql("ALTER TABLE DDCTC ADD A15DDCTC INT")
        Datos.Sql(MiVer, "", False, True)
        MiVer = Arregla_Sql("ALTER TABLE DDCTC ADD A16DDCTC INT")
        Datos.Sql(MiVer, "", False, True)
        MiVer = Arregla_Sql("ALTER TABLE DDCTC ADD A17DDCTC INT")
        Datos.Sql(MiVer, "", False, True)
        MiVer = Arregla_Sql("ALTER TABLE DDCTC ADD A18DDCTC INT")
        Datos.Sql(MiVer, "", False, True)
        MiVer = Arregla_Sql("ALTER TABLE DDCTC ADD A19DDCTC INT")
        Datos.Sql(MiVer, "", False, True)
        MiVer = Arregla_Sql("ALTER TABLE DDCTC ADD A20DDCTC INT")
        Datos.Sql(MiVer, "", False, True)
        MiVersion = ImpTxt
        Datos.Sql("UPDATE VERSION SET VER = '" & ImpTxt & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & ImpTxt & " actualizada"
        Application.DoEvents()
    End Sub

    Public Sub Version_230_231()
        Dim ImpTxt As String
        Dim MasUni As Double
        MasUni = CInt(Val(Mid(MiVersion, 3, 3)) + 1)
        ImpTxt = Mid(MiVersion, 1, 2) & Format(MasUni, "000")
        Dim MiVer As String
        Dim BBDD_Local As Boolean
        Dim Mostrarmsgerror As Boolean
        Datos.Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & ImpTxt & "(" & Comun_Publico.Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Comun_Publico.Glo_Catalogo & ")" & " Actualizando versión " & MiVersion & " a " & ImpTxt & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then
            On Error Resume Next
        End If
        ' Three single-character CFP columns, one statement each, under the same error rule as the
        ' other multi-column steps; none of them is backfilled.
        MiVer = Arregla_Sql("ALTER TABLE CFP ADD IVA1CFP CHAR(1)")
        Datos.Sql(MiVer, "", False, True)
        MiVer = Arregla_Sql("ALTER TABLE CFP ADD IVA2CFP CHAR(1)")
        Datos.Sql(MiVer, "", False, True)
        MiVer = Arregla_Sql("ALTER TABLE CFP ADD IVA3CFP CHAR(1)")
        Datos.Sql(MiVer, "", False, True)

        MiVersion = ImpTxt
        Datos.Sql("UPDATE VERSION SET VER = '" & ImpTxt & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & ImpTxt & " actualizada"
        Application.DoEvents()
    End Sub

    Public Sub Version_229_230()
        Dim ImpTxt As String
        Dim MasUni As Double
        ' Earliest step in this set: from "02229", Mid gives "229", MasUni becomes 230 and the
        ' target is "02230".
        MasUni = CInt(Val(Mid(MiVersion, 3, 3)) + 1)
        ImpTxt = Mid(MiVersion, 1, 2) & Format(MasUni, "000")
        Dim MiVer As String
        Dim BBDD_Local As Boolean
        Dim Mostrarmsgerror As Boolean
        Datos.Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & ImpTxt & "(" & Comun_Publico.Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Comun_Publico.Glo_Catalogo & ")" & " Actualizando versión " & MiVersion & " a " & ImpTxt & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then
            On Error Resume Next
        End If
        ' Adds BDEPRO as VARCHAR(12), while Version_232_233 later adds BCEPRO to the same table as
        ' VARCHAR(40). Each runs as its own ALTER.
        MiVer = Arregla_Sql("ALTER TABLE PRO ADD BDEPRO VARCHAR(12)")
        Datos.Sql(MiVer, "", False, True)

        ' As in every step, MiVersion changes here before the table write, which the next method
        ' relies on to compute "02231".
        MiVersion = ImpTxt
        Datos.Sql("UPDATE VERSION SET VER = '" & ImpTxt & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & ImpTxt & " actualizada"
        Application.DoEvents()
    End Sub

#End Region

End Class
