' Upgrades the database schema one version at a time, and each Version_ method moves the stored
' version number forward by exactly one. Every method follows the same path: it derives the next
' version from MiVersion, marks the VERSION row with an X prefix, shows progress on Abriendo, runs
' its statements through Sql (mostly after Arregla_Sql), then sets MiVersion and writes the new
' version back. Each step reads MiVersion and leaves it at the next value, so calling the steps in
' ascending order chains them. Each step expects MiVersion to hold its own starting version. Keys
' are created as clustered primary keys when SqlServer is set and as unique indexes otherwise.
Partial Public Class FR_INICIO
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Adds NOMDAST to DAST, which Version_537_538 creates, and creates the MAECCO, DASC, CVCCO and
    ''' DVCCO tables with their keys.
    ''' </summary>
    Sub Version_540_541()
        Dim AA As String, Num As Integer

        ' The version string keeps its first two characters and increments the three digits after
        ' them. For "xx540", Val of "540" is 540, Num is 541 and AA becomes "xx541". A non-numeric
        ' middle gives Val 0, so AA ends in "001". A middle of "999" gives "1000", which makes the
        ' string one character longer.
        Num = Val(Mid(MiVersion, 3, 3)) + 1
        AA = Mid(MiVersion, 1, 2) & Format(Num, "000")
        ' The X prefix is written before any change, so a run that stops before the final UPDATE
        ' leaves a marked version rather than one that looks complete.
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)


        Depura("Actualizando versión " & MiVersion & " a " & AA & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & AA & ". Espere..."
        ' The wait cursor and DoEvents let the form repaint the status text before the
        ' long-running statements block the UI thread.
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        ' Only when Iniciando7 is set, a failing statement is skipped and the step continues, for
        ' instance when a column or table already exists. Otherwise an exception that reaches this
        ' method ends it before the version is advanced.
        If Iniciando7 Then On Error Resume Next

        Dim SqlS As String

        SqlS = "ALTER TABLE DAST ADD NOMDAST VARCHAR(50)"
        Sql(Arregla_Sql(SqlS), "", False, True)

        ' MAECCO rows are identified by CLVMAECCO plus the line number LINMAECCO, as the key built
        ' below shows.
        SqlS = "CREATE TABLE MAECCO ( CLVMAECCO CHAR(10) NOT NULL, " &
            " LINMAECCO INT NOT NULL, " &
            " CCOMAECCO CHAR(5), " &
            " FASMAECCO CHAR(4), " &
            " PORMAECCO DECIMAL " &
            ")  "
        Sql(Arregla_Sql(SqlS), "", False, True)

        ' Both engines get the same uniqueness: a clustered primary key under SQL Server, a unique
        ' index elsewhere. These key statements are sent without Arregla_Sql.
        If SqlServer Then
            Sql("ALTER TABLE [MAECCO] WITH NOCHECK ADD CONSTRAINT [I_MAECCO] PRIMARY KEY CLUSTERED ([CLVMAECCO],[LINMAECCO]) ON [PRIMARY]", "", False, True)
        Else
            Sql("CREATE UNIQUE INDEX [I_MAECCO] ON [MAECCO]([CLVMAECCO],[LINMAECCO])", "", False, True)
        End If

        SqlS = "CREATE TABLE DASC (" &
            " TIPDASC CHAR(1) NOT NULL , " &
            " ASIDASC INT NOT NULL , " &
            " LINDASC INT NOT NULL , " &
            " CCODASC CHAR(5) NOT NULL , " &
            " FASDASC CHAR(4) NOT NULL ," &
            " IMPDASC DECIMAL NOT NULL " &
            " ) "
        Sql(Arregla_Sql(SqlS), "", False, True)

        If SqlServer Then
            Sql("ALTER TABLE [DASC] WITH NOCHECK ADD CONSTRAINT [I_DASC] PRIMARY KEY CLUSTERED ([TIPDASC],[ASIDASC],[LINDASC]) ON [PRIMARY]", "", False, True)
        Else
            Sql("CREATE UNIQUE INDEX [I_DASC] ON [DASC]([TIPDASC],[ASIDASC],[LINDASC])", "", False, True)
        End If

        ' CVCCO is keyed by NUMCVCCO alone, while DVCCO below is keyed by NUMDVCCO plus LINDVCCO,
        ' so one number can hold many lines.
        SqlS = "CREATE TABLE CVCCO (" &
            " NUMCVCCO INT NOT NULL , " &
            " FECCVCCO DATE NOT NULL , " &
            " OBSCVCCO VARCHAR(65)  " &
            " ) "
        Sql(Arregla_Sql(SqlS), "", False, True)

        If SqlServer Then
            Sql("ALTER TABLE [CVCCO] WITH NOCHECK ADD CONSTRAINT [I_CVCCO] PRIMARY KEY CLUSTERED ([NUMCVCCO]) ON [PRIMARY]", "", False, True)
        Else
            Sql("CREATE UNIQUE INDEX [I_CVCCO] ON [CVCCO]([NUMCVCCO])", "", False, True)
        End If

        SqlS = "CREATE TABLE DVCCO (" &
            " NUMDVCCO INT NOT NULL , " &
            " LINDVCCO INT NOT NULL , " &
            " CCODVCCO CHAR(5) NOT NULL , " &
            " FASDVCCO CHAR(4) NOT NULL ," &
            " IMPDVCCO DECIMAL " &
            " ) "
        Sql(Arregla_Sql(SqlS), "", False, True)

        If SqlServer Then
            Sql("ALTER TABLE [DVCCO] WITH NOCHECK ADD CONSTRAINT [I_DVCCO] PRIMARY KEY CLUSTERED ([NUMDVCCO],[LINDVCCO]) ON [PRIMARY]", "", False, True)
        Else
            Sql("CREATE UNIQUE INDEX [I_DVCCO] ON [DVCCO]([NUMDVCCO],[LINDVCCO])", "", False, True)
        End If


        ' MiVersion is updated in memory before the database, so a following step starts from the
        ' new value. The UPDATE after it removes the X marker.
        MiVersion = AA

        Sql("UPDATE VERSION SET VER = '" & AA & "'", "", False, True)

        Abriendo.Text = "Nueva versión " & AA & " actualizada"
        Application.DoEvents()

    End Sub


    ''' <summary>
    ''' Adds the SPEART flag column to ART and widens LOTART to 35 characters.
    ''' </summary>
    Sub Version_539_540()
        Dim AA As String, Num As Integer
        Dim SqlS As String

        Num = Val(Mid(MiVersion, 3, 3)) + 1
        AA = Mid(MiVersion, 1, 2) & Format(Num, "000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & AA & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & AA & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next

        If SqlServer Then
            ' Only the SQL Server branch declares a default of 'N' for new rows; the other engine
            ' gets the column without a default.
            SqlS = "ALTER TABLE ART ADD SPEART CHAR(1) DEFAULT 'N'"
            Sql(Arregla_Sql(SqlS), "", False, True)
        Else
            SqlS = "ALTER TABLE ART ADD SPEART CHAR(1)"
            Sql(Arregla_Sql(SqlS), "", False, True)
        End If

        SqlS = "ALTER TABLE ART ALTER COLUMN LOTART VARCHAR(35)"
        Sql(Arregla_Sql(SqlS), "", False, True)

        MiVersion = AA

        Sql("UPDATE VERSION SET VER = '" & AA & "'", "", False, True)

        '   Fin de las actualizaciones
        Abriendo.Text = "Nueva versión " & AA & " actualizada"
        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Widens CPTDHO on DHO. Everything else is gated by Empresa("LIMSET") and is skipped when that
    ''' returns false, yet the version still advances.
    ''' </summary>
    Sub Version_538_539()
        Dim AA As String, Num As Integer
        Dim SqlS As String

        Num = Val(Mid(MiVersion, 3, 3)) + 1
        AA = Mid(MiVersion, 1, 2) & Format(Num, "000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & AA & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & AA & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next

        SqlS = "ALTER TABLE DHO ALTER COLUMN CPTDHO VARCHAR(65)"
        Sql(Arregla_Sql(SqlS), "", False, True)

        If Empresa("LIMSET") Then
            ' S_CPOL is keyed by NUMS_CPOL alone, so each number can appear only once.
            SqlS = "CREATE TABLE S_CPOL ( NUMS_CPOL CHAR(15) NOT NULL , " &
                " CLIS_CPOL INT NOT NULL , " &
                " CIAS_CPOL INT NOT NULL , " &
                " REFS_CPOL CHAR(20) , " &
                " OBSS_CPOL VARCHAR(65) , " &
                " FECS_CPOL DATE NOT NULL ," &
                " AGES_CPOL VARCHAR(50) , " &
                " TE1S_CPOL CHAR(15) , " &
                " TE2S_CPOL CHAR(15) , " &
                " EMAS_CPOL CHAR(50) , " &
                " CONS_CPOL DECIMAL," &
                " CNTS_CPOL DECIMAL " &
                " ) "
            Sql(Arregla_Sql(SqlS), "", False, True)

            If SqlServer Then
                Sql("ALTER TABLE [S_CPOL] WITH NOCHECK ADD CONSTRAINT [I_S_CPOL] PRIMARY KEY CLUSTERED ([NUMS_CPOL]) ON [PRIMARY]", "", False, True)
            Else
                Sql("CREATE UNIQUE INDEX [I_S_CPOL] ON [S_CPOL]([NUMS_CPOL])", "", False, True)
            End If

            ' POLS_EXP has the same CHAR(15) width as the S_CPOL key, though no foreign key ties
            ' the two tables.
            SqlS = "CREATE TABLE S_EXP ( NUMS_EXP CHAR(15) NOT NULL , " &
                " POLS_EXP CHAR(15) NOT NULL , " &
                " DESS_EXP MEMO , " &
                " FECS_EXP DATE NOT NULL , " &
                " HORS_EXP DECIMAL , " &
                " APTS_EXP CHAR(1) , " &
                " REFS_EXP CHAR(15) , " &
                " TIPS_EXP CHAR(3) , " &
                " ASIS_EXP CHAR(1) , " &
                " EXCS_EXP CHAR(15)," &
                " FRAS_EXP CHAR(1) , " &
                " LIMS_EXP DECIMAL " &
                " ) "
            Sql(Arregla_Sql(SqlS), "", False, True)

            If SqlServer Then
                Sql("ALTER TABLE [S_EXP] WITH NOCHECK ADD CONSTRAINT [I_S_EXP] PRIMARY KEY CLUSTERED ([NUMS_EXP]) ON [PRIMARY]", "", False, True)
            Else
                Sql("CREATE UNIQUE INDEX [I_S_EXP] ON [S_EXP]([NUMS_EXP])", "", False, True)
            End If

            ' S_DEX is keyed by NUMS_DEX plus LINS_DEX, which lets one number hold many lines.
            SqlS = "CREATE TABLE S_DEX ( NUMS_DEX CHAR(15) NOT NULL , " &
                " LINS_DEX INT NOT NULL , " &
                " CONS_DEX CHAR(1) , " &
                " FECS_DEX DATE , " &
                " HORS_DEX DECIMAL , " &
                " USUS_DEX CHAR(10) , " &
                " OBSS_DEX VARCHAR(65) " &
                " ) "
            Sql(Arregla_Sql(SqlS), "", False, True)

            If SqlServer Then
                Sql("ALTER TABLE [S_DEX] WITH NOCHECK ADD CONSTRAINT [I_S_DEX] PRIMARY KEY CLUSTERED ([NUMS_DEX],[LINS_DEX]) ON [PRIMARY]", "", False, True)
            Else
                Sql("CREATE UNIQUE INDEX [I_S_DEX] ON [S_DEX]([NUMS_DEX],[LINS_DEX])", "", False, True)
            End If

            ' Each DAC column is added in its own statement, so under Resume Next one failure does
            ' not stop the remaining columns.
            SqlS = "ALTER TABLE DAC ADD S_OPEDAC INT"
            Sql(Arregla_Sql(SqlS), "", False, True)
            SqlS = "ALTER TABLE DAC ADD S_HINDAC DECIMAL"
            Sql(Arregla_Sql(SqlS), "", False, True)
            SqlS = "ALTER TABLE DAC ADD S_HFIDAC DECIMAL"
            Sql(Arregla_Sql(SqlS), "", False, True)
            SqlS = "ALTER TABLE DAC ADD S_AOPDAC CHAR(1)"
            Sql(Arregla_Sql(SqlS), "", False, True)
            SqlS = "ALTER TABLE DAC ADD S_ROCDAC CHAR(1)"
            Sql(Arregla_Sql(SqlS), "", False, True)
            SqlS = "ALTER TABLE DAC ADD S_LUGDAC VARCHAR(50)"
            Sql(Arregla_Sql(SqlS), "", False, True)
            SqlS = "ALTER TABLE DAC ADD S_LDAC CHAR(1)"
            Sql(Arregla_Sql(SqlS), "", False, True)
            SqlS = "ALTER TABLE DAC ADD S_CDAC CHAR(1)"
            Sql(Arregla_Sql(SqlS), "", False, True)
            SqlS = "ALTER TABLE DAC ADD S_FPRDAC DATE"
            Sql(Arregla_Sql(SqlS), "", False, True)
            SqlS = "ALTER TABLE DAC ADD S_FREDAC DATE"
            Sql(Arregla_Sql(SqlS), "", False, True)
        End If

        MiVersion = AA

        Sql("UPDATE VERSION SET VER = '" & AA & "'", "", False, True)

        '   Fin de las actualizaciones
        Abriendo.Text = "Nueva versión " & AA & " actualizada"
        Application.DoEvents()

    End Sub
    ''' <summary>
    ''' Adds FECTESCAS to CAS and FAUCAS, rebuilds two SQL Server views over CAS and DAS, and
    ''' creates DAST.
    ''' </summary>
    Sub Version_537_538()
        Dim AA As String, Num As Integer
        Dim SqlS As String, NumNew As String

        Num = Val(Mid(MiVersion, 3, 3)) + 1
        AA = Mid(MiVersion, 1, 2) & Format(Num, "000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & AA & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & AA & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next

        SqlS = "ALTER TABLE CAS ADD FECTESCAS DATETIME"
        Sql(Arregla_Sql(SqlS), "", False, True)

        SqlS = "ALTER TABLE FAUCAS ADD FECTESCAS DATETIME"
        Sql(Arregla_Sql(SqlS), "", False, True)

        ' The views exist only on SQL Server; other engines get the column changes and DAST but no
        ' views.
        If SqlServer Then
            NumNew = "VI_CAS_DAS"
            ' The view is dropped first, after checking SYSOBJECTS for the name with type 'V', so
            ' the CREATE succeeds whether or not the view already existed.
            Sql("IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = '" & NumNew & "' AND TYPE = 'V') DROP VIEW " & NumNew & " ", "", False, True)
            ' A SQL Server view defined with SELECT * fixes its column list when it is created.
            ' Recreating it after the ALTERs above therefore includes the new FECTESCAS column.
            Sql("CREATE VIEW " & NumNew & " AS" &
                " SELECT * FROM CAS INNER JOIN DAS ON CAS.TIPCAS = DAS.TIPDAS AND CAS.ASICAS = DAS.ASIDAS ", "", False, True)

            NumNew = "VI_DIARIO"
            Sql("IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = '" & NumNew & "' AND TYPE = 'V') DROP VIEW " & NumNew, "", False, True)
            ' IMPDAS is signed by COADAS: 'D' keeps the amount and 'H' negates it, so 100 with 'H'
            ' reads as -100. Any other COADAS value yields NULL because the CASE has no ELSE.
            Sql("CREATE VIEW " & NumNew & " AS" &
                " SELECT TIPDAS, ASIDAS, LINDAS, DIADAS, CUEDAS, NOMDAS, FECDAS, COADAS, CONDAS, AMPDAS, JUSDAS, " &
                " CASE COADAS WHEN 'D' THEN IMPDAS WHEN 'H' THEN -IMPDAS END AS IMPDAS," &
                " QUEDAS, IVADAS, PUNDAS, DOCCAS, EORCAS, NUMCAS, JUSCAS, CLACAS, USUCAS, DECCAS, ASIORDCAS, NUMORDCAS" &
                " FROM DAS INNER JOIN CAS ON DAS.TIPDAS = CAS.TIPCAS AND DAS.ASIDAS = CAS.ASICAS ", "", False, True)
        End If

        SqlS = "CREATE TABLE DAST (" &
                " TIPDAST CHAR(1) NOT NULL , " &
                " ASIDAST INT NOT NULL , " &
                " LINDAST INT NOT NULL , " &
                " CUEDAST CHAR(10) NOT NULL , " &
                " IMPDAST DECIMAL NOT NULL ," &
                " COADAST CHAR(1) NOT NULL , " &
                " TIPORDAST CHAR(1) , " &
                " ASIORDAST INT , " &
                " LINORDAST INT " &
                " ) "
        Sql(Arregla_Sql(SqlS), "", False, True)

        If SqlServer Then
            Sql("ALTER TABLE [DAST] WITH NOCHECK ADD CONSTRAINT [I_DAST] PRIMARY KEY CLUSTERED ([TIPDAST],[ASIDAST],[LINDAST]) ON [PRIMARY]", "", False, True)
        Else
            Sql("CREATE UNIQUE INDEX [I_DAST] ON [DAST]([TIPDAST],[ASIDAST],[LINDAST])", "", False, True)
        End If

        MiVersion = AA

        Sql("UPDATE VERSION SET VER = '" & AA & "'", "", False, True)

        Abriendo.Text = "Nueva versión " & AA & " actualizada"
        Application.DoEvents()

    End Sub
    ''' <summary>
    ''' Creates DASBOR, whose columns repeat the DAS line fields after three leading FECB, HORB and
    ''' USUB columns.
    ''' </summary>
    Sub Version_536_537()
        Dim AA As String, Num As Integer
        Dim SqlS As String

        Num = Val(Mid(MiVersion, 3, 3)) + 1
        AA = Mid(MiVersion, 1, 2) & Format(Num, "000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & AA & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & AA & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next

        ' Columns are separated by tab characters, which SQL treats as ordinary whitespace.
        SqlS = "CREATE TABLE DASBOR(" & vbTab & "FECBDASBOR smalldatetime ," &
            vbTab & "HORBDASBOR decimal ," &
            vbTab & "USUBDASBOR char(10) ," &
            vbTab & "TipDASBOR char(1) ," &
            vbTab & "AsiDASBOR int ," &
            vbTab & "LinDASBOR int ," &
            vbTab & "DiaDASBOR char(3) ," &
            vbTab & "CueDASBOR char(10) ," &
            vbTab & "NomDASBOR varchar(50) ," &
            vbTab & "FecDASBOR smalldatetime ," &
            vbTab & "CoaDASBOR char(1) ," &
            vbTab & "ConDASBOR int ," &
            vbTab & "AmpDASBOR varchar(35) ," &
            vbTab & "JusDASBOR varchar(20) ," &
            vbTab & "ImpDASBOR decimal ," &
            vbTab & "QueDASBOR char(1) ," &
            vbTab & "IvaDASBOR decimal ," &
            vbTab & "PunDASBOR char(1) " &
                ")"
        ' UCase turns the mixed-case column names and types into upper case, matching the
        ' upper-case names used everywhere else in these statements.
        SqlS = UCase(SqlS)
        Sql(Arregla_Sql(SqlS), "", False, True)

        MiVersion = AA

        Sql("UPDATE VERSION SET VER = '" & AA & "'", "", False, True)

        Abriendo.Text = "Nueva versión " & AA & " actualizada"
        Application.DoEvents()

    End Sub
    ''' <summary>
    ''' Adds RESEMP to EMP and, on SQL Server, may fill it for company 1.
    ''' </summary>
    Sub Version_535_536()
        Dim AA As String, Num As Integer
        Dim SqlS As String

        Num = Val(Mid(MiVersion, 3, 3)) + 1
        AA = Mid(MiVersion, 1, 2) & Format(Num, "000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & AA & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & AA & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next

        SqlS = "ALTER TABLE EMP ADD RESEMP VARCHAR(200)"
        Sql(Arregla_Sql(SqlS), "", False, True)

        If SqlServer Then
            ' The fill is skipped when Glo_EmpDir is "RESUMEN". Otherwise the server-side IF
            ' checks master..sysdatabases and sets RESEMP on CODEMP = 1 only when exactly one
            ' database named CCH0 exists.
            If Glo_EmpDir <> "RESUMEN" Then
                Sql("IF 1 = (SELECT COUNT(*) FROM MASTER..SYSDATABASES WHERE NAME = 'CCH0') UPDATE EMP SET RESEMP = 'CCH0,CELDA,PROFESA' WHERE CODEMP = 1", "", False, True)
            End If
        End If

        MiVersion = AA

        Sql("UPDATE VERSION SET VER = '" & AA & "'", "", False, True)

        '   Fin de las actualizaciones
        Abriendo.Text = "Nueva versión " & AA & " actualizada"
        Application.DoEvents()

    End Sub
    ''' <summary>
    ''' On SQL Server, drops FK_DES_CES if present. When any kit article exists, it also copies
    ''' KOUART from ART into the KOU column of eight detail tables.
    ''' </summary>
    Sub Version_534_535()
        Dim AA As String, Num As Integer
        Dim TCont As String

        Num = Val(Mid(MiVersion, 3, 3)) + 1
        AA = Mid(MiVersion, 1, 2) & Format(Num, "000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & AA & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & AA & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next

        TCont = ""

        If SqlServer Then


            ' OBJECT_ID with type 'F' looks the name up as a foreign key, so the DROP runs only if
            ' that constraint exists.
            Sql("IF OBJECT_ID('FK_DES_CES','F') IS NOT NULL ALTER TABLE DES DROP CONSTRAINT FK_DES_CES ", "", False, True)

            Dim Tablas As Data.DataSet
            Dim Conta As Integer

            ' Tablas que guardan el carácter kit
            Tablas = Sel("SELECT CODART FROM ART WHERE KOUART = 'K'", "", "", False, False, "", "", False)
            ' Both counts are checked, so a result with no tables or no rows skips the copy.
            If Tablas.Tables.Count > 0 Then
                If Tablas.Tables(0).Rows.Count > 0 Then
                    ' Each table name T follows the column pattern KOU+T and COD+T. For Conta 3, T
                    ' is "DAC", and the update sets KOUDAC from KOUART by joining CODDAC = CODART.
                    For Conta = 1 To 8
                        Select Case Conta
                            Case 1 : TCont = "DRC"
                            Case 2 : TCont = "DPC"
                            Case 3 : TCont = "DAC"
                            Case 4 : TCont = "DFC"
                            Case 5 : TCont = "DRP"
                            Case 6 : TCont = "DPP"
                            Case 7 : TCont = "DAP"
                            Case 8 : TCont = "DFP"
                        End Select

                        ' The TR_T_UPD trigger is disabled before the bulk update so it does not
                        ' fire for it, and it is enabled again right after.
                        Sql("ALTER TABLE " & TCont & " DISABLE TRIGGER TR_" & TCont & "_UPD", "", False, True)
                        ' Rows already holding 'U' or 'K' are left alone. NULL or any other value
                        ' is replaced by the article's KOUART.
                        Sql("UPDATE " & TCont & " SET KOU" & TCont & " = KOUART FROM " &
                                TCont & " INNER JOIN ART ON COD" & TCont & " = CODART WHERE ISNULL(KOU" & TCont & ",'') NOT IN ('U','K')", "", False, True)
                        Sql("ALTER TABLE " & TCont & " ENABLE TRIGGER TR_" & TCont & "_UPD", "", False, True)
                    Next
                End If
            End If

        End If

        ' Advancing MiVersion here also happens on non-SQL Server engines, where this step changes
        ' nothing else.
        MiVersion = AA

        Sql("UPDATE VERSION SET VER = '" & AA & "'", "", False, True)

        '   Fin de las actualizaciones
        Abriendo.Text = "Nueva versión " & AA & " actualizada"
        Application.DoEvents()

    End Sub
End Class
