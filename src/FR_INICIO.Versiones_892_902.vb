' Upgrades the database schema one version at a time, with each Version_X_Y routine performing a
' single step: it creates or alters tables and then records the new version number. Every step
' follows the same sequence. It derives the next version from the shared MiVersion field and
' writes an X-prefixed marker into VERSION. It logs through Depura, shows progress in the Abriendo
' label, runs its DDL through Arregla_Sql and Sql, and finally updates MiVersion and VERSION. Each
' routine assumes MiVersion already holds the version it upgrades from, so the steps only make
' sense when run in ascending order. The SqlServer flag picks between a clustered primary key and
' a plain unique index wherever a key is created.
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Management
Imports System.Windows.Forms
Imports Microsoft.VisualBasic
Imports Microsoft.PointOfService
Imports System.Security.Cryptography
Imports [Select].Pdf
Imports Gma.QrCodeNet.Encoding
Imports MailKit
Imports MailKit.Net.Imap
Imports MailKit.Net.Smtp
Imports MailKit.Net.Pop3
Imports MimeKit
Imports System.Net.Http
Partial Public Class FR_INICIO
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Creates CLRPRO and ARTCLR, each keyed on its code column, and moves the recorded version one
    ''' step forward.
    ''' </summary>
    Sub Version_901_902()

        Dim NewVer As String
        Dim iVer As Integer

        ' Characters 3 to 5 of MiVersion are the numeric part. For a value ending in 901 this
        ' yields 902. Val returns 0 for non-numeric text, so a malformed value produces 1.
        iVer = Val(Mid(MiVersion, 3, 3)) + 1
        ' The first two characters are kept and the number is padded to three digits. For example,
        ' 901+1 gives the suffix 902, and 5+1 would give 006.
        NewVer = Mid(MiVersion, 1, 2) & Format(iVer, "000")

        ' Until the closing UPDATE runs, VERSION holds the old version with an X in front. If the
        ' step stops partway, that marker is left behind instead of a clean version number.
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)

        ' The catalog name is included so the log can tell apart upgrades of different catalogs.
        Depura("Actualizando versión " & MiVersion & " a " & NewVer & "(" & Glo_Catalogo & ")", False)

        ' DoEvents below lets this label text and the wait cursor repaint before the long-running
        ' DDL starts.
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NewVer & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        ' When Iniciando7 is true, errors from the following statements are skipped and execution
        ' continues. This lets a step be re-run over objects that already exist. When it is false,
        ' the first failing statement ends the routine before the version is advanced. The VERSION
        ' marker and log lines above run before this handler takes effect.
        If Iniciando7 Then On Error Resume Next


        Dim Sqlp As String

        ' CODCLRPRO is declared NOT NULL because the key added below requires it.
        Sqlp = "CREATE TABLE CLRPRO ( " & _
                "CODCLRPRO VARCHAR(15) NOT NULL, " & _
                "  DESCLRPRO VARCHAR(35), NUECLRPRO VARCHAR(4) " & _
                ")"

        ' Every DDL string passes through Arregla_Sql before Sql executes it, here and in every
        ' later step.
        Sql(Arregla_Sql(Sqlp), "", False, True)

        ' On SQL Server the key is a clustered primary key. Other engines get a unique index with
        ' the same name, so the uniqueness rule on the code column holds either way.
        If SqlServer Then
            Sql("ALTER TABLE CLRPRO WITH NOCHECK ADD CONSTRAINT [I_CLRPRO] PRIMARY KEY CLUSTERED (CODCLRPRO) ON [PRIMARY]", "", False, True)
        Else
            Sql("CREATE UNIQUE INDEX I_CLRPRO ON CLRPRO(CODCLRPRO)", "", False, True)
        End If

        ' Tab characters separate the column definitions; SQL treats them as ordinary whitespace.
        ' The table has a code, a description, an integer family and fifty optional VARCHAR(15)
        ' slots named C01 to C50.
        Sqlp = "CREATE TABLE ARTCLR(" & vbTab & _
                "CODARTCLR VARCHAR(10) NOT NULL," & vbTab & _
                "DESARTCLR VARCHAR(35)," & vbTab & _
                "FAMARTCLR INTEGER NOT NULL," & vbTab & _
                "C01ARTCLR VARCHAR(15) NULL," & vbTab & _
                "C02ARTCLR VARCHAR(15) NULL," & vbTab & _
                "C03ARTCLR VARCHAR(15) NULL," & vbTab & _
                "C04ARTCLR VARCHAR(15) NULL," & vbTab & _
                "C05ARTCLR VARCHAR(15) NULL," & vbTab & _
                "C06ARTCLR VARCHAR(15) NULL," & vbTab & _
                "C07ARTCLR VARCHAR(15) NULL," & vbTab & _
                "C08ARTCLR VARCHAR(15) NULL," & vbTab & _
                "C09ARTCLR VARCHAR(15) NULL," & vbTab & _
                "C10ARTCLR VARCHAR(15) NULL," & vbTab & _
                "C11ARTCLR VARCHAR(15) NULL," & vbTab & _
                "C12ARTCLR VARCHAR(15) NULL," & vbTab & _
                "C13ARTCLR VARCHAR(15) NULL," & vbTab & _
                "C14ARTCLR VARCHAR(15) NULL," & vbTab & _
                "C15ARTCLR VARCHAR(15) NULL," & vbTab & _
                "C16ARTCLR VARCHAR(15) NULL," & vbTab & _
                "C17ARTCLR VARCHAR(15) NULL," & vbTab & _
                "C18ARTCLR VARCHAR(15) NULL," & vbTab & _
                "C19ARTCLR VARCHAR(15) NULL," & vbTab & _
                "C20ARTCLR VARCHAR(15) NULL," & vbTab & _
                "C21ARTCLR VARCHAR(15) NULL," & vbTab & _
                "C22ARTCLR VARCHAR(15) NULL," & vbTab & _
                "C23ARTCLR VARCHAR(15) NULL," & vbTab & _
                "C24ARTCLR VARCHAR(15) NULL," & vbTab & _
                "C25ARTCLR VARCHAR(15) NULL," & vbTab & _
                "C26ARTCLR VARCHAR(15) NULL," & vbTab & _
                "C27ARTCLR VARCHAR(15) NULL," & vbTab & _
                "C28ARTCLR VARCHAR(15) NULL," & vbTab & _
                "C29ARTCLR VARCHAR(15) NULL," & vbTab & _
                "C30ARTCLR VARCHAR(15) NULL," & vbTab & _
                "C31ARTCLR VARCHAR(15) NULL," & vbTab & _
                "C32ARTCLR VARCHAR(15) NULL," & vbTab & _
                "C33ARTCLR VARCHAR(15) NULL," & vbTab & _
                "C34ARTCLR VARCHAR(15) NULL," & vbTab & _
                "C35ARTCLR VARCHAR(15) NULL," & vbTab & _
                "C36ARTCLR VARCHAR(15) NULL," & vbTab & _
                "C37ARTCLR VARCHAR(15) NULL," & vbTab & _
                "C38ARTCLR VARCHAR(15) NULL," & vbTab & _
                "C39ARTCLR VARCHAR(15) NULL," & vbTab & _
                "C40ARTCLR VARCHAR(15) NULL," & vbTab & _
                "C41ARTCLR VARCHAR(15) NULL," & vbTab & _
                "C42ARTCLR VARCHAR(15) NULL," & vbTab & _
                "C43ARTCLR VARCHAR(15) NULL," & vbTab & _
                "C44ARTCLR VARCHAR(15) NULL," & vbTab & _
                "C45ARTCLR VARCHAR(15) NULL," & vbTab & _
                "C46ARTCLR VARCHAR(15) NULL," & vbTab & _
                "C47ARTCLR VARCHAR(15) NULL," & vbTab & _
                "C48ARTCLR VARCHAR(15) NULL," & vbTab & _
                "C49ARTCLR VARCHAR(15) NULL," & vbTab & _
                "C50ARTCLR VARCHAR(15) NULL)"

        ' Same pattern as CLRPRO: create the table first, then add the key on CODARTCLR, which
        ' must exist before the key can reference it.
        Sql(Arregla_Sql(Sqlp), "", False, True)

        If SqlServer Then
            Sql("ALTER TABLE ARTCLR WITH NOCHECK ADD CONSTRAINT [I_ARTCLR] PRIMARY KEY CLUSTERED (CODARTCLR) ON [PRIMARY]", "", False, True)
        Else
            Sql("CREATE UNIQUE INDEX I_ARTCLR ON ARTCLR(CODARTCLR)", "", False, True)
        End If

        ' MiVersion is updated in memory first, so the next step in the sequence derives its own
        ' version from this new value.
        MiVersion = NewVer

        ' This overwrites the X marker written at the start, signalling that every statement of
        ' this step ran.
        Sql("UPDATE VERSION SET VER = '" & NewVer & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & NewVer & " actualizada"
        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Creates the header table CMOTC and the detail table DMOTC, then advances the version by one.
    ''' </summary>
    Sub Version_900_901()

        Dim NewVer As String
        Dim iVer As Integer

        iVer = Val(Mid(MiVersion, 3, 3)) + 1
        NewVer = Mid(MiVersion, 1, 2) & Format(iVer, "000")

        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & NewVer & "(" & Glo_Catalogo & ")", False)

        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NewVer & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next


        Dim Sqlp As String

        ' Header rows are identified by NUMCMOTC. FECCMOTC and ESTCMOTC are mandatory, and the
        ' remaining columns may be null.
        Sqlp = "CREATE TABLE CMOTC ( " & _
                "NUMCMOTC INTEGER NOT NULL, " & _
                "  ESTCMOTC CHAR(1) NOT NULL, EMPCMOTC CHAR(10), FECCMOTC DATE NOT NULL,     HORCMOTC DECIMAL,  " & _
                " NRECMOTC CHAR(20), SRECMOTC CHAR(20), OBSCMOTC TEXT )"

        Sql(Arregla_Sql(Sqlp), "", False, True)

        If SqlServer Then
            Sql("ALTER TABLE CMOTC WITH NOCHECK ADD CONSTRAINT [I_CMOTC] PRIMARY KEY CLUSTERED (NUMCMOTC) ON [PRIMARY]", "", False, True)
        Else
            Sql("CREATE UNIQUE INDEX I_CMOTC ON CMOTC(NUMCMOTC)", "", False, True)
        End If

        ' Detail rows carry a model, an optional colour, two required integers and twenty integer
        ' counters, C01 to C20. The counters default to 0, so inserts that omit them still satisfy
        ' NOT NULL.
        Sqlp = "CREATE TABLE DMOTC(" & vbTab & _
                "NUMDMOTC INTEGER NOT NULL," & vbTab & _
                "LINDMOTC INTEGER NOT NULL," & vbTab & _
                "MODDMOTC CHAR(15) NOT NULL," & vbTab & _
                "COLDMOTC CHAR(4) NULL," & vbTab & _
                "AORDMOTC INTEGER NOT NULL," & vbTab & _
                "ADEDMOTC INTEGER NOT NULL," & vbTab & _
                "C01DMOTC INTEGER NOT NULL DEFAULT 0," & vbTab & _
                "C02DMOTC INTEGER NOT NULL DEFAULT 0," & vbTab & _
                "C03DMOTC INTEGER NOT NULL DEFAULT 0," & vbTab & _
                "C04DMOTC INTEGER NOT NULL DEFAULT 0," & vbTab & _
                "C05DMOTC INTEGER NOT NULL DEFAULT 0," & vbTab & _
                "C06DMOTC INTEGER NOT NULL DEFAULT 0," & vbTab & _
                "C07DMOTC INTEGER NOT NULL DEFAULT 0," & vbTab & _
                "C08DMOTC INTEGER NOT NULL DEFAULT 0," & vbTab & _
                "C09DMOTC INTEGER NOT NULL DEFAULT 0," & vbTab & _
                "C10DMOTC INTEGER NOT NULL DEFAULT 0," & vbTab & _
                "C11DMOTC INTEGER NOT NULL DEFAULT 0," & vbTab & _
                "C12DMOTC INTEGER NOT NULL DEFAULT 0," & vbTab & _
                "C13DMOTC INTEGER NOT NULL DEFAULT 0," & vbTab & _
                "C14DMOTC INTEGER NOT NULL DEFAULT 0," & vbTab & _
                "C15DMOTC INTEGER NOT NULL DEFAULT 0," & vbTab & _
                "C16DMOTC INTEGER NOT NULL DEFAULT 0," & vbTab & _
                "C17DMOTC INTEGER NOT NULL DEFAULT 0," & vbTab & _
                "C18DMOTC INTEGER NOT NULL DEFAULT 0," & vbTab & _
                "C19DMOTC INTEGER NOT NULL DEFAULT 0," & vbTab & _
                "C20DMOTC INTEGER NOT NULL DEFAULT 0)"


        Sql(Arregla_Sql(Sqlp), "", False, True)

        If SqlServer Then
            ' The key is composite, so one NUMDMOTC value can have many rows as long as each has a
            ' different LINDMOTC.
            Sql("ALTER TABLE DMOTC WITH NOCHECK ADD CONSTRAINT [I_DMOTC] PRIMARY KEY CLUSTERED (NUMDMOTC,LINDMOTC) ON [PRIMARY]", "", False, True)
        Else
            ' Non-SQL-Server engines get the same two-column uniqueness through a unique index.
            Sql("CREATE UNIQUE INDEX I_DMOTC ON DMOTC(NUMDMOTC,LINDMOTC)", "", False, True)
        End If

        MiVersion = NewVer

        Sql("UPDATE VERSION SET VER = '" & NewVer & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & NewVer & " actualizada"
        Application.DoEvents()

    End Sub


    ''' <summary>
    ''' Adds two VARCHAR(150) columns to ETIEAN. Existing rows get null in both.
    ''' </summary>
    Sub Version_899_900()

        Dim NewVer As String
        Dim iVer As Integer

        iVer = Val(Mid(MiVersion, 3, 3)) + 1
        NewVer = Mid(MiVersion, 1, 2) & Format(iVer, "000")

        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & NewVer & "(" & Glo_Catalogo & ")", False)

        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NewVer & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next

        ' The two ALTERs are independent. If Iniciando7 is set and one fails, for example because
        ' the column already exists, the other still runs.
        Sql(Arregla_Sql("ALTER TABLE ETIEAN ADD EAN128AI VARCHAR(150)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE ETIEAN ADD EAN128AT VARCHAR(150)"), "", False, True)

        MiVersion = NewVer

        Sql("UPDATE VERSION SET VER = '" & NewVer & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & NewVer & " actualizada"
        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Adds a two-character RUTDIE column to DIE and an equivalent RUTDIP column to DIP, then
    ''' advances the version.
    ''' </summary>
    Sub Version_898_899()

        Dim NewVer As String
        Dim iVer As Integer

        iVer = Val(Mid(MiVersion, 3, 3)) + 1
        NewVer = Mid(MiVersion, 1, 2) & Format(iVer, "000")

        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & NewVer & "(" & Glo_Catalogo & ")", False)

        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NewVer & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next

        Sql(Arregla_Sql("ALTER TABLE DIE ADD RUTDIE CHAR(2)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE DIP ADD RUTDIP CHAR(2)"), "", False, True)

        MiVersion = NewVer

        Sql("UPDATE VERSION SET VER = '" & NewVer & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & NewVer & " actualizada"
        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Widens CLACAR in CAR and CLACPR in CPR to VARCHAR(35) using ALTER COLUMN.
    ''' </summary>
    Sub Version_897_898()

        Dim NewVer As String
        Dim iVer As Integer

        iVer = Val(Mid(MiVersion, 3, 3)) + 1
        NewVer = Mid(MiVersion, 1, 2) & Format(iVer, "000")

        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & NewVer & "(" & Glo_Catalogo & ")", False)

        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NewVer & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next

        ' Data that already fits the new length is kept. If the ALTER fails and Iniciando7 is set,
        ' the version still advances without the change.
        Sql(Arregla_Sql("ALTER TABLE CAR ALTER COLUMN CLACAR VARCHAR(35)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE CPR ALTER COLUMN CLACPR VARCHAR(35)"), "", False, True)

        MiVersion = NewVer

        Sql("UPDATE VERSION SET VER = '" & NewVer & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & NewVer & " actualizada"
        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Creates table WEVE, keyed on CODWEVE, and advances the version.
    ''' </summary>
    Sub Version_896_897()

        Dim NewVer As String
        Dim iVer As Integer

        iVer = Val(Mid(MiVersion, 3, 3)) + 1
        NewVer = Mid(MiVersion, 1, 2) & Format(iVer, "000")

        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & NewVer & "(" & Glo_Catalogo & ")", False)

        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NewVer & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next

        Dim Sqlp As String

        ' CODWEVE, ESTWEVE, FECWEVE and HORWEVE are required. The remaining fields, including the
        ' two VARCHAR(300) text columns and the IMPWEVE amount, are optional.
        Sqlp = "CREATE TABLE WEVE ( " & _
                "CODWEVE INT NOT NULL ,  " &
                "ESTWEVE CHAR(1) NOT NULL , " &
                " FECWEVE DATE NOT NULL , " &
                " HORWEVE DECIMAL NOT NULL , " &
                " DOCGENWEVE VARCHAR(20) ,  " &
                "CPTWEVE VARCHAR(5) ,  " &
                "COPWEVE INTEGER , " &
                " CUEDWEVE VARCHAR(10) ,  " &
                "CUEHWEVE VARCHAR(10) , " &
                " OBSWEVE VARCHAR(300) , " &
                " IMPWEVE DECIMAL ,  " &
                "DATOSWEVE VARCHAR(300)  " &
                ") "

        Sql(Arregla_Sql(Sqlp), "", False, True)

        If SqlServer Then
            ' This step writes its identifiers in square brackets, which is SQL Server's quoting
            ' syntax. The other branch uses the same bracketed names for a unique index.
            Sql("ALTER TABLE [WEVE] WITH NOCHECK ADD CONSTRAINT [I_WEVE] PRIMARY KEY CLUSTERED ([CODWEVE]) ON [PRIMARY]", "", False, True)
        Else
            Sql("CREATE UNIQUE INDEX [I_WEVE] ON [WEVE]([CODWEVE])", "", False, True)
        End If

        MiVersion = NewVer

        Sql("UPDATE VERSION SET VER = '" & NewVer & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & NewVer & " actualizada"
        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Adds two DECIMAL columns, MINCLIART and MINPROART, to ART. Existing rows start with null.
    ''' </summary>
    Sub Version_895_896()

        Dim NewVer As String
        Dim iVer As Integer

        iVer = Val(Mid(MiVersion, 3, 3)) + 1
        NewVer = Mid(MiVersion, 1, 2) & Format(iVer, "000")

        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & NewVer & "(" & Glo_Catalogo & ")", False)

        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NewVer & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next

        Sql(Arregla_Sql("ALTER TABLE ART ADD MINCLIART DECIMAL"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE ART ADD MINPROART DECIMAL"), "", False, True)

        MiVersion = NewVer

        Sql("UPDATE VERSION SET VER = '" & NewVer & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & NewVer & " actualizada"
        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Adds MOTCDPTC to CDPTC and converts MODDDPTCS in DDPTCS to a non-null VARCHAR(15), trimming
    ''' the stored values.
    ''' </summary>
    Sub Version_894_895()

        Dim NewVer As String
        Dim iVer As Integer

        iVer = Val(Mid(MiVersion, 3, 3)) + 1
        NewVer = Mid(MiVersion, 1, 2) & Format(iVer, "000")

        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & NewVer & "(" & Glo_Catalogo & ")", False)

        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NewVer & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next

        Sql(Arregla_Sql("ALTER TABLE CDPTC ADD MOTCDPTC CHAR(15)"), "", False, True)
        ' NOT NULL is part of the new definition, so this ALTER can only succeed if no existing
        ' row has a null MODDDPTCS.
        Sql(Arregla_Sql("ALTER TABLE DDPTCS ALTER COLUMN MODDDPTCS VARCHAR(15) NOT NULL"), "", False, True)
        ' After the type change, existing values may still hold trailing blanks. This strips them,
        ' so that equal model codes compare equal regardless of how they were first stored.
        Sql(Arregla_Sql("UPDATE DDPTCS SET MODDDPTCS = RTrim$(MODDDPTCS)"), "", False, True)

        MiVersion = NewVer

        Sql("UPDATE VERSION SET VER = '" & NewVer & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & NewVer & " actualizada"
        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Converts MODDDPTC in DDPTC to a non-null VARCHAR(15). On SQL Server it rebuilds the index
    ''' that covers that column around the change.
    ''' </summary>
    Sub Version_893_894()

        Dim NewVer As String
        Dim iVer As Integer

        iVer = Val(Mid(MiVersion, 3, 3)) + 1
        NewVer = Mid(MiVersion, 1, 2) & Format(iVer, "000")

        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & NewVer & "(" & Glo_Catalogo & ")", False)

        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NewVer & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next

        ' SQL Server will not alter a column that an index depends on. The index on MODDDPTC and
        ' COLDDPTC is therefore dropped first, and only on that engine.
        If SqlServer Then Sql(Arregla_Sql("DROP INDEX [DDPTC].[I_DDPTC_MODCOL]"), "", False, True)

        ' The ALTER has to come after the DROP. Any existing nulls in MODDDPTC would make the NOT
        ' NULL conversion fail.
        Sql(Arregla_Sql("ALTER TABLE DDPTC ALTER COLUMN MODDDPTC VARCHAR(15) NOT NULL"), "", False, True)
        ' Trailing blanks are removed from the existing values, the same way as in the DDPTCS
        ' step.
        Sql(Arregla_Sql("UPDATE DDPTC SET MODDDPTC = RTrim$(MODDDPTC)"), "", False, True)
        ' The index is rebuilt over the same two columns, now on the converted type. It is
        ' recreated only where it was dropped.
        If SqlServer Then Sql(Arregla_Sql("CREATE INDEX I_DDPTC_MODCOL ON DDPTC(MODDDPTC,COLDDPTC)"), "", False, True)

        MiVersion = NewVer

        Sql("UPDATE VERSION SET VER = '" & NewVer & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & NewVer & " actualizada"
        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Adds a single-character IMACATART column to ART and advances the version.
    ''' </summary>
    Sub Version_892_893()

        Dim NewVer As String
        Dim iVer As Integer

        iVer = Val(Mid(MiVersion, 3, 3)) + 1
        NewVer = Mid(MiVersion, 1, 2) & Format(iVer, "000")

        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & NewVer & "(" & Glo_Catalogo & ")", False)

        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NewVer & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next

        ' This is the step's only schema change. With Iniciando7 set, a failure here does not stop
        ' the version from being recorded as upgraded.
        Sql(Arregla_Sql("ALTER TABLE ART ADD IMACATART CHAR(1)"), "", False, True)

        ' Setting MiVersion and then VERSION to NewVer finishes the step, replacing the X marker
        ' written at the start.
        MiVersion = NewVer

        Sql("UPDATE VERSION SET VER = '" & NewVer & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & NewVer & " actualizada"
        Application.DoEvents()

    End Sub

End Class
