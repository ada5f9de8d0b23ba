Partial Public Class FR_INICIO
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

#End Region

#Region " Programa principal "
    ''' <summary>
    ''' Upgrade step 336 to 337. It backfills the dates in DF1 and DF2 and, on SQL Server, rebuilds
    ''' the credit-risk functions. The pattern is the same in every step: mark the version as in
    ''' progress, apply the changes, then store the new version.
    ''' </summary>
    Public Sub Version_336_337()
        ' mSql holds one statement at a time; each assignment replaces the previous text right
        ' before the Sql call that runs it.
        Dim mSql As String
        Dim V2 As String
        ' Letra holds the step number read from MiVersion, and V2 holds the version this step
        ' stores when it finishes.
        Dim Letra As Integer

        ' Characters 3 to 5 are the step number and the first two are kept as they are. For
        ' example, "03336" gives Letra 337 and V2 "03337". A step number of 999 gives "1000",
        ' which makes V2 one character longer.
        Letra = Val(Mid$(MiVersion, 3, 3)) + 1
        V2 = Mid$(MiVersion, 1, 2) & Format$(Letra, "000")
        ' Until the final UPDATE runs, VER holds "X" plus the old version. If the step stops
        ' partway, that prefix stays in the table and shows an unfinished upgrade.
        mSql = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        ' This UPDATE runs before On Error Resume Next is set, so if it fails the method leaves at
        ' once, with nothing changed and MiVersion untouched.
        Sql(mSql, "", False, True)
        ' Depura receives the same from and to versions the label shows, with Glo_Catalogo in
        ' parentheses, so the log line and the screen match.
        Depura("Actualizando versión " & MiVersion & " a " & V2 & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & V2 & ". Espere..."

        Cursor.Current = Cursors.WaitCursor
        ' Lets the label and the wait cursor repaint before the long run of statements.
        Application.DoEvents()
        ' From this line on, and only when Iniciando7 is set, a failing statement is skipped.
        ' Steps can then rerun over columns or tables that already exist. Without the flag, the
        ' first error leaves the step.
        If Iniciando7 Then On Error Resume Next

        ' The True and False calls bracket both updates. Leaving the method between them skips the
        ' False call.
        Deshabilita_Tri_Res("#001#", True)
        ' Only rows whose date is still NULL are filled, so running this again changes nothing
        ' already set.
        mSql = "UPDATE DF1, CFA SET FECDF1 = FECCFA WHERE (FECDF1 IS NULL) AND DOCDF1 = DOCCFA AND TIPDF1 = TIPCFA AND CFADF1 = NUMCFA"
        ' Example: a DF1 row whose DOCDF1, TIPDF1 and CFADF1 equal DOCCFA, TIPCFA and NUMCFA of a
        ' CFA row takes that row's FECCFA. A DF1 row with no such CFA row keeps NULL and is tried
        ' again if the step reruns.
        Sql(mSql, "", False, True)
        ' DF2 gets the same fill through its own columns, matched to CFA on the same three keys.
        mSql = "UPDATE DF2, CFA SET FECDF2 = FECCFA WHERE (FECDF2 IS NULL) AND DOCDF2 = DOCCFA AND TIPDF2 = TIPCFA AND CFADF2 = NUMCFA"
        Sql(mSql, "", False, True)
        ' With Iniciando7 set, a failed update above does not stop this call, because execution
        ' carries on to the next statement.
        Deshabilita_Tri_Res("#001#", False)


        ' When SqlServer is False, none of the functions below are created, and the step ends
        ' after the two date fills.
        If SqlServer Then
            Dim mNom As String
            ' Before SQL Server 2005 a function may not call GETDATE(), so only there the date is read
            ' through OPENROWSET, which writes the login into the function.
            Dim Hoy As String = "(SELECT GETDATE() AS FECHA) AS A "
            ' Both choices of Hoy end in the alias A and a trailing space. Every function body can
            ' then read A.FECHA the same way, and the next text fragment joins cleanly.
            If Not Sql2005("") Then Hoy = "OPENROWSET('SQLOLEDB','" & Glo_Dns & "';'" & Glo_SqlUser & "';'" & Glo_SqlPass & "', 'SELECT GETDATE() FECHA') AS A "
            mNom = "FN_RIESGO_DEV"
            ' Each function is dropped if it exists and then recreated, so the step can run more
            ' than once.
            mSql = "IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = '" & mNom & "' AND TYPE = 'FN') DROP FUNCTION " & mNom
            ' The existence check reads SYSOBJECTS with TYPE 'FN', the type of a scalar function,
            ' which is what each function here is.
            Sql(mSql, "", False, True)
            ' FN_RIESGO_DEV sums PAGCAR over the customer's CAR rows whose BCO row, joined on
            ' BDECAR = CODBCO, has RDEVBCO 'S'. Either FEVCAR or UFMCAR must lie within
            ' DBO.FN_PAR('RIE') days of today, and rows with CONCAR '3' and ESTCAR 'X' are left
            ' out. Example: with that parameter at 90, a row whose FEVCAR is 100 days old but
            ' whose UFMCAR is 10 days old still counts, because one date passing is enough.
            mSql = "CREATE FUNCTION " & mNom & "(@CLI INT) " & _
                    "RETURNS DECIMAL(16,9) AS " & _
                    "BEGIN " & _
                    "DECLARE @TOT DECIMAL(16,9) " & _
                    "DECLARE @FECHA DATETIME " & _
                    "SELECT @FECHA = A.FECHA " & _
                    "FROM " & Hoy & _
                    "SELECT @TOT = ISNULL(SUM(PAGCAR),0) " & _
                    "FROM CAR INNER JOIN BCO ON CAR.BDECAR = BCO.CODBCO " & _
                    "   WHERE CLICAR = @CLI " & _
                    "         AND BCO.RDEVBCO = 'S' AND ( DATEDIFF(DAY,FEVCAR,@FECHA) <= DBO.FN_PAR('RIE') OR " & _
                    "                                      DATEDIFF(DAY,UFMCAR,@FECHA) <= DBO.FN_PAR('RIE') ) " & _
                    "         AND NOT ( ISNULL(CAR.CONCAR,'') = '3' AND CAR.ESTCAR = 'X' ) " & _
                    "RETURN @TOT " & _
                    "END "
            Sql(mSql, "", False, True)
            mNom = "FN_GIRADO"
            mSql = "IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = '" & mNom & "' AND TYPE = 'FN') DROP FUNCTION " & mNom
            Sql(mSql, "", False, True)
            ' FN_GIRADO and FN_DEVTOT below differ only in the OPECOB code, '31' and '33'. Both
            ' sum IMPCOB for the customer and give 0 when nothing matches. FN_TIPO_CLI calls
            ' FN_DEVTOT.
            mSql = "CREATE FUNCTION " & mNom & "(@CLI INT) " & _
                    "RETURNS DECIMAL(16,9) AS " & _
                    "BEGIN " & _
                    "DECLARE @TOT DECIMAL(16,9) " & _
                    "SELECT @TOT = ISNULL(SUM(IMPCOB),0) " & _
                    "FROM COB WHERE CLICOB = @CLI AND OPECOB = '31' " & _
                    "RETURN @TOT " & _
                    "END "
            Sql(mSql, "", False, True)
            mNom = "FN_DEVTOT"
            mSql = "IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = '" & mNom & "' AND TYPE = 'FN') DROP FUNCTION " & mNom
            Sql(mSql, "", False, True)
            mSql = "CREATE FUNCTION " & mNom & "(@CLI INT) " & _
                    "RETURNS DECIMAL(16,9) AS " & _
                    "BEGIN " & _
                    "DECLARE @TOT DECIMAL(16,9) " & _
                    "SELECT @TOT = ISNULL(SUM(IMPCOB),0) " & _
                    "FROM COB WHERE CLICOB = @CLI AND OPECOB = '33' " & _
                    "RETURN @TOT " & _
                    "END "
            Sql(mSql, "", False, True)
            mNom = "FN_DEVSEG"
            mSql = "IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = '" & mNom & "' AND TYPE = 'FN') DROP FUNCTION " & mNom
            Sql(mSql, "", False, True)
            ' FN_DEVSEG starts @SEGUNDAS at 0, so with no matching rows it returns 0. The first
            ' query groups the customer's '33' COB rows by DOCCOB, TIPCOB, CDCCOB and NRCCOB and
            ' keeps groups with more than one row. A group's term is its average IMPCOB times the
            ' rows beyond the first. Example: three rows of 100 give 300 / 3 * 2 = 200.
            mSql = "CREATE FUNCTION " & mNom & "(@CLI INT) " & _
                    "RETURNS DECIMAL(16,9) AS " & _
                    "BEGIN " & _
                    "DECLARE @SEGUNDAS DECIMAL(16,9), @DOC VARCHAR(3), @TIP VARCHAR(1), @CDC INT, @NRC INT " & _
                    "SET @SEGUNDAS = 0 " & _
                    "/* RECIBOS QUE TIENEN MÁS DE UNA DEVOLUCIÓN */ " & _
                    "SELECT @SEGUNDAS = @SEGUNDAS + (SUM(IMPCOB)/COUNT(*))*(COUNT(*)-1) " & _
                    "FROM COB  WHERE CLICOB = @CLI AND OPECOB = '33' " & _
                    "GROUP BY DOCCOB, TIPCOB, CDCCOB, NRCCOB " & _
                    "HAVING COUNT(*) > 1 " & _
                    " " & _
                    "/* RECIBOS QUE TIENEN DEVOLUCION Y QUE HAN IDO A PARAR A UN COB */ " & _
                    "DECLARE IR CURSOR " & _
                    "FOR SELECT DISTINCT VA0CAR, VA1CAR, VA2CAR, VA3CAR FROM CAR INNER JOIN COB ON CAR.DOCCAR = COB.DOCCOB AND CAR.TIPCAR = COB.TIPCOB AND CAR.CDCCAR = COB.CDCCOB AND CAR.NRCCAR = COB.NRCCOB " & _
                    "    WHERE CLICOB = @CLI AND CAR.VA0CAR = 'COB' AND OPECOB = '33' " & _
                    " " & _
                    "OPEN IR  " & _
                    "FETCH NEXT FROM IR INTO @DOC, @TIP, @CDC, @NRC " & _
                    "WHILE  @@FETCH_STATUS=0 " & _
                    "  BEGIN " & _
                    "    SELECT @SEGUNDAS = @SEGUNDAS + ISNULL(SUM(IMPCOB),0) " & _
                    "FROM COB " & _
                    "WHERE DOCCOB = @DOC AND TIPCOB = @TIP AND CDCCOB = @CDC AND NRCCOB = @NRC " & _
                    "      AND OPECOB = '33'" & _
                    "    FETCH NEXT FROM IR INTO @DOC, @TIP, @CDC, @NRC  " & _
                    "  END " & _
                    "  CLOSE IR  " & _
                    "   DEALLOCATE IR " & _
                    " RETURN @SEGUNDAS " & _
                    "END "
            ' The second part of FN_DEVSEG walks a cursor over the distinct VA0CAR to VA3CAR
            ' values of CAR rows joined to the customer's '33' COB rows. VA0CAR must be 'COB', so
            ' every fetched @DOC is 'COB'. Each pass adds the '33' IMPCOB sum of the COB rows with
            ' that key. The cursor is closed and deallocated before RETURN.
            Sql(mSql, "", False, True)


            mNom = "FN_PTE_PERIODO"
            mSql = "IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = '" & mNom & "' AND TYPE = 'FN') DROP FUNCTION " & mNom
            Sql(mSql, "", False, True)
            ' FN_PTE_PERIODO picks rows by the days since FEVCAR, with @PER1 inclusive and @PER2
            ' exclusive, so 30 and 60 take rows 30 to 59 days old. ISNULL turns an empty window
            ' into 0. A NULL would make the comparisons in FN_TIPO_CLI unknown, and their IF would
            ' not fire. ESTCAR < 'X' keeps only states that sort before 'X'.
            mSql = "CREATE FUNCTION " & mNom & "(@CLI INT, @PER1 INT, @PER2 INT) " & _
                    "RETURNS DECIMAL(16,9) AS " & _
                    "BEGIN " & _
                    "DECLARE @TOT DECIMAL(16,9) " & _
                    "DECLARE @FECHA DATETIME " & _
                    "SELECT @FECHA = A.FECHA " & _
                    "FROM " & Hoy & _
                    "SELECT @TOT = ISNULL(SUM(DBO.FN_FAL(CAR.IMPCAR,CAR.PAGCAR,CAR.SGACAR,CAR.GASCAR)),0) " & _
                    "FROM CAR " & _
                    "    WHERE CLICAR = @CLI AND DATEDIFF(DAY,FEVCAR,@FECHA) >= @PER1 AND DATEDIFF(DAY,FEVCAR,@FECHA) < @PER2 AND ESTCAR < 'X' " & _
                    "RETURN @TOT " & _
                    "END "
            Sql(mSql, "", False, True)


            mNom = "FN_PTE1_PERIODO"
            mSql = "IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = '" & mNom & "' AND TYPE = 'FN') DROP FUNCTION " & mNom
            Sql(mSql, "", False, True)
            ' FN_PTE1_PERIODO is FN_PTE_PERIODO with the extra filter TIPCAR = '1'. FN_TIPO_CLI
            ' calls both with the same windows and checks each against its own parameter.
            mSql = "CREATE FUNCTION " & mNom & "(@CLI INT, @PER1 INT, @PER2 INT) " & _
                    "RETURNS DECIMAL(16,9) AS " & _
                    "BEGIN " & _
                    "DECLARE @TOT DECIMAL(16,9) " & _
                    "DECLARE @FECHA DATETIME " & _
                    "SELECT @FECHA = A.FECHA " & _
                    "FROM " & Hoy & _
                    "SELECT @TOT = ISNULL(SUM(DBO.FN_FAL(CAR.IMPCAR,CAR.PAGCAR,CAR.SGACAR,CAR.GASCAR)),0) " & _
                    "FROM CAR " & _
                    "    WHERE TIPCAR = '1' AND CLICAR = @CLI AND DATEDIFF(DAY,FEVCAR,@FECHA) >= @PER1 AND DATEDIFF(DAY,FEVCAR,@FECHA) < @PER2 AND ESTCAR < 'X' " & _
                    "RETURN @TOT " & _
                    "END "
            Sql(mSql, "", False, True)


            mNom = "FN_VEN12"
            mSql = "IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = '" & mNom & "' AND TYPE = 'FN') DROP FUNCTION " & mNom
            Sql(mSql, "", False, True)
            ' FN_VEN12 sums IMPCAR of the customer's 'FAC' rows over the twelve whole months
            ' before the current one. Example: in month 4 of year Y, the first query takes months
            ' 1 to 3 of Y and the second takes months 4 to 12 of Y-1. In month 1 the first query
            ' takes nothing and the second takes all of Y-1. Both queries add into @TOT, which
            ' starts at 0.
            mSql = "CREATE FUNCTION " & mNom & "(@CLI INT) " & _
                    "RETURNS DECIMAL(16,9) AS " & _
                    "BEGIN " & _
                    "DECLARE @TOT DECIMAL(16,9), @ANO INT, @MES INT " & _
                    "DECLARE @FECHA DATETIME " & _
                    "SELECT @ANO = YEAR(A.FECHA), @MES = MONTH(A.FECHA), @FECHA = A.FECHA " & _
                    "FROM " & Hoy & _
                    "SET @TOT = 0 " & _
                    "SELECT @TOT = @TOT + ISNULL(SUM(IMPCAR),0) FROM CAR WHERE DOCCAR = 'FAC' AND CLICAR = @CLI AND YEAR(FECCAR) = @ANO AND MONTH(FECCAR) < @MES  " & _
                    "SELECT @TOT = @TOT + ISNULL(SUM(IMPCAR),0) FROM CAR WHERE DOCCAR = 'FAC' AND CLICAR = @CLI AND YEAR(FECCAR) = @ANO-1 AND MONTH(FECCAR) >= @MES " & _
                    "RETURN @TOT " & _
                    "END "
            Sql(mSql, "", False, True)
            mNom = "FN_VEN1_12"
            mSql = "IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = '" & mNom & "' AND TYPE = 'FN') DROP FUNCTION " & mNom
            Sql(mSql, "", False, True)
            ' FN_VEN1_12 repeats FN_VEN12 with TIPCAR = '1' added to both queries. In FN_TIPO_CLI
            ' it pairs with FN_PTE1_PERIODO, as FN_VEN12 pairs with FN_PTE_PERIODO.
            mSql = "CREATE FUNCTION " & mNom & "(@CLI INT) " & _
                    "RETURNS DECIMAL(16,9) AS " & _
                    "BEGIN " & _
                    "DECLARE @TOT DECIMAL(16,9), @ANO INT, @MES INT " & _
                    "DECLARE @FECHA DATETIME " & _
                    "SELECT @ANO = YEAR(A.FECHA), @MES = MONTH(A.FECHA), @FECHA = A.FECHA " & _
                    "FROM " & Hoy & _
                    "SET @TOT = 0 " & _
                    "SELECT @TOT = @TOT + ISNULL(SUM(IMPCAR),0) FROM CAR WHERE TIPCAR = '1' AND DOCCAR = 'FAC' AND CLICAR = @CLI AND YEAR(FECCAR) = @ANO AND MONTH(FECCAR) < @MES  " & _
                    "SELECT @TOT = @TOT + ISNULL(SUM(IMPCAR),0) FROM CAR WHERE TIPCAR = '1' AND DOCCAR = 'FAC' AND CLICAR = @CLI AND YEAR(FECCAR) = @ANO-1 AND MONTH(FECCAR) >= @MES " & _
                    "RETURN @TOT " & _
                    "END "
            Sql(mSql, "", False, True)

            ' FN_TIPO_CLI calls the five functions rebuilt above, so they must exist before it and
            ' keep their names and parameters.
            mNom = "FN_TIPO_CLI"
            mSql = "IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = '" & mNom & "' AND TYPE = 'FN') DROP FUNCTION " & mNom
            Sql(mSql, "", False, True)
            ' FN_TIPO_CLI starts at ' ', and each test that fires sets 'D'. No test sets it back,
            ' so the order of the tests does not change the result, and one firing test is enough.
            ' The two ratios are guarded against a zero divisor. With @VEN12 at 0, the
            ' average-sale limit becomes 0, so any positive @PTE30_60 gives 'D'. Example: @VEN12
            ' 36500 and FN_PAR('TIPOCLI04') 30 give a limit of 36500 / 365 * 30 = 3000, so 3500
            ' pending in the 30 to 59 day window gives 'D'.
            mSql = "CREATE FUNCTION " & mNom & "(@CLI INT) " & _
                    "RETURNS VARCHAR(1) AS  " & _
                    "BEGIN  " & _
                    "DECLARE @MAXDIACLI AS INTEGER, @MAXDISCLI AS INTEGER, @IMPCLI DECIMAL(16,9), @COMCLI DECIMAL(16,9), " & _
                    "@VEN12 DECIMAL(16,9), @VEN1_12 DECIMAL(16,9), @DEVTOT DECIMAL(16,9), @PTE30_60 DECIMAL(16,9), " & _
                    "@PTE130_60 DECIMAL(16,9), @PTE60_xx DECIMAL(16,9), @PTE1_60_xx DECIMAL(16,9), @TIPO VARCHAR(1) " & _
                    "SET @TIPO = ' ' " & _
                    "SELECT @MAXDIACLI = ISNULL(MAXDIACLI,0), @MAXDISCLI = ISNULL(MAXDISCLI,0), @IMPCLI = IMPCLI, @COMCLI = COMCLI, @VEN12 = DBO.FN_VEN12(CODCLI), @VEN1_12 = DBO.FN_VEN1_12(CODCLI), " & _
                    "@VEN1_12 = DBO.FN_VEN1_12(CODCLI), @DEVTOT = DBO.FN_DEVTOT(CODCLI), @PTE30_60 = DBO.FN_PTE_PERIODO(CODCLI,30,60), " & _
                    "@PTE130_60 = DBO.FN_PTE1_PERIODO(CODCLI,30,60), @PTE60_xx = DBO.FN_PTE_PERIODO(CODCLI,60,10000), " & _
                    "@PTE1_60_xx = DBO.FN_PTE1_PERIODO(CODCLI,60,10000) " & _
                    "  FROM CLI WHERE CLI.CODCLI = @CLI " & _
                    " " & _
                    "/* RATIO DE IMPAGADOS PENDIENTES DE COBRO POR VENTAS ULTIMOS 12 MESES */ " & _
                    "IF @VEN12 <> 0 " & _
                    "    IF @IMPCLI / @VEN12 > DBO.FN_PAR('TIPOCLI01') " & _
                    "       SET @TIPO = 'D' " & _
                    " " & _
                    "/* RATIO DE IMPAGADOS TOTALES POR VENTAS TOTALES */ " & _
                    "IF @COMCLI <> 0 " & _
                    "    IF @DEVTOT / @COMCLI > DBO.FN_PAR('TIPOCLI02') " & _
                    "       SET @TIPO = 'D' " & _
                    " " & _
                    "/* DEVOLUCIONES PENDIENTES DE COBRO */ " & _
                    "IF @IMPCLI > DBO.FN_PAR('TIPOCLI03') " & _
                    "   SET @TIPO = 'D' " & _
                    " " & _
                    "/* IMPORTE PTE COBRO DE VENTAS DE ENTRE 30 Y 60 DIAS COMPARADO CON VENTA MEDIA DE X DIAS */ " & _
                    "IF @PTE30_60 > (@VEN12 / 365) * DBO.FN_PAR('TIPOCLI04') " & _
                    "   SET @TIPO = 'D' " & _
                    " " & _
                    "/* IMPORTE PTE COBRO 1 DE VENTAS DE ENTRE 30 Y 60 DIAS COMPARADO CON VENTA MEDIA DE X DIAS */ " & _
                    "IF @PTE130_60 > (@VEN1_12 / 365) * DBO.FN_PAR('TIPOCLI05') " & _
                    "   SET @TIPO = 'D' " & _
                    " " & _
                    "/* IMPORTE PTE COBRO DE VENTAS DE MAS DE 60 DIAS */ " & _
                    "IF @PTE60_xx > DBO.FN_PAR('TIPOCLI06') " & _
                    "   SET @TIPO = 'D' " & _
                    " " & _
                    "/* IMPORTE PTE COBRO DE VENTAS 1 DE MAS DE 60 DIAS */ " & _
                    "IF @PTE1_60_xx > DBO.FN_PAR('TIPOCLI07') " & _
                    "   SET @TIPO = 'D' " & _
                    " " & _
                    "/* NUMERO MAXIMO DE DIAS DISTINTOS SIN PAGO O ALBARANES PENDIENTES */ " & _
                    "IF @MAXDISCLI > 0 " & _
                    "   IF (SELECT DIAS FROM VI_DIAS_SIN_PAGO WHERE CODCLI = @CLI) > @MAXDISCLI " & _
                    "      SET @TIPO = 'D' " & _
                    " " & _
                    "RETURN @TIPO " & _
                    "END "
            ' If @CLI has no CLI row, the SELECT assigns nothing and the values stay NULL. Every
            ' comparison is then unknown, and the function returns ' '. A @MAXDISCLI of 0, which
            ' includes a NULL turned into 0 by ISNULL, switches off the day test. The 60 to 10000
            ' windows take rows from 60 up to 9999 days old.
            Sql(mSql, "", False, True)
        End If


        ' Stored only after every change, so a step that stops early stays marked with "X".
        MiVersion = V2
        mSql = "UPDATE VERSION SET VER = '" & V2 & "'"
        Sql(mSql, "", False, True)
        Abriendo.Text = "Nueva versión " & V2 & " actualizada"
        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Upgrade step 335 to 336: adds FECEARA to ARA and creates table HINM. Extra columns are added
    ''' where Empresa accepts the code.
    ''' </summary>
    Public Sub Version_335_336()
        Dim mSql As String
        Dim V2 As String
        Dim Letra As Integer

        ' The same derivation as in Version_336_337: "03335" would give Letra 336 and V2 "03336".
        Letra = Val(Mid$(MiVersion, 3, 3)) + 1
        V2 = Mid$(MiVersion, 1, 2) & Format$(Letra, "000")
        mSql = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Sql(mSql, "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & V2 & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & V2 & ". Espere..."

        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        ' From here on, a failing ALTER or CREATE is skipped only when Iniciando7 is set.
        ' Otherwise the method leaves with VER still carrying the X marker and MiVersion
        ' unchanged.
        If Iniciando7 Then On Error Resume Next

        ' Arregla_Sql processes the generic DDL texts before they run. The key statements below
        ' are sent without it, since each branch is already written for its engine.
        mSql = "ALTER TABLE ARA ADD FECEARA DATETIME"
        mSql = Arregla_Sql(mSql)
        Sql(mSql, "", False, True)

        ' Every HINM column except HORHINM and OBSHINM is NOT NULL, so inserts must fill the other
        ' seven. On a rerun with Iniciando7 set, the error from an existing HINM is skipped.
        mSql = "CREATE TABLE HINM ( CODHINM CHAR(10) NOT NULL , " & _
                " LINHINM INTEGER NOT NULL , " & _
                " FECHINM DATETIME NOT NULL , " & _
                " HORHINM DECIMAL, " & _
                " USUHINM CHAR(10) NOT NULL, " & _
                " CLVHINM CHAR(2) NOT NULL, " & _
                " CANHINM DECIMAL NOT NULL, " & _
                " IMPHINM DECIMAL NOT NULL, " & _
                " OBSHINM MEMO )  "
        mSql = Arregla_Sql(mSql)
        Sql(mSql, "", False, True)
        ' SQL Server gets a clustered primary key. Other engines get a unique index with the same
        ' name and columns. Both keep CODHINM plus LINHINM unique.
        If SqlServer Then
            mSql = "ALTER TABLE [HINM] WITH NOCHECK ADD CONSTRAINT [I_HINM] PRIMARY KEY CLUSTERED ([CODHINM],[LINHINM]) ON [PRIMARY]"
            Sql(mSql, "", False, True)
        Else
            mSql = "CREATE UNIQUE INDEX [I_HINM] ON [HINM]([CODHINM],[LINHINM])"
            Sql(mSql, "", False, True)
        End If

        ' These columns are created only where Empresa accepts this code. On other databases they
        ' never exist, so queries using them fail there.
        If Empresa("AGROAZI") Then
            ' This branch adds A_PESOKDAC to DAC and adds A_PESVARA and A_PROARA to ARA, under the
            ' same Empresa test used in Version_333_334.
            mSql = "ALTER TABLE DAC ADD A_PESOKDAC CHAR(1)"
            mSql = Arregla_Sql(mSql)
            Sql(mSql, "", False, True)
            mSql = "ALTER TABLE ARA ADD A_PESVARA DECIMAL"
            mSql = Arregla_Sql(mSql)
            Sql(mSql, "", False, True)
            mSql = "ALTER TABLE ARA ADD A_PROARA INT"
            mSql = Arregla_Sql(mSql)
            Sql(mSql, "", False, True)
        End If

        MiVersion = V2
        mSql = "UPDATE VERSION SET VER = '" & V2 & "'"
        Sql(mSql, "", False, True)
        Abriendo.Text = "Nueva versión " & V2 & " actualizada"
        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Upgrade step 334 to 335 makes no schema change. It still has to run so the stored version
    ''' moves up by one and the next step starts from the version it expects.
    ''' </summary>
    Public Sub Version_334_335()
        Dim mSql As String
        Dim V2 As String
        Dim Letra As Integer

        Letra = Val(Mid$(MiVersion, 3, 3)) + 1
        V2 = Mid$(MiVersion, 1, 2) & Format$(Letra, "000")
        mSql = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Sql(mSql, "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & V2 & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & V2 & ". Espere..."

        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next


        ' The marker written above is replaced here by V2. No other statement runs between the two
        ' version updates.
        MiVersion = V2
        mSql = "UPDATE VERSION SET VER = '" & V2 & "'"
        Sql(mSql, "", False, True)
        Abriendo.Text = "Nueva versión " & V2 & " actualizada"
        Application.DoEvents()

    End Sub


    ''' <summary>
    ''' Upgrade step 333 to 334: adds ENVARA to ARA, creates table ENVA, and adds extra columns
    ''' where Empresa accepts the code.
    ''' </summary>
    Public Sub Version_333_334()
        Dim mSql As String
        Dim V2 As String
        Dim Letra As Integer

        Letra = Val(Mid$(MiVersion, 3, 3)) + 1
        V2 = Mid$(MiVersion, 1, 2) & Format$(Letra, "000")
        mSql = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Sql(mSql, "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & V2 & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & V2 & ". Espere..."

        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next

        ' CHAR(5), the same width as the key CODENVA of the ENVA table created below.
        mSql = "ALTER TABLE ARA ADD ENVARA CHAR(5)"
        mSql = Arregla_Sql(mSql)
        Sql(mSql, "", False, True)

        ' Eleven columns are added here, four on ARA and seven on DAP. Version_335_336 later adds
        ' A_PESVARA and A_PROARA to ARA under the same test.
        If Empresa("AGROAZI") Then
            mSql = "ALTER TABLE ARA ADD A_TARAARA DECIMAL"
            mSql = Arregla_Sql(mSql)
            Sql(mSql, "", False, True)
            mSql = "ALTER TABLE ARA ADD A_COFARA CHAR(1)"
            mSql = Arregla_Sql(mSql)
            Sql(mSql, "", False, True)
            mSql = "ALTER TABLE ARA ADD A_TXTPARA VARCHAR(65)"
            mSql = Arregla_Sql(mSql)
            Sql(mSql, "", False, True)
            mSql = "ALTER TABLE ARA ADD A_TXTIARA VARCHAR(65)"
            mSql = Arregla_Sql(mSql)
            Sql(mSql, "", False, True)
            mSql = "ALTER TABLE DAP ADD A_TARADAP DECIMAL"
            mSql = Arregla_Sql(mSql)
            Sql(mSql, "", False, True)
            mSql = "ALTER TABLE DAP ADD A_COFDAP CHAR(1)"
            mSql = Arregla_Sql(mSql)
            Sql(mSql, "", False, True)
            mSql = "ALTER TABLE DAP ADD A_BOKDAP CHAR(1)"
            mSql = Arregla_Sql(mSql)
            Sql(mSql, "", False, True)
            mSql = "ALTER TABLE DAP ADD A_TXTVDAP VARCHAR(65)"
            mSql = Arregla_Sql(mSql)
            Sql(mSql, "", False, True)
            mSql = "ALTER TABLE DAP ADD A_TXTPDAP VARCHAR(65)"
            mSql = Arregla_Sql(mSql)
            Sql(mSql, "", False, True)
            mSql = "ALTER TABLE DAP ADD A_TXTIDAP VARCHAR(65)"
            mSql = Arregla_Sql(mSql)
            Sql(mSql, "", False, True)
            mSql = "ALTER TABLE DAP ADD A_PESVDAP DECIMAL"
            mSql = Arregla_Sql(mSql)
            Sql(mSql, "", False, True)
        End If

        ' TARAENVA and PVPENVA are NOT NULL with no default, so every insert must supply them.
        ' DESENVA and CTRENVA may be left NULL.
        mSql = "CREATE TABLE ENVA ( CODENVA CHAR(5) NOT NULL , " & _
                " DESENVA VARCHAR(35), " & _
                " CTRENVA CHAR(1), " & _
                " TARAENVA DECIMAL NOT NULL, " & _
                " PVPENVA DECIMAL NOT NULL )  "
        mSql = Arregla_Sql(mSql)
        Sql(mSql, "", False, True)
        ' As for HINM, CODENVA is kept unique either by a primary key on SQL Server or by a unique
        ' index elsewhere.
        If SqlServer Then
            mSql = "ALTER TABLE [ENVA] WITH NOCHECK ADD CONSTRAINT [I_ENVA] PRIMARY KEY CLUSTERED ([CODENVA]) ON [PRIMARY]"
            Sql(mSql, "", False, True)
        Else
            mSql = "CREATE UNIQUE INDEX [I_ENVA] ON [ENVA]([CODENVA])"
            Sql(mSql, "", False, True)
        End If

        ' Setting MiVersion here lets Version_334_335 derive 335 from the 334 stored now.
        MiVersion = V2
        mSql = "UPDATE VERSION SET VER = '" & V2 & "'"
        Sql(mSql, "", False, True)
        Abriendo.Text = "Nueva versión " & V2 & " actualizada"
        Application.DoEvents()

    End Sub

#End Region


End Class
