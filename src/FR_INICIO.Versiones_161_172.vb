' Upgrades the database schema one version at a time, each Sub moving the stored version number up
' by one step. Every Sub follows the same order: derive the next version from the shared
' MiVersion, write an 'X'-prefixed copy of the current version into the VERSION table, show
' progress on Abriendo, run its own ALTER, CREATE or UPDATE statements through Sql (most DDL first
' passed through Arregla_Sql), then store the new number in both MiVersion and VERSION. The new
' number comes from MiVersion rather than from the Sub name, so a step's statements match its name
' only when MiVersion already holds the starting version; running the Subs in ascending order
' keeps schema and number in step. When Iniciando7 is True, failing statements after that point
' are skipped and the Sub still writes the new version.
Partial Public Class FR_INICIO
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Adds CSEMODE to MODE and bumps the version by one; the shared upgrade sequence is traced in
    ''' detail here and repeats unchanged in every other Sub.
    ''' </summary>
    Sub Version_171_172()
        Dim MiNuevaVersion As String
        Dim NuevaVersion As Integer
        ' Characters 3 to 5 of MiVersion hold the step number; for example "01171" gives Mid =
        ' "171", so Val + 1 = 172.
        NuevaVersion = Val(Mid(MiVersion, 3, 3)) + 1
        ' Keeps the first two characters and pads the step to three digits, so "01171" becomes
        ' "01172"; a step of 999 would produce a four-digit part and a six-character version.
        MiNuevaVersion = Mid(MiVersion, 1, 2) & Format(NuevaVersion, "000")
        ' The leading 'X' is written before any schema change, so if an error leaves the Sub
        ' before the final UPDATE, VERSION keeps 'X' plus the old number instead of a plain
        ' version.
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & MiNuevaVersion & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiNuevaVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        ' Lets the label text and wait cursor repaint before the SQL below keeps the UI thread
        ' busy.
        Application.DoEvents()
        ' Once enabled, Resume Next covers the rest of the Sub, so any statement the database
        ' rejects is skipped; when Iniciando7 is False, the first error leaves the Sub with the
        ' 'X' marker still stored.
        If Iniciando7 Then On Error Resume Next
        Sql(Arregla_Sql("ALTER TABLE MODE ADD CSEMODE CHAR(3)"), "", False, True)
        ' The next Sub derives its number from MiVersion, so this assignment is what chains one
        ' step to the following one.
        MiVersion = MiNuevaVersion
        Sql("UPDATE VERSION SET VER = '" & MiNuevaVersion & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & MiNuevaVersion & " actualizada"
        Application.DoEvents()
    End Sub


    ''' <summary>
    ''' Adds PORCDCTC to CDCTC and moves the version up one step.
    ''' </summary>
    Sub Version_170_171()
        Dim MiNuevaVersion As String
        Dim NuevaVersion As Integer
        NuevaVersion = Val(Mid(MiVersion, 3, 3)) + 1
        MiNuevaVersion = Mid(MiVersion, 1, 2) & Format(NuevaVersion, "000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & MiNuevaVersion & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiNuevaVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next
        Sql(Arregla_Sql("ALTER TABLE CDCTC ADD PORCDCTC CHAR(1)"), "", False, True)
        MiVersion = MiNuevaVersion
        Sql("UPDATE VERSION SET VER = '" & MiNuevaVersion & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & MiNuevaVersion & " actualizada"
        Application.DoEvents()
    End Sub


    ''' <summary>
    ''' Adds DESDDCTC to DDCTC and moves the version up one step.
    ''' </summary>
    Sub Version_169_170()
        Dim MiNuevaVersion As String
        Dim NuevaVersion As Integer
        NuevaVersion = Val(Mid(MiVersion, 3, 3)) + 1
        MiNuevaVersion = Mid(MiVersion, 1, 2) & Format(NuevaVersion, "000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & MiNuevaVersion & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiNuevaVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next
        Sql(Arregla_Sql("ALTER TABLE DDCTC ADD DESDDCTC CHAR(65)"), "", False, True)
        MiVersion = MiNuevaVersion
        Sql("UPDATE VERSION SET VER = '" & MiNuevaVersion & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & MiNuevaVersion & " actualizada"
        Application.DoEvents()
    End Sub


    ''' <summary>
    ''' Adds DESDHO to DHO and moves the version up one step.
    ''' </summary>
    Sub Version_168_169()
        Dim MiNuevaVersion As String
        Dim NuevaVersion As Integer
        NuevaVersion = Val(Mid(MiVersion, 3, 3)) + 1
        MiNuevaVersion = Mid(MiVersion, 1, 2) & Format(NuevaVersion, "000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & MiNuevaVersion & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiNuevaVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next
        Sql(Arregla_Sql("ALTER TABLE DHO ADD DESDHO CHAR(65)"), "", False, True)
        MiVersion = MiNuevaVersion
        Sql("UPDATE VERSION SET VER = '" & MiNuevaVersion & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & MiNuevaVersion & " actualizada"
        Application.DoEvents()
    End Sub


    ''' <summary>
    ''' Adds IVAMODE to MODE and fills it for existing rows.
    ''' </summary>
    Sub Version_167_168()
        Dim MiNuevaVersion As String
        Dim NuevaVersion As Integer
        NuevaVersion = Val(Mid(MiVersion, 3, 3)) + 1
        MiNuevaVersion = Mid(MiVersion, 1, 2) & Format(NuevaVersion, "000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & MiNuevaVersion & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiNuevaVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next
        Sql(Arregla_Sql("ALTER TABLE MODE ADD IVAMODE CHAR(1)"), "", False, True)
        ' Runs after the ALTER so the column exists; it sets '1' on every MODE row, because the
        ' statement has no WHERE clause.
        Sql("UPDATE MODE SET IVAMODE = '1'", "", False, True)
        MiVersion = MiNuevaVersion
        Sql("UPDATE VERSION SET VER = '" & MiNuevaVersion & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & MiNuevaVersion & " actualizada"
        Application.DoEvents()
    End Sub


    ''' <summary>
    ''' Adds GRUFAM to FAM and moves the version up one step.
    ''' </summary>
    Sub Version_166_167()
        Dim MiNuevaVersion As String
        Dim NuevaVersion As Integer
        NuevaVersion = Val(Mid(MiVersion, 3, 3)) + 1
        MiNuevaVersion = Mid(MiVersion, 1, 2) & Format(NuevaVersion, "000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & MiNuevaVersion & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiNuevaVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next
        Sql(Arregla_Sql("ALTER TABLE FAM ADD GRUFAM CHAR(1)"), "", False, True)
        MiVersion = MiNuevaVersion
        Sql("UPDATE VERSION SET VER = '" & MiNuevaVersion & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & MiNuevaVersion & " actualizada"
        Application.DoEvents()
    End Sub


    ''' <summary>
    ''' Adds date, memo and decimal columns to PRM, CFA and DF2; the four ALTERs are independent, so
    ''' under Resume Next one failing does not stop the others.
    ''' </summary>
    Sub Version_165_166()
        Dim MiNuevaVersion As String
        Dim NuevaVersion As Integer
        NuevaVersion = Val(Mid(MiVersion, 3, 3)) + 1
        MiNuevaVersion = Mid(MiVersion, 1, 2) & Format(NuevaVersion, "000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & MiNuevaVersion & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiNuevaVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next
        Sql(Arregla_Sql("ALTER TABLE PRM ADD FETPRM DATE"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE CFA ADD AVICFA MEMO"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE CFA ADD PVPCFA DECIMAL"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE DF2 ADD FECDF2 DATE"), "", False, True)
        MiVersion = MiNuevaVersion
        Sql("UPDATE VERSION SET VER = '" & MiNuevaVersion & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & MiNuevaVersion & " actualizada"
        Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Replaces three CRC-suffixed columns on CFC with CFC-suffixed ones of types DECIMAL, DATE and
    ''' INT.
    ''' </summary>
    Sub Version_164_165()
        Dim MiNuevaVersion As String
        Dim NuevaVersion As Integer
        NuevaVersion = Val(Mid(MiVersion, 3, 3)) + 1
        MiNuevaVersion = Mid(MiVersion, 1, 2) & Format(NuevaVersion, "000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & MiNuevaVersion & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiNuevaVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next
        ' The drops run first and no values are copied into the new columns, so data in TOOCRC,
        ' FEOCRC and NUOCRC is not carried over by this step.
        Sql(Arregla_Sql("ALTER TABLE CFC DROP COLUMN TOOCRC"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE CFC DROP COLUMN FEOCRC"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE CFC DROP COLUMN NUOCRC"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE CFC ADD TOOCFC DECIMAL"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE CFC ADD FEOCFC DATE"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE CFC ADD NUOCFC INT"), "", False, True)
        MiVersion = MiNuevaVersion
        Sql("UPDATE VERSION SET VER = '" & MiNuevaVersion & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & MiNuevaVersion & " actualizada"
        Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Resets CARCFGRAM for three CFGRAM entries and adds one column to CHO and five to DHO.
    ''' </summary>
    Sub Version_163_164()
        Dim MiNuevaVersion As String
        Dim NuevaVersion As Integer
        NuevaVersion = Val(Mid(MiVersion, 3, 3)) + 1
        MiNuevaVersion = Mid(MiVersion, 1, 2) & Format(NuevaVersion, "000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & MiNuevaVersion & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiNuevaVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next
        ' Each UPDATE touches only the row or rows whose FICCFGRAM matches, so entries other than
        ' CLI, PRO and MAE keep their CARCFGRAM value.
        Sql("UPDATE CFGRAM SET CARCFGRAM = 'N' WHERE FICCFGRAM = 'CLI'", "", False, True)
        Sql("UPDATE CFGRAM SET CARCFGRAM = 'N' WHERE FICCFGRAM = 'PRO'", "", False, True)
        Sql("UPDATE CFGRAM SET CARCFGRAM = 'N' WHERE FICCFGRAM = 'MAE'", "", False, True)
        Sql(Arregla_Sql("ALTER TABLE CHO ADD FECCHO DATE"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE DHO ADD CLVDHO CHAR(1)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE DHO ADD GASDHO DECIMAL"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE DHO ADD VEIDHO CHAR(12)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE DHO ADD CLIDHO INT"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE DHO ADD DIEDHO INT"), "", False, True)
        MiVersion = MiNuevaVersion
        Sql("UPDATE VERSION SET VER = '" & MiNuevaVersion & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & MiNuevaVersion & " actualizada"
        Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Creates the GRU and SERTC lookup tables, splits the group column of DESCO and DES into two
    ''' 3-character columns, and moves the old MODE.SERMODE values into CAMMODE before recreating
    ''' SERMODE wider.
    ''' </summary>
    Sub Version_162_163()
        Dim MiNuevaVersion As String
        Dim NuevaVersion As Integer
        NuevaVersion = Val(Mid(MiVersion, 3, 3)) + 1
        MiNuevaVersion = Mid(MiVersion, 1, 2) & Format(NuevaVersion, "000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & MiNuevaVersion & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiNuevaVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next
        Sql(Arregla_Sql("CREATE TABLE GRU ( CODGRU CHAR(3),  NOMGRU CHAR(30)) "), "", False, True)
        ' The index statement goes to Sql without Arregla_Sql; its unique key on CODGRU means a
        ' second row with the same code is rejected once the index exists.
        Sql("CREATE UNIQUE INDEX [I_GRU] ON [GRU]([CODGRU])", "", False, True)
        Sql(Arregla_Sql("ALTER TABLE DESCO ADD GR1DESCO CHAR(3)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE DESCO ADD GR2DESCO CHAR(3)"), "", False, True)
        ' Copies the first three characters of the old 10-character GRUDESCO into GR1DESCO before
        ' the column is dropped; the copy runs only when SqlServer is False, so otherwise the drop
        ' below proceeds without it.
        If SqlServer = False Then Sql("UPDATE DESCO SET GR1DESCO = mid$(GRUDESCO,1,3) WHERE NOT (GRUDESCO IS NULL)", "", False, True)
        ' The drop has to come after the copy above, since the old values cannot be read once
        ' GRUDESCO is gone.
        Sql(Arregla_Sql("ALTER TABLE DESCO DROP COLUMN GRUDESCO"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE DES ADD GR1DES CHAR(3)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE DES ADD GR2DES CHAR(3)"), "", False, True)
        ' Same carry-over as for DESCO: first three characters of GRUDES go to GR1DES, only when
        ' SqlServer is False.
        If SqlServer = False Then Sql("UPDATE DES SET GR1DES = mid$(GRUDES,1,3) WHERE NOT (GRUDES IS NULL)", "", False, True)
        Sql(Arregla_Sql("ALTER TABLE DES DROP COLUMN GRUDES"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE MODE ADD CAMMODE CHAR(3)"), "", False, True)
        ' The copy must precede the drop on the next line, because SERMODE is then recreated empty
        ' as CHAR(20) and its old values survive only in CAMMODE.
        Sql("UPDATE MODE SET CAMMODE = SERMODE", "", False, True)
        Sql(Arregla_Sql("ALTER TABLE MODE DROP COLUMN SERMODE"), "", False, True)
        ' Re-adding under the same name with a wider type leaves SERMODE empty on every existing
        ' MODE row.
        Sql(Arregla_Sql("ALTER TABLE MODE ADD SERMODE CHAR(20)"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE DESCO ADD NECDESCO CHAR(1)"), "", False, True)
        Sql(Arregla_Sql("CREATE TABLE SERTC ( CODSERTC CHAR(3),  NOMSERTC CHAR(30)) "), "", False, True)
        ' Unique index on CODSERTC, sent without Arregla_Sql like the GRU index above.
        Sql("CREATE UNIQUE INDEX [I_SERTC] ON [SERTC]([CODSERTC])", "", False, True)
        MiVersion = MiNuevaVersion
        Sql("UPDATE VERSION SET VER = '" & MiNuevaVersion & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & MiNuevaVersion & " actualizada"
        Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Adds the 10-character GRUDESCO to DESCO, nine date columns to CORTC and a memo column to
    ''' CET.
    ''' </summary>
    Sub Version_161_162()
        Dim MiNuevaVersion As String
        Dim NuevaVersion As Integer
        NuevaVersion = Val(Mid(MiVersion, 3, 3)) + 1
        MiNuevaVersion = Mid(MiVersion, 1, 2) & Format(NuevaVersion, "000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & MiNuevaVersion & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiNuevaVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then On Error Resume Next
        ' GRUDESCO exists only until the 162 to 163 step, which copies its first three characters
        ' into GR1DESCO and then drops it.
        Sql(Arregla_Sql("ALTER TABLE DESCO ADD GRUDESCO CHAR(10)"), "", False, True)
        ' Nine date columns in three groups (FPR, FPN, FPL), each numbered 1 to 3; every ALTER is
        ' independent, so the order among them does not matter.
        Sql(Arregla_Sql("ALTER TABLE CORTC ADD FPR1CORTC DATE"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE CORTC ADD FPR2CORTC DATE"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE CORTC ADD FPR3CORTC DATE"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE CORTC ADD FPN1CORTC DATE"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE CORTC ADD FPN2CORTC DATE"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE CORTC ADD FPN3CORTC DATE"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE CORTC ADD FPL1CORTC DATE"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE CORTC ADD FPL2CORTC DATE"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE CORTC ADD FPL3CORTC DATE"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE CET ADD OBSCET MEMO"), "", False, True)
        MiVersion = MiNuevaVersion
        Sql("UPDATE VERSION SET VER = '" & MiNuevaVersion & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & MiNuevaVersion & " actualizada"
        Application.DoEvents()
    End Sub
End Class
