' Moves the database schema forward one step at a time, from stored version 324 up to 333. Each
' method is one step. A step adds columns, creates tables with their keys or, on SQL Server,
' replaces scalar functions. Every method uses the same frame: it derives the next version from
' MiVersion, stores the current version with an 'X' prefix in the VERSION table, and shows
' progress on Abriendo. It then runs its changes and writes the new version to both MiVersion and
' the table. Each step reads and advances MiVersion and never checks it against its own name, so
' the methods must run in ascending order; later steps also build on earlier ones, as
' Version_329_330 extends the DPCM table created by Version_324_325.
Imports System.Data.OleDb
Imports System.Data.Sql
Imports System.Data.SqlClient

Partial Public Class FR_INICIO
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Adds the decimal column HORDAP to DAP and creates the HOPE table, keyed on OPEHOPE plus
    ''' LINHOPE.
    ''' </summary>
    Public Sub Version_332_333()

        Dim Nueva_Version As String
        Dim Nro_Version As Integer
        ' The first two characters of MiVersion are kept as a prefix and characters 3 to 5 hold
        ' the step number; for example "AB332" gives 332 + 1 = 333 and Nueva_Version "AB333".
        ' Format pads to three digits, so 98 + 1 becomes "099". Val returns 0 for text that is not
        ' numeric, which would give "001".
        Nro_Version = Val(Mid(MiVersion, 3, 3)) + 1
        Nueva_Version = Mid(MiVersion, 1, 2) & Format(Nro_Version, "000")

        ' Stores the old version with a leading 'X' before any change is made; only the UPDATE at
        ' the end of the method replaces it with the plain new version, so a run that stops in
        ' between leaves the X-marked value in the table.
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")
        Depura("Actualizando versión " & MiVersion & " a " & Nueva_Version & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Nueva_Version & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        ' DoEvents lets the form repaint the label and cursor before the SQL calls below keep the
        ' UI thread busy.
        Application.DoEvents()
        ' Only while Iniciando7 is True are errors from here on skipped, so a statement for which
        ' Sql raises an error does not stop the step and the version still advances; the marker
        ' update above is never covered. Otherwise an error leaves the method before MiVersion and
        ' the table are advanced.
        If Iniciando7 Then On Error Resume Next

        Sql(Arregla_Sql("ALTER TABLE DAP ADD HORDAP DECIMAL"))
        Sql(Arregla_Sql("CREATE TABLE HOPE ( OPEHOPE INTEGER NOT NULL ,  LINHOPE INTEGER NOT NULL ,  FECHOPE DATETIME NOT NULL ,  HORHOPE DECIMAL,  USUHOPE CHAR(10) NOT NULL,  ARTHOPE CHAR(15) NOT NULL,  CLVHOPE CHAR(2) NOT NULL,  CANHOPE DECIMAL NOT NULL,  IMPHOPE DECIMAL NOT NULL,  OBSHOPE MEMO )  " _
        ))
        ' SQL Server gets a clustered primary key and other engines a unique index on the same
        ' columns, so in both cases a pair of OPEHOPE and LINHOPE cannot repeat.
        If SqlServer Then
            Sql("ALTER TABLE [HOPE] WITH NOCHECK ADD CONSTRAINT [I_HOPE] PRIMARY KEY CLUSTERED ([OPEHOPE],[LINHOPE]) ON [PRIMARY]")
        Else
            Sql("CREATE UNIQUE INDEX [I_HOPE] ON [HOPE]([OPEHOPE],[LINHOPE])")
        End If

        ' MiVersion is advanced here so the next step computes its own target from 333.
        MiVersion = Nueva_Version
        Sql("UPDATE VERSION SET VER = '" & Nueva_Version & "'")
        Abriendo.Text = "Nueva versión " & Nueva_Version & " actualizada"
        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' On SQL Server this step replaces four scalar functions; on any other engine it only advances
    ''' the version.
    ''' </summary>
    Public Sub Version_331_332()

        Dim Nueva_Version As String
        Dim Nro_Version As Integer
        Nro_Version = Val(Mid(MiVersion, 3, 3)) + 1
        Nueva_Version = Mid(MiVersion, 1, 2) & Format(Nro_Version, "000")

        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")
        Depura("Actualizando versión " & MiVersion & " a " & Nueva_Version & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Nueva_Version & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next

        If SqlServer Then

            Dim Nom_Funcion As String
            ' Before SQL Server 2005 a function may not call GETDATE(), so only there the date is read
            ' through OPENROWSET, which writes the login into the function.
            Dim Hoy As String = "(SELECT GETDATE() AS FECHA) AS A "
            ' Both forms of Hoy are a derived table aliased A with one column FECHA, so the
            ' function bodies below read A.FECHA whichever form was chosen.
            If Not Sql2005("") Then Hoy = "OPENROWSET('SQLOLEDB','" & Glo_Dns & "';'" & Glo_SqlUser & "';'" & Glo_SqlPass & "', 'SELECT GETDATE() FECHA') AS A "
            Nom_Funcion = "FN_RIESGO_DEV"
            ' Dropping by name and type 'FN' first lets the step run again over an existing
            ' function. Each CREATE FUNCTION is sent in its own call because T-SQL requires it to
            ' begin a batch.
            Sql("IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = '" & Nom_Funcion & "' AND TYPE = 'FN') DROP FUNCTION " & Nom_Funcion)
            ' Sums PAGCAR over the client's CAR rows whose bank in BCO has RDEVBCO = 'S' and whose
            ' FEVCAR or UFMCAR lies within FN_PAR('RIE') days of today, leaving out rows with
            ' CONCAR '3' and ESTCAR 'X'. If FN_PAR('RIE') returns 30, a row dated 30 days back
            ' counts, and one dated 31 days back counts only if its other date qualifies. ISNULL
            ' turns an empty match into 0.
            Sql("CREATE FUNCTION " & Nom_Funcion & "(@CLI INT) " _
                & "RETURNS DECIMAL(16,9) " _
                & "AS " _
                & "BEGIN " _
                & "DECLARE @TOT DECIMAL(16,9), @FECHA DATETIME " _
                & "SELECT @FECHA = A.FECHA FROM " & Hoy _
                & "SELECT @TOT = ISNULL(SUM(PAGCAR),0) FROM CAR INNER JOIN BCO ON CAR.BDECAR = BCO.CODBCO    WHERE CLICAR = @CLI          AND BCO.RDEVBCO = 'S' AND " _
                & "( DATEDIFF(DAY,FEVCAR,@FECHA) <= DBO.FN_PAR('RIE') OR                                       DATEDIFF(DAY,UFMCAR,@FECHA) <= DBO.FN_PAR('RIE') )          AND NOT ( ISNULL(CAR.CONCAR,'') = '3' AND CAR.ESTCAR = 'X' ) " _
                & "RETURN @TOT " _
                & "END " _
                )

            Nom_Funcion = "FN_GIRADO"
            Sql("IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = '" & Nom_Funcion & "' AND TYPE = 'FN') DROP FUNCTION " & Nom_Funcion)
            ' FN_GIRADO and FN_DEVTOT share one body and differ only in the OPECOB code, '31' here
            ' and '33' below; each sums IMPCOB for the client and returns 0 when no row matches.
            Sql("CREATE FUNCTION " & Nom_Funcion & "(@CLI INT) " _
                & "RETURNS DECIMAL(16,9) " _
                & "AS " _
                & "BEGIN " _
                & "DECLARE @TOT DECIMAL(16,9) " _
                & "SELECT @TOT = ISNULL(SUM(IMPCOB),0) " _
                & "FROM COB " _
                & "WHERE CLICOB = @CLI " _
                & "AND OPECOB = '31' " _
                & "RETURN @TOT " _
                & "END " _
                )

            Nom_Funcion = "FN_DEVTOT"
            Sql("IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = '" & Nom_Funcion & "' AND TYPE = 'FN') DROP FUNCTION " & Nom_Funcion)
            Sql("CREATE FUNCTION " & Nom_Funcion & "(@CLI INT) " _
                & "RETURNS DECIMAL(16,9) " _
                & "AS " _
                & "BEGIN " _
                & "DECLARE @TOT DECIMAL(16,9) " _
                & "SELECT @TOT = ISNULL(SUM(IMPCOB),0) " _
                & "FROM COB " _
                & "WHERE CLICOB = @CLI " _
                & "AND OPECOB = '33' " _
                & "RETURN @TOT " _
                & "END " _
                )

            Nom_Funcion = "FN_PTE_PERIODO"
            Sql("IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = '" & Nom_Funcion & "' AND TYPE = 'FN') DROP FUNCTION " & Nom_Funcion)
            ' Adds FN_FAL over the client's CAR rows with ESTCAR below 'X' whose FEVCAR age in
            ' days falls in the half-open range from @PER1 up to but not including @PER2. With 30
            ' and 60, a row 45 days old counts and one 60 days old does not. Without ISNULL, the
            ' result is NULL when no row qualifies.
            Sql("CREATE FUNCTION " & Nom_Funcion & "(@CLI INT, @PER1 INT, @PER2 INT) " _
                & "RETURNS DECIMAL(16,9) " _
                & "AS " _
                & "BEGIN " _
                & "DECLARE @TOT DECIMAL(16,9), @FECHA DATETIME " _
                & "SELECT @FECHA = A.FECHA FROM " & Hoy _
                & "SELECT @TOT = SUM(DBO.FN_FAL(CAR.IMPCAR,CAR.PAGCAR,CAR.SGACAR,CAR.GASCAR)) FROM CAR     WHERE CLICAR = @CLI AND DATEDIFF(DAY,FEVCAR,@FECHA) >= @PER1 AND DATEDIFF(DAY,FEVCAR,@FECHA) < @PER2 AND ESTCAR < 'X' " _
                & "RETURN @TOT " _
                & "END " _
                )

        End If

        MiVersion = Nueva_Version
        Sql("UPDATE VERSION SET VER = '" & Nueva_Version & "'")
        Abriendo.Text = "Nueva versión " & Nueva_Version & " actualizada"
        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Adds the decimal column CANTDES to DES; nothing else runs besides the shared frame.
    ''' </summary>
    Public Sub Version_330_331()

        Dim Nueva_Version As String
        Dim Nro_Version As Integer
        Nro_Version = Val(Mid(MiVersion, 3, 3)) + 1
        Nueva_Version = Mid(MiVersion, 1, 2) & Format(Nro_Version, "000")

        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")
        Depura("Actualizando versión " & MiVersion & " a " & Nueva_Version & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Nueva_Version & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next

        Sql(Arregla_Sql("ALTER TABLE DES ADD CANTDES DECIMAL"))

        MiVersion = Nueva_Version
        Sql("UPDATE VERSION SET VER = '" & Nueva_Version & "'")
        Abriendo.Text = "Nueva versión " & Nueva_Version & " actualizada"
        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Adds three columns to DPCM, which only exists once Version_324_325 has created it.
    ''' </summary>
    Public Sub Version_329_330()

        Dim Nueva_Version As String
        Dim Nro_Version As Integer
        Nro_Version = Val(Mid(MiVersion, 3, 3)) + 1
        Nueva_Version = Mid(MiVersion, 1, 2) & Format(Nro_Version, "000")

        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")
        Depura("Actualizando versión " & MiVersion & " a " & Nueva_Version & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Nueva_Version & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next

        Sql(Arregla_Sql("ALTER TABLE DPCM ADD CANORIDPCM DECIMAL"))
        Sql(Arregla_Sql("ALTER TABLE DPCM ADD ARTDPCM CHAR(15)"))
        Sql(Arregla_Sql("ALTER TABLE DPCM ADD DESDPCM VARCHAR(65)"))

        MiVersion = Nueva_Version
        Sql("UPDATE VERSION SET VER = '" & Nueva_Version & "'")
        Abriendo.Text = "Nueva versión " & Nueva_Version & " actualizada"
        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Adds COPDF2DES to DES, fills it, and on SQL Server rebuilds FN_RIESGO_DEV; Version_331_332
    ''' later drops and recreates the same function.
    ''' </summary>
    Public Sub Version_328_329()

        Dim Nueva_Version As String
        Dim Nro_Version As Integer
        Nro_Version = Val(Mid(MiVersion, 3, 3)) + 1
        Nueva_Version = Mid(MiVersion, 1, 2) & Format(Nro_Version, "000")

        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")
        Depura("Actualizando versión " & MiVersion & " a " & Nueva_Version & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Nueva_Version & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next

        Sql(Arregla_Sql("ALTER TABLE DES ADD COPDF2DES CHAR(1)"))
        ' With no WHERE clause, every existing DES row gets 'S', not only rows that lack a value.
        Sql("UPDATE DES SET COPDF2DES = 'S'")

        If SqlServer Then

            Dim Nom_Funcion As String
            ' Before SQL Server 2005 a function may not call GETDATE(), so only there the date is read
            ' through OPENROWSET, which writes the login into the function.
            Dim Hoy As String = "(SELECT GETDATE() AS FECHA) AS A "
            If Not Sql2005("") Then Hoy = "OPENROWSET('SQLOLEDB','" & Glo_Dns & "';'" & Glo_SqlUser & "';'" & Glo_SqlPass & "', 'SELECT GETDATE() FECHA') AS A "
            Nom_Funcion = "FN_RIESGO_DEV"
            Sql("IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = '" & Nom_Funcion & "' AND TYPE = 'FN') DROP FUNCTION " & Nom_Funcion)
            ' Same filters as the FN_RIESGO_DEV body in Version_331_332, with the client test
            ' placed last and RETURN and END in the same string.
            Sql("CREATE FUNCTION " & Nom_Funcion & "(@CLI INT) " _
                & "RETURNS DECIMAL(16,9) " _
                & "AS " _
                & "BEGIN " _
                & "DECLARE @TOT DECIMAL(16,9), @FECHA DATETIME " _
                & "SELECT @FECHA = A.FECHA FROM " & Hoy _
                & "SELECT @TOT = ISNULL(SUM(PAGCAR),0) FROM CAR INNER JOIN BCO ON CAR.BDECAR = BCO.CODBCO    WHERE BCO.RDEVBCO = 'S' AND ( DATEDIFF(DAY,FEVCAR,@FECHA) <= DBO.FN_PAR('RIE') OR DATEDIFF(DAY,UFMCAR,@FECHA) <= DBO.FN_PAR('RIE') )    AND NOT ( ISNULL(CAR.CONCAR,'') = '3' AND CAR.ESTCAR = 'X' )    AND CLICAR = @CLI RETURN @TOT END " _
                )

        End If

        MiVersion = Nueva_Version
        Sql("UPDATE VERSION SET VER = '" & Nueva_Version & "'")
        Abriendo.Text = "Nueva versión " & Nueva_Version & " actualizada"
        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Adds six columns to VCLI.
    ''' </summary>
    Public Sub Version_327_328()

        Dim Nueva_Version As String
        Dim Nro_Version As Integer
        Nro_Version = Val(Mid(MiVersion, 3, 3)) + 1
        Nueva_Version = Mid(MiVersion, 1, 2) & Format(Nro_Version, "000")

        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")
        Depura("Actualizando versión " & MiVersion & " a " & Nueva_Version & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Nueva_Version & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next

        ' Each column below goes through three steps. It is added nullable, every existing row is
        ' filled with a default ('S', '-' or 0), and then it is tightened to NOT NULL. The fill
        ' has to come in between, because a column cannot be made NOT NULL while any row still
        ' holds NULL.
        Sql(Arregla_Sql("ALTER TABLE VCLI ADD ASIVCLI CHAR(1)"))

        Sql(Arregla_Sql("UPDATE VCLI SET ASIVCLI = 'S'"))
        Sql(Arregla_Sql("ALTER TABLE VCLI ALTER COLUMN ASIVCLI CHAR(1) NOT NULL"))

        Sql(Arregla_Sql("ALTER TABLE VCLI ADD ARTVCLI CHAR(15)"))
        Sql(Arregla_Sql("UPDATE VCLI SET ARTVCLI = '-'"))
        Sql(Arregla_Sql("ALTER TABLE VCLI ALTER COLUMN ARTVCLI CHAR(15) NOT NULL"))

        Sql(Arregla_Sql("ALTER TABLE VCLI ADD CANVCLI DECIMAL"))
        Sql(Arregla_Sql("UPDATE VCLI SET CANVCLI = 0"))
        Sql(Arregla_Sql("ALTER TABLE VCLI ALTER COLUMN CANVCLI DECIMAL NOT NULL"))

        Sql(Arregla_Sql("ALTER TABLE VCLI ADD DT1VCLI DECIMAL"))
        Sql(Arregla_Sql("UPDATE VCLI SET DT1VCLI = 0"))
        Sql(Arregla_Sql("ALTER TABLE VCLI ALTER COLUMN DT1VCLI DECIMAL NOT NULL"))

        Sql(Arregla_Sql("ALTER TABLE VCLI ADD IMPVCLI DECIMAL"))
        Sql(Arregla_Sql("UPDATE VCLI SET IMPVCLI = 0"))
        Sql(Arregla_Sql("ALTER TABLE VCLI ALTER COLUMN IMPVCLI DECIMAL NOT NULL"))

        Sql(Arregla_Sql("ALTER TABLE VCLI ADD TOTVCLI DECIMAL"))
        Sql(Arregla_Sql("UPDATE VCLI SET TOTVCLI = 0"))
        Sql(Arregla_Sql("ALTER TABLE VCLI ALTER COLUMN TOTVCLI DECIMAL NOT NULL"))

        MiVersion = Nueva_Version
        Sql("UPDATE VERSION SET VER = '" & Nueva_Version & "'")
        Abriendo.Text = "Nueva versión " & Nueva_Version & " actualizada"
        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Adds FECDF1 to DF1 and fills it from CFA.
    ''' </summary>
    Public Sub Version_326_327()

        Dim Nueva_Version As String
        Dim Nro_Version As Integer
        Nro_Version = Val(Mid(MiVersion, 3, 3)) + 1
        Nueva_Version = Mid(MiVersion, 1, 2) & Format(Nro_Version, "000")

        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")
        Depura("Actualizando versión " & MiVersion & " a " & Nueva_Version & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Nueva_Version & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next

        Sql(Arregla_Sql("ALTER TABLE DF1 ADD FECDF1 DATETIME"))

        ' The call with "#001#" and its counterpart with False bracket the bulk update, so any
        ' statement that belongs to this update has to stay between the two.
        Deshabilita_Tri_Res("#001#")
        ' Each DF1 row takes FECCFA from the CFA row with the same document, type and number; DF1
        ' rows without a matching CFA row are left unchanged.
        Sql("UPDATE DF1,CFA SET FECDF1 = FECCFA WHERE DOCDF1 = DOCCFA AND TIPDF1 = TIPCFA AND CFADF1 = NUMCFA")
        Deshabilita_Tri_Res("#001#", False)

        MiVersion = Nueva_Version
        Sql("UPDATE VERSION SET VER = '" & Nueva_Version & "'")
        Abriendo.Text = "Nueva versión " & Nueva_Version & " actualizada"
        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Adds dimension columns to ART and a quantity column to CES.
    ''' </summary>
    Public Sub Version_325_326()

        Dim Nueva_Version As String
        Dim Nro_Version As Integer
        Nro_Version = Val(Mid(MiVersion, 3, 3)) + 1
        Nueva_Version = Mid(MiVersion, 1, 2) & Format(Nro_Version, "000")

        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")
        Depura("Actualizando versión " & MiVersion & " a " & Nueva_Version & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Nueva_Version & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next

        ' The three ART columns are added only when Se_Sustituye_Tabla("ART") returns False, while
        ' CANCES is added to CES in every case.
        If Not Se_Sustituye_Tabla("ART") Then
            Sql(Arregla_Sql("ALTER TABLE ART ADD DIXART DECIMAL"))
            Sql(Arregla_Sql("ALTER TABLE ART ADD DIYART DECIMAL"))
            Sql(Arregla_Sql("ALTER TABLE ART ADD DIZART DECIMAL"))
        End If

        Sql(Arregla_Sql("ALTER TABLE CES ADD CANCES DECIMAL"))

        MiVersion = Nueva_Version
        Sql("UPDATE VERSION SET VER = '" & Nueva_Version & "'")
        Abriendo.Text = "Nueva versión " & Nueva_Version & " actualizada"
        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Adds RECENV to ENV and creates DPCM, which Version_329_330 later extends.
    ''' </summary>
    Public Sub Version_324_325()

        Dim Nueva_Version As String
        Dim Nro_Version As Integer
        Nro_Version = Val(Mid(MiVersion, 3, 3)) + 1
        Nueva_Version = Mid(MiVersion, 1, 2) & Format(Nro_Version, "000")

        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")
        Depura("Actualizando versión " & MiVersion & " a " & Nueva_Version & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Nueva_Version & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next

        Sql(Arregla_Sql("ALTER TABLE ENV ADD RECENV CHAR(1)"))

        Sql(Arregla_Sql("CREATE TABLE DPCM ( DOCDPCM CHAR(3) NOT NULL ,  TIPDPCM CHAR(1) NOT NULL ,  CDCDPCM INTEGER NOT NULL ,  LINDPCM INTEGER NOT NULL ,  LINPEDDPCM INTEGER NOT NULL ,  CANPEDDPCM DECIMAL,  USUDPCM CHAR(10) NOT NULL ,  FECDPCM DATETIME,  HORDPCM DECIMAL )  " _
                        ))
        ' The key spans document, type, number and line, so each line number can appear once per
        ' document.
        If SqlServer Then
            Sql("ALTER TABLE [DPCM] WITH NOCHECK ADD CONSTRAINT [I_DPCM] PRIMARY KEY CLUSTERED ([DOCDPCM],[TIPDPCM],[CDCDPCM],[LINDPCM]) ON [PRIMARY]")
        Else
            Sql("CREATE UNIQUE INDEX [I_DPCM] ON [DPCM]([DOCDPCM],[TIPDPCM],[CDCDPCM],[LINDPCM])")
        End If

        MiVersion = Nueva_Version
        Sql("UPDATE VERSION SET VER = '" & Nueva_Version & "'")
        Abriendo.Text = "Nueva versión " & Nueva_Version & " actualizada"
        Application.DoEvents()

    End Sub

End Class
