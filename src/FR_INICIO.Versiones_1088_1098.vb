' Schema upgrade steps, each Sub advancing the database by one version number. Every step derives
' the next version from MiVersion, stores the old number with an X prefix in the VERSION table,
' logs and shows progress on the Abriendo label, runs its ALTER, CREATE or UPDATE statements
' through Datos.Sql, then sets MiVersion and VERSION to the new number. No step checks that
' MiVersion matches the numbers in its name; each adds one to whatever MiVersion holds. The stored
' number therefore matches the applied changes only when the steps run in ascending order from the
' matching version.
Imports Prinerex.Comun_Publico

Partial Public Class FR_INICIO
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Adds twenty nullable INT columns, SS01DDCTC through SS20DDCTC, to DDCTC with one statement
    ''' each, so under error trapping a column that already exists fails alone and the rest are
    ''' still added.
    ''' </summary>
    Sub Version_1097_1098()
        Dim Vers, MiSql, Patron, _Vers As String
        Dim Nver As Integer

        ' Characters 3 to 6 of MiVersion are the numeric part and the first two are kept as a
        ' prefix: for "AB1097", Mid gives "1097", Nver becomes 1098 and Vers "AB1098". A
        ' non-numeric part gives Val 0 and "0001", and 9999 gives the five-digit "10000".
        Nver = Val(Mid(MiVersion, 3, 4)) + 1
        Vers = Mid(MiVersion, 1, 2) & Format(Nver, "0000")

        ' While the step runs, VERSION holds the old number prefixed with X, e.g. "XAB1097". Only
        ' the final UPDATE replaces it, so a step that stops midway leaves the X-prefixed value
        ' stored.
        _Vers = "X" & MiVersion
        Call Datos.Sql("UPDATE VERSION SET VER = '" & _Vers & "'")
        Call Comun_Publico.Depura("Actualizando versión " & MiVersion & " a " & Vers & "(" & Glo_Catalogo & ")")

        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Vers & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        ' DoEvents lets the form repaint the status text and cursor before the statements below
        ' occupy the UI thread.
        System.Windows.Forms.Application.DoEvents()

        ' Error trapping is on only when Iniciando7 is set. Then a failing statement, such as
        ' adding an existing column, is skipped and the step still reaches the version update.
        ' Otherwise the first failure raises out of the Sub before MiVersion and VERSION advance.
        If Iniciando7 Then On Error Resume Next

        MiSql = "ALTER TABLE DDCTC ADD SS01DDCTC INT"
        ' DDL strings go through Arregla_Sql before Datos.Sql runs them; the version UPDATEs and a
        ' few statements below are sent unchanged.
        Patron = Comun_Publico.Arregla_Sql(MiSql)
        Call Datos.Sql(Patron)

        MiSql = "ALTER TABLE DDCTC ADD SS02DDCTC INT"
        Patron = Comun_Publico.Arregla_Sql(MiSql)
        Call Datos.Sql(Patron)

        MiSql = "ALTER TABLE DDCTC ADD SS03DDCTC INT"
        Patron = Comun_Publico.Arregla_Sql(MiSql)
        Call Datos.Sql(Patron)

        MiSql = "ALTER TABLE DDCTC ADD SS04DDCTC INT"
        Patron = Comun_Publico.Arregla_Sql(MiSql)
        Call Datos.Sql(Patron)

        MiSql = "ALTER TABLE DDCTC ADD SS05DDCTC INT"
        Patron = Comun_Publico.Arregla_Sql(MiSql)
        Call Datos.Sql(Patron)

        MiSql = "ALTER TABLE DDCTC ADD SS06DDCTC INT"
        Patron = Comun_Publico.Arregla_Sql(MiSql)
        Call Datos.Sql(Patron)

        MiSql = "ALTER TABLE DDCTC ADD SS07DDCTC INT"
        Patron = Comun_Publico.Arregla_Sql(MiSql)
        Call Datos.Sql(Patron)

        MiSql = "ALTER TABLE DDCTC ADD SS08DDCTC INT"
        Patron = Comun_Publico.Arregla_Sql(MiSql)
        Call Datos.Sql(Patron)

        MiSql = "ALTER TABLE DDCTC ADD SS09DDCTC INT"
        Patron = Comun_Publico.Arregla_Sql(MiSql)
        Call Datos.Sql(Patron)

        MiSql = "ALTER TABLE DDCTC ADD SS10DDCTC INT"
        Patron = Comun_Publico.Arregla_Sql(MiSql)
        Call Datos.Sql(Patron)

        MiSql = "ALTER TABLE DDCTC ADD SS11DDCTC INT"
        Patron = Comun_Publico.Arregla_Sql(MiSql)
        Call Datos.Sql(Patron)

        MiSql = "ALTER TABLE DDCTC ADD SS12DDCTC INT"
        Patron = Comun_Publico.Arregla_Sql(MiSql)
        Call Datos.Sql(Patron)

        MiSql = "ALTER TABLE DDCTC ADD SS13DDCTC INT"
        Patron = Comun_Publico.Arregla_Sql(MiSql)
        Call Datos.Sql(Patron)

        MiSql = "ALTER TABLE DDCTC ADD SS14DDCTC INT"
        Patron = Comun_Publico.Arregla_Sql(MiSql)
        Call Datos.Sql(Patron)

        MiSql = "ALTER TABLE DDCTC ADD SS15DDCTC INT"
        Patron = Comun_Publico.Arregla_Sql(MiSql)
        Call Datos.Sql(Patron)

        MiSql = "ALTER TABLE DDCTC ADD SS16DDCTC INT"
        Patron = Comun_Publico.Arregla_Sql(MiSql)
        Call Datos.Sql(Patron)

        MiSql = "ALTER TABLE DDCTC ADD SS17DDCTC INT"
        Patron = Comun_Publico.Arregla_Sql(MiSql)
        Call Datos.Sql(Patron)

        MiSql = "ALTER TABLE DDCTC ADD SS18DDCTC INT"
        Patron = Comun_Publico.Arregla_Sql(MiSql)
        Call Datos.Sql(Patron)

        MiSql = "ALTER TABLE DDCTC ADD SS19DDCTC INT"
        Patron = Comun_Publico.Arregla_Sql(MiSql)
        Call Datos.Sql(Patron)

        MiSql = "ALTER TABLE DDCTC ADD SS20DDCTC INT"
        Patron = Comun_Publico.Arregla_Sql(MiSql)
        Call Datos.Sql(Patron)

        ' Views are rebuilt only when Empresa returns true for the given code or Glo_Tallas is
        ' set; Or does not short-circuit, so Empresa is called either way.
        If Comun_Publico.Empresa("TYCLOYBE") Or Glo_Tallas Then
            Call Version8.Views()
        End If

        ' Both the in-memory and the stored version end at Vers, replacing the X marker written at
        ' the start.
        MiVersion = Vers
        Call Datos.Sql("UPDATE VERSION SET VER = '" & Vers & "'")
        Abriendo.Text = "Nueva versión " & Vers & " actualizada"
        System.Windows.Forms.Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Creates DPPPREP on SQL Server, adds date columns to POR and a flag column to DDCTC, then
    ''' always rebuilds views.
    ''' </summary>
    Sub Version_1096_1097()
        Dim Vers, MiSql, Patron, _Vers As String
        Dim Nver As Integer

        Nver = Val(Mid(MiVersion, 3, 4)) + 1
        Vers = Mid(MiVersion, 1, 2) & Format(Nver, "0000")

        _Vers = "X" & MiVersion
        Call Datos.Sql("UPDATE VERSION SET VER = '" & _Vers & "'")
        Call Comun_Publico.Depura("Actualizando versión " & MiVersion & " a " & Vers & "(" & Glo_Catalogo & ")")

        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Vers & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        System.Windows.Forms.Application.DoEvents()

        If Iniciando7 Then On Error Resume Next

        If SqlServer Then
            MiSql = "CREATE TABLE [DPPPREP]( [DOCDPPPREP] [char](3) NOT NULL, [TIPDPPPREP] [char](1) NOT NULL, [NUMDPPPREP] [int] NOT NULL, [LINDPPPREP] [int] NOT NULL, [FECDPPPREP] [smalldatetime] NOT NULL, [HORDPPPREP] [decimal](19, 6) NOT NULL, [ARTDPPPREP] [varchar](15) NOT NULL, [ALMDPPPREP] [int] NOT NULL, [LOTDPPPREP] [varchar](50) NOT NULL, [CAJDPPPREP] [int] NOT NULL, [CANDPPPREP] [decimal](19, 6) NOT NULL, [PESDPPPREP] [decimal](19, 6) NOT NULL, [USUDPPPREP] [char](10) NOT NULL, [UCADPPPREP] [decimal](18, 0) NULL, [ESTDPPPREP] [char](1) NOT NULL, [CA1DPPPREP] [decimal](19, 6) NOT NULL, [PE1DPPPREP] [decimal](19, 6) NOT NULL, [LLLDPPPREP] [int] NOT NULL, [OBSDPPPREP] [varchar](10) NULL )"
            Patron = Comun_Publico.Arregla_Sql(MiSql)
            Call Datos.Sql(Patron)

            ' Clustered key over DOCDPPPREP, TIPDPPPREP, NUMDPPPREP and LINDPPPREP, so no two rows
            ' may share all four values; this string skips Arregla_Sql.
            MiSql = "ALTER TABLE [DPPPREP] WITH NOCHECK ADD CONSTRAINT [I_DPPPREP] PRIMARY KEY CLUSTERED ([DOCDPPPREP],[TIPDPPPREP],[NUMDPPPREP],[LINDPPPREP]) ON [PRIMARY]"
            Call Datos.Sql(MiSql)
        End If

        ' On SQL Server the column is NOT NULL with a default, so existing POR rows receive the
        ' default date; on other engines it is nullable without a default and existing rows hold
        ' NULL.
        If SqlServer Then
            MiSql = "ALTER TABLE POR ADD FEIPOR DATE NOT NULL DEFAULT '01-01-1900'"
        Else
            MiSql = "ALTER TABLE POR ADD FEIPOR DATE"
        End If
        Patron = Comun_Publico.Arregla_Sql(MiSql)
        Call Datos.Sql(Patron)

        ' Same split as FEIPOR: SQL Server rows get the default end date, other engines leave
        ' FEFPOR NULL.
        If SqlServer Then
            MiSql = "ALTER TABLE POR ADD FEFPOR DATE NOT NULL DEFAULT '31-12-2050'"
        Else
            MiSql = "ALTER TABLE POR ADD FEFPOR DATE"
        End If
        Patron = Comun_Publico.Arregla_Sql(MiSql)
        Call Datos.Sql(Patron)

        ' Unlike the POR dates, this NOT NULL default 'S' is sent for every engine, not only SQL
        ' Server.
        MiSql = "ALTER TABLE DDCTC ADD FABSNDDCTC CHAR(1) NOT NULL DEFAULT 'S'"
        Patron = Comun_Publico.Arregla_Sql(MiSql)
        Call Datos.Sql(Patron)

        Call Version8.Views()


        MiVersion = Vers
        Call Datos.Sql("UPDATE VERSION SET VER = '" & Vers & "'")
        Abriendo.Text = "Nueva versión " & Vers & " actualizada"
        System.Windows.Forms.Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Adds a one-character column and a binary column to CMO, then rebuilds views.
    ''' </summary>
    Sub Version_1095_1096()
        Dim Vers, MiSql, Patron, _Vers As String
        Dim Nver As Integer

        Nver = Val(Mid(MiVersion, 3, 4)) + 1
        Vers = Mid(MiVersion, 1, 2) & Format(Nver, "0000")

        _Vers = "X" & MiVersion
        Call Datos.Sql("UPDATE VERSION SET VER = '" & _Vers & "'")
        Call Comun_Publico.Depura("Actualizando versión " & MiVersion & " a " & Vers & "(" & Glo_Catalogo & ")")

        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Vers & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        System.Windows.Forms.Application.DoEvents()

        If Iniciando7 Then On Error Resume Next

        MiSql = "ALTER TABLE CMO ADD ISNCMO CHAR(1)"
        Patron = Comun_Publico.Arregla_Sql(MiSql)
        Call Datos.Sql(Patron)

        ' The binary column type depends on the engine, IMAGE on SQL Server and OLEOBJECT
        ' otherwise; the CATFAM step makes the same choice.
        If SqlServer Then
            MiSql = "ALTER TABLE CMO ADD IMACMO IMAGE"
        Else
            MiSql = "ALTER TABLE CMO ADD IMACMO OLEOBJECT"
        End If
        Patron = Comun_Publico.Arregla_Sql(MiSql)
        Call Datos.Sql(Patron)

        Call Version8.Views()

        MiVersion = Vers
        Call Datos.Sql("UPDATE VERSION SET VER = '" & Vers & "'")
        Abriendo.Text = "Nueva versión " & Vers & " actualizada"
        System.Windows.Forms.Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Adds DF2 columns, on SQL Server moves ORIDF2 values into ORIPESDF2 for certain lines, then
    ''' rebuilds views and runs Version7.Recalcula_PSC_PSP.
    ''' </summary>
    Sub Version_1094_1095()
        Dim Vers, MiSql, Patron, _Vers As String
        Dim Nver As Integer

        Nver = Val(Mid(MiVersion, 3, 4)) + 1
        Vers = Mid(MiVersion, 1, 2) & Format(Nver, "0000")

        _Vers = "X" & MiVersion
        Call Datos.Sql("UPDATE VERSION SET VER = '" & _Vers & "'")
        Call Comun_Publico.Depura("Actualizando versión " & MiVersion & " a " & Vers & "(" & Glo_Catalogo & ")")

        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Vers & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        System.Windows.Forms.Application.DoEvents()

        If Iniciando7 Then On Error Resume Next

        MiSql = "ALTER TABLE DF2 ADD ORISDF2 DECIMAL"
        Patron = Comun_Publico.Arregla_Sql(MiSql)
        Call Datos.Sql(Patron)

        MiSql = "ALTER TABLE DF2 ADD ORIPESDF2 DECIMAL"
        Patron = Comun_Publico.Arregla_Sql(MiSql)
        Call Datos.Sql(Patron)

        If SqlServer Then
            ' Only on SQL Server. Picks DF2 lines whose CFA header (joined on DOC, TIP and CFADF2
            ' = NUMCFA) has ESTCFA 'P' and whose ART row has KOUART 'K', and copies ORIDF2 into
            ' ORIPESDF2 where that is NULL or 0. Example: ORIDF2 = 5 with ORIPESDF2 NULL ends with
            ' ORIPESDF2 = 5.
            MiSql = "UPDATE DF2 SET ORIPESDF2 = ORIDF2 FROM DF2 INNER JOIN CFA ON DOCDF2 = DOCCFA AND TIPDF2 = TIPCFA AND CFADF2 = NUMCFA INNER JOIN ART ON CODART = CODDF2 WHERE ESTCFA = 'P' AND KOUART = 'K' AND ISNULL(ORIPESDF2,0) = 0"
            Call Datos.Sql(MiSql)

            ' Must follow the copy: it zeroes ORIDF2 on the same lines once ORIPESDF2 is non-zero,
            ' so the example line ends with ORIDF2 = 0. In reverse order ORIDF2 would be zeroed
            ' before being copied. A line whose ORIDF2 was 0 is skipped here, and rerunning both
            ' statements changes nothing.
            MiSql = "UPDATE DF2 SET ORIDF2 = 0 FROM DF2 INNER JOIN CFA ON DOCDF2 = DOCCFA AND TIPDF2 = TIPCFA AND CFADF2 = NUMCFA INNER JOIN ART ON CODART = CODDF2 WHERE ESTCFA = 'P' AND KOUART = 'K' AND ISNULL(ORIPESDF2,0) <> 0"
            Call Datos.Sql(MiSql)
        End If

        MiSql = "ALTER TABLE DF2 ADD ORIPESSDF2 DECIMAL"
        Patron = Comun_Publico.Arregla_Sql(MiSql)
        Call Datos.Sql(Patron)

        Call Version8.Views()
        ' Recalculation runs only after the new columns, moved values and rebuilt views are in
        ' place.
        Call Version7.Recalcula_PSC_PSP()

        MiVersion = Vers
        Call Datos.Sql("UPDATE VERSION SET VER = '" & Vers & "'")
        Abriendo.Text = "Nueva versión " & Vers & " actualizada"
        System.Windows.Forms.Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Adds WEBCODCLI to CLI; unlike the neighbouring steps it does not rebuild views.
    ''' </summary>
    Sub Version_1093_1094()
        Dim Vers, MiSql, Patron, _Vers As String
        Dim Nver As Integer

        Nver = Val(Mid(MiVersion, 3, 4)) + 1
        Vers = Mid(MiVersion, 1, 2) & Format(Nver, "0000")

        _Vers = "X" & MiVersion
        Call Datos.Sql("UPDATE VERSION SET VER = '" & _Vers & "'")
        Call Comun_Publico.Depura("Actualizando versión " & MiVersion & " a " & Vers & "(" & Glo_Catalogo & ")")

        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Vers & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        System.Windows.Forms.Application.DoEvents()

        If Iniciando7 Then On Error Resume Next

        MiSql = "ALTER TABLE CLI ADD WEBCODCLI INTEGER"
        Patron = Comun_Publico.Arregla_Sql(MiSql)
        Call Datos.Sql(Patron)

        MiVersion = Vers
        Call Datos.Sql("UPDATE VERSION SET VER = '" & Vers & "'")
        Abriendo.Text = "Nueva versión " & Vers & " actualizada"
        System.Windows.Forms.Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Adds a one-character column and an engine-specific binary column to CATFAM, mirroring the
    ''' CMO step but without rebuilding views.
    ''' </summary>
    Sub Version_1092_1093()
        Dim Vers, MiSql, Patron, _Vers As String
        Dim Nver As Integer

        Nver = Val(Mid(MiVersion, 3, 4)) + 1
        Vers = Mid(MiVersion, 1, 2) & Format(Nver, "0000")

        _Vers = "X" & MiVersion
        Call Datos.Sql("UPDATE VERSION SET VER = '" & _Vers & "'")
        Call Comun_Publico.Depura("Actualizando versión " & MiVersion & " a " & Vers & "(" & Glo_Catalogo & ")")

        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Vers & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        System.Windows.Forms.Application.DoEvents()

        If Iniciando7 Then On Error Resume Next

        MiSql = "ALTER TABLE CATFAM ADD ISNCATFAM CHAR(1)"
        Patron = Comun_Publico.Arregla_Sql(MiSql)
        Call Datos.Sql(Patron)

        If SqlServer Then
            MiSql = "ALTER TABLE CATFAM ADD IMACATFAM IMAGE"
        Else
            MiSql = "ALTER TABLE CATFAM ADD IMACATFAM OLEOBJECT"
        End If
        Patron = Comun_Publico.Arregla_Sql(MiSql)
        Call Datos.Sql(Patron)

        MiVersion = Vers
        Call Datos.Sql("UPDATE VERSION SET VER = '" & Vers & "'")
        Abriendo.Text = "Nueva versión " & Vers & " actualizada"
        System.Windows.Forms.Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Adds EFILATVP to TVP as NOT NULL with default 'N' on every engine.
    ''' </summary>
    Sub Version_1091_1092()
        Dim Vers, MiSql, Patron, _Vers As String
        Dim Nver As Integer

        Nver = Val(Mid(MiVersion, 3, 4)) + 1
        Vers = Mid(MiVersion, 1, 2) & Format(Nver, "0000")

        _Vers = "X" & MiVersion
        Call Datos.Sql("UPDATE VERSION SET VER = '" & _Vers & "'")
        Call Comun_Publico.Depura("Actualizando versión " & MiVersion & " a " & Vers & "(" & Glo_Catalogo & ")")

        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Vers & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        System.Windows.Forms.Application.DoEvents()

        If Iniciando7 Then On Error Resume Next

        MiSql = "ALTER TABLE TVP ADD EFILATVP CHAR(1) NOT NULL DEFAULT 'N' "
        Patron = Comun_Publico.Arregla_Sql(MiSql)
        Call Datos.Sql(Patron)

        MiVersion = Vers
        Call Datos.Sql("UPDATE VERSION SET VER = '" & Vers & "'")
        Abriendo.Text = "Nueva versión " & Vers & " actualizada"
        System.Windows.Forms.Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Adds CN8OPE to OPE and IN8 decimal columns to NOM and OPE; the last two pass their SQL
    ''' straight to Arregla_Sql instead of through MiSql.
    ''' </summary>
    Sub Version_1090_1091()
        Dim Vers, MiSql, Patron, _Vers As String
        Dim Nver As Integer

        Nver = Val(Mid(MiVersion, 3, 4)) + 1
        Vers = Mid(MiVersion, 1, 2) & Format(Nver, "0000")

        _Vers = "X" & MiVersion
        Call Datos.Sql("UPDATE VERSION SET VER = '" & _Vers & "'")
        Call Comun_Publico.Depura("Actualizando versión " & MiVersion & " a " & Vers & "(" & Glo_Catalogo & ")")

        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Vers & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        System.Windows.Forms.Application.DoEvents()

        If Iniciando7 Then On Error Resume Next

        MiSql = "ALTER TABLE OPE ADD CN8OPE CHAR(10)"
        Patron = Comun_Publico.Arregla_Sql(MiSql)
        Call Datos.Sql(Patron)

        Patron = Comun_Publico.Arregla_Sql("ALTER TABLE NOM ADD IN8NOM DECIMAL")
        Call Datos.Sql(Patron)

        Patron = Comun_Publico.Arregla_Sql("ALTER TABLE OPE ADD IN8OPE DECIMAL")
        Call Datos.Sql(Patron)

        MiVersion = Vers
        Call Datos.Sql("UPDATE VERSION SET VER = '" & Vers & "'")
        Abriendo.Text = "Nueva versión " & Vers & " actualizada"
        System.Windows.Forms.Application.DoEvents()
    End Sub

    Sub Version_1089_1090()
        Dim Vers, MiSql, Patron, _Vers As String
        Dim Nver As Integer

        Nver = Val(Mid(MiVersion, 3, 4)) + 1
        Vers = Mid(MiVersion, 1, 2) & Format(Nver, "0000")

        _Vers = "X" & MiVersion
        Call Datos.Sql("UPDATE VERSION SET VER = '" & _Vers & "'")
        Call Comun_Publico.Depura("Actualizando versión " & MiVersion & " a " & Vers & "(" & Glo_Catalogo & ")")

        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Vers & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        System.Windows.Forms.Application.DoEvents()

        If Iniciando7 Then On Error Resume Next

        MiSql = "ALTER TABLE CMO ADD PROCMO INTEGER"
        Patron = Comun_Publico.Arregla_Sql(MiSql)
        Call Datos.Sql(Patron)

        MiVersion = Vers
        Call Datos.Sql("UPDATE VERSION SET VER = '" & Vers & "'")
        Abriendo.Text = "Nueva versión " & Vers & " actualizada"
        System.Windows.Forms.Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Adds CAJ and UNICAJ columns to DF1, DF2 and DF3, but only CAJDF5 to DF5. Each ALTER is
    ''' separate, so with error trapping on, one failure does not stop the others.
    ''' </summary>
    Sub Version_1088_1089()
        Dim Vers, MiSql, Patron, _Vers As String
        Dim Nver As Integer

        Nver = Val(Mid(MiVersion, 3, 4)) + 1
        Vers = Mid(MiVersion, 1, 2) & Format(Nver, "0000")

        _Vers = "X" & MiVersion
        Call Datos.Sql("UPDATE VERSION SET VER = '" & _Vers & "'")
        Call Comun_Publico.Depura("Actualizando versión " & MiVersion & " a " & Vers & "(" & Glo_Catalogo & ")")

        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Vers & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        System.Windows.Forms.Application.DoEvents()

        If Iniciando7 Then On Error Resume Next

        MiSql = "ALTER TABLE DF1 ADD CAJDF1 INTEGER"
        Patron = Comun_Publico.Arregla_Sql(MiSql)
        Call Datos.Sql(Patron)

        MiSql = "ALTER TABLE DF1 ADD UNICAJDF1 DECIMAL"
        Patron = Comun_Publico.Arregla_Sql(MiSql)
        Call Datos.Sql(Patron)

        MiSql = "ALTER TABLE DF2 ADD CAJDF2 INTEGER"
        Patron = Comun_Publico.Arregla_Sql(MiSql)
        Call Datos.Sql(Patron)

        MiSql = "ALTER TABLE DF2 ADD UNICAJDF2 DECIMAL"
        Patron = Comun_Publico.Arregla_Sql(MiSql)
        Call Datos.Sql(Patron)

        MiSql = "ALTER TABLE DF3 ADD CAJDF3 INTEGER"
        Patron = Comun_Publico.Arregla_Sql(MiSql)
        Call Datos.Sql(Patron)

        MiSql = "ALTER TABLE DF3 ADD UNICAJDF3 DECIMAL"
        Patron = Comun_Publico.Arregla_Sql(MiSql)
        Call Datos.Sql(Patron)

        MiSql = "ALTER TABLE DF5 ADD CAJDF5 INTEGER"
        Patron = Comun_Publico.Arregla_Sql(MiSql)
        Call Datos.Sql(Patron)

        MiVersion = Vers
        Call Datos.Sql("UPDATE VERSION SET VER = '" & Vers & "'")
        Abriendo.Text = "Nueva versión " & Vers & " actualizada"
        System.Windows.Forms.Application.DoEvents()
    End Sub

End Class
