' These methods upgrade the database schema and data one version at a time, from 570 up to 577,
' and are meant to be chained from the startup form. Each step derives its target version from the
' shared MiVersion field, not from its own name, so the steps must run in ascending order. Each
' one marks the VERSION row with an X prefix, shows progress on the Abriendo label, runs its
' statements through Sql (most of them through Arregla_Sql first), then stores the new version and
' updates MiVersion for the next step. Statements that only work on SQL Server are guarded by
' SqlServer; the other branch uses types such as MEMO and OLEOBJECT.
Imports Prinerex.Comun_Publico

Imports System.Security
Imports System.Runtime.InteropServices
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Drawing.Printing
Imports Gma.QrCodeNet.Encoding
Imports PosExpress.CashDrawer
Imports Microsoft.PointOfService
Imports Prinerex.ModuloWeb
Imports System.Management
Imports MailKit.Net.Smtp
Imports MimeKit
Imports MailKit.Security
Imports System.Security.Cryptography.X509Certificates
Imports MimeKit.Utils

Partial Public Class FR_INICIO
    Inherits System.Windows.Forms.Form

    Public Sub Version_576_577()

        Dim NVer As String
        Dim VerN As Integer
        ' Characters 3 to 5 of MiVersion hold the minor number and characters 1 to 2 a prefix that
        ' is carried through unchanged. For example, MiVersion 01576 gives Mid(3,3) = 576, VerN =
        ' 577 and NVer = 01577. Format "000" pads small values to three digits, but 999 + 1 would
        ' print as 1000 and lengthen the string.
        VerN = Val(Mid(MiVersion, 3, 3)) + 1
        NVer = Mid(MiVersion, 1, 2) & Format(VerN, "000")

        ' The old version is written with an X in front before any change. If the step stops
        ' before the final update, the row keeps the X prefix rather than a plain version number.
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & NVer & "(" & Glo_Catalogo & ")", False)
        Me.Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NVer & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        ' The resume handler is set only when Iniciando7 is true. A failing statement, such as
        ' adding a column that already exists, is then skipped and the step goes on to write the
        ' new version. When it is false, an error raised out of Sql leaves the method before the
        ' version is updated.
        If Iniciando7 Then On Error Resume Next

        Sql(Arregla_Sql("ALTER TABLE BCO ADD LIMBCO DECIMAL"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE BCO ADD ESTBCO CHAR(1)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE BCO ADD CARBCO INTEGER"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE BCO ADD VTOBCO DATE"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE BCO ADD INIBCO DATE"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE BCO ADD REFBCO CHAR(10)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE BCO ADD DIFBCO DECIMAL"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE BCO ADD DIABCO INTEGER"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE BCO ADD PERBCO INTEGER"), "", False, True)

        ' PTES holds dated lines per bank code, keyed by bank and line number. DOHPTES is the D/H
        ' side that FN_SALDO_PREV uses to sign IMPPTES.
        Dim Sql_ As String = "CREATE TABLE PTES ( BCOPTES VARCHAR(12) NOT NULL ,  LINPTES INTEGER NOT NULL ,  FECPTES DATE NOT NULL , DOHPTES CHAR(1) NOT NULL , IMPPTES DECIMAL NOT NULL , CPTPTES CHAR(50) )"
        Sql(Arregla_Sql(Sql_), "", False, True)
        ' Both branches enforce one row per (BCOPTES, LINPTES) under the name I_PTES: a clustered
        ' primary key on SQL Server, a unique index otherwise.
        If SqlServer Then
            Sql("ALTER TABLE [PTES] WITH NOCHECK ADD CONSTRAINT [I_PTES] PRIMARY KEY CLUSTERED ([BCOPTES],[LINPTES]) ON [PRIMARY]", "", False, True)
        Else
            Sql("CREATE UNIQUE INDEX [I_PTES] ON [PTES]([BCOPTES],[LINPTES])", "", False, True)
        End If

        ' FSER uses a one-character code as its key, and FSUB below uses a two-character code.
        ' Both are keyed the same way as PTES on each backend.
        Sql_ = "CREATE TABLE FSER ( CODFSER CHAR(1) NOT NULL ,  NOMFSER CHAR(50) )"
        Sql(Arregla_Sql(Sql_), "", False, True)
        If SqlServer Then
            Sql("ALTER TABLE [FSER] WITH NOCHECK ADD CONSTRAINT [I_FSER] PRIMARY KEY CLUSTERED ([CODFSER]) ON [PRIMARY]", "", False, True)
        Else
            Sql("CREATE UNIQUE INDEX [I_FSER] ON [FSER]([CODFSER])", "", False, True)
        End If

        Sql_ = "CREATE TABLE FSUB ( CODFSUB CHAR(2) NOT NULL ,  NOMFSUB CHAR(50) )"
        Sql(Arregla_Sql(Sql_), "", False, True)
        If SqlServer Then
            Sql("ALTER TABLE [FSUB] WITH NOCHECK ADD CONSTRAINT [I_FSUB] PRIMARY KEY CLUSTERED ([CODFSUB]) ON [PRIMARY]", "", False, True)
        Else
            Sql("CREATE UNIQUE INDEX [I_FSUB] ON [FSUB]([CODFSUB])", "", False, True)
        End If

        If SqlServer Then

            Dim Funcion_ As String = "FN_SALDO_PREV"
            ' Dropping the function first, if it exists, lets the CREATE succeed on a database
            ' where it was already created.
            Sql("IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = '" & Funcion_ & "' AND TYPE = 'FN') DROP FUNCTION " & Funcion_, "", False, True)
            ' The function totals PTES amounts for every BCO row whose CUEBCO equals @CUE, in year
            ' @ANO and months @MESI to @MESF inclusive, with D counted positive and H negative. An
            ' empty @DOH takes both sides; any other value keeps only that side. Example: D 100
            ' and H 30 in March with months 1 to 3 gives 70 for '', and -30 for 'H'. With no rows,
            ' ISNULL returns 0.
            Sql("CREATE FUNCTION " & Funcion_ & _
                            " (@CUE VARCHAR(10), @ANO INT, @MESI INT, @MESF INT, @DOH CHAR(1)) RETURNS DECIMAL(16,2) AS " & _
                            " BEGIN " & _
                            " DECLARE @SALDO DECIMAL(16,2) SET @SALDO = 0 IF @DOH <> ''" & _
                            "     SELECT @SALDO = ISNULL(SUM(CASE DOHPTES WHEN 'D' THEN IMPPTES WHEN 'H' THEN -IMPPTES END),0) FROM BCO INNER JOIN PTES ON CODBCO = BCOPTES " & _
                            "    WHERE CUEBCO = @CUE AND YEAR(FECPTES) = @ANO AND MONTH(FECPTES) >= @MESI AND MONTH(FECPTES) <= @MESF AND DOHPTES = @DOH" & _
                            " IF @DOH = ''" & _
                            "     SELECT @SALDO = ISNULL(SUM(CASE DOHPTES WHEN 'D' THEN IMPPTES WHEN 'H' THEN -IMPPTES END),0) FROM BCO INNER JOIN PTES ON CODBCO = BCOPTES" & _
                            "    WHERE CUEBCO = @CUE AND YEAR(FECPTES) = @ANO AND MONTH(FECPTES) >= @MESI AND MONTH(FECPTES) <= @MESF" & _
                            " RETURN @SALDO END ", "", False, True)
        End If

        ' MiVersion is updated in memory so that the next chained step computes its target from
        ' this new value.
        MiVersion = NVer
        Sql("UPDATE VERSION SET VER = '" & NVer & "'", "", False, True)
        Me.Abriendo.Text = "Nueva versión " & NVer & " actualizada"
        Application.DoEvents()

    End Sub


    Public Sub Version_575_576()

        Dim NVer As String
        Dim VerN As Integer
        VerN = Val(Mid(MiVersion, 3, 3)) + 1
        NVer = Mid(MiVersion, 1, 2) & Format(VerN, "000")

        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & NVer & "(" & Glo_Catalogo & ")", False)
        Me.Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NVer & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next

        If SqlServer Then

            Dim Funcion_ As String = "PA_GENERA_DASC"
            ' The procedure is dropped, if present, so it can be recreated with the current body.
            Sql("IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = '" & Funcion_ & "' AND TYPE = 'P') DROP PROC PA_GENERA_DASC ", "", False, True)
            Sql("CREATE PROCEDURE " & Funcion_ & "(@TIP CHAR(1), @ASI INTEGER) AS" & _
            " SET NOCOUNT ON" & _
            " DECLARE @CCO CHAR(6), @FAS CHAR(6), @IMP DECIMAL(16,9), @CUE CHAR(10), @NOM CHAR(50), @AMP CHAR(50)" & _
            " DELETE FROM DASC WHERE TIPDASC = @TIP AND ASIDASC = @ASI" & _
            " DECLARE CR CURSOR FOR SELECT TIPDAS, ASIDAS, CCOMAECCO, FASMAECCO, IMPDAS*PORMAECCO/100, CUEDAS, NOMDAS, AMPDAS FROM DAS INNER JOIN MAECCO ON CUEDAS = CLVMAECCO WHERE TIPDAS = @TIP AND ASIDAS = @ASI" & _
            " OPEN CR" & _
            "    FETCH NEXT FROM CR INTO @TIP, @ASI, @CCO, @FAS, @IMP, @CUE, @NOM, @AMP" & _
            "    WHILE  @@FETCH_STATUS=0" & _
            "    BEGIN" & _
            "       INSERT INTO DASC (TIPDASC, ASIDASC, LINDASC, CCODASC, FASDASC, IMPDASC, CUEDASC, NOMDASC, AMPDASC)" & _
            "          SELECT @TIP, @ASI, (SELECT ISNULL(MAX(LINDASC),0)+10 FROM DASC WHERE TIPDASC = @TIP AND ASIDASC = @ASI), @CCO, @FAS, @IMP, @CUE, @NOM, @AMP" & _
            "       FETCH NEXT FROM CR INTO @TIP, @ASI, @CCO, @FAS, @IMP, @CUE, @NOM, @AMP" & _
            "    END" & _
            " CLOSE CR" & _
            " DEALLOCATE CR ", "", False, True)

        End If

        MiVersion = NVer
        Sql("UPDATE VERSION SET VER = '" & NVer & "'", "", False, True)
        Me.Abriendo.Text = "Nueva versión " & NVer & " actualizada"
        Application.DoEvents()

    End Sub


    Public Sub Version_574_575()

        Dim NVer As String
        Dim VerN As Integer
        VerN = Val(Mid(MiVersion, 3, 3)) + 1
        NVer = Mid(MiVersion, 1, 2) & Format(VerN, "000")

        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & NVer & "(" & Glo_Catalogo & ")", False)
        Me.Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NVer & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next

        If SqlServer Then

            Dim Funcion_ As String = "FN_SEL_NOMMAE"
            Sql("IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = '" & Funcion_ & "' AND TYPE = 'FN') DROP FUNCTION " & Funcion_, "", False, True)
            ' The function returns NOMMAE for the given key, or an empty string when NOMMAE is
            ' null. When no MAE row matches, @RESULT is never assigned and the function returns
            ' NULL.
            Sql("CREATE FUNCTION " & Funcion_ & " (@CLVMAE CHAR(10)) RETURNS VARCHAR(50) AS " & _
            " BEGIN" & _
            "     DECLARE @RESULT VARCHAR(50)" & _
            "    SELECT @RESULT = ISNULL(NOMMAE,'') FROM MAE WHERE CLVMAE = @CLVMAE" & _
            "    RETURN @RESULT END ", "", False, True)

            ' The query creates a missing three-character MAE key for each distinct prefix of the
            ' ten-character keys. It takes the name from the matching two-character key, or leaves
            ' it null when there is none. Only prefixes that start with a digit from 1 to 9 are
            ' used. Example: key 4300000001 with no 430 row but a 43 row inserts 430 with the name
            ' of 43.
            Sql("INSERT INTO MAE (CLVMAE,NOMMAE) " & _
                " SELECT W.CUE3, Z.NOM2 FROM " & _
                " (SELECT X.CUE3 AS CUE3 FROM " & _
                " (SELECT DISTINCT SUBSTRING(CLVMAE,1,3) AS CUE3 FROM MAE WHERE LEN(CLVMAE) = 10) X LEFT OUTER JOIN (SELECT CLVMAE AS CLVMAE FROM MAE WHERE LEN(CLVMAE) = 3) Y" & _
                " ON X.CUE3 = Y.CLVMAE WHERE Y.CLVMAE IS NULL) W LEFT OUTER JOIN (SELECT CLVMAE AS CUE2, NOMMAE AS NOM2 FROM MAE WHERE LEN(CLVMAE) = 2) Z ON SUBSTRING(W.CUE3,1,2) = Z.CUE2" & _
                " WHERE SUBSTRING(W.CUE3,1,1) >= '1' AND SUBSTRING(W.CUE3,1,1) <= '9'  ", "", False, True)

            ' The same fill is done one level deeper, for four-character keys named after their
            ' three-character parent. It runs after the previous insert, so parents created there
            ' can supply names here.
            Sql("INSERT INTO MAE (CLVMAE,NOMMAE)" & _
            " SELECT W.CUE4, Z.NOM3 FROM " & _
            " (SELECT X.CUE4 AS CUE4 FROM " & _
            " (SELECT DISTINCT SUBSTRING(CLVMAE,1,4) AS CUE4 FROM MAE WHERE LEN(CLVMAE) = 10) X LEFT OUTER JOIN (SELECT CLVMAE AS CLVMAE FROM MAE WHERE LEN(CLVMAE) = 4) Y" & _
            " ON X.CUE4 = Y.CLVMAE WHERE Y.CLVMAE IS NULL) W LEFT OUTER JOIN (SELECT CLVMAE AS CUE3, NOMMAE AS NOM3 FROM MAE WHERE LEN(CLVMAE) = 3) Z ON SUBSTRING(W.CUE4,1,3) = Z.CUE3 " & _
            " WHERE SUBSTRING(W.CUE4,1,1) >= '1' AND SUBSTRING(W.CUE4,1,1) <= '9'  ", "", False, True)

        End If

        MiVersion = NVer
        Sql("UPDATE VERSION SET VER = '" & NVer & "'", "", False, True)
        Me.Abriendo.Text = "Nueva versión " & NVer & " actualizada"
        Application.DoEvents()

    End Sub


    Public Sub Version_573_574()

        Dim NVer As String
        Dim VerN As Integer
        VerN = Val(Mid(MiVersion, 3, 3)) + 1
        NVer = Mid(MiVersion, 1, 2) & Format(VerN, "000")

        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & NVer & "(" & Glo_Catalogo & ")", False)
        Me.Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NVer & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next

        If SqlServer Then

            Dim Vista_ As String = "VI_TESORERIA"
            Sql("IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = '" & Vista_ & "' AND TYPE = 'V') DROP VIEW " & Vista_, "", False, True)
            ' The view pairs each DAST line with its CAS header on type and entry number. It
            ' exposes IMPDAST signed by COADAST (D positive, H negative) together with the
            ' header's FECTESCAS. A side other than D or H yields a null amount.
            Sql("CREATE VIEW " & Vista_ & " AS SELECT TIPDAST, ASIDAST, LINDAST, CUEDAST, NOMDAST, COADAST, " & _
                "CASE COADAST WHEN 'D' THEN IMPDAST WHEN 'H' THEN -IMPDAST END AS IMPDAST, FECTESCAS FROM DAST INNER JOIN CAS ON DAST.TIPDAST = CAS.TIPCAS AND DAST.ASIDAST = CAS.ASICAS ", "", False, True)

        End If

        ' These two statements run on every backend, outside the SqlServer block. They empty DAST
        ' and clear FECTESCAS on all CAS rows.
        Sql("DELETE FROM DAST", "", False, True)
        Sql("UPDATE CAS SET FECTESCAS = NULL WHERE FECTESCAS IS NOT NULL", "", False, True)

        MiVersion = NVer
        Sql("UPDATE VERSION SET VER = '" & NVer & "'", "", False, True)
        Me.Abriendo.Text = "Nueva versión " & NVer & " actualizada"
        Application.DoEvents()

    End Sub

    Public Sub Version_572_573()

        Dim NVer As String
        Dim VerN As Integer
        VerN = Val(Mid(MiVersion, 3, 3)) + 1
        NVer = Mid(MiVersion, 1, 2) & Format(VerN, "000")

        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & NVer & "(" & Glo_Catalogo & ")", False)
        Me.Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NVer & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next

        ' This statement is sent without passing through Arregla_Sql.
        Sql("ALTER TABLE CMED ALTER COLUMN CCOCMED CHAR(6) NOT NULL", "", False, True)
        ' The parameter is moved from 30 to 60 only while it still holds 30, so any other value
        ' already set is kept.
        Sql("UPDATE PAR SET VALPAR = '60' WHERE CODPAR = 'AVIRECSYS' AND VALPAR = '30'", "", False, True)

        Sql(Arregla_Sql("ALTER TABLE CLI ALTER COLUMN CUECLI CHAR(10)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE PRO ALTER COLUMN CUEPRO CHAR(10)"), "", False, True)

        ' Blank or null accounts are filled with 430 and 400 first. The NOT NULL changes that
        ' follow could not be applied while such rows remain.
        Sql("UPDATE CAR SET CUECAR = '430' WHERE CUECAR = '' OR CUECAR IS NULL", "", False, True)
        Sql("UPDATE CPR SET CUECPR = '400' WHERE CUECPR = '' OR CUECPR IS NULL", "", False, True)

        Sql(Arregla_Sql("ALTER TABLE CAR ALTER COLUMN CUECAR CHAR(10) NOT NULL"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE CPR ALTER COLUMN CUECPR CHAR(10) NOT NULL"), "", False, True)

        ' On SQL Server, the NOT NULL DEFAULT 1 fills the new column for existing rows. The other
        ' branch adds a nullable column with no default.
        If SqlServer Then
            Sql(Arregla_Sql("ALTER TABLE CCO ADD CANCCO DECIMAL NOT NULL DEFAULT 1"), "", False, True)
        Else
            Sql(Arregla_Sql("ALTER TABLE CCO ADD CANCCO DECIMAL"), "", False, True)
        End If

        MiVersion = NVer
        Sql("UPDATE VERSION SET VER = '" & NVer & "'", "", False, True)
        Me.Abriendo.Text = "Nueva versión " & NVer & " actualizada"
        Application.DoEvents()

    End Sub


    Public Sub Version_571_572()

        Dim NVer As String
        Dim VerN As Integer
        VerN = Val(Mid(MiVersion, 3, 3)) + 1
        NVer = Mid(MiVersion, 1, 2) & Format(VerN, "000")

        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & NVer & "(" & Glo_Catalogo & ")", False)
        Me.Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NVer & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next


        ' The only change in this step is one new CLI column.
        Sql(Arregla_Sql("ALTER TABLE CLI ADD CVECLI CHAR(10)"), "", False, True)

        MiVersion = NVer
        Sql("UPDATE VERSION SET VER = '" & NVer & "'", "", False, True)
        Me.Abriendo.Text = "Nueva versión " & NVer & " actualizada"
        Application.DoEvents()

    End Sub

    Public Sub Version_570_571()

        Dim NVer As String
        Dim VerN As Integer
        VerN = Val(Mid(MiVersion, 3, 3)) + 1
        NVer = Mid(MiVersion, 1, 2) & Format(VerN, "000")

        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & NVer & "(" & Glo_Catalogo & ")", False)
        Me.Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NVer & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next

        Sql(Arregla_Sql("ALTER TABLE ART ADD DTECART MEMO"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE ART ALTER COLUMN ETIART CHAR(5)"), "", False, True) ' porque añadieron un 1 al final
        Sql(Arregla_Sql("ALTER TABLE WEBN ADD TITWEBN VARCHAR(50)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE WEBN ADD ISNWEBN CHAR(1)"), "", False, True)
        ' The image column uses the binary type of each backend: IMAGE on SQL Server, OLEOBJECT
        ' otherwise.
        If SqlServer Then
            Sql(Arregla_Sql("ALTER TABLE WEBN ADD IMAWEBN IMAGE"), "", False, True)
        Else
            Sql(Arregla_Sql("ALTER TABLE WEBN ADD IMAWEBN OLEOBJECT"), "", False, True)
        End If

        ' The ETIQDES parameter is added for XTODOS with the value N.
        Sql("INSERT INTO PAR ( USUPAR,CODPAR, NOMPAR, VALPAR )" & _
            " VALUES " & _
            "( 'XTODOS','ETIQDES','Desdobla etiquetas en cantidad 1 siempre (S/N)','N')", "", False, True)

        Sql(Arregla_Sql("ALTER TABLE INM ALTER COLUMN NOMINM VARCHAR(50)"), "", False, True)

        MiVersion = NVer
        Sql("UPDATE VERSION SET VER = '" & NVer & "'", "", False, True)
        Me.Abriendo.Text = "Nueva versión " & NVer & " actualizada"
        Application.DoEvents()

    End Sub


End Class
