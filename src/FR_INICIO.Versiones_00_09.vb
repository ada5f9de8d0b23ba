' Upgrades the database schema one step at a time. Each Version_ routine reads the shared
' MiVersion string, derives the next number, runs its SQL through Datos.Sql and then writes the
' new number to the VERSION table and back into MiVersion. Each routine works out its target from
' MiVersion rather than from its own name, so callers must invoke them in ascending order, once
' per stored version. Progress is logged through Depura and shown on the Abriendo label.
' Iniciando7, set True in Version_01_02, lets the steps that test it resume past failing
' statements.
Partial Public Class FR_INICIO
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Adds the LAVATUN table, with six columns and a unique index, only when Empresa("LAVAN")
    ''' returns True; for any other case it just advances the version number.
    ''' </summary>
    Sub Version_08_09()
        Dim Nueva As String

        Dim nver As Integer
        ' Characters 3 to 5 hold the counter. With MiVersion "01008", Mid gives "008", Val gives 8
        ' and nver becomes 9. An empty or non-numeric counter gives Val 0, so nver is 1.
        nver = Val(Mid(MiVersion, 3, 3)) + 1
        ' Keeps the first two characters and pads the counter to three digits, so "01008" becomes
        ' "01009". Above 999, Format yields four digits and the string grows to six characters.
        Nueva = Mid(MiVersion, 1, 2) + Format(nver, "000")
        Dim strSql As String
        ' Stores the old version prefixed with X before any schema change. VER only gets the clean
        ' new value at the end, so a step that stops midway leaves the X marker in the table.
        strSql = "UPDATE VERSION SET VER = 'X" + MiVersion + "'"
        Datos.Sql(strSql, "", False, True)
        ' Logged before any statement runs, so the log shows the step that was attempted even if
        ' it never finishes.
        Depura("Actualizando versión " + MiVersion + " a " + Nueva + "(" + Glo_Catalogo + ")", False)

        Abriendo.Text = "(" + Glo_Catalogo + ") Actualizando versión " + MiVersion + " a " + Nueva + ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        ' DoEvents lets the form repaint the label and wait cursor before the run of SQL
        ' statements keeps the UI thread busy.
        Application.DoEvents()
        '------------------------------------------------------------------------------------
        ' --- Aqui la nueva versión
        '------------------------------------------------------------------------------------
        If Iniciando7 Then On Error Resume Next

        ' The table is created bare and then widened with one ALTER per column. If Datos.Sql
        ' raises because the table or a column already exists, the resume-next set when Iniciando7
        ' is True moves on, so any column still missing is added.
        If Empresa("LAVAN") Then
            strSql = "CREATE TABLE LAVATUN"
            Datos.Sql(strSql, "", False, True)
            strSql = "ALTER TABLE LAVATUN ADD CODLAVATUN DOUBLE"
            Datos.Sql(strSql, "", False, True)
            strSql = "ALTER TABLE LAVATUN ADD PESLAVATUN DOUBLE"
            Datos.Sql(strSql, "", False, True)
            strSql = "ALTER TABLE LAVATUN ADD CLILAVATUN DOUBLE"
            Datos.Sql(strSql, "", False, True)
            strSql = "ALTER TABLE LAVATUN ADD NETLAVATUN DOUBLE"
            Datos.Sql(strSql, "", False, True)
            strSql = "ALTER TABLE LAVATUN ADD HORLAVATUN CHAR(10)"
            Datos.Sql(strSql, "", False, True)
            strSql = "ALTER TABLE LAVATUN ADD FECLAVATUN DATE"
            Datos.Sql(strSql, "", False, True)
            ' Must come after the ALTERs because it names CODLAVATUN; being UNIQUE, it allows only
            ' one row per CODLAVATUN value.
            strSql = "CREATE UNIQUE INDEX [I_LAVATUN] ON [LAVATUN]([CODLAVATUN])"
            Datos.Sql(strSql, "", False, True)
        End If
        '------------------------------------------------------------------------------------
        '--- Fin de la nueva versión
        '------------------------------------------------------------------------------------
        MiVersion = Nueva

        ' MiVersion was set to Nueva just above, so the next Version_ routine called takes this
        ' value as its starting point.
        strSql = "UPDATE VERSION SET VER = '" + Nueva + "'"
        Datos.Sql(strSql, "", False, True)

        ' Replaces the in-progress message; DoEvents repaints it before control returns to the
        ' caller.
        Abriendo.Text = "Nueva versión " + Nueva + " actualizada"
        Application.DoEvents()
    End Sub


    ''' <summary>
    ''' Changes no schema; it only moves the stored version forward by one so the chain of steps
    ''' stays unbroken.
    ''' </summary>
    Sub Version_07_08()
        Dim Nueva As String

        Dim nver As Integer
        nver = Val(Mid(MiVersion, 3, 3)) + 1
        Nueva = Mid(MiVersion, 1, 2) + Format(nver, "000")
        Dim strSql As String
        strSql = "UPDATE VERSION SET VER = 'X" + MiVersion + "'"
        Datos.Sql(strSql, "", False, True)
        ' Logged even though no statements follow, so every step of the chain appears in the log.
        Depura("Actualizando versión " + MiVersion + " a " + Nueva + "(" + Glo_Catalogo + ")", False)

        Abriendo.Text = "(" + Glo_Catalogo + ") Actualizando versión " + MiVersion + " a " + Nueva + ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        '------------------------------------------------------------------------------------
        ' --- Aqui la nueva versión
        '------------------------------------------------------------------------------------
        If Iniciando7 Then On Error Resume Next
        '------------------------------------------------------------------------------------
        '--- Fin de la nueva versión
        '------------------------------------------------------------------------------------
        MiVersion = Nueva

        strSql = "UPDATE VERSION SET VER = '" + Nueva + "'"
        Datos.Sql(strSql, "", False, True)

        Abriendo.Text = "Nueva versión " + Nueva + " actualizada"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Adds AUTCO1 and AUTPA1 to CO1 and PA1, which Version_04_05 creates, so this step relies on
    ''' that one having run first.
    ''' </summary>
    Sub Version_06_07()
        Dim Nueva As String

        Dim nver As Integer
        nver = Val(Mid(MiVersion, 3, 3)) + 1
        Nueva = Mid(MiVersion, 1, 2) + Format(nver, "000")
        Dim strSql As String
        strSql = "UPDATE VERSION SET VER = 'X" + MiVersion + "'"
        Datos.Sql(strSql, "", False, True)
        Depura("Actualizando versión " + MiVersion + " a " + Nueva + "(" + Glo_Catalogo + ")", False)

        Abriendo.Text = "(" + Glo_Catalogo + ") Actualizando versión " + MiVersion + " a " + Nueva + ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        '------------------------------------------------------------------------------------
        ' --- Aqui la nueva versión
        '------------------------------------------------------------------------------------
        If Iniciando7 Then On Error Resume Next

        ' The two ALTERs are independent. With resume-next active, an error on the first does not
        ' keep the second from running.
        strSql = "ALTER TABLE CO1 ADD AUTCO1 CHAR(1)"
        Datos.Sql(strSql, "", False, True)
        strSql = "ALTER TABLE PA1 ADD AUTPA1 CHAR(1)"
        Datos.Sql(strSql, "", False, True)
        '------------------------------------------------------------------------------------
        '--- Fin de la nueva versión
        '------------------------------------------------------------------------------------
        MiVersion = Nueva
        strSql = "UPDATE VERSION SET VER = '" + Nueva + "'"
        Datos.Sql(strSql, "", False, True)

        Abriendo.Text = "Nueva versión " + Nueva + " actualizada"
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Creates the EVE table only when Empresa("LAVAN") returns True. Unlike its neighbours, it
    ''' sets no progress text, wait cursor or On Error statement before the SQL, so Iniciando7 plays
    ''' no part here.
    ''' </summary>
    Sub Version_05_06()
        Dim Nueva As String

        Dim nver As Integer
        nver = Val(Mid(MiVersion, 3, 3)) + 1
        Nueva = Mid(MiVersion, 1, 2) + Format(nver, "000")
        Dim strSql As String
        strSql = "UPDATE VERSION SET VER = 'X" + MiVersion + "'"
        Datos.Sql(strSql, "", False, True)
        Depura("Actualizando versión " + MiVersion + " a " + Nueva + "(" + Glo_Catalogo + ")", False)

        '------------------------------------------------------------------------------------
        ' --- Aqui la nueva versión
        '------------------------------------------------------------------------------------

        If Empresa("LAVAN") Then
            ' Built the same way as LAVATUN: an empty CREATE, one ALTER per column, then the
            ' index, which depends on those columns existing.
            strSql = "CREATE TABLE EVE"
            Datos.Sql(strSql, "", False, True)
            strSql = "ALTER TABLE EVE ADD NUMEVE DOUBLE"
            Datos.Sql(strSql, "", False, True)
            strSql = "ALTER TABLE EVE ADD ARTEVE CHAR(15)"
            Datos.Sql(strSql, "", False, True)
            strSql = "ALTER TABLE EVE ADD EXIEVE DOUBLE"
            Datos.Sql(strSql, "", False, True)
            strSql = "ALTER TABLE EVE ADD CANEVE DOUBLE"
            Datos.Sql(strSql, "", False, True)
            strSql = "ALTER TABLE EVE ADD CLIEVE DOUBLE"
            Datos.Sql(strSql, "", False, True)
            strSql = "ALTER TABLE EVE ADD RETEVE DOUBLE"
            Datos.Sql(strSql, "", False, True)
            strSql = "ALTER TABLE EVE ADD FEFEVE DATE"
            Datos.Sql(strSql, "", False, True)
            ' Unique on the pair NUMEVE plus ARTEVE. The same ARTEVE may repeat under different
            ' NUMEVE values, but each pair may appear only once.
            strSql = "CREATE UNIQUE INDEX [I_EVE] ON [EVE]([NUMEVE],[ARTEVE])"
            Datos.Sql(strSql, "", False, True)
        End If

        '------------------------------------------------------------------------------------
        '--- Fin de la nueva versión
        '------------------------------------------------------------------------------------
        MiVersion = Nueva
        strSql = "UPDATE VERSION SET VER = '" + Nueva + "'"
        Datos.Sql(strSql, "", False, True)

        Abriendo.Text = "Nueva versión " + Nueva + " actualizada"
        Application.DoEvents()
    End Sub


    ''' <summary>
    ''' Creates CO1 and PA1 with the same layout in the same order. Column names differ only in the
    ''' CO1 or PA1 suffix, except CDCCO1 against CDPPA1.
    ''' </summary>
    Sub Version_04_05()
        Dim Nueva As String

        Dim nver As Integer
        nver = Val(Mid(MiVersion, 3, 3)) + 1
        Nueva = Mid(MiVersion, 1, 2) + Format(nver, "000")
        Dim strSql As String
        strSql = "UPDATE VERSION SET VER = 'X" + MiVersion + "'"
        Datos.Sql(strSql, "", False, True)
        Depura("Actualizando versión " + MiVersion + " a " + Nueva + "(" + Glo_Catalogo + ")", False)

        Abriendo.Text = "(" + Glo_Catalogo + ") Actualizando versión " + MiVersion + " a " + Nueva + ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        '------------------------------------------------------------------------------------
        ' --- Aqui la nueva versión
        '------------------------------------------------------------------------------------
        If Iniciando7 Then On Error Resume Next

        ' CREATE TABLE names no columns. Every column comes from the ALTERs that follow, each sent
        ' as a separate Datos.Sql call, so with resume-next one failing column does not block the
        ' rest.
        strSql = "CREATE TABLE CO1"
        Datos.Sql(strSql, "", False, True)

        strSql = "ALTER TABLE CO1 ADD USUCO1 CHAR(8)"
        Datos.Sql(strSql, "", False, True)
        strSql = "ALTER TABLE CO1 ADD CODCO1 DOUBLE"
        Datos.Sql(strSql, "", False, True)
        strSql = "ALTER TABLE CO1 ADD DOCCO1 CHAR(3)"
        Datos.Sql(strSql, "", False, True)
        strSql = "ALTER TABLE CO1 ADD TIPCO1 CHAR(1)"
        Datos.Sql(strSql, "", False, True)
        strSql = "ALTER TABLE CO1 ADD CDCCO1 DOUBLE"
        Datos.Sql(strSql, "", False, True)
        strSql = "ALTER TABLE CO1 ADD NRCCO1 DOUBLE"
        Datos.Sql(strSql, "", False, True)
        strSql = "ALTER TABLE CO1 ADD BDECO1 CHAR(12)"
        Datos.Sql(strSql, "", False, True)
        strSql = "ALTER TABLE CO1 ADD IMPCO1 DOUBLE"
        Datos.Sql(strSql, "", False, True)
        strSql = "ALTER TABLE CO1 ADD FECCO1 DATE"
        Datos.Sql(strSql, "", False, True)
        strSql = "ALTER TABLE CO1 ADD JUSCO1 CHAR(10)"
        Datos.Sql(strSql, "", False, True)
        strSql = "ALTER TABLE CO1 ADD CLACO1 CHAR(20)"
        Datos.Sql(strSql, "", False, True)
        strSql = "ALTER TABLE CO1 ADD TALCO1 DOUBLE"
        Datos.Sql(strSql, "", False, True)
        strSql = "ALTER TABLE CO1 ADD FEVCO1 DATE"
        Datos.Sql(strSql, "", False, True)
        strSql = "ALTER TABLE CO1 ADD FPACO1 DOUBLE"
        Datos.Sql(strSql, "", False, True)
        strSql = "ALTER TABLE CO1 ADD ESTCO1 CHAR(1)"
        Datos.Sql(strSql, "", False, True)
        strSql = "ALTER TABLE CO1 ADD SRECO1 CHAR(10)"
        Datos.Sql(strSql, "", False, True)
        strSql = "ALTER TABLE CO1 ADD OPECO1 CHAR(1)"
        Datos.Sql(strSql, "", False, True)
        strSql = "ALTER TABLE CO1 ADD GASCO1 DOUBLE"
        Datos.Sql(strSql, "", False, True)
        strSql = "ALTER TABLE CO1 ADD REPCO1 CHAR(1)"
        Datos.Sql(strSql, "", False, True)
        strSql = "ALTER TABLE CO1 ADD TICCO1 CHAR(1)"
        Datos.Sql(strSql, "", False, True)
        strSql = "ALTER TABLE CO1 ADD ASCCO1 DOUBLE"
        Datos.Sql(strSql, "", False, True)


        ' The key is USUCO1 plus CODCO1, so a CODCO1 value need only be unique within each USUCO1.
        strSql = "CREATE UNIQUE INDEX [I_CO1] ON [CO1]([USUCO1],[CODCO1])"
        Datos.Sql(strSql, "", False, True)
        '------- tabla plantilla

        strSql = "CREATE TABLE PA1"
        ' With resume-next active, PA1 is still created and filled even if anything in the CO1
        ' block above failed.
        Datos.Sql(strSql, "", False, True)

        strSql = "ALTER TABLE PA1 ADD USUPA1 CHAR(8)"
        Datos.Sql(strSql, "", False, True)
        strSql = "ALTER TABLE PA1 ADD CODPA1 DOUBLE"
        Datos.Sql(strSql, "", False, True)
        strSql = "ALTER TABLE PA1 ADD DOCPA1 CHAR(3)"
        Datos.Sql(strSql, "", False, True)
        strSql = "ALTER TABLE PA1 ADD TIPPA1 CHAR(1)"
        Datos.Sql(strSql, "", False, True)
        strSql = "ALTER TABLE PA1 ADD CDPPA1 DOUBLE"
        Datos.Sql(strSql, "", False, True)
        strSql = "ALTER TABLE PA1 ADD NRCPA1 DOUBLE"
        Datos.Sql(strSql, "", False, True)
        strSql = "ALTER TABLE PA1 ADD BDEPA1 CHAR(12)"
        Datos.Sql(strSql, "", False, True)
        strSql = "ALTER TABLE PA1 ADD IMPPA1 DOUBLE"
        Datos.Sql(strSql, "", False, True)
        strSql = "ALTER TABLE PA1 ADD FECPA1 DATE"
        Datos.Sql(strSql, "", False, True)
        strSql = "ALTER TABLE PA1 ADD JUSPA1 CHAR(10)"
        Datos.Sql(strSql, "", False, True)
        strSql = "ALTER TABLE PA1 ADD CLAPA1 CHAR(20)"
        Datos.Sql(strSql, "", False, True)
        strSql = "ALTER TABLE PA1 ADD TALPA1 DOUBLE"
        Datos.Sql(strSql, "", False, True)
        strSql = "ALTER TABLE PA1 ADD FEVPA1 DATE"
        Datos.Sql(strSql, "", False, True)
        strSql = "ALTER TABLE PA1 ADD FPAPA1 DOUBLE"
        Datos.Sql(strSql, "", False, True)
        strSql = "ALTER TABLE PA1 ADD ESTPA1 CHAR(1)"
        Datos.Sql(strSql, "", False, True)
        strSql = "ALTER TABLE PA1 ADD SREPA1 CHAR(10)"
        Datos.Sql(strSql, "", False, True)
        strSql = "ALTER TABLE PA1 ADD OPEPA1 CHAR(1)"
        Datos.Sql(strSql, "", False, True)
        strSql = "ALTER TABLE PA1 ADD GASPA1 DOUBLE"
        Datos.Sql(strSql, "", False, True)
        strSql = "ALTER TABLE PA1 ADD REPPA1 CHAR(1)"
        Datos.Sql(strSql, "", False, True)
        strSql = "ALTER TABLE PA1 ADD TICPA1 CHAR(1)"
        Datos.Sql(strSql, "", False, True)
        strSql = "ALTER TABLE PA1 ADD ASCPA1 DOUBLE"
        Datos.Sql(strSql, "", False, True)

        ' Same composite key shape as CO1, on USUPA1 and CODPA1; it must follow the two ALTERs
        ' that add those columns.
        strSql = "CREATE UNIQUE INDEX [I_PA1] ON [PA1]([USUPA1],[CODPA1])"
        Datos.Sql(strSql, "", False, True)
        '------------------------------------------------------------------------------------
        '--- Fin de la nueva versión
        '------------------------------------------------------------------------------------
        MiVersion = Nueva
        strSql = "UPDATE VERSION SET VER = '" + Nueva + "'"
        Datos.Sql(strSql, "", False, True)

        Abriendo.Text = "Nueva versión " + Nueva + " actualizada"
        Application.DoEvents()
    End Sub


    ''' <summary>
    ''' Adds seven columns to CLN only when Empresa("LAVAN") returns True. Like Version_05_06, it
    ''' sets no error handling, progress text or wait cursor before the SQL.
    ''' </summary>
    Sub Version_03_04()
        Dim Nueva As String

        Dim nver As Integer
        nver = Val(Mid(MiVersion, 3, 3)) + 1
        Nueva = Mid(MiVersion, 1, 2) + Format(nver, "000")
        Dim strSql As String
        strSql = "UPDATE VERSION SET VER = 'X" + MiVersion + "'"
        Datos.Sql(strSql, "", False, True)
        Depura("Actualizando versión " + MiVersion + " a " + Nueva + "(" + Glo_Catalogo + ")", False)

        '------------------------------------------------------------------------------------
        ' --- Aqui la nueva versión
        '------------------------------------------------------------------------------------

        If Empresa("LAVAN") Then
            ' CLN is altered, not created, so this step expects the CLN table to exist already.
            strSql = "ALTER TABLE CLN ADD COBCLN CHAR(1)"
            Datos.Sql(strSql, "", False, True)

            strSql = "ALTER TABLE CLN ADD K_EXICLN DOUBLE"
            Datos.Sql(strSql, "", False, True)

            strSql = "ALTER TABLE CLN ADD MPCCLN DOUBLE"
            Datos.Sql(strSql, "", False, True)
            strSql = "ALTER TABLE CLN ADD PV1CLN DOUBLE"
            Datos.Sql(strSql, "", False, True)
            strSql = "ALTER TABLE CLN ADD PV2CLN DOUBLE"
            Datos.Sql(strSql, "", False, True)
            strSql = "ALTER TABLE CLN ADD MINCLN DOUBLE"
            Datos.Sql(strSql, "", False, True)
            strSql = "ALTER TABLE CLN ADD RENCLN DOUBLE"
            Datos.Sql(strSql, "", False, True)
        End If

        '------------------------------------------------------------------------------------
        '--- Fin de la nueva versión
        '------------------------------------------------------------------------------------
        MiVersion = Nueva
        strSql = "UPDATE VERSION SET VER = '" + Nueva + "'"
        Datos.Sql(strSql, "", False, True)

        Abriendo.Text = "Nueva versión " + Nueva + " actualizada"
        Application.DoEvents()
    End Sub


    ''' <summary>
    ''' Inserts three parameter rows into PAR, each with a code in CODPAR, a starting value in
    ''' VALPAR and a description in NOMPAR.
    ''' </summary>
    Sub Version_02_03()
        Dim Nueva As String

        Dim nver As Integer
        nver = Val(Mid(MiVersion, 3, 3)) + 1
        Nueva = Mid(MiVersion, 1, 2) + Format(nver, "000")
        Dim strSql As String
        strSql = "UPDATE VERSION SET VER = 'X" + MiVersion + "'"
        Datos.Sql(strSql, "", False, True)
        Depura("Actualizando versión " + MiVersion + " a " + Nueva + "(" + Glo_Catalogo + ")", False)

        Abriendo.Text = "(" + Glo_Catalogo + ") Actualizando versión " + MiVersion + " a " + Nueva + ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        '------------------------------------------------------------------------------------
        ' --- Aqui la nueva versión
        '------------------------------------------------------------------------------------
        If Iniciando7 Then On Error Resume Next

        ' Turns resume-next on whatever Iniciando7 holds, so each INSERT is attempted even if an
        ' earlier one raised an error.
        On Error Resume Next

        strSql = "INSERT INTO PAR (CODPAR, VALPAR, NOMPAR) VALUES ('HUE','N','Gestión de huecos')" 'N= NO, S=Si, C= consulta
        Datos.Sql(strSql, "", False, True)
        strSql = "INSERT INTO PAR (CODPAR, VALPAR, NOMPAR) VALUES ('AMP','1','Ampliación en asientos')"
        Datos.Sql(strSql, "", False, True)
        strSql = "INSERT INTO PAR (CODPAR, VALPAR, NOMPAR) VALUES ('INT','1','Asiento Intrastat')"
        Datos.Sql(strSql, "", False, True)


        ' With the handler switched off here, any error raised by the closing VERSION update
        ' propagates to the caller instead of being skipped.
        On Error GoTo 0               ' Desactiva el control de errores.
        '------------------------------------------------------------------------------------
        '--- Fin de la nueva versión
        '------------------------------------------------------------------------------------
        MiVersion = Nueva
        strSql = "UPDATE VERSION SET VER = '" + Nueva + "'"
        Datos.Sql(strSql, "", False, True)

        Abriendo.Text = "Nueva versión " + Nueva + " actualizada"
        Application.DoEvents()
    End Sub


    ''' <summary>
    ''' Drops six CFG tables and adds one column each to CES, DES and ARA.
    ''' </summary>
    Sub Version_01_02()

        Dim Nueva As String

        Dim nver As Integer
        nver = Val(Mid(MiVersion, 3, 3)) + 1
        Nueva = Mid(MiVersion, 1, 2) + Format(nver, "000")
        Dim strSql As String
        strSql = "UPDATE VERSION SET VER = 'X" + MiVersion + "'"
        Datos.Sql(strSql, "", False, True)
        Depura("Actualizando versión " + MiVersion + " a " + Nueva + "(" + Glo_Catalogo + ")", False)

        ' Setting the flag before the resume-next line makes that If true for this step. Within
        ' this file nothing resets it, so the later steps that test Iniciando7 also skip over
        ' statements that raise errors.
        Iniciando7 = True

        Abriendo.Text = "(" + Glo_Catalogo + ") Actualizando versión " + MiVersion + " a " + Nueva + ". Espere..."
        Cursor.Current = Cursors.WaitCursor
        Application.DoEvents()
        '------------------------------------------------------------------------------------
        ' --- Aqui la nueva versión
        '------------------------------------------------------------------------------------
        If Iniciando7 Then On Error Resume Next

        ' If a table is already gone and Datos.Sql raises, resume-next continues with the next
        ' DROP.
        strSql = "DROP TABLE CFGTRA"
        Datos.Sql(strSql, "", False, True)
        strSql = "DROP TABLE CFGPRE"
        Datos.Sql(strSql, "", False, True)
        strSql = "DROP TABLE CFGTAR"
        Datos.Sql(strSql, "", False, True)
        strSql = "DROP TABLE CFGLIS"
        Datos.Sql(strSql, "", False, True)
        strSql = "DROP TABLE CFGRAM"
        Datos.Sql(strSql, "", False, True)
        strSql = "DROP TABLE CFGGEN"
        Datos.Sql(strSql, "", False, True)
        ' These ALTERs widen tables that are kept. Each one runs even if a DROP above failed,
        ' because resume-next is active.
        strSql = "ALTER TABLE CES ADD PROCES CHAR(1)"
        Datos.Sql(strSql, "", False, True)
        strSql = "ALTER TABLE DES ADD MEDDES CHAR(2)"
        Datos.Sql(strSql, "", False, True)
        strSql = "ALTER TABLE ARA ADD FABARA DOUBLE"
        Datos.Sql(strSql, "", False, True)

        '------------------------------------------------------------------------------------
        '--- Fin de la nueva versión
        '------------------------------------------------------------------------------------
        MiVersion = Nueva
        strSql = "UPDATE VERSION SET VER = '" + Nueva + "'"
        Datos.Sql(strSql, "", False, True)

        Abriendo.Text = "Nueva versión " + Nueva + " actualizada"
        Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Makes no schema change. Unlike the later steps it writes no X marker and shows no wait
    ''' cursor; it only logs, bumps MiVersion and stores the new value.
    ''' </summary>
    Sub Version_00_01()
        Dim Nueva As String

        Dim nver As Integer
        ' Same derivation as the other steps: "01000" gives counter 0, nver 1 and Nueva "01001".
        nver = Val(Mid(MiVersion, 3, 3)) + 1
        Nueva = Mid(MiVersion, 1, 2) + Format(nver, "000")

        Depura("Actualizando versión " + MiVersion + " a " + Nueva + "(" + Glo_Catalogo + ")", False)
        '------------------------------------------------------------------------------------
        ' --- Aqui la nueva versión
        '------------------------------------------------------------------------------------
        '------------------------------------------------------------------------------------
        '--- Fin de la nueva versión
        '------------------------------------------------------------------------------------
        MiVersion = Nueva
        Dim strSql As String
        strSql = "UPDATE VERSION SET VER = '" + Nueva + "'"
        ' The first write to VER in this routine, so VER never holds an X-prefixed value during
        ' this step.
        Datos.Sql(strSql, "", False, True)

        Abriendo.Text = "Nueva versión " + Nueva + " actualizada"
        Application.DoEvents()
    End Sub

End Class
