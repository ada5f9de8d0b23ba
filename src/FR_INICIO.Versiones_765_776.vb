' Upgrades the database schema one version step at a time for the startup form; each Version_
' method moves the stored version forward by exactly one. Every method follows the same sequence.
' It derives the next version string from MiVersion and writes the old version back to the VERSION
' table with an 'X' prefix. It updates the Abriendo label and the cursor, then runs its schema
' statements through Sql, mostly after passing them through Arregla_Sql. Finally it stores the new
' version in both MiVersion and VERSION. Because each method computes its target from the current
' MiVersion, the methods must run in ascending order, one after another. The SqlServer flag
' chooses between two dialects; the non-SqlServer branches use the OLEOBJECT type where SQL Server
' gets IMAGE.
Imports System.Data.SqlClient
Imports LeerRfc
Imports System.Management
Partial Public Class FR_INICIO
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Changes the BAL.OPEBAL column to MEMO. The same statement is used whether or not SqlServer
    ''' is set.
    ''' </summary>
    Public Sub Version_775_776()
        Dim tt As String
        Dim eta As Integer
        ' Mid takes characters 3–5 of MiVersion as the step number and characters 1–2 as the
        ' prefix. For example, "07775" gives Val("775") + 1 = 776, so tt is "07" + "776" =
        ' "07776". A non-numeric middle makes Val return 0, which gives "001". "999" becomes 1000,
        ' and Format then yields four digits, so tt grows to six characters.
        eta = Val(Mid(MiVersion, 3, 3)) + 1
        tt = Mid(MiVersion, 1, 2) + Format(eta, "000")
        ' Writes the current version back with an 'X' prefix before any schema change. VERSION
        ' keeps this marker until the final UPDATE at the end of the method replaces it with tt.
        Dim Sqa As String = "UPDATE VERSION SET VER = 'X" + MiVersion + "'"
        Sql(Sqa, "", False, True)
        Depura("Actualizando versión " + MiVersion + " a " + tt + "(" + Glo_Catalogo + ")", False)
        ' Shows progress on the Abriendo label. DoEvents lets the label and the wait cursor
        ' repaint before the slower schema statements run.
        Abriendo.Text = "(" + Glo_Catalogo + ") Actualizando versión " + MiVersion + " a " + tt + ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        ' On Error Resume Next runs only when Iniciando7 is True. Once it runs, it stays active
        ' for the rest of the method, so a failing ALTER is skipped and the version still
        ' advances. When Iniciando7 is False, an error leaves the method before MiVersion changes,
        ' and VERSION is left holding the 'X' value.
        If Iniciando7 Then
            On Error Resume Next
        End If
        Dim Sq0 As String = Arregla_Sql("ALTER TABLE BAL ALTER COLUMN OPEBAL MEMO")
        Sql(Sq0, "", False, True)
        ' MiVersion is set before the database write, so any later method in the same run derives
        ' its next step from tt.
        MiVersion = tt
        Dim Sq1 As String = "UPDATE VERSION SET VER = '" + tt + "'"
        Sql(Sq1, "", False, True)
        Abriendo.Text = "Nueva versión " + tt + " actualizada"
        Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Adds the ISNCRC flag and the IMACRC binary column to CRC.
    ''' </summary>
    Public Sub Version_774_775()
        Dim tt As String
        Dim eta As Integer
        eta = Val(Mid(MiVersion, 3, 3)) + 1
        tt = Mid(MiVersion, 1, 2) + Format(eta, "000")
        Dim Sqa As String = "UPDATE VERSION SET VER = 'X" + MiVersion + "'"
        Sql(Sqa, "", False, True)
        Depura("Actualizando versión " + MiVersion + " a " + tt + "(" + Glo_Catalogo + ")", False)
        Abriendo.Text = "(" + Glo_Catalogo + ") Actualizando versión " + MiVersion + " a " + tt + ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then
            On Error Resume Next
        End If
        Dim Sqs As String
        ' The two branches differ only in the type of IMACRC: IMAGE for SqlServer, OLEOBJECT
        ' otherwise. ISNCRC is added as CHAR(1) in both.
        If SqlServer Then
            Sqs = "ALTER TABLE CRC ADD ISNCRC CHAR(1)"
            Dim Sq0 As String = Arregla_Sql(Sqs)
            Sql(Sq0, "", False, True)
            Sqs = "ALTER TABLE CRC ADD IMACRC IMAGE"
            Dim Sq1 As String = Arregla_Sql(Sqs)
            Sql(Sq1, "", False, True)
        Else
            Sqs = "ALTER TABLE CRC ADD ISNCRC CHAR(1)"
            Dim Sq0 As String = Arregla_Sql(Sqs)
            Sql(Sq0, "", False, True)
            Sqs = "ALTER TABLE CRC ADD IMACRC OLEOBJECT"
            Dim Sq1 As String = Arregla_Sql(Sqs)
            Sql(Sq1, "", False, True)
        End If
        MiVersion = tt
        Dim Sq2 As String = "UPDATE VERSION SET VER = '" + tt + "'"
        Sql(Sq2, "", False, True)
        Abriendo.Text = "Nueva versión " + tt + " actualizada"
        Application.DoEvents()
    End Sub


    ''' <summary>
    ''' Adds FORIMA and OBSIMA to IMA for both engines, then adds two binary columns, IMA1IMA and
    ''' IMA2IMA, whose type depends on SqlServer.
    ''' </summary>
    Public Sub Version_773_774()
        Dim tt As String
        Dim eta As Integer
        Dim Sqs As String
        eta = Val(Mid(MiVersion, 3, 3)) + 1
        tt = Mid(MiVersion, 1, 2) + Format(eta, "000")
        Dim Sqa As String = "UPDATE VERSION SET VER = 'X" + MiVersion + "'"
        Sql(Sqa, "", False, True)
        Depura("Actualizando versión " + MiVersion + " a " + tt + "(" + Glo_Catalogo + ")", False)
        Abriendo.Text = "(" + Glo_Catalogo + ") Actualizando versión " + MiVersion + " a " + tt + ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then
            On Error Resume Next
        End If
        Dim Sq0 As String = Arregla_Sql("ALTER TABLE IMA ADD FORIMA CHAR(20)")
        Sql(Sq0, "", False, True)
        Dim Sq00 As String = Arregla_Sql("ALTER TABLE IMA ADD OBSIMA CHAR(200)")
        Sql(Sq00, "", False, True)
        ' As in the CRC step, binary columns are IMAGE on SqlServer and OLEOBJECT otherwise.
        If SqlServer Then
            Sqs = "ALTER TABLE IMA ADD IMA1IMA IMAGE"
            Dim Sq1 As String = Arregla_Sql(Sqs)
            Sql(Sq1, "", False, True)
            Sqs = "ALTER TABLE IMA ADD IMA2IMA IMAGE"
            Dim Sq2 As String = Arregla_Sql(Sqs)
            Sql(Sq2, "", False, True)
        Else
            Sqs = "ALTER TABLE IMA ADD IMA1IMA OLEOBJECT"
            Dim Sq1 As String = Arregla_Sql(Sqs)
            Sql(Sq1, "", False, True)
            Sqs = "ALTER TABLE IMA ADD IMA2IMA OLEOBJECT"
            Dim Sq2 As String = Arregla_Sql(Sqs)
            Sql(Sq2, "", False, True)
        End If
        MiVersion = tt
        Dim Sq3 As String = "UPDATE VERSION SET VER = '" + tt + "'"
        Sql(Sq3, "", False, True)
        Abriendo.Text = "Nueva versión " + tt + " actualizada"
        Application.DoEvents()
    End Sub


    ''' <summary>
    ''' Adds the integer column CODIMADRC to DRC.
    ''' </summary>
    Public Sub Version_772_773()
        Dim tt As String
        Dim eta As Integer
        eta = Val(Mid(MiVersion, 3, 3)) + 1
        tt = Mid(MiVersion, 1, 2) + Format(eta, "000")
        Dim Sqa As String = "UPDATE VERSION SET VER = 'X" + MiVersion + "'"
        Sql(Sqa, "", False, True)
        Depura("Actualizando versión " + MiVersion + " a " + tt + "(" + Glo_Catalogo + ")", False)
        Abriendo.Text = "(" + Glo_Catalogo + ") Actualizando versión " + MiVersion + " a " + tt + ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then
            On Error Resume Next
        End If
        ' On SqlServer the column is NOT NULL with DEFAULT 0, so existing rows receive 0. The
        ' other branch adds a nullable column with no default, so existing rows are left null.
        If SqlServer Then
            Dim Sq0 As String = Arregla_Sql("ALTER TABLE DRC ADD CODIMADRC INT NOT NULL DEFAULT 0")
            Sql(Sq0, "", False, True)
        Else
            Dim Sq0 As String = Arregla_Sql("ALTER TABLE DRC ADD CODIMADRC INT")
            Sql(Sq0, "", False, True)
        End If
        MiVersion = tt
        Dim Sq1 As String = "UPDATE VERSION SET VER = '" + tt + "'"
        Sql(Sq1, "", False, True)
        Abriendo.Text = "Nueva versión " + tt + " actualizada"
        Application.DoEvents()
    End Sub


    ''' <summary>
    ''' Adds the one-character ESTAGV column to AGV.
    ''' </summary>
    Public Sub Version_771_772()
        Dim tt As String
        Dim eta As Integer
        eta = Val(Mid(MiVersion, 3, 3)) + 1
        tt = Mid(MiVersion, 1, 2) + Format(eta, "000")
        Dim Sqa As String = "UPDATE VERSION SET VER = 'X" + MiVersion + "'"
        Sql(Sqa, "", False, True)
        Depura("Actualizando versión " + MiVersion + " a " + tt + "(" + Glo_Catalogo + ")", False)
        Abriendo.Text = "(" + Glo_Catalogo + ") Actualizando versión " + MiVersion + " a " + tt + ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then
            On Error Resume Next
        End If
        If SqlServer Then
            ' With NOT NULL DEFAULT 'P', every existing AGV row gets 'P' on SqlServer. On the
            ' other engine the column is nullable and existing rows get no value.
            Dim Sq0 As String = Arregla_Sql("ALTER TABLE AGV ADD ESTAGV CHAR(1) NOT NULL DEFAULT 'P'")
            Sql(Sq0, "", False, True)
        Else
            Dim Sq0 As String = Arregla_Sql("ALTER TABLE AGV ADD ESTAGV CHAR(1)")
            Sql(Sq0, "", False, True)
        End If
        MiVersion = tt
        Dim Sq1 As String = "UPDATE VERSION SET VER = '" + tt + "'"
        Sql(Sq1, "", False, True)
        Abriendo.Text = "Nueva versión " + tt + " actualizada"
        Application.DoEvents()
    End Sub


    ''' <summary>
    ''' Adds one-character CARCLI to CLI and CARPRO to PRO.
    ''' </summary>
    Public Sub Version_770_771()
        Dim tt As String
        Dim eta As Integer
        eta = Val(Mid(MiVersion, 3, 3)) + 1
        tt = Mid(MiVersion, 1, 2) + Format(eta, "000")
        Dim Sqa As String = "UPDATE VERSION SET VER = 'X" + MiVersion + "'"
        Sql(Sqa, "", False, True)
        Depura("Actualizando versión " + MiVersion + " a " + tt + "(" + Glo_Catalogo + ")", False)
        Abriendo.Text = "(" + Glo_Catalogo + ") Actualizando versión " + MiVersion + " a " + tt + ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then
            On Error Resume Next
        End If
        If SqlServer Then
            ' The SqlServer statements add the columns as NOT NULL with an empty-string default,
            ' which CHAR(1) stores padded to one blank. The other branch adds nullable columns
            ' with no default.
            Dim Sq0 As String = Arregla_Sql("ALTER TABLE CLI ADD CARCLI CHAR(1) NOT NULL DEFAULT ''")
            Sql(Sq0, "", False, True)
            Dim Sq1 As String = Arregla_Sql("ALTER TABLE PRO ADD CARPRO CHAR(1) NOT NULL DEFAULT ''")
            Sql(Sq1, "", False, True)
        Else
            Dim Sq0 As String = Arregla_Sql("ALTER TABLE CLI ADD CARCLI CHAR(1)")
            Sql(Sq0, "", False, True)
            Dim Sq1 As String = Arregla_Sql("ALTER TABLE PRO ADD CARPRO CHAR(1)")
            Sql(Sq1, "", False, True)
        End If
        MiVersion = tt
        Dim Sq2 As String = "UPDATE VERSION SET VER = '" + tt + "'"
        Sql(Sq2, "", False, True)
        Abriendo.Text = "Nueva versión " + tt + " actualizada"
        Application.DoEvents()
    End Sub


    ''' <summary>
    ''' Adds EPEDCLI to CLI, then ISNMAR and a binary IMAMAR column to MAR.
    ''' </summary>
    Public Sub Version_769_770()
        Dim tt As String
        Dim eta As Integer
        Dim Sqs As String
        eta = Val(Mid(MiVersion, 3, 3)) + 1
        tt = Mid(MiVersion, 1, 2) + Format(eta, "000")
        Dim Sqa As String = "UPDATE VERSION SET VER = 'X" + MiVersion + "'"
        Sql(Sqa, "", False, True)
        Depura("Actualizando versión " + MiVersion + " a " + tt + "(" + Glo_Catalogo + ")", False)
        Abriendo.Text = "(" + Glo_Catalogo + ") Actualizando versión " + MiVersion + " a " + tt + ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then
            On Error Resume Next
        End If
        ' EPEDCLI is added the same way for both engines, before the SqlServer check.
        Sqs = "ALTER TABLE CLI ADD EPEDCLI CHAR(1)"
        Dim Sq1 As String = Arregla_Sql(Sqs)
        Sql(Sq1, "", False, True)
        ' SqlServer does not change between the outer and inner checks. The outer True branch
        ' therefore adds IMAMAR as IMAGE, and the outer False branch adds it as OLEOBJECT.
        If SqlServer Then
            Sqs = "ALTER TABLE MAR ADD ISNMAR CHAR(1)"
            Dim Sq0 As String = Arregla_Sql(Sqs)
            Sql(Sq0, "", False, True)
            If SqlServer Then
                Sqs = "ALTER TABLE MAR ADD IMAMAR IMAGE"
                Dim Sq2 As String = Arregla_Sql(Sqs)
                Sql(Sq2, "", False, True)
            Else
                Sqs = "ALTER TABLE MAR ADD IMAMAR OLEOBJECT"
                Dim Sq2 As String = Arregla_Sql(Sqs)
                Sql(Sq2, "", False, True)
            End If
        Else
            Sqs = "ALTER TABLE MAR ADD ISNMAR CHAR(1)"
            Dim Sq0 As String = Arregla_Sql(Sqs)
            Sql(Sq0, "", False, True)
            If SqlServer Then
                Sqs = "ALTER TABLE MAR ADD IMAMAR IMAGE"
                Dim Sq2 As String = Arregla_Sql(Sqs)
                Sql(Sq2, "", False, True)
            Else
                Sqs = "ALTER TABLE MAR ADD IMAMAR OLEOBJECT"
                Dim Sq2 As String = Arregla_Sql(Sqs)
                Sql(Sq2, "", False, True)
            End If
        End If
        MiVersion = tt
        Dim Sq3 As String = "UPDATE VERSION SET VER = '" + tt + "'"
        Sql(Sq3, "", False, True)
        Abriendo.Text = "Nueva versión " + tt + " actualizada"
        Application.DoEvents()
    End Sub


    ''' <summary>
    ''' Resizes two ARA columns and adds a column to CES.
    ''' </summary>
    Public Sub Version_768_769()
        Dim tt As String
        Dim eta As Integer
        eta = Val(Mid(MiVersion, 3, 3)) + 1
        tt = Mid(MiVersion, 1, 2) + Format(eta, "000")
        Dim Sqa As String = "UPDATE VERSION SET VER = 'X" + MiVersion + "'"
        Sql(Sqa, "", False, True)
        Depura("Actualizando versión " + MiVersion + " a " + tt + "(" + Glo_Catalogo + ")", False)
        Abriendo.Text = "(" + Glo_Catalogo + ") Actualizando versión " + MiVersion + " a " + tt + ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then
            On Error Resume Next
        End If
        ' DENARA and PEHARA are altered in place to VARCHAR(20). ULRCES is a new column of the
        ' same length.
        Dim Sq0 As String = Arregla_Sql("ALTER TABLE ARA ALTER COLUMN DENARA VARCHAR(20)")
        Sql(Sq0, "", False, True)
        Dim Sq00 As String = Arregla_Sql("ALTER TABLE ARA ALTER COLUMN PEHARA VARCHAR(20)")
        Sql(Sq00, "", False, True)
        Dim Sq000 As String = Arregla_Sql("ALTER TABLE CES ADD ULRCES VARCHAR(20)")
        Sql(Sq000, "", False, True)
        MiVersion = tt
        Dim Sq1 As String = "UPDATE VERSION SET VER = '" + tt + "'"
        Sql(Sq1, "", False, True)
        Abriendo.Text = "Nueva versión " + tt + " actualizada"
        Application.DoEvents()
    End Sub


    ''' <summary>
    ''' Creates the NECFAB and DF3 tables. Each table's key is added right after its CREATE TABLE,
    ''' so the key statement depends on the table already existing.
    ''' </summary>
    Public Sub Version_767_768()
        Dim tt As String
        Dim eta As Integer
        Dim Sqs As String
        eta = Val(Mid(MiVersion, 3, 3)) + 1
        tt = Mid(MiVersion, 1, 2) + Format(eta, "000")
        Dim Sqa As String = "UPDATE VERSION SET VER = 'X" + MiVersion + "'"
        Sql(Sqa, "", False, True)
        Depura("Actualizando versión " + MiVersion + " a " + tt + "(" + Glo_Catalogo + ")", False)
        Abriendo.Text = "(" + Glo_Catalogo + ") Actualizando versión " + MiVersion + " a " + tt + ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then
            On Error Resume Next
        End If
        ' Every NECFAB column except DESNECFAB is NOT NULL. The four quantity columns are DECIMAL
        ' with no precision or scale.
        Sqs = "CREATE TABLE NECFAB ( CODNECFAB INTEGER NOT NULL , " _
              + " USUNECFAB CHAR(10) NOT NULL , " _
              + " ARTNECFAB VARCHAR(15) NOT NULL , " _
              + " DESNECFAB VARCHAR(65) , " _
              + " ALMNECFAB INTEGER NOT NULL , " _
              + " NECCNECFAB DECIMAL NOT NULL , " _
              + " FABCNECFAB DECIMAL NOT NULL , " _
              + " NECPNECFAB DECIMAL NOT NULL , " _
              + " FABPNECFAB DECIMAL NOT NULL " _
              + ")"
        Dim Sq0 As String = Arregla_Sql(Sqs)
        Sql(Sq0, "", False, True)
        ' Only the CREATE TABLE text goes through Arregla_Sql. The key statements are passed to
        ' Sql directly, in a form chosen per engine.
        If SqlServer Then
            ' On SqlServer, I_NECFAB becomes a clustered primary key on CODNECFAB. WITH NOCHECK
            ' skips validation of existing rows, and the table has none yet.
            Dim Sq1 As String = "ALTER TABLE [NECFAB] WITH NOCHECK ADD CONSTRAINT [I_NECFAB] PRIMARY KEY CLUSTERED ([CODNECFAB]) ON [PRIMARY]"
            Sql(Sq1, "", False, True)
        Else
            ' On the other engine, I_NECFAB is a unique index on CODNECFAB, so duplicate codes are
            ' rejected there as well.
            Dim Sq1 As String = "CREATE UNIQUE INDEX [I_NECFAB] ON [NECFAB]([CODNECFAB])"
            Sql(Sq1, "", False, True)
        End If

        ' DF3 rows are identified by document, type, CFADF3 and line number. FECDF3 is a DATE and
        ' HORDF3 a DECIMAL.
        Sqs = "CREATE TABLE DF3 ( DOCDF3 CHAR(3) NOT NULL , " _
            + " TIPDF3 CHAR(1) NOT NULL , " _
            + " CFADF3 INTEGER NOT NULL , " _
            + " LINDF3 INTEGER NOT NULL , " _
            + " FECDF3 DATE NOT NULL , " _
            + " HORDF3 DECIMAL NOT NULL , " _
            + " USUDF3 CHAR(10) NOT NULL , " _
            + " CODDF3 VARCHAR(15) NOT NULL , " _
            + " DESDF3 VARCHAR(65) , " _
            + " ALMDF3 INTEGER NOT NULL , " _
            + " LOTDF3 VARCHAR(20) NOT NULL , " _
            + " CANDF3 DECIMAL NOT NULL  , " _
            + " PESDF3 DECIMAL NOT NULL " _
            + ")"
        Dim Sq2 As String = Arregla_Sql(Sqs)
        Sql(Sq2, "", False, True)
        If SqlServer Then
            ' The composite key makes the combination of DOCDF3, TIPDF3, CFADF3 and LINDF3 unique.
            ' No single one of these columns has to be unique on its own.
            Dim Sq3 As String = "ALTER TABLE [DF3] WITH NOCHECK ADD CONSTRAINT [I_DF3] PRIMARY KEY CLUSTERED ([DOCDF3],[TIPDF3],[CFADF3],[LINDF3]) ON [PRIMARY]"
            Sql(Sq3, "", False, True)
        Else
            ' On the non-SqlServer path, a unique index over the same four columns enforces that
            ' uniqueness.
            Dim Sq3 As String = "CREATE UNIQUE INDEX [I_DF3] ON [DF3]([DOCDF3],[TIPDF3],[CFADF3],[LINDF3])"
            Sql(Sq3, "", False, True)
        End If
        MiVersion = tt
        Dim Sq4 As String = "UPDATE VERSION SET VER = '" + tt + "'"
        Sql(Sq4, "", False, True)
        Abriendo.Text = "Nueva versión " + tt + " actualizada"
        Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Adds CFACES to CES and fills it with 'N'.
    ''' </summary>
    Public Sub Version_766_767()
        Dim tt As String
        Dim eta As Integer
        eta = Val(Mid(MiVersion, 3, 3)) + 1
        tt = Mid(MiVersion, 1, 2) + Format(eta, "000")
        Dim Sqa As String = "UPDATE VERSION SET VER = 'X" + MiVersion + "'"
        Sql(Sqa, "", False, True)
        Depura("Actualizando versión " + MiVersion + " a " + tt + "(" + Glo_Catalogo + ")", False)
        Abriendo.Text = "(" + Glo_Catalogo + ") Actualizando versión " + MiVersion + " a " + tt + ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then
            On Error Resume Next
        End If
        ' The column is added without a default, so existing rows start with no value.
        Dim Sq0 As String = Arregla_Sql("ALTER TABLE CES ADD CFACES CHAR(1)")
        Sql(Sq0, "", False, True)
        ' This UPDATE has no WHERE clause, so it sets 'N' on every CES row present at upgrade
        ' time. It is not passed through Arregla_Sql.
        Dim Sq00 As String = "UPDATE CES SET CFACES = 'N'"
        Sql(Sq00, "", False, True)
        MiVersion = tt
        Dim Sq1 As String = "UPDATE VERSION SET VER = '" + tt + "'"
        Sql(Sq1, "", False, True)
        Abriendo.Text = "Nueva versión " + tt + " actualizada"
        Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Widens CFA.NRECFA and CFA.SRECFA to VARCHAR(30).
    ''' </summary>
    Public Sub Version_765_766()
        Dim tt As String
        Dim eta As Integer
        eta = Val(Mid(MiVersion, 3, 3)) + 1
        tt = Mid(MiVersion, 1, 2) + Format(eta, "000")
        Dim Sqa As String = "UPDATE VERSION SET VER = 'X" + MiVersion + "'"
        Sql(Sqa, "", False, True)
        Depura("Actualizando versión " + MiVersion + " a " + tt + "(" + Glo_Catalogo + ")", False)
        Abriendo.Text = "(" + Glo_Catalogo + ") Actualizando versión " + MiVersion + " a " + tt + ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then
            On Error Resume Next
        End If
        ' Both columns are changed with ALTER COLUMN through Arregla_Sql. The statements are the
        ' same whether or not SqlServer is set.
        Dim Sq0 As String = Arregla_Sql("ALTER TABLE CFA ALTER COLUMN NRECFA VARCHAR(30)")
        Sql(Sq0, "", False, True)
        Dim Sq00 As String = Arregla_Sql("ALTER TABLE CFA ALTER COLUMN SRECFA VARCHAR(30)")
        Sql(Sq00, "", False, True)
        MiVersion = tt
        Dim Sq1 As String = "UPDATE VERSION SET VER = '" + tt + "'"
        Sql(Sq1, "", False, True)
        Abriendo.Text = "Nueva versión " + tt + " actualizada"
        Application.DoEvents()
    End Sub
End Class
