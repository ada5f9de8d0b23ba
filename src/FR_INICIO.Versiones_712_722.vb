' Database upgrade steps, each raising the stored schema version by one, with every Version_ sub
' carrying one step. Each sub follows the same sequence. It derives the next version string from
' MiVersion and marks the VERSION row with an X before the current value. It then reports progress
' through Depura and the Abriendo label, runs its CREATE or ALTER statements through Sql (most
' first passed through Arregla_Sql), and branches on SqlServer where the two engines need
' different syntax. Finally it stores the new value in MiVersion and in VERSION. Each target is
' computed from MiVersion as the previous step left it, so the subs must run in ascending order,
' one after another.
Imports System.Data.OleDb
Imports System.Data.SqlClient
Partial Public Class FR_INICIO
    Inherits System.Windows.Forms.Form

#Region "Actualizar"

    ''' <summary>
    ''' Creates the ETIEAN table with a single-column key on CODETIEAN. The other columns are
    ''' nullable apart from USUETIEAN.
    ''' </summary>
    Sub Version_721_722()
        Dim mayor As Integer
        Dim minor As String
        Dim cSql As String
        Dim DeB As Boolean
        Dim PrG As Boolean
        ' Takes characters 3 to 5 of MiVersion as the number to bump and keeps the first two as a
        ' prefix. For example, "07721" gives Val("721") + 1 = 722, so minor becomes "07" & "722" =
        ' "07722". A suffix of 999 formats as "1000", which makes the string one character longer.
        ' A non-numeric suffix gives Val 0, so the suffix becomes "001".
        mayor = Val(Mid(MiVersion, 3, 3)) + 1
        minor = Mid(MiVersion, 1, 2) & Format(mayor, "000")
        DeB = False
        PrG = True
        ' Writes the old version with an X prefix before any change is made. If the sub stops
        ' before the final UPDATE, the row keeps this marked value instead of either plain version
        ' number.
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", DeB, PrG)
        Depura("Actualizando versión " & MiVersion & " a " & minor & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & minor & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        ' Lets the label and wait cursor repaint before the statements below keep the UI thread
        ' busy.
        Application.DoEvents()
        ' When Iniciando7 is set, any runtime error in the rest of the sub is skipped. The step
        ' then still reaches the final UPDATE and advances the version even if a statement fails,
        ' for example on a table that already exists. Otherwise an error leaves the sub with
        ' MiVersion unchanged and VERSION still holding the X-marked value.
        If Iniciando7 Then
            On Error Resume Next
        End If
        cSql = "CREATE TABLE ETIEAN (" _
& " CODETIEAN INTEGER NOT NULL , " _
& " USUETIEAN CHAR(10) NOT NULL , " _
& " CODART VARCHAR(30) , " _
& " EANART VARCHAR(30) , " _
& " DESART VARCHAR(65) , " _
& " DESAR1 VARCHAR(65) , " _
& " DESAR2 VARCHAR(65) , " _
& " PV1ART DECIMAL , " _
& " PV2ART DECIMAL , " _
& " PV3ART DECIMAL , " _
& " PV4ART DECIMAL , " _
& " PROART INTEGER , " _
& " TALART CHAR(2) , " _
& " NOMTAL CHAR(3) , " _
& " ABRTAL CHAR(10) , " _
& " NOMFA1 VARCHAR(35) , " _
& " NOMFA2 VARCHAR(35) , " _
& " NOMFA3 VARCHAR(35) , " _
& " NOMFA4 VARCHAR(35) , " _
& " NOMFA5 VARCHAR(35) , " _
& " NOMFA6 VARCHAR(35) , " _
& " NOMCLR VARCHAR(15) , " _
& " CO1ART VARCHAR(30) , " _
& " CANART INTEGER , " _
& " FECHA DATETIME , " _
& " IMPART CHAR(1) , " _
& " DOC CHAR(3) , " _
& " TIP CHAR(1) , " _
& " NUM INTEGER , " _
& " LIN INTEGER , " _
& " PRE DECIMAL , " _
& " CLIETI INTEGER , " _
& " DESETI VARCHAR(50) , " _
& " DIRETI VARCHAR(50) , " _
& " POBETI VARCHAR(35) , " _
& " CPOETI VARCHAR(8) , " _
& " PROETI VARCHAR(25) , " _
& " PAIETI VARCHAR(50) , " _
& " MERETI VARCHAR(35) , " _
& " PORETI CHAR(1) , " _
& " NBUETI INTEGER , " _
& " FMEETI VARCHAR(35) , " _
& " DIEETI INTEGER , " _
& " BULTO INTEGER , " _
& " TXT VARCHAR(65) , " _
& " SRE VARCHAR(50) , " _
& " NRE VARCHAR(50) , " _
& " LOT VARCHAR(20) , " _
& " NOMPRO VARCHAR(50) , " _
& " ALO VARCHAR(50) , " _
& " TE1 VARCHAR(50) , " _
& " FAMART INTEGER , " _
& " NOMFAM VARCHAR(50) , " _
& " LT1ART VARCHAR(10) , " _
& " SRECLN VARCHAR(20) , " _
& " DES130ETX VARCHAR(30) , " _
& " DES235ETX VARCHAR(35) , " _
& " CANLOTETX DECIMAL , " _
& " PESETX DECIMAL , " _
& " CAD DATETIME )"
        ' The CREATE text is passed through Arregla_Sql before it runs, as most statements in
        ' these steps are.
        cSql = Arregla_Sql(cSql)
        DeB = False
        PrG = True
        Sql(cSql, "", DeB, PrG)
        ' Both branches enforce uniqueness of CODETIEAN under the name I_ETIEAN. SQL Server gets a
        ' clustered primary key, and the other engine gets a unique index.
        If SqlServer Then
            DeB = False
            PrG = True
            Sql("ALTER TABLE [ETIEAN] WITH NOCHECK ADD CONSTRAINT [I_ETIEAN] PRIMARY KEY CLUSTERED ([CODETIEAN]) ON [PRIMARY]", "", DeB, PrG)
        Else
            DeB = False
            PrG = True
            Sql("CREATE UNIQUE INDEX [I_ETIEAN] ON [ETIEAN]([CODETIEAN])", "", DeB, PrG)
        End If
        ' MiVersion is updated before the VERSION row, because the next step reads MiVersion to
        ' compute its own target.
        MiVersion = minor
        DeB = False
        PrG = True
        Sql("UPDATE VERSION SET VER = '" & minor & "'", "", DeB, PrG)
        Abriendo.Text = "Nueva versión " & minor & " actualizada"
        Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Rebuilds CLIFAUETI on FAUETI as INTEGER. On SQL Server it also fills missing DMO totals.
    ''' </summary>
    Sub Version_720_721()
        Dim mayor As Integer
        Dim minor As String
        Dim cSql As String
        Dim DeB As Boolean
        Dim PrG As Boolean
        mayor = Val(Mid(MiVersion, 3, 3)) + 1
        minor = Mid(MiVersion, 1, 2) & Format(mayor, "000")
        DeB = False
        PrG = True
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", DeB, PrG)
        Depura("Actualizando versión " & MiVersion & " a " & minor & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & minor & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then
            On Error Resume Next
        End If
        ' Dropping and re-adding the column leaves it as INTEGER whatever its earlier type was.
        ' Any values it held are lost, and the re-added column starts empty.
        cSql = "ALTER TABLE FAUETI DROP COLUMN CLIFAUETI"
        cSql = Arregla_Sql(cSql)
        DeB = False
        PrG = True
        Sql(cSql, "", DeB, PrG)
        cSql = "ALTER TABLE FAUETI ADD CLIFAUETI INTEGER"
        cSql = Arregla_Sql(cSql)
        DeB = False
        PrG = True
        Sql(cSql, "", DeB, PrG)
        ' The backfill runs only on SQL Server. On the other engine, DMO rows keep their existing
        ' TOTDMO.
        If SqlServer Then
            DeB = False
            PrG = True
            ' TR_DMO_UPD is disabled so the bulk UPDATE below does not fire it for each changed
            ' row. It is enabled again straight after.
            Sql("ALTER TABLE DMO DISABLE TRIGGER TR_DMO_UPD", "", DeB, PrG)
            DeB = False
            PrG = True
            ' Only rows whose TOTDMO is NULL or 0 are filled, as quantity times unit price. For
            ' example, CANDMO 3 and UPCDMO 2.5 give TOTDMO 7.5. Rows that already hold a nonzero
            ' total are left untouched.
            Sql("UPDATE DMO SET TOTDMO = CANDMO * UPCDMO WHERE ISNULL(TOTDMO,0) = 0", "", DeB, PrG)
            DeB = False
            PrG = True
            Sql("ALTER TABLE DMO ENABLE TRIGGER TR_DMO_UPD", "", DeB, PrG)
        End If
        MiVersion = minor
        DeB = False
        PrG = True
        Sql("UPDATE VERSION SET VER = '" & minor & "'", "", DeB, PrG)
        Abriendo.Text = "Nueva versión " & minor & " actualizada"
        Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Adds CLICES to CES and, on SQL Server, widens the I_CES uniqueness rule to include it.
    ''' </summary>
    Sub Version_719_720()
        Dim mayor As Integer
        Dim minor As String
        Dim DeB As Boolean
        Dim PrG As Boolean
        mayor = Val(Mid(MiVersion, 3, 3)) + 1
        minor = Mid(MiVersion, 1, 2) & Format(mayor, "000")
        DeB = False
        PrG = True
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", DeB, PrG)
        Depura("Actualizando versión " & MiVersion & " a " & minor & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & minor & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then
            On Error Resume Next
        End If
        ' I_CES is dropped first so it can be rebuilt over two columns. The new column gets NOT
        ' NULL DEFAULT 0, so existing rows receive 0 and the unique index can be created.
        ' Afterwards the same ARTCES may repeat once per CLICES value.
        If SqlServer Then
            DeB = False
            PrG = True
            Sql("ALTER TABLE CES DROP CONSTRAINT I_CES", "", DeB, PrG)

            DeB = False
            PrG = True
            Sql("ALTER TABLE CES ADD CLICES INTEGER NOT NULL DEFAULT 0", "", DeB, PrG)

            DeB = False
            PrG = True
            Sql("CREATE UNIQUE INDEX [I_CES] ON [CES]([ARTCES],[CLICES])", "", DeB, PrG)


        Else

            ' On the other engine the column is only added, nullable and without a default, and
            ' the existing index is left as it was.
            DeB = False
            PrG = True
            Sql("ALTER TABLE CES ADD CLICES INTEGER", "", DeB, PrG)
        End If
        MiVersion = minor
        DeB = False
        PrG = True
        Sql("UPDATE VERSION SET VER = '" & minor & "'", "", DeB, PrG)
        Abriendo.Text = "Nueva versión " & minor & " actualizada"
        Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Replaces ARAHIS outright: the table is dropped and recreated, so any rows it held are
    ''' discarded.
    ''' </summary>
    Sub Version_718_719()
        Dim mayor As Integer
        Dim minor As String
        Dim cSql As String
        Dim DeB As Boolean
        Dim PrG As Boolean
        mayor = Val(Mid(MiVersion, 3, 3)) + 1
        minor = Mid(MiVersion, 1, 2) & Format(mayor, "000")
        DeB = False
        PrG = True
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", DeB, PrG)
        Depura("Actualizando versión " & MiVersion & " a " & minor & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & minor & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then
            On Error Resume Next
        End If
        DeB = False
        PrG = True
        Sql(Arregla_Sql("DROP TABLE ARAHIS"), "", DeB, PrG)
        ' This definition already contains FECARAHIS, HORARAHIS, UPCAARAHIS and PMCAARAHIS, the
        ' columns the previous step added by ALTER.
        cSql = "CREATE TABLE ARAHIS(FECARAHIS DATE NOT NULL,HORARAHIS DECIMAL NOT NULL,ARTARAHIS VARCHAR(15) NOT NULL,ALMARAHIS INTEGER NOT NULL,LOTARAHIS VARCHAR(20) NOT NULL,ENTARAHIS DECIMAL NOT NULL,SALARAHIS DECIMAL NOT NULL,INIARAHIS DECIMAL NOT NULL,PESARAHIS DECIMAL NOT NULL,PEIARAHIS DECIMAL NOT NULL,UPCARAHIS DECIMAL NOT NULL,UPCAARAHIS DECIMAL NOT NULL,PMCAARAHIS DECIMAL NOT NULL,OBSARAHIS VARCHAR(40))"
        If Not SqlServer Then cSql = Replace(cSql, "DEFAULT (0)", "")
        cSql = Arregla_Sql(cSql)
        DeB = False
        PrG = True
        Sql(cSql, "", DeB, PrG)
        ' The key now leads with FECARAHIS and HORARAHIS. A given ARTARAHIS, ALMARAHIS and
        ' LOTARAHIS combination can therefore appear once per date and time value instead of once
        ' in total.
        If SqlServer Then
            DeB = False
            PrG = True
            Sql("ALTER TABLE [ARAHIS] WITH NOCHECK ADD CONSTRAINT [I_ARAHIS] PRIMARY KEY CLUSTERED ([FECARAHIS],[HORARAHIS],[ARTARAHIS],[ALMARAHIS],[LOTARAHIS]) ON [PRIMARY]", "", DeB, PrG)
        Else
            DeB = False
            PrG = True
            Sql("CREATE UNIQUE INDEX [I_ARAHIS] ON [ARAHIS]([FECARAHIS],[HORARAHIS],[ARTARAHIS],[ALMARAHIS],[LOTARAHIS])", "", DeB, PrG)
        End If
        MiVersion = minor
        DeB = False
        PrG = True
        Sql("UPDATE VERSION SET VER = '" & minor & "'", "", DeB, PrG)
        Abriendo.Text = "Nueva versión " & minor & " actualizada"
        Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Adds four NOT NULL columns to the ARAHIS table built in the previous step. The next step
    ''' drops and recreates that table with these columns in its definition.
    ''' </summary>
    Sub Version_717_718()
        Dim mayor As Integer
        Dim minor As String
        Dim DeB As Boolean
        Dim PrG As Boolean
        mayor = Val(Mid(MiVersion, 3, 3)) + 1
        minor = Mid(MiVersion, 1, 2) & Format(mayor, "000")
        DeB = False
        PrG = True
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", DeB, PrG)
        Depura("Actualizando versión " & MiVersion & " a " & minor & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & minor & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then
            On Error Resume Next
        End If
        DeB = False
        PrG = True
        ' Each column is added by its own statement. Under the Iniciando7 error mode, a failure on
        ' one does not prevent the others from being attempted.
        Sql(Arregla_Sql("ALTER TABLE ARAHIS ADD FECARAHIS DATE NOT NULL"), "", DeB, PrG)
        DeB = False
        PrG = True
        Sql(Arregla_Sql("ALTER TABLE ARAHIS ADD HORARAHIS DECIMAL NOT NULL"), "", DeB, PrG)
        DeB = False
        PrG = True
        Sql(Arregla_Sql("ALTER TABLE ARAHIS ADD UPCAARAHIS DECIMAL NOT NULL"), "", DeB, PrG)
        DeB = False
        PrG = True
        Sql(Arregla_Sql("ALTER TABLE ARAHIS ADD PMCAARAHIS DECIMAL NOT NULL"), "", DeB, PrG)
        MiVersion = minor
        DeB = False
        PrG = True
        Sql("UPDATE VERSION SET VER = '" & minor & "'", "", DeB, PrG)
        Abriendo.Text = "Nueva versión " & minor & " actualizada"
        Application.DoEvents()
        Exit Sub
    End Sub
    ''' <summary>
    ''' Creates the first form of ARAHIS.
    ''' </summary>
    Sub Version_716_717()
        Dim mayor As Integer
        Dim minor As String
        Dim cSql As String
        Dim DeB As Boolean
        Dim PrG As Boolean
        mayor = Val(Mid(MiVersion, 3, 3)) + 1
        minor = Mid(MiVersion, 1, 2) & Format(mayor, "000")
        DeB = False
        PrG = True
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", DeB, PrG)
        Depura("Actualizando versión " & MiVersion & " a " & minor & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & minor & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then
            On Error Resume Next
        End If
        ' In this form each row is unique on ARTARAHIS, ALMARAHIS and LOTARAHIS. OBSARAHIS is the
        ' only nullable column.
        cSql = "CREATE TABLE ARAHIS(ARTARAHIS VARCHAR(15) NOT NULL,ALMARAHIS INTEGER NOT NULL,LOTARAHIS VARCHAR(20) NOT NULL,ENTARAHIS DECIMAL NOT NULL,SALARAHIS DECIMAL NOT NULL,INIARAHIS DECIMAL NOT NULL,PESARAHIS DECIMAL NOT NULL,PEIARAHIS DECIMAL NOT NULL,UPCARAHIS DECIMAL NOT NULL,OBSARAHIS VARCHAR(40))"
        If Not SqlServer Then cSql = Replace(cSql, "DEFAULT (0)", "")
        cSql = Arregla_Sql(cSql)
        DeB = False
        PrG = True
        Sql(cSql, "", DeB, PrG)
        ' Both branches build I_ARAHIS over the same three columns, as a clustered primary key on
        ' SQL Server and as a unique index elsewhere.
        If SqlServer Then
            DeB = False
            PrG = True
            Sql("ALTER TABLE [ARAHIS] WITH NOCHECK ADD CONSTRAINT [I_ARAHIS] PRIMARY KEY CLUSTERED ([ARTARAHIS],[ALMARAHIS],[LOTARAHIS]) ON [PRIMARY]", "", DeB, PrG)
        Else
            DeB = False
            PrG = True
            Sql("CREATE UNIQUE INDEX [I_ARAHIS] ON [ARAHIS]([ARTARAHIS],[ALMARAHIS],[LOTARAHIS])", "", DeB, PrG)
        End If
        MiVersion = minor
        DeB = False
        PrG = True
        Sql("UPDATE VERSION SET VER = '" & minor & "'", "", DeB, PrG)
        Abriendo.Text = "Nueva versión " & minor & " actualizada"
        Application.DoEvents()
        Exit Sub
    End Sub
    ''' <summary>
    ''' Changes GAS01NOM and GAS11NOM on NOM to CHAR(10). On SQL Server it first removes constraints
    ''' that reference those names.
    ''' </summary>
    Sub Version_715_716()
        Dim mayor As Integer
        Dim minor As String
        Dim cSql As String
        Dim dsA As DataSet
        Dim DeB As Boolean
        Dim PrG As Boolean
        mayor = Val(Mid(MiVersion, 3, 3)) + 1
        minor = Mid(MiVersion, 1, 2) & Format(mayor, "000")
        DeB = False
        PrG = True
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", DeB, PrG)
        Depura("Actualizando versión " & MiVersion & " a " & minor & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & minor & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then
            On Error Resume Next
        End If
        ' On SQL Server a column cannot be altered while a constraint depends on it. The
        ' constraint names are therefore looked up in SYSOBJECTS by matching the column name in
        ' the constraint name, not written out.
        If SqlServer Then
            cSql = "SELECT NAME FROM SYSOBJECTS WHERE PARENT_OBJ = OBJECT_ID('NOM') AND NAME LIKE '%GAS01NOM%'"
            DeB = False
            PrG = False
            ' Sel is called here with PrG set to False, unlike the Sql calls around it.
            dsA = Sel(cSql, "", "", False, DeB, "", "", PrG)
            ' Only the first matching constraint is dropped. When none matches, the ALTER COLUMN
            ' below runs without a drop.
            If dsA.Tables(0).Rows.Count > 0 Then
                DeB = False
                PrG = True
                Sql("ALTER TABLE NOM DROP CONSTRAINT " & dsA.Tables(0).Rows(0)(0), "", DeB, PrG)
            End If
            cSql = "SELECT NAME FROM SYSOBJECTS WHERE PARENT_OBJ = OBJECT_ID('NOM') AND NAME LIKE '%GAS11NOM%'"
            DeB = False
            PrG = False
            dsA = Sel(cSql, "", "", False, DeB, "", "", PrG)
            If dsA.Tables(0).Rows.Count > 0 Then
                DeB = False
                PrG = True
                Sql("ALTER TABLE NOM DROP CONSTRAINT " & dsA.Tables(0).Rows(0)(0), "", DeB, PrG)
            End If
        End If

        ' Both columns are altered on every engine. Only the constraint cleanup above is SQL
        ' Server specific.
        cSql = Arregla_Sql("ALTER TABLE NOM ALTER COLUMN GAS01NOM CHAR(10)")
        DeB = False
        PrG = True
        Sql(cSql, "", DeB, PrG)

        cSql = Arregla_Sql("ALTER TABLE NOM ALTER COLUMN GAS11NOM CHAR(10)")
        DeB = False
        PrG = True
        Sql(cSql, "", DeB, PrG)
        MiVersion = minor
        DeB = False
        PrG = True
        Sql("UPDATE VERSION SET VER = '" & minor & "'", "", DeB, PrG)
        Abriendo.Text = "Nueva versión " & minor & " actualizada"
        Application.DoEvents()
        Exit Sub
    End Sub
    ''' <summary>
    ''' Adds the integer columns CLIETX and DIEETX to ETX, one statement each.
    ''' </summary>
    Sub Version_714_715()
        Dim mayor As Integer
        Dim minor As String
        Dim cSql As String
        Dim DeB As Boolean
        Dim PrG As Boolean
        mayor = Val(Mid(MiVersion, 3, 3)) + 1
        minor = Mid(MiVersion, 1, 2) & Format(mayor, "000")
        DeB = False
        PrG = True
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", DeB, PrG)
        Depura("Actualizando versión " & MiVersion & " a " & minor & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & minor & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then
            On Error Resume Next
        End If
        cSql = Arregla_Sql("ALTER TABLE ETX ADD CLIETX INTEGER")
        DeB = False
        PrG = True
        Sql(cSql, "", DeB, PrG)

        cSql = Arregla_Sql("ALTER TABLE ETX ADD DIEETX INTEGER")
        DeB = False
        PrG = True
        Sql(cSql, "", DeB, PrG)
        MiVersion = minor
        DeB = False
        PrG = True
        Sql("UPDATE VERSION SET VER = '" & minor & "'", "", DeB, PrG)
        Abriendo.Text = "Nueva versión " & minor & " actualizada"
        Application.DoEvents()
        Exit Sub
    End Sub
    ''' <summary>
    ''' Adds IVADT2ART as CHAR(1) and IVADP2ART as DECIMAL to ART. These sit alongside the IVADTART
    ''' and IVADPART columns from the previous step.
    ''' </summary>
    Sub Version_713_714()
        Dim mayor As Integer
        Dim minor As String
        Dim cSql As String
        Dim DeB As Boolean
        Dim PrG As Boolean
        mayor = Val(Mid(MiVersion, 3, 3)) + 1
        minor = Mid(MiVersion, 1, 2) & Format(mayor, "000")
        DeB = False
        PrG = True
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", DeB, PrG)
        Depura("Actualizando versión " & MiVersion & " a " & minor & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & minor & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then
            On Error Resume Next
        End If
        cSql = Arregla_Sql("ALTER TABLE ART ADD IVADT2ART CHAR(1)")
        DeB = False
        PrG = True
        Sql(cSql, "", DeB, PrG)

        cSql = Arregla_Sql("ALTER TABLE ART ADD IVADP2ART DECIMAL")
        DeB = False
        PrG = True
        Sql(cSql, "", DeB, PrG)
        MiVersion = minor
        DeB = False
        PrG = True
        Sql("UPDATE VERSION SET VER = '" & minor & "'", "", DeB, PrG)
        Abriendo.Text = "Nueva versión " & minor & " actualizada"
        Application.DoEvents()
        Exit Sub
    End Sub
    ''' <summary>
    ''' Adds IVADTART as CHAR(1) and IVADPART as DECIMAL to ART. This is the earliest step in this
    ''' group, taking the version that ends in 712 to the one ending in 713.
    ''' </summary>
    Sub Version_712_713()
        Dim mayor As Integer
        Dim minor As String
        Dim cSql As String
        Dim DeB As Boolean
        Dim PrG As Boolean
        mayor = Val(Mid(MiVersion, 3, 3)) + 1
        minor = Mid(MiVersion, 1, 2) & Format(mayor, "000")
        DeB = False
        PrG = True
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", DeB, PrG)
        Depura("Actualizando versión " & MiVersion & " a " & minor & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & minor & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then
            On Error Resume Next
        End If
        cSql = Arregla_Sql("ALTER TABLE ART ADD IVADTART CHAR(1)")
        DeB = False
        PrG = True
        Sql(cSql, "", DeB, PrG)
        cSql = Arregla_Sql("ALTER TABLE ART ADD IVADPART DECIMAL")
        DeB = False
        PrG = True
        Sql(cSql, "", DeB, PrG)
        MiVersion = minor
        DeB = False
        PrG = True
        Sql("UPDATE VERSION SET VER = '" & minor & "'", "", DeB, PrG)
        Abriendo.Text = "Nueva versión " & minor & " actualizada"
        Application.DoEvents()
        Exit Sub
    End Sub
#End Region
End Class
