' Schema-upgrade steps for the database: each method moves the stored version forward one step by
' adding columns, and in one case a table, through Arregla_Sql and Sql. Every method follows the
' same sequence. It derives the target version from MiVersion, writes 'X' plus the current version
' into VERSION, reports progress in Depura and the Abriendo label, and runs its DDL. It then
' assigns the target to MiVersion and writes it to VERSION. Because each method reads MiVersion on
' entry and advances it on exit, calling them one after another chains the steps, and each must
' run only when MiVersion holds the version it upgrades from.
Imports System.Drawing.Printing
Imports System.Net.Mail
Imports System.Security.Permissions
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports MailKit
Imports [Select].Pdf

Partial Public Class FR_INICIO
    Inherits System.Windows.Forms.Form

#Region "Rutinas"

    ''' <summary>
    ''' Adds five VARCHAR columns and one INTEGER column (ALM) to ETIEAN, using the shared
    ''' version-step skeleton.
    ''' </summary>
    Public Sub Version_820_821()
        Dim NuevaVersion As String, ii As Integer

        ' Characters 3 to 5 of MiVersion hold the numeric part, for example "01820" gives
        ' Val("820") + 1 = 821. If that part is not numeric, Val returns 0 and the result is 1.
        ii = Val(Mid(MiVersion, 3, 3)) + 1
        ' The first two characters are kept and the number is zero-padded to three digits, so
        ' "01820" becomes "01821". A numeric part of 999 would give "1000" and a six-character
        ' version.
        NuevaVersion = Mid(MiVersion, 1, 2) & Format(ii, "000")

        '// Indico a la BBDD que se está actualizando a la versión #
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")

        ' From here until the final UPDATE, the VERSION row holds 'X' plus the old version. A run
        ' that stops partway leaves that marker in place rather than the new version.
        Depura("Actualizando versión " & MiVersion & " a " & NuevaVersion & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NuevaVersion & ". Espere..."
        ' DoEvents lets the form repaint the label and cursor before the DDL statements, which can
        ' take a while, start to run.
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        ' With Iniciando7 set, a failing statement, such as adding a column that already exists,
        ' is skipped and the remaining steps still run. Without it, the first error leaves the
        ' method before MiVersion and VERSION are advanced.
        If Iniciando7 Then
            On Error Resume Next
        End If

        ' Each statement is passed through Arregla_Sql before Sql executes it, and the same
        ' pairing is used for every ALTER in these methods.
        Dim Sql1 As String
        Sql1 = Arregla_Sql("ALTER TABLE ETIEAN ADD NOMPAIORI VARCHAR(50)")
        Sql(Sql1, ,, True)
        Sql1 = Arregla_Sql("ALTER TABLE ETIEAN ADD ALM INTEGER")
        Sql(Sql1)
        Sql1 = Arregla_Sql("ALTER TABLE ETIEAN ADD PUERTOARA VARCHAR(30)")
        Sql(Sql1, ,, True)
        Sql1 = Arregla_Sql("ALTER TABLE ETIEAN ADD ZONPESARA VARCHAR(30)")
        Sql(Sql1)
        Sql1 = Arregla_Sql("ALTER TABLE ETIEAN ADD PRESENARA VARCHAR(30)")
        Sql(Sql1, ,, True)
        Sql1 = Arregla_Sql("ALTER TABLE ETIEAN ADD OBTENARA VARCHAR(30)")
        Sql(Sql1)

        ' Later steps compute their own target from MiVersion, so it has to advance here before
        ' the next method in the chain is called.
        MiVersion = NuevaVersion
        '// Indico a la BBDD que se ha actualizado a la versión #
        Sql("UPDATE VERSION SET VER = '" & NuevaVersion & "'", ,, True)

        ' Replaces the in-progress message set earlier; DoEvents makes it visible right away.
        Abriendo.Text = "Nueva versión " & NuevaVersion & " actualizada"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Adds three columns to CAC, one each of DECIMAL (TOOCAC), DATE (FEOCAC) and INT (NUOCAC),
    ''' using the same version-step skeleton.
    ''' </summary>
    Public Sub Version_819_820()
        Dim NuevaVersion As String, ii As Integer

        ' Same derivation as in Version_820_821: the last three characters plus one, zero-padded,
        ' after the two-character prefix.
        ii = Val(Mid(MiVersion, 3, 3)) + 1
        NuevaVersion = Mid(MiVersion, 1, 2) & Format(ii, "000")

        '// Indico a la BBDD que se está actualizando a la versión #
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")

        Depura("Actualizando versión " & MiVersion & " a " & NuevaVersion & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NuevaVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        ' The same error rule applies: errors are skipped only when Iniciando7 is set.
        If Iniciando7 Then
            On Error Resume Next
        End If

        Dim Sql1 As String
        Sql1 = "ALTER TABLE CAC ADD TOOCAC DECIMAL"
        Sql1 = Arregla_Sql(Sql1)
        Sql(Sql1)

        Sql1 = "ALTER TABLE CAC ADD FEOCAC DATE"
        Sql1 = Arregla_Sql(Sql1)
        Sql(Sql1)

        Sql1 = "ALTER TABLE CAC ADD NUOCAC INT"
        Sql1 = Arregla_Sql(Sql1)
        Sql(Sql1)

        ' Advancing MiVersion before writing VERSION keeps the in-memory version and the stored
        ' one in step once the UPDATE succeeds.
        MiVersion = NuevaVersion
        '// Indico a la BBDD que se ha actualizado a la versión #
        Sql("UPDATE VERSION SET VER = '" & NuevaVersion & "'", ,, True)

        Abriendo.Text = "Nueva versión " & NuevaVersion & " actualizada"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' The largest step. It adds six code/description column pairs to DESCO and one column to CLR,
    ''' twenty DECIMAL columns each to DDCTC and MODE, and then creates DIEMODE with its key and
    ''' columns.
    ''' </summary>
    Public Sub Version_818_819()
        Dim NuevaVersion As String, ii As Integer

        ii = Val(Mid(MiVersion, 3, 3)) + 1
        NuevaVersion = Mid(MiVersion, 1, 2) & Format(ii, "000")

        '// Indico a la BBDD que se está actualizando a la versión #
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")

        Depura("Actualizando versión " & MiVersion & " a " & NuevaVersion & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NuevaVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then
            On Error Resume Next
        End If

        Dim Sql1 As String
        ' DESCO gains pairs numbered 0 to 5, each an FCnDESCO CHAR(4) paired with an FDnDESCO
        ' VARCHAR(25).
        Sql1 = "ALTER TABLE DESCO ADD FC0DESCO CHAR(4)"
        Sql1 = Arregla_Sql(Sql1)
        Sql(Sql1)
        Sql1 = "ALTER TABLE DESCO ADD FD0DESCO VARCHAR(25)"
        Sql1 = Arregla_Sql(Sql1)
        Sql(Sql1, ,, True)
        Sql1 = "ALTER TABLE DESCO ADD FC1DESCO CHAR(4)"
        Sql1 = Arregla_Sql(Sql1)
        Sql(Sql1)
        Sql1 = "ALTER TABLE DESCO ADD FD1DESCO VARCHAR(25)"
        Sql1 = Arregla_Sql(Sql1)
        Sql(Sql1, ,, True)

        Sql1 = "ALTER TABLE DESCO ADD FC2DESCO CHAR(4)"
        Sql1 = Arregla_Sql(Sql1)
        Sql(Sql1)
        Sql1 = "ALTER TABLE DESCO ADD FD2DESCO VARCHAR(25)"
        Sql1 = Arregla_Sql(Sql1)
        Sql(Sql1, ,, True)

        Sql1 = "ALTER TABLE DESCO ADD FC3DESCO CHAR(4)"
        Sql1 = Arregla_Sql(Sql1)
        Sql(Sql1)
        Sql1 = "ALTER TABLE DESCO ADD FD3DESCO VARCHAR(25)"
        Sql1 = Arregla_Sql(Sql1)
        Sql(Sql1, ,, True)

        Sql1 = "ALTER TABLE DESCO ADD FC4DESCO CHAR(4)"
        Sql1 = Arregla_Sql(Sql1)
        Sql(Sql1)
        Sql1 = "ALTER TABLE DESCO ADD FD4DESCO VARCHAR(25)"
        Sql1 = Arregla_Sql(Sql1)
        Sql(Sql1, ,, True)

        Sql1 = "ALTER TABLE DESCO ADD FC5DESCO CHAR(4)"
        Sql1 = Arregla_Sql(Sql1)
        Sql(Sql1)
        Sql1 = "ALTER TABLE DESCO ADD FD5DESCO VARCHAR(25)"
        Sql1 = Arregla_Sql(Sql1)
        Sql(Sql1, ,, True)

        ' A single VARCHAR(25) column on CLR.
        Sql1 = "ALTER TABLE CLR ADD CPRCLR VARCHAR(25)"
        Sql1 = Arregla_Sql(Sql1)
        Sql(Sql1)

        ' DDCTC gains P01DDCTC through P20DDCTC, all DECIMAL with no precision given in the
        ' statement.
        Sql1 = "ALTER TABLE DDCTC ADD P01DDCTC DECIMAL"
        Sql1 = Arregla_Sql(Sql1)
        Sql(Sql1, ,, True)
        Sql1 = "ALTER TABLE DDCTC ADD P02DDCTC DECIMAL"
        Sql1 = Arregla_Sql(Sql1)
        Sql(Sql1)
        Sql1 = "ALTER TABLE DDCTC ADD P03DDCTC DECIMAL"
        Sql1 = Arregla_Sql(Sql1)
        Sql(Sql1, ,, True)
        Sql1 = "ALTER TABLE DDCTC ADD P04DDCTC DECIMAL"
        Sql1 = Arregla_Sql(Sql1)
        Sql(Sql1)
        Sql1 = "ALTER TABLE DDCTC ADD P05DDCTC DECIMAL"
        Sql1 = Arregla_Sql(Sql1)
        Sql(Sql1, ,, True)
        Sql1 = "ALTER TABLE DDCTC ADD P06DDCTC DECIMAL"
        Sql1 = Arregla_Sql(Sql1)
        Sql(Sql1)
        Sql1 = "ALTER TABLE DDCTC ADD P07DDCTC DECIMAL"
        Sql1 = Arregla_Sql(Sql1)
        Sql(Sql1, ,, True)
        Sql1 = "ALTER TABLE DDCTC ADD P08DDCTC DECIMAL"
        Sql1 = Arregla_Sql(Sql1)
        Sql(Sql1)
        Sql1 = "ALTER TABLE DDCTC ADD P09DDCTC DECIMAL"
        Sql1 = Arregla_Sql(Sql1)
        Sql(Sql1, ,, True)
        Sql1 = "ALTER TABLE DDCTC ADD P10DDCTC DECIMAL"
        Sql1 = Arregla_Sql(Sql1)
        Sql(Sql1)
        Sql1 = "ALTER TABLE DDCTC ADD P11DDCTC DECIMAL"
        Sql1 = Arregla_Sql(Sql1)
        Sql(Sql1, ,, True)
        Sql1 = "ALTER TABLE DDCTC ADD P12DDCTC DECIMAL"
        Sql1 = Arregla_Sql(Sql1)
        Sql(Sql1)
        Sql1 = "ALTER TABLE DDCTC ADD P13DDCTC DECIMAL"
        Sql1 = Arregla_Sql(Sql1)
        Sql(Sql1, ,, True)
        Sql1 = "ALTER TABLE DDCTC ADD P14DDCTC DECIMAL"
        Sql1 = Arregla_Sql(Sql1)
        Sql(Sql1)
        Sql1 = "ALTER TABLE DDCTC ADD P15DDCTC DECIMAL"
        Sql1 = Arregla_Sql(Sql1)
        Sql(Sql1, ,, True)
        Sql1 = "ALTER TABLE DDCTC ADD P16DDCTC DECIMAL"
        Sql1 = Arregla_Sql(Sql1)
        Sql(Sql1)
        Sql1 = "ALTER TABLE DDCTC ADD P17DDCTC DECIMAL"
        Sql1 = Arregla_Sql(Sql1)
        Sql(Sql1, ,, True)
        Sql1 = "ALTER TABLE DDCTC ADD P18DDCTC DECIMAL"
        Sql1 = Arregla_Sql(Sql1)
        Sql(Sql1)
        Sql1 = "ALTER TABLE DDCTC ADD P19DDCTC DECIMAL"
        Sql1 = Arregla_Sql(Sql1)
        Sql(Sql1, ,, True)
        Sql1 = "ALTER TABLE DDCTC ADD P20DDCTC DECIMAL"
        Sql1 = Arregla_Sql(Sql1)
        Sql(Sql1)

        ' MODE gains the same twenty-column P01 to P20 DECIMAL series as DDCTC, named with the
        ' MODE suffix.
        Sql1 = "ALTER TABLE MODE ADD P01MODE DECIMAL"
        Sql1 = Arregla_Sql(Sql1)
        Sql(Sql1, ,, True)
        Sql1 = "ALTER TABLE MODE ADD P02MODE DECIMAL"
        Sql1 = Arregla_Sql(Sql1)
        Sql(Sql1)
        Sql1 = "ALTER TABLE MODE ADD P03MODE DECIMAL"
        Sql1 = Arregla_Sql(Sql1)
        Sql(Sql1, ,, True)
        Sql1 = "ALTER TABLE MODE ADD P04MODE DECIMAL"
        Sql1 = Arregla_Sql(Sql1)
        Sql(Sql1)
        Sql1 = "ALTER TABLE MODE ADD P05MODE DECIMAL"
        Sql1 = Arregla_Sql(Sql1)
        Sql(Sql1, ,, True)
        Sql1 = "ALTER TABLE MODE ADD P06MODE DECIMAL"
        Sql1 = Arregla_Sql(Sql1)
        Sql(Sql1)
        Sql1 = "ALTER TABLE MODE ADD P07MODE DECIMAL"
        Sql1 = Arregla_Sql(Sql1)
        Sql(Sql1, ,, True)
        Sql1 = "ALTER TABLE MODE ADD P08MODE DECIMAL"
        Sql1 = Arregla_Sql(Sql1)
        Sql(Sql1)
        Sql1 = "ALTER TABLE MODE ADD P09MODE DECIMAL"
        Sql1 = Arregla_Sql(Sql1)
        Sql(Sql1, ,, True)
        Sql1 = "ALTER TABLE MODE ADD P10MODE DECIMAL"
        Sql1 = Arregla_Sql(Sql1)
        Sql(Sql1)
        Sql1 = "ALTER TABLE MODE ADD P11MODE DECIMAL"
        Sql1 = Arregla_Sql(Sql1)
        Sql(Sql1, ,, True)
        Sql1 = "ALTER TABLE MODE ADD P12MODE DECIMAL"
        Sql1 = Arregla_Sql(Sql1)
        Sql(Sql1)
        Sql1 = "ALTER TABLE MODE ADD P13MODE DECIMAL"
        Sql1 = Arregla_Sql(Sql1)
        Sql(Sql1, ,, True)
        Sql1 = "ALTER TABLE MODE ADD P14MODE DECIMAL"
        Sql1 = Arregla_Sql(Sql1)
        Sql(Sql1)
        Sql1 = "ALTER TABLE MODE ADD P15MODE DECIMAL"
        Sql1 = Arregla_Sql(Sql1)
        Sql(Sql1, ,, True)
        Sql1 = "ALTER TABLE MODE ADD P16MODE DECIMAL"
        Sql1 = Arregla_Sql(Sql1)
        Sql(Sql1)
        Sql1 = "ALTER TABLE MODE ADD P17MODE DECIMAL"
        Sql1 = Arregla_Sql(Sql1)
        Sql(Sql1, ,, True)
        Sql1 = "ALTER TABLE MODE ADD P18MODE DECIMAL"
        Sql1 = Arregla_Sql(Sql1)
        Sql(Sql1)
        Sql1 = "ALTER TABLE MODE ADD P19MODE DECIMAL"
        Sql1 = Arregla_Sql(Sql1)
        Sql(Sql1, ,, True)
        Sql1 = "ALTER TABLE MODE ADD P20MODE DECIMAL"
        Sql1 = Arregla_Sql(Sql1)
        Sql(Sql1)

        ' DIEMODE starts with three NOT NULL key columns and OBSDIEMODE. Its remaining columns are
        ' added by ALTER statements further down, after the table exists.
        Sql1 = "CREATE TABLE DIEMODE (" &
               " CLIDIEMODE INTEGER NOT NULL , " &
               " DIEDIEMODE INTEGER NOT NULL , " &
               " MODDIEMODE VARCHAR(15) NOT NULL" &
               ", OBSDIEMODE VARCHAR(100)" &
               " ) "
        Sql1 = Arregla_Sql(Sql1)
        Sql(Sql1, ,, True)
        ' Both branches make the combination of CLIDIEMODE, DIEDIEMODE and MODDIEMODE unique. SQL
        ' Server gets a clustered primary key on the PRIMARY filegroup, and other engines get a
        ' unique index named I_DIEMODE. Neither statement goes through Arregla_Sql.
        If SqlServer Then
            Sql("ALTER TABLE [DIEMODE] WITH NOCHECK ADD " &
                "CONSTRAINT [I_DIEMODE] PRIMARY KEY CLUSTERED " &
                "([CLIDIEMODE],[DIEDIEMODE],[MODDIEMODE]) " &
                "ON [PRIMARY]")
        Else
            Sql("CREATE UNIQUE INDEX [I_DIEMODE] " &
                "ON [DIEMODE]([CLIDIEMODE],[DIEDIEMODE],[MODDIEMODE])", ,, True)
        End If

        ' DESDIEMODE and PREDIEMODE must come after the CREATE TABLE above, since ALTER needs the
        ' table to exist.
        Sql1 = "ALTER TABLE DIEMODE ADD DESDIEMODE VARCHAR(65)"
        Sql1 = Arregla_Sql(Sql1)
        Sql(Sql1)
        Sql1 = "ALTER TABLE DIEMODE ADD PREDIEMODE DECIMAL"
        Sql1 = Arregla_Sql(Sql1)
        Sql(Sql1, ,, True)

        ' DIEMODE gets the same P01 to P20 DECIMAL series as DDCTC and MODE, with its own suffix.
        Sql1 = "ALTER TABLE DIEMODE ADD P01DIEMODE DECIMAL"
        Sql1 = Arregla_Sql(Sql1)
        Sql(Sql1)
        Sql1 = "ALTER TABLE DIEMODE ADD P02DIEMODE DECIMAL"
        Sql1 = Arregla_Sql(Sql1)
        Sql(Sql1, ,, True)
        Sql1 = "ALTER TABLE DIEMODE ADD P03DIEMODE DECIMAL"
        Sql1 = Arregla_Sql(Sql1)
        Sql(Sql1)
        Sql1 = "ALTER TABLE DIEMODE ADD P04DIEMODE DECIMAL"
        Sql1 = Arregla_Sql(Sql1)
        Sql(Sql1, ,, True)
        Sql1 = "ALTER TABLE DIEMODE ADD P05DIEMODE DECIMAL"
        Sql1 = Arregla_Sql(Sql1)
        Sql(Sql1)
        Sql1 = "ALTER TABLE DIEMODE ADD P06DIEMODE DECIMAL"
        Sql1 = Arregla_Sql(Sql1)
        Sql(Sql1, ,, True)
        Sql1 = "ALTER TABLE DIEMODE ADD P07DIEMODE DECIMAL"
        Sql1 = Arregla_Sql(Sql1)
        Sql(Sql1)
        Sql1 = "ALTER TABLE DIEMODE ADD P08DIEMODE DECIMAL"
        Sql1 = Arregla_Sql(Sql1)
        Sql(Sql1, ,, True)

        Sql1 = "ALTER TABLE DIEMODE ADD P09DIEMODE DECIMAL"
        Sql1 = Arregla_Sql(Sql1)
        Sql(Sql1)
        Sql1 = "ALTER TABLE DIEMODE ADD P10DIEMODE DECIMAL"
        Sql1 = Arregla_Sql(Sql1)
        Sql(Sql1, ,, True)
        Sql1 = "ALTER TABLE DIEMODE ADD P11DIEMODE DECIMAL"
        Sql1 = Arregla_Sql(Sql1)
        Sql(Sql1)
        Sql1 = "ALTER TABLE DIEMODE ADD P12DIEMODE DECIMAL"
        Sql1 = Arregla_Sql(Sql1)
        Sql(Sql1, ,, True)
        Sql1 = "ALTER TABLE DIEMODE ADD P13DIEMODE DECIMAL"
        Sql1 = Arregla_Sql(Sql1)
        Sql(Sql1)
        Sql1 = "ALTER TABLE DIEMODE ADD P14DIEMODE DECIMAL"
        Sql1 = Arregla_Sql(Sql1)
        Sql(Sql1, ,, True)
        Sql1 = "ALTER TABLE DIEMODE ADD P15DIEMODE DECIMAL"
        Sql1 = Arregla_Sql(Sql1)
        Sql(Sql1)
        Sql1 = "ALTER TABLE DIEMODE ADD P16DIEMODE DECIMAL"
        Sql1 = Arregla_Sql(Sql1)
        Sql(Sql1, ,, True)
        Sql1 = "ALTER TABLE DIEMODE ADD P17DIEMODE DECIMAL"
        Sql1 = Arregla_Sql(Sql1)
        Sql(Sql1)
        Sql1 = "ALTER TABLE DIEMODE ADD P18DIEMODE DECIMAL"
        Sql1 = Arregla_Sql(Sql1)
        Sql(Sql1, ,, True)
        Sql1 = "ALTER TABLE DIEMODE ADD P19DIEMODE DECIMAL"
        Sql1 = Arregla_Sql(Sql1)
        Sql(Sql1)
        Sql1 = "ALTER TABLE DIEMODE ADD P20DIEMODE DECIMAL"
        Sql1 = Arregla_Sql(Sql1)
        Sql(Sql1, ,, True)


        ' Only now does the chain advance. If an earlier error escaped while Iniciando7 was off,
        ' MiVersion and VERSION stay at the old value.
        MiVersion = NuevaVersion
        '// Indico a la BBDD que se ha actualizado a la versión #
        Sql("UPDATE VERSION SET VER = '" & NuevaVersion & "'", ,, True)

        Abriendo.Text = "Nueva versión " & NuevaVersion & " actualizada"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Adds PERPOB CHAR(1) and HORPOB DECIMAL to POB, using the same version-step skeleton.
    ''' </summary>
    Public Sub Version_817_818()
        Dim NuevaVersion As String, ii As Integer

        ii = Val(Mid(MiVersion, 3, 3)) + 1
        NuevaVersion = Mid(MiVersion, 1, 2) & Format(ii, "000")

        '// Indico a la BBDD que se está actualizando a la versión #
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")

        ' Progress text carries Glo_Catalogo, so the log and label show which catalog is being
        ' upgraded.
        Depura("Actualizando versión " & MiVersion & " a " & NuevaVersion & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NuevaVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then
            On Error Resume Next
        End If

        Dim Sql1 As String
        Sql1 = Arregla_Sql("ALTER TABLE POB ADD PERPOB CHAR(1)")
        Sql(Sql1)
        Sql1 = Arregla_Sql("ALTER TABLE POB ADD HORPOB DECIMAL")
        Sql(Sql1, ,, True)

        ' Writes the new version over the 'X' marker set at the start of this method.
        MiVersion = NuevaVersion
        '// Indico a la BBDD que se ha actualizado a la versión #
        Sql("UPDATE VERSION SET VER = '" & NuevaVersion & "'", ,, True)

        Abriendo.Text = "Nueva versión " & NuevaVersion & " actualizada"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Adds RSIDDRR VARCHAR(20) and SEXDRR CHAR(1) to DRR, using the same version-step skeleton.
    ''' </summary>
    Public Sub Version_816_817()
        Dim NuevaVersion As String, ii As Integer

        ' The target version comes from MiVersion alone, not from the method name, so this step
        ' assumes MiVersion already holds the version it upgrades from.
        ii = Val(Mid(MiVersion, 3, 3)) + 1
        NuevaVersion = Mid(MiVersion, 1, 2) & Format(ii, "000")

        '// Indico a la BBDD que se está actualizando a la versión #
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")

        Depura("Actualizando versión " & MiVersion & " a " & NuevaVersion & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NuevaVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then
            On Error Resume Next
        End If

        Dim Sql1 As String
        Sql1 = Arregla_Sql("ALTER TABLE DRR ADD RSIDDRR VARCHAR(20)")
        Sql(Sql1)
        Sql1 = Arregla_Sql("ALTER TABLE DRR ADD SEXDRR CHAR(1)")
        Sql(Sql1, ,, True)

        ' Updating MiVersion here is what lets the next step in the chain compute its own target
        ' from this one.
        MiVersion = NuevaVersion
        '// Indico a la BBDD que se ha actualizado a la versión #
        Sql("UPDATE VERSION SET VER = '" & NuevaVersion & "'", ,, True)

        Abriendo.Text = "Nueva versión " & NuevaVersion & " actualizada"
        Application.DoEvents()
    End Sub

#End Region

End Class
