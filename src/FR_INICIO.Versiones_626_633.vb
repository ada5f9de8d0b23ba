' Upgrades a database schema one version step at a time, from 626 through 633, with one method per
' step. Each method derives the next version from the shared MiVersion and marks the VERSION table
' with an X-prefixed copy of the current version. It then runs its DDL and data changes through
' Arregla_Sql and Datos.Sql, and finally stores the new version in both MiVersion and VERSION
' while reporting progress in the Abriendo label. Each step reads MiVersion as its starting point,
' and some steps change objects made by earlier ones, such as ARTCCO, so they are meant to run in
' ascending order. Branches on SqlServer choose engine-specific syntax for keys and defaults.
Partial Public Class FR_INICIO
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Adds the integer columns ALICLA and ALFCLA to CLA. On SQL Server they are NOT NULL with
    ''' default 0; on the other engine they are added nullable with no default.
    ''' </summary>
    Sub Version_632_633()
        Dim NewVersion As String
        Dim Lo As Integer
        Dim sql1 As String
        Dim sql As String
        Dim Ign As Boolean
        Dim mos As Boolean

        ' Characters 3 to 5 of MiVersion hold the step number, and Val reads their leading digits
        ' before one is added. For "06632", Mid gives "632" and Lo becomes 633.
        Lo = Val(Mid(MiVersion, 3, 3)) + 1
        ' The first two characters are kept and the number is zero-padded to three digits. So
        ' "06632" becomes "06633" and "06099" becomes "06100"; a value of 1000 or more would give
        ' a longer string.
        NewVersion = Mid(MiVersion, 1, 2) & Format(Lo, "000")

        ' While the step runs, VER holds the current version prefixed with X. It changes to
        ' NewVersion only at the end, so a step that stops partway leaves the X marker in place.
        Datos.Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")

        Depura("Actualizando versión " & MiVersion & " a " & NewVersion & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NewVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        ' DoEvents lets the label text and wait cursor repaint before the slow schema statements
        ' begin.
        Application.DoEvents()

        ' Errors are skipped only when Iniciando7 is set. Otherwise any error raised below leaves
        ' the method before MiVersion and VER are advanced.
        If Iniciando7 Then On Error Resume Next

        If SqlServer Then
            sql = "ALTER TABLE CLA ADD ALICLA INT NOT NULL DEFAULT 0"
            sql1 = Arregla_Sql(sql)
            Datos.Sql(sql1,, False, True)
            sql = "ALTER TABLE CLA ADD ALFCLA INT NOT NULL DEFAULT 0"
            sql1 = Arregla_Sql(sql)
            Datos.Sql(sql1)
        Else
            ' With no defaults on this engine, this step writes no value into ALICLA or ALFCLA for
            ' existing CLA rows.
            sql = "ALTER TABLE CLA ADD ALICLA INT"
            sql1 = Arregla_Sql(sql)
            Datos.Sql(sql1,, False, True)
            sql = "ALTER TABLE CLA ADD ALFCLA INT"
            sql1 = Arregla_Sql(sql)
            Datos.Sql(sql1, , False, True)
        End If

        ' MiVersion is advanced here so that the next step method computes its own version from
        ' this one.
        MiVersion = NewVersion

        ' Writing the new version without the X prefix marks the step as finished in the database.
        Datos.Sql("UPDATE VERSION SET VER = '" & NewVersion & "'", , False, True)

        Abriendo.Text = "Nueva versión " & NewVersion & " actualizada"
        Application.DoEvents()

    End Sub


    ''' <summary>
    ''' Creates table DCOR keyed on CCODCOR, FASDCOR and LINDCOR. Adds the VARCHAR(20) columns
    ''' CNAECLI and CNAEPRO to CLI and PRO, and the one-character IOCDVCCO column to DVCCO.
    ''' </summary>
    Sub Version_631_632()
        Dim NewVersion As String
        Dim Lo As Integer
        Dim sql1 As String
        Dim sql As String
        Dim Ign As Boolean
        Dim mos As Boolean

        Lo = Val(Mid(MiVersion, 3, 3)) + 1
        NewVersion = Mid(MiVersion, 1, 2) & Format(Lo, "000")

        Datos.Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")

        Depura("Actualizando versión " & MiVersion & " a " & NewVersion & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NewVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then On Error Resume Next

        ' Every DCOR column is NOT NULL, which a SQL Server primary key over the first three
        ' columns requires.
        sql = "CREATE TABLE DCOR ( CCODCOR CHAR(8) NOT NULL, FASDCOR CHAR(5) NOT NULL, LINDCOR INT NOT NULL, PORDCOR DECIMAL NOT NULL, SIOCDCOR CHAR(1) NOT NULL, RIOCDCOR CHAR(1) NOT NULL, CCODESDCOR CHAR(8) NOT NULL, FASDESDCOR CHAR(5) NOT NULL )"
        sql1 = Arregla_Sql(sql)
        Datos.Sql(sql1,, False, True)

        ' SQL Server gets a clustered primary key constraint, while the other engine gets a unique
        ' index with the same name I_DCOR over the same three columns. Either way, each key
        ' combination can appear in only one row.
        If SqlServer Then
            sql = "ALTER TABLE [DCOR] WITH NOCHECK ADD CONSTRAINT [I_DCOR] PRIMARY KEY CLUSTERED ([CCODCOR],[FASDCOR],[LINDCOR]) ON [PRIMARY]"
            Datos.Sql(sql,, False, True)
        Else
            sql = "CREATE UNIQUE INDEX [I_DCOR] ON [DCOR]([CCODCOR],[FASDCOR],[LINDCOR])"
            Datos.Sql(sql, , False, True)
        End If

        sql = "ALTER TABLE CLI ADD CNAECLI VARCHAR(20)"
        sql1 = Arregla_Sql(sql)
        Datos.Sql(sql1)

        sql = "ALTER TABLE PRO ADD CNAEPRO VARCHAR(20)"
        sql1 = Arregla_Sql(sql)
        Datos.Sql(sql1, , False, True)

        ' Only the SQL Server branch gives existing rows the default 'C'. The other branch adds
        ' the column without a default.
        If SqlServer Then
            sql = "ALTER TABLE DVCCO ADD IOCDVCCO CHAR(1) NOT NULL DEFAULT 'C'"
            sql1 = Arregla_Sql(sql)
            Datos.Sql(sql1)
        Else
            sql = "ALTER TABLE DVCCO ADD IOCDVCCO CHAR(1)"
            sql1 = Arregla_Sql(sql)
            Datos.Sql(sql1,, False, True)
        End If
        ' Runs after the column exists on both engines and sets 'I' where FASDVCCO starts with 7.
        ' For example, a row with '7A' becomes 'I', while a row with '3A' keeps 'C' on SQL Server.
        Datos.Sql("UPDATE DVCCO SET IOCDVCCO = 'I' WHERE FASDVCCO LIKE '7%'")

        MiVersion = NewVersion

        Datos.Sql("UPDATE VERSION SET VER = '" & NewVersion & "'", , False, True)

        Abriendo.Text = "Nueva versión " & NewVersion & " actualizada"
        Application.DoEvents()

    End Sub


    ''' <summary>
    ''' Creates eight lookup tables: SERCRC, SERCPC, SERCAC, SERCFC, SERCRP, SERCPP, SERCAP and
    ''' SERCFP. Each has a three-character code and a 50-character name and is keyed on the code;
    ''' the step then adds the SERIEDOC parameter.
    ''' </summary>
    Sub Version_630_631()
        Dim NewVersion As String
        Dim Lo As Integer
        Dim sql1 As String
        Dim sql As String
        Dim Ign As Boolean
        Dim mos As Boolean

        Lo = Val(Mid(MiVersion, 3, 3)) + 1
        NewVersion = Mid(MiVersion, 1, 2) & Format(Lo, "000")

        Datos.Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")

        Depura("Actualizando versión " & MiVersion & " a " & NewVersion & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NewVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then On Error Resume Next

        ' The code column is NOT NULL so it can carry the key added next. Each table is created
        ' before its key, because the constraint or index needs the table to exist.
        sql = "CREATE TABLE SERCRC ( CODSERCRC CHAR(3) NOT NULL , " & _
                                  " NOMSERCRC CHAR(50) )"
        sql1 = Arregla_Sql(sql)
        Datos.Sql(sql1,, False, True)

        ' The same engine split repeats for every table: a clustered primary key on SQL Server, or
        ' a unique index with the same I_ name elsewhere.
        If SqlServer Then
            sql = "ALTER TABLE [SERCRC] WITH NOCHECK ADD CONSTRAINT [I_SERCRC] PRIMARY KEY CLUSTERED ([CODSERCRC]) ON [PRIMARY]"
            Datos.Sql(sql,, False, True)
        Else
            sql = "CREATE UNIQUE INDEX [I_SERCRC] ON [SERCRC]([CODSERCRC])"
            Datos.Sql(sql, , False, True)
        End If

        sql = "CREATE TABLE SERCPC ( CODSERCPC CHAR(3) NOT NULL , " & _
                                  " NOMSERCPC CHAR(50) )"
        sql1 = Arregla_Sql(sql)
        Datos.Sql(sql1,, False, True)

        If SqlServer Then
            sql = "ALTER TABLE [SERCPC] WITH NOCHECK ADD CONSTRAINT [I_SERCPC] PRIMARY KEY CLUSTERED ([CODSERCPC]) ON [PRIMARY]"
            Datos.Sql(sql,, False, True)
        Else
            sql = "CREATE UNIQUE INDEX [I_SERCPC] ON [SERCPC]([CODSERCPC])"
            Datos.Sql(sql,, False, True)
        End If

        sql = "CREATE TABLE SERCAC ( CODSERCAC CHAR(3) NOT NULL , " & _
                                  " NOMSERCAC CHAR(50) )"
        sql1 = Arregla_Sql(sql)
        Datos.Sql(sql1, , False, True)

        If SqlServer Then
            sql = "ALTER TABLE [SERCAC] WITH NOCHECK ADD CONSTRAINT [I_SERCAC] PRIMARY KEY CLUSTERED ([CODSERCAC]) ON [PRIMARY]"
            Datos.Sql(sql,, False, True)
        Else
            sql = "CREATE UNIQUE INDEX [I_SERCAC] ON [SERCAC]([CODSERCAC])"
            Datos.Sql(sql, , False, True)
        End If

        sql = "CREATE TABLE SERCFC ( CODSERCFC CHAR(3) NOT NULL , " & _
                                  " NOMSERCFC CHAR(50) )"
        sql1 = Arregla_Sql(sql)
        Datos.Sql(sql1,, False, True)

        If SqlServer Then
            sql = "ALTER TABLE [SERCFC] WITH NOCHECK ADD CONSTRAINT [I_SERCFC] PRIMARY KEY CLUSTERED ([CODSERCFC]) ON [PRIMARY]"
            Datos.Sql(sql,, False, True)
        Else
            sql = "CREATE UNIQUE INDEX [I_SERCFC] ON [SERCFC]([CODSERCFC])"
            Datos.Sql(sql,, False, True)
        End If

        sql = "CREATE TABLE SERCRP ( CODSERCRP CHAR(3) NOT NULL , " & _
                                  " NOMSERCRP CHAR(50) )"
        sql1 = Arregla_Sql(sql)
        Datos.Sql(sql1,, False, True)

        If SqlServer Then
            sql = "ALTER TABLE [SERCRP] WITH NOCHECK ADD CONSTRAINT [I_SERCRP] PRIMARY KEY CLUSTERED ([CODSERCRP]) ON [PRIMARY]"
            Datos.Sql(sql, , False, True)
        Else
            sql = "CREATE UNIQUE INDEX [I_SERCRP] ON [SERCRP]([CODSERCRP])"
            Datos.Sql(sql,, False, True)
        End If

        sql = "CREATE TABLE SERCPP ( CODSERCPP CHAR(3) NOT NULL , " & _
                                  " NOMSERCPP CHAR(50) )"
        sql1 = Arregla_Sql(sql)
        Datos.Sql(sql1,, False, True)

        If SqlServer Then
            sql = "ALTER TABLE [SERCPP] WITH NOCHECK ADD CONSTRAINT [I_SERCPP] PRIMARY KEY CLUSTERED ([CODSERCPP]) ON [PRIMARY]"
            Datos.Sql(sql,, False, True)
        Else
            sql = "CREATE UNIQUE INDEX [I_SERCPP] ON [SERCPP]([CODSERCPP])"
            Datos.Sql(sql,, False, True)
        End If

        sql = "CREATE TABLE SERCAP ( CODSERCAP CHAR(3) NOT NULL , " & _
                                  " NOMSERCAP CHAR(50) )"
        sql1 = Arregla_Sql(sql)
        Datos.Sql(sql1, , False, True)

        If SqlServer Then
            sql = "ALTER TABLE [SERCAP] WITH NOCHECK ADD CONSTRAINT [I_SERCAP] PRIMARY KEY CLUSTERED ([CODSERCAP]) ON [PRIMARY]"
            Datos.Sql(sql,, False, True)
        Else
            sql = "CREATE UNIQUE INDEX [I_SERCAP] ON [SERCAP]([CODSERCAP])"
            Datos.Sql(sql,, False, True)
        End If

        sql = "CREATE TABLE SERCFP ( CODSERCFP CHAR(3) NOT NULL , " & _
                                  " NOMSERCFP CHAR(50) )"
        sql1 = Arregla_Sql(sql)
        Datos.Sql(sql1,, False, True)

        If SqlServer Then
            sql = "ALTER TABLE [SERCFP] WITH NOCHECK ADD CONSTRAINT [I_SERCFP] PRIMARY KEY CLUSTERED ([CODSERCFP]) ON [PRIMARY]"
            Datos.Sql(sql,, False, True)
        Else
            sql = "CREATE UNIQUE INDEX [I_SERCFP] ON [SERCFP]([CODSERCFP])"
            Datos.Sql(sql,, False, True)
        End If

        ' Adds the SERIEDOC setting for USUPAR 'XTODOS' with the value 'N'. No existence check is
        ' made before the insert.
        Datos.Sql("INSERT INTO PAR ( USUPAR,CODPAR, NOMPAR, VALPAR ) VALUES ( 'XTODOS','SERIEDOC','¿Utiliza series de documentos (S/N)?','N')")

        MiVersion = NewVersion

        Datos.Sql("UPDATE VERSION SET VER = '" & NewVersion & "'", , False, True)

        Abriendo.Text = "Nueva versión " & NewVersion & " actualizada"
        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Adds the VARCHAR(20) column CODPROCLI to CLI.
    ''' </summary>
    Sub Version_629_630()
        Dim NewVersion As String
        Dim Lo As Integer
        Dim sql1 As String
        Dim sql As String
        Dim Ign As Boolean
        Dim mos As Boolean

        Lo = Val(Mid(MiVersion, 3, 3)) + 1
        NewVersion = Mid(MiVersion, 1, 2) & Format(Lo, "000")

        Datos.Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")

        Depura("Actualizando versión " & MiVersion & " a " & NewVersion & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NewVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then On Error Resume Next


        sql = "ALTER TABLE CLI ADD CODPROCLI VARCHAR(20)"
        sql1 = Arregla_Sql(sql)
        Datos.Sql(sql1, , False, True)

        MiVersion = NewVersion

        Datos.Sql("UPDATE VERSION SET VER = '" & NewVersion & "'", , False, True)

        Abriendo.Text = "Nueva versión " & NewVersion & " actualizada"
        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Adds MATMAQ to MAQ and LC1DMO to DMO, and removes CCOCFA and FASCFA from CFA.
    ''' </summary>
    Sub Version_628_629()
        Dim NewVersion As String
        Dim Lo As Integer
        Dim sql1 As String
        Dim sql As String
        Dim Ign As Boolean
        Dim mos As Boolean

        Lo = Val(Mid(MiVersion, 3, 3)) + 1
        NewVersion = Mid(MiVersion, 1, 2) & Format(Lo, "000")

        Datos.Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")

        Depura("Actualizando versión " & MiVersion & " a " & NewVersion & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NewVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then On Error Resume Next

        sql = "ALTER TABLE MAQ ADD MATMAQ VARCHAR(50)"
        sql1 = Arregla_Sql(sql)
        Datos.Sql(sql1, , False, True)

        ' Dropping a column discards its data in every CFA row.
        sql = "ALTER TABLE CFA DROP COLUMN CCOCFA"
        sql1 = Arregla_Sql(sql)
        Datos.Sql(sql1, , False, True)

        sql = "ALTER TABLE CFA DROP COLUMN FASCFA"
        sql1 = Arregla_Sql(sql)
        Datos.Sql(sql1, , False, True)

        sql = "ALTER TABLE DMO ADD LC1DMO DECIMAL"
        sql1 = Arregla_Sql(sql)
        Datos.Sql(sql1, , False, True)

        MiVersion = NewVersion

        Datos.Sql("UPDATE VERSION SET VER = '" & NewVersion & "'", , False, True)

        Abriendo.Text = "Nueva versión " & NewVersion & " actualizada"
        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Drops ARTCCO, which the previous step created, and adds the CHAR(8) column CCOALM to ALM.
    ''' </summary>
    Sub Version_627_628()
        Dim NewVersion As String
        Dim Lo As Integer
        Dim sql1 As String
        Dim sql As String
        Dim Ign As Boolean
        Dim mos As Boolean

        Lo = Val(Mid(MiVersion, 3, 3)) + 1
        NewVersion = Mid(MiVersion, 1, 2) & Format(Lo, "000")

        Datos.Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")

        Depura("Actualizando versión " & MiVersion & " a " & NewVersion & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NewVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then On Error Resume Next

        ' Dropping the table also removes its I_ARTCCO key and all of its rows.
        sql1 = Arregla_Sql("DROP TABLE ARTCCO")
        Datos.Sql(sql1, , False, True)

        sql = "ALTER TABLE ALM ADD CCOALM CHAR(8)"
        sql1 = Arregla_Sql(sql)
        Datos.Sql(sql1)

        MiVersion = NewVersion

        Datos.Sql("UPDATE VERSION SET VER = '" & NewVersion & "'", , False, True)

        Abriendo.Text = "Nueva versión " & NewVersion & " actualizada"
        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Creates ARTCCO keyed on five columns. On SQL Server only, it also makes the INM columns
    ''' CUEINM, GASINM and ACUINM mandatory CHAR(10).
    ''' </summary>
    Sub Version_626_627()
        Dim NewVersion As String
        Dim Lo As Integer
        Dim sql1 As String
        Dim sql As String
        Dim Ign As Boolean
        Dim mos As Boolean

        Lo = Val(Mid(MiVersion, 3, 3)) + 1
        NewVersion = Mid(MiVersion, 1, 2) & Format(Lo, "000")

        Datos.Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")

        Depura("Actualizando versión " & MiVersion & " a " & NewVersion & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & NewVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then On Error Resume Next

        sql = "CREATE TABLE ARTCCO(AÑOARTCCO INT NOT NULL,MESARTCCO INT NOT NULL,CCOARTCCO CHAR(8) NOT NULL,CODARTCCO VARCHAR(15) NOT NULL,LOTARTCCO VARCHAR(20) NOT NULL,COSARTCCO DECIMAL NOT NULL DEFAULT (0),STOARTCCO DECIMAL NOT NULL DEFAULT (0))"
        ' The other engine receives the same CREATE TABLE without the DEFAULT (0) clauses. There,
        ' COSARTCCO and STOARTCCO stay NOT NULL but have no default.
        If Not SqlServer Then
            sql = Replace(sql, "DEFAULT (0)", "")
        End If

        sql1 = Arregla_Sql(sql)
        Datos.Sql(sql1, , False, True)

        ' The key allows one row per combination of AÑOARTCCO, MESARTCCO, CCOARTCCO, CODARTCCO and
        ' LOTARTCCO, whether it is a clustered primary key or a unique index.
        If SqlServer Then
            sql = "ALTER TABLE [ARTCCO] WITH NOCHECK ADD CONSTRAINT [I_ARTCCO] PRIMARY KEY CLUSTERED ([AÑOARTCCO],[MESARTCCO],[CCOARTCCO],[CODARTCCO],[LOTARTCCO]) ON [PRIMARY]"
            Datos.Sql(sql,, False, True)
        Else
            sql = "CREATE UNIQUE INDEX [I_ARTCCO] ON [ARTCCO]([AÑOARTCCO],[MESARTCCO],[CCOARTCCO],[CODARTCCO],[LOTARTCCO])"
            Datos.Sql(sql, , False, True)
        End If

        If SqlServer Then
            ' Null or empty values become '0' first, because ALTER COLUMN to NOT NULL fails while
            ' any row still holds NULL. ISNULL(x,'') = '' matches both NULL and an empty string.
            Datos.Sql("UPDATE INM SET CUEINM = '0' WHERE ISNULL(CUEINM,'') = ''")
            Datos.Sql("UPDATE INM SET GASINM = '0' WHERE ISNULL(GASINM,'') = ''")
            Datos.Sql("UPDATE INM SET ACUINM = '0' WHERE ISNULL(ACUINM,'') = ''")
            ' These ALTERs must follow the three UPDATEs above. On the other engine, this step
            ' leaves the INM columns unchanged.
            Datos.Sql("ALTER TABLE INM ALTER COLUMN CUEINM CHAR(10) NOT NULL")
            Datos.Sql("ALTER TABLE INM ALTER COLUMN GASINM CHAR(10) NOT NULL")
            Datos.Sql("ALTER TABLE INM ALTER COLUMN ACUINM CHAR(10) NOT NULL")
        End If

        MiVersion = NewVersion

        Datos.Sql("UPDATE VERSION SET VER = '" & NewVersion & "'", , False, True)

        Abriendo.Text = "Nueva versión " & NewVersion & " actualizada"
        Application.DoEvents()

    End Sub

End Class
