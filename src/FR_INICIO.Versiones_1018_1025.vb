' Database schema upgrade steps, each of which moves the stored schema version forward by exactly
' one number. Every step reads the shared MiVersion string, marks the VERSION table with an
' X-prefixed copy of the current version, runs its ALTER, CREATE or INSERT statements through Sql,
' then sets MiVersion and the VERSION row to the new value. Each step works out its target from
' MiVersion and not from its own name, so the caller must run the steps one at a time in ascending
' order. Progress goes to the Abriendo label and to Depura, and Application.DoEvents lets the
' label repaint while the statements run.
Imports System.Data.SqlClient
Imports System.Net.Mail
Imports System.Drawing.Printing
Imports System.Windows.Forms
Imports Gma.QrCodeNet.Encoding.Windows.Render
Imports Gma.QrCodeNet.Encoding
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports System.Math
Imports MimeKit
Imports MimeKit.Text
Imports MailKit
Imports System.Drawing.Printing.PrinterSettings
Imports Gma.QrCodeNet.Encoding.DataEncodation
Imports Microsoft.PointOfService
Imports System.Management
Imports CrystalDecisions
'Imports Interop

Partial Public Class FR_INICIO
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Widens the DETIAART column of ART to 150 characters, but only when Se_Sustituye_Tabla
    ''' reports that ART is not being replaced.
    ''' </summary>
    Sub Version_1024_1025()
        Dim NVER As String
        Dim NVER_N As Integer

        ' Adds one to the four characters after the two-character prefix. For example, a MiVersion
        ' of "AB1024" gives Val("1024") + 1 = 1025 and an NVER of "AB1025". Format pads to four
        ' digits, so 0999 becomes "AB1000", while 9999 would give the five-digit "AB10000".
        NVER_N = Val(Mid(MiVersion, 3, 4)) + 1
        NVER = Mid(MiVersion, 1, 2) & Format(NVER_N, "0000")

        ' The old version is written with an X in front before any schema change. If the step
        ' stops before the final UPDATE, the VERSION row keeps this marked value and not a plain
        ' version.
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "")

        Depura("Actualizando versión " & MiVersion & " a " & NVER & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NVER & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        ' Errors are suppressed only while Iniciando7 is True. From here to the end of the sub, a
        ' failing statement is skipped and the next one runs. Otherwise, any error raised by a
        ' statement leaves the sub before MiVersion and VERSION are advanced.
        If Iniciando7 = True Then
            On Error Resume Next
        End If

        If Se_Sustituye_Tabla("ART") = False Then
            Sql("ALTER TABLE ART ALTER COLUMN DETIAART VARCHAR(150)", "")
        End If

        ' MiVersion changes before the VERSION row is written, so the next step in the sequence
        ' computes its own target from this new value.
        MiVersion = NVER
        Sql("UPDATE VERSION SET VER = '" & NVER & "'", "")

        Abriendo.Text = "Nueva versión " & NVER & " actualizada"
        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Adds five 65-character columns to ETIEAN and widens five ART columns to 150 characters.
    ''' </summary>
    Sub Version_1023_1024()
        Dim NVER As String
        Dim NVER_N As Integer

        NVER_N = Val(Mid(MiVersion, 3, 4)) + 1
        NVER = Mid(MiVersion, 1, 2) & Format(NVER_N, "0000")

        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "")

        Depura("Actualizando versión " & MiVersion & " a " & NVER & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NVER & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 = True Then
            On Error Resume Next
        End If

        ' The ETIEAN statements pass through Arregla_Sql first, while the ART resizes below are
        ' sent exactly as written.
        Sql(Arregla_Sql("ALTER TABLE ETIEAN ADD DETICART VARCHAR(65)"), "")
        Sql(Arregla_Sql("ALTER TABLE ETIEAN ADD DETIICART VARCHAR(65)"), "")
        Sql(Arregla_Sql("ALTER TABLE ETIEAN ADD DETIFCART VARCHAR(65)"), "")
        Sql(Arregla_Sql("ALTER TABLE ETIEAN ADD DETIACART VARCHAR(65)"), "")
        Sql(Arregla_Sql("ALTER TABLE ETIEAN ADD DETIOCART VARCHAR(65)"), "")


            ' The ART resizes are skipped whenever Se_Sustituye_Tabla reports that ART is being
            ' replaced.
            If Se_Sustituye_Tabla("ART") = False Then
                Sql("ALTER TABLE ART ALTER COLUMN DETIART VARCHAR(150)", "")
                Sql("ALTER TABLE ART ALTER COLUMN DETIIART VARCHAR(150)", "")
                Sql("ALTER TABLE ART ALTER COLUMN DETIFART VARCHAR(150)", "")
                Sql("ALTER TABLE ART ALTER COLUMN DETITART VARCHAR(150)", "")
                Sql("ALTER TABLE ART ALTER COLUMN DETIOART VARCHAR(150)", "")
            End If

        MiVersion = NVER
        Sql("UPDATE VERSION SET VER = '" & NVER & "'", "")

        Abriendo.Text = "Nueva versión " & NVER & " actualizada"
        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Creates the UBI table with 100 seeded rows, adds columns to AGV and ART, widens the location
    ''' columns of ART and ARA, and adds a UBI code column to four tables.
    ''' </summary>
    Sub Version_1022_1023()
        Dim NVER As String
        Dim x As Integer
        Dim NVER_N As Integer

        NVER_N = Val(Mid(MiVersion, 3, 4)) + 1
        NVER = Mid(MiVersion, 1, 2) & Format(NVER_N, "0000")

        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "")

        Depura("Actualizando versión " & MiVersion & " a " & NVER & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NVER & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 = True Then
            On Error Resume Next
        End If

        Sql(Arregla_Sql("ALTER TABLE AGV ADD RESVISAGV CHAR(1)"), "")
        Sql(Arregla_Sql("CREATE TABLE UBI ( CODUBI INTEGER NOT NULL ,  DESUBI VARCHAR(65) NOT NULL )"), "")

        ' On SQL Server the key is a clustered primary key. On other engines a unique index on
        ' CODUBI is built instead, so CODUBI stays unique either way.
        If SqlServer = True Then
            Sql("ALTER TABLE [UBI] WITH NOCHECK ADD CONSTRAINT [I_UBI] PRIMARY KEY CLUSTERED ([CODUBI]) ON [PRIMARY]", "")
        Else
            Sql("CREATE UNIQUE INDEX [I_UBI] ON [UBI]([CODUBI])", "")
        End If

        ' Seeds codes 1 to 100, all with the same description. CODUBI is unique, so each of these
        ' inserts fails on a duplicate key if UBI already holds these rows.
        For x = 1 To 100
            Sql("INSERT INTO UBI(CODUBI,DESUBI) VALUES (" & x & ",'PREPARACIÓN PEDIDOS')", "")
        Next

        ' The two ART additions run only on SQL Server, and only when ART is not being replaced.
        ' The LOCART and LOCARA resizes that follow run on every engine.
        If SqlServer = True Then
            If Se_Sustituye_Tabla("ART") = False Then
                Sql(Arregla_Sql("ALTER TABLE ART ADD ARANART VARCHAR(20)"), "")
                Sql(Arregla_Sql("ALTER TABLE ART ADD ORDPREART CHAR(1)"), "")
            End If
        End If

        Sql(Arregla_Sql("ALTER TABLE ART ALTER COLUMN LOCART VARCHAR(20)"), "")
        Sql(Arregla_Sql("ALTER TABLE ARA ALTER COLUMN LOCARA VARCHAR(20)"), "")
        ' Each of CRC, CPC, CAC and CFC gets an integer column that can hold a CODUBI value. No
        ' foreign key to UBI is declared, so matching codes are not enforced by the database.
        Sql(Arregla_Sql("ALTER TABLE CRC ADD UBICRC INTEGER"), "")
        Sql(Arregla_Sql("ALTER TABLE CPC ADD UBICPC INTEGER"), "")
        Sql(Arregla_Sql("ALTER TABLE CAC ADD UBICAC INTEGER"), "")
        Sql(Arregla_Sql("ALTER TABLE CFC ADD UBICFC INTEGER"), "")

        MiVersion = NVER
        Sql("UPDATE VERSION SET VER = '" & NVER & "'", "")

        Abriendo.Text = "Nueva versión " & NVER & " actualizada"
        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Adds one integer column, CODALMENV, to ENV.
    ''' </summary>
    Sub Version_1021_1022()
        Dim NVER As String
        Dim NVER_N As Integer

        NVER_N = Val(Mid(MiVersion, 3, 4)) + 1
        NVER = Mid(MiVersion, 1, 2) & Format(NVER_N, "0000")

        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "")

        Depura("Actualizando versión " & MiVersion & " a " & NVER & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NVER & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 = True Then
            On Error Resume Next
        End If

        Sql(Arregla_Sql("ALTER TABLE ENV ADD CODALMENV INTEGER"), "")

        MiVersion = NVER
        Sql("UPDATE VERSION SET VER = '" & NVER & "'", "")

        Abriendo.Text = "Nueva versión " & NVER & " actualizada"
        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Adds one single-character flag column to CPC and seven to ENV. The columns allow nulls and
    ''' have no default, so existing rows start with nulls.
    ''' </summary>
    Sub Version_1020_1021()
        Dim NVER As String
        Dim NVER_N As Integer

        NVER_N = Val(Mid(MiVersion, 3, 4)) + 1
        NVER = Mid(MiVersion, 1, 2) & Format(NVER_N, "0000")

        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "")

        Depura("Actualizando versión " & MiVersion & " a " & NVER & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NVER & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 = True Then
            On Error Resume Next
        End If

        Sql(Arregla_Sql("ALTER TABLE CPC ADD PRIENVCPC CHAR(1)"), "")
        Sql(Arregla_Sql("ALTER TABLE ENV ADD PRILENV CHAR(1)"), "")
        Sql(Arregla_Sql("ALTER TABLE ENV ADD PRIMENV CHAR(1)"), "")
        Sql(Arregla_Sql("ALTER TABLE ENV ADD PRIXENV CHAR(1)"), "")
        Sql(Arregla_Sql("ALTER TABLE ENV ADD PRIJENV CHAR(1)"), "")
        Sql(Arregla_Sql("ALTER TABLE ENV ADD PRIVENV CHAR(1)"), "")
        Sql(Arregla_Sql("ALTER TABLE ENV ADD PRISENV CHAR(1)"), "")
        Sql(Arregla_Sql("ALTER TABLE ENV ADD PRIDENV CHAR(1)"), "")

        MiVersion = NVER
        Sql("UPDATE VERSION SET VER = '" & NVER & "'", "")

        Abriendo.Text = "Nueva versión " & NVER & " actualizada"
        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Adds quantity-like DECIMAL columns to HCLI and HPRO, with no precision given, so the
    ''' engine's default precision and scale apply.
    ''' </summary>
    Sub Version_1019_1020()
        Dim NVER As String
        Dim NVER_N As Integer

        NVER_N = Val(Mid(MiVersion, 3, 4)) + 1
        NVER = Mid(MiVersion, 1, 2) & Format(NVER_N, "0000")

        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "")

        Depura("Actualizando versión " & MiVersion & " a " & NVER & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NVER & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 = True Then
            On Error Resume Next
        End If

            Sql(Arregla_Sql("ALTER TABLE HCLI ADD CANHCLI DECIMAL"), "")
            Sql(Arregla_Sql("ALTER TABLE HPRO ADD CANHPRO DECIMAL"), "")
            Sql(Arregla_Sql("ALTER TABLE HCLI ADD PESHCLI DECIMAL"), "")
            Sql(Arregla_Sql("ALTER TABLE HPRO ADD PESHPRO DECIMAL"), "")

        MiVersion = NVER
        Sql("UPDATE VERSION SET VER = '" & NVER & "'", "")

        Abriendo.Text = "Nueva versión " & NVER & " actualizada"
        Application.DoEvents()

    End Sub
    ''' <summary>
    ''' Adds fifteen code columns to CORTC, three columns to DORTT, five text columns to CFA and a
    ''' 20-character column to each of HCLI and HPRO.
    ''' </summary>
    Sub Version_1018_1019()
        Dim NVER As String
        Dim NVER_N As Integer

        NVER_N = Val(Mid(MiVersion, 3, 4)) + 1
        NVER = Mid(MiVersion, 1, 2) & Format(NVER_N, "0000")

        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "")

        Depura("Actualizando versión " & MiVersion & " a " & NVER & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NVER & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 = True Then
            On Error Resume Next
        End If

            ' Each new CORTC column is NOT NULL with a DEFAULT, so rows already in the table
            ' receive a value and the ALTER can run on a non-empty table. T1 to T5 get '001' to
            ' '005', and the same pattern repeats for PR1, PR2 and PR3.
            Sql(Arregla_Sql("ALTER TABLE CORTC ADD T1PR1CORTC CHAR(3) NOT NULL DEFAULT '001'"), "")
            Sql(Arregla_Sql("ALTER TABLE CORTC ADD T2PR1CORTC CHAR(3) NOT NULL DEFAULT '002'"), "")
            Sql(Arregla_Sql("ALTER TABLE CORTC ADD T3PR1CORTC CHAR(3) NOT NULL DEFAULT '003'"), "")
            Sql(Arregla_Sql("ALTER TABLE CORTC ADD T4PR1CORTC CHAR(3) NOT NULL DEFAULT '004'"), "")
            Sql(Arregla_Sql("ALTER TABLE CORTC ADD T5PR1CORTC CHAR(3) NOT NULL DEFAULT '005'"), "")
        Sql(Arregla_Sql("ALTER TABLE CORTC ADD T1PR2CORTC CHAR(3) NOT NULL DEFAULT '001'"), "")
        Sql(Arregla_Sql("ALTER TABLE CORTC ADD T2PR2CORTC CHAR(3) NOT NULL DEFAULT '002'"), "")
            Sql(Arregla_Sql("ALTER TABLE CORTC ADD T3PR2CORTC CHAR(3) NOT NULL DEFAULT '003'"), "")
            Sql(Arregla_Sql("ALTER TABLE CORTC ADD T4PR2CORTC CHAR(3) NOT NULL DEFAULT '004'"), "")
            Sql(Arregla_Sql("ALTER TABLE CORTC ADD T5PR2CORTC CHAR(3) NOT NULL DEFAULT '005'"), "")
        Sql(Arregla_Sql("ALTER TABLE CORTC ADD T1PR3CORTC CHAR(3) NOT NULL DEFAULT '001'"), "")
        Sql(Arregla_Sql("ALTER TABLE CORTC ADD T2PR3CORTC CHAR(3) NOT NULL DEFAULT '002'"), "")
            Sql(Arregla_Sql("ALTER TABLE CORTC ADD T3PR3CORTC CHAR(3) NOT NULL DEFAULT '003'"), "")
            Sql(Arregla_Sql("ALTER TABLE CORTC ADD T4PR3CORTC CHAR(3) NOT NULL DEFAULT '004'"), "")
            Sql(Arregla_Sql("ALTER TABLE CORTC ADD T5PR3CORTC CHAR(3) NOT NULL DEFAULT '005'"), "")
            ' Existing DORTT rows are filled with ESTDORTT 'P', an empty PRENDORTT and TRADORTT
            ' '000', since all three columns are NOT NULL with defaults.
            Sql(Arregla_Sql("ALTER TABLE DORTT ADD ESTDORTT CHAR(1) NOT NULL DEFAULT 'P'"), "")
        Sql(Arregla_Sql("ALTER TABLE DORTT ADD PRENDORTT VARCHAR(20) NOT NULL DEFAULT ''"), "")
        Sql(Arregla_Sql("ALTER TABLE DORTT ADD TRADORTT CHAR(3) NOT NULL DEFAULT '000'"), "")
            ' The CFA, HCLI and HPRO additions allow nulls and have no default, so existing rows
            ' start with nulls in these columns.
            Sql(Arregla_Sql("ALTER TABLE CFA ADD SALDESCFA VARCHAR(10)"), "")
            Sql(Arregla_Sql("ALTER TABLE CFA ADD SAEMATCFA VARCHAR(15)"), "")
            Sql(Arregla_Sql("ALTER TABLE CFA ADD SAEDESCFA VARCHAR(15)"), "")
            Sql(Arregla_Sql("ALTER TABLE CFA ADD DVRGANCFA VARCHAR(6)"), "")
        Sql(Arregla_Sql("ALTER TABLE CFA ADD CDOGANCFA VARCHAR(6)"), "")
        Sql(Arregla_Sql("ALTER TABLE HCLI ADD LOTHCLI VARCHAR(20)"), "")
        Sql(Arregla_Sql("ALTER TABLE HPRO ADD LOTHPRO VARCHAR(20)"), "")

        ' The new version is stored only after every statement above has run (or been skipped),
        ' which clears the X marker written at the start.
        MiVersion = NVER
        Sql("UPDATE VERSION SET VER = '" & NVER & "'", "")

        Abriendo.Text = "Nueva versión " & NVER & " actualizada"
        Application.DoEvents()

    End Sub

End Class
