' Upgrades the database schema one version step at a time, from 205 through 211, by altering or
' adding columns, plus one index swap and two parameter-row deletions. Every method follows the
' same sequence. It derives the next version from MiVersion and writes the current version to the
' VERSION row with an "X" prefix. It then reports progress in the Abriendo label, runs its
' statements through Arregla_Sql and Datos.Sql, and finally stores the new version in both
' MiVersion and the VERSION row. Because each target version is derived from MiVersion, the
' methods must be called in ascending order, exactly once per step.
Imports System.Data.SqlClient
Imports System.ServiceProcess


Partial Public Class FR_INICIO
    Inherits System.Windows.Forms.Form

#Region "Actualizaciones"
    Public Sub Version_210_211()
        Dim NewVersion As String
        ' Characters 3–5 of MiVersion are read as a number and incremented; the first two
        ' characters are kept as a prefix. For example, "01210" gives "210", Inc becomes 211, and
        ' NewVersion becomes "01211". A non-numeric middle part makes Val return 0, giving "001".
        ' Format pads to three digits, so 7 becomes "007", but 1000 would lengthen the string.
        Dim Inc As Integer = Val(Mid(MiVersion, 3, 3)) + 1
        NewVersion = Mid(MiVersion, 1, 2) & Format(Inc, "000")
        Dim Consulta As String
        ' The VERSION row is marked with an "X" before any schema change. It stays marked until
        ' the final UPDATE, so a run that stops midway leaves the "X" in place.
        Datos.Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & NewVersion & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NewVersion & ". Espere..."
        ' The wait cursor and DoEvents let the label repaint before the long, blocking ALTER
        ' statements start.
        Windows.Forms.Cursor.Current = Windows.Forms.Cursors.WaitCursor
        Application.DoEvents()
        ' Errors are resumed only when Iniciando7 is set. In that case a failing statement, such
        ' as adding a column that already exists, is skipped and the rest still run. Otherwise the
        ' first error leaves the method before MiVersion and the VERSION row are updated.
        If Iniciando7 Then
            On Error Resume Next
        End If
        ' The message box blocks until the user closes it. Here it appears after the row is
        ' already marked with "X"; in Version_209_210 and Version_208_209 it appears before
        ' anything is written.
        MsgBox("*** AVISO *** Esta actualización conlleva la ampliación de muchos campos de la base de datos" & vbCr &
               "Espere a que termine y no la interrumpa en ningún caso. Puede tardar bastante tiempo")
        ' Tamtel sets the width of every column changed below. It is 15 by default and 25 when
        ' Empresa returns True for the literal, or when the catalogue name contains it in any
        ' letter case (UCase makes the match case-insensitive). For example, a catalogue named in
        ' lowercase with that word still gets 25.
        Dim Tamtel As String = "15"
        If Empresa("FLORES") Or InStr(UCase(Glo_Catalogo), "FLORES") > 0 Then
            Tamtel = "25"
        End If

        ' Each statement is built by string concatenation and passed through Arregla_Sql before
        ' Datos.Sql runs it. Columns become fixed-length CHAR, so shorter stored values are padded
        ' to Tamtel characters.
        Consulta = "ALTER TABLE CLI ALTER COLUMN TE1CLI CHAR(" & Tamtel & ")"
        Datos.Sql(Arregla_Sql(Consulta), "", False, True)
        Consulta = "ALTER TABLE DIE ALTER COLUMN TE1DIE CHAR(" & Tamtel & ")"
        Datos.Sql(Arregla_Sql(Consulta), "", False, True)
        Consulta = "ALTER TABLE DIP ALTER COLUMN TE1DIP CHAR(" & Tamtel & ")"
        Datos.Sql(Arregla_Sql(Consulta), "", False, True)
        Consulta = "ALTER TABLE PDDIE ALTER COLUMN TE1PDDIE CHAR(" & Tamtel & ")"
        Datos.Sql(Arregla_Sql(Consulta), "", False, True)
        Consulta = "ALTER TABLE PDCLI ALTER COLUMN TE1PDCLI CHAR(" & Tamtel & ")"
        Datos.Sql(Arregla_Sql(Consulta), "", False, True)
        Consulta = "ALTER TABLE PRO ALTER COLUMN TE1PRO CHAR(" & Tamtel & ")"
        Datos.Sql(Arregla_Sql(Consulta), "", False, True)
        Consulta = "ALTER TABLE CLI ALTER COLUMN TELCLI CHAR(" & Tamtel & ")"
        Datos.Sql(Arregla_Sql(Consulta), "", False, True)
        Consulta = "ALTER TABLE DIE ALTER COLUMN TELDIE CHAR(" & Tamtel & ")"
        Datos.Sql(Arregla_Sql(Consulta), "", False, True)
        Consulta = "ALTER TABLE DIP ALTER COLUMN TELDIP CHAR(" & Tamtel & ")"
        Datos.Sql(Arregla_Sql(Consulta), "", False, True)
        Consulta = "ALTER TABLE PDCLI ALTER COLUMN TELPDCLI CHAR(" & Tamtel & ")"
        Datos.Sql(Arregla_Sql(Consulta), "", False, True)
        Consulta = "ALTER TABLE PDDIE ALTER COLUMN TELPDDIE CHAR(" & Tamtel & ")"
        Datos.Sql(Arregla_Sql(Consulta), "", False, True)
        Consulta = "ALTER TABLE PRO ALTER COLUMN TELPRO CHAR(" & Tamtel & ")"
        Datos.Sql(Arregla_Sql(Consulta), "", False, True)
        Consulta = "ALTER TABLE AFC ALTER COLUMN TEXAFC CHAR(" & Tamtel & ")"
        Datos.Sql(Arregla_Sql(Consulta), "", False, True)
        Consulta = "ALTER TABLE AFP ALTER COLUMN TEXAFP CHAR(" & Tamtel & ")"
        Datos.Sql(Arregla_Sql(Consulta), "", False, True)
        Consulta = "ALTER TABLE AFC ALTER COLUMN TELAFC CHAR(" & Tamtel & ")"
        Datos.Sql(Arregla_Sql(Consulta), "", False, True)
        Consulta = "ALTER TABLE AFP ALTER COLUMN TELAFP CHAR(" & Tamtel & ")"
        Datos.Sql(Arregla_Sql(Consulta), "", False, True)

        ' The third group of columns is widened to the same Tamtel width as the groups above, so
        ' all columns in this step stay consistent.
        Consulta = "ALTER TABLE CLI ALTER COLUMN TEXCLI CHAR(" & Tamtel & ")"
        Datos.Sql(Arregla_Sql(Consulta), "", False, True)
        Consulta = "ALTER TABLE DIE ALTER COLUMN TEXDIE CHAR(" & Tamtel & ")"
        Datos.Sql(Arregla_Sql(Consulta), "", False, True)
        Consulta = "ALTER TABLE DIP ALTER COLUMN TEXDIP CHAR(" & Tamtel & ")"
        Datos.Sql(Arregla_Sql(Consulta), "", False, True)
        Consulta = "ALTER TABLE PDCLI ALTER COLUMN TEXPDCLI CHAR(" & Tamtel & ")"
        Datos.Sql(Arregla_Sql(Consulta), "", False, True)
        Consulta = "ALTER TABLE PDDIE ALTER COLUMN TEXPDDIE CHAR(" & Tamtel & ")"
        Datos.Sql(Arregla_Sql(Consulta), "", False, True)
        Consulta = "ALTER TABLE PRO ALTER COLUMN TEXPRO CHAR(" & Tamtel & ")"
        Datos.Sql(Arregla_Sql(Consulta), "", False, True)

        ' This is ADD rather than ALTER COLUMN, so running it again after a successful run fails
        ' because CPEAGE already exists; the failure is skipped only when Iniciando7 is set.
        Consulta = "ALTER TABLE AGE ADD CPEAGE CHAR(8)"
        Datos.Sql(Arregla_Sql(Consulta), "", False, True)
        ' MiVersion is updated before the row is written, so a following step called in the same
        ' session computes its target from the new value.
        MiVersion = NewVersion
        ' Writing the version without the "X" prefix clears the in-progress mark set at the start.
        Datos.Sql("UPDATE VERSION SET VER = '" & NewVersion & "'", "", False, True)
        ' DoEvents again lets the completion text paint before control returns to the caller.
        Abriendo.Text = "Nueva versión " & NewVersion & " actualizada"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' This step shows its warning before computing the version or marking the row, so dismissing
    ''' the box is the first action.
    ''' </summary>
    Public Sub Version_209_210()
        MsgBox("*** AVISO *** Esta actualización conlleva la ampliación de muchos campos de la base de datos" & vbCr &
               "Espere a que termine y no la interrumpa en ningún caso. Puede tardar bastante tiempo")
        Dim NewVersion As String
        Dim Inc As Integer = Val(Mid(MiVersion, 3, 3)) + 1
        NewVersion = Mid(MiVersion, 1, 2) & Format(Inc, "000")
        Dim Consulta As String
        Datos.Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & NewVersion & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NewVersion & ". Espere..."
        Windows.Forms.Cursor.Current = Windows.Forms.Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then
            On Error Resume Next
        End If
        ' Five columns across MAE, CLI and PRO are set to CHAR(8); CPOPRO receives the same
        ' definition in Version_208_209.
        Consulta = "ALTER TABLE MAE ALTER COLUMN CPOMAE CHAR(8)"
        Datos.Sql(Arregla_Sql(Consulta), "", False, True)

        Consulta = "ALTER TABLE CLI ALTER COLUMN CP1CLI CHAR(8)"
        Datos.Sql(Arregla_Sql(Consulta), "", False, True)
        Consulta = "ALTER TABLE PRO ALTER COLUMN CP1PRO CHAR(8)"
        Datos.Sql(Arregla_Sql(Consulta), "", False, True)

        Consulta = "ALTER TABLE CLI ALTER COLUMN CPOCLI CHAR(8)"
        Datos.Sql(Arregla_Sql(Consulta), "", False, True)
        Consulta = "ALTER TABLE PRO ALTER COLUMN CPOPRO CHAR(8)"
        Datos.Sql(Arregla_Sql(Consulta), "", False, True)

        MiVersion = NewVersion
        Datos.Sql("UPDATE VERSION SET VER = '" & NewVersion & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & NewVersion & " actualizada"
        Application.DoEvents()
    End Sub
    Public Sub Version_208_209()
        MsgBox("*** AVISO *** Esta actualización conlleva la ampliación de muchos campos de la base de datos" & vbCr &
               "Espere a que termine y no la interrumpa en ningún caso. Puede tardar bastante tiempo")
        Dim NewVersion As String
        ' The version arithmetic is the same as in the other steps: characters 3–5 plus one,
        ' keeping the two-character prefix.
        Dim Inc As Integer = Val(Mid(MiVersion, 3, 3)) + 1
        NewVersion = Mid(MiVersion, 1, 2) & Format(Inc, "000")
        Dim Consulta As String
        Datos.Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & NewVersion & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NewVersion & ". Espere..."
        Windows.Forms.Cursor.Current = Windows.Forms.Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then
            On Error Resume Next
        End If
        ' CIF-named columns in nine tables and DNIOPE are widened to CHAR(20) before the CHAR(8)
        ' group below.
        Consulta = "ALTER TABLE AFC ALTER COLUMN CIFAFC CHAR(20)"
        Datos.Sql(Arregla_Sql(Consulta), "", False, True)
        Consulta = "ALTER TABLE AFP ALTER COLUMN CIFAFP CHAR(20)"
        Datos.Sql(Arregla_Sql(Consulta), "", False, True)
        Consulta = "ALTER TABLE AGE ALTER COLUMN CIFAGE CHAR(20)"
        Datos.Sql(Arregla_Sql(Consulta), "", False, True)
        Consulta = "ALTER TABLE BCO ALTER COLUMN CIFBCO CHAR(20)"
        Datos.Sql(Arregla_Sql(Consulta), "", False, True)
        Consulta = "ALTER TABLE CLI ALTER COLUMN CIFCLI CHAR(20)"
        Datos.Sql(Arregla_Sql(Consulta), "", False, True)
        Consulta = "ALTER TABLE ENV ALTER COLUMN CIFENV CHAR(20)"
        Datos.Sql(Arregla_Sql(Consulta), "", False, True)
        Consulta = "ALTER TABLE MAE ALTER COLUMN CIFMAE CHAR(20)"
        Datos.Sql(Arregla_Sql(Consulta), "", False, True)
        Consulta = "ALTER TABLE PDCLI ALTER COLUMN CIFPDCLI CHAR(20)"
        Datos.Sql(Arregla_Sql(Consulta), "", False, True)
        Consulta = "ALTER TABLE PRO ALTER COLUMN CIFPRO CHAR(20)"
        Datos.Sql(Arregla_Sql(Consulta), "", False, True)
        Consulta = "ALTER TABLE OPE ALTER COLUMN DNIOPE CHAR(20)"
        Datos.Sql(Arregla_Sql(Consulta), "", False, True)
        ' BCEAGE is added as a new CHAR(30) column; as with any ADD, a repeat run errors unless
        ' Iniciando7 resumes past it.
        Consulta = "ALTER TABLE AGE ADD BCEAGE CHAR(30)"
        Datos.Sql(Arregla_Sql(Consulta), "", False, True)

        ' Fifteen columns across many tables are set to CHAR(8) in one pass; each statement is
        ' independent, so their order does not matter.
        Consulta = "ALTER TABLE CLA ALTER COLUMN CPICLA CHAR(8)"
        Datos.Sql(Arregla_Sql(Consulta), "", False, True)
        Consulta = "ALTER TABLE CLA ALTER COLUMN CPFCLA CHAR(8)"
        Datos.Sql(Arregla_Sql(Consulta), "", False, True)
        Consulta = "ALTER TABLE AFC ALTER COLUMN CPOAFC CHAR(8)"
        Datos.Sql(Arregla_Sql(Consulta), "", False, True)
        Consulta = "ALTER TABLE AFP ALTER COLUMN CPOAFP CHAR(8)"
        Datos.Sql(Arregla_Sql(Consulta), "", False, True)
        Consulta = "ALTER TABLE AGE ALTER COLUMN CPOAGE CHAR(8)"
        Datos.Sql(Arregla_Sql(Consulta), "", False, True)
        Consulta = "ALTER TABLE BCO ALTER COLUMN CPOBCO CHAR(8)"
        Datos.Sql(Arregla_Sql(Consulta), "", False, True)
        Consulta = "ALTER TABLE CET ALTER COLUMN CPOCET CHAR(8)"
        Datos.Sql(Arregla_Sql(Consulta), "", False, True)
        Consulta = "ALTER TABLE CLI ALTER COLUMN CPECLI CHAR(8)"
        Datos.Sql(Arregla_Sql(Consulta), "", False, True)
        Consulta = "ALTER TABLE DIE ALTER COLUMN CPEDIE CHAR(8)"
        Datos.Sql(Arregla_Sql(Consulta), "", False, True)
        Consulta = "ALTER TABLE DIP ALTER COLUMN CPEDIP CHAR(8)"
        Datos.Sql(Arregla_Sql(Consulta), "", False, True)
        Consulta = "ALTER TABLE ENV ALTER COLUMN CPOENV CHAR(8)"
        Datos.Sql(Arregla_Sql(Consulta), "", False, True)
        Consulta = "ALTER TABLE ETI ALTER COLUMN CPOETI CHAR(8)"
        Datos.Sql(Arregla_Sql(Consulta), "", False, True)
        Consulta = "ALTER TABLE OPE ALTER COLUMN CPOOPE CHAR(8)"
        Datos.Sql(Arregla_Sql(Consulta), "", False, True)
        Consulta = "ALTER TABLE PRO ALTER COLUMN CPOPRO CHAR(8)"
        Datos.Sql(Arregla_Sql(Consulta), "", False, True)
        Consulta = "ALTER TABLE PDDIE ALTER COLUMN CPEPDDIE CHAR(8)"
        Datos.Sql(Arregla_Sql(Consulta), "", False, True)

        ' On SQL Server, a column that an index depends on cannot be altered, so I_CPO is dropped
        ' first, CODCPO is altered, and the index is recreated. This drop–alter–create order must
        ' be kept. On other engines only the ALTER runs.
        If SqlServer Then
            Consulta = "DROP INDEX [CPO].[I_CPO]"
            Datos.Sql(Arregla_Sql(Consulta), "", False, True)
        End If
        Consulta = "ALTER TABLE CPO ALTER COLUMN CODCPO CHAR(8)"
        Datos.Sql(Arregla_Sql(Consulta), "", False, True)
        If SqlServer Then
            ' The index is recreated as UNIQUE, so duplicate CODCPO values after the change would
            ' make this statement fail.
            Consulta = "CREATE UNIQUE INDEX [I_CPO] ON [CPO]([CODCPO])"
            Datos.Sql(Arregla_Sql(Consulta), "", False, True)
        End If
        ' Two PAR rows, keyed D34 and D56, are removed. If either row is absent, the DELETE
        ' affects no rows and raises no error.
        Datos.Sql("DELETE FROM PAR WHERE CODPAR = 'D34'", "", False, True)
        Datos.Sql("DELETE FROM PAR WHERE CODPAR = 'D56'", "", False, True)
        MiVersion = NewVersion
        Datos.Sql("UPDATE VERSION SET VER = '" & NewVersion & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & NewVersion & " actualizada"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' This step shows no warning because it only adds TE3ART, a single CHAR(65) column.
    ''' </summary>
    Public Sub Version_207_208()
        Dim NewVersion As String
        Dim Inc As Integer = Val(Mid(MiVersion, 3, 3)) + 1
        NewVersion = Mid(MiVersion, 1, 2) & Format(Inc, "000")
        Dim Consulta As String
        Datos.Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & NewVersion & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NewVersion & ". Espere..."
        Windows.Forms.Cursor.Current = Windows.Forms.Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then
            On Error Resume Next
        End If
        ' A second run would fail on this ADD, since TE3ART would already exist.
        Consulta = "ALTER TABLE ART ADD TE3ART CHAR(65)"
        Datos.Sql(Arregla_Sql(Consulta), "", False, True)
        MiVersion = NewVersion
        Datos.Sql("UPDATE VERSION SET VER = '" & NewVersion & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & NewVersion & " actualizada"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' This step shows no warning either; it only adds nullable INT columns, which need no widening
    ''' of existing data.
    ''' </summary>
    Public Sub Version_206_207()
        Dim NewVersion As String
        Dim Inc As Integer = Val(Mid(MiVersion, 3, 3)) + 1
        NewVersion = Mid(MiVersion, 1, 2) & Format(Inc, "000")
        Dim Consulta As String
        Datos.Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & NewVersion & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NewVersion & ". Espere..."
        Windows.Forms.Cursor.Current = Windows.Forms.Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then
            On Error Resume Next
        End If
        ' Eight INT columns are added: CLP-prefixed columns to Crc, Cpc, Cac and Cfc, and
        ' PRP-prefixed columns to Crp, Cpp, Cap and Cfp.
        Consulta = "ALTER TABLE Crc ADD CLPCRC INT"
        Datos.Sql(Arregla_Sql(Consulta), "", False, True)
        Consulta = "ALTER TABLE Cpc ADD CLPCPC INT"
        Datos.Sql(Arregla_Sql(Consulta), "", False, True)
        Consulta = "ALTER TABLE Cac ADD CLPCAC INT"
        Datos.Sql(Arregla_Sql(Consulta), "", False, True)
        Consulta = "ALTER TABLE Cfc ADD CLPCFC INT"
        Datos.Sql(Arregla_Sql(Consulta), "", False, True)
        Consulta = "ALTER TABLE Crp ADD PRPCRP INT"
        Datos.Sql(Arregla_Sql(Consulta), "", False, True)
        Consulta = "ALTER TABLE Cpp ADD PRPCPP INT"
        Datos.Sql(Arregla_Sql(Consulta), "", False, True)
        Consulta = "ALTER TABLE Cap ADD PRPCAP INT"
        Datos.Sql(Arregla_Sql(Consulta), "", False, True)
        Consulta = "ALTER TABLE Cfp ADD PRPCFP INT"
        Datos.Sql(Arregla_Sql(Consulta), "", False, True)
        ' As in every step, the in-memory version is updated first and the stored one second.
        MiVersion = NewVersion
        Datos.Sql("UPDATE VERSION SET VER = '" & NewVersion & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & NewVersion & " actualizada"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' The earliest step in this set adds MODCORTC as CHAR(15) to CORTC; it must run before
    ''' Version_206_207 for the version chain to line up.
    ''' </summary>
    Public Sub Version_205_206()
        Dim NewVersion As String
        Dim Inc As Integer = Val(Mid(MiVersion, 3, 3)) + 1
        NewVersion = Mid(MiVersion, 1, 2) & Format(Inc, "000")
        Dim Consulta As String
        Datos.Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & NewVersion & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NewVersion & ". Espere..."
        Windows.Forms.Cursor.Current = Windows.Forms.Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then
            On Error Resume Next
        End If
        ' The new column holds up to 15 fixed-length characters, padded when shorter.
        Consulta = "ALTER TABLE CORTC ADD MODCORTC CHAR(15)"
        Datos.Sql(Arregla_Sql(Consulta), "", False, True)
        MiVersion = NewVersion
        Datos.Sql("UPDATE VERSION SET VER = '" & NewVersion & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & NewVersion & " actualizada"
        Application.DoEvents()
    End Sub

#End Region

End Class
