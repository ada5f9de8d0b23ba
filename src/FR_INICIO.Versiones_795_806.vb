' Each method moves the database schema forward by one version step and records the new version
' number. Every method follows the same sequence: it derives the next version from the shared
' MiVersion, marks the VERSION table with an "X" plus the old version, logs the step through
' Depura and shows progress in the Abriendo label, runs its ALTER TABLE statements through
' Arregla_Sql and Sql, then stores the new version in both MiVersion and VERSION. None of them
' checks MiVersion before changing the schema, so each must be called only when MiVersion holds
' the version its statements expect. Because each step writes its result back into MiVersion,
' calling the steps in ascending order chains each one into the next. SqlServer selects
' dialect-specific statements in some steps, and Iniciando7 decides whether failing statements are
' skipped.
Partial Public Class FR_INICIO
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Adds three columns to HPRO, with a separate statement set for SQL Server and for other
    ''' engines.
    ''' </summary>
    Public Sub Version_805_806()
        Dim MiNuevaVersion As String
        Dim num_cambio As Integer

        ' The version string keeps two leading characters and a three-digit counter in characters
        ' 3 to 5. For a MiVersion whose counter is "805", num_cambio becomes 806 and
        ' MiNuevaVersion is the same two characters followed by "806". A non-numeric counter makes
        ' Val return 0, which gives "001". A counter of 999 becomes "1000", so the result is six
        ' characters long.
        num_cambio = Val(Mid(MiVersion, 3, 3)) + 1
        MiNuevaVersion = Mid(MiVersion, 1, 2) & Format(num_cambio, "000")

        ' This marker is written before any schema change. If the step stops partway, VER is left
        ' as "X" plus the old version instead of a plain version number.
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & MiNuevaVersion & "(" & Glo_Catalogo & ")", False)

        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiNuevaVersion & ". Espere..."
        ' The wait cursor and DoEvents let the label repaint before the ALTER statements block the
        ' UI thread.
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        ' Errors are ignored only while Iniciando7 is true. In that case a failing ALTER, such as
        ' one adding a column that already exists, is skipped and the version is still advanced.
        ' Otherwise an error leaves the method before MiVersion and VER are updated, so VER keeps
        ' the "X" marker.
        If Iniciando7 Then On Error Resume Next
        Dim sentencia As String

        ' On SQL Server the columns are NOT NULL with defaults, so existing rows receive '' or 0.
        ' The other branch adds nullable columns without defaults, so existing rows hold NULL
        ' there.
        If SqlServer Then
            sentencia = "ALTER TABLE HPRO ADD DOCHPRO CHAR(3) NOT NULL DEFAULT ''"
            Sql(Arregla_Sql(sentencia), "", False, True)
            sentencia = "ALTER TABLE HPRO ADD TIPHPRO CHAR(1) NOT NULL DEFAULT ''"
            Sql(Arregla_Sql(sentencia), "", False, True)
            sentencia = "ALTER TABLE HPRO ADD NUMHPRO INT NOT NULL DEFAULT 0"
            Sql(Arregla_Sql(sentencia), "", False, True)
        Else
            ' These are the same three columns as above, without the NOT NULL and DEFAULT clauses.
            sentencia = "ALTER TABLE HPRO ADD DOCHPRO CHAR(3)"
            Sql(Arregla_Sql(sentencia), "", False, True)
            sentencia = "ALTER TABLE HPRO ADD TIPHPRO CHAR(1)"
            Sql(Arregla_Sql(sentencia), "", False, True)
            sentencia = "ALTER TABLE HPRO ADD NUMHPRO INT"
            Sql(Arregla_Sql(sentencia), "", False, True)
        End If

        ' MiVersion is updated before VERSION is written. The next step derives its own target
        ' from MiVersion, so skipping this assignment would make it compute the same number again.
        MiVersion = MiNuevaVersion
        ' This replaces the "X" marker with the plain new version, which is the step's only record
        ' of completion.
        Sql("UPDATE VERSION SET VER = '" & MiNuevaVersion & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & MiNuevaVersion & " actualizada"
        Application.DoEvents()


    End Sub
    ''' <summary>
    ''' A single-column step that adds RECANDAC to DAC, with no branch on SqlServer.
    ''' </summary>
    Public Sub Version_804_805()
        Dim MiNuevaVersion As String
        Dim num_cambio As Integer

        num_cambio = Val(Mid(MiVersion, 3, 3)) + 1
        MiNuevaVersion = Mid(MiVersion, 1, 2) & Format(num_cambio, "000")

        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & MiNuevaVersion & "(" & Glo_Catalogo & ")", False)

        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiNuevaVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then On Error Resume Next
        Dim sentencia As String

        ' DECIMAL is given without precision or scale, so the engine's defaults apply.
        sentencia = "ALTER TABLE DAC ADD RECANDAC DECIMAL"
        Sql(Arregla_Sql(sentencia), "", False, True)

        MiVersion = MiNuevaVersion
        Sql("UPDATE VERSION SET VER = '" & MiNuevaVersion & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & MiNuevaVersion & " actualizada"
        Application.DoEvents()


    End Sub

    ''' <summary>
    ''' This step adds one column to each of three different tables: DAC, PRO and ENV.
    ''' </summary>
    Public Sub Version_803_804()
        Dim MiNuevaVersion As String
        Dim num_cambio As Integer

        num_cambio = Val(Mid(MiVersion, 3, 3)) + 1
        MiNuevaVersion = Mid(MiVersion, 1, 2) & Format(num_cambio, "000")

        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & MiNuevaVersion & "(" & Glo_Catalogo & ")", False)

        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiNuevaVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then On Error Resume Next
        Dim sentencia As String

        ' Each statement is sent separately. While errors are ignored, a failure in one table does
        ' not prevent the others from being altered.
        sentencia = "ALTER TABLE DAC ADD LOTPRODAC VARCHAR(20)"
        Sql(Arregla_Sql(sentencia), "", False, True)
        sentencia = "ALTER TABLE PRO ADD CLIPRO VARCHAR(15)"
        Sql(Arregla_Sql(sentencia), "", False, True)
        sentencia = "ALTER TABLE ENV ADD ABRENV VARCHAR(10)"
        Sql(Arregla_Sql(sentencia), "", False, True)
        MiVersion = MiNuevaVersion
        Sql("UPDATE VERSION SET VER = '" & MiNuevaVersion & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & MiNuevaVersion & " actualizada"
        Application.DoEvents()


    End Sub

    ''' <summary>
    ''' This step mixes two column additions with one change to an existing column's size.
    ''' </summary>
    Public Sub Version_802_803()
        Dim MiNuevaVersion As String
        Dim num_cambio As Integer

        num_cambio = Val(Mid(MiVersion, 3, 3)) + 1
        MiNuevaVersion = Mid(MiVersion, 1, 2) & Format(num_cambio, "000")

        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & MiNuevaVersion & "(" & Glo_Catalogo & ")", False)

        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiNuevaVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then On Error Resume Next
        Dim sentencia As String

        sentencia = "ALTER TABLE DPC ADD LOTPRODPC VARCHAR(20)"
        Sql(Arregla_Sql(sentencia), "", False, True)

        ' This statement widens an existing column with ALTER COLUMN instead of adding a new one,
        ' and the same text is used whatever SqlServer says.
        sentencia = "ALTER TABLE AEA ALTER COLUMN DESAEA VARCHAR(65)"
        Sql(Arregla_Sql(sentencia), "", False, True)

        sentencia = "ALTER TABLE TC1 ADD PVPTC1 CHAR(1)"
        Sql(Arregla_Sql(sentencia), "", False, True)

        MiVersion = MiNuevaVersion
        Sql("UPDATE VERSION SET VER = '" & MiNuevaVersion & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & MiNuevaVersion & " actualizada"
        Application.DoEvents()


    End Sub


    ''' <summary>
    ''' This step adds a rate column to eight document tables and two columns each to CLI and ART.
    ''' </summary>
    Public Sub Version_801_802()
        Dim MiNuevaVersion As String
        Dim num_cambio As Integer

        num_cambio = Val(Mid(MiVersion, 3, 3)) + 1
        MiNuevaVersion = Mid(MiVersion, 1, 2) & Format(num_cambio, "000")

        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & MiNuevaVersion & "(" & Glo_Catalogo & ")", False)

        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiNuevaVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then On Error Resume Next
        Dim sentencia As String

        ' Each new column is named TASA followed by its table's name, for both the DRC/DPC/DAC/DFC
        ' group and the DRP/DPP/DAP/DFP group below.
        sentencia = "ALTER TABLE DRC ADD TASADRC DECIMAL"
        Sql(Arregla_Sql(sentencia), "", False, True)

        sentencia = "ALTER TABLE DPC ADD TASADPC DECIMAL"
        Sql(Arregla_Sql(sentencia), "", False, True)

        sentencia = "ALTER TABLE DAC ADD TASADAC DECIMAL"
        Sql(Arregla_Sql(sentencia), "", False, True)

        sentencia = "ALTER TABLE DFC ADD TASADFC DECIMAL"
        Sql(Arregla_Sql(sentencia), "", False, True)


        sentencia = "ALTER TABLE DRP ADD TASADRP DECIMAL"
        Sql(Arregla_Sql(sentencia), "", False, True)

        sentencia = "ALTER TABLE DPP ADD TASADPP DECIMAL"
        Sql(Arregla_Sql(sentencia), "", False, True)

        sentencia = "ALTER TABLE DAP ADD TASADAP DECIMAL"
        Sql(Arregla_Sql(sentencia), "", False, True)

        sentencia = "ALTER TABLE DFP ADD TASADFP DECIMAL"
        Sql(Arregla_Sql(sentencia), "", False, True)

        ' This column and the two ART columns that follow break the per-table naming pattern used
        ' above.
        sentencia = "ALTER TABLE CLI ADD TIPDEFCLI CHAR(1)"
        Sql(Arregla_Sql(sentencia), "", False, True)

        sentencia = "ALTER TABLE ART ADD TASACLIART DECIMAL"
        Sql(Arregla_Sql(sentencia), "", False, True)
        sentencia = "ALTER TABLE ART ADD TASAPROART DECIMAL"
        Sql(Arregla_Sql(sentencia), "", False, True)

        MiVersion = MiNuevaVersion
        Sql("UPDATE VERSION SET VER = '" & MiNuevaVersion & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & MiNuevaVersion & " actualizada"
        Application.DoEvents()


    End Sub

    ''' <summary>
    ''' This step adds three related columns to DHO, typed CHAR(3), CHAR(1) and INTEGER.
    ''' </summary>
    Public Sub Version_800_801()
        Dim MiNuevaVersion As String
        Dim num_cambio As Integer

        num_cambio = Val(Mid(MiVersion, 3, 3)) + 1
        MiNuevaVersion = Mid(MiVersion, 1, 2) & Format(num_cambio, "000")

        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & MiNuevaVersion & "(" & Glo_Catalogo & ")", False)

        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiNuevaVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then On Error Resume Next
        Dim sentencia As String

        ' These match the types of the DOCHPRO, TIPHPRO and NUMHPRO columns that a later step adds
        ' to HPRO.
        sentencia = "ALTER TABLE DHO ADD DOCCAPDHO CHAR(3)"
        Sql(Arregla_Sql(sentencia), "", False, True)
        sentencia = "ALTER TABLE DHO ADD TIPCAPDHO CHAR(1)"
        Sql(Arregla_Sql(sentencia), "", False, True)
        sentencia = "ALTER TABLE DHO ADD NUMCAPDHO INTEGER"
        Sql(Arregla_Sql(sentencia), "", False, True)

        MiVersion = MiNuevaVersion
        Sql("UPDATE VERSION SET VER = '" & MiNuevaVersion & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & MiNuevaVersion & " actualizada"
        Application.DoEvents()


    End Sub

    ''' <summary>
    ''' This step adds the same VARCHAR(15) column to the four tables DRP, DPP, DAP and DFP.
    ''' </summary>
    Public Sub Version_799_800()
        Dim MiNuevaVersion As String
        Dim num_cambio As Integer

        num_cambio = Val(Mid(MiVersion, 3, 3)) + 1
        MiNuevaVersion = Mid(MiVersion, 1, 2) & Format(num_cambio, "000")

        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & MiNuevaVersion & "(" & Glo_Catalogo & ")", False)

        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiNuevaVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then On Error Resume Next
        Dim sentencia As String

        ' Each column name is ORDDIE followed by its table's name, following the convention used
        ' across these steps.
        sentencia = "ALTER TABLE DRP ADD ORDDIEDRP VARCHAR(15)"
        Sql(Arregla_Sql(sentencia), "", False, True)
        sentencia = "ALTER TABLE DPP ADD ORDDIEDPP VARCHAR(15)"
        Sql(Arregla_Sql(sentencia), "", False, True)
        sentencia = "ALTER TABLE DAP ADD ORDDIEDAP VARCHAR(15)"
        Sql(Arregla_Sql(sentencia), "", False, True)
        sentencia = "ALTER TABLE DFP ADD ORDDIEDFP VARCHAR(15)"
        Sql(Arregla_Sql(sentencia), "", False, True)

        MiVersion = MiNuevaVersion
        Sql("UPDATE VERSION SET VER = '" & MiNuevaVersion & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & MiNuevaVersion & " actualizada"
        Application.DoEvents()


    End Sub
    ''' <summary>
    ''' This step adds five columns to DIEORD: two INT, one DATE and two MEMO.
    ''' </summary>
    Public Sub Version_798_799()
        Dim MiNuevaVersion As String
        Dim num_cambio As Integer

        num_cambio = Val(Mid(MiVersion, 3, 3)) + 1
        MiNuevaVersion = Mid(MiVersion, 1, 2) & Format(num_cambio, "000")

        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & MiNuevaVersion & "(" & Glo_Catalogo & ")", False)

        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiNuevaVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then On Error Resume Next
        Dim sentencia As String

        sentencia = "ALTER TABLE DIEORD ADD RESDIEORD INT"
        Sql(Arregla_Sql(sentencia), "", False, True)
        sentencia = "ALTER TABLE DIEORD ADD JEFDIEORD INT"
        Sql(Arregla_Sql(sentencia), "", False, True)
        sentencia = "ALTER TABLE DIEORD ADD FPDIEORD DATE"
        Sql(Arregla_Sql(sentencia), "", False, True)
        ' MEMO and DATE are sent as written, apart from whatever Arregla_Sql changes in the
        ' statement.
        sentencia = "ALTER TABLE DIEORD ADD OPSDIEORD MEMO"
        Sql(Arregla_Sql(sentencia), "", False, True)
        sentencia = "ALTER TABLE DIEORD ADD DOCDIEORD MEMO"
        Sql(Arregla_Sql(sentencia), "", False, True)

        MiVersion = MiNuevaVersion
        Sql("UPDATE VERSION SET VER = '" & MiNuevaVersion & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & MiNuevaVersion & " actualizada"
        Application.DoEvents()


    End Sub
    ''' <summary>
    ''' This step changes an existing DIEORD column instead of adding one.
    ''' </summary>
    Public Sub Version_797_798()
        Dim MiNuevaVersion As String
        Dim num_cambio As Integer

        num_cambio = Val(Mid(MiVersion, 3, 3)) + 1
        MiNuevaVersion = Mid(MiVersion, 1, 2) & Format(num_cambio, "000")

        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & MiNuevaVersion & "(" & Glo_Catalogo & ")", False)

        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiNuevaVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then On Error Resume Next
        Dim sentencia As String

        ' Making the column NOT NULL fails on engines that reject the change while existing rows
        ' hold NULL. With Iniciando7 set, that failure is skipped and the version still advances.
        sentencia = "ALTER TABLE DIEORD ALTER COLUMN ORDDIEORD VARCHAR(15) NOT NULL"
        Sql(Arregla_Sql(sentencia), "", False, True)


        MiVersion = MiNuevaVersion
        Sql("UPDATE VERSION SET VER = '" & MiNuevaVersion & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & MiNuevaVersion & " actualizada"
        Application.DoEvents()


    End Sub
    ''' <summary>
    ''' Only ESTDIEORD depends on SqlServer. The two date columns use one statement for every
    ''' engine.
    ''' </summary>
    Public Sub Version_796_797()
        Dim MiNuevaVersion As String
        Dim num_cambio As Integer

        num_cambio = Val(Mid(MiVersion, 3, 3)) + 1
        MiNuevaVersion = Mid(MiVersion, 1, 2) & Format(num_cambio, "000")

        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & MiNuevaVersion & "(" & Glo_Catalogo & ")", False)

        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiNuevaVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then On Error Resume Next
        Dim sentencia As String

        ' Only the SQL Server branch gives ESTDIEORD a default of 'P' that fills existing rows.
        ' Elsewhere the column starts as NULL.
        If SqlServer Then
            sentencia = "ALTER TABLE DIEORD ADD ESTDIEORD CHAR(1) NOT NULL DEFAULT 'P'"
            Sql(Arregla_Sql(sentencia), "", False, True)
        Else
            sentencia = "ALTER TABLE DIEORD ADD ESTDIEORD CHAR(1)"
            Sql(Arregla_Sql(sentencia), "", False, True)
        End If


        ' These are plain nullable DATE columns, added identically on every engine.
        sentencia = "ALTER TABLE DIEORD ADD FIDIEORD DATE"
        Sql(Arregla_Sql(sentencia), "", False, True)
        sentencia = "ALTER TABLE DIEORD ADD FFDIEORD DATE"
        Sql(Arregla_Sql(sentencia), "", False, True)

        MiVersion = MiNuevaVersion
        Sql("UPDATE VERSION SET VER = '" & MiNuevaVersion & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & MiNuevaVersion & " actualizada"
        Application.DoEvents()


    End Sub

    ''' <summary>
    ''' The smallest step: it adds one INT column to CHO.
    ''' </summary>
    Public Sub Version_795_796()
        Dim MiNuevaVersion As String
        Dim num_cambio As Integer

        num_cambio = Val(Mid(MiVersion, 3, 3)) + 1
        MiNuevaVersion = Mid(MiVersion, 1, 2) & Format(num_cambio, "000")

        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)

        Depura("Actualizando versión " & MiVersion & " a " & MiNuevaVersion & "(" & Glo_Catalogo & ")", False)

        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiNuevaVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then On Error Resume Next
        Dim sentencia As String

        sentencia = "ALTER TABLE CHO ADD DIECHO INT"
        Sql(Arregla_Sql(sentencia), "", False, True)


        ' As in every step, MiVersion is updated first and VER second, so the next step reads the
        ' new number.
        MiVersion = MiNuevaVersion
        Sql("UPDATE VERSION SET VER = '" & MiNuevaVersion & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & MiNuevaVersion & " actualizada"
        Application.DoEvents()


    End Sub

End Class
