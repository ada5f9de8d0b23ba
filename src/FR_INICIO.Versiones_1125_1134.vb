' Upgrades the database schema one version step at a time, with one method per step, and records
' progress in the VERSION table. Every method follows the same sequence. It derives the next
' version string from the shared field MiVersion and marks VERSION with an 'X' prefix. It then
' updates the progress label, runs its DDL through Sql, and stores the new version in both
' MiVersion and VERSION. Each step reads MiVersion as it finds it and never checks it against its
' own name, so a step must run only when the stored version matches the step's starting version.
Partial Public Class FR_INICIO
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Creates the DMCH table, keyed by number, line, type and document in that order.
    ''' </summary>
    Sub Version_1133_1134()
        Dim MiNewVer As String
        Dim MiVConta As Integer
        ' The four characters from position 3 are read as the counter and incremented; for
        ' example, a value such as "AB1133" gives Val("1133") + 1 = 1134.
        MiVConta = Val(Mid(MiVersion, 3, 4)) + 1
        ' The first two characters are kept and the counter is padded to four digits, so "AB1133"
        ' becomes "AB1134". A counter of 10000 or more would print five digits.
        MiNewVer = Mid(MiVersion, 1, 2) & Format(MiVConta, "0000")
        ' The 'X' prefix stays in VERSION until the final update at the end of the method
        ' succeeds. If an error stops the method partway, the stored version still carries the
        ' mark.
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & MiNewVer & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiNewVer & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        ' With Iniciando7 set, a failing statement is skipped and the method goes on, including
        ' the final version write. Otherwise an error raised by Sql ends the method before the
        ' version is advanced.
        If Iniciando7 Then
            On Error Resume Next
        End If

        ' Only the CREATE and ALTER ADD statements go through Arregla_Sql. The key and index
        ' statements below are sent as written.
        Sql(Arregla_Sql("CREATE TABLE DMCH ( DOCDMCH CHAR(3) NOT NULL ,  TIPDMCH CHAR(1) NOT NULL ,  NUMDMCH INTEGER NOT NULL ,  LINDMCH INTEGER NOT NULL ,  CODDMCH VARCHAR(15) NOT NULL ,  LOTDMCH VARCHAR(20) NOT NULL ,  OPCDMCH CHAR(1) NOT NULL ,  CAJDMCH INTEGER NOT NULL ,  HORDMCH DECIMAL NOT NULL )"), "", False, True)

        ' On SQL Server the key becomes a clustered primary key. On other engines a unique index
        ' on the same columns gives the same uniqueness.
        If SqlServer Then
            Sql("ALTER TABLE [DMCH] WITH NOCHECK ADD CONSTRAINT [I_DMCH] PRIMARY KEY CLUSTERED ([NUMDMCH],[LINDMCH],[TIPDMCH],[DOCDMCH]) ON [PRIMARY]", "", False, True)
        Else
            Sql("CREATE UNIQUE INDEX [I_DMCH] ON [DMCH]([NUMDMCH],[LINDMCH],[TIPDMCH],[DOCDMCH])", "", False, True)
        End If

        ' MiVersion is updated in memory before VERSION is written, so a later step reads the new
        ' value even if this write fails under Resume Next.
        MiVersion = MiNewVer
        ' The plain version without 'X' replaces the in-progress mark and signals that the step
        ' finished.
        Sql("UPDATE VERSION SET VER = '" & MiNewVer & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & MiNewVer & " actualizada"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Rebuilds CINCAJ with a CHAR(12) code key in place of the integer key from step 1127→1128,
    ''' and links DPCPREP to it.
    ''' </summary>
    Sub Version_1132_1133()
        Dim MiNewVer As String
        Dim MiVConta As Integer
        MiVConta = Val(Mid(MiVersion, 3, 4)) + 1
        MiNewVer = Mid(MiVersion, 1, 2) & Format(MiVConta, "0000")
        ' Registro de las correcciones
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & MiNewVer & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiNewVer & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then
            On Error Resume Next
        End If

        ' Dropping the table discards every existing CINCAJ row. The new layout starts empty.
        Sql("DROP TABLE CINCAJ", "", False, True)
        Sql(Arregla_Sql("CREATE TABLE CINCAJ ( CODCINCAJ CHAR(12) NOT NULL ,  ENTCINCAJ CHAR(02) NOT NULL ,  SALCINCAJ CHAR(02) NOT NULL ,  PEDCINCAJ INTEGER NOT NULL ,  CAJCINCAJ INTEGER NOT NULL ,  FECCINCAJ DATE NOT NULL ,  HORCINCAJ DECIMAL NOT NULL ,  USUCINCAJ CHAR(10) NOT NULL ,  ESTCINCAJ CHAR(01) NOT NULL )"), "", False, True)

        If SqlServer Then
            Sql("ALTER TABLE [CINCAJ] WITH NOCHECK ADD CONSTRAINT [I_CINCAJ] PRIMARY KEY CLUSTERED ([CODCINCAJ]) ON [PRIMARY]", "", False, True)
        Else
            Sql("CREATE UNIQUE INDEX [I_CINCAJ] ON [CINCAJ]([CODCINCAJ])", "", False, True)
        End If

        ' The new DPCPREP column is CHAR(12), the same width as CODCINCAJ, so it can hold a box
        ' code.
        Sql(Arregla_Sql("ALTER TABLE DPCPREP ADD CINDPCPREP CHAR(12)"), "", False, True)
        ' Version8.Views is called after the table changes, so any views it builds see the new
        ' columns.
        Version8.Views()

        MiVersion = MiNewVer
        Sql("UPDATE VERSION SET VER = '" & MiNewVer & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & MiNewVer & " actualizada"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Defines the view VI_LOTES_DIAS, which lists each article, lot, date and warehouse
    ''' combination found in VI_XEYS entries or in DPCPREP.
    ''' </summary>
    Sub Version_1131_1132()
        Dim MiNewVer As String
        Dim MiVConta As Integer
        MiVConta = Val(Mid(MiVersion, 3, 4)) + 1
        MiNewVer = Mid(MiVersion, 1, 2) & Format(MiVConta, "0000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & MiNewVer & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiNewVer & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then
            On Error Resume Next
        End If

        Dim MiV2 As String = "VI_LOTES_DIAS"

        ' The view is dropped first so the CREATE can be rerun. The existence check uses the SQL
        ' Server SYSOBJECTS catalog with type 'V' for views.
        Sql("IF EXISTS (SELECT NAME FROM SYSOBJECTS WHERE NAME = '" & MiV2 & "' AND TYPE = 'V') DROP VIEW " & MiV2, "", False, True)
        ' CREATE VIEW must be the first statement of its batch on SQL Server, so it is sent in its
        ' own call. UNION ALL merges both sources, and the outer DISTINCT removes duplicates. A
        ' lot present in both VI_XEYS with EOR = 'E' and DPCPREP therefore appears only once.
        Sql("CREATE VIEW " & MiV2 & " AS SELECT DISTINCT ARTICULO, LOTE, FECHA, ALMACEN FROM " &
            " (SELECT ARTICULO, LOTE, FECHA, ALMACEN FROM VI_XEYS WHERE EOR = 'E' " &
            " UNION ALL " &
            " SELECT ARTDPCPREP AS ARTICULO, LOTDPCPREP AS LOTE, FECDPCPREP AS FECHA, ALMDPCPREP AS ALMACEN FROM DPCPREP) X " &
            " ", "", False, True)

        MiVersion = MiNewVer
        Sql("UPDATE VERSION SET VER = '" & MiNewVer & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & MiNewVer & " actualizada"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Runs no DDL and only advances the version counter and VERSION, keeping the step numbering
    ''' continuous.
    ''' </summary>
    Sub Version_1130_1131()
        Dim MiNewVer As String
        Dim MiVConta As Integer
        MiVConta = Val(Mid(MiVersion, 3, 4)) + 1
        MiNewVer = Mid(MiVersion, 1, 2) & Format(MiVConta, "0000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & MiNewVer & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiNewVer & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then
            On Error Resume Next
        End If

        MiVersion = MiNewVer
        Sql("UPDATE VERSION SET VER = '" & MiNewVer & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & MiNewVer & " actualizada"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Replaces the PMC table from step 1128→1129 with a new layout keyed by date, warehouse and
    ''' article.
    ''' </summary>
    Sub Version_1129_1130()
        Dim MiNewVer As String
        Dim MiVConta As Integer
        MiVConta = Val(Mid(MiVersion, 3, 4)) + 1
        MiNewVer = Mid(MiVersion, 1, 2) & Format(MiVConta, "0000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & MiNewVer & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiNewVer & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then
            On Error Resume Next
        End If

        ' The drop removes the PMC created one step earlier, along with any rows it held.
        Sql("DROP TABLE PMC", "", False, True)
        ' DECIMAL(19,6) keeps six decimal places for the stored value. The plain DECIMAL columns
        ' elsewhere use the engine's default precision.
        Sql(Arregla_Sql("CREATE TABLE PMC ( FECPMC DATE NOT NULL ,  ALMPMC INTEGER NOT NULL ,  ARTPMC VARCHAR(15) NOT NULL ,  PMCPMC DECIMAL(19,6) NOT NULL  )"), "", False, True)

        If SqlServer Then
            Sql("ALTER TABLE [PMC] WITH NOCHECK ADD CONSTRAINT [I_PMC] PRIMARY KEY CLUSTERED ([FECPMC],[ALMPMC],[ARTPMC]) ON [PRIMARY]", "", False, True)
        Else
            Sql("CREATE UNIQUE INDEX [I_PMC] ON [PMC]([FECPMC],[ALMPMC],[ARTPMC])", "", False, True)
        End If

        MiVersion = MiNewVer
        Sql("UPDATE VERSION SET VER = '" & MiNewVer & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & MiNewVer & " actualizada"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Creates PMC with a numbered-line layout, where the number plus line is unique. Step
    ''' 1129→1130 drops and redefines this table.
    ''' </summary>
    Sub Version_1128_1129()
        Dim MiNewVer As String
        Dim MiVConta As Integer
        MiVConta = Val(Mid(MiVersion, 3, 4)) + 1
        MiNewVer = Mid(MiVersion, 1, 2) & Format(MiVConta, "0000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & MiNewVer & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiNewVer & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then
            On Error Resume Next
        End If

        ' DESPMC and OBSPMC are the only columns that allow NULL, so an insert can leave them out.
        Sql(Arregla_Sql("CREATE TABLE PMC ( FECPMC DATE NOT NULL ,  NUMPMC INTEGER NOT NULL ,  LINPMC INTEGER NOT NULL ,  HORPMC DECIMAL NOT NULL ,  USUPMC CHAR(10) NOT NULL ,  CPTPMC CHAR(02) NOT NULL ,  DESPMC VARCHAR(65) ,  OBSPMC VARCHAR(100) )"), "", False, True)

        If SqlServer Then
            Sql("ALTER TABLE [PMC] WITH NOCHECK ADD CONSTRAINT [I_PMC] PRIMARY KEY CLUSTERED ([NUMPMC],[LINPMC]) ON [PRIMARY]", "", False, True)
        Else
            Sql("CREATE UNIQUE INDEX [I_PMC] ON [PMC]([NUMPMC],[LINPMC])", "", False, True)
        End If

        MiVersion = MiNewVer
        Sql("UPDATE VERSION SET VER = '" & MiNewVer & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & MiNewVer & " actualizada"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Creates CINCAJ with an integer key and CINSAL keyed by a two-character code. Step 1132→1133
    ''' later rebuilds CINCAJ.
    ''' </summary>
    Sub Version_1127_1128()
        Dim MiNewVer As String
        Dim MiVConta As Integer
        MiVConta = Val(Mid(MiVersion, 3, 4)) + 1
        MiNewVer = Mid(MiVersion, 1, 2) & Format(MiVConta, "0000")
        ' Registro de las correcciones
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & MiNewVer & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiNewVer & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then
            On Error Resume Next
        End If

        ' ENTCINCAJ and SALCINCAJ are CHAR(02), the same width as SALCINSAL in the table created
        ' below.
        Sql(Arregla_Sql("CREATE TABLE CINCAJ ( NUMCINCAJ INTEGER NOT NULL ,  ENTCINCAJ CHAR(02) NOT NULL ,  SALCINCAJ CHAR(02) NOT NULL ,  PEDCINCAJ INTEGER NOT NULL ,  CAJCINCAJ INTEGER NOT NULL ,  FECCINCAJ DATE NOT NULL ,  HORCINCAJ DECIMAL NOT NULL ,  USUCINCAJ CHAR(10) NOT NULL ,  ESTCINCAJ CHAR(01) NOT NULL )"), "", False, True)

        If SqlServer Then
            Sql("ALTER TABLE [CINCAJ] WITH NOCHECK ADD CONSTRAINT [I_CINCAJ] PRIMARY KEY CLUSTERED ([NUMCINCAJ]) ON [PRIMARY]", "", False, True)
        Else
            Sql("CREATE UNIQUE INDEX [I_CINCAJ] ON [CINCAJ]([NUMCINCAJ])", "", False, True)
        End If

        ' CINSAL holds one row per SALCINSAL value, and the unique key below enforces that.
        Sql(Arregla_Sql("CREATE TABLE CINSAL ( SALCINSAL CHAR(02) NOT NULL ,  ESTCINSAL CHAR(01) NOT NULL )"), "", False, True)

        If SqlServer Then
            Sql("ALTER TABLE [CINSAL] WITH NOCHECK ADD CONSTRAINT [I_CINSAL] PRIMARY KEY CLUSTERED ([SALCINSAL]) ON [PRIMARY]", "", False, True)
        Else
            Sql("CREATE UNIQUE INDEX [I_CINSAL] ON [CINSAL]([SALCINSAL])", "", False, True)
        End If

        MiVersion = MiNewVer
        Sql("UPDATE VERSION SET VER = '" & MiNewVer & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & MiNewVer & " actualizada"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Creates HPAR, whose columns match the first PMC layout with the HPAR suffix, keyed by number
    ''' and line.
    ''' </summary>
    Sub Version_1126_1127()
        Dim MiNewVer As String
        Dim MiVConta As Integer
        MiVConta = Val(Mid(MiVersion, 3, 4)) + 1
        MiNewVer = Mid(MiVersion, 1, 2) & Format(MiVConta, "0000")
        ' Registro de las correcciones
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & MiNewVer & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiNewVer & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then
            On Error Resume Next
        End If

        ' DESHPAR and OBSHPAR are the only nullable columns.
        Sql(Arregla_Sql("CREATE TABLE HPAR ( NUMHPAR INTEGER NOT NULL ,  LINHPAR INTEGER NOT NULL ,  FECHPAR DATE NOT NULL ,  HORHPAR DECIMAL NOT NULL ,  USUHPAR CHAR(10) NOT NULL ,  CPTHPAR CHAR(02) NOT NULL ,  DESHPAR VARCHAR(65) ,  OBSHPAR VARCHAR(100) )"), "", False, True)

        If SqlServer Then
            Sql("ALTER TABLE [HPAR] WITH NOCHECK ADD CONSTRAINT [I_HPAR] PRIMARY KEY CLUSTERED ([NUMHPAR],[LINHPAR]) ON [PRIMARY]", "", False, True)
        Else
            Sql("CREATE UNIQUE INDEX [I_HPAR] ON [HPAR]([NUMHPAR],[LINHPAR])", "", False, True)
        End If

        MiVersion = MiNewVer
        Sql("UPDATE VERSION SET VER = '" & MiNewVer & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & MiNewVer & " actualizada"
        Application.DoEvents()
    End Sub

    Sub Version_1125_1126()
        Dim MiNewVer As String
        Dim MiVConta As Integer
        MiVConta = Val(Mid(MiVersion, 3, 4)) + 1
        MiNewVer = Mid(MiVersion, 1, 2) & Format(MiVConta, "0000")
        ' Registro de las correcciones
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'", "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & MiNewVer & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiNewVer & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 Then
            On Error Resume Next
        End If

        ' Each column is added in its own statement. Under Resume Next, one column that fails,
        ' such as one that already exists, does not stop the others from being added.
        Sql(Arregla_Sql("ALTER TABLE POR ADD TR1DPOR DECIMAL"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE POR ADD TR1HPOR DECIMAL"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE POR ADD TR1IPOR DECIMAL"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE POR ADD TR2DPOR DECIMAL"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE POR ADD TR2HPOR DECIMAL"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE POR ADD TR2IPOR DECIMAL"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE POR ADD TR3DPOR DECIMAL"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE POR ADD TR3HPOR DECIMAL"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE POR ADD TR3IPOR DECIMAL"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE POR ADD TR4DPOR DECIMAL"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE POR ADD TR4HPOR DECIMAL"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE POR ADD TR4IPOR DECIMAL"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE POR ADD TR5DPOR DECIMAL"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE POR ADD TR5HPOR DECIMAL"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE POR ADD TR5IPOR DECIMAL"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE POR ADD TR6DPOR DECIMAL"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE POR ADD TR6HPOR DECIMAL"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE POR ADD TR6IPOR DECIMAL"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE POR ADD TR7DPOR DECIMAL"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE POR ADD TR7HPOR DECIMAL"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE POR ADD TR7IPOR DECIMAL"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE POR ADD TR8DPOR DECIMAL"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE POR ADD TR8HPOR DECIMAL"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE POR ADD TR8IPOR DECIMAL"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE POR ADD TR9DPOR DECIMAL"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE POR ADD TR9HPOR DECIMAL"), "", False, True)
        Sql(Arregla_Sql("ALTER TABLE POR ADD TR9IPOR DECIMAL"), "", False, True)

        MiVersion = MiNewVer
        Sql("UPDATE VERSION SET VER = '" & MiNewVer & "'", "", False, True)
        Abriendo.Text = "Nueva versión " & MiNewVer & " actualizada"
        Application.DoEvents()
    End Sub

End Class
