' Upgrades a database catalog's schema one version step at a time. Each public Version_ method
' moves the catalog from the version in its name to the next one. Every step follows the same
' order: derive the next version string from the shared MiVersion, write an X-prefixed copy of the
' current version into VERSION, log it and show progress on Abriendo, run its ALTER or CREATE
' statements through Arregla_Sql and Datos.Sql, then store the new version in both MiVersion and
' VERSION. No step checks that MiVersion really holds its starting version; each one increments
' whatever value is there, so the order in which the caller invokes the steps decides which
' changes end up under which number.
Imports System.IO ' Para escribir el log
Imports System.Data.SqlClient
Imports Microsoft.VisualBasic.FileIO
Imports System.ServiceProcess
Imports System.Security.Permissions
Imports System.Security.Principal

Partial Public Class FR_INICIO
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Adds twelve CHAR(20) and nine CHAR(1) columns to MODE, plus one CHAR(1) column each to CDCTC
    ''' and CDPTC. No step checks whether a column already exists. Running this on tables that
    ''' already have the columns makes those statements fail, and only with Iniciando7 set are such
    ''' failures passed over.
    ''' </summary>
    Public Sub Version_428_429()

        Dim ValorC As String
        Dim red_version As String
        Dim nueva As Integer
        Dim mivalor As String
        Dim condicion As Boolean
        Dim cVERSION As String

        ' Characters 3 to 5 of MiVersion are the numeric part. For "ab428", Mid gives "428", Val
        ' gives 428 and nueva becomes 429. Val reads only leading digits, so a non-numeric part
        ' gives 0 and nueva becomes 1.
        nueva = Val(Mid(MiVersion, 3, 3)) + 1

        ' Keeps the two-character prefix and pads the number to three digits, so 429 gives "ab429"
        ' and 7 would give "ab007". At 1000 the number part grows to four digits and the string
        ' becomes one character longer.
        red_version = Mid(MiVersion, 1, 2) & Format(nueva, "000")

        ' Stamps the current version with a leading X before any schema change. The plain new
        ' version is written only at the end, so a step that stops midway leaves the X-marked
        ' value in VERSION.
        mivalor = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        ' ValorC and condicion are reset before every Datos.Sql call, so each statement is issued
        ' with the same starting arguments.
        ValorC = ""
        condicion = False
        Datos.Sql(mivalor, ValorC, condicion, True)

        ' Logs the transition, with the catalog name, before any statement runs.
        Depura("Actualizando versión " & MiVersion & " a " & red_version & "(" & Glo_Catalogo & ")", False)

        Abriendo.Text = "(" & Glo_Catalogo & ") " & "Actualizando versión " & MiVersion & " a " & red_version & ". Espere..."

        ' The wait cursor plus DoEvents lets the form repaint the new status text before the
        ' blocking statements start.
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        ' When Iniciando7 is true, On Error Resume Next stays in force for the rest of the method.
        ' A failing ALTER, such as one for a column that already exists, is then skipped and the
        ' version still advances. When it is false, the first error leaves the method before the
        ' final VERSION update, so the X-marked value remains.
        If Iniciando7 Then
            On Error Resume Next
        End If

        cVERSION = "ALTER TABLE MODE ADD NP1MODE CHAR(20)"
        ' Each DDL string passes through Arregla_Sql before it runs, while the VERSION updates are
        ' sent as written.
        mivalor = Arregla_Sql(cVERSION)
        ValorC = ""
        condicion = False
        Datos.Sql(mivalor, ValorC, condicion, True)

        cVERSION = "ALTER TABLE MODE ADD NP2MODE CHAR(20)"
        mivalor = Arregla_Sql(cVERSION)
        ValorC = ""
        condicion = False
        Datos.Sql(mivalor, ValorC, condicion, True)

        cVERSION = "ALTER TABLE MODE ADD NP3MODE CHAR(20)"
        mivalor = Arregla_Sql(cVERSION)
        ValorC = ""
        condicion = False
        Datos.Sql(mivalor, ValorC, condicion, True)

        cVERSION = "ALTER TABLE MODE ADD TF1MODE CHAR(20)"
        mivalor = Arregla_Sql(cVERSION)
        ValorC = ""
        condicion = False
        Datos.Sql(mivalor, ValorC, condicion, True)

        cVERSION = "ALTER TABLE MODE ADD CF1MODE CHAR(20)"
        mivalor = Arregla_Sql(cVERSION)
        ValorC = ""
        condicion = False
        Datos.Sql(mivalor, ValorC, condicion, True)

        cVERSION = "ALTER TABLE MODE ADD TF2MODE CHAR(20)"
        mivalor = Arregla_Sql(cVERSION)
        ValorC = ""
        condicion = False
        Datos.Sql(mivalor, ValorC, condicion, True)

        cVERSION = "ALTER TABLE MODE ADD CF2MODE CHAR(20)"
        mivalor = Arregla_Sql(cVERSION)
        ValorC = ""
        condicion = False
        Datos.Sql(mivalor, ValorC, condicion, True)

        cVERSION = "ALTER TABLE MODE ADD TF3MODE CHAR(20)"
        mivalor = Arregla_Sql(cVERSION)
        ValorC = ""
        condicion = False
        Datos.Sql(mivalor, ValorC, condicion, True)

        cVERSION = "ALTER TABLE MODE ADD CF3MODE CHAR(20)"
        mivalor = Arregla_Sql(cVERSION)
        ValorC = ""
        condicion = False
        Datos.Sql(mivalor, ValorC, condicion, True)


        ' The CHAR(1) ET columns come in groups of three, each group followed by its CHAR(20) ET
        ' column.
        cVERSION = "ALTER TABLE MODE ADD ET11MODE CHAR(1)"
        mivalor = Arregla_Sql(cVERSION)
        ValorC = ""
        condicion = False
        Datos.Sql(mivalor, ValorC, condicion, True)

        cVERSION = "ALTER TABLE MODE ADD ET12MODE CHAR(1)"
        mivalor = Arregla_Sql(cVERSION)
        ValorC = ""
        condicion = False
        Datos.Sql(mivalor, ValorC, condicion, True)

        cVERSION = "ALTER TABLE MODE ADD ET13MODE CHAR(1)"
        mivalor = Arregla_Sql(cVERSION)
        ValorC = ""
        condicion = False
        Datos.Sql(mivalor, ValorC, condicion, True)


        cVERSION = "ALTER TABLE MODE ADD ET1MODE CHAR(20)"
        mivalor = Arregla_Sql(cVERSION)
        ValorC = ""
        condicion = False
        Datos.Sql(mivalor, ValorC, condicion, True)

        cVERSION = "ALTER TABLE MODE ADD ET21MODE CHAR(1)"
        mivalor = Arregla_Sql(cVERSION)
        ValorC = ""
        condicion = False
        Datos.Sql(mivalor, ValorC, condicion, True)

        cVERSION = "ALTER TABLE MODE ADD ET22MODE CHAR(1)"
        mivalor = Arregla_Sql(cVERSION)
        ValorC = ""
        condicion = False
        Datos.Sql(mivalor, ValorC, condicion, True)

        cVERSION = "ALTER TABLE MODE ADD ET23MODE CHAR(1)"
        mivalor = Arregla_Sql(cVERSION)
        ValorC = ""
        condicion = False
        Datos.Sql(mivalor, ValorC, condicion, True)

        cVERSION = "ALTER TABLE MODE ADD ET2MODE CHAR(20)"
        mivalor = Arregla_Sql(cVERSION)
        ValorC = ""
        condicion = False
        Datos.Sql(mivalor, ValorC, condicion, True)

        cVERSION = "ALTER TABLE MODE ADD ET31MODE CHAR(1)"
        mivalor = Arregla_Sql(cVERSION)
        ValorC = ""
        condicion = False
        Datos.Sql(mivalor, ValorC, condicion, True)

        cVERSION = "ALTER TABLE MODE ADD ET32MODE CHAR(1)"
        mivalor = Arregla_Sql(cVERSION)
        ValorC = ""
        condicion = False
        Datos.Sql(mivalor, ValorC, condicion, True)

        cVERSION = "ALTER TABLE MODE ADD ET33MODE CHAR(1)"
        mivalor = Arregla_Sql(cVERSION)
        ValorC = ""
        condicion = False
        Datos.Sql(mivalor, ValorC, condicion, True)

        cVERSION = "ALTER TABLE MODE ADD ET3MODE CHAR(20)"
        mivalor = Arregla_Sql(cVERSION)
        ValorC = ""
        condicion = False
        Datos.Sql(mivalor, ValorC, condicion, True)

        ' The same CHAR(1) pattern is applied to CDCTC and CDPTC, each column named with its own
        ' table suffix.
        cVERSION = "ALTER TABLE CDCTC ADD CORCDCTC CHAR(1)"
        mivalor = Arregla_Sql(cVERSION)
        ValorC = ""
        condicion = False
        Datos.Sql(mivalor, ValorC, condicion, True)

        cVERSION = "ALTER TABLE CDPTC ADD CORCDPTC CHAR(1)"
        mivalor = Arregla_Sql(cVERSION)
        ValorC = ""
        condicion = False
        Datos.Sql(mivalor, ValorC, condicion, True)

        ' MiVersion is updated before the stored value, so the next step derives its target from
        ' the new number and not from the old one.
        MiVersion = red_version
        ' Replaces the X-marked value with the plain new version, which marks the step as
        ' complete.
        mivalor = "UPDATE VERSION SET VER = '" & red_version & "'"
        ValorC = ""
        condicion = False
        Datos.Sql(mivalor, ValorC, condicion, True)

        Abriendo.Text = "Nueva versión " & red_version & " actualizada"

        ' The final DoEvents lets the completion message paint before control returns to the
        ' caller.
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Adds the DECIMAL columns DIXDF2, DIYDF2 and DIZDF2 to DF2 unless DIXDF2 is already there.
    ''' Version_426_427 adds the same columns under some conditions, so the check here keeps a
    ''' catalog that already received them from being altered again.
    ''' </summary>
    Public Sub Version_427_428()

        Dim ValorC As String
        Dim red_version As String
        Dim nueva As Integer
        Dim mivalor As String
        Dim dr As DataSet
        Dim condicion As Boolean
        Dim cVERSION As String

        nueva = Val(Mid(MiVersion, 3, 3)) + 1

        red_version = Mid(MiVersion, 1, 2) & Format(nueva, "000")

        mivalor = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        ValorC = ""
        condicion = False
        Datos.Sql(mivalor, ValorC, condicion, True)

        Depura("Actualizando versión " & MiVersion & " a " & red_version & "(" & Glo_Catalogo & ")", False)

        Abriendo.Text = "(" & Glo_Catalogo & ") " & "Actualizando versión " & MiVersion & " a " & red_version & ". Espere..."

        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then
            On Error Resume Next
        End If

        mivalor = "SELECT * FROM DF2"
        ' Reads DF2 only to inspect the column list of the returned DataSet.
        dr = Datos.Sel(mivalor, "", "", False, False, "", "", False)

        ' Only DIXDF2 is tested. If it exists, DIYDF2 and DIZDF2 are taken as present and none of
        ' the three is added.
        If dr.Tables(0).Columns.IndexOf("DIXDF2") = -1 Then
            ' On SQL Server the columns are declared with DEFAULT 0, while the other branch
            ' declares them with no default.
            If SqlServer Then
                cVERSION = "ALTER TABLE DF2 ADD DIXDF2 DECIMAL DEFAULT 0"
                mivalor = Arregla_Sql(cVERSION)
                ValorC = ""
                condicion = False
                Datos.Sql(mivalor, ValorC, condicion, True)

                cVERSION = "ALTER TABLE DF2 ADD DIYDF2 DECIMAL DEFAULT 0"
                mivalor = Arregla_Sql(cVERSION)
                ValorC = ""
                condicion = False
                Datos.Sql(mivalor, ValorC, condicion, True)

                cVERSION = "ALTER TABLE DF2 ADD DIZDF2 DECIMAL DEFAULT 0"
                mivalor = Arregla_Sql(cVERSION)
                ValorC = ""
                condicion = False
                Datos.Sql(mivalor, ValorC, condicion, True)
            Else
                cVERSION = "ALTER TABLE DF2 ADD DIXDF2 DECIMAL"
                mivalor = Arregla_Sql(cVERSION)
                ValorC = ""
                condicion = False
                Datos.Sql(mivalor, ValorC, condicion, True)

                cVERSION = "ALTER TABLE DF2 ADD DIYDF2 DECIMAL"
                mivalor = Arregla_Sql(cVERSION)
                ValorC = ""
                condicion = False
                Datos.Sql(mivalor, ValorC, condicion, True)

                cVERSION = "ALTER TABLE DF2 ADD DIZDF2 DECIMAL"
                mivalor = Arregla_Sql(cVERSION)
                ValorC = ""
                condicion = False
                Datos.Sql(mivalor, ValorC, condicion, True)
            End If


        End If


        ' The version advances whether or not DF2 needed the columns.
        MiVersion = red_version
        mivalor = "UPDATE VERSION SET VER = '" & red_version & "'"
        ValorC = ""
        condicion = False
        Datos.Sql(mivalor, ValorC, condicion, True)

        Abriendo.Text = "Nueva versión " & red_version & " actualizada"

        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Adds the same three DF2 DECIMAL columns as Version_427_428, but only when Haz_Susti_Tablas
    ''' is true and Se_Sustituye_Tabla returns true for "ARA". Otherwise it only advances the
    ''' version number.
    ''' </summary>
    Public Sub Version_426_427()

        Dim ValorC As String
        Dim red_version As String
        Dim nueva As Integer
        Dim mivalor As String
        Dim condicion As Boolean
        Dim cVERSION As String

        nueva = Val(Mid(MiVersion, 3, 3)) + 1

        red_version = Mid(MiVersion, 1, 2) & Format(nueva, "000")

        mivalor = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        ValorC = ""
        condicion = False
        Datos.Sql(mivalor, ValorC, condicion, True)

        Depura("Actualizando versión " & MiVersion & " a " & red_version & "(" & Glo_Catalogo & ")", False)

        Abriendo.Text = "(" & Glo_Catalogo & ") " & "Actualizando versión " & MiVersion & " a " & red_version & ". Espere..."

        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then
            On Error Resume Next
        End If


        ' Both conditions must hold. No column check is made here, so on a DF2 that already has
        ' DIXDF2 these statements fail.
        If Haz_Susti_Tablas Then

            If Se_Sustituye_Tabla("ARA") Then

                ' The SqlServer split matches Version_427_428: DEFAULT 0 on SQL Server, no default
                ' otherwise.
                If SqlServer Then
                    cVERSION = "ALTER TABLE DF2 ADD DIXDF2 DECIMAL DEFAULT 0"
                    mivalor = Arregla_Sql(cVERSION)
                    ValorC = ""
                    condicion = False
                    Datos.Sql(mivalor, ValorC, condicion, True)

                    cVERSION = "ALTER TABLE DF2 ADD DIYDF2 DECIMAL DEFAULT 0"
                    mivalor = Arregla_Sql(cVERSION)
                    ValorC = ""
                    condicion = False
                    Datos.Sql(mivalor, ValorC, condicion, True)

                    cVERSION = "ALTER TABLE DF2 ADD DIZDF2 DECIMAL DEFAULT 0"
                    mivalor = Arregla_Sql(cVERSION)
                    ValorC = ""
                    condicion = False
                    Datos.Sql(mivalor, ValorC, condicion, True)
                Else
                    cVERSION = "ALTER TABLE DF2 ADD DIXDF2 DECIMAL"
                    mivalor = Arregla_Sql(cVERSION)
                    ValorC = ""
                    condicion = False
                    Datos.Sql(mivalor, ValorC, condicion, True)

                    cVERSION = "ALTER TABLE DF2 ADD DIYDF2 DECIMAL"
                    mivalor = Arregla_Sql(cVERSION)
                    ValorC = ""
                    condicion = False
                    Datos.Sql(mivalor, ValorC, condicion, True)

                    cVERSION = "ALTER TABLE DF2 ADD DIZDF2 DECIMAL"
                    mivalor = Arregla_Sql(cVERSION)
                    ValorC = ""
                    condicion = False
                    Datos.Sql(mivalor, ValorC, condicion, True)
                End If


            End If

        End If


        ' Reached whether or not the guarded block ran, so the stored version advances in every
        ' case.
        MiVersion = red_version
        mivalor = "UPDATE VERSION SET VER = '" & red_version & "'"
        ValorC = ""
        condicion = False
        Datos.Sql(mivalor, ValorC, condicion, True)

        Abriendo.Text = "Nueva versión " & red_version & " actualizada"

        Application.DoEvents()

    End Sub


    ''' <summary>
    ''' Adds the CHAR(2) column ENVDIE to DIE, then advances the version.
    ''' </summary>
    Public Sub Version_425_426()

        Dim ValorC As String
        Dim red_version As String
        Dim nueva As Integer
        Dim mivalor As String
        Dim condicion As Boolean
        Dim cVERSION As String

        nueva = Val(Mid(MiVersion, 3, 3)) + 1

        red_version = Mid(MiVersion, 1, 2) & Format(nueva, "000")

        mivalor = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        ValorC = ""
        condicion = False
        Datos.Sql(mivalor, ValorC, condicion, True)

        Depura("Actualizando versión " & MiVersion & " a " & red_version & "(" & Glo_Catalogo & ")", False)

        Abriendo.Text = "(" & Glo_Catalogo & ") " & "Actualizando versión " & MiVersion & " a " & red_version & ". Espere..."

        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then
            On Error Resume Next
        End If

        ' A single ALTER, so with Iniciando7 false a table that already has ENVDIE stops the step
        ' before the version write.
        cVERSION = "ALTER TABLE DIE ADD ENVDIE CHAR(2)"
        mivalor = Arregla_Sql(cVERSION)
        ValorC = ""
        condicion = False
        Datos.Sql(mivalor, ValorC, condicion, True)


        MiVersion = red_version
        mivalor = "UPDATE VERSION SET VER = '" & red_version & "'"
        ValorC = ""
        condicion = False
        Datos.Sql(mivalor, ValorC, condicion, True)

        Abriendo.Text = "Nueva versión " & red_version & " actualizada"

        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Creates CLMODE and PRMODE. Each is keyed by a CHAR(15) code plus an INT, and holds a DATE
    ''' column and two DECIMAL columns that default to 0.
    ''' </summary>
    Public Sub Version_424_425()

        Dim ValorC As String
        Dim red_version As String
        Dim nueva As Integer
        Dim mivalor As String
        Dim condicion As Boolean
        Dim cVERSION As String

        nueva = Val(Mid(MiVersion, 3, 3)) + 1

        red_version = Mid(MiVersion, 1, 2) & Format(nueva, "000")

        mivalor = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        ValorC = ""
        condicion = False
        Datos.Sql(mivalor, ValorC, condicion, True)

        Depura("Actualizando versión " & MiVersion & " a " & red_version & "(" & Glo_Catalogo & ")", False)

        Abriendo.Text = "(" & Glo_Catalogo & ") " & "Actualizando versión " & MiVersion & " a " & red_version & ". Espere..."

        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then
            On Error Resume Next
        End If

        ' Both key columns are declared NOT NULL, which the primary key added below requires on
        ' SQL Server.
        cVERSION = "CREATE TABLE CLMODE ( MODCLMODE CHAR(15) NOT NULL ,  CLICLMODE INT  NOT NULL ,  FECCLMODE DATE ,  NETCLMODE DECIMAL DEFAULT 0 ,  UPVCLMODE DECIMAL DEFAULT 0 )  "
        mivalor = Arregla_Sql(cVERSION)
        ValorC = ""
        condicion = False
        Datos.Sql(mivalor, ValorC, condicion, True)

        ' On SQL Server the key is a clustered primary key. On the other engine a unique index
        ' over the same two columns takes its place, so both give the same uniqueness rule.
        If SqlServer Then
            ' Uses bracketed names and is sent without Arregla_Sql, so the text must already be
            ' valid as written for SQL Server.
            mivalor = "ALTER TABLE [CLMODE] WITH NOCHECK ADD CONSTRAINT [I_CLMODE] PRIMARY KEY CLUSTERED ([MODCLMODE],[CLICLMODE]) ON [PRIMARY]"
            ValorC = ""
            condicion = False
            Datos.Sql(mivalor, ValorC, condicion, True)
        Else
            ' Also skips Arregla_Sql, so the bracketed syntax must be accepted by the non-SQL
            ' Server engine as it stands.
            mivalor = "CREATE UNIQUE INDEX [I_CLMODE] ON [CLMODE]([MODCLMODE],[CLICLMODE])"
            ValorC = ""
            condicion = False
            Datos.Sql(mivalor, ValorC, condicion, True)
        End If

        ' Same layout as CLMODE, with PRO and UPC columns in place of CLI and UPV.
        cVERSION = "CREATE TABLE PRMODE ( MODPRMODE CHAR(15) NOT NULL ,  PROPRMODE INT  NOT NULL ,  FECPRMODE DATE ,  NETPRMODE DECIMAL DEFAULT 0 ,  UPCPRMODE DECIMAL DEFAULT 0 )  "
        mivalor = Arregla_Sql(cVERSION)
        ValorC = ""
        condicion = False
        Datos.Sql(mivalor, ValorC, condicion, True)

        ' Same key choice as CLMODE: a clustered primary key on SQL Server, a unique index
        ' elsewhere.
        If SqlServer Then
            mivalor = "ALTER TABLE [PRMODE] WITH NOCHECK ADD CONSTRAINT [I_PRMODE] PRIMARY KEY CLUSTERED ([MODPRMODE],[PROPRMODE]) ON [PRIMARY]"
            ValorC = ""
            condicion = False
            Datos.Sql(mivalor, ValorC, condicion, True)
        Else
            mivalor = "CREATE UNIQUE INDEX [I_PRMODE] ON [PRMODE]([MODPRMODE],[PROPRMODE])"
            ValorC = ""
            condicion = False
            Datos.Sql(mivalor, ValorC, condicion, True)
        End If

        ' If table creation failed and errors were skipped, the version still advances here.
        MiVersion = red_version
        mivalor = "UPDATE VERSION SET VER = '" & red_version & "'"
        ValorC = ""
        condicion = False
        Datos.Sql(mivalor, ValorC, condicion, True)

        Abriendo.Text = "Nueva versión " & red_version & " actualizada"

        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Adds the CHAR(1) column FACAPRO to PRO, then advances the version.
    ''' </summary>
    Public Sub Version_423_424()

        Dim ValorC As String
        Dim red_version As String
        Dim nueva As Integer
        Dim mivalor As String
        Dim condicion As Boolean
        Dim cVERSION As String

        nueva = Val(Mid(MiVersion, 3, 3)) + 1

        red_version = Mid(MiVersion, 1, 2) & Format(nueva, "000")

        mivalor = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        ValorC = ""
        condicion = False
        Datos.Sql(mivalor, ValorC, condicion, True)

        Depura("Actualizando versión " & MiVersion & " a " & red_version & "(" & Glo_Catalogo & ")", False)

        Abriendo.Text = "(" & Glo_Catalogo & ") " & "Actualizando versión " & MiVersion & " a " & red_version & ". Espere..."

        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then
            On Error Resume Next
        End If

        ' Goes through Arregla_Sql like every other DDL string in these steps.
        cVERSION = "ALTER TABLE PRO ADD FACAPRO CHAR(1)"
        mivalor = Arregla_Sql(cVERSION)
        ValorC = ""
        condicion = False
        Datos.Sql(mivalor, ValorC, condicion, True)


        MiVersion = red_version
        mivalor = "UPDATE VERSION SET VER = '" & red_version & "'"
        ValorC = ""
        condicion = False
        Datos.Sql(mivalor, ValorC, condicion, True)

        Abriendo.Text = "Nueva versión " & red_version & " actualizada"

        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Adds one DATETIME column and two CHAR(4) columns to HOPE. It is the earliest step in this
    ''' group.
    ''' </summary>
    Public Sub Version_422_423()

        Dim ValorC As String
        Dim red_version As String
        Dim nueva As Integer
        Dim mivalor As String
        Dim condicion As Boolean
        Dim cVERSION As String

        nueva = Val(Mid(MiVersion, 3, 3)) + 1

        red_version = Mid(MiVersion, 1, 2) & Format(nueva, "000")

        mivalor = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        ValorC = ""
        condicion = False
        Datos.Sql(mivalor, ValorC, condicion, True)

        Depura("Actualizando versión " & MiVersion & " a " & red_version & "(" & Glo_Catalogo & ")", False)

        Abriendo.Text = "(" & Glo_Catalogo & ") " & "Actualizando versión " & MiVersion & " a " & red_version & ". Espere..."

        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then
            On Error Resume Next
        End If

        ' FEFHOPE is declared DATETIME, while the CLMODE and PRMODE dates in Version_424_425 use
        ' DATE.
        cVERSION = "ALTER TABLE HOPE ADD FEFHOPE DATETIME"
        mivalor = Arregla_Sql(cVERSION)
        ValorC = ""
        condicion = False
        Datos.Sql(mivalor, ValorC, condicion, True)

        cVERSION = "ALTER TABLE HOPE ADD CCOHOPE CHAR(4)"
        mivalor = Arregla_Sql(cVERSION)
        ValorC = ""
        condicion = False
        Datos.Sql(mivalor, ValorC, condicion, True)

        cVERSION = "ALTER TABLE HOPE ADD FASHOPE CHAR(4)"
        mivalor = Arregla_Sql(cVERSION)
        ValorC = ""
        condicion = False
        Datos.Sql(mivalor, ValorC, condicion, True)

        ' For "ab422" this sets MiVersion to "ab423", the value that Version_423_424 increments
        ' next.
        MiVersion = red_version
        mivalor = "UPDATE VERSION SET VER = '" & red_version & "'"
        ValorC = ""
        condicion = False
        Datos.Sql(mivalor, ValorC, condicion, True)

        Abriendo.Text = "Nueva versión " & red_version & " actualizada"

        ' Lets the final status text show before the caller moves on to the next step.
        Application.DoEvents()

    End Sub


End Class
