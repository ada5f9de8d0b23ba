' Brings the database schema forward one version step at a time, with the schema routines adding
' configuration tables, their columns, unique indexes and, in one step, seed rows. Every routine
' reads the shared MiVersion, derives the next version from it, logs the change with Depura, and
' ends by storing the new value both in MiVersion and in the VERSION table. Because of that, each
' call starts from the version the previous call left in MiVersion. Version_14_15 and
' Version_23_24 first write the current version with an X prefix, and that marker stays in VERSION
' until their last statement replaces it. All SQL goes through Datos.Sql.
Imports System.Console
Imports System.Data.OleDb
Imports System.Data.Odbc
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports DocumentFormat.OpenXml.Office2010.Excel

Module Comun_Publico
    ''' <summary>
    ''' Catalog name; the routines here only read it, to add it to the log line.
    ''' </summary>
    Public Glo_Catalogo As String
    ''' <summary>
    ''' Current version, read as a two-character prefix followed by a three-digit number, for
    ''' example "01014". Each Version_ routine reads it and then overwrites it with the next value.
    ''' </summary>
    Public MiVersion As String
    ''' <summary>
    ''' When True, the two schema routines switch to On Error Resume Next after logging, so a
    ''' failing statement is skipped and the rest still run. When False, the first error leaves the
    ''' routine.
    ''' </summary>
    Public Iniciando7 As Boolean

    Sub Version_14_15()
        Dim MiNewVersion As String
        Dim X As Integer, Sql As String, Rs As String
        ' Takes characters 3 to 5 as the number and adds one. For "01014", Mid gives "014", Val
        ' gives 14, and X becomes 15.
        X = Val(Mid(MiVersion, 3, 3)) + 1
        ' Keeps the two-character prefix and pads the number to at least three digits, so 15
        ' becomes "01015". From 999 the result is 1000, and the new string grows to six
        ' characters.
        MiNewVersion = Mid(MiVersion, 1, 2) & Format(X, "000")
        ' Marks the stored version with a leading X before any change. The marker stays in VERSION
        ' until the UPDATE at the end, so a run that stops part way leaves the X-prefixed value
        ' behind.
        Sql = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Call Datos.Sql(Sql, "", False, True)
        Call Depura("Actualizando versión " & MiVersion & " a " & MiNewVersion & "(" & Glo_Catalogo & ")", False)
        ' Error skipping starts only here, so the marker UPDATE and the log call above are not
        ' covered by it.
        If Iniciando7 Then On Error Resume Next
        ' The table is created with no columns and each column is added by its own ALTER. With
        ' errors skipped, a column that already exists fails alone while the missing ones are
        ' still added.
        Sql = "CREATE TABLE CFGTRA"
        Call Datos.Sql(Sql, "", False, True)
        Sql = "ALTER TABLE CFGTRA ADD CODCFGTRA CHAR(15)"
        Call Datos.Sql(Sql, "", False, True)
        Sql = "ALTER TABLE CFGTRA ADD DESCFGTRA MEMO"
        Call Datos.Sql(Sql, "", False, True)
        Sql = "ALTER TABLE CFGTRA ADD EN1CFGTRA MEMO"
        Call Datos.Sql(Sql, "", False, True)
        Sql = "ALTER TABLE CFGTRA ADD EN2CFGTRA MEMO"
        Call Datos.Sql(Sql, "", False, True)
        Sql = "ALTER TABLE CFGTRA ADD EN3CFGTRA MEMO"
        Call Datos.Sql(Sql, "", False, True)
        Sql = "ALTER TABLE CFGTRA ADD SA1CFGTRA MEMO"
        Call Datos.Sql(Sql, "", False, True)
        Sql = "ALTER TABLE CFGTRA ADD SA2CFGTRA MEMO"
        Call Datos.Sql(Sql, "", False, True)
        Sql = "ALTER TABLE CFGTRA ADD SA3CFGTRA MEMO"
        Call Datos.Sql(Sql, "", False, True)
        Sql = "ALTER TABLE CFGTRA ADD NCACFGTRA MEMO"
        Call Datos.Sql(Sql, "", False, True)
        Sql = "ALTER TABLE CFGTRA ADD AAGCFGTRA MEMO"
        Call Datos.Sql(Sql, "", False, True)
        Sql = "ALTER TABLE CFGTRA ADD ADGCFGTRA MEMO"
        Call Datos.Sql(Sql, "", False, True)
        Sql = "ALTER TABLE CFGTRA ADD GRACFGTRA CHAR(1)"
        Call Datos.Sql(Sql, "", False, True)
        ' Built after the columns it covers, it allows one row per CODCFGTRA.
        Sql = "CREATE UNIQUE INDEX [I_CFGTRA] ON [CFGTRA]([CODCFGTRA])"
        Call Datos.Sql(Sql, "", False, True)
        Sql = "CREATE TABLE CFGTAR"
        Call Datos.Sql(Sql, "", False, True)
        Sql = "ALTER TABLE CFGTAR ADD USUCFGTAR CHAR(10)"
        Call Datos.Sql(Sql, "", False, True)
        Sql = "ALTER TABLE CFGTAR ADD NOMCFGTAR CHAR(35)"
        Call Datos.Sql(Sql, "", False, True)
        Sql = "ALTER TABLE CFGTAR ADD ACCCFGTAR MEMO"
        Call Datos.Sql(Sql, "", False, True)
        Sql = "ALTER TABLE CFGTAR ADD SEMCFGTAR CHAR(1)"
        Call Datos.Sql(Sql, "", False, True)
        Sql = "ALTER TABLE CFGTAR ADD FEICFGTAR DATE"
        Call Datos.Sql(Sql, "", False, True)
        Sql = "ALTER TABLE CFGTAR ADD FEFCFGTAR DATE"
        Call Datos.Sql(Sql, "", False, True)
        Sql = "ALTER TABLE CFGTAR ADD CONCFGTAR DECIMAL"
        Call Datos.Sql(Sql, "", False, True)
        Sql = "ALTER TABLE CFGTAR ADD DIACFGTAR INTEGER"
        Call Datos.Sql(Sql, "", False, True)
        Sql = "ALTER TABLE CFGTAR ADD FULCFGTAR DATE"
        Call Datos.Sql(Sql, "", False, True)
        Sql = "ALTER TABLE CFGTAR ADD HULCFGTAR DECIMAL"
        Call Datos.Sql(Sql, "", False, True)
        Sql = "ALTER TABLE CFGTAR ADD HINCFGTAR DECIMAL"
        Call Datos.Sql(Sql, "", False, True)
        Sql = "ALTER TABLE CFGTAR ADD HFICFGTAR DECIMAL"
        Call Datos.Sql(Sql, "", False, True)
        Sql = "ALTER TABLE CFGTAR ADD CADCFGTAR DECIMAL"
        Call Datos.Sql(Sql, "", False, True)
        Sql = "ALTER TABLE CFGTAR ADD ACTCFGTAR CHAR(1)"
        Call Datos.Sql(Sql, "", False, True)
        Sql = "ALTER TABLE CFGTAR ADD PRGCFGTAR MEMO"
        Call Datos.Sql(Sql, "", False, True)
        ' Keyed on user plus name, so each user can hold one row per name.
        Sql = "CREATE UNIQUE INDEX [I_CFGTAR] ON [CFGTAR]([USUCFGTAR],[NOMCFGTAR])"
        Call Datos.Sql(Sql, "", False, True)
        Sql = "CREATE TABLE CFGLIS"
        Call Datos.Sql(Sql, "", False, True)
        Sql = "ALTER TABLE CFGLIS ADD USUCFGLIS CHAR(10)"
        Call Datos.Sql(Sql, "", False, True)
        Sql = "ALTER TABLE CFGLIS ADD NOMCFGLIS CHAR(35)"
        Call Datos.Sql(Sql, "", False, True)
        Sql = "ALTER TABLE CFGLIS ADD DESCFGLIS CHAR(35)"
        Call Datos.Sql(Sql, "", False, True)
        Sql = "ALTER TABLE CFGLIS ADD IMPCFGLIS CHAR(35)"
        Call Datos.Sql(Sql, "", False, True)
        Sql = "ALTER TABLE CFGLIS ADD COPCFGLIS INTEGER"
        Call Datos.Sql(Sql, "", False, True)
        Sql = "ALTER TABLE CFGLIS ADD POICFGLIS CHAR(1)"
        Call Datos.Sql(Sql, "", False, True)
        ' Same user-plus-name key as CFGTAR.
        Sql = "CREATE UNIQUE INDEX [I_CFGLIS] ON [CFGLIS]([USUCFGLIS],[NOMCFGLIS])"
        Call Datos.Sql(Sql, "", False, True)
        Sql = "CREATE TABLE CFGRAM"
        Call Datos.Sql(Sql, "", False, True)
        Sql = "ALTER TABLE CFGRAM ADD USUCFGRAM CHAR(10)"
        Call Datos.Sql(Sql, "", False, True)
        Sql = "ALTER TABLE CFGRAM ADD FICCFGRAM CHAR(10)"
        Call Datos.Sql(Sql, "", False, True)
        Sql = "ALTER TABLE CFGRAM ADD SELCFGRAM MEMO"
        Call Datos.Sql(Sql, "", False, True)
        Sql = "ALTER TABLE CFGRAM ADD CONCFGRAM MEMO"
        Call Datos.Sql(Sql, "", False, True)
        Sql = "ALTER TABLE CFGRAM ADD CARCFGRAM CHAR(1)"
        Call Datos.Sql(Sql, "", False, True)
        ' Allows one row per user and file code. A second row with the same pair would be rejected
        ' wherever this index is in place.
        Sql = "CREATE UNIQUE INDEX [I_CFGRAM] ON [CFGRAM]([USUCFGRAM],[FICCFGRAM])"
        Call Datos.Sql(Sql, "", False, True)
        ' Rs holds only the shared INSERT prefix. Each row below is appended to it and sent as its
        ' own statement, so when errors are skipped a rejected row does not stop the rows after
        ' it.
        Rs = "INSERT INTO CFGRAM (USUCFGRAM, FICCFGRAM, SELCFGRAM, CONCFGRAM, CARCFGRAM) VALUES "
        ' The seed rows are sent with a connection built by Genera_Cnn for BRALETRO.MDB, unlike the
        ' table changes above. SELCFGRAM is a "|" separated column list, or a single "*".
        ' CONCFGRAM is a single space where no condition is given.
        Sql = Rs & "('ADMIN','AGE','CODAGE|NOMAGE',' ','S')"
        Call Datos.Sql(Sql, Genera_Cnn("BRALETRO.MDB", ""), False, True)
        Sql = Rs & "('ADMIN','ALM','CODALM|NOMALM',' ','S')"
        Call Datos.Sql(Sql, Genera_Cnn("BRALETRO.MDB", ""), False, True)
        ' This is the only seed row with CARCFGRAM 'N'. Its column list continues on the next line
        ' and is joined into one string.
        Sql = Rs & "('ADMIN','ART','CODART|DESART|EANART|CO1ART|LINART|UPCART|UNCART|UNPART|UNMART|PROART|FAMART|DT1ART|PV1ART|" &
                   "PV2ART|PV3ART|PV4ART|LC1ART|LC2ART|LC3ART|LC4ART|LT1ART|LT2ART|LT3ART|LT4ART',' ','N')"
        Call Datos.Sql(Sql, Genera_Cnn("BRALETRO.MDB", ""), False, True)
        Sql = Rs & "('ADMIN','BCO','CODBCO|NOMBCO',' ','S')"
        Call Datos.Sql(Sql, Genera_Cnn("BRALETRO.MDB", ""), False, True)
        Sql = Rs & "('ADMIN','CAD','CODCAD|NOMCAD',' ','S')"
        Call Datos.Sql(Sql, Genera_Cnn("BRALETRO.MDB", ""), False, True)
        Sql = Rs & "('ADMIN','CLA','*',' ','S')"
        Call Datos.Sql(Sql, Genera_Cnn("BRALETRO.MDB", ""), False, True)
        Sql = Rs & "('ADMIN','CLF','FAMCLF|CLICLF|DT1CLF|DT2CLF|DT3CLF',' ','S')"
        Call Datos.Sql(Sql, Genera_Cnn("BRALETRO.MDB", ""), False, True)
        Sql = Rs & "('ADMIN','CLI','*',' ','S')"
        Call Datos.Sql(Sql, Genera_Cnn("BRALETRO.MDB", ""), False, True)
        ' This is one of the two seed rows with a real condition: it keeps only rows where NETCLN
        ' or one of DT1CLN to DT3CLN is non-zero.
        Sql = Rs & "('ADMIN','CLN','ARTCLN|CLICLN|DT1CLN|DT2CLN|DT3CLN|NETCLN|PRECLN|FEICLN|FEFCLN','NETCLN <> 0 OR DT1CLN <> 0 OR DT2CLN <> 0 OR DT3CLN <> 0','S')"
        Call Datos.Sql(Sql, Genera_Cnn("BRALETRO.MDB", ""), False, True)
        Sql = Rs & "('ADMIN','CLR','*',' ','S')"
        Call Datos.Sql(Sql, Genera_Cnn("BRALETRO.MDB", ""), False, True)
        Sql = Rs & "('ADMIN','CPO','*',' ','S')"
        Call Datos.Sql(Sql, Genera_Cnn("BRALETRO.MDB", ""), False, True)
        Sql = Rs & "('ADMIN','CPT','*',' ','S')"
        Call Datos.Sql(Sql, Genera_Cnn("BRALETRO.MDB", ""), False, True)
        Sql = Rs & "('ADMIN','DEL','*',' ','S')"
        Call Datos.Sql(Sql, Genera_Cnn("BRALETRO.MDB", ""), False, True)
        Sql = Rs & "('ADMIN','ENT','*',' ','S')"
        Call Datos.Sql(Sql, Genera_Cnn("BRALETRO.MDB", ""), False, True)
        Sql = Rs & "('ADMIN','ENV','*',' ','S')"
        Call Datos.Sql(Sql, Genera_Cnn("BRALETRO.MDB", ""), False, True)
        Sql = Rs & "('ADMIN','FA1','*',' ','S')"
        Call Datos.Sql(Sql, Genera_Cnn("BRALETRO.MDB", ""), False, True)
        Sql = Rs & "('ADMIN','FA2','*',' ','S')"
        Call Datos.Sql(Sql, Genera_Cnn("BRALETRO.MDB", ""), False, True)
        Sql = Rs & "('ADMIN','FA3','*',' ','S')"
        Call Datos.Sql(Sql, Genera_Cnn("BRALETRO.MDB", ""), False, True)
        Sql = Rs & "('ADMIN','FA4','*',' ','S')"
        Call Datos.Sql(Sql, Genera_Cnn("BRALETRO.MDB", ""), False, True)
        Sql = Rs & "('ADMIN','FA5','*',' ','S')"
        Call Datos.Sql(Sql, Genera_Cnn("BRALETRO.MDB", ""), False, True)
        Sql = Rs & "('ADMIN','FA6','*',' ','S')"
        Call Datos.Sql(Sql, Genera_Cnn("BRALETRO.MDB", ""), False, True)
        Sql = Rs & "('ADMIN','FAM','*',' ','S')"
        Call Datos.Sql(Sql, Genera_Cnn("BRALETRO.MDB", ""), False, True)
        Sql = Rs & "('ADMIN','FPA','*',' ','S')"
        Call Datos.Sql(Sql, Genera_Cnn("BRALETRO.MDB", ""), False, True)
        Sql = Rs & "('ADMIN','MAE','CLVMAE|NOMMAE|CIFMAE',' ','S')"
        Call Datos.Sql(Sql, Genera_Cnn("BRALETRO.MDB", ""), False, True)
        Sql = Rs & "('ADMIN','MON','*',' ','S')"
        Call Datos.Sql(Sql, Genera_Cnn("BRALETRO.MDB", ""), False, True)
        Sql = Rs & "('ADMIN','OPE','*',' ','S')"
        Call Datos.Sql(Sql, Genera_Cnn("BRALETRO.MDB", ""), False, True)
        Sql = Rs & "('ADMIN','PAL','*',' ','S')"
        Call Datos.Sql(Sql, Genera_Cnn("BRALETRO.MDB", ""), False, True)
        Sql = Rs & "('ADMIN','PCL','*',' ','S')"
        Call Datos.Sql(Sql, Genera_Cnn("BRALETRO.MDB", ""), False, True)
        Sql = Rs & "('ADMIN','PPL','*',' ','S')"
        Call Datos.Sql(Sql, Genera_Cnn("BRALETRO.MDB", ""), False, True)
        Sql = Rs & "('ADMIN','PRF','FAMPRF|PROPRF|DT1PRF|DT2PRF|DT3PRF',' ','S')"
        Call Datos.Sql(Sql, Genera_Cnn("BRALETRO.MDB", ""), False, True)
        ' The PRM condition also tests PREPRM, while the CLN condition above does not test PRECLN.
        Sql = Rs & "('ADMIN','PRM','ARTPRM|PROPRM|DT1PRM|DT2PRM|DT3PRM|NETPRM|PREPRM|FEIPRM|FEFPRM','PREPRM <> 0 OR NETPRM <> 0 OR DT1PRM <> 0 OR DT2PRM <> 0 OR DT3PRM <> 0','S')"
        Call Datos.Sql(Sql, Genera_Cnn("BRALETRO.MDB", ""), False, True)
        Sql = Rs & "('ADMIN','PRO','*',' ','S')"
        Call Datos.Sql(Sql, Genera_Cnn("BRALETRO.MDB", ""), False, True)
        Sql = Rs & "('ADMIN','RUT','*',' ','S')"
        Call Datos.Sql(Sql, Genera_Cnn("BRALETRO.MDB", ""), False, True)
        Sql = Rs & "('ADMIN','SEC','*',' ','S')"
        Call Datos.Sql(Sql, Genera_Cnn("BRALETRO.MDB", ""), False, True)
        Sql = Rs & "('ADMIN','SUB','*',' ','S')"
        Call Datos.Sql(Sql, Genera_Cnn("BRALETRO.MDB", ""), False, True)
        Sql = Rs & "('ADMIN','SUC','*',' ','S')"
        Call Datos.Sql(Sql, Genera_Cnn("BRALETRO.MDB", ""), False, True)
        Sql = Rs & "('ADMIN','TAL','*',' ','S')"
        Call Datos.Sql(Sql, Genera_Cnn("BRALETRO.MDB", ""), False, True)
        Sql = Rs & "('ADMIN','USU','*',' ','S')"
        Call Datos.Sql(Sql, Genera_Cnn("BRALETRO.MDB", ""), False, True)
        Sql = Rs & "('ADMIN','ZON','*',' ','S')"
        Call Datos.Sql(Sql, Genera_Cnn("BRALETRO.MDB", ""), False, True)
        ' Built after the seed rows, so with errors skipped it is still created when some inserts
        ' fail.
        Sql = "CREATE TABLE CFGPRE"
        Call Datos.Sql(Sql, "", False, True)
        ' The user column is CHAR(8) here, against CHAR(10) in CFGTAR, CFGLIS and CFGRAM and
        ' CHAR(20) in CFGGEN.
        Sql = "ALTER TABLE CFGPRE ADD USUCFGPRE CHAR(8)"
        Call Datos.Sql(Sql, "", False, True)
        Sql = "ALTER TABLE CFGPRE ADD CLACFGPRE CHAR(35)"
        Call Datos.Sql(Sql, "", False, True)
        Sql = "ALTER TABLE CFGPRE ADD VALCFGPRE MEMO"
        Call Datos.Sql(Sql, "", False, True)
        Sql = "CREATE UNIQUE INDEX [I_CFGPRE] ON [CFGPRE]([USUCFGPRE],[CLACFGPRE])"
        Call Datos.Sql(Sql, "", False, True)
        ' MiVersion is advanced before the UPDATE, so with errors skipped it holds the new value
        ' even if storing it fails.
        MiVersion = MiNewVersion
        ' Replaces the X marker with the new version, which closes the step.
        Sql = "UPDATE VERSION SET VER = '" & MiNewVersion & "'"
        Call Datos.Sql(Sql, "", False, True)
    End Sub

    ''' <summary>
    ''' Follows the same sequence as Version_14_15 for a single table: marker, version log, CFGGEN
    ''' created empty and widened column by column, unique index, then the new version.
    ''' </summary>
    Sub Version_23_24()
        Dim MiNewVersion As String
        Dim X As Integer, Sql As String
        ' Derived the same way as in Version_14_15, so "01023" gives "01024".
        X = Val(Mid(MiVersion, 3, 3)) + 1
        MiNewVersion = Mid(MiVersion, 1, 2) & Format(X, "000")
        ' Same X marker as in Version_14_15, and it stays until the final UPDATE below.
        Sql = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Call Datos.Sql(Sql, "", False, True)
        Call Depura("Actualizando versión " & MiVersion & " a " & MiNewVersion & "(" & Glo_Catalogo & ")", False)
        ' With Iniciando7 False, an error in any CFGGEN statement leaves the routine with the X
        ' marker still stored.
        If Iniciando7 Then On Error Resume Next
        Sql = "CREATE TABLE CFGGEN"
        Call Datos.Sql(Sql, "", False, True)
        Sql = "ALTER TABLE CFGGEN ADD CODCFGGEN INTEGER"
        Call Datos.Sql(Sql, "", False, True)
        Sql = "ALTER TABLE CFGGEN ADD ACTCFGGEN CHAR(1)"
        Call Datos.Sql(Sql, "", False, True)
        Sql = "ALTER TABLE CFGGEN ADD USUCFGGEN CHAR(20)"
        Call Datos.Sql(Sql, "", False, True)
        Sql = "ALTER TABLE CFGGEN ADD DNSCFGGEN CHAR(50)"
        Call Datos.Sql(Sql, "", False, True)
        Sql = "ALTER TABLE CFGGEN ADD CATCFGGEN CHAR(50)"
        Call Datos.Sql(Sql, "", False, True)
        Sql = "ALTER TABLE CFGGEN ADD PASCFGGEN CHAR(50)"
        Call Datos.Sql(Sql, "", False, True)
        Sql = "ALTER TABLE CFGGEN ADD WORCFGGEN CHAR(50)"
        Call Datos.Sql(Sql, "", False, True)
        Sql = "ALTER TABLE CFGGEN ADD DIRCFGGEN CHAR(100)"
        Call Datos.Sql(Sql, "", False, True)
        Sql = "ALTER TABLE CFGGEN ADD OBSCFGGEN MEMO"
        Call Datos.Sql(Sql, "", False, True)
        ' Allows one row per integer CODCFGGEN.
        Sql = "CREATE UNIQUE INDEX [I_CFGGEN] ON [CFGGEN]([CODCFGGEN])"
        Call Datos.Sql(Sql, "", False, True)
        ' Set before the UPDATE, as in Version_14_15.
        MiVersion = MiNewVersion
        Sql = "UPDATE VERSION SET VER = '" & MiNewVersion & "'"
        Call Datos.Sql(Sql, "", False, True)
    End Sub

    ''' <summary>
    ''' Only advances the number, for example "01000" to "01001", with no schema change, no X marker
    ''' and no On Error handling.
    ''' </summary>
    Sub Version_00_01()
        Dim MiNewVersion As String, X As Integer, Sql As String
        X = Val(Mid(MiVersion, 3, 3)) + 1
        MiNewVersion = Mid(MiVersion, 1, 2) & Format(X, "000")
        Call Depura("Actualizando versión " & MiVersion & " a " & MiNewVersion & "(" & Glo_Catalogo & ")", False)
        ' MiVersion already holds the new value when the UPDATE runs. If that UPDATE fails, the
        ' error reaches the caller with MiVersion advanced but VERSION unchanged.
        MiVersion = MiNewVersion
        Sql = "UPDATE VERSION SET VER = '" & MiNewVersion & "'"
        Call Datos.Sql(Sql, "", False, True)
    End Sub

End Module
