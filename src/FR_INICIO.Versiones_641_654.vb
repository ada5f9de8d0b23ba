' Runs a chain of database schema upgrades, each moving the stored version number forward by one
' step. Every method derives the next version from the shared MiVersion, stamps the VERSION table
' with an X-prefixed marker, and shows progress on the Abriendo label. It then applies its table,
' index, view or function changes through Sql, and finally writes the new version to both
' MiVersion and VERSION. Because each step reads MiVersion as its starting point, the steps must
' run one after another in ascending order. The SqlServer flag picks between SQL Server syntax and
' a portable form, or skips SQL-Server-only objects.
Imports MailKit.Net.Smtp
Imports MailKit
Imports MimeKit
Imports Microsoft.VisualBasic.FileIO
Imports System.Security.Cryptography
Imports Microsoft.PointOfService
Imports System.Drawing.Printing
Imports System.Windows.Forms.MdiClient
Imports CrystalDecisions.Shared
Imports System.Windows.Forms.VisualStyles.VisualStyleElement

Partial Public Class FR_INICIO
	Inherits System.Windows.Forms.Form

	''' <summary>
	''' Adds the ALMCPC integer column to CPC, following the same step pattern as every method
	''' below.
	''' </summary>
	Sub Version_653_654()

		Dim NewVer As String

		' Characters 3 to 5 of MiVersion hold the step number, and Format pads it back to three
		' digits. For a version whose fourth character onward reads 653, Val gives 653, plus 1
		' makes 654, and NewVer becomes the first two characters followed by "654". Past 999 the
		' number gets a fourth digit, and non-numeric text makes Val return 0, giving "001".
		Dim Nver As Integer = Val(Mid(MiVersion, 3, 3)) + 1  'Actualiza
		NewVer = Mid(MiVersion, 1, 2) & Format(Nver, "000")

		' From here until the final UPDATE, VER holds the old version prefixed with X. A run that
		' stops partway therefore leaves this marker instead of either a clean old or a clean new
		' version.
		Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)

		Depura("Actualizando versión " & MiVersion & " a " & NewVer & "(" & Glo_Catalogo & ")", False)
		Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NewVer & ". Espere..."
		' DoEvents lets the label text and wait cursor repaint before the schema statements block
		' the UI thread.
		Cursor.Current = Cursors.WaitCursor
		Application.DoEvents()

		' Only when Iniciando7 is set do runtime errors get skipped, for example adding a column
		' that already exists. In that mode the remaining statements and the version update still
		' run. Otherwise a raised error leaves the method before the new version is written.
		If Iniciando7 Then
			On Error Resume Next
		End If

		Dim Sqlci As String

		Sqlci = "ALTER TABLE CPC ADD ALMCPC INTEGER"
		' Generic DDL goes through Arregla_Sql before execution, while SQL-Server-specific
		' statements elsewhere are sent unchanged.
		Sql(Arregla_Sql(Sqlci), "", False, True)

		' MiVersion is updated before the next step is called, because that step computes its own
		' target from this value.
		MiVersion = NewVer
		Sql("UPDATE VERSION SET VER = '" & NewVer & "'", "", False, True)

		Abriendo.Text = "Nueva versión " & NewVer & " actualizada"
		Application.DoEvents()

	End Sub
	''' <summary>
	''' Adds the MARART column to ART and creates the MAR table keyed on CODMAR.
	''' </summary>
	Sub Version_652_653()

		Dim NewVer As String

		Dim Nver As Integer = Val(Mid(MiVersion, 3, 3)) + 1  'Actualiza
		NewVer = Mid(MiVersion, 1, 2) & Format(Nver, "000")

		Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)

		Depura("Actualizando versión " & MiVersion & " a " & NewVer & "(" & Glo_Catalogo & ")", False)
		Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NewVer & ". Espere..."
		Cursor.Current = Cursors.WaitCursor
		Application.DoEvents()

		If Iniciando7 Then
			On Error Resume Next
		End If

		Dim Sqlci As String

		' ART receives the new column only when Se_Sustituye_Tabla returns False for it.
		If Not Se_Sustituye_Tabla("ART") Then

			Sqlci = "ALTER TABLE ART ADD MARART CHAR(5)"
			Sql(Arregla_Sql(Sqlci), "", False, True)

		End If

		' The table is created without a key. The key is added just below, in a form that depends
		' on the database engine.
		Sqlci = "CREATE TABLE MAR ( CODMAR CHAR(5) NOT NULL ,  NOMMAR CHAR(35) )"
		Sql(Arregla_Sql(Sqlci), "", False, True)

		' Both branches make CODMAR unique: SQL Server gets a clustered primary key, and other
		' engines get a unique index under the same name I_MAR.
		If SqlServer Then
			Sql("ALTER TABLE [MAR] WITH NOCHECK ADD CONSTRAINT [I_MAR] PRIMARY KEY CLUSTERED ([CODMAR]) ON [PRIMARY]", "", False, True)
		Else
			Sql("CREATE UNIQUE INDEX [I_MAR] ON [MAR]([CODMAR])", "", False, True)
		End If

		MiVersion = NewVer
		Sql("UPDATE VERSION SET VER = '" & NewVer & "'", "", False, True)

		Abriendo.Text = "Nueva versión " & NewVer & " actualizada"
		Application.DoEvents()

	End Sub
	''' <summary>
	''' Adds the decimal VENDIAART column to ART, subject to the same Se_Sustituye_Tabla check as
	''' the previous step.
	''' </summary>
	Sub Version_651_652()

		Dim NewVer As String

		Dim Nver As Integer = Val(Mid(MiVersion, 3, 3)) + 1  'Actualiza
		NewVer = Mid(MiVersion, 1, 2) & Format(Nver, "000")

		Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)

		Depura("Actualizando versión " & MiVersion & " a " & NewVer & "(" & Glo_Catalogo & ")", False)
		Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NewVer & ". Espere..."
		Cursor.Current = Cursors.WaitCursor
		Application.DoEvents()

		If Iniciando7 Then
			On Error Resume Next
		End If

		Dim Sqlci As String

		If Not Se_Sustituye_Tabla("ART") Then

			Sqlci = "ALTER TABLE ART ADD VENDIAART DECIMAL"
			Sql(Arregla_Sql(Sqlci), "", False, True)

		End If

		MiVersion = NewVer
		Sql("UPDATE VERSION SET VER = '" & NewVer & "'", "", False, True)

		Abriendo.Text = "Nueva versión " & NewVer & " actualizada"
		Application.DoEvents()

	End Sub
	''' <summary>
	''' Creates the VEIART table with a three-column unique key.
	''' </summary>
	Sub Version_650_651()

		Dim NewVer As String

		Dim Nver As Integer = Val(Mid(MiVersion, 3, 3)) + 1  'Actualiza
		NewVer = Mid(MiVersion, 1, 2) & Format(Nver, "000")

		Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)

		Depura("Actualizando versión " & MiVersion & " a " & NewVer & "(" & Glo_Catalogo & ")", False)
		Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NewVer & ". Espere..."
		Cursor.Current = Cursors.WaitCursor
		Application.DoEvents()

		If Iniciando7 Then
			On Error Resume Next
		End If

		Dim Sqlci As String

		Sqlci = "CREATE TABLE VEIART ( MATVEIART CHAR(12) NOT NULL ,  CODVEIART CHAR(15) NOT NULL ,  LINVEIART INTEGER NOT NULL ,  CANVEIART DECIMAL )"
		Sql(Arregla_Sql(Sqlci), "", False, True)

		' The key spans MATVEIART, CODVEIART and LINVEIART together, so one value of the first two
		' may repeat with different LINVEIART numbers.
		If SqlServer Then
			Sql("ALTER TABLE [VEIART] WITH NOCHECK ADD CONSTRAINT [I_VEIART] PRIMARY KEY CLUSTERED ([MATVEIART],[CODVEIART],[LINVEIART]) ON [PRIMARY]", "", False, True)
		Else
			Sql("CREATE UNIQUE INDEX [I_VEIART] ON [VEIART]([MATVEIART],[CODVEIART],[LINVEIART])", "", False, True)
		End If

		MiVersion = NewVer
		Sql("UPDATE VERSION SET VER = '" & NewVer & "'", "", False, True)

		Abriendo.Text = "Nueva versión " & NewVer & " actualizada"
		Application.DoEvents()

	End Sub
	''' <summary>
	''' Recreates the FN_SALDO_PERIODO function on SQL Server and creates the PARCAT table on every
	''' engine.
	''' </summary>
	Sub Version_649_650()

		Dim NewVer As String

		Dim Nver As Integer = Val(Mid(MiVersion, 3, 3)) + 1  'Actualiza
		NewVer = Mid(MiVersion, 1, 2) & Format(Nver, "000")

		Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)

		Depura("Actualizando versión " & MiVersion & " a " & NewVer & "(" & Glo_Catalogo & ")", False)
		Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NewVer & ". Espere..."
		Cursor.Current = Cursors.WaitCursor
		Application.DoEvents()

		If Iniciando7 Then
			On Error Resume Next
		End If

		Dim NomFun As String
		Dim Sqlci As String

		NomFun = "FN_SALDO_PERIODO"
		If SqlServer Then
			' The function is dropped first if present, so CREATE FUNCTION does not fail on a
			' database that already has it.
			Sql("IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = '" & NomFun & "' AND TYPE = 'FN') DROP FUNCTION " & NomFun, "", False, True)
			' When the start and end years differ, the balance is FN_SALDO from the start month
			' through month 12 of the start year plus months 1 through the end month of the end
			' year. For example, ANOI=1, MESI=10, ANOF=2, MESF=3 sums months 10–12 of year 1 and
			' 1–3 of year 2. When the years match, one FN_SALDO call covers MESI to MESF.
			Sql("CREATE FUNCTION " & NomFun & " (@CUE VARCHAR(10), @TIPO VARCHAR(1), @ANOI INT, @MESI INT, @ANOF INT, @MESF INT) RETURNS DECIMAL(16,2) AS  " &
				"BEGIN  " &
				"DECLARE @SALDO DECIMAL(16,2)  " &
				"IF @ANOI <> @ANOF    " &
				"SELECT @SALDO = DBO.FN_SALDO(@CUE,@TIPO,@ANOI,@MESI,12,'N','N') + DBO.FN_SALDO(@CUE,@TIPO,@ANOF,01,@MESF,'N','N') " &
				"IF @ANOI = @ANOF    " &
				"SELECT @SALDO = DBO.FN_SALDO(@CUE,@TIPO,@ANOI,@MESI,@MESF,'N','N') " &
				"RETURN @SALDO END ", "", False, True)
		End If

		Sqlci = "CREATE TABLE PARCAT ( CODPARCAT CHAR(5) NOT NULL ,  NOMPARCAT CHAR(35) NOT NULL ,  SELPARCAT CHAR(80) )"
		Sql(Arregla_Sql(Sqlci), "", False, True)

		' PARCAT gets uniqueness on CODPARCAT, using the same engine-dependent choice of clustered
		' key or unique index.
		If SqlServer Then
			Sql("ALTER TABLE [PARCAT] WITH NOCHECK ADD CONSTRAINT [I_PARCAT] PRIMARY KEY CLUSTERED ([CODPARCAT]) ON [PRIMARY]", "", False, True)
		Else
			Sql("CREATE UNIQUE INDEX [I_PARCAT] ON [PARCAT]([CODPARCAT])", "", False, True)
		End If

		MiVersion = NewVer
		Sql("UPDATE VERSION SET VER = '" & NewVer & "'", "", False, True)

		Abriendo.Text = "Nueva versión " & NewVer & " actualizada"
		Application.DoEvents()

	End Sub
	''' <summary>
	''' Widens the PA1CLI and PA1PRO columns to VARCHAR(50).
	''' </summary>
	Sub Version_648_649()

		Dim NewVer As String

		Dim Nver As Integer = Val(Mid(MiVersion, 3, 3)) + 1  'Actualiza
		NewVer = Mid(MiVersion, 1, 2) & Format(Nver, "000")

		Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)

		Depura("Actualizando versión " & MiVersion & " a " & NewVer & "(" & Glo_Catalogo & ")", False)
		Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NewVer & ". Espere..."
		Cursor.Current = Cursors.WaitCursor
		Application.DoEvents()

		If Iniciando7 Then
			On Error Resume Next
		End If

		' These ALTER COLUMN statements skip Arregla_Sql and are sent as written to whichever
		' engine is in use.
		Sql("ALTER TABLE CLI ALTER COLUMN PA1CLI VARCHAR(50)", "", False, True)

		Sql("ALTER TABLE PRO ALTER COLUMN PA1PRO VARCHAR(50)", "", False, True)

		MiVersion = NewVer
		Sql("UPDATE VERSION SET VER = '" & NewVer & "'", "", False, True)

		Abriendo.Text = "Nueva versión " & NewVer & " actualizada"
		Application.DoEvents()

	End Sub
	''' <summary>
	''' Adds the CATPAR column to PAR.
	''' </summary>
	Sub Version_647_648()

		Dim NewVer As String

		Dim Nver As Integer = Val(Mid(MiVersion, 3, 3)) + 1  'Actualiza
		NewVer = Mid(MiVersion, 1, 2) & Format(Nver, "000")

		Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)

		Depura("Actualizando versión " & MiVersion & " a " & NewVer & "(" & Glo_Catalogo & ")", False)
		Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NewVer & ". Espere..."
		Cursor.Current = Cursors.WaitCursor
		Application.DoEvents()

		If Iniciando7 Then
			On Error Resume Next
		End If

		Dim Sqlci As String

		Sqlci = "ALTER TABLE PAR ADD CATPAR CHAR(5)"
		Sql(Arregla_Sql(Sqlci), "", False, True)

		MiVersion = NewVer
		Sql("UPDATE VERSION SET VER = '" & NewVer & "'", "", False, True)

		Abriendo.Text = "Nueva versión " & NewVer & " actualizada"
		Application.DoEvents()

	End Sub
	''' <summary>
	''' Adds the CYCDECLI flag column to CLI.
	''' </summary>
	Sub Version_646_647()

		Dim NewVer As String

		Dim Nver As Integer = Val(Mid(MiVersion, 3, 3)) + 1  'Actualiza
		NewVer = Mid(MiVersion, 1, 2) & Format(Nver, "000")

		Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)

		Depura("Actualizando versión " & MiVersion & " a " & NewVer & "(" & Glo_Catalogo & ")", False)
		Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NewVer & ". Espere..."
		Cursor.Current = Cursors.WaitCursor
		Application.DoEvents()

		If Iniciando7 Then
			On Error Resume Next
		End If

		Dim Sqlci As String

		If SqlServer Then
			' On SQL Server the column is NOT NULL with default 'S', so existing rows are filled
			' with 'S'. The other branch adds a nullable column, leaving existing rows empty.
			Sqlci = "ALTER TABLE CLI ADD CYCDECLI CHAR(1) NOT NULL DEFAULT 'S'"
			Sql(Arregla_Sql(Sqlci), "", False, True)
		Else
			Sqlci = "ALTER TABLE CLI ADD CYCDECLI CHAR(1)"
			Sql(Arregla_Sql(Sqlci), "", False, True)
		End If

		MiVersion = NewVer
		Sql("UPDATE VERSION SET VER = '" & NewVer & "'", "", False, True)

		Abriendo.Text = "Nueva versión " & NewVer & " actualizada"
		Application.DoEvents()

	End Sub
	''' <summary>
	''' Adds two date columns to CLI and removes one specific PTOS row.
	''' </summary>
	Sub Version_645_646()

		Dim NewVer As String

		Dim Nver As Integer = Val(Mid(MiVersion, 3, 3)) + 1  'Actualiza
		NewVer = Mid(MiVersion, 1, 2) & Format(Nver, "000")

		Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)

		Depura("Actualizando versión " & MiVersion & " a " & NewVer & "(" & Glo_Catalogo & ")", False)
		Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NewVer & ". Espere..."
		Cursor.Current = Cursors.WaitCursor
		Application.DoEvents()

		If Iniciando7 Then
			On Error Resume Next
		End If

		Dim Sqlci As String

		Sqlci = "ALTER TABLE CLI ADD CYCFSCLI DATE"
		Sql(Arregla_Sql(Sqlci), "", False, True)

		Sqlci = "ALTER TABLE CLI ADD CYCFVCLI DATE"
		Sql(Arregla_Sql(Sqlci), "", False, True)

		' Only rows matching both the NPCPTOS and CLVPTOS values are deleted. If no row matches,
		' nothing changes.
		Sql("DELETE FROM PTOS WHERE NPCPTOS = 'EQUIPOMOVIL01' AND CLVPTOS = '5550000000'", "", False, True)

		MiVersion = NewVer
		Sql("UPDATE VERSION SET VER = '" & NewVer & "'", "", False, True)

		Abriendo.Text = "Nueva versión " & NewVer & " actualizada"
		Application.DoEvents()

	End Sub
	''' <summary>
	''' Adds the FASALM column to ALM.
	''' </summary>
	Sub Version_644_645()

		Dim NewVer As String

		Dim Nver As Integer = Val(Mid(MiVersion, 3, 3)) + 1  'Actualiza
		NewVer = Mid(MiVersion, 1, 2) & Format(Nver, "000")

		Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)

		Depura("Actualizando versión " & MiVersion & " a " & NewVer & "(" & Glo_Catalogo & ")", False)
		Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NewVer & ". Espere..."
		Cursor.Current = Cursors.WaitCursor
		Application.DoEvents()

		If Iniciando7 Then
			On Error Resume Next
		End If

		Dim Sqlci As String

		Sqlci = "ALTER TABLE ALM ADD FASALM CHAR(5)"
		Sql(Arregla_Sql(Sqlci), "", False, True)

		MiVersion = NewVer
		Sql("UPDATE VERSION SET VER = '" & NewVer & "'", "", False, True)

		Abriendo.Text = "Nueva versión " & NewVer & " actualizada"
		Application.DoEvents()

	End Sub

	''' <summary>
	''' Rebuilds three views over ART, FAM and SUB, on SQL Server only.
	''' </summary>
	Sub Version_643_644()

		Dim NewVer As String

		Dim Nver As Integer = Val(Mid(MiVersion, 3, 3)) + 1  'Actualiza
		NewVer = Mid(MiVersion, 1, 2) & Format(Nver, "000")

		Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)

		Depura("Actualizando versión " & MiVersion & " a " & NewVer & "(" & Glo_Catalogo & ")", False)
		Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NewVer & ". Espere..."
		Cursor.Current = Cursors.WaitCursor
		Application.DoEvents()

		If Iniciando7 Then
			On Error Resume Next
		End If

		If SqlServer Then
			Dim NomVie As String

			NomVie = "VI_ART_1"
			' Each view is dropped and recreated as SELECT * over its table. On SQL Server such a
			' view keeps the column list from when it was created, so recreating it picks up
			' columns added to the tables since then.
			Sql("IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = '" & NomVie & "' AND TYPE = 'V') DROP VIEW " & NomVie, "", False, True)
			Sql("CREATE VIEW " & NomVie & " AS SELECT * FROM ART ", "", False, True)
			NomVie = "VI_FAM_1"
			Sql("IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = '" & NomVie & "' AND TYPE = 'V') DROP VIEW " & NomVie, "", False, True)
			Sql("CREATE VIEW " & NomVie & " AS SELECT * FROM FAM ", "", False, True)
			NomVie = "VI_SUB_1"
			Sql("IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = '" & NomVie & "' AND TYPE = 'V') DROP VIEW " & NomVie, "", False, True)
			Sql("CREATE VIEW " & NomVie & " AS SELECT * FROM SUB ", "", False, True)
		End If

		MiVersion = NewVer
		Sql("UPDATE VERSION SET VER = '" & NewVer & "'", "", False, True)

		Abriendo.Text = "Nueva versión " & NewVer & " actualizada"
		Application.DoEvents()

	End Sub

	''' <summary>
	''' Adds the FECEMICAS date column to CAS.
	''' </summary>
	Sub Version_642_643()

		Dim NewVer As String

		Dim Nver As Integer = Val(Mid(MiVersion, 3, 3)) + 1  'Actualiza
		NewVer = Mid(MiVersion, 1, 2) & Format(Nver, "000")

		Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)

		Depura("Actualizando versión " & MiVersion & " a " & NewVer & "(" & Glo_Catalogo & ")", False)
		Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NewVer & ". Espere..."
		Cursor.Current = Cursors.WaitCursor
		Application.DoEvents()

		If Iniciando7 Then
			On Error Resume Next
		End If

		Dim Sqlci As String

		Sqlci = "ALTER TABLE CAS ADD FECEMICAS DATE"
		Sql(Arregla_Sql(Sqlci), "", False, True)

		MiVersion = NewVer
		Sql("UPDATE VERSION SET VER = '" & NewVer & "'", "", False, True)

		Abriendo.Text = "Nueva versión " & NewVer & " actualizada"
		Application.DoEvents()

	End Sub

	''' <summary>
	''' Creates the FN_VIMPCOB function on SQL Server only; other engines just get the version bump.
	''' </summary>
	Sub Version_641_642()

		Dim NewVer As String

		Dim Nver As Integer = Val(Mid(MiVersion, 3, 3)) + 1  'Actualiza
		NewVer = Mid(MiVersion, 1, 2) & Format(Nver, "000")

		Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)

		Depura("Actualizando versión " & MiVersion & " a " & NewVer & "(" & Glo_Catalogo & ")", False)
		Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NewVer & ". Espere..."
		Cursor.Current = Cursors.WaitCursor
		Application.DoEvents()

		If Iniciando7 Then
			On Error Resume Next
		End If

		If SqlServer Then
			Dim NomFun As String

			NomFun = "FN_VIMPCOB"
			Sql("IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = '" & NomFun & "' AND TYPE = 'FN') DROP FUNCTION " & NomFun, "", False, True)
			' The function sums VIMPCOB over COB rows matching all four of DOCCOB, TIPCOB, CDCCOB
			' and NRCCOB. The inner ISNULL counts null amounts as 0, and the outer ISNULL returns
			' 0 instead of NULL when no row matches.
			Sql("CREATE FUNCTION " & NomFun & " (@DOC CHAR(3), @TIP CHAR(1), @CDC INT, @NRC INT) RETURNS DECIMAL(16,5) AS  " &
		   "BEGIN     " &
		   "DECLARE @RESULT DECIMAL(16,5)    " &
		   "SELECT @RESULT = ISNULL(SUM(ISNULL(VIMPCOB,0)),0) FROM COB WHERE DOCCOB = @DOC AND TIPCOB = @TIP AND CDCCOB = @CDC AND NRCCOB = @NRC    " &
		   "RETURN @RESULT END ", "", False, True)
		End If

		MiVersion = NewVer
		Sql("UPDATE VERSION SET VER = '" & NewVer & "'", "", False, True)

		Abriendo.Text = "Nueva versión " & NewVer & " actualizada"
		Application.DoEvents()

	End Sub


End Class
