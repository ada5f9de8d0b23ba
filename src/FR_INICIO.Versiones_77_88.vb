' Schema upgrade steps, each moving the database from one version to the next by running SQL
' through Sql and updating the text of Abriendo. Every step follows the same frame: derive the
' next version from the shared MiVersion, mark the VERSION table with an X-prefixed copy of the
' current version, apply its own changes, then store the new version in both MiVersion and
' VERSION. Each step reads MiVersion as the previous one left it, so the steps chain only when
' called in ascending order. Later steps rework columns that earlier ones created, such as NCADPL
' in DPL and CLIFAUETI in FAUETI. When Iniciando7 is True, a failing statement inside a step is
' skipped and the step still records the new version.
Partial Public Class FR_INICIO
    Inherits System.Windows.Forms.Form

	Public Sub Version_87_88()
		Dim NUEVAVER As String
		Dim NUMVER As Integer
		Dim CADSQL As String
		Dim LLAMADO As Boolean
		' The number comes from characters 3 to 5 of MiVersion, not from the method name, so a
		' step always advances by exactly one from whatever is stored: 'xx087' gives 88 and
		' NUEVAVER 'xx088'. Val of an empty or non-numeric slice is 0, giving '001'. A slice of
		' 999 gives 1000, which the "000" format keeps as four digits.
		NUMVER = Val(Mid(MiVersion, 3, 3)) + 1
		NUEVAVER = Mid(MiVersion, 1, 2) & Format(NUMVER, "000")
		' Before any change, VER is overwritten with an X in front of the current version. It
		' stays that way until the final update, so a step that stops part way leaves the marker
		' instead of a plain version.
		CADSQL = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
		Call Sql(CADSQL, "", False, True)
		Depura("Actualizando versión " & MiVersion & " a " & NUEVAVER & "(" & Glo_Catalogo & ")", False)
		Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NUEVAVER & ". Espere..."
		' The wait cursor and DoEvents let the new label text paint before the SQL work holds the
		' UI thread; the cursor is not reset in this method.
		Cursor.Current = Cursors.WaitCursor
		Application.DoEvents()
		' On Error Resume Next is set only when Iniciando7 is True. Then a failing DROP or ADD,
		' for example on a column that is already in the requested state, is skipped and the step
		' still records the new version. Otherwise the first error leaves the method with VER
		' still X-prefixed.
		If Iniciando7 = True Then On Error Resume Next
        '----------------------------------------------------
        CADSQL = "ALTER TABLE FAUETI DROP COLUMN CLIFAUETI" : CADSQL = Arregla_Sql(CADSQL) : Call Sql(CADSQL, "", False, True)
        CADSQL = "ALTER TABLE FAUETI ADD CLIFAUETI DECIMAL" : CADSQL = Arregla_Sql(CADSQL) : Call Sql(CADSQL, "", False, True)
        '----------------------------------------------------
        MiVersion = NUEVAVER
		' Writing the plain version last clears the X marker, and this is what makes the step
		' count as done.
		CADSQL = "UPDATE VERSION SET VER = '" & NUEVAVER & "'" : Call Sql(CADSQL, "", False, True)
		Depura("Actualizada versión " & MiVersion & "(" & Glo_Catalogo & ")")
		Abriendo.Text = "Nueva versión " & NUEVAVER & " actualizada"
		Application.DoEvents()
	End Sub

	''' <summary>
	''' Creates the FAUETI table and its unique index; CLIFAUETI starts here as CHAR(50) and becomes
	''' DECIMAL in Version_87_88.
	''' </summary>
	Public Sub Version_86_87()
		Dim NUEVAVER As String
		Dim NUMVER As Integer
		Dim CADSQL As String
		Dim LLAMADO As Boolean
		NUMVER = Val(Mid(MiVersion, 3, 3)) + 1
		NUEVAVER = Mid(MiVersion, 1, 2) & Format(NUMVER, "000")
		CADSQL = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
		Call Sql(CADSQL, "", False, True)
		Depura("Actualizando versión " & MiVersion & " a " & NUEVAVER & "(" & Glo_Catalogo & ")", False)
		Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NUEVAVER & ". Espere..."
		Cursor.Current = Cursors.WaitCursor
		Application.DoEvents()
		If Iniciando7 = True Then On Error Resume Next
        '----------------------------------------------------
        CADSQL = "CREATE TABLE FAUETI " _
            & "( DOCFAUETI CHAR(3), " _
            & " TIPFAUETI CHAR(1), " _
            & " CDCFAUETI DECIMAL, " _
            & " NUMFAUETI DECIMAL, " _
            & " CLIFAUETI CHAR(50), " _
            & " DESFAUETI CHAR(35), " _
            & " XXXFAUETI CHAR(50), " _
            & " DIEFAUETI CHAR(50), " _
            & " DIRFAUETI CHAR(50), " _
            & " POBFAUETI  CHAR(35), " _
            & " CPOFAUETI  CHAR(5), " _
            & " PROFAUETI  CHAR(12), " _
            & " MERFAUETI  CHAR(35), " _
            & " PORFAUETI  CHAR(1), " _
            & " ESTFAUETI  CHAR(2), " _
            & " EMBFAUETI  CHAR(1), " _
            & " NBUFAUETI  DECIMAL, " _
            & " FMEFAUETI  CHAR(35), " _
            & " NREFAUETI  CHAR(20), " _
            & " SREFAUETI  CHAR(20), " _
            & " TXTFAUETI  CHAR(60), " _
            & " EA1FAUETI  CHAR(13), " _
            & " EA2FAUETI  CHAR(13), " _
            & " EMAFAUETI  CHAR(35), " _
            & " IPOFAUETI  DECIMAL, " _
            & " NU2FAUETI  DECIMAL, " _
            & " PESFAUETI  DECIMAL, " _
            & " LT1FAUETI  CHAR(10), " _
            & " LT2FAUETI  CHAR(10), " _
            & " LT3FAUETI  CHAR(10), " _
            & " LT4FAUETI  CHAR(10), " _
            & " LT5FAUETI  CHAR(10) )"
        CADSQL = Arregla_Sql(CADSQL) : Call Sql(CADSQL, "", False, True)
        ' The unique index makes DOCFAUETI, TIPFAUETI, CDCFAUETI and NUMFAUETI together a key, so
        ' a second row with the same four values is rejected. It needs the table created just
        ' above; if that statement failed while errors are skipped, this one fails too and is
        ' passed over.
        CADSQL = "CREATE UNIQUE INDEX [I_FAUETI] ON [FAUETI]([DOCFAUETI],[TIPFAUETI],[CDCFAUETI],[NUMFAUETI])" : Call Sql(CADSQL, "", False, True)
        '----------------------------------------------------
        MiVersion = NUEVAVER
		CADSQL = "UPDATE VERSION SET VER = '" & NUEVAVER & "'" : Call Sql(CADSQL, "", False, True)
		Depura("Actualizada versión " & MiVersion & "(" & Glo_Catalogo & ")")
		Abriendo.Text = "Nueva versión " & NUEVAVER & " actualizada"
		Application.DoEvents()
	End Sub
	''' <summary>
	''' Changes NCADPL in DPL from the CHAR(3) given in Version_80_81 to DECIMAL by dropping and
	''' re-adding it, which discards its stored values.
	''' </summary>
	Public Sub Version_85_86()
		Dim NUEVAVER As String
		Dim NUMVER As Integer
		Dim CADSQL As String
		Dim LLAMADO As Boolean
		NUMVER = Val(Mid(MiVersion, 3, 3)) + 1
		NUEVAVER = Mid(MiVersion, 1, 2) & Format(NUMVER, "000")
		CADSQL = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
		Call Sql(CADSQL, "", False, True)
		Depura("Actualizando versión " & MiVersion & " a " & NUEVAVER & "(" & Glo_Catalogo & ")", False)
		Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NUEVAVER & ". Espere..."
		Cursor.Current = Cursors.WaitCursor
		Application.DoEvents()
		If Iniciando7 = True Then On Error Resume Next
		'----------------------------------------------------
		CADSQL = "ALTER TABLE DPL DROP COLUMN NCADPL" : CADSQL = Arregla_Sql(CADSQL) : Call Sql(CADSQL, "", False, True)
		' When errors are skipped, this ADD runs even if the DROP failed, and it succeeds only if
		' the column is gone by then.
		CADSQL = "ALTER TABLE DPL ADD NCADPL DECIMAL" : CADSQL = Arregla_Sql(CADSQL) : Call Sql(CADSQL, "", False, True)
		'----------------------------------------------------
		MiVersion = NUEVAVER
		CADSQL = "UPDATE VERSION SET VER = '" & NUEVAVER & "'" : Call Sql(CADSQL, "", False, True)
		Depura("Actualizada versión " & MiVersion & "(" & Glo_Catalogo & ")")
		Abriendo.Text = "Nueva versión " & NUEVAVER & " actualizada"
		Application.DoEvents()
	End Sub
	''' <summary>
	''' Adds the one-character column ALMENV to ENV and gives it a value in every row.
	''' </summary>
	Public Sub Version_84_85()
		Dim NUEVAVER As String
		Dim NUMVER As Integer
		Dim CADSQL As String
		Dim LLAMADO As Boolean
		NUMVER = Val(Mid(MiVersion, 3, 3)) + 1
		NUEVAVER = Mid(MiVersion, 1, 2) & Format(NUMVER, "000")
		CADSQL = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
		Call Sql(CADSQL, "", False, True)
		Depura("Actualizando versión " & MiVersion & " a " & NUEVAVER & "(" & Glo_Catalogo & ")", False)
		Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NUEVAVER & ". Espere..."
		Cursor.Current = Cursors.WaitCursor
		Application.DoEvents()
		If Iniciando7 = True Then On Error Resume Next
		'----------------------------------------------------
		CADSQL = "ALTER TABLE ENV ADD ALMENV CHAR(1)" : CADSQL = Arregla_Sql(CADSQL) : Call Sql(CADSQL, "", False, True)
		' The ALTER leaves the new column without a value in existing rows, so every row in ENV is
		' set to 'N' here. With errors skipped, this UPDATE still runs if the ALTER failed because
		' the column already existed, and it overwrites any values already stored.
		CADSQL = "UPDATE ENV SET ALMENV = 'N'" : CADSQL = Arregla_Sql(CADSQL) : Call Sql(CADSQL, "", False, True)
		'----------------------------------------------------
		MiVersion = NUEVAVER
		CADSQL = "UPDATE VERSION SET VER = '" & NUEVAVER & "'" : Call Sql(CADSQL, "", False, True)
		Depura("Actualizada versión " & MiVersion & "(" & Glo_Catalogo & ")")
		Abriendo.Text = "Nueva versión " & NUEVAVER & " actualizada"
		Application.DoEvents()
	End Sub
	''' <summary>
	''' Adds the decimal column UCADPL to DPL, the table created in Version_80_81.
	''' </summary>
	Public Sub Version_83_84()
		Dim NUEVAVER As String
		Dim NUMVER As Integer
		Dim CADSQL As String
		Dim LLAMADO As Boolean
		NUMVER = Val(Mid(MiVersion, 3, 3)) + 1
		NUEVAVER = Mid(MiVersion, 1, 2) & Format(NUMVER, "000")
		CADSQL = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
		Call Sql(CADSQL, "", False, True)
		Depura("Actualizando versión " & MiVersion & " a " & NUEVAVER & "(" & Glo_Catalogo & ")", False)
		Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NUEVAVER & ". Espere..."
		Cursor.Current = Cursors.WaitCursor
		Application.DoEvents()
		If Iniciando7 = True Then On Error Resume Next
		'----------------------------------------------------
		CADSQL = "ALTER TABLE DPL ADD UCADPL DECIMAL" : CADSQL = Arregla_Sql(CADSQL) : Call Sql(CADSQL, "", False, True)
		'----------------------------------------------------
		MiVersion = NUEVAVER
		CADSQL = "UPDATE VERSION SET VER = '" & NUEVAVER & "'" : Call Sql(CADSQL, "", False, True)
		Depura("Actualizada versión " & MiVersion & "(" & Glo_Catalogo & ")")
		Abriendo.Text = "Nueva versión " & NUEVAVER & " actualizada"
		Application.DoEvents()
	End Sub
	''' <summary>
	''' Adds the same kind of decimal column to two tables: IRECO1 to CO1 and IREPA1 to PA1.
	''' </summary>
	Public Sub Version_82_83()
		Dim NUEVAVER As String
		Dim NUMVER As Integer
		Dim CADSQL As String
		Dim LLAMADO As Boolean
		NUMVER = Val(Mid(MiVersion, 3, 3)) + 1
		NUEVAVER = Mid(MiVersion, 1, 2) & Format(NUMVER, "000")
		CADSQL = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
		Call Sql(CADSQL, "", False, True)
		Depura("Actualizando versión " & MiVersion & " a " & NUEVAVER & "(" & Glo_Catalogo & ")", False)
		Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NUEVAVER & ". Espere..."
		Cursor.Current = Cursors.WaitCursor
		Application.DoEvents()
		If Iniciando7 = True Then On Error Resume Next
		'----------------------------------------------------
		CADSQL = "ALTER TABLE CO1 ADD IRECO1 DECIMAL" : CADSQL = Arregla_Sql(CADSQL) : Call Sql(CADSQL, "", False, True)
		CADSQL = "ALTER TABLE PA1 ADD IREPA1 DECIMAL" : CADSQL = Arregla_Sql(CADSQL) : Call Sql(CADSQL, "", False, True)
		'----------------------------------------------------
		MiVersion = NUEVAVER
		CADSQL = "UPDATE VERSION SET VER = '" & NUEVAVER & "'" : Call Sql(CADSQL, "", False, True)
		Depura("Actualizada versión " & MiVersion & "(" & Glo_Catalogo & ")")
		Abriendo.Text = "Nueva versión " & NUEVAVER & " actualizada"
		Application.DoEvents()
	End Sub
	''' <summary>
	''' Adds the decimal columns RIACLI to CLI and RIAPRO to PRO.
	''' </summary>
	Public Sub Version_81_82()
		Dim NUEVAVER As String
		Dim NUMVER As Integer
		Dim CADSQL As String
		Dim LLAMADO As Boolean
		NUMVER = Val(Mid(MiVersion, 3, 3)) + 1
		NUEVAVER = Mid(MiVersion, 1, 2) & Format(NUMVER, "000")
		CADSQL = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
		Call Sql(CADSQL, "", False, True)
		Depura("Actualizando versión " & MiVersion & " a " & NUEVAVER & "(" & Glo_Catalogo & ")", False)
		Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NUEVAVER & ". Espere..."
		Cursor.Current = Cursors.WaitCursor
		Application.DoEvents()
		If Iniciando7 = True Then On Error Resume Next
		'----------------------------------------------------
		CADSQL = "ALTER TABLE CLI ADD RIACLI DECIMAL" : CADSQL = Arregla_Sql(CADSQL) : Call Sql(CADSQL, "", False, True)
		CADSQL = "ALTER TABLE PRO ADD RIAPRO DECIMAL" : CADSQL = Arregla_Sql(CADSQL) : Call Sql(CADSQL, "", False, True)
		'----------------------------------------------------
		MiVersion = NUEVAVER
		CADSQL = "UPDATE VERSION SET VER = '" & NUEVAVER & "'" : Call Sql(CADSQL, "", False, True)
		Depura("Actualizada versión " & MiVersion & "(" & Glo_Catalogo & ")")
		Abriendo.Text = "Nueva versión " & NUEVAVER & " actualizada"
		Application.DoEvents()
	End Sub

	''' <summary>
	''' Adds CYC columns to CLI and PRO, creates DPL with its unique key, and inserts three CFGTRA
	''' rows, CONTAP-01 to CONTAP-03.
	''' </summary>
	Public Sub Version_80_81()
		Dim NUEVAVER As String
		Dim NUMVER As Integer
		Dim CADSQL As String
		Dim LLAMADO As Boolean
		NUMVER = Val(Mid(MiVersion, 3, 3)) + 1
		NUEVAVER = Mid(MiVersion, 1, 2) & Format(NUMVER, "000")
		CADSQL = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
		Call Sql(CADSQL, "", False, True)
		Depura("Actualizando versión " & MiVersion & " a " & NUEVAVER & "(" & Glo_Catalogo & ")", False)
		Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NUEVAVER & ". Espere..."
		Cursor.Current = Cursors.WaitCursor
		Application.DoEvents()
		If Iniciando7 = True Then On Error Resume Next
		'----------------------------------------------------
		CADSQL = "ALTER TABLE CLI ADD CYCCLI DECIMAL" : CADSQL = Arregla_Sql(CADSQL) : Call Sql(CADSQL, "", False, True)
		CADSQL = "ALTER TABLE PRO ADD CYCPRO DECIMAL" : CADSQL = Arregla_Sql(CADSQL) : Call Sql(CADSQL, "", False, True)
		' DPL is created with NCADPL as CHAR(3); Version_85_86 later replaces it with a DECIMAL
		' column.
		CADSQL = "CREATE TABLE DPL " _
					 & "( DOCDPL CHAR(3), " _
					 & " TIPDPL CHAR(1), " _
					 & " NUMDPL DECIMAL, " _
					 & " LINDPL DECIMAL, " _
					 & " CARDPL CHAR(50), " _
					 & " NCADPL CHAR(3), " _
					 & " QUADPL CHAR(50), " _
					 & " SIZDPL CHAR(50), " _
					 & " REFDPL CHAR(50) ) " _
					 & " " : CADSQL = Arregla_Sql(CADSQL) : Call Sql(CADSQL, "", False, True)
		' The key is DOCDPL, TIPDPL, NUMDPL and LINDPL, so a given LINDPL can appear only once for
		' each combination of the other three.
		CADSQL = "CREATE UNIQUE INDEX [I_DPL] ON [DPL]([DOCDPL],[TIPDPL],[NUMDPL],[LINDPL])" : Call Sql(CADSQL, "", False, True)
		' Traspaso de otras tablas (contapdas)...
		' esto es un 50 que se pone al final del documento para los facturas de prov
		' y distingirlo ya que luego en Tr_Clipro de contapdas se machaca el
		' concepto con el titular en las desglosadas de facturas de prov
		CADSQL = "INSERT INTO CFGTRA (CODCFGTRA, DESCFGTRA, EN1CFGTRA, EN2CFGTRA, EN3CFGTRA, SA1CFGTRA, SA2CFGTRA, SA3CFGTRA, GRACFGTRA) VALUES (" _
			 & "'CONTAP-01'," _
			 & "'TRASVASE DE CONTAP DAS'," _
			 & "'!DIRSIN\CONTAP.MDB'," _
			 & "'DIARIO'," _
			 & "'ASIEN,LINEA,FECHA,SUBCTA,CONCEPTO,IMPORTE,DOH,IVA,0,DOCUMENTO,''50'''," _
			 & "'BRALETRO.MDB'," _
			 & "'DAS'," _
			 & "'ASIDAS,LINDAS,FECDAS,CUEDAS,AMPDAS,IMPDAS,COADAS,IVADAS,TIPDAS,JUSDAS,CONDAS'," _
			 & "'S')" : Call Sql(CADSQL, "", False, True)
		' Same layout as CONTAP-01, with three entries in each field list; the source list ends in
		' the constant 0 where the target list has TIPCAS.
		CADSQL = "INSERT INTO CFGTRA (CODCFGTRA, DESCFGTRA, EN1CFGTRA, EN2CFGTRA, EN3CFGTRA, SA1CFGTRA, SA2CFGTRA, SA3CFGTRA, GRACFGTRA) VALUES (" _
			 & "'CONTAP-02'," _
			 & "'TRASVASE DE CONTAP CAS'," _
			 & "'!DIRSIN\CONTAP.MDB'," _
			 & "'DIARIO'," _
			 & "'ASIEN,FECHA,0'," _
			 & "'BRALETRO.MDB'," _
			 & "'CAS'," _
			 & "'ASICAS,FECCAS,TIPCAS'," _
			 & "'S')" : Call Sql(CADSQL, "", False, True)

		' Reads SUBCTA instead of DIARIO and writes to MAE, with four entries in each field list.
		' None of the three inserts checks for an existing row, unlike the FPA step in
		' Version_79_80.
		CADSQL = "INSERT INTO CFGTRA (CODCFGTRA, DESCFGTRA, EN1CFGTRA, EN2CFGTRA, EN3CFGTRA, SA1CFGTRA, SA2CFGTRA, SA3CFGTRA, GRACFGTRA) VALUES (" _
			 & "'CONTAP-03'," _
			 & "'TRASVASE DE CONTAP MAE'," _
			 & "'!DIRSIN\CONTAP.MDB'," _
			 & "'SUBCTA'," _
			 & "'COD,TITULO,NIF,CODPOSTAL'," _
			 & "'BRALETRO.MDB'," _
			 & "'MAE'," _
			 & "'CLVMAE,NOMMAE,CIFMAE,CPOMAE'," _
			 & "'S')" : Call Sql(CADSQL, "", False, True)


		'----------------------------------------------------
		MiVersion = NUEVAVER
		CADSQL = "UPDATE VERSION SET VER = '" & NUEVAVER & "'" : Call Sql(CADSQL, "", False, True)
		Depura("Actualizada versión " & MiVersion & "(" & Glo_Catalogo & ")")
		Abriendo.Text = "Nueva versión " & NUEVAVER & " actualizada"
		Application.DoEvents()
	End Sub
	''' <summary>
	''' Adds payment method 97 to FPA when it is not already there.
	''' </summary>
	Public Sub Version_79_80()
		Dim NUEVAVER As String
		Dim NUMVER As Integer
		Dim CADSQL As String
		Dim LLAMADO As Boolean
		NUMVER = Val(Mid(MiVersion, 3, 3)) + 1
		NUEVAVER = Mid(MiVersion, 1, 2) & Format(NUMVER, "000")
		CADSQL = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
		Call Sql(CADSQL, "", False, True)
		Depura("Actualizando versión " & MiVersion & " a " & NUEVAVER & "(" & Glo_Catalogo & ")", False)
		Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NUEVAVER & ". Espere..."
		Cursor.Current = Cursors.WaitCursor
		Application.DoEvents()
		If Iniciando7 = True Then On Error Resume Next
		'----------------------------------------------------
		If Existe_Fpa(97) = False Then
			' The row comes from New_row for FPA and is filled field by field before Graba writes
			' it. Fields not set here keep the value the new row started with.
			Dim REGFPA As DataRow = New_row("FPA")
			With REGFPA
				.Item("CODFPA") = 97
				.Item("DESFPA") = "PAGARÉ"
				.Item("NVNFPA") = 1
				.Item("IMRFPA") = "S"
				.Item("EFEFPA") = "N"
				.Item("ESTFPA") = "B"
				Graba("FPA", REGFPA, "A", "", False, "", "", "", "", "")
			End With
		End If
		'----------------------------------------------------
		MiVersion = NUEVAVER
		CADSQL = "UPDATE VERSION SET VER = '" & NUEVAVER & "'" : Call Sql(CADSQL, "", False, True)
		Depura("Actualizada versión " & MiVersion & "(" & Glo_Catalogo & ")")
		Abriendo.Text = "Nueva versión " & NUEVAVER & " actualizada"
		Application.DoEvents()
	End Sub
	''' <summary>
	''' Adds four VA columns each to CAR and CPR with matching types, adds a one-character PAG
	''' column to CO1 and PA1, and changes the ACU rows.
	''' </summary>
	Public Sub Version_78_79()
		Dim NUEVAVER As String
		Dim NUMVER As Integer
		Dim CADSQL As String
		Dim LLAMADO As Boolean
		NUMVER = Val(Mid(MiVersion, 3, 3)) + 1
		NUEVAVER = Mid(MiVersion, 1, 2) & Format(NUMVER, "000")
		CADSQL = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
		Call Sql(CADSQL, "", False, True)
		Depura("Actualizando versión " & MiVersion & " a " & NUEVAVER & "(" & Glo_Catalogo & ")", False)
		Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NUEVAVER & ". Espere..."
		Cursor.Current = Cursors.WaitCursor
		Application.DoEvents()
		If Iniciando7 = True Then On Error Resume Next
		'----------------------------------------------------
		CADSQL = "ALTER TABLE CAR ADD VA0CAR CHAR(3)" : CADSQL = Arregla_Sql(CADSQL) : Call Sql(CADSQL, "", False, True)
		CADSQL = "ALTER TABLE CAR ADD VA1CAR CHAR(1)" : CADSQL = Arregla_Sql(CADSQL) : Call Sql(CADSQL, "", False, True)
		CADSQL = "ALTER TABLE CAR ADD VA2CAR DECIMAL" : CADSQL = Arregla_Sql(CADSQL) : Call Sql(CADSQL, "", False, True)
		CADSQL = "ALTER TABLE CAR ADD VA3CAR DECIMAL" : CADSQL = Arregla_Sql(CADSQL) : Call Sql(CADSQL, "", False, True)
		CADSQL = "ALTER TABLE CPR ADD VA0CPR CHAR(3)" : CADSQL = Arregla_Sql(CADSQL) : Call Sql(CADSQL, "", False, True)
		CADSQL = "ALTER TABLE CPR ADD VA1CPR CHAR(1)" : CADSQL = Arregla_Sql(CADSQL) : Call Sql(CADSQL, "", False, True)
		CADSQL = "ALTER TABLE CPR ADD VA2CPR DECIMAL" : CADSQL = Arregla_Sql(CADSQL) : Call Sql(CADSQL, "", False, True)
		CADSQL = "ALTER TABLE CPR ADD VA3CPR DECIMAL" : CADSQL = Arregla_Sql(CADSQL) : Call Sql(CADSQL, "", False, True)
		CADSQL = "ALTER TABLE CO1 ADD PAGCO1 CHAR(1)" : CADSQL = Arregla_Sql(CADSQL) : Call Sql(CADSQL, "", False, True)
		CADSQL = "ALTER TABLE PA1 ADD PAGPA1 CHAR(1)" : CADSQL = Arregla_Sql(CADSQL) : Call Sql(CADSQL, "", False, True)
		' The row with DRNACU 26 is renamed, then a new row with DRNACU 27 and NUMACU 0 is
		' inserted. The INSERT has no existence check, so running it again adds another such row
		' unless a constraint on ACU rejects it.
		CADSQL = "UPDATE ACU SET DESACU = 'TALONES DE CLIENTES' WHERE DRNACU = 26" : Call Sql(CADSQL, "", False, True)
		CADSQL = "INSERT INTO ACU (NUMACU,DESACU,DRNACU) VALUES (0,'PAGARES EMITIDOS',27)" : Call Sql(CADSQL, "", False, True)
		'----------------------------------------------------
		MiVersion = NUEVAVER
		CADSQL = "UPDATE VERSION SET VER = '" & NUEVAVER & "'" : Call Sql(CADSQL, "", False, True)
		Depura("Actualizada versión " & MiVersion & "(" & Glo_Catalogo & ")")
		Abriendo.Text = "Nueva versión " & NUEVAVER & " actualizada"
		Application.DoEvents()
	End Sub
	''' <summary>
	''' Cleans the CLVMAE keys in MAE: it removes rows whose key is blank and right-trims the rest.
	''' </summary>
	Public Sub Version_77_78()
		Dim NUEVAVER As String
		Dim NUMVER As Integer
		Dim CADSQL As String
		Dim LLAMADO As Boolean
		NUMVER = Val(Mid(MiVersion, 3, 3)) + 1
		NUEVAVER = Mid(MiVersion, 1, 2) & Format(NUMVER, "000")
		CADSQL = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
		Call Sql(CADSQL, "", False, True)
		Depura("Actualizando versión " & MiVersion & " a " & NUEVAVER & "(" & Glo_Catalogo & ")", False)
		Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NUEVAVER & ". Espere..."
		Cursor.Current = Cursors.WaitCursor
		Application.DoEvents()
		If Iniciando7 = True Then On Error Resume Next
		'----------------------------------------------------
		CADSQL = "DELETE FROM MAE WHERE RTRIM(CLVMAE) = ''"
		Call Sql(CADSQL, "", False, True)
		' Trailing spaces are removed from every remaining key, so two keys that differed only in
		' trailing spaces end up equal.
		CADSQL = "UPDATE MAE SET CLVMAE = RTRIM(CLVMAE)"
		Call Sql(CADSQL, "", False, True)
		'----------------------------------------------------
		MiVersion = NUEVAVER
		CADSQL = "UPDATE VERSION SET VER = '" & NUEVAVER & "'" : Call Sql(CADSQL, "", False, True)
		Depura("Actualizada versión " & MiVersion & "(" & Glo_Catalogo & ")")
		Abriendo.Text = "Nueva versión " & NUEVAVER & " actualizada"
		Application.DoEvents()
	End Sub

End Class
