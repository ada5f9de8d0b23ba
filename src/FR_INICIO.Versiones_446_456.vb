' Upgrades the database schema and seed data one version step at a time, from 446 up to 456, as
' partial methods of the startup form. Every step follows the same pattern: it computes the next
' version string from the shared MiVersion field, stores the current version with an X prefix,
' runs its schema or data changes through Sql, then writes the new version to the VERSION table
' and copies it into MiVersion. Later steps rely on objects made by earlier ones: CPAR and DPAR
' from the 446 step are altered by the 448 and 455 steps and joined in a view by the 454 step, and
' PTOS from the 450 step gets a column in the 452 step. The Abriendo label and the wait cursor
' report progress while each step runs.
Imports System.Data.SqlClient
Imports Microsoft.PointOfService
Imports System.Data.OleDb
Imports System.Security.Cryptography
'Imports Interop
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared

Partial Public Class FR_INICIO
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Adds two columns to DPAR and moves the stored version one step up; the opening and closing
    ''' blocks here are repeated unchanged in every step of this class.
    ''' </summary>
    Public Sub Version_455_456()
        Dim MiVersion1 As String
        ' The target version comes from MiVersion, not from the method name: characters 3 to 5 are
        ' parsed with Val and incremented, so a value whose characters 3 to 5 are 455 gives 456.
        ' Non-numeric text there parses as 0 and gives 1, and Mid past the end of a short string
        ' yields fewer characters.
        Dim Siguiente As Integer =
            CInt(Val(Mid(MiVersion, 3, 3)) + 1)
        ' Keeps the first two characters and pads the number to three digits, so 456 stays 456 and
        ' 7 becomes 007; a result of 1000 or more prints with four digits and the string grows by
        ' one.
        MiVersion1 = Mid(MiVersion, 1, 2) + Format(Siguiente, "000")
        ' The stored version is overwritten with X plus the current version before any change
        ' runs, so if the step stops partway the table holds neither the old nor the new plain
        ' version number.
        Call Sql("UPDATE VERSION SET VER = 'X" + MiVersion + "'", "", False, True)
        Call Depura("Actualizando versión " + MiVersion + " a " + MiVersion1 + "(" + Glo_Catalogo + ")", False)
        Abriendo.Text = "(" + Glo_Catalogo + ") Actualizando versión " +
                        MiVersion + " a " + MiVersion1 + ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        ' DoEvents lets the label text and the wait cursor repaint before the blocking SQL work
        ' begins.
        Application.DoEvents()
        ' Only when Iniciando7 is true are errors in the following statements skipped, so the
        ' remaining changes and the final version write still run; otherwise the first error
        ' leaves the method before MiVersion and the VERSION table are advanced.
        If Iniciando7 Then On Error Resume Next

        Dim T As String

        ' Each statement passes through Arregla_Sql before Sql runs it, as in the other steps; no
        ' NOT NULL or default is given, so rows already in DPAR get no value in the new columns.
        T = "ALTER TABLE DPAR ADD ARTCESDPAR VARCHAR(15)"
        Sql(Arregla_Sql(T), "", False, True)
        T = "ALTER TABLE DPAR ADD CANCESDPAR DECIMAL"
        Sql(Arregla_Sql(T), "", False, True)

        ' MiVersion is advanced before the closing UPDATE, so the next step computes its own
        ' target from the new value.
        MiVersion = MiVersion1
        ' Writing the new version without the X prefix completes the step; from here the stored
        ' value and MiVersion agree.
        Call Sql("UPDATE VERSION SET VER = '" + MiVersion1 +
                 "'", "", False, True)
        Abriendo.Text = "Nueva versión " + MiVersion1 + " actualizada"
        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Recreates five views, each joining a header table to its detail table, on SQL Server only;
    ''' on any other engine only the version moves.
    ''' </summary>
    Public Sub Version_454_455()
        Dim MiVersion1 As String
        Dim Siguiente As Integer =
            CInt(Val(Mid(MiVersion, 3, 3)) + 1)
        MiVersion1 = Mid(MiVersion, 1, 2) + Format(Siguiente, "000")
        Call Sql("UPDATE VERSION SET VER = 'X" + MiVersion + "'", "", False, True)
        Call Depura("Actualizando versión " + MiVersion + " a " + MiVersion1 + "(" + Glo_Catalogo + ")", False)
        Abriendo.Text = "(" + Glo_Catalogo + ") Actualizando versión " +
                        MiVersion + " a " + MiVersion1 + ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next

        Dim Vista_Nombre As String

        If SqlServer Then

            Vista_Nombre = "VI_CPAR_DPAR"
            ' The view is dropped first when sysobjects lists an object of that name with type V,
            ' so CREATE VIEW also runs on a database that already has it.
            Call Sql("IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = '" +
                     Vista_Nombre + "' AND TYPE = 'V') DROP VIEW " + Vista_Nombre + " ", "", False, True)

            ' Joins CPAR to DPAR on the document number; the same drop-then-create pair repeats
            ' for each of the following views.
            Call Sql("CREATE VIEW " + Vista_Nombre + " AS SELECT * FROM CPAR INNER JOIN DPAR ON CPAR.NUMCPAR = DPAR.NUMDPAR ", "", False, True)

            Vista_Nombre = "VI_CHO_DHO"
            Call Sql("IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = '" +
                     Vista_Nombre + "' AND TYPE = 'V') DROP VIEW " + Vista_Nombre + " ", "", False, True)

            Call Sql("CREATE VIEW " + Vista_Nombre + " AS SELECT * FROM CHO INNER JOIN DHO ON CHO.NUMCHO = DHO.CHODHO ", "", False, True)

            Vista_Nombre = "VI_CES_DES"
            Call Sql("IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = '" +
                     Vista_Nombre + "' AND TYPE = 'V') DROP VIEW " + Vista_Nombre + " ", "", False, True)

            ' This pair joins on article code rather than on a document number.
            Call Sql("CREATE VIEW " + Vista_Nombre + " AS SELECT * FROM CES INNER JOIN DES ON CES.ARTCES = DES.ARTDES ", "", False, True)

            Vista_Nombre = "VI_CAR_COB"
            Call Sql("IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = '" +
                     Vista_Nombre + "' AND TYPE = 'V') DROP VIEW " + Vista_Nombre + " ", "", False, True)

            ' CAR and COB match on four columns, document, type and two further codes, so a COB
            ' row joins only the CAR row with all four equal; CPR and PAG below use the same
            ' four-column shape.
            Call Sql("CREATE VIEW " + Vista_Nombre + " AS SELECT * FROM CAR INNER JOIN COB ON CAR.DOCCAR = COB.DOCCOB AND CAR.TIPCAR = COB.TIPCOB AND CAR.CDCCAR = COB.CDCCOB AND CAR.NRCCAR = COB.NRCCOB ", "", False, True)

            Vista_Nombre = "VI_CPR_PAG"
            Call Sql("IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = '" +
                     Vista_Nombre + "' AND TYPE = 'V') DROP VIEW " + Vista_Nombre + " ", "", False, True)

            Call Sql("CREATE VIEW " + Vista_Nombre + " AS SELECT * FROM CPR INNER JOIN PAG ON CPR.DOCCPR = PAG.DOCPAG AND CPR.TIPCPR = PAG.TIPPAG AND CPR.CDPCPR = PAG.CDPPAG AND CPR.NRCCPR = PAG.NRCPAG ", "", False, True)

        End If


        MiVersion = MiVersion1
        Call Sql("UPDATE VERSION SET VER = '" + MiVersion1 +
                 "'", "", False, True)
        Abriendo.Text = "Nueva versión " + MiVersion1 + " actualizada"
        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Reworks columns of VEI only where Empresa("ASOVEX") is true; for any other installation only
    ''' the version moves.
    ''' </summary>
    Public Sub Version_453_454()
        Dim MiVersion1 As String
        Dim Siguiente As Integer =
            CInt(Val(Mid(MiVersion, 3, 3)) + 1)
        MiVersion1 = Mid(MiVersion, 1, 2) + Format(Siguiente, "000")
        Call Sql("UPDATE VERSION SET VER = 'X" + MiVersion + "'", "", False, True)
        Call Depura("Actualizando versión " + MiVersion + " a " + MiVersion1 + "(" + Glo_Catalogo + ")", False)
        Abriendo.Text = "(" + Glo_Catalogo + ") Actualizando versión " +
                        MiVersion + " a " + MiVersion1 + ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next

        Dim T As String

        If Empresa("ASOVEX") Then

            T = "ALTER TABLE VEI ADD A_RULVEI CHAR(2)"
            Sql(Arregla_Sql(T), "", False, True)
            T = "ALTER TABLE VEI ADD A_RUMVEI CHAR(2)"
            Sql(Arregla_Sql(T), "", False, True)
            T = "ALTER TABLE VEI ADD A_RUXVEI CHAR(2)"
            Sql(Arregla_Sql(T), "", False, True)
            T = "ALTER TABLE VEI ADD A_RUJVEI CHAR(2)"
            Sql(Arregla_Sql(T), "", False, True)
            T = "ALTER TABLE VEI ADD A_RUVVEI CHAR(2)"
            Sql(Arregla_Sql(T), "", False, True)
            T = "ALTER TABLE VEI ADD A_RUSVEI CHAR(2)"
            Sql(Arregla_Sql(T), "", False, True)
            T = "ALTER TABLE VEI ADD A_RUDVEI CHAR(2)"
            Sql(Arregla_Sql(T), "", False, True)
            ' The seven new columns are added before A_RUTVEI is dropped, so the drop runs last.
            T = "ALTER TABLE VEI DROP COLUMN A_RUTVEI"
            Sql(Arregla_Sql(T), "", False, True)

        End If

        MiVersion = MiVersion1
        Call Sql("UPDATE VERSION SET VER = '" + MiVersion1 +
                 "'", "", False, True)
        Abriendo.Text = "Nueva versión " + MiVersion1 + " actualizada"
        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Adds ACTPTOS to PTOS with a different definition per engine.
    ''' </summary>
    Public Sub Version_452_453()
        Dim MiVersion1 As String
        Dim Siguiente As Integer =
            CInt(Val(Mid(MiVersion, 3, 3)) + 1)
        MiVersion1 = Mid(MiVersion, 1, 2) + Format(Siguiente, "000")
        Call Sql("UPDATE VERSION SET VER = 'X" + MiVersion + "'", "", False, True)
        Call Depura("Actualizando versión " + MiVersion + " a " + MiVersion1 + "(" + Glo_Catalogo + ")", False)
        Abriendo.Text = "(" + Glo_Catalogo + ") Actualizando versión " +
                        MiVersion + " a " + MiVersion1 + ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next

        Dim T As String

        If SqlServer Then

            ' On SQL Server the NOT NULL DEFAULT 'S' clause fills S into every row already in PTOS
            ' when the column is added.
            T = "ALTER TABLE PTOS ADD ACTPTOS CHAR(1) NOT NULL DEFAULT 'S'"
            Sql(Arregla_Sql(T), "", False, True)

        Else

            ' Elsewhere the column has no default or NOT NULL, so existing rows get no value there
            ' instead of S.
            T = "ALTER TABLE PTOS ADD ACTPTOS CHAR(1)"
            Sql(Arregla_Sql(T), "", False, True)

        End If


        MiVersion = MiVersion1
        Call Sql("UPDATE VERSION SET VER = '" + MiVersion1 +
                 "'", "", False, True)
        Abriendo.Text = "Nueva versión " + MiVersion1 + " actualizada"
        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Adds PRGACOM to ACOM, on every engine and for every installation.
    ''' </summary>
    Public Sub Version_451_452()
        Dim MiVersion1 As String
        Dim Siguiente As Integer =
            CInt(Val(Mid(MiVersion, 3, 3)) + 1)
        MiVersion1 = Mid(MiVersion, 1, 2) + Format(Siguiente, "000")
        Call Sql("UPDATE VERSION SET VER = 'X" + MiVersion + "'", "", False, True)
        Call Depura("Actualizando versión " + MiVersion + " a " + MiVersion1 + "(" + Glo_Catalogo + ")", False)
        Abriendo.Text = "(" + Glo_Catalogo + ") Actualizando versión " +
                        MiVersion + " a " + MiVersion1 + ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next

        Dim T As String

        T = "ALTER TABLE ACOM ADD PRGACOM VARCHAR(20)"
        Sql(Arregla_Sql(T), "", False, True)

        MiVersion = MiVersion1
        Call Sql("UPDATE VERSION SET VER = '" + MiVersion1 +
                 "'", "", False, True)
        Abriendo.Text = "Nueva versión " + MiVersion1 + " actualizada"
        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Creates PTOS, keyed on NPCPTOS plus CLVPTOS.
    ''' </summary>
    Public Sub Version_450_451()
        Dim MiVersion1 As String
        Dim Siguiente As Integer =
            CInt(Val(Mid(MiVersion, 3, 3)) + 1)
        MiVersion1 = Mid(MiVersion, 1, 2) + Format(Siguiente, "000")
        Call Sql("UPDATE VERSION SET VER = 'X" + MiVersion + "'", "", False, True)
        Call Depura("Actualizando versión " + MiVersion + " a " + MiVersion1 + "(" + Glo_Catalogo + ")", False)
        Abriendo.Text = "(" + Glo_Catalogo + ") Actualizando versión " +
                        MiVersion + " a " + MiVersion1 + ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next

        Dim T As String

        ' Both key columns and both date columns are NOT NULL; HOUPTOS, USUPTOS and NUMPTOS may be
        ' left empty.
        T = "CREATE TABLE PTOS ( NPCPTOS VARCHAR(20) NOT NULL , " _
            + " CLVPTOS VARCHAR(10) NOT NULL , " _
            + " FEIPTOS DATE NOT NULL , " _
            + " FEUPTOS DATE NOT NULL , " _
            + " HOUPTOS DECIMAL, " _
            + " USUPTOS CHAR(10) , " _
            + " NUMPTOS INTEGER )  "
        Sql(Arregla_Sql(T), "", False, True)

        ' Uniqueness of the two key columns comes from a clustered primary key on SQL Server and
        ' from a unique index with the same name I_PTOS on other engines.
        If SqlServer Then
            Call Sql("ALTER TABLE [PTOS] WITH NOCHECK ADD CONSTRAINT [I_PTOS] PRIMARY KEY CLUSTERED ([NPCPTOS],[CLVPTOS]) ON [PRIMARY]", "", False, True)
        Else
            Call Sql("CREATE UNIQUE INDEX [I_PTOS] ON [PTOS]([NPCPTOS],[CLVPTOS])", "", False, True)
        End If

        MiVersion = MiVersion1
        Call Sql("UPDATE VERSION SET VER = '" + MiVersion1 +
                 "'", "", False, True)
        Abriendo.Text = "Nueva versión " + MiVersion1 + " actualizada"
        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Removes two triggers on SQL Server only; on other engines the step changes nothing but the
    ''' version.
    ''' </summary>
    Public Sub Version_449_450()
        Dim MiVersion1 As String
        Dim Siguiente As Integer =
            CInt(Val(Mid(MiVersion, 3, 3)) + 1)
        MiVersion1 = Mid(MiVersion, 1, 2) + Format(Siguiente, "000")
        Call Sql("UPDATE VERSION SET VER = 'X" + MiVersion + "'", "", False, True)
        Call Depura("Actualizando versión " + MiVersion + " a " + MiVersion1 + "(" + Glo_Catalogo + ")", False)
        Abriendo.Text = "(" + Glo_Catalogo + ") Actualizando versión " +
                        MiVersion + " a " + MiVersion1 + ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next

        Dim T As String

        If SqlServer Then

            ' Each trigger is dropped only when sysobjects lists it with type TR, so a database
            ' without it goes straight on.
            T = "IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = 'TR_DAC_PSC' AND TYPE = 'TR') DROP TRIGGER TR_DAC_PSC"
            Sql(Arregla_Sql(T), "", False, True)
            T = "IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = 'TR_DAP_PSP' AND TYPE = 'TR') DROP TRIGGER TR_DAP_PSP"
            Sql(Arregla_Sql(T), "", False, True)

        End If


        MiVersion = MiVersion1
        Call Sql("UPDATE VERSION SET VER = '" + MiVersion1 +
                 "'", "", False, True)
        Abriendo.Text = "Nueva versión " + MiVersion1 + " actualizada"
        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Extends the DPAR and CPAR tables created in the 446 step.
    ''' </summary>
    Public Sub Version_448_449()
        Dim MiVersion1 As String
        Dim Siguiente As Integer =
            CInt(Val(Mid(MiVersion, 3, 3)) + 1)
        MiVersion1 = Mid(MiVersion, 1, 2) + Format(Siguiente, "000")
        Call Sql("UPDATE VERSION SET VER = 'X" + MiVersion + "'", "", False, True)
        Call Depura("Actualizando versión " + MiVersion + " a " + MiVersion1 + "(" + Glo_Catalogo + ")", False)
        Abriendo.Text = "(" + Glo_Catalogo + ") Actualizando versión " +
                        MiVersion + " a " + MiVersion1 + ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next

        Dim T As String

        T = "ALTER TABLE DPAR ADD DESDPAR VARCHAR(65)"
        Sql(Arregla_Sql(T), "", False, True)
        T = "ALTER TABLE DPAR ADD FECDPAR DATE"
        Sql(Arregla_Sql(T), "", False, True)
        ' VD0CPAR, VD1CPAR and VD2CPAR take the same types as VA0CPAR, VA1CPAR and VA2CPAR:
        ' CHAR(3), CHAR(1) and INTEGER.
        T = "ALTER TABLE CPAR ADD VD0CPAR CHAR(3)"
        Sql(Arregla_Sql(T), "", False, True)
        T = "ALTER TABLE CPAR ADD VD1CPAR CHAR(1)"
        Sql(Arregla_Sql(T), "", False, True)
        T = "ALTER TABLE CPAR ADD VD2CPAR INTEGER"
        Sql(Arregla_Sql(T), "", False, True)

        MiVersion = MiVersion1
        Call Sql("UPDATE VERSION SET VER = '" + MiVersion1 +
                 "'", "", False, True)
        Abriendo.Text = "Nueva versión " + MiVersion1 + " actualizada"
        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Seeds one BCO row with code CDEU, only when none exists.
    ''' </summary>
    Public Sub Version_447_448()
        Dim MiVersion1 As String
        Dim Siguiente As Integer =
            CInt(Val(Mid(MiVersion, 3, 3)) + 1)
        MiVersion1 = Mid(MiVersion, 1, 2) + Format(Siguiente, "000")
        Call Sql("UPDATE VERSION SET VER = 'X" + MiVersion + "'", "", False, True)
        Call Depura("Actualizando versión " + MiVersion + " a " + MiVersion1 + "(" + Glo_Catalogo + ")", False)
        Abriendo.Text = "(" + Glo_Catalogo + ") Actualizando versión " +
                        MiVersion + " a " + MiVersion1 + ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next

        Dim reg As DataRow
        Dim temp As DataSet

        ' The lookup on CODBCO makes the step repeatable: on a second run the row is found and
        ' nothing is inserted.
        temp = Sel("SELECT * FROM BCO WHERE CODBCO = 'CDEU'", "", "", False, False, "", "", False)
        If temp.Tables(0).Rows.Count = 0 Then

            ' New_row gives a row for BCO and this code sets only the code, name and SUFBCO;
            ' QuitarNulos is called on the row before Graba writes it.
            reg = New_row("BCO")
            reg("CODBCO") = "CDEU"
            reg("NOMBCO") = "COMPENSACIÓN DEUDAS PROVEED."
            reg("SUFBCO") = "000"
            QuitarNulos(reg, True, False, "")
            Graba("BCO", reg, "", "", False, "", "", "", "", "")

        End If


        MiVersion = MiVersion1
        Call Sql("UPDATE VERSION SET VER = '" + MiVersion1 +
                 "'", "", False, True)
        Abriendo.Text = "Nueva versión " + MiVersion1 + " actualizada"
        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Creates CPAR and DPAR, the tables that later steps extend and join.
    ''' </summary>
    Public Sub Version_446_447()
        Dim MiVersion1 As String
        Dim Siguiente As Integer =
            CInt(Val(Mid(MiVersion, 3, 3)) + 1)
        MiVersion1 = Mid(MiVersion, 1, 2) + Format(Siguiente, "000")
        Call Sql("UPDATE VERSION SET VER = 'X" + MiVersion + "'", "", False, True)
        Call Depura("Actualizando versión " + MiVersion + " a " + MiVersion1 + "(" + Glo_Catalogo + ")", False)
        Abriendo.Text = "(" + Glo_Catalogo + ") Actualizando versión " +
                        MiVersion + " a " + MiVersion1 + ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next

        Dim T As String

        ' CPAR is keyed on NUMCPAR alone; CLICPAR, DIECPAR, FECCPAR and ESTCPAR are required, the
        ' rest may be empty.
        T = "CREATE TABLE CPAR ( NUMCPAR INTEGER NOT NULL , " _
            + " CLICPAR INTEGER NOT NULL , " _
            + " DIECPAR INTEGER NOT NULL , " _
            + " SRECPAR VARCHAR(20) , " _
            + " FECCPAR DATE NOT NULL , " _
            + " ESTCPAR CHAR(1) NOT NULL , " _
            + " VA0CPAR CHAR(3) , " _
            + " VA1CPAR CHAR(1) , " _
            + " VA2CPAR INTEGER , " _
            + " OBSCPAR MEMO )  "
        Sql(Arregla_Sql(T), "", False, True)

        ' Same engine split as for PTOS: clustered primary key on SQL Server, unique index
        ' elsewhere.
        If SqlServer Then
            Call Sql("ALTER TABLE [CPAR] WITH NOCHECK ADD CONSTRAINT [I_CPAR] PRIMARY KEY CLUSTERED ([NUMCPAR]) ON [PRIMARY]", "", False, True)
        Else
            Call Sql("CREATE UNIQUE INDEX [I_CPAR] ON [CPAR]([NUMCPAR])", "", False, True)
        End If

        ' DPAR is keyed on NUMDPAR plus LINDPAR, and VI_CPAR_DPAR later joins NUMDPAR to
        ' CPAR.NUMCPAR, so several DPAR lines can share one CPAR row.
        T = "CREATE TABLE DPAR ( NUMDPAR INTEGER NOT NULL , " _
            + " LINDPAR INTEGER NOT NULL , " _
            + " OPEDPAR INTEGER NOT NULL , " _
            + " ARTDPAR VARCHAR(15) NOT NULL , " _
            + " HINDPAR DECIMAL NOT NULL , " _
            + " HFIDPAR DECIMAL NOT NULL , " _
            + " CANDPAR DECIMAL NOT NULL )  "
        Sql(Arregla_Sql(T), "", False, True)

        If SqlServer Then
            Call Sql("ALTER TABLE [DPAR] WITH NOCHECK ADD CONSTRAINT [I_DPAR] PRIMARY KEY CLUSTERED ([NUMDPAR],[LINDPAR]) ON [PRIMARY]", "", False, True)
        Else
            Call Sql("CREATE UNIQUE INDEX [I_DPAR] ON [DPAR]([NUMDPAR],[LINDPAR])", "", False, True)
        End If


        ' Started from a stored value ending in 446, this step leaves both MiVersion and the
        ' VERSION table ending in 447.
        MiVersion = MiVersion1
        Call Sql("UPDATE VERSION SET VER = '" + MiVersion1 +
                 "'", "", False, True)
        Abriendo.Text = "Nueva versión " + MiVersion1 + " actualizada"
        Application.DoEvents()

    End Sub


End Class
