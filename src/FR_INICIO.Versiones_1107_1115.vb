' Each public method here moves the database schema forward by exactly one version number, reading
' the current version from MiVersion and writing the next one to the VERSION table. Every method
' follows the same sequence. It computes the next version string, stores an X-prefixed copy of the
' current version, and shows progress in the Abriendo label. It then sends its DDL through
' Datos.Sql, usually after passing it through Arregla_Sql. Finally it sets MiVersion and VERSION
' to the new value. Because each step derives its target from MiVersion, the methods only produce
' the versions their names describe when called in ascending order, oldest first.
Partial Public Class FR_INICIO
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Adds the CODORITAR column to TAR; this runs with no table or server check.
    ''' </summary>
    Public Sub Version_1114_1115()
        Dim NewVersion As String
        Dim Nu_NewVersion As Integer
        Dim Sql As String

        ' Val reads characters 3 to 6 of MiVersion as a number. For "xx1114" that gives
        ' Val("1114") = 1114, and adding one gives 1115. If MiVersion has no digits there, Val
        ' returns 0 and the result is 1.
        Nu_NewVersion = Val(Mid(MiVersion, 3, 4)) + 1
        ' Keeps the first two characters and pads the number to four digits, so "xx1114" becomes
        ' "xx1115" and a result of 1 becomes "xx0001".
        NewVersion = Mid(MiVersion, 1, 2) & Format(Nu_NewVersion, "0000")

        ' The stored version stays X-prefixed until the final UPDATE in this method runs. If the
        ' step stops partway, VERSION therefore holds a value that matches no finished version.
        Sql = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Datos.Sql(Sql)
        Depura("Actualizando versión " & MiVersion & " a " & NewVersion _
             & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NewVersion & ". Espere..."
        ' The wait cursor and DoEvents let the label text repaint before the DDL statements block
        ' the UI thread.
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        ' On Error Resume Next is enabled only while Iniciando7 is set. From then on, an exception
        ' in a later statement of this method moves on to the next statement. That lets the
        ' version stamp be written even if a statement fails, for example when a column already
        ' exists. When Iniciando7 is not set, exceptions leave the method before the new version
        ' is written.
        If Iniciando7 Then
            On Error Resume Next
        End If
        Sql = "ALTER TABLE TAR ADD CODORITAR VARCHAR(30)"
        Sql = Arregla_Sql(Sql)
        Datos.Sql(Sql, "", False)

        ' MiVersion is updated before the UPDATE statement, so the next upgrade method derives its
        ' target from this new value.
        MiVersion = NewVersion
        Sql = "UPDATE VERSION SET VER = '" & NewVersion & "'"
        Datos.Sql(Sql)
        Abriendo.Text = "Nueva versión " & NewVersion & " actualizada"
        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Adds FORCADART to ART only on SQL Server and only when Se_Sustituye_Tabla("ART") is false,
    ''' then calls Version8.Views.
    ''' </summary>
    Public Sub Version_1113_1114()
        Dim NewVersion As String
        Dim Nu_NewVersion As Integer
        Dim Sql As String

        Nu_NewVersion = Val(Mid(MiVersion, 3, 4)) + 1
        NewVersion = Mid(MiVersion, 1, 2) & Format(Nu_NewVersion, "0000")

        Sql = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Datos.Sql(Sql)
        Depura("Actualizando versión " & MiVersion & " a " & NewVersion _
             & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NewVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then
            On Error Resume Next
        End If
        If SqlServer And Not Se_Sustituye_Tabla("ART") Then
            Sql = "ALTER TABLE ART ADD FORCADART VARCHAR(10)"
            Sql = Arregla_Sql(Sql)
            Datos.Sql(Sql, "", False)
        End If
        ' Version8.Views runs after the column change and before the version stamp, so whatever it
        ' does sees the altered ART table.
        Version8.Views()

        MiVersion = NewVersion
        Sql = "UPDATE VERSION SET VER = '" & NewVersion & "'"
        Datos.Sql(Sql)
        Abriendo.Text = "Nueva versión " & NewVersion & " actualizada"
        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Adds seven two-character columns to DIE, from RUTLDIE through RUTDDIE, each as its own
    ''' statement. With Resume Next active, one failing ALTER does not stop the rest.
    ''' </summary>
    Public Sub Version_1112_1113()
        Dim NewVersion As String
        Dim Nu_NewVersion As Integer
        Dim Sql As String

        Nu_NewVersion = Val(Mid(MiVersion, 3, 4)) + 1
        NewVersion = Mid(MiVersion, 1, 2) & Format(Nu_NewVersion, "0000")

        Sql = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Datos.Sql(Sql)
        Depura("Actualizando versión " & MiVersion & " a " & NewVersion _
             & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NewVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then
            On Error Resume Next
        End If
        ' When Se_Sustituye_Tabla("DIE") is true, the whole block is skipped and the method still
        ' stamps the new version.
        If Not Se_Sustituye_Tabla("DIE") Then
            Sql = "ALTER TABLE DIE ADD RUTLDIE CHAR(2)"
            Sql = Arregla_Sql(Sql)
            Datos.Sql(Sql, "", False)
            Sql = "ALTER TABLE DIE ADD RUTMDIE CHAR(2)"
            Sql = Arregla_Sql(Sql)
            Datos.Sql(Sql, "", False)
            Sql = "ALTER TABLE DIE ADD RUTXDIE CHAR(2)"
            Sql = Arregla_Sql(Sql)
            Datos.Sql(Sql, "", False)
            Sql = "ALTER TABLE DIE ADD RUTJDIE CHAR(2)"
            Sql = Arregla_Sql(Sql)
            Datos.Sql(Sql, "", False)
            Sql = "ALTER TABLE DIE ADD RUTVDIE CHAR(2)"
            Sql = Arregla_Sql(Sql)
            Datos.Sql(Sql, "", False)
            Sql = "ALTER TABLE DIE ADD RUTSDIE CHAR(2)"
            Sql = Arregla_Sql(Sql)
            Datos.Sql(Sql, "", False)
            Sql = "ALTER TABLE DIE ADD RUTDDIE CHAR(2)"
            Sql = Arregla_Sql(Sql)
            Datos.Sql(Sql, "", False)
        End If

        MiVersion = NewVersion
        Sql = "UPDATE VERSION SET VER = '" & NewVersion & "'"
        Datos.Sql(Sql)
        Abriendo.Text = "Nueva versión " & NewVersion & " actualizada"
        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Replaces the I_ETX and I_ETIEAN constraints with unique indexes of the same names. The
    ''' indexes cover the code column together with the user column.
    ''' </summary>
    Public Sub Version_1111_1112()
        Dim NewVersion As String
        Dim Nu_NewVersion As Integer
        Dim Sql As String

        Nu_NewVersion = Val(Mid(MiVersion, 3, 4)) + 1
        NewVersion = Mid(MiVersion, 1, 2) & Format(Nu_NewVersion, "0000")

        Sql = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Datos.Sql(Sql, "")
        Depura("Actualizando versión " & MiVersion & " a " & NewVersion _
             & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NewVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then
            On Error Resume Next
        End If
        ' The constraint must be dropped before the index is created, because the new index reuses
        ' the name I_ETX.
        Sql = "ALTER TABLE ETX DROP CONSTRAINT I_ETX"
        Sql = Arregla_Sql(Sql)
        Datos.Sql(Sql, "", False)

        ' The bracketed CREATE INDEX text is sent as written, without going through Arregla_Sql.
        Sql = "CREATE UNIQUE INDEX [I_ETX] ON [ETX]([CODETX],[USUETX])"
        Datos.Sql(Sql, "", False)
        ' Same drop-then-create order as ETX, for ETIEAN over CODETIEAN and USUETIEAN.
        Sql = "ALTER TABLE ETIEAN DROP CONSTRAINT I_ETIEAN"
        Sql = Arregla_Sql(Sql)
        Datos.Sql(Sql, "", False)
        Sql = "CREATE UNIQUE INDEX [I_ETIEAN] ON [ETIEAN]([CODETIEAN],[USUETIEAN])"
        Datos.Sql(Sql, "", False)

        MiVersion = NewVersion
        Sql = "UPDATE VERSION SET VER = '" & NewVersion & "'"
        Datos.Sql(Sql, "")
        Abriendo.Text = "Nueva versión " & NewVersion & " actualizada"
        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Adds two PRO columns unless PRO is excluded by Se_Sustituye_Tabla, widens ART.PUNART, then
    ''' calls Version8.Views.
    ''' </summary>
    Public Sub Version_1110_1111()
        Dim NewVersion As String
        Dim Nu_NewVersion As Integer
        Dim Sql As String

        Nu_NewVersion = Val(Mid(MiVersion, 3, 4)) + 1
        NewVersion = Mid(MiVersion, 1, 2) & Format(Nu_NewVersion, "0000")

        Sql = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Datos.Sql(Sql, "")
        Depura("Actualizando versión " & MiVersion & " a " & NewVersion _
             & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NewVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then
            On Error Resume Next
        End If
        If Not Se_Sustituye_Tabla("PRO") Then
            Sql = "ALTER TABLE PRO ADD CERSN01PRO CHAR(1)"
            Sql = Arregla_Sql(Sql)
            Datos.Sql(Sql, "", False)
            Sql = "ALTER TABLE PRO ADD CERFE01PRO DATETIME"
            Sql = Arregla_Sql(Sql)
            Datos.Sql(Sql, "", False)
        End If
        ' This ALTER COLUMN is outside the Se_Sustituye_Tabla check, so it runs whichever way the
        ' PRO test went. It changes PUNART to DECIMAL(19,6), which has six decimal places.
        Sql = "ALTER TABLE ART ALTER COLUMN PUNART DECIMAL(19,6)"
        Sql = Arregla_Sql(Sql)
        Datos.Sql(Sql, "", False)

        Version8.Views()

        MiVersion = NewVersion
        Sql = "UPDATE VERSION SET VER = '" & NewVersion & "'"
        Datos.Sql(Sql, "")
        Abriendo.Text = "Nueva versión " & NewVersion & " actualizada"
        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Adds numbered CERTX, CERSN and CERFE columns (01 to 10) plus several single columns to PRO.
    ''' It creates the CRCPRO and DRCPRO tables with their keys, adds BLQARTPRA to PRA, and then
    ''' calls Version8.Views.
    ''' </summary>
    Public Sub Version_1109_1110()
        Dim NewVersion As String
        Dim Nu_NewVersion As Integer
        Dim Sql As String

        Nu_NewVersion = Val(Mid(MiVersion, 3, 4)) + 1
        NewVersion = Mid(MiVersion, 1, 2) & Format(Nu_NewVersion, "0000")

        Sql = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Datos.Sql(Sql, "")
        Depura("Actualizando versión " & MiVersion & " a " & NewVersion _
             & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NewVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then
            On Error Resume Next
        End If
        ' Columns 01 of CERSN and CERFE are not added here; only 02 to 10 appear in this block,
        ' along with CERTX01 to CERTX10.
        If Not Se_Sustituye_Tabla("PRO") Then
            Sql = "ALTER TABLE PRO ADD HOMOPRO CHAR(1)"
            Sql = Arregla_Sql(Sql)
            Datos.Sql(Sql, "", False)
            Sql = "ALTER TABLE PRO ADD CERTX01PRO VARCHAR(30)"
            Sql = Arregla_Sql(Sql)
            Datos.Sql(Sql, "", False)
            Sql = "ALTER TABLE PRO ADD CERTX02PRO VARCHAR(30)"
            Sql = Arregla_Sql(Sql)
            Datos.Sql(Sql, "", False)
            Sql = "ALTER TABLE PRO ADD CERTX03PRO VARCHAR(30)"
            Sql = Arregla_Sql(Sql)
            Datos.Sql(Sql, "", False)
            Sql = "ALTER TABLE PRO ADD CERTX04PRO VARCHAR(30)"
            Sql = Arregla_Sql(Sql)
            Datos.Sql(Sql, "", False)
            Sql = "ALTER TABLE PRO ADD CERTX05PRO VARCHAR(30)"
            Sql = Arregla_Sql(Sql)
            Datos.Sql(Sql, "", False)
            Sql = "ALTER TABLE PRO ADD CERTX06PRO VARCHAR(30)"
            Sql = Arregla_Sql(Sql)
            Datos.Sql(Sql, "", False)
            Sql = "ALTER TABLE PRO ADD CERTX07PRO VARCHAR(30)"
            Sql = Arregla_Sql(Sql)
            Datos.Sql(Sql, "", False)
            Sql = "ALTER TABLE PRO ADD CERTX08PRO VARCHAR(30)"
            Sql = Arregla_Sql(Sql)
            Datos.Sql(Sql, "", False)
            Sql = "ALTER TABLE PRO ADD CERTX09PRO VARCHAR(30)"
            Sql = Arregla_Sql(Sql)
            Datos.Sql(Sql, "", False)
            Sql = "ALTER TABLE PRO ADD CERTX10PRO VARCHAR(30)"
            Sql = Arregla_Sql(Sql)
            Datos.Sql(Sql, "", False)
            Sql = "ALTER TABLE PRO ADD CERSN02PRO CHAR(1)"
            Sql = Arregla_Sql(Sql)
            Datos.Sql(Sql, "", False)
            Sql = "ALTER TABLE PRO ADD CERSN03PRO CHAR(1)"
            Sql = Arregla_Sql(Sql)
            Datos.Sql(Sql, "", False)
            Sql = "ALTER TABLE PRO ADD CERSN04PRO CHAR(1)"
            Sql = Arregla_Sql(Sql)
            Datos.Sql(Sql, "", False)
            Sql = "ALTER TABLE PRO ADD CERSN05PRO CHAR(1)"
            Sql = Arregla_Sql(Sql)
            Datos.Sql(Sql, "", False)
            Sql = "ALTER TABLE PRO ADD CERSN06PRO CHAR(1)"
            Sql = Arregla_Sql(Sql)
            Datos.Sql(Sql, "", False)
            Sql = "ALTER TABLE PRO ADD CERSN07PRO CHAR(1)"
            Sql = Arregla_Sql(Sql)
            Datos.Sql(Sql, "", False)
            Sql = "ALTER TABLE PRO ADD CERSN08PRO CHAR(1)"
            Sql = Arregla_Sql(Sql)
            Datos.Sql(Sql, "", False)
            Sql = "ALTER TABLE PRO ADD CERSN09PRO CHAR(1)"
            Sql = Arregla_Sql(Sql)
            Datos.Sql(Sql, "", False)
            Sql = "ALTER TABLE PRO ADD CERSN10PRO CHAR(1)"
            Sql = Arregla_Sql(Sql)
            Datos.Sql(Sql, "", False)
            Sql = "ALTER TABLE PRO ADD CERFE02PRO DATETIME"
            Sql = Arregla_Sql(Sql)
            Datos.Sql(Sql, "", False)
            Sql = "ALTER TABLE PRO ADD CERFE03PRO DATETIME"
            Sql = Arregla_Sql(Sql)
            Datos.Sql(Sql, "", False)
            Sql = "ALTER TABLE PRO ADD CERFE04PRO DATETIME"
            Sql = Arregla_Sql(Sql)
            Datos.Sql(Sql, "", False)
            Sql = "ALTER TABLE PRO ADD CERFE05PRO DATETIME"
            Sql = Arregla_Sql(Sql)
            Datos.Sql(Sql, "", False)
            Sql = "ALTER TABLE PRO ADD CERFE06PRO DATETIME"
            Sql = Arregla_Sql(Sql)
            Datos.Sql(Sql, "", False)
            Sql = "ALTER TABLE PRO ADD CERFE07PRO DATETIME"
            Sql = Arregla_Sql(Sql)
            Datos.Sql(Sql, "", False)
            Sql = "ALTER TABLE PRO ADD CERFE08PRO DATETIME"
            Sql = Arregla_Sql(Sql)
            Datos.Sql(Sql, "", False)
            Sql = "ALTER TABLE PRO ADD CERFE09PRO DATETIME"
            Sql = Arregla_Sql(Sql)
            Datos.Sql(Sql, "", False)
            Sql = "ALTER TABLE PRO ADD CERFE10PRO DATETIME"
            Sql = Arregla_Sql(Sql)
            Datos.Sql(Sql, "", False)
            Sql = "ALTER TABLE PRO ADD ANASNPRO CHAR(1)"
            Sql = Arregla_Sql(Sql)
            Datos.Sql(Sql, "", False)
            Sql = "ALTER TABLE PRO ADD ANAFECPRO DATETIME"
            Sql = Arregla_Sql(Sql)
            Datos.Sql(Sql, "", False)
            Sql = "ALTER TABLE PRO ADD ANAPERPRO VARCHAR(20)"
            Sql = Arregla_Sql(Sql)
            Datos.Sql(Sql, "", False)
            Sql = "ALTER TABLE PRO ADD FTEC1PRO CHAR(1)"
            Sql = Arregla_Sql(Sql)
            Datos.Sql(Sql, "", False)
            Sql = "ALTER TABLE PRO ADD FTEC2PRO CHAR(1)"
            Sql = Arregla_Sql(Sql)
            Datos.Sql(Sql, "", False)
            Sql = "ALTER TABLE PRO ADD CALETIQPRO CHAR(1)"
            Sql = Arregla_Sql(Sql)
            Datos.Sql(Sql, "", False)
        End If
        'SIN CABECERA
        Sql = "CREATE TABLE CRCPRO ( NUMCRCPRO INTEGER NOT NULL , " _
            & " PROCRCPRO INTEGER NOT NULL , ENVCRCPRO CHAR(2) NOT NULL , " _
            & "FECCRCPRO DATE NOT NULL , OBSCRCPRO TEXT " _
            & ")"
        ' The CREATE TABLE text goes through Arregla_Sql, but the key statements below are sent as
        ' written for each server type.
        Sql = Arregla_Sql(Sql)
        Datos.Sql(Sql, "", False)
        ' On SQL Server the key is a clustered primary key named I_CRCPRO, added WITH NOCHECK.
        ' Otherwise a unique index with the same name enforces uniqueness of NUMCRCPRO.
        If SqlServer Then
            Sql = "ALTER TABLE [CRCPRO] WITH NOCHECK ADD " & _
            "CONSTRAINT [I_CRCPRO] PRIMARY KEY CLUSTERED " & _
            "([NUMCRCPRO]" & _
            ") ON [PRIMARY]"
            Datos.Sql(Sql, "", False)
        Else
            Sql = "CREATE UNIQUE INDEX [I_CRCPRO] ON [CRCPRO]([NUMCRCPRO])"
            Datos.Sql(Sql, "", False)
        End If

        'SIN CABECERA
        Sql = "CREATE TABLE DRCPRO ( NUMDRCPRO INTEGER NOT NULL , " _
        & " LINDRCPRO INTEGER NOT NULL , " _
        & " CLIDRCPRO INTEGER NOT NULL , " _
        & " NOMDRCPRO VARCHAR(50) , " _
        & " DIEDRCPRO INTEGER NOT NULL , " _
        & " DDIDRCPRO VARCHAR(50) , " _
        & "ARTEDRCPRO VARCHAR(15) NOT NULL ," _
        & " DESEDRCPRO VARCHAR(65) , " _
        & "CAJEDRCPRO DECIMAL , " _
        & "UNIEDRCPRO DECIMAL , " _
        & "CANEDRCPRO DECIMAL , " _
        & "COSEDRCPRO DECIMAL , " _
        & "PREEDRCPRO DECIMAL , " _
        & "DOCEDRCPRO CHAR(3) , " _
        & "TIPEDRCPRO CHAR(1) , " _
        & "NUMEDRCPRO INTEGER , " _
        & "LINEDRCPRO INTEGER , " _
        & "LOTEDRCPRO VARCHAR(20) " _
        & " )"
        Sql = Arregla_Sql(Sql)
        Datos.Sql(Sql, "", False)
        ' DRCPRO is keyed on NUMDRCPRO plus LINDRCPRO, so the same number can appear once per line
        ' value. For example, (5, 1) and (5, 2) may both exist, but (5, 1) only once.
        If SqlServer Then
            Sql = "ALTER TABLE [DRCPRO] WITH NOCHECK ADD " & _
            "CONSTRAINT [I_DRCPRO] PRIMARY KEY CLUSTERED " & _
            "([NUMDRCPRO]" & _
            ",[LINDRCPRO]" & _
            ") ON [PRIMARY]"
            Datos.Sql(Sql, "", False)
        Else
            Sql = "CREATE UNIQUE INDEX [I_DRCPRO] ON [DRCPRO]([NUMDRCPRO],[LINDRCPRO])"
            Datos.Sql(Sql, "", False)
        End If


        ' Runs regardless of Se_Sustituye_Tabla, unlike the PRO columns above.
        Sql = "ALTER TABLE PRA ADD BLQARTPRA CHAR(1)"
        Sql = Arregla_Sql(Sql)
        Datos.Sql(Sql, "", False)

        ' Called after both new tables and their keys exist, and before the new version is stored.
        Version8.Views()

        MiVersion = NewVersion
        Sql = "UPDATE VERSION SET VER = '" & NewVersion & "'"
        Datos.Sql(Sql, "")
        Abriendo.Text = "Nueva versión " & NewVersion & " actualizada"
        Application.DoEvents()

    End Sub
    ''' <summary>
    ''' Creates COP_ORICOP3 and fills it with three rows in a single batch: 1 ORIGINAL, 2 COPIA1 and
    ''' 3 COPIA2.
    ''' </summary>
    Public Sub Version_1108_1109()
        Dim NewVersion As String
        Dim Nu_NewVersion As Integer
        Dim Sql As String

        Nu_NewVersion = Val(Mid(MiVersion, 3, 4)) + 1
        NewVersion = Mid(MiVersion, 1, 2) & Format(Nu_NewVersion, "0000")

        Sql = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Datos.Sql(Sql, "")
        Depura("Actualizando versión " & MiVersion & " a " & NewVersion _
             & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NewVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then
            On Error Resume Next
        End If

        ' The CREATE and the three INSERTs are one string. If the batch fails, for example because
        ' the table already exists, the rows are not inserted by this method.
        Sql = "CREATE TABLE COP_ORICOP3 (COD SMALLINT, DES CHAR(20)) INSERT INTO COP_ORICOP3 VALUES (1, 'ORIGINAL') INSERT INTO COP_ORICOP3 VALUES (2, 'COPIA1') INSERT INTO COP_ORICOP3 VALUES (3, 'COPIA2') "
        Dim Salva As Boolean
        ' Haz_Susti_Tablas is forced to False while Arregla_Sql and Datos.Sql handle this
        ' statement. Its previous value is saved first.
        Salva = Haz_Susti_Tablas
        Haz_Susti_Tablas = False
        Sql = Arregla_Sql(Sql)
        Datos.Sql(Sql, "", False)
        ' Restoring the saved flag keeps the change limited to this one statement, so later
        ' upgrade steps see the value they had before.
        Haz_Susti_Tablas = Salva

        MiVersion = NewVersion
        Sql = "UPDATE VERSION SET VER = '" & NewVersion & "'"
        Datos.Sql(Sql, "")
        Abriendo.Text = "Nueva versión " & NewVersion & " actualizada"
        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Adds three columns to CATFAM. The image column uses a type that depends on the database
    ''' engine.
    ''' </summary>
    Public Sub Version_1107_1108()
        Dim NewVersion As String
        Dim Nu_NewVersion As Integer
        Dim Sql As String

        Nu_NewVersion = Val(Mid(MiVersion, 3, 4)) + 1
        NewVersion = Mid(MiVersion, 1, 2) & Format(Nu_NewVersion, "0000")

        Sql = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Datos.Sql(Sql)
        Depura("Actualizando versión " & MiVersion & " a " & NewVersion _
             & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NewVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then
            On Error Resume Next
        End If

        ' ISNCCATFAM is a one-character column added unconditionally.
        Sql = "ALTER TABLE CATFAM ADD ISNCCATFAM CHAR(1)"
        Sql = Arregla_Sql(Sql)
        Datos.Sql(Sql, "", False)
        ' SQL Server receives IMAGE, and any other engine receives OLEOBJECT. Both versions of the
        ' statement then pass through Arregla_Sql.
        If SqlServer Then
            Sql = "ALTER TABLE CATFAM ADD IMACCATFAM IMAGE"
        Else
            Sql = "ALTER TABLE CATFAM ADD IMACCATFAM OLEOBJECT"
        End If
        Sql = Arregla_Sql(Sql)
        Datos.Sql(Sql, "", False)
        ' MEMO is sent for every engine, and the result depends on what Arregla_Sql does with that
        ' type name.
        Sql = "ALTER TABLE CATFAM ADD WDESCATFAM MEMO"
        Sql = Arregla_Sql(Sql)
        Datos.Sql(Sql, "", False)

        ' As in the other steps, MiVersion and VERSION are updated together at the end. This
        ' replaces the X-prefixed marker written at the start of the method.
        MiVersion = NewVersion
        Sql = "UPDATE VERSION SET VER = '" & NewVersion & "'"
        Datos.Sql(Sql)
        Abriendo.Text = "Nueva versión " & NewVersion & " actualizada"
        Application.DoEvents()

    End Sub


End Class
