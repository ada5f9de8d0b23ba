' Each Version_ routine moves the database schema up exactly one version, deriving the next
' version string from MiVersion and recording it in the VERSION table. Every routine runs the same
' sequence: it writes an X-prefixed copy of the old version to VERSION, logs through Depura and
' shows progress on Abriendo, runs its own statements through Sql (mostly wrapped in Arregla_Sql),
' and then stores the new version in both MiVersion and VERSION. Because each target is computed
' from MiVersion, the routines must be called one at a time in ascending order, and each leaves
' MiVersion ready for the next. Columns added by earlier steps, such as MMACLG and MGACLG, are
' read by later ones.
Imports System.Data.OleDb
Imports System.Net.Http
Imports System.ServiceProcess
Imports System.Management
Imports Microsoft.PointOfService
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports Prinerex.API_2Captcha
Imports Prinerex.API_2Captcha.Gateways
Imports MimeKit
Imports MailKit.Net.Smtp
Imports MailKit.Search
Imports MailKit
Imports MailKit.Net.Pop3
Imports Gma.QrCodeNet.Encoding

Partial Public Class FR_INICIO
    Inherits System.Windows.Forms.Form

    ' 20220511
    Sub Version_116_117()

        Dim NewVer As String
        ' The three characters from position 3 are read as the version number and incremented. For
        ' example, "01116" gives Mid = "116", Val = 116 and VerNumNew = 117, and a non-numeric
        ' slice makes Val return 0, giving 1.
        Dim VerNumNew As Integer = Val(Mid(MiVersion, 3, 3)) + 1

        ' The first two characters are kept as they are and the number is zero-padded back to
        ' three digits, so "01116" becomes "01" & "117" = "01117".
        NewVer = Mid(MiVersion, 1, 2) & Format(VerNumNew, "000")
        ' Until the final UPDATE at the end of the routine, VERSION holds the old version with an
        ' X in front, so a step that stops partway leaves a value that differs from any completed
        ' version string.
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")
        Depura("Actualizando versión " & MiVersion & " a " & NewVer & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NewVer & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        ' DoEvents lets the form repaint the Abriendo label and cursor while the upgrade keeps the
        ' UI thread busy.
        Application.DoEvents()

        ' TABLA CTS
        If Iniciando7 Then On Error Resume Next
        ' When Iniciando7 is set, the On Error Resume Next above stays active for the rest of the
        ' routine, so a failing statement such as creating an existing table is skipped. Otherwise
        ' the error leaves the routine before VERSION is rewritten, and the X marker stays.
        Sql(Arregla_Sql("CREATE TABLE CTS ( CODCTS DECIMAL, " &
                             " ACCCTS CHAR(15), " &
                             " USUCTS CHAR(8), " &
                             " HORCTS CHAR(25), " &
                             " TXTCTS CHAR(250) )  "))
        ' The unique index makes the database reject a second row with the same CODCTS.
        Sql("CREATE UNIQUE INDEX [I_CTS] ON [CTS]([CODCTS])")

        ' MiVersion is updated in memory before VERSION is rewritten, because the next Version_
        ' routine computes its own target from this value.
        MiVersion = NewVer
        Sql("UPDATE VERSION SET VER = '" & NewVer & "'")
        Abriendo.Text = "Nueva versión " & NewVer & " actualizada"
        Application.DoEvents()

    End Sub

    ' 20220317
    Sub Version_115_116()

        Dim NewVer As String
        Dim VerNumNew As Integer = Val(Mid(MiVersion, 3, 3)) + 1

        NewVer = Mid(MiVersion, 1, 2) & Format(VerNumNew, "000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")
        Depura("Actualizando versión " & MiVersion & " a " & NewVer & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NewVer & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        ' RE1
        If Iniciando7 Then On Error Resume Next
        ' This block runs only against SQL Server. There its own On Error Resume Next lets the
        ' DROP fail harmlessly when I_RE1 does not exist yet.
        If SqlServer Then
            On Error Resume Next
            ' El indice existe se bora y se genera nuevo
            Sql("DROP INDEX RE1.[I_RE1]")
            ' The recreated unique index spans six columns, so RE1 rows are rejected as duplicates
            ' only when all six values match.
            Sql("CREATE UNIQUE INDEX [I_RE1] ON [RE1]([BDERE1],[NRERE1],[DOCRE1],[TIPRE1],[CDCRE1],[NRCRE1])")
            ' On Error GoTo 0 turns off error trapping for the rest of the routine, including any
            ' trapping that Iniciando7 enabled. Errors from the closing VERSION update therefore
            ' propagate.
            On Error GoTo 0
        End If

        MiVersion = NewVer
        Sql("UPDATE VERSION SET VER = '" & NewVer & "'")
        Abriendo.Text = "Nueva versión " & NewVer & " actualizada"
        Application.DoEvents()

    End Sub

    ' 20211216
    Sub Version_114_115()

        Dim NewVer As String
        Dim VerNumNew As Integer = Val(Mid(MiVersion, 3, 3)) + 1

        NewVer = Mid(MiVersion, 1, 2) & Format(VerNumNew, "000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")
        Depura("Actualizando versión " & MiVersion & " a " & NewVer & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NewVer & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        ' HECHOS COMPRA
        If Iniciando7 Then On Error Resume Next
        ' This adds the MEMO column to CO1, and the next statement adds one to PA1. Both share
        ' whatever error mode Iniciando7 selected.
        Sql(Arregla_Sql("ALTER TABLE CO1 ADD AVICO1 MEMO"))

        ' HECHOS ABONO
        Sql(Arregla_Sql("ALTER TABLE PA1 ADD AVIPA1 MEMO"))

        MiVersion = NewVer
        Sql("UPDATE VERSION SET VER = '" & NewVer & "'")
        Abriendo.Text = "Nueva versión " & NewVer & " actualizada"
        Application.DoEvents()

    End Sub

    ' 20211123
    Sub Version_113_114()

        Dim NewVer As String
        Dim VerNumNew As Integer = Val(Mid(MiVersion, 3, 3)) + 1

        NewVer = Mid(MiVersion, 1, 2) & Format(VerNumNew, "000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")
        Depura("Actualizando versión " & MiVersion & " a " & NewVer & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NewVer & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        ' SECTOR
        If Iniciando7 Then On Error Resume Next
        ' Only when Empresa("ERES") is true does DPC get the new column. Every other company still
        ' goes through the version bump, with no schema change.
        If Empresa("ERES") Then
            Sql(Arregla_Sql("ALTER TABLE DPC ADD RprDpc DECIMAL"))
        End If

        MiVersion = NewVer
        Sql("UPDATE VERSION SET VER = '" & NewVer & "'")
        Abriendo.Text = "Nueva versión " & NewVer & " actualizada"
        Application.DoEvents()

    End Sub

    ' 20211103
    Sub Version_112_113()

        Dim NewVer As String
        Dim VerNumNew As Integer = Val(Mid(MiVersion, 3, 3)) + 1

        NewVer = Mid(MiVersion, 1, 2) & Format(VerNumNew, "000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")
        Depura("Actualizando versión " & MiVersion & " a " & NewVer & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NewVer & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        ' DIRECCIONES EN CLIENTE Y PROVEEDOR
        If Iniciando7 Then On Error Resume Next
        ' Every company except HOLI gets the five address columns on CLI and PRO. HOLI's schema is
        ' left untouched, but its version still advances.
        If Not Empresa("HOLI") Then
            Sql(Arregla_Sql("ALTER TABLE CLI ADD DI1CLI CHAR(50)"))
            Sql(Arregla_Sql("ALTER TABLE CLI ADD PO1CLI CHAR(50)"))
            Sql(Arregla_Sql("ALTER TABLE CLI ADD PR1CLI CHAR(35)"))
            Sql(Arregla_Sql("ALTER TABLE CLI ADD CP1CLI CHAR(5)"))
            Sql(Arregla_Sql("ALTER TABLE CLI ADD PA1CLI CHAR(35)"))
            ' The columns must exist before this UPDATE runs. It copies each customer's current
            ' address fields into the new ones, so they start out equal to DIRCLI, POBCLI, PROCLI,
            ' CPOCLI and PAICLI.
            Sql(Arregla_Sql("UPDATE CLI SET DI1CLI = DIRCLI, PO1CLI = POBCLI, PR1CLI = PROCLI, CP1CLI = CPOCLI, PA1CLI = PAICLI"))
            Sql(Arregla_Sql("ALTER TABLE PRO ADD DI1PRO CHAR(50)"))
            Sql(Arregla_Sql("ALTER TABLE PRO ADD PO1PRO CHAR(50)"))
            Sql(Arregla_Sql("ALTER TABLE PRO ADD PR1PRO CHAR(35)"))
            Sql(Arregla_Sql("ALTER TABLE PRO ADD CP1PRO CHAR(5)"))
            Sql(Arregla_Sql("ALTER TABLE PRO ADD PA1PRO CHAR(35)"))
            ' This repeats the copy for suppliers, filling the new PRO columns from the existing
            ' address fields of the same row.
            Sql(Arregla_Sql("UPDATE PRO SET DI1PRO = DIRPRO, PO1PRO = POBPRO, PR1PRO = PROPRO, CP1PRO = CPOPRO, PA1PRO = PAIPRO"))
        End If

        MiVersion = NewVer
        Sql("UPDATE VERSION SET VER = '" & NewVer & "'")
        Abriendo.Text = "Nueva versión " & NewVer & " actualizada"
        Application.DoEvents()

    End Sub

    ' 20211011
    Sub Version_111_112()

        Dim NewVer As String
        Dim VerNumNew As Integer = Val(Mid(MiVersion, 3, 3)) + 1

        NewVer = Mid(MiVersion, 1, 2) & Format(VerNumNew, "000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")
        Depura("Actualizando versión " & MiVersion & " a " & NewVer & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NewVer & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        ' PROCESO
        If Iniciando7 Then On Error Resume Next
        If Empresa("ERES") Then
            Sql(Arregla_Sql("ALTER TABLE DPC ADD PprDpc DECIMAL"))
        End If

        MiVersion = NewVer
        Sql("UPDATE VERSION SET VER = '" & NewVer & "'")
        Abriendo.Text = "Nueva versión " & NewVer & " actualizada"
        Application.DoEvents()

    End Sub

    ' 20210902
    Sub Version_110_111()

        Dim NewVer As String
        Dim VerNumNew As Integer = Val(Mid(MiVersion, 3, 3)) + 1

        NewVer = Mid(MiVersion, 1, 2) & Format(VerNumNew, "000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")
        Depura("Actualizando versión " & MiVersion & " a " & NewVer & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NewVer & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        ' FECHA FABRICACION DE RATO
        If Iniciando7 Then On Error Resume Next
        ' CLG and POG both get the new date column, but only CLG is filled in below, so POG rows
        ' keep a null FFMPOG.
        Sql(Arregla_Sql("ALTER TABLE CLG ADD FFMCLG DATE"))
        Sql(Arregla_Sql("ALTER TABLE POG ADD FFMPOG DATE"))
        ' Months are counted as 30 days each: a FMACLG of 1 March with MMACLG = 2 gives 1 March +
        ' 60 days = 30 April. A null in either column yields a null result.
        Sql("UPDATE CLG SET FFMCLG = FMACLG +  ( MMACLG * 30 )")

        MiVersion = NewVer
        Sql("UPDATE VERSION SET VER = '" & NewVer & "'")
        Abriendo.Text = "Nueva versión " & NewVer & " actualizada"
        Application.DoEvents()

    End Sub

    ' 20210818
    Sub Version_109_110()

        Dim NewVer As String
        Dim VerNumNew As Integer = Val(Mid(MiVersion, 3, 3)) + 1

        NewVer = Mid(MiVersion, 1, 2) & Format(VerNumNew, "000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")
        Depura("Actualizando versión " & MiVersion & " a " & NewVer & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NewVer & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        ' FECHA FABRICACION DE ARTIRULOS
        If Iniciando7 Then On Error Resume Next
        Sql(Arregla_Sql("ALTER TABLE CLG ADD FFGCLG DATE"))
        Sql(Arregla_Sql("ALTER TABLE POG ADD FFGPOG DATE"))
        ' FFGCLG is computed the same way from FVECLG and MGACLG, so MGACLG = 12 adds 360 days,
        ' not a calendar year.
        Sql("UPDATE CLG SET FFGCLG = FVECLG +  ( MGACLG * 30 )")

        MiVersion = NewVer
        Sql("UPDATE VERSION SET VER = '" & NewVer & "'")
        Abriendo.Text = "Nueva versión " & NewVer & " actualizada"
        Application.DoEvents()

    End Sub

    ' 20210622
    Sub Version_108_109()

        Dim NewVer As String
        Dim VerNumNew As Integer = Val(Mid(MiVersion, 3, 3)) + 1

        NewVer = Mid(MiVersion, 1, 2) & Format(VerNumNew, "000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")
        Depura("Actualizando versión " & MiVersion & " a " & NewVer & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NewVer & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        ' PESO CONTENEDOR
        If Iniciando7 Then On Error Resume Next
        ' SMTCLN is added only when Empresa("LAVAN") is true. The statement goes to Sql directly,
        ' without passing through Arregla_Sql.
        If Empresa("LAVAN") Then
            Sql("ALTER TABLE CLN ADD SMTCLN DOUBLE")
        End If

        MiVersion = NewVer
        Sql("UPDATE VERSION SET VER = '" & NewVer & "'")
        Abriendo.Text = "Nueva versión " & NewVer & " actualizada"
        Application.DoEvents()

    End Sub

    ' 20210517
    Sub Version_107_108()

        Dim NewVer As String
        Dim VerNumNew As Integer = Val(Mid(MiVersion, 3, 3)) + 1

        NewVer = Mid(MiVersion, 1, 2) & Format(VerNumNew, "000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")
        Depura("Actualizando versión " & MiVersion & " a " & NewVer & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NewVer & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        ' GARANTIA DIAS
        If Iniciando7 Then On Error Resume Next
        ' MMACLG is created here because Version_110_111 later reads it to compute FFMCLG, so this
        ' step has to run first.
        Sql(Arregla_Sql("ALTER TABLE CLG ADD MMACLG DECIMAL"))
        Sql(Arregla_Sql("ALTER TABLE POG ADD MMAPOG DECIMAL"))

        MiVersion = NewVer
        Sql("UPDATE VERSION SET VER = '" & NewVer & "'")
        Abriendo.Text = "Nueva versión " & NewVer & " actualizada"
        Application.DoEvents()

    End Sub

    ' 20210504
    Sub Version_106_107()

        Dim NewVer As String
        Dim VerNumNew As Integer = Val(Mid(MiVersion, 3, 3)) + 1

        NewVer = Mid(MiVersion, 1, 2) & Format(VerNumNew, "000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")
        Depura("Actualizando versión " & MiVersion & " a " & NewVer & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NewVer & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        ' RENTING
        If Iniciando7 Then On Error Resume Next
        Sql(Arregla_Sql("ALTER TABLE ART ADD RETART CHAR(1)"))
        ' Only the article coded ZVARIOS-SIN gets 'N'. Every other ART row keeps whatever value
        ' the new column starts with.
        Sql("UPDATE ART SET RETART = 'N' WHERE CODART = 'ZVARIOS-SIN' ")

        MiVersion = NewVer
        Sql("UPDATE VERSION SET VER = '" & NewVer & "'")
        Abriendo.Text = "Nueva versión " & NewVer & " actualizada"
        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' This is the earliest step in this group. Later steps add columns to the CLG and POG tables
    ''' it recreates, so it must run before them.
    ''' </summary>
    Sub Version_105_106()

        Dim NewVer As String
        Dim VerNumNew As Integer = Val(Mid(MiVersion, 3, 3)) + 1

        NewVer = Mid(MiVersion, 1, 2) & Format(VerNumNew, "000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")
        Depura("Actualizando versión " & MiVersion & " a " & NewVer & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NewVer & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        ' CLG
        If Iniciando7 Then On Error Resume Next
        ' Dropping CLG discards all its existing rows before it is recreated empty. If the table
        ' is absent and Iniciando7 is off, the DROP error ends the routine before anything else
        ' runs.
        Sql("DROP TABLE CLG")
        Sql(Arregla_Sql("CREATE TABLE CLG ( CLICLG DECIMAL, " &
                             " DIECLG DECIMAL, " &
                             " ARTCLG CHAR(15), " &
                             " LOTCLG CHAR(15), " &
                             " AVICLG MEMO   , " &
                             " FVECLG DATE   , " &
                             " FFUCLG DATE   , " &
                             " FURCLG DATE   , " &
                             " GARCLG CHAR(1), " &
                             " MANCLG CHAR(1), " &
                             " FMACLG DATE   , " &
                             " MGACLG DECIMAL, " &
                             " MRECLG DECIMAL ) "))
        ' The unique key is the combination of CLICLG, DIECLG, ARTCLG and LOTCLG, so each such
        ' combination can appear in only one CLG row.
        Sql("CREATE UNIQUE INDEX [I_CLG] ON [CLG]([CLICLG],[DIECLG],[ARTCLG],[LOTCLG])")

        ' POG
        Sql("DROP TABLE POG")
        Sql(Arregla_Sql("CREATE TABLE POG ( PROPOG DECIMAL, " &
                             " DIEPOG DECIMAL, " &
                             " ARTPOG CHAR(15), " &
                             " LOTPOG CHAR(15), " &
                             " AVIPOG MEMO   , " &
                             " FVEPOG DATE   , " &
                             " FFUPOG DATE   , " &
                             " FURPOG DATE   , " &
                             " GARPOG CHAR(1), " &
                             " MANPOG CHAR(1), " &
                             " FMAPOG DATE   , " &
                             " MGAPOG DECIMAL, " &
                             " MREPOG DECIMAL ) "))
        ' POG's unique key mirrors CLG's, using PROPOG in place of CLICLG.
        Sql("CREATE UNIQUE INDEX [I_POG] ON [POG]([PROPOG],[DIEPOG],[ARTPOG],[LOTPOG])")

        MiVersion = NewVer
        Sql("UPDATE VERSION SET VER = '" & NewVer & "'")
        Abriendo.Text = "Nueva versión " & NewVer & " actualizada"
        Application.DoEvents()

    End Sub


End Class
