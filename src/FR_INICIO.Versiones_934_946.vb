' Upgrades the database schema one numbered version at a time, from 934 up to 946, as part of the
' startup form. Each Version_ routine reads the shared MiVersion, derives the next number from it,
' stamps the VERSION table with an X-prefixed copy of the current version, sends its statements
' through Sql, and then writes the new version both to MiVersion and to VERSION. Because every
' routine computes its target from MiVersion rather than from its own name, they must run in
' ascending order, each after the previous one has advanced MiVersion. Progress is shown on the
' Abriendo label, with Application.DoEvents letting the form repaint between steps.
Partial Public Class FR_INICIO
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Moves 945 to 946. It rebuilds the CFGPRE unique index around a resized USUCFGPRE column,
    ''' adds four columns to WCPE, and adds a NOT NULL decimal column to WDPE.
    ''' </summary>
    Public Sub Version_945_946()
        Dim Nueva_Version As String
        Dim MiNumVersion As Integer
        ' Characters 3 to 5 of MiVersion hold the three-digit number, which Val turns into an
        ' integer before one is added. For example, with MiVersion "AB945", Mid$ gives "945" and
        ' MiNumVersion becomes 946, so the next line yields "AB946". Format pads the number to at
        ' least three digits, so 999 would become "1000" and give a longer string.
        MiNumVersion = Val(Mid$(MiVersion, 3, 3)) + 1
        Nueva_Version = Mid$(MiVersion, 1, 2) & Format(MiNumVersion, "000")
        ' Marks the stored version with a leading X before any change runs. The plain new version
        ' replaces it only at the end, so a run that stops midway leaves the X-prefixed old
        ' version in VERSION.
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")
        Depura("Actualizando versión " & MiVersion & " a " & Nueva_Version & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Nueva_Version & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        ' Lets the form repaint so the new label text and wait cursor show before the statements
        ' occupy the thread.
        Application.DoEvents()
        ' When Iniciando7 is set, each failing statement is skipped and the routine still goes on
        ' to stamp the new version. Without it, an error that reaches this routine leaves it
        ' before MiVersion and VERSION are advanced.
        If Iniciando7 = True Then
            On Error Resume Next
        End If
        Dim sSql As String

        ' The index covers USUCFGPRE, so it is dropped before that column is altered and recreated
        ' afterwards. SQL Server refuses to alter a column that an index depends on.
        sSql = "DROP INDEX CFGPRE.I_CFGPRE"
        Sql(Arregla_Sql(sSql))

        ' Making the column NOT NULL fails if any existing row holds NULL in it.
        sSql = "ALTER TABLE CFGPRE ALTER COLUMN USUCFGPRE VARCHAR(12) NOT NULL"
        Sql(Arregla_Sql(sSql))

        ' Recreated as unique over USUCFGPRE and CLACFGPRE, so duplicate pairs already in CFGPRE
        ' would make the creation fail.
        sSql = "CREATE UNIQUE INDEX [I_CFGPRE] ON [CFGPRE]([USUCFGPRE],[CLACFGPRE])"
        Sql(Arregla_Sql(sSql))

        ' The four WCPE columns are added nullable, so existing rows hold NULL in them.
        sSql = "ALTER TABLE WCPE ADD TDOCWCPE CHAR(3)"
        Sql(Arregla_Sql(sSql))

        sSql = "ALTER TABLE WCPE ADD TIPWCPE CHAR(1)"
        Sql(Arregla_Sql(sSql))

        sSql = "ALTER TABLE WCPE ADD SREWCPE VARCHAR(30)"
        Sql(Arregla_Sql(sSql))

        sSql = "ALTER TABLE WCPE ADD FEEWCPE DATE"
        Sql(Arregla_Sql(sSql))

        ' Adding the column as NOT NULL with a default fills existing WDPE rows with zero, which
        ' is what allows a NOT NULL column on a table that already has rows.
        sSql = "ALTER TABLE WDPE ADD TOTWDPE DECIMAL NOT NULL DEFAULT '0'"
        Sql(Arregla_Sql(sSql))


        ' The shared MiVersion is what the next routine in the chain reads, so it must be advanced
        ' here for that routine to derive the following number.
        MiVersion = Nueva_Version
        ' Replaces the X-marked value with the plain new version. Under Iniciando7 this records
        ' that every statement above was issued, not that each one succeeded.
        Sql("UPDATE VERSION SET VER = '" & Nueva_Version & "'")
        Abriendo.Text = "Nueva versión " & Nueva_Version & " actualizada"
        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Moves 944 to 945 by adding a CHAR(20) column to CLP and to PRP, inside the same opening and
    ''' closing steps as the other routines.
    ''' </summary>
    Public Sub Version_944_945()
        Dim Nueva_Version As String
        Dim MiNumVersion As Integer
        MiNumVersion = Val(Mid$(MiVersion, 3, 3)) + 1
        Nueva_Version = Mid$(MiVersion, 1, 2) & Format(MiNumVersion, "000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")
        Depura("Actualizando versión " & MiVersion & " a " & Nueva_Version & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Nueva_Version & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 = True Then
            On Error Resume Next
        End If
        Dim sSql As String

        sSql = "ALTER TABLE CLP ADD CIFCLP CHAR(20)"
        Sql(Arregla_Sql(sSql))

        sSql = "ALTER TABLE PRP ADD CIFPRP CHAR(20)"
        Sql(Arregla_Sql(sSql))

        MiVersion = Nueva_Version
        Sql("UPDATE VERSION SET VER = '" & Nueva_Version & "'")
        Abriendo.Text = "Nueva versión " & Nueva_Version & " actualizada"
        Application.DoEvents()

    End Sub
    ''' <summary>
    ''' Moves 943 to 944 by creating the TVP table and then keying it on CODTVP.
    ''' </summary>
    Public Sub Version_943_944()
        Dim Nueva_Version As String
        Dim MiNumVersion As Integer
        MiNumVersion = Val(Mid$(MiVersion, 3, 3)) + 1
        Nueva_Version = Mid$(MiVersion, 1, 2) & Format(MiNumVersion, "000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")
        Depura("Actualizando versión " & MiVersion & " a " & Nueva_Version & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Nueva_Version & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 = True Then
            On Error Resume Next
        End If
        Dim sSql As String

        ' TVP is created without any key. The statement chosen below adds it.
        sSql = "CREATE TABLE TVP ( CODTVP INTEGER NOT NULL ,  FECTVP DATE NOT NULL ,  HORTVP DECIMAL NOT NULL ,  LINTVP CHAR(1) ,  ARTTVP VARCHAR(15) ,  ENVTVP VARCHAR(10) ,  LT1TVP VARCHAR(10) ,  LT2TVP VARCHAR(10) ,  LT3TVP VARCHAR(10) ,  PALTVP INTEGER,  OBSTVP TEXT  )"
        Sql(Arregla_Sql(sSql))

        ' The key is built per engine: SQL Server gets a clustered primary key named I_TVP on its
        ' PRIMARY filegroup, and other engines get a unique index with the same name. Both
        ' statements go to Sql without passing through Arregla_Sql.
        If SqlServer = True Then
            Sql("ALTER TABLE [TVP] WITH NOCHECK ADD CONSTRAINT [I_TVP] PRIMARY KEY CLUSTERED ([CODTVP]) ON [PRIMARY]")
        Else
            Sql("CREATE UNIQUE INDEX [I_TVP] ON [TVP]([CODTVP])")
        End If

        MiVersion = Nueva_Version
        Sql("UPDATE VERSION SET VER = '" & Nueva_Version & "'")
        Abriendo.Text = "Nueva versión " & Nueva_Version & " actualizada"
        Application.DoEvents()

    End Sub
    ''' <summary>
    ''' Moves 942 to 943 by adding an integer column to each of CPP, CAP and CFP.
    ''' </summary>
    Public Sub Version_942_943()
        Dim Nueva_Version As String
        Dim MiNumVersion As Integer
        MiNumVersion = Val(Mid$(MiVersion, 3, 3)) + 1
        Nueva_Version = Mid$(MiVersion, 1, 2) & Format(MiNumVersion, "000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")
        Depura("Actualizando versión " & MiVersion & " a " & Nueva_Version & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Nueva_Version & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 = True Then
            On Error Resume Next
        End If
        Dim sSql As String

        sSql = "ALTER TABLE CPP ADD EMBCPP INTEGER"
        Sql(Arregla_Sql(sSql))

        sSql = "ALTER TABLE CAP ADD EMBCAP INTEGER"
        Sql(Arregla_Sql(sSql))

        sSql = "ALTER TABLE CFP ADD EMBCFP INTEGER"
        Sql(Arregla_Sql(sSql))

        MiVersion = Nueva_Version
        Sql("UPDATE VERSION SET VER = '" & Nueva_Version & "'")
        Abriendo.Text = "Nueva versión " & Nueva_Version & " actualizada"
        Application.DoEvents()

    End Sub
    ''' <summary>
    ''' Moves 941 to 942 with a single integer column added to WCPE.
    ''' </summary>
    Public Sub Version_941_942()
        Dim Nueva_Version As String
        Dim MiNumVersion As Integer
        MiNumVersion = Val(Mid$(MiVersion, 3, 3)) + 1
        Nueva_Version = Mid$(MiVersion, 1, 2) & Format(MiNumVersion, "000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")
        Depura("Actualizando versión " & MiVersion & " a " & Nueva_Version & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Nueva_Version & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 = True Then
            On Error Resume Next
        End If
        Dim sSql As String

        sSql = "ALTER TABLE WCPE ADD DIEWCPE INTEGER"
        Sql(Arregla_Sql(sSql))

        MiVersion = Nueva_Version
        Sql("UPDATE VERSION SET VER = '" & Nueva_Version & "'")
        Abriendo.Text = "Nueva versión " & Nueva_Version & " actualizada"
        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Moves 940 to 941 by adding two CHAR(1) columns to TC1 and starting them at 'N' on the
    ''' existing rows.
    ''' </summary>
    Public Sub Version_940_941()
        Dim Nueva_Version As String
        Dim MiNumVersion As Integer
        MiNumVersion = Val(Mid$(MiVersion, 3, 3)) + 1
        Nueva_Version = Mid$(MiVersion, 1, 2) & Format(MiNumVersion, "000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")
        Depura("Actualizando versión " & MiVersion & " a " & Nueva_Version & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Nueva_Version & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 = True Then
            On Error Resume Next
        End If
        Dim sSql As String
        ' On SQL Server the columns are NOT NULL with a default of 'N', which fills existing rows
        ' and any later insert that omits them. On other engines they are added nullable, and the
        ' UPDATE below sets 'N' only on the rows present now.
        If SqlServer = True Then
            sSql = "ALTER TABLE TC1 ADD ENV1TC1 CHAR(1) NOT NULL DEFAULT 'N'"
            Sql(Arregla_Sql(sSql))

            sSql = "ALTER TABLE TC1 ADD ENV2TC1 CHAR(1) NOT NULL DEFAULT 'N'"
            Sql(Arregla_Sql(sSql))
        Else
            sSql = "ALTER TABLE TC1 ADD ENV1TC1 CHAR(1)"
            Sql(Arregla_Sql(sSql))

            sSql = "ALTER TABLE TC1 ADD ENV2TC1 CHAR(1)"
            Sql(Arregla_Sql(sSql))

            ' Has no WHERE clause, so every existing TC1 row gets 'N' in both columns. Rows
            ' inserted later receive no value from this code.
            Sql("UPDATE TC1 SET ENV1TC1 = 'N', ENV2TC1 = 'N'")
        End If
        MiVersion = Nueva_Version
        Sql("UPDATE VERSION SET VER = '" & Nueva_Version & "'")
        Abriendo.Text = "Nueva versión " & Nueva_Version & " actualizada"
        Application.DoEvents()

    End Sub
    ''' <summary>
    ''' Moves 939 to 940 by adding one decimal column to DEN.
    ''' </summary>
    Public Sub Version_939_940()
        Dim Nueva_Version As String
        Dim MiNumVersion As Integer
        MiNumVersion = Val(Mid$(MiVersion, 3, 3)) + 1
        Nueva_Version = Mid$(MiVersion, 1, 2) & Format(MiNumVersion, "000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")
        Depura("Actualizando versión " & MiVersion & " a " & Nueva_Version & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Nueva_Version & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 = True Then
            On Error Resume Next
        End If
        Dim sSql As String

        sSql = "ALTER TABLE DEN ADD TOTDEN DECIMAL"
        Sql(Arregla_Sql(sSql))

        MiVersion = Nueva_Version
        Sql("UPDATE VERSION SET VER = '" & Nueva_Version & "'")
        Abriendo.Text = "Nueva versión " & Nueva_Version & " actualizada"
        Application.DoEvents()

    End Sub
    ''' <summary>
    ''' Moves 938 to 939 by adding another decimal column to DEN.
    ''' </summary>
    Public Sub Version_938_939()
        Dim Nueva_Version As String
        Dim MiNumVersion As Integer
        MiNumVersion = Val(Mid$(MiVersion, 3, 3)) + 1
        Nueva_Version = Mid$(MiVersion, 1, 2) & Format(MiNumVersion, "000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")
        Depura("Actualizando versión " & MiVersion & " a " & Nueva_Version & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Nueva_Version & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 = True Then
            On Error Resume Next
        End If
        Dim sSql As String

        sSql = "ALTER TABLE DEN ADD PREDEN DECIMAL"
        Sql(Arregla_Sql(sSql))

        MiVersion = Nueva_Version
        Sql("UPDATE VERSION SET VER = '" & Nueva_Version & "'")
        Abriendo.Text = "Nueva versión " & Nueva_Version & " actualizada"
        Application.DoEvents()

    End Sub
    ''' <summary>
    ''' Moves 937 to 938 without any schema change. It only inserts one fixed ACU row.
    ''' </summary>
    Public Sub Version_937_938()
        Dim Nueva_Version As String
        Dim MiNumVersion As Integer
        MiNumVersion = Val(Mid$(MiVersion, 3, 3)) + 1
        Nueva_Version = Mid$(MiVersion, 1, 2) & Format(MiNumVersion, "000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")
        Depura("Actualizando versión " & MiVersion & " a " & Nueva_Version & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Nueva_Version & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 = True Then
            On Error Resume Next
        End If

        ' Inserts NUMACU 0 with DESACU 'PEDIDOS WEB' and DRNACU 97, sent straight to Sql without
        ' Arregla_Sql.
        Sql("INSERT INTO ACU (NUMACU,DESACU,DRNACU) VALUES (0,'PEDIDOS WEB', 97)")

        MiVersion = Nueva_Version
        Sql("UPDATE VERSION SET VER = '" & Nueva_Version & "'")
        Abriendo.Text = "Nueva versión " & Nueva_Version & " actualizada"
        Application.DoEvents()

    End Sub
    ''' <summary>
    ''' Moves 936 to 937. It adds a CHAR(1) column and a binary column to both CLI and PRO, plus a
    ''' decimal and an integer column to WCPE.
    ''' </summary>
    Public Sub Version_936_937()
        Dim Nueva_Version As String
        Dim MiNumVersion As Integer
        MiNumVersion = Val(Mid$(MiVersion, 3, 3)) + 1
        Nueva_Version = Mid$(MiVersion, 1, 2) & Format(MiNumVersion, "000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")
        Depura("Actualizando versión " & MiVersion & " a " & Nueva_Version & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Nueva_Version & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 = True Then
            On Error Resume Next
        End If
        Dim sSql As String
        sSql = "ALTER TABLE CLI ADD ISNCLI CHAR(1)"
        Sql(Arregla_Sql(sSql))
        ' The binary column type depends on the engine: IMAGE on SQL Server, and otherwise
        ' OLEOBJECT, the Access/Jet type name.
        If SqlServer = True Then
            sSql = "ALTER TABLE CLI ADD IMACLI IMAGE"
            Sql(Arregla_Sql(sSql))
        Else
            sSql = "ALTER TABLE CLI ADD IMACLI OLEOBJECT"
            Sql(Arregla_Sql(sSql))
        End If

        sSql = "ALTER TABLE PRO ADD ISNPRO CHAR(1)"
        Sql(Arregla_Sql(sSql))
        ' Uses the same engine choice as for CLI, so CLI and PRO end up with matching column
        ' types.
        If SqlServer = True Then
            sSql = "ALTER TABLE PRO ADD IMAPRO IMAGE"
            Sql(Arregla_Sql(sSql))
        Else
            sSql = "ALTER TABLE PRO ADD IMAPRO OLEOBJECT"
            Sql(Arregla_Sql(sSql))
        End If

        sSql = "ALTER TABLE WCPE ADD HORWCPE DECIMAL"
        Sql(Arregla_Sql(sSql))

        sSql = "ALTER TABLE WCPE ADD AGEWCPE INTEGER"
        Sql(Arregla_Sql(sSql))

        MiVersion = Nueva_Version
        Sql("UPDATE VERSION SET VER = '" & Nueva_Version & "'")
        Abriendo.Text = "Nueva versión " & Nueva_Version & " actualizada"
        Application.DoEvents()

    End Sub
    ''' <summary>
    ''' Moves 935 to 936 by adding two VARCHAR(12) columns and four more columns to CAP, all of them
    ''' nullable.
    ''' </summary>
    Public Sub Version_935_936()
        Dim Nueva_Version As String
        Dim MiNumVersion As Integer
        MiNumVersion = Val(Mid$(MiVersion, 3, 3)) + 1
        Nueva_Version = Mid$(MiVersion, 1, 2) & Format(MiNumVersion, "000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")
        Depura("Actualizando versión " & MiVersion & " a " & Nueva_Version & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Nueva_Version & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 = True Then
            On Error Resume Next
        End If
        Dim sSql As String

        sSql = "ALTER TABLE CAP ADD MAT1CAP VARCHAR(12)"
        Sql(Arregla_Sql(sSql))

        sSql = "ALTER TABLE CAP ADD MAT2CAP VARCHAR(12)"
        Sql(Arregla_Sql(sSql))

        sSql = "ALTER TABLE CAP ADD CODCONDCAP INTEGER"
        Sql(Arregla_Sql(sSql))
        sSql = "ALTER TABLE CAP ADD NOMCONDCAP VARCHAR(50)"
        Sql(Arregla_Sql(sSql))
        sSql = "ALTER TABLE CAP ADD DNICONDCAP VARCHAR(20)"
        Sql(Arregla_Sql(sSql))
        sSql = "ALTER TABLE CAP ADD CODTRANCAP INTEGER"
        Sql(Arregla_Sql(sSql))

        MiVersion = Nueva_Version
        Sql("UPDATE VERSION SET VER = '" & Nueva_Version & "'")
        Abriendo.Text = "Nueva versión " & Nueva_Version & " actualizada"
        Application.DoEvents()

    End Sub
    ''' <summary>
    ''' Moves 934 to 935 by retyping the existing TPVIMPDAC column of DAC as CHAR(6). Unlike most
    ''' steps, this changes a column rather than adding one, so values already stored must fit in
    ''' six characters for the statement to succeed.
    ''' </summary>
    Public Sub Version_934_935()
        Dim Nueva_Version As String
        Dim MiNumVersion As Integer
        MiNumVersion = Val(Mid$(MiVersion, 3, 3)) + 1
        Nueva_Version = Mid$(MiVersion, 1, 2) & Format(MiNumVersion, "000")
        Sql("UPDATE VERSION SET VER = 'X" & MiVersion & "'")
        Depura("Actualizando versión " & MiVersion & " a " & Nueva_Version & "(" & Glo_Catalogo & ")")
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & Nueva_Version & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        If Iniciando7 = True Then
            On Error Resume Next
        End If
        Dim sSql As String

        sSql = "ALTER TABLE DAC ALTER COLUMN TPVIMPDAC CHAR(6)"
        Sql(Arregla_Sql(sSql))

        MiVersion = Nueva_Version
        Sql("UPDATE VERSION SET VER = '" & Nueva_Version & "'")
        Abriendo.Text = "Nueva versión " & Nueva_Version & " actualizada"
        Application.DoEvents()

    End Sub

End Class
