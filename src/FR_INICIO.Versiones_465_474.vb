' Each method here is one database schema upgrade step, and each moves the stored version forward
' by one. Every Version_* method runs the same sequence. It derives the next version string from
' the shared MiVersion and writes the current one to the VERSION table with an 'X' prefix while
' work is in progress. It then logs progress and shows it in the Abriendo label, runs its DDL with
' errors ignored, and finally stores the new version in both MiVersion and VERSION. Each step
' computes its target from MiVersion as the previous step left it, so the steps are meant to run
' in ascending order. The SqlServer flag chooses between SQL Server-specific statements and a
' plainer variant.
Imports System.IO.Ports
Imports System.Drawing.Printing
Imports System.String
Imports System.Runtime.InteropServices
Imports System.Data.SqlClient
Imports System.Net.Mail
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared

Partial Public Class FR_INICIO
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Adds a one-character KOU column to each of the eight DxC and DxP tables listed below.
    ''' </summary>
    Public Sub Version_473_474()

        Dim VerNue As String
        ' Characters 3 to 5 of MiVersion hold the number that is incremented, and the first two
        ' characters are kept as they are. For example, "10473" gives Verr 474 and VerNue "10474".
        ' Format "000" pads short numbers, so 8 would become "008".
        Dim Verr As Integer = Val(Mid(MiVersion, 3, 3)) + 1
        VerNue = Mid(MiVersion, 1, 2) & Format(Verr, "000")

        ' The 'X' prefix marks the step as started but not finished. Within this method, only the
        ' final UPDATE replaces it, so a VERSION row still reading 'X...' points to a step that
        ' did not reach its end.
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")

        Depura("Actualizando versión " & MiVersion & " a " & VerNue & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & VerNue & ". Espere..."

        ' When Iniciando7 is set, everything below is skipped, including the final UPDATE. VERSION
        ' then keeps the 'X' marker and MiVersion is not advanced.
        If Iniciando7 Then GoTo AL1
        ' The wait cursor and DoEvents let the label text above repaint before the DDL statements
        ' run.
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        ' From here on, a failing statement is skipped and execution continues. An ALTER that
        ' fails because the column already exists therefore does not block the remaining
        ' statements or the version update. The 'X' UPDATE above runs before this handler is set.
        On Error Resume Next

        Dim cADD As String

        ' Only the SQL Server form declares DEFAULT 'U'. For a nullable column added this way, SQL
        ' Server applies the default to rows inserted later; existing rows stay NULL.
        If SqlServer Then

            cADD = "ALTER TABLE DRC ADD KOUDRC CHAR(1) DEFAULT 'U'" : cADD = Arregla_Sql(cADD) : Sql(cADD, , False)
            cADD = "ALTER TABLE DPC ADD KOUDPC CHAR(1) DEFAULT 'U'" : cADD = Arregla_Sql(cADD) : Sql(cADD, , False)
            cADD = "ALTER TABLE DAC ADD KOUDAC CHAR(1) DEFAULT 'U'" : cADD = Arregla_Sql(cADD) : Sql(cADD, , False)
            cADD = "ALTER TABLE DFC ADD KOUDFC CHAR(1) DEFAULT 'U'" : cADD = Arregla_Sql(cADD) : Sql(cADD, , False)

            cADD = "ALTER TABLE DRP ADD KOUDRP CHAR(1) DEFAULT 'U'" : cADD = Arregla_Sql(cADD) : Sql(cADD, , False)
            cADD = "ALTER TABLE DPP ADD KOUDPP CHAR(1) DEFAULT 'U'" : cADD = Arregla_Sql(cADD) : Sql(cADD, , False)
            cADD = "ALTER TABLE DAP ADD KOUDAP CHAR(1) DEFAULT 'U'" : cADD = Arregla_Sql(cADD) : Sql(cADD, , False)
            cADD = "ALTER TABLE DFP ADD KOUDFP CHAR(1) DEFAULT 'U'" : cADD = Arregla_Sql(cADD) : Sql(cADD, , False)

        Else

            cADD = "ALTER TABLE DRC ADD KOUDRC CHAR(1)" : cADD = Arregla_Sql(cADD) : Sql(cADD, , False)
            cADD = "ALTER TABLE DPC ADD KOUDPC CHAR(1)" : cADD = Arregla_Sql(cADD) : Sql(cADD, , False)
            cADD = "ALTER TABLE DAC ADD KOUDAC CHAR(1)" : cADD = Arregla_Sql(cADD) : Sql(cADD, , False)
            cADD = "ALTER TABLE DFC ADD KOUDFC CHAR(1)" : cADD = Arregla_Sql(cADD) : Sql(cADD, , False)

            cADD = "ALTER TABLE DRP ADD KOUDRP CHAR(1)" : cADD = Arregla_Sql(cADD) : Sql(cADD, , False)
            cADD = "ALTER TABLE DPP ADD KOUDPP CHAR(1)" : cADD = Arregla_Sql(cADD) : Sql(cADD, , False)
            cADD = "ALTER TABLE DAP ADD KOUDAP CHAR(1)" : cADD = Arregla_Sql(cADD) : Sql(cADD, , False)
            cADD = "ALTER TABLE DFP ADD KOUDFP CHAR(1)" : cADD = Arregla_Sql(cADD) : Sql(cADD, , False)

        End If

        ' MiVersion must advance here because the next Version_* method derives its own source and
        ' target version from it.
        MiVersion = VerNue
        Sql("UPDATE VERSION SET VER = '" & VerNue & "'")
        Abriendo.Text = "Nueva versión " & VerNue & " actualizada"
        Application.DoEvents()
AL1:
    End Sub


    ''' <summary>
    ''' SQL Server only: recreates FN_ARTOPE, which resolves an article code for an operation,
    ''' client and key. It prefers the client-specific row in ARTOPE and falls back to the
    ''' per-operation row in OPEC.
    ''' </summary>
    Public Sub Version_472_473()

        Dim VerNue As String
        Dim Verr As Integer = Val(Mid(MiVersion, 3, 3)) + 1
        VerNue = Mid(MiVersion, 1, 2) & Format(Verr, "000")

        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")

        Depura("Actualizando versión " & MiVersion & " a " & VerNue & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & VerNue & ". Espere..."

        If Iniciando7 Then GoTo AL1
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        On Error Resume Next

        Dim nfn As String, cDEL As String, cADD As String, cALT As String

        If SqlServer Then

            nfn = "FN_ARTOPE"
            ' The function is dropped first because CREATE FUNCTION fails when an object of that
            ' name already exists.
            cDEL = "IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = '" & nfn & "' AND TYPE = 'FN') DROP FUNCTION " & nfn
            Sql(cDEL)
            ' Trace for @TUO 'T': if a matching ARTOPE row has a non-blank ARTARTOPE, that value
            ' is returned. Otherwise the OPEC row for the operation and key is read, and ARTOPEC
            ' is returned if it is non-blank. 'O' follows the same path using ART2ARTOPE and
            ' ART2OPEC. When no row matches, the declared variables stay NULL, the <> '' tests are
            ' not true, and the result is ''.
            cADD = "CREATE FUNCTION " & nfn & " (@OPE INT, @CLI INT, @CLV VARCHAR(2), @TUO VARCHAR(1)) RETURNS VARCHAR(15) AS " & _
                    " BEGIN " & _
                    " DECLARE @ART VARCHAR(15), @ART2 VARCHAR(15), @ART3 VARCHAR(15) " & _
                    "SELECT @ART = ISNULL(ARTARTOPE,''), @ART2 = ISNULL(ART2ARTOPE,'') FROM ARTOPE WHERE OPEARTOPE = @OPE AND CLIARTOPE = @CLI AND CLVARTOPE = @CLV " & _
                    " IF @@ROWCOUNT > 0" & _
                    " BEGIN" & _
                    "    IF @ART <> '' AND @TUO = 'T'" & _
                    "       RETURN @ART" & _
                    "    IF @ART2 <> '' AND @TUO = 'O'" & _
                    "       RETURN @ART2" & _
                    "    IF @ART3 <> '' AND @TUO = 'V'" & _
                    "       RETURN @ART2" & _
                    " END" & _
                    " SELECT @ART = ISNULL(ARTOPEC,''), @ART2 = ISNULL(ART2OPEC,'') FROM OPEC WHERE OPEOPEC = @OPE AND CLVOPEC = @CLV " & _
                    " IF @ART <> '' AND @TUO = 'T'" & _
                    "    RETURN @ART" & _
                    " IF @ART2 <> '' AND @TUO = 'O'" & _
                    "    RETURN @ART2" & _
                    " RETURN ''" & _
                    " " & _
                    " END "
            Sql(cADD)

        End If


        MiVersion = VerNue
        Sql("UPDATE VERSION SET VER = '" & VerNue & "'")
        Abriendo.Text = "Nueva versión " & VerNue & " actualizada"
        Application.DoEvents()
AL1:
    End Sub

    ''' <summary>
    ''' Creates ARTOPE, keyed by the same three columns that FN_ARTOPE filters on. It also adds
    ''' TUODHO to DHO and removes the ARTOPECCLI column that Version_469_470 adds to CLI.
    ''' </summary>
    Public Sub Version_471_472()

        Dim VerNue As String
        Dim Verr As Integer = Val(Mid(MiVersion, 3, 3)) + 1
        VerNue = Mid(MiVersion, 1, 2) & Format(Verr, "000")

        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")

        Depura("Actualizando versión " & MiVersion & " a " & VerNue & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & VerNue & ". Espere..."

        If Iniciando7 Then GoTo AL1
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        On Error Resume Next

        Dim cADD As String, cALT As String

        cALT = "ALTER TABLE CLI DROP COLUMN ARTOPECCLI" : Sql(cALT, , False)
        cADD = "ALTER TABLE DHO ADD TUODHO CHAR(1)" : cADD = Arregla_Sql(cADD) : Sql(cADD, , False)

        cADD = "CREATE TABLE ARTOPE ( " & _
        "OPEARTOPE INTEGER NOT NULL ,  " & _
        "CLIARTOPE INTEGER NOT NULL ,  " & _
        "CLVARTOPE CHAR(2) NOT NULL ,  " & _
        "ARTARTOPE CHAR(15) ,  " & _
        "ART2ARTOPE CHAR(15) )  "

        ' The table is created without a key, and the key is added by the dialect-specific
        ' statement that follows.
        cADD = Arregla_Sql(cADD) : Sql(cADD, , False)

        ' On SQL Server the three columns become a clustered primary key, and elsewhere a unique
        ' index is used. In both cases, a second row for the same operation, client and key is
        ' rejected.
        If SqlServer Then
            cADD = "ALTER TABLE [ARTOPE] WITH NOCHECK ADD " & _
            "CONSTRAINT [I_ARTOPE] PRIMARY KEY CLUSTERED " & _
            "([OPEARTOPE],[CLIARTOPE],[CLVARTOPE]) ON [PRIMARY]" : Sql(cADD, , False)
        Else
            cADD = "CREATE UNIQUE INDEX [I_ARTOPE] ON [ARTOPE]([OPEARTOPE],[CLIARTOPE],[CLVARTOPE])" : Sql(cADD, , False)
        End If

        ' Rows for the keys HF, HG, HH and HO are removed from both OPEC and CPTH.
        Sql("DELETE FROM OPEC WHERE CLVOPEC IN ('HF','HG','HH','HO')", , False)
        Sql("DELETE FROM CPTH WHERE CLVCPTH IN ('HF','HG','HH','HO')", , False)

        MiVersion = VerNue
        Sql("UPDATE VERSION SET VER = '" & VerNue & "'")
        Abriendo.Text = "Nueva versión " & VerNue & " actualizada"
        Application.DoEvents()
AL1:
    End Sub

    ''' <summary>
    ''' SQL Server only: installs two insert triggers that fill OPEC with a row for each pairing of
    ''' an OPE code and a CPTH key that has no OPEC row yet.
    ''' </summary>
    Public Sub Version_470_471()

        Dim VerNue As String
        Dim Verr As Integer = Val(Mid(MiVersion, 3, 3)) + 1
        VerNue = Mid(MiVersion, 1, 2) & Format(Verr, "000")

        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")

        Depura("Actualizando versión " & MiVersion & " a " & VerNue & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & VerNue & ". Espere..."

        If Iniciando7 Then GoTo AL1
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        On Error Resume Next

        If SqlServer Then

            Dim cDEL As String, cADD As String

            cDEL = "IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = 'TR_OPE_INS' AND TYPE = 'TR') DROP TRIGGER TR_OPE_INS "
            Sql(cDEL, , False)

            ' The body scans the whole tables rather than only the inserted rows. LEFT JOIN CPTH
            ' ON 1=1 pairs every operation with every key, and the OPEC join with IS NULL keeps
            ' only the pairs not yet present. Those pairs are inserted with PREOPEC 0 and a blank
            ' ARTOPEC. For example, 3 operations, 4 keys and 10 existing OPEC rows give 2 inserts.
            cADD = "CREATE TRIGGER TR_OPE_INS " & _
                    "ON OPE " & _
                    "FOR INSERT AS " & _
                    "    SET NOCOUNT ON " & _
                    " INSERT INTO OPEC (OPEOPEC,CLVOPEC,PREOPEC,ARTOPEC) " & _
                    "SELECT CODOPE, CLVCPTH, 0, '' FROM OPE LEFT OUTER JOIN CPTH ON 1=1 LEFT OUTER JOIN OPEC N ON N.OPEOPEC = CODOPE AND N.CLVOPEC = CLVCPTH WHERE N.OPEOPEC IS NULL "
            Sql(cADD, , False)

            cDEL = "IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = 'TR_CPTH_INS' AND TYPE = 'TR') DROP TRIGGER TR_CPTH_INS "
            Sql(cDEL, , False)

            ' This is the same body as TR_OPE_INS, so adding a CPTH key also adds its OPEC row for
            ' every existing operation.
            cADD = "CREATE TRIGGER TR_CPTH_INS " & _
                    "ON CPTH " & _
                    "FOR INSERT AS " & _
                    "    SET NOCOUNT ON " & _
                    " INSERT INTO OPEC (OPEOPEC,CLVOPEC,PREOPEC,ARTOPEC) " & _
                    "SELECT CODOPE, CLVCPTH, 0, '' FROM OPE LEFT OUTER JOIN CPTH ON 1=1 LEFT OUTER JOIN OPEC N ON N.OPEOPEC = CODOPE AND N.CLVOPEC = CLVCPTH WHERE N.OPEOPEC IS NULL "
            Sql(cADD, , False)

        End If

        MiVersion = VerNue
        Sql("UPDATE VERSION SET VER = '" & VerNue & "'")
        Abriendo.Text = "Nueva versión " & VerNue & " actualizada"
        Application.DoEvents()
AL1:
    End Sub

    ''' <summary>
    ''' Adds columns to OPE, OPEC, DHO, DPAR and CLI. Each ALTER runs on its own under the error
    ''' handler, so one failure does not block the rest.
    ''' </summary>
    Public Sub Version_469_470()

        Dim VerNue As String
        Dim Verr As Integer = Val(Mid(MiVersion, 3, 3)) + 1
        VerNue = Mid(MiVersion, 1, 2) & Format(Verr, "000")

        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")

        Depura("Actualizando versión " & MiVersion & " a " & VerNue & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & VerNue & ". Espere..."

        If Iniciando7 Then GoTo AL1
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        On Error Resume Next

        Dim cADD As String

        cADD = "ALTER TABLE OPE ADD CO1OPE CHAR(1)" : cADD = Arregla_Sql(cADD) : Sql(cADD, , False)
        cADD = "ALTER TABLE OPEC ADD AUTOPEC CHAR(1)" : cADD = Arregla_Sql(cADD) : Sql(cADD, , False)
        cADD = "ALTER TABLE OPEC ADD CANOPEC DECIMAL" : cADD = Arregla_Sql(cADD) : Sql(cADD, , False)
        cADD = "ALTER TABLE OPEC ADD DIAOPEC CHAR(1)" : cADD = Arregla_Sql(cADD) : Sql(cADD, , False)
        cADD = "ALTER TABLE DHO ADD HINRDHO DECIMAL" : cADD = Arregla_Sql(cADD) : Sql(cADD, , False)
        cADD = "ALTER TABLE DHO ADD HFIRDHO DECIMAL" : cADD = Arregla_Sql(cADD) : Sql(cADD, , False)

        cADD = "ALTER TABLE DPAR ADD HINRDPAR DECIMAL" : cADD = Arregla_Sql(cADD) : Sql(cADD, , False)
        cADD = "ALTER TABLE DPAR ADD HFIRDPAR DECIMAL" : cADD = Arregla_Sql(cADD) : Sql(cADD, , False)

        cADD = "ALTER TABLE OPEC ADD ART2OPEC CHAR(15)" : cADD = Arregla_Sql(cADD) : Sql(cADD, , False)
        cADD = "ALTER TABLE CLI ADD ARTOPECCLI CHAR(1)" : cADD = Arregla_Sql(cADD) : Sql(cADD, , False)

        MiVersion = VerNue
        Sql("UPDATE VERSION SET VER = '" & VerNue & "'")
        Abriendo.Text = "Nueva versión " & VerNue & " actualizada"
        Application.DoEvents()
AL1:
    End Sub

    ''' <summary>
    ''' SQL Server only: creates a pair of scalar functions that convert between decimal hours and
    ''' hours.minutes values.
    ''' </summary>
    Public Sub Version_468_469()

        Dim VerNue As String
        Dim Verr As Integer = Val(Mid(MiVersion, 3, 3)) + 1
        VerNue = Mid(MiVersion, 1, 2) & Format(Verr, "000")

        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")

        Depura("Actualizando versión " & MiVersion & " a " & VerNue & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & VerNue & ". Espere..."

        If Iniciando7 Then GoTo AL1
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        On Error Resume Next

        Dim nfn As String, cDEL As String, cADD As String

        If SqlServer Then

            nfn = "FN_HORA_DEC_CGS"
            cDEL = "IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = '" & nfn & "' AND TYPE = 'FN') DROP FUNCTION " & nfn
            Sql(cDEL)
            ' The integer part is kept and the fraction is scaled by 0.6. For example, 1.50
            ' becomes 1 + 0.50*0.6 = 1.30, which is one hour and thirty minutes. CAST to INT
            ' truncates, and the result is rounded to two places.
            cADD = "CREATE FUNCTION " & nfn & " (@HORA DECIMAL(16,2)) RETURNS DECIMAL(16,2) AS " & _
                    " BEGIN " & _
                    " RETURN ROUND(CAST(@HORA AS INT)+(@HORA - CAST(@HORA AS INT))*0.6,2) " & _
                    " END "
            Sql(cADD)

            nfn = "FN_HORA_CGS_DEC"
            cDEL = "IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = '" & nfn & "' AND TYPE = 'FN') DROP FUNCTION " & nfn
            Sql(cDEL)
            ' The inverse divides the fraction by 0.6, so 1.30 becomes 1 + 0.30/0.6 = 1.50. For
            ' 1.20, 0.20/0.6 rounds to 1.33. Passing 1.33 back through FN_HORA_DEC_CGS gives 1 +
            ' 0.33*0.6 = 1.198, which rounds to 1.20.
            cADD = "CREATE FUNCTION " & nfn & " (@HORA DECIMAL(16,2)) RETURNS DECIMAL(16,2) AS " & _
                    " BEGIN " & _
                    " RETURN ROUND(CAST(@HORA AS INT)+(@HORA - CAST(@HORA AS INT))/0.6,2) " & _
                    " END "
            Sql(cADD)

        End If

        MiVersion = VerNue
        Sql("UPDATE VERSION SET VER = '" & VerNue & "'")
        Abriendo.Text = "Nueva versión " & VerNue & " actualizada"
        Application.DoEvents()
AL1:
    End Sub

    ''' <summary>
    ''' Adds a 25-character ARRDHO column to DHO.
    ''' </summary>
    Public Sub Version_467_468()

        Dim VerNue As String
        Dim Verr As Integer = Val(Mid(MiVersion, 3, 3)) + 1
        VerNue = Mid(MiVersion, 1, 2) & Format(Verr, "000")

        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")

        Depura("Actualizando versión " & MiVersion & " a " & VerNue & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & VerNue & ". Espere..."

        If Iniciando7 Then GoTo AL1
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        On Error Resume Next

        Dim cADD As String

        cADD = "ALTER TABLE DHO ADD ARRDHO CHAR(25)" : cADD = Arregla_Sql(cADD) : Sql(cADD, , False)

        MiVersion = VerNue
        Sql("UPDATE VERSION SET VER = '" & VerNue & "'")
        Abriendo.Text = "Nueva versión " & VerNue & " actualizada"
        Application.DoEvents()
AL1:
    End Sub

    ''' <summary>
    ''' Adds REDART to ART, then sets it on every existing row from the DEC parameter.
    ''' </summary>
    Public Sub Version_466_467()

        Dim VerNue As String
        Dim Verr As Integer = Val(Mid(MiVersion, 3, 3)) + 1
        VerNue = Mid(MiVersion, 1, 2) & Format(Verr, "000")

        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")

        Depura("Actualizando versión " & MiVersion & " a " & VerNue & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & VerNue & ". Espere..."

        If Iniciando7 Then GoTo AL1
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        On Error Resume Next

        Dim cADD As String

        ' On SQL Server the column is NOT NULL, so DEFAULT 2 is what fills the existing rows when
        ' the column is added. In the other branch, the column is a nullable INT with no default.
        If SqlServer Then
            cADD = "ALTER TABLE ART ADD REDART TINYINT NOT NULL DEFAULT 2" : cADD = Arregla_Sql(cADD) : Sql(cADD, , False)
        Else
            cADD = "ALTER TABLE ART ADD REDART INT" : cADD = Arregla_Sql(cADD) : Sql(cADD, , False)
        End If

        ' This UPDATE then overwrites every row with the Par("DEC") value on both databases, so
        ' the SQL Server default only matters for rows inserted later without REDART. The value is
        ' concatenated into the SQL text as it is.
        Sql("UPDATE ART SET REDART = " & Par("DEC"), , False)

        MiVersion = VerNue
        Sql("UPDATE VERSION SET VER = '" & VerNue & "'")
        Abriendo.Text = "Nueva versión " & VerNue & " actualizada"
        Application.DoEvents()
AL1:
    End Sub

    ''' <summary>
    ''' Adds a two-character CLADPA column to DPA.
    ''' </summary>
    Public Sub Version_465_466()

        Dim VerNue As String
        Dim Verr As Integer = Val(Mid(MiVersion, 3, 3)) + 1
        VerNue = Mid(MiVersion, 1, 2) & Format(Verr, "000")

        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")

        Depura("Actualizando versión " & MiVersion & " a " & VerNue & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & VerNue & ". Espere..."

        If Iniciando7 Then GoTo AL1
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        On Error Resume Next

        Dim cADD As String

        cADD = "ALTER TABLE DPA ADD CLADPA CHAR(2)" : cADD = Arregla_Sql(cADD) : Sql(cADD, , False)

        MiVersion = VerNue
        Sql("UPDATE VERSION SET VER = '" & VerNue & "'")
        Abriendo.Text = "Nueva versión " & VerNue & " actualizada"
        Application.DoEvents()
AL1:
    End Sub

End Class
