' Each method here is one database schema upgrade step that moves the stored version number up by
' one. A step derives the next version from MiVersion and writes an X-prefixed copy of the current
' number to the VERSION table. It then shows progress on the Abriendo label, runs its DDL through
' Datos.Sql, sets MiVersion and stores the new number. Because each method reads MiVersion and
' leaves it advanced, calling them in ascending order applies the steps one after another. When
' Iniciando7 is set, a failing statement is skipped instead of raising, so the remaining
' statements and the version write still run.
Imports System.Data.SqlClient
Imports System.Math

Partial Public Class FR_INICIO
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Adds a DECIMAL column PESDEVE to DEVE, using the same framing as every other step: derive
    ''' the number, mark the stored version, run the DDL, then store the new number.
    ''' </summary>
    Public Sub Version_881_882()
        Dim NVer As String
        Dim NumeroMio As Integer
        ' Characters 3 to 5 of MiVersion are read as the numeric part and incremented. For
        ' example, "AB881" gives 881 + 1 = 882. A non-numeric slice makes Val return 0, so the
        ' result is 1. From 999 the result is 1000.
        NumeroMio = Val(Mid(MiVersion, 3, 3)) + 1
        ' The first two characters are kept and the number is padded to at least three digits, so
        ' 882 gives "AB882" and 7 gives "007". A result of 1000 keeps all four digits, which makes
        ' the new string one character longer than the old one.
        NVer = Mid(MiVersion, 1, 2) & Format(NumeroMio, "000")
        ' This runs before any schema change and stores the current number with an X in front. The
        ' plain new number is written only at the end, so a run that stops in between leaves the
        ' X-marked value in VERSION.
        Datos.Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & NVer & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NVer & ". Espere..."
        ' The wait cursor and DoEvents let the label text repaint before the database statements
        ' hold the UI thread.
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        ' The error handler is switched on only when Iniciando7 is true. A failing statement, such
        ' as adding a column that already exists, is then skipped and execution continues with the
        ' next line. Without it, an error raised by Datos.Sql leaves the method before the final
        ' version write.
        If Iniciando7 Then
            On Error Resume Next
        End If
        Dim SqlMio As String
        ' Table DDL passes through Arregla_Sql before execution, while the VERSION updates are
        ' sent exactly as built.
        SqlMio = Arregla_Sql("ALTER TABLE DEVE ADD PESDEVE DECIMAL")
        Datos.Sql(SqlMio, "", False, True)
        ' MiVersion is advanced before the final write so the next step derives its number from
        ' this one. Nothing here checks that the starting value matches the step named in the
        ' method; the result is always the current number plus one.
        MiVersion = NVer
        ' This overwrites the X-marked value. Under Resume Next it runs even if the DDL above
        ' failed.
        Datos.Sql("UPDATE VERSION SET VER = '" & NVer & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & NVer & " actualizada"
        Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Adds ten CHAR(4) columns, C01DIEMODE through C10DIEMODE, to DIEMODE.
    ''' </summary>
    Public Sub Version_880_881()
        Dim NVer As String
        Dim NumeroMio As Integer
        NumeroMio = Val(Mid(MiVersion, 3, 3)) + 1
        NVer = Mid(MiVersion, 1, 2) & Format(NumeroMio, "000")
        Datos.Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & NVer & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NVer & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then
            On Error Resume Next
        End If
        Dim SqlMio As String
        ' Each column is added in its own statement, so under Resume Next one ALTER that fails
        ' does not prevent the others from being attempted.
        SqlMio = Arregla_Sql("ALTER TABLE DIEMODE ADD C01DIEMODE CHAR(4)")
        Datos.Sql(SqlMio, "", False, True)
        SqlMio = Arregla_Sql("ALTER TABLE DIEMODE ADD C02DIEMODE CHAR(4)")
        Datos.Sql(SqlMio, "", False, True)
        SqlMio = Arregla_Sql("ALTER TABLE DIEMODE ADD C03DIEMODE CHAR(4)")
        Datos.Sql(SqlMio, "", False, True)
        SqlMio = Arregla_Sql("ALTER TABLE DIEMODE ADD C04DIEMODE CHAR(4)")
        Datos.Sql(SqlMio, "", False, True)
        SqlMio = Arregla_Sql("ALTER TABLE DIEMODE ADD C05DIEMODE CHAR(4)")
        Datos.Sql(SqlMio, "", False, True)
        SqlMio = Arregla_Sql("ALTER TABLE DIEMODE ADD C06DIEMODE CHAR(4)")
        Datos.Sql(SqlMio, "", False, True)
        SqlMio = Arregla_Sql("ALTER TABLE DIEMODE ADD C07DIEMODE CHAR(4)")
        Datos.Sql(SqlMio, "", False, True)
        SqlMio = Arregla_Sql("ALTER TABLE DIEMODE ADD C08DIEMODE CHAR(4)")
        Datos.Sql(SqlMio, "", False, True)
        SqlMio = Arregla_Sql("ALTER TABLE DIEMODE ADD C09DIEMODE CHAR(4)")
        Datos.Sql(SqlMio, "", False, True)
        SqlMio = Arregla_Sql("ALTER TABLE DIEMODE ADD C10DIEMODE CHAR(4)")
        Datos.Sql(SqlMio, "", False, True)
        MiVersion = NVer
        ' Reached only after all ten ALTER statements have been attempted, or after all ten
        ' succeeded when no error handler is active.
        Datos.Sql("UPDATE VERSION SET VER = '" & NVer & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & NVer & " actualizada"
        Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Adds a three-character SERBLQ column to BLQ.
    ''' </summary>
    Public Sub Version_879_880()
        Dim NVer As String
        Dim NumeroMio As Integer
        NumeroMio = Val(Mid(MiVersion, 3, 3)) + 1
        NVer = Mid(MiVersion, 1, 2) & Format(NumeroMio, "000")
        Datos.Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & NVer & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NVer & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then
            On Error Resume Next
        End If
        Dim SqlMio As String
        SqlMio = Arregla_Sql("ALTER TABLE BLQ ADD SERBLQ CHAR(3)")
        Datos.Sql(SqlMio, "", False, True)
        MiVersion = NVer
        Datos.Sql("UPDATE VERSION SET VER = '" & NVer & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & NVer & " actualizada"
        Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Adds three CHAR(25) columns to MODE: CO13MODE, CO23MODE and CO33MODE.
    ''' </summary>
    Public Sub Version_878_879()
        Dim NVer As String
        Dim NumeroMio As Integer
        NumeroMio = Val(Mid(MiVersion, 3, 3)) + 1
        NVer = Mid(MiVersion, 1, 2) & Format(NumeroMio, "000")
        Datos.Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & NVer & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NVer & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then
            On Error Resume Next
        End If
        Dim SqlMio As String
        ' The three columns are issued separately, in this order, each as its own ALTER.
        SqlMio = Arregla_Sql("ALTER TABLE MODE ADD CO13MODE CHAR(25)")
        Datos.Sql(SqlMio, "", False, True)
        SqlMio = Arregla_Sql("ALTER TABLE MODE ADD CO23MODE CHAR(25)")
        Datos.Sql(SqlMio, "", False, True)
        SqlMio = Arregla_Sql("ALTER TABLE MODE ADD CO33MODE CHAR(25)")
        Datos.Sql(SqlMio, "", False, True)
        MiVersion = NVer
        Datos.Sql("UPDATE VERSION SET VER = '" & NVer & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & NVer & " actualizada"
        Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Adds a VARCHAR(30) column SREMODE to MODE.
    ''' </summary>
    Public Sub Version_877_878()
        Dim NVer As String
        Dim NumeroMio As Integer
        NumeroMio = Val(Mid(MiVersion, 3, 3)) + 1
        NVer = Mid(MiVersion, 1, 2) & Format(NumeroMio, "000")
        Datos.Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & NVer & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NVer & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then
            On Error Resume Next
        End If
        Dim SqlMio As String
        SqlMio = Arregla_Sql("ALTER TABLE MODE ADD SREMODE VARCHAR(30)")
        Datos.Sql(SqlMio, "", False, True)
        MiVersion = NVer
        Datos.Sql("UPDATE VERSION SET VER = '" & NVer & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & NVer & " actualizada"
        Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Adds a VARCHAR(15) column MODEANMODE to MODE.
    ''' </summary>
    Public Sub Version_876_877()
        Dim NVer As String
        Dim NumeroMio As Integer
        NumeroMio = Val(Mid(MiVersion, 3, 3)) + 1
        NVer = Mid(MiVersion, 1, 2) & Format(NumeroMio, "000")
        Datos.Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & NVer & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NVer & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then
            On Error Resume Next
        End If
        Dim SqlMio As String
        SqlMio = Arregla_Sql("ALTER TABLE MODE ADD MODEANMODE VARCHAR(15)")
        Datos.Sql(SqlMio, "", False, True)
        MiVersion = NVer
        Datos.Sql("UPDATE VERSION SET VER = '" & NVer & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & NVer & " actualizada"
        Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Adds MARGENDES to DES, rebuilds the VI_CES_DES view over CES and DES, and creates table DF5
    ''' with its four-column key.
    ''' </summary>
    Public Sub Version_875_876()
        Dim NVer As String
        Dim NumeroMio As Integer
        NumeroMio = Val(Mid(MiVersion, 3, 3)) + 1
        NVer = Mid(MiVersion, 1, 2) & Format(NumeroMio, "000")
        Datos.Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & NVer & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NVer & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then
            On Error Resume Next
        End If
        Dim SqlMio As String
        SqlMio = Arregla_Sql("ALTER TABLE DES ADD MARGENDES DECIMAL")
        Datos.Sql(SqlMio, "", False, True)
        ' The view is dropped first, checked through SYSOBJECTS, because CREATE VIEW fails when
        ' the name already exists. These two statements skip Arregla_Sql and are sent the same way
        ' whatever SqlServer holds.
        Datos.Sql("IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = 'VI_CES_DES' AND TYPE = 'V') DROP VIEW VI_CES_DES", "", False, True)
        ' SELECT * is expanded when the view is created, so it includes the MARGENDES column added
        ' just above. The inner join keeps only CES rows whose ARTCES has a matching ARTDES.
        Datos.Sql("CREATE VIEW VI_CES_DES AS SELECT * FROM CES INNER JOIN DES ON CES.ARTCES = DES.ARTDES ", "", False, True)
        ' Every DF5 column except DESDF5 is NOT NULL, so rows written later must supply values for
        ' all the others.
        SqlMio = Arregla_Sql("CREATE TABLE DF5 ( DOCDF5 CHAR(3) NOT NULL ,  TIPDF5 CHAR(1) NOT NULL ,  CFADF5 INTEGER NOT NULL ,  LINDF5 INTEGER NOT NULL ,  FECDF5 DATE NOT NULL ,  HORDF5 DECIMAL NOT NULL ,  USUDF5 CHAR(10) NOT NULL ,  CODDF5 VARCHAR(15) NOT NULL ,  DESDF5 VARCHAR(65) ,  ALMDF5 INTEGER NOT NULL ,  LOTDF5 VARCHAR(20) NOT NULL ,  CANDF5 DECIMAL NOT NULL  ,  PESDF5 DECIMAL NOT NULL )")
        Datos.Sql(SqlMio, "", False, True)
        ' On SQL Server the key is a clustered primary key. Otherwise a unique index over the same
        ' four columns enforces that no two rows share DOCDF5, TIPDF5, CFADF5 and LINDF5 together.
        ' The key is added after the table because it needs the table to exist.
        If SqlServer Then
            Datos.Sql("ALTER TABLE [DF5] WITH NOCHECK ADD CONSTRAINT [I_DF5] PRIMARY KEY CLUSTERED ([DOCDF5],[TIPDF5],[CFADF5],[LINDF5]) ON [PRIMARY]", "", False, True)
        Else
            Datos.Sql("CREATE UNIQUE INDEX [I_DF5] ON [DF5]([DOCDF5],[TIPDF5],[CFADF5],[LINDF5])", "", False, True)
        End If
        MiVersion = NVer
        Datos.Sql("UPDATE VERSION SET VER = '" & NVer & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & NVer & " actualizada"
        Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Creates table ETXTC keyed on CODETXTC and adds four VARCHAR(50) columns to MODE.
    ''' </summary>
    Public Sub Version_874_875()
        Dim NVer As String
        Dim NumeroMio As Integer
        NumeroMio = Val(Mid(MiVersion, 3, 3)) + 1
        NVer = Mid(MiVersion, 1, 2) & Format(NumeroMio, "000")
        Datos.Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & NVer & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NVer & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then
            On Error Resume Next
        End If
        Dim SqlMio As String
        ' The twenty integer columns C01ETXTC to C20ETXTC are NOT NULL, while the SCORTETXTC,
        ' NCORTETXTC, LCORTETXTC and TEXETXTC fields may be left empty.
        SqlMio = Arregla_Sql("CREATE TABLE ETXTC ( CODETXTC INT NOT NULL ,  MODETXTC VARCHAR(15) NOT NULL ,  COLETXTC CHAR(4) NOT NULL ,  C01ETXTC INTEGER NOT NULL ,  C02ETXTC INTEGER NOT NULL ,  C03ETXTC INTEGER NOT NULL ,  C04ETXTC INTEGER NOT NULL ,  C05ETXTC INTEGER NOT NULL ,  C06ETXTC INTEGER NOT NULL ,  C07ETXTC INTEGER NOT NULL ,  C08ETXTC INTEGER NOT NULL ,  C09ETXTC INTEGER NOT NULL ,  C10ETXTC INTEGER NOT NULL ,  C11ETXTC INTEGER NOT NULL ,  C12ETXTC INTEGER NOT NULL ,  C13ETXTC INTEGER NOT NULL ,  C14ETXTC INTEGER NOT NULL ,  C15ETXTC INTEGER NOT NULL ,  C16ETXTC INTEGER NOT NULL ,  C17ETXTC INTEGER NOT NULL ,  C18ETXTC INTEGER NOT NULL ,  C19ETXTC INTEGER NOT NULL ,  C20ETXTC INTEGER NOT NULL ,  SCORTETXTC CHAR(3) ,  NCORTETXTC INTEGER ,  LCORTETXTC INTEGER ,  TEXETXTC VARCHAR(65)   ) ")
        Datos.Sql(SqlMio, "", False, True)
        ' This branches the same way as the DF5 key: a clustered primary key on SQL Server, or a
        ' unique index with the same name otherwise.
        If SqlServer Then
            Datos.Sql("ALTER TABLE [ETXTC] WITH NOCHECK ADD CONSTRAINT [I_ETXTC] PRIMARY KEY CLUSTERED ([CODETXTC]) ON [PRIMARY]", "", False, True)
        Else
            Datos.Sql("CREATE UNIQUE INDEX [I_ETXTC] ON [ETXTC]([CODETXTC])", "", False, True)
        End If
        ' The MODE columns are added after ETXTC is created. Under Resume Next a failure in table
        ' creation does not stop them.
        SqlMio = Arregla_Sql("ALTER TABLE MODE ADD ETCOM1MODE VARCHAR(50)")
        Datos.Sql(SqlMio, "", False, True)
        SqlMio = Arregla_Sql("ALTER TABLE MODE ADD ETCOM2MODE VARCHAR(50)")
        Datos.Sql(SqlMio, "", False, True)
        SqlMio = Arregla_Sql("ALTER TABLE MODE ADD ETCOM3MODE VARCHAR(50)")
        Datos.Sql(SqlMio, "", False, True)
        SqlMio = Arregla_Sql("ALTER TABLE MODE ADD ETCAR1MODE VARCHAR(50)")
        Datos.Sql(SqlMio, "", False, True)
        MiVersion = NVer
        Datos.Sql("UPDATE VERSION SET VER = '" & NVer & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & NVer & " actualizada"
        Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Adds two DECIMAL columns, ENTCDCTC and PAGCDCTC, to CDCTC.
    ''' </summary>
    Public Sub Version_873_874()
        Dim NVer As String
        Dim NumeroMio As Integer
        NumeroMio = Val(Mid(MiVersion, 3, 3)) + 1
        NVer = Mid(MiVersion, 1, 2) & Format(NumeroMio, "000")
        Datos.Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & NVer & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NVer & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then
            On Error Resume Next
        End If
        Dim SqlMio As String
        SqlMio = Arregla_Sql("ALTER TABLE CDCTC ADD ENTCDCTC DECIMAL")
        Datos.Sql(SqlMio, "", False, True)
        SqlMio = Arregla_Sql("ALTER TABLE CDCTC ADD PAGCDCTC DECIMAL")
        Datos.Sql(SqlMio, "", False, True)
        MiVersion = NVer
        Datos.Sql("UPDATE VERSION SET VER = '" & NVer & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & NVer & " actualizada"
        Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Creates table ARC, keyed on CODARC, which holds up to three binary payloads with their names
    ''' and extensions plus a text field.
    ''' </summary>
    Public Sub Version_872_873()
        Dim NVer As String
        Dim NumeroMio As Integer
        NumeroMio = Val(Mid(MiVersion, 3, 3)) + 1
        NVer = Mid(MiVersion, 1, 2) & Format(NumeroMio, "000")
        Datos.Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & NVer & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NVer & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then
            On Error Resume Next
        End If
        Dim SqlMio As String
        ' Each of ARCARC, ARC1ARC and ARC2ARC is varbinary(max) with its own NOMARC and EXTARC
        ' columns. Only CODARC, FICARC, CLVARC and FECARC are NOT NULL.
        SqlMio = Arregla_Sql("CREATE TABLE [ARC]([CODARC] [int] NOT NULL,[FICARC] [varchar](6) NOT NULL,[CLVARC] [varchar](25) NOT NULL,[ARCARC] [varbinary](max) NULL,[NOMARCARC] [varchar](150) NULL,[EXTARCARC] [varchar](10) NULL,[TXTARC] [text] NULL,[FECARC] [smalldatetime] NOT NULL,[DOCARC] [char](3) NULL,[TIPARC] [char](1) NULL,[NUMARC] [int] NULL,[FORARC] [char](20) NULL,[OBSARC] [char](200) NULL,[ARC1ARC] [varbinary](max) NULL,[NOMARC1ARC] [varchar](150) NULL,[EXTARC1ARC] [varchar](10) NULL,[ARC2ARC] [varbinary](max) NULL,[NOMARC2ARC] [varchar](150) NULL,[EXTARC2ARC] [varchar](10) NULL)")
        Datos.Sql(SqlMio, "", False, True)
        ' The CODARC key is added after the table exists, as a clustered primary key on SQL Server
        ' or a unique index otherwise.
        If SqlServer Then
            Datos.Sql("ALTER TABLE [ARC] WITH NOCHECK ADD CONSTRAINT [I_ARC] PRIMARY KEY CLUSTERED ([CODARC]) ON [PRIMARY]", "", False, True)
        Else
            Datos.Sql("CREATE UNIQUE INDEX [I_ARC] ON [ARC]([CODARC])", "", False, True)
        End If
        MiVersion = NVer
        Datos.Sql("UPDATE VERSION SET VER = '" & NVer & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & NVer & " actualizada"
        Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Adds an INTEGER column CODPROCCO to CCO.
    ''' </summary>
    Public Sub Version_871_872()
        Dim NVer As String
        Dim NumeroMio As Integer
        NumeroMio = Val(Mid(MiVersion, 3, 3)) + 1
        NVer = Mid(MiVersion, 1, 2) & Format(NumeroMio, "000")
        Datos.Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & NVer & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NVer & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then
            On Error Resume Next
        End If
        Dim SqlMio As String
        SqlMio = Arregla_Sql("ALTER TABLE CCO ADD CODPROCCO INTEGER")
        Datos.Sql(SqlMio, "", False, True)
        ' As in every step, the in-memory version moves forward before the stored one is updated,
        ' so the two agree only after the next line succeeds.
        MiVersion = NVer
        Datos.Sql("UPDATE VERSION SET VER = '" & NVer & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & NVer & " actualizada"
        Application.DoEvents()
    End Sub
End Class
