' Upgrades the database one version at a time, with one public Sub per step. Every step follows
' the same pattern. It works out the next version string from MiVersion, stamps the VERSION table
' with an "X"-prefixed copy of the current version, logs through Depura and shows progress in the
' Abriendo label. It then applies its table or data changes through Sql and writes the new version
' to both VERSION and MiVersion. Each step reads MiVersion and moves it forward by exactly one, so
' the steps only fit together when run one after another in ascending order. Most steps skip
' errors only while Iniciando7 is set, but Version_30_31 skips them unconditionally around its
' table rebuild.
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine
Imports System.Drawing.Printing




Imports System.Net.Mail
Imports MailKit.Net.Smtp
Imports MailKit
Imports MimeKit
Imports System.ServiceProcess

Partial Public Class FR_INICIO
	Inherits System.Windows.Forms.Form

	''' <summary>
	''' Drops and recreates CAL and SEM, so any rows they held are lost. It then adds DIACAL and
	''' retypes SEM's DIISEM and DIFSEM from INT to a date type. Unlike the other steps, it sets no
	''' wait cursor or progress text before starting.
	''' </summary>
	Public Sub Version_30_31()
		Dim miNuevaVersion As String
		' Keeps the first two characters and increments the three-digit number that follows. For
		' example, "01030" gives "01" & Format(31,"000") = "01031". A non-numeric suffix gives Val
		' 0 and so "001". A suffix of 999 gives "1000", which makes the string one character
		' longer.
		miNuevaVersion = Mid(MiVersion, 1, 2) & Format(CInt(Val(Mid(MiVersion, 3, 3)) + 1), "000")
		' Stores the current version with an "X" prefix while the step runs. If the step stops
		' before the final VERSION update, the stored value keeps that prefix instead of a plain
		' version.
		Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
		Depura("Actualizando versión " & MiVersion & " a " & miNuevaVersion & "(" & Glo_Catalogo & ")", False)
		' ==========================================
		' TABLAS
		Dim mySql As String
		' Errors are skipped unconditionally from here to On Error GoTo 0. A DROP on a missing
		' table, or a CREATE or ALTER that fails, therefore does not stop the step. Errors before
		' this line still propagate.
		On Error Resume Next
		Sql("DROP TABLE CAL", "", False, True)
		Sql("DROP TABLE SEM", "", False, True)

		'---------------------------------------------
		mySql = "CREATE TABLE CAL ( FECCAL DATE , FIECAL CHAR(1) , SEMCAL INT , OBSCAL CHAR(50) ) "
		' On SQL Server, " DATE" becomes " SMALLDATETIME", so "FECCAL DATE" is sent as "FECCAL
		' SMALLDATETIME". Otherwise the text is sent unchanged.
		If SqlServer Then mySql = Replace(mySql, " DATE", " SMALLDATETIME")
		Sql(mySql, "", False, True)
		' The unique index on FECCAL allows at most one CAL row per date.
		Sql("CREATE UNIQUE INDEX [I_CAL] ON [CAL]([FECCAL])", "", False, True)
		'---------------------------------------------
		mySql = "CREATE TABLE SEM ( ANOSEM INT , SEMSEM INT , DIISEM INT , DIFSEM INT , OBSSEM CHAR(50) ) "
		If SqlServer Then mySql = Replace(mySql, " DATE", " SMALLDATETIME")
		Sql(mySql, "", False, True)
		' The unique index allows at most one SEM row per (ANOSEM, SEMSEM) pair.
		Sql("CREATE UNIQUE INDEX [I_SEM] ON [SEM]([ANOSEM],[SEMSEM])", "", False, True)
		'---------------------------------------------

		'---------------------------------------------
		Sql("ALTER TABLE CAL ADD DIACAL CHAR(1)", "", False, True)
		'---------------------------------------------
		Sql("ALTER TABLE SEM DROP COLUMN DIISEM ", "", False, True)
		' The column type is changed by dropping and re-adding the column, so values held in
		' DIISEM and DIFSEM are not carried over.
		Sql("ALTER TABLE SEM DROP COLUMN DIFSEM ", "", False, True)
		mySql = "ALTER TABLE SEM ADD DIISEM DATE"
		' The same DATE to SMALLDATETIME rewrite as in the CREATE statements applies to the
		' re-added columns.
		If SqlServer Then mySql = Replace(mySql, " DATE", " SMALLDATETIME")
		Sql(mySql, "", False, True)
		mySql = "ALTER TABLE SEM ADD DIFSEM DATE"
		If SqlServer Then mySql = Replace(mySql, " DATE", " SMALLDATETIME")
		Sql(mySql, "", False, True)
		' Restores normal error handling, so a failure while writing the new version propagates
		' instead of being skipped.
		On Error GoTo 0
		' ==========================================
		MiVersion = miNuevaVersion
		' MiVersion is updated just before this line so that the next step computes its own target
		' from the new value. This UPDATE also replaces the "X" marker with the plain new version.
		Sql("UPDATE VERSION SET VER = '" & miNuevaVersion & "'", "", False, True)
		Abriendo.Text = "Nueva versión " & miNuevaVersion & " actualizada"
		' DoEvents lets the label repaint before the caller moves on.
		Application.DoEvents()
	End Sub
	''' <summary>
	''' Changes data only: sets CARCFGRAM to 'N' on CFGRAM rows whose FICCFGRAM is 'PRM'.
	''' </summary>
	Public Sub Version_29_30()
		Dim miNuevaVersion As String
		miNuevaVersion = Mid(MiVersion, 1, 2) & Format(CInt(Val(Mid(MiVersion, 3, 3)) + 1), "000")
		Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
		Depura("Actualizando versión " & MiVersion & " a " & miNuevaVersion & "(" & Glo_Catalogo & ")", False)
		' ==========================================
		' TABLAS
		Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & miNuevaVersion & ". Espere..."
		' The wait cursor and DoEvents let the progress text and cursor appear before the SQL
		' blocks the UI thread.
		Cursor.Current = Cursors.WaitCursor
		Application.DoEvents()
		'---------------------------------------------
		If Iniciando7 Then On Error Resume Next
		' Errors from here on are skipped only if Iniciando7 was True on the line above. Otherwise
		' any error raised leaves VERSION holding the "X" marker and MiVersion unchanged.
		Sql("UPDATE CFGRAM SET CARCFGRAM = 'N' WHERE FICCFGRAM = 'PRM'", "", False, True)
		' ==========================================
		MiVersion = miNuevaVersion
		Sql("UPDATE VERSION SET VER = '" & miNuevaVersion & "'", "", False, True)
		Abriendo.Text = "Nueva versión " & miNuevaVersion & " actualizada"
		Application.DoEvents()
	End Sub
	''' <summary>
	''' Creates tables CMO and DMO. DMO's unique key is CMO's (DOC, TIP, NUM) key extended with
	''' LINDMO, so each CMO key can own several numbered DMO rows. Here the progress text and the
	''' Iniciando7 check come before the "X" marker, so under Iniciando7 even the marker write's
	''' errors are skipped.
	''' </summary>
	Public Sub Version_28_29()
		Dim miNuevaVersion As String = ""
		miNuevaVersion = Mid(MiVersion, 1, 2) & Format(CInt(Val(Mid(MiVersion, 3, 3)) + 1), "000")
		Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & miNuevaVersion & ". Espere..."
		Cursor.Current = Cursors.WaitCursor
		Application.DoEvents()
		'---------------------------------------------
		If Iniciando7 Then On Error Resume Next
		Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
		Depura("Actualizando versión " & MiVersion & " a " & miNuevaVersion & "(" & Glo_Catalogo & ")", False)
		' ==========================================
		' TABLAS
		Dim mySql As String
		'---------------------------------------------
		mySql = "CREATE TABLE CMO ( DOCCMO CHAR(3), " &
				" TIPCMO CHAR(1), " &
				" NUMCMO DECIMAL, " &
				"  EMPCMO CHAR(10), FECCMO DATE, " &
				"    CLICMO DECIMAL, " &
				"  NRECMO CHAR(20), SRECMO CHAR(20), OBSCMO CHAR(50) )"
		' Turns FECCMO into SMALLDATETIME on SQL Server.
		If SqlServer Then mySql = Replace(mySql, " DATE", " SMALLDATETIME")
		Sql(mySql, "", False, True)
		' The unique index allows at most one CMO row per (DOCCMO, TIPCMO, NUMCMO).
		Sql("CREATE UNIQUE INDEX [I_CMO] ON [CMO]([DOCCMO],[TIPCMO],[NUMCMO])", "", False, True)
		'---------------------------------------------
		mySql = "CREATE TABLE DMO ( DOCDMO CHAR(3), " &
				" TIPDMO CHAR(1), " &
				" NUMDMO DECIMAL, " &
				"  LINDMO INT, " &
				"     CODDMO CHAR(15), DESDMO CHAR(65), CANDMO DECIMAL, " &
				"  AORDMO DECIMAL, " &
				"  ADEDMO DECIMAL " &
				" ) "
		If SqlServer Then mySql = Replace(mySql, " DATE", " SMALLDATETIME")
		Sql(mySql, "", False, True)
		' The unique index allows at most one DMO row per document key and line number.
		Sql("CREATE UNIQUE INDEX [I_DMO] ON [DMO]([DOCDMO],[TIPDMO],[NUMDMO],[LINDMO])", "", False, True)
		' ==========================================
		MiVersion = miNuevaVersion
		Sql("UPDATE VERSION SET VER = '" & miNuevaVersion & "'", "", False, True)
		Abriendo.Text = "Nueva versión " & miNuevaVersion & " actualizada"
		Application.DoEvents()
	End Sub
	''' <summary>
	''' Makes no schema or data change; only the stored version advances by one.
	''' </summary>
	Public Sub Version_27_28()
		Dim miNuevaVersion As String
		miNuevaVersion = Mid(MiVersion, 1, 2) & Format(CInt(Val(Mid(MiVersion, 3, 3)) + 1), "000")
		Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
		Depura("Actualizando versión " & MiVersion & " a " & miNuevaVersion & "(" & Glo_Catalogo & ")", False)
		Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & miNuevaVersion & ". Espere..."
		Cursor.Current = Cursors.WaitCursor
		Application.DoEvents()
		'---------------------------------------------
		If Iniciando7 Then On Error Resume Next
		' ==========================================
		' TABLAS
		MiVersion = miNuevaVersion
		Sql("UPDATE VERSION SET VER = '" & miNuevaVersion & "'", "", False, True)
		Abriendo.Text = "Nueva versión " & miNuevaVersion & " actualizada"
		Application.DoEvents()
	End Sub
	''' <summary>
	''' Creates CAL and SEM with DIISEM and DIFSEM as INT columns. Version_30_31 later drops and
	''' rebuilds both tables with those columns as dates.
	''' </summary>
	Public Sub Version_26_27()
		Dim miNuevaVersion As String
		miNuevaVersion = Mid(MiVersion, 1, 2) & Format(CInt(Val(Mid(MiVersion, 3, 3)) + 1), "000")
		Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
		Depura("Actualizando versión " & MiVersion & " a " & miNuevaVersion & "(" & Glo_Catalogo & ")", False)
		Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & miNuevaVersion & ". Espere..."
		Cursor.Current = Cursors.WaitCursor
		Application.DoEvents()
		'---------------------------------------------
		If Iniciando7 Then On Error Resume Next
		' ==========================================
		' TABLAS
		Dim mySql As String
		'---------------------------------------------
		mySql = "CREATE TABLE CAL ( FECCAL DATE , FIECAL CHAR(1) , SEMCAL INT , OBSCAL CHAR(50) ) "
		' Rewrites FECCAL as SMALLDATETIME on SQL Server.
		If SqlServer Then mySql = Replace(mySql, " DATE", " SMALLDATETIME")
		Sql(mySql, "", False, True)
		Sql("CREATE UNIQUE INDEX [I_CAL] ON [CAL]([FECCAL])", "", False, True)
		'---------------------------------------------
		mySql = "CREATE TABLE SEM ( ANOSEM INT , SEMSEM INT , DIISEM INT , DIFSEM INT , OBSSEM CHAR(50) ) "
		If SqlServer Then mySql = Replace(mySql, " DATE", " SMALLDATETIME")
		Sql(mySql, "", False, True)
		Sql("CREATE UNIQUE INDEX [I_SEM] ON [SEM]([ANOSEM],[SEMSEM])", "", False, True)
		' ==========================================
		MiVersion = miNuevaVersion
		Sql("UPDATE VERSION SET VER = '" & miNuevaVersion & "'", "", False, True)
		Abriendo.Text = "Nueva versión " & miNuevaVersion & " actualizada"
		Application.DoEvents()
	End Sub
	''' <summary>
	''' Inserts one PAR row with code 'BRALETRO-AME' and value '0'. It does not first check whether
	''' that row already exists.
	''' </summary>
	Public Sub Version_25_26()
		Dim miNuevaVersion As String
		miNuevaVersion = Mid(MiVersion, 1, 2) & Format(CInt(Val(Mid(MiVersion, 3, 3)) + 1), "000")
		Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
		Depura("Actualizando versión " & MiVersion & " a " & miNuevaVersion & "(" & Glo_Catalogo & ")", False)
		Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & miNuevaVersion & ". Espere..."
		Cursor.Current = Cursors.WaitCursor
		Application.DoEvents()
		'---------------------------------------------
		If Iniciando7 Then On Error Resume Next
		' ==========================================
		Sql("INSERT INTO PAR (CODPAR,VALPAR,NOMPAR) VALUES ('BRALETRO-AME','0','Última actualización a medida')", "", False, True)
		' ==========================================
		MiVersion = miNuevaVersion
		Sql("UPDATE VERSION SET VER = '" & miNuevaVersion & "'", "", False, True)
		Abriendo.Text = "Nueva versión " & miNuevaVersion & " actualizada"
		Application.DoEvents()
	End Sub
	''' <summary>
	''' Changes data only: sets SELCFGRAM to '*' on CFGRAM rows whose FICCFGRAM is 'BCO'.
	''' </summary>
	Public Sub Version_24_25()
		Dim miNuevaVersion As String
		miNuevaVersion = Mid(MiVersion, 1, 2) & Format(CInt(Val(Mid(MiVersion, 3, 3)) + 1), "000")
		Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
		Depura("Actualizando versión " & MiVersion & " a " & miNuevaVersion & "(" & Glo_Catalogo & ")", False)
		Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & miNuevaVersion & ". Espere..."
		Cursor.Current = Cursors.WaitCursor
		Application.DoEvents()
		'---------------------------------------------
		If Iniciando7 Then On Error Resume Next
		'---------------------------------------------
		Sql("UPDATE CFGRAM SET SELCFGRAM = '*' WHERE FICCFGRAM = 'BCO'", "", False, True)
		' ==========================================
		MiVersion = miNuevaVersion
		Sql("UPDATE VERSION SET VER = '" & miNuevaVersion & "'", "", False, True)
		Abriendo.Text = "Nueva versión " & miNuevaVersion & " actualizada"
		Application.DoEvents()
	End Sub
	''' <summary>
	''' Creates CFGGEN with a unique key on CODCFGGEN, then adds its columns one at a time.
	''' </summary>
	Public Sub Version_23_24()
		Dim miNuevaVersion As String
		miNuevaVersion = Mid(MiVersion, 1, 2) & Format(CInt(Val(Mid(MiVersion, 3, 3)) + 1), "000")
		Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
		Depura("Actualizando versión " & MiVersion & " a " & miNuevaVersion & "(" & Glo_Catalogo & ")", False)
		Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & miNuevaVersion & ". Espere..."
		Cursor.Current = Cursors.WaitCursor
		Application.DoEvents()
		'---------------------------------------------
		If Iniciando7 Then On Error Resume Next
		'---------------------------------------------
		Sql("CREATE TABLE CFGGEN", "", False, True)
		' Each column gets its own ALTER. With Iniciando7 set, a column that already exists only
		' causes a skipped error, and the remaining columns are still added.
		Sql("ALTER TABLE CFGGEN ADD CODCFGGEN INTEGER", "", False, True)
		Sql("ALTER TABLE CFGGEN ADD ACTCFGGEN CHAR(1)", "", False, True)
		Sql("ALTER TABLE CFGGEN ADD USUCFGGEN CHAR(20)", "", False, True)
		Sql("ALTER TABLE CFGGEN ADD DNSCFGGEN CHAR(50)", "", False, True)
		Sql("ALTER TABLE CFGGEN ADD CATCFGGEN CHAR(50)", "", False, True)
		Sql("ALTER TABLE CFGGEN ADD PASCFGGEN CHAR(50)", "", False, True)
		Sql("ALTER TABLE CFGGEN ADD WORCFGGEN CHAR(50)", "", False, True)
		Sql("ALTER TABLE CFGGEN ADD DIRCFGGEN CHAR(100)", "", False, True)
		' Column types such as MEMO here, and LONG and DOUBLE in other steps, are sent exactly as
		' written. No SqlServer rewrite is applied to them, unlike DATE in the CREATE statements.
		Sql("ALTER TABLE CFGGEN ADD OBSCFGGEN MEMO", "", False, True)
		' The unique index allows at most one CFGGEN row per CODCFGGEN.
		Sql("CREATE UNIQUE INDEX [I_CFGGEN] ON [CFGGEN]([CODCFGGEN])", "", False, True)
		' ==========================================
		MiVersion = miNuevaVersion
		Sql("UPDATE VERSION SET VER = '" & miNuevaVersion & "'", "", False, True)
		Abriendo.Text = "Nueva versión " & miNuevaVersion & " actualizada"
		Application.DoEvents()
	End Sub
	''' <summary>
	''' Adds a one-character column AUTRE1 to RE1.
	''' </summary>
	Public Sub Version_22_23()
		Dim miNuevaVersion As String
		miNuevaVersion = Mid(MiVersion, 1, 2) & Format(CInt(Val(Mid(MiVersion, 3, 3)) + 1), "000")
		Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
		Depura("Actualizando versión " & MiVersion & " a " & miNuevaVersion & "(" & Glo_Catalogo & ")", False)
		Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & miNuevaVersion & ". Espere..."
		Cursor.Current = Cursors.WaitCursor
		Application.DoEvents()
		'---------------------------------------------
		If Iniciando7 Then On Error Resume Next
		'---------------------------------------------
		Sql("ALTER TABLE RE1 ADD AUTRE1 CHAR(1)", "", False, True)
		' ==========================================
		MiVersion = miNuevaVersion
		Sql("UPDATE VERSION SET VER = '" & miNuevaVersion & "'", "", False, True)
		Abriendo.Text = "Nueva versión " & miNuevaVersion & " actualizada"
		Application.DoEvents()
	End Sub
	''' <summary>
	''' Adds BDERE1, NRERE1 and LINRE1 to RE1, then builds CRE column by column in the same way as
	''' CFGGEN.
	''' </summary>
	Public Sub Version_21_22()
		Dim miNuevaVersion As String
		miNuevaVersion = Mid(MiVersion, 1, 2) & Format(CInt(Val(Mid(MiVersion, 3, 3)) + 1), "000")
		Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
		Depura("Actualizando versión " & MiVersion & " a " & miNuevaVersion & "(" & Glo_Catalogo & ")", False)
		Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & miNuevaVersion & ". Espere..."
		Cursor.Current = Cursors.WaitCursor
		Application.DoEvents()
		'---------------------------------------------
		If Iniciando7 Then On Error Resume Next
		'---------------------------------------------
		Sql("ALTER TABLE RE1 ADD BDERE1 CHAR(12)", "", False, True)
		Sql("ALTER TABLE RE1 ADD NRERE1 LONG", "", False, True)
		Sql("ALTER TABLE RE1 ADD LINRE1 LONG", "", False, True)
		Sql("CREATE TABLE CRE", "", False, True)
		Sql("ALTER TABLE CRE ADD BDECRE CHAR(12)", "", False, True)
		Sql("ALTER TABLE CRE ADD NRECRE LONG", "", False, True)
		' FECCRE is sent as DATE, with no SqlServer rewrite in this step.
		Sql("ALTER TABLE CRE ADD FECCRE DATE", "", False, True)
		' The unique index allows at most one CRE row per (BDECRE, NRECRE) pair.
		Sql("CREATE UNIQUE INDEX [I_CRE] ON [CRE]([BDECRE],[NRECRE])", "", False, True)
		' ==========================================
		MiVersion = miNuevaVersion
		Sql("UPDATE VERSION SET VER = '" & miNuevaVersion & "'", "", False, True)
		Abriendo.Text = "Nueva versión " & miNuevaVersion & " actualizada"
		Application.DoEvents()
	End Sub
	''' <summary>
	''' Adds two MEMO columns to CFGTRA.
	''' </summary>
	Public Sub Version_20_21()
		Dim miNuevaVersion As String
		miNuevaVersion = Mid(MiVersion, 1, 2) & Format(CInt(Val(Mid(MiVersion, 3, 3)) + 1), "000")
		Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
		Depura("Actualizando versión " & MiVersion & " a " & miNuevaVersion & "(" & Glo_Catalogo & ")", False)
		Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & miNuevaVersion & ". Espere..."
		Cursor.Current = Cursors.WaitCursor
		Application.DoEvents()
		'---------------------------------------------
		If Iniciando7 Then On Error Resume Next
		'---------------------------------------------
		Sql("ALTER TABLE CFGTRA ADD AORCFGTRA MEMO", "", False, True)
		Sql("ALTER TABLE CFGTRA ADD ADECFGTRA MEMO", "", False, True)
		' ==========================================
		MiVersion = miNuevaVersion
		Sql("UPDATE VERSION SET VER = '" & miNuevaVersion & "'", "", False, True)
		Abriendo.Text = "Nueva versión " & miNuevaVersion & " actualizada"
		Application.DoEvents()
	End Sub
	Public Sub Version_19_20()
		Dim miNuevaVersion As String
		miNuevaVersion = Mid(MiVersion, 1, 2) & Format(CInt(Val(Mid(MiVersion, 3, 3)) + 1), "000")
		Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
		Depura("Actualizando versión " & MiVersion & " a " & miNuevaVersion & "(" & Glo_Catalogo & ")", False)
		Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & miNuevaVersion & ". Espere..."
		Cursor.Current = Cursors.WaitCursor
		Application.DoEvents()
		'---------------------------------------------
		If Iniciando7 Then On Error Resume Next
		'---------------------------------------------
		If Empresa("LAVAN") Then
			' Runs only when Empresa("LAVAN") returns True. Otherwise the step makes no change but
			' still advances the version.
			Sql("ALTER TABLE CLN ADD AC1CLN DOUBLE", "", False, True)
		End If
		' ==========================================
		MiVersion = miNuevaVersion
		' The version is written whether or not the Empresa branch ran, so this step is never
		' repeated for the same database.
		Sql("UPDATE VERSION SET VER = '" & miNuevaVersion & "'", "", False, True)
		Abriendo.Text = "Nueva versión " & miNuevaVersion & " actualizada"
		Application.DoEvents()
	End Sub

End Class
