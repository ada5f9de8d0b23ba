' Six database upgrade steps on the FR_INICIO form, each moving the stored schema version forward
' by one. Every step works out its target version from MiVersion, writes the current version with
' an 'X' prefix into VERSION, logs through Depura and shows progress in Abriendo, then runs its
' DDL through Sql, mostly passed through Arregla_Sql. At the end it stores the new version in both
' MiVersion and the VERSION table. MiVersion is the shared state, so the steps must run in
' ascending order, each starting where the previous one left MiVersion. When Iniciando7 is set,
' errors in a step's statements are skipped and the step carries on.
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.ServiceProcess
Imports Microsoft.Win32
Imports System.Management

Partial Public Class FR_INICIO
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Step 989 to 990: on SQL Server only, adds twenty EAN code columns to MODE for each of four
    ''' groups, all VARCHAR(15).
    ''' </summary>
    Sub Version_989_990()
        Dim Mis_Sql, NuevaVer As String
        Dim CualDB As Short

        ' Characters 3 to 5 of MiVersion give the counter, which is incremented and padded to
        ' three digits, while the first two characters are kept; for "AB989", Mid gives "989",
        ' Nueva is 990 and NuevaVer is "AB990". A non-numeric counter makes Val return 0, giving
        ' "AB001".
        Dim Nueva As Integer = Val(Mid(MiVersion, 3, 3)) + 1
        NuevaVer = Mid(MiVersion, 1, 2) & Format(Nueva, "000")
        ' The stored version keeps this X-prefixed value until the final UPDATE of the step
        ' replaces it, so a step that stops halfway leaves the marked value in the table.
        Mis_Sql = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Call Sql(Mis_Sql, "", False, True)
        Call Depura("Actualizando versión " & MiVersion & " a " & NuevaVer & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") " & "Actualizando versión " & MiVersion & " a " & NuevaVer & ". Espere..."
        ' The wait cursor and DoEvents let the label repaint before the DDL statements block the
        ' UI thread.
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        '----------------------------------------------------------------------------------------------------------------
        If Iniciando7 Then
            ' Once enabled, this handler covers the rest of the sub, including the final version
            ' UPDATE, so a failed statement does not stop the step.
            On Error Resume Next        ' No da error nunca.
        End If

        ' Other engines get no EAN columns in this step, but their version still advances to the
        ' new number.
        If SqlServer Then
            ' The group number and a two-digit suffix build each name, so CualDB = 2 with "05"
            ' gives EAN205MODE; the loop adds EAN101MODE to EAN420MODE, 80 columns in all.
            For CualDB = 1 To 4
                Mis_Sql = "ALTER TABLE MODE ADD EAN" & CualDB & "01MODE VARCHAR(15)"
                Call Sql(Arregla_Sql(Mis_Sql), "", False, True)
                Mis_Sql = "ALTER TABLE MODE ADD EAN" & CualDB & "02MODE VARCHAR(15)"
                Call Sql(Arregla_Sql(Mis_Sql), "", False, True)
                Mis_Sql = "ALTER TABLE MODE ADD EAN" & CualDB & "03MODE VARCHAR(15)"
                Call Sql(Arregla_Sql(Mis_Sql), "", False, True)
                Mis_Sql = "ALTER TABLE MODE ADD EAN" & CualDB & "04MODE VARCHAR(15)"
                Call Sql(Arregla_Sql(Mis_Sql), "", False, True)
                Mis_Sql = "ALTER TABLE MODE ADD EAN" & CualDB & "05MODE VARCHAR(15)"
                Call Sql(Arregla_Sql(Mis_Sql), "", False, True)
                Mis_Sql = "ALTER TABLE MODE ADD EAN" & CualDB & "06MODE VARCHAR(15)"
                Call Sql(Arregla_Sql(Mis_Sql), "", False, True)
                Mis_Sql = "ALTER TABLE MODE ADD EAN" & CualDB & "07MODE VARCHAR(15)"
                Call Sql(Arregla_Sql(Mis_Sql), "", False, True)
                Mis_Sql = "ALTER TABLE MODE ADD EAN" & CualDB & "08MODE VARCHAR(15)"
                Call Sql(Arregla_Sql(Mis_Sql), "", False, True)
                Mis_Sql = "ALTER TABLE MODE ADD EAN" & CualDB & "09MODE VARCHAR(15)"
                Call Sql(Arregla_Sql(Mis_Sql), "", False, True)
                Mis_Sql = "ALTER TABLE MODE ADD EAN" & CualDB & "10MODE VARCHAR(15)"
                Call Sql(Arregla_Sql(Mis_Sql), "", False, True)
                Mis_Sql = "ALTER TABLE MODE ADD EAN" & CualDB & "11MODE VARCHAR(15)"
                Call Sql(Arregla_Sql(Mis_Sql), "", False, True)
                Mis_Sql = "ALTER TABLE MODE ADD EAN" & CualDB & "12MODE VARCHAR(15)"
                Call Sql(Arregla_Sql(Mis_Sql), "", False, True)
                Mis_Sql = "ALTER TABLE MODE ADD EAN" & CualDB & "13MODE VARCHAR(15)"
                Call Sql(Arregla_Sql(Mis_Sql), "", False, True)
                Mis_Sql = "ALTER TABLE MODE ADD EAN" & CualDB & "14MODE VARCHAR(15)"
                Call Sql(Arregla_Sql(Mis_Sql), "", False, True)
                Mis_Sql = "ALTER TABLE MODE ADD EAN" & CualDB & "15MODE VARCHAR(15)"
                Call Sql(Arregla_Sql(Mis_Sql), "", False, True)
                Mis_Sql = "ALTER TABLE MODE ADD EAN" & CualDB & "16MODE VARCHAR(15)"
                Call Sql(Arregla_Sql(Mis_Sql), "", False, True)
                Mis_Sql = "ALTER TABLE MODE ADD EAN" & CualDB & "17MODE VARCHAR(15)"
                Call Sql(Arregla_Sql(Mis_Sql), "", False, True)
                Mis_Sql = "ALTER TABLE MODE ADD EAN" & CualDB & "18MODE VARCHAR(15)"
                Call Sql(Arregla_Sql(Mis_Sql), "", False, True)
                Mis_Sql = "ALTER TABLE MODE ADD EAN" & CualDB & "19MODE VARCHAR(15)"
                Call Sql(Arregla_Sql(Mis_Sql), "", False, True)
                Mis_Sql = "ALTER TABLE MODE ADD EAN" & CualDB & "20MODE VARCHAR(15)"
                Call Sql(Arregla_Sql(Mis_Sql), "", False, True)
            Next
        End If

        ' MiVersion changes before the stored version is written, so if that UPDATE fails the
        ' in-memory and stored versions differ.
        MiVersion = NuevaVer
        Call Sql("UPDATE VERSION SET VER = '" & NuevaVer & "'", "", False, True)
        '-----------------------------------------------------------------------------------------------------------------
        Abriendo.Text = "Nueva versión " & NuevaVer & " actualizada"
        Application.DoEvents()      ' Como un REFRESH
    End Sub

    ''' <summary>
    ''' Step 988 to 989: creates the CFAC header table and the DFAC line table, each with its own
    ''' key.
    ''' </summary>
    Sub Version_988_989()
        Dim Mis_Sql, NuevaVer As String

        Dim Nueva As Integer = Val(Mid(MiVersion, 3, 3)) + 1
        NuevaVer = Mid(MiVersion, 1, 2) & Format(Nueva, "000")
        Mis_Sql = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Call Sql(Mis_Sql, "", False, True)
        Call Depura("Actualizando versión " & MiVersion & " a " & NuevaVer & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") " & "Actualizando versión " & MiVersion & " a " & NuevaVer & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        '----------------------------------------------------------------------------------------------------------------
        If Iniciando7 Then
            On Error Resume Next        ' No da error nunca.
        End If
        Mis_Sql = "CREATE TABLE CFAC ( " _
                & "CODCFAC INTEGER NOT NULL , " _
                & " EORCFAC CHAR(1) NOT NULL , " _
                & " CUECFAC VARCHAR(10) NOT NULL , " _
                & " TIPCFAC CHAR(1) NOT NULL , " _
                & " BOTCFAC CHAR(1) NOT NULL )"
        ' The table DDL goes through Arregla_Sql, but the key statements below are sent as
        ' written, with bracketed names.
        Call Sql(Arregla_Sql(Mis_Sql), "", False, True)
        ' SQL Server gets a clustered primary key on CODCFAC; other engines get a unique index
        ' with the same name, so in both cases a CODCFAC value can appear only once.
        If SqlServer Then
            Mis_Sql = "ALTER TABLE [CFAC] WITH NOCHECK ADD CONSTRAINT [I_CFAC] PRIMARY KEY CLUSTERED ([CODCFAC]) ON [PRIMARY]"
            Call Sql(Mis_Sql, "", False, True)
        Else
            Mis_Sql = "CREATE UNIQUE INDEX [I_CFAC] ON [CFAC]([CODCFAC])"
            Call Sql(Mis_Sql, "", False, True)
        End If

        ' DFAC rows are keyed by the pair CODDFAC and LINDFAC, so each code can hold many lines as
        ' long as each line number is unique within that code.
        Mis_Sql = "CREATE TABLE DFAC ( " _
                & "CODDFAC INTEGER NOT NULL , " _
                & " LINDFAC INTEGER NOT NULL , " _
                & " FECDFAC DATE NOT NULL , " _
                & " CUEDFAC VARCHAR(10) NOT NULL , " _
                & " JUSDFAC VARCHAR(30) NOT NULL , " _
                & " AMPDFAC VARCHAR(35) NOT NULL , " _
                & " IMP1DFAC DECIMAL, " _
                & " IMP2DFAC DECIMAL, " _
                & " IMP3DFAC DECIMAL, " _
                & " COBDFAC CHAR(1), " _
                & " FCODFAC DATE, " _
                & " ASICASDFAC INTEGER, " _
                & " NUMCASDFAC INTEGER )"
        Call Sql(Arregla_Sql(Mis_Sql), "", False, True)
        If SqlServer Then
            ' The composite key allows (1,1) and (1,2) together but rejects a second (1,1).
            Mis_Sql = "ALTER TABLE [DFAC] WITH NOCHECK ADD CONSTRAINT [I_DFAC] PRIMARY KEY CLUSTERED ([CODDFAC],[LINDFAC]) ON [PRIMARY]" '// Pq da error en espacios... Arregla_Sql(
            Call Sql(Mis_Sql, "", False, True)
        Else
            Mis_Sql = "CREATE UNIQUE INDEX [I_DFAC] ON [DFAC]([CODDFAC],[LINDFAC])"
            Call Sql(Mis_Sql, "", False, True)
        End If

        MiVersion = NuevaVer
        Call Sql("UPDATE VERSION SET VER = '" & NuevaVer & "'", "", False, True)
        '-----------------------------------------------------------------------------------------------------------------
        Abriendo.Text = "Nueva versión " & NuevaVer & " actualizada"
        Application.DoEvents()      ' Como un REFRESH
    End Sub

    ''' <summary>
    ''' Step 987 to 988: adds selection flags to CLP and PRP, an integer to USU, a third signature
    ''' field to WCPE, three decimals to WDPE and a flag to CLI and PRO, then fills the new
    ''' selection flags.
    ''' </summary>
    Sub Version_987_988()
        Dim Mis_Sql, NuevaVer As String

        Dim Nueva As Integer = Val(Mid(MiVersion, 3, 3)) + 1
        NuevaVer = Mid(MiVersion, 1, 2) & Format(Nueva, "000")
        Mis_Sql = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Call Sql(Mis_Sql, "", False, True)
        Call Depura("Actualizando versión " & MiVersion & " a " & NuevaVer & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") " & "Actualizando versión " & MiVersion & " a " & NuevaVer & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        '----------------------------------------------------------------------------------------------------------------
        If Iniciando7 Then
            On Error Resume Next        ' No da error nunca.
        End If
        Mis_Sql = "ALTER TABLE CLP ADD SELCLP CHAR(1)"
        Call Sql(Arregla_Sql(Mis_Sql), "", False, True)
        '------------------
        Mis_Sql = "ALTER TABLE PRP ADD SELPRP CHAR(1)"
        Call Sql(Arregla_Sql(Mis_Sql), "", False, True)
        '------------------
        Mis_Sql = "ALTER TABLE USU ADD AGEUSU INTEGER"
        Call Sql(Arregla_Sql(Mis_Sql), "", False, True)
        '------------------
        Mis_Sql = "ALTER TABLE WCPE ADD FIRMA3WCPE MEMO"
        Call Sql(Arregla_Sql(Mis_Sql), "", False, True)
        '------------------ // 05-04-07.-
        Mis_Sql = "ALTER TABLE WDPE ADD DIXWDPE DECIMAL"  ' Guardar la siguiente X para que permita modificar la Firma y la imagen.
        Call Sql(Arregla_Sql(Mis_Sql), "", False, True)
        '------------------
        Mis_Sql = "ALTER TABLE WDPE ADD DIYWDPE DECIMAL"
        Call Sql(Arregla_Sql(Mis_Sql), "", False, True)
        '------------------
        Mis_Sql = "ALTER TABLE WDPE ADD DIZWDPE DECIMAL"
        Call Sql(Arregla_Sql(Mis_Sql), "", False, True)

        ' The column definition depends on the engine: on SQL Server NOT NULL with a default fills
        ' every existing row with 'N', while elsewhere the column is added as nullable and
        ' existing rows stay null.
        If SqlServer Then       '// Pero lo dejamos solo para MsDes...
            Mis_Sql = "ALTER TABLE CLI ADD LOPDCLI CHAR(1) NOT NULL DEFAULT 'N'" ' Para dejar por defecto la 'N'.
            Call Sql(Arregla_Sql(Mis_Sql), "", False, True)
            Mis_Sql = "ALTER TABLE PRO ADD LOPDPRO CHAR(1) NOT NULL DEFAULT 'N'"
            Call Sql(Arregla_Sql(Mis_Sql), "", False, True)
        Else
            Mis_Sql = "ALTER TABLE CLI ADD LOPDCLI CHAR(1)"
            Call Sql(Arregla_Sql(Mis_Sql), "", False, True)
            Mis_Sql = "ALTER TABLE PRO ADD LOPDPRO CHAR(1)"
            Call Sql(Arregla_Sql(Mis_Sql), "", False, True)
        End If

        ' These run after the ALTERs so the columns exist; at that point every existing row is
        ' null, so all of them become 'S', and rows set earlier are left alone if the step runs
        ' again.
        Call Sql("UPDATE CLP SET SELCLP = 'S' WHERE SELCLP IS NULL", "", False, True)
        Call Sql("UPDATE PRP SET SELPRP = 'S' WHERE SELPRP IS NULL", "", False, True)

        ' The version advances even if some statements above failed while errors were being
        ' skipped.
        MiVersion = NuevaVer
        Call Sql("UPDATE VERSION SET VER = '" & NuevaVer & "'", "", False, True)
        '-----------------------------------------------------------------------------------------------------------------
        Abriendo.Text = "Nueva versión " & NuevaVer & " actualizada"
        Application.DoEvents()      ' Como un REFRESH
    End Sub

    ''' <summary>
    ''' Step 986 to 987: adds two more signature columns to WCPE, after the one added in step 985 to
    ''' 986.
    ''' </summary>
    Sub Version_986_987()
        Dim Mis_Sql, NuevaVer As String

        Dim Nueva As Integer = Val(Mid(MiVersion, 3, 3)) + 1
        NuevaVer = Mid(MiVersion, 1, 2) & Format(Nueva, "000")
        Mis_Sql = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Call Sql(Mis_Sql, "", False, True)
        Call Depura("Actualizando versión " & MiVersion & " a " & NuevaVer & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") " & "Actualizando versión " & MiVersion & " a " & NuevaVer & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        '----------------------------------------------------------------------------------------------------------------
        If Iniciando7 Then
            On Error Resume Next        ' No da error nunca.
        End If
        ' Both columns use the MEMO type, passed through Arregla_Sql in the same way as the other
        ' DDL.
        Mis_Sql = "ALTER TABLE WCPE ADD FIRMA1WCPE MEMO"    '// 22-01-07.- Para el Certificado de Profesionalidad 10%...
        Call Sql(Arregla_Sql(Mis_Sql), "", False, True)
        '------------------
        Mis_Sql = "ALTER TABLE WCPE ADD FIRMA2WCPE MEMO"    '// 24-01-07.- Para el Certificado de Profesionalidad 20% (10%FORMADOR).
        Call Sql(Arregla_Sql(Mis_Sql), "", False, True)

        MiVersion = NuevaVer
        Call Sql("UPDATE VERSION SET VER = '" & NuevaVer & "'", "", False, True)
        '-----------------------------------------------------------------------------------------------------------------
        Abriendo.Text = "Nueva versión " & NuevaVer & " actualizada"
        Application.DoEvents()      ' Como un REFRESH
    End Sub

    ''' <summary>
    ''' Step 985 to 986: adds a single signature column to WCPE, which the two later steps extend
    ''' with further signature columns.
    ''' </summary>
    Sub Version_985_986()
        Dim Mis_Sql, NuevaVer As String

        Dim Nueva As Integer = Val(Mid(MiVersion, 3, 3)) + 1
        NuevaVer = Mid(MiVersion, 1, 2) & Format(Nueva, "000")
        Mis_Sql = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Call Sql(Mis_Sql, "", False, True)
        Call Depura("Actualizando versión " & MiVersion & " a " & NuevaVer & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") " & "Actualizando versión " & MiVersion & " a " & NuevaVer & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        '----------------------------------------------------------------------------------------------------------------
        If Iniciando7 Then
            On Error Resume Next        ' No da error nunca.
        End If
        ' This is the only statement in the step, so the rest of the sub is the shared version
        ' bookkeeping.
        Mis_Sql = "ALTER TABLE WCPE ADD FIRMAWCPE MEMO"
        Call Sql(Arregla_Sql(Mis_Sql), "", False, True)

        MiVersion = NuevaVer
        Call Sql("UPDATE VERSION SET VER = '" & NuevaVer & "'", "", False, True)
        '-----------------------------------------------------------------------------------------------------------------
        Abriendo.Text = "Nueva versión " & NuevaVer & " actualizada"
        Application.DoEvents()      ' Como un REFRESH
    End Sub

    ''' <summary>
    ''' Step 984 to 985: in OPE, removes the ACTAOPE column and adds a one-character ACIOPE column.
    ''' </summary>
    Sub Version_984_985()
        Dim Mis_Sql, NuevaVer As String

        Dim Nueva As Integer = Val(Mid(MiVersion, 3, 3)) + 1
        NuevaVer = Mid(MiVersion, 1, 2) & Format(Nueva, "000")
        Mis_Sql = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Call Sql(Mis_Sql, "", False, True)
        Call Depura("Actualizando versión " & MiVersion & " a " & NuevaVer & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") " & "Actualizando versión " & MiVersion & " a " & NuevaVer & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        '----------------------------------------------------------------------------------------------------------------
        If Iniciando7 Then
            On Error Resume Next        ' No da error nunca.
        End If
        ' Dropping ACTAOPE discards whatever it held; nothing in this step copies its values into
        ' ACIOPE.
        Mis_Sql = "ALTER TABLE OPE DROP COLUMN ACTAOPE"
        Call Sql(Arregla_Sql(Mis_Sql), "", False, True)
        ' ACIOPE is added without a default, so every existing row starts with ACIOPE null.
        Mis_Sql = "ALTER TABLE OPE ADD ACIOPE CHAR(1)"
        Call Sql(Arregla_Sql(Mis_Sql), "", False, True)

        ' As in every step, the in-memory version advances first, then the table, so the next step
        ' in order reads this new value as its starting point.
        MiVersion = NuevaVer
        Call Sql("UPDATE VERSION SET VER = '" & NuevaVer & "'", "", False, True)
        '-----------------------------------------------------------------------------------------------------------------
        Abriendo.Text = "Nueva versión " & NuevaVer & " actualizada"
        ' DoEvents lets the final label text paint before control returns to the caller.
        Application.DoEvents()      ' Como un REFRESH
    End Sub
End Class
