' Upgrades the database schema one version step at a time. Each Version_ method works out the next
' version from the shared MiVersion and writes it to the VERSION table with an 'X' prefix while it
' runs. It then logs through Depura and shows progress on the Abriendo label. Next it applies its
' schema or data changes through Sql, and finally stores the new number in both MiVersion and
' VERSION. Because each step reads the MiVersion left by the one before it, the steps only chain
' correctly when run in ascending order.
Imports System.Data.Odbc
Imports System.Windows.Forms

Partial Public Class FR_INICIO
    Inherits System.Windows.Forms.Form

#Region "VERSIONES"
    ''' <summary>
    ''' Creates four configuration tables (CFGTRA, CFGTAR, CFGLIS, CFGRAM) and CFGPRE, and seeds
    ''' CFGRAM with default rows for the ADMIN user.
    ''' </summary>
    Sub Version_14_15()
        Dim mivtxt As String
        ' Characters 3 to 5 of MiVersion hold the step counter. For example, "01014" gives Mid =
        ' "014", Val = 14, miv = 15 and mivtxt = "01015", so the first two characters are kept as
        ' they are. If the counter is not numeric, Val returns 0 and miv becomes 1.
        Dim miv As Integer = Val(Mid(MiVersion, 3, 3)) + 1
        mivtxt = Mid(MiVersion, 1, 2) & Format(miv, "000")
        ' The stored version keeps this 'X' prefix until the final UPDATE near the end of the
        ' method. If the step stops partway, the table is left with the X-marked value instead of
        ' either version number.
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")
        Call Depura("Actualizando versión " & MiVersion & " a " & mivtxt & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & mivtxt & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        ' Lets the label and cursor repaint before the long run of SQL statements blocks the UI
        ' thread.
        Application.DoEvents()

        ' Only when Iniciando7 is set are failing statements skipped. Otherwise the first error
        ' leaves the method, and the version stays X-marked.
        If Iniciando7 Then On Error Resume Next
        'Tablas Configuraciones
        '1
        Sql("CREATE TABLE CFGTRA")
        ' Columns are added one ALTER at a time. When errors are skipped, a failing addition (for
        ' example, a column that already exists) does not stop the others, so a repeated run can
        ' still fill in missing columns.
        Sql("ALTER TABLE CFGTRA ADD CODCFGTRA CHAR(15)")
        Sql("ALTER TABLE CFGTRA ADD DESCFGTRA MEMO")
        Sql("ALTER TABLE CFGTRA ADD EN1CFGTRA MEMO")
        Sql("ALTER TABLE CFGTRA ADD EN2CFGTRA MEMO")
        Sql("ALTER TABLE CFGTRA ADD EN3CFGTRA MEMO")
        Sql("ALTER TABLE CFGTRA ADD SA1CFGTRA MEMO")
        Sql("ALTER TABLE CFGTRA ADD SA2CFGTRA MEMO")
        Sql("ALTER TABLE CFGTRA ADD SA3CFGTRA MEMO")
        Sql("ALTER TABLE CFGTRA ADD NCACFGTRA MEMO")
        Sql("ALTER TABLE CFGTRA ADD AAGCFGTRA MEMO")
        Sql("ALTER TABLE CFGTRA ADD ADGCFGTRA MEMO")
        Sql("ALTER TABLE CFGTRA ADD GRACFGTRA CHAR(1)")
        ' Enforces one CFGTRA row per CODCFGTRA code.
        Sql("CREATE UNIQUE INDEX [I_CFGTRA] ON [CFGTRA]([CODCFGTRA])")
        '2
        Sql("CREATE TABLE CFGTAR")
        Sql("ALTER TABLE CFGTAR ADD USUCFGTAR CHAR(10)")
        Sql("ALTER TABLE CFGTAR ADD NOMCFGTAR CHAR(35)")
        Sql("ALTER TABLE CFGTAR ADD ACCCFGTAR MEMO")
        Sql("ALTER TABLE CFGTAR ADD SEMCFGTAR CHAR(1)")
        Sql("ALTER TABLE CFGTAR ADD FEICFGTAR DATE")
        Sql("ALTER TABLE CFGTAR ADD FEFCFGTAR DATE")
        Sql("ALTER TABLE CFGTAR ADD CONCFGTAR DECIMAL")
        Sql("ALTER TABLE CFGTAR ADD DIACFGTAR INTEGER")
        Sql("ALTER TABLE CFGTAR ADD FULCFGTAR DATE")
        Sql("ALTER TABLE CFGTAR ADD HULCFGTAR DECIMAL")
        Sql("ALTER TABLE CFGTAR ADD HINCFGTAR DECIMAL")
        Sql("ALTER TABLE CFGTAR ADD HFICFGTAR DECIMAL")
        Sql("ALTER TABLE CFGTAR ADD CADCFGTAR DECIMAL")
        Sql("ALTER TABLE CFGTAR ADD ACTCFGTAR CHAR(1)")
        Sql("ALTER TABLE CFGTAR ADD PRGCFGTAR MEMO")
        ' Each user may hold each CFGTAR name only once, because the key is the USUCFGTAR plus
        ' NOMCFGTAR pair.
        Sql("CREATE UNIQUE INDEX [I_CFGTAR] ON [CFGTAR]([USUCFGTAR],[NOMCFGTAR])")
        '3
        Sql("CREATE TABLE CFGLIS")
        Sql("ALTER TABLE CFGLIS ADD USUCFGLIS CHAR(10)")
        Sql("ALTER TABLE CFGLIS ADD NOMCFGLIS CHAR(35)")
        Sql("ALTER TABLE CFGLIS ADD DESCFGLIS CHAR(35)")
        Sql("ALTER TABLE CFGLIS ADD IMPCFGLIS CHAR(35)")
        Sql("ALTER TABLE CFGLIS ADD COPCFGLIS INTEGER")
        Sql("ALTER TABLE CFGLIS ADD POICFGLIS CHAR(1)")
        ' Each user may hold each CFGLIS name only once, through the same user-plus-name key used
        ' for CFGTAR.
        Sql("CREATE UNIQUE INDEX [I_CFGLIS] ON [CFGLIS]([USUCFGLIS],[NOMCFGLIS])")
        '4
        Sql("CREATE TABLE CFGRAM")
        Sql("ALTER TABLE CFGRAM ADD USUCFGRAM CHAR(10)")
        Sql("ALTER TABLE CFGRAM ADD FICCFGRAM CHAR(10)")
        Sql("ALTER TABLE CFGRAM ADD SELCFGRAM MEMO")
        Sql("ALTER TABLE CFGRAM ADD CONCFGRAM MEMO")
        Sql("ALTER TABLE CFGRAM ADD CARCFGRAM CHAR(1)")
        ' Created before the inserts below, so a repeated insert for the same user and FICCFGRAM
        ' code is rejected. When errors are skipped, a rerun leaves the existing rows unchanged.
        Sql("CREATE UNIQUE INDEX [I_CFGRAM] ON [CFGRAM]([USUCFGRAM],[FICCFGRAM])")

        ' Shared column list for the seed rows. Each row gives a code, either a pipe-separated
        ' field list or '*' in place of one, a condition string and a one-character flag. Unlike
        ' the DDL above, these inserts also pass Genera_Cnn to Sql.
        Dim oraminsert As String = "INSERT INTO CFGRAM (USUCFGRAM, FICCFGRAM, SELCFGRAM, CONCFGRAM, CARCFGRAM) VALUES "
        Sql(oraminsert & "('ADMIN','AGE','CODAGE|NOMAGE',' ','S')", Genera_Cnn)
        Sql(oraminsert & "('ADMIN','ALM','CODALM|NOMALM',' ','S')", Genera_Cnn)
        ' The ART row is the only one seeded with 'N' in CARCFGRAM; every other row uses 'S'.
        Sql(oraminsert & "('ADMIN','ART','CODART|DESART|EANART|CO1ART|LINART|UPCART|UNCART|UNPART|UNMART|PROART|FAMART|DT1ART|PV1ART|PV2ART|PV3ART|PV4ART|LC1ART|LC2ART|LC3ART|LC4ART|LT1ART|LT2ART|LT3ART|LT4ART',' ','N')", Genera_Cnn)
        Sql(oraminsert & "('ADMIN','BCO','CODBCO|NOMBCO',' ','S')", Genera_Cnn)
        Sql(oraminsert & "('ADMIN','CAD','CODCAD|NOMCAD',' ','S')", Genera_Cnn)
        Sql(oraminsert & "('ADMIN','CLA','*',' ','S')", Genera_Cnn)
        Sql(oraminsert & "('ADMIN','CLF','FAMCLF|CLICLF|DT1CLF|DT2CLF|DT3CLF',' ','S')", Genera_Cnn)
        Sql(oraminsert & "('ADMIN','CLI','*',' ','S')", Genera_Cnn)
        ' The CLN row has a real condition, an SQL expression over its own columns. Every other
        ' row has a single space, apart from PRM, which follows the same pattern.
        Sql(oraminsert & "('ADMIN','CLN','ARTCLN|CLICLN|DT1CLN|DT2CLN|DT3CLN|NETCLN|PRECLN|FEICLN|FEFCLN','NETCLN <> 0 OR DT1CLN <> 0 OR DT2CLN <> 0 OR DT3CLN <> 0','S')", Genera_Cnn)
        Sql(oraminsert & "('ADMIN','CLR','*',' ','S')", Genera_Cnn)
        Sql(oraminsert & "('ADMIN','CPO','*',' ','S')", Genera_Cnn)
        Sql(oraminsert & "('ADMIN','CPT','*',' ','S')", Genera_Cnn)
        Sql(oraminsert & "('ADMIN','DEL','*',' ','S')", Genera_Cnn)
        Sql(oraminsert & "('ADMIN','ENT','*',' ','S')", Genera_Cnn)
        Sql(oraminsert & "('ADMIN','ENV','*',' ','S')", Genera_Cnn)
        Sql(oraminsert & "('ADMIN','FA1','*',' ','S')", Genera_Cnn)
        Sql(oraminsert & "('ADMIN','FA2','*',' ','S')", Genera_Cnn)
        Sql(oraminsert & "('ADMIN','FA3','*',' ','S')", Genera_Cnn)
        Sql(oraminsert & "('ADMIN','FA4','*',' ','S')", Genera_Cnn)
        Sql(oraminsert & "('ADMIN','FA5','*',' ','S')", Genera_Cnn)
        Sql(oraminsert & "('ADMIN','FA6','*',' ','S')", Genera_Cnn)
        Sql(oraminsert & "('ADMIN','FAM','*',' ','S')", Genera_Cnn)
        Sql(oraminsert & "('ADMIN','FPA','*',' ','S')", Genera_Cnn)
        Sql(oraminsert & "('ADMIN','MAE','CLVMAE|NOMMAE|CIFMAE',' ','S')", Genera_Cnn)
        Sql(oraminsert & "('ADMIN','MON','*',' ','S')", Genera_Cnn)
        Sql(oraminsert & "('ADMIN','OPE','*',' ','S')", Genera_Cnn)
        Sql(oraminsert & "('ADMIN','PAL','*',' ','S')", Genera_Cnn)
        Sql(oraminsert & "('ADMIN','PCL','*',' ','S')", Genera_Cnn)
        Sql(oraminsert & "('ADMIN','PPL','*',' ','S')", Genera_Cnn)
        Sql(oraminsert & "('ADMIN','PRF','FAMPRF|PROPRF|DT1PRF|DT2PRF|DT3PRF',' ','S')", Genera_Cnn)
        ' Mirrors the CLN row on the PRM columns, and its condition also tests PREPRM.
        Sql(oraminsert & "('ADMIN','PRM','ARTPRM|PROPRM|DT1PRM|DT2PRM|DT3PRM|NETPRM|PREPRM|FEIPRM|FEFPRM','PREPRM <> 0 OR NETPRM <> 0 OR DT1PRM <> 0 OR DT2PRM <> 0 OR DT3PRM <> 0','S')", Genera_Cnn)
        Sql(oraminsert & "('ADMIN','PRO','*',' ','S')", Genera_Cnn)
        Sql(oraminsert & "('ADMIN','RUT','*',' ','S')", Genera_Cnn)
        Sql(oraminsert & "('ADMIN','SEC','*',' ','S')", Genera_Cnn)
        Sql(oraminsert & "('ADMIN','SUB','*',' ','S')", Genera_Cnn)
        Sql(oraminsert & "('ADMIN','SUC','*',' ','S')", Genera_Cnn)
        Sql(oraminsert & "('ADMIN','TAL','*',' ','S')", Genera_Cnn)
        Sql(oraminsert & "('ADMIN','USU','*',' ','S')", Genera_Cnn)
        Sql(oraminsert & "('ADMIN','ZON','*',' ','S')", Genera_Cnn)

        '5
        Sql("CREATE TABLE CFGPRE")
        Sql("ALTER TABLE CFGPRE ADD USUCFGPRE CHAR(8)")
        Sql("ALTER TABLE CFGPRE ADD CLACFGPRE CHAR(35)")
        Sql("ALTER TABLE CFGPRE ADD VALCFGPRE MEMO")
        ' Gives CFGPRE one value per user and key name.
        Sql("CREATE UNIQUE INDEX [I_CFGPRE] ON [CFGPRE]([USUCFGPRE],[CLACFGPRE])")

        ' The in-memory version is advanced before the stored one, so later steps in the same run
        ' compute from the new number.
        MiVersion = mivtxt
        ' Overwrites the X-marked value, marking this step as complete.
        Sql("UPDATE VERSION SET VER = '" & mivtxt & "'")
        Abriendo.Text = "Nueva versión " & mivtxt & " actualizada"
        Application.DoEvents()
    End Sub
    Sub Version_13_14()
        Dim mivtxt As String
        Dim miv As Integer = Val(Mid(MiVersion, 3, 3)) + 1
        mivtxt = Mid(MiVersion, 1, 2) & Format(miv, "000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")
        Call Depura("Actualizando versión " & MiVersion & " a " & mivtxt & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & mivtxt & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then On Error Resume Next
        ' ACUCLN is added only when Empresa("LAVAN") is true. Other databases still advance their
        ' version number without the column.
        If Empresa("LAVAN") Then
            Sql("ALTER TABLE CLN ADD ACUCLN DOUBLE")
        End If

        MiVersion = mivtxt
        Sql("UPDATE VERSION SET VER = '" & mivtxt & "'")
        Abriendo.Text = "Nueva versión " & mivtxt & " actualizada"
        Application.DoEvents()
    End Sub
    Sub Version_12_13()
        Dim mivtxt As String
        Dim miv As Integer = Val(Mid(MiVersion, 3, 3)) + 1
        mivtxt = Mid(MiVersion, 1, 2) & Format(miv, "000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")
        Call Depura("Actualizando versión " & MiVersion & " a " & mivtxt & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & mivtxt & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then On Error Resume Next
        ' Replaces the FAXTRA column that Version_11_12 added with FAXOPE. This code copies no
        ' values from the dropped column.
        Sql("ALTER TABLE OPE DROP COLUMN FAXTRA")
        Sql("ALTER TABLE OPE ADD FAXOPE CHAR(15)")

        MiVersion = mivtxt
        Sql("UPDATE VERSION SET VER = '" & mivtxt & "'")
        Abriendo.Text = "Nueva versión " & mivtxt & " actualizada"
        Application.DoEvents()
    End Sub
    Sub Version_11_12()
        Dim mivtxt As String
        Dim miv As Integer = Val(Mid(MiVersion, 3, 3)) + 1
        mivtxt = Mid(MiVersion, 1, 2) & Format(miv, "000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")
        Call Depura("Actualizando versión " & MiVersion & " a " & mivtxt & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & mivtxt & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then On Error Resume Next
        ' Both OPE columns are added independently. FAXTRA is dropped again by Version_12_13.
        Sql("ALTER TABLE OPE ADD AVIOPE MEMO")
        Sql("ALTER TABLE OPE ADD FAXTRA CHAR(15)")

        MiVersion = mivtxt
        Sql("UPDATE VERSION SET VER = '" & mivtxt & "'")
        Abriendo.Text = "Nueva versión " & mivtxt & " actualizada"
        Application.DoEvents()
    End Sub
    Sub Version_10_11()
        Dim mivtxt As String
        Dim miv As Integer = Val(Mid(MiVersion, 3, 3)) + 1
        mivtxt = Mid(MiVersion, 1, 2) & Format(miv, "000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")
        Call Depura("Actualizando versión " & MiVersion & " a " & mivtxt & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & mivtxt & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        ' This step changes no schema and only moves the version number forward.
        If Iniciando7 Then On Error Resume Next
        MiVersion = mivtxt
        Sql("UPDATE VERSION SET VER = '" & mivtxt & "'")
        Abriendo.Text = "Nueva versión " & mivtxt & " actualizada"
        Application.DoEvents()
    End Sub
    Sub Version_09_10()
        Dim mivtxt As String
        Dim miv As Integer = Val(Mid(MiVersion, 3, 3)) + 1
        mivtxt = Mid(MiVersion, 1, 2) & Format(miv, "000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")
        ' Unlike the later steps, this one has no On Error line and sets no label text or cursor
        ' before its work. An error in Nuevo_Par therefore leaves the method with the version
        ' still X-marked.
        Call Depura("Actualizando versión " & MiVersion & " a " & mivtxt & "(" & Glo_Catalogo & ")")

        ' For LAVAN databases only, Nuevo_Par is called with the key LAVAFECMIN, the starting date
        ' string 01/01/1990 and a description.
        If Empresa("LAVAN") Then Nuevo_Par("LAVAFECMIN", "01/01/1990", "Última fecha cálculo mínimo")

        MiVersion = mivtxt
        ' Completes the step by replacing the X-marked value, as every other step does.
        Sql("UPDATE VERSION SET VER = '" & mivtxt & "'")
        Abriendo.Text = "Nueva versión " & mivtxt & " actualizada"
        Application.DoEvents()
    End Sub


#End Region

End Class
