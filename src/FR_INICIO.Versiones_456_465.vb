' Upgrades the database schema and data one version step at a time, from 456 up to 465. Each
' Version_ method moves MiVersion forward by one. Every step follows the same frame: it derives
' the next version from MiVersion and marks the VERSION row with an X prefix. It then reports
' progress through Depura and the Abriendo label, runs its statements through Datos.Sql, and
' finally writes the new version back to MiVersion and VERSION. Later steps read tables and
' columns that earlier ones create, for example OPEC and CPTH from the 463 step, so the steps must
' run in ascending order.
Imports System.ServiceProcess
Imports System.Management
Imports Prinerex.Comun_Publico
Imports Prinerex.Comun

Partial Public Class FR_INICIO
    Inherits System.Windows.Forms.Form
#Region "Actualización a la versión siguiente"
    Public Sub Version_464_465()
        Dim MiNVer As String
        Dim Iaux As Integer

        ' Characters 3 to 5 of MiVersion hold the minor number, and the first two characters are
        ' kept as a prefix. For example, "10464" gives 464 + 1 = 465, formatted "000" as "465", so
        ' the result is "10465".
        Iaux = [Val](Mid(MiVersion, 3, 3)) + 1
        MiNVer = Mid(MiVersion, 1, 2) & Format(Iaux, "000")
        ' The row keeps this X-prefixed value until the final UPDATE at the end of the method
        ' replaces it. A step that stops partway therefore leaves VERSION marked with the X.
        Datos.Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")
        Depura("Actualizando versión " & MiVersion & " a " & MiNVer & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiNVer & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        System.Windows.Forms.Application.DoEvents()
        ' When Iniciando7 is true, errors from the statements that follow are ignored until the
        ' next On Error GoTo 0. When it is false, they propagate to the caller.
        If Iniciando7 Then On Error Resume Next
        ' Drops HITROPE and HFTROPE, two of the six time columns that Version_463_464 adds to OPE.
        Datos.Sql("ALTER TABLE OPE DROP COLUMN HITROPE") : On Error GoTo 0
        Datos.Sql("ALTER TABLE OPE DROP COLUMN HFTROPE")
        Datos.Sql(Arregla_Sql("ALTER TABLE DPAR ADD CLADPAR CHAR(2)")) : On Error GoTo 0
        MiVersion = MiNVer
        Datos.Sql("UPDATE VERSION SET VER = '" & MiVersion & "'")
        Abriendo.Text = "Nueva versión " & MiNVer & " actualizada"
        Application.DoEvents()
    End Sub
    Public Sub Version_463_464()
        Dim MiNVer As String
        Dim Iaux As Integer

        Iaux = [Val](Mid(MiVersion, 3, 3)) + 1
        MiNVer = Mid(MiVersion, 1, 2) & Format(Iaux, "000")
        Datos.Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")
        Depura("Actualizando versión " & MiVersion & " a " & MiNVer & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiNVer & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        System.Windows.Forms.Application.DoEvents()
        If Iniciando7 Then On Error Resume Next
        ' Nulls are replaced with 0 first because PREOPEC, the column that receives these prices
        ' below, is declared NOT NULL.
        Datos.Sql("UPDATE OPE SET PV1OPE = 0 WHERE PV1OPE IS NULL") : On Error GoTo 0
        Datos.Sql("UPDATE OPE SET PV2OPE = 0 WHERE PV2OPE IS NULL") : On Error GoTo 0
        Datos.Sql("UPDATE OPE SET PV3OPE = 0 WHERE PV3OPE IS NULL") : On Error GoTo 0
        Datos.Sql("UPDATE OPE SET PV4OPE = 0 WHERE PV4OPE IS NULL") : On Error GoTo 0
        If Not SqlServer Then
            ' Other engines had OPEC created empty, so the rows are added here before the copies.
            Datos.Sql("INSERT INTO OPEC (OPEOPEC,CLVOPEC,PREOPEC,ARTOPEC) SELECT CODOPE, CLVCPTH, 0, '' FROM OPE, CPTH WHERE NOT EXISTS (SELECT * FROM OPEC N WHERE N.OPEOPEC = CODOPE AND N.CLVOPEC = CLVCPTH)")
        End If
        ' Copies each price into the OPEC row for its concept: PV1 goes to H, PV2 to HE, PV3 to
        ' HS, and PV2 again to HD. PV4OPE is not copied.
        Datos.Sql("UPDATE OPEC, OPE SET PREOPEC = PV1OPE WHERE CODOPE = OPEOPEC AND CLVOPEC = 'H'") : On Error GoTo 0
        Datos.Sql("UPDATE OPEC, OPE SET PREOPEC = PV2OPE WHERE CODOPE = OPEOPEC AND CLVOPEC = 'HE'") : On Error GoTo 0
        Datos.Sql("UPDATE OPEC, OPE SET PREOPEC = PV3OPE WHERE CODOPE = OPEOPEC AND CLVOPEC = 'HS'") : On Error GoTo 0
        Datos.Sql("UPDATE OPEC, OPE SET PREOPEC = PV2OPE WHERE CODOPE = OPEOPEC AND CLVOPEC = 'HD'") : On Error GoTo 0
        ' ARTOPE carries no concept key, so the same article is written to every OPEC row of an
        ' operation.
        Datos.Sql("UPDATE OPEC, OPE SET ARTOPEC = ARTOPE WHERE CODOPE = OPEOPEC") : On Error GoTo 0
        ' The drops must come after the copies above, because those UPDATEs read these columns.
        Datos.Sql("ALTER TABLE OPE DROP COLUMN PV1OPE")
        Datos.Sql("ALTER TABLE OPE DROP COLUMN PV2OPE")
        Datos.Sql("ALTER TABLE OPE DROP COLUMN PV3OPE")
        Datos.Sql("ALTER TABLE OPE DROP COLUMN PV4OPE")
        Datos.Sql("ALTER TABLE OPE DROP COLUMN ARTOPE") : On Error GoTo 0
        Datos.Sql(Arregla_Sql("ALTER TABLE DHO ADD CLADHO CHAR(2)")) : On Error GoTo 0
        Datos.Sql(Arregla_Sql("ALTER TABLE OPE ADD HITROPE DECIMAL")) : On Error GoTo 0
        Datos.Sql(Arregla_Sql("ALTER TABLE OPE ADD HFTROPE DECIMAL")) : On Error GoTo 0
        Datos.Sql(Arregla_Sql("ALTER TABLE OPE ADD HIALOPE DECIMAL")) : On Error GoTo 0
        Datos.Sql(Arregla_Sql("ALTER TABLE OPE ADD HFALOPE DECIMAL")) : On Error GoTo 0
        Datos.Sql(Arregla_Sql("ALTER TABLE OPE ADD HICOOPE DECIMAL")) : On Error GoTo 0
        Datos.Sql(Arregla_Sql("ALTER TABLE OPE ADD HFCOOPE DECIMAL")) : On Error GoTo 0
        MiVersion = MiNVer
        Datos.Sql("UPDATE VERSION SET VER = '" & MiVersion & "'")
        Abriendo.Text = "Nueva versión " & MiNVer & " actualizada"
        Application.DoEvents()
    End Sub

    Public Sub Version_462_463()
        Dim MiNVer As String
        Dim Iaux As Integer

        Iaux = [Val](Mid(MiVersion, 3, 3)) + 1
        MiNVer = Mid(MiVersion, 1, 2) & Format(Iaux, "000")
        Datos.Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")
        Depura("Actualizando versión " & MiVersion & " a " & MiNVer & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiNVer & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        System.Windows.Forms.Application.DoEvents()
        If Iniciando7 Then On Error Resume Next
        ' CPTH holds the concept codes. OPEC, created further down, holds one price and article
        ' per operation and concept.
        Datos.Sql(Arregla_Sql("CREATE TABLE CPTH ( " &
"CLVCPTH VARCHAR(2) NOT NULL , " &
" NOMCPTH CHAR(25) ) " &
" "))
        ' Key creation runs with error handling off, so a failure here propagates even while
        ' Iniciando7 is set.
        On Error GoTo 0
        If SqlServer Then
            Datos.Sql("ALTER TABLE [CPTH] WITH NOCHECK ADD CONSTRAINT [I_CPTH] PRIMARY KEY CLUSTERED ([CLVCPTH]) ON [PRIMARY]")
        Else
            Datos.Sql("CREATE UNIQUE INDEX [I_CPTH] ON [CPTH]([CLVCPTH])")
        End If : On Error Resume Next
        ' From the End If above, errors are ignored whatever the value of Iniciando7. On a
        ' repeated run, an insert of a code that already exists is rejected by the unique key on
        ' CLVCPTH and skipped.
        Datos.Sql("INSERT INTO CPTH VALUES ('H','HORAS NORMALES')")
        Datos.Sql("INSERT INTO CPTH VALUES ('HE','HORAS EXTRA')")
        Datos.Sql("INSERT INTO CPTH VALUES ('HS','HORAS SABADO')")
        Datos.Sql("INSERT INTO CPTH VALUES ('HD','HORAS DOMINGOS Y FESTIVOS')")
        Datos.Sql("INSERT INTO CPTH VALUES ('K','KILOMETROS')")
        Datos.Sql("INSERT INTO CPTH VALUES ('D','DIETAS')")


        Datos.Sql(Arregla_Sql("CREATE TABLE OPEC ( " &
"OPEOPEC INTEGER NOT NULL , " &
" CLVOPEC CHAR(2) NOT NULL , " &
" PREOPEC DECIMAL NOT NULL , " &
" ARTOPEC CHAR(15) ) " &
" "))
        On Error GoTo 0
        If SqlServer Then
            ' The key on (OPEOPEC, CLVOPEC) allows one price row per operation and concept pair.
            Datos.Sql("ALTER TABLE [OPEC] WITH NOCHECK ADD CONSTRAINT [I_OPEC] PRIMARY KEY CLUSTERED ([OPEOPEC],[CLVOPEC]) ON [PRIMARY]")
        Else
            Datos.Sql("CREATE UNIQUE INDEX [I_OPEC] ON [OPEC]([OPEOPEC],[CLVOPEC])")
        End If : On Error Resume Next
        If SqlServer Then
            ' Joining CPTH ON 1=1 pairs every operation with every concept, for example 3
            ' operations × 6 concepts = 18 pairs. The left join to OPEC with N.OPEOPEC IS NULL
            ' keeps only the pairs that have no row yet, so rerunning the fill adds no duplicates.
            Datos.Sql("INSERT INTO OPEC (OPEOPEC,CLVOPEC,PREOPEC,ARTOPEC) SELECT CODOPE, CLVCPTH, 0, '' FROM OPE LEFT OUTER JOIN CPTH ON 1=1 LEFT OUTER JOIN OPEC N ON N.OPEOPEC = CODOPE AND N.CLVOPEC = CLVCPTH WHERE N.OPEOPEC IS NULL")
            ' An existing trigger is dropped first, because CREATE TRIGGER fails when the name is
            ' already taken.
            Datos.Sql("IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = 'TR_OPE_INS' AND TYPE = 'TR') DROP TRIGGER TR_OPE_INS ")
            ' The trigger reruns the full fill on each insert into OPE rather than reading the
            ' inserted rows. It therefore also adds any other missing pairs.
            Datos.Sql("CREATE TRIGGER TR_OPE_INS ON OPE FOR INSERT AS " &
    "    SET NOCOUNT ON " &
    " INSERT INTO OPEC (OPEOPEC,CLVOPEC,PREOPEC,ARTOPEC)  SELECT CODOPE, CLVCPTH, 0, '' FROM OPE LEFT OUTER JOIN CPTH ON 1=1 LEFT OUTER JOIN OPEC N ON N.OPEOPEC = CODOPE AND N.CLVOPEC = CLVCPTH WHERE N.OPEOPEC IS NULL ")
            Datos.Sql("IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = 'TR_CPTH_INS' AND TYPE = 'TR') DROP TRIGGER TR_CPTH_INS ")
            ' The same fill runs when a concept is added, giving every existing operation a
            ' zero-priced row for the new code.
            Datos.Sql("CREATE TRIGGER TR_CPTH_INS ON CPTH FOR INSERT AS " &
    "    SET NOCOUNT ON " &
    " INSERT INTO OPEC (OPEOPEC,CLVOPEC,PREOPEC,ARTOPEC) SELECT CODOPE, CLVCPTH, 0, '' FROM OPE LEFT OUTER JOIN CPTH ON 1=1 LEFT OUTER JOIN OPEC N ON N.OPEOPEC = CODOPE AND N.CLVOPEC = CLVCPTH WHERE N.OPEOPEC IS NULL ")
        End If
        MiVersion = MiNVer
        Datos.Sql("UPDATE VERSION SET VER = '" & MiVersion & "'")
        Abriendo.Text = "Nueva versión " & MiNVer & " actualizada"
        Application.DoEvents()
    End Sub
    Public Sub Version_461_462()
        Dim MiNVer As String
        Dim Iaux As Integer
        Dim MiTabla As String
        Iaux = [Val](Mid(MiVersion, 3, 3)) + 1
        MiNVer = Mid(MiVersion, 1, 2) & Format(Iaux, "000")
        Datos.Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")
        Depura("Actualizando versión " & MiVersion & " a " & MiNVer & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiNVer & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        System.Windows.Forms.Application.DoEvents()
        If Iniciando7 Then On Error Resume Next
        ' Only SQL Server gets the view. On other engines the step just advances the version.
        If SqlServer Then
            MiTabla = "VI_CAS_DAS"
            Datos.Sql("IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = '" & MiTabla & "' AND TYPE = 'V') DROP VIEW " & MiTabla & " ") : On Error GoTo 0
            ' Joins each CAS header to its DAS lines on both type and entry number.
            Datos.Sql("CREATE VIEW " & MiTabla & " AS SELECT * FROM CAS INNER JOIN DAS ON CAS.TIPCAS = DAS.TIPDAS AND CAS.ASICAS = DAS.ASIDAS ")
        End If
        MiVersion = MiNVer
        Datos.Sql("UPDATE VERSION SET VER = '" & MiVersion & "'")
        Abriendo.Text = "Nueva versión " & MiNVer & " actualizada"
        Application.DoEvents()
    End Sub
    Public Sub Version_460_461()
        Dim MiNVer As String
        Dim Iaux As Integer
        Dim MiTabla As String
        Iaux = [Val](Mid(MiVersion, 3, 3)) + 1
        MiNVer = Mid(MiVersion, 1, 2) & Format(Iaux, "000")
        Datos.Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")
        Depura("Actualizando versión " & MiVersion & " a " & MiNVer & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiNVer & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        System.Windows.Forms.Application.DoEvents()
        If Iniciando7 Then On Error Resume Next
        If SqlServer Then
            MiTabla = "VI_CHO_DHO"
            ' The view is dropped when it exists, because CREATE VIEW fails on an existing name.
            Datos.Sql("IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = '" & MiTabla & "' AND TYPE = 'V') DROP VIEW " & MiTabla & " ") : On Error GoTo 0
            Datos.Sql("CREATE VIEW " & MiTabla & " AS SELECT * FROM CHO INNER JOIN DHO ON CHO.NUMCHO = DHO.CHODHO ")
            MiTabla = "VI_CES_DES"
            Datos.Sql("IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = '" & MiTabla & "' AND TYPE = 'V') DROP VIEW " & MiTabla & " ") : On Error GoTo 0
            Datos.Sql("CREATE VIEW " & MiTabla & " AS SELECT * FROM CES INNER JOIN DES ON CES.ARTCES = DES.ARTDES ")
        End If
        MiVersion = MiNVer
        Datos.Sql("UPDATE VERSION SET VER = '" & MiVersion & "'")
        Abriendo.Text = "Nueva versión " & MiNVer & " actualizada"
        Application.DoEvents()
    End Sub
    Public Sub Version_459_460()
        Dim MiNVer As String
        Dim Iaux As Integer

        Iaux = [Val](Mid(MiVersion, 3, 3)) + 1
        MiNVer = Mid(MiVersion, 1, 2) & Format(Iaux, "000")
        Datos.Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")
        Depura("Actualizando versión " & MiVersion & " a " & MiNVer & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiNVer & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        System.Windows.Forms.Application.DoEvents()
        If Iniciando7 Then On Error Resume Next
        ' The date backfill runs between this call and the second Deshabilita_Tri_Res call, which
        ' passes False.
        Deshabilita_Tri_Res()
        ' A line with no date takes the date of its CFA header, matched on document, type and
        ' number. Lines without a matching header keep NULL.
        Datos.Sql("UPDATE DF1, CFA SET FECDF1 = FECCFA WHERE (FECDF1 IS NULL) AND DOCDF1 = DOCCFA AND TIPDF1 = TIPCFA AND CFADF1 = NUMCFA")
        Datos.Sql("UPDATE DF2, CFA SET FECDF2 = FECCFA WHERE (FECDF2 IS NULL) AND DOCDF2 = DOCCFA AND TIPDF2 = TIPCFA AND CFADF2 = NUMCFA")
        If SqlServer Then
            ' On SQL Server, any date still NULL gets the current date, so no NULL remains when
            ' the column is made NOT NULL below. Other engines skip this.
            Datos.Sql("UPDATE DF1 SET FECDF1 = GETDATE() WHERE FECDF1 IS NULL")
            Datos.Sql("UPDATE DF2 SET FECDF2 = GETDATE() WHERE FECDF2 IS NULL")
        End If
        Deshabilita_Tri_Res(, False)
        ' The NOT NULL change can only succeed once the updates above have filled every FECDF1 and
        ' FECDF2.
        Datos.Sql(Arregla_Sql("ALTER TABLE DF1 ALTER COLUMN FECDF1 DATE NOT NULL")) : On Error GoTo 0
        Datos.Sql(Arregla_Sql("ALTER TABLE DF2 ALTER COLUMN FECDF2 DATE NOT NULL")) : On Error GoTo 0
        MiVersion = MiNVer
        Datos.Sql("UPDATE VERSION SET VER = '" & MiVersion & "'")
        Abriendo.Text = "Nueva versión " & MiNVer & " actualizada"
        Application.DoEvents()
    End Sub
    Public Sub Version_458_459()
        Dim MiNVer As String
        Dim Iaux As Integer

        Iaux = [Val](Mid(MiVersion, 3, 3)) + 1
        MiNVer = Mid(MiVersion, 1, 2) & Format(Iaux, "000")
        Datos.Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")
        Depura("Actualizando versión " & MiVersion & " a " & MiNVer & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiNVer & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        System.Windows.Forms.Application.DoEvents()
        If Iniciando7 Then On Error Resume Next
        If SqlServer Then
            ' On SQL Server, adding a NOT NULL column with DEFAULT 'P' fills existing rows with
            ' 'P'. Other engines add ESTDCO as a nullable column with no default.
            Datos.Sql(Arregla_Sql("ALTER TABLE DCO ADD ESTDCO CHAR(1) NOT NULL DEFAULT 'P'"))
        Else
            Datos.Sql(Arregla_Sql("ALTER TABLE DCO ADD ESTDCO CHAR(1)"))
        End If : On Error Resume Next
        ' The End If above sets On Error Resume Next whatever the value of Iniciando7, so this
        ' ALTER runs with errors ignored.
        Datos.Sql(Arregla_Sql("ALTER TABLE DCO ADD AOPDCO CHAR(1)")) : On Error GoTo 0
        Datos.Sql(Arregla_Sql("ALTER TABLE CCO ADD AOPCCO CHAR(1)")) : On Error GoTo 0
        MiVersion = MiNVer
        Datos.Sql("UPDATE VERSION SET VER = '" & MiVersion & "'")
        Abriendo.Text = "Nueva versión " & MiNVer & " actualizada"
        Application.DoEvents()
    End Sub
    Public Sub Version_457_458()
        Dim MiNVer As String
        Dim Iaux As Integer

        Iaux = [Val](Mid(MiVersion, 3, 3)) + 1
        MiNVer = Mid(MiVersion, 1, 2) & Format(Iaux, "000")
        Datos.Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")
        Depura("Actualizando versión " & MiVersion & " a " & MiNVer & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiNVer & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        System.Windows.Forms.Application.DoEvents()
        If Iniciando7 Then On Error Resume Next
        ' Adds three grouping fields to DRC: GRUNDRC as CHAR(3), and GRUCDRC and GRUIDRC as
        ' CHAR(1).
        Datos.Sql(Arregla_Sql("ALTER TABLE DRC ADD GRUNDRC CHAR(3)")) : On Error GoTo 0
        Datos.Sql(Arregla_Sql("ALTER TABLE DRC ADD GRUCDRC CHAR(1)")) : On Error GoTo 0
        Datos.Sql(Arregla_Sql("ALTER TABLE DRC ADD GRUIDRC CHAR(1)")) : On Error GoTo 0
        MiVersion = MiNVer
        Datos.Sql("UPDATE VERSION SET VER = '" & MiVersion & "'")
        Abriendo.Text = "Nueva versión " & MiNVer & " actualizada"
        Application.DoEvents()
    End Sub
    Public Sub Version_456_457()
        Dim MiNVer As String
        Dim Iaux As Integer

        Iaux = [Val](Mid(MiVersion, 3, 3)) + 1
        MiNVer = Mid(MiVersion, 1, 2) & Format(Iaux, "000")
        Datos.Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")
        Depura("Actualizando versión " & MiVersion & " a " & MiNVer & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiNVer & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        System.Windows.Forms.Application.DoEvents()
        If Iniciando7 Then On Error Resume Next
        ' The only schema change in this step is the integer column PROVEI on VEI.
        Datos.Sql(Arregla_Sql("ALTER TABLE VEI ADD PROVEI INT")) : On Error GoTo 0
        MiVersion = MiNVer
        Datos.Sql("UPDATE VERSION SET VER = '" & MiVersion & "'")
        Abriendo.Text = "Nueva versión " & MiNVer & " actualizada"
        Application.DoEvents()
    End Sub
#End Region
End Class
