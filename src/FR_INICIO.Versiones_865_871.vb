' Upgrades the database schema one version step at a time. Each Version_ method derives the next
' version from the shared MiVersion string and writes the current version, prefixed with X, into
' the VERSION table. It then reports progress in the Abriendo label and through Depura, and
' applies its table changes through Arregla_Sql and Sql. Finally it stores the new version in both
' MiVersion and VERSION. The target is computed from MiVersion rather than from the method name,
' so the methods must run in ascending order, each after the previous one has advanced MiVersion.
' The SqlServer flag chooses the DDL for keys and binary columns.
Partial Public Class FR_INICIO
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Makes no schema changes; it only moves the stored version forward by one, with the same X
    ''' marker and progress steps as the other upgrades.
    ''' </summary>
    Public Sub Version_870_871()
        Dim NVersion As String
        ' Mid takes characters 3 to 5 of MiVersion as the number; if they are 870, Val gives 870
        ' and adding one gives 871. Val yields 0 for non-numeric text, so such a value would
        ' produce 001.
        Dim MiVer As Integer = CInt(Val(Mid(MiVersion, 3, 3)) + 1)
        ' Keeps the first two characters and pads the number to three digits with Format, so 871
        ' stays 871 and 5 becomes 005; a part of 999 becomes 1000, lengthening the string by one
        ' character.
        NVersion = Mid(MiVersion, 1, 2) + Format(MiVer, "000")
        ' Written before any change, so if the method stops before its final UPDATE, VER still
        ' holds X followed by the old version instead of a plain version number.
        Dim Ssql = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Dim Mierror = ""
        Dim NoSql = False
        Dim NoMsg = True
        Sql(Ssql, Mierror, NoSql, NoMsg)
        Depura("Actualizando versión " & MiVersion & " a " & NVersion & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") " & "Actualizando versión " & MiVersion & " a " & NVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        ' Lets the label text and wait cursor repaint before the SQL statements run.
        Application.DoEvents()
        ' When Iniciando7 is true, each later failing statement in this method is skipped and
        ' execution reaches the version update. Otherwise an exception leaves the method before
        ' VER is rewritten.
        If Iniciando7 Then On Error Resume Next

        ' MiVersion is advanced before the UPDATE, so the next method in the chain computes its
        ' target from this new value.
        MiVersion = NVersion
        ' Overwrites the X marker written at the start with the plain new version.
        Ssql = "UPDATE VERSION SET VER = '" & NVersion & "'"
        Mierror = ""
        NoSql = False
        NoMsg = True
        Sql(Ssql, Mierror, NoSql, NoMsg)
        Abriendo.Text = "Nueva versión " & NVersion & " actualizada"
        Application.DoEvents()
    End Sub
    Public Sub Version_869_870()
        Dim NVersion As String
        Dim MiVer As Integer = CInt(Val(Mid(MiVersion, 3, 3)) + 1)
        NVersion = Mid(MiVersion, 1, 2) + Format(MiVer, "000")
        Dim Ssql = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Dim Mierror = ""
        Dim NoSql = False
        Dim NoMsg = True
        Sql(Ssql, Mierror, NoSql, NoMsg)
        Depura("Actualizando versión " & MiVersion & " a " & NVersion & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") " & "Actualizando versión " & MiVersion & " a " & NVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next

        ' Creates HVEI, whose rows are identified by MATHVEI plus LINHVEI; the key is added by a
        ' separate statement below.
        Ssql = Arregla_Sql("CREATE TABLE HVEI ( MATHVEI CHAR(12) NOT NULL ,  LINHVEI INTEGER NOT NULL ,  FECHVEI DATETIME NOT NULL ,  HORHVEI DECIMAL NOT NULL, " _
                                    & " USUHVEI CHAR(10) NOT NULL,  CLVHVEI CHAR(2) NOT NULL,  KILHVEI DECIMAL NOT NULL,  IMPHVEI DECIMAL NOT NULL,  OBSHVEI MEMO )  ")
        Sql(Ssql, "", False, True)
        ' On SQL Server the key is a clustered primary key constraint added WITH NOCHECK;
        ' otherwise a unique index with the same name and columns enforces the same uniqueness.
        If SqlServer Then
            Sql("ALTER TABLE [HVEI] WITH NOCHECK ADD CONSTRAINT [I_HVEI] PRIMARY KEY CLUSTERED ([MATHVEI],[LINHVEI]) ON [PRIMARY]", "", False, True)
        Else
            Sql("CREATE UNIQUE INDEX [I_HVEI] ON [HVEI]([MATHVEI],[LINHVEI])", "", False, True)
        End If

        MiVersion = NVersion
        Ssql = "UPDATE VERSION SET VER = '" & NVersion & "'"
        Mierror = ""
        NoSql = False
        NoMsg = True
        Sql(Ssql, Mierror, NoSql, NoMsg)
        Abriendo.Text = "Nueva versión " & NVersion & " actualizada"
        Application.DoEvents()
    End Sub
    Public Sub Version_868_869()
        Dim NVersion As String
        Dim MiVer As Integer = CInt(Val(Mid(MiVersion, 3, 3)) + 1)
        NVersion = Mid(MiVersion, 1, 2) + Format(MiVer, "000")
        Dim Ssql = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Dim Mierror = ""
        Dim NoSql = False
        Dim NoMsg = True
        Sql(Ssql, Mierror, NoSql, NoMsg)
        Depura("Actualizando versión " & MiVersion & " a " & NVersion & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") " & "Actualizando versión " & MiVersion & " a " & NVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next

        ' CPC, CAC and CFC each get the same pair: a one-character column and a binary image
        ' column whose type depends on the engine.
        Ssql = Arregla_Sql("ALTER TABLE CPC ADD ISNCPC CHAR(1)")
        Sql(Ssql, "", False, True)
        ' IMAGE is the SQL Server binary type; OLEOBJECT is used for the other engine.
        If SqlServer Then
            Ssql = Arregla_Sql("ALTER TABLE CPC ADD IMACPC IMAGE")
            Sql(Ssql, "", False, True)
        Else
            Ssql = Arregla_Sql("ALTER TABLE CPC ADD IMACPC OLEOBJECT")
            Sql(Ssql, "", False, True)
        End If

        Ssql = Arregla_Sql("ALTER TABLE CAC ADD ISNCAC CHAR(1)")
        Sql(Ssql, "", False, True)
        If SqlServer Then
            Ssql = Arregla_Sql("ALTER TABLE CAC ADD IMACAC IMAGE")
            Sql(Ssql, "", False, True)
        Else
            Ssql = Arregla_Sql("ALTER TABLE CAC ADD IMACAC OLEOBJECT")
            Sql(Ssql, "", False, True)
        End If

        Ssql = Arregla_Sql("ALTER TABLE CFC ADD ISNCFC CHAR(1)")
        Sql(Ssql, "", False, True)
        If SqlServer Then
            Ssql = Arregla_Sql("ALTER TABLE CFC ADD IMACFC IMAGE")
            Sql(Ssql, "", False, True)
        Else
            Ssql = Arregla_Sql("ALTER TABLE CFC ADD IMACFC OLEOBJECT")
            Sql(Ssql, "", False, True)
        End If

        MiVersion = NVersion
        Ssql = "UPDATE VERSION SET VER = '" & NVersion & "'"
        Mierror = ""
        NoSql = False
        NoMsg = True
        Sql(Ssql, Mierror, NoSql, NoMsg)
        Abriendo.Text = "Nueva versión " & NVersion & " actualizada"
        Application.DoEvents()
    End Sub
    Public Sub Version_867_868()
        Dim NVersion As String
        Dim MiVer As Integer = CInt(Val(Mid(MiVersion, 3, 3)) + 1)
        NVersion = Mid(MiVersion, 1, 2) + Format(MiVer, "000")
        Dim Ssql = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Dim Mierror = ""
        Dim NoSql = False
        Dim NoMsg = True
        Sql(Ssql, Mierror, NoSql, NoMsg)
        Depura("Actualizando versión " & MiVersion & " a " & NVersion & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") " & "Actualizando versión " & MiVersion & " a " & NVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next

        ' Changes the existing VALPAR column to 300 characters rather than adding a new one.
        Ssql = Arregla_Sql("ALTER TABLE PAR ALTER COLUMN VALPAR VARCHAR(300)")
        Sql(Ssql, "", False, True)

        ' TLV has one row per CLITLV with 28 one-character columns in four groups, S1 to S4, each
        ' using the same seven letter suffixes, plus a 65-character OBSTLV.
        Ssql = Arregla_Sql("CREATE TABLE TLV ( CLITLV INT NOT NULL ,  S1LTLV CHAR(1) ,  S1MTLV CHAR(1) ,  S1XTLV CHAR(1) ,  S1JTLV CHAR(1) ,  S1VTLV CHAR(1) , " _
                                    & " S1STLV CHAR(1) ,  S1DTLV CHAR(1) ,  S2LTLV CHAR(1) ,  S2MTLV CHAR(1) ,  S2XTLV CHAR(1) ,  S2JTLV CHAR(1) ,  S2VTLV CHAR(1) , " _
                                    & " S2STLV CHAR(1) ,  S2DTLV CHAR(1) ,  S3LTLV CHAR(1) ,  S3MTLV CHAR(1) ,  S3XTLV CHAR(1) ,  S3JTLV CHAR(1) ,  S3VTLV CHAR(1) , " _
                                    & " S3STLV CHAR(1) ,  S3DTLV CHAR(1) ,  S4LTLV CHAR(1) ,  S4MTLV CHAR(1) ,  S4XTLV CHAR(1) ,  S4JTLV CHAR(1) ,  S4VTLV CHAR(1) , " _
                                    & " S4STLV CHAR(1) ,  S4DTLV CHAR(1) ,  OBSTLV VARCHAR(65)   ) ")
        Sql(Ssql, "", False, True)
        ' Same engine split as for HVEI: a clustered primary key on SQL Server, a unique index
        ' otherwise, both on the single CLITLV column.
        If SqlServer Then
            Sql("ALTER TABLE [TLV] WITH NOCHECK ADD CONSTRAINT [I_TLV] PRIMARY KEY CLUSTERED ([CLITLV]) ON [PRIMARY]", "", False, True)
        Else
            Sql("CREATE UNIQUE INDEX [I_TLV] ON [TLV]([CLITLV])", "", False, True)
        End If

        ' HTLV holds numbered lines per CLIHTLV, keyed on CLIHTLV plus LINHTLV; besides OBSHTLV,
        ' HORHTLV is the only column that allows null.
        Ssql = Arregla_Sql("CREATE TABLE HTLV ( CLIHTLV INTEGER NOT NULL ,  LINHTLV INTEGER NOT NULL ,  FECHTLV DATETIME NOT NULL ,  " _
                                  & "HORHTLV DECIMAL,  USUHTLV CHAR(10) NOT NULL,  CLVHTLV CHAR(2) NOT NULL,  OBSHTLV MEMO )  ")
        Sql(Ssql, "", False, True)
        If SqlServer Then
            Sql("ALTER TABLE [HTLV] WITH NOCHECK ADD CONSTRAINT [I_HTLV] PRIMARY KEY CLUSTERED ([CLIHTLV],[LINHTLV]) ON [PRIMARY]", "", False, True)
        Else
            Sql("CREATE UNIQUE INDEX [I_HTLV] ON [HTLV]([CLIHTLV],[LINHTLV])", "", False, True)
        End If


        MiVersion = NVersion
        Ssql = "UPDATE VERSION SET VER = '" & NVersion & "'"
        Mierror = ""
        NoSql = False
        NoMsg = True
        Sql(Ssql, Mierror, NoSql, NoMsg)
        Abriendo.Text = "Nueva versión " & NVersion & " actualizada"
        Application.DoEvents()
    End Sub
    Public Sub Version_866_867()
        Dim NVersion As String
        Dim MiVer As Integer = CInt(Val(Mid(MiVersion, 3, 3)) + 1)
        NVersion = Mid(MiVersion, 1, 2) + Format(MiVer, "000")
        Dim Ssql = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Dim Mierror = ""
        Dim NoSql = False
        Dim NoMsg = True
        Sql(Ssql, Mierror, NoSql, NoMsg)
        Depura("Actualizando versión " & MiVersion & " a " & NVersion & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") " & "Actualizando versión " & MiVersion & " a " & NVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next

        ' Adds a 65-character DESCLG column to CLG; existing rows get no value from this step.
        Ssql = Arregla_Sql("ALTER TABLE CLG ADD DESCLG VARCHAR(65)")
        Sql(Ssql, "", False, True)

        MiVersion = NVersion
        Ssql = "UPDATE VERSION SET VER = '" & NVersion & "'"
        Mierror = ""
        NoSql = False
        NoMsg = True
        Sql(Ssql, Mierror, NoSql, NoMsg)
        Abriendo.Text = "Nueva versión " & NVersion & " actualizada"
        Application.DoEvents()
    End Sub
    Public Sub Version_865_866()
        Dim NVersion As String
        Dim MiVer As Integer = CInt(Val(Mid(MiVersion, 3, 3)) + 1)
        NVersion = Mid(MiVersion, 1, 2) + Format(MiVer, "000")
        Dim Ssql = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Dim Mierror = ""
        Dim NoSql = False
        Dim NoMsg = True
        Sql(Ssql, Mierror, NoSql, NoMsg)
        Depura("Actualizando versión " & MiVersion & " a " & NVersion & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") " & "Actualizando versión " & MiVersion & " a " & NVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next

        'Modificación para meter cuentas de balanzas
        Ssql = Arregla_Sql("ALTER TABLE BAL ADD TSNBAL CHAR(1)")
        ' Adding TSNBAL must come before the UPDATE below, which sets it to N on every existing
        ' row.
        Sql(Ssql, "", False, True)
        Ssql = "UPDATE BAL SET TSNBAL = 'N'"
        Sql(Ssql, "", False, True)
        ' Ten numbered pairs follow, CL01 to CL05 and PL01 to PL05. Each pairs an INTEGER column
        ' with a matching 25-character CT or PT text column, and each column is added by its own
        ' Sql call.
        Ssql = Arregla_Sql("ALTER TABLE BAL ADD CL01BAL INTEGER")
        Sql(Ssql, "", False, True)
        Ssql = Arregla_Sql("ALTER TABLE BAL ADD CT01BAL VARCHAR(25)")
        Sql(Ssql, "", False, True)
        Ssql = Arregla_Sql("ALTER TABLE BAL ADD CL02BAL INTEGER")
        Sql(Ssql, "", False, True)
        Ssql = Arregla_Sql("ALTER TABLE BAL ADD CT02BAL VARCHAR(25)")
        Sql(Ssql, "", False, True)
        Ssql = Arregla_Sql("ALTER TABLE BAL ADD CL03BAL INTEGER")
        Sql(Ssql, "", False, True)
        Ssql = Arregla_Sql("ALTER TABLE BAL ADD CT03BAL VARCHAR(25)")
        Sql(Ssql, "", False, True)
        Ssql = Arregla_Sql("ALTER TABLE BAL ADD CL04BAL INTEGER")
        Sql(Ssql, "", False, True)
        Ssql = Arregla_Sql("ALTER TABLE BAL ADD CT04BAL VARCHAR(25)")
        Sql(Ssql, "", False, True)
        Ssql = Arregla_Sql("ALTER TABLE BAL ADD CL05BAL INTEGER")
        Sql(Ssql, "", False, True)
        Ssql = Arregla_Sql("ALTER TABLE BAL ADD CT05BAL VARCHAR(25)")
        Sql(Ssql, "", False, True)
        Ssql = Arregla_Sql("ALTER TABLE BAL ADD PL01BAL INTEGER")
        Sql(Ssql, "", False, True)
        Ssql = Arregla_Sql("ALTER TABLE BAL ADD PT01BAL VARCHAR(25)")
        Sql(Ssql, "", False, True)
        Ssql = Arregla_Sql("ALTER TABLE BAL ADD PL02BAL INTEGER")
        Sql(Ssql, "", False, True)
        Ssql = Arregla_Sql("ALTER TABLE BAL ADD PT02BAL VARCHAR(25)")
        Sql(Ssql, "", False, True)
        Ssql = Arregla_Sql("ALTER TABLE BAL ADD PL03BAL INTEGER")
        Sql(Ssql, "", False, True)
        Ssql = Arregla_Sql("ALTER TABLE BAL ADD PT03BAL VARCHAR(25)")
        Sql(Ssql, "", False, True)
        Ssql = Arregla_Sql("ALTER TABLE BAL ADD PL04BAL INTEGER")
        Sql(Ssql, "", False, True)
        Ssql = Arregla_Sql("ALTER TABLE BAL ADD PT04BAL VARCHAR(25)")
        Sql(Ssql, "", False, True)
        Ssql = Arregla_Sql("ALTER TABLE BAL ADD PL05BAL INTEGER")
        Sql(Ssql, "", False, True)
        Ssql = Arregla_Sql("ALTER TABLE BAL ADD PT05BAL VARCHAR(25)")
        Sql(Ssql, "", False, True)

        MiVersion = NVersion
        Ssql = "UPDATE VERSION SET VER = '" & NVersion & "'"
        ' Passes the arguments as literals instead of resetting Mierror, NoSql and NoMsg as the
        ' other methods do before their final update.
        Sql(Ssql, "", False, True)
        Abriendo.Text = "Nueva versión " & NVersion & " actualizada"
        Application.DoEvents()
    End Sub
End Class
