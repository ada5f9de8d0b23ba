' Upgrades the database one version step at a time, with each Version_A_B method moving the stored
' version from A to B. Every step follows the same sequence: it derives the next version string
' from MiVersion, marks the VERSION table with an X-prefixed copy of the current version, and
' shows progress on the Abriendo label. It then runs its DDL or data statements and sets both
' MiVersion and VERSION to the new value. Each step reads MiVersion and writes it back
' incremented, so calling the steps in ascending order carries a database across several versions.
' Where statements differ by engine, the SqlServer flag chooses between a SQL Server form and a
' plainer form.
Imports System.Data.SqlClient

Partial Public Class FR_INICIO
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Adds two ART columns, a PAR parameter row and the INMM table of twelve monthly decimals
    ''' keyed by code and year, then runs the amortization check unless the CONTAMO parameter is M.
    ''' </summary>
    Public Sub Version_569_570()

        Dim AA As Integer, X As DataSet, Cadena3 As String
        Dim MiNuevaVersion As String
        ' The version string is two leading characters followed by a three-digit number. For
        ' PP569, Mid(...,3,3) gives 569, AA becomes 570 and the result is PP570. A non-numeric
        ' tail makes Val return 0, giving PP001, and 999 becomes 1000, a four-digit tail. The
        ' method does not check that MiVersion holds its starting version.
        AA = Val(Mid(MiVersion, 3, 3)) + 1
        MiNuevaVersion = Mid(MiVersion, 1, 2) + Format(AA, "000")
        ' Writing X plus the old version before any change leaves a marker in VERSION. Only the
        ' final UPDATE replaces it, so a step that stops part way leaves the X value behind.
        Cadena3 = "UPDATE VERSION SET VER = 'X" + MiVersion + "'"
        Datos.Sql(Cadena3, "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & MiNuevaVersion & "(" & Glo_Catalogo & ")", False)
        ' DoEvents lets the label and wait cursor repaint before the blocking statements run.
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiNuevaVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        ' When Iniciando7 is set, an error raised by any later statement is skipped and the next
        ' statement runs, so a rerun where a column or table already exists still reaches the
        ' version update. Without it, a raised error leaves the method before that update.
        If Iniciando7 Then On Error Resume Next

        Cadena3 = "ALTER TABLE ART ADD CCOART CHAR(6), FASART CHAR(5)"
        Sql(Arregla_Sql(Cadena3), "", False, True)

        ' No existence check precedes the insert, so running this step twice adds a second row
        ' unless the table's keys reject it.
        Cadena3 = "INSERT INTO PAR ( USUPAR,CODPAR, NOMPAR, VALPAR ) VALUES ( 'XTODOS','ASIAMO','Asiento de amortización resumido por cuentas (S/N)','N')"
        Sql(Cadena3, "", False, True)

        Cadena3 = "CREATE TABLE INMM ( CODINMM VARCHAR(10) NOT NULL ,  ANOINMM INTEGER NOT NULL ,  M01INMM DECIMAL NOT NULL , M02INMM DECIMAL NOT NULL , M03INMM DECIMAL NOT NULL , M04INMM DECIMAL NOT NULL , M05INMM DECIMAL NOT NULL , M06INMM DECIMAL NOT NULL , M07INMM DECIMAL NOT NULL , M08INMM DECIMAL NOT NULL , M09INMM DECIMAL NOT NULL , M10INMM DECIMAL NOT NULL , M11INMM DECIMAL NOT NULL , M12INMM DECIMAL NOT NULL  )"
        Sql(Arregla_Sql(Cadena3), "", False, True)

        ' SQL Server gets a clustered primary key and the other engine a unique index. Both make
        ' (CODINMM, ANOINMM) unique, allowing one row per code and year.
        If SqlServer Then
            Cadena3 = "ALTER TABLE [INMM] WITH NOCHECK ADD CONSTRAINT [I_INMM] PRIMARY KEY CLUSTERED ([CODINMM],[ANOINMM]) ON [PRIMARY]"
            Sql(Cadena3, "", False, True)
        Else
            Cadena3 = "CREATE UNIQUE INDEX [I_INMM] ON [INMM]([CODINMM],[ANOINMM])"
            Sql(Cadena3, "", False, True)
        End If

        ' Called after INMM and its key exist and before the version is stamped; with error
        ' skipping off, a failure here leaves VERSION holding the X marker.
        If Par("CONTAMO") <> "M" Then Comprueba_Amortizacion(1)

        ' MiVersion is updated before the stamp so the next step in the chain computes its target
        ' from the new value.
        MiVersion = MiNuevaVersion
        Cadena3 = "UPDATE VERSION SET VER = '" + MiNuevaVersion + "'"
        Sql(Cadena3, "", False, True)

        Abriendo.Text = "Nueva versión " & MiNuevaVersion & " actualizada"
        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Adds four decimal columns to CLN in one statement, then performs the common bump-and-stamp
    ''' sequence.
    ''' </summary>
    Public Sub Version_568_569()

        Dim AA As Integer, X As DataSet, Cadena3 As String
        Dim MiNuevaVersion As String
        AA = Val(Mid(MiVersion, 3, 3)) + 1
        MiNuevaVersion = Mid(MiVersion, 1, 2) + Format(AA, "000")
        Cadena3 = "UPDATE VERSION SET VER = 'X" + MiVersion + "'"
        Datos.Sql(Cadena3, "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & MiNuevaVersion & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiNuevaVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then On Error Resume Next

        Cadena3 = "ALTER TABLE CLN ADD UPRECLN DECIMAL, UDT1CLN DECIMAL, UDT2CLN DECIMAL, UDT3CLN DECIMAL"
        Sql(Arregla_Sql(Cadena3), "", False, True)

        MiVersion = MiNuevaVersion
        Cadena3 = "UPDATE VERSION SET VER = '" + MiNuevaVersion + "'"
        Sql(Cadena3, "", False, True)

        Abriendo.Text = "Nueva versión " & MiNuevaVersion & " actualizada"
        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Adds a FAVCLN flag to CLN and a WEBPASCLI column to CLI, and creates the WEBN table keyed by
    ''' CODWEBN.
    ''' </summary>
    Public Sub Version_567_568()

        Dim AA As Integer, X As DataSet, Cadena3 As String
        Dim MiNuevaVersion As String
        AA = Val(Mid(MiVersion, 3, 3)) + 1
        MiNuevaVersion = Mid(MiVersion, 1, 2) + Format(AA, "000")
        Cadena3 = "UPDATE VERSION SET VER = 'X" + MiVersion + "'"
        Datos.Sql(Cadena3, "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & MiNuevaVersion & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiNuevaVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then On Error Resume Next

        ' On SQL Server the column is NOT NULL with default 'N', so existing rows receive N. The
        ' other branch adds a nullable column and leaves existing rows NULL.
        If SqlServer Then
            Cadena3 = "ALTER TABLE CLN ADD FAVCLN CHAR(1) NOT NULL DEFAULT 'N'"
            Sql(Arregla_Sql(Cadena3), "", False, True)
        Else
            Cadena3 = "ALTER TABLE CLN ADD FAVCLN CHAR(1)"
            Sql(Arregla_Sql(Cadena3), "", False, True)
        End If

        Cadena3 = "ALTER TABLE CLI ADD WEBPASCLI CHAR(10)"
        Sql(Arregla_Sql(Cadena3), "", False, True)

        ' CODWEBN is a plain integer with no generated value declared here, so rows inserted into
        ' WEBN must supply their own code.
        Cadena3 = "CREATE TABLE WEBN ( CODWEBN INTEGER NOT NULL ,  USUWEBN CHAR(10) NOT NULL, FECWEBN DATE NOT NULL, HORWEBN DECIMAL NOT NULL, ACTWEBN CHAR(1) NOT NULL, TXTWEBN MEMO  )"
        Sql(Arregla_Sql(Cadena3), "", False, True)

        If SqlServer Then
            Cadena3 = "ALTER TABLE [WEBN] WITH NOCHECK ADD CONSTRAINT [I_WEBN] PRIMARY KEY CLUSTERED ([CODWEBN]) ON [PRIMARY]"
            Sql(Cadena3, "", False, True)
        Else
            Cadena3 = "CREATE UNIQUE INDEX [I_WEBN] ON [WEBN]([CODWEBN])"
            Sql(Cadena3, "", False, True)
        End If

        MiVersion = MiNuevaVersion
        Cadena3 = "UPDATE VERSION SET VER = '" + MiNuevaVersion + "'"
        Sql(Cadena3, "", False, True)

        Abriendo.Text = "Nueva versión " & MiNuevaVersion & " actualizada"
        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Adds CUECOMART and CUEVENART to ART as two separate statements, so with error skipping on,
    ''' one can fail without blocking the other.
    ''' </summary>
    Public Sub Version_566_567()

        Dim AA As Integer, X As DataSet, Cadena3 As String
        Dim MiNuevaVersion As String
        AA = Val(Mid(MiVersion, 3, 3)) + 1
        MiNuevaVersion = Mid(MiVersion, 1, 2) + Format(AA, "000")
        Cadena3 = "UPDATE VERSION SET VER = 'X" + MiVersion + "'"
        Datos.Sql(Cadena3, "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & MiNuevaVersion & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiNuevaVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then On Error Resume Next

        Cadena3 = "ALTER TABLE ART ADD CUECOMART CHAR(10)"
        Sql(Arregla_Sql(Cadena3), "", False, True)

        Cadena3 = "ALTER TABLE ART ADD CUEVENART CHAR(10)"
        Sql(Arregla_Sql(Cadena3), "", False, True)

        MiVersion = MiNuevaVersion
        Cadena3 = "UPDATE VERSION SET VER = '" + MiNuevaVersion + "'"
        Sql(Cadena3, "", False, True)

        Abriendo.Text = "Nueva versión " & MiNuevaVersion & " actualizada"
        Application.DoEvents()

    End Sub


    ''' <summary>
    ''' Adds CALART, REDCALART and MINCALART to ART, with defaults only on SQL Server.
    ''' </summary>
    Public Sub Version_565_566()

        Dim AA As Integer, X As DataSet, Cadena3 As String
        Dim MiNuevaVersion As String
        AA = Val(Mid(MiVersion, 3, 3)) + 1
        MiNuevaVersion = Mid(MiVersion, 1, 2) + Format(AA, "000")
        Cadena3 = "UPDATE VERSION SET VER = 'X" + MiVersion + "'"
        Datos.Sql(Cadena3, "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & MiNuevaVersion & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiNuevaVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then On Error Resume Next

        ' The SQL Server defaults ('' and 0) apply to rows inserted later. Existing rows get NULL
        ' because the columns are nullable and no WITH VALUES is given.
        If SqlServer Then

            Cadena3 = "ALTER TABLE ART ADD CALART CHAR(2) DEFAULT ''"
            Sql(Arregla_Sql(Cadena3), "", False, True)

            Cadena3 = "ALTER TABLE ART ADD REDCALART DECIMAL DEFAULT 0"
            Sql(Arregla_Sql(Cadena3), "", False, True)

            Cadena3 = "ALTER TABLE ART ADD MINCALART DECIMAL DEFAULT 0"
            Sql(Arregla_Sql(Cadena3), "", False, True)

        Else

            Cadena3 = "ALTER TABLE ART ADD CALART CHAR(2)"
            Sql(Arregla_Sql(Cadena3), "", False, True)

            Cadena3 = "ALTER TABLE ART ADD REDCALART DECIMAL"
            Sql(Arregla_Sql(Cadena3), "", False, True)

            Cadena3 = "ALTER TABLE ART ADD MINCALART DECIMAL"
            Sql(Arregla_Sql(Cadena3), "", False, True)

        End If

        MiVersion = MiNuevaVersion
        Cadena3 = "UPDATE VERSION SET VER = '" + MiNuevaVersion + "'"
        Sql(Cadena3, "", False, True)

        Abriendo.Text = "Nueva versión " & MiNuevaVersion & " actualizada"
        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Recreates the VI_SALDO_COSTE view on SQL Server; on the other engine only the version
    ''' changes.
    ''' </summary>
    Public Sub Version_564_565()

        Dim AA As Integer, X As DataSet, Cadena3 As String
        Dim MiNuevaVersion As String
        AA = Val(Mid(MiVersion, 3, 3)) + 1
        MiNuevaVersion = Mid(MiVersion, 1, 2) + Format(AA, "000")
        Cadena3 = "UPDATE VERSION SET VER = 'X" + MiVersion + "'"
        Datos.Sql(Cadena3, "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & MiNuevaVersion & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiNuevaVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then On Error Resume Next

        If SqlServer Then

            Dim NomVis As String
            NomVis = "VI_SALDO_COSTE"
            ' Dropping any existing view of that name first lets the step run again, since CREATE
            ' VIEW fails when the view already exists.
            Cadena3 = "IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = '" + NomVis + "' AND TYPE = 'V') DROP VIEW " + NomVis
            Sql(Cadena3, "", False, True)

            ' For each TIPDAS/ASIDAS pair, sums IMPDAS over lines whose CUEDAS starts with 6 or 7,
            ' adding D lines and subtracting H lines: D 100 and H 30 give TOTALCOSTE 70. A COADAS
            ' other than D or H yields NULL, which SUM ignores.
            Cadena3 = "CREATE VIEW " + NomVis + " AS SELECT TIPDAS, ASIDAS, SUM(CASE COADAS WHEN 'D' THEN IMPDAS WHEN 'H' THEN -IMPDAS END) AS TOTALCOSTE " +
            " FROM DAS WHERE SUBSTRING(CUEDAS,1,1) IN ('6','7') GROUP BY TIPDAS, ASIDAS "
            Sql(Cadena3, "", False, True)

        End If

        MiVersion = MiNuevaVersion
        Cadena3 = "UPDATE VERSION SET VER = '" + MiNuevaVersion + "'"
        Sql(Cadena3, "", False, True)

        Abriendo.Text = "Nueva versión " & MiNuevaVersion & " actualizada"
        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Adds a HOYCAS date column to both CAS and FAUCAS.
    ''' </summary>
    Public Sub Version_563_564()

        Dim AA As Integer, X As DataSet, Cadena3 As String
        Dim MiNuevaVersion As String
        AA = Val(Mid(MiVersion, 3, 3)) + 1
        MiNuevaVersion = Mid(MiVersion, 1, 2) + Format(AA, "000")
        Cadena3 = "UPDATE VERSION SET VER = 'X" + MiVersion + "'"
        Datos.Sql(Cadena3, "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & MiNuevaVersion & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiNuevaVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then On Error Resume Next

        If SqlServer Then

            ' DEFAULT GETDATE() fills HOYCAS with the current date on rows inserted later.
            ' Existing rows keep NULL because the column is nullable.
            Cadena3 = "ALTER TABLE CAS ADD HOYCAS DATE DEFAULT GETDATE()"
            Sql(Arregla_Sql(Cadena3), "", False, True)

            Cadena3 = "ALTER TABLE FAUCAS ADD HOYCAS DATE DEFAULT GETDATE()"
            Sql(Arregla_Sql(Cadena3), "", False, True)

        Else

            Cadena3 = "ALTER TABLE CAS ADD HOYCAS DATE"
            Sql(Arregla_Sql(Cadena3), "", False, True)

            Cadena3 = "ALTER TABLE FAUCAS ADD HOYCAS DATE"
            Sql(Arregla_Sql(Cadena3), "", False, True)

        End If

        MiVersion = MiNuevaVersion
        Cadena3 = "UPDATE VERSION SET VER = '" + MiNuevaVersion + "'"
        Sql(Cadena3, "", False, True)

        Abriendo.Text = "Nueva versión " & MiNuevaVersion & " actualizada"
        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Adds EALBCLI and EFACCLI to CLI and two flags, ENV1CLA and ENV2CLA, to CLA that end as N on
    ''' both engines.
    ''' </summary>
    Public Sub Version_562_563()

        Dim AA As Integer, X As DataSet, Cadena3 As String
        Dim MiNuevaVersion As String
        AA = Val(Mid(MiVersion, 3, 3)) + 1
        MiNuevaVersion = Mid(MiVersion, 1, 2) + Format(AA, "000")
        Cadena3 = "UPDATE VERSION SET VER = 'X" + MiVersion + "'"
        Datos.Sql(Cadena3, "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & MiNuevaVersion & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiNuevaVersion & ". Espere..."

        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then On Error Resume Next

        Cadena3 = "ALTER TABLE CLI ADD EALBCLI CHAR(1)"
        Sql(Arregla_Sql(Cadena3), "", False, True)

        Cadena3 = "ALTER TABLE CLI ADD EFACCLI CHAR(1)"
        Sql(Arregla_Sql(Cadena3), "", False, True)

        If SqlServer Then

            Cadena3 = "ALTER TABLE CLA ADD ENV1CLA CHAR(1) NOT NULL DEFAULT 'N'"
            Sql(Arregla_Sql(Cadena3), "", False, True)

            Cadena3 = "ALTER TABLE CLA ADD ENV2CLA CHAR(1) NOT NULL DEFAULT 'N'"
            Sql(Arregla_Sql(Cadena3), "", False, True)

        Else

            ' This branch has no NOT NULL DEFAULT, so the UPDATE below sets existing CLA rows to
            ' N, matching what the SQL Server branch produces.
            Cadena3 = "ALTER TABLE CLA ADD ENV1CLA CHAR(1)"
            Sql(Arregla_Sql(Cadena3), "", False, True)

            Cadena3 = "ALTER TABLE CLA ADD ENV2CLA CHAR(1)"
            Sql(Arregla_Sql(Cadena3), "", False, True)

            Cadena3 = "UPDATE CLA SET ENV1CLA = 'N', ENV2CLA = 'N'"
            Sql(Cadena3, "", False, True)

        End If

        MiVersion = MiNuevaVersion
        Cadena3 = "UPDATE VERSION SET VER = '" + MiNuevaVersion + "'"
        Sql(Cadena3, "", False, True)

        Abriendo.Text = "Nueva versión " & MiNuevaVersion & " actualizada"
        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Only for the ORTO company, makes DAC.O_IMP3DAC non-null and binds a default to it. For every
    ''' company, adds PABPRO to PRO unless Se_Sustituye_Tabla("PRO") returns true.
    ''' </summary>
    Public Sub Version_561_562()

        Dim AA As Integer, X As DataSet, Cadena3 As String
        Dim MiNuevaVersion As String
        AA = Val(Mid(MiVersion, 3, 3)) + 1
        MiNuevaVersion = Mid(MiVersion, 1, 2) + Format(AA, "000")
        Cadena3 = "UPDATE VERSION SET VER = 'X" + MiVersion + "'"
        Datos.Sql(Cadena3, "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & MiNuevaVersion & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiNuevaVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then On Error Resume Next

        If Empresa("ORTO") Then

            ' TR_DAC_UPD is disabled around the backfill so it does not fire for the updated rows,
            ' and it is enabled again before the column change.
            Cadena3 = "ALTER TABLE DAC DISABLE TRIGGER TR_DAC_UPD"
            Sql(Arregla_Sql(Cadena3), "", False, True)

            ' NULLs must become 0 before the ALTER COLUMN below, because making the column NOT
            ' NULL fails while any row still holds NULL there.
            Cadena3 = "UPDATE DAC SET O_IMP3DAC = 0 WHERE O_IMP3DAC IS NULL"

            Sql(Arregla_Sql(Cadena3), "", False, True)

            Cadena3 = "UPDATE DAC SET O_IMP3DAC = 0 WHERE O_IMP3DAC IS NULL"

            Sql(Arregla_Sql(Cadena3), "", False, True)


            Cadena3 = "ALTER TABLE DAC ENABLE TRIGGER TR_DAC_UPD"
            Sql(Arregla_Sql(Cadena3), "", False, True)


            Cadena3 = "ALTER TABLE DAC ALTER COLUMN O_IMP3DAC DECIMAL NOT NULL"
            Sql(Arregla_Sql(Cadena3), "", False, True)

            ' Binds the DEF_CERO default object to DAC.O_IMP3DAC, so inserts that omit the column
            ' take that default.
            Cadena3 = "exec SP_BINDEFAULT DEF_CERO,'DAC.O_IMP3DAC'"
            Sql(Arregla_Sql(Cadena3), "", False, True)

        End If

        If Not Se_Sustituye_Tabla("PRO") Then
            Cadena3 = "ALTER TABLE PRO ADD PABPRO DECIMAL"
            Sql(Arregla_Sql(Cadena3), "", False, True)
        End If


        MiVersion = MiNuevaVersion
        Cadena3 = "UPDATE VERSION SET VER = '" + MiNuevaVersion + "'"
        Sql(Cadena3, "", False, True)

        Abriendo.Text = "Nueva versión " & MiNuevaVersion & " actualizada"
        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Adds one ACU row with NUMACU 8800000 and DESACU SERIE-CFP-# at the lowest DRNACU between
    ''' 1901 and 9999 that has no row yet.
    ''' </summary>
    Public Sub Version_560_561()

        Dim AA As Integer, X As DataSet, Cadena3 As String
        Dim MiNuevaVersion As String
        AA = Val(Mid(MiVersion, 3, 3)) + 1
        MiNuevaVersion = Mid(MiVersion, 1, 2) + Format(AA, "000")
        Cadena3 = "UPDATE VERSION SET VER = 'X" + MiVersion + "'"
        Datos.Sql(Cadena3, "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & MiNuevaVersion & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiNuevaVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then On Error Resume Next

        Dim Xacu As DataSet, Drn As Integer
        ' Each candidate costs one query, and the loop exits at the first free value: with 1901
        ' and 1902 taken, 1903 gets the row. If all 8099 values are taken, nothing is inserted and
        ' the version still advances. Running the step again adds a second row at the next free
        ' value.
        For Drn = 1901 To 9999
            Xacu = Sel("SELECT * FROM ACU WHERE DRNACU = " & Drn, "", "", False, False, "", "", False)
            If Xacu.Tables(0).Rows.Count = 0 Then
                Sql("INSERT INTO ACU (NUMACU,DESACU,DRNACU) VALUES (8800000,'SERIE-CFP-#'," & Drn & ")", "", False, True)
                Exit For
            End If
        Next
        MiVersion = MiNuevaVersion
        Cadena3 = "UPDATE VERSION SET VER = '" + MiNuevaVersion + "'"
        Sql(Cadena3, "", False, True)

        Abriendo.Text = "Nueva versión " & MiNuevaVersion & " actualizada"
        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Replaces ETX.CADETX with a DATE column.
    ''' </summary>
    Public Sub Version_559_560()

        Dim AA As Integer, X As DataSet, Cadena3 As String
        Dim MiNuevaVersion As String
        AA = Val(Mid(MiVersion, 3, 3)) + 1
        MiNuevaVersion = Mid(MiVersion, 1, 2) + Format(AA, "000")
        Cadena3 = "UPDATE VERSION SET VER = 'X" + MiVersion + "'"
        Datos.Sql(Cadena3, "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & MiNuevaVersion & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiNuevaVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then On Error Resume Next

        ' Dropping and re-adding the column discards any values held in CADETX, and the new column
        ' starts as NULL in every row. With error skipping on, the ADD still runs if the DROP
        ' fails.
        Cadena3 = "ALTER TABLE ETX DROP COLUMN CADETX"
        Sql(Arregla_Sql(Cadena3), "", False, True)

        Cadena3 = "ALTER TABLE ETX ADD CADETX DATE"
        Sql(Arregla_Sql(Cadena3), "", False, True)

        MiVersion = MiNuevaVersion
        Cadena3 = "UPDATE VERSION SET VER = '" + MiNuevaVersion + "'"
        Sql(Cadena3, "", False, True)

        Abriendo.Text = "Nueva versión " & MiNuevaVersion & " actualizada"
        Application.DoEvents()


    End Sub


End Class
