' Upgrades the database schema one version step per routine, each routine building the next
' version string from MiVersion and then changing tables, columns, keys or defaults. Every routine
' follows the same sequence: it marks the VERSION row with an X prefix, shows progress on the
' Abriendo label, runs its statements through Sql, then stores the new number in MiVersion and in
' VERSION. Because each step derives its target from the current MiVersion, the steps only give
' the right numbers when run in ascending order. The SqlServer flag picks between engine-specific
' statements, and Iniciando7 decides whether statement errors are skipped.
Imports CrystalDecisions.CrystalReports.Engine
Imports System.Data.OleDb
Imports System.Net.Mail
Imports MailKit.Net.Smtp
Imports MimeKit
Imports System.Management
Imports System.Math
Imports System.ServiceProcess
Imports System.Data.SqlClient

Partial Public Class FR_INICIO
    Inherits System.Windows.Forms.Form

#Region "Actualiza Versiones"


    ''' <summary>
    ''' Adds paired DECIMAL columns to OPE and a VARCHAR(5) column to OPE, CCO and DCO, then binds a
    ''' zero default to four DHO columns on SQL Server.
    ''' </summary>
    Sub Version_864_865()

        Dim NVer As String
        Dim wNumVer As Integer

        ' Takes characters 3 to 5 of the version string and adds one, so a value such as AB864
        ' gives 864 + 1 = 865 and NVer = AB865. A non-numeric slice makes Val return 0, giving
        ' 001, and 999 formats as 1000, which makes the string one character longer.
        wNumVer = Val(Mid(MiVersion, 3, 3)) + 1
        NVer = Mid(MiVersion, 1, 2) & Format(wNumVer, "000")
        ' The X prefix stays in VERSION if the routine stops before the final update, so an
        ' unfinished upgrade remains visible in the table.
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")

        Depura("Actualizando versión " & MiVersion & " a " & NVer & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NVer & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        ' With Iniciando7 set, a failing statement (for example a column that already exists) is
        ' passed over and the routine still reaches the version update. Without it, an error
        ' leaves the routine early with the X marker still in place.
        If Iniciando7 Then On Error Resume Next

        ' Forty-two columns are added in 21 pairs: seven suffix letters (L, M, X, J, V, S, D),
        ' each with the HOE/HOF, HIAL/HFAL and HICO/HFCO prefixes.
        Sql(Arregla_Sql("ALTER TABLE OPE ADD HOELOPE DECIMAL"))
        Sql(Arregla_Sql("ALTER TABLE OPE ADD HOFLOPE DECIMAL"))

        Sql(Arregla_Sql("ALTER TABLE OPE ADD HIALLOPE DECIMAL"))
        Sql(Arregla_Sql("ALTER TABLE OPE ADD HFALLOPE DECIMAL"))

        Sql(Arregla_Sql("ALTER TABLE OPE ADD HICOLOPE DECIMAL"))
        Sql(Arregla_Sql("ALTER TABLE OPE ADD HFCOLOPE DECIMAL"))

        Sql(Arregla_Sql("ALTER TABLE OPE ADD HOEMOPE DECIMAL"))
        Sql(Arregla_Sql("ALTER TABLE OPE ADD HOFMOPE DECIMAL"))

        Sql(Arregla_Sql("ALTER TABLE OPE ADD HIALMOPE DECIMAL"))
        Sql(Arregla_Sql("ALTER TABLE OPE ADD HFALMOPE DECIMAL"))

        Sql(Arregla_Sql("ALTER TABLE OPE ADD HICOMOPE DECIMAL"))
        Sql(Arregla_Sql("ALTER TABLE OPE ADD HFCOMOPE DECIMAL"))

        Sql(Arregla_Sql("ALTER TABLE OPE ADD HOEXOPE DECIMAL"))
        Sql(Arregla_Sql("ALTER TABLE OPE ADD HOFXOPE DECIMAL"))

        Sql(Arregla_Sql("ALTER TABLE OPE ADD HIALXOPE DECIMAL"))
        Sql(Arregla_Sql("ALTER TABLE OPE ADD HFALXOPE DECIMAL"))

        Sql(Arregla_Sql("ALTER TABLE OPE ADD HICOXOPE DECIMAL"))
        Sql(Arregla_Sql("ALTER TABLE OPE ADD HFCOXOPE DECIMAL"))

        Sql(Arregla_Sql("ALTER TABLE OPE ADD HOEJOPE DECIMAL"))
        Sql(Arregla_Sql("ALTER TABLE OPE ADD HOFJOPE DECIMAL"))

        Sql(Arregla_Sql("ALTER TABLE OPE ADD HIALJOPE DECIMAL"))
        Sql(Arregla_Sql("ALTER TABLE OPE ADD HFALJOPE DECIMAL"))

        Sql(Arregla_Sql("ALTER TABLE OPE ADD HICOJOPE DECIMAL"))
        Sql(Arregla_Sql("ALTER TABLE OPE ADD HFCOJOPE DECIMAL"))

        Sql(Arregla_Sql("ALTER TABLE OPE ADD HOEVOPE DECIMAL"))
        Sql(Arregla_Sql("ALTER TABLE OPE ADD HOFVOPE DECIMAL"))

        Sql(Arregla_Sql("ALTER TABLE OPE ADD HIALVOPE DECIMAL"))
        Sql(Arregla_Sql("ALTER TABLE OPE ADD HFALVOPE DECIMAL"))

        Sql(Arregla_Sql("ALTER TABLE OPE ADD HICOVOPE DECIMAL"))
        Sql(Arregla_Sql("ALTER TABLE OPE ADD HFCOVOPE DECIMAL"))

        Sql(Arregla_Sql("ALTER TABLE OPE ADD HOESOPE DECIMAL"))
        Sql(Arregla_Sql("ALTER TABLE OPE ADD HOFSOPE DECIMAL"))

        Sql(Arregla_Sql("ALTER TABLE OPE ADD HIALSOPE DECIMAL"))
        Sql(Arregla_Sql("ALTER TABLE OPE ADD HFALSOPE DECIMAL"))

        Sql(Arregla_Sql("ALTER TABLE OPE ADD HICOSOPE DECIMAL"))
        Sql(Arregla_Sql("ALTER TABLE OPE ADD HFCOSOPE DECIMAL"))

        Sql(Arregla_Sql("ALTER TABLE OPE ADD HOEDOPE DECIMAL"))
        Sql(Arregla_Sql("ALTER TABLE OPE ADD HOFDOPE DECIMAL"))

        Sql(Arregla_Sql("ALTER TABLE OPE ADD HIALDOPE DECIMAL"))
        Sql(Arregla_Sql("ALTER TABLE OPE ADD HFALDOPE DECIMAL"))

        Sql(Arregla_Sql("ALTER TABLE OPE ADD HICODOPE DECIMAL"))
        Sql(Arregla_Sql("ALTER TABLE OPE ADD HFCODOPE DECIMAL"))

        ' The same TALL column, with the same VARCHAR(5) width, is added to the three tables OPE,
        ' CCO and DCO.
        Sql(Arregla_Sql("ALTER TABLE OPE ADD TALLOPE VARCHAR(5)"))
        Sql(Arregla_Sql("ALTER TABLE CCO ADD TALLCCO VARCHAR(5)"))
        Sql(Arregla_Sql("ALTER TABLE DCO ADD TALLDCO VARCHAR(5)"))


        If SqlServer Then
            ' sp_bindefault is a SQL Server system procedure and fails unless the DEF_CERO default
            ' object already exists. These calls skip Arregla_Sql and have no counterpart for the
            ' other engine.
            Sql("exec SP_BINDEFAULT DEF_CERO,'DHO.HINDHO'")
            Sql("exec SP_BINDEFAULT DEF_CERO,'DHO.HFIDHO'")
            Sql("exec SP_BINDEFAULT DEF_CERO,'DHO.HINRDHO'")
            Sql("exec SP_BINDEFAULT DEF_CERO,'DHO.HFIRDHO'")

        End If

        ' MiVersion is updated before the VERSION row is written, so the next routine in the
        ' sequence derives its number from the version just reached.
        MiVersion = NVer
        Sql("UPDATE VERSION SET VER = '" & NVer & "'")
        Abriendo.Text = "Nueva versión " & NVer & " actualizada"
        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Changes two columns in CLI and DIE to VARCHAR(20).
    ''' </summary>
    Sub Version_863_864()

        Dim NVer As String
        Dim wNumVer As Integer

        wNumVer = Val(Mid(MiVersion, 3, 3)) + 1
        NVer = Mid(MiVersion, 1, 2) & Format(wNumVer, "000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")

        Depura("Actualizando versión " & MiVersion & " a " & NVer & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NVer & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next

        ' Both columns end up with the same VARCHAR(20) type.
        Sql(Arregla_Sql("ALTER TABLE CLI ALTER COLUMN CENTCLI VARCHAR(20)"))
        Sql(Arregla_Sql("ALTER TABLE DIE ALTER COLUMN CENTDIE VARCHAR(20)"))


        MiVersion = NVer
        Sql("UPDATE VERSION SET VER = '" & NVer & "'")
        Abriendo.Text = "Nueva versión " & NVer & " actualizada"
        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Creates the CEVE and DEVE tables with their keys and adds two columns to BAL, filling them
    ''' for existing rows.
    ''' </summary>
    Sub Version_862_863()

        Dim NVer As String
        Dim wNumVer As Integer

        wNumVer = Val(Mid(MiVersion, 3, 3)) + 1
        NVer = Mid(MiVersion, 1, 2) & Format(wNumVer, "000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")

        Depura("Actualizando versión " & MiVersion & " a " & NVer & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NVer & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next

        Dim Sql1 As String
        ' The CREATE TABLE text goes through Arregla_Sql, but the key statements below are sent as
        ' written, in bracketed-identifier syntax.
        Sql1 = "CREATE TABLE CEVE ( " &
              "NUMCEVE INT NOT NULL , " &
           " FECCEVE DATE NOT NULL , " &
           " ESTCEVE CHAR(1) NOT NULL , " &
           " OBSCEVE VARCHAR(65) " &
          "  ) "
        Sql(Arregla_Sql(Sql1))
        ' SQL Server gets a clustered primary key on NUMCEVE. The other engine gets a unique index
        ' with the same name, which enforces the same uniqueness.
        If SqlServer Then
            Sql("ALTER TABLE [CEVE] WITH NOCHECK ADD CONSTRAINT [I_CEVE] PRIMARY KEY CLUSTERED ([NUMCEVE]) ON [PRIMARY]")
        Else
            Sql("CREATE UNIQUE INDEX [I_CEVE] ON [CEVE]([NUMCEVE])")
        End If

        Dim Sql2 As String
        ' Every column except the lot, description and the four trailing G columns is NOT NULL, so
        ' inserts must supply values for all of them.
        Sql2 = "CREATE TABLE DEVE ( " &
              "NUMDEVE INT NOT NULL , " &
           " LINDEVE INT NOT NULL , " &
           " TIPDEVE CHAR(1) NOT NULL , " &
           " AORDEVE INT NOT NULL , " &
           " ADEDEVE INT NOT NULL , " &
           " HORDEVE DECIMAL NOT NULL , " &
           " LOTDEVE VARCHAR(20) , " &
           " ARTDEVE VARCHAR(15) NOT NULL , " &
           "DESDEVE VARCHAR(65) NULL , " &
           "CANDEVE DECIMAL NOT NULL , " &
           " DOCGDEVE CHAR(3) , " &
           " TIPGDEVE CHAR(1) , " &
           " NUMGDEVE INTEGER , " &
           " LINGDEVE INTEGER " &
          "  ) "
        Sql(Arregla_Sql(Sql2))

        If SqlServer Then
            ' DEVE is keyed on the pair NUMDEVE, LINDEVE, so the same NUMDEVE may repeat as long
            ' as LINDEVE differs.
            Sql("ALTER TABLE [DEVE] WITH NOCHECK ADD CONSTRAINT [I_DEVE] PRIMARY KEY CLUSTERED ([NUMDEVE],[LINDEVE]) ON [PRIMARY]")
        Else
            Sql("CREATE UNIQUE INDEX [I_DEVE] ON [DEVE]([NUMDEVE],[LINDEVE])")
        End If
        Sql(Arregla_Sql("ALTER TABLE BAL ADD CLIBAL INTEGER"))
        Sql(Arregla_Sql("ALTER TABLE BAL ADD NUMTICBAL CHAR(1)"))

        ' These updates must run after the ALTERs. They set every existing BAL row to 0 and 'N'
        ' because the new columns have no default and would otherwise hold NULL.
        Sql("UPDATE BAL SET CLIBAL = 0")
        Sql("UPDATE BAL SET NUMTICBAL = 'N'")

        MiVersion = NVer
        Sql("UPDATE VERSION SET VER = '" & NVer & "'")
        Abriendo.Text = "Nueva versión " & NVer & " actualizada"
        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Adds the CAJBAL column to BAL, with a default only on SQL Server.
    ''' </summary>
    Sub Version_861_862()

        Dim NVer As String
        Dim wNumVer As Integer

        wNumVer = Val(Mid(MiVersion, 3, 3)) + 1
        NVer = Mid(MiVersion, 1, 2) & Format(wNumVer, "000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")

        Depura("Actualizando versión " & MiVersion & " a " & NVer & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NVer & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next


        If SqlServer Then
            ' NOT NULL DEFAULT 0 makes SQL Server fill existing rows with 0. The other branch adds
            ' a nullable column without a default, so existing rows there keep NULL.
            Sql(Arregla_Sql("ALTER TABLE BAL ADD CAJBAL TINYINT NOT NULL DEFAULT 0"))
        Else
            Sql(Arregla_Sql("ALTER TABLE BAL ADD CAJBAL TINYINT"))
        End If

        MiVersion = NVer
        Sql("UPDATE VERSION SET VER = '" & NVer & "'")
        Abriendo.Text = "Nueva versión " & NVer & " actualizada"
        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Adds a TINYINT and a DECIMAL column to CDCTC.
    ''' </summary>
    Sub Version_860_861()

        Dim NVer As String
        Dim wNumVer As Integer

        wNumVer = Val(Mid(MiVersion, 3, 3)) + 1
        NVer = Mid(MiVersion, 1, 2) & Format(wNumVer, "000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")

        Depura("Actualizando versión " & MiVersion & " a " & NVer & "(" & Glo_Catalogo & ")")
        ' The company search control is hidden while the upgrade runs. Only the routines from 857
        ' to 861 do this; the later ones leave the control unchanged.
        Me.Buscar_Empresa.Visible = False
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NVer & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next

        Sql(Arregla_Sql("ALTER TABLE CDCTC ADD CAJCDCTC TINYINT"))
        Sql(Arregla_Sql("ALTER TABLE CDCTC ADD HORCDCTC DECIMAL"))

        MiVersion = NVer
        Sql("UPDATE VERSION SET VER = '" & NVer & "'")
        Abriendo.Text = "Nueva versión " & NVer & " actualizada"
        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Adds a single DECIMAL column to MODE.
    ''' </summary>
    Sub Version_859_860()

        Dim NVer As String
        Dim wNumVer As Integer

        wNumVer = Val(Mid(MiVersion, 3, 3)) + 1
        NVer = Mid(MiVersion, 1, 2) & Format(wNumVer, "000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")

        Depura("Actualizando versión " & MiVersion & " a " & NVer & "(" & Glo_Catalogo & ")")
        Me.Buscar_Empresa.Visible = False
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NVer & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next

        Sql(Arregla_Sql("ALTER TABLE MODE ADD INCMODE DECIMAL"))

        MiVersion = NVer
        Sql("UPDATE VERSION SET VER = '" & NVer & "'")
        Abriendo.Text = "Nueva versión " & NVer & " actualizada"
        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Adds an INTEGER LINREL column to eight tables; each column name ends with its table's name.
    ''' </summary>
    Sub Version_858_859()

        Dim NVer As String
        Dim wNumVer As Integer

        wNumVer = Val(Mid(MiVersion, 3, 3)) + 1
        NVer = Mid(MiVersion, 1, 2) & Format(wNumVer, "000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")

        Depura("Actualizando versión " & MiVersion & " a " & NVer & "(" & Glo_Catalogo & ")")
        Me.Buscar_Empresa.Visible = False
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NVer & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next

        ' The first four tables end in C and the next four repeat the same letters ending in P.
        ' Each receives an identically typed column.
        Sql(Arregla_Sql("ALTER TABLE DRC ADD LINRELDRC INTEGER"))
        Sql(Arregla_Sql("ALTER TABLE DPC ADD LINRELDPC INTEGER"))
        Sql(Arregla_Sql("ALTER TABLE DAC ADD LINRELDAC INTEGER"))
        Sql(Arregla_Sql("ALTER TABLE DFC ADD LINRELDFC INTEGER"))

        Sql(Arregla_Sql("ALTER TABLE DRP ADD LINRELDRP INTEGER"))
        Sql(Arregla_Sql("ALTER TABLE DPP ADD LINRELDPP INTEGER"))
        Sql(Arregla_Sql("ALTER TABLE DAP ADD LINRELDAP INTEGER"))
        Sql(Arregla_Sql("ALTER TABLE DFP ADD LINRELDFP INTEGER"))

        MiVersion = NVer
        Sql("UPDATE VERSION SET VER = '" & NVer & "'")
        Abriendo.Text = "Nueva versión " & NVer & " actualizada"
        Application.DoEvents()

    End Sub


    ''' <summary>
    ''' Adds a CHAR(2) column to ART.
    ''' </summary>
    Sub Version_857_858()

        Dim NVer As String
        Dim wNumVer As Integer

        wNumVer = Val(Mid(MiVersion, 3, 3)) + 1
        NVer = Mid(MiVersion, 1, 2) & Format(wNumVer, "000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")

        Depura("Actualizando versión " & MiVersion & " a " & NVer & "(" & Glo_Catalogo & ")")
        Me.Buscar_Empresa.Visible = False
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NVer & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next

        ' Unlike the other column additions in this region, this statement is not passed through
        ' Arregla_Sql, so it reaches the engine exactly as written.
        Sql("ALTER TABLE ART ADD CODGEXART CHAR(2)")

        MiVersion = NVer
        Sql("UPDATE VERSION SET VER = '" & NVer & "'")
        Abriendo.Text = "Nueva versión " & NVer & " actualizada"
        Application.DoEvents()

    End Sub


#End Region

End Class
