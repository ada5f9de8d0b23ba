' Schema upgrade steps for the startup form, each moving the database one version number forward.
' Every method splits the shared MiVersion string into a two-character prefix and a four-digit
' number, writes an X-prefixed marker into VERSION, logs the step through Depura and shows
' progress in Abriendo. It then runs its own ALTER TABLE statements or list additions and finally
' writes prefix plus number+1 to VERSION and to MiVersion. The next step reads that updated
' MiVersion, so the number each method records comes from MiVersion at call time, not from its
' name. While Iniciando7 is True, On Error Resume Next lets a step continue past failing
' statements, such as adding a column that already exists.
Imports System.Security.Cryptography
Imports System.Windows.Forms.VisualStyles.VisualStyleElement.ToolBar
Imports System.Data.SqlClient
Imports Prinerex.Datos
Imports System.Drawing.Printing
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine
Imports Prinerex.Modificaciones0512
Imports Prinerex.Comun_Publico

Partial Public Class FR_INICIO
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Adds the UNICAJDF5 decimal column to DF5; runs through the same marker, DDL and
    ''' version-write sequence as every other step here.
    ''' </summary>
    Public Sub Version_1068_1069()
        Dim MiLetra As String
        Dim MiNumero As Integer
        ' The next two lines split MiVersion: characters 3–6 pass through Val and get 1 added, and
        ' characters 1–2 are kept as the prefix. If characters 3–6 are "1068", MiNumero is 1069
        ' and Format gives "1069". Val stops at the first non-digit and returns 0 for none, so a
        ' malformed number yields "0001".
        Dim Sql As String
        '--------------------------------------------
        MiNumero = Val(Mid(MiVersion, 3, 4)) + 1
        MiLetra = Mid(MiVersion, 1, 2)
        '-------------------------------------------
        Sql = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        ' The X-prefixed marker goes in before any schema change. The plain version is only
        ' written at the end, so if the step is stopped midway, VERSION keeps the marker instead
        ' of claiming the new version.
        Call Datos.Sql(Sql, "", False, True)
        ' Logs the transition as old version, new prefix plus padded number, and Glo_Catalogo in
        ' parentheses.
        Call Depura("Actualizando versión " & MiVersion & " a " & MiLetra & Format(MiNumero, "0000") & "(" & Glo_Catalogo & ")", False)
        '--------------------------------------------
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiLetra & Format(MiNumero, "0000") & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        ' Wait cursor and DoEvents let the label repaint before the DDL statements, which may take
        ' a while, block the UI thread.
        Application.DoEvents()
        '----------------
        If Iniciando7 = True Then On Error Resume Next
        '-----------------------
        Sql = "ALTER TABLE DF5 ADD UNICAJDF5 DECIMAL"
        ' Sent through Arregla_Sql, unlike the VERSION updates, which go to Datos.Sql as written.
        ' Without Iniciando7, a failure here raises out of the method and leaves the X marker in
        ' VERSION.
        Call Datos.Sql(Arregla_Sql(Sql), "", False, True)
        '-----------------------
        MiVersion = MiLetra & Format(MiNumero, "0000")
        ' MiVersion is reassigned before the final UPDATE, so both the table and the shared
        ' variable hold prefix plus "1069" for the next step to read.
        Sql = "UPDATE VERSION SET VER = '" & MiVersion & "'"
        Call Datos.Sql(Sql, "", False, True)
        '-------------
        Abriendo.Text = "Nueva versión " & MiVersion & " actualizada"
        ' Lets the "actualizada" text paint before control returns to the caller.
        System.Windows.Forms.Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Adds two DF1 decimal columns, whose definition depends on SqlServer, and a CLN
    ''' modification-date column.
    ''' </summary>
    Public Sub Version_1067_1068()
        Dim MiLetra As String
        Dim MiNumero As Integer
        Dim Sql As String
        '--------------------------------------------
        MiNumero = Val(Mid(MiVersion, 3, 4)) + 1
        MiLetra = Mid(MiVersion, 1, 2)
        '-------------------------------------------
        Sql = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Call Datos.Sql(Sql, "", False, True)
        Call Depura("Actualizando versión " & MiVersion & " a " & MiLetra & Format(MiNumero, "0000") & "(" & Glo_Catalogo & ")", False)
        '--------------------------------------------
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiLetra & Format(MiNumero, "0000") & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        '----------------
        If Iniciando7 = True Then On Error Resume Next
        '-----------------------
        If SqlServer = True Then
            ' On SQL Server, adding a NOT NULL column to a table that already has rows needs a
            ' default, so existing rows get 0 in CANFINDF1 and PESFINDF1.
            Sql = "ALTER TABLE DF1 ADD CANFINDF1 DECIMAL NOT NULL DEFAULT 0"    '----- No puede tener valores nulos
            Call Datos.Sql(Arregla_Sql(Sql), "", False, True)
            '----
            Sql = "ALTER TABLE DF1 ADD PESFINDF1 DECIMAL NOT NULL DEFAULT 0"    '----- No puede tener valores nulos
            Call Datos.Sql(Arregla_Sql(Sql), "", False, True)
        Else
            ' Other engines get plain nullable decimals, so existing rows hold NULL in these
            ' columns there, not 0.
            Sql = "ALTER TABLE DF1 ADD CANFINDF1 DECIMAL"
            Call Datos.Sql(Arregla_Sql(Sql), "", False, True)
            Sql = "ALTER TABLE DF1 ADD PESFINDF1 DECIMAL"
            Call Datos.Sql(Arregla_Sql(Sql), "", False, True)
        End If
        '-----------------------
        Sql = "ALTER TABLE CLN ADD FMODCLN DATETIME"
        ' Runs whatever SqlServer holds, after the DF1 branch.
        Call Datos.Sql(Arregla_Sql(Sql), "", False, True)
        '-----------------------
        MiVersion = MiLetra & Format(MiNumero, "0000")
        Sql = "UPDATE VERSION SET VER = '" & MiVersion & "'"
        Call Datos.Sql(Sql, "", False, True)
        '-------------
        Abriendo.Text = "Nueva versión " & MiVersion & " actualizada"
        System.Windows.Forms.Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Adds CENTPRO to PRO and redefines the existing CENTDIP column of DIP as VARCHAR(20), keeping
    ''' the two columns the same width.
    ''' </summary>
    Public Sub Version_1066_1067()
        Dim MiLetra As String
        Dim MiNumero As Integer
        Dim Sql As String
        '--------------------------------------------
        MiNumero = Val(Mid(MiVersion, 3, 4)) + 1
        MiLetra = Mid(MiVersion, 1, 2)
        '-------------------------------------------
        Sql = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Call Datos.Sql(Sql, "", False, True)
        Call Depura("Actualizando versión " & MiVersion & " a " & MiLetra & Format(MiNumero, "0000") & "(" & Glo_Catalogo & ")", False)
        '--------------------------------------------
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiLetra & Format(MiNumero, "0000") & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        '----------------
        If Iniciando7 = True Then On Error Resume Next
        '-----------------------
        Sql = Arregla_Sql("ALTER TABLE PRO ADD CENTPRO VARCHAR(20)")
        ' Arregla_Sql is applied when the string is built here rather than inside the call; the
        ' executed text is the same either way.
        Call Datos.Sql(Sql, "", False, True)
        '----
        Sql = Arregla_Sql("ALTER TABLE DIP ALTER COLUMN CENTDIP VARCHAR(20)")
        Call Datos.Sql(Sql, "", False, True)
        '-----------------------
        MiVersion = MiLetra & Format(MiNumero, "0000")
        Sql = "UPDATE VERSION SET VER = '" & MiVersion & "'"
        Call Datos.Sql(Sql, "", False, True)
        '-------------
        Abriendo.Text = "Nueva versión " & MiVersion & " actualizada"
        System.Windows.Forms.Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Adds four ALM columns: two three-character codes, a single-character type and an integer
    ''' number.
    ''' </summary>
    Public Sub Version_1065_1066()
        Dim MiLetra As String
        Dim MiNumero As Integer
        Dim Sql As String
        '--------------------------------------------
        MiNumero = Val(Mid(MiVersion, 3, 4)) + 1
        MiLetra = Mid(MiVersion, 1, 2)
        '-------------------------------------------
        Sql = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Call Datos.Sql(Sql, "", False, True)
        Call Depura("Actualizando versión " & MiVersion & " a " & MiLetra & Format(MiNumero, "0000") & "(" & Glo_Catalogo & ")", False)
        '--------------------------------------------
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiLetra & Format(MiNumero, "0000") & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        '----------------
        If Iniciando7 = True Then On Error Resume Next
        '-----------------------
        Sql = "ALTER TABLE ALM ADD FICORIALM VARCHAR(3)"
        Call Datos.Sql(Arregla_Sql(Sql), "", False, True)
        '----
        Sql = "ALTER TABLE ALM ADD DOCORIALM VARCHAR(3)"
        Call Datos.Sql(Arregla_Sql(Sql), "", False, True)
        '----
        Sql = "ALTER TABLE ALM ADD TIPORIALM CHAR(1)"
        Call Datos.Sql(Arregla_Sql(Sql), "", False, True)
        '----
        Sql = "ALTER TABLE ALM ADD NUMORIALM INTEGER"
        ' The last ALM column, added after the three character columns; each is an independent
        ' statement, so one failing doesn't stop the others under Resume Next.
        Call Datos.Sql(Arregla_Sql(Sql), "", False, True)
        '-----------------------
        MiVersion = MiLetra & Format(MiNumero, "0000")
        Sql = "UPDATE VERSION SET VER = '" & MiVersion & "'"
        Call Datos.Sql(Sql, "", False, True)
        '-------------
        Abriendo.Text = "Nueva versión " & MiVersion & " actualizada"
        System.Windows.Forms.Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Adds a 13-character EANOPE column to OPE; otherwise the standard version-step sequence.
    ''' </summary>
    Public Sub Version_1064_1065()
        Dim MiLetra As String
        Dim MiNumero As Integer
        Dim Sql As String
        '--------------------------------------------
        MiNumero = Val(Mid(MiVersion, 3, 4)) + 1
        MiLetra = Mid(MiVersion, 1, 2)
        '-------------------------------------------
        Sql = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Call Datos.Sql(Sql, "", False, True)
        Call Depura("Actualizando versión " & MiVersion & " a " & MiLetra & Format(MiNumero, "0000") & "(" & Glo_Catalogo & ")", False)
        '--------------------------------------------
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiLetra & Format(MiNumero, "0000") & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        '----------------
        If Iniciando7 = True Then On Error Resume Next
        '-----------------------
        Sql = "ALTER TABLE OPE ADD EANOPE VARCHAR(13)"
        Call Datos.Sql(Arregla_Sql(Sql), "", False, True)
        '-----------------------
        MiVersion = MiLetra & Format(MiNumero, "0000")
        Sql = "UPDATE VERSION SET VER = '" & MiVersion & "'"
        Call Datos.Sql(Sql, "", False, True)
        '-------------
        Abriendo.Text = "Nueva versión " & MiVersion & " actualizada"
        System.Windows.Forms.Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Adds an integer ALMBASEPRO to PRO and redefines PRVCOND in COND as VARCHAR(25).
    ''' </summary>
    Public Sub Version_1063_1064()
        Dim MiLetra As String
        Dim MiNumero As Integer
        Dim Sql As String
        '--------------------------------------------
        MiNumero = Val(Mid(MiVersion, 3, 4)) + 1
        MiLetra = Mid(MiVersion, 1, 2)
        '-------------------------------------------
        Sql = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Call Datos.Sql(Sql, "", False, True)
        Call Depura("Actualizando versión " & MiVersion & " a " & MiLetra & Format(MiNumero, "0000") & "(" & Glo_Catalogo & ")", False)
        '--------------------------------------------
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiLetra & Format(MiNumero, "0000") & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        '----------------
        If Iniciando7 = True Then On Error Resume Next
        '-----------------------
        Sql = "ALTER TABLE PRO ADD ALMBASEPRO INTEGER"
        Call Datos.Sql(Arregla_Sql(Sql), "", False, True)
        '----
        Sql = "ALTER TABLE COND ALTER COLUMN PRVCOND VARCHAR(25)"
        ' Alters an existing column definition; under suppressed errors a failure leaves COND as
        ' it was while the version still advances.
        Call Datos.Sql(Arregla_Sql(Sql), "", False, True)
        '-----------------------
        MiVersion = MiLetra & Format(MiNumero, "0000")
        Sql = "UPDATE VERSION SET VER = '" & MiVersion & "'"
        Call Datos.Sql(Sql, "", False, True)
        '-------------
        Abriendo.Text = "Nueva versión " & MiVersion & " actualizada"
        System.Windows.Forms.Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Adds two decimal columns, HINDF4 and HFIDF4, to DF4.
    ''' </summary>
    Public Sub Version_1062_1063()
        Dim MiLetra As String
        Dim MiNumero As Integer
        Dim Sql As String
        '--------------------------------------------
        MiNumero = Val(Mid(MiVersion, 3, 4)) + 1
        MiLetra = Mid(MiVersion, 1, 2)
        '-------------------------------------------
        Sql = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Call Datos.Sql(Sql, "", False, True)
        Call Depura("Actualizando versión " & MiVersion & " a " & MiLetra & Format(MiNumero, "0000") & "(" & Glo_Catalogo & ")", False)
        '--------------------------------------------
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiLetra & Format(MiNumero, "0000") & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        '----------------
        If Iniciando7 = True Then On Error Resume Next
        '-----------------------
        Sql = "ALTER TABLE DF4 ADD HINDF4 DECIMAL"
        Call Datos.Sql(Arregla_Sql(Sql), "", False, True)
        '----
        Sql = "ALTER TABLE DF4 ADD HFIDF4 DECIMAL"
        Call Datos.Sql(Arregla_Sql(Sql), "", False, True)
        '-----------------------
        MiVersion = MiLetra & Format(MiNumero, "0000")
        Sql = "UPDATE VERSION SET VER = '" & MiVersion & "'"
        Call Datos.Sql(Sql, "", False, True)
        '-------------
        Abriendo.Text = "Nueva versión " & MiVersion & " actualizada"
        System.Windows.Forms.Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Adds HORDF4 to DF4 plus a one-character flag column to both DIE and CLG.
    ''' </summary>
    Public Sub Version_1061_1062()
        Dim MiLetra As String
        Dim MiNumero As Integer
        Dim Sql As String
        '--------------------------------------------
        MiNumero = Val(Mid(MiVersion, 3, 4)) + 1
        MiLetra = Mid(MiVersion, 1, 2)
        '-------------------------------------------
        Sql = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Call Datos.Sql(Sql, "", False, True)
        Call Depura("Actualizando versión " & MiVersion & " a " & MiLetra & Format(MiNumero, "0000") & "(" & Glo_Catalogo & ")", False)
        '--------------------------------------------
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiLetra & Format(MiNumero, "0000") & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        '----------------
        If Iniciando7 = True Then On Error Resume Next
        '-----------------------
        Sql = "ALTER TABLE DF4 ADD HORDF4 DECIMAL"
        Call Datos.Sql(Arregla_Sql(Sql), "", False, True)
        '----
        Sql = "ALTER TABLE DIE ADD EFILADIE CHAR(1) NOT NULL DEFAULT 'N' "
        ' NOT NULL DEFAULT 'N' is used for every engine here, unlike the SqlServer-only branch in
        ' Version_1067_1068, so existing DIE rows are filled with 'N'.
        Call Datos.Sql(Arregla_Sql(Sql), "", False, True)
        '----
        Sql = "ALTER TABLE CLG ADD EFILACLG CHAR(1) NOT NULL DEFAULT 'N' "
        ' Same definition as the DIE flag, so both tables start with 'N' in every existing row.
        Call Datos.Sql(Arregla_Sql(Sql), "", False, True)
        '-----------------------
        MiVersion = MiLetra & Format(MiNumero, "0000")
        Sql = "UPDATE VERSION SET VER = '" & MiVersion & "'"
        Call Datos.Sql(Sql, "", False, True)
        '-------------
        Abriendo.Text = "Nueva versión " & MiVersion & " actualizada"
        System.Windows.Forms.Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Makes no schema change; only registers two entries under the list key "LIS.M-CPC.DPC", one
    ''' per DPC column, with a caption and "0" as the last argument.
    ''' </summary>
    Public Sub Version_1060_1061()
        Dim MiLetra As String
        Dim MiNumero As Integer
        Dim Sql As String
        '--------------------------------------------
        MiNumero = Val(Mid(MiVersion, 3, 4)) + 1
        MiLetra = Mid(MiVersion, 1, 2)
        '-------------------------------------------
        Sql = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Call Datos.Sql(Sql, "", False, True)
        Call Depura("Actualizando versión " & MiVersion & " a " & MiLetra & Format(MiNumero, "0000") & "(" & Glo_Catalogo & ")", False)
        '--------------------------------------------
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiLetra & Format(MiNumero, "0000") & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        '----------------
        If Iniciando7 = True Then On Error Resume Next
        '-----------------------
        Call Comun_Publico.Añade_Lista("LIS.M-CPC.DPC", "CAJFABDPC", "Caj.Fabricar", "0")
        Call Comun_Publico.Añade_Lista("LIS.M-CPC.DPC", "CANFABDPC", "Can.Fabricar", "0")
        '-----------------------
        MiVersion = MiLetra & Format(MiNumero, "0000")
        Sql = "UPDATE VERSION SET VER = '" & MiVersion & "'"
        Call Datos.Sql(Sql, "", False, True)
        '-------------
        Abriendo.Text = "Nueva versión " & MiVersion & " actualizada"
        System.Windows.Forms.Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Adds three columns to CES and the two DPC quantity columns that Version_1060_1061 then
    ''' registers in its list.
    ''' </summary>
    Public Sub Version_1059_1060()
        Dim MiLetra As String
        Dim MiNumero As Integer
        Dim Sql As String
        '--------------------------------------------
        MiNumero = Val(Mid(MiVersion, 3, 4)) + 1
        MiLetra = Mid(MiVersion, 1, 2)
        '-------------------------------------------
        Sql = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Call Datos.Sql(Sql, "", False, True)
        Call Depura("Actualizando versión " & MiVersion & " a " & MiLetra & Format(MiNumero, "0000") & "(" & Glo_Catalogo & ")", False)
        '--------------------------------------------
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiLetra & Format(MiNumero, "0000") & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        '----------------
        If Iniciando7 = True Then On Error Resume Next
        '-----------------------
        Sql = "ALTER TABLE CES ADD UNICAJCES DECIMAL"
        Call Datos.Sql(Arregla_Sql(Sql), "", False, True)
        '----
        Sql = "ALTER TABLE CES ADD ENVACES CHAR(5)"
        Call Datos.Sql(Arregla_Sql(Sql), "", False, True)
        '----
        Sql = "ALTER TABLE CES ADD PALCAMCES INTEGER"
        Call Datos.Sql(Arregla_Sql(Sql), "", False, True)
        '-----------------------
        Sql = "ALTER TABLE DPC ADD CANFABDPC DECIMAL"
        Call Datos.Sql(Arregla_Sql(Sql), "", False, True)
        '----
        Sql = "ALTER TABLE DPC ADD CAJFABDPC DECIMAL"
        Call Datos.Sql(Arregla_Sql(Sql), "", False, True)
        '-----------------------
        MiVersion = MiLetra & Format(MiNumero, "0000")
        Sql = "UPDATE VERSION SET VER = '" & MiVersion & "'"
        Call Datos.Sql(Sql, "", False, True)
        '-------------
        Abriendo.Text = "Nueva versión " & MiVersion & " actualizada"
        System.Windows.Forms.Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Adds 49 VARCHAR(15) columns to ARTCLR, then calls Version8.Views when Empresa("TYCLOYBE")
    ''' returns True.
    ''' </summary>
    Public Sub Version_1058_1059()
        ' Int16 is enough for the loop range 51 to 99.
        Dim MiI As Int16
        Dim MiLetra As String
        Dim MiNumero As Integer
        Dim Sql As String
        '--------------------------------------------
        MiNumero = Val(Mid(MiVersion, 3, 4)) + 1
        MiLetra = Mid(MiVersion, 1, 2)
        '-------------------------------------------
        Sql = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Call Datos.Sql(Sql, "", False, True)
        Call Depura("Actualizando versión " & MiVersion & " a " & MiLetra & Format(MiNumero, "0000") & "(" & Glo_Catalogo & ")", False)
        '--------------------------------------------
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiLetra & Format(MiNumero, "0000") & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        '----------------
        If Iniciando7 = True Then On Error Resume Next
        '-----------------------
        For MiI = 51 To 99
            ' Format(MiI, "00") gives the two-digit suffix, so MiI = 51 builds "ALTER TABLE ARTCLR
            ' ADD C51ARTCLR VARCHAR(15)", and the loop ends with C99ARTCLR.
            Sql = "ALTER TABLE ARTCLR ADD C" & Format(MiI, "00") & "ARTCLR VARCHAR(15)"
            ' Unlike most statements in this file, these loop statements go to Datos.Sql without
            ' passing through Arregla_Sql.
            Call Datos.Sql(Sql, "", False, True)
        Next MiI
        ' Runs after the 49 columns exist, and before the version is advanced, only when the
        ' Empresa check returns True.
        If Comun_Publico.Empresa("TYCLOYBE") = True Then Call Version8.Views()
        '-----------------------
        MiVersion = MiLetra & Format(MiNumero, "0000")
        Sql = "UPDATE VERSION SET VER = '" & MiVersion & "'"
        Call Datos.Sql(Sql, "", False, True)
        '-------------
        Abriendo.Text = "Nueva versión " & MiVersion & " actualizada"
        System.Windows.Forms.Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Adds 49 VARCHAR(6) ARTCLR columns, U51ARTCLR to U99ARTCLR, and a NUMDACCFA column to CFA.
    ''' </summary>
    Public Sub Version_1057_1058()
        Dim MiI As Int16
        Dim MiLetra As String
        Dim MiNumero As Integer
        Dim Sql As String
        '--------------------------------------------
        MiNumero = Val(Mid(MiVersion, 3, 4)) + 1
        MiLetra = Mid(MiVersion, 1, 2)
        '-------------------------------------------
        Sql = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Call Datos.Sql(Sql, "", False, True)
        Call Depura("Actualizando versión " & MiVersion & " a " & MiLetra & Format(MiNumero, "0000") & "(" & Glo_Catalogo & ")", False)
        '--------------------------------------------
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiLetra & Format(MiNumero, "0000") & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        '----------------
        If Iniciando7 = True Then On Error Resume Next
        '-----------------------
        For MiI = 51 To 99
            ' Same numbering as the C columns of Version_1058_1059: MiI = 51 gives U51ARTCLR, up
            ' to U99ARTCLR, six characters wide.
            Sql = "ALTER TABLE ARTCLR ADD U" & Format(MiI, "00") & "ARTCLR VARCHAR(6)"
            Call Datos.Sql(Sql, "", False, True)
        Next MiI
        '----
        Sql = "ALTER TABLE CFA ADD NUMDACCFA VARCHAR(10)"
        ' Passes through Arregla_Sql, while the loop statements above are sent without it.
        Call Datos.Sql(Arregla_Sql(Sql), "", False, True)
        '----
        MiVersion = MiLetra & Format(MiNumero, "0000")
        Sql = "UPDATE VERSION SET VER = '" & MiVersion & "'"
        Call Datos.Sql(Sql, "", False, True)
        '-------------
        Abriendo.Text = "Nueva versión " & MiVersion & " actualizada"
        System.Windows.Forms.Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Adds modification-date columns to ART, CLI, DIE and CLG, but only when SqlServer is True; on
    ''' other engines the step just advances the version.
    ''' </summary>
    Public Sub Version_1056_1057()
        Dim MiLetra As String
        Dim MiNumero As Integer
        Dim Sql As String
        '--------------------------------------------
        MiNumero = Val(Mid(MiVersion, 3, 4)) + 1
        MiLetra = Mid(MiVersion, 1, 2)
        '-------------------------------------------
        Sql = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Call Datos.Sql(Sql, "", False, True)
        Call Depura("Actualizando versión " & MiVersion & " a " & MiLetra & Format(MiNumero, "0000") & "(" & Glo_Catalogo & ")", False)
        '--------------------------------------------
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiLetra & Format(MiNumero, "0000") & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        '----------------
        If Iniciando7 = True Then On Error Resume Next
        '-----------------------
        If SqlServer = True Then
            ' Each of ART, CLI and DIE is skipped when Se_Sustituye_Tabla returns True for its
            ' name; CLG below has no such check.
            If Se_Sustituye_Tabla("ART") = False Then
                ' NOT NULL with DEFAULT CURRENT_TIMESTAMP fills every existing row with the time
                ' of the upgrade, and later inserts that omit the column get their own insert
                ' time.
                Sql = "ALTER TABLE ART ADD FMODART DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP"
                Call Datos.Sql(Sql, "", False, True)
            End If
            '---
            If Se_Sustituye_Tabla("CLI") = False Then
                Sql = "ALTER TABLE CLI ADD FMODCLI DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP"
                Call Datos.Sql(Sql, "", False, True)
            End If
            '---
            If Se_Sustituye_Tabla("DIE") = False Then
                Sql = "ALTER TABLE DIE ADD FMODDIE DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP"
                Call Datos.Sql(Sql, "", False, True)
            End If
            '---
            Sql = "ALTER TABLE CLG ADD FMODCLG DATETIME NOT NULL DEFAULT CURRENT_TIMESTAMP"
            ' Added whenever SqlServer is True, with no Se_Sustituye_Tabla check, unlike the three
            ' tables above.
            Call Datos.Sql(Sql, "", False, True)
        End If
        '-----------------------
        MiVersion = MiLetra & Format(MiNumero, "0000")
        ' Runs outside the SqlServer block, so the version advances on every engine even when no
        ' column was added.
        Sql = "UPDATE VERSION SET VER = '" & MiVersion & "'"
        Call Datos.Sql(Sql, "", False, True)
        '-------------
        Abriendo.Text = "Nueva versión " & MiVersion & " actualizada"
        System.Windows.Forms.Application.DoEvents()
    End Sub

End Class
