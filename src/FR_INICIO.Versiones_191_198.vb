' Upgrades the application's database schema one version step at a time, from 191 to 198, as part
' of the FR_INICIO startup form. Every step follows the same sequence: derive the next version
' string from the shared MiVersion, stamp the VERSION table with an X-prefixed marker, run its DDL
' and data statements through Datos.Sql, then write the new version, advance MiVersion and report
' on the Abriendo label. Each step reads MiVersion and leaves it advanced, so calling the steps in
' ascending order chains them. The shared Iniciando7 flag decides whether a failing statement is
' skipped or ends the step.
Imports System.Runtime.InteropServices.Marshal
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared

Partial Public Class FR_INICIO
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Moves the schema from 197 to 198: removes one PAR row, creates the PDART, PDCLI, PDDIE,
    ''' PDCAB and PDDET tables with their unique indexes, and adds one column to ART and two to CLI.
    ''' </summary>
    Sub Version_197_198()
        Dim MiNuevaVersion As String
        Dim MiNumero As Integer
        ' The number is read from characters 3 to 5 of MiVersion and incremented; for "01197", Mid
        ' gives "197", Val gives 197 and MiNumero becomes 198. Val returns 0 for text with no
        ' leading digits, so a version with no number there yields 1.
        MiNumero = Val(Mid(MiVersion, 3, 3)) + 1
        ' The first two characters are kept and the number is zero-padded to three digits, so
        ' "01197" becomes "01198". At 999 the result is 1000, which Format writes with four
        ' digits, giving a six-character string.
        MiNuevaVersion = Mid(MiVersion, 1, 2) & Format(MiNumero, "000")

        ' Writing the current version with an X in front marks the database as mid-upgrade. The
        ' plain version is written back only after the last statement, so a step that stops early
        ' leaves the X-marked value in VERSION.
        Dim sSQL As String = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        ' This runs before On Error Resume Next can be set, so an exception from this statement
        ' leaves the Sub whatever Iniciando7 holds.
        Datos.Sql(sSQL, "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & MiNuevaVersion & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiNuevaVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        ' DoEvents lets the form handle pending messages, so the label text and wait cursor are
        ' repainted before the long-running statements start.
        Application.DoEvents()

        ' With Iniciando7 set, every later statement in this Sub continues after an error, so an
        ' object that already exists does not stop the step and the new version is still written.
        ' Without it the Sub has no handler: the first exception leaves it before the final
        ' UPDATE, so VERSION keeps the X marker and MiVersion is not advanced.
        If Iniciando7 Then
            On Error Resume Next
        End If

        ' Deleting a row that does not exist affects no rows and is not an error.
        sSQL = "DELETE FROM PAR WHERE CODPAR = 'AVI-PEDPRO'"
        Datos.Sql(sSQL, "", False, True)

        ' CREATE TABLE statements go straight to Datos.Sql, while the ALTER and UPDATE statements
        ' further down are first passed through Arregla_Sql. The vbTab characters inside some
        ' column lists are only whitespace to the SQL parser.
        sSQL = "CREATE TABLE PDART (CODPDART NVARCHAR (15) NOT NULL, " &
            "DESPDART NVARCHAR (65), " &
            "EANPDART NVARCHAR (20), " &
            "FAMPDART INT NULL, " &
            "CO1PDART NVARCHAR (15), " &
            "BLQPDART NVARCHAR (1) NULL, " &
            "PV1PDART FLOAT NULL, " &
            "PV2PDART FLOAT NULL, " &
            "PV3PDART FLOAT NULL, " &
            "PV4PDART FLOAT NULL, " &
            "ENVPDART NVARCHAR (10), " &
            "MEDPDART NVARCHAR (2), " &
            "PESPDART FLOAT, " &
            "IVAPDART NVARCHAR (1), " &
            "DT1PDART FLOAT NULL, " &
            "IOFPDART DATETIME NULL, " &
            "FOFPDART DATETIME NULL, " &
            "OF1PDART FLOAT NULL, " &
            "OF2PDART FLOAT NULL, " &
            "OF3PDART NVARCHAR (15) NULL, " &
            "OF4PDART FLOAT NULL, " &
            "ESTPDART NVARCHAR (1) NULL, " &
            "SUBPDART INT NULL, " &
            "VOLPDART FLOAT NULL);"
        Datos.Sql(sSQL, "", False, True)

        ' The index must follow the CREATE TABLE above. Being unique, it makes CODPDART the row
        ' key, so a second row with the same code is rejected.
        sSQL = "CREATE UNIQUE INDEX I_PDART ON PDART(CODPDART)"
        Datos.Sql(sSQL, "", False, True)

        sSQL = "CREATE TABLE PDCLI (CODPDCLI INT NOT NULL, " &
            "RZSPDCLI NVARCHAR (35), " &
            "CIFPDCLI NVARCHAR (15)," &
            "NOMPDCLI NVARCHAR (35), " &
            "DIRPDCLI NVARCHAR (35), " &
            "POBPDCLI NVARCHAR (35), " &
            "PROPDCLI NVARCHAR (12), " &
            "CPOPDCLI NVARCHAR (5), " &
            "TELPDCLI NVARCHAR (12), " &
            "TARPDCLI NVARCHAR (1), " &
            "FPAPDCLI INT NULL, " &
            "D1PPDCLI INT NULL, " &
            "D2PPDCLI INT NULL, " &
            "D3PPDCLI INT NULL, " &
            "DCOPDCLI FLOAT NULL, " &
            "DPPPDCLI FLOAT NULL , " &
            "DESPDCLI FLOAT NULL, " &
            "REQPDCLI NVARCHAR (1), " &
            "ENVPDCLI NVARCHAR (2), " &
            "VIAPDCLI NVARCHAR (2), " &
            "DELPDCLI NVARCHAR (2), " &
            "RUTPDCLI NVARCHAR (2) , " &
            "BLQPDCLI NVARCHAR (1), " &
            "AGEPDCLI INT NULL," & vbTab &
            "TE1PDCLI NVARCHAR (12), " &
            "TEXPDCLI NVARCHAR (12), " &
            "PAIPDCLI NVARCHAR (12), " &
            "EMAPDCLI NVARCHAR (35)," &
            "WEBPDCLI NVARCHAR (50), " &
            "ENTPDCLI NVARCHAR (4), " &
            "SUCPDCLI NVARCHAR (4), " &
            "DIGPDCLI NVARCHAR (2), " &
            "CCBPDCLI NVARCHAR (10)," &
            "TIPPDCLI NVARCHAR (12), " &
            "IVAPDCLI NVARCHAR (1), " &
            "PORPDCLI NVARCHAR (1), " &
            "OBSPDCLI NVARCHAR (60), " &
            "PERPDCLI NVARCHAR (25), " &
            "CGOPDCLI NVARCHAR (25), " &
            "RETPDCLI FLOAT NULL) ;"
        Datos.Sql(sSQL, "", False, True)

        ' CODPDCLI is the only NOT NULL column, and this unique index makes the integer code the
        ' key of PDCLI.
        sSQL = "CREATE UNIQUE INDEX I_PDCLI ON PDCLI(CODPDCLI)"
        Datos.Sql(sSQL, "", False, True)

        sSQL = "CREATE TABLE PDDIE (CLIPDDIE INT NOT NULL, " &
            "CODPDDIE INT NOT NULL, " &
            "POEPDDIE NVARCHAR (35), " &
            "PREPDDIE NVARCHAR (12), " &
            "PDDIEPDDIE NVARCHAR (35), " &
            "CPEPDDIE NVARCHAR (5), " &
            "TELPDDIE NVARCHAR (12), " &
            "TE1PDDIE NVARCHAR (12), " &
            "TEXPDDIE NVARCHAR (12)," &
            "DESPDDIE NVARCHAR (35), " &
            "PAIPDDIE NVARCHAR (12), " &
            "VIAPDDIE NVARCHAR (2), " &
            "EA1PDDIE NVARCHAR (13), " &
            "EA2PDDIE NVARCHAR (13), " &
            "EMAPDDIE NVARCHAR (35), " &
            "PERPDDIE NVARCHAR (35), " &
            "CGOPDDIE NVARCHAR (25), " &
            "TXTPDDIE NTEXT, " &
            "IMPPDDIE FLOAT NULL, " &
            "JEFPDDIE NCHAR (35)," & vbTab &
            "FPRPDDIE DATETIME NULL," & vbTab &
            "INIPDDIE DATETIME NULL, " &
            "FINPDDIE DATETIME NULL, " &
            "ESTPDDIE NCHAR (1)) ;"
        Datos.Sql(sSQL, "", False, True)

        ' The key is the pair CLIPDDIE plus CODPDDIE. The same CODPDDIE can repeat under different
        ' CLIPDDIE values, but not twice under one.
        sSQL = "CREATE UNIQUE INDEX I_PDDIE ON PDDIE(CLIPDDIE, CODPDDIE)"
        Datos.Sql(sSQL, "", False, True)

        ' NOT NULL is declared only on the three key columns, and these are the columns the unique
        ' index below covers.
        sSQL = "CREATE TABLE PDCAB (DOCPDCAB NVARCHAR (3) NOT NULL, " &
            "TIPPDCAB NVARCHAR (1) NOT NULL, " &
            "NUMPDCAB INT NOT NULL," & vbTab &
            "ESTPDCAB NVARCHAR (1), " &
            "FECPDCAB DATETIME NULL, " &
            "CLIPDCAB INT NULL, " &
            "DIEPDCAB INT NULL, " &
            "SREPDCAB NVARCHAR (20), " &
            "NREPDCAB NVARCHAR (20)," &
            "FPAPDCAB INT NULL, " &
            "DCOPDCAB FLOAT NULL, " &
            "DPPPDCAB FLOAT NULL, " &
            "DESPDCAB FLOAT NULL, " &
            "PORPDCAB NVARCHAR (1), " &
            "FEEPDCAB DATETIME NULL, " &
            "TXTPDCAB NVARCHAR (60), " &
            "IVAPDCAB NVARCHAR (1), " &
            "REQPDCAB NVARCHAR (1), " &
            "SERPDCAB NVARCHAR (1), " &
            "BAIPDCAB FLOAT NULL, " &
            "BRUPDCAB FLOAT NULL, " &
            "IDCPDCAB FLOAT NULL, " &
            "IDEPDCAB FLOAT NULL, " &
            "IDPPDCAB FLOAT NULL, " &
            "IIVPDCAB FLOAT NULL, " &
            "IREPDCAB FLOAT NULL, " &
            "TOTPDCAB FLOAT NULL, " &
            "IV0PDCAB NVARCHAR(1), " &
            "MONPDCAB INT NULL, " &
            "DIVPDCAB FLOAT NULL) ;"
        Datos.Sql(sSQL, "", False, True)

        ' A PDCAB row is identified by the combination of DOCPDCAB, TIPPDCAB and NUMPDCAB.
        sSQL = "CREATE UNIQUE INDEX I_PDCAB ON PDCAB(DOCPDCAB, TIPPDCAB, NUMPDCAB)"
        Datos.Sql(sSQL, "", False, True)

        ' The first three columns repeat the PDCAB key with the same types, and LINPDDET adds a
        ' line number under it.
        sSQL = "CREATE TABLE PDDET (DOCPDDET NVARCHAR (3) NOT NULL, " &
            "TIPPDDET NVARCHAR (1) NOT NULL, " &
            "NUMPDDET INT NOT NULL," & vbTab &
            "LINPDDET INT NOT NULL, " &
            "CODPDDET NVARCHAR (15), " &
            "CANPDDET FLOAT NULL, " &
            "PREPDDET FLOAT NULL, " &
            "DT1PDDET FLOAT NULL, " &
            "DESPDDET NVARCHAR (65), " &
            "ALMPDDET INT NULL," & vbTab &
            "DT2PDDET FLOAT NULL, " &
            "DT3PDDET FLOAT NULL, " &
            "TOTPDDET FLOAT NULL) ;"
        Datos.Sql(sSQL, "", False, True)

        ' Each PDCAB key can own many PDDET rows, but no line number twice. No foreign key is
        ' declared, so the link between the two tables rests only on matching values.
        sSQL = "CREATE UNIQUE INDEX I_PDDET ON PDDET(DOCPDDET, TIPPDDET, NUMPDDET, LINPDDET)"
        Datos.Sql(sSQL, "", False, True)

        ' Columns added to ART and CLI hold NULL in existing rows, because no UPDATE follows them
        ' in this step.
        sSQL = "ALTER TABLE ART ADD AODART CHAR(1)"
        Datos.Sql(Arregla_Sql(sSQL), "", False, True)

        sSQL = "ALTER TABLE CLI ADD IM1FPACLI DECIMAL"
        Datos.Sql(Arregla_Sql(sSQL), "", False, True)

        sSQL = "ALTER TABLE CLI ADD CODFP1CLI INT"
        Datos.Sql(Arregla_Sql(sSQL), "", False, True)


        ' MiVersion is advanced so that the next step called derives its number from 198.
        MiVersion = MiNuevaVersion
        ' This write clears the X marker. It is reached only after every statement above has
        ' completed or, with Iniciando7 set, has been skipped past.
        sSQL = "UPDATE VERSION SET VER = '" & MiNuevaVersion & "'"
        Datos.Sql(sSQL, "", False, True)
        Abriendo.Text = "Nueva versión " & MiNuevaVersion & " actualizada"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Moves the schema from 196 to 197 by inserting three CFGSEM rows. No table structure changes
    ''' in this step.
    ''' </summary>
    Sub Version_196_197()
        Dim MiNuevaVersion As String
        Dim MiNumero As Integer
        MiNumero = Val(Mid(MiVersion, 3, 3)) + 1
        MiNuevaVersion = Mid(MiVersion, 1, 2) & Format(MiNumero, "000")

        Dim sSQL As String = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Datos.Sql(sSQL, "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & MiNuevaVersion & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiNuevaVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then
            On Error Resume Next
        End If

        ' Each row stores a count query in CONCFGSEM and a bracketed action string in ACCCFGSEM.
        ' The doubled quotes around X escape a quote inside the outer literal, so the stored query
        ' reads ESTCPP < 'X'. Tokens such as !HOYSEL and !HOY are stored as plain text, and the
        ' runs of tabs and spaces between values are ignored by SQL.
        sSQL = "INSERT INTO CFGSEM (CODCFGSEM, DESCFGSEM, CONCFGSEM, AMACFGSEM, ROJCFGSEM, ACCCFGSEM, MENCFGSEM) VALUES ('PEDPRORET1',    " & vbTab & "'PEDIDOS PROVEEDOR CON RETRASO',                                          " & vbTab & "'SELECT COUNT(*) FROM CPP WHERE ESTCPP < ''X'' AND FEECPP < !HOYSEL',       '1'," & vbTab & "'10'," & vbTab & "'(FUN-ABRE-PANTA=M-CPP|(BOT-HER-BUS)(FUN-ASIGNACION=ESTCPP|<X)(FUN-ASIGNACION=FEECPP|<!HOY)(BOT-HER-ACE))'," & vbTab & "                                        'Ped.Pro retraso')"
        Datos.Sql(sSQL, "", False, True)

        ' Stores the same count query as PEDPRORET1, but its action string is (FUN-AVI-PEDPRO=)
        ' instead of a sequence that opens a screen.
        sSQL = "INSERT INTO CFGSEM (CODCFGSEM, DESCFGSEM, CONCFGSEM, AMACFGSEM, ROJCFGSEM, ACCCFGSEM, MENCFGSEM) VALUES ('PEDPRORET2',    " & vbTab & "'PEDIDOS PROVEEDOR CON RETRASO MENSAJE',                                    'SELECT COUNT(*) FROM CPP WHERE ESTCPP < ''X'' AND FEECPP < !HOYSEL',       '1'," & vbTab & "'10'," & vbTab & "'(FUN-AVI-PEDPRO=)'," & vbTab & "                                                                                                                            'Ped.Pro retraso')"
        Datos.Sql(sSQL, "", False, True)

        ' Counts CPC rows whose ESTCPC sorts below 'X'. Unlike the two CPP rows above, it has no
        ' date condition.
        sSQL = "INSERT INTO CFGSEM (CODCFGSEM, DESCFGSEM, CONCFGSEM, AMACFGSEM, ROJCFGSEM, ACCCFGSEM, MENCFGSEM) VALUES ('PEDCLIPEN',    " & vbTab & "'PEDIDOS CLIENTE PENDIENTES',                                          " & vbTab & "    'SELECT COUNT(*) FROM CPC WHERE ESTCPC < ''X''',                            '1'," & vbTab & "'10'," & vbTab & "'(FUN-ABRE-PANTA=M-CPC|(BOT-HER-BUS)(FUN-ASIGNACION=ESTCPC|<X)(BOT-HER-ACE))'," & vbTab & "                                                                    'Ped.Cli pendien.')"
        Datos.Sql(sSQL, "", False, True)

        MiVersion = MiNuevaVersion
        sSQL = "UPDATE VERSION SET VER = '" & MiNuevaVersion & "'"
        Datos.Sql(sSQL, "", False, True)
        Abriendo.Text = "Nueva versión " & MiNuevaVersion & " actualizada"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Moves the schema from 195 to 196. It redefines six text columns in place and adds a decimal
    ''' DIFC column to CFP and to CFC.
    ''' </summary>
    Sub Version_195_196()
        Dim MiNuevaVersion As String
        Dim MiNumero As Integer
        MiNumero = Val(Mid(MiVersion, 3, 3)) + 1
        MiNuevaVersion = Mid(MiVersion, 1, 2) & Format(MiNumero, "000")

        Dim sSQL As String = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Datos.Sql(sSQL, "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & MiNuevaVersion & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiNuevaVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        ' The same Iniciando7 rule applies here: with it unset, a failing ALTER ends the step with
        ' VERSION still carrying the X marker.
        If Iniciando7 Then
            On Error Resume Next
        End If

        ' ALTER COLUMN changes the type and length of an existing column, so its data stays in
        ' place rather than moving to a new column.
        sSQL = "ALTER TABLE CLP ALTER COLUMN EMACLP CHAR(50)"
        Datos.Sql(Arregla_Sql(sSQL), "", False, True)

        sSQL = "ALTER TABLE PRP ALTER COLUMN EMAPRP CHAR(50)"
        Datos.Sql(Arregla_Sql(sSQL), "", False, True)

        sSQL = "ALTER TABLE CLI ALTER COLUMN PERCLI CHAR(40)"
        Datos.Sql(Arregla_Sql(sSQL), "", False, True)

        sSQL = "ALTER TABLE PRO ALTER COLUMN PERPRO CHAR(40)"
        Datos.Sql(Arregla_Sql(sSQL), "", False, True)

        sSQL = "ALTER TABLE DIE ALTER COLUMN PERDIE CHAR(40)"
        Datos.Sql(Arregla_Sql(sSQL), "", False, True)

        sSQL = "ALTER TABLE DIP ALTER COLUMN PERDIP CHAR(40)"
        Datos.Sql(Arregla_Sql(sSQL), "", False, True)

        sSQL = "ALTER TABLE CFP ADD DIFCCFP DECIMAL"
        Datos.Sql(Arregla_Sql(sSQL), "", False, True)

        ' A column added by ALTER TABLE holds NULL in every existing row. This UPDATE sets those
        ' rows to 0 so calculations on DIFCCFP see a number; it must run after the ALTER above.
        sSQL = "UPDATE CFP SET DIFCCFP = 0"
        Datos.Sql(Arregla_Sql(sSQL), "", False, True)

        sSQL = "ALTER TABLE CFC ADD DIFCCFC DECIMAL"
        Datos.Sql(Arregla_Sql(sSQL), "", False, True)

        ' Gives existing CFC rows 0 in DIFCCFC, as was just done for CFP.
        sSQL = "UPDATE CFC SET DIFCCFC = 0"
        Datos.Sql(Arregla_Sql(sSQL), "", False, True)

        MiVersion = MiNuevaVersion
        sSQL = "UPDATE VERSION SET VER = '" & MiNuevaVersion & "'"
        Datos.Sql(sSQL, "", False, True)
        Abriendo.Text = "Nueva versión " & MiNuevaVersion & " actualizada"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Moves the schema from 194 to 195. It adds DOC1CFP, TIP1CFP and NUM1CFP to CFP and drops
    ''' FAC1CFP.
    ''' </summary>
    Sub Version_194_195()
        Dim MiNuevaVersion As String
        Dim MiNumero As Integer
        MiNumero = Val(Mid(MiVersion, 3, 3)) + 1
        MiNuevaVersion = Mid(MiVersion, 1, 2) & Format(MiNumero, "000")

        Dim sSQL As String = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Datos.Sql(sSQL, "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & MiNuevaVersion & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiNuevaVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then
            On Error Resume Next
        End If

        sSQL = "ALTER TABLE CFP ADD DOC1CFP CHAR(3)"
        Datos.Sql(Arregla_Sql(sSQL), "", False, True)

        sSQL = "ALTER TABLE CFP ADD TIP1CFP CHAR(1)"
        Datos.Sql(Arregla_Sql(sSQL), "", False, True)

        sSQL = "ALTER TABLE CFP ADD NUM1CFP INT"
        Datos.Sql(Arregla_Sql(sSQL), "", False, True)

        ' FAC1CFP is the decimal column added in Version_192_193, and dropping it discards its
        ' values. With Iniciando7 set, a column that is already gone does not stop the step.
        sSQL = "ALTER TABLE CFP DROP COLUMN FAC1CFP"
        Datos.Sql(Arregla_Sql(sSQL), "", False, True)
        MiVersion = MiNuevaVersion
        sSQL = "UPDATE VERSION SET VER = '" & MiNuevaVersion & "'"
        Datos.Sql(sSQL, "", False, True)
        Abriendo.Text = "Nueva versión " & MiNuevaVersion & " actualizada"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Moves the schema from 193 to 194. It adds COM3ART and ALQART to ART and a one-character Aod
    ''' column to each of DRC, DPC, DAC and DFC.
    ''' </summary>
    Sub Version_193_194()
        Dim MiNuevaVersion As String
        Dim MiNumero As Integer
        MiNumero = Val(Mid(MiVersion, 3, 3)) + 1
        MiNuevaVersion = Mid(MiVersion, 1, 2) & Format(MiNumero, "000")

        Dim sSQL As String = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Datos.Sql(sSQL, "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & MiNuevaVersion & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiNuevaVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then
            On Error Resume Next
        End If

        sSQL = "ALTER TABLE ART ADD COM3ART DECIMAL"
        Datos.Sql(Arregla_Sql(sSQL), "", False, True)

        sSQL = "ALTER TABLE ART ADD ALQART DECIMAL"
        Datos.Sql(Arregla_Sql(sSQL), "", False, True)

        ' These four one-character columns start as NULL in existing rows, because no initialising
        ' UPDATE follows them.
        sSQL = "ALTER TABLE DRC ADD AodDrc CHAR(1)"
        Datos.Sql(Arregla_Sql(sSQL), "", False, True)

        sSQL = "ALTER TABLE DPC ADD AodDpc CHAR(1)"
        Datos.Sql(Arregla_Sql(sSQL), "", False, True)

        sSQL = "ALTER TABLE DAC ADD AodDac CHAR(1)"
        Datos.Sql(Arregla_Sql(sSQL), "", False, True)

        sSQL = "ALTER TABLE DFC ADD AodDfc CHAR(1)"
        Datos.Sql(Arregla_Sql(sSQL), "", False, True)

        MiVersion = MiNuevaVersion
        sSQL = "UPDATE VERSION SET VER = '" & MiNuevaVersion & "'"
        Datos.Sql(sSQL, "", False, True)
        Abriendo.Text = "Nueva versión " & MiNuevaVersion & " actualizada"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Moves the schema from 192 to 193. It adds columns to ART, CFP, VEI and the four D tables,
    ''' and redefines the email columns of AGE, CLI, DIE, PRO and DIP as CHAR(50).
    ''' </summary>
    Sub Version_192_193()
        Dim MiNuevaVersion As String
        Dim MiNumero As Integer
        MiNumero = Val(Mid(MiVersion, 3, 3)) + 1
        MiNuevaVersion = Mid(MiVersion, 1, 2) & Format(MiNumero, "000")

        Dim sSQL As String = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Datos.Sql(sSQL, "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & MiNuevaVersion & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiNuevaVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then
            On Error Resume Next
        End If

        sSQL = "ALTER TABLE ART ADD CLIART INT"
        Datos.Sql(Arregla_Sql(sSQL), "", False, True)

        ' This is the column that Version_194_195 later drops, so it only exists between versions
        ' 193 and 194.
        sSQL = "ALTER TABLE CFP ADD FAC1CFP DECIMAL"
        Datos.Sql(Arregla_Sql(sSQL), "", False, True)

        sSQL = "ALTER TABLE VEI ADD AVIVEI MEMO"
        Datos.Sql(Arregla_Sql(sSQL), "", False, True)

        sSQL = "ALTER TABLE DRC ADD Com3Drc DECIMAL"
        Datos.Sql(Arregla_Sql(sSQL), "", False, True)

        sSQL = "ALTER TABLE DPC ADD Com3Dpc DECIMAL"
        Datos.Sql(Arregla_Sql(sSQL), "", False, True)

        sSQL = "ALTER TABLE DAC ADD Com3Dac DECIMAL"
        Datos.Sql(Arregla_Sql(sSQL), "", False, True)

        sSQL = "ALTER TABLE DFC ADD Com3Dfc DECIMAL"
        Datos.Sql(Arregla_Sql(sSQL), "", False, True)

        ' Each statement redefines an existing email column in place; the similar columns of CLP
        ' and PRP are handled in Version_195_196.
        sSQL = "ALTER TABLE AGE ALTER COLUMN EMAAGE CHAR(50)"
        Datos.Sql(Arregla_Sql(sSQL), "", False, True)

        sSQL = "ALTER TABLE CLI ALTER COLUMN EMACLI CHAR(50)"
        Datos.Sql(Arregla_Sql(sSQL), "", False, True)

        sSQL = "ALTER TABLE DIE ALTER COLUMN EMADIE CHAR(50)"
        Datos.Sql(Arregla_Sql(sSQL), "", False, True)

        sSQL = "ALTER TABLE PRO ALTER COLUMN EMAPRO CHAR(50)"
        Datos.Sql(Arregla_Sql(sSQL), "", False, True)

        sSQL = "ALTER TABLE DIP ALTER COLUMN EMADIP CHAR(50)"
        Datos.Sql(Arregla_Sql(sSQL), "", False, True)

        MiVersion = MiNuevaVersion
        sSQL = "UPDATE VERSION SET VER = '" & MiNuevaVersion & "'"
        Datos.Sql(sSQL, "", False, True)
        Abriendo.Text = "Nueva versión " & MiNuevaVersion & " actualizada"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Moves the schema from 191 to 192. It adds GESTCRC to CRC with 0 in existing rows, and adds
    ''' price columns to DF1 and DF2 filled from ART.
    ''' </summary>
    Sub Version_191_192()
        Dim MiNuevaVersion As String
        Dim MiNumero As Integer
        MiNumero = Val(Mid(MiVersion, 3, 3)) + 1
        MiNuevaVersion = Mid(MiVersion, 1, 2) & Format(MiNumero, "000")

        Dim sSQL As String = "UPDATE VERSION SET VER = 'X" & MiVersion & "'"
        Datos.Sql(sSQL, "", False, True)
        Depura("Actualizando versión " & MiVersion & " a " & MiNuevaVersion & "(" & Glo_Catalogo & ")", False)
        Abriendo.Text = "(" & Glo_Catalogo & ") Actualizando versión " & MiVersion & " a " & MiNuevaVersion & ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()

        If Iniciando7 Then
            On Error Resume Next
        End If

        sSQL = "ALTER TABLE CRC ADD GESTCRC INT"
        Datos.Sql(Arregla_Sql(sSQL), "", False, True)

        ' Sets 0 in every existing CRC row, which would otherwise hold NULL in the new column; it
        ' must follow the ALTER above.
        sSQL = "UPDATE CRC SET GESTCRC = 0"
        Datos.Sql(Arregla_Sql(sSQL), "", False, True)

        sSQL = "ALTER TABLE DF1 ADD PVPDF1 DECIMAL"
        Datos.Sql(Arregla_Sql(sSQL), "", False, True)

        sSQL = "ALTER TABLE DF2 ADD PVPDF2 DECIMAL"
        Datos.Sql(Arregla_Sql(sSQL), "", False, True)

        ' This joined UPDATE copies PV1ART from the ART row whose CODART equals CODDF1. A DF1 row
        ' with code A1 receives the PV1ART of article A1, while DF1 rows with no matching article
        ' keep NULL. It must run after the ALTER that creates PVPDF1.
        sSQL = "UPDATE DF1,ART SET PVPDF1 = PV1ART WHERE CODDF1 = CODART"
        Datos.Sql(Arregla_Sql(sSQL), "", False, True)

        ' DF2 is filled the same way, matching CODDF2 to CODART.
        sSQL = "UPDATE DF2,ART SET PVPDF2 = PV1ART WHERE CODDF2 = CODART"
        Datos.Sql(Arregla_Sql(sSQL), "", False, True)

        ' Advancing MiVersion and then writing VERSION closes this step, so a following step
        ' starts from 192.
        MiVersion = MiNuevaVersion
        sSQL = "UPDATE VERSION SET VER = '" & MiNuevaVersion & "'"
        Datos.Sql(sSQL, "", False, True)
        Abriendo.Text = "Nueva versión " & MiNuevaVersion & " actualizada"
        Application.DoEvents()
    End Sub

End Class
