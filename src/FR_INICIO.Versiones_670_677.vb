' These routines upgrade the database schema one version step each, covering 670 through 677. They
' must run in ascending order, because each derives its target from the current MiVersion rather
' than from its own name. Every step follows the same sequence. It marks the VERSION row with an X
' prefix, reports progress on Abriendo and through Depura, and sends DDL through Arregla_Sql and
' Sql. It then stores the new version in both MiVersion and VERSION. SqlServer selects SQL Server
' syntax such as bound defaults, named constraints and clustered keys; the other branch uses
' simpler statements.
Imports System.Data
Imports System.Data.Odbc
Imports System.Math


Partial Public Class FR_INICIO
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Adds a decimal column to CO1 and to PA1. It then splits the single ART block flag into
    ''' separate client and supplier flags.
    ''' </summary>
    Sub Version_676_677()

        Dim Version As String, DA1 As Integer, Sql1 As String


        ' Characters 3 to 5 of MiVersion hold the numeric version and the first two are a prefix
        ' kept as is. For example, "xx676" gives DA1 = 677 and Version "xx677"; Format pads to
        ' three digits, so 5 would become "005".
        DA1 = Val(Mid(MiVersion, 3, 3)) + 1
        Version = Mid(MiVersion, 1, 2) & Format(DA1, "000")

        ' While the step runs, VERSION holds the old number with an X in front. If the step stops
        ' before the final UPDATE, the stored value is neither the old nor the new version.
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & Version & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Version & ". Espere..."
        ' DoEvents lets the form repaint the status text and wait cursor before the blocking DDL
        ' starts.
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        ' Only while Iniciando7 is set, runtime errors from the statements below are skipped, so a
        ' column or table that already exists does not stop the step. Otherwise no handler is set
        ' in this routine.
        If Iniciando7 Then
            On Error Resume Next
        End If

        Sql1 = "ALTER TABLE CO1 ADD CAMCO1 DECIMAL"
        Sql(Arregla_Sql(Sql1), "", False, True)

        Sql1 = "ALTER TABLE PA1 ADD CAMPA1 DECIMAL"
        Sql(Arregla_Sql(Sql1), "", False, True)

        Sql1 = "ALTER TABLE ART ADD BLQCLIART CHAR(1)"
        Sql(Arregla_Sql(Sql1), "", False, True)
        Sql1 = "ALTER TABLE ART ADD BLQPROART CHAR(1)"
        Sql(Arregla_Sql(Sql1), "", False, True)

        ' Both new flags start with the existing BLQART value. This must run after the two ADD
        ' COLUMN statements.
        Sql("UPDATE ART SET BLQCLIART = BLQART, BLQPROART = BLQART", "", False, True)

        ' MiVersion is updated before the final write, so the next routine in the chain computes
        ' its target from this new value.
        MiVersion = Version
        Sql("UPDATE VERSION SET VER = '" & Version & "'", "", False, True)

        Abriendo.Text = "Nueva versión " & Version & " actualizada"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Adds the TACVEI flag column to VEI.
    ''' </summary>
    Sub Version_675_676()

        Dim Version As String, DA1 As Integer, Sql1 As String


        DA1 = Val(Mid(MiVersion, 3, 3)) + 1
        Version = Mid(MiVersion, 1, 2) & Format(DA1, "000")

        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & Version & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Version & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then
            On Error Resume Next
        End If
        ' On SQL Server, NOT NULL with DEFAULT 'N' fills 'N' into existing rows. The other branch
        ' adds a plain nullable column with no default.
        If SqlServer Then
            Sql1 = "ALTER TABLE VEI ADD TACVEI CHAR(1) NOT NULL DEFAULT 'N'"
            Sql(Arregla_Sql(Sql1), "", False, True)
        Else
            Sql1 = "ALTER TABLE VEI ADD TACVEI CHAR(1)"
            Sql(Arregla_Sql(Sql1), "", False, True)
        End If

        MiVersion = Version
        Sql("UPDATE VERSION SET VER = '" & Version & "'", "", False, True)

        Abriendo.Text = "Nueva versión " & Version & " actualizada"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Replaces the single WDPE column DTTWDPE with three decimal columns, DT1WDPE to DT3WDPE.
    ''' </summary>
    Sub Version_674_675()

        Dim Version As String, DA1 As Integer, Sql1 As String


        DA1 = Val(Mid(MiVersion, 3, 3)) + 1
        Version = Mid(MiVersion, 1, 2) & Format(DA1, "000")

        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & Version & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Version & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then
            On Error Resume Next
        End If
        ' SQL Server refuses to drop a column that still has a bound default, so the binding is
        ' removed before the DROP COLUMN below.
        If SqlServer Then
            Sql("EXEC sp_unbindefault 'WDPE.DTTWDPE'", "", False, True)
        End If
        Sql1 = "ALTER TABLE WDPE DROP COLUMN DTTWDPE"
        Sql(Arregla_Sql(Sql1), "", False, True)
        Sql1 = "ALTER TABLE WDPE ADD DT1WDPE DECIMAL"
        Sql(Arregla_Sql(Sql1), "", False, True)
        Sql1 = "ALTER TABLE WDPE ADD DT2WDPE DECIMAL"
        Sql(Arregla_Sql(Sql1), "", False, True)
        Sql1 = "ALTER TABLE WDPE ADD DT3WDPE DECIMAL"
        Sql(Arregla_Sql(Sql1), "", False, True)

        ' Binds the DEF_CERO default object to each new column on SQL Server. The object is
        ' referenced by name, so it must already exist in the database.
        If SqlServer Then
            Sql("exec SP_BINDEFAULT DEF_CERO,'WDPE.DT1WDPE'", "", False, True)
            Sql("exec SP_BINDEFAULT DEF_CERO,'WDPE.DT2WDPE'", "", False, True)
            Sql("exec SP_BINDEFAULT DEF_CERO,'WDPE.DT3WDPE'", "", False, True)
        End If

        MiVersion = Version
        Sql("UPDATE VERSION SET VER = '" & Version & "'", "", False, True)

        Abriendo.Text = "Nueva versión " & Version & " actualizada"
        Application.DoEvents()


    End Sub

    ''' <summary>
    ''' Removes the tariff feature: the CODTARCLA column on CLA and the TARCLI and TAR tables. It
    ''' then adds OF3CLA and OF4CLA to CLA.
    ''' </summary>
    Sub Version_673_674()

        Dim Version As String, Sql1 As String, DA1 As Integer, DS1 As DataSet

        DA1 = Val(Mid(MiVersion, 3, 3)) + 1
        Version = Mid(MiVersion, 1, 2) & Format(DA1, "000")

        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & Version & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Version & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then
            On Error Resume Next
        End If

        ' The default constraint on CODTARCLA has a server-generated name, so it is found by
        ' matching the column name inside constraint names for CLA. Only the first match is
        ' dropped. The constraint must go before the column can be dropped.
        If SqlServer Then
            DS1 = Sel("SELECT NAME FROM SYSOBJECTS WHERE PARENT_OBJ = OBJECT_ID('CLA') AND NAME LIKE '%CODTARCLA%'", "", "", False, False, "", "", False)
            If DS1.Tables(0).Rows.Count > 0 Then
                Sql("ALTER TABLE CLA DROP CONSTRAINT " & DS1.Tables(0).Rows(0)(0), "", False, True)
            End If
        End If

        Sql1 = "ALTER TABLE CLA DROP COLUMN CODTARCLA"
        Sql(Arregla_Sql(Sql1), "", False, True)

        ' Drops TARCLI before TAR, the reverse of the order in which Version_670_671 created them.
        Sql("DROP TABLE TARCLI", "", False, True)
        Sql("DROP TABLE TAR", "", False, True)

        Sql1 = "ALTER TABLE CLA ADD OF3CLA CHAR(15)"
        Sql(Arregla_Sql(Sql1), "", False, True)

        Sql1 = "ALTER TABLE CLA ADD OF4CLA DECIMAL"
        Sql(Arregla_Sql(Sql1), "", False, True)

        MiVersion = Version
        Sql("UPDATE VERSION SET VER = '" & Version & "'", "", False, True)

        Abriendo.Text = "Nueva versión " & Version & " actualizada"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Adds schedule text columns to CLI and PRO and a percentage column to DES. It also adds
    ''' several DF1 columns and three CFA reference columns to CFP.
    ''' </summary>
    Sub Version_672_673()

        Dim Version As String, Sql1 As String, DA1 As Integer

        DA1 = Val(Mid(MiVersion, 3, 3)) + 1
        Version = Mid(MiVersion, 1, 2) & Format(DA1, "000")

        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & Version & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Version & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then
            On Error Resume Next
        End If

        Sql1 = "ALTER TABLE CLI ADD HORCLI VARCHAR(50)"
        Sql(Arregla_Sql(Sql1), "", False, True)

        Sql1 = "ALTER TABLE PRO ADD HORPRO VARCHAR(50)"
        Sql(Arregla_Sql(Sql1), "", False, True)

        Sql1 = "ALTER TABLE DES ADD DESPORDES DECIMAL"
        Sql(Arregla_Sql(Sql1), "", False, True)

        Sql1 = "ALTER TABLE DF1 ADD DF2DF1 CHAR(15)"
        Sql(Arregla_Sql(Sql1), "", False, True)

        Sql1 = "ALTER TABLE DF1 ADD DESCOSDF1 DECIMAL"
        Sql(Arregla_Sql(Sql1), "", False, True)

        Sql1 = "ALTER TABLE DF1 ADD DESPORDF1 DECIMAL"
        Sql(Arregla_Sql(Sql1), "", False, True)

        Sql1 = "ALTER TABLE DF1 ADD VARDF1 CHAR(1)"
        Sql(Arregla_Sql(Sql1), "", False, True)

        ' On SQL Server the new nullable IMPDF1 column gets DEFAULT 'S', which applies only to
        ' rows inserted later; existing rows stay NULL. The other branch adds no default.
        If SqlServer Then
            Sql1 = "ALTER TABLE DF1 ADD IMPDF1 CHAR(1) DEFAULT 'S'"
            Sql(Arregla_Sql(Sql1), "", False, True)
        Else
            Sql1 = "ALTER TABLE DF1 ADD IMPDF1 CHAR(1)"
            Sql(Arregla_Sql(Sql1), "", False, True)
        End If


        Sql1 = "ALTER TABLE CFP ADD DOCCFACFP CHAR(3)"
        Sql(Arregla_Sql(Sql1), "", False, True)
        Sql1 = "ALTER TABLE CFP ADD TIPCFACFP CHAR(1)"
        Sql(Arregla_Sql(Sql1), "", False, True)
        Sql1 = "ALTER TABLE CFP ADD NUMCFACFP INTEGER"
        Sql(Arregla_Sql(Sql1), "", False, True)

        MiVersion = Version
        Sql("UPDATE VERSION SET VER = '" & Version & "'", "", False, True)

        Abriendo.Text = "Nueva versión " & Version & " actualizada"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Rebuilds TARCLI with TARTARCLI as INTEGER instead of CHAR(15), and retypes CLA.CODTARCLA
    ''' from CHAR(1) to INTEGER by dropping and re-adding it. Any data in these is lost.
    ''' </summary>
    Sub Version_671_672()
        Dim Version As String, DA1 As Integer, Sql1 As String, DS1 As DataSet

        DA1 = Val(Mid(MiVersion, 3, 3)) + 1
        Version = Mid(MiVersion, 1, 2) & Format(DA1, "000")

        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & Version & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Version & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then
            On Error Resume Next
        End If

        ' Drops the existing TARCLI first so the CREATE TABLE below can succeed with the new
        ' column types.
        Sql("DROP TABLE TARCLI", "", False, True)
        Sql1 = "CREATE TABLE TARCLI(CLITARCLI INTEGER NOT NULL,TARTARCLI INTEGER NOT NULL,ORDTARCLI INTEGER NOT NULL,OBSTARCLI MEMO NOT NULL)"
        If Not SqlServer Then
            Sql1 = Replace(Sql1, "DEFAULT (0)", "")
        End If
        Sql(Arregla_Sql(Sql1), "", False, True)
        ' The composite key (CLITARCLI, TARTARCLI) becomes a clustered primary key on SQL Server
        ' and a unique index elsewhere. In both cases a client can hold each tariff only once.
        If SqlServer Then
            Sql("ALTER TABLE [TARCLI] WITH NOCHECK ADD CONSTRAINT [I_TARCLI] PRIMARY KEY CLUSTERED ([CLITARCLI],[TARTARCLI]) ON [PRIMARY]", "", False, True)
        Else
            Sql("CREATE UNIQUE INDEX [I_TARCLI] ON [TARCLI]([CLITARCLI],[TARTARCLI])", "", False, True)
        End If

        ' Uses the same constraint-name lookup as Version_673_674, because the old CHAR(1) column
        ' carries a generated default constraint that blocks the DROP COLUMN.
        If SqlServer Then
            DS1 = Sel("SELECT NAME FROM SYSOBJECTS WHERE PARENT_OBJ = OBJECT_ID('CLA') AND NAME LIKE '%CODTARCLA%'", "", "", False, False, "", "", False)
            If DS1.Tables(0).Rows.Count > 0 Then
                Sql("ALTER TABLE CLA DROP CONSTRAINT " & DS1.Tables(0).Rows(0)(0), "", False, True)
            End If
        End If

        Sql1 = "ALTER TABLE CLA DROP COLUMN CODTARCLA"
        Sql(Arregla_Sql(Sql1), "", False, True)

        ' On SQL Server, NOT NULL DEFAULT 0 gives every existing CLA row the value 0. The other
        ' branch leaves the column nullable.
        If SqlServer Then
            Sql1 = "ALTER TABLE CLA ADD CODTARCLA INTEGER NOT NULL DEFAULT 0"
            Sql(Arregla_Sql(Sql1), "", False, True)
        Else
            Sql1 = "ALTER TABLE CLA ADD CODTARCLA INTEGER"
            Sql(Arregla_Sql(Sql1), "", False, True)
        End If


        MiVersion = Version
        Sql("UPDATE VERSION SET VER = '" & Version & "'", "", False, True)

        Abriendo.Text = "Nueva versión " & Version & " actualizada"
        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Widens the SRECLN and SREPRM columns and creates the TAR and TARCLI tables with their keys.
    ''' It adds CODTARCLA to CLA and two integer columns to DMO.
    ''' </summary>
    Sub Version_670_671()
        Dim Version As String, DA1 As Integer, Sql1 As String


        DA1 = Val(Mid(MiVersion, 3, 3)) + 1
        Version = Mid(MiVersion, 1, 2) & Format(DA1, "000")

        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & Version & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Version & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then
            On Error Resume Next
        End If

        ' These two ALTER COLUMN statements are sent directly, without Arregla_Sql, unlike most
        ' DDL in these routines.
        Sql("ALTER TABLE CLN ALTER COLUMN SRECLN VARCHAR(30)", "", False, True)
        Sql("ALTER TABLE PRM ALTER COLUMN SREPRM VARCHAR(30)", "", False, True)

        ' TAR stores a tariff code, a description and two required dates, FEITAR and FEFTAR.
        ' CODTAR is made unique just below.
        Sql1 = "CREATE TABLE TAR(CODTAR INTEGER NOT NULL,DESTAR VARCHAR(35),FEITAR DATE NOT NULL,FEFTAR DATE NOT NULL)"
        If Not SqlServer Then
            Sql1 = Replace(Sql1, "DEFAULT (0)", "")
        End If
        Sql(Arregla_Sql(Sql1), "", False, True)
        If SqlServer Then
            Sql("ALTER TABLE [TAR] WITH NOCHECK ADD CONSTRAINT [I_TAR] PRIMARY KEY CLUSTERED ([CODTAR]) ON [PRIMARY]", "", False, True)
        Else
            Sql("CREATE UNIQUE INDEX [I_TAR] ON [TAR]([CODTAR])", "", False, True)
        End If


        ' In this first TARCLI layout, TARTARCLI is CHAR(15) while TAR.CODTAR is INTEGER.
        ' Version_671_672 rebuilds the table with an INTEGER column.
        Sql1 = "CREATE TABLE TARCLI(CLITARCLI INTEGER NOT NULL,TARTARCLI CHAR(15) NOT NULL,ORDTARCLI INT NOT NULL,OBSTARCLI MEMO NOT NULL)"
        If Not SqlServer Then
            Sql1 = Replace(Sql1, "DEFAULT (0)", "")
        End If
        Sql(Arregla_Sql(Sql1), "", False, True)
        If SqlServer Then
            Sql("ALTER TABLE [TARCLI] WITH NOCHECK ADD CONSTRAINT [I_TARCLI] PRIMARY KEY CLUSTERED ([CLITARCLI],[TARTARCLI]) ON [PRIMARY]", "", False, True)
        Else
            Sql("CREATE UNIQUE INDEX [I_TARCLI] ON [TARCLI]([CLITARCLI],[TARTARCLI])", "", False, True)
        End If

        ' On SQL Server the NOT NULL column needs a default so existing CLA rows get a value; the
        ' empty string is used for that. The other branch adds a nullable column.
        If SqlServer Then
            Sql1 = "ALTER TABLE CLA ADD CODTARCLA CHAR(1) NOT NULL DEFAULT ''"
            Sql(Arregla_Sql(Sql1), "", False, True)
        Else
            Sql1 = "ALTER TABLE CLA ADD CODTARCLA CHAR(1)"
            Sql(Arregla_Sql(Sql1), "", False, True)
        End If

        Sql1 = "ALTER TABLE DMO ADD CAJDMO INTEGER"
        Sql(Arregla_Sql(Sql1), "", False, True)
        Sql1 = "ALTER TABLE DMO ADD UNICAJDMO INTEGER"
        Sql(Arregla_Sql(Sql1), "", False, True)


        MiVersion = Version
        Sql("UPDATE VERSION SET VER = '" & Version & "'", "", False, True)

        Abriendo.Text = "Nueva versión " & Version & " actualizada"
        Application.DoEvents()

    End Sub


End Class
