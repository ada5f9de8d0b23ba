' Upgrades the database schema and data one version step at a time, from 491 through 498, as
' members of the FR_INICIO form. Each Version_ method follows one pattern: it derives the next
' version from MiVersion, stamps the VERSION table with an X-prefixed copy of the current version,
' and shows progress in the Abriendo label. It then runs its ALTER, INSERT or UPDATE statements
' through Sql, advances MiVersion and writes the new version. The statements guarded by SqlServer
' use SQL Server syntax such as SYSOBJECTS lookups and UPDATE ... FROM joins. Each step computes
' its target from MiVersion and then replaces it, so calling the methods in ascending order moves
' the version one step per call.
Imports System.Text.RegularExpressions

Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared

Imports System.Data.SqlClient
Imports Microsoft.Reporting.WinForms

Partial Public Class FR_INICIO
	Inherits System.Windows.Forms.Form

	''' <summary>
	''' Adds a second retention column to CLI and to four header tables, then on SQL Server rebuilds
	''' eight header-detail views so they include the new columns.
	''' </summary>
	Public Sub Version_497_498()

		Dim CorVer As Integer
		Dim SigVer As String
		Dim xVer As String

		' Characters 3 to 5 of MiVersion hold the step number and the first two are kept as a
		' prefix. For a value such as "10497", Val("497") + 1 = 498 and SigVer becomes "10498".
		' The "000" format keeps three digits, so "10009" would become "10010".
		CorVer = Val(Mid(MiVersion, 3, 3)) + 1 : SigVer = Mid(MiVersion, 1, 2) & Format(CorVer, "000")
		' The stored version is replaced by "X" plus the current one before any change is made, so
		' the VERSION table holds this marked value until the final UPDATE of the method runs.
		xVer = "UPDATE VERSION SET VER = 'X" & MiVersion & "'" : Sql(xVer, "", False, True)

		Depura("Actualizando versión " & MiVersion & " a " & SigVer & "(" & Glo_Catalogo & ")", False)

		Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & SigVer & ". Espere..."
		' DoEvents lets the form repaint the label and cursor before the long-running statements
		' start.
		Cursor.Current = Cursors.WaitCursor : Application.DoEvents()

		' Only when Iniciando7 is set does a run-time error in the rest of this method skip to the
		' next statement. Otherwise the error leaves the method before MiVersion advances, and the
		' X-marked version stays stored.
		If Iniciando7 Then On Error Resume Next

		' ALTER statements go through Arregla_Sql before Sql, while the SQL Server-only statements
		' below are sent as written.
		Dim sql_rc As String = "ALTER TABLE CLI ADD RET2CLI DECIMAL"
		Sql(Arregla_Sql(sql_rc), "", False, True)

		sql_rc = "ALTER TABLE CRC ADD RETEN2CRC DECIMAL"
		Sql(Arregla_Sql(sql_rc), "", False, True)
		sql_rc = "ALTER TABLE CPC ADD RETEN2CPC DECIMAL"
		Sql(Arregla_Sql(sql_rc), "", False, True)
		sql_rc = "ALTER TABLE CAC ADD RETEN2CAC DECIMAL"
		Sql(Arregla_Sql(sql_rc), "", False, True)
		sql_rc = "ALTER TABLE CFC ADD RETEN2CFC DECIMAL"
		Sql(Arregla_Sql(sql_rc), "", False, True)

		' SQL Server fixes the column list of a SELECT * view when the view is created, so these
		' views are dropped and recreated after the ALTERs above in order to show the RETEN2
		' columns.
		If SqlServer Then

			Dim View_Name As String = "VI_CRC_DRC"
			' The existence check on SYSOBJECTS with TYPE 'V' skips the drop when the view is
			' missing, so the step can run again on a database where it partly ran.
			Sql("IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = '" & View_Name & "' AND TYPE = 'V') DROP VIEW " & View_Name & " ", "", False, True)
			' Each view joins a header table to its detail table on document, type and number,
			' where the detail's CDC column holds the header number. The P views below use a CDP
			' column instead.
			Sql("CREATE VIEW " & View_Name & " AS SELECT * FROM CRC INNER JOIN DRC ON CRC.DOCCRC = DRC.DOCDRC AND CRC.TIPCRC = DRC.TIPDRC AND CRC.NUMCRC = DRC.CDCDRC ", "", False, True)

			View_Name = "VI_CPC_DPC"
			Sql("IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = '" & View_Name & "' AND TYPE = 'V') DROP VIEW " & View_Name & " ", "", False, True)
			Sql("CREATE VIEW " & View_Name & " AS SELECT * FROM CPC INNER JOIN DPC ON CPC.DOCCPC = DPC.DOCDPC AND CPC.TIPCPC = DPC.TIPDPC AND CPC.NUMCPC = DPC.CDCDPC ", "", False, True)

			View_Name = "VI_CAC_DAC"
			Sql("IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = '" & View_Name & "' AND TYPE = 'V') DROP VIEW " & View_Name & " ", "", False, True)
			Sql("CREATE VIEW " & View_Name & " AS SELECT * FROM CAC INNER JOIN DAC ON CAC.DOCCAC = DAC.DOCDAC AND CAC.TIPCAC = DAC.TIPDAC AND CAC.NUMCAC = DAC.CDCDAC ", "", False, True)

			View_Name = "VI_CFC_DFC"
			Sql("IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = '" & View_Name & "' AND TYPE = 'V') DROP VIEW " & View_Name & " ", "", False, True)
			Sql("CREATE VIEW " & View_Name & " AS SELECT * FROM CFC INNER JOIN DFC ON CFC.DOCCFC = DFC.DOCDFC AND CFC.TIPCFC = DFC.TIPDFC AND CFC.NUMCFC = DFC.CDCDFC ", "", False, True)

			View_Name = "VI_CRP_DRP"
			Sql("IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = '" & View_Name & "' AND TYPE = 'V') DROP VIEW " & View_Name & " ", "", False, True)
			Sql("CREATE VIEW " & View_Name & " AS SELECT * FROM CRP INNER JOIN DRP ON CRP.DOCCRP = DRP.DOCDRP AND CRP.TIPCRP = DRP.TIPDRP AND CRP.NUMCRP = DRP.CDPDRP ", "", False, True)

			View_Name = "VI_CPP_DPP"
			Sql("IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = '" & View_Name & "' AND TYPE = 'V') DROP VIEW " & View_Name & " ", "", False, True)
			Sql("CREATE VIEW " & View_Name & " AS SELECT * FROM CPP INNER JOIN DPP ON CPP.DOCCPP = DPP.DOCDPP AND CPP.TIPCPP = DPP.TIPDPP AND CPP.NUMCPP = DPP.CDPDPP ", "", False, True)

			View_Name = "VI_CAP_DAP"
			Sql("IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = '" & View_Name & "' AND TYPE = 'V') DROP VIEW " & View_Name & " ", "", False, True)
			Sql("CREATE VIEW " & View_Name & " AS SELECT * FROM CAP INNER JOIN DAP ON CAP.DOCCAP = DAP.DOCDAP AND CAP.TIPCAP = DAP.TIPDAP AND CAP.NUMCAP = DAP.CDPDAP ", "", False, True)

			View_Name = "VI_CFP_DFP"
			Sql("IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = '" & View_Name & "' AND TYPE = 'V') DROP VIEW " & View_Name & " ", "", False, True)
			Sql("CREATE VIEW " & View_Name & " AS SELECT * FROM CFP INNER JOIN DFP ON CFP.DOCCFP = DFP.DOCDFP AND CFP.TIPCFP = DFP.TIPDFP AND CFP.NUMCFP = DFP.CDPDFP ", "", False, True)

		End If

		' MiVersion is advanced in memory before the final write, and the next step method reads
		' it to compute its own target.
		MiVersion = SigVer
		Sql("UPDATE VERSION SET VER = '" & SigVer & "'", "", False, True)

		Abriendo.Text = "Nueva versión " & SigVer & " actualizada"
		Application.DoEvents()

	End Sub
	''' <summary>
	''' Adds the NUBCOCLI text column of up to 12 characters to CLI, with no SQL Server-only work.
	''' </summary>
	Public Sub Version_496_497()

		Dim CorVer As Integer
		Dim SigVer As String
		Dim xVer As String

		CorVer = Val(Mid(MiVersion, 3, 3)) + 1 : SigVer = Mid(MiVersion, 1, 2) & Format(CorVer, "000")
		xVer = "UPDATE VERSION SET VER = 'X" & MiVersion & "'" : Sql(xVer, "", False, True)

		Depura("Actualizando versión " & MiVersion & " a " & SigVer & "(" & Glo_Catalogo & ")", False)

		Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & SigVer & ". Espere..."
		Cursor.Current = Cursors.WaitCursor : Application.DoEvents()

		If Iniciando7 Then On Error Resume Next

		Dim sql_rc As String = "ALTER TABLE CLI ADD NUBCOCLI VARCHAR(12)"
		Sql(Arregla_Sql(sql_rc), "", False, True)

		MiVersion = SigVer
		Sql("UPDATE VERSION SET VER = '" & SigVer & "'", "", False, True)

		Abriendo.Text = "Nueva versión " & SigVer & " actualizada"
		Application.DoEvents()

	End Sub
	''' <summary>
	''' Adds three columns to OPE and seeds two parameter rows in PAR when they are absent.
	''' </summary>
	Public Sub Version_495_496()

		Dim CorVer As Integer
		Dim SigVer As String
		Dim xVer As String

		CorVer = Val(Mid(MiVersion, 3, 3)) + 1 : SigVer = Mid(MiVersion, 1, 2) & Format(CorVer, "000")
		xVer = "UPDATE VERSION SET VER = 'X" & MiVersion & "'" : Sql(xVer, "", False, True)

		Depura("Actualizando versión " & MiVersion & " a " & SigVer & "(" & Glo_Catalogo & ")", False)

		Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & SigVer & ". Espere..."
		Cursor.Current = Cursors.WaitCursor : Application.DoEvents()

		If Iniciando7 Then On Error Resume Next

		Dim sql_rc As String = "ALTER TABLE OPE ADD TROTAOPE CHAR(1)"
		Sql(Arregla_Sql(sql_rc), "", False, True)
		sql_rc = "ALTER TABLE OPE ADD ULTTAOPE INT"
		Sql(Arregla_Sql(sql_rc), "", False, True)
		sql_rc = "ALTER TABLE OPE ADD FECTAOPE DATE"
		Sql(Arregla_Sql(sql_rc), "", False, True)

		' The check treats parameter codes as columns of Par_Tab. IndexOf returns -1 when no
		' column has that name, and only then is the row inserted for user XTODOS with default
		' 'S'.
		If Par_Tab.Columns.IndexOf("ENLAVIDIE") = -1 Then
			sql_rc = "INSERT INTO PAR ( USUPAR,CODPAR, NOMPAR, VALPAR ) VALUES ( 'XTODOS','ENLAVIDIE','Avisa direcciones de envio distintas en enlace de documentos (S/N).','S')"
			Sql(sql_rc, "", False, True)
		End If

		' The same check applies to FECENLDOP, whose default is 'N'.
		If Par_Tab.Columns.IndexOf("FECENLDOP") = -1 Then
			sql_rc = "INSERT INTO PAR ( USUPAR,CODPAR, NOMPAR, VALPAR ) VALUES ( 'XTODOS','FECENLDOP','Mantener fecha del documento origen en enlace de proveedores (S/N).','N')"
			Sql(sql_rc, "", False, True)
		End If

		MiVersion = SigVer
		Sql("UPDATE VERSION SET VER = '" & SigVer & "'", "", False, True)

		Abriendo.Text = "Nueva versión " & SigVer & " actualizada"
		Application.DoEvents()

	End Sub

	''' <summary>
	''' Changes OBSCLA and OBSPRA to MEMO. There is no SqlServer branch, so both statements go
	''' through Arregla_Sql to whichever engine is open.
	''' </summary>
	Public Sub Version_494_495()

		Dim CorVer As Integer
		Dim SigVer As String
		Dim xVer As String

		CorVer = Val(Mid(MiVersion, 3, 3)) + 1 : SigVer = Mid(MiVersion, 1, 2) & Format(CorVer, "000")
		xVer = "UPDATE VERSION SET VER = 'X" & MiVersion & "'" : Sql(xVer, "", False, True)

		Depura("Actualizando versión " & MiVersion & " a " & SigVer & "(" & Glo_Catalogo & ")", False)

		Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & SigVer & ". Espere..."
		Cursor.Current = Cursors.WaitCursor : Application.DoEvents()

		If Iniciando7 Then On Error Resume Next

		Dim sql_rc As String = "ALTER TABLE CLA ALTER COLUMN OBSCLA MEMO"
		Sql(Arregla_Sql(sql_rc), "", False, True)
		sql_rc = "ALTER TABLE PRA ALTER COLUMN OBSPRA MEMO"
		Sql(Arregla_Sql(sql_rc), "", False, True)

		MiVersion = SigVer
		Sql("UPDATE VERSION SET VER = '" & SigVer & "'", "", False, True)

		Abriendo.Text = "Nueva versión " & SigVer & " actualizada"
		Application.DoEvents()

	End Sub
	''' <summary>
	''' Adds four amount columns to AGC and, on SQL Server, fills them with each document's share of
	''' the CFC values.
	''' </summary>
	Public Sub Version_493_494()

		Dim CorVer As Integer
		Dim SigVer As String
		Dim xVer As String

		CorVer = Val(Mid(MiVersion, 3, 3)) + 1 : SigVer = Mid(MiVersion, 1, 2) & Format(CorVer, "000")
		xVer = "UPDATE VERSION SET VER = 'X" & MiVersion & "'" : Sql(xVer, "", False, True)

		Depura("Actualizando versión " & MiVersion & " a " & SigVer & "(" & Glo_Catalogo & ")", False)

		Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & SigVer & ". Espere..."
		Cursor.Current = Cursors.WaitCursor : Application.DoEvents()

		If Iniciando7 Then On Error Resume Next

		Dim sql_rc As String = "ALTER TABLE AGC ADD BRUAGC DECIMAL"
		Sql(Arregla_Sql(sql_rc), "", False, True)
		sql_rc = "ALTER TABLE AGC ADD IDCAGC DECIMAL"
		Sql(Arregla_Sql(sql_rc), "", False, True)
		sql_rc = "ALTER TABLE AGC ADD IDPAGC DECIMAL"
		Sql(Arregla_Sql(sql_rc), "", False, True)
		sql_rc = "ALTER TABLE AGC ADD IDEAGC DECIMAL"
		Sql(Arregla_Sql(sql_rc), "", False, True)
		' Zeroing every row first gives a 0, instead of the null a newly added column holds, to
		' rows the join below does not reach and to every row on other engines.
		Sql("UPDATE AGC SET BRUAGC = 0, IDCAGC = 0, IDPAGC = 0, IDEAGC = 0", "", False, True)

		If SqlServer Then
			' The derived table X groups AGC rows joined to CAR (on document, type, number and
			' NRC) and to CFC by document key. MAX takes the CFC value, and dividing by COUNT(*)
			' splits it across the joined rows. For a document with three joined rows and a BRUCFC
			' of 300, XBRU is 100, and each AGC row of that document gets 100.
			Sql("UPDATE AGC SET AGC.BRUAGC = XBRU, AGC.IDCAGC = XIDC, AGC.IDPAGC = XIDP, AGC.IDEAGC = XIDE FROM AGC INNER JOIN (SELECT DOCAGC AS DOC, TIPAGC AS TIP, NUMAGC AS NUM, MAX(BRUCFC)/COUNT(*) AS XBRU, MAX(IDCCFC)/COUNT(*) AS XIDC, MAX(IDPCFC)/COUNT(*) AS XIDP, MAX(IDECFC)/COUNT(*) AS XIDE FROM AGC INNER JOIN CAR ON DOCAGC = DOCCAR AND TIPAGC = TIPCAR AND NUMAGC = CDCCAR AND NRCAGC = NRCCAR INNER JOIN CFC ON DOCAGC = DOCCFC AND TIPAGC = TIPCFC AND NUMAGC = NUMCFC GROUP BY DOCAGC, TIPAGC, NUMAGC) X ON AGC.DOCAGC = X.DOC AND AGC.TIPAGC = X.TIP AND AGC.NUMAGC = X.NUM ", "", False, True)
		End If

		MiVersion = SigVer
		Sql("UPDATE VERSION SET VER = '" & SigVer & "'", "", False, True)

		Abriendo.Text = "Nueva versión " & SigVer & " actualizada"
		Application.DoEvents()

	End Sub
	''' <summary>
	''' Fills and completes account codes in CAR and DAS on SQL Server, and the four updates depend
	''' on running in this order.
	''' </summary>
	Public Sub Version_492_493()

		Dim CorVer As Integer
		Dim SigVer As String
		Dim xVer As String

		CorVer = Val(Mid(MiVersion, 3, 3)) + 1 : SigVer = Mid(MiVersion, 1, 2) & Format(CorVer, "000")
		xVer = "UPDATE VERSION SET VER = 'X" & MiVersion & "'" : Sql(xVer, "", False, True)

		Depura("Actualizando versión " & MiVersion & " a " & SigVer & "(" & Glo_Catalogo & ")", False)

		Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & SigVer & ". Espere..."
		Cursor.Current = Cursors.WaitCursor : Application.DoEvents()

		If Iniciando7 Then On Error Resume Next

		If SqlServer Then
			' Step 1: CAR rows with an empty CUECAR and a nonzero ASIACOB take CUEDAS from the DAS
			' line that shares the type and the ASIACOB entry and whose NOMDAS equals the client's
			' name.
			Sql("UPDATE CAR SET CAR.CUECAR = CUEDAS FROM VI_CAR_COB CAR INNER JOIN CLI ON CLICAR = CODCLI INNER JOIN DAS ON TIPCAR = TIPDAS AND ASIACOB = ASIDAS AND NOMDAS = NOMCLI WHERE ISNULL(CAR.CUECAR,'') = '' AND ISNULL(ASIACOB,0) <> 0", "", False, True)
			' Step 2: a CUECAR shorter than 10 characters is completed with CUEDAS characters from
			' position LEN+1. For CUECAR '4300' and CUEDAS '4300000123', SUBSTRING(CUEDAS,5,6) is
			' '000123', so CUECAR becomes '4300000123'.
			Sql("UPDATE CAR SET CAR.CUECAR = RTRIM(RTRIM(CAR.CUECAR)+SUBSTRING(RTRIM(CUEDAS),LEN(CAR.CUECAR)+1,10-LEN(CAR.CUECAR))) FROM VI_CAR_COB CAR INNER JOIN CLI ON CLICAR = CODCLI INNER JOIN DAS ON TIPCAR = TIPDAS AND ASIACOB = ASIDAS AND NOMDAS = NOMCLI WHERE ISNULL(CAR.CUECAR,'') <> '' AND LEN(CAR.CUECAR) < 10 AND ISNULL(ASIACOB,0) <> 0", "", False, True)
			' Step 3 runs after the CAR updates, so those read DAS accounts before this padding.
			' It appends the last 10-LEN digits of the zero-padded client code: CUEDAS '4300' and
			' CODCLI 57 give RIGHT('000000000057',6) = '000057', so CUEDAS becomes '4300000057'.
			Sql("UPDATE DAS SET CUEDAS = RTRIM(CUEDAS)+LTRIM(RIGHT('0000000000'+CAST(CODCLI AS VARCHAR(10)),10-LEN(CUEDAS))) FROM DAS INNER JOIN CLI ON NOMDAS = NOMCLI WHERE LEN(CUEDAS) < 10", "", False, True)
			' Step 4: any CAR row that is still empty, or shorter than 10 characters when the
			' client's CUECLI has 10, takes CUECLI.
			Sql("UPDATE CAR SET CUECAR = CUECLI FROM CAR INNER JOIN CLI ON CAR.CLICAR = CLI.CODCLI WHERE ISNULL(CUECAR,'') = '' OR ( LEN(CUECAR) < 10 AND LEN(CUECLI) = 10 )", "", False, True)
		End If

		MiVersion = SigVer
		Sql("UPDATE VERSION SET VER = '" & SigVer & "'", "", False, True)

		Abriendo.Text = "Nueva versión " & SigVer & " actualizada"
		Application.DoEvents()

	End Sub
	''' <summary>
	''' On SQL Server, drops and recreates the eight header-detail views with the same statements
	''' that Version_497_498 runs again.
	''' </summary>
	Public Sub Version_491_492()

		Dim CorVer As Integer
		Dim SigVer As String
		Dim xVer As String

		CorVer = Val(Mid(MiVersion, 3, 3)) + 1 : SigVer = Mid(MiVersion, 1, 2) & Format(CorVer, "000")
		xVer = "UPDATE VERSION SET VER = 'X" & MiVersion & "'" : Sql(xVer, "", False, True)

		Depura("Actualizando versión " & MiVersion & " a " & SigVer & "(" & Glo_Catalogo & ")", False)

		Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & SigVer & ". Espere..."
		Cursor.Current = Cursors.WaitCursor : Application.DoEvents()

		If Iniciando7 Then On Error Resume Next

		' Other engines skip the views, and for them this step only advances the version.
		If SqlServer Then

			Dim View_Name As String = "VI_CRC_DRC"
			Sql("IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = '" & View_Name & "' AND TYPE = 'V') DROP VIEW " & View_Name & " ", "", False, True)
			Sql("CREATE VIEW " & View_Name & " AS SELECT * FROM CRC INNER JOIN DRC ON CRC.DOCCRC = DRC.DOCDRC AND CRC.TIPCRC = DRC.TIPDRC AND CRC.NUMCRC = DRC.CDCDRC ", "", False, True)

			View_Name = "VI_CPC_DPC"
			Sql("IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = '" & View_Name & "' AND TYPE = 'V') DROP VIEW " & View_Name & " ", "", False, True)
			Sql("CREATE VIEW " & View_Name & " AS SELECT * FROM CPC INNER JOIN DPC ON CPC.DOCCPC = DPC.DOCDPC AND CPC.TIPCPC = DPC.TIPDPC AND CPC.NUMCPC = DPC.CDCDPC ", "", False, True)

			View_Name = "VI_CAC_DAC"
			Sql("IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = '" & View_Name & "' AND TYPE = 'V') DROP VIEW " & View_Name & " ", "", False, True)
			Sql("CREATE VIEW " & View_Name & " AS SELECT * FROM CAC INNER JOIN DAC ON CAC.DOCCAC = DAC.DOCDAC AND CAC.TIPCAC = DAC.TIPDAC AND CAC.NUMCAC = DAC.CDCDAC ", "", False, True)

			View_Name = "VI_CFC_DFC"
			Sql("IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = '" & View_Name & "' AND TYPE = 'V') DROP VIEW " & View_Name & " ", "", False, True)
			Sql("CREATE VIEW " & View_Name & " AS SELECT * FROM CFC INNER JOIN DFC ON CFC.DOCCFC = DFC.DOCDFC AND CFC.TIPCFC = DFC.TIPDFC AND CFC.NUMCFC = DFC.CDCDFC ", "", False, True)

			View_Name = "VI_CRP_DRP"
			Sql("IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = '" & View_Name & "' AND TYPE = 'V') DROP VIEW " & View_Name & " ", "", False, True)
			Sql("CREATE VIEW " & View_Name & " AS SELECT * FROM CRP INNER JOIN DRP ON CRP.DOCCRP = DRP.DOCDRP AND CRP.TIPCRP = DRP.TIPDRP AND CRP.NUMCRP = DRP.CDPDRP ", "", False, True)

			View_Name = "VI_CPP_DPP"
			Sql("IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = '" & View_Name & "' AND TYPE = 'V') DROP VIEW " & View_Name & " ", "", False, True)
			Sql("CREATE VIEW " & View_Name & " AS SELECT * FROM CPP INNER JOIN DPP ON CPP.DOCCPP = DPP.DOCDPP AND CPP.TIPCPP = DPP.TIPDPP AND CPP.NUMCPP = DPP.CDPDPP ", "", False, True)

			View_Name = "VI_CAP_DAP"
			Sql("IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = '" & View_Name & "' AND TYPE = 'V') DROP VIEW " & View_Name & " ", "", False, True)
			Sql("CREATE VIEW " & View_Name & " AS SELECT * FROM CAP INNER JOIN DAP ON CAP.DOCCAP = DAP.DOCDAP AND CAP.TIPCAP = DAP.TIPDAP AND CAP.NUMCAP = DAP.CDPDAP ", "", False, True)

			View_Name = "VI_CFP_DFP"
			Sql("IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = '" & View_Name & "' AND TYPE = 'V') DROP VIEW " & View_Name & " ", "", False, True)
			Sql("CREATE VIEW " & View_Name & " AS SELECT * FROM CFP INNER JOIN DFP ON CFP.DOCCFP = DFP.DOCDFP AND CFP.TIPCFP = DFP.TIPDFP AND CFP.NUMCFP = DFP.CDPDFP ", "", False, True)

		End If

		MiVersion = SigVer
		Sql("UPDATE VERSION SET VER = '" & SigVer & "'", "", False, True)

		Abriendo.Text = "Nueva versión " & SigVer & " actualizada"
		Application.DoEvents()

	End Sub


End Class
