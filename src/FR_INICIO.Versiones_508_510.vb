' Upgrade steps that move the database schema forward by one version each, run on the start-up
' form. Each method follows the same sequence. It derives the next version string from MiVersion
' and writes an "X"-prefixed copy of the current version into VERSION. It reports progress through
' Depura and the Abriendo label, then runs its DDL through Sql. Last, it stores the new version in
' both MiVersion and VERSION. Because the next number comes from MiVersion, it must be updated
' before a following step runs. SqlServer chooses between SQL Server and Access-style column types
' and key definitions.
Partial Public Class FR_INICIO
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Adds many personal-data and schedule columns to OPE, creates six code lookup tables and four
    ''' pair tables, and gives each new table a primary key or unique index.
    ''' </summary>
    Public Sub Version_509_510()
        Dim Aux As String
        Dim numver As Integer
        ' Characters 3-5 of MiVersion are the running number, and the first two characters are
        ' kept as a prefix. For example, "05509" gives Val("509") + 1 = 510, so AUX becomes
        ' "05510". If those characters are not numeric, Val yields 0 and AUX ends in "001". At
        ' 999, Format gives "1000", so AUX grows one character longer.
        numver = Val(Mid(MiVersion, 3, 3)) + 1
        AUX = Mid(MiVersion, 1, 2) & Format(numver, "000")

        ' The "X" prefix records that an upgrade is in progress. The plain value is written back
        ' only at the end, so if the method stops partway, VERSION keeps the X-prefixed string.
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & AUX & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & AUX & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        ' Lets the label and wait cursor repaint before the long run of SQL statements blocks the
        ' UI thread.
        Application.DoEvents()
        ' The error handler is switched on only when Iniciando7 is true. Then any statement that
        ' raises is skipped and the rest still run. Otherwise, the first error leaves the method,
        ' and VERSION stays X-prefixed.
        If Iniciando7 Then On Error Resume Next
        ' Each ADD is a separate statement, so one failing column does not prevent the others.
        ' Every statement is passed through Arregla_Sql before execution.
        Sql(Arregla_Sql("ALTER TABLE OPE ADD FNAOPE DATE"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE OPE ADD PAIOPE VARCHAR(50)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE OPE ADD NOMPAOPE VARCHAR(50)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE OPE ADD NOMMAOPE VARCHAR(50)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE OPE ADD ESTCIVOPE CHAR(1)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE OPE ADD MEDESTOPE DECIMAL"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE OPE ADD MEDPESOPE DECIMAL"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE OPE ADD MEDTPAOPE CHAR(10)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE OPE ADD MEDTCUOPE CHAR(10)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE OPE ADD MEDTCAOPE CHAR(10)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE OPE ADD CLRPOPE CHAR(2)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE OPE ADD FEBOPE DATE"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE OPE ADD PUNOPE DECIMAL"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE OPE ADD COCHOPE CHAR(1)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE OPE ADD MOTOOPE CHAR(1)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE OPE ADD NESTOPE CHAR(2)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE OPE ADD FESTOPE DATE"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE OPE ADD CURSOPE MEMO"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE OPE ADD NOFIOPE CHAR(1)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE OPE ADD NINTOPE CHAR(1)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE OPE ADD MANIOPE CHAR(1)"), "", False, True)
        ' The 21 one-character T..OPE columns form a grid of one flag per day letter and time-band
        ' letter.
        Sql(Arregla_Sql("ALTER TABLE OPE ADD  TLMOPE CHAR(1)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE OPE ADD  TMMOPE CHAR(1)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE OPE ADD  TXMOPE CHAR(1)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE OPE ADD  TJMOPE CHAR(1)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE OPE ADD  TVMOPE CHAR(1)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE OPE ADD  TSMOPE CHAR(1)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE OPE ADD  TDMOPE CHAR(1)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE OPE ADD  TLTOPE CHAR(1)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE OPE ADD  TMTOPE CHAR(1)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE OPE ADD  TXTOPE CHAR(1)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE OPE ADD  TJTOPE CHAR(1)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE OPE ADD  TVTOPE CHAR(1)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE OPE ADD  TSTOPE CHAR(1)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE OPE ADD  TDTOPE CHAR(1)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE OPE ADD  TLNOPE CHAR(1)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE OPE ADD  TMNOPE CHAR(1)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE OPE ADD  TXNOPE CHAR(1)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE OPE ADD  TJNOPE CHAR(1)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE OPE ADD  TVNOPE CHAR(1)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE OPE ADD  TSNOPE CHAR(1)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE OPE ADD  TDNOPE CHAR(1)"), "", False, True)
        ' Image columns use IMAGE on SQL Server and OLEOBJECT, the Access binary type, on the
        ' other engine.
        If SqlServer Then
            Sql(Arregla_Sql("ALTER TABLE OPE ADD IMADNI1OPE IMAGE"), "", False, True)
            Sql(Arregla_Sql("ALTER TABLE OPE ADD IMA1OPE IMAGE"), "", False, True)
            Sql(Arregla_Sql("ALTER TABLE OPE ADD IMA2OPE IMAGE"), "", False, True)
            Sql(Arregla_Sql("ALTER TABLE OPE ADD IMA3OPE IMAGE"), "", False, True)
            Sql(Arregla_Sql("ALTER TABLE OPE ADD IMA4OPE IMAGE"), "", False, True)
        Else

            Sql(Arregla_Sql("ALTER TABLE OPE ADD IMADNI2OPE OLEOBJECT"), "", False, True)
            Sql(Arregla_Sql("ALTER TABLE OPE ADD IMA1OPE OLEOBJECT"), "", False, True)
            Sql(Arregla_Sql("ALTER TABLE OPE ADD IMA2OPE OLEOBJECT"), "", False, True)
            Sql(Arregla_Sql("ALTER TABLE OPE ADD IMA3OPE OLEOBJECT"), "", False, True)
            Sql(Arregla_Sql("ALTER TABLE OPE ADD IMA4OPE OLEOBJECT"), "", False, True)
        End If

        ' Each lookup table (CLRP, CAT, PER, NEST, IDI, ACT) has a two-character code and a
        ' description of up to 50 characters, followed by a key on the code.
        Sql(Arregla_Sql("CREATE TABLE CLRP ( CODCLRP CHAR(2) NOT NULL , " &
                " DESCLRP VARCHAR(50) )  "
                    ), "", False, True)
        ' On SQL Server the key is a clustered primary key added WITH NOCHECK, so existing rows
        ' are not validated against it. Elsewhere a unique index enforces the same uniqueness.
        ' These key statements are sent without Arregla_Sql, and the bracketed names are valid on
        ' both engines.
        If SqlServer Then
            Sql("ALTER TABLE [CLRP] WITH NOCHECK ADD " &
            "CONSTRAINT [I_CLRP] PRIMARY KEY CLUSTERED " &
            "([CODCLRP]) ON [PRIMARY]", "", False, True)
        Else
            Sql("CREATE UNIQUE INDEX [I_CLRP] ON [CLRP]([CODCLRP])", "", False, True)
        End If
        Sql(Arregla_Sql("CREATE TABLE CAT ( CODCAT CHAR(2) NOT NULL , " &
                " DESCAT VARCHAR(50) )  "
                    ), "", False, True)
        If SqlServer Then
            Sql("ALTER TABLE [CAT] WITH NOCHECK ADD " &
            "CONSTRAINT [I_CAT] PRIMARY KEY CLUSTERED " &
            "([CODCAT]) ON [PRIMARY]", "", False, True)
        Else
            Sql("CREATE UNIQUE INDEX [I_CAT] ON [CAT]([CODCAT])", "", False, True)
        End If
        Sql(Arregla_Sql("CREATE TABLE PER ( CODPER CHAR(2) NOT NULL , " &
             " DESPER VARCHAR(50) )  "
                    ), "", False, True)
        If SqlServer Then
            Sql("ALTER TABLE [PER] WITH NOCHECK ADD " &
                "CONSTRAINT [I_PER] PRIMARY KEY CLUSTERED " &
                "([CODPER]) ON [PRIMARY]", "", False, True)
        Else
            Sql("CREATE UNIQUE INDEX [I_PER] ON [PER]([CODPER])", "", False, True)
        End If
        Sql(Arregla_Sql("CREATE TABLE NEST ( CODNEST CHAR(2) NOT NULL , " &
                " DESNEST VARCHAR(50) )  "
                    ), "", False, True)
        If SqlServer Then
            Sql("ALTER TABLE [NEST] WITH NOCHECK ADD " &
                "CONSTRAINT [I_NEST] PRIMARY KEY CLUSTERED " &
                "([CODNEST]) ON [PRIMARY]", "", False, True)
        Else
            Sql("CREATE UNIQUE INDEX [I_NEST] ON [NEST]([CODNEST])", "", False, True)
        End If
        Sql(Arregla_Sql("CREATE TABLE IDI ( CODIDI CHAR(2) NOT NULL , " &
                 " DESIDI VARCHAR(50) )  "
                    ), "", False, True)
        If SqlServer Then
            Sql("ALTER TABLE [IDI] WITH NOCHECK ADD " &
                "CONSTRAINT [I_IDI] PRIMARY KEY CLUSTERED " &
                "([CODIDI]) ON [PRIMARY]", "", False, True)
        Else
            Sql("CREATE UNIQUE INDEX [I_IDI] ON [IDI]([CODIDI])", "", False, True)
        End If
        Sql(Arregla_Sql("CREATE TABLE ACT ( CODACT CHAR(2) NOT NULL , " &
              " DESACT VARCHAR(50) )  "
                    ), "", False, True)
        If SqlServer Then
            Sql("ALTER TABLE [ACT] WITH NOCHECK ADD " &
            "CONSTRAINT [I_ACT] PRIMARY KEY CLUSTERED " &
            "([CODACT]) ON [PRIMARY]", "", False, True)
        Else
            Sql("CREATE UNIQUE INDEX [I_ACT] ON [ACT]([CODACT])", "", False, True)
        End If
        ' COPE, POPE and AOPE pair a two-character code with an INT. Their composite key allows
        ' each code/number pair at most once.
        Sql(Arregla_Sql("CREATE TABLE COPE ( CATCOPE CHAR(2) NOT NULL , " &
               " OPECOPE INT NOT NULL )  "
                    ), "", False, True)
        If SqlServer Then
            Sql("ALTER TABLE [COPE] WITH NOCHECK ADD " &
                 "CONSTRAINT [I_COPE] PRIMARY KEY CLUSTERED " &
                 "([CATCOPE],[OPECOPE]) ON [PRIMARY]", "", False, True)
        Else
            Sql("CREATE UNIQUE INDEX [I_COPE] ON [COPE]([CATCOPE],[OPECOPE])", "", False, True)
        End If
        Sql(Arregla_Sql("CREATE TABLE POPE ( PERPOPE CHAR(2) NOT NULL , " &
              " OPEPOPE INT NOT NULL )  "
                    ), "", False, True)
        If SqlServer Then
            Sql("ALTER TABLE [POPE] WITH NOCHECK ADD " &
             "CONSTRAINT [I_POPE] PRIMARY KEY CLUSTERED " &
             "([PERPOPE],[OPEPOPE]) ON [PRIMARY]", "", False, True)
        Else
            Sql("CREATE UNIQUE INDEX [I_POPE] ON [POPE]([PERPOPE],[OPEPOPE])", "", False, True)
        End If
        Sql(Arregla_Sql("CREATE TABLE AOPE ( ACTAOPE CHAR(2) NOT NULL , " &
             " OPEAOPE INT NOT NULL )  "
                    ), "", False, True)
        If SqlServer Then
            Sql("ALTER TABLE [AOPE] WITH NOCHECK ADD " &
             "CONSTRAINT [I_AOPE] PRIMARY KEY CLUSTERED " &
             "([ACTAOPE],[OPEAOPE]) ON [PRIMARY]", "", False, True)
        Else
            Sql("CREATE UNIQUE INDEX [I_AOPE] ON [AOPE]([ACTAOPE],[OPEAOPE])", "", False, True)
        End If
        ' IOPE uses the same pair key and also stores two one-character values per pair.
        Sql(Arregla_Sql("CREATE TABLE IOPE ( IDIIOPE CHAR(2) NOT NULL , " &
             " OPEIOPE INT NOT NULL, " &
                " NIVIOPE CHAR(1) , " &
                " EVAIOPE CHAR(1) )  "
                    ), "", False, True)
        If SqlServer Then

            Sql("ALTER TABLE [IOPE] WITH NOCHECK ADD " &
             "CONSTRAINT [I_IOPE] PRIMARY KEY CLUSTERED " &
             "([IDIIOPE],[OPEIOPE]) ON [PRIMARY]", "", False, True)
        Else
            Sql("CREATE UNIQUE INDEX [I_IOPE] ON [IOPE]([IDIIOPE],[OPEIOPE])", "", False, True)
        End If


        ' MiVersion is updated before VERSION is written, so a later upgrade method computes its
        ' number from the new value.
        MiVersion = AUX
        ' Replaces the X-prefixed marker with the new version, marking the step complete.
        Sql("UPDATE VERSION SET VER = '" & AUX & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & AUX & " actualizada"
        Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Same version handling as Version_509_510, but it only adds a TALBCO flag to BCO and sets it
    ''' for one row.
    ''' </summary>
    Public Sub Version_508_509()
        Dim AUX As String
        Dim numver As Integer
        numver = Val(Mid(MiVersion, 3, 3)) + 1
        AUX = Mid(MiVersion, 1, 2) & Format(numver, "000")

        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & AUX & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & AUX & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next
        ' Only the SQL Server statement declares DEFAULT 'N', so that default applies to inserts
        ' that omit TALBCO there. The other engine's column gets no default.
        If SqlServer Then
            Sql(Arregla_Sql("ALTER TABLE BCO ADD TALBCO CHAR(1) DEFAULT 'N'"), "", False, True)
        Else
            Sql(Arregla_Sql("ALTER TABLE BCO ADD TALBCO CHAR(1)"), "", False, True)
        End If
        ' Only the BCO row whose code is 'T' is set to 'S'. Other rows keep whatever value the
        ' ALTER left them.
        Sql("UPDATE BCO SET TALBCO = 'S' WHERE CODBCO= 'T'", "", False, True)
        MiVersion = AUX
        ' Runs after the ALTER and the UPDATE, so the new version is recorded only once both have
        ' been attempted.
        Sql("UPDATE VERSION SET VER = '" & AUX & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & AUX & " actualizada"
        Application.DoEvents()
    End Sub
End Class
