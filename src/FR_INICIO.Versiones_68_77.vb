' Upgrades the database schema one version at a time, with each method moving the stored version
' up by exactly one step. Every step works out its target version from the current MiVersion,
' writes the old version prefixed with X into VERSION, and logs and shows progress on Abriendo. It
' then runs its table, column, index or data statements through Sql and records the new version in
' both MiVersion and VERSION. The target comes from MiVersion, not from the method name, so the
' steps must run in ascending order, each one seeing the value the previous step left. While
' Iniciando7 is true, a failing statement after the progress display is skipped rather than ending
' the step.
Imports System.IO.Ports
Imports System.Drawing.Printing
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Net.Mail

Imports System.Data.SqlClient
Imports System.Drawing.Imaging

Partial Public Class FR_INICIO
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Adds lookup indexes on the client and provider columns of several tables, and on FECCAS in
    ''' CAS, but only when SqlServer is true; on other engines it still advances the version without
    ''' touching the schema.
    ''' </summary>
    Sub Version_76_77()
        Dim V77 As String
        ' Characters 3 to 5 of MiVersion hold the step number and the first two characters are
        ' kept as they are; for example "01076" gives Val("076") + 1 = 77, formatted as "077", so
        ' the target becomes "01077".
        Dim NV As Integer = Val(Mid(MiVersion, 3, 3)) + 1
        V77 = Mid(MiVersion, 1, 2) & Format(NV, "000")
        ' Marks the row as mid-upgrade before any change runs, so if the step stops partway,
        ' VERSION holds the X-prefixed old value instead of either clean version.
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & V77 & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & V77 & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        ' Resume Next is switched on only when Iniciando7 is true and only from here on, so the X
        ' marker write above is not covered; otherwise an error leaves the step and the version is
        ' not advanced.
        If Iniciando7 Then On Error Resume Next

        ' These index statements are sent to Sql directly, not through Arregla_Sql, unlike the
        ' column and table statements in the other steps.
        If SqlServer Then
            Sql("CREATE INDEX [I_CAR_CLI] ON [CAR]([CLICAR])", "", False, True)
            Sql("CREATE INDEX [I_CPR_PRO] ON [CPR]([PROCPR])", "", False, True)
            Sql("CREATE INDEX [I_CRC_CLI] ON [CRC]([CLICRC])", "", False, True)
            Sql("CREATE INDEX [I_CPC_CLI] ON [CPC]([CLICPC])", "", False, True)
            Sql("CREATE INDEX [I_CAC_CLI] ON [CAC]([CLICAC])", "", False, True)
            Sql("CREATE INDEX [I_CFC_CLI] ON [CFC]([CLICFC])", "", False, True)
            Sql("CREATE INDEX [I_CRP_PRO] ON [CRP]([PROCRP])", "", False, True)
            Sql("CREATE INDEX [I_CPP_PRO] ON [CPP]([PROCPP])", "", False, True)
            Sql("CREATE INDEX [I_CAP_PRO] ON [CAP]([PROCAP])", "", False, True)
            Sql("CREATE INDEX [I_CFP_PRO] ON [CFP]([PROCFP])", "", False, True)
            Sql("CREATE INDEX [I_CAS_FEC] ON [CAS]([FECCAS])", "", False, True)
        End If

        ' Updating MiVersion first means the next step in the chain derives its own target from
        ' this new value, even before the VERSION row is written.
        MiVersion = V77
        Sql("UPDATE VERSION SET VER = '" & V77 & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & V77 & " actualizada"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Adds a 250-character CONCFGLIS column to CFGLIS, following the pattern used throughout: the
    ''' column name ends with the table name.
    ''' </summary>
    Sub Version_75_76()
        Dim V76 As String
        Dim NV As Integer = Val(Mid(MiVersion, 3, 3)) + 1
        V76 = Mid(MiVersion, 1, 2) & Format(NV, "000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & V76 & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & V76 & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next

        Dim SQ001 As String = "ALTER TABLE CFGLIS ADD CONCFGLIS CHAR(250)"
        Sql(Arregla_Sql(SQ001), "", False, True)

        MiVersion = V76
        Sql("UPDATE VERSION SET VER = '" & V76 & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & V76 & " actualizada"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Creates three tables, each with a unique index on a year column plus one key column, so only
    ''' one row can exist per pair. M01 is keyed by article and holds twelve numbered columns in
    ''' each of four groups (UC, UV, IC, IV). M02 is keyed by client and holds only the IV group,
    ''' and M03 is keyed by provider and holds only the IC group.
    ''' </summary>
    Sub Version_74_75()
        Dim V75 As String
        Dim NV As Integer = Val(Mid(MiVersion, 3, 3)) + 1
        V75 = Mid(MiVersion, 1, 2) & Format(NV, "000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & V75 & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & V75 & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next

        ' Column names are built as group prefix, two-digit number and table name, so UC01M01
        ' through IV12M01 give 48 value columns besides ANOM01 and ARTM01.
        Dim SQ001 As String = "CREATE TABLE M01 (" &
            " ANOM01 DECIMAL, " &
            " ARTM01 CHAR(15), " &
            " UC01M01 DECIMAL, " &
            " UC02M01 DECIMAL, " &
            " UC03M01 DECIMAL, " &
            " UC04M01 DECIMAL, " &
            " UC05M01 DECIMAL, " &
            " UC06M01 DECIMAL, " &
            " UC07M01 DECIMAL, " &
            " UC08M01 DECIMAL, " &
            " UC09M01 DECIMAL, " &
            " UC10M01 DECIMAL, " &
            " UC11M01 DECIMAL, " &
            " UC12M01 DECIMAL, " &
            " UV01M01 DECIMAL, " &
            " UV02M01 DECIMAL, " &
            " UV03M01 DECIMAL, " &
            " UV04M01 DECIMAL, " &
            " UV05M01 DECIMAL, " &
            " UV06M01 DECIMAL, " &
            " UV07M01 DECIMAL, " &
            " UV08M01 DECIMAL, " &
            " UV09M01 DECIMAL, " &
            " UV10M01 DECIMAL, " &
            " UV11M01 DECIMAL, " &
            " UV12M01 DECIMAL, " &
            " IC01M01 DECIMAL, " &
            " IC02M01 DECIMAL, " &
            " IC03M01 DECIMAL, " &
            " IC04M01 DECIMAL, " &
            " IC05M01 DECIMAL, " &
            " IC06M01 DECIMAL, " &
            " IC07M01 DECIMAL, " &
            " IC08M01 DECIMAL, " &
            " IC09M01 DECIMAL, " &
            " IC10M01 DECIMAL, " &
            " IC11M01 DECIMAL, " &
            " IC12M01 DECIMAL, " &
            " IV01M01 DECIMAL, " &
            " IV02M01 DECIMAL, " &
            " IV03M01 DECIMAL, " &
            " IV04M01 DECIMAL, " &
            " IV05M01 DECIMAL, " &
            " IV06M01 DECIMAL, " &
            " IV07M01 DECIMAL, " &
            " IV08M01 DECIMAL, " &
            " IV09M01 DECIMAL, " &
            " IV10M01 DECIMAL, " &
            " IV11M01 DECIMAL, " &
            " IV12M01 DECIMAL )  "
        Sql(Arregla_Sql(SQ001), "", False, True)
        ' This index must be created after its table exists; if the CREATE TABLE failed while
        ' errors are being skipped, this statement fails too and is skipped as well.
        Sql("CREATE UNIQUE INDEX [I_M01] ON [M01]([ANOM01],[ARTM01])", "", False, True)

        Dim SQ002 As String = "CREATE TABLE M02 (" &
            " ANOM02 DECIMAL, " &
            " CLIM02 DECIMAL, " &
            " IV01M02 DECIMAL, " &
            " IV02M02 DECIMAL, " &
            " IV03M02 DECIMAL, " &
            " IV04M02 DECIMAL, " &
            " IV05M02 DECIMAL, " &
            " IV06M02 DECIMAL, " &
            " IV07M02 DECIMAL, " &
            " IV08M02 DECIMAL, " &
            " IV09M02 DECIMAL, " &
            " IV10M02 DECIMAL, " &
            " IV11M02 DECIMAL, " &
            " IV12M02 DECIMAL )  "
        Sql(Arregla_Sql(SQ002), "", False, True)
        ' M02 is unique per year and CLIM02, so a second row for the same client in the same year
        ' is rejected.
        Sql("CREATE UNIQUE INDEX [I_M02] ON [M02]([ANOM02],[CLIM02])", "", False, True)

        Dim SQ003 As String = "CREATE TABLE M03 (" &
            " ANOM03 DECIMAL, " &
            " PROM03 DECIMAL, " &
            " IC01M03 DECIMAL, " &
            " IC02M03 DECIMAL, " &
            " IC03M03 DECIMAL, " &
            " IC04M03 DECIMAL, " &
            " IC05M03 DECIMAL, " &
            " IC06M03 DECIMAL, " &
            " IC07M03 DECIMAL, " &
            " IC08M03 DECIMAL, " &
            " IC09M03 DECIMAL, " &
            " IC10M03 DECIMAL, " &
            " IC11M03 DECIMAL, " &
            " IC12M03 DECIMAL )  "
        Sql(Arregla_Sql(SQ003), "", False, True)
        ' M03 is unique per year and PROM03, mirroring M02 but for providers.
        Sql("CREATE UNIQUE INDEX [I_M03] ON [M03]([ANOM03],[PROM03])", "", False, True)

        MiVersion = V75
        Sql("UPDATE VERSION SET VER = '" & V75 & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & V75 & " actualizada"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Adds one DECIMAL column, CTRCAJ, to CAJ; existing rows are not backfilled, so the new column
    ''' stays empty for them.
    ''' </summary>
    Sub Version_73_74()
        Dim V74 As String
        Dim NV As Integer = Val(Mid(MiVersion, 3, 3)) + 1
        V74 = Mid(MiVersion, 1, 2) & Format(NV, "000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & V74 & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & V74 & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next


        Dim SQ001 As String = "ALTER TABLE CAJ ADD CTRCAJ DECIMAL"
        Sql(Arregla_Sql(SQ001), "", False, True)

        MiVersion = V74
        Sql("UPDATE VERSION SET VER = '" & V74 & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & V74 & " actualizada"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Adds a CAJ-prefixed DECIMAL column to each of CRC, CPC, CAC and CFC; the column name is
    ''' always CAJ followed by the table name.
    ''' </summary>
    Sub Version_72_73()
        Dim V73 As String
        Dim NV As Integer = Val(Mid(MiVersion, 3, 3)) + 1
        V73 = Mid(MiVersion, 1, 2) & Format(NV, "000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & V73 & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & V73 & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next


        Dim SQ001 As String = "ALTER TABLE CRC ADD CAJCRC DECIMAL"
        Sql(Arregla_Sql(SQ001), "", False, True)
        Dim SQ002 As String = "ALTER TABLE CPC ADD CAJCPC DECIMAL"
        Sql(Arregla_Sql(SQ002), "", False, True)
        Dim SQ003 As String = "ALTER TABLE CAC ADD CAJCAC DECIMAL"
        Sql(Arregla_Sql(SQ003), "", False, True)
        Dim SQ004 As String = "ALTER TABLE CFC ADD CAJCFC DECIMAL"
        Sql(Arregla_Sql(SQ004), "", False, True)


        MiVersion = V73
        Sql("UPDATE VERSION SET VER = '" & V73 & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & V73 & " actualizada"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Adds an NU3-prefixed DECIMAL column to the same four tables, CRC, CPC, CAC and CFC, named
    ''' the same way as in the previous step.
    ''' </summary>
    Sub Version_71_72()
        Dim V72 As String
        Dim NV As Integer = Val(Mid(MiVersion, 3, 3)) + 1
        V72 = Mid(MiVersion, 1, 2) & Format(NV, "000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & V72 & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & V72 & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next


        Dim SQ001 As String = "ALTER TABLE CRC ADD NU3CRC DECIMAL"
        Sql(Arregla_Sql(SQ001), "", False, True)
        Dim SQ002 As String = "ALTER TABLE CPC ADD NU3CPC DECIMAL"
        Sql(Arregla_Sql(SQ002), "", False, True)
        Dim SQ003 As String = "ALTER TABLE CAC ADD NU3CAC DECIMAL"
        Sql(Arregla_Sql(SQ003), "", False, True)
        Dim SQ004 As String = "ALTER TABLE CFC ADD NU3CFC DECIMAL"
        Sql(Arregla_Sql(SQ004), "", False, True)


        MiVersion = V72
        Sql("UPDATE VERSION SET VER = '" & V72 & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & V72 & " actualizada"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Adds HOR and PAG columns to CRC, CPC, CAC and CFC, HORCAJ to CAJ, and user, CAJ and HOR
    ''' columns to COB and PAG. Only HORCAJ is filled in for existing rows.
    ''' </summary>
    Sub Version_70_71()
        Dim V71 As String
        Dim NV As Integer = Val(Mid(MiVersion, 3, 3)) + 1
        V71 = Mid(MiVersion, 1, 2) & Format(NV, "000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & V71 & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & V71 & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next


        Dim SQ001 As String = "ALTER TABLE CAJ ADD HORCAJ DECIMAL"
        Sql(Arregla_Sql(SQ001), "", False, True)
        ' Sets HORCAJ to 0 on every existing CAJ row so none is left empty; it has to run after
        ' the ALTER above has added the column.
        Dim SQ002 As String = "UPDATE CAJ SET HORCAJ = 0"
        Sql(Arregla_Sql(SQ002), "", False, True)
        Dim SQ025 As String = "ALTER TABLE CRC ADD HORCRC DECIMAL"
        Sql(Arregla_Sql(SQ025), "", False, True)
        Dim SQ029 As String = "ALTER TABLE CRC ADD PAGCRC DECIMAL"
        Sql(Arregla_Sql(SQ029), "", False, True)
        Dim SQ026 As String = "ALTER TABLE CPC ADD HORCPC DECIMAL"
        Sql(Arregla_Sql(SQ026), "", False, True)
        Dim SQ030 As String = "ALTER TABLE CPC ADD PAGCPC DECIMAL"
        Sql(Arregla_Sql(SQ030), "", False, True)
        Dim SQ027 As String = "ALTER TABLE CAC ADD HORCAC DECIMAL"
        Sql(Arregla_Sql(SQ027), "", False, True)
        Dim SQ031 As String = "ALTER TABLE CAC ADD PAGCAC DECIMAL"
        Sql(Arregla_Sql(SQ031), "", False, True)
        Dim SQ028 As String = "ALTER TABLE CFC ADD HORCFC DECIMAL"
        Sql(Arregla_Sql(SQ028), "", False, True)
        Dim SQ032 As String = "ALTER TABLE CFC ADD PAGCFC DECIMAL"
        Sql(Arregla_Sql(SQ032), "", False, True)

        ' The user column is CHAR(8) in both COB and PAG, so values longer than eight characters
        ' will not fit.
        Dim SQ003 As String = "ALTER TABLE COB ADD USUCOB CHAR(8)"
        Sql(Arregla_Sql(SQ003), "", False, True)
        Dim SQ004 As String = "ALTER TABLE COB ADD CAJCOB DECIMAL"
        Sql(Arregla_Sql(SQ004), "", False, True)
        Dim SQ005 As String = "ALTER TABLE COB ADD HORCOB DECIMAL"
        Sql(Arregla_Sql(SQ005), "", False, True)

        Dim SQ006 As String = "ALTER TABLE PAG ADD USUPAG CHAR(8)"
        Sql(Arregla_Sql(SQ006), "", False, True)
        Dim SQ007 As String = "ALTER TABLE PAG ADD CAJPAG DECIMAL"
        Sql(Arregla_Sql(SQ007), "", False, True)
        Dim SQ008 As String = "ALTER TABLE PAG ADD HORPAG DECIMAL"
        Sql(Arregla_Sql(SQ008), "", False, True)

        MiVersion = V71
        Sql("UPDATE VERSION SET VER = '" & V71 & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & V71 & " actualizada"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Creates AEA with a unique index on EANAEA alone, so each EANAEA value maps to exactly one
    ''' row, while several rows may share the same ARTAEA.
    ''' </summary>
    Sub Version_69_70()
        Dim V70 As String
        Dim NV As Integer = Val(Mid(MiVersion, 3, 3)) + 1
        V70 = Mid(MiVersion, 1, 2) & Format(NV, "000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & V70 & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & V70 & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next

        Dim SQ001 As String = "CREATE TABLE AEA (" &
            " EANAEA CHAR(25), " &
            " ARTAEA CHAR(15), " &
            " CANAEA DECIMAL )  "
        ' CANAEA is the only numeric column in AEA; EANAEA and ARTAEA are fixed-length character
        ' fields of 25 and 15.
        Sql(Arregla_Sql(SQ001), "", False, True)
        Sql("CREATE UNIQUE INDEX [I_AEA] ON [AEA]([EANAEA])", "", False, True)

        MiVersion = V70
        Sql("UPDATE VERSION SET VER = '" & V70 & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & V70 & " actualizada"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Adds a single parameter row to PAR instead of changing the schema; the insert does not first
    ''' check whether a row with that CODPAR is already present.
    ''' </summary>
    Sub Version_68_69()
        Dim V69 As String
        Dim NV As Integer = Val(Mid(MiVersion, 3, 3)) + 1
        V69 = Mid(MiVersion, 1, 2) & Format(NV, "000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & V69 & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & V69 & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next


        ' VALPAR is stored as 'S', and NOMPAR carries the text shown for the setting.
        Sql("INSERT INTO PAR (CODPAR,VALPAR,NOMPAR) VALUES ('AVI-PEDPRO','S','AVISA si se retrasa un pedido de proveedor')", "", False, True)

        MiVersion = V69
        Sql("UPDATE VERSION SET VER = '" & V69 & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & V69 & " actualizada"
        Application.DoEvents()
    End Sub

End Class
