' Brings the database schema forward one version per method, from 1033 through 1038. Each method
' follows the same sequence: it derives the next version string from MiVersion, writes the current
' version prefixed with 'X' into VERSION, shows progress in Abriendo, runs its DDL through
' Arregla_Sql and Sql, then stores the new version both in MiVersion and in VERSION. The steps
' build on one another and must run in ascending order. Version_1034_1035 creates SII, which
' Version_1035_1036 alters. Version_1033_1034 creates CATFAM's CLI columns, which
' Version_1036_1037 replaces. Each step reads the MiVersion left by the one before it.
Partial Public Class FR_INICIO
    Inherits Form


	''' <summary>
	''' Adds twenty text/decimal column pairs to CES and two integer columns to ETX.
	''' </summary>
	Public Sub Version_1037_1038()
		Dim nueva_version As String
		Dim n_ver As Integer

		' Mid(MiVersion, 3, 4) takes characters 3 to 6 as the numeric part and keeps the first two
		' as a prefix. For example, "AB1037" yields n_ver 1038 and nueva_version "AB1038". Format
		' pads the number to four digits, and a non-numeric part gives Val 0, so the result would
		' be "AB0001".
		n_ver = Val(Mid(MiVersion, 3, 4)) + 1
		nueva_version = Mid(MiVersion, 1, 2) + Format(n_ver, "0000")
		' While the step runs, VER holds 'X' plus the old version. It only gets a plain version
		' value at the end, so an interrupted step leaves the X-prefixed value stored.
		Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")
		Depura("Actualizando versión " & MiVersion & " a " & nueva_version & "(" & Glo_Catalogo & ")")
		Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & nueva_version & ". Espere..."
		' The wait cursor and DoEvents let the label repaint before the DDL statements, which may
		' be slow, block the UI thread.
		Cursor.Current = Cursors.WaitCursor
		Application.DoEvents()

		Dim str As String

		' When Iniciando7 is set, a failing statement, for example a column that already exists,
		' is skipped and execution continues with the next line. Otherwise no error handler is
		' installed in this method.
		If Iniciando7 Then On Error Resume Next

		' With m from 21 to 40, Format(m, "00") produces T21CES/P21CES through T40CES/P40CES,
		' which is 40 ALTER statements in all.
		For m As Int16 = 21 To 40
			str = "ALTER TABLE CES ADD T" & Format(m, "00") & "CES VARCHAR(20)"
			Sql(Arregla_Sql(str))
			str = "ALTER TABLE CES ADD P" & Format(m, "00") & "CES DECIMAL"
			Sql(Arregla_Sql(str))
		Next

		str = "ALTER TABLE ETX ADD BULTOETX INTEGER"
		Sql(Arregla_Sql(str))
		str = "ALTER TABLE ETX ADD NBUETX INTEGER"
		Sql(Arregla_Sql(str))

		' MiVersion is updated before VERSION is rewritten, because the next step computes its own
		' target from MiVersion.
		MiVersion = nueva_version
		Sql("UPDATE VERSION SET VER = '" & nueva_version & "'")
		Abriendo.Text = "Nueva versión " & nueva_version & " actualizada"
		Application.DoEvents()
	End Sub

	''' <summary>
	''' Replaces CATFAM's ten CLIxxCATFAM columns with CLxxCATFAM columns of the same VARCHAR(12)
	''' type.
	''' </summary>
	Public Sub Version_1036_1037()
		Dim nueva_version As String
		Dim n_ver As Integer

		n_ver = Val(Mid(MiVersion, 3, 4)) + 1
		nueva_version = Mid(MiVersion, 1, 2) + Format(n_ver, "0000")
		Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")
		Depura("Actualizando versión " & MiVersion & " a " & nueva_version & "(" & Glo_Catalogo & ")")
		Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & nueva_version & ". Espere..."
		Cursor.Current = Cursors.WaitCursor
		Application.DoEvents()

		Dim str As String

		If Iniciando7 Then On Error Resume Next

		' The drops run before the adds. Values held in the CLI columns are not copied into the
		' new CL columns.
		str = "ALTER TABLE CATFAM DROP COLUMN CLI01CATFAM"
		Sql(Arregla_Sql(str))

		str = "ALTER TABLE CATFAM DROP COLUMN CLI02CATFAM"
		Sql(Arregla_Sql(str))

		str = "ALTER TABLE CATFAM DROP COLUMN CLI03CATFAM"
		Sql(Arregla_Sql(str))

		str = "ALTER TABLE CATFAM DROP COLUMN CLI04CATFAM"
		Sql(Arregla_Sql(str))

		str = "ALTER TABLE CATFAM DROP COLUMN CLI05CATFAM"
		Sql(Arregla_Sql(str))

		str = "ALTER TABLE CATFAM DROP COLUMN CLI06CATFAM"
		Sql(Arregla_Sql(str))

		str = "ALTER TABLE CATFAM DROP COLUMN CLI07CATFAM"
		Sql(Arregla_Sql(str))

		str = "ALTER TABLE CATFAM DROP COLUMN CLI08CATFAM"
		Sql(Arregla_Sql(str))

		str = "ALTER TABLE CATFAM DROP COLUMN CLI09CATFAM"
		Sql(Arregla_Sql(str))

		str = "ALTER TABLE CATFAM DROP COLUMN CLI10CATFAM"
		Sql(Arregla_Sql(str))

		str = "ALTER TABLE CATFAM ADD CL01CATFAM VARCHAR(12)"
		Sql(Arregla_Sql(str))

		str = "ALTER TABLE CATFAM ADD CL02CATFAM VARCHAR(12)"
		Sql(Arregla_Sql(str))

		str = "ALTER TABLE CATFAM ADD CL03CATFAM VARCHAR(12)"
		Sql(Arregla_Sql(str))

		str = "ALTER TABLE CATFAM ADD CL04CATFAM VARCHAR(12)"
		Sql(Arregla_Sql(str))

		str = "ALTER TABLE CATFAM ADD CL05CATFAM VARCHAR(12)"
		Sql(Arregla_Sql(str))

		str = "ALTER TABLE CATFAM ADD CL06CATFAM VARCHAR(12)"
		Sql(Arregla_Sql(str))

		str = "ALTER TABLE CATFAM ADD CL07CATFAM VARCHAR(12)"
		Sql(Arregla_Sql(str))

		str = "ALTER TABLE CATFAM ADD CL08CATFAM VARCHAR(12)"
		Sql(Arregla_Sql(str))

		str = "ALTER TABLE CATFAM ADD CL09CATFAM VARCHAR(12)"
		Sql(Arregla_Sql(str))

		str = "ALTER TABLE CATFAM ADD CL10CATFAM VARCHAR(12)"
		Sql(Arregla_Sql(str))

		MiVersion = nueva_version
		Sql("UPDATE VERSION SET VER = '" & nueva_version & "'")
		Abriendo.Text = "Nueva versión " & nueva_version & " actualizada"
		Application.DoEvents()
	End Sub

	''' <summary>
	''' Sets fourteen SII numeric columns to DECIMAL(19,6), the same type CREATE TABLE SII uses in
	''' Version_1034_1035.
	''' </summary>
	Public Sub Version_1035_1036()
		Dim nueva_version As String
		Dim n_ver As Integer

		n_ver = Val(Mid(MiVersion, 3, 4)) + 1
		nueva_version = Mid(MiVersion, 1, 2) + Format(n_ver, "0000")
		Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")
		Depura("Actualizando versión " & MiVersion & " a " & nueva_version & "(" & Glo_Catalogo & ")")
		Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & nueva_version & ". Espere..."
		Cursor.Current = Cursors.WaitCursor
		Application.DoEvents()

		Dim str As String

		If Iniciando7 Then On Error Resume Next

		' Covers HORSII, TOTSII and, for each of the four groups 01 to 04, the PIV, BAI and IIV
		' columns.
		str = "ALTER TABLE SII ALTER COLUMN HORSII DECIMAL(19,6)"
		Sql(Arregla_Sql(str))

		str = "ALTER TABLE SII ALTER COLUMN TOTSII DECIMAL(19,6)"
		Sql(Arregla_Sql(str))

		str = "ALTER TABLE SII ALTER COLUMN PIV01SII DECIMAL(19,6)"
		Sql(Arregla_Sql(str))

		str = "ALTER TABLE SII ALTER COLUMN BAI01SII DECIMAL(19,6)"
		Sql(Arregla_Sql(str))

		str = "ALTER TABLE SII ALTER COLUMN IIV01SII DECIMAL(19,6)"
		Sql(Arregla_Sql(str))

		str = "ALTER TABLE SII ALTER COLUMN PIV02SII DECIMAL(19,6)"
		Sql(Arregla_Sql(str))

		str = "ALTER TABLE SII ALTER COLUMN BAI02SII DECIMAL(19,6)"
		Sql(Arregla_Sql(str))

		str = "ALTER TABLE SII ALTER COLUMN IIV02SII DECIMAL(19,6)"
		Sql(Arregla_Sql(str))

		str = "ALTER TABLE SII ALTER COLUMN PIV03SII DECIMAL(19,6)"
		Sql(Arregla_Sql(str))

		str = "ALTER TABLE SII ALTER COLUMN BAI03SII DECIMAL(19,6)"
		Sql(Arregla_Sql(str))

		str = "ALTER TABLE SII ALTER COLUMN IIV03SII DECIMAL(19,6)"
		Sql(Arregla_Sql(str))

		str = "ALTER TABLE SII ALTER COLUMN PIV04SII DECIMAL(19,6)"
		Sql(Arregla_Sql(str))

		str = "ALTER TABLE SII ALTER COLUMN BAI04SII DECIMAL(19,6)"
		Sql(Arregla_Sql(str))

		str = "ALTER TABLE SII ALTER COLUMN IIV04SII DECIMAL(19,6)"
		Sql(Arregla_Sql(str))

		MiVersion = nueva_version
		Sql("UPDATE VERSION SET VER = '" & nueva_version & "'")
		Abriendo.Text = "Nueva versión " & nueva_version & " actualizada"
		Application.DoEvents()
	End Sub

	''' <summary>
	''' Creates the SII table and its unique key on REGSII, DOCSII, TIPSII and NUMSII.
	''' </summary>
	Public Sub Version_1034_1035()
		Dim nueva_version As String
		Dim n_ver As Integer

		n_ver = Val(Mid(MiVersion, 3, 4)) + 1
		nueva_version = Mid(MiVersion, 1, 2) + Format(n_ver, "0000")
		Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")
		Depura("Actualizando versión " & MiVersion & " a " & nueva_version & "(" & Glo_Catalogo & ")")
		Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & nueva_version & ". Espere..."
		Cursor.Current = Cursors.WaitCursor
		Application.DoEvents()

		Dim str As String

		If Iniciando7 Then On Error Resume Next

		' The four key columns, FECSII and HORSII are NOT NULL. Every other column accepts nulls,
		' including TOTSII and the three columns of each of the four numbered groups.
		str = "CREATE TABLE SII ( REGSII CHAR(6) NOT NULL , " & _
				" DOCSII CHAR(3) NOT NULL , " & _
				" TIPSII CHAR(1) NOT NULL , " & _
				" NUMSII INTEGER NOT NULL , " & _
				" FECSII DATE NOT NULL , " & _
				" HORSII DECIMAL(19,6) NOT NULL , " & _
				"TOTSII DECIMAL(19,6) , " & _
				" NOMSII VARCHAR(150) , " & _
				" NIFSII VARCHAR(50) , " & _
				" PIV01SII DECIMAL(19,6) , " & _
				" BAI01SII DECIMAL(19,6) , " & _
				" IIV01SII DECIMAL(19,6) , " & _
				" PIV02SII DECIMAL(19,6) , " & _
				" BAI02SII DECIMAL(19,6) , " & _
				" IIV02SII DECIMAL(19,6) , " & _
				" PIV03SII DECIMAL(19,6) , " & _
				" BAI03SII DECIMAL(19,6) , " & _
				" IIV03SII DECIMAL(19,6) , " & _
				" PIV04SII DECIMAL(19,6) , " & _
				" BAI04SII DECIMAL(19,6) , " & _
				" IIV04SII DECIMAL(19,6) , " & _
				" ESTREGSII CHAR(1) , " & _
				" ESTCUASII CHAR(1) )"

		Sql(Arregla_Sql(str))

		' On SQL Server the key becomes a clustered primary key. Otherwise a unique index with the
		' same name and columns is created instead.
		If SqlServer Then
			Sql("ALTER TABLE [SII] WITH NOCHECK ADD" & vbNewLine & _
						"  CONSTRAINT [I_SII]  PRIMARY KEY CLUSTERED" & vbNewLine & _
						"  (" & vbNewLine & _
						"		[REGSII]," & vbNewLine & _
						"		[DOCSII]," & vbNewLine & _
						"		[TIPSII]," & vbNewLine & _
						"		[NUMSII]" & vbNewLine &
						"  )  ON [PRIMARY] ", , False)
		Else
			Sql("CREATE UNIQUE INDEX [I_SII] ON [SII](" & _
						 "[REGSII], " & _
						 "[DOCSII], " & _
						 "[TIPSII], " & _
						 "[NUMSII])")
		End If

		MiVersion = nueva_version
		' Unlike the other steps, the final VERSION update here passes False as Sql's third
		' argument, as the SQL Server key statement above also does.
		Sql("UPDATE VERSION SET VER = '" & nueva_version & "'", , False)
		Abriendo.Text = "Nueva versión " & nueva_version & " actualizada"
		Application.DoEvents()
	End Sub

	''' <summary>
	''' Creates the catalogue tables CATFAM, CATART, CATSUS and CATREL, adds five SECxxDES columns
	''' to DES, and seeds twenty PARUSU parameters.
	''' </summary>
	Public Sub Version_1033_1034()
		Dim nueva_version As String
		Dim n_ver As Integer

		n_ver = Val(Mid(MiVersion, 3, 4)) + 1
		nueva_version = Mid(MiVersion, 1, 2) + Format(n_ver, "0000")
		Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")
		Depura("Actualizando versión " & MiVersion & " a " & nueva_version & "(" & Glo_Catalogo & ")")
		Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & nueva_version & ". Espere..."
		Cursor.Current = Cursors.WaitCursor
		Application.DoEvents()

		Dim str As String
		Dim ico As Int16

		If Iniciando7 Then On Error Resume Next

		' ACTCATFAM defaults to 'S' when an insert omits it. The CLI01–CLI10 columns created here
		' are dropped again by Version_1036_1037.
		str = "CREATE TABLE CATFAM ( CODCATFAM VARCHAR(10) NOT NULL , " & _
					" ACTCATFAM CHAR(1) NOT NULL DEFAULT 'S' , " & _
					" DESCATFAM VARCHAR(65) NOT NULL ," & _
					"CLI01CATFAM VARCHAR(12) , " & _
					"CLI02CATFAM VARCHAR(12) , " & _
					"CLI03CATFAM VARCHAR(12) , " & _
					"CLI04CATFAM VARCHAR(12) , " & _
					"CLI05CATFAM VARCHAR(12) , " & _
					"CLI06CATFAM VARCHAR(12) , " & _
					"CLI07CATFAM VARCHAR(12) , " & _
					"CLI08CATFAM VARCHAR(12) , " & _
					"CLI09CATFAM VARCHAR(12) , " & _
					"CLI10CATFAM VARCHAR(12) )"
		Sql(Arregla_Sql(str))
		' Each table in this step gets the same key treatment: a clustered primary key on SQL
		' Server, a unique index elsewhere.
		If SqlServer Then
			Sql("ALTER TABLE [CATFAM] WITH NOCHECK ADD" & vbNewLine & _
				"  CONSTRAINT [I_CATFAM]  PRIMARY KEY CLUSTERED" & vbNewLine & _
				"  (" & vbNewLine & _
				"		[CODCATFAM]" & vbNewLine &
				"  )  ON [PRIMARY] ")
		Else
			Sql("CREATE UNIQUE INDEX [I_CATFAM] ON [CATFAM](" & _
				 "[CODCATFAM])")
		End If

		' CATART is keyed only by CODCATART. ARTCATART, FAMCATART and POSCATART are required but
		' not part of the key.
		str = "CREATE TABLE CATART ( CODCATART INTEGER NOT NULL , " & _
					" ARTCATART VARCHAR(15) NOT NULL , " & _
					" FAMCATART VARCHAR(10) NOT NULL ," & _
					"POSCATART INTEGER NOT NULL) "
		Sql(Arregla_Sql(str))
		If SqlServer Then
			Sql("ALTER TABLE [CATART] WITH NOCHECK ADD" & vbNewLine & _
				"  CONSTRAINT [I_CATART]  PRIMARY KEY CLUSTERED" & vbNewLine & _
				"  (" & vbNewLine & _
				"		[CODCATART]" & vbNewLine &
				"  )  ON [PRIMARY] ")
		Else
			Sql("CREATE UNIQUE INDEX [I_CATART] ON [CATART](" & _
				 "[CODCATART])")
		End If

		' CATSUS and CATREL both use a two-column key of an article code and a second code, so the
		' same pair cannot be stored twice.
		str = "CREATE TABLE CATSUS ( ARTCATSUS VARCHAR(15) NOT NULL , " & _
					" SUSCATSUS VARCHAR(15) NOT NULL , " & _
					" OBSCATSUS MEMO ) "
		Sql(Arregla_Sql(str))
		If SqlServer Then
			Sql("ALTER TABLE [CATSUS] WITH NOCHECK ADD" & vbNewLine & _
				"  CONSTRAINT [I_CATSUS]  PRIMARY KEY CLUSTERED" & vbNewLine & _
				"  (" & vbNewLine & _
				"		[ARTCATSUS]," & vbNewLine & _
				"		[SUSCATSUS]" & vbNewLine & _
				"  )  ON [PRIMARY] ")
		Else
			Sql("CREATE UNIQUE INDEX [I_CATSUS] ON [CATSUS](" & _
				 "[ARTCATSUS], " & _
				 "[SUSCATSUS])")
		End If

		str = "CREATE TABLE CATREL ( ARTCATREL VARCHAR(15) NOT NULL , " & _
					" RELCATREL VARCHAR(15) NOT NULL , " & _
					" OBSCATREL MEMO ) "
		Sql(Arregla_Sql(str))
		If SqlServer Then
			Sql("ALTER TABLE [CATREL] WITH NOCHECK ADD" & vbNewLine & _
				"  CONSTRAINT [I_CATREL]  PRIMARY KEY CLUSTERED" & vbNewLine & _
				"  (" & vbNewLine & _
				"		[ARTCATREL]," & vbNewLine & _
				"		[RELCATREL]" & vbNewLine & _
				"  )  ON [PRIMARY] ")
		Else
			Sql("CREATE UNIQUE INDEX [I_CATREL] ON [CATREL](" & _
				 "[ARTCATREL], " & _
				 "[RELCATREL])")
		End If

		'**********************************
		str = "ALTER TABLE DES ADD SEC01DES VARCHAR(10)"
		' Adds SEC01DES to SEC05DES, five VARCHAR(10) columns, to DES.
		Sql(Arregla_Sql(str))
		str = "ALTER TABLE DES ADD SEC02DES VARCHAR(10)"
		Sql(Arregla_Sql(str))
		str = "ALTER TABLE DES ADD SEC03DES VARCHAR(10)"
		Sql(Arregla_Sql(str))
		str = "ALTER TABLE DES ADD SEC04DES VARCHAR(10)"
		Sql(Arregla_Sql(str))
		str = "ALTER TABLE DES ADD SEC05DES VARCHAR(10)"
		Sql(Arregla_Sql(str))


		' Inserts PARUSU001 to PARUSU020. Each row has an empty VALPAR, a NOMPAR equal to its
		' code, USUPAR 'XTODOS' and CATPAR 'USU'. These strings go to Sql directly rather than
		' through Arregla_Sql.
		For ico = 1 To 20
			str = "INSERT INTO PAR (CODPAR,VALPAR,NOMPAR,USUPAR,CATPAR) VALUES (" & _
					"'PARUSU" & Format(ico, "000") & "'" & "," & _
					"'" & "" & "'" & "," & _
					"'PARUSU" & Format(ico, "000") & "'" & "," & _
					"'XTODOS'" & "," & _
					"'" & "USU" & "'" & ")"
			Sql(str, , False)
		Next

		' The stored version now matches MiVersion, so a later Version_1034_1035 call would start
		' from this value.
		MiVersion = nueva_version
		Sql("UPDATE VERSION SET VER = '" & nueva_version & "'")
		Abriendo.Text = "Nueva versión " & nueva_version & " actualizada"
		Application.DoEvents()
	End Sub


End Class
