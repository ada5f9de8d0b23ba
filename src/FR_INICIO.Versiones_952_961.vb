' Upgrades the database schema one version step at a time, from 952 up to 961, as part of the
' FR_INICIO form. Every method follows the same sequence. It derives the next version from
' MiVersion, marks the VERSION row with an 'X' prefix on the old version, and shows progress on
' the Abriendo label. It then runs its ALTER or CREATE statements through Sql and finally writes
' the new version into both MiVersion and VERSION. MiVersion is shared state, and no method checks
' it against the numbers in its own name. The caller's order therefore decides which schema
' changes end up stamped with which version.
Imports System.Data.OleDb
Imports Microsoft.VisualBasic.FileIO
Imports System.Windows.Forms
Imports System.ServiceProcess
Imports System.Management
Imports CrystalDecisions.CrystalReports.Engine
Imports System.Drawing.Printing
Imports System.Net.Sockets
Imports System.Security.Cryptography
Imports MailKit
Imports MimeKit
Imports MimeKit.Text
Imports Microsoft.SqlServer
Imports Microsoft.ReportingServices
Imports [Select].Pdf

Partial Public Class FR_INICIO
    Inherits System.Windows.Forms.Form

    Sub Version_960_961()
        '-----------------------------------------------------------------------DAC VAR Bancos Extra
        Dim ver As String
        ' The new version keeps the first two characters of MiVersion and adds one to the three
        ' characters after them. For example, "01960" gives 960 + 1 = 961, so the new version is
        ' "01961". A numeric part of 999 would format as "1000", making the string one character
        ' longer. A non-numeric part gives Val = 0 and so "001".
        Dim MiNumero As Integer
        MiNumero = Val(Mid(MiVersion, 3, 3)) + 1
        ver = Mid(MiVersion, 1, 2) & Format(MiNumero, "000")
        ' The 'X' prefix records that the upgrade from MiVersion has started but not finished. If
        ' an error leaves the method before the final UPDATE, VERSION keeps this X-marked value
        ' instead of the new version.
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        ' Depura records the step, including the Glo_Catalogo value, so the log shows which
        ' catalogue was upgraded.
        Depura("Actualizando versión " & MiVersion & " a " & ver & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & ver & ". Espere..."
        ' The wait cursor and DoEvents let the label text repaint before the slower schema
        ' statements run on the UI thread.
        Cursor.Current = Cursors.WaitCursor
        System.Windows.Forms.Application.DoEvents()
        ' The error handler is armed only when Iniciando7 is true, and only after the X-marker has
        ' been written. From here on, a failing statement is skipped, for example when the column
        ' already exists, and the remaining statements still run. When Iniciando7 is false, no
        ' handler is set.
        If Iniciando7 Then On Error Resume Next
        Dim miSql As String
        ' Each of the four tables gets a one-character column whose name ends with the table's own
        ' name, following the naming pattern used throughout these steps.
        miSql = "ALTER TABLE CRC ADD ENVASNCRC CHAR(1)"
        Sql(Arregla_Sql(miSql), "", False, True)
        miSql = "ALTER TABLE CPC ADD ENVASNCPC CHAR(1)"
        Sql(Arregla_Sql(miSql), "", False, True)
        miSql = "ALTER TABLE CAC ADD ENVASNCAC CHAR(1)"
        Sql(Arregla_Sql(miSql), "", False, True)
        miSql = "ALTER TABLE CFC ADD ENVASNCFC CHAR(1)"
        Sql(Arregla_Sql(miSql), "", False, True)

        ' These four DECIMAL columns on DAC sit next to the ENVASN flags above but are unrelated
        ' to them. Like every column statement here, the text goes through Arregla_Sql before Sql
        ' runs it.
        miSql = "ALTER TABLE DAC ADD PVPARTDAC DECIMAL"
        Sql(Arregla_Sql(miSql), "", False, True)
        miSql = "ALTER TABLE DAC ADD DT1ARTDAC DECIMAL"
        Sql(Arregla_Sql(miSql), "", False, True)
        miSql = "ALTER TABLE DAC ADD DT2ARTDAC DECIMAL"
        Sql(Arregla_Sql(miSql), "", False, True)
        miSql = "ALTER TABLE DAC ADD DT3ARTDAC DECIMAL"
        Sql(Arregla_Sql(miSql), "", False, True)

        ' MiVersion is updated before VERSION, so the next step called derives its own number from
        ' this new value.
        MiVersion = ver
        ' Writing the plain version without the 'X' marks the step as complete.
        Sql("UPDATE VERSION SET VER = '" & ver & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & ver & " actualizada"
        System.Windows.Forms.Application.DoEvents()
    End Sub
    Sub Version_959_960()
        '-----------------------------------------------------------------------CON Mensaje
        Dim ver As String
        Dim MiNumero As Integer
        MiNumero = Val(Mid(MiVersion, 3, 3)) + 1
        ver = Mid(MiVersion, 1, 2) & Format(MiNumero, "000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & ver & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & ver & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        System.Windows.Forms.Application.DoEvents()
        If Iniciando7 Then On Error Resume Next
        Dim miSql As String
        ' This step makes a single schema change, on CLI.
        miSql = "ALTER TABLE CLI ADD ENVASNCLI CHAR(1)"
        Sql(Arregla_Sql(miSql), "", False, True)

        MiVersion = ver
        Sql("UPDATE VERSION SET VER = '" & ver & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & ver & " actualizada"
        System.Windows.Forms.Application.DoEvents()
    End Sub
    Sub Version_958_959()
        '-----------------------------------------------------------------------DRP CHVGPAR DRC DTOFAM
        Dim ver As String
        Dim MiNumero As Integer
        MiNumero = Val(Mid(MiVersion, 3, 3)) + 1
        ver = Mid(MiVersion, 1, 2) & Format(MiNumero, "000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & ver & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & ver & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        System.Windows.Forms.Application.DoEvents()
        If Iniciando7 Then On Error Resume Next
        Dim miSql As String
        ' The same CHAR(1) column is added to all eight detail tables: the four whose names end in
        ' P first, then the four ending in C. Each column name takes its table's name as a suffix.
        miSql = "ALTER TABLE DRP ADD COUDRP CHAR(1)"
        Sql(Arregla_Sql(miSql), "", False, True)
        miSql = "ALTER TABLE DPP ADD COUDPP CHAR(1)"
        Sql(Arregla_Sql(miSql), "", False, True)
        miSql = "ALTER TABLE DAP ADD COUDAP CHAR(1)"
        Sql(Arregla_Sql(miSql), "", False, True)
        miSql = "ALTER TABLE DFP ADD COUDFP CHAR(1)"
        Sql(Arregla_Sql(miSql), "", False, True)

        miSql = "ALTER TABLE DRC ADD COUDRC CHAR(1)"
        Sql(Arregla_Sql(miSql), "", False, True)
        miSql = "ALTER TABLE DPC ADD COUDPC CHAR(1)"
        Sql(Arregla_Sql(miSql), "", False, True)
        miSql = "ALTER TABLE DAC ADD COUDAC CHAR(1)"
        Sql(Arregla_Sql(miSql), "", False, True)
        miSql = "ALTER TABLE DFC ADD COUDFC CHAR(1)"
        Sql(Arregla_Sql(miSql), "", False, True)

        ' PRECAJ decimal columns follow the same eight-table pattern as the COU columns above.
        miSql = "ALTER TABLE DRP ADD PRECAJDRP DECIMAL"
        Sql(Arregla_Sql(miSql), "", False, True)
        miSql = "ALTER TABLE DPP ADD PRECAJDPP DECIMAL"
        Sql(Arregla_Sql(miSql), "", False, True)
        miSql = "ALTER TABLE DAP ADD PRECAJDAP DECIMAL"
        Sql(Arregla_Sql(miSql), "", False, True)
        miSql = "ALTER TABLE DFP ADD PRECAJDFP DECIMAL"
        Sql(Arregla_Sql(miSql), "", False, True)

        miSql = "ALTER TABLE DRC ADD PRECAJDRC DECIMAL"
        Sql(Arregla_Sql(miSql), "", False, True)
        miSql = "ALTER TABLE DPC ADD PRECAJDPC DECIMAL"
        Sql(Arregla_Sql(miSql), "", False, True)
        miSql = "ALTER TABLE DAC ADD PRECAJDAC DECIMAL"
        Sql(Arregla_Sql(miSql), "", False, True)
        miSql = "ALTER TABLE DFC ADD PRECAJDFC DECIMAL"
        Sql(Arregla_Sql(miSql), "", False, True)


        MiVersion = ver
        Sql("UPDATE VERSION SET VER = '" & ver & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & ver & " actualizada"
        System.Windows.Forms.Application.DoEvents()
    End Sub
    Sub Version_957_958()
        Dim ver As String
        Dim MiNumero As Integer, j As Short
        ' j is a Short counter, used only by the two CESCO loops further down.
        MiNumero = Val(Mid(MiVersion, 3, 3)) + 1
        ver = Mid(MiVersion, 1, 2) & Format(MiNumero, "000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & ver & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & ver & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        System.Windows.Forms.Application.DoEvents()
        If Iniciando7 Then On Error Resume Next
        Dim miSql As String
        ' The statement widens DESMODE to VARCHAR(100), matching the width of the two MODE columns
        ' added next.
        miSql = "ALTER TABLE MODE ALTER COLUMN DESMODE VARCHAR(100)"
        Sql(Arregla_Sql(miSql), "", False, True)
        miSql = "ALTER TABLE MODE ADD CLIEMODE VARCHAR(100)"
        Sql(Arregla_Sql(miSql), "", False, True)
        miSql = "ALTER TABLE MODE ADD COLEMODE VARCHAR(100)"
        Sql(Arregla_Sql(miSql), "", False, True)
        ' Because TIPOMODE is NOT NULL, it needs a default so that rows already in MODE receive a
        ' value, here 'V', when the column is added.
        miSql = "ALTER TABLE MODE ADD TIPOMODE CHAR(1) NOT NULL DEFAULT 'V'"
        Sql(Arregla_Sql(miSql), "", False, True)
        ' FC1DESCO to FC5DESCO are each widened to VARCHAR(25) with identical statements.
        miSql = "ALTER TABLE DESCO ALTER COLUMN FC1DESCO VARCHAR(25)"
        Sql(Arregla_Sql(miSql), "", False, True)
        miSql = "ALTER TABLE DESCO ALTER COLUMN FC2DESCO VARCHAR(25)"
        Sql(Arregla_Sql(miSql), "", False, True)
        miSql = "ALTER TABLE DESCO ALTER COLUMN FC3DESCO VARCHAR(25)"
        Sql(Arregla_Sql(miSql), "", False, True)
        miSql = "ALTER TABLE DESCO ALTER COLUMN FC4DESCO VARCHAR(25)"
        Sql(Arregla_Sql(miSql), "", False, True)
        miSql = "ALTER TABLE DESCO ALTER COLUMN FC5DESCO VARCHAR(25)"
        Sql(Arregla_Sql(miSql), "", False, True)
        miSql = "ALTER TABLE DESCO ADD PORDESCO DECIMAL"
        Sql(Arregla_Sql(miSql), "", False, True)
        ' The first loop adds P0101CESCO to P0120CESCO, and the second adds P0201CESCO to
        ' P0220CESCO. That makes 40 DECIMAL columns, with Format(j, "00") supplying the two-digit
        ' suffix.
        For j = 1 To 20
            miSql = "ALTER TABLE CESCO ADD P01" & Format(j, "00") & "CESCO DECIMAL"
            Sql(Arregla_Sql(miSql), "", False, True)
        Next
        For j = 1 To 20
            miSql = "ALTER TABLE CESCO ADD P02" & Format(j, "00") & "CESCO DECIMAL"
            Sql(Arregla_Sql(miSql), "", False, True)
        Next
        miSql = "ALTER TABLE CESCO ADD CTALLCESCO DECIMAL"
        Sql(Arregla_Sql(miSql), "", False, True)
        ' This ALTER relies on DORTT existing, and DORTT is created by Version_955_956. That step
        ' must therefore run before this one.
        miSql = "ALTER TABLE DORTT ADD PREDORTT DECIMAL"
        Sql(Arregla_Sql(miSql), "", False, True)


        MiVersion = ver
        Sql("UPDATE VERSION SET VER = '" & ver & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & ver & " actualizada"
        System.Windows.Forms.Application.DoEvents()
    End Sub
    Sub Version_956_957()
        Dim ver As String
        Dim MiNumero As Integer
        MiNumero = Val(Mid(MiVersion, 3, 3)) + 1
        ver = Mid(MiVersion, 1, 2) & Format(MiNumero, "000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & ver & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & ver & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        System.Windows.Forms.Application.DoEvents()
        If Iniciando7 Then On Error Resume Next

        ' This step makes no schema change. It only writes the X-marker, then moves the version
        ' number forward by one.
        MiVersion = ver
        Sql("UPDATE VERSION SET VER = '" & ver & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & ver & " actualizada"
        System.Windows.Forms.Application.DoEvents()
    End Sub
    Sub Version_955_956()
        Dim ver As String
        Dim MiNumero As Integer
        MiNumero = Val(Mid(MiVersion, 3, 3)) + 1
        ver = Mid(MiVersion, 1, 2) & Format(MiNumero, "000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & ver & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & ver & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        System.Windows.Forms.Application.DoEvents()
        If Iniciando7 Then On Error Resume Next
        Dim miSql As String
        ' DORTT holds one row per series, number and line. Twenty integer columns, C01DORTT to
        ' C20DORTT, mirror the 20-position layout used by the CESCO columns added later. FECDORTT
        ' and PRODORTT are the only columns declared NOT NULL.
        miSql = "CREATE TABLE DORTT ( SERDORTT CHAR(3), " _
                 & " NUMDORTT INT, " _
                 & " LINDORTT INT, " _
                 & " MODDORTT CHAR(15), " _
                 & " COLDORTT CHAR(4), " _
                 & " FECDORTT DATE NOT NULL, " _
                 & " PRODORTT INTEGER NOT NULL, " _
                 & " CLVDORTT CHAR(1), " _
                 & " OBSDORTT VARCHAR(65), " _
                 & " C01DORTT INT, " _
                 & " C02DORTT INT, " _
                 & " C03DORTT INT, " _
                 & " C04DORTT INT, " _
                 & " C05DORTT INT, " _
                 & " C06DORTT INT, " _
                 & " C07DORTT INT, " _
                 & " C08DORTT INT, " _
                 & " C09DORTT INT, " _
                 & " C10DORTT INT, " _
                 & " C11DORTT INT, " _
                 & " C12DORTT INT, " _
                 & " C13DORTT INT, " _
                 & " C14DORTT INT, " _
                 & " C15DORTT INT, " _
                 & " C16DORTT INT, " _
                 & " C17DORTT INT, " _
                 & " C18DORTT INT, " _
                 & " C19DORTT INT, " _
                 & " C20DORTT INT) "
        Sql(Arregla_Sql(miSql), "", False, True)
        ' The unique index on series, number and line stops two rows from sharing a line. The same
        ' statement is sent whether SqlServer is true or false, and it is not passed through
        ' Arregla_Sql.
        Sql("CREATE UNIQUE INDEX [I_DORTT] ON [DORTT]([SERDORTT],[NUMDORTT],[LINDORTT])", "", False, True)

        MiVersion = ver
        Sql("UPDATE VERSION SET VER = '" & ver & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & ver & " actualizada"
        System.Windows.Forms.Application.DoEvents()
    End Sub
    Sub Version_954_955()
        Dim ver As String
        Dim MiNumero As Integer
        MiNumero = Val(Mid(MiVersion, 3, 3)) + 1
        ver = Mid(MiVersion, 1, 2) & Format(MiNumero, "000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & ver & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & ver & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        System.Windows.Forms.Application.DoEvents()
        If Iniciando7 Then On Error Resume Next
        Dim miSql As String
        ' The EST column is added only to DRP and DAP, not to the other detail tables.
        miSql = "ALTER TABLE DRP ADD ESTDRP CHAR(1)"
        Sql(Arregla_Sql(miSql), "", False, True)
        miSql = "ALTER TABLE DAP ADD ESTDAP CHAR(1)"
        Sql(Arregla_Sql(miSql), "", False, True)
        ' DESCO, DORTM and PRM each receive a one-character column in the same step.
        miSql = "ALTER TABLE DESCO ADD PRIDESCO CHAR(1)"
        Sql(Arregla_Sql(miSql), "", False, True)
        miSql = "ALTER TABLE DORTM ADD PRIDORTM CHAR(1)"
        Sql(Arregla_Sql(miSql), "", False, True)
        miSql = "ALTER TABLE PRM ADD BLQPRM CHAR(1)"
        Sql(Arregla_Sql(miSql), "", False, True)

        MiVersion = ver
        Sql("UPDATE VERSION SET VER = '" & ver & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & ver & " actualizada"
        System.Windows.Forms.Application.DoEvents()
    End Sub
    Sub Version_953_954()
        Dim ver As String
        Dim MiNumero As Integer
        MiNumero = Val(Mid(MiVersion, 3, 3)) + 1
        ver = Mid(MiVersion, 1, 2) & Format(MiNumero, "000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & ver & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & ver & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        System.Windows.Forms.Application.DoEvents()
        If Iniciando7 Then On Error Resume Next
        Dim miSql As String
        ' The CLN column is added without any condition.
        miSql = "ALTER TABLE CLN ADD KOUCLN CHAR(1)"
        Sql(Arregla_Sql(miSql), "", False, True)
        ' ART gets its new column only when Se_Sustituye_Tabla("ART") returns False. Otherwise
        ' this step leaves ART untouched.
        If Se_Sustituye_Tabla("ART") = False Then
            miSql = "ALTER TABLE ART ADD KOUPROART CHAR(1)"
            Sql(Arregla_Sql(miSql), "", False, True)
        End If
        MiVersion = ver
        Sql("UPDATE VERSION SET VER = '" & ver & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & ver & " actualizada"
        System.Windows.Forms.Application.DoEvents()
    End Sub
    Sub Version_952_953()
        '-----------------------------------------------------------------------CGL UNINEG
        Dim ver As String
        Dim MiNumero As Integer
        MiNumero = Val(Mid(MiVersion, 3, 3)) + 1
        ver = Mid(MiVersion, 1, 2) & Format(MiNumero, "000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & ver & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & ver & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        System.Windows.Forms.Application.DoEvents()
        If Iniciando7 Then On Error Resume Next
        Dim miSql As String
        ' CAM is created with a mandatory integer code and name, plus a free-text OBSCAM column.
        miSql = "CREATE TABLE CAM ( CODCAM INTEGER NOT NULL , " _
                 & " NOMCAM VARCHAR(65) NOT NULL , " _
                 & " OBSCAM TEXT  )"
        Sql(Arregla_Sql(miSql), "", False, True)
        ' The key on CODCAM depends on the SqlServer flag. When it is false, a unique index is
        ' created. When it is true, a clustered primary key constraint is added WITH NOCHECK on
        ' the PRIMARY filegroup. Both forms are sent to Sql directly, not through Arregla_Sql.
        If Not SqlServer Then
            Sql("CREATE UNIQUE INDEX [I_CAM] ON [CAM]([CODCAM])", "", False, True)
        Else
            Sql("ALTER TABLE [CAM] WITH NOCHECK ADD CONSTRAINT [I_CAM] PRIMARY KEY CLUSTERED ([CODCAM]) ON [PRIMARY]", "", False, True)
        End If
        ' MARCCO and CAMCCO are added to CCO. CAMCCO is an INTEGER, the same type as CODCAM in the
        ' new CAM table.
        miSql = "ALTER TABLE CCO ADD MARCCO CHAR(5)"
        Sql(Arregla_Sql(miSql), "", False, True)
        miSql = "ALTER TABLE CCO ADD CAMCCO INTEGER"
        Sql(Arregla_Sql(miSql), "", False, True)

        ' DRP alone receives MAR and PVP decimal columns. DTEC is then added to DRP and to all
        ' seven other detail tables.
        miSql = "ALTER TABLE DRP ADD MARDRP DECIMAL"
        Sql(Arregla_Sql(miSql), "", False, True)
        miSql = "ALTER TABLE DRP ADD PVPDRP DECIMAL"
        Sql(Arregla_Sql(miSql), "", False, True)
        miSql = "ALTER TABLE DRP ADD DTECDRP MEMO"
        Sql(Arregla_Sql(miSql), "", False, True)

        ' The MEMO column is repeated for the remaining seven detail tables, with each name ending
        ' in its table's name. Under the handler armed above, a table that fails is skipped and
        ' the rest are still altered.
        miSql = "ALTER TABLE DPP ADD DTECDPP MEMO"
        Sql(Arregla_Sql(miSql), "", False, True)
        miSql = "ALTER TABLE DAP ADD DTECDAP MEMO"
        Sql(Arregla_Sql(miSql), "", False, True)
        miSql = "ALTER TABLE DFP ADD DTECDFP MEMO"
        Sql(Arregla_Sql(miSql), "", False, True)
        miSql = "ALTER TABLE DRC ADD DTECDRC MEMO"
        Sql(Arregla_Sql(miSql), "", False, True)
        miSql = "ALTER TABLE DPC ADD DTECDPC MEMO"
        Sql(Arregla_Sql(miSql), "", False, True)
        miSql = "ALTER TABLE DAC ADD DTECDAC MEMO"
        Sql(Arregla_Sql(miSql), "", False, True)
        miSql = "ALTER TABLE DFC ADD DTECDFC MEMO"
        Sql(Arregla_Sql(miSql), "", False, True)

        ' As in every step, MiVersion changes before VERSION is rewritten. The Abriendo label then
        ' shows that the step has completed.
        MiVersion = ver
        Sql("UPDATE VERSION SET VER = '" & ver & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & ver & " actualizada"
        System.Windows.Forms.Application.DoEvents()
    End Sub
End Class
