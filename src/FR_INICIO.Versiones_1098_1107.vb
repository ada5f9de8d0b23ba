' Upgrades the database schema one version step at a time, from 1098 up to 1107, as part of the
' startup form. Each Version_ method follows the same pattern. It works out the next version from
' MiVersion, writes an X-prefixed marker into the VERSION table, shows progress in Abriendo and
' logs through Depura, runs its own CREATE or ALTER statements, and finally sets both MiVersion
' and VERSION.VER to the new value. Each method reads the shared MiVersion and leaves it
' incremented, so calling them in ascending order chains the steps. Some tables are altered only
' when Se_Sustituye_Tabla returns False for them, and SqlServer chooses between engine-specific
' statements.
Imports System.Data.OleDb
Imports System.Math
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports CrystalDecisions
Imports System.Data.SqlClient
Imports Microsoft.Reporting.WinForms

Partial Public Class FR_INICIO
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Adds two RUT columns unconditionally, adds one CLI column and three DIE columns only when
    ''' those tables are not flagged by Se_Sustituye_Tabla, then calls Views before recording the
    ''' new version.
    ''' </summary>
    Public Sub Version_1106_1107()

        Dim NVersion As String
        Dim VerEnt As Integer
        ' The new version keeps the first two characters of MiVersion and adds one to the four
        ' digits that follow. For MiVersion "011106", Mid gives "1106", VerEnt becomes 1107 and
        ' NVersion is "011107". Format pads to four digits, so "0099" becomes "0100". Val returns
        ' 0 for a non-numeric part, giving "0001", and 9999 would give the five-digit "10000".
        VerEnt = Val(Mid(MiVersion, 3, 4)) + 1
        NVersion = Mid(MiVersion, 1, 2) & Format(VerEnt, "0000")

        ' Until the final UPDATE runs, VERSION.VER holds the old version with an X in front, so if
        ' the method stops partway the stored value still shows an upgrade that did not finish.
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'") ' PONGO EL UPDATE PARA QUE SE VEA AUTOMÁTICAMENTE QUE SE ESTÁ ACTUALIZANDO UNA VEZ TERMINADO LO MODIFICARÁ CORRECTAMENTE

        Depura("Actualizando versión " & MiVersion & " a " & NVersion & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        ' DoEvents lets the form repaint the new Abriendo text and the wait cursor before the
        ' blocking schema statements run.
        Application.DoEvents()

        If Iniciando7 Then
            ' On Error Resume Next
        End If


        ' The RUT columns are added regardless of Se_Sustituye_Tabla. Each ALTER goes through
        ' Arregla_Sql with the same trailing arguments to Sql as the other schema steps in this
        ' file.
        Sql(Arregla_Sql("ALTER TABLE RUT ADD UBIPINIRUT INTEGER"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE RUT ADD UBIPFINRUT INTEGER"), "", False, True)
        ' CLI and DIE are altered only when Se_Sustituye_Tabla returns False for them; when it
        ' returns True these columns are not added by this step.
        If Not Se_Sustituye_Tabla("CLI") Then
            Sql(Arregla_Sql("ALTER TABLE CLI ADD UBIPEDCLI INTEGER"), "", False, True)
        End If

        If Not Se_Sustituye_Tabla("DIE") Then
            Sql(Arregla_Sql("ALTER TABLE DIE ADD UBIPEDDIE INTEGER"), "", False, True)
            Sql(Arregla_Sql("ALTER TABLE DIE ADD RE1DIE CHAR(4)"), "", False, True)
            Sql(Arregla_Sql("ALTER TABLE DIE ADD RU1DIE CHAR(4)"), "", False, True)
        End If


        ' Views runs after every column change of this step and before the new version is
        ' recorded.
        Views()
        ' MiVersion is updated before VERSION.VER, so the next Version_ method computes its target
        ' from this new value. Nothing here checks that MiVersion matches the version in the
        ' method name, so any of these methods simply adds one to whatever MiVersion holds.
        MiVersion = NVersion
        Sql("UPDATE VERSION SET VER = '" & NVersion & "'")

        Abriendo.Text = "Nueva versión " & NVersion & " actualizada"
        Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Creates the IDITRA table with four NOT NULL columns and keys it on the pair CODIDITRA,
    ''' ORIIDITRA.
    ''' </summary>
    Public Sub Version_1105_1106()
        ' Creando nueva Tabla de IDIOMAS

        Dim NVersion As String
        Dim VerEnt As Integer
        Dim comand As String
        VerEnt = Val(Mid(MiVersion, 3, 4)) + 1
        NVersion = Mid(MiVersion, 1, 2) & Format(VerEnt, "0000")

        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'") ' PONGO EL UPDATE PARA QUE SE VEA AUTOMÁTICAMENTE QUE SE ESTÁ ACTUALIZANDO UNA VEZ TERMINADO LO MODIFICARÁ CORRECTAMENTE

        Depura("Actualizando versión " & MiVersion & " a " & NVersion & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then
            ' On Error Resume Next
        End If


        comand = "CREATE TABLE IDITRA ( CODIDITRA CHAR(02) NOT NULL ,  ORIIDITRA VARCHAR(30) NOT NULL, FINIDITRA VARCHAR(30) NOT NULL, ORDIDITRA INTEGER NOT NULL )"
        Sql(Arregla_Sql(comand), "", False, True)

        ' On SQL Server the key is a clustered primary key constraint. Other engines get a unique
        ' index with the same name and columns instead, so in both cases two rows with the same
        ' CODIDITRA and ORIIDITRA are rejected.
        If SqlServer Then
            Sql("ALTER TABLE [IDITRA] WITH NOCHECK ADD CONSTRAINT [I_IDITRA] PRIMARY KEY CLUSTERED ([CODIDITRA],[ORIIDITRA]) ON [PRIMARY]", "", False, True)
        Else
            Sql("CREATE UNIQUE INDEX [I_IDITRA] ON [IDITRA]([CODIDITRA],[ORIIDITRA])", "", False, True)
        End If


        MiVersion = NVersion
        Sql("UPDATE VERSION SET VER = '" & NVersion & "'")

        Abriendo.Text = "Nueva versión " & NVersion & " actualizada"
        Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Adds two ALM columns and one ARA column, each table guarded by its own Se_Sustituye_Tabla
    ''' check; this step changes nothing else.
    ''' </summary>
    Public Sub Version_1104_1105()

        Dim NVersion As String
        Dim VerEnt As Integer
        Dim comand As String
        VerEnt = Val(Mid(MiVersion, 3, 4)) + 1
        NVersion = Mid(MiVersion, 1, 2) & Format(VerEnt, "0000")

        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'") ' PONGO EL UPDATE PARA QUE SE VEA AUTOMÁTICAMENTE QUE SE ESTÁ ACTUALIZANDO UNA VEZ TERMINADO LO MODIFICARÁ CORRECTAMENTE

        Depura("Actualizando versión " & MiVersion & " a " & NVersion & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then
            ' On Error Resume Next
        End If


        ' If Se_Sustituye_Tabla("ALM") is True, both ALM columns are skipped together; the ARA
        ' check below is independent of this one.
        If Not Se_Sustituye_Tabla("ALM") Then
            comand = "ALTER TABLE ALM ADD DIRSUBALM VARCHAR(25)"
            Sql(Arregla_Sql(comand), "", False, True)

            comand = "ALTER TABLE ALM ADD DIRSUPALM DECIMAL"
            Sql(Arregla_Sql(comand), "", False, True)

        End If


        If Not Se_Sustituye_Tabla("ARA") Then
            comand = "ALTER TABLE ARA ADD PMCARA DECIMAL"
            Sql(Arregla_Sql(comand), "", False, True)
        End If


        MiVersion = NVersion
        Sql("UPDATE VERSION SET VER = '" & NVersion & "'")

        Abriendo.Text = "Nueva versión " & NVersion & " actualizada"
        Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Adds decimal columns to CLI, PRO and DAP, with only CLI and PRO guarded by
    ''' Se_Sustituye_Tabla.
    ''' </summary>
    Public Sub Version_1103_1104()

        Dim NVersion As String
        Dim VerEnt As Integer
        Dim comand As String
        VerEnt = Val(Mid(MiVersion, 3, 4)) + 1
        NVersion = Mid(MiVersion, 1, 2) & Format(VerEnt, "0000")

        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'") ' PONGO EL UPDATE PARA QUE SE VEA AUTOMÁTICAMENTE QUE SE ESTÁ ACTUALIZANDO UNA VEZ TERMINADO LO MODIFICARÁ CORRECTAMENTE

        Depura("Actualizando versión " & MiVersion & " a " & NVersion & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then
            ' On Error Resume Next
        End If


        ' The CLI and PRO blocks add matching TR4 and RA4 columns, and each block is skipped as a
        ' whole when Se_Sustituye_Tabla returns True for its table.
        If Not Se_Sustituye_Tabla("CLI") Then
            comand = "ALTER TABLE CLI ADD TR4CLI DECIMAL"
            Sql(Arregla_Sql(comand), "", False, True)

            comand = "ALTER TABLE CLI ADD RA4CLI DECIMAL"
            Sql(Arregla_Sql(comand), "", False, True)
        End If


        If Not Se_Sustituye_Tabla("PRO") Then
            comand = "ALTER TABLE PRO ADD TR4PRO DECIMAL"
            Sql(Arregla_Sql(comand), "", False, True)

            comand = "ALTER TABLE PRO ADD RA4PRO DECIMAL"
            Sql(Arregla_Sql(comand), "", False, True)
        End If


        ' DAP has no Se_Sustituye_Tabla guard, so NUMCAJDAP and PESCAJDAP are requested on every
        ' run of this step.
        comand = "ALTER TABLE DAP ADD NUMCAJDAP DECIMAL"
        Sql(Arregla_Sql(comand), "", False, True)

        comand = "ALTER TABLE DAP ADD PESCAJDAP DECIMAL"
        Sql(Arregla_Sql(comand), "", False, True)


        MiVersion = NVersion
        Sql("UPDATE VERSION SET VER = '" & NVersion & "'")

        Abriendo.Text = "Nueva versión " & NVersion & " actualizada"
        Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Adds six VARCHAR columns to ALM, five DL columns each to ARA and CFA, three columns to TLV
    ''' and eight CHAR(1) columns to CRC.
    ''' </summary>
    Public Sub Version_1102_1103()

        Dim NVersion As String
        Dim VerEnt As Integer
        Dim comand As String
        VerEnt = Val(Mid(MiVersion, 3, 4)) + 1
        NVersion = Mid(MiVersion, 1, 2) & Format(VerEnt, "0000")

        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'") ' PONGO EL UPDATE PARA QUE SE VEA AUTOMÁTICAMENTE QUE SE ESTÁ ACTUALIZANDO UNA VEZ TERMINADO LO MODIFICARÁ CORRECTAMENTE

        Depura("Actualizando versión " & MiVersion & " a " & NVersion & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then
            ' On Error Resume Next
        End If


        ' Only ALM and ARA are guarded by Se_Sustituye_Tabla; CFA, TLV and CRC below are altered
        ' unconditionally.
        If Not Se_Sustituye_Tabla("ALM") Then
            comand = "ALTER TABLE ALM ADD DIRPROALM VARCHAR(25)"
            Sql(Arregla_Sql(comand), "", False, True)

            comand = "ALTER TABLE ALM ADD DIRPOBALM VARCHAR(35)"
            Sql(Arregla_Sql(comand), "", False, True)

            comand = "ALTER TABLE ALM ADD DIRPARALM VARCHAR(35)"
            Sql(Arregla_Sql(comand), "", False, True)

            comand = "ALTER TABLE ALM ADD DIRPOLALM VARCHAR(35)"
            Sql(Arregla_Sql(comand), "", False, True)

            comand = "ALTER TABLE ALM ADD DIRPRCALM VARCHAR(35)"
            Sql(Arregla_Sql(comand), "", False, True)

            comand = "ALTER TABLE ALM ADD DIRRECALM VARCHAR(35)"
            Sql(Arregla_Sql(comand), "", False, True)
        End If


        If Not Se_Sustituye_Tabla("ARA") Then
            comand = "ALTER TABLE ARA ADD DL01ARA VARCHAR(10)"
            Sql(Arregla_Sql(comand), "", False, True)

            comand = "ALTER TABLE ARA ADD DL02ARA VARCHAR(10)"
            Sql(Arregla_Sql(comand), "", False, True)

            comand = "ALTER TABLE ARA ADD DL03ARA VARCHAR(10)"
            Sql(Arregla_Sql(comand), "", False, True)

            comand = "ALTER TABLE ARA ADD DL04ARA VARCHAR(10)"
            Sql(Arregla_Sql(comand), "", False, True)

            comand = "ALTER TABLE ARA ADD DL05ARA VARCHAR(10)"
            Sql(Arregla_Sql(comand), "", False, True)
        End If


        ' The five CFA columns mirror the DL01 to DL05 names just added to ARA, with the same
        ' VARCHAR(10) size.
        comand = "ALTER TABLE CFA ADD DL01CFA VARCHAR(10)"
        Sql(Arregla_Sql(comand), "", False, True)

        comand = "ALTER TABLE CFA ADD DL02CFA VARCHAR(10)"
        Sql(Arregla_Sql(comand), "", False, True)

        comand = "ALTER TABLE CFA ADD DL03CFA VARCHAR(10)"
        Sql(Arregla_Sql(comand), "", False, True)

        comand = "ALTER TABLE CFA ADD DL04CFA VARCHAR(10)"
        Sql(Arregla_Sql(comand), "", False, True)

        comand = "ALTER TABLE CFA ADD DL05CFA VARCHAR(10)"
        Sql(Arregla_Sql(comand), "", False, True)


        ' TLV gains a CHAR(2), a DATE and a DECIMAL column, each sent as its own statement.
        comand = "ALTER TABLE TLV ADD ESTTLV CHAR(2)"
        Sql(Arregla_Sql(comand), "", False, True)

        comand = "ALTER TABLE TLV ADD FECESTTLV DATE"
        Sql(Arregla_Sql(comand), "", False, True)

        comand = "ALTER TABLE TLV ADD HORTLV DECIMAL"
        Sql(Arregla_Sql(comand), "", False, True)

        comand = "ALTER TABLE CRC ADD PEDSNCRC CHAR(1)"
        Sql(Arregla_Sql(comand), "", False, True)

        comand = "ALTER TABLE CRC ADD PEDLSNCRC CHAR(1)"
        Sql(Arregla_Sql(comand), "", False, True)

        comand = "ALTER TABLE CRC ADD PEDMSNCRC CHAR(1)"
        Sql(Arregla_Sql(comand), "", False, True)

        comand = "ALTER TABLE CRC ADD PEDXSNCRC CHAR(1)"
        Sql(Arregla_Sql(comand), "", False, True)

        comand = "ALTER TABLE CRC ADD PEDJSNCRC CHAR(1)"
        Sql(Arregla_Sql(comand), "", False, True)

        comand = "ALTER TABLE CRC ADD PEDVSNCRC CHAR(1)"
        Sql(Arregla_Sql(comand), "", False, True)

        comand = "ALTER TABLE CRC ADD PEDSSNCRC CHAR(1)"
        Sql(Arregla_Sql(comand), "", False, True)

        comand = "ALTER TABLE CRC ADD PEDDSNCRC CHAR(1)"
        Sql(Arregla_Sql(comand), "", False, True)


        MiVersion = NVersion
        Sql("UPDATE VERSION SET VER = '" & NVersion & "'")

        Abriendo.Text = "Nueva versión " & NVersion & " actualizada"
        Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Adds LOTAUTART to ART and calls Views, but only when SqlServer is True; on other engines
    ''' this step only advances the version number.
    ''' </summary>
    Public Sub Version_1101_1102()
        ' Creando campo LOTAUTART

        Dim NVersion As String
        Dim VerEnt As Integer
        VerEnt = Val(Mid(MiVersion, 3, 4)) + 1
        NVersion = Mid(MiVersion, 1, 2) & Format(VerEnt, "0000")

        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'") ' PONGO EL UPDATE PARA QUE SE VEA AUTOMÁTICAMENTE QUE SE ESTÁ ACTUALIZANDO UNA VEZ TERMINADO LO MODIFICARÁ CORRECTAMENTE

        Depura("Actualizando versión " & MiVersion & " a " & NVersion & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then
            ' On Error Resume Next
        End If

        If SqlServer Then
            If Not Se_Sustituye_Tabla("ART") Then
                ' Unlike most statements in this file, this one is passed to Sql directly rather
                ' than through Arregla_Sql. Views is called even when this ART column is skipped.
                Sql("ALTER TABLE ART ADD LOTAUTART CHAR(1)", "", False, True)
            End If
            Views()
        End If

        MiVersion = NVersion
        Sql("UPDATE VERSION SET VER = '" & NVersion & "'")

        Abriendo.Text = "Nueva versión " & NVersion & " actualizada"
        Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Runs no schema statement at all. It only writes the X marker, updates the status text and
    ''' then stores MiVersion plus one, on every engine.
    ''' </summary>
    Public Sub Version_1100_1101()
        ' Haciendo coincidir versiones SQLSErver

        Dim NVersion As String
        Dim VerEnt As Integer
        VerEnt = Val(Mid(MiVersion, 3, 4)) + 1
        NVersion = Mid(MiVersion, 1, 2) & Format(VerEnt, "0000")

        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'") ' PONGO EL UPDATE PARA QUE SE VEA AUTOMÁTICAMENTE QUE SE ESTÁ ACTUALIZANDO UNA VEZ TERMINADO LO MODIFICARÁ CORRECTAMENTE

        Depura("Actualizando versión " & MiVersion & " a " & NVersion & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then
            ' On Error Resume Next
        End If


        MiVersion = NVersion
        Sql("UPDATE VERSION SET VER = '" & NVersion & "'")

        Abriendo.Text = "Nueva versión " & NVersion & " actualizada"
        Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Replaces the TRAAUT column ART01TRAAUT with a required ARTTRAAUT column.
    ''' </summary>
    Public Sub Version_1099_1100()

        Dim NVersion As String
        Dim VerEnt As Integer
        VerEnt = Val(Mid(MiVersion, 3, 4)) + 1
        NVersion = Mid(MiVersion, 1, 2) & Format(VerEnt, "0000")

        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'") ' PONGO EL UPDATE PARA QUE SE VEA AUTOMÁTICAMENTE QUE SE ESTÁ ACTUALIZANDO UNA VEZ TERMINADO LO MODIFICARÁ CORRECTAMENTE

        Depura("Actualizando versión " & MiVersion & " a " & NVersion & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then
            ' On Error Resume Next
        End If


        ' All TRAAUT rows are deleted first because ARTTRAAUT is added as NOT NULL without a
        ' default, and many engines reject adding such a column to a table that already has rows.
        ' Any data in TRAAUT is lost by this step.
        Sql("DELETE FROM TRAAUT", "", False, True)
        ' Dropping the old column comes before adding the new one, leaving TRAAUT with ARTTRAAUT
        ' as a required VARCHAR(15) in place of the optional ART01TRAAUT.
        Sql("ALTER TABLE TRAAUT DROP COLUMN ART01TRAAUT", "", False, True)
        Sql("ALTER TABLE TRAAUT ADD ARTTRAAUT VARCHAR(15) NOT NULL", "", False, True)

        MiVersion = NVersion
        Sql("UPDATE VERSION SET VER = '" & NVersion & "'")

        Abriendo.Text = "Nueva versión " & NVersion & " actualizada"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Creates TRAAUT with six NOT NULL columns and two optional VARCHAR columns, keyed on
    ''' CODTRAAUT alone.
    ''' </summary>
    Public Sub Version_1098_1099()
        ' Creando nueva Tabla de TRAAUT

        Dim NVersion As String
        Dim comand As String
        Dim VerEnt As Integer
        VerEnt = Val(Mid(MiVersion, 3, 4)) + 1
        NVersion = Mid(MiVersion, 1, 2) & Format(VerEnt, "0000")

        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'") ' PONGO EL UPDATE PARA QUE SE VEA AUTOMÁTICAMENTE QUE SE ESTÁ ACTUALIZANDO UNA VEZ TERMINADO LO MODIFICARÁ CORRECTAMENTE

        Depura("Actualizando versión " & MiVersion & " a " & NVersion & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then
            ' On Error Resume Next
        End If

        ' ART01TRAAUT is created nullable here; the following step, Version_1099_1100, empties the
        ' table, drops this column and adds ARTTRAAUT as NOT NULL.
        comand = "CREATE TABLE TRAAUT ( CODTRAAUT INTEGER NOT NULL ,  FEITRAAUT DATE NOT NULL, HOITRAAUT DECIMAL NOT NULL, FEFTRAAUT DATE NOT NULL, HOFTRAAUT DECIMAL NOT NULL, ALMTRAAUT INTEGER NOT NULL ,ART01TRAAUT VARCHAR(15) , LOTTRAAUT VARCHAR(20)  )"

        Sql(Arregla_Sql(comand), "", False, True)

        ' As with IDITRA, SQL Server gets a clustered primary key and other engines get a unique
        ' index, so CODTRAAUT values must be distinct either way.
        If SqlServer Then
            Sql("ALTER TABLE [TRAAUT] WITH NOCHECK ADD CONSTRAINT [I_TRAAUT] PRIMARY KEY CLUSTERED ([CODTRAAUT]) ON [PRIMARY]", "", False, True)
        Else
            Sql("CREATE UNIQUE INDEX [I_TRAAUT] ON [TRAAUT]([CODTRAAUT])", "", False, True)
        End If


        MiVersion = NVersion
        Sql("UPDATE VERSION SET VER = '" & NVersion & "'")

        Abriendo.Text = "Nueva versión " & NVersion & " actualizada"
        Application.DoEvents()
    End Sub
End Class
